' Holds one security_group_privilege row, which pairs a security_group_id with a
' security_privilege_id and carries is_allowed and ol_client_id. Insert and Update load a
' DataTable through an SqlDataAdapter on the session's "cnGlobal" connection, copy in the assigned
' fields and let an SqlCommandBuilder produce the SQL. Two delete methods run through SQLNative:
' one removes a single row by its own key, the other removes every row of one group.
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web

Public Class security_group_privilege
    Private _ds_security_group_privilege As DataSet
    Private _da_security_group_privilege As SqlDataAdapter
    Private _cmdBuilder As SqlCommandBuilder
    
    ''' <summary>
    ''' The three Guid fields count as unassigned while they hold the Guid default value. Insert and
    ''' Update leave those columns untouched in that case.
    ''' </summary>
    Private _security_group_privilege_id As Guid
    Private _security_group_id As Guid
    Private _security_privilege_id As Guid
    ''' <summary>
    ''' Without a value, is_allowed is skipped by Insert and Update. Assigning 0 is a real value and
    ''' is written.
    ''' </summary>
    Private _is_allowed As Nullable(Of Integer)
    Private _ol_client_id As Nullable(Of Integer)
    
    Public Sub New()
        fpSetVariableToNothing()
    End Sub
    
    Public Property security_group_privilege_id() As Guid
        Get
            Return _security_group_privilege_id
        End Get
        Set(ByVal Value As Guid)
            _security_group_privilege_id = Value
        End Set
    End Property
    
    Public Property security_group_id() As Guid
        Get
            Return _security_group_id
        End Get
        Set(ByVal Value As Guid)
            _security_group_id = Value
        End Set
    End Property
    
    Public Property security_privilege_id() As Guid
        Get
            Return _security_privilege_id
        End Get
        Set(ByVal Value As Guid)
            _security_privilege_id = Value
        End Set
    End Property
    
    Public Property is_allowed() As Integer
        Get
            Return _is_allowed
        End Get
        Set(ByVal Value As Integer)
            _is_allowed = Value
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
    
    Private Sub fpSetVariableToNothing()
        _security_group_privilege_id = Nothing
        _security_group_id = Nothing
        _security_privilege_id = Nothing
        _is_allowed = Nothing
        _ol_client_id = Nothing
    End Sub
    
    Public Function Insert_security_group_privilege() As Boolean
        ' This filter returns no rows, only the schema, so NewRow has every column of the table to
        ' fill.
        _da_security_group_privilege = New SqlDataAdapter("SELECT * FROM security_group_privilege WHERE 1=2;", CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_security_group_privilege = New DataSet
        _da_security_group_privilege.Fill(_ds_security_group_privilege)
        _cmdBuilder = New SqlCommandBuilder(_da_security_group_privilege)
        
        Dim objrow As DataRow
        objrow = _ds_security_group_privilege.Tables(0).NewRow
        objrow.BeginEdit()
        ' Each of the three Guid columns is written only when its field differs from the Guid
        ' default. An unassigned key or reference column is left for the table to supply.
        If _security_group_privilege_id <> Nothing Then objrow.Item("security_group_privilege_id") = _security_group_privilege_id
        If _security_group_id <> Nothing Then objrow.Item("security_group_id") = _security_group_id
        If _security_privilege_id <> Nothing Then objrow.Item("security_privilege_id") = _security_privilege_id
        If Not _is_allowed Is Nothing Then objrow.Item("is_allowed") = _is_allowed
        If Not _ol_client_id Is Nothing Then objrow.Item("ol_client_id") = _ol_client_id
        objrow.EndEdit()
        _ds_security_group_privilege.Tables(0).Rows.Add(objrow)
        ' One INSERT is sent for the Added row. There is no False path because errors come back as
        ' exceptions.
        _da_security_group_privilege.Update(_ds_security_group_privilege)
        
        Return True
    End Function
    
    Public Function Update_security_group_privilege(ByVal p_id As Guid) As Boolean
        _da_security_group_privilege = New SqlDataAdapter("SELECT * FROM security_group_privilege WHERE security_group_privilege_id = '" & p_id.ToString & "';", CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_security_group_privilege = New DataSet
        _da_security_group_privilege.Fill(_ds_security_group_privilege)
        _cmdBuilder = New SqlCommandBuilder(_da_security_group_privilege)
        
        ' The row is read by its own key. If nothing matches, the method returns False and no
        ' UPDATE is sent.
        If _ds_security_group_privilege.Tables(0).Rows.Count = 0 Then
            Return False
        End If
        
        Dim objrow As DataRow
        objrow = _ds_security_group_privilege.Tables(0).Rows(0)
        objrow.BeginEdit()
        ' Assigning security_group_privilege_id rewrites the key column of the loaded row.
        ' Assigning the two reference ids moves the pairing to another group or privilege.
        If _security_group_privilege_id <> Nothing Then objrow.Item("security_group_privilege_id") = _security_group_privilege_id
        If _security_group_id <> Nothing Then objrow.Item("security_group_id") = _security_group_id
        If _security_privilege_id <> Nothing Then objrow.Item("security_privilege_id") = _security_privilege_id
        If Not _is_allowed Is Nothing Then objrow.Item("is_allowed") = _is_allowed
        If Not _ol_client_id Is Nothing Then objrow.Item("ol_client_id") = _ol_client_id
        objrow.EndEdit()
        
        _da_security_group_privilege.Update(_ds_security_group_privilege)
        
        Return True
    End Function
    
    Public Function Delete_security_group_privilege(ByVal p_id As Guid) As Boolean
        Dim strSql As String
        strSql = "DELETE FROM security_group_privilege WHERE security_group_privilege_id = '" & p_id.ToString & "';"
        Dim oSql As New SQLNative
        Dim intRecAffected As Integer = oSql.ExecuteSql(strSql, False)
        ' A return of 0 from ExecuteSql, as for an unknown key, gives False.
        If intRecAffected = 0 Then
            Return False
        Else
            Return True
        End If
    End Function
    
    ''' <summary>
    ''' The filter is security_group_id, so one call can remove many rows, all the privilege rows of
    ''' that group. True means at least one row was reported removed. False can simply mean the
    ''' group had none.
    ''' </summary>
    Public Function Delete_security_group_privilege_by_group_id(ByVal p_id As Guid) As Boolean
        Dim strSql As String
        strSql = "DELETE FROM security_group_privilege WHERE security_group_id = '" & p_id.ToString & "';"
        Dim oSql As New SQLNative
        Dim intRecAffected As Integer = oSql.ExecuteSql(strSql, False)
        If intRecAffected = 0 Then
            Return False
        Else
            Return True
        End If
    End Function
    
End Class
