' Works out an invoice's fixed-fee totals, tax, credits, refunds, retainer balance and previous
' balance, and writes its line items. It does this with SQL queries run on the connection stored
' in the web session under "cnGlobal". The Calculate and calculate methods fill fields on the
' Invoice passed to them and always return True; the outcome shows only in those fields.
' gf_GetProjBudDetails reads the client and project from session keys "gs_ol_client" and "pid"
' rather than from the invoice, so those keys must hold the same project as the invoice.
' calculateTax only adds up per-category tax fields, so those must be set before it is called.
Option Strict Off

Imports System.Xml.Serialization
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI.WebControls

Partial Public Class Invoice

#Region "Calculate Fixed Fee Total"

    ''' <summary>
    ''' Sums the fee columns of every row in ds_fixedFees table 0 into the invoice's fixed-fee
    ''' totals. The three percentage totals are not summed from those rows; they come from the
    ''' project-wide aggregate row returned by gf_GetProjBudDetails.
    ''' </summary>
    Private Shared Function calculateFixedFeeTotal(ByRef objinv As Invoice) As Boolean
        Dim rowCount As Integer
        Dim intRow As Integer
        Dim dtProjBudDetails As New DataTable

        If (objinv.ds_fixedFees.Tables(0) IsNot Nothing) Then
            rowCount = objinv.ds_fixedFees.Tables(0).Rows.Count
        End If
        ' Every total is zeroed first, so a second call starts again instead of adding onto
        ' earlier results.
        objinv.fixedFeeTotal = 0
        objinv.fixedFeeTotalBudgetPer = 0
        objinv.fixedFeeTotalBudget = 0
        objinv.fixedFeeTotalPreviousPer = 0
        objinv.fixedFeeTotalPrevious = 0
        objinv.fixedFeeTotalBillPer = 0
        objinv.fixedFeeTotalBill = 0
        objinv.fixedFeeTotalRemain = 0

        For intRow = 0 To rowCount - 1
            objinv.fixedFeeTotal += objinv.ds_fixedFees.Tables(0).Rows(intRow)(7) ' invoice_fees
            objinv.fixedFeeTotalBudget += objinv.ds_fixedFees.Tables(0).Rows(intRow)(3) ' budget_total
            objinv.fixedFeeTotalPrevious += objinv.ds_fixedFees.Tables(0).Rows(intRow)(5) ' clc_invoiced_fees
            objinv.fixedFeeTotalBill += objinv.ds_fixedFees.Tables(0).Rows(intRow)(7) ' invoice_bill_fees
            objinv.fixedFeeTotalRemain += objinv.ds_fixedFees.Tables(0).Rows(intRow)(8) ' invoice_remain_fees
        Next intRow

        dtProjBudDetails = gf_GetProjBudDetails()
        ' The query fails into Nothing, so this check leaves the percentage totals at zero when
        ' the lookup fails or returns no row.
        If (dtProjBudDetails IsNot Nothing AndAlso dtProjBudDetails.Rows.Count > 0) Then
            objinv.fixedFeeTotalBudgetPer = dtProjBudDetails.Rows(0)("BudPer")
            objinv.fixedFeeTotalPreviousPer = dtProjBudDetails.Rows(0)("PrevInvdAmt")
            objinv.fixedFeeTotalBillPer = dtProjBudDetails.Rows(0)("InvBillPer")
        End If

        Return True
    End Function

    ''' <summary>
    ''' Returns one aggregate row of budget, billed and previously invoiced percentages and fees for
    ''' the session's current project. Only phases that are not flagged as having children count, so
    ''' parent phases are not added on top of their children. Any exception gives Nothing instead of
    ''' an error.
    ''' </summary>
    Public Shared Function gf_GetProjBudDetails() As DataTable
        Dim dt As New DataTable
        Dim strSQL As String

        strSQL = "SELECT SUM(ISNULL(budget_percent,0)) As BudPer, SUM(ISNULL(invoice_bill_percent, 0)) As InvBillPer, SUM(ISNULL(clc_invoiced_percent,0)) "
        strSQL = strSQL & "As PrevInvdAmt, SUM(ISNULL(budget_fees_fixed, 0)) As ssTotalBudFee, MAX(ISNULL(user_total_budget_fees, 0)) As TotalBudFee, MAX(flag_set_budget_by_percent) "
        strSQL = strSQL & "As BudByPerc FROM project_phase INNER JOIN project ON "
        strSQL += "project_phase.project_id = project.project_id " & _
                            "WHERE project_phase.ol_client_id = " & HttpContext.Current.Session("gs_ol_client")
        ' Apostrophes in the project id are doubled so the value stays inside its SQL string
        ' literal.
        strSQL = strSQL & " AND project_phase.project_id = '" & Replace(HttpContext.Current.Session("pid").ToString, "'", "''") & "' AND ISNULL(project_phase.node_has_children, 0) <> 1"

        Try
            dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), strSQL)
        Catch ex As Exception
            dt = Nothing
        End Try

        Return dt
    End Function

    ''' <summary>
    ''' Attaches every transaction item of the project that has no invoice yet to pInvID. Each row
    ''' is loaded into a TransactionItem, stamped with the invoice id and saved again.
    ''' </summary>
    Private Shared Sub setTransactionsOnInvoice(ByVal pOlClientID As String, ByVal pProjID As String, ByVal pInvID As Guid)
        Dim dtTrans As New DataTable
        Dim trans As TransactionItem
        Dim sql = "SELECT * FROM transaction_items WHERE ol_client_id = " & Val(pOlClientID) & " AND project_id = '" & Replace(pProjID, "'", "''") & "' AND invoice_id_on IS NULL"
        dtTrans = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), sql)
        Dim intRow As Integer

        If dtTrans IsNot Nothing AndAlso dtTrans.Rows.Count > 0 Then
            For intRow = 0 To dtTrans.Rows.Count - 1
                trans = New TransactionItem
                TypeHelper.gf_FillObjectProperties(trans, dtTrans.Rows(intRow))
                trans.invoice_id_on = pInvID
                ' The row was read from transaction_items, so it is marked Old before gf_Save is
                ' called.
                trans.State = BoState.Old
                trans.gf_Save()
            Next
        End If

    End Sub

    ''' <summary>
    ''' Writes one invoice line item for each project phase, in phase sort order. It then writes one
    ''' line item for each uncapped job code that has invoiced time on this invoice. Each phase line
    ''' is saved first; leaf phases are then updated, and the phase's remaining fees are copied back
    ''' onto the saved line.
    ''' </summary>
    Private Shared Sub createInvoiceLineItems(ByVal objinv As Invoice)
        Dim dt As New DataTable
        Dim bal As String
        Dim line As InvoiceLineItem
        Dim pp As project_phase
        ' node_expanded_for_billing is multiplied by -1, so a stored 1 arrives as -1 and a null
        ' arrives as 0.
        Dim sql = "SELECT PP.project_phase_id, ISNULL(PP.flag_hourly_fee,0) AS flag_hourly_fee, ROUND(COALESCE(PP.invoice_bill_fees,0),2) as fee, " & _
                 "ISNULL(clc_budget_percent,0) As clc_budget_percent, ISNULL(budget_fees_fixed,0) As clc_budget_fees_fixed, " & _
                 "ISNULL(clc_actual_percent,0) As clc_actual_percent, ISNULL(clc_invoiced_percent,0) As clc_invoiced_percent, " & _
                 "ISNULL(invoice_bill_percent,0) As invoice_bill_percent, ISNULL(invoice_bill_fees,0) As invoice_bill_fees, " & _
                 "ISNULL(clc_invoiced_fees_remaining,0) As clc_invoiced_fees_remaining, ISNULL(clc_invoiced_fees_fixed,0) As clc_invoiced_fees_fixed, " & _
                 "ISNULL(node_expanded_for_billing, 0) * -1 As node_expanded_for_billing, ISNULL(flag_show_on_invoice, 0) As flag_show_on_invoice, parent_id FROM project_phase PP WHERE PP.ol_client_id = " & _
                   objinv.ol_client_id & " AND PP.project_id = '" & objinv.project_id.ToString & "' ORDER BY PP.sort_order ASC"
        Dim rowCount As Integer
        Dim intRow As Integer

        dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), sql)
        If dt IsNot Nothing Then rowCount = dt.Rows.Count()
        For intRow = 0 To rowCount - 1
            line = New InvoiceLineItem
            ' Lines for phases that are not hourly are capped. An hourly phase keeps flag_cap
            ' unset only when it goes through the hourly branch below.
            If dt.Rows(intRow)("flag_hourly_fee") <> 1 Then
                line.flag_cap = 1
            End If
            line.invoice_id = objinv.invoice_id
            line.ol_client_id = objinv.ol_client_id
            line.project_id = objinv.project_id
            line.project_phase_id = dt.Rows(intRow)("project_phase_id")
            line.clc_budget_percent = dt.Rows(intRow)("clc_budget_percent")
            line.clc_budget_fees_fixed = dt.Rows(intRow)("clc_budget_fees_fixed")
            line.clc_actual_percent = dt.Rows(intRow)("clc_actual_percent")
            line.clc_invoiced_percent = dt.Rows(intRow)("clc_invoiced_percent")
            line.clc_invoiced_fees_fixed = dt.Rows(intRow)("clc_invoiced_fees_fixed")
            line.clc_budget_fees_fixed = dt.Rows(intRow)("clc_budget_fees_fixed")
            line.clc_actual_percent = dt.Rows(intRow)("clc_actual_percent")
            line.invoice_bill_percent = dt.Rows(intRow)("invoice_bill_percent")
            line.invoice_bill_fees = dt.Rows(intRow)("invoice_bill_fees")
            line.clc_invoiced_fees_remaining = dt.Rows(intRow)("clc_invoiced_fees_remaining")
            line.node_expanded_for_billing = dt.Rows(intRow)("node_expanded_for_billing")
            line.flag_show_on_invoice = dt.Rows(intRow)("flag_show_on_invoice")
            ' A line is priced from time slips if its phase is hourly or the whole invoice is
            ' billed by hourly rate or by DSE/DPE multiple. For example, a fixed-fee phase on a
            ' "Hourly Rate" invoice still takes this branch but stays capped from the step above.
            If dt.Rows(intRow)("flag_hourly_fee") = 1 Or (objinv.invoice_method = "Hourly Rate" Or objinv.invoice_method = "Multiple of DSE/DPE") Then
                Dim lineItemAmt As String
                'Seave hourly_fees
                'make hourly fee amount = sum of expenses and time
                Dim selectSql = "SELECT ROUND(SUM(te.invoiced_amount),2) FROM time_expense te " & _
                             "WHERE te.phase_id = '" & dt.Rows(intRow)("project_phase_id").ToString & "' AND te.slip_type_id = 1 " & _
                             "AND te.job_code_id IN " & _
                             "(SELECT pj.project_job_code_id FROM project_job_code pj " & _
                             "WHERE pj.project_id = '{" & objinv.project_id.ToString & "}' AND pj.flag_cap = 1) " & _
                             "AND te.invoice_id = '{" & objinv.invoice_id.ToString & "}'"
                ' The sum covers only slips of type 1 on this phase and this invoice whose job
                ' code is capped for the project. With no such slips SUM gives NULL, which the
                ' next line turns into 0.
                lineItemAmt = gf_ExecuteQueryScalar(selectSql, HttpContext.Current.Session("cnGlobal"))
                If (Not IsNumeric(lineItemAmt)) Then lineItemAmt = 0

                line.amount = lineItemAmt
            Else
                ' A fixed-fee line uses the phase's invoice_bill_fees rounded to 2 places, and
                ' flag_cap is forced to 1.
                line.amount = dt.Rows(intRow)("fee")
                line.flag_cap = 1
            End If

            line.invoice_lineitem_id = Guid.NewGuid()
            line.gf_Save()
            ' A phase whose id appears as no row's parent_id in this project's phases is a leaf.
            ' Only leaves get their budget fee and hourly flag written back through
            ' Update_project_phase.
            If dt.Select("parent_id = '" & dt.Rows(intRow)("project_phase_id").ToString & "'").Length = 0 Then
                pp = New project_phase
                pp.budget_fees_fixed = dt.Rows(intRow)("clc_budget_fees_fixed")
                pp.project_phase_id = dt.Rows(intRow)("project_phase_id")
                pp.flag_hourly_fee = CInt(dt.Rows(intRow)("flag_hourly_fee"))
                pp.Update_project_phase(Guid.Parse(dt.Rows(intRow)("project_phase_id").ToString), False)
            End If
            ' The remaining-fees value is read after the phase update, so the line gets the
            ' phase's current value. The line is already saved, so the value is written with a
            ' direct UPDATE.
            bal = "SELECT clc_invoiced_fees_remaining FROM project_phase WHERE project_phase_id = '" & dt.Rows(intRow)("project_phase_id").ToString & "'"
            bal = gf_ExecuteQueryScalar(bal, HttpContext.Current.Session("cnGlobal"))

            If IsNumeric(bal) Then
                bal = "UPDATE invoice_lineitems SET clc_invoiced_fees_remaining = " & bal & " WHERE invoice_lineitem_id = '" & line.invoice_lineitem_id.ToString & "'"
                bal = gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), bal)
            End If

            line = Nothing
        Next intRow
        ' Second pass: job codes with flag_cap null or 0, which the phase lines above left out of
        ' their hourly sums.
        sql = "SELECT pj.project_job_code_id FROM project_job_code pj WHERE pj.ol_client_id = " & objinv.ol_client_id & " AND pj.project_id = '{" & objinv.project_id.ToString & _
            "}' AND (pj.flag_cap IS NULL OR pj.flag_cap = 0) ORDER BY pj.sort_order ASC"
        dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), sql)
        If dt.Rows.Count() > 0 Then
            For insideRowInt As Integer = 0 To dt.Rows.Count() - 1
                sql = "SELECT ROUND(SUM(t.invoiced_amount),2) as amt FROM time_expense t WHERE t.ol_client_id = " & objinv.ol_client_id & _
                        " AND t.invoice_id = '{" & objinv.invoice_id.ToString & "}' AND t.slip_type_id = 1 AND t.job_code_id = '" & dt.Rows(insideRowInt)("project_job_code_id").ToString & "'"
                bal = gf_ExecuteQueryScalar(sql, HttpContext.Current.Session("cnGlobal"))

                ' SUM over no matching slips gives NULL and fails IsNumeric, so job codes with no
                ' invoiced time on this invoice get no line item.
                If IsNumeric(bal) Then
                    line = New InvoiceLineItem
                    line.invoice_id = objinv.invoice_id
                    line.ol_client_id = objinv.ol_client_id
                    line.project_id = objinv.project_id
                    line.project_jobcode_id = dt.Rows(insideRowInt)("project_job_code_id")
                    line.amount = bal
                    line.invoice_lineitem_id = Guid.NewGuid
                    line.gf_Save()
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns the project's total invoiced amount minus payments already applied to invoices.
    ''' Counted payments are positive amounts that are not retainer payments-to, not Overpayment or
    ''' Refund, and have invoice_id_on set. Example: invoices of 1000 and 500 with 600 paid gives
    ''' 900.
    ''' </summary>
    Private Shared Function calculatePreviousBalance(ByVal pOlClientID As String, ByVal pProjID As String) As Double
        'Copid from website's DB_maint.asp
        Dim previousBalance As String
        Dim sql = "SELECT SUM(ISNULL(invoice_amount, 0)) - " & _
                "(SELECT ISNULL(SUM(amount), 0) FROM transaction_items " & _
                "WHERE project_id = '" & Replace(pProjID, "'", "''") & "' AND " & _
                "                   ISNULL(flag_retainer_payment_to, 0) = 0 AND " & _
                "                               ISNULL(amount, 0) > 0 AND " & _
                "                                                 trans_type <> 'Overpayment' AND " & _
                "                                           trans_type <> 'Refund' AND " & _
                "                                                  invoice_id_on IS NOT NULL " & _
                "                                                 ) " & _
                "FROM  invoice WHERE project_id = '" & Replace(pProjID, "'", "''") & "'"

        previousBalance = gf_ExecuteQueryScalar(sql, HttpContext.Current.Session("cnGlobal"))

        ' With no invoices, SUM gives NULL and the subtraction stays NULL, so the balance falls
        ' back to 0.
        If previousBalance = String.Empty Or Not IsNumeric(previousBalance) Then
            previousBalance = 0
        End If

        Return CDec(previousBalance)

    End Function

    ''' <summary>
    ''' The two tax totals add the time, expense, fixed-fee and hourly basic service taxes of each
    ''' rate, so those fields must already be set. Labels come from the client's tax row.
    ''' </summary>
    Private Shared Function calculateTax(ByRef objinv As Invoice) As Boolean
        objinv.tax1Total = objinv.timeTax1 + objinv.expenseTax1 + objinv.fixedFeeTax1 + objinv.hourlyBasicSvcTax1
        objinv.tax2Total = objinv.timeTax2 + objinv.expenseTax2 + objinv.fixedFeeTax2 + objinv.hourlyBasicSvcTax2
        objinv.taxTotal = objinv.tax1Total + objinv.tax2Total
        ' Both labels come back joined by "|." and are split at that delimiter; for example
        ' "VAT|.Levy" gives "VAT" and "Levy".
        Dim taxLabels As String = gf_ExecuteQueryScalar("SELECT tax_label1 + '|.' + tax_label2 FROM tax WHERE ol_client_id = " & objinv.ol_client_id, HttpContext.Current.Session("cnGlobal"))

        ' When no label text comes back, the labels default to PST and GST.
        If taxLabels = String.Empty Then
            objinv.taxLabel1 = "PST"
            objinv.taxLabel2 = "GST"
        Else
            objinv.taxLabel1 = taxLabels.Split(New String() {"|."}, StringSplitOptions.None)(0)
            objinv.taxLabel2 = taxLabels.Split(New String() {"|."}, StringSplitOptions.None)(1)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Adds up the project's credit items that are not yet on an invoice, with each amount's sign
    ''' flipped. Items that carry an invoice_id go to credits, the rest to creditsForInvoice.
    ''' Example: a credit of 50 adds -50.
    ''' </summary>
    Private Shared Function calculateCredits(ByRef objinv As Invoice) As Boolean
        Dim dt As New DataTable
        Dim sql As String
        sql = "SELECT TI.transaction_item_id, invoice_id, amount FROM [transaction_items] TI WHERE TI.ol_client_id = " & objinv.ol_client_id & " AND TI.project_id = '{" & objinv.project_id.ToString & "}' AND TI.flag_credit = 1 AND TI.invoice_id_on IS NULL"
        dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), sql)
        If dt.Rows.Count > 0 Then
            For intRow = 0 To dt.Rows.Count - 1
                If dt.Rows(intRow)("invoice_id").ToString() <> "" Then
                    'connecte to invoice
                    objinv.credits += dt.Rows(intRow)("amount") * -1
                Else
                    'not connected still part of credit business logic
                    objinv.creditsForInvoice += dt.Rows(intRow)("amount") * -1
                End If
            Next
        Else
            ' The totals are zeroed only when no credit rows match. Otherwise amounts are added to
            ' whatever the fields already hold.
            objinv.credits = 0
            objinv.creditsForInvoice = 0
        End If


        Return True
    End Function

    ''' <summary>
    ''' Totals the project's refund items not yet on an invoice and stores the sum as a value of
    ''' zero or below.
    ''' </summary>
    Private Shared Function calculateRefunds(ByRef objinv As Invoice) As Boolean
        Dim sql As String
        sql = "SELECT SUM(TI.amount) FROM [transaction_items] TI WHERE TI.ol_client_id = " & objinv.ol_client_id & " AND TI.project_id = '{" & objinv.project_id.ToString & "}' AND TI.flag_refund = 1 AND TI.invoice_id_on IS null "

        Dim total As String = gf_ExecuteQueryScalar(sql, HttpContext.Current.Session("cnGlobal"))

        If Not IsNumeric(total) Then total = "0"

        ' A positive sum is negated and a negative one is kept: 120 becomes -120, while -30 stays
        ' -30.
        If CDbl(total) > 0 Then total = CDbl(total) * -1

        objinv.refunds = total

        Return True
    End Function

    ''' <summary>
    ''' Computes the retainer balance over all of the project's retainer transaction items, whether
    ''' or not they are on an invoice. Payments into the retainer add, and payments drawn from it
    ''' subtract.
    ''' </summary>
    Private Shared Function calculateRetainerBalance(ByRef objinv As Invoice) As Boolean
        Dim sql As String

        ' Items flagged as payments to the retainer add their amount. Other retainer items
        ' subtract when their transaction's flag_payment_from_retainer is 1 and add when it is 2
        ' or 3. Anything else becomes NULL, which SUM ignores. Example: a 1000 deposit and a 300
        ' draw give 700.
        sql = "SELECT SUM (" & _
                "CASE " & _
                    "WHEN T.trans_type = 'Retainer' AND T.flag_retainer_payment_to = 1 THEN T.amount " & _
                    "WHEN T.trans_type = 'Retainer' AND (T.flag_retainer_payment_to IS NULL OR T.flag_retainer_payment_to = 0) AND TT.flag_payment_from_retainer = 1 THEN T.amount * -1 " & _
                    "WHEN T.trans_type = 'Retainer' AND (T.flag_retainer_payment_to IS NULL OR T.flag_retainer_payment_to = 0) AND (TT.flag_payment_from_retainer = 2 OR TT.flag_payment_from_retainer = 3) THEN T.amount " & _
                    "ELSE NULL " & _
                "END" & _
            ") AS 'Retainer' " & _
            "FROM transaction_table TT INNER JOIN transaction_items t ON TT.trans_id = t.trans_id " & _
            " WHERE t.ol_client_id = " & objinv.ol_client_id & " AND " & _
                "t.project_id = '{" & objinv.project_id.ToString & "}'"

        Dim total As String = gf_ExecuteQueryScalar(sql, HttpContext.Current.Session("cnGlobal"))

        ' With no matching items SUM gives NULL, so the balance becomes 0.
        If Not IsNumeric(total) Then total = "0"

        objinv.retainerBalance = total

        Return True
    End Function

#End Region

End Class
