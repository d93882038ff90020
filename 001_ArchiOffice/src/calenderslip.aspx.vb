' Turns a calendar event into time slips: the page takes a project id, an event id and an optional
' flag, and when the flag is true it fills a team-member picker from that project's members. On
' save, fp_CreateSlip builds one Time_Expense per assignee from the event row, the chosen phase
' and job code and the user's cost rate, then saves each. Assignees are either the single picked
' team member or every attendee of the event. Any exception stops the loop and sets slip_failed,
' which fp_saverecord reads to decide between showing an alert and closing the window.
Imports System.Data.SqlClient
Public Class calenderslip
    Inherits System.Web.UI.Page
    Dim ls_sql As String = ""
    ''' <summary>
    ''' Set only in fp_CreateSlip's outer Catch and read right after by fp_saverecord in the same
    ''' request.
    ''' </summary>
    Dim slip_failed As Boolean = False

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' A session ID that does not match the stored one ends the response here, so nothing below
        ' runs for an expired or logged-out user.
        If Not Session("ID") = Session.SessionID Then 'Timed Out or Logged out, Shutdown.
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        JS.RegisterHiddenField("hdnFlavor", gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        If Not Page.IsPostBack Then
            Dim arguments As String = Request.Params("arguments")
            ' Expects "projectId,eventId" with an optional third value; the event id is kept in
            ' ViewState because fp_CreateSlip runs on a later postback.
            Dim _arguments() = arguments.Split(",")
            Dim projID As String = _arguments(0)
            Me.ViewState("event_id") = _arguments(1)
            If _arguments.Length = 3 Then
                ' The third value is converted to Boolean, so "True" shows the team-member picker
                ' and "False" leaves the attendee path in use.
                If _arguments(2) = True Then
                    Label3.Text = "Please select a Team Member, Project Phase, and Code to be used on the Time Sheet"
                    lblTM.Style.Add("display", "block")
                    ddTeamMembers.Style.Add("display", "block")
                    Dim ls_sql As String = "SELECT contact.contact_name, project_member.user_id "
                    ls_sql = ls_sql & "FROM project_member, [user_table] u, contact "
                    ls_sql = ls_sql & "WHERE project_member.project_id = '" & projID.Replace("'", "''") & "' "
                    ls_sql = ls_sql & "AND u.user_id = project_member.user_id "
                    ls_sql = ls_sql & "AND contact.contact_id = u.contact_id "
                    ls_sql = ls_sql & "ORDER BY contact.contact_name ASC"
                    ddTeamMembers.DataSource = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), ls_sql)
                    ddTeamMembers.DataValueField = "user_id"
                    ddTeamMembers.DataTextField = "contact_name"
                    ddTeamMembers.DataBind()
                End If
            End If
            ' Stored in a hidden field so the client page can use the project id after the first
            ' request.
            Hidden_Project_id.Value = projID

        End If
    End Sub
    Private Sub calenderslip_PreRender(sender As Object, e As System.EventArgs) Handles Me.PreRender
    End Sub
    'Close
    Private Sub fp_Close()
        ' The script runs when the postback response loads, closing the popup window.
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(calenderslip), "Alert Message", "<script language=Javascript> window.close(); </script>")
    End Sub

    '- save button
    Protected Sub LnkOk_Click(sender As Object, e As System.EventArgs) Handles LnkOk.Click
        fp_saverecord()
    End Sub
    'Ok Button
    Protected Sub cmdOk_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles cmdOk.Click
        fp_saverecord()
    End Sub

    'Cancel Button
    Protected Sub cmdClose_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        fp_Close()
    End Sub
    Protected Sub lnkClose_Click(sender As Object, e As System.EventArgs) Handles lnkClose.Click
        fp_Close()
    End Sub

    ''' <summary>
    ''' The window stays open with a message when slip creation failed inside fp_CreateSlip.
    ''' </summary>
    Private Sub fp_saverecord()
        fp_CreateSlip()
        If slip_failed Then
            ' Registered instead of the close script, so the window stays open after a failure.
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(calenderslip), "Save Failed", "<script language=Javascript> alert('The time slips could not all be created.'); </script>")
        Else
            fp_Close()
        End If
    End Sub
    Public Sub fp_CreateSlip()
        Try
            ' Declared once outside the loop and cleared at the start of each slip.
            Dim error_found As Boolean
            Dim rsEvent As DataTable
            Dim dtAssignee As DataTable
            ' The display style set in Page_Load must still be present on the postback; it is what
            ' selects one picked member over all event attendees.
            If ddTeamMembers.Style.Item("display").ToLower = "block" Then
                dtAssignee = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), "select user_id, clc_user_name from user_table where user_id='" & ddTeamMembers.SelectedValue.Replace("'", "''") & "';")
            Else
                ' Only attendees with a user id become slips; a non-numeric event id makes CLng
                ' throw, which lands in the outer Catch.
                dtAssignee = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), "SELECT event_attendee.user_id, user_table.clc_user_name FROM event_attendee INNER JOIN user_table ON event_attendee.user_id = user_table.user_id WHERE (event_attendee.user_id IS NOT NULL) AND event_id = " & CLng(ViewState("event_id")) & ";")
            End If
            ' The loop reads row 0 each time; if the event has no row, the first iteration throws
            ' and no slip is created.
            rsEvent = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), "select * from event where event_id=" & CLng(Me.ViewState("event_id")) & "")

            Dim timeExp As Time_Expense
            Dim paramList As ArrayList
            ' One slip per assignee row; if a later iteration throws, the slips for earlier rows
            ' have already gone through CreateUpdateTimeExpense.
            For Each newUser As Object In dtAssignee.Rows

                timeExp = New Time_Expense
                ' Cleared per slip so one user's missing data does not mark the next user's slip
                ' incomplete.
                error_found = False
                ' Collects the names of the properties assigned on this slip; it is handed to
                ' timeExp.ParamList just before the save.
                paramList = New ArrayList
                timeExp.time_expense_id = Guid.NewGuid
                paramList.Add("time_expense_id")
                timeExp.ol_client_id = 1
                paramList.Add("ol_client_id")
                ' Appending "" turns a DBNull date into an empty string, so a missing date flags
                ' the slip instead of throwing in CDate.
                If rsEvent(0).Item("event_date") & "" <> "" Then
                    timeExp.slip_date = CDate(rsEvent(0).Item("event_date")).Date
                    paramList.Add("slip_date")
                Else
                    error_found = True
                End If

                If Not IsDBNull(rsEvent(0).Item("project_id")) Then
                    timeExp.project_id = rsEvent(0).Item("project_id")
                    paramList.Add("project_id")
                Else
                    error_found = True
                End If

                If txt_jobcode.Text <> "" Then
                    If Hidden_jobcode.Value <> "" Then
                        ' A value containing "|." keeps only the part before the first "|", e.g.
                        ' "G|.name" parses "G"; an empty hidden value leaves the job code unset
                        ' without flagging an error.
                        timeExp.job_code_id = Guid.Parse(IIf(Hidden_jobcode.Value.Contains("|."), Hidden_jobcode.Value.Split("|")(0), Hidden_jobcode.Value))
                        paramList.Add("job_code_id")
                    End If
                Else
                    error_found = True
                End If

                If txt_projectphase.Text <> "" Then
                    If Hidden_projectphase.Value <> "" Then
                        ' Same parsing as the job code; the slip is flagged only when the phase
                        ' text box is empty.
                        timeExp.phase_id = Guid.Parse(IIf(Hidden_projectphase.Value.Contains("|."), Hidden_projectphase.Value.Split("|")(0), Hidden_projectphase.Value))
                        paramList.Add("phase_id")
                    End If
                Else
                    error_found = True
                End If

                timeExp.user_id = newUser("user_id")
                paramList.Add("user_id")
                timeExp.slip_type_id = 1
                paramList.Add("slip_type_id")
                ' Both a null and a zero duration mark the slip incomplete, and in either case no
                ' hours are set.
                If rsEvent(0).Item("duration") & "" <> "" AndAlso rsEvent(0).Item("duration") <> 0 Then
                    timeExp.hours = (rsEvent(0).Item("duration"))
                    paramList.Add("hours")
                Else
                    error_found = True
                End If

                Try
                    ' The event's date is joined to the time of day from start_time and end_time
                    ' and parsed again. If either conversion fails, the Catch skips the rest of
                    ' this block silently, and the slip is not flagged.
                    timeExp.start_time = CDate(CDate(rsEvent(0).Item("event_date")).Date & " " & CDate(rsEvent(0).Item("start_time")))
                    paramList.Add("start_time")
                    timeExp.end_time = CDate(CDate(rsEvent(0).Item("event_date")).Date & " " & CDate(rsEvent(0).Item("end_time")))
                    paramList.Add("end_time")
                Catch ex As Exception
                End Try
                timeExp.rate_type_id = 1
                paramList.Add("rate_type_id")
                timeExp.charge_status_id = 1
                paramList.Add("charge_status_id")
                timeExp.description = rsEvent(0).Item("description") & ""
                paramList.Add("description")
                timeExp.flag_reimbursable = False
                paramList.Add("flag_reimbursable")
                timeExp.create_date = Today
                paramList.Add("create_date")
                timeExp.modify_date = Today
                paramList.Add("modify_date")
                Dim costRate As String = ""
                ' The cost rate is looked up for each user; an empty result saves a rate of 0 and
                ' marks the slip incomplete.
                costRate = gf_ExecuteQueryScalar("SELECT Cost_rate FROM User_Hr WHERE User_ID='" & newUser("user_id").ToString & "'", CType(Session("cnGlobal"), SqlConnection))
                paramList.Add("cost_rate")
                If costRate <> "" Then
                    timeExp.cost_rate = costRate
                    paramList.Add("cost_rate")
                Else
                    error_found = True
                    timeExp.cost_rate = 0
                    paramList.Add("cost_rate")
                End If
                ' Read before gf_SetJobCodeRate and SetTotals run, so these copy whatever total
                ' the object holds at this point.
                timeExp.clc_total = timeExp.total
                paramList.Add("clc_total")
                timeExp.clc_time_hours = timeExp.hours
                paramList.Add("clc_time_hours")
                timeExp.clc_time_total = timeExp.total
                paramList.Add("clc_time_total")
                timeExp.clc_display_phasename = txt_projectphase.Text
                paramList.Add("clc_display_phasename")
                timeExp.clc_display_jobcodename = txt_jobcode.Text
                paramList.Add("clc_display_jobcodename")
                timeExp.clc_display_user_name = newUser("clc_user_name")
                paramList.Add("clc_display_user_name")

                ' Job code rate and project info are applied only when the event has a project; a
                ' False from gf_setProjectInfo marks the slip incomplete.
                If Not IsDBNull(rsEvent(0).Item("project_id")) Then
                    Time1.gf_SetJobCodeRate(timeExp, paramList, True, False, False) 'Don't display default rate message
                    If TimeAndExpense.gf_setProjectInfo(rsEvent(0).Item("project_id").ToString, timeExp, paramList) = False Then
                        error_found = True
                    End If
                End If

                ' Apply taxes
                If TEDetail.ApplyTax(timeExp) Then
                    ' The tax fields are added to the list only when ApplyTax returns True.
                    paramList.Add("tax_method")
                    paramList.Add("tax1")
                    paramList.Add("tax2")
                    paramList.Add("flag_tax1")
                    paramList.Add("flag_tax2")
                End If

                ' Totals are computed after rates and taxes are set, so the total fields listed
                ' here reflect both.
                TEDetail.SetTotals(timeExp)
                paramList.Add("total")
                paramList.Add("total_with_tax")

                Session("IMAGE_PATH") = "../AO_Images/"
                ' A flagged slip is still saved; only its completion image marks it as incomplete.
                If error_found = True Then
                    timeExp.completion_image = Session("IMAGE_PATH") & "slip_incomplete.png"
                    paramList.Add("completion_image")
                Else
                    timeExp.completion_image = Session("IMAGE_PATH") & "slip_complete.png"
                    paramList.Add("completion_image")
                End If

                timeExp.ParamList = paramList
                timeExp.CreateUpdateTimeExpense(False, False)
            Next

        Catch ex As Exception
            ' Any failure, including a missing event row or a failed save, ends up here and makes
            ' fp_saverecord show the alert instead of closing.
            Trace.Write(ex.ToString)
            slip_failed = True
        End Try
    End Sub

    Protected Sub txt_projectphase_TextChanged(sender As Object, e As System.EventArgs) Handles txt_projectphase.TextChanged

    End Sub
End Class
