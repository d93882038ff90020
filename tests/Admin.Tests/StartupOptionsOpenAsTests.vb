Imports System.Linq
Imports System.Text.RegularExpressions

''' <summary>frmStartupOptions opened for one choice (OpenAs, as the settings pages open it) checks that choice alone.</summary>
Partial Public Class AdminTests

    <Fact>
    Public Sub StartupOptions_OpenAsChecksOnlyItsChoice()
        For Each pair In {"OPEN:0", "NEW:1", "SAMPLE:2"}
            Dim b As New Browser(S)
            Dim html = b.Get("frmStartupOptions.aspx?ReturnURL=http://127.0.0.1/Default.aspx&ReturnPath=" & S.NewAppFolder() & "&OpenAs=" & pair.Split(":"c)(0))
            Dim checkedValues = Regex.Matches(html, "<input[^>]*name=""radCompanyFileOptions""[^>]*>").Cast(Of Match)().
                Where(Function(m) m.Value.Contains("checked=""checked""")).Select(Function(m) Regex.Match(m.Value, "value=""(\d)""").Groups(1).Value)
            Assert.Equal({pair.Split(":"c)(1)}, checkedValues.ToArray())
        Next
    End Sub

    <Fact>
    Public Sub StartupOptions_SampleChoice_OkGoesOnToOpenTheSample()
        Dim b = StartSession(S.NewAppFolder())
        ' Picking the sample posts the list back, which disables the SQL Server choices (SQL Server stays checked).
        b.Post("__EVENTTARGET=radCompanyFileOptions$2", "radCompanyFileOptions=2", "DBType=radSQL")
        Dim sql = Regex.Match(b.Html, "<input[^>]*id=""radSQL""[^>]*>").Value
        Assert.Contains("disabled=""disabled""", sql)
        Assert.Contains("checked=""checked""", sql)
        ' A browser posts no value for the disabled radio button.
        b.Post("radCompanyFileOptions=2", "cmdOK.x=5", "cmdOK.y=5")
        Assert.Equal("/Admin/frmNewdatabase.aspx?Mode=OpenSample&DataProviderType=SQL", b.Location)
    End Sub
End Class
