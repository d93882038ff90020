' Lists project tasks, joined to their phase and project, in a grid that can be filtered, sorted,
' paged, deleted from, opened and printed. Page_Load ends the response for an expired session and
' binds only on the first load. Every rebind goes through lf_BindGrid, which picks the query from
' the pid query string, the find-all flag, the search request or the quick-find text. The
' ViewState key "QuickFind" records whether quick find is active, so paging, sorting and deleting
' rebind with the same filter. Each bind stores the bound task IDs in Session("TaskIDs") for the
' print handler and reapplies the user's saved sort.
Imports System.Data
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class TaskList
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Shared by all requests; callers append the table name and then gs_JoinClaus, so this text
    ''' must end with "from " for the concatenation to form one statement.
    ''' </summary>
    Public Shared gs_SQL As String = " Select project_task.project_task_id, project_number, project_name, phase_name, " _
                                     + "phase_type, task, project_task.status from "
    ''' <summary>
    ''' The LEFT JOINs keep tasks that have no phase or project; those rows come back with null
    ''' phase and project columns.
    ''' </summary>
    Public Shared gs_JoinClaus = " LEFT JOIN project_phase ON project_task.phase_id = project_phase.project_phase_id LEFT JOIN project ON project.project_id = project_task.project_id "

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles Me.Load

        ' A stored ID that differs from the current session ID counts as an expired session, and
        ' Response.End stops the page before any grid is bound.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        Call JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        Call JS.RegisterHiddenField("hdnMode", gs_ProductMode)

#Region "Bind Grid"

        If Not IsPostBack Then
            lf_BindGrid()
        Else
            'If IsPostBack and UserControl related
            'This code is only if any asynchronus postbacks can happen on the form
            'If the asynchronous postback is triggeredby TEXTBOX/whatever label,
            'and this form is doing the post back, then re-bind the grid
            Dim eventTarget As String = Page.Request.Params.Get(postEventSourceID)
            ' Only postbacks raised by the "Tasks" source rebind here, and they reuse the
            ' quick-find flag so the filter survives.
            If eventTarget = "Tasks" Then
                lf_BindGrid(pFind:=CStr(ViewState("QuickFind")) = "1")
            End If
        End If

