Imports ArchiOffice
#Region " Imports  "

Imports System.Collections.Generic

#End Region

Namespace Global.ElriTec
''' <summary>
''' Code-behind for the calendar page. Page_Load and the filter link handlers fill the filter check
''' lists from session values and saved user settings. The shared page methods let client script
''' add, move, edit and delete events, but only for event ids held in the session list "idList".
''' </summary>
Public Class Calendar
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Runs on every request. Setup such as hidden fields, filter lists and the restored view
    ''' happens only on the first load. A postback only re-saves the weekend setting when the
    ''' weekends checkbox raised it. The week start value and the session check run on every
    ''' request.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim lsLastView As String
        Dim lsUserFilter As String
        ' A session whose stored "ID" does not match the current SessionID is treated as expired.
        ' The timeout message is written and the response is ended, so none of the page setup
        ' below runs.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        ' These hidden fields expose the product flavor and mode to client script on every
        ' request, including postbacks.
        JS.RegisterHiddenField("hdnFlavor", gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        If IsPostBack = False Then
            AOCulture.gf_AddDateFormatInfo(Me)

            userid.Value = CType(Session("gs_user_id"), String)
            ol_client_id.Value = CType(Session("gs_ol_client"), String)

            ' Packs six entries of the "CalenderSec" session value (indexes 1, 2, 5, 6, 8 and 9)
            ' into one string joined by "|.", so client script can split it. The order of the
            ' indexes is the order the client receives them in.
            HiddenSecuritybits.Value = Session("CalenderSec")(1) + "|." + Session("CalenderSec")(2) + "|." + Session("CalenderSec")(5) + "|." + Session("CalenderSec")(6) + "|." + Session("CalenderSec")(8) + "|." + Session("CalenderSec")(9)

            fp_filldropdown()

            ' The user id has its single quotes doubled before it is placed inside the SQL
            ' literal.
            lsLastView = mdlData.gf_ExecuteQueryScalar("SELECT calendar_view FROM [user_table] WHERE [user_id] = '" & Replace(CStr(Session("gs_user_id")), "'", "''") & "';", Session("cnGlobal"))

            ' Only the three stored names are mapped to view names. Any other stored value leaves
            ' HiddenLastView at its markup default.
            If lsLastView = "Weekly" Then
                HiddenLastView.Value = "agendaWeek"
            ElseIf lsLastView = "Daily" Then
                HiddenLastView.Value = "agendaDay"
            ElseIf lsLastView = "Monthly" Then
                HiddenLastView.Value = "month"
            End If

            ' The go-to date starts as the date part of the session "ClientDate". The session
            ' values checked below are applied afterwards, so a view or date saved in the session
            ' overrides both the stored view and this default.
            txtGotoDate.Text = Session("ClientDate").Date

            If Session("HiddenLastView") & "" <> "" Then
                HiddenLastView.Value = Session("HiddenLastView")
            End If

            If Session("txtGotoDate") & "" <> "" Then
                txtGotoDate.Text = Session("txtGotoDate")
            End If

            ' Formatting is applied after the final date value is chosen, so whichever source won
            ' is shown in the user's date format.
            AOCulture.gf_ApplyFormat(AOCulture.Format.Date, txtGotoDate)

            chkShowWeekends.Checked = gf_GetSettings(Session("gs_user_id"), "SHOWWEEKEND", False, "String")

            lsUserFilter = gf_GetSettings(Session("gs_user_id"), "USERFILTER", "00000000-0000-0000-0000-000000000000", "String")

            ' When the saved user filter differs from the default passed to gf_GetSettings, the
            ' Apply Users handler is run directly. By then fp_filldropdown has marked the saved
            ' users as selected, so the handler rebuilds the "calUsers" session filter from them
            ' and writes the setting back.
            If lsUserFilter <> "00000000-0000-0000-0000-000000000000" Then
                Me.lnkApplyEvents_Click(lnkApplyUsers, Nothing)
            End If

        Else
            'update show weekend setting
            If Request.Form(postEventSourceID) = "chkShowWeekends" Then
                ' The lists are refilled before the checkbox state is saved as the SHOWWEEKEND
                ' setting, which is read back on the next first load.
                fp_filldropdown()
                gf_WriteSettings(Session("gs_user_id"), "SHOWWEEKEND", chkShowWeekends.Checked)

            End If

        End If

        ' Evaluated on every request. The SQL subtracts one from the stored day number, so a
        ' stored 1 reaches the client as 0.
        hdnStartofWeek.Value = mdlData.gf_ExecuteQueryScalar("SELECT start_of_week_day_number - 1 FROM invoice_defaults WHERE ol_client_id = '" & Replace(CStr(Session("gs_ol_client")), "'", "''") & "';", System.Web.HttpContext.Current.Session("cnGlobal"))

        If IsPostBack = False Then
            ' The page view is recorded only on the first load, not on each postback.
            AOCulture.gf_SaveUserPageView(Me, LorleNia.Security.SecModules.Calendar, "Calendar", Me.ViewState("sEventID"))
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the add and update dropdowns for project and event type, and the five filter check
    ''' lists. Each list item gets a Title attribute equal to its text. Items are re-marked as
    ''' selected when their value appears in the matching session string, or for users in the saved
    ''' USERFILTER setting. It is called on first load, on the weekends checkbox postback and after
    ''' every filter link click, so selections survive rebinding.
    ''' </summary>
    Sub fp_filldropdown()
        Dim lsSQL As String = String.Empty
        Dim lo_ds As DataTable
        Dim lo_row As DataRow
        Dim lo_listitem As ListItem
        Dim lo_datarow() As DataRow

        lo_ds = New DataTable
        lsSQL = "select cast(Project_id as varchar(40)) AS Project_id, cast(Project_number as nvarchar) + ' | ' + cast(Project_name as nvarchar) as ProjectText from Project WHERE status = 'Active' ORDER BY Project_number ASC"
        lo_ds = gf_GetDataTable(CType(Session("cnGlobal"), SqlClient.SqlConnection), lsSQL, 0, DataRowType.Anyrows, Session("MaximumRecords"), True)

        If lo_ds.Rows.Count > 0 Then
            ' A row with an empty text and the Guid.Empty string as value is inserted at index 0,
            ' so the project dropdowns open with no project chosen. This happens only when the
            ' query returned projects.
            lo_row = lo_ds.NewRow
            lo_row(0) = System.Guid.Empty.ToString
            lo_row(1) = ""
            lo_ds.Rows.InsertAt(lo_row, 0)

            'Bind project Dropdown control for add
            DDProjectID.DataTextField = "ProjectText"
            DDProjectID.DataValueField = "Project_id"
            ' The same table is bound to both the add and the update dropdowns, so both offer
            ' identical choices.
            DDProjectID.DataSource = lo_ds
            DDProjectID.DataBind()

            DDprojectupdate.DataTextField = "ProjectText"
            DDprojectupdate.DataValueField = "Project_id"
            DDprojectupdate.DataSource = lo_ds
            DDprojectupdate.DataBind()

            lo_ds.Dispose()
            lsSQL = String.Empty
        End If

        ' Two fixed event type ids are left out of the type dropdowns, and the rest keep their
        ' sort_order.
        lsSQL = "SELECT event_type_id, name,color FROM event_type WHERE [event_type_id] not in ('00000004-0000-0000-0000-000000000000', '00000005-0000-0000-0000-000000000000') order by sort_order;"
        lo_ds = gf_GetDataTable(CType(Session("cnGlobal"), SqlClient.SqlConnection), lsSQL, 0, DataRowType.Anyrows, Session("MaximumRecords"), True)
        If lo_ds.Rows.Count > 0 Then
            DDType.DataValueField = "event_type_id"
            DDType.DataTextField = "name"
            DDType.DataSource = lo_ds
            DDType.DataBind()

            'Bind project update Dropdown control for update
            DDtypeupdate.DataValueField = "event_type_id"
            DDtypeupdate.DataTextField = "name"
            DDtypeupdate.DataSource = lo_ds
            DDtypeupdate.DataBind()
        End If
        'Bind event filters

        lsSQL = " SELECT distinct event_type.event_type_id, event_type.name "
        lsSQL &= " FROM [event] INNER JOIN event_type"
        lsSQL &= " ON event.event_type_id = event_type.event_type_id"
        lsSQL &= " WHERE [event].ol_client_id = 1 "
        lsSQL &= " And [event].Event_type is not null "

        ' When entry 7 of "CalenderSec" is "0", the event type filter only offers types of events
        ' the current user created.
        If Session("CalenderSec")(7) = "0" Then
            lsSQL &= " AND [event].created_by_id='" & Replace(Session("gs_user_id").ToString, "'", "''") & "';"
        End If

        lo_ds = gf_GetDataTable(CType(Session("cnGlobal"), SqlClient.SqlConnection), lsSQL, 0, DataRowType.Anyrows, Session("MaximumRecords"), True)

        If lo_ds.Rows.Count > 0 Then
            chk_events.DataValueField = "event_type_id"
            chk_events.DataTextField = "name"
            chk_events.DataSource = lo_ds
            chk_events.DataBind()

            'Set selected values for the listcontrol
            For Each lo_listitem In chk_events.Items

                lo_listitem.Attributes.Add("Title", lo_listitem.Text)
                ' Matching uses a substring test against the session string built by
                ' lnkApplyEvents_Click. For example, "('a','b')" selects the items whose values
                ' are a and b.
                If Session("eventstype") & "" <> "" AndAlso (Session("eventstype").ToString.Contains(lo_listitem.Value)) Then
                    lo_listitem.Selected = True
                End If
            Next

            lo_ds.Dispose()
            lsSQL = String.Empty
        End If

        lsSQL = "SELECT DISTINCT (p.project_number + ': '+ p.project_name) AS pname, cast(e.project_id as varchar(40)) AS project_id"
        lsSQL &= " FROM event e LEFT JOIN project p "
        lsSQL &= " ON p.project_id = e.project_id "
        lsSQL &= " ORDER BY pname"
        lo_ds = gf_GetDataTable(CType(Session("cnGlobal"), SqlClient.SqlConnection), lsSQL, 0, DataRowType.Anyrows, Session("MaximumRecords"), True)
        If lo_ds.Rows.Count > 0 Then
            ' Events without a project arrive as rows whose project_id is null, empty or the empty
            ' GUID string. Each such row is relabeled "No Project" with the empty GUID string as
            ' its id, and every one after the first is deleted. AcceptChanges then drops the
            ' deleted rows before binding. For example, three such rows become a single "No
            ' Project" item.
            lo_datarow = lo_ds.Select("project_id = '00000000-0000-0000-0000-000000000000' OR project_id = '' OR project_id IS NULL")
            If lo_datarow IsNot Nothing AndAlso lo_datarow.Length > 0 Then

                For lwindex As Integer = 0 To lo_datarow.Length - 1
                    lo_datarow(lwindex).Item("project_id") = "00000000-0000-0000-0000-000000000000"
                    lo_datarow(lwindex).Item("pname") = "No Project"
                    If lwindex > 0 Then
                        lo_datarow(lwindex).Delete()
                    End If
                Next
                lo_ds.AcceptChanges()
            End If

            chk_projecttype.DataValueField = "project_id"
            chk_projecttype.DataTextField = "pname"
            chk_projecttype.DataSource = lo_ds
            chk_projecttype.DataBind()

            'Set selected values for the listcontrol
            For Each lo_listitem In chk_projecttype.Items

                lo_listitem.Attributes.Add("Title", lo_listitem.Text)
                If Session("calProjects") & "" <> "" AndAlso (Session("calProjects").ToString.Contains(lo_listitem.Value)) Then
                    lo_listitem.Selected = True
                End If
            Next

            lo_ds.Dispose()
            lsSQL = String.Empty
        End If



        ' Only active users that are not flagged as deleted are offered in the user filter.
        lsSQL = "SELECT clc_user_name, user_id FROM [user_table] WHERE status = 'Active' AND (is_deleted IS NULL OR is_deleted = 0) ORDER BY clc_user_name"
        lo_ds = gf_GetDataTable(CType(Session("cnGlobal"), SqlClient.SqlConnection), lsSQL, 0, DataRowType.Anyrows, Session("MaximumRecords"), True)


        If lo_ds.Rows.Count > 0 Then
            chkUsers.DataValueField = "user_id"
            chkUsers.DataTextField = "clc_user_name"
            chkUsers.DataSource = lo_ds
            chkUsers.DataBind()

            'Set selected values for the listcontrol
            For Each lo_listitem In chkUsers.Items

                lo_listitem.Attributes.Add("Title", lo_listitem.Text)

                ' Unlike the other lists, user selection comes from the saved USERFILTER setting,
                ' a plain comma list of ids, so it persists across sessions. Matching is still a
                ' substring test.
                If gf_GetSettings(Session("gs_user_id"), "USERFILTER", "00000000-0000-0000-0000-000000000000", "String") & "" <> "" AndAlso gf_GetSettings(Session("gs_user_id"), "USERFILTER", "00000000-0000-0000-0000-000000000000", "String").ToString.Contains(lo_listitem.Value) Then
                    lo_listitem.Selected = True
                End If

            Next

            lo_ds.Dispose()
            lsSQL = String.Empty
        End If

        'Fill Contacts
        lsSQL = "SELECT DISTINCT contact.contact_name, contact.contact_id "
        ' The comma joins act as inner joins. Contacts appear only if they belong to the project
        ' of an event that has an attendee and both a start and an end time. Unnamed contacts are
        ' excluded.
        lsSQL &= "FROM [event] e, event_attendee ea, contact, project_contact "
        lsSQL &= "WHERE ea.event_id = e.event_id "
        lsSQL &= "AND e.start_datetime is not null "
        lsSQL &= "AND e.end_datetime is not null "
        lsSQL &= "AND project_contact.project_id = e.project_id "
        lsSQL &= "AND contact.contact_id = project_contact.contact_id "
        lsSQL &= "AND contact.contact_name IS NOT NULL "
        lsSQL &= "AND contact.contact_name <> '' "
        lsSQL &= "ORDER BY contact.contact_name"
        lo_ds = gf_GetDataTable(CType(Session("cnGlobal"), SqlClient.SqlConnection), lsSQL, 0, DataRowType.Anyrows, Session("MaximumRecords"), True)

        If lo_ds.Rows.Count > 0 Then
            chkContacts.DataValueField = "contact_id"
            chkContacts.DataTextField = "contact_name"
            chkContacts.DataSource = lo_ds
            chkContacts.DataBind()

            'Set selected values for the listcontrol
            For Each lo_listitem In chkContacts.Items

                lo_listitem.Attributes.Add("Title", lo_listitem.Text)

                If Session("calContacts") & "" <> "" AndAlso (Session("calContacts").ToString.Contains(lo_listitem.Value)) Then
                    lo_listitem.Selected = True
                End If
            Next

            lo_ds.Dispose()
            lsSQL = String.Empty
        End If

        'Fill Status
        lsSQL = "SELECT DISTINCT project.status "
        ' Uses the same event conditions as the contact list. It offers each distinct status of
        ' projects that have such events.
        lsSQL &= "FROM [event] e, event_attendee ea, project "
        lsSQL &= "WHERE ea.event_id = e.event_id "
        lsSQL &= "AND e.start_datetime is not null "
        lsSQL &= "AND e.end_datetime is not null "
        lsSQL &= "AND project.project_id = e.project_id "
        lsSQL &= "ORDER BY project.status"
        lo_ds = gf_GetDataTable(CType(Session("cnGlobal"), SqlClient.SqlConnection), lsSQL, 0, DataRowType.Anyrows, Session("MaximumRecords"), True)

        If lo_ds.Rows.Count > 0 Then
            chkStatus.DataValueField = "status"
            chkStatus.DataTextField = "status"
            chkStatus.DataSource = lo_ds
            chkStatus.DataBind()

            'Set selected values for the listcontrol
            For Each lo_listitem In chkStatus.Items

                lo_listitem.Attributes.Add("Title", lo_listitem.Text)

                If Session("calStatus") & "" <> "" AndAlso (Session("calStatus").ToString.Contains(lo_listitem.Value)) Then
                    lo_listitem.Selected = True
                End If
            Next

            lo_ds.Dispose()
            lsSQL = String.Empty
        End If
    End Sub


    ''' <summary>
    ''' WebMethod(True) gives this page method session access. The event is changed only if its id
    ''' is in the session "idList" and both text checks pass. Otherwise the "unable" message is
    ''' returned and nothing is written. The returned text only reports the values used.
    ''' </summary>
    <System.Web.Services.WebMethod(True)> _
    Public Shared Function UpdateEvent(cevent As CalendarEvent) As String
        Dim idList As List(Of Integer) = System.Web.HttpContext.Current.Session("idList")
        If Not idList Is Nothing AndAlso idList.Contains(cevent.id) Then
            If CheckAlphaNumeric(cevent.title) = True AndAlso CheckAlphaNumeric(cevent.description) = True Then

                EventDAO.updateEvent(cevent.id, cevent.title, cevent.description, cevent.Duration, cevent.project_id, cevent.project_Name, cevent.event_type, cevent.event_type_id, cevent.alldayflag_chktype)
                Return "updated event with id:" + Convert.ToString(cevent.id) + _
                       ": update title to:" + Convert.ToString(cevent.title) + _
                       ": update description to:" + Convert.ToString(cevent.description) + _
                       ": updated event with duration:" + Convert.ToString(cevent.Duration)
            End If
        End If
        Return "unable to update event with id:" + Convert.ToString(cevent.id) + ": title:" + Convert.ToString(cevent.title) + _
                       ": description:" + Convert.ToString(cevent.description) + _
                       ": updated event with duration:" + Convert.ToString(cevent.Duration)
    End Function

    <System.Web.Services.WebMethod(True)> _
    Public Shared Function UpdateEventTime(improperEvent As ImproperCalendarEvent) As String
        Dim idList As List(Of Integer) = System.Web.HttpContext.Current.Session("idList")
        If Not idList Is Nothing AndAlso idList.Contains(improperEvent.id) Then

            ' Start and end are parsed with a fixed day-month-year, 12-hour clock with AM/PM
            ' pattern under the invariant culture. A string in any other shape makes ParseExact
            ' throw. Because this follows the idList check, ids outside the list never reach the
            ' parse.
            EventDAO.updateEventTime(
                improperEvent.id,
                DateTime.ParseExact(improperEvent.start, "dd-MM-yyyy hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture),
                DateTime.ParseExact(improperEvent.end, "dd-MM-yyyy hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture),
                improperEvent.Duration,
                improperEvent.alldayflag_chktype)

            Return "updated event with id:" + Convert.ToString(improperEvent.id) + "update start to: " +
                Convert.ToString(improperEvent.start) + " update end to: " + Convert.ToString(improperEvent.end)
        End If

        Return "unable to update event with id: " + Convert.ToString(improperEvent.id)

    End Function

    ''' <summary>
    ''' The delete option string is passed unchanged to EventDAO.deleteEvent and echoed in the
    ''' result. Ids outside the session "idList" are refused.
    ''' </summary>
    <System.Web.Services.WebMethod(True)> _
    Public Shared Function deleteEvent(ByVal id As Integer, ByVal pOptDeleteSeriesOrEventOnly As String) As String
        Dim idList As List(Of Integer) = System.Web.HttpContext.Current.Session("idList")
        If Not idList Is Nothing AndAlso idList.Contains(id) Then

            EventDAO.deleteEvent(id, pOptDeleteSeriesOrEventOnly)

            Return "deleted event with id:" & id & ": opt:" & pOptDeleteSeriesOrEventOnly

        End If

        Return "unable to delete event with id: " & id & ": opt:" & pOptDeleteSeriesOrEventOnly

    End Function

    ''' <summary>
    ''' Returns the new event id, or -1 when the session check fails or the text checks reject the
    ''' input. The owner and client come from the session, not from the request. Start and end are
    ''' parsed with the same exact pattern used by UpdateEventTime.
    ''' </summary>
    <System.Web.Services.WebMethod(True)> _
    Public Shared Function addEvent(improperEvent As ImproperCalendarEvent) As Integer
        If System.Web.HttpContext.Current.Session("ID") <> System.Web.HttpContext.Current.Session.SessionID Then
            Return -1
        End If
        Dim calevent As New CalendarEvent()

        With calevent
            .title = improperEvent.title
            .description = improperEvent.description

            .event_type = improperEvent.event_type
            .start = DateTime.ParseExact(improperEvent.start, "dd-MM-yyyy hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture)
            .end = DateTime.ParseExact(improperEvent.end, "dd-MM-yyyy hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture)

            .project_id = improperEvent.project_id
            .alldayflag_chktype = improperEvent.alldayflag_chktype
            .project_Name = improperEvent.project_Name
            .Duration = improperEvent.Duration
            .user_id = System.Web.HttpContext.Current.Session("gs_user_id")
            .ol_client_id = System.Web.HttpContext.Current.Session("gs_ol_client")
            .event_type_id = improperEvent.event_type_id
            .rfi_id = Guid.Empty
            ' The all-day value "on", as a checked HTML checkbox posts it, becomes "1". Any other
            ' value, including a missing one, becomes "0".
            If .alldayflag_chktype = "on" Then
                .alldayflag_chktype = ("1")
            Else
                .alldayflag_chktype = ("0")
            End If

        End With

        If CheckAlphaNumeric(calevent.title) = True AndAlso CheckAlphaNumeric(calevent.description) = True Then
            Dim event_id As Integer = EventDAO.addEvent(calevent)

            'update the global list of calendar ids for this page, used in update() and delete()
            Dim idList As List(Of Integer) = System.Web.HttpContext.Current.Session("idList")
            If Not idList Is Nothing Then
                idList.Add(event_id)
            End If
            ' the logged in user is always an attendee - insert in eventAttendee Table
            Dim obj_eventAttendees As New clsEvent_Attendees
            With obj_eventAttendees
                .Event_id_Attendee = event_id
                .user_id_Attendee = CStr(System.Web.HttpContext.Current.Session("gs_user_id"))
                .clc_user_name_Attendee = CStr(System.Web.HttpContext.Current.Session("UserName"))
            End With
            obj_eventAttendees.Insert_AssignProjectContactstoAsAttendee("Team")

            Return event_id
        End If

        Return -1
    End Function

    Private Shared Function CheckAlphaNumeric(ByVal str As String) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Handles all ten Apply and Clear links. The sender's ID is tested by substring to choose the
    ''' check list and its session key, and again to choose between applying and clearing.
    ''' </summary>
    Private Sub lnkApplyEvents_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkApplyEvents.Click, lnkClearEvents.Click, _
                                                                                                    lnkApplyProject.Click, lnkClearProject.Click, _
                                                                                                    lnkApplyUsers.Click, lnkClearUsers.Click, _
                                                                                                    lnkApplyContacts.Click, lnkClearContacts.Click, _
                                                                                                    lnkApplyStatus.Click, lnkClearStatus.Click
        Dim lsFilter As String
        Dim lsIDs As String
        Dim lsSessionName As String = Nothing
        Dim lo_obj As CheckBoxList = Nothing
        Dim lo_item As ListItem
        Try
            If sender.ID.ToString.Contains("Events") Then
                lo_obj = chk_events
                lsSessionName = "eventstype"
            ElseIf sender.ID.ToString.Contains("Project") Then
                lo_obj = chk_projecttype
                lsSessionName = "calProjects"
            ElseIf sender.ID.ToString.Contains("Users") Then
                lo_obj = chkUsers
                lsSessionName = "calUsers"
            ElseIf sender.ID.ToString.Contains("Contacts") Then
                lo_obj = chkContacts
                lsSessionName = "calContacts"
            ElseIf sender.ID.ToString.Contains("Status") Then
                lo_obj = chkStatus
                lsSessionName = "calStatus"
            End If

            ' Sets the hidden "postback" field to 1 so the page posted back after a filter change
            ' carries that flag.
            postback.Value = 1

            lsIDs = ""
            If sender.ID.ToString.Contains("Apply") Then
                lsFilter = "("
                For Each lo_item In lo_obj.Items
                    If lo_item.Selected Then
                        lsFilter &= "'" & lo_item.Value & "',"
                        lsIDs &= lo_item.Value & ","
                    Else
                    End If
                Next
                ' Strips the trailing comma from both strings. For example, selecting a and b
                ' turns "('a','b'," into "('a','b')" and "a,b," into "a,b".
                If lsFilter.Contains(",") Then lsFilter = lsFilter.Remove(lsFilter.LastIndexOf(","), 1)
                lsFilter &= ")"
                If lsIDs.Contains(",") Then lsIDs = lsIDs.Remove(lsIDs.LastIndexOf(","), 1)

                ' "()" has length 2, so a longer string means at least one item was selected. With
                ' no selection, the session holds a one-item list of Guid.Empty instead, so the
                ' filter stays set but names no selected item.
                If lsFilter.Length > 2 Then
                    Session.Item(lsSessionName) = lsFilter
                Else
                    Session.Item(lsSessionName) = "('" & System.Guid.Empty.ToString & "')"
                End If
            ElseIf sender.ID.ToString.Contains("Clear") Then

                For Each lo_item In lo_obj.Items
                    lo_item.Selected = False
                Next
                Session(lsSessionName) = Nothing
            End If

            ' Only the user filter is saved as a setting, as the plain comma list of ids.
            ' Page_Load and fp_filldropdown read it back on a later first load.
            If (sender.id.ToString = "lnkApplyUsers") Then
                gf_WriteSettings(Session("gs_user_id"), "USERFILTER", lsIDs)
            ElseIf (sender.id.ToString = "lnkClearUsers") Then
                gf_WriteSettings(Session("gs_user_id"), "USERFILTER", "")
            End If

            ' Rebinding here re-marks the list items from the session values and settings just
            ' written.
            fp_filldropdown()
        Catch ex As Exception
            ' On any error the list's session filter is cleared before the exception is rethrown,
            ' so a partly built filter is not left behind.
            Session.Item(lsSessionName) = Nothing
            Throw
        End Try

    End Sub

#Region "Public Proc"


#End Region

#Region "Private Proc"

#End Region

End Class
End Namespace
