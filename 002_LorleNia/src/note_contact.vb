' Reads and writes rows of the note_contact table, which pairs a note with a contact, following
' the same pattern as the note class. Each write reloads through a SqlDataAdapter on the session
' connection "cnGlobal" and sets non-default properties on the row. A SqlCommandBuilder then
' issues the INSERT or UPDATE. Deletion runs plain SQL through SQLNative, either by the link's own
' id or by the note and contact pair.
Imports System.Web

Public Class note_contact
    Public Property note_contact_id As Guid
    Public Property note_id As Guid
    Public Property contact_id As Guid
    Public Property ol_client_id As Int16
    ''' <summary>
    ''' The default is an empty string, which the &lt;&gt; Nothing tests below treat as unset, so
    ''' the column is written only once a non-empty name is assigned.
    ''' </summary>
    Public Property clc_contact_fullname As String = String.Empty

    Dim _ds_note_contact As DataSet
    Dim _da_note_contact As SqlClient.SqlDataAdapter
    Dim _cmdBuilder As SqlClient.SqlCommandBuilder

    Public Function Insert_note_contact() As Boolean
        ' The 1=2 condition yields an empty result that still carries the table schema for NewRow
        ' and the builder.
        _da_note_contact = New SqlClient.SqlDataAdapter("SELECT * FROM note_contact WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        _ds_note_contact = New DataSet
        _da_note_contact.Fill(_ds_note_contact)

        _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_note_contact)
        Dim dr_note_contact As DataRow
        dr_note_contact = _ds_note_contact.Tables(0).NewRow
        dr_note_contact.BeginEdit()
        If note_contact_id <> Nothing Then
            dr_note_contact("note_contact_id") = note_contact_id
        End If
        If note_id <> Nothing Then
            dr_note_contact("note_id") = note_id
        End If
        If contact_id <> Nothing Then
            dr_note_contact("contact_id") = contact_id
        End If
        If ol_client_id <> Nothing Then
            dr_note_contact("ol_client_id") = ol_client_id
        End If
        ' VB string comparison treats Nothing and an empty string as equal. So unlike the IsNot
        ' tests in note, this skips both a null and an empty name.
        If clc_contact_fullname <> Nothing Then
            dr_note_contact("clc_contact_fullname") = clc_contact_fullname
        End If
        dr_note_contact.EndEdit()
        _ds_note_contact.Tables(0).Rows.Add(dr_note_contact)
        _da_note_contact.Update(_ds_note_contact)

        Return True
    End Function
    Public Function Update_note_contact(ByVal p_id As Guid) As Boolean
        _da_note_contact = New SqlClient.SqlDataAdapter("SELECT * FROM note_contact WHERE note_contact_id = '" & p_id.ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        _ds_note_contact = New DataSet
        _da_note_contact.Fill(_ds_note_contact)

        _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_note_contact)
        ' Returns False when the id matches no row. Otherwise the first row returned is edited and
        ' saved.
        If _ds_note_contact.Tables(0).Rows.Count = 0 Then
            Return False
        End If
        Dim dr_note_contact As DataRow = _ds_note_contact.Tables(0).Rows(0)
        dr_note_contact.BeginEdit()
        If note_contact_id <> Nothing Then
            dr_note_contact("note_contact_id") = note_contact_id
        End If
        If note_id <> Nothing Then
            dr_note_contact("note_id") = note_id
        End If
        If contact_id <> Nothing Then
            dr_note_contact("contact_id") = contact_id
        End If
        If ol_client_id <> Nothing Then
            dr_note_contact("ol_client_id") = ol_client_id
        End If
        If clc_contact_fullname <> Nothing Then
            dr_note_contact("clc_contact_fullname") = clc_contact_fullname
        End If
        dr_note_contact.EndEdit()

        _da_note_contact.Update(_ds_note_contact)
        Return True
    End Function
    Public Function Delete_note_contact(ByVal p_id As Guid) As Boolean
        Dim strSQl As String = "DELETE FROM note_contact WHERE note_contact_id = '" & p_id.ToString & "';"
        Dim data As New SQLNative
        Return data.ExecuteSql(strSQl, False)
    End Function
    ''' <summary>
    ''' Removes every link row for the given note and contact pair, which may be more than one if
    ''' duplicates exist, without needing the link's own id.
    ''' </summary>
    Public Function Delete_note_contact(ByVal note_id As Guid, ByVal contact_id As Guid) As Boolean
        Dim strSQl As String = "DELETE FROM note_contact WHERE note_id = '" & note_id.ToString & "' AND contact_id='" & contact_id.ToString & "';"
        Dim data As New SQLNative
        Return data.ExecuteSql(strSQl, False)
    End Function
End Class
