Imports System.Text.RegularExpressions

''' <summary>
''' A finalized invoice after Billing: a credit applied to it from its Outstanding row, the invoice
''' e-mailed from Billing > Outstanding; and what the pages beside the flow offer: the event list's
''' delete of one event, the invoices path window opened from Billing Defaults.
''' </summary>
<Collection("WebApp")>
Public Class BillingFlowTests
    Private ReadOnly _f As WebAppFixture

    ''' <summary>
    ''' xUnit builds a new instance for each test and passes it the fixture of the "WebApp"
    ''' collection; the classes in that collection share the fixture, and their tests do not run in
    ''' parallel with each other.
    ''' </summary>
    Public Sub New(f As WebAppFixture)
        _f = f
    End Sub

    ''' <summary>A project of a new client (billing address with its e-mail) with a finalized invoice of 500.</summary>
    Private Function Invoiced(ByVal number As String) As Guid
        Dim project As Guid = Guid.NewGuid(), client As Guid = Guid.NewGuid(), address As Guid = Guid.NewGuid()
        _f.Scalar("INSERT INTO contact (contact_id, contact_name) VALUES (@p0, @p1)", client, "Client of " & number)
        ' The address carries billing_flag 1 and its own id, and the communications row below
        ' points at that id, so the e-mail is reached through the client's billing address.
        _f.Scalar("INSERT INTO address (address_id, contact_id, billing_flag, tab_name, ol_client_id) VALUES (@p0, @p1, 1, 'Business', 1)", address, client)
        ' The e-mail is the lower-cased number. The Outstanding e-mail test expects it in the
        ' Report Center link URL-encoded, with "@" written as "%40".
        _f.Scalar("INSERT INTO communications (communication_id, address_id, contact_id, description, communication_type_id, ol_Client_ID) VALUES (NEWID(), @p0, @p1, @p2, '00000002-0000-0000-0000-000000000000', 1)",
                  address, client, number.ToLower() & "@client.test")
        _f.Scalar("INSERT INTO project (project_id, project_number, project_name, status, contact_id, project_type_display, ol_client_id) VALUES (@p0, @p1, @p2, 'Active', @p3, 'Billable', 1)",
                  project, number, "Project " & number, client)
        ' The invoice is inserted already finalized and unpaid, dated today: amount and remaining
        ' both 500, paid 0. Each test therefore starts from an Outstanding invoice without
        ' generating or finalizing a draft.
        _f.Scalar("INSERT INTO invoice (invoice_id, invoice_number, project_id, contact_id, invoice_date, invoice_method, invoice_amount, invoice_paid, invoice_remaining, flag_finalized, ol_client_id) " &
                  "VALUES (NEWID(), @p0, @p1, @p2, @p3, 'Hourly Rate', 500, 0, 500, 1, 1)", "INV-" & number, project, client, Date.Today)
        ' Only the project id comes back; tests that need the client read it from
        ' project.contact_id.
        Return project
    End Function

    ''' <summary>
    ''' Each step of the chain runs on the result of the one before: the session named after this
    ''' class, then Dashboard, Billing and its Outstanding frame, in the order a user reaches them.
    ''' </summary>
    Private Function Outstanding(ByVal project As Guid) As Browser
        Dim b = New Browser(_f).Login("Admin", "Admin", NameOf(BillingFlowTests)).Get("Main/Dashboard.aspx").Get("Billing/Billing.aspx").Get("Billing/Billing_Outstanding.aspx")
        ' The project list is posted as its own autopostback (__EVENTTARGET=ddlprojects), so the
        ' grid lists only this project's invoices, however many other tests have left.
        Return b.Post("Billing/Billing_Outstanding.aspx", "ddlprojects=" & project.ToString(), "__EVENTTARGET=ddlprojects")
    End Function

    <Fact>
    Public Sub Credit_AppliedToTheInvoice_LowersTheProjectsBalanceAsItsDue()
        Dim project = Invoiced("F-4001")
        Dim b = Outstanding(project)
        ' The Outstanding row opens TransactionDetail through window.open. The markup is
        ' HTML-decoded so the captured URL has plain "&" between its parameters and can be
        ' requested as it stands; IgnoreCase lets the project id match in either case.
        Dim link As Match = Regex.Match(Web.HttpUtility.HtmlDecode(b.Html), "window\.open\('(TransactionDetail\.aspx\?ProjectID=" & project.ToString() & "[^']*)'", RegexOptions.IgnoreCase)
        Assert.True(link.Success, b.Html)
        ' The transaction window is loaded first, then its invoice list frame. The post below
        ' applies to row 0 of projectinvoiceGrd, the project's one invoice.
        b.Get("Billing/" & link.Groups(1).Value).Get("Billing/TransactionDetailInvoiceList.aspx")
        ' The invoice row's Apply (applyRow) posts the window's fields: a credit of 50.
        b.Post("Billing/TransactionDetailInvoiceList.aspx", "_transAmount=50", "_transAmountApply=50", "_transDate=" & Date.Today.ToString("MM/dd/yyyy"), "_transNotes=",
               "_transType=creditRdo", "_paymentToRetainer=", "rowid=0", "gridname=projectinvoiceGrd", "btnapplyamount=Apply")
        ' Newlines are dropped because the tempered "(?:(?!</tr>).)*" runs without Singleline. On
        ' one line it still cannot cross a row's end, so the 50.00 applied and the 450.00 due (500
        ' - 50) must sit in the invoice's own row.
        Assert.Matches(">INV-F-4001<(?:(?!</tr>).)*>50\.00<(?:(?!</tr>).)*>450\.00<", b.Html.Replace(vbLf, ""))
        ' The project's row shows the same 450.00, the project's balance after the credit.
        Assert.Matches(">F-4001<(?:(?!</tr>).)*>450\.00<", b.Html.Replace(vbLf, ""))
        ' The items applied, with their total.
        Assert.Matches(">CR<(?:(?!</table>).)*>\$50\.00<", b.Html.Replace(vbLf, ""))
    End Sub

    <Fact>
    Public Sub Payment_WithNoAmountToApply_PaysTheInvoiceWhatWasPaid()
        Dim project = Invoiced("F-4003")
        Dim b = Outstanding(project)
        Dim link As Match = Regex.Match(Web.HttpUtility.HtmlDecode(b.Html), "window\.open\('(TransactionDetail\.aspx\?ProjectID=" & project.ToString() & "[^']*)'", RegexOptions.IgnoreCase)
        b.Get("Billing/" & link.Groups(1).Value).Get("Billing/TransactionDetailInvoiceList.aspx")
        ' A payment of 120 typed, its amount to apply left at 0: the invoice row's Apply.
        b.Post("Billing/TransactionDetailInvoiceList.aspx", "_transAmount=120", "_transAmountApply=0", "_transDate=" & Date.Today.ToString("MM/dd/yyyy"), "_transNotes=",
               "_transType=paymentRdo", "_paymentToRetainer=", "rowid=0", "gridname=projectinvoiceGrd", "btnapplyamount=Apply")
        ' Although _transAmountApply was 0, the row is expected to show 120.00 paid and 380.00 due
        ' (500 - 120): the typed amount is what reaches the invoice.
        Assert.Matches(">INV-F-4003<(?:(?!</tr>).)*>120\.00<(?:(?!</tr>).)*>380\.00<", b.Html.Replace(vbLf, ""))
    End Sub

    <Fact>
    Public Sub Refund_OfAnOverpayment_IsOnTheNextInvoice()
        Dim project = Invoiced("F-4005")
        ' Invoiced returns only the project, so the client id is read back for the refund window
        ' and the Projects filter.
        Dim client As Guid = CType(_f.Scalar("SELECT contact_id FROM project WHERE project_id = @p0", project), Guid)
        ' The project's billing options and a completed slip of 200, as the slip pages and a new project leave them.
        _f.Scalar("INSERT INTO project_bill (project_bill_id, project_id, ol_client_id, invoice_method, flag_invoice_time, flag_invoice_exp, invoice_report, invoice_balance_due, flag_show_retainer, tax_method, " &
                  "expense_markup_by, expense_markup_amount, adjustment_type, adjustment_by, adjustment_apply_to, adjustment_amount, flag_cap, hourly_cap_amount) " &
                  "VALUES (NEWID(), @p0, 1, 'Hourly Rate', 1, 1, 'c0a1e5b2-7d4e-4f0a-9a51-3e2b8f6d1a03', 1, 0, 'no_tax', 1, 0, 0, 0, 0, 0, 0, 0)", project)
        ' The slip is 2 hours at 100, with total and invoiced_amount both 200, charge status 1 and
        ' the slip_complete image. These are the values BillingTests.NewProject writes for a slip
        ' ready to bill.
        _f.Scalar("INSERT INTO time_expense (time_expense_id, project_id, user_id, slip_date, slip_type_id, hours, bill_rate, total, invoiced_amount, charge_status_id, completion_image, ol_client_id) " &
                  "VALUES (NEWID(), @p0, @p1, @p2, 1, 2, 100, 200, 200, 1, '../AO_Images/slip_complete.png', 1)", project, _f.AdminID, Date.Today)
        Dim b = Outstanding(project)
        ' Holds the whole field "transDate=MM/dd/yyyy". Prefixed with "_" it is the invoice list's
        ' date field; bare, it is the detail page's.
        Dim today As String = "transDate=" & Date.Today.ToString("MM/dd/yyyy")
        ' A payment of 600 from the invoice's row: 500 on the invoice, 100 kept on the project (Allocate).
        Dim page As String = "Billing/TransactionDetail.aspx?ProjectID=" & project.ToString() & "&TransID=New"
        ' The detail window is opened directly, not through the Outstanding row, and its markup is
        ' kept so later posts can start from it again.
        Dim detail As String = b.Get(page).Html
        b.Get("Billing/TransactionDetailInvoiceList.aspx")
        b.Post("Billing/TransactionDetailInvoiceList.aspx", "_transAmount=600", "_transAmountApply=600", "_" & today, "_transNotes=", "_transType=paymentRdo", "_paymentToRetainer=",
               "rowid=0", "gridname=projectinvoiceGrd", "btnapplyamount=Apply")
        ' The invoice list replaced the current page. The detail window's markup is put back so
        ' the Allocate and Done posts below go to that window's form.
        b.Html = detail
        ' Both posts share these fields; only amounttoapplyTxt and the button differ.
        Dim fields = {"selectedtranstype=paymentRdo", "transtype=paymentRdo", "amountTxt=600", today, "ddlproject=" & project.ToString(), "ddlprojectname=" & project.ToString()}
        ' Allocate with the 100 left over, then Done with 0 left to allocate. This is the same
        ' two-step close that BillingTests.Retain and Overpaid use.
        b.Post(page, fields.Concat({"amounttoapplyTxt=100", "btnallocatfund=Allocate"}).ToArray())
        b.Post(page, fields.Concat({"amounttoapplyTxt=0", "donBtn=Done"}).ToArray())
        ' With 500 of the 600 on the invoice, nothing stays due.
        Assert.Equal(0.0, CDbl(_f.Scalar("SELECT invoice_remaining FROM invoice WHERE project_id = @p0", project)))
        ' The client's refund window (Contact > Transactions): 100 given back, allocated to the project.
        page = "Billing/TransactionDetail.aspx?ContactID=" & client.ToString() & "&TransID=New&Refund=-100&RQF=CONTACT"
        ' The negative Refund value in the query string is the client's balance; the contact-side
        ' window (RQF=CONTACT) opens on it.
        b.Get(page)
        fields = {"selectedtranstype=refundRdo", "transtype=refundRdo", "amountTxt=100", today, "ddlproject=" & project.ToString(), "ddlprojectname=" & project.ToString()}
        b.Post(page, fields.Concat({"amounttoapplyTxt=100", "btnallocatfund=Allocate"}).ToArray())
        b.Post(page, fields.Concat({"amounttoapplyTxt=0", "donBtn=Done"}).ToArray())
        ' closeMe(); in the response shows that Done completed and the window asks to close.
        Assert.Contains("closeMe();", b.Html)
        ' Billing > Projects: the slip invoiced; the draft states the refund.
        b.Get("Billing/Billing_Projects.aspx").Post("Billing/Billing_Projects.aspx", "ddlclients=" & client.ToString(), "__EVENTTARGET=ddlclients")
        ' The row's ctlNN part is taken from the id of its hidden project cell, as
        ' BillingTests.RowOf does; for example "projectsGrd_ctl02_hdnpid" gives "ctl02".
        Dim row As String = Regex.Match(b.Html, "id=""projectsGrd_(ctl\d+)_hdnpid[^""]*""[^>]*>" & project.ToString(), RegexOptions.IgnoreCase).Groups(1).Value
        ' hdnSltd=true and chkSelect=on together mark the row as chosen; the invoice date is
        ' today.
        b.Post("Billing/Billing_Projects.aspx", "ddlclients=" & client.ToString(), "projectsGrd$" & row & "$hdnSltd=true", "projectsGrd$" & row & "$chkSelect=on",
               "txtInvoiceDate=" & Date.Today.ToString("MM/dd/yyyy"), "btnGenerateInvoice=Generate Invoices")
        ' The draft is expected to carry the refund as -100, the same sign as the Refund parameter
        ' above.
        Assert.Equal(-100.0, CDbl(_f.Scalar("SELECT refund_amount FROM invoice WHERE project_id = @p0 AND flag_draft = 1", project)))
    End Sub

    <Fact>
    Public Sub GenerateInvoices_WithACompletedSlipWithoutATotal_MakesTheDraft()
        Dim project = Invoiced("F-4006")
        Dim client As Guid = CType(_f.Scalar("SELECT contact_id FROM project WHERE project_id = @p0", project), Guid)
        _f.Scalar("INSERT INTO project_bill (project_bill_id, project_id, ol_client_id, invoice_method, flag_invoice_time, flag_invoice_exp, invoice_report, invoice_balance_due, flag_show_retainer, tax_method, " &
                  "expense_markup_by, expense_markup_amount, adjustment_type, adjustment_by, adjustment_apply_to, adjustment_amount, flag_cap, hourly_cap_amount) " &
                  "VALUES (NEWID(), @p0, 1, 'Hourly Rate', 1, 1, 'c0a1e5b2-7d4e-4f0a-9a51-3e2b8f6d1a03', 1, 0, 'no_tax', 1, 0, 0, 0, 0, 0, 0, 0)", project)
        ' A completed slip of 2 hours on the project's job code, with no total (and so nothing invoiced yet).
        Dim jobCode As Guid = Guid.NewGuid()
        _f.Scalar("INSERT INTO project_job_code (project_job_code_id, project_id, job_code_name, ol_client_id, flag_cap) VALUES (@p0, @p1, 'Design', 1, 0)", jobCode, project)
        ' total and invoiced_amount are NULL, so the slip has nothing yet to add up; the draft is
        ' expected all the same.
        _f.Scalar("INSERT INTO time_expense (time_expense_id, project_id, user_id, job_code_id, slip_date, slip_type_id, hours, total, invoiced_amount, charge_status_id, completion_image, ol_client_id) " &
                  "VALUES (NEWID(), @p0, @p1, @p2, @p3, 1, 2, NULL, NULL, 1, '../AO_Images/slip_complete.png', 1)", project, _f.AdminID, jobCode, Date.Today)
        Dim b = New Browser(_f).Login("Admin", "Admin", NameOf(BillingFlowTests)).Get("Main/Dashboard.aspx").Get("Billing/Billing.aspx")
        b.Get("Billing/Billing_Projects.aspx").Post("Billing/Billing_Projects.aspx", "ddlclients=" & client.ToString(), "__EVENTTARGET=ddlclients")
        ' The same row lookup as in the refund test: the ctlNN part of the project's hidden cell
        ' id.
        Dim row As String = Regex.Match(b.Html, "id=""projectsGrd_(ctl\d+)_hdnpid[^""]*""[^>]*>" & project.ToString(), RegexOptions.IgnoreCase).Groups(1).Value
        b.Post("Billing/Billing_Projects.aspx", "ddlclients=" & client.ToString(), "projectsGrd$" & row & "$hdnSltd=true", "projectsGrd$" & row & "$chkSelect=on",
               "txtInvoiceDate=" & Date.Today.ToString("MM/dd/yyyy"), "btnGenerateInvoice=Generate Invoices")
        ' Exactly one draft for the project.
        Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM invoice WHERE project_id = @p0 AND flag_draft = 1", project)))
    End Sub

    <Fact>
    Public Sub Outstanding_EmailLink_OpensTheTickedInvoicesMailToItsClient()
        Dim project = Invoiced("F-4002")
        Dim b = Outstanding(project)
        ' The E-mail link is an ASP.NET __doPostBack call. Its event target and argument are
        ' captured so the post below raises the same server event the link would.
        Dim link As Match = Regex.Match(b.Html, "href=""javascript:__doPostBack\('(\w+)','(\w*)'\)"">E-mail<")
        Assert.True(link.Success, b.Html)
        ' Finds the first checkbox after the project id and before that row ends, lazily;
        ' Singleline lets the match span lines and IgnoreCase covers the id's case.
        Dim box As Match = Regex.Match(b.Html, project.ToString() & "(?:(?!</tr>).)*?name=""(outstandingGrd\$ctl\d+\$chkSelect)""", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        Assert.True(box.Success, b.Html)
        b.Post("Billing/Billing_Outstanding.aspx", "ddlprojects=" & project.ToString(), box.Groups(1).Value & "=on",
               "__EVENTTARGET=" & link.Groups(1).Value, "__EVENTARGUMENT=" & link.Groups(2).Value)
        ' Expects the ticked invoice's number, a comma, IsEmail=True and the billing e-mail
        ' URL-encoded, so the Report Center gets both the invoice and the address.
        Assert.Contains("ReportCenter.aspx?LoadApp=INVOICE&InvoiceNo=INV-F-4002,&IsEmail=True&EmailString=f-4002%40client.test", b.Html)
    End Sub

    <Fact>
    Public Sub EventList_DeleteImage_FindsItsRowsEventAndDeletesIt()
        ' No event id is given, so it is read back below. @p0 fills both event_date and
        ' start_datetime with today.
        _f.Scalar("INSERT INTO event (name, event_date, start_datetime, created_by_id, ol_client_id) VALUES ('Pour concrete', @p0, @p0, @p1, 1)", Date.Today, _f.AdminID)
        ' Read back by name; MAX yields a single id when earlier runs left events with the same
        ' name.
        Dim id As Integer = CInt(_f.Scalar("SELECT MAX(event_id) FROM event WHERE name = 'Pour concrete'"))
        _f.Scalar("INSERT INTO event_attendee (event_attendee_id, event_id, user_id) VALUES (NEWID(), @p0, @p1)", id, _f.AdminID)
        ' Logged in under this class's session, with Dashboard opened before the calendar's event
        ' list.
        Dim b = New Browser(_f).Login("Admin", "Admin", NameOf(BillingFlowTests)).Get("Main/Dashboard.aspx").Get("Cal/EventList.aspx")
        ' Found by its name: the list's first page holds the first 18 events the tests made.
        b.Post("Cal/EventList.aspx", "txtFind=Pour concrete", "cmdFind.x=2", "cmdFind.y=2")
        ' The script reads the hidden fields beside the row's delete image by this id test.
        Dim test As Match = Regex.Match(b.Html, "querySelector\(""input\[id(\W?)='"" \+ name \+ ""'\]""\)")
        ' The captured group is the attribute operator before "=". "$" makes the lookup below an
        ' ends-with match; anything else makes it a containment match.
        Assert.True(test.Success, b.Html)
        ' Takes the one table cell holding both the delete image and a hidden value equal to the
        ' event id. Singleline lets it span lines, while the tempered tokens keep it inside one
        ' <td>.
        Dim cell As String = Regex.Match(b.Html, "<td>(?:(?!</td>).)*imgDeleteButton(?:(?!</td>).)*value=""" & id & """(?:(?!</td>).)*</td>", RegexOptions.Singleline).Value
        ' field returns the value of the first hidden input in that cell whose id matches the name
        ' the way the page script selects it, or Nothing when none does. An input with no value
        ' attribute gives "".
        Dim field = Function(name As String) Regex.Matches(cell, "<input type=""hidden"" id=""([^""]+)""(?:[^>]*value=""([^""]*)"")?").Cast(Of Match)().
            Where(Function(m) If(test.Groups(1).Value = "$", m.Groups(1).Value.EndsWith(name), m.Groups(1).Value.Contains(name))).Select(Function(m) m.Groups(2).Value).FirstOrDefault()
        ' The cell's hidden event id must equal the row inserted above.
        Assert.Equal(id.ToString(), field("hdnEventId"))
        ' Not a series (no recurrence id): the script confirms and clicks "This event only".
        Assert.Equal("", field("hdnFlagRptId"))
        ' This is the post the dialog's "This event only" button makes: the event id from the cell
        ' and an empty recurrence id.
        b.Post("Cal/EventList.aspx", "hiddenEventID=" & field("hdnEventId"), "hiddenEventRecurrenceID=", "cmdPnlDeleteCurrentEvent=This event only")
        ' The event row is gone.
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM event WHERE event_id = @p0", id)))
    End Sub

    <Fact>
    Public Sub BillingDefaults_InvoicesPathButton_OpensItsWindowWithoutPostingThePage()
        Dim b = New Browser(_f).Login("Admin", "Admin", NameOf(BillingFlowTests)).Get("Main/Dashboard.aspx").Get("Preference/BillingDefaults.aspx")
        ' The image button's click opens the window; the page, posted too, would be reloaded with its
        ' old values when the window saves.
        Assert.Matches("id=""ImgPC"" onclick=""javascript:OpenCustomizedPage\(", b.Html)
        ' A second Browser, with no login, fetches the shared script the page calls.
        Dim script As String = New Browser(_f).Get("Scripts/aocommon.js").Html
        ' \s* allows any whitespace; preventDefault must be the function's first statement, ahead
        ' of opening the window.
        Assert.Matches("function OpenCustomizedPage\(url, name, features\) \{\s*if \(window\.event\) window\.event\.preventDefault\(\);", script)
        ' The window's save writes the path; the page, reloaded, reads it.
        _f.Scalar("UPDATE invoice_defaults SET invoices_path_pc = '/srv/f-4004/invoices'")
        ' The page is requested again and shows the saved path as its input's value.
        Assert.Contains("value=""/srv/f-4004/invoices""", b.Get("Preference/BillingDefaults.aspx").Html)
    End Sub

    <Fact>
    Public Sub BillingDefaults_Save_KeepsTheMacInvoicesPath()
        ' Set before the page is loaded, so the save below starts from a page that was read with
        ' the Mac path in place.
        _f.Scalar("UPDATE invoice_defaults SET invoices_path_mac = '/Volumes/inv'")
        Dim b = New Browser(_f).Login("Admin", "Admin", NameOf(BillingFlowTests)).Get("Main/Dashboard.aspx").Get("Preference/BillingDefaults.aspx")
        ' The save link is raised as a postback with the form as loaded; no Mac path field is
        ' changed.
        b.Submit("Preference/BillingDefaults.aspx", "__EVENTTARGET=lnkSave")
        Assert.Equal(200, b.Status)
        ' Read straight from invoice_defaults, not from the page.
        Assert.Equal("/Volumes/inv", _f.Scalar("SELECT invoices_path_mac FROM invoice_defaults"))
    End Sub
End Class
