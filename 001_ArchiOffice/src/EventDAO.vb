Imports System.Data.SqlClient
Imports System.Web

''' <summary>
''' Reads and writes event rows for the current web session. getEvents, updateEvent, updateEventTime
''' and addEvent each build their own SqlConnection from a new Connection object. deleteEvent and
''' the per-event attendee lookup go through the gf_ExecuteQuery helpers with clsEvents.Connection
''' instead.
''' </summary>
Public Class EventDAO
    ''' <summary>
    ''' Returns the events whose start falls on or after start's date and whose end day is on or
    ''' before end's date. The query is narrowed by session values; each of those that is present
    ''' adds an AND clause.
    ''' </summary>
    Public Function getEvents(ByVal start As Date, ByVal [end] As Date) As List(Of CalendarEvent)
        Dim list As New List(Of CalendarEvent)()
        Dim sConn As New SqlConnection((New Connection).ConnectionString)
        Dim mstrsql As String = String.Empty
        Dim sqlCmd As SqlCommand = New SqlCommand()
        ' Every column is wrapped in MAX so the GROUP BY e.event_id at the end can collapse joined
        ' rows. Uniqueidentifier columns are cast to VARCHAR(40) first because SQL Server's MAX
        ' does not accept that type.
        mstrsql = "SELECT MAX(e.event_id) AS event_id, MAX(e.event_type) AS event_type, MAX(CAST(e.event_type_id AS VARCHAR(40))) AS event_type_id, "
        mstrsql = mstrsql & " MAX(e.description) AS description, MAX(e.name) AS name, MAX(e.start_dateTime) AS start_dateTime,"
        mstrsql = mstrsql & " MAX(e.end_dateTime) AS end_dateTime, MAX(e.duration) AS duration, MAX(CAST(e.project_id AS VARCHAR(40))) AS project_id, "
        mstrsql = mstrsql & " MAX(e.flag_repeating_event) AS flag_repeating_event, MAX(CAST(e.user_ids AS VARCHAR(40))) AS user_ids, "
        mstrsql = mstrsql & " MAX(CAST(e.created_by_id AS VARCHAR(40))) AS created_by_id, MAX(e.flag_all_day_event) AS flag_all_day_event"
        mstrsql = mstrsql & " ,MAX(project_name) AS project_name, MAX(project_number) AS project_number"
        mstrsql = mstrsql & " FROM event e"
        ' The project subquery yields one row per project contact, and event_attendee yields one
        ' row per attendee. An event with 2 contacts and 3 attendees therefore arrives as 6 rows
        ' before grouping.
        mstrsql = mstrsql & " LEFT JOIN (SELECT project.project_id, project.project_name, project.project_number, project.status, project_contact.contact_id "
        mstrsql = mstrsql & " FROM project INNER JOIN project_contact ON project.project_id = project_contact.project_id) p ON e.project_id = p.project_id"
        mstrsql = mstrsql & " LEFT JOIN event_attendee ON e.event_id = event_attendee.event_id"
        ' Style 110 converts end_datetime to mm-dd-yyyy text and back, which drops the time of
        ' day. An event ending at 15:30 on the last day therefore compares as midnight and equals
        ' @end, so it is included.
        mstrsql = mstrsql & " WHERE E.ol_client_id = @ol_client" & " AND start_dateTime >= @start AND CONVERT(DATETIME, CONVERT(VARCHAR(10), end_datetime, 110)) <=  @end "
        sqlCmd.Parameters.AddWithValue("@ol_client", System.Web.HttpContext.Current.Session("gs_ol_client").ToString())

        ' When the eighth element of the CalenderSec session value is "0", only events created by
        ' the current session user are returned.
        If System.Web.HttpContext.Current.Session("CalenderSec")(7) = "0" Then
            mstrsql = mstrsql & " AND e.created_by_id=@created_by_id"
            sqlCmd.Parameters.AddWithValue("@created_by_id", System.Web.HttpContext.Current.Session("gs_user_id").ToString())
        End If
        ' The eventstype session value is spliced into the SQL as text, so it must already be a
        ' parenthesised list usable after IN. Events tied to a submittal or an RFI are kept only
        ' when that list contains the matching fixed id tested below.
        If Not System.Web.HttpContext.Current.Session("eventstype") Is Nothing Then
            If Not System.Web.HttpContext.Current.Session("eventstype").ToString().Contains("00000004-0000-0000-0000-000000000000") Then

                mstrsql = mstrsql & "  AND  (E.submittal_id IS NULL OR E.submittal_id = '00000000-0000-0000-0000-000000000000') "
            End If
            If Not System.Web.HttpContext.Current.Session("eventstype").ToString().Contains("00000005-0000-0000-0000-000000000000") Then
                mstrsql = mstrsql & "  AND (E.rfi_id IS NULL OR E.rfi_id = '00000000-0000-0000-0000-000000000000') "
            End If
            mstrsql += " AND e.event_type_id IN " & System.Web.HttpContext.Current.Session("eventstype")
        Else
            ' With no event-type list, every type is allowed, but events tied to a submittal or an
            ' RFI are always excluded.
            mstrsql = mstrsql & " AND  (E.submittal_id IS NULL OR E.submittal_id = '00000000-0000-0000-0000-000000000000') AND (E.rfi_id IS NULL OR E.rfi_id = '00000000-0000-0000-0000-000000000000')  "
        End If

        ' Also spliced in as a ready-made list. If the list contains the empty Guid, events with
        ' no project are added. For example, a list with one real id plus the empty Guid gives
        ' "AND (e.project_id IN (...) OR e.project_id IS NULL )".
        If Not System.Web.HttpContext.Current.Session("calProjects") Is Nothing Then
            mstrsql += "  AND (e.project_id IN " & System.Web.HttpContext.Current.Session("calProjects")
            If System.Web.HttpContext.Current.Session("calProjects").ToString().Contains(Guid.Empty.ToString) Then
                mstrsql = mstrsql & "  OR e.project_id IS NULL"
            End If
            mstrsql = mstrsql & " )"
        End If
        ' The user, contact and status filters test columns of the joined rows, so an event passes
        ' if any one of its attendee or contact rows matches.
        If Not System.Web.HttpContext.Current.Session("calUsers") Is Nothing Then
            mstrsql += "  AND event_attendee.user_id IN " & System.Web.HttpContext.Current.Session("calUsers")
        End If
        If Not System.Web.HttpContext.Current.Session("calContacts") Is Nothing Then
            mstrsql += "  AND p.contact_id IN " & System.Web.HttpContext.Current.Session("calContacts")
        End If
        If Not System.Web.HttpContext.Current.Session("calStatus") Is Nothing Then
            mstrsql += "  AND p.status IN " & System.Web.HttpContext.Current.Session("calStatus")
        End If
        ' Grouping brings the result back to one row per event after the joins have multiplied it.
        mstrsql = mstrsql & " GROUP BY e.event_id"
        sqlCmd.CommandText = mstrsql
        sqlCmd.Connection = sConn
        ' Only the date parts are sent, so times passed in by the caller have no effect on the
        ' range.
        sqlCmd.Parameters.AddWithValue("@start", start.Date)
        sqlCmd.Parameters.AddWithValue("@end", [end].Date)
        Using sConn
            If sConn.State = ConnectionState.Closed Then
                sConn.Open()
            End If

            Dim dataReader As SqlDataReader = sqlCmd.ExecuteReader()
            While dataReader.Read()
                Dim e As New CalendarEvent()
                ' Appending "" turns a DBNull column into an empty string, so text fields are
                ' never null on the returned objects.
                e.id = CInt(dataReader("event_id"))
                e.title = dataReader("name") & ""
                e.description = dataReader("description") & ""
                ' An unparseable or null date leaves start or end as Nothing, which is DateTime's
                ' default value.
                e.start = If(IsDate(dataReader("start_dateTime") & ""), CDate(dataReader("start_dateTime")), Nothing)
                e.end = If(IsDate(dataReader("end_dateTime") & ""), CDate(dataReader("end_dateTime")), Nothing)
                e.Duration = CDbl(IIf(IsNumeric(dataReader("duration") & ""), dataReader("duration"), 0))
                e.project_id = Convert.ToString(dataReader("project_id") & "")
                ' An event with no project is reported with the empty Guid as its project id,
                ' which matches the id calProjects uses to select project-less events.
                If e.project_id.Trim = "" Then
                    e.project_id = System.Guid.Empty.ToString()
                End If
                e.project_Name = dataReader("project_name") & ""
                e.user_id = dataReader("user_ids") & ""
                e.created_by_id = dataReader("created_by_id") & ""
                e.project_No = dataReader("project_number") & ""
                ' A null event_type leaves the property at whatever CalendarEvent initialises it
                ' to.
                If Not dataReader("event_type") Is System.DBNull.Value Then
                    e.event_type = CStr(dataReader("event_type"))
                End If
                e.event_type_id = Convert.ToString(dataReader("event_type_id") & "")
                e.alldayflag_chktype = dataReader("flag_all_day_event") & ""
                ' Runs one extra query per event, joining that event's attendee names with ", "
                ' into a single string.
                e.event_attendees = gf_ExecuteQueryScalar("DECLARE @AOVar NVARCHAR(MAX) SELECT @AOVar = COALESCE(COALESCE(@AOVar + ', ', '') + clc_user_name, @AOVar) FROM event_attendee WHERE event_id = " & e.id & " SELECT @AOVar", clsEvents.Connection)
                list.Add(e)
            End While
        End Using

        Return list
    End Function

    ''' <summary>
    ''' Overwrites the editable fields of one event by id. projectname is expected in the form
    ''' "number|name".
    ''' </summary>
    Public Shared Sub updateEvent(ByVal id As Integer, ByVal title As String, ByVal description As String, ByVal duration As Double, ByVal projectid As String, ByVal projectname As String, ByVal event_type As String, ByVal event_type_id As String, ByVal alldayflag_chktype As String)
        Dim sProjectno As String = String.Empty
        Dim sProjectName As String = String.Empty
        ' For "P-7| Office", the number is "P-7" and the name part " Office" loses its first
        ' character to become "Office". A name part of one character or fewer becomes "", and with
        ' no "|" the name stays "".
        sProjectno = projectname.Split("|")(0)
        If projectname.Split("|").Length > 1 Then
            sProjectName = projectname.Split("|")(1)
            If sProjectName.Length > 1 Then
                sProjectName = sProjectName.Substring(1, sProjectName.Length - 1)
            Else
                sProjectName = ""
            End If
        End If
        Dim sConn As New SqlConnection((New Connection).ConnectionString)
        Dim sqlCmd As New SqlCommand("UPDATE event SET name=@title, description=@description,duration=@duration,project_id=@projectid,clc_project_name=@projectname,clc_project_number=@projectno,event_type=@event_type,event_type_id=@event_type_id, flag_all_day_event=@flag_all_day_event, all_day_event=@flag_all_day_event WHERE event_id=@event_id", sConn)

        sqlCmd.Parameters.AddWithValue("@title", title)
        sqlCmd.Parameters.AddWithValue("@description", description)
        sqlCmd.Parameters.AddWithValue("@event_id", id)
        sqlCmd.Parameters.AddWithValue("@duration", duration)
        sqlCmd.Parameters.AddWithValue("@projectid", projectid)
        sqlCmd.Parameters.AddWithValue("@projectname", sProjectName)
        sqlCmd.Parameters.AddWithValue("@projectno", sProjectno)
        sqlCmd.Parameters.AddWithValue("@event_type", event_type)
        sqlCmd.Parameters.AddWithValue("@event_type_id", event_type_id)
        Dim iAllDay As Integer
        ' In VB, comparing a String to Nothing is also true for "", so a null, empty, or non-"on"
        ' value all store 0. The same parameter fills both all-day columns.
        If (alldayflag_chktype = Nothing OrElse alldayflag_chktype.ToLower() <> "on") Then
            iAllDay = 0
        Else
            iAllDay = 1
        End If

        If iAllDay Then
            sqlCmd.Parameters.AddWithValue("@flag_all_day_event", 1)
        Else
            sqlCmd.Parameters.AddWithValue("@flag_all_day_event", 0)
        End If

        Using sConn
            sConn.Open()
            sqlCmd.ExecuteNonQuery()
        End Using
    End Sub
    ''' <summary>
    ''' Moves or resizes one event. The full date-times, the separate time strings, the event date
    ''' and the duration are all written together so they stay consistent.
    ''' </summary>
    Public Shared Sub updateEventTime(ByVal id As Integer, ByVal start As DateTime, ByVal [end] As DateTime, ByVal duration As Double, ByVal alldayflag_chktype As String)
        Dim st_time As String
        Dim end_time As String
        Dim event_date As String
        st_time = Format(start, "hh:mm tt")
        end_time = Format([end], "hh:mm tt")
        event_date = Format(start, "d")
        ' In a culture whose AM/PM designator is empty, "tt" formats as nothing. For 14:05 this
        ' gives "02:05 ", and the Hour test then appends "PM" to give "02:05 PM".
        If st_time.ToUpper().Contains("AM") = False And st_time.ToUpper().Contains("PM") = False Then
            If start.Hour < 12 Then
                st_time = st_time & "AM"
            Else
                st_time = st_time & "PM"
            End If
        End If
        If end_time.ToUpper().Contains("AM") = False And end_time.ToUpper().Contains("PM") = False Then
            If [end].Hour < 12 Then
                end_time = end_time & "AM"
            Else
                end_time = end_time & "PM"
            End If
        End If
        ' The short date text in the current culture is passed through gf_GetMeDate and then
        ' parsed again with CDate when it is bound to the parameter.
        event_date = gf_GetMeDate(event_date)
        Dim sConn As New SqlConnection((New Connection).ConnectionString)
        Dim sqlCmd As New SqlCommand("UPDATE event SET start_dateTime=@start_dateTime, end_dateTime=@end_dateTime,start_time=@st_time,end_time=@end_time,event_date=@event_date,duration=@duration, all_day_event=@flag_all_day_event, flag_all_day_event=@flag_all_day_event  WHERE event_id=@event_id", sConn)


        sqlCmd.Parameters.AddWithValue("@start_dateTime", start)
        sqlCmd.Parameters.AddWithValue("@end_dateTime", [end])
        sqlCmd.Parameters.AddWithValue("@event_id", id)
        sqlCmd.Parameters.AddWithValue("@st_time", st_time)
        sqlCmd.Parameters.AddWithValue("@end_time", end_time)
        sqlCmd.Parameters.AddWithValue("@event_date", CDate(event_date))
        sqlCmd.Parameters.AddWithValue("@duration", duration)

        Dim iAllDay As Integer
        ' Unlike updateEvent, this accepts "1" as well as "on" (in any case) to mean all-day.
        If (alldayflag_chktype = Nothing OrElse Not (alldayflag_chktype.ToLower() = "on" Or alldayflag_chktype = "1")) Then
            iAllDay = 0
        Else
            iAllDay = 1
        End If

        If iAllDay Then
            sqlCmd.Parameters.AddWithValue("@flag_all_day_event", 1)
        Else
            sqlCmd.Parameters.AddWithValue("@flag_all_day_event", 0)
        End If
        Using sConn
            sConn.Open()
            sqlCmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Deletes an event and its attendee, document and sync rows. The sync hook runs before any row
    ''' is removed.
    ''' </summary>
    Public Shared Sub deleteEvent(ByVal id As Integer, Optional ByVal pOptSel As String = "1")
        Dim rec_id As String = gf_ExecuteQueryScalar("select event_recurrence_id from event where event_id=" & id & "", clsEvents.Connection)
        ' With pOptSel "2" and a recurrence id, the whole series goes; otherwise, including when
        ' the id is empty or Nothing, only this event goes.
        If pOptSel = "2" And rec_id <> "" Then

            gpAddIn_sync_deleted_items(rec_id, True, "", False, False)
            ' The child tables are cleared first because their subqueries find the series through
            ' event rows. Deleting the events before them would leave those child rows behind.
            gf_ExecuteQuery(clsEvents.Connection, "DELETE FROM user_sync_event where event_id in (select event_id from event where event_recurrence_id='" & rec_id & "')")
            gf_ExecuteQuery(clsEvents.Connection, "delete from event_attendee where event_id IN (select event_id from event where event_recurrence_id='" & rec_id & "')")
            gf_ExecuteQuery(clsEvents.Connection, "delete from event_recurrence where event_recurrence_id = '" & rec_id & "'")
            gf_ExecuteQuery(clsEvents.Connection, "delete from [event_document] where event_id IN (select event_id from event where event_recurrence_id='" & rec_id & "')")
            gf_ExecuteQuery(clsEvents.Connection, "delete from event where event_recurrence_id = '" & rec_id & "'")
        Else
            ' Here every delete targets the id directly, so deleting the event row first does not
            ' affect the later statements.
            gpAddIn_sync_deleted_items(id, False, "", False, False)
            gf_ExecuteQuery(clsEvents.Connection, "delete from event where event_id=" & id & "")
            gf_ExecuteQuery(clsEvents.Connection, "delete from event_attendee where event_id=" & id & "")
            gf_ExecuteQuery(clsEvents.Connection, "delete from [event_document] where [event_id]=" & id & "")
            gf_ExecuteQuery(clsEvents.Connection, "DELETE FROM user_sync_event WHERE Event_id=" & id & "")
        End If
    End Sub

    ''' <summary>
    ''' Inserts a new event and returns its database-assigned event_id, or 0 if no row is read back.
    ''' </summary>
    Public Shared Function addEvent(ByVal cevent As CalendarEvent) As Integer
        Dim st_time As String
        Dim end_time As String
        Dim event_date As String
        Dim newEventId As Integer = 0
        Dim sProjectno As String = String.Empty
        Dim sProjectName As String = String.Empty
        sProjectno = cevent.project_Name.Split("|")(0)
        If cevent.project_Name.Split("|").Length > 1 Then
            sProjectName = cevent.project_Name.Split("|")(1)
            If sProjectName.Length > 1 Then
                sProjectName = sProjectName.Substring(1, sProjectName.Length - 1)
            Else
                sProjectName = ""
            End If
        End If
        ' Builds the time strings the same way updateEventTime does, including the AM/PM fallback
        ' for cultures with no designator.
        st_time = Format(cevent.start, "hh:mm tt")
        end_time = Format(cevent.end, "hh:mm tt")
        event_date = Format(cevent.start, "d")
        If st_time.ToUpper().Contains("AM") = False And st_time.ToUpper().Contains("PM") = False Then
            If cevent.start.Hour < 12 Then
                st_time = st_time & "AM"
            Else
                st_time = st_time & "PM"
            End If
        End If
        If end_time.ToUpper().Contains("AM") = False And end_time.ToUpper().Contains("PM") = False Then
            If cevent.end.Hour < 12 Then
                end_time = end_time & "AM"
            Else
                end_time = end_time & "PM"
            End If
        End If

        event_date = gf_GetMeDate(event_date)
        Dim sConn As New SqlConnection((New Connection).ConnectionString)

        Dim sqlCmd As New SqlCommand("INSERT INTO event(name, description, start_dateTime, end_dateTime,project_id,event_type,flag_all_day_event,clc_project_name,clc_project_number,duration,user_ids,ol_client_id,event_type_id,start_time,end_time,event_date,rfi_id,create_date,submittal_id,modify_date,created_by_id,flag_repeating_event,flag_progress_done,clc_flag_outlook,clc_eventstatus,pref_milestone_id,all_day_event,GUIDevent_id) VALUES(@title, @description, @start_dateTime, @event_end, @projectid,@event_type,@allday_type,@project_name,@project_number,@duration,@userid,@olclient_id,@event_type_id,@st_time,@end_time,@event_date,@rfi_id,@create_date,@submittal_id,@modify_date,@created_by_id,@flag_repeating_event,@flag_progress_done,@clc_flag_outlook,@clc_eventstatus,@pref_milestone_id,@allday_type,@GUIDevent_id)", sConn)

        sqlCmd.Parameters.AddWithValue("@title", cevent.title)
        sqlCmd.Parameters.AddWithValue("@description", cevent.description)
        sqlCmd.Parameters.AddWithValue("@start_dateTime", cevent.start)
        sqlCmd.Parameters.AddWithValue("@event_end", cevent.end)
        ' An empty or null project id is stored as the empty Guid text.
        sqlCmd.Parameters.AddWithValue("@projectid", If((cevent.project_id & "") <> "", cevent.project_id, System.Guid.Empty.ToString()))
        sqlCmd.Parameters.AddWithValue("@event_type", cevent.event_type)
        ' alldayflag_chktype must be text that CInt can convert. "1" stores 1, and "True" converts
        ' to -1, which Math.Abs turns into 1.
        sqlCmd.Parameters.AddWithValue("@allday_type", Math.Abs(CInt(cevent.alldayflag_chktype)))
        sqlCmd.Parameters.AddWithValue("@project_name", sProjectName)
        sqlCmd.Parameters.AddWithValue("@project_number", sProjectno)
        sqlCmd.Parameters.AddWithValue("@duration", cevent.Duration)
        sqlCmd.Parameters.AddWithValue("@userid", cevent.user_id)
        sqlCmd.Parameters.AddWithValue("@olclient_id", cevent.ol_client_id)
        sqlCmd.Parameters.AddWithValue("@event_type_id", cevent.event_type_id)
        sqlCmd.Parameters.AddWithValue("@st_time", st_time)
        sqlCmd.Parameters.AddWithValue("@end_time", end_time)
        sqlCmd.Parameters.AddWithValue("@event_date", event_date)
        sqlCmd.Parameters.AddWithValue("@rfi_id", cevent.rfi_id)

        sqlCmd.Parameters.AddWithValue("@create_date", Date.Now())
        ' A new event never has a submittal or milestone link, starts as non-repeating with status
        ' "Pending", and records the session user as its creator.
        sqlCmd.Parameters.AddWithValue("@submittal_id", System.Guid.Empty.ToString())
        sqlCmd.Parameters.AddWithValue("@modify_date", Date.Now())
        sqlCmd.Parameters.AddWithValue("@created_by_id", System.Web.HttpContext.Current.Session("gs_user_id"))
        sqlCmd.Parameters.AddWithValue("@flag_repeating_event", 0)
        sqlCmd.Parameters.AddWithValue("@flag_progress_done", 0)
        sqlCmd.Parameters.AddWithValue("@clc_flag_outlook", 0)
        sqlCmd.Parameters.AddWithValue("@clc_eventstatus", "Pending")
        sqlCmd.Parameters.AddWithValue("@pref_milestone_id", System.Guid.Empty.ToString())
        ' The new Guid marks the inserted row so its generated event_id can be looked up
        ' afterwards.
        Dim guid_value As System.Guid = System.Guid.NewGuid()
        sqlCmd.Parameters.AddWithValue("@GUIDevent_id", guid_value)
        Using sConn
            sConn.Open()
            sqlCmd.ExecuteNonQuery()
            ' The lookup runs on the same open connection after ExecuteNonQuery has finished, so
            ' the inserted row is already visible to it.
            sqlCmd = New SqlCommand("SELECT event_id FROM event where GUIDevent_id=@GUIDevent_id ", sConn)
            sqlCmd.Parameters.AddWithValue("@GUIDevent_id", guid_value)
            newEventId = CInt(sqlCmd.ExecuteScalar())
        End Using
        Return newEventId
    End Function
End Class
