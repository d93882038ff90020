Imports System.Text.RegularExpressions

''' <summary>A contact's new document from a template, a weekly event's copies, and the folder picker
''' of a Mac user's sync settings, over HTTP as the pages and their scripts post them.</summary>
<Collection("WebApp")>
Public Class ContactDocEventFolderTests
    Private ReadOnly _f As WebAppFixture

    Public Sub New(f As WebAppFixture)
        _f = f
    End Sub

    Private Function Admin() As Browser
        Return New Browser(_f).Login("Admin", "Admin", NameOf(ContactDocEventFolderTests)).Get("Main/Dashboard.aspx")
    End Function

    <Fact>
    Public Sub ContactDocuments_NewDocument_IsMadeFromATemplateInTheContactsFolderAndListed()
        ' The template and documents folders as the Admin app saves them (temp folders when none is set).
        _f.Scalar("UPDATE preferences SET doc_storage_path_win = @p0 WHERE ISNULL(doc_storage_path_win, '') = ''", Path.Combine(Path.GetTempPath(), "aotemplates_" & Guid.NewGuid().ToString("N")))
        _f.Scalar("UPDATE preferences SET doc_link_path_win = @p0 WHERE ISNULL(doc_link_path_win, '') = ''", Path.Combine(Path.GetTempPath(), "aodocs_" & Guid.NewGuid().ToString("N")))
        ' The template file goes into the storage folder, read back from the first preferences
        ' row.
        Dim template = Path.Combine(CStr(_f.Scalar("SELECT TOP 1 doc_storage_path_win FROM preferences")), "Contact greeting.txt")
        Directory.CreateDirectory(Path.GetDirectoryName(template))
        File.WriteAllText(template, "Dear client")
        ' The template path is stored with backslashes. The saved copy's path is turned back to
        ' slashes before the file is read below.
        _f.Scalar("INSERT INTO pref_document_template (pref_document_template_id, file_name, file_title, file_unc_path, file_path_pc, is_quick_doc, clc_file_type_id, pref_document_type_id, sort_order, macro_created_file, ol_client_id) VALUES (NEWID(), 'Contact greeting.txt', 'Contact greeting', @p0, '', 0, '00000005-0000-0000-0000-000000000000', '00000005-0000-0000-0000-000000000000', 3, 0, 1)", template.Replace("/", "\"))
        Dim contact As Guid = Guid.NewGuid()
        _f.Scalar("INSERT INTO contact (contact_id, contact_name, first_name, last_name, company_name) VALUES (@p0, 'Cora Quill', 'Cora', 'Quill', 'Quill Ltd')", contact)
        _f.Scalar("INSERT INTO address (address_id, contact_id, tab_number, tab_name, ol_client_id) VALUES (NEWID(), @p0, 1, 'Business', 1)", contact)

        ' ContactEdit puts the contact into the session before its documents tab is opened.
        Dim b = Admin().Get("Contact/ContactEdit.aspx?Page=Contact&ContactId=" & contact.ToString()).Get("Contact/Contact_Documents.aspx")
        ' The address from the tab's window.open call, without its leading ../.
        Dim url = Regex.Match(b.Html, "window\.open\('\.\./(DocumentManagement/NewContactDocument\.aspx[^']*)'").Groups(1).Value   ' the tab's New document
        Assert.True(url <> "", b.Html)
        b.Get(url)
        ' The tree node's postback argument for the template, captured up to the first encoded
        ' character. One tag may sit between the link and the file name.
        Dim node = Regex.Match(b.Html, "__doPostBack\(&#39;tv&#39;,&#39;([^&]*)&#39;\)"">(?:<[^>]*>)?Contact greeting\.txt<")
        Assert.True(node.Success, b.Html)
        ' Posting the node's argument selects the template.
        b.Submit(url, "__EVENTTARGET=tv", "__EVENTARGUMENT=" & node.Groups(1).Value, "hdnDocType=AllDocks")
        ' Create, as the page's script posts it for a contact.
        Assert.Contains("return fp_CreateDoc();", b.Html)
        ' Reads the value the script writes into hdnCallFrom and the control name it posts back
        ' by, so the post below follows the page as it was rendered.
        Dim create = Regex.Match(b.Html, "getElementById\('hdnCallFrom'\)\.value = '([^']*)';\s*__doPostBack\('(\w+)'")
        b.Submit(url, "__EVENTTARGET=" & create.Groups(2).Value, "__EVENTARGUMENT=", "hdnCallFrom=" & create.Groups(1).Value, "txt_title=Welcome note")

        Dim saved = CStr(_f.Scalar("SELECT d.file_unc_path FROM document d INNER JOIN document_contact dc ON dc.document_id = d.document_id WHERE dc.contact_id = @p0 AND d.title = 'Welcome note'", contact))
        ' The saved path contains "C" followed by the contact's id.
        Assert.Contains("C" & contact.ToString(), saved)
        ' The copy holds the template's text.
        Assert.Equal("Dear client", File.ReadAllText(saved.Replace("\", "/")))
        Assert.Contains("Welcome note", b.Get("Contact/Contact_Documents.aspx").Html)
    End Sub

    <Fact>
    Public Sub RepeatEvent_Weekly_EachCopyKeepsTheEventsDuration()
        Dim b = Admin().Get("Cal/CalendarDetailView.aspx?Page=Calendar").Get("Cal/EventDetails.aspx?Page=Calendar")
        b.Post("Cal/EventDetails.aspx?Page=Calendar", "__EVENTTARGET=lnkSave", "txtEventID=Cdoc design review", "DDType=00000003-0000-0000-0000-000000000000",
               "txtDate=12/22/2031", "txtStartTime=02:00 PM", "txtEndTime=03:00 PM", "txtHrs=1")
        Dim id = CInt(_f.Scalar("SELECT event_id FROM event WHERE name = 'Cdoc design review'"))
        ' The recurrence id is left empty for an event that is not yet in a series; the date and
        ' times are URL-encoded.
        Dim page As String = "Cal/RepeatEvent.aspx?pEventID=" & id & "&pRecurrenceID=&pDate=12%2F22%2F2031&pStart=02%3A00%20PM&pEnd=03%3A00%20PM"
        ' Only the count is posted; the dialog's other fields take the values posted by default.
        b.Get(page).Submit(page, "__EVENTTARGET=lnkOk", "txtOccurrences=2")
        ' With two occurrences, the only other row is the copy. It falls seven days after 12/22,
        ' on 12/29, at the same 2:00 to 3:00 PM.
        Assert.Equal(#12/29/2031 2:00:00 PM#, CDate(_f.Scalar("SELECT start_datetime FROM event WHERE name = 'Cdoc design review' AND event_id <> @p0", id)))
        Assert.Equal(#12/29/2031 3:00:00 PM#, CDate(_f.Scalar("SELECT end_datetime FROM event WHERE name = 'Cdoc design review' AND event_id <> @p0", id)))
    End Sub

    <Fact>
    Public Sub FolderList_APickedFolder_IsHandedBackByAFunctionDefinedBeforeItsCall()
        Dim url = "FolderList/folderlist.aspx?frm=UsersSync&txtBox=txtScratchFolder&RootFolder=&FileType=*&SelMode=Folder&IsAbsolutePath=True"   ' as the Mac sync button opens it
        Dim b = Admin().Get(url)
        Dim pick = Regex.Match(b.Html, "__doPostBack\(&#39;tv&#39;,&#39;([^&]*)&#39;\)"">tmp</a>")
        Assert.True(pick.Success, b.Html)
        b.Post(url, "__EVENTTARGET=tv", "__EVENTARGUMENT=" & pick.Groups(1).Value)
        ' Positions of the first call to updateWin and of the function's definition; IndexOf gives
        ' -1 when either is missing.
        Dim callAt = b.Html.IndexOf("updateWin('"), definedAt = b.Html.IndexOf("function updateWin(")
        Assert.True(callAt > 0 AndAlso definedAt >= 0 AndAlso definedAt < callAt, b.Html)   ' the page's scripts run in order
    End Sub
End Class
