' Finalizes a project's draft invoice, pays it from the client's retainer, and opens the printed
' invoice. The handler captures the draft invoice id before finalizing and reads its invoice
' number afterward. It then builds and saves a retainer-type Transaction applied to that invoice.
' Next, SQL updates move the summed unposted item amounts off the invoice's retainer and account
' balances, and those items are marked as posted. Session supplies the project, client, user and
' shared connection used throughout.
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.Security
Imports System.Web.HttpServerUtility


Partial Public Class ProjectOptions
    Inherits System.Web.UI.Page

    Private Sub lnkFinRetDraftAndPrint_Click(sender As Object, e As EventArgs) Handles lnkFinRetDraftAndPrint.Click
        Dim fnid As String
        Dim invoice_number As String
        Dim sSQL As String
        ' The id is captured before fp_FinalizeDraft is called, so every later query refers to
        ' this invoice by id rather than by its draft flag.
        fnid = mdlData.gf_ExecuteQueryScalar("SELECT invoice_id FROM invoice WHERE project_id = '" & Replace(Session("pid").ToString, "'", "''") & "' AND flag_draft=1", Context.Session("cnGlobal"))
        ' Single quotes are doubled so the id can sit inside the string literals of the later
        ' queries.
        fnid = Replace(fnid, "'", "''")
        fp_FinalizeDraft()
        ' The number is read after finalizing and is used only for the preview at the end.
        invoice_number = mdlData.gf_ExecuteQueryScalar("SELECT invoice_number FROM invoice WHERE invoice_id = '" & fnid & "'", Context.Session("cnGlobal"))

        AOCulture.gf_RemoveFormat(AOCulture.Format.SubTotal, txtRetApply, txtRetAvail, txtInvAmt)

        ' A non-numeric applied amount skips all payment and printing, though the draft has
        ' already been finalized above.
        If IsNumeric(txtRetApply.Text) Then

            Dim dt As New DataTable

            '1.2 Make payment for Each item in the Invoice
            Dim objTransaction As New Transaction(Guid.Parse(Session("pid").ToString), Guid.Parse(Session("clientid").ToString), Session("ol_client_id"))
            Dim objTransactionItemList As New TransactionDetailInvoiceList()
            Dim cnLocal As SqlConnection = Session("cnGlobal")
            dt = gf_GetDataTable2(cnLocal, "SELECT * FROM invoice WHERE invoice_id = '" & fnid & "'")
            ' With no invoice row the handler returns quietly, after finalizing but before any
            ' payment or preview.
            If dt Is Nothing OrElse dt.Rows.Count = 0 Then
                Exit Sub
            End If

            objTransaction.trans_id = Guid.NewGuid()
            objTransaction.clc_retainer = 0
            objTransaction.clc_credit = 0
            objTransaction.clc_payment = 0
            objTransaction.clc_refund = 0


            ''''ADD RETAINER FOR ETIRE AMOUNT AND CREATE PAYMENT BACK



            Decimal.TryParse(txtRetApply.Text, objTransaction.amount)

            objTransaction.clc_transaction_type = "Retainer"
            objTransaction.clc_retainer = objTransaction.amount
            objTransaction.flag_payment = 0
            objTransaction.flag_payment_to_retainer = 0
            objTransaction.flag_credit = 0
            objTransaction.flag_refund = 0
            Decimal.TryParse(txtRetAvail.Text, objTransaction.clc_retainer_balance)
            objTransaction.clc_amount_remaining = 0
            objTransaction.created_by_id = New Guid(Session("gs_user_id").ToString)
            objTransaction.cl_client_id = 1
            objTransaction.transaction_date = Now.Date
            objTransaction.InvoiceCollection = New List(Of Invoice)
            ' The collection holds one invoice built from the row, and AfecttedInvoices points to
            ' the same list.
            objTransaction.InvoiceCollection.Add(Invoice.convertToInvoice(dt.Rows(0)))
            objTransaction.AfecttedInvoices = objTransaction.InvoiceCollection
            objTransaction.helperInvocieFields = "invoice_id,invoice_number, invoice_date, invoice_amount, invoice_method, invoice_paid, invoice_remaining, flag_fully_paid"
            Decimal.TryParse(txtRetApply.Text, objTransaction.amounttoapply)
            objTransaction.flag_exported_to_accounting = 0
            objTransaction.flag_retainer = 1
            objTransaction.flag_payment_from_retainer = 1
            objTransaction.create_date = Now.Date
            objTransaction.Modify_date = Now.Date


            ' The second argument adds the two boxes with Val, which reads only a leading number;
            ' available 500 and apply 200 pass 700.
            objTransactionItemList.applyToInvoice(objTransaction.InvoiceCollection(0).invoice_id, Val(txtRetAvail.Text) + Val(txtRetApply.Text), objTransaction)


            objTransaction.gf_save()


            ' Flags the invoice's options so the retainer is shown on it.
            sSQL = "UPDATE invoice_options SET flag_show_retainer = 1 WHERE invoice_id = '" & fnid & "'"
            mdlData.gf_ExecuteQuery(Session("cnGlobal"), sSQL)


            '1.3 Make Retainer payment same as the actual payment

            'Pay with retainer

            sSQL = "UPDATE invoice SET retainer_payment_from= isnull(retainer_payment_from,0) + amount, retainer_balance = ISNULL(retainer_balance, 0) - amount, account_balance = ISNULL(account_balance, 0) - amount" & _
               " FROM invoice INNER JOIN (SELECT invoice_id, SUM(amount) AS amount FROM transaction_items" & _
               " WHERE invoice_id='" & fnid & "' AND invoice_id_on IS NULL GROUP BY invoice_id) TI ON TI.invoice_id = invoice.invoice_id"
            ' Sums this invoice's transaction_items whose invoice_id_on is still null, adds that
            ' sum to retainer_payment_from and subtracts it from retainer_balance and
            ' account_balance, with nulls read as 0; items of 120 and 80 move 200.
            mdlData.gf_ExecuteQuery(Session("cnGlobal"), sSQL)
            ' This must follow the balance update, because marking invoice_id_on takes these items
            ' out of that sum on any later run.
            sSQL = "UPDATE transaction_items SET invoice_id_on = '" & fnid & "' FROM transaction_items TI" & _
             " WHERE TI.invoice_id='" & fnid & "' AND invoice_id_on IS NULL"
            mdlData.gf_ExecuteQuery(Session("cnGlobal"), sSQL)

            Invoice.gf_PreviewInvoice(invoice_number, False, "", False, False)
            ' When the preview sets AbortTemplateLoad, the flag is reset and the report window is
            ' not opened.
            If Session("AbortTemplateLoad") = True Then
                Session("AbortTemplateLoad") = False
                Exit Sub
            End If
            ' Registers a script that opens ReportCenter in a popup window.
            Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectOptions), "MyWin", "<script language=Javascript>" & _
                                                        "window.open('../Main/ReportCenter.aspx?LoadApp=CONTEXTREPORT&SessionName=""','Test','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');</script>")

        End If
    End Sub

End Class
