Imports System.Data.SqlClient
Imports System.IO
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class NewContactDocument
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Fills the template tree tv with the top-level template folders from pref_document_template,
    ''' in sort_order. The page-level fields sqlnative, dataset and sql_data are shared with other
    ''' methods here and are reset at the end. Each node's Value is only the row's parent_id, with
    ''' no "^" fields. So tv_SelectedNodeChanged sees fewer than three fields for these nodes and
    ''' treats them like folders. A null parent_id becomes "" through Convert.ToString.
    ''' </summary>
    Private Sub fp_showall_docs()
        sqlnative = New SQLNative
        tv.Nodes.Clear()
        sql_data = "SELECT pref_document_template_id,file_title,parent_id FROM pref_document_template WHERE (parent_id  is null or folder_level=1 ) AND (add_to_projects = 1 OR is_system_folder = 1)  AND (is_invoice IS NULL OR is_invoice = 0) AND (is_project_data_report IS NULL OR is_project_data_report = 0) AND (is_project_summary_report IS NULL OR is_project_summary_report = 0) AND is_top_level = 1  ORDER BY sort_order "
        dataset = sqlnative.ExecuteSqlDataSet(sql_data)
        Dim tn As New TreeNode
        Dim tn1 As New TreeNode
        For Each detailrow As DataRow In dataset.Tables(0).Rows
            tn = New TreeNode()
            tn.Text = detailrow("file_title")
            tn.Value = Convert.ToString(detailrow("parent_id"))
            tn.Expanded = False
            tn.SelectAction = TreeNodeSelectAction.SelectExpand
            tv.Nodes.Add(tn)
        Next
        dataset = Nothing
        sql_data = String.Empty
    End Sub

    ''' <summary>
    ''' Runs only when Hidden_Project_Name holds a project: "" or "|." means none. The value is read
    ''' as "number|rest", and only the part before the first "|" is used.
    ''' </summary>
    Private Sub fp_project_docs(Optional ByVal pCaller As String = "Project")
        If Me.Hidden_Project_Name.Value = "" Or Me.Hidden_Project_Name.Value = "|." Then
        Else
            Dim ProjectNumber As String = Me.Hidden_Project_Name.Value.Split("|")(0)
            Dim projectUnCpath As String = ""
            projectUnCpath = Document.DocumentPath(ProjectNumber, 0)
            tvProjectStructure.Nodes.Clear()
            Dim nodeProject As New TreeNode("Project Documents")
            tvProjectStructure.Nodes.Add(nodeProject)
            ' Passing "ProjectDocs" as the tree name means FillChildNodes never calls
            ' fill_SubChildNodes. So this tree shows folders only, no files.
            FillChildNodes(projectUnCpath, nodeProject, "ProjectDocs")
            tvProjectStructure.Nodes(0).Expanded = True
        End If
    End Sub

    ''' <summary>
    ''' Builds, or reuses, a per-contact folder and then hands off to the save routine picked by
    ''' hdnDocType. The close-window script is registered even when hdnCallFrom is not "Contact
    ''' Document"; in that case nothing is saved.
    ''' </summary>
    Private Sub CreateContactDocument()
        Try
            If Me.hdnCallFrom.Value = "Contact Document" Then
                ' The folder is the base from DocumentPath("", 2) plus "C" and the contact id. For
                ' example, contact 42 gives base & "C42".
                Dim sPath As String = Document.DocumentPath("", 2) & "C" & Session("contactid")
                sPath = sPath.Replace("/", "\")
                ' Permissions are applied only when the folder is first created. A folder that
                ' already exists is left as it is.
                If Not Directory.Exists(sPath) Then
                    Directory.CreateDirectory(sPath)
                    Dim mdirinfo As New System.IO.DirectoryInfo(sPath)
                    gp_ApplyFolderPermission(mdirinfo)
                End If
                ' The folder is stored in view state under contactDocPath before either save
                ' routine runs.
                Me.ViewState("contactDocPath") = sPath

                If Me.hdnDocType.Value = "QuickDocks" Then
                    fp_SaveFileQuickDocument()
                ElseIf Me.hdnDocType.Value = "AllDocks" Then
                    fp_SaveFileAllDocument()
                End If
            End If
            ' Closes the pop-up and asks the opener to refresh. The script's try/catch keeps a
            ' missing opener or function from raising a browser error.
            ClientScript.RegisterStartupScript(Me.Page.GetType(), "closeme", "<script> window.close();try{window.opener.window.refreshWindowFromChild();}catch(e){}</script>")
        Catch ex As Exception
            ClientScript.RegisterStartupScript(Me.Page.GetType(), "createerror", "<script>alert('The document could not be created.');</script>")
        End Try
    End Sub

    ''' <summary>
    ''' Builds the root of tv from the template folder and fills it with sub-folders and loose
    ''' files. Any exception, such as a pass_id with no "^", is swallowed and leaves the tree empty
    ''' or partly built.
    ''' </summary>
    Private Sub fp_PopulateRootLevel()
        Try
            If Not Request.QueryString("pass_id") = Nothing Then
                Dim name As String = Request.QueryString("pass_id")
                ' pass_id is split on "^", and its second field is taken as a folder path.
                Dim paths As String() = name.Split("^")
                Dim strPath As String = paths(1)
                ' A pass_id path that resolves outside the session's template folder is ignored.
                ' The sub exits before any node is added.
                If Not IsPathInsideFolder(strPath, Document.DocumentPath(Session("pid"), 1)) Then
                    Exit Sub
                End If
                Dim mdirinfo As New System.IO.DirectoryInfo(strPath)
                Dim tn As New TreeNode
                tn.Text = "ArchiOffice Templates"
                tn.Text = tn.Text.Replace("ArchiOffice", gs_ProductMode)
                tv.Nodes.Add(tn)
                FillChildNodes(strPath, tn, "")
                fill_SubChildNodes(strPath, tn, "")
                ' The root Value is set after its children are filled, in the form
                ' "folder^ext^path^name^created^". That is six fields with an empty last one,
                ' unlike child folders, which end in "^0".
                tn.Value = "folder^" + mdirinfo.Extension + "^" + strPath + "^" + mdirinfo.Name + "^" + mdirinfo.CreationTime + "^"
                tv.Nodes(0).Expanded = True
                tv.Nodes(0).Selected = True
            Else
                Dim sPath As String = Document.DocumentPath(Session("pid"), 1)
                Dim mdirinfo As New System.IO.DirectoryInfo(sPath)
                Dim tn As New TreeNode
                tn.Text = "ArchiOffice Templates"
                tn.Text = tn.Text.Replace("ArchiOffice", gs_ProductMode)
                tv.Nodes.Add(tn)
                FillChildNodes(sPath, tn, "")
                fill_SubChildNodes(sPath, tn, "")
                tn.Value = "folder^" + mdirinfo.Extension + "^" + sPath + "^" + mdirinfo.Name + "^" + mdirinfo.CreationTime + "^"
                tv.Nodes(0).Expanded = True
                tv.Nodes(0).Selected = True
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Both paths are resolved with GetFullPath, so ".." segments are collapsed. Each is then given
    ''' exactly one trailing backslash before the prefix test. Example: base "C:\Tmpl" becomes
    ''' "C:\Tmpl\", and path "C:\Tmpl2\a" becomes "C:\Tmpl2\a\". That path does not start with the
    ''' base, so the result is False. The test ignores case, and an empty base means the current
    ''' directory.
    ''' </summary>
    Private Function IsPathInsideFolder(ByVal pPath As String, ByVal pBase As String) As Boolean
        If String.IsNullOrEmpty(pPath) Then Return False
        If String.IsNullOrEmpty(pBase) Then pBase = "."
        Dim fullBase As String = Path.GetFullPath(pBase.Replace("/", "\")).TrimEnd("\"c) & "\"
        Dim fullPath As String = Path.GetFullPath(pPath.Replace("/", "\")).TrimEnd("\"c) & "\"
        Return fullPath.StartsWith(fullBase, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Recursively adds one node per sub-folder of pPath. When TreeViewName is "", it also adds
    ''' each folder's files.
    ''' </summary>
    Private Sub FillChildNodes(ByVal pPath As String, ByVal node As TreeNode, Optional ByVal TreeViewName As String = "")
        Try
            Dim DirInfo As New DirectoryInfo(pPath)
            For Each x In DirInfo.GetDirectories
                ' Skips only folders whose attributes are exactly Hidden plus Directory. A hidden
                ' folder that carries any other attribute is still listed.
                If Not x.Attributes = (FileAttributes.Hidden + FileAttributes.Directory) Then
                    Dim treenode As New TreeNode(x.Name)
                    If Me.ViewState("ShowDocColorScheme") = True Then
                        ' With the colour scheme on, folders for which CheckNodeIsSaved returns
                        ' False are shown in green.
                        If CheckNodeIsSaved(treenode, x.FullName, TreeViewName, dtUNCPath) = False Then
                            treenode.Text = "<FONT COLOR='green'>" + x.Name + "</FONT>"
                        Else
                            treenode.Text = x.Name
                        End If
                    Else
                        treenode.Text = x.Name
                    End If
                    ' These three folders jump to the label at the loop's end, so they are dropped
                    ' before being added. Only the first name is matched without regard to case.
                    If ((x.Name.ToUpper = "EMAILATTACHMENTS") Or (x.Name = "_Temp") Or (x.Name = "Expense_Receipts")) Then
                        GoTo a
                    End If
                    ' Folder Value has the form "folder^^fullpath^name^created^0". The extension
                    ' field is empty, and the path is field 2, the same index used for files.
                    treenode.Value = "folder^^" + x.FullName + "^" + x.Name + "^" + x.CreationTime + "^0"
                    ' Mono's TreeView writes no node value into the page: the folder's path (with \) goes in its tip, which the page's script sends as hdnNodePath.
                    treenode.ToolTip = x.FullName.Replace("/", "\")
                    node.ChildNodes.Add(treenode)
                    ' Recursion goes one level per sub-folder, with no depth limit.
                    FillChildNodes(pPath & "\" & x.Name, treenode, TreeViewName)
                    ' Files are added only for the template tree. A failure reading one folder's
                    ' files is ignored, so its sub-folders still appear.
                    If TreeViewName = "" Then
                        Try
                            fill_SubChildNodes(x.FullName, treenode, TreeViewName)
                        Catch
                        End Try
                    End If
                End If
a:
            Next
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Adds a node for each file directly in pPath. This method has no handler of its own, so
    ''' errors reach the caller's Try.
    ''' </summary>
    Private Sub fill_SubChildNodes(ByVal pPath As String, ByVal node As TreeNode, Optional ByVal TreeViewName As String = "")
        Dim DirInfo As New DirectoryInfo(pPath)
        For Each x In DirInfo.GetFiles
            ' Unlike the folder test, this checks the Hidden bit alone. Any hidden file is skipped
            ' whatever other attributes it has.
            If (x.Attributes And FileAttributes.Hidden) = FileAttributes.Hidden Then
            Else
                Dim treenode As New TreeNode(x.Name)
                If Me.ViewState("ShowDocColorScheme") = True Then
                    If CheckNodeIsSaved(treenode, x.FullName, TreeViewName, dtUNCPath) = False Then
                        treenode.Text = "<FONT COLOR='green'>" + x.Name + "</FONT>"
                    Else
                        treenode.Text = x.Name
                    End If
                Else
                    treenode.Text = x.Name
                End If
                ' Example Value: "file^.docx^\\srv\T\a.docx^a.docx^<created>^2048". The last field
                ' is the size in bytes, and field 2 is the path that tv_SelectedNodeChanged
                ' checks.
                treenode.Value = "file^" + x.Extension + "^" + x.FullName + "^" + x.Name + "^" + x.CreationTime + "^" & x.Length
                node.ChildNodes.Add(treenode)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Lists quick-doc templates that have a stored path. Node Value is the template id, not a
    ''' path.
    ''' </summary>
    Private Sub fp_showquick_docs()
        Try
            sqlnative = New SQLNative
            tv_quickdocs.Nodes.Clear()
            sql_data = "SELECT  pref_document_template_id,file_name,file_unc_path FROM pref_document_template WHERE is_quick_doc =1 AND ol_client_id = 1 AND clc_file_type_id <> '00000016-0000-0000-0000-000000000000' AND (file_unc_path IS NOT NULL AND file_unc_path<>'') ORDER  by file_title;"
            dataset = sqlnative.ExecuteSqlDataSet(sql_data)
            Dim tn As New TreeNode
            For Each detailrow As DataRow In dataset.Tables(0).Rows
                tn = New TreeNode()
                If Me.ViewState("ShowDocColorScheme") = True Then
                    ' With the colour scheme on, a template whose file_unc_path no longer exists
                    ' on disk is shown in red.
                    If IO.File.Exists(detailrow("file_unc_path")) Then
                        tn.Text = detailrow("file_name").ToString
                    Else
                        tn.Text = "<FONT COLOR='red'>" + detailrow("file_name").ToString + "</FONT>"
                    End If
                Else
                    tn.Text = detailrow("file_name").ToString
                End If

                tn.Value = detailrow("pref_document_template_id").ToString
                tn.Expanded = False
                tv_quickdocs.Nodes.Add(tn)
            Next
            dataset = Nothing
            sql_data = String.Empty
        Catch ex As Exception

        End Try
    End Sub

    Private Sub fp_populate_ddtype()
        Try
            Dim DtTemp As New DataTable
            Dim StrQuery As String
            StrQuery = "SELECT DISTINCT ext_type,pref_document_type_id FROM pref_document_type ORDER BY ext_type asc;"
            DtTemp = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), StrQuery)
            ' An empty row inserted at index 0 gives the dropdown a blank first choice.
            Dim DrNew As DataRow = DtTemp.NewRow()
            DtTemp.Rows.InsertAt(DrNew, 0)
            ddlTypeFilter.DataSource = DtTemp
            ddlTypeFilter.DataTextField = "ext_type"
            ddlTypeFilter.DataValueField = "pref_document_type_id"
            ddlTypeFilter.DataBind()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub fp_bind_grdcontacts()
        sqlnative = New SQLNative
        ' Single quotes in the contact id are doubled before the id is placed in the SQL literal.
        sql_data = "select contact_id,contact_name,company_name  from contact  WHERE contact_id ='" & Replace(CStr(Session("ContactId")), "'", "''") & "'"
        dataset = sqlnative.ExecuteSqlDataSet(sql_data)
        ' When no contact row is found, the grid is not rebound and the shared dataset and
        ' sql_data fields are not cleared.
        If dataset.Tables(0).Rows.Count > 0 Then
            grd_Contacts.DataSource = dataset.Tables(0)
            grd_Contacts.DataBind()
            dataset = Nothing
            sql_data = String.Empty
        End If
    End Sub

    Protected Sub tv_SelectedNodeChanged(ByVal sender As Object, ByVal e As EventArgs) Handles tv.SelectedNodeChanged
        ' Folders, and nodes whose Value has fewer than three "^" fields, such as the top-level
        ' nodes from fp_showall_docs, clear hdnDocType. Nothing is bound for them.
        If tv.SelectedNode.Value.Split("^")(0) = "folder" OrElse tv.SelectedNode.Value.Split("^").Length < 3 Then
            Me.hdnDocType.Value = ""
        Else
            ' Field 2 of the Value is the file path. Only files that lf_CheckFileExists accepts
            ' are bound and checked for system status.
            If lf_CheckFileExists(tv.SelectedNode.Value.Split("^")(2).Replace("/", "\"), "AllDocs") = True Then
                fp_bindData(tv.SelectedNode.Value, Document.DocumentPath(Session("pid"), 0) & tv.SelectedNode.Text)
                fp_IsSystemDocument()
            End If
        End If
    End Sub

    Protected Sub btn_create_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btn_create.Click
        Try

            ' If the root "Project Documents" node is selected, the script reopens the structure
            ' dialog and nothing is saved. An empty project tree throws here and shows the error
            ' alert.
            If (tvProjectStructure.Nodes(0).Selected) Then
                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "opendialog", "reOpenDocStructureDialog();", True)
                Exit Sub
            End If

            ' The order matters: real backslashes are stripped first, then "*|*" becomes the
            ' separator, and URL decoding runs last. For example, "srv*|*Proj*|*P1" becomes
            ' "srv\Proj\P1".
            hdnNodePath.Value = hdnNodePath.Value.Replace("\", "")
            Dim nodePath As String = hdnNodePath.Value
            nodePath = nodePath.Replace("*|*", "\")
            nodePath = Server.UrlDecode(nodePath)
            Me.ViewState("TVProjectNodePath") = nodePath
            If hdnDocType.Value = "AttachTab" Then
                Save_AttachmentDocument(rb_attachfolders.SelectedItem.Text)
                Exit Sub
            ElseIf hdnDocType.Value = "QuickDocks" Then
                ' When no folder was chosen, getUncPathForAutoDocs may fill in the project's
                ' folder for the selected template before saving.
                If Me.ViewState("TVProjectNodePath").ToString = "" Then
                    getUncPathForAutoDocs("QuickDocks")
                End If
                fp_SaveFileQuickDocument()
            ElseIf hdnDocType.Value = "AllDocks" Then
                If Me.ViewState("TVProjectNodePath").ToString = "" Then
                    getUncPathForAutoDocs("AllDocks")
                End If
                fp_SaveFileAllDocument()
            End If
            Dim strFile As String
            ' The document is launched only when the unsaved label is hidden. The path is escaped
            ' so it fits inside the single-quoted script literal.
            If lblDocIsUnsaved.Visible = False Then
                If Me.hdnFileUncPath.Value.Contains("'") Then
                    strFile = HttpUtility.JavaScriptStringEncode(Me.hdnFileUncPath.Value)
                Else
                    strFile = HttpUtility.JavaScriptStringEncode(Me.hdnFileUncPath.Value)
                End If
                ClientScript.RegisterStartupScript(Me.Page.GetType(), "stropenApplet", ("<script>try{gf_LaunchDoc('" + strFile + "');}catch(e){}</script>"))
            End If
        Catch
            ClientScript.RegisterStartupScript(Me.Page.GetType(), "createerror", "<script>alert('The document could not be created.');</script>")
        End Try
    End Sub

    ''' <summary>
    ''' Looks up where the project stores documents made from the selected template. When a row
    ''' gives a non-empty path, that path becomes the save folder and the document is flagged as
    ''' unique for the project.
    ''' </summary>
    Private Sub getUncPathForAutoDocs(ByVal docType As String)
        Try
            Dim strProject As String
            Dim hasProject As Integer
            If Me.Hidden_Project_Name.Value = "|." OrElse Me.Hidden_Project_Name.Value = "" Then
                hasProject = 0
            Else
                hasProject = 1
            End If
            ' The project id is the part of Hidden_Project_Name before "|". If no project is set,
            ' the session pid is used.
            If hasProject Then
                strProject = Me.Hidden_Project_Name.Value.Split("|")(0)
            Else
                strProject = Session("pid")
            End If
            If Me.hdnSelectedNodeParentId.Value = "" Then
            Else
                Dim strQuery As String = "SELECT file_unc_path from document WHERE pref_document_template_id='" & Replace(Me.hdnSelectedNodeParentId.Value, "'", "''") & "' AND clc_project_id='" & Replace(strProject, "'", "''") & "';"
                Dim ProjectUncPath As String
                ProjectUncPath = gf_ExecuteQueryScalar(strQuery, HttpContext.Current.Session("cnGlobal"))
                If ProjectUncPath <> "" Then
                    Me.ViewState("TVProjectNodePath") = ProjectUncPath
                    Me.hdnCheckUniqueDocforProject.Value = "Yes"
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Sets hdnIsSystemDoc. An empty parent id means "Yes" at once, and the project check below is
    ''' skipped.
    ''' </summary>
    Private Sub fp_IsSystemDocument()
        Try
            If Me.hdnSelectedNodeParentId.Value = "" Then
                Me.hdnIsSystemDoc.Value = "Yes"
                Exit Sub
            End If
            Dim strQuery As String = "SELECT pref_document_template_id FROM pref_document_template WHERE add_to_projects=1 AND file_unc_path IS NOT NULL AND clc_file_type_id='00000016-0000-0000-0000-000000000000' AND is_system_folder =1;"
            Dim dtUNCPath As New DataTable
            dtUNCPath = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), strQuery)
            If Not dtUNCPath Is Nothing AndAlso dtUNCPath.Rows.Count > 0 Then
                ' A VB array bound is the upper index, so three rows give indexes 0 to 3. The
                ' extra slot stays Nothing, which cannot match a non-empty parent id.
                Dim docsPrefIds(dtUNCPath.Rows.Count) As String
                For indexrow As Integer = 0 To dtUNCPath.Rows.Count - 1
                    docsPrefIds(indexrow) = dtUNCPath.Rows(indexrow).Item(0).ToString
                Next
                If docsPrefIds.Contains(Me.hdnSelectedNodeParentId.Value) Then
                    Me.hdnIsSystemDoc.Value = "Yes"
                Else
                    Me.hdnIsSystemDoc.Value = "No"
                End If
            Else
                Me.hdnIsSystemDoc.Value = "No"
            End If
            ' The project check can only change the answer to "Yes", never back to "No".
            fp_hasNoparentInProjectStructure()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub fp_hasNoparentInProjectStructure()
        Try
            Dim strProject As String = ""
            If Not (Me.Hidden_Project_Name.Value = "|." OrElse Me.Hidden_Project_Name.Value = "") Then
                strProject = Me.Hidden_Project_Name.Value.Split("|")(0)
            Else
                strProject = Session("pid")
            End If
            ' In VB, comparing a string to Nothing treats it as "". So an empty project id also
            ' exits here, leaving the earlier answer in place.
            If strProject = Nothing Then
                Exit Sub
            End If
            Dim strQuery As String = "SELECT file_unc_path from document WHERE pref_document_template_id='" & Replace(Me.hdnSelectedNodeParentId.Value, "'", "''") & "' AND clc_project_id='" & Replace(strProject, "'", "''") & "';"
            Dim strUncParentPath As String
            strUncParentPath = gf_ExecuteQueryScalar(strQuery, HttpContext.Current.Session("cnGlobal"))
            ' A template with no stored path for this project, or whose stored folder no longer
            ' exists, is treated as a system document.
            If strUncParentPath = "" Then
                Me.hdnIsSystemDoc.Value = "Yes"
            Else
                Dim mdirinfo As New System.IO.DirectoryInfo(strUncParentPath)
                If Not mdirinfo.Exists Then
                    Me.hdnIsSystemDoc.Value = "Yes"
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

End Class
