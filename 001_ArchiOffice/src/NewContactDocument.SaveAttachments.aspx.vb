Imports System.Data
Imports System.Data.SqlClient
Imports System.IO
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Partial Public Class NewContactDocument
    Inherits System.Web.UI.Page

#Region " fp_AttachFiles "
    Private Sub fp_AttachFiles()
        Dim dir As DirectoryInfo
        Dim TempDirectory As String
        Try

            ' A value of ".|" counts as no project, the same as an empty value, so both fall
            ' through to the contact-based folder.
            If Hidden_Project_Number.Value <> "" And Hidden_Project_Number.Value <> ".|" Then
                TempDirectory = Document.DocumentPath(Hidden_Project_Number.Value, 0) & "_Temp/"
            Else
                ' CType of a missing session entry gives Nothing, and in VB Nothing compares equal
                ' to "", so a missing ContactId also ends in the "Project field is empty" alert.
                Dim contactId As String = CType(Session("ContactId"), String)
                If contactId <> "" Then
                    ' For example, ContactId "42" gives the kind-2 document path followed by
                    ' "C42/_Temp/", so each contact gets its own staging folder.
                    TempDirectory = Document.DocumentPath(Hidden_Project_Number.Value, 2) + "C" + contactId + "/" + "_Temp/"
                Else
                    Alert.Show("Project field is empty")
                    Exit Sub
                End If

            End If


            ' Slashes become backslashes here, so the ViewState("TempDoc") value stored below and
            ' every path built from it use backslashes, including the trailing one.
            TempDirectory = TempDirectory.Replace("/", "\")
            ' An existing temp folder is deleted with its contents and created again, so it holds
            ' only this upload; Save_AttachmentDocument later processes every file found in it.
            If System.IO.Directory.Exists(TempDirectory) Then
                Directory.Delete(TempDirectory, True)
                System.IO.Directory.CreateDirectory(TempDirectory)
            Else
                System.IO.Directory.CreateDirectory(TempDirectory)
            End If
            dir = New DirectoryInfo(TempDirectory)
            Try
                ' A failure to set permissions is ignored, and the attach goes on with the folder
                ' as created.
                gp_ApplyFolderPermission(dir)
            Catch ex As Exception
            End Try


            ' The page is marked "Saved" before the upload is checked, so the flag is set even
            ' when the empty-file alert below ends the method.
            hdnUnsaved.Value = "Saved"

            ' If no option is selected, SelectedItem is Nothing and this line throws, which ends
            ' in the outer "Unable to attach" alert.
            Dim optSelectedItem As String = rb_attachfolders.SelectedItem.Text
            If optSelectedItem = "Move File" Then

                ' By this point the temp folder has already been emptied, so an empty selection
                ' also leaves the folder empty.
                If fileUploaddocument IsNot Nothing AndAlso fileUploaddocument.FileName.ToString() = "" Then
                    Alert.Show("Please select a file.")
                    Exit Sub
                End If

                ' The upload is stored under its client file name directly inside the temp folder;
                ' TempDirectory already ends with a separator.
                fileUploaddocument.SaveAs(TempDirectory + fileUploaddocument.FileName)
                ' With a client date in the session only its date part is shown; otherwise the
                ' server's current date and time are used.
                If Not (Session("ClientDate") Is Nothing) Then
                    txt_date.Text = Session("ClientDate").Date
                Else
                    txt_date.Text = System.DateTime.Now
                End If
                ' This title is replaced further down, where it is rebuilt from the bare file name
                ' without its extension.
                txt_title.Text = fileUploaddocument.PostedFile.FileName
                fileUploaddocument.PostedFile.InputStream.Dispose()
                gp_ApplyFolderFilePermission(TempDirectory + fileUploaddocument.FileName)

                'This condition is used in the case of firefox for properties fetching

                If System.IO.File.Exists(TempDirectory + "/" + fileUploaddocument.FileName) Then
                    ' This full path does not last: txt_pathdesc is set again below to the file
                    ' name alone.
                    txt_pathdesc.Text = TempDirectory + fileUploaddocument.FileName
                    btn_view.Enabled = True
                End If
            ElseIf optSelectedItem = "Move Folder" Then

            ElseIf optSelectedItem = "Duplicate File" Then
                ' Unlike "Move File", this branch has no empty-name check and does not fill the
                ' date or title fields before the common steps below.
                fileUploaddocument.SaveAs(TempDirectory + fileUploaddocument.FileName)
            ElseIf optSelectedItem = "Duplicate Folder" Then

            ElseIf optSelectedItem = "Link File" Then

            ElseIf optSelectedItem = "Link Folder" Then

            End If
            ' txt_pathdesc keeps only the file name; downLoadFile rebuilds the full path by
            ' joining it to ViewState("TempDoc").
            txt_pathdesc.Text = fileUploaddocument.FileName
            btn_view.Enabled = True
            ' ViewState("TempDoc") carries the staging folder across postbacks to downLoadFile and
            ' Save_AttachmentDocument.
            ViewState("TempDoc") = TempDirectory.ToString

            Dim strExt As String = ""
            strExt = Path.GetExtension(txt_pathdesc.Text)
            ' Replace removes every occurrence of the extension, not only the last one. For
            ' example, "plan.pdf" gives "plan", and "a.pdf.pdf" gives "a".
            txt_title.Text = If(strExt = "", txt_pathdesc.Text, txt_pathdesc.Text.Replace(strExt, ""))
            txt_filter.Text = ""
        Catch ex As Exception
            ' Any failure in the steps above, including saving the upload, ends in this single
            ' alert.
            Alert.Show("Unable to attach the selected file.")
        End Try
    End Sub
#End Region

#Region "Download"
    ''' <summary>
    ''' Serves the staged file back to the user by joining the temp folder and the file name,
    ''' checking that the result stays inside the temp folder, and passing it to gf_DownloadFile.
    ''' Any failure ends silently.
    ''' </summary>
    Private Sub downLoadFile()
        Try

            If txt_pathdesc.Text.Trim = "" Then
                Exit Sub
            End If
            Dim tempDir As String = CType(ViewState("TempDoc"), String)
            ' For example, "D:\X\_Temp\" joined with "plan.pdf" gives "D:\X\_Temp\plan.pdf".
            Dim docPath As String = tempDir & txt_pathdesc.Text
            If docPath <> "" Then
                docPath = docPath.Replace("/", "\")
                docPath = docPath.Replace("\\", "\")
                ' A name holding "..\" would resolve outside the temp folder; such a path is
                ' refused here, and no download starts.
                If Not fp_IsInsideFolder(docPath, tempDir) Then
                    Exit Sub
                End If
                Document.gf_DownloadFile(Me, docPath, "")
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when pPath resolves under pBaseFolder, with an empty base taken as the
    ''' current directory. GetFullPath resolves "..", so "D:\X\_Temp\..\a.txt" becomes "D:\X\a.txt"
    ''' and fails for base "D:\X\_Temp".
    ''' </summary>
    Private Function fp_IsInsideFolder(ByVal pPath As String, ByVal pBaseFolder As String) As Boolean
        Dim baseFull As String = If(String.IsNullOrEmpty(pBaseFolder), Directory.GetCurrentDirectory(), pBaseFolder)
        baseFull = Path.GetFullPath(baseFull.Replace("/", "\").Replace("\\", "\"))
        ' The trailing separator keeps sibling names from matching. For example, base "D:\X\_Temp"
        ' must not accept "D:\X\_Temp2\a.txt".
        If Not baseFull.EndsWith(Path.DirectorySeparatorChar.ToString()) Then
            baseFull &= Path.DirectorySeparatorChar.ToString()
        End If
        ' The comparison ignores case, as Windows paths do.
        Return Path.GetFullPath(pPath).StartsWith(baseFull, StringComparison.OrdinalIgnoreCase)
    End Function
#End Region

#Region "Save document File/Folder"
    ''' <summary>
    ''' Moves the staged upload, or the chosen source at hdnAttachmentDocPath, into the target
    ''' folder according to docType, then removes the temp folder and asks the client to open the
    ''' last recorded path. Each copied or linked item gets its own document row through the insert
    ''' helpers.
    ''' </summary>
    Private Sub Save_AttachmentDocument(ByVal docType As String)
        Try
            ' The project's root (it has no folder path; none is sent either when no folder is picked) is no folder to save in: the folder tree is shown again.
            If (tvProjectStructure.SelectedNode IsNot Nothing AndAlso tvProjectStructure.Nodes(0).Selected) OrElse (ViewState("TVProjectNodePath") IsNot Nothing AndAlso ViewState("TVProjectNodePath").ToString = "") Then
                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "opendialog", "reOpenDocStructureDialog();", True)
                Exit Sub
            End If
            Dim newPath As String
            ' The target is the selected tree node's folder when one was stored; otherwise it is
            ' the contact's own folder, "C" plus the contact id under the kind-2 path, which is
            ' created with permissions on first use.
            If ViewState("TVProjectNodePath") IsNot Nothing Then
                newPath = ViewState("TVProjectNodePath")
            Else
                newPath = Document.DocumentPath("", 2) & "C" & Session("contactid")
                newPath = newPath.Replace("/", "\")
                If Not (System.IO.Directory.Exists(newPath)) Then
                    System.IO.Directory.CreateDirectory(newPath)
                    Dim dir As New DirectoryInfo(newPath)
                    gp_ApplyFolderPermission(dir)
                End If
            End If
            Dim DocumentClass As New Document
            Select Case docType
                Case "Move File"
                    ' Every file in the temp folder is copied over any file of the same name in
                    ' the target, recorded, and then removed from the temp folder, but only once
                    ' the copy is found at the destination.
                    Dim docPaths() As String = Directory.GetFiles(ViewState("TempDoc"))
                    For i = 0 To docPaths.Length - 1
                        Dim TempDocFile As FileInfo = New FileInfo(docPaths(i))
                        Dim tempDesPath As String
                        tempDesPath = newPath & "/" & TempDocFile.Name
                        TempDocFile.CopyTo(tempDesPath, True)
                        Dim creatinDate As Date
                        If Not (Session("ClientDate") Is Nothing) Then
                            creatinDate = Session("ClientDate").Date
                        Else
                            creatinDate = System.DateTime.Now
                        End If

                        ' The folder and the name are passed separately, and
                        ' InsertAttachMentDocument builds the stored backslash path itself.
                        ' Because it rethrows, a failed insert stops the loop and leads to the
                        ' "Unable to save" alert.
                        InsertAttachMentDocument(TempDocFile.Name, creatinDate, newPath, "File", tempDesPath)
                        If System.IO.File.Exists(tempDesPath) Then
                            System.IO.File.Delete(ViewState("TempDoc") + "/" + TempDocFile.Name)
                        End If
                    Next
                    txt_pathdesc.Text = newPath & "/" & fileUploaddocument.FileName
                    btn_view.Enabled = True
                Case "Move Folder"
                    ' The source folder is deleted only when fp_SaveAttachDocs reports success,
                    ' which gives the move semantics; on failure the source stays in place.
                    If fp_SaveAttachDocs(newPath) Then
                        System.IO.Directory.Delete(hdnAttachmentDocPath.Value, True)
                    End If
                Case "Duplicate File"
                    ' After the first file is copied and recorded, the whole temp folder is
                    ' deleted and the loop exits, so one file is handled per save. That file
                    ' passes its creation time, which InsertAttachMentDocument uses only when
                    ' hdnDateoption is "1".
                    Dim docPaths() As String = Directory.GetFiles(ViewState("TempDoc"))
                    For i = 0 To docPaths.Length - 1
                        Dim TempDocFile As FileInfo = New FileInfo(docPaths(i))
                        Dim tempDesPath As String
                        tempDesPath = newPath & "/" & TempDocFile.Name
                        TempDocFile.CopyTo(tempDesPath, True)
                        InsertAttachMentDocument(TempDocFile.Name, TempDocFile.CreationTime, newPath, "File", tempDesPath)
                        If System.IO.Directory.Exists(ViewState("TempDoc")) Then
                            System.IO.Directory.Delete(ViewState("TempDoc"), True)
                            Exit For
                        End If
                    Next


                    txt_pathdesc.Text = newPath & "/" & fileUploaddocument.FileName
                    btn_view.Enabled = True
                Case "Duplicate Folder"
                    fp_SaveAttachDocs(newPath)
                Case "Link File"
                    ' FileInfo.Exists is False for a directory path, so a folder chosen under
                    ' "Link File" gets the alert.
                    Dim TempDocFile As FileInfo = New FileInfo(hdnAttachmentDocPath.Value)
                    If Not TempDocFile.Exists Then
                        Alert.Show("Selected file does not exist or you are trying to link a folder")
                        Exit Sub
                    Else
                        fp_SaveLinkFileFolder(newPath, hdnAttachmentDocPath.Value, "File")
                    End If

                Case "Link Folder"
                    ' Unlike "Link File", no existence check is made here before the link is
                    ' recorded.
                    fp_SaveLinkFileFolder(newPath, hdnAttachmentDocPath.Value, "Folder")

            End Select

            ' The temp folder is removed after every branch that did not already delete it, so
            ' each attach starts again from fp_AttachFiles.
            If System.IO.Directory.Exists(ViewState("TempDoc")) Then
                Directory.Delete(ViewState("TempDoc"), True)
            End If
            Dim strFilePath As String
            ' hdnFileUncPath holds the path of the last row inserted during this save. It is
            ' escaped here so it can sit inside the single-quoted script literal, and any error on
            ' the client is caught by the script's own try.
            strFilePath = HttpUtility.JavaScriptStringEncode(hdnFileUncPath.Value)

            ClientScript.RegisterStartupScript(Me.Page.GetType(), "stropenApplet", "<script>try{gf_LaunchDoc('" & strFilePath & "')}catch(e){}</script>")
        Catch ex As Exception
            Alert.Show("Unable to save the document.")
        End Try
    End Sub
#End Region

#Region "Save attach document"
    ''' <summary>
    ''' Copies the folder at hdnAttachmentDocPath into fileUncPath as a subfolder of the same name
    ''' and records the folder, its files and, through getSubFolders, every deeper level. It returns
    ''' False for a rejected name or any exception. With pIsFile set, only the row is recorded and
    ''' nothing is copied.
    ''' </summary>
    Private Function fp_SaveAttachDocs(ByVal fileUncPath As String, Optional ByVal pIsFile As Boolean = False) As Boolean
        Try
            Dim dirInfo As New DirectoryInfo(hdnAttachmentDocPath.Value)
            Dim docType, orgName As String
            Dim creationDate As Date
            orgName = dirInfo.Name
            creationDate = dirInfo.CreationTime
            docType = "Folder"
            ' DirectoryInfo.Name of a drive root such as "C:\" keeps the colon, so a whole drive
            ' is rejected before anything is recorded.
            If dirInfo.Name.Contains(":") Then
                Return False
            End If

            If pIsFile Then
                docType = "File"
            End If
            ' The folder row is written before its children. Child rows find their parent_id by
            ' looking up exactly this row's stored path.
            InsertAttachMentDocument(orgName, creationDate, fileUncPath, docType, dirInfo.FullName)
            If docType = "File" Then

            ElseIf docType = "Folder" Then

                Directory.CreateDirectory(fileUncPath + "\" + orgName)
                Dim DatesSubDir As New DirectoryInfo(fileUncPath + "\" + orgName)
                gp_ApplyFolderPermission(DatesSubDir)
                ' Only the top-level files are handled here. Each one is recorded and then copied,
                ' overwriting any existing file, while subfolders are left to getSubFolders.
                Dim docPaths() As String = Directory.GetFiles(hdnAttachmentDocPath.Value)
                For i = 0 To docPaths.Length - 1
                    Dim TempDocFile As FileInfo = New FileInfo(docPaths(i))
                    InsertAttachMentDocument(TempDocFile.Name, TempDocFile.CreationTime, fileUncPath + "\" + orgName, "File", TempDocFile.FullName)
                    TempDocFile.CopyTo(fileUncPath & "\" & orgName & "\" & TempDocFile.Name, True)
                Next
                ' getSubFolders rethrows, so a failure deep in the tree makes this function return
                ' False. Items already copied and recorded stay, and "Move Folder" then keeps the
                ' source.
                getSubFolders(dirInfo.Name, DatesSubDir.FullName, hdnAttachmentDocPath.Value)
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Records a link to an existing file or folder without copying it, after checking the
    ''' "link_files" right. The name and creation time come from hdnAttachmentDocPath, the same
    ''' value the callers pass as pLinkedPath. Any exception is ignored.
    ''' </summary>
    Private Sub fp_SaveLinkFileFolder(ByVal pParentPath As String, ByVal pLinkedPath As String, ByVal pType As String)
        Try

            If Not LorleNia.Security.gf_GetOneSecurity(LorleNia.Security.SecModules.Documents, "link_files") Then
                Alert.Show("You do not have the Permission for the following \n Documents - Link Files\\Folders")
                Exit Sub
            End If

            Dim DirInfo As New DirectoryInfo(hdnAttachmentDocPath.Value)
            Dim docType As String = pType
            Dim orgName As String = DirInfo.Name
            Dim creationDate As Date = DirInfo.CreationTime

            ' A drive root is rejected here without any message.
            If DirInfo.Name.Contains(":") Then
                Exit Sub
            Else
                fp_SaveLinkeddocs(orgName, creationDate, pLinkedPath, pParentPath, docType, DirInfo.FullName)
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Builds a document row that points at the linked path itself, flagged is_link = 1, then links
    ''' it to the project and the contact. Any exception leaves whatever was written before it, and
    ''' no message is shown.
    ''' </summary>
    Private Sub fp_SaveLinkeddocs(ByVal docName As String, ByVal docDate As Date, ByVal fileUncPath As String, ByVal parentPath As String, ByVal docType As String, ByVal docFullName As String)
        Try


            Dim docId As Guid
            Dim projId As String = ""
            ' "|." means no project; any other value takes the text before the first "|", so an
            ' empty value also gives no project id.
            If Hidden_Project_Name.Value <> "|." Then
                projId = Hidden_Project_Name.Value.Split("|")(0)
            End If
            If Not LorleNia.Security.gf_GetOneSecurity(LorleNia.Security.SecModules.Documents, "link_files") Then
                Alert.Show("You do not have the Permission for the following \n Documents - Link Files\\Folders")
                Exit Sub
            End If

            Dim document11 As New Document
            With document11
                .document_id = Guid.NewGuid
                .file_name = docName
                ' This only makes sure the radio list shows a selection; the date rule itself is
                ' read from hdnDateoption.
                If rd_Dateoption.SelectedItem Is Nothing Then
                    rd_Dateoption.Items(0).Selected = True
                End If
                ' "1" takes the source's creation date. "0", an empty value and any other value
                ' take today, which is the client date when one is set and otherwise the server's
                ' current time.
                If hdnDateoption.Value = "0" Or hdnDateoption.Value = "" Then
                    If Not (Session("ClientDate") Is Nothing) Then
                        .document_date = Session("ClientDate").Date
                    Else
                        .document_date = System.DateTime.Now
                    End If

                ElseIf hdnDateoption.Value = "1" Then
                    .document_date = docDate
                Else
                    If Not (Session("ClientDate") Is Nothing) Then
                        .document_date = Session("ClientDate").Date
                    Else
                        .document_date = System.DateTime.Now
                    End If
                End If
                .modify_date = System.IO.File.GetLastWriteTime(fileUncPath)
                .create_date = Date.Now
                .description = txt_Description.Text
                .title = docName

                Dim strfileUncPath As String = fileUncPath
                If projId <> "" Then
                    ' The parent is the document of this project whose stored path equals the
                    ' target folder, with slashes turned into backslashes and quotes doubled.
                    ' Guid.Parse throws if projId is not a GUID, which ends the save silently.
                    Dim strQuery As String = "SELECT d.document_id  FROM document d INNER JOIN document_project dp on d.document_id=dp.document_id WHERE dp.project_id='" & Guid.Parse(projId).ToString() & "' AND d.file_unc_path='" & parentPath.Replace("/", "\").Replace("'", "''") & "';"
                    Dim parentId As String = mdlData.gf_ExecuteQueryScalar(strQuery, DirectCast(HttpContext.Current.Session("cnGlobal"), SqlConnection))
                    ' When no parent row matches, parent_id is left unset.
                    If parentId <> "" Then
                        .parent_id = Guid.Parse(parentId)
                    End If
                    .clc_project_id = Guid.Parse(projId)
                    .clc_project_number = txt_Project_Number.Text.Trim
                    .clc_project_name = txt_Project_Name.Text.Trim
                End If
                .ol_client_id = 1
                .last_viewed_by_id = Guid.Parse(Session("gs_user_id"))
                If Not (Session("ClientDate") Is Nothing) Then
                    .last_viewed_date = Session("ClientDate").Date
                Else
                    .last_viewed_date = System.DateTime.Now
                End If

                .created_by_id = Guid.Parse(Session("gs_user_id"))
                .modified_by_id = Guid.Parse(Session("gs_user_id"))
                .document_status = "Active"
                ' Both path fields store the linked location itself, and hdnFileUncPath takes it
                ' so that Save_AttachmentDocument can launch it.
                .doc_path = strfileUncPath.Replace("/", "\")
                .file_name = docName
                .file_unc_path = strfileUncPath.Replace("/", "\")
                hdnFileUncPath.Value = .file_unc_path
                .is_link = 1
                Dim docTypeId As String
                ' Folders get the "Folder" type. Files are typed by the text after the last dot,
                ' so "plan.v2.pdf" gives "pdf", and a name with no dot is passed whole.
                If docType = "Folder" Then
                    .is_folder = 1
                    docTypeId = pref_document_type.gf_GetDocType(docType, True)
                Else
                    Dim strFileExtension As String = Path.GetExtension(fileUncPath)
                    .clc_file_ext = strFileExtension
                    If docName.Contains(".") Then
                        docTypeId = pref_document_type.gf_GetDocType(docName.Substring(docName.LastIndexOf(".") + 1), False)
                    Else
                        docTypeId = pref_document_type.gf_GetDocType(docName, False)
                    End If
                End If

                ' An empty type id is stored as Guid.Empty. Otherwise the type's ext_type and icon
                ' are read, and an empty result table makes Rows(0) throw, so no row is inserted.
                If docTypeId <> "" Then
                    .clc_file_type_id = Guid.Parse(docTypeId)
                    Dim query As String = "SELECT  ext_type,clc_image_scaled from pref_document_type where pref_document_type_id='" & .clc_file_type_id.ToString & "';"

                    Dim oDS As DataTable
                    oDS = New DataTable
                    oDS = gf_GetDataTable2(DirectCast(HttpContext.Current.Session("cnGlobal"), SqlConnection), query)

                    If Not (oDS Is Nothing) Then
                        .clc_file_type = oDS.Rows(0)("ext_type")
                        .clc_file_type_icon = oDS.Rows(0)("clc_image_scaled").ToString
                    End If
                Else
                    .clc_file_type_id = Guid.Empty
                End If

                If docType = "Folder" Then
                    .is_folder = 1
                Else
                    .is_folder = 0
                End If
                ' The document row is inserted before the document_project row, so a failure in
                ' the second insert leaves the document without its project link.
                .Insert_document()

            End With
            If projId <> "" Then
                Dim document_project1 As New document_project
                With document_project1
                    .document_project_id = Guid.NewGuid
                    .document_id = document11.document_id
                    .project_id = Guid.Parse(projId)
                    .ol_client_id = document11.ol_client_id
                    .Insert_document_project()
                End With
            End If

            ' The new id is kept in ViewState("docId") before AssignDocumentContact runs.
            ViewState("docId") = document11.document_id
            AssignDocumentContact()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Records a copied file or folder, flagged is_link = 0, at fileUncPath joined with docName.
    ''' For example, "D:/P/Docs" with "a.pdf" gives "D:\P\Docs\a.pdf". The modify date comes from
    ''' the source at docFullName. Unlike fp_SaveLinkeddocs, exceptions are rethrown to the caller.
    ''' </summary>
    Private Sub InsertAttachMentDocument(ByVal docName As String, ByVal docDate As Date, ByVal fileUncPath As String, ByVal docType As String, ByVal docFullName As String)
        Try

            Dim docId As Guid
            Dim projId As String = ""
            If Hidden_Project_Name.Value <> "|." Then
                projId = Hidden_Project_Name.Value.Split("|")(0)
            End If

            Dim document11 As New Document
            With document11
                .document_id = Guid.NewGuid
                .file_name = docName
                If rd_Dateoption.SelectedItem Is Nothing Then
                    rd_Dateoption.Items(0).Selected = True
                End If
                ' Only "1" uses docDate; "0", an empty value and any other value give today.
                If hdnDateoption.Value = "0" Then
                    If Not (Session("ClientDate") Is Nothing) Then
                        .document_date = Session("ClientDate").Date
                    Else
                        .document_date = System.DateTime.Now
                    End If
                ElseIf hdnDateoption.Value = "1" Then
                    .document_date = docDate
                Else
                    If Not (Session("ClientDate") Is Nothing) Then
                        .document_date = Session("ClientDate").Date
                    Else
                        .document_date = System.DateTime.Now
                    End If
                End If
                .create_date = Date.Now
                .modify_date = System.IO.File.GetLastWriteTime(docFullName)
                .description = txt_Description.Text
                .title = docName
                Dim strfileUncPath As String = fileUncPath + "/" + docName

                strfileUncPath = strfileUncPath.Replace("/", "\")
                If projId <> "" Then

                    ' The parent is looked up by the folder path alone, so nested items connect
                    ' only when their folder's row was inserted first, as fp_SaveAttachDocs and
                    ' getSubFolders do.
                    Dim strQuery As String = "SELECT d.document_id  FROM document d INNER JOIN document_project dp on d.document_id=dp.document_id WHERE dp.project_id='" & Guid.Parse(projId).ToString() & "' AND d.file_unc_path='" & fileUncPath.Replace("/", "\").Replace("'", "''") & "';"
                    Dim parentId As String = mdlData.gf_ExecuteQueryScalar(strQuery, DirectCast(HttpContext.Current.Session("cnGlobal"), SqlConnection))
                    If parentId <> "" Then
                        .parent_id = Guid.Parse(parentId)
                    End If
                    .clc_project_id = Guid.Parse(projId)
                    .clc_project_number = txt_Project_Number.Text.Trim
                    .clc_project_name = txt_Project_Name.Text.Trim
                End If
                .ol_client_id = 1
                .last_viewed_by_id = Guid.Parse(Session("gs_user_id"))
                If Not (Session("ClientDate") Is Nothing) Then
                    .last_viewed_date = Session("ClientDate").Date
                Else
                    .last_viewed_date = System.DateTime.Now
                End If

                .created_by_id = Guid.Parse(Session("gs_user_id"))
                .modified_by_id = Guid.Parse(Session("gs_user_id"))
                .document_status = "Active"
                .doc_path = strfileUncPath
                .file_name = docName
                .file_unc_path = strfileUncPath
                ' In loops, hdnFileUncPath ends up holding the last item recorded.
                hdnFileUncPath.Value = .file_unc_path
                .is_link = 0
                Dim docTypeId As String
                If docType = "Folder" Then
                    docTypeId = pref_document_type.gf_GetDocType(docType, True)
                Else
                    Dim strFileExtension As String = Path.GetExtension(docFullName)
                    .clc_file_ext = strFileExtension
                    If docName.Contains(".") Then
                        docTypeId = pref_document_type.gf_GetDocType(docName.Substring(docName.LastIndexOf(".") + 1), False)
                    Else
                        docTypeId = pref_document_type.gf_GetDocType(docName, False)
                    End If
                End If
                ' As in fp_SaveLinkeddocs, a type id with no matching pref_document_type row makes
                ' Rows(0) throw. Here that exception goes on to the caller.
                If docTypeId <> "" Then
                    .clc_file_type_id = Guid.Parse(docTypeId)
                    Dim query As String = "SELECT  ext_type,clc_image_scaled from pref_document_type where pref_document_type_id='" & .clc_file_type_id.ToString & "';"

                    Dim oDS As DataTable
                    oDS = New DataTable
                    oDS = gf_GetDataTable2(DirectCast(HttpContext.Current.Session("cnGlobal"), SqlConnection), query)

                    If Not (oDS Is Nothing) Then
                        .clc_file_type = oDS.Rows(0)("ext_type")
                        .clc_file_type_icon = oDS.Rows(0)("clc_image_scaled").ToString
                    End If
                Else
                    .clc_file_type_id = Guid.Empty
                End If

                If docType = "Folder" Then
                    .is_folder = 1
                Else
                    .is_folder = 0
                End If
                ' The document row is written before the project link. The caller's copy may come
                ' before or after this insert, depending on the branch.
                .Insert_document()

            End With
            If projId <> "" Then
                Dim document_project1 As New document_project
                With document_project1
                    .document_project_id = Guid.NewGuid
                    .document_id = document11.document_id
                    .project_id = Guid.Parse(projId)
                    .ol_client_id = document11.ol_client_id
                    .Insert_document_project()
                End With
            End If

            ViewState("docId") = document11.document_id
            AssignDocumentContact()
        Catch ex As Exception
            ' Rethrowing lets fp_SaveAttachDocs return False and lets Save_AttachmentDocument show
            ' its alert.
            Throw
        End Try
    End Sub

#End Region
End Class
