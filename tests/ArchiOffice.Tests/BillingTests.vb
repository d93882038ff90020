Imports System.Text.RegularExpressions

''' <summary>
''' The billing pages over HTTP: slips billed into a draft (Billing_Projects, ProjectSummary), the
''' draft finalized or deleted (Billing_Drafts, ProjectOptions), payments, credits, retainers and
''' refunds (TransactionDetail and its invoice list, ProjectTransaction), and what follows them
''' (Billing_Outstanding, Billing_History, the receivables chart, the searches).
''' </summary>
<Collection("WebApp")>
Public Class BillingTests
    Private ReadOnly _f As WebAppFixture
    Private Shared ReadOnly SlipUser As Guid = Guid.NewGuid(), SlipContact As Guid = Guid.NewGuid()

    Public Sub New(f As WebAppFixture)
        _f = f
        ' The user whose slips are billed (a user has a contact card).
        _f.Scalar("INSERT INTO contact (contact_id, contact_name) SELECT @p0, 'Bea Biller' WHERE NOT EXISTS (SELECT 1 FROM contact WHERE contact_id = @p0)", SlipContact)
        _f.Scalar("INSERT INTO user_table (user_id, user_logon, contact_id, is_active, ol_client_id) SELECT @p0, 'bbiller', @p1, 1, 1 WHERE NOT EXISTS (SELECT 1 FROM user_table WHERE user_id = @p0)", SlipUser, SlipContact)
    End Sub

    ''' <summary>
    ''' A billable hourly project of a new client, with its billing options (as a new project gets
    ''' them) and completed, chargeable time slips of the given amounts.
    ''' </summary>
    Private Function NewProject(ByVal number As String, ByVal template As Boolean, ParamArray amounts As Decimal()) As Guid
        Dim project As Guid = Guid.NewGuid(), client As Guid = Guid.NewGuid(), jobCode As Guid = Guid.NewGuid()
        _f.Scalar("INSERT INTO contact (contact_id, contact_name) VALUES (@p0, @p1)", client, "Client of " & number)
        _f.Scalar("INSERT INTO project (project_id, project_number, project_name, status, contact_id, project_type_display, ol_client_id) VALUES (@p0, @p1, @p2, 'Active', @p3, 'Billable', 1)", project, number, "Project " & number, client)
        _f.Scalar("INSERT INTO project_job_code (project_job_code_id, project_id, job_code_name, ol_client_id, flag_cap) VALUES (@p0, @p1, 'Design', 1, 0)", jobCode, project)
        _f.Scalar("INSERT INTO project_bill (project_bill_id, project_id, ol_client_id, invoice_method, flag_invoice_time, flag_invoice_exp, invoice_report, invoice_balance_due, flag_show_retainer, " &
                  "expense_markup_by, expense_markup_amount, adjustment_type, adjustment_by, adjustment_apply_to, adjustment_amount, flag_cap, hourly_cap_amount) " &
                  "VALUES (NEWID(), @p0, 1, 'Hourly Rate', 1, 1, @p1, 1, 0, 1, 0, 0, 0, 0, 0, 0, 0)",
                  project, If(template, CObj(New Guid("c0a1e5b2-7d4e-4f0a-9a51-3e2b8f6d1a03")), DBNull.Value))
        For i As Integer = 0 To amounts.Length - 1
            _f.Scalar("INSERT INTO time_expense (time_expense_id, project_id, user_id, job_code_id, slip_date, slip_type_id, hours, bill_rate, total, invoiced_amount, charge_status_id, completion_image, ol_client_id) " &
                      "VALUES (NEWID(), @p0, @p1, @p2, @p3, 1, @p4, 100, @p5, @p5, 1, '../AO_Images/slip_complete.png', 1)",
                      project, SlipUser, jobCode, Date.Today.AddDays(-i - 1), amounts(i) / 100, amounts(i))
        Next
        Return project
    End Function

    ''' <summary>Logged in (in the session this class shares; fresh: in one of its own), on the
    ''' Dashboard and then the Billing page (its tabs are frames of it).</summary>
    Private Function Start(Optional ByVal fresh As Boolean = False) As Browser
        Dim b = If(fresh, New Browser(_f).Login("Admin", "Admin"), New Browser(_f).Login("Admin", "Admin", NameOf(BillingTests))).Get("Main/Dashboard.aspx").Get("Billing/Billing.aspx")
        Assert.True(b.Status = 200, b.Html)
        Return b
    End Function

    ''' <summary>The grid row (its ctlNN naming part) whose hidden cell shows the given value.</summary>
    Private Shared Function RowOf(ByVal b As Browser, ByVal grid As String, ByVal cellPattern As String, ByVal value As Guid) As String
        Dim m As Match = Regex.Match(b.Html, "id=""" & grid & "_(ctl\d+)_" & cellPattern & "[^""]*""[^>]*>" & value.ToString(), RegexOptions.IgnoreCase)
        Assert.True(m.Success, b.Html)
        Return grid & "$" & m.Groups(1).Value
    End Function

    ''' <summary>Billing_Projects: the project's row ticked, Generate Invoices.</summary>
    Private Function Generate(ByVal b As Browser, ByVal project As Guid, Optional ByVal daysAgo As Integer = 0) As Browser
        b.Get("Billing/Billing_Projects.aspx")
        Dim row As String = RowOf(b, "projectsGrd", "hdnpid", project)
        Return b.Post("Billing/Billing_Projects.aspx", row & "$hdnSltd=true", row & "$chkSelect=on", "txtInvoiceDate=" & Date.Today.AddDays(-daysAgo).ToString("MM/dd/yyyy"),
                      "btnGenerateInvoice=Generate Invoices")
    End Function

    ''' <summary>Billing_Drafts: the draft of the project ticked, then the given link.</summary>
    Private Function OnDraft(ByVal b As Browser, ByVal project As Guid, ByVal link As String) As Browser
        b.Get("Billing/Billing_Drafts.aspx")
        Dim m As Match = Regex.Match(b.Html, "draftsGrd\$ctl(\d+)\$chkSelect(?:(?!draftsGrd\$ctl).)*?" & project.ToString(), RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        Assert.True(m.Success, b.Html)
        Return b.Post("Billing/Billing_Drafts.aspx", "draftsGrd$ctl" & m.Groups(1).Value & "$chkSelect=on", "__EVENTTARGET=" & link)
    End Function

    <Fact>
    Public Sub GenerateInvoices_BillsTheProjectsSlipsIntoADraft()
        Dim project = NewProject("B-3001", True, 350D, 200D)
        Generate(Start(), project)
        Assert.Equal(550.0, CDbl(_f.Scalar("SELECT invoice_amount FROM invoice WHERE project_id = @p0 AND flag_draft = 1", project)))
        Assert.Equal(2, CInt(_f.Scalar("SELECT COUNT(*) FROM time_expense WHERE project_id = @p0 AND completion_image LIKE '%slip_draft%'", project)))
    End Sub

    <Fact>
    Public Sub GenerateInvoices_WithADraftAlready_MakesNoSecondOne()
        Dim project = NewProject("B-3002", True, 120D)
        Dim b = Generate(Start(), project)
        Dim row As String = RowOf(b, "projectsGrd", "hdnpid", project)
        Assert.Matches("name=""" & Regex.Escape(row) & "\$chkSelect""[^>]*disabled", b.Html)   ' the draft's project can't be ticked
        Generate(b, project)
        Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM invoice WHERE project_id = @p0", project)))
    End Sub

    <Fact>
    Public Sub GenerateInvoices_WithoutAnInvoiceTemplate_MakesNoDraft()
        Dim project = NewProject("B-3003", False, 120D)
        Generate(Start(), project)
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM invoice WHERE project_id = @p0", project)))
    End Sub

    <Fact>
    Public Sub FinalizeDraft_GivesTheInvoiceItsNumberAndBillsTheSlips()
        Dim project = NewProject("B-3004", True, 400D)
        Dim b = Generate(Start(), project)
        OnDraft(b, project, "btnFinalizeInvoice")
        Dim number As String = _f.Scalar("SELECT invoice_number FROM invoice WHERE project_id = @p0 AND flag_finalized = 1", project).ToString()
        Assert.Matches("^INV-\d+$", number)
        Assert.Equal(number, _f.Scalar("SELECT alt_invoice_number FROM invoice WHERE project_id = @p0", project).ToString())
        Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM time_expense WHERE project_id = @p0 AND completion_image LIKE '%slip_billed%'", project)))
        b.Get("Billing/Billing_Drafts.aspx")
        Assert.DoesNotContain(project.ToString(), b.Html, StringComparison.OrdinalIgnoreCase)
    End Sub

    <Fact>
    Public Sub DeleteDraft_RemovesItAndFreesTheSlips()
        Dim project = NewProject("B-3005", True, 250D)
        Dim b = Generate(Start(), project)
        OnDraft(b, project, "delAll")
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM invoice WHERE project_id = @p0", project)))
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM time_expense WHERE project_id = @p0 AND completion_image LIKE '%slip_draft%'", project)))
    End Sub

    ''' <summary>
    ''' A finalized invoice of 550; then, from its Outstanding row, a transaction of the given amount
    ''' and kind (payment, or a credit to account 4900) applied to it.
    ''' </summary>
    Private Function Pay(ByVal number As String, ByVal amount As String, Optional ByVal kind As String = "paymentRdo", Optional ByVal fresh As Boolean = False) As Tuple(Of Browser, Guid)
        Dim project = NewProject(number, True, 350D, 200D)
        Dim b = Generate(Start(fresh), project)
        OnDraft(b, project, "btnFinalizeInvoice")
        b.Get("Billing/Billing_Outstanding.aspx")
        Dim link As Match = Regex.Match(Web.HttpUtility.HtmlDecode(b.Html), "window\.open\('(TransactionDetail\.aspx\?ProjectID=" & project.ToString() & "[^']*)'", RegexOptions.IgnoreCase)
        Assert.True(link.Success, b.Html)
        b.Get("Billing/" & link.Groups(1).Value)
        Dim detail As String = b.Html
        b.Get("Billing/TransactionDetailInvoiceList.aspx")
        Assert.Contains(">550.00<", b.Html)
        b.Post("Billing/TransactionDetailInvoiceList.aspx", "_transAmount=" & amount, "_transAmountApply=" & amount, "_transType=" & kind,
               "_transCreditCode=4900", "_transCreditName=Discounts", "_transDate=" & Date.Today.ToString("MM/dd/yyyy"), "rowid=0", "gridname=projectinvoiceGrd", "btnapplyamount=Apply")
        b.Html = detail
        b.Post("Billing/" & link.Groups(1).Value, "amountTxt=" & amount, "transDate=" & Date.Today.ToString("MM/dd/yyyy"), "notesTxt=Check 77",
               "transtype=" & kind, "selectedtranstype=" & kind, "creditaccountlst=4900", "donBtn=Done")
        Assert.Contains("closeMe();", b.Html)
        Return Tuple.Create(b, project)
    End Function

    <Fact>
    Public Sub Payment_AppliedToTheInvoice_LowersItsBalanceOnOutstanding()
        Dim paid = Pay("B-3006", "200")
        Dim project As Guid = paid.Item2
        Assert.Equal(200.0, CDbl(_f.Scalar("SELECT invoice_paid FROM invoice WHERE project_id = @p0", project)))
        Assert.Equal(350.0, CDbl(_f.Scalar("SELECT invoice_remaining FROM invoice WHERE project_id = @p0", project)))
        Assert.Equal("Check 77", _f.Scalar("SELECT T.notes FROM transaction_table T INNER JOIN transaction_items I ON I.trans_id = T.trans_id WHERE I.project_id = @p0 AND T.flag_payment = 1", project).ToString())
        Dim b = paid.Item1.Get("Billing/Billing_Outstanding.aspx")
        Assert.Matches(project.ToString() & "(?:(?!</tr>).)*>200\.00<(?:(?!</tr>).)*>350\.00<", b.Html.Replace(project.ToString().ToLower(), project.ToString()))
    End Sub

    <Fact>
    Public Sub Payment_AboveTheInvoiceDue_PaysOnlyWhatIsDue()
        Dim project As Guid = Pay("B-3007", "800").Item2
        Assert.Equal(550.0, CDbl(_f.Scalar("SELECT invoice_paid FROM invoice WHERE project_id = @p0", project)))
        Assert.Equal(1, CInt(_f.Scalar("SELECT flag_fully_paid FROM invoice WHERE project_id = @p0", project)))
        Assert.Equal(550.0, CDbl(_f.Scalar("SELECT SUM(amount) FROM transaction_items WHERE project_id = @p0", project)))
    End Sub

    ''' <summary>The receivables the AR chart shows as due within 30 days.</summary>
    Private Shared Function Receivable(ByVal b As Browser) As Decimal
        b.Get("Main/AR_Chart.aspx")
        Dim m As Match = Regex.Match(b.Html, "<td>0-30</td><td>0-30</td><td>([\d.]+)</td>")
        Assert.True(m.Success, b.Html)
        Return Decimal.Parse(m.Groups(1).Value, Globalization.CultureInfo.InvariantCulture)
    End Function

    <Fact>
    Public Sub ReceivablesChart_FollowsTheInvoiceAndItsPayment()
        Dim before As Decimal = Receivable(Start())
        Dim b As Browser = Pay("B-3008", "200").Item1
        Assert.Equal(before + 350D, Receivable(b))
    End Sub


    <Fact>
    Public Sub InvoiceOptions_Save_WritesTheProjectsBillingOptions()
        Dim project = NewProject("B-3009", True, 100D)
        Dim b = Start().Get("Project/ProjectDetailView.aspx?pid=" & project.ToString() & "&page=Project").Get("Billing/ProjectBilling.aspx").Get("Billing/ProjectOptions.aspx")
        Assert.True(b.Status = 200, b.Html)
        b.Post("Billing/ProjectOptions.aspx", "InvoiceMethodLst=ss", "ssAdjbyLst=1", "ssAdjTxb=25", "__EVENTTARGET=lnkSave")
        Assert.Equal("Stipulated Sum", _f.Scalar("SELECT invoice_method FROM project_bill WHERE project_id = @p0", project).ToString())
        Assert.Equal(25.0, CDbl(_f.Scalar("SELECT adjustment_amount FROM project_bill WHERE project_id = @p0", project)))
        Assert.Contains("<option selected=""selected"" value=""ss"">", b.Html)
    End Sub


    <Fact>
    Public Sub Retainer_AllocatedToTheProject_RaisesItsRetainerBalance()
        Dim project = NewProject("B-3010", True)
        Dim page As String = "Billing/TransactionDetail.aspx?ProjectID=" & project.ToString() & "&TransID=New"
        Dim b = Start().Get(page)
        Dim fields = {"selectedtranstype=retainerRdo", "transtype=retainerRdo", "_paymentToRetainer=1", "amountTxt=300",
                      "transDate=" & Date.Today.ToString("MM/dd/yyyy"), "ddlproject=" & project.ToString(), "ddlprojectname=" & project.ToString()}
        b.Post(page, fields.Concat({"amounttoapplyTxt=300", "btnallocatfund=Allocate"}).ToArray())
        Assert.Matches("<input[^>]*value=""0""[^>]*name=""amounttoapplyTxt""|name=""amounttoapplyTxt""[^>]*value=""0""", b.Html)   ' nothing left to allocate
        b.Post(page, fields.Concat({"amounttoapplyTxt=0", "donBtn=Done"}).ToArray())
        Assert.Equal(300.0, CDbl(_f.Scalar("SELECT clc_project_retainer_balance FROM project WHERE project_id = @p0", project)))
        Assert.Equal("Retainer", _f.Scalar("SELECT trans_type FROM transaction_items WHERE project_id = @p0 AND invoice_id IS NULL", project).ToString())
    End Sub


    <Fact>
    Public Sub BillingSearch_ByInvoiceNumber_ListsThatInvoice()
        Dim project = NewProject("B-3011", True, 180D)
        Dim b = Generate(Start(), project)
        OnDraft(b, project, "btnFinalizeInvoice")
        Dim number As String = _f.Scalar("SELECT invoice_number FROM invoice WHERE project_id = @p0", project).ToString()
        b.Get("Search/BillingSearch.aspx?Page=Billing")
        b.Post("Search/BillingSearch.aspx?Page=Billing", "txtinvoice_number=" & number, "btnsearch=btnsearch")
        Assert.Contains(">Project B-3011<", b.Html)
        Assert.DoesNotContain(">Project B-3004<", b.Html)
    End Sub


    <Fact>
    Public Sub InvoiceDetail_SavesTheInvoicesTitleAndMessage()
        Dim project = NewProject("B-3012", True, 90D)
        Dim b = Generate(Start(), project)
        OnDraft(b, project, "btnFinalizeInvoice")
        Dim page As String = "Billing/InvoiceDetail.aspx?sCaller=INVLIST&RQF=LIST&InvoiceID=" & _f.Scalar("SELECT invoice_id FROM invoice WHERE project_id = @p0", project).ToString()
        b.Get(page)
        Assert.Contains(_f.Scalar("SELECT invoice_number FROM invoice WHERE project_id = @p0", project).ToString(), b.Html)
        b.Post(page, "txtTitle=Design fees", "txtMsg=Thank you", "__EVENTTARGET=lnkSave")
        Assert.Equal("Design fees", _f.Scalar("SELECT invoice_title FROM invoice WHERE project_id = @p0", project).ToString())
        Assert.Equal("Thank you", _f.Scalar("SELECT invoice_system_message FROM invoice WHERE project_id = @p0", project).ToString())
    End Sub


    <Fact>
    Public Sub Outstanding_ByAge_ListsTheInvoiceOnlyInItsAgeBracket()
        Dim project = NewProject("B-3013", True, 310D)
        _f.Scalar("UPDATE time_expense SET slip_date = @p1 WHERE project_id = @p0", project, Date.Today.AddDays(-60))   ' a slip of two months ago
        Dim b = Generate(Start(), project, 45)
        OnDraft(b, project, "btnFinalizeInvoice")
        b.Get("Billing/Billing_Outstanding.aspx")
        Assert.Contains(">B-3013<", b.Html)   ' its row (the project list has it too)
        b.Post("Billing/Billing_Outstanding.aspx", "ddlaging=1", "__EVENTTARGET=ddlaging")
        Assert.DoesNotContain(">B-3013<", b.Html)
        b.Post("Billing/Billing_Outstanding.aspx", "ddlaging=2", "__EVENTTARGET=ddlaging")
        Assert.Contains(">B-3013<", b.Html)   ' its row (the project list has it too)
    End Sub


    <Fact>
    Public Sub InvoiceOptions_FinalizeDraft_FinalizesTheProjectsDraft()
        Dim project = NewProject("B-3014", True, 140D)
        Dim b = Generate(Start(), project)
        b.Get("Project/ProjectDetailView.aspx?pid=" & project.ToString() & "&page=Project").Get("Billing/ProjectBilling.aspx").Get("Billing/ProjectOptions.aspx")
        b.Post("Billing/ProjectOptions.aspx", "__EVENTTARGET=lnkFinalizeDraft")
        Assert.Equal(1, CInt(_f.Scalar("SELECT flag_finalized FROM invoice WHERE project_id = @p0", project)))
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM invoice WHERE project_id = @p0 AND flag_draft = 1", project)))
    End Sub


    <Fact>
    Public Sub ProjectTransactions_ListThePaymentOnTheProject()
        Dim paid = Pay("B-3015", "200")
        Dim b = paid.Item1.Get("Project/ProjectDetailView.aspx?pid=" & paid.Item2.ToString() & "&page=Project").Get("Billing/ProjectTransaction.aspx")
        Dim number As String = _f.Scalar("SELECT invoice_number FROM invoice WHERE project_id = @p0", paid.Item2).ToString()
        Assert.Matches("<td>" & number & "</td><td>[^<]*</td><td>200\.00</td>", b.Html)   ' the payment's line
        Assert.Contains(">$200.00</span>", b.Html)                                           ' the payments' total
        Assert.Matches("value=""350\.00""[^>]*name=""projectbalanceTxt""", b.Html)
    End Sub


    <Fact>
    Public Sub Credit_AppliedToTheInvoice_IsBookedToItsAccount()
        ' The credit account, as the Billing Accounting preference makes it.
        _f.Scalar("INSERT INTO account_code (account_code_id, name, code, ol_client_id) SELECT NEWID(), 'Discounts', '4900', 1 WHERE NOT EXISTS (SELECT 1 FROM account_code WHERE code = '4900')")
        ' A session of its own: TransactionDetail keeps the account codes for the rest of the session (Session("AccountcodeTbl")).
        Dim project As Guid = Pay("B-3016", "50", "creditRdo", fresh:=True).Item2
        Assert.Equal(500.0, CDbl(_f.Scalar("SELECT invoice_remaining FROM invoice WHERE project_id = @p0", project)))
        Assert.Equal("4900", _f.Scalar("SELECT T.account_code FROM transaction_table T INNER JOIN transaction_items I ON I.trans_id = T.trans_id WHERE I.project_id = @p0 AND T.flag_credit = 1", project).ToString())
        Assert.Equal("Credit", _f.Scalar("SELECT trans_type FROM transaction_items WHERE project_id = @p0", project).ToString())
    End Sub


    <Fact>
    Public Sub ProjectSummary_CreateInvoice_StopsOnUnapprovedSlips_ThenLeavesThemOut()
        Dim project = NewProject("B-3017", True, 260D)
        _f.Scalar("UPDATE project SET flag_slip_approval = 1 WHERE project_id = @p0", project)   ' its slips need approval
        Dim b = Start().Get("Project/ProjectDetailView.aspx?pid=" & project.ToString() & "&page=Project").Get("Billing/ProjectBilling.aspx").Get("Billing/ProjectSummary.aspx")
        Dim fields = {"hdninvoicedate=" & Date.Today.ToString("MM/dd/yyyy"), "hdncutofenddate=" & Date.Today.ToString("MM/dd/yyyy"), "btnContinue=btnContinue"}
        b.Post("Billing/ProjectSummary.aspx", fields)
        Assert.Contains("sDialog = 5;", b.Html)
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM invoice WHERE project_id = @p0", project)))
        b.Post("Billing/ProjectSummary.aspx", fields.Concat({"hdnPermitted=True"}).ToArray())   ' the user goes on anyway
        Assert.Equal(0.0, CDbl(_f.Scalar("SELECT invoice_amount FROM invoice WHERE project_id = @p0 AND flag_draft = 1", project)))
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM time_expense WHERE project_id = @p0 AND completion_image NOT LIKE '%slip_complete%'", project)))
    End Sub


    <Fact>
    Public Sub Overpayment_KeptOnTheProject_IsRefundedFromItsTransactions()
        Dim project = NewProject("B-3018", True, 350D, 200D)
        Dim b = Generate(Start(), project)
        OnDraft(b, project, "btnFinalizeInvoice")
        ' A check of 600 for the invoice of 550: 550 applied to it, the 50 over kept on the project.
        Dim page As String = "Billing/TransactionDetail.aspx?ProjectID=" & project.ToString() & "&TransID=New"
        Dim detail As String = b.Get(page).Html
        b.Get("Billing/TransactionDetailInvoiceList.aspx")
        b.Post("Billing/TransactionDetailInvoiceList.aspx", "_transAmount=600", "_transAmountApply=600", "_transType=paymentRdo",
               "_transDate=" & Date.Today.ToString("MM/dd/yyyy"), "rowid=0", "gridname=projectinvoiceGrd", "btnapplyamount=Apply")
        b.Html = detail
        Dim fields = {"selectedtranstype=paymentRdo", "transtype=paymentRdo", "amountTxt=600", "transDate=" & Date.Today.ToString("MM/dd/yyyy"),
                      "ddlproject=" & project.ToString(), "ddlprojectname=" & project.ToString()}
        b.Post(page, fields.Concat({"amounttoapplyTxt=50", "btnallocatfund=Allocate"}).ToArray())
        b.Post(page, fields.Concat({"amounttoapplyTxt=0", "donBtn=Done"}).ToArray())
        Assert.Equal(50.0, CDbl(_f.Scalar("SELECT amount FROM transaction_items WHERE project_id = @p0 AND trans_type = 'Overpayment'", project)))
        ' The project's transactions offer the 50 back; the refund is made.
        b.Get("Project/ProjectDetailView.aspx?pid=" & project.ToString() & "&page=Project").Get("Billing/ProjectTransaction.aspx")
        Assert.Contains(">($50.00)<", b.Html)
        b.Post("Billing/ProjectTransaction.aspx", "__EVENTTARGET=fp_refund", "hdnAmountToApply=50")
        Assert.Equal(50.0, CDbl(_f.Scalar("SELECT amount FROM transaction_items WHERE project_id = @p0 AND trans_type = 'Refund'", project)))
    End Sub


    <Fact>
    Public Sub History_ByPayment_ShowsThePaidInvoiceOnlyAsFullyPaid()
        Dim b As Browser = Pay("B-3019", "550").Item1
        b.Get("Billing/Billing_History.aspx")
        Assert.Contains(">B-3019<", b.Html)
        b.Post("Billing/Billing_History.aspx", "ddlpaymentlst=1", "__EVENTTARGET=ddlpaymentlst")
        Assert.DoesNotContain(">B-3019<", b.Html)
        b.Post("Billing/Billing_History.aspx", "ddlpaymentlst=2", "__EVENTTARGET=ddlpaymentlst")
        Assert.Contains(">B-3019<", b.Html)
    End Sub


    <Fact>
    Public Sub Payment_Deleted_GivesTheInvoiceItsBalanceBack()
        Dim paid = Pay("B-3020", "200")
        Dim page As String = "Billing/TransactionDetail.aspx?TransID=" & _f.Scalar("SELECT trans_id FROM transaction_items WHERE project_id = @p0", paid.Item2).ToString()
        Dim b As Browser = paid.Item1.Get(page)
        Assert.Matches("value=""200""[^>]*name=""amountTxt""", b.Html)
        b.Post(page, "__EVENTTARGET=Delete", "transtype=paymentRdo")
        Assert.Equal(550.0, CDbl(_f.Scalar("SELECT invoice_remaining FROM invoice WHERE project_id = @p0", paid.Item2)))
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM transaction_items WHERE project_id = @p0", paid.Item2)))
    End Sub


    <Fact>
    Public Sub PrintDraft_OpensTheInvoiceInTheReportViewer()
        Dim project = NewProject("B-3021", True, 75D)
        Dim b = Generate(Start(), project)
        OnDraft(b, project, "lnkPrint")
        Assert.Contains("window.open('../ReportCenter/ReportCenter/ReportView.aspx?SessionName=1'", b.Html)
    End Sub


    <Fact>
    Public Sub EmailOutstanding_HandsTheInvoiceAndTheClientsBillingEmailToTheReportCenter()
        Dim project = NewProject("B-3022", True, 410D)
        ' The client's billing address with its e-mail, as the contact pages save them.
        Dim client As Guid = CType(_f.Scalar("SELECT contact_id FROM project WHERE project_id = @p0", project), Guid), address As Guid = Guid.NewGuid()
        _f.Scalar("INSERT INTO address (address_id, contact_id, billing_flag, tab_name, ol_client_id) VALUES (@p0, @p1, 1, 'Business', 1)", address, client)
        _f.Scalar("INSERT INTO communications (communication_id, address_id, contact_id, description, communication_type_id, ol_Client_ID) VALUES (NEWID(), @p0, @p1, 'ap@b3022.test', '00000002-0000-0000-0000-000000000000', 1)", address, client)
        Dim b = Generate(Start(), project)
        OnDraft(b, project, "btnFinalizeInvoice")
        b.Get("Billing/Billing_Outstanding.aspx")
        Dim box As Match = Regex.Match(b.Html, project.ToString() & "(?:(?!</tr>).)*?name=""(outstandingGrd\$ctl\d+\$chkSelect)""", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        Assert.True(box.Success, b.Html)
        b.Post("Billing/Billing_Outstanding.aspx", box.Groups(1).Value & "=on", "__EVENTTARGET=sendEmails", "__EVENTARGUMENT=false")
        Dim number As String = _f.Scalar("SELECT invoice_number FROM invoice WHERE project_id = @p0", project).ToString()
        Assert.Contains("window.open('../Main/ReportCenter.aspx?LoadApp=INVOICE&InvoiceNo=" & number & ",&IsEmail=True&EmailString=ap%40b3022.test", b.Html)
    End Sub
End Class
