Imports System.IO
Imports System.Reflection
Imports System.Data.SqlClient

''' <summary>
''' One row of the document table (property name = column name), and documents on disk.
''' Insert_document and Update_document write only properties that differ from their type default
''' (Nothing, Guid.Empty, DateTime.MinValue, 0 mean "leave this column alone"), through the
''' session's cnGlobal connection. The storage folders lie under preferences.doc_link_path_win:
''' Storage/Project Docs/(project folder)/, Storage/Templates/ and Storage/Contact Docs/.
''' gf_DownloadFile sends a file to the browser as an attachment, under pAttachmentName when one is
''' given, else under the file's own name, and ends the response.
''' </summary>
Public Class Document
    Public Property document_id As Guid
    Public Property file_unc_path As String
    Public Property pref_document_template_id As Guid
    Public Property clc_file_type As String
    Public Property clc_file_type_id As Guid
    Public Property is_link As Integer
    Public Property clc_project_id As Guid
    Public Property is_folder As Integer
    Public Property parent_id As Guid
    Public Property ol_client_id As Integer
    Public Property clc_project_number As String
    Public Property clc_project_name As String
    Public Property created_by_id As Guid
    Public Property clc_file_type_icon As String
    Public Property title As String
    Public Property description As String
    Public Property document_date As DateTime
    Public Property sequence_nr As Short
    Public Property create_date As DateTime
    Public Property modify_date As DateTime
    Public Property pref_document_type_id As Guid
    Public Property record_type As String
    Public Property sort_order As Integer
    Public Property last_viewed_by_id As Guid
    Public Property last_viewed_date As DateTime
    Public Property default_contact_id As Guid
    Public Property modified_by_id As Guid
    Public Property clc_contact_name As String
    Public Property clc_file_ext As String
    Public Property clc_project_name_full As String
    Public Property shuffle As Integer
    Public Property document_status As String
    Public Property doc_path As String
    Public Property file_name As String
    Public Property is_email As Integer
    Public Property use_v9filepath As Integer
    Public Property is_attachment As Integer
    Public Property clc_project_folder As String
    Public Property file_storage_structure As String
    Public Property flag_use As Short

    Private Shared ReadOnly Property Connection As SqlConnection
        Get
            Return CType(HttpContext.Current.Session("cnGlobal"), SqlConnection)
        End Get
    End Property

    Private Sub lp_SetColumns(ByVal pRow As DataRow)
        For Each lProp As PropertyInfo In GetType(Document).GetProperties(BindingFlags.Public Or BindingFlags.Instance)
            Dim lValue As Object = lProp.GetValue(Me, Nothing)
            If lValue Is Nothing OrElse Not pRow.Table.Columns.Contains(lProp.Name) Then Continue For
            If lProp.PropertyType.IsValueType AndAlso lValue.Equals(Activator.CreateInstance(lProp.PropertyType)) Then Continue For
            pRow(lProp.Name) = lValue
        Next
    End Sub

    Public Function Insert_document() As Boolean
        Dim lDa As New SqlDataAdapter("SELECT * FROM document WHERE 1=2;", Connection)
        Dim lDs As New DataSet
        lDa.Fill(lDs)
        Dim lBuilder As New SqlCommandBuilder(lDa)
        Dim lRow As DataRow = lDs.Tables(0).NewRow
        lp_SetColumns(lRow)
        lDs.Tables(0).Rows.Add(lRow)
        lDa.Update(lDs)
        Return True
    End Function

    Public Function Update_document(ByVal p_id As Guid) As Boolean
        Dim lDa As New SqlDataAdapter("SELECT * FROM document WHERE document_id = '" & p_id.ToString & "';", Connection)
        Dim lDs As New DataSet
        lDa.Fill(lDs)
        Dim lBuilder As New SqlCommandBuilder(lDa)
        If lDs.Tables(0).Rows.Count = 0 Then Return False
        lp_SetColumns(lDs.Tables(0).Rows(0))
        lDa.Update(lDs)
        Return True
    End Function

    Public Function Delete_document(ByVal p_id As Guid) As Boolean
        Dim data As New SQLNative
        Return data.ExecuteSql("DELETE FROM document WHERE document_id = '" & p_id.ToString & "';", False)
    End Function

    ''' <summary>
    ''' pType 0: the project's folder as 003's GlobalProc.get_DocumentPath gives it: project.project_folder_path
    ''' when it is set (and only while that folder exists), else doc_link_path_win\Storage\Project Docs\project.folder\;
    ''' 1: the templates folder the Admin app saved (doc_storage_path_win); 2: doc_link_path_win\Storage\Contact Docs\.
    ''' Each with \ separators and a closing \; "" when it can't be found.
    ''' </summary>
    Public Shared Function get_DocumentPath(ByVal pProjectID As String, ByVal pType As Integer) As String
        Dim lPath As String
        Select Case pType
            Case 0
                Dim lFolderPath As String = gf_ExecuteQueryScalar("SELECT ISNULL(project_folder_path,'') FROM project WHERE project_id = '" & Replace(pProjectID & "", "'", "''") & "';", Connection) & ""
                If lFolderPath <> "" Then Return If(Directory.Exists(lFolderPath), lFolderPath.Replace("/", "\").TrimEnd("\"c) & "\", "")
                Dim lFolder As String = gf_ExecuteQueryScalar("SELECT folder FROM [project] WHERE project_id = '" & Replace(pProjectID & "", "'", "''") & "';", Connection) & ""
                If lFolder = "" Then Return ""
                lPath = "Storage/Project Docs/" & lFolder & "/"
            Case 1
                lPath = gf_ExecuteQueryScalar("SELECT doc_storage_path_win FROM [preferences] WHERE ol_client_id = 1;", Connection) & ""
                If lPath = "" Then Return ""
                Return lPath.Replace("/", "\").TrimEnd("\"c) & "\"
            Case Else
                lPath = "Storage/Contact Docs/"
        End Select
        Dim lRoot As String = gf_ExecuteQueryScalar("SELECT doc_link_path_win FROM [preferences] WHERE ol_client_id = 1;", Connection) & ""
        If lRoot = "" Then Return ""
        Return (lRoot.TrimEnd("\"c, "/"c) & "/" & lPath).Replace("/", "\")
    End Function

    Public Shared Function DocumentPath(ByVal pProjectID As String, ByVal pType As Integer) As String
        Return get_DocumentPath(pProjectID, pType)
    End Function

    ''' <summary>The project's folder without a closing separator ("" when it can't be found).</summary>
    Public Shared Function gf_GetProjectDocPath(ByVal pProjectID As String) As String
        Return get_DocumentPath(pProjectID, 0).TrimEnd("\"c, "/"c)
    End Function

    Private Shared Function lf_Scalar(ByVal pSql As String, ParamArray pValues As Object()) As String
        Using cmd As New SqlCommand(pSql, Connection)
            For i As Integer = 0 To pValues.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, pValues(i))
            Next
            Dim lValue As Object = cmd.ExecuteScalar()
            Return If(lValue Is Nothing OrElse IsDBNull(lValue), "", lValue.ToString())
        End Using
    End Function

    Public Shared Sub gf_Create_Directory(ByVal pPath As String)
        If Not String.IsNullOrEmpty(pPath) AndAlso Not Directory.Exists(pPath) Then Directory.CreateDirectory(pPath)
    End Sub

    ''' <summary>The user's "show document colors" option (UsersOtherOptions writes DocumentColorScheme|user).</summary>
    Public Shared Function Show_document_colorScheme(ByVal pUserID As String) As Boolean
        Return gf_GetSettings("", "DocumentColorScheme|" & pUserID, "0", "String") = "1"
    End Function

    ''' <summary>The stored path (file_unc_path) of a document or folder; "" when there is none.</summary>
    Public Shared Function getdocFileUNCPath(ByVal pDocumentID As String, ByVal pIsFolder As Boolean, ByVal pProjectID As String) As String
        Dim lID As Guid
        If Not Guid.TryParse(pDocumentID, lID) Then Return ""
        Return lf_Scalar("SELECT file_unc_path FROM document WHERE document_id = @p0", lID)
    End Function

    ''' <summary>The id of the document stored at pPath (within the project when one is given); "" when none.</summary>
    Public Shared Function gf_GetIdFromPath(ByVal pPath As String, ByVal pProjectID As String) As String
        Dim lProject As Guid
        If Guid.TryParse(pProjectID & "", lProject) Then
            Return lf_Scalar("SELECT TOP 1 d.document_id FROM document d INNER JOIN document_project dp ON dp.document_id = d.document_id WHERE d.file_unc_path = @p0 AND dp.project_id = @p1", pPath, lProject)
        End If
        Return lf_Scalar("SELECT TOP 1 document_id FROM document WHERE file_unc_path = @p0", pPath)
    End Function

    ''' <summary>Removes a document's link to a contact (pType CONTACT) or a project (PROJECT).</summary>
    Public Shared Sub Delete_document_Link(ByVal pDocumentID As Guid, ByVal pOwnerID As Guid, ByVal pType As String)
        If pType.ToUpper = "CONTACT" Then
            lf_Scalar("DELETE FROM document_contact WHERE document_id = @p0 AND contact_id = @p1", pDocumentID, pOwnerID)
        Else
            lf_Scalar("DELETE FROM document_project WHERE document_id = @p0 AND project_id = @p1", pDocumentID, pOwnerID)
        End If
    End Sub

    ''' <summary>True when the template is one of the restricted documents (pref_document_template.restrict_users).</summary>
    Public Shared Function gf_ValidateDocumentforRestrictUser(ByVal pTemplateID As String) As Boolean
        Return lf_Scalar("SELECT ISNULL(restrict_users, 0) FROM pref_document_template WHERE pref_document_template_id = @p0", Guid.Parse(pTemplateID)) = "1"
    End Function

    ''' <summary>True when the template may be used once per project and the project already has a document of it.</summary>
    Public Shared Function gf_ValidateDocumentUniqueforProject(ByVal pTemplateID As String, ByVal pProjectID As String) As Boolean
        If lf_Scalar("SELECT ISNULL(unique_for_project, 0) FROM pref_document_template WHERE pref_document_template_id = @p0", Guid.Parse(pTemplateID)) <> "1" Then Return False
        Return CInt("0" & lf_Scalar("SELECT COUNT(*) FROM document WHERE pref_document_template_id = @p0 AND clc_project_id = @p1", Guid.Parse(pTemplateID), Guid.Parse(pProjectID))) > 0
    End Function

    ''' <summary>Stores the project's own documents folder (project.project_folder_path).</summary>
    Public Shared Sub gf_UpdateProjectCustomFolderPath(ByVal pProjectID As String, ByVal pFolderPath As String)
        lf_Scalar("UPDATE project SET project_folder_path = @p0 WHERE project_id = @p1", pFolderPath, Guid.Parse(pProjectID))
    End Sub

    ''' <summary>
    ''' Records a file (pRecordType "File") or folder ("Folder") in the open project's folder (Session pid) as a
    ''' document of that project: titled by its name, under the folder document stored at pFolderPath when there is one.
    ''' </summary>
    Public Shared Sub gf_SaveDocument(ByVal pPage As Page, ByVal pFileName As String, ByVal pFilePath As String, ByVal pFolderPath As String, ByVal pRecordType As String)
        Dim lProject As Guid = Guid.Parse(CStr(pPage.Session("pid")))
        Dim lUser As Guid = Guid.Parse(CStr(pPage.Session("gs_user_id")))
        Dim lParent As Guid
        Guid.TryParse(gf_GetIdFromPath(pFolderPath, lProject.ToString()), lParent)
        Dim lDoc As New Document With {.document_id = Guid.NewGuid(), .title = pFileName, .file_name = pFileName,
            .file_unc_path = pFilePath, .parent_id = lParent, .record_type = pRecordType, .is_folder = If(pRecordType = "Folder", 1, 0), .clc_project_id = lProject,
            .clc_file_ext = Path.GetExtension(pFileName).TrimStart("."c), .document_status = "Active", .ol_client_id = 1,
            .create_date = Now, .modify_date = Now, .document_date = Now, .created_by_id = lUser, .modified_by_id = lUser}
        lDoc.Insert_document()
        Dim lLink As New document_project With {.document_project_id = Guid.NewGuid(), .document_id = lDoc.document_id, .project_id = lProject, .ol_client_id = 1}
        lLink.Insert_document_project()
    End Sub

    ''' <summary>
    ''' The file name of a new document made from a template: the preferences' project document prefix
    ''' (contact document prefix when no project "number^name" is given), the title, and the template
    ''' file's extension.
    ''' </summary>
    Public Shared Function getDocumentPrefix(ByVal pTemplateName As String, ByVal pTitle As String, ByVal pProjectNumName As String, ByVal pNodePath As String) As String
        Dim lPrefix As String = lf_Scalar("SELECT " & If(String.IsNullOrEmpty(pProjectNumName), "contact_document_prefix", "project_document_prefix") & " FROM [preferences] WHERE ol_client_id = 1")
        Return lPrefix & pTitle & Path.GetExtension(pTemplateName)
    End Function

    ''' <summary>Removes the document record (and its project links) stored at a folder path.</summary>
    Public Sub Delete_document_Template(ByVal pPath As String)
        lf_Scalar("DELETE FROM document_project WHERE document_id IN (SELECT document_id FROM document WHERE file_unc_path = @p0)", pPath)
        lf_Scalar("DELETE FROM document WHERE file_unc_path = @p0", pPath)
    End Sub

    Public Shared Sub gf_DownloadFile(ByVal pPage As Page, ByVal pFilePath As String, ByVal pAttachmentName As String)
        gf_DownloadFile(pPage.Response, pFilePath, pAttachmentName)
    End Sub

    Public Shared Sub gf_DownloadFile(ByVal pResponse As HttpResponse, ByVal pFilePath As String, Optional ByVal pAttachmentName As String = "")
        Dim lName As String = If(String.IsNullOrEmpty(pAttachmentName), Path.GetFileName(pFilePath), pAttachmentName)
        pResponse.Clear()
        pResponse.ContentType = "application/octet-stream"
        pResponse.AddHeader("Content-Disposition", "attachment; filename=""" & lName & """")
        pResponse.TransmitFile(pFilePath)
        ' Nothing the page writes after this reaches the file (Mono lets a caller's On Error Resume Next
        ' swallow the end of the response).
        pResponse.Flush()
        pResponse.SuppressContent = True
        pResponse.End()
    End Sub

End Class
