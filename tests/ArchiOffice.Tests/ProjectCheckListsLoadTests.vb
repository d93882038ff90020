''' <summary>Projects > a project > Checklists: Load tasks.</summary>
<Collection("WebApp")>
Public Class ProjectCheckListsLoadTests
    ''' <summary>
    ''' Shared test fixture supplied by the WebApp collection; the tests use it to run SQL against
    ''' the test database and to build logged-in browsers.
    ''' </summary>
    Private ReadOnly _f As WebAppFixture

    Public Sub New(f As WebAppFixture)
        _f = f
    End Sub

    <Fact>
    Public Sub LoadTasks_WithNoPhasePicked_AnswersThePage()
        Dim project As Guid = Guid.NewGuid()
        ' The project needs one phase so the checklist page has a phase it could offer, while the
        ' load below is posted with none picked.
        _f.Scalar("INSERT INTO project (project_id, project_number, project_name, status, flag_billable, ol_client_id) VALUES (@p0, 'CL-1001', 'Net Loft', 'Inactive', 1, 1)", project)
        _f.Scalar("INSERT INTO project_phase (project_phase_id, project_id, phase_name, sort_order, ol_client_id) VALUES (NEWID(), @p0, 'Design', 1, 1)", project)
        Try
            Dim b = New Browser(_f).Login("Admin", "Admin", NameOf(ProjectCheckListsLoadTests))
            ' The project detail view is opened before the checklist page, as a user would do, so
            ' the checklist page has this project to load.
            b.Get("Project/ProjectDetailView.aspx?pid=" & project.ToString() & "&Page=Project")
            b.Get("Project/ProjectCheckLists.aspx")
            Assert.Equal(200, b.Status)
            ' No phase picked: the page's phase field left empty.
            b.Submit("Project/ProjectCheckLists.aspx", "hdnSelectedPhaseId=", "__EVENTTARGET=lnkLoad")
            ' The page HTML is the assertion message, so a failing run shows what the server
            ' answered in place of a 200.
            Assert.True(b.Status = 200, b.Html)
        Finally
            ' Phases are deleted before their project, so child rows never point at a missing
            ' project.
            _f.Scalar("DELETE FROM project_phase WHERE project_id = @p0", project)
            _f.Scalar("DELETE FROM project WHERE project_id = @p0", project)
        End Try
    End Sub
End Class
