' On every load, ends the response with an expiry message when the stored session ID no longer
' matches the current session; otherwise exposes product flavor and mode as hidden fields.
Partial Public Class ProjectPhotoDetailView
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            ' Ending here stops the rest of the page, so the hidden fields are never registered
            ' for an expired session.
            Response.End()
        End If

        'store some global variables in hidden fields
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

    End Sub

End Class
