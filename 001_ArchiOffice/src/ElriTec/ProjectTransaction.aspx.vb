Imports ArchiOffice
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Namespace Global.ElriTec
''' <summary>
''' Code-behind for a project's transaction tab. It binds the transaction grid with footer totals
''' and a refund offer when the project is overpaid, and it drives draft-invoice creation,
''' finalizing and deletion. It also keeps a per-user sort order and the date filters.
''' </summary>
Public Class ProjectTransaction
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Recomputed on every request in Page_Load from Project.gf_ProjectTotalInvoiced and
    ''' gf_ProjectTotalPaid, so nothing carries over between postbacks.
    ''' </summary>
    Private _totalinvoiced As Decimal = 0.0
    Private _totalpaid As Decimal = 0.0
    ''' <summary>
    ''' Lower bound for the grid filter. lf_FillInvoiceGrid overwrites it through Date.TryParse,
    ''' which sets it to Date.MinValue when the text does not parse. Only a successful parse is
    ''' passed on as a bound.
    ''' </summary>
    Public fdate As Date = Date.MinValue.AddYears(10)
    ''' <summary>
    ''' Upper bound for the grid filter, handled exactly like fdate. Each request gets a new page
    ''' instance, so both fields start from these defaults every time.
    ''' </summary>
    Public tdate As Date = Date.MaxValue.AddYears(-10)
    Private projectId As Guid?
    ''' <summary>
    ''' Invoiced minus paid. A negative value means the client has paid more than was invoiced, and
    ''' the footer then offers a refund. It must be set before lf_FillInvoiceGrid binds the grid,
    ''' because RowDataBound reads it.
    ''' </summary>
    Private ldProjectBal As Decimal = 0.0

    ''' <summary>
    ''' Column sums filled by lf_settotal while the footer row binds, then written into the footer
    ''' labels.
    ''' </summary>
    Dim tPayment, trefund, tretainer, tcredit As Decimal

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A session whose stored ID no longer matches the current SessionID gets the timeout
        ' message. Response.End then stops the request, so none of the code below runs.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        ' Product flavor and mode go to the browser as hidden fields for client script.
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        Try

            If Page.IsPostBack = False Then
                ' Session("ProjectSec") is read character by character. A "0" at these positions
                ' switches the matching hidden field to "0" for the client script. Otherwise the
                ' field keeps its markup value.
                If Session("ProjectSec")(72) = "0" Then
                    hdntransactionsNew.Value = "0"
                End If

                ' Only the first of positions 76, 78 and 80 that holds "0" is applied. The value
                ' has the form "0&<action label>".
                If Session("ProjectSec")(76) = "0" Then
                    hdntransactionEdit.Value = "0" & "&" & "Edit Transaction"

                ElseIf Session("ProjectSec")(78) = "0" Then
                    hdntransactionEdit.Value = "0" & "&" & "Preview and Print Transaction"

                ElseIf Session("ProjectSec")(80) = "0" Then
                    hdntransactionEdit.Value = "0" & "&" & "View Transaction"
                End If

                If Session("ProjectSec")(70) = "0" Then
                    hdnCanCreateInv.Value = "0"
                End If

                ' Runs only on the first load. After that, ViewState("sortBy") carries the order
                ' across postbacks.
                fp_getGridSortOrder()

                'save last page views by user
                AOCulture.gf_SaveUserPageView(Me, LorleNia.Security.SecModules.Projects, "ProjectBilling&BillingTab=TransactionBtn", Session("pid"))
                ' If pid is not a GUID, Guid.Parse throws. The empty Catch then skips everything
                ' else in the Try, including the totals and the grid; only the Finally block still
                ' runs.
                Dim _pid As Guid = Guid.Parse(Session("pid"))


                ' A "0" result shows Create Invoice and hides the draft actions. Any other result
                ' shows Delete Draft and Finalize Draft instead, and disables Create Invoice.
                If Invoice.HasDraftInvoice(_pid.ToString, "1") = "0" Then
                    lnkCreateInv.Visible = True
                    lnkDeleteDraft.Visible = False
                    lnkCreateInv.Disabled = False
                    lnkFinDraft.Visible = False
                Else
                    lnkCreateInv.Visible = False
                    lnkDeleteDraft.Visible = True
                    lnkCreateInv.Disabled = True
                    lnkFinDraft.Visible = True
                End If

                ' Fills the invoice date, cutoff boxes and next invoice number from the stored
                ' settings.
                fp_fillDates()

                ' The project type display value is stored for client script. The id in the query
                ' is the string form of the parsed Guid.
                hdnHelper.Value = mdlData.gf_ExecuteQueryScalar("SELECT project_type_display FROM project WHERE project_id = '" & _pid.ToString & "'", Context.Session("cnGlobal"))


            Else
                ' On postback the event target names the client-raised action. Only one of the
                ' refund, finalize or delete routines runs, and it runs before the totals below,
                ' so the grid reflects its effect.
                If Page.Request.Params.Get(postEventSourceID) = "fp_refund" Then
                    fp_RefundPayment()

                ElseIf Request.Form(postEventSourceID).Trim = "fp_FinalizeDraft" Then
                    fp_FinalizeDraft()

                ElseIf Request.Form(postEventSourceID).Trim = "fp_deleteDraft" Then
                    fp_deleteDraft()

                End If
            End If

            ' Totals are read after any postback action. Example: 1000 invoiced and 1200 paid
            ' gives ldProjectBal = -200, which makes the footer offer a 200 refund.
            _totalinvoiced = Project.gf_ProjectTotalInvoiced(New Guid(Session("Pid").ToString), Session("gs_ol_client"), True)
            _totalpaid = Project.gf_ProjectTotalPaid(New Guid(Session("Pid").ToString), Session("gs_ol_client"))
            ldProjectBal = _totalinvoiced - _totalpaid
            ' Binding happens here, after ldProjectBal is set, because the footer in RowDataBound
            ' depends on it.
            lf_FillInvoiceGrid()
            totalinvoicedTxt.Text = _totalinvoiced.ToString
            totalpaidTxt.Text = _totalpaid.ToString
            ' The decimal is converted to text unformatted; Page_PreRender applies the two-decimal
            ' number format later.
            projectbalanceTxt.Text = _totalinvoiced - _totalpaid

            billingclientTxt.Text = Session("clientname")
            hdnclientid.Value = Session("clientid").ToString

        Catch ex As Exception

        Finally
            '---provide Date Picker Format format info for  script---'
            AOCulture.gf_AddDateFormatInfo(Me)
            '----------------------------------------------'
        End Try

        '---provide Number Format, decimal separator and group separator  info for currency script---'
        AOCulture.gf_AddDateFormatAndCurrencyInfo(Me)
        '----------------------------------------------'
    End Sub

    ''' <summary>
    ''' Sums the four amount columns of the bound table for the footer. It returns early when the
    ''' data source is a DataView, and the totals then keep their previous values.
    ''' </summary>
    Public Sub lf_settotal()
        If projecttransactionGrd.DataSource.GetType().ToString().ToUpper() = "System.Data.DataView".ToUpper() Then Exit Sub
        Dim myDataTable As DataTable = projecttransactionGrd.DataSource

        ' Compute sums over every row of the bound table, not just the visible page. The footer
        ' therefore shows totals for the whole filtered range.
        Decimal.TryParse(myDataTable.Compute("Sum(Payment)", ""), tPayment)
        Decimal.TryParse(myDataTable.Compute("Sum(Credit)", ""), tcredit)
        Decimal.TryParse(myDataTable.Compute("Sum(Retainer)", ""), tretainer)
        Decimal.TryParse(myDataTable.Compute("Sum(Refund)", ""), trefund)


    End Sub

    ''' <summary>
    ''' Adds tooltips to the header, hides the lock icon on unlocked rows, and fills the footer
    ''' totals and refund offer. Any exception is swallowed, so a missing control only leaves that
    ''' part blank.
    ''' </summary>
    Protected Sub projecttransactionGrd_RowDataBound(sender As Object, e As GridViewRowEventArgs) Handles projecttransactionGrd.RowDataBound
        If e.Row.RowType = DataControlRowType.Header Then
            For l = 0 To projecttransactionGrd.Columns.Count - 1
                ' The Edit column gets no tooltip.
                If Not projecttransactionGrd.Columns(l).HeaderText = "Edit" Then _
                    e.Row.Cells(l).ToolTip = "Sort by " & projecttransactionGrd.Columns(l).HeaderText
            Next
        End If

        Dim _lbl As WebControls.Label
        Try

            If e.Row.RowType = DataControlRowType.DataRow Then
                'Load the controls into a variable.
                Dim hid As WebControls.HiddenField = TryCast(e.Row.FindControl("hndlock"), WebControls.HiddenField)
                ' The lock image stays visible only when the row's hidden lock field is "1".
                If Not hid.Value = "1" Then
                    Dim hidimg As Image = TryCast(e.Row.FindControl("imglock"), WebControls.Image)
                    hidimg.Visible = False
                End If

            End If

            ' The footer binds after all data rows, so the totals are computed once per DataBind.
            If e.Row.RowType = DataControlRowType.Footer Then
                lf_settotal()

                _lbl = TryCast(e.Row.FindControl("lblTotalPayment"), Label)
                If _lbl IsNot Nothing Then
                    _lbl.Text = AOCulture.gf_ApplyCurrencyFormat(tPayment, 2)
                End If
                _lbl = TryCast(e.Row.FindControl("lblTotalCredit"), Label)
                If _lbl IsNot Nothing Then
                    _lbl.Text = AOCulture.gf_ApplyCurrencyFormat(tcredit, 2)
                End If
                _lbl = TryCast(e.Row.FindControl("lblTotalRetainer"), Label)
                If _lbl IsNot Nothing Then
                    _lbl.Text = AOCulture.gf_ApplyCurrencyFormat(tretainer, 2)
                End If
                _lbl = TryCast(e.Row.FindControl("lblTotalRefund"), Label)
                If _lbl IsNot Nothing Then
                    _lbl.Text = AOCulture.gf_ApplyCurrencyFormat(trefund, 2)
                End If

                ' For a negative balance, the refund link and amount appear, and the refund boxes
                ' and hidden amount get the positive value. For example, -200 becomes 200.
                ' fp_RefundPayment later reads that hidden amount.
                If ldProjectBal < 0 Then
                    CType(e.Row.FindControl("lnkrefundAmount"), Label).Text = AOCulture.gf_ApplyCurrencyFormat(ldProjectBal, 2)
                    CType(e.Row.FindControl("lnkrefund"), LinkButton).Visible = True
                    CType(e.Row.FindControl("lnkrefundAmount"), Label).Visible = True
                    txtRefundAvail.Text = ldProjectBal * -1
                    txtRefundApply.Text = ldProjectBal * -1
                    hdnAmountToApply.Value = ldProjectBal * -1
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The GridView keeps no data between requests, so the new page index has to be followed by a
    ''' full rebind.
    ''' </summary>
    Protected Sub projecttransactionGrd_PageIndexChanging(sender As Object, e As GridViewPageEventArgs) Handles projecttransactionGrd.PageIndexChanging
        projecttransactionGrd.PageIndex = e.NewPageIndex
        lf_FillInvoiceGrid()
    End Sub

    ''' <summary>
    ''' Runs after all event handlers, so values set late in the request still get the number and
    ''' date display formats. A failure is only written to the trace.
    ''' </summary>
    Private Sub Page_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender

        Try
            AOCulture.gf_ApplyFormat(AOCulture.Format.Number2Decimal, totalinvoicedTxt, totalpaidTxt, projectbalanceTxt)
            AOCulture.gf_ApplyFormat(AOCulture.Format.Date, transactionfromdateTxt, transactiontodateTxt)
        Catch ex As Exception
            Trace.Warn(ex.Message)
        End Try


    End Sub

