Imports System.Text.RegularExpressions

''' <summary>
''' Lists, boxes and ticks whose change handler acts at once: each posts the page back when it changes
''' (as a browser runs its onchange), and the handler's effect is on the page that comes back.
''' </summary>
<Collection("WebApp")>
Public Class ChangeHandlersTests
    Implements IDisposable
    Private ReadOnly _f As WebAppFixture
    ''' <summary>
    ''' Every project Open creates is added here before its rows are inserted, so Dispose can delete
    ''' it and the rows that point at it when the test ends, whether it passed or failed.
    ''' </summary>
    Private ReadOnly _projects As New List(Of Guid)
    ''' <summary>
    ''' Relative address of the project logs page, used both for the first GET and for every
    ''' postback to it, so each post goes to the page that was loaded.
    ''' </summary>
    Private Const Logs As String = "Project/ProjectLogs.aspx"

    Public Sub New(f As WebAppFixture)
        _f = f
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' xunit disposes the class instance after each test, so only that test's projects are
        ' listed here. The table list ends with project, so the link, event and member rows that
        ' point at a project are deleted before the project row itself.
        For Each project In _projects
            For Each table In {"note_project", "drawing_project", "submittal_project", "event", "project_member", "project"}
                ' The table name comes from the fixed list above and is concatenated into the SQL;
                ' only the project id is passed as a parameter. What Scalar returns is not used.
                _f.Scalar("DELETE FROM " & table & " WHERE project_id = @p0", project)
            Next
        Next
    End Sub

    ''' <summary>The control's tag posts the page back by its own name when it changes (or is clicked, for a box).</summary>
    Friend Shared Function PostsBackOnChange(html As String, id As String) As Boolean
        ' Takes the first select or input tag whose id attribute is exactly the given id. With no
        ' such tag, Value is the empty string, the check below cannot match, and the answer is
        ' False. The id goes into both patterns unescaped, so the ids passed in are plain letters,
        ' digits and underscores.
        Dim tag = Regex.Match(html, "<(?:select|input)\b[^>]*\bid=""" & id & """[^>]*>").Value
        ' The tag is HTML-decoded first because ASP.NET writes the handler's quotes as &#39;. An
        ' AutoPostBack handler such as setTimeout('__doPostBack(\'ddlLogType\',\'\')', 0) keeps a
        ' backslash before each inner quote, so the pattern expects \' around the control's own
        ' name. A handler that posts back by another control's name does not match.
        Return Regex.IsMatch(Web.HttpUtility.HtmlDecode(tag), "on(change|click)=""[^""]*__doPostBack\(\\'" & id & "\\'")
    End Function

    ''' <summary>An inactive billable project with Admin on its team, opened in the tab host (the session's project).</summary>
    Private Function Open(number As String, ByRef project As Guid) As Browser
        ' The id is recorded before any insert, so Dispose removes the rows even if an insert or
        ' the page load below fails.
        project = Guid.NewGuid()
        _projects.Add(project)
        ' @p1 is used twice, so the number is also the project's name.
        _f.Scalar("INSERT INTO project (project_id, project_number, project_name, status, flag_billable, ol_client_id) VALUES (@p0, @p1, @p1, 'Inactive', 1, 1)", project, number)
        _f.Scalar("INSERT INTO project_member (project_member_id, project_id, user_id, flag_active, ol_client_id) VALUES (NEWID(), @p0, @p1, 1, 1)", project, _f.AdminID)
        ' A new Browser on each call gives each test a session of its own.
        Dim b = New Browser(_f).Login("Admin", "Admin", NameOf(ChangeHandlersTests))
        ' The detail view makes this project the session's project. The project tab pages opened
        ' afterwards, such as the logs and the events, work on it, so this GET has to come first.
        b.Get("Project/ProjectDetailView.aspx?pid=" & project.ToString() & "&Page=Project")
        ' Checked here so that a project that cannot be opened fails at this step, not later as
        ' missing page content.
        Assert.Equal(200, b.Status)
        Return b
    End Function

    <Fact>
    Public Sub ProjectLogs_TypeAndDateFilters_ChangeTheirGridsAtOnce()
        ' The meeting type id is stored on one note and also posted as the list's value, so the
        ' type filter can keep exactly that note.
        Dim project As Guid, meeting As String = "00000003-0000-0000-0000-000000000007"
        Dim b = Open("CH-101", project)
        ' Two notes on the same day that differ only in their type. Each tuple holds the comment,
        ' the type id and the type name.
        For Each n In {Tuple.Create("Called about the quay", "00000002-0000-0000-0000-000000000007", "Phone Call"), Tuple.Create("Met on the quay", meeting, "Meeting")}
            Dim note As Guid = Guid.NewGuid()
            _f.Scalar("INSERT INTO note (note_id, created_by_id, create_date, pref_note_type_id, clc_note_type, note_comment, ol_client_id) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, 1)", note, _f.AdminID, New Date(2026, 12, 10, 9, 0, 0), Guid.Parse(n.Item2), n.Item3, n.Item1)
            _f.Scalar("INSERT INTO note_project (note_project_id, note_id, project_id, ol_client_id) VALUES (NEWID(), @p0, @p1, 1)", note, project)
        Next
        ' One drawing issued on 12/10/2026; the drawing date ranges posted below are set on either
        ' side of that date.
        Dim drawing As Guid = Guid.NewGuid()
        _f.Scalar("INSERT INTO drawing (drawing_id, ol_client_id, date_issued, drawing_nr, title, created_by_id) VALUES (@p0, 1, @p1, 'Q-101', 'Quay plan', @p2)", drawing, New Date(2026, 12, 10), _f.AdminID)
        _f.Scalar("INSERT INTO drawing_project (drawing_project_id, drawing_id, project_id, ol_client_id) VALUES (NEWID(), @p0, @p1, 1)", drawing, project)
        b.Get(Logs)
        ' Each control name is also the assertion's message, so a failure says which control lacks
        ' its handler.
        For Each box In {"txtLogTo", "ddlLogType", "txtFilterSubmittalTo", "ddlFilterSubmittalStatus", "ddlFilterSubmittalType", "txtFilterDrawingTo", "ddlDrawingStatus", "ddlDrwingBy", "txtFilterRFITo"}
            Assert.True(PostsBackOnChange(b.Html, box), box)
        Next
        ' __EVENTTARGET names the list as the control that posts back, as __doPostBack would. Only
        ' the note saved with the meeting type id should stay listed.
        b.Submit(Logs, "__EVENTTARGET=ddlLogType", "ddlLogType=" & meeting)
        Assert.Contains("Met on the quay", b.Html)
        Assert.DoesNotContain("Called about the quay", b.Html)
        ' A drawing is listed when it was issued between the dates typed (as SQL Server compares a date with them).
        b.Submit(Logs, "__EVENTTARGET=txtFilterDrawingTo", "txtFilterDrawingFrom=12/01/2026", "txtFilterDrawingTo=12/05/2026")
        ' 12/01 to 12/05 ends before 12/10, so the drawing is left out.
        Assert.DoesNotContain("Quay plan", b.Html)
        b.Submit(Logs, "__EVENTTARGET=txtFilterDrawingTo", "txtFilterDrawingFrom=12/01/2026", "txtFilterDrawingTo=12/20/2026")
        ' 12/01 to 12/20 contains 12/10, so the drawing is listed.
        Assert.Contains("Quay plan", b.Html)
        ' A detail window that closes names its log, and the page posts back by that name (its load rebinds that grid).
        Assert.Contains("function refreshPage(what) { __doPostBack(what || 'btndopostback', ''); }", b.Html)
    End Sub

    <Fact>
    Public Sub ProjectEvents_TypeAndDateFilters_ChangeTheListAtOnce()
        Dim project As Guid
        Dim b = Open("CH-102", project)
        Const page As String = "Project/ProjectEvents.aspx"
        ' This event starts at 10:00 on 12/10/2026 under one type id. The next event has only a
        ' date, 12/20/2026, and the other type id.
        _f.Scalar("INSERT INTO event (name, project_id, event_type_id, event_date, start_datetime, ol_client_id) VALUES ('Quay walk', @p0, '00000003-0000-0000-0000-000000000000', @p1, @p1, 1)", project, New Date(2026, 12, 10, 10, 0, 0))
        _f.Scalar("INSERT INTO event (name, project_id, event_type_id, event_date, ol_client_id) VALUES ('Quay drawings due', @p0, '00000002-0000-0000-0000-000000000000', @p1, 1)", project, New Date(2026, 12, 20))
        b.Get(page)
        For Each box In {"EventFilter_FromDate", "EventFilter_ToDate", "ddl_FilterAssignedUser", "ddl_FilterAssignedContact", "dd_typefilter", "dd_Statusfilter"}
            Assert.True(PostsBackOnChange(b.Html, box), box)
        Next
        ' Filtering by the second event's type id keeps only that event.
        b.Submit(page, "__EVENTTARGET=dd_typefilter", "dd_typefilter=00000002-0000-0000-0000-000000000000")
        Assert.Contains("Quay drawings due", b.Html)
        Assert.DoesNotContain("Quay walk", b.Html)
        ' The dates typed keep the events of their days (the type picked back to all).
        b.Submit(page, "__EVENTTARGET=EventFilter_ToDate", "dd_typefilter=", "EventFilter_FromDate=12/05/2026", "EventFilter_ToDate=12/16/2026")
        ' The empty type value lets both types through, so only the dates decide: 12/10 lies
        ' inside 12/05 to 12/16, and 12/20 lies after it.
        Assert.Contains("Quay walk", b.Html)
        Assert.DoesNotContain("Quay drawings due", b.Html)
    End Sub

    <Fact>
    Public Sub SubmittalStatus_Changed_IsRecordedAndListedInItsHistory()
        Dim project As Guid
        Dim b = Open("CH-103", project)
        Dim newPage As String = "Project/ProjectSubmittalDetailview.aspx?Page=Project&LogPage=Project&Project_ID=" & project.ToString()
        ' Done on the new-submittal page saves the submittal and links it to the project named in
        ' the address.
        b.Get(newPage).Post(newPage, "txtdescription=Quay railings", "txtSbmittalno=S-01", "donBtn=Done")
        ' The page does not return the new id, so it is read through the submittal_project link of
        ' this test's project, which has only this submittal.
        Dim submittal = CType(_f.Scalar("SELECT s.submittal_id FROM submittal s INNER JOIN submittal_project sp ON s.submittal_id = sp.submittal_id WHERE sp.project_id = @p0", project), Guid)
        ' Reopened by its id, the page shows the status list whose change is tested.
        Dim page As String = "Project/ProjectSubmittalDetailview.aspx?Page=Project&LogPage=Project&submittalID=" & submittal.ToString() & "&createUserID=" & _f.AdminID.ToString()
        b.Get(page)
        Assert.True(PostsBackOnChange(b.Html, "ddlStatus"))
        For Each status In {"00000001-0000-0000-0000-000000000017", "00000004-0000-0000-0000-000000000017"}
            ' Each status is posted by a postback of its own, one after the other.
            b.Submit(page, "__EVENTTARGET=ddlStatus", "ddlStatus=" & status)
            ' Exactly one history row per status: each change is recorded once, and the second
            ' change does not add another row for the first status.
            Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM submittal_status_history WHERE submittal_id = @p0 AND status_id = @p1", submittal, Guid.Parse(status))))
        Next
        ' The new submittal's Pending and each status given are listed, with their delete buttons.
        Dim history = Regex.Match(b.Html, "<table[^>]*id=""Gridhistory"".*?</table>", RegexOptions.Singleline).Value
        Assert.Contains(">Pending<", history)
        Assert.Contains(">Approved<", history)
        Assert.Contains(">Rejected<", history)
        ' The test counts the delete button's name twice for each history row, so it halves the
        ' count with integer division. Pending plus the two posted statuses make 3 rows, which
        ' give 6 matches, and 6 \ 2 = 3.
        Assert.Equal(3, Regex.Matches(history, "btnDelHistory").Count \ 2)
    End Sub

    <Fact>
    Public Sub ContactAndDetailPages_FilterBoxes_PostBackOnChange()
        Dim project As Guid
        Dim b = Open("CH-104", project)
        ' The contact is read by its name from the data the fixture set up. Its id opens the
        ' contact edit page in the list below.
        Dim contact = CType(_f.Scalar("SELECT contact_id FROM contact WHERE contact_name = 'Dana Client'"), Guid).ToString()
        ' Maps each page address to the controls on it that must post back. A page with an empty
        ' array is only checked to open with status 200.
        Dim pages As New Dictionary(Of String, String()) From {
            {"Billing/ProjectTransaction.aspx", {"transactionfromdateTxt", "transactiontodateTxt"}},
            {"Project/ProjectCheckLists.aspx", {"chkUseCompProg"}},
            {"Project/ProjectNotesDetailview.aspx?Page=Project&LogPage=Project", {"txtfilterNoteFrom", "txtfilterNoteTo", "ddlfilterCreatedBy", "ddlfilterType"}},
            {"Project/ProjectRFIDetailView.aspx?Page=Project&LogPage=Project&Project_ID=" & project.ToString(), {"txtfilterRFIFrom", "txtfilterRFITo"}},
            {"Project/ProjectDrawingDetailView.aspx?Page=Project&LogPage=Project", {"txtFilterFrom", "txtFilterTo", "ddlfilterCreatedBy", "ddlfilterStatus"}},
            {"Preference/Preference.aspx?Page=Preference", {}},
            {"Preference/pref_User_Sync.aspx", {"chkFilter"}},
            {"Contact/ContactEdit.aspx?Page=Contact&ContactId=" & contact, {}},
            {"Contact/Contact_Log.aspx", {"datefrom_notesflter", "dateTo_Notesfilter", "dateFrom_filter_sub", "dateto_filter_sub", "datefrom_filter_drawing", "dateto_filter_drawing", "datefrom_filter_RFI", "dateto_filter_RFI"}},
            {"DocumentManagement/NewContactDocument.aspx?Page=Project", {"txt_Project_Number", "txt_Project_Name", "chk_Filter"}}}
        For Each page In pages
            b.Get(page.Key)
            ' The page's HTML is the assertion message, so a failing page shows what it answered.
            Assert.True(b.Status = 200, page.Key & ": " & b.Html)
            For Each box In page.Value
                Assert.True(PostsBackOnChange(b.Html, box), page.Key & " " & box)
            Next
        Next
        ' A project picked by number or by name gives its id to both fields the page reads (the folder tree reads the name's).
        Assert.Contains("teTypeAhead('txt_Project_Number', fp_PickProject, 'ProjectNumber_ajax');", b.Html)
        ' Both hidden fields receive the same id, whichever box the pick came from.
        Assert.Matches("function fp_PickProject\(id\) \{\s*document.getElementById\('Hidden_Project_Number'\).value = id;\s*document.getElementById\('Hidden_Project_Name'\).value = id;", b.Html)
    End Sub

    <Fact>
    Public Sub UsersPages_KeepTheAndOrChoiceOfTheLastFilter()
        Dim b = New Browser(_f).Login("Admin", "Admin", NameOf(ChangeHandlersTests))
        Const page As String = "Preference/pref_User_Sync.aspx"
        b.Get("Preference/Preference.aspx?Page=Preference").Get(page)
        ' Ticking the filter box posts back with OR chosen in the and/or list and a start text
        ' filled in.
        b.Submit(page, "__EVENTTARGET=chkFilter", "chkFilter=on", "txtStart=Ad", "ddOrAnd=OR")
        ' The page opened again shows OR picked, and AND is still AND.
        b.Get(page)
        Dim list = Regex.Match(b.Html, "<select[^>]*name=""ddOrAnd"".*?</select>", RegexOptions.Singleline).Value
        ' Assert.Matches reads these strings as patterns. They contain no regex special
        ' characters, so they match the option tags exactly as written.
        Assert.Matches("<option value=""AND"">AND</option>", list)
        Assert.Matches("<option selected=""selected"" value=""OR"">OR</option>", list)
    End Sub
End Class
