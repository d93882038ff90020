Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.IO

''' <summary>
''' Lists active, non-folder documents in a paged, sortable grid, building each query from the three
''' shared SQL fragments plus per-user and query-string criteria. Page_Load checks the session,
''' shows or hides the assign column, stores the rights array and colour-scheme flag once, then
''' binds through lf_BindGrid. Postbacks whose event source is "Link", "Both" or "_refreshGrid" lead
''' to deletion or rebinding. ViewState carries the find-all flag, the sort column and direction,
''' and the colour flag between requests. The session holds the comma-joined id list of the last
''' bound set, which the paging filter and the print report reuse, and row binding wires each row's
''' edit and delete handlers.
''' </summary>
Public Class DocumentList
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' The contact_name subquery yields "[Multiple]" when a document has more than one
    ''' document_contact row, and otherwise the name of its single contact; for example, two links
    ''' give a count of 2, which is greater than 1, so the text is "[Multiple]". The string ends in
    ''' "from", so callers must append " document " and then the joins.
    ''' </summary>
    Public Shared gs_SQL = "SELECT  document.document_id,ISNULL(file_unc_path,'')as file_unc_path, isNull(document.clc_file_type_icon,'../AO_Images/Close.gif') as clc_file_type_icon , ISNULL(document.title,'') as 'Title', ISNULL(document.description,'') as 'Description',ISNULL(project.project_number,'')as project_number,ISNULL(project.project_name,'')as project_name, ISNULL(document.clc_file_type,'')as clc_file_type,convert(varchar(30),document.document_date)as document_date, ISNULL(user_table.clc_user_name,'') as clc_user_name, (Select case  when count(dc.document_id) >1 then '[Multiple]' else (select isnull(c.contact_name,'') from contact c where  c.contact_id =max(convert(varchar(40), dc.contact_id))) end from document d1 left join document_contact dc  on d1.document_id=dc.document_id where d1.document_id= document.document_id group by dc.document_id)as contact_name  from "
    ''' <summary>
    ''' The left joins keep documents that have no project. The inner join drops documents whose
    ''' creator has no user_table row, and it also supplies user_table.user_id for the per-user
    ''' restriction in lf_BindGrid.
    ''' </summary>
    Public Shared gs_JoinClaus = " Left JOIN document_project  on document.document_id=document_project.document_id Left Outer Join project on project.project_id=document_project.project_id INNER JOIN user_table ON document.created_by_id = user_table.user_id "
    ''' <summary>
    ''' A null, 0 or empty is_folder counts as not a folder, and rows typed 'Folder' are excluded as
    ''' well.
    ''' </summary>
    Public Shared gs_WhereClaus = "WHERE document.document_status = 'active' and (document.is_folder is null or document.is_folder=0 OR document.is_folder='') AND isnull(document.clc_file_type,'')<>'Folder'"

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        'Check for Session Timeout.
        If Not Session("ID") = Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        ' The assign column is addressed by the fixed index 12, so adding columns before it in the
        ' markup changes which column this toggles.
        If Request.QueryString("AssignDocument") <> Nothing Then
            Me.grdDocus.Columns(12).Visible = True
        Else
            Me.grdDocus.Columns(12).Visible = False
        End If

        ' The rights and the colour flag are stored before the first bind because lf_BindGrid
        ' reads Session("DocSec") and RowDataBound reads ViewState("ShowDocColorScheme").
        If Not Page.IsPostBack Then

            '' retrieving documents authorization
            ''----------------------------------
            Session("DocSec") = gf_getSecurity(SecModules.Documents)

            ''Boolean operator to show or hide thumbnail color scheme
            Dim blnShowColorScheme = Document.Show_document_colorScheme(Session("gs_user_id").ToString())
            ViewState("ShowDocColorScheme") = blnShowColorScheme

            ''Populate the document list.
            lf_BindGrid()

        End If

        ' The posted keyword selects the action: "Link" removes only the database records, "Both"
        ' also deletes the file, and "_refreshGrid" rebinds in the current find-all mode.
        If Page.IsPostBack AndAlso Not IsNothing(Request.Form(postEventSourceID)) Then
            If Request.Form(postEventSourceID).Trim = "Link" Or Request.Form(postEventSourceID).Trim = "Both" Then
                ' The delete right is checked here as well as in grdDocus_RowDataBound.
                If Session("DocSec")(0) <> "0" Then
                    Call fp_DeleteDocumentFromGrid(Request.Form(postEventSourceID).Trim)
                End If
            ElseIf Request.Form(postEventSourceID).Trim = "_refreshGrid" Then
                If Me.ViewState("FindAll") = True Then
                    lf_BindGrid(True)
                Else
                    lf_BindGrid()
                End If
            End If
        End If


    End Sub

    ''' <summary>
    ''' Reads the target from hdnDocumentId in the form "id^path" and uses only the id part.
    ''' Guid.Parse throws on a malformed id; the handler then leaves the catch with nothing deleted
    ''' and no rebind.
    ''' </summary>
    Private Sub fp_DeleteDocumentFromGrid(ByVal DocType As String)
        Try
            Dim docs As New Document
            Dim cls_document_project As New document_project
            Dim cls_document_contact As New document_contact
            Dim id() As String = hdnDocumentId.Value.Split("^")
            Dim DOcID As String = id(0)
            ' The file path is resolved before the document row is deleted, because the lookup
            ' needs that row.
            Dim fileUncPath As String = Document.getdocFileUNCPath(DOcID, False, "")

            ' Deletes the document row first, then its project links, then its contact links.
            docs.Delete_document(Guid.Parse(DOcID))
            cls_document_project.Delete_document_project(Guid.Parse(DOcID), DOcID)
            cls_document_contact.Delete_document_contact(Guid.Parse(DOcID), DOcID)

            ' Only "Both" touches the disk, and only when the file still exists.
            If DocType = "Both" Then
                If File.Exists(fileUncPath) Then
                    File.Delete(fileUncPath)
                End If
            End If
            If Me.ViewState("FindAll") = True Then
                lf_BindGrid(True)
            Else
                lf_BindGrid(True)
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Picks one query path. _findAll binds the full filtered list, a search request without pFind
    ''' hands gf_BindGrid an empty SQL, pFind runs the quick search, and otherwise the session
    ''' filter, the stored id list or project and contact criteria apply. Every path ends by
    ''' restoring the saved sort header and posting the row total to the client.
    ''' </summary>
    Private Sub lf_BindGrid(Optional ByVal _findAll As Boolean = False, Optional ByVal pFind As Boolean = False)
        Dim WhereClaus As Object = gs_WhereClaus
        ''If user doesn't have the security to view documents then only the documents created by her/him are listed
        If Session("DocSec")(4) = "0" Then
            WhereClaus = WhereClaus + (" And user_table.user_id='" + Session("gs_user_id") + "'")
        End If
        If _findAll Then
            gf_BindGrid(Me, grdDocus, "document", True, gs_SQL + " document " + gs_JoinClaus + WhereClaus, 15)
        ElseIf Not Page.Request.QueryString("requestFromSearch") Is Nothing And pFind = False Then
            ' With requestFromSearch present, False and an empty SQL string are passed, so the
            ' rows come from whatever gf_BindGrid uses in that case.
            gf_BindGrid(Me, grdDocus, "document", False, String.Empty, 15)
        ElseIf pFind = True Then

            ' The last field is a subquery returning the highest contact name, so a document with
            ' several contacts can still be matched through one of them.
            Dim gFindFields() As String = {"document.title", "document.description", "project.project_number", "project.project_name", "document.clc_file_type", "user_table.clc_user_name", "(SELECT MAX(c.contact_name) FROM document_contact dc INNER JOIN contact c ON c.contact_id = dc.contact_id WHERE dc.document_id = document.document_id)"}
            ' This path binds the grid directly instead of going through gf_BindGrid.
            grdDocus.DataSource = gf_QuickSearchTable(gs_SQL + " document " + gs_JoinClaus, " document", gFindFields, txtFind.Text.Trim)
            grdDocus.DataBind()
        Else
            ' The stored DocFilter text is appended to a project restriction; without a
            ' Project_Id, this branch binds nothing.
            If Not Request.QueryString("isFiltered") Is Nothing And Not Session("DocFilter") Is Nothing Then
                If Not Request.QueryString("Project_Id") Is Nothing AndAlso Request.QueryString("Project_Id").ToString <> "" Then
                    gf_BindGrid(Me, grdDocus, "document", True, gs_SQL + " document " + gs_JoinClaus + " WHERE  document_project.project_id='" & Request.QueryString("Project_Id").Replace("'", "''") & "' AND " & Session("DocFilter") & "", 15)
                End If

            ElseIf Not Request.QueryString("Page") Is Nothing AndAlso Not Session("DocumentIDs") Is Nothing Then
                If Not Request.QueryString("Project_Id") Is Nothing AndAlso Request.QueryString("Project_Id").ToString <> "" Then
                    gf_BindGrid(Me, grdDocus, "document", True, gs_SQL + " document " + gs_JoinClaus + " Where document.document_id in(" & Session("DocumentIDs") & ") AND document_project.project_id='" & Request.QueryString("Project_Id").Replace("'", "''") & "'", 15)
                End If
                If Not Request.QueryString("Contact_Id") Is Nothing AndAlso Request.QueryString("Contact_Id").ToString <> "" Then
                    gf_BindGrid(Me, grdDocus, "document", True, gs_SQL + " document " + gs_JoinClaus + " Where document.document_id in(" & Session("DocumentIDs") & ")", 15)
                End If
            Else
                ' Single quotes in query-string values are doubled before being embedded; for
                ' example, abc'd becomes 'abc''d'. A Contact_Id criterion replaces a Project_Id
                ' one rather than adding to it.
                Dim SearchCriteria = ""
                If Not Request.QueryString("Project_Id") Is Nothing AndAlso Request.QueryString("Project_Id").ToString <> "" Then
                    SearchCriteria = " AND clc_project_id='" & Request.QueryString("Project_Id").Replace("'", "''") & "'"
                End If
                If Not Request.QueryString("Contact_Id") Is Nothing AndAlso Request.QueryString("Contact_Id").ToString <> "" Then
                    SearchCriteria = " AND contact.contact_id='" & Request.QueryString("Contact_Id").Replace("'", "''") & "'"
                End If
                If SearchCriteria = " AND clc_project_id=" Then
                    SearchCriteria = ""
                End If

                gf_BindGrid(Me, grdDocus, "document", True, gs_SQL + " document " + gs_JoinClaus + WhereClaus + SearchCriteria, 15)
            End If
        End If
        ' Runs after binding because fp_getGridSortOrder sets the header style and
        ' ViewState("sortBy") from the saved setting.
        fp_getGridSortOrder()

        ' Total stays 0 when nothing set a DataSource; otherwise the source is read as a
        ' DataTable.
        Dim Total As Single
        If Not grdDocus.DataSource Is Nothing Then
            Dim docTable As New DataTable
            docTable = grdDocus.DataSource
            Total = docTable.Rows.Count
        End If
        ScriptManager.RegisterStartupScript(Me, Me.GetType, "Tot", "gf_SetGridTotalRecords('grdDocus', " & Total & ", 25)", True)

    End Sub

    Private Sub grdDocus_DataBinding(ByVal sender As Object, ByVal e As System.EventArgs) Handles grdDocus.DataBinding

        ' Every bind saves the current source's document_id values joined by "," in
        ' Session("DocumentIDs"), which the Page filter branch and the print report read later.
        TypeHelper.gf_SetSessionListID(grdDocus.DataSource, "document_id", "DocumentIDs", ",")
    End Sub

    ''' <summary>
    ''' Rebinds in the same find-all mode so the new page comes from the same query.
    ''' </summary>
    Private Sub grdDocus_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles grdDocus.PageIndexChanging
        grdDocus.PageIndex = e.NewPageIndex
        If Me.ViewState("FindAll") = True Then
            lf_BindGrid(True)
        Else
            lf_BindGrid()
        End If
    End Sub

    Private Sub grdDocus_RowCommand(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewCommandEventArgs) Handles grdDocus.RowCommand
        ' The command argument is the document id; LogID names the target record and PName names
        ' the page that called this list.
        If e.CommandName = "cmdAssign" Then
            If Request.QueryString("LogID") IsNot Nothing Then
                If e.CommandArgument <> "" Then

                    Dim docId As String = e.CommandArgument
                    AssignDocumentToLogs(docId, Request.QueryString("LogID"), Request.QueryString("PName"))
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' PName chooses the link. Notes get a note_document row, submittals and RFIs get an
    ''' event_document row for the event looked up from the log, drawings get a drawing_document
    ''' row, and EventDetails gets an event_document row keyed directly by LogID. Each insert
    ''' happens only when the count query returns 0, so repeating an assignment adds nothing.
    ''' ol_client_id is fixed at 1.
    ''' </summary>
    Private Sub AssignDocumentToLogs(ByVal DocId As String, ByVal LogID As String, ByVal PName As String)
        Try
            Dim sql As String = ""
            Dim openUrl As String = ""
            Dim eventid As Integer
            Dim safeLogID As String = Replace(LogID, "'", "''")
            Dim safeDocId As String = Replace(DocId, "'", "''")
            ' The submittal and RFI event ids are fetched first because their link rows are keyed
            ' by the event, not by the log id.
            If PName.Trim = "ProjectSubmittalDetailView.aspx" Then
                sql = "SELECT  event_id  FROM submittal WHERE submittal_id='" & safeLogID & "';"
                eventid = gf_ExecuteQueryScalar(sql, System.Web.HttpContext.Current.Session("cnGlobal"))
            End If

            If PName.Trim = "ProjectRFIDetailView.aspx" Then
                sql = "SELECT  event_id  FROM rfi WHERE rfi_id='" & safeLogID & "';"
                eventid = gf_ExecuteQueryScalar(sql, System.Web.HttpContext.Current.Session("cnGlobal"))
            End If

            Dim cnt As String = ""

            If PName.Trim = "ProjectNotesDetailView.aspx" Then
                sql = "SELECT 	COUNT(dc.note_id) FROM  note_document  dc WHERE dc.ol_client_id = 1 AND dc.note_id = '" & safeLogID & "' AND dc.document_id = '" & safeDocId & "'"
                cnt = ""
                cnt = gf_ExecuteQueryScalar(sql, System.Web.HttpContext.Current.Session("cnGlobal"))
                ' The scalar comes back as a string, so CInt turns it into a number; 0 means the
                ' note is not yet linked.
                If CInt(cnt) = 0 Then
                    Dim dc As New note_document
                    dc.note_document_id = Guid.NewGuid
                    dc.document_id = Guid.Parse(DocId)
                    dc.ol_client_id = 1
                    dc.note_id = Guid.Parse(LogID)
                    dc.Insert_note_document()
                End If
                openUrl = " ../Project/ProjectNotesDetailview.aspx?noteID=" & LogID & ""

            End If

            If PName.Trim = "ProjectSubmittalDetailView.aspx" Then
                sql = " SELECT COUNT(ed.event_id) FROM  event_document ed  inner join submittal s on ed.event_id=s.event_id WHERE ed.ol_client_id = 1 AND s.submittal_id =  '" & safeLogID & "' AND ed.document_id= '" & safeDocId & "'"
                Dim cnt_event As String = gf_ExecuteQueryScalar(sql, System.Web.HttpContext.Current.Session("cnGlobal"))
                If CInt(cnt_event) = 0 Then
                    Dim ed As New event_document
                    ed.event_document_id = Guid.NewGuid
                    ed.document_id = Guid.Parse(DocId)
                    ed.ol_client_id = 1
                    ed.event_id = eventid
                    ed.Insert_event_document()
                End If
                ' The reopened submittal page receives both the submittal id and its event id.
                openUrl = " ../Project/ProjectSubmittalDetailview.aspx?submittalID=" & LogID & "&pEventID=" & eventid & ""
            End If

            If PName.Trim = "ProjectDrawingDetailView.aspx" Then
                sql = "SELECT 	COUNT(d.drawing_id) FROM  drawing_contact d WHERE d.ol_client_id = 1 AND d.drawing_id = '" & safeLogID & "' AND d.contact_id = '" & safeDocId & "'"
                Dim cnt_drawing As String = gf_ExecuteQueryScalar(sql, System.Web.HttpContext.Current.Session("cnGlobal"))
                If CInt(cnt_drawing) = 0 Then
                    Dim dc As New drawing_document
                    dc.drawing_document_id = Guid.NewGuid
                    dc.drawing_id = Guid.Parse(LogID)
                    dc.ol_client_id = 1
                    dc.document_id = Guid.Parse(DocId)
                    dc.Insert_drawing_document()
                End If
                openUrl = " ../Project/ProjectDrawingDetailView.aspx?drawingID=" & LogID & ""
            End If

            If PName.Trim = "ProjectRFIDetailView.aspx" Then
                sql = " SELECT 	COUNT(ed.event_id) FROM  event_document ed  inner join rfi r on ed.event_id=r.event_id WHERE ed.ol_client_id = 1 AND r.rfi_id =  '" & safeLogID & "' AND ed.document_id= '" & safeDocId & "'"
                Dim cnt_rfi As String = gf_ExecuteQueryScalar(sql, System.Web.HttpContext.Current.Session("cnGlobal"))
                If CInt(cnt_rfi) = 0 Then
                    Dim ed As New event_document
                    ed.event_document_id = Guid.NewGuid
                    ed.document_id = Guid.Parse(DocId)
                    ed.ol_client_id = 1
                    ed.event_id = eventid
                    ed.Insert_event_document()
                End If
                openUrl = " ../Project/ProjectRFIDetailView.aspx?RFI_ID=" & LogID & ""
            End If

            If PName.Trim = "EventDetails.aspx" Then
                sql = "SELECT 	COUNT(*) FROM event_document e WHERE e.ol_client_id = 1 AND e.event_id = '" & safeLogID & "' AND e.document_id = '" & safeDocId & "'"
                Dim cnt_event As String = gf_ExecuteQueryScalar(sql, System.Web.HttpContext.Current.Session("cnGlobal"))
                If CInt(cnt_event) = 0 Then
                    Dim ed As New event_document
                    ed.event_document_id = Guid.NewGuid
                    ed.document_id = Guid.Parse(DocId)
                    ed.ol_client_id = 1
                    ed.event_id = LogID
                    ed.Insert_event_document()
                    ' openUrl stays empty for events whether or not a row was inserted, because it
                    ' starts as "".
                    openUrl = ""
                End If
            End If

            ' Runs for any PName; an unmatched name leaves the URL empty.
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "_go", "_openAssignedWindows('" & openUrl & "')", True)
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Wires the client handlers for data rows only; a row with an empty id label is left unwired.
    ''' </summary>
    Private Sub grdDocus_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles grdDocus.RowDataBound

        If Not (e.Row.RowType = DataControlRowType.Footer Or e.Row.RowType = DataControlRowType.Header Or e.Row.RowType = DataControlRowType.Pager) Then

            Dim DocId As String = CType(e.Row.FindControl("lblDocId"), Label).Text

            If DocId Is Nothing Or DocId = "" Then Exit Sub

            Dim fileUncPath As String = CType(e.Row.FindControl("lblFileUncPath"), Label).Text
            ' The path is URL-encoded here for the docPath parameter, while the colour check below
            ' uses the raw label text.
            fileUncPath = Web.HttpUtility.UrlEncode(fileUncPath)

            ' With the colour scheme on, a row whose stored path is non-empty but missing on disk
            ' is shown in red.
            If ViewState("ShowDocColorScheme") = True Then
                If CType(e.Row.FindControl("lblFileUncPath"), Label).Text <> "" Then
                    If Not File.Exists(CType(e.Row.FindControl("lblFileUncPath"), Label).Text) Then
                        e.Row.Style.Add("color", "red")
                    End If
                End If
            End If
            
            ' Email documents open EmailInfo.aspx; all others open ProjectDocumentInfoView.aspx
            ' with docPath, where backslashes become forward slashes.
            If Not e.Row.FindControl("lbl_file_type") Is Nothing AndAlso CType(e.Row.FindControl("lbl_file_type"), Label).Text.ToUpper = "EMAIL" Then
                CType(e.Row.FindControl("lnkEditDoc"), Image).Attributes.Add("onclick", "window.open('../DocumentManagement/EmailInfo.aspx?Id=" & DocId & "&Page=" & Web.HttpUtility.JavaScriptStringEncode(Request.QueryString("Page")) & "&requestFrom=../ListForms/DocumentList.aspx','EmailInfo','toolbar=no,menubar=no,scrollbars=no,statusbar=no,resizable:no,height=640,width=920,left=80,top=50');")
                ' The hidden field is overwritten for every bound row, so each row's delete
                ' handler embeds its own "id^path" copy, which fp_DeleteDocumentFromGrid later
                ' splits on "^".
                hdnDocumentId.Value = CType(e.Row.FindControl("lblDocId"), Label).Text & "^" & CType(e.Row.FindControl("lblFileUncPath"), Label).Text

                ' Without the delete right, the button shows a message and returns false, so no
                ' postback happens.
                If Session("DocSec")(0) = "0" Then
                    CType(e.Row.FindControl("cmd_delete"), ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('Delete', 'Documents');return false;")
                Else
                    CType(e.Row.FindControl("cmd_delete"), Image).Attributes.Add("onclick", "javascript:BtnCallType('" & Web.HttpUtility.JavaScriptStringEncode(hdnDocumentId.Value) & "');return false;")
                End If

            Else
                CType(e.Row.FindControl("lnkEditDoc"), Image).Attributes.Add("onclick", "window.open('../Project/ProjectDocumentInfoView.aspx?docId=" & DocId & "&Page=" & Web.HttpUtility.JavaScriptStringEncode(Request.QueryString("Page")) & "&requestFrom=../ListForms/DocumentList.aspx&docPath=" & fileUncPath.Replace("\", "/") & "','newwin','toolbar=no,menubar=no,scrollbars=no,statusbar=no,resizable:no,height=600,width=1080,left=80,top=50');")
                hdnDocumentId.Value = CType(e.Row.FindControl("lblDocId"), Label).Text & "^" & CType(e.Row.FindControl("lblFileUncPath"), Label).Text

                If Session("DocSec")(0) = "0" Then
                    CType(e.Row.FindControl("cmd_delete"), ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('Delete', 'Documents');return false;")
                Else
                   CType(e.Row.FindControl("cmd_delete"), Image).Attributes.Add("onclick", "javascript:BtnCallType('" & Web.HttpUtility.JavaScriptStringEncode(hdnDocumentId.Value) & "');return false;")

                End If

            End If
        End If
        
    End Sub

    Private Sub grdDocus_RowDeleting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewDeleteEventArgs) Handles grdDocus.RowDeleting


    End Sub

    Private Sub grdDocus_RowUpdated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewUpdatedEventArgs) Handles grdDocus.RowUpdated

    End Sub

    ''' <summary>
    ''' Rebinds first when ViewState holds no griddatasource, so that DataSource is filled before
    ''' the DataView is built below.
    ''' </summary>
    Private Sub grdDocus_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles grdDocus.Sorting

        If ViewState("griddatasource") Is Nothing Then
            If Me.ViewState("FindAll") = True Then
                lf_BindGrid(True, True)
            Else
                lf_BindGrid()
            End If
        End If
        
        ' Toggles the direction; for the clicked column, the loop below then overrides it based on
        ' that column's current header class.
        If ViewState("sSortDir") IsNot Nothing AndAlso ViewState("sSortDir").ToString = "Asc" Then
            ViewState("sSortDir") = "Desc"
        Else
            ViewState("sSortDir") = "Asc"
        End If
        
        ViewState("sortBy") = e.SortExpression
        
        Dim iColumn As Integer = 1
        Dim headerText As String
        Dim strSortOrder As String

        ' Column 0 is skipped. The clicked column cycles NoSort to DESC, ASC to DESC and DESC to
        ' ASC, and every other sortable column is reset to NoSort. For example, if column 3 is
        ' ASC, it becomes DESC and strSortOrder is "3|gridHeaderSortDESC".
        For iColumn = 1 To grdDocus.Columns.Count - 1
            Dim oColumn As DataControlField = grdDocus.Columns(iColumn)
            headerText = grdDocus.Columns(iColumn).SortExpression

            If headerText = "" Then
            ElseIf e.SortExpression = grdDocus.Columns(iColumn).SortExpression Then
                If grdDocus.Columns(iColumn).HeaderStyle.CssClass = "gridHeaderNoSort" Then
                    grdDocus.Columns(iColumn).HeaderStyle.CssClass = "gridHeaderSortDESC"
                    strSortOrder = CStr(iColumn) & "|gridHeaderSortDESC"
                    ViewState("sSortDir") = "Desc"
                ElseIf grdDocus.Columns(iColumn).HeaderStyle.CssClass = "gridHeaderSortASC" Then
                    grdDocus.Columns(iColumn).HeaderStyle.CssClass = "gridHeaderSortDESC"
                    strSortOrder = CStr(iColumn) & "|gridHeaderSortDESC"
                    ViewState("sSortDir") = "Desc"
                ElseIf grdDocus.Columns(iColumn).HeaderStyle.CssClass = "gridHeaderSortDESC" Then
                    grdDocus.Columns(iColumn).HeaderStyle.CssClass = "gridHeaderSortASC"
                    strSortOrder = CStr(iColumn) & "|gridHeaderSortASC"
                    ViewState("sSortDir") = "Asc"
                Else
                    grdDocus.Columns(iColumn).HeaderStyle.CssClass = "gridHeaderNoSort"
                End If
            Else
                grdDocus.Columns(iColumn).HeaderStyle.CssClass = "gridHeaderNoSort"
            End If

        Next

        ' The setting key is per user, and the value has the form "index|class|expression", which
        ' is the layout fp_getGridSortOrder splits.
        Dim strSetting As String = "ListDocumentListSortOrder|" & Session("gs_user_Id").ToString
        Dim strSettingValue As String = strSortOrder & "|" & ViewState("sortBy")
        gf_WriteSettings("", strSetting, strSettingValue)


        ' Sorting is applied only when the source is a non-empty DataTable, using a sort string
        ' such as "Title Desc".
        Dim objDataTable As DataTable = TryCast(grdDocus.DataSource, DataTable)
        If objDataTable IsNot Nothing AndAlso Not objDataTable.Rows.Count <= 0 Then
            Dim objDataView As New DataView(objDataTable)
            objDataView.Sort = e.SortExpression & " " & ViewState("sSortDir").ToString
            grdDocus.DataSource = objDataView
            grdDocus.DataBind()
        End If


    End Sub

    Private Sub lnkbtnFindAll_Click(sender As Object, e As EventArgs) Handles lnkbtnFindAll.Click
        ' Both flags are true, but the _findAll branch is tested first, so pFind has no effect
        ' here.
        lf_BindGrid(True, True)
        ViewState("FindAll") = True
    End Sub

    Private Sub updateAllThumbnails_Click(sender As Object, e As EventArgs) Handles updateAllThumbnails.Click
        Dim selectedControlIDs As String = "("
        Dim strSQL As String
        ' Gathers quoted ids of the current page's rows whose type is IMAGE; for example, two such
        ' rows give "('a','b')".
        For Each row In grdDocus.Rows
            If CType(row.FindControl("lbl_file_type"), Label).Text.Trim.ToUpper = "IMAGE" Then
                selectedControlIDs &= "'" & CType(row.FindControl("lblDocId"), Label).Text.Trim & "',"
            End If
        Next

        ' Drops the trailing comma and closes the list.
        selectedControlIDs = selectedControlIDs.Substring(0, selectedControlIDs.Length - 1) & ")"

        strSQL = "UPDATE document SET thumbnail='1' WHERE document_id IN" & selectedControlIDs

        Try
            gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), strSQL)
        Catch Ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' With no saved setting, the sort expression defaults to "description". Otherwise, part 0 is
    ''' the column index, part 1 the header class and part 2 the expression; a malformed value
    ''' raises an error, which the catch absorbs.
    ''' </summary>
    Private Sub fp_getGridSortOrder()

        Try
            Dim strSortOrder As String = ""
            Dim strSettingName As String = "ListDocumentListSortOrder|" + Session("gs_user_Id")
            Dim strSortedValue As String = gf_GetSettings(String.Empty, strSettingName, String.Empty, "String")
            Dim intColumnIndexNumber As Integer


            If strSortedValue = "" Then
                ViewState("sortBy") = "description"
            Else
                ViewState("sortBy") = strSortedValue.Split("|")(2)
                intColumnIndexNumber = CInt(strSortedValue.Split("|")(0))
                grdDocus.Columns(intColumnIndexNumber).HeaderStyle.CssClass = strSortedValue.Split("|")(1)
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub cmdFind_Click(sender As Object, e As ImageClickEventArgs) Handles cmdFind.Click
        ' Non-empty text runs the quick search, and empty text falls back to the full list.
        If txtFind.Text.Trim <> "" Then
            lf_BindGrid(, True)
        Else
            lf_BindGrid(True)
        End If
    End Sub

    Private Sub lnkPrintDocumentlist_Click(sender As Object, e As EventArgs) Handles lnkPrintDocumentlist.Click
        Try
            Dim sReportLongName As String = "Document List"
            Dim sSQLCriteria As String
            Dim aReportOption() As String
            Dim sOptionTableName As String
            Dim nReportDestination As Short = 0
            Dim sReportSessionName As String

            ' The report is limited to the ids saved by the last grid bind.
            sSQLCriteria = "DOCID IN (" & Session("DocumentIDs") & ")"
            sReportSessionName = "ReportDocument_" & sReportLongName

            ' The report window is opened only when PrintReport returns an empty string and the
            ' session holds the report under its session name.
            If report.PrintReport(sReportLongName, nReportDestination, sOptionTableName, Nothing, Nothing, Nothing, False, sSQLCriteria) = vbNullString Then

                'Check to see if the window is open 
                If Not Session(sReportSessionName) Is Nothing Then
                    Page.ClientScript.RegisterClientScriptBlock(Me.GetType, "MyWin", "<script language=Javascript>window.open('../Main/ReportCenter.aspx?LoadApp=CONTEXTREPORT&SessionName=" & Server.UrlEncode(sReportSessionName) & "','_Blank','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');</script>")
                End If

            End If
        Catch ex As Exception

        End Try
    End Sub

   
End Class
