' Holds the columns of one email attachment row and saves itself in its own transaction. gf_save
' opens a connection and starts a transaction, then passes both to EmailAttachmentDAL.gf_save,
' which writes the generated id back onto this object. The transaction is committed only
' afterwards.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Public Class EmailAttactmentBLL
    Public Property email_attachment_id As Guid
    Public Property email_id As Guid
    Public Property filepath As String
    Public Property create_date As Nullable(Of Date)
    Public Property created_by_id As Nullable(Of Guid)
    Public Property modified_by_id As Nullable(Of Guid)
    Public Property modify_date As Nullable(Of Date)
    Public Property ol_client_id As Integer
    Public Property document_id As Nullable(Of Guid)
    Public Property filename_original As String
    Public Property filename_encoded As String
    Public Property filename_used As String

    ''' <summary>
    ''' Returns 1 only after a commit; every failure leaves as an exception, so no other value is
    ''' returned.
    ''' </summary>
    Public Function gf_save() As Integer

        Try
            Using conn As New SqlConnection(New SQLNative().ConnectionString)
                If conn.State <> ConnectionState.Open Then
                    conn.Open()
                End If
                Dim trans As SqlTransaction = conn.BeginTransaction()
                EmailAttachmentDAL.gf_save(Me, conn, trans)
                ' Commit is reached only if the save returned normally. If it throws, the Using
                ' block disposes the connection and the uncommitted transaction is rolled back.
                trans.Commit()
                Return 1
            End Using
        Catch ex As SqlClient.SqlException
            Throw ex
        Catch ex As System.Exception
            Throw ex
        End Try

    End Function

End Class
