' Manages the document list page: it restores a per-user saved sort order into ViewState, keeps
' filter inputs in Session, and deletes document records whose file is missing on disk. The
' deletion pass reads IDs and paths from the grid, so the grid must already be filled.
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class Project_Documents
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Any error, such as a column index outside the grid, is swallowed after OrderBy is set, so
    ''' the header just stays unstyled.
    ''' </summary>
    Private Sub fp_getGridSortOrder()
        Try
            Dim sID As String = ""
            Dim sVal As String = "ProjectDocumentListSortOrder|" + Session("gs_user_Id")
            Dim sVals As String = gf_GetSettings(sID, sVal, "", "String")
            ' An empty result means the user has no saved order.
            If sVals = "" Then
                ViewState("OrderBy") = "document_date ASC"
            Else
                ' The saved setting reads "column index|header CSS class|order expression", so
                ' "2|sortAsc|title ASC" sorts by title ASC and styles column 2. When no column
                ' matched it reads "|order expression": the order expression is the last part
                ' and the empty index is swallowed below.
                ViewState("OrderBy") = sVals.Split("|"c)(sVals.Split("|"c).Length - 1)
                Dim iCol As Integer = CInt(sVals.Split("|"c)(0))
                grid.Columns(iCol).HeaderStyle.CssClass = sVals.Split("|"c)(1)
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Each filter input is copied to Session on change so it persists across requests.
    ''' </summary>
    Private Sub txtTitle_TextChanged(sender As Object, e As EventArgs) Handles txtTitle.TextChanged
        Session("Doc_txtTitle") = txtTitle.Text
    End Sub
    Private Sub ddlOperator_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddlOperator.SelectedIndexChanged
        Session("Doc_ddlOperator") = ddlOperator.SelectedValue
    End Sub
    Private Sub txtContains_TextChanged(sender As Object, e As EventArgs) Handles txtContains.TextChanged
        Session("Doc_txtContains") = txtContains.Text
    End Sub

    Private Sub fp_DeleteOrphanDocuments()
        'Check for orphan documents
        Dim docs As New Document
        Dim docprj As New document_project
        Dim docscont As New document_contact


        ' Cell 0 holds the document ID and cell 1 the file path.
        For Each item As DataGridItem In grid.Items

            Dim fexists As Boolean = System.IO.File.Exists(item.Cells(1).Text)
            If fexists = False Then
                Dim docid As String = item.Cells(0).Text
                ' Guid.Parse throws on text that is not a GUID, and nothing here catches it.
                docs.Delete_document(Guid.Parse(docid))
                docprj.Delete_document_project(Guid.Parse(docid), docid)
                docscont.Delete_document_contact(Guid.Parse(docid), docid)

            End If

        Next
        ' With no tree node selected the grid is not reloaded; the root node reloads through the
        ' filters or the full list, and any other node reruns its selection handler.
        If tvDocuments.SelectedNode IsNot Nothing Then
            If tvDocuments.Nodes(0).Selected Then
                If chkUseFilter.Checked Then
                    ff_HandleFilters()
                Else
                    fp_FillGrid("")
                End If


            Else
                tvDocuments_SelectedNodeChanged(Nothing, Nothing)
            End If
        End If

    End Sub

End Class
