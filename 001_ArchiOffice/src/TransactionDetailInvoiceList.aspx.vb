Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports ArchiOffice.mdlGlobalConstants
Imports ArchiOffice.TimeLockFiles
Imports ArchiOffice.mdlGlobalDeclarations
Imports ArchiOffice.mdlGlobalProcs
Imports System
Imports System.Data
Imports System.Linq
Imports System.Web

''' <summary>
''' Shows three grids built from the Transaction held in Session("transObj"): the projects in its
''' HelperTable, its invoices that are not fully paid, and its transaction items that are not
''' deleted. Selecting a project or an invoice applies the amount to apply to it, and selecting an
''' item deletes that item. Each change is written back to the session and shown again by rebinding
''' the grids. Footer totals are kept in page fields that must be filled before DataBind, because
''' the footer RowDataBound handlers read them.
''' </summary>
Public Class TransactionDetailInvoiceList
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Copied from TransactionDetail's shared fields on every load.
    ''' projectsGrd_SelectedIndexChanged overrides it for the current request only.
    ''' </summary>
    Private _projectId As Nullable(Of Guid)
    Private _clientid As Nullable(Of Guid)
    ''' <summary>
    ''' Reloaded from Session("transObj") on every request. Only the apply methods and
    ''' lf_SetPbalance store it back.
    ''' </summary>
    Private _transaction As Transaction
    ''' <summary>
    ''' Footer totals: _invtotal, _paidtotal and _duetotal come from setinvoiceFooter, the two
    ''' balances from seProjectFooter, and _transaitemtotla from ff_FillTransactionDetailGrd.
    ''' </summary>
    Public _invtotal As Decimal
    Protected _paidtotal As Decimal
    Protected _duetotal As Decimal
    Protected _transaitemtotla As Decimal
    Public _projectbalance As Decimal
    Protected _retainderbalance As Decimal

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        'Check variable set in master page to verify that the session is valid.  If not valid, clear menu and display timeout message
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            mdlGlobalProcs.gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        'Register variables with client-side script (register start script works best on button clicks)
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        Try
            ' The state is rebuilt from shared fields and the session each time, because the page
            ' keeps no transaction between requests.
            _projectId = TransactionDetail._projectId
            _clientid = TransactionDetail._clientid
            _transaction = Session("transObj")

            ' The project and invoice grids are rebound on every request, including postbacks, so
            ' rows and footers follow the session's transaction. The item grid is bound here only
            ' on the first load, and the event handlers rebind it after each change.
            ff_FillProjectGrd()
            ff_FillInvoiceGrd()
            If Not Page.IsPostBack Then
                ff_FillTransactionDetailGrd()
                AOCulture.gf_AddDateFormatAndCurrencyInfo(Me)
            End If

        Catch objException As Exception

        Finally
            ' Finally also runs when the load fails, so the culture info is always added. On a
            ' first load it is added twice.
            AOCulture.gf_AddDateFormatAndCurrencyInfo(Me)
        End Try

    End Sub

    Public Sub ff_FillInvoiceGrd()
        Try
            Dim tbl As DataTable = _transaction.HelperTable
            ' VB evaluates the condition as (flag_fully_paid = 1) = False. So invoices flagged 0
            ' or Nothing are kept, and invoices flagged 1 are dropped.
            Dim invoiceList = (From invcl In _transaction.InvoiceCollection Where invcl.flag_fully_paid Is Nothing OrElse invcl.flag_fully_paid = 1 = False Select invcl).ToList
            ' The totals must be set before DataBind, because the footer is formatted while
            ' binding. They cover the whole InvoiceCollection, while the grid lists only the
            ' unpaid invoices.
            setinvoiceFooter()
            If invoiceList.Count = 0 Then
                ' The condition 1>2 is never true, so the query returns the invoice table's
                ' columns with zero rows. The grid binds to a schema instead of an empty list.
                Dim st1 As DataTable = TypeHelper.gf_GetDataTable("select * from invoice where 1>2")
                projectinvoiceGrd.DataSource = st1
                projectinvoiceGrd.DataBind()
            Else
                projectinvoiceGrd.DataSource = invoiceList
                projectinvoiceGrd.DataBind()
            End If



        Catch objException As Exception

            Trace.TraceMode = TraceMode.SortByTime
            Trace.Warn(objException.Message)

        End Try

    End Sub

    Public Sub ff_FillTransactionDetailGrd()
        Try
            ' The footer's total of the items applied.
            _transaitemtotla = If(_transaction.TransactionItems, New List(Of TransactionItem)).Where(Function(t) t.State <> BoState.Deleted).Sum(Function(t) If(t.amount, 0))

            If (_transaction.TransactionItems.Count = 0) Then
                ' Empty-schema result with the extra column tInvoice_id_on. That column is null
                ' when an item is a retainer payment to an invoice, and otherwise holds
                ' invoice_id_on.
                Dim t1 As DataTable = TypeHelper.gf_GetDataTable("select * ,case when (invoice_id_on IS not null and flag_retainer_payment_to=1) then null else invoice_id_on end as tInvoice_id_on from transaction_items where 1>2")
                transItemDetailGrd.DataSource = t1
            Else
                transItemDetailGrd.DataSource = (From t As TransactionItem In _transaction.TransactionItems Where t.State <> BoState.Deleted).ToList
                ' All items may be marked Deleted. The filtered list is then empty, and the grid
                ' falls back to the empty schema.
                If transItemDetailGrd.DataSource IsNot Nothing AndAlso transItemDetailGrd.DataSource.count = 0 Then
                    Dim t As DataTable = TypeHelper.gf_GetDataTable("select * ,case when (invoice_id_on IS not null and flag_retainer_payment_to=1) then null else invoice_id_on end as tInvoice_id_on from transaction_items where 1>2")
                    transItemDetailGrd.DataSource = t

                End If
            End If

                ' The footer handler reads _transaitemtotla, so the total has to be computed
                ' before this bind.
                transItemDetailGrd.DataBind()

        Catch objException As Exception
            Trace.TraceMode = TraceMode.SortByTime
            Trace.Warn(objException.Message)
        End Try
    End Sub

    Public Sub ff_FillProjectGrd()
        Try

            ' Balances are summed before the bind so the footer can show them.
            seProjectFooter()
            ' With no helper rows the grid is not rebound and keeps whatever it showed before.
            If _transaction.HelperTable IsNot Nothing AndAlso _transaction.HelperTable.Rows.Count > 0 Then
                projectsGrd.DataSource = _transaction.HelperTable
                projectsGrd.DataBind()
            End If

        Catch objException As Exception
            Trace.TraceMode = TraceMode.SortByTime
            Trace.Warn(objException.Message)
        End Try
    End Sub


    Public Sub fillTransactionDetail()
        Try
            Dim objTransaction = Session("transObj")
            If objTransaction IsNot Nothing Then

            End If
        Catch ex As Exception

        End Try
    End Sub


    Private Sub projectinvoiceGrd_RowDataBound(sender As Object, e As GridViewRowEventArgs) Handles projectinvoiceGrd.RowDataBound


        If e.Row.RowType = DataControlRowType.Footer Then

            ' Each label's text is the footer total formatted as currency with 2 decimals.
            Dim plabel As Label = DirectCast(e.Row.FindControl("lblinvoicetotal"), Label)
            plabel.Text = AOCulture.gf_ApplyCurrencyFormat(_invtotal.ToString, 2)

            plabel = DirectCast(e.Row.FindControl("lblpaidtotal"), Label)
            plabel.Text = AOCulture.gf_ApplyCurrencyFormat(_paidtotal.ToString, 2)

            plabel = DirectCast(e.Row.FindControl("lblduetotal"), Label)
            plabel.Text = AOCulture.gf_ApplyCurrencyFormat(_duetotal.ToString, 2)

        End If
    End Sub

    Protected Sub projectinvoiceGrd_SelectedIndexChanged(sender As Object, e As EventArgs) Handles projectinvoiceGrd.SelectedIndexChanged
        ' A postback with no selected key does nothing.
        If projectinvoiceGrd.SelectedDataKey Is Nothing Then

        Else

            ' The data key is the invoice id. The invoice's remaining amount comes from a hidden
            ' field in the row and is parsed with the current culture.
            Dim invoiceid As New Guid(projectinvoiceGrd.SelectedDataKey.Value.ToString)
            Dim remaingAmount = Decimal.Parse(CType(projectinvoiceGrd.SelectedRow.FindControl("hdninvoicereaming"), HiddenField).Value)
            ' Nothing tells applyToInvoice to use the session transaction and to read the posted
            ' transaction fields first.
            applyToInvoice(invoiceid, remaingAmount, Nothing)
            ' The item grid has to be rebound here, because Page_Load binds it only on the first
            ' load.
            ff_FillTransactionDetailGrd()
        End If

    End Sub

    ''' <summary>
    ''' Shared: sets clc_amount_remaining to the absolute amount minus the non-deleted item amounts.
    ''' For example, an amount of -1000 with items of 300 and 200 leaves 500. That remainder is
    ''' posted to both the remaining and the apply controls, so the next apply defaults to it. The
    ''' controls are late-bound Objects. Under On Error Resume Next, a failing line is skipped and
    ''' the next one runs.
    ''' </summary>
    Shared Sub setTransactionControlData(ByRef _transaction As Transaction, ByRef panelcontrol As Panel)
        On Error Resume Next
        _transaction.clc_amount_remaining = Math.Abs(If(_transaction.amount, 0)) - _transaction.TransactionItems.Where(Function(t) t.State <> BoState.Deleted).Sum(Function(t) If(t.amount, 0))
        Dim ctrlObj As Object
        ctrlObj = panelcontrol.FindControl("_transDate")

        ctrlObj = panelcontrol.FindControl("_transAmount")
        If ctrlObj IsNot Nothing Then
            ctrlObj.Value = _transaction.amount
        End If

        ctrlObj = panelcontrol.FindControl("_transAmountRemaing")
        If ctrlObj IsNot Nothing Then
            ctrlObj.Value = _transaction.clc_amount_remaining
        End If
        ctrlObj = panelcontrol.FindControl("_transAmountApply")
        If ctrlObj IsNot Nothing Then
            ctrlObj.Value = _transaction.clc_amount_remaining
        End If

    End Sub


    ''' <summary>
    ''' Selecting an item row deletes that item. The project balances are then recomputed from the
    ''' updated helper table, all three grids are rebound, and the transaction is stored back in the
    ''' session. The deletion must come first, because every later step reads its result.
    ''' </summary>
    Protected Sub transItemDetailGrd_SelectedIndexChanged(sender As Object, e As EventArgs) Handles transItemDetailGrd.SelectedIndexChanged
        Dim transitemid As New Guid(transItemDetailGrd.SelectedDataKey.Value.ToString)
        Dim tdt As DataTable = _transaction.HelperTable

        TransactionDetail.deleteTransactionItem(_transaction, transitemid, _transaction.TransactionItems, _transaction.InvoiceCollection, tdt)
        TransactionDetail.gf_setProjectAmount(_projectId, _transaction.HelperTable, _hiddenprojectbalance, _hiddenretainerbalance)
        ff_FillInvoiceGrd()
        ff_FillProjectGrd()
        ff_FillTransactionDetailGrd()
        lf_SetPbalance()

    End Sub


    Protected Sub transItemDetailGrd_RowDataBound(sender As Object, e As GridViewRowEventArgs) Handles transItemDetailGrd.RowDataBound
        ' This handler runs for every row type, including the header. A row where the label is
        ' missing skips to the next statement instead of failing.
        On Error Resume Next
        Dim Tlabel As Label = DirectCast(e.Row.FindControl("transtypeLbl"), Label)
        ' The label holds the stored type code, which is replaced by its display text.
        Tlabel.Text = TransactionDetail.gf_GetTransactionTypeDisplay(Tlabel.Text)

        If e.Row.RowType = DataControlRowType.Footer Then

            Dim plabel As Label = DirectCast(e.Row.FindControl("lbltransactiontotal"), Label)
            plabel.Text = AOCulture.gf_ApplyCurrencyFormat(_transaitemtotla.ToString, 2)

        End If
    End Sub

    Private Sub Page_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender

    End Sub


    Private Sub projectsGrd_RowDataBound(sender As Object, e As GridViewRowEventArgs) Handles projectsGrd.RowDataBound


        Try
            If e.Row.RowType = DataControlRowType.Footer Then

                Dim plabel As Label = DirectCast(e.Row.FindControl("lblretainerbalance"), Label)
                ' The balances were summed by seProjectFooter before the grid was bound.
                plabel.Text = AOCulture.gf_ApplyCurrencyFormat(_retainderbalance, 2)

                plabel = DirectCast(e.Row.FindControl("lblprojectbalance"), Label)
                plabel.Text = AOCulture.gf_ApplyCurrencyFormat(_projectbalance, 2)

            End If
        Catch ex As Exception

        End Try


    End Sub

    Private Sub projectsGrd_SelectedIndexChanged(sender As Object, e As EventArgs) Handles projectsGrd.SelectedIndexChanged
        ' The selected project becomes _projectId for the rest of this request. The next load
        ' resets it from TransactionDetail.
        Dim tpId As New Guid(projectsGrd.SelectedDataKey.Value.ToString)
        _projectId = tpId
        Dim projectname As String = DirectCast(projectsGrd.SelectedRow.FindControl("projectnamelbl"), Label).Text
        Dim projectnumber As String = DirectCast(projectsGrd.SelectedRow.FindControl("projectnumberlbl"), Label).Text


        ' The project's name and number are taken from the row's labels and stored on the new
        ' item.
        applyToProject(projectname, projectnumber)
        ff_FillTransactionDetailGrd()
    End Sub
    ''' <summary>
    ''' Copies each non-null column of the row into the Invoice property with the same name, using
    ''' reflection. Columns with no matching property are skipped, and DBNull leaves the default
    ''' value. For example, a column invoice_amount holding 150 sets invoice_amount to 150. Any
    ''' failure, such as a type mismatch in SetValue, returns Nothing.
    ''' </summary>
    Public Function convertToInvoice(ByVal _row As DataRow) As Invoice
        Try
            Dim invc As New Invoice
            Dim tp As Type = invc.GetType
            Dim props As System.Reflection.PropertyInfo() = tp.GetProperties
            For Each col As DataColumn In _row.Table.Columns
                If _row.Item(col) Is DBNull.Value Then
                Else
                    Dim colname As String = col.ColumnName
                    Dim pin As System.Reflection.PropertyInfo = tp.GetProperty(colname)
                    If pin IsNot Nothing Then
                        pin.SetValue(invc, _row.Item(col), Nothing)
                    End If
                End If
            Next
            Return invc
        Catch ex As Exception
            Return Nothing
        End Try


    End Function



    Private Sub btnapplyamount_Click(sender As Object, e As EventArgs) Handles btnapplyamount.Click
        ' The client fills rowid and gridname before posting back. The row index must be numeric
        ' and fit in Int16.
        Dim rowindex As String = rowid.Value
        Dim gridnamevar As String = gridname.Value
        If gridnamevar = "projectinvoiceGrd" Then
            ' SelectRow selects the row the client named, and that grid's SelectedIndexChanged
            ' handler does the applying.
            projectinvoiceGrd.SelectRow(Convert.ToInt16(rowindex))
        ElseIf gridnamevar = "projectsGrd" Then
            projectsGrd.SelectRow(Convert.ToInt16(rowindex))
        End If
        ' Both grids are rebound afterwards, so their rows and footers show the new paid amounts
        ' and balances.
        ff_FillProjectGrd()
        ff_FillInvoiceGrd()
    End Sub

    ''' <summary>Footer totals of the invoice grid: amount, paid and due of the project's invoices.</summary>
    Private Sub setinvoiceFooter()
        ' The totals are reset because ff_FillInvoiceGrd can run twice in one postback, once in
        ' Page_Load and once in a handler. Without the reset the sums would double.
        _invtotal = 0 : _paidtotal = 0 : _duetotal = 0
        If _transaction Is Nothing OrElse _transaction.InvoiceCollection Is Nothing Then Return
        For Each inv As Invoice In _transaction.InvoiceCollection
            ' A Nothing amount counts as 0. For example, invoices of 1000/400/600 and 500/500/0
            ' give 1500, 900 and 600.
            _invtotal += If(inv.invoice_amount, 0)
            _paidtotal += If(inv.invoice_paid, 0)
            _duetotal += If(inv.invoice_remaining, 0)
        Next
    End Sub

    ''' <summary>Footer totals of the project grid: the client's project and retainer balances.</summary>
    Private Sub seProjectFooter()
        ' Reset for the same reason as the invoice totals. Rows with DBNull add nothing, and a
        ' missing column throws into ff_FillProjectGrd's catch.
        _projectbalance = 0 : _retainderbalance = 0
        If _transaction Is Nothing OrElse _transaction.HelperTable Is Nothing Then Return
        For Each row As DataRow In _transaction.HelperTable.Rows
            If Not IsDBNull(row("clc_t_project_balance")) Then _projectbalance += CDec(row("clc_t_project_balance"))
            If Not IsDBNull(row("clc_project_retainer_balance")) Then _retainderbalance += CDec(row("clc_project_retainer_balance"))
        Next
    End Sub

    ''' <summary>
    ''' Applies the transaction's amount to apply (the posted transaction fields) to an invoice, at
    ''' most what the transaction has left and pRemaining: a new transaction item on the invoice, and the invoice's paid and remaining
    ''' amounts and the project balance follow. pTransaction Nothing means the session's transaction.
    ''' </summary>
    Public Sub applyToInvoice(ByVal pInvoiceID As Guid, ByVal pRemaining As Decimal, ByVal pTransaction As Transaction)
        Dim tran As Transaction = pTransaction
        If tran Is Nothing Then
            tran = _transaction
            ' The posted fields must be read in before amounttoapply is used below.
            TransactionDetail.setMainTransactionData(tran, transFieldspnl)
        End If
        If tran.TransactionItems Is Nothing Then tran.TransactionItems = New List(Of TransactionItem)
        If tran.AfecttedInvoices Is Nothing Then tran.AfecttedInvoices = New List(Of Invoice)

        ' Only invoices in the transaction's own InvoiceCollection can be paid. An unknown id
        ' returns without a change.
        Dim inv As Invoice = tran.InvoiceCollection.FirstOrDefault(Function(i) i.invoice_id = pInvoiceID)
        If inv Is Nothing Then Return
        Dim amt As Decimal = Math.Abs(tran.amounttoapply)
        ' At most what the transaction has not applied yet (all of it when no amount to apply is given).
        Dim unapplied As Decimal = Math.Abs(If(tran.amount, 0)) - tran.TransactionItems.Where(Function(t) t.State <> BoState.Deleted).Sum(Function(t) If(t.amount, 0))
        ' For example, an amount of 1000 with 300 already applied leaves 700 unapplied. An amount
        ' to apply of 0 or 900 becomes 700, and a pRemaining of 450 then caps it at 450.
        If amt = 0 OrElse amt > unapplied Then amt = unapplied
        If amt > pRemaining Then amt = pRemaining
        ' Nothing is added when the transaction is fully applied or the invoice has nothing
        ' remaining.
        If amt <= 0 Then Return

        Dim item As TransactionItem = TransactionDetail.gf_NewTransactionItem(tran, amt, tran.clc_transaction_type)
        item.invoice_id = inv.invoice_id
        item.TInvoice_Number = inv.invoice_number
        item.project_id = inv.project_id
        item.flag_refund = tran.flag_refund
        item.account_code = tran.account_code
        item.account_text = tran.account_name
        tran.TransactionItems.Add(item)

        inv.invoice_paid = If(inv.invoice_paid, 0) + amt
        ' A Nothing remaining amount starts from invoice_amount. For example, an invoice of 450
        ' paid with 450 goes to 0, is flagged 1, and drops out of the invoice grid on the next
        ' bind.
        inv.invoice_remaining = If(inv.invoice_remaining, inv.invoice_amount) - amt
        inv.flag_fully_paid = If(inv.invoice_remaining <= 0, 1, 0)
        inv.State = BoState.Dirty
        ' The check keeps an invoice from being listed twice when it is paid in several steps.
        If Not tran.AfecttedInvoices.Contains(inv) Then tran.AfecttedInvoices.Add(inv)

        ' The project balance is updated only when there is a helper table and the invoice has a
        ' project.
        If tran.HelperTable IsNot Nothing AndAlso inv.project_id.HasValue Then
            ' updateTransactionProjectTbl negates a credit's amount itself: what is paid on the invoice lowers the balance.
            TransactionDetail.updateTransactionProjectTbl(tran, tran.HelperTable, "project_id", inv.project_id.Value, If(tran.flag_credit = 1, amt, -amt), Transaction.gf_GetTransactionType(tran.clc_transaction_type))
        End If
        ' The amount actually applied is recorded, which can be less than the amount asked for.
        tran.amounttoapply = amt
        ' When a transaction is passed in, neither the panel nor the session is touched.
        If pTransaction Is Nothing Then
            setTransactionControlData(tran, transFieldspnl)
            Session("transObj") = tran
        End If
    End Sub

    ''' <summary>
    ''' Allocates the amount to apply to the project picked in the project grid (an item with no
    ''' invoice: an overpayment or a retainer amount), and the project balance follows.
    ''' </summary>
    Private Sub applyToProject(ByVal pProjectName As String, ByVal pProjectNumber As String)
        TransactionDetail.setMainTransactionData(_transaction, transFieldspnl)
        Dim amt As Decimal = Math.Abs(_transaction.amounttoapply)
        ' The amount is used as given. Unlike applyToInvoice, it is not capped by the unapplied
        ' amount, and 0 does nothing.
        If amt = 0 OrElse Not _projectId.HasValue Then Return
        If _transaction.TransactionItems Is Nothing Then _transaction.TransactionItems = New List(Of TransactionItem)

        ' A payment goes to the project as "Overpayment". Any other transaction keeps its own
        ' type.
        Dim item As TransactionItem = TransactionDetail.gf_NewTransactionItem(_transaction, amt, If(_transaction.flag_payment = 1, "Overpayment", _transaction.clc_transaction_type))
        item.project_id = _projectId
        item._tProjectName = pProjectName
        item._tProjectnumber = pProjectNumber
        item.flag_refund = _transaction.flag_refund
        item.account_code = _transaction.account_code
        item.account_text = _transaction.account_name
        _transaction.TransactionItems.Add(item)

        ' Here -amt is passed whatever the credit flag is, whereas applyToInvoice passes +amt for
        ' a credit.
        TransactionDetail.updateTransactionProjectTbl(_transaction, _transaction.HelperTable, "project_id", _projectId.Value, -amt, Transaction.gf_GetTransactionType(_transaction.clc_transaction_type))
        setTransactionControlData(_transaction, transFieldspnl)
        Session("transObj") = _transaction
    End Sub

    ''' <summary>Keeps the transaction, after an item was taken off, with its remaining amount posted back.</summary>
    Private Sub lf_SetPbalance()
        ' The remaining amount is recomputed from the items left after the deletion, then posted
        ' back to the panel.
        setTransactionControlData(_transaction, transFieldspnl)
        Session("transObj") = _transaction
    End Sub
End Class
