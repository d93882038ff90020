Imports System.Text.RegularExpressions

''' <summary>The master rows' reports as the Report Center runs them: sorts, custom copies, list prints, search, date ranges and e-mail.</summary>
Partial Public Class ReportCenterTests

    ''' <summary>The user allowed every report of the master rows (the fixture allows two).</summary>
    Private Sub AllowAllReports()
        ' Only reports the user has no row for yet are granted, so repeated calls against the
        ' shared database add no duplicate rows.
        Scalar("INSERT INTO user_security_report (users_security_report_id, report_id, user_id, is_allowed, ol_client_id) SELECT NEWID(), report_id, @p0, 1, 1 FROM report WHERE report_id NOT IN (SELECT report_id FROM user_security_report WHERE user_id = @p0)", _f.UserID)
    End Sub

    ''' <summary>
    ''' Opens every report in the tree that has a query and runs it once for each option of its
    ''' first sort list. Each run must produce an export naming that report.
    ''' </summary>
    <Fact>
    Public Sub Reports_EachReportOfTheTree_RunsWithEachOfItsSorts()
        AllowAllReports()
        Dim b = _f.Launch("ReportCenter")
        Dim names = Regex.Matches(b.Body, "tvStandardReports&#39;,&#39;sel\|[0-9_]+&#39;\)"">([^<]+)</a>").Cast(Of Match)().Select(Function(m) m.Groups(1).Value).ToList()
        ' Keeps tree entries whose report has a query, leaving out WIP Reconciliation.
        Dim reports = names.Where(Function(n) CInt(Scalar("SELECT COUNT(*) FROM report WHERE name = @p0 AND sql_query IS NOT NULL AND name <> 'WIP Reconciliation'", n)) > 0).ToList()
        Assert.Contains("Time Expense List", reports)
        Assert.Contains("Invoice List", reports)
        For Each name In reports
            Dim report = OpenReport(name)
            ' Takes the option values of firstSortDD. DefaultIfEmpty(Nothing) makes a report with
            ' no sort options run once, and PostBack then leaves firstSortDD out of the post.
            Dim sorts = Regex.Matches(Regex.Match(report.Body, "<select[^>]*name=""firstSortDD""[^>]*>(.*?)</select>", RegexOptions.Singleline).Groups(1).Value, "value=""([^""]*)""").Cast(Of Match)().Select(Function(m) m.Groups(1).Value).DefaultIfEmpty(Nothing)
            For Each sort In sorts
                report.PostBack(button:="btnRunReport", values:=Values("OutputFormat", "rdbPDF", "chkUseCurrentFoundSet", Nothing, "firstSortDD", sort))
                ' (?m)^ makes any line that starts with alert(' fail the run, wherever it appears
                ' in the page.
                Assert.DoesNotMatch("(?m)^alert\('", report.Body)
                ' The run answers with a window.open to the export. Following that page's redirect
                ' gives the export text.
                Dim export = report.OpenWindow().Follow().Body
                Assert.Contains("Report: " & name & ".rpt", export)
            Next
        Next
    End Sub

    <Fact>
    Public Sub Reports_SavedCustomReport_RunsWithItsSavedSort()
        Dim b = OpenReport("Project List")
        ' Saving a custom report goes through hidden fields, just as the page's script fills them
        ' before the postback.
        b.PostBack("btnSaveCustomReport", values:=Values("hdnCustomReportName", "Projects by Name", "hdnFlagPublic", "0", "firstSortDD", "Project Name"))
        Dim again = OpenReport("Project List")
        ' The saved report's tree link posts back with an empty argument. Its event target is read
        ' from the link and posted.
        again.PostBack(Regex.Match(again.Body, "__doPostBack\(&#39;([^&]*)&#39;,&#39;&#39;\)"">Projects by Name<").Groups(1).Value)
        Assert.Equal("Project Name", again.FormFields()("firstSortDD"))
        Dim export = RunReport(again, sortBy:="Project Name")
        ' InRange(x, 0, y) requires P-200's row to be present and to come before P-100's. A name
        ' sort gives that order, while a sort by project number would not.
        Assert.InRange(export.IndexOf("P-200" & vbTab & "Dockside Lofts"), 0, export.IndexOf("P-100" & vbTab & "Harbor Library"))
    End Sub

    <Fact>
    Public Sub ContextReport_ListPrints_ExportTheListedSlipsAndInvoices()
        Dim slip = Guid.NewGuid()
        Scalar("INSERT INTO time_expense (time_expense_id, project_id, slip_date, slip_type_id, hours, total, description, ol_client_id) SELECT @p0, project_id, GETDATE(), 1, 2, 200, 'Site visit', 1 FROM project WHERE project_number = 'P-100'", slip)
        Dim invoice = CType(Scalar("SELECT invoice_id FROM invoice WHERE invoice_number = '1002'"), Guid)
        ' 001 TEList and InvoiceList store their row filters under CR_SELFOR_ keys (001 report.PrintReport).
        For Each list In {("Time Expense List", "TEID", slip, "Site visit"), ("Invoice List", "INVID", invoice, "Dockside Lofts")}
            Dim key = "CR_SELFOR_" & _f.UserID.ToString() & "_" & list.Item2
            ' The stored filter reads like "TEID IN ('<slip id>')". The key ties it to this user
            ' and field, and the launch below names that key.
            Scalar("INSERT INTO AOSTable (ParamName, ParamValue) VALUES (@p0, @p1)", key, list.Item2 & " IN ('" & list.Item3.ToString() & "')")
            Dim view = _f.Launch("CONTEXTREPORT", "&SessionName=ReportDocument_" & list.Item1 & "&sort=&SelectionFormula=" & key).OpenWindow()
            Dim export = view.Follow().Body
            Assert.Contains("Report: " & list.Item1 & ".rpt", export)
            ' A single row shows the export applied the stored filter instead of listing every
            ' slip or invoice.
            Assert.Contains("Rows: 1", export)
            Assert.Contains(list.Item4, export)
        Next
    End Sub

    <Fact>
    Public Sub Search_TransactionList_OpensTheTransactionSearch()
        AllowAllReports()
        Dim b = OpenReport("Transaction List")
        b.PostBack(button:="btnSearch")
        Assert.DoesNotContain("Search not available", b.Body)
        Dim search = b.OpenWindow()
        Assert.EndsWith("/Search/TransactionSearch.aspx", search.Url.AbsolutePath)
        Assert.Equal(200, search.Status)
    End Sub

    <Fact>
    Public Sub DateTimeRangeSelector_NamedRange_RunsTheReportOverItsDates()
        AllowAllReports()
        Dim b = OpenReport("Employee Performance")
        Assert.Contains("<option value=""Last Month"">", b.Body)
        ' The "$" separates the range selector's name from its child controls' names, as the page
        ' renders them.
        b.PostBack(button:="btnRunReport", values:=Values("OutputFormat", "rdbPDF", "chkUseCurrentFoundSet", Nothing, "drsstart_date_ft$ddlrange", "Last Month"))
        Assert.Contains("Report: Employee Performance.rpt", b.OpenWindow().Follow().Body)
        Dim fields = b.FormFields()
        ' The range is the previous calendar month. On a run on the 15th, from is the 1st of the
        ' month before, and to is the day before this month's 1st.
        Dim first = New Date(Date.Today.Year, Date.Today.Month, 1).AddMonths(-1)
        Assert.Equal(first, Date.Parse(fields("drsstart_date_ft$txtfromdate")))
        Assert.Equal(first.AddMonths(1).AddDays(-1), Date.Parse(fields("drsstart_date_ft$txttodate")))
    End Sub

    <Fact>
    Public Sub DateTimeRangeSelector_CustomRangeOfTheLastRun_IsShownAgain()
        AllowAllReports()
        Dim b = OpenReport("Employee Performance")
        b.PostBack(button:="btnRunReport", values:=Values("OutputFormat", "rdbPDF", "chkUseCurrentFoundSet", Nothing, "drsstart_date_ft$ddlrange", "Custom",
                                                          "drsstart_date_ft$txtfromdate", "01/01/2026", "drsstart_date_ft$txttodate", "03/31/2026"))
        ' A new visit to the report shows the range that the last run saved.
        Dim fields = OpenReport("Employee Performance").FormFields()
        Assert.Equal("Custom", fields("drsstart_date_ft$ddlrange"))
        Assert.Equal(New Date(2026, 1, 1), Date.Parse(fields("drsstart_date_ft$txtfromdate")))
        Assert.Equal(New Date(2026, 3, 31), Date.Parse(fields("drsstart_date_ft$txttodate")))
    End Sub

    <Fact>
    Public Sub FrmEmail_SendAgainAfterAFailedSend_MailsWithTheTypedCc()
        ' Sets the default CC that the mail page fills in. Finally removes it so other tests
        ' sharing the database never see it.
        Scalar("INSERT INTO AOSTable (ParamName, ParamValue) VALUES ('SMTP_EMAIL_CC', 'office@harbor.test')")
        Try
            Dim b = _f.Launch("INVOICE", "&InvoiceNo=1001&IsEmail=True&AttachIntoSingle=False&UniqueKeyInvoice=9&EmailString=" & Uri.EscapeDataString("|. Invoice No. 1001 for Harbor Library.|"))
            ' Launch has already followed one redirect, and this follows the next. Follow returns
            ' the same Browser, so its result need not be kept.
            b.Follow()
            Assert.Equal("office@harbor.test", b.FormFields()("txtCC"))
            ' The invalid To address makes the send fail. The CC typed here must survive on the
            ' page that comes back.
            b.PostBack("lnkSend", values:=Values("txtTo", "not an address", "txtCC", "partner@client.test"))
            Assert.Contains("alert('Unable to send email", b.Body)
            Assert.Equal("partner@client.test", b.FormFields()("txtCC"))
            ' Only To is given. txtCC is taken from the page that came back, which the assertion
            ' above showed still holds the typed CC.
            b.PostBack("lnkSend", values:=Values("txtTo", "dana@client.test"))
            Assert.Contains("CheckAfterSend(window);", b.Body)
            Dim mail = _f.MailWith("To: dana@client.test")
            ' Cc is searched only after this message's To header, so output from earlier messages
            ' cannot satisfy the check.
            Assert.Contains("Cc: partner@client.test", mail.Substring(mail.IndexOf("To: dana@client.test")))
        Finally
            Scalar("DELETE FROM AOSTable WHERE ParamName = 'SMTP_EMAIL_CC'")
        End Try
    End Sub
End Class
