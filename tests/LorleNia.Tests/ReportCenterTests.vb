Imports System.Data.SqlClient
Imports System.Text.RegularExpressions

''' <summary>The Report Center jobs over HTTP, each started as the calling application starts it.</summary>
<Collection("ReportCenter")>
Public Class ReportCenterTests
    ''' <summary>
    ''' The fixture for the "ReportCenter" collection is handed in through the constructor, so every
    ''' test in that collection shares one fixture.
    ''' </summary>
    Private ReadOnly _f As ReportCenterFixture

    Public Sub New(f As ReportCenterFixture)
        _f = f
    End Sub

    ''' <summary>
    ''' Takes alternating key and value arguments, so ("a", "1", "b", "2") gives a→1 and b→2. A
    ''' repeated key keeps its last value. An odd argument count makes pairs(i + 1) throw.
    ''' </summary>
    Private Shared Function Values(ParamArray pairs As String()) As Dictionary(Of String, String)
        Dim d As New Dictionary(Of String, String)
        For i = 0 To pairs.Length - 1 Step 2
            d(pairs(i)) = pairs(i + 1)
        Next
        Return d
    End Function

    Private Function Scalar(sql As String, ParamArray parameters As Object()) As Object
        Using cn As New SqlConnection(_f.ConnectionString), cmd As New SqlCommand(sql, cn)
            For i = 0 To parameters.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, parameters(i))
            Next
            cn.Open()
            Return cmd.ExecuteScalar()
        End Using
    End Function

    <Theory>
    <InlineData("ReportCenter", "ReportCenter/ReportCenter/Reports.aspx")>
    <InlineData("CONTEXTREPORT", "ReportCenter/ContextReportLanding.aspx?LoadApp=CONTEXTREPORT")>
    <InlineData("CustomInvoice", "ReportCenter/Preference/ReportsCustomInvoices.aspx?LoadApp=CUSTOMINVOICE")>
    <InlineData("CUSTOMREPORT", "ReportCenter/Preference/ReportsCustomReports.aspx?LoadApp=CUSTOMREPORT")>
    Public Sub Default_KnownUser_RedirectsByLoadApp(loadApp As String, target As String)
        ' LaunchQuery builds the query string that the calling application sends with loadApp and
        ' the user id. The body is passed as the assert message so a failure shows the page.
        Dim answer = _f.GetPage("Default.aspx" & _f.LaunchQuery(loadApp, _f.UserID.ToString()))
        Assert.True(answer.Status = 302, answer.Body)
        ' StartsWith is used because the redirect may carry more query text after the target.
        Assert.StartsWith("/" & target, answer.Location)
    End Sub

    <Fact>
    Public Sub Default_UnknownUser_IsRefused()
        ' A random Guid matches no user row.
        Dim answer = _f.GetPage("Default.aspx" & _f.LaunchQuery("ReportCenter", Guid.NewGuid().ToString()))
        Assert.Contains("User not recognized.", answer.Body)
    End Sub

    ''' <summary>Opens Reports.aspx and selects a report of the tree (read from the report table).</summary>
    Private Function OpenReport(name As String) As Browser
        Dim b = _f.Launch("ReportCenter")
        ' Tree links are HTML-encoded (&#39; for quotes). The node's event argument is "sel|"
        ' followed by digits and underscores, and group 1 captures it.
        Dim node = Regex.Match(b.Body, "__doPostBack\(&#39;tvStandardReports&#39;,&#39;(sel\|[0-9_]+)&#39;\)"">" & name & "</a>")
        Assert.True(node.Success, b.Body)
        ' Posting back with that argument selects the node. The page then shows the report's name
        ' in a span.
        b.PostBack("tvStandardReports", values:=Values("__EVENTARGUMENT", node.Groups(1).Value))
        Assert.Contains(">" & name & "</span>", b.Body)
        Return b
    End Function

    ''' <summary>Runs the selected report as PDF and follows ReportView to the export it sends the browser to.</summary>
    Private Shared Function RunReport(b As Browser, Optional useFoundSet As Boolean = False, Optional sortBy As String = Nothing) As String
        ' The sort field is posted only when sortBy is given. The found-set box is "on" only when
        ' useFoundSet is True.
        b.PostBack(button:="btnRunReport", values:=Values("OutputFormat", "rdbPDF", "chkUseCurrentFoundSet", If(useFoundSet, "on", Nothing), "firstSortDD", sortBy))
        ' Running opens a window for ReportView. It answers 302 to the export, and the export's
        ' body is returned.
        Dim view = b.OpenWindow()
        Assert.True(view.Status = 302, view.Body)
        Return view.Follow().Body
    End Function

    <Fact>
    Public Sub Reports_RunReport_ReportViewServesTheSortedExportOfTheReportQuery()
        Dim export = RunReport(OpenReport("Project List"), sortBy:="Project Name")
        Assert.Contains("Report: Project List.rpt", export)
        ' The fixture holds two projects, and without a found set both are exported.
        Assert.Contains("Rows: 2", export)
        ' Sorting by name puts Dockside Lofts before Harbor Library.
        Assert.InRange(export.IndexOf("P-200" & vbTab & "Dockside Lofts"), 0, export.IndexOf("P-100" & vbTab & "Harbor Library"))
    End Sub

    <Fact>
    Public Sub Reports_SaveCustomReport_StoresACopyAndListsIt()
        Dim b = OpenReport("Project List")
        ' The hidden fields carry the name and the public flag that the page's save script would
        ' fill in.
        b.PostBack("btnSaveCustomReport", values:=Values("hdnCustomReportName", "Projects Copy", "hdnFlagPublic", "1"))
        Assert.Contains("Saved successfully.", b.Body)
        Assert.Contains(">Projects Copy</a>", b.Body)
        ' The copy is stored with IsCustom = 3 and flag_public = 1. Its parent_id is the Project
        ' List report.
        Assert.Equal(ReportCenterFixture.ProjectListID, Scalar("SELECT parent_id FROM report WHERE name = @p0 AND IsCustom = 3 AND flag_public = 1", "Projects Copy"))
    End Sub

    <Fact>
    Public Sub Search_FoundSet_LimitsTheReportToTheFoundProjects()
        Dim b = OpenReport("Project List")
        ' btnSearch opens the search page in a new window.
        b.PostBack(button:="btnSearch")
        Dim search = b.OpenWindow()
        ' Searching on "Harbor" finds one project, and the page reports that count through
        ' fp_SetRecordCount.
        search.PostBack(button:="btnsearch", values:=Values("txtproject_name", "Harbor"))
        Assert.Contains("fp_SetRecordCount(1);", search.Body)
        ' A plain postback of the report page refreshes it to show the found count.
        b.PostBack()
        Assert.Contains("1 Records found", b.Body)
        ' With the found set on, only Harbor Library is exported.
        Dim export = RunReport(b, useFoundSet:=True)
        Assert.Contains("Rows: 1", export)
        Assert.Contains("Harbor Library", export)
        Assert.DoesNotContain("Dockside Lofts", export)
    End Sub

    <Fact>
    Public Sub DateTimeRangeSelector_RangeSavedWithACustomReport_IsShownAgain()
        Dim b = OpenReport("WIP Reconciliation")
        ' The date-range control's fields use their ASP.NET unique names. Range "Custom" with a
        ' from and to date is saved along with the custom report.
        b.PostBack("btnSaveCustomReport", values:=Values("hdnCustomReportName", "Q1 WIP", "hdnFlagPublic", "0", "drsstart_date_ft$ddlrange", "Custom",
                                                        "drsstart_date_ft$txtfromdate", "01/01/2026", "drsstart_date_ft$txttodate", "03/31/2026"))
        Dim again = OpenReport("WIP Reconciliation")
        ' The saved report's link has an empty event argument, so its event target alone selects
        ' it.
        again.PostBack(Regex.Match(again.Body, "__doPostBack\(&#39;([^&]*)&#39;,&#39;&#39;\)"">Q1 WIP<").Groups(1).Value)
        Dim fields = again.FormFields()
        ' Shown as a short date of the server's culture, which is the culture of this test process.
        Assert.Equal(New Date(2026, 1, 1), Date.Parse(fields("drsstart_date_ft$txtfromdate")))
        Assert.Equal(New Date(2026, 3, 31), Date.Parse(fields("drsstart_date_ft$txttodate")))
        Assert.Equal("Custom", fields("drsstart_date_ft$ddlrange"))
    End Sub

    <Fact>
    Public Sub ReportAjax_SaveReportDescription_UpdatesTheSelectedReport()
        Dim b = OpenReport("Project List")
        ' The handler path is relative to the report page. It works on the report already selected
        ' in the session and answers "true".
        b.Post("../ReportAjax.ashx?operation=SAVEREPORTDESCRIPTION", Values("txtDescription", "Projects and their status"))
        Assert.Equal("true", b.Body)
        Assert.Equal("Projects and their status", Scalar("SELECT description FROM report WHERE report_id = @p0", ReportCenterFixture.ProjectListID))
    End Sub

    <Fact>
    Public Sub FrmEmail_Send_MailsTheReportExportAsAttachment()
        Dim b = OpenReport("Project List")
        ' Running without a found set leaves the report document in the session that frmEmail's
        ' ReportDoc names.
        b.PostBack(button:="btnRunReport", values:=Values("OutputFormat", "rdbPDF", "chkUseCurrentFoundSet", Nothing))
        ' %40 in EmailTo decodes to @, as the next assert expects.
        b.Get("frmEmail.aspx?ReportDoc=" & Uri.EscapeDataString("ReportDocument_Project List") & "&EmailTo=client%40example.com&pSubject=Project+list")
        Assert.Equal("client@example.com", b.FormFields()("txtTo"))
        ' An attachment name the export can't write (a folder that isn't there) sends nothing and says so.
        b.PostBack("lnkSend", values:=Values("txtAttachment", "Q1/Project List.doc", "txtMessage", "The current project list"))
        Assert.Contains("alert('Unable to export the report to attach, so no email was sent.')", b.Body)
        ' A plain file name exports and sends. CheckAfterSend is the script the page writes after
        ' a successful send.
        b.PostBack("lnkSend", values:=Values("txtAttachment", "Project List.doc", "txtMessage", "The current project list"))
        Assert.Contains("CheckAfterSend(window);", b.Body)
        ' MailWith returns the captured mail that contains the given text.
        Dim mail = _f.MailWith("Project List.doc")
        Assert.Contains("Subject: Project list", mail)
        ' The attachment must appear exactly once.
        Assert.Single(Regex.Matches(mail, "filename=""Project List\.doc""").Cast(Of Match))
        ' The mail shows the attachment body as quoted b'…' chunks after the filename. Stripping
        ' the b', quote, space and line-break pieces and joining the rest rebuilds the base64, for
        ' example b'AAAA' b'BB==' gives "AAAABB==".
        Dim base64 = String.Concat(Regex.Match(mail, "filename=""Project List\.doc""'\s+b''\s+((?:b'[A-Za-z0-9+/=]+'\s+)+)").Groups(1).Value.Split({"b'", "'", vbCr, vbLf, " "}, StringSplitOptions.RemoveEmptyEntries))
        Dim attachment = Text.Encoding.UTF8.GetString(Convert.FromBase64String(base64))
        ' Naming the attachment .doc chose the Word export format.
        Assert.Contains("Format: WordForWindows", attachment)
        Assert.Contains("Harbor Library", attachment)
    End Sub

    <Fact>
    Public Sub ContextReport_PrintReport_ExportsTheRowsOfTheStoredFilter()
        ' The calling application stores the row filter under a CR_SELFOR_ key (001 report.PrintReport).
        Dim key = "CR_SELFOR_" & _f.UserID.ToString() & "_1"
        Scalar("INSERT INTO AOSTable (ParamName, ParamValue) VALUES (@p0, @p1)", key, "PROJNO = 'P-200'")
        Dim b = _f.Launch("CONTEXTREPORT", "&SessionName=ReportDocument_Project List&sort=PROJNAME&SelectionFormula=" & key)
        Dim view = b.OpenWindow()
        Assert.True(view.Status = 302, view.Body)
        Dim export = view.Follow().Body
        Assert.Contains("Rows: 1", export)
        Assert.Contains("P-200" & vbTab & "Dockside Lofts", export)
        ' Running the report removes the stored filter row.
        Assert.Equal(0, Scalar("SELECT COUNT(*) FROM AOSTable WHERE ParamName = @p0", key))
    End Sub

    <Fact>
    Public Sub Invoice_Preview_ExportsTheInvoiceUnderItsProjectNumber()
        Dim b = _f.Launch("INVOICE", "&InvoiceNo=1001&IsEmail=False&AttachIntoSingle=False&UniqueKeyInvoice=1&EmailString=")
        ' The first answer redirects to the viewer, and the viewer redirects to the export.
        Assert.True(b.Status = 302, b.Body)
        b.Follow()
        ' The file name comes from the invoice's project number, P-100, and its number.
        Assert.EndsWith("/ReportExport/P-100_Inv1001.PDF", b.Location)
        Dim export = b.Follow().Body
        Assert.Contains("Report: Invoice Type A.rpc", export)
        Assert.Contains("Selection formula: {invoice.invoice_number} = ""1001""", export)
    End Sub

    <Fact>
    Public Sub Invoice_EmailSeveralInOneMail_FrmEmailAttachesEachInvoice()
        Dim key = "MUL_INV_EMAIL_" & _f.UserID.ToString() & "_1"
        ' One AOSTable value carries the invoice list and the email details, and the launch passes
        ' only its key as InvoiceNo.
        Scalar("INSERT INTO AOSTable (ParamName, ParamValue) VALUES (@p0, @p1)", key, "1001,1002,||..billing@example.com|.a.|billing@example.com|.b")
        Dim b = _f.Launch("INVOICE", "&InvoiceNo=" & key & "&IsEmail=True&AttachIntoSingle=True&UniqueKeyInvoice=1&EmailString=")
        Assert.True(b.Status = 302, b.Body)
        ' The form's To field comes from the address in the stored value.
        Assert.Equal("billing@example.com", b.Follow().FormFields()("txtTo"))
        b.PostBack("lnkSend")
        Assert.Contains("CheckAfterSend(window);", b.Body)
        ' One mail carries both invoices as separate PDFs.
        Dim mail = _f.MailWith("Invoice No 1002.pdf")
        Assert.Contains("To: billing@example.com", mail)
        Assert.Contains("filename=""Invoice No 1001.pdf""", mail)
        Assert.Contains("filename=""Invoice No 1002.pdf""", mail)
    End Sub

    <Fact>
    Public Sub Invoice_EmailOne_OpensFrmEmailWithAddressSubjectAndInvoiceFile()
        ' EmailString is split on "|". The subject piece is shown without its leading ". " and
        ' trailing ".", as the asserts below expect.
        Dim b = _f.Launch("INVOICE", "&InvoiceNo=1002&IsEmail=True&AttachIntoSingle=False&UniqueKeyInvoice=7&EmailString=" & Uri.EscapeDataString("owner@example.com|. Invoice No. 1002 for Dockside Lofts.|"))
        Assert.True(b.Status = 302, b.Body)
        Dim fields = b.Follow().FormFields()
        Assert.Equal("owner@example.com", fields("txtTo"))
        Assert.Equal("Invoice No. 1002 for Dockside Lofts", fields("txtSubject"))
        ' For email, the attachment name joins the project number P-200 and the invoice number,
        ' with a lower-case extension.
        Assert.Equal("P-200_Inv1002.pdf", fields("txtAttachment"))
    End Sub

    <Fact>
    Public Sub BulkInvoice_Preview_ShowsTheInvoicesOfOneTemplateInTheViewer()
        ' InvoiceNos is a comma list, and the viewer gets one selection formula that ORs the
        ' numbers, with HTML-encoded quotes.
        Dim b = _f.Launch("BULKINVOICE", "&InvoiceNos=1001,1002")
        Dim view = b.OpenWindow()
        Assert.True(view.Body.Contains("Report: Invoice Type A.rpc"), view.Body)
        Assert.Contains("{invoice.invoice_number}=&quot;1001&quot; OR {invoice.invoice_number}=&quot;1002&quot;", view.Body)
    End Sub

    <Fact>
    Public Sub CustomReports_AddedFileWithQuery_RunsFromTheReportTree()
        ' Uploads land in SrcDir/Reports/Custom. The Finally block deletes the file so later runs
        ' start without it.
        Dim file = Path.Combine(_f.SrcDir, "Reports", "Custom", "Invoice Register.rpt")
        Try
            Dim b = _f.Launch("CUSTOMREPORT")
            b.Upload("fuFile", "Invoice Register.rpt", "custom layout", "cmdAddFile")
            ' The grid row's control prefix is read from the row whose name box holds "Invoice
            ' Register".
            Dim row = Regex.Match(b.Body, "value=""Invoice Register""[^>]* name=""(gridReports\$ctl\d+)\$txtname""").Groups(1).Value
            ' The first save marks the row as added, with a category and a base table. The second
            ' save stores the main query, whose INVNO and PROJNO aliases are what the export
            ' prints.
            b.PostBack("lnkSave", values:=Values(row & "$chkIsAdded", "on", row & "$hdnRowChanged", "RowChanged",
                                                 "ddCategory", ReportCenterFixture.CategoryID.ToString(), "ddbase_table_name", "invoice"))
            b.PostBack("lnkSave", values:=Values("txtMainSQL", "SELECT invoice_number AS INVNO, project_number AS PROJNO FROM invoice"))
            Dim export = RunReport(OpenReport("Invoice Register"))
            ' The export names the custom file it ran.
            Assert.Contains("File: " & file, export)
            Assert.Contains("1001" & vbTab & "P-100", export)
            Assert.Contains("1002" & vbTab & "P-200", export)
        Finally
            IO.File.Delete(file)
        End Try
    End Sub

    <Theory>
    <InlineData("CUSTOMREPORT", "Open Invoices.rpt", "gridReports")>
    <InlineData("CUSTOMINVOICE", "Studio Invoice.rpc", "gridInvoices")>
    Public Sub CustomFiles_UploadListDelete(loadApp As String, fileName As String, grid As String)
        Dim file = Path.Combine(_f.SrcDir, "Reports", "Custom", fileName)
        Dim b = _f.Launch(loadApp)
        b.Upload("fuFile", fileName, "custom layout", "cmdAddFile")
        Assert.Contains("File saved in Custom folder.", b.Body)
        Assert.True(IO.File.Exists(file))
        Assert.Contains("value=""" & Path.GetFileNameWithoutExtension(fileName) & """", b.Body)
        ' The Delete link of the uploaded row is posted by its event target.
        b.PostBack(Regex.Match(b.Body, "__doPostBack\(&#39;(" & grid & "\$ctl\d+\$ctl\d+)&#39;,&#39;&#39;\)"">Delete<").Groups(1).Value)
        Assert.False(IO.File.Exists(file))
        Assert.DoesNotContain("value=""" & Path.GetFileNameWithoutExtension(fileName) & """", b.Body)
    End Sub

    <Fact>
    Public Sub GetReportsSecurity_GivesTheUsersReportRights()
        Using cn As New SqlConnection(_f.ConnectionString)
            cn.Open()
            ' gf_GetReportsSecurity reads its connection from Session("cnGlobal"). The test
            ' therefore builds a bare HttpContext with an in-process session and puts the open
            ' connection there.
            Web.HttpContext.Current = New Web.HttpContext(New Web.HttpRequest("", "http://localhost/", ""), New Web.HttpResponse(New StringWriter()))
            Web.SessionState.SessionStateUtility.AddHttpSessionStateToContext(Web.HttpContext.Current, New Web.SessionState.HttpSessionStateContainer("s", New Web.SessionState.SessionStateItemCollection(), New Web.HttpStaticObjectsCollection(), 20, True, Web.HttpCookieMode.UseCookies, Web.SessionState.SessionStateMode.InProc, False))
            Web.HttpContext.Current.Session("cnGlobal") = cn
            Try
                Dim rights = LorleNia.Security.gf_GetReportsSecurity(_f.UserID.ToString())
                ' Expects one right for each user_security_report row of the user, each of them
                ' "1".
                Assert.Equal(CInt(Scalar("SELECT COUNT(*) FROM user_security_report WHERE user_id = @p0", _f.UserID)), rights.Length)
                Assert.All(rights, Sub(r) Assert.Equal("1", r))
            Finally
                ' Clearing the context keeps this fake request from leaking into other tests.
                Web.HttpContext.Current = Nothing
            End Try
        End Using
    End Sub
End Class
