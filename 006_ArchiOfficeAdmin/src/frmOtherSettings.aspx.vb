Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.UI.Page
Imports System.Web.UI.WebControls
Imports System.IO
Imports System.Management

Partial Class frmOtherSettings
    Inherits System.Web.UI.Page


#Region "Page_Load"
    ''' <summary>
    ''' Runs on every request, but everything below the postback test runs only on the first GET, so
    ''' the session setting path, product mode, connection and text box values are set up once and
    ''' then carried by session and view state.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        'Add Attributes to Close button
        cmdCancel.OnClientClick = "javascript:window.history.go(-1);return false;"
        lblVersion.Text = CStr(Session("ls_Version"))
        Dim lsSql As String = String.Empty
        Dim sDBMode As String = String.Empty
        Dim sReturnValue As String = String.Empty
        If Not IsPostBack Then
            ' The settings path is taken from the query string only when the session has none yet
            ' and the page was opened from Preferences; the ini file name is appended to the
            ' folder passed in.
            If Session("gs_SettingPath") Is Nothing Then
                If Not Request.QueryString("sfromPage") Is Nothing AndAlso Request.QueryString("sfromPage") = "Preferences" Then
                    If Not Request.QueryString("SettingPath") Is Nothing Then
                        Dim sSetting As String = Request.QueryString("SettingPath") + "AO2015Setting.ini"
                        Session("gs_SettingPath") = sSetting
                        ' Any failure from the permission step is caught and ignored, so the page
                        ' still loads even if the folder cannot be processed.
                        Try
                            Dim tempDir As DirectoryInfo = New DirectoryInfo(sSetting)
                            gp_ApplyFolderPermission(tempDir)
                        Catch ex As Exception

                        End Try

                    End If
                End If
            End If

            ' Reads ProductMode from the APPSETTINGS section of the ini file at the session's
            ' setting path, then normalises it into one of two values kept both in session and in
            ' gs_ProductMode.
            Web.HttpContext.Current.Session("ProductMode") = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "ProductMode", CType(Web.HttpContext.Current.Session("gs_SettingPath"), String))
            If Not Web.HttpContext.Current.Session("ProductMode") Is Nothing Then
                ' An empty value or the default name in any letter case selects the default mode;
                ' any other non-empty value selects the alternative mode, and a missing value
                ' (checked above) also falls back to the default.
                If Web.HttpContext.Current.Session("ProductMode") = "" OrElse CType(Web.HttpContext.Current.Session("ProductMode"), String).ToUpper() = "ARCHIOFFICE" Then
                    Web.HttpContext.Current.Session("ProductMode") = "ArchiOffice"
                    gs_ProductMode = "ArchiOffice"
                Else
                    Web.HttpContext.Current.Session("ProductMode") = "EngineerOffice"
                    gs_ProductMode = "EngineerOffice"
                End If
            Else
                Web.HttpContext.Current.Session("ProductMode") = "ArchiOffice"
                gs_ProductMode = "ArchiOffice"
            End If


            ' The connection must be open before fp_GetSetPaths runs, because its "open" branch
            ' queries through the session connection.
            If Session("cnGlobal") Is Nothing OrElse CType(Web.HttpContext.Current.Session("cnGlobal"), SqlConnection).State <> ConnectionState.Open Then
                gp_cnGlobal(True)
            End If


            If Not Request.QueryString("sfromPage") Is Nothing AndAlso Request.QueryString("sfromPage") = "Preferences" Then
                sDBMode = Request.QueryString("Mode")
                ' From Preferences, both modes load the stored paths; the invoice mode then copies
                ' the invoices path into its own box and swaps panels so only that path is shown.
                If sDBMode = "SavePrefDocPaths" Then
                    fp_GetSetPaths("open")
                ElseIf sDBMode = "SavePrefInvoicePaths" Then
                    fp_GetSetPaths("open")
                    txtPrefInvPath.Text = txtLegacyInvoicesLoc.Text
                    pnlPrefDocPaths.Visible = False
                    pnlPrefInvPath.Visible = True
                End If
            End If

            If Not Request.QueryString("requestfrom") Is Nothing AndAlso Request.QueryString("requestfrom").ToLower() = "frmnewdatabase" Then
                ' The mode is lowercased here; fp_GetSetPaths acts only on "new", "open" and
                ' "opensample", and any other value leaves the text boxes unchanged.
                sDBMode = If(Not Request.QueryString("mode") Is Nothing, Request.QueryString("mode").ToLower(), "")
                fp_GetSetPaths(sDBMode)
            End If
            fp_AddControlAttributes()
        End If
    End Sub
