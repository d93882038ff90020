' Shows a transaction's per-project balances and its items in two grids, and lets the user apply
' the transaction's amount to a project or remove an item. The Transaction object is kept in
' session under "transObj" along with the project and client ids. Page_Load reads them back on
' every request, and applyToProject writes the transaction back after changing it. Both grid
' selections change the transaction's items and its HelperTable balances, then call ff_FillGrd.
' ff_FillGrd rebinds the grids and recomputes the footer totals that Page_PreRender prints as
' currency.
Imports System
Imports System.Web
Imports System.Web.UI
Imports System.linq
Imports System.Reflection
Imports System.Web.UI.WebControls
Imports Jayrock.Json.Conversion
Partial Public Class TransactionDetailPojectList
    Inherits System.Web.UI.Page
    Private _projectId As Guid?
    Private _clientid As Guid?
    Private _transaction As Transaction
    Public _projectbalance As Decimal
    Protected _retainderbalance, _duetotal, _transaitemtotla As Decimal
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A stored ID that differs from the current session ID counts as an expired session: the
        ' expiry message is written and the response ends, so nothing below runs.
        If Session("ID") <> Session.SessionID Then
            ' timeout. 
            MaintainScrollPositionOnPostBack = False
            Call gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        'Flavor, Mode.
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        Try
            ' These values are read from session again on every request. If a key is missing or
            ' holds an invalid Guid, the exception is swallowed and the fields after it stay
            ' unset.
            _projectId = New Guid(Session("Pid").ToString())
            _clientid = New Guid(Session("clientid").ToString())
            _transaction = DirectCast(Session("transObj"), Transaction)
        Catch ex As Exception
        End Try
        ' The grids bind only on first load; postback handlers rebind through ff_FillGrd after
        ' they change the transaction.
        If Not Page.IsPostBack Then
            ff_FillGrd()
        End If
        Call AOCulture.gf_AddDateFormatAndCurrencyInfo(Me)
    End Sub
    Public Sub ff_FillGrd()
        Try
            'invoice grid
            If _transaction.HelperTable IsNot Nothing AndAlso _transaction.HelperTable.Rows.Count > 0 Then
                projectsGrd.DataSource = _transaction.HelperTable
                projectsGrd.DataBind()

            End If
            'transaction item grid.
            transItemDetailGrd.DataSource = (From t In _transaction.TransactionItems Where t.State <> BoState.Deleted).ToList()
            transItemDetailGrd.DataBind()


            setProjectFooter()

        Catch ex As Exception
            ' Errors are written to the page trace as warnings instead of failing the page.
            Trace.TraceMode = TraceMode.SortByTime
            Trace.Warn(ex.Message)
        End Try

    End Sub

    Private Sub projectsGrd_SelectedIndexChanged(sender As Object, e As EventArgs) Handles projectsGrd.SelectedIndexChanged
        ' The selected project's key becomes _projectId, which updateProjectTable uses to find the
        ' balance row.
        _projectId = New Guid(projectsGrd.SelectedDataKey.Value.ToString())
        Dim projectname As String = DirectCast(projectsGrd.SelectedRow.FindControl("projectnamelbl"), Label).Text
        Dim projectnumber As String = DirectCast(projectsGrd.SelectedRow.FindControl("projectnumberlbl"), Label).Text
        applyToProject(projectname, projectnumber)
    End Sub

    Private Function updateProjectTable(_transactionAmount As Decimal) As Boolean
        Dim _helperTable = _transaction.HelperTable
        ' DefaultIfEmpty().First() yields Nothing when no helper row has this project_id, and then
        ' no balance changes.
        Dim _row = (From pr In _helperTable.AsEnumerable Where pr.Field(Of Guid)("project_id") = _projectId.Value Select pr).DefaultIfEmpty().First()
        If _row IsNot Nothing Then
            Dim _strColumnName = "clc_t_project_balance"
            Dim _value As Object
            ' A payment to the retainer raises the retainer balance and returns without touching
            ' the project balance, e.g. a retainer of 1000 plus 200 gives 1200.
            If _transaction.flag_retainer = 1 AndAlso _transaction.flag_payment_to_retainer = 1 Then
                _strColumnName = "clc_project_retainer_balance"
                _value = _row.Item(_strColumnName)
                ' A DBNull cell is replaced by the amount itself; any other value is increased by
                ' it.
                If Not (_value Is DBNull.Value AndAlso _value IsNot Nothing) Then
                    _row.Item(_strColumnName) = _value + _transactionAmount
                Else
                    _row.Item(_strColumnName) = _transactionAmount
                End If
                Return True
            ElseIf _transaction.flag_retainer = 1 AndAlso _transaction.flag_payment_from_retainer = 1 Then
                _strColumnName = "clc_project_retainer_balance"
                _value = _row.Item(_strColumnName)
                If Not (_value Is DBNull.Value AndAlso _value IsNot Nothing) Then
                    _row.Item(_strColumnName) = _value - _transactionAmount
                Else
                    _row.Item(_strColumnName) = -_transactionAmount
                End If
                _strColumnName = "clc_t_project_balance"
            End If


            ' Every other case subtracts the amount from the project balance; a DBNull balance
            ' becomes the negated amount, e.g. -200.
            _value = _row.Item(_strColumnName)
            If Not (_value Is DBNull.Value AndAlso _value IsNot Nothing) Then
                _row.Item(_strColumnName) = _value - _transactionAmount
            Else
                _row.Item(_strColumnName) = -_transactionAmount
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Copies each non-null column into the Invoice property with the same name, skipping columns
    ''' that have no matching property. Any exception, such as a type mismatch in SetValue, returns
    ''' Nothing.
    ''' </summary>
    Public Function convertToInvoice(ByVal _row As DataRow) As Invoice
        Try
            Dim _invoice As New Invoice
            Dim _type As Type = _invoice.GetType
            Dim _properties() As PropertyInfo = _type.GetProperties
            For Each _column As DataColumn In _row.Table.Columns
                If (_row.Item(_column) Is DBNull.Value) Then
                    Continue For
                End If
                Dim _proinfo As PropertyInfo = _type.GetProperty(_column.ColumnName)
                If (_proinfo IsNot Nothing) Then
                    _proinfo.SetValue(_invoice, _row.Item(_column), Nothing)
                End If
            Next
            Return _invoice
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Protected Sub transItemDetailGrd_RowDataBound(sender As Object, e As GridViewRowEventArgs) Handles transItemDetailGrd.RowDataBound
        ' For rows without the label, such as the header, FindControl returns Nothing; the
        ' resulting error is ignored so binding continues.
        On Error Resume Next
        Dim _transTypeLbl As Label = DirectCast(e.Row.FindControl("transtypeLbl1"), Label)
        _transTypeLbl.Text = TransactionDetail.gf_GetTransactionTypeDisplay(_transTypeLbl.Text)
    End Sub

    Protected Sub transItemDetailGrd_SelectedIndexChanged(sender As Object, e As EventArgs) Handles transItemDetailGrd.SelectedIndexChanged
        Try
            ' Selecting an item row removes it: deleteTransactionItem updates the items, invoices
            ' and helper table. The session project's amounts are then recomputed into the hidden
            ' fields before the grids rebind.
            Dim selectedrowID As New Guid(transItemDetailGrd.SelectedDataKey.Value.ToString())
            Dim _transdatatable As DataTable = _transaction.HelperTable
            TransactionDetail.deleteTransactionItem(_transaction, selectedrowID, _transaction.TransactionItems, _transaction.InvoiceCollection, _transdatatable)
            Dim _sessionProjectId = New Guid(Session("pid").ToString())
            TransactionDetail.gf_setProjectAmount(_sessionProjectId, _transdatatable, _hiddenprojectbalance, _hiddenretainerbalance)
            ff_FillGrd()

        Catch ex As Exception
            Trace.TraceMode = TraceMode.SortByTime
            Trace.Warn(ex.Message)
        End Try
    End Sub

    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' These totals are set only when ff_FillGrd runs in this request; on other postbacks they
        ' keep their default of zero.
        lblretainerbalance.Text = _retainderbalance.ToString("c")
        lbltransactiontotal.Text = _transaitemtotla.ToString("c")
        lblprojectbalance.Text = _projectbalance.ToString("c")
    End Sub

    ''' <summary>Footer totals: the client's project and retainer balances and the items' total.</summary>
    Private Sub setProjectFooter()
        ' The project and retainer balances sum over all helper rows, skipping DBNull cells. The
        ' item total skips deleted items and counts a null amount as zero.
        _projectbalance = 0 : _retainderbalance = 0 : _transaitemtotla = 0
        For Each row As DataRow In _transaction.HelperTable.Rows
            If Not IsDBNull(row("clc_t_project_balance")) Then _projectbalance += CDec(row("clc_t_project_balance"))
            If Not IsDBNull(row("clc_project_retainer_balance")) Then _retainderbalance += CDec(row("clc_project_retainer_balance"))
        Next
        For Each item As TransactionItem In _transaction.TransactionItems
            If item IsNot Nothing AndAlso item.State <> BoState.Deleted Then _transaitemtotla += If(item.amount, 0)
        Next
    End Sub

    ''' <summary>
    ''' Allocates the amount to apply (the posted transaction fields) to the project picked in the
    ''' grid, as an item with no invoice, and the project balance follows.
    ''' </summary>
    Private Sub applyToProject(ByVal pProjectName As String, ByVal pProjectNumber As String)
        TransactionDetail.setMainTransactionData(_transaction, transFieldspnl)
        ' Math.Abs makes the item amount positive whatever sign was entered; a zero amount returns
        ' before any item is added.
        Dim amt As Decimal = Math.Abs(_transaction.amounttoapply)
        If amt = 0 Then Return
        If _transaction.TransactionItems Is Nothing Then _transaction.TransactionItems = New List(Of TransactionItem)

        ' The item also gets the project's name and number so the item grid can show them.
        Dim item As TransactionItem = TransactionDetail.gf_NewTransactionItem(_transaction, amt, _transaction.clc_transaction_type)
        item.project_id = _projectId
        item._tProjectName = pProjectName
        item._tProjectnumber = pProjectNumber
        item.flag_refund = _transaction.flag_refund
        item.account_code = _transaction.account_code
        item.account_text = _transaction.account_name
        _transaction.TransactionItems.Add(item)

        ' The balance update uses the same positive amount as the item. The panel is then
        ' refreshed from the transaction, and the transaction is stored back in session before the
        ' rebind.
        updateProjectTable(amt)
        TransactionDetailInvoiceList.setTransactionControlData(_transaction, transFieldspnl)
        Session("transObj") = _transaction
        ff_FillGrd()
    End Sub
End Class
