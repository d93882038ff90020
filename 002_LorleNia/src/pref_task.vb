' Reads and writes single rows of pref_task, each tied by Guids to a task type, a parent and a
' project type, with text fields and budget hours. Only the values set through the properties are
' copied into a DataRow. Insert fetches an empty result to get the column layout, and update
' fetches the row by its id, both over the session connection "cnGlobal". A SqlCommandBuilder then
' turns the changed row into SQL. Delete sends its own statement through SQLNative. Deleting a
' task type in pref_task_type also removes the pref_task rows that carry that type id.
Imports System.Data.SqlClient
Imports System.Web

Public Class pref_task

    Private _ds_pref_task As DataSet
    Private _da_pref_task As SqlDataAdapter
    Private _cmdBuilder As SqlCommandBuilder
    Private _pref_task_id As System.Guid
    Private _description As String
    Private _ol_client_id As Integer?
    Private _pref_task_type_id As System.Guid
    ''' <summary>
    ''' A parent_id of Guid.Empty counts as unset. A task saved without a parent therefore leaves
    ''' the column DBNull on insert, and update can't set an existing parent back to empty.
    ''' </summary>
    Private _parent_id As System.Guid
    Private _sort_order As Integer?
    Private _pref_project_type_id As System.Guid
    Private _task_comment As String
    ''' <summary>
    ''' Setting budget_hours to 0.0 gives the nullable a value, so 0 is written. Only a field never
    ''' set is skipped.
    ''' </summary>
    Private _budget_hours As Double?

    Public Property pref_task_id() As System.Guid
        Get
            pref_task_id = _pref_task_id
        End Get
        Set(Value As System.Guid)
            _pref_task_id = Value
        End Set
    End Property
    Public Property description() As String
        Get
            description = _description
        End Get
        Set(Value As String)
            _description = Value
        End Set
    End Property
    Public Property ol_client_id() As Integer
        Get
            ol_client_id = _ol_client_id
        End Get
        Set(Value As Integer)
            _ol_client_id = Value
        End Set
    End Property
    Public Property pref_task_type_id() As System.Guid
        Get
            pref_task_type_id = _pref_task_type_id
        End Get
        Set(Value As System.Guid)
            _pref_task_type_id = Value
        End Set
    End Property
    Public Property parent_id() As System.Guid
        Get
            parent_id = _parent_id
        End Get
        Set(Value As System.Guid)
            _parent_id = Value
        End Set
    End Property
    Public Property sort_order() As Integer
        Get
            sort_order = _sort_order
        End Get
        Set(Value As Integer)
            _sort_order = Value
        End Set
    End Property
    Public Property pref_project_type_id() As System.Guid
        Get
            pref_project_type_id = _pref_project_type_id
        End Get
        Set(Value As System.Guid)
            _pref_project_type_id = Value
        End Set
    End Property
    Public Property task_comment() As String
        Get
            task_comment = _task_comment
        End Get
        Set(Value As String)
            _task_comment = Value
        End Set
    End Property
    ''' <summary>
    ''' Reading before any set fails, because the empty Double? cannot convert to Double. The same
    ''' holds for sort_order and ol_client_id.
    ''' </summary>
    Public Property budget_hours() As Double
        Get
            budget_hours = _budget_hours
        End Get
        Set(Value As Double)
            _budget_hours = Value
        End Set
    End Property

    Public Sub New()
        fpSetVariableToNothing()

    End Sub

    ''' <summary>
    ''' Insert and update test exactly these markers, so any field left as it is here is never
    ''' written.
    ''' </summary>
    Private Sub fpSetVariableToNothing()
        _pref_task_id = Nothing
        _description = Nothing
        _ol_client_id = Nothing
        _pref_task_type_id = Nothing
        _parent_id = Nothing
        _sort_order = Nothing
        _pref_project_type_id = Nothing
        _task_comment = Nothing
        _budget_hours = Nothing

    End Sub

    Public Function Insert_pref_task() As Boolean

        ' The filter can never be true, so only the column layout comes back, and NewRow builds on
        ' it.
        _da_pref_task = New SqlDataAdapter("SELECT * FROM pref_task WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_pref_task = New DataSet
        _da_pref_task.Fill(_ds_pref_task)
        ' The builder reads the adapter's SELECT to produce the INSERT that Update uses. Without
        ' it, Update has no command for the new row.
        _cmdBuilder = New SqlCommandBuilder(_da_pref_task)
        Dim row_ As DataRow
        row_ = _ds_pref_task.Tables(0).NewRow
        row_.BeginEdit()
        If _pref_task_id <> Nothing Then
            row_("pref_task_id") = _pref_task_id
        End If
        If _description IsNot Nothing Then
            row_("description") = _description
        End If
        If _ol_client_id.HasValue Then
            row_("ol_client_id") = _ol_client_id
        End If
        If _pref_task_type_id <> Nothing Then
            row_("pref_task_type_id") = _pref_task_type_id
        End If
        ' The three Guid links are each written only when not Guid.Empty, so a link can be left
        ' unset independently of the others.
        If _parent_id <> Nothing Then
            row_("parent_id") = _parent_id
        End If
        If _sort_order.HasValue Then
            row_("sort_order") = _sort_order
        End If
        If _pref_project_type_id <> Nothing Then
            row_("pref_project_type_id") = _pref_project_type_id
        End If
        If _task_comment IsNot Nothing Then
            row_("task_comment") = _task_comment
        End If
        If _budget_hours.HasValue Then
            row_("budget_hours") = _budget_hours
        End If

        row_.EndEdit()
        _ds_pref_task.Tables(0).Rows.Add(row_)
        ' Adding the row marks it Added, so Update issues one INSERT. Any database error is thrown
        ' past the Return.
        _da_pref_task.Update(_ds_pref_task)

        Return True
    End Function

    Public Function Update_pref_task(ByVal p_id As System.Guid) As Boolean

        ' The id is placed in the SELECT as a quoted literal. Only the first returned row is used.
        _da_pref_task = New SqlDataAdapter("SELECT * FROM pref_task WHERE pref_task_id = '" & p_id.ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_pref_task = New DataSet
        _da_pref_task.Fill(_ds_pref_task)
        _cmdBuilder = New SqlCommandBuilder(_da_pref_task)
        Dim row_ As DataRow

        ' A missing row gives False without touching the database.
        If _ds_pref_task.Tables(0).Rows.Count = 0 Then
            Return False
        Else
            row_ = _ds_pref_task.Tables(0).Rows(0)
            row_.BeginEdit()
            ' Setting pref_task_id here rewrites the key column of the fetched row. The generated
            ' UPDATE still finds the row by the value Fill read.
            If _pref_task_id <> Nothing Then
                row_("pref_task_id") = _pref_task_id
            End If
            If _description IsNot Nothing Then
                row_("description") = _description
            End If
            If _ol_client_id.HasValue Then
                row_("ol_client_id") = _ol_client_id
            End If
            If _pref_task_type_id <> Nothing Then
                row_("pref_task_type_id") = _pref_task_type_id
            End If
            If _parent_id <> Nothing Then
                row_("parent_id") = _parent_id
            End If
            If _sort_order.HasValue Then
                row_("sort_order") = _sort_order
            End If
            If _pref_project_type_id <> Nothing Then
                row_("pref_project_type_id") = _pref_project_type_id
            End If
            If _task_comment IsNot Nothing Then
                row_("task_comment") = _task_comment
            End If
            If _budget_hours.HasValue Then
                row_("budget_hours") = _budget_hours
            End If

            row_.EndEdit()
            ' Only columns whose values changed since Fill differ from the original row. Unset
            ' fields leave their columns as read.
            _da_pref_task.Update(_ds_pref_task)
            Return True
        End If

    End Function

    Public Function Delete_pref_task(ByVal p_id As System.Guid) As Boolean
        Dim v_sql As String
        Dim v_native As SQLNative
        v_sql = "DELETE FROM pref_task WHERE pref_task_id = '" & p_id.ToString & "';"
        v_native = New SQLNative
        ' The Boolean result comes directly from SQLNative.ExecuteSql for this single statement.
        Return v_native.ExecuteSql(v_sql, False)
    End Function

End Class
