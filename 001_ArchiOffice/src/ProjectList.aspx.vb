Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient
Imports Jayrock.Json
Imports Jayrock.Json.Conversion

Partial Public Class ProjectList
    Inherits System.Web.UI.Page
    Private uid As String      'current user ID
    Public Shared sSQLALL = "SELECT Project.project_id, Project.project_number,Project.project_name,Project.clc_project_type_name,Project.status,Project.project_type_display, " & _
                             "C.clc_contact_name_display AS clc_contact_name, " & _
                             "U.clc_user_name AS clc_project_leader_name FROM "
    Public Shared sJOINSTR = "LEFT JOIN contact C ON project.contact_id = C.contact_id " & _
                    "LEFT JOIN user_table U ON project.project_leader_id = U.user_id"

    ''' <summary>
    ''' Runs on every request, first load and postbacks alike. It ends the response with the expiry
    ''' message when the session's stored ID no longer matches the current session, then applies
    ''' page privileges, exposes product settings to client script and sets the assign column. It
    ''' also runs a pending delete before any first-load work.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Response.End stops the request here, so nothing below runs for an expired session.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            Call gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        'Set page privilege
        AOCulture.gf_SetUserPageView(Me, Security.SecModules.Projects)
        ' Hidden fields carry the product flavor and mode to client-side script on the page.
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        Try
            ' Column 8 appears only when the page is opened with assignId, which is the mode in
            ' which the cmdAssign command in gridProject_ItemCommand is used.
            If Request.QueryString("assignId") <> Nothing Then
                Me.gridProject.Columns(8).Visible = True
            Else
                Me.gridProject.Columns(8).Visible = False
            End If

            If Session("ID") <> Session.SessionID Then
                Me.MaintainScrollPositionOnPostBack = False
                Call gp_DisplaySessionTimeOutMessage()
                Response.Write(gs_SessionExpireMessageRoot)
                Response.End()
            End If

            ' The confirm dialog registered in gridProject_DeleteCommand writes "1" into
            ' hdnDeleteProject. The delete therefore runs on the following postback, before the
            ' first-load branch and before any grid event handler rebinds.
            If (Me.Request.Form("hdnDeleteProject") IsNot Nothing AndAlso Me.Request.Form("hdnDeleteProject").ToString() = "1") Then
                Call ff_DeleteAllProject()
            End If
            ' First-load setup only; later requests rely on ViewState for list type, sort order
            ' and cached results.
            If Not Page.IsPostBack Then
                ' The project that was current on arrival is kept as old_ProjectId, which
                ' Assign_project puts into the back link it builds.
                If Session("pid") <> Nothing Then
                    Me.ViewState("old_ProjectId") = Session("pid")
                End If
                ' The sort order must be loaded before BindGrid, because BindGrid appends
                ' ViewState("OrderBy") to every query.
                Call fp_getGridSortOrder()
                ' The security string is read by character position: index 7 here grants project
                ' creation, and gridProject_ItemDataBound reads index 12 for delete rights.
                Session("ProjectSec") = Security.gf_getSecurity(Security.SecModules.Projects)
                If Session("ProjectSec")(7) = "1" Then
                    Me.hdnCanCreatePro.Value = True
                Else
                    Me.hdnCanCreatePro.Value = False
                End If
                ' This flag works together with Session("flteredProjList") in BindGrid: only when
                ' both are set does the All list narrow to the filtered ids.
                If Request.QueryString("isFiltered") <> Nothing Then
                    ViewState("FilteredProjectList") = True 'for saving purposes
                End If


                ' An empty ListType is turned into "MyList" inside BindGrid.
                If Request.QueryString("ListType") <> Nothing Then
                    BindGrid(Request.QueryString("ListType").Trim())
                Else
                    BindGrid("")
                End If

                'Set the most current project visited as the current project
                If Me.gridProject.Items.Count > 0 Then
                    Me.hdnPid.Value = DirectCast(Me.gridProject.Items(0).Cells(11).FindControl("lblpid"), Label).Text
                    Me.hdnPnum.Value = DirectCast(Me.gridProject.Items(0).Cells(0).FindControl("lblpnum"), Label) _
                       .Text
                    Me.hdnPname.Value = DirectCast(Me.gridProject.Items(0).Cells(1).FindControl("lblpname"), Label) _
                        .Text
                Else
                    Me.hdnPid.Value = ""
                End If

                If Not IsPostBack Then
                    ' Records MyList as the user's page view for the Projects module.
                    AOCulture.gf_SaveUserPageView(Me, Security.SecModules.Projects, "MyList", "")
                End If
            End If

        Catch ex As Exception
            ' Any failure during load is shown as a browser alert and is not rethrown, so the page
            ' still renders.
            ScriptManager.RegisterStartupScript(Me, Me.GetType, "loadErr", "alert('The project list could not be loaded.');", True)
        End Try
    End Sub

    ''' <summary>
    ''' Binds a join-free select over the Project table, sorted by the stored OrderBy. When the page
    ''' came from a search, it hands Search.gf_BindGrid an empty SQL string with the query flag off.
    ''' The base SQL without ORDER BY is kept in ViewState("strSQL"). Errors are swallowed.
    ''' </summary>
    Private Sub BindGrid2()
        Try
            Dim strSQL As String = ""


            strSQL = "SELECT project_number,project_name,clc_project_type_name,clc_contact_name,clc_project_leader_name,status,project_type_display, project_id" & _
                        " FROM Project"

            ViewState("strSQL") = strSQL

            strSQL += " ORDER BY  " & ViewState("OrderBy") & ""

            If Me.Page.Request.QueryString("requestFromSearch") Is Nothing Then

                Search.gf_BindGrid(Me, Me.gridProject, "project", True, strSQL, 15)

            Else

                Search.gf_BindGrid(Me, Me.gridProject, "project", False, String.Empty, 15)

            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Fills the grid for a list type and records the ids it finds. flag = 1 forces the list's own
    ''' query even when the page was opened from a search. pRespectCurrentList = True reuses a
    ''' DataTable cached in ViewState("CurrentList") instead of querying. An empty result is retried
    ''' as "All", so the user sees something whenever any project exists.
    ''' </summary>
    Private Sub BindGrid(Optional ByVal Listtype As String = "", Optional ByVal flag As Short = 0, Optional ByRef pRespectCurrentList As Boolean = False)
        Try
            Dim strSQL As String
            Dim dt As DataTable
            Dim Count As Single
            ' Cached path, used by paging and sorting after a quick search. The cached table is
            ' re-sorted with a DataView using the same OrderBy text, e.g. "project_name DESC", and
            ' the method returns before the totals script.
            If ViewState("CurrentList") IsNot Nothing AndAlso pRespectCurrentList Then
                Dim dt2 As DataTable
                dt2 = TryCast(ViewState("CurrentList"), DataTable)
                If dt2 IsNot Nothing Then
                    Dim dv2 As DataView
                    dv2 = New DataView(dt2)
                    If ViewState("OrderBy") IsNot Nothing Then
                        dv2.Sort = CType(ViewState("OrderBy"), String)
                    End If
                    Me.gridProject.DataSource = dv2
                    Me.gridProject.DataBind()
                End If
                Exit Sub
            End If

            ' Dropping the cache here makes later paging and sorting re-query, unless
            ' cmdFind_Click stores a new table.
            ViewState("CurrentList") = Nothing

            If Listtype = "" Then
                Listtype = "MyList"
            End If
            ' The loop runs at most twice. A first list that comes back empty sets Listtype to
            ' "All", and the "All" pass always leaves, either through Exit Sub when empty or
            ' through Exit While.
            While True
                If Listtype = "All" Or Listtype = "List" Then
                    ' Appending "" turns a missing session value into an empty string. The
                    ' filtered form places the comma-separated id list from
                    ' Session("flteredProjList") inside the IN clause.
                    If Session("flteredProjList") & "" <> "" AndAlso ViewState("FilteredProjectList") = True Then
                        strSQL = sSQLALL + (" Project LEFT JOIN contact C ON project.contact_id = C.contact_id " & _
                                "LEFT JOIN user_table U ON project.project_leader_id = U.user_id " & _
                                "WHERE project_id in (") + Session("flteredProjList") + ") "
                    Else
                        strSQL = sSQLALL + (" Project LEFT JOIN contact C ON project.contact_id = C.contact_id " & _
                                "LEFT JOIN user_table U ON project.project_leader_id = U.user_id")
                    End If

                ElseIf Listtype = "MyList" Then
                    ' MyList covers projects where the current user is an active member with
                    ' ol_client_id 1 and the project status is Active. project_id and the contact
                    ' name each appear twice in the select list.
                    strSQL = "SELECT P.project_id, P.project_number,P.project_name,P.clc_project_type_name,P.status,P.project_type_display," & _
                             "C.clc_contact_name_display AS clc_contact_name, PM.project_id, C.clc_contact_name_display," & _
                             "U.clc_user_name AS clc_project_leader_name  FROM project_member PM  INNER JOIN project P ON PM.project_id = P.project_id " & _
                             "LEFT JOIN contact C ON P.contact_id = C.contact_id " & _
                             "LEFT JOIN user_table U ON P.project_leader_id = U.user_id " & _
                             "WHERE " & _
                             "	PM.user_id = '" & Session("gs_user_id") & "' AND " & _
                             "PM.ol_client_id = 1 AND " & _
                             "PM.flag_active =1 AND " & _
                             "P.status = 'Active'"

                ElseIf Listtype = "AllActive" Then
                    ' AllActive reads clc_project_leader_name from the Project row itself rather
                    ' than from the joined user table.
                    strSQL = "SELECT project_number,project_name,clc_project_type_name,clc_project_leader_name,project.status,project_type_display, project_id,clc_contact_name_display AS clc_contact_name" & _
                                 " FROM Project LEFT JOIN contact C ON project.contact_id = C.contact_id " & _
                                "LEFT JOIN user_table U ON project.project_leader_id = U.user_id" & _
                                 " WHERE project.status='Active'"
                End If

                ' Stored inside the loop, so after a fallback this holds "All". Paging and sorting
                ' rebind that list.
                ViewState("ListType") = Listtype

                ' The SQL is kept without ORDER BY so that a different sort can be appended later.
                ViewState("strSQL") = strSQL

                ' With OrderBy "project_number ASC" the query ends in " ORDER BY  project_number
                ' ASC".
                strSQL += " ORDER BY  " & ViewState("OrderBy") & ""

                dt = New DataTable

                ' The page size passed is 15. In the search branch, the grid's source is re-sorted
                ' through a DataView, while dt keeps the original table for counting.
                If Me.Page.Request.QueryString("requestFromSearch") Is Nothing Or flag = 1 Then

                    Search.gf_BindGrid(Me, Me.gridProject, "project", True, strSQL, 15)
                    ' The grid's source is read back as a table to count rows and collect ids.
                    dt = Me.gridProject.DataSource 'used to get the toral number of records of search

                Else
                    Search.gf_BindGrid(Me, Me.gridProject, "project", False, String.Empty, 15)
                    dt = Me.gridProject.DataSource

                    Dim dt2 As DataTable
                    dt2 = TryCast(Me.gridProject.DataSource, DataTable)
                    If dt2 IsNot Nothing Then
                        Dim dv2 As DataView

                        dv2 = New DataView(dt2)
                        dv2.Sort = CType(ViewState("OrderBy"), String)
                        Me.gridProject.DataSource = dv2
                        Me.gridProject.DataBind()
                    End If
                End If

                ' Saves the ids of every row in dt to Session("ProjectListIDs"), separated by
                ' commas.
                TypeHelper.gf_SetSessionListID(dt, "project_id", "ProjectListIDs", ",")

                If dt Is Nothing OrElse dt.Rows.Count = 0 Then

                    If Listtype = "All" Then
                        Exit Sub
                    Else
                        Listtype = "All"
                    End If
                Else
                    Exit While
                End If

            End While

            ' Count is the total number of rows in dt, not the size of the page. It stays 0 when
            ' the grid has no source.
            If Me.gridProject.DataSource IsNot Nothing Then
                Count = dt.Rows.Count
            End If

            ' Hands the row total to the client function gf_SetGridTotalRecords together with the
            ' value 25.
            ScriptManager.RegisterStartupScript(Me, Me.GetType, "Tot", "gf_SetGridTotalRecords('gridProject', " & Count & ", 25)", True)

        Catch ex As Exception
            ' On failure the grid returns to page 0 and rebinds whatever source it holds. This
            ' also covers, for example, a page index left out of range by a shorter list.
            Me.gridProject.CurrentPageIndex = 0
            Me.gridProject.DataBind()
        End Try

    End Sub

    Private Sub gridProject_DataBinding(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles gridProject.DataBinding
        ' Every bind, including paging and quick search, writes the bound ids to
        ' Session("ProjectIDs"); lnkPrintProject_Click builds its report filter from that value.
        TypeHelper.gf_SetSessionListID(Me.gridProject.DataSource, "project_id", "ProjectIDs", ",")
    End Sub

    ''' <summary>
    ''' Deletion has two steps. First gf_DeleteAllProjectDetails decides whether the row's project
    ''' may be deleted and an alert is shown if not. Otherwise a confirm dialog sets
    ''' hdnDeleteProject, and the next Page_Load calls ff_DeleteAllProject.
    ''' </summary>
    Private Sub gridProject_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridProject.DeleteCommand

        Dim pid As String
        ' Guid.Parse throws if the hidden label does not hold a Guid.
        pid = DirectCast(e.Item.FindControl("lblpid"), Label).Text

        If Not Project.gf_DeleteAllProjectDetails(Guid.Parse(pid)) Then
            ScriptManager.RegisterStartupScript(Me, Me.GetType, _
                                "msg", "AlertProjectNotDelete();", True)
        Else
            JS.Confirm("Are you sure you want to delete this project.", "hdnDeleteProject")
        End If
        If Me.gridProject.Items.Count < 1 Then
            Me.hdnPid.Value = ""
        End If
    End Sub

    ''' <summary>
    ''' Deletes the project whose id is in Session("projecttobedeletedID"), which must hold a Guid
    ''' for the CType to succeed. It then clears that value and rebinds the default MyList.
    ''' </summary>
    Private Sub ff_DeleteAllProject()

        Dim Project As New Project

        Project.gf_DeleteAllProject(CType(Session("projecttobedeletedID"), Guid))

        ' Clearing the id keeps a later confirmation from deleting the same project again.
        Session("projecttobedeletedID") = String.Empty
        BindGrid()
    End Sub

    ''' <summary>
    ''' cmdAssign copies the chosen row's id, number and name into the hidden fields and reassigns
    ''' the log item named by the LogID query value. The ToString call throws if LogID is absent.
    ''' </summary>
    Private Sub gridProject_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridProject.ItemCommand
        If e.CommandName = "cmdAssign" Then
            Me.hdnPid.Value = DirectCast(e.Item.FindControl("lblpid"), Label).Text
            Me.hdnPnum.Value = DirectCast(e.Item.FindControl("lblpnum"), Label).Text
            Me.hdnPname.Value = DirectCast(e.Item.FindControl("lblpname"), Label).Text
            Dim assignid As String = Request.QueryString("LogID").ToString()
            Me.Assign_project(assignid, Me.hdnPid.Value, Me.hdnPnum.Value, Me.hdnPname.Value)
        End If
    End Sub

    ''' <summary>
    ''' Adds header tooltips, shortens long cell text and wires the copy and delete buttons. The
    ''' project name is cut at 35 characters plus "..". Cells 3, 4 and 5 are cut only when over 20
    ''' characters but are shortened to 10: a 25-character leader name becomes 12 characters.
    ''' </summary>
    Protected Sub gridProject_ItemDataBound(ByVal sender As Object, ByVal e As DataGridItemEventArgs) Handles gridProject.ItemDataBound
        Dim pguid As System.Guid = Nothing
        Dim pname As String = String.Empty
        Dim pnum As String = String.Empty
        If (e.Item.ItemType = WebControls.ListItemType.Header) Then
            For i As Integer = 0 To gridProject.Columns.Count - 1
                e.Item.Cells(i).ToolTip = "Sort by " + gridProject.Columns(i).HeaderText
            Next
        End If
        If (e.Item.ItemType = WebControls.ListItemType.Item Or e.Item.ItemType = WebControls.ListItemType.EditItem Or _
            e.Item.ItemType = WebControls.ListItemType.SelectedItem Or e.Item.ItemType = WebControls.ListItemType.AlternatingItem) Then
            ' The id, name and number are read before any truncation, so the detail link below
            ' carries the full name.
            pguid = System.Data.SqlTypes.SqlGuid.Parse(DirectCast(e.Item.FindControl("lblpid"), Label).Text)
            pname = DirectCast(e.Item.FindControl("lblpname"), Label).Text
            pnum = DirectCast(e.Item.FindControl("lblpnum"), Label).Text
            If pname.Length > 35 Then
                DirectCast(e.Item.FindControl("lblpname"), Label).Text = pname.Substring(0, 35) & ".."
            End If
            If e.Item.Cells(3).Text.Length > 20 Then
                e.Item.Cells(3).Text = e.Item.Cells(3).Text.Substring(0, 10) & ".."
            End If
            If e.Item.Cells(5).Text.Length > 20 Then
                e.Item.Cells(5).Text = e.Item.Cells(5).Text.Substring(0, 10) & ".."
            End If
            If e.Item.Cells(4).Text.Length > 20 Then
                e.Item.Cells(4).Text = e.Item.Cells(4).Text.Substring(0, 10) & ".."
            End If
        End If
        ' The copy button navigates to ProjectDetailView with the row's id, number and name.
        ' JavaScriptStringEncode keeps quotes in names from breaking the inline script.
        If e.Item.ItemType <> WebControls.ListItemType.Footer And e.Item.ItemType <> WebControls.ListItemType.Header Then
            DirectCast(e.Item.FindControl("cmd_copyitem"), ImageButton).Attributes.Add("onclick", _
                                    "window.location='../Project/ProjectDetailView.aspx?pid=" & Convert.ToString(pguid) & _
                                    " &pnum= " & System.Web.HttpUtility.JavaScriptStringEncode(Convert.ToString(pnum)) & _
                                    " &pname= " & System.Web.HttpUtility.JavaScriptStringEncode(pname) & "&Page=Project';return false;")

            ' Without delete right (security character 12 not "1"), clicking delete shows a
            ' security message, and returning false cancels the postback.
            If Session("ProjectSec")(12) = "1" Then
            Else
                DirectCast(e.Item.FindControl("cmd_deleteProject"), ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('Delete Projects', 'Projects');return false;")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Paging passes True, so a quick-search result cached in ViewState is paged in memory rather
    ''' than re-queried.
    ''' </summary>
    Private Sub gridProject_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridProject.PageIndexChanged
        gridProject.CurrentPageIndex = e.NewPageIndex
        BindGrid(ViewState("ListType"), 0, True)
    End Sub

    Private Sub gridProject_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles gridProject.SelectedIndexChanged
    End Sub

    Private Sub gridProject_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridProject.SortCommand
        Call fp_Sort(e)
    End Sub

    ''' <summary>
    ''' Works out the new OrderBy and header styles, saves them per user, then rebinds. The first
    ''' block flips ASC/DESC when the same field is clicked again and uses DESC for a new field. The
    ''' loop then lets the clicked column's header class decide: NoSort or ASC becomes DESC, and
    ''' DESC becomes ASC. The loop starts at column 1, so a sort on column 0 keeps the first block's
    ''' result and leaves rowid empty.
    ''' </summary>
    Private Sub fp_Sort(ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs)
        Dim rowid As String
        If ViewState("fs_LastSortField") = e.SortExpression.ToString() Then
            If ViewState("fs_LastSortOrder") = "ASC" Then
                ViewState("OrderBy") = e.SortExpression.ToString() & " DESC"
                ViewState("fs_LastSortOrder") = "DESC"
            Else
                ViewState("OrderBy") = e.SortExpression.ToString() & " ASC"
                ViewState("fs_LastSortOrder") = "ASC"
            End If
        Else
            ViewState("OrderBy") = e.SortExpression.ToString() & " DESC"
            ViewState("fs_LastSortField") = e.SortExpression.ToString()
            ViewState("fs_LastSortOrder") = "DESC"
        End If

        For i As Integer = 1 To gridProject.Columns.Count - 1
            If gridProject.Columns(i).SortExpression = "" Then
                Continue For
            End If
            If e.SortExpression = gridProject.Columns(i).SortExpression Then
                If gridProject.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort" Then
                    gridProject.Columns(i).HeaderStyle.CssClass = "gridHeaderSortDESC"
                    rowid = i & "|gridHeaderSortDESC"
                    ViewState("OrderBy") = e.SortExpression.ToString() & " DESC"
                ElseIf gridProject.Columns(i).HeaderStyle.CssClass = "gridHeaderSortASC" Then
                    gridProject.Columns(i).HeaderStyle.CssClass = "gridHeaderSortDESC"
                    rowid = i & "|gridHeaderSortDESC"
                    ViewState("OrderBy") = e.SortExpression.ToString() & " DESC"
                ElseIf gridProject.Columns(i).HeaderStyle.CssClass = "gridHeaderSortDESC" Then
                    gridProject.Columns(i).HeaderStyle.CssClass = "gridHeaderSortASC"
                    rowid = i & "|gridHeaderSortASC"
                    ViewState("OrderBy") = e.SortExpression.ToString() & " ASC"
                Else
                    gridProject.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort"
                End If
            Else
                gridProject.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort"
            End If
        Next

        ' Saved as "index|cssclass|orderby", e.g. "2|gridHeaderSortDESC|project_name DESC", under
        ' a key that includes the user id. fp_getGridSortOrder splits it back by position.
        Call gf_WriteSettings("", "ProjectListSortOrder" & "|" & Session("gs_user_Id").ToString(), rowid & "|" & ViewState("OrderBy"))


        ' The OrderBy text must be valid both as a SQL ORDER BY and as a DataView.Sort, since both
        ' paths use it.
        BindGrid(ViewState("ListType"), 0, True)
    End Sub

    ''' <summary>
    ''' Blank search text shows the All list. Otherwise the quick-search table for Session("pid") is
    ''' bound from page 0 and cached, so paging and sorting stay on the search result. When the
    ''' search returns Nothing the grid is left unchanged, and no totals script is registered on
    ''' this path.
    ''' </summary>
    Protected Sub cmdFind_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdFind.Click
        ViewState("CurrentList") = Nothing
        If txtFinder.Text.Trim = "" Then
            BindGrid("All")
        Else
            Dim dt As DataTable
            dt = New DataTable
            dt = Project.gf_ProjectQuickSearch(Session("pid"), txtFinder.Text.Trim)
            If dt IsNot Nothing Then
                Dim GetSQL As String = ""
                gridProject.CurrentPageIndex = 0
                gridProject.DataSource = dt
                gridProject.DataBind()
                ViewState("CurrentList") = dt
                Return
            End If


        End If

    End Sub

    '----------------------------------------------------------------------------------------------------
    'function to assign selected project
    '----------------------------------------------------------------------------------------------------
    Private Sub Assign_project(ByVal assignid As String, ByVal prjid As String, ByVal prjnumber As String, ByVal prjname As String)
        Dim backbutton As String
        Dim caller As String
        Dim location As String

        Try
            ' Falls back to the newly chosen project when no old_ProjectId was saved on first
            ' load, so the back link then carries the same id twice.
            Dim oldProjectId As String = Me.ViewState("old_ProjectId")

            If oldProjectId Is Nothing Then
                oldProjectId = prjid
            End If
            Dim oNOTE As New note_project
            Dim oSubmittal As New submittal_project
            Dim oDWG As New drawing_project
            Dim orfi As New rfi_project

            backbutton = ""
            caller = Request.QueryString("caller")
            Dim pid As String = Request.QueryString("pid")

            ' The caller query value picks the kind of log item: note, submittal, drawing or RFI.
            ' Each case sets the new project_id, updates the item identified by LogID (parsed as a
            ' Guid and also passed as text) and builds a detail-page link with the old and new
            ' project ids. For any other caller, backbutton stays empty.
            Select Case caller
                Case "Notes"
                    With oNOTE
                        .project_id = System.Guid.Parse(prjid)
                        .Update_note_project(Guid.Parse(Request.QueryString("LogID").ToString()), Request.QueryString("LogID").ToString())
                    End With
                    location = "Notes"
                    backbutton = " ../Project/ProjectNotesDetailview.aspx?noteID=" & assignid & _
                                "&oldProjectId=" & oldProjectId & "&newProjectId=" & oNOTE.project_id.ToString & "&Project_ID=" + oNOTE.project_id.ToString + " "
                Case "Submittals"
                    With oSubmittal
                        .project_id = System.Guid.Parse(prjid)
                        .Update_submittal_project(Guid.Parse(Request.QueryString("LogID").ToString()), Request.QueryString("LogID").ToString())
                    End With
                    location = "Submittals"
                    backbutton = " ../Project/ProjectSubmittalDetailview.aspx?submittalID=" & assignid & _
                                "&oldProjectId=" & oldProjectId & "&newProjectId=" & oSubmittal.project_id.ToString + " "
                Case "Drawings"
                    With oDWG
                        .project_id = System.Guid.Parse(prjid)
                        .Update_drawing_project(Guid.Parse(Request.QueryString("LogID").ToString()), Request.QueryString("LogID").ToString())
                    End With
                    location = "Drawings"
                    backbutton = " ../Project/ProjectDrawingDetailView.aspx?drawingID=" & assignid & _
                                "&oldProjectId=" & oldProjectId & "&newProjectId=" & oDWG.project_id.ToString + " "
                Case "RFI"
                    With orfi
                        .project_id = System.Guid.Parse(prjid)
                        .Update_rfi_project(Guid.Parse(Request.QueryString("LogID").ToString()), Request.QueryString("LogID").ToString())
                    End With
                    location = "RFI"
                    backbutton = " ../Project/ProjectRFIDetailView.aspx?RFI_ID=" & assignid & _
                                "&oldProjectId=" & oldProjectId & "&newProjectId=" & orfi.project_id.ToString + "&Project_Id=" + orfi.project_id.ToString + " "
            End Select
            ' The client function _openAssignedWindowsURL receives the built link, which is padded
            ' with a space at each end.
            ClientScript.RegisterClientScriptBlock(Me.Page.GetType, "_go", "<script language='javascript'>_openAssignedWindowsURL('" & backbutton & "')</script>")

        Catch ex As Exception
            ' Any failure, such as a non-Guid id, ends in a browser alert instead of an error
            ' page.
            ScriptManager.RegisterStartupScript(Me, Me.GetType, "assignErr", "alert('The project could not be assigned.');", True)
        End Try


    End Sub
    '----------------------------------------------------------------------------------------------------
    '   End function
    '----------------------------------------------------------------------------------------------------

    Protected Sub lnkMyList_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkMyList.Click
        ' When the page came from a search, flag 1 makes BindGrid run the list's own query instead
        ' of reusing the search result.
        If Me.Page.Request.QueryString("requestFromSearch") IsNot Nothing Then
            BindGrid("MyList", 1)
        Else
            BindGrid("MyList")
        End If
    End Sub

    Protected Sub lnkAllActive_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkAllActive.Click
        If Me.Page.Request.QueryString("requestFromSearch") IsNot Nothing Then
            BindGrid("AllActive", 1)
        Else
            BindGrid("AllActive")
        End If
    End Sub

    Protected Sub lnkAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkAll.Click
        ' Clearing the filter flag makes the All list show every project rather than the ids in
        ' Session("flteredProjList").
        ViewState("FilteredProjectList") = False

        If Me.Page.Request.QueryString("requestFromSearch") IsNot Nothing Then
            BindGrid("All", 1)
        Else
            BindGrid("All")
        End If
    End Sub

    ''' <summary>
    ''' Loads this user's saved sort into ViewState("OrderBy") and restores the sorted column's
    ''' header class. With no saved setting it uses "project_number ASC". A setting with fewer than
    ''' three parts, or a non-numeric index, throws inside the Try and is ignored.
    ''' </summary>
    Private Sub fp_getGridSortOrder()
        Dim iIndex As Integer
        Try
            Dim sSetting As String = gf_GetSettings("", "ProjectListSortOrder" + "|" + Session("gs_user_Id"), "", "String")
            If sSetting = "" Then
                ViewState("OrderBy") = "project_number ASC"
            Else
                ' OrderBy is assigned before the index is parsed, so a bad index still leaves the
                ' saved order in effect.
                ViewState("OrderBy") = sSetting.Split("|")(2)
                iIndex = sSetting.Split("|")(0)
                gridProject.Columns(iIndex).HeaderStyle.CssClass = sSetting.Split("|")(1)
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub lnkPrintProject_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintProject.Click
        Try
            Dim dataEnvironmentCommand As String = "Project List"
            ' The report filter lists the ids of the last grid bind, taken from
            ' Session("ProjectIDs").
            Dim ProjectStr As String = "PROJID IN (" & Session("ProjectIDs") & ")"
            Dim strptsTitle As String
            Dim FilterStr As String

            strptsTitle = "ReportDocument_" + dataEnvironmentCommand

            'dataEnvironmentCommand is a must, it defines the reports select. See the dataEnv for examples of commands


            If report.PrintReport(dataEnvironmentCommand, 0, FilterStr, Nothing, Nothing, Nothing, False, ProjectStr, "") = String.Empty Then
                'print the doc
                If Session(strptsTitle) IsNot Nothing Then

                    Page.ClientScript.RegisterClientScriptBlock(Me.GetType, "MyWin", "<script language=Javascript>" & _
                           "window.open('../Main/ReportCenter.aspx?" & _
                           "LoadApp=CONTEXTREPORT&SessionName=" & Server.UrlEncode(strptsTitle) & _
                           "','_Blank','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');" & _
                "</script>")
                End If
            End If


        Catch ex As Exception

        End Try

    End Sub

End Class
