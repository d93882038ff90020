' Shared helpers on Invoice compute an invoice's fixed-fee, tax, credit, refund, retainer and
' previous-balance figures and build its line items. They read from the SQL connection kept in the
' session under "cnGlobal", and some also use the "pid" and "gs_ol_client" session values, so they
' need a live web request with session state. The calculate routines write their results into
' fields of the Invoice passed to them and return True. createInvoiceLineItems saves one line item
' per project phase, then one per uncapped job code that has billed slips.
' setTransactionsOnInvoice attaches the project's unassigned transaction items to a given invoice.
Imports System.Web
Imports System.Data.SqlClient

Partial Public Class Invoice

  ''' <summary>
  ''' Resets the eight fixed-fee totals, then adds up columns by ordinal from the first table of
  ''' ds_fixedFees. Column 7 goes into both fixedFeeTotal and fixedFeeTotalBill, column 3 into the
  ''' budget, 5 into previous and 8 into remain. For example, two rows with 100 and 50 in column 7
  ''' give 150 for both totals. The three percentage fields come from gf_GetProjBudDetails, which
  ''' uses the session's "pid" rather than objinv.project_id.
  ''' </summary>
  Private Shared Function calculateFixedFeeTotal(ByRef objinv As Invoice) As Boolean
    Dim iRows As Integer
    ' When the first table is Nothing, iRows stays 0, the loop is skipped and every total stays at
    ' the zero set below.
    If objinv.ds_fixedFees.Tables(0) IsNot Nothing Then
      iRows = objinv.ds_fixedFees.Tables(0).Rows.Count
    End If

    ' Zeroing first stops repeated calls on the same invoice from adding onto earlier sums.
    objinv.fixedFeeTotal = 0
    objinv.fixedFeeTotalBudgetPer = 0
    objinv.fixedFeeTotalBudget = 0
    objinv.fixedFeeTotalPreviousPer = 0
    objinv.fixedFeeTotalPrevious = 0
    objinv.fixedFeeTotalBillPer = 0
    objinv.fixedFeeTotalBill = 0
    objinv.fixedFeeTotalRemain = 0

    'for fixed fees of project calc section
    For i As Integer = 0 To iRows - 1
      objinv.fixedFeeTotal += objinv.ds_fixedFees.Tables(0).Rows(i).Item(7)
      objinv.fixedFeeTotalBudget += objinv.ds_fixedFees.Tables(0).Rows(i).Item(3)
      objinv.fixedFeeTotalPrevious += objinv.ds_fixedFees.Tables(0).Rows(i).Item(5)
      objinv.fixedFeeTotalBill += objinv.ds_fixedFees.Tables(0).Rows(i).Item(7) 'should be based on slider
      objinv.fixedFeeTotalRemain += objinv.ds_fixedFees.Tables(0).Rows(i).Item(8)
    Next

    Dim dtProjBudAmt As New DataTable

    dtProjBudAmt = gf_GetProjBudDetails()

    Dim bv = 0
    ' bv acts as a flag: 1 only when the lookup succeeded and returned a row, and If bv treats 1
    ' as True.
    If Not dtProjBudAmt Is Nothing AndAlso dtProjBudAmt.Rows.Count > 0 Then : bv = 1 : Else : bv = 0 : End If
    If bv Then
      ' Only the first row is read, because the aggregate query returns a single row. If the
      ' lookup failed or returned nothing, the three percentage fields keep the zero set earlier.
      objinv.fixedFeeTotalBudgetPer = dtProjBudAmt.Rows(0).Item("BudPer")
      ' fixedFeeTotalPreviousPer gets the PrevInvdAmt column, which the query builds as the sum of
      ' clc_invoiced_percent.
      objinv.fixedFeeTotalPreviousPer = dtProjBudAmt.Rows(0).Item("PrevInvdAmt")
      objinv.fixedFeeTotalBillPer = dtProjBudAmt.Rows(0).Item("InvBillPer")
    End If
    Return True
  End Function

  'Used in gf_SaveInvoice_based_on_Project for project budget fees
  Public Shared Function gf_GetProjBudDetails() As DataTable
    Dim dt As New DataTable
    ' The query has aggregates and no GROUP BY, so it yields exactly one row. It covers only leaf
    ' phases, where node_has_children is not 1. Percentages and fixed budget fees are summed
    ' across phases, while user_total_budget_fees and the percent flag take the maximum.
    Dim strSQL As String = "SELECT SUM(ISNULL(budget_percent,0)) As BudPer, SUM(ISNULL(invoice_bill_percent, 0)) As InvBillPer, SUM(ISNULL(clc_invoiced_percent,0)) "
    strSQL += "As PrevInvdAmt, SUM(ISNULL(budget_fees_fixed, 0)) As ssTotalBudFee, MAX(ISNULL(user_total_budget_fees, 0)) As TotalBudFee, MAX(flag_set_budget_by_percent) "
    strSQL += "As BudByPerc FROM project_phase INNER JOIN project ON "
    strSQL += "project_phase.project_id = project.project_id WHERE project_phase.ol_client_id = @ol_client_id"
    strSQL += " AND project_phase.project_id = @project_id AND ISNULL(project_phase.node_has_children, 0) <> 1"
    ' The session must hold "pid". This read is outside the Try, so an exception raised here
    ' reaches the caller.
    Dim strProjID As String = HttpContext.Current.Session("pid").ToString
    Try
      ' Any error while querying is swallowed, and Nothing is returned instead. Callers test for
      ' Nothing before reading rows.
      dt = getDataTableWithParameters(strSQL, New SqlParameter("@ol_client_id", HttpContext.Current.Session("gs_ol_client")), New SqlParameter("@project_id", strProjID))
    Catch ex As Exception
      dt = Nothing
    End Try
    Return dt
  End Function

  ''' <summary>
  ''' Runs a parameterized query on the shared session connection. SqlDataAdapter.Fill opens and
  ''' closes the connection itself when it starts closed. No matching rows gives an empty table, and
  ''' query errors propagate to the caller.
  ''' </summary>
  Private Shared Function getDataTableWithParameters(ByVal strSQL As String, ByVal ParamArray params() As SqlParameter) As DataTable
    Dim dt As New DataTable
    Using cmd As New SqlCommand(strSQL, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
      cmd.Parameters.AddRange(params)
      Using da As New SqlDataAdapter(cmd)
        da.Fill(dt)
      End Using
    End Using
    Return dt
  End Function

  ''' <summary>
  ''' Opens the shared connection only if it was closed, and closes it again in Finally, so a
  ''' connection the caller left open stays open. Convert.ToString turns a Nothing or DBNull scalar
  ''' into an empty string, which callers then test.
  ''' </summary>
  Private Shared Function executeScalarWithParameters(ByVal strSQL As String, ByVal ParamArray params() As SqlParameter) As String
    Dim cn As SqlConnection = CType(HttpContext.Current.Session("cnGlobal"), SqlConnection)
    Dim wasClosed As Boolean = (cn.State = ConnectionState.Closed)
    Using cmd As New SqlCommand(strSQL, cn)
      cmd.Parameters.AddRange(params)
      If wasClosed Then cn.Open()
      Try
        Return Convert.ToString(cmd.ExecuteScalar())
      Finally
        If wasClosed Then cn.Close()
      End Try
    End Using
  End Function

  ''' <summary>
  ''' Loads every transaction item of the project that has no invoice_id_on. Each row is copied into
  ''' a TransactionItem, stamped with pInvID, and saved with State set to BoState.Old, matching a
  ''' row read from the table. An empty result saves nothing.
  ''' </summary>
  Private Shared Sub setTransactionsOnInvoice(ByVal pOlClientID As String, ByVal pProjID As String, ByVal pInvID As Guid)
    Dim dtTrans As New DataTable
    Dim strSQL As String = "SELECT * FROM transaction_items WHERE ol_client_id = @ol_client_id AND project_id = @project_id AND invoice_id_on IS NULL"

    dtTrans = getDataTableWithParameters(strSQL, New SqlParameter("@ol_client_id", pOlClientID), New SqlParameter("@project_id", pProjID))

    Dim bv = 0
    If Not dtTrans Is Nothing AndAlso dtTrans.Rows.Count > 0 Then : bv = 1 : Else : bv = 0 : End If
    If bv Then
      For i As Integer = 0 To dtTrans.Rows.Count - 1
        Dim objTrans As New TransactionItem
        TypeHelper.gf_FillObjectProperties(objTrans, dtTrans.Rows(i))
        objTrans.invoice_id_on = pInvID
        objTrans.State = BoState.Old
        objTrans.gf_Save()
      Next
    End If
  End Sub

  ''' <summary>
  ''' The first pass creates one line item per phase of the project, in sort_order, copying the
  ''' calculated columns. Leaf phases are updated, and each item then takes the phase's remaining
  ''' fees. The second pass adds one line item per uncapped job code whose time slips on this
  ''' invoice sum to a number.
  ''' </summary>
  Private Shared Sub createInvoiceLineItems(ByVal objinv As Invoice)
    Dim dtLineItems As New DataTable
    ' node_expanded_for_billing is multiplied by -1 in SQL, so a stored 1 arrives as -1.
    Dim strSQL As String = "SELECT PP.project_phase_id, ISNULL(PP.flag_hourly_fee,0) AS flag_hourly_fee, ROUND(COALESCE(PP.invoice_bill_fees,0),2) as fee, ISNULL(clc_budget_percent,0) As clc_budget_percent, ISNULL(budget_fees_fixed,0) As clc_budget_fees_fixed, ISNULL(clc_actual_percent,0) As clc_actual_percent, ISNULL(clc_invoiced_percent,0) As clc_invoiced_percent, ISNULL(invoice_bill_percent,0) As invoice_bill_percent, ISNULL(invoice_bill_fees,0) As invoice_bill_fees, ISNULL(clc_invoiced_fees_remaining,0) As clc_invoiced_fees_remaining, ISNULL(clc_invoiced_fees_fixed,0) As clc_invoiced_fees_fixed, ISNULL(node_expanded_for_billing, 0) * -1 As node_expanded_for_billing, ISNULL(flag_show_on_invoice, 0) As flag_show_on_invoice, parent_id FROM project_phase PP WHERE PP.ol_client_id = " & objinv.ol_client_id & " AND PP.project_id = '" & objinv.project_id.ToString & "' ORDER BY PP.sort_order ASC"
    dtLineItems = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), strSQL)
    If Not dtLineItems Is Nothing Then
      For i As Integer = 0 To dtLineItems.Rows.Count - 1
        Dim objLi As New InvoiceLineItem
        ' Every non-hourly phase is flagged as capped up front. It keeps this flag even when the
        ' invoice method sends it down the slip-sum branch below.
        If dtLineItems.Rows(i).Item("flag_hourly_fee") <> 1 Then : objLi.flag_cap = 1 : End If
        objLi.invoice_id = objinv.invoice_id
        objLi.ol_client_id = objinv.ol_client_id
        objLi.project_id = objinv.project_id
        objLi.project_phase_id = dtLineItems.Rows(i).Item("project_phase_id")
        objLi.clc_budget_percent = dtLineItems.Rows(i).Item("clc_budget_percent")
        objLi.clc_budget_fees_fixed = dtLineItems.Rows(i).Item("clc_budget_fees_fixed")
        objLi.clc_actual_percent = dtLineItems.Rows(i).Item("clc_actual_percent")
        objLi.clc_invoiced_percent = dtLineItems.Rows(i).Item("clc_invoiced_percent")
        objLi.clc_invoiced_fees_fixed = dtLineItems.Rows(i).Item("clc_invoiced_fees_fixed")
        objLi.clc_budget_fees_fixed = dtLineItems.Rows(i).Item("clc_budget_fees_fixed")
        objLi.clc_actual_percent = dtLineItems.Rows(i).Item("clc_actual_percent")
        objLi.invoice_bill_percent = dtLineItems.Rows(i).Item("invoice_bill_percent")
        objLi.invoice_bill_fees = dtLineItems.Rows(i).Item("invoice_bill_fees")
        objLi.clc_invoiced_fees_remaining = dtLineItems.Rows(i).Item("clc_invoiced_fees_remaining")
        objLi.node_expanded_for_billing = dtLineItems.Rows(i).Item("node_expanded_for_billing")
        objLi.flag_show_on_invoice = dtLineItems.Rows(i).Item("flag_show_on_invoice")
        ' A phase takes its amount from time slips if it is hourly or if the whole invoice is
        ' billed hourly or as a multiple. For example, a phase with flag_hourly_fee 0 on a "Hourly
        ' Rate" invoice still gets the slip sum and keeps flag_cap 1. Otherwise the amount is the
        ' rounded invoice_bill_fees.
        If dtLineItems.Rows(i).Item("flag_hourly_fee") = 1 Or (objinv.invoice_method = "Hourly Rate" Or objinv.invoice_method = "Multiple of DSE/DPE") Then
          Dim strState As String
          ' Sums only time slips (slip_type_id 1) that belong to this phase, are already on this
          ' invoice, and have a job code flagged as capped for the project.
          strSQL = "SELECT ROUND(SUM(te.invoiced_amount),2) FROM time_expense te WHERE te.phase_id = '" & dtLineItems.Rows(i).Item("project_phase_id").ToString & "' AND te.slip_type_id = 1 AND te.job_code_id IN (SELECT pj.project_job_code_id FROM project_job_code pj WHERE pj.project_id = '{" & objinv.project_id.ToString & "}' AND pj.flag_cap = 1) AND te.invoice_id = '{" & objinv.invoice_id.ToString & "}'"
          strState = gf_ExecuteQueryScalar(strSQL, HttpContext.Current.Session("cnGlobal"))
          ' SUM returns NULL when no slips match, which comes back non-numeric, so the amount
          ' becomes 0.
          If Not IsNumeric(strState) Then
            strState = "0"
          End If
          objLi.amount = CDbl(strState)
        Else
          objLi.amount = dtLineItems.Rows(i).Item("fee")
          objLi.flag_cap = 1
        End If
        ' The id is set before saving because the UPDATE further down finds this saved line item
        ' by it.
        objLi.invoice_lineitem_id = Guid.NewGuid
        objLi.gf_Save()

        ' A phase is treated as a leaf when no row in this result set names it as parent_id. Only
        ' leaves get their budget_fees_fixed and flag_hourly_fee pushed through
        ' Update_project_phase.
        If dtLineItems.Select("parent_id = '" & dtLineItems.Rows(i).Item("project_phase_id").ToString & "'").Length = 0 Then
          Dim objphase As New project_phase
          objphase.budget_fees_fixed = dtLineItems.Rows(i).Item("clc_budget_fees_fixed")
          objphase.project_phase_id = dtLineItems.Rows(i).Item("project_phase_id")
          objphase.flag_hourly_fee = CInt(dtLineItems.Rows(i).Item("flag_hourly_fee"))
          objphase.Update_project_phase(Guid.Parse(dtLineItems.Rows(i).Item("project_phase_id").ToString), False)
        End If

        ' clc_invoiced_fees_remaining is re-read after the phase update. The line item therefore
        ' stores the value current at that point, not the one loaded by the first query.
        strSQL = "SELECT clc_invoiced_fees_remaining FROM project_phase WHERE project_phase_id = '" & dtLineItems.Rows(i).Item("project_phase_id").ToString & "'"
        ' strSQL is reused to hold the scalar result. When that result is not numeric, the line
        ' item keeps the value it was saved with.
        strSQL = gf_ExecuteQueryScalar(strSQL, HttpContext.Current.Session("cnGlobal"))
        If IsNumeric(strSQL) Then
          strSQL = "UPDATE invoice_lineitems SET clc_invoiced_fees_remaining = " & strSQL & " WHERE invoice_lineitem_id = '" & objLi.invoice_lineitem_id.ToString & "'"
          strSQL = gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), strSQL)
        End If
        objLi = Nothing
      Next
    End If
    ' Covers the project's job codes whose flag_cap is NULL or 0, in sort_order. These are the
    ' codes left out of the phase slip sums above.
    strSQL = "SELECT pj.project_job_code_id FROM project_job_code pj WHERE pj.ol_client_id = " & objinv.ol_client_id & " AND pj.project_id = '{" & objinv.project_id.ToString & "}' AND (pj.flag_cap IS NULL OR pj.flag_cap = 0) ORDER BY pj.sort_order ASC"
    dtLineItems = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), strSQL)
    If dtLineItems.Rows.Count > 0 Then
      For i As Integer = 0 To dtLineItems.Rows.Count - 1
        strSQL = "SELECT ROUND(SUM(t.invoiced_amount),2) as amt FROM time_expense t WHERE t.ol_client_id = " & objinv.ol_client_id & " AND t.invoice_id = '{" & objinv.invoice_id.ToString & "}' AND t.slip_type_id = 1 AND t.job_code_id = '" & dtLineItems.Rows(i).Item("project_job_code_id").ToString & "'"
        'run this query against table time_expense grouped by job_code_id to get total amount of slips by job_code_id
        Dim strAmount As String = gf_ExecuteQueryScalar(strSQL, HttpContext.Current.Session("cnGlobal"))
        ' A job code with no slips on this invoice yields a NULL sum, so no line item is created
        ' for it.
        If IsNumeric(strAmount) Then
          'create an invoice_lineitem with the above result
          Dim objLi As New InvoiceLineItem
          objLi.invoice_id = objinv.invoice_id
          objLi.ol_client_id = objinv.ol_client_id
          objLi.project_id = objinv.project_id
          objLi.project_jobcode_id = dtLineItems.Rows(i).Item("project_job_code_id")
          objLi.amount = CDbl(strAmount)
          objLi.invoice_lineitem_id = Guid.NewGuid
          objLi.gf_Save()
        End If
      Next
    End If
  End Sub

  ''' <summary>
  ''' Returns the total invoice_amount over all the project's invoices, minus the positive amounts
  ''' of transaction items already linked to an invoice. Retainer payment-to items, overpayments and
  ''' refunds are left out of that subtraction. For example, invoices of 1000 and 500 with 600 of
  ''' linked payments give 900. pOlClientID plays no part in the query.
  ''' </summary>
  Private Shared Function calculatePreviousBalance(ByVal pOlClientID As String, ByVal pProjID As String) As Double
    'calculate previous invoices amount for project
    'Add-17-Feb-2012-check task done corresponding to Invoice 12456 as invoice was created before transaction and invoice_id_on is associated to transaction item and that
    'was causing an increased amount for project's previous balance.
    'ISNULL(flag_retainer_payment_to, 0) = 0 => was added to exclude tran items that were retainer_payment_to invoice
    Dim strTotalInvoiceAmount As String
    Dim strSQL As String = "SELECT SUM(ISNULL(invoice_amount, 0)) - (SELECT ISNULL(SUM(amount), 0) FROM transaction_items WHERE project_id = @project_id AND                    " &
                          "ISNULL(flag_retainer_payment_to, 0) = 0 AND                                " &
                                                "ISNULL(amount, 0) > 0 AND                                                  " &
                                                "trans_type <> 'Overpayment' AND                                            " &
                                                "trans_type <> 'Refund' AND                                                 " &
                                                "invoice_id_on IS NOT NULL                                                  " &
                                                ") FROM  invoice WHERE project_id = @project_id"
    strTotalInvoiceAmount = executeScalarWithParameters(strSQL, New SqlParameter("@project_id", pProjID))

    ' With no invoices the whole expression is NULL and comes back empty, so it becomes 0.
    ' Assigning 0 to the string stores "0", which CDec accepts.
    If strTotalInvoiceAmount = String.Empty Or Not IsNumeric(strTotalInvoiceAmount) Then : strTotalInvoiceAmount = 0 : End If
    Return CDec(strTotalInvoiceAmount)
  End Function

  ''' <summary>
  ''' Each tax total adds the time, expense, fixed-fee and hourly basic-service parts, and taxTotal
  ''' adds the two taxes. Both labels are fetched as one string joined by "|." and split back apart.
  ''' An empty result falls back to "PST" and "GST".
  ''' </summary>
  Private Shared Function calculateTax(ByRef objinv As Invoice) As Boolean
    'calculate tax total amount
    objinv.tax1Total = (objinv.timeTax1 + objinv.expenseTax1 + objinv.fixedFeeTax1 + objinv.hourlyBasicSvcTax1)
    objinv.tax2Total = (objinv.timeTax2 + objinv.expenseTax2 + objinv.fixedFeeTax2 + objinv.hourlyBasicSvcTax2)
    objinv.taxTotal = objinv.tax1Total + objinv.tax2Total

    Dim strSQL As String = "SELECT tax_label1 + '|.' + tax_label2 FROM tax WHERE ol_client_id = " & objinv.ol_client_id
    Dim strLabel As String = gf_ExecuteQueryScalar(strSQL, HttpContext.Current.Session("cnGlobal"))

    If strLabel = String.Empty Then
      objinv.taxLabel1 = "PST"
      objinv.taxLabel2 = "GST"
    Else
      objinv.taxLabel1 = strLabel.Split(New String() {"|."}, StringSplitOptions.None)(0)
      objinv.taxLabel2 = strLabel.Split(New String() {"|."}, StringSplitOptions.None)(1)
    End If

    Return True
  End Function

  ''' <summary>
  ''' Looks only at credit items of the project that have no invoice_id_on, and negates each amount.
  ''' Items carrying an invoice_id add to credits, and the rest add to creditsForInvoice. For
  ''' example, an amount of -200 with an invoice_id raises credits by 200. When rows exist the
  ''' amounts are added to whatever the fields already hold, and both fields are zeroed only when no
  ''' rows are found.
  ''' </summary>
  Private Shared Function calculateCredits(ByRef objinv As Invoice) As Boolean
    'for getting transaction table to create credit transaction
    'check if credit has been pre-invoiced (invoice_on_id assigned)
    'if invoice_id_on is positive use it to add to invoice_amount in invoice table while
    'if invoice_on_id is NULL (-) subtract its value from project's total.
    'increment credits by amount
    Dim dtTrans As New DataTable
    Dim strSQL As String = "SELECT TI.transaction_item_id, invoice_id, amount FROM [transaction_items] TI WHERE TI.ol_client_id = " _
        & objinv.ol_client_id & " AND TI.project_id = '{" & objinv.project_id.ToString & "}' AND TI.flag_credit = 1 AND TI.invoice_id_on IS NULL"
    dtTrans = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), strSQL)
    If dtTrans.Rows.Count > 0 Then
      'for each related credit transaction
      For i As Integer = 0 To dtTrans.Rows.Count - 1
        'if credit is attached to invoice add the credit amount to project total amount
        If dtTrans.Rows(i).Item("invoice_id").ToString <> "" Then
          objinv.credits += (dtTrans.Rows(i).Item("amount") * -1)
        Else
          objinv.creditsForInvoice += (dtTrans.Rows(i).Item("amount") * -1)
        End If
      Next i
    Else
      'this else clause was here only to set the credits value to zero if there are no applied credits transaction.
      objinv.credits = 0
      objinv.creditsForInvoice = 0
    End If

    Return True
  End Function

  ''' <summary>
  ''' Sums refund items of the project that have no invoice_id_on. A positive total is negated, so a
  ''' sum of 150 is stored as -150, while a negative sum stays as it is. A NULL or non-numeric sum
  ''' becomes 0.
  ''' </summary>
  Private Shared Function calculateRefunds(ByRef objinv As Invoice) As Boolean
    'check tran table for records with flag_refund = 1 for this project and add to invoice.refunds
    Dim strSQL As String = "SELECT SUM(TI.amount) FROM [transaction_items] TI WHERE TI.ol_client_id = " & objinv.ol_client_id &
                            " AND TI.project_id = '{" & objinv.project_id.ToString & "}' AND TI.flag_refund = 1 AND TI.invoice_id_on IS null "
    Dim strRefundAmount As String = gf_ExecuteQueryScalar(strSQL, HttpContext.Current.Session("cnGlobal"))
    If Not IsNumeric(strRefundAmount) Then
      strRefundAmount = 0
    End If
    If CDbl(strRefundAmount) > 0.0 Then
      strRefundAmount = CDbl(strRefundAmount) * -1
    End If
    objinv.refunds = CDbl(strRefundAmount)
    Return True
  End Function

  ''' <summary>
  ''' Nets the project's retainer items against their transaction headers. Payment-to retainer items
  ''' add their amount. Other retainer items subtract when the header's flag_payment_from_retainer
  ''' is 1 and add when it is 2 or 3. Anything else is NULL and ignored by SUM. For example, a 1000
  ''' payment-to deposit and 300 drawn with flag 1 give 700, and no matching items give 0.
  ''' </summary>
  Private Shared Function calculateRetainerBalance(ByRef objinv As Invoice) As Boolean
    Dim strRetainerAmount As String
    'select amount and determine whether to add or subtract from retainer balance based on trans_type details.
    Dim strSQL As String = "SELECT SUM (CASE WHEN T.trans_type = 'Retainer' AND T.flag_retainer_payment_to = 1 THEN T.amount " _
        & "WHEN T.trans_type = 'Retainer' AND (T.flag_retainer_payment_to IS NULL OR T.flag_retainer_payment_to = 0) AND TT.flag_payment_from_retainer = 1 THEN T.amount * -1 " _
        & "WHEN T.trans_type = 'Retainer' AND (T.flag_retainer_payment_to IS NULL OR T.flag_retainer_payment_to = 0) AND (TT.flag_payment_from_retainer = 2 OR TT.flag_payment_from_retainer = 3) THEN T.amount ELSE NULL END) AS 'Retainer' " _
        & "FROM transaction_table TT INNER JOIN transaction_items t ON TT.trans_id = t.trans_id " _
        & " WHERE t.ol_client_id = " & objinv.ol_client_id & " AND t.project_id = '{" & objinv.project_id.ToString & "}'"

    strRetainerAmount = gf_ExecuteQueryScalar(strSQL, HttpContext.Current.Session("cnGlobal"))
    If Not IsNumeric(strRetainerAmount) Then : strRetainerAmount = 0 : End If
    objinv.retainerBalance = CDbl(strRetainerAmount)
    Return True
  End Function

End Class
