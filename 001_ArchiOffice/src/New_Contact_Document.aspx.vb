Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.Page
Imports System.Web.UI.WebControls


Partial Public Class NewContactDocument
    Inherits System.Web.UI.Page

#Region "Initialize Data"

#End Region

    ''' <summary>
    ''' Runs the whole page flow. Every request checks the session and restores dialog and
    ''' colour-scheme state. A first load seeds the controls from the query string and session,
    ''' clears temp folders, and fills the lists and autocomplete data. A postback dispatches on the
    ''' event source name. Any exception is caught here, and the Finally block still adds the
    ''' date-format info.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' The session counts as valid only when Session("ID") equals the current SessionID.
            ' Otherwise a timeout message is written and Response.End stops the rest of the
            ' request.
            If Session("ID") <> Session.SessionID Then
                MaintainScrollPositionOnPostBack = False
                gp_DisplaySessionTimeOutMessage()
                Response.Write(gs_SessionExpireMessageRoot)
                Response.End()
            End If

            JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
            JS.RegisterHiddenField("hdnMode", gs_ProductMode)

            ' The hidden field mirrors whether a tree node is selected. When it does, a startup
            ' script reopens the document structure dialog after the postback.
            If tvProjectStructure.SelectedNode IsNot Nothing Then
                hdnChekDialogState.Value = "true"
            Else
                hdnChekDialogState.Value = "false"
            End If

            If hdnChekDialogState.Value = "true" Then
                ScriptManager.RegisterStartupScript(Me, Me.GetType, "opendialog", "reOpenDocStructureDialog();", True)
            End If

            ' The colour-scheme flag is kept in ViewState, and the UNC file paths are loaded only
            ' when the flag is on for this user.
            ViewState("ShowDocColorScheme") = Document.Show_document_colorScheme(Session("gs_user_id").ToString)

            If ViewState("ShowDocColorScheme") = True Then
                fp_GetFileUNCPaths()
            End If

            If (Not IsPostBack) Then
                ' The first date option is selected by default, and the hidden field is set to "0"
                ' to match it.
                rd_Dateoption.Items.Item(0).Selected = True
                hdnDateoption.Value = "0"
                ' The project session keys are cleared unless the page was opened from the Project
                ' page, so a project from an earlier visit does not prefill the fields below.
                If Not Request.QueryString("Page") = "Project" Then
                    Session("pid") = Nothing
                    Session("pnum") = Nothing
                    Session("pname") = Nothing
                End If

                If Request.QueryString("pass_id") IsNot Nothing Then
                    ' pass_id is caret-separated, and only its first segment becomes the document
                    ' path. For example, "X^Y" gives "X".
                    hdnDocPath.Value = Request.QueryString("pass_id").Split("^")(0)
                End If


                If Request.QueryString("docId") = Nothing Then
                    If Request.QueryString("Page") = "Project" And Session("contactid") = Nothing Then
                        Hidden_Project_Number.Value = Session("pid")
                        ' The hidden project name uses the form "<id>|.<id>". For example, pid 42
                        ' gives "42|.42".
                        Hidden_Project_Name.Value = Session("pid") & "|." & Session("pid")

                        ' The link root must be loaded first because fp_IsUnderDocLinkPath reads
                        ' ViewState("DocLinkPath"). The _Temp folder is deleted only when it
                        ' resolves inside that root and exists.
                        fp_getDefaultDocLinkPath()
                        If fp_IsUnderDocLinkPath(hdnDocPath.Value & "_Temp") AndAlso System.IO.Directory.Exists(hdnDocPath.Value & "_Temp") Then
                            System.IO.Directory.Delete(hdnDocPath.Value & "_Temp", True)
                        End If
                    End If
                Else
                    ' A present docId is kept in ViewState so later postbacks still know which
                    ' document is open.
                    ViewState("docId") = Request.QueryString("docId")
                End If

                ' The client date from the session is preferred over server time.
                If Not Session("ClientDate") Is Nothing Then
                    txt_date.Text = Session("ClientDate")
                Else
                    txt_date.Text = DateTime.Now
                End If


                If Not Session("contactid") Is Nothing Then
                    hdn_contact.Value = Session("contactid")
                    AddTemporaryContact()
                    ' For a contact, the path becomes the contact document path with slashes
                    ' turned to backslashes, followed by "C<contactid>\". For example, contact 7
                    ' appends "C7\". Its "_Temp" sibling is then removed recursively.
                    hdnDocPath.Value = Document.DocumentPath(Session("contactid"), 2)
                    hdnDocPath.Value = hdnDocPath.Value.Replace("/", "\") & "C" & hdn_contact.Value & "\"
                    If System.IO.Directory.Exists(hdnDocPath.Value & "_Temp") Then
                        System.IO.Directory.Delete(hdnDocPath.Value & "_Temp", True)
                    End If

                End If

                fp_Fill_Project_Contact_Dropdownlist()

                fp_PopulateRootLevel()
                fp_showquick_docs()
                fp_populate_ddtype()

                fp_GetDatForAjaxSearch()

                ' The session project fills the text boxes only on the Project page, and only when
                ' no contact is in the session or FromSearch is given.
                If Session("pid") IsNot Nothing Then

                    If Request.QueryString("Page") = "Project" And Session("Contactid") = Nothing Then
                        Hidden_Project_Name.Value = Session("pid") & "|." & Session("pid")
                        txt_Project_Number.Text = Session("pnum")
                        txt_Project_Name.Text = Session("pname")
                    ElseIf Request.QueryString("Page") = "Project" And Request.QueryString("FromSearch") <> Nothing Then
                        Hidden_Project_Name.Value = Session("pid") & "|." & Session("pid")
                        txt_Project_Number.Text = Session("pnum")
                        txt_Project_Name.Text = Session("pname")
                    End If

                End If

                ' projectId takes precedence over the session and is read as id^number^name. For
                ' example, "42^P-100^Office" gives "42|.42", "P-100" and "Office". With fewer than
                ' three segments the indexing throws, and the outer Catch skips all remaining load
                ' steps.
                If Not (Request.QueryString("projectId") Is Nothing OrElse Request.QueryString("projectId") = "") Then
                    Hidden_Project_Name.Value = Request.QueryString("projectId").Split("^")(0) & "|." & Request.QueryString("projectId").Split("^")(0)
                    txt_Project_Number.Text = Request.QueryString("projectId").Split("^")(1)
                    txt_Project_Name.Text = Request.QueryString("projectId").Split("^")(2)
                End If

                ' The link root is loaded again here because the earlier load runs only on the
                ' Project page.
                fp_getDefaultDocLinkPath()
                fp_project_docs("Project")
            Else
                lblDocIsUnsaved.Visible = False
            End If

            ' Date formatting is removed from txt_date before the postback handlers read it, and
            ' PreRender applies it again.
            AOCulture.gf_RemoveFormat(AOCulture.Format.DateFormats, txt_date)
            ' The posted event source value names the action, and each matching name runs its
            ' handler. After any named postback, the structure is reloaded for "Client" and the
            ' dropdown is refilled.
            If Page.IsPostBack AndAlso Not IsNothing(Request.Form(postEventSourceID)) Then
                If Request.Form(postEventSourceID).Trim() = "Attach_Document" Then
                    fp_AttachFiles()

                End If
                If Request.Form(postEventSourceID).Trim() = "Save_Attach_Document" Then
                    Save_AttachmentDocument(rb_attachfolders.SelectedItem.Text)
                End If
                If Request.Form(postEventSourceID).Trim() = "LoadProjectStructure" Then
                    fp_project_docs("Client")
                    ' The hidden field is set to true so the client knows the structure dialog
                    ' should stay open after this load.
                    hdnChekDialogState.Value = "true"
                End If

                If Request.Form(postEventSourceID).Trim() = "CreateContactDoc" Then
                    CreateContactDocument()
                End If

                fp_project_docs("Client")
                fp_Fill_Project_Contact_Dropdownlist()


            End If
        Catch ex As Exception

        Finally
            ' Finally runs even when Response.End aborts the request or a step throws, so the date
            ' and currency info is always added.
            AOCulture.gf_AddDateFormatAndCurrencyInfo(Me)
        End Try
    End Sub

    ''' <summary>
    ''' Both paths are resolved to full form, and exactly one trailing backslash is put on the root,
    ''' so "C:\Docs" does not match "C:\DocsOld". The comparison ignores case. An empty root, or any
    ''' exception such as an invalid path, returns False.
    ''' </summary>
    Private Function fp_IsUnderDocLinkPath(ByVal path As String) As Boolean
        Try
            Dim root As String = CStr(ViewState("DocLinkPath"))
            If String.IsNullOrEmpty(root) Then Return False
            root = System.IO.Path.GetFullPath(root).TrimEnd("\"c) & "\"
            Return System.IO.Path.GetFullPath(path).StartsWith(root, StringComparison.OrdinalIgnoreCase)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads the client's doc_link_path_win from preferences, doubling quotes in the client id. No
    ''' row stores "", and an exception leaves ViewState unchanged.
    ''' </summary>
    Private Sub fp_getDefaultDocLinkPath()
        Try
            Dim ds As DataTable
            Dim ls_sql As String
            ls_sql = "SELECT  doc_link_path_win FROM [preferences] WHERE ol_client_id = '" & Replace(CStr(Session("gs_ol_client")), "'", "''") & "';"
            ds = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), ls_sql)

            If ds IsNot Nothing AndAlso ds.Rows.Count > 0 Then
                ViewState("DocLinkPath") = ds.Rows(0).Item("doc_link_path_win").ToString.Replace("/", "\")
            Else
                ViewState("DocLinkPath") = ""
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Builds two autocomplete sources in the session under the keys that PreRender's GetItems
    ''' calls use. Each row ID is "number |. id |. number: name", for example "P-100 |. 42 |. P-100:
    ''' Office". With a contact in the session, only projects linked through project_contact are
    ''' listed.
    ''' </summary>
    Private Sub fp_GetDatForAjaxSearch()
        If Session("Contactid") IsNot Nothing Then
            ls_sql = "SELECT p.project_number + ' |. ' +  CAST(p.project_id AS VARCHAR(100)) + ' |. ' +" & _
                        "   p.project_number + ': ' + p.project_name as ID " & _
                        "From Project p INNER JOIN project_contact pc " & _
                        "ON p.project_id=pc.project_id WHERE pc.contact_id='" & Replace(CStr(Session("Contactid")), "'", "''") & "'"
        Else
            ls_sql = "SELECT project_number + ' |. ' +  CAST(project_id AS VARCHAR(100)) + ' |. ' +" & _
                      "   project_number + ': ' + project_name as ID From Project;"
        End If

        Session("ProjectNumber_ajax") = gf_GetDataTable(CType(Session("cnGlobal"), SqlConnection), ls_sql, 0, 4 _
                                                        , Session("MaximumRecords"), True)

        ' The second list leads with the project name so typing a name can match.
        If Session("Contactid") IsNot Nothing Then
            ls_sql = "SELECT p.project_name + ' |. ' +  CAST(p.project_id AS VARCHAR(100)) + ' |. ' +" & _
                       "   p.project_number + ': ' + p.project_name as ID " & _
                       "From Project p INNER JOIN project_contact pc " & _
                       "ON p.project_id=pc.project_id WHERE pc.contact_id='" & Replace(CStr(Session("Contactid")), "'", "''") & "'"
        Else
            ls_sql = "SELECT project_name + ' |. ' + CAST(project_id AS VARCHAR(100)) + ' |. ' +" & _
                    " project_number + ': ' + project_name as ID From Project;"
        End If

        Session("ProjectName_ajax") = gf_GetDataTable(CType(Session("cnGlobal"), SqlConnection), ls_sql, 0, 4 _
                                                      , Session("MaximumRecords"), True)
    End Sub

    ''' <summary>
    ''' Each project box clears itself when its text contains "[" and then asks GetItems for matches
    ''' from its session list. Browser autocomplete is turned off so it does not cover that list.
    ''' </summary>
    Private Sub NewContactDocument_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
        txt_Project_Number.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'ProjectNumber_ajax',false)")
        txt_Project_Number.Attributes.Add("autocomplete", "off")
        txt_Project_Number.Attributes.Add("onfocus", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'ProjectNumber_ajax',true)")

        txt_Project_Name.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'ProjectName_ajax',false)")
        txt_Project_Name.Attributes.Add("autocomplete", "off")
        txt_Project_Name.Attributes.Add("onfocus", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'ProjectName_ajax',true)")

        ' This applies the date format again, after Page_Load removed it for reading.
        AOCulture.gf_ApplyFormat(AOCulture.Format.DateFormats, txt_date)

    End Sub

End Class
