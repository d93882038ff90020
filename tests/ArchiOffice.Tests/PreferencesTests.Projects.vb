Imports System.Text.RegularExpressions

''' <summary>
''' The project preferences pages (Roles, SF330, Submittals, Tasks, Teams, Phases and Job Codes,
''' Miscellaneous): what each adds is saved and offered where the program uses it.
''' </summary>
Partial Public Class PreferencesTests

    ''' <summary>A value-list page: the list picked, Add, then the new row's text boxes filled (control id=value) and Save.</summary>
    Private Function AddListRow(ByVal page As String, ByVal grid As String, ByVal list As String, ParamArray values As String()) As Browser
        ' The page is opened as Admin; the three steps that follow all post back to this same page
        ' address.
        Dim b = OpenAs("Admin", "Admin", page)
        ' The list is picked with an autopostback (__EVENTTARGET=ddList) before Add. The tests
        ' then look the saved row up by that list's vl_id, so a row saved under another list would
        ' not be found.
        Ok(b.Submit(page, "ddList=" & list, "__EVENTTARGET=ddList"))
        ' An image button is posted as its name with .x and .y click coordinates. Both are sent so
        ' the page sees btnAddRecord as clicked and renders an empty row.
        Ok(b.Submit(page, "btnAddRecord.x=1", "btnAddRecord.y=1"))
        ' The full name of the empty row's description box; the other field names in the row are
        ' built from it by swapping the control id.
        Dim field = EmptyRowField(b, grid, "txtDescription")
        ' The row is flagged with hdnRowChanged=RowChanged and the post is aimed at lnkSave. The
        ' caller's values are added after these.
        Dim posted As New List(Of String) From {field.Replace("txtDescription", "hdnRowChanged") & "=RowChanged", "__EVENTTARGET=lnkSave"}
        ' Each value is split at its first '=': the part before it replaces txtDescription in the
        ' row's field name, and the rest, '=' included, is kept. With a field named
        ' gridSF330$ctl05$txtDescription, "txtCode=C08" becomes gridSF330$ctl05$txtCode=C08. A
        ' value with no '=' makes IndexOf return -1, and Substring(0, -1) then throws
        ' ArgumentOutOfRangeException.
        posted.AddRange(values.Select(Function(v) field.Replace("txtDescription", v.Substring(0, v.IndexOf("="c))) & v.Substring(v.IndexOf("="c))))
        ' The browser is returned holding the page as rendered after the save, so callers can
        ' assert on its HTML or post again from it.
        Return Ok(b.Submit(page, posted.ToArray()))
    End Function

    ''' <summary>A billable project with Admin on its team, opened in the project tab host (the session's project).</summary>
    Private Function OpenNewProject(ByVal b As Browser, ByVal number As String, ByVal name As String) As Guid
        ' The id is made here, not by the database, so it can be used in both inserts and
        ' returned.
        Dim id As Guid = Guid.NewGuid()
        ' The project row is written straight to the table as Active and billable, with the fixed
        ' project type id that the Tasks and Phases tests also use.
        _f.Scalar("INSERT INTO project (project_id, project_number, project_name, status, flag_billable, project_type_display, project_type_id, ol_client_id) VALUES (@p0, @p1, @p2, 'Active', 1, 'Billable', '00000001-0000-0000-0000-000000000000', 1)", id, number, name)
        ' A project_member row ties the Admin user to the new project, which the summary above
        ' calls Admin on its team.
        _f.Scalar("INSERT INTO project_member (project_member_id, project_id, user_id, flag_active, ol_client_id) VALUES (NEWID(), @p0, @p1, 1, 1)", id, _f.AdminID)
        ' Opening the detail view with pid gives the session this project. That is why callers can
        ' then get Project/ProjectGeneral.aspx, ProjectDetails.aspx or ProjectCheckLists.aspx with
        ' no project id.
        Ok(b.Get("Project/ProjectDetailView.aspx?pid=" & id.ToString() & "&Page=Project"))
        Return id
    End Function

    ''' <summary>The postback argument of a tree node's link, found by the node's text.</summary>
    Private Shared Function NodeArgument(ByVal b As Browser, ByVal tree As String, ByVal text As String) As String
        ' The link is matched in its HTML-encoded form: &#39; stands for each quote of
        ' __doPostBack('tree','argument'). The argument is captured up to the next '&', and the
        ' link's text must follow '">' exactly. Only the text is regex-escaped, so tree must hold
        ' no regex metacharacters. With no match, Groups(1).Value is an empty string.
        Return Regex.Match(b.Html, "__doPostBack\(&#39;" & tree & "&#39;,&#39;([^&]+)&#39;\)"">" & Regex.Escape(text) & "<").Groups(1).Value
    End Function

    ''' <summary>A new billable project made on the new-project page for a new client (one with a billing address); returns it.</summary>
    Private Function AddNewProject(ByVal b As Browser, ByVal number As String, ByVal name As String) As Guid
        ' Called before the new-project page is used.
        SeedSetupValues()
        ' A fresh client row is made for each call, so the client link on the page is unique to
        ' the project name.
        Dim client As Guid = Guid.NewGuid()
        ' The contact name "Client of " & name is the text the next regex looks for on the page.
        _f.Scalar("INSERT INTO contact (contact_id, contact_name, company_name) VALUES (@p0, @p1, 'Client Inc')", client, "Client of " & name)
        ' The client gets an address with billing_flag 1, which the summary gives as the reason
        ' this client can be used.
        _f.Scalar("INSERT INTO address (address_id, contact_id, billing_flag, tab_number, ol_client_id) VALUES (NEWID(), @p0, 1, 1, 1)", client)
        ' The same add address is used for the get and both posts.
        Const add As String = "Project/ProjectAddNewProject.aspx?p_name=Project"
        ' The first get loads the page so its HTML holds the client links.
        b.Get(add)
        ' The client is chosen by firing its link. The link's postback target is read from the
        ' page, and the link has an empty argument (&#39;&#39;). Billable is posted along with it,
        ' and the name is put into the pattern unescaped.
        b.Post(add, "__EVENTTARGET=" & Regex.Match(b.Html, "__doPostBack\(&#39;([^&]+)&#39;,&#39;&#39;\)"">Client of " & name & "<").Groups(1).Value, "ptype=radBillable")
        ' The second post carries the chosen contact in Hidden_Contact_Id, the number and name,
        ' and the Continue button.
        b.Post(add, "ptype=radBillable", "Hidden_Contact_Id=" & client.ToString(), "txtprjNo=" & number, "txtprjName=" & name, "btnContClient=Continue")
        ' The page returns no id, so the new project is found by the number and name it was given.
        ' The tests pass a different number for each project.
        Return CType(_f.Scalar("SELECT project_id FROM project WHERE project_number = @p0 AND project_name = @p1", number, name), Guid)
    End Function

    <Fact>
    Public Sub ProjectRoles_ANewTeamRole_IsOfferedOnTheTimeSlip()
        ' List "4" is the same vl_id under which AddTeam inserts its role rows.
        Dim b = AddListRow("Preference/ProjectRoles.aspx", "gridRoles", "4", "txtDescription=Site Architect")
        ' The saved row is looked up by list and text. Its id is then the value the time slip's
        ' option must carry.
        Dim id = _f.Scalar("SELECT vl_values_id FROM value_lists_values WHERE vl_id = 4 AND description = 'Site Architect'")
        Assert.NotNull(id)
        ' The grid shows the new role in a text box after the save.
        Assert.Contains("value=""Site Architect""", b.Html)

        ' The time page is entered through TimeAndExpense.aspx with destinationpage=TEDetail
        ' before TEDetail.aspx itself is fetched.
        b.Get("TimeExpense/TimeAndExpense.aspx?Page=Time&destinationpage=TEDetail")
        b.Get("TimeExpense/TEDetail.aspx")
        ' The id object is formatted into the string here. Assert.Contains is ordinal and
        ' case-sensitive, so the option's value must be written the same way.
        Assert.Contains($"<option value=""{id}"">Site Architect</option>", b.Html)
    End Sub

    <Fact>
    Public Sub ProjectRoles_ARoleAlreadyInTheList_IsRefused()
        ' The first add succeeds; the second, with the same text in the same list, is the one
        ' under test.
        AddListRow("Preference/ProjectRoles.aspx", "gridRoles", "5", "txtDescription=Owner's Rep")
        Dim b = AddListRow("Preference/ProjectRoles.aspx", "gridRoles", "5", "txtDescription=Owner's Rep")
        ' The refusal comes back as a script alert in the page.
        Assert.Contains("alert('Project role already exists!');", b.Html)
        ' The SQL literal doubles the apostrophe of "Owner's Rep". The count of 1 shows the second
        ' save wrote nothing.
        Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM value_lists_values WHERE vl_id = 5 AND description = 'Owner''s Rep'")))
    End Sub

    <Fact>
    Public Sub ProjectRoles_ARoleDeleted_IsNoLongerOffered()
        Dim b = AddListRow("Preference/ProjectRoles.aspx", "gridRoles", "4", "txtDescription=Night Watch")
        ' The id is read as a string because it goes into the regex below.
        Dim id As String = _f.Scalar("SELECT vl_values_id FROM value_lists_values WHERE vl_id = 4 AND description = 'Night Watch'").ToString()
        ' (?i) allows the id to appear in any case in the grid cell. Singleline lets .*? cross
        ' lines, and because .*? is lazy the capture is the first Delete link after that cell, in
        ' the same row. The link's control name, gridRoles$ctlNN$ctlNN, is what __EVENTTARGET must
        ' name.
        Dim delete = Regex.Match(b.Html, "(?i)" & id & "</td>.*?__doPostBack\(&#39;(gridRoles\$ctl\d+\$ctl\d+)&#39;,&#39;&#39;\)"">Delete<", RegexOptions.Singleline).Groups(1).Value
        Ok(b.Submit("Preference/ProjectRoles.aspx", "__EVENTTARGET=" & delete))
        ' The count is over all lists, not only list 4.
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM value_lists_values WHERE description = 'Night Watch'")))
        ' Neither a cell nor a box in the re-rendered page may still carry the text.
        Assert.DoesNotContain("Night Watch", b.Html)
    End Sub

    <Fact>
    Public Sub ProjectRoles_TheRoleHeaderClickedTwice_SortsDescending()
        ' Two roles whose names sort far apart: "Aft" first and "Zone" last in ascending order.
        AddListRow("Preference/ProjectRoles.aspx", "gridRoles", "4", "txtDescription=Aft Rigger")
        Dim b = AddListRow("Preference/ProjectRoles.aspx", "gridRoles", "4", "txtDescription=Zone Warden")
        For i = 1 To 2
            ' The header link is found again on each pass because every click re-renders the page.
            ' The first click sorts one way and the second reverses it.
            Ok(b.Submit("Preference/ProjectRoles.aspx", "__EVENTTARGET=" & Regex.Match(b.Html, "__doPostBack\(&#39;(gridRoles\$ctl\d+\$ctl\d+)&#39;,&#39;&#39;\)"">Role<").Groups(1).Value))
        Next
        ' After two clicks, Zone Warden's box must come earlier in the HTML than Aft Rigger's.
        Assert.True(b.Html.IndexOf("value=""Zone Warden""") < b.Html.IndexOf("value=""Aft Rigger"""))
    End Sub

    <Fact>
    Public Sub ProjectSF330_ANewFunctionCode_IsAddedToAProjectWithItsCode()
        ' The SF330 rows take a code as well as a description; both go through AddListRow's
        ' field-name swap.
        Dim b = AddListRow("Preference/ProjectSF330.aspx", "gridSF330", "15", "txtCode=C08", "txtDescription=Harbor Design")
        ' Code, description and list must all match for the row to count as saved.
        Dim id = _f.Scalar("SELECT vl_values_id FROM value_lists_values WHERE vl_id = 15 AND code = 'C08' AND description = 'Harbor Design'")
        Assert.NotNull(id)

        ' The project becomes the session's project, so ProjectGeneral.aspx below opens it with no
        ' id.
        OpenNewProject(b, "SF-1001", "Pier Shed")
        Const page As String = "Project/ProjectGeneral.aspx"
        Ok(b.Get(page))
        ' The footer row's name prefix, gridFunctionCodes$ctlNN, is read from its
        ' HiddenFooterDescription field so the insert link can be named from it.
        Dim footer = Regex.Match(b.Html, "name=""(gridFunctionCodes\$ctl\d+)\$HiddenFooterDescription""").Groups(1).Value
        ' The function code's vl_values_id goes in the footer's hidden field, and the footer's
        ' lnkInsert fires the insert. perf=radioAccured is posted with the form under that name.
        Ok(b.Submit(page, footer & "$HiddenFooterDescription=" & id.ToString(), "__EVENTTARGET=" & footer & "$lnkInsert", "perf=radioAccured"))
        ' The added row shows as "code: description", here "C08: Harbor Design".
        Assert.Contains("value=""C08: Harbor Design""", b.Html)
    End Sub

    <Fact>
    Public Sub ProjectSubmittals_ANewSubmittalType_IsOfferedOnTheSubmittal()
        ' Submittal types are list "12".
        Dim b = AddListRow("Preference/ProjectSubmittals.aspx", "gridSubmittals", "12", "txtDescription=Mockups")
        Dim id = _f.Scalar("SELECT vl_values_id FROM value_lists_values WHERE vl_id = 12 AND description = 'Mockups'")
        Assert.NotNull(id)

        Dim project = OpenNewProject(b, "SU-2001", "Net Loft")
        ' The submittal page is given the project id in its query, along with the Page and LogPage
        ' values.
        Ok(b.Get("Project/ProjectSubmittalDetailview.aspx?Page=Project&LogPage=Project&Project_ID=" & project.ToString()))
        Assert.Contains($"<option value=""{id}"">Mockups</option>", b.Html)
    End Sub

    <Fact>
    Public Sub ProjectSubmittals_ANewStatus_IsOfferedAsTheSubmittalsStatus()
        ' The status list's vl_id is not fixed here; it is read from the list drop-down on the
        ' page.
        Dim b = OpenAs("Admin", "Admin", "Preference/ProjectSubmittals.aspx")
        ' The option whose text is "Submittal Status" gives the number. If it is missing, list is
        ' an empty string.
        Dim list = Regex.Match(b.Html, "<option value=""(\d+)"">Submittal Status</option>").Groups(1).Value
        b = AddListRow("Preference/ProjectSubmittals.aspx", "gridSubmittals", list, "txtDescription=Held for review")
        ' The lookup is by text alone, with no list filter.
        Dim id = _f.Scalar("SELECT vl_values_id FROM value_lists_values WHERE description = 'Held for review'")

        Dim project = OpenNewProject(b, "SU-3001", "Sail Shed")
        Ok(b.Get("Project/ProjectSubmittalDetailview.aspx?Page=Project&LogPage=Project&Project_ID=" & project.ToString()))
        ' The option is searched for only inside the ddlStatus select, which Singleline lets the
        ' regex match across lines. A match elsewhere on the page would not pass.
        Assert.Contains($"<option value=""{id}"">Held for review</option>", Regex.Match(b.Html, "<select name=""ddlStatus"".*?</select>", RegexOptions.Singleline).Value)
    End Sub

    <Fact>
    Public Sub ProjectSubmittals_The2004CsiFormat_IsSavedWithItsCodes()
        Const page As String = "Preference/ProjectSubmittals.aspx"
        Dim b = OpenAs("Admin", "Admin", page)
        Try
            ' Choosing the 2004 radio posts back at once (__EVENTTARGET=opt2004). The row added
            ' next is therefore made under that format.
            Ok(b.Submit(page, "csiFormat=opt2004", "__EVENTTARGET=opt2004"))
            Ok(b.Submit(page, "btnAddRecord.x=1", "btnAddRecord.y=1"))
            Dim field = EmptyRowField(b, "gridSubmittals", "txtDescription")
            ' Description, a code in the "09 91 23" form, and the row-changed flag are posted to
            ' the new row in one save.
            Ok(b.Submit(page, field & "=Interior Painting", field.Replace("txtDescription", "txtCode") & "=09 91 23", field.Replace("txtDescription", "hdnRowChanged") & "=RowChanged", "__EVENTTARGET=lnkSave"))
            ' flag_csi_format becomes 1 when the 2004 format is saved.
            Assert.Equal(1, CInt(_f.Scalar("SELECT flag_csi_format FROM preferences")))
            ' The new code is stored under vl_id 26.
            Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM value_lists_values WHERE vl_id = 26 AND code = '09 91 23' AND description = 'Interior Painting'")))

            ' A fresh get shows what was stored rather than what the postback kept.
            b.Get(page)
            ' The 2004 radio comes back checked, and the code is shown in the grid.
            Assert.Matches("id=""opt2004""[^>]*checked=""checked""", b.Html)
            Assert.Contains("value=""09 91 23""", b.Html)
        Finally ' the 1995 format again, as a new company has it
            ' Runs even if an assertion above fails, so later tests start in the 1995 format.
            _f.Scalar("UPDATE preferences SET flag_csi_format = 0")
        End Try
    End Sub

    ''' <summary>
    ''' ProjectTeams: a new active team named, selected, and a new member row given a user (as the
    ''' look-up list sets it), a role of that name, the rate and Active; the page is left on the team.
    ''' </summary>
    Private Function AddTeam(ByVal name As String, ByVal login As String, ByVal userName As String, ByVal roleName As String, ByVal rate As String, ByRef team As String, ByRef mate As Guid) As Browser
        ' The role is inserted straight into list 4 so it can be posted by id into HiddenRole.
        Dim role As Guid = Guid.NewGuid()
        ' mate is a ByRef output, set before the insert so the caller gets the user's id.
        mate = Guid.NewGuid()
        ' The user is made active with the given login and display name. The display name is what
        ' the member row later shows.
        _f.Scalar("INSERT INTO user_table (user_id, user_logon, clc_user_name, is_active, status, ol_client_id) VALUES (@p0, @p1, @p2, 1, 'Active', 1)", mate, login, userName)
        _f.Scalar("INSERT INTO value_lists_values (vl_values_id, vl_id, description, sort_order, ol_client_id) VALUES (@p0, 4, @p1, 0, 1)", role, roleName)
        Const page As String = "Preference/ProjectTeams.aspx"
        Dim b = OpenAs("Admin", "Admin", page)
        ' Add for the team grid; its empty row has a txtname box.
        Ok(b.Submit(page, "btnAddRecordTeam.x=1", "btnAddRecordTeam.y=1"))
        Dim field = EmptyRowField(b, "gridTeams", "txtname")
        ' The team is saved active (chkis_active=on) with its row flagged as changed.
        Ok(b.Submit(page, field & "=" & name, field.Replace("txtname", "chkis_active") & "=on", field.Replace("txtname", "hdnRowChanged") & "=RowChanged", "__EVENTTARGET=lnkSave"))
        ' The team's id is read back by name among active teams. It is kept as a string because
        ' SelectTeam puts it into a regex.
        team = _f.Scalar("SELECT pref_project_team_id FROM pref_project_team WHERE description = @p0 AND is_active = 1", name).ToString()
        ' The team must be selected before a member is added, so the member grid belongs to it.
        SelectTeam(b, team)
        Ok(b.Submit(page, "btnAddRecordMember.x=1", "btnAddRecordMember.y=1"))
        Dim member = EmptyRowField(b, "gridMembers", "txtMember")
        ' The user and role go in as ids in the hidden fields, as the look-up list would fill
        ' them, with the rate as typed and Active ticked. All are saved in one lnkSave post.
        Ok(b.Submit(page, member.Replace("txtMember", "HiddenMember") & "=" & mate.ToString(), member.Replace("txtMember", "HiddenRole") & "=" & role.ToString(),
                    member.Replace("txtMember", "txtBillRate") & "=" & rate, member.Replace("txtMember", "chkActive") & "=on", member.Replace("txtMember", "hdnRowChanged") & "=RowChanged", "__EVENTTARGET=lnkSave"))
        ' After the save, the member row shows the user's display name.
        Assert.Contains("value=""" & userName & """", b.Html)
        Return b
    End Function

    ''' <summary>ProjectTeams: the team's Select link clicked.</summary>
    Private Sub SelectTeam(ByVal b As Browser, ByVal team As String)
        ' The team's row is found by its id text in a cell, case-insensitively. The lazy .*? then
        ' reaches the first Select link after it.
        Dim pick = Regex.Match(b.Html, "(?i)" & team & "</td>.*?__doPostBack\(&#39;(gridTeams\$ctl\d+\$ctl\d+)&#39;,&#39;&#39;\)"">Select<", RegexOptions.Singleline).Groups(1).Value
        ' Fails here if the team is not in the grid, rather than posting an empty event target.
        Assert.NotEmpty(pick)
        Ok(b.Submit("Preference/ProjectTeams.aspx", "__EVENTTARGET=" & pick))
    End Sub

    ''' <summary>A team, and a member of it for each user (login, status, HR rate; the team rate is 90), as SQL rows; returns the team.</summary>
    Private Function SeedTeam(ByVal name As String, ParamArray users As Tuple(Of String, String, Double)()) As Guid
        ' A team with no users makes an empty team, as the "Yard crew" and "Paint crew" tests use.
        Dim team As Guid = Guid.NewGuid()
        ' Teams seeded here have add_to_project 0, so new projects do not get them.
        _f.Scalar("INSERT INTO pref_project_team (pref_project_team_id, description, is_active, add_to_project, sort_order, ol_client_id) VALUES (@p0, @p1, 1, 0, 0, 1)", team, name)
        For Each u In users
            Dim id As Guid = Guid.NewGuid(), hr As Guid = Guid.NewGuid()
            ' The HR row carries the user's own rate (Item3) and is written before the user row
            ' that points to it.
            _f.Scalar("INSERT INTO user_hr (user_hr_id, user_id, bill_rate, ol_client_id) VALUES (@p0, @p1, @p2, 1)", hr, id, u.Item3)
            ' The login (Item1) is stored as both logon and display name, and Item2 is the status.
            ' is_active is 1 for every user here, so only status tells "Active" from "Terminated",
            ' "On Leave" or "Inactive".
            _f.Scalar("INSERT INTO user_table (user_id, user_hr_id, user_logon, clc_user_name, is_active, status, ol_client_id) VALUES (@p0, @p1, @p2, @p2, 1, @p3, 1)", id, hr, u.Item1, u.Item2)
            ' Each member starts at the team rate of 90. Tests that expect the HR rate therefore
            ' see a change from 90.
            _f.Scalar("INSERT INTO pref_project_team_member (pref_project_team_member_id, pref_project_team_id, user_id, billing_rate, flag_active, sort_order, ol_client_id) VALUES (NEWID(), @p0, @p1, 90, 1, 0, 1)", team, id)
        Next
        Return team
    End Function

    Private Function TeamRate(ByVal team As Guid, ByVal login As String) As Object
        ' The member's team rate, found by team and login. The tests assert Null on it for a
        ' member who is not on the team.
        Return _f.Scalar("SELECT m.billing_rate FROM pref_project_team_member m JOIN user_table u ON u.user_id = m.user_id WHERE m.pref_project_team_id = @p0 AND u.user_logon = @p1", team, login)
    End Function

    <Fact>
    Public Sub ProjectTeams_ANewTeamWithAMember_IsAddedToAProjectWithRateAndRole()
        ' team and mate are filled by AddTeam through its ByRef parameters.
        Dim team As String = Nothing, mate As Guid
        ' The rate 120 and the role "Rigger" are what the project member must end up with.
        Dim b = AddTeam("Rigging crew", "gil", "Gil Rigger", "Rigger", "120", team, mate)
        Dim project = OpenNewProject(b, "TM-1001", "Sail Loft")
        Ok(b.Get("Project/ProjectDetails.aspx"))
        ' Case-insensitive, because the id text read from the database and the drop-down's value
        ' may differ in case.
        Assert.Contains("value=""" & team, b.Html, StringComparison.OrdinalIgnoreCase) ' offered in ddlTeam
        ' The team is added by posting its id in hdn_TeamId with the btnTeamOk button.
        b.Post("Project/ProjectDetails.aspx", "hdn_TeamId=" & team, "ptype=radBillable", "service=radBasic", "btnTeamOk=Add team")
        ' The member's rate on the project is the team's 120 for that user, with the role stored
        ' by name.
        Assert.Equal(120.0, CDbl(_f.Scalar("SELECT bill_rate FROM project_member WHERE project_id = @p0 AND user_id = @p1 AND member_role = 'Rigger'", project, mate)))
    End Sub

    <Fact>
    Public Sub ProjectTeams_AssignToAProject_PutsTheTeamsMembersOnIt()
        Dim project As Guid = Guid.NewGuid()
        ' A plain project with no type, made in SQL so it appears in the assign dialog's list.
        _f.Scalar("INSERT INTO project (project_id, project_number, project_name, status, ol_client_id) VALUES (@p0, 'TM-2001', 'Tar Shed', 'Active', 1)", project)
        Dim team As String = Nothing, mate As Guid
        Dim b = AddTeam("Caulking crew", "cal", "Cal Caulker", "Caulker", "85", team, mate)
        Const page As String = "Preference/ProjectTeams.aspx"
        ' Assign opens the dialog, titled with the selected team's name.
        Ok(b.Submit(page, "btnAssignProject=Assign"))
        Assert.Contains("Use team 'Caulking crew' to...", b.Html)
        Assert.Contains($"<option value=""{project}"">Tar Shed</option>", b.Html, StringComparison.OrdinalIgnoreCase)
        ' The dialog's OK, with the project picked (the dialog's script puts the choice in the hidden fields).
        Ok(b.Submit(page, "ddListProject=" & project.ToString(), "hdnType=Project", "hdnprojectLst=" & project.ToString(), "btnAPOK=OK"))
        ' The member lands on the project active, at the team rate of 85 and with the role name.
        Assert.Equal(85.0, CDbl(_f.Scalar("SELECT bill_rate FROM project_member WHERE project_id = @p0 AND user_id = @p1 AND member_role = 'Caulker' AND flag_active = 1", project, mate)))
    End Sub

    <Fact>
    Public Sub ProjectTeams_AssignToAProjectType_PutsTheTeamsMembersOnItsProjectsOnly()
        Dim type As Guid = Guid.NewGuid(), marina As Guid = Guid.NewGuid(), other As Guid = Guid.NewGuid()
        ' The type is a row in list 3, which the dialog offers by its id.
        _f.Scalar("INSERT INTO value_lists_values (vl_values_id, vl_id, description, sort_order, ol_client_id) VALUES (@p0, 3, 'Marinas', 0, 1)", type)
        ' Only East Basin has the Marinas type; Rope Store has none and must stay untouched.
        _f.Scalar("INSERT INTO project (project_id, project_number, project_name, status, project_type_id, ol_client_id) VALUES (@p0, 'TM-3001', 'East Basin', 'Active', @p1, 1)", marina, type)
        _f.Scalar("INSERT INTO project (project_id, project_number, project_name, status, ol_client_id) VALUES (@p0, 'TM-3002', 'Rope Store', 'Active', 1)", other)
        Dim team As String = Nothing, mate As Guid
        Dim b = AddTeam("Dock crew", "dot", "Dot Docker", "Docker", "65", team, mate)
        Const page As String = "Preference/ProjectTeams.aspx"
        Ok(b.Submit(page, "btnAssignProject=Assign"))
        Assert.Contains($"<option value=""{type}"">Marinas</option>", b.Html, StringComparison.OrdinalIgnoreCase)
        ' The project-type choice is posted: the assignTo radio, the type in its drop-down, and
        ' the hidden type and list that the dialog's script would set.
        Ok(b.Submit(page, "assignTo=radProjectType", "ddListProjectTypes=" & type.ToString(), "hdnType=Project Type", "hdnprojectLst=" & type.ToString(), "btnAPOK=OK"))
        Assert.Equal(65.0, CDbl(_f.Scalar("SELECT bill_rate FROM project_member WHERE project_id = @p0 AND user_id = @p1 AND member_role = 'Docker'", marina, mate)))
        ' The untyped project gets no members at all.
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM project_member WHERE project_id = @p0", other)))
    End Sub

    <Fact>
    Public Sub ProjectTeams_RemoveTerminated_KeepsTheMembersOnLeave()
        ' Two users with the same rate, told apart only by status.
        Dim team = SeedTeam("Night crew", Tuple.Create("nat", "Terminated", 70.0), Tuple.Create("ned", "On Leave", 70.0))
        Dim b = OpenAs("Admin", "Admin", "Preference/ProjectTeams.aspx")
        SelectTeam(b, team.ToString())
        ' Only the Terminated member goes: their team row is gone, while the member On Leave keeps
        ' theirs.
        Ok(b.Submit("Preference/ProjectTeams.aspx", "__EVENTTARGET=lnkbtnRemoveTerminated"))
        Assert.Null(TeamRate(team, "nat"))
        Assert.NotNull(TeamRate(team, "ned"))
        Assert.Contains("value=""ned""", b.Html)
        Assert.DoesNotContain("value=""nat""", b.Html)
    End Sub

    <Fact>
    Public Sub ProjectTeams_UpdateRates_TakesEachMembersRateFromHR()
        ' The member's team rate starts at 90 from SeedTeam, and HR holds 155.
        Dim team = SeedTeam("Day crew", Tuple.Create("dee", "Active", 155.0))
        Dim b = OpenAs("Admin", "Admin", "Preference/ProjectTeams.aspx")
        SelectTeam(b, team.ToString())
        ' After the update, the team rate equals the HR rate of 155.
        Ok(b.Submit("Preference/ProjectTeams.aspx", "__EVENTTARGET=lnkbtnUpdateRates"))
        Assert.Equal(155.0, CDbl(TeamRate(team, "dee")))
    End Sub

    <Fact>
    Public Sub ProjectTeams_AddAllActive_AddsTheActiveUsersAtTheirHRRate()
        ' The target team starts empty. The second team exists only to create the users abe
        ' (Active) and ina (Inactive).
        Dim team = SeedTeam("Yard crew")
        SeedTeam("Spare crew", Tuple.Create("abe", "Active", 112.0), Tuple.Create("ina", "Inactive", 40.0))
        Dim b = OpenAs("Admin", "Admin", "Preference/ProjectTeams.aspx")
        SelectTeam(b, team.ToString())
        ' Only the Active user is added, at the HR rate 112 rather than the team rate of 90 abe
        ' has on Spare crew. ina, who is Inactive, is not added.
        Ok(b.Submit("Preference/ProjectTeams.aspx", "__EVENTTARGET=lnkbtnAddALLActive"))
        Assert.Equal(112.0, CDbl(TeamRate(team, "abe")))
        Assert.Null(TeamRate(team, "ina"))
        Assert.Contains("value=""abe""", b.Html)
    End Sub

    <Fact>
    Public Sub ProjectTeams_ATeamMarkedAdd_IsPutOnANewProject()
        Dim team = SeedTeam("Launch crew", Tuple.Create("lou", "Active", 100.0))
        Const page As String = "Preference/ProjectTeams.aspx"
        Dim b = OpenAs("Admin", "Admin", page)
        ' The team's grid row prefix is taken from its name box. This pattern needs value= to come
        ' just before name= in that input.
        Dim row = Regex.Match(b.Html, "value=""Launch crew"" name=""(gridTeams\$ctl\d+)\$txtname""").Groups(1).Value
        Try
            ' Ticking chkAdd on the existing row and saving marks the team to be added to new
            ' projects.
            Ok(b.Submit(page, row & "$chkAdd=on", row & "$hdnRowChanged=RowChanged", "__EVENTTARGET=lnkSave"))
            Dim project = AddNewProject(b, "LC-1001", "Launch Ramp")
            ' The member joins at 90, the team rate, and not at lou's HR rate of 100.
            Assert.Equal(90.0, CDbl(_f.Scalar("SELECT m.bill_rate FROM project_member m JOIN user_table u ON u.user_id = m.user_id WHERE m.project_id = @p0 AND u.user_logon = 'lou'", project)))
        Finally ' the other tests' new projects get no such team
            ' Runs whether or not the test passed, clearing the mark set above.
            _f.Scalar("UPDATE pref_project_team SET add_to_project = 0 WHERE pref_project_team_id = @p0", team)
        End Try
    End Sub

    <Fact>
    Public Sub ProjectTeams_AMemberPicked_GetsTheirHRRate()
        Dim team = SeedTeam("Paint crew")
        ' pia exists only through the spare team; the Paint crew team starts empty.
        SeedTeam("Spare painters", Tuple.Create("pia", "Active", 77.0))
        ' The user id is read as a string to post both as the hidden value and as the event
        ' argument.
        Dim pia As String = _f.Scalar("SELECT user_id FROM user_table WHERE user_logon = 'pia'").ToString()
        Const page As String = "Preference/ProjectTeams.aspx"
        Dim b = OpenAs("Admin", "Admin", page)
        SelectTeam(b, team.ToString())
        Ok(b.Submit(page, "btnAddRecordMember.x=1", "btnAddRecordMember.y=1"))
        Dim member = EmptyRowField(b, "gridMembers", "txtMember")
        ' The look-up list sets the row's user and posts FillBillRate with it.
        Ok(b.Submit(page, member.Replace("txtMember", "HiddenMember") & "=" & pia, "__EVENTTARGET=FillBillRate", "__EVENTARGUMENT=" & pia))
        ' The member is stored on Paint crew at pia's HR rate of 77.
        Assert.Equal(77.0, CDbl(TeamRate(team, "pia")))
    End Sub

    <Fact>
    Public Sub ProjectTeams_ATeamDeleted_TakesItsMembers()
        Dim team = SeedTeam("Old crew", Tuple.Create("olaf", "Active", 60.0))
        Dim b = OpenAs("Admin", "Admin", "Preference/ProjectTeams.aspx")
        ' Like the role delete: the team's id cell, case-insensitively, then the nearest Delete
        ' link after it.
        Dim delete = Regex.Match(b.Html, "(?i)" & team.ToString() & "</td>.*?__doPostBack\(&#39;(gridTeams\$ctl\d+\$ctl\d+)&#39;,&#39;&#39;\)"">Delete<", RegexOptions.Singleline).Groups(1).Value
        Ok(b.Submit("Preference/ProjectTeams.aspx", "__EVENTTARGET=" & delete))
        ' Both the team row and its member rows are gone.
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM pref_project_team WHERE pref_project_team_id = @p0", team)))
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM pref_project_team_member WHERE pref_project_team_id = @p0", team)))
        Assert.DoesNotContain("value=""Old crew""", b.Html)
    End Sub

    <Fact>
    Public Sub ProjectTasks_ATemplateTaskOfAPhase_IsLoadedIntoTheProjectsPhase()
        Dim phase As Guid = Guid.NewGuid()
        ' A template phase for the fixed project type with sort order 40, not added to new
        ' projects (add_flag 0).
        _f.Scalar("INSERT INTO pref_phases (pref_phase_id, description, pref_project_types_id, add_flag, active_flag, hourly_flag, sort_order, ol_client_id) VALUES (@p0, 'Bidding', '00000001-0000-0000-0000-000000000000', 0, 1, 0, 40, 1)", phase)
        Const page As String = "Preference/ProjectTasks.aspx?ID=1"
        Dim b = OpenAs("Admin", "Admin", page)
        ' The phase is selected by posting the tree's own link argument, read by NodeArgument from
        ' the link's text.
        Ok(b.Submit(page, "__EVENTTARGET=tvPhase", "__EVENTARGUMENT=" & NodeArgument(b, "tvPhase", "Bidding")))
        ' A task type is added under the selected phase; it then appears as a drop-down option.
        Ok(b.Submit(page, "txtTaskTypeDesc=Bid documents", "btnOK=btnOK"))
        Assert.Contains(">Bid documents</option>", b.Html)
        ' cmdAddRoot starts a top-level task in the chosen type.
        Ok(b.Submit(page, "__EVENTTARGET=cmdAddRoot"))
        ' The Admin user's row in gridUser is found by its id cell followed directly by the
        ' checkbox cell, and the box's name is captured so it can be ticked.
        Dim assign = Regex.Match(b.Html, "(?i)" & _f.AdminID.ToString() & "</td><td><input id=""[^""]*"" type=""checkbox"" name=""(gridUser\$ctl\d+\$chkassigned_flag)""").Groups(1).Value
        ' The task is saved with 12 budget hours and Admin assigned.
        Ok(b.Submit(page, "txtTask=Issue bid set", "txtHours=12", assign & "=on", "__EVENTTARGET=lnkSave"))
        ' The task is found through its task type, which must belong to the Bidding phase.
        Assert.Equal(12.0, CDbl(_f.Scalar("SELECT t.budget_hours FROM pref_task t JOIN pref_task_type y ON y.pref_task_type_id = t.pref_task_type_id WHERE y.pref_phase_id = @p0 AND y.description = 'Bid documents' AND t.description = 'Issue bid set'", phase)))

        ' The project's phase made from the template phase loads its template tasks.
        Dim project = OpenNewProject(b, "TK-1001", "Rope Walk")
        Ok(b.Get("Project/ProjectDetails.aspx"))
        ' The template phase is added to the project by posting its id in hdn_phase with the
        ' project type id.
        b.Post("Project/ProjectDetails.aspx", "hdn_phase=" & phase.ToString(), "hdnProjectTypeId=00000001-0000-0000-0000-000000000000", "service=radBasic", "ptype=radBillable", "btnPhaseOk=OK")
        ' The project's own phase id is read back as a string for the hidden field and for
        ' Guid.Parse below.
        Dim projectPhase As String = _f.Scalar("SELECT project_phase_id FROM project_phase WHERE project_id = @p0 AND pref_phase_id = @p1", project, phase).ToString()
        Ok(b.Get("Project/ProjectCheckLists.aspx"))
        ' lnkLoad is fired with the project phase chosen in hdnSelectedPhaseId.
        Ok(b.Submit("Project/ProjectCheckLists.aspx", "hdnSelectedPhaseId=" & projectPhase, "__EVENTTARGET=lnkLoad"))
        ' The copied task must keep its name and its 12 hours, and sit in the project phase.
        Dim task = _f.Scalar("SELECT project_task_id FROM project_task WHERE project_id = @p0 AND phase_id = @p1 AND task = 'Issue bid set' AND budget_hours = 12", project, Guid.Parse(projectPhase))
        ' The template's user assignment comes along: Admin is the task's user.
        Assert.Equal(_f.AdminID, _f.Scalar("SELECT user_id FROM project_task_user WHERE task_id = @p0", task))
    End Sub

    ''' <summary>ProjectTasks for a template phase with one task type and one task, and a subtask if named (as SQL rows), the task selected; returns the task.</summary>
    Private Function OpenTask(ByVal phaseName As String, ByVal taskName As String, ByRef b As Browser, Optional ByVal subtask As String = Nothing) As Guid
        ' All three ids are made here so the rows can refer to each other.
        Dim phase As Guid = Guid.NewGuid(), type As Guid = Guid.NewGuid(), task As Guid = Guid.NewGuid()
        ' Sort order 50 and add_flag 0; the phase is named by the caller so NodeArgument can find
        ' its node.
        _f.Scalar("INSERT INTO pref_phases (pref_phase_id, description, pref_project_types_id, add_flag, active_flag, hourly_flag, sort_order, ol_client_id) VALUES (@p0, @p1, '00000001-0000-0000-0000-000000000000', 0, 1, 0, 50, 1)", phase, phaseName)
        ' The task type is always named "Checks", which the task-type delete test looks for.
        _f.Scalar("INSERT INTO pref_task_type (pref_task_type_id, pref_phase_id, pref_project_type_id, description, ol_client_id) VALUES (@p0, @p1, '00000001-0000-0000-0000-000000000000', 'Checks', 1)", type, phase)
        ' The task starts with 0 budget hours.
        _f.Scalar("INSERT INTO pref_task (pref_task_id, pref_task_type_id, pref_project_type_id, description, sort_order, budget_hours, ol_client_id) VALUES (@p0, @p1, '00000001-0000-0000-0000-000000000000', @p2, 1, 0, 1)", task, type, taskName)
        ' The optional subtask shares the type and points at the task through parent_id.
        If subtask IsNot Nothing Then _f.Scalar("INSERT INTO pref_task (pref_task_id, pref_task_type_id, parent_id, description, sort_order, ol_client_id) VALUES (NEWID(), @p0, @p1, @p2, 1, 1)", type, task, subtask)
        Const page As String = "Preference/ProjectTasks.aspx?ID=1"
        ' b is ByRef, so the caller receives the browser that holds the page with the task
        ' selected.
        b = OpenAs("Admin", "Admin", page)
        ' The phase node is clicked first, so the task tree shows that phase's tasks.
        Ok(b.Submit(page, "__EVENTTARGET=tvPhase", "__EVENTARGUMENT=" & NodeArgument(b, "tvPhase", phaseName)))
        ' Then the task node is clicked, by its text, in tvTask.
        Ok(b.Submit(page, "__EVENTTARGET=tvTask", "__EVENTARGUMENT=" & NodeArgument(b, "tvTask", taskName)))
        ' The task's name in the edit box shows it was selected.
        Assert.Contains("value=""" & taskName & """", b.Html) ' txtTask
        Return task
    End Function

    <Fact>
    Public Sub ProjectTasks_UseTasksForTime_IsGivenToANewProject()
        Const page As String = "Preference/ProjectTasks.aspx?ID=1"
        Dim b = OpenAs("Admin", "Admin", page)
        Try
            ' The preference is saved with chkUse ticked.
            Ok(b.Submit(page, "chkUse=on", "__EVENTTARGET=lnkSave"))
            Assert.Equal(1, CInt(_f.Scalar("SELECT flag_use_tasks_for_time FROM preferences")))
            b.Get(page)
            Assert.Matches("id=""chkUse""[^>]*checked=""checked""", b.Html)

            ' The new project is made through the new-project page, where it receives the
            ' preference's value.
            Dim project = AddNewProject(b, "TT-1001", "Task Yard")
            Assert.Equal(1, CInt(_f.Scalar("SELECT flag_use_tasks_for_time FROM project WHERE project_id = @p0", project)))
        Finally ' off again, as a new company has it
            ' Set back to 0 in Finally, whatever the asserts did.
            _f.Scalar("UPDATE preferences SET flag_use_tasks_for_time = 0")
        End Try
    End Sub

    <Fact>
    Public Sub ProjectTasks_ASubtasksHours_AreSummedIntoItsTask()
        Dim b As Browser = Nothing
        Dim task = OpenTask("Permitting", "Code review", b)
        Const page As String = "Preference/ProjectTasks.aspx?ID=1"
        ' cmdAddChild starts a subtask under the task selected by OpenTask.
        Ok(b.Submit(page, "__EVENTTARGET=cmdAddChild"))
        Ok(b.Submit(page, "txtTask=Egress check", "txtHours=5", "__EVENTTARGET=lnkSave"))
        ' The subtask is stored with its 5 hours under the task.
        Assert.Equal(5.0, CDbl(_f.Scalar("SELECT budget_hours FROM pref_task WHERE parent_id = @p0 AND description = 'Egress check'", task)))
        ' The task's own 0 hours becomes 5, the total of its one subtask.
        Assert.Equal(5.0, CDbl(_f.Scalar("SELECT budget_hours FROM pref_task WHERE pref_task_id = @p0", task)))
    End Sub

    <Fact>
    Public Sub ProjectTasks_ATaskDeleted_TakesItsSubtasks()
        Dim b As Browser = Nothing
        Dim task = OpenTask("Surveying", "Boundary survey", b, "Stake corners")
        ' Deleting the selected task also removes the subtask seeded with it.
        Ok(b.Submit("Preference/ProjectTasks.aspx?ID=1", "__EVENTTARGET=lnkDeleteTask"))
        ' One count covers the task and any row whose parent it is.
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM pref_task WHERE pref_task_id = @p0 OR parent_id = @p0", task)))
        Assert.DoesNotContain(">Boundary survey<", b.Html)
    End Sub

    <Fact>
    Public Sub ProjectTasks_ATaskTypeDeleted_TakesItsTasks()
        Dim b As Browser = Nothing
        Dim task = OpenTask("Bidding support", "Answer bidder questions", b)
        ' The type's id is read before the delete, for the check after it.
        Dim type = _f.Scalar("SELECT pref_task_type_id FROM pref_task WHERE pref_task_id = @p0", task)
        ' Deleting the task type removes the type and the task in it.
        Ok(b.Submit("Preference/ProjectTasks.aspx?ID=1", "__EVENTTARGET=cmdDeleteTaskType"))
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM pref_task_type WHERE pref_task_type_id = @p0", type)))
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM pref_task WHERE pref_task_id = @p0", task)))
        ' "Checks" is the name OpenTask gives the type.
        Assert.DoesNotContain(">Checks</option>", b.Html)
    End Sub

    <Fact>
    Public Sub ProjectPhasesJobCodes_APhaseWithItsJobCode_AreLinkedWhenAddedToAProject()
        Const page As String = "Preference/ProjectPhasesJobCodes.aspx?ID=1"
        Dim b = OpenAs("Admin", "Admin", page)
        ' Each new main phase is started with linkAddMainphase and then saved with its fields.
        Ok(b.Submit(page, "__EVENTTARGET=linkAddMainphase"))
        ' Saved with 120 budget hours, active and hourly; the project phase must keep the last
        ' two.
        Ok(b.Submit(page, "txtPhaseDetails=Programming", "txtBudgetHrs=120", "chkActive=on", "chkHourly=on", "__EVENTTARGET=lnkbtnSavePhases"))
        ' Found by its name among active phases of the fixed project type.
        Dim phase As Guid = CType(_f.Scalar("SELECT pref_phase_id FROM pref_phases WHERE description = 'Programming' AND active_flag = 1 AND pref_project_types_id = '00000001-0000-0000-0000-000000000000'"), Guid)
        Ok(b.Submit(page, "__EVENTTARGET=linkAddMainJobcode"))
        ' The active box's control name is spelled chkJovcodeActive on the page, so it is posted
        ' as such.
        Ok(b.Submit(page, "txtJobCodeDetails=Space planning", "txtBillRate=140", "chkJovcodeActive=on", "__EVENTTARGET=lnkbtnSaveJobcodes"))
        Dim jobCode As Guid = CType(_f.Scalar("SELECT pref_job_code_id FROM pref_job_codes WHERE description = 'Space planning' AND bill_rate = 140 AND active_flag = 1"), Guid)
        ' The job code's box ticked while the phase is selected.
        Dim box = Regex.Match(b.Html, "name=""(treeviewJobCodes[^""]*)""[^>]*>(?:(?!<input).)*?>Space planning<", RegexOptions.Singleline).Groups(1).Value
        ' Posting the box alone, with the phase still selected, writes the link row.
        Ok(b.Submit(page, box & "=on"))
        Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM pref_phases_job_codes WHERE pref_phase_id = @p0 AND pref_job_code_id = @p1", phase, jobCode)))

        ' On a project: the job code, then the phase, which brings its job code along.
        Dim project = OpenNewProject(b, "PJ-1001", "Boat House")
        Ok(b.Get("Project/ProjectDetails.aspx"))
        b.Post("Project/ProjectDetails.aspx", "hdn_jobcode=" & jobCode.ToString(), "hdnProjectTypeId=00000001-0000-0000-0000-000000000000", "ptype=radBillable", "service=radBasic", "btnjobcodeOk=Add job code")
        b.Post("Project/ProjectDetails.aspx", "hdn_phase=" & phase.ToString(), "hdnProjectTypeId=00000001-0000-0000-0000-000000000000", "service=radBasic", "ptype=radBillable", "btnPhaseOk=OK")
        ' The project phase keeps the template's 120 hours and the hourly flag 1.
        Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM project_phase WHERE project_id = @p0 AND pref_phase_id = @p1 AND budget_hours = 120 AND flag_hourly_fee = 1", project, phase)))
        ' The phase's job-code link leads to a project job code that carries the template rate of
        ' 140.
        Assert.Equal(140.0, CDbl(_f.Scalar("SELECT j.bill_rate FROM project_phase_job_code l JOIN project_phase p ON p.project_phase_id = l.project_phase_id JOIN project_job_code j ON j.project_job_code_id = l.project_job_code_id WHERE p.project_id = @p0 AND p.pref_phase_id = @p1 AND j.job_code_name = 'Space planning'", project, phase)))
    End Sub

    <Fact>
    Public Sub ProjectPhasesJobCodes_APhaseDeleted_TakesItsSubphaseAndTheirTasks()
        Const page As String = "Preference/ProjectPhasesJobCodes.aspx?ID=1"
        Dim b = OpenAs("Admin", "Admin", page)
        Ok(b.Submit(page, "__EVENTTARGET=linkAddMainphase"))
        ' The main phase is saved first, so the child added next hangs under it.
        Ok(b.Submit(page, "txtPhaseDetails=Closeout", "chkActive=on", "__EVENTTARGET=lnkbtnSavePhases"))
        Dim phase As Guid = CType(_f.Scalar("SELECT pref_phase_id FROM pref_phases WHERE description = 'Closeout'"), Guid)
        Ok(b.Submit(page, "__EVENTTARGET=linkAddChildPhase"))
        Ok(b.Submit(page, "txtPhaseDetails=Punch list", "chkActive=on", "__EVENTTARGET=lnkbtnSavePhases"))
        ' The child must have the main phase as its parent.
        Dim child As Guid = CType(_f.Scalar("SELECT pref_phase_id FROM pref_phases WHERE description = 'Punch list' AND parent_id = @p0", phase), Guid)
        ' A task type on the child, to show that deleting the top phase reaches the child's tasks.
        _f.Scalar("INSERT INTO pref_task_type (pref_task_type_id, pref_phase_id, pref_project_type_id, description, ol_client_id) VALUES (NEWID(), @p0, '00000001-0000-0000-0000-000000000000', 'Walkthrough', 1)", child)
        ' A sub-phase of the sub-phase.
        Dim grandchild As Guid = Guid.NewGuid()
        ' The grandchild is inserted in SQL, one level below the child.
        _f.Scalar("INSERT INTO pref_phases (pref_phase_id, parent_id, description, active_flag, pref_project_types_id, sort_order, ol_client_id) VALUES (@p0, @p1, 'Keys handover', 1, '00000001-0000-0000-0000-000000000000', 1, 1)", grandchild, child)

        ' The top phase is selected in the tree before the delete.
        Ok(b.Submit(page, "__EVENTTARGET=treeviewPhases", "__EVENTARGUMENT=" & NodeArgument(b, "treeviewPhases", "Closeout")))
        Ok(b.Submit(page, "__EVENTTARGET=lnkbtnDeletePhases"))
        ' All three levels are gone.
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM pref_phases WHERE pref_phase_id IN (@p0, @p1, @p2)", phase, child, grandchild)))
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM pref_task_type WHERE pref_phase_id = @p0", child)))
        ' The tree no longer shows the deleted phase.
        Assert.DoesNotContain(">Closeout<", b.Html)
    End Sub

    <Fact>
    Public Sub ProjectPhasesJobCodes_APhaseAndJobCodeMarkedAdd_ArePutOnANewProject()
        Const page As String = "Preference/ProjectPhasesJobCodes.aspx?ID=1"
        Dim b = OpenAs("Admin", "Admin", page)
        Try
            Ok(b.Submit(page, "__EVENTTARGET=linkAddMainphase"))
            ' chkPhaseAdd marks the phase for new projects.
            Ok(b.Submit(page, "txtPhaseDetails=Site analysis", "chkActive=on", "chkPhaseAdd=on", "__EVENTTARGET=lnkbtnSavePhases"))
            Ok(b.Submit(page, "__EVENTTARGET=linkAddMainJobcode"))
            ' chkJobAdd does the same for the job code, at rate 110.
            Ok(b.Submit(page, "txtJobCodeDetails=Surveyor liaison", "txtBillRate=110", "chkJovcodeActive=on", "chkJobAdd=on", "__EVENTTARGET=lnkbtnSaveJobcodes"))

            Dim project = AddNewProject(b, "AD-1001", "Slipway")
            ' The new project gets the phase by name and the job code with its rate.
            Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM project_phase WHERE project_id = @p0 AND phase_name = 'Site analysis'", project)))
            Assert.Equal(110.0, CDbl(_f.Scalar("SELECT bill_rate FROM project_job_code WHERE project_id = @p0 AND job_code_name = 'Surveyor liaison'", project)))
        Finally ' the other tests' new projects get none of them
            ' Both marks are cleared in Finally, by name.
            _f.Scalar("UPDATE pref_phases SET add_flag = 0 WHERE description = 'Site analysis'")
            _f.Scalar("UPDATE pref_job_codes SET add_flag = 0 WHERE description = 'Surveyor liaison'")
        End Try
    End Sub

    <Fact>
    Public Sub ProjectPhasesJobCodes_APhaseMovedUp_ComesBeforeTheOneAboveIt()
        Const page As String = "Preference/ProjectPhasesJobCodes.aspx?ID=1"
        Dim b = OpenAs("Admin", "Admin", page)
        ' The two phases are added in order, Feasibility first.
        For Each name In {"Feasibility", "Entitlements"}
            Ok(b.Submit(page, "__EVENTTARGET=linkAddMainphase"))
            Ok(b.Submit(page, "txtPhaseDetails=" & name, "chkActive=on", "__EVENTTARGET=lnkbtnSavePhases"))
        Next
        ' Move-up is posted with no node chosen; the test expects it to act on Entitlements, the
        ' last phase saved.
        Ok(b.Submit(page, "__EVENTTARGET=lnkPhaseMoveUp"))
        ' Entitlements' sort_order is now lower than Feasibility's, and the page lists it first.
        Assert.True(CInt(_f.Scalar("SELECT sort_order FROM pref_phases WHERE description = 'Entitlements'")) < CInt(_f.Scalar("SELECT sort_order FROM pref_phases WHERE description = 'Feasibility'")))
        Assert.True(b.Html.IndexOf(">Entitlements<") < b.Html.IndexOf(">Feasibility<"))
    End Sub

    <Fact>
    Public Sub ProjectPhasesJobCodes_AJobCodeDeleted_TakesItsSubcodes()
        Const page As String = "Preference/ProjectPhasesJobCodes.aspx?ID=1"
        Dim b = OpenAs("Admin", "Admin", page)
        Ok(b.Submit(page, "__EVENTTARGET=linkAddMainJobcode"))
        Ok(b.Submit(page, "txtJobCodeDetails=Drafting", "txtBillRate=95", "chkJovcodeActive=on", "__EVENTTARGET=lnkbtnSaveJobcodes"))
        Dim jobCode As Guid = CType(_f.Scalar("SELECT pref_job_code_id FROM pref_job_codes WHERE description = 'Drafting'"), Guid)
        ' The child code is added under the code just saved.
        Ok(b.Submit(page, "__EVENTTARGET=linkAddChildJobcode"))
        Ok(b.Submit(page, "txtJobCodeDetails=CAD drafting", "txtBillRate=85", "chkJovcodeActive=on", "__EVENTTARGET=lnkbtnSaveJobcodes"))
        ' The child keeps its own rate of 85, not the parent's 95.
        Assert.Equal(85.0, CDbl(_f.Scalar("SELECT bill_rate FROM pref_job_codes WHERE description = 'CAD drafting' AND parent_id = @p0", jobCode)))

        Ok(b.Submit(page, "__EVENTTARGET=treeviewJobCodes", "__EVENTARGUMENT=" & NodeArgument(b, "treeviewJobCodes", "Drafting")))
        ' Deleting the parent takes the child with it.
        Ok(b.Submit(page, "__EVENTTARGET=lnkbtnDeleteJobcodes"))
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM pref_job_codes WHERE pref_job_code_id = @p0 OR parent_id = @p0", jobCode)))
    End Sub

    <Fact>
    Public Sub ProjectPhasesJobCodes_ASubcodesParentCleared_MakesItAMainCode()
        Const page As String = "Preference/ProjectPhasesJobCodes.aspx?ID=1"
        Dim b = OpenAs("Admin", "Admin", page)
        Ok(b.Submit(page, "__EVENTTARGET=linkAddMainJobcode"))
        Ok(b.Submit(page, "txtJobCodeDetails=Inspections", "chkJovcodeActive=on", "__EVENTTARGET=lnkbtnSaveJobcodes"))
        Ok(b.Submit(page, "__EVENTTARGET=linkAddChildJobcode"))
        Ok(b.Submit(page, "txtJobCodeDetails=Roof inspection", "chkJovcodeActive=on", "__EVENTTARGET=lnkbtnSaveJobcodes"))
        ' The parent box shows Inspections for the child just saved.
        Assert.Contains("value=""Inspections""", b.Html) ' txtJobcodeParent
        ' The image button clears the parent of the code being edited.
        Ok(b.Submit(page, "cmdClearJobCodeParent.x=1", "cmdClearJobCodeParent.y=1"))
        ' parent_id is stored as NULL, which makes Roof inspection a main code.
        Assert.True(IsDBNull(_f.Scalar("SELECT parent_id FROM pref_job_codes WHERE description = 'Roof inspection'")))
    End Sub

    <Fact>
    Public Sub ProjectMiscellaneous_ANewFieldPutOnAllProjects_ShowsOnProjectGeneral()
        Dim b = OpenAs("Admin", "Admin", "Preference/ProjectMiscellaneous.aspx")
        ' The project is made first so that it exists when the new field is pushed to projects.
        Dim project = OpenNewProject(b, "MS-1001", "Chandlery")
        Const page As String = "Preference/ProjectMiscellaneous.aspx"
        Ok(b.Get(page))
        Ok(b.Submit(page, "btnAddRecord.x=1", "btnAddRecord.y=1"))
        Dim field = EmptyRowField(b, "gridMisc", "txtfield_name")
        ' The field is saved with chkflag_use ticked.
        Ok(b.Submit(page, field & "=Mooring permit", field.Replace("txtfield_name", "chkflag_use") & "=on", field.Replace("txtfield_name", "hdnRowChanged") & "=RowChanged", "__EVENTTARGET=lnkSave"))
        ' btnUpdate writes the used fields onto the projects, which the count then checks.
        Ok(b.Submit(page, "btnUpdate.x=1", "btnUpdate.y=1"))
        Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM project_custom_field c JOIN pref_project_custom_field p ON p.pref_project_custom_field_id = c.pref_project_custom_field_id WHERE c.project_id = @p0 AND p.field_name = 'Mooring permit'", project)))

        ' The session's project, from OpenNewProject, shows the field.
        Ok(b.Get("Project/ProjectGeneral.aspx"))
        Assert.Contains("Mooring permit", b.Html)
    End Sub

    <Fact>
    Public Sub ProjectMiscellaneous_AFieldNoLongerUsed_IsTakenOffTheProjects()
        Dim field As Guid = Guid.NewGuid(), project As Guid = Guid.NewGuid()
        _f.Scalar("INSERT INTO pref_project_custom_field (pref_project_custom_field_id, field_name, flag_use, sort_order, ol_client_id) VALUES (@p0, 'Dock number', 1, 0, 1)", field)
        _f.Scalar("INSERT INTO project (project_id, project_number, project_name, status, ol_client_id) VALUES (@p0, 'MS-2001', 'Ropewalk', 'Active', 1)", project)
        ' The project already holds a value, D-4, for the field.
        _f.Scalar("INSERT INTO project_custom_field (project_id, pref_project_custom_field_id, field_value, sort_order, ol_client_id) VALUES (@p0, @p1, 'D-4', 0, 1)", project, field)
        Const page As String = "Preference/ProjectMiscellaneous.aspx"
        Dim b = OpenAs("Admin", "Admin", page)
        ' The row prefix is read from the field's name box, with value= before name=.
        Dim row = Regex.Match(b.Html, "value=""Dock number"" name=""(gridMisc\$ctl\d+)\$txtfield_name""").Groups(1).Value
        ' Its Use box cleared: the form posts no value for it.
        Ok(b.Post(page, row & "$txtfield_name=Dock number", row & "$hdnRowChanged=RowChanged", "__EVENTTARGET=lnkSave"))
        ' With no value posted for the box, flag_use is saved as 0.
        Assert.Equal(0, CInt(_f.Scalar("SELECT flag_use FROM pref_project_custom_field WHERE pref_project_custom_field_id = @p0", field)))
        Ok(b.Submit(page, "btnUpdate.x=1", "btnUpdate.y=1"))
        ' btnUpdate then removes the field's row from the project, value and all.
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM project_custom_field WHERE project_id = @p0 AND pref_project_custom_field_id = @p1", project, field)))
    End Sub
End Class
