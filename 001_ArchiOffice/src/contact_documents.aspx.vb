Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient
Imports System.Data
Imports System.Object
Imports System.Web.HttpContext
Imports System.IO


Partial Public Class contact_documents : Inherits System.Web.UI.Page
    ''' <summary>
    ''' Shadowed by the local DataTable variables that fp_GetContactDocuments and
    ''' fp_populatefilterdropdowns declare, so those methods never read or write this field.
    ''' </summary>
    Dim dt As DataTable = Nothing
    Dim dr As DataRow = Nothing
    ''' <summary>
    ''' Query text shared by fp_GetContactDocuments and fp_populatefilterdropdowns; each of them
    ''' rebuilds it from its first assignment, so a leftover value from an earlier call never leaks
    ''' into a new query.
    ''' </summary>
    Dim ls_SQL As String = ""
    Dim data_set As New DataSet
    ''' <summary>
    ''' Created anew at the start of every query method, so no connection object is carried across
    ''' requests in this field.
    ''' </summary>
    Dim sqlnative As SQLNative

    Dim l_dtrow As DataRow
    Dim sql_data As String = String.Empty
    ''' <summary>
    ''' A request is served only when Session("ID") matches the current SessionID; otherwise the
    ''' time-out message is written and Response.End stops the page. On the first request the saved
    ''' sort order is loaded before the grid is bound, and the grid is bound before the filter
    ''' dropdowns are filled, so that first query carries no filter clauses.
    ''' </summary>
    Protected Sub Page_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        ' Default ordering for postbacks that reach the query before any sort has been stored; on
        ' first load fp_getGridSortOrder replaces it.
        If Me.ViewState("orderby") Is Nothing Then Me.ViewState("orderby") = "description ASC"

        If Not Page.IsPostBack Then
            ViewState("ShowDocColorScheme") = Document.Show_document_colorScheme(Session("gs_user_id").ToString)
            fp_getGridSortOrder()
            getAssignedProject()
            fp_GetContactDocuments()
            fp_populatefilterdropdowns()
            AOCulture.gf_SaveUserPageView(Me, LorleNia.Security.SecModules.Contacts, "Contact_Documents", Session("Contactid"))
        End If

        ' ListItem attributes are not kept in ViewState, so the Title tooltip, which shows each
        ' project's full text, has to be added again on every request.
        If Not DDproj Is Nothing Then
            For Each i As ListItem In DDproj.Items
                i.Attributes.Add("Title", i.Text)
            Next

        End If

        ' The form field named by postEventSourceID carries a text command from client script:
        ' "Link" or "Both" deletes the selected document, "ReBindGrid" requeries, and "OpenDoc"
        ' streams a file.
        If Page.IsPostBack() AndAlso Not IsNothing(Request.Form(Me.postEventSourceID)) Then
            ' Deletion runs only when element 5 of the SecContact session array is "1"; without it
            ' the request falls through to the other checks and changes nothing.
            If (Request.Form(Me.postEventSourceID).Trim = "Link" Or Request.Form(Me.postEventSourceID).Trim = "Both") AndAlso Session("SecContact")(5).ToString = "1" Then
                fp_DeleteDocumentFromGrid(Request.Form(Me.postEventSourceID).Trim)
            End If
            If Request.Form(Me.postEventSourceID).Trim = "ReBindGrid" Then
                fp_GetContactDocuments()
            End If
            If Request.Form(Me.postEventSourceID).Trim = "OpenDoc" Then
                downLoadFile()
            End If
        End If


    End Sub
    ''' <summary>
    ''' Reads the path that client script placed in hdnStoreDocPath. Any exception is swallowed, so
    ''' a failed download leaves the page as it was and shows no message.
    ''' </summary>
    Private Sub downLoadFile()
        Try
            Dim strDocPAth As String = hdnStoreDocPath.Value

            Document.gf_DownloadFile(Me, strDocPAth, "")
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' hdnDocumentId holds "id^path", and only the part before the first "^" is used as the
    ''' document id. "Link" removes just this contact's link to the document. Any other value
    ''' removes the document, project and contact rows, and "Both" also deletes the stored file.
    ''' That match is case-sensitive, while "Link" is compared in upper case.
    ''' </summary>
    Private Sub fp_DeleteDocumentFromGrid(ByVal DocType As String)
        Dim iDocumentManager As Document
        Dim IdocumentProject As document_project
        Dim iDocumentContact As document_contact
        Dim strDocPAth As String
        Dim strDocId As String
        Try
            iDocumentManager = New Document
            IdocumentProject = New document_project
            iDocumentContact = New document_contact


            ' Example: "3f2a…^C%3a%5cdocs%5ca.pdf" yields "3f2a…". Guid.Parse throws if that part
            ' is not a GUID, which sends control to the Catch alert.
            strDocId = hdnDocumentId.Value.Split("^")(0)

            ' The file path is resolved before any rows are deleted; the disk delete further down
            ' uses this value after those rows are gone.
            strDocPAth = Document.getdocFileUNCPath(strDocId, False, "")
            If DocType.ToUpper() = "LINK" Then
                Document.Delete_document_Link(System.Guid.Parse(strDocId), System.Guid.Parse(Session("ContactId").ToString), "CONTACT")
                ' Exit Sub still runs the Finally block, so the grid is rebound after a link
                ' removal too.
                Exit Sub
            End If

            ' delete the document in Document table.
            iDocumentManager.Delete_document(System.Guid.Parse(strDocId))

            ' delete the document in Document_project table.
            IdocumentProject.Delete_document_project(System.Guid.Parse(strDocId), strDocId)

            'delete the document in Document_contact table.
            iDocumentContact.Delete_document_contact(System.Guid.Parse(strDocId), strDocId)

            ' Only "Both" removes the physical file; a missing file is skipped rather than raising
            ' an error.
            If DocType = "Both" Then
                ' delete the document stored in server. 
                If System.IO.File.Exists(strDocPAth) Then
                    System.IO.File.Delete(strDocPAth)
                End If
            End If
        Catch ex As Exception
            ' A failure in any step shows this one generic alert. Steps already completed before
            ' the failure are not rolled back here.
            Page.ClientScript.RegisterStartupScript(Me.GetType(), "DocumentDeleteError", "alert('The document could not be fully deleted.');", True)
        Finally
            ' Runs on success, failure and early exit alike, so the grid always reflects whatever
            ' the database now holds.
            fp_GetContactDocuments()

        End Try
    End Sub

    ''' <summary>
    ''' Fills hdnProjectId only when the contact has exactly one active project, as
    ''' "id^number^name", for example "9c1e…^1024^Library". With zero or several projects the hidden
    ''' field keeps its previous value.
    ''' </summary>
    Private Sub getAssignedProject()

        Dim strQuery As String = "SELECT p.project_name,p.project_id,p.project_number FROM project p INNER JOIN Project_contact pc on p.project_id=pc.project_id where p.status='Active' AND pc.contact_id='" & Session("ContactId") & "'"
        Dim dt As New DataTable
        dt = gf_GetDataTable2(CType(Current.Session("cnGlobal"), SqlConnection), strQuery)
        If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
            If dt.Rows.Count = 1 Then
                hdnProjectId.Value = dt.Rows(0)("project_id").ToString() & "^" & dt.Rows(0)("project_number") & "^" & dt.Rows(0)("project_name")
            End If
        End If

    End Sub
    ''' <summary>
    ''' Lists documents linked to the current contact through document_contact, skipping folders and
    ''' attachments and limiting rows to the session's client. The dropdown filters, the permission
    ''' flag and the ViewState sort order are then appended. Nothing is queried or bound when there
    ''' is no ContactId in session.
    ''' </summary>
    Private Sub fp_GetContactDocuments()
        Dim dt As DataTable
        sqlnative = New SQLNative
        If Not Session("ContactId") Is Nothing AndAlso Session("ContactId") & "" <> "" Then
            ' Rows with no matching pref_document_type entry fall back to the Close.gif icon.
            ls_SQL = "SELECT d.document_id, isNull(pdt.clc_image_scaled,'../AO_Images/Close.gif')as clc_file_type_icon,"
            ls_SQL &= "c.clc_user_name, DC.document_contact_id, d.title,isnull(d.description,'')as description,d.clc_file_type,d.clc_file_type_id,d.clc_project_id,d.file_unc_path,"
            ' SQL Server style 101 formats the date as mm/dd/yyyy text, so sorting on c_date
            ' compares strings, not dates.
            ls_SQL &= " CONVERT(VARCHAR(10), d.document_date,101)  as c_date,d.clc_project_number,d.clc_project_name,c.created_by_id"
            ls_SQL &= " from document d inner join document_contact DC on d.document_id=DC.document_id"
            ls_SQL &= " left join [user_table] c  "
            ls_SQL &= " on d.created_by_id = c.user_id  "
            ' This condition sits in the ON clause of the LEFT JOIN. It only decides whether
            ' creator columns are filled and does not remove document rows.
            ls_SQL &= " and dc.ol_client_id = 1 "
            ls_SQL &= "Left join pref_document_type pdt on d.clc_file_type_id =pdt.pref_document_type_id"
            ls_SQL &= " where (d.is_folder IS NULL or d.is_folder = 0) and (d.is_attachment IS NULL or d.is_attachment = 0)"
            ls_SQL &= " AND DC.contact_id='" & Session("ContactId").ToString & "' and d.ol_client_id = " & Session("gs_ol_client").ToString & ""

            ' Index 0 is the blank item that fp_populatefilterdropdowns inserts, so only a real
            ' selection adds a clause. Type and creator are matched by display text, and project
            ' by the item value, which is the project id.
            If DDType.SelectedIndex > 0 Then
                ls_SQL += " AND clc_file_type='" & DDType.SelectedItem.Text.Replace("'", "''") & "'"
            End If


            If DDproj.SelectedIndex > 0 Then

                ls_SQL += " AND clc_project_id='" & DDproj.SelectedItem.Value.Replace("'", "''") & "'"
            End If


            If ddcreatedby.SelectedIndex > 0 Then
                ls_SQL += " AND c.clc_user_name='" & ddcreatedby.SelectedItem.Text.Replace("'", "''") & "'"
            End If


            ' Unless element 6 of SecContact is "1", the list is limited to documents the current
            ' user created.
            If Not Session("SecContact")(6).ToString = "1" Then
                ls_SQL += " AND d.created_by_id ='" & Session("gs_user_id").ToString & "'"
            End If

            ' Holds the exact ORDER BY text, such as "title DESC", as written by fp_Sort or
            ' restored by fp_getGridSortOrder.
            ls_SQL += " ORDER BY " & Me.ViewState("orderby") & ""

            dt = sqlnative.ExecuteSqlDatatable(ls_SQL)
            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then

                gridDocument.DataSource = dt
                Try
                    ' DataBind throws when CurrentPageIndex is past the new page count. For
                    ' example, on page 3 a filter may leave only one page; the index is then reset
                    ' to 0 and the bind retried.
                    gridDocument.DataBind()
                Catch ex As System.Exception
                    gridDocument.CurrentPageIndex = 0
                    gridDocument.DataBind()
                End Try

                ' Shows the "No documents" placeholder when binding produced no visible items.
                If Not Session("ContactId") Is Nothing OrElse Session("ContactId") & "" <> "" Then
                    If gridDocument.Items.Count <= 0 Then
                        Dim iContact As New Contact
                        iContact.ShowNoResultFoundDatagrid(gridDocument.DataSource, gridDocument, "No documents for this contact!")
                    End If


                End If
                dt = Nothing
            Else
                ' With no rows, the grid is bound to the empty or Nothing table, which clears it.
                gridDocument.DataSource = dt
                gridDocument.DataBind()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each bind stores the bound document_id values in Session("DocumentIDs") as one
    ''' comma-separated string. Errors, for example from a Nothing data source, are ignored so
    ''' binding goes on.
    ''' </summary>
    Private Sub gridDocument_DataBinding(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridDocument.DataBinding
        Try
            TypeHelper.gf_SetSessionListID(gridDocument.DataSource, "document_id", "DocumentIDs", ",")
        Catch ex As Exception
        End Try
    End Sub

    Private Sub gridDocument_ItemCommand(ByVal source As Object, ByVal e As DataGridCommandEventArgs) Handles gridDocument.ItemCommand
    End Sub

    ''' <summary>
    ''' Each filter change requeries with all three filters together, combined with AND.
    ''' </summary>
    Private Sub DDType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DDType.SelectedIndexChanged

        fp_GetContactDocuments()

    End Sub

    Private Sub DDproj_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DDproj.SelectedIndexChanged

        fp_GetContactDocuments()
    End Sub

    Private Sub ddcreatedby_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddcreatedby.SelectedIndexChanged

        fp_GetContactDocuments()
    End Sub


    ''' <summary>
    ''' Fills the type, project and creator filters. Each query unions documents on projects whose
    ''' contact_id is this contact with documents linked straight to the contact. UNION drops
    ''' duplicate pairs. A blank item goes in at index 0 and serves as "no filter". When a query
    ''' returns no rows, that dropdown is left unbound and gets no blank item.
    ''' </summary>
    Private Sub fp_populatefilterdropdowns()
        Dim dt As DataTable
        sqlnative = New SQLNative
        If Not Session("ContactId") Is Nothing AndAlso Session("ContactId") & "" <> "" Then
            ls_SQL = "  select a.clc_file_type ,a.clc_file_type_id from document a inner join document_project b on a.document_id = b.document_id "
            ls_SQL &= " inner join project c on b.project_id = c.project_id and c.contact_id ='" & Session("ContactId").ToString & "' "
            ls_SQL &= " where a.clc_file_type != 'Folder'"
            ls_SQL &= " AND a.ol_client_id =" & Session("gs_ol_client").ToString & " "
            ' the union select pulls documents added to the contact directly
            ls_SQL &= " union "
            ls_SQL &= " select a.clc_file_type,a.clc_file_type_id "  ' pulls in the file type
            ls_SQL &= " from document a inner join document_contact b "
            ls_SQL &= " on a.document_id = b.document_id "
            ls_SQL &= " and b.contact_id ='" & Session("ContactId").ToString & "'  "
            ls_SQL &= " where a.clc_file_type != 'Folder'"
            ls_SQL &= " and "
            ls_SQL &= "a.ol_client_id =" & Session("gs_ol_client").ToString & " order by clc_file_type asc  "


            dt = sqlnative.ExecuteSqlDatatable(ls_SQL)
            If dt.Rows.Count > 0 Then
                DDType.DataSource = dt
                DDType.DataTextField = dt.Columns("clc_file_type").ToString
                DDType.DataValueField = dt.Columns("clc_file_type_id").ToString

                DDType.DataBind()
                DDType.Items.Insert(0, "")
                ls_SQL = String.Empty
                dt = Nothing
            End If

            ' The display text joins number and name, for example "1024: Library", while the value
            ' is clc_project_id; the grid's project filter compares against that value.
            ls_SQL = "  select a.clc_project_number + ': ' + a.clc_project_name as display_column,a.clc_project_id from document a "
            ls_SQL &= " inner join document_project b on a.document_id = b.document_id "
            ls_SQL &= " inner join project c on b.project_id = c.project_id and c.contact_id ='" & Session("ContactId").ToString & "'"
            ls_SQL &= " where a.clc_file_type != 'Folder' and a.ol_client_id = " & Session("gs_ol_client").ToString & " "

            ls_SQL &= " union "
            ' project documents added to the contact directly
            ls_SQL &= " select  a.clc_project_number + ': ' + a.clc_project_name as display_column,a.clc_project_id from document a "
            ls_SQL &= " inner join document_project b on a.document_id = b.document_id "
            ls_SQL &= " inner join project c on b.project_id = c.project_id "
            ls_SQL &= " inner join document_contact d on d.document_id = a.document_id and d.contact_id ='" & Session("ContactId").ToString & "'"

            ls_SQL &= " where a.clc_file_type != 'Folder' and a.ol_client_id = " & Session("gs_ol_client").ToString & " order by display_column "

            dt = sqlnative.ExecuteSqlDatatable(ls_SQL)
            If dt.Rows.Count > 0 Then
                DDproj.DataSource = dt
                DDproj.DataTextField = dt.Columns("display_column").ToString
                DDproj.DataValueField = dt.Columns("clc_project_id").ToString

                DDproj.DataBind()
                DDproj.Items.Insert(0, "")
                ls_SQL = String.Empty
                dt = Nothing
            End If

            ' The item value is created_by_id, but the grid filter matches the item text against
            ' clc_user_name, so two users with the same name filter together.
            ls_SQL = "  select  c.clc_user_name, a.created_by_id from document a "
            ls_SQL &= " inner join document_project b  on a.document_id = b.document_id "
            ls_SQL &= " inner join [user_table] c  on a.created_by_id = c.user_id inner join project d  on b.project_id = d.project_id and d.contact_id = '" & Session("ContactId").ToString & "' "
            ls_SQL &= "  where a.clc_file_type != 'Folder' and a.ol_client_id = " & Session("gs_ol_client").ToString & " "
            ls_SQL &= " union "
            ls_SQL &= " select  c.clc_user_name, a.created_by_id from document a "

            ls_SQL &= " inner join document_contact b on a.document_id = b.document_id  and b.contact_id = '" & Session("ContactId").ToString & "' "
            ls_SQL &= " inner join [user_table] c  on a.created_by_id = c.user_id  "
            ls_SQL &= " where a.clc_file_type != 'Folder' and a.ol_client_id = " & Session("gs_ol_client").ToString & " order by clc_user_name asc "

            dt = sqlnative.ExecuteSqlDatatable(ls_SQL)
            If dt.Rows.Count > 0 Then
                ddcreatedby.DataSource = dt
                ddcreatedby.DataTextField = dt.Columns("clc_user_name").ToString
                ddcreatedby.DataValueField = dt.Columns("created_by_id").ToString

                ddcreatedby.DataBind()
                ddcreatedby.Items.Insert(0, "")
                ls_SQL = String.Empty
                dt = Nothing
            End If
        End If
    End Sub

    ''' <summary>
    ''' Removes the document whose id is held in ViewState("doc_id"), hides the confirmation panel,
    ''' re-enables the action strip and reloads the grid.
    ''' </summary>
    Private Sub cmdDeletedocumentboth_Click(sender As Object, e As System.EventArgs) Handles cmdDeletedocumentboth.Click
        Dim ipref As New Contact

        pnlactionstrip.Enabled = True
        ipref.DeletedocumentDetail(System.Guid.Parse(Me.ViewState("doc_id")))

        PanelDeletedocumentAlert.Visible = False

        'refresh the documents data grid
        fp_GetContactDocuments()
    End Sub
    ''' <summary>
    ''' Cancelling only closes the confirmation panel and re-enables the action strip; no data
    ''' changes.
    ''' </summary>
    Private Sub cmdPnlDeletedocumentcancel_Click(sender As Object, e As System.EventArgs) Handles cmdPnlDeletedocumentcancel.Click
        PanelDeletedocumentAlert.Visible = False
        pnlactionstrip.Enabled = True
    End Sub

    ''' <summary>
    ''' Removes only this contact's link to the document held in ViewState("doc_id"), using the same
    ''' "CONTACT" call that fp_DeleteDocumentFromGrid uses for "Link".
    ''' </summary>
    Private Sub cmdPnlDeletedocumentlink_Click(sender As Object, e As System.EventArgs) Handles cmdPnlDeletedocumentlink.Click
        Dim ipref As New Contact

        pnlactionstrip.Enabled = True
        Document.Delete_document_Link(System.Guid.Parse(Me.ViewState("doc_id")), System.Guid.Parse(Session("ContactId").ToString), "CONTACT")

        PanelDeletedocumentAlert.Visible = False

        'refresh the documents data grid
        fp_GetContactDocuments()
    End Sub

    ''' <summary>
    ''' Cells 0 and 1 must be the document id and file path columns. When the user's color-scheme
    ''' setting is on, a row whose path is set but missing on disk is drawn in red. DataGrid renders
    ''' empty cells as "&amp;nbsp;", which is why both values are skipped.
    ''' </summary>
    Protected Sub gridDocument_ItemDataBound(sender As Object, e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridDocument.ItemDataBound
        If Not (e.Item.ItemType = ListItemType.Footer Or e.Item.ItemType = ListItemType.Header) Then
            Dim doc_id = e.Item.Cells(0).Text
            Dim doc_path = e.Item.Cells(1).Text
            If Me.ViewState("ShowDocColorScheme") = True Then
                If (doc_path <> "" And doc_path <> "&nbsp;") Then
                    If Not System.IO.File.Exists(doc_path) Then
                        e.Item.Style.Add("color", "red")
                    End If
                End If

            End If
            ' Encoded so the path can travel in the document view window's query string.
            doc_path = System.Web.HttpUtility.UrlEncode(doc_path)
            ' e-mail tied to this contact
            If e.Item.FindControl("doctype") IsNot Nothing AndAlso CType(e.Item.FindControl("doctype"), HiddenField).Value.ToUpper = "EMAIL" Then
                ' E-mail rows open the e-mail info window; every other type opens the project
                ' document view with docId and docPath.
                CType(e.Item.FindControl("lnkEditDoc"), ImageButton).Attributes.Add("onclick", "window.open('../DocumentManagement/EmailInfo.aspx?Id=" & doc_id & "&Page=Contact" & "&cancel=Contact_Documents.aspx&requestFrom=../Contact/ContactEdit.aspx?ContactId=" & Session("ContactId") & "','EmailInfo','toolbar=no,menubar=no,scrollbars=no,statusbar=no,resizable:no,height=640,width=920,left=80,top=109.5');")
            Else
                CType(e.Item.FindControl("lnkEditDoc"), Image).Attributes.Add("onclick", "window.open('../Project/ProjectDocumentInfoView.aspx?docId=" & doc_id & "&Page=Contact" & "&cancel=Contact_Documents.aspx&requestFrom=../Contact/ContactEdit.aspx?ContactId=" & Session("ContactId") & "&docPath=" & doc_path.Replace("\", "/") & "','newwin','toolbar=no,menubar=no,scrollbars=no,statusbar=no,resizable:no,height=600,width=1080,left=80,top=50');")
            End If

            If e.Item.Cells(0).Text = "00000000-0000-0000-0000-000000000000" Then
                ' For this id the delete button is turned into a save button: its command becomes
                ' Update, its client script is cleared and its icon and tooltip change.
                CType(e.Item.FindControl("cmd_deleteDoc"), ImageButton).CommandName = "Update"
                CType(e.Item.FindControl("cmd_deleteDoc"), ImageButton).ImageUrl = "~/imagescss/icons_Small/bullet_disk.png"
                CType(e.Item.FindControl("cmd_deleteDoc"), ImageButton).OnClientClick = ""
                CType(e.Item.FindControl("cmd_deleteDoc"), ImageButton).ToolTip = "Save this file"
            Else
                ' This shared hidden field is overwritten for each row, so after binding it holds
                ' the last row's value. Each button instead passes its own "id^path" inline to
                ' BtnCallType.
                hdnDocumentId.Value = doc_id + "^" + doc_path
                CType(e.Item.FindControl("cmd_deleteDoc"), Image).Attributes.Add("onclick", "javascript:BtnCallType('" & hdnDocumentId.Value & "');return false;")
            End If

            ' Checks the first row of the whole bound table, not the current item, so the result
            ' is the same for every row and hides all three action buttons together.
            If IsDBNull(CType(gridDocument.DataSource, DataTable).Rows(0)(0)) Then
                CType(e.Item.FindControl("lnkEditDoc"), ImageButton).Visible = False
                CType(e.Item.FindControl("cmd_deleteDoc"), Image).Visible = False
                CType(e.Item.FindControl("lnkimg"), ImageButton).Visible = False
            End If
        End If

        'Add the tooltips back after ds binding
        For i As Integer = 0 To gridDocument.Columns.Count() - 1
            ' Column 3 is excluded. Every other cell, in header, item and footer rows alike, gets
            ' a tooltip such as "Sort by Title".
            If i <> 3 Then
                Dim myToolTip As String = "Sort by " & gridDocument.Columns(i).HeaderText
                Dim currCell As TableCell
                currCell = e.Item.Cells(i)
                currCell.ToolTip = myToolTip
            End If
        Next

        If Not (e.Item.ItemType = ListItemType.Footer Or e.Item.ItemType = ListItemType.Header) Then
            ' Without delete permission the button only shows the security message. The trailing
            ' return false stops the click from posting back.
            If Not Session("SecContact")(5).ToString = "1" Then
                CType(e.Item.FindControl("cmd_deleteDoc"), ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('Delete','Documents'); return false;")
            End If
        End If

    End Sub

    Private Sub gridDocument_PageIndexChanged(ByVal source As Object, ByVal e As DataGridPageChangedEventArgs) Handles gridDocument.PageIndexChanged
        ' The page index must be set before requerying, because fp_GetContactDocuments binds using
        ' CurrentPageIndex.
        gridDocument.CurrentPageIndex = e.NewPageIndex
        fp_GetContactDocuments()
    End Sub

    Private Sub gridDocument_SortCommand(ByVal source As Object, ByVal e As DataGridSortCommandEventArgs) Handles gridDocument.SortCommand
        fp_Sort(e)
    End Sub

    ''' <summary>
    ''' Clicking the field sorted last flips its direction; a new field starts ascending. Example:
    ''' clicking "title" twice gives "title ASC", then "title DESC". The result is saved per user as
    ''' "column|cssClass|orderby", and the grid is then reloaded.
    ''' </summary>
    Private Sub fp_Sort(ByVal e As DataGridSortCommandEventArgs)
        Dim fs_CurrentOrder As String
        Dim fs_CurrentArrow As String
        Dim fs_NewSearchOrder As String
        Dim iCnt As Integer

        'Here the code assigns the sort order as a string
        'such as "firstname ASC". This is the string used in the ORDER BY clause of the query.

        'Look to see if previous sort
        If Me.ViewState("fs_LastSortField") = e.SortExpression Then
            'Previous sort, current direction?
            If Me.ViewState("fs_LastSortOrder") = "ASC" Then
                Me.ViewState("orderby") = e.SortExpression & " DESC"
                Me.ViewState("fs_LastSortOrder") = "DESC"
            Else
                Me.ViewState("orderby") = e.SortExpression & " ASC"
                Me.ViewState("fs_LastSortOrder") = "ASC"
            End If
        Else
            'New search order - SortExpression
            Me.ViewState("orderby") = e.SortExpression & " ASC"
            Me.ViewState("fs_LastSortField") = e.SortExpression
            Me.ViewState("fs_LastSortOrder") = "ASC"
        End If

        'Now Set the HeaderStyle to Resemble a hyperlink when the mouse passes over it.
        'This has to be done each time the page is displayed otherwise it will lose its state.
        For iCnt = 1 To gridDocument.Columns.Count() - 1
            ' Columns without a SortExpression keep their header style. The loop starts at 1, so
            ' column 0's header is never restyled.
            If gridDocument.Columns(iCnt).SortExpression = "" Then
            Else
                ' What is the current sort order, that way we can toggle it
                If e.SortExpression = gridDocument.Columns(iCnt).SortExpression Then
                    'This is the current sort. Toggle the asc/desc order.

                    If gridDocument.Columns(iCnt).HeaderStyle.CssClass = "gridHeaderNoSort" Then
                        ' The header arrow cycles separately from the ViewState direction: NoSort
                        ' and ASC both become DESC, and DESC becomes ASC.
                        gridDocument.Columns(iCnt).HeaderStyle.CssClass = "gridHeaderSortDESC"
                        fs_CurrentArrow = iCnt & "|gridHeaderSortDESC"
                        Me.ViewState("sSortDir") = "Desc"
                    Else
                        If gridDocument.Columns(iCnt).HeaderStyle.CssClass = "gridHeaderSortASC" Then
                            gridDocument.Columns(iCnt).HeaderStyle.CssClass = "gridHeaderSortDESC"
                            fs_CurrentArrow = iCnt & "|gridHeaderSortDESC"
                            Me.ViewState("sSortDir") = "Desc"
                        Else
                            If gridDocument.Columns(iCnt).HeaderStyle.CssClass = "gridHeaderSortDESC" Then
                                gridDocument.Columns(iCnt).HeaderStyle.CssClass = "gridHeaderSortASC"
                                fs_CurrentArrow = iCnt & "|gridHeaderSortASC"
                                Me.ViewState("sSortDir") = "Asc"
                            Else
                                ' Return the current column arrow back to normal
                                gridDocument.Columns(iCnt).HeaderStyle.CssClass = "gridHeaderNoSort"

                            End If

                        End If
                    End If


                Else
                    ' Default the column to be at the null sort
                    gridDocument.Columns(iCnt).HeaderStyle.CssClass = "gridHeaderNoSort"
                End If
            End If
        Next

        ' Settings key per user, for example "ContactDocumentSortOrder|<user id>".
        ' fp_getGridSortOrder reads the same key.
        fs_NewSearchOrder = "ContactDocumentSortOrder|" & Session("gs_user_Id").ToString

        ' Example value: "2|gridHeaderSortDESC|title DESC". If no column matched, fs_CurrentArrow
        ' is Nothing and the value starts with "|".
        fs_CurrentOrder = fs_CurrentArrow & "|" & Me.ViewState("orderby")

        ' Persists the sort so it is restored on the next first load of the page.
        Call gf_WriteSettings("", fs_NewSearchOrder, fs_CurrentOrder)

        fp_GetContactDocuments()
    End Sub

    ''' <summary>
    ''' Restores the saved sort. Part 2 becomes orderby, part 0 the column index and part 1 its
    ''' header CSS class. ViewState("fs_LastSortField") is not restored, so the next click on any
    ''' column starts ascending.
    ''' </summary>
    Private Sub fp_getGridSortOrder()
        Dim current_order As String
        Dim iLoc As Integer
        Try
            ' Get the sort information from the database and apply it to the sort order.

            current_order = gf_GetSettings("", "ContactDocumentSortOrder|" + Session("gs_user_Id"), "", "String")

            ' With nothing stored, the default orderby has no direction and SQL Server sorts
            ' ascending.
            If current_order = "" Then
                ' The default sort order of a datagrid is set in the orderby property here.
                Me.ViewState("orderby") = "description"
            Else
                Me.ViewState("orderby") = current_order.Split("|")(2)
                ' An empty column part, written when no arrow was set, fails to convert to
                ' Integer. The Catch swallows this after orderby has already been applied, so only
                ' the header style is skipped.
                iLoc = current_order.Split("|")(0)
                gridDocument.Columns(iLoc).HeaderStyle.CssClass = current_order.Split("|")(1)
            End If

        Catch ex As Exception
        End Try

    End Sub

End Class
