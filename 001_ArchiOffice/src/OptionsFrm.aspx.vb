' Drives the invoice-options form for the project whose id is in Session("pid"). On first load it
' checks the session, shows the draft buttons when a draft invoice exists, binds the project's
' top-level job codes to a grid and fills every invoice-method panel from the project's
' project_bill row. That row's id is kept in ViewState, so the save handler can write the form
' back to the same row and then reload it. The continue handler builds an Invoice from the
' selected method's panel and creates a draft, which the view, delete and finalize buttons then
' act on; these three buttons are always shown or hidden together. A separate handler recomputes
' the tax fields on the project's time and expense slips from the project's tax method and its
' job-code settings.
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class OptionsFrm
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Session("ID") must equal the current SessionID for the page to run. When it doesn't, the
        ' timeout message is written and Response.End stops the request, so nothing below executes
        ' and no control is filled.
        If Session.Item("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(mdlGlobalDeclarations.gs_SessionExpireMessageRoot)
            Response.End()
        End If

        ' Both hidden fields are registered on every request, postbacks included, so client script
        ' can always read the product flavor and mode.
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        If Not Page.IsPostBack Then

            ' Guid.Parse throws if Session("pid") is empty or is not a GUID, so a project must
            ' already be selected before this page loads.
            Dim goProjectGuid As Guid = Guid.Parse(CStr(Session("pid")))

            ' A count above zero means a draft exists for the project. The view, delete and
            ' finalize buttons are only useful for a draft, so they are shown or hidden as a
            ' group.
            If Invoice.HasDraftInvoice(goProjectGuid.ToString, "1") > 0 Then
                ViewDraftBtn.Visible = True
                DeleteDraftBtn.Visible = True
                FinalizeBtn.Visible = True
            Else
                ViewDraftBtn.Visible = False
                DeleteDraftBtn.Visible = False
                FinalizeBtn.Visible = False
            End If

            ' fp_FillDetailGrid already calls fp_SetCtrlVals at its end, so the controls are
            ' filled again by the next call.
            fp_FillDetailGrid()

            fp_SetCtrlVals()
        End If
    End Sub
    ''' <summary>
    ''' Loads the project's project_bill row into every method panel at once, not just the selected
    ''' one. The single set of adjustment columns in that row is copied into the hourly,
    ''' stipulated-sum, DSE/DPE, percent-of-construction and unit-cost controls alike. If the
    ''' project has no project_bill row, only the two date boxes are set.
    ''' </summary>
    Private Sub fp_SetCtrlVals()
        Dim oSqlNative As New SQLNative()
        Dim oReader As SqlDataReader
        Dim sSql As String
        Dim oDataTable As DataTable
        ' Culture settings that separate the short date with dashes are rewritten with slashes, so
        ' both date boxes always use the slash format the form expects.
        cutofenddateTxt.Text = Now.ToShortDateString.Replace("-", "/")
        invoicedateTxt.Text = Now.ToShortDateString.Replace("-", "/")
        sSql = "SELECT pb.* FROM project_bill pb WHERE pb.project_id = '" & Session("pid") & "'"
        oReader = oSqlNative.ExecuteSqlReader(sSql)

        If oReader.HasRows Then
            oReader.Read()
            ' The save handler reads projBillId and exits when it is empty. A row must therefore
            ' have been read here on an earlier request before options can be saved.
            Me.ViewState.Add("projBillId", oReader("project_bill_id"))
            ' Appending "" turns a database null into an empty string. Any unrecognised method
            ' text, including null, falls through to HourlyRate.
            Select Case oReader("invoice_method") & ""
                Case "Stipulated Sum"
                    InvoiceMethodLst.SelectedValue = "ss"
                Case "Multiple of DSE/DPE"
                    InvoiceMethodLst.SelectedValue = "mod/DPE"
                Case "Percent of Construction"
                    InvoiceMethodLst.SelectedValue = "poc"
                Case "Unit Cost"
                    InvoiceMethodLst.SelectedValue = "UnitCost"
                Case Else
                    InvoiceMethodLst.SelectedValue = "HourlyRate"
            End Select
            ' hdnInvMethod copies the list's value so client script can see which method was
            ' loaded.
            hdnInvMethod.Value = InvoiceMethodLst.SelectedValue
            ' Any stored value other than "0" checks the box. A null flag_cap becomes "" and so
            ' also counts as capped.
            If (oReader("flag_cap") & "") <> "0" Then
                hourlyCapChk.Checked = True
            Else
                hourlyCapChk.Checked = False
            End If
            hourlyAmountTxb.Text = oReader("hourly_cap_amount") & ""
            hourlySlpAdjLst.SelectedValue = oReader("adjustment_type") & ""
            hourlyAdjbyLst.SelectedValue = oReader("adjustment_by") & ""
            hourlyApplytoLst.SelectedValue = oReader("adjustment_apply_to") & ""
            hourlyAdjTxb.Text = oReader("adjustment_amount") & ""
            hourlyAdjDescTxb.Text = oReader("adjustment_description") & ""
            ''-----------Get budget fee--------------
            oDataTable = New DataTable
            ' The budget table feeds three controls: the stipulated-sum amount here, the unit-cost
            ' amount and the hidden budget-fee type further down. Each read first checks that the
            ' table has at least one row.
            oDataTable = Invoice.gf_GetProjBudDetails()
            If Not oDataTable Is Nothing AndAlso oDataTable.Rows.Count > 0 Then
                ssamountTxb.Text = oDataTable.Rows(0).Item("ssTotalBudFee").ToString()
            End If
            ssAdjbyLst.SelectedValue = oReader("adjustment_by") & ""
            ssApplytoLst.SelectedValue = oReader("adjustment_apply_to") & ""
            ssAdjTxb.Text = oReader("adjustment_amount") & ""
            ssAdjDescTxb.Text = oReader("adjustment_description") & ""

            modAdjLst.SelectedValue = oReader("adjustment_type") & ""
            modAdjbyLst.SelectedValue = oReader("adjustment_by") & ""
            modApplytoLst.SelectedValue = oReader("adjustment_apply_to") & ""
            modAmountTxb.Text = oReader("adjustment_amount") & ""
            modAdjDescTxb.Text = oReader("adjustment_description") & ""

            If (oReader("flag_cap") & "") <> "0" Then
                modcapChk.Checked = True
            Else
                modcapChk.Checked = False
            End If
            modLst.SelectedValue = oReader("dsedpe_type") & ""
            modrateTxb.Text = oReader("dsedpe_rate") & ""

            pocAdjbyLst.SelectedValue = oReader("adjustment_by") & ""
            pocApplyLst.SelectedValue = oReader("adjustment_apply_to") & ""
            pocAdjTxb.Text = oReader("adjustment_amount") & ""
            pocDescTxb.Text = oReader("adjustment_description") & ""
            pocfeeTxb.Text = oReader("poc_fees_clc") & ""
            ' poc_percent is stored as a fraction and shown as a percent. For example, 0.05 is
            ' displayed as 5.
            If IsNumeric(oReader("poc_percent") & "") Then pocPercentTxb.Text = oReader("poc_percent") * 100
            pocValueTxb.Text = oReader("poc_value") & ""
            ''----------Bind UnitCostAmount--------
            If Not oDataTable Is Nothing AndAlso oDataTable.Rows.Count > 0 Then
                unitcostamountTxb.Text = oDataTable.Rows(0).Item("TotalBudFee").ToString()
            End If
            unitcostAdjbyLst.SelectedValue = oReader("adjustment_by") & ""
            unitcostApplyLst.SelectedValue = oReader("adjustment_apply_to") & ""
            unitcostAdjTxt.Text = oReader("adjustment_amount") & ""
            unitcostDescTxt.Text = oReader("adjustment_description") & ""

            unitcostRateLst.SelectedValue = oReader("unit_cost_units") & ""
            ' Both unit lists select the same unit_cost_units value, so the rate and size lists
            ' always start on the same unit.
            unitcostsizeLst.SelectedValue = oReader("unit_cost_units") & ""
            unitcostrateTxb.Text = oReader("unit_cost_rate") & ""
            unitcostsizeTxb.Text = oReader("unit_cost_size") & ""

            pmarkupLst.SelectedValue = oReader("expense_markup_by") & ""
            expmarkupTxb.Text = oReader("expense_markup_amount") & ""

            cmbShow.SelectedValue = oReader("show_optional_report") & ""

            If (oReader("flag_include_statement") & "") <> "0" Then
                includeStatementChk.Checked = True
            Else
                includeStatementChk.Checked = False
            End If

            If (oReader("flag_show_retainer") & "") <> "0" Then
                showretainerChk.Checked = True
            Else
                showretainerChk.Checked = False
            End If

            If (oReader("flag_show_fee_calc") & "") <> "0" Then
                showfeeCalculationChk.Checked = True
            Else
                showfeeCalculationChk.Checked = False
            End If

            ' A nonzero invoice_balance_due selects "invoice total"; zero or null selects "project
            ' balance". ContinueBtn_Click and the save handler read the invoice-total radio back.
            If (oReader("invoice_balance_due") & "") <> "0" Then
                showinvoicetotalRdo.Checked = True
            Else
                showprojectbalanceRdo.Checked = True
            End If


            ' Only an exact "0" selects RTF. Any other value, including null, selects PDF.
            If (oReader("invoice_output") & "") = "0" Then
                rtfRdo.Checked = True
            Else
                PdfRdo.Checked = True
            End If


            ' A database null is not Nothing, so this test passes for a null column too, and the
            ' template list receives that value's text.
            If Not IsNothing(oReader("invoice_report")) Then invoicetemplateLst.SelectedValue = oReader("invoice_report").ToString

            invoicemessageTxt.Text = oReader("invoice_message") & ""
            If (oReader("flag_invoice_msg_top") & "") <> "0" Then
                displayattopChk.Checked = True
            Else
                displayattopChk.Checked = False
            End If

            invoicetitleTxt.Text = oReader("invoice_title") & ""

            If Not oDataTable Is Nothing AndAlso oDataTable.Rows.Count > 0 Then
                ' BudByPerc goes to a hidden field, so client script can tell how the budget fee
                ' was set.
                hdnBudFeeType.Value = oDataTable.Rows(0).Item("BudByPerc") & ""
            End If

        End If

    End Sub
    ''' <summary>
    ''' Binds the project's top-level job codes to gridDetails. Only rows with no parent are
    ''' included, sorted by sort_order. ISNULL turns missing tax and cap settings into 0, so each
    ''' grid column always gets a number.
    ''' </summary>
    Private Sub fp_FillDetailGrid()
        ' Fills the project Job Code 
        Try
            Dim oSqlNative As New SQLNative()
            Dim oDataTable As New DataTable
            Dim sSql As String
            sSql = "SELECT p.project_job_code_id, job_code_name, ISNULL(tax_slipspecific_rate, 0) As tax_slipspecific_rate, ISNULL(tax_tworates_userate1, 0) As tax_tworates_userate1, ISNULL(tax_tworates_userate2, 0) As tax_tworates_userate2, " &
                   "ISNULL(flag_cap,0) As flag_cap " &
                   "FROM project_job_code p WHERE p.ol_client_id = " & Session("gs_ol_client") &
                   "  AND p.project_id = '" & Session("pid") & "' AND p.parent_id IS NULL " &
                   "ORDER BY p.sort_order Asc"
            ' The query runs on the SqlConnection stored in Session("cnGlobal"), so that
            ' connection must exist in the session.
            oDataTable = gf_GetDataTable2(CType(Session.Item("cnGlobal"), SqlConnection), sSql)

            gridDetails.DataSource = oDataTable
            gridDetails.DataBind()

            fp_SetCtrlVals()
        Catch ex As Exception
            ' Any exception, whether in the query, the bind or fp_SetCtrlVals, ends the method
            ' without a message. In that case the grid and controls may be left only partly
            ' filled.
            Exit Sub
        End Try
    End Sub
    ''' <summary>
    ''' finalizeInvoice returns True on success. The draft buttons are hidden then, and on failure
    ''' they stay visible so the draft can still be viewed, deleted or finalized.
    ''' </summary>
    Protected Sub FinalizeBtn_Click(sender As Object, e As EventArgs) Handles FinalizeBtn.Click
        Dim strError As String = ""
        Dim gProjectId As String = Guid.Parse(CStr(Session("pid"))).ToString
        If (Invoice.finalizeInvoice(gProjectId, strError) = True) Then
            ' After a successful finalize, the billing color is recalculated for the client whose
            ' id is in Session("clientid").
            Contact.gf_BillingColor(Session.Item("clientid").ToString())
            ViewDraftBtn.Visible = False
            DeleteDraftBtn.Visible = False
            FinalizeBtn.Visible = False
        Else
            ViewDraftBtn.Visible = True
            DeleteDraftBtn.Visible = True
            FinalizeBtn.Visible = True
        End If
    End Sub
    ''' <summary>
    ''' Builds an Invoice from the form and asks gf_CreateInvoice to make a draft. The method name
    ''' in the list's displayed text picks which panel supplies the adjustment, cap and rate values.
    ''' </summary>
    Protected Sub ContinueBtn_Click(sender As Object, e As EventArgs) Handles ContinueBtn.Click
        Dim cutoffstart As Date
        Dim invoicmethod As String
        Dim fromdate As Boolean
        Dim oInvoice As New Invoice

        invoicmethod = "Project Balance"
        fromdate = False
        ' fromdate records whether the user gave a start cut-off. Without one, the start falls
        ' back to 01/01/2000 so every earlier slip is still covered.
        If IsDate(hdncutofstartdate.Value.Trim()) Then
            fromdate = True
            cutoffstart = CType(hdncutofstartdate.Value.Trim(), Date)
        Else
            cutoffstart = CType("01/01/2000", Date)
        End If


        If showinvoicetotalRdo.Checked Then
            invoicmethod = "Invoice Total"
        End If

        ' Non-numeric entries are replaced with 0 before they are read below, so the later
        ' conversions never receive text such as "abc".
        If IsNumeric(hourlyAmountTxb.Text) = False Then
            hourlyAmountTxb.Text = 0
        End If

        If IsNumeric(expmarkupTxb.Text) = False Then
            expmarkupTxb.Text = 0
        End If

        If IsNumeric(hourlySlpAdjLst.Text) = False Then
            hourlySlpAdjLst.Text = 0
        End If
        If IsNumeric(expmarkupTxb.Text.Trim) = False Then
            expmarkupTxb.Text = 0
        End If
        oInvoice.project_id = Guid.Parse(Session("pid").ToString)
        oInvoice.ol_client_id = Session("gs_ol_client")
        oInvoice.cutOffStart = cutoffstart
        ' The end cut-off and invoice date come from hidden fields, not from the visible date
        ' boxes filled in fp_SetCtrlVals. Client script must copy the dates into these fields
        ' before the postback.
        oInvoice.cutOffEnd = hdncutofenddate.Value
        oInvoice.invoice_date = gf_GetMeDate(hdninvoicedate.Value)
        ' SelectedItem.ToString gives the item's text, such as "Stipulated Sum". That text, not
        ' the short list value, is matched by the Select Case below.
        oInvoice.invoice_method = InvoiceMethodLst.SelectedItem.ToString
        oInvoice.user_id = Guid.Parse(Session("gs_user_id").ToString)
        oInvoice.expenseMarkup = expmarkupTxb.Text.Trim
        oInvoice.expense_markup_by = pmarkupLst.SelectedValue
        Select Case (oInvoice.invoice_method)
            Case "Stipulated Sum"
                oInvoice.adjustmentBy = ssAdjbyLst.SelectedItem.ToString
                oInvoice.adjustmentApplyTo = ssApplytoLst.SelectedValue
                ' IIf keeps the trimmed text when it is numeric and uses 0 otherwise. For example,
                ' "12.5" passes through and "" becomes 0.
                oInvoice.adjustmentValue = IIf(IsNumeric(ssAdjTxb.Text.Trim), ssAdjTxb.Text.Trim, 0)
                oInvoice.cap = 0
                oInvoice.capAmount = 0
            Case "Multiple of DSE/DPE"
                oInvoice.adjustmentBy = modAdjbyLst.SelectedItem.ToString
                oInvoice.adjustmentMethod = modAdjLst.SelectedValue
                oInvoice.adjustmentApplyTo = modApplytoLst.SelectedValue
                oInvoice.adjustmentValue = IIf(IsNumeric(modAdjVal.Text.Trim), modAdjVal.Text.Trim, 0)
                ' In VB, True converts to -1, so -1 * Checked gives 1 for a checked box and 0 for
                ' an unchecked one.
                oInvoice.cap = -1 * modcapChk.Checked
                oInvoice.capAmount = IIf(IsNumeric(modAmountTxb.Text.Trim), modAmountTxb.Text.Trim, 0)
                oInvoice.dpesMult = IIf(IsNumeric(modrateTxb.Text.Trim), modrateTxb.Text.Trim, 0)
                oInvoice.dpesType = modLst.SelectedItem.ToString
            Case "Percent of Construction"
                oInvoice.adjustmentBy = pocAdjbyLst.SelectedItem.ToString
                oInvoice.adjustmentApplyTo = pocApplyLst.SelectedValue
                oInvoice.adjustmentValue = IIf(IsNumeric(pocAdjTxb.Text.Trim), pocAdjTxb.Text.Trim, 0)
                oInvoice.cap = 0
                oInvoice.capAmount = 0
            Case "Unit Cost"
                oInvoice.adjustmentBy = unitcostAdjbyLst.SelectedItem.ToString
                oInvoice.adjustmentApplyTo = unitcostApplyLst.SelectedValue
                oInvoice.adjustmentValue = IIf(IsNumeric(unitcostAdjTxt.Text.Trim), unitcostAdjTxt.Text.Trim, 0)
                oInvoice.cap = 0
                oInvoice.capAmount = 0
            ' Every method name not listed above uses the hourly panel, which matches the
            ' HourlyRate default in fp_SetCtrlVals.
            Case Else
                oInvoice.adjustmentBy = hourlyAdjbyLst.SelectedItem.ToString
                oInvoice.adjustmentMethod = hourlySlpAdjLst.SelectedValue
                oInvoice.adjustmentApplyTo = hourlyApplytoLst.SelectedValue
                oInvoice.adjustmentValue = IIf(IsNumeric(hourlyAdjTxb.Text.Trim), hourlyAdjTxb.Text.Trim, 0)
                oInvoice.cap = -1 * hourlyCapChk.Checked
                oInvoice.capAmount = IIf(IsNumeric(hourlyAmountTxb.Text.Trim), hourlyAmountTxb.Text.Trim, 0)

        End Select

        ' 0 means a draft was created and 1 means a draft already existed; both leave the draft
        ' buttons showing. Any other result shows no message and leaves the buttons as they were.
        Dim result As Integer = Invoice.gf_CreateInvoice(True, oInvoice, fromdate, showretainerChk.Checked, displayattopChk.Checked, "", False, True)

        If result = 0 Then
            Alert.Show("Invoice created successfully")
            ViewDraftBtn.Visible = True
            DeleteDraftBtn.Visible = True
            FinalizeBtn.Visible = True
        ElseIf result = 1 Then
            Alert.Show("Draft Invoice already there")
            ViewDraftBtn.Visible = True
            DeleteDraftBtn.Visible = True
            FinalizeBtn.Visible = True
        End If

    End Sub
    ''' <summary>
    ''' Writes each grid row's txtRate text to the console output. Nothing is saved and the page
    ''' response does not change.
    ''' </summary>
    Private Sub btntaxOk_Click(sender As Object, e As EventArgs) Handles btntaxOk.Click

        Dim result As String = ""
        Dim newtax As String = ""

        For Each row As GridViewRow In gridDetails.Rows

            Console.Write(CType(row.FindControl("txtRate"), TextBox).Text)

        Next


    End Sub
    ''' <summary>
    ''' Recomputes tax1, tax2, their flags and total_with_tax for each of the project's qualifying
    ''' time and expense slips. It uses the project_bill tax method and the per-job-code tax
    ''' settings, and exits at once if the project has no project_bill row.
    ''' </summary>
    Protected Sub btntaxdone_Click(sender As Object, e As EventArgs) Handles btntaxdone.Click
        Dim oSqlNative As New SQLNative()
        Dim sngTotWithTax As Decimal
        Dim oTEItem As Time_Expense
        Dim sSql As String
        Dim dtTaxValues As New DataTable
        Dim dtTime_Expense As New DataTable
        Dim dtProjectJobCode As New DataTable
        Dim sngTax1 As Decimal
        Dim sngTax2 As Decimal
        Dim TaxVal(5) As String

        sSql = "SELECT tax_method, tax_rate1, tax_rate2, tax_rate_time, tax_rate_exp " &
                           "FROM project_bill WHERE project_id = '" & Session.Item("pid") & "'" &
                           " AND ol_client_id = " & Session.Item("gs_ol_client") & ""
        dtTaxValues = oSqlNative.ExecuteSqlDatatable(sSql)
        If Not dtTaxValues Is Nothing AndAlso dtTaxValues.Rows.Count > 0 Then
            ' TaxVal holds, in order, the tax method, rate 1, rate 2, the time-slip rate and the
            ' expense-slip rate, taken from the SELECT column order.
            TaxVal(0) = dtTaxValues.Rows(0).Item(0).ToString()
            TaxVal(1) = dtTaxValues.Rows(0).Item(1).ToString()
            TaxVal(2) = dtTaxValues.Rows(0).Item(2).ToString()
            TaxVal(3) = dtTaxValues.Rows(0).Item(3).ToString()
            TaxVal(4) = dtTaxValues.Rows(0).Item(4).ToString()
        Else
            Exit Sub
        End If

        sSql = "SELECT PJC.project_job_code_id, PJC.tax_tworates_userate1, PJC.tax_tworates_userate2, PJC.tax_slipspecific_rate " &
               "FROM project_job_code PJC WHERE project_id = '" & Session.Item("pid") & "' " &
               " AND ol_client_id = " & Session.Item("gs_ol_client") & " "
        dtProjectJobCode = oSqlNative.ExecuteSqlDatatable(sSql)

        sSql = "SELECT t.time_expense_id, t.tax1, t.tax2, t.charge_status_id, t.slip_type_id, t.rate_type_id, t.hours, t.bill_rate, " &
               "t.flag_tax1, t.tax1, t.flag_tax2, t.tax2, t.total, t.job_code_id " &
               "FROM time_expense t WHERE project_id = '" & Session.Item("pid") & "' " &
               " AND ol_client_id = " & Session.Item("gs_ol_client") & " AND " &
               "(completion_image LIKE '%slip_complete%' OR completion_image LIKE '%slip_approved%' OR completion_image LIKE '%slip_incomplete.png%')"

        dtTime_Expense = oSqlNative.ExecuteSqlDatatable(sSql)
        If Not dtTime_Expense Is Nothing AndAlso dtTime_Expense.Rows.Count > 0 Then
            For row As Integer = 0 To dtTime_Expense.Rows.Count - 1
                Dim tmr As DataRow = dtTime_Expense.Rows(row)

                oTEItem = New Time_Expense()

                ' A numeric project rate replaces the slip's own tax1. The slip's stored value is
                ' used only when the project rate is not numeric, and 0 when neither is numeric.
                If IsNumeric(TaxVal(1)) Then
                    sngTax1 = CDec(TaxVal(1))
                Else
                    sngTax1 = IIf(IsNumeric(tmr.Item("tax1").ToString()), tmr.Item("tax1"), 0)
                End If
                If IsNumeric(TaxVal(2)) Then
                    sngTax2 = CDec(TaxVal(2))
                Else
                    sngTax2 = IIf(IsNumeric(tmr.Item("tax2").ToString()), tmr.Item("tax2"), 0)
                End If

                ' A tax method other than the four listed matches no case, so no tax field on the
                ' item is set here.
                Select Case TaxVal(0)
                    Case "no_tax"
                        oTEItem.tax1 = 0
                        oTEItem.tax2 = 0
                        oTEItem.flag_tax1 = 0
                        oTEItem.flag_tax2 = 0
                    Case "flat_rate"
                        oTEItem.tax1 = sngTax1
                        oTEItem.flag_tax1 = 1
                        oTEItem.flag_tax2 = 0
                    Case "slip_specific"
                        ' A slip whose job code matches no row is skipped.
                        If dtProjectJobCode.Select("project_job_code_id = '" & tmr.Item("job_code_id").ToString & "'").Length = 0 Then Continue For
                        Dim JobcodeRow As DataRow = dtProjectJobCode.Select("project_job_code_id = '" & tmr.Item("job_code_id").ToString & "'")(0)
                        ' A numeric job-code rate above zero is used directly. For example, a
                        ' job-code rate of 0.07 sets tax1 to 0.07 whatever the slip type.
                        If Not (IsNumeric(JobcodeRow.Item("tax_slipspecific_rate") & "") AndAlso JobcodeRow.Item("tax_slipspecific_rate") > 0) Then
                            ' Without a positive job-code rate, a slip_type_id of 1 takes
                            ' tax_rate_time and any other slip type tax_rate_exp.
                            If (tmr.Item("slip_type_id") & "" = 1) Then
                                oTEItem.tax1 = IIf(IsNumeric(TaxVal(3)), TaxVal(3), 0)
                            Else
                                oTEItem.tax1 = IIf(IsNumeric(TaxVal(4)), TaxVal(4), 0)
                            End If
                        Else
                            oTEItem.tax1 = IIf(IsNumeric(JobcodeRow.Item("tax_slipspecific_rate")), JobcodeRow.Item("tax_slipspecific_rate"), 0)
                        End If

                        oTEItem.tax2 = 0
                        oTEItem.flag_tax1 = 1
                        oTEItem.flag_tax2 = 0
                    Case "two_rates"
                        ' A slip with no job code, or one whose job code is not among the
                        ' project's job codes, is skipped and not updated.
                        If IsDBNull(tmr.Item("job_code_id")) OrElse dtProjectJobCode.Select("project_job_code_id = '" & tmr.Item("job_code_id").ToString & "'").Length = 0 Then Continue For
                        Dim JobcodeRow As DataRow = dtProjectJobCode.Select("project_job_code_id = '" & tmr.Item("job_code_id").ToString & "'")(0)
                        ' Each of the job code's two flags decides on its own whether that rate
                        ' applies. A flag of 1 copies the project rate and sets the matching tax
                        ' flag; any other value zeroes both.
                        If JobcodeRow.Item("tax_tworates_userate1") = 1 Then
                            oTEItem.tax1 = sngTax1
                            oTEItem.flag_tax1 = 1
                        Else
                            oTEItem.tax1 = 0
                            oTEItem.flag_tax1 = 0
                        End If
                        If JobcodeRow.Item("tax_tworates_userate2") = 1 Then
                            oTEItem.tax2 = sngTax2
                            oTEItem.flag_tax2 = 1
                        Else
                            oTEItem.tax2 = 0
                            oTEItem.flag_tax2 = 0
                        End If
                End Select

                ' A slip_type_id of 1 with charge_status_id 0 totals 0. Rate type 1 multiplies
                ' hours by bill rate (2.5 hours at 100 gives 250), and rate type 2 uses bill_rate
                ' as a flat total.
                If (tmr.Item("charge_status_id") = 0 And tmr.Item("slip_type_id") = 1) Then
                    oTEItem.total = 0
                    sngTotWithTax = 0
                ElseIf ((tmr.Item("rate_type_id") & "" <> "" AndAlso tmr.Item("rate_type_id") = 1) And tmr.Item("hours") & "" <> "") And (tmr.Item("bill_rate") & "" <> "") Then
                    oTEItem.total = tmr.Item("hours") * tmr.Item("bill_rate")
                ElseIf (tmr.Item("rate_type_id") & "" <> "" AndAlso tmr.Item("rate_type_id") = 2) And (tmr.Item("bill_rate") & "" <> "") Then
                    oTEItem.total = tmr.Item("bill_rate")
                End If
                ' The tax1 branch uses the slip's stored total. For example, a rate of 0.08 on a
                ' stored total of 250 gives 20, and with that 20 total_with_tax becomes 270.
                If (tmr.Item("flag_tax1") & "" <> "" And tmr.Item("tax1") & "" <> "" And (TaxVal(0) & "" <> "" And TaxVal(0) & "" <> "no_tax")) Then
                    sngTotWithTax = (oTEItem.tax1 * tmr.Item("total"))
                ElseIf (tmr.Item("flag_tax2") & "" <> "" And tmr.Item("tax2") & "" <> "" And (TaxVal(0) & "" <> "")) AndAlso (TaxVal(0) & "" = "two_rates") Then
                    sngTotWithTax += oTEItem.tax2 * oTEItem.total
                End If
                oTEItem.total_with_tax = tmr.Item("total") + sngTotWithTax
                ' The slip is updated by its id, in its tax columns only (its other columns keep
                ' their values).
                oTEItem.time_expense_id = tmr.Item("time_expense_id")
                oTEItem.ParamList = New ArrayList({"time_expense_id", "tax1", "tax2", "flag_tax1", "flag_tax2", "total_with_tax"})
                ' Each slip is saved as soon as its values are computed, so an exception partway
                ' through leaves earlier slips already updated.
                oTEItem.CreateUpdateTimeExpense(True, False)

                tmr = Nothing
            Next
        End If

    End Sub
    ''' <summary>
    ''' Only the first draft invoice found is deleted. With no draft, noDraftLeft stays True and the
    ''' buttons are hidden, which matches the no-draft state.
    ''' </summary>
    Private Sub DeleteDraftBtn_Click(sender As Object, e As EventArgs) Handles DeleteDraftBtn.Click
        'check if there is any draft invoice
        Dim noDraftLeft As Boolean
        Dim oReader As SqlDataReader
        Dim oSqlNative As New SQLNative()
        Dim sSql As String
        noDraftLeft = True
        sSql = "SELECT invoice_id from invoice WHERE project_id = '" & Session("pid") & "' AND flag_draft = 1"
        oReader = oSqlNative.ExecuteSqlReader(sSql)
        If oReader.HasRows Then
            oReader.Read()
            ' deleteAnyInvoice's Boolean result becomes noDraftLeft. When it returns False, the
            ' draft buttons stay visible.
            noDraftLeft = Invoice.deleteAnyInvoice(oReader(0).ToString, Session("pid").ToString, Session("gs_ol_client").ToString, True)
        End If

        If noDraftLeft Then
            ViewDraftBtn.Visible = False
            DeleteDraftBtn.Visible = False
            FinalizeBtn.Visible = False
        End If
    End Sub
    Protected Sub ViewDraftBtn_Click(sender As Object, e As EventArgs) Handles ViewDraftBtn.Click
        ' The review page path is stored under CalledFrom for the pages that read that session
        ' key.
        Session.Item("CalledFrom") = "Billing/InvReview.aspx"
        ' The draft is shown in the Report Center's viewer, handed over by its number as the other invoice prints do.
        Using cmd As New SqlCommand("SELECT invoice_number FROM invoice WHERE project_id = @pid AND flag_draft = 1", Session("cnGlobal"))
            cmd.Parameters.AddWithValue("@pid", Guid.Parse(CStr(Session("pid"))))
            Invoice.gf_BulkPreviewInvoice({CStr(cmd.ExecuteScalar())})
        End Using
    End Sub

    ''' <summary>
    ''' Save: the invoice options on the form go back into the project's project_bill row (the
    ''' reverse of fp_SetCtrlVals), and the form is loaded again from it.
    ''' </summary>
    Protected Sub lnkSaveInvOpts_ServerClick(ByVal sender As Object, ByVal e As EventArgs) Handles lnkSaveInvOpts.ServerClick
        ' projBillId is set only by fp_SetCtrlVals when a project_bill row exists. Without it
        ' there is no row to update, so nothing is saved.
        Dim billID As String = Convert.ToString(Me.ViewState("projBillId"))
        If billID = "" Then Exit Sub
        Dim obj As New project_bill
        Select Case InvoiceMethodLst.SelectedValue
            Case "ss"
                obj.invoice_method = "Stipulated Sum"
                ' The stipulated-sum, percent-of-construction and unit-cost panels have no
                ' adjustment-type list of their own, so the hourly panel's list is passed as the
                ' type list for these methods.
                ProjectOptions.lf_SetAdjustment(obj, hourlySlpAdjLst, ssAdjbyLst, ssApplytoLst, ssAdjTxb, ssAdjDescTxb)
            Case "mod/DPE"
                obj.invoice_method = "Multiple of DSE/DPE"
                ProjectOptions.lf_SetAdjustment(obj, modAdjLst, modAdjbyLst, modApplytoLst, modAmountTxb, modAdjDescTxb)
                obj.flag_cap = If(modcapChk.Checked, 1, 0)
                obj.dsedpe_type = modLst.SelectedValue
                ' Val reads the leading number and ignores the rest. For example, "1.5x" gives 1.5
                ' and "abc" gives 0, so the numeric fields are always filled.
                obj.dsedpe_rate = Val(modrateTxb.Text)
            Case "poc"
                obj.invoice_method = "Percent of Construction"
                ProjectOptions.lf_SetAdjustment(obj, hourlySlpAdjLst, pocAdjbyLst, pocApplyLst, pocAdjTxb, pocDescTxb)
                obj.poc_value = Val(pocValueTxb.Text)
            Case "UnitCost"
                obj.invoice_method = "Unit Cost"
                ProjectOptions.lf_SetAdjustment(obj, hourlySlpAdjLst, unitcostAdjbyLst, unitcostApplyLst, unitcostAdjTxt, unitcostDescTxt)
                obj.unit_cost_units = unitcostRateLst.SelectedValue
                obj.unit_cost_rate = Val(unitcostrateTxb.Text)
                obj.unit_cost_size = Val(unitcostsizeTxb.Text)
            Case Else
                obj.invoice_method = "Hourly Rate"
                ProjectOptions.lf_SetAdjustment(obj, hourlySlpAdjLst, hourlyAdjbyLst, hourlyApplytoLst, hourlyAdjTxb, hourlyAdjDescTxb)
                obj.flag_cap = If(hourlyCapChk.Checked, 1, 0)
                obj.hourly_cap_amount = Val(hourlyAmountTxb.Text)
        End Select
        ' The markup-by value and the optional-report choice are written only when numeric.
        ' Otherwise the object's existing values are left as they are.
        If IsNumeric(pmarkupLst.SelectedValue) Then obj.expense_markup_by = CShort(pmarkupLst.SelectedValue)
        obj.expense_markup_amount = Val(expmarkupTxb.Text)
        If IsNumeric(cmbShow.SelectedValue) Then obj.show_optional_report = CShort(cmbShow.SelectedValue)
        obj.flag_include_statement = If(includeStatementChk.Checked, 1, 0)
        obj.flag_show_retainer = If(showretainerChk.Checked, 1, 0)
        obj.flag_show_fee_calc = If(showfeeCalculationChk.Checked, 1, 0)
        obj.invoice_balance_due = If(showinvoicetotalRdo.Checked, 1, 0)
        obj.invoice_output = If(rtfRdo.Checked, 1, 0)
        obj.invoice_message = invoicemessageTxt.Text
        obj.flag_invoice_msg_top = If(displayattopChk.Checked, 1, 0)
        obj.invoice_title = invoicetitleTxt.Text
        obj.Update_project_bill(Guid.Parse(billID))
        ' Reloading from the row after the update shows the saved values as the stored column text
        ' maps back to each control.
        fp_SetCtrlVals()
    End Sub
End Class
