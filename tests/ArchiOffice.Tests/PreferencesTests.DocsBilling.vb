Imports System.Text.RegularExpressions

''' <summary>
''' The Preferences pages of document templates and types, billing integration, labels and tax, and
''' Maintenance's account recalculation, over HTTP from Preference/Preference.aspx after login.
''' </summary>
Partial Public Class PreferencesTests

    <Fact>
    Public Sub Maintenance_RecalculateAccounts_RepairsTheInvoicesOfAProjectPaidInFractionsOfACent()
        Dim project As Guid = Guid.NewGuid(), invoice As Guid = Guid.NewGuid(), trans As Guid = Guid.NewGuid()
        ' The project, its finalized invoice and the payment are inserted straight into the
        ' tables.
        _f.Scalar("INSERT INTO project (project_id, project_number, project_name, status, ol_client_id) VALUES (@p0, 'MR-501', 'Quay Warehouse', 'Active', 1)", project)
        _f.Scalar("INSERT INTO invoice (invoice_id, project_id, invoice_amount, invoice_paid, invoice_remaining, clc_balance_due, flag_finalized, ol_client_id) VALUES (@p0, @p1, 200, 0, 200, 200, 1, 1)", invoice, project)
        _f.Scalar("INSERT INTO transaction_table (trans_id, project_id, amount, flag_retainer, ol_client_id) VALUES (@p0, @p1, 100.004, 0, 1)", trans, project)
        ' The payment's item ties the 100.004 to this invoice.
        _f.Scalar("INSERT INTO transaction_items (transaction_item_id, trans_id, project_id, invoice_id, amount, trans_type, ol_client_id) VALUES (NEWID(), @p0, @p1, @p2, 100.004, 'Payment', 1)", trans, project, invoice)
        Dim b = OpenAs("Admin", "Admin", "Preference/Maintenance.aspx")
        ' Recalculate is posted as the button's name and value.
        Ok(b.Submit("Preference/Maintenance.aspx", "btnRecAcct=Recalculate"))
        ' The page answers with a script alert that reports success.
        Assert.Contains("alert('Account summary recalculations done successfully.')", b.Html)
        Assert.Equal(100.0, CDbl(_f.Scalar("SELECT clc_t_project_balance FROM project WHERE project_id = @p0", project)))
        Assert.Equal(100.0, CDbl(_f.Scalar("SELECT invoice_paid FROM invoice WHERE invoice_id = @p0", invoice)))
        Assert.Equal(100.0, CDbl(_f.Scalar("SELECT clc_balance_due FROM invoice WHERE invoice_id = @p0", invoice)))
    End Sub

    ''' <summary>
    ''' Project/ProjectAddNewProject: a billable project for a new client; its id.
    ''' </summary>
    Private Function AddProject(ByVal client As String, ByVal number As String, ByVal name As String) As Object
        SeedSetupValues()
        Dim id As Guid = Guid.NewGuid()
        ' The client's contact row uses the client's name as both contact and company name.
        _f.Scalar("INSERT INTO contact (contact_id, contact_name, company_name) VALUES (@p0, @p1, @p1)", id, client)
        ' A billing address on tab 1 is added for the client.
        _f.Scalar("INSERT INTO address (address_id, contact_id, billing_flag, tab_number, ol_client_id) VALUES (NEWID(), @p0, 1, 1, 1)", id)
        Const page As String = "Project/ProjectAddNewProject.aspx?p_name=Project"
        ' A separate browser and session, so the calling test's browser stays on its page.
        Dim b = New Browser(_f).Login("Admin", "Admin")
        ' The add-project page is loaded so the client's link can be found on it.
        b.Get(page)
        ' Finds the link whose text is the client's name; the quotes in its __doPostBack call are
        ' HTML-encoded as &#39;. Group 1 is the control to post as __EVENTTARGET.
        Dim pick As String = Regex.Match(b.Html, "__doPostBack\(&#39;([^&]+)&#39;,&#39;&#39;\)"">" & client & "<").Groups(1).Value
        ' Posts the pick with the billable choice set.
        b.Post(page, "__EVENTTARGET=" & pick, "ptype=radBillable")
        ' Posts the client's id, number and name, then Continue.
        b.Post(page, "ptype=radBillable", "Hidden_Contact_Id=" & id.ToString(), "txtprjNo=" & number, "txtprjName=" & name, "btnContClient=Continue")
        ' The new project's id is read back by its number.
        Return _f.Scalar("SELECT project_id FROM project WHERE project_number = @p0", number)
    End Function

    <Fact>
    Public Sub BillingTax_AFlatRate_IsGivenToANewProjectsBilling()
        Dim b = OpenAs("Admin", "Admin", "Preference/BillingTax.aspx")
        Try
            ' Choosing the tax method posts the dropdown back first; the flat-rate boxes are
            ' filled only after that.
            Ok(b.Submit("Preference/BillingTax.aspx", "ddTaxMethod=flat_rate", "__EVENTTARGET=ddTaxMethod"))
            Ok(b.Submit("Preference/BillingTax.aspx", "txtFlatRateLabel=GST", "txtFlatRateRate=7.5%", "txtFederalTaxIDNo=98-7654321", "__EVENTTARGET=lnkSave"))
            ' "7.5%" is stored as the fraction 0.075, compared to 6 decimal places.
            Assert.Equal(0.075, CDbl(_f.Scalar("SELECT flat_rate_percent FROM tax WHERE tax_method = 'flat_rate' AND tax_label1 = 'GST'")), 6)
            b.Get("Preference/BillingTax.aspx")
            ' The page shows the rate as it was typed.
            Assert.Contains("value=""7.5%""", b.Html)

            ' A project added after the save takes the flat rate in its billing.
            Dim project = AddProject("Tobi Taxpayer", "TX-801", "Customs House")
            Assert.Equal("flat_rate", _f.Scalar("SELECT tax_method FROM project_bill WHERE project_id = @p0", project))
            Assert.Equal(0.075, CDbl(_f.Scalar("SELECT tax_rate1 FROM project_bill WHERE project_id = @p0", project)), 6)
        Finally
            ' Tax goes back to no tax, so later tests start without it.
            _f.Scalar("UPDATE tax SET tax_method = 'no_tax', flat_rate_percent = 0")
        End Try
    End Sub

    <Fact>
    Public Sub BillingTax_SlipSpecificRateOfAJobCode_IsGivenToANewProjectsJobCode()
        Dim code As Guid = Guid.NewGuid()
        ' A job code with add_flag 1 and both rate flags off; pref_project_types_id is a fixed id.
        _f.Scalar("INSERT INTO pref_job_codes (pref_job_code_id, description, bill_rate, cap_flag, active_flag, pref_project_types_id, add_flag, sort_order, use_tax_rate_1, use_tax_rate_2, ol_client_id) VALUES (@p0, 'Permit drawings', 95, 0, 1, '00000001-0000-0000-0000-000000000000', 1, 1, 0, 0, 1)", code)
        Dim b = OpenAs("Admin", "Admin", "Preference/BillingTax.aspx")
        Try
            Ok(b.Submit("Preference/BillingTax.aspx", "ddTaxMethod=slip_specific", "__EVENTTARGET=ddTaxMethod"))
            ' The job code's grid row is found by its id in a hidden cell. Group 1 is its name
            ' prefix, such as gridSlip$ctl03.
            Dim row = Regex.Match(b.Html, "<td class=""hide"">" & code.ToString() & "</td>.*?name=""(gridSlip\$ctl\d+)\$txtTaxRate""", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
            Assert.True(row.Success, b.Html)
            ' The row's rate and hdnRowChanged are posted with the slip label, its 5% rate and the
            ' default box.
            Ok(b.Submit("Preference/BillingTax.aspx", row.Groups(1).Value & "$txtTaxRate=8%", row.Groups(1).Value & "$hdnRowChanged=RowChanged",
                        "txtSlipLabel1=VAT", "txtSlipRate1=5%", "chkSlipDefault1=on", "__EVENTTARGET=lnkSave"))
            ' The job code keeps 8% as the percent number 8.0. The tax table and the project store
            ' fractions: 5% as 0.05 and 8% as 0.08.
            Assert.Equal(8.0, CDbl(_f.Scalar("SELECT tax_rate_percent FROM pref_job_codes WHERE pref_job_code_id = @p0", code)))
            Assert.Equal(0.05, CDbl(_f.Scalar("SELECT time_slip_rate_percent FROM tax WHERE tax_method = 'slip_specific'")), 6)
            ' The grid shows the saved rate as "8%" or "8.00%".
            Assert.Matches("value=""8(\.00)?%"" name=""gridSlip\$ctl\d+\$txtTaxRate""", b.Html)

            Dim project = AddProject("Sula Slipper", "TX-802", "Lock Keeper's House")
            Assert.Equal(0.05, CDbl(_f.Scalar("SELECT tax_rate_time FROM project_bill WHERE project_id = @p0", project)), 6)
            Assert.Equal(0.08, CDbl(_f.Scalar("SELECT tax_slipspecific_rate FROM project_job_code WHERE project_id = @p0 AND pref_job_code_id = @p1", project, code)), 6)
        Finally
            _f.Scalar("UPDATE tax SET tax_method = 'no_tax', time_slip_rate_percent = 0, time_slip_rate_is_default = 0")
            ' add_flag is cleared, so later new projects don't take this job code.
            _f.Scalar("UPDATE pref_job_codes SET add_flag = 0 WHERE pref_job_code_id = @p0", code)
        End Try
    End Sub

    <Fact>
    Public Sub BillingTax_TwoRates_TheSecondRateTickedForAJobCode_IsGivenToANewProject()
        Dim code As Guid = Guid.NewGuid()
        _f.Scalar("INSERT INTO pref_job_codes (pref_job_code_id, description, bill_rate, cap_flag, active_flag, pref_project_types_id, add_flag, sort_order, use_tax_rate_1, use_tax_rate_2, ol_client_id) VALUES (@p0, 'Site visits', 80, 0, 1, '00000001-0000-0000-0000-000000000000', 1, 1, 0, 0, 1)", code)
        Dim b = OpenAs("Admin", "Admin", "Preference/BillingTax.aspx")
        Try
            Ok(b.Submit("Preference/BillingTax.aspx", "ddTaxMethod=two_rates", "__EVENTTARGET=ddTaxMethod"))
            ' The prefix of the job code's expense row is taken from the name of its first rate
            ' box.
            Dim row = Regex.Match(b.Html, "<td class=""hide"">" & code.ToString() & "</td>.*?name=""(gridExpense\$ctl\d+)\$chkTaxRate1""", RegexOptions.Singleline Or RegexOptions.IgnoreCase).Groups(1).Value
            ' Only the second rate box is posted. Unchecked HTML checkboxes are not sent, so the
            ' first rate stays off.
            Ok(b.Submit("Preference/BillingTax.aspx", row & "$chkTaxRate2=on", row & "$hdnRowChanged=RowChanged",
                        "txtTwoRatesLabel1=State", "txtTwoRatesRate1=4%", "txtTwoRatesLabel2=City", "txtTwoRatesRate2=2%", "__EVENTTARGET=lnkSave"))
            Assert.Equal(1, CInt(_f.Scalar("SELECT use_tax_rate_2 FROM pref_job_codes WHERE pref_job_code_id = @p0 AND use_tax_rate_1 = 0", code)))

            Dim project = AddProject("Tam Tworates", "TX-803", "Tollgate Inn")
            ' The project's second rate is 2% stored as 0.02.
            Assert.Equal(0.02, CDbl(_f.Scalar("SELECT tax_rate2 FROM project_bill WHERE project_id = @p0 AND tax_method = 'two_rates'", project)), 6)
            ' The project's copy of the job code uses rate 2.
            Assert.Equal(1, CInt(_f.Scalar("SELECT tax_tworates_userate2 FROM project_job_code WHERE project_id = @p0 AND pref_job_code_id = @p1", project, code)))
        Finally
            _f.Scalar("UPDATE tax SET tax_method = 'no_tax', rate1_percent = 0, rate2_percent = 0")
            _f.Scalar("UPDATE pref_job_codes SET add_flag = 0 WHERE pref_job_code_id = @p0", code)
        End Try
    End Sub

    <Fact>
    Public Sub DocumentsTypes_ANewTypeWithItsExtension_IsOfferedOnTheProjectDocumentsUntilDeleted()
        Dim b = OpenAs("Admin", "Admin", "Preference/DocumentsTypes.aspx")
        ' The new type's name goes as the postback argument of fp_AddNewType.
        Ok(b.Submit("Preference/DocumentsTypes.aspx", "__EVENTTARGET=fp_AddNewType", "__EVENTARGUMENT=Point Cloud"))
        Dim id = _f.Scalar("SELECT pref_document_type_id FROM pref_document_type WHERE ext_type = 'Point Cloud'")
        ' The row's Update button saves its name and extensions.
        Dim row = Regex.Match(b.Html, "<td class=""hide"">" & id.ToString() & "</td>.*?name=""(gridType\$ctl\d+)\$txtType"".*?__doPostBack\(&#39;(gridType\$ctl\d+\$ctl\d+)&#39;,&#39;&#39;\)"">Update<", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
        Assert.True(row.Success, b.Html)
        Dim scan As Guid = Guid.NewGuid()
        ' A document typed "Point Cloud" through clc_file_type_id, to show that the rename reaches
        ' documents.
        _f.Scalar("INSERT INTO document (document_id, title, clc_file_type, clc_file_type_id, ol_client_id) VALUES (@p0, 'Nave scan', 'Point Cloud', @p1, 1)", scan, id)
        ' Update posts the row's new name and its PC extension.
        Ok(b.Submit("Preference/DocumentsTypes.aspx", row.Groups(1).Value & "$txtType=Laser Scan", row.Groups(1).Value & "$txtExtensionsPC=e57", "__EVENTTARGET=" & row.Groups(2).Value))
        Assert.Equal("e57", _f.Scalar("SELECT ext_pc FROM pref_document_type WHERE pref_document_type_id = @p0", id))
        Assert.Equal("Laser Scan", _f.Scalar("SELECT clc_file_type FROM document WHERE document_id = @p0", scan)) ' its documents take the new name

        Dim project As Guid = Guid.NewGuid()
        _f.Scalar("INSERT INTO project (project_id, project_number, project_name, status, ol_client_id) VALUES (@p0, 'DT-601', 'Survey Hall', 'Active', 1)", project)
        ' The project's detail view is opened to put the session on the project before its
        ' documents page.
        b.Get("Project/ProjectDetailView.aspx?pid=" & project.ToString() & "&Page=Project")
        b.Get("Project/ProjectDocuments.aspx")
        ' Ids may be written in either case, so the option is matched without regard to case.
        Assert.Contains($"<option value=""{id.ToString()}"">Laser Scan</option>", Ok(b).Html, StringComparison.OrdinalIgnoreCase)

        ' The row's Delete button removes the type.
        b.Get("Preference/DocumentsTypes.aspx")
        ' The Delete link of the type's row, found by the id in its hidden cell.
        Dim delete = Regex.Match(b.Html, "<td class=""hide"">" & id.ToString() & "</td>.*?__doPostBack\(&#39;(gridType\$ctl\d+\$ctl\d+)&#39;,&#39;&#39;\)"">Delete<", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
        Ok(b.Submit("Preference/DocumentsTypes.aspx", "__EVENTTARGET=" & delete.Groups(1).Value))
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM pref_document_type WHERE pref_document_type_id = @p0", id)))
    End Sub

    <Fact>
    Public Sub DocumentsTypes_TheProjectFolderPrefix_NamesANewProjectsFolder()
        Dim b = OpenAs("Admin", "Admin", "Preference/DocumentsTypes.aspx")
        Try
            ' txtHiddenFilePrefix chooses which file prefix is edited; here 1 saves "<3>" as the
            ' project document prefix.
            Ok(b.Submit("Preference/DocumentsTypes.aspx", "txtFolderPrefix=JOB-", "txtHiddenFilePrefix=1", "txtProjectFilePrefix=<3>", "__EVENTTARGET=lnkSave"))
            Assert.Equal("<3>", _f.Scalar("SELECT project_document_prefix FROM preferences"))
            b.Get("Preference/DocumentsTypes.aspx")
            ' The folder prefix is shown again after a reload.
            Assert.Contains("value=""JOB-""", b.Html)
            Dim project = AddProject("Fenna Folder", "FP-701", "Ferry Terminal")
            ' The folder is the prefix followed by the number: "JOB-" and "FP-701" give
            ' "JOB-FP-701".
            Assert.Equal("JOB-FP-701", _f.Scalar("SELECT folder FROM project WHERE project_id = @p0", project))

            ' The file prefix's delete and reset buttons.
            Ok(b.Submit("Preference/DocumentsTypes.aspx", "txtHiddenFilePrefix=1", "btnDeleteFormat.x=1", "btnDeleteFormat.y=1"))
            Assert.Equal("", _f.Scalar("SELECT project_document_prefix FROM preferences"))
            ' With prefix 2 the reset sets the contact document prefix to "<1>".
            Ok(b.Submit("Preference/DocumentsTypes.aspx", "txtHiddenFilePrefix=2", "btnResettoDefaultFormat=Reset"))
            Assert.Equal("<1>", _f.Scalar("SELECT contact_document_prefix FROM preferences"))
        Finally
            ' All three prefixes go back to NULL.
            _f.Scalar("UPDATE preferences SET project_folder_prefix = NULL, project_document_prefix = NULL, contact_document_prefix = NULL")
        End Try
    End Sub

    <Fact>
    Public Sub DocumentsTypes_AnUploadedIcon_IsScaledAndStoredForTheType()
        Dim type As Guid = Guid.NewGuid()
        _f.Scalar("INSERT INTO pref_document_type (pref_document_type_id, ext_type, ext_pc, ol_client_id) VALUES (@p0, 'Sketch', 'skp', 1)", type)
        Dim gif As Byte() = {&H47, &H49, &H46, &H38, &H39, &H61, 1, 0, 1, 0, &H80, 0, 0, 0, 0, 0, &HFF, &HFF, &HFF, &H21, &HF9, 4, 1, 0, 0, 0, 0, &H2C, 0, 0, 0, 0, 1, 0, 1, 0, 0, 2, 2, &H44, 1, 0, &H3B}
        Dim b = OpenAs("Admin", "Admin", "Preference/DocumentsTypes.aspx")
        ' hdnPrefDocTypeId names the type the uploaded icon belongs to.
        Ok(b.PostFile("Preference/DocumentsTypes.aspx", "dlgFileUpload", "sketch.gif", gif, "__EVENTTARGET=Attach_Document", "hdnPrefDocTypeId=" & type.ToString()))
        Dim icon As String = CStr(_f.Scalar("SELECT clc_image_scaled FROM pref_document_type WHERE pref_document_type_id = @p0", type))
        ' The stored path is relative with backslashes: "..\AOPhotos\DocumentTypes\<type id>.gif".
        Assert.Equal("..\AOPhotos\DocumentTypes\" & type.ToString() & ".gif", icon)
        ' "..\" is dropped and the backslashes become slashes, giving the URL
        ' "AOPhotos/DocumentTypes/<type id>.gif", which must be served.
        b.Get(icon.Replace("..\", "").Replace("\", "/"))
        Assert.Equal(200, b.Status)
    End Sub

    <Fact>
    Public Sub BillingLabels_ARenamedSlipLabel_IsSavedForItsSection()
        Dim label As Guid = Guid.NewGuid()
        _f.Scalar("INSERT INTO pref_bill_label (pref_bill_label_id, display_label, paramvalue, rep_section, ol_client_id) VALUES (@p0, 'Hours', 'Hours', 'InvoiceSlips', 1)", label)
        ' A label whose paramvalue is "internal do not display" must not be listed.
        _f.Scalar("INSERT INTO pref_bill_label (pref_bill_label_id, display_label, paramvalue, rep_section, ol_client_id) VALUES (NEWID(), 'Slip Code', 'internal do not display', 'InvoiceSlips', 1)")
        Dim b = OpenAs("Admin", "Admin", "Preference/BillingLabels.aspx")
        Assert.DoesNotContain("Slip Code", b.Html)
        ' The row is found by its shown text "Hours" and then its hidden id. Group 1 is the name
        ' prefix of its text box.
        Dim row = Regex.Match(b.Html, ">Hours</td><td class=""hide"">" & label.ToString() & "</td>.*?name=""(gridLabels\$ctl\d+)\$txtLabel""", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
        Assert.True(row.Success, b.Html)
        Ok(b.Submit("Preference/BillingLabels.aspx", row.Groups(1).Value & "$txtLabel=Time (h)", row.Groups(1).Value & "$hdnRowChanged=RowChanged", "__EVENTTARGET=lnkSave"))
        ' The new text is saved in paramvalue; display_label is not checked here.
        Assert.Equal("Time (h)", _f.Scalar("SELECT paramvalue FROM pref_bill_label WHERE pref_bill_label_id = @p0", label))
        b.Get("Preference/BillingLabels.aspx")
        Assert.Contains("value=""Time (h)""", b.Html)
    End Sub

    <Fact>
    Public Sub BillingIntegration_SyncAndAccountNameFormat_AreSavedAndCleared()
        Dim b = OpenAs("Admin", "Admin", "Preference/BillingIntegration.aspx")
        ' The sync radio and the name format are saved together; txtSample is posted as the page's
        ' script fills it.
        Ok(b.Submit("Preference/BillingIntegration.aspx", "radQB=on", "txtAccountNameFormat={Company}:{Project Number}", "txtSample=Harbor:1001", "__EVENTTARGET=lnkSave"))
        Assert.Equal(1, CInt(_f.Scalar("SELECT use_qbooks_sync FROM accounting WHERE ol_client_id = 1")))
        Assert.Equal("{Company}:{Project Number}", _f.Scalar("SELECT account_name_format FROM accounting WHERE ol_client_id = 1"))
        b.Get("Preference/BillingIntegration.aspx")
        Assert.Contains("value=""{Company}:{Project Number}""", b.Html)
        ' The sync choice comes back checked.
        Assert.Matches("id=""radQB""[^>]*checked=""checked""", b.Html)

        ' The delete image button empties the format but keeps the accounting row.
        Ok(b.Submit("Preference/BillingIntegration.aspx", "cmdDelete.x=1", "cmdDelete.y=1"))
        Assert.Equal("", _f.Scalar("SELECT account_name_format FROM accounting WHERE ol_client_id = 1"))
        Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM accounting")))
    End Sub

    <Fact>
    Public Sub BillingLabels_TheLabelHeader_SortsUpThenDown()
        _f.Scalar("INSERT INTO pref_bill_label (pref_bill_label_id, display_label, paramvalue, rep_section, ol_client_id) VALUES (NEWID(), 'Amount', 'Amount', 'InvoiceSlips', 1)")
        _f.Scalar("INSERT INTO pref_bill_label (pref_bill_label_id, display_label, paramvalue, rep_section, ol_client_id) VALUES (NEWID(), 'Zone', 'Zone', 'InvoiceSlips', 1)")
        Dim b = OpenAs("Admin", "Admin", "Preference/BillingLabels.aspx")
        ' At first Amount is listed before Zone.
        Assert.True(b.Html.IndexOf(">Amount<") < b.Html.IndexOf(">Zone<"))
        ' The postback target of the grid's Label header link.
        Dim header = Regex.Match(b.Html, "__doPostBack\(&#39;(gridLabels\$ctl\d+\$ctl\d+)&#39;,&#39;&#39;\)"">Label<").Groups(1).Value
        Ok(b.Submit("Preference/BillingLabels.aspx", "__EVENTTARGET=" & header))
        ' After the first click the order is still Amount before Zone.
        Assert.True(b.Html.IndexOf(">Amount<") < b.Html.IndexOf(">Zone<"))
        Ok(b.Submit("Preference/BillingLabels.aspx", "__EVENTTARGET=" & header))
        ' After the second click Zone comes first.
        Assert.True(b.Html.IndexOf(">Zone<") < b.Html.IndexOf(">Amount<"))
    End Sub

    ''' <summary>The postback argument of the tree node whose text is given.</summary>
    Private Shared Function TreeNodeArgument(ByVal html As String, ByVal tree As String, ByVal text As String) As String
        ' The node's text may sit inside one tag, such as a span, directly after the link's
        ' opening tag. An absent node fails the test and shows the HTML.
        Dim m = Regex.Match(html, "__doPostBack\(&#39;" & tree & "&#39;,&#39;([^&]*)&#39;\)"">(?:<[^>]*>)?" & Regex.Escape(text) & "<")
        Assert.True(m.Success, "no node " & text & " in " & tree & ": " & html)
        Return m.Groups(1).Value
    End Function

    <Fact>
    Public Sub DocumentsTemplate_ATemplateMarkedQuickDoc_IsOfferedForANewProjectDocumentUntilItsFileIsCleared()
        ' A new folder name for each run, so runs don't share template files.
        Dim root As String = Path.Combine(Path.GetTempPath(), "aotemplates_" & Guid.NewGuid().ToString("N"))
        Dim letters As String = Path.Combine(root, "Letters") ' root: the template location the Admin app saves
        Directory.CreateDirectory(letters)
        File.WriteAllText(Path.Combine(letters, "Welcome.txt"), "Dear client")
        ' The storage path in force is kept and restored in Finally; If turns a Nothing into a
        ' database NULL.
        Dim before = _f.Scalar("SELECT doc_storage_path_win FROM preferences")
        ' A "txt" document type is added only if none exists.
        _f.Scalar("INSERT INTO pref_document_type (pref_document_type_id, ext_type, ext_pc, ol_client_id) SELECT NEWID(), 'Text', 'txt', 1 WHERE NOT EXISTS (SELECT 1 FROM pref_document_type WHERE ext_pc = 'txt')")
        _f.Scalar("UPDATE preferences SET doc_storage_path_win = @p0", root)
        Try
            Dim b = OpenAs("Admin", "Admin", "Preference/DocumentsTemplate.aspx")
            Assert.Contains("Letters", b.Html)
            ' Saving all templates makes a template row for the file found under the root.
            Ok(b.Submit("Preference/DocumentsTemplate.aspx", "__EVENTTARGET=lnkSaveAllTemplates"))
            Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM pref_document_template WHERE file_name = 'Welcome.txt'")))
            ' Selecting the file's tree node comes first, so the save below applies to it.
            Ok(b.Submit("Preference/DocumentsTemplate.aspx", "__EVENTTARGET=tvTemplate", "__EVENTARGUMENT=" & TreeNodeArgument(b.Html, "tvTemplate", "Welcome.txt")))
            ' Saves the template's title and the quick document box.
            Ok(b.Submit("Preference/DocumentsTemplate.aspx", "txtTitle2=Welcome letter", "chkShowInQuickDoc=on", "__EVENTTARGET=lnkSave"))
            Assert.Equal(1, CInt(_f.Scalar("SELECT is_quick_doc FROM pref_document_template WHERE file_name = 'Welcome.txt' AND file_title = 'Welcome letter'")))

            Dim project As Guid = Guid.NewGuid()
            _f.Scalar("INSERT INTO project (project_id, project_number, project_name, status, folder, ol_client_id) VALUES (@p0, 'QD-901', 'Signal Box', 'Active', 'QD-901', 1)", project)
            b.Get("Project/ProjectDetailView.aspx?pid=" & project.ToString() & "&Page=Project")
            b.Get("DocumentManagement/NewContactDocument.aspx?Page=Project")
            ' Finding the node in tv_quickdocs is the assertion; the call fails the test if the
            ' node is absent.
            TreeNodeArgument(Ok(b).Html, "tv_quickdocs", "Welcome.txt")

            ' Clear File takes the file off the template, and so off the quick documents.
            b.Get("Preference/DocumentsTemplate.aspx")
            ' The template is selected again before its file is cleared.
            Ok(b.Submit("Preference/DocumentsTemplate.aspx", "__EVENTTARGET=tvTemplate", "__EVENTARGUMENT=" & TreeNodeArgument(b.Html, "tvTemplate", "Welcome.txt")))
            Ok(b.Submit("Preference/DocumentsTemplate.aspx", "__EVENTTARGET=lnkClearFile"))
            Assert.True(IsDBNull(_f.Scalar("SELECT file_unc_path FROM pref_document_template WHERE file_name = 'Welcome.txt'")))
            b.Get("DocumentManagement/NewContactDocument.aspx?Page=Project")
            ' The cleared template is no longer listed among the quick documents.
            Assert.DoesNotMatch("__doPostBack\(&#39;tv_quickdocs&#39;,&#39;[^&]*&#39;\)"">(?:<[^>]*>)?Welcome\.txt<", Ok(b).Html)
        Finally
            _f.Scalar("UPDATE preferences SET doc_storage_path_win = @p0", If(before, DBNull.Value))
        End Try
    End Sub

    <Fact>
    Public Sub DocumentsTemplate_FoldersAndAnUploadedTemplate_AreMadeAndTheTemplateReplacedAndDeleted()
        Dim root As String = Path.Combine(Path.GetTempPath(), "aotemplates_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(root) ' the template location the Admin app saves
        Dim before = _f.Scalar("SELECT doc_storage_path_win FROM preferences")
        _f.Scalar("INSERT INTO pref_document_type (pref_document_type_id, ext_type, ext_pc, ol_client_id) SELECT NEWID(), 'Text', 'txt', 1 WHERE NOT EXISTS (SELECT 1 FROM pref_document_type WHERE ext_pc = 'txt')")
        _f.Scalar("UPDATE preferences SET doc_storage_path_win = @p0", root)
        Try
            Dim b = OpenAs("Admin", "Admin", "Preference/DocumentsTemplate.aspx")
            ' hdnNewFolder gives the name, and the cmdAddRoot image click makes the folder at the
            ' root.
            Ok(b.Submit("Preference/DocumentsTemplate.aspx", "hdnNewFolder=Contracts", "cmdAddRoot.x=1", "cmdAddRoot.y=1"))
            Dim folder As String = Path.Combine(root, "Contracts")
            Assert.True(Directory.Exists(folder))
            ' The folder also gets a template row with a fixed type id.
            Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM pref_document_template WHERE file_title = 'Contracts' AND pref_document_type_id = '00000016-0000-0000-0000-000000000000'")))

            ' The new folder is the one selected: a template file uploaded into it.
            Ok(b.PostFile("Preference/DocumentsTemplate.aspx", "dlgFileUpload", "Agreement.txt", Text.Encoding.ASCII.GetBytes("Terms"), "__EVENTTARGET=Attach_Document"))
            Assert.Equal("Terms", File.ReadAllText(Path.Combine(folder, "Agreement.txt")))
            Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM pref_document_template WHERE file_name = 'Agreement.txt'")))

            ' A subfolder of it.
            b.Get("Preference/DocumentsTemplate.aspx")
            ' The folder is selected so the next button adds a child of it.
            Ok(b.Submit("Preference/DocumentsTemplate.aspx", "__EVENTTARGET=tvTemplate", "__EVENTARGUMENT=" & TreeNodeArgument(b.Html, "tvTemplate", "Contracts")))
            Ok(b.Submit("Preference/DocumentsTemplate.aspx", "hdnNewFolder=Leases", "cmdAddChild.x=1", "cmdAddChild.y=1"))
            Assert.True(Directory.Exists(Path.Combine(folder, "Leases")))
            ' The child's parent_id is the folder's template id.
            Assert.Equal(_f.Scalar("SELECT pref_document_template_id FROM pref_document_template WHERE file_title = 'Contracts'"),
                         _f.Scalar("SELECT parent_id FROM pref_document_template WHERE file_title = 'Leases'"))

            ' Attach File gives the template a new file.
            b.Get("Preference/DocumentsTemplate.aspx")
            ' The uploaded template is selected before Attach File.
            Ok(b.Submit("Preference/DocumentsTemplate.aspx", "__EVENTTARGET=tvTemplate", "__EVENTARGUMENT=" & TreeNodeArgument(b.Html, "tvTemplate", "Agreement.txt")))
            Ok(b.PostFile("Preference/DocumentsTemplate.aspx", "dlgFileUpload", "Agreement-2.txt", Text.Encoding.ASCII.GetBytes("Terms 2"), "__EVENTTARGET=AttachFile"))
            Assert.Equal("Terms 2", File.ReadAllText(Path.Combine(folder, "Agreement-2.txt")))
            ' The new file replaces the old one on the same template, which keeps the title
            ' "Agreement".
            Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM pref_document_template WHERE file_name = 'Agreement-2.txt' AND file_title = 'Agreement'")))

            ' Deleted with its file.
            b.Get("Preference/DocumentsTemplate.aspx")
            Ok(b.Submit("Preference/DocumentsTemplate.aspx", "__EVENTTARGET=tvTemplate", "__EVENTARGUMENT=" & TreeNodeArgument(b.Html, "tvTemplate", "Agreement-2.txt")))
            ' The delete button removes both the selected template's file and its row.
            Ok(b.Submit("Preference/DocumentsTemplate.aspx", "btnFileLink=Delete"))
            Assert.False(File.Exists(Path.Combine(folder, "Agreement-2.txt")))
            Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM pref_document_template WHERE file_name = 'Agreement-2.txt'")))
        Finally
            ' The storage path goes back to its earlier value, or NULL.
            _f.Scalar("UPDATE preferences SET doc_storage_path_win = @p0", If(before, DBNull.Value))
        End Try
    End Sub
End Class
