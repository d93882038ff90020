Imports System.Text.RegularExpressions

''' <summary>
''' The user option, defaults, dashboard and quick view pages, and the system print, backup, import
''' template, contact format and RFP pages: each setting saved and read back where the program uses it.
''' </summary>
Partial Public Class PreferencesTests

    ''' <summary>
    ''' A page opened as Admin from the Preferences page, in one session all these tests share: each
    ''' login keeps a database connection for its session, so a login per step runs the pool dry.
    ''' </summary>
    Private Function AdminAt(ByVal page As String) As Browser
        ' Every call logs in with the same three values, so all tests here share one named Admin
        ' session and do not each open their own.
        Dim b = New Browser(_f).Login("Admin", "Admin", "prefs-users-system")
        ' After the login, the page it redirects to is requested, with the leading slash trimmed
        ' so the path is relative like every other path passed to Get.
        b.Get(b.Location.TrimStart("/"c))
        b.Get("Preference/Preference.aspx?Page=Preference")
        If Not b.Html.Contains("target=""ifPreference""") Then ' the web app restarted (its bin changed) and lost the session
            ' The entry removed is keyed by the session name, user and password given to Login,
            ' joined by bars, so the next Login cannot hand back the lost session.
            _f.SharedLogins.Remove("prefs-users-system|Admin|Admin")
            b = New Browser(_f).Login("Admin", "Admin", "prefs-users-system")
            b.Get(b.Location.TrimStart("/"c))
            b.Get("Preference/Preference.aspx?Page=Preference")
        End If
        ' The HTML is the assertion message, so a failure shows the page the server returned.
        Assert.True(b.Status = 200, b.Html)
        ' The Preferences frame page is loaded before the page asked for, so the returned browser
        ' has always passed through it.
        b.Get(page)
        Assert.True(b.Status = 200, b.Html)
        Return b
    End Function

    ''' <summary>UsersDetails: a new user (in the default workgroup, made on WorkGroupSecurity when there is none).</summary>
    Private Sub NewUser(ByVal name As String, ByVal login As String, ByVal password As String)
        ' The default workgroup is made at most once; later calls find it and go straight to the
        ' users page.
        If CInt(_f.Scalar("SELECT COUNT(*) FROM security_group WHERE is_default <> 0")) = 0 Then
            Dim g = AdminAt("Preference/WorkGroupSecurity.aspx")
            ' An image button posts as name.x and name.y, so any coordinates stand for a click.
            Ok(g.Submit("Preference/WorkGroupSecurity.aspx", "btnAddRecord.x=1", "btnAddRecord.y=1"))
            ' The name found for the empty row's txtname box is reused with that part swapped out,
            ' so the group name, default flag and changed-row marker all address the same grid
            ' row.
            Dim field = EmptyRowField(g, "gridGroup", "txtname")
            ' Without the hdnRowChanged marker the save postback would have no changed row to
            ' store. The new group is posted as Staff and checked as default.
            Ok(g.Submit("Preference/WorkGroupSecurity.aspx", field & "=Staff", field.Replace("txtname", "chkDefault") & "=on",
                        field.Replace("txtname", "hdnRowChanged") & "=RowChanged", "__EVENTTARGET=lnkSave"))
        End If
        Dim b = AdminAt("Preference/UsersDetails.aspx")
        ' The user is posted as one caret-separated value: name, login in upper case, login,
        ' password. For name "x", login "ab" and password "pw" this posts "x^AB^ab^pw".
        Ok(b.Submit("Preference/UsersDetails.aspx", $"hdnUserDetails={name}^{login.ToUpper()}^{login}^{password}", "btnDone=Done"))
        ' Exactly one user must now have this login, so each test that calls NewUser passes its
        ' own login.
        Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM user_table WHERE user_logon = @p0", login)))
    End Sub

    ''' <summary>The postback target of a user's Select link in a page's user grid.</summary>
    Private Function SelectLink(ByVal b As Browser, ByVal login As String) As String
        ' Both sides of the comparison are lowercased, so a Guid from the database matches the
        ' grid's text whatever its case.
        Dim id As String = _f.Scalar("SELECT user_id FROM user_table WHERE user_logon = @p0", login).ToString().ToLower()
        ' Each user row opens with a hidden cell holding a 36-character id, so this list holds the
        ' ids in row order.
        Dim ids = Regex.Matches(b.Html, "<tr[^>]*>\s*<td[^>]* class=""hide"">([0-9a-fA-F-]{36})</td>").Cast(Of Match)().Select(Function(m) m.Groups(1).Value.ToLower()).ToList()
        ' The Select links' postback targets appear in HTML-encoded form, with &#39; for each
        ' apostrophe, and are collected in page order.
        Dim selects = Regex.Matches(b.Html, "__doPostBack\(&#39;(gridUser\$ctl\d+\$ctl\d+)&#39;,&#39;&#39;\)"">Select<").Cast(Of Match)().Select(Function(m) m.Groups(1).Value).ToList()
        ' The n-th id is paired with the n-th Select link. If the login is not in the grid,
        ' IndexOf gives -1 and the lookup throws.
        Return "__EVENTTARGET=" & selects(ids.IndexOf(id))
    End Function

    <Fact>
    Public Sub UsersOtherOptions_ToDoLookAhead_IsTheDashboardsToDoRange()
        ' The task falls 20 days ahead, outside the dashboard's range before the save and inside
        ' the 30 days saved below.
        _f.Scalar("INSERT INTO event (name, event_type_id, event_date, flag_progress_done, ol_client_id) VALUES ('Renew permit', '00000002-0000-0000-0000-000000000000', @p0, 0, 1)", DateTime.Today.AddDays(20))
        ' The task is given to Admin, whose dashboard is checked.
        _f.Scalar("INSERT INTO event_attendee (event_attendee_id, event_id, user_id) SELECT NEWID(), event_id, @p0 FROM event WHERE name = 'Renew permit'", _f.AdminID)
        Dim b = AdminAt("Main/Dashboard.aspx")
        ' The item's absence here proves the range in force before the save stops short of 20
        ' days.
        Assert.DoesNotContain("Renew permit", b.Html)
        Try
            b.Get("Preference/UsersOtherOptions.aspx")
            ' Admin's row is selected first, so the options saved next are stored against Admin.
            Ok(b.Submit("Preference/UsersOtherOptions.aspx", SelectRow(b, "Admin"), "__EVENTTARGET=SELECTROW"))
            Ok(b.Submit("Preference/UsersOtherOptions.aspx", "txtTodoLookAhead=30", "ddCalendarView=Monthly", "chkShowColorScheme=on", "__EVENTTARGET=lnkSave"))
            ' The calendar view is read straight from Admin's user row to prove the save reached
            ' the database, not only the form.
            Assert.Equal("Monthly", _f.Scalar("SELECT calendar_view FROM user_table WHERE user_id = @p0", _f.AdminID))
            b.Get("Preference/UsersOtherOptions.aspx")
            ' The page is reloaded so both checks read what was stored, not what was just posted.
            Assert.Matches("id=""chkShowColorScheme""[^>]*checked=""checked""", b.Html)
            Assert.Contains("<option selected=""selected"" value=""Monthly"">Monthly</option>", b.Html)
            b.Get("Main/Dashboard.aspx")
            ' With 30 days saved, the task 20 days out now shows (20 ≤ 30).
            Assert.Contains("Renew permit", b.Html)
        Finally
            ' Admin's two columns go back to NULL even when an assertion fails, since later
            ' dashboard checks run in the same session.
            _f.Scalar("UPDATE user_table SET todo_look_ahead = NULL, calendar_view = NULL WHERE user_id = @p0", _f.AdminID)
        End Try
    End Sub

    <Fact>
    Public Sub UsersOtherOptions_AWorkgroupChangedInTheUserList_IsSaved_ButNotForTheLastAdministrator()
        ' The new user starts in the default workgroup, whose id is read next as the staff group.
        NewUser("Gus Group", "gus", "gus-pw")
        Dim gus As Guid = CType(_f.Scalar("SELECT user_id FROM user_table WHERE user_logon = 'gus'"), Guid)
        Dim staff As String = _f.Scalar("SELECT security_group_id FROM user_table WHERE user_id = @p0", gus).ToString()
        ' This id is compared against Admin's workgroup after the refused move, and against the
        ' new user's after the allowed one.
        Const admins As String = "00000001-0000-0000-0000-000000000000"
        ' The lazy match runs from the user's id cell to the first ddGroup name after it, and
        ' Singleline lets it cross line breaks. It gives that row's control prefix, or an empty
        ' string when the id is not listed.
        Dim rowField = Function(b As Browser, id As String) Regex.Match(b.Html, "(?i)>" & id & "</td>.*?name=""(gridUser\$ctl\d+)\$ddGroup""", RegexOptions.Singleline).Groups(1).Value
        Dim page = AdminAt("Preference/UsersOtherOptions.aspx")
        Dim admin As String = rowField(page, _f.Scalar("SELECT user_id FROM user_table WHERE user_logon = 'Admin'").ToString())
        ' A grid change needs both the row's changed marker and the hdngridUserUpdated flag posted
        ' with the save.
        Ok(page.Submit("Preference/UsersOtherOptions.aspx", admin & "$ddGroup=" & staff, admin & "$hdnRowChanged=RowChanged", "hdngridUserUpdated=True", "__EVENTTARGET=lnkSave"))
        ' Moving Admin out is refused with this message, since no other administrator exists.
        Assert.Contains("The user account is the last Administrator account.", page.Html)
        ' The refusal must leave Admin's workgroup unchanged in the database, not only show the
        ' message.
        Assert.Equal(admins, _f.Scalar("SELECT security_group_id FROM user_table WHERE user_logon = 'Admin'").ToString())

        ' The row prefix is read again from the page returned by the refused save.
        Dim row As String = rowField(page, gus.ToString())
        ' Moving the new user into the admins group gives the database a second administrator.
        Ok(page.Submit("Preference/UsersOtherOptions.aspx", row & "$ddGroup=" & admins, row & "$hdnRowChanged=RowChanged", "hdngridUserUpdated=True", "__EVENTTARGET=lnkSave"))
        Try
            Assert.Equal(admins, _f.Scalar("SELECT security_group_id FROM user_table WHERE user_id = @p0", gus).ToString())
        Finally ' the other tests here count on Admin being the only administrator
            ' A fresh page is loaded, so the row prefix used to move the user back comes from the
            ' current grid.
            page = AdminAt("Preference/UsersOtherOptions.aspx")
            row = rowField(page, gus.ToString())
            Ok(page.Submit("Preference/UsersOtherOptions.aspx", row & "$ddGroup=" & staff, row & "$hdnRowChanged=RowChanged", "hdngridUserUpdated=True", "__EVENTTARGET=lnkSave"))
        End Try
        ' The check after the Finally proves the move back was saved.
        Assert.Equal(staff, _f.Scalar("SELECT security_group_id FROM user_table WHERE user_id = @p0", gus).ToString())
    End Sub

    <Fact>
    Public Sub UsersOtherOptions_MaintainState_ReopensTheContactsOnTheLastContact()
        ' A fresh id keeps this contact apart from every other contact in the database.
        Dim dana As Guid = Guid.NewGuid()
        _f.Scalar("INSERT INTO contact (contact_id, contact_name, company_name, ol_client_id) VALUES (@p0, 'Mae Maintain', 'Maintain Co', 1)", dana)
        ' The contact gets an address on tab 1 along with its row.
        _f.Scalar("INSERT INTO address (address_id, contact_id, tab_number, address1, ol_client_id) VALUES (NEWID(), @p0, 1, '4 Keel St', 1)", dana)
        Dim b = AdminAt("Preference/UsersOtherOptions.aspx")
        Ok(b.Submit("Preference/UsersOtherOptions.aspx", SelectRow(b, "Admin"), "__EVENTTARGET=SELECTROW"))
        ' Only the maintain-state box is posted with the save, after Admin's row was selected
        ' above.
        Ok(b.Submit("Preference/UsersOtherOptions.aspx", "chkMaintainState=on", "__EVENTTARGET=lnkSave"))
        Try
            ' Opening the contact is what records it as Admin's last selected contact.
            Ok(b.Get("Contact/ContactEdit.aspx?Page=Contact&ContactId=" & dana.ToString()))
            ' The registry row for Admin and the CONTACTS module holds the contact's id.
            Assert.Equal(dana, Guid.Parse(_f.Scalar("SELECT selectedID FROM user_Registry WHERE user_id = @p0 AND module_name = 'CONTACTS'", _f.AdminID).ToString()))
            ' With maintain state on, the contact list request lands on the last contact instead.
            Ok(b.Get("Contact/ContactList.aspx?Page=Contact"))
            Assert.Contains("id=""hdnContactFormat""", b.Html) ' the contact page, not the list
            Assert.Contains("Mae Maintain", b.Html)
        Finally
            ' Maintain state is switched off again even if an assertion fails, so later
            ' contact-list requests in this session open the list.
            b.Get("Preference/UsersOtherOptions.aspx")
            Ok(b.Submit("Preference/UsersOtherOptions.aspx", SelectRow(b, "Admin"), "__EVENTTARGET=SELECTROW"))
            ' An empty value posts the box unchecked.
            Ok(b.Submit("Preference/UsersOtherOptions.aspx", "chkMaintainState=", "__EVENTTARGET=lnkSave"))
        End Try
        ' The flag stored for Admin must read 0 after the switch-off.
        Assert.Equal(0, CInt(_f.Scalar("SELECT flag_maintain_state FROM user_table WHERE user_id = @p0", _f.AdminID)))
        Assert.Contains("id=""gridContacts""", Ok(b.Get("Contact/ContactList.aspx?Page=Contact")).Html) ' the list again
    End Sub

    <Fact>
    Public Sub UsersDefaults_ChargeRate_IsTheNextNewUsersBillRate()
        Dim b = AdminAt("Preference/UsersDefaults.aspx")
        ' The charge rate 125 and cost rate 60 are saved as defaults before any new user exists.
        Ok(b.Submit("Preference/UsersDefaults.aspx", "txtChargeRate=125", "txtCostRate=60", "__EVENTTARGET=lnkSave"))
        Try
            b.Get("Preference/UsersDefaults.aspx")
            ' The pattern allows any non-digit text such as a currency sign before 60.00, so only
            ' the number's value and two decimals are fixed.
            Assert.Matches("value=""[^""0-9]*60\.00"" name=""txtCostRate""", b.Html)
            ' A user made after the save takes both rates from the defaults.
            NewUser("Rae Rated", "rae", "rae-pw")
            ' The new user's HR row is found through the login, and its bill rate must equal the
            ' saved charge rate.
            Assert.Equal(125.0, CDbl(_f.Scalar("SELECT h.bill_rate FROM user_hr h JOIN user_table u ON u.user_id = h.user_id WHERE u.user_logon = 'rae'")))
            Assert.Equal(60.0, CDbl(_f.Scalar("SELECT h.cost_rate FROM user_hr h JOIN user_table u ON u.user_id = h.user_id WHERE u.user_logon = 'rae'")))
        Finally
            ' Every defaults row is deleted, so later new users start without these rates.
            _f.Scalar("DELETE FROM preferences_user_defaults")
        End Try
    End Sub

    <Fact>
    Public Sub UsersDefaults_TheReminderLeadTime_IsWhatTheEventNotificationUses()
        ' The call starts 60 minutes from now, an example traced against the reminder lead times
        ' below.
        _f.Scalar("INSERT INTO event (name, event_date, start_datetime, ol_client_id) VALUES ('Client call', @p0, @p1, 1)", DateTime.Today, DateTime.Now.AddMinutes(60))
        _f.Scalar("INSERT INTO event_attendee (event_attendee_id, event_id, user_id) SELECT NEWID(), event_id, @p0 FROM event WHERE name = 'Client call'", _f.AdminID)
        Dim b = AdminAt("Preference/UsersDefaults.aspx")
        ' The page starts from a lead time of 15 minutes.
        Assert.Contains("value=""15"" name=""txtEventNotify""", b.Html)
        Try
            ' With 90 minutes saved, the call 60 minutes away is inside the window (60 ≤ 90).
            Ok(b.Submit("Preference/UsersDefaults.aspx", "txtEventNotify=90", "__EVENTTARGET=lnkSave"))
            b.Get("AOAjax.ashx?CustomCall=notificationcheck")
            Assert.Contains("Client call", b.Html)
            b.Get("Preference/UsersDefaults.aspx")
            ' Checking chkEventNotify turns the reminders off, and the check then answers only
            ' "Off".
            Ok(b.Submit("Preference/UsersDefaults.aspx", "chkEventNotify=on", "__EVENTTARGET=lnkSave"))
            Assert.Equal("Off", b.Get("AOAjax.ashx?CustomCall=notificationcheck").Html)
        Finally
            b.Get("Preference/UsersDefaults.aspx")
            ' The lead time goes back to 15 and the box is posted empty, even if an assertion
            ' fails.
            Ok(b.Submit("Preference/UsersDefaults.aspx", "txtEventNotify=15", "chkEventNotify=", "__EVENTTARGET=lnkSave"))
        End Try
        ' With 15 minutes the call 60 minutes away falls outside the window, so it is missing
        ' while reminders are on.
        b.Get("AOAjax.ashx?CustomCall=notificationcheck")
        Assert.NotEqual("Off", b.Html)
        Assert.DoesNotContain("Client call", b.Html)
    End Sub

    <Fact>
    Public Sub UsersDefaults_TheUsersPickedForUpdateNotices_StayPicked()
        Dim b = AdminAt("Preference/UsersDefaults.aspx")
        ' The checkbox name is taken from the grid row whose next cell reads Admin.
        Dim box As String = Regex.Match(b.Html, "name=""(gridUsersForNotification\$ctl\d+\$chkSelect)""[^<]*</td><td>Admin</td>").Groups(1).Value
        ' CountHiddenField carries the number of boxes checked alongside the box itself, here 1.
        Ok(b.Submit("Preference/UsersDefaults.aspx", box & "=on", "CountHiddenField=1", "__EVENTTARGET=lnkSave"))
        Try
            b.Get("Preference/UsersDefaults.aspx")
            ' The summary box shows the count as "1 Selected".
            Assert.Contains("value=""1 Selected"" name=""txtRemindersFor""", b.Html)
            Assert.Matches("name=""" & Regex.Escape(box) & """ checked=""checked""", b.Html)
        Finally
            ' Admin is unpicked with a count of 0 even if an assertion fails.
            Ok(b.Submit("Preference/UsersDefaults.aspx", box & "=", "CountHiddenField=0", "__EVENTTARGET=lnkSave"))
        End Try
        b.Get("Preference/UsersDefaults.aspx")
        ' With no user picked, the summary reads "All Users" and the box is unchecked.
        Assert.Contains("value=""All Users"" name=""txtRemindersFor""", b.Html)
        Assert.DoesNotMatch("name=""" & Regex.Escape(box) & """ checked=""checked""", b.Html)
    End Sub

    <Fact>
    Public Sub UsersDashboards_TheDefaultDashboardPicked_IsTheOneItsSetupOpensWith()
        NewUser("Dot Dash", "dot", "dot-pw")
        Dim todo As String = _f.Scalar("SELECT h.home_id FROM home h JOIN user_table u ON u.user_id = h.user_id WHERE u.user_logon = 'dot' AND h.home_name = 'ToDo'").ToString()
        Dim b = AdminAt("Preference/UsersDashboards.aspx")
        ' Selecting the new user fills the default-dashboard list with that user's dashboards.
        Ok(b.Submit("Preference/UsersDashboards.aspx", SelectLink(b, "dot")))
        ' In this list the dashboard's name is shown with a leading asterisk.
        Assert.Contains($"value=""{todo}"">*ToDo</option>", b.Html)
        Ok(b.Submit("Preference/UsersDashboards.aspx", "ddHomeDefault=" & todo, "cmdSaveHomeDefault1.x=1", "cmdSaveHomeDefault1.y=1")) ' the save icon
        ' The pick is stored on the user's row as home_screen_id.
        Assert.Equal(todo, _f.Scalar("SELECT home_screen_id FROM user_table WHERE user_logon = 'dot'").ToString())
        b.Get("Preference/UsersDashboards.aspx") ' opens again on the user last picked
        Assert.Contains($"<option selected=""selected"" value=""{todo}"">*ToDo</option>", b.Html)

        ' The cmdDefault button answers with a script that opens the user's dashboard setup page.
        Ok(b.Submit("Preference/UsersDashboards.aspx", "cmdDefault.x=1", "cmdDefault.y=1"))
        ' The setup URL, user id included, is taken from the window.open call in that script.
        Dim setup As String = Regex.Match(b.Html, "window.open\('(UsersDashBoardsDefault\.aspx\?UserID=[^']+)'").Groups(1).Value
        b.Get("Preference/" & setup)
        ' The setup page shows the same dashboard selected, its name without the asterisk.
        Assert.Contains($"<option selected=""selected"" value=""{todo}"">ToDo</option>", b.Html)
    End Sub

    <Fact>
    Public Sub UsersDashboards_TheUserFilter_ListsTheUsersItFinds_AndIsDroppedWhenItFindsNone()
        NewUser("Fern Filter", "fern", "fern-pw")
        Dim fern As String = _f.Scalar("SELECT user_id FROM user_table WHERE user_logon = 'fern'").ToString().ToLower()
        Const page As String = "Preference/UsersDashboards.aspx"
        ' A user row here is one whose hidden id cell is followed by a second hidden cell; the ids
        ' come out lowercased to match the one read above.
        Dim listed = Function(p As Browser) Regex.Matches(p.Html, "<tr[^>]*>\s*<td[^>]* class=""hide"">([0-9a-fA-F-]{36})</td><td[^>]* class=""hide"">").Cast(Of Match)().Select(Function(m) m.Groups(1).Value.ToLower()).ToList()
        Dim b = AdminAt(page)
        ' The unfiltered count is kept to compare with the list shown once a filter finds nobody.
        Dim all As Integer = listed(b).Count
        Try
            ' Checking the filter box with a start text posts back at once through chkFilter.
            Ok(b.Submit(page, "chkFilter=on", "txtStart=Fern", "__EVENTTARGET=chkFilter"))
            ' The filter lists only the new user.
            Assert.Equal({fern}, listed(b))
            ' A filter that finds nobody is applied through the ApplyFilter target.
            Ok(b.Submit(page, "chkFilter=on", "txtStart=Nobody", "__EVENTTARGET=ApplyFilter"))
            Assert.Contains("No users match this filter criteria.", b.Html)
            ' A filter that finds nobody leaves the full list showing and the filter box
            ' unchecked, as these checks require.
            Assert.Equal(all, listed(b).Count)
            Assert.DoesNotMatch("id=""chkFilter""[^>]*checked", b.Html)
        Finally ' the filter stays with the session
            Ok(b.Submit(page, "chkFilter=", "__EVENTTARGET=chkFilter"))
        End Try
    End Sub

    <Fact>
    Public Sub UsersDashBoardsDefault_ANewDashboardNamed_IsOfferedAsTheUsersDefault()
        NewUser("Bo Board", "bo", "bo-pw")
        Dim id As String = _f.Scalar("SELECT user_id FROM user_table WHERE user_logon = 'bo'").ToString()
        Dim page As String = "Preference/UsersDashBoardsDefault.aspx?UserID=" & id
        Dim b = AdminAt(page)
        ' Adding a dashboard stores a row named "Please input name" for this user, found next by
        ' that name.
        Ok(b.Submit(page, "btnAddNew=btnAddNew"))
        Dim home = _f.Scalar("SELECT home_id FROM home WHERE user_id = @p0 AND home_name = 'Please input name'", Guid.Parse(id))
        ' Each row of existing dashboards opens with a hidden id cell followed by the postback
        ' link that selects it.
        Dim rows = Regex.Matches(b.Html, "<td class=""hide"">([0-9a-fA-F-]{36})</td><td><a href=""javascript:__doPostBack\(&#39;(gridExisting\$ctl\d+\$ctl\d+)&#39;").Cast(Of Match)().ToList()
        ' First throws if the new dashboard is not listed. The id is lowercased to match the
        ' Guid's text.
        Dim pick = rows.First(Function(m) m.Groups(1).Value.ToLower() = home.ToString())
        ' Selecting the row loads its name and description into the edit fields.
        Ok(b.Submit(page, "__EVENTTARGET=" & pick.Groups(2).Value))
        ' The rename and the default pick are saved in one postback.
        Ok(b.Submit(page, "txtName=Site Work", "txtDesc=Field staff board", "ddHomeDefault=" & home.ToString(), "__EVENTTARGET=lnkSave"))
        Assert.Equal("Site Work", _f.Scalar("SELECT home_name FROM home WHERE home_id = @p0", home))
        ' Picking it as the default stores its id on the user's row.
        Assert.Equal(home, _f.Scalar("SELECT home_screen_id FROM user_table WHERE user_id = @p0", Guid.Parse(id)))

        b.Get("Preference/UsersDashboards.aspx")
        Ok(b.Submit("Preference/UsersDashboards.aspx", SelectLink(b, "bo")))
        ' Reopened for this user, the dashboards page shows the renamed dashboard selected.
        Assert.Contains($"<option selected=""selected"" value=""{home}"">Site Work</option>", b.Html)
    End Sub

    <Fact>
    Public Sub UsersDashBoardsDefault_ADashboardDuplicated_AndTheCopyDeleted()
        NewUser("Cole Copy", "cole", "cole-pw")
        Dim id As Guid = CType(_f.Scalar("SELECT user_id FROM user_table WHERE user_logon = 'cole'"), Guid)
        ' The dashboard count before any change, checked again at the end.
        Dim homes As Integer = CInt(_f.Scalar("SELECT COUNT(*) FROM home WHERE user_id = @p0", id))
        Dim page As String = "Preference/UsersDashBoardsDefault.aspx?UserID=" & id.ToString()
        Dim b = AdminAt(page)
        Ok(b.Submit(page, "btnAddNew=btnAddNew"))
        Dim home = _f.Scalar("SELECT home_id FROM home WHERE user_id = @p0 AND home_name = 'Please input name'", id).ToString()
        ' The select link is found in the row whose hidden cell holds the new dashboard's id.
        Dim pick As String = Regex.Match(b.Html, "<td[^>]*>" & home & "</td><td><a href=""javascript:__doPostBack\(&#39;(gridExisting\$ctl\d+\$ctl\d+)&#39;").Groups(1).Value
        Ok(b.Submit(page, "__EVENTTARGET=" & pick))
        ' Duplicating copies the selected dashboard, name included, so two rows now share its
        ' name.
        Ok(b.Submit(page, "btnDuplicate=btnDuplicate"))
        Assert.Equal(2, CInt(_f.Scalar("SELECT COUNT(*) FROM home WHERE user_id = @p0 AND home_name = 'Please input name'", id)))
        ' The copy is the dashboard with that name whose id differs from the original's.
        Dim copy = _f.Scalar("SELECT home_id FROM home WHERE user_id = @p0 AND home_name = 'Please input name' AND home_id <> @p1", id, Guid.Parse(home)).ToString()
        ' The copy must hold six element rows, as this assertion fixes.
        Assert.Equal(6, CInt(_f.Scalar("SELECT COUNT(*) FROM home_elements WHERE home_id = @p0", Guid.Parse(copy))))

        ' The copy's select link is read from the page returned by the duplicate.
        pick = Regex.Match(b.Html, "<td[^>]*>" & copy & "</td><td><a href=""javascript:__doPostBack\(&#39;(gridExisting\$ctl\d+\$ctl\d+)&#39;").Groups(1).Value
        Ok(b.Submit(page, "__EVENTTARGET=" & pick))
        Ok(b.Submit(page, "btnDelete=btnDelete"))
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM home WHERE home_id = @p0", Guid.Parse(copy))))
        ' Only the copy is gone, so the count is one more than at the start: a user who began with
        ' 3 dashboards ends with 4.
        Assert.Equal(homes + 1, CInt(_f.Scalar("SELECT COUNT(*) FROM home WHERE user_id = @p0", id)))
        ' The copy's id must also be gone from the returned page.
        Assert.DoesNotContain(copy, b.Html)
    End Sub

    <Fact>
    Public Sub UsersDashboards_APortalTurnedOn_IsAnElementTheUsersDashboardCanShow()
        Dim portal As Guid = Guid.NewGuid(), layout As Guid = Guid.NewGuid()
        ' The portal is stored as a Grid item with the description Open Projects.
        _f.Scalar("INSERT INTO home_master_items (home_master_item_id, form_name, item_type, description) VALUES (@p0, 'OpenProjects', 'Grid', 'Open Projects')", portal)
        _f.Scalar("INSERT INTO home_master (home_master_id, form_name, description) VALUES (@p0, 'TwoPanels', 'Two Panels')", layout)
        ' The layout gets a tab with two windows, which the element count below depends on.
        _f.Scalar("INSERT INTO home_master_tabs (home_master_tab_id, nr_windows, home_master_id) VALUES (NEWID(), 2, @p0)", layout)
        NewUser("Eli Element", "eli", "eli-pw")
        Dim id As String = _f.Scalar("SELECT user_id FROM user_table WHERE user_logon = 'eli'").ToString()

        Dim b = AdminAt("Preference/UsersDashboards.aspx")
        Ok(b.Submit("Preference/UsersDashboards.aspx", SelectLink(b, "eli")))
        ' The portal's row runs from its id cell to the end of that row, so the checkbox and link
        ' below come from it alone.
        Dim row As String = Regex.Match(b.Html, "<td[^>]*>" & portal.ToString() & "</td>.*?</tr>", RegexOptions.Singleline).Value
        Dim box As String = Regex.Match(row, "name=""(gridHomePortals\$ctl\d+\$chkActive)""").Groups(1).Value
        ' The row's own postback link saves that row's checkbox.
        Dim save As String = Regex.Match(row, "__doPostBack\(&#39;(gridHomePortals\$ctl\d+\$ctl\d+)&#39;").Groups(1).Value
        Ok(b.Submit("Preference/UsersDashboards.aspx", box & "=on", "__EVENTTARGET=" & save))
        ' Turning the portal on stores one row linking the user to it.
        Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM user_home_master_items WHERE user_id = @p0 AND home_master_item_id = @p1", Guid.Parse(id), portal)))

        ' The user's dashboard setup: a new dashboard laid out in two panels, the first showing the portal.
        Dim page As String = "Preference/UsersDashBoardsDefault.aspx?UserID=" & id
        b.Get(page)
        Ok(b.Submit(page, "btnAddNew=btnAddNew"))
        Dim home = _f.Scalar("SELECT home_id FROM home WHERE user_id = @p0 AND home_name = 'Please input name'", Guid.Parse(id)).ToString()
        Dim pick As String = Regex.Match(b.Html, "<td[^>]*>" & home & "</td><td><a href=""javascript:__doPostBack\(&#39;(gridExisting\$ctl\d+\$ctl\d+)&#39;").Groups(1).Value
        Ok(b.Submit(page, "__EVENTTARGET=" & pick))
        ' Picking the layout posts back through the list itself, and the choice is stored on the
        ' dashboard.
        Ok(b.Submit(page, "ddLayoutUsed=" & layout.ToString(), "__EVENTTARGET=ddLayoutUsed"))
        Assert.Equal(layout, _f.Scalar("SELECT home_master_id FROM home WHERE home_id = @p0", Guid.Parse(home)))
        ' The portal is now offered as an element, its description followed by its type in
        ' brackets.
        Assert.Contains($"<option value=""{portal}"">Open Projects [Grid]</option>", b.Html)
        ' The first element row's prefix is taken; its save link is found next.
        Dim element As String = Regex.Match(b.Html, "name=""(gridElements\$ctl\d+)\$ddSelectedElement""").Groups(1).Value
        ' The prefix is escaped because it holds $ signs, which are regex anchors.
        Dim elementSave As String = Regex.Match(b.Html, "__doPostBack\(&#39;(" & Regex.Escape(element) & "\$ctl\d+)&#39;").Groups(1).Value
        Ok(b.Submit(page, element & "$ddSelectedElement=" & portal.ToString(), "__EVENTTARGET=" & elementSave))
        ' The element row stores the layout id as master_item_id and the portal id, as text, as
        ' element_form_id.
        Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM home_elements WHERE home_id = @p0 AND master_item_id = @p1 AND element_form_id = @p2", Guid.Parse(home), layout, portal.ToString())))
        ' The dashboard holds two elements for the layout's two windows.
        Assert.Equal(2, CInt(_f.Scalar("SELECT COUNT(*) FROM home_elements WHERE home_id = @p0 AND master_item_id = @p1", Guid.Parse(home), layout)))
    End Sub

    <Fact>
    Public Sub UsersDashboards_ANewChartCategory_IsTurnedOnForTheUser()
        NewUser("Cy Chart", "cy", "cy-pw")
        Dim id As Guid = CType(_f.Scalar("SELECT user_id FROM user_table WHERE user_logon = 'cy'"), Guid)
        Dim b = AdminAt("Preference/UsersDashboards.aspx")
        Ok(b.Submit("Preference/UsersDashboards.aspx", SelectLink(b, "cy")))
        ' New categories are typed into the grid's footer row, whose prefix is found here.
        Dim footer As String = Regex.Match(b.Html, "name=""(gridChartCategory\$ctl\d+)\$txtFooterChartCategory""").Groups(1).Value
        Ok(b.Submit("Preference/UsersDashboards.aspx", footer & "$txtFooterChartCategory=Finance", "__EVENTTARGET=" & footer & "$lnkInsert"))
        ' The category is found by name; its id locates its grid row.
        Dim category As String = _f.Scalar("SELECT chart_category_id FROM chart_categories WHERE name = 'Finance'").ToString()
        Dim row As String = Regex.Match(b.Html, "<td[^>]*>" & category & "</td>.*?</tr>", RegexOptions.Singleline).Value
        Dim box As String = Regex.Match(row, "name=""(gridChartCategory\$ctl\d+\$chkActive)""").Groups(1).Value
        ' The row's own postback link saves its checkbox.
        Dim save As String = Regex.Match(row, "__doPostBack\(&#39;(gridChartCategory\$ctl\d+\$ctl\d+)&#39;").Groups(1).Value
        Ok(b.Submit("Preference/UsersDashboards.aspx", box & "=on", "__EVENTTARGET=" & save))
        ' Turning the category on stores one row for this user and category.
        Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM user_chart_categories WHERE user_id = @p0 AND chart_category_id = @p1", id, Guid.Parse(category))))
        b.Get("Preference/UsersDashboards.aspx")
        ' After a reload, the row still holds the name and shows the box checked.
        row = Regex.Match(b.Html, "<td[^>]*>" & category & "</td>.*?</tr>", RegexOptions.Singleline).Value
        Assert.Matches("value=""Finance""", row)
        Assert.Matches("name=""gridChartCategory\$ctl\d+\$chkActive"" checked=""checked""", row)
    End Sub

    <Fact>
    Public Sub UsersDashboards_ASystemChartCategory_CannotBeRenamedOrDeleted_AnotherCanBeDeleted()
        Dim system As Guid = Guid.NewGuid(), own As Guid = Guid.NewGuid()
        ' A system category, marked by flag_system = 1.
        _f.Scalar("INSERT INTO chart_categories (chart_category_id, name, sort_order, flag_system, ol_client_id) VALUES (@p0, 'Standard', 0, 1, 1)", system)
        ' A category with flag_system = 0, which the test expects to be deletable.
        _f.Scalar("INSERT INTO chart_categories (chart_category_id, name, sort_order, flag_system, ol_client_id) VALUES (@p0, 'Scratch', 0, 0, 1)", own)
        Dim b = AdminAt("Preference/UsersDashboards.aspx")
        Ok(b.Submit("Preference/UsersDashboards.aspx", SelectLink(b, "Admin")))
        Dim row As String = Regex.Match(b.Html, "<td[^>]*>" & system.ToString() & "</td>.*?</tr>", RegexOptions.Singleline).Value
        ' The system category's name shows with a leading asterisk in a read-only box.
        Assert.Contains("value=""*Standard"" readonly=""ReadOnly""", row)
        ' The system category's row has no delete control.
        Assert.DoesNotContain("lnkChartCategoryDelete", row)
        row = Regex.Match(b.Html, "<td[^>]*>" & own.ToString() & "</td>.*?</tr>", RegexOptions.Singleline).Value
        Dim delete As String = Regex.Match(row, "name=""(gridChartCategory\$ctl\d+\$lnkChartCategoryDelete)""").Groups(1).Value
        ' The delete control is an image button, so it posts as .x/.y coordinates.
        Ok(b.Submit("Preference/UsersDashboards.aspx", delete & ".x=1", delete & ".y=1"))
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM chart_categories WHERE chart_category_id = @p0", own)))
        ' The system category is still stored after the other one is deleted.
        Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM chart_categories WHERE chart_category_id = @p0", system)))
    End Sub

    <Fact>
    Public Sub UsersQuickView_AUserBelowTheThreshold_IsShownInRed()
        NewUser("Quinn Quick", "quinn", "quinn-pw")
        Dim user = _f.Scalar("SELECT user_id FROM user_table WHERE user_logon = 'quinn'")
        Dim project As Guid = Guid.NewGuid()
        _f.Scalar("INSERT INTO project (project_id, project_number, project_name, status, project_type_display, ol_client_id) VALUES (@p0, 'QV-1', 'Quay Offices', 'Active', 'Billable', 1)", project)
        ' Monday 2 February 2026 (the same in either date order): 8 hours required, 4 chargeable hours worked.
        _f.Scalar("INSERT INTO time_expense (time_expense_id, project_id, user_id, slip_date, slip_type_id, charge_status_id, hours, ol_client_id) VALUES (NEWID(), @p0, @p1, @p2, 1, 1, 4, 1)", project, user, New DateTime(2026, 2, 2))
        Dim b = AdminAt("Preference/UsersQuickView.aspx")
        ' The threshold is typed as a percentage and stored as a fraction: 75 becomes 0.75.
        Ok(b.Submit("Preference/UsersQuickView.aspx", "txtEfficiencyThreshold=75", "__EVENTTARGET=lnkSave"))
        Assert.Equal(0.75, CDbl(_f.Scalar("SELECT eff_threshold FROM ol_client")))
        ' hdnRange carries the range as its kind followed by the from and to dates, here one day.
        Ok(b.Submit("Preference/UsersQuickView.aspx", "hdnRange=Custom,02/02/2026,02/02/2026", "__EVENTTARGET=lnkRefresh"))
        ' The user's row starts at its hidden id cell; the match ignores case and spans lines.
        Dim row As String = Regex.Match(b.Html, "<tr[^>]*>\s*<td[^>]* class=""hide"">" & user.ToString() & "</td>.*?</tr>", RegexOptions.Singleline Or RegexOptions.IgnoreCase).Value
        Assert.Contains(">Quinn<", row)
        Assert.Matches(">4</td><td[^>]*>0</td><td[^>]*>0</td><td[^>]*>4</td><td[^>]*>8</td>", row) ' chargeable, non-chargeable, internal, total, required
        ' 4 hours worked against 8 required is 50%, below the 75% threshold, so the figure is red.
        Assert.Matches("<span id=""[^""]*lblWKEfficiency[^""]*"" style=""color:Red;"">50%</span>", row)

        ' A second click on the Efficiency heading sorts the most efficient first.
        Dim sort As String = Regex.Match(b.Html, "__doPostBack\(&#39;(gridEmployeeQuickView\$ctl\d+\$ctl\d+)&#39;,&#39;&#39;\)"">Efficiency<").Groups(1).Value
        ' The first click on Efficiency sorts the column one way; the second, below, reverses it.
        Ok(b.Submit("Preference/UsersQuickView.aspx", "__EVENTTARGET=" & sort))
        Ok(b.Submit("Preference/UsersQuickView.aspx", "__EVENTTARGET=" & sort))
        ' The first </tr> ends the header row, so the id captured is that of the first data row.
        Assert.Equal(user.ToString(), Regex.Match(b.Html, "id=""gridEmployeeQuickView"".*?</tr>\s*<tr>\s*<td[^>]* class=""hide"">([0-9a-f-]{36})</td>", RegexOptions.Singleline).Groups(1).Value)
    End Sub

    <Fact>
    Public Sub UsersQuickView_Print_HandsTheFiguresAndRangeToTheReportCenter()
        Dim b = AdminAt("Preference/UsersQuickView.aspx")
        ' The range is posted through its date fields rather than through hdnRange.
        Ok(b.Submit("Preference/UsersQuickView.aspx", "drsslip_date$txtfromdate=02/02/2026", "drsslip_date$txttodate=02/02/2026", "drsslip_date$ddlrange=Custom", "__EVENTTARGET=lnkPrint"))   ' typed dates make the range Custom
        ' The report URL carries a SelectionFormula key, captured in group 2 and used to look up
        ' the stored parameters.
        Dim open = Regex.Match(b.Html, "window\.open\('\.\./(Main/ReportCenter\.aspx\?LoadApp=CONTEXTREPORT&SessionName=ReportDocument_Employee\+Performance&sort=&SelectionFormula=(CR_SELFOR_[^']*))'")
        Assert.True(open.Success, b.Html)
        ' The parameters are stored in AOSTable under that key.
        Dim stored As String = CStr(_f.Scalar("SELECT ParamValue FROM AOSTable WHERE ParamName = @p0", open.Groups(2).Value))
        ' The stored value lists the five parameter names, then after "|." three quoted values and
        ' the two dates, whose day and month may carry a leading zero.
        Assert.Matches("^ControlHrs,firmThreshold,AverageEfficiency,FromDate,ToDate\|\.(""[^""]*"",){3}""0?2/0?2/2026 [^""]*"",""0?2/0?2/2026 [^""]*""$", stored)
        b.Get(open.Groups(1).Value)
        ' Following the URL must answer with a redirect.
        Assert.Equal(302, b.Status)
        ' The redirect goes on to the report centre's context report with a ReportCenterReportInfo
        ' value.
        Assert.Contains("/ReportCenter/Default.aspx?LoadApp=ContextReport&ReportCenterReportInfo=", b.Location)
    End Sub

    <Fact>
    Public Sub UsersQuickView_AUserWithoutThePreferencesPrivilege_SeesOnlyTheirOwnRow()
        NewUser("Vic Viewer", "vic", "vic-pw")
        Dim vic = _f.Scalar("SELECT user_id FROM user_table WHERE user_logon = 'vic'")
        ' The page is opened in the new user's own session, not the shared Admin one.
        Dim b = OpenAs("vic", "vic-pw", "Preference/UsersQuickView.aspx")
        ' The ids are read from rows that start with a hidden id cell.
        Dim ids = Regex.Matches(b.Html, "<tr>\s*<td[^>]* class=""hide"">([0-9a-f-]{36})</td>").Cast(Of Match)().Select(Function(m) m.Groups(1).Value).ToList()
        ' The grid holds only the user's own row.
        Assert.Equal({vic.ToString()}, ids)
        Assert.DoesNotContain("id=""lnkSave""", b.Html)
        ' Neither the save link nor the threshold box is rendered for this user.
        Assert.DoesNotContain("id=""txtEfficiencyThreshold""", b.Html)
    End Sub

    <Fact>
    Public Sub SystemPrintSetup_TheStandardLabel_IsTheContactPagesLabel()
        Dim folder As Guid = Guid.NewGuid()
        ' A system folder to hold the label templates.
        _f.Scalar("INSERT INTO pref_document_template (pref_document_template_id, file_title, is_system_folder, ol_client_id) VALUES (@p0, 'Labels', 1, 1)", folder)
        For Each title In {"Avery 5160", "Avery 5163"}
            ' Each template sits under the folder and is flagged as a label, with its title reused
            ' for the file name and path.
            _f.Scalar("INSERT INTO pref_document_template (pref_document_template_id, file_title, file_name, file_unc_path, parent_id, pref_document_type_id, is_label, ol_client_id) VALUES (NEWID(), @p0, @p1, @p2, @p3, NEWID(), 1, 1)",
                      title, title & ".dot", "/srv/templates/" & title & ".dot", folder)
        Next
        Dim b = AdminAt("Preference/SystemPrintSetup.aspx")
        ' The paper size, the second label and the report-print option are saved together.
        Ok(b.Submit("Preference/SystemPrintSetup.aspx", "ddStandardPaper=A4", "ddStandardLabel=Avery 5163", "chkReportPrint=on", "__EVENTTARGET=lnkSave"))
        b.Get("Preference/SystemPrintSetup.aspx")
        ' A reload must show all three saved values.
        Assert.Contains("<option selected=""selected"" value=""Avery 5163"">Avery 5163</option>", b.Html)
        Assert.Contains("<option selected=""selected"" value=""A4"">A4</option>", b.Html)
        Assert.Matches("id=""chkReportPrint""[^>]*checked=""checked""", b.Html)

        Dim contact = _f.Scalar("SELECT contact_id FROM contact WHERE contact_name = 'Dana Client'")
        b.Get("Contact/ContactEdit.aspx?Page=Contact&ContactId=" & contact.ToString())
        ' Only the contact page's label list is searched, so another list holding the same text
        ' cannot match.
        Dim labels As String = Regex.Match(b.Html, "<select[^>]*id=""ddLabel"".*?</select>", RegexOptions.Singleline).Value
        ' The label saved here is preselected on the contact page, whatever value its option
        ' carries.
        Assert.Matches("<option selected=""selected"" value=""[^""]*"">Avery 5163</option>", labels)
    End Sub

    <Fact>
    Public Sub SystemBackup_TheScheduleAndFolder_AreSavedAndReadBack()
        Dim b = AdminAt("Preference/SystemBackup.aspx")
        ' An hourly backup between hours 8 and 18, every 2 hours, on Monday and Friday.
        Ok(b.Submit("Preference/SystemBackup.aspx", "txtServerOS=Linux", "txtBackupPath=/srv/harbor/backups", "BackupType=optHourly",
                    "ddBetweenA=8", "ddBetweenB=18", "ddFrequency=2", "chkMonday=on", "chkFriday=on", "__EVENTTARGET=lnkSave"))
        Assert.Equal("/srv/harbor/backups", _f.Scalar("SELECT backup_path FROM ol_client"))
        ' The picked weekdays are stored as one string, joined by ChrW(254).
        Assert.Equal("Monday" & ChrW(254) & "Friday", _f.Scalar("SELECT backup_hourly_weekdays FROM ol_client"))
        b.Get("Preference/SystemBackup.aspx")
        ' A reload shows the hourly option checked.
        Assert.Matches("id=""optHourly""[^>]*checked=""checked""", b.Html)
        Assert.Contains("<div id=""pnlDaily"" style=""display:none;"">", b.Html) ' only the hourly schedule shows
        ' The end hour 18 comes back selected.
        Assert.Contains("<option selected=""selected"" value=""18"">18</option>", b.Html)
        Assert.Matches("id=""chkFriday""[^>]*checked=""checked""", b.Html)

        ' Switching to daily posts only the type and the hour.
        Ok(b.Submit("Preference/SystemBackup.aspx", "BackupType=optDaily", "ddBackupHour=22", "__EVENTTARGET=lnkSave"))
        ' The stored backup_type must read 1 once daily is saved.
        Assert.Equal(1, CInt(_f.Scalar("SELECT backup_type FROM ol_client")))
        b.Get("Preference/SystemBackup.aspx")
        Assert.Matches("id=""optDaily""[^>]*checked=""checked""", b.Html)
        ' The daily hour 22 comes back selected.
        Assert.Contains("<option selected=""selected"" value=""22"">22</option>", b.Html)
    End Sub

    <Fact>
    Public Sub CompanyRow_ALogoSetOnTheClass_IsSavedAsItsBytes()
        ' A short byte array, checked byte for byte after the save.
        Dim logo As Byte() = {&H89, &H50, &H4E, &H47, 0, 7}
        ' The update runs through InSession for the one ol_client row, found by its id, and must
        ' return True.
        Assert.True(_f.InSession(Function() New LorleNia.ol_client With {.home_logo = logo}.Update_ol_Client(Guid.Parse(_f.Scalar("SELECT id FROM ol_client").ToString()))))
        Try
            ' The stored value must equal the array element by element.
            Assert.Equal(logo, CType(_f.Scalar("SELECT home_logo FROM ol_client"), Byte()))
        Finally
            ' The logo is cleared even if the check fails.
            _f.Scalar("UPDATE ol_client SET home_logo = NULL")
        End Try
    End Sub

    <Fact>
    Public Sub ImportTemplates_ANewTemplate_IsOfferedWithItsFields()
        Const contacts As String = "00000001-0000-0000-0000-000000000000"
        ' Each destination field is added only when no field of that name exists, so repeated runs
        ' add no duplicates.
        For Each field In {"first_name", "last_name"}
            _f.Scalar("INSERT INTO import_destination (import_destination_id, field_name, field_type, import_type_id) SELECT NEWID(), @p0, 'Text', @p1 WHERE NOT EXISTS (SELECT 1 FROM import_destination WHERE field_name = @p0)", field, Guid.Parse(contacts))
        Next
        Dim b = AdminAt("Preference/ImportTemplates.aspx")
        ' Adding a template for the import type creates it with a title starting "New Import
        ' Template".
        Ok(b.Submit("Preference/ImportTemplates.aspx", "ddType=" & contacts, "btnAddTemplate.x=1", "btnAddTemplate.y=1"))
        ' In LIKE, the underscore matches any one character after the title's start.
        Dim template = _f.Scalar("SELECT import_template_id FROM import_template WHERE title LIKE 'New Import Template_%'")
        ' The new template starts with one source row per destination field: two here.
        Assert.Equal(2, CInt(_f.Scalar("SELECT COUNT(*) FROM import_source WHERE import_template_id = @p0", template)))
        Ok(b.Submit("Preference/ImportTemplates.aspx", "txtTitle=Outlook export", "txtDescription=Contacts from Outlook", "cmdSave.x=1", "cmdSave.y=1"))
        ' After this button, the last_name source row must point to a destination field.
        Ok(b.Submit("Preference/ImportTemplates.aspx", "btnDuplicateDestFields.x=1", "btnDuplicateDestFields.y=1"))
        Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM import_source WHERE import_template_id = @p0 AND field_name = 'last_name' AND import_destination_id IS NOT NULL", template)))

        b.Get("Preference/ImportTemplates.aspx")
        ' The saved title is offered in the template list under the template's id.
        Assert.Contains($"value=""{template}"">Outlook export</option>", b.Html)
        Assert.Contains("value=""Contacts from Outlook""", b.Html)
        Assert.Contains("value=""last_name""", b.Html)
    End Sub

    <Fact>
    Public Sub ImportTemplates_ASourceFieldAddedRenamedAndDeleted_ThenTheTemplateRemoved()
        Const contacts As String = "00000001-0000-0000-0000-000000000000"
        For Each field In {"first_name", "last_name"}
            _f.Scalar("INSERT INTO import_destination (import_destination_id, field_name, field_type, import_type_id) SELECT NEWID(), @p0, 'Text', @p1 WHERE NOT EXISTS (SELECT 1 FROM import_destination WHERE field_name = @p0)", field, Guid.Parse(contacts))
        Next
        Dim b = AdminAt("Preference/ImportTemplates.aspx")
        Ok(b.Submit("Preference/ImportTemplates.aspx", "ddType=" & contacts, "btnAddTemplate.x=1", "btnAddTemplate.y=1"))
        Dim template = _f.Scalar("SELECT import_template_id FROM import_template WHERE title LIKE 'New Import Template_%'")
        Dim footer As String = Regex.Match(b.Html, "name=""(gridSource\$ctl\d+)\$txtFooterDescription""").Groups(1).Value
        ' A source field is added from the grid's footer row.
        Ok(b.Submit("Preference/ImportTemplates.aspx", footer & "$txtFooterDescription=Job No", "__EVENTTARGET=" & footer & "$lnkInsert"))
        Dim source = _f.Scalar("SELECT import_source_id FROM import_source WHERE import_template_id = @p0 AND field_name = 'Job No'", template)

        ' The source row runs from its id cell to the end of that row, so the controls below come
        ' from it alone.
        Dim row As String = Regex.Match(b.Html, "<td[^>]*>" & source.ToString() & "</td>.*?</tr>", RegexOptions.Singleline).Value
        Dim name As String = Regex.Match(row, "name=""(gridSource\$ctl\d+\$txtfield_name)""").Groups(1).Value
        ' The row's update link posts a target and an argument such as Update$0; both must be
        ' sent.
        Dim save As Match = Regex.Match(row, "__doPostBack\(&#39;(gridSource[^&]*)&#39;,&#39;(Update\$\d+)&#39;\)")
        ' The new name is posted in the row's field name box with that target and argument.
        Ok(b.Submit("Preference/ImportTemplates.aspx", name & "=Project Number", "__EVENTTARGET=" & save.Groups(1).Value, "__EVENTARGUMENT=" & save.Groups(2).Value))
        Assert.Equal("Project Number", _f.Scalar("SELECT field_name FROM import_source WHERE import_source_id = @p0", source))

        ' The row is read again from the page the update returned.
        row = Regex.Match(b.Html, "<td[^>]*>" & source.ToString() & "</td>.*?</tr>", RegexOptions.Singleline).Value
        ' The delete link's target and argument come from that same row.
        Dim delete As Match = Regex.Match(row, "__doPostBack\(&#39;(gridSource[^&]*)&#39;,&#39;(Delete\$\d+)&#39;\)")
        Ok(b.Submit("Preference/ImportTemplates.aspx", "__EVENTTARGET=" & delete.Groups(1).Value, "__EVENTARGUMENT=" & delete.Groups(2).Value))
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM import_source WHERE import_source_id = @p0", source)))

        ' The remove button acts on the template loaded in the page.
        Ok(b.Submit("Preference/ImportTemplates.aspx", "btnRemoveTempalte.x=1", "btnRemoveTempalte.y=1"))
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM import_template WHERE import_template_id = @p0", template)))
        ' The removed template's id must also be gone from the returned page.
        Assert.DoesNotContain(template.ToString(), b.Html)
    End Sub

    <Fact>
    Public Sub ContactFormats_LastNameFirst_RenamesTheContactsAndFormatsNewOnes()
        ' A contact with separate first and last names to reformat.
        _f.Scalar("INSERT INTO contact (contact_id, contact_name, first_name, last_name, ol_client_id) VALUES (NEWID(), 'Fay Format', 'Fay', 'Format', 1)")
        Dim b = AdminAt("Preference/ContactFormats.aspx")
        Try
            ' The format uses {lastname} and {firstname} placeholders.
            Ok(b.Submit("Preference/ContactFormats.aspx", "txtContactNameFormat={lastname}, {firstname}", "btnUpdate=Update"))
            Assert.Equal("{lastname}, {firstname}", _f.Scalar("SELECT contact_name_display_format FROM preferences_locale"))
            ' Saving the format also rewrites the display name of contacts already stored: first
            ' name Fay and last name Format become "Format, Fay".
            Assert.Equal("Format, Fay", _f.Scalar("SELECT clc_contact_name_display FROM contact WHERE contact_name = 'Fay Format'"))
            Assert.Contains(">Format, Fay<", Ok(b.Get("Contact/ContactList.aspx?Page=Contact")).Html) ' the contact list shows the names so
            b.Get("Contact/ContactEdit.aspx?Page=Contact")
            ' The contact page carries the format in a hidden field.
            Assert.Matches("id=""hdnContactFormat""[^>]*value=""\{lastname\}, \{firstname\}""", b.Html)
        Finally
            b.Get("Preference/ContactFormats.aspx")
            ' The format is deleted even if an assertion fails.
            Ok(b.Submit("Preference/ContactFormats.aspx", "btnDeleteContactFormat.x=1", "btnDeleteContactFormat.y=1"))
        End Try
        ' ISNULL turns a NULL format into an empty string, so a deleted format reads as "".
        Assert.Equal("", _f.Scalar("SELECT ISNULL(contact_name_display_format, '') FROM preferences_locale"))
    End Sub

    <Fact>
    Public Sub RFPDefaults_TheRFPNumber_IsTheNextRFPProjectsNumber()
        SeedSetupValues()
        Dim b = AdminAt("Preference/RFPDefaults.aspx")
        ' The RFP number and the use-the-contact's-address option are saved together.
        Ok(b.Submit("Preference/RFPDefaults.aspx", "txtRFPNumber=RFP-0417", "chkUseContactsAddress=on", "__EVENTTARGET=lnkSave"))
        ' The number is stored as entered.
        Assert.Equal("RFP-0417", _f.Scalar("SELECT rfp_number FROM preferences"))
        b.Get("Preference/RFPDefaults.aspx")
        Assert.Matches("id=""chkUseContactsAddress""[^>]*checked=""checked""", b.Html)

        ' A new RFP for a client with a billing address.
        Dim client As Guid = Guid.NewGuid()
        _f.Scalar("INSERT INTO contact (contact_id, contact_name, company_name) VALUES (@p0, 'Rhea Prospect', 'Prospect Inc')", client)
        ' The client's billing address on tab 1, which the new RFP project copies.
        _f.Scalar("INSERT INTO address (address_id, contact_id, tab_number, billing_flag, address1, city, ol_client_id) VALUES (NEWID(), @p0, 1, 1, '9 Pier Rd', 'Astoria', 1)", client)
        ' The same page is used for every step of the new project.
        Const page As String = "Project/ProjectAddNewProject.aspx?p_name=Project"
        b.Get(page)
        Ok(b.Post(page, "txtsearch=Rhea Prospect", "ptype=radRFP", "__EVENTTARGET=txtsearch")) ' the client list shows ten a page
        ' The client's link target is found by the client name in the search results.
        Dim pick As String = Regex.Match(b.Html, "__doPostBack\(&#39;([^&]+)&#39;,&#39;&#39;\)"">Rhea Prospect<").Groups(1).Value
        Ok(b.Post(page, "__EVENTTARGET=" & pick, "ptype=radRFP"))
        ' With an RFP picked, the project number box is filled with the saved RFP number.
        Assert.Matches("value=""RFP-0417"" name=""txtprjNo""", b.Html)
        ' Continue creates the project for the chosen client with the name Pier Study.
        Ok(b.Post(page, "ptype=radRFP", "Hidden_Contact_Id=" & client.ToString(), "txtprjNo=RFP-0417", "txtprjName=Pier Study", "btnContClient=Continue"))
        Dim project = _f.Scalar("SELECT project_id FROM project WHERE project_number = 'RFP-0417' AND project_name = 'Pier Study'")
        ' With the option on, the project's address is copied from the client's billing address.
        Assert.Equal("9 Pier Rd", _f.Scalar("SELECT project_address1 FROM project_address WHERE project_id = @p0", project))
        ' Using the number moves the stored one on by one and keeps its zero padding: RFP-0417
        ' becomes RFP-0418.
        Assert.Equal("RFP-0418", _f.Scalar("SELECT rfp_number FROM preferences"))
    End Sub
End Class
