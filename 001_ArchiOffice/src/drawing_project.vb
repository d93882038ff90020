' Keeps the drawing_project table in step with the public properties, using the SqlConnection held
' in the session under "cnGlobal". Insert loads only the column schema, fills a new row and lets a
' command builder produce the INSERT. Update loads the target row and changes it in place. Delete
' sends its SQL through SQLNative. Columns whose property is Guid.Empty or a Nullable without a
' value are not written, so callers set the properties first.
Option Strict On

Imports System
Imports System.Data
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class drawing_project
    Public Property drawing_project_id As Guid
    Public Property drawing_id As Guid
    Public Property project_id As Guid
    Public Property ol_client_id As Short?

    Private _ds_drawing_project As DataSet
    Private _da_drawing_project As SqlDataAdapter
    Private _cmdBuilder As SqlCommandBuilder

    Public Function Insert_drawing_project() As Boolean
        'D1 - Data Instantiation (no connection override)
        _da_drawing_project = New SqlDataAdapter("SELECT * FROM drawing_project WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_drawing_project = New DataSet()
        _da_drawing_project.Fill(_ds_drawing_project)
        _cmdBuilder = New SqlCommandBuilder(_da_drawing_project)

        'D2 - Establish New Row Associations
        Dim drNew As DataRow = _ds_drawing_project.Tables(0).NewRow
        drNew.BeginEdit()

        If drawing_project_id <> Nothing Then drNew("drawing_project_id") = drawing_project_id
        If drawing_id <> Nothing Then drNew("drawing_id") = drawing_id
        If project_id <> Nothing Then drNew("project_id") = project_id
        If ol_client_id.HasValue Then drNew("ol_client_id") = ol_client_id

        drNew.EndEdit()
        _ds_drawing_project.Tables(0).Rows.Add(drNew)
        _da_drawing_project.Update(_ds_drawing_project)

        Return True
    End Function

    Public Function Update_drawing_project(p_id As Guid, Optional drawingid As String = "") As Boolean
        'D1 - Data Instantiation (no connection override)
        Dim sql As String
        ' With drawingid empty the row is found by p_id; otherwise p_id is ignored and rows are
        ' matched by drawing_id through a parameter.
        If drawingid = "" Then
            sql = "SELECT * FROM drawing_project WHERE drawing_project_id = '" & p_id.ToString & "';"
        Else
            sql = "SELECT * FROM drawing_project WHERE drawing_id = @drawing_id;"
        End If

        _da_drawing_project = New SqlDataAdapter(sql, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        If drawingid <> "" Then _da_drawing_project.SelectCommand.Parameters.AddWithValue("@drawing_id", drawingid)
        _ds_drawing_project = New DataSet()
        _da_drawing_project.Fill(_ds_drawing_project)
        ' The builder must exist before Update is called; generating an UPDATE also needs key
        ' column information in the selected schema.
        _cmdBuilder = New SqlCommandBuilder(_da_drawing_project)

        If _ds_drawing_project.Tables(0).Rows.Count = 0 Then Return False

        'D2 - Establish New Row Associations
        Dim drDest As DataRow = _ds_drawing_project.Tables(0).Rows(0)
        drDest.BeginEdit()

        If drawing_project_id <> Nothing Then drDest("drawing_project_id") = drawing_project_id
        If drawing_id <> Nothing Then drDest("drawing_id") = drawing_id
        If project_id <> Nothing Then drDest("project_id") = project_id
        If ol_client_id.HasValue Then drDest("ol_client_id") = ol_client_id

        drDest.EndEdit()
        _da_drawing_project.Update(_ds_drawing_project)

        ' True once Update returns, whether or not any column actually changed.
        Return True
    End Function

    Public Function Delete_drawing_project(p_id As Guid, Optional pDrawID As String = "") As Boolean
        Dim sql As String
        If pDrawID = "" Then
            sql = "DELETE FROM drawing_project WHERE drawing_project_id = '" & p_id.ToString & "';"
        Else
            ' Quotes in pDrawID are doubled so the value stays inside its string literal.
            sql = "DELETE FROM drawing_project WHERE drawing_id = '" & Replace(pDrawID, "'", "''") & "';"
        End If

        Dim sqln As New SQLNative
        Return sqln.ExecuteSql(sql, False) <> 0
    End Function

End Class
