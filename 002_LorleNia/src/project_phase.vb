Imports System.Web

''' <summary>
''' Keeps the project_phase table's phase tree consistent and reads it back, working against the
''' session connection held in "cnGlobal" or against connections opened from SQLNative. Phases form
''' a tree through parent_id, and several routines walk that tree. Display names are built as parent
''' name ':' child name. Invoice order and node level are renumbered depth-first over the whole
''' project. Task progress is rolled up from tasks into the phase and then averaged up through each
''' ancestor. Instances copy their set properties into a DataRow through fp_AssignRow and save it
''' with a command-builder adapter; inserts, updates and deletes then renumber and rename the tree.
''' </summary>
Public Class project_phase

    ''' <summary>
    ''' Rebuilds clc_display_phasename for pPhaseId, and with pGoUp False also rewrites the names of
    ''' its descendants. Returns False on any exception, and statements that already ran stay
    ''' applied.
    ''' </summary>
    Public Shared Function gf_UpdatePhaseNames(pOldName As String, pNewName As String, pPhaseId As String, Optional pGoUp As Boolean = False) As Boolean
        Try
            ' Single quotes are doubled so that each value stays inside the quoted SQL literals it
            ' is concatenated into, for example O'Neil becomes O''Neil.
            pOldName = Replace(pOldName, "'", "''")
            pNewName = Replace(pNewName, "'", "''")
            pPhaseId = Replace(pPhaseId, "'", "''")
            Dim sSQL As String
            ' A root phase (parent_id NULL) shows just its own phase_name. This runs first; the
            ' join below matches nothing for a root, so the root keeps this value.
            sSQL = "UPDATE project_phase SET clc_display_phasename = phase_name WHERE project_phase_id ='" & pPhaseId & "' AND parent_id IS NULL"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sSQL)

            ' A child phase gets its parent's current display name plus ':' plus its own name, for
            ' example a parent shown as "Design" and a child named "Review" gives "Design:Review".
            ' The inner join skips roots.
            sSQL = "UPDATE pp1 SET pp1.clc_display_phasename = pp2.clc_display_phasename + ':' + pp1.phase_name " & _
                    "FROM project_phase PP1 " & _
                    "INNER JOIN project_phase PP2 ON pp1.parent_id=pp2.project_phase_id " & _
                    "WHERE pp1.project_phase_id ='" & pPhaseId & "'"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sSQL)
            ' With pGoUp True, sSQL still holds the join update, so the execute below runs that
            ' update a second time and descendants are left untouched.
            If pGoUp = False Then
                ' Covers children, grandchildren and great-grandchildren of pPhaseId, three levels
                ' below it but not the phase itself. REPLACE swaps every occurrence of the old
                ' text in their display names, for example old "Design" and new "Plan" turn
                ' "Design:Review:Draft" into "Plan:Review:Draft".
                sSQL = "UPDATE project_phase SET clc_display_phasename = REPLACE(clc_display_phasename, '" & pOldName & "', '" & pNewName & "') " & _
                    "WHERE project_phase_id IN (SELECT project_phase_id from project_phase WHERE parent_id IN ( SELECT project_phase_id " & _
                    "from project_phase WHERE parent_id IN( SELECT project_phase_id from project_phase WHERE parent_id ='" & pPhaseId & "') " & _
                    "OR project_phase_id IN ( SELECT project_phase_id from project_phase WHERE parent_id ='" & pPhaseId & "') ) " & _
                    "OR project_phase_id IN (SELECT project_phase_id from project_phase WHERE parent_id IN( SELECT project_phase_id from project_phase WHERE parent_id ='" & pPhaseId & "') " & _
                    "OR project_phase_id IN ( SELECT project_phase_id from project_phase WHERE parent_id ='" & pPhaseId & "')))"
            End If
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sSQL)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Runs whatever SELECT the caller passes on the session connection and returns the rows in a
    ''' table named project_phase.
    ''' </summary>
    Public Shared Function Get_Project_phases(ByVal sSQL As String) As DataTable
        Dim dTable As New DataTable("project_phase")
        Dim SqlTools As New SQLNative
        Dim cnSQL As New SqlClient.SqlConnection
        Try
            cnSQL = HttpContext.Current.Session("cnGlobal")
            ' The session connection may have been closed by an earlier call, because this method
            ' and others close it in Finally, so it is reopened when needed.
            If cnSQL.State = ConnectionState.Closed Then cnSQL.Open()
            Dim Command As New SqlClient.SqlDataAdapter(sSQL, cnSQL)
            Command.Fill(dTable)
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the shared session connection even after a successful fill, so later users of
            ' "cnGlobal" must open it again.
            cnSQL.Close()
        End Try

        Return dTable
    End Function
    ''' <summary>
    ''' Returns the fixed-fee phases of one project that appear on the invoice, with budget,
    ''' previously invoiced and remaining amounts, ordered by sort_order.
    ''' </summary>
    Public Shared Function gf_getFixedFees(ByVal _projctID As Guid) As DataTable
        Dim dTable As New DataTable("project_phase")
        Dim SqlTools As New SQLNative
        Dim cnSQL As New SqlClient.SqlConnection
        Try
            cnSQL = HttpContext.Current.Session("cnGlobal")
            Dim sSQL As String
            ' A phase qualifies when it is not hourly, is flagged to show on the invoice, and is
            ' either a root or a direct child of a phase marked node_expanded_for_billing in the
            ' same project. PreviousInvoicedPercent is the invoiced fraction of the fixed budget,
            ' for example 2500 invoiced of 10000 gives 0.25. It is 0 when the budget is not
            ' positive, which avoids dividing by zero.
            sSQL = " Select " &
                    " PP.project_phase_id, " &
                    " PP.clc_display_phasename as phase_name, " &
                    " PP.clc_budget_percent as clc_budget_percent, " &
                    " COALESCE(PP.clc_budget_fees_fixed,0) AS clc_budget_fees_fixed, " &
                    " Case " &
                    " WHEN clc_budget_fees_fixed > 0 THEN PP.clc_invoiced_fees_fixed / " &
                    " PP.clc_budget_fees_fixed  " &
                    " ELSE 0 " &
                    " END  AS PreviousInvoicedPercent," &
                    " COALESCE(PP.clc_invoiced_fees_fixed,0) AS PreviousInvoiced, " &
                    " PP.clc_invoice_bill_percent, " &
                    " COALESCE(PP.invoice_bill_fees,0) as clc_invoice_bill_fees, " &
                    " COALESCE(PP.clc_invoiced_fees_remaining,0) AS Remaining, " &
                    " PP.project_id " &
                    " FROM " &
                    " project_phase PP " &
                    " WHERE PP.ol_client_id = 1 AND " &
                    " PP.project_id = @project_id AND " &
                    " (PP.flag_hourly_fee = 0 OR PP.flag_hourly_fee IS NULL) AND " &
                    " ((PP.flag_show_on_invoice = 1 AND (PP.parent_id IS NULL OR PP.parent_id = 0)) " &
                    " OR " &
                    " (PP.flag_show_on_invoice = 1 AND PP.parent_id IS NOT NULL AND PP.parent_id IN " &
                    " (SELECT PP2.project_phase_id FROM project_phase PP2 WHERE PP2.node_expanded_for_billing = 1 and PP2.project_id = @project_id AND PP2.ol_client_id = 1))) " &
                    " ORDER BY PP.sort_order ASC"
            If cnSQL.State = ConnectionState.Closed Then cnSQL.Open()
            Dim cmdSQL As New SqlClient.SqlCommand(sSQL, cnSQL)
            ' The one @project_id parameter serves both the outer filter and the subquery that
            ' finds expanded parents.
            cmdSQL.Parameters.Add(New SqlClient.SqlParameter("@project_id", SqlDbType.UniqueIdentifier)).Value = _projctID
            Dim Command As New SqlClient.SqlDataAdapter(cmdSQL)
            Command.Fill(dTable)
        Catch ex As Exception
            Throw ex
        Finally
            cnSQL.Close()
        End Try
        Return dTable
    End Function
    ''' <summary>
    ''' Lists active phases of a project as text/value pairs. With getsubphase and a parent_id it
    ''' returns only that parent's children; otherwise it returns roots.
    ''' </summary>
    Public Shared Function gf_getProjectPhase(project_id As Guid, Optional getsubphase As Boolean = False, Optional parent_id As Guid? = Nothing) As DataTable
        ' Opens its own connection rather than the session one, and disposes it in Finally
        ' whatever happens.
        Dim conn As New SqlClient.SqlConnection(New SQLNative().ConnectionString)
        Try
            If conn.State <> ConnectionState.Open Then
                conn.Open()
            End If
            Dim cmd1 As SqlClient.SqlCommand
            cmd1 = conn.CreateCommand()
            With cmd1
                ' SQL Server requires ORDER BY columns to appear in the select list when DISTINCT
                ' is used, which is why sort_order is selected even though it is not aliased for
                ' display.
                .CommandText = "SELECT distinct phase_name as text, project_phase_id as value,node_has_children as haschild,sort_order From project_phase WHERE flag_active=1 and project_id = @project_id  "
                .CommandType = CommandType.Text
                .Transaction = Nothing
                .Parameters.Clear()
                ' Sub-phases are returned only when both conditions hold. Asking for sub-phases
                ' without a parent falls back to the root query.
                If getsubphase AndAlso parent_id Is Nothing = False Then
                    .CommandText &= " and parent_id=@parent_id"
                    .Parameters.Add(New SqlClient.SqlParameter("@parent_id", SqlDbType.UniqueIdentifier)).Value = parent_id
                Else
                    ' Treats a parent_id of NULL or of Guid.Empty as a root, so phases stored
                    ' either way are listed.
                    .CommandText &= " and (parent_id is null or parent_id=@parent_id)"
                    .Parameters.Add(New SqlClient.SqlParameter("@parent_id", SqlDbType.UniqueIdentifier)).Value = Guid.Empty
                End If
                .Parameters.Add(New SqlClient.SqlParameter("@project_id", SqlDbType.UniqueIdentifier)).Value = project_id

                .CommandText &= " order by sort_order,phase_name"
            End With
            Dim dtProjectPhase As New DataTable("project_Phase")
            Dim adpProjectPhase As New SqlClient.SqlDataAdapter(cmd1)
            adpProjectPhase.Fill(dtProjectPhase)
            Return dtProjectPhase
        Finally
            If conn Is Nothing = False Then
                conn.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Recomputes a phase's actual hours and expenses from its time_expense slips.
    ''' </summary>
    Public Shared Function gf_SetPhaseActualHours(ByVal phaseid As Guid) As Int16

        'Update the Actual Hours and the expenses for the phase
        Dim conn As New SqlClient.SqlConnection(New SQLNative().ConnectionString)
        Dim cmd1 As SqlClient.SqlCommand

        Try
            If conn.State <> ConnectionState.Open Then
                conn.Open()
            End If
            cmd1 = conn.CreateCommand()
            With cmd1
                .CommandType = CommandType.Text
                .Transaction = Nothing
                .Parameters.Clear()

                ' One @phase_id parameter is added once and reused by both statements, because
                ' only CommandText changes between them.
                .Parameters.Add(New SqlClient.SqlParameter("@phase_id", SqlDbType.UniqueIdentifier)).Value = phaseid

                Dim ssql As String
                ' Sums hours of slip type 1. SUM over no matching slips yields NULL, so a phase
                ' without time slips gets NULL rather than 0.
                ssql = "update project_phase set clc_actual_hours= (select sum(hours) from time_expense where slip_type_id = 1 AND time_expense.phase_id=@phase_id) where project_phase_id= @phase_id"

                .CommandText = ssql
                .ExecuteNonQuery()

                ' Expenses are the sum of bill_rate times hours over slip type 2; for example
                ' slips of 50 x 2 and 10 x 1 give 110. With no such slips the column becomes NULL.
                ssql = "update project_phase set clc_expenses= (select sum(bill_rate * hours) from time_expense where slip_type_id = 2 AND time_expense.phase_id=@phase_id) where project_phase_id= @phase_id"

                .CommandText = ssql
                .ExecuteNonQuery()
            End With
        Finally
            If conn Is Nothing = False Then
                conn.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Spreads a new project total over the phases of the project in Session("pid") by each phase's
    ''' budget_percent, then stores the new totals on the project. Returns True on every path that
    ''' finishes.
    ''' </summary>
    Public Shared Function gf_ResetBudget(ByVal pNewTotal As Double, Optional pIsPOC As Boolean = True) As Boolean
        Dim oSql As New SQLNative
        Dim sSql As String
        Dim dtPhases As DataTable = New DataTable
        Dim pbudget As String

        ' The current budget is the POC fee, or unit cost rate times unit cost size when pIsPOC is
        ' False.
        If pIsPOC Then
            sSql = "SELECT ISNULL(poc_fees_clc, 0) FROM project_bill WHERE project_id = '" & System.Web.HttpContext.Current.Session.Item("pid") & "'"
        Else
            sSql = "SELECT ISNULL(unit_cost_rate, 0) * ISNULL(unit_cost_size, 0) FROM project_bill WHERE project_id = '" & System.Web.HttpContext.Current.Session.Item("pid") & "'"
        End If
        pbudget = oSql.ExecuteScalar(sSql)

        ' A non-numeric result, such as when no project_bill row is found, leaves all budgets as
        ' they are.
        If Not IsNumeric(pbudget) Then Return True

        ' Nothing is redistributed when the new total equals the current budget.
        If CDbl(pbudget) = pNewTotal Then Return True

        ' budget_percent is used as a fraction, for example 0.25 times 10000 gives 2500. Each CASE
        ' has no ELSE, so a fixed phase's hourly budget and an hourly phase's fixed budget are set
        ' to NULL.
        sSql = "UPDATE project_phase SET budget_fees_fixed = CASE WHEN ISNULL(flag_hourly_fee, 0) = 0 THEN ISNULL(budget_percent, 0) * " & pNewTotal & " END, budget_fees_hourly = CASE WHEN ISNULL(flag_hourly_fee, 0) = 1 THEN ISNULL(budget_percent, 0) * " & pNewTotal & " END WHERE project_id = '" & System.Web.HttpContext.Current.Session("pid").ToString & "'"
        oSql.ExecuteSql(sSql, False)
        ' Totals the hourly budgets just written, so that the fixed total can be derived by
        ' subtraction.
        sSql = "SELECT ISNULL(SUM(ISNULL(budget_fees_hourly, 0)), 0) FROM project_phase WHERE ISNULL(flag_hourly_fee, 0) = 1 AND project_id = '" & System.Web.HttpContext.Current.Session("pid").ToString & "'"

        pbudget = oSql.ExecuteScalar(sSql)

        ' The project's fixed-fee total is the new total minus the hourly share. For example, a
        ' total of 10000 with phases at 0.6 fixed and 0.4 hourly gives 4000 hourly and 6000 fixed.
        sSql = "UPDATE project SET clc_phase_t_bgt_fees_fix = " & pNewTotal - CDbl(pbudget) & ", user_total_budget_fees = " & pNewTotal & " WHERE project_id = '" & System.Web.HttpContext.Current.Session("pid").ToString & "'"
        oSql.ExecuteSql(sSql, False)

        Return True
    End Function

    ''' <summary>
    ''' Stores the sum of the budget hours of a phase's top-level tasks, those with no parent_id, on
    ''' the phase.
    ''' </summary>
    Public Shared Function gf_SetPhaseTaskBudHours(ByVal phaseid As Guid) As Int16

        'Update the tasks budget hours for the phase
        Dim conn As New SqlClient.SqlConnection(New SQLNative().ConnectionString)
        Dim cmd1 As SqlClient.SqlCommand

        Try
            If conn.State <> ConnectionState.Open Then
                conn.Open()
            End If
            cmd1 = conn.CreateCommand()
            With cmd1
                ' Only top-level tasks are summed, so subtask hours do not count twice under their
                ' parents. With no such tasks SUM returns NULL and the column becomes NULL.
                .CommandText = "update project_phase set clc_tasks_budget_hours = (select SUM(ISNULL(project_task.budget_hours,0)) from project_task where project_task.phase_id=@phase_id and project_task.parent_id is null) where project_phase_id= @phase_id"
                .CommandType = CommandType.Text
                .Transaction = Nothing
                .Parameters.Clear()

                .Parameters.Add(New SqlClient.SqlParameter("@phase_id", SqlDbType.UniqueIdentifier)).Value = phaseid

            End With
            ' Returns the number of rows updated, 1 when the phase exists and 0 otherwise.
            Return cmd1.ExecuteNonQuery
        Finally
            If conn Is Nothing = False Then
                conn.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Recalculates a phase's completed and estimated task percentages from its leaf tasks, then
    ''' propagates averages up through its ancestor phases.
    ''' </summary>
    Public Shared Function fp_CalcProgress(pPhaseId As String) As Boolean
        pPhaseId = Replace(pPhaseId, "'", "''")
        Dim dt As New DataTable
        ' Completed tasks get PCE 0, so their progress is counted only through their full budget
        ' hours below. For other tasks, PCE is the hours earned so far: estimated percent times
        ' budget hours.
        Dim sSql As String = "SELECT ISNULL(status, '') As status, ISNULL(budget_hours, 0) As budget_hours, parent_id, CASE WHEN status = 'Completed' THEN 0 ELSE ISNULL(percent_complete_estimated, 0) * ISNULL(budget_hours, 0) END As PCE, ISNULL(node_has_children, 0) AS node_has_children From Project_Task Where phase_id ='" & pPhaseId & "'"
        Dim connection1 As SqlClient.SqlConnection = HttpContext.Current.Session("cnGlobal")
        dt = gf_GetDataTable2(connection1, sSql)
        ' Only leaf tasks (node_has_children = 0) are counted, so parent tasks do not add their
        ' children's hours a second time. Compute returns DBNull when no row matches, and its
        ' ToString is empty, hence the fallback to 0.
        Dim strRes As String = dt.Compute("SUM(budget_hours)", "node_has_children = 0").ToString
        Dim dToCompare As Decimal = CDec(If(strRes <> String.Empty, strRes, 0))

        ' With no leaf budget hours there is nothing to divide by, so both percentages are set to
        ' 0 and the parent is still recalculated.
        If dToCompare = 0 Then
            sSql = "update project_phase set clc_tasks_percent = 0 ,clc_tasks_percent_estimated = 0  where project_phase_id = '" & pPhaseId & "'"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sSql)

            sSql = "SELECT parent_id FROM project_phase WHERE project_phase_id = '" & pPhaseId & "'"
            strRes = gf_ExecuteQueryScalar(sSql, HttpContext.Current.Session("cnGlobal"))

            ' An empty result means the phase has no parent, which ends the propagation.
            If strRes <> String.Empty Then
                updateParentProgress(strRes)
            End If
            Return True
        Else
            ' Completed leaf tasks count with their full budget hours toward the estimated
            ' progress.
            strRes = dt.Compute("SUM(budget_hours)", "status='Completed' AND PCE = 0 AND node_has_children = 0").ToString
            Dim dCompleted As Decimal = CDec(If(strRes <> String.Empty, strRes, 0))

            ' Example: leaf tasks A (10 h, Completed), B (20 h, 50% estimated) and C (10 h, 0%)
            ' give dToCompare 40, completed hours 10 and PCE 10.
            strRes = dt.Compute("SUM(PCE)", "PCE > 0 AND node_has_children = 0").ToString
            Dim dPCE As Decimal = CDec(If(strRes <> String.Empty, strRes, 0))

            ' Estimated progress is (completed hours + earned hours) / total, which for the
            ' example is (10 + 10) / 40 = 0.5.
            dPCE = dCompleted + dPCE
            dPCE = dPCE / dToCompare

            ' Completed progress counts only finished tasks: 10 / 40 = 0.25 in the example.
            strRes = dt.Compute("SUM(budget_hours)", "status='Completed' AND node_has_children = 0").ToString
            dCompleted = CDec(If(strRes <> String.Empty, strRes, 0))

            dCompleted = dCompleted / dToCompare

            ' Percentages are stored as fractions between 0 and 1, not as 0 to 100.
            sSql = "update project_phase set clc_tasks_percent = " & dCompleted & ", clc_tasks_percent_estimated = " & dPCE & "  where project_phase_id = '" & pPhaseId & "'"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sSql)

            sSql = "SELECT parent_id FROM project_phase WHERE project_phase_id = '" & pPhaseId & "'"
            strRes = gf_ExecuteQueryScalar(sSql, HttpContext.Current.Session("cnGlobal"))

            If strRes <> String.Empty Then
                updateParentProgress(strRes)
            End If

            Return True
        End If
    End Function

    ''' <summary>
    ''' Renumbers invoice_sort_order and node_level for every phase of a project in depth-first
    ''' order, each sibling group taken by sort_order, then writes each row back.
    ''' </summary>
    Public Shared Sub fp_UpdateSortOrder(pProjectId As String)
        Dim i As Int32
        Try
            pProjectId = Replace(pProjectId, "'", "''")
            Dim dtPhases As New DataTable
            Dim sSQL As String
            Dim dtTempPhases As DataRow()
            sSQL = "SELECT * FROM project_phase WHERE project_id = '" & pProjectId & "'"
            dtPhases = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), sSQL)
            If dtPhases Is Nothing OrElse dtPhases.Rows.Count = 0 Then Exit Sub
            ' Only phases with parent_id NULL are treated as roots here. Phases reached from no
            ' root keep the values they were loaded with.
            Dim drArrParents As DataRow() = dtPhases.Select("parent_id IS NULL", "sort_order")
            If drArrParents.Length > 0 Then
                For Each dr As DataRow In drArrParents
                    i += 1
                    ' Numbering is a pre-order walk starting at 1. For example, root R1 with child
                    ' C1, grandchild G1 and a second root R2 gives R1=1 (level 0), C1=2 (1), G1=3
                    ' (2) and R2=4 (0).
                    dtPhases.Select("project_phase_id = '" & dr("project_phase_id").ToString & "'")(0)("invoice_sort_order") = i
                    dtPhases.Select("project_phase_id = '" & dr("project_phase_id").ToString & "'")(0)("node_level") = 0
                    'Get its children
                    dtTempPhases = dtPhases.Select("parent_id = '" & dr("project_phase_id").ToString & "'", "sort_order")
                    If dtTempPhases.Length > 0 Then
                        ' For Each evaluates its collection once, so reassigning dtTempPhases
                        ' inside the loop to the grandchildren does not change which children this
                        ' loop visits.
                        For Each mrDr As DataRow In dtTempPhases
                            i += 1
                            dtPhases.Select("project_phase_id = '" & mrDr("project_phase_id").ToString & "'")(0)("invoice_sort_order") = i
                            dtPhases.Select("project_phase_id = '" & mrDr("project_phase_id").ToString & "'")(0)("node_level") = 1
                            'Get its children
                            dtTempPhases = dtPhases.Select("parent_id = '" & mrDr("project_phase_id").ToString & "'", "sort_order")
                            If dtTempPhases.Length > 0 Then
                                ' The counter i is passed ByRef, so numbers handed out in deeper
                                ' levels carry on here for the next child.
                                Call fp_UpdateChildSortOrder(dtPhases, dtTempPhases, mrDr("project_phase_id").ToString, i, 1)
                            End If
                        Next
                    End If
                Next
                ' All loaded rows are written back one UPDATE at a time after the in-memory walk
                ' has finished.
                For Each dr As DataRow In dtPhases.Rows
                    sSQL = "UPDATE project_phase SET invoice_sort_order = " & dr("invoice_sort_order").ToString & ", node_level = " & dr("node_level").ToString & " WHERE project_phase_id = '" & dr("project_phase_id").ToString & "'"
                    gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sSQL)
                Next
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Numbers dChildRows and, recursively, their descendants. k is shared ByRef with the caller so
    ''' numbering stays continuous. pNodeLevel is the parent's level.
    ''' </summary>
    Private Shared Sub fp_UpdateChildSortOrder(ByRef dtTemp As DataTable, dChildRows As DataRow(), pPhaseId As String, ByRef k As Int32, pNodeLevel As Int32)
        Try
            If dChildRows.Length > 0 Then
                ' Children sit one level below the parent. Called from fp_UpdateSortOrder with
                ' level 1, it writes level 2 for grandchildren.
                pNodeLevel += 1
                For Each mrDr As DataRow In dChildRows
                    k += 1
                    dtTemp.Select("project_phase_id = '" & mrDr("project_phase_id").ToString & "'")(0)("invoice_sort_order") = k
                    dtTemp.Select("project_phase_id = '" & mrDr("project_phase_id").ToString & "'")(0)("node_level") = pNodeLevel
                    'Get its children
                    dChildRows = dtTemp.Select("parent_id = '" & mrDr("project_phase_id").ToString & "'", "sort_order")
                    ' Recurses with this row's children. As in the caller, reassigning dChildRows
                    ' does not affect the running For Each.
                    If dChildRows.Length > 0 Then fp_UpdateChildSortOrder(dtTemp, dChildRows, mrDr("project_phase_id").ToString, k, pNodeLevel)
                Next
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Deletes a phase, its phases down to three levels below it, and their tasks and job codes,
    ''' then clears node_has_children on the parent if it has no children left. Returns True, or
    ''' False on any exception.
    ''' </summary>
    Public Function delete_PhasesTasksCodes(pPhaseId As String)
        Dim objProjPhase As New project_phase
        Dim objProjTast As New project_task
        Dim objProjPhaseJC As New project_phase_job_code
        Try
            pPhaseId = Replace(pPhaseId, "'", "''")
            ' The nested subqueries select the phase itself plus its children, grandchildren and
            ' great-grandchildren, four levels in all, together with each one's parent_id.
            Dim sSQL As String = "SELECT project_phase_id, parent_id FROM project_phase WHERE project_phase_id IN( SELECT project_phase_id FROM project_phase WHERE project_phase_id IN ( select project_phase_id from project_phase WHERE project_phase_id = '" & pPhaseId & "' OR parent_id = '" & pPhaseId & "') OR parent_id IN (select project_phase_id from project_phase WHERE project_phase_id = '" & pPhaseId & "' OR parent_id = '" & pPhaseId & "') OR parent_id IN (SELECT project_phase_id FROM project_phase WHERE project_phase_id IN ( select project_phase_id from project_phase WHERE project_phase_id = '" & pPhaseId & "'  OR parent_id = '" & pPhaseId & "') OR parent_id IN (select project_phase_id from project_phase WHERE project_phase_id = '" & pPhaseId & "'  OR parent_id = '" & pPhaseId & "')))"
            Dim DTTempPhases As New DataTable
            Dim connection1 As SqlClient.SqlConnection = HttpContext.Current.Session("cnGlobal")
            DTTempPhases = gf_GetDataTable2(connection1, sSQL)
            If Not DTTempPhases Is Nothing AndAlso DTTempPhases.Rows.Count > 0 Then
                ' Each phase is deleted with pUpdateSort False, so the project's invoice order is
                ' not renumbered here. The caller must run fp_UpdateSortOrder if that is needed.
                For Each mrDr As DataRow In DTTempPhases.Rows
                    'Delete phases
                    objProjPhase.Delete_project_phase(mrDr("project_phase_id"), False)
                    'Delete Tasks
                    objProjTast.Delete_project_phase_tasks(mrDr("project_phase_id"))
                    'Delete Job Codes
                    objProjPhaseJC.Delete_project_phase_job_code_By_PhaseID(mrDr("project_phase_id"), Guid.Empty, False)
                Next
                'Update node_has_children flag
                If DTTempPhases.Select("project_phase_id = '" & pPhaseId & "' AND parent_id IS NOT NULL").Length > 0 Then
                    ' The parent of the deleted phase comes from the row read before deletion. The
                    ' count runs after the deletes, so it sees only the siblings that remain.
                    sSQL = "SELECT COUNT(*) FROM project_phase WHERE parent_id = '" & DTTempPhases.Select("project_phase_id = '" & pPhaseId & "'")(0).Item("parent_id").ToString & "'"
                    ' When no child remains, node_has_children on the former parent is set to NULL
                    ' rather than 0.
                    If gf_ExecuteQueryScalar(sSQL, HttpContext.Current.Session("cnGlobal")) = "0" Then
                        sSQL = "UPDATE project_phase SET node_has_children = NULL WHERE project_phase_id = '" & DTTempPhases.Select("project_phase_id = '" & pPhaseId & "'")(0).Item("parent_id").ToString & "'"
                        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sSQL)
                    End If
                End If
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Returns True when any time_expense slip references the phase or its phases down to three
    ''' levels below it; a count of zero falls through to the Boolean default, False.
    ''' </summary>
    Public Shared Function validateIfPhasehasSlips(pPhaseId As String) As Boolean
        Dim iCount As String
        Try
            pPhaseId = Replace(pPhaseId, "'", "''")
            ' Uses the same four-level selection of phases as delete_PhasesTasksCodes, so the
            ' check covers the same phases that deletion would remove.
            Dim sSQL As String = "select count(phase_id) from time_expense where phase_id in(" & _
            "SELECT project_phase_id FROM project_phase WHERE project_phase_id IN( SELECT project_phase_id FROM project_phase " & _
            "WHERE project_phase_id IN ( select project_phase_id from project_phase WHERE project_phase_id = '" & pPhaseId & "' OR parent_id = '" & pPhaseId & "') " & _
            "OR parent_id IN (select project_phase_id from project_phase WHERE project_phase_id = '" & pPhaseId & "' OR parent_id = '" & pPhaseId & "') " & _
            "OR parent_id IN (SELECT project_phase_id FROM project_phase WHERE project_phase_id IN ( select project_phase_id from project_phase " & _
            "WHERE project_phase_id = '" & pPhaseId & "'  OR parent_id = '" & pPhaseId & "') OR parent_id IN " & _
            "(select project_phase_id from project_phase WHERE project_phase_id = '" & pPhaseId & "'  OR parent_id = '" & pPhaseId & "'))))"
            iCount = gf_ExecuteQueryScalar(sSQL, HttpContext.Current.Session("cnGlobal"))
            ' COUNT always returns a row, so an empty result means the query failed.
            If iCount = "" Then
                Throw New Exception("The slips of the phase could not be counted.")
            End If
            If CInt(iCount) > 0 Then
                Return True
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Sets a phase's completed and estimated percentages to the plain average of its direct
    ''' children's values, then repeats for each ancestor until it reaches a root.
    ''' </summary>
    Private Shared Function updateParentProgress(pPhaseId As String)
        Dim sSql As String
        Dim dr As SqlClient.SqlDataReader
        Dim dTPercent, dTEstimated As Decimal
        Dim sqlToolImp As New SQLNative
        Try
            ' The average is not weighted by hours. For example, children at 0.25 and 0.75 give
            ' the parent 0.5.
            sSql = "SELECT SUM(ISNULL(clc_tasks_percent, 0)) AS TPercent, SUM(ISNULL(clc_tasks_percent_estimated, 0)) AS TEstimated, COUNT(project_phase_id) AS CCount FROM project_phase WHERE parent_id = '" & pPhaseId & "'"
            dr = sqlToolImp.ExecuteSqlReader(sSql)
            If dr.HasRows Then
                While dr.Read
                    ' With no children the counts stay 0 and the Decimal defaults of 0 are
                    ' written, which also avoids a division by zero.
                    If dr("CCount") > 0 Then
                        dTPercent = dr("TPercent") / dr("CCount")
                    End If
                    If dr("CCount") > 0 Then
                        dTEstimated = dr("TEstimated") / dr("CCount")
                    End If
                End While
            End If
            dr.Close()

            ' The averages are written before moving up, so the next level's query already sees
            ' this phase's new value.
            sSql = "update project_phase set clc_tasks_percent = " & dTPercent & ", clc_tasks_percent_estimated = " & dTEstimated & "  where project_phase_id = '" & pPhaseId & "'"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sSql)
            sSql = "SELECT parent_id FROM project_phase WHERE project_phase_id = '" & pPhaseId & "'"
            ' pPhaseId is reused to hold the parent id, and an empty result stops the recursion at
            ' a root.
            pPhaseId = gf_ExecuteQueryScalar(sSql, HttpContext.Current.Session("cnGlobal"))
            If pPhaseId <> String.Empty Then
                updateParentProgress(pPhaseId)
            End If
        Catch ex As Exception
            If dr IsNot Nothing AndAlso dr.IsClosed = False Then
                dr.Close()
            End If
            Throw
        End Try
    End Function

    Public Enum Phases
        All = 0
        GrandParents = 1
        Parents = 2
        Children = 3
    End Enum

#Region "Properties"
    '' public properties
    Public Property project_phase_id As System.Guid
    Public Property flag_active As System.Nullable(Of Int16)
    Public Property hourly_fee As System.Nullable(Of System.Double)
    Public Property flag_hourly_cap As System.Nullable(Of Int16)
    Public Property flag_hourly_fee As System.Nullable(Of Int16)
    Public Property phase_name As System.String
    Public Property project_id As System.Guid
    Public Property flag_show_on_invoice As System.Nullable(Of Int16)
    Public Property sort_order As System.Nullable(Of Int16)
    Public Property shuffle As System.Nullable(Of Int16)
    Public Property phase_type As System.String
    Public Property ol_client_id As System.Nullable(Of Int16)
    ''' <summary>
    ''' Guid.Empty means no parent here, because fp_AssignRow and the insert and update methods test
    ''' it against Nothing.
    ''' </summary>
    Public Property parent_id As System.Guid
    Public Property pref_phase_id As System.Guid
    Public Property flag_tasks_loaded As System.Nullable(Of Int16)
    Public Property budget_fees_hourly As System.Nullable(Of System.Double)
    Public Property budget_fees_fixed As System.Nullable(Of System.Double)
    Public Property budget_hours As System.Nullable(Of System.Double)
    Public Property clc_actual_fees_total As System.Nullable(Of System.Double)
    Public Property clc_actual_hours As System.Nullable(Of System.Double)
    Public Property clc_budget_hours As System.Nullable(Of System.Double)
    Public Property clc_variance_hours As System.Nullable(Of System.Double)
    Public Property clc_variance_fees_total As System.Nullable(Of System.Double)
    Public Property clc_budget_fees_fixed As System.Nullable(Of System.Double)
    Public Property node_expanded As System.Nullable(Of Int16)
    Public Property node_last_child As System.Nullable(Of Int16)
    Public Property node_has_children As System.Nullable(Of Int16)
    Public Property node_is_parent As System.Nullable(Of Int16)
    Public Property clc_actual_percent As System.Nullable(Of System.Double)
    Public Property clc_actual_rate As System.Nullable(Of System.Double)
    Public Property clc_budget_fees_hourly As System.Nullable(Of System.Double)
    Public Property clc_budget_percent As System.Nullable(Of System.Double)
    Public Property clc_invoiced_fees_fixed As System.Nullable(Of System.Double)
    Public Property clc_invoiced_fees_hourly As System.Nullable(Of System.Double)
    Public Property clc_invoiced_fees_remaining As System.Nullable(Of System.Double)
    Public Property clc_invoiced_percent As System.Nullable(Of System.Double)
    Public Property clc_budget_rate As System.Nullable(Of System.Double)
    Public Property clc_node_symbol As System.String
    Public Property clc_node_type As System.Nullable(Of Int16)
    Public Property clc_budget_fees_total As System.Nullable(Of System.Double)
    Public Property budget_percent As System.Nullable(Of System.Double)
    Public Property budget_rate As System.Nullable(Of System.Double)
    Public Property invoice_bill_percent As System.Nullable(Of System.Double)
    Public Property invoice_bill_fees As System.Nullable(Of System.Double)
    Public Property clc_invoiced_fees_remaining_t As System.Nullable(Of System.Double)
    Public Property clc_invoice_bill_fees As System.Nullable(Of System.Double)
    Public Property clc_invoice_bill_percent As System.Nullable(Of System.Double)
    Public Property node_expanded_for_billing As System.Nullable(Of Int16)
    Public Property clc_qv_cost As System.Nullable(Of System.Double)
    Public Property clc_qv_remaining As System.Nullable(Of System.Double)
    Public Property clc_qv_billed As System.Nullable(Of System.Double)
    Public Property clc_actual_hours_cap As System.Nullable(Of System.Double)
    Public Property clc_tasks_actual_hours As System.Nullable(Of System.Double)
    Public Property clc_tasks_budget_hours As System.Nullable(Of System.Double)
    Public Property clc_tasks_percent As System.Nullable(Of System.Double)
    Public Property clc_actual_fees_total_cap As System.Nullable(Of System.Double)
    Public Property clc_budget_percent_fixed As System.Nullable(Of System.Double)
    Public Property clc_quickview_bars As System.String
    Public Property clc_expenses As System.Nullable(Of System.Double)
    Public Property clc_t_bdgt_hrs_compl_tsks As System.Nullable(Of System.Double)
    Public Property invoiced_amount_matrix As System.Nullable(Of System.Double)
    Public Property invoiced_amount_time As System.Nullable(Of System.Double)
    Public Property clc_actual_percent_cap As System.Nullable(Of System.Double)
    Public Property qblinkid As System.String
    ''' <summary>
    ''' Holds the path-style name built by gf_UpdatePhaseNames, such as "Design:Review".
    ''' </summary>
    Public Property clc_display_phasename As System.String
    Public Property clc_actual_fees_cap_hrly As System.Nullable(Of System.Double)
    Public Property clc_actual_hours_cap_hrly As System.Nullable(Of System.Double)
    Public Property clc_actual_percent_cap_hrly As System.Nullable(Of System.Double)
    Public Property parent_id_copy As System.Nullable(Of Int16)
    Public Property clc_expenses_reimb As System.Nullable(Of System.Double)
    Public Property clc_invoiced_fees_add As System.Nullable(Of System.Double)
    Public Property modify_date As System.Nullable(Of System.Double)
    ''' <summary>
    ''' Rewritten for every phase of the project by fp_UpdateSortOrder, so a value set here lasts
    ''' only until the next renumbering.
    ''' </summary>
    Public Property invoice_sort_order As System.Nullable(Of Int16)
    Public Property node_level As System.Nullable(Of Int16)
    Public Property start_date As System.Nullable(Of Date)
    Public Property end_date As System.Nullable(Of Date)
    '' private members
    Private _ds_project_phase As System.Data.DataSet
    ''' <summary>
    ''' Set anew by each Insert or Update call, together with the data set and the command builder.
    ''' </summary>
    Private _da_project_phase As System.Data.SqlClient.SqlDataAdapter
    ''' <summary>
    ''' Generates the INSERT and UPDATE commands that _da_project_phase.Update needs from the
    ''' adapter's SELECT, so it must be created on the same adapter before Update runs.
    ''' </summary>
    Private _cmdBuilder As System.Data.SqlClient.SqlCommandBuilder
#End Region


#Region "Constructor"
    Public Sub New()
    End Sub
#End Region

#Region "New Functions"
    ''' <summary>
    ''' Insert project_phase
    ''' </summary>
    ''' <remarks>
    ''' date and time: 8/11/2015 6:39:11 AM
    ''' </remarks>

    Public Function Insert_project_phase(Optional pIsLastPhase As Boolean = True) As Boolean
        ' The WHERE 1=2 query returns no rows but loads the table schema, so a new row has every
        ' column and the command builder can generate the INSERT.
        _da_project_phase = New System.Data.SqlClient.SqlDataAdapter("SELECT * FROM project_phase WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), System.Data.SqlClient.SqlConnection))
        _ds_project_phase = New DataSet
        _da_project_phase.Fill(_ds_project_phase)
        _cmdBuilder = New System.Data.SqlClient.SqlCommandBuilder(_da_project_phase)

        ' Create a new row.   
        Dim myRow As DataRow = _ds_project_phase.Tables(0).NewRow
        myRow.BeginEdit()
        fp_AssignRow(myRow)
        myRow.EndEdit()

        '' Add the row to the rows collection.            
        _ds_project_phase.Tables(0).Rows.Add(myRow)

        ' The display name and sort order are fixed after the row is saved, because both routines
        ' read it back from the database.
        _da_project_phase.Update(_ds_project_phase)
        ' Only child phases get the parent-prefixed name here; pGoUp True skips rewriting
        ' descendants, since a new phase has none.
        If parent_id <> Nothing Then
            gf_UpdatePhaseNames("", "", project_phase_id.ToString, True)
        End If
        ' pIsLastPhase lets a batch of inserts pass False and renumber the project only once, on
        ' the last insert.
        If pIsLastPhase Then
            fp_UpdateSortOrder(project_id.ToString)
        End If

        Return True

    End Function


    ''' <summary>
    ''' Update project_phase: loads the row whose project_phase_id is p_id and writes back the
    ''' properties that hold a value, as Insert_project_phase writes them. pUpdateSort renumbers
    ''' the project's phases afterwards, like Delete_project_phase's. False when no row matches.
    ''' </summary>
    Public Function Update_project_phase(ByVal p_id As System.Guid, Optional pUpdateSort As Boolean = True) As Boolean
        ' The row is selected by key through a parameter, so the command builder can generate an
        ' UPDATE for this one row.
        Dim cmdSelect As New System.Data.SqlClient.SqlCommand("SELECT * FROM project_phase WHERE project_phase_id = @project_phase_id;", CType(HttpContext.Current.Session("cnGlobal"), System.Data.SqlClient.SqlConnection))
        cmdSelect.Parameters.Add("@project_phase_id", SqlDbType.UniqueIdentifier).Value = p_id
        _da_project_phase = New System.Data.SqlClient.SqlDataAdapter(cmdSelect)
        _ds_project_phase = New DataSet
        _da_project_phase.Fill(_ds_project_phase)
        _cmdBuilder = New System.Data.SqlClient.SqlCommandBuilder(_da_project_phase)
        If _ds_project_phase.Tables(0).Rows.Count = 0 Then
            Return False
        End If

        Dim myRow As DataRow = _ds_project_phase.Tables(0).Rows(0)
        myRow.BeginEdit()
        fp_AssignRow(myRow)
        myRow.EndEdit()

        _da_project_phase.Update(_ds_project_phase)
        If parent_id <> Nothing Then
            gf_UpdatePhaseNames("", "", p_id.ToString, True)
        End If
        If pUpdateSort Then
            ' The project id is read from the saved row, because the project_id property may have
            ' been left empty for an update.
            fp_UpdateSortOrder(myRow("project_id").ToString)
        End If

        Return True

    End Function

    ''' <summary>
    ''' Copies each property that holds a value into the row; properties without a value leave the
    ''' row's column unchanged. On update this means a column cannot be cleared to NULL through
    ''' these properties.
    ''' </summary>
    Private Sub fp_AssignRow(ByVal myRow As DataRow)
        ' Assign values to the row.         
        If project_phase_id <> Nothing Then
            ' A Guid compared with Nothing tests against Guid.Empty, so an empty id is not
            ' written.
            myRow("project_phase_id") = project_phase_id
        End If


        If flag_active.HasValue = True Then
            myRow("flag_active") = flag_active
        End If


        If hourly_fee.HasValue = True Then
            myRow("hourly_fee") = hourly_fee
        End If


        If flag_hourly_cap.HasValue = True Then
            myRow("flag_hourly_cap") = flag_hourly_cap
        End If


        If flag_hourly_fee.HasValue = True Then
            myRow("flag_hourly_fee") = flag_hourly_fee
        End If


        ' In Visual Basic an empty string equals Nothing, so an empty phase_name is also skipped,
        ' and on update the stored name is kept.
        If phase_name <> Nothing Then
            myRow("phase_name") = phase_name
        End If


        If project_id <> Nothing Then
            myRow("project_id") = project_id
        End If


        If flag_show_on_invoice.HasValue = True Then
            myRow("flag_show_on_invoice") = flag_show_on_invoice
        End If


        If sort_order.HasValue = True Then
            myRow("sort_order") = sort_order
        End If


        If shuffle.HasValue = True Then
            myRow("shuffle") = shuffle
        End If


        If phase_type <> Nothing Then
            myRow("phase_type") = phase_type
        End If


        If ol_client_id.HasValue = True Then
            myRow("ol_client_id") = ol_client_id
        End If


        If parent_id <> Nothing Then
            myRow("parent_id") = parent_id
        End If


        If pref_phase_id <> Nothing Then
            myRow("pref_phase_id") = pref_phase_id
        End If


        If flag_tasks_loaded.HasValue = True Then
            myRow("flag_tasks_loaded") = flag_tasks_loaded
        End If


        If budget_fees_hourly.HasValue = True Then
            myRow("budget_fees_hourly") = budget_fees_hourly
        End If


        If budget_fees_fixed.HasValue = True Then
            myRow("budget_fees_fixed") = budget_fees_fixed
        End If


        If budget_hours.HasValue = True Then
            myRow("budget_hours") = budget_hours
        End If


        If clc_actual_fees_total.HasValue = True Then
            myRow("clc_actual_fees_total") = clc_actual_fees_total
        End If


        If clc_actual_hours.HasValue = True Then
            myRow("clc_actual_hours") = clc_actual_hours
        End If


        If clc_budget_hours.HasValue = True Then
            myRow("clc_budget_hours") = clc_budget_hours
        End If


        If clc_variance_hours.HasValue = True Then
            myRow("clc_variance_hours") = clc_variance_hours
        End If


        If clc_variance_fees_total.HasValue = True Then
            myRow("clc_variance_fees_total") = clc_variance_fees_total
        End If


        If clc_budget_fees_fixed.HasValue = True Then
            myRow("clc_budget_fees_fixed") = clc_budget_fees_fixed
        End If


        If node_expanded.HasValue = True Then
            myRow("node_expanded") = node_expanded
        End If


        If node_last_child.HasValue = True Then
            myRow("node_last_child") = node_last_child
        End If


        If node_has_children.HasValue = True Then
            myRow("node_has_children") = node_has_children
        End If


        If node_is_parent.HasValue = True Then
            myRow("node_is_parent") = node_is_parent
        End If


        If clc_actual_percent.HasValue = True Then
            myRow("clc_actual_percent") = clc_actual_percent
        End If


        If clc_actual_rate.HasValue = True Then
            myRow("clc_actual_rate") = clc_actual_rate
        End If


        If clc_budget_fees_hourly.HasValue = True Then
            myRow("clc_budget_fees_hourly") = clc_budget_fees_hourly
        End If


        If clc_budget_percent.HasValue = True Then
            myRow("clc_budget_percent") = clc_budget_percent
        End If


        If clc_invoiced_fees_fixed.HasValue = True Then
            myRow("clc_invoiced_fees_fixed") = clc_invoiced_fees_fixed
        End If


        If clc_invoiced_fees_hourly.HasValue = True Then
            myRow("clc_invoiced_fees_hourly") = clc_invoiced_fees_hourly
        End If


        If clc_invoiced_fees_remaining.HasValue = True Then
            myRow("clc_invoiced_fees_remaining") = clc_invoiced_fees_remaining
        End If


        If clc_invoiced_percent.HasValue = True Then
            myRow("clc_invoiced_percent") = clc_invoiced_percent
        End If


        If clc_budget_rate.HasValue = True Then
            myRow("clc_budget_rate") = clc_budget_rate
        End If


        If clc_node_symbol <> Nothing Then
            myRow("clc_node_symbol") = clc_node_symbol
        End If


        If clc_node_type.HasValue = True Then
            myRow("clc_node_type") = clc_node_type
        End If


        If clc_budget_fees_total.HasValue = True Then
            myRow("clc_budget_fees_total") = clc_budget_fees_total
        End If


        If budget_percent.HasValue = True Then
            myRow("budget_percent") = budget_percent
        End If


        If budget_rate.HasValue = True Then
            myRow("budget_rate") = budget_rate
        End If


        If invoice_bill_percent.HasValue = True Then
            myRow("invoice_bill_percent") = invoice_bill_percent
        End If


        If invoice_bill_fees.HasValue = True Then
            myRow("invoice_bill_fees") = invoice_bill_fees
        End If


        If clc_invoiced_fees_remaining_t.HasValue = True Then
            myRow("clc_invoiced_fees_remaining_t") = clc_invoiced_fees_remaining_t
        End If


        If clc_invoice_bill_fees.HasValue = True Then
            myRow("clc_invoice_bill_fees") = clc_invoice_bill_fees
        End If


        If clc_invoice_bill_percent.HasValue = True Then
            myRow("clc_invoice_bill_percent") = clc_invoice_bill_percent
        End If


        If node_expanded_for_billing.HasValue = True Then
            myRow("node_expanded_for_billing") = node_expanded_for_billing
        End If


        If clc_qv_cost.HasValue = True Then
            myRow("clc_qv_cost") = clc_qv_cost
        End If


        If clc_qv_remaining.HasValue = True Then
            myRow("clc_qv_remaining") = clc_qv_remaining
        End If


        If clc_qv_billed.HasValue = True Then
            myRow("clc_qv_billed") = clc_qv_billed
        End If


        If clc_actual_hours_cap.HasValue = True Then
            myRow("clc_actual_hours_cap") = clc_actual_hours_cap
        End If


        If clc_tasks_actual_hours.HasValue = True Then
            myRow("clc_tasks_actual_hours") = clc_tasks_actual_hours
        End If


        If clc_tasks_budget_hours.HasValue = True Then
            myRow("clc_tasks_budget_hours") = clc_tasks_budget_hours
        End If


        If clc_tasks_percent.HasValue = True Then
            myRow("clc_tasks_percent") = clc_tasks_percent
        End If


        If clc_actual_fees_total_cap.HasValue = True Then
            myRow("clc_actual_fees_total_cap") = clc_actual_fees_total_cap
        End If


        If clc_budget_percent_fixed.HasValue = True Then
            myRow("clc_budget_percent_fixed") = clc_budget_percent_fixed
        End If


        If clc_quickview_bars <> Nothing Then
            myRow("clc_quickview_bars") = clc_quickview_bars
        End If


        If clc_expenses.HasValue = True Then
            myRow("clc_expenses") = clc_expenses
        End If


        If clc_t_bdgt_hrs_compl_tsks.HasValue = True Then
            myRow("clc_t_bdgt_hrs_compl_tsks") = clc_t_bdgt_hrs_compl_tsks
        End If


        If invoiced_amount_matrix.HasValue = True Then
            myRow("invoiced_amount_matrix") = invoiced_amount_matrix
        End If


        If invoiced_amount_time.HasValue = True Then
            myRow("invoiced_amount_time") = invoiced_amount_time
        End If


        If clc_actual_percent_cap.HasValue = True Then
            myRow("clc_actual_percent_cap") = clc_actual_percent_cap
        End If


        If qblinkid <> Nothing Then
            myRow("qblinkid") = qblinkid
        End If


        If clc_display_phasename <> Nothing Then
            myRow("clc_display_phasename") = clc_display_phasename
        End If


        If clc_actual_fees_cap_hrly.HasValue = True Then
            myRow("clc_actual_fees_cap_hrly") = clc_actual_fees_cap_hrly
        End If


        If clc_actual_hours_cap_hrly.HasValue = True Then
            myRow("clc_actual_hours_cap_hrly") = clc_actual_hours_cap_hrly
        End If


        If clc_actual_percent_cap_hrly.HasValue = True Then
            myRow("clc_actual_percent_cap_hrly") = clc_actual_percent_cap_hrly
        End If


        If parent_id_copy.HasValue = True Then
            myRow("parent_id_copy") = parent_id_copy
        End If


        If clc_expenses_reimb.HasValue = True Then
            myRow("clc_expenses_reimb") = clc_expenses_reimb
        End If


        If clc_invoiced_fees_add.HasValue = True Then
            myRow("clc_invoiced_fees_add") = clc_invoiced_fees_add
        End If


        If modify_date.HasValue = True Then
            myRow("modify_date") = modify_date
        End If


        If invoice_sort_order.HasValue = True Then
            myRow("invoice_sort_order") = invoice_sort_order
        End If


        If node_level.HasValue = True Then
            myRow("node_level") = node_level
        End If


        If start_date.HasValue = True Then
            myRow("start_date") = start_date
        End If


        If end_date.HasValue = True Then
            myRow("end_date") = end_date
        End If

    End Sub


    ''' <summary>
    ''' Delete project_phase
    ''' </summary>
    ''' <remarks>
    ''' date and time: 8/11/2015 6:39:11 AM
    ''' </remarks>

    Public Function Delete_project_phase(ByVal p_id As System.Guid, Optional pUpdateSort As Boolean = True) As Integer
        ' Returns 0 when the phase does not exist; otherwise returns the result of the delete
        ' converted to Integer.
        Dim dbSQL As New SQLNative
        Dim strResult As String
        Dim projectIdForPhase As String

        ' The project id is read before the row is deleted, because afterwards it could no longer
        ' be found for renumbering.
        strResult = gf_ExecuteQueryScalar("SELECT project_id from project_phase WHERE project_phase_id = '" & p_id.ToString & "'", HttpContext.Current.Session("cnGlobal"))
        If strResult = "" Then
            Return 0
        Else
            projectIdForPhase = strResult
        End If

        Dim _sSql As String = "DELETE FROM project_phase WHERE project_phase_id = '" & p_id.ToString & "';"

        strResult = dbSQL.ExecuteSql(_sSql, False)
        ' Renumbers the remaining phases of the same project unless the caller defers it, as
        ' delete_PhasesTasksCodes does.
        If pUpdateSort Then fp_UpdateSortOrder(projectIdForPhase)

        Return CInt(strResult)
    End Function

#End Region

End Class
