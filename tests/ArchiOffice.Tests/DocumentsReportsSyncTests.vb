Imports System.Net
Imports System.Text.RegularExpressions

''' <summary>001's document, report, sync and archive pages over HTTP, logged in as Admin.</summary>
<Collection("WebApp")>
Public Class DocumentsReportsSyncTests
    ''' <summary>
    ''' Fixture shared by every class in the "WebApp" collection. Its database, base URL and Admin
    ''' id persist across tests, so rows a test inserts stay behind. That is why each test gives its
    ''' records fresh GUIDs or distinct numbers and counts by those.
    ''' </summary>
    Private ReadOnly _f As WebAppFixture

    ''' <summary>
    ''' xUnit passes in the collection's single fixture instance. The class keeps only this
    ''' reference and holds no other state between tests.
    ''' </summary>
    Public Sub New(f As WebAppFixture)
        _f = f
    End Sub

    ''' <summary>Logged in as Admin, in the session this class shares; fresh: in a session of its own.</summary>
    Private Function LoggedIn(Optional ByVal fresh As Boolean = False) As Browser
        ' Without fresh, the third Login argument (this class's name) puts the Browser in a
        ' session shared by all tests in this class. With fresh, the Browser gets its own session,
        ' which tests need when earlier page state or rights read at login would get in the way.
        ' Either way the login is the Admin user.
        Dim b = If(fresh, New Browser(_f).Login("Admin", "Admin"), New Browser(_f).Login("Admin", "Admin", NameOf(DocumentsReportsSyncTests)))
        ' A successful login answers with a redirect (302). Asserting it here makes a failed login
        ' stop the test at once, rather than showing up later as a missing element on some page.
        Assert.Equal(302, b.Status)
        Return b
    End Function

    ''' <summary>The name of the check box in the grid row that shows the given id.</summary>
    Private Shared Function RowCheckBox(ByVal html As String, ByVal id As Guid, ByVal box As String) As String
        ' The pattern finds the first <tr> whose content, up to its own </tr>, contains the id.
        ' Each (?:(?!</tr>).)* step refuses to cross a closing </tr>, so the match cannot start in
        ' one row and end in another. Singleline lets the dot span line breaks inside the row.
        Dim row As Match = Regex.Match(html, "<tr[^>]*>((?:(?!</tr>).)*" & id.ToString() & "(?:(?!</tr>).)*)</tr>", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
        Assert.True(row.Success, "no row for " & id.ToString())
        ' Takes the first name attribute in that row that ends with the box suffix, for example a
        ' grid-generated name ending in "chkSelectProject". If no such input is in the row,
        ' Groups(1).Value is the empty string, not an exception.
        Return Regex.Match(row.Value, "name=""([^""]*" & box & ")""").Groups(1).Value
    End Function

    ''' <summary>Runs the service call that the page's fpBeginArchiverestore script makes, with what the page rendered.</summary>
    Private Function RunPageScript(ByVal b As Browser) As String
        ' The four groups are the script call's arguments as the page rendered them: one digit, a
        ' word, a comma-separated id list and a token. Because of the ", ?" before the last
        ' argument, that separator may carry a space or not.
        Dim m As Match = Regex.Match(b.Html, "fpBeginArchiverestore\('(\d)', '(\w+)', '([^']*)', ?'([^']*)'\)")
        Assert.True(m.Success, b.Html)
        Dim ids As String = String.Join(",", m.Groups(3).Value.Split(","c).Select(Function(x) """" & x & """"))
        ' The token goes in the sTokenID query argument of the Start call. The other three script
        ' arguments go in the JSON body.
        Dim req = CType(WebRequest.Create(_f.BaseUrl & "AOArchiveRestoreAPI/AOARService.svc/Start?sTokenID=" & m.Groups(4).Value), HttpWebRequest)
        req.Method = "POST"
        req.ContentType = "application/json"
        ' The timeout is 300000 ms, so five minutes. The archive or restore runs inside this one
        ' request, and the test reads the database only after the call returns.
        req.Timeout = 300000
        ' The body is a five-element JSON array: the digit, the word, the id array, an empty
        ' string and false. For example, script arguments '1', 'Project', 'x,y' give
        ' ["1","Project",["x","y"],"",false].
        Dim body = Text.Encoding.UTF8.GetBytes($"[""{m.Groups(1).Value}"",""{m.Groups(2).Value}"",[{ids}],"""",false]")
        Using s = req.GetRequestStream()
            s.Write(body, 0, body.Length)
        End Using
        ' GetResponse throws a WebException on an error status. A failing service call therefore
        ' fails the test here, before any database check runs.
        Using resp = req.GetResponse(), r As New StreamReader(resp.GetResponseStream())
            Return r.ReadToEnd()
        End Using
    End Function

    <Fact>
    Public Sub ArchiveRestore_ArchivesAProjectAndRestoresIt()
        ' Fresh GUIDs keep this run's client and project apart from rows left by other tests and
        ' earlier runs in the shared database.
        Dim client As Guid = Guid.NewGuid(), project As Guid = Guid.NewGuid()
        _f.Scalar("INSERT INTO contact (contact_id, first_name, last_name, clc_contact_name_display, company_name) VALUES (@p0, 'Rita', 'Stone', 'Stone, Rita', 'Stone Works')", client)
        ' A billing address row for the client, flagged as tab 1, is inserted before the project.
        ' The archive page is then given a client with the address data it lists clients with.
        _f.Scalar("INSERT INTO address (address_id, contact_id, billing_flag, tab_number, ol_client_id) VALUES (NEWID(), @p0, 1, 1, 1)", client)
        _f.Scalar("INSERT INTO project (project_id, project_number, project_name, contact_id, status, ol_client_id) VALUES (@p0, 'AR-7001', 'Old Mill', @p1, 'Completed', 1)", project, client)

        Dim b = LoggedIn()
        b.Get("Preference/ArchiveRestore.aspx")
        ' Passing the page HTML as the message makes a failed status show what the server
        ' rendered.
        Assert.True(b.Status = 200, b.Html)
        Assert.Contains("Old Mill", b.Html)
        ' The fields repeat the page's radio selections (Archive, by project, all billing types)
        ' with the project's row box ticked. The server-side click handler does not archive by
        ' itself. It answers with the fpBeginArchiverestore script, which RunPageScript then
        ' carries out.
        b.Post("Preference/ArchiveRestore.aspx", "__EVENTTARGET=fp_BeginArchiveRestore", "__EVENTARGUMENT=", "RdlArcRest=Archive", "ArcBy=rdProject", "rdlBillType=All", RowCheckBox(b.Html, project, "chkSelectProject") & "=on")
        RunPageScript(b)
        ' The project row is checked in the working database, where archiving must leave no copy.
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM project WHERE project_id = @p0", project)))
        Using cn As New SqlClient.SqlConnection(_f.ConnectionString.Replace("Initial Catalog=AOTest", "Initial Catalog=AOTestARK")), cmd As New SqlClient.SqlCommand("SELECT COUNT(*) FROM project WHERE project_id = @p0", cn)
            cmd.Parameters.AddWithValue("@p0", project)
            cn.Open()
            Assert.Equal(1, CInt(cmd.ExecuteScalar()))

            ' Restore: the archived project is listed from the archive and goes back.
            b.Get("Preference/ArchiveRestore.aspx")
            ' The postback target RdlArcRest$1 is the second item of the radio list. Posting it
            ' switches the page to Restore, which lists projects from the archive. Hence the name
            ' check on the next line.
            b.Post("Preference/ArchiveRestore.aspx", "__EVENTTARGET=RdlArcRest$1", "__EVENTARGUMENT=", "RdlArcRest=Restore", "ArcBy=rdProject", "rdlBillType=All")
            Assert.Contains("Old Mill", b.Html)
            ' The restore is started the same way as the archive: tick the row box, post the begin
            ' event, then run the script the page rendered.
            b.Post("Preference/ArchiveRestore.aspx", "__EVENTTARGET=fp_BeginArchiveRestore", "__EVENTARGUMENT=", "RdlArcRest=Restore", "ArcBy=rdProject", "rdlBillType=All", RowCheckBox(b.Html, project, "chkSelectProject") & "=on")
            RunPageScript(b)
            Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM project WHERE project_id = @p0", project)))
            ' The same command, rerun, now counts 0 in the archive. A restore moves the row back
            ' rather than copying it.
            Assert.Equal(0, CInt(cmd.ExecuteScalar()))
        End Using
    End Sub

    <Fact>
    Public Sub ArchiveRestore_ArchivesAClientWithItsProjects()
        Dim client As Guid = Guid.NewGuid(), project As Guid = Guid.NewGuid()
        _f.Scalar("INSERT INTO contact (contact_id, first_name, last_name, clc_contact_name_display, company_name) VALUES (@p0, 'Olaf', 'Oakes', 'Oakes, Olaf', 'Oak Builders')", client)
        _f.Scalar("INSERT INTO address (address_id, contact_id, billing_flag, tab_number, ol_client_id) VALUES (NEWID(), @p0, 1, 1, 1)", client)
        _f.Scalar("INSERT INTO project (project_id, project_number, project_name, contact_id, status, ol_client_id) VALUES (@p0, 'AR-7002', 'Oak Hall', @p1, 'Completed', 1)", project, client)
        Dim b = LoggedIn()
        b.Get("Preference/ArchiveRestore.aspx")
        ' The target rdClient with ArcBy=rdClient switches the grid from projects to clients. The
        ' client row and its chkSelectContact box only exist after this postback.
        b.Post("Preference/ArchiveRestore.aspx", "__EVENTTARGET=rdClient", "__EVENTARGUMENT=", "RdlArcRest=Archive", "ArcBy=rdClient", "rdlBillType=All")
        Assert.Contains("Oakes, Olaf", b.Html)
        b.Post("Preference/ArchiveRestore.aspx", "__EVENTTARGET=fp_BeginArchiveRestore", "__EVENTARGUMENT=", "RdlArcRest=Archive", "ArcBy=rdClient", "rdlBillType=All", RowCheckBox(b.Html, client, "chkSelectContact") & "=on")
        RunPageScript(b)
        ' Archiving by client takes out the contact row and, by the next assertion, its project
        ' too. Both are counted by their GUIDs in the working database.
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM contact WHERE contact_id = @p0", client)))
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM project WHERE project_id = @p0", project)))
    End Sub

    <Fact>
    Public Sub ArchiveRestore_BillingTypeFilter_ListsOnlyThoseProjects()
        ' Neither project has a contact. The only thing telling them apart for the filter is
        ' project_type_display, 'Billable' against 'Non-Billable'.
        _f.Scalar("INSERT INTO project (project_id, project_number, project_name, status, project_type_display, ol_client_id) VALUES (NEWID(), 'AR-7004', 'Kiln House', 'Completed', 'Billable', 1)")
        _f.Scalar("INSERT INTO project (project_id, project_number, project_name, status, project_type_display, ol_client_id) VALUES (NEWID(), 'AR-7005', 'Staff Retreat', 'Completed', 'Non-Billable', 1)")
        Dim b = LoggedIn()
        b.Get("Preference/ArchiveRestore.aspx")
        ' On the first load, with the filter at All, the non-billable project is listed. The later
        ' DoesNotContain therefore proves the filter removed it, not that it was never there.
        Assert.Contains("Staff Retreat", b.Html)
        ' The target rdlBillType$1 is the second filter item, posted with the value Billable. The
        ' page redraws the grid with only projects of that type.
        b.Post("Preference/ArchiveRestore.aspx", "__EVENTTARGET=rdlBillType$1", "__EVENTARGUMENT=", "RdlArcRest=Archive", "ArcBy=rdProject", "rdlBillType=Billable")
        Assert.Contains("Kiln House", b.Html)
        Assert.DoesNotContain("Staff Retreat", b.Html)
    End Sub

    <Fact>
    Public Sub ArchiveRestore_WhileAnotherUserIsLoggedIn_DoesNotStart()
        Dim other As Guid = Guid.NewGuid(), project As Guid = Guid.NewGuid()
        ' Inserts a second active user to appear as another person using the database.
        _f.Scalar("INSERT INTO user_table (user_id, user_logon, clc_user_name, is_active, status, ol_client_id) VALUES (@p0, 'pat', 'Pat Peer', 1, 'Active', 1)", other)
        ' A login row in AOUsers for that user, stamped now with an address in misc2. This is what
        ' the page reads to decide that someone else is connected.
        _f.Scalar("INSERT INTO AOUsers (aouser_id, user_id, logintime, misc2) VALUES (NEWID(), @p0, GETDATE(), '10.0.0.7')", other)
        _f.Scalar("INSERT INTO project (project_id, project_number, project_name, status, ol_client_id) VALUES (@p0, 'AR-7003', 'Elm Court', 'Completed', 1)", project)
        ' The Try/Finally makes sure the AOUsers row goes even when an assertion fails. Otherwise
        ' every later archive test in the shared database would be blocked by it.
        Try
            Dim b = LoggedIn()
            b.Get("Preference/ArchiveRestore.aspx")
            b.Post("Preference/ArchiveRestore.aspx", "__EVENTTARGET=fp_BeginArchiveRestore", "__EVENTARGUMENT=", "RdlArcRest=Archive", "ArcBy=rdProject", "rdlBillType=All", RowCheckBox(b.Html, project, "chkSelectProject") & "=on")
            Assert.Contains("It appears the following users are using your database.", b.Html)
            Assert.Contains("Pat Peer", b.Html)
            ' The page must not render the begin-script call that RunPageScript would carry out.
            ' So the archive cannot start while the other user is listed.
            Assert.DoesNotContain("fpBeginArchiverestore('1'", b.Html)
        Finally
            _f.Scalar("DELETE FROM AOUsers WHERE user_id = @p0", other)
        End Try
    End Sub

    <Fact>
    Public Sub Login_WhileAnArchiveRuns_SaysSo()
        ' The service leaves these while an archive or restore runs.
        _f.Scalar("DELETE FROM AOSTable WHERE ParamName IN ('ArchiveRestoreStatus', 'ArchiveRestoreStartDateTime')")
        ' Any earlier rows for both parameters are removed just before this insert, so each name
        ' has exactly one row. The status and start time then read as an archive started now.
        _f.Scalar("INSERT INTO AOSTable (ParamName, ParamValue) VALUES ('ArchiveRestoreStatus', 'InProgress')")
        ' DateTime.Now.ToString uses the test process's current culture for the stored start time.
        _f.Scalar("INSERT INTO AOSTable (ParamName, ParamValue) VALUES ('ArchiveRestoreStartDateTime', @p0)", DateTime.Now.ToString())
        Try
            ' A fresh Browser is used without LoggedIn, because LoggedIn asserts 302. Here the
            ' login must be refused with a 200 page that carries the message.
            Dim b = New Browser(_f).Login("Admin", "Admin")
            Assert.Equal(200, b.Status)
            Assert.Contains("Archive Restore data is in progress", b.Html)
        Finally
            ' The status is set to 'Done' in Finally, so later logins in the same database are not
            ' turned away even if the assertions fail.
            _f.Scalar("UPDATE AOSTable SET ParamValue = 'Done' WHERE ParamName = 'ArchiveRestoreStatus'")
        End Try
    End Sub
    ''' <summary>The documents root (preferences.doc_link_path_win), set to a temp folder when none is set.</summary>
    Private Function DocRoot() As String
        ' The path is written only when doc_link_path_win is NULL or empty, so only the first call
        ' in a database picks a temp folder. Every later call, in any test, keeps that root, which
        ' lets tests lay files where the pages look.
        _f.Scalar("UPDATE preferences SET doc_link_path_win = @p0 WHERE ISNULL(doc_link_path_win, '') = ''", Path.Combine(Path.GetTempPath(), "aodocs_" & Guid.NewGuid().ToString("N")))
        ' Returns whatever the first preferences row holds, whether this call set it or an earlier
        ' one did.
        Return CStr(_f.Scalar("SELECT TOP 1 doc_link_path_win FROM preferences"))
    End Function

    ''' <summary>The templates folder (preferences.doc_storage_path_win, as the Admin app saves it), set to a temp folder when none is set.</summary>
    Private Function TemplateRoot() As String
        ' Works like DocRoot but on doc_storage_path_win, with its own temp folder prefix.
        ' Template files written under the returned path are where the template pages look.
        _f.Scalar("UPDATE preferences SET doc_storage_path_win = @p0 WHERE ISNULL(doc_storage_path_win, '') = ''", Path.Combine(Path.GetTempPath(), "aotemplates_" & Guid.NewGuid().ToString("N")))
        Return CStr(_f.Scalar("SELECT TOP 1 doc_storage_path_win FROM preferences"))
    End Function

    ''' <summary>A project of Admin's with its own folder name; returns its id.</summary>
    Private Function NewProject(ByVal number As String, ByVal name As String) As Guid
        Dim id As Guid = Guid.NewGuid()
        ' @p1 fills both project_number and folder. The project's folder on disk is therefore
        ' named after its number: DocRoot\Storage\Project Docs\<number>.
        _f.Scalar("INSERT INTO project (project_id, project_number, project_name, status, folder, ol_client_id) VALUES (@p0, @p1, @p2, 'Active', @p1, 1)", id, number, name)
        ' Links Admin to the project through project_member with the active flag set.
        _f.Scalar("INSERT INTO project_member (project_member_id, project_id, user_id, flag_active, ol_client_id) VALUES (NEWID(), @p0, @p1, 1, 1)", id, _f.AdminID)
        Return id
    End Function

    <Fact>
    Public Sub ProjectDocuments_SaveAll_RecordsTheFilesOfTheProjectFolder()
        Dim project = NewProject("DOC-101", "Pier Pavilion")
        ' The folder is laid out where the documents page scans for this project: root, Storage,
        ' Project Docs, the project number, then a subfolder.
        Dim folder = Path.Combine(DocRoot(), "Storage", "Project Docs", "DOC-101", "Drawings")
        Directory.CreateDirectory(folder)
        File.WriteAllText(Path.Combine(folder, "site-plan.pdf"), "plan")
        Dim b = LoggedIn()
        ' The detail view is opened first because ProjectDocuments.aspx takes no project in its
        ' URL. Each documents test uses this two-step order.
        b.Get("Project/ProjectDetailView.aspx?pid=" & project.ToString() & "&Page=Project")
        b.Get("Project/ProjectDocuments.aspx")
        Assert.True(b.Status = 200, b.Html)
        Assert.Contains("Drawings", b.Html)          ' the folder on disk, in the tree
        ' ddrowsel and ddlOperator are posted with every documents-page postback in these tests,
        ' the page's row-count and filter-operator selections. lnkSaveAll records the files found
        ' on disk under the project's folder.
        b.Post("Project/ProjectDocuments.aspx", "__EVENTTARGET=lnkSaveAll", "__EVENTARGUMENT=", "ddrowsel=15", "ddlOperator=AND")
        ' The document must be tied to the project through document_project, not only present in
        ' the document table.
        Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM document d INNER JOIN document_project dp ON dp.document_id = d.document_id WHERE dp.project_id = @p0 AND d.file_name = 'site-plan.pdf'", project)))
    End Sub

    <Fact>
    Public Sub ProjectDocuments_NewFolder_MakesTheFolderAndItsRecord()
        Dim project = NewProject("DOC-102", "Dune House")
        Dim root = Path.Combine(DocRoot(), "Storage", "Project Docs", "DOC-102")
        Dim b = LoggedIn()
        b.Get("Project/ProjectDetailView.aspx?pid=" & project.ToString() & "&Page=Project")
        b.Get("Project/ProjectDocuments.aspx")
        ' cmdAddRoot makes the folder named in hdnNewFolder directly under the project's root. The
        ' test checks the result both on disk and as a folder record.
        b.Post("Project/ProjectDocuments.aspx", "__EVENTTARGET=cmdAddRoot", "__EVENTARGUMENT=", "hdnNewFolder=Contracts", "ddrowsel=15", "ddlOperator=AND")
        Assert.True(Directory.Exists(Path.Combine(root, "Contracts")))
        Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM document WHERE clc_project_id = @p0 AND title = 'Contracts' AND is_folder = 1", project)))
        Assert.Contains("Contracts", b.Html)
    End Sub

    <Fact>
    Public Sub ProjectDocuments_Move_PutsTheDocumentInTheOtherFolder()
        Dim project = NewProject("DOC-103", "Orchard Barn")
        Dim root = Path.Combine(DocRoot(), "Storage", "Project Docs", "DOC-103")
        ' Inbox and Filed are both created on disk before the first save, so lnkSaveAll records
        ' both folders. The move needs a record to point parent_id at.
        Directory.CreateDirectory(Path.Combine(root, "Inbox"))
        Directory.CreateDirectory(Path.Combine(root, "Filed"))
        File.WriteAllText(Path.Combine(root, "Inbox", "letter.txt"), "letter")
        Dim b = LoggedIn()
        b.Get("Project/ProjectDetailView.aspx?pid=" & project.ToString() & "&Page=Project")
        b.Get("Project/ProjectDocuments.aspx")
        b.Post("Project/ProjectDocuments.aspx", "__EVENTTARGET=lnkSaveAll", "__EVENTARGUMENT=", "ddrowsel=15", "ddlOperator=AND")
        ' The moved document is found through clc_project_id and its file name. The target
        ' folder's stored path is read by title, in the form the program keeps paths.
        Dim doc = CType(_f.Scalar("SELECT document_id FROM document WHERE clc_project_id = @p0 AND file_name = 'letter.txt'", project), Guid)
        Dim filed = CStr(_f.Scalar("SELECT file_unc_path FROM document WHERE clc_project_id = @p0 AND title = 'Filed'", project))
        ' What the page's drag and drop leaves: the picked rows (path*id) and the folder dropped on, its separators sent as *|*.
        b.Post("Project/ProjectDocuments.aspx", "__EVENTTARGET=MoveDoc", "__EVENTARGUMENT=", "ddrowsel=15", "ddlOperator=AND",
               "taSelecedRowsinfo=" & CStr(_f.Scalar("SELECT file_unc_path FROM document WHERE document_id = @p0", doc)) & "*" & doc.ToString(), "hdnNodePath=" & filed.Replace("\", "*|*"))
        ' After the move the file exists only under Filed. The next line checks that Inbox no
        ' longer has it, so the move is not a copy.
        Assert.True(File.Exists(Path.Combine(root, "Filed", "letter.txt")))
        Assert.False(File.Exists(Path.Combine(root, "Inbox", "letter.txt")))
        ' The moved document's parent_id must equal the record of the folder whose stored path is
        ' the drop target. This ties the record to its new folder as well as the file.
        Assert.Equal(CType(_f.Scalar("SELECT document_id FROM document WHERE file_unc_path = @p0 AND clc_project_id = @p1", filed, project), Guid), CType(_f.Scalar("SELECT parent_id FROM document WHERE document_id = @p0", doc), Guid))
    End Sub

    <Fact>
    Public Sub ProjectDocuments_Move_ADocumentWhoseFileIsGoneKeepsItsOwnPath()
        Dim project = NewProject("DOC-142", "Tarn Byre")
        Dim root = Path.Combine(DocRoot(), "Storage", "Project Docs", "DOC-142")
        Directory.CreateDirectory(Path.Combine(root, "Inbox"))
        Directory.CreateDirectory(Path.Combine(root, "Filed"))
        File.WriteAllText(Path.Combine(root, "Inbox", "letter.txt"), "letter")
        File.WriteAllText(Path.Combine(root, "Inbox", "gone.txt"), "gone")
        Dim b = LoggedIn()
        b.Get("Project/ProjectDetailView.aspx?pid=" & project.ToString() & "&Page=Project")
        b.Get("Project/ProjectDocuments.aspx")
        b.Post("Project/ProjectDocuments.aspx", "__EVENTTARGET=lnkSaveAll", "__EVENTARGUMENT=", "ddrowsel=15", "ddlOperator=AND")
        File.Delete(Path.Combine(root, "Inbox", "gone.txt"))   ' removed outside the program: the grid shows it red
        ' Each picked row is built in SQL as stored path, "*", document id. Rows are joined with
        ' "^". For example: ...\Inbox\letter.txt*<id1>^...\Inbox\gone.txt*<id2>, the same shape
        ' the drag and drop leaves.
        Dim rows = String.Join("^", {"letter.txt", "gone.txt"}.Select(Function(n) CStr(_f.Scalar("SELECT file_unc_path + '*' + CONVERT(VARCHAR(36), document_id) FROM document WHERE clc_project_id = @p0 AND file_name = @p1", project, n))))
        Dim filed = CStr(_f.Scalar("SELECT file_unc_path FROM document WHERE clc_project_id = @p0 AND title = 'Filed'", project))
        b.Post("Project/ProjectDocuments.aspx", "__EVENTTARGET=MoveDoc", "__EVENTARGUMENT=", "ddrowsel=15", "ddlOperator=AND", "taSelecedRowsinfo=" & rows, "hdnNodePath=" & filed.Replace("\", "*|*"))
        Assert.True(File.Exists(Path.Combine(root, "Filed", "letter.txt")))
        ' The record whose file was already gone still ends in \gone.txt. The backslash matches
        ' the stored form. The file still present moved normally, as the line before shows.
        Assert.EndsWith("\gone.txt", CStr(_f.Scalar("SELECT file_unc_path FROM document WHERE clc_project_id = @p0 AND file_name = 'gone.txt'", project)))
    End Sub

    <Fact>
    Public Sub ProjectDocuments_MoveWithNothingTicked_LeavesTheSelectedFolderInTheProject()
        Dim project = NewProject("DOC-141", "Mere Barn")
        ' An eight-hex-digit suffix makes the folder name unique per run. The clean-up at the
        ' filesystem root then cannot remove a folder another run or test owns.
        Dim name = "Drafts" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim folder = Path.Combine(DocRoot(), "Storage", "Project Docs", "DOC-141", name)
        Directory.CreateDirectory(folder)
        Dim b = LoggedIn()
        b.Get("Project/ProjectDetailView.aspx?pid=" & project.ToString() & "&Page=Project")
        b.Get("Project/ProjectDocuments.aspx")
        b.Post("Project/ProjectDocuments.aspx", "__EVENTTARGET=lnkSaveAll", "__EVENTARGUMENT=", "ddrowsel=15", "ddlOperator=AND")
        ' Posting the tree's own argument for the node selects that folder on the server, the way
        ' a click on it would. PostForm sends the page's hidden fields so the tree's state travels
        ' with the post.
        PostForm(b, "Project/ProjectDocuments.aspx", "__EVENTTARGET=tvDocuments", "__EVENTARGUMENT=" & NodeArgument(b.Html, "tvDocuments", name), "ddrowsel=15", "ddlOperator=AND")
        ' Move with no document ticked posts MoveFolder, with no folder picked to move to.
        PostForm(b, "Project/ProjectDocuments.aspx", "__EVENTTARGET=MoveFolder", "__EVENTARGUMENT=", "ddrowsel=15", "ddlOperator=AND")
        ' The path a folder of this name would take directly under the filesystem root. It is
        ' removed in Finally if it exists, so a run never leaves a folder there.
        Dim underRoot = Path.Combine(Path.GetPathRoot(folder), name)
        Try
            ' The selected folder must still be at its place in the project after MoveFolder is
            ' posted with no target.
            Assert.True(Directory.Exists(folder))
        Finally
            If Directory.Exists(underRoot) Then Directory.Delete(underRoot, True)
        End Try
    End Sub

    <Fact>
    Public Sub ProjectDocuments_DeleteWithFile_RemovesTheRecordAndTheFile()
        Dim project = NewProject("DOC-113", "Weir Lodge")
        Dim folder = Path.Combine(DocRoot(), "Storage", "Project Docs", "DOC-113", "Old")
        Directory.CreateDirectory(folder)
        IO.File.WriteAllText(Path.Combine(folder, "draft.txt"), "draft")
        Dim b = LoggedIn()
        b.Get("Project/ProjectDetailView.aspx?pid=" & project.ToString() & "&Page=Project")
        b.Get("Project/ProjectDocuments.aspx")
        b.Post("Project/ProjectDocuments.aspx", "__EVENTTARGET=lnkSaveAll", "__EVENTARGUMENT=", "ddrowsel=15", "ddlOperator=AND")
        ' lnkViewAll lists every document of the project in the grid. The row for draft.txt, and
        ' the BtnCallType call on its delete button, only appear in the HTML after this post.
        b.Post("Project/ProjectDocuments.aspx", "__EVENTTARGET=lnkViewAll", "__EVENTARGUMENT=", "ddrowsel=15", "ddlOperator=AND")
        ' The row's delete button hands its id^title to the dialog, whose second button removes both.
        Dim pick = Regex.Match(Web.HttpUtility.HtmlDecode(b.Html), "BtnCallType\('([^']*draft[^']*)'\)")
        ' Passing the HTML as the message shows the rendered grid if no delete button for the
        ' draft is found.
        Assert.True(pick.Success, b.Html)
        ' The target "Both" is the dialog's remove-record-and-file choice, posted with the row's
        ' argument unchanged in hdnDocumentId.
        PostForm(b, "Project/ProjectDocuments.aspx", "__EVENTTARGET=Both", "__EVENTARGUMENT=", "hdnDocumentId=" & pick.Groups(1).Value, "ddrowsel=15", "ddlOperator=AND")
        Assert.False(IO.File.Exists(Path.Combine(folder, "draft.txt")))
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM document WHERE clc_project_id = @p0 AND file_name = 'draft.txt'", project)))
    End Sub

    <Fact>
    Public Sub ProjectDocuments_NewSubfolder_MakesItUnderTheSelectedFolder()
        Dim project = NewProject("DOC-120", "Hill Farm")
        Dim root = Path.Combine(DocRoot(), "Storage", "Project Docs", "DOC-120")
        Directory.CreateDirectory(Path.Combine(root, "Survey"))
        Dim b = LoggedIn()
        b.Get("Project/ProjectDetailView.aspx?pid=" & project.ToString() & "&Page=Project")
        b.Get("Project/ProjectDocuments.aspx")
        b.Post("Project/ProjectDocuments.aspx", "__EVENTTARGET=lnkSaveAll", "__EVENTARGUMENT=", "ddrowsel=15", "ddlOperator=AND")
        ' Selects the Survey node first. cmdAddChild makes the new folder under whichever node is
        ' selected, not under the root.
        PostForm(b, "Project/ProjectDocuments.aspx", "__EVENTTARGET=tvDocuments", "__EVENTARGUMENT=" & NodeArgument(b.Html, "tvDocuments", "Survey"), "ddrowsel=15", "ddlOperator=AND")
        PostForm(b, "Project/ProjectDocuments.aspx", "__EVENTTARGET=cmdAddChild", "__EVENTARGUMENT=", "hdnNewFolder=Levels", "ddrowsel=15", "ddlOperator=AND")
        Assert.True(Directory.Exists(Path.Combine(root, "Survey", "Levels")))
        ' The new folder's record must have the Survey folder's record as parent_id, so the tree
        ' nests as it does on disk.
        Assert.Equal(CType(_f.Scalar("SELECT document_id FROM document WHERE clc_project_id = @p0 AND title = 'Survey'", project), Guid),
                     CType(_f.Scalar("SELECT parent_id FROM document WHERE clc_project_id = @p0 AND title = 'Levels' AND is_folder = 1", project), Guid))
    End Sub

    <Fact>
    Public Sub ProjectDocuments_SaveNode_RecordsTheSelectedFolder()
        Dim project = NewProject("DOC-119", "Bay Lodge")
        Dim folder = Path.Combine(DocRoot(), "Storage", "Project Docs", "DOC-119", "Bids")
        Directory.CreateDirectory(folder)
        Dim b = LoggedIn()
        b.Get("Project/ProjectDetailView.aspx?pid=" & project.ToString() & "&Page=Project")
        b.Get("Project/ProjectDocuments.aspx")
        ' No lnkSaveAll is posted in this test. After selecting Bids, the single folder record
        ' must come from lnkSaveNode alone.
        PostForm(b, "Project/ProjectDocuments.aspx", "__EVENTTARGET=tvDocuments", "__EVENTARGUMENT=" & NodeArgument(b.Html, "tvDocuments", "Bids"), "ddrowsel=15", "ddlOperator=AND")
        PostForm(b, "Project/ProjectDocuments.aspx", "__EVENTTARGET=lnkSaveNode", "__EVENTARGUMENT=", "ddrowsel=15", "ddlOperator=AND")
        Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM document WHERE clc_project_id = @p0 AND title = 'Bids' AND is_folder = 1", project)))
    End Sub

    <Fact>
    Public Sub ProjectDocuments_DeleteFolder_RemovesTheFolderAndItsRecord()
        Dim project = NewProject("DOC-114", "Kiln Yard")
        Dim folder = Path.Combine(DocRoot(), "Storage", "Project Docs", "DOC-114", "Obsolete")
        Directory.CreateDirectory(folder)
        Dim b = LoggedIn()
        b.Get("Project/ProjectDetailView.aspx?pid=" & project.ToString() & "&Page=Project")
        b.Get("Project/ProjectDocuments.aspx")
        b.Post("Project/ProjectDocuments.aspx", "__EVENTTARGET=lnkSaveAll", "__EVENTARGUMENT=", "ddrowsel=15", "ddlOperator=AND")
        PostForm(b, "Project/ProjectDocuments.aspx", "__EVENTTARGET=tvDocuments", "__EVENTARGUMENT=" & NodeArgument(b.Html, "tvDocuments", "Obsolete"), "ddrowsel=15", "ddlOperator=AND")
        ' With the Obsolete node selected, this target removes that folder both from disk and as a
        ' record, which the two assertions check.
        PostForm(b, "Project/ProjectDocuments.aspx", "__EVENTTARGET=lnkbtnDeleteDocTemplate", "__EVENTARGUMENT=", "ddrowsel=15", "ddlOperator=AND")
        Assert.False(Directory.Exists(folder))
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM document WHERE clc_project_id = @p0 AND title = 'Obsolete'", project)))
    End Sub

    <Fact>
    Public Sub ProjectDocuments_Filter_ShowsOnlyTheMatchingDocuments()
        Dim project = NewProject("DOC-104", "Lake Lodge")
        ' Called only so that preferences carry a documents root. The documents below have made-up
        ' /tmp paths that need not exist, and the filter works on the records.
        DocRoot()
        For Each title In {"Plan level 1", "Budget"}
            Dim doc As Guid = Guid.NewGuid()
            ' Each document is tied to the project both by clc_project_id and by a
            ' document_project row.
            _f.Scalar("INSERT INTO document (document_id, title, description, file_unc_path, clc_file_type, document_status, clc_project_id, created_by_id, document_date, ol_client_id) VALUES (@p0, @p1, '', @p2, 'PDF', 'Active', @p3, @p4, GETDATE(), 1)", doc, title, "/tmp/" & title & ".pdf", project, _f.AdminID)
            _f.Scalar("INSERT INTO document_project (document_project_id, document_id, project_id, ol_client_id) VALUES (NEWID(), @p0, @p1, 1)", doc, project)
        Next
        Dim b = LoggedIn()
        b.Get("Project/ProjectDetailView.aspx?pid=" & project.ToString() & "&Page=Project")
        b.Get("Project/ProjectDocuments.aspx")
        ' Posting chkUseFilter with the box on and txtTitle=Plan switches the grid to filtered
        ' rows. Only the title containing "Plan" stays, and "Budget" must disappear.
        b.Post("Project/ProjectDocuments.aspx", "__EVENTTARGET=chkUseFilter", "__EVENTARGUMENT=", "chkUseFilter=on", "txtTitle=Plan", "ddrowsel=15", "ddlOperator=AND")
        Assert.Contains("Plan level 1", b.Html)
        Assert.DoesNotContain("Budget", b.Html)
    End Sub

    <Fact>
    Public Sub DocumentInfo_OpenedFromTheProjectDocuments_SavesTheEditedTitleAndAContact()
        Dim project = NewProject("DOC-105", "Mill Race")
        Dim folder = Path.Combine(DocRoot(), "Storage", "Project Docs", "DOC-105", "Specs")
        Directory.CreateDirectory(folder)
        File.WriteAllText(Path.Combine(folder, "doors.txt"), "doors")
        Dim contact As Guid = Guid.NewGuid()
        ' The contact is tied to the project through project_contact, so it is one the project's
        ' documents can be linked to.
        _f.Scalar("INSERT INTO contact (contact_id, contact_name, company_name) VALUES (@p0, 'Dora Door', 'Door Co')", contact)
        _f.Scalar("INSERT INTO project_contact (project_contact_id, project_id, contact_id, is_active, ol_client_id) VALUES (NEWID(), @p0, @p1, 1, 1)", project, contact)
        Dim b = LoggedIn()
        b.Get("Project/ProjectDetailView.aspx?pid=" & project.ToString() & "&Page=Project")
        b.Get("Project/ProjectDocuments.aspx")
        b.Post("Project/ProjectDocuments.aspx", "__EVENTTARGET=lnkSaveAll", "__EVENTARGUMENT=", "ddrowsel=15", "ddlOperator=AND")
        b.Post("Project/ProjectDocuments.aspx", "__EVENTTARGET=lnkViewAll", "__EVENTARGUMENT=", "ddrowsel=15", "ddlOperator=AND")
        ' The info view opens through a window.open in an attribute. Its quotes are encoded as
        ' &#39; and its query separators as &amp;. The capture runs from
        ' Project/ProjectDocumentInfoView.aspx up to the closing &#39;.
        Dim info = Regex.Match(b.Html, "window\.open\(&#39;\.\./(Project/ProjectDocumentInfoView\.aspx\?[^&]*(?:&amp;[^&#]*)*)&#39;")
        ' A fallback for markup that writes the quotes as plain apostrophes instead of &#39;.
        If Not info.Success Then info = Regex.Match(b.Html, "window\.open\('\.\./(Project/ProjectDocumentInfoView\.aspx\?[^']*)'")
        Assert.True(info.Success, b.Html)
        ' HtmlDecode turns &amp; back into &, so the query string reaches the server as separate
        ' parameters.
        b.Get(Web.HttpUtility.HtmlDecode(info.Groups(1).Value))
        Assert.True(b.Status = 200, b.Html)
        Assert.Contains("doors.txt", b.Html)
        ' The document id is the 36-character GUID after docId= in the link. btnAddContact with
        ' hdn_contact links the contact. The title and description fields go along because a
        ' browser posts every form field.
        b.Post("Project/ProjectDocumentInfoView.aspx?docId=" & Regex.Match(info.Groups(1).Value, "docId=([0-9a-fA-F-]{36})").Groups(1).Value, "__EVENTTARGET=", "__EVENTARGUMENT=", "txtTitle=Door schedule", "txtDescription=Rev B", "btnAddContact=Add", "hdn_contact=" & contact.ToString())
        ' btnDone saves the edited fields. Both posts send the same title and description, so the
        ' save after the contact was added stores them.
        b.Post("Project/ProjectDocumentInfoView.aspx?docId=" & Regex.Match(info.Groups(1).Value, "docId=([0-9a-fA-F-]{36})").Groups(1).Value, "__EVENTTARGET=", "__EVENTARGUMENT=", "txtTitle=Door schedule", "txtDescription=Rev B", "btnDone=Done")
        ' Looking the document up by the new title proves the rename was saved. The description
        ' confirms it is the same record.
        Assert.Equal("Rev B", CStr(_f.Scalar("SELECT description FROM document WHERE clc_project_id = @p0 AND title = 'Door schedule'", project)))
        Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM document_contact dc INNER JOIN document d ON d.document_id = dc.document_id WHERE d.title = 'Door schedule' AND dc.contact_id = @p0", contact)))
    End Sub

    <Fact>
    Public Sub DocumentInfo_RemoveContact_TakesTheContactOffTheDocument()
        Dim doc As Guid = Guid.NewGuid(), contact As Guid = Guid.NewGuid()
        ' The document is not tied to any project. The info view is opened by docId alone.
        _f.Scalar("INSERT INTO document (document_id, title, file_unc_path, clc_file_type, document_status, created_by_id, document_date, ol_client_id) VALUES (@p0, 'Roof quote', '/tmp/roof.txt', 'Text', 'Active', @p1, GETDATE(), 1)", doc, _f.AdminID)
        _f.Scalar("INSERT INTO contact (contact_id, contact_name, company_name) VALUES (@p0, 'Rhea Roofer', 'Rhea Roofs')", contact)
        _f.Scalar("INSERT INTO document_contact (document_contact_id, document_id, contact_id, ol_client_id) VALUES (NEWID(), @p0, @p1, 1)", doc, contact)
        Dim b = LoggedIn()
        Dim url = "Project/ProjectDocumentInfoView.aspx?docId=" & doc.ToString()
        b.Get(url)
        ' The grid's remove link posts back a target named after the grid and its row, such as
        ' grd_Contacts$..., captured up to the encoded quote.
        Dim remove = Regex.Match(b.Html, "__doPostBack\(&#39;(grd_Contacts\$[^&]*)&#39;")
        Assert.True(remove.Success, b.Html)
        ' PostForm sends the page's hidden fields with the target. The grid's event is then
        ' handled against the state the page just rendered.
        PostForm(b, url, "__EVENTTARGET=" & remove.Groups(1).Value, "__EVENTARGUMENT=")
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM document_contact WHERE document_id = @p0", doc)))
        Assert.DoesNotContain("Rhea Roofer", b.Html)
    End Sub

    ''' <summary>The file written with the content, and a document row for it, its path in the backslash form the program stores.</summary>
    Private Function StoredDocument(ByVal file As String, ByVal title As String, ByVal fileType As String, ByVal content As Byte()) As Guid
        ' Creates the file's folder and writes the bytes before inserting the record, so the
        ' record always points at an existing file.
        Directory.CreateDirectory(Path.GetDirectoryName(file))
        IO.File.WriteAllBytes(file, content)
        Dim doc As Guid = Guid.NewGuid()
        ' Forward slashes are turned into backslashes before storing, for example
        ' /tmp/x/Storage/a.txt becomes \tmp\x\Storage\a.txt. This is the path form the pages match
        ' against.
        _f.Scalar("INSERT INTO document (document_id, title, file_name, file_unc_path, clc_file_type, document_status, created_by_id, document_date, ol_client_id) VALUES (@p0, @p1, @p2, @p3, @p4, 'Active', @p5, GETDATE(), 1)", doc, title, Path.GetFileName(file), file.Replace("/", "\"), fileType, _f.AdminID)
        Return doc
    End Function

    <Fact>
    Public Sub DocumentInfo_RemoveLinkAndFileButton_DeletesTheDocumentAndItsFileOnlyWithTheDeleteRight()
        Dim file = Path.Combine(DocRoot(), "Storage", "old-survey.txt")
        Dim doc As Guid = StoredDocument(file, "Old survey", "Text", Text.Encoding.ASCII.GetBytes("old survey"))
        Dim b = LoggedIn()
        Dim url = "Project/ProjectDocumentInfoView.aspx?docId=" & doc.ToString()
        b.Get(url)
        ' What the button's click posts.
        Dim click = Regex.Match(Regex.Match(b.Html, "<input[^>]*name=""btnBothDoc""[^>]*>").Value, "__doPostBack\((?:&#39;|')([^&']*)")
        ' The target is read from the btnBothDoc input's own onclick. The matched tag alone is
        ' searched, so no other control's postback is picked up.
        Assert.True(click.Success, b.Html)
        ' Without the document delete right (read at a login made after it is taken away) the same click removes nothing.
        _f.SetAdminRight("Documents", "delete", 0)
        Try
            ' Rights are read at login. A fresh session logged in after the right was taken away
            ' runs without it. The shared session b, logged in earlier, keeps the right for the
            ' later post.
            Dim denied = LoggedIn(True)
            denied.Get(url)
            ' The denied session loads the page first, then posts the same target with that page's
            ' hidden fields.
            PostForm(denied, url, "__EVENTTARGET=" & click.Groups(1).Value, "__EVENTARGUMENT=")
        Finally
            ' The right is given back in Finally, so a failing assertion cannot leave Admin
            ' without it for the tests that follow.
            _f.SetAdminRight("Documents", "delete", 1)
        End Try
        ' After the denied click both the record and the file must still be there. Only then does
        ' the allowed session, which still holds the right, post the same click and remove both.
        Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM document WHERE document_id = @p0", doc)))
        Assert.True(IO.File.Exists(file))
        PostForm(b, url, "__EVENTTARGET=" & click.Groups(1).Value, "__EVENTARGUMENT=")
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM document WHERE document_id = @p0", doc)))
        Assert.False(IO.File.Exists(file))
    End Sub

    <Fact>
    Public Sub DocumentInfo_Download_SendsTheDocument()
        Dim file = Path.Combine(DocRoot(), "Storage", "minutes.txt")
        Dim doc As Guid = StoredDocument(file, "Minutes", "Text", Text.Encoding.ASCII.GetBytes("minutes of the meeting"))
        Dim b = LoggedIn()
        Dim url = "Project/ProjectDocumentInfoView.aspx?docId=" & doc.ToString()
        b.Get(url)
        ' DownloadFile answers with the file itself. Browser.Html then holds the raw content,
        ' compared whole.
        PostForm(b, url, "__EVENTTARGET=DownloadFile", "__EVENTARGUMENT=")
        Assert.Equal("minutes of the meeting", b.Html)
    End Sub

    <Fact>
    Public Sub DocumentInfo_RotateRight_ShowsTheImageTurned()
        Dim file = Path.Combine(DocRoot(), "Storage", "wide.png")
        ' StoredDocument writes the decoded bytes to disk and records them as an Image document.
        Dim doc As Guid = StoredDocument(file, "Wide view", "Image", Convert.FromBase64String("iVBORw0KGgoAAAANSUhEUgAAAAIAAAABCAIAAAB7QOjdAAAADUlEQVR4nGP4zwAE/wEHAAH/4iOeWQAAAABJRU5ErkJggg=="))   ' 2 x 1 pixels
        Dim b = LoggedIn()
        Dim url = "Project/ProjectDocumentInfoView.aspx?docId=" & doc.ToString()
        b.Get(url)
        PostForm(b, url, "__EVENTTARGET=btnRotateRight", "__EVENTARGUMENT=")
        Dim src = Regex.Match(b.Html, "<img[^>]*id=""imgLoadDoc""[^>]*src=""([^""]*)""|<img[^>]*src=""([^""]*)""[^>]*id=""imgLoadDoc""")
        Assert.True(src.Success, b.Html)
        ' The src is relative to the Project folder. Backslashes are turned into slashes so it can
        ' be requested as a URL.
        b.Get("Project/" & (src.Groups(1).Value & src.Groups(2).Value).Replace("\", "/"))
        Assert.True(b.Status = 200, src.Value)
        ' Code page 28591 (ISO-8859-1) maps each character to one byte, so the body text is turned
        ' back into one byte per character.
        Dim png = Text.Encoding.GetEncoding(28591).GetBytes(b.Html)
        ' A PNG file starts with an 8-byte signature, a 4-byte chunk length and the 4-byte IHDR
        ' type. Width then fills bytes 16–19 and height 20–23, big-endian. Byte 19 holding 1 and
        ' byte 23 holding 2 mean the 2-wide, 1-high source was turned a quarter.
        Assert.Equal({1, 2}, {png(19), png(23)})   ' the width and height of the PNG header: 1 x 2
    End Sub

    ''' <summary>Posts the form back as a browser does: every hidden field of the page as it is, with the given fields.</summary>
    Private Shared Function PostForm(ByVal b As Browser, ByVal url As String, ParamArray fields As String()) As Browser
        ' Gets its result from WithHiddenFields. The posted list is the page's hidden inputs, such
        ' as view state, plus the given fields, with the given fields winning.
        Return b.Post(url, WithHiddenFields(b, fields))
    End Function

    ''' <summary>The page's hidden fields (name=value) that are not among the given fields, then the given fields.</summary>
    Private Shared Function WithHiddenFields(ByVal b As Browser, ByVal fields As String()) As String()
        ' Order matters: hidden fields first, given fields last.
        Dim all As New List(Of String)
        ' Only tags written exactly as <input type="hidden" ...> match. A hidden input whose type
        ' attribute comes later in the tag is not carried along.
        For Each m As Match In Regex.Matches(b.Html, "<input type=""hidden""[^>]*>")
            Dim name = Regex.Match(m.Value, "name=""([^""]+)""").Groups(1).Value
            ' A hidden field is left out when a given field starts with its name and "=". For
            ' example, given "__EVENTTARGET=tv", the page's own __EVENTTARGET is dropped, while
            ' __VIEWSTATE goes along with its HTML-decoded value. Inputs with no name are skipped.
            If name <> "" AndAlso Not fields.Any(Function(x) x.StartsWith(name & "=")) Then all.Add(name & "=" & Web.HttpUtility.HtmlDecode(Regex.Match(m.Value, "value=""([^""]*)""").Groups(1).Value))
        Next
        all.AddRange(fields)
        Return all.ToArray()
    End Function

    ''' <summary>The postback argument of the tree node whose text is given.</summary>
    Private Shared Function NodeArgument(ByVal html As String, ByVal tree As String, ByVal text As String) As String
        ' Tree nodes render as links whose href is __doPostBack with the tree id and an argument,
        ' quotes encoded as &#39;. The link text may sit inside one inner tag. The text is escaped
        ' for the pattern and the tree id is not, so callers pass plain ids.
        Dim m = Regex.Match(html, "__doPostBack\(&#39;" & tree & "&#39;,&#39;([^&]*)&#39;\)"">(?:<[^>]*>)?" & Regex.Escape(text) & "<")
        ' The message names the node and tree, so a missing folder or template reads plainly in
        ' the failure.
        Assert.True(m.Success, "no node " & text & " in " & tree)
        Return m.Groups(1).Value
    End Function

    <Fact>
    Public Sub NewDocument_FromAQuickTemplate_MakesTheDocumentInThePickedFolder()
        Dim project = NewProject("DOC-107", "Cliff Cottage")
        Dim root = DocRoot()
        Dim letters = Path.Combine(root, "Storage", "Project Docs", "DOC-107", "Letters")
        Directory.CreateDirectory(letters)
        Dim template = Path.Combine(root, "Storage", "Templates", "Letter.txt")
        Directory.CreateDirectory(Path.GetDirectoryName(template))
        IO.File.WriteAllText(template, "Dear client")
        Dim type As Guid = Guid.NewGuid(), templateId As Guid = Guid.NewGuid()
        ' A document type for .txt files. The template row below points at it through two columns.
        _f.Scalar("INSERT INTO pref_document_type (pref_document_type_id, ext_type, ext_pc, clc_image_scaled, ol_client_id) VALUES (@p0, 'Text', 'txt', 'txt.png', 1)", type)
        ' The template is marked as a quick document (is_quick_doc = 1) and points at the file
        ' just written. That makes it show in the tv_quickdocs tree by its file name.
        _f.Scalar("INSERT INTO pref_document_template (pref_document_template_id, file_name, file_title, file_description, file_unc_path, file_path_pc, is_quick_doc, clc_file_type_id, pref_document_type_id, sort_order, macro_created_file, ol_client_id) VALUES (@p0, 'Letter.txt', 'Letter', 'A letter', @p1, '', 1, @p2, @p2, 1, 0, 1)", templateId, template, type)
        Dim b = LoggedIn()
        b.Get("Project/ProjectDetailView.aspx?pid=" & project.ToString() & "&Page=Project")
        b.Get("Project/ProjectDocuments.aspx")
        b.Post("Project/ProjectDocuments.aspx", "__EVENTTARGET=lnkSaveAll", "__EVENTARGUMENT=", "ddrowsel=15", "ddlOperator=AND")
        Dim folder = CStr(_f.Scalar("SELECT file_unc_path FROM document WHERE clc_project_id = @p0 AND title = 'Letters'", project))

        Dim url = "DocumentManagement/NewContactDocument.aspx?Page=Project"
        b.Get(url)
        Assert.True(b.Status = 200, b.Html)
        ' Picks the template node in the quick-documents tree. The next post picks the target
        ' folder in the project tree, and the create post later needs both on the server.
        PostForm(b, url, "__EVENTTARGET=tv_quickdocs", "__EVENTARGUMENT=" & NodeArgument(b.Html, "tv_quickdocs", "Letter.txt"))
        PostForm(b, url, "__EVENTTARGET=tvProjectStructure", "__EVENTARGUMENT=" & NodeArgument(b.Html, "tvProjectStructure", "Letters"))
        ' The file is named by the preferences' project document prefix, the title and the template's extension.
        Dim prefix = _f.Scalar("SELECT project_document_prefix FROM preferences")
        ' The prefix is set to 'CC-' only for the create post. The value read just before is put
        ' back in Finally.
        _f.Scalar("UPDATE preferences SET project_document_prefix = 'CC-'")
        Try
            ' hdnNodePath carries the folder's stored path with each backslash sent as *|*. For
            ' example, C:\docs\Letters becomes C:*|*docs*|*Letters. hdnDocType QuickDocks tells
            ' the page the template came from the quick tree.
            PostForm(b, url, "__EVENTTARGET=", "__EVENTARGUMENT=", "btn_create=Create", "hdnDocType=QuickDocks", "hdnNodePath=" & folder.Replace("\", "*|*"), "txt_title=Welcome letter", "rd_Dateoption=0")
        Finally
            ' If replaces a Nothing read with DBNull.Value, so the parameter stores SQL NULL
            ' instead of failing to bind.
            _f.Scalar("UPDATE preferences SET project_document_prefix = @p0", If(prefix, DBNull.Value))
        End Try
        ' The expected name is the prefix, the title and the template's extension: "CC-" +
        ' "Welcome letter" + ".txt".
        Assert.True(IO.File.Exists(Path.Combine(letters, "CC-Welcome letter.txt")), b.Html)
        Assert.Equal("Dear client", IO.File.ReadAllText(Path.Combine(letters, "CC-Welcome letter.txt")))
        ' The new document's parent_id must be the Letters folder's record.
        Assert.Equal(CType(_f.Scalar("SELECT document_id FROM document WHERE clc_project_id = @p0 AND title = 'Letters'", project), Guid),
                     CType(_f.Scalar("SELECT d.parent_id FROM document d INNER JOIN document_project dp ON dp.document_id = d.document_id WHERE dp.project_id = @p0 AND d.title = 'Welcome letter'", project), Guid))
    End Sub

    <Fact>
    Public Sub NewDocument_FromATemplate_MakesTheDocumentInThePickedFolder()
        Dim project = NewProject("DOC-121", "Quay Store")
        Dim root = DocRoot()
        Dim notes = Path.Combine(root, "Storage", "Project Docs", "DOC-121", "Notes")
        Directory.CreateDirectory(notes)
        ' The template file sits under the templates root, not the documents root. That is where
        ' the full template tree reads from.
        Dim template = Path.Combine(TemplateRoot(), "Memo.txt")
        Directory.CreateDirectory(Path.GetDirectoryName(template))
        IO.File.WriteAllText(template, "Memo body")
        Dim type As Guid = Guid.NewGuid()
        _f.Scalar("INSERT INTO pref_document_type (pref_document_type_id, ext_type, ext_pc, clc_image_scaled, ol_client_id) VALUES (@p0, 'Text', 'txt', 'txt.png', 1)", type)
        ' The template's row, its path in the backslash form the program keeps paths in (the form it looks the template up by).
        _f.Scalar("INSERT INTO pref_document_template (pref_document_template_id, file_name, file_title, file_description, file_unc_path, file_path_pc, is_quick_doc, clc_file_type_id, pref_document_type_id, sort_order, macro_created_file, ol_client_id) VALUES (NEWID(), 'Memo.txt', 'Memo', 'A memo', @p0, '', 0, @p1, @p1, 2, 0, 1)", template.Replace("/", "\"), type)
        Dim b = LoggedIn()
        b.Get("Project/ProjectDetailView.aspx?pid=" & project.ToString() & "&Page=Project")
        b.Get("Project/ProjectDocuments.aspx")
        b.Post("Project/ProjectDocuments.aspx", "__EVENTTARGET=lnkSaveAll", "__EVENTARGUMENT=", "ddrowsel=15", "ddlOperator=AND")
        Dim folder = CStr(_f.Scalar("SELECT file_unc_path FROM document WHERE clc_project_id = @p0 AND title = 'Notes'", project))
        Dim url = "DocumentManagement/NewContactDocument.aspx?Page=Project"
        b.Get(url)
        ' "tv" is the full template tree, unlike tv_quickdocs. The create post says so with
        ' hdnDocType AllDocks.
        PostForm(b, url, "__EVENTTARGET=tv", "__EVENTARGUMENT=" & NodeArgument(b.Html, "tv", "Memo.txt"))
        PostForm(b, url, "__EVENTTARGET=tvProjectStructure", "__EVENTARGUMENT=" & NodeArgument(b.Html, "tvProjectStructure", "Notes"))
        PostForm(b, url, "__EVENTTARGET=", "__EVENTARGUMENT=", "btn_create=Create", "hdnDocType=AllDocks", "hdnNodePath=" & folder.Replace("\", "*|*"), "txt_title=Site memo", "rd_Dateoption=0")
        Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM document d INNER JOIN document_project dp ON dp.document_id = d.document_id WHERE dp.project_id = @p0 AND d.title = 'Site memo'", project)))
        ' The file name starts with whatever project prefix the preferences hold, so only the
        ' ending is matched. Single also asserts exactly one such file.
        Assert.Equal("Memo body", IO.File.ReadAllText(Directory.GetFiles(notes, "*Site memo.txt").Single()))
    End Sub

    <Fact>
    Public Sub NewDocument_Attachment_UploadsTheFileIntoThePickedFolderAndNotWithTheRootPicked()
        Dim project = NewProject("DOC-109", "Tide Mill")
        Dim photos = Path.Combine(DocRoot(), "Storage", "Project Docs", "DOC-109", "Photos")
        Directory.CreateDirectory(photos)
        Dim b = LoggedIn()
        b.Get("Project/ProjectDetailView.aspx?pid=" & project.ToString() & "&Page=Project")
        b.Get("Project/ProjectDocuments.aspx")
        b.Post("Project/ProjectDocuments.aspx", "__EVENTTARGET=lnkSaveAll", "__EVENTARGUMENT=", "ddrowsel=15", "ddlOperator=AND")
        Dim folder = CStr(_f.Scalar("SELECT file_unc_path FROM document WHERE clc_project_id = @p0 AND title = 'Photos'", project))

        Dim url = "DocumentManagement/NewContactDocument.aspx?Page=Project"
        b.Get(url)
        ' Uploads the file as a multipart post to the Attach_Document event with the page's hidden
        ' fields. "Duplicate File" is the attach mode that copies the upload into the folder later
        ' picked.
        b.PostFile(url, "fileUploaddocument", "north-wall.jpg", Text.Encoding.ASCII.GetBytes("jpeg bytes"), WithHiddenFields(b, {"__EVENTTARGET=Attach_Document", "__EVENTARGUMENT=", "rb_attachfolders=Duplicate File", "hdnDocType=AttachTab"}))
        Assert.True(b.Status = 200, b.Html)
        Try
            ' The root node (it has no folder path) picked, then Create: the folder tree is shown again and nothing is written.
            PostForm(b, url, "__EVENTTARGET=tvProjectStructure", "__EVENTARGUMENT=" & NodeArgument(b.Html, "tvProjectStructure", "Project Documents"), "rb_attachfolders=Duplicate File", "hdnNodePath=")
            ' Create is posted with an empty hdnNodePath after the root node, which has no folder
            ' path, was picked.
            PostForm(b, url, "__EVENTTARGET=", "__EVENTARGUMENT=", "btn_create=Create", "hdnDocType=AttachTab", "hdnNodePath=", "rb_attachfolders=Duplicate File", "rd_Dateoption=0")
            ' The reply re-opens the folder picker instead of writing anything.
            Assert.Contains("reOpenDocStructureDialog();", b.Html)
            ' Nothing may land at the filesystem root, the place an empty folder path would lead
            ' to.
            Assert.False(IO.File.Exists(Path.Combine(Path.GetPathRoot(photos), "north-wall.jpg")))
        Finally
            ' File.Delete raises no error when the file is missing. The Finally can always run and
            ' only removes a file that did land there.
            IO.File.Delete(Path.Combine(Path.GetPathRoot(photos), "north-wall.jpg"))
        End Try
        PostForm(b, url, "__EVENTTARGET=tvProjectStructure", "__EVENTARGUMENT=" & NodeArgument(b.Html, "tvProjectStructure", "Photos"), "rb_attachfolders=Duplicate File")
        ' The second Create, with the Photos folder picked and its path in hdnNodePath, writes the
        ' upload kept from the earlier post into that folder.
        PostForm(b, url, "__EVENTTARGET=", "__EVENTARGUMENT=", "btn_create=Create", "hdnDocType=AttachTab", "hdnNodePath=" & folder.Replace("\", "*|*"), "rb_attachfolders=Duplicate File", "rd_Dateoption=0")
        Assert.Equal("jpeg bytes", IO.File.ReadAllText(Path.Combine(photos, "north-wall.jpg")))
        Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM document d INNER JOIN document_project dp ON dp.document_id = d.document_id WHERE dp.project_id = @p0 AND d.file_name = 'north-wall.jpg'", project)))
    End Sub

    <Fact>
    Public Sub NewDocument_MoveFolder_BringsTheFolderIntoTheProjectAndRemovesTheOriginal()
        Dim project = NewProject("DOC-123", "Weir Cottage")
        Dim intake = Path.Combine(DocRoot(), "Storage", "Project Docs", "DOC-123", "Intake")
        Directory.CreateDirectory(intake)
        ' The source folder lies outside the documents root, under a unique temp folder. Its last
        ' part, Scans, is the name it should keep in the project.
        Dim outside = Path.Combine(Path.GetTempPath(), "aomoved_" & Guid.NewGuid().ToString("N"), "Scans")
        Directory.CreateDirectory(outside)
        IO.File.WriteAllText(Path.Combine(outside, "deed.pdf"), "deed")
        Dim b = LoggedIn()
        b.Get("Project/ProjectDetailView.aspx?pid=" & project.ToString() & "&Page=Project")
        b.Get("Project/ProjectDocuments.aspx")
        b.Post("Project/ProjectDocuments.aspx", "__EVENTTARGET=lnkSaveAll", "__EVENTARGUMENT=", "ddrowsel=15", "ddlOperator=AND")
        Dim folder = CStr(_f.Scalar("SELECT file_unc_path FROM document WHERE clc_project_id = @p0 AND title = 'Intake'", project))
        Dim url = "DocumentManagement/NewContactDocument.aspx?Page=Project"
        b.Get(url)
        PostForm(b, url, "__EVENTTARGET=tvProjectStructure", "__EVENTARGUMENT=" & NodeArgument(b.Html, "tvProjectStructure", "Intake"))
        ' "Move Folder" takes the folder at hdnAttachmentDocPath into the picked project folder.
        ' The source is removed afterwards, unlike a copy.
        PostForm(b, url, "__EVENTTARGET=", "__EVENTARGUMENT=", "btn_create=Create", "hdnDocType=AttachTab", "rb_attachfolders=Move Folder", "hdnAttachmentDocPath=" & outside, "hdnNodePath=" & folder.Replace("\", "*|*"), "rd_Dateoption=0")
        ' The folder keeps its own name under the picked folder: Intake\Scans\deed.pdf.
        Assert.Equal("deed", IO.File.ReadAllText(Path.Combine(intake, "Scans", "deed.pdf")))
        Assert.False(Directory.Exists(outside))
        ' The moved file also gets a document record on the project.
        Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM document WHERE clc_project_id = @p0 AND file_name = 'deed.pdf'", project)))
    End Sub

    <Fact>
    Public Sub NewDocument_LinkFolder_ShowsTheLinkedFolderInTheProjectTree()
        Dim project = NewProject("DOC-110", "Salt Barn")
        Dim links = Path.Combine(DocRoot(), "Storage", "Project Docs", "DOC-110", "Links")
        Directory.CreateDirectory(links)
        Dim outside = Path.Combine(Path.GetTempPath(), "aolinked_" & Guid.NewGuid().ToString("N"), "Survey")
        Directory.CreateDirectory(outside)
        IO.File.WriteAllText(Path.Combine(outside, "levels.csv"), "1,2")
        Dim b = LoggedIn()
        b.Get("Project/ProjectDetailView.aspx?pid=" & project.ToString() & "&Page=Project")
        b.Get("Project/ProjectDocuments.aspx")
        b.Post("Project/ProjectDocuments.aspx", "__EVENTTARGET=lnkSaveAll", "__EVENTARGUMENT=", "ddrowsel=15", "ddlOperator=AND")
        Dim folder = CStr(_f.Scalar("SELECT file_unc_path FROM document WHERE clc_project_id = @p0 AND title = 'Links'", project))

        Dim url = "DocumentManagement/NewContactDocument.aspx?Page=Project"
        b.Get(url)
        PostForm(b, url, "__EVENTTARGET=tvProjectStructure", "__EVENTARGUMENT=" & NodeArgument(b.Html, "tvProjectStructure", "Links"))
        ' "Link Folder" records the outside folder as a link instead of copying it. The record is
        ' a folder record with is_link set, titled with the folder's own name.
        PostForm(b, url, "__EVENTTARGET=", "__EVENTARGUMENT=", "btn_create=Create", "hdnDocType=AttachTab", "rb_attachfolders=Link Folder", "hdnAttachmentDocPath=" & outside, "hdnNodePath=" & folder.Replace("\", "*|*"), "rd_Dateoption=0")
        Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM document WHERE clc_project_id = @p0 AND is_link = 1 AND is_folder = 1 AND title = 'Survey'", project)))
        ' The documents page is loaded again so the tree is rebuilt from the records, including
        ' the new link.
        b.Get("Project/ProjectDocuments.aspx")
        Assert.Contains(">Survey<", b.Html)      ' the linked folder, in the project's tree
    End Sub

    <Fact>
    Public Sub DocumentList_ListsTheProjectsDocumentsWithTheirInfoLinks()
        Dim doc As Guid = Guid.NewGuid()
        Dim project = NewProject("DOC-115", "Reed Bank")
        ' The document is tied to the project only through clc_project_id, with no
        ' document_project row. The parameters bind @p2 to the project and @p1 to the creator.
        _f.Scalar("INSERT INTO document (document_id, title, description, file_unc_path, clc_file_type, document_status, clc_project_id, created_by_id, document_date, ol_client_id) VALUES (@p0, 'Survey notes', 'From the site', '/tmp/survey.txt', 'Text', 'Active', @p2, @p1, GETDATE(), 1)", doc, _f.AdminID, project)
        ' A session of its own: DocumentList shows the session's last document list (Session("DocumentIDs")) when there is one.
        Dim b = LoggedIn(fresh:=True)
        b.Get("ListForms/DocumentList.aspx?Page=Document&Project_Id=" & project.ToString())   ' the project's documents
        Assert.True(b.Status = 200, b.Html)
        Assert.Contains("Survey notes", b.Html)
        ' Each listed row links to the info view by the document's id.
        Assert.Contains("ProjectDocumentInfoView.aspx?docId=" & doc.ToString(), b.Html)
    End Sub

    <Fact>
    Public Sub DocumentList_RemoveLink_DropsTheRecordButKeepsTheFile()
        Dim file = Path.Combine(DocRoot(), "Storage", "keep-me.txt")
        Directory.CreateDirectory(Path.GetDirectoryName(file))
        IO.File.WriteAllText(file, "keep")
        Dim doc As Guid = Guid.NewGuid()
        Dim project = NewProject("DOC-116", "Lark Rise")
        _f.Scalar("INSERT INTO document (document_id, title, file_unc_path, clc_file_type, document_status, clc_project_id, created_by_id, document_date, ol_client_id) VALUES (@p0, 'Keep me', @p1, 'Text', 'Active', @p3, @p2, GETDATE(), 1)", doc, file, _f.AdminID, project)
        ' A session of its own: DocumentList shows the session's last document list (Session("DocumentIDs")) when there is one.
        Dim b = LoggedIn(fresh:=True)
        b.Get("ListForms/DocumentList.aspx?Page=Document&Project_Id=" & project.ToString())
        ' The row's button calls BtnCallType with "id^path". Anchoring the capture on this
        ' document's id means no other row's button is picked.
        Dim pick = Regex.Match(Web.HttpUtility.HtmlDecode(b.Html), "BtnCallType\('(" & doc.ToString() & "\^[^']*)'\)")
        Assert.True(pick.Success, b.Html)
        ' The target "Link" removes only the record. The file check two lines down confirms the
        ' file is kept.
        PostForm(b, "ListForms/DocumentList.aspx?Page=Document&Project_Id=" & project.ToString(), "__EVENTTARGET=Link", "__EVENTARGUMENT=", "hdnDocumentId=" & pick.Groups(1).Value)
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM document WHERE document_id = @p0", doc)))
        Assert.True(IO.File.Exists(file))
        ' The reply's list no longer shows the title, so the grid is redrawn without the removed
        ' row.
        Assert.DoesNotContain("Keep me", b.Html)
    End Sub

    <Fact>
    Public Sub DocumentList_DeleteImage_KeepsAFileNameWithAnApostropheInItsScriptString()
        Dim doc As Guid = Guid.NewGuid()
        Dim project = NewProject("DOC-143", "Owl Barn")
        ' The doubled apostrophe is SQL quoting. The stored path holds one apostrophe:
        ' /tmp/owner's plan.txt.
        _f.Scalar("INSERT INTO document (document_id, title, file_unc_path, clc_file_type, document_status, clc_project_id, created_by_id, document_date, ol_client_id) VALUES (@p0, 'Owner plan', '/tmp/owner''s plan.txt', 'Text', 'Active', @p1, @p2, GETDATE(), 1)", doc, project, _f.AdminID)
        Dim b = LoggedIn(fresh:=True)
        b.Get("ListForms/DocumentList.aspx?Page=Document&Project_Id=" & project.ToString())
        Assert.Contains("BtnCallType('" & doc.ToString() & "^/tmp/owner\u0027s plan.txt')", Web.HttpUtility.HtmlDecode(b.Html))
    End Sub

    <Fact>
    Public Sub DocumentList_UpdateThumbnails_MarksTheListedImages()
        Dim project = NewProject("DOC-124", "Gate Lodge")
        Dim photo As Guid = Guid.NewGuid(), memo As Guid = Guid.NewGuid()
        ' Each tuple is id, title and file type. One image and one text document share a path, so
        ' only the type can decide the result.
        For Each d In {(photo, "Gate photo", "Image"), (memo, "Gate memo", "Text")}
            _f.Scalar("INSERT INTO document (document_id, title, file_unc_path, clc_file_type, document_status, clc_project_id, created_by_id, document_date, ol_client_id) VALUES (@p0, @p1, '/tmp/gate', @p2, 'Active', @p3, @p4, GETDATE(), 1)", d.Item1, d.Item2, d.Item3, project, _f.AdminID)
        Next
        Dim b = LoggedIn(fresh:=True)
        Dim url = "ListForms/DocumentList.aspx?Page=Document&Project_Id=" & project.ToString()
        b.Get(url)
        ' updateAllThumbnails marks only the listed image documents.
        PostForm(b, url, "__EVENTTARGET=updateAllThumbnails", "__EVENTARGUMENT=")
        ' The image's thumbnail column becomes "1". The text document's stays NULL, which the next
        ' line checks with IsDBNull.
        Assert.Equal("1", CStr(_f.Scalar("SELECT thumbnail FROM document WHERE document_id = @p0", photo)))
        Assert.True(IsDBNull(_f.Scalar("SELECT thumbnail FROM document WHERE document_id = @p0", memo)))
    End Sub

    <Fact>
    Public Sub DocumentList_QuickFind_ListsTheDocumentsThatMatch()
        Dim project = NewProject("DOC-118", "Gull Point")
        Dim contact As Guid = Guid.NewGuid(), memo As Guid = Guid.NewGuid()
        _f.Scalar("INSERT INTO contact (contact_id, contact_name, company_name) VALUES (@p0, 'Tess Tern', 'Tern Co')", contact)
        For Each title In {"Gull report", "Heron memo"}
            ' Only "Heron memo" gets the known id memo, which the contact link below needs. The
            ' other title gets a throwaway id.
            _f.Scalar("INSERT INTO document (document_id, title, file_unc_path, clc_file_type, document_status, clc_project_id, created_by_id, document_date, ol_client_id) VALUES (@p0, @p1, '/tmp/gull.txt', 'Text', 'Active', @p2, @p3, GETDATE(), 1)", If(title = "Heron memo", memo, Guid.NewGuid()), title, project, _f.AdminID)
        Next
        ' The contact is the memo's default contact, so Quick Find on the contact's name can reach
        ' the memo.
        _f.Scalar("INSERT INTO document_contact (document_contact_id, document_id, contact_id, is_default_contact, ol_client_id) VALUES (NEWID(), @p0, @p1, 1, 1)", memo, contact)
        Dim b = LoggedIn(fresh:=True)
        Dim url = "ListForms/DocumentList.aspx?Page=Document&Project_Id=" & project.ToString()
        b.Get(url)
        ' An image button's click posts its name with .x and .y coordinates. Sending cmdFind.x and
        ' cmdFind.y is what triggers the find on the server.
        PostForm(b, url, "__EVENTTARGET=", "__EVENTARGUMENT=", "txtFind=Gull", "cmdFind.x=5", "cmdFind.y=5")
        Assert.Contains("Gull report", b.Html)
        Assert.DoesNotContain("Heron memo", b.Html)
        ' The second find matches the contact's name, not a title. So the memo, whose title lacks
        ' the word, is listed and the report is not.
        PostForm(b, url, "__EVENTTARGET=", "__EVENTARGUMENT=", "txtFind=Tess Tern", "cmdFind.x=5", "cmdFind.y=5")   ' by the document's contact
        Assert.Contains("Heron memo", b.Html)
        Assert.DoesNotContain("Gull report", b.Html)
    End Sub

    <Fact>
    Public Sub DocumentList_Print_HandsTheListedDocumentsToTheReportCenter()
        Dim doc As Guid = Guid.NewGuid()
        Dim project = NewProject("DOC-117", "Wren Court")
        _f.Scalar("INSERT INTO document (document_id, title, file_unc_path, clc_file_type, document_status, clc_project_id, created_by_id, document_date, ol_client_id) VALUES (@p0, 'Wren survey', '/tmp/wren.txt', 'Text', 'Active', @p1, @p2, GETDATE(), 1)", doc, project, _f.AdminID)
        Dim b = LoggedIn(fresh:=True)
        Dim url = "ListForms/DocumentList.aspx?Page=Document&Project_Id=" & project.ToString()
        b.Get(url)
        ' Printing stores the list's selection formula in AOSTable under a generated key and opens
        ' the Report Center with that key.
        PostForm(b, url, "__EVENTTARGET=lnkPrintDocumentlist", "__EVENTARGUMENT=")
        ' The Report Center runs the "Document List" report on the rows of the filter stored under the key.
        Dim open = Regex.Match(b.Html, "window\.open\('\.\./(Main/ReportCenter\.aspx\?LoadApp=CONTEXTREPORT&SessionName=ReportDocument_Document\+List&sort=&SelectionFormula=(CR_SELFOR_[^']*))'")
        Assert.True(open.Success, b.Html)
        ' The stored formula names exactly this list's one document: DOCID IN ('<id>').
        Assert.Equal("DOCID IN ('" & doc.ToString() & "')", CStr(_f.Scalar("SELECT ParamValue FROM AOSTable WHERE ParamName = @p0", open.Groups(2).Value)))
        ' Following the link gives a redirect. Its Location carries the report info encrypted in
        ' the ReportCenterReportInfo query argument.
        b.Get(open.Groups(1).Value)
        Dim info = Web.HttpUtility.ParseQueryString(b.Location.Substring(b.Location.IndexOf("?"c)))
        ' The decrypted report info must carry the same formula key as the link, so the Report
        ' Center reads the formula this page stored.
        Assert.Contains("&SelectionFormula=" & open.Groups(2).Value, LorleNia.mdlEncryption.DoDecryptSafeMode(info("ReportCenterReportInfo")))
    End Sub

    <Fact>
    Public Sub DocumentSearch_ListsTheDocumentsWhoseTitleMatches()
        For Each title In {"Quarry permit", "Harbor permit"}
            _f.Scalar("INSERT INTO document (document_id, title, file_unc_path, clc_file_type, document_status, created_by_id, document_date, ol_client_id) VALUES (NEWID(), @p0, '/tmp/x.pdf', 'PDF', 'Active', @p1, GETDATE(), 1)", title, _f.AdminID)
        Next
        Dim b = LoggedIn()
        b.Get("Search/DocumentsSearch.aspx")
        ' The search page is posted with its named buttons and no event target. btnsearch replaces
        ' the result set with the matches.
        b.Post("Search/DocumentsSearch.aspx", "txttitle=Quarry", "btnsearch=Search")
        Assert.True(b.Status = 200, b.Html)
        Assert.Contains("Quarry permit", b.Html)
        Assert.DoesNotContain("Harbor permit", b.Html)
    End Sub

    <Fact>
    Public Sub DocumentSearch_Reduce_TakesTheMatchesOutOfThePreviousResults()
        For Each title In {"Mill permit", "Mill survey", "Dock permit"}
            _f.Scalar("INSERT INTO document (document_id, title, file_unc_path, clc_file_type, document_status, created_by_id, document_date, ol_client_id) VALUES (NEWID(), @p0, '/tmp/y.pdf', 'PDF', 'Active', @p1, GETDATE(), 1)", title, _f.AdminID)
        Next
        Dim b = LoggedIn()
        b.Get("Search/DocumentsSearch.aspx")
        ' The first search on "Mill" gives the result set {Mill permit, Mill survey}.
        b.Post("Search/DocumentsSearch.aspx", "txttitle=Mill", "btnsearch=Search")
        Assert.Contains("Mill survey", b.Html)
        b.Get("Search/DocumentsSearch.aspx")
        ' Reduce on "permit" removes the permit matches from that set, leaving {Mill survey}. The
        ' set survives the plain GET before it. Dock permit was never in the set, and Reduce does
        ' not add it.
        b.Post("Search/DocumentsSearch.aspx", "txttitle=permit", "btnreduce=Reduce")
        Assert.Contains("Mill survey", b.Html)
        Assert.DoesNotContain("Mill permit", b.Html)
        Assert.DoesNotContain("Dock permit", b.Html)
    End Sub

    <Fact>
    Public Sub DocumentSearch_ExtendOnTheContactName_AddsTheContactsDocuments()
        Dim contact As Guid = Guid.NewGuid(), doc As Guid = Guid.NewGuid(), plan As Guid = Guid.NewGuid()
        _f.Scalar("INSERT INTO contact (contact_id, contact_name) VALUES (@p0, 'Orla Quill')", contact)
        ' One statement inserts all three documents. Only survey and plan get known ids, for the
        ' contact links below.
        _f.Scalar("INSERT INTO document (document_id, title, file_unc_path, clc_file_type, document_status, created_by_id, document_date, ol_client_id) VALUES (@p0, 'Kiln survey', '/tmp/k.pdf', 'PDF', 'Active', @p1, GETDATE(), 1), (@p2, 'Kiln plan', '/tmp/k.pdf', 'PDF', 'Active', @p1, GETDATE(), 1), (NEWID(), 'Kiln permit', '/tmp/k.pdf', 'PDF', 'Active', @p1, GETDATE(), 1)", doc, _f.AdminID, plan)
        _f.Scalar("INSERT INTO document_contact (document_contact_id, document_id, contact_id, ol_client_id) VALUES (NEWID(), @p0, @p1, 1), (NEWID(), @p2, @p1, 1)", doc, contact, plan)
        Dim b = LoggedIn()
        b.Get("Search/DocumentsSearch.aspx")
        ' The first search leaves only the permit document in the result set.
        b.Post("Search/DocumentsSearch.aspx", "txttitle=Kiln permit", "btnsearch=Search")
        b.Get("Search/DocumentsSearch.aspx")
        ' Extend adds the documents whose contact name matches to the current set. With {permit}
        ' plus the contact's survey and plan, all three titles must appear.
        b.Post("Search/DocumentsSearch.aspx", "txtcontact_name_ft=Orla Quill", "btnextend=Extend")
        Assert.Contains("Kiln permit", b.Html)
        Assert.Contains("Kiln survey", b.Html)
        Assert.Contains("Kiln plan", b.Html)
    End Sub

    <Fact>
    Public Sub Finddocuments_OpensForTheUserAndSendsAnExpiredSessionToTheLogin()
        Dim b = LoggedIn()
        b.Get("DocumentManagement/Finddocuments.aspx")
        Assert.True(b.Status = 200, b.Html)
        Assert.Contains("name=""hdnFlavor""", b.Html)
        ' A Browser with no login gets a script that sends the top frame to the login page instead
        ' of the page's form. Hence its hidden hdnFlavor input is absent.
        Dim stranger = New Browser(_f).Get("DocumentManagement/Finddocuments.aspx")
        Assert.Contains("parent.parent.location.href='../Default.aspx'", stranger.Html)
        Assert.DoesNotContain("hdnFlavor", stranger.Html)
    End Sub

    <Fact>
    Public Sub FolderList_ListsTheFoldersAndHandsThePickedOneBack()
        Dim root = Path.Combine(Path.GetTempPath(), "aofolders_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(root, "Scratch"))
        Directory.CreateDirectory(Path.Combine(root, "Exports"))
        Dim b = LoggedIn()
        ' frm, txtBox and SelMode tell the picker who asked and which text box to fill.
        ' SpecificPath, URL-escaped, is the folder whose subfolders it lists.
        Dim url = "FolderList/folderlist.aspx?frm=UsersSync&txtBox=txtScratchFolder&RootFolder=&FileType=*&SelMode=Folder&SpecificPath=" & Uri.EscapeDataString(root)
        b.Get(url)
        Assert.True(b.Status = 200, b.Html)
        Assert.Contains("Exports", b.Html)
        ' The node's link posts back the tree's own argument for it.
        Dim pick = Regex.Match(b.Html, "__doPostBack\(&#39;tv&#39;,&#39;([^&]*)&#39;\)"">Scratch</a>")   ' the folder, by its name
        Assert.True(pick.Success, b.Html)
        b.Post(url, "__EVENTTARGET=tv", "__EVENTARGUMENT=" & pick.Groups(1).Value)
        ' Posting that argument answers with an updateWin call carrying the picked folder's path,
        ' ending in Scratch, and the text box name from txtBox.
        Assert.Matches("updateWin\('[^']*Scratch','txtScratchFolder'", b.Html)
    End Sub

    <Fact>
    Public Sub DocHelper_SendsTheDocumentWhenTheHelperCannotOpenIt()
        Dim root = DocRoot()
        Dim file = Path.Combine(root, "Storage", "memo.txt")
        Directory.CreateDirectory(Path.GetDirectoryName(file))
        IO.File.WriteAllText(file, "memo body")
        Dim b = LoggedIn()
        b.Get("DocumentManagement/DocHelper.aspx")
        ' The page puts the documents root into a value attribute, exactly as DocRoot returned it.
        Assert.Contains("value=""" & root & """", b.Html)   ' where the documents live, for the helper
        ' AppletFail is the fallback when the helper cannot open a file. The page is sent the
        ' file's path, URL-escaped, in hdnFURL and answers with the file's content.
        b.Post("DocumentManagement/DocHelper.aspx", "__EVENTTARGET=AppletFail", "__EVENTARGUMENT=", "hdnFURL=" & Uri.EscapeDataString(file))
        Assert.Equal("memo body", b.Html)
    End Sub

    <Fact>
    Public Sub ReportCenter_ContextReport_SendsTheListsReportToTheReportCenter()
        Dim b = LoggedIn()
        ' The space in the session name is URL-escaped. The report info later decrypts back to the
        ' plain name with the space.
        b.Get("Main/ReportCenter.aspx?LoadApp=CONTEXTREPORT&SessionName=" & Uri.EscapeDataString("ReportDocument_Document List"))
        Assert.Equal(302, b.Status)
        ' The Report Center request becomes a redirect to the report app with ContextReport and
        ' encrypted report info in the query string.
        Assert.Contains("/ReportCenter/Default.aspx?LoadApp=ContextReport&ReportCenterReportInfo=", b.Location)
        ' ParseQueryString is given the query from the "?" on, and ReportCenterReportInfo is read
        ' from it for decryption.
        Dim info = Web.HttpUtility.ParseQueryString(b.Location.Substring(b.Location.IndexOf("?"c)))
        Assert.Contains("&SessionName=ReportDocument_Document List", LorleNia.mdlEncryption.DoDecryptSafeMode(info("ReportCenterReportInfo")))
    End Sub

    <Fact>
    Public Sub ReportCenter_OpensTheReportCenterAppForTheUser()
        Dim b = LoggedIn()
        b.Get("Main/ReportCenter.aspx?LoadApp=REPORTCENTER")
        Assert.True(b.Status = 200, b.Html)
        ' The app is loaded in an iframe. Its src is HTML-decoded so &amp; separators become &
        ' before the query is parsed.
        Dim src = Web.HttpUtility.HtmlDecode(Regex.Match(b.Html, "<iframe[^>]*src=""([^""]*)""").Groups(1).Value)
        Assert.Contains("/ReportCenter/Default.aspx?LoadApp=ReportCenter&ReportCenterConfigInfo=", src)
        Dim info = Web.HttpUtility.ParseQueryString(src.Substring(src.IndexOf("?"c)))
        ' The decrypted config is itself a query string. It carries the user id, and DBConString,
        ' which is encrypted once more and decrypted on the next line.
        Dim config = LorleNia.mdlEncryption.DoDecryptSafeMode(info("ReportCenterConfigInfo"))
        Assert.Contains("&UserID=" & _f.AdminID.ToString(), config)
        Assert.Contains("Initial Catalog=AOTest", LorleNia.mdlEncryption.DoDecryptSafeMode(Web.HttpUtility.ParseQueryString(config)("DBConString")))
    End Sub

    <Fact>
    Public Sub EmailInfo_OpenedFromTheProjectDocuments_ShowsTheEmailAndSendsItsAttachment()
        Dim project = NewProject("DOC-112", "Ferry Hall")
        DocRoot()
        Dim doc As Guid = Guid.NewGuid(), contact As Guid = Guid.NewGuid()
        ' The email's document row is tied to the project both by clc_project_id and by a
        ' document_project row.
        _f.Scalar("INSERT INTO document (document_id, title, clc_file_type, document_status, clc_project_id, created_by_id, ol_client_id) VALUES (@p0, 'Re: roof', 'Email', 'Active', @p1, @p2, 1)", doc, project, _f.AdminID)
        _f.Scalar("INSERT INTO document_project (document_project_id, document_id, project_id, ol_client_id) VALUES (NEWID(), @p0, @p1, 1)", doc, project)
        Dim email As Guid = Guid.NewGuid()
        ' The email row links to the document through document_id. The parameters bind @p1 to the
        ' email id and @p0 to the document.
        _f.Scalar("INSERT INTO email (email_id, document_id, email_from, email_to, email_subject, email_text_body, email_sent_on, ol_client_id) VALUES (@p1, @p0, 'ann@example.com', 'bob@example.com', 'Re: roof', 'The roof is done.', GETDATE(), 1)", doc, email)
        ' Its attachment, where the sync stores it: the project folder's EmailAttachments\EmailID_<id>.
        _f.Scalar("INSERT INTO email_attachment (email_attachment_id, email_id, document_id, filepath, filename_original, ol_client_id) VALUES (NEWID(), @p0, @p1, @p2, 'roof.jpg', 1)", email, doc, "\EmailAttachments\EmailID_" & email.ToString())
        ' The attachment file is written where the record's relative path points under this
        ' project's folder, so the email page can find and send it.
        Dim stored = Path.Combine(DocRoot(), "Storage", "Project Docs", "DOC-112", "EmailAttachments", "EmailID_" & email.ToString())
        Directory.CreateDirectory(stored)
        IO.File.WriteAllText(Path.Combine(stored, "roof.jpg"), "roof photo")
        _f.Scalar("INSERT INTO contact (contact_id, contact_name, company_name) VALUES (@p0, 'Roy Roofer', 'Roof Co')", contact)
        ' The default contact, which the email page shows with the message.
        _f.Scalar("INSERT INTO document_contact (document_contact_id, document_id, contact_id, is_default_contact, ol_client_id) VALUES (NEWID(), @p0, @p1, 1, 1)", doc, contact)
        Dim b = LoggedIn()
        b.Get("Project/ProjectDetailView.aspx?pid=" & project.ToString() & "&Page=Project")
        b.Get("Project/ProjectDocuments.aspx")
        ' lnkViewAll lists the email document, whose row carries the window.open link to
        ' EmailInfo.aspx.
        b.Post("Project/ProjectDocuments.aspx", "__EVENTTARGET=lnkViewAll", "__EVENTARGUMENT=", "ddrowsel=15", "ddlOperator=AND")
        Dim link = Regex.Match(Web.HttpUtility.HtmlDecode(b.Html), "window\.open\('\.\./(DocumentManagement/EmailInfo\.aspx\?[^']*)'")
        Assert.True(link.Success, b.Html)
        b.Get(link.Groups(1).Value)
        Assert.True(b.Status = 200, b.Html)
        Assert.Contains("ann@example.com", b.Html)
        Assert.Contains("The roof is done.", b.Html)
        Assert.Contains("Roy Roofer", b.Html)
        ' The grid command Select$0 picks the first attachment row. The reply is the attachment
        ' file's content.
        b.Post(link.Groups(1).Value, "__EVENTTARGET=grid_attachment", "__EVENTARGUMENT=Select$0")
        Assert.Equal("roof photo", b.Html)
    End Sub

    <Fact>
    Public Sub EmailInfo_RemoveContact_TakesTheContactOffTheEmail()
        Dim doc As Guid = Guid.NewGuid(), contact As Guid = Guid.NewGuid(), hal As Guid = Guid.NewGuid()
        _f.Scalar("INSERT INTO document (document_id, title, clc_file_type, document_status, created_by_id, ol_client_id) VALUES (@p0, 'Re: gate', 'Email', 'Active', @p1, 1)", doc, _f.AdminID)
        _f.Scalar("INSERT INTO email (email_id, document_id, email_from, email_to, email_subject, email_text_body, email_sent_on, ol_client_id) VALUES (NEWID(), @p0, 'gil@example.com', 'ann@example.com', 'Re: gate', 'Gate fixed.', GETDATE(), 1)", doc)
        _f.Scalar("INSERT INTO contact (contact_id, contact_name, company_name) VALUES (@p0, 'Gil Gatesmith', 'Gate Co')", contact)
        _f.Scalar("INSERT INTO document_contact (document_contact_id, document_id, contact_id, is_default_contact, ol_client_id) VALUES (NEWID(), @p0, @p1, 1, 1)", doc, contact)
        _f.Scalar("INSERT INTO contact (contact_id, contact_name, company_name) VALUES (@p0, 'Hal Hinge', 'Gate Co')", hal)
        ' A second contact not marked default, so the email has two contact rows before any
        ' removal.
        _f.Scalar("INSERT INTO document_contact (document_contact_id, document_id, contact_id, is_default_contact, ol_client_id) VALUES (NEWID(), @p0, @p1, 0, 1)", doc, hal)
        Dim b = LoggedIn()
        Dim url = "DocumentManagement/EmailInfo.aspx?Id=" & doc.ToString() & "&Page=Project"
        b.Get(url)
        Assert.Contains("Gil Gatesmith", b.Html)
        ' Select$0 on the contacts grid takes off the contact in its first row. The assertions
        ' expect that row to be the default contact, leaving one link.
        PostForm(b, url, "__EVENTTARGET=grd_Contacts", "__EVENTARGUMENT=Select$0")
        Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM document_contact WHERE document_id = @p0", doc)))
        Assert.DoesNotContain("Gil Gatesmith", b.Html)
        ' A Delete command of the grid's row removes that row's link too.
        PostForm(b, url, "__EVENTTARGET=grd_Contacts", "__EVENTARGUMENT=Delete$0")
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM document_contact WHERE document_id = @p0", doc)))
    End Sub

    <Fact>
    Public Sub UserSync_SavesTheUsersSyncOptions_WhichTheSyncPageThenOffers()
        Dim b = LoggedIn()
        ' The preferences page is loaded first, before the sync tab page is requested.
        b.Get("Preference/Preference.aspx?Page=Preference")   ' the preferences page, which opens the user's tabs
        b.Get("Preference/pref_User_Sync.aspx")
        Assert.True(b.Status = 200, b.Html)
        Assert.Contains("Admin", b.Html)
        ' HTML forms omit unticked check boxes, so chkSyncEmails is simply not sent and saves as
        ' off. The two contacts and events boxes are sent as on.
        b.Post("Preference/pref_User_Sync.aspx", "__EVENTTARGET=lnkSave", "__EVENTARGUMENT=", "chkUseSync=on", "chkSyncContacts=on", "chkSyncEvents=on", "txtScratchFolder=/tmp/aosync", "ddType=Text", "ddOrAnd=AND")
        Assert.True(b.Status = 200, b.Html)
        Assert.Equal("/tmp/aosync", CStr(_f.Scalar("SELECT sync_folder FROM user_sync_options WHERE user_id = @p0", _f.AdminID)))
        Assert.Equal(1, CInt(_f.Scalar("SELECT use_sync_flag FROM user_sync_options WHERE user_id = @p0", _f.AdminID)))
        ' A Windows user agent gets the Windows form of the sync page, whose check boxes reflect
        ' the saved flags.
        b.UserAgent = "Mozilla/5.0 (Windows NT 10.0; Win64; x64)"
        b.Get("Sync/SyncOptions.aspx")
        Assert.Matches("<input id=""chkcontacts"" type=""checkbox"" name=""chkcontacts"" checked=""checked""", b.Html)
        Assert.DoesNotMatch("<input id=""chkemails"" type=""checkbox"" name=""chkemails"" checked", b.Html)
    End Sub

    <Fact>
    Public Sub UserSync_ForAnotherUserWhoHasSynced_SavesTheOptionsAsTheirs()
        Dim other As Guid = Guid.NewGuid()
        _f.Scalar("INSERT INTO user_table (user_id, user_logon, clc_user_name, is_active, status, ol_client_id) VALUES (@p0, 'syncsam', 'Sam Syncer', 1, 'Active', 1)", other)
        ' Sam has synced before: the options carry the time of the last sync.
        _f.Scalar("INSERT INTO user_sync_options (user_sync_options_id, user_id, use_sync_flag, sync_folder, last_sync_contacts, ol_client_id) VALUES (NEWID(), @p0, 1, '/old', @p1, 1)", other, DateTime.Now.AddDays(-1))
        Dim b = LoggedIn()
        b.Get("Preference/Preference.aspx?Page=Preference")
        b.Get("Preference/pref_User_Sync.aspx")
        ' Each user row starts with a hidden cell holding the user's GUID. The ids are lowercased
        ' because Guid.ToString gives lowercase hex, which Contains and IndexOf compare against.
        Dim ids = Regex.Matches(b.Html, "<tr[^>]*>\s*<td class=""hide"">([0-9a-fA-F-]{36})</td>").Cast(Of Match)().Select(Function(m) m.Groups(1).Value.ToLower()).ToList()
        Assert.Contains(other.ToString(), ids)
        ' hdnSelRowId is "<id>^^<row number>", with the row counted from 1. For example, the user
        ' at list index 2 gives "<id>^^3". This selects that user so the next save applies to
        ' them.
        PostForm(b, "Preference/pref_User_Sync.aspx", "__EVENTTARGET=SELECTROW", "__EVENTARGUMENT=", $"hdnSelRowId={other}^^{ids.IndexOf(other.ToString()) + 1}")
        PostForm(b, "Preference/pref_User_Sync.aspx", "__EVENTTARGET=lnkSave", "__EVENTARGUMENT=", "chkUseSync=on", "chkSyncEmails=on", "txtScratchFolder=/tmp/samsync", "ddType=Text", "ddOrAnd=AND")
        ' Sam's options, as the page shows them when Sam is picked again.
        b.Get("Preference/pref_User_Sync.aspx")
        PostForm(b, "Preference/pref_User_Sync.aspx", "__EVENTTARGET=SELECTROW", "__EVENTARGUMENT=", $"hdnSelRowId={other}^^{ids.IndexOf(other.ToString()) + 1}")
        Assert.Matches("<input(?=[^>]*name=""txtScratchFolder"")[^>]*value=""/tmp/samsync""", b.Html)
        ' The lookahead finds the txtLastSyncContacts input. The negative lookahead
        ' (?![^>]*value=) requires that the tag has no value attribute, so the last-sync time
        ' shown is empty.
        Assert.Matches("<input(?=[^>]*name=""txtLastSyncContacts"")(?![^>]*value=)[^>]*>", b.Html)   ' saving starts the sync afresh
        Assert.Matches("<input id=""chkSyncEmails"" type=""checkbox"" name=""chkSyncEmails"" checked=""checked""", b.Html)
    End Sub

    <Fact>
    Public Sub SyncOptions_OnAMac_HandsTheAppleScriptHelperItsFilesAndLastSyncs()
        ' The Admin's options are replaced with a known set: contacts and events on, emails off,
        ' chosen client apps, a sync folder and a last contacts sync time.
        _f.Scalar("DELETE FROM user_sync_options WHERE user_id = @p0", _f.AdminID)
        _f.Scalar("INSERT INTO user_sync_options (user_sync_options_id, user_id, use_sync_flag, sync_contacts_flag, sync_emails_flag, sync_events_flag, mac_contacts_client, mac_events_client, mac_email_client, sync_folder, last_sync_contacts, ol_client_id) VALUES (NEWID(), @p0, 1, 1, 0, 1, 'AddrBook', 'iCal', 'AppleMail', '/Users/ann/Sync', @p1, 1)", _f.AdminID, New DateTime(2026, 3, 4, 14, 5, 6))
        Dim b = LoggedIn()
        ' A Macintosh user agent gets the page version that fills the hidden fields for the script
        ' helper.
        b.UserAgent = "Mozilla/5.0 (Macintosh; Intel Mac OS X 14_1)"
        b.Get("Sync/SyncOptions.aspx")
        ' Reads the value attribute that follows a given name attribute in the same tag,
        ' HTML-decoded. It relies on name coming before value in the markup.
        Dim hidden = Function(name As String) Web.HttpUtility.HtmlDecode(Regex.Match(b.Html, "name=""" & name & """[^>]*value=""([^""]*)""").Groups(1).Value)
        Assert.True(hidden("hdnissyncenable") = "1", b.Html)
        ' The contacts export file path is the sync folder plus
        ' /Applescript/Exports/AO_Contact.mer.
        Assert.Equal("/Users/ann/Sync/Applescript/Exports/AO_Contact.mer", hidden("hdncontact"))
        Assert.Equal("sync_id_apple", hidden("hdncontactSyncID"))
        Assert.Equal("AddrBook", hidden("hdnContactSyncApp"))
        ' The last sync time is shown with a two-digit month and day, a four-digit year and a
        ' 12-hour clock with no leading zero on the hour, plus AM or PM.
        Assert.Equal("03/04/2026 2:05:06 PM", hidden("hdnLastSyncContacts"))
        Assert.Matches("<input id=""chkevents"" type=""checkbox"" name=""chkevents"" checked=""checked""", b.Html)
    End Sub

    <Fact>
    Public Sub SyncContacts_AnswersTheUsersSyncContactsAsAMerFile()
        Dim contact As Guid = Guid.NewGuid()
        _f.Scalar("INSERT INTO contact (contact_id, contact_name, job_title) VALUES (@p0, 'Sam Synced', 'Surveyor')", contact)
        ' The address has sync_flag set and tab 'Business'. Together with the user_sync_contact
        ' row below, this is what puts the contact in Admin's sync set.
        _f.Scalar("INSERT INTO address (address_id, contact_id, first_name, last_name, company_name, city, sync_flag, tab_name, ol_client_id) VALUES (NEWID(), @p0, 'Sam', 'Synced', 'Sync Survey', 'Dover', 1, 'Business', 1)", contact)
        _f.Scalar("INSERT INTO user_sync_contact (user_sync_contact_id, user_id, contact_id, flag_for_search, ol_client_id) VALUES (NEWID(), @p0, @p1, 1, 1)", _f.AdminID, contact)
        Dim b = LoggedIn()
        ' The handler's CustomCall picks the action. The other arguments are sent empty, so no
        ' last-sync date limits the set.
        b.Get("AOAjax.ashx?CustomCall=FindContactsToSync&MacContacts_Client=AddrBook&Attachments_Path=&LastSyncDate=&ContactID=&ClientCurrentTime=")
        Assert.Contains("Sam Synced", b.Html)
        Assert.Contains("Sync Survey", b.Html)
        Assert.Contains(contact.ToString(), b.Html)
    End Sub

    <Fact>
    Public Sub SyncEvents_AnswersTheUsersSyncEventsAsAMerFile()
        _f.Scalar("INSERT INTO event (name, event_date, start_datetime, ol_client_id) VALUES ('Roof inspection', @p0, @p0, 1)", DateTime.Today.AddDays(3).AddHours(9))
        ' event_id is a number the database assigns. MAX picks the row just inserted even if
        ' earlier runs left events with the same name.
        Dim id = CInt(_f.Scalar("SELECT MAX(event_id) FROM event WHERE name = 'Roof inspection'"))
        _f.Scalar("INSERT INTO user_sync_event (user_sync_event_id, user_id, event_id, flag_for_search, ol_client_id) VALUES (NEWID(), @p0, @p1, 1, 1)", _f.AdminID, id)
        Dim b = LoggedIn()
        b.Get("AOAjax.ashx?CustomCall=FindEventsToSync&MacEvents_Client=iCal&Attachments_Path=&LastSyncDate=&EventID=&ClientCurrentTime=")
        Assert.Contains("Roof inspection", b.Html)
    End Sub

    <Fact>
    Public Sub SyncDeletedItems_HandsTheAppTheEventsDeletedHereAndThenForgetsThem()
        _f.Scalar("INSERT INTO event (name, event_date, start_datetime, ol_client_id) VALUES ('Kiln firing', @p0, @p0, 1)", DateTime.Today.AddDays(5).AddHours(8))
        Dim id = CInt(_f.Scalar("SELECT MAX(event_id) FROM event WHERE name = 'Kiln firing'"))
        ' The sync link stores the id the calendar app knows the event by. After the delete this
        ' id is what the deleted-items reply must carry.
        _f.Scalar("INSERT INTO user_sync_event (user_sync_event_id, user_id, event_id, sync_id_apple, flag_for_search, ol_client_id) VALUES (NEWID(), @p0, @p1, 'ical-kiln-77', 1, 1)", _f.AdminID, id)
        Dim b = LoggedIn()
        b.Get("Cal/EventList.aspx?Page=Calendar")
        ' The event is deleted through the calendar list page, so the deletion goes through the
        ' page.
        PostForm(b, "Cal/EventList.aspx?Page=Calendar", "__EVENTTARGET=cmdPnlDeleteCurrentEvent", "__EVENTARGUMENT=", "hiddenEventID=" & id)   ' the user deletes the synced event
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM event WHERE event_id = @p0", id)))
        b.Get("AOAjax.ashx?CustomCall=PrepDeletedItemsMERFileString&Type=Events&ContactSyncID=sync_id_apple&EventSyncID=sync_id_apple&EmailSyncID=sync_id_apple&ContextSyncApp=iCal")
        ' The deleted-items reply has a quoted line pairing the app's sync id with the kind
        ' "Event".
        Assert.Contains("""ical-kiln-77"",""Event""", b.Html)
        ' After the app has been handed them, Delete_DeletedItems clears those deleted-item rows.
        b.Get("AOAjax.ashx?CustomCall=Delete_DeletedItems&Type=Events&ContextSyncApp=iCal")
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM sync_deleted_items WHERE sync_id_apple = 'ical-kiln-77'")))
    End Sub

    <Fact>
    Public Sub SyncEmails_AnswersTheEmailToSyncAsAMerFile()
        Dim doc As Guid = Guid.NewGuid(), email As Guid = Guid.NewGuid()
        _f.Scalar("INSERT INTO document (document_id, title, clc_file_type, document_status, created_by_id, ol_client_id) VALUES (@p0, 'Gutter quote', 'Email', 'Active', @p1, 1)", doc, _f.AdminID)
        _f.Scalar("INSERT INTO email (email_id, document_id, email_from, email_to, email_subject, email_text_body, email_sent_on, ol_client_id) VALUES (@p0, @p1, 'gus@example.com', 'ann@example.com', 'Gutter quote', 'Quote attached.', GETDATE(), 1)", email, doc)
        _f.Scalar("INSERT INTO user_sync_email (user_sync_email_id, user_id, email_id, ol_client_id) VALUES (NEWID(), @p0, @p1, 1)", _f.AdminID, email)
        Dim b = LoggedIn()
        ' EmailID names the one email to answer for. The email must also be in Admin's
        ' user_sync_email set.
        b.Get("AOAjax.ashx?CustomCall=FindEmailsToSync&MacEmail_Client=AppleMail&Attachments_Path=&LastSyncDate=&EmailID=" & email.ToString() & "&AttachmentList=&ClientCurrentTime=")
        Assert.Contains("Gutter quote", b.Html)
        Assert.Contains("gus@example.com", b.Html)
    End Sub

    <Fact>
    Public Sub SyncEmails_PutsTheEmailsAttachmentWhereTheHelperDownloadsIt()
        Dim project = NewProject("DOC-122", "Mast House")
        Dim doc As Guid = Guid.NewGuid(), email As Guid = Guid.NewGuid()
        _f.Scalar("INSERT INTO document (document_id, title, clc_file_type, document_status, clc_project_id, created_by_id, ol_client_id) VALUES (@p0, 'Mast drawings', 'Email', 'Active', @p1, @p2, 1)", doc, project, _f.AdminID)
        _f.Scalar("INSERT INTO document_project (document_project_id, document_id, project_id, ol_client_id) VALUES (NEWID(), @p0, @p1, 1)", doc, project)
        _f.Scalar("INSERT INTO email (email_id, document_id, email_from, email_to, email_subject, email_text_body, email_sent_on, ol_client_id) VALUES (@p0, @p1, 'max@example.com', 'ann@example.com', 'Mast drawings', 'See attached.', GETDATE(), 1)", email, doc)
        ' filename_used is set along with the original name. The stored attachment file below is
        ' written under that name.
        _f.Scalar("INSERT INTO email_attachment (email_attachment_id, email_id, document_id, filepath, filename_original, filename_used, ol_client_id) VALUES (NEWID(), @p0, @p1, @p2, 'mast-dwg-4471.pdf', 'mast-dwg-4471.pdf', 1)", email, doc, "\EmailAttachments\EmailID_" & email.ToString())
        _f.Scalar("INSERT INTO user_sync_email (user_sync_email_id, user_id, email_id, ol_client_id) VALUES (NEWID(), @p0, @p1, 1)", _f.AdminID, email)
        Dim stored = Path.Combine(DocRoot(), "Storage", "Project Docs", "DOC-122", "EmailAttachments", "EmailID_" & email.ToString())
        Directory.CreateDirectory(stored)
        IO.File.WriteAllText(Path.Combine(stored, "mast-dwg-4471.pdf"), "drawing")
        Dim b = LoggedIn()
        ' SetErrorSystem is called first so the download list starts empty, which the next two
        ' lines check.
        b.Get("AOAjax.ashx?CustomCall=SetErrorSystem")   ' the helper's start: an empty download folder
        b.Get("AOAjax.ashx?CustomCall=DownloadAttachmentsToClient")
        Assert.Equal("", b.Html)
        ' Finding the email to sync also stages its attachment, so the download list now names it.
        b.Get("AOAjax.ashx?CustomCall=FindEmailsToSync&MacEmail_Client=AppleMail&Attachments_Path=&LastSyncDate=&EmailID=" & email.ToString() & "&AttachmentList=&ClientCurrentTime=")
        Assert.Contains("mast-dwg-4471.pdf", b.Html)
        b.Get("AOAjax.ashx?CustomCall=DownloadAttachmentsToClient")
        ' The download list is comma separated. The attachment's name must be one of its entries.
        Assert.Contains("mast-dwg-4471.pdf", b.Html.Split(","c))
        ' Staged files are served from Sync/Landings by name with their stored content.
        b.Get("Sync/Landings/mast-dwg-4471.pdf")
        Assert.Equal("drawing", b.Html)
        ' SetErrorSystem is called once more to empty the folder so later tests start clean.
        b.Get("AOAjax.ashx?CustomCall=SetErrorSystem")   ' the folder emptied again
    End Sub

    <Fact>
    Public Sub SyncDone_StoresTheTimeOfTheUsersLastEventSync()
        _f.Scalar("DELETE FROM user_sync_options WHERE user_id = @p0", _f.AdminID)
        _f.Scalar("INSERT INTO user_sync_options (user_sync_options_id, user_id, use_sync_flag, mac_events_client, ol_client_id) VALUES (NEWID(), @p0, 1, 'iCal', 1)", _f.AdminID)
        Dim b = LoggedIn()
        b.Get("AOAjax.ashx?CustomCall=UpdateLastSyncDate&Type=Events")
        ' Only last_sync_events gets the current time. The ±5-minute window allows for clock skew
        ' between the database and the test machine.
        Assert.InRange(CDate(_f.Scalar("SELECT last_sync_events FROM user_sync_options WHERE user_id = @p0", _f.AdminID)), DateTime.Now.AddMinutes(-5), DateTime.Now.AddMinutes(5))
        ' The other types are left untouched. last_sync_contacts stays NULL.
        Assert.True(IsDBNull(_f.Scalar("SELECT last_sync_contacts FROM user_sync_options WHERE user_id = @p0", _f.AdminID)))
    End Sub

    <Fact>
    Public Sub SyncUpload_WritesTheHelpersFileWhereItNamesIt()
        Dim target = Path.Combine(Path.GetTempPath(), "aoupload_" & Guid.NewGuid().ToString("N"), "Contacts", "card.vcf")
        Dim b = LoggedIn()
        ' The file's full path goes URL-escaped in FileNamePath and the body is the content. The
        ' Contacts folder does not exist beforehand, so the handler must create it.
        b.PostJson("AOAjax.ashx?CustomCall=SaveUploadedFile&FileNamePath=" & Uri.EscapeDataString(target), "BEGIN:VCARD")
        Assert.Equal("BEGIN:VCARD", IO.File.ReadAllText(target))
    End Sub

    <Fact>
    Public Sub SyncControlFile_TurnsOnTheAskedCommandForTheApps()
        Dim b = LoggedIn()
        ' ExportFolder and EmailAttachmentFolder are sent as slash paths. Type names the command
        ' to switch on in the control file.
        b.Get("AOAjax.ashx?CustomCall=PrepAppleScriptControlFile&Type=SYNC_CONTACTS&LastSyncDate=&ExportFolder=/Users/ann/Sync/Exports&EmailAttachmentFolder=/Users/ann/Sync/Att&ContactApp=AddrBook&EventApp=iCal&EmailApp=AppleMail&ClientCurrentTime=")
        Assert.Contains("APP_CONTACT=AddrBook", b.Html)
        ' Slashes in the export folder become colons, so /Users/ann/Sync/Exports becomes
        ' :Users:ann:Sync:Exports.
        Assert.Contains("MER_PATH=:Users:ann:Sync:Exports", b.Html)
        ' The patterns allow any spacing around "=". SYNC_CONTACTS, the asked type, is ON and
        ' SYNC_EMAILS is OFF.
        Assert.Matches("SYNC_CONTACTS\s*=\s*ON", b.Html)
        Assert.Matches("SYNC_EMAILS\s*=\s*OFF", b.Html)
    End Sub

    <Fact>
    Public Sub SyncJnlp_AnswersTheUsersLaunchFileWithTheConnectionForTheHelper()
        Dim b = LoggedIn()
        b.UserAgent = "Mozilla/5.0 (Windows NT 10.0; Win64; x64)"
        b.Get("Sync/SyncOptions.aspx")
        ' What the Windows page hands the helper: the user and the encrypted connection (URL-encoded).
        Dim connection = Regex.Match(b.Html, "name=""hdnhdnArchiOfficeConnection""[^>]*value=""([^""]*)""").Groups(1).Value
        ' The hidden value is URL-encoded. Once unescaped it starts with the prefix the helper
        ' expects.
        Assert.True(Uri.UnescapeDataString(connection).StartsWith("AO_ENCRYPTED_CONNECTION_"), b.Html)
        ' MagicString is the user id, "~", then the connection value still URL-escaped, as the
        ' page hands it over.
        b.Get("AOAjax.ashx?CustomCall=GenerateJnlp&Mode=Sync&BaseURL=" & Uri.EscapeDataString(_f.BaseUrl) & "&MagicString=" & _f.AdminID.ToString() & "~" & connection)
        ' The launch file is fetched from the JavaWebStart Temp folder, named after the user id.
        b.Get("Sync/JavaWebStart/Temp/SyncHelperApp_" & _f.AdminID.ToString() & ".jnlp")
        Assert.True(b.Status = 200, b.Html)
        Assert.Matches("<jnlp [^>]*codebase=""http://[^""]*/Sync/JavaWebStart/""", b.Html)
        ' The arguments are read in document order and HTML-decoded. The first is the magic string
        ' and the rest are the mode and the base URL.
        Dim args = Regex.Matches(b.Html, "<argument>([^<]*)</argument>").Cast(Of Match)().Select(Function(a) Web.HttpUtility.HtmlDecode(a.Groups(1).Value)).ToArray()
        Dim magic = args(0).Split("~"c)
        Assert.Equal(_f.AdminID.ToString(), magic(0))
        ' The second half of the magic string is the connection string in Base64. Decoded as
        ' UTF-8, it must name the test catalog.
        Assert.Contains("Initial Catalog=AOTest", Text.Encoding.UTF8.GetString(Convert.FromBase64String(magic(1))))
        ' Asserts that the two arguments after the magic string are "Sync" and the fixture's base
        ' URL, in that order.
        Assert.Equal({"Sync", _f.BaseUrl}, args.Skip(1))
    End Sub

    <Fact>
    Public Sub SyncFinalize_AddsTheContactsMadeOnTheMac()
        Dim fields(59) As String
        ' Every slot starts as "" so String.Join writes each of the 60 fields, and positions stay
        ' aligned.
        For n As Integer = 0 To 59 : fields(n) = "" : Next
        ' Slot 0 holds "0" and slot 1 the app's id for the contact. Slots 9, 10, 12 and 13 are
        ' company, full name, first and last name, 17 the city and 25 a phone number. Empty slots
        ' are left empty.
        fields(0) = "0" : fields(1) = "apple-771" : fields(9) = "Maple Works" : fields(10) = "Mia Maple" : fields(12) = "Mia" : fields(13) = "Maple" : fields(17) = "Salem" : fields(25) = "555-0142"
        ' The MER text is a header, the "|^|" separator, then the fields joined by "|<|".
        Dim mer = "header|^|" & String.Join("|<|", fields)
        Dim b = LoggedIn()
        b.Post("AOAjax.ashx?CustomCall=FinalizeSync&Type=Contacts&SyncApp=AddrBook&MoreEmailInfo=&FinalMERFile=" & Uri.EscapeDataString(mer))
        ' The new contact must have an address row carrying the city from slot 17.
        Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM contact c INNER JOIN address a ON a.contact_id = c.contact_id WHERE c.contact_name = 'Mia Maple' AND a.city = 'Salem'")))
        ' The phone number in slot 25 is stored as the contact's communications row with
        ' system_type_id 1.
        Assert.Equal("555-0142", CStr(_f.Scalar("SELECT m.description FROM communications m INNER JOIN contact c ON c.contact_id = m.contact_id WHERE c.contact_name = 'Mia Maple' AND m.system_type_id = 1")))
    End Sub

    <Fact>
    Public Sub SyncFinalize_StoresTheMacsEmailWithAnAttachment_WhoseAddressesNoContactHas()
        Dim fields(24) As String
        For n As Integer = 0 To 24 : fields(n) = "" : Next
        ' Slot 2 is the sent time: today's date in invariant MM/dd/yyyy form plus a 12-hour time.
        ' The invariant format keeps the date independent of the machine's culture.
        fields(0) = "0" : fields(1) = "mail-7c" : fields(2) = DateTime.Today.ToString("MM/dd/yyyy", Globalization.CultureInfo.InvariantCulture) & " 9:15:00 AM"
        ' The folder is "Inbox", which names no project. Slots 6 and 7 carry the attachment's
        ' original and encoded names.
        fields(4) = "Inbox" : fields(6) = "memo.pdf" : fields(7) = "enc-memo-1"
        fields(11) = "Memo attached." : fields(14) = "quinn@example.com" : fields(16) = "Weekly memo" : fields(17) = "rae@example.com"
        Dim b = LoggedIn()
        b.Post("AOAjax.ashx?CustomCall=FinalizeSync&Type=Emails&SyncApp=AppleMail&MoreEmailInfo=&FinalMERFile=" & Uri.EscapeDataString("header|^|" & String.Join("|<|", fields)))
        ' The email is stored and joined to Admin's sync set under the app's id from slot 1, even
        ' though neither address matches a contact.
        Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM email e INNER JOIN user_sync_email s ON s.email_id = e.email_id WHERE e.email_subject = 'Weekly memo' AND s.sync_id_apple = 'mail-7c'")))
    End Sub

    <Fact>
    Public Sub SyncFinalize_AddsTheEventMadeOnTheMacToItsProject()
        Dim project = NewProject("DOC-125", "Pond Barn")
        Dim fields(24) As String
        For n As Integer = 0 To 24 : fields(n) = "" : Next
        Dim day = DateTime.Today.AddDays(2).ToString("MM/dd/yyyy", Globalization.CultureInfo.InvariantCulture)
        ' The event name "[DOC-125]:Site walk" carries the project number in brackets. The part
        ' after the colon becomes the name. Slots 10 and 11 are start and end on the same day.
        fields(0) = "0" : fields(1) = "ical-pond-5" : fields(9) = "[DOC-125]:Site walk" : fields(10) = day & " 9:00:00 AM" : fields(11) = day & " 11:00:00 AM" : fields(13) = "Walk the site" : fields(14) = "0"
        Dim b = LoggedIn()
        b.Post("AOAjax.ashx?CustomCall=FinalizeSync&Type=Events&SyncApp=iCal&MoreEmailInfo=&FinalMERFile=" & Uri.EscapeDataString("header|^|" & String.Join("|<|", fields)))
        ' The duration comes from start 9:00 and end 11:00, which gives 2.0 hours. The event must
        ' be on the project named by the bracketed number.
        Assert.Equal(2.0, CDbl(_f.Scalar("SELECT duration FROM event WHERE name = 'Site walk' AND project_id = @p0", project)))
        Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM user_sync_event s INNER JOIN event e ON e.event_id = s.event_id WHERE e.name = 'Site walk' AND s.sync_id_apple = 'ical-pond-5'")))
    End Sub

    <Fact>
    Public Sub SyncFinalize_FilesTheMacsEmailWithItsAttachmentOnTheProject()
        Dim project = NewProject("DOC-111", "Cove House")
        DocRoot()
        Dim fields(24) As String
        For n As Integer = 0 To 24 : fields(n) = "" : Next
        fields(0) = "0" : fields(1) = "mail-9a" : fields(2) = DateTime.Today.ToString("MM/dd/yyyy", Globalization.CultureInfo.InvariantCulture) & " 10:30:00 AM"
        ' The folder "Project Emails\DOC-111:Cove House" names the project by its number, so the
        ' email is filed on that project.
        fields(4) = "Project Emails\DOC-111:Cove House" : fields(6) = "plan.pdf" : fields(7) = "enc-plan-1"
        fields(11) = "Plans attached." : fields(14) = "ned@example.com" : fields(16) = "Revised plans" : fields(17) = "ann@example.com"
        Dim b = LoggedIn()
        b.Post("AOAjax.ashx?CustomCall=FinalizeSync&Type=Emails&SyncApp=AppleMail&MoreEmailInfo=&FinalMERFile=" & Uri.EscapeDataString("header|^|" & String.Join("|<|", fields)))
        ' The reply lists the attachments the helper must upload, each entry ending in ";". This
        ' one is listed by its encoded name.
        Assert.Contains("enc-plan-1;", b.Html)   ' the attachment the helper is to upload, and where
        Dim email = _f.Scalar("SELECT e.email_id FROM email e INNER JOIN document_project dp ON dp.document_id = e.document_id WHERE dp.project_id = @p0 AND e.email_subject = 'Revised plans'", project)
        Assert.NotNull(email)
        Assert.Equal("enc-plan-1", CStr(_f.Scalar("SELECT filename_encoded FROM email_attachment WHERE email_id = @p0 AND filename_original = 'plan.pdf'", email)))
        ' The helper then uploads the attachment's bytes, which land in the project's e-mail attachments folder.
        b.PostJson("AOAjax.ashx?CustomCall=SaveUploadedEmailAttachment&FileNamePath=" & Uri.EscapeDataString("EmailID_" & email.ToString() & "^plan.pdf"), "plan bytes")
        Assert.Equal("True", b.Html)
        ' The upload lands in the project's EmailAttachments\EmailID_<id> folder, under the
        ' documents root that DocRoot returns.
        Assert.Equal("plan bytes", IO.File.ReadAllText(Path.Combine(DocRoot(), "Storage", "Project Docs", "DOC-111", "EmailAttachments", "EmailID_" & email.ToString(), "plan.pdf")))
    End Sub

    <Fact>
    Public Sub SyncUpload_AContactsEmailAttachmentWithNoPathOfItsOwn_LandsInTheContactsFolder()
        Dim root = DocRoot()
        Dim doc As Guid = Guid.NewGuid(), contact As Guid = Guid.NewGuid(), email As Guid = Guid.NewGuid()
        _f.Scalar("INSERT INTO document (document_id, title, clc_file_type, document_status, created_by_id, ol_client_id) VALUES (@p0, 'Quote', 'Email', 'Active', @p1, 1)", doc, _f.AdminID)
        _f.Scalar("INSERT INTO contact (contact_id, contact_name, company_name) VALUES (@p0, 'Quinn Quote', 'Quote Co')", contact)
        _f.Scalar("INSERT INTO document_contact (document_contact_id, document_id, contact_id, is_default_contact, ol_client_id) VALUES (NEWID(), @p0, @p1, 1, 1)", doc, contact)
        _f.Scalar("INSERT INTO email (email_id, document_id, email_from, email_subject, ol_client_id) VALUES (@p0, @p1, 'quinn@example.com', 'Quote', 1)", email, doc)
        ' The attachment has no filepath, and its email's document is not on any project.
        _f.Scalar("INSERT INTO email_attachment (email_attachment_id, email_id, document_id, filepath, filename_original, ol_client_id) VALUES (NEWID(), @p0, @p1, NULL, 'quote.pdf', 1)", email, doc)
        Dim b = LoggedIn()
        b.PostJson("AOAjax.ashx?CustomCall=SaveUploadedEmailAttachment&FileNamePath=" & Uri.EscapeDataString("EmailID_" & email.ToString() & "^quote.pdf"), "quote bytes")
        Assert.Equal("True", b.Html)
        ' With no path of its own, the attachment lands in the default contact's folder,
        ' Storage\Contact Docs\C<contact id>.
        Assert.Equal("quote bytes", IO.File.ReadAllText(Path.Combine(root, "Storage", "Contact Docs", "C" & contact.ToString(), "quote.pdf")))
    End Sub

    <Fact>
    Public Sub SyncRequirements_RefuseAUserWhoseSyncIsOff()
        _f.Scalar("DELETE FROM user_sync_options WHERE user_id = @p0", _f.AdminID)
        _f.Scalar("INSERT INTO user_sync_options (user_sync_options_id, user_id, use_sync_flag, mac_contacts_client, mac_events_client, mac_email_client, ol_client_id) VALUES (NEWID(), @p0, 0, 'AddrBook', 'iCal', 'AppleMail', 1)", _f.AdminID)
        Dim b = LoggedIn()
        b.Get("AOAjax.ashx?CustomCall=CheckSyncRequirements")
        ' With use_sync_flag 0 the check answers with the message that sync is off for this user.
        Assert.Contains("You have turned off Sync for the current User in Preferences.", b.Html)
        _f.Scalar("UPDATE user_sync_options SET use_sync_flag = 1 WHERE user_id = @p0", _f.AdminID)
        b.Get("AOAjax.ashx?CustomCall=CheckSyncRequirements")
        ' Once the flag is 1 the same check answers with nothing.
        Assert.Equal("", b.Html)
    End Sub

End Class
