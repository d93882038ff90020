Imports System.IO
Imports System.Text.RegularExpressions

''' <summary>
''' Jobs whose hidden fields the pages' own scripts fill (a type-ahead's pick, a document's path, a
''' typed invoice number) or whose window a registered script opens; each test posts what the page's
''' script posts.
''' </summary>
<Collection("WebApp")>
Public Class PageFillersTests
    Private ReadOnly _f As WebAppFixture

    Public Sub New(f As WebAppFixture)
        _f = f
    End Sub

    ''' <summary>
    ''' Each test gets its own Browser, logged in as Admin under this class's name, and starts from
    ''' the Dashboard.
    ''' </summary>
    Private Function LoggedIn() As Browser
        Return New Browser(_f).Login("Admin", "Admin", NameOf(PageFillersTests)).Get("Main/Dashboard.aspx")
    End Function

    ''' <summary>A contact saved on Contacts > New as its script posts it; the session is then on it.</summary>
    Private Function NewContact(b As Browser, first As String, last As String) As Guid
        ' The edit page is loaded before the save is posted, so the save goes from the page the
        ' script runs on.
        b.Get("Contact/ContactEdit.aspx?Page=Contact")
        ' hdnClc_Name_Display holds the name parts joined by "|", with an empty middle part
        ' between them: first "Pia" and last "Fenwick" give "Pia||Fenwick".
        b.Post("Contact/ContactEdit.aspx?Page=Contact", "__EVENTTARGET=lnk_save", "txt_name=" & first & " " & last, "chkActive=on", "txt_firstname=" & first, "txt_lastname=" & last,
               "hdnClc_Name_Display=" & first & "||" & last, "hdnFormatedName=" & first & " " & last, "hdnSelectedTab=#t1")
        ' The save answers with no id, so the new contact is read back by the name the post gave
        ' it, "first last".
        Return CType(_f.Scalar("SELECT contact_id FROM contact WHERE contact_name = @p0", first & " " & last), Guid)
    End Function

    <Fact>
    Public Sub ContactEvent_ProjectAndTypePicked_AreSavedWithTheEvent()
        Dim project As Guid = Guid.NewGuid()
        ' The project is inserted straight into the table with a known number, PF-301, so its
        ' type-ahead entry can be matched below.
        _f.Scalar("INSERT INTO project (project_id, project_number, project_name, status, ol_client_id) VALUES (@p0, 'PF-301', 'Ferry Hall', 'Active', 1)", project)
        ' The Admin is made an active member of the project.
        _f.Scalar("INSERT INTO project_member (project_member_id, project_id, user_id, flag_active, ol_client_id) VALUES (NEWID(), @p0, @p1, 1, 1)", project, _f.AdminID)
        Dim b = LoggedIn()
        ' Creating the contact also puts the session on it, and Contact_Event.aspx adds events to
        ' that contact.
        NewContact(b, "Pia", "Fenwick")
        b.Get("Contact/Contact_Event.aspx")
        ' The type-aheads set up in the page's markup ask AOAjax for the lists the page keeps.
        Dim projects As String = b.Get("AOAjax.ashx?CustomCall=typeAhead&tableName=Project_ajax&ID=").Html
        ' A type-ahead answer lists each entry as its text, then " |. ", then its id. Here "PF-301
        ' |. " is followed by the project's id.
        Assert.Contains("PF-301 |. " & project.ToString(), projects, StringComparison.OrdinalIgnoreCase)
        ' The event type's id is taken from the text after "To Do |. ": 36 characters of hex
        ' digits and dashes.
        Dim type As Match = Regex.Match(b.Get("AOAjax.ashx?CustomCall=typeAhead&tableName=dt_eventtype&ID=").Html, "To Do \|\. ([0-9a-fA-F-]{36})")
        Assert.True(type.Success, b.Html)
        ' The AJAX answers have replaced b.Html, so the event page is loaded again before the
        ' post.
        b.Get("Contact/Contact_Event.aspx")
        ' The post carries the visible boxes and the hidden fields the type-aheads fill: the
        ' project's id and the picked type's id.
        b.Post("Contact/Contact_Event.aspx", "date_Entry=" & Date.Today.ToString("MM/dd/yyyy"), "txt_Start=09:00 AM", "txt_hrs=1", "txt_title=Walk the site",
               "txt_project=PF-301", "Hidden_project=" & project.ToString(), "txt_Type=To Do", "Hidden_Type=" & type.Groups(1).Value, "bt_add=bt_add")
        ' SQL Server writes a uniqueidentifier cast to varchar in capitals, while .NET's
        ' Guid.ToString is lower case. Both sides are lowered and joined by "|" before they are
        ' compared.
        Assert.Equal(project.ToString() & "|" & type.Groups(1).Value.ToLower(),
                     _f.Scalar("SELECT LOWER(CAST(project_id AS varchar(36))) + '|' + LOWER(CAST(event_type_id AS varchar(36))) FROM event WHERE name = 'Walk the site'").ToString())
    End Sub

    <Fact>
    Public Sub ContactList_AssignedToADrawing_ReopensTheDrawing()
        Dim b = LoggedIn()
        ' Contact search is opened in its assign mode for a drawing: LogID carries the drawing's
        ' id, and PName names the page to reopen.
        Dim contact = NewContact(b, "Otto", "Pryce")
        Dim drawing As Guid = Guid.NewGuid()
        ' The drawing row is inserted directly; it needs only an id and a number.
        _f.Scalar("INSERT INTO drawing (drawing_id, drawing_nr, ol_client_id) VALUES (@p0, 'PF-A1', 1)", drawing)
        b.Get("Search/ContactSearch.aspx?Page=Contact&LogPage=Project&AssignContact=y&LogID=" & drawing.ToString() & "&PName=ProjectDrawingDetailView.aspx")
        ' A search by the full name narrows the list to the new contact.
        b.Post("Search/ContactSearch.aspx?Page=Contact&LogPage=Project&AssignContact=y&LogID=" & drawing.ToString() & "&PName=ProjectDrawingDetailView.aspx", "txtcontact_name=Otto Pryce", "btnsearch=Search")
        ' The search hands over to the list (Server.Transfer): its form, the first on the page, posts the Assign link.
        b.Html = b.Html.Substring(0, b.Html.IndexOf("</form>"))
        ' The action is the form's path under /contact/. Its "&amp;" is turned back into "&" and
        ' its spaces into %20, so it can be posted back as a URL.
        Dim action As String = Regex.Match(b.Html, "<form[^>]*action=""/contact/([^""]+)""").Groups(1).Value.Replace("&amp;", "&").Replace(" ", "%20")
        ' The first Assign link in the grid is the contact found; its control name is the postback
        ' target.
        Dim row As Match = Regex.Match(b.Html, "(gridContacts\$ctl\d+\$cmdAssign)")
        Assert.True(row.Success, b.Html)
        b.Post("Contact/" & action, "__EVENTTARGET=" & row.Groups(1).Value)
        ' Assigning links exactly this contact to this drawing.
        Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM drawing_contact WHERE drawing_id = @p0 AND contact_id = @p1", drawing, contact)))
        ' The answer calls the registered script with the drawing's detail view and a 1120 by 702
        ' window. The script's own function is checked to be on the page too.
        Assert.Contains("_openAssignedWindows(' ../Project/ProjectDrawingDetailView.aspx?drawingID=" & drawing.ToString() & "',1120,702)", b.Html)
        Assert.Contains("function _openAssignedWindows(url, width, height)", b.Html)
    End Sub

    <Fact>
    Public Sub DocumentIcons_OnContactAndDrawing_DownloadTheFile()
        ' A temporary file with a unique name stands in for a stored document; the test reads its
        ' text back through the page.
        Dim file As String = Path.Combine(Path.GetTempPath(), "pf_" & Guid.NewGuid().ToString("N") & ".txt")
        IO.File.WriteAllText(file, "ground floor notes")
        Dim b = LoggedIn()
        ' NewContact leaves the session on the new contact, whose documents page is opened next.
        Dim document As Guid = Guid.NewGuid(), contact = NewContact(b, "Piet", "Wald")
        ' The document row points at the temporary file through file_unc_path.
        _f.Scalar("INSERT INTO document (document_id, file_unc_path, title, clc_file_type, document_status, is_folder, ol_client_id) VALUES (@p0, @p1, 'Floor notes', 'Text', 'active', 0, 1)", document, file)
        _f.Scalar("INSERT INTO document_contact (document_contact_id, document_id, contact_id, ol_client_id) VALUES (NEWID(), @p0, @p1, 1)", document, contact)
        b.Get("Contact/Contact_Documents.aspx")
        ' The page must render the OpenDoc(this) handler on the document's icon.
        Assert.Contains("OpenDoc(this)", b.Html)
        ' OpenDoc: the row's path in hdnStoreDocPath, the OpenDoc target.
        b.Post("Contact/Contact_Documents.aspx", "__EVENTTARGET=OpenDoc", "hdnStoreDocPath=" & file)
        ' The answer to the OpenDoc postback is the file's own text.
        Assert.Equal("ground floor notes", b.Html)
        ' A drawing added on the project's Logs, its status picked from the type-ahead the page sets up.
        Dim project As Guid = Guid.NewGuid()
        _f.Scalar("INSERT INTO project (project_id, project_number, project_name, status, ol_client_id) VALUES (@p0, 'PF-303', 'Dye Works', 'Active', 1)", project)
        ' Opening the project's detail view puts the session on the project before its Logs page
        ' is opened.
        b.Get("Project/ProjectDetailView.aspx?pid=" & project.ToString() & "&page=Project").Get("Project/ProjectLogs.aspx")
        ' The status id is taken from the text after "For Review |. " in the DrawingStatus
        ' type-ahead answer.
        Dim status As Match = Regex.Match(b.Get("AOAjax.ashx?CustomCall=typeAhead&tableName=DrawingStatus_ajax&ID=").Html, "For Review \|\. ([0-9a-fA-F-]{36})")
        Assert.True(status.Success, b.Html)
        ' The post carries the hidden field the type-ahead fills, Hiddenstatus, next to the
        ' visible text.
        b.Get("Project/ProjectLogs.aspx").Post("Project/ProjectLogs.aspx", "txtdrawing_no=PF-A2", "txttitle=Ground floor", "txtlatestrev=1", "txtdate_issued=" & Date.Today.ToString("MM/dd/yyyy"),
                                               "txtstatus=For Review", "Hiddenstatus=" & status.Groups(1).Value, "btnAddDrawing=Add")
        ' The drawing is found only if its status_id equals the picked id, which shows the hidden
        ' field was saved.
        Dim drawing = _f.Scalar("SELECT drawing_id FROM drawing WHERE drawing_nr = 'PF-A2' AND status_id = @p0", Guid.Parse(status.Groups(1).Value))
        Assert.NotNull(drawing)
        ' The earlier document is linked to the new drawing in the table.
        _f.Scalar("INSERT INTO drawing_document (drawing_document_id, drawing_id, document_id, ol_client_id) VALUES (NEWID(), @p0, @p1, 1)", drawing, document)
        ' The Logs' drawing opens the drawing window, which shows the drawing's detail in its frame.
        Dim page As String = "Project/ProjectDrawingDetail.aspx?Page=Project&LogPage=Project&drawingID=" & drawing.ToString()
        ' The window page is opened first, and then the detail page it shows in its frame.
        b.Get("Project/ProjectDrawingDetailView.aspx?Page=Project&LogPage=Project&drawingID=" & drawing.ToString()).Get(page)
        ' Each document row has the file's path in a hidden cell followed by the icon that calls
        ' OpenDoc(this), which is how the script finds the path it posts.
        Assert.Matches("<td class=""hide"">" & Regex.Escape(file) & "</td><td><img[^>]*onclick=""OpenDoc\(this\)""", b.Html)
        b.Post(page, "__EVENTTARGET=OpenDoc", "hdnStoreDocPath=" & file)
        Assert.Equal("ground floor notes", b.Html)
    End Sub

    <Fact>
    Public Sub InvoiceOptions_NumberTypedOverTheOffer_IsTheInvoicesCustomNumber()
        Dim b = LoggedIn()
        ' NewContact supplies the client contact for the project below.
        Dim project As Guid = Guid.NewGuid(), client = NewContact(b, "Roy", "Millyard"), jobCode As Guid = Guid.NewGuid()
        ' The project is billable and has the new contact as its client.
        _f.Scalar("INSERT INTO project (project_id, project_number, project_name, status, contact_id, project_type_display, ol_client_id) VALUES (@p0, 'PF-302', 'Mill Yard', 'Active', @p1, 'Billable', 1)", project, client)
        _f.Scalar("INSERT INTO project_job_code (project_job_code_id, project_id, job_code_name, ol_client_id, flag_cap) VALUES (@p0, @p1, 'Design', 1, 0)", jobCode, project)
        ' Billing settings for the project: an hourly rate, with time and expenses invoiced and no
        ' tax.
        _f.Scalar("INSERT INTO project_bill (project_bill_id, project_id, ol_client_id, invoice_method, flag_invoice_time, flag_invoice_exp, invoice_report, invoice_balance_due, flag_show_retainer, tax_method, " &
                  "expense_markup_by, expense_markup_amount, adjustment_type, adjustment_by, adjustment_apply_to, adjustment_amount, flag_cap, hourly_cap_amount) " &
                  "VALUES (NEWID(), @p0, 1, 'Hourly Rate', 1, 1, 'c0a1e5b2-7d4e-4f0a-9a51-3e2b8f6d1a03', 1, 0, 'no_tax', 1, 0, 0, 0, 0, 0, 0, 0)", project)
        ' One slip of 1 hour at a rate of 100, total 100, dated the day before the cut-off date
        ' the test posts.
        _f.Scalar("INSERT INTO time_expense (time_expense_id, project_id, user_id, job_code_id, slip_date, slip_type_id, hours, bill_rate, total, invoiced_amount, charge_status_id, completion_image, ol_client_id) " &
                  "VALUES (NEWID(), @p0, @p1, @p2, @p3, 1, 1, 100, 100, 100, 1, '../AO_Images/slip_complete.png', 1)", project, _f.AdminID, jobCode, Date.Today.AddDays(-1))
        ' The pages are walked in the order a user clicks them, so the session reaches the
        ' project's billing options.
        b.Get("Billing/Billing.aspx").Get("Project/ProjectDetailView.aspx?pid=" & project.ToString() & "&page=Project").Get("Billing/ProjectBilling.aspx").Get("Billing/ProjectOptions.aspx")
        ' The next invoice number is read before the options page is used, so that it can be
        ' compared afterwards.
        Dim counter As String = _f.Scalar("SELECT invoice_number FROM invoice_defaults").ToString()
        ' The box offers the number the invoice will get.
        Assert.Matches("id=""txtInvNum""[^>]*value=""" & Regex.Escape(counter) & """|value=""" & Regex.Escape(counter) & """[^>]*id=""txtInvNum""", b.Html)
        ' A number typed over it: the script posts the offer and the typed number.
        b.Submit("Billing/ProjectOptions.aspx", "hdninvoicedate=" & Date.Today.ToString("MM/dd/yyyy"), "hdncutofenddate=" & Date.Today.ToString("MM/dd/yyyy"),
                 "txtInvNum=PF-9001", "hdnInvNo=" & counter, "hdnCustInvNo=PF-9001", "btnContinue=btnContinue")
        ' A draft invoice for the project must carry the typed number as its alt_invoice_number.
        Dim invoice = _f.Scalar("SELECT invoice_id FROM invoice WHERE project_id = @p0 AND alt_invoice_number = 'PF-9001' AND flag_draft = 1", project)
        Assert.NotNull(invoice)
        ' The flag is kept in AOSTABLE under the invoice's id followed by "_CustomInvNo", with the
        ' value "True".
        Assert.Equal("True", _f.Scalar("SELECT ParamValue FROM AOSTABLE WHERE ParamName = @p0", invoice.ToString() & "_CustomInvNo").ToString())
        ' The counter is unchanged; the invoice took the typed number, not the offered one.
        Assert.Equal(counter, _f.Scalar("SELECT invoice_number FROM invoice_defaults").ToString())
    End Sub

End Class
