Option Explicit On
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.IO
Imports System.Web.UI.WebControls
Imports System.Web.HttpContext

Partial Class DocumentsTemplate
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Holds every non-null file_unc_path from the document and pref_document_template tables, with
    ''' slashes turned to backslashes. It is reloaded by fp_GetFileUNCPaths on each request because
    ''' the field does not survive postbacks. CheckNodeIsSaved searches it to decide whether a disk
    ''' path already has a record, both when colouring tree nodes and when importing templates.
    ''' </summary>
    Dim dtUNCPath As New DataTable

    ''' <summary>
    ''' Checks the session, refreshes the saved-path table, and on first load reads the storage
    ''' root, builds the tree and fills the type dropdown. On postbacks it dispatches the custom
    ''' client events for adding a folder and attaching or uploading a file. Button clicks are
    ''' handled by their own event handlers, which run after this method.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' When the stored session ID no longer matches the live session, a timeout message is
        ' written and Response.End stops the request, so none of the code below runs.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        JS.RegisterHiddenField("hdnFlavor", gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        Try
            ' This must run before any tree is built, including the rebuild done on first load,
            ' because FillChildNodes, fill_SubChildNodes and fp_SaveAllDocuments all look paths up
            ' in dtUNCPath.
            Call fp_GetFileUNCPaths()
            If Not Page.IsPostBack Then
                Dim sql As String = "SELECT doc_storage_path_win, doc_storage_path_mac, doc_link_path_win, doc_link_path_mac FROM [preferences] WHERE ol_client_id = '" & Session("gs_ol_client") & "';"
                Dim cnGlobal As SqlClient.SqlConnection = DirectCast(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection)
                Dim dt As DataTable = gf_GetDataTable2(cnGlobal, sql)
                If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                    ' Forward slashes become backslashes, so "//srv/docs/T" is stored as
                    ' "\\srv\docs\T".
                    ViewState("StoragePathWin") = dt.Rows(0).Item("doc_storage_path_win").ToString().Replace("/", "\")
                Else
                    ViewState("StoragePathWin") = ""
                End If

                ViewState("StoragePathWin") = Document.get_DocumentPath("", 1)
                ' Kept in ViewState so that the node-building methods can still read the flag when
                ' the tree is rebuilt on later postbacks.
                ViewState("ShowDocColorScheme") = Document.Show_document_colorScheme(Session("gs_user_id").ToString)
                ' Building the tree also selects the root and runs the selection handler, so the
                ' editing panels are initialised before the dropdown is bound.
                Call fp_PopulateRootLevel()
                Call fp_fillDropdowns()
            Else
                ' Custom postbacks are recognised by the value of the form field named by
                ' postEventSourceID. The folder name for a new root folder arrives in the field
                ' named by postEventArgumentID.
                If (Request.Form(postEventSourceID).Equals("fp_AddNewRootFolder")) Then
                    Call fp_AddNewRootFolder(Request.Form(postEventArgumentID))
                End If
                ' "AttachFile" replaces the file behind the selected file node, while
                ' "Attach_Document" uploads a new file into the selected folder. Both read the
                ' same dlgFileUpload control.
                If Request.Form(postEventSourceID).Trim = "Attach_Document" Or Request.Form(postEventSourceID).Trim = "AttachFile" Then
                    If Request.Form(postEventSourceID).Trim = "AttachFile" Then
                        Call fpAttachFile()
                    Else
                        Call fp_SelectFile()
                    End If

                End If
            End If

            ' Runs on every request that reaches this point, so the client always learns whether
            ' the root node has children.
            Call fp_checkTreehasNode()
        Catch ex As Exception
        End Try

        ' The page view is recorded only on the first load, not on each postback.
        If Not IsPostBack Then AOCulture.gf_SaveUserPageView(Me, LorleNia.Security.SecModules.Preferances, "Template:DocumentsTemplate", "")
    End Sub

    ''' <summary>
    ''' Finds the pref_document_template row whose path matches the selected node and fills one of
    ''' the panels from it. When no row exists, it fills the panel from the fields packed into the
    ''' node value instead and shows the missing-document label. It is also called directly, with
    ''' sender Nothing or "dummy", after the tree is rebuilt or a node is added.
    ''' </summary>
    Private Sub tvTemplate_SelectedNodeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tvTemplate.SelectedNodeChanged
        Try
            If (tvTemplate.SelectedNode Is Nothing) Then
                Exit Sub
            End If


            Call fp_ClearControls()

            ' The root node is recognised by its caption, the literal with its first word replaced
            ' by gs_ProductMode, the same text fp_PopulateRootLevel gives it. Editing panels and
            ' the delete link are disabled for the root.
            If (tvTemplate.SelectedNode.Text = "ArchiOffice Templates".Replace("ArchiOffice", gs_ProductMode)) Then
                pnlTopControls.Enabled = False
                pnlInvoices.Enabled = False
                pnlDelete.Enabled = False
                pnlSeq.Enabled = False
                pnlInvoicesLower.Enabled = False
                lnkDelete.Visible = False
                pnlTopControls.Style.Add("display", "block")
            Else
                pnlTopControls.Enabled = True
                pnlInvoices.Enabled = True
                pnlDelete.Enabled = True
                pnlSeq.Enabled = True
                pnlInvoicesLower.Enabled = True
                lnkDelete.Visible = True
            End If

            ' Adding a child stays enabled for every node; cmdAddChild_Click itself rejects the
            ' root and file nodes.
            cmdAddChild.Enabled = True


            ' Node values are "^"-separated as kind^extension^fullpath^name^created^size. For
            ' "file^.docx^C:\T\A\x.docx^x.docx^...^2048", index 2 yields "C:\T\A\x.docx".
            Dim lsFilePath As String = (tvTemplate.SelectedNode.Value.Split(New Char() {"^"c})(2))
            Dim sql As String
            ' Single quotes are doubled before the path is placed inside the SQL literal.
            lsFilePath = lsFilePath.Replace("'", "''")

            lblMissingDoc.Visible = False
            sql = "SELECT pref_document_template.*, pref_document_type.ext_type,pref_document_type.clc_image_scaled FROM pref_document_template LEFT JOIN pref_document_type ON "
            sql = sql & "pref_document_template.pref_document_type_id = pref_document_type.pref_document_type_id WHERE "
            ' Both the stored column and the node path are compared in backslash form, so a row
            ' saved as "C:/T/x.docx" still matches the node path "C:\T\x.docx".
            sql = sql & "Replace([file_unc_path],'/','\') = '" & lsFilePath.Replace("/", "\") & "';"


            Dim cnGlobal As SqlClient.SqlConnection = DirectCast(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection)
            Dim dt As DataTable = gf_GetDataTable2(cnGlobal, sql)
            Dim drNode As DataRow

            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                drNode = dt.Rows(0)
                ' A non-empty hdnPrefDocID marks the node as saved; cmdSaveAs_Click and ff_Delete
                ' branch on it, updating or deleting this record.
                hdnPrefDocID.Value = dt.Rows(0).Item("pref_document_template_id").ToString


                ' A DBNull parent_id turns into an empty string through ToString, which is stored
                ' as "TOP_PARENT".
                If dt.Rows(0).Item("parent_id").ToString = String.Empty Then
                    hdnParentID.Value = "TOP_PARENT"
                Else
                    hdnParentID.Value = dt.Rows(0).Item("parent_id").ToString
                End If
                ' A sender of Nothing only comes from the direct calls in fp_PopulateRootLevel and
                ' fp_AddNewRootFolder, and only those calls record the main parent ID.
                If sender Is Nothing Then
                    hdnMainParentID.Value = dt.Rows(0).Item("pref_document_template_id").ToString
                End If

                ' Appending "" turns DBNull into an empty string, so only a stored value of 1
                ' takes the invoice branch.
                If drNode("is_invoice") & "" = "1" Then
                    Call fp_HideShowControls(1)
                    txtTitle3.Text = drNode("file_title") & ""
                    txtInvDescription.Text = drNode("file_description") & ""


                    ' The lower invoice panel is shown only when the row already has an invoice
                    ' report join id.
                    If Not drNode.Item("invoice_report_file_join_id").ToString = "" Then
                        pnlInvoicesLower.Style.Add("display", "block")
                    Else
                        pnlInvoicesLower.Style.Add("display", "none")
                    End If

                    ' Each flag is checked for DBNull before it is compared with 0, because a
                    ' DBNull operand in the comparison would raise an exception. A non-zero value
                    ' in either flag marks the row as system content.
                    If (Not drNode("is_system_folder") Is DBNull.Value AndAlso drNode("is_system_folder") <> 0) Or (Not drNode("is_system_file") Is DBNull.Value AndAlso drNode("is_system_file") <> 0) Then
                        ' For system rows, grid column 4 is hidden and the add-invoice image shows
                        ' an alert and returns false, so its click never posts back.
                        gridInvoices.Columns(4).Visible = False
                        imgAddInvoice.Attributes.Add("OnClick", "alert('You cannot change system files.\nYou can only manage your own template files.'); return false;")
                    Else
                        gridInvoices.Columns(4).Visible = True
                        imgAddInvoice.Attributes.Remove("OnClick")
                    End If

                Else
                    txtTitle.Text = drNode("file_title") & ""
                    txtTitle2.Text = drNode("file_title") & ""
                    txtTemplate.Text = drNode("ext_type").ToString & ""
                    txtTemplate2.Text = drNode("ext_type").ToString & ""
                    ImgType.ImageUrl = drNode("clc_image_scaled").ToString & ""
                    Dim objAbout_File As New IO.FileInfo(drNode("file_unc_path").ToString)
                    If txtTemplate.Text = "Folder" OrElse txtTemplate.Text = "" Then
                        txtSize.Text = ""
                    Else
                        txtSize.Text = objAbout_File.Length
                    End If

                    ' IIf evaluates both branches; a DBNull flag maps to 0, and non-zero stored
                    ' values check the box.
                    chkAddToNewProjects.Checked = IIf(IsDBNull(drNode("add_to_projects")), 0, drNode("add_to_projects"))
                    ' Rows whose type differs from the folder type id kept in session get the file
                    ' detail panel (set 2). Rows of that type get the folder panel (set 1).
                    If Not drNode.Item("pref_document_type_id").ToString = Session("constant_DocumentTypeFolder").ToString Then
                        Call fp_HideShowControls(2)
                        txtFileName.Text = drNode("file_name") & ""
                        txtDescription.Text = drNode("file_description") & ""

                        ' A null type maps to the Guid.Empty string, which is the value of the
                        ' blank first item that fp_fillDropdowns inserts.
                        ddCreate.SelectedValue = IIf(IsDBNull(drNode.Item("pref_document_type_id")), Guid.Empty.ToString, drNode.Item("pref_document_type_id").ToString)

                        chkShowInQuickDoc.Checked = IIf(IsDBNull(drNode.Item("is_quick_doc")), 0, drNode.Item("is_quick_doc"))
                        chkRequiresContactData.Checked = IIf(IsDBNull(drNode.Item("requires_contact_data")), 0, drNode.Item("requires_contact_data"))
                        chkRequiresProjectData.Checked = IIf(IsDBNull(drNode.Item("requires_project_data")), 0, drNode.Item("requires_project_data"))
                        chkUseSequenceNumber.Checked = IIf(IsDBNull(drNode.Item("is_sequenced")), 0, drNode.Item("is_sequenced"))
                        chkRestrictUsers.Checked = IIf(IsDBNull(drNode.Item("restrict_users")), 0, drNode.Item("restrict_users"))
                        chkUniqueForProject.Checked = IIf(IsDBNull(drNode.Item("unique_for_project")), 0, drNode.Item("unique_for_project"))
                        chkRTFFieldSubstitution.Checked = IIf(IsDBNull(drNode.Item("macro_created_file")), 0, drNode.Item("macro_created_file"))
                        txtSequence.Text = drNode.Item("sequence_number") & ""
                        ' The Mac path is shown only when a StoragePathMac view-state value exists
                        ' and the row has a Mac path. It is built as that storage path plus
                        ' "/Templates/" plus the file name.
                        If ViewState("StoragePathMac") <> "" And drNode.Item("file_path_mac") & "" <> "" Then txtFilePathMac.Text = ViewState("StoragePathMac").ToString & "/Templates/" & drNode.Item("file_name") & ""

                        ' The PC path field shows file_unc_path only when a storage root is set
                        ' and the row has a title; the modify date below is read from that field.
                        If ViewState("StoragePathWin") <> "" And drNode.Item("file_title") & "" <> "" Then txtFilePathPC.Text = drNode.Item("file_unc_path").ToString
                        ' A missing file or an invalid path leaves the modify date empty and the
                        ' size at "0" instead of stopping the panel fill.
                        Try
                            If txtFilePathPC.Text.Trim() <> "" Then
                                Dim lsfile As IO.FileInfo = New IO.FileInfo(txtFilePathPC.Text)
                                txtModifyDate.Text = FormatDateTime(lsfile.LastWriteTime, DateFormat.GeneralDate)
                            End If
                        Catch ex As Exception
                            txtModifyDate.Text = ""
                            txtSize.Text = "0"
                        End Try

                        ' The sequence-number panel is only displayed when sequencing is enabled
                        ' for this template.
                        If chkUseSequenceNumber.Checked = True Then
                            pnlSeq.Style.Add("display", "block")
                        Else
                            pnlSeq.Style.Add("display", "none")
                        End If
                    Else
                        Call fp_HideShowControls(1)
                    End If
                End If

                'Show the file delete page when user click on delete button, as per the template selected in doc tree
                If (Not drNode("is_system_folder") Is DBNull.Value AndAlso drNode("is_system_folder") <> 0) Or (Not drNode("is_system_file") Is DBNull.Value AndAlso drNode("is_system_file") <> 0) Then
                    ' System folders and files cannot be deleted from this page, so both delete
                    ' controls are hidden for them.
                    cmdDelete.Visible = False
                    lnkDelete.Visible = False

                Else
                    cmdDelete.Visible = True
                    lnkDelete.Visible = True
                End If
            Else
                ' No record matches the node's path: the parent ID is resolved from the parent
                ' node's path, or set to "None" for a node without a parent. hdnPrefDocID is
                ' cleared so that a later save inserts a new record.
                If tvTemplate.SelectedNode.Parent Is Nothing Then
                    hdnParentID.Value = "None"
                Else
                    Dim lspath As String = (tvTemplate.SelectedNode.Parent.Value.Split(New Char() {"^"c})(2))
                    hdnParentID.Value = pref_document_template.gf_GetIdFromPath(lspath.Replace("/", "\"))
                End If

                Dim lsData() As String = (tvTemplate.SelectedNode.Value.Split(New Char() {"^"c}))
                lblMissingDoc.Visible = True
                hdnPrefDocID.Value = ""
                If lsData.Length > 0 Then
                    ' The comparison is case-sensitive and matches the lower-case "file" kind that
                    ' fill_SubChildNodes writes into node values.
                    If lsData(0) = "file" Then
                        pnlSeq.Style.Add("display", "none")
                        Call fp_HideShowControls(2)
                        txtTitle2.Text = lsData(3)
                        txtFileName.Text = lsData(3)

                        txtTemplate2.Text = (lsData(0))
                        ' Index 4 holds the creation time; it is formatted as a short date only
                        ' when it parses as a date, otherwise the field is left blank.
                        txtModifyDate.Text = If(IsDate(lsData(4)) = True, CDate((lsData(4))).ToShortDateString, "")
                        txtSize.Text = (lsData(5))
                        txtFilePathMac.Text = lsData(2)

                        Dim lsDoc_Type_ext As String = IO.Path.GetExtension(txtFileName.Text)
                        ' GetExtension returns the dot as well, so ".docx" split on "." gives ""
                        ' and "docx", and index 1 is "docx".
                        lsDoc_Type_ext = lsDoc_Type_ext.Split(New Char() {"."c})(1)
                        Dim lsDoc_Type_ID As String = pref_document_type.gf_GetDocType((lsDoc_Type_ext), False).ToString
                        If lsDoc_Type_ID <> "" Then

                            ddCreate.SelectedValue = lsDoc_Type_ID
                            ' The type icon is looked up by the type id just selected in the
                            ' dropdown; with no matching type, the icon is cleared.
                            Dim lssql As String = "SELECT  clc_image_scaled from pref_document_type where pref_document_type_id='" & ddCreate.SelectedValue & "';"
                            ImgType.ImageUrl = mdlData.gf_ExecuteQueryScalar(lssql, DirectCast(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
                        Else
                            ImgType.ImageUrl = vbNullString
                        End If
                    Else
                        Call fp_HideShowControls(1)
                        txtTitle.Text = lsData(3)
                        txtTemplate.Text = lsData(0)
                        chkAddToNewProjects.Checked = False
                    End If
                End If
            End If

            dt.Dispose()
            drNode = Nothing
        Catch ex As Exception
        End Try
    End Sub

    Private Sub tvTemplate_TreeNodePopulate(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.TreeNodeEventArgs) Handles tvTemplate.TreeNodePopulate
        Call fp_PopulateSubLevel(e.Node.Value, e.Node)
    End Sub

    Private Sub fp_checkTreehasNode()
        Try
            If tvTemplate.Nodes.Count > 0 Then
                If tvTemplate.Nodes(0).ChildNodes.Count > 0 Then
                    hdnhasNode.Value = "true"
                Else
                    hdnhasNode.Value = "false"
                End If
            Else
                hdnhasNode.Value = "false"
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Saves the tree's expansion state, then either inserts a record for an unsaved node through
    ''' ff_New or updates the existing record from whichever panel is displayed. It then rebuilds
    ''' the tree, restores the expansion state and re-selects the node.
    ''' </summary>
    Private Sub cmdSaveAs_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSaveAs.Click
        Try
            If tvTemplate.SelectedNode Is Nothing Then Exit Sub

            Dim lcTreeView As New TreeViewState
            lcTreeView.SaveTreeView(Me.tvTemplate, Me.GetType.ToString())

            Dim locSelectedPath As String
            Dim lblRootLevel As Boolean
            Dim lsData() As String = (tvTemplate.SelectedNode.Value.Split(New Char() {"^"c}))
            ' An empty ID means the selection handler found no record for this path, so a new
            ' record is inserted instead of updated.
            If hdnPrefDocID.Value = String.Empty Then ' New Item

                Dim Doc_Type_ID As String
                ' Folders are looked up by the name "Folder" with the flag set to True. Files are
                ' looked up by their extension with the dot removed, so ".pdf" becomes "pdf".
                If lsData(0).ToUpper = "FOLDER" Then
                    Doc_Type_ID = pref_document_type.gf_GetDocType("Folder", True)
                Else
                    Doc_Type_ID = pref_document_type.gf_GetDocType(lsData(1).Replace(".", ""), False)
                End If

                ' Passing pFromDialog as False makes ff_New take the name and path from the
                ' selected node's value fields.
                Call ff_New(False, lsData(3), lsData(2), Doc_Type_ID)
            Else
                ' The value path and depth are recorded before the rebuild, because the rebuild
                ' replaces the node objects.
                locSelectedPath = tvTemplate.SelectedNode.ValuePath
                lblRootLevel = tvTemplate.SelectedNode.Depth = 0
                Dim lsSelectedNode As String = tvTemplate.SelectedValue
                Dim locobjPref_Doc_Template As New pref_document_template()
                ' The panel left displayed by fp_HideShowControls decides which group of fields is
                ' written, mirroring the branches in ff_New.
                If pnlTopControls.Style("display") = "block" Then
                    locobjPref_Doc_Template.file_title = txtTitle.Text
                    ' Checked * -1 converts the Boolean to an integer flag: True converts to -1 in
                    ' Visual Basic, so the result is 1; False gives 0.
                    locobjPref_Doc_Template.add_to_projects = chkAddToNewProjects.Checked * -1
                    locobjPref_Doc_Template.is_invoice = 0
                    locobjPref_Doc_Template.is_system_folder = 0
                    locobjPref_Doc_Template.file_unc_path = (tvTemplate.SelectedNode.Value.Split(New Char() {"^"c})(2))
                    locobjPref_Doc_Template.file_name = ""
                ElseIf divDetails.Style("display") = "block" Then
                    locobjPref_Doc_Template.file_title = txtTitle2.Text
                    locobjPref_Doc_Template.file_description = txtDescription.Text
                    ' The blank dropdown item has the value Guid.Empty, which passes the
                    ' empty-string test and parses to Guid.Empty. Both type columns receive the
                    ' same id.
                    If Not ddCreate.SelectedValue Is Nothing AndAlso ddCreate.SelectedValue <> "" Then
                        locobjPref_Doc_Template.clc_file_type_id = Guid.Parse(ddCreate.SelectedItem.Value)
                        locobjPref_Doc_Template.pref_document_type_id = Guid.Parse(ddCreate.SelectedValue)
                    Else
                        Dim DocTypeID As String = ""

                        ' The fallback takes the text after the first dot, so "memo.docx" gives
                        ' "docx" but "memo.v2.docx" gives "v2".
                        If txtFileName.Text.Contains(".") Then
                            DocTypeID = pref_document_type.gf_GetDocType(txtFileName.Text.Split(New Char() {"."c})(1), False)
                            locobjPref_Doc_Template.clc_file_type_id = Guid.Parse(DocTypeID)
                        End If

                    End If
                    locobjPref_Doc_Template.is_quick_doc = chkShowInQuickDoc.Checked * -1
                    locobjPref_Doc_Template.requires_contact_data = chkRequiresContactData.Checked * -1
                    locobjPref_Doc_Template.requires_project_data = chkRequiresProjectData.Checked * -1
                    locobjPref_Doc_Template.is_sequenced = chkUseSequenceNumber.Checked * -1
                    locobjPref_Doc_Template.restrict_users = chkRestrictUsers.Checked * -1
                    locobjPref_Doc_Template.unique_for_project = chkUniqueForProject.Checked * -1
                    locobjPref_Doc_Template.macro_created_file = chkRTFFieldSubstitution.Checked * -1

                    locobjPref_Doc_Template.file_unc_path = (tvTemplate.SelectedNode.Value.Split(New Char() {"^"c})(2))
                    ' A sequence number is stored only when sequencing is checked and a number was
                    ' typed.
                    If chkUseSequenceNumber.Checked = True And txtSequence.Text <> "" Then
                        locobjPref_Doc_Template.sequence_number = txtSequence.Text
                    End If
                    locobjPref_Doc_Template.is_invoice = 0
                    locobjPref_Doc_Template.is_system_folder = 0
                ElseIf pnlInvoices.Style("display") = "block" Then
                    locobjPref_Doc_Template.file_title = txtTitle3.Text
                    locobjPref_Doc_Template.file_description = txtInvDescription.Text
                    locobjPref_Doc_Template.is_invoice = 1
                    locobjPref_Doc_Template.is_system_folder = 0
                    locobjPref_Doc_Template.file_unc_path = (tvTemplate.SelectedNode.Value.Split(New Char() {"^"c})(2))
                End If
                ' The update is keyed by the record id the selection handler stored in
                ' hdnPrefDocID.
                locobjPref_Doc_Template.Update_pref_document_template(Guid.Parse(hdnPrefDocID.Value))
            End If
            tvTemplate.Nodes.Clear()

            Call fp_PopulateRootLevel()
            lcTreeView.RestoreTreeView(Me.tvTemplate, Me.GetType.ToString())
            Call fp_SelectNode(locSelectedPath, lblRootLevel)

            ' Shows the saved-successfully message through client script after the postback.
            ScriptManager.RegisterStartupScript(Page, GetType(ContactEdit), "Alert Message", "javascript: gf_DisplayUpdateAddMessage('Information saved successfully.','MID');", True)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Runs the same save as cmdSaveAs_Click; that handler ignores its arguments, so Nothing is
    ''' passed. It then marks the previously selected node object as selected and asks the client to
    ''' highlight the node named in hdnSelnode.
    ''' </summary>
    Private Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        Try
            Dim lcTreeView As New TreeViewState
            Dim SelectNode As TreeNode = Nothing
            If Not tvTemplate.SelectedNode Is Nothing Then SelectNode = tvTemplate.SelectedNode
            cmdSaveAs_Click(Nothing, Nothing)
            If Not tvTemplate.SelectedNode Is Nothing Then SelectNode.Selected = True

            ' The node value is JavaScript-string-encoded before it is placed inside the quoted
            ' script argument.
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "SelNode", "ApplyCssSelectNode('" & System.Web.HttpUtility.JavaScriptStringEncode(hdnSelnode.Value) & "');", True)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Rewires the client-side click handlers of the save and delete controls just before
    ''' rendering, based on whether a node is selected. Returning false from an OnClick cancels the
    ''' postback.
    ''' </summary>
    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        Try
            If Not (tvTemplate.SelectedNode Is Nothing) Then
                cmdSaveAs.Attributes.Remove("OnClick")
                lnkSave.Attributes.Remove("OnClick")
                ' With a selection, delete only reveals the confirmation panel on the client; the
                ' actual deletion happens through btnLink or btnFileLink.
                cmdDelete.Attributes.Add("OnClick", " javascript: document.getElementById('pnlDelete').style.display='block'; return false;")
                lnkDelete.Attributes.Add("OnClick", " javascript: document.getElementById('pnlDelete').style.display='block'; return false;")

                ' The confirmation text matches the node type: the folder wording while the folder
                ' panel is displayed, the file wording otherwise.
                If pnlTopControls.Style("display") = "block" Then
                    lblFolderDelete.Style.Add("display", "block")
                    lblFileDelete.Style.Add("display", "none")
                ElseIf divDetails.Style("display") = "block" Then
                    lblFolderDelete.Style.Add("display", "none")
                    lblFileDelete.Style.Add("display", "block")
                Else
                    lblFileDelete.Style.Add("display", "block")
                    lblFolderDelete.Style.Add("display", "none")
                End If
            Else
                ' Without a selection, all four controls show an alert and never post back.
                cmdDelete.Attributes.Add("OnClick", "alert('Select a record first'); return false;")
                lnkDelete.Attributes.Add("OnClick", "alert('Select a record first'); return false;")
                cmdSaveAs.Attributes.Add("OnClick", "alert('Select a record first'); return false;")
                lnkSave.Attributes.Add("OnClick", "alert('Select a record first'); return false;")
            End If
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Deletes only the database records, because pIsLinkOnly defaults to True.
    ''' </summary>
    Private Sub btnLink_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnLink.Click
        ff_Delete()
    End Sub

    Private Sub btnFileLink_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnFileLink.Click
        ' Also deletes the file or directory on disk.
        ff_Delete(False)
    End Sub

    ''' <summary>
    ''' Removes the selected node's record, the records of its direct child nodes (found by path),
    ''' and for invoices its report files and report join row. Then it optionally deletes the item
    ''' on disk and rebuilds the tree. Returns True when every step completes.
    ''' </summary>
    Private Function ff_Delete(Optional ByVal pIsLinkOnly As Boolean = True) As Boolean

        Try
            Dim lcTreeView As New TreeViewState()
            ' An unsaved node has no records to delete, but the disk deletion and the tree refresh
            ' below still run.
            If hdnPrefDocID.Value = String.Empty Then
            Else

                Dim invoice_report_file_join_id As String = ""
                ' The invoice join id is read before the template row is deleted, because it is
                ' stored in that row.
                If pnlInvoices.Style("display") = "block" Then
                    invoice_report_file_join_id = "SELECT invoice_report_file_join_id FROM pref_document_template WHERE pref_document_template_id = '" & hdnPrefDocID.Value.Replace("'", "''") & "';"
                    invoice_report_file_join_id = mdlData.gf_ExecuteQueryScalar(invoice_report_file_join_id, DirectCast(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
                End If

                Dim docNode As New pref_document_template
                ' Only the immediate children in the tree are checked; each child's record id is
                ' found from its path, and children without a record are skipped.
                If tvTemplate.SelectedNode.ChildNodes.Count > 0 Then
                    For Each myChildNode As TreeNode In tvTemplate.SelectedNode.ChildNodes
                        Dim Result As String = pref_document_template.gf_GetIdFromPath(myChildNode.Value.Split(New Char() {"^"c})(2))
                        If Result <> "" Then
                            docNode.Delete_pref_document_template(Guid.Parse(Result))
                        End If

                    Next

                End If

                docNode.Delete_pref_document_template(Guid.Parse(hdnPrefDocID.Value))
                ' Report files are deleted before the report join row they refer to.
                If invoice_report_file_join_id <> "" Then
                    Dim locobjreport_file As New report_file
                    locobjreport_file.Delete_report_file_by_report_file_join_id(Guid.Parse(invoice_report_file_join_id))

                    Dim locobj As New report_file_join()
                    locobj.Delete_report_file_join(Guid.Parse(invoice_report_file_join_id))
                End If

            End If

            Dim logNode As TreeNode = tvTemplate.SelectedNode

            ' A node of the lower-case "file" kind whose file exists is deleted as a file.
            ' Otherwise, if the path is an existing directory, it is deleted recursively with all
            ' of its contents.
            If pIsLinkOnly = False Then
                If logNode.Value.Split(New Char() {"^"c})(0) = "file" And System.IO.File.Exists(logNode.Value.Split(New Char() {"^"c})(2)) Then
                    System.IO.File.Delete(logNode.Value.Split(New Char() {"^"c})(2))
                ElseIf System.IO.Directory.Exists(logNode.Value.Split(New Char() {"^"c})(2)) Then
                    System.IO.Directory.Delete((logNode.Value.Split(New Char() {"^"c})(2)), True)
                End If
            End If

            Call fp_ClearControls()
            tvTemplate.Nodes.Clear()
            Call fp_PopulateRootLevel()
            ' This method saves no tree state itself; the restore uses the key that the
            ' SaveTreeView calls elsewhere on this page write under.
            lcTreeView.RestoreTreeView(Me.tvTemplate, Me.GetType.ToString())
            Return True

        Catch ex As Exception
        End Try

    End Function

    ''' <summary>
    ''' Cell 0 holds the report_file id to delete and cell 7 the join id used to refill the grid.
    ''' </summary>
    Private Sub gridInvoices_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridInvoices.DeleteCommand
        Try
            Dim locobjreport_file As New report_file()
            locobjreport_file.Delete_report_file(Guid.Parse(e.Item.Cells(0).Text))
            Call fp_FillInvoiceGrid(e.Item.Cells(7).Text)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Cell 6 carries is_system_file from the query in fp_FillInvoiceGrid. For system rows, the
    ''' caller checkbox shows an alert and returns false, so it cannot be toggled.
    ''' </summary>
    Private Sub gridInvoices_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridInvoices.ItemDataBound
        Try
            If e.Item.ItemType <> ListItemType.Footer Or e.Item.ItemType <> ListItemType.Header Then
                If e.Item.Cells(6).Text = "1" Then
                    CType(e.Item.FindControl("chkIsCaller"), CheckBox).Attributes.Add("onclick", "javascript:  alert('You cannot change system file settings.'); return false;")
                End If
            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Builds a new pref_document_template from the selected node and the displayed panel, inserts
    ''' it, and stores its new id in hdnPrefDocID. When an invoice panel is displayed, it also
    ''' creates a report join row and a first report_file row.
    ''' </summary>
    Private Function ff_New(ByVal pFromDialog As Boolean, ByVal lsSelectedFileName As String, ByVal lsSelectedPath As String, ByVal lsDoc_Type_ID As String)
        Try
            Dim lsUniquePath As String = ""
            Dim locobjPref_Doc_Template As New pref_document_template()
            Dim invoice_report_file_join_id As Guid
            If pnlInvoices.Style("display") = "block" Or pnlInvoicesLower.Style("display") = "block" Then invoice_report_file_join_id = Guid.NewGuid()
            If pnlTopControls.Style("display") = "block" Or (pnlInvoices.Style("display") = "block" And pnlInvoicesLower.Style("display") = "none") Then
                lsUniquePath = tvTemplate.SelectedNode.ValuePath.Split(New Char() {"^"c})(2)
            ElseIf divDetails.Style("display") = "block" Or pnlInvoicesLower.Style("display") = "block" Then
                lsUniquePath = tvTemplate.SelectedNode.Parent.ValuePath
            End If

            locobjPref_Doc_Template.is_top_level = 0

            Dim lcSelectedNode As TreeNode = tvTemplate.SelectedNode
            locobjPref_Doc_Template.pref_document_template_id = Guid.NewGuid()
            locobjPref_Doc_Template.ol_client_id = Session("gs_ol_client")
            locobjPref_Doc_Template.sort_order = 0
            locobjPref_Doc_Template.created_by_id = Guid.Parse(Session("gs_user_id"))


            If pFromDialog = True Then
                ' The extension is cut from the last dot to the end, so "Letter.docx" gives the
                ' title "Letter".
                locobjPref_Doc_Template.file_title = lsSelectedFileName.Replace(lsSelectedFileName.Substring(lsSelectedFileName.LastIndexOf("."), lsSelectedFileName.Length - lsSelectedFileName.LastIndexOf(".")), "")
                locobjPref_Doc_Template.file_name = lsSelectedFileName
                ' The extension text is also removed from the path, so "C:\T\Letter.docx" becomes
                ' "C:\T\Letter" for both the Mac and PC path fields.
                Dim selPath As String = lsSelectedPath.Replace(lsSelectedFileName.Substring(lsSelectedFileName.LastIndexOf("."), lsSelectedFileName.Length - lsSelectedFileName.LastIndexOf(".")), "")
                locobjPref_Doc_Template.file_path_mac = selPath
                locobjPref_Doc_Template.file_path_pc = selPath
                locobjPref_Doc_Template.file_unc_path = (lsSelectedPath)

            Else
                Dim lsData() As String = (tvTemplate.SelectedNode.Value.Split(New Char() {"^"c}))

                ' For this fixed type id, the title is the node's name exactly as shown; for any
                ' other type, it is the file name without its extension.
                If lsDoc_Type_ID = "00000016-0000-0000-0000-000000000000" Then

                    locobjPref_Doc_Template.file_title = lsData(3)
                Else
                    locobjPref_Doc_Template.file_title = lsSelectedFileName.Replace(lsSelectedFileName.Substring(lsSelectedFileName.LastIndexOf("."), lsSelectedFileName.Length - lsSelectedFileName.LastIndexOf(".")), "")
                End If

                locobjPref_Doc_Template.file_name = lsData(3)
                locobjPref_Doc_Template.file_path_mac = lsData(2)
                locobjPref_Doc_Template.file_path_pc = lsData(2)
                locobjPref_Doc_Template.file_unc_path = (lsData(2))
            End If
            ' Fields from the displayed panel overwrite the title and path set above. The unc path
            ' is always taken from the selected node's value.
            If pnlTopControls.Style("display") = "block" Then
                If lsDoc_Type_ID = "00000016-0000-0000-0000-000000000000" Then
                    locobjPref_Doc_Template.file_title = txtTitle.Text
                Else
                    locobjPref_Doc_Template.file_title = lsSelectedFileName.Replace(lsSelectedFileName.Substring(lsSelectedFileName.LastIndexOf("."), lsSelectedFileName.Length - lsSelectedFileName.LastIndexOf(".")), "")
                End If

                locobjPref_Doc_Template.add_to_projects = chkAddToNewProjects.Checked * -1
                locobjPref_Doc_Template.is_invoice = 0
                locobjPref_Doc_Template.is_system_folder = 0
                locobjPref_Doc_Template.file_unc_path = (tvTemplate.SelectedNode.Value.Split(New Char() {"^"c})(2))
                If lsDoc_Type_ID <> String.Empty Then locobjPref_Doc_Template.clc_file_type_id = Guid.Parse(lsDoc_Type_ID)
            ElseIf divDetails.Style("display") = "block" Then
                locobjPref_Doc_Template.file_title = txtTitle2.Text
                locobjPref_Doc_Template.file_description = txtDescription.Text
                If Not ddCreate.SelectedItem Is Nothing Then
                    locobjPref_Doc_Template.clc_file_type_id = Guid.Parse(ddCreate.SelectedItem.Value)
                End If
                If Not ddCreate.SelectedItem Is Nothing Then
                    locobjPref_Doc_Template.pref_document_type_id = Guid.Parse(ddCreate.SelectedItem.Value)
                End If
                locobjPref_Doc_Template.is_quick_doc = chkShowInQuickDoc.Checked * -1
                locobjPref_Doc_Template.requires_contact_data = chkRequiresContactData.Checked * -1
                locobjPref_Doc_Template.requires_project_data = chkRequiresProjectData.Checked * -1
                locobjPref_Doc_Template.is_sequenced = chkUseSequenceNumber.Checked * -1
                locobjPref_Doc_Template.restrict_users = chkRestrictUsers.Checked * -1
                locobjPref_Doc_Template.unique_for_project = chkUniqueForProject.Checked * -1
                locobjPref_Doc_Template.macro_created_file = chkRTFFieldSubstitution.Checked * -1


                locobjPref_Doc_Template.file_unc_path = (tvTemplate.SelectedNode.Value.Split(New Char() {"^"c})(2))
                If chkUseSequenceNumber.Checked = True And txtSequence.Text <> "" Then
                    locobjPref_Doc_Template.sequence_number = txtSequence.Text
                End If
                locobjPref_Doc_Template.is_invoice = 0
                locobjPref_Doc_Template.is_system_folder = 0
            ElseIf pnlInvoices.Style("display") = "block" Then
                locobjPref_Doc_Template.file_title = txtTitle3.Text
                locobjPref_Doc_Template.file_description = txtInvDescription.Text
                locobjPref_Doc_Template.is_invoice = 1
                locobjPref_Doc_Template.is_system_folder = 0
                locobjPref_Doc_Template.file_unc_path = (tvTemplate.SelectedNode.Value.Split(New Char() {"^"c})(2))
            End If

            ' A parent is linked only when hdnParentID is neither empty nor "None" in any letter
            ' case; the value must then parse as a Guid.
            If hdnParentID.Value <> "" And hdnParentID.Value.ToUpper <> "NONE" Then locobjPref_Doc_Template.parent_id = Guid.Parse(hdnParentID.Value)
            ' A non-empty type id passed in overrides the type taken from the dropdown in the
            ' detail branch.
            If lsDoc_Type_ID <> "" Then locobjPref_Doc_Template.pref_document_type_id = Guid.Parse(lsDoc_Type_ID)
            locobjPref_Doc_Template.is_system_file = 0
            locobjPref_Doc_Template.create_date = Now
            locobjPref_Doc_Template.modify_date = Now
            ' The join id alone decides the invoice flag, overriding any is_invoice value set by
            ' the panel branches above.
            If invoice_report_file_join_id <> Nothing AndAlso invoice_report_file_join_id <> Guid.Empty Then
                locobjPref_Doc_Template.invoice_report_file_join_id = invoice_report_file_join_id
                locobjPref_Doc_Template.is_invoice = 1
            Else
                locobjPref_Doc_Template.is_invoice = 0
            End If
            locobjPref_Doc_Template.Insert_pref_document_template()
            lblMissingDoc.Visible = False
            ' Recording the id makes the node count as saved for the rest of this request.
            hdnPrefDocID.Value = locobjPref_Doc_Template.pref_document_template_id.ToString
            If invoice_report_file_join_id <> Nothing AndAlso invoice_report_file_join_id <> Guid.Empty Then
                Dim rfj As New report_file_join
                rfj.report_file_join_id = invoice_report_file_join_id
                rfj.description = "Invoice template record"
                ' The join row is inserted first, then a report_file row named after the selected
                ' file, marked as the caller and pointing at that join.
                rfj.Insert_report_file_join()

                Dim rf As New report_file
                rf.report_file_id = Guid.NewGuid()
                rf.name = lsSelectedFileName
                rf.is_caller = 1
                rf.report_file_join_id = invoice_report_file_join_id
                rf.Insert_report_file()
            End If
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Uploads a file into the selected folder through fp_SelectFile, then adds it as another
    ''' report file under the selected template's invoice join. The file name is the text after the
    ''' last backslash, so "C:\T\Inv\bill.rpt" gives "bill.rpt".
    ''' </summary>
    Private Sub imgAddInvoice_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles imgAddInvoice.Click
        Try
            Dim lsTemplateID As String = hdnPrefDocID.Value
            Dim strSelectedFile As String = fp_SelectFile()
            strSelectedFile = strSelectedFile.Replace("/", "\")
            Dim fileName As String = strSelectedFile.Substring(strSelectedFile.LastIndexOf("\") + 1, strSelectedFile.Length - strSelectedFile.LastIndexOf("\") - 1)

            Dim sql As String = "SELECT invoice_report_file_join_id FROM pref_document_template WHERE pref_document_template_id = '" & lsTemplateID.Replace("'", "''") & "';"
            Dim result As String = mdlData.gf_ExecuteQueryScalar(sql, DirectCast(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))

            Dim locobjreport_file As New report_file
            locobjreport_file.report_file_id = Guid.NewGuid
            locobjreport_file.name = fileName
            ' The template must already have an invoice join id, otherwise Guid.Parse fails and
            ' nothing is inserted.
            locobjreport_file.report_file_join_id = Guid.Parse(result)
            locobjreport_file.Insert_report_file()

            Call fp_FillInvoiceGrid(result)

        Catch ex As Exception
        End Try
    End Sub

    Private Sub gridInvoices_UpdateCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridInvoices.UpdateCommand
        Try
            Dim locobjreport_file As New report_file()
            ' The checkbox becomes 1 or 0 and is written to the report_file row whose id is in
            ' cell 0.
            locobjreport_file.is_caller = CType(e.Item.FindControl("chkIsCaller"), CheckBox).Checked * -1
            locobjreport_file.Update_report_file(Guid.Parse(e.Item.Cells(0).Text))

        Catch ex As Exception
        End Try


    End Sub

    ''' <summary>
    ''' Builds the whole tree from the storage root on disk; if that directory does not exist, the
    ''' tree is left unchanged. At every level, subfolders are added before files. Passing "D"
    ''' leaves the root unselected, so a node selected by the caller remains the one the selection
    ''' handler reads.
    ''' </summary>
    Private Sub fp_PopulateRootLevel(Optional ByVal chkDoc As Char = "N"c)
        Try
            Dim lsrootPath As String = ViewState("StoragePathWin")
            Dim rootdirInfo As New IO.DirectoryInfo(lsrootPath)
            If Not rootdirInfo.Exists() Then
                Exit Sub
            End If
            Dim rootNode As New TreeNode
            rootNode.Text = "ArchiOffice Templates".Replace("ArchiOffice", gs_ProductMode)
            tvTemplate.Nodes.Add(rootNode)
            ' The subfolders are added recursively first, then the files directly in the root.
            FillChildNodes(lsrootPath, rootNode)
            fill_SubChildNodes(lsrootPath, rootNode)
            ' The root value follows the same format as other folder nodes, for example
            ' "folder^^C:\Templates^Templates^<created>^", but it ends without a size field.
            rootNode.Value = "folder^" & rootdirInfo.Extension & "^" & lsrootPath & "^" & rootdirInfo.Name & "^" & rootdirInfo.CreationTime & "^"
            tvTemplate.Nodes(0).Expanded = True
            If chkDoc <> "D" Then
                tvTemplate.Nodes(0).Selected = True
            End If
            ' The handler runs even when "D" was passed, and then reads whichever node is
            ' currently selected.
            Call tvTemplate_SelectedNodeChanged(Nothing, Nothing)
        Catch ex As Exception
        End Try
    End Sub


    Private Sub fp_PopulateNodes(ByVal dt As DataTable, ByVal nodes As TreeNodeCollection)

    End Sub

    Private Sub fp_PopulateSubLevel(ByVal pParent_id As String, ByVal pParentNode As TreeNode)

    End Sub

    ''' <summary>
    ''' Binds every report_file row of one invoice join, together with the is_system_file flag of
    ''' the template that owns the join. With no matching template, the LEFT JOIN leaves that flag
    ''' null.
    ''' </summary>
    Sub fp_FillInvoiceGrid(ByVal pinvoice_report_file_join_id As String)
        Try
            Dim sql As String = "SELECT report_file.*, pref_document_template.is_system_file FROM report_file LEFT JOIN pref_document_template ON report_file.report_file_join_id = pref_document_template.invoice_report_file_join_id WHERE report_file_join_id = '" & pinvoice_report_file_join_id.Replace("'", "''") & "';"
            Dim dt As DataTable = gf_GetDataTable2(DirectCast(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), sql)
            gridInvoices.DataSource = dt
            gridInvoices.DataBind()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Lists every document type by extension and inserts a blank first row whose value is
    ''' Guid.Empty. That row is what the selection handler selects for templates without a type.
    ''' </summary>
    Private Sub fp_fillDropdowns()
        Try
            Dim lsSQL As String
            lsSQL = "Select [pref_document_type_id], [ext_type] FROM [pref_document_type];"

            Dim dt As DataTable = gf_GetDataTable2(DirectCast(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), lsSQL)
            ddCreate.DataTextField = "ext_type"
            ddCreate.DataValueField = "pref_document_type_id"

            Dim drNewRow As DataRow
            drNewRow = dt.NewRow
            ' Item 0 is the id column and item 1 the extension column, in the order the SELECT
            ' lists them.
            drNewRow.Item(0) = Guid.Empty
            drNewRow.Item(1) = ""
            dt.Rows.InsertAt(drNewRow, 0)
            ddCreate.DataSource = dt
            ddCreate.DataBind()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns False for DBNull and for values that cannot be converted to Boolean; otherwise it
    ''' returns the converted value, so 1 gives True and 0 gives False.
    ''' </summary>
    Public Function ff_IsNull(ByVal objParam As Object) As Boolean
        Try
            If IsDBNull(objParam) Then
                ff_IsNull = False
            Else
                ff_IsNull = CType(objParam, Boolean)
            End If
        Catch ex As Exception
            ff_IsNull = False
        End Try
    End Function

    ''' <summary>
    ''' Inserts a folder record named by the client-supplied name, without creating a directory on
    ''' disk. If txtHiddenField is "1", the folder is top-level with an empty-Guid parent; otherwise
    ''' the parent is the selected folder, or the selected file's folder, depending on the displayed
    ''' panel. It then rebuilds the tree and selects the new node.
    ''' </summary>
    Sub fp_AddNewRootFolder(ByVal pFolderName As String)
        Try
            Dim ParentID As String = ""
            Dim ParentPath As String = ""
            Dim locobjPref_Doc_Template As New pref_document_template()
            If txtHiddenField.Text = "1" Then
                ParentID = Guid.Empty.ToString
                locobjPref_Doc_Template.is_top_level = 1
            Else
                If tvTemplate.SelectedNode Is Nothing Then
                    Exit Sub
                End If
                ' With the folder panel (or the upper invoice panel alone) displayed, the selected
                ' node itself is the parent; with the detail panel displayed, the selected node's
                ' parent is.
                If pnlTopControls.Style("display") = "block" Or (pnlInvoices.Style("display") = "block" And pnlInvoicesLower.Style("display") = "none") Then
                    ParentID = pref_document_template.gf_GetIdFromPath(tvTemplate.SelectedNode.Value.Split(New Char() {"^"c})(2).Replace("/", "\"))
                    ParentPath = tvTemplate.SelectedNode.ValuePath
                ElseIf divDetails.Style("display") = "block" Or pnlInvoicesLower.Style("display") = "block" Then
                    ParentID = pref_document_template.gf_GetIdFromPath(tvTemplate.SelectedNode.Parent.Value.Split(New Char() {"^"c})(2).Replace("/", "\"))
                    ParentPath = tvTemplate.SelectedNode.Parent.ValuePath
                End If

                locobjPref_Doc_Template.is_top_level = 0

                Dim lcSelectedNode As TreeNode = tvTemplate.SelectedNode
                ' Walks up to the tree root so that the new record's root_level_id can be set from
                ' the root's path; it is left unset when no record matches that path.
                While Not lcSelectedNode.Parent Is Nothing
                    lcSelectedNode = lcSelectedNode.Parent
                End While
                Dim lsRootID As String = pref_document_template.gf_GetIdFromPath(lcSelectedNode.Value.Split(New Char() {"^"c})(2).Replace("/", "\"))
                If lsRootID <> "" Then locobjPref_Doc_Template.root_level_id = Guid.Parse(lsRootID)
            End If
            locobjPref_Doc_Template.pref_document_template_id = Guid.NewGuid()
            locobjPref_Doc_Template.ol_client_id = Session("gs_ol_client")
            locobjPref_Doc_Template.created_by_id = Guid.Parse(Session("gs_user_id"))
            locobjPref_Doc_Template.sort_order = 0
            locobjPref_Doc_Template.file_title = (pFolderName)
            locobjPref_Doc_Template.add_to_projects = chkAddToNewProjects.Checked * -1
            locobjPref_Doc_Template.pref_document_type_id = Session("constant_DocumentTypeFolder")
            locobjPref_Doc_Template.parent_id = Guid.Parse(ParentID)

            Dim lsSQL As String
            Dim lsNext As String

            ' The new sort order is one more than the highest sort order among the client's rows.
            ' For example, a highest value of 7 gives 8, and an empty result from the query helper
            ' gives 1.
            lsSQL = "SELECT max(sort_order) FROM pref_document_template WHERE ol_client_id = '" & Session("gs_ol_client") & "';"

            lsNext = mdlData.gf_ExecuteQueryScalar(lsSQL, DirectCast(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
            If lsNext = "" Then
                locobjPref_Doc_Template.sort_order = 1
            Else
                locobjPref_Doc_Template.sort_order = CInt(lsNext) + 1
            End If

            locobjPref_Doc_Template.is_system_folder = 0

            locobjPref_Doc_Template.create_date = Now
            locobjPref_Doc_Template.modify_date = Now

            locobjPref_Doc_Template.Insert_pref_document_template()
            ' The tree is rebuilt from disk before the new node is selected, since the old node
            ' objects are discarded.
            tvTemplate.Nodes.Clear()
            Call fp_PopulateRootLevel()

            If txtHiddenField.Text = "1" Then
                ' A top-level folder is found by its id used as the value path, while a child
                ' folder is selected through the parent's value path plus "/" and the id.
                Dim nod As TreeNode = tvTemplate.FindNode(locobjPref_Doc_Template.pref_document_template_id.ToString)
                nod.Selected = True
            Else
                Call fp_SelectNode(ParentPath & "/" & locobjPref_Doc_Template.pref_document_template_id.ToString, False)
            End If

            Call tvTemplate_SelectedNodeChanged(Nothing, Nothing)
        Catch ex As Exception
        End Try
    End Sub

    Sub fp_SelectNode(ByVal lsValuePath As String, Optional ByVal pIsParent As Boolean = True)


    End Sub

    ''' <summary>
    ''' Resets the detail fields and flags before a node is loaded. Panel visibility, hidden fields
    ''' and chkAddToNewProjects are left as they are.
    ''' </summary>
    Sub fp_ClearControls()
        txtTitle.Text = ""
        txtTitle2.Text = ""
        txtTitle3.Text = ""
        txtDescription.Text = ""
        txtInvDescription.Text = ""
        ddCreate.SelectedValue = Nothing
        txtModifyDate.Text = ""
        txtSize.Text = ""
        chkShowInQuickDoc.Checked = False
        chkRequiresContactData.Checked = False
        chkRequiresProjectData.Checked = False
        chkRestrictUsers.Checked = False
        chkRTFFieldSubstitution.Checked = False
        chkUniqueForProject.Checked = False
        chkUseSequenceNumber.Checked = False
    End Sub

    ''' <summary>
    ''' Saves the uploaded file into the selected folder and adds a node for it, then inserts a
    ''' record for it through ff_New and rebuilds the tree. Returns the saved path; it returns
    ''' Nothing when there is no selection, when a file node is selected, or when any step fails.
    ''' </summary>
    Function fp_SelectFile() As String
        Try

            Dim ExiFilePath As String
            If tvTemplate.SelectedNode Is Nothing Then Exit Function
            Dim lcTreeView As New TreeViewState
            lcTreeView.SaveTreeView(Me.tvTemplate, Me.GetType.ToString())
            If Not tvTemplate.SelectedNode Is Nothing Then
                ' Uploads are only accepted into folders; with a file node selected, the upload is
                ' ignored.
                If tvTemplate.SelectedNode.Value.Split(New Char() {"^"c})(0).ToUpper = "FILE" Then
                    Exit Function
                Else
                    ' Trailing slashes are trimmed from the folder path and only the file-name
                    ' part of the upload is kept. For example, "C:\T\Forms\" with "a.docx" becomes
                    ' "C:\T\Forms\a.docx".
                    ExiFilePath = (tvTemplate.SelectedNode.Value.Split(New Char() {"^"c})(2).TrimEnd("\"c, "/"c) & "/" & System.IO.Path.GetFileName(dlgFileUpload.FileName)).Replace("/", "\")
                End If
            Else
                ExiFilePath = ViewState("StoragePathWin") & System.IO.Path.GetFileName(dlgFileUpload.FileName)
            End If

            dlgFileUpload.SaveAs(ExiFilePath.Replace("/", "\"))

            Dim RootTreeNode As New TreeNode
            RootTreeNode.Text = dlgFileUpload.FileName
            ' The temporary node carries the capitalised "File" kind, an empty extension and a
            ' size of 0.
            RootTreeNode.Value = "File^^" & ExiFilePath & "^" & RootTreeNode.Text & "^" & Now & "^0"

            tvTemplate.SelectedNode.ChildNodes.Add(RootTreeNode)
            RootTreeNode.Selected = True
            ' Running the handler on the still-unsaved node clears hdnPrefDocID and sets
            ' hdnParentID from the folder's path; ff_New then reads that value as the parent. A
            ' non-Nothing sender keeps hdnMainParentID unchanged.
            tvTemplate_SelectedNodeChanged("dummy", Nothing)
            Dim lsDoc_Type_ext As String = IO.Path.GetExtension(RootTreeNode.Text)
            lsDoc_Type_ext = lsDoc_Type_ext.Split(New Char() {"."c})(1)
            Dim lsDoc_Type_ID As String = pref_document_type.gf_GetDocType((lsDoc_Type_ext), False)
            ' With pFromDialog False, ff_New reads the name and path from the selected temporary
            ' node's value.
            Call ff_New(False, RootTreeNode.Text, ExiFilePath, lsDoc_Type_ID)


            tvTemplate.Nodes.Clear()
            ' "D" keeps the root from being selected during the rebuild; the saved expansion state
            ' is then restored.
            Call fp_PopulateRootLevel("D")
            lcTreeView.RestoreTreeView(Me.tvTemplate, Me.GetType.ToString())
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "SelNode", "ApplyCssSelectNode('" & System.Web.HttpUtility.JavaScriptStringEncode(hdnSelnode.Value) & "');", True)
            fp_SelectFile = ExiFilePath

        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Replaces the file behind the selected file node. The record matched by the old path is
    ''' pointed at a new path in the same folder, named after the upload, with its type taken from
    ''' the upload's extension. The upload is saved to disk after the record update.
    ''' </summary>
    Private Sub fpAttachFile()
        Try

            Dim lcTreeView As New TreeViewState
            lcTreeView.SaveTreeView(Me.tvTemplate, Me.GetType.ToString())
            If Not tvTemplate.SelectedNode Is Nothing Then
                If tvTemplate.SelectedNode.Value.Split(New Char() {"^"c})(0).ToUpper <> "FILE" Then
                    Exit Sub
                End If
                Dim OldFilePath As String = tvTemplate.SelectedNode.Value.Split(New Char() {"^"c})(2)
                ' The new path is the parent folder's path plus "\" and the uploaded file's name.
                Dim ExiFilePath As String = tvTemplate.SelectedNode.Parent.Value.Split(New Char() {"^"c})(2) & "\" & System.IO.Path.GetFileName(dlgFileUpload.FileName)
                Dim lsDoc_Type_ext As New IO.FileInfo(dlgFileUpload.FileName)
                Dim lsext As String = lsDoc_Type_ext.Extension
                ' FileInfo.Extension includes the dot, so ".pdf" splits to "pdf"; both type
                ' columns receive the resulting id.
                Dim lsDoc_Type_ID As String = pref_document_type.gf_GetDocType((lsext.Split(New Char() {"."c})(1)), False)
                Dim lssql As String
                lssql = "UPDATE pref_document_template SET file_unc_path='" & ExiFilePath.Replace("'", "''") & "',file_name='" & dlgFileUpload.FileName.Replace("'", "''") & "'  " _
                & ",pref_document_type_id='" & lsDoc_Type_ID & "',clc_file_type_id='" & lsDoc_Type_ID & "'  where Replace(file_unc_path,'/','\')='" & OldFilePath.Replace("/", "\").Replace("'", "''") & "';"
                gf_ExecuteQuery(DirectCast(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), lssql)
                dlgFileUpload.SaveAs(ExiFilePath)
                tvTemplate.Nodes.Clear()
                Call fp_PopulateRootLevel()
                lcTreeView.RestoreTreeView(Me.tvTemplate, Me.GetType.ToString())
            End If


        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Clears file_unc_path on records matching the selected file node's path, so the record no
    ''' longer points at that file. Folders are ignored.
    ''' </summary>
    Private Sub fpClearFile()
        Try

            If Not tvTemplate.SelectedNode Is Nothing Then
                If tvTemplate.SelectedNode.Value.Split(New Char() {"^"c})(0).ToUpper <> "FILE" Then
                    Exit Sub
                End If
                Dim OldFilePath As String = tvTemplate.SelectedNode.Value.Split(New Char() {"^"c})(2)
                Dim lsDoceID As String = pref_document_type.gf_GetDocType("Folder", True)

                Dim lssql As String
                ' As elsewhere, both sides of the comparison are put in backslash form and quotes
                ' in the path are doubled.
                lssql = "UPDATE pref_document_template SET file_unc_path=NULL where Replace(file_unc_path,'/','\')='" & OldFilePath.Replace("/", "\").Replace("'", "''") & "';"
                gf_ExecuteQuery(DirectCast(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), lssql)

                Call fp_PopulateRootLevel()
            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Recursively adds a node for each subdirectory, followed by that subdirectory's files.
    ''' </summary>
    Private Sub FillChildNodes(ByVal pPath As String, ByVal node As TreeNode)
        Try
            Dim dirInfo As New IO.DirectoryInfo(pPath)
            Dim subDir As DirectoryInfo
            Dim Node1 As TreeNode
            For Each subDir In dirInfo.GetDirectories
                ' Only directories whose attributes are exactly Hidden plus Directory, or exactly
                ' Hidden, are skipped; a hidden directory that also carries another attribute is
                ' still shown.
                If subDir.Attributes = (IO.FileAttributes.Hidden Or IO.FileAttributes.Directory) Or subDir.Attributes = IO.FileAttributes.Hidden Then
                    GoTo NxtDir
                Else
                    Node1 = New TreeNode((subDir.Name))

                    ' With the colour scheme on, folders that exist on disk but have no saved path
                    ' get green caption markup.
                    If ViewState("ShowDocColorScheme") = True Then
                        If Not Me.CheckNodeIsSaved(Node1, subDir.FullName, True, dtUNCPath) Then
                            Node1.Text = "<FONT COLOR='green'>" & subDir.Name & "</FONT>"
                        Else
                            Node1.Text = subDir.Name
                        End If
                    Else
                        Node1.Text = subDir.Name
                    End If

                    ' Folder values keep the extension field empty and the size at 0, for example
                    ' "folder^^C:\T\Forms^Forms^<created>^0".
                    Node1.Value = "folder^^" & subDir.FullName & "^" & subDir.Name & "^" & subDir.CreationTime & "^0"
                    node.ChildNodes.Add(Node1)
                    ' Subfolders are handled depth-first, so a folder's whole subtree is complete
                    ' before its files are added.
                    FillChildNodes((pPath & "\" & subDir.Name), Node1)
                    fill_SubChildNodes(subDir.FullName, Node1)
NxtDir:
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Adds one node per file in the directory, skipping any file whose Hidden bit is set. Unlike
    ''' FillChildNodes, this tests the bit rather than the whole attribute value.
    ''' </summary>
    Private Sub fill_SubChildNodes(ByVal pPath As String, ByVal node As TreeNode)

        Try
            Dim dirInfo As New IO.DirectoryInfo(pPath)
            If dirInfo.Exists Then
                Dim fl As IO.FileInfo
                For Each fl In dirInfo.GetFiles
                    If (fl.Attributes And IO.FileAttributes.Hidden) = IO.FileAttributes.Hidden Then
                        GoTo NxtFile
                    Else
                        Dim file1 As TreeNode
                        file1 = New TreeNode((fl.Name))

                        If ViewState("ShowDocColorScheme") = True Then

                            ' Files not found in the saved-path table are shown in green when the
                            ' colour scheme is on.
                            If Not Me.CheckNodeIsSaved(file1, fl.FullName, True, dtUNCPath) Then
                                file1.Text = "<FONT COLOR='green'>" & fl.Name & "</FONT>"
                            Else
                                file1.Text = fl.Name
                            End If
                        Else
                            file1.Text = fl.Name
                        End If

                        ' File values hold the full metadata, for example
                        ' "file^.docx^C:\T\a.docx^a.docx^<created>^2048". The selection handler
                        ' reads these fields when the file has no record.
                        file1.Value = "file^" & fl.Extension & "^" & fl.FullName & "^" & fl.Name & "^" & fl.CreationTime & "^" & fl.Length
                        node.ChildNodes.Add(file1)
                    End If
NxtFile:
                Next
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Hides all four panels and then shows one set: 1 the folder panel, 2 the file detail panel, 3
    ''' both invoice panels; any other value leaves all four hidden. The save, new-record and folder
    ''' methods read these display styles to decide which fields apply.
    ''' </summary>
    Private Sub fp_HideShowControls(ByVal pType As Int16)
        Try
            pnlInvoices.Style.Add("display", "none")
            pnlInvoicesLower.Style.Add("display", "none")
            pnlTopControls.Style.Add("display", "none")
            divDetails.Style.Add("display", "none")
            Select Case pType
                Case 1
                    pnlTopControls.Style.Add("display", "block")
                Case 2
                    divDetails.Style.Add("display", "block")
                Case 3
                    pnlInvoices.Style.Add("display", "block")
                    pnlInvoicesLower.Style.Add("display", "block")
            End Select
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Saves the upload into the application's imgs folder under its own file name, when a file was
    ''' posted.
    ''' </summary>
    Private Sub UploadImage()

        Try
            If Not dlgFileUpload.FileName = "" Then
                dlgFileUpload.SaveAs(Server.MapPath("imgs\") & Path.GetFileName(dlgFileUpload.FileName))
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' fp_SelectFile already saves the file and inserts its record through ff_New. The path check
    ''' then finds that record and returns, so a second record is only created when no record exists
    ''' for the path.
    ''' </summary>
    Protected Sub btnUploadDoc_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnUploadDoc.Click
        Try
            If tvTemplate.SelectedNode Is Nothing Then Exit Sub

            Dim FilePath As String = fp_SelectFile()
            If FilePath = Nothing Then Exit Sub
            If pref_document_template.gf_GetIdFromPath(FilePath) <> "" Then Exit Sub

            FilePath = (FilePath.Replace("/", "\"))
            Dim fileName As String = FilePath.Substring(FilePath.LastIndexOf("\") + 1, FilePath.Length - FilePath.LastIndexOf("\") - 1)
            ' The type extension is the text after the last dot, so "a.b.docx" gives "docx"; a
            ' name without a dot yields the whole name.
            Dim Doc_Type_ext As String = fileName.Substring(fileName.LastIndexOf(".") + 1, fileName.Length - fileName.LastIndexOf(".") - 1)
            Dim Doc_Type_ID As String = pref_document_type.gf_GetDocType(Doc_Type_ext, False)
            Call ff_New(False, fileName, FilePath, Doc_Type_ID)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Creates a folder directly under the storage root, named from hdnNewFolder, adds its node and
    ''' inserts its record. The name is appended with no separator, so the root path must end with a
    ''' backslash. For example, "C:\T\" with "New" gives "C:\T\New", while "C:\T" would give
    ''' "C:\TNew", which fails the containment check and ends the method.
    ''' </summary>
    Protected Sub cmdAddRoot_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdAddRoot.Click
        Try
            Dim FilePath As String = (ViewState("StoragePathWin") & hdnNewFolder.Value)
            FilePath = (FilePath.Replace("/", "\"))
            ' Names containing ".." or a rooted path that resolve outside the storage root are
            ' rejected before anything is created.
            If Not IsInsideFolder(CStr(ViewState("StoragePathWin")), FilePath) Then Exit Sub
            Dim fileName As String = FilePath.Substring(FilePath.LastIndexOf("\") + 1, FilePath.Length - FilePath.LastIndexOf("\") - 1)
            Dim Doc_Type_ext As String = fileName.Substring(fileName.LastIndexOf(".") + 1, fileName.Length - fileName.LastIndexOf(".") - 1)
            Dim Doc_Type_ID As String = pref_document_type.gf_GetDocType(Doc_Type_ext, True)
            Dim NewNode As New TreeNode
            NewNode.Text = hdnNewFolder.Value
            NewNode.Value = "folder^^" & FilePath & "^" & hdnNewFolder.Value & "^" & Now & "^0"
            tvTemplate.Nodes(0).ChildNodes.Add(NewNode)
            NewNode.Selected = True
            tvTemplate_SelectedNodeChanged("dummy", Nothing)
            ' The directory is created after the node is added and before the record is inserted.
            IO.Directory.CreateDirectory(FilePath)
            hdnParentID.Value = "None"
            Call ff_New(False, fileName, FilePath, Doc_Type_ID)

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Creates a subfolder in the selected folder, adds its node, and inserts its record with the
    ''' selected folder as parent. The root and file nodes are rejected.
    ''' </summary>
    Protected Sub cmdAddChild_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdAddChild.Click
        Try

            If tvTemplate.SelectedNode Is Nothing Then Exit Sub
            If tvTemplate.Nodes(0).Selected = True Then Exit Sub
            If tvTemplate.SelectedNode.Value.Split(New Char() {"^"c})(0).ToUpper = "FILE" Then
                Exit Sub
            End If
            Dim FilePath As String = tvTemplate.SelectedNode.Value.Split(New Char() {"^"c})(2) & "/" & hdnNewFolder.Value
            hdnParentID.Value = pref_document_template.gf_GetIdFromPath(tvTemplate.SelectedNode.Value.Split(New Char() {"^"c})(2))
            FilePath = (FilePath.Replace("/", "\"))
            ' For example, base "C:\T\A" with name "..\B" resolves to "C:\T\B", which is outside
            ' the base, so nothing is created.
            If Not IsInsideFolder(tvTemplate.SelectedNode.Value.Split(New Char() {"^"c})(2).Replace("/", "\"), FilePath) Then Exit Sub
            Dim fileName As String = FilePath.Substring(FilePath.LastIndexOf("\") + 1, FilePath.Length - FilePath.LastIndexOf("\") - 1)
            Dim Doc_Type_ext As String = fileName.Substring(fileName.LastIndexOf(".") + 1, fileName.Length - fileName.LastIndexOf(".") - 1)
            Dim Doc_Type_ID As String = pref_document_type.gf_GetDocType(Doc_Type_ext, True)
            Dim NewNode As New TreeNode
            NewNode.Text = hdnNewFolder.Value
            NewNode.Value = "folder^^" & FilePath & "^" & hdnNewFolder.Value & "^" & Now & "^0"

            tvTemplate.SelectedNode.ChildNodes.Add(NewNode)
            NewNode.Selected = True
            tvTemplate_SelectedNodeChanged("dummy", Nothing)
            IO.Directory.CreateDirectory(FilePath)
            Call ff_New(False, fileName, FilePath, Doc_Type_ID)

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Both paths are normalised with GetFullPath, which resolves ".." and relative parts; the base
    ''' then gets exactly one trailing separator. The path must start with that base and be longer
    ''' than it. With base "C:\T", "C:\T\New" is inside, while "C:\T" and "C:\Temp" are not. Case is
    ''' ignored, and empty inputs stand for the current directory.
    ''' </summary>
    Private Function IsInsideFolder(ByVal pBase As String, ByVal pPath As String) As Boolean
        Dim lsBase As String = Path.GetFullPath(If(String.IsNullOrEmpty(pBase), ".", pBase)).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) & Path.DirectorySeparatorChar
        Dim lsPath As String = Path.GetFullPath(If(String.IsNullOrEmpty(pPath), ".", pPath))
        Return lsPath.StartsWith(lsBase, StringComparison.OrdinalIgnoreCase) AndAlso lsPath.Length > lsBase.Length
    End Function

    Protected Sub lnkClearFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClearFile.Click
        Call fpClearFile()
    End Sub

    ''' <summary>
    ''' Imports every folder and file under the document path for Session("pid") as template
    ''' records, skipping paths that already have a record.
    ''' </summary>
    Protected Sub lnkSaveAllTemplates_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSaveAllTemplates.Click
        Dim FilePath As String = Document.get_DocumentPath(Session("pid"), 1)
        Call fp_GetPhysicalParentFolders(FilePath)
    End Sub

    ''' <summary>
    ''' Handles the top-level folders: each folder is saved, then its subfolders recursively, then
    ''' its own files. A folder whose name matches one of the listed names exactly, with case
    ''' counted, is flagged as system, and so are the files directly inside it.
    ''' </summary>
    Private Sub fp_GetPhysicalParentFolders(ByVal pPath As String)
        Dim dirInfo As New IO.DirectoryInfo(pPath)
        If Not dirInfo.Exists() Then
            Exit Sub
        End If
        Dim subDir As DirectoryInfo
        Dim IsSystemFile As Boolean
        For Each subDir In dirInfo.GetDirectories
            IsSystemFile = False
            If Array.IndexOf(New String() {"Labels", "Envelopes", "Monarch", "Invoices", "General"}, subDir.Name) >= 0 Then
                IsSystemFile = True
            End If

            ' The parent path is the full path with "\" and the folder name removed, so
            ' "C:\T\Labels" gives "C:\T". Each folder is saved before its contents, so their
            ' parent lookups can find its record.
            Call fp_SaveAllDocuments(subDir.Name, subDir.CreationTime, subDir.FullName.Replace("/", "\"), subDir.FullName.Replace("\" + subDir.Name, ""), "Folder", IsSystemFile)
            Call fp_GetPhysicalSubFolders(subDir.FullName.Replace("/", "\"))

            Call fp_GetFiles(subDir.FullName.Replace("/", "\"), IsSystemFile)
        Next
    End Sub

    ''' <summary>
    ''' Saves each subfolder, then its files, then recurses into it, so a parent record always
    ''' exists before its descendants are saved. Items below the top level are never flagged as
    ''' system.
    ''' </summary>
    Private Sub fp_GetPhysicalSubFolders(ByVal pPath As String)
        Dim dirInfo As New IO.DirectoryInfo(pPath)
        Dim subDir As DirectoryInfo
        For Each subDir In dirInfo.GetDirectories
            Call fp_SaveAllDocuments(subDir.Name, subDir.CreationTime, subDir.FullName.Replace("/", "\"), subDir.FullName.Replace("\" + subDir.Name, ""), "Folder")
            Call fp_GetFiles(subDir.FullName.Replace("/", "\"))
            Call fp_GetPhysicalSubFolders(subDir.FullName.Replace("/", "\"))
        Next

    End Sub

    ''' <summary>
    ''' Saves every file directly in the folder, passing the system flag on to each record.
    ''' </summary>
    Private Sub fp_GetFiles(ByVal pPath As String, Optional ByVal isSystemFile As Boolean = False)
        Dim fl As IO.FileInfo
        Try
            Dim IsSysFileFolder As Boolean = False
            If isSystemFile = True Then IsSysFileFolder = True
            Dim dirInfo As New IO.DirectoryInfo(pPath)
            Dim Files() As IO.FileInfo = (dirInfo.GetFiles)
            Dim file1 As TreeNode
            For Each fl In Files
                file1 = New TreeNode((fl.Name))
                Call fp_SaveAllDocuments(fl.Name, fl.CreationTime, fl.FullName.Replace("/", "\"), fl.FullName.Replace("\" + fl.Name, ""), "File", IsSysFileFolder)
            Next

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Inserts one pref_document_template record for a folder or file found on disk, unless its
    ''' path is already in dtUNCPath. The parent is linked when a record exists whose path equals
    ''' parentPath.
    ''' </summary>
    Private Sub fp_SaveAllDocuments(ByVal docName As String, ByVal docDate As Date, ByVal fileUncPath As String, ByVal parentPath As String, ByVal docType As String, Optional ByVal isSystemFileFolder As Boolean = False)
        Try
            Dim locNode As TreeNode
            locNode = New TreeNode(docName)
            Dim result As String = ""

            Dim locLocation As String = fileUncPath
            locNode.Value = docType & "^^" & fileUncPath & "^" & docName & "^" & docDate & "^0"
            lblMissingDoc.Visible = False
            ' The check uses the table loaded at the start of the request, so records inserted
            ' during this import are not in it.
            If CheckNodeIsSaved(locNode, fileUncPath, False, dtUNCPath) Then Exit Sub
            Dim locobjPref_Doc_Template As New pref_document_template
            With locobjPref_Doc_Template

                .pref_document_template_id = Guid.NewGuid
                .file_name = docName
                .create_date = System.DateTime.Now
                .modify_date = docDate
                ' Files get their name without the extension as title, so "Letter.docx" becomes
                ' "Letter"; folders keep the full name.
                If docType = "File" Then
                    .file_title = IO.Path.GetFileNameWithoutExtension(docName)
                Else
                    .file_title = docName
                End If
                .add_to_projects = 1
                .ol_client_id = Session("gs_ol_client")
                .created_by_id = Guid.Parse(Session("gs_user_id"))
                .modified_by_id = Guid.Parse(Session("gs_user_id"))
                .file_name = docName
                .file_unc_path = locLocation.Replace("/", "\")
                .sort_order = 0
                Dim Doc_Type_ID As String
                ' Folders get the system-folder flag and require both project and contact data.
                ' Files get the system-file flag and require only contact data.
                If docType = "Folder" Then
                    If isSystemFileFolder = True Then .is_system_folder = 1 Else .is_system_folder = 0
                    .requires_project_data = 1
                    .requires_contact_data = 1
                    Doc_Type_ID = pref_document_type.gf_GetDocType(docType, True)
                Else
                    If isSystemFileFolder = True Then .is_system_file = 1 Else .is_system_file = 0
                    .requires_project_data = 0
                    .requires_contact_data = 1

                    Dim dirInfo As New IO.FileInfo(.file_name)
                    Dim lsext As String
                    lsext = dirInfo.Extension
                    ' An extension such as ".rtf" is looked up as "rtf"; a file without an
                    ' extension is looked up by its whole name.
                    If lsext <> "" Then
                        Doc_Type_ID = pref_document_type.gf_GetDocType((lsext.Split(New Char() {"."c})(1)), False)
                    Else
                        Doc_Type_ID = pref_document_type.gf_GetDocType(docName, False)
                    End If
                End If
                ' The same looked-up id is stored as both the file type and the document type.
                .clc_file_type_id = Guid.Parse(Doc_Type_ID)
                .pref_document_type_id = Guid.Parse(Doc_Type_ID)
                .restrict_users = 0
                .macro_created_file = 0
                .unique_for_project = 0
                .is_quick_doc = 0

                .file_path_pc = (.file_unc_path)

                ' The parent is matched on the exact stored path in backslash form; when nothing
                ' matches, parent_id is left unset.
                Dim sql As String = "SELECT pref_document_template_id FROM pref_document_template WHERE file_unc_path='" & (parentPath.Replace("/", "\")).Replace("'", "''") & "';"
                result = mdlData.gf_ExecuteQueryScalar(sql, DirectCast(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
                If result <> "" Then
                    .parent_id = Guid.Parse(result)
                End If

                .Insert_pref_document_template()
            End With

            lblMissingDoc.Visible = False
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when the table holds a row whose file_unc_path equals the given path.
    ''' DataTable.Select compares strings without regard to case by default, so "C:\T\A.docx"
    ''' matches "c:\t\a.docx". An empty or missing table gives False.
    ''' </summary>
    Private Function CheckNodeIsSaved(ByVal node As TreeNode, Optional ByVal fileUncPath As String = "", Optional ByVal checkForColorScheme As Boolean = False, Optional ByRef dt As DataTable = Nothing) As Boolean
        Try

            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                ' Single quotes in the path are doubled so that the filter expression stays valid.
                Dim rows() As DataRow = dt.Select("file_unc_path = '" & fileUncPath.Replace("'", "''") & "'")
                If Not rows Is Nothing AndAlso rows.Length > 0 Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        Catch ex As Exception
        End Try
    End Function


    Private Sub fp_GetFileUNCPaths()
        Try
            'Get all the unc paths from documents/templates table and store it a datatable
            Dim sql As String = "SELECT replace(file_unc_path,'/','\') AS file_Unc_path FROM document where file_unc_path is not null"
            sql &= " Union all "
            sql &= "SELECT replace(file_unc_path,'/','\') AS file_Unc_path FROM pref_document_template WHERE file_unc_path is not null;"
            ' Every path is in backslash form, matching how the tree builders and the importer
            ' pass paths to CheckNodeIsSaved.
            dtUNCPath = gf_GetDataTable2(DirectCast(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), sql)
        Catch ex As Exception
        End Try
    End Sub

End Class
