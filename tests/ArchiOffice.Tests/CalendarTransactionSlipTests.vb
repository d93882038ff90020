Imports System.Text.RegularExpressions

''' <summary>
''' A repeated event's occurrences on their own days, the event list's Open image, the transaction
''' window's amounts after an Apply, and an expense slip's rate from its expense type.
''' </summary>
<Collection("WebApp")>
Public Class CalendarTransactionSlipTests
    Private ReadOnly _f As WebAppFixture

    Public Sub New(f As WebAppFixture)
        _f = f
    End Sub

    Private Function Admin() As Browser
        ' Each test logs in again as Admin, tagged with this class's name, and starts from the
        ' Dashboard.
        Return New Browser(_f).Login("Admin", "Admin", NameOf(CalendarTransactionSlipTests)).Get("Main/Dashboard.aspx")
    End Function

    ''' <summary>An event saved on Event Details (its id).</summary>
    Private Function NewEvent(ByVal b As Browser, ByVal name As String, ByVal day As String) As Integer
        ' Opens the calendar view and then Event Details before saving. No project or Outlook tick
        ' is posted.
        b.Get("Cal/CalendarDetailView.aspx?Page=Calendar").Get("Cal/EventDetails.aspx?Page=Calendar")
        b.Post("Cal/EventDetails.aspx?Page=Calendar", "__EVENTTARGET=lnkSave", "txtEventID=" & name, "DDType=00000003-0000-0000-0000-000000000000",
               "txtDate=" & day, "txtStartTime=09:00 AM", "txtEndTime=10:00 AM", "txtHrs=1")
        ' Looks the event up by name, so each test must use a name that no other event has.
        Return CInt(_f.Scalar("SELECT event_id FROM event WHERE name = @p0", name))
    End Function

    <Fact>
    Public Sub RepeatEvent_Weekly_EachOccurrenceIsDatedOnItsOwnDay()
        Dim b = Admin()
        Dim id = NewEvent(b, "Weekly site meeting", "03/04/2030")
        ' The query string carries the event's date and times URL-encoded (%2F, %3A, %20) and
        ' leaves pRecurrenceID empty.
        Dim page As String = "Cal/RepeatEvent.aspx?pEventID=" & id & "&pRecurrenceID=&pDate=03%2F04%2F2030&pStart=09%3A00%20AM&pEnd=10%3A00%20AM"
        b.Get(page).Submit(page, "__EVENTTARGET=lnkOk", "txtOccurrences=3")
        ' Expected days: 3/4, then 7 days later 3/11, then 3/18.
        For Each d As Date In {#3/4/2030#, #3/11/2030#, #3/18/2030#}
            ' The range [d, d+1) matches any time of day. A count of exactly 1 also rules out two
            ' events on the same day.
            Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM event WHERE name = 'Weekly site meeting' AND event_date >= @p0 AND event_date < @p1", d, d.AddDays(1))))
        Next
    End Sub

    <Fact>
    Public Sub EventList_OpenImage_GoesToTheEventWithoutPostingTheList()
        Dim b = Admin()
        NewEvent(b, "Listed walkthrough", "05/06/2030")
        b.Get("Cal/EventList.aspx?SelectedTab=EventList&Page=Calendar")
        ' The markup is HTML-decoded first because the script sits inside an encoded attribute.
        ' The "return false" is what stops the click from posting the list.
        Assert.Matches("window\.location='\.\./Cal/CalendarDetailView\.aspx\?SelectedTab=EventDetails&pEventID=\d+&Page=Calendar'; return false;", Web.HttpUtility.HtmlDecode(b.Html))
    End Sub

    <Fact>
    Public Sub TransactionDetail_TwoApplies_LeaveWhatThePaymentHasNotApplied()
        ' New Guids each run keep these rows apart from earlier runs' rows, though the number
        ' R-7001 stays fixed.
        Dim project As Guid = Guid.NewGuid(), client As Guid = Guid.NewGuid()
        _f.Scalar("INSERT INTO contact (contact_id, contact_name) VALUES (@p0, 'Client of R-7001')", client)
        _f.Scalar("INSERT INTO address (address_id, contact_id, billing_flag, tab_name, ol_client_id) VALUES (NEWID(), @p0, 1, 'Business', 1)", client)
        _f.Scalar("INSERT INTO project (project_id, project_number, project_name, status, contact_id, project_type_display, ol_client_id) VALUES (@p0, 'R-7001', 'Remaining Hall', 'Active', @p1, 'Billable', 1)", project, client)
        ' Two finalized invoices of 500 and 300, each unpaid, with @p4 used twice so the remaining
        ' amount equals the invoice amount.
        For Each inv In {New With {.No = "INV-R-1", .Amt = 500}, New With {.No = "INV-R-2", .Amt = 300}}
            _f.Scalar("INSERT INTO invoice (invoice_id, invoice_number, project_id, contact_id, invoice_date, invoice_method, invoice_amount, invoice_paid, invoice_remaining, flag_finalized, ol_client_id) " &
                      "VALUES (NEWID(), @p0, @p1, @p2, @p3, 'Hourly Rate', @p4, 0, @p4, 1, 1)", inv.No, project, client, Date.Today, inv.Amt)
        Next
        Dim b = Admin().Get("Billing/Billing.aspx").Get("Billing/Billing_Outstanding.aspx")
        b.Get("Billing/TransactionDetail.aspx?ProjectID=" & project.ToString() & "&TransID=New").Get("Billing/TransactionDetailInvoiceList.aspx")
        ' Parses the hidden remaining-amount field from the latest response. The pattern must keep
        ' the page's own spelling of the field name.
        Dim remaining = Function() Decimal.Parse(Regex.Match(b.Html, "_transAmountRemaing"" value=""([^""]*)""").Groups(1).Value)
        ' A payment of 600 on the first invoice (applyRow), then what is left (the window's amount to apply) on the next one.
        Dim apply = Function(toApply As String) b.Submit("Billing/TransactionDetailInvoiceList.aspx", "_transAmount=600", "_transAmountApply=" & toApply, "_transDate=" & Date.Today.ToString("MM/dd/yyyy"),
                                                         "_transNotes=", "_transType=paymentRdo", "_paymentToRetainer=", "rowid=0", "gridname=projectinvoiceGrd", "btnapplyamount=Apply")
        ' Applying 600 to a 500 invoice applies 500, so 600 − 500 = 100 of the payment is left.
        apply("600")
        Assert.Equal(100D, remaining())
        ' Applying the 100 that is left brings the remaining amount to 100 − 100 = 0.
        apply("100")
        Assert.Equal(0D, remaining())
        ' The list hands the amounts to the window's boxes.
        Assert.Contains("p.getElementById('amountremaingTxt').value = r", b.Html)
    End Sub

    <Fact>
    Public Sub TEDetail_ExpenseType_AsksForTheExpenseTypesRate()
        Dim account As Guid = Guid.NewGuid()
        ' default_amount 0.55 is the bill rate the handler should return. cost_rate 0.5 differs,
        ' so the later assertion can tell the two apart.
        _f.Scalar("INSERT INTO account_code (account_code_id, default_amount, cost_rate, default_quantity, account_type, name, code, ol_client_id) VALUES (@p0, 0.55, 0.5, 1, 'Expense', 'Mileage R', 'MILR', 1)", account)
        Dim b = Admin().Get("TimeExpense/TimeAndExpense.aspx?Page=Time").Get("TimeExpense/TEDetail.aspx")
        ' The option's value is the account id written by Guid.ToString.
        Assert.Contains("<option value=""" & account.ToString() & """>Mileage R</option>", b.Html)
        ' The expense type list's change asks AOAjax for the type's rate, which goes in the rate box.
        Assert.Matches("getElementById\('ddExpenseType'\)\.addEventListener\('change'[^§]*RateType=Accountcode[^§]*getElementById\('txtRate'\)\.value = rate\.billRate", b.Html)
        ' Calls the handler directly with the same RateType the page's script sends.
        b.Get("AOAjax.ashx?CustomCall=getRateTax&RateType=Accountcode&userID=" & _f.AdminID.ToString() & "&account_id=" & account.ToString())
        ' The optional quote accepts billRate as either a string or a number. The \b rejects a
        ' longer number such as 0.551.
        Assert.Matches("""billRate"":""?0\.55\b", b.Html)
    End Sub
End Class
