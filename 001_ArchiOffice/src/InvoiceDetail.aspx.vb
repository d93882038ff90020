Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System
Imports Microsoft.VisualBasic.DateAndTime
Imports System.Data
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic

''' <summary>
''' Shows one invoice in a popup window opened from another page: its header, amounts, retainer
''' totals and status flags. The user can save the title and message, set the paid and exported
''' flags, delete the invoice, or send the opener window to related lists. Page_Load fills the
''' controls only on the first request, reading the invoice id from the query string and keeping a
''' copy in ViewState. The click handlers mostly re-read the id from the query string, while lnkSave
''' uses the ViewState copy. All database calls use the connection held in Session("cnGlobal").
''' Navigation handlers either fill a shared search result set under a table name and then move the
''' opener, or move it directly, and then close this popup through client script.
''' </summary>
Public Class InvoiceDetail
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim dtInvoiceDetail As DataTable
        Dim dtProjectNumber As DataTable
        Dim mystring As String, camount As String
        Dim MyConnection As SqlConnection
        Dim Url As String
        Dim UrlCap As String, cap As String
        Dim pMode As String


        'Check if the current user session is valid
        If Session("ID") <> Session.SessionID Then
            ' Reached when Session("ID") no longer matches the current session id; Response.End
            ' stops the request after the timeout message, so none of the loading below runs.
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        'Provide Flavor and Mode info for JS
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        ' These hidden fields are registered on every request, postbacks included, so client
        ' script can always read the flavor and mode.
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        ' Everything in this block runs only on the first request; on postbacks the controls keep
        ' the values set here, and doneBtn_Click reads the check boxes from that state.
        If Not Page.IsPostBack Then
            If Session("ProjectSec") Is Nothing Then
                ' The project security array is fetched once per session and cached; later loads
                ' reuse the cached copy.
                Session("ProjectSec") = LorleNia.Security.gf_getSecurity(LorleNia.Security.SecModules.Projects)
            End If
            If Not Me.Page.Request.QueryString("RQF") Is Nothing Then
                hdnRequestFrom.Value = Me.Page.Request.QueryString("RQF")
            End If
            ' Entry 73 of the cached security array decides hdnDelInvoice: the text "0" gives "0",
            ' and any other value gives "1", for client script to read.
            If (Session("ProjectSec")(73) = "0") Then
                hdnDelInvoice.Value = "0"
            Else
                hdnDelInvoice.Value = "1"
            End If

            Dim objInvoice As New Invoice
            Dim dtInvoice As New DataTable
            ' The id is kept in ViewState for lnkSave_Click; the Guid constructor throws if
            ' InvoiceID is missing or is not a valid GUID, so the page cannot load without a
            ' proper id.
            Me.ViewState("Invoice_id") = Me.Page.Request.QueryString("InvoiceID")
            Dim myInvoiceId As Guid = New Guid(Me.Page.Request.QueryString("InvoiceID"))
            objInvoice = Invoice.gf_GetInvoiceDetail(myInvoiceId)

            ' Joins the invoice's project to its contact to get the project number, name and
            ' client name; only the first row is displayed.
            mystring = "SELECT DISTINCT P.project_number, project_name, contact_name FROM project P INNER JOIN invoice I ON P.project_id = I.project_id INNER JOIN contact C ON P.contact_id = C.contact_id "
            mystring += "WHERE P.project_id = '" & objInvoice.project_id.ToString & "'"
            MyConnection = Session("cnGlobal")
            dtProjectNumber = gf_GetDataTable2(MyConnection, mystring)

            txtMsg.Text = objInvoice.invoice_system_message
            txtTitle.Text = objInvoice.invoice_title

            invoicenoLbl.Text = objInvoice.invoice_number
            invoicenoTxt.Text = objInvoice.invoice_number
            inviceDatetxt.Text = objInvoice.invoice_date

            If (Not dtProjectNumber Is Nothing) AndAlso (dtProjectNumber.Rows.Count > 0) Then
                projectnoTxt.Text = dtProjectNumber.Rows(0)("project_number").ToString
                projectname.Text = dtProjectNumber.Rows(0)("project_name").ToString()
                cleintTxt.Text = dtProjectNumber.Rows(0)("contact_name").ToString()
            End If

            invoicemethodTxt.Text = objInvoice.invoice_method
            invoiceTerm.Text = objInvoice.TermDays
            remitdateTxt.Text = objInvoice.remit_date
            capfeeTxt.Text = objInvoice.cap_amount
            ' Appending "" turns a Nothing amount into an empty string instead of failing on
            ' assignment.
            nocapfeeTxt.Text = objInvoice.no_cap_amount & ""
            ' A missing expense amount, or a missing markup amount below, is shown as 0 rather
            ' than left blank.
            If objInvoice.expense_amount IsNot Nothing Then
                reimbursableTxt.Text = objInvoice.expense_amount
            Else
                reimbursableTxt.Text = 0
            End If

            If objInvoice.expense_markup_amount IsNot Nothing Then
                reimbursablesmarkupTxt.Text = objInvoice.expense_markup_amount
            Else
                reimbursablesmarkupTxt.Text = 0
            End If
            If objInvoice.clc_total_adjustment IsNot Nothing Then
                totaladjustmentTXt.Text = objInvoice.clc_total_adjustment
            End If
            intrestTxt.Text = objInvoice.interest

            taxamount2Txt.Text = objInvoice.tax_amount2
            taxamount1Txt.Text = objInvoice.tax_amount1
            invoiceamountTxt.Text = objInvoice.invoice_amount
            ' Paid amount, payment received, credit payment and refund are displayed negated, so a
            ' stored paid value of 250 shows as -250; payment from retainer is shown with its
            ' stored sign.
            If (objInvoice.invoice_paid IsNot Nothing AndAlso IsNumeric(objInvoice.invoice_paid)) Then
                paidamountTxt.Text = CStr(-1 * objInvoice.invoice_paid)
            End If
            balancedueTxt.Text = objInvoice.invoice_remaining
            invoiceamountTxt1.Text = objInvoice.invoice_amount
            previousbalanceTxt.Text = objInvoice.previous_balance
            If (objInvoice.payment_received IsNot Nothing AndAlso IsNumeric(objInvoice.payment_received)) Then
                paymentreceivedTxt.Text = CStr(-1 * objInvoice.payment_received)
            End If
            If (objInvoice.retainer_payment_from IsNot Nothing AndAlso IsNumeric(objInvoice.retainer_payment_from)) Then
                paymentfromretainerTxt1.Text = objInvoice.retainer_payment_from
            End If
            If (objInvoice.credit_payment IsNot Nothing AndAlso IsNumeric(objInvoice.credit_payment)) Then
                creditpaymentTxt.Text = CStr(-1 * objInvoice.credit_payment)
            End If
            If (objInvoice.refund_amount IsNot Nothing AndAlso IsNumeric(objInvoice.refund_amount)) Then
                refundamountTxt.Text = CStr(-1 * objInvoice.refund_amount)
            End If
            ' The account balance is computed when any of the listed boxes holds a number. cap is
            ' a String: each += converts through a number and stores the text back. Example:
            ' invoice 1000, previous balance 200, payment received stored as 250 (shown -250) and
            ' retainer payment 100 give 1000 + 200 - 250 - 100 = 850.
            If (IsNumeric(invoiceamountTxt.Text) = True) Or (IsNumeric(invoiceamountTxt.Text) = True) Or (IsNumeric(paymentreceivedTxt.Text) = True) Or (IsNumeric(paymentfromretainerTxt1.Text) = True) Or (IsNumeric(creditpaymentTxt.Text) = True) Or (IsNumeric(refundamountTxt.Text) = True) Then
                cap = 0
                If IsNumeric(invoiceamountTxt.Text) Then
                    cap = invoiceamountTxt.Text
                End If
                If IsNumeric(previousbalanceTxt.Text) Then
                    cap += Val(previousbalanceTxt.Text)
                End If
                If IsNumeric(paymentreceivedTxt.Text) Then
                    cap += Val(paymentreceivedTxt.Text)
                End If
                If IsNumeric(paymentfromretainerTxt1.Text) Then
                    cap -= Val(paymentfromretainerTxt1.Text)
                End If
                If IsNumeric(creditpaymentTxt.Text) Then
                    cap -= Val(creditpaymentTxt.Text)
                End If
                If IsNumeric(refundamountTxt.Text) Then
                    cap += Val(refundamountTxt.Text)
                End If
                accountbalanceTxt.Text = cap
            End If
            Dim dtRetainer As New DataTable
            ' Reads the retainer columns for every invoice of the same project, not just this one,
            ' so the retainer boxes show project-wide totals.
            mystring = "SELECT retainer_payment_to, retainer_payment_from, retainer_refund FROM invoice WHERE project_id = '" & objInvoice.project_id.ToString & "'"
            MyConnection = Session("cnGlobal")
            dtRetainer = gf_GetDataTable2(MyConnection, mystring)
            If (Not dtRetainer Is Nothing) AndAlso (dtRetainer.Rows.Count > 0) Then
                ' Compute skips NULL rows; when no row qualifies, SUM returns DBNull, whose
                ' ToString is empty, so the retainer balance block below leaves that box out.
                paymenttoretainerTxt.Text = dtRetainer.Compute("SUM(retainer_payment_to)", "retainer_payment_to IS NOT NULL").ToString
                ' The sum of payments taken from the retainer is negated, so the retainer balance
                ' below works out as paid in minus taken out plus refunds.
                paymentfromretainerTxt.Text = CStr(dtRetainer.Compute("SUM(retainer_payment_from)", "retainer_payment_from IS NOT NULL") * -1)
                retainerrefundTxt.Text = dtRetainer.Compute("SUM(retainer_refund)", "retainer_refund IS NOT NULL").ToString
            End If
            ' Example: 500 paid into the retainer and 200 taken out (shown -200) with no refund
            ' give a retainer balance of 300.
            If (IsNumeric(paymenttoretainerTxt.Text) = True) Or (IsNumeric(paymentfromretainerTxt.Text) = True) Or (IsNumeric(retainerrefundTxt.Text) = True) Then
                cap = 0
                If IsNumeric(paymenttoretainerTxt.Text) Then
                    cap = paymenttoretainerTxt.Text
                End If
                If IsNumeric(paymentfromretainerTxt.Text) Then
                    cap += Val(paymentfromretainerTxt.Text)
                End If
                If IsNumeric(retainerrefundTxt.Text) Then
                    cap += Val(retainerrefundTxt.Text)
                End If
                retainerbalanceTXt.Text = cap
            End If
            filenameTxt.Text = objInvoice.invoice_filename
            ' Appending "" lets a Nothing flag compare as an empty string, so only the exact text
            ' "1" ticks the box; the exported flag below works the same way.
            If (objInvoice.flag_finalized & "") = "1" Then
                finalizedChk.Checked = True
            End If

            If (objInvoice.flag_accounting_export & "") = "1" Then
                exportedChk.Checked = True
            End If

            ' A fully paid invoice shows 0 outstanding days; any other invoice asks the database
            ' for the days since its invoice date.
            If IsNumeric(objInvoice.flag_fully_paid) AndAlso objInvoice.flag_fully_paid = 1 Then
                fullypaidChk.Checked = True
                outstandingforTxt.Text = 0
            Else
                outstandingforTxt.Text = fp_CalculateOutstandingDays(Page.Request.QueryString("InvoiceID").ToString)
            End If

            ' In VB, comparing to Nothing with = is also true for an empty string. In that case
            ' the project id and number are taken from the on-demand session keys, and the project
            ' name is looked up from the id.
            If Session("pnum") = Nothing Then
                Session("pid") = Session("pidondemand")
                Session("pnum") = Session("pnumber")
                mystring = "SELECT project_name FROM project WHERE project_id='" & Session("pid") & "'"
                Session("pname") = mdlData.gf_ExecuteQueryScalar(mystring, Session("cnGlobal"))
            End If

            ' The link replaces the top frame of the opener with the project's billing tab and
            ' closes this popup; pnum and pname must already be set, because ToString is called on
            ' them.
            If Not Session("pid") Is Nothing Then
                Url = "../Project/ProjectDetailView.aspx?pid=" & Session("pid").ToString & "&pnum=" &
                Session("pnum").ToString & "&pname=" & Session("pname").ToString & "&Page=Project&_setTab=ProjectBilling&FromInvoice=true"
                projectnoLnk.Attributes.Add("onclick", "javascript:window.opener.parent.parent.location='" & Url & "'; window.close();")
            End If
            ' The contact id is found by matching the session's client name against contact_name,
            ' with single quotes doubled; if nothing matches, the URL ends with an empty
            ' ContactId.
            Url = "../Contact/ContactEdit.aspx?Page=Contact&ContactId=" & mdlData.gf_ExecuteQueryScalar("select distinct contact_id from contact where contact_name='" & Replace(Session("clientname") & "", "'", "''") & "';", Session("cnGlobal")) & ""
            clinetLnl.Attributes.Add("onclick", "javascript:window.opener.parent.parent.location='" & Url & "';window.close();")

            ' Each of the cap, no-cap and expense links follows the same ladder. With no amount it
            ' shows an alert. Without the view_all permission, and then without view_hours_all, it
            ' shows a prompt naming the missing permission. Otherwise it opens the slip list
            ' filtered by a flag, here C, and closes the popup.
            If (objInvoice.cap_amount > 0) Then
                If Not LorleNia.Security.gf_GetOneSecurity(LorleNia.Security.SecModules.TimeExpense, "view_all") Then
                    Me.capfeeChk.Attributes.Add("onclick", "return fp_IntializePrompt('TESec','View Slips (others)','true');")
                Else
                    If Not LorleNia.Security.gf_GetOneSecurity(LorleNia.Security.SecModules.TimeExpense, "view_hours_all") Then
                        Me.capfeeChk.Attributes.Add("onclick", "return fp_IntializePrompt('TESec','View Hours (others)','true');")
                    Else
                        UrlCap = "../TimeExpense/TEList.aspx?Page=Time" & "&requestFromInvoice=true&flag=C&invid=" & Request.QueryString("InvoiceID") & ""
                        Me.capfeeChk.Attributes.Add("onclick", "javascript:window.opener.parent.parent.location='" & UrlCap & "';window.close();")
                    End If
                End If
            Else
                Me.capfeeChk.Attributes.Add("onclick", "alert('Cap Slips do not exist for this Invoice.');")
            End If

            ' Same ladder as the cap link, using flag N for slips not under the cap.
            If (objInvoice.no_cap_amount > 0) Then
                If Not LorleNia.Security.gf_GetOneSecurity(LorleNia.Security.SecModules.TimeExpense, "view_all") Then
                    nocapfeeLnk.Attributes.Add("onclick", "return fp_IntializePrompt('TESec','View Slips (others)','true');")
                Else
                    If Not LorleNia.Security.gf_GetOneSecurity(LorleNia.Security.SecModules.TimeExpense, "view_hours_all") Then
                        nocapfeeLnk.Attributes.Add("onclick", "return fp_IntializePrompt('TESec','View Hours (others)','true');")
                    Else
                        UrlCap = "../TimeExpense/TEList.aspx?Page=Time" & "&requestFromInvoice=true&flag=N&invid=" & Request.QueryString("InvoiceID") & ""
                        Me.nocapfeeLnk.Attributes.Add("onclick", "javascript:window.opener.parent.parent.location='" & UrlCap & "';window.close();")
                    End If
                End If
            Else
                Me.nocapfeeLnk.Attributes.Add("onclick", "alert('No Cap Slips do not exist for this Invoice.');")
            End If

            ' Same ladder again, using flag R for reimbursable expense slips.
            If (objInvoice.expense_amount > 0) Then
                If Not LorleNia.Security.gf_GetOneSecurity(LorleNia.Security.SecModules.TimeExpense, "view_all") Then
                    Me.reimbursableLnk.Attributes.Add("onclick", " return fp_IntializePrompt('TESec','View Slips (others)','true');")
                Else
                    If Not LorleNia.Security.gf_GetOneSecurity(LorleNia.Security.SecModules.TimeExpense, "view_hours_all") Then
                        Me.reimbursableLnk.Attributes.Add("onclick", " return fp_IntializePrompt('TESec','View Hours (others)','true');")
                    Else
                        UrlCap = "../TimeExpense/TEList.aspx?Page=Time" & "&requestFromInvoice=true&flag=R&invid=" & Request.QueryString("InvoiceID") & ""
                        Me.reimbursableLnk.Attributes.Add("onclick", "javascript:window.opener.parent.parent.location='" & UrlCap & "';window.close();")
                    End If
                End If
            Else
                Me.reimbursableLnk.Attributes.Add("onclick", "alert('Expense Slips do not exist for this Invoice.');")
            End If

        End If
        ' Runs on every request, including postbacks, so the client always receives the date and
        ' currency settings.
        AOCulture.gf_AddDateFormatAndCurrencyInfo(Me)
    End Sub

    ''' <summary>
    ''' The day count is calculated on the database server with DATEDIFF against its current time,
    ''' so an invoice dated 30 days ago returns 30. Any exception is swallowed, and the function
    ''' then returns the Integer default of 0.
    ''' </summary>
    Private Function fp_CalculateOutstandingDays(ByVal pInvId As String) As Integer
        Try
            Dim myConn As SqlConnection = Session("cnGlobal")
            Dim mystring = "SELECT  DATEDIFF(day, invoice_date, SYSDATETIME()) AS NumberOfDays " & _
                           "FROM invoice " & _
                           "WHERE invoice_id = '" & Replace(pInvId, "'", "''") & "'"
            Return mdlData.gf_ExecuteQueryScalar(mystring, myConn)
        Catch
        End Try
    End Function

    Protected Sub invoicesBtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles invoicesBtn.Click

        ' The preview has to run before the session flag is checked, because this call can set
        ' AbortTemplateLoad when the user cancels the password prompt.
        Invoice.gf_PreviewInvoice(invoicenoTxt.Text, False, "", False, False)
        'this need to be added so the report not be loaded to the browser 
        'when user cancel the password prompt
        If Session("AbortTemplateLoad") = True Then
            ' The flag is reset here so the next preview is not blocked by an earlier
            ' cancellation.
            Session("AbortTemplateLoad") = False
            Exit Sub
        End If

        ' Opens the report center in a new browser window to show the preview prepared above.
        Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectOptions), "MyWin", "<script language=Javascript>window.open('../Main/ReportCenter.aspx?LoadApp=CONTEXTREPORT&SessionName=""','Test','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');</script>")

    End Sub

    ''' <summary>
    ''' Deletes the invoice, then decides how to refresh the window that opened this popup, based on
    ''' the sCaller query value.
    ''' </summary>
    Protected Sub LnkDel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles LnkDel.Click

        Dim mystring As String = ""
        Dim pid As String = ""

        mystring = "SELECT project_id FROM invoice I WHERE invoice_id = '" & Replace(Me.Page.Request.QueryString("InvoiceID").ToString, "'", "''") & "'"
        ' Looks up the invoice's project first; an empty or Nothing result (Nothing = String.Empty
        ' is true in VB) means no such invoice, and nothing is deleted.
        pid = mdlData.gf_ExecuteQueryScalar(mystring, Session("cnGlobal"))

        If pid = String.Empty Then
        Else
            ' If the delete returns False, no script is registered and the popup stays open.
            If (InvoiceDAL.gf_DeleteInvoice(Me.Page.Request.QueryString("InvoiceID").ToString, pid) = True) Then

                ' With INVLIST the opener's gf_ReloadMe receives the deleted id. With CONTACT the
                ' opener simply reloads itself. Any other caller is sent to the project invoices
                ' page.
                If (Not Request.QueryString("sCaller") = Nothing) AndAlso (Request.QueryString("sCaller") = "INVLIST") Then
                    ClientScript.RegisterStartupScript(Me.GetType(), _
                        "ClosePage", "window.close(); parent.window.opener.gf_ReloadMe('" & System.Web.HttpUtility.JavaScriptStringEncode(Me.Page.Request.QueryString("InvoiceID").ToString) & "');", True)
                ElseIf (Not Request.QueryString("sCaller") = Nothing) AndAlso (Request.QueryString("sCaller") = "CONTACT") Then
                    ClientScript.RegisterStartupScript(Me.GetType(), _
                        "ClosePage", "window.close(); parent.window.opener.document.location=parent.window.opener.document.location;", True)
                Else
                    ClientScript.RegisterStartupScript(Me.GetType(), _
                        "ClosePage", "window.close(); parent.window.opener.document.location='../Billing/ProjectInvoices.aspx';", True)
                End If

            End If
        End If
    End Sub


    ''' <summary>
    ''' PreRender comes after Page_Load and the click handlers, so the raw values set earlier are
    ''' formatted as dates and currency just before output, on every request.
    ''' </summary>
    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        AOCulture.gf_ApplyFormat(AOCulture.Format.Date, inviceDatetxt, remitdateTxt)
        AOCulture.gf_ApplyFormat(AOCulture.Format.Currency, capfeeTxt, _
                       nocapfeeTxt, reimbursableTxt, reimbursablesmarkupTxt, _
                       totaladjustmentTXt, intrestTxt, taxamount1Txt, taxamount2Txt, invoiceamountTxt1, _
                       paidamountTxt, balancedueTxt, invoiceamountTxt, previousbalanceTxt, _
                       paymentreceivedTxt, paymentfromretainerTxt1, creditpaymentTxt, refundamountTxt, _
                       accountbalanceTxt, paymenttoretainerTxt, paymentfromretainerTxt, retainerrefundTxt, retainerbalanceTXt)
    End Sub

    ''' <summary>
    ''' Loads this invoice's transactions into the shared result set and sends the opener to the
    ''' transaction list; a result with zero rows shows the 'notransaction' prompt instead.
    ''' </summary>
    Private Sub transactionBtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles transactionBtn.Click
        Dim dtTransaction As DataTable
        Dim SQLString As String
        Dim UrlSearch As String = "../ListForms/TransactionList.aspx?Page=Billing&requestFromSearch=true&requestFromInvoiceDetail=true&&PTList=true&Page=Billing&pid=" & Session("pid")
        Dim cnString As SqlConnection
        ' The contact, return page and invoice id are passed on only when all three are present in
        ' the query string.
        If (Not Request.QueryString("Contact_id") Is Nothing) AndAlso (Not Request.QueryString("ReturnPage") Is Nothing) AndAlso (Not Request.QueryString("InvoiceID") Is Nothing) Then
            UrlSearch = UrlSearch + "&Contact_Id=" + System.Web.HttpUtility.UrlEncode(Request.QueryString("Contact_id")) + "&ReturnPage=" + System.Web.HttpUtility.UrlEncode(Request.QueryString("ReturnPage")) + "&InvoiceID=" + System.Web.HttpUtility.UrlEncode(Request.QueryString("InvoiceID"))
        End If

        SQLString = TransactionListf.gs_SQL + " transaction_table " + TransactionListf.gs_JoinClaus + " WHERE "
        SQLString = SQLString + "transaction_items.invoice_id = '" & Replace(Me.Page.Request.QueryString("InvoiceID"), "'", "''") & "'"
        cnString = Context.Session("cnGlobal")
        dtTransaction = gf_GetDataTable2(cnString, SQLString)

        If (Not dtTransaction Is Nothing) AndAlso (dtTransaction.Rows.Count = 0) Then
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "refresh", "fp_IntializePrompt('notransaction');", True)
        Else
            SearchedResultSet.FillSearchedResultSet(Me, "transaction_table", dtTransaction)
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "refresh", "javascript:window.opener.parent.parent.location='" & _
            System.Web.HttpUtility.JavaScriptStringEncode(UrlSearch) & "'; window.close();", True)
        End If

    End Sub

    Private Sub slipsBtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles slipsBtn.Click
        Dim dtSlip As DataTable
        Dim msgText As String = String.Empty
        Dim SQLString As String, UrlSearch As String
        Dim cnString As SqlConnection

        ' The permissions are checked before any query runs; msgText names the first missing
        ' permission, and a non-empty message stops the handler after showing the prompt.
        If Not LorleNia.Security.gf_GetOneSecurity(LorleNia.Security.SecModules.TimeExpense, "view_all") Then
            msgText = "View Slips (others)"
        Else
            If Not LorleNia.Security.gf_GetOneSecurity(LorleNia.Security.SecModules.TimeExpense, "view_hours_all") Then
                msgText = "View Hours (others)"
            End If
        End If

        If Not String.IsNullOrEmpty(msgText) Then
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "refresh", "fp_IntializePrompt('TESec','" & msgText & "');", True)
            Exit Sub
        End If
        UrlSearch = "../TimeExpense/TEList.aspx?Page=Time&requestFromSearch=true"
        dtSlip = New DataTable

        SQLString = TEList.gs_SQL + " time_expense " + TEList.gs_JoinSQL + " WHERE "
        SQLString += "invoice_id = '" & Replace(Me.Page.Request.QueryString("InvoiceID"), "'", "''") & "'"
        cnString = Context.Session("cnGlobal")
        dtSlip = gf_GetDataTable2(cnString, SQLString)

        ' A missing or empty slip table shows the 'noslips' prompt and leaves the opener where it
        ' is.
        If (dtSlip Is Nothing) OrElse (dtSlip.Rows.Count = 0) Then
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "refresh", "fp_IntializePrompt('noslips');", True)
            Exit Sub
        End If

        ' The slip rows are stored under "Time_Expense" before the opener moves, so the list page
        ' can read them when it loads.
        SearchedResultSet.FillSearchedResultSet(Me, "Time_Expense", dtSlip)
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "refresh", "javascript:window.opener.parent.parent.location='" & UrlSearch & "'; window.close();", True)


    End Sub

    Private Sub projectnoLnk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles projectnoLnk.Click
    End Sub
    ''' <summary>
    ''' Saves the fully paid and exported check boxes and then calls the client closeMe function.
    ''' </summary>
    Private Sub doneBtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles doneBtn.Click

        Dim mystring As String = ""
        Dim cnString As SqlConnection
        ' In VB, True converts to -1, so -1 * Checked gives 1 for a ticked box and 0 for a cleared
        ' one.
        mystring = "UPDATE invoice SET flag_fully_paid = " & CInt(-1 * fullypaidChk.Checked)
        mystring += ", flag_accounting_export = " & CInt(-1 * exportedChk.Checked)
        mystring += "WHERE invoice_id = '" & Replace(Me.Page.Request.QueryString("InvoiceID").ToString, "'", "''") & "'"
        cnString = Context.Session("cnGlobal")
        gf_ExecuteQuery(cnString, mystring)

        ClientScript.RegisterStartupScript(Me.Page.GetType(), "close", "<script>closeMe();</script>")

    End Sub

    ''' <summary>
    ''' Lists every invoice of the same project: the project comes from this invoice, and when that
    ''' lookup is empty it falls back to Session("pid").
    ''' </summary>
    Private Sub lnklist_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnklist.Click
        Dim dtInvoice As DataTable
        Dim UrlSearch As String = "../ListForms/InvoiceList.aspx?Page=Billing&requestFromSearch=true"
        Dim SQLString As String, cnString As SqlConnection
        Dim ScriptAdd As String
        dtInvoice = New DataTable

        ' ReturnPage, and Contact_Id below, are appended only when they are not already in the
        ' URL, so neither appears twice.
        If (Not Request.QueryString("ReturnPage") Is Nothing) And (Not Request.QueryString("ReturnPage") = String.Empty) Then
            If (UrlSearch.IndexOf("ReturnPage") = -1) Then
                UrlSearch = UrlSearch & "&ReturnPage=" & System.Web.HttpUtility.UrlEncode(Request.QueryString("ReturnPage"))
            End If
        End If
        Dim pid As String = ""
        pid = mdlData.gf_ExecuteQueryScalar("SELECT Project_Id  FROM Invoice where Invoice_id='" + Replace(Request.QueryString("InvoiceID"), "'", "''") + "'", Context.Session("cnGlobal")) & ""
        If pid <> "" Then
            SQLString = InvoiceList.gs_SQL + " invoice " + InvoiceList.gs_JoinClaus + " WHERE invoice.project_id = '" & pid & "'"
        Else
            SQLString = InvoiceList.gs_SQL + " invoice " + InvoiceList.gs_JoinClaus + " WHERE invoice.project_id = '" & Session("pid") & "'"
        End If
        If Not Request.QueryString("Contact_Id") Is Nothing Then
            If (UrlSearch.IndexOf("Contact_Id") = -1) Then
                UrlSearch = UrlSearch & "&Contact_Id=" & System.Web.HttpUtility.UrlEncode(Request.QueryString("Contact_Id"))
            End If
        End If
        cnString = Context.Session("cnGlobal")
        dtInvoice = gf_GetDataTable2(cnString, SQLString)
        ' The script is built only when the query returned a table; otherwise the popup stays open
        ' and nothing changes.
        If Not dtInvoice Is Nothing Then
            UrlSearch = System.Web.HttpUtility.JavaScriptStringEncode(UrlSearch)
            ScriptAdd = "javascript:window.opener.parent.parent.location='" & UrlSearch & "'; window.close();"
            SearchedResultSet.FillSearchedResultSet(Me, "invoice", dtInvoice)
            ' In HOST mode, the RQF value saved in Page_Load chooses how far up the opener to
            ' navigate. CONTACT targets the opener's parent, LIST targets the opener itself, and
            ' anything else keeps the default two levels up.
            If System.Web.HttpContext.Current.Session("Mode") = "HOST" Then
                If hdnRequestFrom.Value = "CONTACT" Then
                    ScriptAdd = "javascript:window.opener.parent.location='" & UrlSearch & "'; window.close();"
                ElseIf hdnRequestFrom.Value = "LIST" Then
                    ScriptAdd = "javascript:window.opener.location='" & UrlSearch & "'; window.close();"
                End If
            End If
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "refresh", ScriptAdd, True)
        End If
    End Sub
    ''' <summary>
    ''' Sends the opener to the billing search page, choosing requestFrom and cancel targets from
    ''' ReturnPage.
    ''' </summary>
    Private Sub A2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles A2.Click
        Dim UrlSearch As String = "../Search/BillingSearch.aspx?Page=Billing&requestFromSearch=true"
        ' An unrecognized ReturnPage keeps the default search URL. None of the mapped URLs contain
        ' ReturnPage, so the original value is always appended at the end.
        If (Not Request.QueryString("ReturnPage") Is Nothing) And (Not Request.QueryString("ReturnPage") = String.Empty) Then
            If (Request.QueryString("ReturnPage") = "Project_Invoices") Then
                UrlSearch = "../Search/BillingSearch.aspx?Page=Billing" & "&requestFrom=../Project/ProjectDetailView.aspx&cancel=billingTab^^Invoices&headerPage=Project"
            ElseIf (Request.QueryString("ReturnPage") = "Project_Options") Then
                UrlSearch = "../Search/BillingSearch.aspx?Page=Billing" & "&requestFrom=../Project/ProjectDetailView.aspx&cancel=billingTab^^Options&headerPage=Project"
            ElseIf (Request.QueryString("ReturnPage") = "Contact_Invoices") Then
                UrlSearch = "../Search/BillingSearch.aspx?Page=Billing" & "&requestFrom=../Contact/ContactEdit.aspx&cancel=Contact_Invoice.aspx&headerPage=Contact"
            ElseIf (Request.QueryString("ReturnPage") = "Billing_Outstanding") Then
                UrlSearch = "../Search/BillingSearch.aspx?Page=Billing" & "&requestFrom=../Billing/Billing.aspx&SelTab=Outstanding&headerPage=Billing"
            ElseIf (Request.QueryString("ReturnPage") = "Billing_History") Then
                UrlSearch = "../Search/BillingSearch.aspx?Page=Billing" & "&requestFrom=../Billing/Billing.aspx&SelTab=History&headerPage=Billing"
            ElseIf (Request.QueryString("ReturnPage") = "Billing_Drafts") Then
                UrlSearch = "../Search/BillingSearch.aspx?Page=Billing" & "&requestFrom=../Billing/Billing.aspx&SelTab=Drafts&headerPage=Billing"
            End If
            If (UrlSearch.IndexOf("ReturnPage") = -1) Then
                UrlSearch = UrlSearch & "&ReturnPage=" & System.Web.HttpUtility.UrlEncode(Request.QueryString("ReturnPage"))
            End If
        End If
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "refresh", "javascript:window.opener.parent.parent.location='" & _
        System.Web.HttpUtility.JavaScriptStringEncode(UrlSearch) & "'; window.close();", True)
    End Sub

    ''' <summary>
    ''' Saves the title and system message as Unicode literals, after gf_CleanString, using the
    ''' invoice id kept in ViewState by the first load.
    ''' </summary>
    Private Sub lnkSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkSave.Click
        Dim sCommand As New SqlCommand
        Dim SqlString As String

        Try
            SqlString = "UPDATE invoice SET invoice_system_message = N'" &
                            gf_CleanString(txtMsg.Text) &
                              "', invoice_title = N'" &
                              gf_CleanString(txtTitle.Text) &
                              "' WHERE invoice_id = '" & Me.ViewState("Invoice_id") & "'"
            sCommand.Connection = CType(Session("cnGlobal"), SqlConnection)
            sCommand.CommandText = SqlString
            sCommand.ExecuteNonQuery()
        Catch ex As Exception
        End Try
    End Sub

End Class
