' Shows a contact's financial transactions in a paged, sortable grid, with project and date
' filters, column totals and the contact's account balance. Page_Load first checks the session,
' then sets the balance to finalized invoice totals minus the amount paid. On first load it
' restores the saved sort order, fills the project filter, binds the grid and fills the project
' list; on later postbacks it rebinds only when the grid raised the postback. fp_fillgrid builds
' the query from the filters and the ViewState sort, sums four amount columns into page fields and
' binds, and the footer handler then displays those sums, so they must be set before DataBind. The
' sort handler stores the order in ViewState and in per-user settings as
' "column|cssclass|orderby", which fp_getGridSortOrder reads back.
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Microsoft.VisualBasic
Public Class Contact_Transaction
    Inherits Page

    ''' <summary>
    ''' Set on every request in Page_Load (finalized invoice total minus total paid); it stays 0
    ''' when no contact is in session, and it feeds the footer link and the hidden refund value.
    ''' </summary>
    Dim fd_Acct_Balance As Decimal = 0
    ''' <summary>
    ''' These four totals are filled by fp_fillgrid and read only in the footer branch of
    ''' ItemDataBound; a new page object starts them at 0, and they stay 0 when the query returns no
    ''' rows.
    ''' </summary>
    Private fd_payment As Decimal = 0
    Private fd_Retainer As Decimal = 0
    Private fd_Credit As Decimal = 0
    Private fd_Refund As Decimal = 0
    ''' <summary>
    ''' Used only by fp_FillTransactionFilters; the other query builders declare their own local
    ''' ls_sql, which hides this field.
    ''' </summary>
    Dim ls_sql As String = ""

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A session whose stored ID differs from the current session ID gets the timeout message,
        ' and Response.End stops the request, so nothing below runs for it.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        ' call function that sets up hidden fields for java script
        JS.RegisterHiddenField("hdnFlavor", gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        ' get total paid for contact
        If Session("ContactId") IsNot Nothing Then
            ' The ContactId session value must be a GUID string, or the Guid constructor throws.
            Dim lUID_Contact As New Guid(Session("ContactId").ToString)
            Dim ld_TotalPaid As Decimal = Contact.gf_ContactTotalPaid(lUID_Contact, 1)
            Dim ls_sql As String = "SELECT  SUM(ROUND(isnull( I.invoice_amount,0),2)) " & _
                                    "  " & _
                                    "FROM 	invoice I " & _
                                    " WHERE  I.contact_id ='" & Session("ContactId").ToString & "' AND I.flag_finalized =1"
            ' A NULL sum becomes "" after the concatenation, and Val turns that into 0. For
            ' example, finalized invoices of 1200.50 with 1000 paid give a balance of 200.50.
            Dim ld_invoiceTotal As Double = Val(mdlData.gf_ExecuteQueryScalar(ls_sql, Session("cnGlobal")) & "")
            fd_Acct_Balance = ld_invoiceTotal - ld_TotalPaid
        End If
        If Not IsPostBack Then
            ' The flag at position 41 of the session SecContact value sets hdnCanCreateTran; the
            ' Boolean is stored in the field as the text "True" or "False".
            If Session("SecContact")(41).ToString = "1" Then
                hdnCanCreateTran.Value = True
            Else
                hdnCanCreateTran.Value = False
            End If
            ' Order matters here: the saved sort must be in ViewState("OrderBy") and the project
            ' filter must be filled before fp_fillgrid appends the ORDER BY and reads
            ' SelectedIndex.
            fp_getGridSortOrder()
            fp_FillTransactionFilters()
            fp_fillgrid()
            'Project dropdown for search
            fp_fillActiveProjects()
            If Session("ContactId") IsNot Nothing Then
                hdncontactid.Value = Session("ContactId").ToString()
                AOCulture.gf_SaveUserPageView(Me, LorleNia.Security.SecModules.Contacts, "Contact_Transaction", Session("Contactid"))
            End If
        Else
            ' Only a postback whose source parameter equals "Transaction" rebinds here; filter,
            ' paging and sort postbacks rebind in their own handlers.
            If Page.Request.Params.Get(postEventSourceID) = "Transaction" Then
                'If the source of the post back is from the transaction grid
                fp_fillgrid()
            End If
        End If
        ' Runs on first load and on every postback, so the hidden refund amount always holds this
        ' request's balance.
        hdnrefundamount.Value = fd_Acct_Balance
        ' AndAlso keeps the Guid from being built when no contact is in session; the hidden flag
        ' is 1 only when the unpaid-invoice check returns True.
        If Session("ContactId") IsNot Nothing AndAlso Invoice.gf_CheckForUnpaidInvoicesForContact(New Guid(Session("ContactId").ToString)) Then
            hdnrefunmsg.Value = 1
        Else
            hdnrefunmsg.Value = 0
        End If
        AOCulture.gf_AddDateFormatAndCurrencyInfo(Me)
    End Sub
    ''' <summary>
    ''' Lists each project that has transactions for this contact and client, ordered by "number:
    ''' name", for the filter dropdown.
    ''' </summary>
    Private Sub fp_FillTransactionFilters()
        ' With no contact, both tests are False (Nothing & "" is ""), so the dropdown is left
        ' unfilled.
        If (Session("ContactId") Is Nothing) = False OrElse Session("ContactId") & "" <> "" Then
            ls_sql = "SELECT DISTINCT P.project_number + ': ' + P.project_name as project,T.project_id " & _
                "FROM transaction_table T INNER JOIN project P ON T.project_id = p.project_id WHERE T.contact_id = '" & Session("ContactId").ToString & "' " & _
                "AND T.ol_client_id =  " & CInt(Session("gs_ol_client")) & _
                " ORDER BY P.project_number + ': ' + P.project_name  ASC "
            dd_Transaction_projectfilter.DataSource = gf_GetDataTable2(Session("cnGlobal"), ls_sql)
            dd_Transaction_projectfilter.DataValueField = "project_id"
            dd_Transaction_projectfilter.DataTextField = "project"
            dd_Transaction_projectfilter.DataBind()
            ' The blank entry at index 0 means "all projects"; fp_fillgrid filters only when
            ' SelectedIndex is above 0.
            dd_Transaction_projectfilter.Items.Insert("0", "")
        End If
    End Sub

    Private Sub fp_fillgrid()
        If Session("ContactId") IsNot Nothing Then

            ' Each item lands in one column by type. PAYMENT takes payments, overpayments, and
            ' retainer items paid from the retainer that are not retainer refunds. Retainer is
            ' positive for payments to the retainer or flag values 2 or 3, and negative for flag
            ' 1. For example, a 500 retainer item with flag_payment_from_retainer = 1 and no
            ' refund flag shows 500 in PAYMENT and -500 in Retainer.
            Dim ls_sql As String = "SELECT T.trans_id as Transaction_id,T.trans_no,P.project_name, T.transaction_date, TI.notes, " & _
                     "COALESCE(CASE   WHEN upper( TI.trans_type) = 'RETAINER'  AND  " & _
                     "      T.flag_payment_from_retainer = 1 And  (TI.flag_retainer_refund Is NULL Or TI.flag_retainer_refund = 0)   THEN TI.amount WHEN upper( TI.trans_type) = 'PAYMENT' " & _
                     "or upper( TI.trans_type) = 'OVERPAYMENT' THEN TI.amount ELSE 0 end,0) AS PAYMENT, " & _
                     "COALESCE(CASE WHEN upper( TI.trans_type) = 'CREDIT' THEN TI.amount ELSE 0 end,0) AS CREDIT,  " & _
                     "COALESCE(CASE WHEN upper( TI.trans_type) = 'RETAINER' AND T.flag_payment_to_retainer = 1 " & _
                     "THEN TI.amount WHEN upper(TI.trans_type) = 'RETAINER' AND T.flag_payment_from_retainer = 1 THEN TI.amount * -1 " & _
                     "WHEN upper(TI.trans_type) = 'RETAINER' AND (T.flag_payment_from_retainer = 2 OR T.flag_payment_from_retainer = 3) THEN TI.amount  ELSE 0 " & _
                     "END,0) AS 'Retainer'," & _
                     "COALESCE(CASE WHEN upper( TI.trans_type) = 'REFUND' THEN TI.amount ELSE 0 end,0,0) AS REFUND ,  " & _
                     "T.project_id  FROM [transaction_items] TI " & _
                     "INNER JOIN [transaction_table] T ON T.trans_id = TI.trans_id INNER JOIN " & _
                     "  project P  ON p.project_id =ti.project_id    WHERE T.Contact_id='" & Session("ContactID").ToString & "' AND T.ol_client_id = '" & Session("gs_ol_client").ToString & "' "

            ' Missing or unparseable bounds become wide defaults: an empty or bad From date
            ' becomes 200 years ago; an empty To date becomes 100 years ahead; a bad To date
            ' becomes Date.MaxValue minus 500 years. The converted text is written back into each
            ' textbox.
            Dim l_From_date As Date
            Dim l_To_date As Date
            If Not String.IsNullOrEmpty(TransFilter_FromDate.Text) Then
                TransFilter_FromDate.Text = AOCulture.gf_ConvertToSystemDate(TransFilter_FromDate.Text)
                If Not Date.TryParse(TransFilter_FromDate.Text, l_From_date) Then
                    l_From_date = System.DateTime.Now.AddYears(-200).Date
                End If
            Else
                l_From_date = System.DateTime.Now.AddYears(-200).Date
            End If

            If Not String.IsNullOrEmpty(TransFilter_ToDate.Text) Then
                TransFilter_ToDate.Text = AOCulture.gf_ConvertToSystemDate(TransFilter_ToDate.Text)
                If Not Date.TryParse(TransFilter_ToDate.Text, l_To_date) Then
                    l_To_date = Date.MaxValue.AddYears(-500).Date
                End If
            Else
                l_To_date = System.DateTime.Now.AddYears(100).Date
            End If
            ' The yyyyMMdd invariant format gives SQL Server a date literal that reads the same
            ' under any culture; BETWEEN includes both end dates.
            ls_sql = ls_sql & " AND T.transaction_date BETWEEN '" & l_From_date.ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & "' AND '" & l_To_date.ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & "'"

            If dd_Transaction_projectfilter.SelectedIndex > 0 Then
                ' Doubling single quotes keeps the selected value inside its SQL string literal.
                ls_sql = ls_sql & " AND T.project_id = '" & dd_Transaction_projectfilter.SelectedValue.Replace("'", "''") & "'"
            End If

            ' The ViewState value is appended as is; it comes from the sort handler or
            ' fp_getGridSortOrder, for example "transaction_date" or "trans_no DESC".
            If ViewState("OrderBy") IsNot Nothing Then
                ls_sql += " ORDER BY  " & ViewState("OrderBy") & ""
            End If


            Dim ds_Transaction As DataTable
            ds_Transaction = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), ls_sql)

            If ds_Transaction IsNot Nothing AndAlso ds_Transaction.Rows.Count > 0 Then
                ' The sums cover every filtered row, not just the visible page. Compute returns
                ' DBNull when nothing can be summed, and that case falls back to 0; IIf evaluates
                ' both branches, so Compute runs twice.
                fd_payment = IIf(ds_Transaction.Compute("Sum(payment)", "") IsNot DBNull.Value, ds_Transaction.Compute("Sum(payment)", ""), 0)
                fd_Retainer = IIf(ds_Transaction.Compute("Sum(Retainer)", "") IsNot DBNull.Value, ds_Transaction.Compute("Sum(Retainer)", ""), 0)
                fd_Credit = IIf(ds_Transaction.Compute("Sum(Credit)", "") IsNot DBNull.Value, ds_Transaction.Compute("Sum(Credit)", ""), 0)
                fd_Refund = IIf(ds_Transaction.Compute("Sum(Refund)", "") IsNot DBNull.Value, ds_Transaction.Compute("Sum(Refund)", ""), 0)
            End If

            ' Page index rules: if all rows fit on one page, reset to 0. Otherwise keep the
            ' current index while it is within (rows - 1) \ PageSize, the last page index, and fall
            ' back to the first page when it is not. For example, 45 rows at a page size of 10
            ' gives 44 \ 10 = 4, so indexes 0 to 4 are kept.
            If ds_Transaction IsNot Nothing AndAlso ds_Transaction.Rows.Count <= Me.grid_Transaction.PageSize Then
                'DataBind Current Page Index
                Me.grid_Transaction.CurrentPageIndex = 0
            ElseIf ds_Transaction IsNot Nothing AndAlso Me.grid_Transaction.CurrentPageIndex <= (ds_Transaction.Rows.Count - 1) \ Me.grid_Transaction.PageSize Then
                'DataBind Current Page Index
                Me.grid_Transaction.CurrentPageIndex = Me.grid_Transaction.CurrentPageIndex
            Else
                'DataBind the first page
                Me.grid_Transaction.CurrentPageIndex = 0
            End If

            grid_Transaction.DataSource = Nothing
            grid_Transaction.DataSource = ds_Transaction
            grid_Transaction.DataBind()
        End If
    End Sub
    ''' <summary>
    ''' Header cells get sort tooltips, data rows get a click script chosen by permissions, and the
    ''' footer shows the totals that fp_fillgrid computed before binding.
    ''' </summary>
    Private Sub grid_Transaction_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles grid_Transaction.ItemDataBound
        If e.Item.ItemType = ListItemType.Header Then
            ' Cell i is matched to column i, so the tooltip text follows the column order.
            For i As Integer = 0 To grid_Transaction.Columns.Count - 1
                Dim js As String = "Sort by " & grid_Transaction.Columns(i).HeaderText
                Dim li_header As TableCell = e.Item.Cells(i)
                li_header.ToolTip = js
            Next
        End If
        Select Case e.Item.ItemType
            Case ListItemType.Item, ListItemType.AlternatingItem
                ' All three flags (45, 47 and 49) must be "1" to open the detail window. The first
                ' flag that is not "1" picks the security message: 45 gives "Edit Transaction", 47
                ' "Preview and Print Transaction" and 49 "View Transaction".
                If Session("SecContact")(45).ToString = "1" Then
                    If Session("SecContact")(47).ToString = "1" Then
                        If Session("SecContact")(49).ToString = "1" Then
                            Dim urlAdd As String = "&cancel=Contact_Transaction.aspx&requestFrom=../Contact/ContactEdit.aspx"
                            ' The URL carries the row's transaction and project IDs from its
                            ' hidden fields; the script ends with return false so the image button
                            ' does not post back.
                            Dim js As String = "../Billing/TransactionDetail.aspx?Contact_id=" & _
                            Session("ContactID").ToString & "&TransID=" & CType(e.Item.FindControl("hdntransid"), HiddenField).Value & "&ProjectID=" & CType(e.Item.FindControl("hndprojectid"), HiddenField).Value & "&RQF=CONTACT"
                            Dim win1 As String
                            win1 = "toolbar=no,menubar=no,scrollbars=no,statusbar=no,resizable:no,height= 765 " & _
                            ",width=965,left= 85 ,top= 140 "
                            CType(e.Item.FindControl("cmdEdit"), ImageButton).Attributes.Add("onclick", _
                            "javascript: var Nwnd= window.open('" & js & urlAdd & "', 'TransactionDetail', '" & win1 & "');Nwnd.focus();return false;")
                        Else
                            CType(e.Item.FindControl("cmdEdit"), ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('" & "View Transaction" & "','" & LorleNia.Security.SecModules.BillingPayments & "');return false;")
                        End If
                    Else
                        CType(e.Item.FindControl("cmdEdit"), ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('" & "Preview and Print Transaction" & "','" & LorleNia.Security.SecModules.BillingPayments & "');return false;")
                    End If

                Else
                    CType(e.Item.FindControl("cmdEdit"), ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('" & "Edit Transaction" & "','" & LorleNia.Security.SecModules.BillingPayments & "');return false;")
                End If
            ' The footer binds after all items, so the sums and balance are final here; the refund
            ' link is shown only for a nonzero balance.
            Case ListItemType.Footer
                lnkrefundAmount.Text = AOCulture.gf_ApplyCurrencyFormat(fd_Acct_Balance, 2)
                If fd_Acct_Balance <> 0 Then
                    lnkrefund.Visible = True
                End If
                txtPayment.Text = AOCulture.gf_ApplyCurrencyFormat(fd_payment.ToString, 2)
                txtRetainer.Text = AOCulture.gf_ApplyCurrencyFormat(fd_Retainer.ToString, 2)
                txtCredit.Text = AOCulture.gf_ApplyCurrencyFormat(fd_Credit.ToString, 2)
                txtRefund.Text = AOCulture.gf_ApplyCurrencyFormat(fd_Refund.ToString, 2)
        End Select
    End Sub
    ''' <summary>
    ''' The new index is kept by fp_fillgrid only while it is within the last page index; otherwise
    ''' the grid returns to page 0.
    ''' </summary>
    Private Sub grid_Transaction_PageIndexChanged(ByVal source As Object, ByVal e As DataGridPageChangedEventArgs) Handles grid_Transaction.PageIndexChanged
        Me.grid_Transaction.CurrentPageIndex = e.NewPageIndex
        fp_fillgrid()
    End Sub
    ''' <summary>
    ''' One handler serves the project dropdown and both date boxes, so a change to any filter
    ''' rebinds with all current filter values.
    ''' </summary>
    Protected Sub dd_Transaction_projectfilter_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dd_Transaction_projectfilter.SelectedIndexChanged, TransFilter_FromDate.TextChanged, TransFilter_ToDate.TextChanged
        fp_fillgrid()
    End Sub
    Private Sub grid_Transaction_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles grid_Transaction.SortCommand

        ' With no griddatasource entry in ViewState, the grid is rebound first so its DataSource
        ' holds a DataTable for the in-memory sort at the end.
        If Me.ViewState("griddatasource") Is Nothing Then
            fp_fillgrid()
        End If

        ' Clicking the same field again flips between ASC and DESC, and a new field starts at
        ' DESC; the header loop below can still overwrite this result.
        If Me.ViewState("fs_LastSortField") = e.SortExpression Then
            If Me.ViewState("fs_LastSortOrder") = "ASC" Then
                Me.ViewState("OrderBy") = e.SortExpression & " DESC"
                Me.ViewState("fs_LastSortOrder") = "DESC"
            Else
                Me.ViewState("OrderBy") = e.SortExpression & " ASC"
                Me.ViewState("fs_LastSortOrder") = "ASC"
            End If
        Else
            Me.ViewState("OrderBy") = e.SortExpression & " DESC"
            Me.ViewState("fs_LastSortField") = e.SortExpression
            Me.ViewState("fs_LastSortOrder") = "DESC"
        End If
        Dim fs_ColumnNumber As String = Nothing

        ' The loop starts at 1, so column 0 keeps its header style. A matched column moves from
        ' NoSort or ASC to DESC, and from DESC to ASC, and the header class decides the final
        ' OrderBy. For example, clicking a column whose header shows gridHeaderSortDESC gives
        ' "field ASC".
        For i As Integer = 1 To Me.grid_Transaction.Columns.Count - 1

            If Me.grid_Transaction.Columns(i).SortExpression = "" Then
                'if sort express is not assign to the column then don't put the sort arrow image and get out.. 
            ElseIf e.SortExpression = Me.grid_Transaction.Columns(i).SortExpression Then
                If Me.grid_Transaction.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort" Then
                    Me.grid_Transaction.Columns(i).HeaderStyle.CssClass = "gridHeaderSortDESC"
                    fs_ColumnNumber = i & "|gridHeaderSortDESC"
                    Me.ViewState("OrderBy") = e.SortExpression & " DESC"
                ElseIf Me.grid_Transaction.Columns(i).HeaderStyle.CssClass = "gridHeaderSortASC" Then
                    Me.grid_Transaction.Columns(i).HeaderStyle.CssClass = "gridHeaderSortDESC"
                    fs_ColumnNumber = i & "|gridHeaderSortDESC"
                    Me.ViewState("OrderBy") = e.SortExpression & " DESC"
                ElseIf Me.grid_Transaction.Columns(i).HeaderStyle.CssClass = "gridHeaderSortDESC" Then
                    Me.grid_Transaction.Columns(i).HeaderStyle.CssClass = "gridHeaderSortASC"
                    fs_ColumnNumber = i & "|gridHeaderSortASC"
                    Me.ViewState("OrderBy") = e.SortExpression & " ASC"
                Else
                    Me.grid_Transaction.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort"
                End If
            Else
                Me.grid_Transaction.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort"
            End If
        Next
        ' Saved per user as "column|cssclass|orderby"; when no column matched, the column part is
        ' empty.
        Dim fs_SettingKey As String = "ContactTransactionSortOrder|" & Session("gs_user_Id").ToString()
        Dim Fs_Value As String = fs_ColumnNumber & "|" & Me.ViewState("OrderBy")
        gf_WriteSettings("", fs_SettingKey, Fs_Value)

        ' The sort uses a DataView over the table bound during this request; when DataSource is
        ' not a DataTable, nothing is rebound here.
        Dim dt As DataTable = TryCast(Me.grid_Transaction.DataSource, DataTable)
        If dt IsNot Nothing Then
            'Sort the current page index from DataSource
            Dim dv As New DataView(dt)
            dv.Sort = Me.ViewState("OrderBy")
            Me.grid_Transaction.DataSource = dv
            Me.grid_Transaction.DataBind()
        End If

    End Sub
    ''' <summary>
    ''' Fills the project dropdown with projects linked to the contact through project_contact,
    ''' leaving out Template projects. With exactly one project, its ID goes to hdn_project_Id;
    ''' otherwise that field is emptied.
    ''' </summary>
    Private Sub fp_fillActiveProjects()
        Dim ls_sql As String
        ls_sql = "SELECT DISTINCT(p.project_id), p.project_number + ': ' + p.project_name as ProjectName " & _
                 "FROM project_contact pc " & _
                 "LEFT JOIN project p ON pc.project_id = p.project_id " & _
                 " WHERE pc.ol_client_id = '" & Session("gs_ol_client").ToString & "'" & _
                 " AND pc.contact_id = '" & Session("ContactId") & "' " & _
                 "AND p.status != 'Template' " & _
                 "ORDER BY ProjectName"
        Dim ldt_ActiveProjects As New DataTable
        ldt_ActiveProjects = gf_GetDataTable2(Session("cnGlobal"), ls_sql)
        If ldt_ActiveProjects IsNot Nothing AndAlso ldt_ActiveProjects.Rows.Count > 0 Then
            If ldt_ActiveProjects.Rows.Count = 1 Then
                hdn_project_Id.Value = ldt_ActiveProjects.Rows(0)("project_id").ToString
            Else
                hdn_project_Id.Value = ""
            End If
            ddlAssignProject.DataSource = ldt_ActiveProjects
            ddlAssignProject.DataTextField = "ProjectName"
            ddlAssignProject.DataValueField = "project_id"
            ddlAssignProject.DataBind()
        End If
    End Sub

    ''' <summary>
    ''' Only the dates are cleared; the project filter keeps its selection for the rebind.
    ''' </summary>
    Protected Sub clr_filter_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles clr_filter.Click
        TransFilter_FromDate.Text = ""
        TransFilter_ToDate.Text = ""
        fp_fillgrid()
    End Sub
    ''' <summary>
    ''' Runs after every handler, so dates that fp_fillgrid rewrote to system format are shown in
    ''' the user's format again.
    ''' </summary>
    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        AOCulture.gf_ApplyFormat(AOCulture.Format.Date_Format, TransFilter_FromDate, TransFilter_ToDate)
    End Sub
    ''' <summary>
    ''' Restores the saved sort from the stored string "column|cssclass|orderby"; any exception is
    ''' swallowed, leaving whatever was set before it.
    ''' </summary>
    Private Sub fp_getGridSortOrder()
        Try
            Dim fs_AppName As String = ""
            Dim fs_SettingKey As String = "ContactTransactionSortOrder|" + Session("gs_user_Id")
            Dim fs_SortOrderString As String = gf_GetSettings(fs_AppName, fs_SettingKey, "", "String")
            Dim fs_ColumnNumber As Integer
            If fs_SortOrderString = "" Then

                ' With nothing saved, the grid sorts by transaction_date with no direction, which
                ' SQL treats as ascending.
                ViewState("OrderBy") = "transaction_date"
            Else
                Me.ViewState("OrderBy") = fs_SortOrderString.Split("|")(2)
                ' OrderBy is already set before this CInt, so an empty or non-numeric column part
                ' keeps the saved order but skips the header style.
                fs_ColumnNumber = CInt(fs_SortOrderString.Split("|")(0))
                grid_Transaction.Columns(fs_ColumnNumber).HeaderStyle.CssClass = fs_SortOrderString.Split("|")(1)
            End If
        Catch ex As Exception

        End Try
    End Sub
End Class
