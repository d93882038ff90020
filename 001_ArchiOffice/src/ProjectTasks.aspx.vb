Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Partial Public Class ProjectTasks
    Inherits System.Web.UI.Page


    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        '**TimeOut Login
        If (Session("ID") <> Session.SessionID) Then
            ' When the session's stored ID no longer matches the current session, the page writes
            ' the expiry message and ends the response, so none of the code below runs for an
            ' expired login.
            Me.MaintainScrollPositionOnPostBack = False
            Call gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        '******
        JS.RegisterHiddenField("hdnFlavor", gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        If Page.IsPostBack = False Then
            ' A query-string ID of 1 picks the billable project type and any other number picks
            ' the RFP type. The choice is kept in ViewState so every later postback, query and
            ' insert works against the same project type.
            If CDbl(Request.QueryString("ID")) = 1 Then
                Me.ViewState("ID") = Session("constant_projectTypeBillable")
            Else
                Me.ViewState("ID") = Session("constant_projectTypeRFP")
            End If

            ' Order matters: the task-type list reads the selected phase, the task tree reads the
            ' selected task type, and the user grid reads the selected task. On first load nothing
            ' is selected yet, so these calls leave those controls empty until the user picks a
            ' phase.
            fp_PopulateRootLevelPhase()
            fp_fillddTaskType()
            fp_PopulateRootLevelTask()
            bindGridUser()

            ' The task editor stays hidden until a task node is selected. The delete-task-type
            ' button is disabled on the client until a real task type is chosen in the dropdown
            ' handler.
            pnlTaskSub.Style.Add("display", "none")
            cmdDeleteTaskType.Attributes.Add("OnClick", " return false;")

            Dim sSQL As String = "SELECT flag_use_tasks_for_time FROM preferences WHERE ol_client_id = '" & Session("gs_ol_client") & "';"
            Dim flag_use_tasks_for_time As String = mdlData.gf_ExecuteQueryScalar(sSQL, CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
            ' No preferences row for the client gives an empty result, which is treated as "0".
            ' CBool("0") is False and CBool("1") is True.
            If flag_use_tasks_for_time = "" Then flag_use_tasks_for_time = "0"
            chkUse.Checked = CBool(flag_use_tasks_for_time)
        End If

        ' The page view is recorded only on the first load, not on postbacks.
        If Not IsPostBack Then AOCulture.gf_SaveUserPageView(Me, LorleNia.Security.SecModules.Preferances, "Tasks:ProjectTasks", "")
    End Sub

    Private Sub fp_PopulateRootLevelPhase()
        Dim lsSql As String
        ' Root phases are those with a NULL or all-zero parent_id in the current project type. The
        ' childnodecount subquery tells the node builder whether a phase can be expanded.
        lsSql = "SELECT pref_phase_id,description,(SELECT COUNT(*) FROM pref_phases WHERE parent_id=PP.pref_phase_id) childnodecount FROM pref_phases PP WHERE (parent_id IS NULL OR parent_id='00000000-0000-0000-0000-000000000000') AND pref_project_types_id ='" & Me.ViewState("ID").ToString & "' ORDER BY sort_order ASC"
        Dim dt As DataTable = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), lsSql)
        fp_PopulateNodesPhase(dt, tvPhase.Nodes)
    End Sub
    ''' <summary>
    ''' Builds one node per row, with the description as its text and the id as its value. Rows with
    ''' children are marked PopulateOnDemand, so their children are fetched through
    ''' tvPhase_TreeNodePopulate only when the node is expanded. For example, a count of 3 gives an
    ''' expandable node and a count of 0 gives a leaf.
    ''' </summary>
    Private Sub fp_PopulateNodesPhase(ByVal dt As DataTable, ByVal nodes As TreeNodeCollection)
        Dim dr As DataRow
        Dim tn As TreeNode
        For Each dr In dt.Rows
            tn = New TreeNode
            tn.Text = dr("description").ToString
            tn.Value = dr("pref_phase_id").ToString
            tn.SelectAction = TreeNodeSelectAction.SelectExpand
            nodes.Add(tn)
            tn.PopulateOnDemand = CInt(dr("childnodecount")) > 0
            'If there were children set - populate on demand
        Next
    End Sub

    ''' <summary>
    ''' Loads the direct children of one phase, with quotes in the id doubled. The nodes are added
    ''' under the expanded node, so deeper levels again load only on demand.
    ''' </summary>
    Private Sub fp_PopulateSubLevelPhase(ByVal pParent_id As String, ByVal pParentNode As TreeNode)
        Dim lsSql As String
        lsSql = "SELECT pref_phase_id,description,(SELECT COUNT(*) FROM pref_phases WHERE parent_id=PP.pref_phase_id) childnodecount" & _
                " FROM pref_phases PP where parent_id='" & pParent_id.Replace("'", "''") & "'  ORDER BY sort_order ASC;"
        Dim dt As DataTable = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), lsSql)
        fp_PopulateNodesPhase(dt, pParentNode.ChildNodes)

    End Sub
    ''' <summary>
    ''' A new phase invalidates the task types and tasks. The editor is hidden and the dropdown is
    ''' refilled. Filling the dropdown can already select the first type and a task, but the tree is
    ''' then rebuilt again here, which clears that task selection.
    ''' </summary>
    Private Sub tvPhase_SelectedNodeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tvPhase.SelectedNodeChanged
        pnlTaskSub.Style.Add("display", "none")
        fp_fillddTaskType()
        fp_PopulateRootLevelTask()
    End Sub
    Private Sub tvPhase_TreeNodePopulate(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.TreeNodeEventArgs) Handles tvPhase.TreeNodePopulate
        fp_PopulateSubLevelPhase(e.Node.Value, e.Node)

    End Sub

    ''' <summary>
    ''' Shows the editor for the selected task. A leaf shows both sub panels, while a task with
    ''' loaded children hides pnlSubSub. Other handlers call this directly with Nothing arguments
    ''' after setting a node as Selected, so it must rely only on tvTask.SelectedNode.
    ''' </summary>
    Private Sub tvTask_SelectedNodeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tvTask.SelectedNodeChanged
        pnlTaskSub.Style.Add("display", "block")
        Dim dt As DataTable
        Dim dr As DataRow
        Dim sId As String
        If tvTask.SelectedNode.ChildNodes.Count = 0 Then
            pnlSub.Style.Add("display", "block")
            pnlSubSub.Style.Add("display", "block")
        Else
            pnlSub.Style.Add("display", "block")
            pnlSubSub.Style.Add("display", "none")
        End If
        sId = tvTask.SelectedNode.Value


        Dim sSQL As String = "SELECT * FROM pref_task WHERE pref_task_id = '" & sId.Replace("'", "''") & "';"

        dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), sSQL)
        If dt.Rows.Count > 0 Then
            dr = dt.Rows(0)
            ' Concatenating with "" turns a DBNull column into an empty string before it goes into
            ' the text box.
            txtTask.Text = dr("description") & ""
            txtTaskDetails.Text = dr("task_comment") & ""
            txtHours.Text = dr("budget_hours") & ""
        End If

        dt.Dispose()
        dr = Nothing
        ' The user grid is rebound so its assignment checkboxes match the newly selected task.
        bindGridUser()
    End Sub
    Private Sub tvTask_TreeNodePopulate(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.TreeNodeEventArgs) Handles tvTask.TreeNodePopulate
        fp_PopulateSubLevelTask(e.Node.Value, e.Node)
    End Sub

    ''' <summary>
    ''' The delete button only gets a confirm prompt for a real task type. No selection, the
    ''' empty-GUID placeholder or the "ADD TASK TYPE" sentinel all make the button do nothing on the
    ''' client.
    ''' </summary>
    Private Sub ddTaskType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddTaskType.SelectedIndexChanged
        If ddTaskType.SelectedValue Is Nothing Or ddTaskType.SelectedValue = Me.ViewState("ADD_TASK_TYPE").ToString Or ddTaskType.SelectedValue = Guid.Empty.ToString Then
            cmdDeleteTaskType.Attributes.Add("OnClick", " return false;")
        Else
            cmdDeleteTaskType.Attributes.Add("OnClick", " return confirm('Are you sure you want to delete this entire task type and all its children?');")
        End If
        ' The tree is rebuilt for the chosen type. The first root is expanded, selected and loaded
        ' into the editor; if the type has no tasks, the editor panels are hidden instead.
        fp_PopulateRootLevelTask()
        If tvTask.Nodes.Count > 0 Then
            tvTask.Nodes(0).ExpandAll()
            tvTask.Nodes(0).Selected = True
            tvTask_SelectedNodeChanged(Nothing, Nothing)

        Else
            pnlTaskSub.Style.Add("display", "none")
            pnlSubSub.Style.Add("display", "none")
        End If

    End Sub

    ''' <summary>
    ''' Runs on every request because the sentinel GUID is regenerated each time the dropdown is
    ''' filled. Choosing the sentinel on the client clears the description box, shows the
    ''' add-task-type panel and returns false, so no postback happens for that choice.
    ''' </summary>
    Private Sub ProjectTasks_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        If Not Me.ViewState("ADD_TASK_TYPE") Is Nothing Then
            ddTaskType.Attributes.Add("onchange", " javascript: if (this.value=='" & Me.ViewState("ADD_TASK_TYPE").ToString & "'){document.getElementById('txtTaskTypeDesc').value='' ;document.getElementById('pnlAddTaskType').style.display='block'; return false; }")
        End If

        ' The confirm text is picked at render time. A selected task with loaded child nodes gets
        ' the warning that its sub-codes go too.
        Dim message As String = "Are you sure you want to delete this Task?"
        If Not tvTask.SelectedNode Is Nothing Then
            If tvTask.SelectedNode.ChildNodes.Count > 0 Then
                message = "Are you sure you want to delete this Task and all the sub-codes?"
            End If
        End If
        cmdDeleteTask.Attributes.Add("OnClick", "return confirm('" & message & "');")
        lnkDeleteTask.Attributes.Add("OnClick", "return confirm('" & message & "');")
    End Sub


    ''' <summary>
    ''' Creates a task type under the selected phase and the current project type, with a fresh id.
    ''' A phase must be selected for Guid.Parse to succeed. Refilling the dropdown afterwards
    ''' regenerates the sentinel and auto-selects the first real type.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Dim new_pref_task_type As New pref_task_type
        new_pref_task_type.pref_task_type_id = Guid.NewGuid
        new_pref_task_type.pref_project_type_id = Me.ViewState("ID")
        new_pref_task_type.ol_client_id = Session("gs_ol_client")
        new_pref_task_type.pref_phase_id = Guid.Parse(tvPhase.SelectedNode.Value)
        new_pref_task_type.description = txtTaskTypeDesc.Text
        new_pref_task_type.Insert_pref_task_type()
        fp_fillddTaskType()

    End Sub
    Private Sub cmdAddRoot_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAddRoot.Click
        If (gs_ProdFlavorFullName.ToUpper = "BASIC") Then
            Alert.Show("This feature is not available in Basic edition.")
        Else
            'check if task type is not selected then return
            If ddTaskType.SelectedValue & "" = "" OrElse ddTaskType.SelectedValue = Me.ViewState("ADD_TASK_TYPE").ToString Or ddTaskType.SelectedValue = Guid.Empty.ToString Then Exit Sub

            Dim new_pref_task As New pref_task
            new_pref_task.pref_task_id = Guid.NewGuid
            new_pref_task.ol_client_id = Session("gs_ol_client")
            ' The new task is placed after its siblings, using one more than the value
            ' gf_GetSortOrder returns for this task type.
            new_pref_task.sort_order = gf_GetSortOrder("pref_task", " WHERE pref_task_type_id = '" & ddTaskType.SelectedValue.Replace("'", "''") & "'", "", "sort_order") + 1
            new_pref_task.description = "Edit Description"
            new_pref_task.pref_project_type_id = Me.ViewState("ID")
            new_pref_task.pref_task_type_id = Guid.Parse(ddTaskType.SelectedValue)
            new_pref_task.Insert_pref_task()

            ' The tree is rebuilt so the new row appears. A root node's value path equals its id,
            ' so FindNode locates it by id alone before it is selected and loaded into the editor.
            tvTask.Nodes.Clear()
            fp_PopulateRootLevelTask()

            Dim lsvalue As String = new_pref_task.pref_task_id.ToString
            Dim objRT As TreeNode = tvTask.FindNode(lsvalue)
            objRT.Selected = True
            tvTask_SelectedNodeChanged(Nothing, Nothing)
        End If
    End Sub
    Private Sub cmdAddChild_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAddChild.Click
        If (gs_ProdFlavorFullName.ToUpper = "BASIC") Then
            Alert.Show("This feature is not available in Basic edition.")
        Else
            If Not (tvTask.SelectedNode Is Nothing) Then
                Dim lsvalue As String = tvTask.SelectedNode.Value
                Dim lsValuePath As String = tvTask.SelectedNode.ValuePath
                Dim new_pref_task As New pref_task
                new_pref_task.pref_task_id = Guid.NewGuid
                new_pref_task.ol_client_id = Session("gs_ol_client")
                ' The child's sort order is one more than the value gf_GetSortOrder returns for
                ' the selected parent, so the new task lands after its siblings.
                new_pref_task.sort_order = gf_GetSortOrder("pref_task", " WHERE parent_id = '" & lsvalue.Replace("'", "''") & "'", "", "sort_order") + 1
                new_pref_task.description = "Edit Description"
                new_pref_task.parent_id = Guid.Parse(lsvalue)
                new_pref_task.pref_project_type_id = Me.ViewState("ID")
                new_pref_task.pref_task_type_id = Guid.Parse(ddTaskType.SelectedValue)
                new_pref_task.Insert_pref_task()

                tvTask.Nodes.Clear()
                fp_PopulateRootLevelTask()


                ' The new node's path is the parent's value path plus "/" plus the new id. Passing
                ' False makes fp_SelectNode expand each ancestor first, so the on-demand children
                ' exist before the lookup.
                fp_SelectNode(lsValuePath + "/" + new_pref_task.pref_task_id.ToString, False)
                tvTask_SelectedNodeChanged(Nothing, Nothing)
            End If
        End If
    End Sub

    Private Sub cmdDeleteTaskType_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdDeleteTaskType.Click
        If (gs_ProdFlavorFullName.ToUpper = "BASIC") Then
            Alert.Show("This feature is not available in Basic edition.")
        Else
            'This is because we don't know the child nodes of task type
            If ddTaskType.SelectedValue & "" = "" OrElse ddTaskType.SelectedValue = Me.ViewState("ADD_TASK_TYPE").ToString Or ddTaskType.SelectedValue = Guid.Empty.ToString Then Exit Sub

            Dim pref_task_type As New pref_task_type
            ' After deleting, the dropdown is refilled and the selection handler rebuilds the tree
            ' for whatever type is now selected. The editor is hidden because the old selection no
            ' longer exists.
            pref_task_type.Delete_pref_task_type(Guid.Parse(ddTaskType.SelectedValue))
            fp_fillddTaskType()


            ddTaskType_SelectedIndexChanged(Nothing, Nothing)
            pnlTaskSub.Style.Add("display", "none")
        End If

    End Sub

    Private Sub cmdDeleteTask_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdDeleteTask.Click
        If tvTask.SelectedNode Is Nothing Then Exit Sub
        Dim new_pref_task As New pref_task
        Dim tn As TreeNode
        ' For a root task, each child node currently in the tree is deleted by id before the root
        ' itself. For deeper tasks, this code deletes only the selected node.
        If tvTask.SelectedNode.Parent Is Nothing Then
            For Each tn In tvTask.SelectedNode.ChildNodes
                new_pref_task.Delete_pref_task(Guid.Parse(tn.Value))
            Next
        End If
        new_pref_task.Delete_pref_task(Guid.Parse(tvTask.SelectedNode.Value))
        tn = tvTask.SelectedNode
        ' The node is removed from the tree in place instead of rebuilding it. A root is removed
        ' from the tree's top-level collection and a deeper node from its parent's children. The
        ' editor boxes are then cleared.
        If tn.Depth = 0 Then
            tvTask.Nodes.Remove(tn)
        Else
            tn.Parent.ChildNodes.Remove(tn)
        End If
        fp_ClearControls()
    End Sub

    Private Sub lnkDeleteTask_Click(sender As Object, e As EventArgs) Handles lnkDeleteTask.Click
        cmdDeleteTask_Click(Nothing, Nothing)
    End Sub

    Private Sub cmdSaveAs_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSaveAs.Click
        Dim new_preferences As New preferences
        ' CInt(True) is -1 in VB, so Math.Abs maps a checked box to 1 and an unchecked one to 0.
        new_preferences.flag_use_tasks_for_time = Math.Abs(CInt(chkUse.Checked))
        Dim sSQL As String = "SELECT pref_id FROM preferences WHERE ol_client_id = '" & Session("gs_ol_client") & "';"
        Dim flagexists As String = mdlData.gf_ExecuteQueryScalar(sSQL, CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        ' An empty pref_id result means the client has no preferences row yet, so one is inserted
        ' with a new id; otherwise the existing row is updated. This flag is saved even when no
        ' task is selected, because the early exit comes after it.
        If flagexists = "" Then
            new_preferences.ol_client_id = Session("gs_ol_client")
            new_preferences.pref_id = Guid.NewGuid
            new_preferences.Insert_preferences()
        Else
            new_preferences.Update_preferences(Guid.Parse(flagexists))
        End If

        If tvTask.SelectedNode Is Nothing Then Exit Sub
        ' The path and root flag are captured before the tree is cleared, so the same task can be
        ' found and reselected after the rebuild.
        Dim lsValuePath As String = tvTask.SelectedNode.ValuePath
        Dim lbIsRoot As Boolean = (tvTask.SelectedNode.Depth = 0)
        Dim lsvalue As String = tvTask.SelectedNode.Value
        Dim new_pref_task As New pref_task
        ' A blank description is not written, and hours are written only when the trimmed text is
        ' numeric.
        If txtTask.Text.Trim <> "" Then new_pref_task.description = txtTask.Text
        new_pref_task.task_comment = txtTaskDetails.Text
        If IsNumeric(txtHours.Text.Trim) Then new_pref_task.budget_hours = txtHours.Text.Trim
        new_pref_task.Update_pref_task(Guid.Parse(lsvalue))
        ' Totals are recalculated for the selected task type only when a child task was edited.
        If tvTask.SelectedNode.Depth > 0 Then
            PreferenceBLL.fp_RecalcTasks(ddTaskType.SelectedValue)
        End If

        Dim lsID As String
        lsID = tvTask.SelectedNode.Value
        Dim new_pref_task_user As New pref_task_user
        ' Cell 0 holds the existing assignment id (empty or "&nbsp;" when none) and cell 1 the
        ' user id, both from bindGridUser. An unchecked row with an id deletes the assignment, and
        ' a checked row without one inserts it; other rows stay as they are.
        For i As Integer = 0 To gridUser.Items.Count - 1
            If (String.Concat(gridUser.Items(i).Cells(0).Text, "") <> "&nbsp;") And (String.Concat(gridUser.Items(i).Cells(0).Text, "") <> "") AndAlso CType(gridUser.Items(i).FindControl("chkassigned_flag"), CheckBox).Checked = 0 Then
                new_pref_task_user.Delete_pref_task_user(Guid.Parse(String.Concat(gridUser.Items(i).Cells(0).Text, "")))
            ElseIf ((String.Concat(gridUser.Items(i).Cells(0).Text, "") = "&nbsp;") Or (String.Concat(gridUser.Items(i).Cells(0).Text, "") = "")) AndAlso CType(gridUser.Items(i).FindControl("chkassigned_flag"), CheckBox).Checked Then
                new_pref_task_user.ol_client_id = Session("gs_ol_client")
                ' The same object is reused for every insert, so a fresh id is set each time.
                new_pref_task_user.pref_task_user_id = Guid.NewGuid
                new_pref_task_user.pref_task_id = Guid.Parse(lsID)
                new_pref_task_user.user_id = Guid.Parse(gridUser.Items(i).Cells(1).Text)
                new_pref_task_user.Insert_pref_task_user()
            End If
        Next i


        tvTask.Nodes.Clear()
        fp_PopulateRootLevelTask()

        ' A root path is found directly. For a deeper path, its ancestors are expanded first so
        ' the node can be found and reselected.
        fp_SelectNode(lsValuePath, lbIsRoot)
        tvTask_SelectedNodeChanged(Nothing, Nothing)
    End Sub

    Private Sub lnkSave_Click(sender As Object, e As EventArgs) Handles lnkSave.Click
        cmdSaveAs_Click(Nothing, Nothing)
        ' Runs the full save and then shows a success message through a startup script.
        ScriptManager.RegisterStartupScript(Page, GetType(ContactEdit), "Alert Message", "javascript: gf_DisplayUpdateAddMessage('Information saved successfully.','MID');", True)
    End Sub


    Protected Sub fp_fillddTaskType()

        ' The list is built only when a phase is selected; otherwise the dropdown keeps its
        ' previous items.
        If Not tvPhase.SelectedNode Is Nothing Then
            Dim loDataTable As DataTable
            Dim loDataRow As DataRow
            Dim lsSql As String


            lsSql = "Select [pref_task_type_id], [description]" & _
               " FROM [pref_task_type] WHERE pref_phase_id='" + tvPhase.SelectedNode.Value.Replace("'", "''") & "';"

            loDataTable = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), lsSql)

            ddTaskType.DataTextField = "description"
            ddTaskType.DataValueField = "pref_task_type_id"
            loDataRow = loDataTable.NewRow


            ' An empty-GUID placeholder row goes first, and an "ADD TASK TYPE" row with a new GUID
            ' goes last. That GUID is kept in ViewState so handlers and the client script can
            ' recognize the sentinel. For example, 3 real types give 5 rows with index 1 being the
            ' first real type.
            loDataRow(0) = Guid.Empty
            loDataRow(1) = ""
            loDataTable.Rows.InsertAt(loDataRow, 0)

            loDataRow = loDataTable.NewRow()

            Me.ViewState("ADD_TASK_TYPE") = Guid.NewGuid

            loDataRow(0) = Me.ViewState("ADD_TASK_TYPE")
            loDataRow(1) = "ADD TASK TYPE"
            loDataTable.Rows.InsertAt(loDataRow, loDataTable.Rows.Count)

            ddTaskType.DataSource = loDataTable
            ddTaskType.DataBind()
            ' More than 2 rows means at least one real type exists, so the first one is selected
            ' and its tasks are loaded. With none, the placeholder stays selected.
            If loDataTable.Rows.Count > 2 Then
                ddTaskType.SelectedIndex = 1
                ddTaskType_SelectedIndexChanged(Nothing, Nothing)
            End If

        End If

    End Sub
    Private Sub fp_PopulateRootLevelTask()

        tvTask.Nodes.Clear()
        ' With no selection or the placeholder, the tree stays empty. The sentinel id matches no
        ' task rows, so choosing it also yields an empty tree.
        If (ddTaskType.SelectedItem Is Nothing OrElse ddTaskType.SelectedItem.Value = Guid.Empty.ToString) Then
            Exit Sub
        End If
        Dim lsSql As String
        ' Root tasks have a NULL or all-zero parent_id in the selected type and follow sort_order.
        ' The childnodecount subquery drives on-demand expansion.
        lsSql = "SELECT pref_task_id,description,(SELECT COUNT(*) FROM pref_task WHERE parent_id=PT.pref_task_id) childnodecount" & _
                " FROM pref_task PT WHERE ((parent_id IS NULL or parent_id = '00000000-0000-0000-0000-000000000000') AND pref_task_type_id='" + ddTaskType.SelectedItem.Value.Replace("'", "''") + "') ORDER BY sort_order"
        Dim dt As DataTable = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), lsSql)
        fp_PopulateNodesTask(dt, tvTask.Nodes)
    End Sub
    ''' <summary>
    ''' Mirrors the phase node builder: text is the description, value is the task id, and nodes
    ''' with children load them on expand through tvTask_TreeNodePopulate.
    ''' </summary>
    Private Sub fp_PopulateNodesTask(ByVal dt As DataTable, ByVal nodes As TreeNodeCollection)
        Dim dr As DataRow
        Dim tn As TreeNode
        For Each dr In dt.Rows
            tn = New TreeNode
            tn.Text = dr("description").ToString
            tn.Value = dr("pref_task_id").ToString
            tn.SelectAction = TreeNodeSelectAction.SelectExpand
            nodes.Add(tn)
            tn.PopulateOnDemand = CInt(dr("childnodecount")) > 0
            'If there were children set - populate on demand
        Next
    End Sub
    Private Sub fp_PopulateSubLevelTask(ByVal pParent_id As String, ByVal pParentNode As TreeNode)
        Dim lsSql As String
        ' Children are also restricted to the task type selected in the dropdown, so the tree
        ' never mixes types.
        lsSql = "SELECT pref_task_id,description,(SELECT COUNT(*) FROM pref_task WHERE parent_id=PP.pref_task_id) childnodecount" & _
                " FROM pref_task PP where parent_id='" & pParent_id.Replace("'", "''") & "' AND pref_task_type_id='" & ddTaskType.SelectedItem.Value.Replace("'", "''") & "' ORDER BY sort_order"
        Dim dt As DataTable = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), lsSql)
        fp_PopulateNodesTask(dt, pParentNode.ChildNodes)

    End Sub

    Protected Sub bindGridUser()
        ' Bind the user list
        If tvTask.SelectedNode IsNot Nothing Then
            Dim var_str As String = ""
            ' Every non-deleted user of the client is listed. The left join limited to the
            ' selected task gives assigned_flag 1 and the assignment id when the user is assigned,
            ' and 0 with a NULL id otherwise. The save handler reads these columns back from the
            ' grid cells.
            var_str = "Select (CASE WHEN pref_task_user.[pref_task_user_id] IS NULL THEN 0 ELSE 1 END) AS assigned_flag, "

            var_str += " [user_table].[user_id], [clc_user_name], pref_task_user.pref_task_user_id"
            var_str += " FROM [user_table] "
            var_str += " LEFT JOIN (SELECT * FROM pref_task_user WHERE pref_task_user.pref_task_id='" & tvTask.SelectedNode.Value.Replace("'", "''") & "' ) AS pref_task_user "
            var_str += " ON [user_table].user_id=pref_task_user.user_id"
            var_str += " WHERE isnull(user_table.is_deleted,0) <> 1 AND user_table.ol_client_id = " & Session("gs_ol_client") & ";"
            gridUser.DataSource = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), var_str)
            gridUser.DataBind()
        End If

    End Sub


    ''' <summary>
    ''' Returns False for DBNull and for any value CBool cannot convert, otherwise the converted
    ''' value. For example, 1 gives True and "abc" gives False through the catch.
    ''' </summary>
    Public Function ff_IsNull(ByVal objParam As Object) As Boolean
        Try
            If IsDBNull(objParam) Then Return False
            Return CBool(objParam)
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Sub fp_SelectNode(ByVal lsValuePath As String, Optional ByVal pIsParent As Boolean = True)
        Dim objRT As TreeNode
        If Not pIsParent Then
            Dim lsSplit() As String
            Dim li_Count As Integer
            lsSplit = lsValuePath.Split("/"c)
            ' Each pass expands the accumulated prefix and then appends the next segment. For
            ' "A/B/C" it expands "A", then "A/B", so "A/B/C" is loaded when FindNode runs.
            ' Expanding a PopulateOnDemand node fills its children.
            For li_Count = 0 To lsSplit.Length - 2
                tvTask.FindNode(lsSplit(0)).Expand()
                lsSplit(0) = lsSplit(0) + "/" + lsSplit(li_Count + 1)
            Next
        End If
        objRT = tvTask.FindNode(lsValuePath)
        objRT.Selected = True
    End Sub

    ''' <summary>
    ''' Empties the editor boxes, including the new task type description, after the selected task
    ''' has been deleted.
    ''' </summary>
    Sub fp_ClearControls()
        txtTask.Text = ""
        txtTaskDetails.Text = ""
        txtTaskTypeDesc.Text = ""
        txtHours.Text = ""
    End Sub

    Private Sub cmdLoadDefaults_Click(sender As Object, e As EventArgs) Handles cmdLoadDefaults.Click
        Dim preferences_source As New preferences

        ' Tasks are removed before task types for the current project type. Defaults for both
        ' tables are then copied back in, filtered by the same project type.
        Dim lsSQL As String = "DELETE FROM pref_task WHERE pref_project_type_id='" & Me.ViewState("ID").ToString & "'"
        gf_ExecuteQuery(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), lsSQL)

        lsSQL = "DELETE FROM pref_task_type WHERE pref_project_type_id='" & Me.ViewState("ID").ToString & "'"
        gf_ExecuteQuery(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), lsSQL)

        preferences_source.gp_LoadSystemDefaults("pref_task_type", "WHERE pref_project_type_id={" & Me.ViewState("ID").ToString & "}")
        preferences_source.gp_LoadSystemDefaults("pref_task", "WHERE pref_project_type_id={" & Me.ViewState("ID").ToString & "}")

        ' The tree is rebuilt for the dropdown's current selection. The first root is selected and
        ' loaded if any task exists, otherwise the editor is hidden.
        tvTask.Nodes.Clear()
        fp_PopulateRootLevelTask()
        If tvTask.Nodes.Count > 0 Then
            tvTask.Nodes(0).Selected = True
            tvTask_SelectedNodeChanged(Nothing, Nothing)
        Else
            pnlTaskSub.Style.Add("display", "none")
        End If

    End Sub
End Class
