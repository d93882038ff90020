Partial Public Class frmQBSync
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' A session ID that does not match means an expired session. The page writes the timeout
        ' message and stops.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        JS.RegisterHiddenField("hdnFlavor", gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        ' The session connection string gets an OLE DB provider prefix and has its spaces replaced
        ' by "|.". It is then encrypted, tagged and URL-encoded for the client.
        hdnConnection.Value = Server.UrlEncode("AO_ENCRYPTED_CONNECTION_" & mdlEncryption.DoEncryptSafeMode("Provider=SQLOLEDB;" & Session("gs_ConnectString").ToString.Replace(" ", "|.")))
        hdnLoggedUser.Value = Session("gs_user_id")

        Try
            Dim s_SQL As String
            ' Removes any earlier sync user entry before the current user's ID is saved in braces.
            ' Errors are swallowed, so the page still loads.
            s_SQL = "DELETE FROM AOSTABLE WHERE paramName = 'AOQB_SYNC_USER_ID'"
            gf_ExecuteQuery(CType(Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), s_SQL)
            gf_WriteSettings("AOQB_SYNC", "USER_ID", "{" & Web.HttpContext.Current.Session("gs_user_id").ToString & "}")
        Catch ex As Exception
        End Try


    End Sub

End Class
