' Maintains the rfi_project table, which links an rfi_id to a project_id. Insert and Update use
' the same schema-fill and command-builder pattern as the rfi class on the "cnGlobal" session
' connection. Update can find its row either by rfi_project_id or by rfi_id. Delete removes every
' row of a given rfi through SQLNative.
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.HttpContext

Public Class rfi_project
    Public Property rfi_project_id() As Guid
    Public Property rfi_id() As Guid
    Public Property project_id() As Guid
    Public Property ol_client_id() As Nullable(Of Int16)

    Dim _ds_rfi_project As DataSet
    Dim _da_rfi_project As SqlDataAdapter
    Dim _cmdBuilder As SqlCommandBuilder

    Public Function Insert_rfi_project() As Boolean

        _da_rfi_project = New SqlDataAdapter("SELECT * FROM rfi_project WHERE 1=2;", CType(Current.Session("cnGlobal"), SqlConnection))
        _ds_rfi_project = New DataSet
        _da_rfi_project.Fill(_ds_rfi_project)

        _cmdBuilder = New SqlCommandBuilder(_da_rfi_project)

        Dim newrow As DataRow = _ds_rfi_project.Tables(0).NewRow()

        With newrow
            .BeginEdit()
            If Me.rfi_project_id <> Nothing Then .Item("rfi_project_id") = Me.rfi_project_id
            If Me.rfi_id <> Nothing Then .Item("rfi_id") = Me.rfi_id
            If Me.project_id <> Nothing Then .Item("project_id") = Me.project_id
            If Not IsNothing(Me.ol_client_id) Then .Item("ol_client_id") = Me.ol_client_id
            .EndEdit()
        End With

        _ds_rfi_project.Tables(0).Rows.Add(newrow)
        _da_rfi_project.Update(_ds_rfi_project)

        Return True
    End Function

    ''' <summary>
    ''' When rfiid is empty, the row is found by p_id as rfi_project_id. Otherwise p_id is ignored
    ''' and the row is looked up by rfi_id.
    ''' </summary>
    Public Function Update_rfi_project(ByVal p_id As Guid, Optional rfiid As String = "") As Boolean
        Dim newrow As DataRow

        If rfiid = "" Then
            _da_rfi_project = New SqlDataAdapter("SELECT * FROM rfi_project WHERE rfi_project_id = '" & p_id.ToString & "';", CType(Current.Session("cnGlobal"), SqlConnection))
        Else
            ' The rfi_id lookup passes rfiid as a string parameter rather than joining it into the
            ' query text.
            _da_rfi_project = New SqlDataAdapter("SELECT * FROM rfi_project WHERE rfi_id = @rfi_id;", CType(Current.Session("cnGlobal"), SqlConnection))
            _da_rfi_project.SelectCommand.Parameters.AddWithValue("@rfi_id", rfiid)

        End If
        _ds_rfi_project = New DataSet
        _da_rfi_project.Fill(_ds_rfi_project)

        _cmdBuilder = New SqlCommandBuilder(_da_rfi_project)

        If _ds_rfi_project.Tables(0).Rows.Count = 0 Then Return False

        ' A lookup by rfi_id can return several rows, but only the first one that Fill returns is
        ' edited and saved.
        newrow = _ds_rfi_project.Tables(0).Rows(0)
        With newrow
            .BeginEdit()
            If Me.rfi_project_id <> Nothing Then .Item("rfi_project_id") = Me.rfi_project_id
            If Me.rfi_id <> Nothing Then .Item("rfi_id") = Me.rfi_id
            If Me.project_id <> Nothing Then .Item("project_id") = Me.project_id
            If Not IsNothing(Me.ol_client_id) Then .Item("ol_client_id") = Me.ol_client_id
            .EndEdit()
        End With
        _da_rfi_project.Update(_ds_rfi_project)
        Return True
    End Function

    Public Function Delete_rfi_project(ByVal p_id As Guid) As Boolean
        ' Matches on rfi_id, so every project link of that rfi is deleted.
        Dim _sql As String = "DELETE FROM rfi_project WHERE rfi_id = '" & p_id.ToString & "';"
        Dim SQL As New SQLNative
        Return (SQL.ExecuteSql(_sql, False) <> 0)
    End Function


End Class
