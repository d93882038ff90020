' Follows the same pattern for drawing_project, which links a drawing to a project. Property
' values flow into one DataSet row, and an SqlCommandBuilder writes that row through the session's
' "cnGlobal" connection. Deletes go through SQLNative as plain SQL. Update and Delete can target
' either one link by its id or the links of a drawing.
Imports System.Data.SqlClient
Imports System.Web

Public Class drawing_project
    Public Property drawing_project_id As Guid
    Public Property drawing_id As Guid
    Public Property project_id As Guid
    Public Property ol_client_id As Short?

    Private _ds_drawing_project As DataSet
    Private _da_drawing_project As SqlDataAdapter
    Private _cmdBuilder As SqlCommandBuilder

    Public Function Insert_drawing_project() As Boolean
        ' The empty result only supplies the column layout for the new row.
        _da_drawing_project = New SqlDataAdapter("SELECT * FROM drawing_project WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_drawing_project = New DataSet
        _da_drawing_project.Fill(_ds_drawing_project)
        _cmdBuilder = New SqlCommandBuilder(_da_drawing_project)

        Dim row As DataRow
        row = _ds_drawing_project.Tables(0).NewRow
        row.BeginEdit()
        ' Guid.Empty and Nothing count as unset and leave the new row's column DBNull.
        If drawing_project_id <> Nothing Then row("drawing_project_id") = drawing_project_id
        If drawing_id <> Nothing Then row("drawing_id") = drawing_id
        If project_id <> nothing Then row("project_id") = project_id
        If ol_client_id IsNot Nothing Then row("ol_client_id") = ol_client_id

        row.EndEdit()
        _ds_drawing_project.Tables(0).Rows.Add(row)
        _da_drawing_project.Update(_ds_drawing_project)

        Return True

    End Function

    ''' <summary>
    ''' Returns False when no row matches and True otherwise; write errors are thrown.
    ''' </summary>
    Public Function Update_drawing_project(p_id As Guid, Optional drawingid As String = "") As Boolean
        Dim sqlstatement As String
        If drawingid = "" Then
            sqlstatement = "SELECT * FROM drawing_project WHERE drawing_project_id = '" & p_id.ToString & "';"
        Else
            ' A drawing id overrides p_id, and its quotes are doubled so the value stays one
            ' literal.
            sqlstatement = "SELECT * FROM drawing_project WHERE drawing_id = '" & Replace(drawingid, "'", "''") & "';"
        End If

        _da_drawing_project = New SqlDataAdapter(sqlstatement, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_drawing_project = New DataSet
        _da_drawing_project.Fill(_ds_drawing_project)
        _cmdBuilder = New SqlCommandBuilder(_da_drawing_project)

        If _ds_drawing_project.Tables(0).Rows.Count = 0 Then
            Return False
        End If
        Dim row As DataRow
        ' With a drawing id several rows can match, yet only the first is edited. Without ORDER
        ' BY, which row comes first is not fixed.
        row = _ds_drawing_project.Tables(0).Rows(0)

        row.BeginEdit()

        ' Only set values overwrite the loaded row; unset ones keep what is stored.
        If drawing_project_id <> Nothing Then row("drawing_project_id") = drawing_project_id
        If drawing_id <> Nothing Then row("drawing_id") = drawing_id
        If project_id <> nothing Then row("project_id") = project_id
        If ol_client_id IsNot Nothing Then row("ol_client_id") = ol_client_id

        row.EndEdit()
        _da_drawing_project.Update(_ds_drawing_project)
        Return True
    End Function

    Public Function Delete_drawing_project(p_id As Guid, Optional pDrawID As String = "") As Boolean
        Dim sqlstatement As String
        ' An empty pDrawID deletes one link by its id; any other value removes every link of that
        ' drawing.
        If pDrawID = "" Then
            sqlstatement = "DELETE FROM drawing_project WHERE drawing_project_id = '" & p_id.ToString & "';"
        Else
            sqlstatement = "DELETE FROM drawing_project WHERE drawing_id = '" & Replace(pDrawID, "'", "''") & "';"
        End If

        Dim sql As New SQLNative
        Return sql.ExecuteSql(sqlstatement, False) <> False
    End Function
End Class
