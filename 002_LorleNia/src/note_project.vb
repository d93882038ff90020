' Persists rows of the note_project table, which ties a note to a project, using the same adapter
' and command-builder pattern as the note class over the session connection "cnGlobal". Update
' finds its row by note_project_id, or by note_id when a note id string is passed. Delete removes
' either all of a note's project links or only the link to one project.
Imports System.Web

Public Class note_project
    Public Property note_project_id As Guid
    Public Property note_id As Guid
    Public Property project_id As Guid
    Public Property ol_client_id As Int16
    ''' <summary>
    ''' This is a string tested with IsNot, so an empty string is written as is and only Nothing
    ''' leaves the column unassigned.
    ''' </summary>
    Public Property note_id_old As String

    Dim _ds_note_project As DataSet
    Dim _da_note_project As SqlClient.SqlDataAdapter
    Dim _cmdBuilder As SqlClient.SqlCommandBuilder

    Public Function Insert_note_project() As Boolean
        _da_note_project = New SqlClient.SqlDataAdapter("SELECT * FROM note_project WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        _ds_note_project = New DataSet
        _da_note_project.Fill(_ds_note_project)

        _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_note_project)
        Dim dr_note_project As DataRow
        dr_note_project = _ds_note_project.Tables(0).NewRow
        dr_note_project.BeginEdit()
        If note_project_id <> Nothing Then
            dr_note_project("note_project_id") = note_project_id
        End If
        If note_id <> Nothing Then
            dr_note_project("note_id") = note_id
        End If
        If project_id <> Nothing Then
            dr_note_project("project_id") = project_id
        End If
        ' For an Int16, Nothing equals 0, so a zero ol_client_id is skipped and the new row keeps
        ' the column's default.
        If ol_client_id <> Nothing Then
            dr_note_project("ol_client_id") = ol_client_id
        End If
        If note_id_old IsNot Nothing Then
            dr_note_project("note_id_old") = note_id_old
        End If
        dr_note_project.EndEdit()
        _ds_note_project.Tables(0).Rows.Add(dr_note_project)
        _da_note_project.Update(_ds_note_project)

        Return True
    End Function
    Public Function Update_note_project(ByVal p_id As Guid, Optional ByVal noteid As String = "") As Boolean
        Dim strSQL As String
        ' When noteid is given, p_id is ignored entirely and the row is looked up by note_id, with
        ' the value bound as a parameter rather than concatenated.
        If noteid = "" Then 'Update by note_project_id
            strSQL = "SELECT * FROM note_project WHERE note_project_id = '" & p_id.ToString & "';"
        Else 'Update from old Note
            strSQL = "SELECT * FROM note_project WHERE note_id = @note_id;"
        End If
        _da_note_project = New SqlClient.SqlDataAdapter(strSQL, CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        ' The parameter is added only in the note_id branch, because the other query has no
        ' @note_id placeholder.
        If noteid <> "" Then
            _da_note_project.SelectCommand.Parameters.AddWithValue("@note_id", noteid)
        End If

        _ds_note_project = New DataSet
        _da_note_project.Fill(_ds_note_project)

        _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_note_project)
        ' A note_id lookup may match several rows, but only the first returned is changed, and the
        ' query has no ordering to decide which one that is.
        If _ds_note_project.Tables(0).Rows.Count = 0 Then
            Return False
        End If
        Dim dr_note_project As DataRow = _ds_note_project.Tables(0).Rows(0)
        dr_note_project.BeginEdit()
        If note_project_id <> Nothing Then
            dr_note_project("note_project_id") = note_project_id
        End If
        If note_id <> Nothing Then
            dr_note_project("note_id") = note_id
        End If
        If project_id <> Nothing Then
            dr_note_project("project_id") = project_id
        End If
        If ol_client_id <> Nothing Then
            dr_note_project("ol_client_id") = ol_client_id
        End If
        If note_id_old IsNot Nothing Then
            dr_note_project("note_id_old") = note_id_old
        End If

        dr_note_project.EndEdit()

        _da_note_project.Update(_ds_note_project)
        Return True
    End Function
    Public Function Delete_note_project(ByVal note_id As Guid, Optional ByVal project_id As String = "") As Boolean
        Dim strSQl As String
        ' A blank or all-space project_id deletes all of the note's project links; otherwise only
        ' the link to that project is removed. Single quotes are doubled so that a value such as
        ' a'b becomes a''b inside the literal.
        If project_id.Trim <> "" Then
            strSQl = "DELETE FROM note_project WHERE note_id = '" & note_id.ToString & "' AND project_id='" & project_id.ToString.Replace("'", "''") & "';"
        Else
            strSQl = "DELETE FROM note_project WHERE note_id = '" & note_id.ToString & "';"
        End If

        Dim data As New SQLNative
        Return data.ExecuteSql(strSQl, False)
    End Function
End Class
