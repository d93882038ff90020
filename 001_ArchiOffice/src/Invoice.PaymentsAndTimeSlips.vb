Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports system.Web.UI.WebControls

Partial Public Class Invoice

    ''' <summary>
    ''' Totals retainer refunds not yet attached to an invoice (invoice_id_on null) for this client
    ''' and project. It counts transactions flagged flag_refund_retainer = 1 or
    ''' flag_payment_from_retainer = 2 and stores the result in retainerRefund as a value that is
    ''' never positive. The sum runs over joined item rows, so a transaction's amount is counted
    ''' once for each of its matching items. Always returns True.
    ''' </summary>
    Private Shared Function calculateRetainerRefund(ByRef objinv As Invoice) As Boolean
        Dim sSelect As String
        Dim ls_sqlCmd As String
        sSelect = "SELECT SUM(T.amount) FROM [transaction_table] T INNER JOIN [transaction_items] TI ON T.trans_id = TI.trans_id WHERE T.ol_client_id  = " & objinv.ol_client_id & " AND T.project_id = '{" & objinv.project_id.ToString & "}' AND (T.flag_refund_retainer = 1 OR flag_payment_from_retainer = 2) AND TI.invoice_id_on IS null"
        ls_sqlCmd = gf_ExecuteQueryScalar(sSelect, HttpContext.Current.Session("cnGlobal"))

        ' When the query yields nothing numeric, as with SUM over no rows, the amount becomes 0 so
        ' the comparison and assignment below still work.
        If Not IsNumeric(ls_sqlCmd) Then ls_sqlCmd = 0

        ' Only positive sums are flipped: a sum of 150 becomes -150, while -40 stays -40, so the
        ' stored refund always carries the sign of a credit.
        If ls_sqlCmd > 0 Then
            ls_sqlCmd = ls_sqlCmd * -1
        End If

        objinv.retainerRefund = ls_sqlCmd

        Return True

    End Function

    ''' <summary>
    ''' Splits the unattached items of transactions flagged flag_payment_from_retainer = 1 into
    ''' retainerFrom (rows with an invoice_id) and retainerFromForInvoice (rows without), both
    ''' sign-flipped, then may add one of them to payments. Because calculatePayments assigns
    ''' payments outright, this must run after it or the addition is overwritten. Example: items of
    ''' 100 and 50 with an invoice_id and 30 without give retainerFrom = -150 and
    ''' retainerFromForInvoice = -30; payments then gains -30 when showRetainer is "hide", otherwise
    ''' -150. Returns True.
    ''' </summary>
    Private Shared Function calculateRetainer_from(ByRef objinv As Invoice)

        ' 05/15/14
        ' NO LONGER USED, but IS being used to get an amount for old invoices.
        Dim dtTransTi As New DataTable()
        ' Reset first so a repeated call does not add onto the previous run's figures.
        objinv.retainerFrom = 0.0
        objinv.retainerFromForInvoice = 0.0

        Dim sSelect As String
        sSelect = "SELECT TI.transaction_item_id, invoice_id, TI.amount FROM [transaction_items] TI INNER JOIN [transaction_table] T ON T.trans_id = TI.trans_id WHERE T.ol_client_id = " & objinv.ol_client_id & " AND T.project_id = '{" & objinv.project_id.ToString & "}' AND T.flag_payment_from_retainer = 1 AND TI.invoice_id_on IS NULL"
        dtTransTi = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), sSelect)

        If Not dtTransTi Is Nothing AndAlso dtTransTi.Rows.Count > 0 Then
            For i As Integer = 0 To dtTransTi.Rows.Count - 1
                ' A null invoice_id reads as an empty string through ToString, so those rows count
                ' toward this invoice.
                If Not dtTransTi.Rows(i)("invoice_id").ToString = String.Empty Then
                    'amount existing in previous invoice(s)
                    objinv.retainerFrom += dtTransTi.Rows(i)("amount") * -1
                Else
                    'amount existing in this invoice
                    objinv.retainerFromForInvoice += dtTransTi.Rows(i)("amount") * -1 ' 03/19/14
                End If
            Next
            ' Added to payments once, and only when a row is for this invoice.
            If objinv.retainerFromForInvoice <> 0 Then
                ' Both cases sit under the check on retainerFromForInvoice, so when every row has
                ' an invoice_id nothing is added to payments, even though retainerFrom is
                ' non-zero.
                If objinv.showRetainer = "hide" Then
                    objinv.payments = objinv.payments + objinv.retainerFromForInvoice ' 03/19/14

                Else
                    objinv.payments = objinv.payments + objinv.retainerFrom ' 03/11/14: Add retainer amount with payments
                End If
            End If
        Else
            objinv.retainerFrom = 0.0
            objinv.retainerFromForInvoice = 0.0
        End If

        Return True
    End Function

    ''' <summary>
    ''' Sums the item amounts of unattached items whose transaction is flagged
    ''' flag_payment_to_retainer = 1 or flag_payment_from_retainer = 3. The filter uses the item's
    ''' project rather than the transaction's, and a null from-retainer flag counts as 0 and so is
    ''' excluded. Unlike refunds and payments, the sum keeps its sign and goes straight into
    ''' retainerTo. Returns True.
    ''' </summary>
    Private Shared Function calculateRetainer_to(ByRef objinv As Invoice)

        ' 09/15/13: BQ DB
        ' 05/19/14: From A732 - Changed back to previous logic, but minus trans items not attached to an invoice as of now (A715).
        ' 07/30/13: If flag_payment_to_retainer = 2, the amount is based from the invoices listed in the flag_payment_from_retainer invoices entered by the user in recording payment. This does not affect the invoice query as flag is within the invoice.

        Dim sSelect As String
        Dim ls_sqlCmd As String
        ' 09/15/14: In BQ 2.0, total invoice must not have retainer totals

        'if trans_items invoice_id_on is null, then it is attached to THIS invoice
        'no need to include invoice_id in query
        sSelect = "SELECT SUM(TI.amount) FROM [transaction_table] T INNER JOIN [transaction_items] TI ON T.trans_id = TI.trans_id WHERE T.ol_client_id = " & objinv.ol_client_id & " AND TI.project_id = '{" & objinv.project_id.ToString & "}' AND (T.flag_payment_to_retainer = 1 OR ISNULL(T.flag_payment_from_retainer,0) = 3)  AND TI.invoice_id_on IS NULL;"
        ls_sqlCmd = gf_ExecuteQueryScalar(sSelect, HttpContext.Current.Session("cnGlobal"))

        ' Anything non-numeric, such as a null sum when no items match, becomes 0.
        If Not IsNumeric(ls_sqlCmd) Then ls_sqlCmd = 0

        objinv.retainerTo = ls_sqlCmd

        Return True
    End Function

    ''' <summary>
    ''' Sums the amounts of unattached payment items (flag_payment = 1) for the client and project
    ''' straight from transaction_items. It overwrites payments with the result forced to zero or
    ''' below, so 500 becomes -500. The return value is always -1, not the sum, so callers read
    ''' objinv.payments.
    ''' </summary>
    Private Shared Function calculatePayments(ByRef objinv As Invoice) As Double

        ' 07/23/13: BQ_App_21 <---> BQ_App_17 / A084 (OK) <---> A180 (OK)
        ' 05/19/14: From A732 - Changed back to previous logic, but minus trans items not attached to an invoice as of now (A715).
        Dim sSelect As String
        Dim ls_sqlCmd As String
        sSelect = "SELECT SUM(TI.amount) FROM [transaction_items] TI WHERE TI.ol_client_id = " & objinv.ol_client_id & " AND TI.project_id = '{" & objinv.project_id.ToString & "}' AND TI.flag_payment = 1 AND TI.invoice_id_on IS NULL"
        ls_sqlCmd = gf_ExecuteQueryScalar(sSelect, HttpContext.Current.Session("cnGlobal"))

        If Not IsNumeric(ls_sqlCmd) Then ls_sqlCmd = 0

        If ls_sqlCmd > 0 Then
            ls_sqlCmd = ls_sqlCmd * -1
        End If

        objinv.payments = ls_sqlCmd

        Return -1

    End Function

    ''' <summary>
    ''' Loads the interest terms, rate and compound flag for the project held in the session's "pid"
    ''' (not objinv.project_id). It then charges interest on each unpaid invoice from
    ''' getUnpaidInvoices for the days between that invoice's invoice_date and this invoice's date.
    ''' Simple interest is balance × rate/100 / 365 × days; with the compound flag set it is balance
    ''' × (1 + r/n)^(n·t) − balance instead. The total goes into objinv.interest and the function
    ''' returns -1. If the lookups throw it returns 0 at once, and if no unpaid invoices match it
    ''' leaves interest as it was and returns 0.
    ''' </summary>
    Private Shared Function calculatePastDueInterest(ByRef objinv As Invoice) As Double

        Dim bProceed As Boolean
        Dim iNumDays As Short
        Dim dDateServiceDueUnpaid As Date
        Dim dDateServiceDueUnpaidTemp As Date
        Dim dCurrentInvAmount As Double
        Dim dInterestForDayTemp As Double
        Dim dInterestForDay As Double
        Dim dTotalPastDueInterest As Double
        Dim ldCurCompoundInterest As Double
        Dim ldTotalInterest As Double
        Dim lsSql As String
        Dim lException As Exception

        Try
            ' The terms value comes from the description text of the value list entry that
            ' project_bill.interest_terms points to. It is used below as a day count, and a
            ' non-numeric description gives 0.
            lsSql = "SELECT description FROM value_lists_values WHERE vl_values_id = (SELECT TOP 1 interest_terms FROM project_bill WHERE project_id = '" & Replace(HttpContext.Current.Session("pid").ToString, "'", "''") & "')"
            lsSql = gf_ExecuteQueryScalar(lsSql, HttpContext.Current.Session("cnGlobal"))
            If IsNumeric(lsSql) Then
                objinv.interestTerms = lsSql
            Else
                objinv.interestTerms = 0
            End If

            lsSql = "SELECT TOP 1 interest_rate FROM project_bill WHERE project_id = '" & Replace(HttpContext.Current.Session("pid").ToString, "'", "''") & "'"
            lsSql = gf_ExecuteQueryScalar(lsSql, HttpContext.Current.Session("cnGlobal"))
            If IsNumeric(lsSql) Then
                objinv.interestRate = lsSql
            Else
                objinv.interestRate = 0
            End If

            ' When the flag is not numeric, compoundInterest keeps its previous value rather than
            ' being reset.
            lsSql = "SELECT TOP 1 flag_compound_interest FROM project_bill WHERE project_id = '" & Replace(HttpContext.Current.Session("pid").ToString, "'", "''") & "'"
            lsSql = gf_ExecuteQueryScalar(lsSql, HttpContext.Current.Session("cnGlobal"))
            If IsNumeric(lsSql) Then
                objinv.compoundInterest = lsSql
            End If

        Catch lException

            Return 0

        End Try


        ' Must follow the terms lookup, since getUnpaidInvoices filters on interestTerms.
        bProceed = getUnpaidInvoices(objinv)
        dInterestForDayTemp = 0
        ' Start date used for any unpaid invoice whose invoice_date is not a valid date.
        dDateServiceDueUnpaidTemp = getLastInvoiceDate(objinv)

        If bProceed Then
            With objinv.dtUnpaidInvs
                For rowindex As Integer = 0 To .Rows.Count - 1
                    'get the current amount per invoice
                    dCurrentInvAmount = CDbl(.Rows(rowindex).Item("invoice_amount").ToString) - CDbl(.Rows(rowindex).Item("invoice_paid").ToString)
                    ' The query returns 0 for null amounts, so the balance above always converts;
                    ' a valid invoice_date becomes the start of the interest period.
                    If IsDate(.Rows(rowindex).Item("invoice_date")) Then
                        dDateServiceDueUnpaid = CDate(.Rows(rowindex).Item("invoice_date"))
                    Else
                        dDateServiceDueUnpaid = dDateServiceDueUnpaidTemp
                    End If

                    'compute the number of days for interest
                    iNumDays = DateDiff(DateInterval.Day, dDateServiceDueUnpaid, objinv.invoice_date)

                    'Compounded interest = P(1 + r/n)^nt
                    'where:
                    'P = principal amount (principal investment or current balance of payment from past invoice)
                    'r = annual interest rate (the interest rate that the bank pays or that you are responsible for paying) 
                    'n = number of times interest is applied per time period, most times compounded quarterly or monthly
                    't = number of time periods elapsed  

                    dTotalPastDueInterest = dTotalPastDueInterest + dInterestForDayTemp

                    ' Invoices dated on or after this invoice's date give zero or negative days
                    ' and add no interest. Simple example: a balance of 1000 at 12% over 30 days
                    ' gives 1000 × 0.12 / 365 × 30 ≈ 9.86.
                    If iNumDays > 0 Then
                        'this should still be used for the else statement where sp flag for compound interest is not present
                        dInterestForDayTemp = ((dCurrentInvAmount * (objinv.interestRate / 100)) / 365) * iNumDays

                        ' In compound mode the simple figure is zeroed and the compound interest
                        ' is kept in ldTotalInterest instead, so each invoice adds to only one of
                        ' the two sums.
                        If Not objinv.compoundInterest = Nothing AndAlso objinv.compoundInterest Then

                            'If there was compound interest from the past invoice that is due in the current invoice
                            dInterestForDayTemp = 0
                            Dim dTimeFactor As Double = iNumDays / 365 'Modify timefactor to reflect interest per annum
                            Dim dNumberOfTimes As Double
                            ' Periods per year n is 365 / terms, or 365 (daily) when terms is 0.
                            ' Since t = days / 365, the exponent n·t reduces to days / terms.
                            ' Example: balance 1000, rate 12, terms 30 and 60 days give n ≈ 12.17
                            ' and 1000 × (1 + 0.12/12.17)^2 − 1000 ≈ 19.82.
                            If objinv.interestTerms = 0 Then
                                dNumberOfTimes = 365
                            Else
                                dNumberOfTimes = 365 / objinv.interestTerms 'Modify this to reflect number of periods per year; could be 365
                            End If
                            Dim dibyPercent As Double = objinv.interestRate / 100 'Modify this based on the interest rate that the SP will provide, default = currency value (not percent)
                            'compute the compund interest
                            ldCurCompoundInterest = dCurrentInvAmount * ((1 + dibyPercent / dNumberOfTimes) ^ (dNumberOfTimes * dTimeFactor))
                            ' Subtracting the principal leaves only the interest part.
                            ldCurCompoundInterest = ldCurCompoundInterest - dCurrentInvAmount
                            ldTotalInterest = ldTotalInterest + ldCurCompoundInterest
                        End If
                        dInterestForDay = dInterestForDay + dInterestForDayTemp
                    End If

                Next

                ' The two sums are combined when either is positive; if both are zero or below,
                ' interest is set to 0 rather than to a credit.
                If dInterestForDay > 0 Or ldTotalInterest > 0 Then
                    dInterestForDay = dInterestForDay + ldTotalInterest
                Else
                    dInterestForDay = 0
                End If

                objinv.interest = dInterestForDay
                Return -1

            End With

        End If

    End Function

    ''' <summary>
    ''' Selects invoices for the client and project not flagged fully paid whose remit date (today
    ''' when null) lies more than interestTerms days before this invoice's date. With terms of 30, a
    ''' gap of 45 days qualifies and a gap of 20 does not. Matching rows are kept in dtUnpaidInvs
    ''' and True is returned; otherwise dtUnpaidInvs is cleared and False is returned.
    ''' </summary>
    Private Shared Function getUnpaidInvoices(ByRef objinv As Invoice) As Boolean
        Dim dtUnpaidInvs As DataTable
        Dim lSql As String
        Dim lDataNative As New SQLNative
        dtUnpaidInvs = New DataTable

        lSql = "SELECT I.invoice_id, ISNULL(I.invoice_amount,0) AS invoice_amount, ISNULL(I.invoice_paid,0) AS invoice_paid, I.invoice_date FROM invoice I WHERE I.ol_client_id = " & objinv.ol_client_id & " AND I.project_id = '{" & objinv.project_id.ToString & "}' AND (I.flag_fully_paid IS NULL OR I.flag_fully_paid = 0) AND DATEDIFF(DAY, ISNULL(I.remit_date, GETDATE()), '" & objinv.invoice_date & "') > " & objinv.interestTerms
        dtUnpaidInvs = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), lSql)
        If Not dtUnpaidInvs Is Nothing AndAlso dtUnpaidInvs.Rows.Count > 0 Then
            objinv.dtUnpaidInvs = dtUnpaidInvs
            Return True
        Else
            objinv.dtUnpaidInvs = Nothing
            Return False
        End If

    End Function

    ''' <summary>
    ''' Adds the invoiced amounts of the slips listed in timeSQLQuery, which getUnbilledTimeSlips
    ''' fills, to timeTotal. It then rounds the time and tax totals to cents and sets
    ''' timeTotal_withTax. Returns the same Invoice object.
    ''' </summary>
    Private Shared Function getTotal_time(ByRef objInv As Invoice)

        Dim lSql As String
        Dim iTimeExpTotal As Decimal = 0.0
        Dim dtTemp As New DataTable()
        Dim i As Integer

        lSql = "SELECT time_expense_id, isnull(invoiced_amount,0) as invoiced_amount from time_expense where time_expense_id IN (" & objInv.timeSQLQuery & ")"
        dtTemp = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), lSql)

        If Not dtTemp Is Nothing Then
            For i = 0 To dtTemp.Rows.Count - 1
                iTimeExpTotal += dtTemp.Rows(i)("invoiced_amount")
            Next
        End If

        ' Only a positive sum sets the time adjustment marker ("2") and overwrites
        ' additionalTotal; otherwise both are left untouched.
        If iTimeExpTotal > 0 Then
            objInv.showTimeAdj = "2"
            objInv.timeTotal = objInv.timeTotal + Convert.ToDouble(iTimeExpTotal)
            objInv.additionalTotal = Convert.ToDouble(iTimeExpTotal)
        End If

        If Not IsNumeric(objInv.timeTaxTotal) Then objInv.timeTaxTotal = 0.0
        ' Rounds half away from zero, so 10.125 becomes 10.13 and -10.125 becomes -10.13.
        objInv.timeTotal = System.Decimal.Round(objInv.timeTotal, 2, MidpointRounding.AwayFromZero)
        objInv.timeTaxTotal = System.Decimal.Round(objInv.timeTaxTotal, 2, MidpointRounding.AwayFromZero)
        objinv.timeTotal_withTax = objinv.timeTotal + objinv.timeTaxTotal

        Return objInv

    End Function


    ''' <summary>
    ''' Rewrites invoiced_amount on every slip in one of the Invoice's id lists. Time slips use
    ''' hourlyBasicSvcSQLQuery when pQType is "Basic" and timeSQLQuery otherwise, and any Type other
    ''' than "Time" uses expenseSQLQuery. Each row gets its own UPDATE, and False is returned only
    ''' when the lookup table is Nothing.
    ''' </summary>
    Private Shared Function applyNoCharge(ByRef objinv As Invoice, ByVal Type As String, ByVal pQType As String, Optional isFixedFeeTime As Boolean = False) As Boolean
        Dim lSql As String
        Dim lDataNative As New SQLNative
        Dim lDataTable As New DataTable

        lSql = "SELECT time_expense_id, invoiced_amount, charge_status_id, total from time_expense where time_expense_id IN "
        If Type = "Time" Then
            If pQType = "Basic" Then
                lSql += "(" & objinv.hourlyBasicSvcSQLQuery & ")"
            Else
                lSql += "(" & objinv.timeSQLQuery & ")"
            End If
        Else
            lSql += "(" & objinv.expenseSQLQuery & ")"
        End If
        lDataTable = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), lSql)

        If lDataTable Is Nothing Then Return False

        For lInt As Integer = 0 To lDataTable.Rows.Count - 1
            lSql = "UPDATE time_expense SET invoiced_amount = "
            ' No-charge slips (charge_status_id 0) and every slip in fixed-fee time mode are set
            ' to 0.
            If lDataTable.Rows(lInt)("charge_status_id") = 0 Or isFixedFeeTime Then
                lSql &= 0
            Else
                ' Appending "" turns a null total into an empty string, which fails IsNumeric and
                ' falls to the ISNULL branch; that branch keeps the stored amount, or 0 when none
                ' is stored.
                If IsNumeric(lDataTable.Rows(lInt)("total") & "") Then
                    ' An existing positive invoiced_amount wins over total: invoiced 180 with a
                    ' total of 250 stays 180, invoiced 0 with a total of 250 becomes 250, and a
                    ' non-positive total gives 0.
                    If IsNumeric(lDataTable.Rows(lInt)("invoiced_amount")) AndAlso lDataTable.Rows(lInt)("invoiced_amount") > 0 Then
                        lSql &= CDbl(lDataTable.Rows(lInt)("invoiced_amount"))
                    ElseIf lDataTable.Rows(lInt)("total") > 0 Then
                        lSql &= CDbl(lDataTable.Rows(lInt)("total"))
                    Else
                        lSql &= 0
                    End If
                Else
                    lSql &= "ISNULL(invoiced_amount, 0)"
                End If
            End If
            lSql += " WHERE time_expense_id = '" & lDataTable.Rows(lInt)("time_expense_id").ToString & "'"
            lDataNative.ExecuteSql(lSql, False)
        Next

        Return True

    End Function

    ''' <summary>
    ''' Builds timeSQLQuery, a comma-separated list of quoted time_expense_id values for the
    ''' project's unbilled type-1 time slips up to the cut-off, in slip_date order, for use in later
    ''' IN clauses. Hourly Rate, Multiple of DSE/DPE, or pAdditOnly (True by default) select
    ''' completed, approved or no-charge slips. Otherwise draft or approved slips are taken, minus
    ''' those in phases flagged flag_hourly_fee = 1. Both query shapes exclude capped job codes and
    ''' a charge status of -1 or null.
    ''' </summary>
    Public Shared Sub getUnbilledTimeSlips(pProjectID As String, objinv As Invoice, ol_client_id As Integer, pSlipsReqApproval As Boolean, Optional pAdditOnly As Boolean = True)
        Dim lSql As String
        Dim lDataNative As New SQLNative
        Dim lDataTable As New DataTable
        Dim lRow As DataRow

        ' Quotes are doubled because the id is spliced into the SQL text inside '{...}'.
        pProjectID = Replace(pProjectID, "'", "''")

        If objinv.invoice_method = "Hourly Rate" Or objinv.invoice_method = "Multiple of DSE/DPE" Or pAdditOnly = True Then

            ' BQ 1.0 = Time Options is set as slips_tasks

            lSql = "SELECT TE.time_expense_id FROM time_expense TE, [user_table] U, contact C" & _
                    " WHERE TE.ol_client_id = " & ol_client_id & _
                    " AND TE.project_id = '{" & pProjectID & "}'" & _
                    " AND (TE.completion_image LIKE '%slip_complete%'" & _
                    " OR TE.completion_image LIKE '%slip_approved%'" & _
                    " OR TE.completion_image LIKE '%nocharge%') " & _
                    " AND (TE.charge_status_id <> -1" & _
                    " AND TE.charge_status_id IS NOT NULL)" & _
                    " AND TE.slip_type_id = 1 " & _
                    " AND U.contact_id = C.contact_id" & _
                    " AND TE.user_id = U.user_id" & _
                    " AND TE.job_code_id IN (SELECT j.project_job_code_id FROM project_job_code j" & _
                    " WHERE j.ol_client_id = " & ol_client_id & _
                    " AND j.project_id = '{" & pProjectID & "}'" & _
                    " AND (j.flag_cap = 0" & _
                    " OR j.flag_cap IS NULL))"

        Else ' Fixed Fee options are slips_tasks or production_events

            ' BQ 1.0 = Expense Options is set as process_events | Time is set as production_events?

            lSql = "SELECT TE.time_expense_id FROM time_expense TE" & _
                    " WHERE TE.ol_client_id = " & ol_client_id & _
                    " AND TE.project_id = '{" & pProjectID & "}'" & _
                    " AND (TE.completion_image LIKE '%slip_draft%'" & _
                    " OR TE.completion_image LIKE '%slip_approved%') " & _
                    " AND (TE.charge_status_id <> -1" & _
                    " AND TE.charge_status_id IS NOT NULL)" & _
                    " AND TE.slip_type_id = 1 " & _
                    " AND TE.job_code_id IN (SELECT DISTINCT PJC.project_job_code_id " & _
                    " FROM project_job_code PJC" & _
                    " WHERE PJC.project_id = '{" & pProjectID & "}'" & _
                    " AND PJC.ol_client_id = " & ol_client_id & _
                    " AND (PJC.flag_cap = 0" & _
                    " OR PJC.flag_cap IS NULL))" & _
                    " AND TE.phase_id NOT IN (SELECT DISTINCT PP.project_phase_id" & _
                    " FROM project_phase PP" & _
                    " WHERE PP.project_id = '{" & pProjectID & "}'" & _
                    " AND PP.ol_client_id = " & ol_client_id & _
                    " AND PP.flag_hourly_fee = 1) "

        End If

        ' Appended after the branch, so it applies to both query shapes.
        If pSlipsReqApproval = True Then lSql += " AND TE.flag_approved = 1 "

        ' A range needs both bounds; otherwise only the end date limits the slips.
        If objinv.cutOffStart <> "" And objinv.cutOffEnd <> "" Then
            lSql += " AND TE.slip_date <= '" & Replace(objinv.cutOffEnd, "'", "''") & "' AND TE.slip_date >= '" & Replace(objinv.cutOffStart, "'", "''") & "'"
        Else
            lSql += " AND TE.slip_date <= '" & Replace(objinv.cutOffEnd, "'", "''") & "'"
        End If

        lSql += " ORDER BY TE.slip_date ASC "

        lDataTable = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), lSql)
        ' Cleared before filling, so when no slips match it stays empty.
        objinv.timeSQLQuery = ""

        If Not lDataTable Is Nothing AndAlso lDataTable.Rows.Count > 0 Then
            For Each lRow In lDataTable.Rows
                objinv.timeSQLQuery += "'"
                objinv.timeSQLQuery += lRow(0).ToString
                objinv.timeSQLQuery += "'"
                objinv.timeSQLQuery += ", "
            Next
        End If

        If objinv.timeSQLQuery <> "" Then
            ' Cuts at the last comma to drop the trailing ", ", so "'a', 'b', " becomes "'a',
            ' 'b'".
            objinv.timeSQLQuery = objinv.timeSQLQuery.Remove(objinv.timeSQLQuery.LastIndexOf(","))
        End If

    End Sub

    ''' <summary>
    ''' This function is used to calculate the taxes of the hourly basic service slips
    ''' </summary>
    Private Shared Function calculateHourlyBasicSvcTax(ByRef objinv As Invoice, ls_AdjustmentType As String, ls_AdjustmentBy As String, ld_AdjustmentValue As Double)
        ' Reads each slip in hourlyBasicSvcSQLQuery with nulls replaced by 0 and gets its taxes
        ' from applyTax. It adds them to the hourly basic service tax totals, then recomputes
        ' hourlyBasicSvcTotal_withTax. Both adjustment branches add the same taxes.
        Dim lDataNative As New SQLNative
        Dim lSql As String
        Dim ldSET As New DataSet
        Dim total_amount As Double
        Dim invoiceAmount As Double
        Dim taxTemp1 As Double
        Dim taxTemp2 As Double
        Dim taxTotal1 As Double
        Dim taxTotal2 As Double

        lSql = "SELECT time_expense_id, isnull(invoiced_amount,0) as invoiced_amount, slip_type_id, isnull(tax1,0) as tax1, isnull(tax2,0) as tax2, isnull(markup,0) as markup, isnull(flag_tax1,0) as flag_tax1, isnull(flag_tax2,0) as flag_tax2 from time_expense where time_expense_id IN (" & objinv.hourlyBasicSvcSQLQuery & ")"
        ldSET = lDataNative.ExecuteSqlDataSet(lSql)

        For lRowIndex As Integer = 0 To ldSET.Tables(0).Rows.Count - 1
            ' applyTax overwrites objinv.tax1 and tax2 on each call, so they are copied at once;
            ' after the loop they hold only the last slip's taxes.
            applyTax(ldSET.Tables(0).Rows(lRowIndex), objinv)
            taxTemp1 = objinv.tax1
            taxTemp2 = objinv.tax2

            If ls_AdjustmentType = 1 Then
                'if $ add to total and tax, otherwise just the tax
                If ls_AdjustmentBy = 0 Then
                    invoiceAmount += ldSET.Tables(0).Rows(0).Item("invoiced_amount") * ld_AdjustmentValue
                Else
                    invoiceAmount += ld_AdjustmentValue
                End If
                total_amount = ldSET.Tables(0).Rows(0).Item("invoiced_amount") + invoiceAmount
                taxTotal1 += taxTemp1
                taxTotal2 += taxTemp2
            Else
                taxTotal1 += taxTemp1
                taxTotal2 += taxTemp2

            End If

        Next

        ' Added onto existing values rather than assigned, so a second call for the same invoice
        ' adds the taxes again unless the totals are cleared first.
        objinv.hourlyBasicSvcTax1 += taxTotal1
        objinv.hourlyBasicSvcTax2 += taxTotal2
        objinv.hourlyBasicSvcTotal_withTax = objinv.hourlyBasicSvcTotal + objinv.hourlyBasicSvcTax1 + objinv.hourlyBasicSvcTax2
        Return True

    End Function

    ''' <summary>
    ''' Sets objinv.tax1 and tax2 for one slip row. Both are reset to 0, then each flagged tax is
    ''' base × rate, with the rate column used as a fraction. The base is invoiced_amount for type-1
    ''' slips and invoiced_amount + markup for others; for example, a type-2 slip with 100 invoiced,
    ''' 10 markup and tax1 of 0.05 gets tax1 = 5.5. Always returns True.
    ''' </summary>
    Private Shared Function applyTax(pRow As DataRow, ByRef objinv As Invoice) As Boolean
        Dim iTotal As Double
        objinv.tax1 = 0
        objinv.tax2 = 0

        If pRow("slip_type_id") = 1 Then

            iTotal = pRow("invoiced_amount") '2.0.20 - itotal should not be added markup because already added in invoiced_amount for time_expense slip_type_id (already calculated in invoicing) 12/10/15
        Else
            iTotal = pRow("invoiced_amount") + pRow("markup")

        End If


        If pRow("flag_tax1") > 0 Then objinv.tax1 = iTotal * pRow("tax1")
        If pRow("flag_tax2") > 0 Then objinv.tax2 = iTotal * pRow("tax2")

        Return True

    End Function


End Class
