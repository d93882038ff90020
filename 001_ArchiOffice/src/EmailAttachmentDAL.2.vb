Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.SqlClient
''' <summary>
''' Inserts email_attachment rows on the caller's connection and transaction.
''' </summary>
Public Class EmailAttachmentDAL

    ''' <summary>
    ''' Shared by every call; gf_save replaces it with a new command each time.
    ''' </summary>
    Private Shared _cmd As SqlCommand

    ''' <summary>
    ''' Returns the number of rows inserted, 1 on success. The caller owns _trn and decides commit
    ''' or rollback. _trn must be the transaction open on _con, because SqlClient rejects a command
    ''' on that connection without it.
    ''' </summary>
    Public Shared Function gf_save(ByVal _emailAtchmnt As EmailAttactmentBLL, ByVal _con As SqlConnection, ByVal _trn As SqlTransaction) As Integer

        _cmd = _con.CreateCommand()
        With _cmd

            .CommandText = "insert into email_attachment( " & _
                                " email_attachment_id, " & _
                                "email_id, " & _
                                "filepath, " & _
                                "create_date, " & _
                                "created_by_id, " & _
                                "modified_by_id, " & _
                                "modify_date, " & _
                                "ol_client_id, " & _
                                "document_id, " & _
                                "filename_original, " & _
                                "filename_encoded, " & _
                                "filename_used " & _
                                ") " & _
                            "Values(@email_attachment_id, @email_id, @filepath, @create_date, @created_by_id, @modified_by_id, @modify_date, @ol_client_id, @document_id, @filename_original, @filename_encoded, @filename_used)"
            .CommandType = CommandType.Text
            .Transaction = _trn
            .Parameters.Clear()

            .Parameters.Add(New SqlParameter("@email_attachment_id", SqlDbType.UniqueIdentifier)).Value = _emailAtchmnt.email_attachment_id

            .Parameters.Add(New SqlParameter("@email_id", SqlDbType.UniqueIdentifier)).Value = _emailAtchmnt.email_id

            ' Null or empty strings are stored as NULL, never as ''.
            .Parameters.Add(New SqlParameter("@filepath", SqlDbType.VarChar)).Value = IIf(String.IsNullOrEmpty(_emailAtchmnt.filepath), DBNull.Value, _emailAtchmnt.filepath)

            ' Nullable values without a value are sent as DBNull.
            .Parameters.Add(New SqlParameter("@create_date", SqlDbType.DateTime)).Value = IIf(_emailAtchmnt.create_date.HasValue, _emailAtchmnt.create_date, DBNull.Value)

            .Parameters.Add(New SqlParameter("@created_by_id", SqlDbType.UniqueIdentifier)).Value = IIf(_emailAtchmnt.created_by_id.HasValue, _emailAtchmnt.created_by_id, DBNull.Value)

            .Parameters.Add(New SqlParameter("@modified_by_id", SqlDbType.UniqueIdentifier)).Value = IIf(_emailAtchmnt.modified_by_id.HasValue, _emailAtchmnt.modified_by_id, DBNull.Value)

            .Parameters.Add(New SqlParameter("@modify_date", SqlDbType.DateTime)).Value = IIf(_emailAtchmnt.modify_date.HasValue, _emailAtchmnt.modify_date, DBNull.Value)

            ' ol_client_id is always sent as given, with no NULL mapping.
            .Parameters.Add(New SqlParameter("@ol_client_id", SqlDbType.Int)).Value = _emailAtchmnt.ol_client_id

            .Parameters.Add(New SqlParameter("@document_id", SqlDbType.UniqueIdentifier)).Value = IIf(_emailAtchmnt.document_id.HasValue, _emailAtchmnt.document_id, DBNull.Value)

            .Parameters.Add(New SqlParameter("@filename_original", SqlDbType.VarChar)).Value = IIf(String.IsNullOrEmpty(_emailAtchmnt.filename_original), DBNull.Value, _emailAtchmnt.filename_original)

            .Parameters.Add(New SqlParameter("@filename_encoded", SqlDbType.VarChar)).Value = IIf(String.IsNullOrEmpty(_emailAtchmnt.filename_encoded), DBNull.Value, _emailAtchmnt.filename_encoded)

            .Parameters.Add(New SqlParameter("@filename_used", SqlDbType.VarChar)).Value = IIf(String.IsNullOrEmpty(_emailAtchmnt.filename_used), DBNull.Value, _emailAtchmnt.filename_used)

            ' Exceptions propagate, so the caller can roll back the whole transaction.
            Return .ExecuteNonQuery

        End With

    End Function
End Class
