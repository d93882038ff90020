' Represents one money transaction for a contact and project, such as a payment, credit, refund or
' retainer movement, together with its line items and the invoices those items touch. The
' constructors and gf_GetTransaction build an instance from the database. gf_save and gf_Delete
' each open their own connection. They run every item, invoice and transaction write inside one
' SqlTransaction, commit it, and then recompute project balances through
' lf_UpdateClientProjectBalance on a separate connection. The State value on the transaction, its
' items and its invoices (New, Dirty, Deleted, Old) decides which insert, update or delete calls
' are made.
Imports System.Data.SqlClient
Public Class Transaction


#Region "Properties"


    Public Property trans_id As Guid
    Public Property trans_no As Integer
    Public Property project_id As Guid?
    Public Property contact_id As Guid?
    Public Property cl_client_id As Integer?
    Public Property create_date As Date?
    Public Property Modify_date As Date?
    Public Property account_code As String
    Public Property account_name As String
    Public Property retainer_amount As Double?
    Public Property amount As Double?
    Public Property flag_credit As Integer?
    Public Property flag_exported_to_accounting As Integer?
    Public Property project_number As String
    Private snote As String
    ''' <summary>
    ''' Reads return at most the first 298 characters of the stored text, while the setter keeps the
    ''' full value in snote.
    ''' </summary>
    Public Property notes As String
        Get
            Return Left(snote, 298)
        End Get
        Set(value As String)
            snote = value
        End Set
    End Property
    Public Property flag_payment As Integer?
    Public Property flag_payment_to_retainer As Integer?
    Public Property flag_refund As Integer?
    Public Property flag_refund_retainer As Integer?
    Public Property transaction_date As Date?
    Public Property flag_retainer As Integer?
    Public Property last_bill_id As Integer?
    Public Property clc_refund As Double?
    Public Property clc_retainer As Double?
    Public Property clc_payment As Double?
    Public Property clc_credit As Double?
    Public Property modified_by_id As Guid?
    Public Property created_by_id As Guid?
    Public Property clc_contact_name As String
    Public Property clc_project_number As String
    Public Property clc_project_name As String
    Public Property credit_amount As Double?
    Public Property cetainer_amount As Double?
    Public Property temp_project_number As String
    Public Property clc_transaction_type As String
    Public Property flag_payment_from_retainer As Integer?
    Public Property clc_amount_remaining As Double?
    Public Property clc_account_balance As Double?
    Public Property clc_retainer_balance As Double?
    Public Property qblinkid As String
    ''' <summary>
    ''' gf_save inserts the transaction row when this is New and updates it for any other value.
    ''' </summary>
    Public Property State As BoState
    Public Property amounttoapply As Decimal
    ''' <summary>
    ''' Comma-separated invoice column names passed to InvoiceDAL.gf_UpdateInvoice. gf_save appends
    ''' ",clc_outstanding" to it, and gf_Delete overwrites it while it runs.
    ''' </summary>
    Public Property helperInvocieFields As String
    Public Property transfer_trans_id As Guid?
    Public Property reference_no As String
    ''' <summary>
    ''' gf_save writes each item according to its own State, and gf_Delete removes every item.
    ''' </summary>
    Public Property TransactionItems As List(Of TransactionItem)
    ''' <summary>
    ''' gf_GetTransaction fills this with the invoices linked through the items' invoice_id. gf_save
    ''' writes back only the entries marked Dirty.
    ''' </summary>
    Public Property AfecttedInvoices As List(Of Invoice)
    Public Property InvoiceCollection As List(Of Invoice)
    Public Property ProjectCollection As List(Of Project)
    ''' <summary>
    ''' lf_UpdateClientProjectBalance replaces this with the client's project rows before it copies
    ''' their balances.
    ''' </summary>
    Public Property HelperTable As DataTable


#End Region


