Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Web.UI

''' <summary>
''' Code-behind for the billing history page. It shows invoices in a pageable, sortable grid,
''' filtered by project, client, principal, dates, method, export and payment state and an
''' invoice-number range. Each user's last sort is kept in settings. Checked rows can be printed in
''' bulk or emailed, up to 10 at a time.
''' </summary>
Public Class Billing_Histoyr
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Runs the session check first, and Response.End stops the request so nothing below runs for
    ''' an expired session. On first load it reads security, restores the saved sort, fills the
    ''' filters and binds the grid. On postbacks it looks at __EVENTTARGET for two script-raised
    ''' events: "generateInvoice" and "sendEmails".
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ''Check for Invalid Session
        If Session("ID") <> Me.Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        ''''''''''''''''''

        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)


        'Security - No View ~ hide buttons
        If Not IsPostBack Then
            ' The security lookup runs only when the session has no cached value, so it happens
            ' once per session and later permission changes are not seen until the key is cleared.
            If Session("ProjectSec") Is Nothing Then
                Session("ProjectSec") = LorleNia.Security.gf_getSecurity(LorleNia.Security.SecModules.Projects)
            End If

            ' Each hidden field is set to "0" only on denial; otherwise it keeps its markup value
            ' for the client script to read.
            If Session("ProjectSec")(77) = "0" Then 'do not allow Edit if denied 'Finalize
                hdnPrintFinalizeInvoice.Value = "0"
            End If
            If Session("ProjectSec")(79) = "0" Then 'do not allow View if denied 'View
                hdnViewInv.Value = "0"
            End If
        End If

        ' Order matters here. fp_getGridSortOrder must run before fillGrid because fillGrid sorts
        ' by ViewState("sortBy"). fpFillFilters must also run first, so every dropdown selects its
        ' blank placeholder row, whose Guid.Empty value fillGrid reads as no filter.
        If Not IsPostBack Then
            fp_getGridSortOrder()

            fpFillFilters()
            fillGrid()
        Else
            'Post back was from a click in Preview or other crystal report visible on the page... Allow currency formatting to take place
            Dim sCurrentEventTarget As String = Me.Page.Request.Params.Get(postEventSourceID)

            ' The event argument carries the invoice identifier handed to the preview call.
            If sCurrentEventTarget = "generateInvoice" Then    'FieldName.text gets translated into LinkButton1$text in the EVENTTARGET property of the postback object.
                Invoice.gf_PreviewInvoice(Page.Request.Params.Get(postEventArgumentID), False, "", False, False)
                ' The flag is cleared so that the next preview on this session is not aborted too.
                If Session("AbortTemplateLoad") = True Then 'Preview invoice was called but template was deleted before hand ... user email cancelled ... 
                    Session("AbortTemplateLoad") = False
                Else
                    'Handles opening a Crystal report
                    Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectOptions), "MyWin", "<script language=Javascript>window.open('../Main/ReportCenter.aspx?LoadApp=CONTEXTREPORT&SessionName=""','Test','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');</script>")
                End If
            End If

            ' The event argument must read as "True" or "False", because CBool throws on other
            ' text. It becomes openMultiWindow, and the email-flag check is always skipped from
            ' here.
            If Request.Form(postEventSourceID).Trim() = "sendEmails" Then
                fp_EmailInvoices(True, "Client", "EMAIL", CBool(Request.Form(postEventArgumentID).Trim()))
            End If
        End If

        AOCulture.gf_AddDateFormatAndCurrencyInfo(Me)
        ' The date format is removed from the two date boxes here and applied again in PreRender.
        ' The filter change handlers, which run between Load and PreRender and call fillGrid,
        ' therefore parse the boxes in their unformatted form.
        AOCulture.gf_RemoveFormat(AOCulture.Format.DateFormat, startTxt, toTxt)

        If Not IsPostBack Then
            ' Logged only on first load, so paging, sorting and filter postbacks do not record
            ' extra page views.
            AOCulture.gf_SaveUserPageView(Me, LorleNia.Security.SecModules.BillingPayments, "History", "")
        End If

    End Sub
    ''' <summary>
    ''' Turns every filter control into an argument for gf_GetBillingHistory, sorts the result by
    ''' ViewState("sortBy") and binds it. It then sets the row count and the two totals. Any
    ''' exception is only traced, so the grid and labels keep whatever they showed before.
    ''' </summary>
    Private Sub fillGrid()


        Try

            ' The page size comes from the rows dropdown by implicit conversion, so a change there
            ' takes effect on the next call.
            historyGrd.PageSize = ddlrowsno.SelectedValue()


            Dim projid As Guid?
            ' An empty selection, or the Guid.Empty placeholder row, leaves the Nullable as
            ' Nothing, which means no project filter. Non-GUID text makes Guid.Parse throw into
            ' the outer Catch. The client and principal blocks below follow the same rule.
            If Not String.IsNullOrEmpty(ddlprojects.SelectedValue) AndAlso Not System.Guid.Parse(ddlprojects.SelectedValue) = Guid.Empty Then
                Dim uProjID As New Guid(ddlprojects.SelectedValue)
                projid = uProjID
            End If

            Dim clientid As Guid?
            If Not String.IsNullOrEmpty(ddlclients.SelectedValue) AndAlso Not System.Guid.Parse(ddlclients.SelectedValue) = Guid.Empty Then
                Dim uClientId As New Guid(ddlclients.SelectedValue)
                clientid = uClientId
            End If

            Dim prinid As Guid?
            If Not String.IsNullOrEmpty(ddlprincipal.SelectedValue) AndAlso Not System.Guid.Parse(ddlprincipal.SelectedValue) = Guid.Empty Then
                Dim uPrinID As New Guid(ddlprincipal.SelectedValue)
                prinid = uPrinID
            End If


            ' A blank or unparsable start date becomes 200 years before today, which in effect
            ' removes the lower bound. For example, "abc" in the box filters nothing out at the
            ' start.
            Dim firstday As Date
            If Not String.IsNullOrEmpty(startTxt.Text) Then
                If Not Date.TryParse(startTxt.Text, firstday) Then
                    firstday = Date.Now.AddYears(-200).Date
                End If
            Else
                firstday = Date.Now.AddYears(-200).Date
            End If

            ' A blank end date becomes 100 years ahead and an unparsable one becomes Date.MaxValue
            ' less 500 years. Either way the upper bound lies far in the future.
            Dim lastday As Date
            If Not String.IsNullOrEmpty(toTxt.Text) Then
                If Not Date.TryParse(toTxt.Text, lastday) Then
                    lastday = Date.MaxValue.AddYears(-500).Date
                End If
            Else
                lastday = Date.Now.AddYears(100).Date
            End If


            ' An empty string is passed when no invoice method is chosen.
            Dim method As String
            If Not String.IsNullOrEmpty(ddlinvmethod.SelectedValue) Then
                method = ddlinvmethod.SelectedValue
            Else
                method = String.Empty
            End If


            ' When their dropdowns are empty, e and pay stay at the Short default of 0. Otherwise
            ' the selected value is converted implicitly, so it must be numeric.
            Dim e As Short
            If Not String.IsNullOrEmpty(ddlExported.SelectedValue) Then
                e = ddlExported.SelectedValue
            End If

            Dim pay As Short
            If Not String.IsNullOrEmpty(ddlpaymentlst.SelectedValue) Then
                pay = ddlpaymentlst.SelectedValue
            End If

            ' The invoice-number bounds default to 0 when blank. They are read as Long but passed
            ' through CInt, so a value above Int32.MaxValue throws OverflowException, which the
            ' Catch swallows.
            Dim InvFrom As Long
            If Not String.IsNullOrEmpty(txtFrom.Text) Then
                InvFrom = txtFrom.Text
            End If

            Dim InvTo As Long
            If Not String.IsNullOrEmpty(txtTo.Text) Then
                InvTo = txtTo.Text
            End If

            Dim dt As DataTable


            dt = Invoice.gf_GetBillingHistory(projid, firstday, lastday, clientid, prinid, method, e, pay, CInt(InvFrom), CInt(InvTo))

            ' The DataView applies a sort string such as "invoice_date DESC". ToTable then copies
            ' the rows in that order, so the grid is bound to a sorted DataTable, not to the view.
            If Not dt Is Nothing Then
                Dim dv As New DataView(dt)
                dv.Sort = ViewState("sortBy")
                historyGrd.DataSource = dv.ToTable
                historyGrd.DataBind()
            End If

            ' The count and both sums cover every returned row, not just the page on display. AMT
            ' and INVREM must exist as columns in the result.
            lblNo.Text = dt.Rows.Count
            lblInvTotals.Text = dt.Compute("Sum(AMT)", "")
            lblBalanceDue.Text = dt.Compute("Sum(INVREM)", "")


        Catch myexcp As Exception

            Trace.Write(myexcp.ToString())

        End Try

    End Sub
    ''' <summary>
    ''' Rebinding reruns the whole query with the current filters and sort, then shows the requested
    ''' page.
    ''' </summary>
    Private Sub historyGrd_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles historyGrd.PageIndexChanging
        historyGrd.PageIndex = e.NewPageIndex
        fillGrid()
    End Sub

    ''' <summary>
    ''' Formats each row as it binds. Header cells get "Sort by" tooltips, data cells get their own
    ''' text as a tooltip, and the lock icon and column text are adjusted. Any exception leaves the
    ''' row partly formatted without a message.
    ''' </summary>
    Protected Sub historyGrd_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles historyGrd.RowDataBound
        Try

            If e.Row.RowType = DataControlRowType.Header Then

                ' The loop assumes each row has exactly as many cells as the grid has columns.
                For i As Integer = 0 To (historyGrd.Columns.Count - 1)
                    e.Row.Cells(i).ToolTip = "Sort by " & historyGrd.Columns(i).HeaderText
                Next
            End If

            If e.Row.RowType = DataControlRowType.DataRow Then

                For i As Integer = 0 To (historyGrd.Columns.Count - 1)
                    e.Row.Cells(i).ToolTip = e.Row.Cells(i).Text
                Next

                Dim lock As Image = CType(e.Row.FindControl("lockImg"), Image)

                ' Cell indexes are positional: 9 is the lock status, 2 the method, and 4 and 5 the
                ' truncated texts. Reordering the columns in markup shifts all of them.
                If e.Row.Cells(9).Text = "Locked" Then
                    lock.Visible = True
                Else
                    lock.Visible = False
                End If

                ' The comparison is upper-cased, so the two long method names are shortened
                ' whatever their case.
                If e.Row.Cells(2).Text.ToUpper() = "PERCENT OF CONSTRUCTION" Then e.Row.Cells(2).Text = "POC" Else If e.Row.Cells(2).Text.ToUpper() = "MULTIPLE OF DSE/DPE" Then e.Row.Cells(2).Text = "DSE/DPE"

                ' Column 4 is cut to 18 characters plus "..." and column 5 to 20 plus "...". A
                ' 25-character value therefore shows as 21 or 23 characters, and its full text
                ' stays in the tooltip.
                If e.Row.Cells(4).Text.Length > 20 Then
                    e.Row.Cells(4).ToolTip = e.Row.Cells(4).Text
                    e.Row.Cells(4).Text = e.Row.Cells(4).Text.Substring(0, 18) & "..."
                End If
                If e.Row.Cells(5).Text.Length > 20 Then
                    e.Row.Cells(5).ToolTip = e.Row.Cells(5).Text
                    e.Row.Cells(5).Text = e.Row.Cells(5).Text.Substring(0, 20) & "..."
                End If

            End If

        Catch ex As Exception
        'do nothing
        End Try
    End Sub
    ''' <summary>
    ''' Fills the principal, client and project dropdowns. Each gets a DISTINCT query limited to
    ''' finalized invoices of the session's ol_client, plus a blank first row whose value is
    ''' Guid.Empty.
    ''' </summary>
    Private Sub fpFillFilters()


        'Fill Principal dropdown list
        Dim sqlGetPrincipal As String = " SELECT DISTINCT C.contact_name, I.principle_id FROM invoice I " & _
                                        "INNER JOIN user_table U ON I.principle_id = U.user_id " & _
                                        " INNER JOIN contact C ON U.contact_id = C.contact_id " & _
                                        "WHERE I.ol_client_id = '" & Session("gs_ol_client").ToString.Replace("'", "''") & "' AND I.flag_finalized  = 1 " & _
                                        " ORDER BY C.contact_name ASC"

        Dim dt As DataTable
        dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), sqlGetPrincipal)

        ' The placeholder is written by position: column 0 is the text and column 1 the value.
        ' Each SELECT must therefore list the text column first.
        Dim supRow As DataRow = dt.NewRow
        supRow(0) = ""
        supRow(1) = Guid.Empty
        dt.Rows.InsertAt(supRow, 0)

        ddlprincipal.DataSource = dt
        ddlprincipal.DataTextField = "contact_name"
        ddlprincipal.DataValueField = "principle_id"
        ddlprincipal.DataBind()
        ' The table is disposed only after DataBind, once the list items have been built from it.
        dt.Dispose()


        'Fill Client Dropdown
        sqlGetPrincipal = " SELECT DISTINCT C.contact_name, I.contact_id FROM invoice I " & _
                                        "INNER JOIN contact C ON I.contact_id = C.contact_id " & _
                                        " WHERE I.ol_client_id = '" & Session("gs_ol_client").ToString.Replace("'", "''") & "' AND I.flag_finalized  = 1 " & _
                                        " ORDER BY C.contact_name ASC "

        dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), sqlGetPrincipal)

        supRow = dt.NewRow
        supRow(0) = ""
        supRow(1) = Guid.Empty
        dt.Rows.InsertAt(supRow, 0)

        ddlclients.DataSource = dt
        ddlclients.DataTextField = "contact_name"
        ddlclients.DataValueField = "contact_id"
        ddlclients.DataBind()
        dt.Dispose()


        'Fill project dropdown lists.
        sqlGetPrincipal = "SELECT DISTINCT P.project_number + ' : ' + P.project_name as projectNameFull, " & _
                                      " I.project_id FROM invoice I INNER JOIN project  P ON I.project_id = P.project_id " & _
                                      "WHERE I.ol_client_id = '" & Session("gs_ol_client").ToString.Replace("'", "''") & "' " & _
                                      " AND  I.flag_finalized  = 1 " & _
                                      " ORDER BY projectNameFull ASC "

        dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), sqlGetPrincipal)

        supRow = dt.NewRow
        supRow(0) = ""
        supRow(1) = Guid.Empty
        dt.Rows.InsertAt(supRow, 0)

        ddlprojects.DataSource = dt
        ddlprojects.DataTextField = "projectNameFull"
        ddlprojects.DataValueField = "project_id"
        ddlprojects.DataBind()
        dt.Dispose()


    End Sub

    ''' <summary>
    ''' One handler serves every filter control, so any change reruns fillGrid with all current
    ''' filter values together.
    ''' </summary>
    Protected Sub startTxt_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFrom.TextChanged, txtTo.TextChanged, ddlpaymentlst.SelectedIndexChanged, toTxt.TextChanged, ddlprojects.SelectedIndexChanged, ddlinvmethod.SelectedIndexChanged, ddlExported.SelectedIndexChanged, ddlclients.SelectedIndexChanged, startTxt.TextChanged, ddlprincipal.SelectedIndexChanged
        fillGrid()
    End Sub
    ''' <summary>
    ''' On the first click a column sorts descending, and further clicks on the same column
    ''' alternate. For example, if column 3 has expression AMT and class gridHeaderNoSort, the first
    ''' click sets "AMT DESC" and class gridHeaderSortDESC and saves "3|gridHeaderSortDESC|AMT
    ''' DESC". The next click turns both to ASC.
    ''' </summary>
    Private Sub historyGrd_Sorting(sender As Object, e As GridViewSortEventArgs) Handles historyGrd.Sorting

        Dim settingvalue As String

        If Me.ViewState("fs_LastSortField") = e.SortExpression Then
            If Me.ViewState("fs_LastSortOrder") = "ASC" Then
                Me.ViewState("sortBy") = e.SortExpression & " DESC"
                Me.ViewState("fs_LastSortOrder") = "DESC"
            Else
                Me.ViewState("sortBy") = e.SortExpression & " ASC"
                Me.ViewState("fs_LastSortOrder") = "ASC"
            End If
        Else
            ' A new column always starts descending, and the field is remembered so that the next
            ' click on it toggles.
            Me.ViewState("sortBy") = e.SortExpression & " DESC"
            Me.ViewState("fs_LastSortField") = e.SortExpression
            Me.ViewState("fs_LastSortOrder") = "DESC"
        End If

        fillGrid()


        'save the setting if it is positive i.e. visible
        Me.ViewState("sortBy") = e.SortExpression


        ' The loop starts at 1, so column 0's header class is never changed. Only columns with a
        ' SortExpression are considered.
        For i As Integer = 1 To (historyGrd.Columns.Count - 1)

            'if this is the first or the second column it is online id or actual id 
            If historyGrd.Columns(i).SortExpression = "" Then
                'do nothing
            Else
                'compare it with what it has been sorted with
                If e.SortExpression = historyGrd.Columns(i).SortExpression Then

                    ' For the clicked column, the header class is moved on to its next state and
                    ' ViewState("sortBy") is rebuilt to match it, replacing the bare expression
                    ' set just above.
                    If historyGrd.Columns(i).HeaderStyle.CssClass.Contains("gridHeaderNoSort") Then
                        'if it is not sorted 
                        'now it can be sorted either ascending or descending 
                        'set the value to descending at first
                        historyGrd.Columns(i).HeaderStyle.CssClass = historyGrd.Columns(i).HeaderStyle.CssClass.Replace("gridHeaderNoSort", "gridHeaderSortDESC")
                        settingvalue = i & "|gridHeaderSortDESC"

                        Me.ViewState("sortBy") = e.SortExpression & " DESC"

                    ElseIf historyGrd.Columns(i).HeaderStyle.CssClass.Contains("gridHeaderSortASC") Then
                        'if it is sorted Ascending
                        'set it to descending
                        historyGrd.Columns(i).HeaderStyle.CssClass = historyGrd.Columns(i).HeaderStyle.CssClass.Replace("gridHeaderSortASC", "gridHeaderSortDESC")
                        settingvalue = i & "|gridHeaderSortDESC"
                        Me.ViewState("sortBy") = e.SortExpression & " DESC"

                    ElseIf historyGrd.Columns(i).HeaderStyle.CssClass.Contains("gridHeaderSortDESC") Then
                        'if it is sorted Descending
                        'set it to ascending
                        historyGrd.Columns(i).HeaderStyle.CssClass = historyGrd.Columns(i).HeaderStyle.CssClass.Replace("gridHeaderSortDESC", "gridHeaderSortASC")
                        settingvalue = i & "|gridHeaderSortASC"
                        Me.ViewState("sortBy") = e.SortExpression & " ASC"

                    Else
                        If historyGrd.Columns(i).HeaderStyle.CssClass.Contains("textalignright") Then
                            ' Right alignment is kept when the class is reset, because assigning
                            ' the whole class would otherwise drop it.
                            historyGrd.Columns(i).HeaderStyle.CssClass = "textalignright gridHeaderNoSort"
                        Else
                            historyGrd.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort"
                        End If


                    End If
                Else
                    'if it is not sorted by this column it should be set to not sorted case. 
                    'no sorting will be done on this table when it is not sorted.

                    If historyGrd.Columns(i).HeaderStyle.CssClass.Contains("textalignright") Then
                        ' Every other sortable column goes back to the unsorted style.
                        historyGrd.Columns(i).HeaderStyle.CssClass = "textalignright gridHeaderNoSort"
                    Else
                        historyGrd.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort"
                    End If


                End If

            End If

        Next

        '   write the settings for the sort order for the grid
        Dim LabelName As String
        Dim SortOrder As String

        ' The setting is stored per user as "columnIndex|cssClass|sortBy", and fp_getGridSortOrder
        ' splits it on "|" to restore the sort. If no column matched, settingvalue is Nothing and
        ' the saved value begins with "|".
        LabelName = "BillingHistorySortOrder|" & Session("gs_user_Id").ToString
        SortOrder = settingvalue & "|" & Me.ViewState("sortBy")
        gf_WriteSettings("", LabelName, SortOrder)


        ' Only a DataView data source is sorted again here. For any other source the method ends
        ' once the setting is saved.
        Dim myWantedDataView As DataView = TryCast(historyGrd.DataSource, DataView)
        If myWantedDataView Is Nothing Then
            Exit Sub
        End If


        Dim dt As DataTable
        dt = myWantedDataView.ToTable()

        If Not dt Is Nothing Then
            Dim dv As New DataView(dt)
            dv.Sort = ViewState("sortBy")
            historyGrd.DataSource = dv.ToTable
            historyGrd.DataBind()
        End If

    End Sub
    ''' <summary>
    ''' Loads all finalized invoices with the shared InvoiceList query pieces and puts the table in
    ''' Search.currentTable and Search.SearchedDataTable for the list page. A startup script then
    ''' points the parent window at that page and closes this window.
    ''' </summary>
    Private Sub lnkList_Click(sender As Object, e As EventArgs) Handles lnkList.Click

        Dim newurl As String = "../ListForms/InvoiceList.aspx?Page=Billing&ReturnPage=Billing_History"
        Dim dt As New DataTable


        ''''''''''''Build the list of all close project and go to the selected item 
        'get the table
        Dim sSQLstring As String
        ' The table name " invoice " goes between the shared select fragment and the join clause,
        ' and the finalized filter is appended after them.
        sSQLstring = InvoiceList.gs_SQL + " invoice " + InvoiceList.gs_JoinClaus + " WHERE invoice.flag_finalized = 1"
        dt = gf_GetDataTable2(CType(Context.Session("cnGlobal"), SqlConnection), sSQLstring)

        If Not (dt Is Nothing) Then

            Search.currentTable = "invoice"
            Search.SearchedDataTable = dt
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "refresh", "javascript:window.parent.location='" & newurl & "'; window.close();", True)

        End If

    End Sub

    ''' <summary>
    ''' One handler serves both clear buttons, which are told apart by the sender's ID. A cleared
    ''' box falls back to fillGrid's wide default date range.
    ''' </summary>
    Protected Sub cmdcleardate_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdcleartodate.Click, cmdclearfromdate.Click
        Try

            If CType(sender, ImageButton).ID = "cmdclearfromdate" Then
                startTxt.Text = ""
            ElseIf CType(sender, ImageButton).ID = "cmdcleartodate" Then
                toTxt.Text = ""
            End If

            fillGrid()

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Runs after every event handler, so the date boxes and the totals labels get their display
    ''' format on every request.
    ''' </summary>
    Private Sub Billing_Histoyr_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
        AOCulture.gf_ApplyFormat(AOCulture.Format.DateFormat, startTxt, toTxt)
        AOCulture.gf_ApplyFormat(AOCulture.Format.CurrencyFormat, lblInvTotals, lblBalanceDue)
    End Sub

    ''' <summary>
    ''' Bulk-prints the checked rows. The array has Rows.Count + 1 slots, and slot i holds row i's
    ''' hdnInvNo only when row i is checked. Unchecked rows leave Nothing in their slots, so the
    ''' array passed on is positional and may have gaps.
    ''' </summary>
    Private Sub lnkPrint_Click(sender As Object, e As EventArgs) Handles lnkPrint.Click


        'Generate bulk invoice.
        Dim arrInvoiceNo() As String
        Try
            Dim chkSlctItms As CheckBox
            For i As Integer = 0 To (historyGrd.Rows.Count - 1)
                ' The ReDim runs on every pass at the same size. Preserve keeps the entries
                ' already filled.
                ReDim Preserve arrInvoiceNo(historyGrd.Rows.Count)
                chkSlctItms = CType(historyGrd.Rows(i).Cells(7).FindControl("chkSelect"), CheckBox)
                If chkSlctItms.Checked Then
                    arrInvoiceNo(i) = CType(historyGrd.Rows(i).FindControl("hdnInvNo"), HiddenField).Value
                End If
            Next
            Invoice.gf_BulkPreviewInvoice(arrInvoiceNo)

        Catch ex As Exception 'do nothing
        End Try

    End Sub
    ''' <summary>
    ''' Restores the user's saved sort. If there is none, the default is "invoice_date ASC".
    ''' Otherwise the parts are index, class and sort string: "3|gridHeaderSortDESC|AMT DESC" gives
    ''' sortBy "AMT DESC" and column 3 the header class gridHeaderSortDESC.
    ''' </summary>
    Private Sub fp_getGridSortOrder()


        Dim sortorder As String
        Dim colNo As Integer

        Try

            Dim settingKey As String = "BillingHistorySortOrder|" + Session("gs_user_Id")
            sortorder = gf_GetSettings("", settingKey, "", "String")


            If sortorder = "" Then
                'Default sort 
                Me.ViewState("sortBy") = "invoice_date ASC"
            Else
                ' sortBy is set before the column index is parsed. A malformed value that fails
                ' later still leaves this sort in place, and the error is swallowed.
                Me.ViewState("sortBy") = sortorder.Split("|")(2)

                colNo = CInt(sortorder.Split("|")(0))

                ' A right-aligned header keeps its alignment class ahead of the restored sort
                ' class.
                If historyGrd.Columns(colNo).HeaderStyle.CssClass.Contains("textalignright") Then
                    historyGrd.Columns(colNo).HeaderStyle.CssClass = "textalignright " & sortorder.Split("|")(1)
                Else
                    historyGrd.Columns(colNo).HeaderStyle.CssClass = sortorder.Split("|")(1)
                End If

            End If

        Catch myex As Exception


        End Try
    End Sub
    ''' <summary>
    ''' fillGrid reads the new page size from this dropdown before binding.
    ''' </summary>
    Protected Sub ddlrowsno_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddlrowsno.SelectedIndexChanged
        fillGrid()
    End Sub

    ''' <summary>
    ''' Emails the checked invoices. For each one it looks up the client, project and invoice
    ''' number, then the billing email of the project's client. It builds a delimited
    ''' recipient-and-message string and a comma-separated list of invoice numbers. Both go to
    ''' gf_PreviewInvoice once, after the loop.
    ''' </summary>
    Private Sub fp_EmailInvoices(skipEmailFlagCheck As Boolean, Optional strOption As String = "Client", Optional pToEmailOrToPDF As String = "EMAIL", Optional openMultiWindow As Boolean = False)


        Dim myReader As SqlDataReader = Nothing
        Dim strSQL As String

        Dim strClientID As String = ""

        Dim strInvoiceNos As String = ""
        Dim strInvoiceIDs As String = ""

        Dim strInvoicSubTitle As String

        Dim strClientEmailAddress As String
        Dim strProjectNumber As String = ""
        Dim sMailClientTo As String
        Dim ccEmailAddress As String = ""
        Dim strCompanyName As String
        Dim cmdRecordSelectedCount As New SqlCommand
        Dim strInvNo As String

        Dim iNumInvsSelected As Integer


        ' The limit is checked against fp_getGridSelectedItemsCount before any lookups. More than
        ' 10 checked rows stops the whole send with an alert.
        Dim iMaxNumInvToEmail As Integer = 10


        '****************************************************************************************************************************
        'START: Validate Selcted email address 
        '****************************************************************************************************************************

        iNumInvsSelected = fp_getGridSelectedItemsCount()
        If iNumInvsSelected > iMaxNumInvToEmail Then
            Alert.Show("You can email only 10 invoices at a time.")
            Exit Sub
        End If

        ' The unique-key counter is reset to 0 for each new batch.
        Session("UniqueKeyInvoice") = 0

        ' A single combined email is used only when more than one invoice is checked and separate
        ' windows were not asked for. Three checked rows with openMultiWindow False give True,
        ' while one checked row gives False.
        If (iNumInvsSelected > 1 And openMultiWindow = False) Then
            Session("gbAttachInvtoSingleEmail") = True
        Else
            Session("gbAttachInvtoSingleEmail") = False

        End If


        For lip As Int32 = 0 To (historyGrd.Rows.Count - 1)

            If CType(historyGrd.Rows(lip).FindControl("chkSelect"), CheckBox).Checked = False Then Continue For ' go to next item 



            ' The lookup key is the invoiceid hidden field, not the hdnInvNo field that printing
            ' uses.
            strInvoiceIDs = CType(historyGrd.Rows(lip).FindControl("invoiceid"), HiddenField).Value


            If pToEmailOrToPDF = "EMAIL" Then
                ' Page_Load passes True, so this check is bypassed on that path.
                If skipEmailFlagCheck = False Then
                    If Not strInvoicSubTitle = "-1" Then Continue For
                End If

                strSQL = "SELECT  p.contact_id AS ClientID, P.project_id AS ProjectID, I.Invoice_number " & _
                       "FROM project P INNER JOIN invoice I ON P.project_id = I.project_id " & _
                       "WHERE I.invoice_id = @invoice_id;"

                cmdRecordSelectedCount.CommandText = strSQL
                cmdRecordSelectedCount.Connection = CType(Session("cnGlobal"), SqlConnection)
                cmdRecordSelectedCount.Parameters.Clear()
                cmdRecordSelectedCount.Parameters.AddWithValue("@invoice_id", strInvoiceIDs)

                ' Each reader is closed in a Finally before the shared command is reused, because
                ' the session connection is used for the next query.
                myReader = cmdRecordSelectedCount.ExecuteReader
                strClientEmailAddress = ""
                ' If no invoice row is found, the address stays empty and the invoice number keeps
                ' its previous value. The message text below is still appended.
                If myReader.Read Then
                    Try
                        strClientID = myReader("ClientID").ToString() & ""
                        strProjectNumber = myReader("ProjectID").ToString() & ""
                        strInvNo = myReader("invoice_number").ToString() & ""
                        strInvoiceNos = strInvoiceNos & myReader("invoice_number").ToString() & ","
                    Catch
                    Finally
                        myReader.Close()
                    End Try

                    'Get the "Sent to:" email address.
                    strSQL = "SELECT P.contact_id, CC.description AS ClientEmail FROM project P INNER JOIN contact C ON P.contact_id = C.contact_id " & _
                            "INNER JOIN address A On C.contact_id = A.contact_id " & _
                            "INNER JOIN communications CC ON A.address_id = CC.address_id " & _
                            "WHERE P.project_id = @project_id AND communication_type_id='00000002-0000-0000-0000-000000000000' " & _
                            "AND A.billing_flag = 1;"

                    Try
                        cmdRecordSelectedCount.CommandText = strSQL
                        cmdRecordSelectedCount.Connection = CType(Session("cnGlobal"), SqlConnection)
                        cmdRecordSelectedCount.Parameters.Clear()
                        cmdRecordSelectedCount.Parameters.AddWithValue("@project_id", strProjectNumber)

                        myReader = cmdRecordSelectedCount.ExecuteReader
                        If myReader.Read Then
                            strClientEmailAddress = myReader("ClientEmail") & ""
                        End If
                    Catch
                    Finally
                        myReader.Close()
                    End Try

                End If
            End If


            If pToEmailOrToPDF = "EMAIL" Then
                myReader.Close()


                strCompanyName = Session("gs_CoName")
                ' Each entry has the form "<email>|. Invoice No. <n> from <company> for <project
                ' name>.|". Entries are concatenated one after another in ccEmailAddress, and the
                ' project name is looked up separately.
                strClientEmailAddress = strClientEmailAddress & "|."
                Dim executa As String = "SELECT Project_Name FROM Project WHERE Project_ID='" & strProjectNumber.Replace("'", "''") & "';"
                'strclientemailaddress = str(client email address)&"|." Invoice No. 1234 from <company name> for <project-name>.|
                sMailClientTo = strClientEmailAddress & " Invoice No. " & strInvNo & " from " & strCompanyName & " for " & mdlData.gf_ExecuteQueryScalar(executa, CType(Session("cnGlobal"), SqlConnection))
                ccEmailAddress = ccEmailAddress & sMailClientTo & ".|"
            End If



            ' In PDF mode only the first checked row is processed.
            If pToEmailOrToPDF = "PDF" Then
                Exit For
            End If

        Next

        '****************************************************************************************************************************
        'END: Validate Selcted email address 
        '****************************************************************************************************************************


        Invoice.gf_PreviewInvoice(strInvoiceNos, True, ccEmailAddress, Session("gbAttachInvtoSingleEmail"), openMultiWindow)

    End Sub
    ''' <summary>
    ''' Counts the checked rows. Any failure, such as a row without chkSelect, returns 0, and that
    ''' count passes the 10-invoice limit.
    ''' </summary>
    Private Function fp_getGridSelectedItemsCount() As Integer
        Try
            Dim iRecordSelected As Integer = 0
            For i As Integer = 0 To (historyGrd.Rows.Count - 1)
                If CType(historyGrd.Rows(i).FindControl("chkSelect"), CheckBox).Checked Then
                    iRecordSelected = iRecordSelected + 1
                End If
            Next
            Return iRecordSelected
        Catch
            Return 0
        End Try
    End Function

End Class
