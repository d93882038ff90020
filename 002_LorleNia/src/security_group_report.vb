' Holds one security_group_report row, which links a report_id to a security_group_id with
' is_allowed and ol_client_id. Insert_security_group_report and Update_security_group_report build
' a DataTable from the session's "cnGlobal" connection, copy in only the assigned fields and let
' an SqlCommandBuilder issue the INSERT or UPDATE. The two delete methods run SQL through
' SQLNative, either for one row by key or for all rows of a group.
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web

Public Class security_group_report
    Private _ds_security_group_report As DataSet
    Private _da_security_group_report As SqlDataAdapter
    Private _cmdBuilder As SqlCommandBuilder
    
    ''' <summary>
    ''' Guid fields at their default value, and Nullable fields without a value, count as
    ''' unassigned. The write methods skip those columns.
    ''' </summary>
    Private _security_group_report_id As Guid
    Private _report_id As Guid
    Private _security_group_id As Guid
    Private _is_allowed As Nullable(Of Integer)
    Private _ol_client_id As Nullable(Of Integer)
    
    Public Sub New()
        fpSetVariableToNothing()
    End Sub
    
    Public Property security_group_report_id() As Guid
        Get
            Return _security_group_report_id
        End Get
        Set(ByVal Value As Guid)
            _security_group_report_id = Value
        End Set
    End Property
    
    Public Property report_id() As Guid
        Get
            Return _report_id
        End Get
        Set(ByVal Value As Guid)
            _report_id = Value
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
    
    Public Property is_allowed() As Integer
        Get
            ' An unassigned is_allowed reads as 0 here, the same as an explicit 0. Insert and
            ' Update still distinguish the two because they test the field, not this property.
            Return _is_allowed.GetValueOrDefault()
        End Get
        Set(ByVal Value As Integer)
            _is_allowed = Value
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
    
    Private Sub fpSetVariableToNothing()
        _security_group_report_id = Nothing
        _report_id = Nothing
        _security_group_id = Nothing
        _is_allowed = Nothing
        _ol_client_id = Nothing
    End Sub
    
    Public Function Insert_security_group_report() As Boolean
        ' No row satisfies 1=2, so Fill yields just the column layout that NewRow and the command
        ' builder need.
        _da_security_group_report = New SqlDataAdapter("SELECT * FROM security_group_report WHERE 1=2;", CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_security_group_report = New DataSet
        _da_security_group_report.Fill(_ds_security_group_report)
        _cmdBuilder = New SqlCommandBuilder(_da_security_group_report)
        
        Dim objrow As DataRow
        objrow = _ds_security_group_report.Tables(0).NewRow
        objrow.BeginEdit()
        ' Each Guid column is filled only when its field is not the Guid default. A report or
        ' group link never assigned stays as the table supplies it.
        If _security_group_report_id <> Nothing Then objrow.Item("security_group_report_id") = _security_group_report_id
        If _report_id <> Nothing Then objrow.Item("report_id") = _report_id
        If _security_group_id <> Nothing Then objrow.Item("security_group_id") = _security_group_id
        If Not _is_allowed Is Nothing Then objrow.Item("is_allowed") = _is_allowed
        If Not _ol_client_id Is Nothing Then objrow.Item("ol_client_id") = _ol_client_id
        objrow.EndEdit()
        _ds_security_group_report.Tables(0).Rows.Add(objrow)
        ' Update turns the single Added row into one INSERT. Errors raise exceptions rather than
        ' returning False.
        _da_security_group_report.Update(_ds_security_group_report)
        
        Return True
    End Function
    
    Public Function Update_security_group_report(ByVal p_id As Guid) As Boolean
        _da_security_group_report = New SqlDataAdapter("SELECT * FROM security_group_report WHERE security_group_report_id = '" & p_id.ToString & "';", CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_security_group_report = New DataSet
        _da_security_group_report.Fill(_ds_security_group_report)
        _cmdBuilder = New SqlCommandBuilder(_da_security_group_report)
        
        ' An unknown p_id returns False before any write.
        If _ds_security_group_report.Tables(0).Rows.Count = 0 Then
            Return False
        End If
        
        Dim objrow As DataRow
        ' Only the first loaded row is edited. The builder relies on the key column in the SELECT
        ' to form the UPDATE.
        objrow = _ds_security_group_report.Tables(0).Rows(0)
        objrow.BeginEdit()
        If _security_group_report_id <> Nothing Then objrow.Item("security_group_report_id") = _security_group_report_id
        If _report_id <> Nothing Then objrow.Item("report_id") = _report_id
        If _security_group_id <> Nothing Then objrow.Item("security_group_id") = _security_group_id
        If Not _is_allowed Is Nothing Then objrow.Item("is_allowed") = _is_allowed
        If Not _ol_client_id Is Nothing Then objrow.Item("ol_client_id") = _ol_client_id
        objrow.EndEdit()
        
        _da_security_group_report.Update(_ds_security_group_report)
        
        Return True
    End Function
    
    Public Function Delete_security_group_report(ByVal p_id As Guid) As Boolean
        Dim strSql As String
        strSql = "DELETE FROM security_group_report WHERE security_group_report_id = '" & p_id.ToString & "';"
        Dim oSql As New SQLNative
        Dim intRecAffected As Integer = oSql.ExecuteSql(strSql, False)
        ' False reflects ExecuteSql returning 0, such as for a key with no row.
        If intRecAffected = 0 Then
            Return False
        Else
            Return True
        End If
    End Function
    
    ''' <summary>
    ''' Matching on security_group_id removes every report link of that group in one statement.
    ''' False means no row was reported removed, which also happens for a group with no links.
    ''' </summary>
    Public Function Delete_security_group_report_by_group_id(ByVal p_id As Guid) As Boolean
        Dim strSql As String
        strSql = "DELETE FROM security_group_report WHERE security_group_id = '" & p_id.ToString & "';"
        Dim oSql As New SQLNative
        Dim intRecAffected As Integer = oSql.ExecuteSql(strSql, False)
        If intRecAffected = 0 Then
            Return False
        Else
            Return True
        End If
    End Function
    
End Class
