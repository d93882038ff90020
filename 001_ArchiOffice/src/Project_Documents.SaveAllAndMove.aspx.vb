Imports System.Data.SqlClient
Imports System.IO
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls

Partial Public Class Project_Documents
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Creates one folder document from a template row and links it to the current project,
    ''' returning the new document id as text. If the caller passes no physical path, the path is
    ''' worked out from the row's parent. If any step throws, the empty Catch swallows it and the
    ''' function returns Nothing.
    ''' </summary>
    Private Function ff_AddTemplatesDocs(ByVal pPhysicalPath As String, ByVal dRow As DataRow _
    , Optional ByVal pParentId As String = "") As String

        Try

            Dim doc As New Document
            Dim docproject As document_project

            Dim sParentUncId As String
            Dim proDocumentsPath As String

            docproject = New document_project
            sParentUncId = dRow("parent_id").ToString
            ' The path is resolved only when the caller passes none. With no parent in the row,
            ' the folder sits under the project documents path. With a parent, it sits under the
            ' parent's UNC path plus a backslash. If the parent path comes back empty, it falls
            ' back to the project documents path. On the project-path branches the title is
            ' appended with no separator.
            If pPhysicalPath = "" Then
                If sParentUncId = "" Then
                    proDocumentsPath = Document.DocumentPath(Session("pid"), 0)
                    pPhysicalPath = proDocumentsPath & dRow("file_title").ToString
                Else
                    proDocumentsPath = Document.getdocFileUNCPath(sParentUncId, True, Session("pid"))
                    If proDocumentsPath <> "" Then
                        pPhysicalPath = proDocumentsPath & "\" & dRow("file_title").ToString
                    Else
                        proDocumentsPath = Document.DocumentPath(Session("pid"), 0)
                        pPhysicalPath = proDocumentsPath & dRow("file_title").ToString
                    End If
                End If
            End If

            With doc
                'if the folder does not exist yet, create a blank folder
                If pPhysicalPath <> "" Then
                    ' Creates the folder on disk before the record exists, so the directory is
                    ' present even when the later insert fails.
                    If Not System.IO.Directory.Exists(pPhysicalPath) Then
                        System.IO.Directory.CreateDirectory(pPhysicalPath)
                    End If
                End If

                ' A fresh Guid is made on every call, so calling twice with the same row inserts
                ' two separate folder records.
                .document_id = Guid.NewGuid
                .create_date = CType(dRow("create_date"), Date)
                .modify_date = CType(dRow("modify_date"), Date)
                .document_date = CType(dRow("create_date"), Date)

                ' Looks up the document type used for template folders. It is applied only when
                ' the lookup returns text, so an empty result leaves pref_document_type_id unset.
                Dim templatedoctype As String = pref_document_type.gf_GetDocType("", True)
                .is_folder = 1
                .clc_file_type = "Folder"

                If templatedoctype <> String.Empty Then .pref_document_type_id = Guid.Parse(templatedoctype)

                ' These row values are assigned without conversion, so the columns must hold
                ' values the Document properties accept.
                .pref_document_template_id = dRow("pref_document_template_id")
                .description = dRow("file_description").ToString
                .title = dRow("file_title").ToString
                .sort_order = CType(dRow("sort_order"), Integer)
                .ol_client_id = CType(dRow("ol_client_id"), Integer)
                .created_by_id = Guid.Parse(Session("gs_user_id"))
                .modified_by_id = Guid.Parse(Session("gs_user_id"))
                .clc_project_id = Guid.Parse(Session("pid"))
                .document_status = "Active"
                .doc_path = dRow("file_path_pc")
                .file_name = dRow("file_name")
                .file_unc_path = pPhysicalPath

                If sParentUncId <> "" Then .parent_id = Guid.Parse(sParentUncId)

                ' When the caller supplied the path, proDocumentsPath was never assigned, so this
                ' second creation step only runs on the resolved-path branches.
                If Directory.Exists(proDocumentsPath) Then
                    If Not Directory.Exists(pPhysicalPath) Then
                        Directory.CreateDirectory(pPhysicalPath)
                    End If
                End If


                ' Applied after the row's parent, so a non-empty pParentId replaces the parent
                ' taken from the row.
                If pParentId <> "" Then .parent_id = Guid.Parse(pParentId)
                .Insert_document()
            End With

            ' The project link is written only after Insert_document has run, because it reuses
            ' doc.document_id. Its ol_client_id is fixed at 1, whatever the row held.
            With docproject
                .document_project_id = Guid.NewGuid
                .document_id = doc.document_id
                .project_id = Guid.Parse(Session("pid"))
                .ol_client_id = 1
                .Insert_document_project()
            End With

            Return doc.document_id.ToString

        Catch ex As Exception

        End Try

    End Function

    Private Sub grid_SortCommand(ByVal source As Object, ByVal e As DataGridSortCommandEventArgs) Handles grid.SortCommand
        fp_Sort(e)
    End Sub

    Protected Sub btnProjectFolderOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnProjectFolderOk.Click
        fp_SetProjectFolderPath()
    End Sub

    ''' <summary>
    ''' Walks the whole project documents folder to register any folders and files that have no
    ''' record yet. It then rebuilds the tree from the root, and refills the grid only when "show
    ''' all" is ticked.
    ''' </summary>
    Protected Sub lnkSaveAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSaveAll.Click
        Dim proDocumentsPath As String
        proDocumentsPath = Document.DocumentPath(Session("pid"), 0)
        fp_GetAllDocuments(proDocumentsPath)


        tvDocuments.Nodes.Clear()
        fp_PopulateRootLevel()


        If chkShowAll.Checked = True Then
            fp_FillGrid("")
        End If
    End Sub

#Region "Save All Physical Documents and check DB consistency"

    ''' <summary>
    ''' Accepts only a UNC path, one that starts with two backslashes. It is stored for the project
    ''' and the templates are applied only when that directory exists. For any other non-empty UNC
    ''' value, the tree is still rebuilt.
    ''' </summary>
    Private Sub fp_SetProjectFolderPath()
        Try
            Dim sProjectFolderPath As String = hdnProjectFolderPath.Value

            If sProjectFolderPath <> "" Then
                If Not sProjectFolderPath.StartsWith("\\") Then
                    Exit Sub
                End If
                If Directory.Exists(sProjectFolderPath) Then

                    Document.gf_UpdateProjectCustomFolderPath(CStr(Session("pid")), sProjectFolderPath)
                    fp_getDocumentTemplates()
                End If
                tvDocuments.Nodes.Clear()
                fp_PopulateRootLevel()
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Wraps the recursive scan so that an exception stops the walk at that point without reaching
    ''' the click handler.
    ''' </summary>
    Private Sub fp_GetAllDocuments(ByVal pPath As String)
        Try
            fp_GetPhysicalParentFolders(pPath)

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Handles the top-level folders. Each folder is saved before its contents, because
    ''' fp_SaveAllDocuments finds a parent by its stored file_unc_path. For example,
    ''' \\srv\docs\Plans is saved first, so that \\srv\docs\Plans\Level1 can look up
    ''' \\srv\docs\Plans. The parent path passed in is the full path with "\" &amp; name removed.
    ''' </summary>
    Private Sub fp_GetPhysicalParentFolders(ByVal pPath As String)
        Dim folder As New DirectoryInfo(pPath)
        Dim childfolder As DirectoryInfo
        For Each childfolder In folder.GetDirectories
            fp_SaveAllDocuments(childfolder.Name, childfolder.CreationTime, childfolder.FullName.Replace("/", "\"), childfolder.FullName.Replace("/", "\").Replace("\" & childfolder.Name, ""), "Folder")

            fp_GetPhysicalSubFolders(childfolder.FullName.Replace("/", "\"))
            fp_GetFiles(childfolder.FullName.Replace("/", "\"))
        Next
    End Sub


    ''' <summary>
    ''' Recurses depth-first below the top level. Each folder is saved first, then its files, then
    ''' its subfolders, so every parent record already exists when a child is saved.
    ''' </summary>
    Private Sub fp_GetPhysicalSubFolders(ByVal pPath As String)
        Dim folder As New DirectoryInfo(pPath)
        Dim childfolder As DirectoryInfo
        For Each childfolder In folder.GetDirectories
            fp_SaveAllDocuments(childfolder.Name, childfolder.CreationTime, childfolder.FullName.Replace("/", "\"), childfolder.FullName.Replace("/", "\").Replace("\" & childfolder.Name, ""), "Folder")
            fp_GetFiles(childfolder.FullName.Replace("/", "\"))
            fp_GetPhysicalSubFolders(childfolder.FullName.Replace("/", "\"))
        Next
    End Sub

    ''' <summary>
    ''' Registers every file directly in pPath. An exception while listing the folder skips that
    ''' folder's remaining files.
    ''' </summary>
    Private Sub fp_GetFiles(ByVal pPath As String)
        Try
            Dim folder As New DirectoryInfo(pPath)
            Dim fo As FileInfo
            Dim folderNode As TreeNode
            For Each fo In folder.GetFiles

                folderNode = New TreeNode(fo.Name)
                fp_SaveAllDocuments(fo.Name, fo.CreationTime, fo.FullName.Replace("/", "\"), fo.FullName.Replace("/", "\").Replace("\" & fo.Name, ""), "File")
            Next
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Inserts a document record, plus a project link, for one physical folder or file. Items
    ''' already known are skipped by comparing against dtDocumentIds.
    ''' </summary>
    Private Sub fp_SaveAllDocuments(ByVal docName As String, ByVal docDate As DateTime, ByVal fileUncPath As String, ByVal parentPath As String, ByVal docType As String)
        Try
            Dim tn As New TreeNode(docName)
            ' The node value packs type, path, name, date and a trailing 0, for example
            ' "File^^\\srv\p\a.pdf^a.pdf^<date>^0". The date is formatted by the current culture.
            tn.Value = docType & "^^" & fileUncPath & "^" & docName & "^" & docDate & "^0"
            lblUnsavedNode.Visible = False
            'Check if doc is saved already
            If CheckNodeIsSaved(tn, fileUncPath, dtDocumentIds) = True Then
                Exit Sub
            End If

            Dim sProjectId As String = ""
            sProjectId = Session("pid")
            Dim doc As Document

            Dim docProject As document_project

            doc = New Document
            With doc
                .document_id = Guid.NewGuid
                .file_name = docName
                .create_date = Date.Now
                Try
                    ' Uses the last write time, converted by AOCulture, as the modify date. If
                    ' reading it throws, the current time is used instead.
                    .modify_date = AOCulture.gf_ConvertToSystemDate(File.GetLastWriteTime(fileUncPath))
                Catch ex As Exception
                    .modify_date = Date.Now
                End Try

                .title = docName
                Try
                    ' Falls back to the creation time passed in when the last write time cannot be
                    ' read.
                    .document_date = AOCulture.gf_ConvertToSystemDate(File.GetLastWriteTime(fileUncPath))
                Catch ex As Exception
                    .document_date = docDate
                End Try

                Dim dbFilePath As String
                dbFilePath = fileUncPath
                ' The parent is the document in this project whose file_unc_path equals
                ' parentPath, with single quotes doubled. If nothing matches, parent_id stays
                ' unset and the item is stored without a parent.
                If sProjectId <> "" Then
                    Dim SQLTxt As String = "SELECT d.document_id " & _
                    " FROM document d INNER JOIN document_project dp on d.document_id=dp.document_id " & _
                    "WHERE dp.project_id='" & sProjectId & "' AND d.file_unc_path='" & _
                    parentPath.Replace("/", "\").Replace("'", "''") & "';"
                    Dim parentDocumentid As String = mdlData.gf_ExecuteQueryScalar(SQLTxt, CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
                    If parentDocumentid <> "" Then .parent_id = Guid.Parse(parentDocumentid)
                    .clc_project_id = Guid.Parse(sProjectId)
                    .clc_project_number = Session("pnum")
                    .clc_project_name = Session("pname")
                End If
                .ol_client_id = 1
                .last_viewed_by_id = Guid.Parse(Session("gs_user_id"))
                .last_viewed_date = Date.Now
                .created_by_id = Guid.Parse(Session("gs_user_id"))
                .modified_by_id = Guid.Parse(Session("gs_user_id"))
                .document_status = "Active"
                .doc_path = dbFilePath.Replace("/", "\")
                .file_name = docName
                .file_unc_path = dbFilePath.Replace("/", "\")
                .is_link = 0

                'Get & Set Document type 
                Dim docTypeId As String
                ' Folders are typed by the word "Folder". Files are typed by their extension
                ' without the dot, so "plan.dwg" gives ".dwg", split into "dwg". A file with no
                ' extension is looked up by its whole name.
                If docType = "Folder" Then
                    docTypeId = pref_document_type.gf_GetDocType(docType, True)
                Else
                    Dim fileExt As String
                    fileExt = IO.Path.GetExtension(fileUncPath)
                    ' clc_file_ext keeps the leading dot, unlike the value used for the type
                    ' lookup.
                    .clc_file_ext = fileExt

                    Dim fi As FileInfo = New FileInfo(.file_name)
                    Dim sExt As String = fi.Extension

                    If sExt <> "" Then
                        docTypeId = pref_document_type.gf_GetDocType(sExt.Split(".")(1), False)
                    Else
                        docTypeId = pref_document_type.gf_GetDocType(docName, False)
                    End If
                End If

                ' With a type found, its display text and scaled icon are copied from the first
                ' row of pref_document_type.
                If docTypeId <> "" Then
                    .clc_file_type_id = Guid.Parse(docTypeId)

                    Dim strSQL As String = "SELECT  ext_type,clc_image_scaled from pref_document_type where pref_document_type_id='" & .clc_file_type_id.ToString & "';"
                    Dim dtDocType As New DataTable
                    dtDocType = mdlData.gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), strSQL)
                    If Not dtDocType Is Nothing Then
                        .clc_file_type = dtDocType.Rows(0).Item("ext_type")
                        .clc_file_type_icon = dtDocType.Rows(0).Item("clc_image_scaled")
                    End If
                Else
                    .clc_file_type_id = Guid.Parse("00000000-0000-0000-0000-000000000000")
                End If

                If docType = "Folder" Then
                    .is_folder = 1
                Else
                    .is_folder = 0

                End If

                ' The document must be inserted before the project link below, which refers to its
                ' id.
                .Insert_document()
            End With

            If sProjectId <> "" Then
                'insert into document_project
                docProject = New document_project
                With docProject
                    .document_project_id = Guid.NewGuid
                    .document_id = doc.document_id
                    .project_id = Guid.Parse(sProjectId)
                    .ol_client_id = doc.ol_client_id
                    .Insert_document_project()
                End With
            End If


            ' During a full scan this is overwritten on each insert, so it ends up holding the id
            ' of the last item saved.
            ViewState("docId") = doc.document_id
            lblUnsavedNode.Visible = False
        Catch ex As Exception

        End Try

    End Sub
#End Region

    ''' <summary>
    ''' After a page-size change, refills the grid the same way the current view was built. That is
    ''' all documents, the filtered root view, or the selected node. The choice is kept in Session,
    ''' and the filter is re-applied when Session says it was on.
    ''' </summary>
    Private Sub ddrowsel_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddrowsel.SelectedIndexChanged

        If chkShowAll.Checked = True Then
            fp_FillGrid("")
        Else
            If Not tvDocuments.SelectedNode Is Nothing Then
                ' Node 0 is the root. Selecting it re-runs the show-all handler only while the
                ' filter is on.
                If tvDocuments.Nodes(0).Selected = True Then
                    If chkUseFilter.Checked Then
                        chkShowAll_CheckedChanged(Nothing, Nothing)
                    End If

                Else
                    tvDocuments_SelectedNodeChanged(Nothing, Nothing)
                End If
            End If
        End If
        Session("Doc_ddrowsel") = ddrowsel.SelectedValue
        If Not Session("Doc_chkUseFilter") Is Nothing AndAlso Boolean.Parse(Session("Doc_chkUseFilter")) = True Then
            chkUseFilter.Checked = Boolean.Parse(Session("Doc_chkUseFilter"))
            If chkUseFilter.Checked Then
                chkUseFilter_CheckedChanged(Nothing, Nothing)
            End If
        End If

    End Sub
#Region "Move Documents"

    ''' <summary>
    ''' Moves either the selected files ("MoveDoc") or one folder into the destination node. Records
    ''' are updated to follow the new disk location, and both source and destination must lie inside
    ''' the project's folder.
    ''' </summary>
    Private Sub fp_MoveDocuments(ByVal docType As String)
        Try
            Dim sourcepath As String
            Dim parentid As String
            Dim projectid As String
            Dim strSQL As String
            projectid = Session("pid").ToString
            Dim documentId As String = hdnDocumentId.Value.Split("^")(0)
            Dim droppath As String = hdnStoreDocPath.Value
            ' Decodes the destination path. Real backslashes are stripped first, so only "*|*"
            ' markers become separators, and URL-decoding runs last. For example,
            ' "*|**|*srv*|*p*|*A" becomes "\\srv\p\A".
            hdnNodePath.Value = hdnNodePath.Value.Replace("\", "")
            hdnNodePath.Value = hdnNodePath.Value.Replace("*|*", "\")
            hdnNodePath.Value = Server.UrlDecode(hdnNodePath.Value)
            ' Each "^"-separated entry is "path*documentId". Empty and separator-only entries are
            ' skipped below.
            Dim arrAllFileId() As String = taSelecedRowsinfo.Value.ToString.Split("^")
            ' What is moved, and where to, stays inside the project's folder.
            Dim strProjectPath As String = Document.DocumentPath(Session("pid"), 0)
            ' The new parent is the document whose stored path equals the destination folder.
            parentid = fp_parentId(hdnNodePath.Value)
            If docType = "MoveDoc" Then

                Dim MyFileInfo As IO.FileInfo
                For Each selectedrow As String In arrAllFileId
                    If selectedrow = "" Or selectedrow = "|" Or selectedrow = "^|^" Then
                        Continue For
                    End If
                    documentId = selectedrow.Split("*")(1)
                    MyFileInfo = New IO.FileInfo(selectedrow.Split("*")(0))
                    ' Skips a row whose source file is gone, or whose source or target falls
                    ' outside the project folder according to fp_IsInsideFolder.
                    If Not MyFileInfo.Exists OrElse strProjectPath = "" OrElse Not fp_IsInsideFolder(strProjectPath, MyFileInfo.FullName) OrElse Not fp_IsInsideFolder(strProjectPath, hdnNodePath.Value & "\" & MyFileInfo.Name) Then
                        Continue For
                    End If
                    If MyFileInfo.Exists Then
                        ' If a file with that name already exists at the destination, MoveTo
                        ' throws. The outer Catch then ends the whole loop, and later rows are not
                        ' moved.
                        MyFileInfo.MoveTo(hdnNodePath.Value & "\" & MyFileInfo.Name)
                        sourcepath = hdnNodePath.Value & "\" & MyFileInfo.Name
                    End If

                    ' The record is updated only after the file has moved, so the stored path
                    ' matches the disk.
                    strSQL = "UPDATE document set parent_id='" & parentid & "', file_unc_path='" & sourcepath.Replace("'", "''") & "' WHERE document_id='" & documentId.Replace("'", "''") & "';"
                    mdlData.gf_ExecuteQuery(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), strSQL)
                Next
            Else
                ' The folder's path is the third "^" field of hdnSelectedMoveFolder.
                Dim strMoveFolder As String = hdnSelectedMoveFolder.Value.Split("^")(2)
                If strProjectPath = "" OrElse Not fp_IsInsideFolder(strProjectPath, strMoveFolder) OrElse Not fp_IsInsideFolder(strProjectPath, hdnNodePath.Value & "\" & New IO.DirectoryInfo(strMoveFolder).Name) Then
                    Exit Sub
                End If
                ' Records are rewritten before the directory moves. fp_MoveFolderwithFiles lists
                ' children from the old location on disk and finds their ids by their old stored
                ' paths.
                fp_MoveFolderwithFiles(parentid, hdnNodePath.Value)
                ' The flag is set when the destination lies inside the source. It is reset here so
                ' that the next move starts clean.
                If ViewState("InvalidMove") = True Then
                    ViewState("InvalidMove") = False
                    Exit Sub
                End If
                Dim MyDirInfo As DirectoryInfo
                MyDirInfo = New IO.DirectoryInfo(hdnSelectedMoveFolder.Value.Split("^")(2))
                If MyDirInfo.Exists Then
                    MyDirInfo.MoveTo(hdnNodePath.Value & "\" & MyDirInfo.Name)
                End If
                tvDocuments.Nodes.Clear()
                fp_PopulateRootLevel()

                tvDocuments_SelectedNodeChanged(Nothing, Nothing)
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Rewrites the stored paths and parents of a folder being moved and of everything beneath it.
    ''' It reads the old tree on disk, which must still be in place.
    ''' </summary>
    Private Sub fp_MoveFolderwithFiles(ByVal parentid As String, ByVal NewUncpath As String)
        Try
            Dim projectid As String
            Dim documentId As String
            Dim strSQL As String
            projectid = Session("pid").ToString
            Dim MyDirInfo As DirectoryInfo
            MyDirInfo = New IO.DirectoryInfo(hdnSelectedMoveFolder.Value.Split("^")(2))
            If MyDirInfo.Exists Then
                Dim NewMoveDirectory As DirectoryInfo
                NewMoveDirectory = New IO.DirectoryInfo(NewUncpath)

                ' Rejects a destination whose full path contains the source path. For example,
                ' moving \\srv\p\A into \\srv\p\A\B sets InvalidMove and shows an alert.
                If NewMoveDirectory.FullName.Contains(MyDirInfo.FullName) Then
                    ViewState("InvalidMove") = True
                    ScriptManager.RegisterStartupScript(Me, Me.GetType(), "validateDir", "alert('Either source and destination are same or you cannot move a parent folder in a child folder!')", True)
                    Exit Sub
                End If

                ' The folder's id is found by its old path, since its record has not changed yet.
                documentId = Document.gf_GetIdFromPath(MyDirInfo.FullName, projectid)
                Dim newfoldersource As String = NewUncpath & "\" & MyDirInfo.Name
                strSQL = "UPDATE document set parent_id='" & parentid & "', file_unc_path='" & newfoldersource.Replace("'", "''") & "' WHERE document_id='" & documentId & "';"

                mdlData.gf_ExecuteQuery(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), strSQL)

                ' fp_movefiles computes the files' parent from newfoldersource. The folder's own
                ' record was rewritten just above, so that lookup finds it.
                fp_movefiles(MyDirInfo.FullName, fp_parentId(MyDirInfo.FullName), newfoldersource)

                fp_MoveSubFolderwithFiles(MyDirInfo.FullName, (fp_parentId(newfoldersource)), newfoldersource)

            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Handles each direct subfolder of a moved folder. Each record is rewritten first, so the
    ''' lookups that follow find its id by the new path, and then its files and deeper folders are
    ''' processed.
    ''' </summary>
    Private Sub fp_MoveSubFolderwithFiles(ByVal fromPath As String, ByVal parentid As String, ByVal NewUncpath As String)

        Try
            Dim projectid As String
            Dim documentId As String
            Dim strSQL As String
            Dim newfoldersource As String
            projectid = Session("pid").ToString
            Dim MyDirInfo As DirectoryInfo
            MyDirInfo = New IO.DirectoryInfo(fromPath)
            Dim dir As DirectoryInfo
            For Each dir In MyDirInfo.GetDirectories

                documentId = Document.gf_GetIdFromPath(dir.FullName, projectid)
                newfoldersource = NewUncpath & "\" & dir.Name
                strSQL = "UPDATE document set parent_id='" & parentid & "', file_unc_path='" & newfoldersource.Replace("'", "''") & "' WHERE document_id='" & documentId & "';"

                mdlData.gf_ExecuteQuery(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), strSQL)

                fp_movefiles(dir.FullName, fp_parentId(newfoldersource), newfoldersource)
                fp_MoveSubChildFolderwithFiles(dir.FullName, fp_parentId(newfoldersource), newfoldersource)
            Next
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Same steps one level further down, repeated recursively. The parentid argument is recomputed
    ''' from NewUncpath for every subfolder rather than taken from the caller.
    ''' </summary>
    Private Sub fp_MoveSubChildFolderwithFiles(ByVal fromPath As String, ByVal parentid As String, ByVal NewUncpath As String)

        Try
            Dim projectid As String
            Dim documentId As String
            Dim strSQL As String
            Dim newfoldersource As String
            projectid = Session("pid").ToString
            Dim MyDirInfo As DirectoryInfo
            MyDirInfo = New IO.DirectoryInfo(fromPath)
            Dim dir As DirectoryInfo
            For Each dir In MyDirInfo.GetDirectories

                documentId = Document.gf_GetIdFromPath(dir.FullName, projectid)
                parentid = fp_parentId(NewUncpath)
                newfoldersource = NewUncpath & "\" & dir.Name
                strSQL = "UPDATE document set parent_id='" & parentid & "', file_unc_path='" & newfoldersource.Replace("'", "''") & "' WHERE document_id='" & documentId & "';"

                mdlData.gf_ExecuteQuery(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), strSQL)

                fp_movefiles(dir.FullName, fp_parentId(newfoldersource), newfoldersource)
                fp_MoveSubChildFolderwithFiles(dir.FullName, fp_parentId(newfoldersource), newfoldersource)
            Next
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Updates only the records for the files in dirPath, not the files themselves. The physical
    ''' files travel with the directory move in fp_MoveDocuments. Each file's id comes from its old
    ''' path, and its parent is looked up from the already rewritten NewUncpath, so the parentid
    ''' argument is replaced.
    ''' </summary>
    Private Sub fp_movefiles(ByVal dirPath As String, ByVal parentid As String, ByVal NewUncpath As String)
        Try
            Dim projectid As String
            Dim FileInfoDB As String
            projectid = Session("pid").ToString
            Dim dirinfo As New DirectoryInfo(dirPath)
            Dim fileInfo As FileInfo
            For Each fileInfo In dirinfo.GetFiles
                If fileInfo.Exists Then
                    parentid = fp_parentId(NewUncpath)
                    Dim newfileuncpath As String = NewUncpath & "\" & fileInfo.Name
                    Dim fileId As String = Document.gf_GetIdFromPath(dirPath & "\" & fileInfo.Name, projectid)
                    FileInfoDB = "UPDATE document set parent_id='" & parentid & "', file_unc_path='" & newfileuncpath.Replace("'", "''") & "' WHERE document_id='" & fileId & "';"
                    mdlData.gf_ExecuteQuery(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), FileInfoDB)
                End If
            Next

        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Finds the document in this project, by clc_project_id, whose stored path equals ppath
    ''' exactly. On an exception the Boolean False is returned, which converts to the text "False".
    ''' </summary>
    Private Function fp_parentId(ByVal ppath As String) As String
        Try
            Dim projectid As String
            Dim p_id As String
            projectid = Session("pid").ToString
            p_id = "select document_id from document where file_unc_path='" & ppath.Replace("'", "''") & "' and clc_project_id='" & projectid & "';"
            p_id = mdlData.gf_ExecuteQueryScalar(p_id, CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
            Return p_id
        Catch ex As Exception
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Resets to the first page when the current index passes the page count, or when everything
    ''' fits on one page. For example, with 40 records and 15 per page, 40/15 = 2.67, so index 3
    ''' resets and index 2 stays. With 10 records, the index always resets.
    ''' </summary>
    Private Sub fp_handleGridPaging(ByVal totRecords As Integer)
        Try
            Dim PageValue As Integer
            PageValue = ddrowsel.SelectedValue
            If grid.CurrentPageIndex > (totRecords / PageValue) Or totRecords <= PageValue Then
                grid.CurrentPageIndex = 0
            End If

        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Deletes only the physical file, and only when it exists. The grid is then refilled by the
    ''' same view rules as a page-size change.
    ''' </summary>
    Private Sub fp_deleteRedDocs(ByVal docpath As String)
        Try
            If docpath = "" Then
                Exit Sub
            End If

            Dim MyFileInfo As New IO.FileInfo(docpath)
            If MyFileInfo.Exists Then
                MyFileInfo.Delete()
                If Not tvDocuments.SelectedNode Is Nothing Then
                    If tvDocuments.Nodes(0).Selected = True Then
                        If chkUseFilter.Checked Then
                            ff_HandleFilters()
                        Else
                            fp_FillGrid("")
                        End If

                    Else
                        tvDocuments_SelectedNodeChanged(Nothing, Nothing)
                    End If
                End If
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Refreshes the sort order, then asks the client script to show the total, passing a fixed 15.
    ''' </summary>
    Private Sub fp_setGridtotalRecords(ByVal totalrec As Single)
        Try
            fp_getGridSortOrder()
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "Tot", "gf_SetGridTotalRecords('grid', " & totalrec & ", 15)", True)

        Catch ex As Exception

        End Try
    End Sub

#End Region

End Class
