' Builds and saves a draft invoice for one project and returns a result code. gf_CreateInvoice
' first refuses with a numeric code if a draft already exists. For project-originated calls
' without permission, it also refuses when slips are incomplete, unapproved or on hold, or when no
' template is found. It then assigns a new id and an unused bracketed draft number and gathers
' fixed fees, hourly basic services, time and expenses according to invoice_method and the show
' flags. Next it applies no-charge, adjustment, cap, markup and tax steps, adds interest, payment,
' retainer and credit figures, rescales tax for adjustments, and stores the record with its line
' items. All intermediate results travel through fields of the one Invoice object, so later steps
' read what earlier ones wrote into it.
Imports System.Data.SqlClient

Partial Public Class Invoice
#Region "Variables"
    ''' <summary>
    ''' Shared fields hold one value for every caller in the application; gf_CreateInvoice keeps
    ''' its subtotal in a local iTotal instead.
    ''' </summary>
    Private Shared dtBillDefaults As DataTable
    Private Shared iTotal As Double
#End Region

#Region "Functions/Procedures"

    ''' <summary>
    ''' Returns an Object: 1 when a draft exists, 4, 5, 6 or 7 for the blocking slip and template
    ''' checks, Boolean False when the record cannot be saved, and 0 on success. pInvNo receives the
    ''' draft number only on success.
    ''' </summary>
    Public Shared Function gf_CreateInvoice(lb_FromProject As Boolean, objInv As Invoice, bCutOffStart As Boolean, lb_ShowRetainer As Boolean, ls_TextonTop As String, Optional ByRef pInvNo As String = "", Optional ByVal pPermitted As Boolean = False, Optional ByVal pPreview As Boolean = True)
        Dim ls_project_id As String = ""
        Dim ll_ReturnValue As Object
        Dim iTotal As Double
        ls_project_id = objInv.project_id.ToString
        iTotal = 0

        ' Whether the project requires slip approval; the same flag is handed to every
        ' slip-gathering call below, so it also shapes which slips they pick up.
        Dim lb_UnApprovedTime As Boolean = fnSlipApprovalRequird(ls_project_id)


        ' The draft check runs for every call, even when pPermitted is set, so a project can hold
        ' only one draft at a time.
        If HasDraftInvoice(ls_project_id, "1") > 0 Then
            'Invoice in Draft Status
            'TRANS 1
            ll_ReturnValue = 1
            Return ll_ReturnValue
        End If

        ' These checks run in order and the first hit returns at once, so a project with both
        ' incomplete and on-hold slips reports 4, not 6. With pPermitted set, or when called with
        ' lb_FromProject False, all of them are skipped.
        If lb_FromProject And Not pPermitted Then
            If checkSlipsIncomplete(ls_project_id, "1", bCutOffStart, objInv.cutOffStart, objInv.cutOffEnd) > 0 Then
                ' Incomplete slips are present at client data base 
                ' TRANS 4
                ll_ReturnValue = 4
                Return ll_ReturnValue
            End If

            ' When approval is required, unapproved slips in the cut-off window block creation
            ' with code 5.
            If Not lb_UnApprovedTime = 0 Then
                lb_UnApprovedTime = True
                If checkSlipsUnapproved(ls_project_id, "1", bCutOffStart, objInv.cutOffStart, objInv.cutOffEnd) > 0 Then
                    ' Unapproved slips are present at client data base 
                    ' TRANS 5
                    ll_ReturnValue = 5
                    Return ll_ReturnValue
                End If
            End If

            If checkSlipsOnHold(ls_project_id, "1", bCutOffStart, objInv.cutOffStart, objInv.cutOffEnd) > 0 Then
                ' On-hold slips are present at client data base 
                ' TRANS 6
                ll_ReturnValue = 6
                Return ll_ReturnValue
            End If

            If fnCheckForInvTemplate("1", ls_project_id) <= 0 Then
                ' No invoice template file associated with arch db
                ' TRANS 7
                ll_ReturnValue = 7
                Return ll_ReturnValue
            End If

        End If

        'generate invoice_id, invoice_number and calculate past due interest
        objInv.invoice_id = Guid.NewGuid
        ' Reassigned from its own string form, so project_id ends up as the same Guid value.
        objInv.project_id = Guid.Parse(ls_project_id)
        objInv.numberPrevious = getLastInvoiceNumber(ls_project_id)
        ' Each candidate, including numbers drawn by the loop below, is wrapped in angle
        ' brackets.
        objInv.invoice_number = "<" & gf_AutoIncrement(HttpContext.Current.Session, "DRAFT") & ">"
        ' A new number is drawn from the session counter until fp_checkInvoiceNumberInUse reports
        ' it free, so collisions cost extra draws rather than failing.
        If fp_checkInvoiceNumberInUse(objInv.invoice_number) Then
            Do While fp_checkInvoiceNumberInUse(objInv.invoice_number)
                objInv.invoice_number = "<" & gf_AutoIncrement(HttpContext.Current.Session, "DRAFT") & ">"
            Loop
        End If
        ' Totals are reset to zero so values from a reused Invoice object do not carry into the
        ' new invoice.
        objInv.timeTotal = 0
        objInv.expenseTotal = 0
        objInv.total = 0
        objInv.slipAdjustment = 0
        objInv.slipAdjustmentBasic = 0
        objInv.slipAdjustmentAdditional = 0
        objInv.timeAdjustment = 0
        objInv.expenseAdjustment = 0
        objInv.showTimeAdj = "0"

        ' showFeeCalc stays True only when it was already True and the method is Percent of
        ' Construction or Unit Cost; every other method forces it to False.
        If (objInv.invoice_method = "Percent of Construction" Or objInv.invoice_method = "Unit Cost") And objInv.showFeeCalc = True Then
            objInv.showFeeCalc = True
        Else
            objInv.showFeeCalc = False
        End If

        dtBillDefaults = project_bill.gf_GetProjectTaxDetail(objInv.project_id)
        ' Payment terms are copied only when the project tax detail has a row with a non-empty
        ' value; otherwise the caller's payment_terms are kept.
        If dtBillDefaults.Rows.Count > 0 AndAlso Not dtBillDefaults.Rows(0)("payment_terms").ToString = "" Then
            objInv.payment_terms = dtBillDefaults.Rows(0)("payment_terms")
        End If

        ' Fixed-fee methods gather fixed fees and then run the hourly-phase chain of draft status,
        ' no-charge, adjustment, cap, tax and totals on basic services.
        If objInv.invoice_method = "Stipulated Sum" Or objInv.invoice_method = "Percent of Construction" Or objInv.invoice_method = "Unit Cost" Then
            getFixedFees(objInv, ls_project_id, objInv.ol_client_id)

            getBasicSer_FixFee_HourlyPhases(ls_project_id, objInv.ol_client_id, lb_UnApprovedTime, objInv.cutOffStart, objInv.cutOffEnd, objInv)
            ' Appending "" turns Nothing into an empty string, so a missing and an empty query
            ' both become the text NULL, matching what getBasicServices leaves when it finds no
            ' slips.
            If objInv.hourlyBasicSvcSQLQuery & "" = String.Empty Then
                objInv.hourlyBasicSvcSQLQuery = "NULL"
            End If
            setDraftStatus_time_expense(objInv, "Time", "Basic")
            applyNoCharge(objInv, "Time", "Basic", False)
            applyAdjustment(objInv, "Time", "Basic")
            applyHourlyBasicSvcCap(objInv.ol_client_id, ls_project_id, objInv)
            applyTax_time(objInv, "Basic")
            calculateHourlyBasicSvcTotal(objInv)
            calculateHourlyBasicSvcTax(objInv, objInv.adjustmentMethod, objInv.adjustmentApplyTo, objInv.adjustmentValue)

        Else
            ' Non-fixed-fee methods get every fixed-fee figure zeroed, so later sums that add
            ' fixedFeeTotal see 0.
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

        ' With timeShow on, the hourly basic-service chain runs again. Fixed-fee methods use
        ' getHourlyBasicSrvcs and pass True to applyNoCharge, while the other methods use the
        ' _hourly variant and pass False.
        If objInv.timeShow = True Then
            If objInv.invoice_method = "Stipulated Sum" Or objInv.invoice_method = "Percent of Construction" Or objInv.invoice_method = "Unit Cost" Then
                getHourlyBasicSrvcs(ls_project_id, objInv.ol_client_id, lb_UnApprovedTime, objInv.cutOffStart, objInv.cutOffEnd, objInv)
            Else
                getHourlyBasicSrvcs_hourly(ls_project_id, objInv.ol_client_id, lb_UnApprovedTime, objInv.cutOffStart, objInv.cutOffEnd, objInv)
            End If
            If objInv.hourlyBasicSvcSQLQuery & "" = String.Empty Then
                objInv.hourlyBasicSvcSQLQuery = "NULL"
            End If
            setDraftStatus_time_expense(objInv, "Time", "Basic")
            If objInv.invoice_method = "Multiple of DSE/DPE" Then
                applyDseDpeRate(objInv, "Basic")
            End If
            If objInv.invoice_method = "Stipulated Sum" Or objInv.invoice_method = "Percent of Construction" Or objInv.invoice_method = "Unit Cost" Then
                applyNoCharge(objInv, "Time", "Basic", True)
            Else
                applyNoCharge(objInv, "Time", "Basic", False)
            End If
            applyAdjustment(objInv, "Time", "Basic")
            applyHourlyBasicSvcCap(objInv.ol_client_id, ls_project_id, objInv)
            ' The overall time cap applies only to Hourly Rate and Multiple of DSE/DPE, and only
            ' when cap is 1 with a positive capAmount.
            If (objInv.invoice_method = "Hourly Rate" Or objInv.invoice_method = "Multiple of DSE/DPE") And objInv.cap = 1 And objInv.capAmount > 0 Then
                applyTotalTimeCap(objInv.ol_client_id, ls_project_id, objInv)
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

        If objInv.timeShow = True Then
            getUnbilledTimeSlips(ls_project_id, objInv, objInv.ol_client_id, lb_UnApprovedTime, True)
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
            ' For any invoice method this amounts to adjustmentApplyTo = 0 with adjustmentMethod =
            ' 2. In that case the raw adjustmentValue is held here, and it is turned into an
            ' amount further down.
            If ((objInv.invoice_method <> "Multiple of DSE/DPE" And objInv.invoice_method <> "Hourly Rate" And objInv.adjustmentApplyTo = 0) Or ((objInv.invoice_method = "Multiple of DSE/DPE" Or objInv.invoice_method = "Hourly Rate") And objInv.adjustmentApplyTo = 0)) And objInv.adjustmentMethod = 2 Then
                objInv.timeAdjustment = objInv.adjustmentValue
            Else
                objInv.timeAdjustment = 0
            End If
            setDraftStatus_time_expense(objInv, "Time", "Time")

        Else
            ' With time hidden, both hourly basic-service and time figures are zeroed so the
            ' invoice total and tax base below ignore time.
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
        'Expenses
        'TRANS 21, 23
        If objInv.expenseShow = True Then
            ' Expense steps run in order: draft status, no-charge, non-reimbursable, markup, tax,
            ' then the expense total.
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
            ' Other methods need only adjustmentApplyTo = 1 here, while Hourly Rate and Multiple
            ' of DSE/DPE also need adjustmentMethod = 2.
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

        If (objInv.adjustmentMethod = 2 And ((objInv.invoice_method = "Stipulated Sum" Or objInv.invoice_method = "Percent of Construction") And objInv.adjustmentApplyTo = 2)) Or ((objInv.invoice_method <> "Stipulated Sum" Or objInv.invoice_method <> "Percent of Construction") And objInv.adjustmentMethod = 2 And objInv.adjustmentApplyTo = 2 Or objInv.invoice_method = "Unit Cost" And objInv.adjustmentApplyTo = 2) Then
            objInv.totalAdjustment = objInv.adjustmentValue
        Else
            objInv.totalAdjustment = 0
        End If
        objInv.previousBalance = calculatePreviousBalance(objInv.ol_client_id, objInv.project_id.ToString)

        objInv.invoiceBalanceDue = ls_TextonTop
        If objInv.interest Is Nothing Then objInv.interest = 0

        'Calculate invoice total
        iTotal = objInv.fixedFeeTotal + objInv.timeTotal + objInv.expenseTotal
        ' iTotal keeps the untaxed, interest-free subtotal and is used as the base for a
        ' percentage total adjustment. total also adds taxTotal and interest.
        objInv.total = objInv.fixedFeeTotal + objInv.timeTotal + objInv.expenseTotal + objInv.taxTotal + objInv.interest

        ' When both additional and hourly basic-service totals are positive, the time adjustment
        ' is halved here and doubled again when it enters the tax base. For example, a 10% value
        ' becomes 5%, which is 50 on a timeTotal of 1000, and then counts as 100.
        If objInv.additionalTotal > 0 And objInv.hourlyBasicSvcTotal > 0 Then
            objInv.timeAdjustment = objInv.timeAdjustment / 2
        End If

        ' With adjustmentBy "%" the stored value is treated as a percentage and becomes an amount;
        ' otherwise it is used as an amount as is. It is dropped whenever timeTotal is not
        ' positive.
        If Not objInv.timeAdjustment = 0 And objInv.timeTotal > 0 Then
            If objInv.adjustmentBy = "%" Then
                objInv.timeAdjustment = (objInv.timeTotal * objInv.timeAdjustment) / 100
            End If
        Else
            objInv.timeAdjustment = 0
        End If

        If Not objInv.expenseAdjustment = 0 And objInv.expenseTotal > 0 Then
            If objInv.adjustmentBy = "%" Then
                objInv.expenseAdjustment = (objInv.expenseTotal * objInv.expenseAdjustment) / 100
            End If
        Else
            objInv.expenseAdjustment = 0
        End If

        ' The gate checks total, but the percentage is taken of iTotal, so tax and interest never
        ' enlarge the adjustment.
        If Not objInv.totalAdjustment = 0 And objInv.total > 0 Then
            If objInv.adjustmentBy = "%" Then
                objInv.totalAdjustment = (iTotal * objInv.totalAdjustment) / 100
            End If
        Else
            objInv.totalAdjustment = 0
        End If
        ' Taxes are rescaled in proportion to the adjusted base. For example, with total 1100,
        ' tax1Total 100, tax2Total 0 and no interest, the base is 1000; a totalAdjustment of -100
        ' gives 900, so tax1Total becomes 900*100/1000 = 90 and total becomes 990. slipAdjustment
        ' is added here too.
        If Not objInv.totalAdjustment = 0 Or Not objInv.timeAdjustment = 0 Or Not objInv.expenseAdjustment = 0 Then
            Dim dAdjustdTaxBase, dTaxBase As Double
            dTaxBase = objInv.total - objInv.tax1Total - objInv.tax2Total
            dAdjustdTaxBase = dTaxBase - objInv.interest


            If objInv.additionalTotal > 0 And objInv.hourlyBasicSvcTotal > 0 Then
                dTaxBase = dAdjustdTaxBase + objInv.totalAdjustment + (objInv.timeAdjustment * 2) + objInv.expenseAdjustment + objInv.slipAdjustment
            Else
                dTaxBase = dAdjustdTaxBase + objInv.totalAdjustment + objInv.timeAdjustment + objInv.expenseAdjustment + objInv.slipAdjustment
            End If
            ' A zero pre-adjustment base would divide by zero, so both taxes are set to 0 instead.
            If Not dAdjustdTaxBase = 0 Then
                objInv.tax1Total = (dTaxBase * objInv.tax1Total) / dAdjustdTaxBase
                objInv.tax2Total = (dTaxBase * objInv.tax2Total) / dAdjustdTaxBase
            Else
                objInv.tax1Total = 0
                objInv.tax2Total = 0
            End If
            objInv.total = dTaxBase + objInv.tax1Total + objInv.tax2Total + objInv.interest
        End If
        ' Rounded to cents with halves going away from zero, so 12.345 becomes 12.35.
        objInv.total = Decimal.Round(objInv.total, 2, MidpointRounding.AwayFromZero)

        objInv.showRetainer = lb_ShowRetainer
        ' Retainer amounts enter the balance only when the caller asks to show the retainer;
        ' refunds are always subtracted.
        If objInv.showRetainer Then
            objInv.balance = objInv.previousBalance + objInv.total + objInv.payments + objInv.credits + objInv.creditsForInvoice + objInv.retainerFromForInvoice + objInv.retainerFrom - objInv.refunds
        Else
            objInv.balance = objInv.previousBalance + objInv.total + objInv.payments + objInv.credits + objInv.creditsForInvoice - objInv.refunds
        End If

        objInv.projectBalance = objInv.balance

        ' On a failed save nothing further runs: no line items, transaction links, number output
        ' or preview.
        If Not completeNewInvoiceRecord(ls_project_id, objInv, objInv.user_id) Then
            'TRANS 3
            ll_ReturnValue = False
            Return ll_ReturnValue
        End If
        createInvoiceLineItems(objInv)
        setTransactionsOnInvoice(objInv.ol_client_id, ls_project_id, objInv.invoice_id)
        pInvNo = objInv.invoice_number
        ' Preview is on by default; pass pPreview False to create the invoice silently.
        If pPreview Then gf_PreviewInvoice(objInv.invoice_number, False, "", False, False)

        'TRANS 0
        ll_ReturnValue = 0
        Return ll_ReturnValue
    End Function

    ''' <summary>
    ''' Marks completed, approved or no-charge slips of type 1 with charge status 1 on
    ''' non-hourly-fee phases of the project. Each one is saved with invoiced_amount 0, and its id
    ''' is appended in quotes to timeSQLQuery. The result is always True.
    ''' </summary>
    Private Shared Function getBasicServices(ByVal objInv As Invoice, ByVal pApprovalReq As Boolean) As Boolean
        Dim dtSlips As New DataTable
        Dim objSlip As New Time_Expense
        Dim lALFields As New ArrayList
        Dim ls_SQL As String

        ls_SQL = "SELECT TE.time_expense_id " &
                 "FROM time_expense TE, [user_table] U, contact C " &
                 "WHERE TE.ol_client_id = " & objInv.ol_client_id &
                 " AND TE.project_id = '" & objInv.project_id.ToString &
                 "' AND (TE.completion_image LIKE '%slip_complete%' OR TE.completion_image LIKE '%slip_approved%' OR TE.completion_image LIKE '%nocharge%') " &
                 "AND TE.charge_status_id = 1 " &
                 "AND TE.slip_type_id = 1 " &
                 "AND U.contact_id = C.contact_id " &
                 "AND TE.user_id = U.user_id " &
                 "AND TE.phase_id IN (SELECT DISTINCT PP.project_phase_id FROM project_phase PP WHERE  PP.project_id = '" & objInv.project_id.ToString & "' AND PP.ol_client_id = " & objInv.ol_client_id & " AND (PP.flag_hourly_fee IS NULL OR PP.flag_hourly_fee = 0))"

        ' Adds the approval filter only when the project requires approval.
        If pApprovalReq Then ls_SQL &= " AND TE.flag_approved = 1 "

        ' When both cut-off dates parse as dates the range is inclusive at both ends; otherwise
        ' only the end date limits the slips. Single quotes are doubled before the values enter
        ' the SQL text.
        If IsDate(mdlGlobalFunctions.gf_GetMeDate(objInv.cutOffStart)) AndAlso IsDate(mdlGlobalFunctions.gf_GetMeDate(objInv.cutOffEnd)) Then
            ls_SQL &= " AND TE.slip_date >= '" & (objInv.cutOffStart & "").Replace("'", "''") & "' AND TE.slip_date <= '" & (objInv.cutOffEnd & "").Replace("'", "''") & "' "
        Else
            ls_SQL &= " AND TE.slip_date <= '" & (objInv.cutOffEnd & "").Replace("'", "''") & "' "
        End If

        ls_SQL &= "ORDER BY TE.phase_id asc, TE.job_code_id asc"

        dtSlips = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), ls_SQL)

        If Not dtSlips Is Nothing Then
            Dim iRows As Integer
            For iRows = 0 To dtSlips.Rows.Count - 1
                objSlip.invoiced_amount = 0
                lALFields.Add("invoiced_amount")
                ' objSlip is reused for every row, with only its id and invoiced_amount set before
                ' each save.
                objSlip.time_expense_id = dtSlips.Rows(iRows)("time_expense_id")
                lALFields.Add("time_expense_id")
                objSlip.CreateUpdateTimeExpense(True, False)
                ' Ids are added to whatever timeSQLQuery already held, and it is not cleared
                ' first.
                objInv.timeSQLQuery &= "'" & objSlip.time_expense_id.ToString & "'"
                objInv.timeSQLQuery &= ", "
            Next
        End If
        ' Strips the trailing separator, so "'a', 'b', " becomes "'a', 'b'". A query that is still
        ' empty, or Nothing, which VB compares equal to "", becomes the text NULL.
        If Not objInv.timeSQLQuery = "" Then
            objInv.timeSQLQuery = objInv.timeSQLQuery.Remove(objInv.timeSQLQuery.LastIndexOf(","))
        Else
            objInv.timeSQLQuery = "NULL"
        End If
        Return True
    End Function

    ''' <summary>
    ''' Derives fixed-fee tax from the project tax model. flat_rate uses only rate 1, two_rates uses
    ''' both, and any other model gives no tax. Rates multiply the total directly, so a rate of 0.05
    ''' on 2000 yields 100.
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

        ' Each part is converted to Double before summing, and the result is the fixed-fee total
        ' including both taxes.
        objinv.fixedFeeTotal_withTax = CDbl(objinv.fixedFeeTotal) + CDbl(objinv.fixedFeeTax1) + CDbl(objinv.fixedFeeTax2)

        Return True
    End Function

#End Region

End Class