#Region "Methods"


    ''' <summary>
    ''' Returns 1 after a successful commit and rethrows any failure. The Finally block refreshes
    ''' the contact's billing colour on both success and failure.
    ''' </summary>
    Public Function gf_save() As Integer
        Try
            Using cn As New SqlConnection(New SQLNative().ConnectionString)
                If cn.State <> ConnectionState.Open Then
                    cn.Open()
                End If
                Dim _trn As SqlTransaction
                ' Every write below shares this transaction. Nothing becomes visible until Commit,
                ' and an exception leaves it uncommitted, so it is rolled back when the Using
                ' block closes the connection.
                _trn = cn.BeginTransaction()
                If State = BoState.New Then
                    TransactionDAL.gf_AddTransaction(Me, cn, _trn)
                Else
                    TransactionDAL.gf_UpdateTransaction(Me, cn, _trn)
                End If
                For Each _item As TransactionItem In Me.TransactionItems

                    ' Marks a retainer transfer into another project. If either project_id or
                    ' flag_payment_from_retainer has no value, the nullable comparison is not True
                    ' and the item takes the normal path below.
                    If (_item.project_id <> Me.project_id) AndAlso (Me.flag_payment_from_retainer = 3) Then

                        Dim _newTransaction As Object
                        ' MemberwiseClone makes a shallow copy, so the clone shares the item and
                        ' invoice lists with Me. It is declared As Object, so the property sets
                        ' below bind at run time.
                        _newTransaction = MemberwiseClone()
                        ' The clone records the source trans_id before it gets its own id, which
                        ' links the two transaction rows.
                        _newTransaction.transfer_trans_id = _newTransaction.trans_id
                        _newTransaction.trans_id = Guid.NewGuid
                        ' The clone becomes a payment into the item's project retainer for the
                        ' item's amount. For example, with Me.amount 500 and an item of 200 for
                        ' project B, it inserts a 200 payment-to-retainer transaction on B with
                        ' number Me.trans_no + 1.
                        _newTransaction.project_id = _item.project_id
                        _newTransaction.amount = _item.amount
                        _newTransaction.flag_payment_from_retainer = 0
                        _newTransaction.flag_payment_to_retainer = 1
                        _newTransaction.trans_no = Me.trans_no + 1
                        _newTransaction.clc_retainer_balance = Me.amount
                        _newTransaction.clc_project_name = _item._tProjectName
                        _newTransaction.clc_project_number = _item._tProjectnumber
                        TransactionDAL.gf_AddTransaction(_newTransaction, cn, _trn)
                        ' flag_exported_to_accounting must hold a value here, because converting
                        ' an empty Integer? to Integer throws.
                        _item.flag_exported_for_accounting = CType(Me.flag_exported_to_accounting, Integer)
                        _item.flag_payment = _newTransaction.flag_payment
                        _item.trans_id = _newTransaction.trans_id
                        If _item.notes = "" Then
                            _item.notes = "Retainer Transfer"
                        End If
                        _item.flag_retainer_payment_to = 1
                        ' First row for this item: it belongs to the new transfer transaction and
                        ' is flagged as a retainer payment to the target project.
                        TransactionItemDALC.gf_CreateNewTransactionItem(_item, cn, _trn)

                        ' The same item object is reused for a second row on the source
                        ' transaction. It needs a new transaction_item_id so this insert does not
                        ' repeat the key of the first one.
                        _item.trans_id = Me.trans_id
                        _item.transaction_item_id = System.Guid.NewGuid()
                        _item.project_id = Me.project_id
                        _item._tProjectName = Me.clc_project_name
                        _item._tProjectnumber = Me.clc_project_number
                        ' The second row carries the opposite sign, so 200 on project B is matched
                        ' by -200 on the source project.
                        _item.amount = _item.amount * -1
                        _item.flag_retainer_payment_to = 0
                        TransactionItemDALC.gf_CreateNewTransactionItem(_item, cn, _trn)
                        ' The parent amount's sign is flipped and the row rewritten inside the
                        ' same SQL transaction.
                        Me.amount = Me.amount * -1
                        TransactionDAL.gf_UpdateTransaction(Me, cn, _trn)

                    Else
                        _item.flag_exported_for_accounting = CType(Me.flag_exported_to_accounting, Integer)

                        ' New items are inserted with the transaction's flag_payment, Dirty items
                        ' are updated and Deleted items are removed by id. Old items cause no
                        ' write.
                        If _item.State = BoState.New Then
                            _item.flag_payment = flag_payment
                            TransactionItemDALC.gf_CreateNewTransactionItem(_item, cn, _trn)
                        ElseIf _item.State = BoState.Dirty Then
                            TransactionItemDALC.gf_UpdateTransactionItem(_item, cn, _trn)
                        ElseIf _item.State = BoState.Deleted Then
                            TransactionItemDALC.gf_DeleteTransactionItem(_item.transaction_item_id, cn, _trn)
                        End If
                    End If
                Next


                'Update affected Dirty invoices
                For Each _inv As Invoice In AfecttedInvoices
                    If _inv.State = BoState.Dirty Then
                        ' The column list is helperInvocieFields plus clc_outstanding. VB's &
                        ' treats a Nothing list as empty, which gives ",clc_outstanding".
                        InvoiceDAL.gf_UpdateInvoice(_inv, cn, _trn, helperInvocieFields & ",clc_outstanding")
                    End If
                Next
                If Not _trn Is Nothing Then
                    ' The balance recomputation runs only after the commit, on its own connection,
                    ' so it reads the rows just saved.
                    _trn.Commit()
                    ' contact_id must hold a value, since converting an empty Guid? to Guid
                    ' throws.
                    lf_UpdateClientProjectBalance(CType(Me.contact_id, System.Guid))
                    Return 1
                Else
                    Return 0
                End If
            End Using
        Catch sqlEx As SqlException
            Throw sqlEx
        Catch ex As Exception
            Throw ex
        Finally
            ' An empty contact_id gives an empty string here, because Nullable.ToString returns ""
            ' when there is no value.
            Contact.gf_BillingColor(Me.contact_id.ToString)
        End Try
    End Function


    ''' <summary>
    ''' Undoes each item's effect on its invoices according to the kind of transaction, then deletes
    ''' the items and the transaction row. It then reruns Recal_Inv_Previous_Balance for each
    ''' project touched by payments and recomputes paid and remaining amounts for those invoices
    ''' from the items that are left. All of this runs in one SQL transaction. Returns 1 after
    ''' commit. Returns -1 without committing when the project already has spending from its
    ''' retainer.
    ''' </summary>
    Public Function gf_Delete() As Integer
        Try
            Using _con As New SqlConnection(New SQLNative().ConnectionString)
                Dim _cmd As SqlCommand
                Dim _da As SqlDataAdapter
                Dim _Invoice As Invoice
                Dim _Project As Project

                If _con.State <> ConnectionState.Open Then
                    _con.Open()
                End If
                Dim _trn As SqlTransaction = _con.BeginTransaction

                Me.helperInvocieFields = "invoice_id,invoice_number, invoice_date, invoice_amount, invoice_method, invoice_paid, invoice_remaining,flag_fully_paid"
                _Project = New Project()
                ' Only the payment branch fills these two lists; they select the projects and
                ' invoices recalculated after the loop.
                Dim InvoiceIds As New List(Of Guid)
                Dim projectslist As New List(Of Guid)
                Dim _InvoiceCollection As New List(Of Invoice)
                Dim helperFields As String
                For Each _trItem As TransactionItem In Me.TransactionItems
                    helperFields = Me.helperInvocieFields
                    _Invoice = Nothing
                    _InvoiceCollection = New List(Of Invoice)
                    ' The item's own retainer flag is checked first, then the transaction's
                    ' credit, payment and refund flags in that order. A flag with no value counts
                    ' as not equal and falls through.
                    If _trItem.flag_retainer = 1 Then
                        If Me.flag_payment_to_retainer = 1 Then
                            If Me.project_id.HasValue Then
                                ' This scalar query runs on the session's cnGlobal connection,
                                ' outside _trn, so it needs a live web request.
                                Dim _totalitemamounts As String = mdlData.gf_ExecuteQueryScalar("select ISNULL(SUM(  amount ),0) as amount from transaction_table where project_id='" & Me.project_id.Value.ToString & "' and  flag_payment_from_retainer=1", CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
                                ' A nonzero sum of from-retainer transactions on the project stops
                                ' the delete. Writes already made in _trn are never committed and
                                ' roll back when the connection closes.
                                If (Not String.IsNullOrEmpty(_totalitemamounts)) AndAlso (Decimal.Parse(_totalitemamounts) <> 0) Then
                                    Return -1
                                End If

                            End If
                            If _trItem.invoice_id_on.HasValue Then
                                _Invoice = lf_GetInvoice(_trItem.invoice_id_on.Value, _con, _trn)
                                ' Removes the item's share from the invoice's retainer_payment_to.
                                ' For example, 1000 minus an item of 300 leaves 700.
                                _Invoice.retainer_payment_to = _Invoice.retainer_payment_to - _trItem.amount
                                _Invoice.State = BoState.Dirty
                                InvoiceDAL.gf_UpdateInvoice(_Invoice, _con, _trn, "invoice_id,retainer_payment_to")
                            End If

                        Else
                            If Me.flag_payment_from_retainer <> 0 Then
                                If _trItem.invoice_id.HasValue Then
                                    _Invoice = lf_GetInvoice(_trItem.invoice_id.Value, _con, _trn)
                                    ' Reverses the payment. With paid 800, remaining 200 and an
                                    ' item of 300, the invoice ends at paid 500 and remaining 500.
                                    _Invoice.invoice_paid = _Invoice.invoice_paid - _trItem.amount
                                    _Invoice.invoice_remaining = _Invoice.invoice_remaining + _trItem.amount
                                    _Invoice.State = BoState.Dirty
                                    _Invoice.flag_fully_paid = 0
                                    InvoiceDAL.gf_UpdateInvoice(_Invoice, _con, _trn, "invoice_id,invoice_paid,invoice_remaining,flag_fully_paid")
                                    ' Subtracts the amount from retainer_payment_from on this
                                    ' invoice when invoice_id_on matches it; otherwise it
                                    ' subtracts from the project's next invoice by create_date.
                                    ' The invoice's project_id and create_date must hold values.
                                    Me.lf_UpdateInvoices(CType(_Invoice.project_id, Guid), CType(_Invoice.create_date, Date), _Invoice.invoice_id, _trItem.invoice_id_on, "retainer_payment_from", _trItem.amount, _con, _trn)
                                    If (_trItem.invoice_id_on.HasValue AndAlso (_trItem.invoice_id = CType(_trItem.invoice_id_on.Value, Guid?))) Then

                                        _cmd = _con.CreateCommand
                                        _cmd.Transaction = _trn
                                        ' When the item applied to its own invoice, that invoice's
                                        ' retainer_balance is rebuilt as the sum of its to and
                                        ' from retainer columns, with NULL counted as 0.
                                        _cmd.CommandText = "update invoice set retainer_balance=isnull(retainer_payment_to, 0)+isnull(retainer_payment_from, 0) where project_id=@project_id and invoice_id=@invoice_id  "
                                        _cmd.Parameters.AddWithValue("@project_id", Me.project_id.ToString)
                                        _cmd.Parameters.AddWithValue("@invoice_id", _trItem.invoice_id.Value.ToString)
                                        _cmd.ExecuteNonQuery()

                                    End If
                                End If
                            End If
                        End If
                    ElseIf Me.flag_credit = 1 Then
                        helperFields = String.Empty

                        ' For credits, invoice_id is preferred over invoice_id_on.
                        If _trItem.invoice_id.HasValue Then

                            _Invoice = lf_GetInvoice(_trItem.invoice_id.Value, _con, _trn)
                        ElseIf _trItem.invoice_id_on.HasValue Then

                            _Invoice = lf_GetInvoice(_trItem.invoice_id_on.Value, _con, _trn)
                        End If

                        If Not _Invoice Is Nothing Then
                            _Invoice.flag_fully_paid = 0
                            _Invoice.invoice_paid = _Invoice.invoice_paid - _trItem.amount
                            _Invoice.invoice_remaining = _Invoice.invoice_remaining + _trItem.amount
                            ' credit_payment is adjusted only when it is already nonzero, so a
                            ' zero value stays zero.
                            If _Invoice.credit_payment <> 0 Then
                                _Invoice.credit_payment = _Invoice.credit_payment + _trItem.amount
                            End If
                            ' Clamps the results. paid never goes below 0, and remaining resets to
                            ' invoice_amount when it would fall below 0 or exceed it. For example,
                            ' with amount 1000, remaining 900 and an item of 300, the sum 1200
                            ' resets to 1000.
                            If _Invoice.invoice_paid < 0 Then
                                _Invoice.invoice_paid = 0
                            End If
                            If (_Invoice.invoice_remaining < 0 OrElse _Invoice.invoice_remaining > _Invoice.invoice_amount) Then
                                _Invoice.invoice_remaining = _Invoice.invoice_amount
                            End If
                            _Invoice.State = BoState.Dirty
                            helperFields = helperFields & "invoice_id,invoice_remaining,invoice_paid,flag_fully_paid,credit_payment"
                            InvoiceDAL.gf_UpdateInvoice(_Invoice, _con, _trn, helperFields)
                        End If
                    ElseIf Me.flag_payment = 1 Then
                        ' Collects the invoices to reverse: one when both ids are equal, both when
                        ' they differ, otherwise whichever id is set.
                        If _trItem.invoice_id.HasValue AndAlso _trItem.invoice_id_on.HasValue Then
                            If (_trItem.invoice_id_on.Value.ToString.ToUpper = _trItem.invoice_id.Value.ToString.ToUpper) Then
                                _Invoice = lf_GetInvoice(_trItem.invoice_id.Value, _con, _trn)
                                If Not _Invoice Is Nothing Then
                                    _InvoiceCollection.Add(_Invoice)
                                End If
                            Else
                                _Invoice = lf_GetInvoice(_trItem.invoice_id.Value, _con, _trn)
                                If Not _Invoice Is Nothing Then
                                    _InvoiceCollection.Add(_Invoice)
                                End If
                                _Invoice = lf_GetInvoice(_trItem.invoice_id_on.Value, _con, _trn)
                                If Not _Invoice Is Nothing Then
                                    _InvoiceCollection.Add(_Invoice)
                                End If
                            End If

                        ElseIf _trItem.invoice_id.HasValue Then

                            _Invoice = lf_GetInvoice(_trItem.invoice_id.Value, _con, _trn)
                            If Not _Invoice Is Nothing Then
                                _InvoiceCollection.Add(_Invoice)
                            End If
                        ElseIf _trItem.invoice_id_on.HasValue Then

                            _Invoice = lf_GetInvoice(_trItem.invoice_id_on.Value, _con, _trn)
                            If Not _Invoice Is Nothing Then
                                _InvoiceCollection.Add(_Invoice)
                            End If
                        End If

                        ' The loop reuses _Invoice as its control variable.
                        For Each _Invoice In _InvoiceCollection
                            If Not _Invoice Is Nothing Then
                                Me.helperInvocieFields = "invoice_id,invoice_paid,flag_fully_paid"
                                ' payment_received is added to the update list only for items with
                                ' invoice_id_on. Otherwise the list stays as helperFields was at
                                ' the start of this item.
                                If _trItem.invoice_id_on.HasValue Then
                                    helperFields = Me.helperInvocieFields & ",payment_received"
                                    ' For an OVERPAYMENT item, the whole transaction amount is
                                    ' taken off payment_received instead of the item amount.
                                    ' trans_type must not be Nothing, or ToUpper throws.
                                    If ((_trItem.trans_type.ToUpper) = "OVERPAYMENT") Then

                                        _Invoice.payment_received = _Invoice.payment_received - Me.amount
                                    Else

                                        _Invoice.payment_received = _Invoice.payment_received - _trItem.amount
                                    End If
                                End If
                                If _Invoice.payment_received < 0 Then
                                    _Invoice.payment_received = 0
                                End If
                                _Invoice.flag_fully_paid = 0
                                _Invoice.invoice_paid = _Invoice.invoice_paid - _trItem.amount
                                If _Invoice.invoice_paid < 0 Then
                                    _Invoice.invoice_paid = 0
                                End If
                                ' Keeps distinct invoice and project ids for the recalculation
                                ' after the loop. The invoice's project_id must hold a value.
                                If Not InvoiceIds.Contains(_Invoice.invoice_id) Then
                                    InvoiceIds.Add(_Invoice.invoice_id)
                                End If
                                If Not projectslist.Contains(CType(_Invoice.project_id, System.Guid)) Then
                                    projectslist.Add(CType(_Invoice.project_id, System.Guid))
                                End If
                                _Invoice.State = BoState.Dirty
                                InvoiceDAL.gf_UpdateInvoice(_Invoice, _con, _trn, helperFields)
                                Dim _iht As New DataTable
                                _cmd = _con.CreateCommand
                                _cmd.Connection = _con
                                _cmd.Transaction = _trn
                                ' Finds the project's earliest invoice created after this one,
                                ' excluding this one.
                                _cmd.CommandText = "select  top(1) * from Invoice where project_id=@project_id and create_date>@create_date and invoice_id<>@invoice_id order by create_date "
                                _cmd.Parameters.AddWithValue("@project_id", _Invoice.project_id.ToString)
                                _cmd.Parameters.AddWithValue("@create_date", gf_GetMeDate(CType(_Invoice.create_date, String)))
                                _cmd.Parameters.AddWithValue("@invoice_id", _Invoice.invoice_id.ToString)
                                _da = New SqlDataAdapter(_cmd)
                                _da.Fill(_iht)
                                If Not _iht Is Nothing AndAlso _iht.Rows.Count > 0 Then
                                    Dim row As DataRow = _iht(0)
                                    Dim _invc As New Invoice
                                    Guid.TryParse(row("invoice_id").ToString(), _invc.invoice_id)
                                    Dim amount As Decimal
                                    ' A value that fails to parse leaves amount at 0, which skips
                                    ' the update below.
                                    Decimal.TryParse(row("payment_received").ToString(), amount)
                                    _invc.payment_received = Convert.ToDouble(amount)
                                    ' Only a nonzero payment_received on the later invoice is
                                    ' reduced. For example, 500 minus an item of 200 gives 300.
                                    ' Only invoice_id and payment_received are named in the column
                                    ' list.
                                    If _invc.payment_received <> 0 Then
                                        _invc.payment_received = _invc.payment_received - _trItem.amount

                                        InvoiceDAL.gf_UpdateInvoice(_invc, _con, _trn, "invoice_id,payment_received")
                                    End If
                                End If
                            End If
                        Next
                    ElseIf Me.flag_refund = 1 Then
                        ' For refunds, invoice_id_on is preferred over invoice_id. The refund
                        ' amount grows by the item amount, so 100 plus an item of 50 gives 150.
                        If _trItem.invoice_id_on.HasValue Then

                            _Invoice = lf_GetInvoice(_trItem.invoice_id_on.Value, _con, _trn)
                        Else
                            If _trItem.invoice_id.HasValue Then

                                _Invoice = lf_GetInvoice(_trItem.invoice_id.Value, _con, _trn)
                            End If
                        End If
                        If Not _Invoice Is Nothing Then
                            _Invoice.refund_amount = _Invoice.refund_amount + _trItem.amount
                            _Invoice.State = BoState.Dirty
                            InvoiceDAL.gf_UpdateInvoice(_Invoice, _con, _trn, "invoice_id,refund_amount")
                        End If
                    Else
                        If Not _trItem.invoice_id.HasValue AndAlso Not _trItem.invoice_id_on.HasValue Then
                            TransactionItemDALC.gf_DeleteTransactionItem(_trItem.transaction_item_id, _con, _trn)
                            Continue For
                        End If
                        If _trItem.invoice_id_on.HasValue Then
                            _Invoice = lf_GetInvoice(_trItem.invoice_id_on.Value, _con, _trn)
                            _Invoice.flag_fully_paid = 0
                            ' Reverses the item on its invoice_id_on invoice: paid and
                            ' payment_received go down and remaining goes up by the item amount.
                            _Invoice.invoice_paid = _Invoice.invoice_paid - _trItem.amount
                            _Invoice.payment_received = _Invoice.payment_received - _trItem.amount
                            _Invoice.invoice_remaining = _Invoice.invoice_remaining + _trItem.amount
                            _Invoice.State = BoState.Dirty
                            InvoiceDAL.gf_UpdateInvoice(_Invoice, _con, _trn, "invoice_id,payment_received,invoice_remaining,invoice_paid,flag_fully_paid")
                        End If
                    End If
                    ' Each item that reaches this point is deleted inside _trn after its invoice
                    ' effects are undone.
                    TransactionItemDALC.gf_DeleteTransactionItem(_trItem.transaction_item_id, _con, _trn)
                Next


                ' The transaction row is deleted after its items.
                TransactionDAL.gf_Delete(Me.trans_id, _con, _trn)
                _cmd = _con.CreateCommand()

                _cmd.Connection = _con
                _cmd.Transaction = _trn
                _cmd.CommandType = CommandType.StoredProcedure
                _cmd.CommandText = "Recal_Inv_Previous_Balance"
                _cmd.Parameters.Add(New SqlParameter("@in_proj", SqlDbType.UniqueIdentifier))
                ' Runs the procedure once per distinct project collected from the payment branch.
                ' If the list is empty, it never runs. One parameter object is reused with a new
                ' value each time.
                For Each g As Guid In projectslist
                    _cmd.Parameters("@in_proj").Value = g
                    _cmd.ExecuteNonQuery()
                Next
                Dim invIds As String
                Dim _invParams As New List(Of SqlParameter)
                For Each inv As Guid In InvoiceIds
                    ' Builds numbered placeholders. VB's & treats the initial Nothing as "". For
                    ' two invoices the list becomes "@inv0,@inv1,@inv2".
                    invIds = invIds & "@inv" & _invParams.Count & ","
                    _invParams.Add(New SqlParameter("@inv" & _invParams.Count, inv.ToString))
                Next
                invIds = invIds & "@inv" & _invParams.Count
                ' One extra trailing parameter is always added, so the IN list has at least one
                ' entry even when no invoice was collected.
                _invParams.Add(New SqlParameter("@inv" & _invParams.Count, Guid.Empty.ToString))
                _cmd.CommandType = CommandType.Text
                ' Recomputes each collected invoice from the items left in transaction_items,
                ' which no longer include those deleted above. For example, an invoice of 1000
                ' with remaining items of 400 ends at paid 400 and remaining 600. With no items,
                ' the left join gives paid 0 and remaining 1000. clc_outstanding becomes 0 only
                ' when flag_fully_paid is 1.
                _cmd.CommandText = "update i set i.invoice_remaining=(ISNULL( i.invoice_amount,0)-ISNULL(ti.pymt,0)) ,i.invoice_paid=isnull(ti.pymt,0),clc_outstanding=case when flag_fully_paid=1 then 0 else 1 end  from invoice i left join (select sum(amount) as pymt,invoice_id from transaction_items group by invoice_id) ti on i.invoice_id=ti.invoice_id  where i.invoice_id in(" & invIds & ")"
                ' Removes the @in_proj parameter left over from the stored procedure calls.
                _cmd.Parameters.Clear()
                _cmd.Parameters.AddRange(_invParams.ToArray())
                _cmd.ExecuteNonQuery()
                If Not _trn Is Nothing Then
                    _trn.Commit()
                    lf_UpdateClientProjectBalance(CType(Me.contact_id, System.Guid))
                    Return 1
                Else
                    Return 0

                End If


            End Using
        Catch sqlEx As SqlException
            Throw sqlEx
        Catch ex As Exception
            Throw ex
        Finally
            Contact.gf_BillingColor(Me.contact_id.ToString)
        End Try

    End Function
    ''' <summary>
    ''' Recomputes project balances for a client on its own connection, outside any transaction. On
    ''' Error Resume Next makes any failing statement be skipped silently. No return value is set,
    ''' so the function yields Nothing.
    ''' </summary>
    Public Function lf_UpdateClientProjectBalance(ByVal clientid As Guid)
        On Error Resume Next
        Using cn As New SqlConnection(New SQLNative().ConnectionString)
            If cn.State <> ConnectionState.Open Then
                cn.Open()
            End If
            Dim _cmd As New SqlCommand
            If Me.flag_retainer = 1 Then
                ' For retainer transactions, each of the client's projects with ol_client_id 1
                ' gets payments-to minus (flag 1 amounts minus flag 2 or 3 amounts). For example,
                ' to 1000, flag-1 300 and flag-3 200 give 1000 - (300 - 200) = 900.
                _cmd.CommandText = "update project set clc_project_retainer_balance=  (select isnull(SUM(case when t.flag_payment_to_retainer =1 then ti.amount else 0 end)-  SUM(case when t.flag_payment_from_retainer = 1 then ti.amount else CASE WHEN t.flag_payment_from_retainer = 2 OR t.flag_payment_from_retainer = 3 THEN ti.amount * -1 else 0 end end),0)  from transaction_items ti inner join transaction_table t  on t.trans_id=ti.trans_id  where ti.flag_retainer=1 and ti.project_id=project.project_id )  where ol_client_id=1 and project.contact_id=@contact_id"
                _cmd.Parameters.AddWithValue("@contact_id", clientid.ToString)
                _cmd.Connection = cn
                _cmd.Transaction = Nothing
                _cmd.ExecuteNonQuery()
            Else
                ' Otherwise the per-project balances returned by Project.gf_GetClientProjects are
                ' written back one UPDATE at a time.
                Me.HelperTable = Project.gf_GetClientProjects(clientid, 1, "")
                _cmd.Connection = cn
                For Each row In Me.HelperTable.Rows
                    _cmd.CommandText = "update project set clc_t_project_balance=@balance where  project_id=@project_id"
                    ' Parameters are cleared on each pass because the same command is reused for
                    ' every row.
                    _cmd.Parameters.Clear()
                    _cmd.Parameters.AddWithValue("@balance", Decimal.Parse(row("clc_t_project_balance")))
                    _cmd.Parameters.AddWithValue("@project_id", Guid.Parse(row("project_id").ToString()).ToString)
                    _cmd.ExecuteNonQuery()
                Next

            End If

        End Using
    End Function
    ''' <summary>
    ''' Reads inside the caller's transaction, so it sees that transaction's earlier updates. When
    ''' no row matches, it returns a new, empty Invoice rather than Nothing.
    ''' </summary>
    Private Function lf_GetInvoice(ByVal invocieid As Guid, ByVal _con As SqlConnection, ByVal _trn As SqlTransaction) As Invoice
        Dim _Invoice_table As New DataTable
        Dim _cmd As SqlClient.SqlCommand
        _cmd = _con.CreateCommand()
        _cmd.Connection = _con
        _cmd.Transaction = _trn
        _cmd.CommandText = "select  top(1) * from Invoice where Invoice_id=@invoice_id "
        _cmd.Parameters.AddWithValue("@invoice_id", invocieid.ToString)
        Dim da As New SqlDataAdapter(_cmd)
        da.Fill(_Invoice_table)
        Dim _Invoice As New Invoice
        For Each row In _Invoice_table.Rows
            _Invoice = New Invoice
            TypeHelper.gf_FillObjectProperties(_Invoice, row)
            Exit For
        Next
        Return _Invoice
    End Function
    ''' <summary>
    ''' Subtracts tAmount from the named column, either on the given invoice (when invoice_id_ON
    ''' equals it) or on the project's earliest invoice created after create_date. The column name
    ''' is concatenated into the SQL text. Returns the number of rows changed, which is 0 when no
    ''' later invoice exists.
    ''' </summary>
    Private Function lf_UpdateInvoices(ByVal project_id As Guid, ByVal create_date As Date, ByVal invoice_id As Guid, ByVal invoice_id_ON As Guid?, ByVal columnName As String, ByVal tAmount As Decimal, _con As SqlClient.SqlConnection, _trn As SqlClient.SqlTransaction) As Integer
        Dim cmd As SqlClient.SqlCommand = _con.CreateCommand
        cmd.Connection = _con
        cmd.Transaction = _trn
        If invoice_id_ON.HasValue AndAlso invoice_id_ON.Value = invoice_id Then
            cmd.CommandText = "update invoice set  " & columnName & "=" & columnName & "-@amount where  project_id=@project_id and invoice_id=@invoice_id  "
        Else
            cmd.CommandText = "update invoice set  " & columnName & "=" & columnName & "-@amount where  invoice_id=( select top 1 invoice_id from invoice where project_id=@project_id and create_date>@create_date and invoice_id<>@invoice_id order by create_date asc ) "
            cmd.Parameters.AddWithValue("@create_date", gf_GetMeDate(create_date))
        End If
        cmd.Parameters.AddWithValue("@amount", tAmount)
        cmd.Parameters.AddWithValue("@project_id", project_id.ToString)
        cmd.Parameters.AddWithValue("@invoice_id", invoice_id.ToString)

        Return cmd.ExecuteNonQuery
    End Function
    ''' <summary>
    ''' Only Decimal is handled: DBNull becomes 0.0 and any other value is converted to Decimal.
    ''' Every other fieldtype returns 0 whatever the field holds.
    ''' </summary>
    Private Function gettablefieldval(field As Object, fieldtype As SqlDbType)
        If fieldtype = SqlDbType.Decimal Then
            If field Is DBNull.Value Then
                Return 0.0
            Else
                Return CType(field, Decimal)
            End If
        End If

        Return 0
    End Function


#End Region


#Region "Constructor"


    ''' <summary>
    ''' Prepares a New transaction for one project with a fresh transaction number. Project name,
    ''' number, contact and retainer balance come from the project row. When no row is found,
    ''' project_id and contact_id stay unset. The contact name is kept only when the lookup returns
    ''' non-empty text.
    ''' </summary>
    Public Sub New(ByVal projectid As System.Guid, ByVal contactid As System.Guid, ByVal olclient As Byte)
        Me.amount = 0
        Me.clc_amount_remaining = 0
        Me.State = BoState.New
        Me.TransactionItems = New List(Of TransactionItem)
        Me.AfecttedInvoices = New List(Of Invoice)
        Me.InvoiceCollection = New List(Of Invoice)
        Me.HelperTable = New DataTable
        Try
            Using cn As New SqlConnection(New SQLNative().ConnectionString)
                If cn.State <> ConnectionState.Open Then
                    cn.Open()
                End If
                Me.trans_no = TransactionDAL.gf_GetNewTransactionNumber(cn, Nothing)
                Dim _pjcolumnsList As New List(Of String)({"COALESCE(clc_project_retainer_balance,0.00) as retainerBalnce", _
                                                           "project_name", "project_number", "contact_id", "clc_t_project_balance"})
                Dim _dtProject As DataTable = Project.gf_GetProjectColumnValue(_pjcolumnsList, projectid, CShort(olclient), contactid, cn)
                If Not _dtProject Is Nothing AndAlso _dtProject.Rows.Count > 0 Then
                    Me.clc_retainer_balance = _dtProject(0)("retainerBalnce")
                    Me.clc_project_name = _dtProject(0)("project_name")
                    Me.project_number = _dtProject(0)("project_number")
                    Me.clc_project_number = Me.project_number
                    Me.contact_id = _dtProject(0)("contact_id")
                    Me.project_id = projectid
                    Me.clc_account_balance = 0.0

                    Dim _name = mdlData.gf_ExecuteQueryScalar("SELECT contact_name FROM contact WHERE contact_id = '" & Me.contact_id.ToString & "'", cn)
                    If (Not _name Is Nothing) And _name <> "" Then
                        Me.clc_contact_name = _name
                    End If

                End If
            End Using
        Catch sqlEx As SqlException
            Throw sqlEx
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Prepares a New transaction for a contact with no project, assigning a fresh number and the
    ''' contact's name.
    ''' </summary>
    Public Sub New(ByVal contactid As System.Guid, ByVal olclient As Byte)
        Me.amount = 0
        Me.clc_amount_remaining = 0
        Me.State = BoState.New
        Me.TransactionItems = New List(Of TransactionItem)
        Me.AfecttedInvoices = New List(Of Invoice)
        Me.InvoiceCollection = New List(Of Invoice)
        Me.contact_id = contactid
        Me.HelperTable = New DataTable
        Try
            Using cn As New SqlConnection(New SQLNative().ConnectionString)
                If cn.State <> ConnectionState.Open Then
                    cn.Open()
                End If
                Me.trans_no = TransactionDAL.gf_GetNewTransactionNumber(cn, Nothing)
                Dim _name = mdlData.gf_ExecuteQueryScalar("SELECT contact_name FROM contact WHERE contact_id = '" & Me.contact_id.ToString & "'", cn)
                If (Not _name Is Nothing) And _name <> "" Then
                    Me.clc_contact_name = _name
                End If
            End Using
        Catch sqlEx As SqlException
            Throw sqlEx
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Prepares an existing transaction (State Old) by id. trans_no is still taken from
    ''' gf_GetNewTransactionNumber. Only the retainer balance, amount and clc_amount_remaining are
    ''' loaded.
    ''' </summary>
    Public Sub New(ByVal transid As Guid, ByVal projectid As Guid, ByVal contactid As Guid, ByVal olclient As Byte)
        Me.State = BoState.Old
        Me.trans_id = transid
        Me.TransactionItems = New List(Of TransactionItem)
        Me.AfecttedInvoices = New List(Of Invoice)
        Me.InvoiceCollection = New List(Of Invoice)
        Me.HelperTable = New DataTable
        Dim _dt As DataTable
        Try
            Using cn As New SqlConnection(New SQLNative().ConnectionString)
                If cn.State <> ConnectionState.Open Then
                    cn.Open()
                End If
                Me.trans_no = TransactionDAL.gf_GetNewTransactionNumber(cn, Nothing)
                Dim _pjcolumnsList As New List(Of String)({"SUM(clc_t_project_balance)"})
                ' The list is emptied right after being built, so only the retainer balance column
                ' is requested.
                _pjcolumnsList.Clear()
                _pjcolumnsList.Add("COALESCE(clc_project_retainer_balance,0.00) as retainerBalnce")
                _dt = Project.gf_GetProjectColumnValue(_pjcolumnsList, projectid, CShort(olclient), contactid, cn)
                If Not _dt Is Nothing AndAlso _dt.Rows.Count > 0 Then
                    Me.clc_retainer_balance = _dt(0)("retainerBalnce")
                End If
                _dt = TransactionDAL.gf_GetTransactionByID(Me.trans_id, cn, Nothing)
                If Not _dt Is Nothing AndAlso _dt.Rows.Count > 0 Then
                    ' NULL amounts read as 0 through gettablefieldval.
                    Me.amount = CDbl(gettablefieldval(_dt(0)("amount"), SqlDbType.Decimal))
                    Me.clc_amount_remaining = CDbl(gettablefieldval(_dt(0)("clc_amount_remaining"), SqlDbType.Decimal))
                End If
            End Using
        Catch sqlEx As SqlException
            Throw sqlEx
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Only creates the collections; no database access. gf_GetTransaction uses it before filling
    ''' properties from a row.
    ''' </summary>
    Public Sub New()
        Me.TransactionItems = New List(Of TransactionItem)
        Me.AfecttedInvoices = New List(Of Invoice)
        Me.InvoiceCollection = New List(Of Invoice)
        Me.HelperTable = New DataTable
    End Sub


