' Manages a project's job codes as a tree and links them to the phase currently selected in the
' phase tree. Root job codes are loaded first, and deeper levels are fetched only when a node is
' expanded. Selecting a node fills the detail controls. Checking or unchecking a node inserts or
' deletes phase/job-code link rows, and the change is carried up to ancestors and down to
' descendants. Add, update and delete handlers write through the project_job_code classes, clear
' and rebuild the tree from the root, then reselect a node by its value path. All queries use the
' session's project id and connection.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Security.Cryptography

Partial Public Class ProjectAddress
    Inherits System.Web.UI.Page

#Region "Controls"

#End Region

#Region "Methods"
    ''' <summary>
    ''' Counts time/expense rows for the project that use the given id, matched as a phase when Type
    ''' is "Phase" and as a job code otherwise. It returns True only for a positive count. When the
    ''' count is zero it reaches End Function, so VB returns the default False, the same result as
    ''' any exception.
    ''' </summary>
    Private Function phase_JobcodeHasSlip(ByVal id As String, ByVal Type As String, ByVal pnode As TreeNode) As Boolean
        Try
            Dim lsResult, lsSQL As String
            If Type = "Phase" Then
                lsSQL = "SELECT COUNT(time_expense_id) FROM time_expense WHERE phase_id='" & Replace(id, "'", "''") & "' " & _
                "AND project_id='" & Replace(Session("pid"), "'", "''") & "'"
            Else
                lsSQL = "SELECT COUNT(time_expense_id) FROM time_expense WHERE job_code_id='" & Replace(id, "'", "''") & "' " & _
            "AND project_id='" & Replace(Session("pid"), "'", "''") & "'"
            End If
            lsResult = mdlData.gf_ExecuteQueryScalar(lsSQL, Session("cnGlobal"))

            ' An empty scalar result is treated as a count of zero so that CInt does not fail.
            If lsResult = "" Then
                lsResult = "0"
            End If

            If CInt(lsResult) > 0 Then
                Return True
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Sums invoice line amounts for this phase within the current project. Only a positive total
    ''' returns True. The query variable is reused to hold the scalar result.
    ''' </summary>
    Private Function phase_HasInvoice(ByVal id As String) As Boolean
        Try
            Dim lsResult As String
            lsResult = "SELECT SUM(amount)as amount FROM invoice_lineitems WHERE project_phase_id='" & Replace(id, "'", "''") & "'  " & _
        "AND project_id='" & Replace(Session("pid"), "'", "''") & "' GROUP BY project_phase_id"
            lsResult = mdlData.gf_ExecuteQueryScalar(lsResult, Session("cnGlobal"))
            ' With GROUP BY, a phase that has no invoice lines yields no row, so the scalar comes
            ' back empty and is mapped to zero.
            If lsResult = "" Then
                lsResult = "0"
            End If
            If CInt(lsResult) > 0 Then
                Return True
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Resets the phase edit controls to blank and unchecked.
    ''' </summary>
    Public Sub fp_ClearControls()
        txtPhaseDetails.Text = ""
        txtBudgetHrs.Text = ""
        chkActive.Checked = False
        chkCap.Checked = False
        chkHourly.Checked = False
        txtParentPhase.Text = ""
    End Sub
    ''' <summary>
    ''' Loads only the top-level job codes of the session project, ordered by sort_order. The
    ''' childnodecount subquery tells PopulateJobCodeNodes which nodes can be expanded. Errors are
    ''' swallowed, which leaves the tree empty.
    ''' </summary>
    Private Sub PopulateJobCodeRootLevel()
        Try
            Dim lsPid As String = Session("pid")
            Dim SQLQuery As String = "SELECT project_job_code_id,Job_code_name,(SELECT COUNT(*) FROM project_job_code WHERE parent_id=PJC.project_job_code_id) childnodecount " & _
                                        "FROM project_job_code PJC WHERE parent_ID IS NULL And PJC.project_id='" & Replace(lsPid, "'", "''") & "' " & _
                                         "order by sort_order asc"
            Dim loDT As DataTable = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), SQLQuery)
            PopulateJobCodeNodes(loDT, treeviewJobCodes.Nodes)
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Turns each row into a TreeNode under the given collection, for both root and child levels.
    ''' Checkbox state comes from the phase link table for the selected phase.
    ''' </summary>
    Private Sub PopulateJobCodeNodes(ByVal dt As DataTable, ByVal nodes As TreeNodeCollection)
        Try
            Dim row As DataRow
            Dim node As TreeNode
            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                ' Each call overwrites hdn_jobcode with the id of the first row loaded, so the
                ' last level populated wins.
                hdn_jobcode.Value = dt.Rows(0)("project_job_code_id").ToString
            End If
            ' If dt is Nothing, this loop throws and the Catch leaves the collection unchanged.
            For Each row In dt.Rows
                node = New TreeNode
                node.Text = row("job_code_name").ToString()
                node.Value = row("project_job_code_id").ToString
                node.SelectAction = TreeNodeSelectAction.SelectExpand
                ' The check state needs the node's value, so Value is set before this call.
                node.Checked = fp_GetCheckState(node.Value)
                nodes.Add(node)
                ' Nodes with children are marked for on-demand population, so their children are
                ' loaded by treeviewJobCodes_TreeNodePopulate only when the node is expanded.
                node.PopulateOnDemand = (CInt(row("childnodecount")) > 0)
            Next
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Returns True when exactly one link row ties the job code to the selected phase, and False
    ''' when no phase is selected or the count is any other number. On an exception it returns
    ''' Nothing, which callers convert to False.
    ''' </summary>
    Private Function fp_GetCheckState(ByVal pValue As String) As Object
        Try
            If treeviewPhases.SelectedNode Is Nothing Then
                Return False
            End If
            Dim ssql As String = "SELECT COUNT(project_phase_job_code_id) FROM project_phase_job_code WHERE project_job_code_id='" & Replace(pValue, "'", "''") & "' AND project_phase_id='" & Replace(treeviewPhases.SelectedNode.Value, "'", "''") & "'"
            Dim result As String = mdlData.gf_ExecuteQueryScalar(ssql, Session("cnGlobal"))
            If CInt(result) = 1 Then
                Return True
            End If
            Return False
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Loads the direct children of one job code, ordered by sort_order, into that node's
    ''' ChildNodes. It uses the same childnodecount subquery so that grandchildren stay lazy.
    ''' </summary>
    Private Sub PopulateJobCodeSubLevel(ByVal pParent_id As String, ByVal pParentNode As TreeNode)
        Try
            Dim sSQL As String
            sSQL = "SELECT project_job_code_id,job_code_name," & _
                    "(SELECT COUNT(*) FROM project_job_code WHERE parent_id=PJC.project_job_code_id) childnodecount" & _
                    " FROM project_job_code PJC where parent_id='" & Replace(pParent_id, "'", "''") & "' order by sort_order asc;"
            Dim loDT As DataTable = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), sSQL)
            PopulateJobCodeNodes(loDT, pParentNode.ChildNodes)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Loads the selected job code's row into the detail controls and records its id in both hidden
    ''' fields. Other handlers call it directly with a Nothing sender to refresh the view after a
    ''' change.
    ''' </summary>
    Protected Sub treeviewJobCodes_SelectedNodeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles treeviewJobCodes.SelectedNodeChanged
        Try
            Dim loRow As DataRow
            Dim lsJobCodeId As String = treeviewJobCodes.SelectedNode.Value
            hdnSelectedJobNodeSortOrder.Value = lsJobCodeId
            hdn_jobcode.Value = lsJobCodeId
            Dim SQLQuery As String = "SELECT * FROM project_job_code WHERE project_job_code_id = '" & Replace(lsJobCodeId, "'", "''") & "';"
            Dim loDT As DataTable = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), SQLQuery)
            If loDT.Rows.Count > 0 Then
                loRow = loDT.Rows(0)
                txtJobCodeDetails.Text = loRow("job_code_name") & ""
                ' An empty bill_rate, which is what a DBNull gives via ToString, is shown as 0.
                If loRow("bill_rate").ToString() <> String.Empty Then
                    txtBillRate.Text = loRow("bill_rate")
                Else
                    txtBillRate.Text = 0
                End If
                ' Both flags count as set only when they are neither "0" nor empty, so a NULL
                ' column reads as unset. A set flag_cap selects radBasic, and anything else
                ' selects radAdditional.
                If loDT.Rows(0)("flag_active").ToString() <> "0" And loDT.Rows(0)("flag_active").ToString() <> "" Then
                    chkJovcodeActive.Checked = True
                Else
                    chkJovcodeActive.Checked = False
                End If
                If loDT.Rows(0)("flag_cap").ToString() <> "0" And loDT.Rows(0)("flag_cap").ToString() <> "" Then
                    radBasic.Checked = True
                    radAdditional.Checked = False
                Else
                    radBasic.Checked = False
                    radAdditional.Checked = True
                End If
            End If
            ' Child job codes cannot change their cap type here, so both radio buttons are
            ' disabled. The parent id is read from the loaded row, which throws if no row was
            ' found, and the Catch ends the refresh early.
            If Not treeviewJobCodes.SelectedNode.Parent Is Nothing Then
                radBasic.Enabled = False
                radAdditional.Enabled = False
                txtJobcodeParent.Text = treeviewJobCodes.SelectedNode.Parent.Text
                hdnParentJojcodeId.Value = loDT.Rows(0)("parent_id").ToString()
            Else
                txtJobcodeParent.Text = ""
                ' For root nodes the radio buttons are re-enabled only when entry 18 of the
                ' session's ProjectSec value is "1". Otherwise they keep whatever Enabled state
                ' they had before.
                If Session("ProjectSec")(18) = "1" Then
                    radBasic.Enabled = True
                    radAdditional.Enabled = True
                End If
            End If
            loDT.Dispose()
            loRow = Nothing
            fp_fillCheckList()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the link table for the selected phase in step with a checkbox change on the job code
    ''' tree.
    ''' </summary>
    Private Sub treeviewJobCodes_TreeNodeCheckChanged(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.TreeNodeEventArgs) Handles treeviewJobCodes.TreeNodeCheckChanged
        Try
            ' The handler exits when the posted event came from the phase tree, so checkbox state
            ' restored during a phase change writes no links.
            If Request.Form(postEventSourceID).Trim() = "treeviewPhases" Then
                Exit Sub
            End If
            ' When entry 20 of ProjectSec is "0", the checkbox is flipped back and a client
            ' message is shown, so no database change is made.
            If Session("ProjectSec")(20) = "0" Then
                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "cls", "javascript: ShowSecurityMessage('Edit Phase','Projects')", True)
                e.Node.Checked = Not e.Node.Checked
                Exit Sub
            End If
            e.Node.Selected = True
            If treeviewPhases.SelectedNode Is Nothing Then
                Exit Sub
            End If
            ' Ancestors are handled first, then the subtree is expanded before the downward walk.
            ' CheckUncheckNodes only visits nodes present in ChildNodes.
            AssignParents(e.Node.Checked, e.Node.Value, e.Node)
            e.Node.ExpandAll()
            CheckUncheckNodes(e.Node.Checked, e.Node.Value, e.Node)
            Dim phaseId As String = treeviewPhases.SelectedNode.Value
            Dim newPhase As New project_phase_job_code
            ' For the clicked node itself, a check inserts a new link row with a fresh Guid and an
            ' uncheck deletes the link for this phase and job code.
            If e.Node.Checked Then
                newPhase.ol_client_id = CShort(Session("gs_ol_client").ToString())
                newPhase.project_phase_job_code_id = Guid.NewGuid
                newPhase.project_phase_id = Guid.Parse(phaseId)
                newPhase.project_job_code_id = Guid.Parse(e.Node.Value)
                newPhase.Insert_project_phase_job_code()
            Else
                newPhase.Delete_project_phase_job_code_By_PhaseID(Guid.Parse(phaseId), Guid.Parse(e.Node.Value), True)
            End If
            treeviewJobCodes_SelectedNodeChanged(sender, Nothing)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Walks from the node's parent up to the root, one recursive call per level, and stops when a
    ''' node has no parent. On a check, each ancestor is checked and a link row is inserted only if
    ''' fp_GetCheckState reports none yet. On an uncheck, ancestors are left as they are, though the
    ''' recursion still climbs.
    ''' </summary>
    Private Sub AssignParents(ByVal pChecked As Boolean, ByVal pValue As String, ByVal pnode As TreeNode)
        Try
            If pnode.Parent Is Nothing Then
                Exit Sub
            Else
                pnode = pnode.Parent
                pValue = pnode.Value
                Dim phaseId As String = treeviewPhases.SelectedNode.Value
                Dim newPhase As New project_phase_job_code
                If pChecked Then
                    pnode.Checked = True
                    If Not CBool(fp_GetCheckState(pValue)) Then
                    newPhase.ol_client_id = CShort(Session("gs_ol_client").ToString())
                    newPhase.project_phase_job_code_id = Guid.NewGuid
                    newPhase.project_phase_id = Guid.Parse(phaseId)
                    newPhase.project_job_code_id = Guid.Parse(pValue)
                    newPhase.Insert_project_phase_job_code()
                    End If
                Else
                End If
                AssignParents(pChecked, pValue, pnode)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Recursively applies the checked state to every descendant currently in ChildNodes, depth
    ''' first. For each one it inserts a new link row without looking for an existing one, or
    ''' deletes the link for this phase. One project_phase_job_code instance is reused for every
    ''' insert.
    ''' </summary>
    Private Sub CheckUncheckNodes(ByVal pChecked As Boolean, ByVal pValue As String, ByVal pnode As TreeNode)
        Try

            Dim childCount As String = pnode.ChildNodes.Count
            Dim phaseId As String = treeviewPhases.SelectedNode.Value
            Dim newPhase As New project_phase_job_code
            For Each lChildNode As TreeNode In pnode.ChildNodes
                ' pnode is reassigned to the child so that the recursive call descends into that
                ' child's own children.
                pnode = lChildNode
                pValue = lChildNode.Value
                lChildNode.Checked = pChecked
                ' Add Phase Id to Proejct Phase Job Code Table()
                If pChecked Then
                    newPhase.ol_client_id = CShort(Session("gs_ol_client").ToString())
                    newPhase.project_phase_job_code_id = Guid.NewGuid
                    newPhase.project_phase_id = Guid.Parse(phaseId)
                    newPhase.project_job_code_id = Guid.Parse(pValue)
                    newPhase.Insert_project_phase_job_code()
                Else
                    newPhase.Delete_project_phase_job_code_By_PhaseID(Guid.Parse(phaseId), Guid.Parse(pValue), True)
                End If
                childCount = pnode.Text
                CheckUncheckNodes(pChecked, pValue, pnode)
            Next
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Inserts or deletes the link between the given job code and the selected phase for a single
    ''' node, with no walk to parents or children.
    ''' </summary>
    Private Sub fp_AssignJobCodes(ByVal pChecked As Boolean, ByVal pValue As String, ByVal pnode As TreeNode)
        Try

            Dim phaseId As String = treeviewPhases.SelectedNode.Value
            Dim newPhase As New project_phase_job_code
            If Not pChecked Then
                newPhase.Delete_project_phase_job_code_By_PhaseID(Guid.Parse(phaseId), Guid.Parse(pValue), True)
            Else
                newPhase.ol_client_id = CShort(Session("gs_ol_client").ToString())
                newPhase.project_phase_job_code_id = Guid.NewGuid
                newPhase.project_phase_id = Guid.Parse(phaseId)
                newPhase.project_job_code_id = Guid.Parse(pValue)
                newPhase.Insert_project_phase_job_code()
            End If

        Catch ex As Exception
        End Try
    End Sub
