' Maps one row of the accounting table onto an object whose fields act as a sparse set of column
' values. Callers set properties, then call insert or update. Insert loads the table's empty
' schema and update loads the target row, both through a SqlDataAdapter on the connection stored
' in the ASP.NET session under "cnGlobal". Only the fields that hold a value are copied into the
' row, and a SqlCommandBuilder produces the SQL that writes it. Delete skips the adapter and
' passes its own statement to SQLNative.
Imports System.Data.SqlClient
Imports System.Web

Public Class accounting

    ''' <summary>
    ''' The dataset, adapter and builder are rebuilt by every insert or update call, so nothing from
    ''' an earlier call is reused.
    ''' </summary>
    Private _ds_accounting As DataSet
    Private _da_accounting As SqlDataAdapter
    Private _cmdBuilder As SqlCommandBuilder
    Private _accounting_id As System.Guid
    ''' <summary>
    ''' A nullable field marks "not set" by having no value. After any property set, HasValue is
    ''' true even for 0, so a 0 is written while a never-set field is skipped.
    ''' </summary>
    Private _ol_client_id As Integer?
    Private _account_memo_format As String
    Private _account_name_format As String
    Private _account_name_format_sample As String
    Private _unlock_accounting_process As Integer?
    Private _use_qbooks_sync As Integer?
    Private _export_type As String
    Private _qblinkid As String

    Public Property accounting_id() As System.Guid
        Get
            accounting_id = _accounting_id
        End Get
        Set(Value As System.Guid)
            _accounting_id = Value
        End Set
    End Property
    ''' <summary>
    ''' The getter converts the nullable back to Integer, so reading it before any set fails: an
    ''' empty nullable has no value to convert.
    ''' </summary>
    Public Property ol_client_id() As Integer
        Get
            ol_client_id = _ol_client_id
        End Get
        Set(Value As Integer)
            _ol_client_id = Value
        End Set
    End Property
    Public Property account_memo_format() As String
        Get
            account_memo_format = _account_memo_format
        End Get
        Set(Value As String)
            _account_memo_format = Value
        End Set
    End Property
    Public Property account_name_format() As String
        Get
            account_name_format = _account_name_format
        End Get
        Set(Value As String)
            _account_name_format = Value
        End Set
    End Property
    Public Property account_name_format_sample() As String
        Get
            account_name_format_sample = _account_name_format_sample
        End Get
        Set(Value As String)
            _account_name_format_sample = Value
        End Set
    End Property
    Public Property unlock_accounting_process() As Integer
        Get
            unlock_accounting_process = _unlock_accounting_process
        End Get
        Set(Value As Integer)
            _unlock_accounting_process = Value
        End Set
    End Property
    Public Property use_qbooks_sync() As Integer
        Get
            use_qbooks_sync = _use_qbooks_sync
        End Get
        Set(Value As Integer)
            _use_qbooks_sync = Value
        End Set
    End Property
    Public Property export_type() As String
        Get
            export_type = _export_type
        End Get
        Set(Value As String)
            _export_type = Value
        End Set
    End Property
    Public Property qblinkid() As String
        Get
            qblinkid = _qblinkid
        End Get
        Set(Value As String)
            _qblinkid = Value
        End Set
    End Property

    ''' <summary>
    ''' Starting from all-unset fields is what lets insert and update write only the columns the
    ''' caller touched.
    ''' </summary>
    Public Sub New()
        fpSetVariableToNothing()

    End Sub

    ''' <summary>
    ''' Each field gets the marker that insert and update test for: Guid.Empty for the Guid, no
    ''' value for the nullables, Nothing for the strings.
    ''' </summary>
    Private Sub fpSetVariableToNothing()
        _accounting_id = Nothing
        _ol_client_id = Nothing
        _account_memo_format = Nothing
        _account_name_format = Nothing
        _account_name_format_sample = Nothing
        _unlock_accounting_process = Nothing
        _use_qbooks_sync = Nothing
        _export_type = Nothing
        _qblinkid = Nothing

    End Sub

    Public Function Insert_accounting() As Boolean

        ' WHERE 1=2 matches no row, so Fill returns an empty table that still has every accounting
        ' column. NewRow then gets the right schema without reading any data.
        _da_accounting = New SqlDataAdapter("SELECT * FROM accounting WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_accounting = New DataSet
        _da_accounting.Fill(_ds_accounting)
        ' The builder attaches to the adapter and derives its INSERT from the SELECT above, so it
        ' must exist before Update runs.
        _cmdBuilder = New SqlCommandBuilder(_da_accounting)
        Dim row_ As DataRow
        row_ = _ds_accounting.Tables(0).NewRow
        row_.BeginEdit()
        ' For a Guid, Nothing is Guid.Empty, so an empty id is skipped and that column stays
        ' DBNull in the new row.
        If _accounting_id <> Nothing Then
            row_("accounting_id") = _accounting_id
        End If
        If _ol_client_id.HasValue Then
            row_("ol_client_id") = _ol_client_id
        End If
        If _account_memo_format IsNot Nothing Then
            row_("account_memo_format") = _account_memo_format
        End If
        If _account_name_format IsNot Nothing Then
            row_("account_name_format") = _account_name_format
        End If
        If _account_name_format_sample IsNot Nothing Then
            row_("account_name_format_sample") = _account_name_format_sample
        End If
        If _unlock_accounting_process.HasValue Then
            row_("unlock_accounting_process") = _unlock_accounting_process
        End If
        If _use_qbooks_sync.HasValue Then
            row_("use_qbooks_sync") = _use_qbooks_sync
        End If
        If _export_type IsNot Nothing Then
            row_("export_type") = _export_type
        End If
        If _qblinkid IsNot Nothing Then
            row_("qblinkid") = _qblinkid
        End If

        row_.EndEdit()
        _ds_accounting.Tables(0).Rows.Add(row_)
        ' The single Added row is sent as an INSERT. A database error is thrown rather than
        ' returned, so True is reached only after Update completes.
        _da_accounting.Update(_ds_accounting)

        Return True
    End Function

    Public Function Update_accounting(ByVal p_id As System.Guid) As Boolean

        ' p_id.ToString gives the hyphenated 36-character form, which is quoted here as a string
        ' literal. If several rows match, only the first is edited below.
        _da_accounting = New SqlDataAdapter("SELECT * FROM accounting WHERE accounting_id = '" & p_id.ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_accounting = New DataSet
        _da_accounting.Fill(_ds_accounting)
        _cmdBuilder = New SqlCommandBuilder(_da_accounting)
        Dim row_ As DataRow

        ' When no row matches, the method returns False and nothing is written.
        If _ds_accounting.Tables(0).Rows.Count = 0 Then
            Return False
        Else
            row_ = _ds_accounting.Tables(0).Rows(0)
            row_.BeginEdit()
            ' Only set fields overwrite columns. For example, with only account_memo_format set,
            ' every other column keeps the value Fill read and just that one changes. A column
            ' therefore can't be cleared to NULL through this method.
            If _accounting_id <> Nothing Then
                row_("accounting_id") = _accounting_id
            End If
            If _ol_client_id.HasValue Then
                row_("ol_client_id") = _ol_client_id
            End If
            If _account_memo_format IsNot Nothing Then
                row_("account_memo_format") = _account_memo_format
            End If
            If _account_name_format IsNot Nothing Then
                row_("account_name_format") = _account_name_format
            End If
            If _account_name_format_sample IsNot Nothing Then
                row_("account_name_format_sample") = _account_name_format_sample
            End If
            If _unlock_accounting_process.HasValue Then
                row_("unlock_accounting_process") = _unlock_accounting_process
            End If
            If _use_qbooks_sync.HasValue Then
                row_("use_qbooks_sync") = _use_qbooks_sync
            End If
            If _export_type IsNot Nothing Then
                row_("export_type") = _export_type
            End If
            If _qblinkid IsNot Nothing Then
                row_("qblinkid") = _qblinkid
            End If

            row_.EndEdit()
            ' The builder's UPDATE identifies the row by the values Fill read, so a key changed
            ' above is still matched under its old value.
            _da_accounting.Update(_ds_accounting)
            Return True
        End If

    End Function

    Public Function Delete_accounting(ByVal p_id As System.Guid) As Boolean
        Dim v_sql As String
        Dim v_native As SQLNative
        v_sql = "DELETE FROM accounting WHERE accounting_id = '" & p_id.ToString & "';"
        v_native = New SQLNative
        ' No schema is loaded here, and the Boolean comes straight from ExecuteSql.
        Return v_native.ExecuteSql(v_sql, False)
    End Function

End Class
