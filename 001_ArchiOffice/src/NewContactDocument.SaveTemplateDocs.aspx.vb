' Creates new document records from templates and copies each template file into a project or
' contact folder, with a helper that mirrors a whole folder tree. fp_SaveFileAllDocument finds the
' template by the UNC path on the node selected in tv, and fp_SaveFileQuickDocument finds it by
' the id on the node selected in tv_quickdocs. Both check restriction and per-project uniqueness,
' fill one Document, build the target path under the base folder kept in ViewState, refuse targets
' outside that folder, insert the record, copy the file, optionally replace merge fields and link
' the document to the project and contact. They share the ViewState keys contactDocPath,
' TVProjectNodePath, docId and defaultcontactId, and the Session values cnGlobal, gs_user_id and
' ClientDate. Any failure in either save path only shows lblDocIsUnsaved.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Security.Permissions
Imports System.Data
Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports System.IO
Imports System.Drawing.Color
Imports System.Web.HttpServerUtility
Imports System.Collections.Generic
Imports System.Web.UI.Page
Imports System.Exception
Partial Class NewContactDocument
    Inherits System.Web.UI.Page

    ' Procedure to create the sub folders and documents under the folder
    Private Sub getSubFolders(dirs As String, fileUncPath As String, orignialPath As String)
        ' Works depth-first: for each child directory of orignialPath it records the folder,
        ' creates it under fileUncPath, applies permissions, copies that folder's files, then
        ' recurses with the new folder as destination and the source child as origin. Files lying
        ' directly in orignialPath are not copied here.
        Try
            Dim childFolder1 As IO.DirectoryInfo
            Dim Folder As New IO.DirectoryInfo(orignialPath)
            ' Create the sub directories.
            For Each childFolder1 In Folder.GetDirectories
                Dim path As String
                ' The source folder's full path is kept so its files can be listed after the
                ' destination folder has been created.
                path = childFolder1.FullName
                'Create the Folder in DB
                InsertAttachMentDocument(childFolder1.Name, childFolder1.CreationTime, fileUncPath, "Folder", childFolder1.FullName)
                ' Create the Sub Folder
                System.IO.Directory.CreateDirectory(fileUncPath & "\" & childFolder1.Name)
                Dim childFolder As IO.DirectoryInfo
                ' This points at the newly created destination folder, which then receives the
                ' permissions and the file copies and becomes the destination for the recursive
                ' call.
                childFolder = New IO.DirectoryInfo(fileUncPath + "\" & childFolder1.Name)
                ' Apply Permission to Folder
                gp_ApplyFolderPermission(childFolder)
                'For Creating Document in Folder
                Dim fileIn As String
                ' For Creating the file in the Sub Folder
                For Each fileIn In System.IO.Directory.GetFiles(path)
                    Dim f1 As IO.FileInfo
                    ' Each file record stores the destination folder path, and CopyTo with True
                    ' overwrites a same-named file already in that folder instead of failing.
                    f1 = New IO.FileInfo(fileIn)
                    ' Create the document in DB
                    InsertAttachMentDocument(f1.Name, f1.CreationTime, childFolder.FullName, "File", f1.FullName)
                    ' Create the document in the sub folder
                    f1.CopyTo(childFolder.FullName + "\" & f1.Name, True)
                Next
                ' The recursion stops at folders that have no subdirectories, so a tree three
                ' levels deep produces three nested calls along each branch.
                getSubFolders(childFolder1.Name, childFolder.FullName, childFolder1.FullName)
            Next
        Catch ex As Exception
            ' Rethrowing keeps the original stack trace for the caller, while folders, copies and
            ' records made before the failure stay in place.
            Throw

        End Try
    End Sub

    ''' <summary>
    ''' Procedure to save the Multi selected file
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub fp_SaveFileAllDocument()
        ' The project id is the text before the first "|" of Hidden_Project_Name, so "abc|Villa"
        ' gives "abc" and a value with no "|" is used whole. An empty id means the document gets
        ' no project link or uniqueness check.
        Try
            Dim strProjNo As String
            strProjNo = Hidden_Project_Name.Value.Split("|")(0)
            Dim objNewDoc As New Document()
            Dim objDocProject As New document_project()
            ' Tree node values are fields joined by "^", with the path at index 2. A value with
            ' fewer than three fields throws here, and the outer Catch only shows the unsaved
            ' label.
            Dim strTVProjectNodePath As String = tv.SelectedNode.Parent.Value.Split("^")(2).ToString.Replace("/", "\")

            ' For tv, the third field of the selected node is the template's UNC path, and the
            ' template row is found by that path.
            Dim strTVQuickFileUNCPath As String = Me.tv.SelectedNode.Value.Split("^")(2)
            ' The text after the first dot is taken, so "Plan.v2.docx" gives ".v2", and a name
            ' without a dot throws into the Catch.
            Dim strFileExt As String = "." & tv.SelectedNode.Text.Split(".")(1)
            Dim strDocumentTemplateQuery As String
            ' The path is switched to backslashes so it matches the stored file_unc_path, and
            ' quotes are doubled so the value stays one SQL literal.
            strDocumentTemplateQuery = "SELECT * FROM pref_document_template WHERE file_unc_path ='" & strTVQuickFileUNCPath.Replace("/", "\").Replace("'", "''") & "';"


            Dim dtDocumentTemplate As New DataTable()
            Dim cnGlobalDocument As SqlConnection = HttpContext.Current.Session("cnGlobal")
            dtDocumentTemplate = gf_GetDataTable2(cnGlobalDocument, strDocumentTemplateQuery)
            ' Only the first matching template row is used. When no row matches, nothing is
            ' written and the unsaved label is shown.
            If dtDocumentTemplate.Rows.Count > 0 Then

                ' objNewqDoc and objNewDoc refer to the same instance, so later reads of objNewDoc
                ' see every value set here.
                Dim objNewqDoc As Document = objNewDoc

                'Checking whether the restricted document is assigned for the Contact
                If LorleNia.Security.gf_GetOneSecurity(LorleNia.Security.SecModules.Documents, "restricted") = False Then
                    If Document.gf_ValidateDocumentforRestrictUser(dtDocumentTemplate.Rows(0)("pref_document_template_id").ToString()) Then
                        Alert.Show("You do not have the Permission for the following " & vbCr & " Documents - Create Restricted Documents")
                        Exit Sub
                    End If
                End If

                ' Uniqueness is enforced only when the hidden flag is "Yes" and a project id is
                ' present. VB's And evaluates both sides, which is harmless because both are
                ' simple comparisons.
                If hdnCheckUniqueDocforProject.Value = "Yes" And Not strProjNo = "" Then
                    If Document.gf_ValidateDocumentUniqueforProject(dtDocumentTemplate.Rows(0)("pref_document_template_id").ToString(), strProjNo) = True Then
                        Alert.Show("This document can only be created once for each project")
                        Exit Sub
                    End If
                End If

                ' This new GUID later keys the project link, ViewState docId and the merge-field
                ' call.
                objNewqDoc.document_id = System.Guid.NewGuid()
                objNewqDoc.create_date = System.DateTime.Now
                ' Use the client's local current time instead of CURRENT_TIMESTAMP
                If (Not Session("ClientDate") Is Nothing) Then
                    objNewqDoc.document_date = Session("ClientDate").Date
                Else
                    objNewqDoc.document_date = DateTime.Now
                End If
                ' The type id is copied only when the column has a value, since ToString of DBNull
                ' is empty.
                If dtDocumentTemplate.Rows(0)("pref_document_type_id").ToString() <> "" Then
                    objNewqDoc.pref_document_type_id = dtDocumentTemplate.Rows(0)("pref_document_type_id")
                End If
                objNewqDoc.pref_document_template_id = dtDocumentTemplate.Rows(0)("pref_document_template_id")
                objNewqDoc.description = txt_Description.Text
                objNewqDoc.title = txt_title.Text
                'Hidden field which contains Document TITLE.

                If Me.ViewState("contactDocPath") = String.Empty Then
                    Dim strParentPath As String = Me.ViewState("TVProjectNodePath")
                    strTVQuickFileUNCPath = "SELECT d.document_id  FROM document d INNER JOIN document_project dp on d.document_id=dp.document_id WHERE dp.project_id='" & strProjNo.Replace("'", "''") & "' AND d.file_unc_path='" & strParentPath.Replace("/", "\").Replace("'", "''") & "';"
                    ' Guid.Parse throws into the Catch if the scalar result is not a GUID string,
                    ' for example when no folder row matches.
                    strTVQuickFileUNCPath = mdlData.gf_ExecuteQueryScalar(strTVQuickFileUNCPath, HttpContext.Current.Session("cnGlobal"))
                    objNewqDoc.parent_id = System.Guid.Parse(strTVQuickFileUNCPath)
                End If
                objNewqDoc.sort_order = dtDocumentTemplate.Rows(0)("sort_order")
                ' The client id is fixed at 1 and later copied onto the project link.
                objNewqDoc.ol_client_id = 1
                ' gs_user_id must hold a GUID string, or Parse throws and the save ends in the
                ' Catch.
                objNewqDoc.last_viewed_by_id = System.Guid.Parse(Session("gs_user_id"))
                If (Not Session("ClientDate") Is Nothing) Then
                    objNewqDoc.last_viewed_date = Session("ClientDate").Date
                Else
                    objNewqDoc.last_viewed_date = DateTime.Now
                End If
                objNewqDoc.created_by_id = System.Guid.Parse(Session("gs_user_id"))
                objNewqDoc.modified_by_id = System.Guid.Parse(Session("gs_user_id"))
                If Not txtSequenceNo.Text.Trim() = "" Then
                    objNewqDoc.sequence_nr = txtSequenceNo.Text.Trim()
                End If
                If Not strProjNo = "" Then
                    objNewqDoc.clc_project_id = System.Guid.Parse(strProjNo)
                End If
                objNewqDoc.document_status = "Active"

                objNewqDoc.doc_path = dtDocumentTemplate.Rows(0)("file_path_pc") ' Document path related to template file.
                objNewqDoc.file_name = dtDocumentTemplate.Rows(0)("file_name")  ' Document Name related to template file.
                'we use for avoid the CPA Documents stored in the project when the actual path is changed in "TemplateManager.aspx" page for CREATED CPA document
                ' same problem we will avoid in all pages
                Dim strLocalDocPath As String = dtDocumentTemplate.Rows(0)("file_unc_path").ToString

                ' DBNull.ToString gives "" and VB treats "" = Nothing as True, so this block is
                ' skipped when the column is null or empty.
                If Not dtDocumentTemplate.Rows(0)("clc_file_type_id").ToString() = Nothing Then
                    objNewqDoc.clc_file_type_id = dtDocumentTemplate.Rows(0)("clc_file_type_id")
                    ' For this one fixed type id, if the file name has a dot, the type is
                    ' re-derived from the text after the first dot. "plan.dwg" gives "dwg", and
                    ' "a.b.docx" gives "b".
                    If objNewqDoc.clc_file_type_id = System.Guid.Parse("00000016-0000-0000-0000-000000000000") Then
                        If objNewqDoc.file_name.Contains(".") Then
                            objNewqDoc.clc_file_type_id = System.Guid.Parse(pref_document_type.gf_GetDocType(objNewqDoc.file_name.Split(".")(1), False))
                        End If
                    End If
                    ' Rows(0) below assumes the type row exists; if it does not, the exception
                    ' leads to the unsaved label.
                    strTVQuickFileUNCPath = "SELECT  ext_type,clc_image_scaled from pref_document_type where pref_document_type_id='" & objNewqDoc.clc_file_type_id.ToString() & "';"
                    Dim dt_file_type As New DataTable()
                    Dim cnGlobal_file_type As SqlConnection = HttpContext.Current.Session("cnGlobal")
                    dt_file_type = gf_GetDataTable2(cnGlobal_file_type, strTVQuickFileUNCPath)
                    objNewqDoc.clc_file_type = dt_file_type.Rows(0)("ext_type")
                    objNewqDoc.clc_file_type_icon = dt_file_type.Rows(0)("clc_image_scaled").ToString()

                End If
                Dim strProjectNumName As String
                ' The combined value is built only when both number and name are non-blank, e.g.
                ' "P-12" and "Villa" give "P-12^Villa". Otherwise Nothing is passed to
                ' getDocumentPrefix.
                If Not (txt_Project_Number.Text.Trim() = "" Or txt_Project_Name.Text.Trim() = "") Then
                    strProjectNumName = txt_Project_Number.Text.Trim() & "^" & txt_Project_Name.Text.Trim()
                End If


                ' A contact folder takes precedence and uses hdnNodePath as given. The project
                ' branch substitutes "CREATEDOC" when hdnNodePath is empty.
                If Me.ViewState("contactDocPath") <> Nothing Then
                    'Added to Avoid the child path creation when we create New Quick Doc from Linked Contact Child Nodes
                    objNewqDoc.file_unc_path = Me.ViewState("contactDocPath") & "\" & Document.getDocumentPrefix(Me.tv.SelectedNode.Text, Me.txt_title.Text, strProjectNumName, Me.hdnNodePath.Value)
                Else
                    objNewqDoc.file_unc_path = Me.ViewState("TVProjectNodePath") & "\" & Document.getDocumentPrefix(Me.tv.SelectedNode.Text, Me.txt_title.Text, strProjectNumName, If(Me.hdnNodePath.Value = "", "CREATEDOC", Me.hdnNodePath.Value))
                End If
                ' The base folder follows the same precedence as the path above, so the
                ' containment check compares against the folder actually used.
                Dim strDocBaseFolder As String = Convert.ToString(Me.ViewState("TVProjectNodePath"))
                If Me.ViewState("contactDocPath") <> Nothing Then
                    strDocBaseFolder = Convert.ToString(Me.ViewState("contactDocPath"))
                End If
                ' If the generated name escapes the base folder, for example through "..\", the
                ' save stops before any record or file is created.
                If Not lf_IsPathInFolder(strDocBaseFolder, objNewqDoc.file_unc_path) Then
                    Me.lblDocIsUnsaved.Visible = True
                    Exit Sub
                End If
                ' The final path is returned to the client through this hidden field.
                hdnFileUncPath.Value = objNewqDoc.file_unc_path
                If Not txt_Project_Number.Text.Trim() = "" Then
                    objNewqDoc.clc_project_number = txt_Project_Number.Text.Trim()
                    objNewqDoc.clc_project_name = txt_Project_Name.Text.Trim()
                End If
                ' An empty extension means the template path is a folder: "\\srv\tpl\Letters"
                ' gives "", while "\\srv\tpl\Letter.docx" gives ".docx".
                Dim strFilename As String = System.IO.Path.GetFileName(strLocalDocPath)
                Dim strExtension As String = System.IO.Path.GetExtension(strLocalDocPath)
                objNewqDoc.clc_file_ext = strExtension
                ' The record is inserted and the contact assigned before the copy, so a failed
                ' copy leaves both in place while the label is shown.
                objNewqDoc.Insert_document()
                Me.ViewState("docId") = objNewDoc.document_id
                'Assing the contact to document.
                AssignDocumentContact()
                ' In the folder case the source file is the template folder plus file_name.
                ' File.Copy without overwrite runs only when the target is missing.
                If strExtension = "" Then
                    strLocalDocPath = strLocalDocPath & "\" & objNewqDoc.file_name
                    If Not File.Exists(objNewqDoc.file_unc_path) Then
                        System.IO.File.Copy(strLocalDocPath, objNewqDoc.file_unc_path)
                    End If
                Else
                    If Not File.Exists(objNewqDoc.file_unc_path) Then
                        System.IO.File.Copy(strLocalDocPath, objNewqDoc.file_unc_path)
                        ' Merge fields are replaced only right after a fresh copy in the file
                        ' case, so an existing target file is left untouched.
                        If dtDocumentTemplate.Rows(0)("macro_created_file").ToString() = "1" Then
                            Dim objMergeField As New project_doc_mergefield()
                            objMergeField.pProjID = strProjNo
                            objMergeField.pDocID = objNewDoc.document_id.ToString()
                            objMergeField.pUserID = objNewDoc.created_by_id.ToString()
                            If Not Me.ViewState("defaultcontactId") Is Nothing Then
                                objMergeField.pContactID = Me.ViewState("defaultcontactId").ToString
                            End If
                            ' The copied file is rewritten with the project, document, user and,
                            ' if set, the default contact ids.
                            objMergeField.gf_ReplaceMergeFields(objNewqDoc.file_unc_path)
                        End If
                    End If
                End If

                ' The write time is read after any merge, so it reflects the merged file.
                objNewqDoc.modify_date = File.GetLastWriteTime(objNewqDoc.file_unc_path)

                ' Clearing this variable keeps the document alive, because objNewDoc still
                ' references it for the project link below.
                objNewqDoc = Nothing
                ' A project link is added only when a project id exists. It gets its own GUID and
                ' reuses the document's client id.
                If Not strProjNo = "" Then
                    Dim objNewqDocProject As document_project = objDocProject
                    objNewqDocProject.document_project_id = System.Guid.NewGuid()
                    objNewqDocProject.document_id = objNewDoc.document_id
                    objNewqDocProject.project_id = System.Guid.Parse(strProjNo)
                    objNewqDocProject.ol_client_id = objNewDoc.ol_client_id
                    objNewqDocProject.Insert_document_project()
                    objNewqDocProject = Nothing
                End If
            Else
                ' Reached when no template row matched the selected path.
                Me.lblDocIsUnsaved.Visible = True
            End If

        Catch ex As Exception
            ' Every error in this method ends here silently, apart from showing the unsaved label.
            Me.lblDocIsUnsaved.Visible = True

        End Try
    End Sub


    ''' <summary>
    ''' Procedure to save the File through the  Quick Document
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub fp_SaveFileQuickDocument()
        'Procedure to save the file through quick document.
        Try
            Dim strProjNo As String
            ' Same project id rule as the other save path: the text before the first "|" is the
            ' id, and empty means no project.
            strProjNo = Hidden_Project_Name.Value.Split("|")(0)
            Dim objNewDoc As New Document()
            Dim objDocProject As New document_project()
            ' To get the full extension if there is one
            Dim strFileNameExt As String
            ' Path.GetExtension keeps only the last extension, so "a.b.docx" gives ".docx". The
            ' variable stays Nothing when there is no dot.
            If tv_quickdocs.SelectedNode.Text.Contains(".") Then
                strFileNameExt = IO.Path.GetExtension(Me.tv_quickdocs.SelectedNode.Text)
            End If

            Dim strDocumentTemplateQuery As String
            ' For tv_quickdocs, the node value is the template id rather than a path.
            strDocumentTemplateQuery = "SELECT * FROM pref_document_template WHERE pref_document_template_id ='" & tv_quickdocs.SelectedNode.Value.Replace("'", "''") & "';"

            Dim dtDocumentTemplate As New DataTable()
            Dim cnGlobalDocument As SqlConnection = HttpContext.Current.Session("cnGlobal")
            dtDocumentTemplate = gf_GetDataTable2(cnGlobalDocument, strDocumentTemplateQuery)
            If dtDocumentTemplate.Rows.Count > 0 Then

                ' The alias shares the instance with objNewDoc, which the project link and merge
                ' step read later.
                Dim objNewqDoc As Document = objNewDoc

                'Checking whether the restricted document is assigned for the Contact
                If LorleNia.Security.gf_GetOneSecurity(LorleNia.Security.SecModules.Documents, "restricted") = False Then
                    ' The restriction and uniqueness checks behave exactly as in the other save
                    ' path and stop before any write.
                    If Document.gf_ValidateDocumentforRestrictUser(dtDocumentTemplate.Rows(0)("pref_document_template_id").ToString()) Then
                        Alert.Show("You do not have the Permission for the following " & vbCr & " Documents - Create Restricted Documents")
                        Exit Sub
                    End If
                End If

                If hdnCheckUniqueDocforProject.Value = "Yes" And Not strProjNo = "" Then
                    If Document.gf_ValidateDocumentUniqueforProject(dtDocumentTemplate.Rows(0)("pref_document_template_id").ToString(), strProjNo) = True Then
                        Alert.Show("This document can only be created once for each project")
                        Exit Sub
                    End If
                End If

                objNewqDoc.document_id = System.Guid.NewGuid()
                ' Use the client's local current time instead of CURRENT_TIMESTAMP
                If (Not Session("ClientDate") Is Nothing) Then

                    objNewqDoc.document_date = Session("ClientDate").Date
                Else
                    objNewqDoc.document_date = DateTime.Now
                End If
                objNewqDoc.create_date = System.DateTime.Now
                If dtDocumentTemplate.Rows(0)("pref_document_type_id").ToString() <> "" Then
                    objNewqDoc.pref_document_type_id = dtDocumentTemplate.Rows(0)("pref_document_type_id")
                End If
                objNewqDoc.pref_document_template_id = dtDocumentTemplate.Rows(0)("pref_document_template_id")
                objNewqDoc.description = txt_Description.Text
                'Hidden field which contains Document TITLE.
                objNewqDoc.title = txt_title.Text

                ' The same parent lookup applies: when no contact folder is set, the parent is the
                ' project's document row for the project node path.
                If Me.ViewState("contactDocPath") = String.Empty Then
                    Dim strParentPath As String = Me.ViewState("TVProjectNodePath")
                    strDocumentTemplateQuery = "SELECT d.document_id  FROM document d INNER JOIN document_project dp on d.document_id=dp.document_id WHERE dp.project_id='" & strProjNo.Replace("'", "''") & "' AND d.file_unc_path='" & strParentPath.Replace("/", "\").Replace("'", "''") & "';"
                    strDocumentTemplateQuery = mdlData.gf_ExecuteQueryScalar(strDocumentTemplateQuery, HttpContext.Current.Session("cnGlobal"))
                    objNewqDoc.parent_id = System.Guid.Parse(strDocumentTemplateQuery)
                End If
                objNewqDoc.sort_order = dtDocumentTemplate.Rows(0)("sort_order")
                objNewqDoc.ol_client_id = 1
                objNewqDoc.last_viewed_by_id = System.Guid.Parse(Session("gs_user_id"))
                If (Not Session("ClientDate") Is Nothing) Then
                    objNewqDoc.last_viewed_date = Session("ClientDate").Date
                Else
                    objNewqDoc.last_viewed_date = DateTime.Now
                End If
                objNewqDoc.created_by_id = System.Guid.Parse(Session("gs_user_id"))
                objNewqDoc.modified_by_id = System.Guid.Parse(Session("gs_user_id"))
                If Not txtSequenceNo.Text.Trim() = "" Then
                    objNewqDoc.sequence_nr = txtSequenceNo.Text.Trim()
                End If
                If Not strProjNo = "" Then
                    objNewqDoc.clc_project_id = System.Guid.Parse(strProjNo)
                End If
                objNewqDoc.document_status = "Active"
                ' Here doc_path is also normalized to backslashes.
                objNewqDoc.doc_path = dtDocumentTemplate.Rows(0)("file_path_pc").ToString().Replace("/", "\") ' Document path related to template file.
                objNewqDoc.file_name = dtDocumentTemplate.Rows(0)("file_name")  ' Document Name related to template file.
                Dim strProjectNumName As String
                If Not (txt_Project_Number.Text.Trim() = "" Or txt_Project_Name.Text.Trim() = "") Then
                    strProjectNumName = txt_Project_Number.Text.Trim() & "^" & txt_Project_Name.Text.Trim()
                End If
                If Me.ViewState("contactDocPath") <> Nothing Then
                    'Added to Avoid the child path creation when we create New Quick Doc from Linked Contact Child Nodes
                    objNewqDoc.file_unc_path = Me.ViewState("contactDocPath") & "\" & Document.getDocumentPrefix(Me.tv_quickdocs.SelectedNode.Text, Me.txt_title.Text, strProjectNumName, Me.hdnNodePath.Value)
                Else
                    objNewqDoc.file_unc_path = Me.ViewState("TVProjectNodePath") & "\" & Document.getDocumentPrefix(Me.tv_quickdocs.SelectedNode.Text, Me.txt_title.Text, strProjectNumName, If(Me.hdnNodePath.Value = "", "CREATEDOC", Me.hdnNodePath.Value))
                End If
                'we use for avoid the CPA Documents stored in the project when the actual path is changed in "TemplateManager.aspx" page for CREATED CPA document
                ' same problem we will avoid in all pages
                'Replace / to \
                objNewqDoc.file_unc_path = objNewqDoc.file_unc_path.Replace("/", "\")
                ' The target path has just been switched to backslashes, so the containment check
                ' and hdnFileUncPath see the normalized form.
                Dim strDocBaseFolder As String = Convert.ToString(Me.ViewState("TVProjectNodePath"))
                If Me.ViewState("contactDocPath") <> Nothing Then
                    strDocBaseFolder = Convert.ToString(Me.ViewState("contactDocPath"))
                End If
                If Not lf_IsPathInFolder(strDocBaseFolder, objNewqDoc.file_unc_path) Then
                    Me.lblDocIsUnsaved.Visible = True
                    Exit Sub
                End If
                hdnFileUncPath.Value = objNewqDoc.file_unc_path
                If Not txt_Project_Number.Text.Trim() = "" Then
                    objNewqDoc.clc_project_number = txt_Project_Number.Text.Trim()
                    objNewqDoc.clc_project_name = txt_Project_Name.Text.Trim()
                End If
                Dim strLocalDocPath As String
                strLocalDocPath = dtDocumentTemplate.Rows(0)("file_unc_path").ToString
                ' An empty template path skips the copy entirely, but the record is still
                ' inserted.
                If Not strLocalDocPath = "" Then
                    Dim strFilename As String = System.IO.Path.GetFileName(strLocalDocPath)
                    Dim strExtension As String = System.IO.Path.GetExtension(strLocalDocPath)
                    If strExtension = "" Then
                        strLocalDocPath = strLocalDocPath & "\" & objNewqDoc.file_name
                        If Not File.Exists(objNewqDoc.file_unc_path) Then
                            System.IO.File.Copy(strLocalDocPath, objNewqDoc.file_unc_path)
                        End If
                    Else
                        ' In this path clc_file_ext is set only when the template path names a
                        ' file.
                        objNewqDoc.clc_file_ext = strExtension
                        If Not File.Exists(objNewqDoc.file_unc_path) Then
                            System.IO.File.Copy(strLocalDocPath, objNewqDoc.file_unc_path)
                        End If
                    End If
                End If

                ' Here modify_date is read before the insert and before any merge edits.
                objNewqDoc.modify_date = File.GetLastWriteTime(objNewqDoc.file_unc_path)

                ' Unlike the other path, the file type is taken from the template as stored, with
                ' no re-derivation from the file name.
                If Not dtDocumentTemplate.Rows(0)("clc_file_type_id").ToString() = Nothing Then
                    objNewqDoc.clc_file_type_id = dtDocumentTemplate.Rows(0)("clc_file_type_id")
                    strDocumentTemplateQuery = "SELECT  ext_type,clc_image_scaled from pref_document_type where pref_document_type_id='" & objNewqDoc.clc_file_type_id.ToString() & "';"
                    Dim dt_file_type As New DataTable()
                    Dim cnGlobal_file_type As SqlConnection = HttpContext.Current.Session("cnGlobal")
                    dt_file_type = gf_GetDataTable2(cnGlobal_file_type, strDocumentTemplateQuery)
                    objNewqDoc.clc_file_type = dt_file_type.Rows(0)("ext_type")
                    objNewqDoc.clc_file_type_icon = dt_file_type.Rows(0)("clc_image_scaled").ToString()
                End If
                ' The order here is copy, insert, project link, contact, then merge. A failed copy
                ' therefore leaves no record behind.
                objNewqDoc.Insert_document()
                objNewqDoc = Nothing

                If Not strProjNo = "" Then
                    Dim objNewqDocProject As document_project
                    objNewqDocProject = objDocProject
                    objNewqDocProject.document_project_id = System.Guid.NewGuid()
                    objNewqDocProject.document_id = objNewDoc.document_id
                    objNewqDocProject.project_id = System.Guid.Parse(strProjNo)
                    objNewqDocProject.ol_client_id = objNewDoc.ol_client_id
                    objNewqDocProject.Insert_document_project()
                    objNewqDocProject = Nothing
                End If
                ' To assign current contact to document
                Me.ViewState("docId") = objNewDoc.document_id
                'Assing the contact to document.
                AssignDocumentContact()
                ' Updating the created doc if it is macro created in the project folder

                If dtDocumentTemplate.Rows(0)("macro_created_file").ToString() = "1" Then
                    Dim objMergeField As New project_doc_mergefield()
                    objMergeField.pProjID = strProjNo
                    objMergeField.pDocID = objNewDoc.document_id.ToString()
                    objMergeField.pUserID = objNewDoc.created_by_id.ToString()
                    If Not Me.ViewState("defaultcontactId") Is Nothing Then
                        objMergeField.pContactID = Me.ViewState("defaultcontactId").ToString
                    End If
                    objMergeField.gf_ReplaceMergeFields(objNewDoc.file_unc_path)
                End If
            End If
        Catch ex As Exception
            Me.lblDocIsUnsaved.Visible = True

        End Try
    End Sub

    ''' <summary>
    ''' GetFullPath resolves ".." and relative parts on both sides. The trailing separator stops
    ''' "C:\Proj\A" from matching "C:\Proj\AB\x". An empty base becomes "\", the root of the current
    ''' drive, and the match ignores case.
    ''' </summary>
    Private Function lf_IsPathInFolder(baseFolder As String, targetPath As String) As Boolean
        Dim strBase As String = Path.GetFullPath(If(String.IsNullOrEmpty(baseFolder), "\", baseFolder))
        If Not strBase.EndsWith(Path.DirectorySeparatorChar.ToString()) Then
            strBase &= Path.DirectorySeparatorChar
        End If
        Return Path.GetFullPath(targetPath).StartsWith(strBase, StringComparison.OrdinalIgnoreCase)
    End Function

    Private Sub tv_quickdocs_SelectedNodeChanged(sender As Object, e As System.EventArgs) Handles tv_quickdocs.SelectedNodeChanged
        ' Binding happens only when lf_CheckFileExists confirms the template. It passes the
        ' template id and the path from get_DocumentPath for Session pid joined to the node text.
        If lf_CheckFileExists(Me.tv_quickdocs.SelectedNode.Value, "") = True Then
            fp_bindData(tv_quickdocs.SelectedNode.Value, Document.get_DocumentPath(Session("pid"), 0) & tv_quickdocs.SelectedNode.Text)
            fp_IsSystemDocument()

        End If
    End Sub

End Class