#End Region

#Region "FormatControls"
    Private Sub fp_AddControlAttributes()
        ' The session product mode is placed after a space inside the third quoted argument; the
        ' trailing "".Trim() adds nothing to the string.
        lnkHelp.Attributes.Add("onclick", "" & "javascript:DisplayHelp('/Preferences_-_Document_-_Path_Browse.htm',false,' " + Web.HttpContext.Current.Session("ProductMode") + "" & "".Trim() & "');return false;")
        cmdHelp.Attributes.Add("onclick", "" & "javascript:DisplayHelp('/Preferences_-_Document_-_Path_Browse.htm',false,' " + Web.HttpContext.Current.Session("ProductMode") + "" & "".Trim() & "');return false;")
    End Sub
#End Region

#Region "PageRender"
    ''' <summary>
    ''' Runs on every request, postbacks included, so the browse handlers are attached each time.
    ''' Each button opens folderlist.aspx in folder mode, and its txtBox parameter names the text
    ''' box that receives the chosen folder.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles Me.PreRender
        'Add Attributes to Close button
        cmdBrowseTemplateLocation.Attributes.Add("onClick", "javascript:var Nwnd= window.open('folderlist.aspx?frm=frmOtherSettings&txtBox=txtTemplateLocation&RootFolder=&FileType=mdb&SelMode=Folder&IsAbsolutePath=True','List_Form','status=0,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=1');Nwnd.focus();")
        cmdBrowseDocLocationPath.Attributes.Add("onClick", "javascript:var Nwnd= window.open('folderlist.aspx?frm=frmOtherSettings&txtBox=txtProjContactLocation&RootFolder=&FileType=mdb&SelMode=Folder&IsAbsolutePath=True','List_Form','status=0,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=1');Nwnd.focus();")
        cmdBrowseLegacyInvoicesLocPath.Attributes.Add("onClick", "javascript:var Nwnd= window.open('folderlist.aspx?frm=frmOtherSettings&txtBox=txtLegacyInvoicesLoc&RootFolder=&FileType=mdb&SelMode=Folder&IsAbsolutePath=True','List_Form','status=0,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=1');Nwnd.focus();")
        cmdBrowsePrefInvPath.Attributes.Add("onClick", "javascript:var Nwnd= window.open('folderlist.aspx?frm=frmOtherSettings&txtBox=txtPrefInvPath&RootFolder=&FileType=mdb&SelMode=Folder&IsAbsolutePath=True','List_Form','status=0,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=1');Nwnd.focus();")
        cmdCancel.OnClientClick = "javascript:window.close(); return false;"
        ' The tip text is only rewritten for the alternative mode, by replacing the default
        ' product name inside it.
        If gs_ProductMode.ToUpper = "ENGINEEROFFICE" Then
            lblPathTip.Text = lblPathTip.Text.Replace("ArchiOffice", gs_ProductMode)
        End If
    End Sub
#End Region

