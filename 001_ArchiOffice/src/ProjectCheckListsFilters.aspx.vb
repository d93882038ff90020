Imports Microsoft.VisualBasic
Imports System.Web
Imports System.Web.UI.WebControls
Imports SharedFunctions
Imports System.Data
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Web.UI
Partial Public Class ProjectCheckListsFilters
    Inherits System.Web.UI.Page

#Region "Page Load"

    ''' <summary>
    ''' Handles first loads and postbacks differently. A first load reads the phase from the query
    ''' string, fills the dropdowns and restores the saved filter choices before it binds the grid,
    ''' because the grid query reads the dropdowns' SelectedValue. On a postback, the value posted
    ''' under postEventSourceID decides the work: "Tasks" recalculates parent totals and refills and
    ''' rebinds everything, and "UI" refills only the type list. Any exception inside the Try is
    ''' swallowed, so a failing step leaves the controls partly filled.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' ********************************************************************************************************
        '   Code used to test if the page is loaded after a session timeout.  A session timeout produces a blank
        '   Session ID.  Since all TORMERA applications use a session variable to store the TORMERA ID we can test it
        '   to let the user know their session has timed out.  If this happens then we display a message and stop
        '   processing the Page_Load event.
        ' ********************************************************************************************************
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            ' Response.End stops the request here, so nothing below runs for an expired session;
            ' this block sits outside the Try, so the catch-all cannot absorb that stop.
            Response.End()
        End If

        ' *** register hidden fields (JS)
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        ' These hidden fields are registered on every request, before the Try, so client script
        ' finds them even when the data loading below fails.
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        Try

            If Not Page.IsPostBack Then

                ' The phase name comes from the query string and is HTML-encoded before it reaches
                ' a label; appending "" turns a missing key into an empty string instead of
                ' Nothing.
                Me.lblPhase.Text = HttpUtility.HtmlEncode(Request.QueryString("phase_name") & "")
                Me.lnkPhaseName.Text = "Phase: " & HttpUtility.HtmlEncode(Request.QueryString("phase_name") & "")
                ' The phase key is kept in a hidden field because every later query and handler
                ' reads hdnPhaseId rather than the query string.
                Me.hdnPhaseId.Value = Request.QueryString("pid") & ""
                ' Order matters here: fp_FloodDD must fill the dropdowns before the session values
                ' below can be matched against their items, and the grid is bound last.
                fp_MarkParent()
                fp_FloodDD()
                ff_LoadTaskTypes()

                ' The session holds the item's display text, not its value, so a saved choice is
                ' restored only if an item with exactly that text still exists. SelectedIndex is
                ' reset to -1 first so that only one item ends up selected; a DropDownList refuses
                ' to render with several items selected.
                If Not Session("TypeIdx") = Nothing Then
                    If Me.cmbType.Items.FindByText(CStr(Session("TypeIdx"))) IsNot Nothing Then
                        Me.cmbType.SelectedIndex = -1
                        Me.cmbType.Items.FindByText(CStr(Session("TypeIdx"))).Selected = True
                    End If
                End If

                If Not Session("StsIdx") = Nothing Then
                    If Me.cmbStatus.Items.FindByText(CStr(Session("StsIdx"))) IsNot Nothing Then
                        Me.cmbStatus.SelectedIndex = -1
                        Me.cmbStatus.Items.FindByText(CStr(Session("StsIdx"))).Selected = True
                    End If
                End If

                If Not Session("RespIdx") = Nothing Then
                    If Me.cmbResp.Items.FindByText(CStr(Session("RespIdx"))) IsNot Nothing Then
                        Me.cmbResp.SelectedIndex = -1
                        Me.cmbResp.Items.FindByText(CStr(Session("RespIdx"))).Selected = True
                    End If
                End If

                ' The grid is bound only after the dropdown selections are restored, so the first
                ' query already applies the remembered type, status and responsibility filters.
                fp_bindGridCheckListsBottom()

            Else

                ' The posted value under postEventSourceID names what raised the postback; any
                ' value other than "Tasks" or "UI" leads only to the task-type reload below.
                Dim scrID As String = Me.Page.Request.Params.Get(postEventSourceID)

                If scrID = "Tasks" Then
                    ' Parent totals are recalculated before the rebind so the grid shows sums that
                    ' include the latest child changes; hdnPhaseId is trimmed because Guid.Parse
                    ' rejects surrounding spaces.
                    fp_UpdateParentTaskBudgetHoursAndAmounts(System.Guid.Parse(hdnPhaseId.Value.Trim), True)
                    ' Refilling the dropdowns clears their selections, so the saved session texts
                    ' are applied again below, just as on a first load.
                    fp_FloodDD()

                    If Not Session("TypeIdx") = Nothing Then
                        If Me.cmbType.Items.FindByText(CStr(Session("TypeIdx"))) IsNot Nothing Then
                            Me.cmbType.SelectedIndex = -1
                            Me.cmbType.Items.FindByText(CStr(Session("TypeIdx"))).Selected = True
                        End If
                    End If

                    If Not Session("StsIdx") = Nothing Then
                        If Me.cmbStatus.Items.FindByText(CStr(Session("StsIdx"))) IsNot Nothing Then
                            Me.cmbStatus.SelectedIndex = -1
                            Me.cmbStatus.Items.FindByText(CStr(Session("StsIdx"))).Selected = True
                        End If
                    End If

                    If Not Session("RespIdx") = Nothing Then
                        If Me.cmbResp.Items.FindByText(CStr(Session("RespIdx"))) IsNot Nothing Then
                            Me.cmbResp.SelectedIndex = -1
                            Me.cmbResp.Items.FindByText(CStr(Session("RespIdx"))).Selected = True
                        End If
                    End If

                    fp_bindGridCheckListsBottom()
                End If

                If scrID = "UI" Then
                    ' Passing True makes fp_FloodDD stop after the type list, so the
                    ' responsibility and status dropdowns keep their items and selections.
                    fp_FloodDD(True)
                End If

                ' The task-type grid is reloaded on every postback, whatever the event source was.
                ff_LoadTaskTypes()
            End If

        Catch ex As Exception
            ' *** error trap
        End Try

        ' Both culture calls sit outside the Try, so the date format and currency information are
        ' added to the page even when loading failed.
        AOCulture.gf_AddDateFormatAndCurrencyInfo(Me)
        AOCulture.gf_AddSystemCurrencyInfo(Me)

    End Sub

#End Region

#Region "Form Cmd"

    ''' <summary>
    ''' Sets hdnPhaseHasChild from the number of phases whose parent_id is the current pid. For
    ''' example, a result of "3" gives "True", while "0" or an empty result gives "False".
    ''' </summary>
    Private Sub fp_MarkParent()
        Dim numTask As String

        numTask = "SELECT count(project_phase_id) FROM project_phase WHERE parent_id = '" & _
                        ff_SqlText(Request.QueryString("pid")) & "'"
        ' The scalar result is written back into the same string that held the SQL text.
        numTask = mdlData.gf_ExecuteQueryScalar(numTask, HttpContext.Current.Session("cnGlobal"))
        If numTask = "" Or numTask = "0" Then
            hdnPhaseHasChild.Value = "False"
        Else
            hdnPhaseHasChild.Value = "True"
        End If
    End Sub

    ''' <summary>
    ''' Builds one row per task for the current phase, using MAX over each column after grouping by
    ''' project_task_id. A responsible id comes from contacts or users, and actual hours are summed
    ''' from time entries. The full result goes into ViewState as "TaskTable", and only the
    ''' top-level rows are bound here. Nested grids take their rows from that same table in the
    ''' RowDataBound handlers, without another query.
    ''' </summary>
    Protected Sub fp_bindGridCheckListsBottom()
        '--- Purpose: bind the bottom grid by the filtering combo boxes ---
        ' *************************************************************************
        '   Modifications
        '   reason       : filter by responsibility and status
        ' *************************************************************************

        Try
            Dim dtCheckListsBottom As New DataTable
            Dim sSQL As String = String.Empty
            Dim sFilter = ""

            ' An empty phase id is replaced with an empty GUID so the phase_id literal below stays
            ' well formed.
            If hdnPhaseId.Value = String.Empty Then
                hdnPhaseId.Value = Guid.Empty.ToString
            End If

            sFilter = "SELECT *  FROM ("
            ' GUID columns are converted to CHAR(40) because SQL Server's MAX does not accept
            ' uniqueidentifier; the grouped rows then carry the ids as text, and ff_GridSource
            ' compares them as text.
            sFilter = sFilter & "SELECT " & _
                        "MAX(CONVERT(CHAR(40), phase_id)) As phase_id, " & _
                        "MAX(CONVERT(CHAR(40), project_task_id)) As project_task_id, " & _
                        "MAX(sort_order) As sort_order, " & _
                        "MAX(CONVERT(CHAR(40),parent_id)) As parent_id, " & _
                        "MAX(node_has_children) As node_has_children, " & _
                        "MAX(task) As task, " & _
                        "MAX(budget_start_date) As budget_start_date, " & _
                        "MAX(budget_hours) As budget_hours, " & _
                        "MAX(hours) As clc_actual_hours, " & _
                        "MAX(clc_actual_complete_date) As clc_actual_complete_date, " & _
                        "MAX(CONVERT(CHAR(40),project_task_type_id)) As project_task_type_id, " & _
                        "MAX(status) As status, " & _
                        "MAX(id) As responsible_id, " & _
                        "MAX(CONVERT(CHAR(40), pref_task_id)) AS pref_task_id, " & _
                        "ISNULL(MAX(node_expanded), 0) AS node_expanded, " & _
                        "MAX(modify_date) As modify_date " & _
                        "from project_task PT " & _
                        "LEFT JOIN " & _
                        "(SELECT CONVERT(CHAR(40),task_id) As task_id, CONVERT(CHAR(40),contact_id) as ID " & _
                        "from project_task_contact "
            ' The UNION puts user assignments under the same task_id and ID columns as contact
            ' assignments. Time hours count only slip_type_id 1 rows, with a null hours value
            ' counted as 0, and they appear as clc_actual_hours.
            sFilter = sFilter & "UNION " & _
                        "SELECT MAX(CONVERT(CHAR(40),ptu.task_id)) As task_id,  MAX(CONVERT(CHAR(40), USER_ID)) As ID " & _
                       "from project_task_user PTU " & _
                       "LEFT JOIN project_task_contact PTC ON ptu.task_id<>ptc.task_id " & _
                       "GROUP BY PTU.task_id) tbl ON PT.project_task_id = tbl.task_id " &
                        "LEFT JOIN " &
                        "(SELECT task_id, SUM(ISNULL(hours,0)) AS hours " &
                           "FROM time_expense " &
                           "WHERE slip_type_id=1 " &
                           "group by task_id) " &
                        "TE ON te.task_id=PT.project_task_id " &
                        "Where phase_id= '" & ff_SqlText(hdnPhaseId.Value) & "'"

            ' The blank first item added by fp_FloodDD has an empty value, so leaving a dropdown
            ' on it applies no filter. The type and status filters go inside the grouped subquery.
            If cmbType.SelectedValue <> "" Then
                sFilter = sFilter & " AND project_task_type_id = '" & ff_SqlText(cmbType.SelectedValue) & "'"
            End If

            ' cmbStatus has no value field, so its SelectedValue is the status text itself, which
            ' is compared directly with the status column.
            If cmbStatus.SelectedValue <> "" Then
                sFilter = sFilter & " AND status = '" & ff_SqlText(cmbStatus.SelectedValue) & "' "
            End If

            sFilter = sFilter & " GROUP BY project_task_id " &
                 " ) ProjectTask"

            ' The responsibility filter is applied outside the grouped subquery by an inner join
            ' on project_task_user. A task therefore matches when any assigned user equals the
            ' selected id, even if the MAX responsible_id shown for it is a different person.
            If cmbResp.SelectedValue <> "" Then

                sFilter = sFilter & " INNER JOIN " &
                        "(SELECT task_id " &
                        " FROM Project_task_user " &
                        "  WHERE user_id= '" & ff_SqlText(cmbResp.SelectedValue) & "') TU "
                sFilter = sFilter & "ON TU.task_id=ProjectTask.Project_Task_id " &
                        " ORDER BY sort_order, project_task_type_id, modify_date;"
            Else
                sFilter = sFilter & " ORDER BY sort_order, project_task_type_id, modify_date;"
            End If

            ' When gf_GetDataTable2 returns Nothing, the grid keeps its previous binding and
            ' ViewState keeps the previous table.
            dtCheckListsBottom = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), sFilter)

            If Not dtCheckListsBottom Is Nothing Then
                ' ViewState.Add replaces any earlier "TaskTable". The table then travels with the
                ' page, so its size grows with the number of tasks in the phase.
                ViewState.Add("TaskTable", dtCheckListsBottom)
                ' Only rows without a parent are bound at this level; each parent row binds its
                ' own children while it is data-bound.
                gridCheckListBottom.DataSource = ff_GridSource("parent_id IS NULL")
                gridCheckListBottom.DataBind()

            End If

        Catch ex As Exception
            ' *** error trap
        End Try

    End Sub

    ''' <summary>
    ''' Changing the page rebinds from the database, so the current dropdown filters still apply on
    ''' the new page.
    ''' </summary>
    Protected Sub gridCheckListBottom_PageIndexChanged(ByVal source As Object, ByVal e As DataGridPageChangedEventArgs) Handles gridCheckListBottom.PageIndexChanged
        gridCheckListBottom.PageIndex = e.NewPageIndex
        fp_bindGridCheckListsBottom()
    End Sub

    ''' <summary>
    ''' Deletes a task only if no time entries exist for it or its descendants. If any do, it only
    ''' sets hdnUsedinTE for the client and deletes nothing. After a delete, it recalculates phase
    ''' budget hours and progress, then sends the parent window back to the checklist page.
    ''' </summary>
    Protected Sub gridCheckListBottom_RowCommand(sender As Object, e As System.Web.UI.WebControls.GridViewCommandEventArgs) Handles gridCheckListBottom.RowCommand
        '--- Purpose: delete linked contacts first and then delete the task ---

        If e.CommandName = "deleterow" And e.CommandArgument <> "" Then

            Dim oSql As String
            ' Guid.Parse makes every id literal below a formatted GUID; an argument that is not a
            ' GUID throws before any query runs.
            Dim id As Guid = Guid.Parse(e.CommandArgument)
            Dim oResult As String
            ' The nested subqueries collect the task, its children, its grandchildren and its
            ' great-grandchildren. For example, with T, child C, grandchild G and great-grandchild
            ' H, time entries on any of the four block the delete.
            oSql = "select count(task_id) from time_expense where task_id in(SELECT project_task_id" &
                    " FROM project_task WHERE project_task_id IN(" &
                    " SELECT project_task_id FROM project_task WHERE project_task_id IN (" &
                    " select project_task_id from project_task" &
                    " WHERE project_task_id = '" & id.ToString & "' OR parent_id = '" & id.ToString & "')" &
                    " OR parent_id IN (select project_task_id from project_task" &
                    " WHERE project_task_id = '" & id.ToString & "' OR parent_id = '" & id.ToString & "')" &
                    " OR parent_id IN (SELECT project_task_id" &
                    " FROM project_task WHERE project_task_id IN (" &
                    " select project_task_id from project_task" &
                    " WHERE project_task_id = '" & id.ToString & "'  OR parent_id = '" & id.ToString & "')" &
                    " OR parent_id IN (select project_task_id from project_task" &
                    " WHERE project_task_id = '" & id.ToString & "'  OR parent_id = '" & id.ToString & "'))))"

            oResult = mdlData.gf_ExecuteQueryScalar(oSql, HttpContext.Current.Session("cnGlobal"))

            ' Any count other than "0" counts as used, sets the flag the client reads, and skips
            ' the whole delete branch.
            If oResult <> "0" Then
                hdnUsedinTE.Value = "1"

            Else

                Dim blTaskToDelete As New project_task
                Dim cuPTC As New project_task_contact
                Dim cuPTU As New project_task_user

                ' The contact links and user links for the task are removed before the task row
                ' itself.
                cuPTC.DeletePTCUsingTask(id.ToString)
                cuPTU.DeletePTUUsingTask(id.ToString)
                blTaskToDelete.Delete_project_task(id)
                ' The phase budget hours and progress are recalculated only after the task is
                ' gone, so they no longer include it.
                Call project_phase.gf_SetPhaseTaskBudHours(Guid.Parse(hdnPhaseId.Value))
                Call project_phase.fp_CalcProgress(hdnPhaseId.Value)


                ' The pid from the query string is URL-encoded into the reload address; the script
                ' makes the parent window navigate to the checklist page for this phase.
                Dim url As String = "../Project/ProjectCheckLists.aspx?PhaseId=" & HttpUtility.UrlEncode(Request.QueryString("pid") & "") &
                         "&Page=" & "Project"

                ClientScript.RegisterStartupScript(Me.Page.GetType(), "closeme", "<script>parent.window.document.location='" & url & "';</script>")

                ' The task recalculation and the rebind still run in this response, before the
                ' registered script makes the parent navigate away.
                project_task.fp_RecalcTasks(hdnPhaseId.Value.Trim)

                fp_bindGridCheckListsBottom()

            End If

        End If

    End Sub

    ''' <summary>
    ''' Binds one top-level row. It defaults the selected task to the first row, locks the editing
    ''' controls of parent rows, and binds each parent's nested grid from the ViewState table. It
    ''' also wires the delete and view buttons to the permission flags in Session("ProjectSec"),
    ''' where "0" means the action is not allowed.
    ''' </summary>
    Private Sub gridCheckListBottom_RowDataBound(sender As Object, e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles gridCheckListBottom.RowDataBound
        'Purpose: selecting the first row to be the selected task
        Dim oRow As GridViewRow

        oRow = e.Row

        ' Header and footer rows have no DataItem, so they are skipped.
        If oRow.DataItem Is Nothing Then
            Exit Sub
        End If

        ' The first row becomes the selected task only when nothing is selected yet, so a
        ' selection made earlier is kept across rebinds.
        If oRow.RowIndex = 0 And hdnSelectedTaskId.Value = String.Empty Then
            hdnSelectedTaskId.Value = DirectCast(oRow.FindControl("hdntaskid"), HiddenField).Value
        End If

        ' Appending "" turns a null node_has_children into an empty string, so such rows are
        ' treated as leaf tasks.
        If e.Row.DataItem("node_has_children") & "" = "1" Then
            DirectCast(oRow.FindControl("txtStartDate"), TextBox).Enabled = False
            DirectCast(oRow.FindControl("txtBudHours"), TextBox).Enabled = False
            DirectCast(oRow.FindControl("txtStatus"), Label).Enabled = False
            ' The child grid gridCheckListBottom1 is filled from the same ViewState table filtered
            ' on this row's project_task_id, without another query.
            Dim oGrid As GridView = DirectCast(oRow.FindControl("gridCheckListBottom1"), GridView)
            oGrid.DataSource = ff_GridSource("parent_id = '" & e.Row.DataItem("project_task_id").ToString & "'")
            oGrid.DataBind()
        End If
        ' When delete is not allowed, the click shows a security message and returns false, which
        ' cancels the postback; otherwise the confirm dialog decides whether the postback happens.
        If Session("ProjectSec")(eProjectSec.Delete) = "0" Then
            DirectCast(oRow.FindControl("cmd_delete"), ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('Tasks - Delete','Project');return false;")
        Else
            DirectCast(oRow.FindControl("cmd_delete"), ImageButton).Attributes.Add("onclick", "javascript: return confirm('Are you sure you want to delete the current record?');")

        End If

        ' Without edit permission, the view button shows the security message and the date and
        ' hours boxes are disabled, even on leaf rows.
        If Session("ProjectSec")(eProjectSec.CheckLists) = "0" Then 'tasks - edit
            DirectCast(oRow.FindControl("cmd_copyitem"), ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('Tasks - Edit','Project');return false;")

            DirectCast(oRow.FindControl("txtStartDate"), TextBox).Enabled = False
            DirectCast(oRow.FindControl("txtBudHours"), TextBox).Enabled = False

        Else
            ' Only leaf tasks get the popup; it opens the task view in a separate window, passing
            ' the task id and the phase id.
            If e.Row.DataItem("node_has_children") & "" <> "1" Then
                '**** Open an External Browser Window to show the task, not a window on top of the current one
                DirectCast(oRow.FindControl("cmd_copyitem"), ImageButton).Attributes.Add("onclick", "window.open('ProjectCheckListTaskView.aspx?Task_Id=" & e.Row.DataItem("project_task_id").ToString & "&PhaseId=" & hdnPhaseId.Value & "','newwin','toolbar=no,menubar=no,scrollbars=no,statusbar=no,resizable:no,height=705,width=1120,left=80,top=109.5');")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns a new table with the schema of ViewState("TaskTable"), holding the rows that match a
    ''' DataTable.Select filter. For example, "parent_id IS NULL" gives the top-level tasks.
    ''' ImportRow copies each row, because a DataRow can belong to only one table. A table must
    ''' already be in ViewState, which fp_bindGridCheckListsBottom puts there.
    ''' </summary>
    Private Function ff_GridSource(pFilter As String) As DataTable
        Dim dtSource As New DataTable
        dtSource = (DirectCast(ViewState("TaskTable"), DataTable)).Clone  'get structure
        Dim oRows() As DataRow
        oRows = DirectCast(ViewState("TaskTable"), DataTable).Select(pFilter)
        For Each row In oRows
            dtSource.ImportRow(row)
        Next

        Return dtSource
    End Function

#End Region

#Region "Retrieve Data"

    ''' <summary>
    ''' Fills the type, responsibility and status dropdowns for the phase named by Pid. Each list
    ''' starts with an inserted blank row whose empty value means no filter. Type values are
    ''' task-type ids, and responsibility values are user ids. When pTypeCombo is True, only the
    ''' type list is refreshed.
    ''' </summary>
    Private Sub fp_FloodDD(Optional ByVal pTypeCombo As Boolean = False)
        '------------------------------------------------------------
        ' Flood the type combobox with the different task types
        '------------------------------------------------------------
        Dim sSQL As String
        Dim dtCBoxes As New DataTable
        ' QueryString lookups ignore case, so "Pid" reads the same value that Page_Load reads as
        ' "pid"; the key must be present, because ToString on a missing value throws.
        Dim sPID As String = ff_SqlText(Request.QueryString("Pid").ToString)

        sSQL = "SELECT DISTINCT PTT.description, PTT.project_task_type_id " & _
        "FROM project_task_type PTT " & _
        "WHERE PTT.project_phase_id = '" & sPID & "' " & _
        "ORDER BY PTT.description Asc;"

        dtCBoxes = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), sSQL)

        If Not dtCBoxes Is Nothing Then
            ' NewRow inserted at index 0 has null fields, so the first item shows empty text and
            ' has an empty value.
            dtCBoxes.Rows.InsertAt(dtCBoxes.NewRow, 0)
            cmbType.DataSource = dtCBoxes
            cmbType.DataTextField = "description"
            cmbType.DataValueField = "project_task_type_id"
            cmbType.DataBind()
        End If

        If pTypeCombo Then Exit Sub

        ' Only users who are assigned to at least one task of this phase are listed, each of them
        ' once because of DISTINCT.
        sSQL = "SELECT DISTINCT clc_user_name as responsible, user_table.user_id as responsible_id " & _
                "FROM user_table " & _
                "INNER JOIN project_task_user " & _
                "ON user_table.user_id = project_task_user.user_id " & _
                "INNER JOIN project_task " & _
                "ON project_task_user.task_id = project_task.project_task_id  " & _
                "WHERE phase_id = '" & sPID & "'"
        dtCBoxes = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), sSQL)

        If Not dtCBoxes Is Nothing Then
            dtCBoxes.Rows.InsertAt(dtCBoxes.NewRow, 0)
            cmbResp.DataSource = dtCBoxes
            cmbResp.DataTextField = "responsible"
            cmbResp.DataValueField = "responsible_id"
            cmbResp.DataBind()
        End If

        ' *** flood the status combobox with the different statuses
        sSQL = "SELECT DISTINCT PT.status FROM project_task PT WHERE PT.phase_id = '" & sPID & "'"

        ' The status list holds only the statuses that occur in this phase; without a value field,
        ' each item's value equals its text.
        dtCBoxes = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), sSQL)


        If Not dtCBoxes Is Nothing Then
            dtCBoxes.Rows.InsertAt(dtCBoxes.NewRow, 0)
            cmbStatus.DataSource = dtCBoxes
            cmbStatus.DataTextField = "status"
            cmbStatus.DataBind()
        End If
    End Sub

    Private Sub fp_CalcProgress()
        Dim dt As New DataTable
        Dim sSQL As String
        Dim iNoOfDone, iNoOfRows As Decimal


        dt = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), sSQL)
        iNoOfDone = dt.Compute("budget_hours", "status='Completed'")
        iNoOfRows = dt.Compute("budget_hours", "1=2")

    End Sub

    ''' <summary>
    ''' Clears the buffer flag, writes every row of the grid and its nested grids to the database,
    ''' and only then recalculates the parent totals, so the sums include the values just saved
    ''' before the grid is rebound.
    ''' </summary>
    Private Sub lnkSave_Click(sender As Object, e As EventArgs) Handles lnkSave.Click
        hdnBufferState.Value = "0"
        fp_UpdateGridVals(gridCheckListBottom)
        fp_UpdateParentTaskBudgetHoursAndAmounts(System.Guid.Parse(hdnPhaseId.Value.Trim), True)
        fp_bindGridCheckListsBottom()
    End Sub

    ''' <summary>
    ''' Binds a row of a nested grid, with the same permission wiring as the top grid. It finds the
    ''' next level's grid by raising the last character of this grid's id by one. For example, in
    ''' gridCheckListBottom1 the "1" plus 1 gives 2, so the child grid is gridCheckListBottom2.
    ''' Unlike the top grid, it does not set the selected task.
    ''' </summary>
    Public Sub gridCheckListBottomN_RowBound(ByVal sender As Object, ByVal e As GridViewRowEventArgs)

        Dim oRow As GridViewRow

        oRow = e.Row

        If oRow.DataItem Is Nothing Then
            Exit Sub
        End If

        If Session("ProjectSec")(eProjectSec.Delete) = "0" Then 'tasks - delete
            DirectCast(oRow.FindControl("cmd_delete"), ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('Tasks - Delete','Project');return false;")
        Else
            DirectCast(oRow.FindControl("cmd_delete"), ImageButton).Attributes.Add("onclick", "javascript: return confirm('Are you sure you want to delete the current record?');")
        End If

        If Session("ProjectSec")(eProjectSec.CheckLists) = "0" Then 'tasks - edit
            DirectCast(oRow.FindControl("cmd_copyitem"), ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('Tasks - Edit','Project');return false;")
        Else
            If e.Row.DataItem("node_has_children") & "" <> "1" Then
                '** Open an External Browser Window to show the task, not a window on top of the current one
                DirectCast(oRow.FindControl("cmd_copyitem"), ImageButton).Attributes.Add("onclick", "window.open('ProjectCheckListTaskView.aspx?Task_Id=" & e.Row.DataItem("project_task_id").ToString & "&PhaseId=" & hdnPhaseId.Value & "','newwin','toolbar=no,menubar=no,scrollbars=no,statusbar=no,resizable:no,height=705,width=1120,left=80,top=109.5');")
            End If
        End If

        Dim scrName As String = CType(sender, GridView).ID
        Dim s As String = scrName.Substring(scrName.Length - 1, 1)
        ' With late binding, the string digit plus 1 is added as a number, and the sum is turned
        ' back into text for Replace; Replace changes every occurrence of that character in the
        ' id.
        scrName = scrName.Replace(s, s + 1)
        If e.Row.DataItem("node_has_children") & "" = "1" Then
            DirectCast(oRow.FindControl("txtStartDate"), TextBox).Enabled = False
            DirectCast(oRow.FindControl("txtBudHours"), TextBox).Enabled = False
            DirectCast(oRow.FindControl("txtStatus"), Label).Enabled = False
            Dim oGrid As GridView = DirectCast(oRow.FindControl(scrName), GridView)
            oGrid.DataSource = ff_GridSource("parent_id = '" & e.Row.DataItem("project_task_id").ToString & "'")
            oGrid.DataBind()
        End If
    End Sub

    ''' <summary>
    ''' The session keeps the chosen text for Page_Load to restore. The selected task is cleared
    ''' after the bind, so it stays empty for this response instead of falling back to the first
    ''' row.
    ''' </summary>
    Private Sub cmbStatus_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbStatus.SelectedIndexChanged
        fp_bindGridCheckListsBottom()
        Session("StsIdx") = cmbStatus.SelectedItem.Text
        hdnSelectedTaskId.Value = ""
    End Sub

    Private Sub cmbType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbType.SelectedIndexChanged
        fp_bindGridCheckListsBottom()
        Session("TypeIdx") = cmbType.SelectedItem.Text
        hdnSelectedTaskId.Value = ""
    End Sub

    Private Sub cmbResp_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbResp.SelectedIndexChanged
        fp_bindGridCheckListsBottom()
        Session("RespIdx") = cmbResp.SelectedItem.Text
        hdnSelectedTaskId.Value = ""
    End Sub

    ''' <summary>
    ''' Each click toggles a single stored direction, whatever column was clicked. The first click
    ''' gives "Asc" because nothing is stored yet, the next gives "Desc", and so on. Only the
    ''' top-level rows from the ViewState table are sorted, through a DataView, with no new query.
    ''' </summary>
    Private Sub gridCheckListBottom_Sorting(sender As Object, e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles gridCheckListBottom.Sorting

        Dim iSortDir As Integer = If(ViewState("sSortDir") IsNot Nothing AndAlso ViewState("sSortDir").ToString = "Asc", 1, 0)

        If iSortDir Then
            ViewState("sSortDir") = "Desc"
        Else
            ViewState("sSortDir") = "Asc"
        End If

        Dim dtSource As DataTable = ff_GridSource("parent_id IS NULL")

        If Not dtSource Is Nothing Then
            Dim odv As DataView = New DataView(dtSource)
            odv.Sort = e.SortExpression + " " + ViewState("sSortDir").ToString
            gridCheckListBottom.DataSource = odv
            gridCheckListBottom.DataBind()
        End If

    End Sub

    Private Function ff_CreateTask(Optional ByVal isMain As Boolean = True, Optional ByVal pParentId As String = "") As Boolean
        Try
            Dim oNewTask As New project_task

            oNewTask.project_task_id = System.Guid.NewGuid
            oNewTask.project_id = System.Guid.Parse(Session("pid"))
            oNewTask.status = "Pending"
            oNewTask.phase_id = ViewState("pid")
            oNewTask.node_has_children = isMain * -1
            If Not isMain Then
                oNewTask.parent_id = System.Guid.Parse("")
            End If
            oNewTask.ol_client_id = 1
            oNewTask.create_date = Now.Date
            oNewTask.created_by_id = System.Guid.Parse(Session("gs_user_id"))

            oNewTask.Insert_project_task()

            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Loads every task type of the phase named by Pid into grdTaskType and always returns True.
    ''' </summary>
    Private Function ff_LoadTaskTypes()

        Dim sSQL As String
        Dim dt As New DataTable

        sSQL = "SELECT * FROM project_task_type WHERE project_phase_id = '" _
        & ff_SqlText(Request.QueryString("Pid").ToString) & "'"

        dt = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), sSQL)

        grdTaskType.DataSource = dt
        grdTaskType.DataBind()
        Return True


    End Function

#End Region

#Region "Add Task"
    ''' <summary>
    ''' Adds a top-level task of the selected type.
    ''' </summary>
    Private Sub lnkMain_Click(sender As Object, e As EventArgs) Handles lnkMain.Click
        fp_AddTask()
    End Sub

    ''' <summary>
    ''' Adds a child under the selected task, unless two checks stop it. If the chain of three
    ''' parent lookups above the selected task gives a value, hdnSubLimit is set. For example,
    ''' selected S with parent P1, P1's parent P2, and P2's parent P3 returns P3 and blocks the add.
    ''' A selected task with time entries is also refused, through hdnUsedinTE.
    ''' </summary>
    Private Sub lnkSub_Click(sender As Object, e As EventArgs) Handles lnkSub.Click

        Dim sSQL As String = "SELECT parent_id FROM project_task" & _
            " WHERE project_task_id = (SELECT parent_id" & _
            " FROM project_task" & _
            " WHERE project_task_id = (SELECT parent_id" & _
            " FROM project_task WHERE project_task_id = '" & ff_SqlText(hdnSelectedTaskId.Value) & "'))"

        sSQL = mdlData.gf_ExecuteQueryScalar(sSQL, HttpContext.Current.Session("cnGlobal"))

        If sSQL <> "" Then
            hdnSubLimit.Value = "1"
            Exit Sub

        End If

        sSQL = "SELECT COUNT(*) FROM time_expense" & _
               " WHERE task_id = '" & ff_SqlText(hdnSelectedTaskId.Value) & "'"
        sSQL = mdlData.gf_ExecuteQueryScalar(sSQL, HttpContext.Current.Session("cnGlobal"))

        ' Both flags are reset only on success, so the client can tell which check refused the
        ' add.
        If sSQL <> "0" Then
            hdnUsedinTE.Value = "1"

        Else
            hdnSubLimit.Value = "0"
            hdnUsedinTE.Value = "0"
            fp_AddTask(True)
        End If
    End Sub

    ''' <summary>
    ''' Inserts a new task with placeholder text, "Pending" status and the type chosen in cmbType. A
    ''' child goes under the selected task, and its sort order is scoped to that parent; a top-level
    ''' task is scoped to project, phase and type. Afterward the parent totals are recalculated and
    ''' the grid is rebound.
    ''' </summary>
    Private Sub fp_AddTask(Optional ByVal pIsChild As Boolean = False)

        Dim oNewTask As New project_task
        Dim sParams As String = " WHERE project_id = '" & ff_SqlText(Session("pid")) & "'" &
          " AND phase_id = '" & ff_SqlText(hdnPhaseId.Value) & "'" &
          " AND project_task_type_id = '" & ff_SqlText(cmbType.SelectedValue) & "'"
        oNewTask.project_task_id = System.Guid.NewGuid
        oNewTask.project_id = System.Guid.Parse(Session("pid"))
        ' cmbType must have a non-blank selection, because Guid.Parse throws on the blank item's
        ' empty value and this method has no Try.
        oNewTask.project_task_type_id = System.Guid.Parse(cmbType.SelectedValue)
        oNewTask.task = "Edit Description"
        oNewTask.ol_client_id = 1
        oNewTask.phase_id = System.Guid.Parse(hdnPhaseId.Value)
        oNewTask.status = "Pending"
        oNewTask.create_date = Now
        oNewTask.created_by_id = System.Guid.Parse(Session("gs_user_id"))

        If pIsChild Then
            sParams = " WHERE parent_id = '" & ff_SqlText(hdnSelectedTaskId.Value) & "'"
            ' The new sort order is the value gf_GetSortOrder returns for the matching rows plus
            ' one; for example, 4 gives 5.
            oNewTask.sort_order = gf_GetSortOrder("project_task", sParams,
                "", "sort_order")
            oNewTask.sort_order += 1
            oNewTask.parent_id = System.Guid.Parse(hdnSelectedTaskId.Value)

        Else
            oNewTask.sort_order = gf_GetSortOrder("project_task", sParams,
                "", "sort_order")
            oNewTask.sort_order += 1
        End If
        oNewTask.Insert_project_task()
        hdnNewTaskID.Value = oNewTask.project_task_id.ToString

        ' After adding a child, the parent is flagged as expanded and having children, and focus
        ' stays on the parent. After a top-level add, the new task becomes the selection.
        If pIsChild Then
            fp_UpdateParent(hdnSelectedTaskId.Value)
            hdnNewTaskID.Value = hdnSelectedTaskId.Value
        Else
            hdnSelectedTaskId.Value = hdnNewTaskID.Value
        End If
        fp_UpdateParentTaskBudgetHoursAndAmounts(System.Guid.Parse(hdnPhaseId.Value.Trim), True)
        fp_bindGridCheckListsBottom()
    End Sub

    ' update parent
    Private Sub fp_UpdateParent(pParent As String)
        ' Only the parent flags, the modifier and the start date are set on a fresh object, which
        ' is then saved by id.
        Dim oTask As New project_task

        oTask.node_has_children = 1
        oTask.node_expanded = 1
        oTask.modified_by_id = System.Guid.Parse(Session("gs_user_id"))
        oTask.modify_date = Now
        ' Update_project_task clears an unset start date, so the stored one is carried.
        Using cmd As New SqlCommand("SELECT budget_start_date FROM project_task WHERE project_task_id = @id", Session("cnGlobal"))
            cmd.Parameters.AddWithValue("@id", System.Guid.Parse(pParent))
            Dim oStart As Object = cmd.ExecuteScalar()
            If oStart IsNot Nothing AndAlso Not IsDBNull(oStart) Then oTask.budget_start_date = oStart
        End Using
        oTask.Update_project_task(System.Guid.Parse(pParent))

    End Sub

#End Region

#Region "Updates"

    ''' <summary>
    ''' Swaps sort_order between the selected task and its nearest earlier sibling, that is, a task
    ''' with the same parent (or also top-level), type and phase, and the highest order below
    ''' hdnSortOrder. For example, selected 5 with neighbor 3: the selected task takes 3, then the
    ''' neighbor takes 5.
    ''' </summary>
    Private Sub lnkMoveUp_Click(sender As Object, e As EventArgs) Handles lnkMoveUp.Click

        Dim sLookUp As String
        Dim iUpDown As Integer
        Dim sSQL As String

        ' The client can post the literal "undefined" when no row is selected; the id of the last
        ' added task is then used instead.
        If hdnSelectedTaskId.Value = "undefined" Then
            hdnSelectedTaskId.Value = hdnNewTaskID.Value
        End If

        ' ff_SqlNumber turns non-numeric input into 0, so the comparison always gets a number.
        sSQL = "SELECT TOP 1 project_task_id FROM project_task WHERE sort_order < " & ff_SqlNumber(hdnSortOrder.Value)
        If hdnParentId.Value = "" OrElse hdnParentId.Value = "undefined" Then
            iUpDown = 0
        Else
            iUpDown = 1
        End If

        If iUpDown Then
            sSQL &= " AND parent_id = '" & ff_SqlText(hdnParentId.Value) & "'"
        Else
            sSQL &= " AND parent_id IS NULL"
        End If
        sSQL &= " AND project_task_type_id = " & _
               "(SELECT project_task_type_id FROM project_task WHERE project_task_id = '" & ff_SqlText(hdnSelectedTaskId.Value) & "')"
        sSQL &= " AND phase_id = '" & ff_SqlText(hdnPhaseId.Value) & "'" & _
            " ORDER BY sort_order DESC"
        sLookUp = mdlData.gf_ExecuteQueryScalar(sSQL, HttpContext.Current.Session("cnGlobal"))

        ' *** take the sort order of the previous record.
        sSQL = "UPDATE project_task SET sort_order = " & _
        "(SELECT sort_order FROM project_task " & _
        "WHERE project_task_id = '" & ff_SqlText(sLookUp) & "') " & _
        "WHERE project_task_id = '" & ff_SqlText(hdnSelectedTaskId.Value) & "'"

        ' This update must run first, because its subquery reads the neighbor's order before the
        ' second update replaces it with the selected task's old value.
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sSQL)
        ' *** set sort order of previous record.
        sSQL = "UPDATE project_task SET modify_date = '" & Now & "', sort_order = " & ff_SqlNumber(hdnSortOrder.Value) & _
            " WHERE project_task_id = '" & ff_SqlText(sLookUp) & "'"

        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sSQL)
        fp_bindGridCheckListsBottom()
        ' The moved task's id is kept in hdnNewTaskID for the next request.
        hdnNewTaskID.Value = hdnSelectedTaskId.Value
    End Sub

    ''' <summary>
    ''' Mirror of the move up: it swaps with the nearest later sibling, found by the lowest order
    ''' above hdnSortOrder. For example, selected 3 with neighbor 6: the selected task takes 6, then
    ''' the neighbor takes 3.
    ''' </summary>
    Private Sub lnkMoveDown_Click(sender As Object, e As EventArgs) Handles lnkMoveDown.Click

        Dim sLookUp As String
        Dim iUpDown As Integer
        Dim sSQL As String

        If hdnSelectedTaskId.Value = "undefined" Then
            hdnSelectedTaskId.Value = hdnNewTaskID.Value
        End If

        sSQL = "SELECT TOP 1 project_task_id FROM project_task WHERE sort_order > " & ff_SqlNumber(hdnSortOrder.Value)
        If hdnParentId.Value = "" OrElse hdnParentId.Value = "undefined" Then
            iUpDown = 0
        Else
            iUpDown = 1
        End If

        If iUpDown Then
            sSQL &= " AND parent_id = '" & ff_SqlText(hdnParentId.Value) & "'"
        Else
            sSQL &= " AND parent_id IS NULL"
        End If
        sSQL &= " AND project_task_type_id = " & _
               "(SELECT project_task_type_id FROM project_task WHERE project_task_id = '" & ff_SqlText(hdnSelectedTaskId.Value) & "')"

        sSQL &= " AND phase_id = '" & ff_SqlText(hdnPhaseId.Value) & "'" & _
                      " ORDER BY sort_order"


        sLookUp = mdlData.gf_ExecuteQueryScalar(sSQL, HttpContext.Current.Session("cnGlobal"))

        ' *** take the sort order of the next record.
        sSQL = "UPDATE project_task SET modify_date = '" & Now & "', sort_order = " & _
        "(SELECT sort_order FROM project_task " & _
        "WHERE project_task_id = '" & ff_SqlText(sLookUp) & "') " & _
        "WHERE project_task_id = '" & ff_SqlText(hdnSelectedTaskId.Value) & "'"

        ' The selected task takes the neighbor's order first, since the subquery needs the
        ' neighbor's value before the next update overwrites it.
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sSQL)
        ' *** set sort order of next record.
        sSQL = "UPDATE project_task SET sort_order = " & ff_SqlNumber(hdnSortOrder.Value) & _
            " WHERE project_task_id = '" & ff_SqlText(sLookUp) & "'"

        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sSQL)
        fp_bindGridCheckListsBottom()
        hdnNewTaskID.Value = hdnSelectedTaskId.Value
    End Sub

#End Region

#Region "Page Event: PreRender"

    ''' <summary>
    ''' Runs after the event handlers, so the client click handlers always follow the current
    ''' permission flags. Without create permission, both add links show a security message and
    ''' return false; otherwise fp_ValidateNewTask runs with '0' for a main task and '1' for a
    ''' subtask.
    ''' </summary>
    Private Sub Page_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender

        If Session("ProjectSec")(eProjectSec.AddTasks) = "0" Then 'tasks - create
            lnkMain.Attributes.Add("OnClick", "javascript: ShowSecurityMessage('Tasks - Create','Project');return false;")

            lnkSub.Attributes.Add("OnClick", "javascript: ShowSecurityMessage('Tasks - Create','Project');return false;")

        Else
            lnkMain.Attributes.Add("OnClick", "javascript: return fp_ValidateNewTask('0');")

            lnkSub.Attributes.Add("OnClick", "javascript: return fp_ValidateNewTask('1');")
        End If
        ' The task list link sends the outermost frame to the task list page for the project's pid
        ' in the session.
        taskLst.Attributes.Add("OnClick", "javascript:parent.parent.window.location = '../ListForms/TaskList.aspx?page=Project&pid=" & Session("pid").ToString & "'")

    End Sub

#End Region

#Region "Update Parent Task"
    ''' <summary>
    ''' Saves the start date, budget hours, status and expanded flag of each row, then calls itself
    ''' for each row's child grid. A blank date stays blank, while other dates are converted from
    ''' the user's format to a system date. Hours that are not numeric become 0. The child grid's id
    ''' is this grid's id with the last digit raised by one, or with "1" added when there is no
    ''' digit.
    ''' </summary>
    Private Sub fp_UpdateGridVals(pGrid As GridView)
        Dim sValue As String
        Dim oGrid As GridView
        Dim sSuffix As String
        Try
            Dim oTask As project_task

            For Each oRow As GridViewRow In pGrid.Rows
                oTask = New project_task
                '*** set project task start date:
                sValue = IIf(DirectCast(oRow.FindControl("txtStartDate"), TextBox).Text.Trim = String.Empty, _
                   DirectCast(oRow.FindControl("txtStartDate"), TextBox).Text, _
                   AOCulture.gf_ConvertToSystemDate(DirectCast(oRow.FindControl("txtStartDate"), TextBox).Text))
                ' A blank box or an unconvertible date leaves budget_start_date as Nothing.
                If IsDate(sValue) Then
                    oTask.budget_start_date = CDate(sValue)
                Else
                    oTask.budget_start_date = Nothing
                End If

                ' *** set project task budget hours:
                sValue = DirectCast(oRow.FindControl("txtBudHours"), TextBox).Text
                If IsNumeric(sValue) Then
                    oTask.budget_hours = CDbl(sValue)
                Else
                    oTask.budget_hours = 0
                End If
                '*** set project task status:
                sValue = CType(oRow.FindControl("hdnStatus"), HiddenField).Value
                ' An empty hidden status leaves status untouched and skips the event step.
                ' Otherwise "Completed" records the current user and sets today as the event's
                ' done date, while any other status clears both. The linked event is then marked,
                ' if an event id is found for the task.
                If sValue <> String.Empty Then
                    oTask.status = sValue
                    Dim evt As New clsEvents

                    If oTask.status = "Completed" Then
                        oTask.completed_by_id = System.Guid.Parse(Session("gs_user_id"))
                        evt.progress_done_date = Today.Date
                    Else
                        oTask.completed_by_id = Nothing
                        evt.progress_done_date = Nothing
                    End If

                    'update progress items
                    sValue = CType(oRow.FindControl("hdnTaskId"), HiddenField).Value
                    Dim sEventId As String = evt.GetEventIdFromTaskId(sValue)
                    If sEventId <> String.Empty Then
                        evt.MarkProgressDone(sEventId)
                    End If

                End If
                sValue = CType(oRow.FindControl("hdnExpanded"), HiddenField).Value
                If IsNumeric(sValue) Then
                    oTask.node_expanded = CShort(sValue)
                End If

                sValue = CType(oRow.FindControl("hdntaskid"), HiddenField).Value
                oTask.Update_project_task(Guid.Parse(sValue))

                'Recursively update the child grid
                ID = pGrid.ID
                ' For example, gridCheckListBottom has no trailing digit and becomes
                ' gridCheckListBottom1, and gridCheckListBottom1 becomes gridCheckListBottom2.
                If IsNumeric(ID.Substring(ID.Length - 1, 1)) Then
                    sSuffix = ID.Substring(ID.Length - 1, 1)
                    ID = ID.Replace(sSuffix, CDbl(sSuffix) + 1)
                Else
                    ID &= "1"
                End If

                oGrid = DirectCast(oRow.FindControl(ID), GridView)
                If Not oGrid Is Nothing AndAlso oGrid.Rows.Count > 0 Then
                    fp_UpdateGridVals(oGrid)
                End If

            Next

            ' These lines run at the end of every recursive call, so phase totals are recalculated
            ' once per nested grid level; the reload script is registered under the key "closeme",
            ' and a second registration with the same type and key is ignored.
            project_phase.gf_SetPhaseTaskBudHours(Guid.Parse(hdnPhaseId.Value))
            Call project_phase.fp_CalcProgress(hdnPhaseId.Value)

            Dim url As String = "../Project/ProjectCheckLists.aspx?PhaseId=" & HttpUtility.UrlEncode(Request.QueryString("pid") & "") &
                    "&Page=" & "Project"


            ClientScript.RegisterStartupScript(Me.Page.GetType(), "closeme", "<script>parent.window.document.location='" & url & "';</script>")


        Catch ex As Exception


        End Try
    End Sub

    ''' <summary>
    ''' Recalculates the budget hours and amounts of parent tasks for the phase whose id is passed
    ''' in (the query filters on phase_id). Each top-level task gets the sum of its direct children,
    ''' then fp_SetChildSum repeats this further down the tree in the same in-memory table. Finally
    ''' every row flagged as having children is written back; a phase with no top-level task exits
    ''' without writing anything.
    ''' </summary>
    Private Sub fp_UpdateParentTaskBudgetHoursAndAmounts(id As Guid, Optional ByVal isRoot As Boolean = False)

        Dim dtTask As New DataTable
        Dim row As DataRow
        Dim rowChildren() As DataRow
        Dim rw As DataRow
        Dim sSQL As String

        Try

            sSQL = "SELECT * from project_task where project_task.phase_id='" & id.ToString & "'"
            dtTask = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), sSQL)

            ' add up all children (recursive)
            rowChildren = dtTask.Select("parent_id IS NULL")
            If rowChildren.Length > 0 Then
                For Each row In rowChildren
                    ' Compute returns DBNull when no child has a value, and that null is stored
                    ' into the parent row; the IsNumeric checks below then leave the field unset
                    ' in the update.
                    dtTask.Select("project_task_id = '" & row.Item("project_task_id").ToString & "'")(0).Item("budget_hours") = dtTask.Compute("SUM(budget_hours)", _
                        "budget_hours IS NOT NULL " & _
                        "AND parent_id = '" & row.Item("project_task_id").ToString & "'")

                    dtTask.Select("project_task_id = '" & row.Item("project_task_id").ToString & "'")(0).Item("budget_amount") = dtTask.Compute("SUM(budget_amount)", _
                        "budget_amount IS NOT NULL " & _
                        "AND parent_id = '" & row.Item("project_task_id").ToString & "'")

                    ' rowChildren is reassigned to this task's children inside the loop; For Each
                    ' keeps walking the array it started with.
                    rowChildren = dtTask.Select("parent_id = '" & row.Item("project_task_id").ToString & "'")
                    If rowChildren.Length > 0 Then
                        For Each rw In rowChildren
                            fp_SetChildSum(rw.Item("project_task_id").ToString, dtTask)
                        Next
                    End If
                Next
            Else
                Exit Sub
                'End of nothing-to-be-done part

            End If

            'update parent now
            Dim oProjTask As project_task

            For Each oRow As DataRow In dtTask.Rows
                ' Rows whose node_has_children is 0 or empty are leaf tasks and are not written;
                ' only parent rows have their totals saved.
                If oRow.Item("node_has_children").ToString = "0" Or oRow.Item("node_has_children").ToString = "" Then
                Else
                    oProjTask = New project_task

                    If IsNumeric(oRow.Item("budget_hours").ToString) Then
                        oProjTask.budget_hours = oRow.Item("budget_hours")
                    End If
                    If IsNumeric(oRow.Item("budget_amount").ToString) Then
                        oProjTask.budget_amount = oRow.Item("budget_amount")
                    End If
                    If CBool(oRow.Item("node_expanded")) Then
                        oProjTask.node_expanded = oRow.Item("node_expanded")
                    End If
                    If CBool(oRow.Item("node_has_children")) Then
                        oProjTask.node_has_children = oRow.Item("node_has_children")
                    End If
                    If Not IsDBNull(oRow.Item("budget_start_date")) Then oProjTask.budget_start_date = oRow.Item("budget_start_date")
                    oProjTask.Update_project_task(oRow.Item("project_task_id"))

                End If
            Next
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Does the same summing as the top-level step, one level down. Each child of pPTId gets the
    ''' sum of its own children's budget hours and amounts, and then the method runs again for that
    ''' child's children. The shared table is modified in place, and a task without children ends
    ''' the recursion.
    ''' </summary>
    Private Function fp_SetChildSum(pPTId As String, ByRef _dtTask As DataTable)
        Try
            Dim rowChildren = _dtTask.Select("parent_id = '" & pPTId & "'")
            If rowChildren.Length > 0 Then
                For Each row In rowChildren
                    _dtTask.Select("project_task_id = '" & row.Item("project_task_id").ToString & "'")(0).Item("budget_hours") = _dtTask.Compute("SUM(budget_hours)", _
                         "budget_hours IS NOT NULL " & _
                         "AND parent_id = '" & row.Item("project_task_id").ToString & "'")

                    _dtTask.Select("project_task_id = '" & row.Item("project_task_id").ToString & "'")(0).Item("budget_amount") = _dtTask.Compute("SUM(budget_amount)", _
                        "budget_amount IS NOT NULL " & _
                        "AND parent_id = '" & row.Item("project_task_id").ToString & "'")

                    rowChildren = _dtTask.Select("parent_id = '" & row.Item("project_task_id").ToString & "'")
                    If rowChildren.Length > 0 Then
                        For Each rw In rowChildren
                            fp_SetChildSum(rw.Item("project_task_id").ToString, _dtTask)
                        Next
                    End If
                Next
            Else

                Exit Function
            End If

        Catch ex As Exception

        End Try

    End Function

#End Region

#Region "SQL Values"

    ''' <summary>
    ''' Nothing becomes an empty string through the concatenation. For example, it's becomes it''s,
    ''' which SQL reads back as a single quote.
    ''' </summary>
    Private Function ff_SqlText(ByVal pValue As Object) As String
        ' *** double the quotes so that a value stays inside its SQL string
        Return CStr(pValue & "").Replace("'", "''")
    End Function

    ''' <summary>
    ''' Val reads only the leading numeric part, with "." as the decimal point: "12abc" gives 12,
    ''' "abc" gives 0, and "3.5" gives "3.5" under the invariant culture.
    ''' </summary>
    Private Function ff_SqlNumber(ByVal pValue As String) As String
        ' *** only a number goes into the SQL statement
        Return Val(pValue & "").ToString(System.Globalization.CultureInfo.InvariantCulture)
    End Function

#End Region
End Class
