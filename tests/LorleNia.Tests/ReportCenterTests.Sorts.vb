Imports System.Text.RegularExpressions

''' <summary>The Report Center's Project List sorted by people, and a draft invoice's PDF.</summary>
Partial Public Class ReportCenterTests

    ''' <summary>
    ''' Ann Able leads and heads P-200 and Zoe Zulu leads and heads P-100, so both sorts must list
    ''' P-200 first.
    ''' </summary>
    <Fact>
    Public Sub Reports_ProjectList_SortsByPrincipalAndByProjectLeader()
        ' P-200's principal and leader is Ann Able, P-100's Zoe Zulu: either sort puts P-200 first.
        For Each person In {("Ann", "Able", "P-200"), ("Zoe", "Zulu", "P-100")}
            ' Each person gets a new contact and a new user tied to it. The contact_name is built
            ' in SQL from the first and last name, for example "Ann Able".
            Dim contact = Guid.NewGuid(), user = Guid.NewGuid()
            Scalar("INSERT INTO contact (contact_id, first_name, last_name, contact_name) VALUES (@p0, @p1, @p2, @p1 + ' ' + @p2)", contact, person.Item1, person.Item2)
            Scalar("INSERT INTO user_table (user_id, user_logon, clc_user_name, contact_id, ol_client_id) VALUES (@p0, @p1, @p1, @p2, 1)", user, person.Item1, contact)
            ' One user becomes both principal and project leader of the project, so the two sorts
            ' compare the same pair of names.
            Scalar("UPDATE project SET principle_id = @p0, project_leader_id = @p0 WHERE project_number = @p1", user, person.Item3)
        Next
        For Each sort In {"Principal", "Project Leader"}
            Dim export = RunReport(OpenReport("Project List"), sortBy:=sort)
            ' A lower bound of 0 fails if the P-200 row is missing (IndexOf gives -1). The upper
            ' bound fails if that row comes after the P-100 row.
            Assert.InRange(export.IndexOf("P-200" & vbTab & "Dockside Lofts"), 0, export.IndexOf("P-100" & vbTab & "Harbor Library"))
        Next
    End Sub

    <Fact>
    Public Sub Invoice_PreviewOfADraft_ExportsItWhereReportViewSendsTheBrowser()
        ' A draft's number is stored between < and >; its file is named without them.
        Dim draft = Guid.NewGuid()
        ' The draft takes its project_id from P-100 and has flag_draft 1 and flag_finalized 0. Its
        ' stored number keeps the angle brackets.
        Scalar("INSERT INTO invoice (invoice_id, invoice_number, project_id, project_number, ol_client_id, flag_draft, flag_finalized, is_legacy_invoice) SELECT @p0, '<1003>', project_id, project_number, 1, 1, 0, 0 FROM project WHERE project_number = 'P-100'", draft)
        ' The invoice options point the draft at the fixture's template report.
        Scalar("INSERT INTO invoice_options (invoice_options_id, invoice_id, project_id, invoice_output, invoice_report, flag_include_statement, ol_client_id) SELECT NEWID(), invoice_id, project_id, 0, @p1, 0, 1 FROM invoice WHERE invoice_id = @p0", draft, ReportCenterFixture.TemplateID)
        Dim b = _f.Launch("INVOICE", "&InvoiceNo=<1003>&IsEmail=False&AttachIntoSingle=False&UniqueKeyInvoice=1&EmailString=")
        ' The first Follow reaches the viewer. Its Location is the export file, named from the
        ' project number and the invoice number with the brackets dropped.
        b.Follow()
        Assert.EndsWith("/ReportExport/P-100_Inv1003.PDF", b.Location)
        Dim export = b.Follow()
        Assert.True(export.Status = 200, export.Body)
        ' The selection formula still matches the stored number, brackets included.
        Assert.Contains("Selection formula: {invoice.invoice_number} = ""<1003>""", export.Body)
    End Sub
End Class
