Imports System.IO
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Partial Public Class Project_Documents
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    ''' <summary>
    ''' Rows-per-page selector. Its selected value is parsed as the grid's PageSize in
    ''' fp_LoadSelectedDocuments, so every item value must be a whole number.
    ''' </summary>
    Protected WithEvents ddrowsel As System.Web.UI.WebControls.DropDownList
    ''' <summary>
    ''' Hidden by fp_SaveLinkeddocs before it checks whether a node already has a document record.
    ''' </summary>
    Protected WithEvents lblUnsavedNode As System.Web.UI.WebControls.Label
    Protected WithEvents tvDocuments As System.Web.UI.WebControls.TreeView
    Protected WithEvents chkUseFilter As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkShowAll As System.Web.UI.WebControls.CheckBox
    Protected WithEvents ddlTypeFilter As System.Web.UI.WebControls.DropDownList
    Protected WithEvents grid As System.Web.UI.WebControls.DataGrid
    ''' <summary>
    ''' Holds the document_id of the selected folder's parent record. It holds the empty GUID when
    ''' the selected folder sits directly under the "Project Documents" root.
    ''' </summary>
    Protected WithEvents hdnParentID As System.Web.UI.WebControls.HiddenField
    ''' <summary>
    ''' Set by fp_PopulateRootLevel to the project directory and the second DocumentPath value,
    ''' joined with "^".
    ''' </summary>
    Protected WithEvents hdnDocPath As System.Web.UI.WebControls.HiddenField
    ''' <summary>
    ''' Rewritten for every saved row that binds, as "document_id^encoded title", so after binding
    ''' it holds the last such row's pair.
    ''' </summary>
    Protected WithEvents hdnDocumentId As System.Web.UI.WebControls.HiddenField
    ''' <summary>
    ''' Holds the value of the selected tree node, or is empty when the root is selected.
    ''' </summary>
    Protected WithEvents hdnSelectedMoveFolder As System.Web.UI.WebControls.HiddenField

#End Region

