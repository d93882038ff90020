Imports System.Data.SqlClient
Imports System.IO
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Partial Public Class Project_Documents
    Inherits System.Web.UI.Page

#Region "PageLoad"
    ''' <summary>
    ''' Ends the response with a timeout message when Session("ID") does not match the current
    ''' session id. On each request it reloads the saved document ids. On the first request it loads
    ''' security flags, the storage path, the colour flag, templates, the tree, an empty grid,
    ''' combos and the filter criteria saved in Session. On postbacks it runs the command named in
    ''' the form field given by postEventSourceID.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            ' Response.End stops the request here, so nothing below runs for a stale session.
            Response.End()
        End If

        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        Try
            ' Runs before any handler so that tree colouring and the saved-parent check use
            ' current rows.
            fp_GetDocumentIds()
            If Not Page.IsPostBack Then
                Session("DocSec") = Security.gf_getSecurity(Security.SecModules.Documents)
                hdnCreateFolder.Value = Security.gf_GetOneSecurity(Security.SecModules.Projects, "create_folder")
                ' A first DocSec entry of "0" hides delete on the client, and the same test blocks
                ' the delete postbacks below.
                If Session("DocSec")(0) = "0" Then
                    hdnDeleteDoc.Value = "0"
                End If
                Session("contactid") = Nothing
                ' Kept in ViewState so postbacks reuse these values without querying again.
                ' cmdAddRoot_Click and the tree colouring read them.
                ViewState("StoragePathWin") = Document.get_DocumentPath(Session("pid"), 0)
                ViewState("ShowDocColorScheme") = Document.Show_document_colorScheme(Session("gs_user_id").ToString)
                fp_getDocumentTemplates()
                fp_PopulateRootLevel()
                fp_checkTreehasNode()
                fp_FillGridSchemaOnly()
                fp_fillCombo()
                lblUnsavedNode.Visible = False

                'popolate the previous criteria
                Try
                    ' Restores the criteria that the change handlers stored in Session. The first
                    ' failure skips the remaining restores, for example a value missing from a
                    ' list, or Boolean.Parse on an absent flag.
                    If Session("Doc_ddrowsel") <> "" Then
                        ddrowsel.SelectedValue = Session("Doc_ddrowsel")
                    End If
                    If Session("Doc_txtTitle") <> "" Then
                        txtTitle.Text = Session("Doc_txtTitle")
                    End If
                    If Session("Doc_ddlOperator") <> "" Then
                        ddlOperator.SelectedValue = Session("Doc_ddlOperator")
                    End If
                    If Session("Doc_txtContains") <> "" Then
                        txtContains.Text = Session("Doc_txtContains")
                    End If
                    If Session("Doc_ddlTypeFilter") <> "" Then
                        ddlTypeFilter.SelectedValue = Session("Doc_ddlTypeFilter").ToString
                    End If

                    ' Only a stored True re-applies the filter, by running its checkbox handler.
                    If Boolean.Parse(Session("Doc_chkUseFilter")) Then
                        chkUseFilter.Checked = Boolean.Parse(Session("Doc_chkUseFilter"))
                        If chkUseFilter.Checked Then
                            chkUseFilter_CheckedChanged(Nothing, Nothing)
                        End If
                    End If
                Catch ex As Exception

                End Try
                If Not IsPostBack Then
                    AOCulture.gf_SaveUserPageView(Me, Security.SecModules.Projects, "ProjectDocuments", Session("pid"))
                End If
            End If
            ' Each command string is tested on its own, except "All" and "One", which are
            ' alternatives.
            If Me.Page.IsPostBack AndAlso Not IsNothing(Request.Form.Item(postEventSourceID)) Then
                If Request.Form.Item(postEventSourceID).Trim = "All" Then
                    CreateTemplateDirectory("All")

                ElseIf Request.Form.Item(postEventSourceID).Trim = "One" Then
                    CreateTemplateDirectory("One")

                End If
                ' "Link" removes only the database rows, while "Both" also deletes the file from
                ' disk.
                If Request.Form.Item(postEventSourceID).Trim = "Link" Or Request.Form.Item(postEventSourceID).Trim = "Both" Then
                    If Session("DocSec")(0) <> "0" Then
                        fp_DeleteDocumentFromGrid(Request.Form.Item(postEventSourceID).Trim)
                    End If
                End If
                If Request.Form.Item(postEventSourceID).Trim = "OpenDoc" Then
                    downLoadFile()
                End If

                ' Refreshes the grid the same way chkShowAll_CheckedChanged does: all documents,
                ' the selected folder's documents, or the empty schema.
                If Request.Form.Item(postEventSourceID).Trim = "tvDocuments_SelectedNodeChanged" Then
                    If chkShowAll.Checked Then
                        fp_FillGrid("")
                    ElseIf Not tvDocuments.SelectedNode Is Nothing Then
                        fp_LoadSelectedDocuments()
                    Else
                        fp_FillGridSchemaOnly()
                    End If
                End If
                If Request.Form.Item(postEventSourceID).Trim = "MoveDoc" Or Request.Form.Item(postEventSourceID).Trim = "MoveFolder" Then
                    fp_MoveDocuments(Request.Form.Item(postEventSourceID).Trim)
                End If
                If Request.Form.Item(postEventSourceID).Trim = "fp_deleteRedDocs" Then
                    If Session("DocSec")(0) <> "0" Then
                        ' The event argument carries the data that fp_deleteRedDocs needs.
                        fp_deleteRedDocs(Request.Form.Item(postEventArgumentID).Trim)
                    End If
                End If
                If Request.Form.Item(postEventSourceID).Trim = "fp_deleteOrpDocs" Then
                    fp_DeleteOrphanDocuments()
                End If
            End If
            ' Copies the chosen document path into the text box on each request.
            If Not hdnStoreDocPath.Value = "" Then
                txtDocPath.Text = hdnStoreDocPath.Value
            End If
        Catch ex As Exception
            ' Rethrows the exception, keeping its original stack.
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Sends the file at the path held in hdnStoreDocPath to the client. Errors are swallowed.
    ''' </summary>
    Private Sub downLoadFile()
        Try
            Dim docPath As String = hdnStoreDocPath.Value
            Document.gf_DownloadFile(Me, docPath, "")
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Expects the tree to have a root node. The hidden field tells the client whether any folder
    ''' exists under it.
    ''' </summary>
    Private Sub fp_checkTreehasNode()
        If tvDocuments.Nodes(0).ChildNodes.Count > 0 Then
            hdnhasNode.Value = "true"
        Else
            hdnhasNode.Value = "false"
        End If
    End Sub

    ''' <summary>
    ''' The first '^' part of hdnDocumentId is either one document id or "Multiple", which means
    ''' each checked grid row, taking its id from cell 0. For each id it removes the document,
    ''' project-link and contact-link rows, and in "Both" mode it also deletes the file. The Finally
    ''' block refreshes the grid even after an error.
    ''' </summary>
    Private Sub fp_DeleteDocumentFromGrid(ByVal DocType As String)
        Try
            Dim doc As New Document
            Dim docproj As New document_project
            Dim docContact As New document_contact
            Dim strDocIds As String = hdnDocumentId.Value.Split("^")(0)
            Dim docFilePath As String

            If strDocIds = "Multiple" Then

                For Each dgItm As DataGridItem In grid.Items
                    If CType(dgItm.FindControl("chkSelect"), System.Web.UI.HtmlControls.HtmlInputCheckBox).Checked = True Then
                        strDocIds = dgItm.Cells(0).Text
                        ' The file path is fetched by id before the document row is deleted.
                        docFilePath = Document.getdocFileUNCPath(strDocIds, False, "")
                        doc.Delete_document(Guid.Parse(strDocIds))
                        docproj.Delete_document_project(Guid.Parse(strDocIds), strDocIds)
                        docContact.Delete_document_contact(Guid.Parse(strDocIds), strDocIds)
                        If DocType = "Both" Then
                            If File.Exists(docFilePath) Then
                                Try
                                    ' In multi-select mode a failed file delete is ignored and the
                                    ' loop goes on. In single mode the failure falls through to
                                    ' the outer catch.
                                    File.Delete(docFilePath)
                                Catch ex As Exception

                                End Try
                            End If
                        End If
                    End If
                Next

            Else
                docFilePath = Document.getdocFileUNCPath(strDocIds, False, "")
                doc.Delete_document(Guid.Parse(strDocIds))
                docproj.Delete_document_project(Guid.Parse(strDocIds), strDocIds)
                docContact.Delete_document_contact(Guid.Parse(strDocIds), strDocIds)
                If DocType = "Both" Then
                    If File.Exists(docFilePath) Then
                        File.Delete(docFilePath)
                    End If
                End If
            End If
        Catch ex As Exception

        Finally
            If Not tvDocuments.SelectedNode Is Nothing Then
                If tvDocuments.Nodes(0).Selected Then
                    If chkUseFilter.Checked Then
                        ff_HandleFilters()
                    Else
                        fp_FillGrid("")
                    End If
                Else
                    tvDocuments_SelectedNodeChanged(Nothing, Nothing)
                End If
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Lists this project's templates that are flagged add_to_projects, have a path, have the fixed
    ''' file type id, are not system folders and are not yet used by a project document, oldest
    ''' first. An "All" entry is prepended only when at least one template remains. Otherwise the
    ''' list is emptied.
    ''' </summary>
    Private Sub fp_getDocumentTemplates()
        Try
            Dim dt As New DataTable
            Dim strSelect As String = "SELECT file_title,pref_document_template_id FROM pref_document_template WHERE add_to_projects=1 AND file_unc_path IS NOT NULL " &
                "AND clc_file_type_id='00000016-0000-0000-0000-000000000000' " &
                "AND is_system_folder <>1 AND pref_document_template_id " &
                "NOT IN (SELECT pref_document_template_id FROM document WHERE clc_project_id='" & Replace(CStr(Session("pid")), "'", "''") & "' AND pref_document_template_id IS NOT NULL) order by create_date;"
            dt = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), strSelect)
            Dim dr As DataRow
            If dt.Rows.Count > 0 Then
                dr = dt.NewRow
                dr(1) = Guid.Empty
                dr(0) = "All"
                dt.Rows.InsertAt(dr, 0)
                ddlDocTemplate.DataSource = dt
                ddlDocTemplate.DataTextField = "file_title"
                ddlDocTemplate.DataValueField = "pref_document_template_id"
                ddlDocTemplate.DataBind()
            Else
                ddlDocTemplate.Items.Clear()
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' "One" creates the template chosen in hdn_PrefDocId through ff_AddTemplatesDocs and then adds
    ''' its child nodes. Any other value walks every dropdown item, creating each matching template
    ''' and, when it has a path and an id was returned, its child templates. The tree and template
    ''' list are then rebuilt, so templates just used drop out of the list. An early exit in "One"
    ''' skips that rebuild.
    ''' </summary>
    Private Sub CreateTemplateDirectory(ByVal DirLength As String)
        Try
            Dim dt As New DataTable
            Dim selectcmd As String
            selectcmd = "SELECT * FROM pref_document_template WHERE pref_document_type_id='00000016-0000-0000-0000-000000000000';"
            dt = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), selectcmd)
            If DirLength = "One" Then
                'Create One Child
                If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                    'Select the One Selected
                    Dim drArr As DataRow
                    Dim strId As String
                    If dt.Select("pref_document_template_id = '" & hdn_PrefDocId.Value & "'").Length > 0 Then
                        drArr = dt.Select("pref_document_template_id = '" & hdn_PrefDocId.Value & "'")(0)
                        strId = ff_AddTemplatesDocs("", drArr, "")
                    Else
                        Exit Sub
                    End If

                    If strId = String.Empty Then
                        Exit Sub
                    End If
                    fp_AddChildNodes(dt, strId)
                End If
            Else
                'Create All Children
                If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                    Dim drArr As DataRow
                    Dim strFolderpath As String
                    Dim strId As String

                    For intCount As Integer = 0 To ddlDocTemplate.Items.Count - 1
                        If dt.Select("pref_document_template_id = '" & ddlDocTemplate.Items(intCount).Value & "'").Length > 0 Then
                            drArr = dt.Select("pref_document_template_id = '" & ddlDocTemplate.Items(intCount).Value & "'")(0)
                            strId = ff_AddTemplatesDocs("", drArr, "")
                            strFolderpath = drArr("file_unc_path").ToString
                            If Not strFolderpath = "" AndAlso strId <> "" Then
                                fp_CreatechildLevelTemplates(strFolderpath, dt, strId)
                            End If
                        End If
                    Next
                End If
            End If

            tvDocuments.Nodes.Clear()
            fp_PopulateRootLevel()
            ddlDocTemplate.Items.Clear()
            fp_getDocumentTemplates()
            fp_checkTreehasNode()
        Catch ex As Exception

        End Try
    End Sub

#End Region
End Class
