Imports System.Web
Imports Jayrock.Json
Imports System.Data.SqlClient
Imports LorleNia.TypeHelper

Partial Public Class Invoice

    ''' <summary>
    ''' Finalizes the project's draft invoice. It takes the first draft row found for the project,
    ''' keeps that row's alternate number or draws a new unused number, and marks the row finalized.
    ''' Then it runs slip finalization, phase recalculation, overpayment application and credit
    ''' application, in that order. The function has no declared type and returns True on every
    ''' path.
    ''' </summary>
    Public Shared Function finalizeInvoice(ByVal pProjID As String, Optional ByRef pInvNumber As String = "")
        Dim objSnative As New SQLNative

        Dim lsql As String = ""
        Dim ldrInvID As DataTable
        Dim lstrInvID As String = ""
        Dim lstrAltInvNumber As String = ""
        Dim lstrInvNumber As String

        ' Single quotes in the project id are doubled before concatenation. Only flag_draft = 1
        ' rows match, and if several drafts exist only the first returned row is used.
        lsql = "SELECT invoice_id, alt_invoice_number from invoice WHERE project_id = " & _
        "'" & Replace(pProjID, "'", "''") & "' " & _
        "AND flag_draft=1"

        ldrInvID = gf_GetDataTable2(CType(Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), lsql)
        ' When no draft exists, both the id and the alternate number stay empty. A new number is
        ' still drawn below, but no row is updated.
        If ldrInvID IsNot Nothing AndAlso ldrInvID.Rows.Count > 0 Then
            lstrInvID = ldrInvID.Rows(0)("invoice_id").ToString
            lstrAltInvNumber = ldrInvID.Rows(0)("alt_invoice_number").ToString
        End If

        ' An empty alternate number means the draft was never numbered. Each pass of the loop
        ' draws the next number and checks it again, so a number already in use is skipped until
        ' the check reports one free.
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

        ' The caller's ByRef argument gets the chosen number before any update runs, and it is set
        ' even when no draft row was found.
        pInvNumber = lstrInvNumber

        ' The same number is written to both invoice_number and alt_invoice_number. The update
        ' also clears the draft flag and sets the finalized and outstanding flags.
        If lstrInvID <> "" Then
            lsql = "UPDATE invoice set flag_draft = null" & _
                ", flag_finalized = 1" & _
                ", clc_outstanding = 1" & _
                ", invoice_number = '" & Replace(lstrInvNumber, "'", "''") & "'" & _
                ", alt_invoice_number = '" & Replace(lstrInvNumber, "'", "''") & "' " & _
                " WHERE invoice_id = '" & Replace(lstrInvID, "'", "''") & "'"
            gf_ExecuteQuery(Web.HttpContext.Current.Session("cnGlobal"), lsql)

            ' The invoice row is already marked finalized when the follow-up steps run.
            ' Overpayments are applied before credits, and both read invoice_amount from the
            ' invoice row.
            finalizeSlips(lstrInvID)

            ' Passing Finalized makes the phase recalculation add this invoice's bill fees and
            ' totals rather than subtract them.
            fp_UpdatePhaseCals(pProjID, lstrInvID, Invoice.Action.Finalized)

            checkOverPayments(pProjID, lstrInvID)

            checkCredits(pProjID, lstrInvID)

        End If

        Return True
    End Function

    ''' <summary>
    ''' Applies the project's Overpayment items to the invoice. The available amount is the
    ''' overpayment total less refunds. Each item is turned into a Payment on the invoice, or split
    ''' when it exceeds what the invoice still needs. Invoice paid and remaining figures are written
    ''' inside a SqlTransaction on a separate connection. The function returns True only on its
    ''' early exits, and otherwise returns the default False.
    ''' </summary>
    Private Shared Function checkOverPayments(ByVal pProjID As String, ByVal pInvID As String) As Boolean
        Dim pStrSQl As String = ""
        Dim pAmount As Decimal = 0
        Dim pApplied As Decimal
        Dim Finalize As Boolean
        Dim objTransItem As New TransactionItem
        Dim objInvoice As New Invoice
        Dim pNewRem As Decimal
        Dim pNewInvAmount As Decimal
        Dim pRem As Decimal ' RESPONSIBLE FOR INVOICE COUNTER
        Dim ldrTransactions As New DataTable
        Dim ldrInvoice As New DataTable
        Dim pDblTotalRefunds As Decimal = 0

        ' The scalar result is stored back into the SQL string variable. The refund total replaces
        ' its default of 0 only when that result is numeric.
        pStrSQl = "SELECT SUM(ISNULL(amount, 0)) FROM transaction_items WHERE project_id = '" & Replace(pProjID, "'", "''") & "' AND flag_refund = 1 AND trans_type = 'Refund'"
        pStrSQl = gf_ExecuteQueryScalar(pStrSQl, HttpContext.Current.Session("cnGlobal"))
        If IsNumeric(pStrSQl) Then pDblTotalRefunds = CType(pStrSQl, Decimal)

        pStrSQl = "SELECT * FROM transaction_items WHERE project_id = '" & Replace(pProjID, "'", "''") & "' AND trans_type = 'Overpayment'"
        ldrTransactions = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), pStrSQl)
        ' With no overpayment rows, the invoice is left untouched.
        If ldrTransactions Is Nothing OrElse ldrTransactions.Rows.Count = 0 Then
            checkOverPayments = True
            Exit Function
        End If

        ' The available amount is the sum of the loaded rows' amount column less the refund total.
        ' For example, overpayments of 300 and 200 with 100 refunded give pRem = 400.
        pRem = ldrTransactions.Compute("SUM(amount)", "")
        pRem = pRem - pDblTotalRefunds

        ' When refunds use up the overpayments, a combined database difference decides. A positive
        ' difference exits without applying anything. Otherwise pRem is reset to the refunds plus
        ' pRem, which equals the gross overpayment sum: 100 overpaid and 150 refunded gives -50,
        ' then 150 + -50 = 100.
        If pRem <= 0 Then
            'CHECK FOR OVERALL TRANS AMOUNT .. IF WE HAVE ENOUGH TRANS AMOUNT
            'TO SHIFT BACK TO THE INVOICE ALL WE NEED HERE IS TO JUST CHECK FOR A REFUND TRANSACTION
            'IF THERE IS NO REFUND TRANSACTION WE CAN JUST APPLY ALL THE OVERPAYMENT TRANSACTIONS TO THE INVOICE
            pStrSQl = "SELECT SUM(CASE WHEN T.trans_type = 'Overpayment' THEN T.amount END) - SUM(CASE WHEN T.trans_type = 'Refund' THEN T.amount END) AS REM FROM [transaction_items] T WHERE T.project_id = '" & Replace(pProjID, "'", "''") & "'"
            pStrSQl = gf_ExecuteQueryScalar(pStrSQl, HttpContext.Current.Session("cnGlobal"))
            If pStrSQl > 0 Then
                'MEANS THAT NO MATTER WHAT THE CONDITION WE WON'T FINALIZE SINCE REFUND WAS MADE 
                checkOverPayments = True
                Exit Function
            Else
                pRem = pDblTotalRefunds + pRem
            End If
        End If

        Dim pCn As SqlConnection
        ' Invoice updates go through this connection, built from SQLNative's connection string, so
        ' they can be wrapped in a SqlTransaction. Reads still use the session connection.
        pCn = New SqlConnection(New SQLNative().ConnectionString)
        If pCn.State <> ConnectionState.Open Then
            pCn.Open()
        End If

        pStrSQl = "SELECT * FROM invoice where invoice_id = '" & Replace(pInvID, "'", "''") & "'"

        ' If the invoice row is not found, the loop is skipped and the function returns False.
        ldrInvoice = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), pStrSQl)
        If Not ldrInvoice Is Nothing AndAlso ldrInvoice.Rows.Count >= 1 Then
            Dim ldttrans As SqlClient.SqlTransaction
            ' This starts at the full invoice amount and counts down as each overpayment is
            ' applied.
            pNewInvAmount = ldrInvoice.Rows(0)("invoice_amount")
            For x As Integer = 0 To ldrTransactions.Rows.Count - 1
                ' A new transaction is begun for each item and committed in either branch after
                ' the invoice update.
                ldttrans = pCn.BeginTransaction
                Dim pdrTrans As DataRow = ldrTransactions.Rows(x)
                pAmount = CType(pdrTrans("amount"), Decimal)

                ' Each item is capped at what is still available. With pRem 400, pApplied 300 and
                ' an item of 250, only 100 is applied.
                If pAmount > (pRem - pApplied) Then pAmount = pRem - pApplied

                ' A single TransactionItem object is reused and refilled from each row.
                TypeHelper.gf_FillObjectProperties(objTransItem, ldrTransactions.Rows(x))
                ' The item fits within what the invoice still needs, so the whole (capped) amount
                ' becomes a Payment on the invoice. For example, an invoice of 1000 with a first
                ' item of 300 leaves pNewInvAmount at 700, invoice_paid at 300 and
                ' invoice_remaining at 700.
                If pNewInvAmount >= pAmount Then
                    pNewInvAmount = pNewInvAmount - pAmount

                    objTransItem.State = BoState.Old
                    ' OLD REVERSE TRANSACTION FULLY APPLIED
                    objTransItem.trans_type = "Payment"
                    objTransItem.invoice_id = ldrInvoice.Rows(0)("invoice_id")
                    objTransItem.account_code = Nothing
                    objTransItem.account_text = Nothing

                    objInvoice = New Invoice
                    ' The fully-paid flag is set, and the loop stops, only when the remaining
                    ' amount reaches exactly zero.
                    If pNewInvAmount = 0 Then
                        Finalize = True
                        objInvoice.flag_fully_paid = 1
                    End If
                    objInvoice.invoice_id = Guid.Parse(pInvID)
                    ' invoice_paid is the total applied during this call (pApplied plus this
                    ' item). It is not added to any previously stored paid value.
                    objInvoice.invoice_paid = pApplied + pAmount
                    objInvoice.invoice_remaining = ldrInvoice.Rows(0)("invoice_amount") - (pApplied + pAmount)
                    ' Only the listed columns are passed to the update. The item save after the
                    ' commit is not given the transaction.
                    InvoiceDAL.gf_UpdateInvoice(objInvoice, pCn, ldttrans, "flag_fully_paid,invoice_paid,invoice_remaining,invoice_id")
                    If Not ldttrans Is Nothing Then ldttrans.Commit()

                    objTransItem.gf_Save()
                    pApplied = pApplied + pAmount
                Else
                    ' The item exceeds what the invoice needs, so it is split. The existing row
                    ' keeps the excess, detached from the invoice. A new Payment row covers
                    ' exactly the rest. For example, 350 against 200 remaining leaves the old row
                    ' at 150, adds a 200 Payment and marks the invoice fully paid.
                    pNewRem = pAmount - pNewInvAmount
                    objTransItem.amount = CType(pNewRem, Double)
                    objTransItem.account_code = Nothing
                    objTransItem.account_text = Nothing
                    objTransItem.invoice_id = Nothing
                    objTransItem.State = BoState.Old
                    objTransItem.gf_Save()

                    ' The same object is reused as a new record with a fresh id. Fields not reset
                    ' here carry over from the original row.
                    objTransItem.State = BoState.New
                    objTransItem.transaction_item_id = Guid.NewGuid
                    objTransItem.invoice_id = Guid.Parse(ldrInvoice.Rows(0)("invoice_id").ToString)
                    objTransItem.amount = CType(pNewInvAmount, Double)
                    objTransItem.trans_type = "Payment"
                    objTransItem.gf_Save()
                    Finalize = True
                    objInvoice = New Invoice

                    objInvoice.invoice_id = Guid.Parse(pInvID)
                    objInvoice.flag_fully_paid = 1
                    objInvoice.invoice_paid = pApplied + pNewInvAmount
                    objInvoice.invoice_remaining = ldrInvoice.Rows(0)("invoice_amount") - pApplied - pNewInvAmount
                    InvoiceDAL.gf_UpdateInvoice(objInvoice, pCn, ldttrans, "flag_fully_paid,invoice_paid,invoice_remaining,invoice_id")
                    If Not ldttrans Is Nothing Then ldttrans.Commit()
                    ' The loop ends right after this, because Finalize is set.
                    pApplied = pApplied + pAmount
                End If

                If Finalize Then Exit For
                pdrTrans = Nothing

                ' Once the available amount is used up, the function closes the connection and
                ' returns True.
                If pRem - pApplied <= 0 Then
                    checkOverPayments = True
                    pCn.Close()
                    Exit Function
                End If
            Next
        End If
        pCn.Close()
        Return checkOverPayments
    End Function

    ''' <summary>
    ''' Mirrors checkOverPayments for Credit items. The deducted total is the sum of flag_credit
    ''' Credit items already tied to an invoice, so only unattached credit counts as available.
    ''' Applied items stay of type Credit and get both invoice_id and invoice_id_on set to the
    ''' invoice.
    ''' </summary>
    Private Shared Function checkCredits(ByVal pProjID As String, ByVal pInvID As String) As Boolean
        Dim pStrSQl As String = ""
        Dim pAmount As Decimal = 0
        Dim pApplied As Decimal
        Dim Finalize As Boolean
        Dim objTransItem As New TransactionItem
        Dim objInvoice As New Invoice
        Dim pNewRem As Decimal
        Dim pNewInvAmount As Decimal
        Dim pRem As Decimal ' RESPONSIBLE FOR INVOICE COUNTER
        Dim ldrTransactions As New DataTable
        Dim ldrInvoice As New DataTable
        Dim pDblTotalRefunds As Decimal = 0

        ' Only credits with an invoice_id are summed here. They are subtracted from the total
        ' below.
        pStrSQl = "SELECT SUM(ISNULL(amount, 0)) FROM transaction_items WHERE project_id = '" & Replace(pProjID, "'", "''") & "' AND flag_credit = 1 AND trans_type = 'Credit' AND invoice_id IS NOT NULL"
        pStrSQl = gf_ExecuteQueryScalar(pStrSQl, HttpContext.Current.Session("cnGlobal"))
        If IsNumeric(pStrSQl) Then pDblTotalRefunds = CType(pStrSQl, Decimal)

        pStrSQl = "SELECT * FROM transaction_items WHERE project_id = '" & Replace(pProjID, "'", "''") & "' AND trans_type = 'Credit'"
        ldrTransactions = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), pStrSQl)
        If ldrTransactions Is Nothing OrElse ldrTransactions.Rows.Count = 0 Then
            checkCredits = True
            Exit Function
        End If

        ' For example, credits totalling 500, of which 200 are already attached, leave 300
        ' available.
        pRem = ldrTransactions.Compute("SUM(amount)", "")
        '------------------------------------------
        'THIS IS THE OVERALL AVAILABLE AMOUNT
        '------------------------------------------
        pRem = pRem - pDblTotalRefunds

        If pRem <= 0 Then
            ' ISNULL wraps each conditional sum, so a project with no Refund rows still yields a
            ' number.
            pStrSQl = "SELECT SUM(ISNULL(CASE WHEN T.trans_type = 'Credit' THEN T.amount END,0)) - SUM(ISNULL(CASE WHEN T.trans_type = 'Refund' THEN T.amount END,0)) AS REM FROM [transaction_items] T WHERE T.project_id = '" & Replace(pProjID, "'", "''") & "'"
            pStrSQl = gf_ExecuteQueryScalar(pStrSQl, HttpContext.Current.Session("cnGlobal"))
            If pStrSQl > 0 Then
                checkCredits = True
                Exit Function
            Else
                pRem = pDblTotalRefunds + pRem
            End If
        End If

        Dim pCn As SqlConnection
        pCn = New SqlConnection(New SQLNative().ConnectionString)
        If pCn.State <> ConnectionState.Open Then
            pCn.Open()
        End If

        pStrSQl = "SELECT * FROM invoice where invoice_id = '" & Replace(pInvID, "'", "''") & "'"

        ldrInvoice = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), pStrSQl)

        If Not ldrInvoice Is Nothing AndAlso ldrInvoice.Rows.Count >= 1 Then
            Dim ldttrans As SqlClient.SqlTransaction
            pNewInvAmount = ldrInvoice.Rows(0)("invoice_amount")
            For x As Integer = 0 To ldrTransactions.Rows.Count - 1
                ldttrans = pCn.BeginTransaction
                Dim pdrTrans As DataRow = ldrTransactions.Rows(x)
                pAmount = CType(pdrTrans("amount"), Decimal)

                'REMEMBER THAT IF WE WANT TO MAKE THE INVOICE AMOUNT EXCEED FEES CAP THEN WE HAVE TO COMMENT THIS ONE OUT
                If pAmount > (pRem - pApplied) Then pAmount = pRem - pApplied

                TypeHelper.gf_FillObjectProperties(objTransItem, ldrTransactions.Rows(x))

                ' As with overpayments, a fitting credit is applied in full and the invoice's paid
                ' and remaining figures are cumulative for this call.
                If pNewInvAmount >= pAmount Then
                    pNewInvAmount = pNewInvAmount - pAmount
                    objTransItem.State = BoState.Old
                    ' OLD REVERSE TRANSACTION FULLY APPLIED
                    objTransItem.trans_type = "Credit"
                    objTransItem.invoice_id = ldrInvoice.Rows(0)("invoice_id")
                    objTransItem.invoice_id_on = ldrInvoice.Rows(0)("invoice_id")
                    objTransItem.account_code = Nothing
                    objTransItem.account_text = Nothing

                    objInvoice = New Invoice
                    If pNewInvAmount = 0 Then
                        Finalize = True
                        objInvoice.flag_fully_paid = 1
                    End If
                    objInvoice.invoice_id = Guid.Parse(pInvID)
                    objInvoice.invoice_paid = pApplied + pAmount
                    objInvoice.invoice_remaining = ldrInvoice.Rows(0)("invoice_amount") - (pApplied + pAmount)
                    ' This column list also names invoice_id_on, unlike the split branch's update
                    ' below.
                    InvoiceDAL.gf_UpdateInvoice(objInvoice, pCn, ldttrans, "flag_fully_paid,invoice_paid,invoice_remaining,invoice_id,invoice_id_on")
                    If Not ldttrans Is Nothing Then ldttrans.Commit()

                    objTransItem.gf_Save()
                    pApplied = pApplied + pAmount
                Else
                    ' Same split as for overpayments. The old credit row keeps pAmount minus
                    ' pNewInvAmount with no invoice, and a new Credit row covers the rest, linked
                    ' through both invoice fields.
                    pNewRem = pAmount - pNewInvAmount
                    objTransItem.amount = CType(pNewRem, Double)
                    objTransItem.account_code = Nothing
                    objTransItem.account_text = Nothing
                    objTransItem.invoice_id = Nothing
                    objTransItem.State = BoState.Old
                    objTransItem.gf_Save()

                    objTransItem.State = BoState.New
                    objTransItem.transaction_item_id = Guid.NewGuid
                    objTransItem.invoice_id = Guid.Parse(ldrInvoice.Rows(0)("invoice_id").ToString)
                    objTransItem.invoice_id_on = Guid.Parse(ldrInvoice.Rows(0)("invoice_id").ToString)
                    objTransItem.amount = CType(pNewInvAmount, Double)
                    objTransItem.trans_type = "Credit"
                    objTransItem.gf_Save()

                    Finalize = True
                    objInvoice = New Invoice

                    objInvoice.invoice_id = Guid.Parse(pInvID)
                    objInvoice.flag_fully_paid = 1
                    objInvoice.invoice_paid = pApplied + pNewInvAmount
                    objInvoice.invoice_remaining = ldrInvoice.Rows(0)("invoice_amount") - pApplied - pNewInvAmount
                    InvoiceDAL.gf_UpdateInvoice(objInvoice, pCn, ldttrans, "flag_fully_paid,invoice_paid,invoice_remaining,invoice_id")
                    If Not ldttrans Is Nothing Then ldttrans.Commit()
                    pApplied = pApplied + pAmount
                End If

                If Finalize Then Exit For

                pdrTrans = Nothing

                ' Once the available credit is used up, the function closes the connection and
                ' returns True.
                If pRem - pApplied <= 0 Then
                    checkCredits = True
                    pCn.Close()
                    Exit Function
                End If
            Next
        End If
        pCn.Close()
        Return checkCredits
    End Function

    ''' <summary>
    ''' For each phase of the project, adjusts the running invoiced fixed fees by the phase's
    ''' invoice_bill_fees. It adds them on Finalized and subtracts them for any other action. It
    ''' then recomputes the invoiced share of the fixed budget and shifts clc_actual_percent_cap by
    ''' this invoice's time/expense total for the phase. One project_phase object is reused, so its
    ''' calculated fields are reset after each phase is written.
    ''' </summary>
    Public Shared Function fp_UpdatePhaseCals(pProjID As String, pInvID As String, pInvAction As Invoice.Action) As Boolean
        Dim Sql As String
        Dim ldr As DataRow
        Dim pTmp As Integer
        Dim objres As New project_phase
        Dim ldrTotal As DataTable
        ldrTotal = New DataTable
        ' The LEFT JOIN keeps phases with no time_expense on this invoice, and ISNULL gives them a
        ' total of 0.
        Sql = "SELECT ISNULL(t.total, 0) as total, pp.* From project_phase pp LEFT JOIN " & _
                                "(SELECT SUM(ISNULL(total,0)) as total, phase_id from time_expense where invoice_id = '" & Replace(pInvID, "'", "''") & "' group by phase_id) " & _
                                "t ON pp.project_phase_id = t.phase_id where pp.project_id = '" & Replace(pProjID, "'", "''") & "'"

        ldrTotal = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), Sql)
        ' A null table returns True without changes. The function returns True on every path.
        If ldrTotal Is Nothing Then Return (True)
        For pTmp = 0 To ldrTotal.Rows.Count - 1
            ldr = ldrTotal.Rows(pTmp)
            '----------------------------------------------------------
            ' Calculate total invoiced to date
            '----------------------------------------------------------
            If IsNumeric(ldr("clc_invoiced_fees_fixed")) Then
                ' When the stored value is not numeric, the object keeps its current value. After
                ' the first phase, that is the 0 set by the reset below.
                objres.clc_invoiced_fees_fixed = ldr("clc_invoiced_fees_fixed")
            End If
            '----------------------------------------------------------
            ' Calculate total bill this round invoice
            '----------------------------------------------------------
            If IsNumeric(ldr("invoice_bill_fees")) Then
                If Not IsNumeric(objres.clc_invoiced_fees_fixed) Then
                    objres.clc_invoiced_fees_fixed = 0
                End If
                If pInvAction = Invoice.Action.Finalized Then
                    ' For example, 1000 already invoiced with 250 billed gives 1250 on Finalized
                    ' and 750 for any other action.
                    objres.clc_invoiced_fees_fixed += ldr("invoice_bill_fees")
                Else
                    objres.clc_invoiced_fees_fixed -= ldr("invoice_bill_fees")
                End If
            End If
            '----------------------------------------------------------
            ' Calculate % of total budget invoiced to date
            '----------------------------------------------------------
            If IsNumeric(ldr("budget_fees_fixed") & "") Then
                If ldr("budget_fees_fixed") > 0 Then
                    ' Appending "" turns DBNull into an empty string, so IsNumeric rejects it. The
                    ' ratio is a fraction, e.g. 1250 / 5000 = 0.25. The > 0 check avoids division
                    ' by zero.
                    objres.clc_invoiced_percent = objres.clc_invoiced_fees_fixed / ldr("budget_fees_fixed")
                End If
            End If
            '----------------------------------------------------------
            ' Adjust % of total budget earned against total spent
            '----------------------------------------------------------
            If IsNumeric(ldr("total") & "") Then
                If pInvAction = Invoice.Action.Finalized Then
                    ' A non-numeric stored value counts as 0. For example, 3000 stored plus an 800
                    ' phase total gives 3800.
                    objres.clc_actual_percent_cap = IIf(IsNumeric(ldr("clc_actual_percent_cap") & ""), ldr("clc_actual_percent_cap"), 0) + ldr("total")
                Else
                    objres.clc_actual_percent_cap = IIf(IsNumeric(ldr("clc_actual_percent_cap") & ""), ldr("clc_actual_percent_cap"), 0) - ldr("total")
                End If
            End If

            ' Clearing the per-invoice bill fields in the same update stops a later call from
            ' adding them again.
            objres.invoice_bill_fees = 0
            objres.invoice_bill_percent = 0

            objres.Update_project_phase(ldr("project_phase_id"), False)

            ' This reset stops the next phase from inheriting this phase's calculated values.
            objres.clc_invoiced_fees_fixed = 0
            objres.clc_invoiced_percent = 0
            objres.clc_actual_percent_cap = 0

            ldr = Nothing
        Next pTmp
        Return (True)

    End Function
    ''' <summary>
    ''' Returns the invoice number of the project's most recently created invoice for the session's
    ''' client. If several invoices share that create date, TOP 1 picks one without an ORDER BY. Any
    ''' exception returns an empty string.
    ''' </summary>
    Public Shared Function getLastInvoiceNumber(ByVal pProjectID As String) As String
        Dim objSnative As New SQLNative
        Dim lstrSQL As String
        Dim pstrInvoiceNo As String
        Dim objdr As SqlClient.SqlDataReader
        Try
            lstrSQL = ("SELECT I.invoice_number FROM invoice I WHERE I.ol_client_id = " & HttpContext.Current.Session("gs_ol_client") & " ")
            lstrSQL += "AND I.project_id = '" & Replace(pProjectID, "'", "''") & "' AND I.invoice_id = "
            lstrSQL += ("(SELECT TOP 1 invoice_id FROM invoice WHERE ol_client_id = " & HttpContext.Current.Session("gs_ol_client") & " ")
            lstrSQL += "AND project_id = '" & Replace(pProjectID, "'", "''") & "' AND create_date = (SELECT MAX(create_date) FROM invoice WHERE "
            lstrSQL += "project_id = '" & Replace(pProjectID, "'", "''") & "'))"
            objdr = objSnative.ExecuteSqlReader(lstrSQL)
            ' With no rows, pstrInvoiceNo stays unset and is returned as Nothing rather than an
            ' empty string.
            If objdr.HasRows Then
                objdr.Read()
                pstrInvoiceNo = objdr("invoice_number") & ""
            End If
            objdr.Close()
            Return pstrInvoiceNo
        Catch ex As Exception
            Return String.Empty
        Finally

        End Try
    End Function
    ''' <summary>
    ''' Returns the latest invoice_date among the project's other invoices, using client id 1 and
    ''' brace-wrapped GUID literals. If the query or the date conversion throws, Today is returned.
    ''' </summary>
    Public Shared Function getLastInvoiceDate(ByVal objinv As Invoice) As Date
        Dim pstrSQL As String
        Dim pdtmInvDate As Date
        Try
            pstrSQL = "SELECT MAX(invoice_date) FROM invoice WHERE ol_client_id = 1 AND project_id = '{" & objinv.project_id.ToString & "}' AND invoice_id <> '{" & objinv.invoice_id.ToString & "}'"
            pdtmInvDate = gf_ExecuteQueryScalar(pstrSQL, HttpContext.Current.Session("cnGlobal"))
            Return pdtmInvDate
        Catch ex As Exception
            Return Today
        End Try

    End Function
End Class
