Imports System.Text.RegularExpressions

Partial Public Class PreferencesTests

    <Fact>
    Public Sub ProjectPhasesJobCodes_AChildPhaseWithItsJobCode_IsPutOnANewProject()
        ' The preferences page for phases and job codes with ID=1; every step below posts back to
        ' this same address.
        Const page As String = "Preference/ProjectPhasesJobCodes.aspx?ID=1"
        Dim b = OpenAs("Admin", "Admin", page)
        Try
            ' The first two posts add a top-level job code and save it with its add box ticked.
            ' The next two do the same for a top-level phase, which the child below is then added
            ' under.
            Ok(b.Submit(page, "__EVENTTARGET=linkAddMainJobcode"))
            Ok(b.Submit(page, "txtJobCodeDetails=Code research", "chkJovcodeActive=on", "chkJobAdd=on", "__EVENTTARGET=lnkbtnSaveJobcodes"))
            Ok(b.Submit(page, "__EVENTTARGET=linkAddMainphase"))
            Ok(b.Submit(page, "txtPhaseDetails=Permits", "chkActive=on", "chkPhaseAdd=on", "__EVENTTARGET=lnkbtnSavePhases"))
            ' The child added with the image button under the selected phase, then its job code's box ticked.
            Ok(b.Submit(page, "cmdAddChild.x=1", "cmdAddChild.y=1"))
            Ok(b.Submit(page, "txtPhaseDetails=Permit drawings", "chkActive=on", "chkPhaseAdd=on", "__EVENTTARGET=lnkbtnSavePhases"))
            ' Takes the name of the job code tree's checkbox whose label reads Code research. The
            ' tempered group allows no other <input> between the box and that text, so a
            ' neighbouring box's name can't be captured.
            Dim box = Regex.Match(b.Html, "name=""(treeviewJobCodes[^""]*)""[^>]*>(?:(?!<input).)*?>Code research<", RegexOptions.Singleline).Groups(1).Value
            Ok(b.Submit(page, box & "=on"))

            Dim project = AddNewProject(b, "CP-1001", "Dry Dock")
            ' Exactly one link row must join the new project's Permit drawings phase, whose parent
            ' phase is Permits, to its Code research job code.
            Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM project_phase_job_code l JOIN project_phase p ON p.project_phase_id = l.project_phase_id JOIN project_job_code j ON j.project_job_code_id = l.project_job_code_id JOIN project_phase r ON r.project_phase_id = p.parent_id WHERE p.project_id = @p0 AND p.phase_name = 'Permit drawings' AND r.phase_name = 'Permits' AND j.job_code_name = 'Code research'", project)))
        Finally ' the other tests' new projects get none of them
            ' Only the add flags are cleared; the preference rows themselves stay in the database.
            _f.Scalar("UPDATE pref_phases SET add_flag = 0 WHERE description IN ('Permits', 'Permit drawings')")
            _f.Scalar("UPDATE pref_job_codes SET add_flag = 0 WHERE description = 'Code research'")
        End Try
    End Sub
End Class

<Collection("WebApp")>
Public Class ProjectListTests
    Private ReadOnly _f As WebAppFixture

    Public Sub New(f As WebAppFixture)
        _f = f
    End Sub

    <Fact>
    Public Sub ProjectList_KeepsTheProjectIdsOutOfSight()
        Dim b = New Browser(_f).Login("Admin", "Admin", NameOf(ProjectListTests))
        b.Get("Project/ProjectList.aspx?Page=Project")
        ' Each row's project id sits in a cell of class hide, as a 36-character GUID of hex digits
        ' and dashes.
        Assert.Matches("<td class=""hide""><span id=""[^""]*lblpid[^""]*"">[0-9a-fA-F-]{36}</span></td>", b.Html)
        ' The search is cut at </head>, so the rule hiding that class must be in a style block of
        ' the page's head.
        Assert.Matches("<style>[^<]*\.hide\s*\{\s*display:\s*none;", b.Html.Substring(0, b.Html.IndexOf("</head>")))
    End Sub
End Class
