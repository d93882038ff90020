' Lets a user view and edit the document storage and link paths for Mac and Windows, plus an
' invoices path, all keyed by the session's client id. fp_fillControls loads the text boxes from
' the preferences and invoice_defaults tables on first load, and again when a postback arrives
' from "ReloadPage". Saving writes the invoices path with an UPDATE, then either inserts a
' preferences row or updates the existing one, depending on whether a pref_id is found. PreRender
' wires three browse buttons to a settings window. All database work uses the SqlConnection stored
' in session "cnGlobal".
Imports ArchiOffice
Imports System.Data
Imports System.Data.SqlClient
Namespace Global.ElriTec
Public Class DocumentsPaths
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' The page continues only when Session("ID") matches the current session id; otherwise
        ' Response.End stops the request after the expiry message, so nothing below runs.
        If Session("ID") <> Session.SessionID Then

            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        ' These hidden fields pass the product flavor and mode to client script on every request,
        ' postbacks included.
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        '---- Set the selected module

        If Not IsPostBack Then

            fp_fillControls()



        End If

        ' ----- Reload the grid when we come back from addnew or edit page ( ReloadPage )

        If Page.IsPostBack = True AndAlso Not IsNothing(Request.Form(postEventSourceID)) Then

            ' A "ReloadPage" postback refetches from the database and overwrites any unsaved edits
            ' in the text boxes.
            If Request.Form(postEventSourceID).Trim = "ReloadPage" Then

                fp_fillControls()

            End If

        End If

        'Save the Current View mode to the Cache
        If Not IsPostBack Then
            AOCulture.gf_SaveUserPageView(Me, LorleNia.Security.SecModules.Preferances, "Paths:DocumentsPaths", "")
        End If
    End Sub

#Region "Save/Update/Delete Record "
    ''' <summary>
    ''' Save new Record
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click

        Dim objPref As New preferences
        Dim strE As String

        ' Only the four path fields are set here; every other property of objPref keeps whatever
        ' New gives it before insert or update.
        objPref.doc_storage_path_mac = txtStoragePathMac.Text
        objPref.doc_storage_path_win = txtStoragePathWin.Text
        objPref.doc_link_path_mac = txtLinkPathMac.Text
        objPref.doc_link_path_win = txtLinkPathWin.Text

        ' legacy invoice path (older way that had things in one path for entire filesystem, instead of per office/peo/client )
        strE = "UPDATE invoice_defaults SET invoices_path_pc = '" & Me.txtLegacyInvoices.Text.Replace("'", "''") & "'" &
            " WHERE ol_client_id = '" & Session("gs_ol_client") & "';"
        ' Apostrophes in the text are doubled so they survive inside the SQL literal; if
        ' invoice_defaults has no row for this client, nothing is written and no row is created.
        gf_ExecuteQuery(DirectCast(Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), strE)


        strE = "SELECT pref_id FROM preferences WHERE ol_client_id = '" & Session("gs_ol_client") & "';"

        ' strE now holds the pref_id as text, and an empty result means no preferences row exists
        ' yet.
        strE = mdlData.gf_ExecuteQueryScalar(strE, DirectCast(Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
        If strE = "" Then
            objPref.ol_client_id = Session("gs_ol_client")
            objPref.pref_id = Guid.NewGuid
            ' The new row gets the session client id and a fresh Guid as its key.
            objPref.Insert_preferences()

        Else
            objPref.Update_preferences(Guid.Parse(strE))
        End If

        ' The confirmation script runs in the browser once the postback response loads.
        ScriptManager.RegisterStartupScript(Page, GetType(ContactEdit), "Alert Message", "javascript: gf_DisplayUpdateAddMessage('Information saved successfully.','MID');", True)

    End Sub

    Private Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click

        ' The handler is called with Nothing for both arguments, which cmdSave_Click never reads.
        cmdSave_Click(Nothing, Nothing)

    End Sub

#End Region

#Region "Fill Controls "

    Private Sub fp_fillControls()


        Dim strSelect As String   ' sql statements 
        Dim DataTable As DataTable


        strSelect = "SELECT doc_storage_path_win, doc_storage_path_mac," &
            " doc_link_path_win, doc_link_path_mac FROM [preferences]" &
            " WHERE ol_client_id = '" & Session("gs_ol_client") & "';"

        DataTable = gf_GetDataTable2(DirectCast(Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), strSelect)

        ' Only the first row is used; with no table or no rows, the boxes keep their current text.
        If Not DataTable Is Nothing Then
            If DataTable.Rows.Count > 0 Then
                Me.txtStoragePathMac.Text = DataTable.Rows(0).Item("doc_storage_path_mac").ToString
                Me.txtStoragePathWin.Text = DataTable.Rows(0).Item("doc_storage_path_win").ToString
                Me.txtLinkPathMac.Text = DataTable.Rows(0).Item("doc_link_path_mac").ToString
                Me.txtLinkPathWin.Text = DataTable.Rows(0).Item("doc_link_path_win").ToString
            End If
        End If


        ' legacy invoices path
        strSelect = "SELECT invoices_path_pc from invoice_defaults WHERE ol_client_id = '" & Session("gs_ol_client") & "';"
        DataTable = gf_GetDataTable2(DirectCast(Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), strSelect)
        If Not DataTable Is Nothing Then
            If DataTable.Rows.Count > 0 Then
                Me.txtLegacyInvoices.Text = DataTable.Rows(0).Item("invoices_path_pc").ToString

            End If
        End If

    End Sub



#End Region

    Private Sub Page_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender

        Dim strSettingPath As String
        Dim strfrmOtherSettingsPath As String

        ' The physical application folder gets "/Setting/" appended and backslashes turned into
        ' forward slashes, so "C:\web\app" becomes "C:/web/app/Setting/", usable inside the
        ' JavaScript string.
        strSettingPath = Web.HttpContext.Current.Server.MapPath(Web.HttpContext.Current.Request.ApplicationPath) & "/Setting/"
        strSettingPath = strSettingPath.Replace("\", "/")

        strfrmOtherSettingsPath = String.Empty
        ' This needs session "strAdminPage" to be set; its frmStartupOptions.aspx part is
        ' replaced, and a URL without that name is left unchanged.
        strfrmOtherSettingsPath = Web.HttpContext.Current.Session("strAdminPage").ToString.Replace("frmStartupOptions.aspx", "frmOtherSettings.aspx?Mode=SavePrefDocPaths&DataProviderType=SQL")

        ' All three buttons open the same window with an identical URL, so the target field is not
        ' passed along.
        btnStoragePathWin.Attributes.Add("onclick", "javascript:OpenCustomizedPage('" & strfrmOtherSettingsPath & "&sfromPage=Preferences&SettingPath=" & strSettingPath + "','frmOtherSettings','status=1,top=20,left=70,toolbar=0,width=850,height=650,scrollbars=1,resizable=1');")
        btnLinkPathWin.Attributes.Add("onclick", "javascript:OpenCustomizedPage('" & strfrmOtherSettingsPath & "&sfromPage=Preferences&SettingPath=" & strSettingPath + "','frmOtherSettings','status=1,top=20,left=70,toolbar=0,width=850,height=650,scrollbars=1,resizable=1');")
        btnLinkLegacyInvoices.Attributes.Add("onclick", "javascript:OpenCustomizedPage('" & strfrmOtherSettingsPath & "&sfromPage=Preferences&SettingPath=" & strSettingPath + "','frmOtherSettings','status=1,top=20,left=70,toolbar=0,width=850,height=650,scrollbars=1,resizable=1');")

    End Sub


End Class
End Namespace
