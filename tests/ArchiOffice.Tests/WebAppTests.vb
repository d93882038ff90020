''' <summary>The start of the web app over HTTP: settings, login, Dashboard, type-ahead, time-out.</summary>
<Collection("WebApp")>
Public Class WebAppTests
    ''' <summary>
    ''' One fixture is shared by the whole "WebApp" collection, but each test builds its own Browser
    ''' on it, and a login made through that Browser carries over to the requests the same test
    ''' makes next.
    ''' </summary>
    Private ReadOnly _f As WebAppFixture

    Public Sub New(f As WebAppFixture)
        _f = f
    End Sub

    <Fact>
    Public Sub Start_WithoutSettings_SendsToTheAdminApp()
        ' The "fresh/" site has no settings, so the first request must answer 302 to the admin
        ' startup options page, with the way back given in ReturnURL.
        Dim b = New Browser(_f).Get("fresh/")
        Assert.Equal(302, b.Status)
        Assert.Contains("/Admin/frmStartupOptions.aspx?ReturnURL=", b.Location)
    End Sub

    <Fact>
    Public Sub Login_WrongPassword_IsRefused()
        ' The password differs only in case from the one accepted in the next test, so this checks
        ' that the password match is case-sensitive.
        Dim b = New Browser(_f).Login("Admin", "admin")
        Assert.Equal(200, b.Status)
        Assert.Contains("Invalid User Name or Password.", b.Html)
    End Sub

    <Fact>
    Public Sub Login_Admin_LandsOnTheDashboardWithTheUsersDay()
        Dim b = New Browser(_f).Login("Admin", "Admin")
        ' A good login answers with a redirect, not with the page itself, so the test follows it
        ' with its own Get.
        Assert.Equal(302, b.Status)
        Assert.Equal("/Main/Dashboard.aspx", b.Location)
        b.Get("Main/Dashboard.aspx")
        ' The HTML is the failure message, so a status other than 200 shows what the server
        ' rendered.
        Assert.True(b.Status = 200, b.Html)
        Assert.Contains("Harbor Library", b.Html)   ' time slip and project
        Assert.Contains(">3.50<", b.Html)           ' the slip's hours
        Assert.Contains("Send drawings", b.Html)    ' to-do
        Assert.Contains("Site visit", b.Html)       ' appointment
        Assert.Contains("Dana Client", b.Html)      ' the user's contact
        ' The dashboard lists only the logged-in user's contacts, so another user's contact from
        ' the fixture data must be absent.
        Assert.DoesNotContain("Olive Other", b.Html) ' another user's contact
    End Sub

    <Fact>
    Public Sub TypeAhead_AnswersTheUsersProjectsAsJson()
        Dim b = New Browser(_f).Login("Admin", "Admin")
        ' ID is the admin's id from the fixture, and the JSON reply must hold project P-1001 from
        ' the fixture data.
        b.Get("AOAjax.ashx?CustomCall=typeAhead&tableName=PROJECT_AJAX&ID=" & _f.AdminID.ToString())
        Assert.StartsWith("application/json", b.ContentType)
        Assert.Contains("""Project_number"":""P-1001""", b.Html)
    End Sub

    <Fact>
    Public Sub TypeAhead_WithoutLogin_AnswersNothing()
        ' The same request without a login answers with an empty body, not with a redirect or an
        ' error.
        Dim b = New Browser(_f).Get("AOAjax.ashx?CustomCall=typeAhead&tableName=PROJECT_AJAX&ID=" & _f.AdminID.ToString())
        Assert.Equal("", b.Html)
    End Sub

    <Fact>
    Public Sub ProjectAjax_RefusesATakenProjectNumber()
        Dim b = New Browser(_f).Login("Admin", "Admin")
        ' P-1001 is already taken, so the handler answers with the message; the free number P-2002
        ' gets an empty body.
        b.Post("ProjectAjax.ashx?LaungFunction=CheckProjectDuplicate", "pnum=P-1001")
        Assert.Equal("This Project Number already exists", b.Html)
        b.Post("ProjectAjax.ashx?LaungFunction=CheckProjectDuplicate", "pnum=P-2002")
        Assert.Equal("", b.Html)
    End Sub

    <Fact>
    Public Sub LogOut_ThenDashboard_GoesBackToLoginWithTheTimeOutMessage()
        Dim b = New Browser(_f).Login("Admin", "Admin")
        ' Once the session is ended, the dashboard answers with a script redirect to
        ' ../Default.aspx instead of an HTTP 302, and Default.aspx then shows the expiry message.
        b.Get("Default.aspx?loginaction=destroy")
        b.Get("Main/Dashboard.aspx")
        Assert.Contains("location.href='../Default.aspx'", b.Html)
        b.Get("Default.aspx")
        Assert.Contains("Your login session has expired.", b.Html)
    End Sub
End Class
