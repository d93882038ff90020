Imports System
Imports System.Configuration
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports System.Globalization
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.Page
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web

Partial Class ProjectEvents
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Runs on every request. Requests whose stored session marker no longer matches are stopped
    ''' before any data access. On the first load, the filter dropdowns are filled and the saved
    ''' sort order is restored before the grid is bound, because bindGrid reads both the dropdown
    ''' selections and ViewState("sortBy").
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' When Session("ID") differs from the current SessionID, the timeout message is written
        ' and Response.End stops the request, so nothing below runs for it.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        ' These hidden fields carry the product flavor and mode to client script on every request,
        ' including postbacks.
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        Try
            If Not IsPostBack Then

                Dim ls As String
                Dim ls_sql As String
                Dim ls_pid As String
                Dim adochecknull As Data.DataTable

                ' The security value is cached in session. fp_CanDeleteEvent and
                ' grid_event_ItemDataBound later read single positions of it, treating "0" as
                ' denied.
                Session("CalenderSec") = LorleNia.Security.gf_getSecurity(LorleNia.Security.SecModules.Calendar)


                ls_pid = Session("pid").ToString
                ' The type, contact, user and status dropdowns must hold their items before
                ' bindGrid runs, since its filters read their Text values; the blank first item
                ' that each receives means no filter.
                Fill_dropdownListType() 'get  type we will display on datagrid
                Fill_dropdownFilterAssignedContacts()

                Fill_dropdownFilterAssignedUsers()
                Fill_dropdownFilterStatus()
                ' Sets ViewState("sortBy") from the user's saved setting, or to E.start_datetime
                ' if none is saved, so the first bindGrid already has an ORDER BY.
                fp_getGridSortOrder()

                bindGrid()

                'Pick client side date from the "ClientDate" server session var (which is set in global.asax by javascript)
                If Session("ClientDate") IsNot Nothing Then
                    ' The client-side date, when present, is the default event date; otherwise the
                    ' server date is used.
                    txt_date_Entry.Text = Session("ClientDate").Date
                Else
                    txt_date_Entry.Text = Date.Now.Date
                End If
                If Session("ClientDate") IsNot Nothing Then
                    ' The "hh:mm tt" format gives a 12-hour time with a designator; for example,
                    ' 14:05 becomes "02:05 PM".
                    txt_Start.Text = String.Format("{0:hh:mm tt}", Session("ClientDate"))
                Else
                    txt_Start.Text = TimeOfDay.ToString("hh:mm tt")
                End If

                'Contacts/users
                ls = ""
                ' Each row's ID column joins the contact name, the separator " |. " and the
                ' contact id. The table is stored under the session key that the autocomplete
                ' script in fp_AddAttributes asks for.
                ls = "SELECT contact_name + ' |. ' +  CAST(PC.contact_id AS VARCHAR(100))  as ID,C.Contact_Name  " & _
                         "From project_contact PC inner join contact C on PC.contact_id=C.contact_id WHERE PC.project_id='" & ls_pid & "';"
                Session("ProjectEvent_ContactName_ajax") = gf_GetDataTable(Session("cnGlobal"), ls, 0, DataRowType.Anyrows, Session("MaximumRecords"), True)

                'default contact
                ls_sql = "SELECT TOP(1) contact_name, PC.contact_id" & _
                        " FROM contact C" & _
                        " INNER JOIN project_contact PC ON C.contact_id = PC.contact_id" & _
                        " WHERE PC.project_id = '" & Session("pid") & "' AND PC.is_default = 1;"
                ' Only the first project contact flagged is_default = 1 is taken. Its name fills
                ' the visible box and its id the hidden field, which bt_add_Click uses as the
                ' contact attendee.
                adochecknull = gf_GetDataTable2(System.Web.HttpContext.Current.Session("cnGlobal"), ls_sql)
                If (adochecknull IsNot Nothing) AndAlso (adochecknull.Rows.Count > 0) Then
                    txtcontactname.Text = adochecknull.Rows(0)("contact_name")
                    Hiddencontactname.Value = adochecknull.Rows(0)("contact_id").ToString
                End If

                ' The assigned-to box shows the current user's name and is read-only. bt_add_Click
                ' and fp_CreateNewEventForCalendar store this text as the team attendee's name.
                ls_sql = "SELECT clc_user_name FROM user_table where user_id='" & Session("gs_user_id").ToString() & "';"
                txt_assignedto.Text = mdlData.gf_ExecuteQueryScalar(ls_sql, System.Web.HttpContext.Current.Session("cnGlobal"))
                txt_assignedto.ReadOnly = True

            End If

            If Not IsPostBack Then
                ' The page view is recorded once per first load, not on postbacks. Any exception
                ' in this block is swallowed, so the page renders with whatever was filled before
                ' the failure.
                AOCulture.gf_SaveUserPageView(Me, LorleNia.Security.SecModules.Projects, "ProjectEvents", Session("pid"))
            End If

        Catch ex As Exception

        End Try

        ' Date format information is added on every request, after the first-load work.
        AOCulture.gf_AddDateFormatInfo(Me)

    End Sub

    ''' <summary>
    ''' Builds one query for the current project's events and binds it to the grid. The UC subquery
    ''' reduces each event's attendees to one user label and one contact label. Each optional filter
    ''' adds an AND clause, and ViewState("sortBy") supplies the ORDER BY.
    ''' </summary>
    Protected Sub bindGrid()
        'Changed to display records onscreen.

        Try
            ' The page size comes from the rows-per-page dropdown and must be set before DataBind
            ' for paging to use it.
            grid_event.PageSize = ddlrowsno.SelectedValue
            Dim ls_pid As String = Session("pid").ToString
            Dim ls_sql As String

            ls_sql = "SELECT DISTINCT E.start_datetime, E.event_id,E.created_by_id,event_date,duration,"
            ' Style 100 ends with the time, as in "2:05PM". RIGHT 7, LTRIM, a leading '0' and
            ' RIGHT 7 again pad it to "02:05PM", and the REPLACE calls make "02:05 PM". A
            ' two-digit hour such as "10:30AM" loses the extra '0' at the second RIGHT.
            ls_sql += " REPLACE(REPLACE(RIGHT('0'+LTRIM(RIGHT(CONVERT(varchar,E.start_datetime,100),7)),7),'AM',' AM'),'PM',' PM') as start_datetime_timeonly,"
            ls_sql += " REPLACE(REPLACE(RIGHT('0'+LTRIM(RIGHT(CONVERT(varchar,E.end_datetime,100),7)),7),'AM',' AM'),'PM',' PM') as end_datetime,"
            ls_sql += " E.clc_duration,E.name, UC.contactname AS clc_assigned_contact, uc.username AS clc_assigned_user,E.event_type_id,E.event_type,E.clc_eventstatus "
            ls_sql += " FROM [event] E LEFT JOIN ("
            ls_sql += " SELECT a.event_id,a.username,b.contactname FROM ("
            ls_sql += " (SELECT a.event_id, "
            ' COUNT ignores null user_id, so an event with no user attendees gets '[None]',
            ' exactly one gets that user's clc_user_name, and two or more get '[Multiple]'.
            ls_sql += " CASE COUNT(a.user_id) WHEN 0 THEN '[None]' WHEN 1  THEN MAX(clcun) ELSE '[Multiple]' END AS username"
            ls_sql += " FROM event_attendee a LEFT JOIN (SELECT event_id, MAX(clc_user_name) as clcun FROM event_attendee WHERE user_id IS NOT "
            ls_sql += " NULL GROUP BY event_id) b"
            ls_sql += " ON a.event_id = b.event_id"
            ls_sql += " GROUP BY a.event_id) a"
            ls_sql += " INNER JOIN "
            ls_sql += " (SELECT a.event_id,"
            ' Contact labels follow the same rule, but count contact_id and read the clc_user_name
            ' column from the attendee rows that carry a contact.
            ls_sql += " CASE COUNT(a.contact_id) WHEN 0 THEN '[None]' WHEN 1  THEN MAX(clcun) ELSE '[Multiple]' END AS contactname"
            ls_sql += " FROM event_attendee a LEFT JOIN (SELECT event_id, MAX(clc_user_name) as clcun FROM event_attendee WHERE contact_id IS "
            ls_sql += " NOT NULL GROUP BY event_id) b"
            ls_sql += " ON a.event_id = b.event_id"
            ls_sql += " GROUP BY a.event_id) b"
            ' Both aggregates group every attendee row of an event, so an event with any attendee
            ' appears in both sides of this inner join. Events with no attendees get null labels
            ' through the outer LEFT JOIN.
            ls_sql += " ON a.event_id = b.event_id)"
            ls_sql += " ) UC ON E.event_id=UC.event_id"
            ' EA is joined only so the user and contact filters can test individual attendees. The
            ' rows this join multiplies per attendee are collapsed by the DISTINCT at the top.
            ls_sql += " LEFT JOIN event_attendee EA ON E.event_id = EA.event_id "
            ls_sql += " LEFT JOIN project P ON E.project_id = P.project_id "
            ls_sql += " WHERE E.ol_client_id = '" & Session("gs_ol_client").ToString & "'"
            ls_sql += " AND E.project_id=" & "'" & ls_pid & "'"


            ' The date filter applies only when both bounds are filled; a single bound is ignored.
            If Not EventFilter_FromDate.Text = String.Empty Then
                If Not EventFilter_ToDate.Text = String.Empty Then
                    Dim starttdate As Date = AOCulture.gf_ConvertToSystemDate(EventFilter_FromDate.Text)
                    ' Dates are rebuilt as unpadded year/month/day text. DATEADD(D, 0, DATEDIFF(D,
                    ' 0, ...)) strips the time from event_date, so BETWEEN includes the whole end
                    ' day.
                    Dim ls_startdate As String = Year(starttdate) & "/" & Month(starttdate) & "/" & Day(starttdate)
                    Dim enddate As Date = AOCulture.gf_ConvertToSystemDate(EventFilter_ToDate.Text)
                    Dim ls_enddate As String = Year(enddate) & "/" & Month(enddate) & "/" & Day(enddate)
                    ls_sql += " AND DATEADD(D, 0, DATEDIFF(D, 0, E.event_date)) BETWEEN '" & ls_startdate & "' AND '" & ls_enddate & "'"
                End If
            End If

            ' DropDownList.Text returns the selected value, so the blank first item, whose value
            ' is String.Empty, adds no filter.
            If ddl_FilterAssignedUser.Text <> "" Then
                ls_sql += " AND EA.user_id = '" & ddl_FilterAssignedUser.SelectedItem.Value.Replace("'", "''") & "'" 'filter user by user_id
            End If

            If ddl_FilterAssignedContact.Text <> "" Then
                ls_sql += " and EA.contact_id = '" + ddl_FilterAssignedContact.SelectedItem.Value.Replace("'", "''") + "'"
            End If

            If dd_typefilter.Text <> "" Then
                'filter event-type by the event_type_id
                ls_sql += " AND E.event_type_id = '" & dd_typefilter.SelectedItem.Value.Replace("'", "''") & "'"
            End If
            If dd_Statusfilter.Text <> "" Then
                ' The status filter uses the item text, which equals its value because the status
                ' list binds the same column to both.
                ls_sql += " AND E.clc_eventstatus = '" + dd_Statusfilter.SelectedItem.Text.Replace("'", "''") + "'"
            End If

            'add sorting
            If Not Me.ViewState("sortBy") Is Nothing Then
                ' The sort clause is appended as stored, for example "E.start_datetime" or a
                ' column expression followed by ASC or DESC.
                ls_sql += " ORDER BY  " & Me.ViewState("sortBy") & ""
            End If
            grid_event.DataSource = gf_GetDataTable2(System.Web.HttpContext.Current.Session("cnGlobal"), ls_sql)
            grid_event.DataBind()

        Catch ex As Exception
            ' When the page index is beyond the data, for example after deleting the only row on
            ' the last page, DataBind throws HttpException. The grid steps back one page and binds
            ' once more; any other error is rethrown.
            If TypeOf ex Is HttpException AndAlso grid_event.CurrentPageIndex > 0 Then
                grid_event.CurrentPageIndex -= 1
                grid_event.DataBind()
            Else
                Throw
            End If
        End Try


    End Sub
    ''' <summary>
    ''' Lists the distinct contacts attending this project's events with ol_client_id 1. It is
    ''' refilled after an add or delete so the list follows the current attendees.
    ''' </summary>
    Private Sub Fill_dropdownFilterAssignedContacts()
        Try

            Dim ls_pid As String = Session("pid").ToString
            Dim ls_sql As String
            ls_sql = "SELECT DISTINCT C.contact_name, EA.contact_id FROM event_attendee EA INNER JOIN contact C" & _
            " ON EA.contact_id = C.contact_id INNER JOIN [event] E ON EA.event_id = E.event_id WHERE E.project_id = '" & ls_pid & "'" & _
            " AND E.ol_client_id = 1 AND EA.contact_id IS NOT NULL ORDER BY C.contact_name ASC;"

            Dim ldt As New Data.DataTable
            ldt = gf_GetDataTable2(System.Web.HttpContext.Current.Session("cnGlobal"), ls_sql)

            ddl_FilterAssignedContact.DataSource = ldt
            ddl_FilterAssignedContact.DataTextField = "contact_name"
            ddl_FilterAssignedContact.DataValueField = "contact_id"
            ddl_FilterAssignedContact.DataBind()
            ddl_FilterAssignedContact.Items.Insert(0, New ListItem(" ", String.Empty))

        Catch ex As Exception
            Throw
        End Try


    End Sub
    ''' <summary>
    ''' Lists the users attending this project's events, showing each user's linked contact name and
    ''' keeping user_id as the value. Errors are swallowed, leaving the list unfilled.
    ''' </summary>
    Private Sub Fill_dropdownFilterAssignedUsers()
        Try
            'show the user IDs in the Filter by Assigned User combobox
            'Fill dropdownlist for filtering by Assigned User
            Dim ls_pid As String = Session("pid").ToString
            Dim ls_sql As String

            ls_sql = "SELECT DISTINCT C.contact_name,U.user_id FROM event_attendee EA INNER JOIN [user_table] U ON EA.user_id = U.user_id " & _
                     "INNER JOIN contact C ON U.contact_id = C.contact_id " & _
                      "WHERE EA.event_id IN (SELECT E.event_id FROM [event] E WHERE E.project_id = '" & ls_pid & "' AND E.ol_client_id = 1)" & _
                      "ORDER BY C.contact_name ASC"

            Dim ldt As New Data.DataTable
            ldt = gf_GetDataTable2(System.Web.HttpContext.Current.Session("cnGlobal"), ls_sql)

            'show the user IDs in the Filter by Assigned User combobox
            ddl_FilterAssignedUser.DataSource = ldt
            ddl_FilterAssignedUser.DataTextField = "contact_name"
            ddl_FilterAssignedUser.DataValueField = "user_id"
            ddl_FilterAssignedUser.DataBind()
            ddl_FilterAssignedUser.Items.Insert(0, New ListItem(" ", String.Empty))

        Catch ex As Exception


        End Try

    End Sub
    ''' <summary>
    ''' Statuses are collected from all events, not only this project's, excluding null and
    ''' single-space values. Errors are swallowed.
    ''' </summary>
    Private Sub Fill_dropdownFilterStatus()
        Try

            'Fill dropdownlist for filtering by Event Status
            Dim ls_pid As String = Session("pid").ToString
            Dim ls_sql As String
            ls_sql = "SELECT DISTINCT clc_eventstatus  from event WHERE clc_eventstatus IS NOT null AND clc_eventstatus <>' ';"

            Dim ldt As New Data.DataTable
            ldt = gf_GetDataTable2(System.Web.HttpContext.Current.Session("cnGlobal"), ls_sql)

            dd_Statusfilter.DataSource = ldt
            dd_Statusfilter.DataTextField = "clc_eventstatus"
            dd_Statusfilter.DataValueField = "clc_eventstatus"
            dd_Statusfilter.DataBind()
            dd_Statusfilter.Items.Insert(0, New ListItem(" ", String.Empty))

        Catch ex As Exception


        End Try

    End Sub


    ''' <summary>
    ''' Checks permission first. Cell 2 holds the event id passed to DeleteEntry. Afterwards the
    ''' grid is rebound and the contact filter refilled, since the deleted event's attendees may
    ''' drop out; any failure shows a generic alert.
    ''' </summary>
    Private Sub grid_event_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles grid_event.DeleteCommand
        Try
            If Not fp_CanDeleteEvent(e.Item) Then
                Exit Sub
            End If
            Dim objevent As New clsEvents
            objevent.DeleteEntry(e.Item.Cells(2).Text)
            bindGrid()
            Fill_dropdownFilterAssignedContacts()
        Catch ex As Exception
            Alert.Show("An error occurred while deleting the event.")
        End Try
    End Sub

    ''' <summary>
    ''' Cell 12 is parsed as the owning user's Guid. DataGrid renders an empty value as
    ''' "&amp;nbsp;", and in that case luserid stays Guid.Empty and the row is treated as another
    ''' user's. Position 1 of the security value governs the user's own events and position 2
    ''' everyone else's.
    ''' </summary>
    Private Function fp_CanDeleteEvent(ByVal item As DataGridItem) As Boolean
        Dim luserid As Guid
        If item.Cells(12).Text <> "" And item.Cells(12).Text <> "&nbsp;" Then
            luserid = Guid.Parse(item.Cells(12).Text)
        End If
        If luserid.ToString = Session("gs_user_id").ToString Then
            Return Not (Session("CalenderSec")(1) = "0")
        End If
        Return Not (Session("CalenderSec")(2) = "0")
    End Function

    ''' <summary>
    ''' grid_event_ItemDataBound runs after this during a data bind and replaces these header
    ''' tooltips with "Sort by" text.
    ''' </summary>
    Private Sub grid_event_ItemCreated(ByVal sender As Object, ByVal e As DataGridItemEventArgs) Handles grid_event.ItemCreated

        If e.Item.ItemType = ListItemType.Header Then
            e.Item.Cells(1).ToolTip = "Date"
            e.Item.Cells(3).ToolTip = "Time"

        End If

    End Sub
    Private Sub grid_event_ItemDataBound(ByVal sender As Object, ByVal e As DataGridItemEventArgs) Handles grid_event.ItemDataBound
        '###########################################################
        '## When DataGrid items are created, sets column tooltips
        '## to the column header text, instead of using hard-coded
        '## values in the aspx page. 
        If e.Item.ItemType = ListItemType.Header Then
            Dim i As Integer
            Dim sToolTip As String
            For i = 0 To grid_event.Columns.Count - 1
                sToolTip = "Sort by " & grid_event.Columns(i).HeaderText
                e.Item.Cells(i).ToolTip = sToolTip
            Next i
        End If

        ' Make sure we aren't in header/footer rows
        If e.Item.ItemType <> ListItemType.Footer And e.Item.ItemType <> ListItemType.Header Then
            ' Cell 2 must hold the numeric event id, which is used in the edit link below; CInt
            ' throws if it does not.
            Dim lRow As Integer = CInt(e.Item.Cells(2).Text)
            Dim luserid As Guid

            ' Long cell texts are cut and marked with "..", with the full text kept as the
            ' tooltip. For example, a 20-character text in cell 6 shows its first 18 characters
            ' plus "..".
            If e.Item.Cells(6).Text.Length > 18 Then
                e.Item.Cells(6).ToolTip = e.Item.Cells(6).Text
                e.Item.Cells(6).Text = e.Item.Cells(6).Text.Substring(0, 18) + ".."
            End If
            If e.Item.Cells(7).Text.Length > 15 Then
                e.Item.Cells(7).ToolTip = e.Item.Cells(7).Text
                e.Item.Cells(7).Text = e.Item.Cells(7).Text.Substring(0, 15) + ".."
            End If
            If e.Item.Cells(8).Text.Length > 12 Then
                e.Item.Cells(8).ToolTip = e.Item.Cells(8).Text
                e.Item.Cells(8).Text = e.Item.Cells(8).Text.Substring(0, 12) + ".."
            End If

            If e.Item.Cells(12).Text <> "" And e.Item.Cells(12).Text <> "&nbsp;" Then
                luserid = Guid.Parse(e.Item.Cells(12).Text)
            End If

            ' In VB, And binds tighter than Or, so this reads (own event and position 1 is "0") or
            ' (other's event and position 2 is "0"), the same rule as fp_CanDeleteEvent, which the
            ' delete handler checks again on the server.
            If Session("CalenderSec")(1) = "0" And luserid.ToString = Session("gs_user_id").ToString Or _
                Session("CalenderSec")(2) = "0" And Not (luserid.ToString = Session("gs_user_id").ToString) Then
                CType(e.Item.FindControl("cmd_deleteEvent"), ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('Delete Events ','Calendar');return false;")
            Else
                CType(e.Item.FindControl("cmd_deleteEvent"), ImageButton).Attributes.Add("onclick", "javascript:return confirm('Are you sure you want to delete this link?');")
            End If
            ' Editing uses positions 5 and 6 the same way. When allowed, the click sends the
            ' parent window to the calendar detail view for this event id, and return false
            ' prevents a postback.
            If Session("CalenderSec")(5) = "0" And luserid.ToString = Session("gs_user_id").ToString Or _
             Session("CalenderSec")(6) = "0" And Not (luserid.ToString = Session("gs_user_id").ToString) Then
                CType(e.Item.FindControl("cmd_EditEvent"), ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('Edit Events ','Calender');return false;")
            Else
                CType(e.Item.FindControl("cmd_EditEvent"), ImageButton).Attributes.Add("onclick", "javascript: parent.window.location = '../Cal/CalendarDetailView.aspx?SelectedTab=EventDetails&Page=Calendar&pEventID=" & lRow & "'; return false;")
            End If
        End If
    End Sub

    Private Sub grid_event_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles grid_event.PageIndexChanged
        ' The new index must be set before bindGrid, which binds using CurrentPageIndex.
        grid_event.CurrentPageIndex = e.NewPageIndex
        bindGrid()
    End Sub


    ''' <summary>
    ''' The Basic flavor rejects the two types matched by name. The event is built from the form and
    ''' saved, its database id is looked up through the GUID assigned before saving, and then two
    ''' attendees are inserted: the chosen contact and the current user as team. An exception after
    ''' SaveRecord leaves the event saved with whatever attendees were already inserted.
    ''' </summary>
    Protected Sub bt_add_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles bt_add.Click
        Try
            If TimeLockRegLic.gs_ProdFlavorFullName.ToUpper = "BASIC" Then

                If ddlType.SelectedItem.Text.ToUpper = "SUBMITTAL" OrElse ddlType.SelectedItem.Text.ToUpper = "RFI" Then
                    Alert.Show("You cannot add \'Submittals\' and RFI\'s in the Basic version.")
                    Exit Sub
                End If
            End If

            Dim ls_pid As String = Session("pid").ToString
            Dim lobjEvents As New clsEvents
            Dim lobjEventAttendee As clsEvent_Attendees

            With lobjEvents
                .EventDate = AOCulture.gf_ConvertToSystemDate(txt_date_Entry.Text)
                .create_date = AOCulture.gf_ConvertToSystemDate(Date.Now)
                ' CDbl throws on a blank or non-numeric hours box, which ends in the catch alert.
                .EventHrs = CDbl(txt_hrs.Text)
                .name = txt_title.Text
                .Event_Title = txt_title.Text
                .Event_Type_ID = Guid.Parse(ddlType.SelectedItem.Value)
                .EventStartTime = txt_Start.Text

                ' The converted date and the start-time text are joined and converted implicitly
                ' to a Date. Adding the hours gives the end, so 09:00 AM plus 1.5 hours is 10:30
                ' AM. TimeValue keeps only the time of day.
                Dim dt As Date = AOCulture.gf_ConvertToSystemDate(txt_date_Entry.Text) & " " & txt_Start.Text

                Dim dblHour As Double = txt_hrs.Text
                Dim newdate As Date = dt.AddHours(dblHour)
                .EventEndTime = TimeValue(newdate)
                .created_by_id = Guid.Parse(Session("gs_user_id"))
                .EventType = ddlType.SelectedItem.Text
                .StartDate = AOCulture.gf_ConvertToSystemDate(txt_date_Entry.Text)
                .clc_contact_name = txtcontactname.Text
                .ProjectID = Guid.Parse(ls_pid)
                .ProjectNumber = Session("pnum").ToString
                .ProjectName = Session("pname").ToString
                .duration = CDbl(txt_hrs.Text)
                .userid = Guid.Parse(Session("gs_user_id"))
                .clc_assigned_user = txt_assignedto.Text
                .clc_assigned_contact = txtcontactname.Text

                'save eventstatus if submittal or pay app
                If ddlType.SelectedItem.Value = "00000001-0000-0000-0000-000000000000" Or ddlType.SelectedItem.Value = "00000002-0000-0000-0000-000000000000" Then
                    .clc_eventstatus = "Pending"
                End If

                .EventAllDay = False
                .ol_client_id = 1
                ' A fresh GUID is set before saving so the new row can be found again below.
                .GUIDevent_id = Guid.NewGuid
                .SaveRecord("", "")

                lobjEventAttendee = New clsEvent_Attendees
                Dim ls_select As String = ""
                ls_select = "select event_id from event where GUIDevent_id = '" + .GUIDevent_id.ToString + "';"
                ' Returns the database event_id of the row just saved, which both attendee records
                ' need.
                lobjEventAttendee.Event_id_Attendee = mdlData.gf_ExecuteQueryScalar(ls_select, System.Web.HttpContext.Current.Session("cnGlobal"))
                ' The contact id comes from the hidden field, which Page_Load fills with the
                ' project's default contact.
                lobjEventAttendee.contact_id_Attendee = Hiddencontactname.Value

                lobjEventAttendee.ol_client_id_Attendee = 1
                lobjEventAttendee.clc_user_name_Attendee = txtcontactname.Text

                lobjEventAttendee.Event_id_Attendee = lobjEventAttendee.Event_id_Attendee
                lobjEventAttendee.ol_client_id_Attendee = CInt(1)
                lobjEventAttendee.clc_user_name_Attendee = txtcontactname.Text
                lobjEventAttendee.Insert_AssignProjectContactstoAsAttendee("")

                'INSERT TEAM
                Dim objmeetingAttendee As clsEvent_Attendees = New clsEvent_Attendees()
                ' The team attendee reuses the event id looked up above and records the current
                ' user with the assigned-to name.
                objmeetingAttendee.Event_id_Attendee = lobjEventAttendee.Event_id_Attendee
                objmeetingAttendee.ol_client_id_Attendee = CInt(1)
                objmeetingAttendee.clc_user_name_Attendee = txt_assignedto.Text
                objmeetingAttendee.user_id_Attendee = Session("gs_user_id")
                objmeetingAttendee.Insert_AssignProjectContactstoAsAttendee("Team")


            End With

            ' After a successful add, the grid is rebound, the title and type are cleared, and the
            ' contact filter is refilled so a new attendee contact becomes selectable.
            bindGrid()
            clearCtrls()
            Fill_dropdownFilterAssignedContacts()
        Catch ex As Exception
            Alert.Show("The event could not be added. Please check the type, date, start time and hours.")
        End Try

    End Sub

    Private Sub clearCtrls()
        'clear fields
        txt_title.Text = ""
        ' Setting Text selects the item with value String.Empty, which is the blank first item.
        ' The date, start time and hours boxes keep their values.
        ddlType.Text = ""

    End Sub

    ''' <summary>
    ''' A single event_type query feeds both the add-form type list and the type filter. Each gets a
    ''' blank item at index 0 after binding, so nothing is preselected.
    ''' </summary>
    Private Sub Fill_dropdownListType()

        'fill dropdown with the event types instead of on the "calendar" table
        Try
            Dim ls_pid As String = Session("pid").ToString
            Dim ls_sql As String
            ls_sql = "SELECT * FROM event_type ORDER BY name"

            Dim ldt As New Data.DataTable
            ldt = gf_GetDataTable2(System.Web.HttpContext.Current.Session("cnGlobal"), ls_sql)


            ddlType.DataSource = ldt
            ddlType.DataTextField = "name"
            ddlType.DataValueField = "event_type_id"
            ddlType.DataBind()

            'fill type filter using event_type
            dd_typefilter.DataSource = ldt
            dd_typefilter.DataTextField = "name"
            dd_typefilter.DataValueField = "event_type_id"
            dd_typefilter.DataBind()
            dd_typefilter.Items.Insert(0, New ListItem(" ", String.Empty))

            ddlType.Items.Insert(0, New ListItem(" ", String.Empty))
        Catch ex As Exception
            Throw ex
        End Try

    End Sub
    ''' <summary>
    ''' On key up or focus, any text containing '[', such as a '[None]' label, is cleared before
    ''' GetItems looks up matches from the session table built in Page_Load.
    ''' </summary>
    Private Sub fp_AddAttributes()

        txtcontactname.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'ProjectEvent_ContactName_ajax',false)")
        txtcontactname.Attributes.Add("autocomplete", "off")
        txtcontactname.Attributes.Add("onfocus", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'ProjectEvent_ContactName_ajax',false);")

        ' The list link moves the parent window to the calendar event list, and return false stops
        ' the postback.
        lnkcmdlist.Attributes.Add("onclick", "javascript:parent.window.location = '../Cal/EventList.aspx?SelectedTab=EventList&Page=Calendar'; return false;")

    End Sub

    ''' <summary>
    ''' Runs on every request, so the date format and the client attributes are applied even after
    ''' postbacks.
    ''' </summary>
    Private Sub ProjectEvents_PreRender(sender As Object, e As System.EventArgs) Handles Me.PreRender
        AOCulture.gf_ApplyFormat(AOCulture.Format.AODate, txt_date_Entry)
        fp_AddAttributes()
    End Sub

    Protected Sub grid_event_SelectedIndexChanged(sender As Object, e As EventArgs) Handles grid_event.SelectedIndexChanged


    End Sub

    Private Sub grid_event_SortCommand(source As Object, e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles grid_event.SortCommand
        fp_Sort(e)
    End Sub

    ''' <summary>
    ''' First, the last sorted field in ViewState decides the direction: the same field flips
    ''' between ASC and DESC, and a new field starts at DESC. The loop then styles the headers and,
    ''' for the clicked column, may override sortBy from its current CSS class. The result is saved
    ''' per user and the grid rebound.
    ''' </summary>
    Private Sub fp_Sort(ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs)

        Dim ls_SortSettings As String
        Dim ls_key As String
        Dim ls_value As String

        If Me.ViewState("fs_LastSortField") = e.SortExpression.ToString Then
            If Me.ViewState("fs_LastSortOrder") = "ASC" Then
                Me.ViewState("sortBy") = e.SortExpression.ToString & " DESC"
                Me.ViewState("fs_LastSortOrder") = "DESC"
            Else
                Me.ViewState("sortBy") = e.SortExpression.ToString & " ASC"
                Me.ViewState("fs_LastSortOrder") = "ASC"
            End If
        Else
            Me.ViewState("sortBy") = e.SortExpression.ToString & " DESC"
            Me.ViewState("fs_LastSortField") = e.SortExpression.ToString
            Me.ViewState("fs_LastSortOrder") = "DESC"
        End If

        'Modify the display
        For col As Integer = 1 To grid_event.Columns.Count - 1
            ' Columns without a sort expression keep their current header style.
            If grid_event.Columns(col).SortExpression = "" Then
            ElseIf e.SortExpression = grid_event.Columns(col).SortExpression Then
                ' The header class cycles NoSort → DESC, ASC → DESC and DESC → ASC, and sortBy
                ' follows the new class.
                If grid_event.Columns(col).HeaderStyle.CssClass = "gridHeaderNoSort" Then
                    grid_event.Columns(col).HeaderStyle.CssClass = "gridHeaderSortDESC"
                    ls_SortSettings = col & "|" & "gridHeaderSortDESC"
                    Me.ViewState("sortBy") = e.SortExpression.ToString & " DESC"
                ElseIf grid_event.Columns(col).HeaderStyle.CssClass = "gridHeaderSortASC" Then
                    grid_event.Columns(col).HeaderStyle.CssClass = "gridHeaderSortDESC"
                    ls_SortSettings = col & "|" & "gridHeaderSortDESC"
                    Me.ViewState("sortBy") = e.SortExpression.ToString & " DESC"
                ElseIf grid_event.Columns(col).HeaderStyle.CssClass = "gridHeaderSortDESC" Then
                    grid_event.Columns(col).HeaderStyle.CssClass = "gridHeaderSortASC"
                    ls_SortSettings = col & "|" & "gridHeaderSortASC"
                    Me.ViewState("sortBy") = e.SortExpression.ToString & " ASC"
                Else
                    ' An unrecognised class is reset to NoSort, and sortBy keeps the direction
                    ' chosen above.
                    grid_event.Columns(col).HeaderStyle.CssClass = "gridHeaderNoSort"

                End If
            Else
                grid_event.Columns(col).HeaderStyle.CssClass = "gridHeaderNoSort"
            End If
        Next

        'Write to the sort setting
        ls_key = "ProjectEventSortOrder|" + Session("gs_user_Id").ToString
        ' The stored value is "column|class|sortBy", for example "3|gridHeaderSortASC|E.name ASC",
        ' which fp_getGridSortOrder splits on "|". If no column matched, the value begins with
        ' "|".
        ls_value = ls_SortSettings & "|" & Me.ViewState("sortBy")
        Call gf_WriteSettings("", ls_key, ls_value)

        bindGrid()

    End Sub
    Private Sub grid_event_UpdateCommand(source As System.Object, e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles grid_event.UpdateCommand

    End Sub


    ''' <summary>
    ''' Both date boxes share this handler. Because the filter needs both bounds, changing only one
    ''' still rebinds without a date filter.
    ''' </summary>
    Protected Sub EventFilter_ToDate_TextChanged(sender As Object, e As System.EventArgs) Handles EventFilter_ToDate.TextChanged, EventFilter_FromDate.TextChanged
        bindGrid()
    End Sub

    Protected Sub ddl_FilterAssignedUser_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddl_FilterAssignedUser.SelectedIndexChanged
        bindGrid()
    End Sub
    Protected Sub ddl_FilterAssignedContact_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddl_FilterAssignedContact.SelectedIndexChanged
        bindGrid()
    End Sub
    Protected Sub dd_typefilter_SelectedIndexChanged(sender As Object, e As EventArgs) Handles dd_typefilter.SelectedIndexChanged
        bindGrid()
    End Sub

    Protected Sub dd_Statusfilter_SelectedIndexChanged(sender As Object, e As EventArgs) Handles dd_Statusfilter.SelectedIndexChanged
        bindGrid()
    End Sub

    Protected Sub lnknew_Click(sender As Object, e As EventArgs) Handles lnknew.Click
        ' Creates a one-hour appointment for this project and sends the user to its detail page.
        fp_CreateNewEventForCalendar()

    End Sub

    ''' <summary>
    ''' The event date comes from the client date when known, but the start time is the server's
    ''' TimeOfDay, with the end one hour later. After saving, the database id is looked up through
    ''' the GUID and the current user is added as the team attendee.
    ''' </summary>
    Private Sub fp_CreateNewEventForCalendar()

        Dim ls_pid As String

        Dim lobjEvents As clsEvents
        Dim lobjEventAttendee As clsEvent_Attendees
        Try
            ls_pid = Session("pid").ToString
            lobjEvents = New clsEvents
            With lobjEvents
                .GUIDevent_id = Guid.NewGuid
                If Not Session("ClientDate") Is Nothing Then
                    .EventDate = AOCulture.gf_ConvertToSystemDate(Session("ClientDate"))
                Else
                    .EventDate = AOCulture.gf_ConvertToSystemDate(Date.Now)
                End If

                .create_date = Date.Now
                .Event_Title = txt_title.Text
                .Event_Type_ID = Guid.Parse("00000003-0000-0000-0000-000000000000") '00000003 = appointment
                .EventType = "Appointment"

                .StartDate = Date.Now
                .EventStartTime = TimeOfDay
                .EventEndTime = TimeOfDay.AddHours(1)
                .EventHrs = 1
                .EventAllDay = False
                .IsEventRepeating = False
                .clc_contact_name = Session("pname").ToString
                .clc_project_number = Session("pnum").ToString
                .ProjectID = Guid.Parse(ls_pid)
                .ProjectNumber = Session("pnum").ToString
                .ProjectName = Session("pname").ToString
                .duration = 1
                .userid = Guid.Parse(Session("gs_user_id"))
                .ol_client_id = 1
                .SaveRecord("", "")

                lobjEventAttendee = New clsEvent_Attendees
                Dim ls_sqlselect As String = ""
                ls_sqlselect = "SELECT event_id  FROM event where GUIDevent_id='" + lobjEvents.GUIDevent_id.ToString + "'"
                lobjEventAttendee.Event_id_Attendee = mdlData.gf_ExecuteQueryScalar(ls_sqlselect, System.Web.HttpContext.Current.Session("cnGlobal"))
                .ol_client_id = Session("gs_ol_client")
                lobjEventAttendee.user_id_Attendee = Session("gs_user_id")
                lobjEventAttendee.clc_user_name_Attendee = txt_assignedto.Text
                lobjEventAttendee.Insert_AssignProjectContactstoAsAttendee("Team")

                ' With addScriptTags set to True, the script runs once on load and moves the
                ' parent window to the new event's detail view.
                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "Event", "javascript:parent.window.location = '../Cal/CalendarDetailView.aspx?SelectedTab=EventDetails&Page=Calendar&pEventID=" & lobjEventAttendee.Event_id_Attendee.ToString & "'", True)

            End With

            ls_pid = Session("pid")
        Catch ex As Exception
            Alert.Show("The new event could not be created.")
        End Try
    End Sub
    ''' <summary>
    ''' On every render, the date entry box is reset to the client date, or to today, in the
    ''' application date format.
    ''' </summary>
    Private Sub bt_add_PreRender(sender As Object, e As EventArgs) Handles bt_add.PreRender

        If Not (Session("ClientDate") Is Nothing) Then
            txt_date_Entry.Text = AOCulture.ApplyFormat(Session("ClientDate").Date, AOCulture.Format.AODate)
        Else
            txt_date_Entry.Text = AOCulture.ApplyFormat(Date.Today, AOCulture.Format.AODate)
        End If

    End Sub

    ''' <summary>
    ''' Reads the value that fp_Sort saves under "ProjectEventSortOrder|" plus the user id. With
    ''' nothing saved, sortBy is E.start_datetime, which SQL orders ascending.
    ''' </summary>
    Private Sub fp_getGridSortOrder()

        Dim ls_SortSettings As String
        Dim li_ColIndex As Integer

        Try
            Dim ls_Key As String = ""
            Dim ls_Value As String = "ProjectEventSortOrder|" + Session("gs_user_Id")
            ls_SortSettings = gf_GetSettings(ls_Key, ls_Value, "", "String")
            If ls_SortSettings = "" Then
                Me.ViewState("sortBy") = "E.start_datetime"
            Else
                ' The sort clause is taken from field 2 before the column index is parsed. For a
                ' saved value that begins with "|", the sort is restored, CInt("") throws, and the
                ' header style is left unchanged.
                Me.ViewState("sortBy") = ls_SortSettings.Split("|")(2)
                li_ColIndex = CInt(ls_SortSettings.Split("|")(0))
                grid_event.Columns(li_ColIndex).HeaderStyle.CssClass = ls_SortSettings.Split("|")(1)
            End If

        Catch ex As Exception
        End Try

    End Sub


    Protected Sub ddlrowsno_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddlrowsno.SelectedIndexChanged
        ' bindGrid reads the new page size from ddlrowsno.
        bindGrid()
    End Sub
End Class
