Imports System.Text.RegularExpressions
Imports System.Web

''' <summary>
''' Project, contact and calendar jobs over HTTP: the General tab's photo folder and years, the
''' Details tab's template phases and new project folder, the Slips tab's list, the Documents
''' tab's paths, a contact's events and communication lines, a calendar event's assign documents;
''' and the path rule of Document.get_DocumentPath.
''' </summary>
<Collection("WebApp")>
Public Class ProjectContactCalendarJobsTests
    ''' <summary>
    ''' Shared fixture from the WebApp collection, used for the SQL setup and checks and to build
    ''' each browser.
    ''' </summary>
    Private ReadOnly _f As WebAppFixture
    ''' <summary>
    ''' Project type id that OpenNewProject stores on every project it makes; the Details tab phase
    ''' test ties its template root phase to this same id.
    ''' </summary>
    Private Shared ReadOnly Billable As Guid = Guid.Parse("00000001-0000-0000-0000-000000000000")

    Public Sub New(f As WebAppFixture)
        _f = f
    End Sub

    ''' <summary>Logged in and on the Dashboard, where a user lands.</summary>
    Private Function LoggedIn() As Browser
        ' Login gets this class's name as its last argument, and the chained Get returns the same
        ' browser, so callers receive a session already on the Dashboard.
        Return New Browser(_f).Login("Admin", "Admin", NameOf(ProjectContactCalendarJobsTests)).Get("Main/Dashboard.aspx")
    End Function

    ''' <summary>A billable project with Admin on its team, its documents in a new folder of its own; opened as the project list's link opens it.</summary>
    Private Function OpenNewProject(ByVal number As String, ByRef folder As String) As Tuple(Of Browser, Guid)
        Dim project As Guid = Guid.NewGuid()
        ' Each call gets its own temp folder, named from the project number and a fresh GUID, so
        ' repeated runs never reuse a folder left on disk.
        folder = Path.Combine(Path.GetTempPath(), "ao_" & number & "_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        ' The number fills project_number, project_name and folder alike (@p1 three times), and
        ' project_folder_path points at the temp folder, so the tabs read the files each test puts
        ' there.
        _f.Scalar("INSERT INTO project (project_id, project_number, project_name, status, folder, project_folder_path, project_type_id, ol_client_id) VALUES (@p0, @p1, @p1, 'Inactive', @p1, @p2, @p3, 1)", project, number, folder, Billable)
        ' Admin, the user every test logs in as, is added as an active team member of the new
        ' project.
        _f.Scalar("INSERT INTO project_member (project_member_id, project_id, user_id, flag_active, ol_client_id) VALUES (NEWID(), @p0, @p1, 1, 1)", project, _f.AdminID)
        ' The opened browser and the project id come back as a tuple; the folder path reaches the
        ' caller through the ByRef parameter.
        Return Tuple.Create(Open(project.ToString(), number), project)
    End Function

    Private Function Open(ByVal project As String, ByVal number As String) As Browser
        Dim b = LoggedIn()
        ' The id is lower-cased and the number fills both pnum and pname; the status check makes a
        ' failed open stop the test here, before any tab is loaded.
        b.Get("Project/ProjectDetailView.aspx?pid=" & project.ToLowerInvariant() & " &pnum= " & number & " &pname= " & number & "&Page=Project")
        Assert.Equal(200, b.Status)
        Return b
    End Function

    <Fact>
    Public Sub GeneralTab_PhotoFolderPick_StoresTheFoldersDocumentId()
        Dim folder As String = Nothing
        Dim opened = OpenNewProject("PF-23", folder)
        Directory.CreateDirectory(Path.Combine(folder, "Site Photos"))
        Dim b = opened.Item1
        Const page As String = "Project/ProjectGeneral.aspx"
        b.Get(page)
        ' Selects node 0_0 of tvProjectStructure, the first folder under the project root; the
        ' only folder created there is Site Photos.
        b.Post(page, "__EVENTTARGET=tvProjectStructure", "__EVENTARGUMENT=sel|0_0", "perf=radioAccured")
        ' OK confirms the folder picked in the tree as the photo folder.
        b.Post(page, "btnOk=OK", "perf=radioAccured")
        ' The folder, never saved on the Documents tab, is recorded as the project's folder document.
        Dim id As Object = _f.Scalar("SELECT d.document_id FROM document d INNER JOIN document_project dp ON dp.document_id = d.document_id WHERE d.file_unc_path = @p0 AND d.is_folder = 1 AND dp.project_id = @p1", Path.Combine(folder, "Site Photos").Replace("/", "\"), opened.Item2)
        ' photo_folder_id must be that exact document row, not merely any value.
        Assert.Equal(id, _f.Scalar("SELECT photo_folder_id FROM project_misc WHERE project_id = @p0", opened.Item2))
        ' The folder's name is written back into the txtFolder box.
        Assert.Contains("value=""Site Photos"" name=""txtFolder""", b.Html)
    End Sub

    <Fact>
    Public Sub GeneralTab_PublicationYearThatIsNoNumber_SavesNothing()
        Dim folder As String = Nothing
        Dim opened = OpenNewProject("PY-23", folder)
        ' A stored year of 2021 that the bad input must leave untouched.
        _f.Scalar("INSERT INTO project_publication (project_publication_id, project_id, publication_name, publication_year, flag_use, ol_client_id) VALUES (NEWID(), @p0, 'Coast Review', 2021, 1, 1)", opened.Item2)
        Dim b = opened.Item1
        Const page As String = "Project/ProjectGeneral.aspx"
        b.Get(page)
        ' Grid controls carry a row prefix such as gridPublications$ctl02; the regex takes the
        ' prefix of the first year box found, so the update link and the field can both be named
        ' for that row.
        Dim row As String = Regex.Match(b.Html, "name=""(gridPublications\$ctl\d+)\$txtPublicationYear""").Groups(1).Value
        ' The row's update is posted with a year that is not a number.
        b.Submit(page, "__EVENTTARGET=" & row & "$lnkUpdate", row & "$txtPublicationYear=next spring")
        Assert.Equal(200, b.Status)
        ' The page still answered 200, and the year is still 2021, so nothing was saved.
        Assert.Equal(2021, CInt(_f.Scalar("SELECT publication_year FROM project_publication WHERE project_id = @p0", opened.Item2)))
    End Sub

    <Fact>
    Public Sub DetailsTab_AddPhase_AddsItsTemplateChildren()
        Dim folder As String = Nothing
        Dim opened = OpenNewProject("PH-23", folder)
        Dim root As Guid = Guid.NewGuid(), child As Guid = Guid.NewGuid()
        ' A root phase of the project type and a child added under it in Preferences (no project type).
        _f.Scalar("INSERT INTO pref_phases (pref_phase_id, description, pref_project_types_id, add_flag, active_flag, hourly_flag, sort_order, ol_client_id) VALUES (@p0, 'Harbor Design', @p1, 0, 1, 0, 1, 1)", root, Billable)
        ' The child has no project type of its own; only its parent_id ties it to the root and so
        ' to the project type.
        _f.Scalar("INSERT INTO pref_phases (pref_phase_id, description, parent_id, add_flag, active_flag, hourly_flag, sort_order, ol_client_id) VALUES (@p0, 'Harbor Schematics', @p1, 0, 1, 0, 2, 1)", child, root)
        Try
            Dim b = opened.Item1
            Const page As String = "Project/ProjectDetails.aspx"
            b.Get(page)
            ' Both the dropdown and the hidden field carry the root template phase's id.
            b.Submit(page, "ddlprojectPhase=" & root.ToString(), "hdn_phase=" & root.ToString(), "btnPhaseOk=Add phase")
            ' The project's copy of the root phase, found through its template id.
            Dim parent As Object = _f.Scalar("SELECT project_phase_id FROM project_phase WHERE project_id = @p0 AND pref_phase_id = @p1", opened.Item2, root)
            Assert.NotNull(parent)
            ' The copied child's parent_id must be the project's copy of the root, not the
            ' template root's id.
            Assert.Equal(parent, _f.Scalar("SELECT parent_id FROM project_phase WHERE project_id = @p0 AND pref_phase_id = @p1", opened.Item2, child))
        Finally
            ' Both template phases are removed whether or not the assertions passed.
            _f.Scalar("DELETE FROM pref_phases WHERE pref_phase_id IN (@p0, @p1)", root, child)
        End Try
    End Sub

    <Fact>
    Public Sub SlipsTab_ListsTheProjectsTimeSlips()
        ' Uses the project P-1001 already in the test database, whose slips are expected to
        ' include a cell reading 3.50.
        Dim b = Open(_f.Scalar("SELECT project_id FROM project WHERE project_number = 'P-1001'").ToString(), "P-1001")
        b.Get("Project/ProjectSlips.aspx")
        ' The slip rows are read from the filters page, fetched after the Slips tab has been
        ' opened.
        b.Get("Project/ProjectSlipsFilters.aspx")
        Assert.Contains("<td>3.50</td>", b.Html)
    End Sub

    <Fact>
    Public Sub DocumentsTab_NewFolderAndSaveAll_StoreBackslashPathsAndParents()
        Dim folder As String = Nothing
        Dim opened = OpenNewProject("DC-23", folder)
        Directory.CreateDirectory(Path.Combine(folder, "Drawings"))
        File.WriteAllText(Path.Combine(folder, "Drawings", "plan.pdf"), "plan")
        Dim b = opened.Item1
        Const page As String = "Project/ProjectDocuments.aspx"
        b.Get(page)
        ' cmdAddRoot, with hdnNewFolder as the name, adds a folder called Permits at the project's
        ' root.
        b.Post(page, "__EVENTTARGET=cmdAddRoot", "hdnNewFolder=Permits")
        ' Document paths are compared in backslash form, so any forward slashes in the temp path
        ' are turned into backslashes first; a path that already uses backslashes is unchanged.
        Dim windows As String = folder.Replace("/", "\")
        ' The new folder is stored at once, tied to this project through clc_project_id.
        Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM document WHERE file_unc_path = @p0 AND clc_project_id = @p1", windows & "\Permits", opened.Item2)))
        b.Post(page, "__EVENTTARGET=lnkSaveAll")
        ' Save All must not add a second Permits row: the count across all projects stays 1.
        Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM document WHERE file_unc_path = @p0", windows & "\Permits")))
        Dim drawings As Object = _f.Scalar("SELECT document_id FROM document WHERE file_unc_path = @p0", windows & "\Drawings")
        ' Save All records the Drawings folder and plan.pdf from disk, and the file's parent_id is
        ' the folder's document id.
        Assert.Equal(drawings, _f.Scalar("SELECT parent_id FROM document WHERE file_unc_path = @p0", windows & "\Drawings\plan.pdf"))
    End Sub

    <Fact>
    Public Sub DetailsTab_NewNumberAndFolder_RewritesOnlyThisProjectsDocumentPaths()
        Dim folder As String = Nothing
        Dim opened = OpenNewProject("RN-5", folder)
        ' other's number RN-50 begins with RN-5, so a plain text replace of the old number would
        ' also reach its document path.
        Dim other As Guid = Guid.NewGuid(), mine As Guid = Guid.NewGuid(), theirs As Guid = Guid.NewGuid()
        _f.Scalar("INSERT INTO project (project_id, project_number, project_name, status, folder, ol_client_id) VALUES (@p0, 'RN-50', 'Sawmill', 'Inactive', 'RN-50', 1)", other)
        ' mine lies in this project's temp folder; theirs belongs to the other project, under a
        ' path that contains RN-5.
        _f.Scalar("INSERT INTO document (document_id, title, file_unc_path, clc_project_id, ol_client_id) VALUES (@p0, 'Brief', @p1, @p2, 1), (@p3, 'Plan', '\Storage\Project Docs\RN-50\plan.pdf', @p4, 1)",
                  mine, folder.Replace("/", "\") & "\brief.txt", opened.Item2, theirs, other)
        Dim b = opened.Item1
        b.Get("Project/ProjectDetails.aspx")
        ' ChangeDocFolder is posted with the new number RN-6.
        b.Submit("Project/ProjectDetails.aspx", "txtPrjNo=RN-6", "__EVENTTARGET=ChangeDocFolder")
        ' Expected path: the temp folder with RN-5 replaced by RN-6, e.g.
        ' ...\ao_RN-5_abc\brief.txt becomes ...\ao_RN-6_abc\brief.txt.
        Assert.Equal(folder.Replace("RN-5", "RN-6").Replace("/", "\") & "\brief.txt", _f.Scalar("SELECT file_unc_path FROM document WHERE document_id = @p0", mine))
        ' The other project's path, though it contains the text RN-5, is left as it was.
        Assert.Equal("\Storage\Project Docs\RN-50\plan.pdf", _f.Scalar("SELECT file_unc_path FROM document WHERE document_id = @p0", theirs))
    End Sub

    ''' <summary>Runs get_DocumentPath as a page of the program does: the session's connection to the test database.</summary>
    Private Function DocumentPath(ByVal project As String, ByVal type As Integer) As String
        ' Returns whatever the lambda returns; type picks the kind of path, and the test below
        ' uses 0, 1 and 2.
        Return _f.InSession(Function() LorleNia.Document.get_DocumentPath(project, type))
    End Function

    <Fact>
    Public Sub GetDocumentPath_GivesBackslashPaths_AndAProjectFolderOnlyWhileItExists()
        ' Both path preferences are read first and written back in Finally, since other tests read
        ' the same preferences row.
        Dim saved As Object() = {_f.Scalar("SELECT doc_link_path_win FROM preferences"), _f.Scalar("SELECT doc_storage_path_win FROM preferences")}
        ' gone is a path that is never created, used for the case of a project folder that does
        ' not exist.
        Dim project As Guid = Guid.NewGuid(), gone As String = Path.Combine(Path.GetTempPath(), "ao_gone_" & Guid.NewGuid().ToString("N"))
        _f.Scalar("INSERT INTO project (project_id, project_number, project_name, status, folder, ol_client_id) VALUES (@p0, 'GP-23', 'Gull Pier', 'Inactive', 'GP-23', 1)", project)
        Try
            ' The link root is written with forward slashes and a trailing slash, the storage root
            ' as a UNC path without a trailing slash.
            _f.Scalar("UPDATE preferences SET doc_link_path_win = '/srv/AOData/2015/', doc_storage_path_win = '\\srv\AOData\Templates2015'")
            ' Type 0 with no project_folder_path: /srv/AOData/2015/ becomes \srv\AOData\2015\,
            ' then Storage\Project Docs\ and the project's folder GP-23 follow, ending in a
            ' backslash.
            Assert.Equal("\srv\AOData\2015\Storage\Project Docs\GP-23\", DocumentPath(project.ToString(), 0))
            ' Type 1 gives the storage root with one backslash added, e.g.
            ' \\srv\AOData\Templates2015 becomes \\srv\AOData\Templates2015\; the project argument
            ' is empty.
            Assert.Equal("\\srv\AOData\Templates2015\", DocumentPath("", 1))
            ' Type 2 gives the link root followed by Storage\Contact Docs\.
            Assert.Equal("\srv\AOData\2015\Storage\Contact Docs\", DocumentPath("", 2))
            _f.Scalar("UPDATE project SET project_folder_path = @p1 WHERE project_id = @p0", project, Path.GetTempPath())
            ' Once project_folder_path names an existing folder, that folder comes back in
            ' backslash form with exactly one trailing backslash, whether or not the temp path
            ' already ended in one.
            Assert.Equal(Path.GetTempPath().Replace("/", "\").TrimEnd("\"c) & "\", DocumentPath(project.ToString(), 0))
            _f.Scalar("UPDATE project SET project_folder_path = @p1 WHERE project_id = @p0", project, gone)
            ' A project_folder_path that does not exist gives an empty string, not the
            ' Storage\Project Docs fallback.
            Assert.Equal("", DocumentPath(project.ToString(), 0))
        Finally
            _f.Scalar("UPDATE preferences SET doc_link_path_win = @p0, doc_storage_path_win = @p1", saved(0), saved(1))
            _f.Scalar("DELETE FROM project WHERE project_id = @p0", project)
        End Try
    End Sub

    <Fact>
    Public Sub ContactEvents_Delete_RemovesTheEventAndShowsTheList()
        ' The user's own contact card lists the events the user attends.
        Dim contact As Guid = Guid.NewGuid()
        _f.Scalar("INSERT INTO contact (contact_id, contact_name, user_id) VALUES (@p0, 'Ada Admin', @p1)", contact, _f.AdminID)
        _f.Scalar("INSERT INTO user_contact (user_contact_id, contact_id, user_id) VALUES (NEWID(), @p0, @p1)", contact, _f.AdminID)
        _f.Scalar("INSERT INTO address (address_id, contact_id, tab_number, tab_name, city, ol_client_id) VALUES (NEWID(), @p0, 1, 'Business', 'Salem', 1)", contact)
        ' The event is dated today with a fixed event type id; event_id comes from the database,
        ' so it is read back as the largest id with this name.
        _f.Scalar("INSERT INTO event (name, event_type_id, event_date, ol_client_id) VALUES ('Harbor walk', '00000003-0000-0000-0000-000000000000', @p0, 1)", Date.Today)
        Dim id As Integer = CInt(_f.Scalar("SELECT MAX(event_id) FROM event WHERE name = 'Harbor walk'"))
        _f.Scalar("INSERT INTO event_attendee (event_attendee_id, event_id, user_id) VALUES (NEWID(), @p0, @p1)", id, _f.AdminID)
        Dim b = LoggedIn()
        b.Get("Contact/ContactList.aspx?Page=Contact") ' the list that opens the contact
        ' The contact's edit page is opened before its Contact_Event tab, so the tab has this
        ' contact to list.
        b.Get("Contact/ContactEdit.aspx?Page=Contact&ContactId=" & contact.ToString())
        b.Get("Contact/Contact_Event.aspx")
        ' The HTML is split at each <tr, and the first piece holding the event's name is kept, so
        ' the delete button is searched for only inside that row.
        Dim row As String = b.Html.Split({"<tr"}, StringSplitOptions.None).First(Function(r) r.Contains("Harbor walk"))
        Dim button As String = Regex.Match(row, "name=""(grid_event\$ctl\d+\$cmd_delete)""").Groups(1).Value
        Assert.NotEqual("", button)
        ' An image button posts as name.x and name.y click coordinates; any values will do.
        b.Post("Contact/Contact_Event.aspx", button & ".x=4", button & ".y=4")
        Assert.True(b.Status = 200, b.Html)
        ' The event row itself is gone, not only the attendance.
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM event WHERE event_id = @p0", id)))
    End Sub

    <Fact>
    Public Sub ContactEdit_NewLine_KeepsTheTypePicked()
        Dim contact As Guid = Guid.NewGuid()
        _f.Scalar("INSERT INTO contact (contact_id, contact_name, first_name, last_name, company_name) VALUES (@p0, 'Pia Phone', 'Pia', 'Phone', 'Phone Co')", contact)
        _f.Scalar("INSERT INTO user_contact (user_contact_id, contact_id, user_id) VALUES (NEWID(), @p0, @p1)", contact, _f.AdminID)
        _f.Scalar("INSERT INTO address (address_id, contact_id, tab_number, tab_name, city, ol_client_id) VALUES (NEWID(), @p0, 1, 'Business', 'Salem', 1)", contact)
        Dim b = LoggedIn()
        Dim page As String = "Contact/ContactEdit.aspx?Page=Contact&ContactId=" & contact.ToString()
        b.Get(page)
        ' Captures the footer dropdown's full name, with its naming-container prefix, and the
        ' whole select element up to its closing tag.
        Dim footer As Match = Regex.Match(b.Html, "<select name=""([^""]+\$ddCommunicationFooter)"".*?</select>", RegexOptions.Singleline)
        Dim picked As String = Regex.Matches(footer.Value, "<option[^>]* value=""([^""]+)""").Cast(Of Match)().Last().Groups(1).Value ' not the list's first type
        ' btnNew is an image button, so it is posted as .x and .y.
        b.Submit(page, "txt_name=Pia Phone", "txt_firstname=Pia", footer.Groups(1).Value & "=" & picked, "btnNew.x=4", "btnNew.y=4")
        ' The stored communication type is compared, as lower-case text, with the option value
        ' that was posted.
        Assert.Equal(picked, _f.Scalar("SELECT c.communication_type_id FROM communications c INNER JOIN address a ON a.address_id = c.address_id WHERE a.contact_id = @p0", contact).ToString().ToLowerInvariant())
    End Sub

    <Fact>
    Public Sub CalendarEvent_AssignDocuments_OpensTheSearchAndAssignsTheDocument()
        ' Uses the first event named Site visit already in the test database.
        Dim id As Integer = CInt(_f.Scalar("SELECT MIN(event_id) FROM event WHERE name = 'Site visit'"))
        Dim doc As Guid = Guid.NewGuid()
        ' The document that the search below finds by title and the Assign link attaches to the
        ' event.
        _f.Scalar("INSERT INTO document (document_id, title, file_unc_path, clc_file_type, document_status, created_by_id, document_date, ol_client_id) VALUES (@p0, 'Ferry survey', '/tmp/ferry.pdf', 'PDF', 'Active', @p1, GETDATE(), 1)", doc, _f.AdminID)
        Dim b = LoggedIn()
        b.Get("Cal/CalendarDetailView.aspx?SelectedTab=EventDetails&pEventID=" & id & "&Page=Calendar") ' the event list's link
        b.Get("Cal/EventDetails.aspx?Page=Calendar&pEventID=" & id) ' its tab
        ' The assign-documents link calls fpRedirect, so the function has to be on the page.
        Assert.Contains("function fpRedirect(", b.Html)
        ' The link's URL sits HTML-encoded inside the fpRedirect call, with &#39; for the quotes
        ' and &amp; between the query parts; the regex takes the DocumentsSearch part after ../,
        ' and HtmlDecode turns &amp; back into &.
        Dim link As Match = Regex.Match(b.Html, "fpRedirect\(&#39;\.\./(Search/DocumentsSearch\.aspx\?[^&]+(?:&amp;[^&#]+)*)&#39;\)")
        Assert.True(link.Success, "no assign documents link")
        Dim search As String = HttpUtility.HtmlDecode(link.Groups(1).Value)
        b.Get(search)
        Assert.Equal(200, b.Status)
        ' The search is run by the document's title.
        b.Post(search, "txttitle=Ferry survey", "btnsearch=Search")
        ' The result page posts to its form's action, decoded and stripped of leading dots and
        ' slashes, e.g. ../Search/X.aspx becomes Search/X.aspx, which is relative to the site root
        ' like the other URLs.
        Dim action As String = HttpUtility.HtmlDecode(Regex.Match(b.Html, "<form [^>]*action=""([^""]+)""").Groups(1).Value).TrimStart("."c, "/"c)
        ' Takes the postback target of the first Assign link in the grdDocus grid.
        Dim assign As String = Regex.Match(b.Html, "__doPostBack\(&#39;(grdDocus\$ctl\d+\$lnkAssign)&#39;").Groups(1).Value
        b.Html = b.Html.Substring(0, b.Html.IndexOf("</form>")) ' the list's form, which the Assign link posts
        b.Post(action, "__EVENTTARGET=" & assign)
        ' Exactly one link row ties the event to the document.
        Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM event_document WHERE event_id = @p0 AND document_id = @p1", id, doc)))
    End Sub
End Class
