Imports System.Text.RegularExpressions

''' <summary>The project pages over HTTP: list and find, new project, the project tab host, the info and general tabs.</summary>
<Collection("WebApp")>
Public Class ProjectPagesTests
    Implements IDisposable
    Private ReadOnly _f As WebAppFixture
    ''' <summary>
    ''' Every project a test creates or finds is added here, so Dispose removes it after the test.
    ''' </summary>
    Private ReadOnly _projects As New List(Of Guid)
    ''' <summary>
    ''' Project type id given to every new project, and to the template phases, job codes and
    ''' milestones the tests tie to the billable type.
    ''' </summary>
    Private Shared ReadOnly Billable As String = "00000001-0000-0000-0000-000000000000"

    Public Sub New(f As WebAppFixture)
        _f = f
    End Sub

    ''' <summary>Takes the test's projects out again: the billing pages' tests page through the same company's projects.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        For Each project In _projects
            ' Each table is cleared by project_id, rows that refer to the project first and
            ' project itself last; transaction_items is not in this list, so the cash view test
            ' deletes it itself.
            For Each table In {"transaction_table", "project_contact", "project_function_codes", "project_profile_code", "project_custom_field", "project_publication", "project_phase", "project_job_code", "time_expense", "invoice_lineitems", "invoice", "project_member", "project"}
                _f.Scalar("DELETE FROM " & table & " WHERE project_id = @p0", project)
            Next
        Next
    End Sub

    ''' <summary>A billable project with Admin on its team (inactive, so the billing pages' lists are not crowded); returns its id.</summary>
    Private Function NewProject(ByVal number As String, ByVal name As String) As Guid
        Dim id As Guid = Guid.NewGuid()
        ' Recorded before the insert, so Dispose also covers it.
        _projects.Add(id)
        ' Status Inactive, the billable flag and type display, and the Billable type id; the
        ' number and name come from the caller.
        _f.Scalar("INSERT INTO project (project_id, project_number, project_name, status, flag_billable, project_type_display, project_type_id, ol_client_id) VALUES (@p0, @p1, @p2, 'Inactive', 1, 'Billable', @p3, 1)", id, number, name, Guid.Parse(Billable))
        _f.Scalar("INSERT INTO project_member (project_member_id, project_id, user_id, flag_active, ol_client_id) VALUES (NEWID(), @p0, @p1, 1, 1)", id, _f.AdminID)
        Return id
    End Function

    ''' <summary>Logs in and opens the project in the tab host, which makes it the session's project.</summary>
    Private Function Open(ByVal project As Guid) As Browser
        Dim b = New Browser(_f).Login("Admin", "Admin", NameOf(ProjectPagesTests))
        ' Every later tab page requested with this browser works on the project opened here.
        b.Get("Project/ProjectDetailView.aspx?pid=" & project.ToString() & "&Page=Project")
        Assert.Equal(200, b.Status)
        Return b
    End Function

    Private Function Text(ByVal b As Browser, ByVal id As String) As String
        ' Reads a text box's value by its name; the pattern needs value to stand right before name
        ' in the tag, and an entity such as &#39; is decoded back to an apostrophe. When nothing
        ' matches, the empty group gives an empty string.
        Return Web.HttpUtility.HtmlDecode(Regex.Match(b.Html, "value=""([^""]*)"" name=""" & id & """").Groups(1).Value)
    End Function

    <Fact>
    Public Sub ProjectList_ShowsTheUsersActiveProjectsWithTheirLinks()
        Dim b = New Browser(_f).Login("Admin", "Admin", NameOf(ProjectPagesTests))
        b.Get("Project/ProjectList.aspx?Page=Project")
        Assert.Equal(200, b.Status)
        ' Harbor Library is a project already in the test database.
        Assert.Contains("Harbor Library", b.Html)
        ' At least one detail link carries a 36-character GUID as pid.
        Assert.Matches("ProjectDetailView\.aspx\?pid=[0-9a-fA-F-]{36}", b.Html)
    End Sub

    <Fact>
    Public Sub ProjectSearch_ListsOnlyTheProjectsThatMatch()
        NewProject("PS-3001", "Quarry Lofts")
        Dim b = New Browser(_f).Login("Admin", "Admin", NameOf(ProjectPagesTests))
        b.Get("Search/ProjectSearch.aspx")
        ' The search is posted with part of the name.
        b.Post("Search/ProjectSearch.aspx", "txtproject_name=Quarry", "btnsearch=Search")
        ' Only the HTML before the first </form> is checked, where the results list is written.
        Dim list As String = b.Html.Substring(0, b.Html.IndexOf("</form>"))
        Assert.Contains("PS-3001", list)
        ' A project already in the database whose name lacks Quarry must be left out.
        Assert.DoesNotContain("Harbor Library", list)
    End Sub

    <Fact>
    Public Sub AddNewProject_CreatesTheProjectFromTheClientAndThePreferences()
        Dim client As Guid = Guid.NewGuid(), team As Guid = Guid.NewGuid()
        _f.Scalar("INSERT INTO contact (contact_id, contact_name, company_name) VALUES (@p0, 'Nora Newclient', 'Newclient LLC')", client)
        _f.Scalar("INSERT INTO address (address_id, contact_id, billing_flag, tab_number, address1, city, ol_client_id) VALUES (NEWID(), @p0, 1, 1, '7 Mill St', 'Lowell', 1)", client)
        ' The preference and invoice default values are read first and written back in Finally.
        Dim prefs As Object() = {_f.Scalar("SELECT project_number FROM preferences"), _f.Scalar("SELECT use_contact_address FROM preferences"),
                                 _f.Scalar("SELECT expense_markup_use_percent FROM invoice_defaults"), _f.Scalar("SELECT expense_markup FROM invoice_defaults"), _f.Scalar("SELECT invoice_balance_due FROM invoice_defaults")}
        ' The next project number becomes NP-041, and the contact's address is to be used as the
        ' project address.
        _f.Scalar("UPDATE preferences SET project_number = 'NP-041', use_contact_address = 1")
        ' An expense markup given as a percent, 10, which the new project's Hourly Rate billing
        ' row must carry.
        _f.Scalar("UPDATE invoice_defaults SET expense_markup_use_percent = 1, expense_markup = 10, invoice_balance_due = 1")
        ' A template phase of the billable type whose add_flag marks it for new projects.
        _f.Scalar("INSERT INTO pref_phases (pref_phase_id, description, pref_project_types_id, add_flag, active_flag, hourly_flag, sort_order, ol_client_id) VALUES (NEWID(), 'Schematic Design', @p0, 1, 1, 0, 1, 1)", Guid.Parse(Billable))
        ' A team marked to be added to new projects; the next insert puts Admin in it at a billing
        ' rate of 120.
        _f.Scalar("INSERT INTO pref_project_team (pref_project_team_id, description, add_to_project, ol_client_id) VALUES (@p0, 'Studio', 1, 1)", team)
        _f.Scalar("INSERT INTO pref_project_team_member (pref_project_team_member_id, pref_project_team_id, user_id, billing_rate, flag_active, sort_order, ol_client_id) VALUES (NEWID(), @p0, @p1, 120, 1, 1, 1)", team, _f.AdminID)

        ' The preferences are put back afterwards: the billing pages' tests use the same company.
        Try
            Dim b = New Browser(_f).Login("Admin", "Admin")
            Const page As String = "Project/ProjectAddNewProject.aspx?p_name=Project"
            b.Get(page)
            ' Takes the postback target of the contact list link whose text is the client's name;
            ' &#39; stands for the quotes of the __doPostBack call.
            Dim pick As String = Regex.Match(b.Html, "__doPostBack\(&#39;([^&]+)&#39;,&#39;&#39;\)"">Nora Newclient<").Groups(1).Value
            ' Picking the client fills in the next project number, read back from txtprjNo.
            b.Post(page, "__EVENTTARGET=" & pick, "ptype=radBillable")
            Assert.Equal("NP-041", Text(b, "txtprjNo"))
            ' Continue posts the picked client, the number and the name.
            b.Post(page, "ptype=radBillable", "Hidden_Contact_Id=" & client.ToString(), "txtprjNo=NP-041", "txtprjName=Mill Street Lofts", "btnContClient=Continue")

            ' The project must match number, name, client and type display all at once.
            Dim project As Guid = CType(_f.Scalar("SELECT project_id FROM project WHERE project_number = 'NP-041' AND project_name = 'Mill Street Lofts' AND contact_id = @p0 AND project_type_display = 'Billable'", client), Guid)
            ' Recorded for Dispose as soon as the id is known.
            _projects.Add(project)
            ' The template phase was copied onto the project.
            Assert.Equal("Schematic Design", _f.Scalar("SELECT phase_name FROM project_phase WHERE project_id = @p0", project))
            ' Admin joined from the template team at its rate of 120.
            Assert.Equal(120.0, CDbl(_f.Scalar("SELECT bill_rate FROM project_member WHERE project_id = @p0 AND user_id = @p1", project, _f.AdminID)))
            ' The client's billing address became the project address.
            Assert.Equal("7 Mill St", _f.Scalar("SELECT project_address1 FROM project_address WHERE project_id = @p0", project))
            ' The 10 percent markup is on the project's Hourly Rate billing row.
            Assert.Equal(10.0, CDbl(_f.Scalar("SELECT expense_markup_amount FROM project_bill WHERE project_id = @p0 AND invoice_method = 'Hourly Rate'", project)))
            ' The client is the project's default contact, once.
            Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM project_contact WHERE project_id = @p0 AND contact_id = @p1 AND is_default = 1", project, client)))
            ' Creating the project moved the next number on from NP-041 to NP-042.
            Assert.Equal("NP-042", _f.Scalar("SELECT project_number FROM preferences"))

            ' The same name again is refused and adds nothing.
            b.Get(page)
            b.Post(page, "__EVENTTARGET=" & pick, "ptype=radBillable")
            ' A different number, NP-099, with the same name, so only the name can cause the
            ' refusal.
            b.Post(page, "ptype=radBillable", "Hidden_Contact_Id=" & client.ToString(), "txtprjNo=NP-099", "txtprjName=Mill Street Lofts", "btnContClient=Continue")
            Assert.Contains("Duplicate project name!", b.Html)
            ' Still only one project with that name.
            Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM project WHERE project_name = 'Mill Street Lofts'")))
        Finally
            _f.Scalar("UPDATE preferences SET project_number = @p0, use_contact_address = @p1", prefs(0), prefs(1))
            _f.Scalar("UPDATE invoice_defaults SET expense_markup_use_percent = @p0, expense_markup = @p1, invoice_balance_due = @p2", prefs(2), prefs(3), prefs(4))
            ' The template phase and team are switched off, not deleted, so they are no longer
            ' marked for new projects.
            _f.Scalar("UPDATE pref_phases SET add_flag = 0 WHERE description = 'Schematic Design'")
            _f.Scalar("UPDATE pref_project_team SET add_to_project = 0 WHERE pref_project_team_id = @p0", team)
        End Try
    End Sub

    <Fact>
    Public Sub ProjectDetailView_DuplicatesTheProjectUnderTheNewNumber()
        Dim b = Open(NewProject("DU-1001", "Ferry Terminal"))
        ' The duplicate's new number travels as the event argument of lnkCreateDuplicateProject.
        b.Post("Project/ProjectDetailView.aspx", "__EVENTTARGET=lnkCreateDuplicateProject", "__EVENTARGUMENT=DU-1002")
        Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM project WHERE project_number = 'DU-1002'")))
        ' The copy is recorded for Dispose once it has been found.
        _projects.Add(CType(_f.Scalar("SELECT project_id FROM project WHERE project_number = 'DU-1002'"), Guid))
    End Sub

    <Fact>
    Public Sub ProjectDetailView_DeletesAProjectButNotOneWithTimeSlips()
        Dim used As Guid = NewProject("DE-1001", "Boathouse")
        ' One time slip on the project, which must stop its deletion.
        _f.Scalar("INSERT INTO time_expense (time_expense_id, project_id, user_id, slip_date, slip_type_id, hours, ol_client_id) VALUES (NEWID(), @p0, @p1, @p2, 1, 1, 1)", used, _f.AdminID, Date.Today)
        Dim b = Open(used)
        b.Post("Project/ProjectDetailView.aspx", "__EVENTTARGET=lnk_deleteProject")
        ' The refusal is a script call written into the page.
        Assert.Contains("AlertProjectNotDelete();", b.Html)
        Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM project WHERE project_id = @p0", used)))
        _f.Scalar("DELETE FROM time_expense WHERE project_id = @p0", used) ' none left for the billing pages' tests

        Dim unused As Guid = NewProject("DE-1002", "Bait Shop")
        ' Open logs in again with a new browser and opens the second project.
        b = Open(unused)
        b.Post("Project/ProjectDetailView.aspx", "__EVENTTARGET=lnk_deleteProject")
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM project WHERE project_id = @p0", unused)))
        ' The project's team rows are deleted with it.
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM project_member WHERE project_id = @p0", unused)))
    End Sub

    <Fact>
    Public Sub ProjectInfo_SavesTheEnteredNameTypeAndAddress()
        Dim project As Guid = NewProject("IN-1001", "Lighthouse")
        Dim b = Open(project)
        b.Get("Project/ProjectDetails.aspx")
        ' The name box shows the stored name before the save.
        Assert.Equal("Lighthouse", Text(b, "txtPrjName"))
        ' ptype=radRFP makes the billable project an RFP; the project type dropdown is posted as
        ' Guid.Empty.
        b.Post("Project/ProjectDetails.aspx", "__EVENTTARGET=lnkSave", "txtPrjNo=IN-1001", "txtPrjName=Lighthouse Keeper's House",
               "ddPrjType=" & Guid.Empty.ToString(), "ddPrjStatus=Active", "ptype=radRFP", "service=radBasic", "txtAddress1=1 Point Rd", "txtCity=Rockport")
        Assert.Contains("Project detail updated successfully.", b.Html)
        ' The new name, the RFP flag and the RFP type display are checked in one query.
        Assert.Equal("Lighthouse Keeper's House", _f.Scalar("SELECT project_name FROM project WHERE project_id = @p0 AND flag_rfp = 1 AND project_type_display = 'RFP'", project))
        Assert.Equal("Rockport", _f.Scalar("SELECT project_city FROM project_address WHERE project_id = @p0 AND project_address1 = '1 Point Rd'", project))
    End Sub

    <Fact>
    Public Sub ProjectInfo_PhaseOk_AddsTheTemplatePhaseWithItsChildren()
        Dim project As Guid = NewProject("PH-1001", "Harbor Bridge")
        Dim parent As Guid = Guid.NewGuid()
        _f.Scalar("INSERT INTO pref_phases (pref_phase_id, description, pref_project_types_id, add_flag, active_flag, hourly_flag, sort_order, ol_client_id) VALUES (@p0, 'Construction Admin', @p1, 0, 1, 0, 5, 1)", parent, Guid.Parse(Billable))
        ' The child template phase has the billable type and parent_id pointing at Construction
        ' Admin, and is flagged hourly.
        _f.Scalar("INSERT INTO pref_phases (pref_phase_id, description, pref_project_types_id, parent_id, add_flag, active_flag, hourly_flag, sort_order, ol_client_id) VALUES (NEWID(), 'Site Visits', @p1, @p0, 0, 1, 1, 6, 1)", parent, Guid.Parse(Billable))
        Dim b = Open(project)
        b.Get("Project/ProjectDetails.aspx")
        ' hdn_phase names the template phase to add; hdnProjectTypeId carries the billable type
        ' id.
        b.Post("Project/ProjectDetails.aspx", "hdn_phase=" & parent.ToString(), "hdnProjectTypeId=" & Billable, "service=radBasic", "ptype=radBillable", "btnPhaseOk=OK")
        ' The project's copy of the parent is flagged as having children.
        Dim parentPhase As Object = _f.Scalar("SELECT project_phase_id FROM project_phase WHERE project_id = @p0 AND phase_name = 'Construction Admin' AND node_has_children = 1", project)
        Assert.NotNull(parentPhase)
        ' The copied child hangs under the project's copy of the parent.
        Assert.Equal(parentPhase, _f.Scalar("SELECT parent_id FROM project_phase WHERE project_id = @p0 AND phase_name = 'Site Visits'", project))
        Assert.Contains("Construction Admin", b.Html) ' the phase tree
    End Sub

    <Fact>
    Public Sub ProjectGeneral_SavesTheDataAndNotesAndAddsAMilestone()
        Dim project As Guid = NewProject("GE-1001", "Tide Pool Center")
        Dim b = Open(project)
        Const page As String = "Project/ProjectGeneral.aspx"
        b.Get(page)
        ' imgbtnSaveData is posted as an image button, with a site area of 3.5 in acres and a
        ' construction cost of 2500000.
        b.Post(page, "imgbtnSaveData.x=1", "imgbtnSaveData.y=1", "txtDiscShort=Visitor center", "txtConstrCost=2500000", "txtSiteArea=3.5", "txtSiteAreaUnits=acres", "perf=radioAccured")
        Assert.Contains("New record created successfully.", b.Html)
        ' The short description, cost and area are all conditions of the query that returns the
        ' units.
        Assert.Equal("acres", _f.Scalar("SELECT sitework_unit FROM project_misc WHERE project_id = @p0 AND description_short = 'Visitor center' AND construction_cost = 2500000 AND sitework_measurement = 3.5", project))
        ' Notes are saved by a separate link into notes_secure.
        b.Post(page, "__EVENTTARGET=lnkSaveMisc", "txtNotes=Gate code 4321", "perf=radioAccured")
        Assert.Equal("Gate code 4321", _f.Scalar("SELECT notes_secure FROM project_misc WHERE project_id = @p0", project))
        b.Post(page, "__EVENTTARGET=lnkSaveMisc", "txtNotes=Gate code 9876", "perf=radioAccured")   ' saved again: the same record
        ' The second save updated the one project_misc row and added none.
        Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM project_misc WHERE project_id = @p0", project)))
        Assert.Equal("Gate code 9876", _f.Scalar("SELECT notes_secure FROM project_misc WHERE project_id = @p0", project))
        ' A milestone typed in by name.
        b.Post(page, "btnAddMilestones=Add", "txtMilestones=Permit issued", "perf=radioAccured")
        ' It is stored as an event of the project, with a fixed event type id and status Pending.
        Assert.Equal("Pending", _f.Scalar("SELECT clc_eventstatus FROM event WHERE project_id = @p0 AND name = 'Permit issued' AND event_type_id = '00000001-0000-0000-0000-000000000000'", project))
        Assert.Contains("value=""Permit issued""", b.Html) ' the milestone grid
    End Sub

    <Fact>
    Public Sub ProjectGeneral_CashView_ShowsPaymentsLessCost()
        Dim project As Guid = NewProject("CA-1001", "Seawall")
        ' A billed slip, an invoice and its payment, taken out again so that the billing pages' own tests see none of them.
        _f.Scalar("INSERT INTO time_expense (time_expense_id, project_id, user_id, slip_date, slip_type_id, hours, cost_rate, completion_image, ol_client_id) VALUES (NEWID(), @p0, @p1, @p2, 1, 10, 40, 'slip_billed', 1)", project, _f.AdminID, Date.Today)
        ' Invoiced 1000 with no tax.
        _f.Scalar("INSERT INTO invoice (invoice_id, project_id, invoice_amount, tax_amount1, tax_amount2, ol_client_id) VALUES (NEWID(), @p0, 1000, 0, 0, 1)", project)
        ' A payment of 500.
        _f.Scalar("INSERT INTO transaction_items (transaction_item_id, trans_id, project_id, trans_type, amount, ol_client_id) VALUES (NEWID(), NEWID(), @p0, 'Payment', 500, 1)", project)
        Try
            Dim b = Open(project)
            b.Get("Project/ProjectGeneral.aspx")
            Assert.Equal("$600.00", Text(b, "txtTotalAccuredProfit"))   ' invoiced 1000 less cost 400
            ' radioCash switches the view by naming itself as the event target and posting its
            ' radio value.
            b.Post("Project/ProjectGeneral.aspx", "__EVENTTARGET=radioCash", "perf=radioCash")
            Assert.Equal("$100.00", Text(b, "txtTotalAccuredProfit"))   ' paid 500 less cost 400
            ' In cash view, profit 100 over payments of 500 gives 20%.
            Assert.Equal("20%", Text(b, "txtProfitability"))
        Finally
            ' transaction_items is not among the tables Dispose clears, so it is deleted here
            ' together with the slip and the invoice.
            For Each table In {"time_expense", "invoice", "transaction_items"}
                _f.Scalar("DELETE FROM " & table & " WHERE project_id = @p0", project)
            Next
        End Try
    End Sub

    <Fact>
    Public Sub Notes_AddedFromTheProjectLogs_ShowInTheLogTheListAndTheSearch()
        Dim project As Guid = NewProject("NO-1001", "Dune Cottage")
        Dim b = Open(project)
        Const page As String = "Project/ProjectNotesDetailView.aspx?Page=Project&LogPage=Project"
        b.Get(page)
        ' The note type is posted as Guid.Empty.
        b.Post(page, "txtComments=Client asked for a cedar deck", "ddlNoteType=" & Guid.Empty.ToString(), "donBtn=Done")
        ' The note is tied to the project through note_project.
        Dim note As Object = _f.Scalar("SELECT n.note_id FROM note n INNER JOIN note_project np ON n.note_id = np.note_id WHERE np.project_id = @p0 AND n.note_comment = 'Client asked for a cedar deck'", project)
        Assert.NotNull(note)
        b.Get("Project/ProjectLogs.aspx")
        Assert.Contains("Client asked for a cedar deck", b.Html)
        ' The link that opens the note carries its id; both sides are lower-cased and the page is
        ' HTML-decoded, so case and &amp; do not matter.
        Assert.Contains(("ProjectNotesDetailview.aspx?Page=Project&LogPage=Project&cancel=logsTab^^Notes&noteID=" & note.ToString()).ToLower(), Web.HttpUtility.HtmlDecode(b.Html).ToLower())
        b.Get("ListForms/NotesList.aspx")
        Assert.Contains("Client asked for a cedar deck", b.Html)
        b.Get("Search/NotesSearch.aspx")
        ' The search is posted with one word of the note.
        b.Post("Search/NotesSearch.aspx", "txtnote_comment=cedar", "btnsearch=Search")
        Assert.Contains("Client asked for a cedar deck", b.Html)
    End Sub

    <Fact>
    Public Sub Tasks_AddedToAPhase_AreEditedInTheTaskViewAndListed()
        Dim project As Guid = NewProject("TA-1001", "Boardwalk")
        Dim phase As Guid = Guid.NewGuid(), taskType As Guid = Guid.NewGuid()
        ' A phase with a task type under it, which the checklist pages offer for new tasks.
        _f.Scalar("INSERT INTO project_phase (project_phase_id, project_id, phase_name, flag_active, ol_client_id) VALUES (@p0, @p1, 'Design', 1, 1)", phase, project)
        _f.Scalar("INSERT INTO project_task_type (project_task_type_id, description, project_phase_id, ol_client_id) VALUES (@p0, 'Drawings', @p1, 1)", taskType, phase)
        Dim b = Open(project)
        b.Get("Project/ProjectCheckLists.aspx")
        ' The checklist page names its filters page in script with pid in the query; the URL is
        ' cut at the closing quote and HTML-decoded.
        Dim page As String = "Project/" & Web.HttpUtility.HtmlDecode(Regex.Match(b.Html, "(ProjectCheckListsFilters\.aspx\?pid=[^']+)'").Groups(1).Value)
        ' pid is the phase's id, not the project's.
        Assert.Contains("pid=" & phase.ToString(), page, StringComparison.OrdinalIgnoreCase)
        b.Get(page)
        ' lnkMain with the task type and phase adds a task to that phase.
        b.Post(page, "__EVENTTARGET=lnkMain", "cmbType=" & taskType.ToString(), "hdnPhaseId=" & phase.ToString())
        ' The new task is found as the phase's pending task.
        Dim task As Guid = CType(_f.Scalar("SELECT project_task_id FROM project_task WHERE phase_id = @p0 AND status = 'Pending'", phase), Guid)
        ' The task view URL comes from a window.open call, with spaces escaped as %20 before it is
        ' requested.
        Dim view As String = "Project/" & Regex.Match(Web.HttpUtility.HtmlDecode(b.Html), "window\.open\('(ProjectCheckListTaskView\.aspx\?Task_Id=[^']+)'").Groups(1).Value.Replace(" ", "%20")
        b.Get(view)
        ' The Assign checkbox of the team grid's first row; Admin is the project's only member.
        Dim member As String = Regex.Match(b.Html, "name=""(gridprojectteam\$[^""]+\$chkprjAssign)""").Groups(1).Value
        ' Posts 6 hours, 50% estimated and Admin assigned.
        b.Post(view, "txtTask=Draw the boardwalk rails", "txthrs=6", "txtestimated=50%", "hdnlabelChgd=false", member & "=on", "btdone=Done")
        ' The 50% estimate is stored as the fraction 0.5.
        Assert.Equal(6.0, CDbl(_f.Scalar("SELECT budget_hours FROM project_task WHERE project_task_id = @p0 AND task = 'Draw the boardwalk rails' AND percent_complete_estimated = 0.5", task)))
        Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM project_task_user WHERE task_id = @p0 AND user_id = @p1", task, _f.AdminID)))
        b.Get("ListForms/TaskList.aspx")
        Assert.Contains("Draw the boardwalk rails", b.Html)
    End Sub

    <Fact>
    Public Sub Drawings_AddedInTheProjectLogs_OpenInTheDrawingView()
        Dim project As Guid = NewProject("DR-1001", "Pier Shed")
        Dim b = Open(project)
        b.Get("Project/ProjectLogs.aspx")
        ' The drawing status is posted as Guid.Empty, and the issue date is typed month first.
        b.Post("Project/ProjectLogs.aspx", "txtdrawing_no=A-301", "txttitle=Roof plan", "txtlatestrev=B", "txtdate_issued=12/10/2026", "Hiddenstatus=" & Guid.Empty.ToString(), "btnAddDrawing=Add")
        Dim drawing As Object = _f.Scalar("SELECT d.drawing_id FROM drawing d INNER JOIN drawing_project dp ON d.drawing_id = dp.drawing_id WHERE dp.project_id = @p0 AND d.drawing_nr = 'A-301' AND d.latest_revision = 'B'", project)
        Assert.NotNull(drawing)
        ' The drawing's detail link is read from a window.open call in the decoded page.
        Dim view As String = Regex.Match(Web.HttpUtility.HtmlDecode(b.Html), "window\.open\('(ProjectDrawingDetailView\.aspx\?[^']+)'").Groups(1).Value
        ' The link carries the new drawing's id.
        Assert.Contains("drawingID=" & drawing.ToString(), view, StringComparison.OrdinalIgnoreCase)
        b.Get("Project/" & view)
        Assert.Equal(200, b.Status)
        Assert.Contains("Roof plan", b.Html)
    End Sub

    <Fact>
    Public Sub Submittals_NewFromTheProjectLogs_AreSavedOnTheProjectAndLogged()
        Dim project As Guid = NewProject("SU-1001", "Marina Office")
        Dim b = Open(project)
        b.Get("Project/ProjectLogs.aspx")
        ' The logs page holds the project id in a hidden field used for new submittals.
        Assert.Contains("id=""hdnProjectIDForSBMTL"" name=""hdnProjectIDForSBMTL"" value=""" & project.ToString(), b.Html, StringComparison.OrdinalIgnoreCase)
        Dim page As String = "Project/ProjectSubmittalDetailview.aspx?Page=Project&LogPage=Project&Project_ID=" & project.ToString()
        ' Merely opening the detail view with Project_ID creates a submittal for the project, its
        ' full name being number and name joined by a colon, e.g. SU-1001:Marina Office.
        b.Get(page)
        Assert.Equal("SU-1001:Marina Office", _f.Scalar("SELECT s.clc_project_name_full FROM submittal s INNER JOIN submittal_project sp ON s.submittal_id = sp.submittal_id WHERE sp.project_id = @p0", project))
        ' Done fills in the description and number of that same submittal.
        b.Post(page, "txtdescription=Storefront shop drawings", "txtSbmittalno=S-01", "donBtn=Done")
        Assert.Equal("S-01", _f.Scalar("SELECT s.submittal_nr FROM submittal s INNER JOIN submittal_project sp ON s.submittal_id = sp.submittal_id WHERE sp.project_id = @p0 AND s.clc_event_description = 'Storefront shop drawings'", project))
        b.Get("Project/ProjectLogs.aspx")
        Assert.Contains("Storefront shop drawings", b.Html)
    End Sub

    ''' <summary>The name of the row control of the grid's only row (grid$ctlNN$id).</summary>
    Private Shared Function RowControl(ByVal b As Browser, ByVal grid As String, ByVal id As String) As String
        ' Returns an empty string when no control matches.
        Return Regex.Match(b.Html, "name=""(" & grid & "\$ctl\d+\$" & id & ")""").Groups(1).Value
    End Function

    <Fact>
    Public Sub ProjectGeneral_Awards_AreAddedThenEditedAndDeletedInTheGrid()
        Dim project As Guid = NewProject("AW-1001", "Harbor School")
        Dim b = Open(project)
        b.Get("Project/ProjectAwardDetailView.aspx")
        ' lnkSave posts the award with the Use box ticked.
        b.Post("Project/ProjectAwardDetailView.aspx", "__EVENTTARGET=lnkSave", "txt_Award_Name=AIA Honor Award", "txt_Year=2025", "chkUse=on")
        Dim award As Object = _f.Scalar("SELECT project_award_id FROM project_award WHERE project_id = @p0 AND name = 'AIA Honor Award' AND award_year = 2025 AND flag_use = 1", project)
        Assert.NotNull(award)
        Const page As String = "Project/ProjectGeneral.aspx"
        b.Get(page)
        ' The General tab's award grid links to the detail view by pass_id.
        Assert.Contains("ProjectAwardDetailView.aspx?pass_id=" & award.ToString(), b.Html, StringComparison.OrdinalIgnoreCase)
        ' The row prefix, e.g. gridAward$ctl02, is cut from the name box's full name.
        Dim row As String = RowControl(b, "gridAward", "txtAwardName").Replace("$txtAwardName", "")
        ' An unchecked box is not posted at all, so leaving chkFlagUse out clears flag_use, which
        ' the next query checks with the new name.
        b.Post(page, row & "$txtAwardName=AIA Honor Award 2025", row & "$txtAwardYear=2025", "__EVENTTARGET=" & row & "$lnkUpdate", "perf=radioAccured")
        Assert.Equal("AIA Honor Award 2025", _f.Scalar("SELECT name FROM project_award WHERE project_award_id = @p0 AND flag_use = 0", award))
        ' The Delete image button of the same row.
        b.Post(page, row & "$cmd_Delete.x=1", row & "$cmd_Delete.y=1", "perf=radioAccured")
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM project_award WHERE project_id = @p0", project)))
    End Sub

    <Fact>
    Public Sub ProjectGeneral_PublicationsAndTeam_AreSavedFromTheirGrids()
        Dim project As Guid = NewProject("PU-1001", "Harbor Museum")
        ' A publication with flag_use 0 and no year.
        _f.Scalar("INSERT INTO project_publication (project_publication_id, project_id, publication_name, flag_use, sort_order, ol_client_id) VALUES (NEWID(), @p0, 'Architect Magazine', 0, 1, 1)", project)
        Dim b = Open(project)
        Const page As String = "Project/ProjectGeneral.aspx"
        b.Get(page)
        Dim row As String = RowControl(b, "gridPublications", "txtPublicationName").Replace("$txtPublicationName", "")
        ' Year 2024 with the Use box ticked.
        b.Post(page, row & "$txtPublicationName=Architect Magazine", row & "$txtPublicationYear=2024", row & "$chkFlagUse=on", "__EVENTTARGET=" & row & "$lnkUpdate", "perf=radioAccured")
        Assert.Equal(2024, CInt(_f.Scalar("SELECT publication_year FROM project_publication WHERE project_id = @p0 AND flag_use = 1", project)))
        ' The team grid row of the project's only member, Admin.
        Dim member As String = RowControl(b, "gridTeam", "chkFlagUse").Replace("$chkFlagUse", "")
        b.Post(page, member & "$chkFlagUse=on", "__EVENTTARGET=" & member & "$lnkUpdate", "perf=radioAccured")
        ' The team row's checkbox sets flag_use_for_proposal.
        Assert.Equal(1, CInt(_f.Scalar("SELECT flag_use_for_proposal FROM project_member WHERE project_id = @p0", project)))
    End Sub

    <Fact>
    Public Sub ProjectEvents_AddsAnAppointmentToTheProjectAndDeletesIt()
        Dim project As Guid = NewProject("EV-1001", "Ferry Dock")
        Dim b = Open(project)
        Const page As String = "Project/ProjectEvents.aspx"
        b.Get(page)
        ' A 2-hour appointment at 10:00 AM on 12/18/2026, posted with a fixed event type id.
        b.Post(page, "txt_date_Entry=12/18/2026", "txt_Start=10:00 AM", "txt_hrs=2", "txt_title=Owner walkthrough", "ddlType=00000003-0000-0000-0000-000000000000", "bt_add=Add")
        Dim id As Object = _f.Scalar("SELECT event_id FROM event WHERE project_id = @p0 AND name = 'Owner walkthrough' AND duration = 2", project)
        Assert.NotNull(id)
        ' The events grid links to the calendar detail view; the &amp; separators are there
        ' because the link is HTML-encoded.
        Assert.Contains("CalendarDetailView.aspx?SelectedTab=EventDetails&amp;Page=Calendar&amp;pEventID=" & id.ToString(), b.Html)
        ' The delete image button's full name; its .x/.y pair posts the click.
        Dim row As String = RowControl(b, "grid_event", "cmd_deleteEvent")
        b.Post(page, row & ".x=1", row & ".y=1")
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM event WHERE project_id = @p0 AND name = 'Owner walkthrough'", project)))
    End Sub

    <Fact>
    Public Sub Milestones_DefinedInTheTemplates_AreAddedOnProjectGeneral()
        Dim b = New Browser(_f).Login("Admin", "Admin", NameOf(ProjectPagesTests))
        ' The templates page is opened with ID=1, and the milestone saved there is looked up under
        ' the billable type.
        Const templates As String = "Project/ProjectMilestones.aspx?ID=1"
        b.Get(templates)
        ' btnAddRecord adds an empty row to the grid.
        b.Post(templates, "btnAddRecord.x=1", "btnAddRecord.y=1")
        Dim row As String = Regex.Match(b.Html, "<input type=""text"" name=""(gridMilestones\$ctl\d+)\$txtDescription""").Groups(1).Value ' the new, empty row
        ' Save posts the row's description, its add flag and the RowChanged marker in
        ' hdnRowChanged.
        b.Post(templates, "__EVENTTARGET=lnkSave", row & "$txtDescription=Bids received", row & "$chkAddFlag=on", row & "$hdnRowChanged=RowChanged")
        ' add_flag is checked as nonzero, not as a given value.
        Dim milestone As Object = _f.Scalar("SELECT pref_milestone_id FROM pref_milestones WHERE description = 'Bids received' AND add_flag <> 0 AND pref_project_types_id = @p0", Guid.Parse(Billable))
        Assert.NotNull(milestone)

        Dim project As Guid = NewProject("MI-1001", "Yacht Club")
        b = Open(project)
        b.Get("Project/ProjectGeneral.aspx")
        ' The new project's General tab offers the template milestone in its dropdown.
        Assert.Contains("<option value=""" & milestone.ToString(), b.Html, StringComparison.OrdinalIgnoreCase)
        b.Post("Project/ProjectGeneral.aspx", "ddlMilestones=" & milestone.ToString(), "btnAddMilestones=Add", "perf=radioAccured")
        ' Adding it makes an event tied to the template through pref_milestone_id.
        Assert.Equal("Bids received", _f.Scalar("SELECT name FROM event WHERE project_id = @p0 AND pref_milestone_id = @p1", project, milestone))
        ' Once added, the milestone is no longer offered.
        Assert.DoesNotContain("<option value=""" & milestone.ToString(), b.Html, StringComparison.OrdinalIgnoreCase)
    End Sub

    <Fact>
    Public Sub EveryProjectPage_OpensForTheOpenProject()
        Dim b = Open(NewProject("OP-1001", "Lantern House"))
        ' Each page is fetched in turn with the same browser, so each one opens for this project.
        For Each page In {"Project/ProjectDetails.aspx", "Project/ProjectGeneral.aspx", "Project/ProjectAwardDetailView.aspx", "Project/ProjectPublicationDetailView.aspx",
                          "Project/ProjectTeamDetailView.aspx", "Project/ProjectPhotoDetailView.aspx", "Project/ProjectCheckLists.aspx", "Project/ProjectCheckListTaskview.aspx",
                          "ListForms/TaskList.aspx", "Search/ChecklistTaskSearch.aspx", "Project/ProjectLogs.aspx", "ListForms/NotesList.aspx", "Search/NotesSearch.aspx",
                          "ListForms/SubmittalsList.aspx", "Search/SubmittalsSearch.aspx", "ListForms/DrawingList.aspx", "Search/DrawingSearch.aspx",
                          "Project/ProjectRFIDetailView.aspx", "Project/ProjectRFIDetail.aspx", "ListForms/RFIList.aspx", "Search/RFISearch.aspx",
                          "Project/ProjectEvents.aspx", "Project/ProjectPerformance.aspx", "Project/Project_Charts.aspx", "Project/ProjectPhaseTable.aspx",
                          "Project/ProjectBugdets.aspx", "Project/ProjectBugdetPhase.aspx"}
            b.Get(page)
            ' The message names the page and the status it answered with.
            Assert.True(b.Status = 200, page & ": " & b.Status)
        Next
    End Sub

    <Fact>
    Public Sub RFIs_NewFromTheProjectLogs_AreSavedListedAndFound()
        Dim project As Guid = NewProject("RF-1001", "Tidal Gate")
        Dim b = Open(project)
        ' Project_ID in the query string gives the detail view its project.
        Dim view As String = "Project/ProjectRFIDetailview.aspx?Page=Project&LogPage=Project&Project_ID=" & project.ToString()
        b.Get(view)
        Assert.Contains("RefreshbottomGrid('" & project.ToString(), b.Html)   ' the record's frame
        ' The record itself is edited on ProjectRFIDetail.aspx, with the same query string.
        Dim page As String = view.Replace("ProjectRFIDetailview.aspx", "ProjectRFIDetail.aspx")
        b.Get(page)
        ' Dates are typed month first.
        b.Post(page, "txtDescription=Which handrail finish?", "txtDateReceived=12/10/2026", "txtDueDate=12/20/2026", "donBtn=Done")
        Assert.Equal("Which handrail finish?", _f.Scalar("SELECT CAST(r.description AS nvarchar(200)) FROM rfi r INNER JOIN rfi_project rp ON r.rfi_id = rp.rfi_id WHERE rp.project_id = @p0", project))
        b.Get("Project/ProjectLogs.aspx")
        Assert.Contains("Which handrail finish?", b.Html)
        b.Get("ListForms/RFIList.aspx")
        Assert.Contains("Which handrail finish?", b.Html)
    End Sub

    <Fact>
    Public Sub RFIDetailView_DeleteWithoutTheDeleteRight_KeepsTheOwnRFI()
        Dim project As Guid = NewProject("RF-1002", "Weir House"), rfi As Guid = Guid.NewGuid()
        _f.Scalar("INSERT INTO rfi (rfi_id, description, created_by_id, ol_client_id) VALUES (@p0, 'Which sill height?', @p1, 1)", rfi, _f.AdminID)
        _f.Scalar("INSERT INTO rfi_project (rfi_project_id, rfi_id, project_id, ol_client_id) VALUES (NEWID(), @p0, @p1, 1)", rfi, project)
        ' The RFI is Admin's own and linked to the project; Admin's RFI delete right is switched
        ' off for this test.
        _f.SetAdminRight("RFIs", "delete", 0)
        Try
            Dim b = New Browser(_f).Login("Admin", "Admin")
            Dim view As String = "Project/ProjectRFIDetailView.aspx?Page=Project&LogPage=Project&Project_ID=" & project.ToString() & "&RFI_ID=" & rfi.ToString()
            b.Get(view)
            ' The delete link is posted with the RFI's id in hdn_RFIID.
            b.Post(view, "__EVENTTARGET=LnkDel", "hdn_RFIID=" & rfi.ToString())
            Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM rfi WHERE rfi_id = @p0", rfi)))
        Finally
            ' The right is given back even when the assertion fails, since every test logs in as
            ' the same Admin.
            _f.SetAdminRight("RFIs", "delete", 1)
        End Try
    End Sub

    <Fact>
    Public Sub SubmittalDetailView_DeleteWithoutTheDeleteRight_KeepsTheOwnSubmittal()
        Dim project As Guid = NewProject("SB-1003", "Sluice Gate"), submittal As Guid = Guid.NewGuid()
        _f.Scalar("INSERT INTO submittal (submittal_id, clc_event_description, created_by_id, ol_client_id) VALUES (@p0, 'Stair nosing samples', @p1, 1)", submittal, _f.AdminID)
        _f.Scalar("INSERT INTO submittal_project (submittal_project_id, submittal_id, project_id, ol_client_id) VALUES (NEWID(), @p0, @p1, 1)", submittal, project)
        ' Admin's Submittals delete right is switched off, and given back in Finally.
        _f.SetAdminRight("Submittals", "delete", 0)
        Try
            Dim b = New Browser(_f).Login("Admin", "Admin")
            Dim page As String = "Project/ProjectSubmittalDetailview.aspx?Page=Project&LogPage=Project&submittalID=" & submittal.ToString()
            b.Get(page)
            b.Post(page, "__EVENTTARGET=LnkDel")
            Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM submittal WHERE submittal_id = @p0", submittal)))
        Finally
            _f.SetAdminRight("Submittals", "delete", 1)
        End Try
    End Sub

    <Fact>
    Public Sub SubmittalDetailView_Done_SavesWhenTheProjectNameHasNoColon()
        Dim project As Guid = NewProject("SB-1005", "Sluice Gate")
        Dim b = New Browser(_f).Login("Admin", "Admin")
        Dim page As String = "Project/ProjectSubmittalDetailview.aspx?Page=Project&LogPage=Project&Project_ID=" & project.ToString()
        b.Get(page)
        ' The full name is typed with a space instead of number:name; the stored project name must
        ' still be the name alone, Sluice Gate.
        b.Post(page, "txtclcprojectnamefull=SB-1005 Sluice Gate", "txtdescription=Gate seals", "donBtn=Done")
        Assert.Equal("Sluice Gate", _f.Scalar("SELECT s.clc_project_name FROM submittal s INNER JOIN submittal_project sp ON s.submittal_id = sp.submittal_id WHERE sp.project_id = @p0 AND s.clc_event_description = 'Gate seals'", project))
    End Sub

    <Fact>
    Public Sub SubmittalDetailView_OpenedFromTheListWhileAnotherProjectIsOpen_KeepsItsProjectNumber()
        Dim own As Guid = NewProject("SB-1006", "Tide Mill"), other As Guid = NewProject("SB-1007", "Salt Marsh")
        Dim b = Open(own)
        ' Opening the view with the own project's id creates a submittal for it.
        b.Get("Project/ProjectSubmittalDetailview.aspx?Page=Project&LogPage=Project&Project_ID=" & own.ToString())
        Dim submittal As String = _f.Scalar("SELECT submittal_id FROM submittal_project WHERE project_id = @p0", own).ToString()
        ' Another project is opened next and becomes the open project.
        b.Get("Project/ProjectDetailView.aspx?pid=" & other.ToString() & "&Page=Project")
        ' The submittal is reopened as the list opens it: by its id only, with FromList=true.
        Dim page As String = "Project/ProjectSubmittalDetailview.aspx?LogPage=Project&FromList=true&submittalID=" & submittal
        b.Get(page)
        b.Post(page, "txtdescription=Mill race gates", "donBtn=Done")
        ' The saved number is still SB-1006 from the submittal's own project, not SB-1007 from the
        ' open one.
        Assert.Equal("SB-1006", _f.Scalar("SELECT clc_project_number FROM submittal WHERE submittal_id = @p0 AND clc_event_description = 'Mill race gates'", Guid.Parse(submittal)))
    End Sub

    <Fact>
    Public Sub SubmittalsList_QuickFind_FindsTheSubmittalByItsProjectName()
        Dim project As Guid = NewProject("SB-1008", "Weir Lodge"), submittal As Guid = Guid.NewGuid()
        _f.Scalar("INSERT INTO submittal (submittal_id, submittal_nr, clc_event_description, created_by_id, ol_client_id) VALUES (@p0, 'S-77', 'Sill flashing', @p1, 1)", submittal, _f.AdminID)
        _f.Scalar("INSERT INTO submittal_project (submittal_project_id, submittal_id, project_id, ol_client_id) VALUES (NEWID(), @p0, @p1, 1)", submittal, project)
        Dim b = Open(project)
        b.Get("ListForms/SubmittalsList.aspx")
        ' Quick find by project name; cmdFind posts as an image button.
        b.Post("ListForms/SubmittalsList.aspx", "txtFind=Weir Lodge", "cmdFind.x=3", "cmdFind.y=3")
        Assert.Equal(200, b.Status)
        Assert.Contains("Sill flashing", b.Html)
    End Sub

    <Fact>
    Public Sub NoteDetail_OwnNoteLinkedByItsIdAlone_IsReadOnlyWithoutTheEditRight()
        Dim note As Guid = Guid.NewGuid()
        _f.Scalar("INSERT INTO note (note_id, note_comment, created_by_id, create_date, ol_client_id) VALUES (@p0, 'Oak or ash?', @p1, @p2, 1)", note, _f.AdminID, Date.Today)
        ' Admin's Notes edit right is switched off, and given back in Finally.
        _f.SetAdminRight("Notes", "edit", 0)
        Try
            ' As the Contacts and Documents lists open a note: by its id, without its creator.
            Dim b = New Browser(_f).Login("Admin", "Admin").Get("Project/ProjectNotesDetailview.aspx?noteID=" & note.ToString())
            ' The comments box, whether written as a textarea or an input, carries disabled.
            Assert.Contains("disabled", Regex.Match(b.Html, "<textarea[^>]*id=""txtComments""[^>]*>|<input[^>]*id=""txtComments""[^>]*>").Value)
        Finally
            _f.SetAdminRight("Notes", "edit", 1)
        End Try
    End Sub

    <Fact>
    Public Sub ProjectGeneral_PhotoFolder_PickedInTheTree_ListsAndSendsItsPhotos()
        Dim folder As String = Path.Combine(Path.GetTempPath(), "ao_photos_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(folder, "Photos"))
        File.WriteAllText(Path.Combine(folder, "Photos", "front.jpg"), "front elevation")
        Dim project As Guid = NewProject("PH-2001", "Harbor Gate")
        ' project_folder_path points at the temp folder that holds Photos\front.jpg.
        _f.Scalar("UPDATE project SET project_folder_path = @p1 WHERE project_id = @p0", project, folder)
        Dim photos As Guid = Guid.NewGuid()
        _f.Scalar("INSERT INTO document (document_id, file_unc_path, is_folder, clc_project_id, file_name, ol_client_id) VALUES (@p0, @p1, 1, @p2, 'Photos', 1)", photos, Path.Combine(folder, "Photos").Replace("/", "\"), project) ' with \ as the Documents tab stores paths
        ' document_project ties the folder's document row to the project.
        _f.Scalar("INSERT INTO document_project (document_project_id, document_id, project_id, ol_client_id) VALUES (NEWID(), @p0, @p1, 1)", photos, project)
        ' The file's document row has the folder row as its parent.
        _f.Scalar("INSERT INTO document (document_id, file_unc_path, is_folder, parent_id, clc_project_id, file_name, ol_client_id) VALUES (NEWID(), @p0, 0, @p1, @p2, 'front.jpg', 1)", Path.Combine(folder, "Photos", "front.jpg").Replace("/", "\"), photos, project)
        Dim b = Open(project)
        Const page As String = "Project/ProjectGeneral.aspx"
        b.Get(page)
        b.Post(page, "__EVENTTARGET=tvProjectStructure", "__EVENTARGUMENT=sel|0_0", "perf=radioAccured") ' the Photos folder
        b.Post(page, "btnOk=OK", "perf=radioAccured")
        ' The folder picked is the existing document row, not a new one.
        Assert.Equal(photos, _f.Scalar("SELECT photo_folder_id FROM project_misc WHERE project_id = @p0", project))
        ' The photo grid lists the folder's file.
        Assert.Contains("front.jpg", b.Html)
        ' The file's download link returns the file itself, so the whole response is the text
        ' written to it.
        b.Post(page, "__EVENTTARGET=" & Regex.Match(b.Html, "__doPostBack\(&#39;(gridProjectPhoto\$ctl\d+\$lnkDownload)&#39;").Groups(1).Value, "perf=radioAccured")
        Assert.Equal("front elevation", b.Html)
    End Sub

    <Fact>
    Public Sub ProjectBudgets_SavesThePhaseBudgetsEntered()
        Dim project As Guid = NewProject("BU-1001", "Customs House")
        Dim phase As Guid = Guid.NewGuid()
        ' A phase with flag_hourly_fee 0 and no budget yet.
        _f.Scalar("INSERT INTO project_phase (project_phase_id, project_id, phase_name, flag_active, flag_hourly_fee, sort_order, ol_client_id) VALUES (@p0, @p1, 'Design', 1, 0, 1, 1)", phase, project)
        Dim b = Open(project)
        Const page As String = "Project/ProjectBugdets.aspx"
        b.Get(page)
        ' The phase grid row prefix, taken from its hidden pid field.
        Dim row As String = Regex.Match(b.Html, "name=""(GrdProjectPhase\$ctl\d+)\$pid""").Groups(1).Value
        ' Hidden fields carry 120 hours and a fixed fee of 15000.
        b.Post(page, "__EVENTTARGET=lnksavephase", row & "$pid=" & phase.ToString(), row & "$chkflag_active=on", row & "$hiddenbugdethours=120", row & "$hiddenbugdetfeefixed=15000")
        ' The fixed fee and its clc_ copy both hold 15000.
        Assert.Equal(120.0, CDbl(_f.Scalar("SELECT budget_hours FROM project_phase WHERE project_phase_id = @p0 AND budget_fees_fixed = 15000 AND clc_budget_fees_fixed = 15000", phase)))
    End Sub

    <Fact>
    Public Sub ProjectTeamDetailView_SavesTheMembersBioAndProposalFlag()
        Dim project As Guid = NewProject("TM-1001", "Net Loft")
        ' The member row NewProject made for Admin.
        Dim member As Object = _f.Scalar("SELECT project_member_id FROM project_member WHERE project_id = @p0", project)
        Dim b = Open(project)
        Dim page As String = "Project/ProjectTeamDetailView.aspx?pass_id=" & member.ToString()
        b.Get(page)
        ' The page's hidden user id is read back and posted unchanged.
        Dim userId As String = Regex.Match(b.Html, "id=""hdn_UserId"" name=""hdn_UserId"" value=""([^""]*)""").Groups(1).Value
        ' Compared without regard to case.
        Assert.Equal(_f.AdminID.ToString(), userId, ignoreCase:=True)
        b.Post(page, "hdn_MemberId=" & member.ToString(), "hdn_UserId=" & userId, "txtBio=Leads the design team.", "chkUse=on", "donBtn=Done")
        Assert.Equal("Leads the design team.", _f.Scalar("SELECT user_bio FROM project_member WHERE project_member_id = @p0 AND flag_use_for_proposal = 1", member))
    End Sub

    <Theory>
    <InlineData("Search/DrawingSearch.aspx", "txttitle", "drawing")>
    <InlineData("Search/SubmittalsSearch.aspx", "txtsubmittal_nr", "submittal")>
    <InlineData("Search/RFISearch.aspx", "txtdescription", "rfi")>
    <InlineData("Search/ChecklistTaskSearch.aspx", "txttask", "task")>
    Public Sub LogSearches_ListOnlyTheEntriesThatMatch(ByVal page As String, ByVal field As String, ByVal kind As String)
        ' Each case of the theory gets its own project, e.g. number LS-rfi and name Search rfi.
        Dim project As Guid = NewProject("LS-" & kind, "Search " & kind)
        ' A random tag such as Q1a2b3c4d, so the search term matches only this run's entry.
        Dim tag As String = "Q" & Guid.NewGuid().ToString("N").Substring(0, 8)
        ' Two entries for each kind: one holding the tag and one that must not match.
        For Each entry In {tag & " wanted", "Unrelated " & kind & " entry"}
            Dim id As Guid = Guid.NewGuid()
            ' Each kind is written to its own table and linked to the project through its link
            ' table; tasks carry project_id directly.
            Select Case kind
                Case "drawing"
                    _f.Scalar("INSERT INTO drawing (drawing_id, drawing_nr, title, created_by_id, ol_client_id) VALUES (@p0, 'A-1', @p1, @p2, 1)", id, entry, _f.AdminID)
                    _f.Scalar("INSERT INTO drawing_project (drawing_project_id, drawing_id, project_id, ol_client_id) VALUES (NEWID(), @p0, @p1, 1)", id, project)
                Case "submittal"
                    ' The entry fills both the number and the description, since the submittal
                    ' search field is the number.
                    _f.Scalar("INSERT INTO submittal (submittal_id, submittal_nr, clc_event_description, created_by_id, ol_client_id) VALUES (@p0, @p1, @p1, @p2, 1)", id, entry, _f.AdminID)
                    _f.Scalar("INSERT INTO submittal_project (submittal_project_id, submittal_id, project_id, ol_client_id) VALUES (NEWID(), @p0, @p1, 1)", id, project)
                Case "rfi"
                    _f.Scalar("INSERT INTO rfi (rfi_id, description, created_by_id, ol_client_id) VALUES (@p0, @p1, @p2, 1)", id, entry, _f.AdminID)
                    _f.Scalar("INSERT INTO rfi_project (rfi_project_id, rfi_id, project_id, ol_client_id) VALUES (NEWID(), @p0, @p1, 1)", id, project)
                Case "task"
                    _f.Scalar("INSERT INTO project_task (project_task_id, project_id, task, status, ol_client_id) VALUES (@p0, @p1, @p2, 'Pending', 1)", id, project, entry)
            End Select
        Next
        Dim b = New Browser(_f).Login("Admin", "Admin", NameOf(ProjectPagesTests))
        b.Get(page)
        ' The tag is posted into the page's own search field.
        b.Post(page, field & "=" & tag, "btnsearch=Search")
        Dim list As String = b.Html.Substring(0, b.Html.IndexOf("</form>"))   ' the list the search hands over to
        Assert.Contains(tag & " wanted", list)
        Assert.DoesNotContain("Unrelated " & kind & " entry", list)
    End Sub

    <Fact>
    Public Sub ProjectInfo_TeamOk_AddsThePickedTeamsMembers()
        Dim project As Guid = NewProject("TE-3001", "Rope Walk")
        Dim team As Guid = Guid.NewGuid(), drafter As Guid = Guid.NewGuid()
        ' A second active user for the team, whose logon is made unique with digits from its id.
        _f.Scalar("INSERT INTO user_table (user_id, user_logon, clc_user_name, is_active, status, ol_client_id) VALUES (@p0, @p1, 'Dora Drafter', 1, 'Active', 1)", drafter, "dora" & drafter.ToString("N").Substring(0, 6))
        ' add_to_project 0, so the team is added only when picked.
        _f.Scalar("INSERT INTO pref_project_team (pref_project_team_id, description, add_to_project, is_active, ol_client_id) VALUES (@p0, 'Drafting room', 0, 1, 1)", team)
        ' The team member's billing rate is 95.
        _f.Scalar("INSERT INTO pref_project_team_member (pref_project_team_member_id, pref_project_team_id, user_id, billing_rate, flag_active, sort_order, ol_client_id) VALUES (NEWID(), @p0, @p1, 95, 1, 2, 1)", team, drafter)
        Dim b = Open(project)
        b.Get("Project/ProjectDetails.aspx")
        Assert.Contains("value=""" & team.ToString(), b.Html, StringComparison.OrdinalIgnoreCase)   ' offered in ddlTeam
        ' hdn_TeamId names the team to add.
        b.Post("Project/ProjectDetails.aspx", "hdn_TeamId=" & team.ToString(), "ptype=radBillable", "service=radBasic", "btnTeamOk=Add team")
        ' The user joins at the team's rate of 95, linked to the team.
        Assert.Equal(95.0, CDbl(_f.Scalar("SELECT bill_rate FROM project_member WHERE project_id = @p0 AND user_id = @p1 AND project_team_id = @p2", project, drafter, team)))
        Assert.Contains("Dora Drafter", b.Html)
    End Sub

    <Fact>
    Public Sub ProjectInfo_JobCodeOk_AddsTheTemplateJobCode()
        Dim project As Guid = NewProject("JC-1001", "Sail Loft")
        Dim jobCode As Guid = Guid.NewGuid()
        ' A template job code of the billable type at bill rate 135, not marked to be added on its
        ' own.
        _f.Scalar("INSERT INTO pref_job_codes (pref_job_code_id, description, bill_rate, cap_flag, active_flag, pref_project_types_id, add_flag, sort_order, ol_client_id) VALUES (@p0, 'Site observation', 135, 1, 1, @p1, 0, 9, 1)", jobCode, Guid.Parse(Billable))
        Dim b = Open(project)
        b.Get("Project/ProjectDetails.aspx")
        b.Post("Project/ProjectDetails.aspx", "hdn_jobcode=" & jobCode.ToString(), "hdnProjectTypeId=" & Billable, "ptype=radBillable", "service=radBasic", "btnjobcodeOk=Add job code")
        ' The job code is copied with its rate and name and tied to the template.
        Assert.Equal(135.0, CDbl(_f.Scalar("SELECT bill_rate FROM project_job_code WHERE project_id = @p0 AND pref_job_code_id = @p1 AND job_code_name = 'Site observation'", project, jobCode)))
    End Sub

    <Fact>
    Public Sub ProjectPerformance_ShowsEachPhasesCostAndBillingAndTheProfit()
        Dim project As Guid = NewProject("PF-1001", "Signal Tower")
        Dim phase As Guid = Guid.NewGuid(), jobCode As Guid = Guid.NewGuid(), invoice As Guid = Guid.NewGuid()
        ' A budget of 8 hours and a fixed fee of 10000.
        _f.Scalar("INSERT INTO project_phase (project_phase_id, project_id, phase_name, flag_active, flag_hourly_fee, budget_fees_fixed, budget_hours, sort_order, ol_client_id) VALUES (@p0, @p1, 'Schematics', 1, 0, 10000, 8, 1, 1)", phase, project)
        _f.Scalar("INSERT INTO project_job_code (project_job_code_id, project_id, job_code_name, flag_cap, ol_client_id) VALUES (@p0, @p1, 'Drafting', 1, 1)", jobCode, project)
        ' 10 hours at cost rate 60: cost 600.
        _f.Scalar("INSERT INTO time_expense (time_expense_id, project_id, phase_id, job_code_id, user_id, slip_type_id, hours, cost_rate, completion_image, ol_client_id) VALUES (NEWID(), @p0, @p1, @p2, @p3, 1, 10, 60, 'slip_billed', 1)", project, phase, jobCode, _f.AdminID)
        ' An invoice of 1100, of which 100 is tax.
        _f.Scalar("INSERT INTO invoice (invoice_id, project_id, invoice_amount, tax_amount1, tax_amount2, flag_draft, ol_client_id) VALUES (@p0, @p1, 1100, 100, 0, 0, 1)", invoice, project)
        ' A line item of 1000 on the phase.
        _f.Scalar("INSERT INTO invoice_lineitems (invoice_lineitem_id, invoice_id, project_id, project_phase_id, amount, ol_client_id) VALUES (NEWID(), @p0, @p1, @p2, 1000, 1)", invoice, project, phase)
        Dim b = Open(project)
        b.Get("Project/ProjectPerformance.aspx")
        Assert.Matches("<td>Schematics</td><td>8</td><td>10</td><td>600</td><td>1000</td>", b.Html)   ' budget 8 h, worked 10 h at cost 60, billed 1000
        Assert.Contains(">$9,000.00<", b.Html)                          ' remaining fixed fee 10000 - 1000
        Assert.Equal("$400.00", Text(b, "txtTotalAccuredProfit"))     ' invoiced 1100 less tax 100 less cost 600
        ' 40% is the profit of 400 over the 1000 invoiced without tax.
        Assert.Equal("40%", Text(b, "txtProfitability"))
    End Sub

    <Fact>
    Public Sub ProjectPhaseTable_NestsTheSubphasesUnderTheirPhase()
        Dim project As Guid = NewProject("PT-1001", "Mill Race")
        Dim parent As Guid = Guid.NewGuid()
        ' The parent at 45% invoiced, and in the next insert its child at 12.5%.
        _f.Scalar("INSERT INTO project_phase (project_phase_id, project_id, phase_name, node_has_children, clc_invoiced_percent, sort_order, ol_client_id) VALUES (@p0, @p1, 'Construction', 1, 45, 1, 1)", parent, project)
        _f.Scalar("INSERT INTO project_phase (project_phase_id, project_id, parent_id, phase_name, node_has_children, clc_invoiced_percent, sort_order, ol_client_id) VALUES (NEWID(), @p0, @p1, 'Punch list walkthrough', 0, 12.5, 2, 1)", project, parent)
        Dim b = Open(project)
        b.Get("Project/ProjectPhaseTable.aspx")
        ' Newlines are turned into spaces so . can match across lines; the child's long name is
        ' shown cut short with ..., and its 12.5 shows as 12%.
        Assert.Matches("Construction</span>.*>45%<.*readonly=""ReadOnly"".*Punch list walkthr\.\.\.</span>.*>12%<", b.Html.Replace(vbLf, " "))
    End Sub

    <Fact>
    Public Sub ProjectPublicationDetailView_CreatesANewOneAndSavesTheOneOpened()
        Dim project As Guid = NewProject("PD-1001", "Ferry Terminal")
        Dim b = Open(project)
        Const page As String = "Project/ProjectPublicationDetailView.aspx"
        b.Get(page)                                                   ' no pass_id: a new publication
        ' The new publication is the project's only one.
        Dim id As Guid = CType(_f.Scalar("SELECT project_publication_id FROM project_publication WHERE project_id = @p0", project), Guid)
        ' The publication opened by pass_id is saved with every field.
        b.Post(page & "?pass_id=" & id.ToString(), "__EVENTTARGET=lnkSave", "txt_PubName=Coastal Review", "txt_Title=A terminal on the tide", "txt_Author=R. Lund", "txt_Year=2023", "chkUse=on")
        Assert.Equal("R. Lund", _f.Scalar("SELECT author FROM project_publication WHERE project_publication_id = @p0 AND publication_name = 'Coastal Review' AND title = 'A terminal on the tide' AND publication_year = 2023 AND flag_use = 1", id))
        b.Get(page & "?pass_id=" & id.ToString())
        Assert.Equal("A terminal on the tide", Text(b, "txt_Title"))
        b.Post(page & "?pass_id=" & id.ToString(), "__EVENTTARGET=lnkDelete")
        ' After the delete the row is gone, so the query returns null.
        Assert.Null(_f.Scalar("SELECT author FROM project_publication WHERE project_publication_id = @p0", id))
    End Sub

    <Fact>
    Public Sub ProjectCharts_ShowsTheReceivablesByAgeAndSavesTheFilters()
        Dim project As Guid = NewProject("CH-1001", "Beacon Hall")
        ' A finalized invoice of 2000 with 500 paid, dated 45 days before today.
        _f.Scalar("INSERT INTO invoice (invoice_id, project_id, invoice_amount, invoice_paid, invoice_date, flag_finalized, ol_client_id) VALUES (NEWID(), @p0, 2000, 500, @p1, 1, 1)", project, Date.Today.AddDays(-45))
        Dim b = Open(project)
        Const page As String = "Project/Project_Charts.aspx"
        b.Get(page)                                                   ' Accounts Receivable comes first
        Assert.Contains("<td>31-60</td><td>31-60</td><td>1500</td>", b.Html)   ' 2000 invoiced less 500 paid, 45 days old
        Try
            ' Save posts back by its name, and the chart is drawn again at once.
            Assert.Contains("fpSetChartFilters();__doPostBack(&#39;btnSaveFilters&#39;", b.Html)
            ' Saves the filters: exclude the current month, charge status 1, Admin as principal,
            ' no date range.
            b.Post(page, "__EVENTTARGET=btnSaveFilters", "hdnExclude=true", "hdnChargeStatus=1", "chkPrincipal$0=" & _f.AdminID.ToString(), "dateRange$ddlrange=-None-")
            Assert.Contains("<td>31-60</td><td>31-60</td><td>1500</td>", b.Html)
            ' The saved row holds charge status 1, the exclude flag, and Admin's id as text in
            ' userfilter.
            Assert.Equal(1, CInt(_f.Scalar("SELECT chargeStatus FROM chartfilters WHERE user_id = @p0 AND form_name = 'Project Charts' AND flagExcludeCurMonth = 1 AND userfilter = @p1", _f.AdminID, _f.AdminID.ToString())))
            b.Get(page)
            ' The reloaded page has charge status 1 checked.
            Assert.Matches("id=""rdlCharge_1"" type=""radio"" name=""rdlCharge"" value=""1"" checked=""checked""", b.Html)
            ' A payment of 700 dated today.
            _f.Scalar("INSERT INTO transaction_table (trans_id, project_id, amount, transaction_date, flag_payment, ol_client_id) VALUES (NEWID(), @p0, 700, @p1, 1, 1)", project, Date.Today)
            b.Post(page, "__EVENTTARGET=ddCategory", "ddCategory=c369d719-ac6d-4004-96a3-5de1b76e67b6")   ' Payments
            ' Payments are listed under the month number without a leading zero, a slash, then the
            ' year.
            Assert.Contains("<td>Payments</td><td>" & Date.Today.Month & "/" & Date.Today.Year & "</td><td>700</td>", b.Html)
            ' Profitability with a saved range of last month: slips of last month and this one, only last month listed.
            Dim month As New Date(Date.Today.Year, Date.Today.Month, 1)
            ' One cost slip of 40 on the first day of last month and one today.
            For Each slipDay As Date In {month.AddMonths(-1), Date.Today}
                _f.Scalar("INSERT INTO time_expense (time_expense_id, project_id, slip_date, slip_type_id, hours, total, ol_client_id) VALUES (NEWID(), @p0, @p1, 2, 0, 40, 1)", project, slipDay)
            Next
            ' A saved Custom range from the first to the last day of last month, for the chart
            ' posted next.
            _f.Scalar("INSERT INTO ChartFilters (chart_filter_id, chart_id, user_id, form_name, dateFrom, dateTo, filter_range, ol_client_id) VALUES (NEWID(), @p0, @p1, 'Project Charts', @p2, @p3, 'Custom', 1)",
                      New Guid("969EA518-5D3C-4FC1-AAF7-629D435A1206"), _f.AdminID, month.AddMonths(-1), month.AddDays(-1))
            b.Post(page, "__EVENTTARGET=ddCategory", "ddCategory=969ea518-5d3c-4fc1-aaf7-629d435a1206")
            Assert.Contains("<td>Cost</td><td>" & month.AddMonths(-1).Month & "/" & month.AddMonths(-1).Year & "</td><td>40</td>", b.Html)
            ' This month's slip falls outside the range and is not listed.
            Assert.DoesNotContain("<td>Cost</td><td>" & month.Month & "/" & month.Year & "</td>", b.Html)
            ' Saved with a named range and no dates typed, the chart drawn at once is narrowed to that range.
            b.Post(page, "__EVENTTARGET=btnSaveFilters", "dateRange$ddlrange=Last Month", "dateRange$txtfromdate=", "dateRange$txttodate=")
            Assert.Equal(1, Regex.Matches(b.Html, "<td>Cost</td>").Count)   ' last month's
        Finally
            ' Removes every Project Charts filter saved for Admin.
            _f.Scalar("DELETE FROM chartfilters WHERE user_id = @p0 AND form_name = 'Project Charts'", _f.AdminID)
        End Try
    End Sub

    <Fact>
    Public Sub ProjectGeneral_Contacts_AreEditedAndDeletedInTheGrid()
        Dim project As Guid = NewProject("CO-2001", "Net Loft")
        Dim contact As Guid = Guid.NewGuid()
        _f.Scalar("INSERT INTO contact (contact_id, contact_name, ol_client_id) VALUES (@p0, 'Wren Harbor Trust', 1)", contact)
        ' The contact link is neither default nor active.
        _f.Scalar("INSERT INTO project_contact (project_contact_id, project_id, contact_id, contact_role, is_default, is_active, sort_order, ol_client_id) VALUES (NEWID(), @p0, @p1, 'Owner', 0, 0, 1, 1)", project, contact)
        Try
            Dim b = Open(project)
            Const page As String = "Project/ProjectGeneral.aspx"
            b.Get(page)
            Dim row As String = RowControl(b, "gridInfoprjcontacts", "txtContactMemberRole").Replace("$txtContactMemberRole", "")
            ' The update changes the role and ticks both boxes.
            b.Post(page, row & "$txtContactMemberRole=Owner rep", row & "$chkisdefault=on", row & "$chkFlagActive=on", "__EVENTTARGET=" & row & "$lnkUpdate", "perf=radioAccured")
            Assert.Equal("Owner rep", _f.Scalar("SELECT contact_role FROM project_contact WHERE project_id = @p0 AND is_default = 1 AND is_active = 1", project))
            b.Post(page, row & "$cmd_Delete.x=1", row & "$cmd_Delete.y=1", "perf=radioAccured")
            Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM project_contact WHERE project_id = @p0", project)))
        Finally
            _f.Scalar("DELETE FROM contact WHERE contact_id = @p0", contact)
        End Try
    End Sub

    <Fact>
    Public Sub ProjectGeneral_SF330Codes_AreAddedFromTheLookupAndDeleted()
        Dim project As Guid = NewProject("SF-2001", "Pier Shed")
        Dim functionCode As Guid = Guid.NewGuid(), profileCode As Guid = Guid.NewGuid()
        _f.Scalar("INSERT INTO value_lists_values (vl_values_id, vl_id, code, description, ol_client_id) VALUES (@p0, 15, '02', 'Architect', 1)", functionCode)
        ' One value in list 15 and one in list 16, posted below as a function code and a profile
        ' code.
        _f.Scalar("INSERT INTO value_lists_values (vl_values_id, vl_id, code, description, ol_client_id) VALUES (@p0, 16, 'H07', 'Harbors', 1)", profileCode)
        Try
            Dim b = Open(project)
            Const page As String = "Project/ProjectGeneral.aspx"
            b.Get(page)
            ' The footer row's hidden description field takes the picked value's id.
            Dim footer As String = RowControl(b, "gridFunctionCodes", "HiddenFooterDescription").Replace("$HiddenFooterDescription", "")
            b.Post(page, footer & "$HiddenFooterDescription=" & functionCode.ToString(), "__EVENTTARGET=" & footer & "$lnkInsert", "perf=radioAccured")
            Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM project_function_codes WHERE project_id = @p0 AND function_code_id = @p1", project, functionCode)))
            ' Shown as code and description joined by a colon.
            Assert.Contains("02: Architect", b.Html)
            footer = RowControl(b, "gridProfileCodes", "HiddenFooterDescription").Replace("$HiddenFooterDescription", "")
            b.Post(page, footer & "$HiddenFooterDescription=" & profileCode.ToString(), "__EVENTTARGET=" & footer & "$lnkInsert", "perf=radioAccured")
            Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM project_profile_code WHERE project_id = @p0 AND profile_code_id = @p1", project, profileCode)))
            ' The prefix of the saved function code row.
            Dim row As String = RowControl(b, "gridFunctionCodes", "txtDescription").Replace("$txtDescription", "")
            b.Post(page, row & "$cmd_Delete.x=1", row & "$cmd_Delete.y=1", "perf=radioAccured")
            Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM project_function_codes WHERE project_id = @p0", project)))
        Finally
            _f.Scalar("DELETE FROM value_lists_values WHERE vl_values_id IN (@p0, @p1)", functionCode, profileCode)
        End Try
    End Sub

    <Fact>
    Public Sub ProjectGeneral_CustomFields_SaveTheValueEntered()
        Dim project As Guid = NewProject("CF-2001", "Rope Store")
        Dim field As Guid = Guid.NewGuid()
        _f.Scalar("INSERT INTO pref_project_custom_field (pref_project_custom_field_id, field_name, flag_use, sort_order, ol_client_id) VALUES (@p0, 'Permit number', 1, 1, 1)", field)
        ' A used custom field with an empty value on the project.
        _f.Scalar("INSERT INTO project_custom_field (project_id, pref_project_custom_field_id, field_value, sort_order, ol_client_id) VALUES (@p0, @p1, '', 1, 1)", project, field)
        Try
            Dim b = Open(project)
            Const page As String = "Project/ProjectGeneral.aspx"
            b.Get(page)
            Dim row As String = RowControl(b, "GridCustomfield", "txtfieldvalue").Replace("$txtfieldvalue", "")
            b.Post(page, row & "$txtfieldvalue=BP-2291", "__EVENTTARGET=" & row & "$lnkUpdate", "perf=radioAccured")
            Assert.Equal("BP-2291", _f.Scalar("SELECT field_value FROM project_custom_field WHERE project_id = @p0 AND pref_project_custom_field_id = @p1", project, field))
        Finally
            _f.Scalar("DELETE FROM pref_project_custom_field WHERE pref_project_custom_field_id = @p0", field)
        End Try
    End Sub

    <Fact>
    Public Sub AddNewProject_CopiesTheTemplatesJobCodesTasksCustomFieldsAndFolders()
        Dim client As Guid = Guid.NewGuid(), phase As Guid = Guid.NewGuid(), taskType As Guid = Guid.NewGuid(), parentCode As Guid = Guid.NewGuid(), childCode As Guid = Guid.NewGuid()
        Dim field As Guid = Guid.NewGuid(), folder As Guid = Guid.NewGuid()
        ' A temp root with Templates2015 under it holding Drawings; both path preferences point
        ' there and are written back in Finally.
        Dim root As String = IO.Path.Combine(IO.Path.GetTempPath(), "aoprj_" & Guid.NewGuid().ToString("N"))
        Dim templates As String = IO.Path.Combine(root, "Templates2015") ' the template location the Admin app saves
        IO.Directory.CreateDirectory(IO.Path.Combine(templates, "Drawings"))
        Dim docRoot As Object = _f.Scalar("SELECT doc_link_path_win FROM preferences"), templateRoot As Object = _f.Scalar("SELECT doc_storage_path_win FROM preferences")
        _f.Scalar("UPDATE preferences SET doc_link_path_win = @p0, doc_storage_path_win = @p1", root, templates)
        _f.Scalar("INSERT INTO contact (contact_id, contact_name, company_name) VALUES (@p0, 'Tess Template', 'Template Co')", client)
        _f.Scalar("INSERT INTO address (address_id, contact_id, billing_flag, tab_number, ol_client_id) VALUES (NEWID(), @p0, 1, 1, 1)", client)
        ' Template phase Permitting for new projects, with a task type and a 6-hour task under it.
        _f.Scalar("INSERT INTO pref_phases (pref_phase_id, description, pref_project_types_id, add_flag, active_flag, hourly_flag, sort_order, ol_client_id) VALUES (@p0, 'Permitting', @p1, 1, 1, 0, 1, 1)", phase, Guid.Parse(Billable))
        _f.Scalar("INSERT INTO pref_task_type (pref_task_type_id, description, pref_phase_id, ol_client_id) VALUES (@p0, 'Filings', @p1, 1)", taskType, phase)
        _f.Scalar("INSERT INTO pref_task (pref_task_id, description, pref_task_type_id, sort_order, budget_hours, ol_client_id) VALUES (NEWID(), 'File zoning variance', @p0, 1, 6, 1)", taskType)
        ' A parent job code at 110 and its child at 90, the child linked to the phase.
        _f.Scalar("INSERT INTO pref_job_codes (pref_job_code_id, description, bill_rate, cap_flag, active_flag, pref_project_types_id, add_flag, sort_order, ol_client_id) VALUES (@p0, 'Agency review', 110, 1, 1, @p1, 1, 1, 1)", parentCode, Guid.Parse(Billable))
        _f.Scalar("INSERT INTO pref_job_codes (pref_job_code_id, description, bill_rate, cap_flag, active_flag, pref_project_types_id, add_flag, sort_order, parent_id, ol_client_id) VALUES (@p0, 'Hearing prep', 90, 1, 1, @p1, 1, 2, @p2, 1)", childCode, Guid.Parse(Billable), parentCode)
        _f.Scalar("INSERT INTO pref_phases_job_codes (pref_phase_job_code_id, pref_phase_id, pref_job_code_id, ol_client_id) VALUES (NEWID(), @p0, @p1, 1)", phase, childCode)
        _f.Scalar("INSERT INTO pref_project_custom_field (pref_project_custom_field_id, field_name, flag_use, sort_order, ol_client_id) VALUES (@p0, 'Zoning district', 1, 1, 1)", field)
        ' A folder template Drawings, added to projects, at the template Drawings path in
        ' backslash form.
        _f.Scalar("INSERT INTO pref_document_template (pref_document_template_id, file_title, file_name, add_to_projects, file_unc_path, file_path_pc, clc_file_type_id, is_system_folder, create_date, modify_date, sort_order, ol_client_id) VALUES (@p0, 'Drawings', 'Drawings', 1, @p1, @p1, '00000016-0000-0000-0000-000000000000', 0, @p2, @p2, 1, 1)",
                  folder, IO.Path.Combine(templates, "Drawings").Replace("/", "\"), Date.Today)
        Try
            Dim b = New Browser(_f).Login("Admin", "Admin")
            Const page As String = "Project/ProjectAddNewProject.aspx?p_name=Project"
            b.Get(page)
            ' lnkfind first searches the contact list for the client.
            b.Post(page, "txtsearch=Tess Template", "__EVENTTARGET=lnkfind", "ptype=radBillable")
            Dim pick As String = Regex.Match(b.Html, "__doPostBack\(&#39;([^&]+)&#39;,&#39;&#39;\)"">Tess Template<").Groups(1).Value
            b.Post(page, "__EVENTTARGET=" & pick, "ptype=radBillable")
            b.Post(page, "ptype=radBillable", "Hidden_Contact_Id=" & client.ToString(), "txtprjNo=TP-301", "txtprjName=Variance Hall", "btnContClient=Continue")
            Dim project As Guid = CType(_f.Scalar("SELECT project_id FROM project WHERE project_number = 'TP-301'"), Guid)
            _projects.Add(project)
            ' The copied parent job code, flagged as having children.
            Dim parent As Object = _f.Scalar("SELECT project_job_code_id FROM project_job_code WHERE project_id = @p0 AND job_code_name = 'Agency review' AND node_has_children = 1", project)
            ' The child keeps its parent link and its rate of 90.
            Dim child As Object = _f.Scalar("SELECT project_job_code_id FROM project_job_code WHERE project_id = @p0 AND job_code_name = 'Hearing prep' AND parent_id = @p1 AND bill_rate = 90", project, parent)
            Assert.NotNull(child)
            ' The child's phase link is copied onto the project's phase.
            Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM project_phase_job_code l INNER JOIN project_phase p ON p.project_phase_id = l.project_phase_id WHERE p.project_id = @p0 AND l.project_job_code_id = @p1", project, child)))
            ' The task is copied as Pending with 6 budget hours, under its task type.
            Assert.Equal("Filings", _f.Scalar("SELECT tt.description FROM project_task t INNER JOIN project_task_type tt ON tt.project_task_type_id = t.project_task_type_id WHERE t.project_id = @p0 AND t.task = 'File zoning variance' AND t.status = 'Pending' AND t.budget_hours = 6", project))
            Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM project_custom_field WHERE project_id = @p0 AND pref_project_custom_field_id = @p1", project, field)))
            Dim made As String = CStr(_f.Scalar("SELECT d.file_unc_path FROM document d INNER JOIN document_project dp ON dp.document_id = d.document_id WHERE dp.project_id = @p0 AND d.pref_document_template_id = @p1 AND d.is_folder = 1", project, folder))
            ' The stored path is turned back to forward slashes before the disk is checked, so the
            ' check also works where / is the separator.
            Assert.True(IO.Directory.Exists(made.Replace("\", "/")), made)
        Finally
            _f.Scalar("UPDATE preferences SET doc_link_path_win = @p0, doc_storage_path_win = @p1", docRoot, templateRoot)
            _f.Scalar("DELETE FROM project_task_type WHERE pref_task_type_id = @p0", taskType)
            _f.Scalar("DELETE FROM project_task WHERE project_id IN (SELECT project_id FROM project WHERE project_number = 'TP-301')")
            _f.Scalar("DELETE FROM project_phase_job_code WHERE project_job_code_id IN (SELECT project_job_code_id FROM project_job_code WHERE pref_job_code_id = @p0)", childCode)
            _f.Scalar("DELETE FROM document WHERE pref_document_template_id = @p0", folder)
            _f.Scalar("DELETE FROM document_project WHERE project_id IN (SELECT project_id FROM project WHERE project_number = 'TP-301')")
            For Each table In {"pref_phases WHERE pref_phase_id", "pref_task_type WHERE pref_task_type_id", "pref_task WHERE pref_task_type_id", "pref_phases_job_codes WHERE pref_phase_id"}
                ' Each entry is a table and key column; pref_task and pref_task_type are keyed by
                ' taskType, pref_phases and pref_phases_job_codes by phase.
                _f.Scalar("DELETE FROM " & table & " = @p0", If(table.StartsWith("pref_task WHERE"), taskType, If(table.StartsWith("pref_task_type"), taskType, phase)))
            Next
            _f.Scalar("DELETE FROM pref_job_codes WHERE pref_job_code_id IN (@p0, @p1)", parentCode, childCode)
            _f.Scalar("DELETE FROM pref_project_custom_field WHERE pref_project_custom_field_id = @p0", field)
            _f.Scalar("DELETE FROM pref_document_template WHERE pref_document_template_id = @p0", folder)
            _f.Scalar("DELETE FROM address WHERE contact_id = @p0", client)
            _f.Scalar("DELETE FROM contact WHERE contact_id = @p0", client)
            ' Deletes the temp root with Templates2015 and anything made under it.
            IO.Directory.Delete(root, True)
        End Try
    End Sub

    <Fact>
    Public Sub ProjectInfo_UseBillingClient_CopiesTheClientsBillingAddress()
        Dim project As Guid = NewProject("BC-1001", "Chandlery")
        Dim client As Guid = Guid.NewGuid()
        _f.Scalar("INSERT INTO contact (contact_id, contact_name, ol_client_id) VALUES (@p0, 'Ada Billing', 1)", client)
        _f.Scalar("INSERT INTO address (address_id, contact_id, billing_flag, tab_number, address1, city, zip, ol_client_id) VALUES (NEWID(), @p0, 1, 1, '12 Quay St', 'Bath', '04530', 1)", client)
        _f.Scalar("UPDATE project SET contact_id = @p0 WHERE project_id = @p1", client, project)
        ' An existing project address that the button must overwrite.
        _f.Scalar("INSERT INTO project_address (project_address_id, project_id, project_address1) VALUES (NEWID(), @p0, 'old')", project)
        Try
            Dim b = Open(project)
            b.Get("Project/ProjectDetails.aspx")
            b.Post("Project/ProjectDetails.aspx", "btnUseBillingClient=Use", "ptype=radBillable", "service=radBasic")
            ' The whole billing address was copied: street, city and zip.
            Assert.Equal("Bath", _f.Scalar("SELECT project_city FROM project_address WHERE project_id = @p0 AND project_address1 = '12 Quay St' AND project_zip = '04530'", project))
        Finally
            _f.Scalar("DELETE FROM project_address WHERE project_id = @p0", project)
            _f.Scalar("DELETE FROM address WHERE contact_id = @p0", client)
            _f.Scalar("DELETE FROM contact WHERE contact_id = @p0", client)
        End Try
    End Sub

    <Fact>
    Public Sub ProjectInfo_PhaseMoveUp_SwapsThePhaseWithTheOneAbove()
        Dim project As Guid = NewProject("MO-1001", "Sail Loft Annex")
        Dim first As Guid = Guid.NewGuid(), second As Guid = Guid.NewGuid()
        ' Survey has sort order 1 and, in the next insert, Demolition has 2.
        _f.Scalar("INSERT INTO project_phase (project_phase_id, project_id, phase_name, flag_active, sort_order, ol_client_id) VALUES (@p0, @p1, 'Survey', 1, 1, 1)", first, project)
        _f.Scalar("INSERT INTO project_phase (project_phase_id, project_id, phase_name, flag_active, sort_order, ol_client_id) VALUES (@p0, @p1, 'Demolition', 1, 2, 1)", second, project)
        Dim b = Open(project)
        Const page As String = "Project/ProjectDetails.aspx"
        b.Get(page)
        ' Takes the postback argument of the tree node whose text is Demolition.
        Dim pick As String = Regex.Match(b.Html, "__doPostBack\(&#39;treeviewPhases&#39;,&#39;([^&]+)&#39;\)""[^>]*>Demolition<").Groups(1).Value
        ' The node is selected first; move up acts on the selected phase.
        b.Post(page, "__EVENTTARGET=treeviewPhases", "__EVENTARGUMENT=" & pick, "ptype=radBillable", "service=radBasic")
        b.Post(page, "__EVENTTARGET=lnkPhaseMoveup", "ptype=radBillable", "service=radBasic")
        Assert.Equal(1, CInt(_f.Scalar("SELECT sort_order FROM project_phase WHERE project_phase_id = @p0", second)))
        ' The two sort orders are swapped.
        Assert.Equal(2, CInt(_f.Scalar("SELECT sort_order FROM project_phase WHERE project_phase_id = @p0", first)))
    End Sub

    <Fact>
    Public Sub ProjectInfo_PhaseSave_StoresTheTypedDates()
        Dim project As Guid = NewProject("PD-1001", "Dock House")
        Dim phase As Guid = Guid.NewGuid()
        _f.Scalar("INSERT INTO project_phase (project_phase_id, project_id, phase_name, flag_active, sort_order, ol_client_id) VALUES (@p0, @p1, 'Survey', 1, 1, 1)", phase, project)
        Dim b = Open(project)
        Const page As String = "Project/ProjectDetails.aspx"
        b.Get(page)
        ' Takes the postback argument of the Survey node, posted next to select the phase.
        Dim pick As String = Regex.Match(b.Html, "__doPostBack\(&#39;treeviewPhases&#39;,&#39;([^&]+)&#39;\)""[^>]*>Survey<").Groups(1).Value
        b.Post(page, "__EVENTTARGET=treeviewPhases", "__EVENTARGUMENT=" & pick, "ptype=radBillable", "service=radBasic")
        ' Dates are typed month first.
        b.Submit(page, "txtStartDate=04/06/2026", "txtEndDate=09/25/2026", "imgbtnSavePhases.x=1", "imgbtnSavePhases.y=1")
        ' Both dates are formatted as yyyy-MM-dd and compared as one string, so any time part is
        ' ignored.
        Assert.Equal("2026-04-06 2026-09-25", String.Format("{0:yyyy-MM-dd} {1:yyyy-MM-dd}",
                     _f.Scalar("SELECT start_date FROM project_phase WHERE project_phase_id = @p0", phase), _f.Scalar("SELECT end_date FROM project_phase WHERE project_phase_id = @p0", phase)))
    End Sub
End Class
