Imports System.Text.RegularExpressions

''' <summary>The folder list, the Dashboard chart filters and Billing History's E-mail link, as a browser runs them.</summary>
<Collection("WebApp")>
Public Class FolderListChartFilterEmailTests
    Private ReadOnly _f As WebAppFixture

    Public Sub New(f As WebAppFixture)
        _f = f
    End Sub

    ''' <summary>The children a folder node's expand sign fetches, as the tree's script asks for them.</summary>
    Private Shared Function Expand(ByVal b As Browser, ByVal page As String, ByVal html As String, ByVal folder As String) As String
        ' The page encodes apostrophes as &#39;, so they are decoded before matching. The pattern
        ' finds the toggle call for the node whose text is folder and captures that node's id of
        ' digits and underscores.
        Dim m = Regex.Match(html.Replace("&#39;", "'"), "TreeView_ToggleExpand \('tv','([0-9_]+)','" & Regex.Escape(folder) & "'")
        Assert.True(m.Success, "no folder " & folder)
        ' The callback parameter is the node id, the folder name and three empty fields joined by
        ' bars. The reply holds that node's children.
        Return b.Post(page, "__CALLBACKID=tv", "__CALLBACKPARAM=" & m.Groups(1).Value & "|" & folder & "|||").Html
    End Function

    <Fact>
    Public Sub FolderList_AFolderBelowTheServersRoot_Expands()
        ' An 8-character random suffix keeps each run's folder under /tmp distinct.
        Dim folder = "picker-" & Guid.NewGuid().ToString("N").Substring(0, 8)
        ' The Scratch subfolder gives the new folder a child for the second expand to show.
        Directory.CreateDirectory(Path.Combine("/tmp", folder, "Scratch"))
        Try
            ' RootFolder is empty and IsAbsolutePath is True, so tmp is looked for among the
            ' tree's top-level nodes.
            Const page As String = "FolderList/folderlist.aspx?frm=UsersSync&txtBox=txtScratchFolder&RootFolder=&FileType=*&SelMode=Folder&IsAbsolutePath=True"
            Dim b = New Browser(_f).Login("Admin", "Admin", NameOf(FolderListChartFilterEmailTests))
            Dim html = b.Get(page).Html
            ' Expanding tmp returns the fragment that holds the new folder's own toggle call.
            Dim tmp = Expand(b, page, html, "tmp")
            ' b.Html is set back to the full page after the callback replaced it, so the next Post
            ' starts from the page rather than from the fragment.
            b.Html = html
            Assert.Contains(">Scratch<", Expand(b, page, tmp, folder))
        Finally
            ' The recursive delete removes the folder and Scratch even when an assertion above
            ' fails.
            Directory.Delete(Path.Combine("/tmp", folder), True)
        End Try
    End Sub

    ''' <summary>A chart's Filters link shows the user list its Save reads: principals for the invoicing chart, any user for time and expense.</summary>
    <Fact>
    Public Sub Dashboard_ChartFilters_ShowTheUserListTheSaveReads()
        Dim html = New Browser(_f).Login("Admin", "Admin", NameOf(FolderListChartFilterEmailTests)).Get("Main/Dashboard.aspx").Html
        ' The dashboard script holds a pattern such as /^(idA|idB)/. The text between its
        ' parentheses is split on bars into the ids of charts whose filters list principals.
        Dim principalCharts = Regex.Match(html, "byPrincipal = /\^\(([^)]*)\)").Groups(1).Value.Split("|"c)
        ' chartOf returns the chart id, in hex digits and dashes, that the page passes to
        ' OpenChartFilters together with the given hidden field's name.
        Dim chartOf = Function(flag As String) Regex.Match(html, "OpenChartFilters\('([0-9A-F-]+)', '" & flag & "'\)").Groups(1).Value
        Assert.Contains(chartOf("hdnFilters_Invoicing"), principalCharts)
        Assert.DoesNotContain(chartOf("hdnFilters_TE"), principalCharts)
    End Sub

    ''' <summary>The E-mail link of Billing History mails the ticked invoice: the invoice opens to be mailed (then frmEmail).
    ''' Outstanding's link: BillingFlowTests.</summary>
    <Fact>
    Public Sub BillingHistory_EmailLink_OpensTheTickedInvoiceToBeMailed()
        Dim page As String = "Billing/Billing_History.aspx", grid As String = "historyGrd"
        Dim project As Guid = Guid.NewGuid(), client As Guid = Guid.NewGuid()
        ' Scalar also runs the inserts. Together they build a client, a billable project under it,
        ' a billing setup and one finalized invoice of 500 dated today.
        _f.Scalar("INSERT INTO contact (contact_id, contact_name) VALUES (@p0, 'Mailed Client')", client)
        _f.Scalar("INSERT INTO project (project_id, project_number, project_name, status, contact_id, project_type_display, ol_client_id) VALUES (@p0, 'ML-1', 'Mailed Hall', 'Active', @p1, 'Billable', 1)", project, client)
        _f.Scalar("INSERT INTO project_bill (project_bill_id, project_id, ol_client_id, invoice_method, invoice_report) VALUES (NEWID(), @p0, 1, 'Hourly Rate', @p1)", project, New Guid("c0a1e5b2-7d4e-4f0a-9a51-3e2b8f6d1a03"))
        _f.Scalar("INSERT INTO invoice (invoice_id, invoice_number, contact_id, project_id, flag_finalized, invoice_amount, invoice_date, ol_client_id) VALUES (@p0, 'ML-INV-1', @p1, @p2, 1, 500, @p3, 1)", Guid.NewGuid(), client, project, Date.Today)
        Dim b = New Browser(_f).Login("Admin", "Admin", NameOf(FolderListChartFilterEmailTests)).Get("Billing/Billing.aspx").Get(page)
        ' Picking the project in ddlprojects and posting it back loads that project's invoices
        ' into the history grid.
        b.Submit(page, "ddlprojects=" & project.ToString(), "__EVENTTARGET=ddlprojects")
        ' The first row checkbox name is captured, for example historyGrd$ctl02$chkSelect, so it
        ' can be ticked in the submit.
        Dim row = Regex.Match(b.Html, "name=""(" & grid & "\$ctl\d+\$chkSelect)""").Groups(1).Value
        ' The link's __doPostBack target and argument are read from its markup, so the submit
        ' fires the same event a click would.
        Dim link = Regex.Match(b.Html, "id=""lnkEmail""[^>]*__doPostBack\('(\w+)',\s*'(\w+)'\)")
        Assert.True(link.Success AndAlso row <> "", b.Html)
        ' The post ticks the captured row and fires the E-mail link in the same request.
        b.Submit(page, row & "=on", "__EVENTTARGET=" & link.Groups(1).Value, "__EVENTARGUMENT=" & link.Groups(2).Value)
        ' The reply must open ReportCenter with LoadApp=INVOICE and IsEmail=True. Its EmailString
        ' must carry the project name URL-encoded, as Mailed+Hall.
        Assert.Matches("window\.open\('\.\./Main/ReportCenter\.aspx\?LoadApp=INVOICE[^']*&IsEmail=True&EmailString=[^']*Mailed\+Hall", b.Html)
    End Sub
End Class
