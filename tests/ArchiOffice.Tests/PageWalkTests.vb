Imports System.Text.RegularExpressions

''' <summary>Pages reached by clicks: the logs' detail views and lists link their list and search pages.</summary>
<Collection("WebApp")>
Public Class PageWalkTests
    ''' <summary>
    ''' Shared fixture from the "WebApp" collection; its BaseUrl is used below to resolve the links.
    ''' </summary>
    Private ReadOnly _f As WebAppFixture

    Public Sub New(f As WebAppFixture)
        _f = f
    End Sub

    <Fact>
    Public Sub LogsDetailsAndLists_ListAndFindLinksOpenTheirPages()
        ' One logged-in browser walks every page in turn.
        Dim b = New Browser(_f).Login("Admin", "Admin", NameOf(PageWalkTests))
        ' Each entry is "page|link id|expected target", split at "|".
        For Each pair In {"Project/ProjectDrawingDetailView.aspx|lnkcmd_mylist|../ListForms/DrawingList.aspx", "Project/ProjectDrawingDetailView.aspx|lnkfind|../Search/DrawingSearch.aspx",
                          "Project/ProjectRFIDetailView.aspx|lnkcmd_mylist|../ListForms/RFIList.aspx", "Project/ProjectRFIDetailView.aspx|lnkfind|../Search/RFISearch.aspx",
                          "Project/ProjectNotesDetailview.aspx|lnkfind|../Search/NotesSearch.aspx", "Project/ProjectNotesDetailview.aspx|lnkrefind|../ListForms/NotesList.aspx",
                          "ListForms/DrawingList.aspx|drawingListFindLink|../Search/DrawingSearch.aspx", "ListForms/RFIList.aspx|rfiListFindLink|../Search/RFISearch.aspx",
                          "ListForms/NotesList.aspx|notesListFindLink|../Search/NotesSearch.aspx", "ListForms/SubmittalsList.aspx|submittalsListFindLink|../Search/SubmittalsSearch.aspx",
                          "Project/ProjectSubmittalDetailview.aspx|submittalListLink|../ListForms/SubmittalsList.aspx", "Project/ProjectSubmittalDetailview.aspx|submittalFindLink|../Search/SubmittalsSearch.aspx"}
            Dim p = pair.Split("|"c)
            ' Every page is opened with Page=Project and LogPage=Project.
            b.Get(p(0) & "?Page=Project&LogPage=Project")
            Assert.True(b.Status = 200, p(0) & ": " & b.Html)
            ' The HTML is decoded first, so a location.href link written with &#39; quotes reads
            ' as plain quotes; the tag is found by its exact id.
            Dim tag As Match = Regex.Match(Web.HttpUtility.HtmlDecode(b.Html), "<a[^>]*\sid=""" & p(1) & """[^>]*>")
            Assert.True(tag.Success, pair)
            ' The target may come from an href or from an onclick that sets location.href.
            Assert.Matches("(href=""|location.href=')" & Regex.Escape(p(2)), tag.Value)
            ' The link is resolved against the page's own address, as a browser would, and the
            ' leading slash is taken off to give a relative path. With BaseUrl at the site root,
            ' "Project/ProjectRFIDetailView.aspx" and "../Search/RFISearch.aspx" give
            ' "Search/RFISearch.aspx".
            b.Get(New Uri(New Uri(_f.BaseUrl & p(0)), p(2)).PathAndQuery.TrimStart("/"c))
            ' The linked page must open with status 200.
            Assert.True(b.Status = 200, p(2) & ": " & b.Html)
        Next
    End Sub
End Class
