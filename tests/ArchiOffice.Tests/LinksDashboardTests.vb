Imports System.Text.RegularExpressions

''' <summary>Getting to every page (links, menus, markup), the Dashboard's own links and jobs and the
''' connected users, over HTTP, logged in as Admin.</summary>
<Collection("WebApp")>
Public Class LinksDashboardTests
    ''' <summary>
    ''' Fixture shared by the "WebApp" collection; gives the base URL, the Admin user id and Scalar
    ''' SQL access.
    ''' </summary>
    Private ReadOnly _f As WebAppFixture

    Public Sub New(f As WebAppFixture)
        _f = f
    End Sub

    ''' <summary>
    ''' fresh=True logs in without the class-name argument the other tests pass. Either way the
    ''' login must answer 302, its redirect.
    ''' </summary>
    Private Function LoggedIn(Optional ByVal fresh As Boolean = False) As Browser
        Dim b = If(fresh, New Browser(_f).Login("Admin", "Admin"), New Browser(_f).Login("Admin", "Admin", NameOf(LinksDashboardTests)))
        Assert.Equal(302, b.Status)
        Return b
    End Function

    ''' <summary>The tag of the element whose id holds the given text, its entities decoded.</summary>
    Private Shared Function Tag(ByVal html As String, ByVal id As String) As String
        ' Matches the first opening tag whose id merely contains the text, so "btnNew" would also
        ' match an id such as "btnNewX". Decoding lets the onclick quotes compare as plain
        ' characters.
        Dim m As Match = Regex.Match(html, "<[^>]*\sid=""[^""]*" & id & "[^""]*""[^>]*>")
        Assert.True(m.Success, id)
        Return Web.HttpUtility.HtmlDecode(m.Value)
    End Function

    ''' <summary>What a page's script sets as the location on a click: the quoted .aspx address.</summary>
    Private Shared Function ClientLocation(ByVal html As String, ByVal control As String) As String
        ' Unlike Tag, the id must match exactly. The tag is decoded first so that &#39; becomes a
        ' quote the inner pattern can find. The captured address is decoded again so &amp; becomes
        ' &. With no quoted .aspx address, the result is an empty string.
        Dim tag As Match = Regex.Match(html, "<[^>]*id=""" & control & """[^>]*>")
        Assert.True(tag.Success, control)
        Return Web.HttpUtility.HtmlDecode(Regex.Match(Web.HttpUtility.HtmlDecode(tag.Value), "'([^']*\.aspx[^']*)'").Groups(1).Value)
    End Function

    <Fact>
    Public Sub Login_RecordsTheConnectedUserAndLogOutRemovesIt()
        Dim b = LoggedIn(fresh:=True)
        ' Exactly one AOUsers row for Admin, recorded with the loopback address.
        Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM AOUsers WHERE user_id = @p0 AND misc2 = '127.0.0.1'", _f.AdminID)))
        b.Get("Main/Dashboard.aspx")
        Assert.Matches("id=""grdConnectedUsers""(?:(?!</table>).)*127\.0\.0\.1", Regex.Replace(b.Html, "\s+", " "))
        ' The log-out the Dashboard's navigation offers.
        Assert.Contains("href=""../Default.aspx?loginaction=destroy""", b.Html)
        ' Afterwards Admin has no AOUsers rows, and the Dashboard no longer renders the grid.
        b.Get("Default.aspx?loginaction=destroy")
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM AOUsers WHERE user_id = @p0", _f.AdminID)))
        b.Get("Main/Dashboard.aspx")
        Assert.DoesNotContain("grdConnectedUsers", b.Html)
    End Sub

    <Fact>
    Public Sub Dashboard_NewAppointmentAndToDoOpenTheCalendarsEventTab()
        Dim b = LoggedIn(fresh:=True)
        b.Get("Main/Dashboard.aspx")
        Dim html As String = b.Html
        For Each link In {"lnk_NewAppointment", "lnk_NewToDo"}
            Dim url As String = ClientLocation(html, link)
            Assert.StartsWith("../Cal/CalendarDetailView.aspx?", url)
            ' The address is relative to Main ("../Cal/..."). Stripping "../Cal/" and adding
            ' "Cal/" gives the path from the site root that Get takes.
            b.Get("Cal/" & url.Substring("../Cal/".Length))
            Assert.True(b.Status = 200, b.Html)
            ' The tab host's showTab opens the event tab with the type asked.
            Dim type As String = Regex.Match(url, "pEventType=([^&]*)").Groups(1).Value
            b.Get("Cal/EventDetails.aspx?Page=Calendar&pEventType=" & type)
            Assert.True(b.Status = 200, b.Html)
            Assert.Matches("<option selected=""selected""[^>]*>" & Uri.UnescapeDataString(type) & "</option>", b.Html)
        Next
    End Sub

    <Fact>
    Public Sub Dashboard_ContactAndProjectLinksOpenTheirPages()
        Dim b = LoggedIn()
        b.Get("Main/Dashboard.aspx")
        Dim html As String = b.Html
        For Each link In {"LinkButton1", "LinkButton2", "LinkButton3", "LinkButton4", "LinkButton5", "LinkButton6"}
            Dim url As String = ClientLocation(html, link)
            ' From Main, "../X" resolves to X at the site root, so only "../" is removed.
            b.Get(url.Substring("../".Length))
            Assert.True(b.Status = 200, link & " " & url & ": " & b.Html)
        Next
        b.Get("Main/ReportCenter.aspx?LoadApp=REPORTCENTER")
        ' The Report Center page only hosts a frame, whose src must point at
        ' ReportCenter/Default.aspx.
        Assert.Matches("id=""fmReports""[^>]*src=""[^""]*ReportCenter/Default\.aspx\?LoadApp=ReportCenter", b.Html)
    End Sub

    <Fact>
    Public Sub Dashboard_ChartFilterSaveWritesChargeAndReimbursable()
        ' Parsed to a Guid in the queries so it compares with the chart_id column as a
        ' uniqueidentifier.
        Dim chart As String = "3B3B98B5-875A-40C0-8699-CFB5E29BA0A7"
        Dim b = LoggedIn()
        b.Get("Main/Dashboard.aspx")
        ' The chart's filter (hdn_charId) with its choices, as the page's form posts them.
        b.Submit("Main/Dashboard.aspx", "hdn_charId=" & chart, "rdlCharge=1", "rdlReimbursable=0", "btnSaveFilters=Save")
        ' Filters are keyed by user and chart; charge is expected to be 1 and reimbursable 0, as
        ' posted.
        Assert.Equal(1, CInt(_f.Scalar("SELECT chargeStatus FROM chartFilters WHERE user_id = @p0 AND chart_id = @p1", _f.AdminID, Guid.Parse(chart))))
        Assert.Equal(0, CInt(_f.Scalar("SELECT reimbStatus FROM chartFilters WHERE user_id = @p0 AND chart_id = @p1", _f.AdminID, Guid.Parse(chart))))
    End Sub

    <Fact>
    Public Sub Dashboard_CompleteToDoKeepsItsNameDescriptionAndDate()
        ' Relies on the seeded project P-1001.
        Dim project As Guid = CType(_f.Scalar("SELECT project_id FROM project WHERE project_number = 'P-1001'"), Guid)
        Dim day As Date = Date.Today.AddDays(3)
        ' A To Do due in three days and not done.
        _f.Scalar("INSERT INTO event (name, description, event_type, project_id, event_type_id, event_date, flag_progress_done, ol_client_id) VALUES ('Check roof', 'North side', 'To Do', @p0, '00000002-0000-0000-0000-000000000000', @p1, 0, 1)", project, day)
        ' The database assigns event_id, so the test reads it back by the event's name.
        Dim id As Long = CLng(_f.Scalar("SELECT event_id FROM event WHERE name = 'Check roof'"))
        Dim b = LoggedIn()
        b.Get("Main/Dashboard.aspx")
        ' args is one comma-joined string: event id, project number, project name and project id.
        b.PostJson("Main/Dashboard.aspx/fp_CompleteTask", "{""args"":""" & id & ",P-1001,Harbor Library," & project.ToString() & """}")
        Assert.True(b.Status = 200, b.Html)
        ' Joined into one string: the status is Done, and the name and description are unchanged.
        Assert.Equal("Done|Check roof|North side", CStr(_f.Scalar("SELECT clc_eventstatus + '|' + name + '|' + description FROM event WHERE event_id = @p0", id)))
        ' Only the date part is compared, so a time the page writes does not matter.
        Assert.Equal(day, CDate(_f.Scalar("SELECT event_date FROM event WHERE event_id = @p0", id)).Date)
    End Sub

    <Fact>
    Public Sub Markup_ToolbarsPanelsAndMessagesMatchTheirCode()
        Dim b = LoggedIn()
        b.Get("Preference/Preference.aspx?Page=Preference")
        ' License: the toolbar runs the buttons the code handles.
        b.Get("Company/frmlicense.aspx")
        ' Each pair is "link:button". The toolbar link must click that button and return false so
        ' that it posts nothing itself.
        For Each pair In {"cmdValidate:btnValidate", "lnkValidate:btnValidate", "cmdSave:btnSave", "lnkSave:btnSave"}
            Dim p = pair.Split(":"c)
            Assert.Contains("onclick=""document.getElementById('" & p(1) & "').click(); return false;""", Tag(b.Html, p(0)))
        Next
        ' Users > Details: New and Assign project show their hidden panels.
        b.Get("Preference/UsersDetails.aspx")
        ' Collapsed whitespace keeps the tempered pattern on one line. The panel must start
        ' hidden, with or without a trailing ";", and hold txtUserName before its first </div>.
        Assert.Matches("<div id=""pnlAddUser"" style=""display:none;?"">(?:(?!</div>).)*id=""txtUserName""", Regex.Replace(b.Html, "\s+", " "))
        Assert.Contains("onclick=""document.getElementById('pnlAddUser').style.display='';""", Tag(b.Html, "btnNew"))
        Assert.Contains("onclick=""document.getElementById('pnlAssignProject').style.display='';""", Tag(b.Html, "btnAssignProject"))
        ' Time and Slip: the message the code writes at the form's start finds its box.
        For Each page In {"TimeExpense/Time.aspx", "TimeExpense/TEDetail.aspx"}
            b.Get(page)
            ' divMessage must come after the first character and before "<form". A page without
            ' "<form" gives -1 there and fails.
            Assert.True(b.Html.IndexOf("id=""divMessage""") > 0 AndAlso b.Html.IndexOf("id=""divMessage""") < b.Html.IndexOf("<form"), page)
        Next
        ' Contacts > list: Edit opens the contact and posts nothing.
        b.Get("Contact/ContactList.aspx?Page=Contact")
        ' Edit navigates through window.location and returns false, so no postback follows.
        Assert.Matches("onclick=""window.location='../Contact/ContactEdit.aspx\?[^""]*'; return false;""", Tag(b.Html, "cmd_editContact"))
    End Sub

    <Fact>
    Public Sub FindDocuments_FindHandsTheCriteriaToTheDocumentsSearch()
        Dim b = LoggedIn()
        b.Get("DocumentManagement/Finddocuments.aspx")
        b.Submit("DocumentManagement/Finddocuments.aspx", "txt_prjno=P-1001", "txt_contactname=Dana", "btnFind=Find")
        ' Find answers with a redirect, not a page.
        Assert.Equal(302, b.Status)
        ' Location is resolved against DocumentManagement/, because it may be relative. Its
        ' leading "/" is then dropped for Get.
        b.Get(New Uri(New Uri(_f.BaseUrl & "DocumentManagement/"), b.Location).PathAndQuery.TrimStart("/"c))
        Assert.Contains("value=""P-1001""", Tag(b.Html, "txtproject_number_ft"))
        Assert.Contains("value=""Dana""", Tag(b.Html, "txtcontact_name_ft"))
    End Sub

    ''' <summary>
    ''' Follows every address the pages offer (links, frames, the quoted .aspx addresses of their
    ''' scripts, the tabs of the tab hosts) from the Dashboard, as a user clicks through them, and lists each page of 001 that
    ''' nothing reaches.
    ''' </summary>
    <Fact>
    Public Sub Links_FromTheDashboardReachEveryPage()
        Dim b = LoggedIn()
        ' The crawl follows only addresses on this authority.
        Dim root As New Uri(_f.BaseUrl)
        ' seen holds each fetched path with its query. reached holds each fetched path in lower
        ' case, without the query.
        Dim seen As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase), reached As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        ' A FIFO queue, so pages are visited breadth-first from the Dashboard.
        Dim queue As New Queue(Of Uri)
        queue.Enqueue(New Uri(root, "Main/Dashboard.aspx"))
        ' Stops when the queue empties or when 600 addresses have been fetched.
        Do While queue.Count > 0 AndAlso seen.Count < 600
            Dim page As Uri = queue.Dequeue()
            Dim pathKey As String = page.AbsolutePath.ToLowerInvariant()
            ' Skips an exact repeat, and also a path already fetched with two queries. After
            ' ?pid=A and ?pid=B, a third query of the same page is dropped.
            If seen.Contains(page.PathAndQuery) OrElse Enumerable.Count(seen, Function(x) x.Split("?"c)(0).ToLowerInvariant() = pathKey) >= 2 Then Continue Do
            seen.Add(page.PathAndQuery)
            b.Get(page.PathAndQuery.TrimStart("/"c))
            ' A page counts as reached once it is requested, whatever its status. Only 200 pages
            ' with HTML are searched for more addresses.
            reached.Add(pathKey)
            If b.Status <> 200 OrElse b.Html Is Nothing Then Continue Do
            ' The HTML is decoded first. The alternatives are href/src values (cut at "#", never
            ' javascript:), any quoted string holding .aspx, and showTab('X').
            For Each m As Match In Regex.Matches(Web.HttpUtility.HtmlDecode(b.Html), "(?:href|src)=""(?!javascript:)([^""#]+)""|['""]([^'""<>\r\n]*\.aspx[^'""<>\r\n]*)['""]|showTab\('(\w+)'\)", RegexOptions.IgnoreCase)
                ' A tab host's showTab('X') opens X.aspx beside it.
                Dim address As String = If(m.Groups(1).Success, m.Groups(1).Value, If(m.Groups(2).Success, m.Groups(2).Value, m.Groups(3).Value & ".aspx"))
                ' Keeps only .aspx addresses, so stylesheets, images and scripts are dropped.
                If address.StartsWith("javascript:", StringComparison.OrdinalIgnoreCase) OrElse Not address.ToLowerInvariant().Contains(".aspx") Then Continue For
                ' Skips any address that mentions destroy or delete, so the crawl neither logs
                ' Admin out nor removes records.
                If Regex.IsMatch(address, "destroy|delete", RegexOptions.IgnoreCase) Then Continue For
                Dim target As Uri = Nothing
                ' Resolved against the page that offered it. Malformed addresses and other hosts
                ' are dropped.
                If Not Uri.TryCreate(page, address.Trim(), target) OrElse target.Authority <> root.Authority Then Continue For
                If target.AbsolutePath.StartsWith("/fresh/", StringComparison.OrdinalIgnoreCase) Then Continue For
                queue.Enqueue(target)
            Next
        Loop
        ' Walks up from the test binaries until it reaches the folder that holds
        ' Directory.Build.props.
        Dim appRoot As String = AppContext.BaseDirectory
        Do Until File.Exists(Path.Combine(appRoot, "Directory.Build.props"))
            appRoot = Path.GetDirectoryName(appRoot.TrimEnd("/"c))
        Loop
        Dim site As String = Path.Combine(appRoot, "001_ArchiOffice/src")
        ' Each .aspx under the site becomes "/" plus its lower-cased relative path, the form of
        ' the reached keys. Default.aspx at the root is left out.
        Dim missing = Directory.GetFiles(site, "*.aspx", SearchOption.AllDirectories).
            Select(Function(f) "/" & f.Substring(site.Length + 1).ToLowerInvariant()).
            Where(Function(p) p <> "/default.aspx" AndAlso Not reached.Contains(p)).Distinct().OrderBy(Function(p) p).ToList()
        ' Pages that open from a record the test data lacks (an invoice, a document, a drawing, a note,
        ' an RFI, a submittal, a phase's checklist, a team member, a transaction, a synced folder, an
        ' event's slips) and Import Templates, which the Preferences code always hides.
        Dim fromRecords As String() = {"/billing/invoicedetail.aspx", "/cal/calendarslips.aspx", "/documentmanagement/dochelper.aspx",
            "/documentmanagement/emailinfo.aspx", "/folderlist/folderlist.aspx", "/listforms/drawinglist.aspx", "/listforms/noteslist.aspx",
            "/listforms/rfilist.aspx", "/listforms/submittalslist.aspx", "/listforms/transactionlist.aspx", "/preference/importtemplates.aspx",
            "/project/projectchecklistsfilters.aspx", "/project/projectchecklisttaskview.aspx", "/project/projectdocumentinfoview.aspx",
            "/project/projectdrawingdetail.aspx", "/project/projectdrawingdetailview.aspx", "/project/projectteamdetailview.aspx",
            "/project/transactionlist.aspx", "/search/drawingsearch.aspx", "/search/notessearch.aspx", "/search/rfisearch.aspx", "/search/submittalssearch.aspx"}
        ' Pages that open only from such records are removed before the check.
        missing = missing.Except(fromRecords).ToList()
        ' The failure message names every page left.
        Assert.True(missing.Count = 0, "not reached: " & String.Join(", ", missing))
    End Sub
End Class
