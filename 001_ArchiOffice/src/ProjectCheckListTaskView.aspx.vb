Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

''' <summary>
''' Task detail popup: it loads one task and its contact and team assignments, saves edits and
''' assignment changes, deletes the task, and creates or removes the task's single "To Do" calendar
''' event.
''' </summary>
Public Class ProjectCheckListTaskView
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Maps user id text to employee name for each ticked team row. IsProjectTeamAssigned fills it
    ''' and fp_SaveToDo reads it, so it only holds rows ticked in the current request.
    ''' </summary>
    Dim ListofUserID As New Hashtable
    ''' <summary>
    ''' Maps contact id text to contact name for each ticked contact row. It is filled and read in
    ''' the same way as ListofUserID.
    ''' </summary>
    Dim ListofContactID As New Hashtable
    ''' <summary>
    ''' Becomes True only when a team member row is ticked; ticked contacts alone leave it False.
    ''' </summary>
    Public flag_assignedUser As Boolean = False
    Public todo_id As Integer

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        'Check if Session has expired
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        If Not IsPostBack Then
            ' Project security rights are loaded once and cached in the session for later
            ' requests.
            If Session("ProjectSec") Is Nothing Then Session("ProjectSec") = LorleNia.Security.gf_getSecurity(LorleNia.Security.SecModules.Projects)
            ' A Delete right of "0" stores "0" in hdnDelTask; any other value stores "1".
            If Session("ProjectSec")(eProjectSec.Delete) = "0" Then

                hdnDelTask.Value = "0"
            Else
                hdnDelTask.Value = "1"
            End If

            ' The task id is kept in ViewState so that every query and save on later postbacks
            ' reads the same task.
            Me.ViewState("Task_Id") = Request.QueryString("Task_Id")
            ' An empty phase id makes the save and delete handlers skip the phase recalculation.
            hdnPhaseId.Value = Request.QueryString("PhaseId")
            fp_FillControls()
            fp_FillGrid()
            fp_FillGridproj()
            ' fp_IsToDoExists stores the event id in hdnEventTODOID as a side effect, so that
            ' field already holds the id passed here.
            If fp_IsToDoExists() = True Then fp_MakeVisibleTODO(hdnEventTODOID.Value)
            hdnNewDate.Value = Today.ToShortDateString
        Else
            ' On postback the culture-specific date formatting is removed from these boxes before
            ' the event handlers parse them. Page_PreRender applies it again before rendering.
            AOCulture.gf_RemoveFormat(AOCulture.Format.ShortDate, hdnActualEndDate, txtstart, txtend, txtactstart, txtactend, txtactend)

        End If
        AOCulture.gf_AddDateFormatInfo(Me)
    End Sub

    ''' <summary>
    ''' Lists every contact on the current project. The left join sets chk to 1 and fills
    ''' project_task_contact_id only where the contact is already linked to this task. btdone_Click
    ''' later reads each row's chkAssign, lblContact_id and hdnPTCId.
    ''' </summary>
    Private Sub fp_FillGrid()
        Dim dtcontact As New DataTable
        Dim sSQL As String = ""

        sSQL = "SELECT project_task_contact_id, project_contact.contact_id, " &
            "project_contact.contact_role, contact.contact_name, " &
            "CASE WHEN project_task_contact.project_task_contact_id IS NULL THEN 0 ELSE 1 END  As chk " &
            "FROM project_contact INNER JOIN contact ON project_contact.contact_id = contact.contact_id " &
            "LEFT OUTER JOIN project_task_contact ON contact.contact_id = project_task_contact.contact_id " &
            "AND task_id = '" & Replace(CStr(Me.ViewState("Task_Id")), "'", "''") & "' " &
            "WHERE project_id = '" & Session("pid") & "'"

        dtcontact = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), sSQL)

        gridcontact.DataSource = dtcontact
        gridcontact.DataBind()
    End Sub

    ''' <summary>
    ''' Does the same for project members: chk is 1 and project_task_user_id is filled only for
    ''' users already assigned to this task.
    ''' </summary>
    Private Sub fp_FillGridproj()
        Dim dtproj As New DataTable
        Dim sSQL As String = ""

        sSQL = "SELECT project_task_user.project_task_user_id,user_table.user_id,user_table.clc_user_name,project_member.member_role, " &
            "CASE WHEN project_task_user.project_task_user_id IS NULL THEN 0 ELSE 1 END As chk " &
            "FROM user_table INNER JOIN project_member ON user_table.user_id = project_member.user_id " &
            "LEFT OUTER JOIN project_task_user ON user_table.user_id =project_task_user.user_id " &
            "AND task_id = '" & Replace(CStr(Me.ViewState("Task_Id")), "'", "''") & "' " &
            "WHERE project_id = '" & Session("pid") & "'"

        dtproj = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), sSQL)

        gridprojectteam.DataSource = dtproj
        gridprojectteam.DataBind()
    End Sub

    ''' <summary>
    ''' The TE subquery totals time_expense per task. It sums hours and totals and takes the
    ''' earliest and latest slip_date as the actual start and end. The date variances are
    ''' DATEDIFF(dd, budget, actual): a budget start of 1 Mar and a first slip on 4 Mar give 3.
    ''' </summary>
    Private Sub fp_FillControls()
        Dim sSQL As String = "SELECT project_task.task,project.project_id," &
            "project.project_number,project.project_name,project_task.status," &
            "project_phase.phase_name,project_task_type.description," &
            "project_task.budget_start_date,project_task.budget_complete_date," &
            "project_task.budget_amount,project_task.budget_hours," &
            "LSD As clc_actual_start_date, " &
            "HSD As clc_actual_complete_date, " &
            "a_hrs As clc_actual_hours,  " &
            "CASE WHEN project_task.budget_start_date IS NULL OR LSD IS NULL THEN '' ELSE  Datediff (dd,  project_task.budget_start_date, LSD) END as clc_variance_start_date,   " &
            "CASE WHEN project_task.budget_complete_date IS NULL OR HSD IS NULL THEN '' ELSE  Datediff (dd,  project_task.budget_complete_date, HSD) END as clc_variance_complete_date, " &
            "a_amt As clc_actual_amount, " &
            "project_task.clc_variance_hours,project_task.clc_variance_amount," &
            "project_task.clc_percent_complete_actual,project_task.percent_complete_estimated,project_task.task_comment, project_task.parent_id " &
            "from project_task  " &
            "LEFT JOIN project ON project_task.project_id=project.project_id " &
            "LEFT JOIN project_phase ON project_task.phase_id=project_phase.project_phase_id " &
            "LEFT JOIN project_task_type ON project_task.project_task_type_id=project_task_type.project_task_type_id " &
            "LEFT JOIN (SELECT task_id, SUM(ISNULL(hours, 0)) As a_hrs, SUM(ISNULL(total, 0)) As a_amt, MIN(slip_date) As LSD, MAX(slip_date) As HSD " &
            "FROM time_expense GROUP BY task_id) TE ON  project_task.project_task_id = TE.task_id " &
            " where project_task.project_task_id='" & Replace(CStr(Me.ViewState("Task_Id")), "'", "''") & "';"

        'Get date info for this item

        Dim tableDetails As New SQLNative
        Dim datareaderDetails As SqlClient.SqlDataReader
        datareaderDetails = tableDetails.ExecuteSqlReader(sSQL)

        ' When no task row is found, every control keeps its default and the reader is still
        ' closed below.
        If datareaderDetails.HasRows Then

            datareaderDetails.Read()

            Me.ViewState("Task_Parent_Id") = datareaderDetails.Item("parent_id").ToString

            'Get task
            txtTask.Text = datareaderDetails.Item("task").ToString
            'Get project
            txtProject.Text = datareaderDetails.Item("project_number").ToString & ": " & datareaderDetails.Item("project_name").ToString
            'Get status
            lblStatus.Text = datareaderDetails.Item("status").ToString
            'Get phase
            txtPhase.Text = datareaderDetails.Item("phase_name").ToString
            ' Each date below is shown only if its text parses as a date, and .Date drops the time
            ' part. Null dates become an empty string.
            txttype.Text = datareaderDetails.Item("description").ToString
            'Get Start Date
            txtstart.Text = If(IsDate(datareaderDetails.Item("budget_start_date").ToString), CDate(datareaderDetails.Item("budget_start_date").ToString).Date, String.Empty)
            'Get End Date
            txtend.Text = If(IsDate(datareaderDetails.Item("budget_complete_date").ToString), CDate(datareaderDetails.Item("budget_complete_date").ToString).Date, String.Empty)
            'Get Amount
            txtamount.Text = datareaderDetails.Item("budget_amount").ToString
            'Get Hrs
            txthrs.Text = If((IsDBNull(datareaderDetails.Item("budget_hours")) Or datareaderDetails.Item("budget_hours").ToString = String.Empty), String.Empty, FormatNumber(CDec(datareaderDetails.Item("budget_hours")), 2).ToString)
            'Get Actual Start date
            txtactstart.Text = If(IsDate(datareaderDetails.Item("clc_actual_start_date").ToString), CDate(datareaderDetails.Item("clc_actual_start_date").ToString).Date, String.Empty)
            ' The hidden field always holds the latest slip date. The visible actual end box is
            ' filled only for Completed tasks.
            hdnActualEndDate.Value = If(IsDate(datareaderDetails.Item("clc_actual_complete_date").ToString), CDate(datareaderDetails.Item("clc_actual_complete_date").ToString).Date, String.Empty)
            'Get Actual End date
            If lblStatus.Text = "Completed" Then
                ' The actual end date is shown only while the task status is Completed.
                txtactend.Text = If(IsDate(datareaderDetails.Item("clc_actual_complete_date").ToString), CDate(datareaderDetails.Item("clc_actual_complete_date").ToString).Date, String.Empty)
            End If
            'Get Actual hours
            txtacthrs.Text = If((IsDBNull(datareaderDetails.Item("clc_actual_hours")) Or datareaderDetails.Item("clc_actual_hours").ToString = String.Empty), String.Empty, FormatNumber(CDec(datareaderDetails.Item("clc_actual_hours")), 2).ToString)
            'get actual amount
            txtactamt.Text = datareaderDetails.Item("clc_actual_amount").ToString
            'Get Variance start date
            txtvstrat.Text = datareaderDetails.Item("clc_variance_start_date").ToString
            ' The end-date variance is kept hidden in the same way and shown only for Completed
            ' tasks.
            hdnVarianceEndDate.Value = datareaderDetails.Item("clc_variance_complete_date").ToString
            'Get Variance end date
            If lblStatus.Text = "Completed" Then
                txtvsend.Text = datareaderDetails.Item("clc_variance_complete_date").ToString
            End If
            'Get variance hours
            If IsNumeric(txtacthrs.Text) AndAlso IsNumeric(txthrs.Text) Then
                ' Hours variance is budget minus actual, the reverse of the date variance. For
                ' example, 40.00 budgeted and 32.50 worked gives 7.5.
                txtvhrs.Text = CDbl(txthrs.Text) - CDbl(txtacthrs.Text)
            Else
                ' With no slips the actual hours box is empty, so the variance shows the budget
                ' text as it is.
                txtvhrs.Text = txthrs.Text
            End If
            'Get variance amount
            If IsNumeric(txtactamt.Text) AndAlso IsNumeric(txtamount.Text) Then
                ' Amount variance is also budget minus actual. For example, 1000 budgeted and 250
                ' spent gives 750.
                txtvamt.Text = CDbl(txtamount.Text) - CDbl(txtactamt.Text)
            Else
                ' When the budget amount is not numeric, the variance box is left unchanged.
                If IsNumeric(txtamount.Text) Then
                    txtvamt.Text = txtamount.Text
                End If
            End If

            'Get percent of complete actual
            If datareaderDetails.Item("clc_percent_complete_actual").ToString & "" = "" OrElse Not IsNumeric(datareaderDetails.Item("clc_percent_complete_actual")) Then
            Else
                ' Percentages are stored as fractions and shown multiplied by 100, so 0.25
                ' displays as "25 %". btdone_Click strips the sign and divides again.
                txtactual.Text = CDbl(datareaderDetails.Item("clc_percent_complete_actual")) * 100
                txtactual.Text &= " %"
            End If
            'Get Percent of complete plan
            If datareaderDetails.Item("percent_complete_estimated").ToString & "" = "" OrElse Not IsNumeric(datareaderDetails.Item("percent_complete_estimated")) Then
            Else
                txtestimated.Text = CDbl(datareaderDetails.Item("percent_complete_estimated")) * 100
                txtestimated.Text &= " %"
            End If
            'Get Description
            txtdescription.Text = datareaderDetails.Item("task_comment").ToString

        End If
        ' The reader is closed on both paths, whether or not a row was found.
        datareaderDetails.Close()
    End Sub

    ''' <summary>
    ''' Copies the edited fields into a project_task and saves it. Then it recalculates the phase,
    ''' syncs the contact and team assignments with the grids, updates the task status and closes
    ''' the popup.
    ''' </summary>
    Protected Sub btdone_Click(sender As Object, e As EventArgs) Handles btdone.Click
        Dim projecttask As New project_task
        Dim sPercent As String


        If txtTask.Text <> "" Then
            projecttask.task = txtTask.Text
        End If
        ' A blank date box leaves the budget date property unset. If the text does not parse,
        ' TryParse returns DateTime.MinValue, and VB writes that back through the ByRef property.
        If Not String.IsNullOrEmpty(txtstart.Text.Trim()) Then
            DateTime.TryParse(txtstart.Text, projecttask.budget_start_date)
        End If

        If Not String.IsNullOrEmpty(txtend.Text.Trim()) Then
            DateTime.TryParse(txtend.Text.Trim(), projecttask.budget_complete_date)
        End If

        ' A non-numeric or blank hours or amount box is saved as 0.
        If IsNumeric(txthrs.Text) Then
            projecttask.budget_hours = txthrs.Text
        Else
            projecttask.budget_hours = 0
        End If

        If IsNumeric(txtamount.Text) Then
            projecttask.budget_amount = txtamount.Text
        Else
            projecttask.budget_amount = 0
        End If
        ' Removes the " %" added at load time, so "25 %" becomes 0.25 below. Non-numeric text
        ' leaves the estimate unset.
        sPercent = txtestimated.Text
        sPercent = sPercent.Replace("%", "")
        sPercent = sPercent.Trim

        If IsNumeric(sPercent) Then
            projecttask.percent_complete_estimated = sPercent / 100
        End If
        'chk for status change 
        If hdnlabelChgd.Value Then
            Dim objEvent = New clsEvents
            projecttask.status = hdnStatus.Value
            If projecttask.status = "Completed" Then
                ' Completing a task records the current user and today's date. Any other status
                ' clears both.
                projecttask.completed_by_id = Guid.Parse(Session("gs_user_id"))
                objEvent.progress_done_date = Today
            Else
                projecttask.completed_by_id = Nothing
                objEvent.progress_done_date = Nothing
            End If
            ' An empty result means the task has no linked event, and the progress update below is
            ' skipped.
            Dim strevent As String = objEvent.GetEventIdFromTaskId(Me.ViewState("Task_Id"))

            If strevent <> String.Empty Then
                objEvent.MarkProgressDone(strevent)
            End If

        End If
        projecttask.task_comment = txtdescription.Text

        projecttask.Update_project_task(Guid.Parse(Me.ViewState("Task_Id")))
        ' The task is saved before these phase recalculations so that they see the new values.
        If hdnPhaseId.Value <> "" Then project_phase.fp_CalcProgress(hdnPhaseId.Value) ' Update the phase % complete
        If hdnPhaseId.Value <> "" Then project_task.fp_RecalcTasks(hdnPhaseId.Value.Trim)

        Dim blncheck As Boolean
        Dim objtaskcontact As project_task_contact
        ' For each contact row, CheckRecExistance is compared with the checkbox. A ticked row with
        ' no link inserts a new link, and an unticked row with a link deletes it by the id bound
        ' into hdnPTCId.
        For Each gridrow As GridViewRow In gridcontact.Rows
            Dim chk As CheckBox = DirectCast(gridrow.FindControl("chkAssign"), CheckBox)
            objtaskcontact = New project_task_contact
            blncheck = objtaskcontact.CheckRecExistance(Me.ViewState("Task_Id"), (DirectCast(gridrow.FindControl("lblContact_id"), Label)).Text)
            If chk.Checked <> blncheck Then
                If chk.Checked Then
                    With objtaskcontact
                        .project_task_contact_id = Guid.NewGuid
                        .contact_id = Guid.Parse(DirectCast(gridrow.FindControl("lblContact_id"), Label).Text)
                        .task_id = Guid.Parse(CStr(Me.ViewState("Task_Id")))
                        .ol_client_id = 1
                        .Insert_project_task_contact()
                    End With
                Else
                    objtaskcontact.Delete_project_task_contact(Guid.Parse((DirectCast(gridrow.FindControl("hdnPTCId"), HiddenField)).Value))
                End If

            End If
        Next
        Dim objtaskuser As project_task_user
        ' An insert happens only when CheckRecExistance returns True for a ticked row. A delete
        ' happens only when it returns False for an unticked row, using the id bound into
        ' lblproject_task_user_id.
        For Each gridrow As GridViewRow In gridprojectteam.Rows
            Dim chk As CheckBox = DirectCast(gridrow.FindControl("chkprjAssign"), CheckBox)
            objtaskuser = New project_task_user
            If chk.Checked Then
                blncheck = objtaskuser.CheckRecExistance(Guid.Parse(Me.ViewState("Task_Id")), Guid.Parse((DirectCast(gridrow.FindControl("lbluser_id"), Label)).Text))
                If blncheck Then
                    With objtaskuser
                        .project_task_user_id = Guid.NewGuid
                        .user_id = Guid.Parse(DirectCast(gridrow.FindControl("lbluser_id"), Label).Text)
                        .task_id = Guid.Parse(CStr(Me.ViewState("Task_Id")))
                        .ol_client_id = 1
                        .Insert_project_task_user()
                    End With
                End If
            Else
                If Not objtaskuser.CheckRecExistance(Guid.Parse(Me.ViewState("Task_Id")), Guid.Parse((DirectCast(gridrow.FindControl("lbluser_id"), Label)).Text)) Then
                    objtaskuser.Delete_project_task_user(Guid.Parse((DirectCast(gridrow.FindControl("lblproject_task_user_id"), Label)).Text))
                End If
            End If

        Next
        ' The status update runs last, after the task fields and assignments have been written.
        projecttask.UpdateTaskStatus(Me.ViewState("Task_Id").ToString)
        ' Closes the popup and calls refreshPage('Tasks') on the window that opened it, so that
        ' opener must define refreshPage.
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "closeme", "window.close();window.opener.window.refreshPage('Tasks');", True)
    End Sub

    ''' <summary>
    ''' Builds an all-day "To Do" event for the task and adds the ticked team members and contacts
    ''' as attendees. It then shows the link to the event. Any exception only shows an alert.
    ''' </summary>
    Sub fp_SaveToDo()
        Try
            Dim ControlEvents As New clsEvents

            Dim sMaxEventId As String = mdlData.gf_ExecuteQueryScalar("Select MAX(event_id) from event", clsEvents.Connection)
            ' The new event id is the highest existing id plus one, or 1 when the table is empty.
            ' For example, a maximum of 41 gives 42.
            ControlEvents.Event_id = If(sMaxEventId <> String.Empty, CInt(sMaxEventId) + 1, 1)

            ControlEvents.ProjectID = Guid.Parse(Session("pid"))
            ControlEvents.ProjectName = Session("pname").ToString
            ControlEvents.Event_Title = txtTask.Text
            ControlEvents.EventType = "To Do"
            ' The event type id is looked up by the name 'To Do'. If no such row exists,
            ' Guid.Parse throws and the catch shows the alert.
            ControlEvents.Event_Type_ID = Guid.Parse(mdlData.gf_ExecuteQueryScalar("select event_type_id from event_type where name='To Do'", clsEvents.Connection))
            ControlEvents.task_id = Guid.Parse(Me.ViewState("Task_Id").ToString)
            ControlEvents.clc_eventstatus = lblStatus.Text
            ' A blank or invalid start date is replaced by today, and that date is also written
            ' back into the textbox.
            If Not IsDate(txtstart.Text) Then txtstart.Text = Today
            ControlEvents.EventDate = AOCulture.gf_ConvertToSystemDate(txtstart.Text)
            ControlEvents.StartDate = Nothing
            ControlEvents.EndDate = Nothing
            ControlEvents.EventStartTime = "12:00 AM"
            ControlEvents.EventEndTime = "12:00 AM"
            ControlEvents.create_date = CDate(txtstart.Text)
            ControlEvents.IsEventRepeating = True
            ControlEvents.clc_flag_outlook = 1
            ControlEvents.ol_client_id = 1
            ControlEvents.duration = 24
            ControlEvents.EventAllDay = True
            ControlEvents.created_by_id = Guid.Parse(Session("gs_user_id").ToString)
            ' The event is saved before any attendee rows are inserted, so they can refer to its
            ' Event_id.
            ControlEvents.SaveRecord("", "")

            Dim i, c As Object

            ' Reads the ListofUserID built by IsProjectTeamAssigned earlier in this request. Team
            ' members are inserted with "Team", and contacts below with an empty string.
            For Each i In Me.ListofUserID
                Dim eventAttendee As New clsEvent_Attendees
                With eventAttendee
                    .Event_id_Attendee = ControlEvents.Event_id                 ''Identify event id from 'event' table.
                    .user_id_Attendee = DirectCast(i, DictionaryEntry).Key
                    .clc_user_name_Attendee = DirectCast(i, DictionaryEntry).Value
                    .Insert_AssignProjectContactstoAsAttendee("Team")
                End With
            Next

            For Each c In Me.ListofContactID
                Dim eventAttendee As New clsEvent_Attendees
                With eventAttendee
                    .Event_id_Attendee = ControlEvents.Event_id                 ''Identify event id from 'event' table.
                    .contact_id_Attendee = DirectCast(c, DictionaryEntry).Key
                    .clc_user_name_Attendee = DirectCast(c, DictionaryEntry).Value
                    .Insert_AssignProjectContactstoAsAttendee("")
                End With
            Next
            fp_MakeVisibleTODO(ControlEvents.Event_id)
        Catch ex As Exception
            Alert.Show("The To Do could not be created.")
        End Try

    End Sub

    Function fp_MakeVisibleTODO(ByVal todo_id As Integer)
        hdnEventTOIDexits.Value = "true"
        hdnEventTODOID.Value = todo_id
        chkbox.Checked = True
        lnkViewToDo.Visible = True
        lnkViewToDo.Attributes.Add("target", "_blank")
        lnkViewToDo.Attributes.Add("href", "../Cal/CalendarDetailView.aspx?SelectedTab=EventDetails&pEventID=" & todo_id & "&Page=TaskDetailView")
    End Function

    ''' <summary>
    ''' Runs the given scalar query on the events connection and returns its text result.
    ''' </summary>
    Function fp_GetUserName(ByVal sSql As String) As String
        Return mdlData.gf_ExecuteQueryScalar(sSql, clsEvents.Connection)
    End Function

    Protected Sub cmd_delete_Click(sender As Object, e As ImageClickEventArgs) Handles cmd_delete.Click
        fp_deleteTask()
    End Sub

    ''' <summary>
    ''' A task that any time_expense slip refers to is refused with an alert. Otherwise the task is
    ''' deleted, its phase is recalculated and the popup closes.
    ''' </summary>
    Sub fp_deleteTask()
        Dim projecttask = New project_task
        Dim sSql As String = "SELECT COUNT(*) FROM time_expense WHERE task_id = '" & Me.ViewState("Task_Id").ToString.Replace("'", "''") & "'"
        sSql = mdlData.gf_ExecuteQueryScalar(sSql, CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        ' COUNT(*) comes back as text, so any value other than "0" blocks the delete.
        If Not sSql = "0" Then
            Response.Write("<script language='javascript'> { alert('This Task cannot be deleted as it is already in use by slips for this project.') } </script>")
        Else
            ' The phase's budget hours and progress are recalculated only when the delete reports
            ' success and a phase id is present.
            Dim isthere = projecttask.Delete_project_task(Guid.Parse(Me.ViewState("Task_Id")))
            If isthere = True Then
                If Not String.Concat(hdnPhaseId.Value, "") = "" Then
                    project_phase.gf_SetPhaseTaskBudHours(Guid.Parse(hdnPhaseId.Value))
                    project_phase.fp_CalcProgress(hdnPhaseId.Value)
                End If

                Response.Write("<script language='javascript'> { alert('Record Deleted Successfully') } </script>")
            End If
            ' Once the slip check passes, the popup closes whether or not the delete succeeded.
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "closeme", "window.close();window.opener.window.refreshPage('Tasks');", True)
        End If

    End Sub



    Protected Sub lnkdelete_Click(sender As Object, e As EventArgs) Handles lnkdelete.Click
        fp_deleteTask()
    End Sub

    ''' <summary>
    ''' Runs after all event handlers and restores the display formats removed in Page_Load. Amounts
    ''' and dates are formatted for rendering only.
    ''' </summary>
    Private Sub Page_PreRender(sender As Object, e As System.EventArgs) Handles Me.PreRender
        AOCulture.gf_ApplyFormat(AOCulture.Format.Amount, txtamount, txtactamt, txtvamt)
        AOCulture.gf_ApplyFormat(AOCulture.Format.ShortDate, hdnActualEndDate, txtstart, txtend, txtactstart, txtactend, txtactend)
    End Sub

    Protected Sub lnkToDo_Click(sender As Object, e As EventArgs) Handles lnkToDo.Click
        ' At least one ticked team member is required. Ticked contacts alone cannot create a To
        ' Do.
        If IsProjectTeamAssigned() = True Then
            fp_SaveToDo()
        Else
            Alert.Show("You need to make someone responsible for this task before a To Do can be created.")
        End If
    End Sub
    ''' <summary>
    ''' Reads the ticked rows of both grids into ListofContactID and ListofUserID as a side effect.
    ''' fp_SaveToDo needs that, so this must run first in the same request. The result reflects only
    ''' the team grid.
    ''' </summary>
    Function IsProjectTeamAssigned() As Boolean

        For Each gridrow As GridViewRow In gridcontact.Rows
            Dim chk As CheckBox = DirectCast(gridrow.FindControl("chkAssign"), CheckBox)
            If chk.Checked Then

                ListofContactID.Add(DirectCast(gridrow.FindControl("lblContact_id"), Label).Text, DirectCast(gridrow.FindControl("lblContact"), Label).Text)
            End If
        Next

        For Each gridrow As GridViewRow In gridprojectteam.Rows
            Dim chk As CheckBox = DirectCast(gridrow.FindControl("chkprjAssign"), CheckBox)
            If chk.Checked Then
                flag_assignedUser = True
                ListofUserID.Add(DirectCast(gridrow.FindControl("lbluser_id"), Label).Text, DirectCast(gridrow.FindControl("lblemployee"), Label).Text)
            End If
        Next
        Return flag_assignedUser
    End Function
    Function fp_IsToDoExists() As Boolean
        Dim ControlEvents As New clsEvents
        ' Stores the linked event id, or an empty string if none exists, in hdnEventTODOID.
        ' Page_Load and fp_deleteToDO rely on that field.
        hdnEventTODOID.Value = ControlEvents.GetEventIdFromTaskId(Me.ViewState("Task_Id"))
        If hdnEventTODOID.Value = String.Empty Then Return False Else Return True
    End Function
    ''' <summary>
    ''' Ticking creates the To Do, and unticking deletes it. When no team member is ticked, the box
    ''' is cleared again and an alert is shown.
    ''' </summary>
    Protected Sub chkbox_CheckedChanged(sender As Object, e As EventArgs) Handles chkbox.CheckedChanged
        If chkbox.Checked Then
            If IsProjectTeamAssigned() = True Then
                fp_SaveToDo()
            Else
                chkbox.Checked = False
                Alert.Show("You need to make someone responsible for this task before a To Do can be created.")
            End If
        Else
            fp_deleteToDO()
        End If

    End Sub

    Protected Sub btnDelToDo_Click(sender As Object, e As EventArgs) Handles btnDelToDo.Click
        fp_deleteToDO()
    End Sub

    ''' <summary>
    ''' Deletes the event whose id is in hdnEventTODOID. It then resets the checkbox, link and
    ''' hidden fields so the page shows that no To Do exists.
    ''' </summary>
    Sub fp_deleteToDO()

        Dim ControlEvents As New clsEvents
        ControlEvents.DeleteEntry(hdnEventTODOID.Value)
        chkbox.Checked = False
        lnkViewToDo.Visible = False
        hdnEventTODOID.Value = ""
        hdnEventTOIDexits.Value = "false"

    End Sub
End Class