#Region "GetPaths"
    ''' <summary>
    ''' Fills the template, project-contact and legacy-invoice path boxes according to pDBMode.
    ''' Defaults are built from the drive of the web application's physical folder.
    ''' </summary>
    Private Sub fp_GetSetPaths(ByVal pDBMode As String)
        Dim lsSql As String = ""
        Dim sSettingValue As String = ""
        Dim sDefaultPath As String = ""
        ' Keeps only the drive part of the mapped path: for "D:\inetpub\site", IndexOf(":") is 1,
        ' so Substring(0, 2) gives "D:" and the result is "D:" plus the product data folder and
        ' "/2015". With no colon, IndexOf returns -1, Substring(0, 0) is empty, and the path
        ' starts with a separator.
        sDefaultPath = If(gs_ProductMode.ToUpper = "ENGINEEROFFICE", Server.MapPath(".").Substring(0, Server.MapPath(".").IndexOf(":") + 1) & "/EngineerOfficeData/2015", Server.MapPath(".").Substring(0, Server.MapPath(".").IndexOf(":") + 1) & "/ArchiOfficeData/2015")
        sDefaultPath = sDefaultPath.Replace("/", "\")
        If sDefaultPath <> "" Then
            If sDefaultPath.EndsWith("\") Then
                sDefaultPath = sDefaultPath.Substring(0, sDefaultPath.Length - 1)
            End If
        End If

        ' For a new database, all three boxes get the defaults, and the default folder is then run
        ' through the UNC lookups below.
        If pDBMode.ToLower() = "new" Then
            txtTemplateLocation.Text = sDefaultPath & "\Templates2015\"
            txtProjContactLocation.Text = sDefaultPath

            txtLegacyInvoicesLoc.Text = sDefaultPath

            Dim strDataPath As String = sDefaultPath

            ' A path that is not already UNC is passed to GetRemoteName. If that yields a UNC
            ' path, its trailing separator is removed and MakeSharedFolder is called with a share
            ' name chosen by product mode; otherwise ConvertLocalPathToUNCPath is tried.
            If Not strDataPath.StartsWith("\\") Then
                strDataPath = GetRemoteName(strDataPath)
                If Not strDataPath.StartsWith("\\") Then
                    strDataPath = ConvertLocalPathToUNCPath(strDataPath)
                Else
                    If strDataPath.EndsWith("\") Then strDataPath = strDataPath.Substring(0, strDataPath.Length - 1)
                    If gs_ProductMode.ToUpper = "ENGINEEROFFICE" Then
                        MakeSharedFolder(strDataPath, "EO2015_Docs", "")
                    Else
                        MakeSharedFolder(strDataPath, "AO2015_Docs", "")
                    End If

                End If
            End If
            If strDataPath = "" Then strDataPath = sDefaultPath
            If Not strDataPath.EndsWith("\") Then strDataPath = strDataPath + "\"
        ElseIf pDBMode.ToLower() = "open" Then
            txtTemplateLocation.Text = sDefaultPath & "\Templates2015\"
            txtProjContactLocation.Text = sDefaultPath
            txtLegacyInvoicesLoc.Text = sDefaultPath
            lsSql = "SELECT doc_storage_path_win FROM preferences;"
            sSettingValue = gf_ExecuteQueryScalar(lsSql, CType(Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
            If sSettingValue <> "" Then
                If sSettingValue.EndsWith("\") Then
                    sSettingValue = sSettingValue.Substring(0, sSettingValue.Length - 1)
                End If
                txtTemplateLocation.Text = sSettingValue
            End If
            lsSql = "SELECT doc_link_path_win FROM preferences;"
            sSettingValue = gf_ExecuteQueryScalar(lsSql, CType(Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
            If sSettingValue <> "" Then
                If sSettingValue.EndsWith("\") Then
                    sSettingValue = sSettingValue.Substring(0, sSettingValue.Length - 1)
                End If
                txtProjContactLocation.Text = sSettingValue
            End If

            lsSql = "SELECT invoices_path_pc FROM invoice_defaults;"
            sSettingValue = gf_ExecuteQueryScalar(lsSql, CType(Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
            If sSettingValue <> "" Then
                If sSettingValue.EndsWith("\") Then
                    sSettingValue = sSettingValue.Substring(0, sSettingValue.Length - 1)
                End If
                txtLegacyInvoicesLoc.Text = sSettingValue
            End If

        ElseIf pDBMode.ToLower() = "opensample" Then
            ' The sample mode fills only empty boxes, so values already present are kept.
            If txtTemplateLocation.Text = "" Then txtTemplateLocation.Text = sDefaultPath & "\Templates2015\"
            If txtProjContactLocation.Text = "" Then txtProjContactLocation.Text = sDefaultPath
            If txtLegacyInvoicesLoc.Text = "" Then txtLegacyInvoicesLoc.Text = sDefaultPath
        End If
    End Sub
#End Region

#Region "SavePaths"
    ''' <summary>
    ''' Saves the invoices path, then, unless only the invoice path is being edited, validates and
    ''' stores the two document paths and rewrites paths held in template and document rows to
    ''' match.
    ''' </summary>
    Private Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        Dim strMessage As String
        Dim sSQL As String
        ' Opened from Billing Defaults, the page holds the invoices path alone.
        Dim bInvoicePathOnly As Boolean = Request.QueryString("Mode") = "SavePrefInvoicePaths"
        If bInvoicePathOnly Then txtLegacyInvoicesLoc.Text = txtPrefInvPath.Text
        ' The invoices path is written on every save, before the invoice-only exit and before the
        ' document folders are checked.
        sSQL = "UPDATE invoice_defaults SET invoices_path_pc = '" & txtLegacyInvoicesLoc.Text.Replace("'", "''") & "'"
        gf_ExecuteQuery(CType(Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), sSQL)
        If bInvoicePathOnly Then
            ClientScript.RegisterStartupScript(Me.GetType(), "Close-n-Refresh", "window.close(); parent.window.opener.document.location.reload();", True)
            Exit Sub
        End If
        Dim lsSQLQuery As String = String.Empty
        If Session("cnGlobal") Is Nothing OrElse CType(Web.HttpContext.Current.Session("cnGlobal"), SqlConnection).State <> ConnectionState.Open Then
            gp_cnGlobal(True)
        End If

        'Saving document Path
        strMessage = ""
        Dim sDefaultPath As String = ""

        ' Unlike fp_GetSetPaths, this default uses backslashes and ends with a separator, so
        ' "Templates2015\" is appended directly, e.g. "D:" + data folder + "\2015\Templates2015\".
        sDefaultPath = If(gs_ProductMode.ToUpper = "ENGINEEROFFICE", Server.MapPath(".").Substring(0, Server.MapPath(".").IndexOf(":") + 1) & "\EngineerOfficeData\2015\", Server.MapPath(".").Substring(0, Server.MapPath(".").IndexOf(":") + 1) & "\ArchiOfficeData\2015\")

        If txtTemplateLocation.Text = "" Then txtTemplateLocation.Text = sDefaultPath & "Templates2015\"
        If txtProjContactLocation.Text = "" Then txtProjContactLocation.Text = sDefaultPath

        txtTemplateLocation.Text = txtTemplateLocation.Text.Trim()
        txtProjContactLocation.Text = txtProjContactLocation.Text.Trim()

        txtTemplateLocation.Text = txtTemplateLocation.Text.Replace("/", "\")
        txtProjContactLocation.Text = txtProjContactLocation.Text.Replace("/", "\")

        If txtTemplateLocation.Text.EndsWith("\") Then txtTemplateLocation.Text = txtTemplateLocation.Text.Substring(0, txtTemplateLocation.Text.Length - 1)
        If txtProjContactLocation.Text.EndsWith("\") Then txtProjContactLocation.Text = txtProjContactLocation.Text.Substring(0, txtProjContactLocation.Text.Length - 1)

        ' Strips a trailing "Storage" segment in any letter case. For example,
        ' "\\srv\Docs\Storage" has its last 7 characters removed and becomes "\\srv\Docs\".
        If txtProjContactLocation.Text.ToUpper().EndsWith("STORAGE") Then txtProjContactLocation.Text = txtProjContactLocation.Text.Substring(0, txtProjContactLocation.Text.Length - 7)

        ' The same normalisation is repeated below on the converted value, because GetUNCPath may
        ' return an empty or differently formatted string.
        txtTemplateLocation.Text = GetUNCPath(txtTemplateLocation.Text.Trim())
        txtProjContactLocation.Text = GetUNCPath(txtProjContactLocation.Text.Trim())

        If txtTemplateLocation.Text = "" Then txtTemplateLocation.Text = sDefaultPath & "Templates2015\"
        If txtProjContactLocation.Text = "" Then txtProjContactLocation.Text = sDefaultPath

        txtTemplateLocation.Text = txtTemplateLocation.Text.Replace("/", "\")
        txtProjContactLocation.Text = txtProjContactLocation.Text.Replace("/", "\")

        If txtTemplateLocation.Text.EndsWith("\") Then txtTemplateLocation.Text = txtTemplateLocation.Text.Substring(0, txtTemplateLocation.Text.Length - 1)
        If txtProjContactLocation.Text.EndsWith("\") Then txtProjContactLocation.Text = txtProjContactLocation.Text.Substring(0, txtProjContactLocation.Text.Length - 1)

        If txtProjContactLocation.Text.ToUpper().EndsWith("STORAGE") Then txtProjContactLocation.Text = txtProjContactLocation.Text.Substring(0, txtProjContactLocation.Text.Length - 7)

        ' Directory.Exists is evaluated by the web server process, so the folders must be
        ' reachable from the server, not only from the browser. The "\n" sequences are literal in
        ' VB and become line breaks only when the script reads them.
        If Not Directory.Exists(txtTemplateLocation.Text.Trim()) Then strMessage = "Unable to locate the Templates folder\n"
        If Not Directory.Exists(txtProjContactLocation.Text.Trim()) Then strMessage += "Unable to locate the Project Contacts folder\n"
        ' When either folder is missing, only the message is built and no preference or template
        ' row is changed.
        If strMessage <> "" Then
            strMessage += "\nEither the UNC folder path do not exist or you do not have proper permissions\n"
            strMessage += "to access these folder(s)\n"
            strMessage += "\nFor help with setting the folder paths and permissions, please refer to \n"
            strMessage += "the installation guide and help file."
            strMessage += "\nYou can specify this path later under \nPreferences -> Documents -> Paths."
        Else
            ' Converting forward slashes in the stored rows first lets the REPLACE calls below
            ' match the backslash form used in the text boxes.
            sSQL = "UPDATE pref_document_template SET file_unc_path = REPLACE([file_unc_path],'/','\');"
            gf_ExecuteQuery(CType(Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), sSQL)
            sSQL = "UPDATE preferences SET doc_storage_path_win = REPLACE([doc_storage_path_win],'/','\');"
            gf_ExecuteQuery(CType(Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), sSQL)

            Dim sPrefStoragePath As String = ""
            Dim sPrefDocLinkPath As String = ""
            sSQL = "SELECT doc_storage_path_win FROM preferences;"
            sPrefStoragePath = gf_ExecuteQueryScalar(sSQL, CType(Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))

            sSQL = "SELECT doc_link_path_win FROM preferences;"
            sPrefDocLinkPath = gf_ExecuteQueryScalar(sSQL, CType(Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))

            If sPrefStoragePath = "" Then
                If Not Request.QueryString("requestfrom") Is Nothing AndAlso Request.QueryString("requestfrom").ToLower() = "frmnewdatabase" Then
                    ' With no stored storage path, coming from the new-database page prefixes
                    ' every template row with the folder plus "\", e.g. "letter.doc" becomes
                    ' "\\srv\Templates2015\letter.doc".
                    sSQL = "UPDATE pref_document_template SET file_unc_path = '" & txtTemplateLocation.Text.Replace("'", "''") & "\' + file_unc_path"
                    gf_ExecuteQuery(CType(Session("cnGlobal"), SqlConnection), sSQL)
                End If
            Else
                If sPrefStoragePath.EndsWith("\") Then sPrefStoragePath = sPrefStoragePath.Substring(0, sPrefStoragePath.Length - 1)
                ' The comparison ignores case and surrounding spaces, so only a real change
                ' triggers the rewrite. For example, old "\\a\T" and new "\\b\T" turn
                ' "\\a\T\x.doc" into "\\b\T\x.doc".
                If sPrefStoragePath.ToUpper.Trim <> txtTemplateLocation.Text.ToUpper.Trim Then
                    sSQL = "UPDATE pref_document_template SET file_unc_path = REPLACE([file_unc_path],'" & sPrefStoragePath.Replace("'", "''") & "','" & txtTemplateLocation.Text.Replace("'", "''") & "');"
                    gf_ExecuteQuery(CType(Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), sSQL)
                End If
            End If

            ' When no link path is stored, no document rows are rewritten.
            If sPrefDocLinkPath = "" Then
            Else
                ' Document rows are rewritten only when the user ticks the checkbox, using the
                ' same prefix replacement as the templates.
                If chkUpdateProjDocPath.Checked Then
                    If sPrefDocLinkPath.EndsWith("\") Then sPrefDocLinkPath = sPrefDocLinkPath.Substring(0, sPrefDocLinkPath.Length - 1)
                    If sPrefDocLinkPath.ToUpper.Trim <> txtProjContactLocation.Text.ToUpper.Trim Then
                        sSQL = "UPDATE [document] SET file_unc_path = REPLACE([file_unc_path],'" & sPrefDocLinkPath.Replace("'", "''") & "','" + txtProjContactLocation.Text.Replace("'", "''") + "');"
                        gf_ExecuteQuery(CType(Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), sSQL)
                    End If
                End If
            End If

            ' The new paths are written only after the rewrites above have used the old values.
            sSQL = "UPDATE preferences SET doc_storage_path_win = '" & txtTemplateLocation.Text.Trim.Replace("'", "''") & "', doc_link_path_win = '" & txtProjContactLocation.Text.Replace("'", "''") & "';"
            gf_ExecuteQuery(CType(Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), sSQL)
        End If

        Dim strReturnUrl As String
        If Not Request.QueryString("requestfrom") Is Nothing AndAlso Request.QueryString("requestfrom").ToLower() = "frmnewdatabase" Then
            strReturnUrl = Session("strRequestReturnURL") & ""
            ' The redirect script is registered only when a return URL is held in session; its
            ' first argument is 1 for a new database and 0 otherwise, and the message is passed as
            ' the second argument.
            If strReturnUrl.Length > 0 Then
                strReturnUrl = strReturnUrl.Substring(0, strReturnUrl.LastIndexOf("/"))
                If Session("DBMode") = "NEW" Then
                    ClientScript.RegisterStartupScript(Me.GetType(), "Close-n-Refresh", "fp_Redirect(1, '" & strMessage & "')", True)
                Else
                    ClientScript.RegisterStartupScript(Me.GetType(), "Close-n-Refresh", "fp_Redirect(0, '" & strMessage & "')", True)
                End If
            End If
        End If
        ' RegisterStartupScript keeps only the first script per type and key, so when fp_Redirect
        ' was registered above, this close-and-reload script is ignored.
        ClientScript.RegisterStartupScript(Me.GetType(), "Close-n-Refresh", "window.close(); parent.window.opener.document.location.reload();", True)
    End Sub
#End Region

End Class
