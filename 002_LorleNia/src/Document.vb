Imports System.IO

''' <summary>
''' Documents on disk. gf_DownloadFile sends a file to the browser as an attachment, under
''' pAttachmentName when one is given, else under the file's own name, and ends the response.
''' </summary>
Public Class Document

    Public Shared Sub gf_DownloadFile(ByVal pPage As Page, ByVal pFilePath As String, ByVal pAttachmentName As String)
        gf_DownloadFile(pPage.Response, pFilePath, pAttachmentName)
    End Sub

    Public Shared Sub gf_DownloadFile(ByVal pResponse As HttpResponse, ByVal pFilePath As String, Optional ByVal pAttachmentName As String = "")
        Dim lName As String = If(String.IsNullOrEmpty(pAttachmentName), Path.GetFileName(pFilePath), pAttachmentName)
        pResponse.Clear()
        pResponse.ContentType = "application/octet-stream"
        pResponse.AddHeader("Content-Disposition", "attachment; filename=""" & lName & """")
        pResponse.TransmitFile(pFilePath)
        pResponse.End()
    End Sub

End Class
