#Region "ImportsDeclarations"
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.Configuration
Imports BQTimeLock2015Netx64.TimeLock_ActiveXObj
Imports System.Web.UI.ScriptManager
#End Region

Public Class NotesList
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' SELECT list for the notes grid; it ends with "from " so callers append the table name and
    ''' joins, e.g. gs_SQL + " Note " + gs_JoinClaus + s_Where. Style 100 of CONVERT gives "mon dd
    ''' yyyy hh:miAM", so RIGHT(...,7) keeps only the time, such as " 3:45PM" or "11:05AM".
    ''' </summary>
    Public Shared gs_SQL As String = "select distinct note.created_by_id,note.note_id,note.create_date,right(convert(varchar,note.create_date,100),7) as create_Time,value_lists_values.description, project.project_number, project.project_name,convert(nvarchar(MAX),note_comment) as note_comment, " &
        "[user_table].clc_user_Name,note.clc_contact_name, project.project_id from "

    ''' <summary>
    ''' Left joins keep notes that have no project, contact, creator or type row, so those columns
    ''' come back NULL instead of the note being dropped. The pid and Contact_Id filters in
    ''' lf_BindGrid need the note_project and note_contact joins.
    ''' </summary>
    Public Shared gs_JoinClaus = " Left join note_project on note_project.note_id=note.note_id " &
        "Left join note_contact on note_contact.note_id=note.note_id " &
        "Left join project on note_project.project_id=project.project_id " &
        "Left Outer Join [user_table] on [user_table].user_id=note.created_by_id  " &
        "Left Outer Join value_lists_values on value_lists_values.vl_values_id=note.pref_note_type_id "

#Region "Page_Load()"
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' The session is treated as expired when the stored ID no longer matches the current
        ' session; the message is written and Response.End stops the request, so nothing below
        ' runs.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        ' This sits outside the IsPostBack check, so it runs on every request, postbacks included.
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        If Page.IsPostBack = False Then

            ' Security flags are fetched once per session and cached; GrdNotesList_RowDataBound
            ' reads them for every row.
            If Session("NotesSec") Is Nothing Then
                Session("NotesSec") = LorleNia.Security.gf_getSecurity(LorleNia.Security.SecModules.Notes)
            End If
            lf_BindGrid()

        End If
    End Sub
#End Region

#Region "gf_BindGrid - Bind the Grid Based on Declared SQL "

    ''' <summary>
    ''' Picks one of four data sources: _findAll binds every note; with no requestFromSearch and no
    ''' quick find it filters by pid or Contact_Id; pFind runs a text search on txtFind; otherwise
    ''' gf_BindGrid gets False and no SQL. After binding it restores the saved header sort style and
    ''' sends the row count to the client.
    ''' </summary>
    Private Sub lf_BindGrid(Optional ByVal _findAll As Boolean = False, Optional ByVal pFind As Boolean = False)
        Dim intTotalRec As Single
        Dim s_Where As String = ""
        Dim intProjCount As Integer
        If Request.QueryString("pid") Is Nothing OrElse (Request.QueryString("pid") = "") Then
            intProjCount = 0
        Else
            intProjCount = 1
        End If
        If intProjCount <> 0 Then
            ' Single quotes are doubled before the value is put in quotes, so pid=12'3 becomes
            ' project_id='12''3'.
            s_Where = " WHERE note_project.project_id='" & Request.QueryString("pid").Replace("'", "''") & "'"
        End If
        Dim intContactCount As Integer
        If Request.QueryString("Contact_Id") Is Nothing OrElse (Request.QueryString("Contact_Id") = "") Then
            intContactCount = 0
        Else
            intContactCount = 1
        End If
        If intContactCount <> 0 Then
            ' This replaces s_Where outright, so when both pid and Contact_Id are present only the
            ' contact filter applies.
            s_Where = " WHERE note_contact.contact_id='" & Request.QueryString("Contact_Id").Replace("'", "''") & "'"
        End If
        If _findAll = True Then
            gf_BindGrid(Me, GrdNotesList, "Note", True, gs_SQL + " Note " + gs_JoinClaus, 15)
        ElseIf Page.Request.QueryString("requestFromSearch") Is Nothing And pFind = False Then
            gf_BindGrid(Me, GrdNotesList, "Note", True, gs_SQL + " Note " + gs_JoinClaus + s_Where, 15)

        ElseIf pFind = True Then

            ' These are the columns that quick find matches the trimmed txtFind text against.
            Dim asSearchList() As String = {"value_lists_values.description", "project.project_number", "project.project_name", "[user_table].clc_user_Name", "note.clc_contact_name"}
            GrdNotesList.DataSource = gf_QuickSearchTable(gs_SQL + " Note " + gs_JoinClaus, " Note", asSearchList, txtFind.Text.Trim)
            GrdNotesList.DataBind()
        Else
            gf_BindGrid(Me, GrdNotesList, "Note", False, String.Empty, 15)
        End If
        ' This runs after binding, so the header class is set on columns that already hold data.
        fp_getGridSortOrder()

        ' The row count comes from the bound DataTable. With no DataSource, intTotalRec stays 0.
        If Not GrdNotesList.DataSource Is Nothing Then
            Dim dtTotalRec As New DataTable
            dtTotalRec = GrdNotesList.DataSource
            intTotalRec = dtTotalRec.Rows.Count
        End If

        ' The client function receives the total rows and 25.
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "Tot", "gf_SetGridTotalRecords('GrdNotesList', " & intTotalRec & ", 25)", True)
    End Sub
