Imports System.Text.RegularExpressions

''' <summary>The Report Center's contact and document searches, as their pages' scripts post them.</summary>
Partial Public Class ReportCenterTests

    ''' <summary>
    ''' Builds one contact with an Email communication and opens the Contact List's search window
    ''' from the Report Center. It then searches by communication type and checks the count the
    ''' results page reports.
    ''' </summary>
    <Fact>
    Public Sub ContactSearch_CommunicationTypePicked_FindsTheContactsWithOne()
        ' New ids keep these rows apart from other tests' rows, because the collection's tests all
        ' share one database that lives as long as the fixture.
        Dim contact As Guid = Guid.NewGuid(), address As Guid = Guid.NewGuid()
        Dim email = Scalar("SELECT communication_type_id FROM pref_communication_types WHERE description = 'Email'")
        Scalar("INSERT INTO contact (contact_id, contact_name, ol_client_id) VALUES (@p0, 'Vera Quill', 1)", contact)
        Scalar("INSERT INTO address (address_id, contact_id, tab_number, ol_client_id) VALUES (@p0, @p1, 1, 1)", address, contact)
        Scalar("INSERT INTO communications (communication_id, contact_id, address_id, communication_type_id, description, sort_order, ol_Client_ID) VALUES (NEWID(), @p0, @p1, @p2, 'vera@quill.example', 1, 1)", contact, address, email)
        ' Read after the insert and counted by distinct contact, so contacts given Email rows by
        ' other tests are counted too, and a contact with two Email rows counts once.
        Dim expected = CInt(Scalar("SELECT COUNT(DISTINCT contact_id) FROM communications WHERE communication_type_id = @p0", email))
        ' The user may run the standard Contact List.
        Scalar("INSERT INTO user_security_report (users_security_report_id, report_id, user_id, is_allowed, ol_client_id) SELECT NEWID(), report_id, @p0, 1, 1 FROM report R WHERE name = 'Contact List' " &
               "AND NOT EXISTS (SELECT 1 FROM user_security_report S WHERE S.report_id = R.report_id AND S.user_id = @p0)", _f.UserID)
        Dim b = _f.Launch("ReportCenter")
        ' The page HTML-encodes the quotes of the tree's __doPostBack links as &#39;. The captured
        ' "sel|..." argument is what selects the Contact List node.
        Dim node = Regex.Match(b.Body, "__doPostBack\(&#39;tvStandardReports&#39;,&#39;(sel\|[0-9_]+)&#39;\)"">Contact List</a>")
        Assert.True(node.Success, b.Body)
        ' Posting the tree as event target with that argument does what a click on the node does.
        ' PostBack first sets __EVENTARGUMENT to empty, and the values then override it.
        b.PostBack("tvStandardReports", values:=New Dictionary(Of String, String) From {{"__EVENTARGUMENT", node.Groups(1).Value}})
        ' The Search click answers with a window.open script. OpenWindow reads its address and
        ' GETs it in a new Browser that shares this one's cookies, so it stays in the same
        ' session.
        b.PostBack(button:="btnSearch")
        Dim search = b.OpenWindow()
        ' The type picked: its name in the box, its id in hndcomtype (the type-ahead's pick).
        search.PostBack(button:="btnsearch", values:=New Dictionary(Of String, String) From {{"txtcommunication_type_id_ft", "Email"}, {"hndcomtype", email.ToString()}})
        ' The count must match exactly, which shows the search filtered on the posted type id
        ' rather than returning every contact.
        Assert.Contains("fp_SetRecordCount(" & expected & ");", search.Body)
    End Sub

    ''' <summary>
    ''' Runs a title search, then extends it by contact name from a freshly opened search window,
    ''' and expects the union of both searches' documents.
    ''' </summary>
    <Fact>
    Public Sub DocumentSearch_ExtendOnTheContactName_AddsTheContactsDocuments()
        Dim contact As Guid = Guid.NewGuid(), doc As Guid = Guid.NewGuid()
        Scalar("INSERT INTO contact (contact_id, contact_name, ol_client_id) VALUES (@p0, 'Orla Vane', 1)", contact)
        ' Two documents are inserted, and only the first is linked to the contact below. The title
        ' search finds only the second, and the contact search finds only the first.
        Scalar("INSERT INTO document (document_id, title, file_unc_path, clc_file_type, document_status, created_by_id, document_date, ol_client_id) VALUES (@p0, 'Vane survey', '/tmp/v.pdf', 'PDF', 'Active', @p1, GETDATE(), 1), (NEWID(), 'Vane permit', '/tmp/v.pdf', 'PDF', 'Active', @p1, GETDATE(), 1)", doc, _f.UserID)
        Scalar("INSERT INTO document_contact (document_contact_id, document_id, contact_id, ol_client_id) VALUES (NEWID(), @p0, @p1, 1)", doc, contact)
        Scalar("INSERT INTO user_security_report (users_security_report_id, report_id, user_id, is_allowed, ol_client_id) SELECT NEWID(), report_id, @p0, 1, 1 FROM report R WHERE name = 'Document List' " &
               "AND NOT EXISTS (SELECT 1 FROM user_security_report S WHERE S.report_id = R.report_id AND S.user_id = @p0)", _f.UserID)
        Dim b = _f.Launch("ReportCenter")
        Dim node = Regex.Match(b.Body, "__doPostBack\(&#39;tvStandardReports&#39;,&#39;(sel\|[0-9_]+)&#39;\)"">Document List</a>")
        Assert.True(node.Success, b.Body)
        b.PostBack("tvStandardReports", values:=New Dictionary(Of String, String) From {{"__EVENTARGUMENT", node.Groups(1).Value}})
        b.PostBack(button:="btnSearch")
        Dim search = b.OpenWindow()
        search.PostBack(button:="btnsearch", values:=New Dictionary(Of String, String) From {{"txttitle", "Vane permit"}})
        ' The search window is opened again from the Report Center to extend the last search.
        b.PostBack(button:="btnSearch")
        search = b.OpenWindow()
        ' btnextend adds to the previous result rather than replacing it. The title is cleared so
        ' the new criterion is the contact name alone.
        search.PostBack(button:="btnextend", values:=New Dictionary(Of String, String) From {{"txttitle", ""}, {"txtcontact_name_ft", "Orla Vane"}})
        ' The extended search finds the earlier title's document and the contact's.
        Assert.Contains("fp_SetRecordCount(2);", search.Body)
        ' Checks that the page shows no message about a query that could not run, so a count of 2
        ' cannot come from an error page.
        Assert.DoesNotContain("could not be run", search.Body)
    End Sub

End Class
