''' <summary>
''' Rejects a request whose stored session ID no longer matches the current one, then fills the
''' hidden fields and applies the user's resource view on every load. On the first load only, it
''' clears the user-grid selection kept in session and stores whether the user holds the system
''' preferences privilege. Without that privilege it hides every preference section and queues
''' expandUserLst, and it hides the import section on the first load regardless of the privilege.
''' </summary>
Public Class Preference
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        hdnAOMode.Value = Session("Mode")
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        'Apply the apppropriate resource file for the current user
        AOCulture.gf_SetUserPageView(Me, LorleNia.Security.SecModules.Preferances)

        If Not Page.IsPostBack Then
            'default the selected index
            Session("gridUser_SelectedIndex") = -1
            Session("gridUser_SelectedUserID") = ""
            Session("AccessPreferences") = LorleNia.Security.gf_GetOneSecurity(LorleNia.Security.SecModules.System, Security.SystemPrivilege.preferences.ToString())
            'If Security is NONE set all div to invisible
            If Session("AccessPreferences") = False Then
                prefSystem.Visible = False
                prefImport.Visible = False
                prefWorkGroups.Visible = False
                prefContacts.Visible = False
                prefProjects.Visible = False
                prefRFP.Visible = False
                prefDocuments.Visible = False
                prefBilling.Visible = False
                prefReports.Visible = False
                prefWebAccess.Visible = False
                userDefaults.Visible = False
                userFormat.Visible = False
                userSecurity.Visible = False
                userReports.Visible = False
                prefUtility.Visible = False
                System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType(), "tgl", "expandUserLst();", True)
            End If
            prefImport.Visible = False
        End If
    End Sub

End Class
