' Shows invoices, each joined to its project, in a paged grid that can be sorted, narrowed by a
' quick find, trimmed after a delete, printed as a report and left through a return link.
' Page_Load checks the session, caches the user's security strings once and then binds.
' lf_BindGrid is the central step. It runs the invoice query, removes a just-deleted row, stores
' the listed invoice IDs in Session("invoiceIDs"), totals the amounts and applies the sort. The
' sort handler and the print report both reuse that stored ID list. The sort order lives in
' ViewState("sortBy") and is also saved per user as "columnIndex|cssClass|sortExpression", which
' fp_getGridSortOrder reads back before every bind.
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BQTimeLock2015Netx64

Public Class InvoiceList
    Inherits System.Web.UI.Page

    Private InvoiceIDs As String

    ''' <summary>
    ''' Callers append this after " invoice ", so the query reads "from invoice left outer join
    ''' project ...". The left outer join keeps invoices that have no project row.
    ''' </summary>
    Public Shared gs_JoinClaus = " left outer join project on project.project_id = invoice.project_id"
    ''' <summary>
    ''' The text ends with "from " so each caller supplies the table. ISNULL turns a missing amount
    ''' into 0 so Sum(AMT) stays numeric, and turns a missing flag_draft into 0 for the draft check
    ''' in RowDataBound.
    ''' </summary>
    Public Shared gs_SQL As String = "select distinct invoice_id,flag_fully_paid,invoice.invoice_date," &
        "project.clc_project_leader_name as clc_leader_name,invoice.invoice_number,invoice.invoice_method, project.project_number," &
        "project.project_name,project.clc_contact_name as contact_name,isnull(invoice_amount,0) as AMT,invoice.created_by_id, ISNULL(flag_draft, 0) AS flag_draft " &
        "from "


    'REGION CONTROL EVENTS

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' If the stored session ID does not match, the timeout message is written and Response.End
        ' stops the request, so nothing below runs.
        If Session("ID") <> Session.SessionID Then 'this code detects an invalid session and displays message accordingly
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot) 'this is the return for iframe message
            Response.End()
        End If


        ' These hidden fields are registered on every request, postbacks included.
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        If Page.IsPostBack = False Then
            ' Each security string is fetched only once per session. RowDataBound reads single
            ' characters from it, so it must be set before the first bind.
            If Session("InvoiceSec") Is Nothing Then : Session("InvoiceSec") = LorleNia.Security.gf_getSecurity(LorleNia.Security.SecModules.BillingPayments) : End If
            If Session("ProjectSec") Is Nothing Then : Session("ProjectSec") = LorleNia.Security.gf_getSecurity(LorleNia.Security.SecModules.Projects) : End If
            lf_BindGrid()
        Else
            ' Only a postback whose event argument is "InvDel" rebinds here, removing the deleted
            ' row. Other postbacks rebind through their own control events.
            If Request.Form(postEventArgumentID).Trim = "InvDel" Then
                lf_BindGrid(pInvDel:=True)
            End If
        End If

    End Sub

    'REGION GRID HANDLING
    Private Sub lf_BindGrid(Optional ByVal sorting As Boolean = False, Optional ByVal pInvDel As Boolean = False, Optional ByVal pFind As Boolean = False)
        Try
            ' Loads the saved sort order into ViewState("sortBy") and restores the header sort CSS
            ' before any binding path runs.
            fp_getGridSortOrder()

            ' A sort rebinds only the invoice IDs stored by the previous bind, so the sorted grid
            ' shows the same set. When nothing is stored, a placeholder keeps the IN list from
            ' being empty.
            If sorting Then             '<---------------------re-binding required
                InvoiceIDs = CType(Session("invoiceIDs"), String)
                If String.IsNullOrEmpty(InvoiceIDs) Then
                    InvoiceIDs = Guid.Empty.ToString()
                End If
                Search.gf_BindGrid(Me, grdInvoices, "Invoice", True, gs_SQL + " invoice " + gs_JoinClaus + " where invoice.invoice_id in(" + InvoiceIDs + ")", 15)
            Else
                ' A normal visit lists every invoice. A visit from search either runs the quick
                ' find or lets Search.gf_BindGrid bind without SQL text.
                If Me.Page.Request.QueryString("requestFromSearch") Is Nothing Then
                    Search.gf_BindGrid(Me, grdInvoices, "Invoice", True, gs_SQL + " invoice " + gs_JoinClaus, 15)
                Else
                    If pFind = True Then
                        ' In VB, sFields(4) declares five elements, indices 0 to 4. These are the
                        ' five columns the find text is matched against.
                        Dim sFields(4) As String
                        sFields(0) = "clc_leader_name"
                        sFields(1) = "invoice_number"
                        sFields(2) = "project.project_number"
                        sFields(3) = "project.project_name"
                        sFields(4) = "project.clc_contact_name"
                        Me.grdInvoices.DataSource = gf_QuickSearchTable(gs_SQL + " invoice " + gs_JoinClaus, " invoice", sFields, txtFind.Text.Trim())
                        Me.grdInvoices.DataBind()
                    Else
                        Search.gf_BindGrid(Me, grdInvoices, "Invoice", False, String.Empty, 15)
                    End If
                End If
            End If
            ' The new table is replaced at once by the grid's DataSource, so every binding path
            ' above must leave a DataTable there.
            Dim gridData As New DataTable
            gridData = grdInvoices.DataSource

            ' The hidden field holds the ID of the deleted invoice. Its row is removed from the
            ' table in memory rather than by running the query again. Single quotes are doubled
            ' for the Select filter, and the field is cleared so a later postback does not repeat
            ' the removal.
            If pInvDel = True And hdnInvId.Value <> "" Then
                Dim row As DataRow() = gridData.Select("invoice_id='" & hdnInvId.Value.Replace("'", "''") & "'")
                If row.Length > 0 Then
                    gridData.Rows.Remove(row(0))
                    grdInvoices.DataSource = gridData
                    grdInvoices.DataBind()
                End If
                hdnInvId.Value = ""
            End If

            ' For two rows this gives "'id1','id2'", a ready-made SQL IN list that the sort rebind
            ' and the print report both use.
            InvoiceIDs = String.Join(",", gridData.AsEnumerable().[Select](Of String)(Function(d) "'" & Convert.ToString(d.Field(Of Guid)("invoice_id")) & "'").ToArray())
            Session("invoiceIDs") = InvoiceIDs

            ' The sum covers every row in the table, not just the visible page of 15.
            txtSumTotalInvoice.Text = AOCulture.gf_ApplyCurrencyFormat(gridData.Compute("Sum(AMT)", ""), 2)

            ' The bound table is re-sorted with a DataView on ViewState("sortBy") and bound again.
            ' The record count comes from the table's own rows.
            If Not grdInvoices.DataSource Is Nothing Then
                Dim gridData1 As New DataTable
                gridData1 = CType(grdInvoices.DataSource, DataTable)
                Dim dv As DataView = New DataView(gridData1)
                dv.Sort = ViewState("sortBy")
                grdInvoices.DataSource = dv.ToTable()
                grdInvoices.DataBind()
                Dim totalrec As Single = (gridData1.Rows.Count)
                fp_setGridtotalRecords(totalrec)
            End If
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Finds the clicked row's invoice, loads its project and stores the project's ID, number, name
    ''' and contact in session keys. For "Select" it also builds the detail page URL.
    ''' </summary>
    Private Sub grdInvoices_RowCommand(ByVal sender As Object, ByVal e As GridViewCommandEventArgs) Handles grdInvoices.RowCommand
        Dim DTProjectinfo As New DataTable
        Dim iID As String
        Try
            iID = CType(e.CommandSource.FindControl("invoiceid"), HiddenField).Value
            Dim proj = Invoice.gf_GetInvoiceDetail(Guid.Parse(iID))
            Session("pid") = proj.project_id.ToString()
            ' The project ID comes from the invoice detail. DTProjectinfo(0) assumes the query
            ' returns at least one row; otherwise the exception is caught and the later steps are
            ' skipped.
            Dim sProjectInfoQ As String = "select project_number, project_name, clc_contact_name from project PRJ where PRJ.project_id = '" & Session("pid").ToString & "'"
            DTProjectinfo = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), sProjectInfoQ)
            Session("pnum") = DTProjectinfo(0)("project_number").ToString
            Session("pnumber") = DTProjectinfo(0)("project_number").ToString
            Session("pname") = DTProjectinfo(0)("project_name").ToString
            Session("clientname") = DTProjectinfo(0)("clc_contact_name").ToString

            Dim strActionPage As String

            If e.CommandName = "Select" Then
                strActionPage = "InvoiceDetail.aspx?sCaller=INVLIST&InvoiceID=" & iID
                ' ReturnPage is passed on only when the query string has a non-empty value, and
                ' only once.
                If Not Request.QueryString("ReturnPage") Is Nothing And Request.QueryString("ReturnPage") <> String.Empty Then
                    If strActionPage.IndexOf("ReturnPage") = -1 Then
                        strActionPage = strActionPage & "&ReturnPage=" & Request.QueryString("ReturnPage")
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Sets the click action of each data row's copy button.
    ''' </summary>
    Private Sub grdInvoices_RowDataBound(ByVal sender As Object, ByVal e As GridViewRowEventArgs) Handles grdInvoices.RowDataBound
        Try
            If e.Row.RowType = DataControlRowType.DataRow Then
                Dim dbvalue As String = CType(e.Row.FindControl("invoiceid"), HiddenField).Value
                ' Each test has the form "(X and owner) or (X and not owner)", which reduces to X
                ' alone, so ownership never changes the result. Tests run in order: character 6 of
                ' InvoiceSec, then characters 75, 77 and 79 of ProjectSec. The first "0" found
                ' blocks the click with its message. For example, InvoiceSec(6)="1" and
                ' ProjectSec(75)="0" gives the 'Edit Invoices' message.
                If (Session("InvoiceSec")(6) = "0" And Session("gs_user_id") = CType(e.Row.FindControl("hdnuserid"), HiddenField).Value) Or (Session("InvoiceSec")(6) = "0" And (Not (Session("gs_user_id") = CType(e.Row.FindControl("hdnuserid"), HiddenField).Value))) Then
                    CType(e.Row.FindControl("cmd_copyitem"), ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('Edit Invoices','Billing & Payments');return false;")
                ElseIf (Session("ProjectSec")(75) = "0" And Session("gs_user_id") = CType(e.Row.FindControl("hdnuserid"), HiddenField).Value) Or (Session("ProjectSec")(75) = "0" And (Not (Session("gs_user_id") = CType(e.Row.FindControl("hdnuserid"), HiddenField).Value))) Then
                    CType(e.Row.FindControl("cmd_copyitem"), ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('Edit Invoices','Billing & Payments');return false;")
                ElseIf (Session("ProjectSec")(77) = "0" And Session("gs_user_id") = CType(e.Row.FindControl("hdnuserid"), HiddenField).Value) Or (Session("ProjectSec")(77) = "0" And (Not (Session("gs_user_id") = CType(e.Row.FindControl("hdnuserid"), HiddenField).Value))) Then
                    CType(e.Row.FindControl("cmd_copyitem"), ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('Preview and Print Invoices','Billing & Payments');return false;")
                ElseIf (Session("ProjectSec")(79) = "0" And Session("gs_user_id") = CType(e.Row.FindControl("hdnuserid"), HiddenField).Value) Or (Session("ProjectSec")(79) = "0" And (Not (Session("gs_user_id") = CType(e.Row.FindControl("hdnuserid"), HiddenField).Value))) Then
                    CType(e.Row.FindControl("cmd_copyitem"), ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('View Invoices','Billing & Payments');return false;")
                Else
                    ' When no check blocks the click, a draft row's button does nothing and any
                    ' other row's button opens the invoice detail in a popup window.
                    If CType(e.Row.FindControl("hdnDraft"), HiddenField).Value = "1" Then
                        CType(e.Row.FindControl("cmd_copyitem"), ImageButton).Attributes.Add("onclick", "return false;")
                    Else
                        CType(e.Row.FindControl("cmd_copyitem"), ImageButton).Attributes.Add("onclick", "window.open('../Billing/InvoiceDetail.aspx?sCaller=INVLIST&RQF=LIST&InvoiceID=" + dbvalue + "','newwin','toolbar=no,menubar=no,scrollbars=no,statusbar=no,resizable:no,height=650,width=1125,left=80,top=109.5');")
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' The page change rebinds with default arguments, so it runs the full query rather than the
    ''' stored ID list.
    ''' </summary>
    Private Sub grdInvoices_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles grdInvoices.PageIndexChanging
        grdInvoices.PageIndex = e.NewPageIndex
        lf_BindGrid()
    End Sub
    ''' <summary>
    ''' Clicking the same field flips between ASC and DESC, and a new field starts at DESC. The
    ''' header loop below can then override that choice.
    ''' </summary>
    Private Sub grdInvoices_Sorting(ByVal sender As Object, ByVal e As GridViewSortEventArgs) Handles grdInvoices.Sorting
        Try
            Dim sortIcon As String

            If ViewState("fs_LastSortField") = e.SortExpression Then
                If ViewState("fs_LastSortOrder") = "ASC" Then
                    ViewState("sortBy") = e.SortExpression & " DESC"
                    ViewState("fs_LastSortOrder") = "DESC"

                Else
                    ViewState("sortBy") = e.SortExpression & " ASC"
                    ViewState("fs_LastSortOrder") = "ASC"

                End If
            Else
                ViewState("sortBy") = e.SortExpression & " DESC"
                ViewState("fs_LastSortField") = e.SortExpression
                ViewState("fs_LastSortOrder") = "DESC"
            End If

            ' Column 0 is skipped. The clicked column's CSS class decides the final order: NoSort
            ' or ASC becomes DESC, and DESC becomes ASC. Every other sortable column is reset to
            ' NoSort. For example, a header already marked gridHeaderSortDESC ends as "expr ASC".
            For i As Integer = 1 To grdInvoices.Columns.Count - 1
                If grdInvoices.Columns(i).SortExpression = "" Then
                Else
                    If e.SortExpression = grdInvoices.Columns(i).SortExpression Then
                        If grdInvoices.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort" Then
                            grdInvoices.Columns(i).HeaderStyle.CssClass = "gridHeaderSortDESC"
                            sortIcon = i & "|" & "gridHeaderSortDESC"
                            ViewState("sortBy") = e.SortExpression & " DESC"
                        ElseIf grdInvoices.Columns(i).HeaderStyle.CssClass = "gridHeaderSortASC" Then
                            grdInvoices.Columns(i).HeaderStyle.CssClass = "gridHeaderSortDESC"
                            sortIcon = i & "|" & "gridHeaderSortDESC"
                            ViewState("sortBy") = e.SortExpression & " DESC"
                        ElseIf grdInvoices.Columns(i).HeaderStyle.CssClass = "gridHeaderSortDESC" Then
                            grdInvoices.Columns(i).HeaderStyle.CssClass = "gridHeaderSortASC"
                            sortIcon = i & "|" & "gridHeaderSortASC"
                            ViewState("sortBy") = e.SortExpression & " ASC"
                        Else
                            grdInvoices.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort"
                        End If
                    Else
                        grdInvoices.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort"
                    End If
                End If
            Next

            ' The saved value is keyed per user. It reads "columnIndex|cssClass|sortBy", for
            ' example "3|gridHeaderSortASC|invoice_number ASC", which fp_getGridSortOrder splits
            ' back into its parts.
            Dim strSettingKey As String = "ListInvoiceListSortOrder" & "|" & Session("gs_user_Id").ToString
            Dim strSortOrder As String = sortIcon & "|" & ViewState("sortBy")
            gf_WriteSettings("", strSettingKey, strSortOrder)

            ' The rebind reloads the saved order through fp_getGridSortOrder and binds the stored
            ' IDs. The table is then sorted once more here on ViewState("sortBy").
            lf_BindGrid(True)

            Dim dt As DataTable
            dt = TryCast(grdInvoices.DataSource, DataTable)
            If dt IsNot Nothing Then
                Dim dv As DataView = New DataView(dt)
                dv.Sort = ViewState("sortBy")
                grdInvoices.DataSource = dv.ToTable()
                grdInvoices.DataBind()
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Binds the full invoice query again and refreshes the stored ID list and the record count
    ''' shown on the client.
    ''' </summary>
    Protected Sub lnkFindAll_Click(sender As Object, e As EventArgs) Handles lnkFindAll.Click
        Try
            Search.gf_BindGrid(Me, grdInvoices, "Invoice", True, gs_SQL + " invoice " + gs_JoinClaus, 15)
            Dim gridData As DataTable = CType(grdInvoices.DataSource, DataTable)

            InvoiceIDs = String.Join(",", gridData.AsEnumerable().[Select](Of String)(Function(d) "'" & Convert.ToString(d.Field(Of Guid)("invoice_id")) & "'").ToArray())
            Session("invoiceIDs") = InvoiceIDs

            fp_setGridtotalRecords(gridData.Rows.Count)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub lnk_return_Click(sender As Object, e As EventArgs) Handles lnk_return.Click
        Dim strReturnPage As String

        ' With no ReturnPage, the default is the project's invoice panel. Billing and
        ' Billing_Projects both go to the Project tab, and an unrecognised value redirects
        ' nowhere.
        If IsNothing(Request.QueryString("ReturnPage")) Then
            strReturnPage = "Project_Invoices"
        Else
            strReturnPage = Request.QueryString("ReturnPage")
        End If
        Select Case strReturnPage
            Case "Contact_Invoices"
                ' When the list was opened from search, Contact_Invoices goes back to the billing
                ' search instead of the contact.
                If Not Request.QueryString("requestFromSearch") Is Nothing Then
                    Response.Redirect("../Search/BillingSearch.aspx")
                Else
                    Response.Redirect("../Contact/ContactEdit.aspx?ContactId=" & Request.QueryString("ContactId") & "&Page=Contact&PanelToShow=Contact_Invoice.aspx")
                End If
            Case "Billing"
                Response.Redirect("../Billing/Billing.aspx?Page=Billing&SelTab=Project")
            Case "Billing_Projects"
                Response.Redirect("../Billing/Billing.aspx?Page=Billing&SelTab=Project")
            Case "Billing_Outstanding"
                Response.Redirect("../Billing/Billing.aspx?Page=Billing&SelTab=Outstanding")
            Case "Billing_History"
                Response.Redirect("../Billing/Billing.aspx?Page=Billing&SelTab=History")
            Case "Billing_Drafts"
                Response.Redirect("../Billing/Billing.aspx?Page=Billing&SelTab=Drafts")
            Case "Project_Invoices"
                Response.Redirect("../Project/ProjectDetailView.aspx?pid=" & Request.QueryString("pid") & "&Page=Project&PanelToShow=ProjectBilling.aspx&InnerLink=Invoices")
            Case "Project_Options"
                Response.Redirect("../Project/ProjectDetailView.aspx?pid=" & Request.QueryString("pid") & "&Page=Project&PanelToShow=ProjectBilling.aspx&InnerLink=Options")
            Case "Search"
                Response.Redirect("../Search/BillingSearch.aspx")
        End Select
    End Sub

    ''' <summary>
    ''' An empty setting falls back to sorting by invoice_number. Otherwise part 2 becomes the sort
    ''' expression and part 0 picks the column whose header gets the CSS class in part 1. A value
    ''' that fails to split or convert throws, and the exception is caught.
    ''' </summary>
    Private Sub fp_getGridSortOrder()
        Try
            Dim strAppName As String = ""
            Dim strSettingKey As String = "ListInvoiceListSortOrder" + "|" + Session("gs_user_Id")
            Dim strResult As String
            strResult = gf_GetSettings(strAppName, strSettingKey, "", "String")

            'set default order
            If strResult = "" Then
                ViewState("sortBy") = "invoice_number"
            Else
                Dim iColIndex As Integer

                ViewState("sortBy") = strResult.Split(New Char() {"|"c})(2) 'set sort order for db query
                iColIndex = strResult.Split(New Char() {"|"c})(0) 'get column index to set sort icon
                grdInvoices.Columns(iColIndex).HeaderStyle.CssClass = strResult.Split(New Char() {"|"c})(1)
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub cmdFind_Click(sender As Object, e As ImageClickEventArgs) Handles cmdFind.Click
        ' The skipped arguments default to False, so only pFind is True. The quick find itself
        ' runs only when requestFromSearch is present.
        lf_BindGrid(, , True)
    End Sub

    Private Sub fp_setGridtotalRecords(totalrec As Single)
        Try
            ' Runs fp_getGridSortOrder again so the header sort CSS is restored after binding. It
            ' then registers a client call with the record count and 25.
            fp_getGridSortOrder()
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "Tot", "gf_SetGridTotalRecords('grdInvoices', " & totalrec & ", 25)", True)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub lnkPrintInvoicelist_Click(sender As Object, e As EventArgs) Handles lnkPrintInvoicelist.Click
        Dim sReports, sWhereClauseCriteria, sReportFilter, sSessionName As String
        Try
            sReports = "Invoice List" 'Report list name need the claplication look in the table list into Report_application db
            ' Builds the report filter from the stored ID list, for example "INVID IN
            ' ('id1','id2')". When nothing is stored, a single placeholder ID is used.
            sWhereClauseCriteria = "INVID IN (" & If(String.IsNullOrEmpty(CStr(Session("invoiceIDs"))), "'" & Guid.Empty.ToString() & "'", CStr(Session("invoiceIDs"))) & ")"
            sSessionName = "ReportDocument_" & sReports

            ' An empty string from PrintReport counts as success. The report center window opens
            ' only if a report document is also stored under the "ReportDocument_Invoice List"
            ' session key.
            If report.PrintReport(sReports, 0, sReportFilter, Nothing, Nothing, Nothing, False, sWhereClauseCriteria, "") = String.Empty Then
                If Not Session(sSessionName) Is Nothing Then
                    Me.Page.ClientScript.RegisterClientScriptBlock(Me.GetType, _
                            "MyWin", "<script language=Javascript>window.open('../Main/ReportCenter.aspx?LoadApp=CONTEXTREPORT&SessionName=" & Server.UrlEncode(sSessionName) & "','_Blank','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');" + "<" + "/" + "script>")
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub
End Class
