Imports System.Text.RegularExpressions

''' <summary>Job-code boxes ticked and cleared in the trees of Phases and Job Codes and of a project's Details tab.</summary>
Partial Public Class PreferencesTests

    ''' <summary>The name of the job-code box beside the node with this text.</summary>
    Private Shared Function JobCodeBox(ByVal b As Browser, ByVal text As String) As String
        ' The lookahead stops the match from crossing another input, so the name is that of the
        ' nearest box before the node's text; an empty string comes back when no node has that
        ' text.
        Return Regex.Match(b.Html, "name=""(treeviewJobCodes_cs_[0-9_]+)""[^>]*>(?:(?!<input).)*?>" & Regex.Escape(text) & "<", RegexOptions.Singleline).Groups(1).Value
    End Function

    ''' <summary>The box cleared on the page, as a click clears it: the form then leaves it out.</summary>
    Private Shared Sub Untick(ByVal b As Browser, ByVal box As String)
        ' Submit posts a box only while its tag carries checked="checked", so removing that
        ' attribute drops the box from the next post just as clearing it in a browser would.
        b.Html = Regex.Replace(b.Html, "(<input[^>]*name=""" & box & """[^>]*?) checked=""checked""", "$1")
    End Sub

    <Fact>
    Public Sub ProjectPhasesJobCodes_BoxesTickedAndCleared_AreThePhasesJobCodes()
        Const page As String = "Preference/ProjectPhasesJobCodes.aspx?ID=1"
        Dim b = OpenAs("Admin", "Admin", page)
        Ok(b.Submit(page, "__EVENTTARGET=linkAddMainphase"))
        ' The phase is saved with the text Bidding; the query below finds it by that text.
        Ok(b.Submit(page, "txtPhaseDetails=Bidding", "chkActive=on", "__EVENTTARGET=lnkbtnSavePhases"))
        Dim phase = _f.Scalar("SELECT pref_phase_id FROM pref_phases WHERE description = 'Bidding'")
        For Each code In {"Renderings", "Code review"}
            Ok(b.Submit(page, "__EVENTTARGET=linkAddMainJobcode"))
            Ok(b.Submit(page, "txtJobCodeDetails=" & code, "chkJovcodeActive=on", "__EVENTTARGET=lnkbtnSaveJobcodes"))
        Next
        ' Selecting the Bidding node makes the job-code boxes apply to that phase.
        Ok(b.Submit(page, "__EVENTTARGET=treeviewPhases", "__EVENTARGUMENT=" & NodeArgument(b, "treeviewPhases", "Bidding")))
        ' Counts the link rows between Bidding and the code with this text.
        Dim linked = Function(code As String) CInt(_f.Scalar("SELECT COUNT(*) FROM pref_phases_job_codes l JOIN pref_job_codes j ON j.pref_job_code_id = l.pref_job_code_id WHERE l.pref_phase_id = @p0 AND j.description = @p1", phase, code))

        ' Each click posts the form back with no event target (_TreeCheckBoxPostBack).
        Ok(b.Submit(page, JobCodeBox(b, "Renderings") & "=on", "__EVENTTARGET="))
        ' Submit posts the whole returned page, so Renderings, now checked there, is posted again
        ' with Code review.
        Ok(b.Submit(page, JobCodeBox(b, "Code review") & "=on", "__EVENTTARGET="))
        ' Renderings still counts 1 after being posted twice, so a repeated tick adds no second
        ' link.
        Assert.Equal({1, 1}, {linked("Renderings"), linked("Code review")})
        Untick(b, JobCodeBox(b, "Renderings"))
        ' The form now lacks Renderings, so only its link goes; Code review stays at 1.
        Ok(b.Submit(page, "__EVENTTARGET="))
        Assert.Equal({0, 1}, {linked("Renderings"), linked("Code review")})
    End Sub

    <Fact>
    Public Sub ProjectDetails_AJobCodeTickedForAPhase_IsLinkedWithItsChildAndTheServerStaysUp()
        Dim b = OpenAs("Admin", "Admin", "Preference/ProjectPhasesJobCodes.aspx?ID=1")
        Dim project = OpenNewProject(b, "TC-1001", "Tide Mill")
        Const page As String = "Project/ProjectDetails.aspx"
        Ok(b.Get(page))
        Ok(b.Submit(page, "__EVENTTARGET=linkAddMainphase"))
        Ok(b.Submit(page, "__EVENTTARGET=linkAddMainJobcode"))
        ' sel|0 selects the tree's first node, the job code just added, so the child is added
        ' under it.
        Ok(b.Submit(page, "__EVENTTARGET=treeviewJobCodes", "__EVENTARGUMENT=sel|0"))
        Ok(b.Submit(page, "__EVENTTARGET=linkAddChildJobcode"))
        Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM project_job_code WHERE project_id = @p0 AND parent_id IS NOT NULL", project)))

        ' The box ticked, then the code's name clicked.
        Ok(b.Submit(page, "__EVENTTARGET=treeviewPhases", "__EVENTARGUMENT=sel|0"))
        Ok(b.Submit(page, "treeviewJobCodes_cs_0=on", "__EVENTTARGET=treeviewJobCodes", "__EVENTARGUMENT=sel|0"))
        ' Two links result, one for the ticked code and one for its child.
        Assert.Equal(2, CInt(_f.Scalar("SELECT COUNT(*) FROM project_phase_job_code l JOIN project_phase p ON p.project_phase_id = l.project_phase_id WHERE p.project_id = @p0", project)))
        Untick(b, "treeviewJobCodes_cs_0")
        ' With the box absent, the same click removes both links.
        Ok(b.Submit(page, "__EVENTTARGET=treeviewJobCodes", "__EVENTARGUMENT=sel|0"))
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM project_phase_job_code l JOIN project_phase p ON p.project_phase_id = l.project_phase_id WHERE p.project_id = @p0", project)))
        ' A plain request after the changes shows the page is still served.
        Ok(b.Get(page))
    End Sub
End Class
