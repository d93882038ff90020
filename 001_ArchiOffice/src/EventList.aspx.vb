#Region " Page Notes "

'Description:
    'Code behind for the EventList.aspx

#End Region
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class EventList
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Builds one row per event, with project number and name taken from a left join on project.
    ''' For each event, the attendees with a user_id give clc_assigned_user: the one name when there
    ''' is exactly one, '[Multiple]' when there are more, '[None]' when there are none. Attendees
    ''' with a contact_id but no user_id give clc_assigned_contact the same way. Events with no
    ''' attendee rows at all get '[None]' from the outer CASE. For example, two user attendees give
    ''' '[Multiple]'. DISTINCT removes the repeats caused by the trailing join to event_attendee,
    ''' whose columns are not selected. Callers append a WHERE clause on the E alias.
    ''' </summary>
    Public Shared gs_SQL As String = " SELECT DISTINCT start_dateTime, clc_eventstatus, clc_project_number, " &
        " clc_project_name, duration, E.event_id, event_recurrence_id, E.created_by_id, End_dateTime, event_type, name, " &
        " CASE WHEN UC.contactname IS NULL THEN '[None]' ELSE UC.contactname END AS clc_assigned_contact," &
        " CASE WHEN UC.username IS NULL THEN '[None]' ELSE UC.username END AS clc_assigned_user" &
        " FROM " &
        " (SELECT start_dateTime, clc_eventstatus, project.project_number AS clc_project_number, project.project_name AS clc_project_name, duration, event_id, " &
        " event_recurrence_id, event.created_by_id, End_dateTime, event_type, name, event.ol_client_id, event.event_type_id, event.project_id" &
        " FROM event LEFT JOIN project ON event.[project_id] = project.[project_id] )" &
        "  E LEFT JOIN ( SELECT a.event_id,a.username,b.contactname FROM ( (SELECT a.event_id, " &
        " CASE COUNT(a.user_id) WHEN 0 THEN '[None]' WHEN 1 " &
        " THEN MAX(clcun) ELSE '[Multiple]' END AS username FROM event_attendee a LEFT JOIN" &
        " (SELECT event_id, MAX(clc_user_name) as clcun FROM event_attendee WHERE user_id IS NOT " &
        " NULL GROUP BY event_id) b ON a.event_id = b.event_id GROUP BY a.event_id) a INNER JOIN " &
        " (SELECT a.event_id, CASE COUNT(a.contact_id) WHEN 0 THEN '[None]' WHEN 1 " &
        " THEN MAX(clcun) ELSE '[Multiple]' END AS contactname FROM " &
        "(SELECT a.event_id,b.contact_id,b.clc_user_name as clcun FROM event_attendee a " &
        " LEFT JOIN (SELECT * FROM event_attendee WHERE contact_id is not null and user_id is null) b ON a.event_attendee_id=b.event_attendee_id) a" &
        " GROUP BY a.event_id) b ON a.event_id = b.event_id) ) UC ON E.event_id=UC.event_id" &
        " LEFT JOIN event_attendee EA ON E.event_id = EA.event_id "

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        '************************************************
        'SECURITY CHECK
        'Check if Session variable is still valid else ask for logon.
        '************************************************
        If Session("ID") <> Session.SessionID Then
            ' When the session ID check fails, the message is written and the response ends, so
            ' none of the grid setup below runs.
            Me.MaintainScrollPositionOnPostBack = False
            Call gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        ' These hidden fields are registered on every request, postbacks included, so client
        ' script can read them after any round trip.
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        If Not IsPostBack Then

            ' The security string is cached in the session on first load only. Every later
            ' permission check reads single characters from it by position, and '0' means denied.
            Session("CalenderSec") = gf_getSecurity(SecModules.Calendar)

            ' Loads the saved sort into ViewState("OrderBy") before the first fill, so the initial
            ' query is already ordered.
            fp_getGridSortOrder()

            'Used QueryString to differentiate from Calendar Search Screen
            fp_FillListGrid(Me.Page.Request.QueryString("List") IsNot Nothing, Me.Page.Request.QueryString("requestFromSearch") Is Nothing, False)

        Else

            ' The postback source is read from the raw form field, so these links and the
            ' duplicate request are routed here rather than through event handlers. The
            ' fpDuplicateRecord postback carries the event id as its argument.
            If Request.Form(postEventSourceID) = "lnkMyList" Then
                fp_FillListGrid(Me.Page.Request.QueryString("List") IsNot Nothing, False, False)
            ElseIf Request.Form(postEventSourceID) = "lnkList" Then
                ' Passing False for the list flag drops the creator filter unless the security
                ' string itself forces it.
                fp_FillListGrid(False, False, False)
            ElseIf Request.Form(postEventSourceID) = "fpDuplicateRecord" Then
                Call fpDuplicateRecord(Request.Params.Get(postEventArgumentID))
            End If

        End If

        If Not IsPostBack Then
            ' Records the page view once per visit, not on postbacks.
            AOCulture.gf_SaveUserPageView(Me, SecModules.Calendar, "MyList", "")
        End If

    End Sub


    ''' <summary>
    ''' Builds the query, binds the grid through one of four paths, and then records the displayed
    ''' ids and the row count. On first load, pFind is True when the request is not from the search
    ''' screen. In that case the first bind branch is skipped: a stored filter applies if present,
    ''' and otherwise the quick search runs with the current find text. Paging passes pFind False,
    ''' which takes the first branch for non-search requests.
    ''' </summary>
    Private Sub fp_FillListGrid(Optional ByVal pMyList As Boolean = False, Optional ByVal pFind As Boolean = False, Optional ByVal pFromDelete As Boolean = False)
        Dim rsTemp As DataTable
        Dim sSql, sFinalSql As String
        Dim lRecords As Single
        Try

            sFinalSql = gs_SQL
            ' Every path that uses gs_SQL is first limited to the current client's events.
            sFinalSql &= " WHERE E.ol_client_id = '" & Session("gs_ol_client").ToString & "'"
            ' Character 7 of the security string set to '0', or the My List flag, restricts the
            ' list to events created by the current user.
            If Session("CalenderSec")(7) = "0" Or pMyList = True Then
                sFinalSql &= " AND E.created_by_id='" & Session("gs_user_id").ToString & "'"

            End If

            If Request.QueryString("eType") IsNot Nothing Then
                If Request.QueryString("eType") = "ToDo" Then
                    sFinalSql &= " AND  E.event_type_id = '00000002-0000-0000-0000-000000000000'"
                Else
                    sFinalSql &= " AND (E.event_type_id = '00000003-0000-0000-0000-000000000000' OR E.event_type_id = '00000001-0000-0000-0000-000000000000')"
                End If
            End If
            ' sSql keeps the query without ORDER BY, which the quick search below uses as its
            ' base.
            sSql = sFinalSql

            If Me.ViewState("OrderBy") IsNot Nothing Then
                sFinalSql += " ORDER BY  " & Me.ViewState("OrderBy") & ""

            End If
            Try

                'Used QueryString to differentiate from Calendar Search Screen
                If Me.Page.Request.QueryString("requestFromSearch") Is Nothing And pFind = False Then
                    Search.gf_BindGrid(Me, gridEventList, "event", True, sFinalSql, 18)
                ElseIf Not (Session("CalFilterBY") Is Nothing OrElse String.IsNullOrEmpty(Session("CalFilterBY").ToString.Trim)) Then
                    Dim sWhere As String = Session("CalFilterBY")
                    If Not (String.IsNullOrEmpty(sWhere) OrElse String.IsNullOrWhiteSpace(sWhere)) Then
                        ' The word WHERE is removed and the rest is spliced in directly before
                        ' ORDER BY, so it must continue the existing WHERE clause. For example,
                        ' "WHERE AND x = 1" becomes "AND x = 1 ORDER BY ...". With no ORDER BY in
                        ' the query, the Replace finds nothing and the filter is not applied.
                        sWhere = sWhere.Replace("WHERE", "").Trim
                        sFinalSql = sFinalSql.Replace("ORDER BY", sWhere & " ORDER BY")
                    End If
                    Search.gf_BindGrid(Me, gridEventList, "event", True, sFinalSql, 18)

                ElseIf pFind = True Then

                    ' These columns are the ones the quick search matches against the find box
                    ' text.
                    Dim mdblookups() As String = {"clc_eventstatus", "clc_project_number", "clc_project_name", "event_type", "name", "clc_assigned_contact", "clc_assigned_user"}
                    gridEventList.DataSource = mdlGlobalFunctions.gf_QuickSearchTable(sSql, " event", mdblookups, txtFind.Text.Trim)
                    gridEventList.DataBind()
                Else
                    ' This branch rebinds to the query the search screen left in the session, not
                    ' to the one built here.
                    Search.gf_BindGrid(Me, gridEventList, "event", False, CStr(Session("PreviousSearchQuery")), 18)


                End If
            Catch ex As Exception
                ' Paging past the end, for example after deletes shrink the list from four pages
                ' to three while index 3 is shown, is recovered by jumping to the last page. Any
                ' other bind error is ignored here.
                If ex.Message.StartsWith("Invalid CurrentPageIndex value") Then
                    If gridEventList.PageCount > 0 Then
                        gridEventList.CurrentPageIndex = gridEventList.PageCount - 1
                        gridEventList.DataBind()
                    End If
                End If
            End Try

            ' Every bind path is expected to leave a DataTable as the grid's source, and later
            ' steps work on that table.
            rsTemp = gridEventList.DataSource

            If pFromDelete Then


                Dim lDelEventId As Long
                ' A hidden id that fails to parse becomes 0, so no row matches and nothing is
                ' removed.
                Long.TryParse(hiddenEventID.Value, lDelEventId)
                Dim sDelFilter As String = "event_id = " & lDelEventId.ToString(System.Globalization.CultureInfo.InvariantCulture)
                ' Removes the just-deleted event's row so that the stored ids and the total count
                ' below leave it out.
                Dim drToDel() As Data.DataRow = IIf(rsTemp.Select(sDelFilter) IsNot Nothing, rsTemp.Select(sDelFilter), Nothing)
                If drToDel IsNot Nothing AndAlso drToDel.Count > 0 Then
                    rsTemp.Rows.Remove(drToDel(0))
                End If
            End If

            If rsTemp IsNot Nothing AndAlso rsTemp.Rows.Count > 0 Then
                ' Stores the listed ids joined by "|.", for example "12|.15|.20". The print
                ' handler turns this into a comma list. When the table is empty, the previous
                ' value stays in the session.
                Session("EventListIDs") = String.Join("|.", rsTemp.AsEnumerable.Select(Function(d) Convert.ToString(d.Field(Of Integer)("event_id"))).ToArray)
            End If

            ' The rows are re-sorted in memory because some bind paths, such as the stored
            ' previous search query, do not carry this page's ORDER BY.
            If ViewState("OrderBy") & "" <> "" Then
                If rsTemp IsNot Nothing Then
                    Dim objview As New DataView(rsTemp)
                    objview.Sort = CStr(ViewState("OrderBy"))
                    gridEventList.DataSource = objview.ToTable
                    gridEventList.DataBind()

                End If

            End If
            If gridEventList.DataSource IsNot Nothing Then
                Dim dt As New Data.DataTable
                dt = gridEventList.DataSource
                lRecords = dt.Rows.Count()
            End If

            ' Sends the row count to the client, where a grid total helper displays it, together
            ' with the fixed value 25.
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "Tot", "gf_SetGridTotalRecords('gridEventList', " & lRecords & ", 25)", True)

        Catch ex As Exception
        Finally
            ' Clears the action set by ItemCommand whether or not the fill succeeded.
            ViewState("action") = ""
            clsEvents.CloseConnection(Nothing)

        End Try

    End Sub

    Private Sub gridEventList_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridEventList.ItemCommand

        ' The command argument only marks which row action happened. The actual select or delete
        ' is handled by other handlers.
        Select Case e.CommandArgument.ToString()
            Case "SelectRow"
                ViewState("action") = "Select"
            Case "DeleteRow"
                ViewState("action") = "Delete"
        End Select

    End Sub

    ''' <summary>
    ''' Deletes one occurrence after the permission check, then refreshes with pFromDelete so the
    ''' removed row drops out of the ids and count.
    ''' </summary>
    Protected Sub cmdPnlDeleteCurrentEvent_Click(sender As Object, e As System.EventArgs) Handles cmdPnlDeleteCurrentEvent.Click

        Dim lEventId As Long
        Long.TryParse(hiddenEventID.Value, lEventId)
        If Not fp_CanDeleteEvent("event_id", lEventId) Then Exit Sub

        ' Sync cleanup runs before the rows are deleted, while the event still exists.
        gpAddIn_sync_deleted_items(hiddenEventID.Value, False, "", False, False)

        ' Deletes the event row first and then its attendees, documents and sync rows, all keyed
        ' by the same numeric id.
        gf_ExecuteQuery(clsEvents.Connection(), "delete from event where event_id=" & lEventId & "")
        gf_ExecuteQuery(clsEvents.Connection(), "delete from event_attendee where event_id=" & lEventId & "")
        gf_ExecuteQuery(clsEvents.Connection(), "delete from [event_document] where [event_id]=" & lEventId & "")
        gf_ExecuteQuery(clsEvents.Connection(), "DELETE FROM user_sync_event WHERE Event_id=" & lEventId & "")

        fp_FillListGrid(Me.Page.Request.QueryString("List") IsNot Nothing, False, True)

        ViewState("action") = ""

    End Sub

    Protected Sub cmdPnlDeletewholeSeries_Click(sender As Object, e As System.EventArgs) Handles cmdPnlDeletewholeSeries.Click

        ' Single quotes are doubled for the SQL string literal. The permission check below
        ' receives the raw value instead.
        Dim sRecurrenceId As String = hiddenEventRecurrenceID.Value.Replace("'", "''")
        If Not fp_CanDeleteEvent("event_recurrence_id", hiddenEventRecurrenceID.Value) Then Exit Sub

        gpAddIn_sync_deleted_items(hiddenEventRecurrenceID.Value, True, "", False, False)

        ' Each child delete finds its rows through a subquery on event by recurrence id. The event
        ' rows must therefore be deleted last, or these subqueries would match nothing and leave
        ' orphans.
        gf_ExecuteQuery(clsEvents.Connection(), String.Concat(
                        "DELETE FROM user_sync_event where event_id in ",
                        "(select event_id from event where event_recurrence_id='",
                        sRecurrenceId, "')"))

        gf_ExecuteQuery(clsEvents.Connection(), String.Concat(
                        "delete from event_attendee where event_id in ",
                        "(select event_id from event where event_recurrence_id='",
                        sRecurrenceId, "')"))

        gf_ExecuteQuery(clsEvents.Connection(), String.Concat(
                        "delete from event_recurrence where event_recurrence_id = '",
                        sRecurrenceId, "'"))

        gf_ExecuteQuery(clsEvents.Connection(), String.Concat(
                        "delete from [event_document] where event_id in ",
                        "(select event_id from event where event_recurrence_id='",
                        sRecurrenceId, "')"))

        gf_ExecuteQuery(clsEvents.Connection(), String.Concat(
                        "delete from event where event_recurrence_id = '",
                        sRecurrenceId, "'"))
        fp_FillListGrid(Me.Page.Request.QueryString("List") IsNot Nothing, False, False)

        ViewState("action") = ""
    End Sub

    ''' <summary>
    ''' The rule of the rows' delete images, with the creator read from the event row whose
    ''' column has the value; when it fails, the message of the image is shown and nothing is deleted.
    ''' </summary>
    Private Function fp_CanDeleteEvent(ByVal column As String, ByVal value As Object) As Boolean
        Dim isCreator As Boolean = LorleNia.Security.gf_IsCreator("event", column, value)
        ' Character 1 of the security string set to '0' denies deleting one's own events, and
        ' character 2 set to '0' denies deleting others' events. For example, "x0x..." blocks the
        ' creator but not other users.
        If (Session("CalenderSec")(1) = "0" And isCreator) Or (Session("CalenderSec")(2) = "0" And Not isCreator) Then
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "nodelete", "ShowSecurityMessage('Delete Calendar Event','Calendar');", True)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Sets header tooltips and wires each row's client-side buttons. The checks here mirror the
    ''' server checks, so a denied action shows a message instead of posting back.
    ''' </summary>
    Protected Sub gridEventList_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridEventList.ItemDataBound

        Dim iCt As Integer
        Dim sCtrlId, sEventId As String

        'Tooltips
        If e.Item.ItemType = ListItemType.Header Then
            For iCt = 0 To gridEventList.Columns.Count - 1

                ' Each header cell gets a "Sort by" tooltip built from its column's header text,
                ' one tooltip per column.
                e.Item.Cells(iCt).ToolTip = "Sort by " & gridEventList.Columns(iCt).HeaderText

            Next iCt
        End If


        If e.Item.ItemType = ListItemType.Item Or _
            e.Item.ItemType = ListItemType.AlternatingItem Then

            sCtrlId = ""
            sEventId = CType(e.Item.FindControl("hdnEventId"), HiddenField).Value
            sCtrlId = CType(e.Item.FindControl("hdnFlagRptId"), HiddenField).Value

            ' This is the same delete rule as fp_CanDeleteEvent, with the creator taken from the
            ' row's hidden field instead of a database lookup.
            If (Session("CalenderSec")(1) = "0" And CType(e.Item.FindControl("hdncreatedbyid"), HiddenField).Value = Session("gs_user_id").ToString) _
                            Or (Session("CalenderSec")(2) = "0" And CType(e.Item.FindControl("hdncreatedbyid"), HiddenField).Value <> Session("gs_user_id").ToString) Then
                CType(e.Item.FindControl("imgDeleteButton"), Image).Attributes.Add("onclick", "javascript: ShowSecurityMessage('Delete Calendar Event','Calendar');return false;")
            Else
                CType(e.Item.FindControl("imgDeleteButton"), Image).Attributes.Add("onclick", "javascript: ShowConfirmationDialog(this);")
            End If

            ' Character 9 set to '0' blocks opening others' events and character 8 set to '0'
            ' blocks opening one's own. The others check is tested first.
            If (Session("CalenderSec")(9) = "0" And CType(e.Item.FindControl("hdncreatedbyid"), HiddenField).Value <> Session("gs_user_id").ToString) Then
                CType(e.Item.FindControl("cmd_copyitem"), ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('View Event Details (others)','Calendar'); return false;")
            ElseIf Session("CalenderSec")(8) = "0" And CType(e.Item.FindControl("hdncreatedbyid"), HiddenField).Value = Session("gs_user_id").ToString Then
                CType(e.Item.FindControl("cmd_copyitem"), ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('View Event Details (personal)','Calendar'); return false;")
            Else
                ' When allowed, the button navigates straight to the detail view for this row's
                ' event id. Returning false stops any postback.
                CType(e.Item.FindControl("cmd_copyitem"), ImageButton).Attributes.Add("onclick", "window.location='../Cal/CalendarDetailView.aspx?SelectedTab=EventDetails&pEventID=" & CType(e.Item.FindControl("hdnEventId"), HiddenField).Value &
                                                                                                "&Page=Calendar'; return false;")
            End If
            ' Duplicate goes through client script with the row's event id. The actual copy runs
            ' in fpDuplicateRecord when the fpDuplicateRecord postback arrives.
            CType(e.Item.FindControl("imgDuplicateButton"), Image).Attributes.Add("onclick", "javascript: ShowDuplicateMessage(" & CType(e.Item.FindControl("hdnEventId"), HiddenField).Value & "); return false;")

        End If

    End Sub

    ''' <summary>
    ''' Copies an event, its attendees and its documents as new rows, then redirects to the copy's
    ''' detail view. SqlCommandBuilder supplies the insert commands for each adapter's Update, and
    ''' only rows added to the table are written. If the id matches no event, Rows(0) throws.
    ''' </summary>
    Sub fpDuplicateRecord(ByVal pEID As String)

        ' The rule of the rows' open images for another user's event: its copy shows its details
        If Session("CalenderSec")(9) = "0" AndAlso Not LorleNia.Security.gf_IsCreator("event", "event_id", pEID) Then
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "noview", "ShowSecurityMessage('View Event Details (others)','Calendar');", True)
            Exit Sub
        End If

        'COPY EVENT
        '----------

        'get the event
        Dim sSql As String
        sSql = "SELECT * FROM event WHERE event_id = @pEID"
        Dim adp As New SqlClient.SqlDataAdapter(sSql, CStr(HttpContext.Current.Session("gs_ConnectString")))
        adp.SelectCommand.Parameters.AddWithValue("@pEID", pEID)
        Dim dt As New DataTable

        adp.Fill(dt)
        Dim cmdBld As New SqlClient.SqlCommandBuilder(adp)

        Dim dr As DataRow
        dr = dt.NewRow
        dr.ItemArray = dt.Rows(0).ItemArray

        ' The copy is detached from any series, owned by the current user, dated now, and given a
        ' fresh GUID.
        dr("event_recurrence_id") = DBNull.Value
        dr("created_by_id") = Session("gs_user_id")
        dr("create_date") = Date.Now
        dr("GUIDevent_id") = System.Guid.NewGuid
        dt.Rows.Add(dr)

        adp.Update(dt)
        Dim sEVID As String
        ' The new event_id is read back through the fresh GUID, since the copied row still carries
        ' the source event's values.
        sEVID = mdlData.gf_ExecuteQueryScalar("select event_id from event where GUIDevent_id = '" & dr("GUIDevent_id").ToString & "';",
        HttpContext.Current.Session("cnGlobal"))


        'COPY ATTENDEES
        '--------------

        'get the event
        adp = Nothing
        cmdBld = Nothing
        dt = Nothing
        Dim dr2 As DataRow = Nothing
        dr = Nothing
        Dim dt2 As DataTable = Nothing


        sSql = "SELECT * FROM event_attendee WHERE event_id = @pEID"
        adp = New SqlClient.SqlDataAdapter(sSql, CStr(HttpContext.Current.Session("gs_ConnectString")))
        adp.SelectCommand.Parameters.AddWithValue("@pEID", pEID)
        dt = New DataTable

        adp.Fill(dt)
        cmdBld = New SqlClient.SqlCommandBuilder(adp)
        ' The loop iterates over a copy because adding rows to the table being enumerated is not
        ' allowed. The original rows stay unchanged and are not written back.
        dt2 = dt.Copy()
        For Each dr2 In dt2.Rows
            dr = dt.NewRow
            dr.ItemArray = dr2.ItemArray
            ' Each copied attendee gets a new key and points to the new event id.
            dr("event_attendee_id") = System.Guid.NewGuid
            dr("event_id") = sEVID
            dt.Rows.Add(dr)

        Next
        adp.Update(dt)

        'COPY DOCUMENTS
        '--------------

        'get the event
        adp = Nothing
        cmdBld = Nothing
        dt = Nothing
        dr2 = Nothing
        dr = Nothing
        dt2 = Nothing


        sSql = "SELECT * FROM event_document WHERE event_id = @pEID"
        adp = New SqlClient.SqlDataAdapter(sSql, CStr(HttpContext.Current.Session("gs_ConnectString")))
        adp.SelectCommand.Parameters.AddWithValue("@pEID", pEID)
        dt = New DataTable

        adp.Fill(dt)
        cmdBld = New SqlClient.SqlCommandBuilder(adp)
        dt2 = dt.Copy()
        For Each dr2 In dt2.Rows
            dr = dt.NewRow
            dr.ItemArray = dr2.ItemArray
            ' Each copied document gets a new key and points to the new event id.
            dr("event_document_id") = System.Guid.NewGuid
            dr("event_id") = sEVID
            dt.Rows.Add(dr)

        Next
        adp.Update(dt)
        Response.Redirect("../Cal/CalendarDetailView.aspx?" & "SelectedTab=EventDetails&pEventID=" & sEVID & "&Page=Calendar")
    End Sub

    Private Sub gridEventList_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridEventList.PageIndexChanged
        gridEventList.CurrentPageIndex = e.NewPageIndex

        ' Only the list flag is passed, so pFind defaults to False and non-search requests rebind
        ' through the full query.
        fp_FillListGrid(Me.Page.Request.QueryString("List") IsNot Nothing)
    End Sub

    Private Sub gridEventList_SortCommand(ByVal source As Object, ByVal e As DataGridSortCommandEventArgs) Handles gridEventList.SortCommand

        Dim lsSortCssClass As String

        ' Clicking the same field toggles ASC and DESC, and a new field starts at DESC. For
        ' example, clicking "name" twice gives "name DESC" and then "name ASC".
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

        Dim iCt As Integer
        ' Column 0 is skipped. The header CSS class of the clicked column overrides the order
        ' chosen above: NoSort or ASC becomes DESC, DESC becomes ASC, and every other sortable
        ' column is reset to NoSort.
        For iCt = 1 To gridEventList.Columns.Count - 1
            If gridEventList.Columns(iCt).SortExpression = "" Then
                'Do Nothing
            ElseIf e.SortExpression = gridEventList.Columns(iCt).SortExpression Then
                If gridEventList.Columns(iCt).HeaderStyle.CssClass = "gridHeaderNoSort" Then
                    gridEventList.Columns(iCt).HeaderStyle.CssClass = "gridHeaderSortDESC"
                    lsSortCssClass = CStr(iCt) & "|gridHeaderSortDESC"
                    Me.ViewState("OrderBy") = e.SortExpression & " DESC"
                ElseIf gridEventList.Columns(iCt).HeaderStyle.CssClass = "gridHeaderSortASC" Then
                    gridEventList.Columns(iCt).HeaderStyle.CssClass = "gridHeaderSortDESC"
                    lsSortCssClass = CStr(iCt) & "|gridHeaderSortDESC"
                    Me.ViewState("OrderBy") = e.SortExpression & " DESC"
                ElseIf gridEventList.Columns(iCt).HeaderStyle.CssClass = "gridHeaderSortDESC" Then
                    gridEventList.Columns(iCt).HeaderStyle.CssClass = "gridHeaderSortASC"
                    lsSortCssClass = CStr(iCt) & "|gridHeaderSortASC"
                    Me.ViewState("OrderBy") = e.SortExpression & " ASC"
                Else
                    gridEventList.Columns(iCt).HeaderStyle.CssClass = "gridHeaderNoSort"
                End If
            Else
                gridEventList.Columns(iCt).HeaderStyle.CssClass = "gridHeaderNoSort"
            End If
        Next iCt

        ' Saves the sort per user as "column|cssClass|orderBy", for example
        ' "3|gridHeaderSortDESC|name DESC". fp_getGridSortOrder splits this string back apart.
        Dim sSortParameter As String = "ListEventListSortOrder|" & Session("gs_user_Id").ToString
        Dim sSortValue As String = lsSortCssClass & "|" & CType(Me.ViewState("OrderBy"), String)
        Call gf_WriteSettings("", sSortParameter, sSortValue)
        fp_FillListGrid(Me.Page.Request.QueryString("List") IsNot Nothing, False, False)


    End Sub

    ''' <summary>
    ''' Restores the sort saved by the sort handler. Without a saved value the list orders by
    ''' start_dateTime, and any parse error is ignored.
    ''' </summary>
    Private Sub fp_getGridSortOrder()
        Try

            Dim sAppName As String = ""
            Dim sSortParameter As String = "ListEventListSortOrder|" + Session("gs_user_Id")

            Dim msSortOrder As String = gf_GetSettings(sAppName, sSortParameter, "", "String")
            Dim iColNo As Integer

            If msSortOrder = "" Then
                Me.ViewState("OrderBy") = "start_dateTime"
            Else
                ' Part 2 becomes the ORDER BY text, part 0 is the column index, and part 1 is that
                ' column's header CSS class.
                Me.ViewState("OrderBy") = msSortOrder.Split("|"c)(2)

                iColNo = msSortOrder.Split("|"c)(0)
                gridEventList.Columns(iColNo).HeaderStyle.CssClass = msSortOrder.Split("|"c)(1)
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub cmdFind_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdFind.Click
        ' This is the quick search path, but a non-blank stored filter in the session takes
        ' precedence over it.
        fp_FillListGrid(False, True, False)
    End Sub

    Private Sub lnkPrintEventlist_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintEventlist.Click
        Dim sReportName, sDocName, sSelectionFormula, sTemp As String

        Try

            sReportName = "Event List"
            sTemp = Session("EventListIDs")
            ' Converts the stored ids, for example "12|.15|.20", into "EVENTID IN (12,15,20)" for
            ' the report selection.
            sTemp = sTemp.Replace("|.", ",")
            sSelectionFormula = "EVENTID IN (" & sTemp & ")"

            sDocName = "ReportDocument_" & sReportName

            ' The report window opens only when PrintReport returns an empty string and the
            ' session holds the document stored under "ReportDocument_Event List".
            If report.PrintReport(sReportName, Nothing, Nothing, Nothing, Nothing, Nothing, False, sSelectionFormula, "") = String.Empty Then
                If Session(sDocName) IsNot Nothing Then
                    Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "MyWin", "<script language=Javascript>window.open('../Main/ReportCenter.aspx?LoadApp=CONTEXTREPORT" & "&SessionName=" & Server.UrlEncode(sDocName) & "','_Blank','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');</script>")
                End If
            End If

        Catch ex As Exception

        End Try

    End Sub

End Class
