' Stores and edits rows of pref_task_type, which link a described task type to a phase and a
' project type by Guid. As in the other row classes here, callers set properties and then call a
' method. Insert and update build a DataRow from the set fields over the session connection
' "cnGlobal" and let a SqlCommandBuilder write it. Delete is different: it removes the type row
' and then every pref_task row that references the type, through SQLNative.
Imports System.Data.SqlClient
Imports System.Web

Public Class pref_task_type

    Private _ds_pref_task_type As DataSet
    Private _da_pref_task_type As SqlDataAdapter
    Private _cmdBuilder As SqlCommandBuilder
    Private _pref_task_type_id As System.Guid
    Private _description As String
    Private _ol_client_id As Integer?
    ''' <summary>
    ''' Guid.Empty stands for "no phase". Insert leaves the column DBNull, and update keeps whatever
    ''' phase is stored.
    ''' </summary>
    Private _pref_phase_id As System.Guid
    Private _pref_project_type_id As System.Guid

    Public Property pref_task_type_id() As System.Guid
        Get
            pref_task_type_id = _pref_task_type_id
        End Get
        Set(Value As System.Guid)
            _pref_task_type_id = Value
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
    ''' <summary>
    ''' After a set, the nullable holds a value even when it is 0. Before any set, this getter fails
    ''' on the conversion.
    ''' </summary>
    Public Property ol_client_id() As Integer
        Get
            ol_client_id = _ol_client_id
        End Get
        Set(Value As Integer)
            _ol_client_id = Value
        End Set
    End Property
    Public Property pref_phase_id() As System.Guid
        Get
            pref_phase_id = _pref_phase_id
        End Get
        Set(Value As System.Guid)
            _pref_phase_id = Value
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

    Public Sub New()
        fpSetVariableToNothing()

    End Sub

    ''' <summary>
    ''' Each marker matches the test used in insert and update: Guid.Empty, no value, or Nothing.
    ''' </summary>
    Private Sub fpSetVariableToNothing()
        _pref_task_type_id = Nothing
        _description = Nothing
        _ol_client_id = Nothing
        _pref_phase_id = Nothing
        _pref_project_type_id = Nothing

    End Sub

    Public Function Insert_pref_task_type() As Boolean

        ' The impossible filter returns an empty table with the full schema, so the new row has
        ' every column.
        _da_pref_task_type = New SqlDataAdapter("SELECT * FROM pref_task_type WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_pref_task_type = New DataSet
        _da_pref_task_type.Fill(_ds_pref_task_type)
        ' The builder derives the INSERT from the adapter's SELECT and must exist before Update
        ' runs.
        _cmdBuilder = New SqlCommandBuilder(_da_pref_task_type)
        Dim row_ As DataRow
        row_ = _ds_pref_task_type.Tables(0).NewRow
        row_.BeginEdit()
        If _pref_task_type_id <> Nothing Then
            row_("pref_task_type_id") = _pref_task_type_id
        End If
        If _description IsNot Nothing Then
            row_("description") = _description
        End If
        If _ol_client_id.HasValue Then
            row_("ol_client_id") = _ol_client_id
        End If
        If _pref_phase_id <> Nothing Then
            row_("pref_phase_id") = _pref_phase_id
        End If
        If _pref_project_type_id <> Nothing Then
            row_("pref_project_type_id") = _pref_project_type_id
        End If

        row_.EndEdit()
        _ds_pref_task_type.Tables(0).Rows.Add(row_)
        ' One INSERT is sent for the Added row. Failures are thrown, so True is returned only
        ' after it succeeds.
        _da_pref_task_type.Update(_ds_pref_task_type)

        Return True
    End Function

    Public Function Update_pref_task_type(ByVal p_id As System.Guid) As Boolean

        ' The Guid is quoted into the SELECT. If several rows match, only the first is edited.
        _da_pref_task_type = New SqlDataAdapter("SELECT * FROM pref_task_type WHERE pref_task_type_id = '" & p_id.ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_pref_task_type = New DataSet
        _da_pref_task_type.Fill(_ds_pref_task_type)
        _cmdBuilder = New SqlCommandBuilder(_da_pref_task_type)
        Dim row_ As DataRow

        ' When no row has this id, the method returns False and writes nothing.
        If _ds_pref_task_type.Tables(0).Rows.Count = 0 Then
            Return False
        Else
            row_ = _ds_pref_task_type.Tables(0).Rows(0)
            row_.BeginEdit()
            ' Only non-empty fields overwrite columns. For example, with only description set,
            ' just that column changes and both links stay as stored.
            If _pref_task_type_id <> Nothing Then
                row_("pref_task_type_id") = _pref_task_type_id
            End If
            If _description IsNot Nothing Then
                row_("description") = _description
            End If
            If _ol_client_id.HasValue Then
                row_("ol_client_id") = _ol_client_id
            End If
            If _pref_phase_id <> Nothing Then
                row_("pref_phase_id") = _pref_phase_id
            End If
            If _pref_project_type_id <> Nothing Then
                row_("pref_project_type_id") = _pref_project_type_id
            End If

            row_.EndEdit()
            ' The UPDATE generated by the builder matches the row on the values Fill read.
            _da_pref_task_type.Update(_ds_pref_task_type)
            Return True
        End If

    End Function

    Public Function Delete_pref_task_type(ByVal p_id As System.Guid) As Boolean
        Dim v_sql As String
        Dim v_native As SQLNative
        ' The type row is removed first. The task rows are handled by a second statement on the
        ' same SQLNative object.
        v_sql = "DELETE FROM pref_task_type WHERE pref_task_type_id = '" & p_id.ToString & "';"
        v_native = New SQLNative
        ' The result tells whether the type row was deleted; the task delete does not change it.
        Dim typeDeleted As Boolean = v_native.ExecuteSql(v_sql, False) > 0
        ' This runs whether or not the first statement removed a row, so tasks carrying this type
        ' id are deleted even when no such type existed.
        v_sql = "DELETE FROM pref_task WHERE pref_task_type_id = '" & p_id.ToString & "';"
        v_native.ExecuteSql(v_sql, False)
        Return typeDeleted

    End Function

End Class