#End Region


#Region "Shared Functions"


    Public Shared Function gf_GetProjectTransactions(ByVal projectId As Guid, ByVal olclientID As Integer, Optional ByVal invoiceFromDate As Date? = Nothing, Optional ByVal invoiceToDate As Date? = Nothing) As DataTable
        Try
            Using cn As New SqlConnection(New SQLNative().ConnectionString)
                If cn.State <> ConnectionState.Open Then
                    cn.Open()
                End If
                ' An omitted bound becomes 30 years before now or 10 years after now.
                Return TransactionDAL.gf_GetProjectTransactions(projectId, olclientID, If(invoiceFromDate Is Nothing, Date.Now.AddYears(-30), CDate(invoiceFromDate)), If(invoiceToDate Is Nothing, Date.Now.AddYears(10), CDate(invoiceToDate)), cn, Nothing)
            End Using
        Catch sqlEx As SqlException
            Throw sqlEx
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Matches the five names case-insensitively. Any other text falls out of the Select and
    ''' returns the enum's default value. A Nothing argument throws at ToUpper.
    ''' </summary>
    Public Shared Function gf_GetTransactionType(ByVal _transtype As String) As TransactionType
        Select Case _transtype.ToUpper
            Case "Payment".ToUpper
                Return TransactionType.Payment
            Case "Credit".ToUpper
                Return TransactionType.Credit
            Case "Refund".ToUpper
                Return TransactionType.Refund
            Case "Retainer".ToUpper
                Return TransactionType.Retainer
            Case "Overpayment".ToUpper
                Return TransactionType.Overpayment
        End Select
    End Function
    ''' <summary>
    ''' Returns Nothing when no row exists. Otherwise it returns an Old transaction with its
    ''' retainer balance recomputed, its items and the invoices those items name.
    ''' </summary>
    Public Shared Function gf_GetTransaction(ByVal transaction_id As Guid) As Transaction
        Try
            Using cn As New SqlConnection(New SQLNative().ConnectionString)
                If cn.State <> ConnectionState.Open Then
                    cn.Open()
                End If
                Dim _dt As DataTable = TransactionDAL.gf_GetTransactionByID(transaction_id, cn, Nothing)
                Dim _description As Transaction = Nothing
                If Not _dt Is Nothing AndAlso _dt.Rows.Count > 0 Then
                    _description = New Transaction
                    TypeHelper.gf_FillObjectProperties(_description, _dt(0))
                    If _description.project_id.HasValue Then
                        Dim _ccmd As SqlCommand = cn.CreateCommand
                        ' Same retainer formula as lf_UpdateClientProjectBalance, limited to this
                        ' transaction's project.
                        _ccmd.CommandText = "select isnull(SUM(case when t.flag_payment_to_retainer =1 then ti.amount else 0 end)-  SUM(case when t.flag_payment_from_retainer = 1 then ti.amount else CASE WHEN t.flag_payment_from_retainer = 2 OR t.flag_payment_from_retainer = 3 THEN ti.amount * -1 else 0 end end),0) from transaction_items ti inner join transaction_table t  on t.trans_id=ti.trans_id  where ti.flag_retainer=1 and ti.project_id=t.project_id and t.project_id=@project_id"
                        _ccmd.Parameters.AddWithValue("@project_id", _description.project_id.Value.ToString)
                        Dim cratinerbalnce As Object = _ccmd.ExecuteScalar
                        ' The recomputed balance is stored only when the row already gave
                        ' clc_retainer_balance a value; otherwise it stays Nothing.
                        If Not _description.clc_retainer_balance Is Nothing Then
                            Decimal.TryParse(cratinerbalnce, _description.clc_retainer_balance)
                        End If

                    End If
                    _description.State = BoState.Old

                    _dt = TransactionItemDALC.gf_GetTransactionItemsByTransID(transaction_id, cn, Nothing)
                    Dim _ti As TransactionItem
                    Dim invIds As String = ""
                    For Each _row In _dt.Rows
                        _ti = New TransactionItem
                        TypeHelper.gf_FillObjectProperties(_ti, _row)
                        If _ti.invoice_id.HasValue Then
                            invIds = invIds & "'" & _ti.invoice_id.Value.ToString & "' "
                        End If
                        _ti.State = BoState.Old
                        _description.TransactionItems.Add(_ti)
                    Next
                    invIds = invIds.Trim.Replace(" ", ",")
                    If Not String.IsNullOrEmpty(invIds) Then
                        _dt = InvoiceDAL.gf_GetInvoicesDetailbyIDs(invIds, cn, Nothing)
                        Dim _invoice As Invoice
                        For Each _row In _dt.Rows
                            _invoice = New Invoice

                            TypeHelper.gf_FillObjectProperties(_invoice, _row)
                            ' Marked Old so gf_save writes them back only after a caller sets them
                            ' Dirty.
                            _invoice.State = BoState.Old
                            _description.AfecttedInvoices.Add(_invoice)
                        Next
                    End If
                End If
                Return _description
            End Using
        Catch sqlEx As SqlException
            Throw sqlEx
        Catch ex As Exception
            Throw ex
        End Try
    End Function


#End Region


End Class
