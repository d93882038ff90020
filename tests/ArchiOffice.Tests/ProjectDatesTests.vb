''' <summary>A project's start and completion dates typed on its General tab are stored and shown as typed.</summary>
<Collection("WebApp")>
Public Class ProjectDatesTests
    Private ReadOnly _f As WebAppFixture

    Public Sub New(f As WebAppFixture)
        _f = f
    End Sub

    <Fact>
    Public Sub ProjectGeneral_TypedDates_AreStoredAndShownAsTyped()
        Dim project As Guid = Guid.NewGuid()
        ' The project is billable and has Admin on its team, so the General tab opens for it.
        _f.Scalar("INSERT INTO project (project_id, project_number, project_name, status, flag_billable, project_type_display, ol_client_id) VALUES (@p0, 'GD-1001', 'Dune Lookout', 'Inactive', 1, 'Billable', 1)", project)
        _f.Scalar("INSERT INTO project_member (project_member_id, project_id, user_id, flag_active, ol_client_id) VALUES (NEWID(), @p0, @p1, 1, 1)", project, _f.AdminID)
        Dim b = New Browser(_f).Login("Admin", "Admin", NameOf(ProjectDatesTests))
        b.Get("Project/ProjectDetailView.aspx?pid=" & project.ToString() & "&Page=Project")
        b.Get("Project/ProjectGeneral.aspx")
        ' Dates are typed month first: 03/16/2026 is 16 March 2026 and 11/30/2027 is 30 November
        ' 2027.
        b.Submit("Project/ProjectGeneral.aspx", "imgbtnSaveData.x=1", "imgbtnSaveData.y=1", "txtDateStarted=03/16/2026", "txtComplete=11/30/2027")
        Assert.Equal(New Date(2026, 3, 16), CDate(_f.Scalar("SELECT start_date FROM project_misc WHERE project_id = @p0", project)))
        Assert.Equal(New Date(2027, 11, 30), CDate(_f.Scalar("SELECT completion_date FROM project_misc WHERE project_id = @p0", project)))
        ' The tab is loaded again, so the value shown comes from the stored date and not from the
        ' posted form.
        b.Get("Project/ProjectGeneral.aspx")
        ' The month may come back with or without a leading zero, and the value attribute may
        ' stand before or after the name.
        Assert.Matches("name=""txtDateStarted""[^>]*value=""0?3/16/2026""|value=""0?3/16/2026""[^>]*name=""txtDateStarted""", b.Html)
    End Sub
End Class
