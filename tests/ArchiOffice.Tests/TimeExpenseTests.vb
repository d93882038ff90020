Imports System.Text.RegularExpressions

''' <summary>
''' The time and expense pages over HTTP: timesheet, expense log, slip page, list (approve, bill),
''' filter, search, the slip from a calendar event and the project's Slips tab.
''' </summary>
<Collection("WebApp")>
Public Class TimeExpenseTests
    ''' <summary>
    ''' One fixture serves every class of the WebApp collection, so slips, projects and invoices
    ''' written by one test stay visible to the others. Assertions therefore use descriptions unique
    ''' to a test, or sums read back from the database.
    ''' </summary>
    Private ReadOnly _f As WebAppFixture

    ''' <summary>
    ''' These are shared, so every instance in one run uses the same Pier ids. xUnit builds a new
    ''' instance for each test, and the constructor's NOT EXISTS guards keep its inserts from
    ''' repeating.
    ''' </summary>
    Private Shared ReadOnly Pier As Guid = Guid.NewGuid(), PierPhase As Guid = Guid.NewGuid(), PierJobCode As Guid = Guid.NewGuid()

    Public Sub New(f As WebAppFixture)
        _f = f
        ' The Admin user's rates, as the Users pages save them.
        _f.Scalar("UPDATE user_hr SET cost_rate = 40, bill_rate = 100 WHERE user_id = @p0", f.AdminID)
        ' A project whose slips need approval, with a phase and a job code (as the project pages save them).
        _f.Scalar("INSERT INTO project (project_id, project_number, project_name, status, flag_slip_approval, ol_client_id) SELECT @p0, 'TE-2001', 'Pier Pavilion', 'Active', 1, 1 WHERE NOT EXISTS (SELECT 1 FROM project WHERE project_id = @p0)", Pier)
        ' Admin joins Pier as a slip approver at a member bill rate of 90, the rate several totals
        ' below are built on. This guard checks only that the project has some member.
        _f.Scalar("INSERT INTO project_member (project_member_id, project_id, user_id, flag_active, flag_approve_slips, bill_rate, ol_client_id) SELECT NEWID(), @p0, @p1, 1, 1, 90, 1 WHERE NOT EXISTS (SELECT 1 FROM project_member WHERE project_id = @p0)", Pier, f.AdminID)
        _f.Scalar("INSERT INTO project_phase (project_phase_id, project_id, phase_name, flag_active, ol_client_id) SELECT @p0, @p1, 'Design', 1, 1 WHERE NOT EXISTS (SELECT 1 FROM project_phase WHERE project_phase_id = @p0)", PierPhase, Pier)
        ' Drafting bills at 0, so time on it is priced at the member's 90.
        _f.Scalar("INSERT INTO project_job_code (project_job_code_id, project_id, job_code_name, bill_rate, flag_active, flag_cap, ol_client_id) SELECT @p0, @p1, 'Drafting', 0, 1, 1, 1 WHERE NOT EXISTS (SELECT 1 FROM project_job_code WHERE project_job_code_id = @p0)", PierJobCode, Pier)
        ' Design is linked to Drafting so the job code is offered under that phase.
        _f.Scalar("INSERT INTO project_phase_job_code (project_phase_job_code_id, project_phase_id, project_job_code_id, ol_client_id) SELECT NEWID(), @p0, @p1, 1 WHERE NOT EXISTS (SELECT 1 FROM project_phase_job_code WHERE project_phase_id = @p0)", PierPhase, PierJobCode)
    End Sub

    ''' <summary>The seeded project P-1001 (no phases or job codes).</summary>
    Private Function ProjectID() As String
        ' The id is read at each call. In the timesheet posts this project's name is given as
        ' Harbor Library.
        Return _f.Scalar("SELECT project_id FROM project WHERE project_number = 'P-1001'").ToString()
    End Function

    ''' <summary>
    ''' The fields a browser posts with the last page's form (text and hidden inputs, checked boxes,
    ''' selected options, text areas), with the given name=value pairs in place of or beside them.
    ''' </summary>
    Private Shared Function FormFields(ByVal b As Browser, ParamArray changes As String()) As String()
        ' Fields are kept as an ordered list of pairs rather than a dictionary, so repeated names
        ' survive as a browser would send them.
        Dim fields As New List(Of KeyValuePair(Of String, String))
        ' Reads one double-quoted attribute from a tag. The leading \s stops a longer attribute
        ' ending in the same name from matching, and entities such as &amp; are decoded to the
        ' text a browser submits. A missing attribute gives an empty string.
        Dim attr = Function(tag As String, name As String) Web.HttpUtility.HtmlDecode(Regex.Match(tag, "\s" & name & "=""([^""]*)""").Groups(1).Value)
        For Each m As Match In Regex.Matches(b.Html, "<input\b[^>]*>")
            Dim type As String = attr(m.Value, "type").ToLowerInvariant()
            ' Buttons and file inputs are left out because a browser posts only the control
            ' actually used; callers add their own button or event target through changes. Inputs
            ' without a name are skipped too.
            If {"submit", "image", "button", "file"}.Contains(type) OrElse attr(m.Value, "name") = "" Then Continue For
            ' ASP.NET renders a ticked box as checked="checked"; unticked boxes and radios are not
            ' sent at all, as in a browser.
            If (type = "checkbox" OrElse type = "radio") AndAlso Not m.Value.Contains("checked=""checked""") Then Continue For
            ' A ticked checkbox without a value attribute posts "on", as browsers do.
            fields.Add(New KeyValuePair(Of String, String)(attr(m.Value, "name"), If(type = "checkbox" AndAlso attr(m.Value, "value") = "", "on", attr(m.Value, "value"))))
        Next
        For Each m As Match In Regex.Matches(b.Html, "<select\b[^>]*>(.*?)</select>", RegexOptions.Singleline)
            ' The selected option wins; with none marked, the first option is taken, which is what
            ' a browser would submit.
            Dim selected As Match = Regex.Match(m.Groups(1).Value, "<option\b[^>]*selected=""selected""[^>]*>")
            If Not selected.Success Then selected = Regex.Match(m.Groups(1).Value, "<option\b[^>]*>")
            If selected.Success Then fields.Add(New KeyValuePair(Of String, String)(attr(m.Value, "name"), attr(selected.Value, "value")))
        Next
        For Each m As Match In Regex.Matches(b.Html, "<textarea\b[^>]*>(.*?)</textarea>", RegexOptions.Singleline)
            ' A text area posts its decoded inner text.
            fields.Add(New KeyValuePair(Of String, String)(attr(m.Value, "name"), Web.HttpUtility.HtmlDecode(m.Groups(1).Value)))
        Next
        For Each change In changes
            ' Each change must contain "=", and its name is the text before it: "txtHours=3" gives
            ' txtHours. With no "=", IndexOf returns -1 and Substring throws.
            Dim name As String = change.Substring(0, change.IndexOf("="c))
            ' Every field of that name is removed, so a radio group or repeated name is replaced
            ' wholly by the change.
            fields.RemoveAll(Function(f) f.Key = name)
        Next
        ' Page fields come first in page order, then the changes as given. For example, a page
        ' holding txtHours=2 and txtRate=50, with the change txtHours=3, yields txtRate=50 then
        ' txtHours=3.
        Return fields.Select(Function(f) f.Key & "=" & f.Value).Concat(changes).ToArray()
    End Function

    ''' <summary>Logged in as Admin, on the Dashboard the login leads to.</summary>
    Private Function Start() As Browser
        Return New Browser(_f).Login("Admin", "Admin", NameOf(TimeExpenseTests)).Get("Main/Dashboard.aspx")
    End Function

    <Fact>
    Public Sub Timesheet_SavesTheEnteredSlipAndListsIt()
        Dim b = Start()
        b.Get("TimeExpense/TimeAndExpense.aspx?Page=Time")
        Assert.Contains("id=""iframeTE""", b.Html)
        b.Get("TimeExpense/Time.aspx")
        ' The invariant culture makes the posted date MM/dd/yyyy on any machine.
        Dim day As String = Date.Today.ToString("MM/dd/yyyy", Globalization.CultureInfo.InvariantCulture)
        ' These are the header row fields of the timesheet grid: the hidden field carries the
        ' project id, the text box only its name. btnNew.x and btnNew.y are how an image button's
        ' click is posted.
        b.Post("TimeExpense/Time.aspx", "txtSlipDateheader=" & day, "txtProjectHeader=Harbor Library",
               "gridTE_HiddenProjectHeader=" & ProjectID(), "txtDescriptionHeader=Drew the stair details",
               "chkChargeHeader=on", "txtHoursHeader=2.5", "btnNew.x=3", "btnNew.y=3")
        Assert.Contains("Time Slip Saved Successfully.", b.Html)
        Assert.Contains("<td>Drew the stair details</td>", b.Html)
        ' The week's summary: the hours of the user's time slips from Sunday on.
        Dim sunday As Date = Date.Today.AddDays(-CInt(Date.Today.DayOfWeek))
        ' DayOfWeek counts Sunday as 0, so subtracting it lands on this week's Sunday: on a
        ' Wednesday (3), today minus 3 days. The sum covers all of Admin's time slips from that
        ' Sunday up to the next, other tests' included, so the figure is read rather than fixed at
        ' 2.5.
        Dim week As Decimal = CDec(_f.Scalar("SELECT SUM(hours) FROM time_expense WHERE user_id = @p0 AND slip_type_id = 1 AND slip_date >= @p1 AND slip_date < @p2", _f.AdminID, sunday, sunday.AddDays(7)))
        ' The page's markup around the total is matched literally. "0.##" drops trailing zeros, so
        ' 7.50 is looked for as 7.5 and 8.00 as 8.
        Assert.Contains("id=""Hrs_Entered_Total""><a href'><b><Font Color='Black'>" & week.ToString("0.##", Globalization.CultureInfo.InvariantCulture) & "<", b.Html)
        ' The ticked charge box is expected to store charge status 1.
        Assert.Equal(2.5D, CDec(_f.Scalar("SELECT hours FROM time_expense WHERE description = 'Drew the stair details' AND user_id = @p0 AND slip_type_id = 1 AND charge_status_id = 1", _f.AdminID)))
    End Sub

    ''' <summary>Enters a complete time slip on the slip page and saves it; returns its id.</summary>
    Private Function SaveSlip(ByVal b As Browser, ByVal description As String, ByVal hours As String, ByVal rate As String) As Guid
        ' The page is fetched before posting, as a browser would load it first.
        b.Get("TimeExpense/TEDetail.aspx")
        ' Only the named fields are posted: the Hidden* fields carry the ids the type-aheads would
        ' fill in, the txt* boxes the names shown.
        b.Post("TimeExpense/TEDetail.aspx", "SlipType=optTime", "HiddenEmpName=" & _f.AdminID.ToString(), "txtEmpName=Admin",
               "HiddenProjectName=" & Pier.ToString(), "txtProjectName=Pier Pavilion", "HiddenPhaseName=" & PierPhase.ToString(),
               "txtPhaseName=Design", "HiddenJobCodeName=" & PierJobCode.ToString(), "txtJobCodeName=Drafting",
               "txtDate=" & Date.Today.ToString("MM/dd/yyyy", Globalization.CultureInfo.InvariantCulture), "txtHours=" & hours, "txtRate=" & rate,
               "ddRateType=1", "ddChargeStatus=1", "txtDescription=" & description, "saveBtn=Save")
        Assert.Contains("Slip Saved Successfully.", b.Html)
        ' The id is found by description alone, so each caller must pass a description no other
        ' test uses.
        Return CType(_f.Scalar("SELECT time_expense_id FROM time_expense WHERE description = @p0", description), Guid)
    End Function

    <Fact>
    Public Sub SlipDetail_SavesACompleteSlipThenApprovesIt()
        Dim b = Start()
        b.Get("TimeExpense/TimeAndExpense.aspx?Page=Time&destinationpage=TEDetail")
        Dim id As Guid = SaveSlip(b, "Pavilion roof study", "4", "120")
        ' 4 hours at 120 gives 480. A slip with employee, project, phase and job code is stored
        ' with the complete image.
        Assert.Equal(480D, CDec(_f.Scalar("SELECT total FROM time_expense WHERE time_expense_id = @p0", id)))
        Assert.Contains("slip_complete", CStr(_f.Scalar("SELECT completion_image FROM time_expense WHERE time_expense_id = @p0", id)))

        b.Get("TimeExpense/TEDetail.aspx?SlipID=" & id.ToString())
        Assert.Contains("chkrequireApproval", b.Html)
        ' Re-posts the whole form with the approval box ticked and named as the event target,
        ' which is what the box's postback sends.
        b.Post("TimeExpense/TEDetail.aspx?SlipID=" & id.ToString(), FormFields(b, "__EVENTTARGET=chkrequireApproval", "chkrequireApproval=on"))
        Assert.Equal(1, CInt(_f.Scalar("SELECT flag_approved FROM time_expense WHERE time_expense_id = @p0", id)))
        ' Approving also swaps the status image to the approved one.
        Assert.Contains("slip_approved", CStr(_f.Scalar("SELECT completion_image FROM time_expense WHERE time_expense_id = @p0", id)))
    End Sub

    <Fact>
    Public Sub SlipDetail_WithoutEditAll_ApprovesAnotherUsersSlip()
        Dim other As Guid = Guid.NewGuid(), id As Guid = Guid.NewGuid(), project As Guid = Guid.NewGuid()
        ' A second user whose logon is made distinct per run from the first six hex digits of its
        ' id; the slip below belongs to this user.
        _f.Scalar("INSERT INTO user_table (user_id, user_logon, clc_user_name, is_active, status, ol_client_id) VALUES (@p0, @p1, 'Oda Other', 1, 'Active', 1)", other, "oda" & other.ToString("N").Substring(0, 6))
        _f.Scalar("INSERT INTO project (project_id, project_number, project_name, status, flag_slip_approval, ol_client_id) VALUES (@p0, 'TE-2002', 'Boat House', 'Active', 1, 1)", project)
        _f.Scalar("INSERT INTO project_member (project_member_id, project_id, user_id, flag_active, flag_approve_slips, ol_client_id) VALUES (NEWID(), @p0, @p1, 1, 1, 1)", project, _f.AdminID)
        ' Admin may approve slips on this project through its membership's approve flag.
        _f.Scalar("INSERT INTO time_expense (time_expense_id, project_id, user_id, slip_date, slip_type_id, hours, bill_rate, total, charge_status_id, completion_image, ol_client_id) " &
                  "VALUES (@p0, @p1, @p2, @p3, 1, 2, 100, 200, 1, '../AO_Images/slip_complete.png', 1)", id, project, other, Date.Today)
        ' Admin loses the edit_all right for Time & Expense. Finally puts it back, since the right
        ' lives in the shared database and other tests run with it.
        _f.SetAdminRight("Time & Expense", "edit_all", 0)
        Try
            Dim b = New Browser(_f).Login("Admin", "Admin").Get("Main/Dashboard.aspx")
            b.Get("TimeExpense/TEDetail.aspx?SlipID=" & id.ToString())
            b.Post("TimeExpense/TEDetail.aspx?SlipID=" & id.ToString(), FormFields(b, "__EVENTTARGET=chkrequireApproval", "chkrequireApproval=on"))
            Assert.Equal(1, CInt(_f.Scalar("SELECT flag_approved FROM time_expense WHERE time_expense_id = @p0", id)))
            ' Admin is recorded as the approver of the other user's slip.
            Assert.Equal(_f.AdminID, _f.Scalar("SELECT approved_by_id FROM time_expense WHERE time_expense_id = @p0", id))
        Finally
            _f.SetAdminRight("Time & Expense", "edit_all", 1)
        End Try
    End Sub

    <Fact>
    Public Sub SlipDetail_UnapprovedSlip_KeepsNoApprover()
        Dim b = Start()
        b.Get("TimeExpense/TimeAndExpense.aspx?Page=Time&destinationpage=TEDetail")
        Dim id As Guid = SaveSlip(b, "Pavilion stair check", "2", "100")
        b.Get("TimeExpense/TEDetail.aspx?SlipID=" & id.ToString())
        b.Post("TimeExpense/TEDetail.aspx?SlipID=" & id.ToString(), FormFields(b, "__EVENTTARGET=chkrequireApproval", "chkrequireApproval=on"))
        Assert.Equal(1, CInt(_f.Scalar("SELECT flag_approved FROM time_expense WHERE time_expense_id = @p0", id)))
        ' Unticking is posted by leaving the box out. FormFields would copy the now-ticked box
        ' from the page, so its pair is filtered out afterwards.
        b.Post("TimeExpense/TEDetail.aspx?SlipID=" & id.ToString(), FormFields(b, "__EVENTTARGET=chkrequireApproval").Where(Function(x) Not x.StartsWith("chkrequireApproval=")).ToArray())
        Assert.Equal(0, CInt(_f.Scalar("SELECT flag_approved FROM time_expense WHERE time_expense_id = @p0", id)))
        ' No row may still name Admin as approver once the flag is cleared.
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM time_expense WHERE time_expense_id = @p0 AND approved_by_id = @p1", id, _f.AdminID)))
    End Sub

    ''' <summary>The slip's status image (complete, approved, billed...).</summary>
    Private Function Image(ByVal id As Guid) As String
        ' Status is read from the image path, such as ../AO_Images/slip_complete.png; tests check
        ' only the part such as slip_complete.
        Return CStr(_f.Scalar("SELECT completion_image FROM time_expense WHERE time_expense_id = @p0", id))
    End Function

    <Fact>
    Public Sub TimesheetSlip_IsListedApprovedAndBilled()
        Dim b = Start()
        ' Entered on the timesheet with phase and job code: complete, at the member's rate.
        b.Get("TimeExpense/Time.aspx")
        b.Post("TimeExpense/Time.aspx", "txtSlipDateheader=" & Date.Today.ToString("MM/dd/yyyy", Globalization.CultureInfo.InvariantCulture),
               "txtProjectHeader=Pier Pavilion", "gridTE_HiddenProjectHeader=" & Pier.ToString(), "txtPhaseHeader=Design",
               "gridTE_HiddenPhaseHeader=" & PierPhase.ToString(), "txtJobCodeHeader=Drafting", "gridTE_HiddenJobCodeHeader=" & PierJobCode.ToString(),
               "txtDescriptionHeader=Pavilion stair detail", "chkChargeHeader=on", "txtHoursHeader=3", "btnNew.x=3", "btnNew.y=3")
        ' 3 hours at the member's 90 gives 270, since Drafting's own rate is 0. The total of 270
        ' also singles out this slip.
        Dim id = CType(_f.Scalar("SELECT time_expense_id FROM time_expense WHERE description = 'Pavilion stair detail' AND total = 270"), Guid)
        Assert.Contains("slip_complete", Image(id))
        ' The project's finalized invoice, as the billing pages leave it.
        Dim invoice As Guid = Guid.NewGuid()
        ' A finalized invoice for Pier, so the bill step has one to offer.
        _f.Scalar("INSERT INTO invoice (invoice_id, invoice_number, project_id, flag_finalized, invoice_amount, invoice_date, ol_client_id) VALUES (@p0, 'INV-77', @p1, 1, 300, @p2, 1)", invoice, Pier, Date.Today)

        b.Get("Main/Dashboard.aspx")
        ' The Dashboard link's postback answers with a redirect to the slip list, seen in
        ' Location.
        b.Post("Main/Dashboard.aspx", "__EVENTTARGET=lnk_ListTE")
        Assert.Equal("/TimeExpense/TEList.aspx?page=Time", b.Location)
        b.Get("TimeExpense/TEList.aspx?page=Time")
        Assert.Contains("Pavilion stair detail", b.Html)
        ' The approve link is posted without a slip id; the test expects the Pier slip to come out
        ' approved.
        b.Post("TimeExpense/TEList.aspx?page=Time", "__EVENTTARGET=lnkApprove")
        Assert.Contains("slip_approved", Image(id))

        ' Billing with the slip selected and its project named lists that project's finalized
        ' invoices, so INV-77 appears.
        b.Post("TimeExpense/TEList.aspx?page=Time", "__EVENTTARGET=lnkBill", "teselectedid=" & id.ToString(), "hdnProjectID=" & Pier.ToString())
        Assert.Contains("INV-77", b.Html)
        ' Choosing the invoice and marking the slip billed ties it to that invoice and swaps its
        ' image to billed.
        b.Post("TimeExpense/TEList.aspx?page=Time", "ddlInvoices=" & invoice.ToString(), "btnMarkBilled=Mark billed")
        Assert.Contains("slip_billed", Image(id))
        Assert.Equal(invoice, CType(_f.Scalar("SELECT invoice_id FROM time_expense WHERE time_expense_id = @p0", id), Guid))
        b.Post("TimeExpense/TEList.aspx?page=Time", "__EVENTTARGET=lnkUnBill")
        Assert.Contains("slip_approved", Image(id)) ' unbilled, it is approved again
    End Sub

    <Fact>
    Public Sub SlipList_BillWithoutAFinalizedInvoice_SaysSo()
        Dim b = Start()
        b.Post("Main/Dashboard.aspx", "__EVENTTARGET=lnk_ListTE")
        b.Get("TimeExpense/TEList.aspx?page=Time")
        ' No invoice is ever written for P-1001 in this class, so billing against it is refused
        ' with the message.
        b.Post("TimeExpense/TEList.aspx?page=Time", "__EVENTTARGET=lnkBill", "hdnProjectID=" & _f.Scalar("SELECT project_id FROM project WHERE project_number = 'P-1001'").ToString())
        Assert.Contains("cannot be marked as billed because the selected project has no finalized invoice", b.Html)
    End Sub

    <Fact>
    Public Sub SlipFilter_ListsTheChosenProjectsSlipsWithTheirTotal()
        Dim b = Start()
        ' 2 hours at 50 on Pier.
        SaveSlip(b, "Pavilion survey", "2", "50")
        b.Get("TimeExpense/TEFilter.aspx")
        ' The project drop-down's postback narrows the list to Pier.
        b.Post("TimeExpense/TEFilter.aspx", "__EVENTTARGET=ddProject", "ddProject=" & Pier.ToString())
        Assert.Contains("Pavilion survey", b.Html)
        ' Harbor Library is P-1001's name in these posts, so its slips must be gone.
        Assert.DoesNotContain("<td>Harbor Library</td>", b.Html)
        ' Other tests add time slips to Pier too, so the expected total is summed from the
        ' database over all of them.
        Dim total As Decimal = CDec(_f.Scalar("SELECT SUM(total) FROM time_expense WHERE project_id = @p0 AND slip_type_id = 1", Pier))
        ' The total is shown in the txttime box as dollars with thousands separators and two
        ' decimals: 1234.5 as $1,234.50.
        Assert.Contains("value=""$" & total.ToString("#,##0.00", Globalization.CultureInfo.InvariantCulture) & """ name=""txttime""", b.Html)
    End Sub

    <Fact>
    Public Sub ExpenseLog_SavesTheEnteredExpenseAndListsIt()
        ' An expense type, as the billing settings save it.
        Dim mileage As Guid = Guid.NewGuid()
        ' An expense type with no markup and no cost rate, so the total is plain quantity times
        ' cost.
        _f.Scalar("INSERT INTO account_code (account_code_id, name, account_type, mark_up, cost_rate, ol_client_id) VALUES (@p0, 'Mileage', 'Expense', 0, 0, 1)", mileage)
        Dim b = Start()
        b.Get("TimeExpense/TimeAndExpense.aspx?Page=Time&destinationpage=Expense")
        b.Get("TimeExpense/Expense.aspx")
        b.Post("TimeExpense/Expense.aspx", "txtSlipDateheader=" & Date.Today.ToString("MM/dd/yyyy", Globalization.CultureInfo.InvariantCulture),
               "gridTE_HiddenProjectHeader=" & Pier.ToString(), "txtProjectHeader=Pier Pavilion", "gridTE_HiddenPhaseHeader=" & PierPhase.ToString(),
               "txtPhaseHeader=Design", "gridTE_HiddenJobCodeHeader=" & PierJobCode.ToString(), "txtJobCodeHeader=Drafting",
               "gridEL_HiddenExpenseTypeHeader=" & mileage.ToString(), "txtExpenseTypeHeader=Mileage", "txtDescriptionHeader=Drive to the pier",
               "txtQtyHeader=12", "txtCostHeader=0.5", "btnNew.x=3", "btnNew.y=3")
        Assert.Contains("Expense Slip Saved Successfully.", b.Html)
        Assert.Contains("<td>Drive to the pier</td>", b.Html)
        ' 12 at 0.5 gives 6. Slip type 2 is an expense, as against 1 for time.
        Assert.Equal(6D, CDec(_f.Scalar("SELECT total FROM time_expense WHERE description = 'Drive to the pier' AND slip_type_id = 2 AND account_code_id = @p0", mileage)))
    End Sub

    <Fact>
    Public Sub EventSlip_WritesATimeSlipForTheEventsAttendee()
        ' A meeting on the calendar, as the calendar pages save it.
        _f.Scalar("INSERT INTO event (name, description, project_id, event_date, duration, ol_client_id) VALUES ('Pier site meeting', 'Met the pier contractor', @p0, @p1, 1.5, 1)", Pier, Date.Today)
        ' The insert supplies no event_id, so it is read back. MAX returns a single id even if
        ' earlier runs left meetings of the same name.
        Dim eventID = _f.Scalar("SELECT MAX(event_id) FROM event WHERE name = 'Pier site meeting'")
        ' Admin attends, so the slip is written for Admin.
        _f.Scalar("INSERT INTO event_attendee (event_attendee_id, event_id, user_id) VALUES (NEWID(), @p0, @p1)", eventID, _f.AdminID)
        Dim b = Start()
        ' The page takes the project id and the event id in one arguments value, joined by "+,".
        b.Get("Cal/CalendarSlips.aspx?arguments=" & Pier.ToString() & "+," & eventID.ToString())
        b.Post("Cal/CalendarSlips.aspx?arguments=" & Pier.ToString() & "+," & eventID.ToString(), "txt_projectphase=Design",
               "Hidden_projectphase=" & PierPhase.ToString(), "txt_jobcode=Drafting", "Hidden_jobcode=" & PierJobCode.ToString(), "cmdOk.x=2", "cmdOk.y=2")
        ' The page closes its window once the slip is written. The event's 1.5 hours at 90 give
        ' the 135 checked below.
        Assert.Contains("window.close()", b.Html)
        ' The event's hours at the member's project rate (the job code has none).
        Assert.Equal(135D, CDec(_f.Scalar("SELECT total FROM time_expense WHERE description = 'Met the pier contractor' AND user_id = @p0 AND project_id = @p1 AND phase_id = @p2 AND hours = 1.5", _f.AdminID, Pier, PierPhase)))
    End Sub

    <Fact>
    Public Sub TimeSearch_ListsTheFoundSlips()
        Dim b = Start()
        SaveSlip(b, "Pavilion handrail markup", "1", "80")
        b.Get("TimeExpense/TimeAndExpense.aspx?Page=Time")
        b.Get("Search/TimeSearch.aspx")
        b.Post("Search/TimeSearch.aspx", "txtdescription=handrail", "btnsearch=Search")
        ' The search redirects to the list with requestFromSearch=true, and the list then shows
        ' what was found.
        Assert.Equal("/TimeExpense/TEList.aspx?Page=Time&requestFromSearch=true", b.Location)
        b.Get("TimeExpense/TEList.aspx?Page=Time&requestFromSearch=true")
        Assert.Contains("Pavilion handrail markup", b.Html)
        ' None of P-1001's slips here mention handrail, so none of them are listed.
        Assert.DoesNotContain("Harbor Library", b.Html)
    End Sub

    <Fact>
    Public Sub ProjectSlipsTab_TotalsTheProjectsTimeByTeamMember()
        Dim b = Start()
        SaveSlip(b, "Pavilion model", "2", "75")
        b.Get("Project/ProjectDetailView.aspx?pid=" & Pier.ToString())
        b.Get("Project/ProjectSlips.aspx")
        ' Pier's time slips not marked incomplete, from every test, are summed as the tab should
        ' show them for Admin.
        Dim hours As Decimal = CDec(_f.Scalar("SELECT SUM(hours) FROM time_expense WHERE project_id = @p0 AND slip_type_id = 1 AND completion_image NOT LIKE '%incomplete%'", Pier))
        ' Matched in Admin's row with the hours as two decimals: 9.5 as 9.50.
        Assert.Matches(">Admin</a></td><td>" & hours.ToString("0.00", Globalization.CultureInfo.InvariantCulture) & "</td>", b.Html)
        ' The link is HTML-encoded in the page, hence &amp; between its arguments.
        Assert.Contains("TimeAndExpense.aspx?Page=Time&amp;destinationpage=TEDetail&amp;ProjectId=" & Pier.ToString(), b.Html) ' its New slip link
    End Sub

    <Fact>
    Public Sub ProjectSlipsTab_ListsTheProjectsSlipsByStatus()
        Dim b = Start()
        SaveSlip(b, "Pavilion elevations", "2", "60")
        b.Get("Project/ProjectDetailView.aspx?pid=" & Pier.ToString())
        b.Get("Project/ProjectSlips.aspx")
        ' No project id is passed here; the page is expected to list Pier's slips because Pier's
        ' detail view was opened first.
        b.Get("Project/ProjectSlipsFilters.aspx")
        Assert.Contains("<td>Pavilion elevations</td>", b.Html)
        Assert.DoesNotContain("Drew the stair details", b.Html) ' another project's slip
        ' A complete slip drops out of the Incomplete view and comes back under Complete.
        b.Post("Project/ProjectSlipsFilters.aspx", FormFields(b, "__EVENTTARGET=ddlStatus", "ddlStatus=Incomplete"))
        Assert.DoesNotContain("<td>Pavilion elevations</td>", b.Html)
        b.Post("Project/ProjectSlipsFilters.aspx", FormFields(b, "__EVENTTARGET=ddlStatus", "ddlStatus=Complete"))
        Assert.Contains("<td>Pavilion elevations</td>", b.Html)
    End Sub

    <Fact>
    Public Sub Timesheet_DeletesTheSlipOfTheClickedRow()
        Dim b = Start()
        b.Get("TimeExpense/Time.aspx")
        ' This posts the whole form, so the slip date is the one the page already shows.
        b.Post("TimeExpense/Time.aspx", FormFields(b, "txtProjectHeader=Harbor Library", "gridTE_HiddenProjectHeader=" & ProjectID(),
               "txtDescriptionHeader=Sketch to discard", "txtHoursHeader=1", "btnNew.x=3", "btnNew.y=3"))
        ' Finds the delete link in the same table row as the slip. The tempered groups stop at
        ' </tr>, &#39; is the encoded quote in the postback call, and the group holds the link's
        ' postback name, such as gridTE$ctl03$lnkDelete.
        Dim row As Match = Regex.Match(b.Html, "<tr>(?:(?!</tr>).)*<td>Sketch to discard</td>(?:(?!</tr>).)*__doPostBack\(&#39;(gridTE\$ctl\d+\$lnkDelete)&#39;", RegexOptions.Singleline)
        ' On failure the page is shown as the message.
        Assert.True(row.Success, b.Html)
        ' Posting that name as the event target is what clicking the link sends.
        b.Post("TimeExpense/Time.aspx", FormFields(b, "__EVENTTARGET=" & row.Groups(1).Value))
        Assert.DoesNotContain("Sketch to discard", b.Html)
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM time_expense WHERE description = 'Sketch to discard'")))
    End Sub

    <Fact>
    Public Sub SlipDetail_WithoutAPhase_SavesAnIncompleteSlip()
        Dim b = Start()
        b.Get("TimeExpense/TEDetail.aspx")
        ' No phase is posted, so the slip is saved but marked incomplete. 2 hours at 50 give the
        ' total of 100 used to find it.
        b.Post("TimeExpense/TEDetail.aspx", FormFields(b, "SlipType=optTime", "HiddenEmpName=" & _f.AdminID.ToString(), "txtEmpName=Admin",
               "HiddenProjectName=" & Pier.ToString(), "txtProjectName=Pier Pavilion", "HiddenJobCodeName=" & PierJobCode.ToString(),
               "txtJobCodeName=Drafting", "txtHours=2", "txtRate=50", "ddRateType=1", "ddChargeStatus=1", "txtDescription=Pavilion without phase", "saveBtn=Save"))
        Assert.Contains("Slip Saved Successfully.", b.Html)
        Assert.Contains("slip_incomplete", CStr(_f.Scalar("SELECT completion_image FROM time_expense WHERE description = 'Pavilion without phase' AND total = 100")))
    End Sub
    <Fact>
    Public Sub SlipFilter_UpdatesTheFilteredSlipsToTheMembersRate()
        Dim b = Start()
        Dim id As Guid = SaveSlip(b, "Pavilion rate check", "2", "120")
        b.Get("TimeExpense/TEFilter.aspx")
        ' The project is chosen first so the rate update applies to Pier's filtered slips.
        b.Post("TimeExpense/TEFilter.aspx", FormFields(b, "__EVENTTARGET=ddProject", "ddProject=" & Pier.ToString()))
        ' The bill-rate link resets the filtered slips to the member's rate, this one at 120
        ' included.
        b.Post("TimeExpense/TEFilter.aspx", FormFields(b, "__EVENTTARGET=lnkBillRate"))
        ' 2 hours at the member's project rate of 90.
        Assert.Equal(180D, CDec(_f.Scalar("SELECT total FROM time_expense WHERE time_expense_id = @p0", id)))
    End Sub
    <Fact>
    Public Sub SlipFilter_NewPhaseOnTheSameJobCode_GivesASlipWithoutARateTheJobCodesRate()
        Dim kiosk As Guid = Guid.NewGuid(), design As Guid = Guid.NewGuid(), build As Guid = Guid.NewGuid(), drafting As Guid = Guid.NewGuid(), id As Guid = Guid.NewGuid()
        ' On the kiosk, Admin is a member with no rate and Drafting bills 75 with flag_cap 0. Only
        ' Design is linked to Drafting; Construction has no job codes.
        _f.Scalar("INSERT INTO project (project_id, project_number, project_name, status, ol_client_id) VALUES (@p0, 'TE-2002', 'Ferry Kiosk', 'Active', 1)", kiosk)
        _f.Scalar("INSERT INTO project_member (project_member_id, project_id, user_id, flag_active, ol_client_id) VALUES (NEWID(), @p0, @p1, 1, 1)", kiosk, _f.AdminID)
        _f.Scalar("INSERT INTO project_phase (project_phase_id, project_id, phase_name, flag_active, ol_client_id) VALUES (@p0, @p1, 'Design', 1, 1)", design, kiosk)
        _f.Scalar("INSERT INTO project_phase (project_phase_id, project_id, phase_name, flag_active, ol_client_id) VALUES (@p0, @p1, 'Construction', 1, 1)", build, kiosk)
        _f.Scalar("INSERT INTO project_job_code (project_job_code_id, project_id, job_code_name, bill_rate, flag_active, flag_cap, ol_client_id) VALUES (@p0, @p1, 'Drafting', 75, 1, 0, 1)", drafting, kiosk)
        _f.Scalar("INSERT INTO project_phase_job_code (project_phase_job_code_id, project_phase_id, project_job_code_id, ol_client_id) VALUES (NEWID(), @p0, @p1, 1)", design, drafting)
        ' A time slip on the job code, 2 hours with no bill rate yet.
        _f.Scalar("INSERT INTO time_expense (time_expense_id, project_id, user_id, phase_id, job_code_id, slip_date, slip_type_id, hours, rate_type_id, charge_status_id, description, completion_image, ol_client_id) " &
                  "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, 1, 2, 1, 1, 'Kiosk drawings', '../AO_Images/slip_Incomplete.png', 1)", id, kiosk, _f.AdminID, design, drafting, Date.Today)
        Dim b = Start()
        b.Get("TimeExpense/TEFilter.aspx")
        ' The project filter is set to the kiosk, with an empty type filter.
        b.Post("TimeExpense/TEFilter.aspx", FormFields(b, "__EVENTTARGET=ddProject", "ddProject=" & kiosk.ToString(), "ddType="))
        Assert.Contains("Kiosk drawings", b.Html)
        ' Phase and job code: the Construction phase, the same job code.
        b.Post("TimeExpense/TEFilter.aspx", FormFields(b, "hdnoptionChose=0", "newPhaseID=" & build.ToString(), "txtPhase=Construction",
               "newJobCode=" & drafting.ToString(), "txtjobCode=Drafting", "btnUpdatePhJb=Update"))
        ' The slip moves to Construction, and its missing bill rate is filled from the job code: 2
        ' hours at 75 is 150.
        Assert.Equal(build, CType(_f.Scalar("SELECT phase_id FROM time_expense WHERE time_expense_id = @p0", id), Guid))
        Assert.Equal(75D, CDec(_f.Scalar("SELECT ISNULL(bill_rate, 0) FROM time_expense WHERE time_expense_id = @p0", id)))
        Assert.Equal(150D, CDec(_f.Scalar("SELECT ISNULL(total, 0) FROM time_expense WHERE time_expense_id = @p0", id)))
    End Sub

    <Fact>
    Public Sub SlipDetail_SavesAnExpenseWithItsReceiptInTheProjectFolder()
        ' A fresh folder per run under the temp directory, named with the 32-digit form of a new
        ' GUID.
        Dim folder As String = Path.Combine(Path.GetTempPath(), "pier_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder) ' a project's own folder is used while it exists
        _f.Scalar("UPDATE project SET project_folder_path = @p1 WHERE project_id = @p0", Pier, folder)
        Dim taxi As Guid = Guid.NewGuid()
        _f.Scalar("INSERT INTO account_code (account_code_id, name, account_type, mark_up, cost_rate, ol_client_id) VALUES (@p0, 'Taxi', 'Expense', 0, 0, 1)", taxi)
        Dim b = Start()
        b.Get("TimeExpense/TEDetail.aspx")
        ' The receipt is posted as a file beside the slip form. Its bytes are plain ASCII, so the
        ' saved file can be compared as text.
        b.PostFile("TimeExpense/TEDetail.aspx", "floadreceipt", "taxi-receipt.pdf", Text.Encoding.ASCII.GetBytes("%PDF taxi 18.50"),
                   FormFields(b, "SlipType=optExpense", "HiddenEmpName=" & _f.AdminID.ToString(), "txtEmpName=Admin",
                   "HiddenProjectName=" & Pier.ToString(), "txtProjectName=Pier Pavilion", "HiddenPhaseName=" & PierPhase.ToString(),
                   "txtPhaseName=Design", "HiddenJobCodeName=" & PierJobCode.ToString(), "txtJobCodeName=Drafting", "ddExpenseType=" & taxi.ToString(),
                   "txtHours=1", "txtRate=18.5", "ddRateType=1", "ddChargeStatus=1", "txtDescription=Taxi to the pier", "saveBtn=Save"))
        Assert.Contains("Slip Saved Successfully.", b.Html)
        ' The slip keeps the uploaded file's name and is flagged as having a receipt.
        Assert.Equal("taxi-receipt.pdf", CStr(_f.Scalar("SELECT clc_display_receipt_attached FROM time_expense WHERE description = 'Taxi to the pier' AND slip_type_id = 2 AND flag_receipt = 1")))
        ' The file lands, under its own name, in an Expense_Receipts folder inside the project's
        ' folder.
        Assert.Equal("%PDF taxi 18.50", File.ReadAllText(Path.Combine(folder, "Expense_Receipts", "taxi-receipt.pdf")))
    End Sub
    <Fact>
    Public Sub Timesheet_AddsTheProjectsFlatRateTax()
        ' A project billed with a flat 5% tax (as the project billing page saves it).
        Dim quay As Guid = Guid.NewGuid(), phase As Guid = Guid.NewGuid(), code As Guid = Guid.NewGuid()
        ' Each statement runs with the same four values: @p0 the project, @p1 the phase, @p2 the
        ' job code, @p3 Admin; each uses only the ones it needs. The tax is stored as the fraction
        ' 0.05.
        For Each statement In {
            "INSERT INTO project (project_id, project_number, project_name, status, ol_client_id) VALUES (@p0, 'TE-3001', 'Quay Kiosk', 'Active', 1)",
            "INSERT INTO project_member (project_member_id, project_id, user_id, flag_active, bill_rate, ol_client_id) VALUES (NEWID(), @p0, @p3, 1, 80, 1)",
            "INSERT INTO project_phase (project_phase_id, project_id, phase_name, flag_active, ol_client_id) VALUES (@p1, @p0, 'Concept', 1, 1)",
            "INSERT INTO project_job_code (project_job_code_id, project_id, job_code_name, bill_rate, flag_active, ol_client_id) VALUES (@p2, @p0, 'Design', 0, 1, 1)",
            "INSERT INTO project_bill (project_bill_id, project_id, tax_method, tax_rate1, ol_client_id) VALUES (NEWID(), @p0, 'flat_rate', 0.05, 1)"}
            _f.Scalar(statement, quay, phase, code, _f.AdminID)
        Next
        Dim b = Start()
        b.Get("TimeExpense/Time.aspx")
        ' The member's 80 for 2 hours makes 160, and 160 times 1.05 is 168.
        b.Post("TimeExpense/Time.aspx", "txtSlipDateheader=" & Date.Today.ToString("MM/dd/yyyy", Globalization.CultureInfo.InvariantCulture),
               "txtProjectHeader=Quay Kiosk", "gridTE_HiddenProjectHeader=" & quay.ToString(), "txtPhaseHeader=Concept", "gridTE_HiddenPhaseHeader=" & phase.ToString(),
               "txtJobCodeHeader=Design", "gridTE_HiddenJobCodeHeader=" & code.ToString(), "txtDescriptionHeader=Kiosk concept", "chkChargeHeader=on",
               "txtHoursHeader=2", "btnNew.x=3", "btnNew.y=3")
        ' 2 hours at the member's 80, plus 5%.
        Assert.Equal(168D, CDec(_f.Scalar("SELECT total_with_tax FROM time_expense WHERE description = 'Kiosk concept' AND total = 160")))
    End Sub
    <Fact>
    Public Sub SlipDetail_EditsAnOpenedSlip()
        Dim b = Start()
        Dim id As Guid = SaveSlip(b, "Pavilion canopy", "2", "110")
        b.Get("TimeExpense/TEDetail.aspx?SlipID=" & id.ToString())
        ' The opened slip's fields come back filled in, so FormFields can repost them with only
        ' hours and rate changed.
        Assert.Contains("value=""Pavilion canopy""", b.Html)
        b.Post("TimeExpense/TEDetail.aspx?SlipID=" & id.ToString(), FormFields(b, "txtHours=3", "txtRate=110", "saveBtn=Save"))
        ' Re-saving an existing slip answers Updated rather than Saved; 3 hours at 110 give 330.
        Assert.Contains("Slip Updated Successfully.", b.Html)
        Assert.Equal(330D, CDec(_f.Scalar("SELECT total FROM time_expense WHERE time_expense_id = @p0", id)))
    End Sub
    <Fact>
    Public Sub Timesheet_Me_ShowsTheLoggedInUsersWeekAgain()
        Dim b = Start()
        b.Get("TimeExpense/Time.aspx")
        ' Choosing the empty-GUID entry of the employee list leaves it selected until Me returns
        ' the list to Admin.
        b.Post("TimeExpense/Time.aspx", FormFields(b, "__EVENTTARGET=ddEmployee", "ddEmployee=" & Guid.Empty.ToString()))
        Assert.Contains("<option selected=""selected"" value=""" & Guid.Empty.ToString() & """>", b.Html)
        b.Post("TimeExpense/Time.aspx", FormFields(b, "cmdMe=Me"))
        Assert.Contains("<option selected=""selected"" value=""" & _f.AdminID.ToString() & """>", b.Html)
    End Sub
    <Fact>
    Public Sub DashboardChart_Opens()
        Dim b = Start()
        b.Get("Main/cht_time_expense.aspx")
        ' The page is the assertion's message, so a failure shows the error page.
        Assert.True(b.Status = 200, b.Html)
        Assert.Contains("id=""form1""", b.Html)
    End Sub
    <Fact>
    Public Sub SlipDetail_MarksTheOpenedSlipBilledOnTheChosenInvoice()
        Dim b = Start()
        Dim id As Guid = SaveSlip(b, "Pavilion site plan", "1", "95")
        Dim invoice As Guid = Guid.NewGuid()
        _f.Scalar("INSERT INTO invoice (invoice_id, invoice_number, project_id, flag_finalized, invoice_amount, invoice_date, ol_client_id) VALUES (@p0, 'INV-78', @p1, 1, 95, @p2, 1)", invoice, Pier, Date.Today)
        b.Get("TimeExpense/TEDetail.aspx?SlipID=" & id.ToString())
        ' The invoice id and number go in the hidden fields that the markasbilled postback reads.
        b.Post("TimeExpense/TEDetail.aspx?SlipID=" & id.ToString(), FormFields(b, "__EVENTTARGET=markasbilled", "hdninvoicid=" & invoice.ToString(), "hdninvoiceno=INV-78"))
        Assert.Contains("slip_billed", Image(id))
        Assert.Equal("INV-78", CStr(_f.Scalar("SELECT clc_invoice_number FROM time_expense WHERE time_expense_id = @p0 AND invoice_id = @p1", id, invoice)))
    End Sub
    <Fact>
    Public Sub TypeAhead_OffersTheProjectsPhasesAndThePhasesJobCodes()
        Dim b = Start()
        b.Get("TimeExpense/Time.aspx")
        Assert.Contains("src=""../Scripts/aocommon.js""", b.Html)
        b.Get("AOAjax.ashx?CustomCall=typeAhead&tableName=Project_Phase_ajax&ID=" & Pier.ToString())
        ' Phase entries pair the phase's name with its lower-case GUID as the value.
        Assert.Contains("""text"":""Design"",""value"":""" & PierPhase.ToString(), b.Html)
        b.Get("AOAjax.ashx?CustomCall=typeAhead&tableName=ProjectJob_Code_ajax&ID=" & PierPhase.ToString())
        Assert.Contains("Drafting", b.Html)
        ' The job code's id is compared case-insensitively, since only its presence is asserted.
        Assert.Contains(PierJobCode.ToString().ToUpperInvariant(), b.Html.ToUpperInvariant())
    End Sub
    <Fact>
    Public Sub SlipFilter_AppliesMarkupToTheFilteredExpenses()
        Dim parking As Guid = Guid.NewGuid()
        ' Parking has no markup of its own.
        _f.Scalar("INSERT INTO account_code (account_code_id, name, account_type, mark_up, cost_rate, ol_client_id) VALUES (@p0, 'Parking', 'Expense', 0, 0, 1)", parking)
        Dim b = Start()
        b.Get("TimeExpense/Expense.aspx")
        b.Post("TimeExpense/Expense.aspx", FormFields(b, "gridTE_HiddenProjectHeader=" & Pier.ToString(), "txtProjectHeader=Pier Pavilion",
               "gridTE_HiddenPhaseHeader=" & PierPhase.ToString(), "txtPhaseHeader=Design", "gridTE_HiddenJobCodeHeader=" & PierJobCode.ToString(),
               "txtJobCodeHeader=Drafting", "gridEL_HiddenExpenseTypeHeader=" & parking.ToString(), "txtExpenseTypeHeader=Parking",
               "txtDescriptionHeader=Parking at the pier", "txtQtyHeader=1", "txtCostHeader=12", "btnNew.x=3", "btnNew.y=3"))
        Dim id = CType(_f.Scalar("SELECT time_expense_id FROM time_expense WHERE description = 'Parking at the pier'"), Guid)
        ' A new expense starts with its markup flag off; ISNULL counts a null flag as 0.
        Assert.Equal(0, CInt(_f.Scalar("SELECT ISNULL(flag_markup, 0) FROM time_expense WHERE time_expense_id = @p0", id)))
        b.Get("TimeExpense/TEFilter.aspx")
        ' Type 2 narrows the filter to expenses.
        b.Post("TimeExpense/TEFilter.aspx", FormFields(b, "__EVENTTARGET=ddType", "ddType=2"))
        ' Applying markup flags the filtered expenses, this one included.
        b.Post("TimeExpense/TEFilter.aspx", FormFields(b, "__EVENTTARGET=lnkApplyMarkUP"))
        Assert.Equal(1, CInt(_f.Scalar("SELECT flag_markup FROM time_expense WHERE time_expense_id = @p0", id)))
    End Sub
    <Fact>
    Public Sub ProjectSlipsTab_TurnsOnSlipApprovalForTheProject()
        Dim dock As Guid = Guid.NewGuid()
        ' A project created with slip approval off.
        _f.Scalar("INSERT INTO project (project_id, project_number, project_name, status, flag_slip_approval, ol_client_id) VALUES (@p0, 'TE-4001', 'Dock Shed', 'Active', 0, 1)", dock)
        Dim b = Start()
        b.Get("Project/ProjectDetailView.aspx?pid=" & dock.ToString())
        b.Get("Project/ProjectSlips.aspx")
        ' Ticking the Slips tab's box posts back and saves the flag.
        b.Post("Project/ProjectSlips.aspx", FormFields(b, "__EVENTTARGET=chkSlipRequireApproval", "chkSlipRequireApproval=on"))
        Assert.Equal(1, CInt(_f.Scalar("SELECT flag_slip_approval FROM project WHERE project_id = @p0", dock)))
        ' The name is unchanged, so saving the flag leaves the rest of the project row alone.
        Assert.Equal("Dock Shed", CStr(_f.Scalar("SELECT project_name FROM project WHERE project_id = @p0", dock)))
    End Sub
    <Fact>
    Public Sub Timesheet_NextWeek_ShowsTheFollowingWeek()
        Dim b = Start()
        b.Get("TimeExpense/Time.aspx")
        b.Post("TimeExpense/Time.aspx", FormFields(b, "cmdNextWeek.x=2", "cmdNextWeek.y=2"))
        ' Next week's Sunday is today plus 7 minus DayOfWeek: on a Wednesday (3), 4 days ahead; on
        ' a Sunday, 7.
        Dim sunday As Date = Date.Today.AddDays(7 - CInt(Date.Today.DayOfWeek))
        ' The week header is matched as "Sun, " then the day without a leading zero, the invariant
        ' three-letter month and the year.
        Assert.Contains("value=""Sun, " & sunday.Day & " " & sunday.ToString("MMM", Globalization.CultureInfo.InvariantCulture) & ", " & sunday.Year & """", b.Html)
    End Sub
    <Fact>
    Public Sub SlipDetail_AddsTheChosenFlatRateTax()
        Dim b = Start()
        ' The hidden tax fields are posted alongside the visible ones, with the rate entered as 5,
        ' a percentage.
        b.Get("TimeExpense/TEDetail.aspx")
        ' The tax fields as the page's script fills its hidden fields from them on submit.
        b.Post("TimeExpense/TEDetail.aspx", FormFields(b, "SlipType=optTime", "HiddenEmpName=" & _f.AdminID.ToString(), "txtEmpName=Admin",
               "HiddenProjectName=" & Pier.ToString(), "txtProjectName=Pier Pavilion", "HiddenPhaseName=" & PierPhase.ToString(), "txtPhaseName=Design",
               "HiddenJobCodeName=" & PierJobCode.ToString(), "txtJobCodeName=Drafting", "txtHours=2", "txtRate=50", "ddRateType=1", "ddChargeStatus=1",
               "txtDescription=Pavilion taxed sketch", "ddlTaxType=flat_rate", "chkapplyPST=on", "txtapplyPST=5",
               "hdntax_method=flat_rate", "hdntax_rate1=5", "hdnchkPST=CHECKED", "saveBtn=Save"))
        Assert.Contains("Slip Saved Successfully.", b.Html)
        ' 2 hours at 50 make 100, and 5% on top gives 105.
        Assert.Equal(105D, CDec(_f.Scalar("SELECT total_with_tax FROM time_expense WHERE description = 'Pavilion taxed sketch' AND total = 100")))
    End Sub
End Class
