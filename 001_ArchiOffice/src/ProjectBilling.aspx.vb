' Checks that the session is still valid, exposes the product flavor and mode to client script as
' hidden fields, and on the first load of the page builds the billing-tab permission string.
' Session("ProjectSec") is read one character at a time for positions 0 to 5. Each character
' becomes the flag "0" if it is "0" and "1" otherwise, and the flags are joined with "&". For
' example, a ProjectSec of "101100" yields "1&0&1&1&0&0" in hdnbillingtab.
Partial Public Class ProjectBilling
    Inherits System.Web.UI.Page
    Public Shared projectid As Guid
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' If the stored ID no longer matches the current session, the expiry message is written
        ' and Response.End stops the request, so the rest of the page code never runs.
        If (Session("ID") <> Session.SessionID) Then
            Me.MaintainScrollPositionOnPostBack = False
            mdlGlobalProcs.gp_DisplaySessionTimeOutMessage()
            Response.Write(mdlGlobalDeclarations.gs_SessionExpireMessageRoot)
            Response.End()
        End If
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", mdlGlobalDeclarations.gs_ProductMode)
        If Not Page.IsPostBack Then
            ' When no project id is in session, the on-demand id is copied in. This may still
            ' leave "pid" empty if that key is also unset.
            If (Session("pid") Is Nothing) Then
                Session("pid") = Session("pidOnDemand")
            End If
            ' The first flag starts the string with no leading "&". Each later check appends "&"
            ' plus its flag, so the order of these blocks fixes the position of each permission.
            If Session("ProjectSec")(0) = "0" Then
                hdnbillingtab.Value = "0"
            Else
                hdnbillingtab.Value = "1"
            End If
            If Session("ProjectSec")(1) = "0" Then
                hdnbillingtab.Value = hdnbillingtab.Value & "&0"
            Else
                hdnbillingtab.Value = hdnbillingtab.Value & "&1"
            End If

            ' Permission based security

            If Session("ProjectSec")(2) = "0" Then
                hdnbillingtab.Value = hdnbillingtab.Value & "&0"
            Else
                hdnbillingtab.Value = hdnbillingtab.Value & "&1"
            End If
            If Session("ProjectSec")(3) = "0" Then
                hdnbillingtab.Value = hdnbillingtab.Value & "&0"
            Else
                hdnbillingtab.Value = hdnbillingtab.Value & "&1"
            End If
            If Session("ProjectSec")(4) = "0" Then
                hdnbillingtab.Value = hdnbillingtab.Value & "&0"
            Else
                hdnbillingtab.Value = hdnbillingtab.Value & "&1"
            End If
            If Session("ProjectSec")(5) = "0" Then
                hdnbillingtab.Value = hdnbillingtab.Value & "&0"
            Else
                hdnbillingtab.Value = hdnbillingtab.Value & "&1"
            End If
        End If
    End Sub


End Class