#Region "Global Code"
    ''' <summary>
    ''' Turns the transactions last bound into a searched result set, then sends the whole browser
    ''' window to the transaction list.
    ''' </summary>
    Protected Sub lnkcmd_mylist_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkcmd_mylist.Click
        Try
            Dim selectedTransaction() As String
            Dim sql As String
            If Session("transID") IsNot Nothing Then
                selectedTransaction = Session("transID")
                ' Session("transID") already holds quoted ids from lf_FillInvoiceGrid, so the
                ' joined text forms a valid IN list. An empty array skips the query but still
                ' redirects.
                If Not selectedTransaction Is Nothing AndAlso selectedTransaction.Length > 0 Then
                    sql = TransactionListf.gs_SQL & " transaction_table " & TransactionListf.gs_JoinClaus
                    sql = sql & " where transaction_table.trans_id IN (" & String.Join(", ", selectedTransaction) & ") ORDER BY transaction_table.trans_no "
                    SearchedResultSet.FillSearchedResultSet(Me, "transaction_table", TypeHelper.gf_GetDataTable(sql))
                End If
            End If
            ' The redirect goes to the topmost parent window and passes the project id along with
            ' flags for the list page.
            ScriptManager.RegisterStartupScript(Me, [GetType](), "redirct", "javascript: parent.parent.window.location = '../ListForms/TransactionList.aspx?requestFromSearch=true&PTList=true&Page=Billing&pid=" & Session("pid") & "';", True)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' One handler serves both clear buttons. The sender's ID decides which filter box is emptied,
    ''' and the grid is then rebound without that bound.
    ''' </summary>
    Protected Sub cmdcleardateFilter_Click(sender As Object, e As ImageClickEventArgs) Handles cmdclearfromdate.Click, cmdcleartodate.Click
        Try
            If DirectCast(sender, ImageButton).ID = "cmdclearfromdate" Then
                transactionfromdateTxt.Text = ""
            Else
                transactiontodateTxt.Text = ""
            End If

            lf_FillInvoiceGrid()

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' A change in either date box rebinds the grid. If both change in one postback, the grid is
    ''' bound twice.
    ''' </summary>
    Protected Sub transactionfromdateTxt_TextChanged(sender As Object, e As EventArgs) Handles transactiontodateTxt.TextChanged, transactionfromdateTxt.TextChanged
        lf_FillInvoiceGrid()
    End Sub
    ''' <summary>
    ''' The direction actually used comes from the clicked column's header CSS class in the loop
    ''' below. The fs_LastSort* ViewState keys only record the last field and order.
    ''' </summary>
    Private Sub projecttransactionGrd_Sorting(sender As Object, e As GridViewSortEventArgs) Handles projecttransactionGrd.Sorting
        Try

            Dim _sortColumn As String
            If ViewState("fs_LastSortField") = e.SortExpression Then

                If ViewState("fs_LastSortOrder") = "ASC" Then
                    ViewState("sortBy") = e.SortExpression & " DESC"
                    ViewState("fs_LastSortOrder") = "DESC"
                Else
                    ViewState("sortBy") = e.SortExpression & " ASC"
                    ViewState("fs_LastSortOrder") = "ASC"
                End If
            Else
                ViewState("sortBy") = e.SortExpression & " DESC"
                ViewState("fs_LastSortField") = e.SortExpression
                ViewState("fs_LastSortOrder") = "DESC"
            End If

            ' Resets sortBy to the bare expression. Unless the loop finds the clicked column with
            ' a known class, the DataView sorts it ascending by default.
            ViewState("sortBy") = e.SortExpression

            'this code is to manage css of sort
            For i As Integer = 1 To projecttransactionGrd.Columns.Count - 1
                If projecttransactionGrd.Columns(i).SortExpression = "" Then Continue For

                If e.SortExpression = projecttransactionGrd.Columns(i).SortExpression Then

                    If projecttransactionGrd.Columns(i).HeaderStyle.CssClass.Contains("gridHeaderNoSort") Then

                        projecttransactionGrd.Columns(i).HeaderStyle.CssClass = projecttransactionGrd.Columns(i).HeaderStyle.CssClass.Replace("gridHeaderNoSort", "gridHeaderSortDESC")
                        _sortColumn = i & "|gridHeaderSortDESC"
                        ViewState("sortBy") = e.SortExpression & " DESC"

                    ElseIf projecttransactionGrd.Columns(i).HeaderStyle.CssClass.Contains("gridHeaderSortASC") Then

                        projecttransactionGrd.Columns(i).HeaderStyle.CssClass = projecttransactionGrd.Columns(i).HeaderStyle.CssClass.Replace("gridHeaderSortASC", "gridHeaderSortDESC")
                        _sortColumn = i & "|gridHeaderSortDESC"
                        ViewState("sortBy") = e.SortExpression & " DESC"

                    ElseIf projecttransactionGrd.Columns(i).HeaderStyle.CssClass.Contains("gridHeaderSortDESC") Then

                        projecttransactionGrd.Columns(i).HeaderStyle.CssClass = projecttransactionGrd.Columns(i).HeaderStyle.CssClass.Replace("gridHeaderSortDESC", "gridHeaderSortASC")
                        _sortColumn = i & "|gridHeaderSortASC"
                        ViewState("sortBy") = e.SortExpression & " ASC"

                    Else
                        If projecttransactionGrd.Columns(i).HeaderStyle.CssClass.Contains("textalignright") Then
                            projecttransactionGrd.Columns(i).HeaderStyle.CssClass = "textalignright gridHeaderNoSort"
                        Else
                            projecttransactionGrd.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort"
                        End If

                    End If


                Else

                    If projecttransactionGrd.Columns(i).HeaderStyle.CssClass.Contains("textalignright") Then
                        projecttransactionGrd.Columns(i).HeaderStyle.CssClass = "textalignright gridHeaderNoSort"
                    Else
                        projecttransactionGrd.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort"
                    End If
                End If
            Next

            ' Stored per user as "columnIndex|headerClass|sortExpression DIR", for example
            ' "3|gridHeaderSortDESC|amount DESC". fp_getGridSortOrder splits it back on "|".
            Dim key As String = "ProjectTransactionSortOrder|" + Session("gs_user_Id").ToString()
            Dim value As String = _sortColumn & "|" & ViewState("sortBy")
            gf_WriteSettings("", key, value)
            ' lf_FillInvoiceGrid applies ViewState("sortBy") to the table before binding.
            lf_FillInvoiceGrid()

            ' Re-sorting here happens only when the bound source is a DataView. Otherwise the sort
            ' that lf_FillInvoiceGrid already applied stands.
            Dim dvw As DataView = TryCast(projecttransactionGrd.DataSource, DataView)
            If dvw Is Nothing Then Exit Sub
            Dim dt As DataTable = dvw.ToTable()

            If dt IsNot Nothing Then
                Dim sortingView As New DataView(dt)
                sortingView.Sort = ViewState("sortBy")
                projecttransactionGrd.DataSource = sortingView.ToTable()
                projecttransactionGrd.DataBind()
            End If


        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Restores the user's saved sort and header class. With no setting, the default is
    ''' transaction_date ascending. A malformed value throws and is swallowed; any part set before
    ''' the failure stays.
    ''' </summary>
    Private Sub fp_getGridSortOrder()
        Try
            Dim _index As Integer
            Dim _appName As String = ""
            Dim _settingKey As String = "ProjectTransactionSortOrder|" + Session("gs_user_Id")
            Dim _sortOrder As String = gf_GetSettings(_appName, _settingKey, "", "String")
            If _sortOrder = "" Then
                ViewState("sortBy") = "transaction_date ASC"
            Else
                ViewState("sortBy") = _sortOrder.Split("|"c)(2)
                _index = _sortOrder.Split("|"c)(0)

                If projecttransactionGrd.Columns.Item(_index).HeaderStyle.CssClass.Contains("textalignright") Then

                    projecttransactionGrd.Columns(_index).HeaderStyle.CssClass = "textalignright " & _
                        _sortOrder.Split("|"c)(1)
                Else
                    projecttransactionGrd.Columns(_index).HeaderStyle.CssClass = _
                        _sortOrder.Split("|"c)(1)

                End If


            End If


        Catch ex As Exception

        End Try
    End Sub

#End Region

#Region "Specific Code"

#Region "Refund"

    ''' <summary>
    ''' Records a refund against the project's overpayment. It runs only when the amount to apply is
    ''' greater than zero and does not exceed the amount paid beyond what was invoiced.
    ''' </summary>
    Private Sub fp_RefundPayment()
        Dim amountToApply, _rdAmttApply As Decimal
        amountToApply = AOCulture.gf_ConvertAOCurrencyFormatedValueToSystemDecimalValue(hdnAmountToApply.Value)
        ' This is paid minus invoiced, the opposite sign of ldProjectBal. Example: paid 1200 and
        ' invoiced 1000 give 200 available. An amount of 150 passes the check; 250 fails, and
        ' nothing is saved.
        _rdAmttApply = Project.gf_ProjectTotalPaid(New Guid(Session("Pid").ToString), Session("gs_ol_client")) -
                       Project.gf_ProjectTotalInvoiced(New Guid(Session("Pid").ToString), Session("gs_ol_client"), True)

        Dim flag As Integer = IIf(IsNumeric(amountToApply) AndAlso amountToApply > 0 AndAlso amountToApply <= _rdAmttApply, 1, 0)
        If flag Then

            Dim dt As New DataTable
            Dim refund As New Transaction(Guid.Parse(Session("Pid").ToString), Guid.Parse(Session("clientid").ToString),
                                               Session("gs_ol_client"))

            refund.trans_id = Guid.NewGuid
            ' Tracing the numbers: with 200 available and 200 applied, the amount is -200. With
            ' 150 applied, it is -(200-150) = -50.
            refund.amount = If(_rdAmttApply - amountToApply = 0.0, Convert.ToDecimal(amountToApply * -1), Convert.ToDecimal((_rdAmttApply - amountToApply) * -1))
            refund.clc_retainer = 0.0
            refund.clc_credit = 0.0
            refund.clc_payment = 0.0
            refund.clc_transaction_type = "Refund"
            refund.notes = "Refund"
            ' clc_refund is the positive counterpart of amount, for example 50 when amount is -50.
            refund.clc_refund = refund.amount * -1
            refund.flag_payment = 0
            refund.flag_payment_to_retainer = 0
            refund.flag_credit = 0
            refund.flag_refund = 1
            refund.created_by_id = New Guid(Session("gs_user_id").ToString)
            refund.cl_client_id = 1
            refund.transaction_date = Now.Date
            refund.amounttoapply = amountToApply
            refund.flag_exported_to_accounting = 0
            refund.flag_retainer = 0
            refund.flag_payment_from_retainer = 0
            refund.create_date = Now.Date
            refund.Modify_date = Now.Date
            ' With 200 available: applying 150 gives -50, and applying the full 200 gives 0.
            refund.clc_account_balance = (_rdAmttApply - amountToApply) * -1

            ' tmp is declared without a type, so the member assignments below are resolved at run
            ' time against the TransactionItem it holds.
            Dim tmp
            tmp = New Object

            tmp = New TransactionItem


            tmp.ol_client_id = 1
            tmp.project_id = Guid.Parse(Session("Pid").ToString)
            tmp.trans_id = refund.trans_id
            tmp.trans_type = "Refund"
            tmp.tran_item_date = refund.transaction_date
            ' The item carries the amount applied (150 in the example), not the transaction
            ' amount.
            tmp.amount = amountToApply
            tmp._tProjectName = refund.clc_project_name
            tmp._tProjectnumber = refund.project_number
            tmp.created_by_id = New Guid(Session("gs_user_id").ToString)
            tmp.modify_date = DateTime.Now
            tmp.ol_client_id = 1
            tmp.notes = refund.notes
            tmp.create_date = DateTime.Now
            tmp.flag_refund = 1


            ' The item is added to the transaction before gf_save, so it is part of what gf_save
            ' receives.
            refund.TransactionItems.Add(tmp)
            refund.gf_save()

        End If
    End Sub

#End Region


    ''' <summary>
    ''' Stores the chosen invoice and cutoff dates as settings, generates an invoice for the cutoff
    ''' range, and then either reports a coded outcome or previews the result.
    ''' </summary>
    Protected Sub btnGenerateInvoice_Click(sender As Object, e As EventArgs) Handles btnContinue.Click
        Try

            'Invoice Date
            gf_WriteSettings("", "INVOICEDATE", AOCulture.gf_ConvertToSystemDate(hdninvoicedate.Value))
            'Cutt of End Date
            gf_WriteSettings("", "CUTOFENDDATE", AOCulture.gf_ConvertToSystemDate(hdncutofenddate.Value))
            'Cut off Start date
            If Not hdncutofstartdate.Value = "" Then
                gf_WriteSettings("", "CUTOFSTARTDATE", AOCulture.gf_ConvertToSystemDate(hdncutofstartdate.Value))
            Else
                ' A blank start date is stored as blank, not converted.
                gf_WriteSettings("", "CUTOFSTARTDATE", hdncutofstartdate.Value)
            End If


            ' Reloads the boxes from the settings just written, so the range below is read back
            ' from stored values.
            fp_fillDates()

            Dim _fdate, _tdate As Date

            ' A blank start falls back to 01/01/2000, and a blank end falls back to today.
            If cutofstartdateTxt.Text <> "" Then
                _fdate = AOCulture.gf_ConvertToSystemDate(cutofstartdateTxt.Text)
            Else
                _fdate = "01/01/2000"
            End If

            If cutofenddateTxt.Text <> "" Then
                _tdate = AOCulture.gf_ConvertToSystemDate(cutofenddateTxt.Text)
            Else
                _tdate = Today.Date
            End If

            Dim mes As String = Invoice.gf_GenerateInvoice(Session("Pid").ToString,
                                                                 Me,
                                                                 AOCulture.gf_ConvertToSystemDate(hdninvoicedate.Value),
                                                                 _fdate,
                                                                 _tdate,
                                                                 False,
                                                                 True,
                                                                 hdnPermitted.Value,
                                                                 hdnCustInvNo.Value)

            ' Results "4" to "7" are handled the same way. Each sets the client variable sDialog
            ' to its code, restores the Create Invoice state and stops.
            If mes = "4" Then
                Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "MyWin", "sDialog = 4;", True)
                lnkDeleteDraft.Visible = False
                lnkFinDraft.Visible = False
                lnkCreateInv.Visible = True
                Exit Sub
            ElseIf mes = "5" Then
                Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "MyWin", "sDialog = 5;", True)
                lnkDeleteDraft.Visible = False
                lnkFinDraft.Visible = False
                lnkCreateInv.Visible = True
                Exit Sub
            ElseIf mes = "6" Then
                Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "MyWin", "sDialog = 6;", True)
                lnkDeleteDraft.Visible = False
                lnkFinDraft.Visible = False
                lnkCreateInv.Visible = True
                Exit Sub
            ElseIf mes = "7" Then
                Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "MyWin", "sDialog = 7;", True)
                lnkDeleteDraft.Visible = False
                lnkFinDraft.Visible = False
                lnkCreateInv.Visible = True
                Exit Sub
            End If

            ' Any other non-empty result switches to the draft actions and goes to
            ' gf_PreviewInvoice as its first argument. hdnPermitted returns to "False" for the
            ' next generation. An empty result changes nothing.
            If mes <> "" Then
                lnkCreateInv.Visible = False
                lnkDeleteDraft.Visible = True
                lnkFinDraft.Visible = True

                Invoice.gf_PreviewInvoice(mes, False, "", False, False)
                hdnChkPreview.Value = ""
                hdnPermitted.Value = "False"
            End If


        Catch ex As Exception

        End Try
    End Sub

#Region "Draft"
    ''' <summary>
    ''' Finalizes the project's draft invoice. On success it copies the client-project balances to
    ''' the project, updates the billing color, and swaps the links back to Create Invoice.
    ''' </summary>
    Private Function fp_FinalizeDraft() As Boolean
        Dim _pid As Guid = (Guid.Parse(Session("pid")))
        Dim mes As String = Invoice.finalizeInvoice(_pid.ToString, "")

        ' The string result is compared as a Boolean. A failure keeps both draft links visible.
        If mes = True Then
            Dim dtClient As New DataTable
            dtClient = Project.gf_GetClientProjects(Guid.Parse(Session("clientid").ToString), 1, Session("pid").ToString)
            ' When no client-project row comes back, the balance update is skipped, but the
            ' billing color and links are still updated.
            If dtClient Is Nothing OrElse dtClient.Rows.Count <= 0 Then
            Else
                Dim prj As New Project
                prj.clc_project_retainer_balance = Decimal.Parse(dtClient.Rows(0)("clc_project_retainer_balance"))

                prj.clc_t_project_balance = Decimal.Parse(dtClient.Rows(0)("clc_t_project_balance"))

                ' The balances read from the first returned row are written both to that row's
                ' project and to the session project.
                prj.Update_project(Guid.Parse(dtClient.Rows(0)("project_id").ToString()), False)
                prj.Update_project(Guid.Parse(Session("pid")), False)

            End If

            Contact.gf_BillingColor(Session("clientid").ToString)
            lnkCreateInv.Visible = True
            lnkDeleteDraft.Visible = False
            lnkFinDraft.Visible = False
        Else
            lnkDeleteDraft.Visible = True
            lnkFinDraft.Visible = True
        End If

        ' Runs whether or not finalizing succeeded.
        fp_fillDates()
    End Function


    ''' <summary>
    ''' Deletes the project's draft invoice, if one exists.
    ''' </summary>
    Private Sub fp_deleteDraft()

        Dim dr As SqlDataReader
        Dim sql As String
        Dim sq As New SQLNative
        ' mes starts True. When no draft row is found, the links still switch back to Create
        ' Invoice.
        Dim mes As Boolean = True
        Try
            Dim _draftPid As Guid
            Guid.TryParse(Convert.ToString(Session("pid")), _draftPid)
            sql = "SELECT invoice_id, alt_invoice_number from invoice WHERE project_id = '" & _draftPid.ToString & "' AND flag_draft = 1"
            dr = sq.ExecuteSqlReader(sql)
            If dr.HasRows Then
                ' Only the first draft row found is deleted.
                dr.Read()

                mes = Invoice.deleteAnyInvoice(dr(0).ToString, Session("pid").ToString, Session("gs_ol_client").ToString, True)
            End If

            If mes Then
                lnkCreateInv.Visible = True
                lnkDeleteDraft.Visible = False
                lnkFinDraft.Visible = False
            End If

        Catch ex As Exception
        Finally
            dr.Close()
        End Try

        fp_fillDates()
    End Sub
