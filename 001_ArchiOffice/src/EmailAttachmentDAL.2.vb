Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.SqlClient
''' <summary>
''' Inserts email_attachment rows on the caller's connection and transaction.
''' </summary>
Partial Public Class EmailAttachmentDAL

End Class
