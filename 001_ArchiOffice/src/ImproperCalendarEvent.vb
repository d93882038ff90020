''' <summary>
''' A plain property bag for one calendar event. Each public property reads and writes exactly one
''' private field, with no validation or conversion. It carries the same event fields that EventDAO
''' maps, except that start and end are held as text rather than dates. A caller must therefore
''' convert them before passing them to EventDAO methods that take DateTime arguments.
''' </summary>
Public Class ImproperCalendarEvent
    Private m_id As Integer
    Private m_ol_client_id As Integer
    Private m_title As String
    Private m_description As String
    ''' <summary>
    ''' Start and end are free text here, so nothing checks that they hold parseable dates or that
    ''' end follows start.
    ''' </summary>
    Private m_start As String
    Private m_end As String
    Private m_project_id As String
    Private m_project_no As String
    ''' <summary>
    ''' When this value is passed to EventDAO.updateEvent as projectname, it is split on "|": the
    ''' first part becomes the project number and the rest becomes the name, minus its first
    ''' character.
    ''' </summary>
    Private m_project_Name As String
    Private m_event_type As String
    Private m_event_type_id As String
    ''' <summary>
    ''' Backs alldayflag_chktype. It is kept as raw text because EventDAO reads it differently by
    ''' path: updateEvent treats only "on" as all-day, updateEventTime accepts "on" or "1", and
    ''' addEvent runs it through CInt.
    ''' </summary>
    Private m_chk_type As String
    ''' <summary>
    ''' Defaults to 0 when never set, the same value getEvents uses when a stored duration is not
    ''' numeric.
    ''' </summary>
    Private m_Duration As Double
    Private m_user_id As String
    Private m_flag_repeating_event As String
    Public Property id() As Integer
        Get
            Return m_id
        End Get
        Set(ByVal value As Integer)
            m_id = value
        End Set
    End Property
    Public Property ol_client_id() As Integer
        Get
            Return m_ol_client_id
        End Get
        Set(ByVal value As Integer)
            m_ol_client_id = value
        End Set
    End Property
    Public Property title() As String
        Get
            Return m_title
        End Get
        Set(ByVal value As String)
            m_title = value
        End Set
    End Property
    Public Property description() As String
        Get
            Return m_description
        End Get
        Set(ByVal value As String)
            m_description = value
        End Set
    End Property
    Public Property start() As String
        Get
            Return m_start
        End Get
        Set(ByVal value As String)
            m_start = value
        End Set
    End Property
    ''' <summary>
    ''' The brackets let the reserved word End serve as a property name.
    ''' </summary>
    Public Property [end]() As String
        Get
            Return m_end
        End Get
        Set(ByVal value As String)
            m_end = value
        End Set
    End Property

    Public Property project_id() As String
        Get
            Return m_project_id
        End Get
        Set(ByVal value As String)
            m_project_id = value
        End Set
    End Property
    Public Property project_No() As String
        Get
            Return m_project_no
        End Get
        Set(ByVal value As String)
            m_project_no = value
        End Set
    End Property
    Public Property project_Name() As String
        Get
            Return m_project_Name
        End Get
        Set(ByVal value As String)
            m_project_Name = value
        End Set
    End Property
    Public Property event_type() As String
        Get
            Return m_event_type
        End Get
        Set(ByVal value As String)
            m_event_type = value
        End Set
    End Property

    Public Property event_type_id() As String
        Get
            Return m_event_type_id
        End Get
        Set(ByVal value As String)
            m_event_type_id = value
        End Set
    End Property

    Public Property alldayflag_chktype() As String
        Get
            Return m_chk_type
        End Get
        Set(ByVal value As String)
            m_chk_type = value
        End Set
    End Property


    Public Property Duration() As Double
        Get
            Return m_Duration
        End Get
        Set(ByVal value As Double)
            m_Duration = value
        End Set
    End Property



    Public Property user_id() As String
        Get
            Return m_user_id
        End Get
        Set(ByVal value As String)
            m_user_id = value
        End Set
    End Property
    ''' <summary>
    ''' Held as text, although getEvents reads the column of the same name only inside the query and
    ''' does not map it.
    ''' </summary>
    Public Property flag_repeating_event() As String
        Get
            Return m_flag_repeating_event
        End Get
        Set(ByVal value As String)
            m_flag_repeating_event = value
        End Set
    End Property

End Class
