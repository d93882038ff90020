' Deletes an invoice and undoes its effects on slips, phase fees, the project balance and
' transactions. It also finalizes a project's draft invoice by giving it a number and applying the
' project's overpayments to it. deleteAnyInvoice resets each matching Time_Expense slip, then
' deletes line items, options and the invoice row. It then reruns the Recal_Inv_Previous_Balance
' procedure and refreshes the contact's billing color. finalizeInvoice numbers and finalizes the
' draft, then calls finalizeSlips, fp_UpdatePhaseCals, checkOverPayments and checkCredits in that
' order. Most SQL runs on the session connection "cnGlobal", while the procedure call and the
' overpayment invoice updates open their own connection and transactions.
Imports System.Web
Imports System.Data.SqlClient
Imports CrystalDecisions.Web
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports ciAPI.DAL


Partial Public Class Invoice
    ''' <summary>
    ''' Doubles each single quote so a value can be placed inside a single-quoted T-SQL literal; for
    ''' example O'Neil becomes O''Neil.
    ''' </summary>
    Private Shared Function SqlText(ByVal value As String) As String
        Return Replace(value, "'", "''")
    End Function

    ''' <summary>
    ''' Returns True on every path that finishes; failures surface only as exceptions. isDraft
    ''' decides two things: which slips are reset, and whether phase fees and the project balance
    ''' are rolled back.
    ''' </summary>
    Public Shared Function deleteAnyInvoice(iInvoiceID As String, iProjectID As String, ol_client_id As String, Optional isDraft As Boolean = True) As Boolean
        'Added Dec 7th, 2012
        'First delete all draft billed status for slips related to current invoice
        Dim myTE As New Time_Expense
        Dim dt As New DataTable


        'Def Trans For deleting lines
        Dim tranId As Guid
        Dim arr As New ArrayList


        'Need to get all the time_expense_id's and delete AO_slip_billing_rates and these slips.
        Dim iSQL As String
        ' A draft matches slips only by project and a slip_draft image, while a final invoice
        ' narrows the match to billed slips that carry this invoice_id.
        If (isDraft) Then
            iSQL = "SELECT * From Time_Expense WHERE completion_image LIKE" _
                     & " '%slip_draft%' AND project_id = '" + SqlText(iProjectID) + "'"
        Else
            iSQL = "SELECT * From Time_Expense WHERE completion_image LIKE" _
                     & " '%slip_billed%' AND project_id = '" + SqlText(iProjectID) + "' AND invoice_id = '" + SqlText(iInvoiceID) + "'"
        End If


        dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), iSQL)
        ' If the query yields no table, the slip reset is skipped and deletion goes on.
        If dt IsNot Nothing Then

            For x As Integer = 0 To dt.Rows.Count - 1
                ' A fresh object and a cleared field list for each row keep one slip's values out
                ' of the next update; only fields named in arr are passed on through ParamList.
                myTE = New Time_Expense
                arr.Clear()

                'Check the state of the slip
                '-First check if it is approved or not
                If fnSlipApprovalRequird(iProjectID) Then
                    If (dt.Rows(x)("flag_approved") & "") = "" OrElse (dt.Rows(x)("flag_approved") & "") = "0" Then
                        myTE.completion_image = "../AO_Images/slip_complete.png"
                    Else
                        myTE.completion_image = "../AO_Images/slip_approved.png"
                    End If
                Else
                    '- If it is not approved then there is no charge
                    If (dt.Rows(x)("charge_status_id") = 0) Then
                        myTE.completion_image = "../AO_Images/slip_nocharge.png"
                    Else
                        'complete "ao_images/slip_complete.png"
                        myTE.completion_image = "../AO_Images/slip_complete.png"
                    End If
                End If
                arr.Add("completion_image")

                'Zeroing all invoice info for the slip
                myTE.markup = 0.0
                arr.Add("markup")
                myTE.invoiced_amount = 0.0
                arr.Add("invoiced_amount")

                'Special Cases are only Flat Fee creating 'pure'
                If (dt.Rows(x)("charge_status_id") & "") = "0" And (dt.Rows(x)("slip_type_ID") & "") = "1" Then
                    myTE.total = 0.0
                    arr.Add("total")
                    myTE.total_with_tax = 0.0
                    arr.Add("total_with_tax")
                ElseIf (dt.Rows(x)("rate_type_id") & "") = "1" And IsNumeric(dt.Rows(x)("hours") & "") And IsNumeric(dt.Rows(x)("bill_rate") & "") Then
                    myTE.total = dt.Rows(x)("hours") * dt.Rows(x)("bill_rate")
                    arr.Add("total")
                ElseIf (dt.Rows(x)("rate_type_id") & "") = "2" And IsNumeric(dt.Rows(x)("bill_rate")) Then
                    myTE.total = dt.Rows(x)("bill_rate")
                    arr.Add("total")
                End If

                'Checking taxes
                If ((dt.Rows(x)("flag_tax1") & "") = "" OrElse Not ((dt.Rows(x)("flag_tax1") & "") = True And IsNumeric(dt.Rows(x)("tax1") & "") And (dt.Rows(x)("tax_method") & "") <> "no_tax")) Then

                Else
                    myTE.total_with_tax = dt.Rows(x)("tax1") * myTE.total
                End If

                If ((dt.Rows(x)("flag_tax2") & "") = "" OrElse Not ((dt.Rows(x)("flag_tax2") & "") = "True" And IsNumeric(dt.Rows(x)("tax2") & "") And (dt.Rows(x)("tax_method") & "") = "two_rates")) Then

                Else
                    myTE.total_with_tax += dt.Rows(x)("tax2") * myTE.total
                End If

                ' Turns the summed tax into a gross amount; continuing the example, 200 + 29.5 =
                ' 229.5.
                myTE.total_with_tax = myTE.total + myTE.total_with_tax
                arr.Add("total_with_tax")

                'This is the 'trick' to reset all the invoice info of the slip
                myTE.invoice_id = tranId
                arr.Add("invoice_id")
                myTE.time_expense_id = dt.Rows(x)("time_expense_id")
                arr.Add("time_expense_id")

                ' The same ArrayList instance is handed over on every row; it is cleared only at
                ' the start of the next row, after this slip's update has run.
                myTE.ParamList = arr
                myTE.CreateUpdateTimeExpense(True, False)
            Next
        End If

        'Removing fixed fees and updating the clc_fees_remaining
        '1- Read all invoice lines to see how much has been consumed
        iSQL = "SELECT SUM(ISNULL(amount,0)) AS amount, project_phase_id FROM invoice_lineitems WHERE invoice_id = '" + SqlText(iInvoiceID) + "' GROUP BY project_phase_id"
        ' The per-phase sums must be read here, before the next step deletes the line items,
        ' because step 3 depends on them.
        dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), iSQL)

        '2- Delete any invoiceline
        iSQL = "DELETE From invoice_lineitems WHERE invoice_id = '" + SqlText(iInvoiceID) + "'"
        gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), iSQL)

        '3- Update project phase fixed fees.
        If dt IsNot Nothing AndAlso dt.Rows.Count > 0 And Not isDraft Then
            For Each dr As DataRow In dt.Rows
                ' Phases whose summed amount is zero are skipped. For example, 300 on a phase
                ' lowers clc_invoiced_fees_fixed by 300 and raises the remaining fees by 300. This
                ' happens only while the fixed fees are above zero.
                If dr("amount") <> 0 Then
                    iSQL = "UPDATE project_phase SET "
                    iSQL = iSQL + "clc_invoiced_fees_fixed = ISNULL(clc_invoiced_fees_fixed, 0) - " & dr("amount")
                    iSQL = iSQL + ", clc_invoiced_fees_remaining = ISNULL(clc_invoiced_fees_remaining, 0) + " & dr("amount")
                    iSQL += " WHERE project_phase_id = '" + dr("project_phase_id").ToString() + "' AND ISNULL(clc_invoiced_fees_fixed, 0) > 0"
                    gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), iSQL)

                    ' This must follow the fee update, since it reads the new
                    ' clc_invoiced_fees_fixed. A null or zero budget divides by 1. For example, 600 / 1500
                    ' gives 0.4.
                    iSQL = "UPDATE project_phase SET clc_invoiced_percent = clc_invoiced_fees_fixed / ISNULL(NULLIF(budget_fees_fixed, 0), 1) WHERE project_phase_id = '" + dr("project_phase_id").ToString() + "'"
                    gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), iSQL)
                End If
            Next
        End If

        ' The update joins on the invoice row to read invoice_amount, so it must run before that
        ' row is deleted below. Otherwise the join would match nothing.
        If (Not isDraft) Then
            'clc_t_project_balance - invoice_amount
            iSQL = "UPDATE project SET clc_t_project_balance = ISNULL(clc_t_project_balance, 0) - ISNULL(invoice_amount, 0) from invoice WHERE "
            iSQL += "project.project_id=invoice.project_id AND invoice.invoice_id= '" + SqlText(iInvoiceID) + "'"
            gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), iSQL)
        End If

        'Then Delete from invoice_options
        iSQL = "DELETE From invoice_options WHERE invoice_id = '" + SqlText(iInvoiceID) + "'"
        gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), iSQL)

        'Then Delete From Invoice
        iSQL = "DELETE From invoice WHERE invoice_id = '" + SqlText(iInvoiceID) + "'"
        gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), iSQL)

        'Remove invoice id in transactions
        iSQL = "UPDATE transaction_items SET invoice_id_on = null WHERE invoice_id_on = '" + SqlText(iInvoiceID) + "'"
        ' Transactions that referenced this invoice are kept and only lose their link to it.
        gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), iSQL)


        ' The previous-balance procedure runs after all deletions, on its own connection, in a
        ' transaction committed right after the single call.
        Using sqlNewCN As New SqlConnection(New SQLNative().ConnectionString)
            Dim sqlComm As New SqlCommand
            Dim trans As SqlTransaction

            If (sqlNewCN.State <> ConnectionState.Open) Then
                sqlNewCN.Open()
            End If
            trans = sqlNewCN.BeginTransaction
            sqlComm = sqlNewCN.CreateCommand()
            sqlComm.Connection = sqlNewCN
            sqlComm.Transaction = trans
            sqlComm.CommandType = CommandType.StoredProcedure

            sqlComm.CommandText = "Recal_Inv_Previous_Balance"

            sqlComm.Parameters.Add(New SqlParameter("@in_proj", SqlDbType.UniqueIdentifier))
            ' Guid.Parse throws if iProjectID is not a GUID, and by then the deletes above have
            ' already run.
            sqlComm.Parameters("@in_proj").Value = Guid.Parse(iProjectID)
            sqlComm.ExecuteNonQuery()
            trans.Commit()
            sqlNewCN.Close()

        End Using

        Dim cn As String
        ' Appending "" turns a null Contact_ID into an empty string before the project's contact
        ' gets its billing color recomputed.
        cn = CStr(gf_ExecuteQueryScalar("SELECT Contact_ID FROM Project WHERE Project_ID='" + SqlText(iProjectID) + "'", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection)) & "")
        Contact.gf_BillingColor(cn)

        Return True
    End Function

    ''' <summary>
    ''' No return type is declared, so the result is an Object holding True on every completing
    ''' path. pInvNumber receives a number even when no draft exists; in that case a new number is
    ''' drawn but no invoice is updated.
    ''' </summary>
    Public Shared Function finalizeInvoice(ByVal pProjID As String, Optional ByRef pInvNumber As String = "")
        Dim objSnative As New SQLNative

        Dim lsql As String = ""
        Dim ldrInvID As DataTable
        Dim lstrInvID As String = ""
        Dim lstrAltInvNumber As String = ""
        Dim lstrInvNumber As String

        lsql = "SELECT invoice_id, alt_invoice_number from invoice WHERE project_id = " & _
        "'" & Replace(pProjID, "'", "''") & "' " & _
        "AND flag_draft=1"

        ldrInvID = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), lsql)
        ' Only the first draft row is used if the project has several.
        If ldrInvID IsNot Nothing AndAlso ldrInvID.Rows.Count > 0 Then
            lstrInvID = ldrInvID.Rows(0)("invoice_id").ToString
            lstrAltInvNumber = ldrInvID.Rows(0)("alt_invoice_number").ToString
        End If

        ' With no alternate number, numbers are drawn via invoiceNumber_increment(True) until
        ' fp_checkInvoiceNumberInUse reports one free. An existing alternate number is reused as
        ' the invoice number.
        If lstrAltInvNumber = "" Then
            lstrInvNumber = invoiceNumber_increment(True)
            If fp_checkInvoiceNumberInUse(lstrInvNumber) Then
                Do Until Not fp_checkInvoiceNumberInUse(lstrInvNumber)
                    lstrInvNumber = invoiceNumber_increment(True)
                Loop
            End If

            lstrAltInvNumber = lstrInvNumber
        Else
            lstrInvNumber = lstrAltInvNumber
        End If

        pInvNumber = lstrInvNumber

        If lstrInvID <> "" Then
            ' Both number columns get the same value. The draft flag is nulled and the invoice is
            ' marked finalized and outstanding.
            lsql = "UPDATE invoice set flag_draft = null" & _
                ", flag_finalized = 1" & _
                ", clc_outstanding = 1" & _
                ", invoice_number = '" & Replace(lstrInvNumber, "'", "''") & "'" & _
                ", alt_invoice_number = '" & Replace(lstrInvNumber, "'", "''") & "' " & _
                " WHERE invoice_id = '" & Replace(lstrInvID, "'", "''") & "'"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsql)

            ' These run only when a draft was found. Slips, phase figures, overpayments and
            ' credits are processed in that order against the now-finalized invoice.
            finalizeSlips(lstrInvID)

            fp_UpdatePhaseCals(pProjID, lstrInvID, Invoice.Action.Finalized)

            checkOverPayments(pProjID, lstrInvID)

            checkCredits(pProjID, lstrInvID)

        End If

        Return True
    End Function
    ''' <summary>
    ''' Applies the project's Overpayment transactions to the invoice. Returns True when there are
    ''' none, or when the net overpayment check below stops early, or when the overpayment is used
    ''' up. Returns False when the invoice row is missing or the loop ends first.
    ''' </summary>
    Private Shared Function checkOverPayments(ByVal pProjID As String, ByVal pInvID As String) As Boolean
        Dim sqlNewCN As SqlConnection
        Dim dt, dt1 As DataTable
        Dim newNumPayment, remainPayment, refundAmount, paid As Decimal
        Dim newTransItem As TransactionItem
        Dim newInv As New Invoice
        Dim isinvpaid As Boolean
        dt = New DataTable
        dt1 = New DataTable
        Dim paymentAmount As Decimal
        Dim iString As String
        Dim trans As SqlTransaction
        Dim totalOverpayment As Decimal
        'Nullable
        Dim nGuid As System.Nullable(Of Guid)
        Dim nDouble As System.Nullable(Of Double)
        newTransItem = New TransactionItem

        'Amount of overpayments
        iString = "SELECT SUM(ISNULL(amount, 0)) FROM transaction_items WHERE project_id = '" + SqlText(pProjID) + "' AND flag_refund = 1 AND trans_type = 'Refund'"
        ' refundAmount stays 0 when the scalar is not numeric, such as a null sum.
        iString = mdlData.gf_ExecuteQueryScalar(iString, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        If (IsNumeric(iString)) Then
            refundAmount = CDec(iString)
        End If

        'get overpayment
        iString = "SELECT * FROM transaction_items WHERE project_id = '" + SqlText(pProjID) + "' AND trans_type = 'Overpayment'"
        dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), iString)
        If dt Is Nothing OrElse dt.Rows.Count = 0 Then
            Return True
        End If

        'Calculate total overpayment
        totalOverpayment = dt.Compute("SUM(amount)", "")
        totalOverpayment = totalOverpayment - refundAmount

        'Check overpayment covers the invoice amount from recent payment
        If totalOverpayment <= 0 Then

            iString = "SELECT SUM(CASE WHEN T.trans_type = 'Overpayment' THEN T.amount END) - SUM(CASE WHEN T.trans_type = 'Refund' THEN T.amount END) AS REM FROM [transaction_items] T WHERE T.project_id = '" + SqlText(pProjID) + "'"
            iString = mdlData.gf_ExecuteQueryScalar(iString, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
            If iString > 0 Then
                Return True
            End If

            totalOverpayment = Decimal.Add(refundAmount, totalOverpayment)

        End If

        ' This connection is closed on each return path below.
        sqlNewCN = New SqlConnection(New SQLNative().ConnectionString)
        If (sqlNewCN.State <> ConnectionState.Open) Then
            sqlNewCN.Open()
        End If

        iString = "SELECT * FROM invoice where invoice_id = '" + SqlText(pInvID) + "'"
        dt1 = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), iString)

        If dt1 Is Nothing OrElse dt1.Rows.Count <= 0 Then
            sqlNewCN.Close()
            Return False
        End If

        ' paid starts as the invoice amount and shrinks as overpayments are applied, so it tracks
        ' what is still owed.
        paid = CDec(dt1.Rows(0)("invoice_amount"))

        For i As Integer = 0 To dt.Rows.Count - 1
            ' Each row gets its own transaction, committed in either branch after the invoice
            ' update.
            trans = sqlNewCN.BeginTransaction

            With dt.Rows(i)
                'Calculate the amount of new payment
                newNumPayment = CType(.Item("amount"), Decimal)


                'Check
                If newNumPayment > (totalOverpayment - paymentAmount) Then
                    newNumPayment = totalOverpayment - paymentAmount
                End If

                ' The single newTransItem is refilled from each row, so values set for one row do
                ' not carry into the next.
                TypeHelper.gf_FillObjectProperties(newTransItem, dt.Rows(i))

                ' If the row fits within what is owed, the overpayment item itself becomes a
                ' Payment on this invoice. For example, owing 400 with a row of 150 leaves 250
                ' owed.
                If paid >= newNumPayment Then
                    'Add Payment Item
                    paid = paid - newNumPayment
                    newTransItem.State = BoState.Old
                    newTransItem.trans_type = "Payment"
                    newTransItem.invoice_id = dt1.Rows(0)("invoice_id")
                    newTransItem.account_code = Nothing
                    newTransItem.account_text = Nothing

                    'Update Invoice
                    newInv = New Invoice
                    ' The invoice is flagged fully paid only when the amount owed reaches exactly
                    ' zero.
                    If paid = 0 Then
                        isinvpaid = True
                        newInv.flag_fully_paid = 1
                    End If

                    newInv.invoice_id = Guid.Parse(pInvID)
                    newInv.invoice_paid = Convert.ToDouble(paymentAmount + newNumPayment)
                    newInv.invoice_remaining = dt1.Rows(0)("invoice_amount") - (paymentAmount + newNumPayment)
                    InvoiceDAL.gf_UpdateInvoice(newInv, sqlNewCN, trans, "flag_fully_paid,invoice_paid,invoice_remaining,invoice_id")

                    If (Not trans Is Nothing) Then
                        trans.Commit()
                    End If

                    ' The payment item is saved after the commit, outside the transaction.
                    newTransItem.gf_Save()
                    paymentAmount = paymentAmount + newNumPayment

                Else
                    'Add New Payment transaction
                    'Modify the overpayment item
                    remainPayment = newNumPayment - paid

                    newTransItem.amount = Convert.ToDouble(remainPayment)
                    newTransItem.account_code = Nothing
                    newTransItem.account_text = Nothing
                    newTransItem.invoice_id = Nothing
                    newTransItem.State = BoState.Old
                    newTransItem.gf_Save()

                    newTransItem.State = BoState.New
                    newTransItem.transaction_item_id = Guid.NewGuid()
                    newTransItem.invoice_id = Guid.Parse(dt1.Rows(0)("invoice_id").ToString())
                    newTransItem.amount = Convert.ToDouble(paid)
                    newTransItem.trans_type = "Payment"
                    newTransItem.gf_Save()

                    isinvpaid = True
                    newInv = New Invoice
                    newInv.invoice_id = Guid.Parse(pInvID)
                    newInv.flag_fully_paid = 1
                    newInv.invoice_paid = Convert.ToDouble(paymentAmount + paid)
                    newInv.invoice_remaining = dt1.Rows(0)("invoice_amount") - paymentAmount - paid
                    InvoiceDAL.gf_UpdateInvoice(newInv, sqlNewCN, trans, "flag_fully_paid,invoice_paid,invoice_remaining,invoice_id")

                    If (Not trans Is Nothing) Then
                        trans.Commit()
                    End If

                    ' The full row amount is counted here even though only the owed part went to
                    ' the invoice; the loop exits right after.
                    paymentAmount = paymentAmount + newNumPayment
                End If

                ' Leaving here skips the check below, so the function then closes the connection
                ' and returns False.
                If (isinvpaid) Then
                    Exit For
                End If

            End With

            ' Stops with True once the applied amount has used up the overpayment total.
            If Decimal.Subtract(totalOverpayment, paymentAmount) <= 0 Then
                sqlNewCN.Close()
                Return True
            End If

        Next

        sqlNewCN.Close()
        Return False
    End Function
End Class
