' Holds one calendar event's values in properties and saves them to the Event and Event_Recurrence
' tables. The saves go through DataTable-backed adapters whose insert and update commands come
' from SqlCommandBuilder. The constructor loads empty table schemas. SaveRecord then does one of
' three things with the property values set beforehand: it reloads the target row and edits it, it
' splits a repeating occurrence off by deleting and re-inserting it, or it adds a new row. Every
' database call uses the SqlConnection kept in the web session, so a current HTTP request with
' that session entry is needed. MarkProgressDone, UpdateExistingEntry and GenerateEventOcurrences2
' all act on the first row of the shared _dt_Events, so that table should hold the target event as
' its first row when they run.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Web

Public Class clsEvents
    Private _ProjectID As Guid
    Private _Event_id As Long
    Private _ol_client_id As Integer
    Private _Event_type_id As Guid
    Private _user_id As Guid
    Private _EventDescription As String
    Private _EventType As String
    Private _Event_Title As String
    Private _EventDate As DateTime?
    Private _StartDate As DateTime?
    Private _EndDate As DateTime?
    Private _EventStartTime As String
    Private _EventEndTime As String
    Private _create_date As DateTime?
    Private _EventHrs As Double
    ''' <summary>
    ''' Nullable flag: InsertNewEntry's If treats Nothing as not all-day, and UpdateExistingEntry
    ''' leaves the stored flag untouched when it is Nothing.
    ''' </summary>
    Private _EventAllDay As Nullable(Of Boolean)
    Private _ProjectNumber As String
    Private _ProjectName As String
    Private _IsEventRepeating As Boolean
    Private _IsUpdateWholeEventSeries As Boolean

    Private _flag_repeating_event As Integer
    Private _csi_id As Integer
    Private _all_day_event As Integer
    Private _name As String
    Private _flag_progress_done As Integer
    Private _comments As String
    Private _submital_id As Guid
    Private _task_id As Guid
    Private _duration As Double
    Private _clc_contact_name As String
    Private _clc_category As String
    Private _project_type_display As String
    Private _clc_eventstatus As String
    Private _clc_project_name_full As String
    Private _created_by_id As Guid
    Private _clc_project_id As Guid
    Private _clc_project_number As String
    Private _clc_project_name As String
    Private _clc_assigned_user As String
    Private _clc_assigned_contact As String
    Private _pref_milestone_id As Guid
    Private _sort_order As Double
    Private _submittal_id As Guid
    Private _rfi_id As Guid
    ''' <summary>
    ''' A plain DateTime, so "not set" is its default value. MarkProgressDone treats that default
    ''' and Date.MaxValue as "nothing to record" and returns without touching the database.
    ''' </summary>
    Private _progress_done_date As DateTime
    Private _GUIDevent_id As Guid
    ''' <summary>
    ''' When True, UpdateExistingEntry writes Start_Datetime from EventDate alone, even if no start
    ''' time is present.
    ''' </summary>
    Private _update_Start_DateTime_Anyways As Boolean

    ''' <summary>
    ''' Taken from the session in the constructor, so every instance in one session shares the same
    ''' connection object.
    ''' </summary>
    Dim _Connection As SqlConnection = Nothing
    Public _da_Events As SqlDataAdapter = Nothing
    Public _ds_Events As DataSet = Nothing
    ''' <summary>
    ''' Every Get_EventsTable_Schema call fills into this same table instance while replacing the
    ''' adapter and command builder. Later edits and inserts are therefore written back through
    ''' whichever SELECT was loaded last.
    ''' </summary>
    Public _dt_Events As DataTable = Nothing
    Public _cb_Events As SqlCommandBuilder = Nothing

    ''' <summary>
    ''' Recurrence counterparts of the event adapter, table and builder. They are set up once in the
    ''' constructor and used only by InsertRecurrenceEntry.
    ''' </summary>
    Dim _da_Recurrence As SqlDataAdapter = Nothing
    Dim _ds_Recurrence As DataSet = Nothing
    Dim _dt_Recurrence As DataTable = Nothing
    Dim _cb_Recurrence As SqlCommandBuilder = Nothing

    Dim Shared cnSrc As SqlConnection

    ''' <summary>
    ''' Written on insert and update. Because Short is a value type, IsNothing on it is never True,
    ''' so UpdateExistingEntry writes it every time; an unset value writes 0.
    ''' </summary>
    Public Property clc_flag_outlook() As Short

    ''' <summary>
    ''' Prepares empty event and recurrence tables so that NewRow has the full column set before any
    ''' insert is attempted.
    ''' </summary>
    Public Sub New()
        _Connection = Connection()
        _Connection = _Connection
        _ds_Events = New DataSet
        _dt_Events = New DataTable
        ' The condition 1=2 matches no row, so Fill brings back only the column layout, and the
        ' command builder gets a single-table SELECT to derive its commands from.
        Get_EventsTable_Schema("SELECT * FROM Event WHERE 1=2")
        _ds_Recurrence = New DataSet
        _dt_Recurrence = New DataTable
        Get_RecurrenceTable_Schema("SELECT * FROM Event_Recurrence WHERE 1=2")
    End Sub

    Public Property ProjectID() As Guid
        Get
            Return _ProjectID
        End Get
        Set(ByVal Value As Guid)
            _ProjectID = Value
        End Set
    End Property

    Public Property userid() As Guid
        Get
            Return _user_id
        End Get
        Set(ByVal Value As Guid)
            _user_id = Value
        End Set
    End Property

    Public Property ProjectName() As String
        Get
            Return _ProjectName
        End Get
        Set(ByVal Value As String)
            _ProjectName = Value
        End Set
    End Property

    Public Property ProjectNumber() As String
        Get
            Return _ProjectNumber
        End Get
        Set(ByVal Value As String)
            _ProjectNumber = Value
        End Set
    End Property

    ''' <summary>
    ''' Copied into the new row's Event_id column by InsertNewEntry and passed to DeleteEntry by
    ''' Delete_Event.
    ''' </summary>
    Public Property Event_id() As Long
        Get
            Return _Event_id
        End Get
        Set(ByVal Value As Long)
            _Event_id = Value
        End Set
    End Property

    Public Property ol_client_id() As Integer
        Get
            Return _ol_client_id
        End Get
        Set(ByVal Value As Integer)
            _ol_client_id = Value
        End Set
    End Property
 
    Public Property EventDescription() As String
        Get
            Return _EventDescription
        End Get
        Set(ByVal Value As String)
            _EventDescription = Value
        End Set
    End Property

    Public Property EventType() As String
        Get
            Return _EventType
        End Get
        Set(ByVal Value As String)
            _EventType = Value
        End Set
    End Property

    ''' <summary>
    ''' Supplies only the date part of Start_Datetime and end_Datetime. The times come from the
    ''' separate EventStartTime and EventEndTime strings.
    ''' </summary>
    Public Property EventDate() As DateTime?
        Get
            Return _EventDate
        End Get
        Set(ByVal Value As DateTime?)
            _EventDate = Value
        End Set
    End Property
    Public Property StartDate() As DateTime?
        Get
            Return _StartDate
        End Get
        Set(ByVal Value As DateTime?)
            _StartDate = Value
        End Set
    End Property

    Public Property EndDate() As DateTime?
        Get
            Return _EndDate
        End Get
        Set(ByVal Value As DateTime?)
            _EndDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Free text that InsertNewEntry and UpdateExistingEntry parse with CDate under the current
    ''' culture, for example "2:30 PM". Text that cannot be parsed makes InsertNewEntry fail as a
    ''' whole.
    ''' </summary>
    Public Property EventStartTime() As String
        Get
            Return _EventStartTime
        End Get
        Set(ByVal Value As String)
            _EventStartTime = Value
        End Set
    End Property

    Public Property EventEndTime() As String
        Get
            Return _EventEndTime
        End Get
        Set(ByVal Value As String)
            _EventEndTime = Value
        End Set
    End Property

    Public Property EventHrs() As Double
        Get
            Return _EventHrs
        End Get
        Set(ByVal Value As Double)
            _EventHrs = Value
        End Set
    End Property

    Public Property EventAllDay() As Nullable(Of Boolean)
        Get
            Return _EventAllDay
        End Get
        Set(ByVal Value As Nullable(Of Boolean))
            _EventAllDay = Value
        End Set
    End Property

    ''' <summary>
    ''' Read by SaveRecord to choose the repeating-update path and by InsertNewEntry to fill
    ''' flag_repeating_event when no explicit flag is passed.
    ''' </summary>
    Public Property IsEventRepeating() As Boolean
        Get
            Return _IsEventRepeating
        End Get
        Set(ByVal Value As Boolean)
            _IsEventRepeating = Value
        End Set
    End Property

    ''' <summary>
    ''' Only consulted when IsEventRepeating is True. True edits the loaded row in place; False
    ''' deletes the row and re-inserts it as a stand-alone event.
    ''' </summary>
    Public Property IsUpdateWholeEventSeries() As Boolean
        Get
            Return _IsUpdateWholeEventSeries
        End Get
        Set(ByVal Value As Boolean)
            _IsUpdateWholeEventSeries = Value
        End Set
    End Property

    Public Property Event_Type_ID() As Guid
        Get
            Return _Event_type_id
        End Get
        Set(ByVal Value As Guid)
            _Event_type_id = Value
        End Set
    End Property

    Public Property Event_Title() As String
        Get
            Return _Event_Title
        End Get
        Set(ByVal Value As String)
            _Event_Title = Value
        End Set
    End Property

    Public Property create_date() As DateTime?
        Get
            Return _create_date
        End Get
        Set(ByVal Value As DateTime?)
            _create_date = Value
        End Set
    End Property

    Public Property name() As String
        Get
            Return _name
        End Get
        Set(ByVal Value As String)
            _name = Value
        End Set
    End Property

    Public Property duration() As Double
        Get
            Return _duration
        End Get
        Set(ByVal Value As Double)
            _duration = Value
        End Set
    End Property

    Public Property created_by_id() As Guid
        Get
            Return _created_by_id
        End Get
        Set(ByVal Value As Guid)
            _created_by_id = Value
        End Set
    End Property

    Public Property clc_project_name_full() As String
        Get
            Return _clc_project_name_full
        End Get
        Set(ByVal Value As String)
            _clc_project_name_full = Value
        End Set
    End Property

    Public Property clc_project_id() As Guid
        Get
            Return _clc_project_id
        End Get
        Set(ByVal Value As Guid)
            _clc_project_id = Value
        End Set
    End Property

    Public Property clc_eventstatus() As String
        Get
            Return _clc_eventstatus
        End Get
        Set(ByVal Value As String)
            _clc_eventstatus = Value
        End Set
    End Property

    Public Property clc_project_name() As String
        Get
            Return _clc_project_name
        End Get
        Set(ByVal Value As String)
            _clc_project_name = Value
        End Set
    End Property

    Public Property clc_contact_name() As String
        Get
            Return _clc_contact_name
        End Get
        Set(ByVal Value As String)
            _clc_contact_name = Value
        End Set
    End Property

    Public Property clc_category() As String
        Get
            Return _clc_category
        End Get
        Set(ByVal Value As String)
            _clc_category = Value
        End Set
    End Property

    Public Property project_type_display() As String
        Get
            Return _project_type_display
        End Get
        Set(ByVal Value As String)
            _project_type_display = Value
        End Set
    End Property

    Public Property clc_project_number() As String
        Get
            Return _clc_project_number
        End Get
        Set(ByVal Value As String)
            _clc_project_number = Value
        End Set
    End Property

    Public Property clc_assigned_user() As String
        Get
            Return _clc_assigned_user
        End Get
        Set(ByVal Value As String)
            _clc_assigned_user = Value
        End Set
    End Property

    Public Property clc_assigned_contact() As String
        Get
            Return _clc_assigned_contact
        End Get
        Set(ByVal Value As String)
            _clc_assigned_contact = Value
        End Set
    End Property

    Public Property pref_milestone_id() As Guid
        Get
            Return _pref_milestone_id
        End Get
        Set(ByVal Value As Guid)
            _pref_milestone_id = Value
        End Set
    End Property

    Public Property sort_order() As Double
        Get
            Return _sort_order
        End Get
        Set(ByVal Value As Double)
            _sort_order = Value
        End Set
    End Property

    ''' <summary>
    ''' Optional. It is copied to the row only when it has a value, so otherwise an insert leaves
    ''' the column to its default and an update keeps the stored value.
    ''' </summary>
    Public Property modify_date() As Nullable(Of DateTime)

    Public Property submittal_id() As Guid
        Get
            Return _submittal_id
        End Get
        Set(ByVal Value As Guid)
            _submittal_id = Value
        End Set
    End Property

    Public Property rfi_id() As Guid
        Get
            Return _rfi_id
        End Get
        Set(ByVal Value As Guid)
            _rfi_id = Value
        End Set
    End Property

    Public Property task_id() As Guid
        Get
            Return _task_id
        End Get
        Set(ByVal Value As Guid)
            _task_id = Value
        End Set
    End Property

    ''' <summary>
    ''' Only persisted by MarkProgressDone, which ignores the default value and Date.MaxValue.
    ''' </summary>
    Public Property progress_done_date() As DateTime
        Get
            Return _progress_done_date
        End Get
        Set(ByVal Value As Date)
            _progress_done_date = Value
        End Set
    End Property

    Public Property flag_progress_done() As Integer
        Get
            Return _flag_progress_done
        End Get
        Set(ByVal Value As Integer)
            _flag_progress_done = Value
        End Set
    End Property
    Public Property GUIDevent_id() As Guid
        Get
            Return _GUIDevent_id
        End Get
        Set(ByVal value As Guid)
            _GUIDevent_id = value
        End Set
    End Property
    ''' <summary>
    ''' Lets a caller force Start_Datetime to be rewritten from EventDate alone during an update.
    ''' </summary>
    Public Property update_Start_DateTime_Anyways() As Boolean
        Get
            Return _update_Start_DateTime_Anyways
        End Get
        Set(ByVal value As Boolean)
            _update_Start_DateTime_Anyways = value
        End Set
    End Property
    ''' <summary>
    ''' Replaces the adapter and builder with ones for the given SELECT and appends its result to
    ''' _dt_Events. Fill opens a closed connection and restores its state afterwards, so no explicit
    ''' Open is needed here.
    ''' </summary>
    Public Sub Get_EventsTable_Schema(ByVal sql As String)
        _da_Events = New SqlDataAdapter(sql, _Connection)
        _da_Events.Fill(_dt_Events)
        _cb_Events = New SqlCommandBuilder(_da_Events)
    End Sub

    ''' <summary>
    ''' Records the completion date on one event by loading its row by id, changing only
    ''' progress_done_date and writing back through the builder's update command.
    ''' </summary>
    Public Sub MarkProgressDone(ByVal pEveId As String)
        ' Comparing with Nothing tests against DateTime's default value, so an unset date or
        ' Date.MaxValue means there is nothing to write.
        If _progress_done_date = Nothing OrElse _progress_done_date = Date.MaxValue Then Exit Sub
        Dim lsSQL As String = "Select * From [event] Where event_id = '" & Replace(pEveId, "'", "''") & "'"
        Get_EventsTable_Schema(lsSQL)
        Dim dr As DataRow
        ' Takes the first row of _dt_Events, so the id must match a row. With no match and an
        ' empty table, Rows(0) throws and the exception reaches the caller.
        dr = _dt_Events.Rows(0)
        dr.BeginEdit()

        dr("progress_done_date") = _progress_done_date
        dr.EndEdit()

        _da_Events.Update(_dt_Events)
    End Sub

    ''' <summary>
    ''' Same pattern as the event schema loader, applied to the recurrence table.
    ''' </summary>
    Private Sub Get_RecurrenceTable_Schema(ByVal sql As String)

        _da_Recurrence = New SqlDataAdapter(sql, _Connection)
        _da_Recurrence.Fill(_dt_Recurrence)
        _cb_Recurrence = New SqlCommandBuilder(_da_Recurrence)
        ' OverwriteChanges makes the generated update and delete commands match rows by primary
        ' key only, instead of by every original column value.
        _cb_Recurrence.ConflictOption = ConflictOption.OverwriteChanges


    End Sub

    ''' <summary>
    ''' Returns True when the save succeeded. For an existing repeating event it returns True
    ''' without checking the result of the inner update.
    ''' </summary>
    Public Function SaveRecord(Optional ByVal pExistingEventID As Object = "", Optional ByVal pSelectedDate As String = "") As Boolean
        ' Concatenating with "" turns Nothing into an empty string, so a missing id and a blank id
        ' both fall through to the insert branch. CheckExisting returns False when its query
        ' fails, for example when the id is not numeric, and that also leads to an insert. For an
        ' existing id, the row is loaded into _dt_Events before either update path runs.
        If pExistingEventID & "" <> "" AndAlso CheckExisting(pExistingEventID) Then
            ' Edit an existing record
            Get_EventsTable_Schema("SELECT * FROM Event where Event_id = " & CLng(pExistingEventID) & ";")
            ' Repeating events go through UpdateEventDetails, which either edits the row or splits
            ' this occurrence off the series.
            If _IsEventRepeating Then
                UpdateEventDetails(pExistingEventID, pSelectedDate)
                Return True
            Else
                If UpdateExistingEntry(pExistingEventID) Then
                    Return True
                Else
                    Return False
                End If
            End If
        Else
            ' Create a new event record
            If InsertNewEntry("", , , , , , &H457, "1111") Then
                Return True
            Else
                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' Looks up the event linked to a task. It returns the scalar as text, or an empty string when
    ''' the query throws.
    ''' </summary>
    Public Function GetEventIdFromTaskId(ByVal pTaskId As String)

        Dim strSql As String = "SELECT event_id From [event] WHERE task_id = '" & Replace(pTaskId, "'", "''") & "'"
        Dim strRec As String

        Try
            strRec = mdlData.gf_ExecuteQueryScalar(strSql, HttpContext.Current.Session(""))
            GetEventIdFromTaskId = strRec

        Catch ex As Exception
            GetEventIdFromTaskId = String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Builds one new Event row from the current property values and saves it with the builder's
    ''' insert command. It returns False on any exception. The pModified* arguments supply dates and
    ''' times only when the matching property is empty.
    ''' </summary>
    Public Function InsertNewEntry(ByVal pGUID As String, _
                            Optional ByVal pModifiedEvent_date As String = Nothing, _
                            Optional ByVal pModifiedStart_Datetime As String = Nothing, _
                            Optional ByVal pModifiedEnd_Datetime As String = Nothing, _
                            Optional ByVal pModifiedStart_time As String = Nothing, _
                            Optional ByVal pModifiedEnd_time As String = Nothing, _
                            Optional ByVal pModifiedFlag_repeating_event As Short = &H457, _
                            Optional ByRef pReturnedSavedGuid As Object = "1111", _
                            Optional ByRef NewEventID As Short = 0) As Boolean

        Dim dr_row As DataRow
        dr_row = _dt_Events.NewRow()

        Try
            dr_row("Event_id") = Event_id              ' Autonumber

            ' ByRef out-value: a non-zero value on entry is overwritten with the Event_id just
            ' copied into the row, which is the Event_id property. A zero input is left unchanged.
            If NewEventID <> 0 Then
                NewEventID = dr_row("Event_id")
            End If

            dr_row("ol_client_id") = ol_client_id
            dr_row("user_ids") = userid

            dr_row("Project_id") = _ProjectID
            dr_row("name") = Event_Title

            dr_row("Event_Type") = EventType


            ' Start_Datetime is the date part of EventDate plus EventStartTime as a short time.
            ' Without EventDate, the passed date text is used; with neither, the column is null.
            If EventDate IsNot Nothing Then
                dr_row("Start_Datetime") = EventDate.Value.ToShortDateString & " " & CDate(EventStartTime).ToShortTimeString
            Else
                If pModifiedStart_Datetime IsNot Nothing Then
                    dr_row("Start_Datetime") = pModifiedStart_Datetime & " " & CDate(EventStartTime).ToShortTimeString
                Else
                    dr_row("Start_Datetime") = DBNull.Value
                End If
            End If

            If EventDate IsNot Nothing Then
                ' The event crosses midnight when its start time is later than its end time. For
                ' start 22:00 and end 02:00, dayDiff is 22-2=20 and Floor(20/24) is 0, so the end
                ' falls one day after EventDate. Because both times are within one day, the hour
                ' difference stays between 0 and 23, so this branch always adds exactly one day.
                If EventStartTime IsNot Nothing AndAlso EventEndTime IsNot Nothing AndAlso
                    CDate(EventStartTime) > CDate(EventEndTime) Then
                    Dim dayDiff As Integer = CDate(EventStartTime).Hour - CDate(EventEndTime).Hour
                    dayDiff = Convert.ToInt32(Decimal.Floor(dayDiff / 24))
                    dr_row("end_Datetime") = DateAdd(DateInterval.Day, dayDiff + 1, EventDate.Value) & " " & EventEndTime
                Else
                    dr_row("end_Datetime") = EventDate.Value.ToShortDateString & " " & CDate(EventEndTime).ToShortTimeString
                End If
            Else
                If pModifiedEnd_Datetime IsNot Nothing Then
                    dr_row("end_Datetime") = pModifiedEnd_Datetime & " " & CDate(EventEndTime).ToShortTimeString
                Else
                    dr_row("end_Datetime") = DBNull.Value
                End If
            End If

            ' event_date mirrors whatever Start_Datetime received, including null.
            dr_row("event_date") = dr_row("Start_Datetime")

            ' String.Concat with "" turns a Nothing time into "", so Trim cannot fail here and a
            ' blank time falls back to the passed value or null.
            If String.Concat(EventStartTime, "").Trim <> "" Then
                dr_row("Start_time") = EventStartTime
            Else
                If pModifiedStart_time IsNot Nothing Then
                    dr_row("Start_time") = pModifiedStart_time
                Else
                    dr_row("Start_time") = DBNull.Value
                End If
            End If

            If String.Concat(EventEndTime, "").Trim <> "" Then
                dr_row("End_time") = EventEndTime
            Else
                If pModifiedEnd_time IsNot Nothing Then
                    dr_row("End_time") = pModifiedEnd_time
                Else
                    dr_row("End_time") = DBNull.Value
                End If
            End If

            ' IIf evaluates both branches. In VB, True*1 is -1 and False*1 is 0, so the
            ' IsEventRepeating fallback stores -1 or 0, while any other passed flag is stored as
            ' given.
            dr_row("flag_repeating_event") = IIf(pModifiedFlag_repeating_event = &H457, IsEventRepeating * 1, pModifiedFlag_repeating_event)
            dr_row("Duration") = EventHrs
            dr_row("created_by_id") = created_by_id

            dr_row("clc_Project_Name") = ProjectName
            dr_row("clc_Project_Number") = ProjectNumber
            dr_row("flag_all_day_event") = EventAllDay
            ' Math.Abs turns VB's -1 for True into 1, so all_day_event holds 1 or 0. A Nothing
            ' EventAllDay takes the Else branch.
            If EventAllDay Then
                dr_row("all_day_event") = Math.Abs(EventAllDay.Value * 1)
            Else
                dr_row("all_day_event") = 0
            End If


            dr_row("event_type_id") = Event_Type_ID
            dr_row("description") = EventDescription
            dr_row("flag_progress_done") = flag_progress_done
            dr_row("task_id") = task_id

            ' An unset create_date is stored as database null rather than as a default date.
            dr_row("create_date") = If(create_date Is Nothing, DBNull.Value, create_date)
            dr_row("clc_assigned_user") = clc_assigned_user
            dr_row("clc_assigned_contact") = clc_assigned_contact
            dr_row("clc_eventstatus") = clc_eventstatus

            dr_row("pref_milestone_id") = pref_milestone_id

            dr_row("submittal_id") = submittal_id
            dr_row("rfi_id") = rfi_id

            If Not IsNothing(modify_date) Then
                dr_row("modify_date") = modify_date
            End If

            dr_row("clc_flag_outlook") = clc_flag_outlook
            dr_row("GUIDevent_id") = GUIDevent_id

            ' The row is added to the shared table and then written. On success the adapter
            ' accepts the change, so a later Update on the same table does not insert it again.
            _dt_Events.Rows.Add(dr_row)
            _da_Events.Update(_dt_Events)
            InsertNewEntry = True

        Catch ex As Exception
            InsertNewEntry = False
            Exit Function
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Saves one Event_Recurrence row under a fresh GUID, returned in pRecurrence_Id.
    ''' pSaveOnlyIfChanged carries the id of an existing recurrence on entry and a status on return:
    ''' "" when cleared, or "Ask" when the change was not saved. It returns False when no row was
    ''' written or on any exception.
    ''' </summary>
    Public Function InsertRecurrenceEntry(ByVal pPattern As String, _
                           ByVal pFrequency As String, _
                           ByVal pPatternType As String, _
                           ByVal pDays_of_week As String, _
                           ByVal pQualifier As String, _
                           ByVal pStart_datetime As String, _
                           ByVal pStop_datetime As String, _
                           ByVal pRangeType As String, _
                           ByVal pNumber_of_occurrences As String, _
                           ByVal pOccurrence_end_by As String, _
                           ByRef pRecurrence_Id As String, _
                           Optional ByVal pstart_time As String = "12:00 AM", _
                           Optional ByVal pend_time As String = "12:00 AM", _
                           Optional ByVal pDayofMonth As String = "", _
                           Optional ByVal pMonthofYear As String = "", _
                           Optional ByRef pSaveOnlyIfChanged As String = "") As Boolean

        Dim dr_row As DataRow
        dr_row = _dt_Recurrence.NewRow()
        Try
            ' The new row always gets a new GUID, so the comparison below starts past column 0,
            ' the first column of the recurrence table.
            dr_row("Event_recurrence_id") = Guid.NewGuid
            dr_row("pattern") = pPattern
            dr_row("frequency") = pFrequency
            dr_row("pattern_type") = pPatternType
            dr_row("days_of_week") = pDays_of_week
            dr_row("qualifier") = pQualifier
            dr_row("start_datetime") = pStart_datetime
            dr_row("stop_datetime") = pStop_datetime
            dr_row("range_type") = pRangeType
            dr_row("number_of_occurrences") = pNumber_of_occurrences
            dr_row("occurrence_end_by") = pOccurrence_end_by
            If pDayofMonth <> "" Then dr_row("DayofMonth") = pDayofMonth
            If pMonthofYear <> "" Then dr_row("MonthofYear") = pMonthofYear

            ' When an existing recurrence id is given, it is reloaded to decide whether to save at
            ' all. If that id matches no row, the method falls through and inserts as usual.
            If pSaveOnlyIfChanged <> "" Then
                Dim strSQL As String
                Dim cnGlobal As SqlConnection = HttpContext.Current.Session("cnGlobal")
                Dim recurrenceTbl As DataTable = mdlData.gf_GetDataTable2(cnGlobal, "SELECT * FROM [event_recurrence] WHERE [event_recurrence_id] = '" & Replace(pSaveOnlyIfChanged, "'", "''") & "';")
                If recurrenceTbl IsNot Nothing AndAlso recurrenceTbl.Rows.Count > 0 Then
                    Dim isTheSame As Boolean = True

                    ' Columns are compared by position as text, so null and "" count as equal. The
                    ' order matches because both tables come from SELECT * on the same table.
                    For i = 1 To dr_row.Table.Columns.Count - 1

                        If dr_row(i) & "" <> recurrenceTbl.Rows(0)(i) & "" Then
                            isTheSame = False
                            Exit For
                        End If
                    Next

                    ' The pattern changed, so count the events of the old recurrence that already
                    ' carry an Outlook sync id.
                    If Not isTheSame Then

                        strSQL = "SELECT COUNT(*) FROM user_sync_event INNER JOIN event ON user_sync_event.event_id = event.event_id"
                        strSQL &= " WHERE event.event_recurrence_id = '" & Replace(pSaveOnlyIfChanged, "'", "''") & "' AND sync_id_outlook IS NOT NULL"

                        strSQL = mdlData.gf_ExecuteQueryScalar(strSQL, HttpContext.Current.Session("cnGlobal"))
                        ' A non-zero count stops the save and returns "Ask" so the caller can
                        ' confirm. With no synced events the id is cleared and the insert goes
                        ' ahead.
                        If strSQL <> "" And strSQL <> "0" Then
                            pSaveOnlyIfChanged = "Ask"
                            Return False
                        Else
                            pSaveOnlyIfChanged = ""
                        End If
                    Else
                        ' Identical pattern: nothing is written, the id is cleared, and the method
                        ' returns False.
                        pSaveOnlyIfChanged = ""
                        Return False
                    End If
                End If
            End If

            ' The id is handed back before the write, so the caller receives it even if Update
            ' then throws and the method returns False.
            pRecurrence_Id = dr_row("Event_recurrence_id").ToString
            _dt_Recurrence.Rows.Add(dr_row)
            _da_Recurrence.Update(_dt_Recurrence)
            InsertRecurrenceEntry = True

        Catch ex As Exception
            InsertRecurrenceEntry = False
            Exit Function
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Links the event to a recurrence and appends pNo_of_occurrences copies of it, each shifted by
    ''' pDaillyDayFrequency days from the previous one. All copies are saved in one Update at the
    ''' end.
    ''' </summary>
    Public Sub GenerateEventOcurrences2(ByVal pEvent_id As Integer,
                                        ByVal ls_Recurrence_Id As String,
                                        ByVal pNo_of_occurrences As Integer,
                                        ByVal pDaillyDayFrequency As Integer,
                                        ByVal pRangeType As Integer,
                                        ByVal pEvent_StarDateTime As String,
                                        ByVal pEvent_EndDateTime As String)
        Dim cn As SqlConnection = Connection()
        Dim strDate As String, NoOccurrences As Integer

        ' The recurrence id is written in braces, a GUID text form that SQL Server accepts for
        ' uniqueidentifier columns.
        mdlData.gf_ExecuteQuery(cn, "update event set event_recurrence_id='{" & Replace(ls_Recurrence_Id, "'", "''") & "}' where event_id=" & pEvent_id & "")

        ' Loading the event here makes it Rows(0), the template that every copy is cloned from,
        ' provided _dt_Events held no earlier rows.
        Get_EventsTable_Schema("SELECT * FROM Event WHERE event_id=" & pEvent_id & "")


        NoOccurrences = 0
        strDate = ""
        Select Case pRangeType
            Case 1
                Exit Select
            Case 2
                NoOccurrences = pNo_of_occurrences
                Exit Select
            Case 3
                Dim lEventSpan As TimeSpan = CDate(pEvent_EndDateTime) - CDate(pEvent_StarDateTime)
                NoOccurrences = Math.Round(lEventSpan.Days / pDaillyDayFrequency)
                Exit Select
        End Select

        ' The first copy starts one interval after the template. With frequency 7 and 3
        ' occurrences, the copies start at template+7, +14 and +21 days. A count of zero or less
        ' adds nothing, though the recurrence link above is already saved.
        For i = 0 To pNo_of_occurrences - 1
            'Duplicate the event
            Dim dr_row As DataRow
            dr_row = _dt_Events.NewRow()
            ' Copying ItemArray clones every column of the template, including
            ' event_recurrence_id, which is then set on the copy.
            dr_row.ItemArray = _dt_Events.Rows(0).ItemArray

            ' strDate holds the previous occurrence's start as text and is parsed again with CDate
            ' on each pass, so the conversions follow the current culture.
            If strDate = "" Then strDate = dr_row("start_datetime")
            dr_row("start_datetime") = CDate(strDate).AddDays(pDaillyDayFrequency)
            ' The copy keeps the base event's duration (its end less its start).
            dr_row("end_datetime") = CDate(strDate).AddDays(pDaillyDayFrequency) + (CDate(pEvent_EndDateTime) - CDate(pEvent_StarDateTime))

            dr_row("event_recurrence_id") = Guid.Parse(ls_Recurrence_Id)

            _dt_Events.Rows.Add(dr_row)
            strDate = CDate(strDate).AddDays(pDaillyDayFrequency)
        Next

        ' One Update sends an insert for each added copy. Any exception reaches the caller, as
        ' this method has no Try.
        _da_Events.Update(_dt_Events)

    End Sub

    ''' <summary>
    ''' Edits the row that SaveRecord loaded into _dt_Events and writes it back, returning False on
    ''' any exception. Most text fields are written only when their property is not Nothing, so
    ''' unset strings keep their stored values.
    ''' </summary>
    Public Function UpdateExistingEntry(ByVal pGuid As String) As Boolean

        Dim dr_row As DataRow
        ' Relies on the target event being the first row of _dt_Events.
        dr_row = _dt_Events.Rows(0)


        Try
            ' Guid is a value type, so IsNothing is never True and Project_id and event_type_id
            ' are written every time; an unset Guid writes Guid.Empty.
            If Not IsNothing(_ProjectID) Then dr_row("Project_id") = _ProjectID Else dr_row("Project_id") = DBNull.Value
            If Not IsNothing(Event_Title) Then dr_row("name") = Event_Title Else dr_row("name") = DBNull.Value
            If Not IsNothing(EventDescription) Then dr_row("description") = EventDescription Else dr_row("description") = DBNull.Value
            If Not IsNothing(EventType) Then dr_row("Event_Type") = EventType Else dr_row("Event_Type") = DBNull.Value
            If Not IsNothing(Event_Type_ID) Then dr_row("event_type_id") = Event_Type_ID Else dr_row("event_type_id") = DBNull.Value

            'The start date
            If Not IsNothing(EventDate) Then
                dr_row("event_date") = EventDate
            Else
                dr_row("event_date") = DBNull.Value
            End If

            'The start date time!
            If Not IsNothing(EventDate) AndAlso Not IsNothing(EventStartTime) OrElse update_Start_DateTime_Anyways Then
                ' AndAlso binds tighter than OrElse, so this runs when both date and start time
                ' are set, or whenever update_Start_DateTime_Anyways is True. IIf evaluates both
                ' branches, and any conversion failure is swallowed here, leaving Start_Datetime
                ' unchanged.
                Try
                    dr_row("Start_Datetime") = IIf(update_Start_DateTime_Anyways, EventDate, EventDate & " " & EventStartTime)
                Catch Ex As Exception
                    'Start time or Start date is not set yet'
                End Try
            End If

            'The end date and time
            If Not IsNothing(EventDate) AndAlso Not IsNothing(EventEndTime) Then
                ' Needs both EventDate and EventEndTime. A failure is swallowed, so end_Datetime
                ' keeps its stored value.
                Try
                    If EventStartTime IsNot Nothing AndAlso EventEndTime IsNot Nothing AndAlso
                        CDate(EventStartTime) > CDate(EventEndTime) Then
                        ' Same midnight crossing as in InsertNewEntry: for 23:00 to 01:00,
                        ' Floor(22/24) is 0, so the end date is EventDate plus one day.
                        Dim dayDiff As Decimal = CDate(EventStartTime).Hour - CDate(EventEndTime).Hour
                        dayDiff = Decimal.Floor(dayDiff / 24)
                        dr_row("end_Datetime") = DateAdd(DateInterval.Day, dayDiff + 1, EventDate.Value) & " " & EventEndTime
                    Else
                        dr_row("end_Datetime") = EventDate & " " & EventEndTime
                    End If

                Catch Ex As Exception
                    'End time or End date is not set yet'
                End Try
            End If

            If Not IsNothing(EventStartTime) Then                                           'Start time String
                dr_row("Start_time") = EventStartTime
            End If

            If Not IsNothing(EventEndTime) Then                                             'End time String
                dr_row("End_time") = EventEndTime
            End If

            If Not IsNothing(ProjectName) Then dr_row("clc_Project_Name") = ProjectName
            If Not IsNothing(ProjectNumber) Then dr_row("clc_Project_Number") = ProjectNumber
            ' A Double is never Nothing, so only the positive test matters; zero or negative hours
            ' leave the stored Duration as it is.
            If Not IsNothing(EventHrs) AndAlso EventHrs > 0 Then dr_row("Duration") = EventHrs

            Dim compare As Date = CDate("#12:00:00 AM#")
            ' With create_date Nothing, the lifted comparison yields Nothing, taken as False.
            ' create_date is written only when it has a value whose date part differs from compare.
            Dim DateNotDefaultValue As Boolean = If(create_date?.Date <> compare, False)

            Dim dateNotNothing As Boolean? =
                If(IsNothing(create_date), False, DateNotDefaultValue)

            If dateNotNothing Then
                dr_row("create_date") = AOCulture.gf_ConvertToSystemDate(create_date)
            End If

            If Not IsNothing(clc_assigned_user) Then dr_row("clc_assigned_user") = clc_assigned_user
            If Not IsNothing(clc_assigned_contact) Then dr_row("clc_assigned_contact") = clc_assigned_contact
            If Not IsNothing(clc_eventstatus) Then dr_row("clc_eventstatus") = clc_eventstatus

            ' Flag_progress_done is an Integer and is therefore always written; EventAllDay is
            ' nullable, so Nothing keeps the stored flag.
            If EventAllDay IsNot Nothing Then dr_row("flag_all_day_event") = EventAllDay
            If Not IsNothing(flag_progress_done) Then dr_row("flag_progress_done") = _flag_progress_done

            If Not IsNothing(clc_flag_outlook) Then dr_row("clc_flag_outlook") = clc_flag_outlook
            If Not IsNothing(modify_date) Then dr_row("modify_date") = modify_date

            ' Writes through the builder's update command for the last loaded SELECT.
            _da_Events.Update(_dt_Events)
            Return True

        Catch ex As Exception
            Return False
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Deletes an event and its rows in Event_Attendee and user_sync_event with one parameterised
    ''' command. No transaction wraps the statements, so a failure partway leaves earlier deletions
    ''' in place. The id is passed as text. ExecuteNonQuery needs _Connection to be open already, as
    ''' nothing here opens it.
    ''' </summary>
    Public Function DeleteEntry(ByVal pToDoID As Object) As Boolean
        Dim cmd As SqlCommand = Nothing
        Try
            ' Attendee rows are removed before the event row they refer to.
            cmd = New SqlCommand("DELETE FROM Event_Attendee WHERE Event_id=@Event_id", _Connection)
            cmd.Parameters.AddWithValue("@Event_id", pToDoID.ToString)
            cmd.ExecuteNonQuery()

            cmd.CommandText = "DELETE FROM Event WHERE Event_id=@Event_id"
            cmd.ExecuteNonQuery()

            cmd.CommandText = "DELETE FROM user_sync_event WHERE Event_id=@Event_id"
            cmd.ExecuteNonQuery()

            Return True

        Catch ex As Exception
            Return False
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Deletes the event named by the Event_id property, ignoring the Boolean result.
    ''' </summary>
    Public Sub Delete_Event()
        DeleteEntry(Event_id)
    End Sub

    ''' <summary>
    ''' Reports whether any Event row has this id. A query error, such as an id that cannot convert
    ''' to the column type, is reported as False.
    ''' </summary>
    Public Function CheckExisting(ByVal pToDoID As Object) As Boolean
        Dim da As SqlDataAdapter = Nothing
        da = New SqlDataAdapter("SELECT * FROM Event WHERE Event_id= @Event_id", _Connection)
        da.SelectCommand.Parameters.AddWithValue("@Event_id", pToDoID)
        Dim dt As DataTable = New DataTable
        Try
            da.Fill(dt)
            If dt.Rows.Count <= 0 Then
                dt = Nothing
                Return False
            Else
                dt = Nothing
                Return True
            End If

        Catch Ex As Exception
            Return False

        Finally
        End Try
    End Function

    ''' <summary>
    ''' Handles saving an occurrence of a repeating event. It either edits the loaded row or
    ''' detaches this occurrence by deleting it with its recurrence and inserting it again as a
    ''' single event.
    ''' </summary>
    Private Sub UpdateEventDetails(Optional ByVal pExistingEventID As Object = "", Optional ByVal pSelectedDate As String = "")
        If Not _IsEventRepeating Then Exit Sub

        Dim lEventUpdateId As Short
        Dim ls_SQL As String

        ' The flag is 1 to update the loaded row and 2 to split this occurrence off.
        Dim iFlag As Short

        '==2 to update single event only
        '==1 to update all events in the series
        If _IsUpdateWholeEventSeries Then
            iFlag = 1
        Else
            iFlag = 2
        End If

        'Update the existing record
        If iFlag = 1 Then
            ' Edits the row that SaveRecord already loaded, through the same path as non-repeating
            ' events.
            UpdateExistingEntry(pExistingEventID)
        ElseIf iFlag = 2 Then
            ' Passing 1 makes InsertNewEntry overwrite lEventUpdateId with the new row's Event_id.
            lEventUpdateId = 1
            Dim lExistingEventID As Long = CLng(pExistingEventID)

            'Delete from event_recurrence table
            ls_SQL = "Delete event_recurrence From event E INNER JOIN event_recurrence ER ON E.event_recurrence_id = ER.event_recurrence_id where E.event_id=" & lExistingEventID & ""
            ' The recurrence row is found through a join on this event, so it must be deleted
            ' before the event row below, or the join would match nothing.
            mdlData.gf_ExecuteQuery(Connection(), ls_SQL)

            'from Event Table
            ls_SQL = "Delete From event Where event_id=" & lExistingEventID & ""
            ' After both deletes, the event is inserted again with flag 0. pSelectedDate fills its
            ' date and start and end dates only where EventDate is not set.
            mdlData.gf_ExecuteQuery(Connection(), ls_SQL)

            'Insert ALL the changed event details
            InsertNewEntry("", pSelectedDate, pSelectedDate, pSelectedDate, , , 0, "1111", lEventUpdateId)

            ls_SQL = "UPDATE user_sync_event SET event_id = '" & lEventUpdateId & "' WHERE event_id = " & lExistingEventID & ""
        Else
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' The session stores the shared connection under "cnGlobal". Outside an HTTP request
    ''' HttpContext.Current is Nothing, so this call throws.
    ''' </summary>
    Public Shared Function Connection() As SqlConnection
        Return HttpContext.Current.Session("cnGlobal")
    End Function

    Public Shared Sub CloseConnection(Optional ByVal pcnSrc As SqlConnection = Nothing)
    End Sub

    ''' <summary>
    ''' Converts a value to a date with CDate under the current culture. When conversion fails, the
    ''' input is returned unchanged, so callers may get a non-date back.
    ''' </summary>
    Public Function CCDatedd(ByVal ndate) ' As Datetime
        Dim cult = New CultureInfo("en-US", True)
        Try
            CCDatedd = CDate(ndate)
        Catch ex As Exception
            CCDatedd = ndate
        End Try
    End Function
End Class
