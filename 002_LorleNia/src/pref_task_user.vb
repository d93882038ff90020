' Manages pref_task_user rows, each pairing a task id with a user id for one client. Property sets
' fill the fields, and only fields holding a value reach the DataRow. Insert reads the empty
' schema and update reads the row by its id, both over the session connection "cnGlobal", and a
' SqlCommandBuilder writes the change. Delete passes a plain statement to SQLNative.
Imports System.Data.SqlClient
Imports System.Web

Public Class pref_task_user

    Private _ds_pref_task_user As DataSet
    Private _da_pref_task_user As SqlDataAdapter
    Private _cmdBuilder As SqlCommandBuilder
    Private _pref_task_user_id As System.Guid
    Private _pref_task_id As System.Guid
    ''' <summary>
    ''' Guid.Empty means no user. Such a link is inserted with user_id left DBNull, and update won't
    ''' change a stored user back to empty.
    ''' </summary>
    Private _user_id As System.Guid
    Private _ol_client_id As Integer?

    Public Property pref_task_user_id() As System.Guid
        Get
            pref_task_user_id = _pref_task_user_id
        End Get
        Set(Value As System.Guid)
            _pref_task_user_id = Value
        End Set
    End Property
    Public Property pref_task_id() As System.Guid
        Get
            pref_task_id = _pref_task_id
        End Get
        Set(Value As System.Guid)
            _pref_task_id = Value
        End Set
    End Property
    Public Property user_id() As System.Guid
        Get
            user_id = _user_id
        End Get
        Set(Value As System.Guid)
            _user_id = Value
        End Set
    End Property
    ''' <summary>
    ''' Reading before any set fails, because the empty Integer? cannot convert to Integer.
    ''' </summary>
    Public Property ol_client_id() As Integer
        Get
            ol_client_id = _ol_client_id
        End Get
        Set(Value As Integer)
            _ol_client_id = Value
        End Set
    End Property

    Public Sub New()
        fpSetVariableToNothing()

    End Sub

    ''' <summary>
    ''' These markers (Guid.Empty, no value) are what insert and update skip, so a new instance
    ''' writes nothing the caller didn't set.
    ''' </summary>
    Private Sub fpSetVariableToNothing()
        _pref_task_user_id = Nothing
        _pref_task_id = Nothing
        _user_id = Nothing
        _ol_client_id = Nothing

    End Sub

    Public Function Insert_pref_task_user() As Boolean

        ' No row satisfies 1=2, so Fill brings back only the column layout for NewRow.
        _da_pref_task_user = New SqlDataAdapter("SELECT * FROM pref_task_user WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_pref_task_user = New DataSet
        _da_pref_task_user.Fill(_ds_pref_task_user)
        ' The builder must exist before Update, because it derives the INSERT from this SELECT.
        _cmdBuilder = New SqlCommandBuilder(_da_pref_task_user)
        Dim row_ As DataRow
        row_ = _ds_pref_task_user.Tables(0).NewRow
        row_.BeginEdit()
        If _pref_task_user_id <> Nothing Then
            row_("pref_task_user_id") = _pref_task_user_id
        End If
        If _pref_task_id <> Nothing Then
            row_("pref_task_id") = _pref_task_id
        End If
        If _user_id <> Nothing Then
            row_("user_id") = _user_id
        End If
        If _ol_client_id.HasValue Then
            row_("ol_client_id") = _ol_client_id
        End If

        row_.EndEdit()
        _ds_pref_task_user.Tables(0).Rows.Add(row_)
        ' The Added row becomes one INSERT. A failure is thrown rather than returned as False.
        _da_pref_task_user.Update(_ds_pref_task_user)

        Return True
    End Function

    Public Function Update_pref_task_user(ByVal p_id As System.Guid) As Boolean

        ' The id is quoted into the SELECT, and only the first matching row is edited.
        _da_pref_task_user = New SqlDataAdapter("SELECT * FROM pref_task_user WHERE pref_task_user_id = '" & p_id.ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_pref_task_user = New DataSet
        _da_pref_task_user.Fill(_ds_pref_task_user)
        _cmdBuilder = New SqlCommandBuilder(_da_pref_task_user)
        Dim row_ As DataRow

        ' When no link row has this id, the method returns False without writing.
        If _ds_pref_task_user.Tables(0).Rows.Count = 0 Then
            Return False
        Else
            row_ = _ds_pref_task_user.Tables(0).Rows(0)
            row_.BeginEdit()
            If _pref_task_user_id <> Nothing Then
                row_("pref_task_user_id") = _pref_task_user_id
            End If
            ' Setting pref_task_id or user_id repoints the existing link. Unset fields keep their
            ' stored values.
            If _pref_task_id <> Nothing Then
                row_("pref_task_id") = _pref_task_id
            End If
            If _user_id <> Nothing Then
                row_("user_id") = _user_id
            End If
            If _ol_client_id.HasValue Then
                row_("ol_client_id") = _ol_client_id
            End If

            row_.EndEdit()
            ' The generated UPDATE locates the row by the values read in Fill.
            _da_pref_task_user.Update(_ds_pref_task_user)
            Return True
        End If

    End Function

    Public Function Delete_pref_task_user(ByVal p_id As System.Guid) As Boolean
        Dim v_sql As String
        Dim v_native As SQLNative
        v_sql = "DELETE FROM pref_task_user WHERE pref_task_user_id = '" & p_id.ToString & "';"
        v_native = New SQLNative
        ' The Boolean result is ExecuteSql's own return value for this statement.
        Return v_native.ExecuteSql(v_sql, False)
    End Function

End Class
