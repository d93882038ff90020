' Maps one row of the document_project table onto the public properties and writes it through the
' SqlConnection stored in the session under "cnGlobal". Insert and update go through a
' SqlDataAdapter whose write command a SqlCommandBuilder derives from the SELECT, while delete
' sends a built DELETE statement to SQLNative. Only non-empty Guids and nullable values that hold
' a value reach the row, so callers set the properties first.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web

Public Class document_project

    Public Property document_project_id() As Guid
    Public Property document_id() As Guid
    Public Property project_id() As Guid
    Public Property ol_client_id() As Nullable(Of Integer)

    Private _ds_document_project As DataSet
    Private _da_document_project As SqlClient.SqlDataAdapter
    Private _cmdBuilder As SqlCommandBuilder

    Public Function Insert_document_project() As Boolean
        ' The always-false WHERE returns no rows, only the columns, so the empty table supplies
        ' the schema for NewRow and the builder derives the INSERT.
        _da_document_project = New SqlClient.SqlDataAdapter("SELECT * FROM document_project WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_document_project = New DataSet()
        _da_document_project.Fill(_ds_document_project)
        _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_document_project)

        Dim r As DataRow
        r = _ds_document_project.Tables(0).NewRow()
        r.BeginEdit()
        ' A Guid.Empty or valueless property leaves its column null in the new row.
        If Me.document_project_id <> System.Guid.Empty Then
            r("document_project_id") = Me.document_project_id
        End If
        If Me.document_id <> System.Guid.Empty Then
            r("document_id") = Me.document_id
        End If
        If Me.project_id <> System.Guid.Empty Then
            r("project_id") = Me.project_id
        End If
        If Me.ol_client_id.HasValue Then
            r("ol_client_id") = Me.ol_client_id
        End If
        r.EndEdit()

        _ds_document_project.Tables(0).Rows.Add(r)
        _da_document_project.Update(_ds_document_project)
        ' Returns True unless Fill or Update throws.
        Return True
    End Function

    Public Function Update_document_project(ByVal p_id As Guid, Optional ByVal document_id As String = "") As Boolean
        Dim sql As String
        ' Without document_id the lookup uses p_id. With it, all rows of the document load, yet
        ' only Rows(0) is changed.
        If document_id = "" Then
            sql = "SELECT * FROM document_project WHERE document_project_id = '" & p_id.ToString & "';"
        Else
            sql = "SELECT * FROM document_project WHERE document_id = '" & document_id.Replace("'", "''") & "';"
        End If

        _da_document_project = New SqlClient.SqlDataAdapter(sql, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_document_project = New DataSet()
        _da_document_project.Fill(_ds_document_project)
        _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_document_project)

        ' Nothing matched, so no write happens and the result is False.
        If _ds_document_project.Tables(0).Rows.Count = 0 Then
            Return False
        End If

        Dim r As DataRow = _ds_document_project.Tables(0).Rows(0)
        r.BeginEdit()
        If Me.document_project_id <> System.Guid.Empty Then
            r("document_project_id") = Me.document_project_id
        End If
        ' The parameter shadows the property of the same name. An empty string counts as Nothing,
        ' so the column is kept, and a non-Guid string throws a FormatException in New Guid.
        If document_id <> Nothing Then
            r("document_id") = New Guid(document_id)
        End If
        If Me.project_id <> System.Guid.Empty Then
            r("project_id") = Me.project_id
        End If
        If Me.ol_client_id.HasValue Then
            r("ol_client_id") = Me.ol_client_id
        End If

        r.EndEdit()

        ' The builder needs the table's primary key among the selected columns to produce this
        ' UPDATE.
        _da_document_project.Update(_ds_document_project)
        Return True
    End Function

    Public Function Delete_document_project(ByVal p_id As Guid, Optional ByVal pdocument_id As String = "") As Boolean
        Dim strsql As String
        ' The target is one row by p_id, or all rows of pdocument_id after its single quotes are
        ' doubled. The result comes straight from ExecuteSql.
        If pdocument_id = "" Then
            strsql = "DELETE FROM document_project WHERE document_project_id = '" & p_id.ToString & "';"
        Else
            strsql = "DELETE FROM document_project WHERE document_id = '" & pdocument_id.Replace("'", "''") & "';"
        End If
        Dim sql As SQLNative = New SQLNative
        Return sql.ExecuteSql(strsql, False)
    End Function

End Class
