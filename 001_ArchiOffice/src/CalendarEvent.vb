''' <summary>
''' Holds one calendar event as plain data, and each public property reads and writes only its own
''' private backing field, with no validation, defaults or conversion. The ids use mixed types: id
''' and ol_client_id are Integer, rfi_id is a Guid, and the project, event type, user and creator
''' ids are strings. The all-day and repeating markers are also strings, not Booleans. Duration is
''' stored separately and is never worked out from start and end, so a caller that changes the times
''' must set it itself. The end property is bracketed because End is a reserved word.
''' </summary>
Public Class CalendarEvent
    ' Task class
    Public Property id() As Integer
        Get
            Return m_id
        End Get
        Set(value As Integer)
            m_id = value
        End Set
    End Property
    Private m_id As Integer

    ' Task Client
    Public Property ol_client_id() As Integer
        Get
            Return m_ol_client_id
        End Get
        Set(value As Integer)
            m_ol_client_id = value
        End Set
    End Property
    Private m_ol_client_id As Integer

    ' Task Title
    Public Property title() As String
        Get
            Return m_title
        End Get
        Set(value As String)
            m_title = Value
        End Set
    End Property
    Private m_title As String

    ' Task Description
    Public Property description() As String
        Get
            Return m_description
        End Get
        Set(value As String)
            m_description = Value
        End Set
    End Property
    Private m_description As String

    ' Start time
    Public Property start() As DateTime
        Get
            Return m_start
        End Get
        Set(value As DateTime)
            m_start = Value
        End Set
    End Property
    Private m_start As DateTime

    ' End time
    Public Property [end]() As DateTime
        Get
            Return m_end
        End Get
        Set(value As DateTime)
            m_end = Value
        End Set
    End Property
    Private m_end As DateTime

    ' Project Id
    Public Property project_id() As String
        Get
            Return m_project_id
        End Get
        Set(value As String)
            m_project_id = Value
        End Set
    End Property
    Private m_project_id As String

    ' Project No
    Public Property project_No() As String
        Get
            Return m_project_no
        End Get
        Set(value As String)
            m_project_no = Value
        End Set
    End Property
    Private m_project_no As String

    ' Project Name
    Public Property project_Name() As String
        Get
            Return m_project_Name
        End Get
        Set(value As String)
            m_project_Name = Value
        End Set
    End Property
    Private m_project_Name As String



    ' Event Type Id
    Public Property event_type_id() As String
        Get
            Return m_event_type_id
        End Get
        Set(value As String)
            m_event_type_id = Value
        End Set
    End Property
    Private m_event_type_id As String

    ' Event Type
    Public Property event_type() As String
        Get
            Return m_event_type
        End Get
        Set(value As String)
            m_event_type = Value
        End Set
    End Property
    Private m_event_type As String

    ' All Day Flag
    Public Property alldayflag_chktype() As String
        Get
            Return m_chk_type
        End Get
        Set(value As String)
            m_chk_type = Value
        End Set
    End Property
    Private m_chk_type As String

    ' Duration
    Public Property Duration() As Double
        Get
            Return m_Duration
        End Get
        Set(value As Double)
            m_Duration = Value
        End Set
    End Property
    Private m_Duration As Double

    ' Event creator user
    Public Property user_id() As String
        Get
            Return m_user_id
        End Get
        Set(value As String)
            m_user_id = value
        End Set
    End Property
    Private m_user_id As String


    ' Event is flag_repeating_event
    Public Property flag_repeating_event() As String
        Get
            Return m_flag_repeating_event
        End Get
        Set(value As String)
            m_flag_repeating_event = value
        End Set
    End Property
    Private m_flag_repeating_event As String

    ' Event is rfi_id
    Public Property rfi_id() As Guid
        Get
            Return m_rfi_id
        End Get
        Set(value As Guid)
            m_rfi_id = value
        End Set
    End Property
    Private m_rfi_id As Guid

    ' Event is created_by_id
    Public Property created_by_id() As String
        Get
            Return m_created_by_id
        End Get
        Set(value As String)
            m_created_by_id = value
        End Set
    End Property
    Private m_created_by_id As String

    'Event Attendees drop dwon List
    Public Property event_attendees() As String
        Get
            Return m_event_attendees
        End Get
        Set(value As String)
            m_event_attendees = value
        End Set
    End Property
    Private m_event_attendees As String

End Class
