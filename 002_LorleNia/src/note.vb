' Maps one row of the note table to properties and writes it back through ADO.NET. Insert_note and
' Update_note each build a SqlDataAdapter on the connection stored in the session under "cnGlobal"
' and fill a DataSet. A SqlCommandBuilder derives the INSERT or UPDATE from that select. Only
' properties that differ from their type's default are copied into the row before Update runs.
' Callers set the properties first and then call a write method; Delete_note ignores them and
' needs only the id.
Imports System.Web

Public Class note
    Public Property note_id As Guid
    Public Property created_by_id As Guid
    Public Property create_date As DateTime
    Public Property pref_note_type_id As Guid
    Public Property note_comment As String
    Public Property ol_client_id As Int16
    Public Property modify_date As DateTime
    Public Property modified_by_id As Guid
    Public Property clc_project_name As String
    Public Property clc_contact_name As String
    Public Property clc_project_number As String
    Public Property clc_project_id As Guid
    Public Property clc_project_name_full As String
    public Property clc_note_type As String


    ''' <summary>
    ''' Each write call replaces the adapter, data set and builder, so they hold only the state of
    ''' the most recent call and nothing carries over between calls.
    ''' </summary>
    Dim _ds_note As DataSet
    Dim _da_note As SqlClient.SqlDataAdapter
    Dim _cmdBuilder As SqlClient.SqlCommandBuilder

    Public Function Insert_note() As Boolean
        ' The WHERE 1=2 filter matches no rows, so Fill loads only the column schema that NewRow
        ' and the command builder need.
        _da_note = New SqlClient.SqlDataAdapter("SELECT * FROM note WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        _ds_note = New DataSet
        _da_note.Fill(_ds_note)

        ' The builder has to exist before Update runs, because it supplies the INSERT command from
        ' the adapter's select and the schema just filled.
        _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_note)
        Dim dr_note As DataRow
        dr_note = _ds_note.Tables(0).NewRow
        dr_note.BeginEdit()
        ' For a Guid, Nothing means Guid.Empty, so an empty id leaves the column unassigned rather
        ' than writing zeros. The same applies to DateTime.MinValue and to an ol_client_id of 0,
        ' which is therefore never assigned.
        If note_id <> Nothing Then
            dr_note("note_id") = note_id
        End If
        If created_by_id <> Nothing Then
            dr_note("created_by_id") = created_by_id
        End If
        If create_date <> Nothing Then
            dr_note("create_date") = create_date
        End If
        If pref_note_type_id <> Nothing Then
            dr_note("pref_note_type_id") = pref_note_type_id
        End If
        If note_comment IsNot Nothing Then
            dr_note("note_comment") = note_comment
        End If
        If ol_client_id <> Nothing Then
            dr_note("ol_client_id") = ol_client_id
        End If
        If modify_date <> Nothing Then
            dr_note("modify_date") = modify_date
        End If
        If modified_by_id <> Nothing Then
            dr_note("modified_by_id") = modified_by_id
        End If
        If clc_project_name IsNot Nothing Then
            dr_note("clc_project_name") = clc_project_name
        End If
        If clc_contact_name IsNot Nothing Then
            dr_note("clc_contact_name") = clc_contact_name
        End If
        If clc_project_number IsNot Nothing Then
            dr_note("clc_project_number") = clc_project_number
        End If
        If clc_project_id <> Nothing Then
            dr_note("clc_project_id") = clc_project_id
        End If
        If clc_project_name_full IsNot Nothing Then
            dr_note("clc_project_name_full") = clc_project_name_full
        End If
        If clc_note_type IsNot Nothing Then
            dr_note("clc_note_type") = clc_note_type
        End If
        dr_note.EndEdit()
        ' Rows.Add marks the row as Added, which is what makes Update send an INSERT. The function
        ' returns True whenever Update does not throw.
        _ds_note.Tables(0).Rows.Add(dr_note)
        _da_note.Update(_ds_note)

        Return True
    End Function
    Public Function Update_note(ByVal p_id As Guid) As Boolean
        ' The id is embedded as text in the hyphenated form Guid.ToString produces, compared
        ' against note_id inside a quoted literal.
        _da_note = New SqlClient.SqlDataAdapter("SELECT * FROM note WHERE note_id = '" & p_id.ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        _ds_note = New DataSet
        _da_note.Fill(_ds_note)

        _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_note)
        ' When no row matches there is nothing to update, so False is returned before any edit.
        If _ds_note.Tables(0).Rows.Count = 0 Then
            Return False
        End If
        Dim dr_note As DataRow = _ds_note.Tables(0).Rows(0)
        dr_note.BeginEdit()
        ' Only properties that differ from their default overwrite the loaded values, and the rest
        ' keep what the database already holds. A partial update therefore needs only the changed
        ' properties set.
        If note_id <> Nothing Then
            dr_note("note_id") = note_id
        End If
        If created_by_id <> Nothing Then
            dr_note("created_by_id") = created_by_id
        End If
        If create_date <> Nothing Then
            dr_note("create_date") = create_date
        End If
        If pref_note_type_id <> Nothing Then
            dr_note("pref_note_type_id") = pref_note_type_id
        End If
        If note_comment IsNot Nothing Then
            dr_note("note_comment") = note_comment
        End If
        If ol_client_id <> Nothing Then
            dr_note("ol_client_id") = ol_client_id
        End If
        If modify_date <> Nothing Then
            dr_note("modify_date") = modify_date
        End If
        If modified_by_id <> Nothing Then
            dr_note("modified_by_id") = modified_by_id
        End If
        If clc_project_name IsNot Nothing Then
            dr_note("clc_project_name") = clc_project_name
        End If
        ' Like the other strings, clc_contact_name uses IsNot, so an empty string is written
        ' and only Nothing counts as unset.
        If clc_contact_name IsNot Nothing Then
            dr_note("clc_contact_name") = clc_contact_name
        End If
        If clc_project_number IsNot Nothing Then
            dr_note("clc_project_number") = clc_project_number
        End If
        If clc_project_id <> Nothing Then
            dr_note("clc_project_id") = clc_project_id
        End If
        If clc_project_name_full IsNot Nothing Then
            dr_note("clc_project_name_full") = clc_project_name_full
        End If
        If clc_note_type IsNot Nothing Then
            dr_note("clc_note_type") = clc_note_type
        End If
        dr_note.EndEdit()

        ' After EndEdit the row is Modified, so Update sends the builder's UPDATE for it.
        _da_note.Update(_ds_note)
        Return True
    End Function
    Public Function Delete_note(ByVal p_id As Guid) As Boolean
        ' This path bypasses the adapter and runs a single DELETE through SQLNative, returning
        ' whatever its ExecuteSql reports.
        Dim strSQl As String = "DELETE FROM note WHERE note_id = '" & p_id.ToString & "';"
        Dim data As New SQLNative
        Return data.ExecuteSql(strSQl, False)
    End Function
End Class
