' Runs the filter and folder-tree side of the project documents page. ff_HandleFilters picks a
' show-all, unfiltered or filtered mode. In the filtered mode it narrows the document table with a
' DataView RowFilter, binds the grid and calls ff_getTreeNodes, which rebuilds the tree from the
' folders of the bound rows. fp_findParentNodes and fpChildNodes add folder nodes from the file
' system and share the treeNodeAdded field, a pipe-joined list of paths already placed. Folder
' node values have the form folder^^fullpath^name^created^0, so the path is field 2 of a split on
' ^. lnkSaveNode_Click stores an unsaved (green) folder node through InsertUnsavedNode.
Imports ArchiOffice.Document.Project_Documents
Imports LorleNia.mdlData
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.IO
Partial Public Class Project_Documents
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Searches the subtree depth first for a node whose path field equals pPath exactly, and
    ''' selects it. After a match, Exit For stops only the current level, and outer levels go on
    ''' scanning their remaining siblings. Any exception, such as a value with fewer than three ^
    ''' fields, is swallowed and ends the search.
    ''' </summary>
    Private Sub fpSelectFileSubNodesParent(ByVal pPath As String, ByVal tnode As TreeNode)
        Try
            For Each n_ As TreeNode In tnode.ChildNodes
                ' For a value folder^^C:/Jobs/Plans^Plans^...^0, field 2 is C:/Jobs/Plans, which
                ' is compared as C:\Jobs\Plans.
                If n_.Value.Split("^")(2).Replace("/", "\") = pPath Then
                    n_.Selected = True
                    Exit For
                End If
                fpSelectFileSubNodesParent(pPath, n_)
            Next
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Saves the selected tree node as a folder document and links it to the session project. It
    ''' needs a selected node, a folder row in pref_document_type, and session values gs_user_id and
    ''' pid that parse as GUIDs. Any error is rethrown to the caller.
    ''' </summary>
    Private Sub InsertUnsavedNode()
        Try
            Dim Document As New Document
            With Document
                .document_id = Guid.NewGuid()
                .create_date = DateTime.Now
                .modify_date = DateTime.Now
                .document_date = DateTime.Now


                '***        Get  document type information for folder         ****' 
                Dim sDocTypeId As String = pref_document_type.gf_GetDocType("Folder", True)
                Dim sSQL_docType As String = "SELECT pref_document_type_id,ext_type,clc_image_scaled from pref_document_type where pref_document_type_id='" & sDocTypeId & "';"
                Dim dt_docType As New DataTable()
                dt_docType = LorleNia.mdlData.gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), sSQL_docType)
                ' Rows(0) throws when the folder type query returns no row.
                .pref_document_type_id = dt_docType.Rows(0)("pref_document_type_id")
                .clc_file_type_icon = dt_docType.Rows(0)("clc_image_scaled")


                '*** Get Session Variables                        ***'
                .title = tvDocuments.SelectedNode.Text.Replace("<FONT COLOR='green'>", "").Replace("</FONT>", "")
                .is_folder = 1
                .ol_client_id = 1
                .clc_file_type_id = .pref_document_type_id
                .clc_file_type = dt_docType.Rows(0)("ext_type")
                .created_by_id = Guid.Parse(Session("gs_user_id"))
                .modified_by_id = Guid.Parse(Session("gs_user_id"))
                .clc_project_number = Session("pnum")
                .clc_project_name = Session("pname")
                .clc_project_id = Guid.Parse(Session("pid"))

                '*** get parent if exists
                Dim parentId As String = "SELECT  document_id from document where file_unc_path='" & tvDocuments.SelectedNode.Value.Split("^")(2).Replace("/", "\").Replace("'", "''") & "';"
                parentId = LorleNia.mdlData.gf_ExecuteQueryScalar(parentId, HttpContext.Current.Session("cnGlobal"))
                If parentId <> "" Then
                    .parent_id = Guid.Parse(parentId)
                End If
                .clc_project_name_full = .clc_project_number & ": " & .clc_project_name
                .document_status = "Active"
                ' doc_path, file_storage_structure and file_unc_path all get the same backslash
                ' path from field 2 of the node value. The parent lookup above compares
                ' file_unc_path in this form.
                .doc_path = tvDocuments.SelectedNode.Value.Split("^")(2).Replace("/", "\")
                .file_name = .title
                Dim sSQL As String = "SELECT  folder from project where project_id='" & Session("pid") & "';"
                .clc_project_folder = LorleNia.mdlData.gf_ExecuteQueryScalar(sSQL, HttpContext.Current.Session("cnGlobal"))
                .file_storage_structure = tvDocuments.SelectedNode.Value.Split("^")(2).Replace("/", "\")
                .file_unc_path = tvDocuments.SelectedNode.Value.Split("^")(2).Replace("/", "\")
                .Insert_document()
            End With

            ' The link row reuses the new document_id, so the folder record is tied to the session
            ' project.
            Dim document_project As New document_project()
            With document_project
                .document_project_id = Guid.NewGuid()
                .document_id = Document.document_id
                .ol_client_id = 1
                .project_id = Document.clc_project_id
                .Insert_document_project()
            End With
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Stores the selected folder only when it is not the root and CheckNodeIsSaved reports it
    ''' unsaved. The green markup is then removed from the node text and the grid is reloaded.
    ''' Errors from InsertUnsavedNode are swallowed here, so a failed save leaves the node green.
    ''' </summary>
    Protected Sub lnkSaveNode_Click(sender As Object, e As EventArgs) Handles lnkSaveNode.Click
        Try
            If tvDocuments.SelectedNode IsNot Nothing Then
                If tvDocuments.SelectedNode.Text <> "Project Documents" Then
                    If CheckNodeIsSaved(tvDocuments.SelectedNode, "", Nothing) = False Then
                        '*** Insert Node and Document Information ****
                        InsertUnsavedNode()
                        Dim tn As TreeNode = tvDocuments.SelectedNode
                        ' tn is the same node object as SelectedNode, so the second Replace works
                        ' on text already stripped by the first.
                        tn.Text = tvDocuments.SelectedNode.Text.Replace("<FONT COLOR='green'>", "")
                        tn.Text = tvDocuments.SelectedNode.Text.Replace("</FONT>", "")

                        '*** Refresh Documents Grid  ****
                        fp_LoadSelectedDocuments()
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
    Protected Sub lnkViewAll_Click(sender As Object, e As EventArgs) Handles lnkViewAll.Click
        ' With chkShowAll checked, a later ff_HandleFilters call also takes its show-all branch
        ' and returns early.
        chkShowAll.Checked = True
        fp_FillGrid("")
    End Sub
    Protected Sub chkUseFilter_CheckedChanged(sender As Object, e As EventArgs) Handles chkUseFilter.CheckedChanged
        Try
            ' Show-all is cleared first because ff_HandleFilters returns early while it is checked
            ' and would skip the filter logic.
            chkShowAll.Checked = False
            ff_HandleFilters()
            Session("Doc_chkUseFilter") = chkUseFilter.Checked
        Catch ex As Exception
        End Try
    End Sub
    Protected Sub ddlTypeFilter_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddlTypeFilter.SelectedIndexChanged
        ' The selection is remembered in session even when filtering is off, but the search is
        ' rerun only while filters are in use.
        Session("Doc_ddlTypeFilter") = ddlTypeFilter.SelectedValue
        If chkUseFilter.Checked = True Then
            cmdFind_Click(Nothing, Nothing)
        End If
    End Sub
    ''' <summary>
    ''' Show-all fills the whole grid. With filters off, the tree is rebuilt from the root level and
    ''' the grid gets its schema only. With filters on, the tree and schema are reset, the full
    ''' table is fetched and a RowFilter narrows it before binding. The filter string is kept in
    ''' Session DocFilter, or cleared there when empty.
    ''' </summary>
    Private Sub ff_HandleFilters()
        Try
            If chkShowAll.Checked = True Then
                fp_FillGrid("")
                Exit Sub
            End If
            If chkUseFilter.Checked = False Then
                tvDocuments.Nodes.Clear()
                fp_PopulateRootLevel()
                If chkShowAll.Checked = True Then
                    fp_FillGrid("")
                Else
                    fp_FillGridSchemaOnly()
                End If

                Exit Sub
            End If
            tvDocuments.Nodes.Clear()
            fp_PopulateRootLevel()
            fp_FillGridSchemaOnly()

            Dim dt As New DataTable
            dt = fp_FillGrid("ff_HandleFilters")

            Dim dv As New DataView(dt)

            ' A Nothing table ends the run, leaving the tree and the schema-only grid from the
            ' reset above.
            If dt Is Nothing Then Exit Sub

            Dim sFilter As String
            If txtTitle.Text.Trim <> String.Empty Then
                ' Title and description terms are prefix matches because of the trailing %. Quotes
                ' are doubled for the RowFilter literal. With title "Plan", contains "roof",
                ' operator "OR" and type "PDF", the filter is "(Title LIKE 'Plan%' OR Description
                ' LIKE 'roof%') AND  clc_file_type LIKE 'PDF%'".
                sFilter = "Title LIKE '" & txtTitle.Text.Trim.Replace("'", "''") & "%'"
                If txtContains.Text.Trim <> String.Empty Then
                    sFilter = sFilter & " " & ddlOperator.Text
                End If
            End If
            ' Without a title term, sFilter starts as Nothing and the concatenation gives a
            ' leading space, which the RowFilter parser ignores.
            If txtContains.Text.Trim <> String.Empty Then
                sFilter = sFilter & " Description LIKE '" & txtContains.Text.Trim.Replace("'", "''") & "%'"
            End If
            ' VB compares a Nothing string as equal to an empty one, so with no title or
            ' description term no parentheses are added.
            If sFilter <> "" Then
                If ddlTypeFilter.Text <> String.Empty Then
                    sFilter = "(" & sFilter & ") AND "
                End If
            End If
            ' The test reads the selected value through Text, but the filter uses the item's
            ' display text. With only type PDF chosen, the filter is clc_file_type LIKE 'PDF%'
            ' with a leading space.
            If ddlTypeFilter.Text <> String.Empty Then
                sFilter = sFilter & " clc_file_type LIKE '" & ddlTypeFilter.SelectedItem.Text.Replace("'", "''") & "%'"
            End If
            If sFilter <> "" Then
                dv.RowFilter = sFilter
                Session("DocFilter") = sFilter
            Else
                Session("DocFilter") = Nothing
            End If

            ' With no terms at all, the tree keeps only its root node and the grid shows its
            ' schema.
            If sFilter = Nothing Then
                tvDocuments.Nodes(0).ChildNodes.Clear()
                fp_FillGridSchemaOnly()
                Exit Sub
            End If
            If IsNothing(dt) Or dt.Rows.Count = 0 Then
                grid.AllowPaging = False
            Else
                ' Page size and paging are driven by the row count of the unfiltered table, not of
                ' the view.
                grid.PageSize = Integer.Parse(ddrowsel.SelectedValue)
                grid.AllowPaging = True
                fp_handleGridPaging(dt.Rows.Count)
            End If
            ' The view must be bound before ff_getTreeNodes, which reads grid.DataSource as a
            ' DataView. The filtered rows are also copied to ViewState under
            ' gridFilteredDatasource.
            grid.DataSource = dv
            grid.DataBind()
            Me.ViewState("gridFilteredDatasource") = dv.ToTable
            ff_getTreeNodes()

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds the root's children from the folders of the rows now bound to the grid. For each
    ''' row, the containing folder is built as a node and passed to fp_findParentNodes, which
    ''' attaches it and its ancestors below the project folder.
    ''' </summary>
    Private Sub ff_getTreeNodes()
        Try
            Dim lstFileUncPaths As New List(Of String)
            Dim tnBase As TreeNode
            Dim maxCount As Integer
            Dim selDirectoryPath As String
            tnBase = New TreeNode("Project Documents")
            Dim lstTreeNodes As New List(Of TreeNode)

            For Each dr_ As DataRow In DirectCast(grid.DataSource, DataView).ToTable.Rows()
                lstFileUncPaths.Add(dr_("file_unc_path").ToString.Replace("/", "\"))
            Next
            maxCount = tvDocuments.Nodes(0).ChildNodes().Count - 1

            If lstFileUncPaths.Count < 1 Then
                tvDocuments.Nodes(0).ChildNodes.Clear()
                Exit Sub
            End If
            tvDocuments.Nodes(0).ChildNodes.Clear()

            For i As Integer = 0 To lstFileUncPaths.Count - 1
                If lstFileUncPaths.Item(i).ToString = "" Then Continue For
                Dim dirinfo As New DirectoryInfo(lstFileUncPaths.Item(i))
                Dim dirPath = dirinfo.Parent.FullName

                ' Example: \\srv\jobs\1234\Plans\a.pdf gives \\srv\jobs\1234\Plans. A path without
                ' a backslash makes Remove throw, and the empty Catch ends the whole rebuild.
                selDirectoryPath = lstFileUncPaths.Item(i).Remove(lstFileUncPaths.Item(i).LastIndexOf("\"))
                Dim di As New DirectoryInfo(selDirectoryPath)
                If di.Exists = True Then
                    Dim tnode As New TreeNode(di.Name)
                    tnode.Text = di.Name
                    tnode.Value = "folder^^" & di.FullName & "^" & di.Name & "^" & di.CreationTime & "^0"
                    Call fp_findParentNodes(tnode, di.FullName)
                    ' Only while the root still has no children is the folder node added directly,
                    ' and treeNodeAdded is then set to just that path.
                    If tvDocuments.Nodes(0).ChildNodes.Count = 0 Then
                        tvDocuments.Nodes(0).ChildNodes.Add(tnode)
                        treeNodeAdded = di.FullName
                    End If
                End If
            Next
            ' An EMail type filter also adds a selected Emails node after the folders.
            If ddlTypeFilter.SelectedItem.Text = "EMail" Then
                Dim tnEmail As New TreeNode("Emails")
                tvDocuments.Nodes(0).ChildNodes.Add(tnEmail)
                tnEmail.Selected = True
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Places the folder uncPath under the root node, but only when the path contains the session
    ''' project number and exists. It walks the backslash segments to the one holding that number
    ''' and takes the next segment as the top folder. It adds that folder as a root child, then
    ''' follows its subfolders down toward uncPath.
    ''' </summary>
    Private Sub fp_findParentNodes(ByVal tnode As TreeNode, ByVal uncPath As String)
        Try
            Dim dp = uncPath
            If uncPath.Contains(Session("pnum")) Then
                Dim dirinfo As New DirectoryInfo(uncPath)

                If Directory.Exists(uncPath) Then
                    Dim tn As New TreeNode(dirinfo.FullName)
                    ' In colour-scheme mode, a folder that CheckNodeIsSaved reports unsaved gets
                    ' green font markup, which lnkSaveNode_Click and InsertUnsavedNode later
                    ' strip.
                    If ViewState("ShowDocColorScheme") = True Then
                        If CheckNodeIsSaved(tn, dirinfo.FullName, dtDocumentIds) = False Then
                            tn.Text = "<FONT COLOR='green'>" & dirinfo.Name & "</FONT>"
                        Else
                            tn.Text = dirinfo.Name
                        End If
                    Else
                        tn.Text = dirinfo.Name
                    End If
                    ' For \\srv\jobs\1234 Smith\Plans\Arch with project number 1234, empty
                    ' segments are skipped, the project segment is 1234 Smith and cid is Plans.
                    ' Since tnode.Text is Arch, rootPath becomes srv\jobs\1234 Smith\Plans and
                    ' then \\srv\jobs\1234 Smith\Plans.
                    Dim rootfolders = uncPath.Split("\")
                    Dim rootPath As String = ""
                    For i As Integer = 0 To rootfolders.Length - 1
                        If rootfolders(i).ToString = "" Then Continue For
                        rootPath = rootPath & rootfolders(i).ToString() & "\"
                        If rootfolders(i).ToString.Contains(Session("pnum")) Then
                            ' If the project segment is the last one, this index is out of range
                            ' and the empty Catch ends processing of this path.
                            Dim cid = rootfolders(i + 1).ToString()
                            ' A cid equal to the folder's own name means uncPath sits directly
                            ' below the project folder, so tn itself becomes a top node.
                            If cid = tnode.Text Then
                                tn.Value = "folder^^" & dirinfo.FullName & "^" & dirinfo.Name & "^" & dirinfo.CreationTime & "^0"
                                ' The exact, case-sensitive match against the pipe-joined paths
                                ' keeps a folder from being added twice across rows.
                                If Array.IndexOf(treeNodeAdded.Split("|"c), dirinfo.FullName) < 0 Then
                                    tvDocuments.Nodes(0).ChildNodes.Add(tn)
                                    treeNodeAdded = treeNodeAdded & "|" & dirinfo.FullName
                                End If
                                Continue For
                            End If
                            rootPath = rootPath & cid
                            ' Empty segments were skipped while joining, so the UNC prefix has to
                            ' be restored.
                            If uncPath.StartsWith("\\") = True Then
                                If rootPath.StartsWith("\\") = False Then
                                    rootPath = "\\" & rootPath
                                End If
                            End If
                            Dim dirinfo2 As New DirectoryInfo(rootPath)

                            If dirinfo2.Exists Then
                                Dim tn1 As New TreeNode()
                                If ViewState("ShowDocColorScheme") = True Then
                                    If CheckNodeIsSaved(tn1, dirinfo2.FullName, dtDocumentIds) = False Then
                                        tn1.Text = "<FONT COLOR='green'>" & dirinfo2.Name & "</FONT>"
                                    Else
                                        tn1.Text = dirinfo2.Name
                                    End If
                                Else
                                    tn1.Text = dirinfo2.Name
                                End If
                                tn1.Value = "folder^^" & dirinfo2.FullName & "^" & dirinfo2.Name & "^" & dirinfo2.CreationTime & "^0"
                                If Array.IndexOf(treeNodeAdded.Split("|"c), dirinfo2.FullName) < 0 Then
                                    tvDocuments.Nodes(0).ChildNodes.Add(tn1)
                                    treeNodeAdded = treeNodeAdded & "|" & dirinfo2.FullName
                                End If
                                For Each di2 As DirectoryInfo In dirinfo2.GetDirectories()
                                    ' Only a subfolder that is the folder path itself or one of its
                                    ' ancestors is followed.
                                    If uncPath.Equals(di2.FullName, StringComparison.OrdinalIgnoreCase) OrElse uncPath.StartsWith(di2.FullName & Path.DirectorySeparatorChar, StringComparison.OrdinalIgnoreCase) Then

                                        Dim tn2 As New TreeNode(di2.FullName)
                                        If ViewState("ShowDocColorScheme") = True Then
                                            If CheckNodeIsSaved(tn2, di2.FullName, dtDocumentIds) = False Then
                                                tn2.Text = "<FONT COLOR='green'>" & di2.Name & "</FONT>"
                                            Else
                                                tn2.Text = di2.Name
                                            End If
                                        Else
                                            tn2.Text = di2.Name
                                        End If
                                        tn2.Value = "folder^^" & di2.FullName & "^" & di2.Name & "^" & di2.CreationTime & "^0"
                                        If Array.IndexOf(treeNodeAdded.Split("|"c), di2.FullName) < 0 Then
                                            ' With title or description text, tn2 goes under the
                                            ' tn1 made in this call, which is in the tree only if
                                            ' it was newly added above. Otherwise tn2 goes under
                                            ' the root child whose value equals tn1's, so folders
                                            ' from earlier rows share one top node.
                                            If txtTitle.Text.Trim <> "" Or txtContains.Text.Trim <> "" Then
                                                tn1.ChildNodes.Add(tn2)
                                                treeNodeAdded = treeNodeAdded & "|" & di2.FullName
                                                Call fpChildNodes(uncPath, di2.FullName, tn2)
                                            Else
                                                For Each tnParent As TreeNode In tvDocuments.Nodes(0).ChildNodes
                                                    If tnParent.Value = tn1.Value Then
                                                        tnParent.ChildNodes.Add(tn2)
                                                        treeNodeAdded = treeNodeAdded & "|" & di2.FullName
                                                        Call fpChildNodes(uncPath, di2.FullName, tn2)
                                                    End If
                                                Next
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub
    Private Sub fpChildNodes(ByVal uncPath As String, ByVal pNodePath As String, ByVal pNode As TreeNode)
        Try
            Dim dirinfo As New DirectoryInfo(pNodePath)
            ' The walk is depth first and follows only a subfolder that is uncPath itself or one
            ' of its ancestors. It recurses into tn3 even when tn3 was not attached.
            For Each di2 As DirectoryInfo In dirinfo.GetDirectories()
                ' The separator in the prefix test keeps a folder named Plan from matching a path
                ' through Plans. The dedupe check below is case-sensitive, while this test ignores
                ' case.
                If uncPath.Equals(di2.FullName, StringComparison.OrdinalIgnoreCase) OrElse uncPath.StartsWith(di2.FullName & Path.DirectorySeparatorChar, StringComparison.OrdinalIgnoreCase) Then
                    Dim tn3 As New TreeNode(di2.FullName)

                    If ViewState("ShowDocColorScheme") = True Then
                        If CheckNodeIsSaved(tn3, di2.FullName, dtDocumentIds) = False Then
                            tn3.Text = "<FONT COLOR='green'>" & di2.Name & "</FONT>"
                        Else
                            tn3.Text = di2.Name
                        End If
                    Else
                        tn3.Text = di2.Name
                    End If
                    tn3.Value = "folder^^" & di2.FullName & "^" & di2.Name & "^" & di2.CreationTime & "^0"
                    If Array.IndexOf(treeNodeAdded.Split("|"c), di2.FullName) < 0 Then
                        treeNodeAdded = treeNodeAdded & "|" & di2.FullName
                        pNode.ChildNodes.Add(tn3)
                    End If
                    fpChildNodes(uncPath, di2.FullName, tn3)
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Removes the root's children whose path field is not in sKeepNodes. The For bound is read
    ''' once, so after a removal the index steps back and the loop exits when it passes the
    ''' shrinking count. With children A, B, C and only B kept: A goes at j 0, B is revisited at j 0
    ''' and kept, C goes at j 1, then j 1 exceeds the new maximum 0.
    ''' </summary>
    Private Sub fp_RemoveRestNodes(ByVal pNode As TreeNode, ByVal sKeepNodes As List(Of String))
        Try
            Dim iMaxCount As String = tvDocuments.Nodes(0).ChildNodes().Count - 1
            For j As Integer = 0 To iMaxCount
                If j > iMaxCount Then Exit Sub
                If sKeepNodes.Contains(tvDocuments.Nodes(0).ChildNodes(j).Value.Split("^")(2)) = False Then
                    tvDocuments.Nodes(0).ChildNodes.Remove(tvDocuments.Nodes(0).ChildNodes(j))
                    iMaxCount = iMaxCount - 1
                    j = j - 1
                End If
            Next
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' ddlTypeFilter_SelectedIndexChanged calls this with Nothing arguments, which it ignores.
    ''' </summary>
    Private Sub cmdFind_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdFind.Click
        ff_HandleFilters()
    End Sub
End Class
