Imports System.Text.RegularExpressions

''' <summary>
''' The slip list's change of phase and job code and the invoice logos' add buttons over HTTP: what
''' the pages' own links and type-aheads write is what their handlers read.
''' </summary>
<Collection("WebApp")>
Public Class SlipListLogoTests
    ''' <summary>
    ''' The fixture is shared by the WebApp collection, so rows written here stay in its database
    ''' for the other tests.
    ''' </summary>
    Private ReadOnly _f As WebAppFixture

    Public Sub New(f As WebAppFixture)
        _f = f
    End Sub

    <Fact>
    Public Sub SlipList_ChangePhaseAndJobCode_MovesTheListedSlip()
        ' A project with two phases and two job codes, each code on each phase, and a slip on the first pair.
        Dim project As Guid = Guid.NewGuid(), survey As Guid = Guid.NewGuid(), build As Guid = Guid.NewGuid(), mapping As Guid = Guid.NewGuid(), framing As Guid = Guid.NewGuid()
        _f.Scalar("INSERT INTO project (project_id, project_number, project_name, status, ol_client_id) VALUES (@p0, 'SL-4001', 'Lock Keeper', 'Active', 1)", project)
        ' Survey and Build get sort orders 1 and 2.
        For Each p In {Tuple.Create(survey, "Survey", 1), Tuple.Create(build, "Build", 2)}
            _f.Scalar("INSERT INTO project_phase (project_phase_id, project_id, phase_name, sort_order, flag_active, ol_client_id) VALUES (@p0, @p1, @p2, @p3, 1, 1)", p.Item1, project, p.Item2, p.Item3)
        Next
        ' Mapping bills at 80 and Framing at 110; the inner loop links each code to both phases.
        For Each j In {Tuple.Create(mapping, "Mapping", 80), Tuple.Create(framing, "Framing", 110)}
            _f.Scalar("INSERT INTO project_job_code (project_job_code_id, project_id, job_code_name, bill_rate, flag_active, flag_cap, ol_client_id) VALUES (@p0, @p1, @p2, @p3, 1, 1, 1)", j.Item1, project, j.Item2, j.Item3)
            For Each phase In {survey, build}
                _f.Scalar("INSERT INTO project_phase_job_code (project_phase_job_code_id, project_phase_id, project_job_code_id, ol_client_id) VALUES (NEWID(), @p0, @p1, 1)", phase, j.Item1)
            Next
        Next
        Dim slip As Guid = Guid.NewGuid()
        ' The slip starts on Survey and Mapping: 2 hours at 80, total 160, marked complete.
        _f.Scalar("INSERT INTO time_expense (time_expense_id, project_id, phase_id, user_id, job_code_id, slip_date, slip_type_id, hours, bill_rate, total, description, completion_image, ol_client_id) " &
                  "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, 1, 2, 80, 160, 'Lock gate levels', '../AO_Images/slip_complete.png', 1)", slip, project, survey, _f.AdminID, mapping, Date.Today)

        Dim b = New Browser(_f).Login("Admin", "Admin", NameOf(SlipListLogoTests))
        ' The time page, then the search, then the list the search hands over to, in the order a
        ' user reaches them.
        b.Get("TimeExpense/TimeAndExpense.aspx?Page=Time")
        b.Get("Search/TimeSearch.aspx")
        b.Post("Search/TimeSearch.aspx", "txtdescription=Lock gate", "btnsearch=Search")
        Const page As String = "TimeExpense/TEList.aspx?Page=Time&requestFromSearch=true"
        b.Get(page)
        ' The link opens the dialog holding the phase and job code boxes with the option it names.
        Dim opt As String = Regex.Match(b.Html, "id=""lnkBoth"" onclick=""return lf_changePhaseJobCode\(&#39;(\d)&#39;\);""").Groups(1).Value
        ' This is the option the link passes to its script; the same value is posted below as
        ' hdnoptionChose.
        Assert.Equal("0", opt)
        ' The tempered groups keep the two text boxes and the Update button inside the one
        ' divChangePhJb element.
        Assert.Matches(New Regex("<div id=""divChangePhJb""[^>]*>(?:(?!</div>).)*name=""txtPhase""(?:(?!</div>).)*name=""txtjobCode""(?:(?!</div>).)*name=""btnUpdatePhJb""", RegexOptions.Singleline), b.Html)
        ' The slip's radio gives the project whose phases the type-ahead lists; the new phase's job codes follow.
        Dim pick = Regex.Match(b.Html, "lf_pickSlip\('" & slip.ToString() & "', '([^']+)', '([^']+)'\)")
        ' Group 1 of the slip's pick call is passed below as the key of the phase type-ahead.
        ' Group 2 is the slip's current phase, Survey.
        Assert.Equal(survey.ToString(), pick.Groups(2).Value)
        ' A second session does the type-ahead calls, so b's last response stays the list page.
        Dim ajax = New Browser(_f).Login("Admin", "Admin", NameOf(SlipListLogoTests))
        ' Fetches a type-ahead list and returns the 36-character value paired with the given text,
        ' or an empty string when no entry has that text.
        Dim listed = Function(table As String, key As String, text As String) Regex.Match(ajax.Get("AOAjax.ashx?CustomCall=typeAhead&tableName=" & table & "&ID=" & key).Html,
            """text"":""" & text & """,""value"":""([0-9a-fA-F-]{36})").Groups(1).Value
        Dim newPhase As String = listed("Project_Phase_ajax", pick.Groups(1).Value, "Build")
        ' The job code is looked up under the new phase, so Framing must be linked to Build, as
        ' the loop above made it.
        Dim newCode As String = listed("ProjectJob_Code_ajax", newPhase, "Framing")
        b.Submit(page, "hdnoptionChose=" & opt, "txtPhase=Build", "newPhaseID=" & newPhase, "txtjobCode=Framing", "newJobCode=" & newCode, "btnUpdatePhJb=Update")
        Assert.Equal(200, b.Status)
        ' The slip now carries Build, Framing and Framing's rate of 110 in place of 80. The GUIDs
        ' are lower-cased so they compare equal to Guid.ToString.
        Assert.Equal(build.ToString() & "|" & framing.ToString() & "|110", _f.Scalar("SELECT LOWER(CONVERT(varchar(40), phase_id)) + '|' + LOWER(CONVERT(varchar(40), job_code_id)) + '|' + CONVERT(varchar(20), CONVERT(int, bill_rate)) FROM time_expense WHERE time_expense_id = @p0", slip))
        Assert.Contains("<td>Build</td><td>Framing</td>", b.Html)
    End Sub

    <Fact>
    Public Sub InvoiceLogos_FooterAddButton_StoresAndShowsTheFooterLogo()
        Const page As String = "Preference/SystemInvoiceLogos.aspx"
        Dim b = New Browser(_f).Login("Admin", "Admin", NameOf(SlipListLogoTests)).Get(page)
        ' The button shows the upload panel and names the column the upload fills.
        Dim field As String = Regex.Match(b.Html, "id=""btnAddInvoiceFooter""[^>]*onclick=""return lf_showAddLogo\(&#39;(\w+)&#39;\);""").Groups(1).Value
        ' This is the column the upload is tied to; it is sent back as HiddenHeaderOrFooter.
        Assert.Equal("invoice_footer", field)
        ' The upload panel with its file box is in the page but starts out with the hide class.
        Assert.Matches(New Regex("<div id=""pnlAddLogo"" class=""hide"">(?:(?!</div>).)*name=""myFile""", RegexOptions.Singleline), b.Html)
        Dim png = Convert.FromBase64String("iVBORw0KGgoAAAANSUhEUgAAAAIAAAABCAIAAAB7QOjdAAAADUlEQVR4nGOQkzsBRAAFzwIJPI7fKQAAAABJRU5ErkJggg==")
        ' A multipart post of the file with the column name and the add button, as the panel's
        ' form sends it.
        b.PostFile(page, "myFile", "footer.png", png, "HiddenHeaderOrFooter=" & field, "cmdAddLogo=cmdAddLogo")
        Assert.Equal(200, b.Status)
        Assert.False(IsDBNull(_f.Scalar("SELECT invoice_footer FROM ol_client WHERE ol_client_id = 1")))
        Assert.Contains("frmDisplayImage.aspx?pField=invoice_footer", b.Html)
        ' The display page the list links to must answer 200 for the stored footer.
        Assert.Equal(200, b.Get("Preference/frmDisplayImage.aspx?pField=invoice_footer").Status)
    End Sub

    <Fact>
    Public Sub CompanyLogo_AWidePngLogo_IsStoredAsABitmapShrunkToTheLogoBox()
        Const page As String = "Preference/Company.aspx"
        Dim b = New Browser(_f).Login("Admin", "Admin", NameOf(SlipListLogoTests)).Get(page)
        Dim png As Byte()
        ' A blank 1200 by 300 bitmap is saved as PNG, far wider than the logo box.
        Using wide As New Drawing.Bitmap(1200, 300), ms As New MemoryStream()
            wide.Save(ms, Drawing.Imaging.ImageFormat.Png)
            png = ms.ToArray()
        End Using
        b.PostFile(page, "myFile", "logo.png", png, "cmdAddLogo=cmdAddLogo")
        Assert.Equal(200, b.Status)
        ' The stored bytes are read back as an image. They must be a bitmap rather than the
        ' uploaded PNG, with the 1200-pixel width brought down to 310.
        Using stored = Drawing.Image.FromStream(New MemoryStream(CType(_f.Scalar("SELECT home_logo FROM ol_client WHERE ol_client_id = 1"), Byte())))
            Assert.Equal(Drawing.Imaging.ImageFormat.Bmp.Guid, stored.RawFormat.Guid)
            Assert.Equal(310, stored.Width)
        End Using
    End Sub
End Class
