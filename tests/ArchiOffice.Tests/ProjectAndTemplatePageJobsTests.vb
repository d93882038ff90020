Imports System.Text.RegularExpressions

''' <summary>
''' Opening a project from the list, a new project picked
''' from a template, a template uploaded in Preferences > Documents > Templates and a new document's
''' folder tree. Each posts only what the page's own script or a click posts.
''' </summary>
<Collection("WebApp")>
Public Class ProjectAndTemplatePageJobsTests
    Private ReadOnly _f As WebAppFixture

    Public Sub New(f As WebAppFixture)
        _f = f
    End Sub

    Private Function LoggedIn() As Browser
        Dim b = New Browser(_f).Login("Admin", "Admin", NameOf(ProjectAndTemplatePageJobsTests))
        Assert.Equal(302, b.Status)
        Return b
    End Function

    Private Function NewProject(ByVal number As String, ByVal name As String, ByVal status As String) As Guid
        Dim id As Guid = Guid.NewGuid()
        _f.Scalar("INSERT INTO project (project_id, project_number, project_name, status, folder, ol_client_id) VALUES (@p0, @p1, @p2, @p3, @p1, 1)", id, number, name, status)
        Return id
    End Function

    <Fact>
    Public Sub ProjectList_OpenButton_GoesToTheProjectInsteadOfPostingBack()
        Dim project = NewProject("MJ-101", "Pier Shed", "Active")
        Dim b = LoggedIn().Get("Project/ProjectList.aspx")
        b.Post("Project/ProjectList.aspx", "__EVENTTARGET=lnkAll", "__EVENTARGUMENT=")
        ' The image button's click leaves for the project; without "return false" the form's own submit wins.
        Assert.Matches("onclick=""window.location=&#39;../Project/ProjectDetailView.aspx\?pid=" & project.ToString() & "[^""]*&#39;;return false;""", b.Html)
    End Sub

    <Fact>
    Public Sub AddNewProject_ATemplatePickedFirst_IsTakenWithNoTypeChosen()
        NewProject("MJ-T1", "Pier Template", "Template")
        Const page As String = "Project/ProjectAddNewProject.aspx?p_name=Project"
        Dim b = LoggedIn().Get(page)
        Dim link = Regex.Match(b.Html, "__doPostBack\(&#39;(gridTemplates[^&]+)&#39;,&#39;&#39;\)"">Pier Template<")
        Assert.True(link.Success, b.Html)
        ' No project type ticked: the radio group posts nothing.
        b.Post(page, "__EVENTTARGET=" & link.Groups(1).Value, "__EVENTARGUMENT=")
        Assert.True(b.Status = 200, b.Html)
        Assert.DoesNotContain("Invalid postback", b.Html)
    End Sub

    <Fact>
    Public Sub DocumentsTemplate_AnUploadedTemplate_IsKeptUnderThePathTheNewDocumentLooksItUpBy()
        Dim root As String = Path.Combine(Path.GetTempPath(), "aotemplates_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(root)
        Dim before = _f.Scalar("SELECT doc_storage_path_win FROM preferences")
        _f.Scalar("UPDATE preferences SET doc_storage_path_win = @p0", root)
        Try
            Dim b = LoggedIn().Get("Preference/Preference.aspx?Page=Preference").Get("Preference/DocumentsTemplate.aspx")
            ' The templates' root is selected; the file picker's change posts Attach_Document.
            b.PostFile("Preference/DocumentsTemplate.aspx", "dlgFileUpload", "Notice.txt", Text.Encoding.UTF8.GetBytes("Notice"), "__EVENTTARGET=Attach_Document", "__EVENTARGUMENT=")
            Assert.True(File.Exists(Path.Combine(root, "Notice.txt")), b.Html)
            Assert.Equal(Path.Combine(root, "Notice.txt").Replace("/", "\"), _f.Scalar("SELECT file_unc_path FROM pref_document_template WHERE file_name = 'Notice.txt'"))
        Finally
            _f.Scalar("UPDATE preferences SET doc_storage_path_win = @p0", If(before, DBNull.Value))
        End Try
    End Sub

    <Fact>
    Public Sub NewContactDocument_ProjectFolders_GiveTheirPathInTheFormTheScriptSplits()
        Dim project = NewProject("MJ-102", "Pier Office", "Active")
        _f.Scalar("UPDATE preferences SET doc_link_path_win = @p0 WHERE ISNULL(doc_link_path_win, '') = ''", Path.Combine(Path.GetTempPath(), "aodocs_" & Guid.NewGuid().ToString("N")))
        Dim folder = Path.Combine(CStr(_f.Scalar("SELECT TOP 1 doc_link_path_win FROM preferences")), "Storage", "Project Docs", "MJ-102", "Minutes")
        Directory.CreateDirectory(folder)
        Dim b = LoggedIn().Get("Project/ProjectDetailView.aspx?pid=" & project.ToString() & "&Page=Project")
        b.Get("DocumentManagement/NewContactDocument.aspx?Page=Project")
        ' fp_SetNodePath turns each \ of the folder's tip into *|*, which the code turns back into \.
        Assert.Contains("title=""" & folder.Replace("/", "\") & """", b.Html)
    End Sub
End Class
