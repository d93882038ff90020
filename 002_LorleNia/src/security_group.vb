' Holds one security_group row and writes it through an SqlDataAdapter on the session's "cnGlobal"
' connection. After properties are assigned, Insert_security_group adds a row and
' Update_security_group(p_id) rewrites only the assigned columns of the row with that key.
' Delete_security_group removes a row through SQLNative. Reset_Default_Field_security_group clears
' is_default across a whole client with a parameterised UPDATE. It must run before the Insert or
' Update that stores a new default.
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web

Public Class security_group
    Private _ds_security_group As DataSet
    Private _da_security_group As SqlDataAdapter
    Private _cmdBuilder As SqlCommandBuilder
    
    Private _security_group_id As Guid
    ''' <summary>
    ''' Nullable fields stay without a value until their property is assigned. Insert and Update
    ''' test each field and skip the ones without a value, so those columns keep table defaults or
    ''' stored values.
    ''' </summary>
    Private _ol_client_id As Nullable(Of Integer)
    Private _name As String
    Private _sort_order As Nullable(Of Integer)
    Private _shuffle As Nullable(Of Integer)
    Private _is_default As Nullable(Of Integer)
    Private _description As String
    
    Public Sub New()
        fpSetVariableToNothing()
    End Sub
    
    Public Property security_group_id() As Guid
        Get
            Return _security_group_id
        End Get
        Set(ByVal Value As Guid)
            _security_group_id = Value
        End Set
    End Property
    
    Public Property ol_client_id() As Integer
        Get
            Return _ol_client_id
        End Get
        Set(ByVal Value As Integer)
            _ol_client_id = Value
        End Set
    End Property
    
    Public Property name() As String
        Get
            Return _name
        End Get
        Set(ByVal Value As String)
            _name = Value
        End Set
    End Property
    
    Public Property sort_order() As Integer
        Get
            Return _sort_order
        End Get
        Set(ByVal Value As Integer)
            _sort_order = Value
        End Set
    End Property
    
    Public Property shuffle() As Integer
        Get
            Return _shuffle
        End Get
        Set(ByVal Value As Integer)
            _shuffle = Value
        End Set
    End Property
    
    Public Property is_default() As Integer
        Get
            Return _is_default
        End Get
        Set(ByVal Value As Integer)
            _is_default = Value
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
    
    Private Sub fpSetVariableToNothing()
        _security_group_id = Nothing
        _ol_client_id = Nothing
        _name = Nothing
        _sort_order = Nothing
        _shuffle = Nothing
        _is_default = Nothing
        _description = Nothing
    End Sub
    
    Public Function Insert_security_group() As Boolean
        ' The 1=2 filter returns no rows, only the schema, so Tables(0) has every column before
        ' NewRow. Fill opens the connection for the call if it is closed.
        _da_security_group = New SqlDataAdapter("SELECT * FROM security_group WHERE 1=2;", CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_security_group = New DataSet
        _da_security_group.Fill(_ds_security_group)
        _cmdBuilder = New SqlCommandBuilder(_da_security_group)
        
        Dim objrow As DataRow
        objrow = _ds_security_group.Tables(0).NewRow
        objrow.BeginEdit()
        ' A Guid left at its default value counts as unassigned. In that case the row's key column
        ' is not filled here.
        If _security_group_id <> Nothing Then objrow.Item("security_group_id") = _security_group_id
        If Not _ol_client_id Is Nothing Then objrow.Item("ol_client_id") = _ol_client_id
        If Not _name Is Nothing Then objrow.Item("name") = _name
        If Not _sort_order Is Nothing Then objrow.Item("sort_order") = _sort_order
        If Not _shuffle Is Nothing Then objrow.Item("shuffle") = _shuffle
        If Not _is_default Is Nothing Then objrow.Item("is_default") = _is_default
        If Not _description Is Nothing Then objrow.Item("description") = _description
        objrow.EndEdit()
        _ds_security_group.Tables(0).Rows.Add(objrow)
        ' Update issues one INSERT for the Added row. Failures arrive as exceptions, so True is
        ' the only return value.
        _da_security_group.Update(_ds_security_group)
        
        Return True
    End Function
    
    Public Function Update_security_group(ByVal p_id As Guid) As Boolean
        _da_security_group = New SqlDataAdapter("SELECT * FROM security_group WHERE security_group_id = '" & p_id.ToString & "';", CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_security_group = New DataSet
        _da_security_group.Fill(_ds_security_group)
        _cmdBuilder = New SqlCommandBuilder(_da_security_group)
        
        ' No row for p_id returns False with nothing written. If rows exist, only the first one is
        ' changed.
        If _ds_security_group.Tables(0).Rows.Count = 0 Then
            Return False
        End If
        
        Dim objrow As DataRow
        objrow = _ds_security_group.Tables(0).Rows(0)
        objrow.BeginEdit()
        ' Assigning security_group_id overwrites the key column, so a value other than p_id
        ' re-keys the stored row.
        If _security_group_id <> Nothing Then objrow.Item("security_group_id") = _security_group_id
        If Not _ol_client_id Is Nothing Then objrow.Item("ol_client_id") = _ol_client_id
        If Not _name Is Nothing Then objrow.Item("name") = _name
        If Not _sort_order Is Nothing Then objrow.Item("sort_order") = _sort_order
        If Not _shuffle Is Nothing Then objrow.Item("shuffle") = _shuffle
        If Not _is_default Is Nothing Then objrow.Item("is_default") = _is_default
        If Not _description Is Nothing Then objrow.Item("description") = _description
        objrow.EndEdit()
        
        _da_security_group.Update(_ds_security_group)
        
        Return True
    End Function
    
    Public Function Delete_security_group(ByVal p_id As Guid) As Boolean
        Dim strSql As String
        strSql = "DELETE FROM security_group WHERE security_group_id = '" & p_id.ToString & "';"
        Dim oSql As New SQLNative
        Dim intRecAffected As Integer = oSql.ExecuteSql(strSql, False)
        ' False only reports that ExecuteSql returned 0, such as for a key with no row.
        If intRecAffected = 0 Then
            Return False
        Else
            Return True
        End If
    End Function
    
    ''' <summary>
    ''' The UPDATE clears is_default on every security_group row of this object's ol_client_id, or,
    ''' when that is not set, of the session's client. Call this before the Insert or Update that
    ''' stores the new default; if
    ''' it runs afterwards, it also clears that new default.
    ''' </summary>
    Public Function Reset_Default_Field_security_group() As Boolean
        ' With is_default at 0 the method returns False before any SQL runs, so only an object
        ' about to become the default clears the others. Example: is_default = 1, ol_client_id
        ' unassigned, session client 7 clears every group of client 7.
        If is_default = 0 Then
            Return False
        End If
        
        Dim strSql As String
        ' The client id is passed as an Int parameter instead of being concatenated into the text.
        strSql = "UPDATE security_group SET is_default= 0 WHERE ol_client_id = @ol_client_id;"
        Dim oSql As New SQLNative
        oSql.AddParameter("@ol_client_id", SqlDbType.Int, If(_ol_client_id, CInt(HttpContext.Current.Session("gs_ol_client"))))
        Dim intRecAffected As Integer = oSql.ExecuteSql(strSql)
        ' The WHERE matches every group row of the client, whether its is_default was 1 or already
        ' 0. A non-zero count therefore shows only that the client has groups, and False shows it
        ' has none.
        If intRecAffected = 0 Then
            Return False
        Else
            Return True
        End If
    End Function
    
End Class
