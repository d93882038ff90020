' Maps one row of the document_contact table onto the public properties and writes it to the
' database through the SqlConnection kept in the web session under "cnGlobal". Insert and update
' load a DataSet through a SqlDataAdapter, let a SqlCommandBuilder derive the write command from
' the SELECT, change one DataRow and call Update. Delete builds a DELETE statement and passes it
' to SQLNative. Callers set the properties before calling insert or update, since only non-empty
' Guids and nullable values that hold a value are copied into the row.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web

Public Class document_contact

    Public Property document_contact_id() As Guid
    Public Property document_id() As Guid
    Public Property contact_id() As Guid
    Public Property ol_client_id() As Nullable(Of Integer)
    Public Property is_default_contact() As Nullable(Of Integer)

    ''' <summary>
    ''' Each call replaces the adapter, DataSet and builder, and they stay linked so that the
    ''' adapter's Update can use the commands the builder generates.
    ''' </summary>
    Private _ds_document_contact As DataSet
    Private _da_document_contact As SqlClient.SqlDataAdapter
    Private _cmdBuilder As SqlCommandBuilder

    Public Function Insert_document_contact() As Boolean
        ' WHERE 1=2 matches no row, so Fill brings only the column layout. NewRow then gets the
        ' right schema, and the builder derives the INSERT from this SELECT.
        _da_document_contact = New SqlClient.SqlDataAdapter("SELECT * FROM document_contact WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_document_contact = New DataSet()
        _da_document_contact.Fill(_ds_document_contact)
        _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_document_contact)

        Dim r As DataRow
        r = _ds_document_contact.Tables(0).NewRow()
        r.BeginEdit()
        ' Unset properties are skipped, so those columns stay null in the new row.
        If Me.document_contact_id <> System.Guid.Empty Then
            r("document_contact_id") = Me.document_contact_id
        End If
        If Me.document_id <> System.Guid.Empty Then
            r("document_id") = Me.document_id
        End If
        ' For a Guid, Nothing is Guid.Empty, so this test behaves like the other Guid checks.
        If Me.contact_id <> Nothing Then
            r("contact_id") = Me.contact_id
        End If
        If Me.ol_client_id.HasValue Then
            r("ol_client_id") = Me.ol_client_id
        End If
        If Me.is_default_contact.HasValue Then
            r("is_default_contact") = Me.is_default_contact
        End If
        r.EndEdit()

        _ds_document_contact.Tables(0).Rows.Add(r)
        _da_document_contact.Update(_ds_document_contact)
        ' True is returned whenever Update does not throw.
        Return True
    End Function

    Public Function Update_document_contact(ByVal p_id As Guid, Optional ByVal document_id As String = "") As Boolean
        Dim sql As String
        ' An empty document_id selects the row by p_id. Otherwise every row of that document is
        ' loaded, but only the first one is edited below.
        If document_id = "" Then
            sql = "SELECT * FROM document_contact WHERE document_contact_id = '" & p_id.ToString & "';"
        Else
            sql = "SELECT * FROM document_contact WHERE document_id = '" & document_id.Replace("'", "''") & "';"
        End If

        _da_document_contact = New SqlClient.SqlDataAdapter(sql, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_document_contact = New DataSet()
        _da_document_contact.Fill(_ds_document_contact)
        _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_document_contact)

        ' When no row matches, nothing is written and False is returned.
        If _ds_document_contact.Tables(0).Rows.Count = 0 Then
            Return False
        End If

        Dim r As DataRow = _ds_document_contact.Tables(0).Rows(0)
        r.BeginEdit()
        If Me.document_contact_id <> System.Guid.Empty Then
            r("document_contact_id") = Me.document_contact_id
        End If
        ' The string parameter is used here, not the document_id property. In Visual Basic an
        ' empty string equals Nothing, so a call with only p_id leaves the column as it is. A
        ' string that is not Guid-shaped makes New Guid throw a FormatException.
        If document_id <> Nothing Then
            r("document_id") = New Guid(document_id)
        End If
        If Me.contact_id <> System.Guid.Empty Then
            r("contact_id") = Me.contact_id
        End If
        If Me.ol_client_id.HasValue Then
            r("ol_client_id") = Me.ol_client_id
        End If
        If Me.is_default_contact.HasValue Then
            r("is_default_contact") = Me.is_default_contact
        End If

        r.EndEdit()

        ' The builder can generate the UPDATE only if the selected columns include the table's
        ' primary key.
        _da_document_contact.Update(_ds_document_contact)
        Return True
    End Function

    Public Function Delete_document_contact(ByVal p_id As Guid, Optional ByVal pdocument_id As String = "") As Boolean
        Dim strsql As String
        ' Deletes the single row by p_id or, when pdocument_id is given, every row of that
        ' document, with single quotes doubled.
        If pdocument_id = "" Then
            strsql = "DELETE FROM document_contact WHERE document_contact_id = '" & p_id.ToString & "';"
        Else
            strsql = "DELETE FROM document_contact WHERE document_id = '" & pdocument_id.Replace("'", "''") & "';"
        End If
        Dim sql As SQLNative = New SQLNative
        Return sql.ExecuteSql(strsql, False)
    End Function


End Class
