' Represents one row of the pref_milestones table. Callers set the properties they want written,
' then call Insert_pref_milestones or Update_pref_milestones. Each loads either an empty schema or
' the target row into a DataSet over the SqlConnection kept in the web session under cnGlobal,
' copies only the assigned fields, and lets a SqlCommandBuilder generate the write. Update clears
' the fields afterwards; Insert does not, so a reused object keeps its values.
' Delete_pref_milestones removes a row by id through SQLNative.
Imports System.Web

Public Class pref_milestones

    ''' <summary>
    ''' These three are recreated by every Insert or Update call, so nothing from an earlier call is
    ''' reused.
    ''' </summary>
    Private _ds_pref_milestones As DataSet
    Private _da_pref_milestones As SqlClient.SqlDataAdapter
    Private _cmdBuilder As SqlClient.SqlCommandBuilder

    Public Sub New()
        Call fpSetVariableToNothing()
    End Sub

    ''' <summary>
    ''' Nullable so an unassigned value differs from 0. Insert and Update test the field with IsNot
    ''' Nothing and leave the column alone when it holds no value; sort_order, ol_client_id and
    ''' add_flag work the same way.
    ''' </summary>
    Private _shuffle As Integer?
    Public Property shuffle() As Integer
        Get
            Return _shuffle
        End Get
        Set(ByVal Value As Integer)
            _shuffle = Value
        End Set
    End Property
    Private _description As String
    Public Property description() As String
        Get
            Return _description
        End Get
        Set(ByVal Value As String)
            _description = Value
        End Set
    End Property
    Private _sort_order As Integer?
    Public Property sort_order() As Integer
        Get
            Return _sort_order
        End Get
        Set(ByVal Value As Integer)
            _sort_order = Value
        End Set
    End Property
    ''' <summary>
    ''' Guid fields have no nullable wrapper: while one still equals Nothing, its default, Insert
    ''' and Update treat it as unassigned and skip its column.
    ''' </summary>
    Private _pref_milestone_id As Guid
    Public Property pref_milestone_id() As Guid
        Get
            Return _pref_milestone_id
        End Get
        Set(ByVal Value As Guid)
            _pref_milestone_id = Value
        End Set
    End Property
    Private _ol_client_id As Integer?
    Public Property ol_client_id() As Integer
        Get
            Return _ol_client_id
        End Get
        Set(ByVal Value As Integer)
            _ol_client_id = Value
        End Set
    End Property
    Private _add_flag As Integer?
    Public Property add_flag() As Integer
        Get
            Return _add_flag
        End Get
        Set(ByVal Value As Integer)
            _add_flag = Value
        End Set
    End Property
    Private _pref_project_types_id As Guid
    Public Property pref_project_types_id() As Guid
        Get
            Return _pref_project_types_id
        End Get
        Set(ByVal Value As Guid)
            _pref_project_types_id = Value
        End Set
    End Property
    ''' <summary>
    ''' Returns every field to the unassigned state, so the next Insert or Update writes no column
    ''' unless its property is set again.
    ''' </summary>
    Private Sub fpSetVariableToNothing()
        _shuffle = Nothing
        _description = Nothing
        _sort_order = Nothing
        _pref_milestone_id = Nothing
        _ol_client_id = Nothing
        _add_flag = Nothing
        _pref_project_types_id = Nothing
    End Sub

    Public Function Insert_pref_milestones() As Boolean
        ' WHERE 1=2 matches no row, so Fill yields an empty table that still has the column schema
        ' needed by NewRow and by the builder's generated INSERT.
        _da_pref_milestones = New SqlClient.SqlDataAdapter("SELECT * FROM pref_milestones WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        _ds_pref_milestones = New DataSet
        _da_pref_milestones.Fill(_ds_pref_milestones)
        _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_pref_milestones)
        Dim newRow As DataRow
        newRow = _ds_pref_milestones.Tables(0).NewRow
        newRow.BeginEdit()
        ' An unassigned column keeps whatever value NewRow gave it.
        If _shuffle IsNot Nothing Then newRow("shuffle") = _shuffle
        If Not _description Is Nothing Then newRow("description") = _description
        If _sort_order IsNot Nothing Then newRow("sort_order") = _sort_order
        If _pref_milestone_id <> Nothing Then newRow("pref_milestone_id") = _pref_milestone_id
        If _ol_client_id IsNot Nothing Then newRow("ol_client_id") = _ol_client_id
        If _add_flag IsNot Nothing Then newRow("add_flag") = _add_flag
        If _pref_project_types_id <> Nothing Then newRow("pref_project_types_id") = _pref_project_types_id
        newRow.EndEdit()
        _ds_pref_milestones.Tables(0).Rows.Add(newRow)
        ' A database error surfaces as an exception, so True only means none was thrown.
        _da_pref_milestones.Update(_ds_pref_milestones)
        Return True
    End Function

    Public Function Update_pref_milestones(ByVal p_id As Guid) As Boolean
        _da_pref_milestones = New SqlClient.SqlDataAdapter("SELECT * FROM pref_milestones WHERE pref_milestone_id = '" & p_id.ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        _ds_pref_milestones = New DataSet
        _da_pref_milestones.Fill(_ds_pref_milestones)
        _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_pref_milestones)
        Dim editRow As DataRow
        ' No row matches p_id: returns False before any change, and the fields are not cleared.
        If _ds_pref_milestones.Tables(0).Rows.Count = 0 Then Return False
        editRow = _ds_pref_milestones.Tables(0).Rows(0)
        editRow.BeginEdit()
        If _shuffle IsNot Nothing Then editRow("shuffle") = _shuffle
        If Not _description Is Nothing Then editRow("description") = _description
        If _sort_order IsNot Nothing Then editRow("sort_order") = _sort_order
        ' When set, this rewrites the key of the row found by p_id.
        If _pref_milestone_id <> Nothing Then editRow("pref_milestone_id") = _pref_milestone_id
        If _ol_client_id IsNot Nothing Then editRow("ol_client_id") = _ol_client_id
        If _add_flag IsNot Nothing Then editRow("add_flag") = _add_flag
        If _pref_project_types_id <> Nothing Then editRow("pref_project_types_id") = _pref_project_types_id
        editRow.EndEdit()

        _da_pref_milestones.Update(_ds_pref_milestones)
        ' Reset after the write so a later call does not repeat these values.
        Call fpSetVariableToNothing()
        Return True
    End Function

    Public Function Delete_pref_milestones(ByVal p_id As Guid) As Boolean
        Dim strSQL As String
        strSQL = "DELETE FROM pref_milestones WHERE pref_milestone_id = '" & p_id.ToString & "';"
        Dim nativeSQL As New SQLNative
        ' The result is only compared with 0: 0 gives False, any other value, even a negative one,
        ' gives True.
        Dim iReturn As Integer = nativeSQL.ExecuteSql(strSQL, False)
        If iReturn = 0 Then
            Return False
        Else
            Return True
        End If
    End Function

End Class
