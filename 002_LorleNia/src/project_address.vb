' Holds one project address and writes it to the project_address table. Insert and update load the
' table schema or the target row into a DataSet over the session connection "cnGlobal". They copy
' the set properties into the row and let a SqlCommandBuilder generate the SQL. Delete runs a
' single statement through SQLNative.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web

Public Class project_address
    'project_address_id
    'project_id
    'ol_client_id 
    'project_address1
    'project_address2
    'project_city
    'project_status
    'project_zip
    'project_state
    'project_country

    Public Property project_address_id As Guid
    Public Property project_id As Guid
    ''' <summary>
    ''' Because this is a plain Short, 0 counts as unset, so insert and update never write a client
    ''' id of 0.
    ''' </summary>
    Public Property ol_client_id As Short
    Public Property project_address1 As String
    Public Property project_address2 As String
    Public Property project_city As String
    Public Property project_status As String
    Public Property project_zip As String
    Public Property project_state As String
    Public Property project_country As String
    Private _ds_project_address As DataSet
    Private _da_project_address As SqlDataAdapter
    Private _cmdBuilder As SqlCommandBuilder

    ''' <summary>
    ''' Inserts one row from the set properties. Any exception, such as a constraint violation or a
    ''' missing session connection, returns False instead of propagating.
    ''' </summary>
    Public Function Insert_project_address() As Boolean
        Try
            ' WHERE 1=2 fetches only the column schema, which NewRow and the command builder need.
            _da_project_address = New SqlDataAdapter("SELECT * FROM project_address WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
            _ds_project_address = New DataSet
            _da_project_address.Fill(_ds_project_address)
            _cmdBuilder = New SqlCommandBuilder(_da_project_address)
            Dim rowProjectAddress As DataRow
            rowProjectAddress = _ds_project_address.Tables(0).NewRow
            rowProjectAddress.BeginEdit()

            If project_address_id <> Nothing Then rowProjectAddress("project_address_id") = project_address_id
            If project_id <> Nothing Then rowProjectAddress("project_id") = project_id
            ' Unset Guid properties (Guid.Empty), an ol_client_id of 0 and Nothing strings leave
            ' their columns DBNull in the new row.
            If ol_client_id <> Nothing Then rowProjectAddress("ol_client_id") = ol_client_id
            If project_address1 IsNot Nothing Then rowProjectAddress("project_address1") = project_address1
            If project_address2 IsNot Nothing Then rowProjectAddress("project_address2") = project_address2
            If project_city IsNot Nothing Then rowProjectAddress("project_city") = project_city
            If project_status IsNot Nothing Then rowProjectAddress("project_status") = project_status
            If project_zip IsNot Nothing Then rowProjectAddress("project_zip") = project_zip
            If project_state IsNot Nothing Then rowProjectAddress("project_state") = project_state
            If project_country IsNot Nothing Then rowProjectAddress("project_country") = project_country

            rowProjectAddress.EndEdit()

            _ds_project_address.Tables(0).Rows.Add(rowProjectAddress)
            _da_project_address.Update(_ds_project_address)
            Return True

        Catch ex As Exception
            ' The exception is discarded, so callers only learn that the insert failed.
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Overwrites only the set columns of the row with project_address_id p_id and returns False
    ''' when that row does not exist. Unlike insert it has no Try, so database errors reach the
    ''' caller.
    ''' </summary>
    Public Function Update_project_address(ByVal p_id As Guid) As Boolean
        _da_project_address = New SqlDataAdapter("SELECT * FROM project_address WHERE project_address_id = '" & p_id.ToString() & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_project_address = New DataSet
        _da_project_address.Fill(_ds_project_address)
        _cmdBuilder = New SqlCommandBuilder(_da_project_address)
        Dim rowProjectAddress As DataRow

        ' Returning here skips the edit entirely, so the stored row is unchanged.
        If _ds_project_address.Tables(0).Rows.Count = 0 Then Return False
        rowProjectAddress = _ds_project_address.Tables(0).Rows(0)

        rowProjectAddress.BeginEdit()

        If project_address_id <> Nothing Then rowProjectAddress("project_address_id") = project_address_id
        If project_id <> Nothing Then rowProjectAddress("project_id") = project_id
        If ol_client_id <> Nothing Then rowProjectAddress("ol_client_id") = ol_client_id
        If project_address1 IsNot Nothing Then rowProjectAddress("project_address1") = project_address1
        If project_address2 IsNot Nothing Then rowProjectAddress("project_address2") = project_address2
        If project_city IsNot Nothing Then rowProjectAddress("project_city") = project_city
        If project_status IsNot Nothing Then rowProjectAddress("project_status") = project_status
        If project_zip IsNot Nothing Then rowProjectAddress("project_zip") = project_zip
        If project_state IsNot Nothing Then rowProjectAddress("project_state") = project_state
        If project_country IsNot Nothing Then rowProjectAddress("project_country") = project_country

        rowProjectAddress.EndEdit()

        ' The UPDATE the builder generates needs key column information from the SELECT * result.
        _da_project_address.Update(_ds_project_address)

        Return True
    End Function
    ''' <summary>
    ''' Deletes the address with this id and returns True when ExecuteSql's result is nonzero.
    ''' </summary>
    Public Function Delete_project_address(ByVal p_id As Guid) As Boolean
        Dim strSQL As String = "DELETE FROM project_address WHERE project_address_id = '" & p_id.ToString() & "';"
        Dim oSQLNative As New SQLNative
        Return oSQLNative.ExecuteSql(strSQL, False) <> 0
    End Function
End Class
