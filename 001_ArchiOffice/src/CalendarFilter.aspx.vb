Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web
Imports System.Globalization
Imports System.Data
Imports System.Data.SqlClient


Partial Public Class CalendarFilter
    Inherits Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' A mismatch between the stored "ID" and the current SessionID, including when "ID" was
        ' never stored, is treated as an expired session. The page then writes the timeout text
        ' and stops, so no hidden fields, filters or grid are produced.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False

            gp_DisplaySessionTimeOutMessage()

            Response.Write(gs_SessionExpireMessageRoot)
            ' Response.End stops page processing here, so nothing after this block runs for an
            ' expired session.
            Response.End()
        End If
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        ' Saved filter values are restored only on the first request. On postbacks the controls
        ' keep their own posted state, and fpFillGrid writes it back to session.
        If Not Page.IsPostBack Then
            ' Setting SelectedValue before fp_FillFilters binds the lists relies on the list
            ' control holding the value until its items exist. Any exception here is swallowed, so
            ' the controls not yet restored keep their defaults.
            Try
                ' Appending "" turns a missing session entry into an empty string before the test.
                ' The other checks rely on VB comparing Nothing as equal to "".
                If Session("CalendarFilter_txtevent") & "" <> "" Then
                    txtevent.Text = Session("CalendarFilter_txtevent")
                End If
                If Session("CalendarFilter_txtFromDate") <> "" Then
                    txtFromDate.Text = Session("CalendarFilter_txtFromDate")
                End If
                If Session("CalendarFilter_txtdateto") <> "" Then
                    txtdateto.Text = Session("CalendarFilter_txtdateto")
                End If
                If Session("CalendarFilter_ddlAssignedContact") <> "" Then
                    ddlAssignedContact.SelectedValue = Session("CalendarFilter_ddlAssignedContact")
                End If
                If Session("CalendarFilter_ddlStatus") <> "" Then
                    ddlStatus.SelectedValue = Session("CalendarFilter_ddlStatus")
                End If
                If Session("CalendarFilter_ddlAssignedUser") <> "" Then
                    ddlAssignedUser.SelectedValue = Session("CalendarFilter_ddlAssignedUser")
                End If
                If Session("CalendarFilter_ddlType") <> "" Then
                    ddlType.SelectedValue = Session("CalendarFilter_ddlType")
                End If
                If Session("CalendarFilter_ddlProjectNo") <> "" Then
                    ddlProjectNo.SelectedValue = Session("CalendarFilter_ddlProjectNo")
                End If

            Catch ex As Exception

            End Try

            ' Must run before fpFillGrid, because fpFillGrid appends ViewState("OrderBy") to the
            ' query.
            fp_getGridSortOrder()
            ' The dropdowns must be filled before fpFillGrid reads their SelectedValue.
            fp_FillFilters()
            ' Passing True keeps a saved project filter from being cleared when no project is
            ' selected yet. fp_FillFilters reselects that project from session after rebinding
            ' ddlProjectNo.
            fpFillGrid(True)

        End If
        AOCulture.gf_AddDateFormatInfo(Me)
        If Not IsPostBack Then
            ' The page view is recorded once per first load, not on every postback.
            AOCulture.gf_SaveUserPageView(Me, LorleNia.Security.SecModules.Calendar, "CalendarFilter", "")
        End If
    End Sub

    ''' <summary>
    ''' Builds one SQL query listing the client's events with summary attendee names, adding one
    ''' condition per active filter. Each filter's value is saved to session, or blanked when
    ''' unused. A matching condition-only fragment goes to session "CalFilterBY", then the grid is
    ''' bound. Any exception is swallowed, leaving the grid as it was.
    ''' </summary>
    Private Sub fpFillGrid(Optional ByVal isLoad As Boolean = False)

        Try

            ' A non-numeric row count throws here and the whole refresh is skipped.
            grdCalendar.PageSize = CType(ddlrowsno.SelectedValue, Integer)

            Dim fs_SQL As String = ""
            ' fs_where collects the same filter conditions as fs_SQL, without the SELECT and
            ' client clause, for storage in session at the end.
            Dim fs_where As String = " WHERE "
            Dim dt As New DataTable
            Dim Dtfrom As String
            Dim dtTo As String


            ' DISTINCT is needed because the EA join below yields one row per attendee of each
            ' event.
            fs_SQL = " SELECT DISTINCT E.event_id, E.start_datetime, E.Event_date, "
            fs_SQL = fs_SQL & " E.duration, E.name, P.project_number,  P.project_name, CASE WHEN UC.contactname IS NULL THEN '[None]' ELSE UC.contactname END AS clc_assigned_contact,"
            fs_SQL = fs_SQL & " CASE WHEN UC.username IS NULL THEN '[None]' ELSE UC.username END AS clc_assigned_user, E.event_type_id, E.event_type, E.clc_eventstatus  "
            fs_SQL = fs_SQL & " FROM [event] E LEFT JOIN ("
            ' UC gives one row per event with a username and a contactname. Each is '[None]' for
            ' zero matching attendees, that attendee's clc_user_name for one, or '[Multiple]' for
            ' more. Example: one user attendee and two contact-only attendees give that user's
            ' name and '[Multiple]'. Events with no attendees get NULL from the LEFT JOIN, which
            ' the outer CASE turns into '[None]'.
            fs_SQL = fs_SQL & " SELECT a.event_id,a.username,b.contactname FROM ("
            fs_SQL = fs_SQL & " (SELECT a.event_id, "
            fs_SQL = fs_SQL & " CASE COUNT(a.user_id) WHEN 0 THEN '[None]' WHEN 1  THEN MAX(clcun) ELSE '[Multiple]' END AS username"
            fs_SQL = fs_SQL & " FROM event_attendee a LEFT JOIN (SELECT event_id, MAX(clc_user_name) as clcun FROM event_attendee WHERE user_id IS NOT "
            fs_SQL = fs_SQL & " NULL GROUP BY event_id) b"
            fs_SQL = fs_SQL & " ON a.event_id = b.event_id"
            fs_SQL = fs_SQL & " GROUP BY a.event_id) a"
            fs_SQL = fs_SQL & " INNER JOIN "
            fs_SQL = fs_SQL & " (SELECT a.event_id,"
            fs_SQL = fs_SQL & " CASE COUNT(a.contact_id) WHEN 0 THEN '[None]' WHEN 1  THEN MAX(clcun) ELSE '[Multiple]' END AS contactname"
            fs_SQL = fs_SQL & " FROM (SELECT a.event_id,b.contact_id,b.clc_user_name as clcun FROM event_attendee a "
            ' Only attendees with a contact_id and no user_id are counted as contacts, so a user
            ' attendee never adds to the contact count.
            fs_SQL = fs_SQL & " LEFT JOIN (SELECT * FROM event_attendee WHERE contact_id is not null and user_id is null) b"
            fs_SQL = fs_SQL & " ON a.event_attendee_id=b.event_attendee_id) a"
            fs_SQL = fs_SQL & " GROUP BY a.event_id) b"
            fs_SQL = fs_SQL & " ON a.event_id = b.event_id)"
            fs_SQL = fs_SQL & " ) UC ON E.event_id=UC.event_id"
            ' EA replaces each attendee's user_id with the highest user_id text among all
            ' attendees of the same event. Every EA row of an event therefore carries the same
            ' user_id, which is what the assigned-user filter compares against.
            fs_SQL = fs_SQL & " LEFT JOIN ( SELECT event_attendee_id, event_id, (SELECT MAX(CONVERT(VARCHAR(50), user_id)) from event_attendee EA2 where EA1.event_id=EA2.event_id) as user_id,  " & _
                        " contact_id, " & _
                        " description, " & _
                        " clc_user_name, ol_client_id, clc_event_conflict FROM event_attendee EA1) EA ON E.event_id = EA.event_id " & _
                        " LEFT JOIN project P ON E.project_id = P.project_id "
            ' The client restriction is always present, so every later condition can begin with
            ' AND.
            fs_SQL = fs_SQL & " WHERE E.ol_client_id = '" & Session("gs_ol_client").ToString & "'"

            ' The placeholder row holds Guid.Empty, so selecting it means no project filter.
            ' Guid.Parse throws on a non-GUID value, aborting the refresh.
            If ddlProjectNo.SelectedValue <> "" AndAlso Guid.Parse(ddlProjectNo.SelectedValue) <> System.Guid.Empty Then
                fs_SQL = fs_SQL & " AND E.project_id ='" & ddlProjectNo.SelectedValue & "' "
                Session("CalendarFilter_ddlProjectNo") = ddlProjectNo.SelectedValue
                ' This replaces the initial " WHERE " rather than appending to it, so with a
                ' project selected the fragment starts with AND.
                fs_where = "AND E.project_id ='" & ddlProjectNo.SelectedValue & "' "
            ElseIf Not isLoad Then
                ' A blank project selection clears the saved value only on postbacks. On first
                ' load the saved value is kept, as explained at the call in Page_Load.
                Session("CalendarFilter_ddlProjectNo") = ""
            End If

            If ddlType.SelectedValue <> "" AndAlso Guid.Parse(ddlType.SelectedValue) <> System.Guid.Empty Then
                fs_SQL = fs_SQL & " AND	E.event_type_id = '" & ddlType.SelectedValue & "'"
                Session("CalendarFilter_ddlType") = ddlType.SelectedValue
                fs_where += " AND	E.event_type_id = '" & ddlType.SelectedValue & "'"
            Else
                Session("CalendarFilter_ddlType") = ""
            End If

            If ddlAssignedUser.SelectedValue <> "" AndAlso Guid.Parse(ddlAssignedUser.SelectedValue) <> System.Guid.Empty Then
                fs_SQL = fs_SQL & " AND	EA.user_id = '" & ddlAssignedUser.SelectedValue & "'"
                Session("CalendarFilter_ddlAssignedUser") = ddlAssignedUser.SelectedValue
                fs_where += " AND	EA.user_id = '" & ddlAssignedUser.SelectedValue & "'"
            Else
                Session("CalendarFilter_ddlAssignedUser") = ""
            End If

            ' Status values are plain text rather than GUIDs, so single quotes are doubled before
            ' the value is placed in the literal.
            If ddlStatus.SelectedValue <> "" AndAlso ddlStatus.SelectedValue <> "" Then
                fs_SQL = fs_SQL & " AND	E.clc_eventstatus = '" & ddlStatus.SelectedValue.Replace("'", "''") & "'"
                Session("CalendarFilter_ddlStatus") = ddlStatus.SelectedValue
                fs_where += " AND	E.clc_eventstatus = '" & ddlStatus.SelectedValue.Replace("'", "''") & "'"
            Else
                Session("CalendarFilter_ddlStatus") = ""
            End If

            If ddlAssignedContact.SelectedValue <> "" AndAlso Guid.Parse(ddlAssignedContact.SelectedValue) <> System.Guid.Empty Then
                fs_SQL = fs_SQL & " AND	EA.contact_id = '" & ddlAssignedContact.SelectedValue & "'"
                Session("CalendarFilter_ddlAssignedContact") = ddlAssignedContact.SelectedValue
                fs_where += " AND	EA.contact_id = '" & ddlAssignedContact.SelectedValue & "'"
            Else
                Session("CalendarFilter_ddlAssignedContact") = ""
            End If

            ' This pairs with gf_ApplyFormat in Page_PreRender. The date checks below run on the
            ' text as it stands after this call.
            AOCulture.gf_RemoveFormat(AOCulture.Format.FTP_DateTxtFromTo, txtFromDate, txtdateto)

            ' Both dates must be present and valid. If only one is filled, no date condition is
            ' added and both saved dates are cleared.
            If txtFromDate.Text <> "" AndAlso IsDate(txtFromDate.Text) AndAlso txtdateto.Text <> "" AndAlso IsDate(txtdateto.Text) Then
                Session("CalendarFilter_txtFromDate") = txtFromDate.Text
                Session("CalendarFilter_txtdateto") = txtdateto.Text
                Dtfrom = AOCulture.gf_ConvertToSystemDate(txtFromDate.Text)
                Dtfrom = gf_GetMeDate(Dtfrom)
                dtTo = AOCulture.gf_ConvertToSystemDate(txtdateto.Text)
                dtTo = gf_GetMeDate(dtTo)

                ' DATEADD(D, 0, DATEDIFF(D, 0, x)) drops the time of day. An event at 15:30 on the
                ' to-date therefore still falls within BETWEEN.
                fs_SQL = fs_SQL & " AND DATEADD(D, 0, DATEDIFF(D, 0, E.start_datetime)) BETWEEN '" & Dtfrom & "' AND '" & dtTo & "'"
                fs_where += " AND DATEADD(D, 0, DATEDIFF(D, 0, E.start_datetime)) BETWEEN '" & Dtfrom & "' AND '" & dtTo & "'"
            Else
                Session("CalendarFilter_txtFromDate") = ""
                Session("CalendarFilter_txtdateto") = ""
            End If

            ' Whitespace-only text adds no filter, but the untrimmed text is used in the LIKE, so
            ' surrounding spaces must match.
            If txtevent.Text.Trim <> "" Then
                fs_SQL = fs_SQL & " AND	E.name LIKE '%" & txtevent.Text.Replace("'", "''") & "%'"
                Session("CalendarFilter_txtevent") = txtevent.Text
                fs_where += " AND	E.name LIKE '%" & txtevent.Text.Replace("'", "''") & "%'"
            Else
                Session("CalendarFilter_txtevent") = ""

            End If


            Dim value = Session("CalenderSec")
            ' When the element at index 7 of Session("CalenderSec") is "0", only events created by
            ' the current user are listed.
            If value(7) = "0" Then
                fs_SQL = fs_SQL + " AND E.created_by_id='" + Session("gs_user_id").ToString + "'"
                fs_where += " AND " & "E.created_by_id='" & Session("gs_user_id").ToString & "'"
            End If

            ' With no filters, fs_where is still " WHERE " and becomes a single space, so the
            ' session holds an empty condition.
            fs_where = If(fs_where.Trim.EndsWith("WHERE"), fs_where.Replace(" WHERE ", " "), fs_where)
            ' This strips a trailing "And" (case-sensitive) along with surrounding spaces from the
            ' fragment.
            fs_where = If(fs_where.Trim.EndsWith("And"), fs_where.Trim.Substring(0, fs_where.Trim.Length - 3), fs_where)
            Session("CalFilterBY") = fs_where

            ' ViewState text is added to the SQL only after fp_IsGridOrderBy accepts its field
            ' name.
            If Not Me.ViewState("OrderBy") Is Nothing AndAlso fp_IsGridOrderBy(Me.ViewState("OrderBy").ToString) Then
                fs_SQL += " ORDER BY  " & Me.ViewState("OrderBy") & ""
            End If

            Dim cnn As SqlConnection = HttpContext.Current.Session("cnGlobal")

            dt = gf_GetDataTable2(cnn, fs_SQL)

            ' When both view-state sort keys are set, the result is re-sorted in memory with a
            ' DataView instead. If dt is Nothing in that case, the grid is not rebound.
            If Me.ViewState("sortBy") & "" <> "" AndAlso Me.ViewState("sSortDir") & "" <> "" Then

                If dt IsNot Nothing Then

                    Dim dv As New DataView(dt)
                    dv.Sort = Me.ViewState("sortBy") & " " & Me.ViewState("sSortDir").ToString
                    grdCalendar.DataSource = dv.ToTable
                    grdCalendar.DataBind()
                End If
            Else
                grdCalendar.DataSource = dt

                grdCalendar.DataBind()
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Accepts an order-by text only if its field, after removing a trailing " ASC" or " DESC", is
    ''' "name" or exactly equals a grid column's SortExpression. Example: "start_datetime desc"
    ''' reduces to "start_datetime" and passes only if a column has that expression. "name, x" fails
    ''' every check.
    ''' </summary>
    Private Function fp_IsGridOrderBy(ByVal orderBy As String) As Boolean
        Dim fs_Field As String = orderBy.Trim
        If fs_Field.EndsWith(" ASC", StringComparison.OrdinalIgnoreCase) OrElse fs_Field.EndsWith(" DESC", StringComparison.OrdinalIgnoreCase) Then
            fs_Field = fs_Field.Substring(0, fs_Field.LastIndexOf(" "c)).Trim
        End If
        If fs_Field = "" Then Return False
        If fs_Field = "name" Then Return True
        For Each col As DataControlField In Me.grdCalendar.Columns
            If col.SortExpression <> "" AndAlso col.SortExpression = fs_Field Then Return True
        Next
        Return False
    End Function

    Private Sub grdCalendar_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles grdCalendar.PageIndexChanging
        ' Paging re-runs the full query, and the grid then shows the requested page of the new
        ' result.
        grdCalendar.PageIndex = e.NewPageIndex

        fpFillGrid()
    End Sub

    Private Sub grdCalendar_RowDataBound(sender As Object, e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles grdCalendar.RowDataBound
        ' Each header cell gets a tooltip built from its column's header text.
        If e.Row.RowType = DataControlRowType.Header Then

            For fi As Integer = 0 To Me.grdCalendar.Columns.Count - 1
                e.Row.Cells(fi).ToolTip = "Sort by " & Me.grdCalendar.Columns(fi).HeaderText
            Next

        End If

        ' Only rows that are not header, footer, pager or empty-data rows are trimmed and wired
        ' up.
        If e.Row.RowType <> DataControlRowType.Header And e.Row.RowType <> DataControlRowType.Footer And e.Row.RowType <> DataControlRowType.Pager And e.Row.RowType <> DataControlRowType.EmptyDataRow Then

            '' Limit Project title
            If e.Row.Cells(3).Text.Length > 30 Then
                ' Cell 3 is cut to 30 characters and cell 8 to 20, each with "..." appended.
                e.Row.Cells(3).Text = e.Row.Cells(3).Text.Substring(0, 30) & "..."
            End If
            If e.Row.Cells(8).Text.Length > 20 Then
                e.Row.Cells(8).Text = e.Row.Cells(8).Text.Substring(0, 20) & "..."
            End If

            Dim strID As String = String.Empty
            ' Cell 1 supplies the event id used in the detail-view URL.
            strID = e.Row.Cells(1).Text

            Dim colBtnCopy As ImageButton = CType(e.Row.FindControl("cmd_copyitem"), ImageButton)
            ' The script navigates the parent window rather than this page's window. It returns
            ' false so the button does not post back.
            colBtnCopy.Attributes.Add("onclick", "javascript: parent.window.location = '../Cal/CalendarDetailView.aspx?SelectedTab=EventDetails&pEventID=" & strID & "&Page=Calendar'; return false;")
        End If
    End Sub

    ''' <summary>
    ''' Fills each filter dropdown from its own query and inserts a blank first row whose value is
    ''' Guid.Empty, or "" for status. fpFillGrid treats those values as "no filter". The type list
    ''' covers all event types; the other lists are limited to the current client's events.
    ''' </summary>
    Private Sub fp_FillFilters()

        Dim fs_SQL As String
        Dim Add_dr As DataRow
        Dim dt As DataTable
        Dim cnn As SqlConnection

        '' Type dropdownlist 
        fs_SQL = " SELECT DISTINCT ET.name, ET.event_type_id FROM event_type ET ORDER BY ET.name ASC"
        cnn = HttpContext.Current.Session("cnGlobal")
        dt = gf_GetDataTable2(cnn, fs_SQL)

        Add_dr = dt.NewRow
        Add_dr(0) = ""
        ' Column 0 is the display text and column 1 the value field, matching the SELECT column
        ' order.
        Add_dr(1) = System.Guid.Empty
        dt.Rows.InsertAt(Add_dr, 0)

        ddlType.DataSource = dt
        ddlType.DataTextField = "name"
        ddlType.DataValueField = "event_type_id"
        ddlType.DataBind()
        dt.Dispose()


        '' Assigned user dropdownlist
        fs_SQL = " SELECT DISTINCT C.contact_name,EA.user_id FROM event_attendee EA INNER JOIN user_table U ON EA.user_id = U.user_id " & _
        " INNER JOIN contact C  ON U.contact_id = C.contact_id INNER JOIN [event] E ON EA.event_id = E.event_id WHERE " & _
        " E.ol_client_id = '" & Session("gs_ol_client").ToString & "' AND EA.user_id IS NOT NULL ORDER BY C.contact_name ASC"

        cnn = HttpContext.Current.Session("cnGlobal")
        dt = gf_GetDataTable2(cnn, fs_SQL)

        Add_dr = dt.NewRow
        Add_dr(0) = ""
        ' The blank row's Guid.Empty value is what fpFillGrid checks to skip the assigned-user
        ' condition.
        Add_dr(1) = System.Guid.Empty
        dt.Rows.InsertAt(Add_dr, 0)

        ddlAssignedUser.DataSource = dt
        ddlAssignedUser.DataTextField = "contact_name"
        ddlAssignedUser.DataValueField = "user_id"
        ddlAssignedUser.DataBind()
        dt.Dispose()


        '' Assigned contact dropdownlist
        fs_SQL = " SELECT DISTINCT C.contact_name, EA.contact_id FROM event_attendee EA INNER JOIN contact C ON EA.contact_id = C.contact_id INNER JOIN " & _
                "[event] E ON  EA.event_id = E.event_id WHERE E.ol_client_id = '" & Session("gs_ol_client").ToString & "' AND EA.contact_id IS NOT NULL ORDER BY C.contact_name ASC"

        cnn = HttpContext.Current.Session("cnGlobal")
        dt = gf_GetDataTable2(cnn, fs_SQL)

        Add_dr = dt.NewRow
        Add_dr(0) = ""
        Add_dr(1) = System.Guid.Empty
        dt.Rows.InsertAt(Add_dr, 0)


        ddlAssignedContact.DataSource = dt
        ddlAssignedContact.DataTextField = "contact_name"
        ddlAssignedContact.DataValueField = "contact_id"


        ddlAssignedContact.DataBind()
        dt.Dispose()


        '' Project #. dropdownlist
        fs_SQL = " SELECT DISTINCT P.project_number, P.project_name,  E.project_id FROM [event] E INNER JOIN project P ON E.project_id = P.project_id " & _
                " WHERE E.ol_client_id = '" & Session("gs_ol_client").ToString & "' ORDER BY P.project_name ASC"
        cnn = HttpContext.Current.Session("cnGlobal")
        dt = gf_GetDataTable2(cnn, fs_SQL)

        Add_dr = dt.NewRow
        Add_dr(0) = ""
        Add_dr(1) = ""
        ' The project table has three columns, so both the number and the name are blanked and the
        ' value goes in column 2.
        Add_dr(2) = System.Guid.Empty
        dt.Rows.InsertAt(Add_dr, 0)

        ddlProjectNo.DataSource = dt
        ddlProjectNo.DataTextField = "project_number"
        ddlProjectNo.DataValueField = "project_id"
        ' Clearing the selection before DataBind discards the value set in Page_Load. The session
        ' value is then reapplied only if that project still exists in the list, which avoids an
        ' error for a missing item.
        ddlProjectNo.SelectedValue = Nothing
        ddlProjectNo.DataBind()
        If ddlProjectNo.Items.FindByValue(Session("CalendarFilter_ddlProjectNo")) IsNot Nothing Then
            ddlProjectNo.SelectedValue = Session("CalendarFilter_ddlProjectNo")
        End If

        '' Project name dropdownlist
        ddlProjectName.DataSource = dt
        ' ddlProjectName binds the same table, so both lists share item order and values. This
        ' lets the change handler copy SelectedValue between them.
        ddlProjectName.DataTextField = "project_name"
        ddlProjectName.DataValueField = "project_id"
        ddlProjectName.DataBind()
        dt.Dispose()

        '' Status dropdownlist
        fs_SQL = " SELECT DISTINCT E.clc_eventstatus FROM [event] E WHERE E.ol_client_id = '" & Session("gs_ol_client").ToString & "' " & _
                " AND E.clc_eventstatus IS NOT NULL ORDER BY E.clc_eventstatus ASC"
        cnn = HttpContext.Current.Session("cnGlobal")
        dt = gf_GetDataTable2(cnn, fs_SQL)

        Add_dr = dt.NewRow
        Add_dr(0) = ""

        ' Status has a single column, so the blank row gives both an empty text and an empty
        ' value.
        dt.Rows.InsertAt(Add_dr, 0)

        ddlStatus.DataSource = dt
        ddlStatus.DataTextField = "clc_eventstatus"
        ddlStatus.DataValueField = "clc_eventstatus"
        ddlStatus.DataBind()
        dt.Dispose()


    End Sub

    Protected Sub ddlProjectNo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddlProjectNo.SelectedIndexChanged, ddlProjectName.SelectedIndexChanged


        ' The sender is late-bound. If its ClientId matches neither literal, no syncing happens
        ' and the grid is still refreshed.
        If sender.ClientId = "ddlProjectNo" Then

            ddlProjectName.SelectedValue = ddlProjectNo.SelectedValue

        ElseIf sender.ClientId = "ddlProjectName" Then
            ddlProjectNo.SelectedValue = ddlProjectName.SelectedValue


        End If

        fpFillGrid()

    End Sub

    ''' <summary>
    ''' All other filter controls share this handler, and each change re-queries with every current
    ''' filter value.
    ''' </summary>
    Protected Sub txtFromDate_TextChanged(sender As Object, e As EventArgs) Handles txtFromDate.TextChanged, ddlType.SelectedIndexChanged, txtdateto.TextChanged, ddlAssignedUser.SelectedIndexChanged, ddlAssignedContact.SelectedIndexChanged, ddlStatus.SelectedIndexChanged, txtevent.TextChanged
        fpFillGrid()
    End Sub

    ''' <summary>
    ''' Clicking the same field again flips ASC and DESC, while a new field starts at DESC. The
    ''' header loop then sets the final OrderBy from the clicked column's CSS class. The result is
    ''' persisted as "index|class|orderby" under "CalFilterSortOrder|" plus the user id, the format
    ''' fp_getGridSortOrder splits on "|".
    ''' </summary>
    Private Sub grdCalendar_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles grdCalendar.Sorting


        Dim fi_SortIndex As Integer
        Dim lss_CurrentSortOder As String

        ' against sort order & field when it was stored during last applying sort in grid footer
        If ViewState("fs_LastSortField") = e.SortExpression Then
            If ViewState("fs_LastSortOrder") = "ASC" Then
                ViewState("OrderBy") = e.SortExpression & " DESC"
                ViewState("fs_LastSortOrder") = "DESC"
            Else
                ViewState("OrderBy") = e.SortExpression & " ASC"
                ViewState("fs_LastSortOrder") = "ASC"
            End If
        Else
            ViewState("OrderBy") = e.SortExpression & " DESC"
            ViewState("fs_LastSortField") = e.SortExpression
            ViewState("fs_LastSortOrder") = "DESC"
        End If
        ' The loop starts at 1, so column 0's header style is never changed.
        For fi_SortIndex = 1 To Me.grdCalendar.Columns.Count - 1
            If Me.grdCalendar.Columns(fi_SortIndex).SortExpression = "" Then
                ' do not change the style by default
            ElseIf e.SortExpression = Me.grdCalendar.Columns(fi_SortIndex).SortExpression Then
                ' Example: a column showing gridHeaderNoSort or gridHeaderSortASC becomes DESC,
                ' and one showing gridHeaderSortDESC becomes ASC, overriding the toggle above.
                If Me.grdCalendar.Columns(fi_SortIndex).HeaderStyle.CssClass = "gridHeaderNoSort" Then
                    Me.grdCalendar.Columns(fi_SortIndex).HeaderStyle.CssClass = "gridHeaderSortDESC"
                    lss_CurrentSortOder = fi_SortIndex & "|" & "gridHeaderSortDESC"
                    ViewState("OrderBy") = e.SortExpression & " DESC"
                ElseIf Me.grdCalendar.Columns(fi_SortIndex).HeaderStyle.CssClass = "gridHeaderSortASC" Then
                    Me.grdCalendar.Columns(fi_SortIndex).HeaderStyle.CssClass = "gridHeaderSortDESC"
                    lss_CurrentSortOder = fi_SortIndex & "|" & "gridHeaderSortDESC"
                    ViewState("OrderBy") = e.SortExpression & " DESC"
                ElseIf Me.grdCalendar.Columns(fi_SortIndex).HeaderStyle.CssClass = "gridHeaderSortDESC" Then
                    Me.grdCalendar.Columns(fi_SortIndex).HeaderStyle.CssClass = "gridHeaderSortASC"
                    lss_CurrentSortOder = fi_SortIndex & "|" & "gridHeaderSortASC"
                    ViewState("OrderBy") = e.SortExpression & " ASC"
                Else
                    Me.grdCalendar.Columns(fi_SortIndex).HeaderStyle.CssClass = "gridHeaderNoSort"
                End If
            Else
                Me.grdCalendar.Columns(fi_SortIndex).HeaderStyle.CssClass = "gridHeaderNoSort"
            End If
        Next
        Dim sett_sort As String
        sett_sort = "CalFilterSortOrder" & "|" + Session("gs_user_Id").ToString
        gf_WriteSettings("", sett_sort, lss_CurrentSortOder + "|" & ViewState("OrderBy"))

        ' The DataSource is not kept across postbacks, so it is normally Nothing here and the grid
        ' is re-queried with the new order.
        If grdCalendar.DataSource Is Nothing Then

            fpFillGrid()
        End If
    End Sub

    Private Sub Page_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
        ' Runs after all event handlers, so the date boxes are shown formatted whatever fpFillGrid
        ' did to their text.
        AOCulture.gf_ApplyFormat(AOCulture.Format.FTP_DateTxtFromTo, txtFromDate, txtdateto)
    End Sub

    Protected Sub ddlrowsno_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddlrowsno.SelectedIndexChanged
        ' Changing the row count re-queries with the new page size.
        fpFillGrid()
    End Sub

    ''' <summary>
    ''' Reads the saved "index|class|orderby" setting. If none exists, it defaults to ordering by
    ''' name. Example: "3|gridHeaderSortASC|start_datetime ASC" sets OrderBy to "start_datetime ASC"
    ''' and gives column 3 the ASC class.
    ''' </summary>
    Private Sub fp_getGridSortOrder()

        Dim fs_value As String
        Dim fi_Index As Integer

        Try

            '' set sort order (Sort by cordinates & sort order) for grid if it has changed before
            Dim fs_AppName As String = ""
            Dim fs_SettingKey As String = "CalFilterSortOrder|" + Session("gs_user_Id")
            fs_value = gf_GetSettings(fs_AppName, fs_SettingKey, "", "String")
            If fs_value = "" Then
                Me.ViewState("OrderBy") = "name"
            Else
                ' OrderBy is set before the index is parsed. A bad index then still keeps the
                ' saved order, because the exception is caught and ignored.
                Me.ViewState("OrderBy") = fs_value.Split("|")(2)
                fi_Index = fs_value.Split("|")(0)
                Me.grdCalendar.Columns(fi_Index).HeaderStyle.CssClass = fs_value.Split("|")(1)
            End If
        Catch e As Exception

        End Try


    End Sub

End Class
