Imports System.Text.RegularExpressions

''' <summary>
''' The log pages' links name their pages with the files' own case (xsp4 answers 404 for another case
''' until the page's folder is compiled), and the drawing, submittal and note detail pages add a
''' project contact to the record and show it with its delete button.
''' </summary>
<Collection("WebApp")>
Public Class LogLinksContactsTests
    Private ReadOnly _f As WebAppFixture

    Public Sub New(f As WebAppFixture)
        _f = f
    End Sub

    <Fact>
    Public Sub ContactLog_DrawingLink_NamesItsPageWithTheFilesCase()
        Dim contact As Guid = Guid.NewGuid(), drawing As Guid = Guid.NewGuid()
        _f.Scalar("INSERT INTO contact (contact_id, contact_name, company_name) VALUES (@p0, 'Lena Links', 'Links Corp')", contact)
        _f.Scalar("INSERT INTO address (address_id, contact_id, tab_number, ol_client_id) VALUES (NEWID(), @p0, 1, 1)", contact)
        _f.Scalar("INSERT INTO drawing (drawing_id, drawing_nr, title, date_issued, created_by_id, ol_client_id) VALUES (@p0, 'L-1', 'Link plan', @p1, @p2, 1)", drawing, DateTime.Today, _f.AdminID)
        _f.Scalar("INSERT INTO drawing_contact (drawing_contact_id, drawing_id, contact_id, ol_client_id) VALUES (NEWID(), @p0, @p1, 1)", drawing, contact)
        Dim b = New Browser(_f).Login("Admin", "Admin", NameOf(LogLinksContactsTests))
        b.Get("Contact/ContactEdit.aspx?Page=Contact&ContactId=" & contact.ToString()).Get("Contact/Contact_Log.aspx")
        Dim link As String = Regex.Match(Web.HttpUtility.HtmlDecode(b.Html), "window\.open\('\.\./Project/([^'?]+)\?[^']*drawingID=" & drawing.ToString(), RegexOptions.IgnoreCase).Groups(1).Value
        Dim root As String = AppContext.BaseDirectory
        Do Until File.Exists(Path.Combine(root, "Directory.Build.props"))
            root = Path.GetDirectoryName(root.TrimEnd("/"c))
        Loop
        Assert.Contains(link, Directory.GetFiles(Path.Combine(root, "001_ArchiOffice/src/Project")).Select(Function(x) Path.GetFileName(x)))
    End Sub

    ''' <summary>A project with the Admin user on its team; the record is made by its detail page opened
    ''' as the project's Logs tab opens it, then the page's Add contact adds Admin and its delete button
    ''' removes it again.</summary>
    <Theory>
    <InlineData("drawing", "Project/ProjectDrawingDetailView.aspx", "Project/ProjectDrawingDetail.aspx")>
    <InlineData("submittal", "", "Project/ProjectSubmittalDetailview.aspx")>
    <InlineData("note", "", "Project/ProjectNotesDetailview.aspx")>
    Public Sub DetailPage_AddContact_ShowsItWithItsDeleteButton(ByVal record As String, ByVal view As String, ByVal page As String)
        Dim project As Guid = Guid.NewGuid()
        _f.Scalar("INSERT INTO project (project_id, project_number, project_name, status, ol_client_id) VALUES (@p0, @p1, 'Contact House', 'Active', 1)", project, "LC-" & record)
        _f.Scalar("INSERT INTO project_member (project_member_id, project_id, user_id, flag_active, ol_client_id) VALUES (NEWID(), @p0, @p1, 1, 1)", project, _f.AdminID)
        Dim b = New Browser(_f).Login("Admin", "Admin", NameOf(LogLinksContactsTests))
        b.Get("Project/ProjectDetailView.aspx?pid=" & project.ToString() & "&Page=Project").Get("Project/ProjectLogs.aspx")
        Dim query As String = "?Page=Project&LogPage=Project&Project_ID=" & project.ToString()
        If view <> "" Then b.Get(view & query)   ' the drawing's view loads its record page into a frame
        page &= query
        b.Get(page)
        Dim admin As String = Regex.Match(b.Html, "<select name=""ddlprojectContact"".*?<option value=""([^""]+)"">Admin</option>", RegexOptions.Singleline).Groups(1).Value
        b.Submit(page, "ddlprojectContact=" & admin, "hdn_contact=" & admin, "hdnContactName=Admin", "btnAddContact=btnAddContact")
        Dim grid As String = Regex.Match(b.Html, "<table[^>]*id=""gridContact"".*?</table>", RegexOptions.Singleline).Value
        Assert.Contains("<td>Admin</td>", grid)
        Assert.Contains("name=""gridContact$ctl01$lnkDelete""", grid)
        Dim count As String = $"SELECT COUNT(*) FROM {record}_contact c INNER JOIN {record}_project p ON p.{record}_id = c.{record}_id WHERE p.project_id = @p0 AND c.contact_id = @p1"
        Assert.Equal(1, CInt(_f.Scalar(count, project, Guid.Parse(admin))))
        b.Submit(page, "gridContact$ctl01$lnkDelete.x=5", "gridContact$ctl01$lnkDelete.y=5")
        Assert.Equal(0, CInt(_f.Scalar(count, project, Guid.Parse(admin))))
    End Sub
End Class
