' Splits a "|^|"-delimited MER text into an ArrayList of fields, returning Nothing when there are
' fewer than two fields or on any error.
Imports System.Web.HttpContext
Imports System.Data.SqlClient
Imports System.String
Imports System.Math
Imports BQTimeLock2015Netx64
Imports System.Web.SessionState

Partial Public Class AOAjax
    Implements System.Web.IHttpHandler, IRequiresSessionState

    Private Function fp_ReadMERFile(ByRef pFile As String) As ArrayList
        Try
            pFile = pFile.Replace("|^||^|", "|^|")

            Dim ArrFile() As String = pFile.Split(New String() {"|^|"}, StringSplitOptions.RemoveEmptyEntries)
            ' With fewer than two fields, control leaves the Try and the function returns Nothing.
            If ArrFile.Length < 2 Then Exit Try
            Dim arrMER As New ArrayList
            arrMER.Add(ArrFile(0))
            ' Index 0 already holds the first field, and this loop copies every field again from
            ' index 1, so field k sits at index k+1.
            For ii As Integer = 0 To ArrFile.Length - 1
                arrMER.Add(ArrFile(ii))
            Next
            Return arrMER
        Catch ex As Exception
            Call fp_LogSyncError(ex, "fp_ReadMERFile", "", "", "")
        End Try
        Return Nothing
    End Function

End Class