#End Region

    End Sub

    ''' <summary>
    ''' The branch order sets priority: a pid wins over find-all, then a plain load without
    ''' requestFromSearch or quick find, then quick find, and anything else calls gf_BindGrid with
    ''' False and an empty query. For example, ?pid=X with pFind True still lists only the tasks of
    ''' project X.
    ''' </summary>
    Private Sub lf_BindGrid(Optional ByVal _findAll As Boolean = False, Optional ByVal pFind As Boolean = False)

        Dim rows As Single

        Dim pidvalue As Integer
        If Request.QueryString("pid") Is Nothing OrElse Request.QueryString("pid") = "" Then
            pidvalue = 0
        Else : pidvalue = 1
        End If
        If pidvalue Then
            ' Doubling single quotes keeps the pid value inside the SQL string literal.
            Search.gf_BindGrid(Me, grddTaskList, "project_task", True, gs_SQL + " project_task " + gs_JoinClaus + " WHERE project_task.project_id='" + Request.QueryString("pid").Replace("'", "''") + "'", 15)
        ElseIf _findAll Then
            Search.gf_BindGrid(Me, grddTaskList, "project_task", True, gs_SQL + " project_task " + gs_JoinClaus, 15)
        ElseIf Me.Page.Request.QueryString("requestFromSearch") Is Nothing And Not pFind Then
            Search.gf_BindGrid(Me, grddTaskList, "project_task", True, gs_SQL + " project_task " + gs_JoinClaus, 15)
        ElseIf pFind = True Then
            ' These are the columns quick find matches txtFind against; status is qualified with
            ' its table, as it is in gs_SQL.
            Dim as_FindFields() As String = {"project_number", "project_name", "phase_name", "phase_type", "task", "project_task.status"}
            grddTaskList.DataSource = gf_QuickSearchTable(gs_SQL + " project_task " + gs_JoinClaus, " project_task", as_FindFields, txtFind.Text.Trim)
            grddTaskList.DataBind()
        Else
            Search.gf_BindGrid(Me, grddTaskList, "project_task", False, String.Empty, 15)
        End If

        ' Runs after every bind, so the saved header style and sortBy are reapplied whichever
        ' branch ran.
        fp_getGridSortOrder()

        ' rows stays 0 when nothing was bound, and the assignment expects the data source to be a
        ' DataTable.
        If Not grddTaskList.DataSource Is Nothing Then
            Dim dt1 As New DataTable()
            dt1 = grddTaskList.DataSource
            rows = dt1.Rows.Count
        End If
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "Tot", "gf_SetGridTotalRecords('grddTaskList', " & rows & ", 25)", True)


    End Sub

    ''' <summary>
    ''' Fires on each DataBind, so Session("TaskIDs") always holds the comma-joined IDs of the
    ''' latest data source, which lnkPrintTasklist_Click turns into its report filter.
    ''' </summary>
    Private Sub grddTaskList_DataBinding(sender As Object, e As EventArgs) Handles grddTaskList.DataBinding
        With grddTaskList
            TypeHelper.gf_SetSessionListID(.DataSource, "project_task_id", "TaskIDs", ",")
        End With
    End Sub

    Protected Sub grddTaskList_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles grddTaskList.PageIndexChanging
        ' The page index is set before rebinding so the new data is shown on the requested page.
        grddTaskList.PageIndex = e.NewPageIndex

        lf_BindGrid(pFind:=CStr(ViewState("QuickFind")) = "1")
    End Sub

    Private Sub grddTaskList_RowDataBound(ByVal sender As Object, ByVal e As GridViewRowEventArgs) Handles grddTaskList.RowDataBound
        Dim row As GridViewRow
        row = e.Row

        ' Header and footer rows have no DataItem and need no button script.
        If row.DataItem Is Nothing Then
            Exit Sub
        End If

        ' Each row's button opens the checklist view for that row's project_task_id in a
        ' fixed-size popup.
        DirectCast(row.FindControl("cmd_copyitem"), ImageButton).Attributes.Add("onclick", "window.open('../Project/ProjectCheckListTaskView.aspx?Task_Id=" & e.Row.DataItem("project_task_id").ToString() & "','newwin','toolbar=no,menubar=no,scrollbars=no,statusbar=no,resizable:no,height=705,width=1120,left=80,top=109.5');")

    End Sub

    Private Sub grddTaskList_RowCommand(sender As Object, e As System.Web.UI.WebControls.GridViewCommandEventArgs) Handles grddTaskList.RowCommand
        If e.CommandName = "deleterow" Then
            Dim TaskId As New Guid
            ' An empty argument leaves TaskId as Guid.Empty. The task's contacts and users are
            ' deleted before the task itself, then the grid rebinds with the current filter.
            If e.CommandArgument <> "" Then TaskId = Guid.Parse(e.CommandArgument)

            Dim str As New project_task
            Dim strtxt As New project_task_contact
            Dim struser As New project_task_user
            strtxt.DeletePTCUsingTask(TaskId.ToString)
            struser.DeletePTUUsingTask(TaskId.ToString)
            str.Delete_project_task(TaskId)
            lf_BindGrid(pFind:=CStr(ViewState("QuickFind")) = "1")
        End If

    End Sub

    Private Sub lnkbtnFindAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkbtnFindAll.Click
        ' Clearing the flag stops later paging and sorting from reapplying the quick-find text.
        ViewState("QuickFind") = Nothing
        lf_BindGrid(True)
    End Sub
    Private Sub grddTaskList_Sorting(ByVal sender As Object, ByVal e As GridViewSortEventArgs) Handles grddTaskList.Sorting
        Dim arrgv1 As String = Nothing
        ' Rebinding first gives the DataView below a fresh DataTable to sort.
        lf_BindGrid(pFind:=CStr(ViewState("QuickFind")) = "1")

        Dim SortType As Integer
        ' SortType is 1 only when the stored direction is "Asc", so the stored direction flips:
        ' "Asc" becomes "Desc", and anything else becomes "Asc".
        If ViewState("sSortDir") Is Nothing OrElse ViewState("sSortDir").ToString <> "Asc" Then
            SortType = 0
        Else
            SortType = 1
        End If

        If SortType Then
            ViewState("sSortDir") = "Desc"
        Else
            ViewState("sSortDir") = "Asc"
        End If
        ViewState("sortBy") = e.SortExpression

        Dim i As Integer
        ' Column 0 is skipped. The sorted column's header cycles NoSort to DESC, ASC to DESC and
        ' DESC to ASC, which also overrides the direction set above, and every other column is
        ' reset to NoSort.
        For i = 1 To grddTaskList.Columns.Count - 1
            'for Blank columns
            If grddTaskList.Columns(i).SortExpression = "" Then
                Continue For
            End If
            If e.SortExpression = grddTaskList.Columns(i).SortExpression Then
                If grddTaskList.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort" Then
                    grddTaskList.Columns(i).HeaderStyle.CssClass = "gridHeaderSortDESC"
                    arrgv1 = CStr(i) & "|" & "gridHeaderSortDESC"

                    ViewState("sSortDir") = "Desc"

                ElseIf grddTaskList.Columns(i).HeaderStyle.CssClass = "gridHeaderSortASC" Then
                    grddTaskList.Columns(i).HeaderStyle.CssClass = "gridHeaderSortDESC"
                    arrgv1 = CStr(i) & "|" & "gridHeaderSortDESC"
                    ViewState("sSortDir") = "Desc"

                ElseIf grddTaskList.Columns(i).HeaderStyle.CssClass = "gridHeaderSortDESC" Then
                    grddTaskList.Columns(i).HeaderStyle.CssClass = "gridHeaderSortASC"
                    arrgv1 = CStr(i) & "|" & "gridHeaderSortASC"
                    ViewState("sSortDir") = "Asc"
                Else
                    grddTaskList.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort"
                End If
            Else
                grddTaskList.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort"
            End If
        Next
        ' The saved value reads "columnIndex|cssClass|sortExpression", for example
        ' "3|gridHeaderSortASC|task", the order fp_getGridSortOrder splits it in. If no column
        ' matched, arrgv1 is Nothing and the value starts with "|".
        Dim key As String = "ListTaskListSortOrder" & "|" & Session("gs_user_Id").ToString
        Dim value As String = arrgv1 & "|" & ViewState("sortBy")
        Call gf_WriteSettings("", key, value)

        Dim dv As DataView

        ' TryCast yields Nothing when the data source is not a DataTable.
        dv = New DataView(TryCast(grddTaskList.DataSource, DataTable))
        dv.Sort = e.SortExpression & " " & ViewState("sSortDir").ToString
        grddTaskList.DataSource = dv
        grddTaskList.DataBind()

    End Sub
    Private Sub fp_getGridSortOrder()
        Try
            Dim GridViewValue As String
            Dim intSortExpression As Integer
            Dim tempStr As String = ""

            ' The key must match the one written in grddTaskList_Sorting.
            GridViewValue = gf_GetSettings(tempStr, "ListTaskListSortOrder" + "|" + Session("gs_user_Id"), "", "String")

            If GridViewValue = "" Then
                ViewState("sortBy") = "note_comment"
            Else
                ViewState("sortBy") = GridViewValue.Split("|")(2)
                ' Any parse or index failure lands in the Catch, leaving the header styles as they
                ' were.
                intSortExpression = GridViewValue.Split("|")(0)
                grddTaskList.Columns(intSortExpression).HeaderStyle.CssClass = GridViewValue.Split("|")(1)
            End If
        Catch ex As Exception
            ' do nothing.
        End Try
    End Sub

    Private Sub cmdFind_Click(sender As Object, e As ImageClickEventArgs) Handles cmdFind.Click
        ' Marks quick find active so later rebinds keep filtering by txtFind.
        ViewState("QuickFind") = "1"
        lf_BindGrid(pFind:=True)
    End Sub

    Private Sub lnkPrintTasklist_Click(sender As Object, e As EventArgs) Handles lnkPrintTasklist.Click
        Try

            Dim psReportName As String = "Task List"
            ' The report covers only the tasks from the most recent bind.
            Dim psFilter As String = "TASKID IN (" & Session("TaskIDs") & ")"
            Dim psWhere As String = Nothing

            Dim psOutputSessionName As String = "ReportDocument_" & psReportName

            ' An empty string from PrintReport is taken as success, and the popup opens only when
            ' a report was stored under psOutputSessionName.
            If report.PrintReport(psReportName, 0, psWhere, Nothing, Nothing, Nothing, False, psFilter, "") = String.Empty Then
                If Not Session(psOutputSessionName) Is Nothing Then
                    Me.Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "MyWin", "<script language=Javascript>window.open('../Main/ReportCenter.aspx?LoadApp=CONTEXTREPORT&SessionName=" & _
                                                                                    Server.UrlEncode(psOutputSessionName) & _
                                                                                    "','_Blank','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');</script>")
                End If
            End If
        Catch ex As Exception
            ' Any failure shows the same generic alert.
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "PrintErr", "alert('The report could not be printed.');", True)
        End Try
    End Sub

End Class
