Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.Mail
Imports System.Drawing.Imaging
Partial Public Class Invoice
    <ThreadStatic()> Private Shared strSQL As String

    Private Shared Function applyTax_time(ByRef objinv As Invoice, ByVal pQType As String) As Boolean
        'here we calculate both the taxes
        Dim SQLHelper As New SQLNative()
        Dim dt_taxUpdate As New DataTable
        ' The query ends in IN, so the chosen subquery text must be a SELECT that returns one
        ' column of time_expense_id values. It is wrapped in parentheses below.
        Dim strTaxSqlQuery As String = "SELECT time_expense_id, tax1, tax2, flag_tax1, flag_tax2, invoiced_amount from time_expense where time_expense_id IN "
        Dim t As Integer
        Dim rowTax1, rowTax2, time_tax1, time_tax2 As Double

        ' Only the exact value "Basic" picks hourlyBasicSvcSQLQuery. Any other pQType, including
        ' an empty one, uses timeSQLQuery.
        If pQType = "Basic" Then
            strTaxSqlQuery += "(" & objinv.hourlyBasicSvcSQLQuery & ")"
        Else
            strTaxSqlQuery += "(" & objinv.timeSQLQuery & ")"
        End If
        ' The connection comes from the "cnGlobal" session entry, so this needs a current
        ' HttpContext with session state.
        Dim cnGlobal As SqlConnection = HttpContext.Current.Session("cnGlobal")
        dt_taxUpdate = gf_GetDataTable2(cnGlobal, strTaxSqlQuery)
        ' A Nothing result returns True without touching objinv, so timeTax1, timeTax2 and
        ' timeTaxTotal keep their earlier values.
        If dt_taxUpdate Is Nothing Then Return True
        For t = 0 To dt_taxUpdate.Rows.Count - 1
            ' AndAlso keeps the > 0 comparison away from NULL or text amounts. Rows with a
            ' non-numeric, zero or negative invoiced_amount add nothing to either tax.
            If IsNumeric(dt_taxUpdate.Rows(t).Item("invoiced_amount")) AndAlso dt_taxUpdate.Rows(t).Item("invoiced_amount") > 0 Then
                'make sure the values are not null
                If Not IsNumeric(dt_taxUpdate.Rows(t).Item("tax1") & "") Then
                    dt_taxUpdate.Rows(t).Item("tax1") = 0
                End If
                If Not IsNumeric(dt_taxUpdate.Rows(t).Item("tax2") & "") Then
                    dt_taxUpdate.Rows(t).Item("tax2") = 0
                End If

                If Not IsNumeric(dt_taxUpdate.Rows(t).Item("flag_tax1") & "") Then
                    dt_taxUpdate.Rows(t).Item("flag_tax1") = 0
                End If
                If Not IsNumeric(dt_taxUpdate.Rows(t).Item("flag_tax2") & "") Then
                    dt_taxUpdate.Rows(t).Item("flag_tax2") = 0
                End If
                'calculate tax1
                If dt_taxUpdate.Rows(t).Item("flag_tax1") = 1 Then
                    rowTax1 = dt_taxUpdate.Rows(t).Item("invoiced_amount") * dt_taxUpdate.Rows(t).Item("tax1")
                Else
                    rowTax1 = 0
                End If

                'calculate tax2
                If dt_taxUpdate.Rows(t).Item("flag_tax2") = 1 Then
                    rowTax2 = dt_taxUpdate.Rows(t).Item("invoiced_amount") * dt_taxUpdate.Rows(t).Item("tax2")
                Else
                    rowTax2 = 0
                End If

                ' time_tax1 and time_tax2 are locals that start at 0, so they hold only this
                ' call's rows.
                time_tax1 += rowTax1
                time_tax2 += rowTax2
            End If
        Next
        ' The tax fields are overwritten but timeTaxTotal is added to. Suppose one call sums 10
        ' and 5 and a second call sums 4 and 1. Afterwards timeTax1 is 4 and timeTax2 is 1, while
        ' timeTaxTotal has grown by 15 + 5 = 20.
        objinv.timeTax1 = time_tax1
        objinv.timeTax2 = time_tax2
        objinv.timeTaxTotal += (objinv.timeTax1 + objinv.timeTax2)
        Return True
    End Function
    Private Shared Function calculateHourlyBasicSvcTotal(ByRef objinv As Invoice) As Boolean
        Dim SQLHelper As New SQLNative()
        Dim hourlyAmountDatatable As New DataTable
        ' This sums the same rows that applyTax_time picks for "Basic", but it runs through
        ' SQLHelper instead of the session connection.
        Dim strHourAmountsSqlQuery As String = "SELECT time_expense_id, invoiced_amount from time_expense where time_expense_id IN " & "(" & objinv.hourlyBasicSvcSQLQuery & ")"
        Dim iTotal As Double
        iTotal = 0 ' initialize total
        Dim i As Integer
        hourlyAmountDatatable = SQLHelper.ExecuteSqlDatatable(strHourAmountsSqlQuery)
        For i = 0 To hourlyAmountDatatable.Rows.Count - 1
            ' Unlike applyTax_time, no IsNumeric test guards this, so each row's invoiced_amount
            ' must convert to Double.
            iTotal += hourlyAmountDatatable.Rows(i).Item("invoiced_amount")
        Next
        ' hourlyBasicSvcTotal accumulates across calls and receives even a zero total.
        objinv.hourlyBasicSvcTotal += iTotal
        'Now that we have  total we can see that if the total is not 0 then we can display the time adjust blocks
        If iTotal > 0 Then
            objinv.showTimeAdj = "1"
            objinv.timeTotal += iTotal
        End If
        Return True
    End Function
    '====================================================================================
    ' Function ff_CalculatePreviousBalance : returns the account balance of the latest invoice of the project
    '====================================================================================
    Private Shared Function ff_CalculatePreviousBalance(ByVal pProjectID As String) As Double
        ' The scalar is held as a String so it can be tested with IsNumeric before it is
        ' converted.
        Dim lsBalance As String
        Dim SQLHelper As New SQLNative()
        Try
            ' Single quotes are doubled before the id is put into the literal. The id is then
            ' wrapped in braces, so callers pass the bare GUID text.
            pProjectID = Replace(pProjectID, "'", "''")
            ' The subquery picks the project's invoice with the latest invoice_date, and the outer
            ' query reads that invoice's account_balance. With no invoice, or a NULL balance, the
            ' result below becomes 0.
            strSQL = "SELECT i.account_balance FROM invoice i WHERE i.invoice_id = (SELECT TOP(1) ii.invoice_id FROM invoice ii WHERE ii.ol_client_id = 1 AND ii.project_id = " & _
                     "'{" & pProjectID & "}' ORDER BY ii.invoice_date DESC)"

            lsBalance = SQLHelper.ExecuteScalar(strSQL)
            If Not IsNumeric(lsBalance) Then
                ' Assigning 0 to the String gives "0", which CType then turns into 0.0.
                lsBalance = 0
            End If
            Return (CType(lsBalance, Double))
        Catch ex As Exception
            ' Database errors are rethrown to the caller, unlike ff_SetAdjustmentTotals, which
            ' returns 0.
            Throw
        End Try
    End Function
    '====================================================================================
    ' Function ff_SetAdjustmentTotals : Get the adjustment amount from the project_bill table;
    ' halves the total adjustments when both a capped and an uncapped amount exist
    '====================================================================================
    Private Shared Function ff_SetAdjustmentTotals(ByRef objinv As Invoice, ByVal pProjectID As String, ByVal pAdjustmentType As String, ByVal pAdjustmentBy As String, ByVal pAdjustmentValue As Double) As Double
        Dim lsAdjValue As String
        Dim SQLHelper As New SQLNative()
        Try
            pProjectID = Replace(pProjectID, "'", "''")
            strSQL = "SELECT adjustment_amount FROM project_bill pb WHERE pb.ol_client_id = 1 AND pb.project_id = " & _
                               "'{" & pProjectID & "}' "

            ' The return value is this project_bill adjustment_amount, or 0 when it is not
            ' numeric.
            lsAdjValue = SQLHelper.ExecuteScalar(strSQL)

            If Not IsNumeric(lsAdjValue) Then
                lsAdjValue = 0
            End If

            ' This halving is a side effect on objinv, separate from the returned value, and it
            ' happens on every call. For example, with cap_amount 100, no_cap_amount 50 and
            ' clc_total_adjustments 300, the adjustments become 150, and a second call would make
            ' them 75.
            If objinv.cap_amount > 0 AndAlso objinv.no_cap_amount > 0 Then
                objinv.clc_total_adjustments = objinv.clc_total_adjustments / 2
            End If

            Return (CType(lsAdjValue, Double))
        Catch ex As Exception
            ' Any failure returns 0 without rethrowing. If the lookup throws, the halving step is
            ' skipped.
            Return (CType(0, Double))
        End Try
    End Function

    '====================================================================================
    ' Function : Calculate Due date :: IF the Pay Terms is something not available then make it for 30 days
    '====================================================================================
    Private Shared Function ff_CalcDueDate(ByRef objinv As Invoice) As Date
        Dim ldtDueDate As Date
        Dim lsPayTerms As String
        Dim SQLHelper As New SQLNative()
        ' This local strSQL hides the shared ThreadStatic field for this method.
        Dim strSQL As String
        Try
            ' The payment_terms id is joined to value_lists_values, and its description counts as
            ' a day count only when it is numeric.
            strSQL = "SELECT description from project_bill pb inner join value_lists_values vlv on pb.payment_terms = vlv.vl_values_id WHERE project_id = " & _
                     "'{" & Replace(objinv.project_id.ToString, "'", "''") & "}' "
            lsPayTerms = SQLHelper.ExecuteScalar(strSQL)

            ' When there is no row or the description is non-numeric, 30 days are used. For
            ' example, a description of "45" adds 45 days to invoice_date.
            If Not IsNumeric(lsPayTerms) Then
                lsPayTerms = 30 'default pay terms in days
            End If
            Return (DateAdd(DateInterval.Day, CType(lsPayTerms, Integer), DateTime.Parse(objinv.invoice_date)))
        Catch ex As Exception
            ' Any failure, including an invoice_date that DateTime.Parse cannot read, returns
            ' Date.MinValue. Callers must test for that value instead of catching an error.
            Return (Date.MinValue)
        End Try
    End Function
    'sums the time, expense and fixed fee taxes into the invoice tax totals
    Private Shared Function ff_AllTaxCalcs(ByRef objinv As Invoice) As Boolean
        'to prevent errors if there has been no tax created yet
        Try
            ' The time, expense and fixed-fee parts must already be set when this runs. For
            ' example, tax1 parts of 10 + 4 + 6 give tax_amount1 20, and with tax_amount2 at 5,
            ' taxTotal is 25.
            objinv.tax_amount1 = (objinv.timeTax1 + objinv.expenseTax1 + objinv.fixedFeeTax1)
            objinv.tax_amount2 = (objinv.timeTax2 + objinv.expenseTax2 + objinv.fixedFeeTax2)
            objinv.taxTotal = CType(objinv.tax_amount1 + objinv.tax_amount2, Double)
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function
    ' my function for proper calculations and set up related to payment to and from retainer and credit
    Private Shared Function ff_AllPaymentCalcs(ByVal pProjectID As String, ByRef objinv As Invoice, ByVal pShowRetainer As Boolean) As Boolean
        ' One String buffer is reused for each scalar result and reset to 0 between queries.
        Dim lsPaymentReceived As String
        Dim SQLHelper As New SQLNative()
        Dim strSQL As String

        Dim datareader As SqlDataReader
        Try
            pProjectID = Replace(pProjectID, "'", "''")
            ' Only items whose invoice_id_on is NULL are counted, both here and in every later
            ' query except the retainer-balance sum.
            strSQL = "SELECT SUM(TI.amount) FROM [transaction_items] TI WHERE TI.ol_client_id = 1 AND TI.project_id = " & _
                                "'{" & pProjectID & "}' AND TI.flag_payment = 1 AND TI.invoice_id_on IS NULL"
            lsPaymentReceived = SQLHelper.ExecuteScalar(strSQL)

            If Not IsNumeric(lsPaymentReceived) Then
                lsPaymentReceived = 0
            End If
            ' payment_received is set here and then increased by a retainer amount further down,
            ' so that step must come after this one.
            objinv.payment_received = lsPaymentReceived

            lsPaymentReceived = 0
            strSQL = "SELECT SUM(TI.amount) FROM [transaction_table] T INNER JOIN [transaction_items] TI ON T.trans_id = TI.trans_id WHERE T.ol_client_id = 1 AND T.project_id = " & _
                     "'{" & pProjectID & "}' AND T.flag_payment_to_retainer = 1 AND TI.invoice_id_on IS NULL"
            lsPaymentReceived = SQLHelper.ExecuteScalar(strSQL)
            If Not IsNumeric(lsPaymentReceived) Then
                lsPaymentReceived = 0
            End If
            objinv.retainer_payment_to = lsPaymentReceived

            lsPaymentReceived = 0

            ' The derived table splits each retainer-withdrawal amount by invoice_id. Rows with an
            ' invoice_id go to retainerFrom and rows without one go to retainerFromForInvoice. For
            ' example, items of 100 and 40 give 100 and 40.
            strSQL = "SELECT SUM(retainerFrom) as retainerFrom, SUM(retainerFromForInvoice) as retainerFromForInvoice " & _
            "FROM(SELECT CASE WHEN invoice_id IS NOT NULL THEN ISNULL(T.amount,0) ELSE 0 END As retainerFrom, " & _
            "CASE WHEN invoice_id IS NULL THEN ISNULL(T.amount, 0) ELSE 0 END As retainerFromForInvoice, " & _
            "invoice_id, TI.transaction_item_id FROM [transaction_items] TI INNER JOIN [transaction_table] T " & _
            "ON T.trans_id = TI.trans_id WHERE T.ol_client_id = 1 AND T.project_id = " & _
            "'{" & pProjectID & "}' AND T.flag_payment_from_retainer = 1 AND TI.invoice_id_on IS NULL) TRANS"

            datareader = SQLHelper.ExecuteSqlReader(strSQL)

            ' An aggregate with no GROUP BY returns one row even when nothing matches, but with
            ' NULL sums. Those NULLs fail IsNumeric and become 0.
            If datareader.HasRows Then
                datareader.Read()
                If Not IsNumeric(datareader.Item("retainerFrom") & "") Then
                    objinv.retainer_payment_from = 0
                Else
                    objinv.retainer_payment_from = datareader.Item("retainerFrom")
                End If

                If Not IsNumeric(datareader.Item("retainerFromForInvoice") & "") Then
                    objinv.retainerFromForInvoice = 0
                Else
                    objinv.retainerFromForInvoice = datareader.Item("retainerFromForInvoice")
                End If
            End If

            ' pShowRetainer picks which retainer total counts as paid. With payment_received 500
            ' and the amounts above, the result is 600 when True and 540 when False.
            If pShowRetainer = True Then
                objinv.payment_received += objinv.retainer_payment_from
            Else
                objinv.payment_received += objinv.retainerFromForInvoice
            End If
            ' The reader is closed before the credits query opens another one on the same
            ' variable.
            datareader.Close()

            strSQL = "SELECT SUM(T.amount) FROM [transaction_table] T INNER JOIN [transaction_items] TI ON T.trans_id = TI.trans_id WHERE T.ol_client_id = 1 AND T.project_id = " & _
                              "'{" & pProjectID & "}' AND T.flag_refund_retainer = 1 AND TI.invoice_id_on IS null"
            lsPaymentReceived = SQLHelper.ExecuteScalar(strSQL)
            If Not IsNumeric(lsPaymentReceived) Then
                lsPaymentReceived = 0
            End If
            objinv.retainer_refund = lsPaymentReceived

            'added because the retainer balance text wasn't being appropriately calculated and displayed 
            'on invoices with a pre-existing retainer amount and no transactions
            lsPaymentReceived = 0
            ' This sum has no invoice_id_on filter. Retainer rows with flag_retainer_payment_to =
            ' 1 add, and those with the flag NULL or 0 subtract. Other trans_types give NULL,
            ' which SUM ignores. For example, 300 paid in and 120 with flag 0 give 180.
            strSQL = "SELECT SUM (CASE WHEN T.trans_type = 'Retainer' AND T.flag_retainer_payment_to = 1 THEN T.amount " & _
              "WHEN T.trans_type = 'Retainer' AND (T.flag_retainer_payment_to IS NULL OR T.flag_retainer_payment_to = 0) THEN T.amount * -1 ELSE NULL END) AS 'Retainer' " & _
              "FROM transaction_items t WHERE t.ol_client_id = 1 AND t.project_id = " & _
              "'{" & pProjectID & "}'"

            lsPaymentReceived = SQLHelper.ExecuteScalar(strSQL)
            If Not IsNumeric(lsPaymentReceived) Then
                lsPaymentReceived = 0
            End If
            objinv.retainer_balance = lsPaymentReceived
            'end of added retainer
            lsPaymentReceived = 0

            ' Credits are split by invoice_id the same way as retainer withdrawals, but they are
            ' not added to payment_received here.
            strSQL = "SELECT SUM(credits) as credits, SUM(creditsForInvoice) as creditsForInvoice " & _
            "FROM(SELECT CASE WHEN invoice_id IS NOT NULL THEN ISNULL(T.amount,0) ELSE 0 END As credits, " & _
            "CASE WHEN invoice_id IS NULL THEN ISNULL(T.amount, 0) ELSE 0 END As creditsForInvoice, " & _
            "invoice_id, TI.transaction_item_id FROM [transaction_items] TI INNER JOIN [transaction_table] T " & _
            "ON T.trans_id = TI.trans_id WHERE T.ol_client_id = 1 AND T.project_id = " & _
            "'{" & pProjectID & "}' AND T.flag_credit = 1 AND TI.invoice_id_on IS NULL) TRANS"

            datareader = SQLHelper.ExecuteSqlReader(strSQL)

            If datareader.HasRows Then
                datareader.Read()
                If Not IsNumeric(datareader.Item("credits") & "") Then
                    objinv.credit_payment = 0
                Else
                    objinv.credit_payment = datareader.Item("credits")
                End If

                If Not IsNumeric(datareader.Item("creditsForInvoice") & "") Then
                    objinv.creditsForInvoice = 0
                Else
                    objinv.creditsForInvoice = datareader.Item("creditsForInvoice")
                End If
            End If

            datareader.Close()

            strSQL = "SELECT SUM(TI.amount) FROM [transaction_items] TI WHERE TI.ol_client_id = 1 AND TI.project_id = " & _
                     "'{" & pProjectID & "}' AND TI.flag_refund = 1 AND TI.invoice_id_on IS null "
            lsPaymentReceived = SQLHelper.ExecuteScalar(strSQL)
            If Not IsNumeric(lsPaymentReceived) Then
                lsPaymentReceived = 0
            End If
            objinv.refund_amount = lsPaymentReceived
            lsPaymentReceived = 0
            ' True is returned only when every query has finished. On an exception the fields set
            ' so far keep their new values and the rest keep their old ones.
            Return True 'if every thing is calculated properly
        Catch ex As Exception
            Return False
        End Try
    End Function
    '====================================================================================
    ' Function: fp_NoChargeCalcs - UPDATE all of the reimbursables to non charge so they are excluded from the invoice
    '====================================================================================
    Private Shared Function fp_NoChargeCalcs(ByVal pProjectID As String) As Boolean
        'Set Rejects to idle so they won't be charged to client
        Try
            'First set the invoice amounts to 0
            Dim SQLHelper As New SQLNative()
            pProjectID = Replace(pProjectID, "'", "''")
            ' This writes 0 to invoiced_amount in the database. It hits only the project's rows
            ' whose completion_image is the session IMAGE_PATH plus "slip_draft.png" and that are
            ' reimbursable or have charge_status_id 0.
            strSQL = "UPDATE time_expense SET invoiced_amount = 0 "
            ' fp_ApplyTax filters on the same draft image, so if this runs first, the zeroed rows
            ' add nothing to its amounts or taxes.
            strSQL += ("WHERE project_id = " & "'{" & pProjectID & "}' " & " AND completion_image = '" & Replace(HttpContext.Current.Session("IMAGE_PATH") & "", "'", "''") & "slip_draft.png' AND ")
            strSQL += ("(flag_reimbursable = 1 OR charge_status_id = 0)")
            SQLHelper.ExecuteSql(strSQL, False)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function


    '===========================================================================================
    ' Function fp_ApplyTax()  Applies the tax using sql aggregate functions opposed to  using application logic
    '== Apply tax function for Fee, Expense, and Time records
    '===========================================================================================
    Public Shared Sub fp_ApplyTax(ByVal ls_ProjectID As String, ByRef objInv As Invoice)
        Dim SQLHelper As New SQLNative()
        Dim dataReader As SqlDataReader
        'First, we need the Tax amounts for Fees
        Try
            Try
                ls_ProjectID = Replace(ls_ProjectID, "'", "''")
                ' Grouping by both flags gives at most one row per flag combination. A rate sum
                ' counts only in groups whose flag is nonzero, where applyTax_time needs exactly
                ' 1. For example, the group with flags 1 and 0 holding amounts 100 and 200 at tax1
                ' 0.05 gives Amt 300, Tax1 15 and Tax2 0.
                strSQL = "SELECT SUM(ISNULL(time_expense.invoiced_amount, 0)) AS Amt, " + _
                          "CASE WHEN time_expense.flag_tax1 <> 0 then SUM(time_expense.invoiced_amount * time_expense.tax1) else 0 end AS Tax1," + _
                          "CASE WHEN time_expense.flag_tax2<> 0 then SUM(time_expense.invoiced_amount * time_expense.tax2) else 0 end AS Tax2 " + _
                          "From time_expense WHERE project_id = " & "'{" & ls_ProjectID & "}' " + _
                          " AND completion_image = '" & Replace(HttpContext.Current.Session("IMAGE_PATH") & "", "'", "''") & "slip_draft.png'" + _
                          "AND slip_type_id = 1 GROUP BY flag_tax1,flag_tax2"

                dataReader = SQLHelper.ExecuteSqlReader(strSQL)
                ' Fields are reset only when at least one group exists, so with no draft rows the
                ' earlier time values stay. timeTaxTotal is assigned here, not added to as in
                ' applyTax_time.
                If dataReader.HasRows Then
                    objInv.timeTax1 = 0
                    objInv.timeTax2 = 0
                    objInv.hourlyBasicSvcTotal = 0
                    While dataReader.Read()
                        objInv.timeTax1 += dataReader.Item("Tax1")
                        objInv.timeTax2 += dataReader.Item("Tax2")
                        objInv.hourlyBasicSvcTotal += dataReader.Item("Amt")
                    End While
                    objInv.timeTaxTotal = objInv.timeTax1 + objInv.timeTax2
                    ' This follows the same positive-only rule as calculateHourlyBasicSvcTotal,
                    ' and timeTotal keeps accumulating.
                    If objInv.hourlyBasicSvcTotal > 0 Then
                        objInv.showTimeAdj = "1"
                        objInv.timeTotal += objInv.hourlyBasicSvcTotal
                    End If
                End If
                dataReader.Close()

                'Now, we need the Tax amounts for Expenses

                strSQL = "SELECT SUM(ISNULL(time_expense.invoiced_amount, 0)) AS Amt, " + _
                         "CASE WHEN time_expense.flag_tax1 <> 0 then SUM(time_expense.invoiced_amount * time_expense.tax1) else 0 end AS Tax1," + _
                         "CASE WHEN time_expense.flag_tax2<> 0 then SUM(time_expense.invoiced_amount * time_expense.tax2) else 0 end AS Tax2 " + _
                         "From time_expense WHERE project_id = " & "'{" & ls_ProjectID & "}' " + _
                         " AND completion_image = '" & Replace(HttpContext.Current.Session("IMAGE_PATH") & "", "'", "''") & "slip_draft.png'" + _
                         "AND slip_type_id = 2 GROUP BY flag_tax1, flag_tax2"
                ' The slip_type_id 2 groups feed the expense fields in the same way the first
                ' query feeds the time fields.
                dataReader = SQLHelper.ExecuteSqlReader(strSQL)
                If dataReader.HasRows Then
                    objInv.expenseTax1 = 0
                    objInv.expenseTax2 = 0
                    objInv.expenseTotal = 0
                    While dataReader.Read()
                        objInv.expenseTax1 += dataReader.Item("Tax1")
                        objInv.expenseTax2 += dataReader.Item("Tax2")
                        objInv.expenseTotal += dataReader.Item("Amt")
                    End While
                    ' This field receives the sum of the two expense tax amounts, not a rate. For
                    ' example, 8 and 2 give 10.
                    objInv.expense_tax_percent = objInv.expenseTax1 + objInv.expenseTax2

                    ' A positive expense_amount is added on top of the summed draft amounts, but
                    ' only when groups exist.
                    If objInv.expense_amount > 0 Then
                        objInv.expenseTotal = objInv.expenseTotal + objInv.expense_amount
                    End If
                    dataReader.Close()
                End If

            Catch ex As Exception
                Throw
            Finally
                ' Finally closes whichever reader is current, which covers the no-rows expense
                ' path and any exception.
                If dataReader IsNot Nothing Then dataReader.Close()
            End Try
        Catch ex As Exception
            ' Errors are rethrown unchanged. Fixed-fee taxes are not set here, so ff_AllTaxCalcs
            ' uses whatever fixedFeeTax1 and fixedFeeTax2 already hold.
            Throw
        End Try

    End Sub

End Class
