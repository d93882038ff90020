Imports System.Text.RegularExpressions

''' <summary>
''' Jobs that run through the pages' own scripts, over HTTP: each test posts what the page's script
''' posts (the hidden fields it fills, the postback target, the page method or AJAX call it makes).
''' </summary>
<Collection("WebApp")>
Public Class PageScriptJobsTests
    Private ReadOnly _f As WebAppFixture

    Public Sub New(f As WebAppFixture)
        _f = f
    End Sub

    ''' <summary>
    ''' Each test gets a fresh Browser logged in as Admin, starting on the Dashboard.
    ''' </summary>
    Private Function LoggedIn() As Browser
        Return New Browser(_f).Login("Admin", "Admin", NameOf(PageScriptJobsTests)).Get("Main/Dashboard.aspx")
    End Function

    Private Function NewProject(number As String, name As String) As Guid
        Dim id As Guid = Guid.NewGuid()
        _f.Scalar("INSERT INTO project (project_id, project_number, project_name, status, folder, ol_client_id) VALUES (@p0, @p1, @p2, 'Active', @p1, 1)", id, number, name)
        Return id
    End Function

    <Fact>
    Public Sub UsersDetails_AssignProject_MakesTheUserATeamMember()
        Dim project = NewProject("PS-201", "Quay Office")
        ' The Preferences page is opened before Users Details, as a user reaches it.
        Dim b = LoggedIn().Get("Preference/Preference.aspx?Page=Preference").Get("Preference/UsersDetails.aspx")
        ' A click on the user's row: its id and row number (fp_SelRow).
        Dim row = Regex.Match(b.Html, _f.AdminID.ToString() & "</td>.*?fp_SelRow\((\d+)\)", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
        Assert.True(row.Success, b.Html)
        ' The posted value is the id, then "^^", then one more than the fp_SelRow number:
        ' fp_SelRow(3) gives "<id>^^4".
        b.Post("Preference/UsersDetails.aspx", "__EVENTTARGET=SELECTROW", "hdnSelRowId=" & _f.AdminID.ToString() & "^^" & (CInt(row.Groups(1).Value) + 1))
        ' Assign project by project: what fpSetAssignProject leaves.
        b.Post("Preference/UsersDetails.aspx", "btnAPOK=Assign", "hdnType=Project", "hdnProjectSelected=" & project.ToString())
        ' Assigning makes exactly one active project_member row for the admin on this project.
        Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM project_member WHERE project_id = @p0 AND user_id = @p1 AND flag_active = 1", project, _f.AdminID)))
        ' The answer lists the project by its name.
        Assert.Contains("Quay Office", b.Html)
    End Sub

    <Fact>
    Public Sub Dashboard_ToDoDoneBox_MarksTheToDoDone()
        Dim project = NewProject("PS-202", "Tide Mill")
        ' A to-do on the project dated today and not yet done; its event_type_id is a fixed id.
        _f.Scalar("INSERT INTO event (name, project_id, event_type_id, event_date, flag_progress_done, ol_client_id) VALUES ('Order samples', @p0, '00000002-0000-0000-0000-000000000000', @p1, 0, 1)", project, DateTime.Today)
        ' event_id is an integer the database gives, so it is read back by the event's name.
        Dim id = CInt(_f.Scalar("SELECT event_id FROM event WHERE name = 'Order samples'"))
        Dim b = LoggedIn()
        ' CompleteToDo's page method call: "event id,project number,project name,project id".
        b.PostJson("Main/Dashboard.aspx/fp_CompleteTask", "{""args"":""" & id & ",PS-202,Tide Mill," & project.ToString() & """}")
        ' A status other than 200 fails the test and shows the answer.
        Assert.True(b.Status = 200, b.Html)
        ' The done flag and the status are read as one string: 1 and "Done" give "1|Done".
        Assert.Equal("1|Done", _f.Scalar("SELECT CAST(flag_progress_done AS varchar(5)) + '|' + clc_eventstatus FROM event WHERE event_id = @p0", id))
    End Sub

    <Fact>
    Public Sub Dashboard_PanelBoxesAndFoldedPanels_AreKept()
        ' A "Contacts" home row for the admin is inserted only if none exists, so reruns don't
        ' make a second one.
        _f.Scalar("INSERT INTO home (home_id, home_name, user_id, flag_system, ol_client_id) SELECT NEWID(), 'Contacts', @p0, 0, 1 WHERE NOT EXISTS (SELECT 1 FROM home WHERE user_id = @p0 AND home_name = 'Contacts')", _f.AdminID)
        Dim b = LoggedIn()
        ' A panel's box ticked, and the To do panel folded (the Dashboard's state).
        b.Get("AOAjax.ashx?CustomCall=SaveDashboardSettings&chk_id=chkContacts&flag_checked=1")
        b.Get("AOAjax.ashx?CustomCall=SaveDashboardState&paramValue=panel_ToDo")
        ' Ticking chkContacts sets flag_system to 1 on the admin's "Contacts" home row.
        Assert.Equal(1, CInt(_f.Scalar("SELECT flag_system FROM home WHERE user_id = @p0 AND home_name = 'Contacts'", _f.AdminID)))
        b.Get("Main/Dashboard.aspx")
        ' The Dashboard shows the box ticked again after a reload.
        Assert.Matches("id=""chkContacts""[^>]*checked=""checked""", b.Html)
        ' The folded panel comes back in the hidden state field.
        Assert.Matches("<input [^>]*id=""hdnDashboardState""[^>]*value=""panel_ToDo""", b.Html)
    End Sub

    <Fact>
    Public Sub Dashboard_ChartFilters_AnswerTheSavedFiltersOfTheChart()
        ' A fixed chart id; the filter rows below are set for it and the admin.
        Dim chart = "DE8315BC-5331-4B88-BAF3-D5A51A4C8D3D"
        ' Old filters for this chart and user are removed first, so only the row inserted next
        ' answers.
        _f.Scalar("DELETE FROM ChartFilters WHERE chart_id = @p0 AND user_id = @p1", New Guid(chart), _f.AdminID)
        ' The saved filter stores the admin's id as text in userfilter, sets flagExcludeCurMonth
        ' to 1 and uses the range "Custom".
        _f.Scalar("INSERT INTO ChartFilters (chart_filter_id, chart_id, user_id, form_name, userfilter, flagExcludeCurMonth, flagActiveProjects, filter_range, ol_client_id) VALUES (NEWID(), @p0, @p1, 'Dashboard', @p2, 1, 0, 'Custom', 1)", New Guid(chart), _f.AdminID, _f.AdminID.ToString())
        Try
            Dim b = LoggedIn().Get("AOAjax.ashx?CustomCall=GetDashboardFilters&chart_id=" & chart & "&form_name=Dashboard")
            ' What OpenChartFilters reads to tick the boxes.
            Assert.StartsWith("{""DashboardChartFilters"":[{", b.Html)
            Assert.Contains("""userfilter"":""" & _f.AdminID.ToString() & """", b.Html)
            Assert.Contains("""flagExcludeCurMonth"":1", b.Html)
            ' The window shows the saved range, its dates and the charge and reimbursable choices too.
            Dim script As String = b.Get("Main/Dashboard.aspx").Html
            ' Each fragment must appear in the Dashboard's script: it sets the range, the from and
            ' to dates, and the charge and reimbursable radios from the row.
            Assert.All({"ddlrange"").value = row.filter_range", "txtfromdate"").value = day(row.dateFrom)", "txttodate"").value = day(row.dateTo)", "rdlCharge_"" + (row.ChargeStatus", "rdlReimbursable_"" + (row.reimbStatus"},
                       Sub(shown) Assert.Contains(shown, script))
        Finally
            ' The Invoicing chart of the other tests draws without this filter.
            _f.Scalar("DELETE FROM ChartFilters WHERE chart_id = @p0 AND user_id = @p1", New Guid(chart), _f.AdminID)
        End Try
    End Sub

    <Fact>
    Public Sub ProjectDuplicate_NewNumber_IsThePreferencesNextNumber()
        NewProject("PS-203", "Salt House")
        ' The answer is the next number from preferences, whatever number was passed.
        Dim b = LoggedIn().Get("AOAjax.ashx?CustomCall=GetNewProjectNumber&ProjectNumber=PS-203")
        Assert.True(b.Status = 200, b.Html)
        ' ISNULL makes an unset preference compare as an empty answer.
        Assert.Equal(CStr(_f.Scalar("SELECT ISNULL(project_number, '') FROM preferences WHERE ol_client_id = 1")), b.Html)
    End Sub

    <Fact>
    Public Sub TaskTypeDelete_TaskInUse_SaysWhetherSlipsUseTheType()
        ' The task uses a task type id that is not inserted anywhere else; the AJAX call is asked
        ' about that type.
        Dim type As Guid = Guid.NewGuid(), project = NewProject("PS-204", "Net Loft"), task As Guid = Guid.NewGuid()
        _f.Scalar("INSERT INTO project_task (project_task_id, project_id, project_task_type_id, ol_client_id) VALUES (@p0, @p1, @p2, 1)", task, project, type)
        Dim b = LoggedIn().Get("AOAjax.ashx?CustomCall=TaskInUse&TaskTypeId=" & type.ToString())
        ' With no slips on the type's tasks the answer is "False".
        Assert.Equal("False", b.Html)
        ' A slip is added on the task, so the same question now answers "True".
        _f.Scalar("INSERT INTO time_expense (time_expense_id, project_id, user_id, task_id, slip_date, hours, ol_client_id) VALUES (NEWID(), @p0, @p1, @p2, @p3, 1, 1)", project, _f.AdminID, task, DateTime.Today)
        Assert.Equal("True", b.Get("AOAjax.ashx?CustomCall=TaskInUse&TaskTypeId=" & type.ToString()).Html)
    End Sub

    <Fact>
    Public Sub ContactMiscellaneous_LinePicture_IsChangedAndDeleted()
        ' The contact is saved through the edit page with the same fields its script posts.
        Dim b = LoggedIn().Get("Contact/ContactEdit.aspx?Page=Contact")
        b.Post("Contact/ContactEdit.aspx?Page=Contact", "__EVENTTARGET=lnk_save", "txt_name=Ivy Image", "chkActive=on",
               "txt_firstname=Ivy", "txt_lastname=Image", "hdnClc_Name_Display=Ivy||Image", "hdnFormatedName=Ivy Image", "hdnSelectedTab=#t1")
        ' The contact's id is kept as a string for the query strings below.
        Dim contact = _f.Scalar("SELECT contact_id FROM contact WHERE contact_name = 'Ivy Image'").ToString(), line As Guid = Guid.NewGuid()
        ' One misc line with sort_order 1, which is row 0 of the page's grid.
        _f.Scalar("INSERT INTO contact_misc (contacts_misc_id, contact_id, field_name, field_value, sort_order, ol_client_id) VALUES (@p0, @p1, 'Site', 'Front', 1, 1)", line, New Guid(contact))
        ' Opening the edit page with ContactId puts the session on this contact before the
        ' Miscellaneous page.
        b.Get("Contact/ContactEdit.aspx?Page=Contact&ContactId=" & contact).Get("Contact/Contact_Miscellaneous.aspx")
        ' ChangePhoto: the file picked, posted as ChangePic for the row.
        b.PostFile("Contact/Contact_Miscellaneous.aspx", "fileUploaddocument", "front.png", {137, 80, 78, 71}, "__EVENTTARGET=ChangePic", "__EVENTARGUMENT=0")
        ' The picture is stored as the line's id plus the uploaded file's extension: "front.png"
        ' gives "<line id>.png".
        Assert.Equal(line.ToString() & ".png", CStr(_f.Scalar("SELECT ISNULL(image, '') FROM contact_misc WHERE contacts_misc_id = @p0", line)))
        Assert.Contains("AOPhotos/ContactMisc/" & line.ToString() & ".png", b.Html)
        ' DeletePhoto: DeletePic for the row.
        b.Post("Contact/Contact_Miscellaneous.aspx", "__EVENTTARGET=DeletePic", "__EVENTARGUMENT=0")
        ' DeletePic empties the line's image, and the page falls back to LogoError.png.
        Assert.Equal("", CStr(_f.Scalar("SELECT ISNULL(image, '') FROM contact_misc WHERE contacts_misc_id = @p0", line)))
        Assert.Contains("LogoError.png", b.Html)
    End Sub

    <Fact>
    Public Sub EventDetails_CreateSlip_ForOneOfSeveralTeamAttendees()
        ' A second user, linked to a contact named "Tom Tern", is made so the event has two team
        ' attendees.
        Dim project = NewProject("PS-205", "Boat Shed"), user As Guid = Guid.NewGuid(), contact As Guid = Guid.NewGuid()
        _f.Scalar("INSERT INTO contact (contact_id, contact_name) VALUES (@p0, 'Tom Tern')", contact)
        _f.Scalar("INSERT INTO user_table (user_id, user_logon, clc_user_name, contact_id, is_active, status, ol_client_id) VALUES (@p0, 'tom', 'Tom Tern', @p1, 1, 'Active', 1)", user, contact)
        For Each member In {_f.AdminID, user}
            _f.Scalar("INSERT INTO project_member (project_member_id, project_id, user_id, flag_active, ol_client_id) VALUES (NEWID(), @p0, @p1, 1, 1)", project, member)
        Next
        ' An event from 9:00 to 11:00 today on the project; its event_type_id is a fixed id.
        _f.Scalar("INSERT INTO event (name, project_id, event_type_id, event_date, start_datetime, end_datetime, ol_client_id) VALUES ('Hull survey', @p0, '00000003-0000-0000-0000-000000000000', @p1, @p2, @p3, 1)", project, DateTime.Today, DateTime.Today.AddHours(9), DateTime.Today.AddHours(11))
        Dim id = CInt(_f.Scalar("SELECT event_id FROM event WHERE name = 'Hull survey'"))
        ' Both users attend the event.
        For Each member In {_f.AdminID, user}
            _f.Scalar("INSERT INTO event_attendee (event_attendee_id, event_id, user_id) VALUES (NEWID(), @p0, @p1)", id, member)
        Next
        Dim b = LoggedIn().Get("Cal/CalendarDetailView.aspx?Page=Calendar").Get("Cal/EventDetails.aspx?Page=Calendar&pEventID=" & id)
        ' The Create Slip link calls ShowConfirmationDialog(this).
        Assert.Matches("id=""LnkCreateSlip""[^>]*ShowConfirmationDialog\(this\)", b.Html)
        ' The dialog ShowConfirmationDialog opens when a team member is to be picked.
        Dim url = "Cal/CalendarSlips.aspx?arguments=" & project.ToString() & "," & id & ",True"
        b.Get(url)
        ' The dialog lists the second member by name.
        Assert.Contains("Tom Tern", b.Html)
        ' Picking that user and posting LnkOk creates the slip for that user only.
        b.Post(url, "__EVENTTARGET=LnkOk", "ddTeamMembers=" & user.ToString())
        Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM time_expense WHERE project_id = @p0 AND user_id = @p1", project, user)))
    End Sub
    <Fact>
    Public Sub ContactEdit_NameDialogAndTabRename_AreSavedThroughContactAjax()
        Dim b = LoggedIn().Get("Contact/ContactEdit.aspx?Page=Contact")
        b.Post("Contact/ContactEdit.aspx?Page=Contact", "__EVENTTARGET=lnk_save", "txt_name=Nora Name", "chkActive=on",
               "txt_firstname=Nora", "txt_lastname=Name", "hdnClc_Name_Display=Nora||Name", "hdnFormatedName=Nora Name", "hdnSelectedTab=#t1")
        ' The new contact's id is read back by the name saved above.
        Dim contact = _f.Scalar("SELECT contact_id FROM contact WHERE contact_name = 'Nora Name'").ToString()
        ' Saving the contact leaves an address on tab 1, whose id the rename below needs.
        Dim address = _f.Scalar("SELECT address_id FROM address WHERE contact_id = @p0 AND tab_number = 1", New Guid(contact)).ToString()
        ' The page's script posts only its fields (the shared script file loaded last holds no form).
        b.Get("Scripts/aocommon.js")
        ' The name link fills the dialog; a part changed there saves the parts and the display name.
        Assert.Equal("FillDialog|Nora||Name", b.Post("ElriTec/ContactAjax.ashx?operation=SaveNewContactName", "hiddenContactId=" & contact, "IsSave=false").Html)
        ' With IsSave=true the parts and the display name are saved; CMI is the middle initial.
        b.Post("ElriTec/ContactAjax.ashx?operation=SaveNewContactName", "hiddenContactId=" & contact, "IsSave=true", "CFN=Nora", "CMI=J", "CLN=Name", "Clc_Name=Nora Name")
        ' The middle initial and the display name are read joined by "|".
        Assert.Equal("J|Nora Name", _f.Scalar("SELECT middle_initial + '|' + clc_contact_name_display FROM contact WHERE contact_id = @p0", New Guid(contact)))
        ' A name picked for the shown address tab renames it.
        Assert.Equal("Site", b.Post("ElriTec/ContactAjax.ashx?operation=RenameAddressTab", "ContactId=" & contact, "adressid=" & address, "tab_name=Site").Html)
    End Sub
    <Fact>
    Public Sub NewProject_NumberTyped_IsReportedWhenUsed()
        NewProject("PS-206", "Mill Race")
        ' The shared script file is loaded before the posts, as on the ContactEdit test.
        Dim b = LoggedIn().Get("Scripts/aocommon.js")
        ' What the new project page's script posts when the number box changes.
        Assert.Equal("This Project Number already exists", b.Post("ProjectAjax.ashx?LaungFunction=CheckProjectDuplicate", "pnum=PS-206").Html)
        ' A free number answers with an empty body.
        Assert.Equal("", b.Post("ProjectAjax.ashx?LaungFunction=CheckProjectDuplicate", "pnum=PS-999").Html)
    End Sub
End Class
