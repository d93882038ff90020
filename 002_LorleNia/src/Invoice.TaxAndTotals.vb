Imports System
Imports System.Web
Imports System.Data
Imports System.Drawing.Color
Imports System.Drawing
Imports System.Data.SqlClient
Imports System.Linq
Imports System.Drawing.Printing
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebControl
Imports System.Web.UI
Imports System.Web.Configuration
Imports System.Security.Cryptography
Imports System.Text.RegularExpressions
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Security
Imports Microsoft.VisualBasic
Imports LorleNia.Classes

Partial Public Class Invoice

#Region "Methods"

#Region "Private Methods"

    ''' <summary>
    ''' Sums tax 1 and tax 2 over the time rows whose ids the chosen subquery returns: "Basic" picks
    ''' hourlyBasicSvcSQLQuery and any other value picks timeSQLQuery. It returns True only when no
    ''' table comes back, leaving the tax fields untouched, and False once the totals are written.
    ''' timeTaxTotal is added to rather than set, so each call adds its taxes on top of what the
    ''' field already holds.
    ''' </summary>
    Private Shared Function applyTax_time(ByRef objinv As Invoice, pQType As String) As Boolean
        Dim sqlnative As New SQLNative()
        '------------------------------------------------------------
        'Purpose: Calculate must tax 1 and tax 2 
        '         tax1 =  sum of (value * accrued * tax1) 
        '         tax2 =  Sum of (value * accrued * tax2)
        '------------------------------------------------------------
        Dim dt As New DataTable
        ' pTimeTax1 and pTimeTax2 hold the running sums, while pTime1Tax1 and pTime1Tax2 hold one
        ' row's share and are reset for every counted row.
        Dim pTimeTax1 As Double = 0.0
        Dim pTimeTax2 As Double = 0.0
        Dim pTime1Tax1 As Double = 0.0
        Dim pTime1Tax2 As Double = 0.0
        ' The statement is completed below by wrapping one of the invoice's subqueries in the IN
        ' list.
        Dim strSQL As String = "SELECT time_expense_id, tax1, tax2, flag_tax1, flag_tax2, invoiced_amount from time_expense where time_expense_id IN "

        If pQType = "Basic" Then
            strSQL += "(" & objinv.hourlyBasicSvcSQLQuery & ")"
        Else
            strSQL += "(" & objinv.timeSQLQuery & ")"
        End If
        ' Reads through the SqlConnection stored in Session under "cnGlobal", so this needs a live
        ' HTTP session holding that connection.
        dt = mdlData.gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), strSQL)
        If dt Is Nothing Then
            Return True
        Else
            For idx As Integer = 0 To dt.Rows.Count - 1
                ' Rows whose invoiced amount is not numeric (DBNull included), zero or negative
                ' add nothing. AndAlso runs the comparison only after IsNumeric has passed.
                If IsNumeric(dt.Rows(idx).Item("invoiced_amount")) AndAlso dt.Rows(idx).Item("invoiced_amount") > 0 Then
                    ' Appending "" turns DBNull into an empty string, which IsNumeric rejects, so
                    ' missing tax rates and flags become 0. This edits only the in-memory
                    ' DataTable row.
                    If Not IsNumeric(dt.Rows(idx).Item("tax1") & "") Then
                        dt.Rows(idx).Item("tax1") = 0
                    End If

                    If Not IsNumeric(dt.Rows(idx).Item("tax2") & "") Then
                        dt.Rows(idx).Item("tax2") = 0
                    End If

                    If Not IsNumeric(dt.Rows(idx).Item("flag_tax1") & "") Then
                        dt.Rows(idx).Item("flag_tax1") = 0
                    End If

                    If Not IsNumeric(dt.Rows(idx).Item("flag_tax2") & "") Then
                        dt.Rows(idx).Item("flag_tax2") = 0
                    End If

                    ' Only a flag equal to exactly 1 turns the tax on. Any other value, 0
                    ' included, leaves that tax at 0 for the row.
                    If dt.Rows(idx).Item("flag_tax1") = 1 Then
                        ' The tax column holds a rate: an invoiced amount of 200 with tax1 0.05
                        ' and flag_tax1 1 adds 10 to tax 1.
                        pTime1Tax1 = CDbl(dt.Rows(idx).Item("invoiced_amount") * dt.Rows(idx).Item("tax1"))
                    Else
                        pTime1Tax1 = 0
                    End If

                    If dt.Rows(idx).Item("flag_tax2") = 1 Then
                        pTime1Tax2 = CDbl(dt.Rows(idx).Item("invoiced_amount") * dt.Rows(idx).Item("tax2"))
                    Else
                        pTime1Tax2 = 0
                    End If

                    pTimeTax1 += pTime1Tax1
                    pTimeTax2 += pTime1Tax2
                End If
            Next
            ' The per-source fields are overwritten with this call's sums. ff_AllTaxCalcs later
            ' reads them.
            objinv.timeTax1 = pTimeTax1
            objinv.timeTax2 = pTimeTax2
            objinv.timeTaxTotal += objinv.timeTax1 + objinv.timeTax2
            Return False
        End If
    End Function

    ''' <summary>
    ''' Adds up the invoiced amounts of the rows picked by hourlyBasicSvcSQLQuery and always returns
    ''' True. Non-numeric amounts are skipped, but negative ones count, unlike in applyTax_time. For
    ''' example, amounts 100, 50 and NULL give 150.
    ''' </summary>
    Private Shared Function calculateHourlyBasicSvcTotal(ByRef objinv As Invoice) As Boolean
        Dim sqlnative As New SQLNative()
        Dim dt As New DataTable
        Dim iTotal As Double
        iTotal = 0

        Dim strSQL As String = "SELECT time_expense_id, invoiced_amount from time_expense where time_expense_id IN (" & objinv.hourlyBasicSvcSQLQuery & ")"
        dt = sqlnative.ExecuteSqlDatatable(strSQL)
        For idx As Integer = 0 To dt.Rows.Count - 1

            If IsNumeric(dt.Rows(idx).Item("invoiced_amount")) Then iTotal += dt.Rows(idx).Item("invoiced_amount")

        Next

        ' hourlyBasicSvcTotal is added to on every call, even when the sum is zero or negative.
        objinv.hourlyBasicSvcTotal += iTotal
        ' Only a positive sum turns on showTimeAdj and is added to timeTotal. A zero or negative
        ' sum leaves both as they were.
        If iTotal > 0.0 Then
            objinv.showTimeAdj = "1"
            objinv.timeTotal += iTotal
        End If

        Return True

    End Function

    ''' <summary>
    ''' Returns the account_balance of the project's newest invoice by invoice_date, for
    ''' ol_client_id 1. No invoice, or a non-numeric balance, gives 0.
    ''' </summary>
    Private Shared Function ff_CalculatePreviousBalance(pProjectID As String) As Double
        Try
            Dim pBal As String
            Dim sqlnative As New SQLNative()
            ' Doubling single quotes keeps a quote in the id from ending the string literal in the
            ' SQL.
            pProjectID = Replace(pProjectID, "'", "''")
            strSQL = "SELECT i.account_balance " & _
                     "FROM invoice i " & _
                     "WHERE i.invoice_id = (SELECT TOP(1) ii.invoice_id FROM invoice ii WHERE ii.ol_client_id = 1 AND ii.project_id = '{" & pProjectID & "}' ORDER BY ii.invoice_date DESC)"
            pBal = sqlnative.ExecuteScalar(strSQL)
            If Not IsNumeric(pBal) Then pBal = 0

            Return CDbl(pBal)

        Catch ex As Exception
            ' Unlike most helpers here, this one passes failures on to the caller instead of
            ' returning a default.
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns the project's stored adjustment_amount, or 0 when it is missing or not numeric. It
    ''' also halves clc_total_adjustments when cap_amount and no_cap_amount are both positive. The
    ''' halving repeats on every call: 80 becomes 40, then 20.
    ''' </summary>
    Private Shared Function ff_SetAdjustmentTotals(ByRef objinv As Invoice, pProjectID As String, pAdjustmentType As String, pAdjustmentBy As String, pAdjustmentValue As Double) As Double
        Try
            Dim pBal As String
            Dim sqlnative As New SQLNative()
            pProjectID = Replace(pProjectID, "'", "''")
            strSQL = "SELECT adjustment_amount FROM project_bill pb WHERE pb.ol_client_id = 1 AND pb.project_id = '{" & pProjectID & "}' "
            pBal = sqlnative.ExecuteScalar(strSQL)
            If Not IsNumeric(pBal) Then pBal = 0
            If ((objinv.cap_amount > 0) And (objinv.no_cap_amount > 0)) Then
                objinv.clc_total_adjustments = objinv.clc_total_adjustments / 2
            End If

            Return CDbl(pBal)

        Catch ex As Exception
            ' Any failure returns 0.0, so a failed read looks the same as a project with no
            ' adjustment.
            Return 0.0
        End Try
    End Function

    ''' <summary>
    ''' Due date is invoice_date plus the payment-terms days. The terms come from the description of
    ''' the value-list entry linked to the project's bill settings.
    ''' </summary>
    Private Shared Function ff_CalcDueDate(ByRef objinv As Invoice) As Date
        Try
            Dim pTerms As String
            Dim strSQL As String

            Dim sqlnative As New SQLNative()
            strSQL = "SELECT description from project_bill pb inner join value_lists_values vlv on pb.payment_terms = vlv.vl_values_id" &
                     " WHERE project_id = '{" & objinv.project_id.ToString() & "}' "
            pTerms = sqlnative.ExecuteScalar(strSQL)
            ' Only a numeric description is used as the number of days. A description of "45"
            ' gives 45 days, while a non-numeric one such as "Net 30", or no row at all, falls
            ' back to 30.
            If Not IsNumeric(pTerms) Then
                pTerms = 30  'Default to 30 if nothing marked as terms
            End If

            ' DateTime.Parse reads invoice_date with the current culture's date rules. A value it
            ' can't parse throws, and the Catch below handles it.
            Return DateAdd(DateInterval.Day, CInt(pTerms), DateTime.Parse(objinv.invoice_date))

        Catch ex As Exception
            ' Nothing for a Date is DateTime.MinValue, so callers see that value on any failure
            ' rather than a null.
            Return Nothing

        End Try

    End Function

    ''' <summary>
    ''' Combines the time, expense and fixed-fee taxes into the invoice's two tax amounts and their
    ''' total. It reads the per-source fields, so run it after they are filled. For example,
    ''' timeTax1 10, expenseTax1 2 and fixedFeeTax1 0 give tax_amount1 12.
    ''' </summary>
    Private Shared Function ff_AllTaxCalcs(ByRef objinv As Invoice) As Boolean
        Try
            objinv.tax_amount1 = objinv.timeTax1 + objinv.expenseTax1 + objinv.fixedFeeTax1
            objinv.tax_amount2 = objinv.timeTax2 + objinv.expenseTax2 + objinv.fixedFeeTax2
            objinv.taxTotal = objinv.tax_amount1 + objinv.tax_amount2
        Catch
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Runs seven queries in order over the project's transaction items not yet attached to an
    ''' invoice (invoice_id_on IS NULL). They fill payments received, retainer payments to and from,
    ''' retainer refunds, retainer balance, credits and refunds. Any failure returns False and
    ''' leaves the fields set so far in place.
    ''' </summary>
    Private Shared Function ff_AllPaymentCalcs(pProjectID As String, ByRef objinv As Invoice, pShowRetainer As Boolean) As Boolean

        Try
            Dim sqlnative As New SQLNative()
            Dim strVal As String
            pProjectID = Replace(pProjectID, "'", "''")

            'Calculate the Payment_Received Total
            strSQL = "SELECT SUM(TI.amount) " & _
                     "FROM [transaction_items] TI " & _
                     "WHERE TI.ol_client_id = 1 AND TI.project_id = '{" & pProjectID & "}' AND TI.flag_payment = 1 " & _
                     "AND TI.invoice_id_on IS NULL"
            ' SUM over no matching rows returns NULL, which fails IsNumeric and becomes 0.
            strVal = sqlnative.ExecuteScalar(strSQL)
            If Not IsNumeric(strVal) Then strVal = 0

            objinv.payment_received = CDbl(strVal)

            'Calculate the Retainer_Payment_To Total
            strVal = 0
            strSQL = "SELECT SUM(TI.amount) " & _
                     "FROM [transaction_table] T " & _
                     "INNER JOIN [transaction_items] TI ON T.trans_id = TI.trans_id " & _
                     "WHERE T.ol_client_id = 1 AND T.project_id = '{" & pProjectID & "}' AND T.flag_payment_to_retainer = 1 " & _
                     "AND TI.invoice_id_on IS NULL"
            strVal = sqlnative.ExecuteScalar(strSQL)
            If Not IsNumeric(strVal) Then strVal = 0

            objinv.retainer_payment_to = CDbl(strVal)

            'Calculate the Retainer_Payment_From Total
            strVal = 0
            ' The inner query splits each amount into two columns by whether the item has an
            ' invoice_id. Items of 100 with an invoice_id and 40 without give retainerFrom 100 and
            ' retainerFromForInvoice 40.
            strSQL = "SELECT SUM(retainerFrom) as retainerFrom, SUM(retainerFromForInvoice) as retainerFromForInvoice " &
                     "FROM(SELECT CASE " &
                                  "WHEN invoice_id IS NOT NULL THEN ISNULL(T.amount,0) " &
                                  "ELSE 0 " &
                                  "END As retainerFrom, " &
                           "CASE " &
                                  "WHEN invoice_id IS NULL THEN ISNULL(T.amount, 0) " &
                                  "ELSE 0 " &
                           "END As retainerFromForInvoice, " &
                           "invoice_id, TI.transaction_item_id FROM [transaction_items] TI " &
                           "INNER JOIN [transaction_table] T ON T.trans_id = TI.trans_id " &
                           "WHERE T.ol_client_id = 1 AND T.project_id = '{" & pProjectID & "}' AND T.flag_payment_from_retainer = 1 " &
                           "AND TI.invoice_id_on IS NULL) TRANS"
            Dim db1 As SqlDataReader = sqlnative.ExecuteSqlReader(strSQL)
            ' An aggregate with no GROUP BY returns one row even when nothing matches. The empty
            ' case therefore arrives as NULL sums, which become 0.
            If db1.HasRows Then
                db1.Read()
                If Not IsNumeric(db1("retainerFrom") & "") Then
                    objinv.retainer_payment_from = 0
                Else
                    objinv.retainer_payment_from = db1("retainerFrom")
                End If
                If Not IsNumeric(db1("retainerFromForInvoice") & "") Then
                    objinv.retainerFromForInvoice = 0
                Else
                    objinv.retainerFromForInvoice = CDbl(db1("retainerFromForInvoice"))
                End If
            End If

            ' Which retainer-from part is added to payment_received depends on pShowRetainer. With
            ' payments of 500 and retainer parts of 100 and 40, the result is 600 when shown and
            ' 540 otherwise.
            If pShowRetainer Then
                objinv.payment_received = objinv.payment_received + objinv.retainer_payment_from
            Else
                objinv.payment_received = objinv.payment_received + objinv.retainerFromForInvoice
            End If

            db1.Close()

            'Calculate the Retainer_Refund Total
            strSQL = "SELECT SUM(T.amount) " &
                     "FROM [transaction_table] T " &
                     "INNER JOIN [transaction_items] TI ON T.trans_id = TI.trans_id " &
                     "WHERE T.ol_client_id = 1 AND T.project_id = '{" & pProjectID & "}' AND T.flag_refund_retainer = 1 " &
                     "AND TI.invoice_id_on IS null"
            strVal = sqlnative.ExecuteScalar(strSQL)
            If Not IsNumeric(strVal) Then strVal = 0

            objinv.retainer_refund = CDbl(strVal)

            'Calculate the Retainer_Balance Total
            strVal = 0
            ' Retainer items flagged as payments to the retainer count as positive and other
            ' retainer items as negative. Non-retainer items give NULL, which SUM ignores. For
            ' example, 300 paid in and 120 drawn give 180. This query does not filter on
            ' invoice_id_on, so it covers every item of the project.
            strSQL = "SELECT SUM " &
                     "(CASE " &
                          "WHEN T.trans_type = 'Retainer' AND T.flag_retainer_payment_to = 1 THEN T.amount " &
                          "WHEN T.trans_type = 'Retainer' AND (T.flag_retainer_payment_to IS NULL OR T.flag_retainer_payment_to = 0) THEN T.amount * -1 " &
                          "ELSE NULL " &
                      "END) AS 'Retainer' " &
                      "FROM transaction_items t " &
                      "WHERE t.ol_client_id = 1 AND t.project_id = '{" & pProjectID & "}'"
            strVal = sqlnative.ExecuteScalar(strSQL)
            If Not IsNumeric(strVal) Then strVal = 0

            objinv.retainer_balance = CDbl(strVal)

            'Calculate the Credit Total
            strVal = 0
            ' Credits are split the same way as retainer-from amounts: those with an invoice_id go
            ' into credits, and those without go into creditsForInvoice.
            strSQL = "SELECT SUM(credits) as credits, SUM(creditsForInvoice) as creditsForInvoice " &
                     "FROM(SELECT CASE " &
                                "WHEN invoice_id IS NOT NULL THEN ISNULL(T.amount,0) " &
                                "ELSE 0 " &
                                "END As credits, " &
                          "CASE " &
                                "WHEN invoice_id IS NULL THEN ISNULL(T.amount, 0) " &
                                "ELSE 0 " &
                          "END As creditsForInvoice, " &
                          "invoice_id, TI.transaction_item_id FROM [transaction_items] TI " &
                          "INNER JOIN [transaction_table] T ON T.trans_id = TI.trans_id " &
                          "WHERE T.ol_client_id = 1 AND T.project_id = '{" & pProjectID & "}' AND T.flag_credit = 1 " &
                          "AND TI.invoice_id_on IS NULL) TRANS"

            Dim db2 As SqlDataReader = sqlnative.ExecuteSqlReader(strSQL)
            If db2.HasRows Then
                db2.Read()
                If Not IsNumeric(db2("credits") & "") Then
                    objinv.credit_payment = 0
                Else
                    objinv.credit_payment = db2("credits")
                End If
                If Not IsNumeric(db2("creditsForInvoice") & "") Then
                    objinv.creditsForInvoice = 0
                Else
                    objinv.creditsForInvoice = CDbl(db2("creditsForInvoice"))
                End If
            End If
            db2.Close()

            'Calculate the refund Total
            strSQL = "SELECT SUM(TI.amount) " &
                     "FROM [transaction_items] TI " &
                     "WHERE TI.ol_client_id = 1 AND TI.project_id = '{" & pProjectID & "}' AND TI.flag_refund = 1 " &
                     "AND TI.invoice_id_on IS null "
            ' Refund items are read from transaction_items alone, with no join to
            ' transaction_table.
            strVal = sqlnative.ExecuteScalar(strSQL)
            If Not IsNumeric(strVal) Then strVal = 0

            objinv.refund_amount = CDbl(strVal)

            strVal = 0

            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Sets invoiced_amount to 0 in the database for the project's draft slips that are
    ''' reimbursable or have charge_status_id 0. Draft slips are those whose completion_image is the
    ''' session's IMAGE_PATH followed by slip_draft.png. fp_ApplyTax sums the same draft slips, so
    ''' running this first keeps those slips out of the amounts and taxes.
    ''' </summary>
    Private Shared Function fp_NoChargeCalcs(pProjectID As String) As Boolean
        Try
            Dim sqlnative As New SQLNative()
            pProjectID = Replace(pProjectID, "'", "''")

            strSQL = "UPDATE time_expense " & _
                     "SET invoiced_amount = 0 "
            strSQL += ("WHERE project_id = '{" & pProjectID & "}'  AND completion_image = '" & HttpContext.Current.Session("IMAGE_PATH") & "slip_draft.png' AND ")
            strSQL += "(flag_reimbursable = 1 OR charge_status_id = 0)"

            sqlnative.ExecuteSql(strSQL, False)

            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Sums amounts and taxes over the project's draft slips, first time slips (type 1) and then
    ''' expense slips (type 2). Grouping by both flags lets each CASE test a single flag value per
    ''' group. For example, time slips of 100 with tax1 0.05 and flag set, and 200 with no flag,
    ''' give timeTax1 5 and hourlyBasicSvcTotal 300.
    ''' </summary>
    Public Shared Sub fp_ApplyTax(ls_ProjectID As String, ByRef objInv As Invoice)
        Try
            '------------------------------------------------------------
            'Purpose: Calculate must tax 1 adn tax 2 
            '         tax1 =  sum of (value * accrued * tax1) 
            '         tax2 =  Sum of (value * accrued * tax2)
            '------------------------------------------------------------
            Dim dread As SqlDataReader = Nothing
            Dim sqlnative As New SQLNative()
            Try
                ls_ProjectID = Replace(ls_ProjectID, "'", "''")
                strSQL = "SELECT SUM(ISNULL(time_expense.invoiced_amount, 0)) AS Amt, " & _
                         "CASE " & _
                              "WHEN time_expense.flag_tax1 <> 0 then SUM(time_expense.invoiced_amount * time_expense.tax1) " & _
                              "else 0 " & _
                              "end AS Tax1," & _
                          "CASE " & _
                              "WHEN time_expense.flag_tax2<> 0 then SUM(time_expense.invoiced_amount * time_expense.tax2) " & _
                              "else 0 " & _
                              "end AS Tax2 "
                strSQL += "From time_expense WHERE project_id = '{" & ls_ProjectID & "}'  AND completion_image = '" & HttpContext.Current.Session("IMAGE_PATH") & "slip_draft.png'"
                strSQL += "AND slip_type_id = 1 GROUP BY flag_tax1,flag_tax2"

                dread = sqlnative.ExecuteSqlReader(strSQL)

                ' The time fields are reset only when draft time slips exist. With none, their
                ' earlier values stay.
                If dread.HasRows Then
                    objInv.timeTax1 = 0
                    objInv.timeTax2 = 0
                    objInv.hourlyBasicSvcTotal = 0
                    While dread.Read()
                        objInv.timeTax1 += CDbl(dread("Tax1"))
                        objInv.timeTax2 += CDbl(dread("Tax2"))
                        objInv.hourlyBasicSvcTotal += CDbl(dread("Amt"))
                    End While
                    ' Here timeTaxTotal is set outright, not added to as in applyTax_time.
                    objInv.timeTaxTotal = objInv.timeTax1 + objInv.timeTax2
                    ' A positive amount turns on showTimeAdj and is added to timeTotal, which
                    ' keeps any value it already had.
                    If objInv.hourlyBasicSvcTotal > 0.0 Then
                        objInv.showTimeAdj = "1"
                        objInv.timeTotal += objInv.hourlyBasicSvcTotal
                    End If

                End If
                ' The same reader variable is reused for the expense query, so this reader is
                ' closed first.
                dread.Close()

                'SLIP TYPE 2 (expense)
                strSQL = "SELECT SUM(ISNULL(time_expense.invoiced_amount, 0)) AS Amt, " & _
                         "CASE " & _
                              "WHEN time_expense.flag_tax1 <> 0 then SUM(time_expense.invoiced_amount * time_expense.tax1) " & _
                              "else 0 " & _
                              "end AS Tax1," & _
                              "CASE " & _
                              "WHEN time_expense.flag_tax2<> 0 then SUM(time_expense.invoiced_amount * time_expense.tax2) " & _
                              "else 0 " & _
                              "end AS Tax2 "
                strSQL += "From time_expense WHERE project_id = '{" & ls_ProjectID & "}'  AND completion_image = '" & HttpContext.Current.Session("IMAGE_PATH") & "slip_draft.png'"
                strSQL += "AND slip_type_id = 2 GROUP BY flag_tax1, flag_tax2"

                dread = sqlnative.ExecuteSqlReader(strSQL)

                If dread.HasRows Then
                    objInv.expenseTax1 = 0
                    objInv.expenseTax2 = 0
                    objInv.expenseTotal = 0
                    While dread.Read()
                        objInv.expenseTax1 += CDbl(dread("Tax1"))
                        objInv.expenseTax2 += CDbl(dread("Tax2"))
                        objInv.expenseTotal += CDbl(dread("Amt"))
                    End While
                    ' expense_tax_percent receives the sum of the two expense tax amounts.
                    objInv.expense_tax_percent = objInv.expenseTax1 + objInv.expenseTax2
                    ' A positive expense_amount already on the invoice is added to the summed
                    ' expense slips.
                    If objInv.expense_amount > 0.0 Then
                        objInv.expenseTotal = objInv.expenseTotal + objInv.expense_amount
                    End If
                    dread.Close()
                End If
            Catch ex As Exception
                Throw
            Finally
                ' Finally closes whichever reader is current, which covers the path where no
                ' expense rows came back. Closing an already closed SqlDataReader does nothing.
                If dread IsNot Nothing Then dread.Close()
            End Try
        Catch ex As Exception
            Throw
        End Try

    End Sub

#End Region

#End Region

End Class
