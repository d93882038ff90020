' Maps one row of the pref_communication_types table onto nullable backing fields and saves it
' through a DataSet. Callers assign the properties they want stored, then call Insert or Update.
' Each of those builds a fresh adapter on the session connection, copies only the assigned fields
' into a DataRow, and lets a SqlCommandBuilder generate the SQL. Delete bypasses the DataSet and
' runs a statement through SQLNative. Field values stay after a save, so calling Insert or Update
' again on the same instance writes the same columns again.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Public Class pref_communication_types
    ''' <summary>
    ''' These three are rebuilt on every Insert or Update call, so nothing in them carries from one
    ''' call to the next.
    ''' </summary>
    Dim _ds_pref_communication_types As DataSet
    Dim _da_pref_communication_types As SqlDataAdapter
    Dim _cmdBuilder As SqlCommandBuilder

    ''' <summary>
    ''' Nothing in a Nullable field means unset, and that column is skipped on save. A Guid cannot
    ''' be Nothing, so Guid.Empty plays that role for the id.
    ''' </summary>
    Private _communication_type_id As System.Guid
    Private _ol_client_id As Nullable(Of Integer)
    Private _addflag As Nullable(Of Integer)
    Private _description As String
    Private _item_image As Nullable(Of Integer)
    Private _sort_order As Nullable(Of Integer)
    Private _shuffle As Nullable(Of Integer)
    Private _system_type_id As Nullable(Of Integer)
    Private _is_system_type As Nullable(Of Integer)

    Public Sub New()
        Call fpSetVariableToNothing()
    End Sub

    ''' <summary>
    ''' The values skip 1 and 3, so casting either of those integers to this enum gives a member
    ''' with no name.
    ''' </summary>
    Public Enum Image_Type_Vale
        blank_image__png = 0
        comm_email__png = 2
        comm_fax__png = 4
        comm_Home__png = 5
        comm_mobile__gif = 6
        comm_mobile__png = 7
        comm_other__gif = 8
        comm_Pager__png = 9
        comm_Phone__png = 10
        comm_skype__png = 11
        comm_web__png = 12
        comm_Work__png = 13
    End Enum


    Property communication_type_id() As System.Guid
        Get
            Return _communication_type_id
        End Get
        Set(value As Guid)
            _communication_type_id = value
        End Set
    End Property
    Property ol_client_id() As Integer
        Get
            ' An unset field reads as 0 here, so the getter cannot tell unset from an explicit 0;
            ' only the backing field can.
            Return _ol_client_id.GetValueOrDefault()
        End Get
        Set(value As Integer)
            ' Any assignment, including 0, marks the column to be written by Insert and Update.
            _ol_client_id = value
        End Set
    End Property
    Property addflag() As Integer
        Get
            Return _addflag.GetValueOrDefault()
        End Get
        Set(value As Integer)
            _addflag = value
        End Set
    End Property
    Property description() As String
        Get
            Return _description
        End Get
        Set(value As String)
            _description = value
        End Set
    End Property
    Property item_image() As Integer
        Get
            Return _item_image.GetValueOrDefault()
        End Get
        Set(value As Integer)
            _item_image = value
        End Set
    End Property
    Property sort_order() As Integer
        Get
            Return _sort_order.GetValueOrDefault()
        End Get
        Set(value As Integer)
            _sort_order = value
        End Set
    End Property
    Property shuffle() As Integer
        Get
            Return _shuffle.GetValueOrDefault()
        End Get
        Set(value As Integer)
            _shuffle = value
        End Set
    End Property
    Property system_type_id() As Integer
        Get
            Return _system_type_id.GetValueOrDefault()
        End Get
        Set(value As Integer)
            _system_type_id = value
        End Set
    End Property
    Property is_system_type() As Integer
        Get
            Return _is_system_type.GetValueOrDefault()
        End Get
        Set(value As Integer)
            _is_system_type = value
        End Set
    End Property

    ''' <summary>
    ''' Called only from New. It leaves every field unset, so a fresh instance writes no columns
    ''' until properties are assigned.
    ''' </summary>
    Private Sub fpSetVariableToNothing()
        _communication_type_id = Nothing
        _ol_client_id = Nothing
        _addflag = Nothing
        _description = Nothing
        _item_image = Nothing
        _sort_order = Nothing
        _shuffle = Nothing
        _system_type_id = Nothing
        _is_system_type = Nothing
    End Sub

    Public Function Insert_pref_communication_types() As Boolean
        ' The always-false WHERE returns no rows but still loads the table schema, which the
        ' command builder needs to generate the INSERT. The connection comes from the session key
        ' cnGlobal, so this needs a current HttpContext whose session has that entry.
        _da_pref_communication_types = New SqlDataAdapter("SELECT * FROM pref_communication_types WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_pref_communication_types = New DataSet
        _da_pref_communication_types.Fill(_ds_pref_communication_types)
        _cmdBuilder = New SqlCommandBuilder(_da_pref_communication_types)
 
    Dim _row As DataRow
    ' Columns whose field is unset keep the DataColumn default in the new row.
    _row = _ds_pref_communication_types.Tables(0).NewRow
    _row.BeginEdit()
        ' Guid.Empty compares equal to Nothing, so an id that was never assigned is left out of
        ' the row.
        If _communication_type_id <> Nothing Then
            _row("communication_type_id") = _communication_type_id
        End If
        If _ol_client_id IsNot Nothing Then
            _row("ol_client_id") = _ol_client_id
        End If
        If _addflag IsNot Nothing Then
            _row("addflag") = _addflag
        End If
        If _description IsNot Nothing Then
            _row("description") = _description
        End If
        If _item_image IsNot Nothing Then
            _row("item_image") = _item_image
        End If
        If _sort_order IsNot Nothing Then
            _row("sort_order") = _sort_order
        End If
        If _shuffle IsNot Nothing Then
            _row("shuffle") = _shuffle
        End If
        If _system_type_id IsNot Nothing Then
            _row("system_type_id") = _system_type_id
        End If
        If _is_system_type IsNot Nothing Then
            _row("is_system_type") = _is_system_type
        End If
    _row.EndEdit()
    _ds_pref_communication_types.Tables(0).Rows.Add(_row)
    ' Update sends the one added row as an INSERT. Errors are not caught here and propagate, so
    ' True only means the call completed.
    _da_pref_communication_types.Update(_ds_pref_communication_types)
        Return True
    End Function
    Public Function Update_pref_communication_types(ByVal p_id As Guid) As Boolean
        ' Loads at most the one row with this id. SqlCommandBuilder can only generate the UPDATE
        ' if the selected columns include a primary key or unique column.
        _da_pref_communication_types = New SqlDataAdapter("SELECT * FROM pref_communication_types WHERE communication_type_id = '" & p_id.ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_pref_communication_types = New DataSet
        _da_pref_communication_types.Fill(_ds_pref_communication_types)
        _cmdBuilder = New SqlCommandBuilder(_da_pref_communication_types)

    Dim _row As DataRow
   ' If no row has this id, nothing is changed and False is returned.
   If _ds_pref_communication_types.Tables(0).Rows.Count = 0 Then
        Return False
   Else
        _row = _ds_pref_communication_types.Tables(0).Rows(0)
   End If
        _row.BeginEdit()

        ' If a non-empty id other than p_id was assigned, this changes the stored row's key. For
        ' example, loading by id A with the id property set to B rewrites the row's id to B.
        If _communication_type_id <> Nothing Then
            _row("communication_type_id") = _communication_type_id
        End If
        If _ol_client_id IsNot Nothing Then
            _row("ol_client_id") = _ol_client_id
        End If
        If _addflag IsNot Nothing Then
            _row("addflag") = _addflag
        End If
        If _description IsNot Nothing Then
            _row("description") = _description
        End If
        If _item_image IsNot Nothing Then
            _row("item_image") = _item_image
        End If
        If _sort_order IsNot Nothing Then
            _row("sort_order") = _sort_order
        End If
        If _shuffle IsNot Nothing Then
            _row("shuffle") = _shuffle
        End If
        If _system_type_id IsNot Nothing Then
            _row("system_type_id") = _system_type_id
        End If
        If _is_system_type IsNot Nothing Then
            _row("is_system_type") = _is_system_type
        End If
    _row.EndEdit()
        ' Only fields assigned since construction are written; every other column keeps its stored
        ' value.
        _da_pref_communication_types.Update(_ds_pref_communication_types)
        Return True
    End Function
    Public Function Delete_pref_communication_types(ByVal p_id As Guid) As Boolean
        Dim _sql As String = "DELETE FROM pref_communication_types WHERE communication_type_id = '" & p_id.ToString & "';"
        Dim _newdb As New SQLNative
        ' Returns True only when ExecuteSql returns a value other than 0.
        Return _newdb.ExecuteSql(_sql, False) <> 0
    End Function
End Class
