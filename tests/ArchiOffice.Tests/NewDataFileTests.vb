Imports System.Text.RegularExpressions

''' <summary>
''' The jobs a new company data file must allow as the README's first run leaves it (the master rows,
''' no preference saved first), as Admin over HTTP.
''' </summary>
<Collection("WebApp")>
Public Class NewDataFileTests
    ''' <summary>
    ''' Fixture shared by the "WebApp" collection; gives SQL access through Scalar and the Admin
    ''' login.
    ''' </summary>
    Private ReadOnly _f As WebAppFixture

    Public Sub New(f As WebAppFixture)
        _f = f
    End Sub

    ''' <summary>
    ''' Logs in as Admin, opens the page and requires a 200 before the test posts to it.
    ''' </summary>
    Private Function Open(ByVal page As String) As Browser
        Dim b = New Browser(_f).Login("Admin", "Admin", NameOf(NewDataFileTests))
        b.Get(page)
        Assert.True(b.Status = 200, b.Html)
        Return b
    End Function

    <Fact>
    Public Sub UsersDetails_ANewUser_JoinsTheDefaultWorkgroupWithHisHrRowAndContact()
        Dim b = Open("Preference/UsersDetails.aspx")
        ' hdnUserDetails carries the new user's fields joined by "^", as the page's hidden field
        ' holds them.
        b.Submit("Preference/UsersDetails.aspx", "hdnUserDetails=Nell Newhire^NN^nell^nell-pw", "btnDone=Done")
        Assert.True(b.Status = 200, b.Html)
        ' Inner joins return nothing unless the group, the HR row and the contact all exist. The
        ' group must be Staff.
        Assert.Equal("Staff", _f.Scalar("SELECT G.name FROM user_table U INNER JOIN security_group G ON G.security_group_id = U.security_group_id INNER JOIN user_hr H ON H.user_hr_id = U.user_hr_id INNER JOIN contact C ON C.contact_id = U.contact_id WHERE U.user_logon = 'nell'"))
    End Sub

    <Fact>
    Public Sub BillingDefaults_Save_KeepsTheShippedPaymentTerm()
        Dim b = Open("Preference/BillingDefaults.aspx")
        ' A Save postback with no field changed, so the saved values are the ones the page loaded.
        b.Submit("Preference/BillingDefaults.aspx", "__EVENTTARGET=lnkSave")
        Assert.True(b.Status = 200, b.Html)
        ' The term is stored as a value-list id. The join turns it into its description, "30".
        Assert.Equal("30", _f.Scalar("SELECT V.description FROM invoice_defaults D INNER JOIN value_lists_values V ON V.vl_values_id = D.payment_terms_days"))
    End Sub

    <Fact>
    Public Sub SystemFormats_Save_StoresTheFirstPhoneFormat()
        Dim b = Open("Preference/SystemFormats.aspx")
        b.Submit("Preference/SystemFormats.aspx", "__EVENTTARGET=lnkSave")
        Assert.True(b.Status = 200, b.Html)
        ' Saving unchanged stores "(###) ###-####", the format the test expects.
        Assert.Equal("(###) ###-####", _f.Scalar("SELECT phone_number_format FROM preferences_locale"))
    End Sub

    <Fact>
    Public Sub BillingLabels_ListsTheInvoiceSlipLabels()
        Dim b = Open("Preference/BillingLabels.aspx")
        ' The Employee label must be followed by a hidden cell holding a 36-character Guid.
        Assert.Matches(">Employee</td><td class=""hide"">[0-9a-fA-F-]{36}</td>", b.Html)
    End Sub

    <Fact>
    Public Sub AddNewProject_GetsItsBillingRowFromTheBillingDefaults()
        Dim client As Guid = Guid.NewGuid()
        _f.Scalar("INSERT INTO contact (contact_id, contact_name, company_name) VALUES (@p0, 'Fern Firstrun', 'Firstrun Inc')", client)
        ' The client gets a billing address.
        _f.Scalar("INSERT INTO address (address_id, contact_id, billing_flag, tab_number, ol_client_id) VALUES (NEWID(), @p0, 1, 1, 1)", client)
        Const page As String = "Project/ProjectAddNewProject.aspx?p_name=Project"
        Dim b = Open(page)
        ' No document paths yet, as the first run leaves them.
        Dim paths = _f.Scalar("SELECT doc_storage_path_win FROM preferences")
        _f.Scalar("UPDATE preferences SET doc_storage_path_win = NULL")
        Try
            ' The postback target of the client's link named Fern Firstrun, read from its
            ' HTML-encoded __doPostBack call, posted with the billable type.
            b.Post(page, "__EVENTTARGET=" & Regex.Match(b.Html, "__doPostBack\(&#39;([^&]+)&#39;,&#39;&#39;\)"">Fern Firstrun<").Groups(1).Value, "ptype=radBillable")
            b.Post(page, "ptype=radBillable", "Hidden_Contact_Id=" & client.ToString(), "txtprjNo=FR-101", "txtprjName=Firstrun Hall", "btnContClient=Continue")
        Finally
            _f.Scalar("UPDATE preferences SET doc_storage_path_win = @p0", If(paths, DBNull.Value))
        End Try
        ' The new project's billing row must use Hourly Rate.
        Assert.Equal("Hourly Rate", _f.Scalar("SELECT B.invoice_method FROM project_bill B INNER JOIN project P ON P.project_id = B.project_id WHERE P.project_number = 'FR-101'"))
        ' The project has no folder, and the window says why.
        Assert.Contains("id=""hdnDocErr"" name=""hdnDocErr"" value=""true""", b.Html)
        ' The script must clear the flag before it alerts, so the message appears once.
        Assert.Matches("if \(docErr.value == 'true'\) \{\s*docErr.value = '';\s*alert\('The project was saved, but its document folder could not be made\.", b.Html)
    End Sub

    <Fact>
    Public Sub ProjectDocuments_SaveAll_SavesAFileWithItsTypeAndIcon()
        Dim project As Guid = Guid.NewGuid()
        ' The project's folder is named FR-201, which gives the path under Project Docs below.
        _f.Scalar("INSERT INTO project (project_id, project_number, project_name, status, folder, ol_client_id) VALUES (@p0, 'FR-201', 'Firstrun Docs', 'Active', 'FR-201', 1)", project)
        ' The documents folder as the Admin app's other settings save it.
        _f.Scalar("UPDATE preferences SET doc_link_path_win = @p0 WHERE ISNULL(doc_link_path_win, '') = ''", Path.Combine(Path.GetTempPath(), "aodocs_" & Guid.NewGuid().ToString("N")))
        ' notes.pdf is laid under Storage/Project Docs/FR-201/Reports.
        Dim folder = Path.Combine(CStr(_f.Scalar("SELECT doc_link_path_win FROM preferences")), "Storage", "Project Docs", "FR-201", "Reports")
        Directory.CreateDirectory(folder)
        File.WriteAllText(Path.Combine(folder, "notes.pdf"), "%PDF notes")
        Dim b = Open("Project/ProjectDetailView.aspx?pid=" & project.ToString() & "&Page=Project")
        b.Get("Project/ProjectDocuments.aspx")
        ' The Save All postback, sent together with the list's rows-per-page and operator fields.
        b.Post("Project/ProjectDocuments.aspx", "__EVENTTARGET=lnkSaveAll", "__EVENTARGUMENT=", "ddrowsel=15", "ddlOperator=AND")
        ' Finds the saved row for notes.pdf with type PDF, linked to this project, and reads its
        ' icon path.
        Dim icon = CStr(_f.Scalar("SELECT d.clc_file_type_icon FROM document d INNER JOIN document_project dp ON dp.document_id = d.document_id WHERE dp.project_id = @p0 AND d.file_name = 'notes.pdf' AND d.clc_file_type = 'PDF'", project))
        ' The stored path such as "..\x" becomes a forward-slash path from the site root, and that
        ' address must answer 200.
        b.Get(icon.Replace("..\", "").Replace("\", "/"))
        Assert.Equal(200, b.Status)
    End Sub
End Class
