' Handles phase and job-code tree actions on a project page: adding a sub-phase under the selected
' phase, adding a root job code, detaching a job code from its parent, and filling the address
' from the billing client. linkAddChildPhase_Click runs checks against the project, time_expense
' and project_phase tables. It then either registers a client-side message (checkIfNodehasInvoice
' or checkAddSub) or calls fp_addSubPhase directly. fp_addSubPhase inserts a child phase, moves
' the parent's time/expense rows and job-code links (and optionally its tasks) onto it, flags the
' parent as having children, then rebuilds the tree and reselects the new node. Every query here
' runs on the connection held in Session("cnGlobal").
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BusinessObjects

Partial Public Class ProjectAddress
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Works out hdnTaskReq and then picks one of four outcomes: block because of an invoice, ask
    ''' about moving slips, ask about moving tasks and budget, or add the sub-phase at once.
    ''' </summary>
    Protected Sub linkAddChildPhase_Click(ByVal sender As Object, ByVal e As EventArgs) Handles linkAddChildPhase.Click
        Try
            Dim useTasksForTime As Boolean = False
            Dim tsStr As String
            Dim taskReq As String
            ' Reset first so a True left from an earlier postback does not carry over when neither
            ' check below sets it.
            hdnTaskReq.Value = CStr(False)

            'THIS IF BLOCK IS TO CHECK WHETHER flag_use_tasks_for_time IS ON.
            'IF IT IS ON CHECK WITH TIME SLIPS AND SET hdnTaskReq.Value = TRUE
            tsStr = "SELECT ISNULL(flag_use_tasks_for_time, 0) AS FTT FROM project WHERE project_id = '" & Session("pid").ToString & "'"
            ' ISNULL turns a missing flag into 0, so only a stored 1 marks the project as using
            ' tasks for time.
            If (mdlData.gf_ExecuteQueryScalar(tsStr, Session("cnGlobal")) = 1) Then  ' '1' MEANS TRUE  
                hdnTaskReq.Value = CStr(True)
            End If

            ' Throws when no node is selected or the value is not a GUID. The Catch then
            ' ends the handler with an error message.
            Dim selectedPhaseId As String = Guid.Parse(treeviewPhases.SelectedNode.Value).ToString

            ' Runs only when the project flag did not already set the field; either check alone is
            ' enough to make it True.
            If Not CBool(hdnTaskReq.Value) Then
                tsStr = "SELECT COUNT(*) FROM time_expense WHERE phase_id = '" & selectedPhaseId & "' AND task_id IS NOT NULL AND project_id = '" & Session("pid").ToString & "'"
                taskReq = mdlData.gf_ExecuteQueryScalar(tsStr, Session("cnGlobal"))
                ' taskReq is a String, so the empty check guards the numeric comparison, e.g. "3"
                ' gives True and "0" leaves the field False.
                If taskReq <> "" AndAlso taskReq > 0 Then
                    hdnTaskReq.Value = CStr(True)
                End If
            End If

            'check the node already has an invoice ....if thats the case the show msg cause then there would be a tree  
            If Me.phase_HasInvoice(treeviewPhases.SelectedNode.Value) Then
                ' Reached only for a phase with an invoice: if it has no children yet (NULL read
                ' as "0"), the user is told to delete the invoice and nothing is added; a phase
                ' that already has children goes on to the checks below.
                tsStr = "SELECT isnull(node_has_children,'0') FROM project_phase WHERE project_phase_id = '" & selectedPhaseId & "' AND project_id = '" & Session("pid").ToString & "'"
                taskReq = mdlData.gf_ExecuteQueryScalar(tsStr, Session("cnGlobal"))
                If taskReq = "0" Then
                    ScriptManager.RegisterStartupScript(Me, Me.GetType(), "", "javascript: checkIfNodehasInvoice('The selected phase has an invoice associated to it. \n In order to create its sub-phase, please delete its invoice first.');", True)
                    Exit Sub
                End If
            End If

            ' In this branch only a confirmation script is registered; no sub-phase is added here.
            If phase_JobcodeHasSlip(treeviewPhases.SelectedNode.Value, "Phase", treeviewPhases.SelectedNode) Then
                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "", "javascript: checkAddSub('This phase is already in use by slips for this Project. \n All the time/expense, tasks and budget associated with this phase will be moved to this sub phase. Do you want to proceed?');", True)
            Else

                ' The parent_id IS NULL filter limits this to root phases, so a nested phase
                ' returns no row, its value is not "1", and the confirmation is shown.
                tsStr = "SELECT ISNULL(node_has_children, 0) AS NHC FROM project_phase WHERE project_phase_id = '" & selectedPhaseId & "' AND project_id = '" & Session("pid").ToString & "' AND parent_id IS NULL"
                taskReq = mdlData.gf_ExecuteQueryScalar(tsStr, Session("cnGlobal"))

                'checks node_has_children field of the selected node; unless it is 1 the user is asked to confirm moving tasks and budget.
                If taskReq <> "1" Then
                    ScriptManager.RegisterStartupScript(Me, Me.GetType(), "", "javascript: checkAddSub('All the tasks and budget associated with this phase will be moved to this sub phase. Do you want to proceed?');", True)
                Else

                    ' Called with the defaults, so tasks and task types stay on the parent phase.
                    fp_addSubPhase()
                End If
            End If
        Catch ex As Exception
            ' Also covers a missing selection or a node value that is not a GUID, both of which
            ' throw in Guid.Parse above.
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "errAddChildPhase", "javascript: alert('The sub-phase could not be added. Please select a phase and try again.');", True)
        End Try
    End Sub

    ''' <summary>
    ''' bIncludeTasks decides whether project_task and project_task_type rows follow the
    ''' time/expense rows to the new child.
    ''' </summary>
    Private Sub fp_addSubPhase(Optional ByVal isOveridePhase As Boolean = False, Optional ByVal bIncludeTasks As Boolean = False)
        ' True when the parent already had children; the copy of the parent's settings onto the
        ' new child is then skipped.
        Dim DB_setParentFlag As Boolean
        Try
            ' With no selected node the method does nothing.
            If treeviewPhases.SelectedNode Is Nothing Then
            Else

                Dim maxSortOrder As String
                Dim sqlstr As String
                Dim projectPhaseID As String
                Dim treeNodeValuePath As String
                Dim newphase As New project_phase
                Dim updtphase As New project_phase

                projectPhaseID = Guid.Parse(treeviewPhases.SelectedNode.Value).ToString
                ' Kept before the tree is cleared so the new node can be found again after the
                ' rebuild.
                treeNodeValuePath = treeviewPhases.SelectedNode.ValuePath

                newphase.project_id = Guid.Parse(Session("pid"))
                newphase.project_phase_id = Guid.NewGuid
                newphase.ol_client_id = Session.Item("gs_ol_client").ToString
                ' Placeholder name; the same text is written into clc_display_phasename of the
                ' moved time_expense rows.
                newphase.phase_name = "Edit Description"
                newphase.flag_active = 0


                ' Reads the parent's hourly cap and fee flags so the new child starts with the
                ' same values.
                sqlstr = "SELECT isnull(flag_hourly_cap,0)as flag_hourly_cap,isnull(flag_hourly_fee,0)as flag_hourly_fee,node_has_children " &
                                    "FROM project_phase WHERE project_id='" & newphase.project_id.ToString & "' AND project_phase_id='" & projectPhaseID & "'"

                Dim _dt1 As New DataTable
                _dt1 = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), sqlstr)
                If Not _dt1 Is Nothing AndAlso _dt1.Rows.Count > 0 Then
                    newphase.flag_hourly_cap = _dt1.Rows.Item(0).Item("flag_hourly_cap").ToString
                    newphase.flag_hourly_fee = _dt1.Rows.Item(0).Item("flag_hourly_fee").ToString
                    If _dt1.Rows.Item(0).Item("node_has_children").ToString = "1" Then
                        DB_setParentFlag = True
                    End If
                End If

                'flag_show_on_invoice is always true by default
                newphase.flag_show_on_invoice = 1
                newphase.parent_id = Guid.Parse(projectPhaseID)

                ' Next sort order among the parent's children: with siblings at 1, 2 and 3 the max
                ' is "3" and the child gets 4; with no children the scalar is "" and it gets 1.
                sqlstr = "SELECT max(sort_order) FROM project_phase WHERE ol_client_id = 1 AND project_id='" & newphase.project_id.ToString & "' AND parent_id='" & newphase.parent_id.ToString & "';"
                maxSortOrder = mdlData.gf_ExecuteQueryScalar(sqlstr, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
                If maxSortOrder = "" Then
                    newphase.sort_order = 1
                Else
                    newphase.sort_order = CType(maxSortOrder, Integer) + 1
                End If
                ' The child row is inserted before any rows are pointed at its id.
                newphase.Insert_project_phase(True)

                ''Replace the existing phase id from the time_expense table with the clone phase_id
                gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), "UPDATE time_expense SET phase_id='" & newphase.project_phase_id.ToString & "', clc_display_phasename ='" & newphase.phase_name & "' WHERE phase_id='" & newphase.parent_id.ToString & "' AND project_id='" & newphase.project_id.ToString & "'")
                ' With the time_expense update above, every slip and job-code link of the parent
                ' now points to the new child instead.
                gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), "UPDATE project_phase_job_code SET project_phase_id='" & newphase.project_phase_id.ToString & "' WHERE project_phase_id='" & newphase.parent_id.ToString & "'")

                ' Moved tasks and task types have pref_task_id and pref_task_type_id cleared.
                If bIncludeTasks Then
                    gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), "UPDATE project_task SET phase_id='" & newphase.project_phase_id.ToString & "' ,pref_task_id=NULL WHERE phase_id='" & newphase.parent_id.ToString & "' AND project_id='" & newphase.project_id.ToString & "'")
                    gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), "UPDATE project_task_type SET project_phase_id='" & newphase.project_phase_id.ToString & "' ,pref_task_type_id=NULL WHERE project_phase_id='" & newphase.parent_id.ToString & "';")
                End If



                ' Only for a parent's first child: the parent's full row is read back and written
                ' over the new child, keeping the child's own id, project, name and parent, with
                ' node_has_children 0 and no dates. Later children keep only the values set above.
                If Not DB_setParentFlag Then 'Check if group phase parent is already up to date 
                    sqlstr = "SELECT * FROM project_phase WHERE project_phase_id='" & newphase.parent_id.ToString & "' AND project_id='" & newphase.project_id.ToString & "';"
                    Dim DB_getParentTaskinfo As New DataTable
                    DB_getParentTaskinfo = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), sqlstr)

                    If Not DB_getParentTaskinfo Is Nothing AndAlso DB_getParentTaskinfo.Rows.Count > 0 Then
                        Dim nParentTask As New project_phase
                        TypeHelper.gf_FillObjectProperties(nParentTask, DB_getParentTaskinfo.Rows.Item(0))
                        nParentTask.project_phase_id = newphase.project_phase_id
                        nParentTask.project_id = newphase.project_id
                        nParentTask.phase_name = newphase.phase_name
                        nParentTask.parent_id = Guid.Parse(projectPhaseID)
                        nParentTask.node_has_children = 0
                        nParentTask.start_date = Nothing
                        nParentTask.end_date = Nothing
                        ' The update is keyed on the child's id, so the parent row itself is not
                        ' changed here.
                        nParentTask.Update_project_phase(nParentTask.project_phase_id, False)
                    End If
                End If


                ' Marks the parent as having children; this is the value the first-child check
                ' above and the handler's node_has_children queries read.
                updtphase.node_has_children = 1
                updtphase.project_phase_id = Guid.Parse(projectPhaseID)
                updtphase.Update_project_phase(newphase.parent_id, False)

                ' The tree is rebuilt from the database and the new node's value path is formed as
                ' the parent's path plus "/" plus the new id. The selection handler is then called
                ' directly so the new phase's details are loaded.
                treeviewPhases.Nodes.Clear()
                fp_PopulateRootLevel()
                treeNodeValuePath &= "/" & newphase.project_phase_id.ToString
                fp_SelectNode(treeNodeValuePath, False)
                treeviewPhases_SelectedNodeChanged(Nothing, Nothing)

            End If
        Catch ex As Exception
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "errAddSubPhase", "javascript: alert('An error occurred while adding the sub-phase. Please check the phase and its sub-phases.');", True)
        End Try
    End Sub

    'Populates the address from the billing client
    Protected Sub btnUseBillingClient_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnUseBillingClient.Click
        fp_Billing_Client_Address()
    End Sub

    Private Sub linkAddChildJobcode_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles linkAddChildJobcode.Click
        cmdAddChildJobcode_Click()
    End Sub

    ''' <summary>
    ''' Makes the selected job code a root. It exits early when the parent text box is empty or no
    ''' node is selected.
    ''' </summary>
    Protected Sub cmdClearJobCodeParent_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClearJobCodeParent.Click
        Try
            Dim strSQL As String
            Dim nodehaschildren As String
            If txtJobcodeParent.Text = "" Then Exit Sub
            If treeviewJobCodes.SelectedNode Is Nothing Then Exit Sub

            Dim project_jc_id = Guid.Parse(treeviewJobCodes.SelectedNode.Value).ToString


            Dim jobcode = New project_job_code
            jobcode.project_job_code_id = Guid.Parse(project_jc_id)
            jobcode.job_code_name = txtJobCodeDetails.Text
            ' Writes 1 when the node has children, otherwise the unquoted text NULL, so the column
            ' is set to SQL NULL.
            If treeviewJobCodes.SelectedNode.ChildNodes.Count > 0 Then
                nodehaschildren = 1
            Else
                nodehaschildren = "NULL"
            End If
            strSQL = "UPDATE project_job_code SET parent_id= NULL,node_has_children=" & nodehaschildren & " WHERE project_job_code_id = '" & project_jc_id & "';"
            gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), strSQL)

            If Not treeviewJobCodes.SelectedNode.Parent Is Nothing Then
                ' The tree has not been rebuilt yet, so the old parent's count still includes the
                ' detached node. With 2 children it stays 1; with only this child it becomes NULL.
                If treeviewJobCodes.SelectedNode.Parent.ChildNodes.Count > 1 Then
                    nodehaschildren = 1
                Else
                    nodehaschildren = "NULL"
                End If
                strSQL = "UPDATE project_job_code SET node_has_children=" & nodehaschildren & " WHERE project_job_code_id = '" & Guid.Parse(treeviewJobCodes.SelectedNode.Parent.Value).ToString & "';"
                gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), strSQL)
            End If
            ' The tree is reloaded so the detached node shows at root level, and the parent box is
            ' cleared to match.
            treeviewJobCodes.Nodes.Clear()
            PopulateJobCodeRootLevel()
            txtJobcodeParent.Text = ""
        Catch ex As Exception
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "errClearJobcodeParent", "javascript: alert('An error occurred while clearing the job code parent.');", True)
        End Try


    End Sub

    Protected Sub linkAddMainJobcode_Click(ByVal sender As Object, ByVal e As EventArgs) Handles linkAddMainJobcode.Click
        AddRootJobcodes()
    End Sub

    ''' <summary>
    ''' Adds a root job code with a placeholder name, then selects it in the rebuilt tree and loads
    ''' its details.
    ''' </summary>
    Private Sub AddRootJobcodes()
        Try
            Dim tNewNode As TreeNode
            Dim maxsortorder As String
            Dim sSQL As String
            Dim rootJobcode = New project_job_code
            rootJobcode.project_job_code_id = Guid.NewGuid
            rootJobcode.ol_client_id = Session("gs_ol_client").ToString
            rootJobcode.project_id = Guid.Parse(Session("pid"))

            ' The max is taken over all job codes of the project, not only roots: with sort orders
            ' up to 7 the new one gets 8, and with none it gets 1.
            sSQL = "SELECT max(sort_order) FROM project_job_code WHERE ol_client_id = 1 AND project_id='" & rootJobcode.project_id.ToString & "';"
            maxsortorder = mdlData.gf_ExecuteQueryScalar(sSQL, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
            If maxsortorder = "" Then
                rootJobcode.sort_order = 1
            Else
                rootJobcode.sort_order = CType(maxsortorder, Integer) + 1
            End If

            rootJobcode.job_code_name = "Edit Description"
            ' New root job codes start capped and inactive.
            rootJobcode.flag_cap = 1
            rootJobcode.flag_active = 0

            rootJobcode.Insert_project_job_code()

            treeviewJobCodes.Nodes.Clear()
            PopulateJobCodeRootLevel()
            Dim s = rootJobcode.project_job_code_id.ToString
            ' A root node's value path is its own value, so the new id finds it. If no node
            ' matches, tNewNode is Nothing, the next line throws, and the Catch shows the alert.
            tNewNode = treeviewJobCodes.FindNode(s)
            tNewNode.Selected = True
            treeviewJobCodes_SelectedNodeChanged(Nothing, Nothing)

        Catch ex As Exception
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "errAddRootJobcode", "javascript: alert('An error occurred while adding the job code.');", True)
        End Try

    End Sub

End Class
