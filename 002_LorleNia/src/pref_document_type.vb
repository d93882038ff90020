' Maps one row of the pref_document_type table onto fields and writes it back through ADO.NET.
' Callers set the properties, then call Insert_pref_document_type, or call
' Update_pref_document_type with the key of an existing row. Each of these two calls builds a
' fresh adapter, dataset and command builder and copies only the fields that hold a value.
' Delete_pref_document_type removes a row by key through SQLNative, and the shared gf_GetDocType
' looks up a type id from a file extension. Every database call takes its connection from the
' session entry cnGlobal, so it needs a current web request with session state.
Imports Microsoft.VisualBasic
Imports System
Imports System.Web
Imports System.Data
Imports System.Data.SqlClient


Public Class pref_document_type

    ''' <summary>
    ''' These three are replaced on each Insert or Update call, so no adapter state carries over
    ''' between calls.
    ''' </summary>
    Private _ds_pref_document_type As DataSet
    Private _da_pref_document_type As SqlDataAdapter
    ''' <summary>
    ''' The builder is not read again, but creating it attaches generated commands to the adapter,
    ''' and the later Update call needs them.
    ''' </summary>
    Private _cmdBuilder As SqlCommandBuilder

    Private _pref_document_type_id As System.Guid
    Private _ext_type As String
    Private _ext_pc As String
    Private _ext_mac As String
    Private _image As String
    ''' <summary>
    ''' Nullable, so a client id of 0 is still written, while an unset id is left out of the row.
    ''' </summary>
    Private _ol_client_id As System.Nullable(Of Integer)
    Private _clc_image_scaled As String

    ''' <summary>
    ''' Starts with every field unset, so a new object assigns no column values until its properties
    ''' are set.
    ''' </summary>
    Public Sub New()
        fpSetVariableToNothing()
    End Sub

    ' ID (Primary Key)
    Public Property pref_document_type_id As System.Guid
        Get
            Return _pref_document_type_id
        End Get
        Set(value As System.Guid)
            _pref_document_type_id = value
        End Set
    End Property
    ' doc type
    Public Property ext_type As String
        Get
            Return _ext_type
        End Get
        Set(value As String)
            _ext_type = value
        End Set
    End Property
    ' extension PC
    Public Property ext_pc As String
        Get
            Return _ext_pc
        End Get
        Set(value As String)
            _ext_pc = value
        End Set
    End Property
    ' extension MAC
    Public Property ext_mac As String
        Get
            Return _ext_mac
        End Get
        Set(value As String)
            _ext_mac = value
        End Set
    End Property
    ' image
    Public Property image As String
        Get
            Return _image
        End Get
        Set(value As String)
            _image = value
        End Set
    End Property

    Public Property ol_client_id As Integer
        Get
            ' Insert and Update test the nullable field, not this property, to decide whether to
            ' write the column.
            Return CType(_ol_client_id, Integer)
        End Get
        Set(value As Integer)
            _ol_client_id = value
        End Set
    End Property

    Public Property clc_image_scaled As String
        Get
            Return _clc_image_scaled
        End Get
        Set(value As String)
            _clc_image_scaled = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing on a Guid gives its default value, which the write methods treat as unset; on the
    ''' strings and the nullable it means no value.
    ''' </summary>
    Private Sub fpSetVariableToNothing()
        _pref_document_type_id = Nothing
        _ext_type = Nothing
        _ext_pc = Nothing
        _ext_mac = Nothing
        _image = Nothing
        _ol_client_id = Nothing
        _clc_image_scaled = Nothing
    End Sub

    ''' <summary>
    ''' Returns the matching id as text, as converted by gf_ExecuteQueryScalar. pExt must not be
    ''' Nothing unless isFolder is True, because ToLower is called on it.
    ''' </summary>
    Public Shared Function gf_GetDocType(pExt As String, Optional isFolder As Boolean = False) As String
        Dim pSqlStmnt As String
        If isFolder = True Then
            ' The folder lookup ignores pExt and reads the row whose ext_type is exactly Folder.
            pSqlStmnt = "SELECT CAST(pref_document_type_id AS VARCHAR(100)) FROM pref_document_type WHERE ext_type = 'Folder'"
        Else
            ' Doubling single quotes keeps an extension such as o'x inside the SQL string literal.
            Dim pExtSafe As String = pExt.ToLower.Replace("'", "''")
            ' This is a substring match on either column, so "DOC" becomes "doc" and also matches
            ' a row whose ext_pc holds "docx". When a row lists the extension as a whole entry of
            ' its comma-separated list ("doc, docx, rtf" lists "doc"), only such rows are kept. Max
            ' picks one id when several rows match and yields NULL when none do.
            Dim pWhole As String = "',' + REPLACE(LOWER(ext_pc), ' ', '') + ',' LIKE '%," & pExtSafe & ",%' OR ',' + REPLACE(LOWER(ext_mac), ' ', '') + ',' LIKE '%," & pExtSafe & ",%'"
            ' Example: take pExt "do" and a row whose ext_pc is "doc, docx". The substring test
            ' passes, but the whole-entry test ",doc,docx," LIKE "%,do,%" fails. If no row lists
            ' "do" as a whole entry, NOT EXISTS is true and that row is still returned.
            pSqlStmnt = "SELECT Max(CAST(pref_document_type_id AS VARCHAR(100))) FROM pref_document_type WHERE (LOWER(ext_pc) LIKE '%" & pExtSafe & "%' OR LOWER(ext_mac) LIKE '%" & pExtSafe & "%') AND (" & pWhole & " OR NOT EXISTS (SELECT 1 FROM pref_document_type WHERE " & pWhole & "))"
        End If
        Return mdlData.gf_ExecuteQueryScalar(pSqlStmnt, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
    End Function

    ''' <summary>
    ''' Fills the schema only, because 1=2 returns no rows, so NewRow has the table's columns and
    ''' the builder can generate the INSERT. Unset fields stay DBNull in the row. Returns True
    ''' whenever Update does not throw.
    ''' </summary>
    Public Function Insert_pref_document_type() As Boolean
        _da_pref_document_type = New SqlDataAdapter("SELECT * FROM pref_document_type WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_pref_document_type = New DataSet()
        _da_pref_document_type.Fill(_ds_pref_document_type)
        _cmdBuilder = New SqlCommandBuilder(_da_pref_document_type)

        Dim r As DataRow = _ds_pref_document_type.Tables(0).NewRow()

        r.BeginEdit()

        ' A Guid left at its default counts as unset, so the column is not assigned here.
        If _pref_document_type_id <> Nothing Then r("pref_document_type_id") = _pref_document_type_id
        If _ext_type IsNot Nothing Then r("ext_type") = _ext_type
        If _ext_pc IsNot Nothing Then r("ext_pc") = _ext_pc
        If _ext_mac IsNot Nothing Then r("ext_mac") = _ext_mac
        If _image IsNot Nothing Then r("image") = _image
        If _ol_client_id IsNot Nothing Then r("ol_client_id") = _ol_client_id
        If _clc_image_scaled IsNot Nothing Then r("clc_image_scaled") = _clc_image_scaled

        r.EndEdit()

        _ds_pref_document_type.Tables(0).Rows.Add(r)
        _da_pref_document_type.Update(_ds_pref_document_type)
        Return True
    End Function

    ''' <summary>
    ''' Loads the single row with key p_id and returns False without writing when it is absent. Only
    ''' fields that hold a value overwrite columns; the other columns keep their stored values.
    ''' </summary>
    Public Function Update_pref_document_type(ByVal p_id As System.Guid) As Boolean
        _da_pref_document_type = New SqlDataAdapter("SELECT * FROM pref_document_type WHERE pref_document_type_id = '" & p_id.ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_pref_document_type = New DataSet()
        _da_pref_document_type.Fill(_ds_pref_document_type)
        _cmdBuilder = New SqlCommandBuilder(_da_pref_document_type)

        Dim r As DataRow

        If _ds_pref_document_type.Tables(0).Rows.Count = 0 Then
            Return False
        End If

        r = _ds_pref_document_type.Tables(0).Rows(0)

        r.BeginEdit()

        ' When the id field holds a value it is written to the key column, so a different Guid
        ' changes the row's key.
        If _pref_document_type_id <> Nothing Then r("pref_document_type_id") = _pref_document_type_id
        If _ext_type IsNot Nothing Then r("ext_type") = _ext_type
        If _ext_pc IsNot Nothing Then r("ext_pc") = _ext_pc
        If _ext_mac IsNot Nothing Then r("ext_mac") = _ext_mac
        If _image IsNot Nothing Then r("image") = _image
        If _ol_client_id IsNot Nothing Then r("ol_client_id") = _ol_client_id
        If _clc_image_scaled IsNot Nothing Then r("clc_image_scaled") = _clc_image_scaled

        r.EndEdit()

        ' The generated UPDATE compares the original values loaded above, so if the row changed in
        ' the meantime, Update throws DBConcurrencyException.
        _da_pref_document_type.Update(_ds_pref_document_type)
        Return True
    End Function

    ''' <summary>
    ''' Returns True only when ExecuteSql returns a nonzero value for the DELETE.
    ''' </summary>
    Public Function Delete_pref_document_type(ByVal p_id As System.Guid) As Boolean
        Dim pSqlStmnt = "DELETE FROM pref_document_type WHERE pref_document_type_id = '" & p_id.ToString & "';"
        Dim sql As New SQLNative
        Return sql.ExecuteSql(pSqlStmnt, False) <> 0
    End Function

End Class
