' Builds a draft invoice for a project and computes its totals, and also offers a helper that
' gathers fixed-fee basic-service time slips and another that taxes the fixed fee.
' gf_CreateInvoice first runs its gate checks and returns a numeric code if one fails. It then
' fills each invoice section in a fixed order: fixed fee, hourly basic services, time, then
' expenses. Each section follows the same sequence of fetch slips, draft status, no-charge,
' adjustment, cap, tax, then total. After the sections come the ledger figures (interest,
' payments, retainers, credits, refunds, tax), then the adjustments and the balance, and finally
' the header, line items and transactions are written.
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Public Partial Class Invoice

    ''' <summary>
    ''' Returns 0 on success and 1, 4, 5, 6 or 7 when a gate check stops creation. It returns False
    ''' if the header record cannot be written. pInvNo receives the draft number through ByRef, and
    ''' pPreview defaults to True, so a preview is shown unless the caller turns it off.
    ''' </summary>
    Public Shared Function gf_CreateInvoice(ByVal lb_FromProject As Boolean, ByVal objInv As Invoice, ByVal bCutOffStart As Boolean, ByVal lb_ShowRetainer As Boolean, ByVal ls_TextonTop As String, Optional ByRef pInvNo As String = "", Optional ByVal pPermitted As Boolean = False, Optional ByVal pPreview As Boolean = True)
        Dim lsProjectID As String = ""
        Dim iTotal As Double
        lsProjectID = objInv.project_id.ToString()
        iTotal = 0

        ' The flag is passed to every slip fetch below, so when approval is required only approved
        ' slips are billed.
        Dim lbApprovalReq As Boolean = fnSlipApprovalRequird(lsProjectID)

        ' An existing draft blocks a new one in every case. The slip checks below run only when
        ' the call comes from a project and the caller has not passed pPermitted.
        If HasDraftInvoice(lsProjectID, "1") > 0 Then
            Return 1
        ElseIf lb_FromProject = True And (pPermitted = False) Then
            If checkSlipsIncomplete(lsProjectID, "1", bCutOffStart, objInv.cutOffStart, objInv.cutOffEnd) > 0 Then
                Return 4
            End If
            ' The unapproved-slip check (code 5) is made only when the project requires approval.
            If Not lbApprovalReq = False Then
                lbApprovalReq = True

                If checkSlipsUnapproved(lsProjectID, "1", bCutOffStart, objInv.cutOffStart, objInv.cutOffEnd) > 0 Then
                    Return 5
                End If
            End If

            If checkSlipsOnHold(lsProjectID, "1", bCutOffStart, objInv.cutOffStart, objInv.cutOffEnd) > 0 Then
                Return 6
            End If

            If fnCheckForInvTemplate("1", lsProjectID) <= 0 Then
                Return 7
            End If
        End If

        ' A fresh GUID is assigned every time, so reusing an Invoice object always produces a new
        ' record rather than updating an old one.
        objInv.invoice_id = Guid.NewGuid
        objInv.project_id = Guid.Parse(lsProjectID)
        objInv.numberPrevious = getLastInvoiceNumber(lsProjectID)


        ' A caller-supplied alternate number is kept. The loop below still replaces it if that
        ' number is already taken.
        If objInv.alt_invoice_number = String.Empty Then
            objInv.alt_invoice_number = invoiceNumber_increment(True)
        End If

        ' The draft number comes from a counter held in the session and is wrapped in angle
        ' brackets, for example "<12>".
        objInv.invoice_number = "<" & gf_AutoIncrement(HttpContext.Current.Session, "DRAFT") & ">"

        'Duplicated invoice check
        If fp_checkInvoiceNumberInUse(objInv.alt_invoice_number) Then
            ' This keeps incrementing until an unused number is found, so the chosen number can
            ' skip several values when earlier ones are taken.
            While fp_checkInvoiceNumberInUse(objInv.alt_invoice_number)
                objInv.alt_invoice_number = invoiceNumber_increment(True)
            End While
        End If

        'correct slip and expense posting process
        'reset totals to process again

        objInv.timeTotal = 0
        ' The totals are zeroed so that amounts left on a reused object are not added again when
        ' the sections recompute them.
        objInv.expenseTotal = 0

        objInv.total = 0
        objInv.slipAdjustment = 0
        objInv.slipAdjustmentBasic = 0
        objInv.slipAdjustmentAdditional = 0
        objInv.timeAdjustment = 0
        objInv.expenseAdjustment = 0
        objInv.showTimeAdj = "0"

        ' The fee calculation stays visible only when the caller already enabled it and the method
        ' is Percent of Construction or Unit Cost. Every other case forces it off.
        If (objInv.invoice_method = "Percent of Construction" Or objInv.invoice_method = "Unit Cost") And objInv.showFeeCalc Then

            objInv.showFeeCalc = True

        Else
            objInv.showFeeCalc = False

        End If

        dtBillDefaults = project_bill.gf_GetProjectTaxDetail(objInv.project_id)
        ' Project payment terms override the object's terms only when the first row holds a
        ' non-blank value.
        If dtBillDefaults.Rows.Count > 0 AndAlso (Not dtBillDefaults.Rows(0)("payment_terms").ToString() = "") Then
            objInv.payment_terms = dtBillDefaults.Rows(0)("payment_terms")
        End If

        If (objInv.invoice_method = "Stipulated Sum" Or objInv.invoice_method = "Percent of Construction" Or objInv.invoice_method = "Unit Cost") Then

            'Fixed Fee
            getFixedFees(objInv, lsProjectID, objInv.ol_client_id)

            'Hourly Basic Svc
            getBasicSer_FixFee_HourlyPhases(lsProjectID, objInv.ol_client_id, lbApprovalReq, objInv.cutOffStart, objInv.cutOffEnd, objInv)

            ' "NULL" is used as the empty marker for the ID list when no slips were found.
            If objInv.hourlyBasicSvcSQLQuery & "" = String.Empty Then
                objInv.hourlyBasicSvcSQLQuery = "NULL"
            End If

            setDraftStatus_time_expense(objInv, "Time", "Basic")

            applyNoCharge(objInv, "Time", "Basic", False)
            applyAdjustment(objInv, "Time", "Basic")
            applyHourlyBasicSvcCap(objInv.ol_client_id, lsProjectID, objInv)

            applyTax_time(objInv, "Basic")

            calculateHourlyBasicSvcTotal(objInv)
            calculateHourlyBasicSvcTax(objInv, objInv.adjustmentMethod, objInv.adjustmentApplyTo, objInv.adjustmentValue)

        Else

            ' For methods without a fixed fee, every fixed-fee figure is cleared so that no stale
            ' amount reaches the subtotal at the total calculation.
            objInv.fixedFeeSQLQuery = Nothing
            objInv.fixedFeeTotal = 0
            objInv.fixedFeeTotalBudgetPer = 0
            objInv.fixedFeeTotalBudget = 0
            objInv.fixedFeeTotalPreviousPer = 0
            objInv.fixedFeeTotalPrevious = 0
            objInv.fixedFeeTotalBillPer = 0
            objInv.fixedFeeTotalBill = 0
            objInv.fixedFeeTotalRemain = 0
            objInv.fixedFeeTax1 = 0
            objInv.fixedFeeTax2 = 0
            objInv.fixedFeeTotal_withTax = 0

        End If

        'Hourly Basic Svc
        If objInv.invoice_method = "Stipulated Sum" Or objInv.invoice_method = "Percent of Construction" Or objInv.invoice_method = "Unit Cost" Or objInv.timeShow Then

            ' Fixed-fee methods fetch their hourly basic services through a different query than
            ' the hourly methods do.
            If objInv.invoice_method = "Stipulated Sum" Or objInv.invoice_method = "Percent of Construction" Or objInv.invoice_method = "Unit Cost" Then
                getHourlyBasicSrvcs(lsProjectID, objInv.ol_client_id, lbApprovalReq, objInv.cutOffStart, objInv.cutOffEnd, objInv)
            Else
                getHourlyBasicSrvcs_hourly(lsProjectID, objInv.ol_client_id, lbApprovalReq, objInv.cutOffStart, objInv.cutOffEnd, objInv)
            End If

            If objInv.hourlyBasicSvcSQLQuery & "" = String.Empty Then
                objInv.hourlyBasicSvcSQLQuery = "NULL"
            End If
            setDraftStatus_time_expense(objInv, "Time", "Basic")

            If objInv.invoice_method = "Multiple of DSE/DPE" Then
                applyDseDpeRate(objInv, "Basic")
            End If

            If objInv.invoice_method = "Stipulated Sum" Or objInv.invoice_method = "Percent of Construction" Or objInv.invoice_method = "Unit Cost" Then

                ' The last argument to applyNoCharge is True only for the fixed-fee methods.
                applyNoCharge(objInv, "Time", "Basic", True)
            Else
                applyNoCharge(objInv, "Time", "Basic", False)

            End If

            applyAdjustment(objInv, "Time", "Basic")

            applyHourlyBasicSvcCap(objInv.ol_client_id, lsProjectID, objInv)

            ' The overall time cap applies only to the hourly methods, and only when a cap is
            ' switched on with a positive amount.
            If (objInv.invoice_method = "Hourly Rate" Or objInv.invoice_method = "Multiple of DSE/DPE") And (objInv.cap = 1) And (objInv.capAmount > 0) Then

                applyTotalTimeCap(objInv.ol_client_id, lsProjectID, objInv)

            End If

            applyTax_time(objInv, "Basic")

            calculateHourlyBasicSvcTotal(objInv)
            calculateHourlyBasicSvcTax(objInv, objInv.adjustmentMethod, objInv.adjustmentApplyTo, objInv.adjustmentValue)

        Else
            objInv.hourlyBasicSvcSQLQuery = ""
            objInv.hourlyBasicSvcTax1 = 0
            objInv.hourlyBasicSvcTax2 = 0
            objInv.hourlyBasicSvcTaxTotal = 0
            objInv.hourlyBasicSvcTotal = 0
            objInv.hourlyBasicSvcTotal_withTax = 0

        End If

        'Time
        If objInv.timeShow Then
            getUnbilledTimeSlips(lsProjectID, objInv, objInv.ol_client_id, lbApprovalReq, True)

            If objInv.timeSQLQuery & "" = String.Empty Then
                objInv.timeSQLQuery = "NULL"
            End If


            If objInv.invoice_method = "Multiple of DSE/DPE" Then

                applyDseDpeRate(objInv, "Time")

            End If

            applyNoCharge(objInv, "Time", "Time", False)
            applyAdjustment(objInv, "Time", "Time")
            applyTax_time(objInv, "Time")
            getTotal_time(objInv)

            ' Both halves of the Or reduce to adjustmentApplyTo = 0. In effect, any method takes
            ' the adjustment value for time when the apply-to code is 0 and the adjustment method
            ' is 2.
            If ((objInv.invoice_method <> "Multiple of DSE/DPE" And objInv.invoice_method <> "Hourly Rate" And objInv.adjustmentApplyTo = 0) Or ((objInv.invoice_method = "Multiple of DSE/DPE" Or objInv.invoice_method = "Hourly Rate") And objInv.adjustmentApplyTo = 0)) And objInv.adjustmentMethod = 2 Then
                objInv.timeAdjustment = objInv.adjustmentValue
            Else
                objInv.timeAdjustment = 0
            End If

            setDraftStatus_time_expense(objInv, "Time", "Time")

        Else
            objInv.timeSQLQuery = "NULL"
            ' Fixed-fee methods took their basic services above whatever timeShow is, and the
            ' time totals and taxes hold only those amounts here, so they are kept.
            If Not (objInv.invoice_method = "Stipulated Sum" Or objInv.invoice_method = "Percent of Construction" Or objInv.invoice_method = "Unit Cost") Then
                objInv.hourlyBasicSvcSQLQuery = "NULL"
                objInv.hourlyBasicSvcTax1 = 0
                objInv.hourlyBasicSvcTax2 = 0
                objInv.hourlyBasicSvcTaxTotal = 0
                objInv.hourlyBasicSvcTotal = 0
                objInv.hourlyBasicSvcTotal_withTax = 0

                objInv.timeTax1 = 0
                objInv.timeTax2 = 0
                objInv.timeTaxTotal = 0
                objInv.timeTotal = 0
                objInv.timeTaxTotal = 0
            End If

        End If

        'Expense
        If objInv.expenseShow Then

            getUnbilledExpenseSlips(objInv, objInv.cutOffStart, objInv.cutOffEnd)

            If objInv.expenseSQLQuery & "" = String.Empty Then
                objInv.expenseSQLQuery = "NULL"
            End If

            setDraftStatus_time_expense(objInv, "Expense", "")
            applyNoCharge(objInv, "Expense", "", False)
            setNonReimbExpenses(objInv)
            applyExpMarkup(objInv)

            applyTax_expense(objInv)
            getTotal_expense(objInv)

            ' For methods other than Hourly Rate and Multiple of DSE/DPE, an apply-to code of 1 is
            ' enough. The hourly methods also need adjustment method 2.
            If (objInv.invoice_method <> "Multiple of DSE/DPE" And objInv.invoice_method <> "Hourly Rate" And objInv.adjustmentApplyTo = 1) Or ((objInv.invoice_method = "Multiple of DSE/DPE" Or objInv.invoice_method = "Hourly Rate") And objInv.adjustmentMethod = 2 And objInv.adjustmentApplyTo = 1) Then
                objInv.expenseAdjustment = objInv.adjustmentValue
            Else
                objInv.expenseAdjustment = 0
            End If
        Else
            objInv.expenseSQLQuery = "NULL"
            objInv.expenseMarkup = 0
            objInv.expenseTax1 = 0
            objInv.expenseTax2 = 0
            objInv.expenseTaxTotal = 0
            objInv.expenseAdjustment = 0
            objInv.expenseTotal = 0
            objInv.expenseTotal_withTax = 0
        End If

        ' The order matters here. The retainer, credit and refund amounts computed here feed the
        ' balance, and calculateTax fills the tax totals that the subtotal uses.
        calculatePastDueInterest(objInv)
        calculatePayments(objInv)
        calculateRetainer_to(objInv)
        calculateRetainer_from(objInv)
        calculateRetainerRefund(objInv)
        calculateRetainerBalance(objInv)

        calculateCredits(objInv)
        calculateRefunds(objInv)

        calculateTax(objInv)

        objInv.dueDate = ff_CalcDueDate(objInv)

        ' Because And binds tighter than Or, the total adjustment is taken when the apply-to code
        ' is 2 and either the adjustment method is 2 or the invoice method is Unit Cost.
        If objInv.adjustmentMethod = 2 And ((objInv.invoice_method = "Stipulated Sum" Or objInv.invoice_method = "Percent of Construction") And objInv.adjustmentApplyTo = 2) Or ((objInv.invoice_method <> "Stipulated Sum" Or objInv.invoice_method <> "Percent of Construction") And objInv.adjustmentMethod = 2 And objInv.adjustmentApplyTo = 2) Or (objInv.invoice_method = "Unit Cost" And objInv.adjustmentApplyTo = 2) Then
            objInv.totalAdjustment = objInv.adjustmentValue
        Else
            objInv.totalAdjustment = 0
        End If

        objInv.previousBalance = calculatePreviousBalance(objInv.ol_client_id, objInv.project_id.ToString)
        objInv.invoiceBalanceDue = ls_TextonTop

        If Not objInv.interest.HasValue Then
            objInv.interest = 0
        End If

        ' iTotal is the pre-tax, pre-interest subtotal. The percent total adjustment below is
        ' taken from this value, not from total.
        iTotal = objInv.fixedFeeTotal + objInv.timeTotal + objInv.expenseTotal

        'Subtotal
        objInv.total = objInv.fixedFeeTotal + objInv.timeTotal + objInv.expenseTotal + objInv.taxTotal + objInv.interest

        If objInv.additionalTotal > 0 And objInv.hourlyBasicSvcTotal > 0 Then
            ' The halved time adjustment is doubled again when it is added back into totalAdj. For
            ' example, a value of 10 becomes 5, then becomes 50 as a percent of a timeTotal of
            ' 1000, and 100 is added.
            objInv.timeAdjustment = objInv.timeAdjustment / 2
        End If


        If Not objInv.timeAdjustment = 0 And objInv.timeTotal > 0 Then
            If objInv.adjustmentBy = "%" Then
                ' With adjustmentBy "%", a timeTotal of 1000 and a value of 10 give 100. Any other
                ' unit keeps the value as a flat amount.
                objInv.timeAdjustment = objInv.timeTotal * objInv.timeAdjustment / 100
            End If
        Else
            objInv.timeAdjustment = 0
        End If

        If Not objInv.expenseAdjustment = 0 And objInv.expenseTotal > 0 Then
            If objInv.adjustmentBy = "%" Then
                objInv.expenseAdjustment = objInv.expenseTotal * objInv.expenseAdjustment / 100
            End If
        Else
            objInv.expenseAdjustment = 0
        End If

        ' The guard tests total, which includes tax and interest, but the percentage is applied to
        ' iTotal.
        If Not objInv.totalAdjustment = 0 And objInv.total > 0 Then
            If objInv.adjustmentBy = "%" Then
                objInv.totalAdjustment = iTotal * objInv.totalAdjustment / 100
            End If
        Else
            objInv.totalAdjustment = 0
        End If

        If Not objInv.totalAdjustment = 0 Or Not objInv.timeAdjustment = 0 Or Not objInv.expenseAdjustment = 0 Then
            ' Taxes and interest are removed to recover the pre-tax subtotal. The adjustments are
            ' then added, and each tax is rescaled in proportion. For example, with a subTotal of
            ' 1000, a tax1Total of 50 and a totalAdj of 1100, tax1Total becomes 55.
            Dim dInvTotal As Double = objInv.total - objInv.tax1Total - objInv.tax2Total
            Dim subTotal As Double = dInvTotal - objInv.interest
            Dim totalAdj As Double = 0
            If objInv.additionalTotal > 0 And objInv.hourlyBasicSvcTotal > 0 Then
                totalAdj = subTotal + objInv.totalAdjustment + (objInv.timeAdjustment * 2) + objInv.expenseAdjustment + objInv.slipAdjustment
            Else
                totalAdj = subTotal + objInv.totalAdjustment + objInv.timeAdjustment + objInv.expenseAdjustment + objInv.slipAdjustment
            End If

            ' A zero subtotal would make the ratio divide by zero, so both taxes are set to 0
            ' instead.
            If Not (subTotal = 0) Then
                objInv.tax1Total = totalAdj * objInv.tax1Total / subTotal
                objInv.tax2Total = totalAdj * objInv.tax2Total / subTotal
            Else
                objInv.tax1Total = 0
                objInv.tax2Total = 0
            End If

            objInv.total = totalAdj + objInv.tax1Total + objInv.tax2Total + objInv.interest

        End If

        ' Rounding goes through Decimal to two places, with midpoints rounded away from zero. For
        ' example, 123.455 becomes 123.46.
        objInv.total = Convert.ToDouble(Decimal.Round(CDec(objInv.total), 2, MidpointRounding.AwayFromZero))

        objInv.showRetainer = lb_ShowRetainer
        ' Retainer amounts enter the balance only when the caller asks for them to be shown.
        ' Payments, credits and retainers are added as stored, and refunds are subtracted.
        If (objInv.showRetainer) Then
            objInv.balance = objInv.previousBalance + objInv.total + objInv.payments + objInv.credits + objInv.creditsForInvoice + objInv.retainerFromForInvoice + objInv.retainerFrom - objInv.refunds
        Else
            objInv.balance = objInv.previousBalance + objInv.total + objInv.payments + objInv.credits + objInv.creditsForInvoice - objInv.refunds
        End If

        objInv.projectBalance = objInv.balance

        'create invoice header
        If completeNewInvoiceRecord(lsProjectID, objInv, objInv.user_id) = False Then
            Return False
        End If

        createInvoiceLineItems(objInv)
        setTransactionsOnInvoice(objInv.ol_client_id, lsProjectID, objInv.invoice_id)

        pInvNo = objInv.invoice_number

        If pPreview Then
            gf_PreviewInvoice(objInv.invoice_number, False, "")
        End If

        Return 0
    End Function

    ''' <summary>
    ''' Collects complete, approved or no-charge billable time slips on phases that are not flagged
    ''' hourly. For each slip it sets invoiced_amount to 0, saves the slip, and appends its quoted
    ''' ID to timeSQLQuery.
    ''' </summary>
    Private Shared Function getBasicServices(ByVal objInv As Invoice, ByVal pApprovalReq As Boolean) As Boolean
        Dim dt As New DataTable, objTimeExpense As Time_Expense, alInvTimeExpense As New ArrayList()
        objTimeExpense = New Time_Expense()
        ' The client and project IDs are concatenated into the SQL text, and only the cut-off
        ' dates go in as parameters.
        Dim sql As String = "SELECT TE.time_expense_id FROM time_expense TE, [user_table] U, contact C WHERE TE.ol_client_id = " & objInv.ol_client_id & " AND TE.project_id = '" & objInv.project_id.ToString() & "' AND (TE.completion_image LIKE '%slip_complete%' OR TE.completion_image LIKE '%slip_approved%' OR TE.completion_image LIKE '%nocharge%') AND TE.charge_status_id = 1 AND TE.slip_type_id = 1 AND U.contact_id = C.contact_id AND TE.user_id = U.user_id AND TE.phase_id IN (SELECT DISTINCT PP.project_phase_id FROM project_phase PP WHERE  PP.project_id = '" & objInv.project_id.ToString() & "' AND PP.ol_client_id = " & objInv.ol_client_id & " AND (PP.flag_hourly_fee IS NULL OR PP.flag_hourly_fee = 0))"
        If pApprovalReq Then sql &= " AND TE.flag_approved = 1 "
        ' When both cut-off dates parse, the slip date must fall inside the range. Otherwise only
        ' the end date bounds the slips.
        If IsDate(gf_GetMeDate(objInv.cutOffStart)) AndAlso IsDate(gf_GetMeDate(objInv.cutOffEnd)) Then
            sql &= " AND TE.slip_date >= @cutOffStart AND TE.slip_date <= @cutOffEnd "
        Else
            sql &= " AND TE.slip_date <= @cutOffEnd "
        End If
        sql &= "ORDER BY TE.phase_id asc, TE.job_code_id asc"
        Using cmd As New SqlCommand(sql, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
            ' Both dates are sent as text, and a missing date is sent as an empty string.
            cmd.Parameters.Add("@cutOffStart", SqlDbType.VarChar).Value = objInv.cutOffStart & ""
            cmd.Parameters.Add("@cutOffEnd", SqlDbType.VarChar).Value = objInv.cutOffEnd & ""
            Using da As New SqlDataAdapter(cmd)
                da.Fill(dt)
            End Using
        End Using

        If Not dt Is Nothing Then
            For i As Integer = 0 To dt.Rows.Count - 1
                ' A single Time_Expense instance is reused for every row, and only its amount and
                ' ID change before each save.
                objTimeExpense.invoiced_amount = 0
                alInvTimeExpense.Add("invoiced_amount")

                objTimeExpense.time_expense_id = dt.Rows(i)("time_expense_id")
                alInvTimeExpense.Add("time_expense_id")

                objTimeExpense.CreateUpdateTimeExpense(True, False)

                ' Each ID is appended as "'id', ". The list extends any text already in
                ' timeSQLQuery rather than replacing it.
                objInv.timeSQLQuery &= "'"
                objInv.timeSQLQuery &= objTimeExpense.time_expense_id.ToString()
                objInv.timeSQLQuery &= "'"
                objInv.timeSQLQuery &= ", "
            Next
        End If

        If Not objInv.timeSQLQuery = "" Then
            ' Removing from the last comma drops the trailing ", ". For example, "'a', 'b', "
            ' becomes "'a', 'b'". An empty list becomes "NULL".
            objInv.timeSQLQuery = objInv.timeSQLQuery.Remove(objInv.timeSQLQuery.LastIndexOf(","))
        Else
            objInv.timeSQLQuery = "NULL"
        End If
        Return True
    End Function


    ''' <summary>
    ''' flat_rate uses the first rate only, two_rates applies both rates to the fixed fee, and any
    ''' other model means no tax. For example, a fixedFeeTotal of 1000 with projectTaxRate1 of 0.05
    ''' gives a fixedFeeTax1 of 50.
    ''' </summary>
    Private Shared Function calculateFixedFeeTax(ByRef objinv As Invoice) As Boolean
        If objinv.projectTaxModel = "flat_rate" Then
            objinv.fixedFeeTax1 = objinv.fixedFeeTotal * objinv.projectTaxRate1
            objinv.fixedFeeTax2 = 0
        ElseIf objinv.projectTaxModel = "two_rates" Then
            objinv.fixedFeeTax1 = objinv.fixedFeeTotal * objinv.projectTaxRate1
            objinv.fixedFeeTax2 = objinv.fixedFeeTotal * objinv.projectTaxRate2
        Else
            objinv.fixedFeeTax1 = 0
            objinv.fixedFeeTax2 = 0

        End If
        ' The total with tax is recomputed on every call, so it always matches the two tax fields
        ' just set.
        objinv.fixedFeeTotal_withTax = objinv.fixedFeeTotal + objinv.fixedFeeTax1 + objinv.fixedFeeTax2
        Return True
    End Function
End Class
