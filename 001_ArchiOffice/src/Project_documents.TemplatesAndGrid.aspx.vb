' Builds and maintains the template tree and the document grid for the session's project. Template
' folders on disk are matched to rows of a template table and added level by level, with a hidden
' field carrying the current template id down the recursion. Deleting a tree node removes its
' folder if that folder lies inside the project's storage path and is not a link, removes the
' template entries for the node and its descendants, and then rebuilds the tree. The grid is
' filled from a project-scoped query ordered by the ViewState OrderBy value that the sort handler
' writes. Which view gets bound depends on the Show All and filter checkboxes and on the selected
' tree node.
Imports System.IO
Imports Microsoft.VisualBasic
Imports System.Runtime.InteropServices
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI.WebControls

Partial Public Class Project_Documents
    Inherits System.Web.UI.Page

#Region "Document Repository"
    ''' <summary>
    ''' Walks only the direct subfolders of prefDocpath. A missing folder ends the call quietly, and
    ''' any exception inside is swallowed, so a failure part way leaves the entries already added in
    ''' place.
    ''' </summary>
    Private Sub fp_CreatechildLevelTemplates(ByVal prefDocpath As String, ByVal dtTemp As DataTable, ByVal parentId As String)
        Try
            Dim di As New DirectoryInfo(prefDocpath)
            If di.Exists = False Then
                Exit Sub
            End If
            Dim directories() As DirectoryInfo = di.GetDirectories()
            Dim d As DirectoryInfo
            For Each d In directories
                ' A folder with no matching row is skipped, and the loop goes on with the
                ' remaining subfolders.
                Dim drMatches As DataRow() = dtTemp.Select("file_unc_path = '" & d.FullName.Replace("'", "''") & "'")
                If drMatches.Length = 0 Then Continue For
                Dim drtemp As DataRow = drMatches(0)
                ' The target path joins the parent's document path, resolved by getdocFileUNCPath
                ' for the session project, with the folder's own name.
                Dim subDocpath As String = Document.getdocFileUNCPath(parentId, False, Session("pid").ToString()) + "\" + d.Name
                Dim prefId As String = ff_AddTemplatesDocs(subDocpath, drtemp, "")
                ' Only a non-empty id from ff_AddTemplatesDocs leads on to the child rows of that
                ' entry.
                If prefId <> "" Then
                    fp_AddChildNodes(dtTemp, prefId)

                End If
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Child rows are selected by the template id held in hdn_PrefDocId, not by pParentId, which
    ''' only builds the path and is passed as the parent to ff_AddTemplatesDocs. The rows are
    ''' fetched once before the loop, so changing the hidden field inside the loop affects only the
    ''' recursive calls.
    ''' </summary>
    Private Sub fp_AddChildNodes(ByVal dtTemp As DataTable, ByVal pParentId As String)
        Dim drowtemp As DataRow() = dtTemp.Select("parent_id = '" & hdn_PrefDocId.Value & "' ")
        For Each d As DataRow In drowtemp
            Dim parpid As String = getparent(d("parent_id").ToString())
            ' getparent returns "id^name", and the row is added only when the name part after the
            ' caret is not empty; for "12^Plans" element 1 is "Plans".
            If parpid.Split("^"c)(1) <> "" Then
                Dim documentPath As String
                ' A row with no file_name is placed under its file_title instead, the same
                ' preference getparent applies.
                If d("file_name").ToString() = "" Then
                    documentPath = Document.getdocFileUNCPath(pParentId, False, Session("pid")) & "\" & d("file_title")
                Else
                    documentPath = Document.getdocFileUNCPath(pParentId, False, Session("pid")) & "\" & d("file_name")
                End If
                Dim prefId As String = ff_AddTemplatesDocs(documentPath, d, pParentId)
                ' Storing this row's template id before recursing makes the next level select the
                ' rows whose parent_id is this row.
                hdn_PrefDocId.Value = d("pref_document_template_id").ToString()
                If prefId <> "" Then
                    fp_AddChildNodes(dtTemp, prefId)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns the row's id and display name joined by a caret, using file_name when it is set and
    ''' file_title otherwise; id 7 with an empty file_name and the title "Drawings" gives
    ''' "7^Drawings". With no matching row, Rows(0) throws, the exception is swallowed and the
    ''' function returns Nothing.
    ''' </summary>
    Private Function getparent(ByVal prefdocid As String) As String
        Try
            Dim strTemp As String
            Dim dtTemp As New DataTable
            Dim Query As String
            Query = "SELECT pref_document_template_id, file_title, file_name FROM pref_document_template WHERE  pref_document_template_id='" & Replace(prefdocid, "'", "''") & "';"
            dtTemp = gf_GetDataTable2(CType(HttpContext.Current.Session.Item("cnGlobal"), SqlConnection), Query)
            If dtTemp.Rows(0)("file_name").ToString() = String.Empty Then
                strTemp = dtTemp.Rows(0)("pref_document_template_id").ToString() & "^" & dtTemp.Rows(0)("file_title").ToString()
            Else
                strTemp = dtTemp.Rows(0)("pref_document_template_id").ToString() & "^" & dtTemp.Rows(0)("file_name").ToString()
            End If
            If dtTemp.Rows.Count > 0 Then
                Return strTemp

            Else
                Return Nothing
            End If
        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    '''   ''' <para>Change: Bugzilla 606 - code added to delete teh file and sub folders.<para/>
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub delete_DocTemplate()
        Dim DocId As String
        Dim lsStoragePath As String
        Dim removeNode As TreeNode

        Try
            ' Nothing is done without a selection, or when the selection is the root node whose
            ' value is "Project Documents".
            If tvDocuments.SelectedNode Is Nothing Then
                Exit Sub
            End If
            If tvDocuments.Nodes(0).Selected = True And tvDocuments.SelectedNode.Value = "Project Documents" Then
                Exit Sub
            End If
            Dim objDoc As New Document()
            ' Node values are caret-separated, with the folder path in element 2; forward slashes
            ' become backslashes so the path can be checked on disk.
            DocId = tvDocuments.SelectedNode.Value.Split("^"c)(2).Replace("/", "\")
            lsStoragePath = Document.get_DocumentPath(Session("pid"), 0) & tvDocuments.SelectedNode.Text
            ' Every delete step, including the template entries and the tree rebuild, runs only
            ' while that folder still exists on disk.
            If System.IO.Directory.Exists(DocId) Then
                'code fix to check if doc is link doc then don't delete linked docs file from its parent folder
                If fp_checkIsLinkDoc(DocId) = False AndAlso fp_IsInsideFolder(Document.get_DocumentPath(Session("pid"), 0), DocId) Then
                    ' The folder and its contents are removed only when fp_IsInsideFolder finds it
                    ' strictly below the project's document path.
                    System.IO.Directory.Delete(DocId, True)
                End If
                ' Quotes are doubled only after the disk checks, so just the value handed to
                ' Delete_document_Template carries the escaping.
                DocId = DocId.Replace("'", "''")
                objDoc.Delete_document_Template(DocId)
                Dim selectedNode As TreeNode
                selectedNode = tvDocuments.SelectedNode
                ' Each child is selected before its entry is removed so that fp_FindChildren,
                ' which reads SelectedNode, walks that child's own descendants.
                If tvDocuments.SelectedNode.ChildNodes.Count > 0 Then
                    For Each nodeChildItem As TreeNode In tvDocuments.SelectedNode.ChildNodes
                        nodeChildItem.Selected = True
                        fp_DeleteDocTemplateNode(nodeChildItem.Value.Split("^"c)(2).Replace("/", "\"))
                        fp_FindChildren()

                    Next
                End If
                ' The original node is selected again because the loop moved the selection to its
                ' children. It is then detached from the root collection or from its parent,
                ' according to its depth.
                selectedNode.Selected = True
                removeNode = tvDocuments.SelectedNode
                If removeNode.Depth = 0 Then
                    tvDocuments.Nodes.Remove(removeNode)
                Else
                    removeNode.Parent.ChildNodes.Remove(removeNode)
                End If
                ' The whole tree is then cleared and rebuilt from the root level and the
                ' templates, with the first node selected.
                tvDocuments.Nodes.Clear()

                fp_PopulateRootLevel()
                fp_getDocumentTemplates()
                If tvDocuments.Nodes.Count > 0 Then
                    tvDocuments.Nodes(0).Selected = True
                End If
                fp_checkTreehasNode()

            End If
            fp_checkTreehasNode()
        Catch ex As Exception
            ' Errors are rethrown to the caller, unlike the helpers here that swallow them.
            Throw
        End Try
    End Sub
    Friend Shared Function fp_IsInsideFolder(ByVal baseFolder As String, ByVal targetPath As String) As Boolean
        ' An empty target is never inside. An empty base falls back to ".", which GetFullPath
        ' resolves against the process's current directory.
        If String.IsNullOrEmpty(targetPath) Then Return False
        If String.IsNullOrEmpty(baseFolder) Then baseFolder = "."
        Dim root As String = Path.GetFullPath(baseFolder).TrimEnd("\"c, "/"c) & Path.DirectorySeparatorChar
        Dim target As String = Path.GetFullPath(targetPath).TrimEnd("\"c, "/"c) & Path.DirectorySeparatorChar
        ' Both paths are normalised and given one trailing separator so that a sibling with a
        ' shared prefix is not counted as inside. With root "D:\Store\P1\", the target
        ' "D:\Store\P1\Plans" gives true and "D:\Store\P1x" gives false. The length test also
        ' makes the base folder itself return false.
        Return target.Length > root.Length AndAlso target.StartsWith(root, StringComparison.OrdinalIgnoreCase)
    End Function
    ''' <summary>
    ''' Reads is_link for the document stored at docPath. An empty scalar counts as 0 and a value of
    ''' 1 means a link. Any failure, such as a non-numeric value, returns False, so the caller
    ''' treats the folder as not a link.
    ''' </summary>
    Private Function fp_checkIsLinkDoc(ByVal docPath As String) As Boolean
        Try
            Dim lsQuery As String = "SELECT is_link " & _
                " FROM document " & _
                " WHERE file_unc_path = '" & docPath.Replace("'", "''") & "';"
            lsQuery = gf_ExecuteQueryScalar(lsQuery, CType(HttpContext.Current.Session.Item("cnGlobal"), SqlConnection))
            If lsQuery = "" Then lsQuery = "0"
            If CInt(lsQuery) = 1 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Walks the selected node's descendants depth-first: each child is selected and its entry
    ''' removed, and the recursive call then reads that new selection. The loop variable is Object,
    ''' so Selected and Value are resolved at run time.
    ''' </summary>
    Private Sub fp_FindChildren()
        Dim nodeChildItem As Object
        For Each nodeChildItem In tvDocuments.SelectedNode.ChildNodes
            nodeChildItem.Selected = True
            fp_DeleteDocTemplateNode(nodeChildItem.Value.Split("^")(2).Replace("/", "\"))
            fp_FindChildren()

        Next
    End Sub

    ''' <summary>
    ''' Creates a Document for each call and passes the path through unchanged.
    ''' </summary>
    Private Sub fp_DeleteDocTemplateNode(ByVal pdocId As String)
        Dim objDoc As New Document
        objDoc.Delete_document_Template(pdocId)
    End Sub


    ''' <summary>
    ''' Caches the client's Windows and Mac storage paths in ViewState with slashes turned to
    ''' backslashes. Both are set to empty strings when the session's client has no preferences row.
    ''' </summary>
    Private Sub fp_getDefaultPath()
        Dim dtTemp As DataTable
        Dim lsQuery As String = "SELECT doc_storage_path_win, doc_storage_path_mac, " & _
            "doc_link_path_win, doc_link_path_mac " & _
            "FROM [preferences] " & _
            "WHERE ol_client_id = '" & Replace(CStr(Session("gs_ol_client")), "'", "''") & "';"

        dtTemp = gf_GetDataTable2(CType(HttpContext.Current.Session.Item("cnGlobal"), SqlConnection), lsQuery)
        If Not dtTemp Is Nothing AndAlso dtTemp.Rows.Count > 0 Then
            ViewState("StoragePathMac") = dtTemp.Rows(0)("doc_storage_path_mac").ToString.Replace("/", "\")
            ViewState("StoragePathWin") = dtTemp.Rows(0)("doc_storage_path_win").ToString.Replace("/", "\")
        Else
            ViewState("StoragePathMac") = ""
            ViewState("StoragePathWin") = ""
        End If
    End Sub

    ''' <summary>
    '''  fp_FillGridSchemaOnly ' call this to load the grid schema only
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub fp_FillGridSchemaOnly()
        Dim lsQuery As String
        Dim dtTemp As DataTable
        Dim iProjectID As String = Session("pid").ToString

        ' The always-false condition returns no rows but still returns the column set of document,
        ' so the grid binds its schema with no data.
        lsQuery = "SELECT * FROM document WHERE 1=2;"

        dtTemp = New DataTable
        dtTemp = gf_GetDataTable2(CType(HttpContext.Current.Session.Item("cnGlobal"), SqlConnection), lsQuery)

        'Bind to grid
        grid.CurrentPageIndex = 0
        grid.AllowPaging = False

        grid.DataSource = dtTemp
        grid.DataBind()
    End Sub

    ''' <summary>
    ''' Loads the session project's active, non-folder documents, matches them against the tree,
    ''' binds the view that the checkboxes and tree selection call for, and returns the table.
    ''' Passing "ff_HandleFilters" as lsCallFom stops the filtered root view from handing control
    ''' back to chkShowAll_CheckedChanged.
    ''' </summary>
    Private Function fp_FillGrid(Optional ByVal lsCallFom As String = "") As DataTable
        Try
            Dim lsQuery As String
            Dim dtTemp As DataTable
            grid.PageSize = Integer.Parse(ddrowsel.SelectedValue)
            grid.AllowPaging = True
            Dim iProjectID As String = Session("pid").ToString

            lsQuery = "SELECT  d.document_id ,isNull(d.clc_file_type_icon,'../AO_Images/Close.gif')as clc_file_type_icon , " & _
             "d.title as 'Title', d.description as 'Description',file_unc_path,"

            ' The date shown is the email's sent time when a joined Email row has one, and the
            ' document date otherwise.
            lsQuery = lsQuery & "d.clc_file_type ," & _
                "CASE WHEN E.email_sent_on IS NULL " & _
                "THEN d.document_date " & _
                "ELSE  E.email_sent_on " & _
                "END as 'document_date', d.created_by_id," & _
                "ut.clc_user_name, UT.initials "

            lsQuery = lsQuery & "FROM document d " & _
                "INNER JOIN document_project b  " & _
                "ON d.document_id = b.document_id " & _
                "LEFT JOIN user_table ut" & _
                " ON d.created_by_id= ut.user_id " & _
                "LEFT JOIN Email E " & _
                "ON d.document_id=E.document_id "

            lsQuery = lsQuery & "WHERE b.project_id = '" & iProjectID.Replace("'", "''") & "' "

            lsQuery = lsQuery & "and d.document_status = 'active' " & _
                "and (d.is_folder is null OR  d.is_folder='')AND isnull(d.clc_file_type,'')<>'Folder' "

            'only show private documents for owner
            If Session("DocSec")(4) = "0" Then  'docSec(4) = who can see
                lsQuery = lsQuery + "and d.created_by_id='" + Replace(CStr(Session("gs_user_id")), "'", "''") + "'"
            End If

            'apply sort order
            If ViewState("OrderBy") <> "" Then
                ' OrderBy is written by fp_Sort as a sort expression plus ASC or DESC; without it,
                ' rows come back in parent_id order.
                lsQuery = lsQuery + " ORDER BY  " + ViewState("OrderBy") + ""
            Else
                lsQuery = lsQuery + " ORDER BY d.parent_id asc "
            End If

            dtTemp = New DataTable
            dtTemp = gf_GetDataTable2(CType(HttpContext.Current.Session.Item("cnGlobal"), SqlConnection), lsQuery)
            ' Every tree node below the root is matched against the loaded rows before any binding
            ' happens.
            fp_GetTreeviewsNodesUNCPath(dtTemp)
            Dim iRowCount As Single
            'Bind to grid
            If chkShowAll.Checked = True Then
                ' With Show All on, paging is enabled only when rows exist, and
                ' fp_handleGridPaging receives the row count.
                If IsNothing(dtTemp) OrElse dtTemp.Rows.Count = 0 Then
                    grid.AllowPaging = False
                Else
                    grid.AllowPaging = True
                    grid.PageSize = ddrowsel.SelectedValue
                    fp_handleGridPaging(dtTemp.Rows.Count)
                End If
                grid.DataSource = dtTemp
                grid.DataBind()

            Else
                ' Without Show All, the first node is selected if nothing is, so that one branch
                ' binds. The root binds the full table, or passes control to
                ' chkShowAll_CheckedChanged when the filter is on; any other node is bound by
                ' tvDocuments_SelectedNodeChanged.
                If tvDocuments.SelectedNode Is Nothing And tvDocuments.Nodes.Count > 0 Then
                    tvDocuments.Nodes(0).Selected = True
                End If
                If Not tvDocuments.SelectedNode Is Nothing Then
                    If tvDocuments.Nodes(0).Selected = True Then
                        If chkUseFilter.Checked = True Then
                            If Not lsCallFom = "ff_HandleFilters" Then
                                chkShowAll_CheckedChanged(Nothing, Nothing)
                            End If
                        Else
                            grid.DataSource = dtTemp
                            grid.DataBind()
                        End If
                    Else
                        tvDocuments_SelectedNodeChanged(Nothing, Nothing)
                    End If
                End If

            End If
            ' The total shown is the loaded row count when a data source was set on the grid, and
            ' 0 otherwise.
            If grid.DataSource IsNot Nothing Then
                iRowCount = dtTemp.Rows.Count
            End If
            fp_setGridtotalRecords(iRowCount)
            Return dtTemp
        Catch ex As Exception
            ' A failure on a later page steps back one page and rebinds, which recovers when the
            ' current page index no longer exists, and the function then returns Nothing. On the
            ' first page the error is rethrown.
            If grid.CurrentPageIndex > 0 Then
                grid.CurrentPageIndex = grid.CurrentPageIndex - 1
                grid.DataBind()
            Else
                Throw
            End If
        End Try

    End Function
    ''' <summary>
    ''' Passes each root child's path, element 2 of its caret-separated value, to
    ''' Match_SPhysicalFiles, then does the same for all deeper nodes in pre-order.
    ''' </summary>
    Private Sub fp_GetTreeviewsNodesUNCPath(ByVal dtTemp As DataTable)
        Dim nodeChildItem As TreeNode
        If tvDocuments.Nodes.Count = 0 Then Exit Sub
        For Each nodeChildItem In tvDocuments.Nodes(0).ChildNodes
            Match_SPhysicalFiles(nodeChildItem, nodeChildItem.Value.Split("^"c)(2).ToString().Replace("/", "\"), dtTemp, False)
            fp_GetTreeviesSubNodesUNCPath(dtTemp, nodeChildItem)
        Next
    End Sub

    ''' <summary>
    ''' Recursive step of the same walk; a node with no children ends the recursion.
    ''' </summary>
    Private Sub fp_GetTreeviesSubNodesUNCPath(ByVal dtTemp As DataTable, ByVal tn As TreeNode)
        Dim nodeChildItem As TreeNode
        For Each nodeChildItem In tn.ChildNodes
            Match_SPhysicalFiles(nodeChildItem, nodeChildItem.Value.Split("^"c)(2).ToString().Replace("/", "\"), dtTemp, False)
            fp_GetTreeviesSubNodesUNCPath(dtTemp, nodeChildItem)
        Next
    End Sub

    ''' <summary>
    ''' First toggles the order in ViewState: the same field as last time flips between ASC and
    ''' DESC, and a new field starts at DESC. Any error in sorting or rebinding is swallowed.
    ''' </summary>
    Private Sub fp_Sort(ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs)
        Try
            Dim lsNewSortedColData As String
            If ViewState("fs_LastSortField") = e.SortExpression.ToString Then
                If ViewState("fs_LastSortOrder") = "ASC" Then
                    ViewState("OrderBy") = e.SortExpression.ToString & " DESC"
                    ViewState("fs_LastSortOrder") = "DESC"
                Else
                    ViewState("OrderBy") = e.SortExpression.ToString & " ASC"
                    ViewState("fs_LastSortOrder") = "ASC"
                End If
            Else
                ViewState("OrderBy") = e.SortExpression.ToString & " DESC"
                ViewState("fs_LastSortField") = e.SortExpression.ToString
                ViewState("fs_LastSortOrder") = "DESC"
            End If

            ' set images and save sort info

            ' perform sort and rebind
            Dim i As Integer
            ' The header loop then sets OrderBy again from the clicked column's header class, so
            ' that class decides the direction: NoSort or ASC gives DESC, and DESC gives ASC.
            ' Column 0 is skipped, columns without a sort expression are left alone, and all
            ' others are reset to NoSort. A column with the sort expression "Title" whose header
            ' shows ASC ends with "Title DESC".
            For i = 1 To grid.Columns.Count - 1
                If grid.Columns(i).SortExpression = "" Then
                ElseIf e.SortExpression = grid.Columns(i).SortExpression Then
                    If grid.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort" Then
                        grid.Columns(i).HeaderStyle.CssClass = "gridHeaderSortDESC"
                        lsNewSortedColData = CStr(i) & "|" & "gridHeaderSortDESC"
                        ViewState("OrderBy") = e.SortExpression.ToString & " DESC"
                    ElseIf grid.Columns(i).HeaderStyle.CssClass = "gridHeaderSortASC" Then
                        grid.Columns(i).HeaderStyle.CssClass = "gridHeaderSortDESC"
                        lsNewSortedColData = CStr(i) & "|" & "gridHeaderSortDESC"
                        ViewState("OrderBy") = e.SortExpression.ToString & " DESC"
                    ElseIf grid.Columns(i).HeaderStyle.CssClass = "gridHeaderSortDESC" Then
                        grid.Columns(i).HeaderStyle.CssClass = "gridHeaderSortASC"
                        lsNewSortedColData = CStr(i) & "|" & "gridHeaderSortASC"
                        ViewState("OrderBy") = e.SortExpression.ToString & " ASC"
                    Else
                        grid.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort"
                    End If
                Else
                    grid.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort"
                End If
            Next
            ' The choice is saved per user as "index|class|OrderBy", for example
            ' "3|gridHeaderSortDESC|Title DESC". When no column matched, the index and class part
            ' is empty.
            Dim key As String = "ProjectDocumentListSortOrder|" & Session("gs_user_Id").ToString
            Dim values As String = lsNewSortedColData & "|" & ViewState("OrderBy")
            gf_WriteSettings("", key, values)

            ' Rebinding follows the same view rules as fp_FillGrid, except that the filtered root
            ' view sorts the stored filtered source with a DataView instead of querying again.
            If chkShowAll.Checked = True Then
                fp_FillGrid()
            Else

                If Not tvDocuments.SelectedNode Is Nothing Then
                    If tvDocuments.Nodes(0).Selected = True Then
                        If chkUseFilter.Checked = True Then
                            Dim dv As New DataView(ViewState("gridFilteredDatasource"))
                            dv.Sort = ViewState("OrderBy")
                            grid.DataSource = dv
                            grid.DataBind()
                        Else
                            fp_FillGrid()
                        End If
                    Else
                        tvDocuments_SelectedNodeChanged(Nothing, Nothing)
                    End If

                End If
            End If
        Catch ex As Exception
        End Try
    End Sub


#End Region

End Class
