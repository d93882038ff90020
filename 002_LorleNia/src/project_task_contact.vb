''' <summary>
''' Stores links between a task and a contact in project_task_contact and checks whether such a link
''' exists. Insert and update use a SqlDataAdapter on the session connection "cnGlobal" plus a
''' SqlCommandBuilder to write the private fields set through the properties. Each of these calls
''' replaces the shared adapter, DataSet and builder fields. Existence checks and deletes build SQL
''' text and run it through gf_ExecuteQueryScalar or SQLNative. Unlike update, insert catches any
''' exception and reports it as False.
''' </summary>
Public Class project_task_contact
    Private _project_task_contact_id As Guid
    Private _task_id As Guid
    Private _contact_id As Guid
    ''' <summary>
    ''' This is a plain Int16 with no Nullable wrapper, so 0 doubles as "unset": insert and update
    ''' never write a client id of 0.
    ''' </summary>
    Private _ol_client_id As Int16
    Private _ds_project_task_contact As DataSet
    Private _da_project_task_contact As SqlClient.SqlDataAdapter
    Private _cmdBuilder As SqlClient.SqlCommandBuilder

    Public Property project_task_contact_id() As Guid
        Get
            Return _project_task_contact_id
        End Get
        Set(ByVal Value As Guid)
            _project_task_contact_id = Value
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


    Public Property contact_id() As Guid
        Get
            Return _contact_id
        End Get
        Set(ByVal Value As Guid)
            _contact_id = Value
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


    Public Function CheckRecExistance(ByVal t_id As String, c_id As String) As Boolean
        ' Quotes in both ids are doubled so they stay inside the SQL literals.
        Dim _sqlStr As String = "Select count(project_task_contact_id) from project_task_contact where task_id = '" & Replace(t_id, "'", "''") & "' AND contact_id='" & Replace(c_id, "'", "''") & "';"
        ' The count is converted to Boolean on assignment: 0 gives False, meaning no link, and any
        ' other count, such as 2, gives True.
        CheckRecExistance = gf_ExecuteQueryScalar(_sqlStr, Web.HttpContext.Current.Session("cnGlobal"))
    End Function

    Public Function Insert_project_task_contact() As Boolean
        Try

            ' The empty result built from WHERE 1=2 supplies the column layout that NewRow and the
            ' builder's INSERT need.
            _da_project_task_contact = New SqlClient.SqlDataAdapter("SELECT * FROM project_task_contact WHERE 1=2;", CType(Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
            _ds_project_task_contact = New DataSet()
            _da_project_task_contact.Fill(_ds_project_task_contact)
            _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_project_task_contact)

            'add a new row
            Dim _newRow As DataRow = _ds_project_task_contact.Tables(0).NewRow
            _newRow.BeginEdit()
            If _project_task_contact_id <> Nothing Then _newRow("project_task_contact_id") = _project_task_contact_id
            If _task_id <> Nothing Then _newRow("task_id") = _task_id
            If _contact_id <> Nothing Then _newRow("contact_id") = _contact_id
            ' Each field is copied only when it is non-default, so an empty Guid or a client id of
            ' 0 leaves the column to its default or DBNull.
            If _ol_client_id <> Nothing Then _newRow("ol_client_id") = _ol_client_id
            _newRow.EndEdit()
            _ds_project_task_contact.Tables(0).Rows.Add(_newRow)

            _da_project_task_contact.Update(_ds_project_task_contact)
            Insert_project_task_contact = True
        Catch ex As Exception
            Insert_project_task_contact = False
        End Try

        Return Insert_project_task_contact
    End Function

    Public Function Update_project_task_contact(ByVal p_id As Guid) As Boolean
        _da_project_task_contact = New SqlClient.SqlDataAdapter("SELECT * FROM project_task_contact WHERE project_task_contact_id = '" + p_id.ToString + "';", CType(Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        _ds_project_task_contact = New DataSet()
        _da_project_task_contact.Fill(_ds_project_task_contact)
        _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_project_task_contact)

        'update row
        If _ds_project_task_contact.Tables(0).Rows.Count = 0 Then
            Update_project_task_contact = False
        Else
            Dim _updRow As DataRow = _ds_project_task_contact.Tables(0).Rows(0)
            _updRow.BeginEdit()
            ' The id column is written too, so setting project_task_contact_id to a value other
            ' than p_id changes the stored row's id.
            If _project_task_contact_id <> Nothing Then _updRow("project_task_contact_id") = _project_task_contact_id
            If _task_id <> Nothing Then _updRow("task_id") = _task_id
            If _contact_id <> Nothing Then _updRow("contact_id") = _contact_id
            If _ol_client_id <> Nothing Then _updRow("ol_client_id") = _ol_client_id
            _updRow.EndEdit()
            _da_project_task_contact.Update(_ds_project_task_contact)

            Update_project_task_contact = True
        End If
        Return Update_project_task_contact
    End Function

    Public Function Delete_project_task_contact(ByVal p_id As Guid) As Boolean
        Dim _sqlStr As String = "DELETE FROM project_task_contact WHERE project_task_contact_id = '" + p_id.ToString & "';"
        Dim sqlNTV As New SQLNative

        Return sqlNTV.ExecuteSql(_sqlStr)

    End Function

    ''' <summary>
    ''' c_id is matched against task_id, so a row is deleted only when both the row id and that task
    ''' id agree.
    ''' </summary>
    Public Function Delete_project_task_contact(ByVal p_id As Guid, ByVal c_id As Guid) As Boolean
        Dim _sqlStr As String = "DELETE FROM project_task_contact WHERE project_task_contact_id = '" + p_id.ToString + "' AND task_id = '" + c_id.ToString + _
            "';"
        Dim sqlNTV As New SQLNative

        Return sqlNTV.ExecuteSql(_sqlStr)
    End Function

    ''' <summary>
    ''' No return type is declared, so the ExecuteSql result comes back as Object. Every contact
    ''' link of the given task is removed.
    ''' </summary>
    Public Function DeletePTCUsingTask(pPTId As String)
        Dim _sqlStr As String = "DELETE FROM project_task_contact WHERE task_id = '" & Replace(pPTId, "'", "''") & "'"
        Dim sqlNTV As New SQLNative

        Return sqlNTV.ExecuteSql(_sqlStr)
    End Function
End Class
