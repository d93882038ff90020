Imports System.Web
Imports System.Web.UI
Imports System.Data.SqlClient
Public Class RFPDefaults
    Inherits Page

    ''' <summary>
    ''' If the session's stored "ID" no longer matches the current session ID, the timeout message
    ''' is written and Response.End stops the request, so nothing below runs for an expired session.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Session.Item("ID") <> Me.Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            mdlGlobalProcs.gp_DisplaySessionTimeOutMessage()
            Response.Write(mdlGlobalDeclarations.gs_SessionExpireMessageRoot)
            Response.End()
        End If
        JS.RegisterHiddenField("hdnFlavor", gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        ' Controls are filled only on the first load, so a postback keeps what the user typed
        ' instead of overwriting it with stored values before the save handler reads them.
        If Not IsPostBack Then fp_fillControls()
        If Not IsPostBack Then
            AOCulture.gf_SaveUserPageView(Me, LorleNia.Security.SecModules.Preferances, "Defaults:RFPDefaults", "")
        End If
    End Sub
    ''' <summary>
    ''' Reads the preferences row for the session's client and uses only its first row; when no row
    ''' comes back, the controls keep their markup defaults.
    ''' </summary>
    Private Sub fp_fillControls()
        Dim lsSQL As String
        Dim tbClient As DataTable
        lsSQL = "Select rfp_number, use_contact_address_rfp FROM preferences WHERE ol_client_id = " & Session("gs_ol_client") & ";"
        tbClient = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), lsSQL)
        If Not tbClient Is Nothing AndAlso tbClient.Rows.Count > 0 Then
            txtRFPNumber.Text = tbClient.Rows.Item(0)("rfp_number")
            chkUseContactsAddress.Checked = tbClient.Rows.Item(0)("use_contact_address_rfp")

        End If

    End Sub
    Private Sub cmdSave_Click(sender As Object, e As ImageClickEventArgs) Handles cmdSave.Click
        Dim lrcUser As New preferences
        lrcUser.rfp_number = txtRFPNumber.Text
        ' In VB, CInt(True) is -1, so Math.Abs turns a checked box into 1 and leaves unchecked as
        ' 0.
        lrcUser.use_contact_address_rfp = Math.Abs(CInt(chkUseContactsAddress.Checked))
        Dim lsPrefID As String = "SELECT pref_id FROM preferences WHERE ol_client_id = '" & Session("gs_ol_client") & "';"
        lsPrefID = mdlData.gf_ExecuteQueryScalar(lsPrefID, HttpContext.Current.Session("cnGlobal"))
        ' An empty scalar result means the client has no preferences row yet, so a new pref_id is
        ' made and the row inserted; otherwise the existing pref_id picks the row to update.
        If lsPrefID = "" Then
            lrcUser.ol_client_id = Session("gs_ol_client")
            lrcUser.pref_id = Guid.NewGuid
            lrcUser.Insert_preferences()
        Else
            lrcUser.Update_preferences(Guid.Parse(lsPrefID))
        End If

    End Sub
    Private Sub lnkSave_Click(sender As Object, e As EventArgs) Handles lnkSave.Click
        ' The save handler never reads its arguments, so Nothing is passed; if the save throws,
        ' the success message below is never registered.
        cmdSave_Click(Nothing, Nothing)
        ScriptManager.RegisterStartupScript(Page, GetType(ContactEdit), "Alert Message", "javascript: gf_DisplayUpdateAddMessage('Information saved successfully.','MID');", True)
    End Sub


End Class
