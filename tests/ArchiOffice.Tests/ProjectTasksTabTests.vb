Imports System.Text.RegularExpressions

''' <summary>
''' Projects > a project > Tasks: the phase grid (ProjectCheckLists) and the phase's task list in its
''' frame (ProjectCheckListsFilters), posted as their scripts post them.
''' </summary>
<Collection("WebApp")>
Public Class ProjectTasksTabTests
    Implements IDisposable
    Private ReadOnly _f As WebAppFixture
    Private ReadOnly _project As Guid = Guid.NewGuid(), _phase As Guid = Guid.NewGuid(), _type As Guid = Guid.NewGuid()
    Private ReadOnly _parent As Guid = Guid.NewGuid(), _child As Guid = Guid.NewGuid(), _other As Guid = Guid.NewGuid()

    Public Sub New(f As WebAppFixture)
        _f = f
        ' A billable project with a phase, its task type and its tasks: Walls with the child Doors, and Roof.
        _f.Scalar("INSERT INTO project (project_id, project_number, project_name, status, flag_billable, ol_client_id) VALUES (@p0, @p1, 'Tide House', 'Active', 1, 1)", _project, "PT-" & _project.ToString("N").Substring(0, 8))
        _f.Scalar("INSERT INTO project_phase (project_phase_id, project_id, phase_name, sort_order, ol_client_id) VALUES (@p0, @p1, 'Shell', 1, 1)", _phase, _project)
        _f.Scalar("INSERT INTO project_task_type (project_task_type_id, project_phase_id, description, ol_client_id) VALUES (@p0, @p1, 'Works', 1)", _type, _phase)
        Dim task = "INSERT INTO project_task (project_task_id, project_id, phase_id, project_task_type_id, parent_id, task, status, sort_order, node_has_children, budget_hours, ol_client_id) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, 'Pending', @p6, @p7, 2, 1)"
        _f.Scalar(task, _parent, _project, _phase, _type, DBNull.Value, "Walls", 1, 1)
        _f.Scalar(task, _child, _project, _phase, _type, _parent, "Doors", 1, DBNull.Value)
        _f.Scalar(task, _other, _project, _phase, _type, DBNull.Value, "Roof", 2, DBNull.Value)
    End Sub

    ''' <summary>Takes the test's tasks out again: the task list (ListForms/TaskList.aspx) shows the company's tasks 25 to a page.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        _f.Scalar("DELETE FROM project_task_user WHERE task_id IN (SELECT project_task_id FROM project_task WHERE project_id = @p0)", _project)
        _f.Scalar("DELETE FROM project_task WHERE project_id = @p0", _project)
    End Sub

    Private ReadOnly Property ListUrl As String
        Get
            Return "Project/ProjectCheckListsFilters.aspx?pid=" & _phase.ToString() & "&phase_name=Shell"
        End Get
    End Property

    Private Function LoggedIn() As Browser
        Return New Browser(_f).Login("Admin", "Admin", NameOf(ProjectTasksTabTests))
    End Function

    ''' <summary>The project's Tasks tab, then the phase picked: its task list.</summary>
    Private Function List() As Browser
        Return LoggedIn().Get("Project/ProjectDetailView.aspx?pid=" & _project.ToString() & "&Page=Project").Get("Project/ProjectCheckLists.aspx").Get(ListUrl)
    End Function

    ''' <summary>The name prefix of the list row holding the task (its hidden task id).</summary>
    Private Shared Function RowOf(html As String, task As Guid) As String
        Return Regex.Match(html, "name=""([^""]+)\$hdntaskid""[^>]*value=""" & task.ToString() & "\s*""", RegexOptions.IgnoreCase).Groups(1).Value
    End Function

    <Fact>
    Public Sub LoadTasks_PickedPhase_LoadsItsTemplateTasksAndShowsThem()
        ' A second phase made from a template phase whose task type has a task the phase lacks.
        Dim build As Guid = Guid.NewGuid(), prefPhase As Guid = Guid.NewGuid(), prefType As Guid = Guid.NewGuid(), billable = "00000001-0000-0000-0000-000000000000"
        _f.Scalar("INSERT INTO pref_phases (pref_phase_id, description, pref_project_types_id, active_flag, sort_order, ol_client_id) VALUES (@p0, 'Build', @p1, 1, 90, 1)", prefPhase, billable)
        _f.Scalar("INSERT INTO pref_task_type (pref_task_type_id, description, pref_phase_id, pref_project_type_id, ol_client_id) VALUES (@p0, 'Site', @p1, @p2, 1)", prefType, prefPhase, billable)
        _f.Scalar("INSERT INTO pref_task (pref_task_id, description, pref_project_type_id, pref_task_type_id, sort_order, ol_client_id) VALUES (NEWID(), 'Site plan', @p0, @p1, 1, 1)", billable, prefType)
        _f.Scalar("INSERT INTO project_phase (project_phase_id, project_id, phase_name, pref_phase_id, sort_order, ol_client_id) VALUES (@p0, @p1, 'Build', @p2, 2, 1)", build, _project, prefPhase)
        Try
            Dim b = LoggedIn().Get("Project/ProjectDetailView.aspx?pid=" & _project.ToString() & "&Page=Project").Get("Project/ProjectCheckLists.aspx")
            ' A phase link clicked gives its pid to the field Load reads.
            Assert.Contains("ProjectCheckListsFilters.aspx?pid=" & build.ToString(), b.Html)
            Assert.Matches("closest\('#gridCheckListTop a\[target=frameTasks\]'\);\s*if \(link\) document.getElementById\('hdnSelectedPhaseId'\).value = new URLSearchParams\(link.search\).get\('pid'\);", b.Html)
            b.Submit("Project/ProjectCheckLists.aspx", "hdnSelectedPhaseId=" & build.ToString(), "__EVENTTARGET=lnkLoad")
            Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM project_task WHERE phase_id = @p0 AND task = 'Site plan'", build)))
            ' The frame is given the picked phase's tasks again.
            Assert.Contains("fp_GridFirstLoad();", b.Html)
        Finally
            _f.Scalar("DELETE FROM pref_task WHERE pref_task_type_id = @p0", prefType)
            _f.Scalar("DELETE FROM pref_task_type WHERE pref_task_type_id = @p0", prefType)
            _f.Scalar("DELETE FROM pref_phases WHERE pref_phase_id = @p0", prefPhase)
        End Try
    End Sub

    <Fact>
    Public Sub NewTask_TypeLeftBlank_IsRefusedWithAMessage()
        Dim b = List()
        ' The type list starts blank, and Add task runs the page's check before it posts.
        Assert.Matches("<select name=""cmbType""[^>]*>\s*<option (selected=""selected"" )?value="""">", b.Html)
        Assert.Contains("return fp_ValidateNewTask('0');", Web.HttpUtility.HtmlDecode(b.Html))
        Dim check As String = Regex.Match(b.Html, "function fp_ValidateNewTask\(sub\) \{(.*?)\n  \}", RegexOptions.Singleline).Groups(1).Value
        Assert.Matches("if \(document.getElementById\('cmbType'\).value == ''\) \{ alert\('[^']+'\); return false; \}", check)
    End Sub

    <Fact>
    Public Sub TaskWindow_Save_ShowsTheChangeInTheList()
        _f.Scalar("UPDATE project_task SET budget_start_date = '2026-03-02' WHERE project_task_id = @p0", _parent)
        Dim b = List()
        Dim popupUrl = "Project/ProjectCheckListTaskView.aspx?Task_Id=" & _other.ToString() & "&PhaseId=" & _phase.ToString()
        Dim popup = LoggedIn().Get(popupUrl).Submit(popupUrl, "txtTask=Roof and gutters", "btdone=btdone")
        Assert.Equal("Roof and gutters", CStr(_f.Scalar("SELECT task FROM project_task WHERE project_task_id = @p0", _other)))
        ' The saved window calls its opener's (the list's) refreshPage, which posts back by that name.
        Assert.Contains("window.opener.window.refreshPage('Tasks');", popup.Html)
        Assert.Matches("function refreshPage\(what\) \{ __doPostBack\(what, ''\); \}", b.Html)
        b.Submit(ListUrl, "__EVENTTARGET=Tasks")
        Assert.Contains("Roof and gutters", b.Html)
        ' The budgets recalculated on the save and on the refresh keep the parent task's start date.
        Assert.Equal("2026-03-02", String.Format("{0:yyyy-MM-dd}", _f.Scalar("SELECT budget_start_date FROM project_task WHERE project_task_id = @p0", _parent)))
    End Sub

    <Fact>
    Public Sub SubTask_Add_PutsItUnderTheSelectedTaskThatKeepsItsStartDate()
        _f.Scalar("UPDATE project_task SET budget_start_date = '2026-03-02' WHERE project_task_id = @p0", _parent)
        Dim b = List()
        ' The type picked (it posts back), then the task clicked and Add sub-task.
        b.Submit(ListUrl, "__EVENTTARGET=cmbType", "cmbType=" & _type.ToString())
        Try
            b.Submit(ListUrl, "hdnSelectedTaskId=" & _parent.ToString(), "__EVENTTARGET=lnkSub")
            Assert.True(b.Status = 200, b.Html)
            Assert.Equal(2, CInt(_f.Scalar("SELECT COUNT(*) FROM project_task WHERE parent_id = @p0", _parent)))
            Assert.Equal("2026-03-02", String.Format("{0:yyyy-MM-dd}", _f.Scalar("SELECT budget_start_date FROM project_task WHERE project_task_id = @p0", _parent)))
        Finally
            ' The pick is kept for the session's next lists.
            b.Submit(ListUrl, "__EVENTTARGET=cmbType", "cmbType=")
        End Try
    End Sub

    <Fact>
    Public Sub ChildTask_Delete_DeletesIt()
        Dim b = List()
        Dim row As String = RowOf(b.Html, _child)
        Assert.Contains("$gridCheckListBottom1$", row)
        b.Submit(ListUrl, row & "$cmd_delete.x=5", row & "$cmd_delete.y=5")
        Assert.True(b.Status = 200, b.Html)
        Assert.Equal(0, CInt(_f.Scalar("SELECT COUNT(*) FROM project_task WHERE project_task_id = @p0", _child)))
    End Sub

    <Fact>
    Public Sub ResponsibleList_Picked_FiltersTheTasksAtOnce()
        _f.Scalar("INSERT INTO project_task_user (project_task_user_id, task_id, user_id, ol_client_id) VALUES (NEWID(), @p0, @p1, 1)", _other, _f.AdminID)
        Dim b = List()
        For Each box In {"cmbType", "cmbResp", "cmbStatus"}
            Assert.True(ChangeHandlersTests.PostsBackOnChange(b.Html, box), box)
        Next
        Dim admin = Regex.Match(b.Html, "<select name=""cmbResp"".*?<option value=""([^""]+)"">Admin</option>", RegexOptions.Singleline).Groups(1).Value
        Try
            b.Submit(ListUrl, "__EVENTTARGET=cmbResp", "cmbResp=" & admin)
            Assert.NotEqual("", RowOf(b.Html, _other))
            Assert.Equal("", RowOf(b.Html, _parent))
        Finally
            ' The pick is kept for the session's next lists.
            b.Submit(ListUrl, "__EVENTTARGET=cmbResp", "cmbResp=")
        End Try
    End Sub

    <Fact>
    Public Sub ToDoBox_Ticked_MakesTheTasksToDoOrSaysWhoIsMissing()
        Dim b = List()
        Dim popupUrl = "Project/ProjectCheckListTaskView.aspx?Task_Id=" & _other.ToString() & "&PhaseId=" & _phase.ToString()
        b.Get(popupUrl)
        Assert.True(ChangeHandlersTests.PostsBackOnChange(b.Html, "chkbox"))
        b.Submit(popupUrl, "__EVENTTARGET=chkbox", "chkbox=on")
        Assert.Contains("You need to make someone responsible for this task before a To Do can be created.", b.Html)
        ' Admin on the project's team, ticked in the task's team list: the To Do is an all-day event of the task.
        _f.Scalar("INSERT INTO project_member (project_member_id, project_id, user_id, flag_active, ol_client_id) VALUES (NEWID(), @p0, @p1, 1, 1)", _project, _f.AdminID)
        b.Get(popupUrl)
        Dim team = Regex.Match(b.Html, "name=""(gridprojectteam\$[^""]+\$chkprjAssign)""").Groups(1).Value
        b.Submit(popupUrl, "__EVENTTARGET=chkbox", "chkbox=on", team & "=on")
        Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM event WHERE task_id = @p0 AND event_type = 'To Do' AND all_day_event = 1", _other)))
    End Sub

    <Fact>
    Public Sub ListSave_WritesTheTypedDatesAndHours()
        Dim b = List()
        Dim row As String = RowOf(b.Html, _other)
        b.Submit(ListUrl, row & "$txtStartDate=12/22/2026", row & "$txtBudHours=7.5", "__EVENTTARGET=lnkSave")
        Assert.Equal(New Date(2026, 12, 22), CDate(_f.Scalar("SELECT budget_start_date FROM project_task WHERE project_task_id = @p0", _other)).Date)
        Assert.Equal(7.5, CDbl(_f.Scalar("SELECT budget_hours FROM project_task WHERE project_task_id = @p0", _other)))
    End Sub
End Class
