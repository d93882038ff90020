' Holds one event attendee's values and writes them to Event_Attendee as a new row, refusing
' people already on the event. The constructor loads the Event_Attendee column layout into an
' empty DataTable, using an adapter on the connection from clsEvents. A command builder then
' derives the insert from that select. Callers set the properties and call
' Insert_AssignProjectContactstoAsAttendee, which first asks CheckExisting_EventAttendee whether
' the person is listed. That check runs on a connection taken from session state, not on the
' adapter's connection. Passing "Team" switches both steps from contact ids to user ids.
Imports System.Web
Imports System.Data.SqlClient
Public Class clsEvent_Attendees
    ''' <summary>
    ''' The adapter, table and builder live as long as the instance, so every insert adds its row to
    ''' the same table. After a successful Update, earlier rows stay there as unchanged and are not
    ''' sent again.
    ''' </summary>
    Dim _da_AssignProjectConatctsAsEventAttendee As SqlDataAdapter = Nothing
    Dim _dt_AssignProjectConatctsAsEventAttendee As DataTable = Nothing
    Dim _cb_AssignProjectConatctsAsEventAttendee As SqlCommandBuilder = Nothing
    Dim _Connection As SqlConnection = Nothing
    Private Shared cnSrc As SqlConnection

    Private _Event_id_Attendee As Integer
    Private _Event_User_id_Attendee As String
    Private _contact_id_Attendee As String
    Private _description_Attendee As String
    Private _clc_user_name_Attendee As String
    Private _ol_client_id_Attendee As String
    Private _clc_event_conflict_Attendee As String

    ''' <summary>
    ''' The schema is fetched at once, so clsEvents.Connection must be usable when the object is
    ''' created. Fill opens a closed connection itself and closes it again afterwards.
    ''' </summary>
    Public Sub New()
        _Connection = clsEvents.Connection
        _Connection = _Connection
        _dt_AssignProjectConatctsAsEventAttendee = New DataTable()
        ' WHERE 1=2 matches no row, so Fill yields the Event_Attendee columns with zero rows. The
        ' builder later derives its INSERT from this select.
        Get_EventAttendeeTable_Schema("SELECT * FROM Event_Attendee WHERE 1=2")
    End Sub

    Public Property Event_id_Attendee() As Integer
        Get
            Return _Event_id_Attendee
        End Get
        Set(ByVal value As Integer)
            _Event_id_Attendee = value
        End Set
    End Property

    Public Property user_id_Attendee() As String
        Get
            Return _Event_User_id_Attendee
        End Get
        Set(ByVal value As String)
            _Event_User_id_Attendee = value
        End Set
    End Property

    Public Property contact_id_Attendee() As String
        Get
            Return _contact_id_Attendee
        End Get
        Set(ByVal value As String)
            _contact_id_Attendee = value
        End Set
    End Property

    Public Property description_Attendee() As String
        Get
            Return _description_Attendee
        End Get
        Set(ByVal value As String)
            _description_Attendee = value
        End Set
    End Property

    Public Property clc_user_name_Attendee() As String
        Get
            Return _clc_user_name_Attendee
        End Get
        Set(ByVal value As String)
            _clc_user_name_Attendee = value
        End Set
    End Property

    Public Property ol_client_id_Attendee() As String
        Get
            Return _ol_client_id_Attendee
        End Get
        Set(ByVal value As String)
            _ol_client_id_Attendee = value
        End Set
    End Property

    Public Property clc_event_conflict_Attendee() As String
        Get
            Return _clc_event_conflict_Attendee
        End Get
        Set(ByVal value As String)
            _clc_event_conflict_Attendee = value
        End Set
    End Property

    Private Sub Get_EventAttendeeTable_Schema(ByVal sql As String)

        _da_AssignProjectConatctsAsEventAttendee = New SqlDataAdapter(sql, _Connection)
        _da_AssignProjectConatctsAsEventAttendee.Fill(_dt_AssignProjectConatctsAsEventAttendee)
        _cb_AssignProjectConatctsAsEventAttendee = New SqlCommandBuilder(_da_AssignProjectConatctsAsEventAttendee)
        ' OverwriteChanges makes any generated update or delete match rows by key only, instead of
        ' comparing every original value. The inserts done here are not affected.
        _cb_AssignProjectConatctsAsEventAttendee.ConflictOption = ConflictOption.OverwriteChanges
    End Sub

    ''' <summary>
    ''' Returns True only when the row reached the database. False means either that the person is
    ''' already listed or that the insert failed, and callers cannot tell which. A ptable of "Team"
    ''' keys the check on user_id_Attendee and omits contact and description. Any other value,
    ''' including the default "", keys it on contact_id_Attendee.
    ''' </summary>
    Public Function Insert_AssignProjectContactstoAsAttendee(Optional ByVal ptable As String = "") As Boolean
        Dim dr As DataRow
        Dim l_boolExist As Boolean

        If ptable <> "Team" Then
            l_boolExist = CheckExisting_EventAttendee(contact_id_Attendee)
            If l_boolExist = True Then
                Return False
            End If
        Else
            l_boolExist = CheckExisting_EventAttendee(user_id_Attendee, "Team")
            If l_boolExist = True Then
                Return False
            End If
        End If

        dr = _dt_AssignProjectConatctsAsEventAttendee.NewRow()
        Try
            ' Each attendee row gets a fresh Guid key here, so a retry after a failure creates a
            ' different id.
            dr("event_attendee_id") = Guid.NewGuid
            dr("Event_id") = Event_id_Attendee
            ' Optional values are copied only when set. Columns that are not assigned keep the new
            ' row's defaults.
            If Not IsNothing(user_id_Attendee) Then dr("user_id") = user_id_Attendee
            If ptable <> "Team" Then
                dr("contact_id") = contact_id_Attendee
                If Not IsNothing(description_Attendee) Then dr("description") = description_Attendee
            End If
            If Not IsNothing(clc_user_name_Attendee) Then dr("clc_user_name") = clc_user_name_Attendee
            _dt_AssignProjectConatctsAsEventAttendee.Rows.Add(dr)
            ' If Update throws, the pending row is rejected and leaves the table, so the next Update
            ' on this instance does not send it again.
            _da_AssignProjectConatctsAsEventAttendee.Update(_dt_AssignProjectConatctsAsEventAttendee)
            Return True
        Catch ex As Exception
            ' RejectChanges drops only rows still pending. Rows saved by earlier calls on this
            ' instance stay in the table.
            _dt_AssignProjectConatctsAsEventAttendee.RejectChanges()
            Return False
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Counts attendee rows of the current Event_id_Attendee that belong to the given person,
    ''' matching either directly or through the contact table. Example: user U is linked to contact
    ''' C, and the event already has a row with user_id U. Checking contact C joins that row to C,
    ''' the count is 1, and the result is True.
    ''' </summary>
    Public Function CheckExisting_EventAttendee(ByVal pEAID As Object, Optional ByVal ptable As String = "") As Boolean
        Dim l_sql As String
        Try
            ' Doubles single quotes so the id stays inside its quoted literal. A Nothing id throws
            ' here and ends in the catch.
            Dim l_id As String = pEAID.ToString().Replace("'", "''")
            If ptable <> "Team" Then
                l_sql = "SELECT COUNT(*) FROM Event_attendee LEFT JOIN contact " & _
                        "ON Event_attendee.user_id = contact.user_id " & _
                        "WHERE event_id = " & Event_id_Attendee & " AND (contact.contact_id = '" & l_id & "' OR Event_attendee.contact_id = '" & l_id & "')"
            Else
                l_sql = "SELECT COUNT(*) FROM Event_attendee LEFT JOIN contact " & _
                      "ON Event_attendee.contact_id = contact.contact_id " & _
                      "WHERE event_id = " & Event_id_Attendee & " AND (contact.user_id = '" & l_id & "' OR Event_attendee.user_id = '" & l_id & "')"
            End If
            ' The check runs on the session's connection rather than _Connection, so the check and
            ' the insert may use different connections.
            If mdlData.gf_ExecuteQueryScalar(l_sql, CType(HttpContext.Current.Session(""), SqlConnection), "Integer") > 0 Then
                Return True
            End If
            Return False
        Catch ex As Exception
            ' Any error reports "listed", so the caller's insert does not go ahead.
            Return True
        End Try
    End Function
End Class
