Imports System.Text.RegularExpressions

''' <summary>Jobs of the merged program tried again in a browser, whose faults showed only there.</summary>
<Collection("WebApp")>
Public Class MergedJobsTests
    Private ReadOnly _f As WebAppFixture

    Public Sub New(f As WebAppFixture)
        _f = f
    End Sub

    ''' <summary>The children a folder node's expand sign fetches, as the tree's script asks for them.</summary>
    Private Shared Function Expand(ByVal b As Browser, ByVal page As String, ByVal html As String, ByVal folder As String) As String
        Dim m = Regex.Match(html.Replace("&#39;", "'"), "TreeView_ToggleExpand \('tv','([0-9_]+)','" & Regex.Escape(folder) & "'")
        Assert.True(m.Success, "no folder " & folder)
        Return b.Post(page, "__CALLBACKID=tv", "__CALLBACKPARAM=" & m.Groups(1).Value & "|" & folder & "|||").Html
    End Function

    <Fact>
    Public Sub FolderList_AFolderBelowTheServersRoot_Expands()
        Dim folder = "picker-" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Directory.CreateDirectory(Path.Combine("/tmp", folder, "Scratch"))
        Try
            Const page As String = "FolderList/folderlist.aspx?frm=UsersSync&txtBox=txtScratchFolder&RootFolder=&FileType=*&SelMode=Folder&IsAbsolutePath=True"
            Dim b = New Browser(_f).Login("Admin", "Admin", NameOf(MergedJobsTests))
            Dim html = b.Get(page).Html
            Dim tmp = Expand(b, page, html, "tmp")
            b.Html = html
            Assert.Contains(">Scratch<", Expand(b, page, tmp, folder))
        Finally
            Directory.Delete(Path.Combine("/tmp", folder), True)
        End Try
    End Sub

    ''' <summary>A chart's Filters link shows the user list its Save reads: principals for the invoicing chart, any user for time and expense.</summary>
    <Fact>
    Public Sub Dashboard_ChartFilters_ShowTheUserListTheSaveReads()
        Dim html = New Browser(_f).Login("Admin", "Admin", NameOf(MergedJobsTests)).Get("Main/Dashboard.aspx").Html
        Dim principalCharts = Regex.Match(html, "byPrincipal = /\^\(([^)]*)\)").Groups(1).Value.Split("|"c)
        Dim chartOf = Function(flag As String) Regex.Match(html, "OpenChartFilters\('([0-9A-F-]+)', '" & flag & "'\)").Groups(1).Value
        Assert.Contains(chartOf("hdnFilters_Invoicing"), principalCharts)
        Assert.DoesNotContain(chartOf("hdnFilters_TE"), principalCharts)
    End Sub
End Class
