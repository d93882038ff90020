' Saves one email attachment record through the stored procedure dbo.sp_email_attachments_save.
' gf_save builds eight parameters from an EmailAttactmentBLL, sending unset strings and document
' id as DBNull. It runs the call on the connection and transaction the caller passes in. It then
' copies the output parameter back onto the same object, so the caller sees the new attachment id
' once the call returns.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.SqlClient
Partial Public Class EmailAttachmentDAL
    ''' <summary>
    ''' Inserts the attachment through the stored procedure within the caller's connection and
    ''' transaction, then writes the new id back onto attachment. The caller commits.
    ''' </summary>
    Public Shared Sub gf_save(ByVal attachment As EmailAttactmentBLL, ByVal conn As SqlConnection, ByVal trans As SqlTransaction)
        ' VB array bounds are upper indexes, so (7) gives slots 0 to 7. Slot 6 is the output read
        ' back after the call, so its index must stay in step with that read.
        Dim sqlParams(7) As SqlParameter
        ' input parameters
        sqlParams(0) = New SqlParameter()
        sqlParams(0).Direction = ParameterDirection.Input
        sqlParams(0).ParameterName = "@email_id"
        sqlParams(0).SqlDbType = SqlDbType.UniqueIdentifier
        sqlParams(0).Value = attachment.email_id
        sqlParams(1) = New SqlParameter()
        sqlParams(1).Direction = ParameterDirection.Input
        sqlParams(1).ParameterName = "@filepath"
        sqlParams(1).SqlDbType = SqlDbType.NVarChar
        ' In VB, comparing a String to Nothing with = is also true for "", so both a missing path
        ' and an empty path are sent as DBNull.
        sqlParams(1).Value = IIf(attachment.filepath = Nothing, DBNull.Value, attachment.filepath)
        sqlParams(2) = New SqlParameter()
        sqlParams(2).Direction = ParameterDirection.Input
        sqlParams(2).ParameterName = "@document_id"
        sqlParams(2).SqlDbType = SqlDbType.UniqueIdentifier
        ' Is Nothing is true for a Nullable(Of Guid) that has no value, which maps an unset
        ' document_id to DBNull.
        sqlParams(2).Value = IIf(attachment.document_id Is Nothing, DBNull.Value, attachment.document_id)
        sqlParams(3) = New SqlParameter()
        sqlParams(3).Direction = ParameterDirection.Input
        sqlParams(3).ParameterName = "@filename_original"
        sqlParams(3).SqlDbType = SqlDbType.NVarChar
        sqlParams(3).Value = IIf(attachment.filename_original = Nothing, DBNull.Value, attachment.filename_original)
        sqlParams(4) = New SqlParameter()
        sqlParams(4).Direction = ParameterDirection.Input
        sqlParams(4).ParameterName = "@filename_encoded"
        sqlParams(4).SqlDbType = SqlDbType.NVarChar
        sqlParams(4).Value = IIf(attachment.filename_encoded = Nothing, DBNull.Value, attachment.filename_encoded)
        sqlParams(5) = New SqlParameter()
        sqlParams(5).Direction = ParameterDirection.Input
        sqlParams(5).ParameterName = "@filename_used"
        sqlParams(5).SqlDbType = SqlDbType.NVarChar
        sqlParams(5).Value = IIf(attachment.filename_used = Nothing, DBNull.Value, attachment.filename_used)
        sqlParams(6) = New SqlParameter()
        ' No Value is set here because the procedure fills this slot.
        sqlParams(6).Direction = ParameterDirection.Output
        sqlParams(6).ParameterName = "@email_attachment_id"
        sqlParams(6).SqlDbType = SqlDbType.UniqueIdentifier
        sqlParams(7) = New SqlParameter()
        sqlParams(7).Direction = ParameterDirection.Input
        sqlParams(7).ParameterName = "@ol_client_id"
        sqlParams(7).SqlDbType = SqlDbType.Int
        ' ol_client_id is an Integer with no null mapping, so an unset value is sent as 0.
        sqlParams(7).Value = attachment.ol_client_id
        ' Runs inside the caller's transaction without committing. Slot 6 only holds the new id
        ' after this call, and a DBNull result is stored as Nothing.
        SQLHelper.ExecuteNonQuery(conn, trans, CommandType.StoredProcedure, "dbo.sp_email_attachments_save", sqlParams)
        'output parameters
        attachment.email_attachment_id = IIf(sqlParams(6).Value Is DBNull.Value, Nothing, sqlParams(6).Value)
    End Sub

End Class