#End Region


    ''' <summary>
    ''' Reads the stored invoice date and cutoff dates, formats them for display, and copies them
    ''' into both the hidden fields and the visible boxes. The next invoice number comes from
    ''' Invoice.invoiceNumber_increment(False).
    ''' </summary>
    Private Sub fp_fillDates()
        Dim _invoicedate, _cutoffdate, startdate As String

        _invoicedate = AOCulture.gf_ApplyDateFormat( _
                       gf_GetSettings("",
                       "INVOICEDATE",
                       "", "String"))

        _cutoffdate = AOCulture.gf_ApplyDateFormat( _
                      gf_GetSettings("",
                      "CUTOFENDDATE",
                      "", "String"))

        startdate = AOCulture.gf_ApplyDateFormat( _
                    gf_GetSettings("",
                    "CUTOFSTARTDATE",
                    "", "String"))

        hdncutofenddate.Value = _cutoffdate
        hdninvoicedate.Value = _invoicedate
        invoicedateTxt.Text = _invoicedate
        txtInvNum.Text = Invoice.invoiceNumber_increment(False)
        cutofenddateTxt.Text = _cutoffdate
        hdncutofstartdate.Value = startdate
        cutofstartdateTxt.Text = startdate
    End Sub
#End Region

    ''' <summary>
    ''' Binds the project's transaction items in the date range (the filter boxes), sorted as
    ''' chosen; the transactions shown are kept in Session("transID") for the list.
    ''' </summary>
    Private Sub lf_FillInvoiceGrid()
        ' An empty box means no bound (the list's own defaults).
        Dim onDate1, onDate2 As Date?
        ' An empty or unparsable box leaves its bound as Nothing. fdate and tdate only serve as
        ' TryParse targets.
        If transactionfromdateTxt.Text <> "" AndAlso Date.TryParse(AOCulture.gf_ConvertToSystemDate(transactionfromdateTxt.Text), fdate) Then onDate1 = fdate
        If transactiontodateTxt.Text <> "" AndAlso Date.TryParse(AOCulture.gf_ConvertToSystemDate(transactiontodateTxt.Text), tdate) Then onDate2 = tdate
        Dim dt As DataTable = Transaction.gf_GetProjectTransactions(New Guid(Session("Pid").ToString), CInt(Session("gs_ol_client")), onDate1, onDate2)
        If ViewState("sortBy") IsNot Nothing Then
            ' DefaultView.ToTable returns a new table in sorted order, so both paging and
            ' lf_settotal work on the sorted rows.
            dt.DefaultView.Sort = ViewState("sortBy").ToString
            dt = dt.DefaultView.ToTable
        End If
        ' Each id is wrapped in single quotes and duplicates are removed. The result covers every
        ' row, not just the shown page, ready to be joined into the IN list in
        ' lnkcmd_mylist_Click.
        Session("transID") = dt.AsEnumerable.Select(Function(r) "'" & r("trans_id").ToString & "'").Distinct.ToArray
        projecttransactionGrd.DataSource = dt
        projecttransactionGrd.DataBind()
    End Sub
End Class
End Namespace
