''' <summary>
''' Lists the current client's draft invoices in a filterable, sortable, paged grid, and lets the
''' user delete, finalize, print or open them in the invoice list. Page_Load checks the session and
''' reads the saved sort order, then fills the four filter lists and binds the grid on first load.
''' Every filter change, paging, sort, delete or finalize action ends by calling fillGrid again.
''' fillGrid reads the current filter selections and ViewState("sortBy") from the controls on each
''' call. The sort choice is stored per user as "columnIndex|headerCssClass|sortExpression", written
''' by draftsGrd_Sorting and read back by fp_getGridSortOrder.
''' </summary>
Public Class Billing_Drafts
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        'Check for valid Session.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        ' These hidden fields are registered on every request, postbacks included, so client
        ' script can always read them.
        JS.RegisterHiddenField("hdnFlavor", gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        ' On the first load, the sort order must be read before fillGrid, because fillGrid applies
        ' ViewState("sortBy"). The filter lists must also be filled first, because fillGrid reads
        ' their selected values.
        If Not IsPostBack Then
            'get security from session
            If Session("ProjectSec") Is Nothing Then Session("ProjectSec") = LorleNia.Security.gf_getSecurity(LorleNia.Security.SecModules.Projects)

            'Check if user has a role of read only and if so set the print and view invoice functionalitites to invisible
            If Session("ProjectSec")(77) = "0" Then Me.hdnPrintFinalizeInvoice.Value = "0"
            ' The security value is cached in Session, so it is fetched once per session. A "0" at
            ' either position clears a hidden flag that the client side reads.
            If Session("ProjectSec")(79) = "0" Then Me.hdnViewInv.Value = "0"

            fp_getGridSortOrder()

            fpFillFilters()
            fillGrid()
        Else
            ' postEventSourceID and postEventArgumentID are the Page constants for __EVENTTARGET
            ' and __EVENTARGUMENT. Client script can therefore post back with a custom event name
            ' and argument, such as "generateInvoice" plus an invoice identifier.
            Dim eventName As String = Request.Params.Get(postEventSourceID)
            Dim EventArgument As String = Request.Params.Get(postEventArgumentID)

            If eventName = "generateInvoice" Then
                Invoice.gf_PreviewInvoice(EventArgument, False, "", False, False)
                ' If the preview set AbortTemplateLoad, the flag is reset for the next request and
                ' no window opens. Otherwise the report center opens in a popup to show the
                ' generated preview.
                If Session("AbortTemplateLoad") = True Then
                    Session("AbortTemplateLoad") = False
                Else
                    Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectOptions), "MyWin", "<script language=Javascript>window.open('../Main/ReportCenter.aspx?LoadApp=CONTEXTREPORT&SessionName=""','Test','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');</script>")
                End If

            ElseIf eventName = "delAll" Then
                ' "delAll" deletes every checked row, then rebinds the grid.
                draftsGrd_RowCommand()
            End If

        End If

        ' Load runs before the control change events, so formatting is stripped from the date
        ' boxes here so that fillGrid can parse them. Billing_Drafts_PreRender applies the
        ' formatting again before rendering.
        Call AOCulture.gf_AddDateFormatAndCurrencyInfo(Me)
        AOCulture.gf_RemoveFormat(AOCulture.Format.None, startTxt, toTxt)

        If Not IsPostBack Then Call AOCulture.gf_SaveUserPageView(Me, LorleNia.Security.SecModules.BillingPayments, "Drafts", "")

    End Sub

    ''' <summary>
    ''' Turns the filter controls into arguments for gf_GetBillingDraftInvoices, then binds the grid
    ''' and the count and total labels. Any exception is reported to the user through fp_ShowError
    ''' instead of breaking the page.
    ''' </summary>
    Private Sub fillGrid()
        Try
            Dim gc_ProjectID As Guid? = Nothing
            Dim gc_PrincipalID As Guid? = Nothing
            Dim gc_ClientID As Guid? = Nothing
            Dim _dateFrom As DateTime
            Dim _dateTo As DateTime
            Dim gc_ProjectLeaderID As Guid? = Nothing
            Dim _invoiceMethod As String

            ' The blank first entry of each list has the value Guid.Empty (see fpFillFilters).
            ' That entry leaves the ID as Nothing, which means no filter on that field.
            If Not String.IsNullOrEmpty(ddlprojects.SelectedValue) AndAlso Guid.Parse(ddlprojects.SelectedValue) <> Guid.Empty Then
                Dim _gc As Guid
                _gc = New Guid(ddlprojects.SelectedValue)
                gc_ProjectID = _gc
            End If

            If Not String.IsNullOrEmpty(ddlclients.SelectedValue) AndAlso Guid.Parse(ddlclients.SelectedValue) <> Guid.Empty Then
                Dim _gc As Guid
                _gc = New Guid(ddlclients.SelectedValue)
                gc_ClientID = _gc
            End If

            If Not String.IsNullOrEmpty(ddlprincipal.SelectedValue) AndAlso Guid.Parse(ddlprincipal.SelectedValue) <> Guid.Empty Then
                Dim _gc As Guid
                _gc = New Guid(ddlprincipal.SelectedValue)
                gc_PrincipalID = _gc
            End If

            'Date
            If Not String.IsNullOrEmpty(startTxt.Text) Then
                ' gf_ConvertToSystemDate turns the user's culture format into one that
                ' Date.TryParse accepts. An unparsable start date becomes 200 years before now,
                ' which in effect removes the lower bound.
                If Not Date.TryParse(AOCulture.gf_ConvertToSystemDate(startTxt.Text), _dateFrom) Then
                    _dateFrom = DateTime.Now.AddYears(-200)
                End If

            Else
                _dateFrom = DateTime.Now.AddYears(-200)
            End If

            If Not String.IsNullOrEmpty(toTxt.Text) Then

                If Not Date.TryParse(AOCulture.gf_ConvertToSystemDate(toTxt.Text), _dateTo) Then
                    ' The two open-ended upper bounds differ. Unparsable text gives
                    ' DateTime.MaxValue minus 500 years, about the year 9499. An empty box gives
                    ' now plus 100 years.
                    _dateTo = DateTime.MaxValue.AddYears(-500)
                End If
            Else
                _dateTo = DateTime.Now.AddYears(100)
            End If

            'Invoice Method
            If Not String.IsNullOrEmpty(ddlinvmethod.SelectedValue) Then
                _invoiceMethod = ddlinvmethod.SelectedValue

            Else
                ' An empty string means no invoice-method filter.
                _invoiceMethod = String.Empty
            End If

            If Not String.IsNullOrEmpty(ddProjectLeader.SelectedValue) AndAlso Guid.Parse(ddProjectLeader.SelectedValue) <> Guid.Empty Then
                Dim _gc As Guid
                _gc = New Guid(ddProjectLeader.SelectedValue)
                gc_ProjectLeaderID = _gc
            End If

            Dim dt As New DataTable

            dt = Invoice.gf_GetBillingDraftInvoices(gc_ProjectID, _dateFrom, _dateTo, gc_ClientID, gc_PrincipalID, _invoiceMethod, gc_ProjectLeaderID)

            If Not dt Is Nothing Then

                Dim dtv As New DataView(dt)
                ' ViewState("sortBy") holds a DataView sort string such as "invoice_date ASC". It
                ' is applied before ToTable, so the bound table is already in sorted order.
                dtv.Sort = ViewState("sortBy")

                draftsGrd.DataSource = dtv.ToTable
                draftsGrd.DataBind()

            End If

            lblNo.Text = dt.Rows.Count
            ' Compute sums invoice_amount over all rows, with no filter. On an empty table the
            ' result is DBNull, so ToString gives an empty label.
            lblTotals.Text = dt.Compute("Sum(invoice_amount)", "").ToString

        Catch ex As System.Exception
            fp_ShowError("The draft invoices could not be loaded.")
        End Try

    End Sub

    ''' <summary>
    ''' Called for the "delAll" postback rather than through a GridView event. It walks every row
    ''' currently bound and deletes each checked one.
    ''' </summary>
    Private Sub draftsGrd_RowCommand()
        Dim updatequery As String = ""
        For i As Integer = 0 To draftsGrd.Rows.Count - 1
            ' The selection checkbox "chkSelect" is found in cell 7. Cell 9 feeds the stored
            ' parameter name, and cell 10 is used as the invoice number elsewhere. Changing the
            ' column layout of the grid means changing these indexes too.
            Dim chk As CheckBox = CType(draftsGrd.Rows(i).Cells(7).FindControl("chkSelect"), CheckBox)

            If chk.Checked = True Then

                Invoice.deleteAnyInvoice(draftsGrd.Rows(i).Cells(9).Text, draftsGrd.Rows(i).Cells(10).Text, True, True)

                ' Deleting the invoice also removes its custom invoice number setting, which is
                ' keyed as "<cell 9 text>_CustomInvNo" in AOSTABLE. Single quotes are doubled so
                ' the SQL literal stays intact.
                updatequery = "DELETE FROM AOSTABLE WHERE ParamName = '" + draftsGrd.Rows(i).Cells(9).Text.Replace("'", "''") + "_CustomInvNo'"
                gf_ExecuteQuery(DirectCast(HttpContext.Current.Session.Item("cnGlobal"), SqlClient.SqlConnection), updatequery)
            End If
        Next

        fillGrid()

    End Sub

    Protected Sub draftsGrd_RowDataBound(ByVal sender As Object, ByVal e As GridViewRowEventArgs) Handles draftsGrd.RowDataBound
        If e.Row.RowType = DataControlRowType.Header Then
            ' The header loop stops at Columns.Count - 3, so the last two columns get no "Sort by"
            ' tooltip.
            For i As Integer = 0 To draftsGrd.Columns.Count - 3
                e.Row.Cells(i).ToolTip = "Sort by " + draftsGrd.Columns(i).HeaderText
            Next
        End If

        If e.Row.RowType = DataControlRowType.DataRow Then

            For i As Integer = 0 To draftsGrd.Columns.Count - 1
                ' Tooltips copy the full cell text before the shortening below. A truncated value
                ' can therefore still be read in full on hover.
                e.Row.Cells(i).ToolTip = e.Row.Cells(i).Text
            Next


            ' Two long invoice-method names are replaced with short forms. Any other text in cell
            ' 3 longer than 15 characters is cut to 15 characters plus "...", so a 20-character
            ' method shows as 18 characters.
            If e.Row.Cells(3).Text.ToUpper = "MULTIPLE OF DSE/DPE" Then
                e.Row.Cells(3).Text = "DSE/DPE"
            ElseIf e.Row.Cells(3).Text.ToUpper = "PERCENT OF CONSTRUCTION" Then
                e.Row.Cells(3).Text = "POC"
            End If

            If e.Row.Cells(3).Text.Length > 15 Then
                e.Row.Cells(3).Text = e.Row.Cells(3).Text.Substring(0, 15) + "..."
            End If

            ' Cells 4 to 6 allow 18 characters before truncation. For example, a 25-character name
            ' becomes 18 characters plus "...".
            If e.Row.Cells(4).Text.Length > 18 Then
                e.Row.Cells(4).Text = e.Row.Cells(4).Text.Substring(0, 18) + "..."
            End If

            If e.Row.Cells(5).Text.Length > 18 Then
                e.Row.Cells(5).Text = e.Row.Cells(5).Text.Substring(0, 18) + "..."
            End If

            If e.Row.Cells(6).Text.Length > 18 Then
                e.Row.Cells(6).Text = e.Row.Cells(6).Text.Substring(0, 18) + "..."
            End If

        End If

    End Sub

    Protected Sub draftsGrd_PageIndexChanging(ByVal sender As Object, ByVal e As GridViewPageEventArgs) Handles draftsGrd.PageIndexChanging
        ' The grid is rebound after the page index changes, because paging is not backed by a data
        ' source control.
        draftsGrd.PageIndex = e.NewPageIndex
        fillGrid()
    End Sub

    Protected Sub draftsGrd_Sorting(ByVal sender As Object, ByVal e As GridViewSortEventArgs) Handles draftsGrd.Sorting
        ' Clicking the same column again reverses the direction. Clicking a new column starts it
        ' at DESC.
        If ViewState("fs_LastSortField") = e.SortExpression Then
            If ViewState("fs_LastSortOrder") = "ASC" Then
                ViewState("sortBy") = e.SortExpression & " DESC"
                ViewState("fs_LastSortOrder") = "DESC"
            Else
                ViewState("sortBy") = e.SortExpression & " ASC"
                ViewState("fs_LastSortOrder") = "ASC"
            End If
        Else
            'If previous sort field was different, then set the current sort order to DESC and set the LastSortField to current clicked field
            ViewState("sortBy") = e.SortExpression & " DESC"
            ViewState("fs_LastSortField") = e.SortExpression
            ViewState("fs_LastSortOrder") = "DESC"
        End If

        'Fill the Grid
        fillGrid()

        ' This line of code is here to make sure that the sortBy viewstate has always the new Column Sort after the grid is filled up!!!
        ' The viewstate needs to be updated since it caches the old one when it is being filled at the end of each row databound.
        ViewState("sortBy") = e.SortExpression

        ' gs_SortIndex becomes "columnIndex|cssClass" for the clicked column. fp_getGridSortOrder
        ' later restores that header class from it.
        Dim gs_SortIndex As String

        'Set the ColumnHeaderCSS class for each Column
        For i As Integer = 1 To draftsGrd.Columns.Count - 1 'Starting at 1 since when its at 0 the checkbox column is there...

            ' Columns with no SortExpression are skipped, so their header class is left as it was.
            If draftsGrd.Columns(i).SortExpression = "" Then Continue For

            If e.SortExpression = draftsGrd.Columns(i).SortExpression Then

                'Set CSS Class +  Get The Latest Sort Order Where OrderBy is not Specified.
                If draftsGrd.Columns(i).HeaderStyle.CssClass.Contains("gridHeaderNoSort") Then
                    ' The header CSS class drives the final direction and overrides the value set
                    ' above. NoSort or ASC becomes DESC, and DESC becomes ASC. For example, a
                    ' header with "gridHeaderSortASC" ends as "gridHeaderSortDESC", with sortBy
                    ' "<expr> DESC".
                    draftsGrd.Columns(i).HeaderStyle.CssClass = draftsGrd.Columns(i).HeaderStyle.CssClass.Replace("gridHeaderNoSort", "gridHeaderSortDESC")
                    gs_SortIndex = i & "|gridHeaderSortDESC"
                    ViewState("sortBy") = e.SortExpression & " DESC"
                ElseIf draftsGrd.Columns(i).HeaderStyle.CssClass.Contains("gridHeaderSortASC") Then
                    draftsGrd.Columns(i).HeaderStyle.CssClass = draftsGrd.Columns(i).HeaderStyle.CssClass.Replace("gridHeaderSortASC", "gridHeaderSortDESC")
                    gs_SortIndex = i & "|gridHeaderSortDESC"
                    ViewState("sortBy") = e.SortExpression & " DESC"
                ElseIf draftsGrd.Columns(i).HeaderStyle.CssClass.Contains("gridHeaderSortDESC") Then
                    draftsGrd.Columns(i).HeaderStyle.CssClass = draftsGrd.Columns(i).HeaderStyle.CssClass.Replace("gridHeaderSortDESC", "gridHeaderSortASC")
                    gs_SortIndex = i & "|gridHeaderSortASC"
                    ViewState("sortBy") = e.SortExpression & " ASC"
                Else
                    If draftsGrd.Columns(i).HeaderStyle.CssClass.Contains("textalignright") Then
                        ' A class with none of the three sort markers is reset to NoSort. The
                        ' "textalignright" class is kept so right-aligned columns stay aligned.
                        draftsGrd.Columns(i).HeaderStyle.CssClass = "textalignright gridHeaderNoSort"
                    Else
                        draftsGrd.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort"
                    End If
                End If
            Else
                ' Each non-clicked sortable column is reset to NoSort, so only one header shows a
                ' sort arrow at a time.
                If draftsGrd.Columns(i).HeaderStyle.CssClass.Contains("textalignright") Then
                    draftsGrd.Columns(i).HeaderStyle.CssClass = "textalignright gridHeaderNoSort"
                Else
                    draftsGrd.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort"
                End If
            End If
        Next

        'Save latest Sort Order , If Param Not exists add new one
        Dim gs_ParamName As String = "BillingDraftSortOrder" & "|" & Session("gs_user_Id").ToString
        ' The stored value has three pipe-separated parts, for example
        ' "4|gridHeaderSortASC|invoice_amount ASC". fp_getGridSortOrder splits it back into index,
        ' class and sort.
        Dim gs_NewValue As String = gs_SortIndex & "|" & ViewState("sortBy")
        gf_WriteSettings("", gs_ParamName, gs_NewValue)

        'Get the Source of the Grid
        Dim dv As System.Data.DataView = If(TypeOf draftsGrd.DataSource Is DataTable, CType(draftsGrd.DataSource, DataTable).DefaultView, TryCast(draftsGrd.DataSource, DataView))
        If dv Is Nothing Then Exit Sub

        Dim dt As DataTable = dv.ToTable

        If Not dt Is Nothing Then

            Dim dtv As New DataView(dt)
            dtv.Sort = ViewState("sortBy")

            draftsGrd.DataSource = dtv.ToTable
            draftsGrd.DataBind()
        End If

    End Sub

    ''' <summary>
    ''' Fills the principal, client, project and project leader lists. Each list holds only values
    ''' that occur on draft invoices of the current client in Session("gs_ol_client").
    ''' </summary>
    Private Sub fpFillFilters()
        Dim query As String
        Dim dt As DataTable
        Dim dr As DataRow

        query = _
                " SELECT DISTINCT C.contact_name, I.principle_id" & _
                " FROM invoice I" & _
                " INNER JOIN user_table U ON I.principle_id = U.user_id " & _
                " INNER JOIN contact C ON U.contact_id = C.contact_id" & _
                " WHERE I.ol_client_id = '" & Session("gs_ol_client").ToString.Replace("'", "''") & "' AND I.flag_draft = 1 " & _
                " ORDER BY C.contact_name ASC"

        dt = gf_GetDataTable2(DirectCast(HttpContext.Current.Session.Item("cnGlobal"), SqlClient.SqlConnection), query)

        ' A blank row with Guid.Empty is inserted at index 0. It becomes the default selection,
        ' which fillGrid reads as no filter. dr(0) and dr(1) depend on the column order in the
        ' SELECT.
        dr = dt.NewRow

        dr(0) = ""
        dr(1) = Guid.Empty

        dt.Rows.InsertAt(dr, 0)

        ddlprincipal.DataSource = dt
        ddlprincipal.DataTextField = "contact_name"
        ddlprincipal.DataValueField = "principle_id"
        ddlprincipal.DataBind()

        ' After DataBind the list items hold their own copies of the text and values, so the table
        ' can be disposed and the variable reused for the next query.
        dt.Dispose()

        '_____________________________________________________________________________

        ' FILL Client DDL according to Invoice   
        query = _
                " SELECT DISTINCT C.contact_name, I.contact_id" & _
                " FROM invoice I" & _
                " INNER JOIN contact C ON I.contact_id = C.contact_id " & _
                " WHERE I.ol_client_id = '" & Session("gs_ol_client").ToString.Replace("'", "''") & "' AND I.flag_draft = 1 " & _
                " ORDER BY C.contact_name ASC "

        dt = gf_GetDataTable2(DirectCast(HttpContext.Current.Session.Item("cnGlobal"), SqlClient.SqlConnection), query)

        dr = dt.NewRow

        dr(0) = ""
        dr(1) = Guid.Empty

        dt.Rows.InsertAt(dr, 0)

        ddlclients.DataSource = dt
        ddlclients.DataTextField = "contact_name"
        ddlclients.DataValueField = "contact_id"
        ddlclients.DataBind()

        dt.Dispose()

        '_____________________________________________________________________________

        ' FILL PROJECT DDL according to invoice.
        query = _
                "SELECT DISTINCT P.project_number + ' : ' + P.project_name as projectNameFull, " & _
                " I.project_id FROM invoice I INNER JOIN project  P ON I.project_id = P.project_id WHERE" & _
                " I.ol_client_id = '" & Session("gs_ol_client").ToString.Replace("'", "''") & "' " & _
                " AND  I.flag_draft = 1 " & _
                " ORDER BY projectNameFull ASC "

        dt = gf_GetDataTable2(DirectCast(HttpContext.Current.Session.Item("cnGlobal"), SqlClient.SqlConnection), query)

        dr = dt.NewRow

        dr(0) = ""
        dr(1) = Guid.Empty

        dt.Rows.InsertAt(dr, 0)

        ddlprojects.DataSource = dt
        ddlprojects.DataTextField = "projectNameFull"
        ddlprojects.DataValueField = "project_id"
        ddlprojects.DataBind()

        dt.Dispose()

        '_____________________________________________________________________________

        ' FILL PROJECT LEADER DDL according to invoice.
        query = "SELECT DISTINCT U.clc_user_name,U.user_id AS leader_id FROM project P" & _
                " INNER JOIN user_table U ON P.project_leader_id = U.user_id" & _
                " INNER JOIN contact C ON U.contact_id = C.contact_id" & _
                " INNER JOIN invoice I ON P.project_id = I.project_id" & _
                " WHERE P.ol_client_id = '" & Session("gs_ol_client").ToString.Replace("'", "''") & "'" & _
                " AND flag_draft=1"

        dt = gf_GetDataTable2(DirectCast(HttpContext.Current.Session.Item("cnGlobal"), SqlClient.SqlConnection), query)

        dr = dt.NewRow

        dr(0) = ""
        dr(1) = Guid.Empty

        dt.Rows.InsertAt(dr, 0)

        ddProjectLeader.DataSource = dt
        ddProjectLeader.DataTextField = "clc_user_name"
        ddProjectLeader.DataValueField = "leader_id"
        ddProjectLeader.DataBind()

        dt.Dispose()
    End Sub

    ''' <summary>
    ''' One handler covers both date boxes and all five drop-downs, so any filter change reloads the
    ''' grid.
    ''' </summary>
    Protected Sub toTxt_TextChanged(sender As Object, e As EventArgs) Handles toTxt.TextChanged, startTxt.TextChanged, ddProjectLeader.SelectedIndexChanged, _
           ddlprojects.SelectedIndexChanged, ddlprincipal.SelectedIndexChanged, ddlclients.SelectedIndexChanged, ddlinvmethod.SelectedIndexChanged

        fillGrid()
    End Sub

    Private Sub draftsGrd_RowDeleting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewDeleteEventArgs) Handles draftsGrd.RowDeleting
        Dim updatequery As String = ""
        ' The second argument comes from cell 10 and the third is the client ID from Session. The
        ' Boolean result is not acted on, so the custom-number cleanup and the rebind run either
        ' way.
        If Invoice.deleteAnyInvoice(draftsGrd.Rows(e.RowIndex).Cells(9).Text, draftsGrd.Rows(e.RowIndex).Cells(10).Text, Session("gs_ol_client").ToString, True) Then

        End If

        updatequery = "DELETE FROM AOSTABLE WHERE ParamName = '" + draftsGrd.Rows(e.RowIndex).Cells(9).Text.Replace("'", "''") + "_CustomInvNo'"
        gf_ExecuteQuery(DirectCast(HttpContext.Current.Session.Item("cnGlobal"), SqlClient.SqlConnection), updatequery)

        fillGrid()

    End Sub

    Protected Sub cmdcleardate_Click(sender As Object, e As ImageClickEventArgs) Handles cmdclearfromdate.Click, cmdcleartodate.Click

        Try
            ' The sender's ID selects which date box is cleared. Exceptions are swallowed
            ' silently.
            If CType(sender, ImageButton).ID = "cmdclearfromdate" Then
                startTxt.Text = ""

            ElseIf CType(sender, ImageButton).ID = "cmdcleartodate" Then
                toTxt.Text = ""

            End If

            fillGrid()
        Catch ex As System.Exception

        End Try

    End Sub

    Private Sub Billing_Drafts_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
        ' This puts back the culture formatting that Page_Load removed from the date boxes, and
        ' formats the total as currency.
        AOCulture.gf_ApplyFormat(AOCulture.Format.None, startTxt, toTxt)
        AOCulture.gf_ApplyFormat(AOCulture.Format.Currency, lblTotals)
    End Sub

    Private Sub lnkList_Click(sender As Object, e As EventArgs) Handles lnkList.Click
        ' ReturnPage tells the invoice list which page to come back to.
        Dim requestedPage As String = "../ListForms/InvoiceList.aspx?Page=Billing&requestFromSearch=true&ReturnPage=Billing_Drafts"
        Dim _searchedInvoiceList_Sql As String

        Dim _itemSearchDT As DataTable = New DataTable

        ' The query combines InvoiceList's shared select text and join clause with a filter on
        ' this client's drafts. The date and drop-down filters are not used here.
        _searchedInvoiceList_Sql = InvoiceList.gs_SQL + " invoice " + InvoiceList.gs_JoinClaus + " WHERE invoice.flag_draft = 1" & _
                " AND invoice.ol_client_id = '" & Session("gs_ol_client").ToString.Replace("'", "''") & "'"

        _itemSearchDT = gf_GetDataTable2(DirectCast(Me.Context.Session.Item("cnGlobal"), SqlClient.SqlConnection), _searchedInvoiceList_Sql)

        If Not _itemSearchDT Is Nothing Then
            ' The search result is stored through SearchedResultSet under "Invoice". The parent
            ' window is then sent to the invoice list, which presumably reads it back because
            ' requestFromSearch=true.
            Call SearchedResultSet.FillSearchedResultSet(Me, "Invoice", _itemSearchDT)
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "refresh", "javascript:parent.window.location='" + requestedPage + "';", True)
        End If

    End Sub

    ''' <summary>
    ''' Finalizes each checked row, taking the invoice number from cell 10. The result message is
    ''' not used afterwards.
    ''' </summary>
    Private Sub btnFinalizeInvoice_Click(sender As Object, e As EventArgs) Handles btnFinalizeInvoice.Click
        Dim updated As Boolean = False
        For i As Integer = 0 To draftsGrd.Rows.Count - 1
            Dim chk As CheckBox = CType(draftsGrd.Rows(i).Cells(7).FindControl("chkSelect"), CheckBox)

            If chk.Checked = True Then
                Dim gs_InvoiceNo As String = draftsGrd.Rows(i).Cells(10).Text
                Dim gs_ResultMsg As String = ""

                Call Invoice.finalizeInvoice(gs_InvoiceNo, gs_ResultMsg)
                updated = True
            End If
        Next

        ' The grid is reloaded only if something was finalized, so the finalized invoices drop out
        ' of the draft list.
        If updated Then
            fillGrid()
        End If

    End Sub

    Private Sub lnkPrint_Click(sender As Object, e As EventArgs) Handles lnkPrint.Click
        Try

            Dim InvoicesArray As String()
            For i As Integer = 0 To draftsGrd.Rows.Count - 1
                ' The array is resized on every pass to Rows.Count + 1 slots, so slot i matches
                ' grid row i. Slots for unchecked rows stay Nothing.
                ReDim Preserve InvoicesArray(draftsGrd.Rows.Count)
                Dim chk As CheckBox = CType(draftsGrd.Rows(i).Cells(7).FindControl("chkSelect"), CheckBox)

                If chk.Checked = True Then

                    ' This handler reads the invoice number from the "lblInvNo" label. The
                    ' finalize handlers read cell 10 instead.
                    InvoicesArray(i) = CType(draftsGrd.Rows(i).FindControl("lblInvNo"), Label).Text

                End If
            Next
            'Click Handler for Print Button
            Invoice.gf_BulkPreviewInvoice(InvoicesArray)
        Catch ex As System.Exception
            fp_ShowError("The selected invoices could not be printed.")
        End Try

    End Sub

    Private Sub lnkPrintAndFinalize_Click(sender As Object, e As EventArgs) Handles lnkPrintAndFinalize.Click
        Try

            Dim updated As Boolean = False
            Dim InvoicesArray As String()
            For i As Integer = 0 To draftsGrd.Rows.Count - 1
                ' Slots are laid out as in lnkPrint_Click. The array slot for each checked row is
                ' passed as finalizeInvoice's second argument, and the whole array then goes to
                ' gf_BulkPreviewInvoice.
                ReDim Preserve InvoicesArray(draftsGrd.Rows.Count)
                Dim chk As CheckBox = CType(draftsGrd.Rows(i).Cells(7).FindControl("chkSelect"), CheckBox)

                If chk.Checked = True Then

                    Call Invoice.finalizeInvoice(draftsGrd.Rows(i).Cells(10).Text, InvoicesArray(i))
                    updated = True
                End If

            Next

            Invoice.gf_BulkPreviewInvoice(InvoicesArray)

            ' The grid is refreshed after the bulk preview call, and only when at least one
            ' invoice was finalized.
            If updated Then
                fillGrid()
            End If

        Catch ex As System.Exception
            fp_ShowError("Finalizing or printing of the selected invoices did not complete.")
        End Try

    End Sub

    ''' <summary>
    ''' Restores the user's saved sort from the setting "BillingDraftSortOrder|&lt;user id&gt;". If
    ''' no setting exists, the sort defaults to invoice_date ascending.
    ''' </summary>
    Private Sub fp_getGridSortOrder()
        Try
            Dim gs_SortOrderParamName As String = "" : Dim intSortIdx As Integer
            Dim gs_ParamName As String = "BillingDraftSortOrder" + "|" + Session("gs_user_Id")
            Dim gs_SortParamValue As String = gf_GetSettings(gs_SortOrderParamName, gs_ParamName, "", "String")

            If gs_SortParamValue = "" Then
                'Default Sorting created!!!
                ViewState("sortBy") = "invoice_date ASC"
            Else
                ' Part 2 is the sort string and part 0 is the column index. sortBy is assigned
                ' first, so if a later step fails, for example on a non-numeric index, the
                ' swallowed exception still leaves the saved sort in place.
                ViewState("sortBy") = gs_SortParamValue.Split("|")(2)
                intSortIdx = gs_SortParamValue.Split("|")(0)

                If draftsGrd.Columns(intSortIdx).HeaderStyle.CssClass.Contains("textalignright") Then
                    ' Part 1 is the header class. "textalignright" is kept in front of it for
                    ' right-aligned columns, matching draftsGrd_Sorting.
                    draftsGrd.Columns(intSortIdx).HeaderStyle.CssClass = "textalignright " & gs_SortParamValue.Split("|")(1)
                Else
                    draftsGrd.Columns(intSortIdx).HeaderStyle.CssClass = gs_SortParamValue.Split("|")(1)
                End If

            End If

        Catch ex As Exception

        End Try
    End Sub

    Private Sub fp_ShowError(ByVal gs_Message As String)
        ' JavaScriptStringEncode escapes quotes and line breaks so the message fits the
        ' single-quoted alert literal. The fixed key "errorMsg" means only one alert is registered
        ' per request.
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "errorMsg", "alert('" + HttpUtility.JavaScriptStringEncode(gs_Message) + "');", True)
    End Sub

End Class
