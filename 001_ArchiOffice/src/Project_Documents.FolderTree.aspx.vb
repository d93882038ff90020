Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports System.IO
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class Project_Documents
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Looks up fileUncPath in the file_unc_path column of dt and reports whether a saved document
    ''' row exists for that folder, toggling lblUnsavedNode to match. Single quotes are doubled so
    ''' the filter expression stays well formed: "C:\P\O'Brien" becomes file_unc_path =
    ''' 'C:\P\O''Brien'. If any exception is thrown, the function falls through to the end and
    ''' returns the default False.
    ''' </summary>
    Private Function CheckNodeIsSaved(ByVal node As System.Web.UI.WebControls.TreeNode, Optional ByVal fileUncPath As String = "", Optional ByRef dt As DataTable = Nothing) As Boolean
        Try
            ' A missing or empty table counts as not saved, and the label is left as it was.
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                Dim foundRows() As System.Data.DataRow

                ' Use the Select method to find all rows matching the filter.
                foundRows = dt.[Select]("file_unc_path = '" & fileUncPath.Replace("'", "''").ToString & "'")

                If foundRows IsNot Nothing AndAlso foundRows.Length > 0 Then
                    lblUnsavedNode.Visible = False
                    Return True
                Else
                    lblUnsavedNode.Visible = True
                    Return False
                End If
            Else
                Return False
            End If
        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' Fills dtDocumentIds with the id and path of each document row in the session project.
    ''' CheckNodeIsSaved reads this table when colouring folder nodes and before a grid row is
    ''' saved. If the query fails, the previous table is kept.
    ''' </summary>
    Private Sub fp_GetDocumentIds()

        Try
            Dim sQuery As String

            sQuery = "SELECT document_id,file_unc_path" & _
                " FROM document" &
                " WHERE clc_project_id='" & Session("pid") & "';"

            dtDocumentIds = gf_GetDataTable2(Session("cnGlobal"), sQuery)

        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Adds one node under node for each visible subdirectory of fullpath, then fills that node's
    ''' subtree through fp_FillChildDirs. The recursive path is built as fullpath &amp; name &amp;
    ''' "\", so fullpath must already end with a separator: "\\srv\p\" with folder "Plans" recurses
    ''' into "\\srv\p\Plans\".
    ''' </summary>
    Private Sub FillChildNodes(ByVal node As TreeNode, ByVal fullpath As String, Optional ByVal IsLinkeddoc As Boolean = False)


        Dim sUncPath As String
        Try
            Dim dirInfo As New IO.DirectoryInfo(fullpath)

            For Each fileinfo As IO.DirectoryInfo In dirInfo.GetDirectories

                ' Attributes are compared for equality, not tested as flags. Only folders whose
                ' attributes are exactly Hidden or Hidden|Directory are skipped, so a folder that
                ' is Hidden|System|Directory is still listed.
                If (fileinfo.Attributes = (IO.FileAttributes.Hidden Or IO.FileAttributes.Directory)) Or (fileinfo.Attributes = IO.FileAttributes.Hidden) Then
                    Continue For
                End If
                Dim NewNode As New TreeNode(fileinfo.Name)
                ' EMAILATTACHMENTS is matched in any case, while _Temp and Expense_Receipts must
                ' match exactly.
                If NewNode.Text.ToUpper = "EMAILATTACHMENTS" Or NewNode.Text = "_Temp" Or NewNode.Text = "Expense_Receipts" Then
                    Continue For
                End If

                ' With the colour scheme on, a folder that has no row in dtDocumentIds gets green
                ' HTML text, marking it as not yet saved to the document table.
                If Me.ViewState("ShowDocColorScheme") = True Then
                    If CheckNodeIsSaved(NewNode, fileinfo.FullName, Me.dtDocumentIds) = False Then
                        NewNode.Text = "<FONT COLOR='green'>" & fileinfo.Name & "</FONT>"
                    Else
                        NewNode.Text = fileinfo.Name
                    End If
                Else
                    NewNode.Text = fileinfo.Name
                End If
                ' The value holds '^'-separated parts: "folder", an empty part, the full path, the
                ' name, the creation time and 0. Code elsewhere reads the path back as
                ' Split("^")(2), for example from "folder^^C:\P\Plans^Plans^...^0".
                NewNode.Value = "folder" & "^^" & fileinfo.FullName & "^" & fileinfo.Name & "^" & fileinfo.CreationTime & "^" & 0
                node.ChildNodes.Add(NewNode)

                '''' make an entry in Document table for linked documents
                If IsLinkeddoc Then
                    ' In linked mode the folder is recorded with its backslash path and its parent
                    ' path, which is the full path with "\name" removed, and then each file
                    ' directly inside it is recorded.
                    fp_SaveLinkeddocs(fileinfo.Name, fileinfo.CreationTime, fileinfo.FullName.Replace("/", "\"), fileinfo.FullName.Replace("\" & fileinfo.Name, ""), "Folder")
                    fill_SubChildNodes(NewNode, fileinfo.FullName.Replace("/", "\"))
                End If
                fp_FillChildDirs(NewNode, fullpath & fileinfo.Name & "\")
                ' Any linked folder stored under this folder is added after its real subfolders
                ' have been filled.
                fp_getlinkeddocInfo(fileinfo.FullName.Replace("/", "\"), NewNode)

                sUncPath = fullpath & fileinfo.Name & "\"

            Next
        Catch ex As Exception

        End Try



    End Sub
    ''' <summary>
    ''' Finds the document id of the folder at uncPath and queries this project's linked folder rows
    ''' (is_link=1, is_folder=1) whose parent is that id. The first row found becomes a child node.
    ''' Its files are recorded, and each of its direct subdirectories gets a node, a folder record,
    ''' a recursive fill in linked mode and a record of its files. All errors are swallowed.
    ''' </summary>
    Private Sub fp_getlinkeddocInfo(uncPath As String, node As TreeNode)

        Try

            Dim ftitle As String
            Dim sQuery As String
            Dim dt As DataTable
            Dim folderid As String = Document.gf_GetIdFromPath(uncPath, "")
            ' When the path has no document row, Guid.Empty is used as the parent, so the query
            ' matches linked folders stored with an empty parent id.
            If folderid = "" Then
                folderid = Guid.Empty.ToString
            End If
            sQuery = "SELECT * FROM document" & _
                          " WHERE is_link=1 AND is_folder=1 AND clc_project_id='" & Session("pid") & "' AND parent_id='" & folderid & "'"
            dt = New DataTable
            dt = gf_GetDataTable2(Session("cnGlobal"), sQuery)
            If Not dt Is Nothing AndAlso dt.Rows.Count() > 0 Then

                ' Only the first matching row is turned into a node.
                Dim dirInfo As New IO.DirectoryInfo(dt.Rows(0).Item("file_unc_path"))
                Dim NewNode As New TreeNode(dirInfo.Name)

                NewNode.Value = "folder" & "^^" & dirInfo.FullName & "^" & dirInfo.Name & "^" & dirInfo.CreationTime & "^" & 0
                node.ChildNodes.Add(NewNode)

                fill_SubChildNodes(NewNode, dirInfo.FullName.Replace("/", "\"))
                ' Unlike FillChildNodes, these subdirectories are not filtered by attribute or
                ' name and are not coloured.
                For Each fileinfo As IO.DirectoryInfo In dirInfo.GetDirectories
                    Dim NewNode2 As New TreeNode(fileinfo.Name)
                    NewNode2.Value = "folder" & "^^" & fileinfo.FullName & "^" & fileinfo.Name & "^" & fileinfo.CreationTime & "^" & 0
                    NewNode.ChildNodes.Add(NewNode2)
                    fp_SaveLinkeddocs(fileinfo.Name, fileinfo.CreationTime, fileinfo.FullName.Replace("/", "\"), fileinfo.FullName.Replace("\" & fileinfo.Name, ""), "Folder")
                    fp_FillChildDirs(NewNode2, fileinfo.FullName & "\", True)
                    fill_SubChildNodes(NewNode2, fileinfo.FullName.Replace("/", "\"))
                    ftitle = fileinfo.FullName & fileinfo.Name & "\"
                Next


            End If
        Catch ex As Exception

        End Try


    End Sub
    ''' <summary>
    ''' Recursively adds nodes for the visible subdirectories of fullpath. It applies the same
    ''' hidden-attribute check as FillChildNodes but not the folder-name exclusions. IsLinkeddoc is
    ''' passed down, so once a linked folder is reached, every visible folder below it is recorded,
    ''' along with the files directly inside each one. Recursion stops at folders with no
    ''' subdirectories. An exception, such as an unreadable folder, ends the loop at that level and
    ''' keeps the nodes already added.
    ''' </summary>
    Private Sub fp_FillChildDirs(ByVal node As TreeNode, ByVal fullpath As String, Optional ByVal IsLinkeddoc As Boolean = False)


        Dim sUncPath As String
        Try
            Dim dirInfo As New IO.DirectoryInfo(fullpath)

            For Each subdirinfo As IO.DirectoryInfo In dirInfo.GetDirectories
                If (subdirinfo.Attributes = (IO.FileAttributes.Hidden Or IO.FileAttributes.Directory)) Or
                        (subdirinfo.Attributes = IO.FileAttributes.Hidden) Then

                    Continue For
                End If
                Dim NewNode As New TreeNode(subdirinfo.Name)

                ' Colouring follows the same rule as FillChildNodes: green when no saved row
                ' matches the folder path.
                If Me.ViewState("ShowDocColorScheme") = True Then
                    If CheckNodeIsSaved(NewNode, subdirinfo.FullName, Me.dtDocumentIds) = False Then
                        NewNode.Text = "<FONT COLOR='green'>" & subdirinfo.Name & "</FONT>"
                    Else
                        NewNode.Text = subdirinfo.Name
                    End If
                Else
                    NewNode.Text = subdirinfo.Name
                End If

                NewNode.Value = "folder" & "^^" & subdirinfo.FullName & "^" & subdirinfo.Name & "^" & subdirinfo.CreationTime & "^" & 0

                node.ChildNodes.Add(NewNode)
                'make an entry in Document table for linked document link folder
                If IsLinkeddoc Then
                    fp_SaveLinkeddocs(subdirinfo.Name, subdirinfo.CreationTime, subdirinfo.FullName.Replace("/", "\"), subdirinfo.FullName.Replace("\" & subdirinfo.Name, ""), "Folder")
                End If

                ' The linked folder is looked up before recursing, so it becomes the first child
                ' of NewNode, ahead of the real subfolders.
                fp_getlinkeddocInfo(subdirinfo.FullName.Replace("/", "\"), NewNode)

                If IsLinkeddoc Then
                    fp_FillChildDirs(NewNode, fullpath & subdirinfo.Name & "\", True)
                Else
                    fp_FillChildDirs(NewNode, fullpath & subdirinfo.Name & "\")
                End If

                If IsLinkeddoc Then
                    fill_SubChildNodes(NewNode, subdirinfo.FullName.Replace("/", "\"))
                End If
            Next
        Catch ex As Exception

        End Try


    End Sub
    ''' <summary>
    ''' Records each file directly inside dirPath, not in its subfolders, as a linked "File" entry.
    ''' Each entry passes the file's backslash path and the path of the folder that holds it. Any
    ''' exception, including a missing directory, ends the loop silently.
    ''' </summary>
    Private Sub fill_SubChildNodes(node As TreeNode, dirPath As String)
        Try
            Dim sName As String
            Dim di As New IO.DirectoryInfo(dirPath)
            For Each fi As IO.FileInfo In di.GetFiles

                Dim NewNode As New TreeNode(fi.Name)
                NewNode.Text = fi.Name
                NewNode.Value = fi.FullName

                sName = node.ValuePath.Split(CChar("^"))(12).Replace("/", "\")
                fp_SaveLinkeddocs(fi.Name, fi.CreationTime, fi.FullName.Replace("/", "\"), fi.FullName.Replace("\" & fi.Name, ""), "File")  'save file node

            Next
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Reloads the grid for the newly selected folder. The add-folder handlers also call it
    ''' directly, with placeholder arguments, after they select a new node.
    ''' </summary>
    Protected Sub tvDocuments_SelectedNodeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tvDocuments.SelectedNodeChanged

        fp_LoadSelectedDocuments()

    End Sub
    ''' <summary>
    ''' Show-all and filter mode cannot both be on, so the filter is cleared first. Turning show-all
    ''' on rebuilds the tree and lists every document. Turning it off shows the selected folder's
    ''' documents, or only the empty grid schema when nothing or the root is selected.
    ''' </summary>
    Protected Sub chkShowAll_CheckedChanged(sender As Object, e As EventArgs) Handles chkShowAll.CheckedChanged
        Try
            chkUseFilter.Checked = False
            If chkShowAll.Checked = True Then
                tvDocuments.Nodes.Clear()
                fp_PopulateRootLevel()
                fp_FillGrid("")
                lblUnsavedNode.Visible = False
            Else
                If chkUseFilter.Checked = True Then
                    cmdFind_Click(Nothing, Nothing)
                ElseIf Not tvDocuments.SelectedNode Is Nothing Then
                    ' With the root selected, only the empty grid schema is shown instead of
                    ' loading documents.
                    If tvDocuments.Nodes(0).Selected = True Then

                        fp_FillGridSchemaOnly()
                    Else
                        fp_LoadSelectedDocuments()
                    End If
                Else
                    fp_FillGridSchemaOnly()
                End If
            End If

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Creates a new top-level folder named by hdnNewFolder under the project storage path. The
    ''' request is refused when nothing is selected, the name is blank, the name is not relative, or
    ''' the folder already exists. On success the folder gets a node under the root, a directory on
    ''' disk and a document row with no parent, and hdnhasNode is refreshed.
    ''' </summary>
    Protected Sub cmdAddRoot_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdAddRoot.Click
        Try
            If tvDocuments.SelectedNode Is Nothing Then
                Exit Sub
            End If
            If hdnNewFolder.Value.Trim = "" Then
                Exit Sub
            End If
            If Not IsRelativeFolderName(hdnNewFolder.Value.Trim) Then
                Exit Sub
            End If
            ' StoragePathWin is set in ViewState on the first load and joined directly to the
            ' name, so it must end with a separator.
            Dim UncPath As String = Me.ViewState("StoragePathWin") & hdnNewFolder.Value.Trim

            If Directory.Exists(UncPath) Then
                Exit Sub
            End If

            Dim fName As String
            ' fName is the text after the last '/', or the whole path when there is none, because
            ' LastIndexOf returns -1. The "extension" is then the text after the last '.', or all
            ' of fName when it has no dot. gf_GetDocType maps that to the type id that
            ' InsertDocument parses as a Guid.
            fName = UncPath.Substring((UncPath.LastIndexOf("/")) + 1, UncPath.Length - UncPath.LastIndexOf("/") - 1)

            Dim sEXt As String
            sEXt = fName.Substring(fName.LastIndexOf(".") + 1, fName.Length - fName.LastIndexOf(".") - 1)

            sEXt = pref_document_type.gf_GetDocType(sEXt, True)

            Dim NewNode As New TreeNode
            NewNode.Text = hdnNewFolder.Value
            ' This value has no name part ("folder^^path^time^0"), but Split("^")(2) still yields
            ' the path.
            NewNode.Value = "folder" & "^^" & UncPath & "^" & Now() & "^" & 0
            Me.tvDocuments.Nodes(0).ChildNodes.Add(NewNode)
            NewNode.Selected = True

            ' The directory must exist before InsertDocument runs, because InsertDocument reads
            ' the directory's last-write and creation times.
            Directory.CreateDirectory(UncPath)
            tvDocuments_SelectedNodeChanged("dummy", Nothing)
            ' An empty hdnParentID makes InsertDocument leave parent_id unset, which marks the new
            ' folder as top level.
            Me.hdnParentID.Value = ""
            InsertDocument(UncPath, sEXt)

            fp_checkTreehasNode()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Creates a subfolder named by hdnNewFolder beneath the selected folder and gives it a
    ''' document row whose parent is the selected folder's document id. It also requires that the
    ''' root already has at least one child folder.
    ''' </summary>
    Protected Sub cmdAddChild_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdAddChild.Click
        Try
            Dim parentID As String
            Dim UncPath As String
            Dim fName As String
            Dim sEXt As String
            Dim foldernode As System.Web.UI.WebControls.TreeNode = Me.tvDocuments.SelectedNode

            If tvDocuments.SelectedNode Is Nothing Then
                Exit Sub
            End If
            If tvDocuments.Nodes(0).ChildNodes.Count <= 0 Then
                Exit Sub
            End If
            If hdnNewFolder.Value.Trim = "" Then
                Exit Sub
            End If
            If Not IsRelativeFolderName(hdnNewFolder.Value.Trim) Then
                Exit Sub
            End If


            ' The selected node's path and the new name are joined with '/', then turned into
            ' backslashes after the exists check: "\\srv\p\Plans" plus "Rev1" becomes
            ' "\\srv\p\Plans\Rev1".
            UncPath = tvDocuments.SelectedNode.Value.Split(CChar("^"))(2) & "/" & hdnNewFolder.Value.Trim
            If Directory.Exists(UncPath) Then
                Exit Sub
            End If

            parentID = Document.gf_GetIdFromPath(tvDocuments.SelectedNode.Value.Split(CChar("^"))(2).Replace("/", "\"), "")

            UncPath = UncPath.Replace("/", "\")


            ' By now the path holds only backslashes, so LastIndexOf("/") is -1 and fName is the
            ' whole path. The extension is whatever follows its last '.'.
            fName = UncPath.Substring((UncPath.LastIndexOf("/")) + 1, UncPath.Length - UncPath.LastIndexOf("/") - 1)

            sEXt = fName.Substring(fName.LastIndexOf(".") + 1, fName.Length - fName.LastIndexOf(".") - 1)

            sEXt = pref_document_type.gf_GetDocType(sEXt, True)


            Dim NewNode As New TreeNode
            NewNode.Text = hdnNewFolder.Value
            ' The "^^" before the date shifts the later parts, but index 2 is still the path.
            NewNode.Value = "folder" & "^^" & UncPath & "^^" & Now() & "^" & 0

            Me.tvDocuments.SelectedNode.ChildNodes.Add(NewNode)
            NewNode.Selected = True

            Directory.CreateDirectory(UncPath)
            tvDocuments_SelectedNodeChanged("dummy", Nothing)
            ' Set just before InsertDocument so the new row gets the selected folder as its
            ' parent. If that folder has no row, this stays empty and no parent is written.
            Me.hdnParentID.Value = parentID
            InsertDocument(UncPath, sEXt)
            ' foldernode was captured before NewNode took the selection, so this expands the
            ' original parent folder.
            foldernode.Expanded = True

        Catch ex As Exception

        End Try
    End Sub
    Private Sub Page_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
    End Sub
    ''' <summary>
    ''' Accepts only names that stay below the base folder. It rejects invalid path characters, any
    ''' colon, and rooted names such as "\x" or "C:\x". Each '/' or '\' segment made only of two or
    ''' more dots and spaces is also rejected: "a/../b" fails, while "a/..b" and "a/.b" pass.
    ''' </summary>
    Private Function IsRelativeFolderName(ByVal name As String) As Boolean
        If name.IndexOfAny(Path.GetInvalidPathChars()) >= 0 OrElse name.Contains(":") OrElse Path.IsPathRooted(name) Then
            Return False
        End If
        For Each part As String In name.Split(New Char() {"\"c, "/"c})
            If part.Trim().StartsWith("..") AndAlso part.Trim(" "c, "."c).Length = 0 Then
                Return False
            End If
        Next
        Return True
    End Function
    ''' <summary>
    ''' Writes the document row for a newly created folder at uncpath and then the document_project
    ''' row that links it to the session project. Title and file name come from hdnNewFolder and the
    ''' parent comes from hdnParentID. If prefdoctypeid or the session user id does not parse as a
    ''' Guid, the exception is swallowed and nothing is inserted.
    ''' </summary>
    Private Sub InsertDocument(uncpath As String, prefdoctypeid As String)
        Try
            Dim oDoc As Document = New Document
            Dim oPrj As New document_project
            Dim sQuery As String

            With oDoc
                .document_id = Guid.NewGuid
                .create_date = Date.Now
                .modify_date = AOCulture.gf_ConvertToSystemDate(File.GetLastWriteTime(uncpath))
                .document_date = AOCulture.gf_ConvertToSystemDate(File.GetCreationTime(uncpath))
                .pref_document_type_id = Guid.Parse(prefdoctypeid)
                .title = hdnNewFolder.Value
                .ol_client_id = 1
                .clc_file_type_id = Guid.Parse(prefdoctypeid)
                .clc_file_type = "Folder"
                .created_by_id = Guid.Parse(Session("gs_user_id"))
                .modified_by_id = Guid.Parse(Session("gs_user_id"))
                .clc_project_number = Session("pnum")
                .clc_project_name = Session("pname")
                .clc_project_id = Guid.Parse(Session("pid"))
                If hdnParentID.Value <> "" Then
                    .parent_id = Guid.Parse(hdnParentID.Value)
                End If
                ' The folder icon is read from the type row whose id matches the file type just
                ' assigned.
                sQuery = "SELECT  clc_image_scaled from pref_document_type where pref_document_type_id='" & .clc_file_type_id.ToString & "';"

                .clc_file_type_icon = gf_ExecuteQueryScalar(sQuery, Session("cnGlobal"))

                .clc_project_name_full = .clc_project_number & ": " & .clc_project_name
                .document_status = "Active"
                .doc_path = uncpath
                .is_folder = 1
                .file_name = hdnNewFolder.Value
                sQuery = "SELECT  folder from project where project_id='" & Session("pid") & "';"
                .clc_project_folder = gf_ExecuteQueryScalar(sQuery, Session("cnGlobal"))

                .file_storage_structure = uncpath
                .file_unc_path = uncpath

                .Insert_document()
            End With

            With oPrj
                .document_project_id = Guid.NewGuid
                .document_id = oDoc.document_id
                .ol_client_id = 1
                .project_id = oDoc.clc_project_id
                .Insert_document_project()
            End With

            lblUnsavedNode.Visible = False

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Delegates template deletion to delete_DocTemplate.
    ''' </summary>
    Protected Sub lnkbtnDeleteDocTemplate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkbtnDeleteDocTemplate.Click
        delete_DocTemplate()
    End Sub
    ''' <summary>
    ''' On "Update", saves the grid row's file as a document under the selected tree folder. In
    ''' show-all or filter mode, the tree selection is first moved to the file's parent folder. The
    ''' save is refused with an alert unless that folder has a saved row. After the document and
    ''' project link rows are written, the grid is refreshed. Any exception shows a failure alert.
    ''' </summary>
    Private Sub grid_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles grid.ItemCommand
        Try
            If e.CommandName = "Update" Then
                If Me.chkShowAll.Checked = True Or Me.chkUseFilter.Checked = True Then
                    fpSelectFileParent(e.Item.Cells(1).Text)
                End If

                If tvDocuments.SelectedNode Is Nothing OrElse CheckNodeIsSaved(tvDocuments.SelectedNode, tvDocuments.SelectedNode.Value.Split(CChar("^"))(2).Replace("/", "\"), dtDocumentIds) = False Then
                    ScriptManager.RegisterStartupScript(Me, Me.GetType, "ShowMsg", "alert('Selected document cannot be saved. Save its parent in left side first');", True)
                    Exit Sub
                End If
                Dim Idoc As Document = New Document
                Dim oPrj As New document_project
                With Idoc
                    .document_id = Guid.NewGuid
                    .create_date = Date.Now
                    .modify_date = AOCulture.gf_ConvertToSystemDate(File.GetLastWriteTime(e.Item.Cells(1).Text))
                    .document_date = AOCulture.gf_ConvertToSystemDate(CType(e.Item.FindControl("lbldocdate"), Label).Text)
                    .last_viewed_by_id = Guid.Parse(Session("gs_user_id"))
                    .last_viewed_date = Date.Now

                    Dim sTitle, sExt, sSql As String
                    Dim dt As DataTable
                    Dim docTypeId As String

                    sTitle = DirectCast(e.Item.FindControl("hdnfileTitle"), HiddenField).Value
                    ' "Plan.A.pdf" gives sExt "pdf" and title "Plan.A". A name without a dot gives
                    ' an empty sExt, the empty type id and the whole name as title.
                    sExt = If(sTitle.LastIndexOf(".") >= 0, sTitle.Substring(sTitle.LastIndexOf(".") + 1), "")
                    docTypeId = If(sExt = "", Guid.Empty.ToString, pref_document_type.gf_GetDocType(sExt, False))
                    sSql = "SELECT  pref_document_type_id,ext_type,clc_image_scaled from pref_document_type where pref_document_type_id='" & docTypeId & "';"
                    dt = New DataTable
                    dt = gf_GetDataTable2(Session("cnGlobal"), sSql)
                    ' When no type row matches, the type, icon and file type fields are left
                    ' unset.
                    If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                        .pref_document_type_id = dt.Rows(0).Item("pref_document_type_id")
                        .clc_file_type_icon = dt.Rows(0).Item("clc_image_scaled")
                        .clc_file_type_id = .pref_document_type_id
                        .clc_file_type = dt.Rows(0).Item("ext_type")
                    End If
                    .title = If(sExt = "", sTitle, sTitle.Substring(0, sTitle.Length - sExt.Length - 1))
                    .ol_client_id = 1
                    .created_by_id = Guid.Parse(Session("gs_user_id"))
                    .modified_by_id = Guid.Parse(Session("gs_user_id"))
                    .clc_project_number = Session("pnum")
                    .clc_project_name = Session("pname")
                    .clc_project_id = Guid.Parse(Session("pid"))
                    sSql = "SELECT  document_id from document where file_unc_path='" & tvDocuments.SelectedNode.Value.Split(CChar("^"))(2).Replace("/", "\").Replace("'", "''") & "' AND clc_project_id='" & Session("pid") & "';"
                    ' The selected folder's document id, found by its backslash path within the
                    ' project, becomes the parent. A value that does not parse falls into the
                    ' catch and shows the failure alert.
                    .parent_id = Guid.Parse(mdlData.gf_ExecuteQueryScalar(sSql, Session("cnGlobal")))

                    .clc_project_name_full = .clc_project_number & ": " & .clc_project_name
                    .document_status = "Active"
                    .doc_path = e.Item.Cells(1).Text
                    .file_name = CType(e.Item.FindControl("lblFileTitle"), Label).Text
                    sSql = "SELECT  folder from project where project_id='" & Session("pid") & "';"
                    .clc_project_folder = gf_ExecuteQueryScalar(sSql, Session("cnGlobal"))
                    .file_storage_structure = e.Item.Cells(1).Text
                    .file_unc_path = e.Item.Cells(1).Text
                    ' clc_file_ext keeps the leading dot (".pdf"), unlike sExt.
                    Dim sExtension As String = Path.GetExtension(.file_unc_path)
                    .clc_file_ext = sExtension
                    .Insert_document()
                End With

                With oPrj
                    .document_project_id = Guid.NewGuid
                    .document_id = Idoc.document_id
                    .ol_client_id = 1
                    .project_id = Idoc.clc_project_id
                    .Insert_document_project()
                End With

                If Not tvDocuments.SelectedNode Is Nothing Then
                    If chkUseFilter.Checked Then
                        ff_HandleFilters()
                    Else
                        fp_FillGrid("")
                    End If
                End If

            End If
        Catch ex As Exception
            ScriptManager.RegisterStartupScript(Me, Me.GetType, "ShowMsg", "alert('Selected document could not be saved.');", True)
        End Try
    End Sub

    ''' <summary>
    ''' Selects the tree node for the folder that holds pPath, so "\\srv\p\Plans\a.pdf" looks for
    ''' "\\srv\p\Plans". The root's direct children are compared first, and the first whose path
    ''' matches is selected. Each child that does not match is passed to fpSelectFileSubNodesParent
    ''' together with the folder path.
    ''' </summary>
    Private Sub fpSelectFileParent(pPath As String)
        Dim sParent As String
        Try

            sParent = IO.Path.GetDirectoryName(pPath)


            For Each Node As TreeNode In tvDocuments.Nodes(0).ChildNodes
                If Node.Value.Split(CChar("^"))(2).Replace("/", "\") = sParent Then
                    Node.Selected = True
                    Exit For
                Else
                    fpSelectFileSubNodesParent(sParent, Node)
                End If
            Next
        Catch ex As Exception
        End Try



    End Sub

End Class
