Imports System.Text.RegularExpressions

''' <summary>Pages reached by clicks from the lists: a row's Open image opens its page instead of
''' posting the list back.</summary>
<Collection("WebApp")>
Public Class PageWalkTests
    Private ReadOnly _f As WebAppFixture

    Public Sub New(f As WebAppFixture)
        _f = f
    End Sub

    ''' <summary>The onclick of the first element whose id holds the given text, its entities decoded.</summary>
    Private Shared Function OnClick(ByVal html As String, ByVal id As String) As String
        Dim m As Match = Regex.Match(html, "<[^>]*\sid=""[^""]*" & id & "[^""]*""[^>]*>")
        Assert.True(m.Success, id)
        Return Web.HttpUtility.HtmlDecode(Regex.Match(m.Value, "onclick=""([^""]*)""").Groups(1).Value)
    End Function

    <Fact>
    Public Sub ProjectList_OpenImageOpensTheProjectAndPostsNothing()
        Dim b = New Browser(_f).Login("Admin", "Admin", NameOf(PageWalkTests))
        b.Get("Project/ProjectList.aspx")
        Dim click As String = OnClick(b.Html, "cmd_copyitem")
        Assert.Matches("^window\.location='\.\./Project/ProjectDetailView\.aspx\?pid=[^']*'; return false;$", click)
        b.Get("Project/" & Regex.Match(click, "'\.\./Project/([^']*)'").Groups(1).Value)
        Assert.True(b.Status = 200, b.Html)
        Assert.Contains("id=""billingTab""", b.Html)
    End Sub

    <Fact>
    Public Sub EventList_OpenImageOpensTheEventAndPostsNothing()
        Dim project As Guid = CType(_f.Scalar("SELECT project_id FROM project WHERE project_number = 'P-1001'"), Guid)
        _f.Scalar("INSERT INTO event (name, description, event_type, project_id, event_type_id, event_date, flag_progress_done, ol_client_id, created_by_id) VALUES ('Site walk', 'East wing', 'Appointment', @p0, '00000001-0000-0000-0000-000000000000', @p1, 0, 1, @p2)", project, Date.Today, _f.AdminID)
        Dim b = New Browser(_f).Login("Admin", "Admin", NameOf(PageWalkTests))
        b.Get("Cal/EventList.aspx")
        Dim click As String = OnClick(b.Html, "cmd_copyitem")
        Assert.Matches("^window\.location='\.\./Cal/CalendarDetailView\.aspx\?[^']*pEventID=\d+[^']*'; return false;$", click)
    End Sub

    <Fact>
    Public Sub ProjectLogs_DrawingStatusTypeAheadAnswersTheListThePageKeeps()
        Dim project As Guid = CType(_f.Scalar("SELECT project_id FROM project WHERE project_number = 'P-1001'"), Guid)
        Dim b = New Browser(_f).Login("Admin", "Admin", NameOf(PageWalkTests))
        b.Get("Project/ProjectDetailView.aspx?pid=" & project.ToString() & "&Page=Project")
        b.Get("Project/ProjectLogs.aspx")
        Assert.Contains("GetItems(this,event,'DrawingStatus_ajax',false)", Web.HttpUtility.HtmlDecode(b.Html))
        ' What the status box's type-ahead asks for: the statuses with their ids, for Hiddenstatus.
        b.Get("AOAjax.ashx?CustomCall=typeAhead&tableName=DrawingStatus_ajax&ID=")
        Dim id As String = _f.Scalar("SELECT vl_values_id FROM value_lists_values WHERE vl_id = 14 AND description = 'Preliminary'").ToString()
        Assert.Matches(New Regex("""ID"":""Preliminary \|\. " & id & """", RegexOptions.IgnoreCase), b.Html)
    End Sub

    <Fact>
    Public Sub LogsDetailsAndLists_ListAndFindLinksOpenTheirPages()
        Dim b = New Browser(_f).Login("Admin", "Admin", NameOf(PageWalkTests))
        For Each pair In {"Project/ProjectDrawingDetailView.aspx|lnkcmd_mylist|../ListForms/DrawingList.aspx", "Project/ProjectDrawingDetailView.aspx|lnkfind|../Search/DrawingSearch.aspx",
                          "Project/ProjectRFIDetailView.aspx|lnkcmd_mylist|../ListForms/RFIList.aspx", "Project/ProjectRFIDetailView.aspx|lnkfind|../Search/RFISearch.aspx",
                          "Project/ProjectNotesDetailview.aspx|lnkfind|../Search/NotesSearch.aspx", "Project/ProjectNotesDetailview.aspx|lnkrefind|../ListForms/NotesList.aspx",
                          "ListForms/DrawingList.aspx|drawingListFindLink|../Search/DrawingSearch.aspx", "ListForms/RFIList.aspx|rfiListFindLink|../Search/RFISearch.aspx",
                          "ListForms/NotesList.aspx|notesListFindLink|../Search/NotesSearch.aspx", "ListForms/SubmittalsList.aspx|submittalsListFindLink|../Search/SubmittalsSearch.aspx"}
            Dim p = pair.Split("|"c)
            b.Get(p(0) & "?Page=Project&LogPage=Project")
            Assert.True(b.Status = 200, p(0) & ": " & b.Html)
            Dim tag As Match = Regex.Match(Web.HttpUtility.HtmlDecode(b.Html), "<a[^>]*\sid=""" & p(1) & """[^>]*>")
            Assert.True(tag.Success, pair)
            Assert.Matches("(href=""|location.href=')" & Regex.Escape(p(2)), tag.Value)
            b.Get(New Uri(New Uri(_f.BaseUrl & p(0)), p(2)).PathAndQuery.TrimStart("/"c))
            Assert.True(b.Status = 200, p(2) & ": " & b.Html)
        Next
    End Sub
End Class
