''' <summary>The Report Center jobs over HTTP, started as the calling application starts them.</summary>
<Collection("ReportCenter")>
Public Class ReportCenterTests
    Private ReadOnly _f As ReportCenterFixture

    Public Sub New(f As ReportCenterFixture)
        _f = f
    End Sub

    <Fact>
    Public Sub Default_KnownUser_RedirectsByLoadApp()
        Dim answer = _f.GetPage("Default.aspx" & _f.LaunchQuery("ReportCenter", _f.UserID.ToString()))
        Assert.True(answer.Status = 302, answer.Body)
        Assert.EndsWith("ReportCenter/Reports.aspx", answer.Location)
    End Sub

    <Fact>
    Public Sub Default_UnknownUser_IsRefused()
        Dim answer = _f.GetPage("Default.aspx" & _f.LaunchQuery("ReportCenter", Guid.NewGuid().ToString()))
        Assert.Contains("User not recognized.", answer.Body)
    End Sub
End Class
