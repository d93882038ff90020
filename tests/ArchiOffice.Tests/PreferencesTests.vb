Imports System.Diagnostics
Imports System.Net
Imports System.Net.Sockets
Imports System.Text.RegularExpressions

''' <summary>Its own web app and database, as these tests change company-wide settings; run on its
''' own, as two web apps starting at once make the other's first request fail.</summary>
<CollectionDefinition("Preferences", DisableParallelization:=True)>
Public Class PreferencesCollection
    Implements ICollectionFixture(Of WebAppFixture)
End Class

''' <summary>
''' The Preferences pages over HTTP, reached from Preference/Preference.aspx after login: workgroups,
''' users and their privileges, system defaults and formats, the licence key and the SMTP test mail.
''' </summary>
<Collection("Preferences")>
Partial Public Class PreferencesTests
    ''' <summary>
    ''' The collection fixture that xUnit hands to every test here, so rows one test adds, such as
    ''' workgroups, users and list entries, are still present for later tests.
    ''' </summary>
    Private ReadOnly _f As WebAppFixture

    ''' <summary>
    ''' xUnit builds a new instance of this class for each test and passes in the same collection
    ''' fixture every time.
    ''' </summary>
    Public Sub New(f As WebAppFixture)
        _f = f
    End Sub

    ''' <summary>
    ''' Logs in, then opens pages in the order a user's clicks would: the page the login redirects
    ''' to, the Preferences frame page, then the wanted page. Every step must answer 200, or the
    ''' test fails showing that step's HTML. Callers search the returned browser's last page and
    ''' post back to it.
    ''' </summary>
    Private Function OpenAs(ByVal user As String, ByVal password As String, ByVal page As String) As Browser
        Dim b = New Browser(_f).Login(user, password)
        ' Location is the login response's redirect target; its leading slash is dropped so it is
        ' requested as a path relative to the app, like the other requests.
        b.Get(b.Location.TrimStart("/"c)) ' the Dashboard the login sends to
        b.Get("Preference/Preference.aspx?Page=Preference")
        ' Passing b.Html as the failure message puts the returned page into the test output.
        Assert.True(b.Status = 200, b.Html)
        b.Get(page)
        Assert.True(b.Status = 200, b.Html)
        Return b
    End Function

    ''' <summary>
    ''' Returns its argument, so a Submit can be checked and used in one expression, as in
    ''' Ok(b.Submit(...)).
    ''' </summary>
    Private Shared Function Ok(ByVal b As Browser) As Browser
        Assert.True(b.Status = 200, b.Html)
        Return b
    End Function

    ''' <summary>The name of the first grid row's control whose text box is still empty (a new row).</summary>
    Private Shared Function EmptyRowField(ByVal b As Browser, ByVal grid As String, ByVal control As String) As String
        ' Builds a pattern such as gridGroup\$ctl\d+\$txtname, escaping the dollar signs. The
        ' lookahead rejects any input tag that already carries a value attribute, so only a fresh
        ' row's box matches, e.g. gridGroup$ctl05$txtname. If nothing matches, the result is the
        ' empty string.
        Return Regex.Match(b.Html, "<input[^>]*name=""(" & grid & "\$ctl\d+\$" & control & ")""(?![^>]*value=)").Groups(1).Value
    End Function

    ''' <summary>WorkGroupSecurity: a new workgroup (all privileges denied) named and made the default.</summary>
    Private Sub AddDefaultWorkgroup(ByVal name As String)
        Dim b = OpenAs("Admin", "Admin", "Preference/WorkGroupSecurity.aspx")
        ' An image button's click is posted as name.x and name.y coordinates; any numbers serve.
        Ok(b.Submit("Preference/WorkGroupSecurity.aspx", "btnAddRecord.x=1", "btnAddRecord.y=1"))
        Dim field = EmptyRowField(b, "gridGroup", "txtname")
        ' One save post fills the new row. Its other controls are reached by swapping txtname in
        ' the field name, which keeps the same ctl index. A checked box posts "on", and lnkSave as
        ' __EVENTTARGET runs the save.
        Ok(b.Submit("Preference/WorkGroupSecurity.aspx", field & "=" & name, field.Replace("txtname", "chkDefault") & "=on",
                    field.Replace("txtname", "hdnRowChanged") & "=RowChanged", "__EVENTTARGET=lnkSave"))
    End Sub

    ''' <summary>UsersDetails: the add-user dialog's Done (name^initials^login^password).</summary>
    Private Function AddUser(ByVal name As String, ByVal login As String, ByVal password As String) As Browser
        Dim b = OpenAs("Admin", "Admin", "Preference/UsersDetails.aspx")
        ' Posts the dialog's result as one caret-separated value whose second field is the login
        ' upper-cased. For example, login pat with password pat-pw gives name^PAT^pat^pat-pw.
        Return Ok(b.Submit("Preference/UsersDetails.aspx", $"hdnUserDetails={name}^{login.ToUpper()}^{login}^{password}", "btnDone=Done"))
    End Function

    ''' <summary>
    ''' What a new company's setup gives and the master rows do not yet (requested): a report
    ''' category for the reports, and first values for the preference columns the pages read.
    ''' </summary>
    Private Sub SeedSetupValues()
        ' The NOT EXISTS guard inserts only into an empty report_category table, so calling the
        ' seed again adds no duplicate row.
        _f.Scalar("INSERT INTO report_category (report_category_id, name) SELECT 'project', 'Project' WHERE NOT EXISTS (SELECT 1 FROM report_category)")
        ' Reports without a category get the lowest existing category id, so after this every
        ' report has one.
        _f.Scalar("UPDATE report SET report_category_id = (SELECT MIN(report_category_id) FROM report_category) WHERE report_category_id IS NULL")
        ' ISNULL replaces only nulls and keeps values already set, so repeating the update changes
        ' nothing further.
        _f.Scalar("UPDATE preferences SET rfp_number = ISNULL(rfp_number, ''), use_contact_address_rfp = ISNULL(use_contact_address_rfp, 0), project_number = ISNULL(project_number, ''), default_area_unit_of_measure = ISNULL(default_area_unit_of_measure, ''), department = ISNULL(department, ''), use_contact_address = ISNULL(use_contact_address, 0)")
        _f.Scalar("UPDATE invoice_defaults SET flag_show_header_footer = ISNULL(flag_show_header_footer, 0), invoice_balance_due = ISNULL(invoice_balance_due, 0)")
    End Sub

    ''' <summary>
    ''' Requests every page the Preferences page opens in its ifPreference frame and gathers all
    ''' failing pages with their titles, rather than stopping at the first failure.
    ''' </summary>
    <Fact>
    Public Sub EveryPreferencesPage_OpensFromThePreferencesPage()
        SeedSetupValues()
        Dim b = OpenAs("Admin", "Admin", "Preference/Preference.aspx?Page=Preference")
        Dim links = Regex.Matches(b.Html, "href=""([^""]+\.aspx)"" target=""ifPreference""").Cast(Of Match)().Select(Function(m) m.Groups(1).Value).ToList()
        ' Pins the number of frame links, so adding or removing a link on the Preferences page
        ' makes this fail.
        Assert.Equal(43, links.Count)
        links.Add("ImportTemplates.aspx") ' the page hides its Import link (prefImport) from every user
        Dim failed As New List(Of String)
        For Each link In links
            ' Links starting with ../ point outside the Preference folder and are taken from the
            ' app root: ../Company/Page.aspx becomes Company/Page.aspx. All other links are
            ' resolved under Preference/.
            b.Get(If(link.StartsWith("../"), link.Substring(3), "Preference/" & link))
            ' The page's title text tells which error page came back for that link.
            If b.Status <> 200 Then failed.Add(link & ": " & Regex.Match(b.Html, "<title>([^<]*)").Groups(1).Value.Trim())
        Next
        ' Assert.Empty prints the whole failure list when it is not empty.
        Assert.Empty(failed)
    End Sub

    ''' <summary>
    ''' Makes a new default workgroup, which denies every privilege, then checks that a user added
    ''' afterwards joins it and carries its denials.
    ''' </summary>
    <Fact>
    Public Sub AddUser_JoinsTheDefaultWorkgroupWithItsPrivileges()
        AddDefaultWorkgroup("Drafters")
        Dim b = AddUser("Pat Ann Drafter", "pat", "pat-pw")
        Assert.Contains("Pat Ann Drafter", b.Html)
        ' The user's contact takes the last word of the name as its last name.
        Assert.Equal("Drafter", _f.Scalar("SELECT c.last_name FROM user_table u JOIN contact c ON c.contact_id = u.contact_id WHERE u.user_logon = 'pat'"))
        ' Reads, through security_group_id, the name of the workgroup the new user was put in; it
        ' must be the one just made default.
        Assert.Equal("Drafters", _f.Scalar("SELECT g.name FROM user_table u JOIN security_group g ON g.security_group_id = u.security_group_id WHERE u.user_logon = 'pat'"))
        ' Equal counts mean that each privilege was copied to the user as a denied row.
        Assert.Equal(_f.Scalar("SELECT COUNT(*) FROM security_privilege"),
                     _f.Scalar("SELECT COUNT(*) FROM user_security_privilege p JOIN user_table u ON u.user_id = p.user_id WHERE u.user_logon = 'pat' AND p.is_allowed = 0"))
    End Sub

    <Fact>
    Public Sub AddUser_WithATakenLogin_IsRefused()
        AddDefaultWorkgroup("Checkers")
        AddUser("Lee First", "lee", "pw1")
        Dim b = AddUser("Lee Second", "lee", "pw2")
        Assert.Contains("The user login lee is already in use with another user account.", b.Html)
        ' Exactly one row with that login shows the refused add wrote nothing.
        Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM user_table WHERE user_logon = 'lee'")))
    End Sub

    <Fact>
    Public Sub UserWithoutThePreferencesPrivilege_IsKeptOutUntilGranted()
        AddDefaultWorkgroup("Interns")
        AddUser("Kim Intern", "kim", "kim-pw")
        Dim kim = OpenAs("kim", "kim-pw", "Preference/Preference.aspx?Page=Preference")
        ' Without the privilege, the Preferences page lacks the SystemDefaults.aspx link; its
        ' absence is the sign used here.
        Assert.DoesNotContain("SystemDefaults.aspx", kim.Html)

        ' UsersSecurity: pick Kim's row, the System category, allow Preferences, save.
        Dim b = OpenAs("Admin", "Admin", "Preference/UsersSecurity.aspx")
        ' Read now for the privilege query below; Guid.Parse passes it as a Guid parameter.
        Dim id As String = _f.Scalar("SELECT user_id FROM user_table WHERE user_logon = 'kim'").ToString()
        ' Posting the row selection loads the chosen user's privileges, which the heading check
        ' below confirms.
        Ok(b.Submit("Preference/UsersSecurity.aspx", SelectRow(b, "kim"), "__EVENTTARGET=SELECTROW"))
        Assert.Contains("Privileges: Kim", b.Html)
        ' The System category's option value is whatever the page renders, so it is read from the
        ' HTML rather than fixed.
        Dim system = Regex.Match(b.Html, "<option value=""([^""]*)"">System</option>").Groups(1).Value
        ' Changing ddType by postback redraws the privilege grid for that category, which must
        ' happen before a box in it can be ticked.
        Ok(b.Submit("Preference/UsersSecurity.aspx", "ddType=" & system, "__EVENTTARGET=ddType"))
        ' Finds the chkAllowed box in the row whose next cell reads Preferences, so the right row
        ' is ticked whatever its ctl number.
        Dim box = Regex.Match(b.Html, "name=""(gridPrivilege\$ctl\d+\$chkAllowed)""[^<]*</td><td>Preferences<").Groups(1).Value
        Ok(b.Submit("Preference/UsersSecurity.aspx", box & "=on", "__EVENTTARGET=lnkSave"))
        ' The save must leave an allowed row for this privilege flagged is_custom = 1 for this
        ' user.
        Assert.Equal(1, CInt(_f.Scalar("SELECT p.is_custom FROM user_security_privilege p JOIN security_privilege s ON s.security_privilege_id = p.security_privilege_id WHERE p.user_id = @p0 AND s.code = 'preferences' AND p.is_allowed = 1", Guid.Parse(id))))

        ' A fresh login after the save now lists the link.
        kim = OpenAs("kim", "kim-pw", "Preference/Preference.aspx?Page=Preference")
        Assert.Contains("SystemDefaults.aspx", kim.Html)
    End Sub

    ''' <summary>The row id and place of a user in a page's user grid, as a click on the row posts them.</summary>
    Private Function SelectRow(ByVal b As Browser, ByVal login As String) As String
        ' Lower-cased so it compares with the grid ids, which are lower-cased below too.
        Dim id As String = _f.Scalar("SELECT user_id FROM user_table WHERE user_logon = @p0", login).ToString().ToLower()
        ' Each grid row starts with a hidden cell holding a 36-character id, and the list keeps
        ' their page order.
        Dim ids = Regex.Matches(b.Html, "<tr[^>]*>\s*<td class=""hide"">([0-9a-fA-F-]{36})</td>").Cast(Of Match)().Select(Function(m) m.Groups(1).Value.ToLower()).ToList()
        ' The place is 1-based: the third row gives hdnSelRowId=<id>^^3. A user missing from the
        ' grid gives IndexOf -1, and so place 0.
        Return $"hdnSelRowId={id}^^{ids.IndexOf(id) + 1}"
    End Function

    <Fact>
    Public Sub UsersHR_StatusAndNumberAreSaved_TheLastAdministratorStaysActive()
        AddDefaultWorkgroup("Field Staff")
        AddUser("Ray Field", "ray", "ray-pw")
        Dim b = OpenAs("Admin", "Admin", "Preference/UsersHR.aspx")
        ' Setting the Admin account, the last Administrator, to Terminated must be refused with a
        ' message and leave its status Active.
        Ok(b.Submit("Preference/UsersHR.aspx", SelectRow(b, "Admin"), "__EVENTTARGET=SELECTROW"))
        Ok(b.Submit("Preference/UsersHR.aspx", "ddStatus=Terminated", "cmdSave.x=1", "cmdSave.y=1"))
        Assert.Contains("This user account is the last Administrator account.", b.Html)
        Assert.Equal("Active", _f.Scalar("SELECT status FROM user_table WHERE user_logon = 'Admin'"))

        ' The user added above is an ordinary account. Its status goes to user_table and its
        ' number to the linked user_hr row.
        Ok(b.Submit("Preference/UsersHR.aspx", SelectRow(b, "ray"), "__EVENTTARGET=SELECTROW"))
        Ok(b.Submit("Preference/UsersHR.aspx", "ddStatus=On Leave", "txtNumber=E-042", "cmdSave.x=1", "cmdSave.y=1"))
        Assert.Equal("On Leave", _f.Scalar("SELECT status FROM user_table WHERE user_logon = 'ray'"))
        Assert.Equal("E-042", _f.Scalar("SELECT h.employee_number FROM user_table u JOIN user_hr h ON h.user_hr_id = u.user_hr_id WHERE u.user_logon = 'ray'"))
    End Sub

    <Fact>
    Public Sub UsersReports_AReportAllowedForOneUser_IsSavedAsTheirOwn()
        SeedSetupValues()
        AddDefaultWorkgroup("Reporters")
        AddUser("Rita Report", "rita", "rita-pw")
        ' After SeedSetupValues every report has a category, so MIN over report yields a category
        ' holding at least one report.
        Dim category As String = _f.Scalar("SELECT MIN(report_category_id) FROM report").ToString()
        Dim b = OpenAs("Admin", "Admin", "Preference/UsersReports.aspx")
        Ok(b.Submit("Preference/UsersReports.aspx", SelectRow(b, "rita"), "__EVENTTARGET=SELECTROW"))
        ' Choosing the category redraws the report grid; the first chkAllowed box in it is then
        ' ticked.
        Ok(b.Submit("Preference/UsersReports.aspx", "ddType=" & category, "__EVENTTARGET=ddType"))
        Dim box = Regex.Match(b.Html, "name=""(gridReport\$ctl\d+\$chkAllowed)""").Groups(1).Value
        Ok(b.Submit("Preference/UsersReports.aspx", box & "=on", "__EVENTTARGET=lnkSave"))
        ' One allowed, custom row shows the report was stored against this user.
        Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM user_security_report r JOIN user_table u ON u.user_id = r.user_id WHERE u.user_logon = 'rita' AND r.is_allowed = 1 AND r.is_custom = 1")))
    End Sub

    <Fact>
    Public Sub WorkGroupReports_AReportAllowedForAWorkgroup_IsAllowedForItsUsers()
        SeedSetupValues()
        AddDefaultWorkgroup("Estimators")
        AddUser("Eve Estimator", "eve", "eve-pw")
        ' Guid.ToString gives lower-case hex, matching the row ids lower-cased below, so IndexOf
        ' can find it.
        Dim group As String = _f.Scalar("SELECT security_group_id FROM security_group WHERE name = 'Estimators'").ToString()
        Dim b = OpenAs("Admin", "Admin", "Preference/WorkGroupReports.aspx")
        ' Row ids and select-link targets are both read in page order, so the nth id pairs with
        ' the nth __doPostBack target; &#39; is the HTML-encoded quote in the rendered call.
        Dim ids = Regex.Matches(b.Html, "<tr[^>]*>\s*<td class=""hide"">([0-9a-fA-F-]{36})</td>").Cast(Of Match)().Select(Function(m) m.Groups(1).Value.ToLower()).ToList()
        Dim selects = Regex.Matches(b.Html, "__doPostBack\(&#39;(gridGroup\$ctl\d+\$ctl\d+)&#39;").Cast(Of Match)().Select(Function(m) m.Groups(1).Value).ToList()
        Ok(b.Submit("Preference/WorkGroupReports.aspx", "__EVENTTARGET=" & selects(ids.IndexOf(group))))
        ' The heading confirms that the grid now shows this workgroup's reports.
        Assert.Contains("Reports: Estimators", b.Html)
        Dim box = Regex.Match(b.Html, "name=""(gridReport\$ctl\d+\$chkAllowed)""").Groups(1).Value
        Ok(b.Submit("Preference/WorkGroupReports.aspx", box & "=on", "__EVENTTARGET=lnkSave"))
        ' Saving writes one allowed report row for the workgroup itself.
        Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM security_group_report WHERE security_group_id = @p0 AND is_allowed = 1", Guid.Parse(group))))
        ' The group's member also gets an allowed row, so a workgroup grant reaches its users.
        Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM user_security_report r JOIN user_table u ON u.user_id = r.user_id WHERE u.user_logon = 'eve' AND r.is_allowed = 1")))
    End Sub

    <Fact>
    Public Sub UsersTimeExpense_SlipDefaultsAndHours_AreSavedForTheUser()
        Dim b = OpenAs("Admin", "Admin", "Preference/UsersTimeExpense.aspx")
        Ok(b.Submit("Preference/UsersTimeExpense.aspx", SelectRow(b, "Admin"), "__EVENTTARGET=SELECTROW"))
        ' One save carries both slip defaults and the Monday hours; all three are read back from
        ' the Admin user's user_hr row, the hours from req_hours2.
        Ok(b.Submit("Preference/UsersTimeExpense.aspx", "ddProject=PREV", "ddType=Expense", "txtMonHours=6", "__EVENTTARGET=lnkSave"))
        Assert.Equal("PREV", _f.Scalar("SELECT time_expense_slip_proj_option FROM user_hr WHERE user_id = @p0", _f.AdminID))
        Assert.Equal("Expense", _f.Scalar("SELECT time_expense_slip_type_option FROM user_hr WHERE user_id = @p0", _f.AdminID))
        ' CDbl turns whatever numeric type the query returns into Double, so it compares with 6.0.
        Assert.Equal(6.0, CDbl(_f.Scalar("SELECT req_hours2 FROM user_hr WHERE user_id = @p0", _f.AdminID)))
    End Sub

    <Fact>
    Public Sub UsersFormats_TheUserNameFormat_NamesTheNextNewUser()
        AddDefaultWorkgroup("Formatters")
        Dim b = OpenAs("Admin", "Admin", "Preference/UsersFormats.aspx")
        ' Once saved, this format builds the display name of users added later, as the assertion
        ' on clc_user_name shows.
        Ok(b.Submit("Preference/UsersFormats.aspx", "txtUserNameFormat={lastname}, {firstname}", "__EVENTTARGET=lnkSave"))
        ' The Finally removes the format even if the assertion fails, because later tests in the
        ' shared database depend on it being unset.
        Try
            AddUser("Nora North", "nora", "nora-pw")
            Assert.Equal("North, Nora", _f.Scalar("SELECT clc_user_name FROM user_table WHERE user_logon = 'nora'"))
        Finally ' the other tests here name their users first name only
            ' Reloaded so the delete post comes from a current form.
            b.Get("Preference/UsersFormats.aspx")
            Ok(b.Submit("Preference/UsersFormats.aspx", "btnDeleteUSerFormat.x=1", "btnDeleteUSerFormat.y=1"))
        End Try
        ' After the delete the stored format is null or empty; ISNULL makes both read as "".
        Assert.Equal("", _f.Scalar("SELECT ISNULL(user_name_display_format, '') FROM preferences_locale"))
    End Sub

    <Fact>
    Public Sub SystemDefaults_StartOfWeekAndANewState_AreSavedAndReadBack()
        Dim b = OpenAs("Admin", "Admin", "Preference/SystemDefaults.aspx")
        ' The list change is posted first, so the grid shows list 10; the row added next belongs
        ' to it, as the count by vl_id 10 below checks.
        Ok(b.Submit("Preference/SystemDefaults.aspx", "DropDownList1=10", "__EVENTTARGET=DropDownList1"))
        Ok(b.Submit("Preference/SystemDefaults.aspx", "btnAddRecord.x=1", "btnAddRecord.y=1"))
        Dim field = EmptyRowField(b, "gridDefault", "txtDescription")
        ' The start-of-week choice is sent in the same save as the new row.
        Ok(b.Submit("Preference/SystemDefaults.aspx", field & "=Oregon", field.Replace("txtDescription", "hdnRowChanged") & "=RowChanged",
                    "ddStartOfWeek=2", "__EVENTTARGET=lnkSave"))
        Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM value_lists_values WHERE vl_id = 10 AND description = 'Oregon'")))

        b.Get("Preference/SystemDefaults.aspx")
        ' After a reload, value 2 is rendered selected as Monday, which shows it was stored.
        Assert.Contains("<option selected=""selected"" value=""2"">Monday</option>", b.Html)
    End Sub

    <Fact>
    Public Sub SystemFormats_DayFirstDates_AreWhatTheDashboardUses()
        ' The phone formats list the Formats page chooses from is kept on the Defaults page.
        Dim b = OpenAs("Admin", "Admin", "Preference/SystemDefaults.aspx")
        ' The same add-a-row steps as the other defaults list, here for list 21.
        Ok(b.Submit("Preference/SystemDefaults.aspx", "DropDownList1=21", "__EVENTTARGET=DropDownList1"))
        Ok(b.Submit("Preference/SystemDefaults.aspx", "btnAddRecord.x=1", "btnAddRecord.y=1"))
        Dim field = EmptyRowField(b, "gridDefault", "txtDescription")
        Ok(b.Submit("Preference/SystemDefaults.aspx", field & "=(###) ###-####", field.Replace("txtDescription", "hdnRowChanged") & "=RowChanged", "__EVENTTARGET=lnkSave"))

        b.Get("Preference/SystemFormats.aspx")
        ' Only the date and currency formats are posted here.
        Ok(b.Submit("Preference/SystemFormats.aspx", "ddDateFormat=DD/MM/YYYY", "ddCurrencyFormat=en-GB", "__EVENTTARGET=lnkSave"))
        Assert.Equal("DD/MM/YYYY", _f.Scalar("SELECT date_format FROM preferences_locale"))
        ' The phone format column holds the entry just added to the list, although this post names
        ' no phone field.
        Assert.Equal("(###) ###-####", _f.Scalar("SELECT phone_number_format FROM preferences_locale"))

        b.Get("Main/Dashboard.aspx")
        ' The Dashboard writes the saved format into its hidden AODateFormat input.
        Assert.Contains("id=""AODateFormat"" name=""AODateFormat"" value=""DD/MM/YYYY""", b.Html)
    End Sub

    <Fact>
    Public Sub BillingDefaults_InvoiceNumberAndAPaymentTermFromContactDefaults_AreSaved()
        SeedSetupValues()
        ' The payment terms (days) are a list kept on the Contacts defaults page.
        Dim b = OpenAs("Admin", "Admin", "Preference/ContactDefaults.aspx")
        ' The list is chosen first so that the row added next is a list 6 entry.
        Ok(b.Submit("Preference/ContactDefaults.aspx", "DDList=6", "__EVENTTARGET=DDList"))
        Ok(b.Submit("Preference/ContactDefaults.aspx", "btnAddRecord.x=1", "btnAddRecord.y=1"))
        Dim field = EmptyRowField(b, "gridDefault", "txtDescription")
        Ok(b.Submit("Preference/ContactDefaults.aspx", field & "=45", field.Replace("txtDescription", "hdnRowChanged") & "=RowChanged", "__EVENTTARGET=lnkSave"))
        ' ddPaymentTerms posts this entry's vl_values_id, not its text 45.
        Dim term = _f.Scalar("SELECT vl_values_id FROM value_lists_values WHERE vl_id = 6 AND description = '45'")

        b.Get("Preference/BillingDefaults.aspx")
        Ok(b.Submit("Preference/BillingDefaults.aspx", "txtInvNo=INV-2000", "ddPaymentTerms=" & term.ToString(), "__EVENTTARGET=lnkSave"))
        Assert.Equal("INV-2000", _f.Scalar("SELECT invoice_number FROM invoice_defaults"))
        ' The stored term must be the entry's id, compared as the value both queries return.
        Assert.Equal(term, _f.Scalar("SELECT payment_terms_days FROM invoice_defaults"))
        b.Get("Preference/BillingDefaults.aspx")
        ' After a reload the saved number shows in its text box.
        Assert.Contains("value=""INV-2000""", b.Html)
        ' The invoice paths button opens the Admin app's settings page with the settings folder.
        Assert.Matches("frmOtherSettings\.aspx\?Mode=SavePrefInvoicePaths[^']*&amp;SettingPath=/[^']*/Setting/", b.Html)
    End Sub

    <Fact>
    Public Sub ContactDefaults_ACommunicationTypesNewDescription_IsSaved()
        Dim b = OpenAs("Admin", "Admin", "Preference/ContactDefaults.aspx")
        Ok(b.Submit("Preference/ContactDefaults.aspx", "DDList=18", "__EVENTTARGET=DDList"))
        ' The Fax row is found by its current value, and the match gives that row's text box name
        ' for the new text.
        Dim name As String = Regex.Match(b.Html, "value=""Fax"" name=""(gridCommunication\$ctl\d+\$txtDescription)""").Groups(1).Value
        ' Stops with the page's HTML if no row holds Fax, since every later step needs that name.
        Assert.True(name <> "", b.Html)
        Ok(b.Submit("Preference/ContactDefaults.aspx", name & "=Fax line", name.Replace("txtDescription", "hdnRowChanged") & "=RowChanged", "__EVENTTARGET=lnkSave"))
        ' Reads the edited row back by its fixed communication_type_id.
        Assert.Equal("Fax line", _f.Scalar("SELECT description FROM pref_communication_types WHERE communication_type_id = '00000003-0000-0000-0000-000000000000'"))
    End Sub

    <Fact>
    Public Sub BillingAccounting_ANewExpenseCode_IsOfferedOnTheExpenseSlip()
        Dim b = OpenAs("Admin", "Admin", "Preference/BillingAccounting.aspx")
        Ok(b.Submit("Preference/BillingAccounting.aspx", "btnAddRecord.x=1", "btnAddRecord.y=1"))
        Dim field = EmptyRowField(b, "gridExpense", "txtname")
        ' The row's price, quantity and reimbursable box share its ctl index and are reached by
        ' swapping txtname in the name.
        Ok(b.Submit("Preference/BillingAccounting.aspx", field & "=Mileage", field.Replace("txtname", "txtPrice") & "=0.65", field.Replace("txtname", "txtQuantity") & "=1",
                    field.Replace("txtname", "chkEmpReimb") & "=on", field.Replace("txtname", "hdnRowChanged") & "=RowChanged", "__EVENTTARGET=lnkSave"))
        ' The query also filters on the account type and the reimbursable flag, so finding an id
        ' shows all three were stored.
        Dim id = _f.Scalar("SELECT account_code_id FROM account_code WHERE name = 'Mileage' AND account_type = 'expense' AND emp_reimbursable = 1")
        Assert.Equal(0.65, CDbl(_f.Scalar("SELECT default_amount FROM account_code WHERE account_code_id = @p0", id)))

        ' The Time and Expense frame page is opened first, as a user's click would, before its
        ' detail page.
        b.Get("TimeExpense/TimeAndExpense.aspx?Page=Time&destinationpage=TEDetail")
        b.Get("TimeExpense/TEDetail.aspx")
        ' The new code's account_code_id is the option's value.
        Assert.Contains($"<option value=""{id}"">Mileage</option>", b.Html)
    End Sub

    <Fact>
    Public Sub DocumentsPaths_StorageAndLinkFolders_AreSaved()
        Dim b = OpenAs("Admin", "Admin", "Preference/DocumentsPaths.aspx")
        Ok(b.Submit("Preference/DocumentsPaths.aspx", "txtStoragePathWin=/srv/harbor/docs", "txtLinkPathWin=/srv/harbor/links", "__EVENTTARGET=lnkSave"))
        Assert.Equal("/srv/harbor/docs", _f.Scalar("SELECT doc_storage_path_win FROM preferences"))
        Assert.Equal("/srv/harbor/links", _f.Scalar("SELECT doc_link_path_win FROM preferences"))
        b.Get("Preference/DocumentsPaths.aspx")
        ' After a reload the stored path appears in its box.
        Assert.Contains("value=""/srv/harbor/docs""", b.Html)
    End Sub

    <Fact>
    Public Sub WebAccessURLs_ANewMapSite_BecomesTheDefaultWithItsAddresses()
        Dim b = OpenAs("Admin", "Admin", "Preference/WebAccessURLs.aspx")
        ' The page's add action is a postback to fp_addNewUrl with the new site's name as the
        ' event argument.
        Ok(b.Submit("Preference/WebAccessURLs.aspx", "__EVENTTARGET=fp_addNewUrl", "__EVENTARGUMENT=Harbor Maps"))
        Dim id = _f.Scalar("SELECT vl_values_id FROM value_lists_values WHERE vl_id = 22 AND name = 'Harbor Maps'")
        ' The new list entry's id is now the default map site.
        Assert.Equal(id, _f.Scalar("SELECT default_preferences_web_map_id FROM preferences_web"))
        Assert.Contains($"<option selected=""selected"" value=""{id}"">Harbor Maps</option>", b.Html)
        ' The map and directions addresses are stored in the entry's code and description columns.
        Ok(b.Submit("Preference/WebAccessURLs.aspx", "txtName=Harbor Maps", "txtMapURL=https://maps.harbor.test/?q=", "txtDirectionsURL=https://maps.harbor.test/dir/", "__EVENTTARGET=lnkSave"))
        Assert.Equal("https://maps.harbor.test/?q=", _f.Scalar("SELECT code FROM value_lists_values WHERE vl_values_id = @p0", id))
        Assert.Equal("https://maps.harbor.test/dir/", _f.Scalar("SELECT description FROM value_lists_values WHERE vl_values_id = @p0", id))
    End Sub

    <Fact>
    Public Sub SystemInvoiceLogos_AnUploadedHeader_IsStoredAndShown()
        ' A 2x1 24-bit bitmap: file header, info header, one padded row.
        Dim bmp As New List(Of Byte)
        bmp.AddRange({66, 77}) : bmp.AddRange(BitConverter.GetBytes(62)) : bmp.AddRange(BitConverter.GetBytes(0)) : bmp.AddRange(BitConverter.GetBytes(54))
        For Each v In {40, 2, 1} : bmp.AddRange(BitConverter.GetBytes(v)) : Next
        bmp.AddRange(BitConverter.GetBytes(CShort(1))) : bmp.AddRange(BitConverter.GetBytes(CShort(24)))
        For Each v In {0, 8, 2835, 2835, 0, 0} : bmp.AddRange(BitConverter.GetBytes(v)) : Next
        bmp.AddRange({0, 0, 255, 255, 0, 0, 0, 0})

        Dim b = OpenAs("Admin", "Admin", "Preference/SystemInvoiceLogos.aspx")
        ' The file is sent as a multipart post; HiddenHeaderOrFooter names the column,
        ' invoice_header, that receives it.
        Ok(b.PostFile("Preference/SystemInvoiceLogos.aspx", "myFile", "header.bmp", bmp.ToArray(), "HiddenHeaderOrFooter=invoice_header", "cmdAddLogo=Add"))
        ' A non-null column shows the bytes were stored.
        Assert.False(IsDBNull(_f.Scalar("SELECT invoice_header FROM ol_client")))
        Assert.Contains("frmDisplayImage.aspx?pField=invoice_header", b.Html)
        ' The display page must serve the stored image back with a bitmap content type.
        b.Get("Preference/frmDisplayImage.aspx?pField=invoice_header")
        Assert.Equal(200, b.Status)
        Assert.Equal("image/bmp", b.ContentType)
    End Sub

    <Fact>
    Public Sub Company_NameSaved_IsShownOnTheLoginPage()
        Dim b = OpenAs("Admin", "Admin", "Preference/Company.aspx")
        Ok(b.Submit("Preference/Company.aspx", "txtCompanyName=Harbor Bay Architects", "txtCity=Portland", "__EVENTTARGET=lnkSave"))
        Assert.Equal("Portland", _f.Scalar("SELECT city FROM ol_client"))
        ' A new Browser has not logged in, so this shows the saved name on the public login page.
        Dim visitor = New Browser(_f).Get("Default.aspx")
        Assert.Contains("<span id=""lblCompanyName"">Harbor Bay Architects</span>", visitor.Html)
    End Sub

    <Fact>
    Public Sub Licence_AnEnteredKey_IsRefusedAndNotSaved()
        Dim b = OpenAs("Admin", "Admin", "Company/frmlicense.aspx")
        ' The same key is refused both by Validate and by Save, and nothing is written.
        Ok(b.Submit("Company/frmlicense.aspx", "txtLicKey=AO15-7F3K-22QX-90LM", "btnValidate.x=1", "btnValidate.y=1"))
        Assert.Contains(">Invalid License Key<", b.Html)
        Ok(b.Submit("Company/frmlicense.aspx", "txtLicKey=AO15-7F3K-22QX-90LM", "btnSave.x=1", "btnSave.y=1"))
        Assert.Contains(">Invalid License Key<", b.Html)
        ' ISNULL makes a null and an empty license column both compare as "".
        Assert.Equal("", _f.Scalar("SELECT ISNULL(license, '') FROM ol_client"))

        ' An empty key gets its own message.
        Ok(b.Submit("Company/frmlicense.aspx", "txtLicKey=", "btnValidate.x=1", "btnValidate.y=1"))
        Assert.Contains(">Company Name and License Key cannot be blank<", b.Html)

        ' The company and registration pages check a key the same way.
        b.Get("Preference/Company.aspx")
        ' These two pages report the refusal as a script alert rather than as page text.
        Ok(b.Submit("Preference/Company.aspx", "txtClientLicenseCode=AO15-7F3K-22QX-90LM", "btnValidate=Validate"))
        Assert.Contains("alert('Invalid License Key')", b.Html)
        b.Get("Preference/RegisterInfo.aspx")
        Ok(b.Submit("Preference/RegisterInfo.aspx", "txtClientLicenseCode=AO15-7F3K-22QX-90LM", "btnValidateLicense=Validate"))
        Assert.Contains("alert('Invalid License Key')", b.Html)
        Assert.Equal("", _f.Scalar("SELECT ISNULL(license, '') FROM ol_client"))
    End Sub

    <Fact>
    Public Sub Maintenance_Optimize_RemovesAnOrphanedAddressChildDocumentAndSubphase()
        ' The address gets a random contact_id that no contact row has, so it has no owner.
        Dim orphan As Guid = Guid.NewGuid(), folder As Guid = Guid.NewGuid(), kept As Guid = Guid.NewGuid(), loose As Guid = Guid.NewGuid()
        _f.Scalar("INSERT INTO address (address_id, contact_id, tab_number, ol_client_id) VALUES (@p0, @p1, 1, 1)", orphan, Guid.NewGuid())
        ' A folder with one file, and a file whose folder row was deleted.
        _f.Scalar("INSERT INTO document (document_id, title, is_folder, parent_id, ol_client_id) VALUES (@p0, 'Permits', 1, NULL, 1), (@p1, 'Permit', 0, @p0, 1), (@p2, 'Loose sheet', 0, @p3, 1)", folder, kept, loose, Guid.NewGuid())
        ' A phase template: a top phase (its parent the empty id), its subphase, and a subphase whose parent was deleted.
        Dim phase As Guid = Guid.NewGuid(), subphase As Guid = Guid.NewGuid(), lostPhase As Guid = Guid.NewGuid()
        ' The top phase's parent is Guid.Empty, and it must survive; the lost phase's parent is a
        ' fresh id that matches no row.
        _f.Scalar("INSERT INTO pref_phases (pref_phase_id, description, parent_id, ol_client_id) VALUES (@p0, 'Design', @p3, 1), (@p1, 'Sketches', @p0, 1), (@p2, 'Lost', @p4, 1)", phase, subphase, lostPhase, Guid.Empty, Guid.NewGuid())
        Dim b = OpenAs("Admin", "Admin", "Preference/Maintenance.aspx")
        ' Optimize must delete only the rows whose parent is missing.
        Ok(b.Submit("Preference/Maintenance.aspx", "btnOptimize=Optimize"))
        Assert.Contains("alert('Database optimized successfully')", b.Html)
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM address WHERE address_id = @p0", orphan)))
        ' Two of the three documents remain, the folder and its file; the next query shows the
        ' loose sheet is the one removed.
        Assert.Equal(2, CInt(_f.Scalar("SELECT COUNT(*) FROM document WHERE document_id IN (@p0, @p1, @p2)", folder, kept, loose)))
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM document WHERE document_id = @p0", loose)))
        ' Two phases remain, including the top phase whose parent is Guid.Empty.
        Assert.Equal(2, CInt(_f.Scalar("SELECT COUNT(*) FROM pref_phases WHERE pref_phase_id IN (@p0, @p1, @p2)", phase, subphase, lostPhase)))
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM pref_phases WHERE pref_phase_id = @p0", lostPhase)))
    End Sub

    <Fact>
    Public Sub Smtp_TestMail_ReachesTheMailServer()
        ' Port 0 lets the OS pick a free port; the listener is stopped at once so the mail server
        ' can bind that number.
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Dim port As Integer = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        Dim log As String = Path.GetTempFileName()
        ' bash's exec replaces the shell with Python, so the Kill below ends the mail server
        ' itself. -u keeps output unbuffered so the log fills as mail arrives. DebuggingServer
        ' prints each message it receives instead of delivering it.
        Dim smtp = Process.Start(New ProcessStartInfo("bash", $"-c ""exec python3 -u -m smtpd -n -c DebuggingServer 127.0.0.1:{port} > '{log}' 2>&1""") With {.UseShellExecute = False})
        Try
            ' Up to 100 tries 100 ms apart, about 10 seconds; a refused connect throws
            ' SocketException and waits, and a successful connect ends the loop.
            For i = 1 To 100 ' until the mail server listens
                Try
                    Using c As New TcpClient("127.0.0.1", port)
                    End Using
                    Exit For
                Catch ex As SocketException
                    Threading.Thread.Sleep(100)
                End Try
            Next
            Dim b = OpenAs("Admin", "Admin", "Preference/SystemSMTPSetting.aspx")
            ' Testing before any settings are saved gets only the prompt to save first.
            Ok(b.Submit("Preference/SystemSMTPSetting.aspx", "cmdTestSMTP.x=1", "cmdTestSMTP.y=1"))
            Assert.Contains("Save Your Changes Prior to Testing", b.Html)

            ' The saved settings point at the local server on the chosen port.
            Ok(b.Submit("Preference/SystemSMTPSetting.aspx", "txtOutGoingMailServer=127.0.0.1", "txtPortNo=" & port, "txtLoginID=office",
                        "txtPassword=mail-pw", "txtEmlFrom=office@harbor.test", "txtMailCC=pat@harbor.test", "__EVENTTARGET=lnkSave"))
            Ok(b.Submit("Preference/SystemSMTPSetting.aspx", "cmdTestSMTP.x=1", "cmdTestSMTP.y=1"))
            Assert.Contains("Testing successful, Settings OK", b.Html)
            Dim text As String = ""
            ' The server logs the message on its own schedule, so this polls up to 50 times, 100
            ' ms apart, for the END MESSAGE line that closes a printed message.
            For i = 1 To 50
                text = File.ReadAllText(log)
                If text.Contains("END MESSAGE") Then Exit For
                Threading.Thread.Sleep(100)
            Next
            Assert.Contains("From: office@harbor.test", text)
            Assert.Contains("To: pat@harbor.test", text)
            Assert.Contains("Test email sent successfully!", text)
        Finally
            ' HasExited keeps Kill from being called on a process that already ended; the temp log
            ' is deleted either way.
            If Not smtp.HasExited Then smtp.Kill()
            File.Delete(log)
        End Try
    End Sub
End Class
