' Handles the team and phase parts of a project page. Selecting a node in the phase tree fills a
' details panel. Buttons add a single employee or a whole preset team as project members, refresh
' their bill rates, switch their active flag, and delete phases or job codes only when no slips
' use them. Every handler takes the current project from Session("pid"), runs its SQL on the
' connection in Session("cnGlobal") with ol_client_id fixed at 1, and then redraws through
' bindGrid or a tree rebuild. Most handlers sit in a Try whose Catch is empty, so a failure ends
' the handler at that point.
Imports System.Data.SqlClient
Imports System.Data
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web

Partial Public Class ProjectAddress : Inherits System.Web.UI.Page

#Region " Auto-generated code "


  ''' <summary>
  ''' Walks the subtree under Pnode depth-first and writes flagcap onto every descendant job code,
  ''' but not onto Pnode itself. Each node's Value must parse as a Guid. One project_job_code object
  ''' is reused and its fields are reset on each pass.
  ''' </summary>
  Private Sub updateJobcodeFlagCap(Pnode As TreeNode, flagcap As Integer)

    ' Each recursive call has its own Try. A failure deep in the tree ends only that subtree's
    ' walk, and the caller's loop goes on with the next sibling.
    Try
      Dim objJobCodes As New project_job_code()
      For Each child As TreeNode In Pnode.ChildNodes

        objJobCodes.flag_cap = flagcap
        objJobCodes.project_job_code_id = Guid.Parse(child.Value)
        objJobCodes.Update_project_job_code(Guid.Parse(child.Value))

        updateJobcodeFlagCap(child, flagcap)
      Next

    Catch ex As Exception

    End Try
  End Sub

  ''' <summary>
  ''' Fills the phase panel from the selected node. A leaf phase shows its own budget_hours and can
  ''' be edited. A phase with children shows a computed total and is locked. Root phases keep cap,
  ''' hourly and date fields editable. Child phases lock them and show their parent.
  ''' </summary>
  Protected Sub treeviewPhases_SelectedNodeChanged(sender As Object, e As EventArgs) Handles treeviewPhases.SelectedNodeChanged
    Try
      ' An empty SelectedValue means no node is selected, so the panel is left as it is.
      If treeviewPhases.SelectedValue = "" Then Exit Sub

      ' The node Value holds the project_phase_id. It is kept in a hidden field so later postbacks
      ' know which phase the panel shows.
      Dim selectedPhaseNodeSortOrder As String = treeviewPhases.SelectedNode.Value
      hdnSelectedPhaseNodeSortOrder.Value = selectedPhaseNodeSortOrder
      Dim strSQL As String = "SELECT * FROM project_phase WHERE project_phase_id = '" & Replace(selectedPhaseNodeSortOrder, "'", "''") & "';"
      Dim r As DataRow
      Dim dt As DataTable = gf_GetDataTable2(CType(HttpContext.Current.Session.Item("cnGlobal"), SqlClient.SqlConnection), strSQL)
      If dt.Rows.Count > 0 Then
        r = dt.Rows(0)

        txtPhaseDetails.Text = r.Item("phase_name") & ""
        ' Counts the direct children of this phase. The scalar is joined with "" and compared to 0
        ' through VB's implicit conversion, so zero children takes the leaf branch.
        If 0 = mdlData.gf_ExecuteQueryScalar("SELECT COUNT(*) FROM project_phase WHERE parent_id = '" & Replace(selectedPhaseNodeSortOrder, "'", "''") & "';", CType(HttpContext.Current.Session.Item("cnGlobal"), SqlClient.SqlConnection)) & "" Then
          txtBudgetHrs.Text = r.Item("budget_hours") & ""
          hdnpreVal.Value = r.Item("budget_hours") & ""
          txtBudgetHrs.Enabled = True
        Else
          ' The recursive CTE starts from each phase joined to its children. Only a row with no
          ' child carries its own budget_hours. Every other row carries NULL. The recursive part
          ' copies each row's value up to its parent, and so on to the root. SUM ignores the
          ' NULLs. Example: parent P with leaves A=10 and B=5 gives P the rows NULL, NULL, 10 and
          ' 5, which sum to 15.
          Dim strQuery = "WITH DirectReports ([project_phase_id], [parent_id], total_budget_hours)"
          strQuery &= " AS"
          strQuery &= " ("
          strQuery &= vbTab & "SELECT a.[project_phase_id], a.[parent_id], "
          strQuery &= vbTab & "CASE WHEN b.[project_phase_id] IS NULL THEN a.[budget_hours] END AS total_budget_hours"
          ' The vbTab at the start of this fragment is the only whitespace between
          ' total_budget_hours and FROM, so it must stay.
          strQuery &= vbTab & "FROM project_phase a LEFT JOIN project_phase b"
          strQuery &= vbTab & "ON a.project_phase_id=b.parent_id "
          strQuery &= " "
          strQuery &= "   UNION ALL"
          strQuery &= " "
          strQuery &= " "
          strQuery &= "   SELECT e.[project_phase_id], e.[parent_id], total_budget_hours"
          strQuery &= "   FROM [project_phase] AS e"
          strQuery &= "   INNER JOIN DirectReports AS d"
          strQuery &= "   ON e.[project_phase_id] = d.[parent_id]"
          strQuery &= " )"
          strQuery &= " "
          strQuery &= " SELECT SUM(total_budget_hours)"
          strQuery &= " FROM DirectReports"
          strQuery &= " WHERE [project_phase_id] = '" & Replace(selectedPhaseNodeSortOrder, "'", "''") & "'"
          txtBudgetHrs.Text = mdlData.gf_ExecuteQueryScalar(strQuery, CType(HttpContext.Current.Session.Item("cnGlobal"), SqlClient.SqlConnection))
          ' hdnpreVal keeps the budget as displayed, so a later step can compare it with an edited
          ' value.
          hdnpreVal.Value = txtBudgetHrs.Text
          txtBudgetHrs.Enabled = False
        End If

        ' An empty or NULL start_date leaves the box blank. Otherwise the stored value is turned
        ' into a system date and then formatted for display.
        txtStartDate.Text = If(CType(dt.Rows(0).Item("start_date") & "", String) <> "", AOCulture.gf_ApplyDateFormat(CType(AOCulture.gf_ConvertToSystemDate(dt.Rows(0).Item("start_date").ToString), String)), "")
        txtEndDate.Text = If(CType(dt.Rows(0).Item("end_date") & "", String) <> "", AOCulture.gf_ApplyDateFormat(CType(AOCulture.gf_ConvertToSystemDate(dt.Rows(0).Item("end_date").ToString), String)), "")
        ' A flag counts as set only when it is neither "0" nor empty, so NULL reads as unchecked.
        ' The same rule applies to flag_hourly_fee and flag_hourly_cap.
        If CType(dt.Rows(0).Item("flag_active") <> "0" And dt.Rows(0).Item("flag_active").ToString <> "", Boolean) Then
          chkActive.Checked = True
        Else
          chkActive.Checked = False
        End If


        If dt.Rows(0).Item("flag_hourly_fee").ToString <> "0" And dt.Rows(0).Item("flag_hourly_fee").ToString <> "" Then
          chkHourly.Checked = True
        Else
          chkHourly.Checked = False
        End If
        If dt.Rows(0).Item("flag_hourly_cap").ToString <> "0" And dt.Rows(0).Item("flag_hourly_cap").ToString <> "" Then
          chkCap.Checked = True
        Else
          chkCap.Checked = False
        End If

        ' hdnParentPhaseId is written only for child phases. Selecting a root phase leaves its
        ' earlier value in place.
        If treeviewPhases.SelectedNode.Parent IsNot Nothing Then
          chkCap.Enabled = False
          chkHourly.Enabled = False
          txtParentPhase.Text = treeviewPhases.SelectedNode.Parent.Text
          hdnParentPhaseId.Value = r.Item("parent_id").ToString()
          txtStartDate.Enabled = False
          txtEndDate.Enabled = False
        Else
          txtParentPhase.Text = ""
          chkCap.Enabled = True
          chkHourly.Enabled = True
          txtStartDate.Enabled = True
          txtEndDate.Enabled = True
        End If

      End If
      dt.Dispose()
      r = Nothing

      ' Job codes are shown, and the checklist filled, only for a phase with no child nodes in the
      ' tree.
      If treeviewPhases.SelectedNode.ChildNodes.Count > 0 Then
        treeviewJobCodes.Visible = False
      Else
        treeviewJobCodes.Visible = True

        fp_fillCheckList()

      End If
      ' The stored node_has_children column then decides the final visibility and overrides the
      ' choice above. If the query returned no row, this indexing throws and the Catch ends the
      ' handler.
      If dt.Rows(0).Item("node_has_children").ToString = "1" Then
        treeviewJobCodes.Visible = False
      Else
        treeviewJobCodes.Visible = True
      End If
      ' When element 20 of Session("ProjectSec") is "0", the editable phase fields are disabled,
      ' whatever the branches above set.
      If Session("ProjectSec")(20) = "0" Then
        txtPhaseDetails.Enabled = False
        txtBudgetHrs.Enabled = False
        chkCap.Enabled = False
        chkActive.Enabled = False
        chkHourly.Enabled = False
      End If
    Catch ex As Exception
    End Try
  End Sub

  ''' <summary>
  ''' Adds the employee in hdn_EmpId to the project. The bill rate comes from the employee's user_hr
  ''' record, and the new member is placed last in sort order.
  ''' </summary>
  Protected Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
    Try
      Me.ViewState("EmpId") = hdn_EmpId.Value
      Dim objProjectMember As New Project_member
      Dim TempId As String
      Dim sqlText As String
      Dim existingCount As String
      Dim sortorder As String
      Dim projectID As String = Session("pid").ToString()
      sqlText = "SELECT ISNULL(UH.bill_rate,0) From user_hr UH"
      sqlText &= " INNER JOIN user_table U  ON UH.user_hr_id = U.user_hr_id "
      sqlText &= " WHERE UH.ol_client_id=1"
      sqlText &= " AND U.user_id = '" & Replace(CStr(ViewState("EmpId")), "'", "''") & "' "

      Dim dtUserHrUsers As New DataTable
      dtUserHrUsers = gf_GetDataTable2(CType(HttpContext.Current.Session.Item("cnGlobal"), SqlClient.SqlConnection), sqlText)
      sqlText = ""
      sqlText = "SELECT count(PM.project_member_id) FROM project_member PM " & _
                   " WHERE PM.ol_client_id = 1 AND PM.project_id = '" & Replace(projectID, "'", "''") & "' AND PM.user_id = '" & Replace(hdn_EmpId.Value, "'", "''") & "'"
      existingCount = ""
      TempId = mdlData.gf_ExecuteQueryScalar(sqlText, CType(HttpContext.Current.Session.Item("cnGlobal"), SqlClient.SqlConnection))
      ' An employee already on the project is skipped. No second project_member row is created and
      ' the grid is not refreshed.
      If CInt(TempId) > 0 Then
        Exit Sub
      End If
      sqlText = "SELECT max(PM.sort_order) FROM project_member PM " & _
                   " WHERE PM.ol_client_id = 1 AND PM.project_id = '" & Replace(projectID, "'", "''") & "';"
      sortorder = mdlData.gf_ExecuteQueryScalar(sqlText, CType(HttpContext.Current.Session.Item("cnGlobal"), SqlClient.SqlConnection))
      ' max(sort_order) is empty when the project has no members yet, so the count starts from 0.
      If sortorder = "" Then
        sortorder = 0
      End If

      objProjectMember.project_member_id = Guid.NewGuid()
      objProjectMember.project_id = Guid.Parse(projectID)
      objProjectMember.user_id = Guid.Parse(hdn_EmpId.Value)
      objProjectMember.flag_active = 1
      objProjectMember.shuffle = 0
      ' Reads the first row of the rate lookup. If the employee has no user_hr record this throws,
      ' and nothing is inserted.
      objProjectMember.bill_rate = dtUserHrUsers.Rows(0).Item(0)
      objProjectMember.ol_client_id = 1
      ' sortorder is a string, and VB converts it for the addition. A current maximum of "4" gives
      ' the new member 5.
      objProjectMember.sort_order = CInt(sortorder + 1)
      objProjectMember.Insert_project_member()

      bindGrid()
      ' The employee dropdown is refilled after the insert so its list reflects the new
      ' membership.
      fp_fill_Employee_Dropdown()
    Catch ex As Exception

    End Try
  End Sub

  ''' <summary>
  ''' Caches lookup lists in Session for the page's autocomplete inputs. Each row has a single ID
  ''' column that joins the display text and a key with ' |. '.
  ''' </summary>
  Protected Sub fillAjaxSessions()
    Try
      Dim strSql As String


      strSql = ""
      strSql = "SELECT description + ' |. ' +  CAST(vl_id AS VARCHAR(100))  as ID From value_lists_values WHERE vl_id='24';"
      ' The first five lists are limited by Session("MaximumRecords"). The role list at the end is
      ' loaded through gf_GetDataTable2 without that argument.
      Session("Project_Department_ajax") = gf_GetDataTable(CType(Session("cnGlobal"), SqlClient.SqlConnection), strSql, 0, DataRowType.Anyrows, CInt(Session("MaximumRecords")), True)

      strSql = ""
      strSql = "SELECT description + ' |. ' +  CAST(vl_id AS VARCHAR(100))  as ID From value_lists_values WHERE vl_id='11';"
      Session("Project_Country_ajax") = gf_GetDataTable(CType(Session("cnGlobal"), SqlClient.SqlConnection), strSql, 0, DataRowType.Anyrows, CInt(Session("MaximumRecords")), True)

      strSql = ""
      strSql = "SELECT clc_user_name + ' |. ' +  CAST(user_id AS VARCHAR(100))  as ID From user_table WHERE (is_deleted IS NULL OR is_deleted=0) ORDER BY clc_user_name;"
      Session("Project_Originator_ajax") = gf_GetDataTable(CType(Session("cnGlobal"), SqlClient.SqlConnection), strSql, 0, DataRowType.Anyrows, CInt(Session("MaximumRecords")), True)

      strSql = ""
      strSql = "SELECT clc_user_name  + ' |. ' +  CAST(user_id AS VARCHAR(100))  as ID From user_table where principal_flag='1' AND is_active='1' AND (is_deleted IS NULL OR is_deleted=0) ORDER BY clc_user_name;"
      Session("Project_Principal_ajax") = gf_GetDataTable(CType(Session("cnGlobal"), SqlClient.SqlConnection), strSql, 0, DataRowType.Anyrows, CInt(Session("MaximumRecords")), True)

      strSql = ""
      strSql = "SELECT clc_user_name  + ' |. ' +  CAST(user_id AS VARCHAR(100))  as ID From user_table WHERE is_active='1' AND (is_deleted IS NULL OR is_deleted=0) ORDER BY clc_user_name;"
      Session("Project_ProjectLeader_ajax") = gf_GetDataTable(CType(Session("cnGlobal"), SqlClient.SqlConnection), strSql, 0, DataRowType.Anyrows, CInt(Session("MaximumRecords")), True)

      Session("ProjectTeams_Role") = gf_GetDataTable2(CType(HttpContext.Current.Session.Item("cnGlobal"), SqlClient.SqlConnection), "Select [description] + ' |. ' + CAST(vl_values_id AS VARCHAR(100)) AS ID FROM [value_lists_values] WHERE vl_id=4;")

    Catch ex As Exception

    End Try
  End Sub

  ''' <summary>
  ''' Copies every active member of the preset team in hdn_TeamId onto the project, in the team's
  ''' sort_order. Users already on the project are skipped. Team members keep their own sort_order,
  ''' role description, approve-slips flag and billing rate, rather than getting max+1 as in
  ''' btnOk_Click.
  ''' </summary>
  Protected Sub btnTeamOk_Click(sender As Object, e As EventArgs) Handles btnTeamOk.Click
    Try
      Dim objProjectMember As New Project_member
      Dim TeamId As String
      Dim sqlText As String
      Dim existingCount As String
      Dim projectID As String = Session("pid").ToString()

      sqlText = "SELECT PTM.pref_project_team_id, PTM.user_id,PTM.role_id,isnull(PTM.billing_rate,0)as billing_rate,PTM.flag_active, isnull(PTM.flag_approve_slips,0)as flag_approve_slips,PTM.sort_order FROM pref_project_team PT INNER JOIN pref_project_team_member PTM ON PT.pref_project_team_id = PTM.pref_project_team_id WHERE PT.pref_project_team_id = '" & Replace(hdn_TeamId.Value, "'", "''") & "' AND PT.ol_client_id = 1 AND PTM.flag_active = 1 ORDER BY PTM.sort_order;"

      Dim dtTeammembers As New DataTable
      dtTeammembers = gf_GetDataTable2(CType(HttpContext.Current.Session.Item("cnGlobal"), SqlClient.SqlConnection), sqlText)
      For i As Integer = 0 To dtTeammembers.Rows.Count - 1
        sqlText = ""
        sqlText = "SELECT count(PM.project_member_id) FROM project_member PM " & _
                     " WHERE PM.ol_client_id = 1 AND PM.project_id = '" & Replace(projectID, "'", "''") & "' AND PM.user_id = '" & dtTeammembers.Rows(i).Item("user_id").ToString() & "'"
        existingCount = ""
        existingCount = mdlData.gf_ExecuteQueryScalar(sqlText, CType(HttpContext.Current.Session.Item("cnGlobal"), SqlClient.SqlConnection))

        ' existingCount is converted with CInt, so only a count of 0 creates a member. The one
        ' Project_member object is reused for each row, and every field it needs is set again
        ' before the insert.
        If CInt(existingCount) = 0 Then
          objProjectMember.project_member_id = Guid.NewGuid()
          objProjectMember.project_id = Guid.Parse(projectID)
          objProjectMember.project_team_id = CType(dtTeammembers.Rows(i).Item("pref_project_team_id"), Guid)
          objProjectMember.user_id = CType(dtTeammembers.Rows(i).Item("user_id"), Guid)
          objProjectMember.flag_active = 1
          objProjectMember.flag_approve_slips = CDbl(dtTeammembers.Rows(i).Item("flag_approve_slips"))
          objProjectMember.sort_order = CInt(dtTeammembers.Rows(i).Item("sort_order"))
          objProjectMember.shuffle = 0
          If IsDBNull(dtTeammembers.Rows(i).Item("billing_rate")) Then
            objProjectMember.bill_rate = 0
          Else
            objProjectMember.bill_rate = dtTeammembers.Rows(i).Item("billing_rate")
          End If
          sqlText = ""
          ' The role is stored as its description text, looked up by role_id in
          ' value_lists_values.
          sqlText = "SELECT description FROM value_lists_values WHERE vl_values_id='" & dtTeammembers.Rows(i).Item("role_id").ToString() & "' ;"
          Dim roleDesc As String = mdlData.gf_ExecuteQueryScalar(sqlText, CType(HttpContext.Current.Session.Item("cnGlobal"), SqlClient.SqlConnection))
          objProjectMember.member_role = roleDesc
          objProjectMember.ol_client_id = 1
          objProjectMember.Insert_project_member()
        End If
      Next
      bindGrid()
    Catch ex As Exception

    End Try
  End Sub

  ''' <summary>
  ''' Refreshes the bill rate of every row in the grid's ViewState data source. A member that came
  ''' from a preset team takes the team member's billing_rate. Any other member takes the rate from
  ''' their user_hr record. A missing or empty data source changes nothing.
  ''' </summary>
  Protected Sub btnupdaterates_Click(sender As Object, e As EventArgs) Handles btnupdaterates.Click
    Try
      Dim projectID As Guid = Guid.Parse(Session("pid").ToString())
      Dim objProjectMember As New Project_member
      Dim dt As New DataTable
      dt = CType(Me.ViewState("vsGridDatasource"), DataTable)
      If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
        For i As Integer = 0 To dt.Rows.Count - 1
          If dt.Rows(i).Item("pref_project_team_id").ToString() <> "" Then
            Dim strRate As String = "SELECT isnull(PTM.billing_rate,0)as billing_rate FROM pref_project_team_member PTM " & _
                                    " WHERE PTM.ol_client_id = 1" & _
                                    " AND PTM.pref_project_team_id = '" & dt.Rows(i).Item("pref_project_team_id").ToString & "'" &
                                    " AND PTM.user_id = '" & dt.Rows(i).Item("user_id").ToString & "'"
            Dim billingRate As String = mdlData.gf_ExecuteQueryScalar(strRate, CType(HttpContext.Current.Session.Item("cnGlobal"), SqlClient.SqlConnection))
            objProjectMember.project_member_id = Guid.Parse(dt.Rows(i).Item("project_member_id").ToString())
            ' CDbl needs the scalar to be numeric. A failure here ends the loop, and rows already
            ' updated stay updated.
            objProjectMember.bill_rate = CDbl(billingRate)
            objProjectMember.Update_project_member(dt.Rows(i).Item("project_member_id"))
          Else

            Dim strRate As String = "SELECT isnull(UH.bill_rate,0) as bill_rate FROM user_hr UH"
            strRate &= " INNER JOIN [user_table] U"
            strRate &= " ON UH.user_hr_id = U.user_hr_id"
            strRate &= " WHERE UH.ol_client_id = 1 AND U.user_id = '" & dt.Rows(i).Item("user_id").ToString & "'"
            Dim billingRate As String = mdlData.gf_ExecuteQueryScalar(strRate, CType(HttpContext.Current.Session.Item("cnGlobal"), SqlClient.SqlConnection))
            objProjectMember.project_member_id = Guid.Parse(dt.Rows(i).Item("project_member_id").ToString())
            objProjectMember.bill_rate = CDbl(billingRate)
            objProjectMember.Update_project_member(dt.Rows(i).Item("project_member_id"))
          End If
        Next
        bindGrid()
      End If
    Catch ex As Exception

    End Try
  End Sub

  Protected Sub btnBillingClient_Click(sender As Object, e As EventArgs) Handles btnBillingClient.Click

  End Sub

  Protected Sub lnkSave_Click(sender As Object, e As EventArgs) Handles lnkSave.Click
    fp_UpdateProject()
  End Sub

  Protected Sub btnActive_Click(sender As Object, e As EventArgs) Handles btnActive.Click
    fp_ActiveInactiveTeam("Active")
  End Sub
  Protected Sub lnkbtnSaveJobcodes_Click(sender As Object, e As EventArgs) Handles lnkbtnSaveJobcodes.Click
    update_JobCodes()
  End Sub
  ''' <summary>
  ''' Sets flag_active on every member whose id appears in hdnActiveInactive, a "^"-separated list
  ''' of project_member ids. "Active" gives 1, "InActive" gives 0, and any other value leaves the
  ''' Integer at its default of 0.
  ''' </summary>
  Private Sub fp_ActiveInactiveTeam(Type As String)
    Try
      Dim objProjectMember As New Project_member
      Dim flag_active As Integer
      If Type = "Active" Then
        flag_active = 1
      ElseIf Type = "InActive" Then
        flag_active = 0
      End If
      Dim projectID As Guid = Guid.Parse(Session("pid").ToString())
      Dim users As String() = hdnActiveInactive.Value.Split("^")
      For LA As Integer = 0 To users.Length - 1
        ' Empty pieces, for example from a trailing "^", are skipped. Each remaining piece must
        ' parse as a Guid.
        If users(LA) <> "" Then
          Dim memberId As Guid = Guid.Parse(users(LA))
          Dim memberCount As String = mdlData.gf_ExecuteQueryScalar("SELECT COUNT(*) FROM project_member WHERE project_id = '" & projectID.ToString() & "' AND project_member_id = '" & memberId.ToString() & "';", CType(HttpContext.Current.Session.Item("cnGlobal"), SqlClient.SqlConnection))
          ' A member id is updated only if it belongs to the project in the session, so ids from
          ' another project are ignored.
          If CInt(memberCount) > 0 Then
            objProjectMember.flag_active = flag_active
            objProjectMember.project_member_id = memberId
            objProjectMember.Update_project_member(objProjectMember.project_member_id)
          End If
        End If

      Next
      ' An empty list and a non-empty list both end by rebinding the grid.
      If users.Length <= 1 And users(0) = "" Then
        bindGrid()
        Exit Sub
      End If
      bindGrid()
    Catch ex As Exception

    End Try
  End Sub
  Protected Sub lnkbtnSavePhases_Click(sender As Object, e As EventArgs) Handles lnkbtnSavePhases.Click
    update_Phases()
  End Sub

  ''' <summary>
  ''' Deletes the selected phase unless slips use it, then rebuilds the phase tree and selects its
  ''' first root.
  ''' </summary>
  Protected Sub lnkbtnDeletePhases_Click(sender As Object, e As EventArgs) Handles lnkbtnDeletePhases.Click

    Try
      Dim objPhases As project_phase


      ' Validation for slips.
      If treeviewPhases.SelectedNode Is Nothing Then
        Exit Sub
      Else
        objPhases = New project_phase
        ' The slip check runs before anything is deleted. If it finds slips, the user sees an
        ' alert and nothing changes.
        If project_phase.validateIfPhasehasSlips(treeviewPhases.SelectedNode.Value) Then
          ScriptManager.RegisterStartupScript(Me, Me.GetType(), "msg", "alert('This phase cannot be deleted as it is in use by the slips for this project.');", True)
          Exit Sub
        End If
      End If

      objPhases.delete_PhasesTasksCodes(treeviewPhases.SelectedNode.Value)
      ' Parent budgets are updated while the deleted node is still in the tree, since the update
      ' is given that node before the tree is cleared and rebuilt.
      fp_updateParentBudgetedHRS(treeviewPhases.SelectedNode)
      fp_ClearControls()
      LoadTemplatePhases()
      If treeviewPhases.Nodes.Count > 0 Then
        treeviewPhases.Nodes.Clear()
        fp_PopulateRootLevel()
        treeviewPhases.Nodes(0).Selected = True
        ' The selection handler is called directly with Nothing arguments to refill the panel for
        ' the newly selected first node, because setting Selected in code does not raise
        ' SelectedNodeChanged.
        treeviewPhases_SelectedNodeChanged(Nothing, Nothing)
      End If
    Catch ex As Exception

    End Try


  End Sub
  ''' <summary>
  ''' Deletes the selected job code only if neither it nor any of its direct children is used by
  ''' slips.
  ''' </summary>
  Protected Sub lnkbtnDeleteJobcodes_Click(sender As Object, e As EventArgs) Handles lnkbtnDeleteJobcodes.Click
    Try
      Dim flaghasSlips As Boolean
      Dim child As TreeNode

      If treeviewJobCodes.SelectedNode Is Nothing Then
        Exit Sub
      End If
      'Checks if job code is parent folder
      If treeviewJobCodes.SelectedNode.Parent IsNot Nothing Then
        ' The flag set here is replaced by the check on the selected node after the loop. The
        ' outcome therefore depends on that loop and that last check.
        If phase_JobcodeHasSlip(treeviewJobCodes.SelectedNode.Value, "Jobcode", treeviewJobCodes.SelectedNode) = False Then
          flaghasSlips = False
        Else
          flaghasSlips = True
        End If
      End If
      ' The first child found in use shows the alert and stops the handler, so no delete happens.
      For Each child In treeviewJobCodes.SelectedNode.ChildNodes
        If phase_JobcodeHasSlip(child.Value, "Jobcode", child) = False Then
          flaghasSlips = False
        Else
          flaghasSlips = True
          ScriptManager.RegisterStartupScript(Me, Me.GetType(), "msg", "alert('This Job code cannot be deleted as it is in use by the slips for this project.');", True)
          Exit Sub
        End If
      Next
      If phase_JobcodeHasSlip(treeviewJobCodes.SelectedNode.Value, "Jobcode", treeviewJobCodes.SelectedNode) = False Then
        flaghasSlips = False
      Else
        flaghasSlips = True
      End If

      If flaghasSlips = False Then
        delete_JobCodes()
      Else
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "msg", "alert('This Job code cannot be deleted as it is in use by the slips for this project.');", True)
      End If
    Catch ex As Exception

    End Try


  End Sub
  Protected Sub cmdClearPhaseParent_Click(sender As Object, e As ImageClickEventArgs) Handles cmdClearPhaseParent.Click
    clear_Phase_Parent()
  End Sub


#End Region

End Class