#End Region


    ''' <summary>
    ''' Fires when a PopulateOnDemand node is first expanded and fills its children from the
    ''' database.
    ''' </summary>
    Private Sub treeviewJobCodes_TreeNodePopulate(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.TreeNodeEventArgs) Handles treeviewJobCodes.TreeNodePopulate
        PopulateJobCodeSubLevel(e.Node.Value, e.Node)
    End Sub
    Protected Sub cmdAddRootJobcode_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdAddRootJobcode.Click
    End Sub

    ''' <summary>
    ''' Adds a child job code under the selected node with a placeholder name and inactive status.
    ''' It takes its cap flag from the parent and its sort order from the parent's existing
    ''' children. The tree is then rebuilt and the new node is selected.
    ''' </summary>
    Protected Sub cmdAddChildJobcode_Click()
        Try
            If Not treeviewJobCodes.SelectedNode Is Nothing Then
                Dim parent_node_id As String = treeviewJobCodes.SelectedNode.Value
                Dim strTreeViewPath As String = treeviewJobCodes.SelectedNode.ValuePath
                Dim newJobCode As New project_job_code
                newJobCode.project_job_code_id = Guid.NewGuid
                newJobCode.project_id = Guid.Parse(Session("pid"))
                newJobCode.ol_client_id = CShort(Session("gs_ol_client").ToString())
                newJobCode.job_code_name = "Edit Description"
                newJobCode.flag_active = 0
                ' Guid.Parse runs before the empty check below, so an empty value throws here and
                ' the Catch ends the add.
                newJobCode.parent_id = Guid.Parse(parent_node_id)
                If parent_node_id <> "" Then
                    Dim lsParentJobcode = treeviewJobCodes.SelectedNode.Value
                    ' The new child inherits the parent's flag_cap, so a child under a basic
                    ' parent is also basic.
                    Dim SqlQuery As String = "SELECT flag_cap FROM project_job_code where project_job_code_id='" & Replace(lsParentJobcode, "'", "''") & "';"
                    Dim result As String = mdlData.gf_ExecuteQueryScalar(SqlQuery, Session("cnGlobal"))
                    newJobCode.flag_cap = CInt(result)
                Else
                    newJobCode.flag_cap = 1
                End If

                ' sort_order is one more than the largest among the new node's siblings. With
                ' siblings at 1, 2 and 3, the new node gets 4. With no siblings, MAX returns NULL,
                ' the scalar is empty, and the order is 1.
                Dim lsMaxSortOrder As String = "SELECT max(sort_order) FROM project_job_code WHERE ol_client_id = 1 AND project_id='" & newJobCode.project_id.ToString & "' AND parent_id='" & newJobCode.parent_id.ToString & "';"
                Dim lsMaxSortResults As String = mdlData.gf_ExecuteQueryScalar(lsMaxSortOrder, Session("cnGlobal"))
                If lsMaxSortResults = "" Then
                    newJobCode.sort_order = 1
                Else
                    newJobCode.sort_order = CInt(lsMaxSortResults) + 1
                End If

                newJobCode.Insert_project_job_code()
                Dim project_job_code As New project_job_code
                ' After the insert, the parent row is marked as having children.
                project_job_code.node_has_children = 1 ' Node child is always 1
                project_job_code.project_job_code_id = Guid.Parse(parent_node_id)
                project_job_code.Update_project_job_code(Guid.Parse(parent_node_id))
                ' The tree is rebuilt from the root, and the new node's value path is formed by
                ' appending its id to the parent's path. With a parent path "A/B", the target is
                ' "A/B/newId".
                treeviewJobCodes.Nodes.Clear()
                PopulateJobCodeRootLevel()
                strTreeViewPath += "/" & newJobCode.project_job_code_id.ToString
                fp_SelectJobCodeNode(strTreeViewPath, False)
                treeviewJobCodes_SelectedNodeChanged(Nothing, Nothing)
            End If
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Selects the node at a value path. For a non-root path, each ancestor is expanded in turn
    ''' first, so that lazily loaded levels are present when FindNode looks up the full path.
    ''' </summary>
    Public Sub fp_SelectJobCodeNode(ByVal lsValuePath As String, Optional ByVal pIsParent As Boolean = True)
        Try
            Dim strChunks As String()
            Dim treeNode As TreeNode
            Dim x As Integer

            'Check if we have to get a child node
            If Not pIsParent Then
                ' For a path "A/B/C", the chunks are [A, B, C]. The loop expands "A", grows the
                ' first chunk to "A/B", expands that, and ends with the first chunk at "A/B/C".
                strChunks = lsValuePath.Split("/")
                'Loop through the chunks and populate treenode
                For x = 0 To strChunks.Length - 2
                    treeviewJobCodes.FindNode(strChunks(0)).Expand()
                    strChunks(0) += "/" & strChunks(x + 1)
                Next
            End If
            treeNode = treeviewJobCodes.FindNode(lsValuePath)
            If Not treeNode Is Nothing Then
                treeNode.Selected = True
            End If
        Catch ex As Exception
        End Try
    End Sub

#Region "job code"

    Protected Sub btnDeleteJobcodes_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnDeleteJobcodes.Click
        delete_JobCodes()
    End Sub

    ''' <summary>
    ''' Deletes the selected job code and its link for the selected phase, then does the same for
    ''' each direct child currently loaded in the tree. If the parent has no children left, its
    ''' node_has_children is cleared. The tree is then rebuilt and the first root node selected.
    ''' </summary>
    Private Sub delete_JobCodes()

        Try
            If treeviewJobCodes.SelectedNode Is Nothing Then
                Exit Sub
            End If
            Dim project_job_code As New project_job_code
            project_job_code.Delete_project_job_code(Guid.Parse(treeviewJobCodes.SelectedNode.Value), "")
            Dim project_phase_job_code As New project_phase_job_code
            If Not treeviewPhases.SelectedNode Is Nothing Then
            project_phase_job_code.Delete_project_phase_job_code_By_PhaseID(Guid.Parse(treeviewPhases.SelectedNode.Value), Guid.Parse(treeviewJobCodes.SelectedNode.Value), True)
            End If
            Dim selectedNode As TreeNode = treeviewJobCodes.SelectedNode
            For Each childNode As TreeNode In treeviewJobCodes.SelectedNode.ChildNodes
                ' Each child is selected before fp_DeleteJobCode and fp_FindJobcodeChildren run,
                ' and the original node is reselected afterwards because later steps read
                ' SelectedNode.
                childNode.Selected = True
                childNode.Expanded = True
                fp_DeleteJobCode(childNode.Value)
                If Not treeviewPhases.SelectedNode Is Nothing Then
                project_phase_job_code.Delete_project_phase_job_code_By_PhaseID(Guid.Parse(treeviewPhases.SelectedNode.Value), Guid.Parse(childNode.Value), True)
                End If
                fp_FindJobcodeChildren()
            Next
            selectedNode.Selected = True
            If Not treeviewJobCodes.SelectedNode.Parent Is Nothing Then
                Dim lsSql As String = "SELECT COUNT(project_job_code_id) FROM project_job_code WHERE parent_id='" & Replace(treeviewJobCodes.SelectedNode.Parent.Value, "'", "''") & "'"
                Dim lsPhases = mdlData.gf_ExecuteQueryScalar(lsSql, Session("cnGlobal"))
                ' The count runs after the deletes, so a result of zero means the deleted node was
                ' the parent's last child.
                If CInt(lsPhases) = 0 Then
                    Dim parentJobCode As New project_job_code
                    parentJobCode.node_has_children = 0
                    parentJobCode.Update_project_job_code(Guid.Parse(treeviewJobCodes.SelectedNode.Parent.Value))
                End If
            End If

            Dim SelectedNodeTemp As TreeNode
            SelectedNodeTemp = treeviewJobCodes.SelectedNode
            If SelectedNodeTemp.Depth = 0 Then
                treeviewJobCodes.Nodes.Remove(SelectedNodeTemp)
            Else
                SelectedNodeTemp.Parent.ChildNodes.Remove(SelectedNodeTemp)
            End If
            ' fp_JobCodeClearControls clears every tree node, so the removal above is followed by
            ' a full reload from the root. Template job codes are then loaded as well.
            fp_JobCodeClearControls()
            PopulateJobCodeRootLevel()
            LoadTemplateJobcodes()
            If treeviewJobCodes.Nodes.Count > 0 Then
                treeviewJobCodes.Nodes(0).Selected = True
                treeviewJobCodes_SelectedNodeChanged(Nothing, Nothing)
                fp_fillCheckList()
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Resets the job code detail controls, with Basic as the default cap type, and empties the job
    ''' code tree. Callers must repopulate the tree afterwards.
    ''' </summary>
    Public Sub fp_JobCodeClearControls()
        txtJobCodeDetails.Text = ""
        txtBillRate.Text = ""
        chkJovcodeActive.Checked = False
        radAdditional.Checked = False
        radBasic.Checked = True
        treeviewJobCodes.Nodes.Clear()
    End Sub

