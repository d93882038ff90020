' Lets a user view, upload and remove the invoice header and footer logos: each image control
' points at the display-image page by field name, and the button handlers pass the matching field
' name and image control to fp_AddLogo or fp_RemoveLogo.
Imports System.Web
Imports System.Web.UI

Public Class SystemInvoiceLogos
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' On a session mismatch, Response.End stops the request after the expiry message, so no
        ' later step runs.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        ' URLs are set only on the first request, and each pField value matches the field name the
        ' handlers use.
        If Not Page.IsPostBack Then
            Me.imgInvoiceHeader.ImageAlign = System.Web.UI.WebControls.ImageAlign.Middle
            Me.imgInvoiceHeader.ImageUrl = "../Preference/frmDisplayImage.aspx?pField=invoice_header"

            Me.imgInvoiceFooter.ImageAlign = System.Web.UI.WebControls.ImageAlign.Middle
            Me.imgInvoiceFooter.ImageUrl = "../Preference/frmDisplayImage.aspx?pField=invoice_footer"
        End If
        If Not Page.IsPostBack Then
            AOCulture.gf_SaveUserPageView(Me, LorleNia.Security.SecModules.Preferances, "Invoice:SystemInvoiceLogos", "")
        End If
    End Sub

    Private Sub btnRemoveInvoiceHeader_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnRemoveInvoiceHeader.Click
        fp_RemoveLogo("invoice_header", Me.imgInvoiceHeader)
    End Sub

    Private Sub btnRemoveInvoiceFooter_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnRemoveInvoiceFooter.Click
        fp_RemoveLogo("invoice_footer", Me.imgInvoiceFooter)
    End Sub

    Private Sub cmdAddLogo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAddLogo.Click
        Dim sMsg As String
        ' Only the exact value "invoice_footer" targets the footer; any other value, even empty,
        ' goes to the header image and is passed on unchanged as the field name.
        If Me.HiddenHeaderOrFooter.Value = "invoice_footer" Then
            sMsg = fp_AddLogo("invoice_footer", Me.myFile, Me.imgInvoiceFooter)
        Else
            sMsg = fp_AddLogo(Me.HiddenHeaderOrFooter.Value, Me.myFile, Me.imgInvoiceHeader)
        End If
        ' An empty message means success, so no alert is shown.
        If Not (sMsg = "") Then
            Me.Page.ClientScript.RegisterStartupScript(GetType(Page), "Show Alert", "<script language=Javascript> alert('" & sMsg & "');</script>")
        End If
    End Sub

End Class
