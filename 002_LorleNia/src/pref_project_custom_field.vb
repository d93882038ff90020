' Maps one pref_project_custom_field row onto a class whose setters record which fields a caller
' has actually supplied. Insert and Update follow the same path. Each builds a new adapter on the
' connection held in the session, lets a SqlCommandBuilder derive the write command from that
' SELECT, copies only the supplied fields into one DataRow, and sends it with the adapter. Delete
' instead passes a text command to SQLNative. Callers set properties first and then call one
' method, and the values stay on the instance afterwards.
Option Explicit On
Imports System.Data
Imports System.Data.SqlClient
Imports BQTimeLock2015Netx64

Public Class pref_project_custom_field

    ''' <summary>
    ''' Insert and Update replace this adapter, DataSet and builder on every call. Holding the
    ''' builder in a field keeps it attached to the adapter, which supplies the adapter's generated
    ''' command.
    ''' </summary>
    Private _ds_pref_project_custom_field As DataSet
    Private _da_pref_project_custom_field As System.Data.SqlClient.SqlDataAdapter
    Private _cmdBuilder As System.Data.SqlClient.SqlCommandBuilder

    Private _pref_project_custom_field_id As Guid
    Public Property pref_project_custom_field_id() As Guid
        Get
            Return _pref_project_custom_field_id
        End Get
        Set(value As Guid)
            _pref_project_custom_field_id = value
        End Set
    End Property
    ''' <summary>
    ''' The Integer? backing fields separate "unset" from zero. The getter returns 0 in both cases,
    ''' but HasValue becomes true only after the setter runs, and only fields with a value are
    ''' written.
    ''' </summary>
    Private _ol_client_id As Integer?
    Public Property ol_client_id() As Integer
        Get
            Return _ol_client_id.GetValueOrDefault()
        End Get
        Set(value As Integer)
            _ol_client_id = value
        End Set
    End Property
    Private _sort_order As Integer?
    Public Property sort_order() As Integer
        Get
            Return _sort_order.GetValueOrDefault()
        End Get
        Set(value As Integer)
            _sort_order = value
        End Set
    End Property
    Private _shuffle As Integer?
    Public Property shuffle() As Integer
        Get
            Return _shuffle.GetValueOrDefault()
        End Get
        Set(value As Integer)
            _shuffle = value
        End Set
    End Property
    Private _field_name As String
    Public Property field_name() As String
        Get
            Return _field_name
        End Get
        Set(value As String)
            _field_name = value
        End Set
    End Property
    Private _flag_use As Integer?
    Public Property flag_use() As Integer
        Get
            Return _flag_use.GetValueOrDefault()
        End Get
        Set(value As Integer)
            _flag_use = value
        End Set
    End Property

    Public Sub New()
        fpSetVariableToNothing()
    End Sub

    ''' <summary>
    ''' Assigning Nothing leaves each Integer? field without a value and sets the Guid to
    ''' Guid.Empty. Insert and Update treat both states as unset.
    ''' </summary>
    Private Sub fpSetVariableToNothing()
        _pref_project_custom_field_id = Nothing
        _ol_client_id = Nothing
        _sort_order = Nothing
        _shuffle = Nothing
        _field_name = Nothing
        _flag_use = Nothing
    End Sub

    ''' <summary>
    ''' Adds one row with only the set fields. It returns True whenever no exception is thrown. The
    ''' open connection is read from the ASP.NET session, so a live request with a session is
    ''' required.
    ''' </summary>
    Function Insert() As Boolean
        ' The WHERE clause matches no row, so Fill only creates the empty table with the column
        ' schema that NewRow and the builder work from.
        _da_pref_project_custom_field = New System.Data.SqlClient.SqlDataAdapter("SELECT * FROM pref_project_custom_field WHERE 1=2;", CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        _ds_pref_project_custom_field = New DataSet()
        _da_pref_project_custom_field.Fill(_ds_pref_project_custom_field)
        ' The builder derives the INSERT command from the SELECT above. It must exist before the
        ' adapter's Update call below.
        _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_pref_project_custom_field)
        Dim dsrow As System.Data.DataRow
        dsrow = _ds_pref_project_custom_field.Tables(0).NewRow

        dsrow.BeginEdit()

        ' For a Guid, Nothing means Guid.Empty. An empty id is therefore skipped, and the new row
        ' keeps its initial value for that column.
        If _pref_project_custom_field_id <> Nothing Then
            dsrow("pref_project_custom_field_id") = _pref_project_custom_field_id
        End If

        If _ol_client_id.HasValue Then
            dsrow("ol_client_id") = _ol_client_id
        End If

        If _sort_order.HasValue Then
            dsrow("sort_order") = _sort_order
        End If

        If _shuffle.HasValue Then
            dsrow("shuffle") = _shuffle
        End If

        If _field_name IsNot Nothing Then
            dsrow("field_name") = _field_name
        End If

        If _flag_use.HasValue Then
            dsrow("flag_use") = _flag_use
        End If

        dsrow.EndEdit()
        ' Adding the row marks it as Added, which is what makes the adapter's Update send an
        ' INSERT for it.
        _ds_pref_project_custom_field.Tables(0).Rows.Add(dsrow)
        _da_pref_project_custom_field.Update(_ds_pref_project_custom_field)


        Return True
    End Function

    Function Update(ByVal p_id As Guid) As Boolean
        ' The id goes into the SQL text as its Guid string form. When no row matches, the method
        ' returns False before any column is touched.
        _da_pref_project_custom_field = New System.Data.SqlClient.SqlDataAdapter("SELECT * FROM pref_project_custom_field WHERE pref_project_custom_field_id = '" & p_id.ToString & "';", CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        _ds_pref_project_custom_field = New DataSet()
        _da_pref_project_custom_field.Fill(_ds_pref_project_custom_field)
        _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_pref_project_custom_field)
        If _ds_pref_project_custom_field.Tables(0).Rows.Count = 0 Then Return False
        Dim dsrow As System.Data.DataRow
        dsrow = _ds_pref_project_custom_field.Tables(0).Rows(0)
        dsrow.BeginEdit()

        ' If this property differs from p_id, the key itself is rewritten. With p_id = A and the
        ' property set to B, the matched row's id becomes B.
        If _pref_project_custom_field_id <> Nothing Then
            dsrow("pref_project_custom_field_id") = _pref_project_custom_field_id
        End If

        If _ol_client_id.HasValue Then
            dsrow("ol_client_id") = _ol_client_id
        End If

        If _sort_order.HasValue Then
            dsrow("sort_order") = _sort_order
        End If

        If _shuffle.HasValue Then
            dsrow("shuffle") = _shuffle
        End If

        If _field_name IsNot Nothing Then
            dsrow("field_name") = _field_name
        End If

        If _flag_use.HasValue Then
            dsrow("flag_use") = _flag_use
        End If

        ' If no property was set, no column is assigned and the row stays Unchanged. The adapter
        ' then sends nothing, yet True is still returned.
        dsrow.EndEdit()
        _da_pref_project_custom_field.Update(_ds_pref_project_custom_field)

        Return True
    End Function

    Function Delete(ByVal p_id As Guid) As Boolean
        ' The result is whatever SQLNative.ExecuteSql reports. This goes through SQLNative rather
        ' than through an adapter built on the session connection.
        Dim cmd As String = "DELETE FROM pref_project_custom_field WHERE pref_project_custom_field_id = '" & p_id.ToString & "';"
        Dim bc As New SQLNative
        Return bc.ExecuteSql(cmd, False)
    End Function
   
End Class
