' Lists the finalized invoices of the contact held in Session("ContactId") in a sortable, pageable
' grid. The grid has date and project filters and footer totals, and the page can also generate an
' invoice, email selected invoices or print a client statement. On first load Page_Load restores
' the user's saved sort order into ViewState, fills the project filter and the active-project
' list, and then fills the grid; on postbacks it routes the hidden-button events. Every filter
' change, page change and invoice generation goes through fp_fillgrid. fp_fillgrid sets the
' page-level totals that grid_invoice_ItemDataBound writes into the footer, so they must be
' computed before DataBind. Sort state lives in ViewState("OrderBy"), ("fs_LastSortField") and
' ("fs_LastSortOrder"), and is saved per user as "columnIndex|cssClass|orderBy".
#Region " Option Statements "

Option Explicit On

Imports ArchiOffice
#End Region

#Region " Imports "

Imports System.Web
Imports System.Web.UI
Imports system.web.ui.webcontrols
Imports System.data.sqlclient
#End Region

Namespace Global.ElriTec
Public Class Contact_Invoice
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    '  Variables

    Private fd_acct_Balance As Decimal
    ''' <summary>
    ''' Retainer balance from the transaction query in fp_fillgrid, shown in the footer's txtRetBal
    ''' box.
    ''' </summary>
    Private fd_Ret_Balance As Decimal
    ''' <summary>
    ''' The three totals are set only when the filtered grid has rows; otherwise they keep their
    ''' earlier value, which is 0 on a new page instance.
    ''' </summary>
    Private fd_total_amt As Decimal = 0
    Private fd_total_paid As Decimal = 0
    Private fd_total_balance As Decimal = 0
    ''' <summary>
    ''' Used as shared scratch SQL by fp_FillInvoiceFilters only; fp_fillgrid declares its own local
    ''' of the same name.
    ''' </summary>
    Private ls_sql As String = ""
    ''' <summary>
    ''' Recreated on every fp_fillgrid call and used there only to run the grid query.
    ''' </summary>
    Private sqlnative As SQLNative

#End Region

#Region " Page Load "
    'purpose: when a contact is selected in Rolodex ,the data to be loaded will be available here

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' A session whose stored ID no longer matches the current SessionID gets the expiry
        ' message, and Response.End stops all further processing of the request.
        If Session("ID") <> Session.SessionID Then
            MyBase.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        ' These hidden fields are registered on every request, postback or not, so client script
        ' can read the product flavor and mode.
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        If Not IsPostBack Then
            ' SecContact is an indexed security array in session where "1" grants a right; the
            ' hidden field ends up holding "True" or "False" as text.
            If Session("SecContact")(SecContactELEMENTS.SecCreateInvoice).ToString() = "1" Then
                hdnCanCreateInv.Value = CStr(True)
            Else
                hdnCanCreateInv.Value = CStr(False)
            End If

            ' Order matters: the saved sort must be in ViewState before fp_fillgrid builds its
            ' ORDER BY, and the project filter must be bound before the grid reads its
            ' SelectedValue.
            fp_getGridSortOrder()
            fp_FillInvoiceFilters()
            fp_fillActiveProjects()
            fp_fillgrid()

            AOCulture.gf_SaveUserPageView(Me, LorleNia.Security.SecModules.Contacts, "Contact_Invoice", CStr(Session("Contactid")))

        Else
            'Check for hidden buttons. 
            If Request.Form(postEventSourceID).Trim() = "sendEmails" Then
                ' True bypasses the per-invoice email flag check, so every checked row is
                ' processed.
                fp_EmailInvoices(True)
            ElseIf Request.Form(postEventSourceID).Trim() = "btnGenerateInvoice" Then
                btnGenerateInvoice_Click()
            End If
        End If
        ' Runs on every request so date and currency formatting data is always present for client
        ' script.
        AOCulture.gf_AddDateFormatAndCurrencyInfo(Me)

    End Sub

#End Region

#Region " private functions "

    'Purpose: To Invoice List Filters with the projects associated to the client logged in .
    Private Sub fp_FillInvoiceFilters()
        'collecting the projects associated to the client logged in 

        If Session("ContactId") Is Nothing AndAlso Not Session("ContactId") & "" <> "" Then
            'do nothing
        Else
            ' The guard skips only when ContactId is Nothing, because Nothing & "" gives "". Lists
            ' each project that has at least one invoice for this contact and client, labeled
            ' "number: name" and valued by project_id.
            ls_sql = "SELECT DISTINCT P.project_number + ': ' + P.project_name as project,I.project_id FROM invoice I INNER JOIN project P ON I.project_id = P.project_id WHERE I.contact_id = '" & Session("ContactId").ToString() & "' AND I.ol_client_id = " & CInt(Session("gs_ol_client")) & "  ORDER BY P.project_number + ': ' + P.project_name  ASC"
            dd_Invoice_projectfilter.DataSource = gf_GetDataTable2(DirectCast(Session("cnGlobal"), SqlConnection), ls_sql)
            dd_Invoice_projectfilter.DataValueField = "project_id"
            dd_Invoice_projectfilter.DataTextField = "project"
            dd_Invoice_projectfilter.DataBind()
            'add one blank item to top of list for selection/de-selection
            dd_Invoice_projectfilter.Items.Insert("0", "")
        End If
    End Sub

    'Purpose: To Fill the grid_invoice datagrid
    Private Sub fp_fillgrid()
        ' Local variable that shadows the page field ls_sql, so the filter SQL is left untouched.
        Dim ls_sql As String
        sqlnative = New SQLNative()
        ' With no contact in session nothing is queried or rebound, and the grid keeps whatever it
        ' showed before.
        If Not Session("ContactId") Is Nothing Then
            ls_sql = " SELECT I.invoice_id, I.invoice_date, I.invoice_number, P.project_number, P.project_name, "
            ls_sql &= "I.invoice_method, I.invoice_amount as amount, I.invoice_paid as paid, I.invoice_remaining as balance "
            ls_sql &= "FROM invoice I INNER JOIN project P on I.project_id = P.project_id "
            ' Only finalized invoices (flag_finalized=1) appear in the grid and in its totals.
            ls_sql &= "WHERE flag_finalized=1 AND I.Contact_id='" & Session("ContactId").ToString() & "' "

            Dim fromDate, toDate As String
            ' The converted date is written back into the textbox, so the box shows the system
            ' format from then on and later postbacks convert it again.
            If Not String.IsNullOrEmpty(InvoiceFilter_FromDate.Text) Then
                InvoiceFilter_FromDate.Text = AOCulture.gf_ConvertToSystemDate(InvoiceFilter_FromDate.Text) 'convert date in correct format to store in database
                fromDate = InvoiceFilter_FromDate.Text.Trim()
            Else
                ' Default lower bound when no From date is entered.
                fromDate = "01/01/1990"
            End If

            If Not String.IsNullOrEmpty(InvoiceFilter_ToDate.Text) Then
                InvoiceFilter_ToDate.Text = AOCulture.gf_ConvertToSystemDate(InvoiceFilter_ToDate.Text)
                toDate = InvoiceFilter_ToDate.Text.Trim()
            Else
                ' With no To date, the upper bound is the day after today, so BETWEEN still
                ' includes invoices dated today.
                toDate = gf_GetMeDate(DateAdd(DateInterval.Day, 1, System.DateTime.Today).ToString())
            End If

            ' Embedded single quotes are doubled before the dates are placed in the SQL literal.
            ls_sql &= " AND I.invoice_date BETWEEN '" & Replace(fromDate, "'", "''") & "' AND '" & Replace(toDate, "'", "''") & "'" 'show invoices with invoice datein between selected dates

            ' The blank first item inserted by fp_FillInvoiceFilters has the value "", so choosing
            ' it removes the project condition.
            If dd_Invoice_projectfilter.SelectedItem IsNot Nothing AndAlso dd_Invoice_projectfilter.SelectedValue <> "" Then
                ls_sql &= " AND I.project_id = '" & Replace(dd_Invoice_projectfilter.SelectedValue, "'", "''") & "'"
            End If
            ' ORDER BY is appended only after fp_IsGridSortOrder accepts the stored value as a
            ' known grid column.
            If Not ViewState("OrderBy") Is Nothing AndAlso fp_IsGridSortOrder(ViewState("OrderBy").ToString()) Then
                ls_sql += (" ORDER BY  " & ViewState("OrderBy") & "")
            End If
            Dim ldt_filter_invoice As DataTable = sqlnative.ExecuteSqlDatatable(ls_sql)
            If Not ldt_filter_invoice Is Nothing AndAlso ldt_filter_invoice.Rows.Count > 0 Then
                ' Compute returns DBNull when every value is null, and its ToString is "", which
                ' maps to 0. Example: amounts 100 and 250 give fd_total_amt = 350.
                fd_total_amt = CDec(If(ldt_filter_invoice.Compute("Sum(amount)", "").ToString() = "", 0, ldt_filter_invoice.Compute("Sum(amount)", "")))
                fd_total_balance = CDec(If(ldt_filter_invoice.Compute("Sum(balance)", "").ToString() = "", 0, ldt_filter_invoice.Compute("Sum(balance)", "")))
                fd_total_paid = CDec(If(ldt_filter_invoice.Compute("Sum(paid)", "").ToString() = "", 0, ldt_filter_invoice.Compute("Sum(paid)", "")))
            End If
            Dim fdc_ContactPaidVal As Decimal
            Dim fs_ConAcctBalSql As String
            Dim fs_consql As String
            ' The Guid constructor throws a FormatException if ContactId is not a GUID string.
            Dim fs_grdConId As Guid = New Guid(Session("ContactId").ToString)
            ' Account balance is the per-invoice rounded sum of finalized invoice amounts minus
            ' the contact's total paid. Example: invoices 100.005 and 50 round to 100.01 + 50, and
            ' with 120 paid the balance is 30.01. Val turns an empty result into 0.
            fdc_ContactPaidVal = CDec(Val(Contact.gf_ContactTotalPaid(fs_grdConId, 1) & ""))
            fs_ConAcctBalSql = "SELECT  SUM(ROUND(isnull( I.invoice_amount,0),2))   FROM 	invoice I  WHERE  I.contact_id ='" & Session("ContactId").ToString() & "' AND I.flag_finalized =1"
            Dim fd_ConAcctBalSum As Double = Val(mdlData.gf_ExecuteQueryScalar(fs_ConAcctBalSql, DirectCast(Session("cnGlobal"), SqlConnection)) & "")
            fd_acct_Balance = CDec(fd_ConAcctBalSum - fdc_ContactPaidVal)

            ' Retainer sum: payments into the retainer add, payments from it with flag 1 subtract,
            ' and flag 2 adds. Other rows yield NULL, which SUM ignores. Example: 500 in and 200
            ' out with flag 1 gives 300.
            fs_consql = "SELECT SUM (CASE WHEN T.trans_type = 'Retainer' AND t1.flag_payment_to_retainer = 1 THEN T.amount WHEN T.trans_type = 'Retainer' AND t1.flag_payment_from_retainer = 1 THEN "
            fs_consql &= "T.amount * -1 WHEN T.trans_type = 'Retainer' AND T1.flag_payment_from_retainer = 2 THEN T.amount  "
            fs_consql &= " ELSE NULL END) AS 'Retainer' FROM [transaction_items] T INNER JOIN [transaction_table] t1 ON t.trans_id = t1.trans_id WHERE "
            fs_consql += "T.ol_client_id = '" & Session("gs_ol_client").ToString() & "' AND T1.Contact_id='" & Session("ContactId").ToString() & "';"
            fd_Ret_Balance = CDec(Val(mdlData.gf_ExecuteQueryScalar(fs_consql, DirectCast(Session("cnGlobal"), SqlConnection)) & ""))
            ' DataBind raises ItemDataBound for every row and the footer, so all totals and
            ' balances must already be set at this point.
            grid_invoice.DataSource = ldt_filter_invoice
            grid_invoice.DataBind()
        End If
    End Sub
    ''' <summary>
    ''' Strips a trailing " ASC" or " DESC" and accepts the remaining field if it is invoice_number
    ''' (the default sort) or equals any column's SortExpression, ignoring case. Example:
    ''' "invoice_date DESC" is checked as "invoice_date".
    ''' </summary>
    Private Function fp_IsGridSortOrder(ByVal orderBy As String) As Boolean
        Dim field As String = orderBy.Trim()
        If field.EndsWith(" ASC", StringComparison.OrdinalIgnoreCase) Then
            field = field.Substring(0, field.Length - 4).Trim()
        ElseIf field.EndsWith(" DESC", StringComparison.OrdinalIgnoreCase) Then
            field = field.Substring(0, field.Length - 5).Trim()
        End If
        If String.Equals(field, "invoice_number", StringComparison.OrdinalIgnoreCase) Then Return True
        For Each column As DataGridColumn In grid_invoice.Columns
            If Not String.IsNullOrEmpty(column.SortExpression) AndAlso String.Equals(field, column.SortExpression.Trim(), StringComparison.OrdinalIgnoreCase) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Binds each data row's detail button to open the invoice popup or a security message, and
    ''' fills the footer boxes with the totals from fp_fillgrid.
    ''' </summary>
    Private Sub grid_invoice_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles grid_invoice.ItemDataBound

        Dim ls_invoiceid As String
        'view will open on click of the image button in Billing/Invoice Detail and not on click of the whole row
        Select Case e.Item.ItemType
            ' The rights are checked in the order Edit, Print, View; the first missing one decides
            ' which security message the button shows, and the popup opens only when all three are
            ' "1".
            Case ListItemType.Item, ListItemType.AlternatingItem
                If Session("SecContact")(SecContactELEMENTS.SecEditInvoice).ToString() = "1" Then
                    If Session("SecContact")(SecContactELEMENTS.SecPrintInvoice).ToString() = "1" Then
                        If Session("SecContact")(SecContactELEMENTS.SecViewInvoice).ToString() = "1" Then
                            ' Cell 0 holds the invoice id, which is passed to InvoiceDetail.aspx
                            ' in the query string.
                            ls_invoiceid = e.Item.Cells(0).Text
                            CType(e.Item.FindControl("cmd_detail"), ImageButton).Attributes.Add("onclick", "window.open('../Billing/InvoiceDetail.aspx?sCaller=CONTACT&ReturnPage=Contact_Invoices&RQF=CONTACT&Contact_Id=" & Session("Contactid").ToString & "&InvoiceID=" & ls_invoiceid & "', 'InvoiceDetail', 'toolbar=no,menubar=no,scrollbars=no,statusbar=no,resizable:no,height=650,width=1120,left=80,top=109.5');")

                        Else
                            CType(e.Item.FindControl("cmd_detail"), ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('View Invoices','Billing & Payments');return false;")
                        End If
                    Else
                        CType(e.Item.FindControl("cmd_detail"), ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('Preview and Print Invoices','Billing & Payments');return false;")
                    End If
                Else
                    CType(e.Item.FindControl("cmd_detail"), ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('Edit Invoice','Billing & Payments');return false;")
                End If
            ' The footer is bound after the item rows, so it reads the fields fp_fillgrid set
            ' before DataBind.
            Case ListItemType.Footer
                CType(e.Item.FindControl("txtAcctBalValue"), TextBox).Text = AOCulture.gf_ApplyCurrencyFormat(fd_acct_Balance.ToString(), 2)
                CType(e.Item.FindControl("txtRetBal"), TextBox).Text = AOCulture.gf_ApplyCurrencyFormat(fd_Ret_Balance.ToString(), 2)
                CType(e.Item.FindControl("txtamount"), TextBox).Text = AOCulture.gf_ApplyCurrencyFormat(fd_total_amt.ToString(), 2)
                CType(e.Item.FindControl("txtpaid"), TextBox).Text = AOCulture.gf_ApplyCurrencyFormat(fd_total_paid.ToString(), 2)
                CType(e.Item.FindControl("txtbalance"), TextBox).Text = AOCulture.gf_ApplyCurrencyFormat(fd_total_balance.ToString(), 2)
        End Select
    End Sub

    ''' <summary>
    ''' The DataGrid keeps no data source across postbacks, so the page change re-runs the full
    ''' filtered query.
    ''' </summary>
    Private Sub grid_invoice_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles grid_invoice.PageIndexChanged
        grid_invoice.CurrentPageIndex = e.NewPageIndex
        fp_fillgrid()
    End Sub

    ''' <summary>
    ''' Runs after all event handlers, so the formatting and navigation scripts apply to whatever
    ''' the grid and filters now hold.
    ''' </summary>
    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        AOCulture.gf_ApplyFormat(AOCulture.Format.CurrencyNoDollar, InvoiceFilter_FromDate, InvoiceFilter_ToDate)
        lnkFind.Attributes.Add("OnClick", "window.parent.parent.document.location = '../Search/BillingSearch.aspx'")
        ' By default the list page loads two frames up; in HOST mode it loads one frame up.
        Dim Script As Object = "window.parent.parent.document.location = '../ListForms/InvoiceList.aspx?page=Contact&ReturnPage=Contact_Invoices&Contact_id=" & Session("ContactId") & "';return false;"

        ' Session("Mode") is compared to "HOST" to pick the frame the list page loads into.
        If HttpContext.Current.Session("Mode") = "HOST" Then
            Script = "window.parent.document.location = '../ListForms/InvoiceList.aspx?page=Contact&ReturnPage=Contact_Invoices&Contact_id=" & Session("ContactId") & "';return false;"
        End If
        lnkList.Attributes.Add("OnClick", Script)
    End Sub

    ''' <summary>
    ''' Works out the new ORDER BY, updates the column header classes, saves the choice for the user
    ''' and re-sorts the bound data in memory.
    ''' </summary>
    Private Sub grid_invoice_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles grid_invoice.SortCommand
        ' The fill gives grid_invoice.DataSource a DataTable; without it the in-memory rebind at
        ' the end of this handler is skipped on a postback.
        If Me.ViewState("griddatasource") Is Nothing Then
            fp_fillgrid()
        End If
        'decide if you are sorting ASC or DESC.
        If Me.ViewState("fs_LastSortField") = e.SortExpression Then
            ' Clicking the same column again flips between ASC and DESC.
            If Me.ViewState("fs_LastSortOrder") = "ASC" Then
                Me.ViewState("OrderBy") = e.SortExpression & " DESC"
                Me.ViewState("fs_LastSortOrder") = "DESC"
            Else
                Me.ViewState("OrderBy") = e.SortExpression & " ASC"
                Me.ViewState("fs_LastSortOrder") = "ASC"
            End If
        Else
            ' A newly clicked column starts in DESC order.
            Me.ViewState("OrderBy") = e.SortExpression & " DESC"
            Me.ViewState("fs_LastSortField") = e.SortExpression
            Me.ViewState("fs_LastSortOrder") = "DESC"
        End If
        'set class for column just clicked for sort and remove class from all other columns
        Dim ii_index As Int32
        Dim fs_sort As String
        ' Starts at 1, so column 0 (the invoice id column) is never restyled. The clicked column's
        ' header class then decides OrderBy, overriding the toggle above: NoSort or ASC become
        ' DESC, and DESC becomes ASC. All other sortable columns are reset to NoSort.
        For ii_index = 1 To grid_invoice.Columns.Count - 1
            If grid_invoice.Columns(ii_index).SortExpression = "" Then
                'do nothing
            ElseIf e.SortExpression = grid_invoice.Columns(ii_index).SortExpression Then
                If grid_invoice.Columns(ii_index).HeaderStyle.CssClass = "gridHeaderNoSort" Then
                    grid_invoice.Columns(ii_index).HeaderStyle.CssClass = "gridHeaderSortDESC"
                    fs_sort = ii_index & "|" & "gridHeaderSortDESC"
                    Me.ViewState("OrderBy") = e.SortExpression & " DESC"
                ElseIf grid_invoice.Columns(ii_index).HeaderStyle.CssClass = "gridHeaderSortASC" Then
                    grid_invoice.Columns(ii_index).HeaderStyle.CssClass = "gridHeaderSortDESC"
                    fs_sort = ii_index & "|" & "gridHeaderSortDESC"
                    Me.ViewState("OrderBy") = e.SortExpression & " DESC"
                ElseIf grid_invoice.Columns(ii_index).HeaderStyle.CssClass = "gridHeaderSortDESC" Then
                    grid_invoice.Columns(ii_index).HeaderStyle.CssClass = "gridHeaderSortASC"
                    fs_sort = ii_index & "|" & "gridHeaderSortASC"
                    Me.ViewState("OrderBy") = e.SortExpression & " ASC"
                Else
                    grid_invoice.Columns(ii_index).HeaderStyle.CssClass = "gridHeaderNoSort"
                End If
            Else
                grid_invoice.Columns(ii_index).HeaderStyle.CssClass = "gridHeaderNoSort"

            End If
        Next
        'call write settings to write grid sort indication for current user
        Dim fs_UserControl, fs_Value As String
        ' Saved value example: "3|gridHeaderSortDESC|invoice_date DESC", which fp_getGridSortOrder
        ' splits on "|". If no column matched, fs_sort is Nothing and the value starts with "|".
        fs_UserControl = "ContactInvoiceSortOrder|" & Session("gs_user_Id").ToString()
        fs_Value = fs_sort & "|" & Me.ViewState("OrderBy")
        gf_WriteSettings("", fs_UserControl, fs_Value)
        'rebind grid
        Dim dt As DataTable = TryCast(grid_invoice.DataSource, DataTable)
        ' Sorts the table already bound by fp_fillgrid through a DataView; later fills apply the
        ' same order through the SQL ORDER BY.
        If dt IsNot Nothing Then
            Dim dv As New DataView(dt)
            dv.Sort = CStr(Me.ViewState("OrderBy"))
            grid_invoice.DataSource = dv
            grid_invoice.DataBind()

        End If
    End Sub

    ''' <summary>
    ''' One handler serves the project dropdown and both date boxes, so any filter change rebuilds
    ''' the grid with all current filters.
    ''' </summary>
    Protected Sub dd_Invoice_projectfilter_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles dd_Invoice_projectfilter.SelectedIndexChanged, InvoiceFilter_ToDate.TextChanged, InvoiceFilter_FromDate.TextChanged
        fp_fillgrid()
    End Sub
    ''' <summary>
    ''' Clears only the date range; the project filter selection stays applied.
    ''' </summary>
    Protected Sub clr_filter_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles clr_filter.Click
        InvoiceFilter_FromDate.Text = ""
        InvoiceFilter_ToDate.Text = ""
        fp_fillgrid()
    End Sub
    ''' <summary>
    ''' Lists the contact's active, non-internal projects for invoice generation.
    ''' </summary>
    Private Sub fp_fillActiveProjects()
        Dim fs_SQL As String
        Dim fdt_Projects As DataTable
        ' DISTINCT on project_id with the "number: name" label, filtered by client and contact
        ' from session.
        fs_SQL = "SELECT DISTINCT(p.project_id), p.project_number + ': ' + p.project_name as ProjectName" &
                 " FROM project p " &
                 " WHERE p.ol_client_id = '" & Session("gs_ol_client").ToString() &
                 "'" & " AND p.contact_id = '" & Session("ContactId") &
                 "' AND p.status = 'Active' AND project_type_display<>'Internal' ORDER BY ProjectName"

        fdt_Projects = New DataTable
        fdt_Projects = gf_GetDataTable2(DirectCast(Session("cnGlobal"), SqlConnection), fs_SQL)

        If Not fdt_Projects Is Nothing AndAlso fdt_Projects.Rows.Count > 0 Then

            ' When exactly one project qualifies, its id is preset for generation; with several it
            ' is left blank. With no rows, neither the dropdown nor the hidden field is changed.
            If fdt_Projects.Rows.Count = 1 Then
                hdn_project_Id.Value = fdt_Projects.Rows(0)("project_id").ToString()
            Else
                hdn_project_Id.Value = ""
            End If
            ddlAssignProject.DataSource = fdt_Projects
            ddlAssignProject.DataTextField = "ProjectName"
            ddlAssignProject.DataValueField = "project_id"
            ddlAssignProject.DataBind()
        End If
    End Sub

    ''' <summary>
    ''' Called from Page_Load when the hidden btnGenerateInvoice posts back. It generates an invoice
    ''' for hdn_project_Id, then refreshes everything that depends on invoices.
    ''' </summary>
    Protected Sub btnGenerateInvoice_Click()

        Try
            Dim invoiceSuccess As Boolean = False
            Dim newInvoice As Invoice = New Invoice()
            ' Session("pid") holds the project id only while generating; it is cleared afterwards
            ' on both the normal path and the exception path.
            Session("pid") = hdn_project_Id.Value
            Dim clientDate As Date = System.DateTime.Today
            ' Uses the client's date from session when present, otherwise the server date.
            If Not Session("ClientDate") Is Nothing Then clientDate = Session("ClientDate").Date
            ' An empty invoice number means no invoice was generated.
            Dim NewInvno As String = Invoice.gf_GenerateInvoice(hdn_project_Id.Value, Me, clientDate, DateTime.MinValue, DateTime.MinValue, False, False, False, "")
            If NewInvno = String.Empty Then
                invoiceSuccess = False
            Else
                invoiceSuccess = True
            End If
            Session("pid") = Nothing
            hdn_project_Id.Value = ""
            ' Refreshes the grid, the active projects and the project filter, so a project that
            ' just got its first invoice appears in the filter.
            fp_fillgrid()
            hdn_project_Id.Value = ""
            fp_fillActiveProjects()
            fp_FillInvoiceFilters()
        Catch ex As Exception
            Session("pid") = Nothing
        End Try


    End Sub
    ''' <summary>
    ''' Restores the saved "index|cssClass|orderBy" value. Any failure, such as a bad index or a
    ''' missing part, is swallowed and leaves whatever ViewState was set so far.
    ''' </summary>
    Private Sub fp_getGridSortOrder()
        Try
            Dim fs_Value As String
            Dim fs_AppName As String = ""
            ' Same per-user key that grid_invoice_SortCommand writes.
            Dim fs_SettingKey As String = "ContactInvoiceSortOrder|" + Session("gs_user_Id")
            fs_Value = gf_GetSettings(fs_AppName, fs_SettingKey, "", "String")
            ' With no saved setting, the grid sorts by invoice_number, which fp_IsGridSortOrder
            ' always accepts.
            If fs_Value = "" Then
                Me.ViewState("OrderBy") = "invoice_number"
            Else
                ' Part 2 is the ORDER BY text; parts 0 and 1 give the column index and its header
                ' class.
                Me.ViewState("OrderBy") = fs_Value.Split("|")(2)
                Dim num As Int32 = CInt(fs_Value.Split("|")(0))
                grid_invoice.Columns(num).HeaderStyle.CssClass = fs_Value.Split("|")(1)
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Builds the client statement report filtered to this contact and opens the report center in a
    ''' popup.
    ''' </summary>
    Private Sub lnkPrintClientStatement_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintClientStatement.Click
        Try
            Dim reporttitle As String = "Invoice Statement by Client"
            ' CONID is the report's filter field for the contact id.
            Dim filter_criteria As String = "CONID = '" & Session("ContactId") & "'"

            Dim sessionname As String = "ReportDocument_" & reporttitle
            ' The report title also names the session key the report is expected to be stored
            ' under; the popup opens only when no error came back and that key exists.
            Dim errmsg As String = report.PrintReport(reporttitle, 0, Nothing, Nothing, Nothing, Nothing, Nothing, filter_criteria, "")

            If errmsg = String.Empty Then
                If Session(sessionname) IsNot Nothing Then
                    Me.Page.ClientScript.RegisterClientScriptBlock(Me.[GetType](), "MyWin", "<script language=Javascript>window.open('../Main/ReportCenter.aspx?LoadApp=CONTEXTREPORT&SessionName=" & Server.UrlEncode(sessionname) & "','_Blank','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');</script>")
                End If
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Collects the checked invoices, looks up each invoice's project, invoice number and billing
    ''' email, and passes everything to gf_PreviewInvoice. In PDF mode it stops after the first
    ''' checked row.
    ''' </summary>
    Private Sub fp_EmailInvoices(ByVal skipEmailFlagCheck As Boolean, Optional ByVal strOption As String = "Client", Optional ByVal pToEmailOrToPDF As String = "EMAIL")

        Dim flagPreviewOnly As Boolean = False
        Dim strProjectID As String = ""
        Dim strCanEmail As String = ""
        Dim strMailto As String = ""
        Dim strSubject As String = ""

        Dim strPrefmessageID As String = ""
        Dim strMsgClientName As String = ""
        Dim strMsgInvoiceNo As String = ""
        Dim strMsgProjectName As String = ""
        Dim strAuthorName As String = ""
        Dim strFrmAddress As String = ""
        Dim dataRdWrLicFullAccess As Boolean = False

        Dim cmd As SqlCommand = New SqlCommand()
        Dim reader As SqlDataReader = Nothing
        Dim pResultMsg As String = "", pInvoices As String = "", pActiveInvids As String = "", pActiveMsgs As String = "", pQuery As String = ""
        Dim i As Integer = 0, k As Integer = 0
        Dim gridSelectedItemsCount As Integer = 0
        Dim strSelected As Boolean = False
        Dim pInvoiceList As DataRow()
        Dim systemKeyTrackingHash As Hashtable
        Dim ilCount As Integer = 0
        Dim strSQLCmd As String = ""

        Dim chkSelect As HtmlControls.HtmlInputCheckBox
        Dim invoiceid As String = ""
        Dim activeinvids As String = ""
        Dim activemsgs As String = ""
        Dim inv_array() As String = New String(0) {}
        Dim msg_array() As String = New String(0) {}
        Dim invoice_number As String = ""
        Dim invoiceNumbers As String = ""
        Dim selectClientID As String = ""
        Dim strFromMailBcc As String = ""
        Dim selectProjectID As String = ""
        Dim pMsgID As String = ""
        Dim projNum As String = ""
        Dim projName As String = ""
        Dim custNum As String = ""
        Dim custName As String = ""
        Dim rConInv As String = ""
        Dim clientMessageBody As String = ""
        Dim objReport As report

        ' Counted first, so the limit is enforced before any lookup is done.
        gridSelectedItemsCount = fp_getGridSelectedItemsCount()
        systemKeyTrackingHash = New Hashtable()
        ' More than 10 checked rows only shows an alert, and nothing is emailed.
        If gridSelectedItemsCount > 10 Then
            Alert.Show("You can email only 10 invoices at a time.")
        Else
            Session("UniqueKeyInvoice") = 0
            ' Two or more selections set the flag for attaching all invoices to a single email,
            ' which is passed on to gf_PreviewInvoice.
            If gridSelectedItemsCount > 1 Then
                Session("gbAttachInvtoSingleEmail") = True
            Else
                Session("gbAttachInvtoSingleEmail") = False
            End If
            ' Walks only the rows on the current grid page.
            For i = 0 To grid_invoice.Items.Count - 1
                chkSelect = CType(grid_invoice.Items(i).FindControl("chkSelect"), HtmlControls.HtmlInputCheckBox)

                ' Unchecked rows are skipped by the Else branch below; the invoice id comes from
                ' each row's hidden field.
                If chkSelect.Checked() = True Then
                    invoiceid = CType(grid_invoice.Items(i).FindControl("invoiceid"), HiddenField).Value
                    If pToEmailOrToPDF = "EMAIL" Then
                        ' Page_Load passes True, so this check is bypassed on that path.
                        If skipEmailFlagCheck = False Then
                            If Not (strCanEmail = "-1") Then
                                Continue For
                            End If

                        End If

                        ' Parameterized lookup of the client, project and invoice number for one
                        ' invoice.
                        strSQLCmd = "SELECT  p.contact_id AS ClientID, P.project_id AS ProjectID, I.Invoice_number FROM project P " &
                                    "INNER JOIN invoice I ON P.project_id = I.project_id WHERE I.invoice_id = @invoice_id;"

                        cmd.CommandText = strSQLCmd
                        cmd.Connection = DirectCast(Session("cnGlobal"), SqlConnection)
                        cmd.Parameters.Clear()
                        cmd.Parameters.AddWithValue("@invoice_id", invoiceid)
                        reader = cmd.ExecuteReader()
                        strMailto = ""
                        ' The reader is closed in Finally before cmd is reused, because the
                        ' connection is shared and the next ExecuteReader needs it free.
                        If reader.Read() Then
                            Try
                                'Create Invoice No list
                                selectClientID = reader("ClientID").ToString() & ""
                                selectProjectID = reader("ProjectID").ToString() & ""
                                invoice_number = reader("invoice_number").ToString() & ""
                                invoiceNumbers &= reader("invoice_number").ToString() & ","
                            Catch
                            Finally
                                ' Each invoice number is appended with a trailing comma, building
                                ' the list passed to gf_PreviewInvoice.
                                reader.Close()
                            End Try
                            ' Reads the communication, aliased ClientEmail, on the project
                            ' contact's billing address for the fixed communication type id; only
                            ' the first row is used.
                            strSQLCmd = "SELECT P.contact_id, CC.description AS ClientEmail FROM project P " &
                                        "INNER JOIN contact C ON P.contact_id = C.contact_id " &
                                        "INNER JOIN address A On C.contact_id = A.contact_id " &
                                        "INNER JOIN communications CC ON A.address_id = CC.address_id " &
                                        "WHERE P.project_id = '" & selectProjectID & "' AND communication_type_id='00000002-0000-0000-0000-000000000000' AND A.billing_flag = 1;"
                            Try
                                cmd.CommandText = strSQLCmd
                                cmd.Connection = DirectCast(Session("cnGlobal"), SqlConnection)

                                'Get Client Email Receipient
                                reader = cmd.ExecuteReader()
                                If reader.Read() Then
                                    strMailto = reader("ClientEmail") & ""
                                End If
                            Catch
                            Finally
                                reader.Close()
                            End Try
                        End If
                    End If
                    If pToEmailOrToPDF = "EMAIL" Then
                        ' Also closes the reader when the first Read found no row and so never
                        ' reached its Finally.
                        reader.Close()
                        strAuthorName = Session("gs_CoName")


                        ' Each invoice adds a segment. Example: mail M, invoice 17, company C,
                        ' project P give "M|. Invoice No. 17 from C for P.|".
                        strMailto &= "|."
                        strSQLCmd = "SELECT Project_Name FROM Project WHERE Project_ID='" & selectProjectID & "';"
                        strMailto = strMailto & " Invoice No. " & invoice_number & " from " & strAuthorName & " for " & mdlData.gf_ExecuteQueryScalar(strSQLCmd, DirectCast(Session("cnGlobal"), SqlConnection))

                        activeinvids = activeinvids & strMailto & ".|"
                    End If
                    If strOption = "No Preview" Then
                        flagPreviewOnly = True
                    Else
                        flagPreviewOnly = False
                    End If
                Else
                    Continue For
                End If
                'for preventing opening email as many as selections
                If pToEmailOrToPDF = "PDF" Then
                    ' PDF mode handles only the first checked invoice.
                    Exit For
                End If

            Next
            ' Runs whenever the count is 10 or fewer, even when no row was checked and both lists
            ' are empty.
            Invoice.gf_PreviewInvoice(invoiceNumbers, True, activeinvids, CBool(Session("gbAttachInvtoSingleEmail")), False)
        End If
    End Sub
    ''' <summary>
    ''' Uses the function name as the counter. Any exception, such as a row without chkSelect,
    ''' returns 0 instead of a partial count.
    ''' </summary>
    Private Function fp_getGridSelectedItemsCount() As Integer
        Dim k As Integer = 0
        Dim chkSelect As HtmlControls.HtmlInputCheckBox

        Try
            For k = 0 To grid_invoice.Items.Count - 1
                chkSelect = CType(grid_invoice.Items(k).FindControl("chkSelect"), HtmlControls.HtmlInputCheckBox)
                If chkSelect.Checked = True Then
                    ' Each checked checkbox on the current page adds one.
                    fp_getGridSelectedItemsCount += 1
                End If
            Next
            Return fp_getGridSelectedItemsCount
        Catch ex As Exception
            Return 0
        End Try
    End Function
#End Region

End Class
End Namespace
