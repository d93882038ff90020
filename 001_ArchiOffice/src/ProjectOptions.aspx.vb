' Loads the current project's non-hourly phases with their capped time and expense totals and
' finalized invoice totals, then rolls child totals up into parent phases. The full table is kept
' in ViewState and only top-level phases are bound to the phase grid. A second routine binds the
' project's top-level job codes to a detail grid and then sets control values. Both routines take
' the project from Session("pid").
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebControl

Partial Class ProjectOptions
    Inherits Page

    Public Sub lf_fillprojectPhase()
        Try
            Dim myDataTable As DataTable, sql As String

            ' budget_fees_fixed defaults to 0, so both percentages are fractions that fall back to
            ' 0 rather than dividing by zero. For example, a budget of 10000 with 2500 invoiced
            ' and 1000 being billed gives clc_invoiced_percent 0.25 and remaining 6500.
            sql = "SELECT ISNULL(pp.node_expanded_for_billing, 0) As node_expanded_for_billing, pp.node_has_children, pp.project_phase_id, pp.parent_id, pp.phase_name, "
            sql += "pp.clc_budget_percent, ISNULL(pp.budget_fees_fixed,0) AS budget_fees_fixed, FeeExp, "
            sql += "CASE WHEN ISNULL(budget_fees_fixed,0) > 0 THEN ISNULL(IL.clc_invoiced_fees_fixed, 0)/budget_fees_fixed ELSE 0 END  As clc_invoiced_percent, "
            sql += "IL.clc_invoiced_fees_fixed, pp.invoice_bill_percent, pp.invoice_bill_fees, "
            sql += "ISNULL(pp.budget_fees_fixed, 0) - ISNULL(IL.clc_invoiced_fees_fixed, 0) - ISNULL(invoice_bill_fees, 0) "
            sql += "As clc_invoiced_fees_remaining, pp.flag_show_on_invoice, ISNULL(te.FeeExp,0) As FeeExp, "
            sql += "CASE WHEN ISNULL(budget_fees_fixed,0) > 0 THEN ISNULL(te.FeeExp,0)/budget_fees_fixed ELSE 0 END As ActPerc, "
            sql += "pp.sort_order "
            sql += "From project_phase pp "
            ' Per phase, this sums time_expense totals on job codes whose flag_cap is 1, counting
            ' slip type 1 and only reimbursable slip type 2.
            sql += "LEFT JOIN (SELECT SUM(ISNULL(total, 0)) As FeeExp, phase_id FROM time_expense "
            sql += "INNER JOIN project_job_code ON project_job_code.project_job_code_id=time_expense.job_code_id "
            sql += "WHERE isnull(project_job_code.flag_cap,0)=1 AND  ((slip_type_id = 1) OR "
            sql += "(slip_type_id = 2 AND flag_reimbursable=1)) GROUP BY phase_id) te ON pp.project_phase_id=te.phase_id LEFT JOIN "
            ' Only line items on invoices with flag_finalized = 1 count as invoiced.
            sql += "(SELECT project_phase_id, SUM(ISNULL(amount,0)) As clc_invoiced_fees_fixed FROM invoice_lineitems inner join invoice I on I.invoice_id=invoice_lineitems.invoice_id where I.flag_finalized=1 GROUP BY project_phase_id) IL "
            sql += "ON pp.project_phase_id = IL.project_phase_id "
            ' Single quotes in the session project id are doubled. Hourly-fee phases are left out,
            ' and sort_order sets the row order that the rollup loop depends on.
            sql += "Where project_id = '" & Replace(CStr(Session("pid")), "'", "''") & "' AND flag_hourly_fee <> 1 ORDER BY sort_order"

            myDataTable = project_phase.Get_Project_phases(sql)

            If Not myDataTable Is Nothing Then

                For i As Integer = myDataTable.Rows.Count - 1 To 0 Step -1
                    ' Leaf rows keep their SQL values. A row counts as a parent unless
                    ' node_has_children is DBNull, empty or "0", since concatenating with "" turns
                    ' DBNull into an empty string.
                    Dim r As DataRow = myDataTable.Rows(i)
                    'update the fields
                    If ((r("node_has_children") & "") <> "" And (r("node_has_children") & "") <> "0") Then
                        ' Sums only direct children, using their values at this point of the loop.
                        ' Rows are visited last to first, so a child's own rollup is included
                        ' when its row comes later in sort_order. Compute gives DBNull when no
                        ' child has a value, and the
                        ' IsNumeric checks below then skip it.
                        r("FeeExp") = myDataTable.Compute("SUM(FeeExp)", "parent_id = '" & r("project_phase_id").ToString & "'")
                        r("clc_invoiced_fees_fixed") = myDataTable.Compute("SUM(clc_invoiced_fees_fixed)", "parent_id = '" & r("project_phase_id").ToString & "'")

                        ' With a zero budget, the SQL's 0 percentages are left unchanged.
                        If IsNumeric(r("budget_fees_fixed")) AndAlso r("budget_fees_fixed") <> 0 Then
                            If IsNumeric(r("FeeExp")) Then
                                r("ActPerc") = r("FeeExp") / r("budget_fees_fixed")
                            End If
                            If IsNumeric(r("clc_invoiced_fees_fixed")) Then
                                r("clc_invoiced_percent") = r("clc_invoiced_fees_fixed") / r("budget_fees_fixed")
                            End If
                        End If
                        ' Remaining is rebuilt from the parent's budget minus the rolled-up
                        ' children's invoiced total minus the parent's own invoice_bill_fees. For
                        ' example, budget 20000, children invoiced 5000 + 3000 and bill fees 1000
                        ' give 11000.
                        If IsNumeric(r("budget_fees_fixed")) Then
                            r("clc_invoiced_fees_remaining") = r("budget_fees_fixed")
                        End If
                        If IsNumeric(r("clc_invoiced_fees_fixed")) Then
                            r("clc_invoiced_fees_remaining") -= r("clc_invoiced_fees_fixed")
                        End If
                        If IsNumeric(r("invoice_bill_fees")) Then
                            r("clc_invoiced_fees_remaining") -= r("invoice_bill_fees")
                        End If
                    End If
                Next

                ' The whole table, child rows included, stays in ViewState. The grid receives only
                ' the rows matching the top-level filter.
                ViewState.Add("PhaseTable", myDataTable)

                ProjectPhaseGrd.DataSource = ff_GridSource("parent_id IS NULL")
                ProjectPhaseGrd.DataBind()

            End If
        Catch ex As Exception
            ' Callers go on (a draft just made or deleted keeps its follow-up steps); the user is told.
            Alert.Show("The project phases could not be loaded.")
        End Try
    End Sub


    Private Sub fp_FillDetailGrid()
        Try
            Dim my_Table As DataTable = New DataTable, sql As String

            ' Tax flags and flag_cap are read as 0 when null. Only job codes with no parent, for
            ' this client and project, are listed.
            sql = "SELECT p.project_job_code_id, job_code_name, ISNULL(tax_slipspecific_rate, 0) As tax_slipspecific_rate, ISNULL(tax_tworates_userate1, 0) As tax_tworates_userate1, ISNULL(tax_tworates_userate2, 0) As tax_tworates_userate2, ISNULL(flag_cap,0) As flag_cap "
            sql &= "FROM project_job_code p WHERE p.ol_client_id = " & Session("gs_ol_client") & "  AND p.project_id = '" & Replace(CStr(Session("pid")), "'", "''") & "' AND p.parent_id IS NULL "
            sql &= "ORDER BY p.sort_order Asc"
            my_Table = TypeHelper.gf_GetDataTable(sql)

            gridDetails.DataSource = my_Table
            gridDetails.DataBind()

            ' Control values are set after DataBind, so the grid rows already exist when they are
            ' touched.
            fp_SetCtrlVals()
        Catch ex As Exception
            ' Errors are rethrown to the caller, unlike the phase loader, which shows an alert
            ' instead.
            Throw
        End Try
    End Sub

End Class
