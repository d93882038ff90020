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
End Class
