' Adds, changes and removes rows of drawing_contact, each linking one drawing to one contact.
' Insert and Update take their values from the public properties, so callers set those first. Both
' read through the SqlConnection held in the session under "cnGlobal" and let an SqlCommandBuilder
' write the edited row back.
Imports System.Data.SqlClient
Imports System.Web


Public Class drawing_contact
    Public Property drawing_contact_id As Guid
    Public Property drawing_id As Guid
    Public Property ol_client_id As Short?
    Public Property contact_id As Guid

    Private _ds_drawing_contact As DataSet
    Private _da_drawing_contact As SqlDataAdapter
    Private _cmdBuilder As SqlCommandBuilder

    Public Function Insert_drawing_contact() As Boolean
        ' WHERE 1=2 matches no row but still returns the table's columns, which gives NewRow below
        ' the full schema.
        _da_drawing_contact = New SqlDataAdapter("SELECT * FROM drawing_contact WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_drawing_contact = New DataSet
        _da_drawing_contact.Fill(_ds_drawing_contact)
        ' The builder derives the INSERT that Update uses from this SELECT.
        _cmdBuilder = New SqlCommandBuilder(_da_drawing_contact)

        Dim row As DataRow
        row = _ds_drawing_contact.Tables(0).NewRow
        row.BeginEdit()
        ' Comparing a Guid with Nothing compares it with Guid.Empty, so an unset id leaves the
        ' column DBNull.
        If drawing_contact_id <> Nothing Then
            row("drawing_contact_id") = drawing_contact_id
        End If
        If drawing_id <> Nothing Then
            row("drawing_id") = drawing_id
        End If
        If contact_id <> Nothing Then
            row("contact_id") = contact_id
        End If
        If ol_client_id IsNot Nothing Then
            row("ol_client_id") = ol_client_id
        End If
        row.EndEdit()
        _ds_drawing_contact.Tables(0).Rows.Add(row)
        _da_drawing_contact.Update(_ds_drawing_contact)

        ' A failed write surfaces as an exception, and this method never returns False.
        Return True

    End Function

    Public Function Update_drawing_contact(p_id As Guid) As Boolean
        _da_drawing_contact = New SqlDataAdapter("SELECT * FROM drawing_contact WHERE drawing_contact_id = '" & p_id.ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_drawing_contact = New DataSet
        _da_drawing_contact.Fill(_ds_drawing_contact)
        _cmdBuilder = New SqlCommandBuilder(_da_drawing_contact)


        If _ds_drawing_contact.Tables(0).Rows.Count = 0 Then
            Return False
        End If
        Dim row As DataRow
        row = _ds_drawing_contact.Tables(0).Rows(0)
        row.BeginEdit()
        ' Guid.Empty or Nothing keeps the loaded value, so this method cannot blank a column.
        If drawing_contact_id <> Nothing Then
            row("drawing_contact_id") = drawing_contact_id
        End If
        If drawing_id <> Nothing Then
            row("drawing_id") = drawing_id
        End If
        If contact_id <> Nothing Then
            row("contact_id") = contact_id
        End If
        If ol_client_id IsNot Nothing Then
            row("ol_client_id") = ol_client_id
        End If
        row.EndEdit()
        _da_drawing_contact.Update(_ds_drawing_contact)
        Return True
    End Function

    Public Function Delete_drawing_contact(p_id As Guid, Optional pDrawID As String = "") As Boolean
        Dim sqlstatement As String

        ' When a drawing id is given, p_id is ignored and every link of that drawing is deleted.
        ' Its single quotes are doubled to fit the SQL literal.
        If pDrawID = String.Empty Then
            sqlstatement = "DELETE FROM drawing_contact WHERE drawing_contact_id = '" & p_id.ToString & "';"
        Else
            sqlstatement = "DELETE FROM drawing_contact WHERE drawing_id = '" & Replace(pDrawID, "'", "''") & "';"
        End If

        Dim sql As New SQLNative
        Return sql.ExecuteSql(sqlstatement, False) <> False
    End Function
End Class
