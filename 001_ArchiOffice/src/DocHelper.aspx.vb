Imports System.IO

Partial Public Class DocHelper
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' A stored session ID that differs from the current one counts as a timed-out session. The
        ' message is written and the response ends, so none of the code below runs.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        Try
            Me.hdnFileHelperMDT.Value = IO.File.GetLastWriteTime(Me.Server.MapPath("../Sync/FileHelper.zip")).ToString("MM/dd/yyyy hh:mm:ss")
            Me.hdnFileUncPath.Value = gf_ExecuteQueryScalar("Select doc_link_path_win from Preferences;", CType(Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        Catch ex As Exception
            ' If the zip timestamp or the Preferences lookup throws, the timestamp becomes "NA". A
            ' failure on the timestamp line also leaves hdnFileUncPath unset.
            Me.hdnFileHelperMDT.Value = "NA"
        End Try


        JS.RegisterHiddenField("hdnFlavor", gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        ' A postback raised with the event source "AppletFail" falls back to a server-side
        ' download of the file named in hdnFURL. The response ends whether or not the file
        ' qualifies, so the page itself is never rendered.
        If Request.Form.Item(postEventSourceID) <> Nothing AndAlso Request.Form.Item(postEventSourceID).Trim = "AppletFail" Then
            If fp_IsInDocumentFolders(Server.UrlDecode(Me.hdnFURL.Value)) Then
                Document.gf_DownloadFile(Me, Server.UrlDecode(Me.hdnFURL.Value), "")
            End If
            Response.End()
        End If

        ' A download through the query string happens only in HOST mode and for a path inside a
        ' document folder. Unlike the postback branch, the response is not ended here.
        If Request.QueryString("fileurl") IsNot Nothing AndAlso Session("Mode") = "HOST" AndAlso fp_IsInDocumentFolders(Server.UrlDecode(Request.QueryString("fileurl"))) Then
            Document.gf_DownloadFile(Me, Server.UrlDecode(Request.QueryString("fileurl")), "")
        End If

        If Not Page.IsPostBack Then
            Me.hdnLoggedUserId.Value = Session("gs_user_id")
            Me.hdnArchiOfficeConnection.Value = Server.UrlEncode("AO_ENCRYPTED_CONNECTION_" & mdlEncryption.DoEncryptSafeMode(New SQLNative().ConnectionString))
            ' On first load, clears this user's DOCOPENER_ row. Single quotes in the user ID are
            ' doubled to keep the SQL literal intact.
            gf_ExecuteQueryScalar("DELETE FROM AOSTable WHERE ParamName='DOCOPENER_" & Replace(CStr(Web.HttpContext.Current.Session("gs_UserID")), "'", "''") & "';", CType(Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        End If

    End Sub

    ''' <summary>True when the file lies inside the documents folder or the templates folder of the preferences (doc_link_path_win, doc_storage_path_win).</summary>
    Private Function fp_IsInDocumentFolders(ByVal pFilePath As String) As Boolean
        Try
            ' Each configured root is tried in turn, and the first one that contains the path
            ' returns True.
            For Each lsColumn As String In {"doc_link_path_win", "doc_storage_path_win"}
                ' Appending "" turns a Nothing result into an empty string, so an unset root is
                ' skipped.
                Dim lsRoot As String = gf_ExecuteQueryScalar("Select " & lsColumn & " from Preferences;", CType(Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection)) & ""
                If lsRoot <> "" AndAlso Project_Documents.fp_IsInsideFolder(lsRoot, pFilePath) Then Return True
            Next
        Catch ex As Exception
        End Try
        ' Any exception from the queries or the folder check ends here as False, so no download
        ' happens.
        Return False
    End Function

End Class
