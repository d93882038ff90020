Imports System.Text.RegularExpressions

''' <summary>
''' The pages' client scripts over HTTP: the startup scripts a page registers run as one valid block
''' with the shared script file, and the fields the pages' scripts fill (a contact's name, a slip's
''' rate and its id for an edit) are saved as the code reads them.
''' </summary>
<Collection("WebApp")>
Public Class ClientScriptsTests
    ''' <summary>
    ''' The WebApp collection's shared fixture; the constructor seeds the data through it.
    ''' </summary>
    Private ReadOnly _f As WebAppFixture

    ''' <summary>
    ''' Shared fields get their ids once for the whole run, but xunit runs the constructor before
    ''' each test. The NOT EXISTS guards below therefore insert only the first time, and later tests
    ''' find the same rows.
    ''' </summary>
    Private Shared ReadOnly Dock As Guid = Guid.NewGuid(), DockPhase As Guid = Guid.NewGuid(), DockJobCode As Guid = Guid.NewGuid()

    Public Sub New(f As WebAppFixture)
        _f = f
        ' The Admin user's HR record and a project it works on, with a phase and a job code billed at 135.
        _f.Scalar("INSERT INTO user_hr (user_hr_id, user_id, cost_rate, bill_rate, ol_client_id) SELECT NEWID(), @p0, 40, 100, 1 WHERE NOT EXISTS (SELECT 1 FROM user_hr WHERE user_id = @p0)", f.AdminID)
        ' Points the user at its HR record. ISNULL fills the user's name only when it is NULL, so
        ' a name already set is kept.
        _f.Scalar("UPDATE user_table SET user_hr_id = (SELECT user_hr_id FROM user_hr WHERE user_id = @p0), clc_user_name = ISNULL(clc_user_name, 'Admin') WHERE user_id = @p0", f.AdminID)
        _f.Scalar("INSERT INTO project (project_id, project_number, project_name, status, ol_client_id) SELECT @p0, 'CS-3001', 'Dock House', 'Active', 1 WHERE NOT EXISTS (SELECT 1 FROM project WHERE project_id = @p0)", Dock)
        ' The guard checks only the project, so the Dock project gets a member row once.
        _f.Scalar("INSERT INTO project_member (project_member_id, project_id, user_id, flag_active, ol_client_id) SELECT NEWID(), @p0, @p1, 1, 1 WHERE NOT EXISTS (SELECT 1 FROM project_member WHERE project_id = @p0)", Dock, f.AdminID)
        _f.Scalar("INSERT INTO project_phase (project_phase_id, project_id, phase_name, flag_active, ol_client_id) SELECT @p0, @p1, 'Survey', 1, 1 WHERE NOT EXISTS (SELECT 1 FROM project_phase WHERE project_phase_id = @p0)", DockPhase, Dock)
        ' The seeded job code bills at 135; the slip test expects the rate lookup to return this
        ' value.
        _f.Scalar("INSERT INTO project_job_code (project_job_code_id, project_id, job_code_name, bill_rate, flag_active, ol_client_id) SELECT @p0, @p1, 'Measuring', 135, 1, 1 WHERE NOT EXISTS (SELECT 1 FROM project_job_code WHERE project_job_code_id = @p0)", DockJobCode, Dock)
        ' Ties the job code to the phase; the guard checks only the phase.
        _f.Scalar("INSERT INTO project_phase_job_code (project_phase_job_code_id, project_phase_id, project_job_code_id, ol_client_id) SELECT NEWID(), @p0, @p1, 1 WHERE NOT EXISTS (SELECT 1 FROM project_phase_job_code WHERE project_phase_id = @p0)", DockPhase, DockJobCode)
    End Sub

    Private Function Start() As Browser
        ' Each test starts from a new login, on the dashboard, with a session of its own.
        Return New Browser(_f).Login("Admin", "Admin", NameOf(ClientScriptsTests)).Get("Main/Dashboard.aspx")
    End Function

    <Fact>
    Public Sub ContactList_StartupScripts_AreOneValidBlockWithTheSharedScript()
        Dim b = Start().Get("Contact/ContactList.aspx?Page=Contact")
        ' Among the inline CDATA script blocks, Single picks the one that holds
        ' Sys.Application.initialize(), which is the block of startup scripts. Single throws if
        ' there is no such block or more than one.
        Dim block As String = Regex.Matches(b.Html, "<script type=""text/javascript"">//<!\[CDATA\[(.*?)//\]\]></script>", RegexOptions.Singleline).
            Cast(Of Match)().Select(Function(m) m.Groups(1).Value).Single(Function(s) s.Contains("Sys.Application.initialize();"))
        ' Each registered script ends its statement on its own line, so the block parses and runs.
        Dim statements = block.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Select(Function(l) l.Trim()).Where(Function(l) l <> "").ToList()
        ' The grid's total call must stand alone on a line, with any record count and 25 as its
        ' third argument.
        Assert.Contains(statements, Function(l) Regex.IsMatch(l, "^gf_SetGridTotalRecords\('gridContacts', \d+, 25\);$"))
        ' Every remaining line must end with a semicolon, so two registered scripts never run
        ' together as one statement.
        Assert.All(statements, Sub(l) Assert.EndsWith(";", l))
        ' The function it calls comes from the shared file the page links.
        Dim src As String = Regex.Match(b.Html, "<script type=""text/javascript"" src=""\.\./([^""]+)""></script>").Groups(1).Value
        ' The script file is fetched by a new Browser that has not logged in.
        Assert.Contains("function gf_SetGridTotalRecords(", New Browser(_f).Get(src).Html)
    End Sub

    <Fact>
    Public Sub WorkGroupSecurity_RowHandlers_AreDefinedByThePageOrItsSharedScript()
        Dim b = Start().Get("Preference/WorkGroupSecurity.aspx")
        ' The default box and the name box mark their row; the row's marker is a hidden field beside them.
        Dim row As String = Regex.Match(b.Html, "<tr>(?:(?!</tr>).)*chkDefault(?:(?!</tr>).)*</tr>", RegexOptions.Singleline).Value
        Assert.Matches("<input type=""hidden"" id=""gridGroup_ctl\d+_hdnRowChanged_\d+""", row)
        ' Joins the row's name-box and default-box tags into one string.
        Dim boxes As String = String.Concat(Regex.Matches(row, "<input[^>]*_(?:txtname|chkDefault)_[^>]*>").Cast(Of Match)().Select(Function(m) m.Value))
        ' Every name followed by "(" inside an on… attribute of those tags counts as a function
        ' called. Duplicates are dropped.
        Dim called = Regex.Matches(boxes, "\son\w+=""([^""]*)""").Cast(Of Match)().SelectMany(Function(m) Regex.Matches(m.Groups(1).Value, "(\w+)\(").Cast(Of Match)()).
            Select(Function(m) m.Groups(1).Value).Distinct().ToList()
        ' Sorted so the comparison does not depend on attribute order: the boxes call exactly
        ' these two handlers.
        Assert.Equal({"fnCheckUnCheck", "fpSetRowChangedState"}, called.OrderBy(Function(n) n))
        ' The page itself plus the text of every script file it links, each file fetched without a
        ' login.
        Dim scripts As String = b.Html & String.Concat(Regex.Matches(b.Html, "<script type=""text/javascript"" src=""\.\./([^""]+)""></script>").Cast(Of Match)().
            Select(Function(m) New Browser(_f).Get(m.Groups(1).Value).Html))
        ' Each called function must be defined somewhere in that text.
        Assert.All(called, Sub(n) Assert.Contains("function " & n & "(", scripts))
    End Sub

    <Fact>
    Public Sub ContactEdit_EditedContact_KeepsTheNameTheScriptFormatted()
        Dim b = Start()
        b.Get("Contact/ContactEdit.aspx?Page=Contact")
        ' What ContactEdit's script posts: the name parts first|middle|last and the formatted name.
        b.Post("Contact/ContactEdit.aspx?Page=Contact", "__EVENTTARGET=lnk_save", "txt_name=Rita Stone", "chkActive=on",
               "txt_firstname=Rita", "txt_lastname=Stone", "hdnClc_Name_Display=Rita||Stone", "hdnFormatedName=Rita Stone", "hdnSelectedTab=#t1")
        Assert.Contains("Contact saved successfully.", b.Html)
        ' The new contact is found by its name.
        Dim id = _f.Scalar("SELECT contact_id FROM contact WHERE contact_name = 'Rita Stone'").ToString()
        b.Get("Contact/ContactEdit.aspx?Page=Contact&ContactId=" & id)
        ' Saving again by id, now with a job title, updates the same contact.
        b.Post("Contact/ContactEdit.aspx?Page=Contact&ContactId=" & id, "__EVENTTARGET=lnk_save", "txt_name=Rita Stone", "txt_title=Surveyor",
               "chkActive=on", "txt_firstname=Rita", "txt_lastname=Stone", "hdnClc_Name_Display=Rita||Stone", "hdnFormatedName=Rita Stone", "hdnSelectedTab=#t1")
        Assert.Contains("Contact updated successfully.", b.Html)
        ' In SQL Server, + gives NULL if any part is NULL, so every column must hold a value. The
        ' expected text is the title, first name, last name and display name joined by '|'.
        Assert.Equal("Surveyor|Rita|Stone|Rita Stone", _f.Scalar("SELECT job_title + '|' + first_name + '|' + last_name + '|' + clc_contact_name_display FROM contact WHERE contact_id = @p0", New Guid(id)))
    End Sub

    <Fact>
    Public Sub SlipDetail_JobCodesRate_IsTheRateTheSlipIsSavedAt()
        Dim b = Start()
        ' TEDetail is opened only after the time and expense host page.
        b.Get("TimeExpense/TimeAndExpense.aspx?Page=Time&destinationpage=TEDetail")
        b.Get("TimeExpense/TEDetail.aspx")
        ' The rate the page's script asks for when a job code is picked.
        Dim rate As String = Regex.Match(b.Get($"AOAjax.ashx?CustomCall=getRateTax&RateType=JobCode&userID={_f.AdminID}&job_code_id={DockJobCode}").Html, """billRate"":""([^""]*)""").Groups(1).Value
        ' CDec reads the answer in the current culture; it must equal the job code's seeded rate
        ' of 135.
        Assert.Equal(135D, CDec(rate))
        b.Get("TimeExpense/TEDetail.aspx")
        ' Hidden fields carry the ids the pickers would set, and the text boxes carry the names.
        ' The date is today in MM/dd/yyyy under the invariant culture, so its separator is always
        ' '/'.
        b.Post("TimeExpense/TEDetail.aspx", "SlipType=optTime", "HiddenEmpName=" & _f.AdminID.ToString(), "txtEmpName=Admin",
               "HiddenProjectName=" & Dock.ToString(), "txtProjectName=Dock House", "HiddenPhaseName=" & DockPhase.ToString(),
               "txtPhaseName=Survey", "HiddenJobCodeName=" & DockJobCode.ToString(), "txtJobCodeName=Measuring",
               "txtDate=" & Date.Today.ToString("MM/dd/yyyy", Globalization.CultureInfo.InvariantCulture), "txtHours=2", "txtRate=" & rate,
               "ddRateType=1", "ddChargeStatus=1", "txtDescription=Measured the dock", "saveBtn=Save")
        Assert.Contains("Slip Saved Successfully.", b.Html)
        ' Two hours at 135 make a total of 270. Both values are cast to INT and then to text, so
        ' the comparison is exact.
        Assert.Equal("135|270", _f.Scalar("SELECT CAST(CAST(bill_rate AS INT) AS VARCHAR) + '|' + CAST(CAST(total AS INT) AS VARCHAR) FROM time_expense WHERE description = 'Measured the dock'"))
    End Sub

    <Fact>
    Public Sub Timesheet_EditOfAListedSlip_UpdatesThatSlip()
        Dim b = Start()
        b.Get("TimeExpense/Time.aspx")
        Dim day As String = Date.Today.ToString("MM/dd/yyyy", Globalization.CultureInfo.InvariantCulture)
        ' The fields both posts share: the entry line's day, project, phase, job code, description
        ' and charge box.
        Dim entry = {"txtSlipDateheader=" & day, "txtProjectHeader=Dock House", "gridTE_HiddenProjectHeader=" & Dock.ToString(),
                     "txtPhaseHeader=Survey", "gridTE_HiddenPhaseHeader=" & DockPhase.ToString(), "txtJobCodeHeader=Measuring",
                     "gridTE_HiddenJobCodeHeader=" & DockJobCode.ToString(), "txtDescriptionHeader=Dock soundings", "chkChargeHeader=on"}
        ' btnNew.x and btnNew.y are what a browser posts when an image button named btnNew is
        ' clicked. The NEW update type saves a new slip of 1 hour.
        b.Post("TimeExpense/Time.aspx", entry.Concat({"HiddenTE_UpdateType=NEW", "txtHoursHeader=1", "btnNew.x=3", "btnNew.y=3"}).ToArray())
        Assert.Contains("Time Slip Saved Successfully.", b.Html)
        Dim id As Guid = CType(_f.Scalar("SELECT time_expense_id FROM time_expense WHERE description = 'Dock soundings'"), Guid)
        ' The saved slip's id appears as a value in the returned page.
        Assert.Contains("value=""" & id.ToString() & """", b.Html)
        ' The row's Edit puts the slip in the entry line: its id and the update type go with Save.
        b.Post("TimeExpense/Time.aspx", entry.Concat({"Hidden_TEID=" & id.ToString(), "HiddenTE_UpdateType=EDIT", "hdnOldPhaseID=" & DockPhase.ToString(), "txtHoursHeader=3", "btnNew.x=3", "btnNew.y=3"}).ToArray())
        ' One row with 3 hours: the edit changed the first slip instead of saving a second one.
        Assert.Equal("1|3", _f.Scalar("SELECT CAST(COUNT(*) AS VARCHAR) + '|' + CAST(CAST(MAX(hours) AS INT) AS VARCHAR) FROM time_expense WHERE description = 'Dock soundings'"))
    End Sub
End Class
