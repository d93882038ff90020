''' <summary>The slip pages' type-ahead (teTypeAhead in Scripts/aocommon.js) as its script asks AOAjax.ashx: the user's
''' projects, then the chosen project's phases, then the chosen phase's job codes.</summary>
<Collection("WebApp")>
Public Class SlipTypeAheadTests
    Private ReadOnly _f As WebAppFixture

    Public Sub New(f As WebAppFixture)
        _f = f
    End Sub

    <Fact>
    Public Sub TypeAhead_ListsTheUsersProjects_ThenTheProjectsPhases_ThenThePhasesJobCodes()
        Dim project As Guid = Guid.NewGuid(), phase As Guid = Guid.NewGuid(), code As Guid = Guid.NewGuid()
        _f.Scalar("INSERT INTO project (project_id, project_number, project_name, status, project_type_display, ol_client_id) VALUES (@p0, 'TA-1001', 'Quay Steps', 'Active', 'Billable', 1)", project)
        _f.Scalar("INSERT INTO project_member (project_member_id, project_id, user_id, flag_active, ol_client_id) VALUES (NEWID(), @p0, @p1, 1, 1)", project, _f.AdminID)
        _f.Scalar("INSERT INTO project_phase (project_phase_id, project_id, phase_name, flag_active, sort_order, ol_client_id) VALUES (@p0, @p1, 'Survey', 1, 1, 1)", phase, project)
        _f.Scalar("INSERT INTO project_job_code (project_job_code_id, project_id, job_code_name, flag_active, flag_cap, ol_client_id) VALUES (@p0, @p1, 'Levels', 1, 1, 1)", code, project)
        ' The link row is what places the job code under the phase for the third look-up.
        _f.Scalar("INSERT INTO project_phase_job_code (project_phase_job_code_id, project_phase_id, project_job_code_id) VALUES (NEWID(), @p0, @p1)", phase, code)
        ' The slip pages are reached the usual way, Dashboard then Time and Expense, before the
        ' look-ups.
        Dim b = New Browser(_f).Login("Admin", "Admin", NameOf(SlipTypeAheadTests)).Get("Main/Dashboard.aspx").Get("TimeExpense/TimeAndExpense.aspx?Page=Time")
        ' The project list is keyed by the user's id, not by a project.
        b.Get("AOAjax.ashx?CustomCall=typeAhead&tableName=PROJECT_AJAX&ID=" & _f.AdminID.ToString())
        ' Both sides are upper-cased, then the key is put back in lower case. The project's value
        ' must start with its GUID followed by " |. ".
        Assert.Contains("""value"":""" & project.ToString().ToUpper() & " |. ", b.Html.ToUpper().Replace("""VALUE""", """value"""))
        b.Get("AOAjax.ashx?CustomCall=typeAhead&tableName=Project_Phase_ajax&ID=" & project.ToString())
        Assert.Contains("""text"":""Survey""", b.Html)
        b.Get("AOAjax.ashx?CustomCall=typeAhead&tableName=ProjectJob_Code_ajax&ID=" & phase.ToString())
        Assert.Contains("""text"":""Levels""", b.Html)
    End Sub
End Class
