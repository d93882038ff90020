''' <summary>The contact and calendar pages over HTTP, as a logged-in user reaches and uses them.</summary>
<Collection("WebApp")>
Public Class ContactsCalendarTests
    ''' <summary>
    ''' The WebApp collection's shared fixture: Scalar runs the SQL, and AdminID is the logged-in
    ''' user.
    ''' </summary>
    Private ReadOnly _f As WebAppFixture

    Public Sub New(f As WebAppFixture)
        _f = f
    End Sub

    ''' <summary>Logged in and on the Dashboard, where a user lands (it keeps the user's date, Session("ClientDate")).</summary>
    Private Function LoggedIn() As Browser
        ' A new Browser on each call, so each test has a session of its own. The Dashboard is
        ' loaded before any other page.
        Return New Browser(_f).Login("Admin", "Admin", NameOf(ContactsCalendarTests)).Get("Main/Dashboard.aspx")
    End Function

    ''' <summary>Fills a new contact's first address tab and e-mail on ContactEdit and saves it; answers its id.</summary>
    Private Function NewContact(b As Browser, first As String, last As String, company As String, city As String, Optional email As String = "") As String
        ' The empty edit page is loaded before the post to it.
        b.Get("Contact/ContactEdit.aspx?Page=Contact")
        ' hdnClc_Name_Display holds first|last, as the page's script fills it. ctl02 is the first
        ' data row of the communication grid, so the type id and the e-mail go to that row. The
        ' address fields fill tab #t1.
        b.Post("Contact/ContactEdit.aspx?Page=Contact", "__EVENTTARGET=lnk_save", "txt_name=" & first & " " & last,
               "txt_company=" & company, "txt_type=Client", "chkActive=on", "hdnClc_Name_Display=" & first & "|" & last,
               "txt_firstname=" & first, "txt_lastname=" & last, "txt_address1=12 Pier Rd", "txt_city=" & city, "hdnSelectedTab=#t1",
               "gridContactCommunication$ctl02$ddCommunication=00000002-0000-0000-0000-000000000000",
               "gridContactCommunication$ctl02$txtDescription=" & email)
        Assert.True(b.Status = 200, b.Html)
        Assert.Contains("Contact saved successfully.", b.Html)
        ' The id is looked up by "first last", so each test must give its contact a name that no
        ' other test uses.
        Return _f.Scalar("SELECT contact_id FROM contact WHERE contact_name = @p0", first & " " & last).ToString()
    End Function

    <Fact>
    Public Sub ContactEdit_NewContact_SavesTheContactItsAddressTabsAndEmail()
        Dim b = LoggedIn()
        Dim id = NewContact(b, "Ann", "Builder", "Builder LLC", "Portland", "ann@builder.test")
        ' The display name is saved as "first last".
        Assert.Equal("Ann Builder", _f.Scalar("SELECT clc_contact_name_display FROM contact WHERE contact_id = @p0", New Guid(id)))
        ' The filled address is tab 1, named Business.
        Assert.Equal("Portland", _f.Scalar("SELECT city FROM address WHERE contact_id = @p0 AND tab_number = 1 AND tab_name = 'Business'", New Guid(id)))
        ' There are two address rows: the saved contact also gets a second tab.
        Assert.Equal(2, CInt(_f.Scalar("SELECT COUNT(*) FROM address WHERE contact_id = @p0", New Guid(id))))
        ' The e-mail is stored against tab 1's address.
        Assert.Equal("ann@builder.test", _f.Scalar("SELECT c.description FROM communications c JOIN address a ON a.address_id = c.address_id WHERE a.contact_id = @p0 AND a.tab_number = 1", New Guid(id)))
        ' The new contact is added to Admin's list.
        Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM user_contact WHERE contact_id = @p0 AND user_id = @p1", New Guid(id), _f.AdminID)))
        ' Opened again from the list, the page shows what was saved.
        b.Get("Contact/ContactEdit.aspx?Page=Contact&ContactId=" & id)
        ' Reopened by id, the fields show the stored company and city.
        Assert.Contains("value=""Builder LLC""", b.Html)
        Assert.Contains("value=""Portland""", b.Html)
    End Sub

    <Fact>
    Public Sub ContactEdit_SaveWithoutFirstName_IsRefused()
        Dim b = LoggedIn()
        b.Get("Contact/ContactEdit.aspx?Page=Contact")
        ' No first name is posted.
        b.Post("Contact/ContactEdit.aspx?Page=Contact", "__EVENTTARGET=lnk_save", "txt_name=Nobody", "txt_company=Nameless Inc", "hdnSelectedTab=#t1")
        Assert.Contains("First Name is a required field", b.Html)
        ' Nothing was saved under that company.
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM contact WHERE company_name = 'Nameless Inc'")))
    End Sub

    <Fact>
    Public Sub ContactEdit_NewContactFromTheList_KeepsTheListsContactsForNextAndPrevious()
        Dim b = LoggedIn()
        ' The list is loaded first, so the edit page opened after it carries the list's contact
        ' ids.
        b.Get("Contact/ContactList.aspx")
        b.Get("Contact/ContactEdit.aspx?Page=Contact")
        Assert.Matches("id=""hdnIDcollection"" name=""hdnIDcollection"" value=""[^""]+""", b.Html)
        ' The page writes no script alert.
        Assert.DoesNotContain("alert('", b.Html)
    End Sub

    <Fact>
    Public Sub ContactList_QuickFind_ListsTheContactsThatMatch()
        Dim b = LoggedIn()
        NewContact(b, "Quinn", "Finder", "Quarry Works", "Bangor")
        b.Get("Contact/ContactList.aspx")
        ' The quick find matches the city; cmdFind.x and cmdFind.y are what a click on the find
        ' image posts.
        b.Post("Contact/ContactList.aspx", "txtFinder=Bangor", "cmdFind.x=3", "cmdFind.y=3")
        Assert.Contains("Quarry Works", b.Html)
        ' A company that the search does not match must stay off the list.
        Assert.DoesNotContain("Client Corp", b.Html)
    End Sub

    <Fact>
    Public Sub ContactSearch_ByCompany_GoesToTheListOfTheFoundContacts()
        Dim b = LoggedIn()
        NewContact(b, "Sam", "Searcher", "Seaside Surveys", "Camden")
        b.Get("Search/ContactSearch.aspx")
        ' Searches on part of the company name.
        b.Post("Search/ContactSearch.aspx", "txtcompany_name=Seaside", "btnsearch=Search")
        Assert.True(b.Status = 200, b.Html)
        Assert.Contains("Seaside Surveys", b.Html)
        ' A company that the search does not match must not be shown.
        Assert.DoesNotContain("Other Corp", b.Html)
    End Sub

    ''' <summary>Opens the calendar (the tab host) and saves a new event on its Event Details tab; answers its id.</summary>
    Private Function NewEvent(b As Browser, title As String, day As Date, startTime As String, endTime As String, hours As String, Optional eventType As String = "00000003-0000-0000-0000-000000000000") As Integer
        ' The fixture's project P-1001; its id is posted in both project fields.
        Dim project As String = _f.Scalar("SELECT project_id FROM project WHERE project_number = 'P-1001'").ToString()
        ' The calendar tab host is loaded before its Event Details tab.
        b.Get("Cal/CalendarDetailView.aspx?Page=Calendar")
        b.Get("Cal/EventDetails.aspx?Page=Calendar")
        b.Post("Cal/EventDetails.aspx?Page=Calendar", "__EVENTTARGET=lnkSave", "txtEventID=" & title, "DDProjectID=" & project,
               "ddProjectName=" & project, "DDType=" & eventType, "txtDate=" & day.ToString("MM/dd/yyyy"),
               "txtStartTime=" & startTime, "txtEndTime=" & endTime, "txtHrs=" & hours, "txtDescription=Agenda of " & title)
        Assert.True(b.Status = 200, b.Html)
        ' The event is found by its title, so each test's event titles must be unique.
        Return CInt(_f.Scalar("SELECT event_id FROM event WHERE name = @p0", title))
    End Function

    <Fact>
    Public Sub EventDetails_NewEvent_IsSavedWithTheUserAsAttendee()
        Dim b = LoggedIn()
        Dim id = NewEvent(b, "Client walkthrough", New Date(2030, 3, 12), "10:00 AM", "11:30 AM", "1.5")
        ' 10:00 to 11:30 on 3/12/2030.
        Assert.Equal(New Date(2030, 3, 12, 10, 0, 0), CDate(_f.Scalar("SELECT start_datetime FROM event WHERE event_id = @p0", id)))
        Assert.Equal(New Date(2030, 3, 12, 11, 30, 0), CDate(_f.Scalar("SELECT end_datetime FROM event WHERE event_id = @p0", id)))
        ' The duration is stored as 1.5 hours, as posted.
        Assert.Equal(1.5, CDbl(_f.Scalar("SELECT duration FROM event WHERE event_id = @p0", id)))
        ' The posted type id is saved with the type name Appointment.
        Assert.Equal("Appointment", _f.Scalar("SELECT event_type FROM event WHERE event_id = @p0", id))
        ' Admin, who saved the event, is its attendee.
        Assert.Equal(_f.AdminID, _f.Scalar("SELECT user_id FROM event_attendee WHERE event_id = @p0", id))
        ' Opened again, the tab shows the event.
        b.Get("Cal/EventDetails.aspx?Page=Calendar&pEventID=" & id)
        Assert.Contains("value=""Client walkthrough""", b.Html)
        Assert.Contains("value=""10:00 AM""", b.Html)
    End Sub

    <Fact>
    Public Sub EventDetails_EditEvent_SavesTheNewTitleAndTimes()
        Dim b = LoggedIn()
        Dim id = NewEvent(b, "Design review", New Date(2030, 4, 2), "02:00 PM", "03:00 PM", "1")
        Dim project As String = _f.Scalar("SELECT project_id FROM project WHERE project_number = 'P-1001'").ToString()
        b.Get("Cal/EventDetails.aspx?Page=Calendar&pEventID=" & id)
        ' The title, the date and both times all change: 4/3/2030, 9:00 to 11:00, 2 hours.
        b.Post("Cal/EventDetails.aspx?Page=Calendar&pEventID=" & id, "__EVENTTARGET=lnkSave", "txtEventID=Design review (final)",
               "DDProjectID=" & project, "ddProjectName=" & project, "DDType=00000003-0000-0000-0000-000000000000",
               "txtDate=04/03/2030", "txtStartTime=09:00 AM", "txtEndTime=11:00 AM", "txtHrs=2", "txtDescription=Final set")
        Assert.True(b.Status = 200, b.Html)
        Assert.Equal("Design review (final)", _f.Scalar("SELECT name FROM event WHERE event_id = @p0", id))
        Assert.Equal(New Date(2030, 4, 3, 9, 0, 0), CDate(_f.Scalar("SELECT start_datetime FROM event WHERE event_id = @p0", id)))
        Assert.Equal(2.0, CDbl(_f.Scalar("SELECT duration FROM event WHERE event_id = @p0", id)))
    End Sub

    <Fact>
    Public Sub Calendar_DragToAnotherDay_MovesTheEventThroughEventDAO()
        Dim b = LoggedIn()
        Dim id = NewEvent(b, "Permit meeting", New Date(2030, 5, 14), "10:00 AM", "11:30 AM", "1.5")
        ' The calendar page is loaded before the feed and before the move.
        b.Get("Cal/Calendar.aspx?Page=Calendar")
        Assert.True(b.Status = 200, b.Html)
        ' The feed's May range includes the event on 5/14.
        b.Get("Cal/CalendarEventFeed.ashx?start=2030-05-01&end=2030-05-31")
        Assert.Contains("""title"":""Permit meeting""", b.Html)
        ' The feed writes the start as day-month-year with a 12-hour time.
        Assert.Contains("""start"":""14-05-2030 10:00:00 AM""", b.Html)
        ' The page method receives the new start and end in the same day-month-year format, moved
        ' to 5/20.
        b.PostJson("Cal/Calendar.aspx/UpdateEventTime", "{""improperEvent"":{""id"":" & id & ",""start"":""20-05-2030 10:00:00 AM"",""end"":""20-05-2030 11:30:00 AM"",""Duration"":1.5,""alldayflag_chktype"":""0""}}")
        Assert.Contains("updated event with id:" & id, b.Html)
        ' The start moved to 5/20 at the same time.
        Assert.Equal(New Date(2030, 5, 20, 10, 0, 0), CDate(_f.Scalar("SELECT start_datetime FROM event WHERE event_id = @p0", id)))
        ' The event's date follows its new start.
        Assert.Equal(New Date(2030, 5, 20), CDate(_f.Scalar("SELECT event_date FROM event WHERE event_id = @p0", id)))
    End Sub

    <Fact>
    Public Sub Calendar_MoveOfAnEventTheViewWasNotGiven_IsRefused()
        Dim b = LoggedIn()
        Dim id = NewEvent(b, "Hidden event", New Date(2030, 6, 10), "10:00 AM", "11:00 AM", "1")
        b.Get("Cal/Calendar.aspx?Page=Calendar")
        ' This time the feed is asked for July, so the June event is not in the view.
        b.Get("Cal/CalendarEventFeed.ashx?start=2030-07-01&end=2030-07-31")
        b.PostJson("Cal/Calendar.aspx/UpdateEventTime", "{""improperEvent"":{""id"":" & id & ",""start"":""11-06-2030 10:00:00 AM"",""end"":""11-06-2030 11:00:00 AM"",""Duration"":1,""alldayflag_chktype"":""0""}}")
        ' The move is refused because the view was not given the event.
        Assert.Contains("unable to update event with id: " & id, b.Html)
        ' The start is unchanged.
        Assert.Equal(New Date(2030, 6, 10, 10, 0, 0), CDate(_f.Scalar("SELECT start_datetime FROM event WHERE event_id = @p0", id)))
    End Sub

    <Fact>
    Public Sub CalendarDetailView_DeleteThisEvent_RemovesTheEventAndItsAttendees()
        Dim b = LoggedIn()
        Dim id = NewEvent(b, "Cancelled visit", New Date(2030, 7, 1), "10:00 AM", "11:00 AM", "1")
        ' The tab host is opened on Event Details for this event.
        b.Get("Cal/CalendarDetailView.aspx?SelectedTab=EventDetails&pEventID=" & id & "&Page=Calendar")
        ' The panel's button that deletes only this event.
        b.Post("Cal/CalendarDetailView.aspx?SelectedTab=EventDetails&pEventID=" & id & "&Page=Calendar", "cmdPnlDeleteCurrentEvent=This event only")
        ' A successful delete answers with a redirect.
        Assert.Equal(302, b.Status)
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM event WHERE event_id = @p0", id)))
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM event_attendee WHERE event_id = @p0", id)))
    End Sub

    <Fact>
    Public Sub CalendarDetailView_DeleteWholeSeries_RemovesEveryEventOfTheSeries()
        Dim b = LoggedIn()
        Dim first = NewEvent(b, "Weekly OAC 1", New Date(2030, 8, 5), "10:00 AM", "11:00 AM", "1")
        Dim second = NewEvent(b, "Weekly OAC 2", New Date(2030, 8, 12), "10:00 AM", "11:00 AM", "1")
        Dim other = NewEvent(b, "Not in the series", New Date(2030, 8, 19), "10:00 AM", "11:00 AM", "1")
        ' The series the repeat dialog makes: the events share an event_recurrence row.
        Dim series As Guid = Guid.NewGuid()
        ' Ties the first two events to one recurrence row; the third stays outside the series.
        _f.Scalar("INSERT INTO event_recurrence (event_recurrence_id) VALUES (@p0)", series)
        _f.Scalar("UPDATE event SET event_recurrence_id = @p0, flag_repeating_event = 1 WHERE event_id IN (@p1, @p2)", series, first, second)
        b.Get("Cal/CalendarDetailView.aspx?SelectedTab=EventDetails&pEventID=" & first & "&Page=Calendar")
        ' The panel's button that deletes the whole series.
        b.Post("Cal/CalendarDetailView.aspx?SelectedTab=EventDetails&pEventID=" & first & "&Page=Calendar", "cmdPnlDeletewholeSeries=The whole series")
        Assert.Equal(302, b.Status)
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM event WHERE event_id IN (@p0, @p1)", first, second)))
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM event_attendee WHERE event_id IN (@p0, @p1)", first, second)))
        ' The event outside the series is kept.
        Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM event WHERE event_id = @p0", other)))
        ' The recurrence row is removed as well.
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM event_recurrence WHERE event_recurrence_id = @p0", series)))
    End Sub

    <Fact>
    Public Sub CalendarDetailView_DeleteWithoutTheDeleteRight_KeepsTheOwnEvent()
        ' The event is created in a session opened before the right is taken away.
        Dim id = NewEvent(LoggedIn(), "Kept visit", New Date(2030, 7, 2), "10:00 AM", "11:00 AM", "1")
        ' Admin's own right to delete events taken away; a login made after it reads it.
        _f.SetAdminRight("Calendar", "delete", 0)
        ' Finally gives the right back even if an assertion fails, so the other tests keep it.
        Try
            Dim b = New Browser(_f).Login("Admin", "Admin")
            Dim page As String = "Cal/CalendarDetailView.aspx?SelectedTab=EventDetails&pEventID=" & id & "&Page=Calendar"
            b.Get(page)
            b.Post(page, "cmdPnlDeleteCurrentEvent=This event only")
            ' The event is still there.
            Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM event WHERE event_id = @p0", id)))
        Finally
            _f.SetAdminRight("Calendar", "delete", 1)
        End Try
    End Sub

    ''' <summary>The address id of a contact's tab.</summary>
    Private Function TabAddress(contact As String, tab As Integer) As String
        ' The address id of the contact's tab with the given number.
        Return _f.Scalar("SELECT address_id FROM address WHERE contact_id = @p0 AND tab_number = @p1", New Guid(contact), tab).ToString()
    End Function

    <Fact>
    Public Sub ContactList_ActiveBox_TakesTheContactOffAndBackOnTheUsersList()
        Dim b = LoggedIn()
        Dim id = NewContact(b, "Ava", "Active", "Active Co", "Augusta")
        b.Get("Contact/ContactList.aspx")
        ' The list renders the active box's handler.
        Assert.Contains("ContactActiveInactive(", b.Html)
        ' Marks the contact inactive through the ajax handler, which answers "true".
        b.Post("ElriTec/ContactAjax.ashx?operation=SaveContactActiveInactive", "hiddenContactId=" & id, "clc_flag_active=false", "selectedtab=")
        Assert.Equal("true", b.Html)
        ' The contact is taken off every user's list and flagged inactive.
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM user_contact WHERE contact_id = @p0", New Guid(id))))
        Assert.Equal(0, CInt(_f.Scalar("SELECT clc_flag_active FROM contact WHERE contact_id = @p0", New Guid(id))))
        ' Marks the contact active again.
        b.Post("ElriTec/ContactAjax.ashx?operation=SaveContactActiveInactive", "hiddenContactId=" & id, "clc_flag_active=true", "selectedtab=")
        ' The contact is back on Admin's list.
        Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM user_contact WHERE contact_id = @p0 AND user_id = @p1", New Guid(id), _f.AdminID)))
    End Sub

    <Fact>
    Public Sub ContactEdit_BillingBox_MakesTheTabABillingAddressAndTheContactAClient()
        Dim b = LoggedIn()
        Dim id = NewContact(b, "Bill", "Payer", "Payer Inc", "Bath")
        b.Get("Contact/ContactEdit.aspx?Page=Contact&ContactId=" & id)
        ' Ticks the billing box on tab #t1 through the ajax handler.
        b.Post("ElriTec/ContactAjax.ashx?operation=SaveContactBillingCheckbox", "hiddenContactId=" & id, "ObjId=chkBilling", "objFlag=true", "selectedtab=#t1")
        Assert.Equal("true", b.Html)
        ' Tab 1's address is now flagged as billing.
        Assert.Equal(1, CInt(_f.Scalar("SELECT billing_flag FROM address WHERE contact_id = @p0 AND tab_number = 1", New Guid(id))))
        ' The contact's billing flag is stored as 'yellow'.
        Assert.Equal("yellow", _f.Scalar("SELECT clc_flag_billing FROM contact WHERE contact_id = @p0", New Guid(id)))
        ' A client: the page shows its invoice and transaction tabs.
        b.Get("Contact/ContactEdit.aspx?Page=Contact&ContactId=" & id)
        ' As a client, the contact's page shows the invoice and transaction tabs.
        Assert.Contains("ShowInvoiceAndTransactionTabs(true)", b.Html)
    End Sub

    <Fact>
    Public Sub ContactAjax_CanDeleteTab_RefusesTheBillingTabOfAContactWithInvoices()
        Dim b = LoggedIn()
        Dim id = NewContact(b, "Ina", "Invoiced", "Invoiced LLC", "Belfast")
        b.Get("Contact/ContactEdit.aspx?Page=Contact&ContactId=" & id)
        b.Post("ElriTec/ContactAjax.ashx?operation=SaveContactBillingCheckbox", "hiddenContactId=" & id, "ObjId=chkBilling", "objFlag=true", "selectedtab=#t1")
        ' Before the contact has any invoices, its billing tab can be deleted.
        b.Post("ElriTec/ContactAjax.ashx?operation=CanDeleteTab", "ContactId=" & id, "AddressId=" & TabAddress(id, 1))
        Assert.Equal("{""canDelete"":""yes""}", b.Html)
        ' Adds an invoice for the contact.
        _f.Scalar("INSERT INTO invoice (invoice_id, invoice_number, contact_id, ol_client_id) VALUES (@p0, 'INV-77', @p1, 1)", Guid.NewGuid(), New Guid(id))
        b.Post("ElriTec/ContactAjax.ashx?operation=CanDeleteTab", "ContactId=" & id, "AddressId=" & TabAddress(id, 1))
        ' With an invoice, deleting the billing tab is refused.
        Assert.Equal("{""canDelete"":""no""}", b.Html)
        b.Post("ElriTec/ContactAjax.ashx?operation=CanDeleteTab", "ContactId=" & id, "AddressId=" & TabAddress(id, 2))
        ' Tab 2 is not a billing tab, so it can still be deleted.
        Assert.Equal("{""canDelete"":""yes""}", b.Html)
    End Sub

    <Fact>
    Public Sub ContactAjax_RenameAndSwapAddressTabs()
        Dim b = LoggedIn()
        Dim id = NewContact(b, "Tab", "Mover", "Tabs Ltd", "Rockland")
        Dim business = TabAddress(id, 1), home = TabAddress(id, 2)
        ' Both default names are in use, so none is left.
        b.Post("ElriTec/ContactAjax.ashx?operation=CheckForDefaultTabNames", "ContactId=" & id)
        Assert.Equal("{""valuesLeft"":""false""}", b.Html)
        ' Renames tab 2; the answer is the new name.
        b.Post("ElriTec/ContactAjax.ashx?operation=RenameAddressTab", "ContactId=" & id, "adressid=" & home, "tab_name=Site Office")
        Assert.Equal("Site Office", b.Html)
        ' With Home renamed, the default name Home is free again.
        b.Post("ElriTec/ContactAjax.ashx?operation=CheckForDefaultTabNames", "ContactId=" & id)
        Assert.Equal("{""valuesLeft"":""true"",""0"":""Home""}", b.Html)
        ' Tabs lists name#address id pairs in the new order. The answer is the names joined by
        ' '#'.
        b.Post("ElriTec/ContactAjax.ashx?operation=SwapAddressTabs", "ContactId=" & id, "Tabs=Site Office#" & home & "#Business#" & business)
        Assert.Equal("Site Office#Business", b.Html)
        ' The tab numbers follow the order given.
        Assert.Equal(1, CInt(_f.Scalar("SELECT tab_number FROM address WHERE address_id = @p0", New Guid(home))))
        Assert.Equal(2, CInt(_f.Scalar("SELECT tab_number FROM address WHERE address_id = @p0", New Guid(business))))
    End Sub

    <Fact>
    Public Sub ContactAjax_SaveNewContactName_RenamesTheContact()
        Dim b = LoggedIn()
        Dim id = NewContact(b, "Nora", "Namer", "Names Co", "Kittery")
        ' First name, middle initial, last name and the display name, saved together.
        b.Post("ElriTec/ContactAjax.ashx?operation=SaveNewContactName", "hiddenContactId=" & id, "CFN=Nora", "CMI=J", "CLN=Newname", "IsSave=true", "Clc_Name=Newname, Nora J")
        ' The answer joins the three name parts with '|'.
        Assert.Equal("Nora|J|Newname", b.Html)
        ' contact_name is built as "first middle last".
        Assert.Equal("Nora J Newname", _f.Scalar("SELECT contact_name FROM contact WHERE contact_id = @p0", New Guid(id)))
        Assert.Equal("Newname, Nora J", _f.Scalar("SELECT clc_contact_name_display FROM contact WHERE contact_id = @p0", New Guid(id)))
    End Sub

    <Fact>
    Public Sub ContactAjax_GetNewCommunicationType_AnswersTheTypesImageAndSystemType()
        Dim b = LoggedIn()
        b.Get("Contact/ContactEdit.aspx?Page=Contact")
        ' The type id goes in, and the answer is JSON starting with the type's image address.
        b.Post("ElriTec/ContactAjax.ashx?operation=GetNewCommunicationType", "Communication_type=00000002-0000-0000-0000-000000000000")
        Assert.StartsWith("{""URL"":""../images/", b.Html)
        ' System_ID equals the type's system_type_id.
        Assert.Contains("""System_ID"":""" & _f.Scalar("SELECT system_type_id FROM pref_communication_types WHERE communication_type_id = '00000002-0000-0000-0000-000000000000'").ToString() & """", b.Html)
    End Sub

    <Fact>
    Public Sub ContactList_Delete_RemovesTheContactItsAddressesAndCommunications()
        Dim b = LoggedIn()
        Dim id = NewContact(b, "Del", "Gone", "Gone Corp", "Eastport", "del@gone.test")
        ' MyList shows the new contact.
        b.Get("Contact/ContactList.aspx?List=MyList")
        ' The row prefix of the grid row whose edit button carries this ContactId.
        Dim row = Text.RegularExpressions.Regex.Match(b.Html, "name=""(gridContacts\$ctl\d+)\$cmd_editContact""[^>]*ContactId=" & id).Groups(1).Value
        Assert.NotEqual("", row)
        ' A click on that row's delete image.
        b.Post("Contact/ContactList.aspx?List=MyList", row & "$cmd_deleteContact.x=3", row & "$cmd_deleteContact.y=3")
        Assert.True(b.Status = 200, b.Html)
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM contact WHERE contact_id = @p0", New Guid(id))))
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM address WHERE contact_id = @p0", New Guid(id))))
        ' The contact's communication rows are removed too.
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM communications WHERE contact_id = @p0", New Guid(id))))
    End Sub

    <Fact>
    Public Sub ContactEdit_Delete_OfAContactWithDocuments_IsRefused()
        Dim b = LoggedIn()
        Dim id = NewContact(b, "Doc", "Keeper", "Docs Inc", "Calais")
        ' Only a link row is inserted, pointing at a random document id; a link alone is enough to
        ' refuse the delete.
        _f.Scalar("INSERT INTO document_contact (document_contact_id, document_id, contact_id, ol_client_id) VALUES (@p0, @p1, @p2, 1)", Guid.NewGuid(), Guid.NewGuid(), New Guid(id))
        b.Get("Contact/ContactEdit.aspx?Page=Contact&ContactId=" & id)
        ' Posts back by the delete link.
        b.Post("Contact/ContactEdit.aspx?Page=Contact&ContactId=" & id, "__EVENTTARGET=lnkdelete")
        Assert.Contains("This Contact can not be deleted.", b.Html)
        ' The contact is kept.
        Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM contact WHERE contact_id = @p0", New Guid(id))))
    End Sub

    <Fact>
    Public Sub ContactEdit_Duplicate_CopiesTheContactWithItsAddressesAndCommunications()
        Dim b = LoggedIn()
        Dim id = NewContact(b, "Dup", "Licate", "Twin Firms", "Saco", "dup@twin.test")
        b.Get("Contact/ContactEdit.aspx?Page=Contact&ContactId=" & id)
        ' lnkDuplicate answers with a redirect to the copy.
        b.Post("Contact/ContactEdit.aspx?Page=Contact&ContactId=" & id, "__EVENTTARGET=lnkDuplicate")
        Assert.Equal(302, b.Status)
        ' The copy's id is read from the redirect address.
        Dim copy = Text.RegularExpressions.Regex.Match(b.Location, "ContactId=([0-9a-fA-F-]{36})").Groups(1).Value
        Assert.NotEqual(id, copy)
        Assert.Equal("Twin Firms", _f.Scalar("SELECT company_name FROM contact WHERE contact_id = @p0", New Guid(copy)))
        ' The copy has both address tabs.
        Assert.Equal(2, CInt(_f.Scalar("SELECT COUNT(*) FROM address WHERE contact_id = @p0", New Guid(copy))))
        ' Its one non-empty communication is the e-mail.
        Assert.Equal("dup@twin.test", _f.Scalar("SELECT description FROM communications WHERE contact_id = @p0 AND description <> ''", New Guid(copy)))
    End Sub

    <Fact>
    Public Sub EventList_QuickFind_ListsTheEventsThatMatch()
        Dim b = LoggedIn()
        NewEvent(b, "Roof inspection", New Date(2030, 9, 3), "08:00 AM", "09:00 AM", "1")
        ' The list's first page (18 rows) holds what other tests add too: only the found list is checked.
        b.Get("Cal/EventList.aspx?Page=Calendar")
        ' Quick find on part of the title.
        b.Post("Cal/EventList.aspx?Page=Calendar", "txtFind=Roof insp", "cmdFind.x=2", "cmdFind.y=2")
        Assert.Contains("Roof inspection", b.Html)
        ' An event name that the search does not match must not be shown.
        Assert.DoesNotContain("Site visit", b.Html)
    End Sub

    <Fact>
    Public Sub EventList_Duplicate_CopiesTheEventWithItsAttendees()
        Dim b = LoggedIn()
        Dim id = NewEvent(b, "Punch list walk", New Date(2030, 9, 10), "01:00 PM", "02:00 PM", "1")
        b.Get("Cal/EventList.aspx?Page=Calendar")
        ' The list's duplicate postback, with the event id as its argument.
        b.Post("Cal/EventList.aspx?Page=Calendar", "__EVENTTARGET=fpDuplicateRecord", "__EVENTARGUMENT=" & id)
        Assert.Equal(302, b.Status)
        ' The copy's id is read from the redirect address.
        Dim copy = CInt(Text.RegularExpressions.Regex.Match(b.Location, "pEventID=(\d+)").Groups(1).Value)
        Assert.NotEqual(id, copy)
        Assert.Equal("Punch list walk", _f.Scalar("SELECT name FROM event WHERE event_id = @p0", copy))
        ' The copy keeps Admin as its attendee.
        Assert.Equal(_f.AdminID, _f.Scalar("SELECT user_id FROM event_attendee WHERE event_id = @p0", copy))
    End Sub

    <Fact>
    Public Sub EventList_DuplicateOfAnothersEventWithoutViewAll_CopiesNothing()
        ' The event is created by a random user id and has no attendees, so it belongs to another
        ' user.
        _f.Scalar("INSERT INTO event (name, created_by_id, event_date, start_datetime, end_datetime, ol_client_id) VALUES ('Board review', @p0, @p1, @p1, @p1, 1)", Guid.NewGuid(), New Date(2030, 9, 11))
        Dim id = CInt(_f.Scalar("SELECT event_id FROM event WHERE name = 'Board review'"))
        ' Admin's right to view the details of other users' events taken away; a login made after it reads it.
        _f.SetAdminRight("Calendar", "view_all", 0)
        Try
            Dim b = New Browser(_f).Login("Admin", "Admin")
            b.Get("Cal/EventList.aspx?Page=Calendar")
            b.Post("Cal/EventList.aspx?Page=Calendar", "__EVENTTARGET=fpDuplicateRecord", "__EVENTARGUMENT=" & id)
            ' Still only one such event: nothing was copied.
            Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM event WHERE name = 'Board review'")))
        Finally
            _f.SetAdminRight("Calendar", "view_all", 1)
        End Try
    End Sub

    <Fact>
    Public Sub CalendarFilter_ByEventName_ShowsOnlyTheMatchingEvents()
        Dim b = LoggedIn()
        ' Two events whose titles both start with "Zoning".
        NewEvent(b, "Zoning hearing", New Date(2030, 9, 17), "03:00 PM", "04:00 PM", "1")
        NewEvent(b, "Zoning dinner", New Date(2030, 9, 18), "07:00 PM", "09:00 PM", "2")
        b.Get("Cal/CalendarFilter.aspx?Page=Calendar")
        ' Posts back by the name box, with the text typed and a rows value.
        b.Post("Cal/CalendarFilter.aspx?Page=Calendar", "__EVENTTARGET=txtevent", "txtevent=Zoning hear", "ddlrowsno=25")
        Assert.Contains("Zoning hearing", b.Html)
        ' The other Zoning event is filtered out.
        Assert.DoesNotContain("Zoning dinner", b.Html)
    End Sub

    <Fact>
    Public Sub CalendarEventSearch_ByName_GoesToTheEventListOfTheFoundEvents()
        Dim b = LoggedIn()
        NewEvent(b, "Bid opening", New Date(2030, 9, 24), "11:00 AM", "12:00 PM", "1")
        b.Get("Search/CalendarEventSearch.aspx")
        ' Searches on part of the event name.
        b.Post("Search/CalendarEventSearch.aspx", "txtname=Bid open", "btnsearch=Search")
        Assert.True(b.Status = 200, b.Html)
        Assert.Contains("Bid opening", b.Html)
        ' An event name that the search does not match must not be shown.
        Assert.DoesNotContain("Site visit", b.Html)
    End Sub

    ''' <summary>Opens the contact on ContactEdit (the tab pages work on Session("ContactId")) and then one of its tabs.</summary>
    Private Function OpenContactTab(b As Browser, contact As String, page As String) As Browser
        ' The edit page sets Session("ContactId") before the tab page is opened.
        b.Get("Contact/ContactEdit.aspx?Page=Contact&ContactId=" & contact)
        b.Get("Contact/" & page)
        Assert.True(b.Status = 200, b.Html)
        Return b
    End Function

    <Fact>
    Public Sub ContactMiscellaneous_SavesTheMiscFieldsAndACustomField()
        Dim b = LoggedIn()
        Dim id = NewContact(b, "Mia", "Misc", "Misc LLC", "Bar Harbor")
        OpenContactTab(b, id, "Contact_Miscellaneous.aspx")
        ' lnkSave stores the miscellaneous fields on the contact row.
        b.Post("Contact/Contact_Miscellaneous.aspx", "__EVENTTARGET=lnkSave", "txt_Comments=Prefers mornings", "txt_Keywords=harbor", "txt_Referred=Dana", "txt_Acct=AC-9")
        Assert.Equal("Prefers mornings", _f.Scalar("SELECT misc_comments FROM contact WHERE contact_id = @p0", New Guid(id)))
        Assert.Equal("AC-9", _f.Scalar("SELECT account_number FROM contact WHERE contact_id = @p0", New Guid(id)))
        ' The bnnSave image adds a custom field; the title becomes the field's name.
        b.Post("Contact/Contact_Miscellaneous.aspx", "bnnSave.x=2", "bnnSave.y=2", "txt_Title=Birthday", "txt_Description=May 4")
        Assert.Equal("May 4", _f.Scalar("SELECT field_value FROM contact_misc WHERE contact_id = @p0 AND field_name = 'Birthday'", New Guid(id)))
        ' The new custom field row is shown.
        Assert.Contains("value=""Birthday""", b.Html)
    End Sub

    <Fact>
    Public Sub ContactProjects_AddProject_LinksTheContactToTheProject()
        Dim b = LoggedIn()
        Dim id = NewContact(b, "Pat", "Project", "Proj Partners", "Ellsworth")
        Dim project As Guid = CType(_f.Scalar("SELECT project_id FROM project WHERE project_number = 'P-1001'"), Guid)
        OpenContactTab(b, id, "Contact_Projects.aspx")
        ' Adds the project by its id.
        b.Post("Contact/Contact_Projects.aspx", "__EVENTTARGET=cmd_addProject", "ddprjno=" & project.ToString())
        Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM project_contact WHERE contact_id = @p0 AND project_id = @p1", New Guid(id), project)))
        ' A second time the page refuses it.
        b.Post("Contact/Contact_Projects.aspx", "__EVENTTARGET=cmd_addProject", "ddprjno=" & project.ToString())
        Assert.Contains("This contact has already been added to the selected project", b.Html)
        ' Still a single link row.
        Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM project_contact WHERE contact_id = @p0", New Guid(id))))
    End Sub

    <Fact>
    Public Sub ContactLog_AddNote_ListsTheNoteOfTheContact()
        Dim b = LoggedIn()
        Dim id = NewContact(b, "Nell", "Noted", "Notes Co", "Camden")
        OpenContactTab(b, id, "Contact_Log.aspx")
        ' bt_add posts the note with its date and text.
        b.Post("Contact/Contact_Log.aspx", "bt_add=Add", "date_notes=12/14/2026", "txt_description_notes=Called about the permit")
        Assert.Contains("Called about the permit", b.Html)
        ' The note is linked to the contact through note_contact.
        Assert.Equal("Called about the permit", _f.Scalar("SELECT N.note_comment FROM note N JOIN note_contact NC ON NC.note_id = N.note_id WHERE NC.contact_id = @p0", New Guid(id)))
    End Sub

    <Fact>
    Public Sub ContactEvent_AddEvent_MakesTheContactAnAttendee()
        Dim b = LoggedIn()
        Dim id = NewContact(b, "Eve", "Attendee", "Events Inc", "Wells")
        OpenContactTab(b, id, "Contact_Event.aspx")
        ' Starts at 10 AM for 2 hours. The hidden type id goes along with the type name.
        b.Post("Contact/Contact_Event.aspx", "bt_add=Add", "date_Entry=12/16/2030", "txt_Start=10:00 AM", "txt_hrs=2", "txt_Type=Appointment",
               "Hidden_Type=00000003-0000-0000-0000-000000000000", "txt_title=Coffee with Eve")
        Assert.Contains("Coffee with Eve", b.Html)
        Dim ev = CInt(_f.Scalar("SELECT event_id FROM event WHERE name = 'Coffee with Eve'"))
        ' The event starts at 10:00 on 12/16/2030.
        Assert.Equal(New Date(2030, 12, 16, 10, 0, 0), CDate(_f.Scalar("SELECT start_datetime FROM event WHERE event_id = @p0", ev)))
        ' The contact is its attendee.
        Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM event_attendee WHERE event_id = @p0 AND contact_id = @p1", ev, New Guid(id))))
    End Sub

    <Fact>
    Public Sub ContactDocuments_ListsTheContactsDocuments()
        Dim b = LoggedIn()
        Dim id = NewContact(b, "Tia", "Tabs", "Tab Works", "Lubec")
        Dim doc As Guid = Guid.NewGuid()
        _f.Scalar("INSERT INTO document (document_id, title, clc_file_type, document_status, ol_client_id) VALUES (@p0, 'Site survey', 'PDF', 'Active', 1)", doc)
        ' Links the document to the contact.
        _f.Scalar("INSERT INTO document_contact (document_contact_id, document_id, contact_id, ol_client_id) VALUES (@p0, @p1, @p2, 1)", Guid.NewGuid(), doc, New Guid(id))
        OpenContactTab(b, id, "Contact_Documents.aspx")
        Assert.Contains("Site survey", b.Html)
    End Sub

    <Fact>
    Public Sub ContactInvoice_ListsTheClientsFinalizedInvoicesWithTheTotals()
        Dim b = LoggedIn()
        Dim id = NewContact(b, "Ivy", "Client", "Ivy Holdings", "Orono")
        Dim project As Guid = CType(_f.Scalar("SELECT project_id FROM project WHERE project_number = 'P-1001'"), Guid)
        ' A finalized invoice of 1200 with 1000 remaining. The second invoice is not finalized.
        _f.Scalar("INSERT INTO invoice (invoice_id, invoice_number, contact_id, project_id, flag_finalized, invoice_amount, invoice_paid, invoice_remaining, invoice_date, ol_client_id) VALUES (@p0, 'INV-501', @p1, @p2, 1, 1200, 200, 1000, @p3, 1)", Guid.NewGuid(), New Guid(id), project, DateTime.Today.AddDays(-10))
        _f.Scalar("INSERT INTO invoice (invoice_id, invoice_number, contact_id, project_id, flag_finalized, invoice_amount, ol_client_id) VALUES (@p0, 'DRAFT-9', @p1, @p2, 0, 50, 1)", Guid.NewGuid(), New Guid(id), project)
        OpenContactTab(b, id, "Contact_Invoice.aspx")
        Assert.Contains("INV-501", b.Html)
        ' An invoice that is not finalized is not listed.
        Assert.DoesNotContain("DRAFT-9", b.Html)
        ' The amount and balance are shown as read-only dollar text in the row the grid names
        ' ctl03.
        Assert.Contains("value=""$1,200.00"" readonly=""ReadOnly"" name=""grid_invoice$ctl03$txtamount""", b.Html)
        Assert.Contains("value=""$1,000.00"" readonly=""ReadOnly"" name=""grid_invoice$ctl03$txtbalance""", b.Html)
    End Sub

    <Fact>
    Public Sub ContactEdit_AddressTabs_OpenTheSecondTabAndSaveItsAddress()
        Dim b = LoggedIn()
        Dim id = NewContact(b, "Hal", "Twotabs", "Two Tab Co", "Portland")
        Dim home = TabAddress(id, 2)
        b.Get("Contact/ContactEdit.aspx?Page=Contact&ContactId=" & id)
        Dim page = b.Html
        ' A partial postback: ScriptManager_Contact names the panel and its trigger, __ASYNCPOST
        ' marks the request as asynchronous, and the argument #t2 asks for the second tab.
        b.PostAsync("Contact/ContactEdit.aspx?Page=Contact&ContactId=" & id, "ScriptManager_Contact=UpdatePanel_contact|UpdatePanel_contact",
                    "__EVENTTARGET=UpdatePanel_contact", "__EVENTARGUMENT=#t2", "__ASYNCPOST=true", "hdnSelectedTab=#t1")
        ' The answer is in the update panel delta format.
        Assert.Contains("|updatePanel|UpdatePanel_contact|", b.Html)
        ' The hidden current-address field now holds tab 2's address id.
        Assert.Contains("id=""hdnCurrentAddressID"" name=""hdnCurrentAddressID"" value=""" & home & """", b.Html)
        Assert.Contains("value=""#t2""", b.Html)
        ' The user fills the Home tab and saves.
        b.Html = page
        ' Saves with tab #t2 selected and its address id.
        b.Post("Contact/ContactEdit.aspx?Page=Contact&ContactId=" & id, "__EVENTTARGET=lnk_save", "txt_name=Hal Twotabs", "txt_company=Two Tab Co",
               "chkActive=on", "hdnClc_Name_Display=Hal|Twotabs", "txt_firstname=Hal", "txt_lastname=Twotabs", "hdnSelectedTab=#t2",
               "hdnCurrentAddressID=" & home, "txt_address1=4 Elm St", "txt_city=Falmouth",
               "gridContactCommunication$ctl02$ddCommunication=00000002-0000-0000-0000-000000000000")
        Assert.True(b.Status = 200, b.Html)
        ' Tab 2's address gets the new city.
        Assert.Equal("Falmouth", _f.Scalar("SELECT city FROM address WHERE address_id = @p0", New Guid(home)))
        ' Tab 1 keeps its city.
        Assert.Equal("Portland", _f.Scalar("SELECT city FROM address WHERE contact_id = @p0 AND tab_number = 1", New Guid(id)))
    End Sub

    <Fact>
    Public Sub EventDetails_AssignProjectContact_AddsTheContactAsAttendee()
        Dim b = LoggedIn()
        Dim contact = NewContact(b, "Gil", "Guest", "Guest Design", "York")
        Dim project As Guid = CType(_f.Scalar("SELECT project_id FROM project WHERE project_number = 'P-1001'"), Guid)
        OpenContactTab(b, contact, "Contact_Projects.aspx")
        ' The contact is linked to the project, so it appears among the event's project contacts.
        b.Post("Contact/Contact_Projects.aspx", "__EVENTTARGET=cmd_addProject", "ddprjno=" & project.ToString())
        Dim id = NewEvent(b, "Design charrette", New Date(2030, 10, 8), "09:00 AM", "12:00 PM", "3")
        b.Get("Cal/EventDetails.aspx?Page=Calendar&pEventID=" & id)
        ' The first position of the contact's id after the start of the grid, ignoring case.
        Dim at = b.Html.IndexOf(contact, b.Html.IndexOf("id=""gridProjectContacts"""), StringComparison.OrdinalIgnoreCase)
        Assert.True(at > 0, b.Html)
        ' The first project-contact box after that position, which is the box in the contact's
        ' row.
        Dim box = Text.RegularExpressions.Regex.Match(b.Html.Substring(at), "name=""(gridProjectContacts\$ctl\d+\$chkProjContact)""").Groups(1).Value
        Assert.NotEqual("", box)
        ' Assigns the contacts with that box ticked.
        b.Post("Cal/EventDetails.aspx?Page=Calendar&pEventID=" & id, "__EVENTTARGET=LnkAssignProjectContact", box & "=on")
        Assert.True(b.Status = 200, b.Html)
        ' The attendee row carries the contact's name.
        Assert.Equal("Gil Guest", _f.Scalar("SELECT clc_user_name FROM event_attendee WHERE event_id = @p0 AND contact_id = @p1", id, New Guid(contact)))
        ' Admin is still an attendee.
        Assert.Equal(_f.AdminID, _f.Scalar("SELECT user_id FROM event_attendee WHERE event_id = @p0 AND user_id IS NOT NULL", id))
    End Sub

    <Fact>
    Public Sub ContactLog_ListsTheDrawingsOfTheContact()
        Dim b = LoggedIn()
        Dim id = NewContact(b, "Dru", "Drafter", "Drafting Ltd", "Gorham")
        Dim drawing As Guid = Guid.NewGuid()
        _f.Scalar("INSERT INTO drawing (drawing_id, drawing_nr, title, date_issued, created_by_id, ol_client_id) VALUES (@p0, 'A-101', 'Ground floor plan', @p1, @p2, 1)", drawing, DateTime.Today.AddDays(-3), _f.AdminID)
        _f.Scalar("INSERT INTO drawing_contact (drawing_contact_id, drawing_id, contact_id, ol_client_id) VALUES (@p0, @p1, @p2, 1)", Guid.NewGuid(), drawing, New Guid(id))
        ' InnerLink opens the drawings panel of the log.
        OpenContactTab(b, id, "Contact_Log.aspx?InnerLink=pnlDrawing")
        Assert.Contains("Ground floor plan", b.Html)
        Assert.Contains("A-101", b.Html)
    End Sub

    <Fact>
    Public Sub ContactMiscellaneous_Picture_IsSavedForTheContact()
        Dim b = LoggedIn()
        Dim id = NewContact(b, "Pia", "Picture", "Photo Co", "Rangeley")
        OpenContactTab(b, id, "Contact_Miscellaneous.aspx")
        ' A few bytes, uploaded as a .png file.
        Dim png As Byte() = {&H89, &H50, &H4E, &H47, &HD, &HA, &H1A, &HA, 0, 0, 0, &HD, &H49, &H48, &H44, &H52}
        ' A multipart post of the file, with UploadDoc as the postback target.
        b.PostFile("Contact/Contact_Miscellaneous.aspx", "fileUploaddocument", "portrait.png", png, "__EVENTTARGET=UploadDoc", "__EVENTARGUMENT=")
        Assert.True(b.Status = 200, b.Html)
        ' The stored file name is the contact id plus the extension.
        Assert.Equal(id & ".png", _f.Scalar("SELECT misc_image FROM contact WHERE contact_id = @p0", New Guid(id)))
        ' The page shows the picture's path under AOPhotos.
        Assert.Contains("AOPhotos\ContactMisc\" & id & ".png", b.Html)
        ' The picture itself is served from the app's photo folder.
        b.Get("AOPhotos/ContactMisc/" & id & ".png")
        ' The photo folder serves the picture.
        Assert.Equal(200, b.Status)
    End Sub

    <Fact>
    Public Sub EventDetails_Documents_ListsTheEventsDocumentAndUnassignsIt()
        Dim b = LoggedIn()
        Dim id = NewEvent(b, "Plan review", New Date(2030, 11, 5), "02:00 PM", "03:00 PM", "1")
        Dim doc As Guid = Guid.NewGuid(), link As Guid = Guid.NewGuid()
        _f.Scalar("INSERT INTO document (document_id, title, description, clc_file_type, document_status, ol_client_id) VALUES (@p0, 'Review comments', 'City comments', 'PDF', 'Active', 1)", doc)
        _f.Scalar("INSERT INTO event_document (event_document_id, event_id, document_id, ol_client_id) VALUES (@p0, @p1, @p2, 1)", link, id, doc)
        b.Get("Cal/EventDetails.aspx?Page=Calendar&pEventID=" & id)
        Assert.Contains("Review comments", b.Html)
        ' The row prefix of the document's delete image.
        Dim row = Text.RegularExpressions.Regex.Match(b.Html, "name=""(grid_Documents\$ctl\d+)\$cmd_deleteDoc""").Groups(1).Value
        Assert.NotEqual("", row)
        b.Post("Cal/EventDetails.aspx?Page=Calendar&pEventID=" & id, row & "$cmd_deleteDoc.x=2", row & "$cmd_deleteDoc.y=2")
        Assert.True(b.Status = 200, b.Html)
        ' The link between the event and the document is removed.
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM event_document WHERE event_document_id = @p0", link)))
        ' The document itself is kept.
        Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM document WHERE document_id = @p0", doc)))
    End Sub

    <Fact>
    Public Sub EventDetails_EditEventOfASeries_SavesThroughTheSeriesPath()
        Dim b = LoggedIn()
        Dim id = NewEvent(b, "Weekly site meeting", New Date(2030, 12, 2), "08:00 AM", "09:00 AM", "1")
        Dim series As Guid = Guid.NewGuid()
        _f.Scalar("INSERT INTO event_recurrence (event_recurrence_id) VALUES (@p0)", series)
        ' Attaches the event to a series by hand.
        _f.Scalar("UPDATE event SET event_recurrence_id = @p0, flag_repeating_event = 1 WHERE event_id = @p1", series, id)
        Dim project As String = _f.Scalar("SELECT project_id FROM project WHERE project_number = 'P-1001'").ToString()
        b.Get("Cal/EventDetails.aspx?Page=Calendar&pEventID=" & id)
        ' Edits the title and the start time.
        b.Post("Cal/EventDetails.aspx?Page=Calendar&pEventID=" & id, "__EVENTTARGET=lnkSave", "txtEventID=Weekly site meeting (moved)",
               "DDProjectID=" & project, "ddProjectName=" & project, "DDType=00000003-0000-0000-0000-000000000000",
               "txtDate=12/02/2030", "txtStartTime=10:00 AM", "txtEndTime=11:00 AM", "txtHrs=1")
        Assert.True(b.Status = 200, b.Html)
        Assert.Equal("Weekly site meeting (moved)", _f.Scalar("SELECT name FROM event WHERE event_id = @p0", id))
        Assert.Equal(New Date(2030, 12, 2, 10, 0, 0), CDate(_f.Scalar("SELECT start_datetime FROM event WHERE event_id = @p0", id)))
        ' The event stays in its series.
        Assert.Equal(series, _f.Scalar("SELECT event_recurrence_id FROM event WHERE event_id = @p0", id))
    End Sub

    <Fact>
    Public Sub ContactInvoice_EmailInvoices_HandsTheInvoiceAndTheClientsEmailToTheReportCenter()
        Dim b = LoggedIn()
        Dim id = NewContact(b, "Eli", "Mailer", "Mail Order Co", "Brunswick", "eli@mailorder.test")
        b.Get("Contact/ContactEdit.aspx?Page=Contact&ContactId=" & id)
        ' Ticking billing makes the contact a client.
        b.Post("ElriTec/ContactAjax.ashx?operation=SaveContactBillingCheckbox", "hiddenContactId=" & id, "ObjId=chkBilling", "objFlag=true", "selectedtab=#t1")
        Dim project As Guid = Guid.NewGuid()
        ' A closed project owned by the contact.
        _f.Scalar("INSERT INTO project (project_id, project_number, project_name, status, contact_id, ol_client_id) VALUES (@p0, 'P-7007', 'Mail Order Warehouse', 'Closed', @p1, 1)", project, New Guid(id))
        ' A finalized invoice on that project.
        _f.Scalar("INSERT INTO invoice (invoice_id, invoice_number, contact_id, project_id, flag_finalized, invoice_amount, invoice_date, ol_client_id) VALUES (@p0, 'INV-777', @p1, @p2, 1, 300, @p3, 1)", Guid.NewGuid(), New Guid(id), project, DateTime.Today.AddDays(-5))
        OpenContactTab(b, id, "Contact_Invoice.aspx")
        ' The invoice row's select box.
        Dim box = Text.RegularExpressions.Regex.Match(b.Html, "name=""(grid_invoice\$ctl\d+\$chkSelect)""").Groups(1).Value
        ' Sends the e-mails with that box ticked.
        b.Post("Contact/Contact_Invoice.aspx", "__EVENTTARGET=sendEmails", box & "=on")
        ' The window receives the invoice numbers, each followed by a comma, and an e-mail string:
        ' the address, then '|' and the subject, URL-encoded with '@' as %40, '|' as %7c and
        ' spaces as +.
        Assert.Contains("window.open('../Main/ReportCenter.aspx?LoadApp=INVOICE&InvoiceNo=INV-777,&IsEmail=True&EmailString=eli%40mailorder.test%7c.+Invoice+No.+INV-777+", b.Html)
        ' The subject names the project.
        Assert.Contains("for+Mail+Order+Warehouse", b.Html)
    End Sub

    <Fact>
    Public Sub ContactEdit_StreetMap_OpensTheMapOfTheSelectedTabsAddress()
        Dim b = LoggedIn()
        Dim id = NewContact(b, "Map", "Reader", "Maps Inc", "Kennebunk")
        b.Get("Contact/ContactEdit.aspx?Page=Contact&ContactId=" & id)
        ' StreetMap posts back on tab #t1; hdnTabName lists the tab names joined by '#'.
        b.Post("Contact/ContactEdit.aspx?Page=Contact&ContactId=" & id, "__EVENTTARGET=StreetMap", "hdnTabName=Business#Home", "hdnSelectedTab=#t1")
        ' The map search uses tab 1's street and city, with spaces as %20.
        Assert.Contains("window.open('https://www.google.com/maps/search/?api=1&query=12%20Pier%20Rd%20Kennebunk');", b.Html)
        ' Direction builds the same address as the destination.
        b.Post("Contact/ContactEdit.aspx?Page=Contact&ContactId=" & id, "__EVENTTARGET=Direction", "hdnTabName=Business#Home", "hdnSelectedTab=#t1")
        Assert.Contains("window.open('https://www.google.com/maps/dir/?api=1&destination=12%20Pier%20Rd%20Kennebunk');", b.Html)
    End Sub

    <Fact>
    Public Sub ContactList_MyListAndFindAll_ShowTheUsersContactsOrEveryContact()
        Dim b = LoggedIn()
        NewContact(b, "Aaron", "Aalisted", "Listed Partners", "Skowhegan")
        ' MyList shows the user's contacts.
        b.Get("Contact/ContactList.aspx?List=MyList")
        Assert.Contains("Listed Partners", b.Html)
        Assert.DoesNotContain("Other Corp", b.Html)
        ' lnkfindall lists every contact.
        b.Post("Contact/ContactList.aspx?List=MyList", "__EVENTTARGET=lnkfindall")
        Assert.Contains("Listed Partners", b.Html)
        Assert.Contains("Other Corp", b.Html)
    End Sub

    <Fact>
    Public Sub ContactTransaction_ListsTheContactsPayments()
        Dim b = LoggedIn()
        Dim id = NewContact(b, "Tom", "Payer", "Payments Ltd", "Winslow")
        Dim project As Guid = CType(_f.Scalar("SELECT project_id FROM project WHERE project_number = 'P-1001'"), Guid)
        Dim trans As Guid = Guid.NewGuid()
        ' A transaction numbered 4242 with a single 250 payment item.
        _f.Scalar("INSERT INTO transaction_table (trans_id, trans_no, contact_id, project_id, transaction_date, amount, ol_client_id) VALUES (@p0, 4242, @p1, @p2, @p3, 250, 1)", trans, New Guid(id), project, DateTime.Today.AddDays(-2))
        _f.Scalar("INSERT INTO transaction_items (transaction_item_id, trans_id, project_id, trans_type, amount, notes, ol_client_id) VALUES (@p0, @p1, @p2, 'Payment', 250, 'Check 1001', 1)", Guid.NewGuid(), trans, project)
        OpenContactTab(b, id, "Contact_Transaction.aspx")
        Assert.Contains(">4242<", b.Html)
        ' The item's notes and its amount appear in adjacent cells.
        Assert.Contains("Check 1001</td><td>250</td>", b.Html)
    End Sub

    <Fact>
    Public Sub ContactLog_DeleteNote_RemovesTheNoteFromTheContact()
        Dim b = LoggedIn()
        Dim id = NewContact(b, "Ned", "Deleter", "Notes Gone", "Hallowell")
        OpenContactTab(b, id, "Contact_Log.aspx")
        ' Adds a note to delete.
        b.Post("Contact/Contact_Log.aspx", "bt_add=Add", "date_notes=12/14/2026", "txt_description_notes=Left a voicemail")
        ' The row prefix of the note's delete image.
        Dim row = Text.RegularExpressions.Regex.Match(b.Html, "name=""(grid_notes\$ctl\d+)\$cmd_delete""").Groups(1).Value
        Assert.NotEqual("", row)
        ' A click on that row's delete image.
        b.Post("Contact/Contact_Log.aspx", row & "$cmd_delete.x=2", row & "$cmd_delete.y=2")
        Assert.DoesNotContain("Left a voicemail", b.Html)
        ' The note's link to the contact is gone.
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM note_contact WHERE contact_id = @p0", New Guid(id))))
    End Sub

    <Fact>
    Public Sub ContactEvent_DeleteEvent_RemovesTheEventFromTheContact()
        Dim b = LoggedIn()
        Dim id = NewContact(b, "Dee", "Cancel", "Cancel Co", "Bethel")
        OpenContactTab(b, id, "Contact_Event.aspx")
        ' Adds an event to delete.
        b.Post("Contact/Contact_Event.aspx", "bt_add=Add", "date_Entry=12/17/2030", "txt_Start=09:00 AM", "txt_hrs=1", "txt_Type=Appointment",
               "Hidden_Type=00000003-0000-0000-0000-000000000000", "txt_title=Lunch with Dee")
        Dim ev = CInt(_f.Scalar("SELECT event_id FROM event WHERE name = 'Lunch with Dee'"))
        Dim row = Text.RegularExpressions.Regex.Match(b.Html, "name=""(grid_event\$ctl\d+)\$cmd_delete""").Groups(1).Value
        Assert.NotEqual("", row)
        ' A click on that row's delete image.
        b.Post("Contact/Contact_Event.aspx", row & "$cmd_delete.x=2", row & "$cmd_delete.y=2")
        Assert.DoesNotContain("Lunch with Dee", b.Html)
        ' The event itself is deleted, not only its link.
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM event WHERE event_id = @p0", ev)))
    End Sub

    <Fact>
    Public Sub ContactEdit_NewCommunication_AddsAPhoneRowToTheAddressTab()
        Dim b = LoggedIn()
        Dim id = NewContact(b, "Phil", "Phones", "Phone Co", "Paris", "phil@phone.test")
        b.Get("Contact/ContactEdit.aspx?Page=Contact&ContactId=" & id)
        ' The type list in the communication grid's footer row.
        Dim footer = Text.RegularExpressions.Regex.Match(b.Html, "name=""(gridContactCommunication\$ctl\d+\$ddCommunicationFooter)""").Groups(1).Value
        Assert.NotEqual("", footer)
        ' The btnNew image adds a row of the footer's type. The existing row's values are posted
        ' again beside it.
        b.Post("Contact/ContactEdit.aspx?Page=Contact&ContactId=" & id, "btnNew.x=2", "btnNew.y=2", footer & "=00000002-0000-0000-0000-000000000000",
               "txt_name=Phil Phones", "txt_company=Phone Co", "chkActive=on", "hdnClc_Name_Display=Phil|Phones", "txt_firstname=Phil", "txt_lastname=Phones",
               "txt_city=Paris", "hdnSelectedTab=#t1", "gridContactCommunication$ctl02$ddCommunication=00000002-0000-0000-0000-000000000000",
               "gridContactCommunication$ctl02$txtDescription=phil@phone.test")
        Assert.True(b.Status = 200, b.Html)
        ' Tab 1 now has two communication rows.
        Assert.Equal(2, CInt(_f.Scalar("SELECT COUNT(*) FROM communications c JOIN address a ON a.address_id = c.address_id WHERE a.contact_id = @p0 AND a.tab_number = 1", New Guid(id))))
        ' The new row gets sort order 2.
        Assert.Equal(2, CInt(_f.Scalar("SELECT MAX(c.sort_order) FROM communications c JOIN address a ON a.address_id = c.address_id WHERE a.contact_id = @p0 AND a.tab_number = 1", New Guid(id))))
    End Sub

    <Fact>
    Public Sub Calendar_EventTypeFilter_LeavesOtherTypesOutOfTheView()
        ' A session of its own: the filter stays in the session and would hide the other tests' events.
        Dim b = New Browser(_f).Login("Admin", "Admin").Get("Main/Dashboard.aspx")
        NewEvent(b, "Owner meeting", New Date(2031, 1, 14), "10:00 AM", "11:00 AM", "1")
        NewEvent(b, "Send specs", New Date(2031, 1, 15), "10:00 AM", "11:00 AM", "1", "00000002-0000-0000-0000-000000000000")
        b.Get("Cal/Calendar.aspx?Page=Calendar")
        ' The box as the browser posts it: its name with its value, the event type.
        Dim todo = Text.RegularExpressions.Regex.Match(b.Html, "name=""(chk_events\$\d+)"" value=""([^""]*)"" /><label for=""[^""]*"">To Do<")
        Assert.True(todo.Success, b.Html)
        ' Only the To Do box is posted; unticked boxes are left out of a browser's post, so only
        ' that type stays in the view.
        b.Post("Cal/Calendar.aspx?Page=Calendar", "__EVENTTARGET=lnkApplyEvents", todo.Groups(1).Value & "=" & todo.Groups(2).Value)
        ' The feed for January 2031.
        b.Get("Cal/CalendarEventFeed.ashx?start=2031-01-01&end=2031-01-31")
        Assert.Contains("Send specs", b.Html)
        Assert.DoesNotContain("Owner meeting", b.Html)
    End Sub

    <Fact>
    Public Sub RepeatEvent_Weekly_SavesTheSeriesAndTheCalendarShowsEachWeek()
        Dim b = LoggedIn()
        Dim id = NewEvent(b, "Weekly OAC meeting", New Date(2031, 2, 4), "10:00 AM", "11:00 AM", "1")
        ' The Repeat link of the event's details opens the dialog with the event's date, times and id.
        b.Get("Cal/EventDetails.aspx?Page=Calendar&pEventID=" & id)
        ' HTML-decoded so the quotes are plain. The groups hold the date, start, end, event id and
        ' recurrence id.
        Dim link = Text.RegularExpressions.Regex.Match(Web.HttpUtility.HtmlDecode(b.Html), "OpenRepeatEventPopUpWindow\('([^']*)','([^']*)','([^']*)','([^']*)','([^']*)','True'")
        Assert.True(link.Success, b.Html)
        ' Each value is URL-escaped into the dialog address.
        Dim dialog = "Cal/RepeatEvent.aspx?pEventID=" & link.Groups(4).Value & "&pRecurrenceID=" & link.Groups(5).Value & "&pDate=" & Uri.EscapeDataString(link.Groups(1).Value) &
                     "&pStart=" & Uri.EscapeDataString(link.Groups(2).Value) & "&pEnd=" & Uri.EscapeDataString(link.Groups(3).Value)
        b.Get(dialog)
        ' Weekly, every week, ending after 4 occurrences.
        b.Post(dialog, "__EVENTTARGET=lnkOk", "ddPattern=Weekly", "txtFrequency=1", "Range=rdoEndAfter", "txtOccurrences=4")
        ' On success the dialog answers with a script that closes its window.
        Assert.Contains("window.close()", b.Html)
        Dim series = _f.Scalar("SELECT event_recurrence_id FROM event WHERE event_id = @p0", id)
        Assert.Equal("Weekly", _f.Scalar("SELECT pattern FROM event_recurrence WHERE event_recurrence_id = @p0", series))
        Assert.Equal(4, CInt(_f.Scalar("SELECT number_of_occurrences FROM event_recurrence WHERE event_recurrence_id = @p0", series)))
        ' Four events in the series, the original included.
        Assert.Equal(4, CInt(_f.Scalar("SELECT COUNT(*) FROM event WHERE event_recurrence_id = @p0 AND flag_repeating_event = 1 AND name = 'Weekly OAC meeting'", series)))
        ' 2/4 plus three weeks is 2/25.
        Assert.Equal(New Date(2031, 2, 25, 10, 0, 0), CDate(_f.Scalar("SELECT MAX(start_datetime) FROM event WHERE event_recurrence_id = @p0", series)))
        ' The calendar shows the event every week.
        b.Get("Cal/Calendar.aspx?Page=Calendar")
        b.Get("Cal/CalendarEventFeed.ashx?start=2031-02-01&end=2031-02-28")
        ' Each week of February appears in the feed.
        For Each dd In {"04", "11", "18", "25"}
            Assert.Contains("""start"":""" & dd & "-02-2031 10:00:00 AM""", b.Html)
        Next
    End Sub

    <Fact>
    Public Sub RepeatEvent_NewPatternOfASeries_ReplacesTheSeriesOtherEvents()
        Dim b = LoggedIn()
        Dim id = NewEvent(b, "Daily standup", New Date(2031, 3, 3), "09:00 AM", "09:30 AM", "0.5")
        Dim dialog = "Cal/RepeatEvent.aspx?pEventID=" & id & "&pRecurrenceID=&pDate=03%2F03%2F2031&pStart=09%3A00%20AM&pEnd=09%3A30%20AM"
        b.Get(dialog)
        ' A weekly series of 5.
        b.Post(dialog, "__EVENTTARGET=lnkOk", "ddPattern=Weekly", "txtFrequency=1", "Range=rdoEndAfter", "txtOccurrences=5")
        Dim first = _f.Scalar("SELECT event_recurrence_id FROM event WHERE event_id = @p0", id).ToString()
        ' Opened again for the series: every day up to Friday.
        dialog = dialog.Replace("pRecurrenceID=", "pRecurrenceID=" & first)
        b.Get(dialog)
        ' Daily, every day, ending by 3/7.
        b.Post(dialog, "__EVENTTARGET=lnkOk", "ddPattern=Daily", "txtFrequency=1", "Range=rdoEndBy", "txtEndBy=03/07/2031")
        Assert.Contains("window.close()", b.Html)
        Dim series = _f.Scalar("SELECT event_recurrence_id FROM event WHERE event_id = @p0", id)
        ' The series gets a new recurrence id.
        Assert.NotEqual(first, series.ToString())
        ' 3/3 through 3/7 is 5 days. The weekly copies are gone, leaving 5 events with the name.
        Assert.Equal(5, CInt(_f.Scalar("SELECT COUNT(*) FROM event WHERE name = 'Daily standup'")))
        Assert.Equal(5, CInt(_f.Scalar("SELECT COUNT(*) FROM event WHERE event_recurrence_id = @p0", series)))
        ' The last event starts on 3/7 at 9:00.
        Assert.Equal(New Date(2031, 3, 7, 9, 0, 0), CDate(_f.Scalar("SELECT MAX(start_datetime) FROM event WHERE event_recurrence_id = @p0", series)))
        ' The old recurrence row is deleted.
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM event_recurrence WHERE event_recurrence_id = @p0", New Guid(first))))
    End Sub

    <Fact>
    Public Sub ContactLog_ListsTheSubmittalsAndRFIsOfTheContact()
        Dim b = LoggedIn()
        Dim id = NewContact(b, "Sue", "Submitter", "Submittals Inc", "Dover")
        Dim project As Guid = CType(_f.Scalar("SELECT project_id FROM project WHERE project_number = 'P-1001'"), Guid)
        Dim submittal As Guid = Guid.NewGuid(), rfi As Guid = Guid.NewGuid()
        _f.Scalar("INSERT INTO submittal (submittal_id, csi_nr, clc_event_description, created_by_id, ol_client_id) VALUES (@p0, '08 71 00', 'Door hardware schedule', @p1, 1)", submittal, _f.AdminID)
        ' The submittal is linked to the contact and to the project, and has a due event.
        _f.Scalar("INSERT INTO submittal_contact (submittal_contact_id, submittal_id, contact_id, ol_client_id) VALUES (@p0, @p1, @p2, 1)", Guid.NewGuid(), submittal, New Guid(id))
        _f.Scalar("INSERT INTO submittal_project (submittal_project_id, submittal_id, project_id, ol_client_id) VALUES (@p0, @p1, @p2, 1)", Guid.NewGuid(), submittal, project)
        _f.Scalar("INSERT INTO event (name, submittal_id, event_date, start_datetime, end_datetime, ol_client_id) VALUES ('Submittal due', @p0, @p1, @p1, @p1, 1)", submittal, New Date(2030, 6, 3))
        _f.Scalar("INSERT INTO rfi (rfi_id, description, created_by_id, ol_client_id) VALUES (@p0, 'Beam pocket depth at grid C', @p1, 1)", rfi, _f.AdminID)
        ' The RFI is linked to the contact and has a due event.
        _f.Scalar("INSERT INTO rfi_contact (rfi_contact_id, rfi_id, contact_id, ol_client_id) VALUES (@p0, @p1, @p2, 1)", Guid.NewGuid(), rfi, New Guid(id))
        _f.Scalar("INSERT INTO event (name, rfi_id, event_date, start_datetime, end_datetime, ol_client_id) VALUES ('RFI due', @p0, @p1, @p1, @p1, 1)", rfi, New Date(2030, 6, 4))
        ' InnerLink opens the submittals panel of the log.
        OpenContactTab(b, id, "Contact_Log.aspx?InnerLink=pnlSubmitals")
        Assert.Contains("Door hardware schedule", b.Html)
        Assert.Contains("08 71 00", b.Html)
        Assert.Contains("Beam pocket depth at grid C", b.Html)
        ' The submittal's delete image removes it with its links.
        Dim row = Text.RegularExpressions.Regex.Match(b.Html, "name=""(grid_Submittals\$ctl\d+)\$cmd_delete""").Groups(1).Value
        Assert.NotEqual("", row)
        ' A click on that row's delete image.
        b.Post("Contact/Contact_Log.aspx", row & "$cmd_delete.x=2", row & "$cmd_delete.y=2")
        Assert.DoesNotContain("Door hardware schedule", b.Html)
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM submittal_contact WHERE submittal_id = @p0", submittal)))
        ' The submittal row itself is deleted along with its contact link.
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM submittal WHERE submittal_id = @p0", submittal)))
    End Sub

    <Fact>
    Public Sub ContactDocuments_RemoveLink_TakesTheDocumentOffTheContactOnly()
        Dim b = LoggedIn()
        Dim id = NewContact(b, "Lin", "Unlinked", "Links Co", "Bucksport")
        Dim doc As Guid = Guid.NewGuid()
        _f.Scalar("INSERT INTO document (document_id, title, clc_file_type, document_status, ol_client_id) VALUES (@p0, 'Old survey', 'PDF', 'Active', 1)", doc)
        _f.Scalar("INSERT INTO document_contact (document_contact_id, document_id, contact_id, ol_client_id) VALUES (@p0, @p1, @p2, 1)", Guid.NewGuid(), doc, New Guid(id))
        OpenContactTab(b, id, "Contact_Documents.aspx")
        ' The BtnCallType argument that starts with the document id; the whole argument is
        ' captured, ignoring case.
        Dim pick = Text.RegularExpressions.Regex.Match(Web.HttpUtility.HtmlDecode(b.Html), "BtnCallType\('(" & doc.ToString() & "[^']*)'\)", Text.RegularExpressions.RegexOptions.IgnoreCase)
        Assert.True(pick.Success, b.Html)
        ' Posts back by Link with that argument in hdnDocumentId.
        b.Post("Contact/Contact_Documents.aspx", "__EVENTTARGET=Link", "hdnDocumentId=" & pick.Groups(1).Value)
        Assert.True(b.Status = 200, b.Html)
        Assert.DoesNotContain("Old survey", b.Html)
        ' The contact link is removed.
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM document_contact WHERE document_id = @p0", doc)))
        ' The document is kept.
        Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM document WHERE document_id = @p0", doc)))
    End Sub

    <Fact>
    Public Sub ContactProjects_Delete_TakesTheContactOffTheProject()
        Dim b = LoggedIn()
        Dim id = NewContact(b, "Rex", "Removed", "Removal Co", "Calais")
        Dim project As Guid = CType(_f.Scalar("SELECT project_id FROM project WHERE project_number = 'P-1001'"), Guid)
        OpenContactTab(b, id, "Contact_Projects.aspx")
        b.Post("Contact/Contact_Projects.aspx", "__EVENTTARGET=cmd_addProject", "ddprjno=" & project.ToString())
        Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM project_contact WHERE contact_id = @p0", New Guid(id))))
        ' The delete postback, with the project id as its argument.
        b.Post("Contact/Contact_Projects.aspx", "__EVENTTARGET=delete", "__EVENTARGUMENT=" & project.ToString())
        Assert.True(b.Status = 200, b.Html)
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM project_contact WHERE contact_id = @p0", New Guid(id))))
    End Sub

    <Fact>
    Public Sub EventList_DeleteWholeSeries_RemovesTheRepeatedEventsAndTheirAttendees()
        Dim b = LoggedIn()
        Dim id = NewEvent(b, "Weekly payroll review", New Date(2031, 4, 7), "02:00 PM", "03:00 PM", "1")
        Dim dialog = "Cal/RepeatEvent.aspx?pEventID=" & id & "&pRecurrenceID=&pDate=04%2F07%2F2031&pStart=02%3A00%20PM&pEnd=03%3A00%20PM"
        b.Get(dialog)
        ' Every 2 weeks, 3 occurrences: 4/7, 4/21 and 5/5.
        b.Post(dialog, "__EVENTTARGET=lnkOk", "ddPattern=Weekly", "txtFrequency=2", "Range=rdoEndAfter", "txtOccurrences=3")
        Dim series = _f.Scalar("SELECT event_recurrence_id FROM event WHERE event_id = @p0", id).ToString()
        Assert.Equal(New Date(2031, 5, 5, 14, 0, 0), CDate(_f.Scalar("SELECT MAX(start_datetime) FROM event WHERE event_recurrence_id = @p0", New Guid(series))))
        b.Get("Cal/EventList.aspx?Page=Calendar")
        ' Hidden fields name the event and its series, and the whole-series button is posted.
        b.Post("Cal/EventList.aspx?Page=Calendar", "hiddenEventID=" & id, "hiddenEventRecurrenceID=" & series, "cmdPnlDeletewholeSeries=The whole series")
        Assert.True(b.Status = 200, b.Html)
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM event WHERE name = 'Weekly payroll review'")))
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM event_attendee WHERE event_id = @p0", id)))
        ' The recurrence row is deleted too.
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM event_recurrence WHERE event_recurrence_id = @p0", New Guid(series))))
    End Sub

    <Fact>
    Public Sub ContactEdit_CheckBoxes_AreSavedWithTheContactAndTickedLater()
        Dim b = LoggedIn()
        Dim box As Guid = Guid.NewGuid()
        ' A value named 'Holiday card' in value list 20, which the contact page shows as a check
        ' box.
        _f.Scalar("INSERT INTO value_lists_values (vl_values_id, vl_id, description, sort_order, ol_client_id) VALUES (@p0, 20, 'Holiday card', 1, 1)", box)
        Dim id = NewContact(b, "Cara", "Checked", "Checks Co", "Rockland")
        ' A new contact gets an unticked row for the box.
        Assert.Equal(0, CInt(_f.Scalar("SELECT is_selected FROM contact_checkbox WHERE contact_id = @p0 AND vl_values_id = @p1", New Guid(id), box)))
        ' Opened again, the contact's box is shown and ticking it saves it.
        b.Get("Contact/ContactEdit.aspx?Page=Contact&ContactId=" & id)
        ' The box's name is found by its label.
        Dim name = Text.RegularExpressions.Regex.Match(b.Html, "name=""(gridContactCheckBoxes\$ctl\d+\$chkIs_selected)""[^>]*/><label[^>]*>Holiday card<").Groups(1).Value
        Assert.True(name <> "", b.Html)
        ' Posts back by the box itself, ticked.
        b.Post("Contact/ContactEdit.aspx?Page=Contact&ContactId=" & id, "__EVENTTARGET=" & name, name & "=on", "hdnSelectedTab=#t1")
        Assert.True(b.Status = 200, b.Html)
        Assert.Equal(1, CInt(_f.Scalar("SELECT is_selected FROM contact_checkbox WHERE contact_id = @p0 AND vl_values_id = @p1", New Guid(id), box)))
    End Sub

    <Fact>
    Public Sub ContactEdit_OutlookSyncOnWhileTwoTabsAreSynced_KeepsTheFirstTabSynced()
        Dim b = LoggedIn()
        Dim id = NewContact(b, "Sid", "Synced", "Sync Co", "Bath")
        ' Both tabs are marked as synced.
        _f.Scalar("UPDATE address SET sync_flag = 1 WHERE contact_id = @p0 AND tab_number IN (1, 2)", New Guid(id))
        b.Get("Contact/ContactEdit.aspx?Page=Contact&ContactId=" & id)
        ' Ticks the Outlook box with tab #t1 selected.
        b.Post("Contact/ContactEdit.aspx?Page=Contact&ContactId=" & id, "__EVENTTARGET=chkOutlook", "chkOutlook=on", "hdnSelectedTab=#t1")
        Assert.True(b.Status = 200, b.Html)
        Assert.Equal(1, CInt(_f.Scalar("SELECT tab_number FROM address WHERE contact_id = @p0 AND sync_flag = 1", New Guid(id))))
        ' Exactly one synced tab is left, and it is tab 1.
        Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM address WHERE contact_id = @p0 AND sync_flag = 1", New Guid(id))))
    End Sub

    <Fact>
    Public Sub ContactInvoice_PrintClientStatement_HandsTheClientsFilterToTheReportCenter()
        Dim b = LoggedIn()
        Dim id = NewContact(b, "Stu", "Statement", "Statement Bay", "Machias")
        OpenContactTab(b, id, "Contact_Invoice.aspx")
        ' Prints the client statement.
        b.Post("Contact/Contact_Invoice.aspx", "__EVENTTARGET=lnkPrintClientStatement")
        ' The report window: the Report Center runs "Invoice Statement by Client" on the filter stored under the key.
        Dim window = ReportWindow(b, "Invoice Statement by Client", "")
        ' The filter selects this contact.
        Assert.Equal("CONID = '" & id & "'", window.Filter)
        b.Get(window.Url)
        ' The window's address redirects.
        Assert.Equal(302, b.Status)
        ' The redirect's query string, from the '?' on.
        Dim info = Web.HttpUtility.ParseQueryString(b.Location.Substring(b.Location.IndexOf("?"c)))
        ' Decrypted with mdlEncryption.DoDecryptSafeMode, the report info names the session entry
        ' and the selection formula key.
        Assert.Contains("&SessionName=ReportDocument_Invoice Statement by Client&sort=&SelectionFormula=CR_SELFOR_", LorleNia.mdlEncryption.DoDecryptSafeMode(info("ReportCenterReportInfo")))
    End Sub

    <Fact>
    Public Sub ContactEdit_DeleteCommunication_RemovesTheEmailFromTheAddressTab()
        Dim b = LoggedIn()
        Dim id = NewContact(b, "Del", "Mail", "Delete Mail Co", "Eastport", "del@mail.test")
        b.Get("Contact/ContactEdit.aspx?Page=Contact&ContactId=" & id)
        ' The row prefix of the e-mail row's delete image.
        Dim row = Text.RegularExpressions.Regex.Match(b.Html, "name=""(gridContactCommunication\$ctl\d+)\$cmd_DeleteComm""").Groups(1).Value
        Assert.NotEqual("", row)
        ' The row's own fields are posted again beside the delete click.
        b.Post("Contact/ContactEdit.aspx?Page=Contact&ContactId=" & id, row & "$cmd_DeleteComm.x=2", row & "$cmd_DeleteComm.y=2",
               "txt_name=Del Mail", "txt_company=Delete Mail Co", "chkActive=on", "hdnClc_Name_Display=Del|Mail", "txt_firstname=Del", "txt_lastname=Mail",
               "txt_city=Eastport", "hdnSelectedTab=#t1", row & "$ddCommunication=00000002-0000-0000-0000-000000000000", row & "$txtDescription=del@mail.test")
        Assert.True(b.Status = 200, b.Html)
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM communications c JOIN address a ON a.address_id = c.address_id WHERE a.contact_id = @p0 AND a.tab_number = 1", New Guid(id))))
        ' The e-mail is no longer shown.
        Assert.DoesNotContain("value=""del@mail.test""", b.Html)
    End Sub

    <Fact>
    Public Sub Calendar_AddEvent_SavesTheNewEventWithTheUserAsAttendee()
        Dim b = LoggedIn()
        Dim project As String = _f.Scalar("SELECT project_id FROM project WHERE project_number = 'P-1001'").ToString()
        b.Get("Cal/Calendar.aspx?Page=Calendar")
        ' The calendar page and the feed are loaded before the page method is called.
        b.Get("Cal/CalendarEventFeed.ashx?start=2031-06-01&end=2031-06-30")
        ' The addEvent page method, with the event starting at 12:00 PM on 6/10/2031.
        b.PostJson("Cal/Calendar.aspx/addEvent", "{""improperEvent"":{""title"":""Lunch and learn"",""description"":""Vendor talk"",""event_type"":""Appointment"",""start"":""10-06-2031 12:00:00 PM"",""end"":""10-06-2031 01:00:00 PM""," &
                   """project_id"":""" & project & """,""alldayflag_chktype"":""off"",""project_Name"":""P-1001| Harbor Library"",""Duration"":1,""user_id"":""" & _f.AdminID.ToString() & """,""ol_client_id"":1,""event_type_id"":""00000003-0000-0000-0000-000000000000""}}")
        Dim id = CInt(_f.Scalar("SELECT event_id FROM event WHERE name = 'Lunch and learn'"))
        ' ASP.NET page methods wrap their result in "d", which here holds the new id.
        Assert.Equal("{""d"":" & id & "}", b.Html)
        Assert.Equal(New Date(2031, 6, 10, 12, 0, 0), CDate(_f.Scalar("SELECT start_datetime FROM event WHERE event_id = @p0", id)))
        ' The event stores the project number P-1001.
        Assert.Equal("P-1001", _f.Scalar("SELECT clc_project_number FROM event WHERE event_id = @p0", id))
        Assert.Equal(_f.AdminID, _f.Scalar("SELECT user_id FROM event_attendee WHERE event_id = @p0", id))
        ' The new event is the user's to change on the calendar: its title and description.
        b.PostJson("Cal/Calendar.aspx/UpdateEvent", "{""cevent"":{""id"":" & id & ",""title"":""Lunch and learn (vendor)"",""description"":""Roofing vendor"",""Duration"":1.5,""project_id"":""" & project & """," &
                   """project_Name"":""P-1001| Harbor Library"",""event_type"":""Appointment"",""event_type_id"":""00000003-0000-0000-0000-000000000000"",""alldayflag_chktype"":""0""}}")
        ' The update page method changes the title and the duration.
        Assert.Contains("updated event with id:" & id, b.Html)
        Assert.Equal("Lunch and learn (vendor)", _f.Scalar("SELECT name FROM event WHERE event_id = @p0", id))
        Assert.Equal(1.5, CDbl(_f.Scalar("SELECT duration FROM event WHERE event_id = @p0", id)))
    End Sub

    <Fact>
    Public Sub Calendar_DeleteSeries_RemovesEveryEventOfTheSeries()
        Dim b = LoggedIn()
        Dim id = NewEvent(b, "Biweekly coordination", New Date(2031, 7, 1), "09:00 AM", "10:00 AM", "1")
        Dim dialog = "Cal/RepeatEvent.aspx?pEventID=" & id & "&pRecurrenceID=&pDate=07%2F01%2F2031&pStart=09%3A00%20AM&pEnd=10%3A00%20AM"
        b.Get(dialog)
        ' Every 2 weeks, 2 occurrences: 7/1 and 7/15, both in July.
        b.Post(dialog, "__EVENTTARGET=lnkOk", "ddPattern=Weekly", "txtFrequency=2", "Range=rdoEndAfter", "txtOccurrences=2")
        Assert.Equal(2, CInt(_f.Scalar("SELECT COUNT(*) FROM event WHERE name = 'Biweekly coordination'")))
        ' The calendar's view of the month holds the event; its delete asks for the whole series (option 2).
        b.Get("Cal/Calendar.aspx?Page=Calendar")
        b.Get("Cal/CalendarEventFeed.ashx?start=2031-07-01&end=2031-07-31")
        Assert.Contains("Biweekly coordination", b.Html)
        ' Deletes the whole series starting from the first event.
        b.PostJson("Cal/Calendar.aspx/deleteEvent", "{""id"":" & id & ",""pOptDeleteSeriesOrEventOnly"":""2""}")
        Assert.Contains("deleted event with id:" & id, b.Html)
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM event WHERE name = 'Biweekly coordination'")))
    End Sub

    <Fact>
    Public Sub Calendar_OpensInTheUsersCalendarView()
        Dim b = LoggedIn()
        ' The user's calendar view is saved here and restored in Finally.
        Dim saved = _f.Scalar("SELECT calendar_view FROM user_table WHERE user_id = @p0", _f.AdminID)
        Try
            _f.Scalar("UPDATE user_table SET calendar_view = 'Daily' WHERE user_id = @p0", _f.AdminID)
            b.Get("Cal/CalendarDetailView.aspx?Page=Calendar")   ' the tab host, which opens the calendar
            b.Get("Cal/Calendar.aspx?Page=Calendar")
            ' Daily opens as agendaDay.
            Assert.Matches("id=""HiddenLastView""[^>]* value=""agendaDay""", b.Html)
            _f.Scalar("UPDATE user_table SET calendar_view = 'Weekly' WHERE user_id = @p0", _f.AdminID)
            b.Get("Cal/Calendar.aspx?Page=Calendar")
            ' Weekly opens as agendaWeek.
            Assert.Matches("id=""HiddenLastView""[^>]* value=""agendaWeek""", b.Html)
        Finally
            _f.Scalar("UPDATE user_table SET calendar_view = @p1 WHERE user_id = @p0", _f.AdminID, saved)
        End Try
    End Sub

    <Fact>
    Public Sub EventDetails_Attendee_NoteIsSavedAndTheAttendeeRemoved()
        Dim b = LoggedIn()
        Dim id = NewEvent(b, "Gutter and flashing inspection", New Date(2031, 8, 5), "08:00 AM", "09:00 AM", "1")
        b.Get("Cal/EventDetails.aspx?Page=Calendar&pEventID=" & id)
        ' The row prefix of Admin's attendee row.
        Dim row = Text.RegularExpressions.Regex.Match(b.Html, "name=""(gridEventAttendee\$ctl\d+)\$lnkDelete""").Groups(1).Value
        Assert.NotEqual("", row)
        ' The update image saves the description typed in the row.
        b.Post("Cal/EventDetails.aspx?Page=Calendar&pEventID=" & id, row & "$lnkUpdate.x=2", row & "$lnkUpdate.y=2", row & "$txtdescription=Bring the ladder")
        Assert.Equal("Bring the ladder", _f.Scalar("SELECT description FROM event_attendee WHERE event_id = @p0 AND user_id = @p1", id, _f.AdminID))
        ' The delete image removes the attendee.
        b.Post("Cal/EventDetails.aspx?Page=Calendar&pEventID=" & id, row & "$lnkDelete.x=2", row & "$lnkDelete.y=2")
        Assert.True(b.Status = 200, b.Html)
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM event_attendee WHERE event_id = @p0", id)))
    End Sub

    <Fact>
    Public Sub EventDetails_AssignTeam_TheUncheckedMemberLeavesAndTheCheckedOneJoins()
        Dim b = LoggedIn()
        Dim id = NewEvent(b, "Team huddle", New Date(2031, 8, 12), "08:00 AM", "08:30 AM", "0.5")
        b.Get("Cal/EventDetails.aspx?Page=Calendar&pEventID=" & id)
        ' Every row of the user (a user can stand on the team twice): the boxes to tick.
        Dim boxes = Text.RegularExpressions.Regex.Matches(b.Html, "(?i)" & _f.AdminID.ToString() & "</td><td><input id=""\w+"" type=""checkbox"" name=""(gridteam_projects\$ctl\d+\$chkAssignTeam)""").Cast(Of Text.RegularExpressions.Match)().Select(Function(m) m.Groups(1).Value & "=on").ToArray()
        Assert.True(boxes.Length > 0, b.Html)
        ' Assigning with no box ticked takes Admin off the event.
        b.Post("Cal/EventDetails.aspx?Page=Calendar&pEventID=" & id, "__EVENTTARGET=LnkAssignTeam")
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM event_attendee WHERE event_id = @p0 AND user_id = @p1", id, _f.AdminID)))
        ' With every one of Admin's boxes ticked, Admin is added exactly once.
        b.Post("Cal/EventDetails.aspx?Page=Calendar&pEventID=" & id, {"__EVENTTARGET=LnkAssignTeam"}.Concat(boxes).ToArray())
        Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM event_attendee WHERE event_id = @p0 AND user_id = @p1", id, _f.AdminID)))
    End Sub

    <Fact>
    Public Sub RepeatEvent_SamePatternAgain_LeavesTheSeriesAsItIs()
        Dim b = LoggedIn()
        Dim id = NewEvent(b, "Monthly board prep", New Date(2031, 9, 1), "03:00 PM", "04:00 PM", "1")
        Dim dialog = "Cal/RepeatEvent.aspx?pEventID=" & id & "&pRecurrenceID=&pDate=09%2F01%2F2031&pStart=03%3A00%20PM&pEnd=04%3A00%20PM"
        b.Get(dialog)
        ' Every 4 weeks, 3 occurrences.
        b.Post(dialog, "__EVENTTARGET=lnkOk", "ddPattern=Weekly", "txtFrequency=4", "Range=rdoEndAfter", "txtOccurrences=3")
        Dim series = _f.Scalar("SELECT event_recurrence_id FROM event WHERE event_id = @p0", id).ToString()
        ' Reopens the dialog for the series.
        dialog = dialog.Replace("pRecurrenceID=", "pRecurrenceID=" & series)
        b.Get(dialog)
        ' Posts the same pattern again.
        b.Post(dialog, "__EVENTTARGET=lnkOk", "ddPattern=Weekly", "txtFrequency=4", "Range=rdoEndAfter", "txtOccurrences=3")
        Assert.Contains("window.close()", b.Html)
        Assert.Equal(3, CInt(_f.Scalar("SELECT COUNT(*) FROM event WHERE event_recurrence_id = @p0", New Guid(series))))
        ' The recurrence row is kept.
        Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM event_recurrence WHERE event_recurrence_id = @p0", New Guid(series))))
    End Sub

    ''' <summary>The report window the last page opens (001 report.PrintReport): its address and the filter stored under its key.</summary>
    Private Function ReportWindow(b As Browser, report As String, sort As String) As (Url As String, Filter As String)
        ' Spaces in the report name become \+ because the address encodes them as + and + is a
        ' regex quantifier. The sort is inserted unescaped. Group 1 is the address without ../ and
        ' group 2 is the selection formula key.
        Dim open = Text.RegularExpressions.Regex.Match(b.Html, "window\.open\('\.\./(Main/ReportCenter\.aspx\?LoadApp=CONTEXTREPORT&SessionName=ReportDocument_" & report.Replace(" ", "\+") & "&sort=" & sort & "&SelectionFormula=(CR_SELFOR_[^']*))'")
        Assert.True(open.Success, b.Html)
        ' The filter is read from AOSTable under that key.
        Return (open.Groups(1).Value, CStr(_f.Scalar("SELECT ParamValue FROM AOSTable WHERE ParamName = @p0", open.Groups(2).Value)))
    End Function

    <Fact>
    Public Sub ContactList_Print_HandsTheListedContactsToTheReportCenter()
        Dim b = LoggedIn()
        Dim id = NewContact(b, "Pru", "Printed", "Print Shop", "Presque Isle")
        b.Get("Contact/ContactList.aspx")
        ' Lists the contacts found by city.
        b.Post("Contact/ContactList.aspx", "txtFinder=Presque Isle", "cmdFind.x=3", "cmdFind.y=3")
        b.Post("Contact/ContactList.aspx", "__EVENTTARGET=lnkPrintContactlist")
        ' The one listed contact's id is quoted, and the sort is CONLAST.
        Assert.Equal("CONID IN ('" & id & "')", ReportWindow(b, "Contact List", "CONLAST").Filter)
    End Sub

    <Fact>
    Public Sub EventList_Print_HandsTheListedEventsToTheReportCenter()
        ' A session of its own: a search or filter kept in the session would decide the list.
        Dim b = New Browser(_f).Login("Admin", "Admin").Get("Main/Dashboard.aspx")
        Dim id = NewEvent(b, "Printed agenda", New Date(2031, 10, 7), "10:00 AM", "11:00 AM", "1")
        b.Get("Cal/EventList.aspx?Page=Calendar")
        ' Finds the event by its title.
        b.Post("Cal/EventList.aspx?Page=Calendar", "txtFind=Printed agenda", "cmdFind.x=3", "cmdFind.y=3")
        b.Post("Cal/EventList.aspx?Page=Calendar", "__EVENTTARGET=lnkPrintEventlist")
        ' Event ids are integers, so they are not quoted.
        Assert.Equal("EVENTID IN (" & id & ")", ReportWindow(b, "Event List", "").Filter)
    End Sub

    <Fact>
    Public Sub EventList_DeleteThisEventOnly_LeavesTheRestOfTheSeries()
        Dim b = LoggedIn()
        Dim id = NewEvent(b, "Weekly drawing check", New Date(2031, 11, 3), "01:00 PM", "02:00 PM", "1")
        Dim dialog = "Cal/RepeatEvent.aspx?pEventID=" & id & "&pRecurrenceID=&pDate=11%2F03%2F2031&pStart=01%3A00%20PM&pEnd=02%3A00%20PM"
        b.Get(dialog)
        ' Weekly, 3 occurrences.
        b.Post(dialog, "__EVENTTARGET=lnkOk", "ddPattern=Weekly", "txtFrequency=1", "Range=rdoEndAfter", "txtOccurrences=3")
        b.Get("Cal/EventList.aspx?Page=Calendar")
        ' Deletes only the event named in the hidden field.
        b.Post("Cal/EventList.aspx?Page=Calendar", "hiddenEventID=" & id, "cmdPnlDeleteCurrentEvent=This event only")
        Assert.True(b.Status = 200, b.Html)
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM event WHERE event_id = @p0", id)))
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM event_attendee WHERE event_id = @p0", id)))
        ' The other two events of the series remain.
        Assert.Equal(2, CInt(_f.Scalar("SELECT COUNT(*) FROM event WHERE name = 'Weekly drawing check'")))
    End Sub

    <Fact>
    Public Sub RepeatEvent_NewPatternOfASeriesSyncedWithOutlook_IsRefused()
        Dim b = LoggedIn()
        Dim id = NewEvent(b, "Synced weekly call", New Date(2031, 12, 1), "11:00 AM", "11:30 AM", "0.5")
        Dim dialog = "Cal/RepeatEvent.aspx?pEventID=" & id & "&pRecurrenceID=&pDate=12%2F01%2F2031&pStart=11%3A00%20AM&pEnd=11%3A30%20AM"
        b.Get(dialog)
        b.Post(dialog, "__EVENTTARGET=lnkOk", "ddPattern=Weekly", "txtFrequency=1", "Range=rdoEndAfter", "txtOccurrences=2")
        Dim series = _f.Scalar("SELECT event_recurrence_id FROM event WHERE event_id = @p0", id).ToString()
        ' Adds a sync row for the first event of the series.
        _f.Scalar("INSERT INTO user_sync_event (user_sync_event_id, event_id, user_id, sync_id_outlook, ol_client_id) VALUES (NEWID(), @p0, @p1, 'OL-1', 1)", id, _f.AdminID)
        dialog = dialog.Replace("pRecurrenceID=", "pRecurrenceID=" & series)
        b.Get(dialog)
        ' Posts a new daily pattern for the series.
        b.Post(dialog, "__EVENTTARGET=lnkOk", "ddPattern=Daily", "txtFrequency=1", "Range=rdoEndAfter", "txtOccurrences=5")
        Assert.Contains("Events of this series are synchronized with Outlook", b.Html)
        ' The series keeps its two events.
        Assert.Equal(2, CInt(_f.Scalar("SELECT COUNT(*) FROM event WHERE event_recurrence_id = @p0", New Guid(series))))
    End Sub
End Class
