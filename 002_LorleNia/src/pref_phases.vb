' Reads and writes one pref_phases row, carrying its columns as properties: ids as Guids, flags,
' counters and order values as nullable integers, and a description string. The caller fills in
' the properties to store, then calls Insert_pref_phases, Update_pref_phases with the row's id, or
' Delete_pref_phases. The insert and update methods share one rule: a field still in its reset
' state is left out of the row. Both open a new adapter on the session connection "cnGlobal" and
' let a SqlCommandBuilder generate the SQL that Update sends, while the delete goes through
' SQLNative.
Imports System.Web
Imports System.Data.SqlClient

Public Class pref_phases
    ''' <summary>
    ''' Working objects of the latest insert or update; each of those calls replaces all three.
    ''' </summary>
    Private _ds_pref_phases As DataSet
    Private _da_pref_phases As SqlDataAdapter
    Private _cmdBuilder As SqlCommandBuilder
    Private _pref_phase_id As Guid
    ''' <summary>
    ''' Each nullable integer keeps "not set" distinct from 0, and that decides whether the column
    ''' is written.
    ''' </summary>
    Private _hourly_flag As Nullable(Of Integer)
    Private _active_flag As Nullable(Of Integer)
    Private _add_flag As Nullable(Of Integer)
    Private _description As String
    ''' <summary>
    ''' The Guid fields count as unset while equal to the default Guid, so that value can never be
    ''' stored through this class.
    ''' </summary>
    Private _pref_project_types_id As Guid
    Private _ol_client_id As Nullable(Of Integer)
    Private _shuffle As Nullable(Of Integer)
    Private _sort_order As Nullable(Of Integer)
    Private _allocated As Nullable(Of Integer)
    Private _parent_id As Guid

    Public Sub New()
        ' Puts all fields into the unset state before any property is assigned.
        fpSetVariableToNothing()
    End Sub
    Public Property pref_phase_id() As Guid
        Get
            Return _pref_phase_id
        End Get
        Set(ByVal Value As Guid)
            _pref_phase_id = Value
        End Set
    End Property
    Public Property hourly_flag() As Integer
        Get
            ' GetValueOrDefault returns 0 for an unset flag, so reading the property cannot tell
            ' unset apart from an explicit 0.
            Return _hourly_flag.GetValueOrDefault()
        End Get
        Set(ByVal Value As Integer)
            _hourly_flag = Value
        End Set
    End Property
    Public Property active_flag() As Integer
        Get
            Return _active_flag.GetValueOrDefault()
        End Get
        Set(ByVal Value As Integer)
            _active_flag = Value
        End Set
    End Property
    Public Property add_flag() As Integer
        Get
            Return _add_flag.GetValueOrDefault()
        End Get
        Set(ByVal Value As Integer)
            _add_flag = Value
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
    Public Property pref_project_types_id() As Guid
        Get
            Return _pref_project_types_id
        End Get
        Set(ByVal Value As Guid)
            _pref_project_types_id = Value
        End Set
    End Property
    Public Property ol_client_id() As Integer
        Get
            Return _ol_client_id.GetValueOrDefault()
        End Get
        Set(ByVal Value As Integer)
            _ol_client_id = Value
        End Set
    End Property
    Public Property shuffle() As Integer
        Get
            Return _shuffle.GetValueOrDefault()
        End Get
        Set(ByVal Value As Integer)
            _shuffle = Value
        End Set
    End Property
    Public Property sort_order() As Integer
        Get
            Return _sort_order.GetValueOrDefault()
        End Get
        Set(ByVal Value As Integer)
            _sort_order = Value
        End Set
    End Property
    Public Property allocated() As Integer
        Get
            Return _allocated.GetValueOrDefault()
        End Get
        Set(ByVal Value As Integer)
            _allocated = Value
        End Set
    End Property
    Public Property parent_id() As Guid
        Get
            Return _parent_id
        End Get
        Set(ByVal Value As Guid)
            _parent_id = Value
        End Set
    End Property

    Private Sub fpSetVariableToNothing()
        _pref_phase_id = Nothing
        _hourly_flag = Nothing
        _active_flag = Nothing
        _add_flag = Nothing
        _description = Nothing
        _pref_project_types_id = Nothing
        _ol_client_id = Nothing
        _shuffle = Nothing
        _sort_order = Nothing
        _allocated = Nothing
        _parent_id = Nothing
    End Sub
    Public Function Insert_pref_phases() As Boolean
        ' The always-false filter returns the empty table with its columns, which is enough for
        ' NewRow and for the builder's INSERT.
        _da_pref_phases = New SqlDataAdapter("SELECT * FROM pref_phases WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_pref_phases = New DataSet
        _da_pref_phases.Fill(_ds_pref_phases)
        ' Must exist before Update runs, because it supplies the INSERT command that the adapter
        ' itself lacks.
        _cmdBuilder = New SqlCommandBuilder(_da_pref_phases)
        Dim drCurrent As DataRow
        Dim guidEmptyBox As Guid

        drCurrent = _ds_pref_phases.Tables(0).NewRow
        drCurrent.BeginEdit()
        ' Columns are filled only from set fields. Example: a new instance given description and
        ' active_flag = 1 yields a row with those two values and every other column DBNull,
        ' including pref_phase_id.
        If _pref_phase_id <> guidEmptyBox Then drCurrent("pref_phase_id") = _pref_phase_id
        If _hourly_flag.HasValue = True Then drCurrent("hourly_flag") = _hourly_flag
        If _active_flag.HasValue = True Then drCurrent("active_flag") = _active_flag
        If _add_flag.HasValue = True Then drCurrent("add_flag") = _add_flag
        If _description IsNot Nothing Then drCurrent("description") = _description
        If _pref_project_types_id <> guidEmptyBox Then drCurrent("pref_project_types_id") = _pref_project_types_id
        If _ol_client_id.HasValue = True Then drCurrent("ol_client_id") = _ol_client_id
        If _shuffle.HasValue = True Then drCurrent("shuffle") = _shuffle
        If _sort_order.HasValue = True Then drCurrent("sort_order") = _sort_order
        If _allocated.HasValue = True Then drCurrent("allocated") = _allocated
        If _parent_id <> guidEmptyBox Then drCurrent("parent_id") = _parent_id
        drCurrent.EndEdit()
        ' Adding the row marks it Added, which is what makes Update issue an INSERT for it.
        _ds_pref_phases.Tables(0).Rows.Add(drCurrent)
        ' Exceptions from the database propagate; True only means this call returned.
        _da_pref_phases.Update(_ds_pref_phases)
        Return True
    End Function
    Public Function Update_pref_phases(ByVal p_id As Guid) As Boolean
        ' Selects the target row by pref_phase_id. The builder builds its UPDATE from this SELECT
        ' and needs a key or unique column on the table.
        _da_pref_phases = New SqlDataAdapter("SELECT * FROM pref_phases WHERE pref_phase_id = '" & p_id.ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_pref_phases = New DataSet
        _da_pref_phases.Fill(_ds_pref_phases)
        _cmdBuilder = New SqlCommandBuilder(_da_pref_phases)
        Dim drCurrent As DataRow
        Dim guidEmptyBox As Guid

        ' An id with no row returns False and writes nothing.
        If _ds_pref_phases.Tables(0).Rows.Count = 0 Then
            Return False
        End If
        drCurrent = _ds_pref_phases.Tables(0).Rows(0)
        drCurrent.BeginEdit()
        ' Setting pref_phase_id to a value other than p_id moves the loaded row to that new key.
        If _pref_phase_id <> guidEmptyBox Then drCurrent("pref_phase_id") = _pref_phase_id
        ' Unset fields leave the stored columns untouched. Because of this merge, a column can be
        ' changed here but never cleared to NULL.
        If _hourly_flag.HasValue = True Then drCurrent("hourly_flag") = _hourly_flag
        If _active_flag.HasValue = True Then drCurrent("active_flag") = _active_flag
        If _add_flag.HasValue = True Then drCurrent("add_flag") = _add_flag
        If _description IsNot Nothing Then drCurrent("description") = _description
        If _pref_project_types_id <> guidEmptyBox Then drCurrent("pref_project_types_id") = _pref_project_types_id
        If _ol_client_id.HasValue = True Then drCurrent("ol_client_id") = _ol_client_id
        If _shuffle.HasValue = True Then drCurrent("shuffle") = _shuffle
        If _sort_order.HasValue = True Then drCurrent("sort_order") = _sort_order
        If _allocated.HasValue = True Then drCurrent("allocated") = _allocated
        If _parent_id <> guidEmptyBox Then drCurrent("parent_id") = _parent_id
        drCurrent.EndEdit()
        ' Sends only the edited row, as an UPDATE whose WHERE uses the row's original values. If
        ' those values changed in the database after Fill, Update throws DBConcurrencyException.
        _da_pref_phases.Update(_ds_pref_phases)
        Return True
    End Function
    Public Function Delete_pref_phases(ByVal p_id As Guid) As Boolean
        ' Removes the single row whose id matches; the Guid is written in its hyphenated text
        ' form.
        Dim strSQL As String = "DELETE FROM pref_phases WHERE pref_phase_id = '" & p_id.ToString & "';"
        Dim objSQL As New SQLNative
        ' Returns whatever ExecuteSql reports, unchanged.
        If objSQL.ExecuteSql(strSQL, False) Then
            Return True
        Else
            Return False
        End If
    End Function

End Class
