' Holds one user_sync_options row, which stores a user's sync settings and last-sync times, and
' writes it through ADO.NET. It also has a shared helper that deletes single sync records. The
' instance path follows the other row classes: callers set properties, then call
' Insert_user_sync_options or Update_user_sync_options. Each opens an adapter on the session
' connection cnGlobal and copies into the row only the fields that have values; Update differs
' only for the three last-sync dates. Delete_user_sync_options runs a plain DELETE through
' SQLNative. gf_DeleteUserSyncRecord is Shared, uses its own connection built from SQLNative's
' connection string, and reads no instance state.
Imports System.Data.SqlClient
Imports System.Web

Public Class user_sync_options

    ''' <summary>
    ''' The dataset, adapter and command builder are rebuilt by every Insert or Update call and kept
    ''' in fields afterwards. No other member reads them.
    ''' </summary>
    Private _ds_user_sync_options As DataSet
    Private _da_user_sync_options As SqlDataAdapter
    Private _cmdBuilder As SqlCommandBuilder

    Private _user_sync_options_id As Guid
    Private _mac_contacts_client As String
    Private _mac_events_client As String
    Private _mac_tasks_client As String
    ''' <summary>
    ''' Each Integer? field pairs with an Integer property whose setter always stores a value.
    ''' Nothing here therefore means only that the property was never set, and that is what keeps
    ''' the column out of an Insert or Update.
    ''' </summary>
    Private _email_show_new_message As Integer?
    Private _email_signature As String
    Private _email_signature_type As String
    Private _outlook_folder As String
    Private _personal_mail_folder As String
    Private _sync_contacts_flag As Integer?
    Private _sync_emails_flag As Integer?
    Private _sync_events_flag As Integer?
    Private _sync_tasks_flag As Integer?
    Private _use_sync_flag As Integer?
    Private _ol_client_id As Integer?
    Private _email_default_type As String
    Private _mac_email_client As String
    Private _days_to_sync As Integer?
    Private _pc_client As String
    Private _sync_folder As String
    ''' <summary>
    ''' The three last-sync dates are Date? in both the field and the property. Unlike the
    ''' Integer-backed fields, a caller can assign Nothing to them explicitly.
    ''' </summary>
    Private _last_sync_contacts As Date?
    Private _last_sync_events As Date?
    Private _last_sync_emails As Date?
    Private _flag_attachments_orig As Integer?
    Private _flag_attachments_encoded As Integer?
    ''' <summary>
    ''' A Guid, so its unset value is Guid.Empty, and Insert and Update never write that value.
    ''' </summary>
    Private _user_id As Guid
    Private _qblinkid As String
    Private _flag_upload_attachment_on_server As Integer?
    Private _flag_auto_sync_emails As Integer?

    Public Sub New()
        ' Call init routine. This clears variables
        fpSetVariableToNothing()
    End Sub

    Public Property user_sync_options_id() As Guid
        Get
            Return _user_sync_options_id
        End Get
        Set(value As Guid)
            _user_sync_options_id = value
        End Set
    End Property

    Public Property mac_contacts_client() As String
        Get
            Return _mac_contacts_client
        End Get
        Set(value As String)
            _mac_contacts_client = value
        End Set
    End Property

    Public Property mac_events_client() As String
        Get
            Return _mac_events_client
        End Get
        Set(value As String)
            _mac_events_client = value
        End Set
    End Property

    Public Property mac_tasks_client() As String
        Get
            Return _mac_tasks_client
        End Get
        Set(value As String)
            _mac_tasks_client = value
        End Set
    End Property

    Public Property email_show_new_message() As Integer
        Get
            Return _email_show_new_message
        End Get
        Set(value As Integer)
            _email_show_new_message = value
        End Set
    End Property

    Public Property email_signature() As String
        Get
            Return _email_signature
        End Get
        Set(value As String)
            _email_signature = value
        End Set
    End Property

    Public Property email_signature_type() As String
        Get
            Return _email_signature_type
        End Get
        Set(value As String)
            _email_signature_type = value
        End Set
    End Property

    Public Property outlook_folder() As String
        Get
            Return _outlook_folder
        End Get
        Set(value As String)
            _outlook_folder = value
        End Set
    End Property

    Public Property personal_mail_folder() As String
        Get
            Return _personal_mail_folder
        End Get
        Set(value As String)
            _personal_mail_folder = value
        End Set
    End Property

    Public Property sync_contacts_flag() As Integer
        Get
            Return _sync_contacts_flag
        End Get
        Set(value As Integer)
            _sync_contacts_flag = value
        End Set
    End Property

    Public Property sync_emails_flag() As Integer
        Get
            Return _sync_emails_flag
        End Get
        Set(value As Integer)
            _sync_emails_flag = value
        End Set
    End Property

    Public Property sync_events_flag() As Integer
        Get
            Return _sync_events_flag
        End Get
        Set(value As Integer)
            _sync_events_flag = value
        End Set
    End Property

    Public Property sync_tasks_flag() As Integer
        Get
            Return _sync_tasks_flag
        End Get
        Set(value As Integer)
            _sync_tasks_flag = value
        End Set
    End Property

    Public Property use_sync_flag() As Integer
        Get
            Return _use_sync_flag
        End Get
        Set(value As Integer)
            _use_sync_flag = value
        End Set
    End Property

    Public Property ol_client_id() As Integer
        Get
            Return _ol_client_id
        End Get
        Set(value As Integer)
            _ol_client_id = value
        End Set
    End Property

    Public Property email_default_type() As String
        Get
            Return _email_default_type
        End Get
        Set(value As String)
            _email_default_type = value
        End Set
    End Property

    Public Property mac_email_client() As String
        Get
            Return _mac_email_client
        End Get
        Set(value As String)
            _mac_email_client = value
        End Set
    End Property

    Public Property days_to_sync() As Integer
        Get
            Return _days_to_sync
        End Get
        Set(value As Integer)
            _days_to_sync = value
        End Set
    End Property

    Public Property pc_client() As String
        Get
            Return _pc_client
        End Get
        Set(value As String)
            _pc_client = value
        End Set
    End Property

    Public Property sync_folder() As String
        Get
            Return _sync_folder
        End Get
        Set(value As String)
            _sync_folder = value
        End Set
    End Property

    ''' <summary>
    ''' Assigning Nothing here, or never setting it, makes Update store DBNull in
    ''' last_sync_contacts, while Insert just leaves the column at the new row's default.
    ''' </summary>
    Public Property last_sync_contacts() As Date?
        Get
            Return _last_sync_contacts
        End Get
        Set(value As Date?)
            _last_sync_contacts = value
        End Set
    End Property

    Public Property last_sync_events() As Date?
        Get
            Return _last_sync_events
        End Get
        Set(value As Date?)
            _last_sync_events = value
        End Set
    End Property

    Public Property last_sync_emails() As Date?
        Get
            Return _last_sync_emails
        End Get
        Set(value As Date?)
            _last_sync_emails = value
        End Set
    End Property

    Public Property flag_attachments_orig() As Integer
        Get
            Return _flag_attachments_orig
        End Get
        Set(value As Integer)
            _flag_attachments_orig = value
        End Set
    End Property

    Public Property flag_attachments_encoded() As Integer
        Get
            Return _flag_attachments_encoded
        End Get
        Set(value As Integer)
            _flag_attachments_encoded = value
        End Set
    End Property

    Public Property user_id() As Guid
        Get
            Return _user_id
        End Get
        Set(value As Guid)
            _user_id = value
        End Set
    End Property

    Public Property qblinkid() As String
        Get
            Return _qblinkid
        End Get
        Set(value As String)
            _qblinkid = value
        End Set
    End Property

    Public Property flag_upload_attachment_on_server() As Integer
        Get
            Return _flag_upload_attachment_on_server
        End Get
        Set(value As Integer)
            _flag_upload_attachment_on_server = value
        End Set
    End Property

    Public Property flag_auto_sync_emails() As Integer
        Get
            Return _flag_auto_sync_emails
        End Get
        Set(value As Integer)
            _flag_auto_sync_emails = value
        End Set
    End Property

    ''' <summary>
    ''' Called only by the constructor, this puts all 29 fields in their unset state: Guid.Empty for
    ''' the two Guids and Nothing for the rest. A new object therefore writes nothing except what
    ''' the caller assigns.
    ''' </summary>
    Private Sub fpSetVariableToNothing()
        ' This Sub simply sets all the variables to Nothing
        _user_sync_options_id = Nothing
        _mac_contacts_client = Nothing
        _mac_events_client = Nothing
        _mac_tasks_client = Nothing
        _email_show_new_message = Nothing
        _email_signature = Nothing
        _email_signature_type = Nothing
        _outlook_folder = Nothing
        _personal_mail_folder = Nothing
        _sync_contacts_flag = Nothing
        _sync_emails_flag = Nothing
        _sync_events_flag = Nothing
        _sync_tasks_flag = Nothing
        _use_sync_flag = Nothing
        _ol_client_id = Nothing
        _email_default_type = Nothing
        _mac_email_client = Nothing
        _days_to_sync = Nothing
        _pc_client = Nothing
        _sync_folder = Nothing
        _last_sync_contacts = Nothing
        _last_sync_events = Nothing
        _last_sync_emails = Nothing
        _flag_attachments_orig = Nothing
        _flag_attachments_encoded = Nothing
        _user_id = Nothing
        _qblinkid = Nothing
        _flag_upload_attachment_on_server = Nothing
        _flag_auto_sync_emails = Nothing

    End Sub

    ''' <summary>
    ''' Returns True once Update has run; failures come out as exceptions from Fill or Update, not
    ''' as False. Requires HttpContext.Current with a session that holds a SqlConnection under
    ''' cnGlobal.
    ''' </summary>
    Public Function Insert_user_sync_options() As Boolean
        'Inserts a new record, using the data provided when the object was instantiated.
        _da_user_sync_options = New SqlDataAdapter("SELECT * FROM user_sync_options WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_user_sync_options = New DataSet
        ' The WHERE 1=2 query returns no rows, so this loads only the column layout. NewRow then
        ' matches the table, and the builder attached next can derive the INSERT from the same
        ' SELECT.
        _da_user_sync_options.Fill(_ds_user_sync_options)
        _cmdBuilder = New SqlCommandBuilder(_da_user_sync_options)

        ' NewRow starts with every column at its default, and the lines below overwrite only those
        ' whose field was set. For example, a new object with only user_id and days_to_sync = 30
        ' inserts a row in which this code fills just those two columns.
        Dim newRow As DataRow = _ds_user_sync_options.Tables(0).NewRow
        newRow.BeginEdit()
        If Not _user_sync_options_id = Nothing Then newRow("user_sync_options_id") = _user_sync_options_id
        If Not _mac_contacts_client Is Nothing Then newRow("mac_contacts_client") = _mac_contacts_client
        If Not _mac_events_client Is Nothing Then newRow("mac_events_client") = _mac_events_client
        If Not _mac_tasks_client Is Nothing Then newRow("mac_tasks_client") = _mac_tasks_client
        If Not _email_show_new_message Is Nothing Then newRow("email_show_new_message") = _email_show_new_message
        If Not _email_signature Is Nothing Then newRow("email_signature") = _email_signature
        If Not _email_signature_type Is Nothing Then newRow("email_signature_type") = _email_signature_type
        If Not _outlook_folder Is Nothing Then newRow("outlook_folder") = _outlook_folder
        If Not _personal_mail_folder Is Nothing Then newRow("personal_mail_folder") = _personal_mail_folder
        If Not _sync_contacts_flag Is Nothing Then newRow("sync_contacts_flag") = _sync_contacts_flag
        If Not _sync_emails_flag Is Nothing Then newRow("sync_emails_flag") = _sync_emails_flag
        If Not _sync_events_flag Is Nothing Then newRow("sync_events_flag") = _sync_events_flag
        If Not _sync_tasks_flag Is Nothing Then newRow("sync_tasks_flag") = _sync_tasks_flag
        If Not _use_sync_flag Is Nothing Then newRow("use_sync_flag") = _use_sync_flag
        If Not _ol_client_id Is Nothing Then newRow("ol_client_id") = _ol_client_id
        If Not _email_default_type Is Nothing Then newRow("email_default_type") = _email_default_type
        If Not _mac_email_client Is Nothing Then newRow("mac_email_client") = _mac_email_client
        If Not _days_to_sync Is Nothing Then newRow("days_to_sync") = _days_to_sync
        If Not _pc_client Is Nothing Then newRow("pc_client") = _pc_client
        If Not _sync_folder Is Nothing Then newRow("sync_folder") = _sync_folder
        ' On insert, an unset date is simply skipped and the row's default stays, unlike Update,
        ' which writes DBNull for it.
        If Not _last_sync_contacts Is Nothing Then newRow("last_sync_contacts") = _last_sync_contacts
        If Not _last_sync_events Is Nothing Then newRow("last_sync_events") = _last_sync_events
        If Not _last_sync_emails Is Nothing Then newRow("last_sync_emails") = _last_sync_emails
        If Not _flag_attachments_orig Is Nothing Then newRow("flag_attachments_orig") = _flag_attachments_orig
        If Not _flag_attachments_encoded Is Nothing Then newRow("flag_attachments_encoded") = _flag_attachments_encoded
        If Not _user_id = Nothing Then newRow("user_id") = _user_id
        If Not _qblinkid Is Nothing Then newRow("qblinkid") = _qblinkid
        If Not _flag_upload_attachment_on_server Is Nothing Then newRow("flag_upload_attachment_on_server") = _flag_upload_attachment_on_server
        If Not _flag_auto_sync_emails Is Nothing Then newRow("flag_auto_sync_emails") = _flag_auto_sync_emails
        newRow.EndEdit()
        _ds_user_sync_options.Tables(0).Rows.Add(newRow)
        ' Update sends one INSERT for the single Added row, using the command the builder produces
        ' from the adapter's SELECT.
        _da_user_sync_options.Update(_ds_user_sync_options)

        Return True
    End Function

    ''' <summary>
    ''' Returns False without writing when no row has the id p_id. Otherwise it edits the first
    ''' matching row, and properties left unset keep their stored values, except the three last-sync
    ''' dates: left unset, they are cleared, so that the next sync starts afresh.
    ''' </summary>
    Public Function Update_user_sync_options(ByVal p_id As Guid) As Boolean
        'Updates an existing row, using the unique identifier of p_id, using the properties which have been set for this object.
        _da_user_sync_options = New SqlDataAdapter("SELECT * FROM user_sync_options WHERE user_sync_options_id = '" & p_id.ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        ' Each call builds a new adapter and dataset, so nothing from an earlier Insert or Update
        ' is reused. The builder must be attached to this adapter before Update so that the
        ' changed row has an UPDATE command.
        _ds_user_sync_options = New DataSet
        _da_user_sync_options.Fill(_ds_user_sync_options)
        _cmdBuilder = New SqlCommandBuilder(_da_user_sync_options)

        ' When p_id matches no row, Fill leaves Tables(0) empty, and False returns before anything
        ' is sent to the database.
        If _ds_user_sync_options.Tables(0).Rows.Count = 0 Then
            Return False
        Else
            ' Only the first row returned is edited, even if the SELECT brought back more.
            Dim newRow As DataRow = _ds_user_sync_options.Tables(0).Rows(0)
            newRow.BeginEdit()
            ' Fields are copied in the same order and with the same tests as in Insert. A
            ' non-empty user_sync_options_id is written into the row as well, so it can change the
            ' row's id.
            If Not _user_sync_options_id = Nothing Then newRow("user_sync_options_id") = _user_sync_options_id
            If Not _mac_contacts_client Is Nothing Then newRow("mac_contacts_client") = _mac_contacts_client
            If Not _mac_events_client Is Nothing Then newRow("mac_events_client") = _mac_events_client
            If Not _mac_tasks_client Is Nothing Then newRow("mac_tasks_client") = _mac_tasks_client
            If Not _email_show_new_message Is Nothing Then newRow("email_show_new_message") = _email_show_new_message
            If Not _email_signature Is Nothing Then newRow("email_signature") = _email_signature
            If Not _email_signature_type Is Nothing Then newRow("email_signature_type") = _email_signature_type
            If Not _outlook_folder Is Nothing Then newRow("outlook_folder") = _outlook_folder
            If Not _personal_mail_folder Is Nothing Then newRow("personal_mail_folder") = _personal_mail_folder
            If Not _sync_contacts_flag Is Nothing Then newRow("sync_contacts_flag") = _sync_contacts_flag
            If Not _sync_emails_flag Is Nothing Then newRow("sync_emails_flag") = _sync_emails_flag
            If Not _sync_events_flag Is Nothing Then newRow("sync_events_flag") = _sync_events_flag
            If Not _sync_tasks_flag Is Nothing Then newRow("sync_tasks_flag") = _sync_tasks_flag
            If Not _use_sync_flag Is Nothing Then newRow("use_sync_flag") = _use_sync_flag
            If Not _ol_client_id Is Nothing Then newRow("ol_client_id") = _ol_client_id
            If Not _email_default_type Is Nothing Then newRow("email_default_type") = _email_default_type
            If Not _mac_email_client Is Nothing Then newRow("mac_email_client") = _mac_email_client
            If Not _days_to_sync Is Nothing Then newRow("days_to_sync") = _days_to_sync
            If Not _pc_client Is Nothing Then newRow("pc_client") = _pc_client
            If Not _sync_folder Is Nothing Then newRow("sync_folder") = _sync_folder
            ' These three lines always assign, either the date or DBNull.Value. Example: an object
            ' with only sync_folder set stores the new folder and also leaves null in all three
            ' date columns, whatever they held before.
            If _last_sync_contacts Is Nothing Then newRow("last_sync_contacts") = DBNull.Value Else newRow("last_sync_contacts") = _last_sync_contacts
            If _last_sync_events Is Nothing Then newRow("last_sync_events") = DBNull.Value Else newRow("last_sync_events") = _last_sync_events
            If _last_sync_emails Is Nothing Then newRow("last_sync_emails") = DBNull.Value Else newRow("last_sync_emails") = _last_sync_emails

            ' The remaining columns return to the rule of writing only values that are set, so an
            ' unset flag keeps its stored value.
            If Not _flag_attachments_orig Is Nothing Then newRow("flag_attachments_orig") = _flag_attachments_orig
            If Not _flag_attachments_encoded Is Nothing Then newRow("flag_attachments_encoded") = _flag_attachments_encoded
            If Not _user_id = Nothing Then newRow("user_id") = _user_id
            If Not _qblinkid Is Nothing Then newRow("qblinkid") = _qblinkid
            If Not _flag_upload_attachment_on_server Is Nothing Then newRow("flag_upload_attachment_on_server") = _flag_upload_attachment_on_server
            If Not _flag_auto_sync_emails Is Nothing Then newRow("flag_auto_sync_emails") = _flag_auto_sync_emails
            newRow.EndEdit()
            ' The edited row is Modified, so Update sends a single UPDATE for it. Fields that were
            ' never set still go back with the values Fill read.
            _da_user_sync_options.Update(_ds_user_sync_options)
            Return True
        End If
    End Function

    Public Function Delete_user_sync_options(ByVal p_id As Guid) As Boolean
        'Deletes an existing row, using the unique identifier of p_id.
        Dim p_sSQL As String
        p_sSQL = "DELETE FROM user_sync_options WHERE user_sync_options_id = '" & p_id.ToString & "';"


        Dim objData As New SQLNative
        ' The result comes straight from SQLNative.ExecuteSql, with no check added here.
        Return objData.ExecuteSql(p_sSQL, False)

    End Function

    ''' <summary>
    ''' The values select the sync table in gf_DeleteUserSyncRecord. Contact is 0, the enum's
    ''' default, and that method treats any value other than Email or Event as Contact.
    ''' </summary>
    Public Enum SyncRecordType
        Contact = 0
        [Event] = 1
        Email = 2
    End Enum

    ''' <summary>
    ''' Deletes one row from the sync table chosen by stype and returns the number of rows affected.
    ''' It returns 0 when anything throws, including a recordid that does not parse, so a failure
    ''' and a missing row give the same result.
    ''' </summary>
    Public Shared Function gf_DeleteUserSyncRecord(ByVal stype As SyncRecordType, _
                                                  ByVal userid As Guid, _
                                                   ByVal recordid As String, _
                                                   ByVal sync_id_outlook As String) As Integer

        Try
            ' Uses a separate connection built from SQLNative's connection string rather than the
            ' session's cnGlobal. Using closes it on every path, including the Return inside the
            ' block.
            Using cnOL As New SqlClient.SqlConnection(New SQLNative().ConnectionString)
                ' A freshly created connection is always Closed, so this branch always opens it.
                If cnOL.State = ConnectionState.Closed Then
                    cnOL.Open()
                End If

                Dim cmdSync As New SqlCommand
                cmdSync = cnOL.CreateCommand
                ' The contact table is the starting value; Select Case replaces it only for Email
                ' and Event, so Contact and any other value stay on user_sync_contact.
                Dim syncTableName As String = "user_sync_contact"
                Select Case stype
                    Case SyncRecordType.Email
                        syncTableName = "User_Sync_Email"
                    Case SyncRecordType.Event
                        syncTableName = "user_sync_event"

                End Select

                ' The id column follows from the table name: user_sync_contact gives contact_id,
                ' user_sync_event gives event_id, and anything else, which here can only be
                ' User_Sync_Email, gives email_id. Example: Email gives "delete from
                ' User_Sync_Email where email_id=@email_id".
                Dim idField As String = If(syncTableName = "user_sync_contact", "contact_id", If(syncTableName = "user_sync_event", "event_id", "email_id"))
                With cmdSync
                    ' Table and column names come only from the fixed strings above, and the
                    ' record's id is passed as a parameter, not as text in the SQL.
                    .CommandText = "delete from " & syncTableName & " where " & idField & "=@" & idField
                    .CommandType = CommandType.Text
                    .Transaction = Nothing
                End With


                ' Event ids are integers, and the other two types use Guids. Example: Event with
                ' "42" binds Int 42. Contact with "42" fails in Guid.Parse, and the Catch turns
                ' that failure into 0.
                If stype = SyncRecordType.Event Then
                    cmdSync.Parameters.Add(New System.Data.SqlClient.SqlParameter("@" & idField, SqlDbType.Int)).Value = Integer.Parse(recordid)
                Else
                    cmdSync.Parameters.Add(New System.Data.SqlClient.SqlParameter("@" & idField, SqlDbType.UniqueIdentifier)).Value = System.Guid.Parse(recordid)

                End If

                ' ExecuteNonQuery returns the count of deleted rows, which is 0 when no row had
                ' that id.
                Return cmdSync.ExecuteNonQuery()
            End Using

        Catch ex As Exception
            ' Any exception, whether from opening the connection, parsing recordid or running the
            ' delete, ends here as 0, and the exception itself is discarded.
            Return 0
        End Try


    End Function
End Class
