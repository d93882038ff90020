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
    ''' pType 0: the project's folder (project.project_folder_path when set, else
    ''' doc_link_path_win/Storage/Project Docs/project.folder/); 1: the templates folder; 2: the
    ''' contact documents folder. Each ends with a separator; "" when it can't be found.
    ''' </summary>
    Public Shared Function get_DocumentPath(ByVal pProjectID As String, ByVal pType As Integer) As String
        If pType = 0 Then
            Dim lFolderPath As String = gf_ExecuteQueryScalar("SELECT ISNULL(project_folder_path,'') FROM project WHERE project_id = '" & Replace(pProjectID & "", "'", "''") & "';", Connection) & ""
            If lFolderPath <> "" Then Return lFolderPath.TrimEnd("\"c, "/"c) & "\"
        End If
        Dim lRoot As String = gf_ExecuteQueryScalar("SELECT doc_link_path_win FROM [preferences] WHERE ol_client_id = 1;", Connection) & ""
        If lRoot = "" Then Return ""
        lRoot = lRoot.TrimEnd("\"c, "/"c) & "/Storage/"
        Select Case pType
            Case 0
                Dim lFolder As String = gf_ExecuteQueryScalar("SELECT folder FROM [project] WHERE project_id = '" & Replace(pProjectID & "", "'", "''") & "';", Connection) & ""
                If lFolder = "" Then Return ""
                Return lRoot & "Project Docs/" & lFolder & "/"
            Case 1
                Return lRoot & "Templates/"
            Case Else
                Return lRoot & "Contact Docs/"
        End Select
    End Function

    Public Shared Function DocumentPath(ByVal pProjectID As String, ByVal pType As Integer) As String
        Return get_DocumentPath(pProjectID, pType)
    End Function

    ''' <summary>The project's folder without a closing separator ("" when it can't be found).</summary>
    Public Shared Function gf_GetProjectDocPath(ByVal pProjectID As String) As String
        Return get_DocumentPath(pProjectID, 0).TrimEnd("\"c, "/"c)
    End Function

    Public Shared Sub gf_DownloadFile(ByVal pPage As Page, ByVal pFilePath As String, ByVal pAttachmentName As String)
        gf_DownloadFile(pPage.Response, pFilePath, pAttachmentName)
    End Sub

    Public Shared Sub gf_DownloadFile(ByVal pResponse As HttpResponse, ByVal pFilePath As String, Optional ByVal pAttachmentName As String = "")
        Dim lName As String = If(String.IsNullOrEmpty(pAttachmentName), Path.GetFileName(pFilePath), pAttachmentName)
        pResponse.Clear()
        pResponse.ContentType = "application/octet-stream"
        pResponse.AddHeader("Content-Disposition", "attachment; filename=""" & lName & """")
        pResponse.TransmitFile(pFilePath)
        pResponse.End()
    End Sub

End Class
