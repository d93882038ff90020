Imports System.Text.RegularExpressions

''' <summary>A project whose phases and job codes have children: its General tab and its Budgets page.</summary>
<Collection("WebApp")>
Public Class ProjectGeneralBudgetTests
    Implements IDisposable
    Private ReadOnly _f As WebAppFixture
    ''' <summary>
    ''' xUnit makes a new instance for each test, so each test has its own project id; the
    ''' constructor inserts that project and Dispose removes it.
    ''' </summary>
    Private ReadOnly _project As Guid = Guid.NewGuid()

    Public Sub New(f As WebAppFixture)
        _f = f
        ' The project number is GB- followed by the first six hex digits of the id, so each test's
        ' project gets its own number.
        _f.Scalar("INSERT INTO project (project_id, project_number, project_name, status, flag_billable, project_type_display, ol_client_id) VALUES (@p0, @p1, 'Pier Shed', 'Inactive', 1, 'Billable', 1)", _project, "GB-" & _project.ToString("N").Substring(0, 6))
        _f.Scalar("INSERT INTO project_member (project_member_id, project_id, user_id, flag_active, ol_client_id) VALUES (NEWID(), @p0, @p1, 1, 1)", _project, _f.AdminID)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Rows that refer to the project are deleted first (phases, job codes, members), then the
        ' project row.
        For Each table In {"project_phase", "project_job_code", "project_member", "project"}
            _f.Scalar("DELETE FROM " & table & " WHERE project_id = @p0", _project)
        Next
    End Sub

    ''' <summary>Adds a parent row and its child row (phase or job code) to the project; returns the child's id.</summary>
    Private Function AddParentAndChild(ByVal table As String, ByVal nameColumn As String, ByVal parentName As String, ByVal childName As String) As Guid
        Dim parent As Guid = Guid.NewGuid(), child As Guid = Guid.NewGuid()
        ' One statement serves both tables because each has a <table>_id key and its own name
        ' column; for project_phase the key is project_phase_id.
        Dim sql As String = "INSERT INTO " & table & " (" & table & "_id, project_id, " & nameColumn & ", parent_id, node_has_children, flag_active, sort_order, ol_client_id) VALUES (@p0, @p1, @p2, @p3, @p4, 1, 1, 1)"
        ' The parent gets no parent_id and node_has_children 1; the child points at it and gets 0.
        _f.Scalar(sql, parent, _project, parentName, DBNull.Value, 1)
        _f.Scalar(sql, child, _project, childName, parent, 0)
        Return child
    End Function

    Private Function Open() As Browser
        Return New Browser(_f).Login("Admin", "Admin", NameOf(ProjectGeneralBudgetTests)).Get("Project/ProjectDetailView.aspx?pid=" & _project.ToString() & "&Page=Project")
    End Function

    <Fact>
    Public Sub General_ProjectWithASubPhase_ShowsItsBudgetGridAndFolderTree()
        Dim folder As String = Path.Combine(Path.GetTempPath(), "ao_general_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(folder, "Site Photos"))
        ' project_folder_path points at the temp folder, so the General tab's folder tree has Site
        ' Photos to list.
        _f.Scalar("UPDATE project SET project_folder_path = @p1 WHERE project_id = @p0", _project, folder)
        AddParentAndChild("project_phase", "phase_name", "Design", "Schematic")   ' no slips: the sub-phase's cost is NULL
        Dim b = Open().Get("Project/ProjectGeneral.aspx")
        Assert.Equal(200, b.Status)
        ' The sub-phase must appear after the nested grid of the first basic-services row.
        Assert.Matches("id=""gridBasicServices_ctl02_gridBasicServices1_0""[\s\S]*Schematic", b.Html)
        Assert.Matches("<div id=""tvProjectStructure"">[\s\S]*Site Photos", b.Html)
    End Sub

    <Fact>
    Public Sub Budgets_ChildJobCode_IsListedAndItsBudgetSaved()
        Dim child As Guid = AddParentAndChild("project_job_code", "job_code_name", "Drafting", "Detailing")
        Const page As String = "Project/ProjectBugdets.aspx"
        Dim b = Open().Get(page)
        ' Finds the nested job code row whose hidden pjcid holds the child's id and captures both
        ' grid prefixes, for example GrdjobCodes$ctl02$GrdjobCodes1$ctl02.
        Dim row As String = Regex.Match(b.Html, "name=""(GrdjobCodes\$ctl\d+\$GrdjobCodes1\$ctl\d+)\$pjcid"" value=""" & child.ToString()).Groups(1).Value
        Assert.True(row <> "", b.Html)
        ' The budgets travel in hidden fields; the save link posts 12 hours and 960 in fees for
        ' that row.
        b.Submit(page, "__EVENTTARGET=lnksavejobcode", row & "$hiddenbudgethours=12", row & "$hiddenbudgetfees=960")
        Assert.Equal(200, b.Status)
        ' Both values are checked in one query: fees of 960 on the row whose hours are 12.
        Assert.Equal(960.0, CDbl(_f.Scalar("SELECT budget_fees FROM project_job_code WHERE project_job_code_id = @p0 AND budget_hours = 12", child)))
    End Sub
End Class
