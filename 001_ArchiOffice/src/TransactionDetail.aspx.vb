' Loads, edits and saves one billing transaction (payment, retainer, credit or refund) for a
' client and its projects. On first load it either fetches a saved transaction or builds a new
' one, works out client and per-project balances into a helper table, keeps the object in
' Session("transObj") and fills the form. Postbacks take that session object back instead of
' rebuilding it, and the button handlers change it and write it back. The Shared helpers take the
' transaction and tables as arguments, so they run without a page instance. Page_Load strips the
' date and money formatting from transDate and amountTxt before the click handlers parse them, and
' PreRender puts the display formatting back on the date and balance boxes.
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class TransactionDetail
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Shared, but each of these is kept in the user's session, so it holds one value per user;
    ''' TransactionDetailInvoiceList reads them in its own later requests. The first load of the
    ''' page clears both before any query string is read.
    ''' </summary>
    Public Shared Property _projectId As Guid?
        Get
            ' A key that was never set reads back as Nothing, so HasValue is False until a value
            ' is stored.
            Return CType(System.Web.HttpContext.Current.Session("TransactionDetail._projectId"), Guid?)
        End Get
        Set(value As Guid?)
            System.Web.HttpContext.Current.Session("TransactionDetail._projectId") = value
        End Set
    End Property
    Public Shared Property _clientid As Guid?
        Get
            Return CType(System.Web.HttpContext.Current.Session("TransactionDetail._clientid"), Guid?)
        End Get
        Set(value As Guid?)
            System.Web.HttpContext.Current.Session("TransactionDetail._clientid") = value
        End Set
    End Property
    ''' <summary>
    ''' Lives for one request only. On postback it is restored from Session("transObj"), and
    ''' lf_fillDDL reassigns it from there as well.
    ''' </summary>
    Dim _transaction As Transaction
    ''' <summary>
    ''' Stays at the enum's default unless the Refund query string is present. CreateNewTransaction
    ''' tests only for Refund, so any other value takes the project-based path.
    ''' </summary>
    Dim _transactiontype As TransactionType


    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' When the stored ID does not match the current session, the expiry message is written and
        ' Response.End stops the request by throwing ThreadAbortException, so nothing below it
        ' runs.
        If Session("ID") <> Me.Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        Try
            If Me.Page.IsPostBack = False Then
                _projectId = Nothing
                _clientid = Nothing

                ' RQF is kept in a hidden field so that it outlives the first request;
                ' lnklist_Click reads it to choose which opener window to navigate.
                If Me.Page.Request.QueryString("RQF") IsNot Nothing Then

                    hdnRequestFrom.Value = Me.Page.Request.QueryString("RQF")
                End If
            End If
            ' check if we are loading the page with a new tran
            Dim _idqstring As String = Me.Page.Request.QueryString("TransID")
            ' fetch project information from querystring or session
            If (_idqstring IsNot Nothing AndAlso (_idqstring.ToUpper = "NEW".ToUpper)) Then
                ' check if we have a projectid in the qstring, 
                ' if not then get it from the session
                If Request.QueryString("ProjectID") IsNot Nothing Then
                    ' A ProjectID in the query string takes priority over Session("Pid"). A
                    ' malformed Guid throws FormatException, which the outer Catch reports.
                    _projectId = New Guid(Request.QueryString("ProjectID"))
                ElseIf Session("Pid") IsNot Nothing Then
                    _projectId = New Guid(Session("Pid").ToString)
                End If
                ' Session("Pid") holds a string when a project is known and Guid.Empty otherwise.
                ' A later NEW load without ProjectID reads it through ToString and so gets
                ' _projectId = Guid.Empty, which does have a value.
                If _projectId.HasValue Then
                    Session("Pid") = _projectId.ToString()
                Else
                    Session("Pid") = Guid.Empty
                End If
                ' check if we have a contact_id in the qstring, 
                Dim _contactid As String
                ' An explicit ContactID wins; otherwise the project's own contact_id is looked up
                ' with a scalar query on the global connection.
                If Me.Page.Request.QueryString("ContactID") IsNot Nothing Then
                    _contactid = Me.Page.Request.QueryString("ContactID")
                Else
                    ' other wise get client_id from project table
                    _contactid = mdlData.gf_ExecuteQueryScalar("SELECT contact_id FROM project WHERE project_id = '" & _projectId.ToString() & "'", System.Web.HttpContext.Current.Session("cnGlobal"))
                End If
                ' A missing or empty contact id leaves _clientid as it was and stores Guid.Empty's
                ' text in Session("clientid").
                If _contactid IsNot Nothing And _contactid <> "" Then
                    _clientid = New Guid(_contactid)
                    Session("clientid") = _clientid.ToString()
                Else
                    Session("clientid") = Guid.Empty.ToString()
                End If
            End If


            If Me.Page.IsPostBack = False Then
                ' The Projects security string is fetched once per session and reused on every
                ' later load.
                If Session("ProjectSec") Is Nothing Then
                    Session("ProjectSec") = LorleNia.Security.gf_getSecurity(LorleNia.Security.SecModules.Projects)
                End If
                If Session("ProjectSec")(74) = "0" Then
                    hdnDelTran.Value = "0"
                End If

                ' TransID is required whenever any query string is present. Without it, ToUpper
                ' throws and the outer Catch reports the error.
                If Me.Page.Request.QueryString.Count > 0 Then
                    ' if so then check whether existing or new transaction
                    Dim idqstring As String = Me.Page.Request.QueryString("TransID")

                    If Not idqstring.ToUpper = "New".ToUpper Then
                        ' existing transaction
                        _transaction = Transaction.gf_GetTransaction(New Guid(idqstring))
                        ' For a saved transaction, its own contact and project replace whatever
                        ' the query string or session gave, so the balance and project-list
                        ' lookups below use the stored ones.
                        _clientid = _transaction.contact_id
                        _projectId = _transaction.project_id
                        ' setting transaction balance
                        lf_SetTransactionBalance()
                        ' With isnew False this builds HelperTable and is the call that first puts
                        ' a saved transaction into Session("transObj") for later postbacks.
                        lf_SetTransactionMiscellaneousData(_transaction, False)

                        If _projectId.HasValue Then ' check if variable actually have any values in it ?
                            ' The invoice list is only loaded when the transaction has a project.
                            ' The field list names the invoice columns the transaction exposes.
                            _transaction.InvoiceCollection = Invoice.gf_GetInvoicesByProjectID(_projectId, 1)
                            _transaction.helperInvocieFields = "invoice_id,invoice_number, invoice_date, invoice_amount, invoice_method, invoice_paid, invoice_remaining, flag_fully_paid"
                        End If

                        lf_ControlValue()

                    Else
                        ' new transaction
                        ' check if we can have qstring
                        If Me.Page.Request.QueryString("Refund") IsNot Nothing Then

                            ' The presence of Refund selects the refund type, and its value is
                            ' parsed as the refund amount inside CreateNewTransaction.
                            refundRdo.Checked = True
                            selectedtranstype.Value = "refundRdo"
                            _transactiontype = TransactionType.Refund

                        Else
                            paymentRdo.Checked = True
                            selectedtranstype.Value = "paymentRdo"
                        End If

                        ' Any failure here propagates to the outer Catch, which shows the
                        ' load-error alert.
                        CreateNewTransaction()

                    End If

                End If
                ' fill dropdown lists
                lf_fillDDL()
                ' Exposes the project id to client script through a hidden field.
                If _projectId.HasValue Then
                    hdntranProjectID.Value = _projectId.Value.ToString
                End If

            Else
                ' On postback the transaction comes only from the session. If the session lost it,
                ' _transaction is Nothing, and the click handlers check for that case.
                _transaction = Session("transObj")
            End If


            ' NEW or OLD tells client script whether the transaction has been saved yet.
            If _transaction IsNot Nothing Then
                If _transaction.State = BoState.New Then
                    hndTransactionTypeStatus.Value = "NEW"
                Else
                    hndTransactionTypeStatus.Value = "OLD"
                End If
                If _transaction.contact_id IsNot Nothing Then
                    hdnclientid.Value = _transaction.contact_id.Value.ToString
                End If
            End If

            ' A postback whose postEventSourceID form value is "Delete" deletes the session
            ' transaction. A result of -1 shows the retainer dialog; any other result closes the
            ' window.
            If Me.Page.IsPostBack = True AndAlso Not IsNothing(Request.Form(postEventSourceID)) AndAlso Request.Form(postEventSourceID).Trim() = "Delete" Then
                If _transaction.gf_Delete() = -1 Then
                    ClientScript.RegisterStartupScript(Me.Page.GetType(), "showRetainer", "<script>lf_showDialog($('#amountTxt'),'The project has some payment from retainer. You cannot delete this retainer');</script>")
                Else
                    ClientScript.RegisterStartupScript(Me.Page.GetType(), "close", "<script>closeMe();</script>")
                End If
            End If

            ' Removing the formatting here runs before any click handler, so those handlers parse
            ' plain date and money text.
            If Me.Page.IsPostBack Then
                AOCulture.gf_RemoveFormat(AOCulture.Format.Date_sh, transDate)
                AOCulture.gf_RemoveFormat(AOCulture.Format.Money, amountTxt)
            End If

        Catch ex As Exception
            ' The user is told; the page still renders what was filled before the failure.
            ClientScript.RegisterStartupScript(Me.Page.GetType(), "loadError", "<script>alert('The transaction could not be " & If(Me.Page.IsPostBack, "processed", "loaded") & ".');</script>")
        Finally
            ' Runs even after a caught error, so the page always carries the date and currency
            ' information that client script needs.
            AOCulture.gf_AddDateFormatAndCurrencyInfo(Me)


        End Try

    End Sub

    ''' <summary>
    ''' Copies a loaded transaction into the form controls. It defaults a missing remaining amount
    ''' to 0 so the later .Value read on it does not throw.
    ''' </summary>
    Private Sub lf_ControlValue()

        If _transaction.clc_amount_remaining Is Nothing Then
            _transaction.clc_amount_remaining = 0
        End If
        notesTxt.Text = _transaction.notes

        ' The amount.Value assignment further down replaces this text, so amount must have a
        ' value.
        amountTxt.Text = _transaction.amount
        amountremaingTxt.Text = _transaction.clc_amount_remaining


        ' The trans_no assignment further down replaces this text.
        transnoTxt.Text = _transaction.trans_id.ToString
        transDate.Text = _transaction.transaction_date

        amountbalanceTxt.Text = If(_transaction.clc_account_balance Is Nothing, 0, _transaction.clc_account_balance)
        retainerbalanceTxt.Text = If(_transaction.clc_retainer_balance Is Nothing, 0, _transaction.clc_retainer_balance)

        amountTxt.Text = _transaction.amount.Value.ToString
        amounttoapplyTxt.Text = _transaction.clc_amount_remaining.Value.ToString


        billingclinetTXt.Text = _transaction.clc_contact_name
        chkexported.Checked = If(_transaction.flag_exported_to_accounting = 1, True, False)
        transnoTxt.Text = _transaction.trans_no.ToString


        refernceTxt.Text = If(_transaction.reference_no Is Nothing, "", _transaction.reference_no.ToString)


        ' The match is case-insensitive. A type of Nothing becomes "" and matches no case, which
        ' leaves the radio buttons as the markup set them.
        Select Case If(_transaction.clc_transaction_type, "").ToUpper
            Case "Payment".ToUpper
                paymentRdo.Checked = True
                _transaction.flag_payment = 1
            Case "Retainer".ToUpper
                retainerRdo.Checked = True
                ' The hidden field becomes "1" only when flag_payment_to_retainer is exactly 1;
                ' Nothing or any other value gives "0".
                _paymentToRetainer.Value = If(_transaction.flag_payment_to_retainer IsNot Nothing _
                                            AndAlso _transaction.flag_payment_to_retainer = 1, "1", "0")
            Case "Credit".ToUpper
                creditRdo.Checked = True
            Case "Refund".ToUpper
                refundRdo.Checked = True
        End Select

    End Sub
    ''' <summary>
    ''' Binds the project and account-code lists. The transaction is re-read from the session, so on
    ''' first load this binds to the object that was just stored, and with no transaction nothing is
    ''' bound.
    ''' </summary>
    Private Sub lf_fillDDL()

        _transaction = CType(Session("transObj"), Transaction)

        If _transaction IsNot Nothing Then


            ' Both project lists use the same table and project_id values, so a selection in one
            ' can be matched in the other by value.
            ddlproject.DataTextField = "project_number"
            ddlproject.DataValueField = "project_id"
            ddlproject.DataSource = _transaction.HelperTable

            ddlproject.DataBind()


            ddlprojectname.DataTextField = "project_name"
            ddlprojectname.DataValueField = "project_id"
            ddlprojectname.DataSource = _transaction.HelperTable

            ddlprojectname.DataBind()

            Dim tb As DataTable
            Dim _sql As String

            ' The account-code table is cached per session and uses the same query as
            ' lf_SetTransactionMiscellaneousData, so whichever method runs first fills the cache.
            If Session("AccountcodeTbl") Is Nothing Then
                _sql = "SELECT name, code, account_code_id FROM account_code WHERE ol_client_id = 1 order by name "

                tb = Invoice.gf_GetTable(_sql)
                Session("AccountcodeTbl") = tb
            Else
                tb = CType(Session("AccountcodeTbl"), DataTable)
            End If

            creditaccountlst.DataSource = tb
            creditaccountlst.DataTextField = "name"
            creditaccountlst.DataValueField = "code"
            creditaccountlst.DataBind()

        End If

    End Sub
    ''' <summary>
    ''' Builds an unsaved transaction, stores it in Session("transObj") and fills the form from it.
    ''' Any exception is passed on to the caller.
    ''' </summary>
    Public Sub CreateNewTransaction()
        Try
            ' An earlier transaction must not stay in session if building this one fails.
            Session("transObj") = Nothing
            ' Refund branch: the amount comes from the query string and is made negative. For
            ' example, Refund=150 gives an amount of -150, and an unparsable value gives 0.
            If _transactiontype = TransactionType.Refund Then
                Dim _trantype As String
                ' create a transaction object of refund type and populate its attributes
                _transaction = New Transaction(_clientid, 1)
                _trantype = Request.QueryString("Refund")

                Decimal.TryParse(_trantype, _transaction.amount)
                _transaction.amount = _transaction.amount * -1
                ' A refund cannot be switched to another type, so the other type choices are
                ' disabled.
                paymentRdo.Enabled = False
                creditRdo.Enabled = False
                retainerRdo.Enabled = False
                Session("transObj") = _transaction
                notesTxt.Text = "Refund"
                hdnTransactionAmount.Value = _transaction.amount
            Else
                ' Non-refund branch: the transaction is tied to the project and starts as a
                ' payment, and the refund choice is disabled.
                _transaction = New Transaction(_projectId, _clientid, 1)
                Session("transObj") = _transaction
                paymentRdo.Checked = True
                ' get the invoices related to selected project
                _transaction.InvoiceCollection = Invoice.gf_GetInvoicesByProjectID(_projectId, 1)
                ' Unlike the saved-transaction path, this field list also includes project_id.
                _transaction.helperInvocieFields = "invoice_id,invoice_number, invoice_date, invoice_amount, invoice_method, invoice_paid, invoice_remaining, flag_fully_paid, project_id"
                refundRdo.Enabled = False
            End If
            ' set the transaction balances from the project and the client
            lf_SetTransactionBalance()
            ' With isnew True this builds HelperTable from the client's projects, so _clientid
            ' must have a value at this point.
            lf_SetTransactionMiscellaneousData(_transaction, True)

            _transaction.create_date = Date.Now
            _transaction.Modify_date = Date.Now
            ' ClientDate is read late-bound, and .Date drops its time part.
            If Session("ClientDate") IsNot Nothing Then
                _transaction.transaction_date = Session("ClientDate").Date
            Else
                _transaction.transaction_date = Date.Now
            End If
            ' The id is assigned here, before any items exist, so gf_NewTransactionItem can copy
            ' it onto each new item.
            _transaction.trans_id = Guid.NewGuid
            _transaction.project_id = _projectId
            _transaction.contact_id = _clientid
            ' Clears invoice lists that an earlier transaction may have left in the session.
            Session("_invoicescollection") = Nothing
            Session("_tranInvoices") = Nothing
            Session("_invCollection") = Nothing
            ' "d" writes the short date pattern of the current culture.
            transDate.Text = _transaction.transaction_date.Value.ToString("d")
            amountbalanceTxt.Text = _transaction.clc_account_balance
            hdnRefundAmount.Value = _transaction.clc_account_balance
            ' Defaults the retainer balance to 0 so the text box and hidden field show a number.
            If _transaction.clc_retainer_balance Is Nothing Then
                _transaction.clc_retainer_balance = 0
            End If
            retainerbalanceTxt.Text = _transaction.clc_retainer_balance
            amountTxt.Text = _transaction.amount.Value.ToString
            amounttoapplyTxt.Text = _transaction.clc_amount_remaining.Value.ToString
            _retainerBalance.Value = If(_transaction.clc_retainer_balance Is Nothing, 0, _transaction.clc_retainer_balance.Value)
            amountremaingTxt.Text = 0
            billingclinetTXt.Text = _transaction.clc_contact_name
            transnoTxt.Text = _transaction.trans_no.ToString
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds HelperTable from the client's projects and stores each project's balance as total
    ''' invoiced minus total paid. For example, 5,000 invoiced and 3,200 paid gives 1,800. Rows
    ''' whose Project_id is not a parseable Guid keep their balance as loaded.
    ''' </summary>
    Private Sub lf_SetTransactionMiscellaneousData(ByVal _trnsobj As Transaction, ByVal isnew As Boolean)
        Try

            ' Requires _clientid to have a value. Otherwise .Value throws, the Catch passes the
            ' error on, and Session("transObj") is not stored.
            _trnsobj.HelperTable = Project.gf_GetClientProjects(_clientid.Value, 1, "")
            ' update the table with balance amounts
            Dim _projGuid As Guid
            For Each itm In _trnsobj.HelperTable.Rows
                If Guid.TryParse(itm("Project_id").ToString, _projGuid) Then

                    Dim totinvoice As Decimal = Project.gf_ProjectTotalInvoiced(New Guid(itm("Project_id").ToString()), Session("gs_ol_client"), True)
                    Dim totpaid As Decimal = Project.gf_ProjectTotalPaid(New Guid(itm("Project_id").ToString()), Session("gs_ol_client"))
                    itm("clc_t_project_balance") = totinvoice - totpaid
                End If
            Next

            ' New transactions were already stored by CreateNewTransaction, and the same object is
            ' stored again here.
            Session("transObj") = _trnsobj
            ' populate the list with account codes
            Dim tb As DataTable
            Dim _sql As String


            ' The account-code list is bound here as well as in lf_fillDDL, and both use the same
            ' session cache.
            If Session("AccountcodeTbl") Is Nothing Then
                _sql = "SELECT name, code, account_code_id FROM account_code WHERE ol_client_id = 1 order by name"

                tb = Invoice.gf_GetTable(_sql)
                Session("AccountcodeTbl") = tb
            Else
                tb = CType(Session("AccountcodeTbl"), DataTable)
            End If

            creditaccountlst.DataSource = tb
            creditaccountlst.DataTextField = "name"
            creditaccountlst.DataValueField = "code"
            creditaccountlst.DataBind()
        Catch ex As Exception
            Throw
        End Try

    End Sub

    Public Sub fillTransactionDetail()
        Try

            Dim _obj = Session("transObj")

            If _obj IsNot Nothing Then
            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Applies an amount to the matching project row of a balance table and to the transaction's
    ''' account balance. It returns False, changing nothing, when no row has a filter column equal
    ''' to _filterValue.
    ''' </summary>
    Public Shared Function updateTransactionProjectTbl(ByRef _transaction As Transaction, ByRef _table As DataTable, ByVal _filercolumnName As String, _
                                                       ByVal _filterValue As Guid, ByVal _amount As Decimal, ByVal _transType As TransactionType) As Boolean
        Dim _obj As Object
        ' Rows are matched on the text of the Guid column. Field(Of Guid) throws
        ' InvalidCastException when that column holds DBNull.
        Dim qr = From pr As DataRow In _table.AsEnumerable
                 Where pr.Field(Of Guid)(_filercolumnName).ToString = _filterValue.ToString
                 Select pr

        Dim filteredTbl As DataRow = qr.FirstOrDefault

        If filteredTbl Is Nothing Then
            Return False
        End If

        Dim colName As String = String.Empty

        Select Case _transType
            Case TransactionType.Payment
                colName = "clc_t_project_balance"

            ' A credit moves the amount the opposite way. For example, passing 200 lowers the
            ' project balance by 200.
            Case TransactionType.Credit ' in case of credit we are allocating from a project hence money is being paid from that project so we need to subtract
                colName = "clc_t_project_balance"
                _amount = _amount * -1

            Case TransactionType.Retainer

                '******************************** Payment To Retainer +++++++++++++++++++++++++++++++++++++++
                If _transaction.flag_retainer = 1 AndAlso _transaction.flag_payment_to_retainer = 1 Then
                    ' Payment to retainer lowers only the retainer balance and returns before the
                    ' account-balance update. A DBNull retainer balance is left as DBNull.
                    colName = "clc_project_retainer_balance"
                    If Not String.IsNullOrEmpty(colName) Then ' error checking for empty string

                        _obj = filteredTbl(colName)
                        If _obj IsNot Nothing AndAlso Not _obj Is DBNull.Value Then
                            filteredTbl(colName) = _obj - _amount
                        End If

                    End If
                    Return True
                    ' ++++++++++++++++++++++++++++++++++ Payment From Retainer ++++++++++++++++++++++++++++++++++++++
                ElseIf _transaction.flag_retainer = 1 AndAlso _transaction.flag_payment_from_retainer = 1 Then
                    ' Payment from retainer raises the retainer balance, setting it to the amount
                    ' when it is DBNull, then raises the project balance and returns without
                    ' touching the account balance.
                    colName = "clc_project_retainer_balance"
                    _obj = filteredTbl(colName)

                    If _obj IsNot Nothing AndAlso Not _obj Is DBNull.Value Then
                        filteredTbl(colName) = _obj + _amount
                    Else
                        filteredTbl(colName) = _amount
                    End If
                    'update projects table for  retainer payee project

                    colName = "clc_t_project_balance"
                    _obj = filteredTbl(colName)

                    If _obj IsNot Nothing AndAlso Not _obj Is DBNull.Value Then
                        filteredTbl(colName) = _obj + _amount
                    End If
                    Return True
                End If

            ' OverPayment, Refund and retainer flag combinations not handled above leave colName
            ' empty, so only the account balance below changes.
            Case TransactionType.OverPayment

        End Select

        If Not String.IsNullOrEmpty(colName) Then ' error checking for empty string

            _obj = filteredTbl(colName)
            If _obj IsNot Nothing AndAlso Not _obj Is DBNull.Value Then
                filteredTbl(colName) = _obj + _amount
            End If


        End If
        ' clc_account_balance is nullable, and nullable arithmetic keeps Nothing as Nothing. For
        ' example, a Payment of -200 on a row at 1,800 gives 1,600, and an account balance of 900
        ' becomes 700.
        _transaction.clc_account_balance = _transaction.clc_account_balance + _amount
        Return True
    End Function
    ''' <summary>
    ''' Maps a type name, in any case, to its two-letter code and returns "" for unknown names. A
    ''' Nothing argument throws at ToUpper.
    ''' </summary>
    Public Shared Function gf_GetTransactionTypeDisplay(ByVal _transtype As String) As String

        _transtype = _transtype.ToUpper

        If _transtype = "Payment".ToUpper Then
            Return "PT"
        ElseIf _transtype = "Credit".ToUpper Then
            Return "CR"
        ElseIf _transtype = "Refund".ToUpper Then
            Return "RF"
        ElseIf _transtype = "Retainer".ToUpper Then
            Return "RT"
        ElseIf _transtype = "Overpayment".ToUpper Then
            Return "OP"
        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' Returns False after alerting when there is no transaction, which also closes the window, or
    ''' when the transaction already has items. The callers in this class only use it for the
    ''' no-transaction message.
    ''' </summary>
    Private Function transactionDetailExists() As Boolean
        If _transaction Is Nothing Then
            Alert.Show("session expired. click ok to continue..")
            ClientScript.RegisterStartupScript(Me.Page.GetType(), "alertme", "<script> window.close();</script>")
            Return False
        Else
            If _transaction.TransactionItems.Count > 0 Then
                Alert.Show("Transaction items already exist for this transaction.\nYou can not switch the type of this transaction \nwithout first deleting all transaction items.")

                Return False
            Else
                Return True
            End If

        End If

    End Function

    ''' <summary>
    ''' Copies named hidden fields from a panel into a transaction. Under On Error Resume Next a
    ''' failing statement, such as a missing control whose .Value is read on Nothing, is skipped and
    ''' the transaction keeps its earlier value.
    ''' </summary>
    Public Shared Sub setMainTransactionData(ByRef _transaction As Transaction, ByRef panelcontrol As Panel)
        On Error Resume Next
        Dim _obj As Object
        Dim fld As Object
        _obj = panelcontrol.FindControl("_transDate")

        ' The date is converted to the system format, written back into the field, and then parsed
        ' into transaction_date.
        If Not String.IsNullOrEmpty(_obj.Value) Then
            _obj.Value = AOCulture.gf_ConvertToSystemDate(_obj.Value)
            Dim tempstring As String = _obj.Value
            Date.TryParse(tempstring, _transaction.transaction_date)
        End If

        _obj = panelcontrol.FindControl("_transNotes")

        If Not String.IsNullOrEmpty(_obj.Value) Then
            _transaction.notes = _obj.Value
        End If

        _obj = panelcontrol.FindControl("_transAmount")

        If Not String.IsNullOrEmpty(_obj.Value) Then
            Dim tempstring As String = _obj.Value
            Decimal.TryParse(tempstring, _transaction.amount)
        End If

        _obj = panelcontrol.FindControl("_transAmountRemaing")


        If Not String.IsNullOrEmpty(_obj.Value) Then
            Dim tempstring As String = _obj.Value
            Decimal.TryParse(tempstring, _transaction.clc_amount_remaining)
        End If

        _obj = panelcontrol.FindControl("_transAmountApply")

        If Not String.IsNullOrEmpty(_obj.Value) Then
            Dim tempstring As String = _obj.Value
            Decimal.TryParse(tempstring, _transaction.amounttoapply)
        End If

        ' All kind flags are cleared first, so only the type chosen below ends up as 1.
        _transaction.flag_payment = 0
        _transaction.flag_retainer = 0
        _transaction.flag_credit = 0
        _transaction.flag_refund = 0


        _obj = panelcontrol.FindControl("_transType")

        If Not String.IsNullOrEmpty(_obj.Value) Then
            ' The field holds the id of the radio button that was chosen, and each case sets the
            ' matching type name and flag.
            Select Case _obj.Value
                Case "paymentRdo"
                    _transaction.clc_transaction_type = "Payment"
                    _transaction.flag_payment = 1
                Case "retainerRdo"

                    _transaction.clc_transaction_type = "Retainer"
                    _transaction.flag_retainer = 1
                    _obj = panelcontrol.FindControl("_paymentToRetainer")


                    If Not String.IsNullOrEmpty(_obj.Value) Then
                        ' "0" means payment from retainer. It becomes 2 when the item's project
                        ' equals the transaction's project and amounttoapply is negative, 3 when
                        ' the projects differ and amounttoapply is positive, and 1 otherwise,
                        ' including when amounttoapply is Nothing. For example, the same project
                        ' with -50 gives 2. updateTransactionProjectTbl treats only 1 as the
                        ' from-retainer case.
                        If _obj.Value = "0" Then

                            _transaction.flag_payment_to_retainer = 0
                            fld = panelcontrol.FindControl("hdnTransItemProjectID")

                            If fld.Value = _transaction.project_id.ToString() AndAlso _transaction.amounttoapply < 0 Then
                                _transaction.flag_payment_from_retainer = 2
                            ElseIf fld.Value <> _transaction.project_id.ToString() AndAlso _transaction.amounttoapply > 0 Then
                                _transaction.flag_payment_from_retainer = 3
                            Else
                                _transaction.flag_payment_from_retainer = 1
                            End If

                        ElseIf _obj.Value = "1" Then
                            _transaction.flag_payment_to_retainer = 1
                            _transaction.flag_payment_from_retainer = 0
                        End If
                    End If

                ' A credit also takes the account code and name when those fields are not empty.
                Case "creditRdo"
                    _transaction.clc_transaction_type = "Credit"
                    _transaction.flag_credit = 1
                    _obj = panelcontrol.FindControl("_transCreditCode")

                    If Not String.IsNullOrEmpty(_obj.Value) Then
                        _transaction.account_code = _obj.Value
                    End If


                    _obj = panelcontrol.FindControl("_transCreditName")

                    If Not String.IsNullOrEmpty(_obj.Value) Then
                        _transaction.account_name = _obj.Value
                    End If

                Case "refundRdo"

                    _transaction.clc_transaction_type = "Refund"
                    _transaction.flag_refund = 1

            End Select
        End If

    End Sub

    ''' <summary>
    ''' Writes the project's balance and retainer balance into the two hidden fields as
    ''' current-culture currency text, for example 1800 as "$1,800.00" under en-US. A missing row or
    ''' a DBNull value leaves that field unchanged.
    ''' </summary>
    Public Shared Sub gf_setProjectAmount(ByVal project_id As Guid, ByVal _tbl As DataTable, ByRef _projbalancefld As HiddenField, ByRef _projectretainerfld As HiddenField)
        ' A failure leaves the fields as they are (VB allows no On Error with a query here).
        Try
        Dim _obj As Object
        Dim qr = From pr As DataRow In _tbl.AsEnumerable
                 Where pr.Field(Of Guid)("project_id") = project_id
                 Select pr

        Dim filteredTbl As DataRow = qr.FirstOrDefault
        If filteredTbl IsNot Nothing Then
            _obj = filteredTbl("clc_t_project_balance")
            If Not (_obj Is DBNull.Value OrElse _obj Is Nothing) Then
                _projbalancefld.Value = CDec(_obj).ToString("c")
            End If
            _obj = filteredTbl("clc_project_retainer_balance")

            If Not (_obj Is DBNull.Value OrElse _obj Is Nothing) Then
                _projectretainerfld.Value = CDec(_obj).ToString("c")
            End If
        End If
        Catch
        End Try
    End Sub


    ''' <summary>
    ''' Runs after every event handler, so the values they set are shown formatted; Page_Load strips
    ''' this formatting again on the next postback.
    ''' </summary>
    Private Sub Page_PreRender(sender As Object, e As System.EventArgs) Handles Me.PreRender
        AOCulture.gf_ApplyFormat(AOCulture.Format.Money, amountbalanceTxt, retainerbalanceTxt)
        AOCulture.gf_ApplyFormat(AOCulture.Format.Date_sh, transDate)
    End Sub

    ''' <summary>
    ''' Account balance = sum of finalized invoice amounts, each rounded to 2 places with null taken
    ''' as 0, minus the client's total paid. For example, 1,000 and 500 invoiced with 600 paid gives
    ''' 900. Errors are swallowed and the balance stays as it was.
    ''' </summary>
    Private Sub lf_SetTransactionBalance()
        Try
            ' the account balance should be calculated via the invoices of the contact not from the project table
            If _transaction IsNot Nothing AndAlso _transaction.contact_id IsNot Nothing Then

                Dim _invoiceAmount As Double
                Dim _paid As Decimal = Contact.gf_ContactTotalPaid(_transaction.contact_id, 1)

                Dim _select1 = "SELECT  SUM(ROUND(isnull( I.invoice_amount,0),2))   FROM 	invoice I  WHERE  I.contact_id ='" & _transaction.contact_id.Value.ToString & "' AND I.flag_finalized =1"

                ' Appending "" and applying Val turns a null sum (no finalized invoices) into 0.
                _invoiceAmount = Val(mdlData.gf_ExecuteQueryScalar(_select1, Session("cnGlobal")) & "")

                _transaction.clc_account_balance = _invoiceAmount - _paid
            End If
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Opens the transaction list for this transaction's project in the opener window and closes
    ''' this one. If there is no transaction, the exception is swallowed and nothing happens.
    ''' </summary>
    Protected Sub lnklist_Click(sender As Object, e As EventArgs) Handles lnklist.Click
        Try

            Dim link As String = "../ListForms/TransactionList.aspx?Page=Billing&requestFromSearch=true&PTList=true&requestFromInvocie=true&pid=" & _transaction.project_id.Value.ToString()
            Dim _filetr As String = String.Empty
            If Request.QueryString("Contact_id") IsNot Nothing Then
                link += "&Contact_id=" & System.Web.HttpUtility.JavaScriptStringEncode(Request.QueryString("Contact_id"))
            End If
            ' Fills SearchedResultSet with the transactions whose items belong to this project,
            ' ordered by trans_no.
            _filetr = TransactionListf.gs_SQL & " transaction_table " & TransactionListf.gs_JoinClaus
            _filetr += " where transaction_items.project_id= '" & _transaction.project_id.ToString & "' ORDER BY transaction_table.trans_no "

            SearchedResultSet.FillSearchedResultSet(Me, "transaction_table", TypeHelper.gf_GetDataTable(_filetr))

            Dim stateMent As String = "javascript:window.opener.parent.parent.location='" & link & "'; window.close();"


            ' In HOST mode the request source picks the frame to navigate; otherwise the default
            ' targets the opener's grandparent.
            If System.Web.HttpContext.Current.Session("Mode") = "HOST" Then
                If hdnRequestFrom.Value = "CONTACT" Then
                    stateMent = "javascript:window.opener.parent.location='" & link & "'; window.close();"
                ElseIf hdnRequestFrom.Value = "LIST" Then
                    stateMent = "javascript:window.opener.location='" & link & "'; window.close();"
                End If

            End If

            ScriptManager.RegisterStartupScript(Me, Me.GetType, "reload", stateMent, True)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Takes an item off the transaction (a new one is dropped, a saved one marked Deleted), and
    ''' its invoice and the project balance get its amount back.
    ''' </summary>
    Public Shared Sub deleteTransactionItem(ByRef _transaction As Transaction, ByVal _itemID As Guid, ByRef _items As List(Of TransactionItem),
                                            ByRef _invoices As List(Of Invoice), ByRef _table As DataTable)
        ' Returns without changes when no item has the given id.
        Dim item As TransactionItem = _items.FirstOrDefault(Function(t) t IsNot Nothing AndAlso t.transaction_item_id = _itemID)
        If item Is Nothing Then Return
        ' An item with no amount counts as 0. For example, deleting a 300 payment item on an
        ' invoice takes invoice_paid from 1,000 to 700, raises invoice_remaining by 300, raises
        ' the project balance and clc_amount_remaining by 300, and raises the account balance by
        ' 300.
        Dim amt As Decimal = If(item.amount, 0)
        If item.State = BoState.New Then
            _items.Remove(item)
        Else
            item.State = BoState.Deleted
        End If
        If item.invoice_id.HasValue AndAlso _invoices IsNot Nothing Then
            Dim inv As Invoice = _invoices.FirstOrDefault(Function(i) i.invoice_id = item.invoice_id.Value)
            If inv IsNot Nothing Then
                inv.invoice_paid = If(inv.invoice_paid, 0) - amt
                inv.invoice_remaining = If(inv.invoice_remaining, 0) + amt
                ' The invoice is always marked not fully paid and Dirty, and is added to
                ' AfecttedInvoices once so it is saved with the transaction.
                inv.flag_fully_paid = 0
                inv.State = BoState.Dirty
                If _transaction.AfecttedInvoices Is Nothing Then _transaction.AfecttedInvoices = New List(Of Invoice)
                If Not _transaction.AfecttedInvoices.Contains(inv) Then _transaction.AfecttedInvoices.Add(inv)
            End If
        End If
        If item.project_id.HasValue AndAlso _table IsNot Nothing Then
            ' For a credit item on an invoice, -amt is passed, and the Credit case negates it
            ' again, so the project balance rises by amt.
            updateTransactionProjectTbl(_transaction, _table, "project_id", item.project_id.Value, If(item.invoice_id.HasValue AndAlso _transaction.flag_credit = 1, -amt, amt), Transaction.gf_GetTransactionType(_transaction.clc_transaction_type))
        End If
        _transaction.clc_amount_remaining = If(_transaction.clc_amount_remaining, 0) + amt
    End Sub

    ''' <summary>
    ''' Done: the form's fields go into the transaction held in the session (its items were applied
    ''' in the invoice list), it is saved, and the window closes.
    ''' </summary>
    Protected Sub donBtn_Click(sender As Object, e As EventArgs) Handles donBtn.Click
        ' No transaction in the session: the session expired (transactionDetailExists says so).
        If _transaction Is Nothing Then
            ' Called only for its alert and window close; its return value is not used.
            transactionDetailExists()
            Return
        End If
        Dim amount As Decimal
        ' An unparsable amount is saved as 0, while the date changes only when it parses.
        Decimal.TryParse(amountTxt.Text, amount)
        _transaction.amount = amount
        Dim tDate As Date
        If Date.TryParse(transDate.Text, tDate) Then _transaction.transaction_date = tDate
        _transaction.notes = notesTxt.Text
        _transaction.reference_no = refernceTxt.Text
        _transaction.flag_exported_to_accounting = If(chkexported.Checked, 1, 0)
        lf_SetTransactionType()
        ' Session("gs_user_id") must hold Guid text, or the New Guid call throws.
        _transaction.modified_by_id = New Guid(Session("gs_user_id").ToString())
        _transaction.Modify_date = Date.Now
        Dim applied As Decimal = 0
        ' Items marked Deleted are left out of the applied total. For example, an amount of 1,000
        ' with live items of 400 and 250 and a deleted item of 100 gives 350 remaining.
        For Each item As TransactionItem In _transaction.TransactionItems
            If item.State <> BoState.Deleted Then applied += If(item.amount, 0)
        Next
        _transaction.clc_amount_remaining = amount - applied
        ' If gf_save throws, Session("transObj") is kept and the window stays open, because the
        ' lines below do not run.
        _transaction.gf_save()
        ' Clearing the session copy makes the next opening of the page start from the query
        ' string.
        Session("transObj") = Nothing
        ClientScript.RegisterStartupScript(Me.Page.GetType(), "close", "<script>closeMe();</script>")
    End Sub

    ''' <summary>A new transaction takes the type picked on the form (and a credit its account).</summary>
    Private Sub lf_SetTransactionType()
        ' Saved transactions keep their type; only a new transaction's flags and type are
        ' rewritten from the form.
        If _transaction.State <> BoState.New Then Return
        _transaction.flag_payment = 0 : _transaction.flag_credit = 0 : _transaction.flag_retainer = 0 : _transaction.flag_refund = 0
        Select Case selectedtranstype.Value
            Case "paymentRdo"
                _transaction.clc_transaction_type = "Payment" : _transaction.flag_payment = 1
            Case "retainerRdo"
                _transaction.clc_transaction_type = "Retainer" : _transaction.flag_retainer = 1
                ' Only "0" means payment from retainer; any other value, including empty, means
                ' payment to retainer.
                _transaction.flag_payment_to_retainer = If(_paymentToRetainer.Value = "0", 0, 1)
            Case "creditRdo"
                _transaction.clc_transaction_type = "Credit" : _transaction.flag_credit = 1
                ' SelectedValue is empty when no account code is chosen; the name is set only when
                ' an item is selected.
                _transaction.account_code = creditaccountlst.SelectedValue
                If creditaccountlst.SelectedItem IsNot Nothing Then _transaction.account_name = creditaccountlst.SelectedItem.Text
            Case "refundRdo"
                _transaction.clc_transaction_type = "Refund" : _transaction.flag_refund = 1
        End Select
        _transaction.cl_client_id = 1
        _transaction.created_by_id = New Guid(Session("gs_user_id").ToString())
    End Sub

    ''' <summary>
    ''' Allocates what is left of the amount to the project picked in the project lists, as an item
    ''' with no invoice (an overpayment or retainer amount kept on the project).
    ''' </summary>
    Protected Sub btnallocatfund_Click(sender As Object, e As EventArgs) Handles btnallocatfund.Click
        ' No transaction in the session: the session expired (transactionDetailExists says so).
        If _transaction Is Nothing Then
            ' Called only for its alert and window close; its return value is not used.
            transactionDetailExists()
            Return
        End If
        Dim amount As Decimal
        Decimal.TryParse(amounttoapplyTxt.Text, amount)
        ' A zero or unparsable amount, or no selected project, leaves the transaction unchanged.
        If amount = 0 OrElse String.IsNullOrEmpty(ddlproject.SelectedValue) Then Return
        ' The type is set first so the new item copies current flags.
        lf_SetTransactionType()
        Dim projectID As New Guid(ddlproject.SelectedValue)
        ' A payment's leftover becomes an "Overpayment" item; other kinds keep the transaction's
        ' type.
        Dim item As TransactionItem = TransactionDetail.gf_NewTransactionItem(_transaction, amount, If(_transaction.flag_payment = 1, "Overpayment", _transaction.clc_transaction_type))
        item.project_id = projectID
        item._tProjectnumber = ddlproject.SelectedItem.Text
        If ddlprojectname.SelectedItem IsNot Nothing Then item._tProjectName = ddlprojectname.SelectedItem.Text
        _transaction.TransactionItems.Add(item)
        ' The project balance moves by -amount, for example from 1,800 to 1,200 for 600. Under
        ' Credit the sign flips back.
        updateTransactionProjectTbl(_transaction, _transaction.HelperTable, "project_id", projectID, -amount, Transaction.gf_GetTransactionType(If(_transaction.clc_transaction_type, "Payment")))
        Dim total As Decimal
        Decimal.TryParse(amountTxt.Text, total)
        ' With a total of 1,000, live items of 400 and then this 600 give a remaining amount of 0.
        _transaction.clc_amount_remaining = total - _transaction.TransactionItems.Where(Function(t) t.State <> BoState.Deleted).Sum(Function(t) If(t.amount, 0))
        amounttoapplyTxt.Text = _transaction.clc_amount_remaining.ToString()
        Session("transObj") = _transaction
    End Sub

    ''' <summary>
    ''' A new item of the transaction for the given amount and type, with the transaction's client,
    ''' kind flags and date; the callers add the invoice or project it goes to.
    ''' </summary>
    Public Shared Function gf_NewTransactionItem(ByVal pTransaction As Transaction, ByVal pAmount As Decimal, ByVal pTransType As String) As TransactionItem
        ' The item copies the transaction's id, client, kind flags and date as they are at this
        ' moment, so the flags should be current before the call. State New makes
        ' deleteTransactionItem drop the item instead of marking it Deleted.
        Dim item As New TransactionItem
        item.trans_id = pTransaction.trans_id
        item.contact_id = pTransaction.contact_id
        item.ol_client_id = 1
        item.amount = pAmount
        item.flag_payment = pTransaction.flag_payment
        item.flag_credit = pTransaction.flag_credit
        item.flag_retainer = pTransaction.flag_retainer
        item.flag_refund = pTransaction.flag_refund
        item.trans_type = pTransType
        item.tran_item_date = pTransaction.transaction_date
        item.created_by_id = New Guid(HttpContext.Current.Session("gs_user_id").ToString())
        item.State = BoState.New
        Return item
    End Function
End Class
