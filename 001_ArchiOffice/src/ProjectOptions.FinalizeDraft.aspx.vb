' Handles the project phase grid and the draft invoice actions on the project options page. Phase
' rows come from the DataTable kept in ViewState("PhaseTable"), which must already be filled
' before any grid binds. Each row that has children binds a nested grid with its child rows
' through ff_GridSource; nested grids find the next level by grid ID. The finalize actions read
' the draft invoice id and call fp_FinalizeDraft, which finalizes the invoice, updates balances
' and controls, and refreshes phases and dates. The retainer and print variants then do extra work
' with that invoice id. All database work goes through the SqlConnection in Session("cnGlobal")
' and uses the project in Session("pid").
Imports Ao.BQDocEngine
Imports Ao.Definition
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class ProjectOptions
    Inherits System.Web.UI.Page

#Region "Grid Events"

    ''' <summary>
    ''' Formats the percent labels of top-level rows, locks rows that have children, and binds each
    ''' such row's child grid "ProjectPhaseGrd1".
    ''' </summary>
    Private Sub ProjectPhaseGrd_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles ProjectPhaseGrd.RowDataBound
        ' Header and footer rows have no percent labels, so only data rows are formatted.
        If e.Row.RowType = DataControlRowType.DataRow Then
            Dim lbl As Label

            lbl = TryCast(e.Row.FindControl("percentagelbl"), Label)
            ' The last two characters are removed as a suffix before parsing, so "12.3456 %"
            ' becomes 12.3456, is rounded to 12.35 and shown as "12.35 %". Text of two characters
            ' or fewer is left unchanged. Any other non-numeric text makes CDec throw.
            lbl.Text = If(lbl.Text.Length > 2, Math.Round(CDec(lbl.Text.Substring(0, lbl.Text.Length - 2).ToString().Trim()), 2, MidpointRounding.AwayFromZero) & " %", lbl.Text)
            lbl = TryCast(e.Row.FindControl("actualpercentlbl"), Label)
            lbl.Text = If(lbl.Text.Length > 2, Math.Round(CDec(lbl.Text.Substring(0, lbl.Text.Length - 2).ToString().Trim()), 2, MidpointRounding.AwayFromZero) & " %", lbl.Text)

            lbl = TryCast(e.Row.FindControl("lblPastPercent"), Label)
            lbl.Text = If(lbl.Text.Length > 2, Math.Round(CDec(lbl.Text.Substring(0, lbl.Text.Length - 2).ToString().Trim()), 2, MidpointRounding.AwayFromZero) & " %", lbl.Text)
        End If

        Dim drv As GridViewRow = e.Row
        ' Header and footer rows have no DataItem, so they skip the child binding.
        If drv.DataItem Is Nothing Then
            'Do nothing
        Else
            ' Appending "" turns DBNull into an empty string. Here an empty value counts as having
            ' children, while the nested handler checks only for "1".
            If e.Row.DataItem("node_has_children") & "" = "" _
                Or e.Row.DataItem("node_has_children") & "" = "1" Then
                ' Parent rows are made read-only, so only leaf rows accept a current percent or
                ' amount.
                CType(e.Row.FindControl("txtcurrpct"), TextBox).ReadOnly = True
                CType(e.Row.FindControl("txtcurramt"), TextBox).ReadOnly = True

                ''get child grid
                Dim ChildGrid As GridView = CType(drv.FindControl("ProjectPhaseGrd1"), GridView)
                ' The filter uses DataTable.Select syntax, and the child rows come back ordered by
                ' sort_order.
                ChildGrid.DataSource = ff_GridSource("parent_id = '" & e.Row.DataItem("project_phase_id").ToString() & "'")
                ChildGrid.DataBind()
            End If

        End If
    End Sub

    ''' <summary>
    ''' Does the same row work for nested grids. It finds the grid for the next level by adding one
    ''' to the last digit of the sender's ID.
    ''' </summary>
    Protected Sub ProjectPhaseGrdN_RowBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs)
        Dim drv As GridViewRow = e.Row
        If drv.DataItem Is Nothing Then
            'Do nothing
        Else
            Dim grdCUIID As String = CType(sender, GridView).ID
            ' The ID must end in a digit, or CDbl throws. Every occurrence of that digit in the ID
            ' is replaced, so "ProjectPhaseGrd1" becomes "ProjectPhaseGrd2" and a trailing 9
            ' becomes 10.
            Dim lastChar As String = grdCUIID.Substring(grdCUIID.Length - 1, 1)

            grdCUIID = grdCUIID.Replace(lastChar, CStr(CDbl(lastChar) + 1))
            If e.Row.RowType = DataControlRowType.DataRow Then
                Dim lbl As Label
                lbl = TryCast(e.Row.FindControl("percentagelbl"), Label)
                lbl.Text = If(lbl.Text.Length > 2, Math.Round(CDec(lbl.Text.Substring(0, lbl.Text.Length - 2).ToString().Trim()), 2, MidpointRounding.AwayFromZero) & " %", lbl.Text)
                lbl = TryCast(e.Row.FindControl("actualpercentlbl"), Label)
                ' This overload rounds to a whole number, so "12.5 %" shows as "13 %". The other
                ' two labels keep two decimals.
                lbl.Text = If(lbl.Text.Length > 2, Math.Round(CDec(lbl.Text.Substring(0, lbl.Text.Length - 2).ToString().Trim()), MidpointRounding.AwayFromZero) & " %", lbl.Text)

                lbl = TryCast(e.Row.FindControl("lblPastPercent"), Label)
                lbl.Text = If(lbl.Text.Length > 2, Math.Round(CDec(lbl.Text.Substring(0, lbl.Text.Length - 2).ToString().Trim()), 2, MidpointRounding.AwayFromZero) & " %", lbl.Text)
            End If
            ' At nested levels only an explicit "1" marks a parent row.
            If e.Row.DataItem("node_has_children") & "" = "1" Then
                CType(e.Row.FindControl("txtcurrpct"), TextBox).ReadOnly = True
                CType(e.Row.FindControl("txtcurramt"), TextBox).ReadOnly = True

                ''get child grid
                Dim ChildGrid As GridView = DirectCast(drv.FindControl(grdCUIID), GridView)
                ChildGrid.DataSource = ff_GridSource("parent_id = '" & e.Row.DataItem("project_phase_id").ToString() & "'")
                ChildGrid.DataBind()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns a separate table holding the phase rows that match pFilter, ordered by sort_order.
    ''' Clone copies only the schema, and ImportRow copies each matching row. If nothing matches,
    ''' the result is an empty table with the same columns.
    ''' </summary>
    Private Function ff_GridSource(pFilter As String) As DataTable
        Dim Temptble As New DataTable
        Temptble = (DirectCast(ViewState("PhaseTable"), DataTable)).Clone()
        Dim tempdrv As DataRow() = (DirectCast(ViewState("PhaseTable"), DataTable)).Select(pFilter, "sort_order")

        For Each dr As DataRow In tempdrv
            Temptble.ImportRow(dr)
        Next

        Return Temptble

    End Function
#End Region

#Region "Draft Events"

    Private Sub lnkFinalizeDraft_Click(sender As Object, e As System.EventArgs) Handles lnkFinalizeDraft.Click
        Call fp_FinalizeDraft()
    End Sub

    ''' <summary>
    ''' Finalizes the project's draft invoice. It then either hides or restores the draft controls,
    ''' depending on the result, and always reloads the phase grid and the date fields.
    ''' </summary>
    Private Function fp_FinalizeDraft() As Boolean


        ' Single quotes are doubled so the project id stays inside the SQL literal. The id is read
        ' before finalizing so it is available for the cleanup afterward.
        Dim query As String = "SELECT invoice_id from invoice WHERE project_id = '" & Replace(Session("pid").ToString(), "'", "''") & "' AND flag_draft=1"
        Dim invid As String = mdlData.gf_ExecuteQueryScalar(query, HttpContext.Current.Session("cnGlobal"))

        If Invoice.finalizeInvoice(Guid.Parse(Session("pid")).ToString(), "") = True Then


            Dim dt As New DataTable
            ' Copies the retainer and project balances from the first returned project row and
            ' updates that project. The current session project is then updated as well.
            dt = Project.gf_GetClientProjects(Guid.Parse(Session("clientid").ToString()), 1, Session("pid").ToString())
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                Dim p As New Project
                p.clc_project_retainer_balance = Convert.ToDouble(Decimal.Parse(dt.Rows(0)("clc_project_retainer_balance")))
                p.clc_t_project_balance = Convert.ToDouble(Decimal.Parse(dt.Rows(0)("clc_t_project_balance")))
                p.Update_project(Guid.Parse(dt.Rows(0)("project_id").ToString()), False)
                'update current project
                p.Update_project(Guid.Parse(Session("pid")), False)
            End If

            Contact.gf_BillingColor(Session("clientid").ToString())
            ' On success all draft actions are hidden, and the hidden field records that no draft
            ' exists.
            hdnDraftExists.Value = "0"
            btnactionFinalize.Visible = False
            lnkViewDraft.Visible = False
            lnkDelDraft.Visible = False
            lnkFinalizeDraft.Visible = False
            lnkFinDraftAndPrint.Visible = False

            lnkFinRetDraft.Visible = False
            lnkFinRetDraftAndPrint.Visible = False
            ' Removes the stored setting whose name is the invoice id followed by "_CustomInvNo".
            query = "DELETE FROM AOSTABLE WHERE ParamName = '" + Replace(invid, "'", "''") + "_CustomInvNo'"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), query)

        Else
            btnactionFinalize.Visible = True
            lnkViewDraft.Visible = True
            lnkDelDraft.Visible = True
            lnkFinalizeDraft.Visible = True
            lnkFinDraftAndPrint.Visible = True
            ' On failure the retainer finalize links are shown only when the available retainer is
            ' numeric and above zero. For "0" they keep whatever visibility they already had.
            If IsNumeric(txtRetAvail.Text) AndAlso CDbl(txtRetAvail.Text) > 0 Then
                lnkFinRetDraft.Visible = True
                lnkFinRetDraftAndPrint.Visible = True
            End If
        End If


        ' Runs after both outcomes, so the grid and dates reflect the current state of the
        ' invoice.
        lf_fillprojectPhase()

        fp_fillDates()

    End Function


    ''' <summary>
    ''' Loads value list 6 into the interest term and payment term dropdowns, which share one table.
    ''' The blank row inserted first gives both dropdowns an empty first choice. Errors are
    ''' swallowed, leaving the lists unfilled.
    ''' </summary>
    Private Sub fp_FloodDD()
        Dim dtVLvalues As New DataTable
        Dim query As String
        Try
            query = "SELECT vl_values_id, description FROM value_lists_values where vl_id = 6"
            dtVLvalues = mdlData.gf_GetDataTable2(CType(Context.Session("cnGlobal"), SqlConnection), query)

            If dtVLvalues IsNot Nothing Then
                dtVLvalues.Rows.InsertAt(dtVLvalues.NewRow(), 0)
                ddlInterestTerm.DataSource = dtVLvalues
                ddlInterestTerm.DataTextField = "description"
                ddlInterestTerm.DataValueField = "vl_values_id"
                ddlInterestTerm.DataBind()

                ddlpaymentterm.DataSource = dtVLvalues
                ddlpaymentterm.DataTextField = "description"
                ddlpaymentterm.DataValueField = "vl_values_id"
                ddlpaymentterm.DataBind()
            End If
        Catch ex As Exception

        End Try

    End Sub

    Private Sub Page_PreRender(sender As Object, e As System.EventArgs) Handles Me.PreRender
        Try
            ' Applies currency formatting to the amount boxes just before rendering.
            AOCulture.gf_ApplyFormat(AOCulture.Format.Currency, pocfeeTxb, hourlyAmountTxb, txtTotActFee, txtTotPastAmt, txtTotCurrAmt, txtTotRem, txtRetAvail, txtRetApply, txtInvAmt, txtInvBal)
            Dim numValue = txtannualrate.Text
            Dim annualRate As Decimal = 0
            ' A numeric rate is shown as a percentage, so "5" becomes 0.05 and renders through
            ' format "P" as 5.00 % in the current culture. Text that does not parse is left as it
            ' is.
            If Decimal.TryParse(numValue, annualRate) Then
                txtannualrate.Text = (Single.Parse(txtannualrate.Text) / 100).ToString("P")
            End If
            ' When security flag 77 is "0", clicking preview shows a permission message, and
            ' "return false" stops the postback.
            If Session("ProjectSec")(77) = "0" Then
                lnkViewDraft.Attributes.Add("onclick", "javascript: ShowSecurityMessage('Preview and Print Invoices','Billing & Payments');return false;")
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Finalizes the draft and then applies the entered retainer amount to the invoice as a
    ''' retainer transaction.
    ''' </summary>
    Private Sub lnkFinRetDraft_Click(sender As Object, e As System.EventArgs) Handles lnkFinRetDraft.Click
        Dim query As String = "SELECT invoice_id FROM invoice WHERE project_id = '" & Replace(Session("pid").ToString(), "'", "''") & "' AND flag_draft=1"
        Dim invoiceID As String = mdlData.gf_ExecuteQueryScalar(query, Context.Session("cnGlobal"))
        fp_FinalizeDraft()
        ' Currency formatting is removed so that IsNumeric, TryParse and Val see plain numbers.
        AOCulture.gf_RemoveFormat(AOCulture.Format.Currency, txtRetApply, txtRetAvail, txtInvAmt)
        If IsNumeric(txtRetApply.Text) Then
            Dim dt As New DataTable
            Dim tran As New Transaction(Guid.Parse(Session("pid").ToString), Guid.Parse(Session("clientid").ToString), CType(Session("ol_client_id"), Byte))
            Dim TranDetailInvCollection As New TransactionDetailInvoiceList
            dt = mdlData.gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), "SELECT * FROM invoice WHERE invoice_id = '" & Replace(invoiceID, "'", "''") & "'")

            If dt IsNot Nothing Then

            End If

            ''Get Retainer Balance
            tran.trans_id = Guid.NewGuid()
            tran.clc_retainer = 0
            tran.clc_credit = 0
            tran.clc_payment = 0
            tran.clc_refund = 0
            ' TryParse leaves 0 when the text is not a number.
            Decimal.TryParse(txtRetApply.Text, tran.amount)
            tran.clc_transaction_type = "Retainer"
            tran.clc_retainer = tran.amount
            tran.flag_payment = 0
            tran.flag_payment_to_retainer = 0
            tran.flag_credit = 0
            tran.flag_refund = 0
            Decimal.TryParse(txtRetAvail.Text, tran.clc_retainer_balance)
            tran.clc_amount_remaining = 0
            tran.created_by_id = New Guid(Session("gs_user_id").ToString())
            tran.cl_client_id = 1
            tran.transaction_date = Now().Date
            tran.InvoiceCollection = New List(Of Invoice)
            ' Expects the invoice query to have returned at least one row, or Rows(0) throws.
            tran.InvoiceCollection.Add(Invoice.convertToInvoice(dt.Rows(0)))
            tran.AfecttedInvoices = tran.InvoiceCollection
            tran.helperInvocieFields = "invoice_id,invoice_number, invoice_date, invoice_amount, invoice_method, invoice_paid, invoice_remaining, flag_fully_paid"
            Decimal.TryParse(txtRetApply.Text, tran.amounttoapply)
            tran.flag_exported_to_accounting = 0
            tran.flag_retainer = 1
            tran.flag_payment_from_retainer = 1
            tran.create_date = Now().Date
            tran.Modify_date = Now().Date
            ' Passes the available retainer plus the amount applied, so an available 300 and an
            ' applied 100 give 400. Val reads only the leading numeric part of each text.
            TranDetailInvCollection.applyToInvoice(tran.InvoiceCollection.Item(0).invoice_id, Val(txtRetAvail.Text) + Val(txtRetApply.Text), tran)
            tran.gf_save()

            ''Update invoice_options to show retainer fields
            query = "UPDATE invoice_options SET flag_show_retainer = 1 WHERE invoice_id = '" & Replace(invoiceID, "'", "''") & "'"
            ' Marks the invoice options so the retainer fields are shown.
            gf_ExecuteQuery(Session("cnGlobal"), query)

            ''calculate Applied to Retainer
            query = "UPDATE invoice SET retainer_payment_from= isnull(retainer_payment_from,0) + amount, retainer_balance = ISNULL(retainer_balance, 0) - amount, account_balance = ISNULL(account_balance, 0) - amount " &
                    "FROM transaction_items TI " &
                    "INNER JOIN invoice ON TI.invoice_id = invoice.invoice_id " &
                    "WHERE TI.invoice_id='" + Replace(invoiceID, "'", "''") + "' AND invoice_id_on IS NULL"
            ' For each transaction item on this invoice not yet linked through invoice_id_on, adds
            ' its amount to retainer_payment_from and subtracts it from retainer_balance and
            ' account_balance.
            gf_ExecuteQuery(Session("cnGlobal"), query)

            ' Must run after the update above. Once invoice_id_on is set, the same items are not
            ' counted again, and running this first would leave nothing for that update to match.
            query = "UPDATE transaction_items SET invoice_id_on = '" + Replace(invoiceID, "'", "''") + "' FROM transaction_items TI WHERE TI.invoice_id='" + Replace(invoiceID, "'", "''") + "' AND invoice_id_on IS NULL"
            gf_ExecuteQuery(Session("cnGlobal"), query)
        End If
    End Sub

    ''' <summary>
    ''' Sets up the retainer fields for the draft. If retainer payments made after the draft was
    ''' created use up the available balance, the available amount shows 0. Otherwise the invoice
    ''' amount and balance are filled, and the amount to apply starts at 0.
    ''' </summary>
    Private Sub fp_setRetainerCtrls()
        Dim tran As New Transaction(Guid.Parse(Session("pid").ToString), Guid.Parse(Session("clientid").ToString), CType(Session("ol_client_id"), Byte))
        Dim retainerBalance As Decimal
        Dim txtVal As Decimal

        ''Get The Amount Applied to retainer if posted after the Draft was created
        Dim query As String = "SELECT ISNULL(SUM(ISNULL(amount, 0)), 0) FROM transaction_items TI WHERE flag_retainer_payment_to = 1 AND TI.project_id = '" + Replace(Session("pid").ToString, "'", "''") +
                              "' AND TI.create_date > (SELECT create_date FROM invoice WHERE flag_draft=1 AND project_id = '" + Replace(Session("pid").ToString, "'", "''") + "')"

        ' The subquery needs exactly one draft invoice for the project, since the comparison takes
        ' a single create_date.
        retainerBalance = CDec(mdlData.gf_ExecuteQueryScalar(query, Context.Session("cnGlobal")))

        ''Get Retainer Balance
        txtRetAvail.Text = If(tran.clc_retainer_balance.HasValue, tran.clc_retainer_balance.Value, 0)

        ' If the balance text is not numeric, txtVal stays 0.
        If IsNumeric(txtRetAvail.Text) Then txtVal = CDec(txtRetAvail.Text)

        txtRetAvail.Text = Decimal.Round(txtVal, 2, MidpointRounding.AwayFromZero)

        ' With a balance of 500 and 500 paid after the draft, the difference is 0 and the field
        ' shows 0. With 200 paid, the difference is 300, and the field keeps 500 while the invoice
        ' fields are filled.
        If (CDbl(txtRetAvail.Text) - CDbl(retainerBalance)) <= 0 Then
            txtRetAvail.Text = 0
        Else
            ''Get Invoice Amount
            Dim strInvAmt = mdlData.gf_ExecuteQueryScalar("SELECT invoice_amount FROM invoice WHERE project_id = '" + Replace(Session("pid").ToString, "'", "''") + "' AND flag_draft=1", Context.Session("cnGlobal"))

            If IsNumeric(strInvAmt) Then
                Dim amt As Decimal = Decimal.Round(CDec(strInvAmt), 2, MidpointRounding.AwayFromZero)
                txtInvAmt.Text = amt
                ''Set Invoice Balance equal to the Invoice amount
                txtInvBal.Text = amt
                ''set default value for amound to be applied to retainer
                txtRetApply.Text = 0
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads the invoice date and both cutoff dates from the settings groups, formats them, and
    ''' writes each to its hidden field and text box. It also fills the next invoice number.
    ''' </summary>
    Private Sub fp_fillDates()
        Dim invDate, cutOffEndDate, cutOffStartDate As String
        Dim SettingName As String = "", SettingGroup As String = ""
        SettingGroup = "INVOICEDATE" : invDate = AOCulture.gf_ApplyDateFormat(gf_GetSettings(SettingName, SettingGroup, "", "String"))
        SettingName = "" : SettingGroup = "CUTOFENDDATE" : cutOffEndDate = AOCulture.gf_ApplyDateFormat(gf_GetSettings(SettingName, SettingGroup, "", "String"))
        SettingName = "" : SettingGroup = "CUTOFSTARTDATE" : cutOffStartDate = AOCulture.gf_ApplyDateFormat(gf_GetSettings(SettingName, SettingGroup, "", "String"))

        hdncutofenddate.Value = cutOffEndDate
        hdninvoicedate.Value = invDate
        invoicedateTxt.Text = invDate
        txtInvNum.Text = Invoice.invoiceNumber_increment(False)
        cutofenddateTxt.Text = cutOffEndDate
        hdncutofstartdate.Value = cutOffStartDate
        cutofstartdateTxt.Text = cutOffStartDate
    End Sub

    ''' <summary>
    ''' Finalizes the draft, looks up the finalized invoice number by the id read beforehand, and
    ''' previews it. The report center opens in a popup unless the preview set AbortTemplateLoad, in
    ''' which case the flag is cleared and no window opens.
    ''' </summary>
    Private Sub lnkFinDraftAndPrint_Click(sender As Object, e As System.EventArgs) Handles lnkFinDraftAndPrint.Click

        Dim invNo As String
        Dim query As String = "SELECT invoice_id from invoice WHERE project_id = '" & Replace(Session("pid").ToString(), "'", "''") & "' AND flag_draft=1"
        Dim invid As String = mdlData.gf_ExecuteQueryScalar(query, HttpContext.Current.Session("cnGlobal"))
        fp_FinalizeDraft()

        query = "SELECT invoice_number FROM invoice WHERE invoice_id ='" & Replace(invid, "'", "''") & "';"
        invNo = mdlData.gf_ExecuteQueryScalar(query, HttpContext.Current.Session("cnGlobal"))

        Invoice.gf_PreviewInvoice(invNo, False, "", False, False)
        If Session("AbortTemplateLoad") = True Then
            Session("AbortTemplateLoad") = False
        Else
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectOptions), "MyWin", "<script language=Javascript>window.open('../Main/ReportCenter.aspx?LoadApp=CONTEXTREPORT&SessionName=""','Test','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');</script>")
        End If

    End Sub
#End Region

End Class
