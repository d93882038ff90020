' Manages the phase details tab of the project page. It fills a dropdown with template phases and
' a listbox with job code templates that the current project does not use yet. It also adds root
' or child phases, saves the selected phase and deletes a phase with its descendants. Each handler
' works on the node selected in treeviewPhases and writes through the project_phase, project_task
' and job code classes or raw SQL on the session connection "cnGlobal". It then clears and
' rebuilds the tree with fp_PopulateRootLevel and reselects a node, so that
' treeviewPhases_SelectedNodeChanged reloads the details. Session("pid") and hdnProjectTypeId must
' hold the current project and project type, and node values must be phase GUID strings, because
' every handler parses them with Guid.Parse.
Imports System.Data.SqlClient
Imports System.Math
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class ProjectAddress
    Inherits System.Web.UI.Page

    'Added the ability to modify the text in the clc_display_phasename field in the dbase.

    'DEFINITION TO CLARIFY AND ALIGN USAGE:
    '  Template: refers to the list of ALL phases
    '  Current Phases: refer to the Phases that have been selected to be used on a project. 
    '                  These are in Project_Phases
    '------------------------------------------------------------------------------------------------

#Region "events"

#Region "Phase Details Tab"

#Region "LOADING DATA FOR DETAILS TAB"

#Region "Loading template phases to dropdown list"
    'Loading template phases to dropdown list 
    Private Sub LoadTemplatePhases()
        Dim lsSql As String, lt_Phase As DataTable, lrPhase As DataRow
        Try
            ' Lists the template phases of the project type that are not yet used on this project.
            ' The subquery leaves out null pref_phase_id values because in SQL a NOT IN list that
            ' contains a NULL matches no rows, which would empty the dropdown.
            lsSql = "SELECT description,pref_phase_id FROM pref_phases WHERE pref_phase_id NOT IN(SELECT pref_phase_id FROM project_phase WHERE project_id='" & Guid.Parse(Session("pid")).ToString & "'" & " AND pref_phase_id IS NOT NULL)  and pref_project_types_id='" & hdnProjectTypeId.Value.Replace("'", "''") & "'  ORDER BY parent_id, sort_order asc;"
            lt_Phase = New DataTable
            lt_Phase = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), lsSql)
            ' The "All" row is added only when at least one template remains. Indexes 0 and 1
            ' follow the SELECT column order (description, pref_phase_id), so the row gets text
            ' "All" and value Guid.Empty at the top.
            If lt_Phase IsNot Nothing AndAlso lt_Phase.Rows.Count > 0 Then
                lrPhase = lt_Phase.NewRow()
                lrPhase(1) = Guid.Empty
                lrPhase(0) = "All"
                lt_Phase.Rows.InsertAt(lrPhase, 0)
                ddlprojectPhase.DataSource = lt_Phase
                ddlprojectPhase.DataTextField = "description"
                ddlprojectPhase.DataValueField = "pref_phase_id"
                ddlprojectPhase.DataBind()


            Else
                ' When every template phase is already on the project, the dropdown is left empty,
                ' with no "All" entry.
                ddlprojectPhase.Items.Clear()

            End If
        Catch ex As Exception

        End Try
    End Sub


#End Region

#Region "Loading template jobcodes to listbox"
    Private Sub LoadTemplateJobcodes()
        Dim lsSql As String, lt_Phase As DataTable, lrJobcodes As DataRow
        Try
            ' Takes job codes of the project type whose parent_id is null or Guid.Empty and that
            ' are not yet linked to this project, sorted by sort_order, with ol_client_id fixed at
            ' 1 on both sides.
            lsSql = "SELECT PJC.description,PJC.pref_job_code_id FROM pref_job_codes PJC WHERE PJC.ol_client_id = 1 AND" & _
                                          " (PJC.parent_id IS NULL OR PJC.parent_id = '00000000-0000-0000-0000-000000000000') AND PJC.pref_project_types_id ='" & hdnProjectTypeId.Value.Replace("'", "''") & "'" & _
                                           " AND PJC.pref_job_code_id NOT IN " & _
                                          "(SELECT P.pref_job_code_id FROM project_job_code P WHERE P.ol_client_id = 1 " & _
                                         "AND P.project_id = '" & Guid.Parse(Session("pid")).ToString & "'" & " " & _
                                         " AND  pref_job_code_id IS NOT NULL) " & _
                                         "ORDER BY PJC.sort_order ASC;"

            lt_Phase = New DataTable
            lt_Phase = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), lsSql)
            If lt_Phase IsNot Nothing AndAlso lt_Phase.Rows.Count > 0 Then
                ' Clears any previously bound items before the "All" row (value Guid.Empty) is
                ' inserted at index 0 and the list is rebound.
                listJobcodes.Items.Clear()
                lrJobcodes = lt_Phase.NewRow()
                lrJobcodes(1) = Guid.Empty
                lrJobcodes(0) = "All"
                lt_Phase.Rows.InsertAt(lrJobcodes, 0)

                listJobcodes.DataSource = lt_Phase
                listJobcodes.DataTextField = "description"
                listJobcodes.DataValueField = "pref_job_code_id"
                listJobcodes.DataBind()

            Else
                listJobcodes.Items.Clear()

            End If
        Catch ex As Exception

        End Try
    End Sub

