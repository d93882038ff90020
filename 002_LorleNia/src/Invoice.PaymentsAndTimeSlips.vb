Imports System.Data.SqlClient
Imports System.Web.HttpContext

Partial Public Class Invoice

    ''' <summary>
    ''' Totals the transaction amounts for this client and project that are retainer refunds or have
    ''' payment-from-retainer flag 2, counting only items whose invoice_id_on is still null. It
    ''' stores the total in retainerRefund as a negative number. For example, a sum of 150 becomes
    ''' -150, an existing sum of -150 is kept, and an empty or NULL sum becomes 0.
    ''' </summary>
    Private Shared Function calculateRetainerRefund(ByRef objinv As Invoice) As Boolean

        Dim result As String
        Dim SQL As String = "SELECT SUM(T.amount) FROM [transaction_table] T " & _
                            "INNER JOIN [transaction_items] TI ON T.trans_id = TI.trans_id " &
                            "WHERE T.ol_client_id  = " & objinv.ol_client_id & " AND T.project_id = '{" & objinv.project_id.ToString & "}' " & _
                            "AND (T.flag_refund_retainer = 1 OR flag_payment_from_retainer = 2) " & _
                            "AND TI.invoice_id_on IS null"
        ' SUM returns NULL when no rows match, so the scalar is kept as a string and checked with
        ' IsNumeric before any arithmetic.
        result = gf_ExecuteQueryScalar(SQL, Current.Session("cnGlobal"))

        If Not IsNumeric(result) Then result = 0
        If result > 0 Then result *= -1
        objinv.retainerRefund = result

        Return True
    End Function
    ''' <summary>
    ''' Loads the not-yet-invoiced items of payments taken from the retainer. Each amount is
    ''' sign-flipped, and rows are split on whether invoice_id is set: set goes to retainerFrom,
    ''' null goes to retainerFromForInvoice. One of these totals is then added to payments.
    ''' calculatePayments assigns payments outright rather than adding to it, so it has to run
    ''' before this method or the retainer share is lost.
    ''' </summary>
    Private Shared function calculateRetainer_from(byRef objinv as Invoice)
        Dim dt as new DataTable
        ' Both totals are built with +=, so they are zeroed first to stop a repeated call from
        ' counting the same rows twice.
        objinv.retainerFrom = 0
        objinv.retainerFromForInvoice = 0

        'Note: invoice_id is NULL when transaction item is not yet invoiced 
        ' The select includes transaction_item_id
        Dim SQL As String = "SELECT TI.transaction_item_id, invoice_id, TI.amount FROM [transaction_items] TI " & _
                            "INNER JOIN [transaction_table] T ON T.trans_id = TI.trans_id " & _
                            "WHERE T.ol_client_id = " & objinv.ol_client_id & " AND T.project_id = '{" & objinv.project_id.ToString & "}' " & _
                            "AND T.flag_payment_from_retainer = 1 AND TI.invoice_id_on IS NULL"
        dt = gf_GetDataTable2( DirectCast( System.Web.HttpContext.Current.Session( "cnGlobal" ), SqlConnection), SQL )
        If dt IsNot nothing AndAlso dt.Rows.count > 0 Then
            For i As Integer = 0 To dt.Rows.Count - 1
                ' A DBNull invoice_id gives an empty string from ToString, so unassigned items
                ' fall to the Else branch. For example, amounts of -200 (invoice_id set) and -50
                ' (null) give retainerFrom 200 and retainerFromForInvoice 50.
                If dt.Rows(i)("invoice_id").ToString <> string.Empty Then
                    objinv.retainerFrom += dt.Rows(i)("amount") * -1
                Else
                    objinv.retainerFromForInvoice += dt.Rows(i)("amount") * -1
                End If
            Next
            ' Added to payments once, and only when a row is for this invoice.
            If objinv.retainerFromForInvoice <> 0 Then
                ' With the 200/50 example, "hide" adds 50 to payments and any other setting adds
                ' 200. If no row has a null invoice_id, nothing is added even when retainerFrom is
                ' 200.
                If objinv.showRetainer = "hide" Then
                    objinv.payments += objinv.retainerFromForInvoice
                Else
                    objinv.payments += objinv.retainerFrom
                End If
            End If
        Else
            objinv.retainerFrom = 0
            objinv.retainerFromForInvoice = 0
        End If
        Return True
    End Function
    ''' <summary>
    ''' Sums item amounts for payments into the retainer (flag_payment_to_retainer 1, or
    ''' payment-from-retainer flag 3 with NULL read as 0) that are not yet invoiced. The project is
    ''' matched on the item's project_id rather than the transaction's. The sign is kept as stored,
    ''' and 0 is used when nothing matches.
    ''' </summary>
    Private Shared function calculateRetainer_to(ByRef objinv as Invoice)
        Dim result As String
        Dim SQL As String = "SELECT SUM(TI.amount) FROM [transaction_table] T " & _
                            "INNER JOIN [transaction_items] TI ON T.trans_id = TI.trans_id " & _
                            "WHERE T.ol_client_id = " & objinv.ol_client_id & " AND TI.project_id = '{" & objinv.project_id.ToString & "}' " & _
                            "AND (T.flag_payment_to_retainer = 1 OR ISNULL(T.flag_payment_from_retainer,0) = 3) " & _
                            " AND TI.invoice_id_on IS NULL;"
        Result = gf_ExecuteQueryScalar(SQL, Current.Session("cnGlobal"))

        If Not IsNumeric(result) Then result = 0
        objinv.retainerTo = result

        Return True
    End Function
    ''' <summary>
    ''' Sums the not-yet-invoiced items flagged as payments for this client and project and stores
    ''' the result as a negative value in payments, replacing whatever was there. It always returns
    ''' -1. The retainer methods that add to payments depend on this running first.
    ''' </summary>
    Private Shared Function calculatePayments(ByRef objinv As Invoice) As Double

        Dim result As String
        Dim SQL As String = "SELECT SUM(TI.amount) FROM [transaction_items] TI WHERE TI.ol_client_id = " & objinv.ol_client_id & " AND TI.project_id = '{" & objinv.project_id.ToString & "}' AND TI.flag_payment = 1 AND TI.invoice_id_on IS NULL"
        result = gf_ExecuteQueryScalar(SQL, Current.Session("cnGlobal"))

        If Not IsNumeric(result) Then result = 0
        If result > 0 Then result *= -1
        objinv.payments = result

        Return -1
    End Function
    ''' <summary>
    ''' Works out past-due interest on this project's unpaid invoices and stores it in
    ''' objinv.interest. The project settings are read by session pid, not by objinv.project_id.
    ''' Simple interest is amount × rate/100 / 365 × days overdue; for example, 1000 at 12% for 30
    ''' days gives about 9.86. The compound case is handled further down.
    ''' </summary>
    Private Shared Function calculatePastDueInterest(ByRef objinv As Invoice) As Double

        ' If anything fails while the rate, terms or compound flag is being read, the method
        ' returns 0 and leaves interest unchanged.
        Try
            Dim strSQL As String

            'getting the project interest_rate term and other values
            Dim string_to_display As String ' The string value retrieved by the gf_ExecuteQueryScalar
            'get terms
            strSQL = "SELECT description FROM value_lists_values WHERE vl_values_id = " &
                     "(SELECT TOP 1 interest_terms FROM project_bill WHERE project_id = '" & Current.Session("pid").ToString.Replace("'", "''") & "')"
            string_to_display = gf_ExecuteQueryScalar(strSQL, Current.Session("cnGlobal"))

            If IsNumeric(string_to_display) Then
                ' The terms come from the description text of a value-list entry, so they are used
                ' only when that text parses as a number; otherwise they fall back to 0.
                objinv.interestTerms = string_to_display
            Else 'set to zero if missing
                objinv.interestTerms = 0
            End If

            'get rates
            strSQL = "SELECT TOP 1 interest_rate FROM project_bill WHERE project_id = '" & Current.Session("pid").ToString.Replace("'", "''") & "'"
            string_to_display = gf_ExecuteQueryScalar(strSQL, Current.Session("cnGlobal"))
            If IsNumeric(string_to_display) Then
                objinv.interestRate = string_to_display
            Else 'set to zero if missing
                objinv.interestRate = 0
            End If

            strSQL = "SELECT TOP 1 flag_compound_interest FROM project_bill WHERE project_id = '" & Current.Session("pid").ToString.Replace("'", "''") & "'"
            string_to_display = gf_ExecuteQueryScalar(strSQL, Current.Session("cnGlobal"))

            ' When the compound flag is not numeric, compoundInterest keeps its earlier value
            ' instead of being reset.
            If IsNumeric(string_to_display) Then
                objinv.compoundInterest = string_to_display
            End If
        Catch ex As Exception
            Return 0
        End Try
        

        ' getUnpaidInvoices filters on interestTerms, so it has to run after the terms are loaded
        ' above. It also fills dtUnpaidInvs, which the loop below reads.
        Dim unpaid_invs As Boolean = getUnpaidInvoices(objinv)

        Dim amt As Double
        Dim invoice_days As Date
        Dim invoice_date As Date
        Dim last_invoice_date As Date
        Dim num_days_overdue As Short
        Dim invoice_interest As Double = 0	'resets each new invoice
        Dim grand_interest As Double = 0	'holds total amount of interest
        Dim total_interest As Double = 0		'total unpaid invoice interest plus total invoice interest plus prev interest
        Dim pastDuePrevInt As Double

        ' Used as the start date for any unpaid invoice whose invoice_date is missing or is not a
        ' valid date.
        last_invoice_date = getLastInvoiceDate(objinv)

        If unpaid_invs Then
            With objinv.dtUnpaidInvs

                For i As Integer = 0 To .rows.count - 1

                    ' The outstanding balance is the invoiced amount minus what has been paid.
                    ' Both values are already ISNULL-ed to 0 by the query.
                    amt = CDbl(.rows(i).Item("invoice_amount").ToString) - CDbl(.rows(i).Item("invoice_paid").ToString)

                    If Isdate(.rows(i).item("invoice_date")) Then
                        invoice_date = CDate(.rows(i).Item("invoice_date"))
                    Else
                        invoice_date = last_invoice_date
                    End If
                    invoice_days = invoice_date
                    ' Counts the days from the unpaid invoice's date to the date of the invoice
                    ' being built; zero or negative values add no interest.
                    num_days_overdue = DateDiff(DateInterval.Day, invoice_days, objinv.invoice_date.Value)
                    grand_interest += invoice_interest

                    If num_days_overdue > 0 Then
                        invoice_interest = amt * (CDbl(objinv.interestRate) / 100.0#) / 365.0# * num_days_overdue

                        ' In compound mode, invoice_interest is zeroed, so the interest goes into
                        ' pastDuePrevInt instead of total_interest.
                        If objinv.compoundInterest <> Nothing Then
                            If CBool(objinv.compoundInterest) Then
                                invoice_interest = 0.0#
                                Dim interest As Double
                                Dim term As Double
                                Dim num_of_terms As Double
                                Dim pastDue As Double

                                num_of_terms = num_days_overdue / 365.0#

                                ' the number of terms per year
                                If CDbl(objinv.interestTerms) = 0 Then
                                    term = 365.0#
                                Else
                                    term = 365.0# / CDbl(objinv.interestTerms)
                                End If
                               
                                interest = CDbl(objinv.interestRate) / 100.0#

                                pastDue = amt * Math.Pow((1.0# + interest / term),
                                                                  (term * num_of_terms))
                                pastDue -= amt
                                pastDuePrevInt += pastDue
                            End If
                        End If

                        total_interest += invoice_interest
                    End If

                Next

                ' Simple and compound parts are added together when either one is positive;
                ' otherwise interest is set to 0. For example, totals of -5 and 0 give 0, while -5
                ' and 10 give 5.
                If total_interest > 0.0# Or pastDuePrevInt > 0.0# Then
                    total_interest += pastDuePrevInt
                Else
                    total_interest = 0.0#
                End If

                ' Interest is written only when unpaid invoices exist; with none, the method falls
                ' through and objinv.interest keeps its prior value.
                objinv.interest = total_interest
                Return - 1

            End With

        End If

    End Function
    ''' <summary>
    ''' Selects this project's invoices that are not fully paid and whose remit date (today if it
    ''' has none) is more than interestTerms days before objinv.invoice_date. For example, with
    ''' 30-day terms, a remit date of 1 March and an invoice date of 5 April differ by 35 days, so
    ''' that invoice is included. The rows are left in dtUnpaidInvs, which is set to Nothing when
    ''' there are none, and the Boolean return says whether any were found.
    ''' </summary>
    Private Shared Function getUnpaidInvoices(ByRef objinv As Invoice) As Boolean

        Dim objsql As New SQLNative
        Dim dtUnpaidInvs As new DataTable


        dim SQL as String
        SQL = "SELECT I.invoice_id, ISNULL(I.invoice_amount,0) AS invoice_amount, ISNULL(I.invoice_paid,0) AS invoice_paid, " & _
              "I.invoice_date FROM invoice I WHERE I.ol_client_id = " & objinv.ol_client_id & " AND I.project_id = '{" & objinv.project_id.ToString & "}' " & _
              "AND (I.flag_fully_paid IS NULL OR I.flag_fully_paid = 0) " & _
              "AND DATEDIFF(DAY, ISNULL(I.remit_date, GETDATE()), '" & objinv.invoice_date & "') > " & objinv.interestTerms

        dtUnpaidInvs = gf_GetDataTable2( DirectCast( System.Web.HttpContext.Current.Session( "cnGlobal" ), SqlConnection), SQL )

        If dtUnpaidInvs IsNot Nothing AndAlso dtUnpaidInvs.Rows.count > 0  Then
            objinv.dtUnpaidInvs = dtUnpaidInvs
            Return True
        Else
            objinv.dtUnpaidInvs = nothing
            Return False
        End If

    End Function
    ''' <summary>
    ''' Adds up invoiced_amount for the slips listed in timeSQLQuery, which getUnbilledTimeSlips
    ''' builds, and folds the sum into the time totals. It returns the same Invoice object it was
    ''' given.
    ''' </summary>
    private Shared Function getTotal_time(byref objInv as Invoice)
        Dim dt as new DataTable
        Dim slip_total as Decimal = 0

        dim SQL as String = "SELECT time_expense_id, isnull(invoiced_amount,0) as invoiced_amount from time_expense where time_expense_id IN (" & objInv.timeSQLQuery & ")"
        dt = gf_GetDataTable2( DirectCast( System.Web.HttpContext.Current.Session( "cnGlobal" ), SqlConnection), SQL )
        If dt IsNot Nothing Then
            For i As Integer = 0 To dt.Rows.Count - 1
                slip_total += dt.Rows(i)("invoiced_amount")
            Next
        End If

        ' When the sum is positive, for example slips of 100 and 50, timeTotal goes up by 150,
        ' additionalTotal becomes 150 and showTimeAdj is set to "2". A zero sum leaves all three
        ' unchanged.
        If slip_total > 0 Then
            objInv.showTimeAdj = "2"
            objInv.timeTotal += slip_total
            objInv.additionalTotal = slip_total
        End If

        ' A non-numeric tax total is treated as 0 so the tax-inclusive total can still be added.
        If Not IsNumeric(objInv.timeTaxTotal) Then objInv.timeTaxTotal = 0

        objInv.timeTotal_withTax = objInv.timeTotal + objInv.timeTaxTotal

        Return objInv
    End Function
    ''' <summary>
    ''' Writes invoiced_amount back to each slip in one of the invoice's ID lists. Non-basic time
    ''' uses timeSQLQuery, basic time uses hourlyBasicSvcSQLQuery, and expenses use expenseSQLQuery.
    ''' Each row gets its own UPDATE. The method returns False only when the select gives back
    ''' Nothing.
    ''' </summary>
    Private Shared Function applyNoCharge(ByRef objinv As Invoice, Type As String, pQType As String, Optional isFixedFeeTime As Boolean = False) As Boolean

        Dim objsql As New SQLNative
        Dim dt As New Datatable
        'Sets the invoiced_amount columnn in the Time table to the value of the Total.

        Dim SQL As String = "SELECT time_expense_id, invoiced_amount, charge_status_id, total from time_expense where time_expense_id IN "

        If Type = "Time" Then
            If pQType = "Basic" Then
                SQL &= "(" & objinv.hourlyBasicSvcSQLQuery & ")"
            Else
                SQL &= "(" & objinv.timeSQLQuery & ")"
            End If
        Else
            SQL &= "(" & objinv.expenseSQLQuery & ")"
        End If
        dt = gf_GetDataTable2( DirectCast( System.Web.HttpContext.Current.Session( "cnGlobal" ), SqlConnection), SQL )

        If dt Is Nothing Then
            Return False
        Else
            For i As Integer = 0 To dt.Rows.Count - 1
                SQL = "UPDATE time_expense SET invoiced_amount = "
                ' No-charge slips (charge_status_id 0) and all fixed-fee time are set to 0.
                ' Otherwise an existing positive invoiced_amount is kept, then a positive total is
                ' used, else 0. For example, invoiced 0 with total 80 gives 80, and invoiced 60
                ' with total 80 stays 60.
                If dt.Rows(i)("charge_status_id") = 0 Or isFixedFeeTime Then
                    SQL &= 0
                ElseIf IsNumeric(dt.Rows(i)("total") & "") Then
                    If IsNumeric(dt.Rows(i)("invoiced_amount")) AndAlso dt.Rows(i)("invoiced_amount") > 0 Then
                        SQL &= CDbl(dt.Rows(i)("invoiced_amount"))
                    ElseIf dt.Rows(i)("total") > 0 Then
                        SQL &= CDbl(dt.Rows(i)("total"))
                    Else
                        SQL &= 0
                    End If
                Else
                    SQL &= "ISNULL(invoiced_amount, 0)"
                End If
                SQL &= " WHERE time_expense_id = '" & dt.Rows(i)("time_expense_id").ToString & "'"
                objsql.ExecuteSql(SQL, False)
            Next
            Return True
        End If
    End Function
    ''' <summary>
    ''' Finds the project's unbilled time slips and stores their IDs in timeSQLQuery as a quoted,
    ''' comma-separated list for later IN clauses. Hourly Rate, Multiple of DSE/DPE, or pAdditOnly
    ''' take complete, approved or no-charge slips. Other cases take draft or approved slips outside
    ''' hourly-fee phases. Both queries need slip type 1, a non-null charge status other than -1,
    ''' and an uncapped job code.
    ''' </summary>
    Public Shared Sub getUnbilledTimeSlips(pProjectID As String, objinv As Invoice, ol_client_id As Integer, pSlipsReqApproval As Boolean, Optional pAdditOnly As Boolean = True)
        'added option to be able to get only the additional slips
        'Only possible if invoice method is not Hourly Rate
        Dim objsql As New SQLNative
        Dim dt As New Datatable
        Dim SQL As String
        ' Single quotes are doubled because the project ID is placed straight into the SQL text.
        pProjectID = Replace(pProjectID, "'", "''")
        If objinv.invoice_method = "Hourly Rate" Or objinv.invoice_method = "Multiple of DSE/DPE" Or pAdditOnly = True Then
            SQL = "SELECT TE.time_expense_id FROM time_expense TE, [user_table] U, contact C " & _
            "WHERE TE.ol_client_id = " & ol_client_id & " AND TE.project_id = '{" & pProjectID & "}' " & _
                "AND (TE.completion_image LIKE '%slip_complete%' OR TE.completion_image LIKE '%slip_approved%' OR TE.completion_image LIKE '%nocharge%') " & _
                " AND (TE.charge_status_id <> -1 AND TE.charge_status_id IS NOT NULL) AND TE.slip_type_id = 1 " & _
                " AND U.contact_id = C.contact_id AND TE.user_id = U.user_id " & _
                "AND TE.job_code_id IN (SELECT j.project_job_code_id FROM project_job_code j WHERE j.ol_client_id = " & ol_client_id & " " & _
                                    "AND j.project_id = '{" & pProjectID & "}' AND (j.flag_cap = 0 OR j.flag_cap IS NULL))"
        Else
            SQL = "SELECT TE.time_expense_id FROM time_expense TE WHERE TE.ol_client_id = " & ol_client_id & " AND TE.project_id = '{" & pProjectID & "}' " & _
                "AND (TE.completion_image LIKE '%slip_draft%' OR TE.completion_image LIKE '%slip_approved%') " & _
                " AND (TE.charge_status_id <> -1 AND TE.charge_status_id IS NOT NULL) AND TE.slip_type_id = 1 " & _
                " AND TE.job_code_id IN " & _
                "(SELECT DISTINCT PJC.project_job_code_id " & _
                " FROM project_job_code PJC WHERE PJC.project_id = '{" & pProjectID & "}' AND PJC.ol_client_id = " & ol_client_id & _
                " AND (PJC.flag_cap = 0 OR PJC.flag_cap IS NULL))" & _
                " AND TE.phase_id NOT IN " & _
                "(SELECT DISTINCT PP.project_phase_id FROM project_phase PP " & _
                "WHERE PP.project_id = '{" & pProjectID & "}' AND PP.ol_client_id = " & ol_client_id & " AND PP.flag_hourly_fee = 1) "
        End If

        If pSlipsReqApproval Then
            SQL &= " AND TE.flag_approved = 1 "
        End If

        ' A start bound is added only when both cutoff dates are set; otherwise only the end date
        ' limits the slips.
        If objinv.cutOffStart <> "" And objinv.cutOffEnd <> "" Then
            SQL &= " AND TE.slip_date <= '" & Replace(objinv.cutOffEnd, "'", "''") & "' " & _
                "AND TE.slip_date >= '" & Replace(objinv.cutOffStart, "'", "''") & "'"
        Else
            SQL &= " AND TE.slip_date <= '" & Replace(objinv.cutOffEnd, "'", "''") & "'"
        End If
        SQL &= " ORDER BY TE.slip_date ASC "

        'This insures that the slips will be listed last in the case of a general invoice or last manually invoiced (in the case of fixed fee to rate reversal)
        dt = gf_GetDataTable2( DirectCast( System.Web.HttpContext.Current.Session( "cnGlobal" ), SqlConnection), SQL )
        ' The list is cleared first, so an empty result leaves timeSQLQuery as an empty string.
        objinv.timeSQLQuery = ""
        If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
            For Each dr As DataRow In dt.Rows
                objinv.timeSQLQuery &= "'"
                objinv.timeSQLQuery &= dr(0).ToString
                objinv.timeSQLQuery &= "'"
                objinv.timeSQLQuery &= ", "
            Next
        End If
        If objinv.timeSQLQuery <> "" Then
            ' Cuts the string at the last comma to drop the trailing ", ". For example, "'A', 'B',
            ' " becomes "'A', 'B'".
            objinv.timeSQLQuery = objinv.timeSQLQuery.Remove(objinv.timeSQLQuery.LastIndexOf(","))
        End If

    End Sub
    ''' <summary>
    ''' Adds tax for each slip in hourlyBasicSvcSQLQuery, using the per-row results of applyTax, to
    ''' hourlyBasicSvcTax1 and hourlyBasicSvcTax2, then recomputes hourlyBasicSvcTotal_withTax. The
    ''' tax fields are increased with +=, so a second call adds the same tax again.
    ''' ls_AdjustmentType and ls_AdjustmentBy go through CDbl and must hold numeric text.
    ''' </summary>
    private Shared function calculateHourlyBasicSvcTax(byref objinv as Invoice, ls_AdjustmentType as String,ls_AdjustmentBy as String, ld_AdjustmentValue as Double)
        Dim objsql As new SQLNative
        Dim ds as new Dataset
        dim slipAmount as Double
        Dim tax1 as Double
        Dim tax2 as Double
        Dim adjValue as Double
        Dim totalTax1 as Double
        Dim totalTax2 as Double


        Dim SQL As String = "SELECT time_expense_id, isnull(invoiced_amount,0) as invoiced_amount, slip_type_id, isnull(tax1,0) as tax1, isnull(tax2,0) as tax2, isnull(markup,0) as markup " & _
                            "from time_expense where time_expense_id IN (" & objinv.hourlyBasicSvcSQLQuery & ")"
        ds = objsql.ExecuteSqlDataSet(SQL)

        For i As Integer = 0 To ds.Tables(0).Rows.Count - 1
            ' applyTax overwrites objinv.tax1 and tax2 on every call, so each row's values are
            ' copied out before the next row.
            applyTax(ds.Tables(0).Rows(i), objinv)
            tax1 = objinv.tax1
            tax2 = objinv.tax2

            If CDbl(ls_AdjustmentType) = 1 Then                
                If CDbl(ls_AdjustmentBy) = 0 Then
                    adjValue += ds.Tables(0).Rows(0)("invoiced_amount") * ld_AdjustmentValue
                Else
                    adjValue += ld_AdjustmentValue
                End If
                slipAmount = ds.Tables(0).Rows(0)("invoiced_amount") + adjValue

                totalTax1 += tax1
                totalTax2 += tax2
            Else
                totalTax1 += tax1
                totalTax2 += tax2
            End If
        Next i

        objinv.hourlyBasicSvcTax1 += totalTax1
        objinv.hourlyBasicSvcTax2 += totalTax2
        objinv.hourlyBasicSvcTotal_withTax = objinv.hourlyBasicSvcTotal + objinv.hourlyBasicSvcTax1 + objinv.hourlyBasicSvcTax2

        Return True
    End function
    ''' <summary>
    ''' Sets objinv.tax1 and tax2 for one slip row. The base is invoiced_amount for slip type 1, and
    ''' invoiced_amount plus markup for any other type. The tax rates are used as plain multipliers:
    ''' for example, an expense of 100 with 10 markup and a tax1 of 0.05 gives 110 × 0.05 = 5.5. A
    ''' rate of 0 or less leaves that tax at 0.
    ''' </summary>
    private Shared function applyTax(pRow as DataRow, ByRef objinv as Invoice) As Boolean
        Dim iTotal As Double
        objinv.tax1 = 0
        objinv.tax2 = 0

        If pRow("slip_type_id") = 1 Then
            iTotal = pRow("invoiced_amount")
        else
            'This if block is executed when Expense - tax > mku block is executed ... only when complete image is expense. 
            'Never enters here when complete image is slip_complete
            iTotal = pRow("invoiced_amount") + pRow("markup")
        End If

        If pRow("tax1") > 0 Then
            objinv.tax1 = iTotal * pRow("tax1")
        End If

        If pRow("tax2") > 0 Then
            objinv.tax2 = iTotal * pRow("tax2")
        End If
        Return True
    End Function
End Class
