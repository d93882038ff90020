Imports System.Text.RegularExpressions

''' <summary>
''' The billing pages over HTTP: slips billed into a draft (Billing_Projects, ProjectSummary, the
''' invoice options ProjectOptions and OptionsFrm), the draft printed, finalized (from a retainer too)
''' or deleted (Billing_Drafts, the options, the project's Invoices tab), payments, credits, retainers
''' and refunds (TransactionDetail and its invoice and project lists, ProjectTransaction), and what
''' follows them (Billing_Outstanding, Billing_History, the invoice and transaction lists and
''' searches, InvoiceDetail, the charts, the tax dialog and the QuickBooks sync page).
''' </summary>
<Collection("WebApp")>
Public Class BillingTests
    Private ReadOnly _f As WebAppFixture
    ''' <summary>
    ''' Shared, so every instance xUnit makes for a test gets the same two ids for the whole run.
    ''' </summary>
    Private Shared ReadOnly SlipUser As Guid = Guid.NewGuid(), SlipContact As Guid = Guid.NewGuid()

    Public Sub New(f As WebAppFixture)
        _f = f
        ' The user whose slips are billed (a user has a contact card).
        _f.Scalar("INSERT INTO contact (contact_id, contact_name) SELECT @p0, 'Bea Biller' WHERE NOT EXISTS (SELECT 1 FROM contact WHERE contact_id = @p0)", SlipContact)
        ' The user row points at the contact above by contact_id, so the contact is inserted
        ' first.
        _f.Scalar("INSERT INTO user_table (user_id, user_logon, clc_user_name, contact_id, is_active, status, ol_client_id) SELECT @p0, 'bbiller', 'Bea Biller', @p1, 1, 'Active', 1 WHERE NOT EXISTS (SELECT 1 FROM user_table WHERE user_id = @p0)", SlipUser, SlipContact)
    End Sub

    ''' <summary>
    ''' A billable hourly project of a new client, with its billing options (as a new project gets
    ''' them) and completed, chargeable time slips of the given amounts.
    ''' </summary>
    Private Function NewProject(ByVal number As String, ByVal template As Boolean, ParamArray amounts As Decimal()) As Guid
        ' New ids on every call: each project gets its own client and one job code, "Design", so
        ' no two tests' drafts or invoices meet under one client.
        Dim project As Guid = Guid.NewGuid(), client As Guid = Guid.NewGuid(), jobCode As Guid = Guid.NewGuid()
        _f.Scalar("INSERT INTO contact (contact_id, contact_name) VALUES (@p0, @p1)", client, "Client of " & number)
        _f.Scalar("INSERT INTO project (project_id, project_number, project_name, status, contact_id, project_type_display, ol_client_id) VALUES (@p0, @p1, @p2, 'Active', @p3, 'Billable', 1)", project, number, "Project " & number, client)
        _f.Scalar("INSERT INTO project_job_code (project_job_code_id, project_id, job_code_name, ol_client_id, flag_cap) VALUES (@p0, @p1, 'Design', 1, 0)", jobCode, project)
        ' Billing options of an hourly, untaxed project. The only value that varies is
        ' invoice_report (@p1), set from template: with template False it is DBNull, and
        ' GenerateInvoices_WithoutAnInvoiceTemplate_MakesNoDraft then expects no draft.
        _f.Scalar("INSERT INTO project_bill (project_bill_id, project_id, ol_client_id, invoice_method, flag_invoice_time, flag_invoice_exp, invoice_report, invoice_balance_due, flag_show_retainer, tax_method, " &
                  "expense_markup_by, expense_markup_amount, adjustment_type, adjustment_by, adjustment_apply_to, adjustment_amount, flag_cap, hourly_cap_amount) " &
                  "VALUES (NEWID(), @p0, 1, 'Hourly Rate', 1, 1, @p1, 1, 0, 'no_tax', 1, 0, 0, 0, 0, 0, 0, 0)",
                  project, If(template, CObj(New Guid("c0a1e5b2-7d4e-4f0a-9a51-3e2b8f6d1a03")), DBNull.Value))
        ' One slip per amount, at bill rate 100 with hours = amount / 100, so total and
        ' invoiced_amount equal the amount; slip i is dated i + 1 days back. For 350 and 200 that
        ' gives 3.5 hours yesterday and 2 hours the day before, 550 in all. With no amounts, no
        ' slip is made.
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
        ' fresh logs in without a session name; otherwise the session named after this class is
        ' used. Dashboard is opened before Billing, as a user reaches it.
        Dim b = If(fresh, New Browser(_f).Login("Admin", "Admin"), New Browser(_f).Login("Admin", "Admin", NameOf(BillingTests))).Get("Main/Dashboard.aspx").Get("Billing/Billing.aspx")
        ' The markup is the assertion's message, so a failing page shows what it returned.
        Assert.True(b.Status = 200, b.Html)
        Return b
    End Function

    ''' <summary>The grid row (its ctlNN naming part) whose hidden cell shows the given value.</summary>
    Private Shared Function RowOf(ByVal b As Browser, ByVal grid As String, ByVal cellPattern As String, ByVal value As Guid) As String
        ' Matches the id of the row's hidden cell followed by the value printed after it. For
        ' example, id="projectsGrd_ctl03_hdnpid..."> followed by the id captures "ctl03";
        ' IgnoreCase covers the id's case.
        Dim m As Match = Regex.Match(b.Html, "id=""" & grid & "_(ctl\d+)_" & cellPattern & "[^""]*""[^>]*>" & value.ToString(), RegexOptions.IgnoreCase)
        Assert.True(m.Success, b.Html)
        ' Returns the row's name prefix, for example "projectsGrd$ctl03". Callers add "$chkSelect"
        ' or "$hdnSltd" to post that row's fields.
        Return grid & "$" & m.Groups(1).Value
    End Function

    ''' <summary>A billing list filtered by one of its lists (filter: "ddlprojects=&lt;id&gt;"), as its pages grow past one.</summary>
    Private Shared Function Listing(ByVal b As Browser, ByVal page As String, ByVal filter As String) As Browser
        ' The event target is the filter's name before "=": "ddlprojects=..." posts
        ' __EVENTTARGET=ddlprojects. A filter without "=" makes IndexOf return -1, and Substring
        ' then throws.
        Return b.Get(page).Post(page, filter, "__EVENTTARGET=" & filter.Substring(0, filter.IndexOf("="c)))
    End Function

    ''' <summary>Billing_Projects (its client's projects): the project's row ticked, Generate Invoices.</summary>
    Private Function Generate(ByVal b As Browser, ByVal project As Guid, Optional ByVal daysAgo As Integer = 0) As Browser
        ' The project's client becomes the Projects tab's filter, "ddlclients=<contact id>".
        Dim only As String = "ddlclients=" & _f.Scalar("SELECT contact_id FROM project WHERE project_id = @p0", project).ToString()
        Listing(b, "Billing/Billing_Projects.aspx", only)
        Dim row As String = RowOf(b, "projectsGrd", "hdnpid", project)
        ' hdnSltd=true and chkSelect=on together mark the row. daysAgo moves the invoice date
        ' back; 45 dates it 45 days before today.
        Return b.Post("Billing/Billing_Projects.aspx", only, row & "$hdnSltd=true", row & "$chkSelect=on", "txtInvoiceDate=" & Date.Today.AddDays(-daysAgo).ToString("MM/dd/yyyy"),
                      "btnGenerateInvoice=Generate Invoices")
    End Function

    ''' <summary>Billing_Drafts: the draft of the project ticked, then the given link.</summary>
    Private Function OnDraft(ByVal b As Browser, ByVal project As Guid, ByVal link As String) As Browser
        Listing(b, "Billing/Billing_Drafts.aspx", "ddlprojects=" & project.ToString())
        ' Finds a chkSelect name followed by the project id before the next row's draftsGrd$ctl.
        ' The tempered token keeps an earlier row's checkbox from matching, and Singleline lets
        ' the row span lines.
        Dim m As Match = Regex.Match(b.Html, "draftsGrd\$ctl(\d+)\$chkSelect(?:(?!draftsGrd\$ctl).)*?" & project.ToString(), RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        Assert.True(m.Success, b.Html)
        ' Posts the ticked row and the project filter, with the link as event target:
        ' btnFinalizeInvoice, delAll, lnkPrint or lnkPrintAndFinalize.
        Return b.Post("Billing/Billing_Drafts.aspx", "ddlprojects=" & project.ToString(), "draftsGrd$ctl" & m.Groups(1).Value & "$chkSelect=on", "__EVENTTARGET=" & link)
    End Function

    <Fact>
    Public Sub GenerateInvoices_BillsTheProjectsSlipsIntoADraft()
        Dim project = NewProject("B-3001", True, 350D, 200D)
        Generate(Start(), project)
        ' 350 + 200 = 550 on the draft.
        Assert.Equal(550.0, CDbl(_f.Scalar("SELECT invoice_amount FROM invoice WHERE project_id = @p0 AND flag_draft = 1", project)))
        ' Both slips moved from slip_complete to a slip_draft image.
        Assert.Equal(2, CInt(_f.Scalar("SELECT COUNT(*) FROM time_expense WHERE project_id = @p0 AND completion_image LIKE '%slip_draft%'", project)))
    End Sub

    <Fact>
    Public Sub GenerateInvoices_WithADraftAlready_MakesNoSecondOne()
        Dim project = NewProject("B-3002", True, 120D)
        Dim b = Generate(Start(), project)
        Dim row As String = RowOf(b, "projectsGrd", "hdnpid", project)
        Assert.Matches("name=""" & Regex.Escape(row) & "\$chkSelect""[^>]*disabled", b.Html)   ' the draft's project can't be ticked
        ' Generate posts the row ticked even though the page disabled its box; still only one
        ' invoice may come out.
        Generate(b, project)
        Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM invoice WHERE project_id = @p0", project)))
    End Sub

    <Fact>
    Public Sub GenerateInvoices_WithoutAnInvoiceTemplate_MakesNoDraft()
        Dim project = NewProject("B-3003", False, 120D)
        Generate(Start(), project)
        ' With invoice_report DBNull, no invoice of any kind is written.
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM invoice WHERE project_id = @p0", project)))
    End Sub

    <Fact>
    Public Sub FinalizeDraft_GivesTheInvoiceItsNumberAndBillsTheSlips()
        Dim project = NewProject("B-3004", True, 400D)
        Dim b = Generate(Start(), project)
        OnDraft(b, project, "btnFinalizeInvoice")
        Dim number As String = _f.Scalar("SELECT invoice_number FROM invoice WHERE project_id = @p0 AND flag_finalized = 1", project).ToString()
        ' Finalizing gives a number of the form INV- followed by digits.
        Assert.Matches("^INV-\d+$", number)
        ' alt_invoice_number takes the same value.
        Assert.Equal(number, _f.Scalar("SELECT alt_invoice_number FROM invoice WHERE project_id = @p0", project).ToString())
        ' The one slip now carries a slip_billed image.
        Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM time_expense WHERE project_id = @p0 AND completion_image LIKE '%slip_billed%'", project)))
        b.Get("Billing/Billing_Drafts.aspx")
        ' The project id no longer appears anywhere on the Drafts page, compared ignoring case.
        Assert.DoesNotContain(project.ToString(), b.Html, StringComparison.OrdinalIgnoreCase)
    End Sub

    <Fact>
    Public Sub DeleteDraft_RemovesItAndFreesTheSlips()
        Dim project = NewProject("B-3005", True, 250D)
        Dim b = Generate(Start(), project)
        OnDraft(b, project, "delAll")
        ' The draft row is gone, and no slip keeps a slip_draft image.
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM invoice WHERE project_id = @p0", project)))
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM time_expense WHERE project_id = @p0 AND completion_image LIKE '%slip_draft%'", project)))
    End Sub

    ''' <summary>
    ''' A finalized invoice of 550; then, from its Outstanding row, a transaction of the given amount
    ''' and kind (payment, or a credit to account 4900) applied to it.
    ''' </summary>
    Private Function Pay(ByVal number As String, ByVal amount As String, Optional ByVal kind As String = "paymentRdo", Optional ByVal fresh As Boolean = False) As Tuple(Of Browser, Guid)
        ' The amounts are fixed at 350 and 200, so every Pay invoice is 550 whatever amount is
        ' then paid.
        Dim project = NewProject(number, True, 350D, 200D)
        ' fresh is passed on to Start for callers that need a session of their own.
        Dim b = Generate(Start(fresh), project)
        OnDraft(b, project, "btnFinalizeInvoice")
        Listing(b, "Billing/Billing_Outstanding.aspx", "ddlprojects=" & project.ToString())
        ' The row's window.open URL is captured from HTML-decoded markup, so its "&" separators
        ' are plain.
        Dim link As Match = Regex.Match(Web.HttpUtility.HtmlDecode(b.Html), "window\.open\('(TransactionDetail\.aspx\?ProjectID=" & project.ToString() & "[^']*)'", RegexOptions.IgnoreCase)
        Assert.True(link.Success, b.Html)
        b.Get("Billing/" & link.Groups(1).Value)
        ' The detail window's markup is kept because the invoice list replaces it, and the Done
        ' post must go to this window.
        Dim detail As String = b.Html
        b.Get("Billing/TransactionDetailInvoiceList.aspx")
        ' The finalized invoice is listed with 550.00 due before anything is applied.
        Assert.Contains(">550.00<", b.Html)
        ' The amount is typed and applied on row 0 of projectinvoiceGrd, the project's one
        ' invoice. The credit code and name are sent whatever the kind.
        b.Post("Billing/TransactionDetailInvoiceList.aspx", "_transAmount=" & amount, "_transAmountApply=" & amount, "_transType=" & kind,
               "_transCreditCode=4900", "_transCreditName=Discounts", "_transDate=" & Date.Today.ToString("MM/dd/yyyy"), "rowid=0", "gridname=projectinvoiceGrd", "btnapplyamount=Apply")
        ' The detail window's markup is restored as the current page for the Done post.
        b.Html = detail
        ' Done, with the same amount, kind and credit account, plus the notes "Check 77" that the
        ' payment test reads back.
        b.Post("Billing/" & link.Groups(1).Value, "amountTxt=" & amount, "transDate=" & Date.Today.ToString("MM/dd/yyyy"), "notesTxt=Check 77",
               "transtype=" & kind, "selectedtranstype=" & kind, "creditaccountlst=4900", "donBtn=Done")
        ' closeMe(); appears when Done completed.
        Assert.Contains("closeMe();", b.Html)
        Return Tuple.Create(b, project)
    End Function

    <Fact>
    Public Sub Payment_AppliedToTheInvoice_LowersItsBalanceOnOutstanding()
        Dim paid = Pay("B-3006", "200")
        Dim project As Guid = paid.Item2
        ' 200 of the 550 is paid, leaving 550 - 200 = 350.
        Assert.Equal(200.0, CDbl(_f.Scalar("SELECT invoice_paid FROM invoice WHERE project_id = @p0", project)))
        Assert.Equal(350.0, CDbl(_f.Scalar("SELECT invoice_remaining FROM invoice WHERE project_id = @p0", project)))
        ' The payment's notes are found through its item on the project; flag_payment marks the
        ' transaction.
        Assert.Equal("Check 77", _f.Scalar("SELECT T.notes FROM transaction_table T INNER JOIN transaction_items I ON I.trans_id = T.trans_id WHERE I.project_id = @p0 AND T.flag_payment = 1", project).ToString())
        Dim b = Listing(paid.Item1, "Billing/Billing_Outstanding.aspx", "ddlprojects=" & project.ToString())
        ' The project's row on Outstanding shows 200.00 paid before 350.00 due, both within that
        ' one row.
        Assert.Matches(project.ToString() & "(?:(?!</tr>).)*>200\.00<(?:(?!</tr>).)*>350\.00<", b.Html.Replace(project.ToString().ToLower(), project.ToString()))
    End Sub

    <Fact>
    Public Sub Payment_AboveTheInvoiceDue_PaysOnlyWhatIsDue()
        Dim project As Guid = Pay("B-3007", "800").Item2
        ' Only the 550 due is paid and the invoice is marked fully paid; the project's items add
        ' up to 550, not 800.
        Assert.Equal(550.0, CDbl(_f.Scalar("SELECT invoice_paid FROM invoice WHERE project_id = @p0", project)))
        Assert.Equal(1, CInt(_f.Scalar("SELECT flag_fully_paid FROM invoice WHERE project_id = @p0", project)))
        Assert.Equal(550.0, CDbl(_f.Scalar("SELECT SUM(amount) FROM transaction_items WHERE project_id = @p0", project)))
    End Sub

    ''' <summary>The receivables the AR chart shows as due within 30 days.</summary>
    Private Shared Function Receivable(ByVal b As Browser) As Decimal
        b.Get("Main/AR_Chart.aspx")
        ' Takes the first row labelled 0-30 in both of its first two cells; its third cell is the
        ' amount.
        Dim m As Match = Regex.Match(b.Html, "<td>0-30</td><td>0-30</td><td>([\d.]+)</td>")
        Assert.True(m.Success, b.Html)
        ' Parsed with the invariant culture, so "." is read as the decimal point whatever the
        ' server's culture.
        Return Decimal.Parse(m.Groups(1).Value, Globalization.CultureInfo.InvariantCulture)
    End Function

    <Fact>
    Public Sub ReceivablesChart_FollowsTheInvoiceAndItsPayment()
        ' Read before Pay, so the receivables other tests left cancel out.
        Dim before As Decimal = Receivable(Start())
        Dim b As Browser = Pay("B-3008", "200").Item1
        ' The new invoice adds 550 and the payment takes 200 off: +350.
        Assert.Equal(before + 350D, Receivable(b))
    End Sub


    <Fact>
    Public Sub InvoiceOptions_Save_WritesTheProjectsBillingOptions()
        Dim project = NewProject("B-3009", True, 100D)
        ' The detail view, then the Billing tab, then its options frame, in the order the frames
        ' load.
        Dim b = Start().Get("Project/ProjectDetailView.aspx?pid=" & project.ToString() & "&page=Project").Get("Billing/ProjectBilling.aspx").Get("Billing/ProjectOptions.aspx")
        Assert.True(b.Status = 200, b.Html)
        ' The list value "ss", adjustment by choice 1 and amount 25, saved through the lnkSave
        ' link.
        b.Post("Billing/ProjectOptions.aspx", "InvoiceMethodLst=ss", "ssAdjbyLst=1", "ssAdjTxb=25", "__EVENTTARGET=lnkSave")
        ' The list value "ss" is stored by its name, "Stipulated Sum".
        Assert.Equal("Stipulated Sum", _f.Scalar("SELECT invoice_method FROM project_bill WHERE project_id = @p0", project).ToString())
        Assert.Equal(25.0, CDbl(_f.Scalar("SELECT adjustment_amount FROM project_bill WHERE project_id = @p0", project)))
        ' The page comes back with "ss" selected.
        Assert.Contains("<option selected=""selected"" value=""ss"">", b.Html)
    End Sub


    ''' <summary>TransactionDetail: a retainer of the given amount paid in and allocated to the project.</summary>
    Private Function Retain(ByVal b As Browser, ByVal project As Guid, ByVal amount As String) As Browser
        Dim page As String = "Billing/TransactionDetail.aspx?ProjectID=" & project.ToString() & "&TransID=New"
        b.Get(page)
        ' The fields both posts share: the retainer type, _paymentToRetainer=1, the amount, today,
        ' and the project in both project lists.
        Dim fields = {"selectedtranstype=retainerRdo", "transtype=retainerRdo", "_paymentToRetainer=1", "amountTxt=" & amount,
                      "transDate=" & Date.Today.ToString("MM/dd/yyyy"), "ddlproject=" & project.ToString(), "ddlprojectname=" & project.ToString()}
        ' Allocate first, with the whole amount to apply.
        b.Post(page, fields.Concat({"amounttoapplyTxt=" & amount, "btnallocatfund=Allocate"}).ToArray())
        ' The pattern accepts value before or after name, so either attribute order matches.
        Assert.Matches("<input[^>]*value=""0""[^>]*name=""amounttoapplyTxt""|name=""amounttoapplyTxt""[^>]*value=""0""", b.Html)   ' nothing left to allocate
        ' Done, with 0 left to apply, finishes the transaction.
        Return b.Post(page, fields.Concat({"amounttoapplyTxt=0", "donBtn=Done"}).ToArray())
    End Function

    <Fact>
    Public Sub Retainer_AllocatedToTheProject_RaisesItsRetainerBalance()
        ' No amounts: the project has billing options but no slips.
        Dim project = NewProject("B-3010", True)
        Retain(Start(), project, "300")
        ' The 300 retainer shows up as the project's retainer balance.
        Assert.Equal(300.0, CDbl(_f.Scalar("SELECT clc_project_retainer_balance FROM project WHERE project_id = @p0", project)))
        ' The item has no invoice_id, since it went to the project and not to an invoice.
        Assert.Equal("Retainer", _f.Scalar("SELECT trans_type FROM transaction_items WHERE project_id = @p0 AND invoice_id IS NULL", project).ToString())
    End Sub


    <Fact>
    Public Sub BillingSearch_ByInvoiceNumber_ListsThatInvoice()
        ' A second finalized invoice exists, so the search has to pick one out of several.
        Dim other = NewProject("B-3039", True, 90D)
        Dim b = Generate(Start(), other)
        OnDraft(b, other, "btnFinalizeInvoice")
        Dim project = NewProject("B-3011", True, 180D)
        Generate(b, project)
        OnDraft(b, project, "btnFinalizeInvoice")
        Dim number As String = _f.Scalar("SELECT invoice_number FROM invoice WHERE project_id = @p0", project).ToString()
        b.Get("Search/BillingSearch.aspx?Page=Billing")
        ' The number is typed into the invoice number box and the search button is posted.
        b.Post("Search/BillingSearch.aspx?Page=Billing", "txtinvoice_number=" & number, "btnsearch=btnsearch")
        Assert.Contains(">Project B-3011<", b.Html)
        ' The other project's invoice is not listed.
        Assert.DoesNotContain(">Project B-3039<", b.Html)
    End Sub


    <Fact>
    Public Sub InvoiceDetail_SavesTheInvoicesTitleAndMessage()
        Dim project = NewProject("B-3012", True, 90D)
        Dim b = Generate(Start(), project)
        OnDraft(b, project, "btnFinalizeInvoice")
        ' InvoiceDetail is opened the way the invoice list opens it, with sCaller=INVLIST and
        ' RQF=LIST plus the invoice's id.
        Dim page As String = "Billing/InvoiceDetail.aspx?sCaller=INVLIST&RQF=LIST&InvoiceID=" & _f.Scalar("SELECT invoice_id FROM invoice WHERE project_id = @p0", project).ToString()
        b.Get(page)
        ' The page shows the invoice's number.
        Assert.Contains(_f.Scalar("SELECT invoice_number FROM invoice WHERE project_id = @p0", project).ToString(), b.Html)
        ' Title and message are saved through the lnkSave link.
        b.Post(page, "txtTitle=Design fees", "txtMsg=Thank you", "__EVENTTARGET=lnkSave")
        Assert.Equal("Design fees", _f.Scalar("SELECT invoice_title FROM invoice WHERE project_id = @p0", project).ToString())
        Assert.Equal("Thank you", _f.Scalar("SELECT invoice_system_message FROM invoice WHERE project_id = @p0", project).ToString())
    End Sub


    <Fact>
    Public Sub Outstanding_ByAge_ListsTheInvoiceOnlyInItsAgeBracket()
        Dim project = NewProject("B-3013", True, 310D)
        _f.Scalar("UPDATE time_expense SET slip_date = @p1 WHERE project_id = @p0", project, Date.Today.AddDays(-60))   ' a slip of two months ago
        ' The invoice is dated 45 days back, after a slip dated 60 days back.
        Dim b = Generate(Start(), project, 45)
        OnDraft(b, project, "btnFinalizeInvoice")
        Dim only As String = "ddlprojects=" & project.ToString()
        Listing(b, "Billing/Billing_Outstanding.aspx", only)
        Assert.Contains(">B-3013<", b.Html)   ' its row (the project list has it too)
        ' The first aging choice leaves the 45-day-old invoice's row out; the second lists it
        ' again.
        b.Post("Billing/Billing_Outstanding.aspx", only, "ddlaging=1", "__EVENTTARGET=ddlaging")
        Assert.DoesNotContain(">B-3013<", b.Html)
        b.Post("Billing/Billing_Outstanding.aspx", only, "ddlaging=2", "__EVENTTARGET=ddlaging")
        Assert.Contains(">B-3013<", b.Html)   ' its row (the project list has it too)
    End Sub


    <Fact>
    Public Sub InvoiceOptions_FinalizeDraft_FinalizesTheProjectsDraft()
        Dim project = NewProject("B-3014", True, 140D)
        Dim b = Generate(Start(), project)
        b.Get("Project/ProjectDetailView.aspx?pid=" & project.ToString() & "&page=Project").Get("Billing/ProjectBilling.aspx").Get("Billing/ProjectOptions.aspx")
        ' lnkFinalizeDraft is raised as a postback from the options frame.
        b.Post("Billing/ProjectOptions.aspx", "__EVENTTARGET=lnkFinalizeDraft")
        Assert.Equal(1, CInt(_f.Scalar("SELECT flag_finalized FROM invoice WHERE project_id = @p0", project)))
        ' Finalizing leaves no draft for the project.
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM invoice WHERE project_id = @p0 AND flag_draft = 1", project)))
    End Sub


    <Fact>
    Public Sub ProjectTransactions_ListThePaymentOnTheProject()
        Dim paid = Pay("B-3015", "200")
        ' The project's Transactions frame, reached through the detail view and the Billing tab.
        Dim b = paid.Item1.Get("Project/ProjectDetailView.aspx?pid=" & paid.Item2.ToString() & "&page=Project").Get("Billing/ProjectTransaction.aspx")
        Dim number As String = _f.Scalar("SELECT invoice_number FROM invoice WHERE project_id = @p0", paid.Item2).ToString()
        ' The payment's line: the invoice number, one cell of any text, then 200.00.
        Assert.Matches("<td>" & number & "</td><td>[^<]*</td><td>200\.00</td>", b.Html)   ' the payment's line
        Assert.Contains(">$200.00</span>", b.Html)                                           ' the payments' total
        ' The project balance box shows 350.00, what remains of 550 after 200.
        Assert.Matches("value=""350\.00""[^>]*name=""projectbalanceTxt""", b.Html)
    End Sub


    <Fact>
    Public Sub Credit_AppliedToTheInvoice_IsBookedToItsAccount()
        ' The credit account, as the Billing Accounting preference makes it.
        _f.Scalar("INSERT INTO account_code (account_code_id, name, code, ol_client_id) SELECT NEWID(), 'Discounts', '4900', 1 WHERE NOT EXISTS (SELECT 1 FROM account_code WHERE code = '4900')")
        ' A session of its own: TransactionDetail keeps the account codes for the rest of the session (Session("AccountcodeTbl")).
        Dim project As Guid = Pay("B-3016", "50", "creditRdo", fresh:=True).Item2
        ' A credit of 50 on the 550 invoice leaves 500 due.
        Assert.Equal(500.0, CDbl(_f.Scalar("SELECT invoice_remaining FROM invoice WHERE project_id = @p0", project)))
        ' The credit's transaction carries the account code 4900 that was sent with it.
        Assert.Equal("4900", _f.Scalar("SELECT T.account_code FROM transaction_table T INNER JOIN transaction_items I ON I.trans_id = T.trans_id WHERE I.project_id = @p0 AND T.flag_credit = 1", project).ToString())
        ' Its item is typed Credit.
        Assert.Equal("Credit", _f.Scalar("SELECT trans_type FROM transaction_items WHERE project_id = @p0", project).ToString())
    End Sub


    <Fact>
    Public Sub ProjectSummary_CreateInvoice_StopsOnUnapprovedSlips_ThenLeavesThemOut()
        Dim project = NewProject("B-3017", True, 260D)
        _f.Scalar("UPDATE project SET flag_slip_approval = 1 WHERE project_id = @p0", project)   ' its slips need approval
        Dim b = Start().Get("Project/ProjectDetailView.aspx?pid=" & project.ToString() & "&page=Project").Get("Billing/ProjectBilling.aspx").Get("Billing/ProjectSummary.aspx")
        ' Both dates are today, with the Continue button; the same fields are reused for the
        ' second post.
        Dim fields = {"hdninvoicedate=" & Date.Today.ToString("MM/dd/yyyy"), "hdncutofenddate=" & Date.Today.ToString("MM/dd/yyyy"), "btnContinue=btnContinue"}
        b.Post("Billing/ProjectSummary.aspx", fields)
        ' The page answers with the script line "sDialog = 5;" and writes no invoice yet.
        Assert.Contains("sDialog = 5;", b.Html)
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM invoice WHERE project_id = @p0", project)))
        b.Post("Billing/ProjectSummary.aspx", fields.Concat({"hdnPermitted=True"}).ToArray())   ' the user goes on anyway
        ' The draft is made with amount 0: its one slip needs approval and is left out.
        Assert.Equal(0.0, CDbl(_f.Scalar("SELECT invoice_amount FROM invoice WHERE project_id = @p0 AND flag_draft = 1", project)))
        ' Every slip of the project keeps its slip_complete image.
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM time_expense WHERE project_id = @p0 AND completion_image NOT LIKE '%slip_complete%'", project)))
    End Sub


    ''' <summary>A project whose invoice of 550 got a check of 600: 550 applied to it, the 50 over kept on the project.</summary>
    Private Function Overpaid(ByVal number As String) As Tuple(Of Browser, Guid)
        Dim project = NewProject(number, True, 350D, 200D)
        Dim b = Generate(Start(), project)
        OnDraft(b, project, "btnFinalizeInvoice")
        Dim page As String = "Billing/TransactionDetail.aspx?ProjectID=" & project.ToString() & "&TransID=New"
        ' The detail window is opened directly, and its markup is kept for the posts after the
        ' invoice list.
        Dim detail As String = b.Get(page).Html
        b.Get("Billing/TransactionDetailInvoiceList.aspx")
        ' 600 is typed and applied to the 550 invoice.
        b.Post("Billing/TransactionDetailInvoiceList.aspx", "_transAmount=600", "_transAmountApply=600", "_transType=paymentRdo",
               "_transDate=" & Date.Today.ToString("MM/dd/yyyy"), "rowid=0", "gridname=projectinvoiceGrd", "btnapplyamount=Apply")
        b.Html = detail
        Dim fields = {"selectedtranstype=paymentRdo", "transtype=paymentRdo", "amountTxt=600", "transDate=" & Date.Today.ToString("MM/dd/yyyy"),
                      "ddlproject=" & project.ToString(), "ddlprojectname=" & project.ToString()}
        ' The 50 over is allocated to the project, then Done is posted with 0 left.
        b.Post(page, fields.Concat({"amounttoapplyTxt=50", "btnallocatfund=Allocate"}).ToArray())
        b.Post(page, fields.Concat({"amounttoapplyTxt=0", "donBtn=Done"}).ToArray())
        ' The 50 kept on the project is stored as an item of type Overpayment.
        Assert.Equal(50.0, CDbl(_f.Scalar("SELECT amount FROM transaction_items WHERE project_id = @p0 AND trans_type = 'Overpayment'", project)))
        Return Tuple.Create(b, project)
    End Function

    <Fact>
    Public Sub Overpayment_KeptOnTheProject_IsRefundedFromItsTransactions()
        Dim over = Overpaid("B-3018")
        Dim b As Browser = over.Item1, project As Guid = over.Item2
        ' The project's transactions offer the 50 back; the refund is made.
        b.Get("Project/ProjectDetailView.aspx?pid=" & project.ToString() & "&page=Project").Get("Billing/ProjectTransaction.aspx")
        ' The 50 owed back is shown in parentheses, as a negative amount.
        Assert.Contains(">($50.00)<", b.Html)
        ' The refund is raised as fp_refund, with 50 in hdnAmountToApply.
        b.Post("Billing/ProjectTransaction.aspx", "__EVENTTARGET=fp_refund", "hdnAmountToApply=50")
        ' A Refund item of 50 on the project.
        Assert.Equal(50.0, CDbl(_f.Scalar("SELECT amount FROM transaction_items WHERE project_id = @p0 AND trans_type = 'Refund'", project)))
    End Sub

    <Fact>
    Public Sub FinalizeDraft_WithTwoOverpaymentsOnTheProject_IsPaidFromBoth()
        Dim project = NewProject("B-3073", True, 500D)
        Dim b = Generate(Start(), project)
        ' Two Overpayment items, 100 and 150, are written straight to transaction_items, each
        ' under its own new trans_id.
        For Each amount In {100, 150}
            _f.Scalar("INSERT INTO transaction_items (transaction_item_id, trans_id, project_id, trans_type, amount, ol_client_id) VALUES (NEWID(), NEWID(), @p0, 'Overpayment', @p1, 1)", project, amount)
        Next
        OnDraft(b, project, "btnFinalizeInvoice")
        ' Finalizing the 500 draft draws on both: 100 + 150 = 250 paid, and 500 - 250 = 250
        ' remaining.
        Assert.Equal(250.0, CDbl(_f.Scalar("SELECT invoice_paid FROM invoice WHERE project_id = @p0", project)))
        Assert.Equal(250.0, CDbl(_f.Scalar("SELECT invoice_remaining FROM invoice WHERE project_id = @p0", project)))
    End Sub


    <Fact>
    Public Sub History_ByPayment_ShowsThePaidInvoiceOnlyAsFullyPaid()
        ' 550 pays the invoice in full.
        Dim paid = Pay("B-3019", "550")
        Dim b As Browser = paid.Item1, only As String = "ddlprojects=" & paid.Item2.ToString()   ' its project's invoices
        b.Get("Billing/Billing_History.aspx").Post("Billing/Billing_History.aspx", only, "__EVENTTARGET=ddlprojects")
        Assert.Contains(">B-3019<", b.Html)
        ' The first payment choice leaves the fully paid invoice out; the second lists it.
        b.Post("Billing/Billing_History.aspx", only, "ddlpaymentlst=1", "__EVENTTARGET=ddlpaymentlst")
        Assert.DoesNotContain(">B-3019<", b.Html)
        b.Post("Billing/Billing_History.aspx", only, "ddlpaymentlst=2", "__EVENTTARGET=ddlpaymentlst")
        Assert.Contains(">B-3019<", b.Html)
    End Sub


    <Fact>
    Public Sub Payment_Deleted_GivesTheInvoiceItsBalanceBack()
        Dim paid = Pay("B-3020", "200")
        ' The payment's transaction id, found through its item on the project.
        Dim page As String = "Billing/TransactionDetail.aspx?TransID=" & _f.Scalar("SELECT trans_id FROM transaction_items WHERE project_id = @p0", paid.Item2).ToString()
        Dim b As Browser = paid.Item1.Get(page)
        ' The window opens with the payment's 200.
        Assert.Matches("value=""200""[^>]*name=""amountTxt""", b.Html)
        ' Delete is raised with the transaction type posted alongside it.
        b.Post(page, "__EVENTTARGET=Delete", "transtype=paymentRdo")
        ' The invoice is back at 550 due, and the project has no items left.
        Assert.Equal(550.0, CDbl(_f.Scalar("SELECT invoice_remaining FROM invoice WHERE project_id = @p0", paid.Item2)))
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM transaction_items WHERE project_id = @p0", paid.Item2)))
    End Sub


    <Fact>
    Public Sub PrintDraft_OpensTheInvoiceInTheReportViewer()
        Dim project = NewProject("B-3021", True, 75D)
        Dim b = Generate(Start(), project)
        OnDraft(b, project, "lnkPrint")
        ' The viewer runs in the Report Center's application: the numbers go to it under a key.
        Dim open As Match = Regex.Match(b.Html, "window\.open\('\.\./(Main/ReportCenter\.aspx\?LoadApp=BULKINVOICE&InvoiceNos=(INV_NUMS_[^']*))'")
        Assert.True(open.Success, b.Html)
        ' AOSTable holds the numbers under that key, and the draft's number is among them.
        Assert.Contains(CStr(_f.Scalar("SELECT invoice_number FROM invoice WHERE project_id = @p0", project)), CStr(_f.Scalar("SELECT ParamValue FROM AOSTable WHERE ParamName = @p0", open.Groups(2).Value)))
        b.Get(open.Groups(1).Value)
        ' The Report Center page is expected to send the browser on: Location holds the viewer's
        ' address with an encrypted ReportCenterReportInfo.
        Assert.Contains("/ReportCenter/Default.aspx?LoadApp=BULKINVOICE&ReportCenterReportInfo=", b.Location)
        ' The query string is parsed from the "?" onward.
        Dim info = Web.HttpUtility.ParseQueryString(b.Location.Substring(b.Location.IndexOf("?"c)))
        ' Decrypted with LorleNia.mdlEncryption.DoDecryptSafeMode, the info passes the same key
        ' on.
        Assert.Contains("&InvoiceNos=" & open.Groups(2).Value, LorleNia.mdlEncryption.DoDecryptSafeMode(info("ReportCenterReportInfo")))
    End Sub


    <Fact>
    Public Sub EmailOutstanding_HandsTheInvoiceAndTheClientsBillingEmailToTheReportCenter()
        Dim project = NewProject("B-3022", True, 410D)
        ' The client's billing address with its e-mail, as the contact pages save them.
        Dim client As Guid = CType(_f.Scalar("SELECT contact_id FROM project WHERE project_id = @p0", project), Guid), address As Guid = Guid.NewGuid()
        ' The address is flagged as the client's billing address, and the e-mail row hangs off it
        ' by address_id.
        _f.Scalar("INSERT INTO address (address_id, contact_id, billing_flag, tab_name, ol_client_id) VALUES (@p0, @p1, 1, 'Business', 1)", address, client)
        _f.Scalar("INSERT INTO communications (communication_id, address_id, contact_id, description, communication_type_id, ol_Client_ID) VALUES (NEWID(), @p0, @p1, 'ap@b3022.test', '00000002-0000-0000-0000-000000000000', 1)", address, client)
        Dim b = Generate(Start(), project)
        OnDraft(b, project, "btnFinalizeInvoice")
        Listing(b, "Billing/Billing_Outstanding.aspx", "ddlprojects=" & project.ToString())
        ' The checkbox in the project's own row: the first chkSelect after the id and before
        ' "</tr>", found lazily and across lines.
        Dim box As Match = Regex.Match(b.Html, project.ToString() & "(?:(?!</tr>).)*?name=""(outstandingGrd\$ctl\d+\$chkSelect)""", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        Assert.True(box.Success, b.Html)
        ' sendEmails is raised with argument "false" and the row ticked.
        b.Post("Billing/Billing_Outstanding.aspx", "ddlprojects=" & project.ToString(), box.Groups(1).Value & "=on", "__EVENTTARGET=sendEmails", "__EVENTARGUMENT=false")
        Dim number As String = _f.Scalar("SELECT invoice_number FROM invoice WHERE project_id = @p0", project).ToString()
        ' The Report Center opens with the invoice number, a comma, IsEmail=True and the billing
        ' e-mail URL-encoded.
        Assert.Contains("window.open('../Main/ReportCenter.aspx?LoadApp=INVOICE&InvoiceNo=" & number & ",&IsEmail=True&EmailString=ap%40b3022.test", b.Html)
    End Sub

    <Fact>
    Public Sub ClientRefund_OfTheOverpayment_ClearsTheClientsBalance()
        Dim over = Overpaid("B-3023")
        ' The client of the overpaid project, whose refund window is opened next.
        Dim client As Guid = CType(_f.Scalar("SELECT contact_id FROM project WHERE project_id = @p0", over.Item2), Guid)
        ' The client's transactions offer its balance (-50) back; the refund window opens with it.
        Dim page As String = "Billing/TransactionDetail.aspx?ContactID=" & client.ToString() & "&TransID=New&Refund=-50&RQF=CONTACT"
        Dim b = over.Item1.Get(page)
        ' The 50 shows as positive in the amount box, and the refund radio is checked.
        Assert.Matches("value=""50""[^>]*name=""amountTxt""", b.Html)
        Assert.Matches("id=""refundRdo""[^>]*checked", b.Html)
        Dim fields = {"selectedtranstype=refundRdo", "transtype=refundRdo", "amountTxt=50", "transDate=" & Date.Today.ToString("MM/dd/yyyy"),
                      "ddlproject=" & over.Item2.ToString(), "ddlprojectname=" & over.Item2.ToString()}
        ' Allocated to the project with 50 to apply, then Done with 0.
        b.Post(page, fields.Concat({"amounttoapplyTxt=50", "btnallocatfund=Allocate"}).ToArray())
        b.Post(page, fields.Concat({"amounttoapplyTxt=0", "donBtn=Done"}).ToArray())
        Assert.Contains("closeMe();", b.Html)
        ' The refund is booked on the project as a Refund item of 50.
        Assert.Equal(50.0, CDbl(_f.Scalar("SELECT amount FROM transaction_items WHERE project_id = @p0 AND trans_type = 'Refund'", over.Item2)))
        ' The refund's transaction, flagged flag_refund 1, belongs to the client.
        Assert.Equal(client, CType(_f.Scalar("SELECT contact_id FROM transaction_table WHERE flag_refund = 1 AND trans_id IN (SELECT trans_id FROM transaction_items WHERE project_id = @p0)", over.Item2), Guid))
        ' The window is reopened to read the client's balance.
        b.Get(page)
        Assert.Matches("value=""\$?0(\.00)?""[^>]*name=""amountbalanceTxt""", b.Html)   ' the client owes and is owed nothing
    End Sub

    <Fact>
    Public Sub InvoiceOptions_FinalizeDraftWithRetainer_PaysTheInvoiceFromTheRetainer()
        Dim project = NewProject("B-3024", True, 140D)
        ' 300 is paid in as a retainer before the draft is made.
        Dim b = Retain(Start(), project, "300")
        Generate(b, project)
        b.Get("Project/ProjectDetailView.aspx?pid=" & project.ToString() & "&page=Project").Get("Billing/ProjectBilling.aspx").Get("Billing/ProjectOptions.aspx")
        ' The options frame offers the finalize-with-retainer link.
        Assert.Contains("id=""lnkFinRetDraft""", b.Html)
        ' 300.00 available, with or without "$", in either attribute order.
        Assert.Matches("name=""txtRetAvail""[^>]*value=""\$?300\.00""|value=""\$?300\.00""[^>]*name=""txtRetAvail""", b.Html)
        ' 140 of the 300 is applied to the invoice of 140.
        b.Post("Billing/ProjectOptions.aspx", "txtRetAvail=300", "txtRetApply=140", "txtInvAmt=140", "__EVENTTARGET=lnkFinRetDraft")
        Assert.Equal(1, CInt(_f.Scalar("SELECT flag_finalized FROM invoice WHERE project_id = @p0", project)))
        ' 140 - 140 leaves nothing due, and 300 - 140 = 160 stays in the retainer.
        Assert.Equal(0.0, CDbl(_f.Scalar("SELECT invoice_remaining FROM invoice WHERE project_id = @p0", project)))
        Assert.Equal(160.0, CDbl(_f.Scalar("SELECT clc_project_retainer_balance FROM project WHERE project_id = @p0", project)))
    End Sub

    ''' <summary>The project's invoice options, reached from its detail view and billing tab.</summary>
    Private Function Options(ByVal b As Browser, ByVal project As Guid) As Browser
        b.Get("Project/ProjectDetailView.aspx?pid=" & project.ToString() & "&page=Project").Get("Billing/ProjectBilling.aspx").Get("Billing/ProjectOptions.aspx")
        ' Fails with the page's markup as the message when the frame does not answer 200.
        Assert.True(b.Status = 200, b.Html)
        Return b
    End Function

    <Fact>
    Public Sub InvoiceOptions_NewInvoice_BillsTheSlipsIntoADraft()
        Dim project = NewProject("B-3025", True, 230D)
        Dim b = Options(Start(), project)
        ' No draft yet, so there is no delete-draft link.
        Assert.DoesNotContain("id=""lnkDelDraft""", b.Html)
        ' Submitted with the invoice and cut-off dates set to today and the Continue button.
        b.Submit("Billing/ProjectOptions.aspx", "hdninvoicedate=" & Date.Today.ToString("MM/dd/yyyy"), "hdncutofenddate=" & Date.Today.ToString("MM/dd/yyyy"), "btnContinue=btnContinue")
        ' The draft bills the one slip of 230.
        Assert.Equal(230.0, CDbl(_f.Scalar("SELECT invoice_amount FROM invoice WHERE project_id = @p0 AND flag_draft = 1", project)))
        ' The returned page now offers the draft's delete link.
        Assert.Contains("id=""lnkDelDraft""", b.Html)
    End Sub

    <Fact>
    Public Sub InvoiceOptions_DeleteDraft_RemovesItAndFreesTheSlips()
        Dim project = NewProject("B-3026", True, 160D)
        ' A draft is made on Billing_Projects, then the same session opens the options frame.
        Dim b = Options(Generate(Start(), project), project)
        ' lnkDelDraft is raised as a postback.
        b.Post("Billing/ProjectOptions.aspx", "__EVENTTARGET=lnkDelDraft")
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM invoice WHERE project_id = @p0", project)))
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM time_expense WHERE project_id = @p0 AND completion_image LIKE '%slip_draft%'", project)))
        ' The delete link is gone from the page.
        Assert.DoesNotContain("id=""lnkDelDraft""", b.Html)
    End Sub

    <Fact>
    Public Sub InvoiceOptions_ViewDraft_OpensItInTheReportCenter()
        Dim project = NewProject("B-3027", True, 60D)
        Dim b = Options(Generate(Start(), project), project)
        ' lnkViewDraft is raised as a postback.
        b.Post("Billing/ProjectOptions.aspx", "__EVENTTARGET=lnkViewDraft")
        Dim number As String = _f.Scalar("SELECT invoice_number FROM invoice WHERE project_id = @p0 AND flag_draft = 1", project).ToString()
        ' The draft's number must be followed by "&", so a longer number sharing its start cannot
        ' match.
        Assert.Contains("window.open('../Main/ReportCenter.aspx?LoadApp=INVOICE&InvoiceNo=" & number & "&", b.Html)
    End Sub

    <Fact>
    Public Sub InvoiceOptions_FinalizeAndPrint_FinalizesTheDraftAndOpensIt()
        Dim project = NewProject("B-3028", True, 70D)
        Dim b = Options(Generate(Start(), project), project)
        ' Finalizing and printing happen in one postback.
        b.Post("Billing/ProjectOptions.aspx", "__EVENTTARGET=lnkFinDraftAndPrint")
        ' The number is read from the finalized row.
        Dim number As String = _f.Scalar("SELECT invoice_number FROM invoice WHERE project_id = @p0 AND flag_finalized = 1", project).ToString()
        Assert.Contains("window.open('../Main/ReportCenter.aspx?LoadApp=INVOICE&InvoiceNo=" & number & "&", b.Html)
    End Sub

    <Fact>
    Public Sub InvoiceOptions_FinalizeWithRetainerAndPrint_PaysFromTheRetainerAndOpensIt()
        Dim project = NewProject("B-3029", True, 120D)
        ' 200 is paid in as a retainer first.
        Dim b = Retain(Start(), project, "200")
        Options(Generate(b, project), project)
        ' 120 of the 200 is applied to the 120 invoice.
        b.Post("Billing/ProjectOptions.aspx", "txtRetAvail=200", "txtRetApply=120", "txtInvAmt=120", "__EVENTTARGET=lnkFinRetDraftAndPrint")
        Assert.Equal(0.0, CDbl(_f.Scalar("SELECT invoice_remaining FROM invoice WHERE project_id = @p0 AND flag_finalized = 1", project)))
        ' 200 - 120 = 80 left in the retainer.
        Assert.Equal(80.0, CDbl(_f.Scalar("SELECT clc_project_retainer_balance FROM project WHERE project_id = @p0", project)))
        Dim number As String = _f.Scalar("SELECT invoice_number FROM invoice WHERE project_id = @p0", project).ToString()
        Assert.Contains("window.open('../Main/ReportCenter.aspx?LoadApp=INVOICE&InvoiceNo=" & number & "&", b.Html)
    End Sub

    <Fact>
    Public Sub InvoiceOptions_FlatTax_IsSetOnTheProjectAndItsSlips()
        Dim project = NewProject("B-3030", True, 100D)
        _f.Scalar("UPDATE time_expense SET tax1 = 0, flag_tax1 = 0 WHERE project_id = @p0", project)   ' as a slip saved under no tax
        Dim b = Options(Start(), project)
        ' Flat rate with 7 in the rate box, submitted through the tax dialog's done button.
        b.Submit("Billing/ProjectOptions.aspx", "ddlTaxType=flat_rate", "txtapplyPST=7", "btntaxdone=btntaxdone")
        Assert.Equal("flat_rate", _f.Scalar("SELECT tax_method FROM project_bill WHERE project_id = @p0", project).ToString())
        ' The 7 is stored as 0.07, compared to 6 decimal places.
        Assert.Equal(0.07, CDbl(_f.Scalar("SELECT tax_rate1 FROM project_bill WHERE project_id = @p0", project)), 6)
        ' The slip of 100 carries 100 x 1.07 = 107 with tax.
        Assert.Equal(107.0, CDbl(_f.Scalar("SELECT total_with_tax FROM time_expense WHERE project_id = @p0", project)), 2)
        ' The page comes back with flat_rate selected.
        Assert.Contains("<option selected=""selected"" value=""flat_rate"">", b.Html)
    End Sub

    <Fact>
    Public Sub InvoiceOptions_FlatTax_KeepsAnHourlySlipsHoursTimesRateAndAFlatRateSlipsRate()
        Dim project = NewProject("B-3074", True, 250D, 100D)
        _f.Scalar("UPDATE time_expense SET tax1 = 0, flag_tax1 = 0 WHERE project_id = @p0", project)
        _f.Scalar("UPDATE time_expense SET rate_type_id = 1 WHERE project_id = @p0 AND total = 250", project)             ' 2.5 hours at 100
        _f.Scalar("UPDATE time_expense SET rate_type_id = 2, hours = 3 WHERE project_id = @p0 AND total = 100", project)  ' a flat 100 for 3 hours
        Dim b = Options(Start(), project)
        b.Submit("Billing/ProjectOptions.aspx", "ddlTaxType=flat_rate", "txtapplyPST=7", "btntaxdone=btntaxdone")
        ' The hourly slip's total stays at 2.5 x 100 = 250, and it carries 250 x 1.07 = 267.5 with
        ' tax.
        Assert.Equal(250.0, CDbl(_f.Scalar("SELECT total FROM time_expense WHERE project_id = @p0 AND rate_type_id = 1", project)), 2)
        Assert.Equal(267.5, CDbl(_f.Scalar("SELECT total_with_tax FROM time_expense WHERE project_id = @p0 AND rate_type_id = 1", project)), 2)
        ' The flat slip keeps its 100 although 3 hours x 100 would be 300, and carries 107 with
        ' tax.
        Assert.Equal(100.0, CDbl(_f.Scalar("SELECT total FROM time_expense WHERE project_id = @p0 AND rate_type_id = 2", project)), 2)
        Assert.Equal(107.0, CDbl(_f.Scalar("SELECT total_with_tax FROM time_expense WHERE project_id = @p0 AND rate_type_id = 2", project)), 2)
    End Sub

    <Fact>
    Public Sub InvoiceTaxDialog_ListsTheProjectsJobCodesWithTheirTaxRates()
        Dim project = NewProject("B-3031", True)
        ' The job code's rates: tax_tworates_userate1 set to 1 and a slip-specific rate of 0.05.
        _f.Scalar("UPDATE project_job_code SET tax_tworates_userate1 = 1, tax_slipspecific_rate = 0.05 WHERE project_id = @p0", project)
        ' The tax dialog, opened after the options frame in the same session.
        Dim b = Options(Start(), project).Get("Billing/dlgInvoiceTax.aspx")
        ' The dialog's row for Design: the name, 0.05, 1 and 0.
        Assert.Matches("<td>Design</td><td>0\.05</td><td>1</td><td>0</td>", b.Html)
        ' two_rates is offered among the tax types but not selected.
        Assert.Contains("<option value=""two_rates"">", b.Html)
    End Sub

    <Fact>
    Public Sub QuickBooksSync_RegistersTheSyncingUserAndHandsOverTheConnection()
        ' The page is only opened; nothing is posted.
        Dim b = Start().Get("Billing/frmQBSync.aspx")
        Assert.True(b.Status = 200, b.Html)
        ' After the page opens, AOSTable's AOQB_SYNC_USER_ID row holds the Admin user's id.
        Assert.Equal(_f.AdminID, Guid.Parse(_f.Scalar("SELECT ParamValue FROM AOSTable WHERE ParamName = 'AOQB_SYNC_USER_ID'").ToString()))
        ' The hidden hdnConnection value, with name before or after value. Only one alternative
        ' matches, so one group stays empty.
        Dim field As Match = Regex.Match(b.Html, "name=""hdnConnection""[^>]*value=""AO_ENCRYPTED_CONNECTION_([^""]*)""|value=""AO_ENCRYPTED_CONNECTION_([^""]*)""[^>]*name=""hdnConnection""")
        Assert.True(field.Success, b.Html)
        ' Joining the two groups yields the one that matched; it is HTML-decoded, then
        ' URL-decoded.
        Dim sealed As String = Web.HttpUtility.UrlDecode(Web.HttpUtility.HtmlDecode(field.Groups(1).Value & field.Groups(2).Value))
        ' Once decrypted, it must contain the catalog fragment given here.
        Assert.Contains("Initial|.Catalog=AOTest", LorleNia.mdlEncryption.DoDecryptSafeMode(sealed))
    End Sub

    <Fact>
    Public Sub TransactionItem_Removed_GivesTheInvoiceItsDueBack()
        Dim project = NewProject("B-3032", True, 300D)
        Dim b = Generate(Start(), project)
        OnDraft(b, project, "btnFinalizeInvoice")
        Dim page As String = "Billing/TransactionDetail.aspx?ProjectID=" & project.ToString() & "&TransID=New"
        ' The markup is kept for the Done post after the invoice list.
        Dim detail As String = b.Get(page).Html
        b.Get("Billing/TransactionDetailInvoiceList.aspx")
        ' 120 is applied to the 300 invoice.
        b.Post("Billing/TransactionDetailInvoiceList.aspx", "_transAmount=120", "_transAmountApply=120", "_transType=paymentRdo",
               "_transDate=" & Date.Today.ToString("MM/dd/yyyy"), "rowid=0", "gridname=projectinvoiceGrd", "btnapplyamount=Apply")
        Assert.Matches(">180\.00<", b.Html)                                     ' the invoice's due after the item
        ' Selecting the first row of transItemDetailGrd removes the item applied above.
        b.Post("Billing/TransactionDetailInvoiceList.aspx", "__EVENTTARGET=transItemDetailGrd", "__EVENTARGUMENT=Select$0")
        Assert.Matches(">300\.00<", b.Html)                                     ' its due again
        b.Html = detail
        ' Done is posted with the 120 typed but no item left on any invoice.
        b.Post(page, "amountTxt=120", "transDate=" & Date.Today.ToString("MM/dd/yyyy"), "transtype=paymentRdo", "selectedtranstype=paymentRdo", "donBtn=Done")
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM transaction_items WHERE project_id = @p0", project)))
        ' The invoice stays at 300 due, and no item was written.
        Assert.Equal(300.0, CDbl(_f.Scalar("SELECT invoice_remaining FROM invoice WHERE project_id = @p0", project)))
    End Sub

    ''' <summary>The value a chart page shows for the series in the month of the date (0 when it shows none).</summary>
    Private Shared Function ChartValue(ByVal b As Browser, ByVal page As String, ByVal series As String, ByVal day As Date) As Decimal
        b.Get("Main/" & page & ".aspx")
        Assert.True(b.Status = 200, b.Html)
        ' Finds the row for the series and the month written "M/yyyy" with no leading zero, since
        ' day.Month is an Integer; a March day gives "3/" followed by the year.
        Dim m As Match = Regex.Match(b.Html, "<td>" & series & "</td><td>" & day.Month & "/" & day.Year & "</td><td>([\d.]+)</td>")
        ' A missing row counts as 0, so a month with nothing in it still compares.
        Return If(m.Success, Decimal.Parse(m.Groups(1).Value, Globalization.CultureInfo.InvariantCulture), 0D)
    End Function

    <Fact>
    Public Sub InvoicingAndProfitabilityCharts_FollowTheFinalizedInvoice()
        Dim b = Start()
        ' Both chart values are read before the invoice exists, so earlier tests' amounts cancel
        ' out.
        Dim invoiced As Decimal = ChartValue(b, "Invoicing", "Invoices", Date.Today), gross As Decimal = ChartValue(b, "Profitability", "Gross", Date.Today)
        Dim project = NewProject("B-3033", True, 330D)
        ' A draft of one slip of 330, finalized.
        OnDraft(Generate(b, project), project, "btnFinalizeInvoice")
        ' The invoice adds its 330 both to this month's Invoices and to Gross.
        Assert.Equal(invoiced + 330D, ChartValue(b, "Invoicing", "Invoices", Date.Today))
        Assert.Equal(gross + 330D, ChartValue(b, "Profitability", "Gross", Date.Today))
        ' A saved date filter (the month before the slip's) leaves the slip's month off the chart.
        Dim slip As Date = Date.Today.AddDays(-1), month As New Date(slip.Year, slip.Month, 1), chart As New Guid("969EA518-5D3C-4FC1-AAF7-629D435A1206")
        ' The range runs from the first day of the month before to the day before month, which is
        ' the whole previous month. It is saved as a Custom range for the Admin user on the
        ' Dashboard.
        _f.Scalar("INSERT INTO ChartFilters (chart_filter_id, chart_id, user_id, form_name, dateFrom, dateTo, filter_range, ol_client_id) VALUES (NEWID(), @p0, @p1, 'Dashboard', @p2, @p3, 'Custom', 1)",
                  chart, _f.AdminID, month.AddMonths(-1), month.AddDays(-1))
        ' Finally removes the filter even when the assertion fails, so later chart reads by this
        ' user are not filtered.
        Try
            Assert.DoesNotContain("<td>Cost</td><td>" & slip.Month & "/" & slip.Year & "</td>", b.Get("Main/Profitability.aspx").Html)
        Finally
            _f.Scalar("DELETE FROM ChartFilters WHERE chart_id = @p0 AND user_id = @p1", chart, _f.AdminID)
        End Try
    End Sub

    <Fact>
    Public Sub PaymentsChart_FollowsThePayment()
        Dim before As Decimal = ChartValue(Start(), "Payments", "Payments", Date.Today)
        Dim b As Browser = Pay("B-3034", "200").Item1
        ' This month's payments go up by the 200 paid.
        Assert.Equal(before + 200D, ChartValue(b, "Payments", "Payments", Date.Today))
    End Sub

    <Fact>
    Public Sub RealisationChart_SharesTheMonthsHoursByCharge()
        ' A month no other slip is in: 3 chargeable hours and 1 hour of no charge.
        Dim project = NewProject("B-3035", True, 300D, 100D)
        ' Eleven months back: the date both slips are moved to.
        Dim day As Date = Date.Today.AddMonths(-11)
        _f.Scalar("UPDATE time_expense SET slip_date = @p1 WHERE project_id = @p0", project, day)
        ' The 100 slip, 1 hour, is set to no charge; the 300 slip stays chargeable at 3 hours.
        _f.Scalar("UPDATE time_expense SET charge_status_id = 0 WHERE project_id = @p0 AND hours = 1", project)
        Dim b = Start()
        ' 3 of the 4 hours charged gives 75; 1 of 4 gives 25.
        Assert.Equal(75D, ChartValue(b, "Realisation", "Charge", day))
        Assert.Equal(25D, ChartValue(b, "Realisation", "No Charge", day))
    End Sub

    <Fact>
    Public Sub TransactionSearch_ByProjectNumber_ListsItsTransactions_AndFindAllListsEvery()
        ' A payment on another project, which the search by B-3036 must leave out.
        Pay("B-3037", "150")
        Dim b As Browser = Pay("B-3036", "200").Item1
        b.Get("Search/TransactionSearch.aspx?Page=Billing")
        ' Searches by project number, then posts the search button.
        b.Post("Search/TransactionSearch.aspx?Page=Billing", "txtproject_number_ft=B-3036", "btnsearch=btnsearch")
        b.Html = b.Html.Substring(0, b.Html.IndexOf("</html>"))   ' the list the search hands over to (xsp4 writes the search page after it)
        ' The row: client name, a cell of any text, Payment, then 200.
        Assert.Matches("Client of B-3036</td><td>[^<]*</td><td>Payment</td><td>200</td>", b.Html)
        Assert.DoesNotContain("Client of B-3037", b.Html)
        ' Find all, posted to the transaction list the search handed over to.
        b.Post("ListForms/TransactionList.aspx?requestFromSearch=true&Page=Billing", "__EVENTTARGET=lnkbtnFindAll")
        Assert.Contains("Client of B-3036", b.Html)
        Assert.Matches("Client of B-3037</td><td>[^<]*</td><td>Payment</td><td>150</td>", b.Html)
        ' The list printed: the report of the transactions it lists.
        b.Post("ListForms/TransactionList.aspx?requestFromSearch=true&Page=Billing", "__EVENTTARGET=lnkPrintTransactionslist")
        ' Printing opens the Report Center with the selection formula passed through its
        ' CR_SELFOR_ key.
        Dim open As Match = Regex.Match(b.Html, "window\.open\('\.\./Main/ReportCenter\.aspx\?LoadApp=CONTEXTREPORT&SessionName=ReportDocument_Transaction\+List&sort=&SelectionFormula=(CR_SELFOR_[^']*)'")
        Assert.True(open.Success, b.Html)
        ' AOSTable holds the formula under that key.
        Dim formula As String = CStr(_f.Scalar("SELECT ParamValue FROM AOSTable WHERE ParamName = @p0", open.Groups(1).Value))
        ' The formula names B-3037's transaction id, which only Find all listed; compared ignoring
        ' case.
        Assert.Contains(_f.Scalar("SELECT T.trans_id FROM transaction_table T INNER JOIN project P ON P.contact_id = T.contact_id WHERE P.project_number = 'B-3037'").ToString(), formula, StringComparison.OrdinalIgnoreCase)
    End Sub

    <Fact>
    Public Sub ProjectTransactionList_ShowsThePaymentOnItsInvoice()
        Dim paid = Pay("B-3038", "200")
        ' The project's transaction list frame.
        Dim b = paid.Item1.Get("Project/ProjectDetailView.aspx?pid=" & paid.Item2.ToString() & "&page=Project").Get("Project/TransactionList.aspx")
        Dim number As String = _f.Scalar("SELECT invoice_number FROM invoice WHERE project_id = @p0", paid.Item2).ToString()
        ' The invoice number, a cell of any text, 200, then 0.
        Assert.Matches("<td>" & number & "</td><td>[^<]*</td><td>200</td><td>0</td>", b.Html)
    End Sub

    <Fact>
    Public Sub ProjectInvoicesList_ShowsTheFinalizedInvoicesAndTheirTotal()
        Dim project = NewProject("B-3040", True, 180D)
        Dim b = Generate(Start(), project)
        OnDraft(b, project, "btnFinalizeInvoice")
        Dim number As String = _f.Scalar("SELECT invoice_number FROM invoice WHERE project_id = @p0", project).ToString()
        _f.Scalar("UPDATE time_expense SET completion_image = '../AO_Images/slip_complete.png', invoice_id = NULL, slip_date = @p1 WHERE project_id = @p0", project, Date.Today)   ' a new slip of 180, drafted
        ' A second Generate drafts that slip again.
        Generate(b, project)
        b.Get("Project/ProjectDetailView.aspx?pid=" & project.ToString() & "&page=Project").Get("Billing/projectinvoicesList.aspx")
        ' The finalized row: the number, the method label, six numeric cells, then 180.00.
        Assert.Matches("<td>" & number & "</td><td><span[^>]*>Hourly-Rate</span></td>(<td>[\d.]+</td>){6}<td>180\.00</td>", b.Html)
        Assert.Equal(1, Regex.Matches(b.Html, ">Hourly-Rate<").Count)   ' the draft is not listed
        Assert.Matches("<td>\D?180\.00</td><td>&nbsp;</td>\s*</tr>", b.Html)   ' the footer's total (in the server culture's currency)
        ' The Invoices tab's from and to dates: a range after the invoice's date leaves it out of the list, one around it keeps it.
        Dim day = Function(d As Integer) Date.Today.AddDays(d).ToString("MM/dd/yyyy", Globalization.CultureInfo.InvariantCulture)
        ' From tomorrow to 30 days on, a range after the invoice's date.
        b.Get("Billing/ProjectBilling.aspx").Get("Billing/ProjectInvoices.aspx").Post("Billing/ProjectInvoices.aspx", "invoicefromdateTxt=" & day(1), "invoicetodateTxt=" & day(30))
        ' The list is read after the range is posted, as a separate frame.
        b.Get("Billing/projectinvoicesList.aspx")
        Assert.True(b.Status = 200, b.Html)
        Assert.DoesNotContain("<td>" & number & "</td>", b.Html)
        ' From yesterday to today, a range around the invoice's date.
        b.Get("Billing/ProjectInvoices.aspx").Post("Billing/ProjectInvoices.aspx", "invoicefromdateTxt=" & day(-1), "invoicetodateTxt=" & day(0))
        Assert.Contains("<td>" & number & "</td>", b.Get("Billing/projectinvoicesList.aspx").Html)
    End Sub

    ''' <summary>A finalized invoice of the project and the History page listing it; the invoice's number.</summary>
    Private Function OnHistory(ByVal number As String, ByVal amount As Decimal) As Tuple(Of Browser, String, Guid)
        Dim project = NewProject(number, True, amount)
        Dim b = Generate(Start(), project)
        OnDraft(b, project, "btnFinalizeInvoice")
        b.Get("Billing/Billing_History.aspx").Post("Billing/Billing_History.aspx", "ddlprojects=" & project.ToString(), "__EVENTTARGET=ddlprojects")   ' its project's invoices only
        ' The tuple holds the browser, the invoice number and the project.
        Return Tuple.Create(b, _f.Scalar("SELECT invoice_number FROM invoice WHERE project_id = @p0", project).ToString(), project)
    End Function

    <Fact>
    Public Sub History_InvoiceLink_OpensTheInvoiceInTheReportCenter()
        Dim h = OnHistory("B-3041", 95D)
        ' generateInvoice is posted with the invoice number as its argument, as the row's link
        ' posts it.
        h.Item1.Post("Billing/Billing_History.aspx", "ddlprojects=" & h.Item3.ToString(), "__EVENTTARGET=generateInvoice", "__EVENTARGUMENT=" & h.Item2)
        Assert.Contains("window.open('../Main/ReportCenter.aspx?LoadApp=INVOICE&InvoiceNo=" & h.Item2 & "&", h.Item1.Html)
    End Sub

    <Fact>
    Public Sub History_PrintSelected_OpensTheTickedInvoicesInTheReportViewer()
        Dim h = OnHistory("B-3042", 85D)
        Dim box As Match = Regex.Match(h.Item1.Html, "name=""(historyGrd\$ctl\d+)\$chkSelect""")   ' its one row
        Assert.True(box.Success, h.Item1.Html)
        ' The row's checkbox is ticked and lnkPrint raised.
        h.Item1.Post("Billing/Billing_History.aspx", "ddlprojects=" & h.Item3.ToString(), box.Groups(1).Value & "$chkSelect=on", "__EVENTTARGET=lnkPrint")
        ' The printed invoices go to the viewer under an INV_NUMS_ key.
        Assert.Contains("window.open('../Main/ReportCenter.aspx?LoadApp=BULKINVOICE&InvoiceNos=INV_NUMS_", h.Item1.Html)
    End Sub

    ''' <summary>The project's invoice options form (OptionsFrm), reached from its detail view.</summary>
    Private Function OptionsForm(ByVal b As Browser, ByVal project As Guid) As Browser
        ' The detail view first, then OptionsFrm directly.
        b.Get("Project/ProjectDetailView.aspx?pid=" & project.ToString() & "&page=Project").Get("Billing/OptionsFrm.aspx")
        Assert.True(b.Status = 200, b.Html)
        Return b
    End Function

    <Fact>
    Public Sub OptionsForm_Continue_CreatesTheDraft()
        ' (The form sends no time/expense choice, so an hourly draft made here bills no slips.)
        Dim project = NewProject("B-3044", True, 210D)
        Dim b = OptionsForm(Start(), project)
        ' No draft yet, so there is no finalize button.
        Assert.DoesNotContain("id=""FinalizeBtn""", b.Html)
        ' Submitted with today's invoice and cut-off dates and ContinueBtn.
        b.Submit("Billing/OptionsFrm.aspx", "hdninvoicedate=" & Date.Today.ToString("MM/dd/yyyy"), "hdncutofenddate=" & Date.Today.ToString("MM/dd/yyyy"), "ContinueBtn=ContinueBtn")
        Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM invoice WHERE project_id = @p0 AND flag_draft = 1", project)))
        ' The page alerts that the invoice was made and now offers FinalizeBtn.
        Assert.Contains("alert('Invoice created successfully')", b.Html)
        Assert.Contains("id=""FinalizeBtn""", b.Html)
    End Sub

    <Fact>
    Public Sub OptionsForm_Finalize_FinalizesTheDraft()
        Dim project = NewProject("B-3045", True, 110D)
        Dim b = OptionsForm(Generate(Start(), project), project)
        ' FinalizeBtn is posted as a button.
        b.Post("Billing/OptionsFrm.aspx", "FinalizeBtn=FinalizeBtn")
        Assert.True(b.Status = 200, b.Html)
        Assert.Equal(1, CInt(_f.Scalar("SELECT flag_finalized FROM invoice WHERE project_id = @p0", project)))
        ' After finalizing, the button is gone.
        Assert.DoesNotContain("id=""FinalizeBtn""", b.Html)
    End Sub

    <Fact>
    Public Sub OptionsForm_DeleteDraft_RemovesItAndFreesTheSlips()
        Dim project = NewProject("B-3046", True, 120D)
        Dim b = OptionsForm(Generate(Start(), project), project)
        ' DeleteDraftBtn is posted.
        b.Post("Billing/OptionsFrm.aspx", "DeleteDraftBtn=DeleteDraftBtn")
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM invoice WHERE project_id = @p0", project)))
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM time_expense WHERE project_id = @p0 AND completion_image LIKE '%slip_draft%'", project)))
    End Sub

    <Fact>
    Public Sub OptionsForm_Save_WritesTheProjectsBillingOptions()
        Dim project = NewProject("B-3047", True)
        Dim b = OptionsForm(Start(), project)
        ' Stipulated sum, adjustment 40 and the title "Phase 1", saved through lnkSaveInvOpts.
        b.Submit("Billing/OptionsFrm.aspx", "InvoiceMethodLst=ss", "ssAdjbyLst=1", "ssAdjTxb=40", "invoicetitleTxt=Phase 1", "__EVENTTARGET=lnkSaveInvOpts")
        Assert.Equal("Stipulated Sum", _f.Scalar("SELECT invoice_method FROM project_bill WHERE project_id = @p0", project).ToString())
        Assert.Equal(40.0, CDbl(_f.Scalar("SELECT adjustment_amount FROM project_bill WHERE project_id = @p0", project)))
        ' The title is kept on the project's billing options.
        Assert.Equal("Phase 1", _f.Scalar("SELECT invoice_title FROM project_bill WHERE project_id = @p0", project).ToString())
    End Sub

    <Fact>
    Public Sub OptionsForm_TaxDone_TaxesTheSlipsAtTheProjectsRate()
        Dim project = NewProject("B-3048", True, 200D)
        _f.Scalar("UPDATE project_bill SET tax_method = 'flat_rate', tax_rate1 = 0.05 WHERE project_id = @p0", project)   ' as the invoice options save it
        _f.Scalar("UPDATE time_expense SET tax1 = 0, flag_tax1 = 0 WHERE project_id = @p0", project)
        Dim b = OptionsForm(Start(), project)
        ' Only the tax dialog's done button is posted, so the saved project rate is what applies.
        b.Post("Billing/OptionsFrm.aspx", "btntaxdone=btntaxdone")
        ' 200 x 1.05 = 210 with tax.
        Assert.Equal(210.0, CDbl(_f.Scalar("SELECT total_with_tax FROM time_expense WHERE project_id = @p0", project)), 2)
        ' The slip takes the project's 0.05 as tax1.
        Assert.Equal(0.05, CDbl(_f.Scalar("SELECT tax1 FROM time_expense WHERE project_id = @p0", project)), 6)
    End Sub

    <Fact>
    Public Sub OptionsForm_TaxDone_TaxesSlipSpecificAtTheJobCodesRate()
        Dim project = NewProject("B-3075", True, 200D)
        ' Slip-specific tax, with project rates of 0.05 for both time and expenses.
        _f.Scalar("UPDATE project_bill SET tax_method = 'slip_specific', tax_rate_time = 0.05, tax_rate_exp = 0.05 WHERE project_id = @p0", project)
        ' The job code's own rate, 0.08.
        _f.Scalar("UPDATE project_job_code SET tax_slipspecific_rate = 0.08 WHERE project_id = @p0", project)
        _f.Scalar("UPDATE time_expense SET tax1 = 0, flag_tax1 = 0 WHERE project_id = @p0", project)
        OptionsForm(Start(), project).Post("Billing/OptionsFrm.aspx", "btntaxdone=btntaxdone")
        ' The slip takes the job code's 0.08, not the project's 0.05.
        Assert.Equal(0.08, CDbl(_f.Scalar("SELECT tax1 FROM time_expense WHERE project_id = @p0", project)), 6)
    End Sub

    ''' <summary>The project's Invoices tab (ProjectBilling's frame), with a draft of the project.</summary>
    Private Function InvoicesTab(ByVal number As String, ByVal amount As Decimal) As Tuple(Of Browser, Guid)
        Dim project = NewProject(number, True, amount)
        Dim b = Generate(Start(), project)
        ' The detail view, the Billing tab, then its Invoices frame.
        b.Get("Project/ProjectDetailView.aspx?pid=" & project.ToString() & "&page=Project").Get("Billing/ProjectBilling.aspx").Get("Billing/ProjectInvoices.aspx")
        Assert.True(b.Status = 200, b.Html)
        ' The draft gives the tab its finalize link.
        Assert.Contains("id=""lnkFinDraft""", b.Html)
        Return Tuple.Create(b, project)
    End Function

    <Fact>
    Public Sub ProjectInvoices_FinalizeDraft_FinalizesItAndListsIt()
        Dim tab = InvoicesTab("B-3049", 135D)
        ' fp_FinalizeDraft is raised.
        tab.Item1.Post("Billing/ProjectInvoices.aspx", "__EVENTTARGET=fp_FinalizeDraft")
        Dim number As String = _f.Scalar("SELECT invoice_number FROM invoice WHERE project_id = @p0 AND flag_finalized = 1", tab.Item2).ToString()
        Assert.DoesNotContain("id=""lnkFinDraft""", tab.Item1.Html)
        tab.Item1.Get("Billing/ProjectInvoices.aspx")
        ' The row: the number, the method label, three numeric cells, then 135.00 as amount and
        ' 135.00 as balance.
        Assert.Matches("<td>" & number & "</td><td><span[^>]*>Hourly-Rate</span></td>(<td>[\d.]+</td>){3}<td>135\.00</td><td>135\.00</td>", tab.Item1.Html)
        Assert.Matches("<td>\D?135\.00</td><td>\D?135\.00</td><td>&nbsp;</td><td>&nbsp;</td>\s*</tr>", tab.Item1.Html)   ' the footer's total and balance
    End Sub

    <Fact>
    Public Sub ProjectInvoices_DeleteDraft_RemovesItAndFreesTheSlips()
        Dim tab = InvoicesTab("B-3050", 145D)
        ' fp_deleteDraft is raised.
        tab.Item1.Post("Billing/ProjectInvoices.aspx", "__EVENTTARGET=fp_deleteDraft")
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM invoice WHERE project_id = @p0", tab.Item2)))
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM time_expense WHERE project_id = @p0 AND completion_image LIKE '%slip_draft%'", tab.Item2)))
        ' With no draft, the tab offers create invoice again.
        Assert.Contains("id=""lnkCreateInv""", tab.Item1.Html)
    End Sub

    <Fact>
    Public Sub ProjectInvoices_Preview_OpensTheInvoiceInTheReportCenter()
        Dim tab = InvoicesTab("B-3051", 155D)
        Dim number As String = _f.Scalar("SELECT invoice_number FROM invoice WHERE project_id = @p0", tab.Item2).ToString()
        ' hdnSelInvId carries the draft's number, and btnPreviewInvoice is posted.
        tab.Item1.Post("Billing/ProjectInvoices.aspx", "hdnSelInvId=" & number, "btnPreviewInvoice=btnPreviewInvoice")
        Assert.Contains("window.open('../Main/ReportCenter.aspx?LoadApp=INVOICE&InvoiceNo=" & number & "&", tab.Item1.Html)
    End Sub

    <Fact>
    Public Sub TransactionProjectList_AppliesTheAmountToThePickedProject()
        ' No slips, so the amount goes to the project rather than to an invoice.
        Dim project = NewProject("B-3052", True)
        Dim page As String = "Billing/TransactionDetail.aspx?ProjectID=" & project.ToString() & "&TransID=New"
        Dim b = Start()
        Dim detail As String = b.Get(page).Html
        ' The transaction window's project list frame, under its page name as it stands.
        b.Get("Billing/TransactionDetailPojectList.aspx")
        Assert.Contains(">Project B-3052<", b.Html)
        ' 75 is typed and applied, and row 0 of projectsGrd, this project, is selected.
        b.Post("Billing/TransactionDetailPojectList.aspx", "_transAmount=75", "_transAmountApply=75", "_transType=paymentRdo",
               "_transDate=" & Date.Today.ToString("MM/dd/yyyy"), "__EVENTTARGET=projectsGrd", "__EVENTARGUMENT=Select$0")
        Assert.Matches("<td>B-3052</td><td>75\.00</td>", b.Html)   ' the item on the project
        b.Html = detail
        b.Post(page, "amountTxt=75", "transDate=" & Date.Today.ToString("MM/dd/yyyy"), "transtype=paymentRdo", "selectedtranstype=paymentRdo", "donBtn=Done")
        ' The item has no invoice_id: the 75 sits on the project.
        Assert.Equal(75.0, CDbl(_f.Scalar("SELECT amount FROM transaction_items WHERE project_id = @p0 AND invoice_id IS NULL", project)))
    End Sub

    <Fact>
    Public Sub InvoiceList_QuickFind_ListsOnlyTheInvoiceFound_AndReturnGoesBackToItsTab()
        Dim h = OnHistory("B-3053", 55D)
        Dim other = NewProject("B-3054", True, 45D)
        ' Another project's finalized invoice, which quick find must leave out.
        OnDraft(Generate(h.Item1, other), other, "btnFinalizeInvoice")
        Dim page As String = "ListForms/InvoiceList.aspx?Page=Billing&requestFromSearch=true&ReturnPage=Billing_History"
        ' The invoice list, opened the way History hands over to it, with
        ' ReturnPage=Billing_History.
        h.Item1.Get(page)
        ' Quick find by project number. cmdFind is an image button, so its click coordinates are
        ' posted as cmdFind.x and cmdFind.y.
        h.Item1.Post(page, "txtFind=B-3053", "cmdFind.x=3", "cmdFind.y=3")
        Assert.Contains(">B-3053<", h.Item1.Html)
        Assert.DoesNotContain(">B-3054<", h.Item1.Html)
        h.Item1.Post(page, "__EVENTTARGET=lnk_return")
        ' Return redirects (302) to Billing with its History tab selected.
        Assert.Equal(302, h.Item1.Status)
        Assert.Contains("Billing/Billing.aspx?Page=Billing&SelTab=History", h.Item1.Location)
    End Sub

    <Fact>
    Public Sub ProjectInvoices_PrintStatement_SendsTheProjectsStatementToTheReportCenter()
        Dim tab = InvoicesTab("B-3055", 165D)
        ' Each entry is event target | report session name | expected selection formula, split on
        ' "|". The client statement filters on the client's contact id.
        For Each report In {"rptPrintStatement|Invoice+Statement|PROJNO = 'B-3055'", "rptPrintSummary|Print+Summary|PROJNO = 'B-3055'",
                            "rptPrintClientStatement|Invoice+Statement+by+Client|CONID  = '" & _f.Scalar("SELECT contact_id FROM project WHERE project_id = @p0", tab.Item2).ToString() & "'"}
            Dim part = report.Split("|"c)
            tab.Item1.Post("Billing/ProjectInvoices.aspx", "__EVENTTARGET=" & part(0))
            ' The report's session name in the Report Center URL is escaped for the regex, since
            ' it contains "+".
            Dim open As Match = Regex.Match(tab.Item1.Html, "window\.open\('\.\./Main/ReportCenter\.aspx\?LoadApp=CONTEXTREPORT&SessionName=ReportDocument_" & Regex.Escape(part(1)) & "&sort=&SelectionFormula=(CR_SELFOR_[^']*)'")
            Assert.True(open.Success, part(0) & ": " & tab.Item1.Html)
            ' The formula stored under the CR_SELFOR_ key must equal the expected one, ignoring
            ' case.
            Assert.Equal(part(2), CStr(_f.Scalar("SELECT ParamValue FROM AOSTable WHERE ParamName = @p0", open.Groups(1).Value)), ignoreCase:=True)
        Next
    End Sub

    <Fact>
    Public Sub InvoiceDetail_Delete_RemovesTheUnpaidInvoiceAndFreesItsSlips_ButNotAPaidOne()
        Dim h = OnHistory("B-3056", 115D)
        Dim page As String = "Billing/InvoiceDetail.aspx?sCaller=INVLIST&RQF=LIST&InvoiceID=" & _f.Scalar("SELECT invoice_id FROM invoice WHERE project_id = @p0", h.Item3).ToString()
        ' LnkDel on the finalized, unpaid invoice.
        h.Item1.Get(page).Post(page, "__EVENTTARGET=LnkDel")
        ' The window closes itself and reloads its opener.
        Assert.Contains("window.close(); parent.window.opener.gf_ReloadMe(", h.Item1.Html)
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM invoice WHERE project_id = @p0", h.Item3)))
        ' The one slip is back to slip_complete, free to bill again.
        Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM time_expense WHERE project_id = @p0 AND completion_image LIKE '%slip_complete%'", h.Item3)))
        ' A paid invoice stays: its payment is to be deleted first.
        Dim paid = Pay("B-3057", "100")
        page = "Billing/InvoiceDetail.aspx?sCaller=INVLIST&RQF=LIST&InvoiceID=" & _f.Scalar("SELECT invoice_id FROM invoice WHERE project_id = @p0", paid.Item2).ToString()
        ' The same delete, on an invoice with a payment of 100.
        paid.Item1.Get(page).Post(page, "__EVENTTARGET=LnkDel")
        Assert.Contains("You must first delete the payments", paid.Item1.Html)
        ' That invoice stays.
        Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM invoice WHERE project_id = @p0", paid.Item2)))
    End Sub

    <Fact>
    Public Sub InvoiceDetail_Done_MarksTheInvoiceExportedAndPaid()
        Dim h = OnHistory("B-3058", 125D)
        Dim page As String = "Billing/InvoiceDetail.aspx?sCaller=INVLIST&RQF=LIST&InvoiceID=" & _f.Scalar("SELECT invoice_id FROM invoice WHERE project_id = @p0", h.Item3).ToString()
        ' Both boxes ticked, then Done.
        h.Item1.Get(page).Post(page, "exportedChk=on", "fullypaidChk=on", "doneBtn=Done")
        Assert.Contains("closeMe();", h.Item1.Html)
        ' flag_accounting_export and flag_fully_paid are both set.
        Assert.Equal(1, CInt(_f.Scalar("SELECT flag_accounting_export FROM invoice WHERE project_id = @p0", h.Item3)))
        Assert.Equal(1, CInt(_f.Scalar("SELECT flag_fully_paid FROM invoice WHERE project_id = @p0", h.Item3)))
    End Sub

    <Fact>
    Public Sub PrintAndFinalizeDraft_FinalizesItAndOpensItInTheReportViewer()
        Dim project = NewProject("B-3059", True, 175D)
        ' lnkPrintAndFinalize on the drafts tab.
        Dim b = OnDraft(Generate(Start(), project), project, "lnkPrintAndFinalize")
        Assert.Equal(1, CInt(_f.Scalar("SELECT flag_finalized FROM invoice WHERE project_id = @p0", project)))
        ' Finalized, then sent to the viewer under an INV_NUMS_ key.
        Assert.Contains("window.open('../Main/ReportCenter.aspx?LoadApp=BULKINVOICE&InvoiceNos=INV_NUMS_", b.Html)
    End Sub

    <Fact>
    Public Sub DraftRowDelete_RemovesThatDraftAndFreesItsSlips()
        Dim project = NewProject("B-3060", True, 185D)
        ' Listing over the generated draft, filtered to its project.
        Dim b = Listing(Generate(Start(), project), "Billing/Billing_Drafts.aspx", "ddlprojects=" & project.ToString())   ' its one draft
        ' The grid's own Delete command on row 0.
        b.Post("Billing/Billing_Drafts.aspx", "ddlprojects=" & project.ToString(), "__EVENTTARGET=draftsGrd", "__EVENTARGUMENT=Delete$0")
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM invoice WHERE project_id = @p0", project)))
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM time_expense WHERE project_id = @p0 AND completion_image LIKE '%slip_draft%'", project)))
    End Sub

    <Fact>
    Public Sub ProjectSummary_Print_SendsTheProjectsSummaryToTheReportCenter()
        Dim project = NewProject("B-3061", True, 195D)
        Dim b = Start().Get("Project/ProjectDetailView.aspx?pid=" & project.ToString() & "&page=Project").Get("Billing/ProjectBilling.aspx").Get("Billing/ProjectSummary.aspx")
        ' rptProjectSummary is raised.
        b.Post("Billing/ProjectSummary.aspx", "__EVENTTARGET=rptProjectSummary")
        Assert.Contains("window.open('../Main/ReportCenter.aspx?LoadApp=CONTEXTREPORT&SessionName=ReportDocument_Project+Summary", b.Html)
    End Sub

    <Fact>
    Public Sub ProjectInvoicesAndTransactionsTabs_CreateInvoice_BillTheSlipsIntoADraft()
        ' Each entry is tab page | project number; both tabs post the same Continue fields.
        For Each tabAndNumber As String In {"ProjectInvoices|B-3062", "ProjectTransaction|B-3063"}
            Dim part = tabAndNumber.Split("|"c)
            Dim project = NewProject(part(1), True, 205D)
            Dim b = Start().Get("Project/ProjectDetailView.aspx?pid=" & project.ToString() & "&page=Project").Get("Billing/ProjectBilling.aspx").Get("Billing/" & part(0) & ".aspx")
            ' Today's invoice and cut-off dates, with Continue.
            b.Post("Billing/" & part(0) & ".aspx", "hdninvoicedate=" & Date.Today.ToString("MM/dd/yyyy"), "hdncutofenddate=" & Date.Today.ToString("MM/dd/yyyy"), "btnContinue=btnContinue")
            ' The draft bills the one slip of 205.
            Assert.Equal(205.0, CDbl(_f.Scalar("SELECT invoice_amount FROM invoice WHERE project_id = @p0 AND flag_draft = 1", project)))
        Next
    End Sub

    <Fact>
    Public Sub InvoiceDetail_Transactions_HandsTheInvoicesPaymentsToTheTransactionList()
        Dim paid = Pay("B-3064", "220")
        Dim page As String = "Billing/InvoiceDetail.aspx?sCaller=INVLIST&RQF=LIST&InvoiceID=" & _f.Scalar("SELECT invoice_id FROM invoice WHERE project_id = @p0", paid.Item2).ToString()
        ' The invoice window's transactions button.
        Dim b = paid.Item1.Get(page).Post(page, "transactionBtn=transactionBtn")
        ' The window's script sends its opener's top frame to the transaction list; that URL is
        ' captured.
        Dim go As Match = Regex.Match(b.Html, "window\.opener\.parent\.parent\.location='\.\./(ListForms/TransactionList\.aspx[^']*)'")
        Assert.True(go.Success, b.Html)
        b.Get(go.Groups(1).Value.Replace("\u0026", "&"))
        ' The list shows the invoice's payment of 220.
        Assert.Matches("Client of B-3064</td><td>[^<]*</td><td>Payment</td><td>220</td>", b.Html)
    End Sub

    <Fact>
    Public Sub InvoiceDetail_Preview_OpensTheInvoiceInTheReportCenter()
        Dim h = OnHistory("B-3065", 105D)
        Dim page As String = "Billing/InvoiceDetail.aspx?sCaller=INVLIST&RQF=LIST&InvoiceID=" & _f.Scalar("SELECT invoice_id FROM invoice WHERE project_id = @p0", h.Item3).ToString()
        ' invoicenoTxt carries the number, and the invoices button is posted.
        h.Item1.Get(page).Post(page, "invoicenoTxt=" & h.Item2, "invoicesBtn=invoicesBtn")
        Assert.Contains("window.open('../Main/ReportCenter.aspx?LoadApp=INVOICE&InvoiceNo=" & h.Item2 & "&", h.Item1.Html)
    End Sub

    <Fact>
    Public Sub History_List_SendsTheUserToTheInvoiceList()
        Dim h = OnHistory("B-3066", 65D)
        ' lnkList is raised on History.
        h.Item1.Post("Billing/Billing_History.aspx", "ddlprojects=" & h.Item3.ToString(), "__EVENTTARGET=lnkList")
        Assert.Contains("window.parent.location='../ListForms/InvoiceList.aspx?Page=Billing&ReturnPage=Billing_History'", h.Item1.Html)
    End Sub

    <Fact>
    Public Sub TransactionDetail_List_HandsTheProjectsTransactionsToTheTransactionList()
        Dim paid = Pay("B-3067", "230")
        Dim page As String = "Billing/TransactionDetail.aspx?TransID=" & _f.Scalar("SELECT trans_id FROM transaction_items WHERE project_id = @p0", paid.Item2).ToString()
        ' lnklist is raised, with the payment's type.
        Dim b = paid.Item1.Get(page).Post(page, "transtype=paymentRdo", "__EVENTTARGET=lnklist")
        ' The list's URL, taken from the script that sends the window there.
        Dim go As Match = Regex.Match(b.Html, "location='\.\./(ListForms/TransactionList\.aspx[^']*)'")
        Assert.True(go.Success, b.Html)
        b.Get(go.Groups(1).Value)
        Assert.Matches("Client of B-3067</td><td>[^<]*</td><td>Payment</td><td>230</td>", b.Html)
    End Sub

    <Fact>
    Public Sub BillingTabs_List_SendTheUserToTheirLists()
        NewProject("B-3068", True, 50D)   ' a project the Projects tab lists
        Dim b = Start()
        ' Each entry is tab page | the script expected after its lnkList. The spacing around "="
        ' differs by page and is matched as it stands.
        For Each tabAndList As String In {"Billing_Outstanding|parent.window.location = '../ListForms/InvoiceList.aspx?Page=Billing&requestFromSearch=true&ReturnPage=Billing_Outstanding'",
                                          "Billing_Drafts|parent.window.location='../ListForms/InvoiceList.aspx?Page=Billing&requestFromSearch=true&ReturnPage=Billing_Drafts'",
                                          "Billing_Projects|parent.window.location = '../Project/ProjectList.aspx?Page=Project&requestFromSearch=true'"}
            Dim part = tabAndList.Split("|"c)
            b.Get("Billing/" & part(0) & ".aspx").Post("Billing/" & part(0) & ".aspx", "__EVENTTARGET=lnkList")
            ' The page is the assertion's message, so a failing tab shows what it returned.
            Assert.True(b.Html.Contains(part(1)), part(0) & ": " & b.Html)
        Next
    End Sub

    <Fact>
    Public Sub BillingPage_OpensOnTheTabAskedFor_AndListsItsInvoices()
        Dim b = Start().Get("Billing/Billing.aspx?Page=Billing&SelTab=History")
        ' The page's script selects the History tab asked for by SelTab.
        Assert.Contains("gf_SelectTab(historyTab);", b.Html)
        b.Post("Billing/Billing.aspx?Page=Billing&SelTab=History", "__EVENTTARGET=lnkcmd_mylist_Click", "__EVENTARGUMENT=History")   ' as the tab's list link posts it
        Assert.Contains("parent.window.location = '../ListForms/InvoiceList.aspx?Page=Billing&ReturnPage=Billing_History';", b.Html)
    End Sub

    <Fact>
    Public Sub History_EmailSelected_HandsTheInvoiceAndTheClientsBillingEmailToTheReportCenter()
        Dim project = NewProject("B-3069", True, 145D)
        Dim client As Guid = CType(_f.Scalar("SELECT contact_id FROM project WHERE project_id = @p0", project), Guid), address As Guid = Guid.NewGuid()
        ' The client's billing address, flagged as such, and its e-mail below.
        _f.Scalar("INSERT INTO address (address_id, contact_id, billing_flag, tab_name, ol_client_id) VALUES (@p0, @p1, 1, 'Business', 1)", address, client)
        _f.Scalar("INSERT INTO communications (communication_id, address_id, contact_id, description, communication_type_id, ol_Client_ID) VALUES (NEWID(), @p0, @p1, 'ap@b3069.test', '00000002-0000-0000-0000-000000000000', 1)", address, client)
        Dim b = Generate(Start(), project)
        OnDraft(b, project, "btnFinalizeInvoice")
        Dim only As String = "ddlprojects=" & project.ToString()
        Listing(b, "Billing/Billing_History.aspx", only)
        ' The project filter leaves only this invoice, so the first checkbox is its row's.
        Dim box As Match = Regex.Match(b.Html, "name=""(historyGrd\$ctl\d+\$chkSelect)""")
        Assert.True(box.Success, b.Html)
        ' sendEmails is raised with "false" and the row ticked.
        b.Post("Billing/Billing_History.aspx", only, box.Groups(1).Value & "=on", "__EVENTTARGET=sendEmails", "__EVENTARGUMENT=false")
        Dim number As String = _f.Scalar("SELECT invoice_number FROM invoice WHERE project_id = @p0", project).ToString()
        ' The number, a comma, IsEmail=True and the e-mail.
        Assert.Contains("window.open('../Main/ReportCenter.aspx?LoadApp=INVOICE&InvoiceNo=" & number & ",&IsEmail=True&EmailString=ap%40b3069.test", b.Html)
    End Sub

    <Fact>
    Public Sub PaymentFromRetainer_PaysTheInvoiceAndLowersTheRetainer()
        Dim project = NewProject("B-3070", True, 140D)
        ' A 300 retainer on the project.
        Dim b = Retain(Start(), project, "300")
        OnDraft(Generate(b, project), project, "btnFinalizeInvoice")
        Dim page As String = "Billing/TransactionDetail.aspx?ProjectID=" & project.ToString() & "&TransID=New"
        Dim detail As String = b.Get(page).Html
        b.Get("Billing/TransactionDetailInvoiceList.aspx")
        ' Retainer type with _paymentToRetainer=0 and the project in hdnTransItemProjectID: 140 is
        ' taken from the retainer onto the invoice.
        b.Post("Billing/TransactionDetailInvoiceList.aspx", "_transAmount=140", "_transAmountApply=140", "_transType=retainerRdo", "_paymentToRetainer=0",
               "hdnTransItemProjectID=" & project.ToString(), "_transDate=" & Date.Today.ToString("MM/dd/yyyy"), "rowid=0", "gridname=projectinvoiceGrd", "btnapplyamount=Apply")
        b.Html = detail
        ' Done, with the same type and flag.
        b.Post(page, "amountTxt=140", "transDate=" & Date.Today.ToString("MM/dd/yyyy"), "transtype=retainerRdo", "selectedtranstype=retainerRdo", "_paymentToRetainer=0", "donBtn=Done")
        Assert.Contains("closeMe();", b.Html)
        ' The 140 due drops to 0.
        Assert.Equal(0.0, CDbl(_f.Scalar("SELECT invoice_remaining FROM invoice WHERE project_id = @p0", project)))
        ' 300 - 140 = 160 left in the retainer.
        Assert.Equal(160.0, CDbl(_f.Scalar("SELECT clc_project_retainer_balance FROM project WHERE project_id = @p0", project)))
    End Sub

    <Fact>
    Public Sub ProjectInvoices_EmailSelected_HandsTheInvoiceAndTheClientsBillingEmailToTheReportCenter()
        Dim tab = InvoicesTab("B-3071", 95D)
        Dim client As Guid = CType(_f.Scalar("SELECT contact_id FROM project WHERE project_id = @p0", tab.Item2), Guid), address As Guid = Guid.NewGuid()
        _f.Scalar("INSERT INTO address (address_id, contact_id, billing_flag, tab_name, ol_client_id) VALUES (@p0, @p1, 1, 'Business', 1)", address, client)
        _f.Scalar("INSERT INTO communications (communication_id, address_id, contact_id, description, communication_type_id, ol_Client_ID) VALUES (NEWID(), @p0, @p1, 'ap@b3071.test', '00000002-0000-0000-0000-000000000000', 1)", address, client)
        ' Finalized from the tab, then the tab is reloaded so its grid lists the invoice.
        tab.Item1.Post("Billing/ProjectInvoices.aspx", "__EVENTTARGET=fp_FinalizeDraft")
        tab.Item1.Get("Billing/ProjectInvoices.aspx")
        Dim box As Match = Regex.Match(tab.Item1.Html, "name=""(projectinvoicesGrd\$ctl\d+\$chkSelect)""")   ' its one invoice
        Assert.True(box.Success, tab.Item1.Html)
        ' sendEmails is raised with no argument.
        tab.Item1.Post("Billing/ProjectInvoices.aspx", box.Groups(1).Value & "=on", "__EVENTTARGET=sendEmails")
        Dim number As String = _f.Scalar("SELECT invoice_number FROM invoice WHERE project_id = @p0", tab.Item2).ToString()
        Assert.Contains("LoadApp=INVOICE&InvoiceNo=" & number & ",&IsEmail=True&EmailString=ap%40b3071.test", tab.Item1.Html)
    End Sub

    <Fact>
    Public Sub ProjectTransactions_List_HandsTheProjectsTransactionsToTheTransactionList()
        Dim paid = Pay("B-3072", "240")
        Dim b = paid.Item1.Get("Project/ProjectDetailView.aspx?pid=" & paid.Item2.ToString() & "&page=Project").Get("Billing/ProjectTransaction.aspx")
        ' lnkcmd_mylist is raised.
        b.Post("Billing/ProjectTransaction.aspx", "__EVENTTARGET=lnkcmd_mylist")
        ' This page's script has spaces around "=".
        Dim go As Match = Regex.Match(b.Html, "location = '\.\./(ListForms/TransactionList\.aspx[^']*)'")
        Assert.True(go.Success, b.Html)
        b.Get(go.Groups(1).Value)
        ' The payment of 240 is listed.
        Assert.Matches("Client of B-3072</td><td>[^<]*</td><td>Payment</td><td>240</td>", b.Html)
    End Sub

    <Fact>
    Public Sub TransactionDAL_AddTransactionFromItsFields_WritesOneNumberedRow()
        Dim id As Guid = Guid.NewGuid()
        Using cn As New SqlClient.SqlConnection(_f.ConnectionString)
            cn.Open()
            ' The test's own transaction on a new connection; the call receives both.
            Dim trn = cn.BeginTransaction()
            ' Called with that connection and transaction, and expected to return 1.
            Assert.Equal(1, TransactionDAL.gf_AddTransaction(id, Guid.NewGuid(), Guid.NewGuid(), "1", Date.Today, "", "", 240D, False, False, "B-3073", "Check 12", True, False, False, False, Date.Today, False, 0,
                                                             Nothing, Nothing, Nothing, Nothing, _f.AdminID, "Client of B-3073", "B-3073", "Project B-3073", Nothing, Nothing, "", "Payment", False, Nothing, Nothing, Nothing, "", cn, trn))
            ' Committed before the check, which reads the row through its own query.
            trn.Commit()
        End Using
        ' The row has the given id, a filled-in trans_no and amount 240.
        Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM transaction_table WHERE trans_id = @p0 AND trans_no IS NOT NULL AND amount = 240", id)))
    End Sub
End Class