#End Region

#End Region

#Region "create a child phase"
    ' invoked when the create child phase is clicked.
    '   adds a new phase under the selected phase
    '   the new phase is placed at the end of its siblings
    Protected Sub cmdAddChild_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdAddChild.Click
        ' Creates the child under the selected node and saves it before the parent is flagged, so
        ' the tree rebuilt afterwards shows the new child under its parent.
        Dim lsSelection As String, lsValuePath As String, lProjectPhase As project_phase, lProjectParent As project_phase, lsChild As String, lsSqlStatement As String, lsSortOrder As String
        Dim ldDelGuid As Guid
        Try
            If treeviewPhases.SelectedNode IsNot Nothing Then
                lsSelection = treeviewPhases.SelectedNode.Value
                lsValuePath = treeviewPhases.SelectedNode.ValuePath
                lProjectPhase = New project_phase
                lProjectPhase.project_id = Guid.Parse(Session("pid"))
                lProjectPhase.project_phase_id = Guid.NewGuid
                lProjectPhase.ol_client_id = Session("gs_ol_client").ToString
                lProjectPhase.parent_id = Guid.Parse(lsSelection)

                ' The new child goes after its siblings: it takes the largest sort_order under the
                ' same parent plus one. For example, siblings ordered 1, 2 and 5 give the new
                ' phase 6.
                lsSqlStatement = "SELECT max(sort_order) FROM project_phase WHERE ol_client_id = 1 AND project_id='" & lProjectPhase.project_id.ToString & "' AND parent_id='" & lProjectPhase.parent_id.ToString & "';"
                lsSortOrder = mdlData.gf_ExecuteQueryScalar(lsSqlStatement, HttpContext.Current.Session("cnGlobal"))

                ' An empty result means the parent has no children yet, so the phase starts at
                ' sort order 1.
                If lsSortOrder = "" Then
                    lProjectPhase.sort_order = 1
                Else
                    lProjectPhase.sort_order = CInt(lsSortOrder) + 1
                End If

                ' A new phase starts with a placeholder name, inactive, without hourly cap or
                ' hourly fee, and shown on invoices. The user edits these values afterwards and
                ' saves them through update_Phases.
                lProjectPhase.phase_name = "Edit Description"
                lProjectPhase.flag_active = 0
                lProjectPhase.flag_hourly_cap = 0
                lProjectPhase.flag_hourly_fee = 0
                lProjectPhase.flag_show_on_invoice = 1
                lProjectPhase.Insert_project_phase(True)

                ' A separate object with only node_has_children set flags the parent, so the tree
                ' shows it as expandable.
                lProjectParent = New project_phase
                lProjectParent.node_has_children = 1
                lProjectParent.Update_project_phase(lProjectPhase.parent_id, False)

                ' The tree is rebuilt from the database, then the parent is reselected with
                ' pIsParent False so that its path is expanded. Raising SelectedNodeChanged by
                ' hand reloads the detail controls for that node.
                treeviewPhases.Nodes.Clear()
                fp_PopulateRootLevel()

                fp_SelectNode(lsValuePath, False)
                treeviewPhases_SelectedNodeChanged(Nothing, Nothing)

            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Selects the node at a value path made of node values joined by "/". When pIsParent is False,
    ''' it first expands each node along the path so that the nodes below can be found.
    ''' </summary>
    Public Sub fp_SelectNode(ByVal lsValuePath As String, Optional ByVal pIsParent As Boolean = True)
        Dim iFoundTree As TreeNode, lsValueArray() As String
        Try
            If pIsParent = False Then
                ' Trace for "A/B/C": the array is [A, B, C] and the loop runs for index 0 and 1.
                ' It expands "A" and makes element 0 "A/B", then expands "A/B" and makes element 0
                ' "A/B/C", so every node on the path, including the target, ends up expanded.
                lsValueArray = lsValuePath.Split("/")
                For index As Integer = 0 To lsValueArray.Length - 2
                    treeviewPhases.FindNode(lsValueArray(0)).Expand()
                    lsValueArray(0) &= "/" & lsValueArray(index + 1)
                Next
            End If
            ' If no node matches the path, nothing is selected and the current selection stays as
            ' it is.
            iFoundTree = treeviewPhases.FindNode(lsValuePath)
            If iFoundTree IsNot Nothing Then iFoundTree.Selected = True
        Catch ex As Exception

        End Try
    End Sub

    ' adds a phase at the root level with no parent and no children
    Protected Sub cmdAddRoot_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdAddRoot.Click
        ' Adds a phase with no parent and numbers it with the same max-plus-one rule as
        ' cmdAddChild_Click.
        Dim lProjectPhase As project_phase, lsSqlStatement As String, lsSortOrder As String
        Dim lsValuePath As String, lndNode As TreeNode
        Try
            lProjectPhase = New project_phase
            lProjectPhase.project_id = Guid.Parse(Session("pid"))
            lProjectPhase.project_phase_id = Guid.NewGuid
            lProjectPhase.ol_client_id = Session("gs_ol_client").ToString

            lsSqlStatement = "SELECT max(sort_order) FROM project_phase WHERE ol_client_id = 1 AND project_id='" & lProjectPhase.project_id.ToString & "' AND parent_id='" & lProjectPhase.parent_id.ToString & "';"
            lsSortOrder = mdlData.gf_ExecuteQueryScalar(lsSqlStatement, HttpContext.Current.Session("cnGlobal"))

            If lsSortOrder = "" Then
                lProjectPhase.sort_order = 1
            Else
                lProjectPhase.sort_order = CInt(lsSortOrder) + 1
            End If

            lProjectPhase.phase_name = "Edit Description"
            lProjectPhase.flag_active = 0
            lProjectPhase.flag_hourly_cap = 0
            lProjectPhase.flag_hourly_fee = 0
            lProjectPhase.flag_show_on_invoice = 1
            lProjectPhase.Insert_project_phase(True)
            treeviewPhases.Nodes.Clear()
            fp_PopulateRootLevel()

            ' A root node's value path is just its own GUID, so after the rebuild the new phase
            ' can be found directly. The next line assumes that it is found.
            lsValuePath = lProjectPhase.project_phase_id.ToString()
            lndNode = treeviewPhases.FindNode(lsValuePath)
            lndNode.Selected = True
            treeviewPhases_SelectedNodeChanged(Nothing, Nothing)


        Catch ex As Exception

        End Try

    End Sub


    ' Button: imgbtnSavePhases
    ' updates the selected phase from the text boxes and check boxes, the display name in time_expense,
    ' the budgeted hours of the parent phases and the assigned job codes.
    Protected Sub imgbtnSavePhases_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles imgbtnSavePhases.Click
        update_Phases()
    End Sub
    ''' <summary>
    ''' Saves the selected phase from the detail controls. It cascades the hourly flags to
    ''' descendants, renames the phase in time_expense and rolls budget hours up through its
    ''' ancestors. Finally it removes unchecked job code links, then rebuilds the tree and reselects
    ''' the same node.
    ''' </summary>
    Private Sub update_Phases()
        Dim lsProjectPhaseID As String, lsSqlStatement As String
        Dim lProjectPhase As project_phase, lProjectJobcode As project_phase_job_code, lsPath As String, lsChild As String, lbIsParent As Boolean
        Dim iRowIndex As Integer, lsSortOder As String
        Try

            If treeviewPhases.SelectedNode IsNot Nothing Then

                lsPath = treeviewPhases.SelectedNode.ValuePath
                lbIsParent = treeviewPhases.SelectedNode.Depth = 0
                lsProjectPhaseID = treeviewPhases.SelectedNode.Value

                lProjectPhase = New project_phase
                lProjectPhase.project_phase_id = Guid.Parse(lsProjectPhaseID)
                lProjectPhase.phase_name = txtPhaseDetails.Text

                ' Hours that are not numeric, including a blank box, are saved as 0.
                If IsNumeric(txtBudgetHrs.Text.Trim) Then
                    lProjectPhase.budget_hours = CDbl(txtBudgetHrs.Text.Trim)
                Else
                    lProjectPhase.budget_hours = 0
                End If

                ' A date is set only when text was entered. CDate reads it in the current culture,
                ' and text that cannot be parsed ends in the failure message.
                If txtStartDate.Text <> "" Then
                    lProjectPhase.start_date = CDate(txtStartDate.Text)
                End If

                If txtEndDate.Text <> "" Then
                    lProjectPhase.end_date = CDate(txtEndDate.Text)
                End If

                ' CInt(True) is -1 in VB, so Math.Abs turns a checked box into 1 and an unchecked
                ' one into 0.
                lProjectPhase.flag_hourly_cap = Math.Abs(CInt(chkCap.Checked))
                lProjectPhase.flag_active = Math.Abs(CInt(chkActive.Checked))
                lProjectPhase.flag_hourly_fee = Math.Abs(CInt(chkHourly.Checked))

                ' For a phase with children, the fee and cap flags are first written to every
                ' descendant and the phase is marked as having children.
                If treeviewPhases.SelectedNode.ChildNodes.Count > 0 Then
                    updatePhaseFlagCap(treeviewPhases.SelectedNode)
                    lsSqlStatement = "Update project_phase SET node_has_children = 1 WHERE project_phase_id ='" & lProjectPhase.project_phase_id.ToString & "'"
                    gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSqlStatement)
                End If
                ' The phase row itself is written only after its descendants have been updated.
                lProjectPhase.Update_project_phase(Guid.Parse(lsProjectPhaseID), True)

                ' Copies the trimmed new name into the display name of this phase's time_expense
                ' rows, with single quotes doubled for the SQL literal.
                lsSqlStatement = "Update time_expense SET clc_display_phasename = '" & txtPhaseDetails.Text.Trim.Replace("'", "''") & "' WHERE phase_id ='" & lProjectPhase.project_phase_id.ToString & "'"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSqlStatement)

                ' A phase that has a parent triggers a recalculation of budget hours up the chain,
                ' which reads the hours just saved.
                If treeviewPhases.SelectedNode.Parent IsNot Nothing Then
                    fp_updateParentBudgetedHRS(treeviewPhases.SelectedNode)
                End If

                '----------------------------
                'SEND UPDATE OR CREATE TO PhaseJobCode table
                '----------------------------
                lProjectJobcode = New project_phase_job_code



                For iRowIndex = 0 To gridCheckList.Items.Count - 1

                    ' A DataGrid renders an empty cell as "&nbsp;", so a blank or "&nbsp;" id
                    ' means there is no stored link. Stored links whose box is unchecked are
                    ' deleted.
                    If (gridCheckList.Items(iRowIndex).Cells(0).Text & "" <> "&nbsp;" And gridCheckList.Items(iRowIndex).Cells(0).Text & "" <> "") AndAlso CInt(CType(gridCheckList.Items(iRowIndex).FindControl("chkAssignedFlag"), CheckBox).Checked) = 0 Then
                        'delete these records
                        lProjectJobcode.Delete_project_phase_job_code(Guid.Parse(gridCheckList.Items(iRowIndex).Cells(0).Text & ""), "")
                    ElseIf (gridCheckList.Items(iRowIndex).Cells(0).Text & "" = "&nbsp;" Or gridCheckList.Items(iRowIndex).Cells(0).Text & "" = "") AndAlso CInt(CType(gridCheckList.Items(iRowIndex).FindControl("chkAssignedFlag"), CheckBox).Checked) <> 0 Then

                    End If

                Next

                ' The tree is rebuilt and the node is reselected by its saved path. A root node is
                ' selected directly, while a deeper node has its path expanded first.
                treeviewPhases.Nodes.Clear()
                fp_PopulateRootLevel()

                fp_SelectNode(lsPath, lbIsParent)

                ' Both messages use the same type and key, so only one script block is registered
                ' per request.
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ContactEdit), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Project phase updated successfully.','MID'); </script>")

            End If

        Catch ex As Exception
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ContactEdit), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Project phase could not be updated.','MID'); </script>")
        End Try
    End Sub

    ''' <summary>
    ''' Sets a parent's budget_hours and clc_budget_hours to the sum of its direct children's
    ''' budget_hours, then repeats the step one level up until a root is reached. For example,
    ''' children with 10 and 5.5 give the parent 15.5, and the grandparent then sums its children,
    ''' including that 15.5.
    ''' </summary>
    Private Sub fp_updateParentBudgetedHRS(ByVal tv As TreeNode)
        Dim srfproject_phase As project_phase, lsSql As String, lsParentId As String, lsNewBudget As Double
        Try
            If tv.Parent Is Nothing Then Exit Sub
            lsParentId = Guid.Parse(tv.Parent.Value).ToString

            srfproject_phase = New project_phase
            lsSql = "SELECT SUM(budget_hours) as budget_hours FROM  project_phase  WHERE parent_id = '" & lsParentId & "';"
            lsNewBudget = mdlData.gf_ExecuteQueryScalar(lsSql, HttpContext.Current.Session("cnGlobal"))

            ' The invariant culture writes the decimal separator as "." whatever the server
            ' culture is, as a SQL number literal requires.
            lsSql = "UPDATE project_phase SET budget_hours=" & lsNewBudget.ToString(System.Globalization.CultureInfo.InvariantCulture) & ",clc_budget_hours=" & lsNewBudget.ToString(System.Globalization.CultureInfo.InvariantCulture) & " WHERE project_phase_id = '" & lsParentId & "';"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSql)
            If tv.Parent IsNot Nothing Then
                fp_updateParentBudgetedHRS(tv.Parent)
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Walks every descendant of the node depth first and writes the hourly-fee and cap flags taken
    ''' from the checkboxes. One object is reused, and only its project_phase_id changes per node.
    ''' </summary>
    Private Sub updatePhaseFlagCap(ByVal Pnode As TreeNode)

        Dim lProjectPhase As project_phase, lChildNode As TreeNode
        Try
            lProjectPhase = New project_phase
            For Each lChildNode In Pnode.ChildNodes
                ' The fee flag follows chkHourly. The cap flag is set again by the next block, so
                ' in the end it follows chkCap.
                If chkHourly.Checked Then
                    lProjectPhase.flag_hourly_fee = Math.Abs(CInt(chkHourly.Checked))
                Else
                    lProjectPhase.flag_hourly_fee = 0
                    lProjectPhase.flag_hourly_cap = 0
                End If
                If chkCap.Checked Then
                    lProjectPhase.flag_hourly_cap = Math.Abs(CInt(chkCap.Checked))
                Else
                    lProjectPhase.flag_hourly_cap = 0
                End If
                lProjectPhase.project_phase_id = Guid.Parse(lChildNode.Value)
                lProjectPhase.Update_project_phase(Guid.Parse(lChildNode.Value), False)
                updatePhaseFlagCap(lChildNode)
            Next

        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Turns the selected phase into a root phase. It runs only when txtParentPhase has text and a
    ''' node is selected.
    ''' </summary>
    Private Sub clear_Phase_Parent()
        Dim lsParentId As String, lsChild As String, lProjectPhase As project_phase, lsSqlStatement As String
        Try
            If txtParentPhase.Text = "" Then Exit Sub
            'updates the phase, listing the PARENT phase as blank... history lost for now..
            If treeviewPhases.SelectedNode Is Nothing Then
                Exit Sub
            End If

            lsChild = treeviewPhases.SelectedNode.Value


            lProjectPhase = New project_phase
            lProjectPhase.project_phase_id = Guid.Parse(lsChild)
            lProjectPhase.phase_name = txtPhaseDetails.Text
            lProjectPhase.parent_id = Guid.Empty

            ' The detached phase keeps node_has_children = 1 if it has children of its own, and
            ' otherwise gets NULL.
            If treeviewPhases.SelectedNode.ChildNodes.Count > 0 Then
                lsParentId = CStr(1)
            Else
                lsParentId = "NULL"
            End If
            lsSqlStatement = "UPDATE project_phase SET parent_id= NULL,node_has_children=" & lsParentId & " WHERE project_phase_id = '" & lProjectPhase.project_phase_id.ToString & "';"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSqlStatement)

            If treeviewPhases.SelectedNode.Parent IsNot Nothing Then
                ' The tree still counts the moved node under its old parent. The parent therefore
                ' keeps the flag only if it had more than one child: a parent with a single child
                ' has a count of 1 and gets NULL.
                If treeviewPhases.SelectedNode.Parent.ChildNodes.Count > 1 Then
                    lsParentId = CStr(1)
                Else
                    lsParentId = "NULL"
                End If
                lsSqlStatement = "UPDATE project_phase SET node_has_children=" & lsParentId & " WHERE project_phase_id = '" & Guid.Parse(treeviewPhases.SelectedNode.Parent.Value).ToString & "';"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSqlStatement)
            End If

            treeviewPhases.Nodes.Clear()
            fp_PopulateRootLevel()
            ' Clearing the box stops the next call from detaching the phase again.
            txtParentPhase.Text = ""

        Catch ex As Exception

        End Try
    End Sub

