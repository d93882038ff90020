' Writes rows of the drawing_contact table from the four public properties, using the
' SqlConnection kept in the session under "cnGlobal". Insert and update each build a new adapter,
' DataSet and command builder, load the schema or the target row, copy in only the properties that
' hold a value, and send the change with the adapter's Update. Delete builds its SQL text and
' passes it to SQLNative. Set the properties before calling Insert or Update.
Option Strict On

Imports System
Imports System.Data
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class drawing_contact
    Public Property drawing_contact_id As Guid
    Public Property drawing_id As Guid
    Public Property ol_client_id As Short?
    Public Property contact_id As Guid

    Private _ds_drawing_contact As DataSet
    Private _da_drawing_contact As SqlDataAdapter
    Private _cmdBuilder As SqlCommandBuilder

    Public Function Insert_drawing_contact() As Boolean
        'D1 - Data Instantiation (no connection override)
        _da_drawing_contact = New SqlDataAdapter("SELECT * FROM drawing_contact WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_drawing_contact = New DataSet()
        _da_drawing_contact.Fill(_ds_drawing_contact)
        ' The builder gives the adapter its INSERT command; without it Update would have no
        ' command for the added row.
        _cmdBuilder = New SqlCommandBuilder(_da_drawing_contact)

        'D2 - Establish New Row Associations
        Dim drNew As DataRow = _ds_drawing_contact.Tables(0).NewRow
        drNew.BeginEdit()

        ' A Guid equal to Guid.Empty counts as unset here, so that column is left out of the row.
        If drawing_contact_id <> Nothing Then drNew("drawing_contact_id") = drawing_contact_id
        If drawing_id <> Nothing Then drNew("drawing_id") = drawing_id
        If contact_id <> Nothing Then drNew("contact_id") = contact_id
        If ol_client_id.HasValue Then drNew("ol_client_id") = ol_client_id

        drNew.EndEdit()
        _ds_drawing_contact.Tables(0).Rows.Add(drNew)
        _da_drawing_contact.Update(_ds_drawing_contact)

        Return True
    End Function

    Public Function Update_drawing_contact(p_id As Guid) As Boolean
        'D1 - Data Instantiation (no connection override)
        _da_drawing_contact = New SqlDataAdapter("SELECT * FROM drawing_contact WHERE drawing_contact_id = '" & p_id.ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_drawing_contact = New DataSet()
        _da_drawing_contact.Fill(_ds_drawing_contact)
        _cmdBuilder = New SqlCommandBuilder(_da_drawing_contact)

        ' False means no row has that id; otherwise only the properties that hold a value
        ' overwrite columns, and the rest keep their stored values.
        If _ds_drawing_contact.Tables(0).Rows.Count = 0 Then Return False

        'D2 - Establish New Row Associations
        Dim drDest As DataRow = _ds_drawing_contact.Tables(0).Rows(0)
        drDest.BeginEdit()

        If drawing_contact_id <> Nothing Then drDest("drawing_contact_id") = drawing_contact_id
        If drawing_id <> Nothing Then drDest("drawing_id") = drawing_id
        If contact_id <> Nothing Then drDest("contact_id") = contact_id
        If ol_client_id.HasValue Then drDest("ol_client_id") = ol_client_id

        drDest.EndEdit()
        _da_drawing_contact.Update(_ds_drawing_contact)

        Return True
    End Function

    Public Function Delete_drawing_contact(p_id As Guid, Optional pDrawID As String = "") As Boolean
        Dim sql As String
        ' An empty pDrawID deletes one link by its id; any other value deletes every link of that
        ' drawing, and p_id is ignored.
        If pDrawID = String.Empty Then
            sql = "DELETE FROM drawing_contact WHERE drawing_contact_id = '" & p_id.ToString & "';"
        Else
            sql = "DELETE FROM drawing_contact WHERE drawing_id = '" & Replace(pDrawID, "'", "''") & "';"
        End If

        Dim sqln As New SQLNative
        ' True whenever ExecuteSql returns a nonzero result.
        Return sqln.ExecuteSql(sql, False) <> 0
    End Function

End Class