#End Region

#Region " PHASE AND JOB CODE "

    Protected Sub imgbtnSaveJobcodes_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles imgbtnSaveJobcodes.Click
        update_JobCodes()
    End Sub

    ''' <summary>
    ''' Saves the detail controls into the selected job code, rebuilds the tree, reselects the node
    ''' by its saved value path and shows a confirmation message.
    ''' </summary>
    Private Sub update_JobCodes()
        Try
            Dim SQLSTR As String
            If treeviewJobCodes.SelectedNode Is Nothing Then
                Exit Sub
            End If
            Dim SelectedNodeValuePath As String = treeviewJobCodes.SelectedNode.ValuePath
            ' The path and depth are captured before the tree is cleared. Depth 0 tells
            ' fp_SelectJobCodeNode that no ancestors need expanding.
            Dim blnRootNode As Boolean = treeviewJobCodes.SelectedNode.Depth = 0
            Dim treeViewSelectedNodeValue = treeviewJobCodes.SelectedNode.Value
            Dim project_job_code As New project_job_code
            project_job_code.project_job_code_id = Guid.Parse(treeViewSelectedNodeValue)
            project_job_code.job_code_name = txtJobCodeDetails.Text
            project_job_code.bill_rate = Convert.ToDouble(AOCulture.gf_ConvertAOCurrencyFormatedValueToSystemDecimalValue(txtBillRate.Text.Trim()))
            ' Basic maps to flag_cap 1 and Additional to 0. A node with loaded children passes the
            ' value down through updateJobcodeFlagCap and is marked as having children.
            If radBasic.Checked Then project_job_code.flag_cap = 1
            If radAdditional.Checked Then project_job_code.flag_cap = 0
            If treeviewJobCodes.SelectedNode.ChildNodes.Count > 0 Then
                updateJobcodeFlagCap(treeviewJobCodes.SelectedNode, project_job_code.flag_cap)
                SQLSTR = "Update project_job_code SET node_has_children = 1 WHERE project_job_code_id ='" & project_job_code.project_job_code_id.ToString() & "'"
                gf_ExecuteQuery(Session("cnGlobal"), SQLSTR)
            End If
            ' In VB, CInt(True) is -1, so Math.Abs turns a checked box into 1. An unchecked box
            ' stays 0.
            project_job_code.flag_active = Math.Abs(CInt(chkJovcodeActive.Checked))
            project_job_code.Update_project_job_code(Guid.Parse(treeViewSelectedNodeValue))
            treeviewJobCodes.Nodes.Clear()
            PopulateJobCodeRootLevel()
            fp_SelectJobCodeNode(SelectedNodeValuePath, blnRootNode)
            ' Here the hidden field receives the full value path, whereas elsewhere it holds a
            ' single job code id.
            hdn_jobcode.Value = SelectedNodeValuePath
            fp_fillCheckList()
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ContactEdit), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Project job code updated successfully.','MID'); </script>")
        Catch ex As Exception
        End Try

    End Sub

#End Region


End Class
