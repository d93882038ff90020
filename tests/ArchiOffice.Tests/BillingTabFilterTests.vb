Imports System.Text.RegularExpressions

''' <summary>
''' A new project's Billing tab in the session that made it, and the slip filter's change of job
''' code alone, over HTTP as the pages join them.
''' </summary>
<Collection("WebApp")>
Public Class BillingTabFilterTests
    Private ReadOnly _f As WebAppFixture

    Public Sub New(f As WebAppFixture)
        _f = f
    End Sub

    <Fact>
    Public Sub NewProject_BillingTabFrames_OpenInTheSessionThatMadeIt()
        Dim client As Guid = Guid.NewGuid()
        _f.Scalar("INSERT INTO contact (contact_id, contact_name, company_name) VALUES (@p0, 'Bea Billing', 'Billing Co')", client)
        ' The billing address uses billing_flag 1 and tab_number 1 with no tab_name, unlike the
        ' addresses the billing tests write.
        _f.Scalar("INSERT INTO address (address_id, contact_id, billing_flag, tab_number, ol_client_id) VALUES (NEWID(), @p0, 1, 1, 1)", client)
        ' A session that has opened no other project: the new project is its first.
        Dim b = New Browser(_f).Login("Admin", "Admin", NameOf(NewProject_BillingTabFrames_OpenInTheSessionThatMadeIt))
        Const add As String = "Project/ProjectAddNewProject.aspx?p_name=Project"
        ' The form is loaded first so the posts below come from it.
        b.Get(add)
        b.Post(add, "__EVENTTARGET=txtsearch", "txtsearch=Bea Billing", "ptype=radBillable") ' the client list is paged: the client found by name
        ' The client's link in the search result is a __doPostBack with HTML-encoded quotes
        ' (&#39;). Its event target is captured and raised to pick the client.
        b.Post(add, "__EVENTTARGET=" & Regex.Match(b.Html, "__doPostBack\(&#39;([^&]+)&#39;,&#39;&#39;\)"">Bea Billing<").Groups(1).Value, "ptype=radBillable")
        ' Hidden_Contact_Id carries the picked client; Continue, with a number and a name, is what
        ' creates the project checked next.
        b.Post(add, "ptype=radBillable", "Hidden_Contact_Id=" & client.ToString(), "txtprjNo=BT-5001", "txtprjName=Quillon Yard", "btnContClient=Continue")
        Assert.NotNull(_f.Scalar("SELECT project_id FROM project WHERE project_name = 'Quillon Yard'"))

        ' None of the URLs below names the project. The detail view, the Billing tab and its
        ' frames get it from what the steps above left in this session.
        b.Get("Project/ProjectDetailView.aspx?page=Project")
        b.Get("Billing/ProjectBilling.aspx")
        ' Each frame must answer 200; the Invoices frame also shows the client's name in an input.
        Assert.Equal(200, b.Get("Billing/ProjectInvoices.aspx").Status)
        Assert.Contains("value=""Bea Billing""", b.Html)
        Assert.Equal(200, b.Get("Billing/ProjectOptions.aspx").Status)
    End Sub

    <Fact>
    Public Sub SlipFilter_ChangeJobCodeAlone_ListsThePickedSlipsPhaseCodesAndMovesTheSlip()
        ' Each id is made here so the phase, both job codes and the slip can be tied together
        ' below.
        Dim project As Guid = Guid.NewGuid(), phase As Guid = Guid.NewGuid(), survey As Guid = Guid.NewGuid(), detail As Guid = Guid.NewGuid()
        _f.Scalar("INSERT INTO project (project_id, project_number, project_name, status, ol_client_id) VALUES (@p0, 'BT-6001', 'Weir House', 'Active', 1)", project)
        _f.Scalar("INSERT INTO project_phase (project_phase_id, project_id, phase_name, sort_order, flag_active, ol_client_id) VALUES (@p0, @p1, 'Works', 1, 1, 1)", phase, project)
        ' Two job codes, Surveying at rate 80 and Detailing at 110, each linked to the one phase
        ' "Works" through project_phase_job_code.
        For Each j In {Tuple.Create(survey, "Surveying", 80), Tuple.Create(detail, "Detailing", 110)}
            _f.Scalar("INSERT INTO project_job_code (project_job_code_id, project_id, job_code_name, bill_rate, flag_active, flag_cap, ol_client_id) VALUES (@p0, @p1, @p2, @p3, 1, 1, 1)", j.Item1, project, j.Item2, j.Item3)
            _f.Scalar("INSERT INTO project_phase_job_code (project_phase_job_code_id, project_phase_id, project_job_code_id, ol_client_id) VALUES (NEWID(), @p0, @p1, 1)", phase, j.Item1)
        Next
        Dim slip As Guid = Guid.NewGuid()
        ' The slip starts on Surveying: 2 hours at 80, a total of 160, in phase Works.
        _f.Scalar("INSERT INTO time_expense (time_expense_id, project_id, phase_id, user_id, job_code_id, slip_date, slip_type_id, hours, bill_rate, total, description, completion_image, ol_client_id) " &
                  "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, 1, 2, 80, 160, 'Weir levels', '../AO_Images/slip_complete.png', 1)", slip, project, phase, _f.AdminID, survey, Date.Today)

        Dim b = New Browser(_f).Login("Admin", "Admin", NameOf(BillingTabFilterTests))
        b.Get("TimeExpense/TimeAndExpense.aspx?Page=Time")
        Const page As String = "TimeExpense/TEFilter.aspx"
        b.Get(page)
        ' The project list is posted as its own event, so the filter lists this project's slips.
        b.Submit(page, "__EVENTTARGET=ddProject", "ddProject=" & project.ToString())
        ' The slip's radio gives its phase, whose job codes the job code box lists when the phase stays.
        Dim pick = Regex.Match(b.Html, "lf_pickSlip\('" & slip.ToString() & "', '[^']+', '([^']*)'\)")
        ' The third argument of the slip's lf_pickSlip call is its phase id.
        Assert.Equal(phase.ToString(), pick.Groups(1).Value)
        ' The job code box's script takes newPhaseID when it is set and falls back to hdnPhaseID.
        Assert.Contains("teValueOf('newPhaseID')() || teValueOf('hdnPhaseID')()", b.Html)
        ' A second logged-in Browser asks the typeAhead handler for that phase's job codes.
        Dim ajax = New Browser(_f).Login("Admin", "Admin", NameOf(BillingTabFilterTests))
        ' Takes the JSON entry whose text is "Detailing"; its value is a 36-character GUID.
        Dim code As String = Regex.Match(ajax.Get("AOAjax.ashx?CustomCall=typeAhead&tableName=ProjectJob_Code_ajax&ID=" & pick.Groups(1).Value).Html,
            """text"":""Detailing"",""value"":""([0-9a-fA-F-]{36})").Groups(1).Value
        ' Only the job code changes, to Detailing; the phase is left as it is.
        b.Submit(page, "hdnoptionChose=2", "txtjobCode=Detailing", "newJobCode=" & code, "btnUpdatePhJb=Update")
        Assert.Equal(200, b.Status)
        ' LOWER(CONVERT(varchar(40), ...)) is needed because SQL Server prints a uniqueidentifier
        ' in upper case while Guid.ToString gives lower case. Expected: the same phase, with
        ' Detailing as the job code.
        Assert.Equal(phase.ToString() & "|" & detail.ToString(), _f.Scalar("SELECT LOWER(CONVERT(varchar(40), phase_id)) + '|' + LOWER(CONVERT(varchar(40), job_code_id)) FROM time_expense WHERE time_expense_id = @p0", slip))
        ' The slip's row in the response shows Works, then Detailing.
        Assert.Contains("<td>Works</td><td>Detailing</td>", b.Html)
    End Sub
End Class
