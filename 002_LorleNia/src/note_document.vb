' Same pattern as drawing_document, but for note_document rows that link a note to a document.
' Insert and Update build a DataRow from the four properties and let an adapter with a generated
' command write it. Delete sends a direct DELETE through SQLNative. The session connection
' cnGlobal must be present, and every failure is reported only as False.
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.HttpContext

Public Class note_document
#Region "Member Variables"
''' <summary>
''' Empty Guids and an ol_client_id without a value mean "leave this column alone" in both Insert
''' and Update.
''' </summary>
Public Property note_document_id As Guid
Public Property note_id As Guid
Public Property document_id As Guid
Public Property ol_client_id As Nullable(Of Short)
Private _ds_note_document As DataSet
Private _da_note_document As SqlDataAdapter
Private _cmdBuilder As SqlCommandBuilder
#End Region

#Region "Constructor"

#End Region

#Region "Data Access Methods"
    Public Function Insert_note_document() As Boolean


        Try
            ' WHERE 1=2 fetches the empty table structure only, giving a template row with the
            ' right columns.
            _da_note_document = New SqlDataAdapter("SELECT * FROM note_document WHERE 1=2;", CType(Current.Session("cnGlobal"), SqlConnection))
            _ds_note_document = New DataSet
            _da_note_document.Fill(_ds_note_document)
            ' Created after Fill and before Update, because Update needs the generated INSERT
            ' command.
            _cmdBuilder = New SqlCommandBuilder(_da_note_document)
            Dim drNew As DataRow
            drNew = _ds_note_document.Tables(0).NewRow()
            drNew.BeginEdit()

            If note_document_id <> Nothing Then drNew("note_document_id") = note_document_id
            If note_id <> Nothing Then drNew("note_id") = note_id
            If document_id <> Nothing Then drNew("document_id") = document_id
            If ol_client_id.HasValue Then drNew("ol_client_id") = ol_client_id
            drNew.EndEdit()
            _ds_note_document.Tables(0).Rows.Add(drNew)
            _da_note_document.Update(_ds_note_document)


            Return True


        Catch ex As Exception

            Return False


        End Try

    End Function
    Public Function Update_note_document(ByVal p_id As Guid) As Boolean
        Try
            ' If p_id matches no row, the Rows.Count check returns False without writing.
            _da_note_document = New SqlDataAdapter("SELECT * FROM note_document WHERE note_document_id = '" & p_id.ToString & "';", CType(Current.Session("cnGlobal"), SqlConnection))
            _ds_note_document = New DataSet
            _da_note_document.Fill(_ds_note_document)
            _cmdBuilder = New SqlCommandBuilder(_da_note_document)
            If _ds_note_document.Tables(0).Rows.Count = 0 Then
                Return False
            End If
            Dim drEdit As DataRow
            drEdit = _ds_note_document.Tables(0).Rows(0)
            drEdit.BeginEdit()

            ' Unset properties keep the stored values, so an update that sets only note_id changes
            ' that column alone.
            If note_document_id <> Nothing Then drEdit("note_document_id") = note_document_id
            If note_id <> Nothing Then drEdit("note_id") = note_id
            If document_id <> Nothing Then drEdit("document_id") = document_id
            If ol_client_id.HasValue Then drEdit("ol_client_id") = ol_client_id
            drEdit.EndEdit()
            _da_note_document.Update(_ds_note_document)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    Public Function Delete_note_document(ByVal p_id As Guid) As Boolean
        Try
            Dim native As SQLNative
            Dim strSQL As String = "DELETE FROM note_document WHERE note_document_id = '" & p_id.ToString & "';"
            native = New SQLNative
            ' A result of 0 from ExecuteSql gives False; any other value gives True.
            Return native.ExecuteSql(strSQL, False) <> 0
        Catch ex As Exception
            Return False
        End Try
    End Function
#End Region

End Class
