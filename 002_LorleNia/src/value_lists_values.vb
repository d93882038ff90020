' Holds one value_lists_values row, with fifteen columns keyed by the Guid vl_values_id. Callers
' assign the properties they want stored. Insert_value_lists_values then adds a row, and
' Update_value_lists_values(p_id) loads the row with that key and overwrites only the assigned
' columns. Both go through an SqlDataAdapter on the session's "cnGlobal" SqlConnection and an
' SqlCommandBuilder. Delete_value_lists_values removes a row by key through SQLNative and does not
' use the fields.
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web

Public Class value_lists_values
    Private _ds_value_lists_values As DataSet
    Private _da_value_lists_values As SqlDataAdapter
    Private _cmdBuilder As SqlCommandBuilder
    
    ''' <summary>
    ''' vl_values_id is the only Guid field. While it holds the Guid default it counts as
    ''' unassigned, and its column is not written.
    ''' </summary>
    Private _vl_values_id As Guid
    ''' <summary>
    ''' All Integer-valued columns are Nullable fields. Without a value they are skipped on write,
    ''' while an assigned 0 is written as 0.
    ''' </summary>
    Private _vl_id As Nullable(Of Integer)
    Private _tmp_id As Nullable(Of Integer)
    Private _sort_order As Nullable(Of Integer)
    Private _shuffle As Nullable(Of Integer)
    ''' <summary>
    ''' The String fields use Nothing to mean "not assigned". Any assigned String that is not
    ''' Nothing is written.
    ''' </summary>
    Private _qb_type As String
    Private _ol_client_id As Nullable(Of Integer)
    Private _name As String
    Private _is_system As Nullable(Of Integer)
    Private _is_default As Nullable(Of Integer)
    Private _is_active As Nullable(Of Integer)
    Private _description As String
    Private _code As String
    Private _category As String
    Private _addflag As Nullable(Of Integer)
    
    Public Sub New()
        fpSetVariableToNothing()
    End Sub
    
    Public Property vl_values_id() As Guid
        Get
            Return _vl_values_id
        End Get
        Set(ByVal Value As Guid)
            _vl_values_id = Value
        End Set
    End Property
    
    Public Property vl_id() As Integer
        Get
            Return _vl_id
        End Get
        Set(ByVal Value As Integer)
            _vl_id = Value
        End Set
    End Property
    
    Public Property tmp_id() As Integer
        Get
            Return _tmp_id
        End Get
        Set(ByVal Value As Integer)
            _tmp_id = Value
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
    
    Public Property qb_type() As String
        Get
            Return _qb_type
        End Get
        Set(ByVal Value As String)
            _qb_type = Value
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
    
    Public Property is_system() As Integer
        Get
            Return _is_system
        End Get
        Set(ByVal Value As Integer)
            _is_system = Value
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
    
    Public Property is_active() As Integer
        Get
            Return _is_active
        End Get
        Set(ByVal Value As Integer)
            _is_active = Value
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
    
    Public Property code() As String
        Get
            Return _code
        End Get
        Set(ByVal Value As String)
            _code = Value
        End Set
    End Property
    
    Public Property category() As String
        Get
            Return _category
        End Get
        Set(ByVal Value As String)
            _category = Value
        End Set
    End Property
    
    Public Property addflag() As Integer
        Get
            Return _addflag
        End Get
        Set(ByVal Value As Integer)
            _addflag = Value
        End Set
    End Property
    
    Private Sub fpSetVariableToNothing()
        _vl_values_id = Nothing
        _vl_id = Nothing
        _tmp_id = Nothing
        _sort_order = Nothing
        _shuffle = Nothing
        _qb_type = Nothing
        _ol_client_id = Nothing
        _name = Nothing
        _is_system = Nothing
        _is_default = Nothing
        _is_active = Nothing
        _description = Nothing
        _code = Nothing
        _category = Nothing
        _addflag = Nothing
    End Sub
    
    Public Function Insert_value_lists_values() As Boolean
        ' WHERE 1=2 returns an empty table that still has the column layout. NewRow below
        ' therefore has every column, and the builder can derive the INSERT.
        _da_value_lists_values = New SqlDataAdapter("SELECT * FROM value_lists_values WHERE 1=2;", CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_value_lists_values = New DataSet
        _da_value_lists_values.Fill(_ds_value_lists_values)
        _cmdBuilder = New SqlCommandBuilder(_da_value_lists_values)
        
        Dim objrow As DataRow
        objrow = _ds_value_lists_values.Tables(0).NewRow
        objrow.BeginEdit()
        ' A row added without a vl_values_id leaves the key column for the table to supply.
        If _vl_values_id <> Nothing Then objrow.Item("vl_values_id") = _vl_values_id
        If Not _vl_id Is Nothing Then objrow.Item("vl_id") = _vl_id
        If Not _tmp_id Is Nothing Then objrow.Item("tmp_id") = _tmp_id
        If Not _sort_order Is Nothing Then objrow.Item("sort_order") = _sort_order
        If Not _shuffle Is Nothing Then objrow.Item("shuffle") = _shuffle
        ' The tests run field by field. A row can get any mix of assigned and unassigned columns,
        ' and each unassigned one keeps the table's default.
        If Not _qb_type Is Nothing Then objrow.Item("qb_type") = _qb_type
        If Not _ol_client_id Is Nothing Then objrow.Item("ol_client_id") = _ol_client_id
        If Not _name Is Nothing Then objrow.Item("name") = _name
        If Not _is_system Is Nothing Then objrow.Item("is_system") = _is_system
        If Not _is_default Is Nothing Then objrow.Item("is_default") = _is_default
        If Not _is_active Is Nothing Then objrow.Item("is_active") = _is_active
        If Not _description Is Nothing Then objrow.Item("description") = _description
        If Not _code Is Nothing Then objrow.Item("code") = _code
        If Not _category Is Nothing Then objrow.Item("category") = _category
        If Not _addflag Is Nothing Then objrow.Item("addflag") = _addflag
        objrow.EndEdit()
        _ds_value_lists_values.Tables(0).Rows.Add(objrow)
        ' Update sends one INSERT for the Added row. A failure arrives as an exception, so the
        ' function returns True whenever it returns.
        _da_value_lists_values.Update(_ds_value_lists_values)
        
        Return True
    End Function
    
    Public Function Update_value_lists_values(ByVal p_id As Guid) As Boolean
        ' The SELECT returns the full row for p_id, including the key column the builder needs to
        ' generate the UPDATE.
        _da_value_lists_values = New SqlDataAdapter("SELECT * FROM value_lists_values WHERE vl_values_id = '" & p_id.ToString & "';", CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_value_lists_values = New DataSet
        _da_value_lists_values.Fill(_ds_value_lists_values)
        _cmdBuilder = New SqlCommandBuilder(_da_value_lists_values)
        
        ' No matching row returns False and nothing is written.
        If _ds_value_lists_values.Tables(0).Rows.Count = 0 Then
            Return False
        End If
        
        Dim objrow As DataRow
        ' Only Rows(0) is edited. Fields still unassigned leave their stored values as they were.
        objrow = _ds_value_lists_values.Tables(0).Rows(0)
        objrow.BeginEdit()
        ' Assigning vl_values_id overwrites the key column of the loaded row. A value other than
        ' p_id re-keys that row.
        If _vl_values_id <> Nothing Then objrow.Item("vl_values_id") = _vl_values_id
        If Not _vl_id Is Nothing Then objrow.Item("vl_id") = _vl_id
        If Not _tmp_id Is Nothing Then objrow.Item("tmp_id") = _tmp_id
        If Not _sort_order Is Nothing Then objrow.Item("sort_order") = _sort_order
        If Not _shuffle Is Nothing Then objrow.Item("shuffle") = _shuffle
        If Not _qb_type Is Nothing Then objrow.Item("qb_type") = _qb_type
        If Not _ol_client_id Is Nothing Then objrow.Item("ol_client_id") = _ol_client_id
        If Not _name Is Nothing Then objrow.Item("name") = _name
        If Not _is_system Is Nothing Then objrow.Item("is_system") = _is_system
        If Not _is_default Is Nothing Then objrow.Item("is_default") = _is_default
        If Not _is_active Is Nothing Then objrow.Item("is_active") = _is_active
        If Not _description Is Nothing Then objrow.Item("description") = _description
        If Not _code Is Nothing Then objrow.Item("code") = _code
        If Not _category Is Nothing Then objrow.Item("category") = _category
        If Not _addflag Is Nothing Then objrow.Item("addflag") = _addflag
        objrow.EndEdit()
        
        ' Only the loaded row's changed values go out in the UPDATE the builder derived.
        _da_value_lists_values.Update(_ds_value_lists_values)
        
        Return True
    End Function
    
    Public Function Delete_value_lists_values(ByVal p_id As Guid) As Boolean
        Dim strSql As String
        strSql = "DELETE FROM value_lists_values WHERE vl_values_id = '" & p_id.ToString & "';"
        Dim oSql As New SQLNative
        Dim intRecAffected As Integer = oSql.ExecuteSql(strSql, False)
        ' A result of 0 from ExecuteSql, such as for a key with no row, gives False.
        If intRecAffected = 0 Then
            Return False
        Else
            Return True
        End If
    End Function
    
End Class
