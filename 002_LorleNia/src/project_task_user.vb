''' <summary>
''' Maintains project_task_user links between tasks and users. CheckRecExistance tells a caller
''' whether a link still needs adding. Insert and update then write through a SqlDataAdapter on the
''' session connection "cnGlobal", with a SqlCommandBuilder generating the command, and the deletes
''' pass SQL text to SQLNative. The adapter, DataSet and builder fields are replaced on each insert
''' or update call rather than reused. Insert reports any exception as False, while update lets
''' exceptions through and returns False only when the id matches no row.
''' </summary>
Public Class project_task_user
    Private _project_task_user_id As Guid
    Private _task_id As Guid
    Private _user_id As Guid
    ''' <summary>
    ''' This is a plain Int16, so 0 stands for "no client id" and is never written by insert or
    ''' update.
    ''' </summary>
    Private _ol_client_id As Int16
    Private _ds_project_task_user As DataSet
    Private _da_project_task_user As SqlClient.SqlDataAdapter
    Private _cmdBuilder As SqlClient.SqlCommandBuilder

    Public Property project_task_user_id() As Guid
        Get
            Return _project_task_user_id
        End Get
        Set(ByVal Value As Guid)
            _project_task_user_id = Value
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


    Public Property user_id() As Guid
        Get
            Return _user_id
        End Get
        Set(ByVal Value As Guid)
            _user_id = Value
        End Set
    End Property

    Public Property ol_client_id() As Int16
        Get
            Return _ol_client_id
        End Get
        Set(ByVal Value As Int16)
            _ol_client_id = Value
        End Set
    End Property

    ''' <summary>
    ''' True when the task has no link to the user yet, False when it has one: the check-list task
    ''' page's save links a ticked user on True and unlinks an unticked user on False.
    ''' </summary>
    Public Function CheckRecExistance(ByVal t_id As Guid, u_id As Guid) As Boolean
        Dim _sqlStr As String = "Select project_task_user_id from project_task_user where task_id = '" & t_id.ToString & "' AND user_id='" & u_id.ToString & "';"
        Dim sqlNtv As New SQLNative
        ' A scalar that is not Nothing, the id of a matching link, yields False; Nothing yields
        ' True.
        If Not IsNothing(sqlNtv.ExecuteScalar(_sqlStr)) Then
            Return False
        Else
            Return True
        End If
    End Function
    Public Function Insert_project_task_user() As Boolean
        Try

            ' WHERE 1=2 returns no rows, only the table's columns, which gives NewRow its shape
            ' and gives the builder the schema for its INSERT.
            _da_project_task_user = New SqlClient.SqlDataAdapter("SELECT * FROM project_task_user WHERE 1=2;", CType(Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
            _ds_project_task_user = New DataSet()
            _da_project_task_user.Fill(_ds_project_task_user)
            _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_project_task_user)

            'add a new row
            Dim _newRow As DataRow = _ds_project_task_user.Tables(0).NewRow
            _newRow.BeginEdit()
            If _project_task_user_id <> Nothing Then _newRow("project_task_user_id") = _project_task_user_id
            If _task_id <> Nothing Then _newRow("task_id") = _task_id
            If _user_id <> Nothing Then _newRow("user_id") = _user_id
            ' This is skipped when the value is 0, so a row inserted with ol_client_id 0 gets the
            ' column default or DBNull.
            If _ol_client_id <> Nothing Then _newRow("ol_client_id") = _ol_client_id
            _newRow.EndEdit()
            _ds_project_task_user.Tables(0).Rows.Add(_newRow)

            _da_project_task_user.Update(_ds_project_task_user)
            Insert_project_task_user = True
        Catch ex As Exception
            Insert_project_task_user = False
        End Try

        Return Insert_project_task_user
    End Function

    Public Function Update_project_task_user(ByVal p_id As Guid) As Boolean
        _da_project_task_user = New SqlClient.SqlDataAdapter("SELECT * FROM project_task_user WHERE project_task_user_id = '" + p_id.ToString + "';", CType(Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        _ds_project_task_user = New DataSet()
        _da_project_task_user.Fill(_ds_project_task_user)
        _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_project_task_user)

        'update row
        If _ds_project_task_user.Tables(0).Rows.Count = 0 Then
            ' No link has the id p_id, so the method returns False without touching the database
            ' again.
            Update_project_task_user = False
        Else
            Dim _updRow As DataRow = _ds_project_task_user.Tables(0).Rows(0)
            _updRow.BeginEdit()
            ' Only non-empty fields overwrite columns. Writing project_task_user_id with a value
            ' other than p_id gives the row a new id.
            If _project_task_user_id <> Nothing Then _updRow("project_task_user_id") = _project_task_user_id
            If _task_id <> Nothing Then _updRow("task_id") = _task_id
            If _user_id <> Nothing Then _updRow("user_id") = _user_id
            If _ol_client_id <> Nothing Then _updRow("ol_client_id") = _ol_client_id
            _updRow.EndEdit()
            _da_project_task_user.Update(_ds_project_task_user)

            Update_project_task_user = True
        End If
        Return Update_project_task_user
    End Function

    Public Function Delete_project_task_user(ByVal p_id As Guid) As Boolean
        Dim _sqlStr As String = "DELETE FROM project_task_user WHERE project_task_user_id = '" + p_id.ToString + "';"
        Dim sqlNTV As New SQLNative

        Return sqlNTV.ExecuteSql(_sqlStr)
    End Function

    ''' <summary>
    ''' Both the link id and t_id must match, so a link id that belongs to another task deletes
    ''' nothing.
    ''' </summary>
    Public Function Delete_project_task_user(ByVal p_id As Guid, ByVal t_id As Guid) As Boolean
        Dim _sqlStr As String = "DELETE FROM project_task_user WHERE project_task_user_id = '" + p_id.ToString + "' AND task_id = '" + t_id.ToString + _
           "';"
        Dim sqlNTV As New SQLNative

        Return sqlNTV.ExecuteSql(_sqlStr)
    End Function

    ''' <summary>
    ''' It is declared without a return type, so it returns an Object holding the ExecuteSql result.
    ''' It removes all user links of one task, with any quotes in pPTId doubled.
    ''' </summary>
    Public Function DeletePTUUsingTask(pPTId As String)
        Dim _sqlStr As String = "DELETE FROM project_task_user WHERE task_id = '" & Replace(pPTId, "'", "''") & "'"
        Dim sqlNTV As New SQLNative

        Return sqlNTV.ExecuteSql(_sqlStr)
    End Function
End Class
