' Prepares the time and expense slips of an invoice being built. It collects qualifying capped
' time slips, limits their invoiced amounts against per-phase hourly budgets or an overall time
' cap, reprices them at DSE/DPE rates or applies adjustments, marks them as draft, and works out
' fixed-fee totals with tax. getHourlyBasicSrvcs fills the Invoice's hourlyBasicSvcSQLQuery with a
' quoted ID list that the cap, rate, adjustment and draft methods paste into IN (...) clauses, so
' it has to run before them. fp_SetBillDefaults fills dtBillDefaults, which getFixedFees reads for
' tax settings. Option Strict Off lets DataRow values mix with Double and Decimal through implicit
' conversions.
Option Strict Off
Imports System.Data.SqlClient
Imports System.Web

Partial Public Class Invoice

    ''' <summary>
    ''' Parses the text as a Guid and re-emits it in hyphenated form without braces, so any input
    ''' that is not a GUID throws before it reaches the SQL text; callers add the surrounding braces
    ''' themselves.
    ''' </summary>
    Private Shared Function projectIdLiteral(ByVal projectId As String) As String
        Return New Guid(projectId).ToString("D")
    End Function

    ''' <summary>
    ''' Round-trips the value through Integer.Parse, so non-numeric text throws and a value such as
    ''' " 007" becomes "7" in the SQL.
    ''' </summary>
    Private Shared Function clientIdLiteral(ByVal clientId As String) As String
        Return Integer.Parse(clientId).ToString()
    End Function

    ''' <summary>
    ''' Reduces the invoiced amounts of the current capped slips so that, per phase flagged with an
    ''' hourly cap, what was already invoiced plus these slips does not go past the phase's hourly
    ''' fee budget.
    ''' </summary>
    Public Shared Sub applyHourlyBasicSvcCap(ByVal ol_client_id As Integer, ByVal pProjectID As String, ByVal objinv As Invoice)
        Dim sqlGetPhases As String
        Dim strProjectJobCodeIDs As String

        Dim dtPhases As New DataTable
        Dim dtTimeIDs As New DataTable

        Dim dAmount As Double
        Dim dPhaseBudget As Double
        Dim dPhaseInvoiced As Double
        Dim phaseID As Guid
        Dim rowIDs As ArrayList
        Dim currentInvoiceTotal As Double

        Dim objTE As Time_Expense
        Dim capReached As Boolean

        Dim cmdPhases As Integer
        Dim cmdIDs As Integer

        ' Returns one row per capped phase: its id, its hourly budget and the sum of its invoice
        ' line items; the COALESCE calls give 0 for a missing budget and for a phase with no line
        ' items.
        sqlGetPhases = "SELECT PP.project_phase_id, MAX(COALESCE(PP.budget_fees_hourly,0)), SUM(COALESCE(IL.amount,0)) "
        sqlGetPhases += "FROM project_phase PP LEFT JOIN invoice_lineitems IL ON PP.project_phase_id = IL.project_phase_id "
        sqlGetPhases += "WHERE PP.ol_client_id = " & ol_client_id
        sqlGetPhases += " AND PP.project_id = '{" & projectIdLiteral(pProjectID)
        sqlGetPhases += "}' AND PP.flag_hourly_cap = 1 GROUP BY PP.project_phase_id"

        dtPhases = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), sqlGetPhases)

        ' hourlyBasicSvcSQLQuery is the quoted id list from getHourlyBasicSrvcs; this query has no
        ' ORDER BY, so which slip ends up trimmed depends on the order the database returns the
        ' rows in.
        strProjectJobCodeIDs = "SELECT time_expense_id, phase_id, invoiced_amount from time_expense where time_expense_id IN (" & objinv.hourlyBasicSvcSQLQuery & ")"
        dtTimeIDs = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), strProjectJobCodeIDs)

        If Not dtPhases Is Nothing Then
            If dtPhases.Rows.Count > 0 Then

                For cmdPhases = 0 To dtPhases.Rows.Count - 1

                    'PHASE REVIEW
                    dPhaseBudget = dtPhases.Rows(cmdPhases).Item(1)
                    ' currentInvoiceTotal restarts for each phase because it only sums this
                    ' phase's slips in the current run.
                    phaseID = CType(dtPhases.Rows(cmdPhases).Item(0), Guid)
                    dPhaseInvoiced = dtPhases.Rows(cmdPhases).Item(2)
                    currentInvoiceTotal = 0
                    ' A phase that has already been invoiced up to or past its budget has every
                    ' matching slip set to 0.
                    If (dPhaseInvoiced >= dPhaseBudget) Then
                        capReached = True
                    Else
                        capReached = False
                    End If
                    'TIME REVIEW
                    For cmdIDs = 0 To dtTimeIDs.Rows.Count - 1
                        ' A new list for each slip, because ParamList tells
                        ' CreateUpdateTimeExpense which properties to write for this slip only.
                        rowIDs = New ArrayList
                        ' Every slip row is checked against every phase, so a slip is only touched
                        ' under the phase it belongs to.
                        If (CType(dtTimeIDs.Rows(cmdIDs).Item("phase_id"), Guid) = phaseID) Then
                            objTE = New Time_Expense
                            If capReached = True Then
                                objTE.invoiced_amount = 0
                                rowIDs.Add("invoiced_amount")
                            Else
                                ' Trims the first slip that would go over the budget. Example:
                                ' budget 1000, invoiced 700, slips 200, 150, 80: the 200 fits
                                ' (running total 200), 150 would leave -50 so it becomes
                                ' 1000-700-200 = 100 and the cap is marked reached, and 80 then
                                ' gets 0.
                                If (dPhaseBudget - dPhaseInvoiced - currentInvoiceTotal - dtTimeIDs.Rows(cmdIDs).Item("invoiced_amount")) < 0 Then
                                    dAmount = dPhaseBudget - dPhaseInvoiced - currentInvoiceTotal
                                    objTE.invoiced_amount = dAmount
                                    rowIDs.Add("invoiced_amount")
                                    capReached = True
                                End If
                                ' Adds the slip's original amount, not the trimmed one; once
                                ' capReached is set, the remaining slips take the zero branch.
                                currentInvoiceTotal += dtTimeIDs.Rows(cmdIDs).Item("invoiced_amount")
                            End If
                            objTE.time_expense_id = CType(dtTimeIDs.Rows(cmdIDs).Item("time_expense_id"), Guid)
                            rowIDs.Add("time_expense_id")
                            objTE.ParamList = rowIDs
                            ' Runs for every matching slip, including ones that fit under the
                            ' budget, whose ParamList holds only time_expense_id.
                            objTE.CreateUpdateTimeExpense(True, False)
                            objTE = Nothing
                        End If
                    Next
                Next
            End If
        End If
    End Sub


    ''' <summary>
    ''' Applies the invoice-wide cap (capAmount) across the current slips, counting time already
    ''' billed on capped job codes against it first.
    ''' </summary>
    Public Shared Sub applyTotalTimeCap(ByVal ol_client_id As Integer, ByVal pProjectID As String, ByVal objinv As Invoice)
        Dim sqlUpdateQuery As String
        Dim dSum As Double
        Dim dAmount As Double
        Dim capReached As Boolean
        Dim dtTimeIDs As New DataTable
        Dim dtCurrent2 As New DataTable
        Dim iTotal As Double
        Dim cmd As Integer
        Dim strProjectJobCodeIDs As String
        Dim sql As New SQLNative

        'CHECK WHAT TIME WAS ALREADY CAPED
        strProjectJobCodeIDs = "SELECT SUM(TE.invoiced_amount) As invoiced_amount FROM time_expense TE WHERE TE.ol_client_id = " & ol_client_id
        ' Counts only billed type-1 slips whose job code is not an uncapped job code of the same
        ' project, so capped codes (and codes not in project_job_code for the project) add to the
        ' used part of the cap.
        strProjectJobCodeIDs += " AND TE.project_id = '{" & projectIdLiteral(pProjectID)
        strProjectJobCodeIDs += "}' AND TE.slip_type_id = 1 AND TE.completion_image LIKE '%billed%'"
        ' The NOT IN subquery lists the project's job codes where flag_cap is null or 0.
        strProjectJobCodeIDs += " AND TE.job_code_id NOT IN (SELECT pjc.project_job_code_id FROM project_job_code pjc"
        strProjectJobCodeIDs += " WHERE pjc.project_id = TE.project_id AND (pjc.flag_cap IS NULL OR pjc.flag_cap = 0))"

        dtTimeIDs = sql.ExecuteSqlDatatable(strProjectJobCodeIDs)

        'GET ALL OTHER SLIP IDS
        strProjectJobCodeIDs = "SELECT time_expense_id, invoiced_amount from time_expense TE INNER JOIN project_phase PP ON TE.phase_id=PP.project_phase_id where time_expense_id IN (" & objinv.hourlyBasicSvcSQLQuery & ") ORDER BY flag_hourly_cap DESC, invoiced_amount"
        ' Slips from phases with flag_hourly_cap = 1 come first, then smaller amounts, so the
        ' trimming and zeroing fall on later, larger slips.
        dtCurrent2 = sql.ExecuteSqlDatatable(strProjectJobCodeIDs)

        ' iTotal is local here and hides the shared one; it is reset before use and again at the end.
        iTotal = 0
        If Not dtTimeIDs Is Nothing Then
            If dtTimeIDs.Rows.Count > 0 Then
                ' A SUM over no rows returns DBNull; concatenating with "" turns that into an
                ' empty string, so iTotal stays 0 in that case.
                If (dtTimeIDs.Rows(0).Item(0) & "") <> String.Empty Then iTotal = CType(dtTimeIDs.Rows(0).Item(0), Double)
            End If
        End If

        If iTotal >= objinv.capAmount Then
            capReached = True
        Else
            capReached = False
        End If

        For cmd = 0 To dtCurrent2.Rows.Count - 1
            sqlUpdateQuery = "UPDATE time_expense SET invoiced_amount = "
            ' dSum already includes the current row when the cap is tested, so the row that
            ' crosses the cap is the one trimmed.
            dSum += dtCurrent2.Rows(cmd).Item("invoiced_amount")
            If capReached = True Then
                sqlUpdateQuery += "0"
            Else
                ' Example: cap 1000, already billed 600, slips 100, 200, 300: dSum goes 100 and
                ' 300 (still under, no update), then 600 gives 1000-600-600 = -200, so the third
                ' slip is written as 300 - (1200 - 1000) = 100 and all later slips are written as
                ' 0.
                If (((objinv.capAmount - iTotal) - dSum) <= 0) Then
                    dAmount = CType(dtCurrent2.Rows(cmd).Item("invoiced_amount"), Double)
                    ' The new amount is the slip minus the overshoot (iTotal + dSum - capAmount);
                    ' when the total lands exactly on the cap, the overshoot is 0 and the slip
                    ' keeps its amount.
                    sqlUpdateQuery &= (dtCurrent2.Rows(cmd).Item("invoiced_amount") - ((iTotal + dSum) - objinv.capAmount))
                    capReached = True
                Else
                    ' Slips that fit under the cap are not updated; clearing the string skips the
                    ' UPDATE below.
                    sqlUpdateQuery = ""
                End If
            End If

            'UPDATE
            If sqlUpdateQuery <> "" Then
                sqlUpdateQuery += " WHERE time_expense_id = '" & dtCurrent2.Rows(cmd).Item("time_expense_id").ToString & "'"
                sql.ExecuteSql(sqlUpdateQuery, False)
            End If
        Next
        iTotal = 0
    End Sub


    ''' <summary>
    ''' Adds a percentage or fixed adjustment to each slip and totals what was added. Runs only when
    ''' adjustmentMethod is 1 and the value is nonzero. Exceptions are passed on; slips written
    ''' before one keep their new amounts.
    ''' </summary>
    Public Shared Sub applyAdjustment(ByVal objinv As Invoice, ByVal Type As String, ByVal pQType As String)

        Try

            Dim sql As New SQLNative
            Dim dtCurrent As New DataTable


            Dim decAdjustment As Decimal

            Dim time_expense_add_sql As New SQLNative
            Dim strSQL As String
            Dim timeExpense As Time_Expense
            Dim rowIDs As ArrayList

            Dim cmdIDs As Integer

            ' timeExpense and rowIDs are created once before the loop, so each slip that is
            ' written adds two more names to the same ParamList.
            timeExpense = New Time_Expense
            rowIDs = New ArrayList


            ' adjustmentMethod and adjustmentValue come from the Invoice; any other method, or a
            ' zero value, leaves every slip as it is.
            If objinv.adjustmentMethod = 1 And objinv.adjustmentValue <> 0 Then
                strSQL = "SELECT time_expense_id, ISNULL(invoiced_amount, 0) AS invoiced_amount "
                strSQL += "FROM time_expense WHERE time_expense_id IN "

                ' Type "Time" with pQType "Basic" picks the capped slip list; any other pQType
                ' picks the other time list, and any Type other than "Time" picks the expense
                ' list.
                If Type = "Time" Then
                    If pQType = "Basic" Then
                        strSQL += "(" & objinv.hourlyBasicSvcSQLQuery & ")"
                    Else
                        strSQL += "(" & objinv.timeSQLQuery & ")"
                    End If
                Else
                    strSQL += "(" & objinv.expenseSQLQuery & ")"
                End If

                dtCurrent = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), strSQL)

                ' No table means no slips and no totals change.
                If dtCurrent Is Nothing Then
                    Exit Sub
                End If

                For cmdIDs = 0 To dtCurrent.Rows.Count - 1
                    ' Percent example: invoiced 250 with value 10 adds 25 (giving 275); otherwise
                    ' the value is added as a fixed amount to every slip that is not zero.
                    If objinv.adjustmentBy = "%" Then
                        decAdjustment = (CType(dtCurrent.Rows(cmdIDs).Item("invoiced_amount"), Decimal) * objinv.adjustmentValue) / 100
                    Else
                        decAdjustment = New Decimal(objinv.adjustmentValue)
                    End If

                    ' Slips whose amount text is exactly "0" are skipped, and their adjustment is
                    ' left out of the totals as well.
                    If dtCurrent.Rows(cmdIDs).Item("invoiced_amount").ToString = "0" Then
                        'don't add anything
                    Else

                        timeExpense.invoiced_amount = dtCurrent.Rows(cmdIDs).Item("invoiced_amount") + decAdjustment
                        rowIDs.Add("invoiced_amount")
                        timeExpense.time_expense_id = CType(dtCurrent.Rows(cmdIDs).Item("time_expense_id"), Guid)
                        rowIDs.Add("time_expense_id")
                        timeExpense.ParamList = rowIDs
                        timeExpense.CreateUpdateTimeExpense(True, False)
                        ' Time adjustments go into the Basic or Additional subtotal and also into
                        ' slipAdjustment; everything else goes into expenseAdjustment.
                        If Type = "Time" Then
                            If pQType = "Basic" Then
                                objinv.slipAdjustmentBasic += Convert.ToDouble(decAdjustment)
                            Else
                                objinv.slipAdjustmentAdditional += Convert.ToDouble(decAdjustment)
                            End If
                            objinv.slipAdjustment += Convert.ToDouble(decAdjustment)
                        Else
                            objinv.expenseAdjustment += Convert.ToDouble(decAdjustment)
                        End If
                    End If
                Next

            End If


        Catch ex As Exception
            ' Rethrows as is, so the caller receives the original exception and stack.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Reprices the chosen slips as the user's DSE or DPE salary × dpesMult × hours, e.g. salary
    ''' 40, multiplier 2.5, 8 hours gives 800.
    ''' </summary>
    Public Shared Sub applyDseDpeRate(ByVal objInv As Invoice, ByVal qType As String)
        ' Any exception is caught and dropped, so the caller cannot tell whether the UPDATE ran.
        Try
            Dim sql As New SQLNative
            ' Any dpesType other than "DSE" uses dpe_salary.
            If objInv.dpesType = "DSE" Then
                strSQL = "Update T set T.invoiced_amount = U.dse_salary * " & objInv.dpesMult.ToString & " * hours "
            Else
                strSQL = "Update T set T.invoiced_amount = U.dpe_salary * " & objInv.dpesMult.ToString & " * hours "
            End If
            strSQL += "From time_expense T Inner Join user_hr U on U.user_id=T.user_id "
            strSQL += "WHERE project_id = '{" & objInv.project_id.ToString & "}' "
            strSQL += " AND time_expense_id IN ("
            ' Unlike applyAdjustment, qType chooses the list directly: "Basic", "Time", or
            ' anything else for expenses.
            If qType = "Basic" Then
                strSQL += objInv.hourlyBasicSvcSQLQuery
            ElseIf qType = "Time" Then
                strSQL += objInv.timeSQLQuery
            Else
                strSQL += objInv.expenseSQLQuery
            End If
            strSQL += ")"
            sql.ExecuteSql(strSQL, False)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Loads the project's billing settings into dtBillDefaults; getFixedFees reads row 0 of it, so
    ''' this has to run first for the same project.
    ''' </summary>
    Public Shared Sub fp_SetBillDefaults(ByVal ls_ProjectID As String, ByVal ol_client_id As String)
        Dim sql As New SQLNative
        Dim strSQL As String

        strSQL = "SELECT pb.invoice_method, pb.flag_cap, pb.hourly_cap_amount, pb.payment_terms, pb.invoice_summarize_by, pb.flag_compound_interest, "
        strSQL += "pb.interest_terms, pb.interest_rate, pb.tax_rate1, pb.tax_rate2, pb.tax_method, pb.tax_rate_exp, pb.tax_rate_time, pb.flag_invoice_time, "
        strSQL += "pb.invoice_time_method, pb.flag_invoice_time_showhrs, pb.flag_invoice_time_showrate, pb.flag_invoice_exp, pb.invoice_exp_method, "
        strSQL += "pb.flag_invoice_exp_qtyrate, pb.invoice_report, pb.invoice_title, pb.invoice_message, pb.flag_invoice_msg_top, pb.adjustment_description, "
        strSQL += "pb.adjustment_type, pb.adjustment_apply_to, pb.adjustment_amount, pb.adjustment_by, pb.flag_show_fee_calc, pb.show_optional_report, "
        strSQL += "pb.flag_show_retainer, pb.flag_include_statement, pb.flag_invoice_msg_top FROM project_bill pb "
        strSQL += "WHERE pb.ol_client_id = " & clientIdLiteral(ol_client_id)
        strSQL += " AND pb.project_id = '{" & projectIdLiteral(ls_ProjectID) & "}'"

        ' A project without a project_bill row gives an empty table, and getFixedFees then fails
        ' at Rows(0) and returns False.
        dtBillDefaults = sql.ExecuteSqlDataSet(strSQL).Tables(0)

    End Sub

    ''' <summary>
    ''' Loads the fixed-fee phases into ds_fixedFees and fills the Invoice's fixed-fee totals,
    ''' percents and taxes; returns False on any exception, leaving the totals partly set.
    ''' </summary>
    Public Shared Function getFixedFees(ByRef objInv As Invoice, ByVal ls_ProjectID As String, ByVal ol_client_id As String) As Boolean
        Dim sql As New SQLNative
        Dim reader As SqlClient.SqlDataReader = Nothing
        Dim strSQL As String

        Try

            Dim projectId As String = projectIdLiteral(ls_ProjectID)
            Dim clientId As String = clientIdLiteral(ol_client_id)

            ' Totals are zeroed first so a failure partway leaves zeros or fresh values, not the
            ' previous project's figures.
            objInv.fixedFeeTotal = 0
            objInv.fixedFeeTotalBudget = 0
            objInv.fixedFeeTotalPrevious = 0
            objInv.fixedFeeTotalBill = 0
            objInv.fixedFeeTotalRemain = 0
            objInv.fixedFeeTotalBudgetPer = 0
            objInv.fixedFeeTotalPreviousPer = 0
            objInv.fixedFeeTotalBillPer = 0

            'Fixed Fee Calculations
            strSQL = "SELECT PP.project_phase_id,PP.clc_display_phasename as phase_name,PP.clc_budget_percent as clc_budget_percent, "
            ' The CASE guards the previous-invoiced percent against a zero or missing budget.
            strSQL += " COALESCE(PP.clc_budget_fees_fixed,0) AS clc_budget_fees_fixed,CASE WHEN clc_budget_fees_fixed > 0 "
            strSQL += " THEN PP.clc_invoiced_fees_fixed / PP.clc_budget_fees_fixed  ELSE 0   END  AS PreviousInvoicedPercent,"
            strSQL += " COALESCE(PP.clc_invoiced_fees_fixed,0) AS PreviousInvoiced,PP.clc_invoice_bill_percent,"
            strSQL += " COALESCE(PP.invoice_bill_fees,0) as clc_invoice_bill_fees,"
            strSQL += " COALESCE(PP.clc_invoiced_fees_remaining,0) AS Remaining,"
            strSQL += "  PP.project_id, PP.parent_id FROM project_phase PP  WHERE " & vbTab
            strSQL += "  PP.ol_client_id = " & clientId
            strSQL += "  AND  PP.project_id ='{" & projectId & "}'"
            ' Only non-hourly phases shown on the invoice: top-level ones, plus children whose
            ' parent has node_expanded_for_billing = 1.
            strSQL += "  AND (PP.flag_hourly_fee = 0 OR PP.flag_hourly_fee IS NULL) "
            strSQL += "  AND ((PP.flag_show_on_invoice = 1 AND (PP.parent_id IS NULL))"
            strSQL += "  OR (PP.flag_show_on_invoice = 1 AND PP.parent_id IS NOT NULL AND PP.parent_id IN "
            strSQL += " (SELECT PP2.project_phase_id FROM project_phase PP2 "
            strSQL += " WHERE PP2.node_expanded_for_billing = 1 and PP2.project_id = '{" & projectId & "}'"
            strSQL += " AND PP2.ol_client_id = " & clientId & "))) ORDER BY PP.sort_order ASC "

            ' The same SQL text is kept in fixedFeeSQLQuery so the reports run the identical
            ' selection.
            objInv.ds_fixedFees = sql.ExecuteSqlDataSet(strSQL)

            'This is for reports, to calculate fee template invoice
            objInv.fixedFeeSQLQuery = strSQL

            ' Totals cover top-level rows only (parent_id IS NULL), so child phases listed under
            ' an expanded parent are not counted twice; fixedFeeTotal and fixedFeeTotalBill use
            ' the same expression.
            objInv.fixedFeeTotal = objInv.ds_fixedFees.Tables(0).Compute("SUM(clc_invoice_bill_fees)", "parent_id IS NULL")
            objInv.fixedFeeTotalBudget = objInv.ds_fixedFees.Tables(0).Compute("SUM(clc_budget_fees_fixed)", "parent_id IS NULL")
            objInv.fixedFeeTotalPrevious = objInv.ds_fixedFees.Tables(0).Compute("SUM(PreviousInvoiced)", "parent_id IS NULL")
            objInv.fixedFeeTotalBill = objInv.ds_fixedFees.Tables(0).Compute("SUM(clc_invoice_bill_fees)", "parent_id IS NULL")
            objInv.fixedFeeTotalRemain = objInv.ds_fixedFees.Tables(0).Compute("SUM(Remaining)", "parent_id IS NULL")

            ' The percent totals cover every phase of the project, without the invoice-display and
            ' fixed-fee filters used above.
            strSQL = "SELECT SUM(ISNULL(budget_percent,0)) As BudPer, SUM(ISNULL(invoice_bill_percent, 0)) As InvBillPer, SUM(ISNULL(clc_invoiced_percent,0)) "
            strSQL += "As PrevInvdAmt FROM project_phase WHERE ol_client_id = " & clientId & " AND project_id = '{" & projectId & "}'"
            reader = sql.ExecuteSqlReader(strSQL)
            ' With no rows, the three percent totals stay at the 0 set above.
            If reader.HasRows Then
                reader.Read()
                objInv.fixedFeeTotalBudgetPer = CType(reader.Item("BudPer"), String)
                objInv.fixedFeeTotalPreviousPer = CType(reader.Item("PrevInvdAmt"), String)
                objInv.fixedFeeTotalBillPer = CType(reader.Item("InvBillPer"), String)
            End If

            ' The rates are used directly as multipliers: with total 10000, tax_rate1 0.05 and
            ' tax_rate2 0.08, two_rates gives 500 and 800, and flat_rate gives only 500.
            objInv.projectTaxModel = CStr(dtBillDefaults.Rows(0).Item("tax_method"))
            If objInv.projectTaxModel = "flat_rate" Then
                objInv.fixedFeeTax1 = objInv.fixedFeeTotal * dtBillDefaults.Rows(0).Item("tax_rate1")
                objInv.fixedFeeTax2 = 0
            ElseIf objInv.projectTaxModel = "two_rates" Then
                objInv.fixedFeeTax1 = objInv.fixedFeeTotal * dtBillDefaults.Rows(0).Item("tax_rate1")
                objInv.fixedFeeTax2 = objInv.fixedFeeTotal * dtBillDefaults.Rows(0).Item("tax_rate2")
            Else
                objInv.fixedFeeTax1 = 0
                objInv.fixedFeeTax2 = 0
            End If
            ' Stored as text; for the two_rates example this is 11300.
            objInv.fixedFeeTotal_withTax = CStr(CDbl(objInv.fixedFeeTotal) + CDbl(objInv.fixedFeeTax1) + CDbl(objInv.fixedFeeTax2))

            reader.Close()
            Return True
        Catch ex As Exception
            Return False
        Finally
            ' Closes the reader when an exception skipped the Close above; the IsClosed check
            ' avoids closing it twice on the normal path.
            If reader IsNot Nothing AndAlso Not reader.IsClosed Then reader.Close()
        End Try
    End Function

    ''' <summary>
    ''' Marks the chosen slips as draft (draft icons) and ties them to this invoice's id and number;
    ''' returns False if anything throws.
    ''' </summary>
    Public Shared Function setDraftStatus_time_expense(ByRef objInv As Invoice, ByVal Type As String, ByVal pQType As String) As Boolean

        Try
            Dim sql As New SQLNative
            Dim strSQL2 As String

            strSQL2 = "UPDATE time_expense SET completion_image= '../AO_Images/slip_draft.png', "
            strSQL2 += "clc_completion_image = '../AO_Images/slip_draft_sm.png', invoice_id='" & objInv.invoice_id.ToString
            strSQL2 += "', clc_invoice_number = '" & objInv.invoice_number.ToString & "'"
            strSQL2 += " WHERE time_expense.time_expense_id IN "

            ' The slip list is chosen the same way as in applyAdjustment.
            If Type = "Time" Then
                If pQType = "Basic" Then
                    strSQL2 += "(" & objInv.hourlyBasicSvcSQLQuery & ")"
                Else
                    strSQL2 += "(" & objInv.timeSQLQuery & ")"
                End If
            Else
                strSQL2 += "(" & objInv.expenseSQLQuery & ")"
            End If
            sql.ExecuteSql(strSQL2, False)

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Selects the capped time slips to invoice and builds hourlyBasicSvcSQLQuery, the quoted id
    ''' list used by the cap, rate, adjustment and draft methods.
    ''' </summary>
    Public Shared Function getHourlyBasicSrvcs(ByVal ls_ProjectID As String, ByVal ol_client_id As String, ByVal lb_SlipRequireApproval As Boolean, ByVal ls_cutOffStart As String, ByVal ls_cutOffEnd As String, ByRef objInv As Invoice) As Boolean

        Dim re As Boolean
        Dim strSQL As String
        Dim clsExp As SQLNative
        Dim row As DataRow

        Try

            ' Only slips whose job code has flag_cap = 1 and whose user has a contact row; the
            ' comma joins act as inner joins.
            strSQL = "SELECT TE.time_expense_id FROM time_expense TE, [user_table] U, contact C, project_phase PP, project_job_code PJC WHERE TE.job_code_id = PJC.project_job_code_id AND PJC.flag_cap = 1 AND PP.project_phase_id = TE.phase_id AND TE.ol_client_id = @ol_client_id"
            strSQL += " AND TE.project_id = @project_id AND (TE.completion_image LIKE '%slip_complete%' OR TE.completion_image LIKE '%slip_approved%' OR TE.completion_image LIKE '%nocharge%') "
            ' PP.flag_hourly_fee <> 1 also drops phases where the flag is NULL, since that
            ' comparison is not true for NULL.
            strSQL += " AND (TE.charge_status_id <> -1 AND TE.charge_status_id IS NOT NULL) AND TE.slip_type_id = 1 AND U.contact_id = C.contact_id AND TE.user_id = U.user_id " _
            & " AND PP.flag_hourly_fee <> 1"
            ' When slips must be approved, unapproved ones are left out even if complete.
            If lb_SlipRequireApproval = True Then strSQL += " AND TE.flag_approved = 1 "

            ' If either date fails to parse, only the end date limits the slips; @cutoff_start is
            ' still added but not used in that case.
            If IsDate(gf_GetMeDate(ls_cutOffStart)) And IsDate(gf_GetMeDate(ls_cutOffEnd)) Then
                strSQL += " AND TE.slip_date >= @cutoff_start AND TE.slip_date <= @cutoff_end"
            Else
                strSQL += " AND TE.slip_date <= @cutoff_end"
            End If

            strSQL += " ORDER BY TE.phase_id asc, TE.job_code_id asc "

            Using cmdHourly As New SqlCommand(strSQL, CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
                ' The values are sent as parameters; a Nothing argument is sent as an empty
                ' string.
                cmdHourly.Parameters.AddWithValue("@ol_client_id", If(ol_client_id, String.Empty))
                cmdHourly.Parameters.AddWithValue("@project_id", If(ls_ProjectID, String.Empty))
                cmdHourly.Parameters.AddWithValue("@cutoff_start", If(ls_cutOffStart, String.Empty))
                cmdHourly.Parameters.AddWithValue("@cutoff_end", If(ls_cutOffEnd, String.Empty))
                ' A fresh DataSet for each call; Fill creates Tables(0) even when no rows match.
                objInv.ds_HourlyBasicSvc = New DataSet
                Using daHourly As New SqlDataAdapter(cmdHourly)
                    daHourly.Fill(objInv.ds_HourlyBasicSvc)
                End Using
            End Using
            ' Reset before building, so an empty result leaves "" rather than a previous list.
            objInv.hourlyBasicSvcSQLQuery = ""

            With objInv.ds_HourlyBasicSvc
                If Not .Tables(0) Is Nothing AndAlso .Tables(0).Rows.Count > 0 Then
                    For Each row In .Tables(0).Rows
                        ' Each id is wrapped in quotes and followed by ", ", e.g. 'a', 'b', before
                        ' the trailing separator is removed.
                        objInv.hourlyBasicSvcSQLQuery += "'"
                        objInv.hourlyBasicSvcSQLQuery += row.Item(0).ToString
                        objInv.hourlyBasicSvcSQLQuery += "'"
                        objInv.hourlyBasicSvcSQLQuery += ", "
                    Next
                End If
            End With

            ' Removing from the last comma drops the final ", ", turning 'a', 'b', into 'a', 'b'.
            If objInv.hourlyBasicSvcSQLQuery <> "" Then
                objInv.hourlyBasicSvcSQLQuery = objInv.hourlyBasicSvcSQLQuery.Remove(
                       objInv.hourlyBasicSvcSQLQuery.LastIndexOf(","))
            End If
            re = True

        Catch ex As Exception
            re = False
        End Try

        Return re
    End Function

End Class
