''' <summary>
''' Slips billed into a draft from Billing_Projects get the invoice's line items: one for each of the
''' project's phases (read with ISNULL/COALESCE of its float columns) and one for each uncapped job code.
''' </summary>
<Collection("WebApp")>
Public Class InvoiceLinesTests
    Private ReadOnly _f As WebAppFixture
    ''' <summary>
    ''' Shared, so each test instance xUnit builds for this class bills slips of the same user and
    ''' contact. The Guids are drawn once when the type initialises, so every test run gets new
    ''' ones.
    ''' </summary>
    Private Shared ReadOnly SlipUser As Guid = Guid.NewGuid(), SlipContact As Guid = Guid.NewGuid()

    ''' <summary>
    ''' Runs before each test. The WHERE NOT EXISTS guards mean only the first run inserts the
    ''' contact and user; later runs insert nothing.
    ''' </summary>
    Public Sub New(f As WebAppFixture)
        _f = f
        ' The user whose slips are billed (a user has a contact card).
        _f.Scalar("INSERT INTO contact (contact_id, contact_name) SELECT @p0, 'Lee Lines' WHERE NOT EXISTS (SELECT 1 FROM contact WHERE contact_id = @p0)", SlipContact)
        ' Inserted after the contact because the user row points at it through @p1.
        _f.Scalar("INSERT INTO user_table (user_id, user_logon, clc_user_name, contact_id, is_active, status, ol_client_id) SELECT @p0, 'llines', 'Lee Lines', @p1, 1, 'Active', 1 WHERE NOT EXISTS (SELECT 1 FROM user_table WHERE user_id = @p0)", SlipUser, SlipContact)
    End Sub

    ''' <summary>A stipulated-sum project with an hourly phase (its fee columns never filled), a fixed-fee
    ''' phase billing 150.50, and a capped and an uncapped job code, each with a complete time slip of the
    ''' given amount.</summary>
    Private Function NewProject(ByVal number As String, ByVal amount As Decimal) As Guid
        ' New Guids on every call, so the projects of different tests never share rows. Only the
        ' project number comes from the caller.
        Dim project As Guid = Guid.NewGuid(), client As Guid = Guid.NewGuid(), phase As Guid = Guid.NewGuid()
        Dim capped As Guid = Guid.NewGuid(), open As Guid = Guid.NewGuid()
        _f.Scalar("INSERT INTO contact (contact_id, contact_name) VALUES (@p0, @p1)", client, "Client of " & number)
        _f.Scalar("INSERT INTO project (project_id, project_number, project_name, status, contact_id, project_type_display, ol_client_id) VALUES (@p0, @p1, @p2, 'Active', @p3, 'Billable', 1)", project, number, "Project " & number, client)
        ' The hourly Design phase is given no fee columns. Every slip is booked to this phase.
        _f.Scalar("INSERT INTO project_phase (project_phase_id, project_id, phase_name, flag_active, flag_hourly_fee, sort_order, ol_client_id) VALUES (@p0, @p1, 'Design', 1, 1, 1, 1)", phase, project)
        ' The fixed-fee phase gets NEWID() because nothing refers to it by id later. The test
        ' finds it again by its name, Permits.
        _f.Scalar("INSERT INTO project_phase (project_phase_id, project_id, phase_name, flag_active, flag_hourly_fee, invoice_bill_fees, sort_order, ol_client_id) VALUES (NEWID(), @p0, 'Permits', 1, 0, 150.5, 2, 1)", project)
        ' Item2 is the cap flag and also the name suffix, so "Code 1" is the capped code and "Code
        ' 0" the uncapped one.
        For Each code In {Tuple.Create(capped, 1), Tuple.Create(open, 0)}
            _f.Scalar("INSERT INTO project_job_code (project_job_code_id, project_id, job_code_name, ol_client_id, flag_cap, flag_active) VALUES (@p0, @p1, @p2, 1, @p3, 1)", code.Item1, project, "Code " & code.Item2, code.Item2)
            ' Both job codes are linked to the Design phase, so both slips below belong to it.
            _f.Scalar("INSERT INTO project_phase_job_code (project_phase_job_code_id, project_phase_id, project_job_code_id) VALUES (NEWID(), @p0, @p1)", phase, code.Item1)
            ' Hours are amount / 100 at a bill rate of 100, so hours × rate equals the amount: 300
            ' gives 3 h × 100 = 300. Total and invoiced_amount are both set to that amount. The
            ' slip date is yesterday, one day before the invoice date the test posts.
            _f.Scalar("INSERT INTO time_expense (time_expense_id, project_id, phase_id, user_id, job_code_id, slip_date, slip_type_id, hours, bill_rate, total, invoiced_amount, charge_status_id, completion_image, ol_client_id) " &
                      "VALUES (NEWID(), @p0, @p1, @p2, @p3, @p4, 1, @p5, 100, @p6, @p6, 1, '../AO_Images/slip_complete.png', 1)",
                      project, phase, SlipUser, code.Item1, Date.Today.AddDays(-1), amount / 100, amount)
        Next
        ' The billing row: Stipulated Sum, time and expenses invoiced, no tax, and zero markup,
        ' adjustment and cap. invoice_report is the fixed Guid passed as @p1.
        _f.Scalar("INSERT INTO project_bill (project_bill_id, project_id, ol_client_id, invoice_method, flag_invoice_time, flag_invoice_exp, invoice_report, invoice_balance_due, flag_show_retainer, tax_method, " &
                  "expense_markup_by, expense_markup_amount, adjustment_type, adjustment_by, adjustment_apply_to, adjustment_amount, flag_cap, hourly_cap_amount) " &
                  "VALUES (NEWID(), @p0, 1, 'Stipulated Sum', 1, 1, @p1, 1, 0, 'no_tax', 1, 0, 0, 0, 0, 0, 0, 0)", project, New Guid("c0a1e5b2-7d4e-4f0a-9a51-3e2b8f6d1a03"))
        Return project
    End Function

    <Fact>
    Public Sub GenerateInvoices_WritesALineForEachPhaseAndTheUncappedJobCode()
        ' With 300, each of the two slips is 3 hours at 100 = 300.
        Dim project = NewProject("L-4001", 300D)
        ' Dashboard and then Billing are opened before the projects page, in the order a user
        ' reaches it.
        Dim b = New Browser(_f).Login("Admin", "Admin", NameOf(InvoiceLinesTests)).Get("Main/Dashboard.aspx").Get("Billing/Billing.aspx")
        ' The client filter is set to the project's own contact. It is sent again with the
        ' generate post.
        Dim only As String = "ddlclients=" & _f.Scalar("SELECT contact_id FROM project WHERE project_id = @p0", project).ToString()
        ' __EVENTTARGET=ddlclients raises the dropdown's postback, as an ASP.NET WebForms control
        ' with auto-postback does.
        b.Get("Billing/Billing_Projects.aspx").Post("Billing/Billing_Projects.aspx", only, "__EVENTTARGET=ddlclients")
        ' Finds the grid row whose hidden project-id input holds this project. Group 1 is the
        ' row's naming container, such as ctl03.
        Dim row = Text.RegularExpressions.Regex.Match(b.Html, "id=""projectsGrd_(ctl\d+)_hdnpid[^""]*""[^>]*>" & project.ToString(), Text.RegularExpressions.RegexOptions.IgnoreCase)
        Assert.True(row.Success, b.Html)
        ' Posted names use "$" where the rendered ids use "_": the id projectsGrd_ctl03_hdnpid
        ' posts as projectsGrd$ctl03$....
        Dim name As String = "projectsGrd$" & row.Groups(1).Value
        ' Marks the row both selected and checked, posts today's date as MM/dd/yyyy, and presses
        ' Generate Invoices.
        b.Post("Billing/Billing_Projects.aspx", only, name & "$hdnSltd=true", name & "$chkSelect=on", "txtInvoiceDate=" & Date.Today.ToString("MM/dd/yyyy"), "btnGenerateInvoice=Generate Invoices")
        ' Kept as Object so that a missing draft reaches Assert.NotNull and does not fail in a
        ' conversion.
        Dim invoice As Object = _f.Scalar("SELECT invoice_id FROM invoice WHERE project_id = @p0 AND flag_draft = 1", project)
        Assert.NotNull(invoice)
        ' Phases are matched by name, since the Permits phase id was never kept. Design is
        ' expected at 300, although two 300 slips sit on it.
        Assert.Equal(300.0, CDbl(_f.Scalar("SELECT L.amount FROM invoice_lineitems L INNER JOIN project_phase P ON P.project_phase_id = L.project_phase_id WHERE L.invoice_id = @p0 AND P.phase_name = 'Design'", invoice)))
        ' 150.5 is the Permits phase's invoice_bill_fees, so the fixed fee is billed as stored.
        Assert.Equal(150.5, CDbl(_f.Scalar("SELECT L.amount FROM invoice_lineitems L INNER JOIN project_phase P ON P.project_phase_id = L.project_phase_id WHERE L.invoice_id = @p0 AND P.phase_name = 'Permits'", invoice)))
        ' The line that carries a job code is expected at one slip's amount, 300.
        Assert.Equal(300.0, CDbl(_f.Scalar("SELECT amount FROM invoice_lineitems WHERE invoice_id = @p0 AND project_jobcode_id IS NOT NULL", invoice)))
    End Sub
End Class