#Region "Global Variables"
#End Region

    ''' <summary>
    ''' Fills the document grid for the folder selected in tvDocuments. Node values are
    ''' "^"-separated, with the folder path in the third field:
    ''' "Folder^^C:/P1/Drawings^Drawings^...^0" gives "C:\P1\Drawings" after slash conversion. The
    ''' method finds the folder's document record and lists active non-folder documents whose
    ''' parent_id is that record. It then appends files found on disk that have no record, binds the
    ''' grid and updates paging and the total count.
    ''' </summary>
    Private Sub fp_LoadSelectedDocuments()
        Try
            If tvDocuments.SelectedNode Is Nothing Then Exit Sub
            ' With the root selected, the grid gets only its columns and there is no move target.
            If tvDocuments.Nodes(0).Selected = True Then
                Call fp_FillGridSchemaOnly()
                hdnSelectedMoveFolder.Value = ""
                Exit Sub
            End If
            hdnSelectedMoveFolder.Value = tvDocuments.SelectedNode.Value

            ' With "show all" checked, the move target is still recorded but the grid is left as
            ' already bound.
            If chkShowAll.Checked = True Then Exit Sub

            Dim lblUnsaved As Boolean
            ' Unsaved means the folder itself has no saved record. Later this forces the parent
            ' filter to the empty GUID.
            If Not CheckNodeIsSaved(tvDocuments.SelectedNode, tvDocuments.SelectedNode.Value.Split("^")(2).Replace("/", "\"), dtDocumentIds) Then
                lblUnsaved = True
            Else
                lblUnsaved = False
            End If

            Dim lsSql As String
            Dim lsType As String
            Dim lsParentId As String = "", lsDocId As String
            Dim lsParentPath As String

            Dim lsProjectid As String = Session("pid").ToString
            lsParentPath = tvDocuments.SelectedNode.Value.Split("^")(2).ToString.Replace("/", "\")

            Dim lsPath As String = lsParentPath

            ' Forward slashes in the stored path become backslashes before comparing, so records
            ' saved with either separator match. Quotes in the path are doubled for the SQL
            ' literal.
            lsSql = "SELECT document_id,is_link FROM document WHERE Replace(file_unc_path,'/','\')='" & lsPath.Replace("'", "''") & "' AND clc_project_id='" & lsProjectid & "';"
            Dim ldt As DataTable = New DataTable
            ldt = gf_GetDataTable2(CType(HttpContext.Current.Session.Item("cnGlobal"), SqlConnection), lsSql)

            ' No matching record leaves the id empty and the type "0". The empty id becomes the
            ' empty GUID below.
            If Not ldt Is Nothing AndAlso ldt.Rows.Count > 0 Then
                lsDocId = ldt.Rows(0).Item("document_id").ToString
                lsType = ldt.Rows(0).Item("is_link").ToString
            Else
                lsDocId = ""
                lsType = "0"
            End If

            lsParentId = lsDocId
            If lsParentId = "" Then lsParentId = Guid.Empty.ToString

            ' A TreeNode built from text alone uses that text as its value, so children of the
            ' root compare equal to "Project Documents". For them only hdnParentID is set, to the
            ' empty GUID.
            If tvDocuments.SelectedNode.Parent.Value <> "Project Documents" Then
                If Not tvDocuments.SelectedNode.Parent Is Nothing Then
                    lsParentPath = tvDocuments.SelectedNode.Parent.Value.Split("^")(2).ToString.Replace("/", "\")

                    '09-18-13:This code is added to fix special char issue -start
                    lsParentPath = lsParentPath.Replace("'", "''")
                    ' Looks up the parent folder's record so its id can be kept in hdnParentID.
                    lsSql = "SELECT document_id FROM document WHERE Replace(file_unc_path,'/','\')='" & lsParentPath & "' AND clc_project_id='" & lsProjectid & "';"
                    '09-18-13:This code is added to fix special char issue-end
                    lsParentPath = mdlData.gf_ExecuteQueryScalar(lsSql, CType(HttpContext.Current.Session.Item("cnGlobal"), SqlConnection))

                    hdnParentID.Value = lsParentPath

                    ' The selected folder's id is fetched again, this time comparing the stored
                    ' path as is, and it replaces the id found earlier. An empty result falls back
                    ' to the empty GUID below.
                    lsSql = "SELECT document_id FROM document WHERE file_unc_path='" & lsPath.Replace("'", "''") & "'  AND clc_project_id='" & lsProjectid & "';"


                    lsDocId = mdlData.gf_ExecuteQueryScalar(lsSql, CType(HttpContext.Current.Session.Item("cnGlobal"), SqlConnection))

                    lsParentId = lsDocId
                Else
                    hdnParentID.Value = ""
                    lsParentId = Guid.Empty.ToString
                End If
            Else
                hdnParentID.Value = Guid.Empty.ToString
            End If

            ' For an unsaved folder, the grid lists documents whose parent_id is the empty GUID.
            If lblUnsaved = True Then
                lsParentId = Guid.Empty.ToString
            End If
            If lsParentId = "" Then
                lsParentId = Guid.Empty.ToString
            End If
            If lsType = "" Then
                lsType = "0"
            End If

            ' The date column shows the email's sent time when a linked Email row has one, and the
            ' document date otherwise. Rows without an icon get the Close.gif image. Only active,
            ' non-folder documents linked to the project through document_project are returned.
            lsSql = "SELECT  d.document_id , isNull(d.clc_file_type_icon,'../AO_Images/Close.gif')as clc_file_type_icon , d.title as 'Title', d.description as 'Description',file_unc_path,"
            lsSql &= "d.clc_file_type ,CASE WHEN E.email_sent_on IS NULL THEN d.document_date ELSE E.email_sent_on END as 'document_date', d.created_by_id,ut.clc_user_name, UT.initials "
            lsSql &= "FROM document d "
            lsSql &= "INNER JOIN document_project b ON  d.document_id = b.document_id "
            lsSql &= "LEFT JOIN user_table ut ON  d.created_by_id= ut.user_id "
            lsSql &= "LEFT JOIN Email E ON  d.document_id= E.document_id "
            lsSql &= "WHERE b.project_id = '" & lsProjectid & "' "
            lsSql &= "and d.document_status = 'active' and (d.is_folder is null or d.is_folder=0)"

            lsSql &= "AND d.parent_id='" & lsParentId & "'"

            ' When the fifth flag of the DocSec session value is "0", the list is narrowed to
            ' documents created by the current user.
            If Session("DocSec")(4) = "0" Then
                lsSql += "and d.created_by_id='" + Session("gs_user_id") + "'"
            End If

            ' The sort clause kept in ViewState is appended as text when present.
            If ViewState("OrderBy") <> "" Then
                lsSql += " ORDER BY  " & ViewState("OrderBy") & ""
            End If


            Dim ldt_grid As DataTable = New DataTable
            ldt_grid = gf_GetDataTable2(CType(HttpContext.Current.Session.Item("cnGlobal"), SqlConnection), lsSql)

            ' Disk files missing from the result are added as extra rows, so the count and paging
            ' below include them.
            If lblUnsaved = True Then
                Match_SPhysicalFiles(tvDocuments.SelectedNode, lsPath, ldt_grid, "True")
            Else
                Match_SPhysicalFiles(tvDocuments.SelectedNode, lsPath, ldt_grid, "False")
            End If
            ' The page size is set before DataBind, and paging is turned off for an empty table.
            grid.PageSize = Integer.Parse(ddrowsel.SelectedValue)
            If IsNothing(ldt_grid) OrElse ldt_grid.Rows.Count = 0 Then
                grid.AllowPaging = False
            Else
                grid.AllowPaging = True
                grid.PageSize = ddrowsel.SelectedValue
                fp_handleGridPaging(ldt_grid.Rows.Count)
            End If


            grid.DataSource = ldt_grid
            grid.DataBind()
            ' Counted after the disk files were merged in, so the total covers both sources.
            Dim lintRecordCnt As Single
            If Not grid.DataSource Is Nothing Then
                lintRecordCnt = ldt_grid.Rows.Count
            End If
            fp_setGridtotalRecords(lintRecordCnt)

        Catch ex As Exception
            ' When binding fails on a later page, such as with an index left past the last page,
            ' the grid steps back one page and rebinds. A failure on page 0 is rethrown.
            If grid.CurrentPageIndex = 0 Then Throw
            grid.CurrentPageIndex = grid.CurrentPageIndex - 1
            grid.DataBind()
        End Try
    End Sub


    ''' <summary>
    ''' Appends a row to dt for each non-hidden file directly inside dirPath whose full path is not
    ''' already in dt's file_unc_path column. New rows carry the empty GUID as document_id, which
    ''' grid_ItemDataBound uses to treat them as unsaved files. Any exception, such as a missing
    ''' directory, is swallowed and leaves dt with whatever rows were added so far.
    ''' </summary>
    Private Sub Match_SPhysicalFiles(ByVal node As TreeNode, ByVal dirPath As String, ByVal dt As DataTable, Optional ByVal IsNodeUnsaved As String = "")
        Try
            Dim dir As New System.IO.DirectoryInfo(dirPath)
            Dim rowCount As Integer = dt.Rows.Count

            Dim dtNew As New DataTable
            ' DefaultIfEmpty yields one Nothing entry when dt has no rows, so the Contains check
            ' below still runs against a list.
            Dim distinctlist As List(Of String) = (From file_unc_path In dt
                                                   Select unc_path = file_unc_path.Item("file_unc_path").ToString).DefaultIfEmpty.ToList

            ' Slashes in the disk path become backslashes before comparing, so only stored paths
            ' in that form match. An empty folder yields a single Nothing entry, which the loop
            ' skips.
            Dim Listfile As List(Of FileInfo) = (From s In dir.GetFiles()
                                                 Where Not distinctlist.Contains(s.FullName.Replace("/", "\"))
                                                 Select s).DefaultIfEmpty.ToList

            Dim fi As FileInfo
            For Each fi In Listfile
                If fi Is Nothing Then
                ElseIf (fi.Attributes And FileAttributes.Hidden) = FileAttributes.Hidden Then
                Else
                    Dim dr As DataRow = dt.NewRow
                    Dim lsExtType As String = fi.Extension

                    Dim lspref_document_type As String
                    Dim str As String
                    If fi.Name.Contains(".") Then
                        ' The extension ".pdf" split on "." gives "pdf" at index 1 (the string "1"
                        ' is converted to an index), and that is looked up as a document type.
                        lspref_document_type = pref_document_type.gf_GetDocType(fi.Extension.Split(".")("1"), False)
                    Else
                        lspref_document_type = Guid.Empty.ToString
                    End If
                    If lspref_document_type = "" Then
                        lspref_document_type = Guid.Empty.ToString
                    End If
                    ' The row's icon and type label come from pref_document_type. With the empty
                    ' GUID this query finds no row, and the else branch below supplies the default
                    ' icon.
                    str = "SELECT  ext_type,clc_image_scaled from pref_document_type where pref_document_type_id='" & lspref_document_type & "';"
                    Dim dt_image As DataTable = New DataTable
                    dt_image = gf_GetDataTable2(CType(HttpContext.Current.Session.Item("cnGlobal"), SqlConnection), str)

                    ' The empty GUID marks the row as an unsaved disk file for grid_ItemDataBound.
                    dr.Item("document_id") = Guid.Empty
                    If lspref_document_type <> "00000000-0000-0000-0000-000000000000" AndAlso lspref_document_type <> "" Then
                        dr.Item("clc_file_type_icon") = dt_image.Rows(0)("clc_image_scaled")
                        dr.Item("clc_file_type") = dt_image.Rows(0)("ext_type")
                    Else
                        dr.Item("clc_file_type_icon") = "../AO_Images/Close.gif"
                    End If

                    dr.Item("title") = fi.Name
                    dr.Item("description") = ""
                    dr.Item("file_unc_path") = fi.FullName.Replace("/", "\")

                    Dim strDocdate As DateTime
                    ' The file's last write time serves as the document date, and the current user
                    ' is shown as creator.
                    strDocdate = File.GetLastWriteTime(dr.Item("file_unc_path").ToString)
                    dr.Item("document_date") = strDocdate
                    dr.Item("created_by_id") = Session("gs_user_id")
                    dr.Item("clc_user_name") = ""

                    dt.Rows.Add(dr)

                End If
            Next

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Binds the type filter to every distinct type from pref_document_type in ascending order. A
    ''' blank row is inserted first, so the first item selects no type. Errors leave the list
    ''' unbound.
    ''' </summary>
    Private Sub fp_fillCombo()

        Try
            Dim lsSql As String
            Dim dr As DataRow
            Dim ldt As New DataTable

            lsSql = "SELECT DISTINCT ext_type,pref_document_type_id FROM pref_document_type ORDER BY ext_type asc;"
            ldt = gf_GetDataTable2(CType(HttpContext.Current.Session.Item("cnGlobal"), SqlConnection), lsSql)
            dr = ldt.NewRow
            ldt.Rows.InsertAt(dr, 0)

            ddlTypeFilter.DataSource = ldt
            ddlTypeFilter.DataTextField = "ext_type"
            ddlTypeFilter.DataValueField = "pref_document_type_id"
            ddlTypeFilter.DataBind()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub grid_DataBinding(ByVal sender As Object, ByVal e As System.EventArgs) Handles grid.DataBinding
        Try

            ' Runs on each grid bind. It passes the bound source, its document_id column, the
            ' "DocumentIDs" key and a comma separator to the helper.
            TypeHelper.gf_SetSessionListID(grid.DataSource, "document_id", "DocumentIDs", ",")
        Catch ex As Exception

        End Try
    End Sub

    Private Sub grid_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles grid.DeleteCommand

    End Sub
    ''' <summary>
    ''' Moves to the requested page. With the filter on, the filtered table kept in ViewState is
    ''' rebound; otherwise fp_FillGrid("") reloads the grid.
    ''' </summary>
    Private Sub grid_PageIndexChanged(ByVal source As System.Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles grid.PageIndexChanged
        Try
            grid.CurrentPageIndex = e.NewPageIndex
            If chkUseFilter.Checked Then
                grid.DataSource = ViewState("gridFilteredDatasource")
                grid.DataBind()
            Else
                fp_FillGrid("")
            End If

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Wires client actions for each data row; the first cell holds the document_id and the second
    ''' the text passed to File.Exists. With the colour scheme on, non-email rows whose file is
    ''' missing turn red and unsaved disk files (empty GUID) turn green. Email rows open EmailInfo
    ''' and other rows open the document info view. Unsaved rows get a save button and a delete that
    ''' posts "DeleteRedDocs". Saved rows get a client delete call, unless the DocSec delete flag is
    ''' "0", which shows a security message instead.
    ''' </summary>
    Protected Sub grid_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles grid.ItemDataBound
        Dim lstitle As String
        Dim lspath As String
        Try
            If Not (e.Item.ItemType = ListItemType.Footer Or e.Item.ItemType = ListItemType.Header) Then
                lspath = e.Item.Cells(0).Text
                lstitle = e.Item.Cells(1).Text
                ' Backslashes and quotes are escaped, then the title is URL-encoded so it can sit
                ' inside the JavaScript string and the query string.
                lstitle = lstitle.Replace("\", "\\").Replace("'", "''")
                lstitle = HttpUtility.UrlEncode(lstitle)
                If Me.ViewState("ShowDocColorScheme") = True Then
                    If (CType(e.Item.FindControl("lblType"), Label).Text.ToUpper) <> "EMAIL" Then
                        If Not File.Exists(e.Item.Cells(1).Text) Then
                            e.Item.Style.Add("color", "red")

                        End If
                        ' Added after the red style, so an unsaved file row ends up green.
                        If lspath = Guid.Empty.ToString Then
                            e.Item.Style.Add("color", "green")
                        End If
                    End If
                End If
                If CType(e.Item.FindControl("lblType"), Label).Text.ToUpper = "EMAIL" Then
                    CType(e.Item.FindControl("lnkEditDoc"), Image).Attributes.Add("onclick", "window.open('../DocumentManagement/EmailInfo.aspx?Page=Project&cancel=documentsTab&requestFrom=../Project/ProjectDetailView.aspx&Id=" + lspath + "','EmailInfo','toolbar=no,menubar=no,scrollbars=no,statusbar=no,resizable:no,height=640,width=920,left=80,top=50');return false;")
                Else
                    CType(e.Item.FindControl("lnkEditDoc"), Image).Attributes.Add("onclick", "window.open('../Project/ProjectDocumentInfoView.aspx?Page=Project&cancel=documentsTab&requestFrom=../Project/ProjectDetailView.aspx&docId=" + lspath + "&docPath=" + lstitle + "','newwin','toolbar=no,menubar=no,scrollbars=no,statusbar=no,resizable:no,height=600,width=1080,left=80,top=50');return false;")
                End If
                If e.Item.Cells(0).Text = "00000000-0000-0000-0000-000000000000" Then
                    CType(e.Item.FindControl("cmd_deleteDoc"), ImageButton).CommandName = "DeleteRedDocs"
                    CType(e.Item.FindControl("cmd_deleteDoc"), ImageButton).Attributes.Remove("onclick")

                    If Session("DocSec")(0) = "0" Then
                        CType(e.Item.FindControl("cmd_deleteDoc"), ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('Delete', 'Document'); return false;")

                    Else
                        ' The second cell's text is escaped for the JavaScript string literal.
                        CType(e.Item.FindControl("cmd_deleteDoc"), ImageButton).Attributes.Add("onclick", "deleteReddocsAlert('" + e.Item.Cells(1).Text.Replace("\", "\\").Replace("'", "''") + "'); return false;")

                    End If


                    ' Turns the edit icon into a save button: with the client handler removed, a
                    ' click posts back with the "Update" command.
                    CType(e.Item.FindControl("lnkEditDoc"), ImageButton).Attributes.Remove("onclick")
                    CType(e.Item.FindControl("lnkEditDoc"), ImageButton).CommandName = "Update"
                    CType(e.Item.FindControl("lnkEditDoc"), ImageButton).ImageUrl = "~/imagescss/icons_Small/bullet_disk.png"
                    CType(e.Item.FindControl("lnkEditDoc"), ImageButton).ToolTip = "Save this file"

                Else

                    hdnDocumentId.Value = lspath & "^" & lstitle
                    If Session("DocSec")(0) = "0" Then
                        CType(e.Item.FindControl("cmd_deleteDoc"), Image).Attributes.Add("onclick", "javascript: ShowSecurityMessage('Delete', 'Document');return false;")
                    Else
                        CType(e.Item.FindControl("cmd_deleteDoc"), ImageButton).Attributes.Remove("onclick")
                        CType(e.Item.FindControl("cmd_deleteDoc"), ImageButton).Attributes.Add("onclick", "javascript:BtnCallType('" & hdnDocumentId.Value & "');return false;")
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Builds the tree root "Project Documents", selects it, and fills its children from the
    ''' project's directory on disk, expanding the root. The directory comes from
    ''' Document.DocumentPath for the session project; if it is Nothing, the root stays without
    ''' children. Errors are swallowed, leaving whatever part of the tree was already built.
    ''' </summary>
    Private Sub fp_PopulateRootLevel()
        Dim TNNode As TreeNode

        Dim lsProjectNumber As String
        Dim lsProjectid As String
        Dim isQueryNode As Nullable(Of Boolean)

        Try
            lsProjectNumber = Session("pnum")
            lsProjectid = ""
            TNNode = New TreeNode("Project Documents")
            tvDocuments.Nodes.Add(TNNode)
            tvDocuments.Nodes(0).Selected = True
            Dim lsDirectory_path As String = Document.DocumentPath(Session("pid"), 0)

            Document.gf_Create_Directory(lsDirectory_path)

            If lsDirectory_path = Nothing Then Exit Sub
            lsProjectid = Document.DocumentPath(Session("pid"), 1)


            ' If the path as returned does not exist, forward slashes are swapped for backslashes
            ' and existence is checked again below.
            If Not Directory.Exists(lsDirectory_path) Then
                lsDirectory_path = lsDirectory_path.Replace("/", "\")

                lsProjectid = lsProjectid.Replace("/", "\")
            End If


            hdnDocPath.Value = lsDirectory_path & "^" & lsProjectid
            If System.IO.Directory.Exists(lsDirectory_path) Then
                FillChildNodes(TNNode, lsDirectory_path, False)
                tvDocuments.Nodes(0).Expanded = True
            End If

        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Creates a linked document record (is_link = 1) for a file or folder on disk when
    ''' CheckNodeIsSaved finds none. A node is built with the same "^" layout as the tree nodes,
    ''' e.g. "pdf^^C:\P1\a.pdf^a.pdf^&lt;date&gt;^0", so the saved-check finds the path in the third
    ''' field. The parent_id comes from the record whose path equals parentPath. A document_project
    ''' row then links the new document to the session project, and the new id is kept in
    ''' ViewState("docId"). Any failure is swallowed.
    ''' </summary>
    Private Sub fp_SaveLinkeddocs(ByVal docName As String, ByVal docDate As DateTime, ByVal fileUncPath As String, ByVal parentPath As String, ByVal docType As String)
        Try

            Dim TNode As New TreeNode(docName)
            Dim lsDocType As String

            TNode.Value = docType & "^^" & fileUncPath & "^" & docName & "^" & docDate & "^0"
            lblUnsavedNode.Visible = False

            If Not CheckNodeIsSaved(TNode, parentPath, dtDocumentIds) Then
                Dim lsProjectId As String
                lsProjectId = ""
                lsProjectId = Session("pid")

                Dim lsDocPath As String

                Dim ldoc As Document
                ldoc = New Document

                With ldoc
                    .document_id = Guid.NewGuid
                    .file_name = docName
                    .create_date = Date.Now
                    Try
                        ' If the file's write time can't be read, both the modify date and the
                        ' document date fall back to now.
                        .modify_date = AOCulture.gf_ConvertToSystemDate(File.GetLastWriteTime(fileUncPath))
                        .document_date = docDate
                    Catch ex As Exception
                        .modify_date = Date.Now
                        .document_date = Date.Now
                    End Try
                    .title = docName
                    lsDocPath = fileUncPath
                    If lsProjectId <> "" Then
                        Dim lsSql As String
                        ' The parent folder's record is found by its path within the session
                        ' project. No match leaves parent_id unset.
                        lsSql = "SELECT d.document_id  FROM document d INNER JOIN document_project dp on d.document_id=dp.document_id WHERE dp.project_id='" & lsProjectId & "' AND d.file_unc_path='" & parentPath.Replace("/", "\").Replace("'", "''") & "';"
                        Dim lsDocId As String
                        lsDocId = mdlData.gf_ExecuteQueryScalar(lsSql, CType(HttpContext.Current.Session.Item("cnGlobal"), SqlConnection))
                        If lsDocId <> "" Then
                            .parent_id = System.Guid.Parse(lsDocId)
                        End If
                        .clc_project_id = System.Guid.Parse(lsProjectId)
                        .clc_project_number = CStr(Session("pnum"))
                        .clc_project_name = CStr(Session("pname"))
                    End If

                    .ol_client_id = 1
                    .last_viewed_by_id = System.Guid.Parse(CStr(Session("gs_user_id")))
                    .last_viewed_date = Date.Now
                    .created_by_id = System.Guid.Parse(CStr(Session("gs_user_id")))
                    .modified_by_id = System.Guid.Parse(CStr(Session("gs_user_id")))
                    .document_status = "Active"
                    .doc_path = lsDocPath.Replace("/", "\").Replace("'", "''")
                    .file_name = docName
                    .file_unc_path = lsDocPath.Replace("/", "\").Replace("'", "''")
                    .is_link = 1
                    ' Folders look up the type named "Folder". Files use the text after the first
                    ' dot, so "a.pdf" gives "pdf"; a name with no dot is looked up whole.
                    If docType = "Folder" Then
                        lsDocType = pref_document_type.gf_GetDocType(docType, True)
                    Else
                        Dim lsExtType As String
                        lsExtType = System.IO.Path.GetExtension(fileUncPath)
                        .clc_file_ext = lsExtType
                        If docName.Contains(".") Then
                            lsDocType = pref_document_type.gf_GetDocType(docName.Split(".")(1), False)
                        Else
                            lsDocType = pref_document_type.gf_GetDocType(docName, False)
                        End If

                    End If
                    ' An unknown type stores the empty GUID as the type id and leaves the type
                    ' name and icon unset.
                    If lsDocType <> "" Then

                        .clc_file_type_id = Guid.Parse(lsDocType)
                        Dim lspref_document_type As String
                        lspref_document_type = "SELECT  ext_type,clc_image_scaled from pref_document_type where pref_document_type_id='" & .clc_file_type_id.ToString & "';"
                        Dim ldt_image As DataTable = New DataTable
                        ldt_image = gf_GetDataTable2(CType(HttpContext.Current.Session.Item("cnGlobal"), SqlConnection), lspref_document_type)


                        If Not ldt_image Is Nothing AndAlso ldt_image.Rows.Count > 0 Then
                            .clc_file_type = ldt_image.Rows(0)("ext_type")
                            .clc_file_type_icon = ldt_image.Rows(0)("clc_image_scaled")
                        End If
                    Else
                        .clc_file_type_id = Guid.Parse("00000000-0000-0000-0000-000000000000")
                    End If
                    If docType = "Folder" Then
                        .is_folder = 1
                    Else
                        .is_folder = 0
                    End If

                    .Insert_document()
                End With


                ' The project link is written only after Insert_document, and only when the
                ' session holds a project id.
                If lsProjectId <> "" Then
                    Dim ldoc_project As document_project
                    ldoc_project = New document_project

                    With ldoc_project
                        .document_project_id = System.Guid.NewGuid
                        .document_id = ldoc.document_id
                        .project_id = Guid.Parse(lsProjectId)
                        .ol_client_id = ldoc.ol_client_id
                        .Insert_document_project()
                    End With

                End If

                ViewState("docId") = ldoc.document_id
            End If


        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Selects the tree node whose value path is lsValuePath. With pIsParent False, each ancestor
    ''' is expanded first: for "A\B\C" the loop expands "A", then "A\B", growing lsArr(0) by one
    ''' segment per pass. FindNode then searches for the full "A\B\C". A missing node leaves the
    ''' selection unchanged, and errors are swallowed.
    ''' </summary>
    Public Sub fp_SelectNode(ByVal lsValuePath As String, Optional ByVal pIsParent As Boolean = True)
        Try
            If pIsParent = False Then
                Dim lsArr() As String = lsValuePath.Split("\")
                For i As Integer = 0 To lsArr.Length - 2
                    Me.tvDocuments.FindNode(lsArr(0)).Expand()
                    lsArr(0) = lsArr(0) & "\" & lsArr(i + 1)
                Next
            End If

            Dim TNNode As System.Web.UI.WebControls.TreeNode
            TNNode = Me.tvDocuments.FindNode(lsValuePath)


            If Not TNNode Is Nothing Then
                TNNode.Selected = True
            End If
        Catch ex As Exception
        End Try
    End Sub

End Class