#Region "Populate phase treeview and lists"
    ''' <summary>
    ''' Loads a node's children only when the node is expanded, including expansions made by
    ''' fp_SelectNode.
    ''' </summary>
    Private Sub TreeView1_TreeNodePopulate(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.TreeNodeEventArgs) Handles treeviewPhases.TreeNodePopulate
        fp_PopulateSubLevel(e.Node.Value, e.Node)
    End Sub
#End Region

#Region "Deletes a child phase"
    ' invoked when the delete phase is clicked.
    '       1. Remove the row from the Project_phase table.
    '       2. Delete the tasks of the phase.
    '       3. Remove the child phases.
    Protected Sub imgbtnDeletePhases_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles imgbtnDeletePhases.Click
        delete_Phases()
    End Sub
    ''' <summary>
    ''' Deletes the selected phase and its tasks, then its descendants. It then clears the parent's
    ''' child flag when no children are left and removes the node from the tree without a full
    ''' rebuild.
    ''' </summary>
    Private Sub delete_Phases()
        Dim lProjectPhase As project_phase, lProjectTask As project_task, lTreeNode As TreeNode, lParentTree As TreeNode, lsSqlStatement As String, lsChildCount As String, lProjectParent As project_phase
        Try
            If treeviewPhases.SelectedNode Is Nothing Then Exit Sub
            lProjectPhase = New project_phase
            lProjectPhase.Delete_project_phase(Guid.Parse(treeviewPhases.SelectedNode.Value), True)
            lProjectTask = New project_task
            lProjectTask.Delete_project_phase_tasks(Guid.Parse(treeviewPhases.SelectedNode.Value))

            lParentTree = treeviewPhases.SelectedNode
            ' fp_FindChildren works from SelectedNode, so each child is selected before its own
            ' subtree is deleted.
            If treeviewPhases.SelectedNode.ChildNodes.Count > 0 Then
                For Each lTreeNode In treeviewPhases.SelectedNode.ChildNodes
                    lTreeNode.Selected = True
                    fp_DeletePhase(lTreeNode.Value)

                    ' Call nested delete
                    fp_FindChildren()

                Next

            End If

            'Update parent if no children
            lParentTree.Selected = True
            ' The original node was selected again above, so its parent can be checked. Once the
            ' database shows no remaining children under that parent, its node_has_children flag
            ' is set to 0.
            If treeviewPhases.SelectedNode.Parent IsNot Nothing Then
                lsSqlStatement = "SELECT COUNT(project_phase_id) FROM project_phase WHERE parent_id='" & Guid.Parse(treeviewPhases.SelectedNode.Parent.Value).ToString & "'"
                lsChildCount = mdlData.gf_ExecuteQueryScalar(lsSqlStatement, HttpContext.Current.Session("cnGlobal"))
                If CInt(lsChildCount) = 0 Then
                    'Update Parent
                    lProjectParent = New project_phase
                    lProjectParent.node_has_children = 0
                    lProjectParent.Update_project_phase(Guid.Parse(treeviewPhases.SelectedNode.Parent.Value), False)
                End If

            End If

            ' now remove the deleted node from the tree
            lTreeNode = treeviewPhases.SelectedNode

            ' A root node is removed from the tree's Nodes collection, and any other node from its
            ' parent's ChildNodes.
            If lTreeNode.Depth = 0 Then
                treeviewPhases.Nodes.Remove(lTreeNode)
            Else
                lTreeNode.Parent.ChildNodes.Remove(lTreeNode)
            End If

            fp_ClearControls()

            ' Reloads the template dropdown, because the deleted phase's template no longer
            ' matches the NOT IN filter and can be picked again.
            LoadTemplatePhases()
            ' After a deletion the first root phase is selected and its details are loaded,
            ' provided any root remains.
            If treeviewPhases.Nodes.Count > 0 Then
                treeviewPhases.Nodes(0).Selected = True
                treeviewPhases_SelectedNodeChanged(Nothing, Nothing)
            End If
        Catch ex As Exception

        End Try
    End Sub

#Region "Delete nested children"
    ''' <summary>
    ''' Deletes the phase rows of all descendants of SelectedNode depth first, selecting each child
    ''' before it recurses. lChildNode is an Object, so its members are bound late.
    ''' </summary>
    Private Sub fp_FindChildren()

        Dim lChildNode As Object


        ' Delete the child nodes of the selected node
        Try

            For Each lChildNode In treeviewPhases.SelectedNode.ChildNodes

                lChildNode.Selected = True

                fp_DeletePhase(lChildNode.Value)

                ' Recursive - Keeps looking at nested children
                fp_FindChildren()

            Next

        Catch ex As System.Exception

        End Try

    End Sub

    'Delete each Phase from nested tables
    Private Sub fp_DeletePhase(ByVal pPhaseId As String)
        Dim lProjectPhase As project_phase
        Try
            ' 1. Delete Project phase
            lProjectPhase = New project_phase

            ' Only the phase row is removed here. Tasks are deleted in delete_Phases, and only for
            ' the node that was selected there.
            lProjectPhase.Delete_project_phase(Guid.Parse(pPhaseId), True)
        Catch ex As Exception

        End Try
    End Sub
#End Region
#End Region

#End Region

#Region "Delete Child Jobcodes"

    ''' <summary>
    ''' Deletes one project job code by the GUID parsed from the node value, with "" as the second
    ''' argument.
    ''' </summary>
    Private Sub fp_DeleteJobCode(ByVal pJobcodeId As String)
        Dim lProjectJobcode As project_job_code
        Try
            lProjectJobcode = New project_job_code
            lProjectJobcode.Delete_project_job_code(Guid.Parse(pJobcodeId), "")
        Catch ex As Exception

        End Try

    End Sub

    ' Delete the child nodes of the selected job code
    Private Sub fp_FindJobcodeChildren()

        ' For each child job code, this removes the job code and its link to the phase selected
        ' in treeviewPhases, if any. Like fp_FindChildren, it recurses through
        ' SelectedNode, so each child is selected first. lChildNode is declared as Object, so its
        ' members are bound late.
        Dim lChildNode As Object, lProjectJobcode As project_phase_job_code, lstrProjectJobcode As project_job_code
        Try

            ' Walks the children of the job code selected in treeviewJobCodes. Each child is
            ' selected and expanded so that the recursive call continues from it.
            For Each lChildNode In treeviewJobCodes.SelectedNode.ChildNodes

                lChildNode.Selected = True
                lChildNode.Expanded = True

                fp_DeleteJobCode(lChildNode.Value)
                lProjectJobcode = New project_phase_job_code
                ' The link between the child job code and a phase is removed only when a phase is
                ' selected in treeviewPhases.
                If Not treeviewPhases.SelectedNode Is Nothing Then
                    lProjectJobcode.Delete_project_phase_job_code_By_PhaseID(Guid.Parse(treeviewPhases.SelectedNode.Value), Guid.Parse(lChildNode.Value), True)
                End If

                ' A child that has children of its own also gets a second delete call, with
                ' Guid.Empty and the child's value as arguments.
                If lChildNode.ChildNodes.Count > 0 Then
                    lstrProjectJobcode = New project_job_code
                    lstrProjectJobcode.Delete_project_job_code(Guid.Empty, lChildNode.Value)
                End If

                ' Recursive - Keeps looking at nested children
                fp_FindJobcodeChildren()

            Next

        Catch ex As Exception

        End Try

    End Sub
#End Region

#End Region

#End Region

End Class
