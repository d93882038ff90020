''' <summary>
''' Creates, changes and deletes project_task_type rows, each holding a description plus the ids of
''' a project phase and a preferred task type. Insert and update go through a SqlDataAdapter on the
''' session connection "cnGlobal", with a SqlCommandBuilder generating the command. They write only
''' the fields that hold a non-default value. Deleting a type also deletes the project_task rows
''' that refer to it. Neither insert nor update catches exceptions, so database errors reach the
''' caller.
''' </summary>
Public Class project_task_type
    Private _project_task_type_id As Guid
    Private _description As String
    Private _project_phase_id As Guid
    Private _pref_task_type_id As Guid
    Private _ol_client_id As Int16
    Private _ds_project_task_type As DataSet
    Private _da_project_task_type As SqlClient.SqlDataAdapter
    Private _cmdBuilder As SqlClient.SqlCommandBuilder

    Public Property project_task_type_id() As Guid
        Get
            Return _project_task_type_id
        End Get
        Set(ByVal Value As Guid)
            _project_task_type_id = Value
        End Set
    End Property


    Public Property description() As String
        Get
            Return _description
        End Get
        Set(ByVal Value As String)
            _description = Value
        End Set
    End Property


    Public Property project_phase_id() As Guid
        Get
            Return _project_phase_id
        End Get
        Set(ByVal Value As Guid)
            _project_phase_id = Value
        End Set
    End Property


    Public Property pref_task_type_id() As Guid
        Get
            Return _pref_task_type_id
        End Get
        Set(ByVal Value As Guid)
            _pref_task_type_id = Value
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



    Public Function Insert_project_task_type() As Boolean
        _da_project_task_type = New SqlClient.SqlDataAdapter("SELECT * FROM project_task_type WHERE 1=2;", CType(Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        _ds_project_task_type = New DataSet()
        _da_project_task_type.Fill(_ds_project_task_type)
        _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_project_task_type)

        'add a new row
        Dim _newRow As DataRow = _ds_project_task_type.Tables(0).NewRow

        _newRow.BeginEdit()
        If _project_task_type_id <> Nothing Then _newRow("project_task_type_id") = _project_task_type_id
        ' VB compares a String with Nothing as if Nothing were an empty string, so both Nothing
        ' and "" leave description unwritten.
        If _description <> Nothing Then _newRow("description") = _description
        If _project_phase_id <> Nothing Then _newRow("project_phase_id") = _project_phase_id
        If _pref_task_type_id <> Nothing Then _newRow("pref_task_type_id") = _pref_task_type_id
        ' A client id of 0 counts as unset and is not written.
        If _ol_client_id <> Nothing Then _newRow("ol_client_id") = _ol_client_id

        _newRow.EndEdit()
        _ds_project_task_type.Tables(0).Rows.Add(_newRow)
        _da_project_task_type.Update(_ds_project_task_type)
        ' This line is reached only when Update succeeds; errors propagate as exceptions.
        Return True
    End Function

    Public Function Update_project_task_type(ByVal p_id As Guid) As Boolean
        _da_project_task_type = New SqlClient.SqlDataAdapter("SELECT * FROM project_task_type WHERE project_task_type_id = '" + p_id.ToString + "';", CType(Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        _ds_project_task_type = New DataSet()
        _da_project_task_type.Fill(_ds_project_task_type)
        _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_project_task_type)

    'update row
        If _ds_project_task_type.Tables(0).Rows.Count = 0 Then
        ' No type has the id p_id, so False is returned and nothing is written.
        Update_project_task_type = False
        Else
        Dim _updRow As DataRow = _ds_project_task_type.Tables(0).Rows(0)
        _updRow.BeginEdit()
        ' Fields left at Guid.Empty, "" or 0 keep their stored values, so an update can change
        ' some columns without supplying the rest.
        If _project_task_type_id <> Nothing Then _updRow("project_task_type_id") = _project_task_type_id
        If _description <> Nothing Then _updRow("description") = _description
        If _project_phase_id <> Nothing Then _updRow("project_phase_id") = _project_phase_id
        If _pref_task_type_id <> Nothing Then _updRow("pref_task_type_id") = _pref_task_type_id
        If _ol_client_id <> Nothing Then _updRow("ol_client_id") = _ol_client_id

        _updRow.EndEdit()
        _da_project_task_type.Update(_ds_project_task_type)

        Update_project_task_type = True
        End If
        Return Update_project_task_type
    End Function

    Public Function Delete_project_task_type(ByVal p_id As Guid) As Boolean
        Dim _sqlStr As String = "DELETE FROM project_task_type WHERE project_task_type_id = '" + p_id.ToString + "';"
        Dim sqlNTV As New SQLNative
        ' The result of deleting the type row is dropped; the returned value reflects only the
        ' project_task delete that follows.
        sqlNTV.ExecuteSql(_sqlStr)
        ' This removes every task of the deleted type, so no project_task row keeps pointing at a
        ' type id that no longer exists.
        _sqlStr = "DELETE FROM project_task WHERE project_task_type_id = '" + p_id.ToString + "';"
        Return sqlNTV.ExecuteSql(_sqlStr)
    End Function
End Class
