Imports System.Text.RegularExpressions

''' <summary>
''' A project's New RFI (one record, its contacts) and the search pages' hand-over to their lists, over
''' HTTP as the pages' own scripts call them.
''' </summary>
<Collection("WebApp")>
Public Class RfiSearchScriptTests
    Private ReadOnly _f As WebAppFixture

    Public Sub New(f As WebAppFixture)
        _f = f
    End Sub

    ''' <summary>A project with the Admin user on its team, and the RFI view its Logs tab's New RFI link opens,
    ''' with the detail page its startup script loads into the frame (which makes the record).</summary>
    Private Function NewRfi(ByVal number As String, ByRef project As Guid) As Browser
        project = Guid.NewGuid()
        _f.Scalar("INSERT INTO project (project_id, project_number, project_name, status, ol_client_id) VALUES (@p0, @p1, 'RFI House', 'Active', 1)", project, number)
        _f.Scalar("INSERT INTO project_member (project_member_id, project_id, user_id, flag_active, ol_client_id) VALUES (NEWID(), @p0, @p1, 1, 1)", project, _f.AdminID)
        Dim b = New Browser(_f).Login("Admin", "Admin", NameOf(RfiSearchScriptTests))
        b.Get("Project/ProjectDetailView.aspx?pid=" & project.ToString() & "&Page=Project").Get("Project/ProjectLogs.aspx")
        Dim link As String = Regex.Match(b.Html, "window\.open\('(ProjectRFIDetailView\.aspx\?[^']*)' \+").Groups(1).Value   ' New RFI
        b.Get("Project/" & link & Regex.Match(b.Html, "id=""hdnProjectIDForSBMTL"" value=""([^""]*)""").Groups(1).Value)
        Assert.Equal(200, b.Status)
        Assert.Single(Regex.Matches(b.Html, "getElementById\('frameDetail'\)\.src ="))   ' one load of the record's frame
        Dim frame As Match = Regex.Match(b.Html, "RefreshbottomGrid\('([^']*)','([^']*)'\)")
        Return b.Get("Project/ProjectRFIDetail.aspx?Page=Project&Project_ID=" & frame.Groups(1).Value & "&RFI_ID=" & frame.Groups(2).Value)
    End Function

    <Fact>
    Public Sub NewRfi_FromTheProjectLogs_MakesOneRfi()
        Dim project As Guid
        Dim b = NewRfi("RQ-1001", project)
        Assert.Equal(200, b.Status)
        Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM rfi_project WHERE project_id = @p0", project)))
    End Sub

    <Fact>
    Public Sub RfiDetail_AddContact_AddsThePickedProjectContact()
        Dim project As Guid
        NewRfi("RQ-1002", project)
        Dim rfi As Guid = CType(_f.Scalar("SELECT rfi_id FROM rfi_project WHERE project_id = @p0", project), Guid)
        Dim page As String = "Project/ProjectRFIDetail.aspx?Page=Project&Project_ID=" & project.ToString() & "&RFI_ID=" & rfi.ToString()
        Dim b = New Browser(_f).Login("Admin", "Admin", NameOf(RfiSearchScriptTests)).Get(page)
        Dim admin As String = Regex.Match(b.Html, "<option value=""([^""]+)"">Admin</option>").Groups(1).Value
        ' The button's script hands the picked contact to the field the code reads.
        Assert.Contains("document.getElementById('hdn_contact').value = document.getElementById('ddlprojectContact').value;", Web.HttpUtility.HtmlDecode(Regex.Match(b.Html, "<input[^>]*id=""btnAddContact""[^>]*>").Value))
        b.Submit(page, "ddlprojectContact=" & admin, "hdn_contact=" & admin, "btnAddContact=btnAddContact")
        Assert.Equal(200, b.Status)
        Assert.Matches("<td>Admin</td>", Regex.Match(b.Html, "<table[^>]*id=""gridContact"".*?</table>", RegexOptions.Singleline).Value)
        Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM rfi_contact WHERE rfi_id = @p0 AND contact_id = @p1", rfi, Guid.Parse(admin))))
    End Sub

    <Theory>
    <InlineData("Search/ChecklistTaskSearch.aspx")>
    <InlineData("Search/SubmittalsSearch.aspx")>
    Public Sub Search_HandsOverToItsList_AsTheOnlyDocument(ByVal page As String)
        Dim b = New Browser(_f).Login("Admin", "Admin", NameOf(RfiSearchScriptTests))
        ' Mono left the search page rendering after its list at random; a few searches show it.
        For i As Integer = 1 To 4
            b.Get(page)
            b.Post(page, "btnsearch=btnsearch")
            Assert.Equal(200, b.Status)
            Assert.Single(Regex.Matches(b.Html, "Sys\.Application\.initialize\(\);"))   ' MS AJAX loaded once
        Next
    End Sub
End Class
