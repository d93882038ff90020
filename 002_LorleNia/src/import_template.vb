' Holds the column values of one import_template row and writes them through an SqlDataAdapter
' bound to the SqlConnection kept in session under "cnGlobal". Callers assign properties, then
' call Insert_import_template to add a row or Update_import_template with a key to change one.
' Both methods copy only the fields assigned since construction. Delete_import_template removes a
' row by key through SQLNative and ignores the properties.
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web

Public Class import_template
    Private _ds_import_template As DataSet
    Private _da_import_template As SqlDataAdapter
    Private _cmdBuilder As SqlCommandBuilder
    
    ''' <summary>
    ''' Every field starts as Nothing, which means "not assigned". Insert and Update copy only the
    ''' assigned fields into the row. On insert, an unassigned column takes whatever the table
    ''' supplies; on update, it keeps its stored value.
    ''' </summary>
    Private _import_template_id As Guid
    Private _description As String
    Private _sort_order As Nullable(Of Integer)
    Private _ol_client_id As Nullable(Of Integer)
    Private _title As String
    Private _import_type_id As Guid
    
    Public Sub New()
        fpSetVariableToNothing()
    End Sub
    
    Public Property import_template_id() As Guid
        Get
            Return _import_template_id
        End Get
        Set(ByVal Value As Guid)
            _import_template_id = Value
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
    
    Public Property sort_order() As Integer
        Get
            ' GetValueOrDefault makes an unassigned sort_order read as 0. Through this property a
            ' caller cannot tell 0 from never assigned.
            Return _sort_order.GetValueOrDefault()
        End Get
        Set(ByVal Value As Integer)
            ' Any assignment, including 0, marks the field as assigned, and no public member
            ' clears it again. To leave the column out, use a fresh instance.
            _sort_order = Value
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
    
    Public Property title() As String
        Get
            Return _title
        End Get
        Set(ByVal Value As String)
            _title = Value
        End Set
    End Property
    
    Public Property import_type_id() As Guid
        Get
            Return _import_type_id
        End Get
        Set(ByVal Value As Guid)
            _import_type_id = Value
        End Set
    End Property
    
    Private Sub fpSetVariableToNothing()
        _import_template_id = Nothing
        _description = Nothing
        _sort_order = Nothing
        _ol_client_id = Nothing
        _title = Nothing
        _import_type_id = Nothing
    End Sub
    
    Public Function Insert_import_template() As Boolean
        ' WHERE 1=2 matches no row, so Fill brings back only the column schema, which gives NewRow
        ' every column. The session entry must hold an SqlConnection or CType throws.
        _da_import_template = New SqlDataAdapter("SELECT * FROM import_template WHERE 1=2;", CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_import_template = New DataSet
        _da_import_template.Fill(_ds_import_template)
        ' The builder has to be attached before Update so the adapter can derive its INSERT from
        ' the SELECT above.
        _cmdBuilder = New SqlCommandBuilder(_da_import_template)
        
        Dim objrow As DataRow
        objrow = _ds_import_template.Tables(0).NewRow
        objrow.BeginEdit()
        ' Comparing a Guid with Nothing compares it with the Guid default value. A key never
        ' assigned is therefore not written.
        If _import_template_id <> Nothing Then objrow.Item("import_template_id") = _import_template_id
        If Not _description Is Nothing Then objrow.Item("description") = _description
        If Not _sort_order Is Nothing Then objrow.Item("sort_order") = _sort_order
        If Not _ol_client_id Is Nothing Then objrow.Item("ol_client_id") = _ol_client_id
        If Not _title Is Nothing Then objrow.Item("title") = _title
        If _import_type_id <> Nothing Then objrow.Item("import_type_id") = _import_type_id
        objrow.EndEdit()
        _ds_import_template.Tables(0).Rows.Add(objrow)
        ' The row is in the Added state, so Update sends one INSERT. A database error surfaces as
        ' an exception, which is why the function never returns False.
        _da_import_template.Update(_ds_import_template)
        
        Return True
    End Function
    
    Public Function Update_import_template(ByVal p_id As Guid) As Boolean
        _da_import_template = New SqlDataAdapter("SELECT * FROM import_template WHERE import_template_id = '" & p_id.ToString & "';", CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_import_template = New DataSet
        _da_import_template.Fill(_ds_import_template)
        _cmdBuilder = New SqlCommandBuilder(_da_import_template)
        
        ' A key matching no row returns False before anything is written. Otherwise only Rows(0)
        ' is edited, and the builder needs the table's key column in the SELECT to generate the
        ' UPDATE.
        If _ds_import_template.Tables(0).Rows.Count = 0 Then
            Return False
        End If
        
        Dim objrow As DataRow
        objrow = _ds_import_template.Tables(0).Rows(0)
        objrow.BeginEdit()
        ' When import_template_id is assigned, the key column itself is overwritten, so a value
        ' different from p_id moves the row to that new key.
        If _import_template_id <> Nothing Then objrow.Item("import_template_id") = _import_template_id
        If Not _description Is Nothing Then objrow.Item("description") = _description
        If Not _sort_order Is Nothing Then objrow.Item("sort_order") = _sort_order
        If Not _ol_client_id Is Nothing Then objrow.Item("ol_client_id") = _ol_client_id
        If Not _title Is Nothing Then objrow.Item("title") = _title
        If _import_type_id <> Nothing Then objrow.Item("import_type_id") = _import_type_id
        objrow.EndEdit()
        
        _da_import_template.Update(_ds_import_template)
        
        Return True
    End Function
    
    Public Function Delete_import_template(ByVal p_id As Guid) As Boolean
        Dim strSql As String
        strSql = "DELETE FROM import_template WHERE import_template_id = '" & p_id.ToString & "';"
        Dim oSql As New SQLNative
        Dim intRecAffected As Integer = oSql.ExecuteSql(strSql, False)
        ' False means ExecuteSql returned 0, for example when p_id matches no row.
        If intRecAffected = 0 Then
            Return False
        Else
            Return True
        End If
    End Function
    
End Class