#End Region

#Region "Gridview events"
    Private Sub GrdNotesList_DataBinding(sender As Object, e As System.EventArgs) Handles GrdNotesList.DataBinding
        ' Each bind stores the bound note_id values as one comma-joined string in session.
        ' lnkPrintNotelist_Click builds its report filter from that list.
        TypeHelper.gf_SetSessionListID(GrdNotesList.DataSource, "note_id", "NotelistIDs", ",")
    End Sub
    Private Sub GrdNotesList_PageIndexChanging(sender As Object, e As GridViewPageEventArgs) Handles GrdNotesList.PageIndexChanging
        GrdNotesList.PageIndex = e.NewPageIndex
        ' Rebinds in the mode saved by the Find All and quick find handlers. If neither was ever
        ' set, both comparisons give False, so the default filtered list is used.
        lf_BindGrid(Me.ViewState("FindAll") = True, Me.ViewState("QuickFind") = True)
    End Sub

    Private Sub GrdNotesList_RowDataBound(sender As Object, e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles GrdNotesList.RowDataBound
        If e.Row.RowType = DataControlRowType.DataRow Then
            Dim noteid As String = CType(e.Row.FindControl("hdnnoteid"), HiddenField).Value
            Dim projectid As String = CType(e.Row.FindControl("hdnProjectID"), HiddenField).Value
            ' The edit button is blocked in two cases: the user created the note and the Noteedit
            ' flag is "0", or someone else created it and the Noteview flag is "0".
            If (Session("NotesSec")(AppEnum.NotesSecurity.Noteedit) = "0" And Session("gs_user_id") = CType(e.Row.FindControl("hdnuserid"), HiddenField).Value) Or _
                (Session("NotesSec")(AppEnum.NotesSecurity.Noteview) = "0" And Not (Session("gs_user_id") = CType(e.Row.FindControl("hdnuserid"), HiddenField).Value)) Then
                CType(e.Row.FindControl("btnEditNote"), ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('View Notes ','Notes');return false;")
            Else
                ' Opens the detail page in a fixed-size window, passing the note, its creator and
                ' its project, all read from the row's hidden fields.
                CType(e.Row.FindControl("btnEditNote"), ImageButton).Attributes.Add("onclick", "window.open('../Project/ProjectNotesDetailview.aspx?LogPage=Project&FromList=true&noteID=" + noteid + "&createUserID=" + CType(e.Row.FindControl("hdnuserid"), HiddenField).Value + "&Project_ID=" + projectid + "','newwin','toolbar=no,menubar=no,scrollbars=no,statusbar=no,resizable:no,height=660,width=1108,left=80,top=10');")
            End If
        End If
    End Sub

    Private Sub GrdNotesList_Sorting(sender As Object, e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles GrdNotesList.Sorting
        Dim strSortOrder As String
        '' Populate the object with data from store or DB
        lf_BindGrid(Me.ViewState("FindAll") = True, Me.ViewState("QuickFind") = True)
        If Not ViewState("sSortDir") Is Nothing AndAlso ViewState("sSortDir").ToString() = "Asc" Then
            ViewState("sSortDir") = "Desc"
        Else
            ViewState("sSortDir") = "Asc"
        End If
        Me.ViewState("sortBy") = e.SortExpression

        ' The loop starts at 1, so column 0 is never restyled. On the clicked column, NoSort or
        ' ASC becomes DESC and DESC becomes ASC; these branches override the direction toggled
        ' above. Every other sortable column is reset to NoSort.
        For i As Integer = 1 To GrdNotesList.Columns.Count - 1
            If GrdNotesList.Columns(i).SortExpression = "" Then
            Else
                If e.SortExpression = GrdNotesList.Columns(i).SortExpression Then
                    If GrdNotesList.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort" Then
                        GrdNotesList.Columns(i).HeaderStyle.CssClass = "gridHeaderSortDESC"
                        strSortOrder = i & "|gridHeaderSortDESC"
                        ViewState("sSortDir") = "Desc"
                    ElseIf GrdNotesList.Columns(i).HeaderStyle.CssClass = "gridHeaderSortASC" Then
                        GrdNotesList.Columns(i).HeaderStyle.CssClass = "gridHeaderSortDESC"
                        strSortOrder = i & "|gridHeaderSortDESC"
                        ViewState("sSortDir") = "Desc"
                    ElseIf GrdNotesList.Columns(i).HeaderStyle.CssClass = "gridHeaderSortDESC" Then
                        GrdNotesList.Columns(i).HeaderStyle.CssClass = "gridHeaderSortASC"
                        strSortOrder = i & "|gridHeaderSortASC"
                        ViewState("sSortDir") = "Asc"
                    Else
                        ' A clicked column with any other class is reset, and strSortOrder stays
                        ' unset.
                        GrdNotesList.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort"
                    End If
                Else
                    GrdNotesList.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort"
                End If
            End If
        Next
        Dim s_SettingKey As String = "ListNotesListSortOrder|" & Session("gs_user_Id").ToString()
        ' The setting is stored as "index|cssClass|sortExpression", for example
        ' "3|gridHeaderSortASC|project_name". fp_getGridSortOrder splits it back at positions 0, 1
        ' and 2.
        Dim s_value As String = strSortOrder & "|" & ViewState("sortBy")
        gf_WriteSettings("", s_SettingKey, s_value)
        Dim dataView As New DataView(TryCast(GrdNotesList.DataSource, DataTable))
        ' The sort is done in memory on the rebound table; the SQL itself has no ORDER BY.
        dataView.Sort = e.SortExpression & " " & ViewState("sSortDir").ToString()
        GrdNotesList.DataSource = dataView
        GrdNotesList.DataBind()
    End Sub
#End Region

    Private Sub lnkbtnFindAll_Click(sender As Object, e As EventArgs) Handles lnkbtnFindAll.Click
        ' The grid is bound before the mode is saved to ViewState, which later paging and sorting
        ' read.
        lf_BindGrid(True)
        Me.ViewState("FindAll") = True
        Me.ViewState("QuickFind") = False
    End Sub

    Private Sub lnk_return_Click(sender As Object, e As EventArgs) Handles lnk_return.Click
        ' Return targets are checked in order: contact, then the search page, then the project. If
        ' none of these query values is present, no redirect happens.
        If Not Request.QueryString("Contact_id") Is Nothing Then
            Response.Redirect("../Contact/ContactEdit.aspx?ContactId=" + Request.QueryString("Contact_id") + "&Page=Contact&PanelToShow=Contact_Log.aspx&InnerLink=pnlNotes")
        ElseIf Not Request.QueryString("requestFromSearch") Is Nothing Then
            If Request.QueryString("Page") = "Contact" Then
                Response.Redirect("../Search/NotesSearch.aspx?Page=Contact")
            Else
                Response.Redirect("../Search/NotesSearch.aspx?Page=Project")
            End If
        ElseIf Not Request.QueryString("pid") Is Nothing Then
            Response.Redirect("../Project/ProjectDetailView.aspx?pid=" + Request.QueryString("pid") + "&Page=Project&PanelToShow=ProjectLogs.aspx&InnerLink=pnlNotes")
        End If
    End Sub
    Private Sub NotesList_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
        ' Appends the current page value to both find links unless it is already there. For
        ' example, "NotesSearch.aspx" becomes "NotesSearch.aspx?page=Project", and a link that
        ' already has a query gets "&page=Project".
        Dim sLookFor As String = "page=" & Request.QueryString("page")
        If Request.QueryString("page") Is Nothing Then Exit Sub
        If notesListFindLink.HRef.IndexOf(sLookFor) = -1 Then
            If notesListFindLink.HRef.IndexOf("?") = -1 Then
                notesListFindLink.HRef = notesListFindLink.HRef & "?page=" & Request.QueryString("page")
            Else
                notesListFindLink.HRef = notesListFindLink.HRef & "&page=" & Request.QueryString("page")
            End If
        End If
        If notesListReFindLink.HRef.IndexOf(sLookFor) = -1 Then
            If notesListReFindLink.HRef.IndexOf("?") = -1 Then
                notesListReFindLink.HRef = notesListReFindLink.HRef & "?page=" & Request.QueryString("page")
            Else
                notesListReFindLink.HRef = notesListReFindLink.HRef & "&page=" & Request.QueryString("page")
            End If
        End If
    End Sub

    '' Purpose : This private sub will retrieve the sort order set for current user and apply the settings
    '' when grid gets bound.
    Private Sub fp_getGridSortOrder()
        ' Falls back to note_comment when the user has no saved setting. Only the header class and
        ' ViewState("sortBy") are applied here; the rows are not reordered. A malformed setting
        ' raises an error in the split or index, which the empty Catch ignores.
        Dim sSortORderArray As String
        Dim iSortColumn As Integer
        Try
            Dim s_AppName As String = ""
            sSortORderArray = gf_GetSettings(s_AppName, "ListNotesListSortOrder|" + Session("gs_user_Id"), "", "String")
            If sSortORderArray = "" Then
                Me.ViewState("sortBy") = "note_comment"
            Else
                Me.ViewState("sortBy") = sSortORderArray.Split("|")(2)
                iSortColumn = sSortORderArray.Split("|")(0)
                GrdNotesList.Columns(iSortColumn).HeaderStyle.CssClass = sSortORderArray.Split("|")(1)
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub cmdFind_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdFind.Click
        ' Binds first, then records quick find mode so that paging and sorting repeat the text
        ' search.
        lf_BindGrid(False, True)
        Me.ViewState("FindAll") = False
        Me.ViewState("QuickFind") = True
    End Sub

    Private Sub lnkPrintNotelist_Click(sender As Object, e As EventArgs) Handles lnkPrintNotelist.Click
        Try
            Dim sReport As String = "Note List"
            Dim sFilter As String
            Dim sParm1 As String
            ' The filter is built from the comma-joined id list that the grid's DataBinding
            ' handler stored, for example "NOTEID IN (4,9,12)".
            sFilter = "NOTEID IN (" & Session("NoteListIDs") & ")"
            Dim rptSource As String = "ReportDocument_" & sReport
            ' The report window opens only when PrintReport returns an empty string and the report
            ' document sits in session under "ReportDocument_Note List". The session name is
            ' URL-encoded because it contains a space.
            If PrintReport(sReport, 0, sParm1, Nothing, Nothing, Nothing, False, sFilter, "") = String.Empty Then
                If Not Session(rptSource) Is Nothing Then
                    Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "MyWin", "<script language=Javascript>window.open('../Main/ReportCenter.aspx?LoadApp=CONTEXTREPORT&SessionName=" & Server.UrlEncode(rptSource) & "','_Blank','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');</script>")
                End If
            End If
        Catch ex As Exception
            ' Any exception while building the report ends in one generic alert.
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "RptErr", "alert('Unable to generate the report.');", True)
        End Try
    End Sub
End Class
