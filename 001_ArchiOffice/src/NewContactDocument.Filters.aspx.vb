Imports System.Web
Imports System.Web.UI
Imports System.IO
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls


Partial Public Class NewContactDocument
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Rebuilds the children of tv's first node from the template rows that match fFilter. fFilter
    ''' is appended after AND as raw SQL text, so it has to be a complete SQL condition. Files in
    ''' the root's own folder go straight under the root, and other files are grouped under one
    ''' folder node per distinct folder. Any exception ends the rebuild silently and keeps whatever
    ''' nodes were added up to that point.
    ''' </summary>
    Private Sub fpalldpcsFilter(ByVal fFilter As String)
        Try

            Dim listUncPath As New List(Of String)
            Dim idt As New DataTable
            Dim tnode As New TreeNode
            Dim sSql As String = ""
            Dim oRow As DataRow

            sSql = "SELECT  pref_document_template_id,file_name,file_unc_path FROM pref_document_template WHERE  ol_client_id = 1  AND " & fFilter & " ORDER  by file_title "

            idt = mdlData.gf_GetDataTable2(CType(HttpContext.Current.Session.Item("cnGlobal"), SqlConnection), sSql)

            ' When the query returns no rows, the method exits before clearing, so the tree keeps
            ' its previous children.
            If idt Is Nothing OrElse idt.Rows.Count < 1 Then Exit Sub

            For Each oRow In idt.Rows
                ' Slashes are turned into backslashes so that LastIndexOf("\") and DirectoryInfo
                ' can split each path into a folder and a file name.
                listUncPath.Add(oRow("file_unc_path").ToString().Replace("/", "\"))
            Next

            If listUncPath.Count < 1 Then
                tv.Nodes(0).ChildNodes.Clear()
                Exit Sub
            End If

            tv.Nodes(0).ChildNodes.Clear()
            For i As Integer = 0 To listUncPath.Count - 1
                Dim root As New TreeNode

                ' Empty paths are skipped, because DirectoryInfo throws on an empty string.
                If listUncPath(i).ToString() = "" Then Continue For

                Dim parent As String = New DirectoryInfo(listUncPath(i)).Parent.FullName
                'Get Substring by removing from last index of backSlash
                Dim folderPath As String = listUncPath(i).Remove(listUncPath(i).LastIndexOf("\"))
                ' For example, "C:\Docs\Letters\a.docx" gives folderPath "C:\Docs\Letters", and
                ' the node text becomes "Letters".
                Dim folderInfo As DirectoryInfo = New DirectoryInfo(folderPath)
                root.Text = folderInfo.Name
                ' Node values are separated by carets, with field 0 holding the kind and field 2
                ' the full path for both folder and file nodes. The empty second field here keeps
                ' the full path at index 2, which the comparisons below depend on.
                root.Value = "folder^^" & folderInfo.FullName & "^" & folderInfo.Name & "^" & folderInfo.CreationTime & "^0"
                ' A row whose folder does not exist on disk adds nothing to the tree.
                If folderInfo.Exists Then
                    ' The root's field 2 is compared with a trailing backslash, so one is appended
                    ' to folderPath before the comparison.
                    If folderPath & "\" = tv.Nodes(0).Value.Split("^"c)(2) Then

                        Dim fl As New FileInfo(listUncPath(i).ToString)
                        Dim filenode As New TreeNode(fl.Name)
                        filenode.Value = "file^" & fl.Extension & "^" & fl.FullName & "^" & fl.Name & "^" & fl.CreationTime & "^" & fl.Length
                        tv.Nodes(0).ChildNodes.Add(filenode)
                    Else
                        Dim folderNode As TreeNode = Nothing

                        ' Searches for an existing folder node with the same full path so that
                        ' files from one folder share a single node. The loop does not stop early,
                        ' so the last match is the one used.
                        For m As Integer = 0 To tv.Nodes(0).ChildNodes.Count - 1
                            Dim child As String = tv.Nodes(0).ChildNodes(m).Value.Split("^"c)(2)
                            If child = folderInfo.FullName AndAlso tv.Nodes(0).ChildNodes(m).Value.Split("^"c)(0) <> "file" Then
                                folderNode = tv.Nodes(0).ChildNodes(m)
                            End If
                        Next

                        If folderNode Is Nothing Then
                            tv.Nodes(0).ChildNodes.Add(root)
                        Else
                            root = folderNode
                        End If

                        Dim fl As New FileInfo(listUncPath(i).ToString)
                        Dim filenode As New TreeNode(fl.Name)
                        filenode.Value = "file^" & fl.Extension & "^" & fl.FullName & "^" & fl.Name & "^" & fl.CreationTime & "^" & fl.Length
                        root.ChildNodes.Add(filenode)

                    End If

                End If
            Next

            ' For the EMail type, a selected "Emails" node is added after all folder and file
            ' nodes.
            If ddlTypeFilter.SelectedItem.Text = "EMail" Then
                Dim rootEmail As New TreeNode("Emails")
                tv.Nodes(0).ChildNodes.Add(rootEmail)
                rootEmail.Selected = True
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Fills tv_quickdocs with one flat node per quick-doc template, using file_name as the text
    ''' and the template id as the value. fFilter is wrapped in parentheses, so an OR inside it
    ''' stays bound by the quick-doc and client conditions.
    ''' </summary>
    Private Sub fp_QuicdocsFilter(ByVal fFilter As String)
        Try
            sqlnative = New SQLNative()
            Dim sSql As String = ""
            ' The tree is cleared before the query runs, so a failed query leaves it empty.
            tv_quickdocs.Nodes.Clear()
            sSql = "SELECT  pref_document_template_id,file_name,file_unc_path FROM pref_document_template WHERE is_quick_doc =1 AND ol_client_id = 1  AND (" & fFilter & ") ORDER  by file_title "
            dataset = sqlnative.ExecuteSqlDataSet(sSql)

            Dim docNode As New TreeNode
            For Each row As Object In dataset.Tables(0).Rows
                docNode = New TreeNode
                docNode.Text = row("file_name").ToString()
                docNode.Value = row("pref_document_template_id").ToString()
                docNode.Expanded = False
                tv_quickdocs.Nodes.Add(docNode)
            Next
            dataset = Nothing
        Catch ex As Exception

        End Try
    End Sub

    Protected Sub cmdFind_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdFind.Click
        chk_Filter_CheckedChanged(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Reads the stored UNC path and checks that the file exists on disk. With no TvName,
    ''' pTemplateId is matched as a template id; with "AllDocs" it is matched as a path. The client
    ''' alert receives 'NotDatabase' when no path is stored and 'NotPhysical' when the file is
    ''' missing.
    ''' </summary>
    Private Function lf_CheckFileExists(ByVal pTemplateId As String, Optional ByVal TvName As String = "") As Boolean

        Try

            Dim sSql As String
            If TvName = "" Then
                sSql = "SELECT  file_unc_path FROM pref_document_template WHERE pref_document_template_id= '" + gf_CleanString(pTemplateId) + "';"
            End If

            If TvName = "AllDocs" Then
                sSql = "SELECT file_unc_path FROM pref_document_template WHERE file_unc_path= '" + gf_CleanString(pTemplateId) + "';"
            End If

            Dim PFileUNCPaths As String = mdlData.gf_ExecuteQueryScalar(sSql, CType(HttpContext.Current.Session.Item("cnGlobal"), SqlConnection))
            If PFileUNCPaths <> "" Then
                If File.Exists(PFileUNCPaths) Then
                    Return True
                Else
                    ScriptManager.RegisterStartupScript(Me, Me.GetType(), "docnotexists", "fp_showAlertIfNodocExists('NotPhysical');", True)
                    Return False
                End If
            Else
                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "docnotexists", "fp_showAlertIfNodocExists('NotDatabase');", True)
                Return False
            End If
        Catch ex As Exception
            ' Errors return False without registering an alert.
            Return False
        End Try


    End Function

    ''' <summary>
    ''' Returns True only when dt has a row whose file_unc_path equals fileUncPath; a null or empty
    ''' table returns False.
    ''' </summary>
    Private Function CheckNodeIsSaved(ByVal node As TreeNode, Optional ByVal fileUncPath As String = "", Optional ByVal ProjectDocsStructure As String = "", Optional ByRef dt As DataTable = Nothing) As Boolean
        Try

            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                Dim documents() As DataRow
                ' Single quotes are doubled so that a path such as "it's.doc" stays a valid
                ' DataTable.Select literal.
                documents = dt.Select("file_unc_path = '" & fileUncPath.Replace("'", "''") & "'")
                If documents IsNot Nothing AndAlso documents.Length > 0 Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If

        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Loads into dtUNCPath every non-null path from both the document and pref_document_template
    ''' tables, with slashes turned into backslashes. UNION ALL keeps duplicate paths.
    ''' </summary>
    Private Sub fp_GetFileUNCPaths()
        Try
            Dim sSql As String = "SELECT replace(file_unc_path,'/','\') AS file_Unc_path FROM document " & _
                                 "where file_unc_path is not null"
            sSql += " Union all "
            sSql += "SELECT replace(file_unc_path,'/','\') AS file_Unc_path FROM pref_document_template " & _
                    "WHERE file_unc_path is not null;"

            ' If the query fails, dtUNCPath keeps its previous value.
            dtUNCPath = mdlData.gf_GetDataTable2(CType(HttpContext.Current.Session.Item("cnGlobal"), SqlConnection), sSql)
        Catch ex As Exception

        End Try
    End Sub

End Class
