Imports System.Data.SqlClient

''' <summary>
''' Runs a command on the caller's connection and transaction (EmailAttachmentDAL.gf_save calls a
''' stored procedure through it); output parameters are filled when it returns.
''' </summary>
Public Class SQLHelper
    Public Shared Function ExecuteNonQuery(ByVal conn As SqlConnection, ByVal trans As SqlTransaction, ByVal cmdType As CommandType, ByVal cmdText As String, ByVal params As SqlParameter()) As Integer
        Using cmd As New SqlCommand(cmdText, conn, trans)
            cmd.CommandType = cmdType
            If params IsNot Nothing Then cmd.Parameters.AddRange(params)
            Dim lRows As Integer = cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()
            Return lRows
        End Using
    End Function
End Class
