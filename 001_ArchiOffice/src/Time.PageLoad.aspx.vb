' Runs the time-entry page for one week of time slips (slip_type_id 1): it fills the employee
' list, fixes the week, lists the slips in a grid and resets the entry fields. On first load,
' Time1_Load stores the start-of-week setting before the employee list and week are set, because
' fp_SetTimeCardWeek passes ViewState("StartOfWeek") to fp_GetWeekStartDate. fp_GetWeekStartDate
' writes ViewState("TEWeek"), which fp_FillTE_grid reads to bound its query.
' Session("TEWeekBegin") keeps the shown week's text between requests, and hidden fields carry the
' chosen user, project, phase and job code to the browser. gf_SetJobCodeRate is shared and works a
' bill rate out from the job code, project membership and the user's cost rate.
#Region " Imports "
Imports System.Drawing
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports clsTimeAndExpense
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.UI.HtmlControls
#End Region

Partial Public Class Time1
    Inherits System.Web.UI.Page

#Region " Time Load Events "
    ''' <summary>
    ''' Lists slips either for the seven days from ViewState("TEWeek") or, when pDayContext is
    ''' given, for that one day. An omitted Date here is Date.MinValue, which is what the "=
    ''' Nothing" test below detects.
    ''' </summary>
    Private Sub fp_FillTE_grid(Optional ByRef pDayContext As Date = Nothing)
        Dim dtblTimeExpense As DataTable
        Try
            ls_SQL = "SELECT  "
            ls_SQL += "time_expense.time_expense_id as time_expense_id,time_expense.modified_by_id,time_expense.phase_id,time_expense.project_id,time_expense.job_code_id,"
            ' Description joins task and text: task "Design" with text "Sketch" gives "Design /
            ' Sketch", and a null text gives just "Design"; with no task the raw text is used.
            ' Charge is 0 for a null, -1 or 0 charge_status_id and 1 otherwise.
            ls_SQL += "CONVERT(VARCHAR(10),Slip_Date,101) AS Slip_Date,Initials AS EmpName,p.project_name AS clc_project_name,p.project_number as clc_project_number,pp.phase_name as clc_display_phasename  , pjc.job_code_name  as job_code_name  ,case when LEN( pt.task)>0 then  pt.task + case when description is null then '' else ' / ' end +ISNULL( Description ,'') else Description  end as Description, Description as tedesc , task_id,pt.task as  clc_display_taskname, case when charge_status_id is  null or charge_status_id= -1 or charge_status_id= 0 then 0  else 1 end   AS Charge    ,Hours,"
            ls_SQL += "REPLACE(REPLACE (Completion_Image,'media:///','../AO_Images/'),'IMAGE_PATH','" & Session("IMAGE_PATH") & "') AS Completion_Image,Time_Expense.bill_rate,tax1,tax2  "
            ' The text ends at WHERE, so each branch below must add a condition; the user filter
            ' ends in "And" so the date condition completes it.
            ls_SQL += " ,Time_Expense.user_id,User_Table.initials,ISNULL(flag_use_tasks_for_time, 0) As FUTFT FROM Time_Expense  left JOIN User_Table ON Time_Expense.user_id = User_Table.user_id   left join project_phase pp on time_expense.phase_id=pp.project_phase_id    left join project_job_code pjc on time_expense.job_code_id=pjc.project_job_code_id    left join project_task pt on time_expense.task_id=pt.project_task_id   left JOIN project p on p.project_id=time_expense.project_id WHERE"

            ' The empty Guid is the blank item fp_FillEmployeeDD inserts for users with full
            ' rights; choosing it adds no user filter, so all employees are listed.
            Select Case ddEmployee.SelectedValue
                Case Guid.Empty.ToString
                Case Else
                    ls_SQL = ls_SQL & "  Time_Expense.user_id=@userId  And "
            End Select
            Dim weekFirstDay As Date
            ' If TEWeek is missing or unreadable, weekFirstDay stays Date.MinValue and the range
            ' starts there.
            Date.TryParse(Me.ViewState("TEWeek"), weekFirstDay)

            Dim cmCommand As SqlCommand = CType(Session("cnGlobal"), SqlConnection).CreateCommand
            ' The range is half-open: a week starting Sunday covers Sunday 00:00 up to, but not
            ' including, the next Sunday 00:00.
            cmCommand.Parameters.Add(New SqlParameter("@sDate", SqlDbType.DateTime)).Value = weekFirstDay
            cmCommand.Parameters.Add(New SqlParameter("@eDate", SqlDbType.DateTime)).Value = weekFirstDay.AddDays(7)
            ' The parameter is added in both cases; the text only refers to it when the employee
            ' filter was appended.
            cmCommand.Parameters.AddWithValue("@userId", ddEmployee.SelectedValue)
            ' Day mode converts slip_date to text with style 107 and back, dropping the time of
            ' day before comparing with the given day.
            If pDayContext = Nothing Then
                ls_SQL &= " Slip_Date  >= @sDate AND Slip_Date < @eDate "
            Else
                ls_SQL += " Convert(DateTime, Convert(varchar(50), slip_date, 107))= '" & gf_GetMeDate(CStr(pDayContext)) & "' "
            End If

            ls_SQL &= " and slip_type_id=1 "

            ' Without the view_all right, the list is limited to the logged-in user whatever the
            ' dropdown shows.
            If Security.gf_GetOneSecurity(Security.SecModules.TimeExpense, "view_all") = False Then
                ls_SQL = ls_SQL & " AND Time_Expense.user_id ='" & Session("gs_user_id").ToString & "' "

            End If


            ls_SQL = ls_SQL & "ORDER BY Time_Expense.Slip_Date,Time_Expense.create_date DESC;"

            cmCommand.CommandText = ls_SQL
            Dim daTimeExpense As New SqlDataAdapter(cmCommand)
            dtblTimeExpense = New DataTable
            daTimeExpense.Fill(dtblTimeExpense)
            Dim isEmptyTable As Boolean
            If Not dtblTimeExpense Is Nothing AndAlso dtblTimeExpense.Rows.Count = 0 Then
                Dim _newRow As DataRow = dtblTimeExpense.NewRow()
                _newRow("Charge") = 0
                dtblTimeExpense.Rows.InsertAt(_newRow, 0)
                isEmptyTable = True
            End If

            gridTE.DataSource = dtblTimeExpense
            gridTE.DataBind()

            If isEmptyTable Then
                gridTE.Rows(0).Visible = False
            End If


            Try
                ' If nothing is selected, SelectedItem is Nothing, the error is swallowed and the
                ' label keeps its old text.
                lbl_EmpNameAndWeekDay.Text = ddEmployee.SelectedItem.Text
            Catch ex As Exception
            Finally

            End Try



            ' The header date is the client's date unless the hidden value holds "Div" and not the
            ' MinValue marker; then the text before the first "*" is used.
            If HiddenContextDayDate.Value = "" OrElse HiddenContextDayDate.Value.Contains("#12:00:00 AM#") OrElse Not HiddenContextDayDate.Value.Contains("Div") Then
                txtSlipDateheader.Text = AOCulture.gf_ApplyDateFormat(Session("ClientDate").Date.ToString())
            Else
                txtSlipDateheader.Text = AOCulture.gf_ApplyDateFormat(Split(HiddenContextDayDate.Value, "*")(0))
            End If
            ' With only the placeholder row, the slip list in session is the single value '1';
            ' otherwise it is built from time_expense_id, and a non-empty slipsNavigationID takes
            ' its place.
            If dtblTimeExpense Is Nothing OrElse dtblTimeExpense.Rows.Count = 0 OrElse isEmptyTable Then
                Session("slipsid") = "'1'"
            Else
                If dtblTimeExpense.Rows.Count > 0 Then
                    Time_Expense.gf_SetSessionSlipsID(Me, dtblTimeExpense, "time_expense_id", False, Nothing, Nothing)
                    If Not String.IsNullOrEmpty(Session("slipsNavigationID").ToString()) Then
                        Session("slipsid") = Session("slipsNavigationID")
                    End If
                End If
            End If
        Catch ex As Exception
        Finally
            ' This runs even if the query failed. A sum over only null Hours (the placeholder) shows 0.00.
            If Not (dtblTimeExpense Is Nothing) Then
                Dim totalHours As Object = dtblTimeExpense.Compute("sum(Hours)", String.Empty)
                txttotaltime.Text = If(IsDBNull(totalHours), "0.00", totalHours.ToString())
                ' The table is released only after its hours total has been read.
                dtblTimeExpense.Dispose()
            Else
                txttotaltime.Text = "0.00"
            End If
        End Try
    End Sub

''' <summary>
''' A stored session ID that differs from the current one means an expired session: the expiry
''' message is written and Response.End stops the page. The Finally block still registers the hidden
''' fields.
''' </summary>
Private Sub Time1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    Try
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        ' These run only on the first request; the order matters because the week calculation
        ' reads ViewState("StartOfWeek").
        If Not IsPostBack Then
            ViewState("StartOfWeek") = fp_getStartOfWeek()
            fp_FillEmployeeDD()
            fp_SetTimeCardWeek(False, True, False)
            gridTE_HiddenuserID.Value = ddEmployee.SelectedValue
            lf_InitializeControls(True)
        End If
        ' Run Report conflict in block level security
        If Not Request.Form(postEventSourceID) Is Nothing AndAlso Request.Form(postEventSourceID).ToUpper() = "RUNREPORT" Then
            ' Runs the report when the form field named by postEventSourceID holds RUNREPORT in
            ' any letter case.
            RunReport()
        End If
        AOCulture.gf_AddDateFormatAndCurrencyInfo(Me)
        If Not IsPostBack Then
            AOCulture.gf_SaveUserPageView(Me, Security.SecModules.TimeExpense, "Time", "")
        End If
    Catch ex As Exception

    Finally
        ' The Finally block registers these fields on every request, even after an error.
        JS.RegisterHiddenField("hdnFlavour", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
    End Try
End Sub
    ''' <summary>
    ''' Fills the dropdown with the employees the current user may see, showing User_Logon and
    ''' keeping User_ID as the value.
    ''' </summary>
    Private Sub fp_FillEmployeeDD()
        Try
            Dim dt As New DataTable
            dt = TEDetail.gf_GetTEEmployees(Session("gs_user_id").ToString)
            ddEmployee.DataSource = dt
            ddEmployee.DataTextField = "User_Logon"
            ddEmployee.DataValueField = "User_ID"
            ddEmployee.DataBind()

            ' Lacking any one of the three rights selects the user's own row, the only one in the list. The -1 clears any
            ' selection made by DataBind.
            If Security.gf_GetOneSecurity(Security.SecModules.TimeExpense, "view_all") = False OrElse Security.gf_GetOneSecurity(Security.SecModules.TimeExpense, "view_hours_all") = False OrElse Security.gf_GetOneSecurity(Security.SecModules.TimeExpense, "edit_all") = False Then
                ddEmployee.SelectedIndex = -1
                ddEmployee.SelectedIndex = 0
            Else
                ddEmployee.SelectedIndex = -1
                ' Users with all three rights get a blank first item whose value is the empty
                ' Guid, which fp_FillTE_grid reads as all employees.
                ddEmployee.Items.Insert(0, New ListItem("", Guid.Empty.ToString))
            End If
            ' Whether an employee was chosen earlier in the session is passed on to cmdMe_Click.
            Dim selectedempisdifferent As Boolean = False
            If Not Session("TEselectedEmpID") Is Nothing Then
                selectedempisdifferent = True
            End If
            cmdMe_Click(Nothing, Nothing, selectedempisdifferent)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>Employee Select Changing is triggered and Date is reset to default value</summary>
    ''' <remarks>Date is reset to default value</remarks>
    Private Sub ddEmployee_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddEmployee.SelectedIndexChanged
        ' Clears the buffer state and reloads the current week for the new employee. Because
        ' fp_SetTimeCardWeek reads Session("TEWeekBegin") first, the week last shown is kept when
        ' that text parses.
        hdnBufferState.Value = 0
        fp_SetTimeCardWeek(False, True, True)
        gridTE_HiddenuserID.Value = ddEmployee.SelectedValue
        Session("TEselectedEmpID") = ddEmployee.SelectedValue
        lf_InitializeControls(True)
    End Sub

    ''' <summary>
    ''' Sets role and bill rate on obj and adds the names of the changed fields to ParamFieldList.
    ''' For a time slip, the rate falls back in turn through the job code rate, the member's
    ''' bill_rate, the user's cost_rate, the default cost_rate and finally 0. bill_rate is always
    ''' listed, and expense slips return right after the role step.
    ''' </summary>
    Public Shared Sub gf_SetJobCodeRate(ByRef obj As Time_Expense, ByRef ParamFieldList As ArrayList, _
                                      Optional ByVal isprojectchanged As Boolean = True, Optional ByVal isexpense As Boolean = False, Optional ByVal isjobcodechanged As Boolean = False)
        Dim roleresult As DataTable = Project_member.gf_GetMemberDetail(obj.user_id, obj.project_id)
        ' Role fields are copied only when the project changed or the slip is an expense, and only
        ' if the user is a member of the project.
        If ((isprojectchanged Or isexpense) AndAlso Not roleresult Is Nothing AndAlso roleresult.Rows.Count > 0) Then
            Dim _rolestr As String = roleresult(0).Item("role_id").ToString()
            Guid.TryParse(_rolestr, obj.role_id)
            ParamFieldList.Add("role_id")
            obj.employee_role = roleresult(0).Item("member_role").ToString()
            ParamFieldList.Add("employee_role")
        End If
        If obj.slip_type_id = 2 Then
            ParamFieldList.Add("bill_rate")
            Return
        End If
        If obj.job_code_id <> Guid.Empty Then

            Dim billrate As Decimal
            billrate = project_job_code.gf_GetBillRate(obj.job_code_id)
            ' A non-zero rate is kept unless the job code changed. A job code rate of -1 or 0
            ' counts as none: with job code rate 0 and member bill_rate "85", the rate becomes 85.
            If obj.bill_rate = 0 OrElse isjobcodechanged Then
                If billrate = -1 OrElse billrate = 0 Then
                    If Not roleresult Is Nothing AndAlso roleresult.Rows.Count > 0 Then
                        Dim _billrate As String = roleresult(0).Item("bill_rate")
                        Dim parsed As Boolean = Decimal.TryParse(_billrate, obj.bill_rate)
                        If Not parsed Then
                            obj.bill_rate = 0
                        End If
                    End If
                Else
                    obj.bill_rate = billrate
                End If
                If obj.bill_rate = 0 Then
                    Dim dtempcost As DataTable
                    Dim sql_str As String
                    sql_str = " SELECT user_hr.cost_rate, preferences_user_defaults.cost_rate as default_cost_rate " & _
                        "  FROM user_table as usertable, user_hr, preferences_user_defaults  " & _
                        " WHERE usertable.user_id = '" & obj.user_id.ToString & "'  " & _
                        " AND user_hr.user_hr_id = usertable.user_hr_id  " & _
                        "  AND preferences_user_defaults.ol_client_id = 1"

                    ' Reads the user's cost rate together with the defaults row whose ol_client_id
                    ' is 1.
                    dtempcost = TypeHelper.gf_GetDataTable(sql_str)

                    If Not dtempcost Is Nothing AndAlso dtempcost.Rows.Count > 0 Then
                        Dim _cost_rate As String = dtempcost(0).Item("cost_rate").ToString()
                        ' A null cost_rate becomes "" and fails to parse, so the default is tried:
                        ' null and "60" give 60. A cost_rate that parses to 0 stays 0, and the
                        ' default is not tried.
                        Dim parsed As Boolean = Decimal.TryParse(_cost_rate, obj.bill_rate)
                        If Not parsed Then ' check whether the value available in prefernce set
                            Dim _default_cost_rate As String = dtempcost(0).Item("default_cost_rate").ToString()
                            Dim parsed1 As Boolean = Decimal.TryParse(_default_cost_rate, obj.bill_rate)
                            If Not parsed1 Then
                                obj.bill_rate = 0
                            End If
                        End If
                    End If
                End If
            End If
        End If

        ParamFieldList.Add("bill_rate")
    End Sub

    ''' <summary>
    ''' Moves ViewState("TEWeek") back seven days (pAddWeek False, pIsCurrentWeek False) and
    ''' refreshes the selected date and the day view.
    ''' </summary>
    Protected Sub cmdPreviousWeek_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPreviousWeek.Click
        fp_SetTimeCardWeek(False, False, True)
        setSeletctedDate()

        cmdOneDay_Click(Nothing, Nothing)
    End Sub

#Region "Time Card Proc-level variables"

    ''' <summary>
    ''' DatePart "w" gives the day's 1-based position counted from pStartOfWeek. With a Sunday
    ''' start, a Wednesday gives 4, so day - 4 + 1 lands on the Sunday; DateSerial rolls a day of 0
    ''' or less back into the previous month. The same sum is applied to the client date for
    ''' StartOfWeekToday.
    ''' </summary>
    Private Function fp_GetWeekStartDate(ByVal pDate As Date, _
                                         Optional pStartOfWeek As Microsoft.VisualBasic.FirstDayOfWeek = Microsoft.VisualBasic.FirstDayOfWeek.Sunday) As Date
        Dim ld_Start As Date


        ld_Start = DateSerial(Year(pDate), Month(pDate), _
                    Day(pDate) - DatePart("w", pDate, pStartOfWeek, vbFirstJan1) + 1)
        Me.ViewState("TEWeek") = ld_Start
        Me.ViewState("StartOfWeekToday") = DateSerial(Year(Session("ClientDate")), Month(Session("ClientDate")), _
                    Day(Session("ClientDate")) - DatePart("w", Session("ClientDate"), pStartOfWeek, vbFirstJan1) + 1)


        Return ld_Start
    End Function

#End Region

#End Region
    ''' <summary>Initializes the Controls in the page</summary>
    Private Sub lf_InitializeControls(Optional ByVal loadpreviourecord As Boolean = False)
        ' Prepares the entry row for a new slip. When asked to, and the prefill preference is on,
        ' the header fields are copied from the user's last time slip. With the preference on but
        ' no reload, only the percent complete is refreshed and the method returns early. The
        ' Finally block clears description, task and hours on every path.
        Dim objTimeExp As Time_Expense
        Try
            HiddenTE_UpdateType.Value = "NEW"
            Hidden_TEID.Value = ""
            Hidden_modified_by_id.Value = ""
            objTimeExp = Nothing
            Dim projectstring As String
            If loadpreviourecord AndAlso TimeAndExpense.gf_GetUserPrefSetting(Me, Nothing, False).flag_prefilledTE Then
                'get One Time Expense for Selected user
                objTimeExp = Time_Expense.gf_GetUserLastTESlip(Guid.Parse(ddEmployee.SelectedValue), 1) 'Get the slips based on user_id and slip_type_id
                If Not objTimeExp Is Nothing Then
                    txtSlipDateheader.Text = AOCulture.gf_ApplyDateFormat(objTimeExp.slip_date.ToString)
                End If
            Else
                If TimeAndExpense.gf_GetUserPrefSetting(Me, Nothing, False).flag_prefilledTE Then ' show the record with phase so as to show the  % complete value
                    ' Uses the project and phase already in the hidden fields; "p2" shows a
                    ' fraction as a percent, so 0.25 shows as 25.00 percent in parentheses.
                    lblpercentComplete.Text = "(" & String.Format("{0:p2}", Time_Expense.gf_GetPhasePercentComplete(gridTE_HiddenProjectHeader.Value, gridTE_HiddenPhaseHeader.Value)) & ")"
                    Return
                End If
            End If

            gridTE_HiddenPhaseHeader.Value = If(objTimeExp Is Nothing, "", objTimeExp.phase_id.ToString)
            hdnOldPhaseID.Value = gridTE_HiddenPhaseHeader.Value
            gridTE_HiddenProjectHeader.Value = If(objTimeExp Is Nothing, "", objTimeExp.project_id.ToString)
            gridTE_HiddenJobCodeHeader.Value = If(objTimeExp Is Nothing, "", objTimeExp.job_code_id.ToString)
            Hidden_Tax1.Value = 0
            Hidden_Tax2.Value = 0
            txtJobCodeHeader.Text = If(objTimeExp Is Nothing, "", objTimeExp.clc_display_jobcodename)
            txtPhaseHeader.Text = If(objTimeExp Is Nothing, "", objTimeExp.clc_display_phasename)
            If Not objTimeExp Is Nothing Then
                ' The chosen format is a template whose [Project_name] and [Project_Number]
                ' markers are filled from the slip; an empty template shows the name alone.
                projectstring = Time_Expense.gf_GetProjectDisplayListFormat(TimeAndExpense.gf_GetUserPrefSetting(Me, Nothing, False).time_project_vl_format_Code)
                If projectstring.Length > 0 Then

                    projectstring = projectstring.Replace("[Project_name]", objTimeExp.clc_project_name)
                    projectstring = projectstring.Replace("[Project_Number]", objTimeExp.clc_project_number)
                    txtProjectHeader.Text = projectstring
                Else
                    txtProjectHeader.Text = objTimeExp.clc_project_name
                End If
            Else
                txtProjectHeader.Text = ""
            End If

            ' Charge is ticked only when charge_status_id is exactly 1; the task flag is 1 when
            ' the slip has a task.
            chkChargeHeader.Checked = If(objTimeExp Is Nothing OrElse objTimeExp.charge_status_id <> 1, 0, 1)
            Hiddenusertaskfortask.Value = If(objTimeExp Is Nothing OrElse objTimeExp.task_id.ToString() = Guid.Empty.ToString(), 0, 1)

            gridTE_HiddenuserID.Value = ddEmployee.SelectedValue

            If objTimeExp Is Nothing Then
                lblpercentComplete.Text = ""
            Else
                lblpercentComplete.Text = "(" & String.Format("{0:p2}", Time_Expense.gf_GetPhasePercentComplete(objTimeExp.project_id.ToString(), objTimeExp.phase_id.ToString())) & ")"
            End If
        Catch ex As Exception

        Finally
            txtDescriptionHeader.Text = ""
            txttask.Text = ""
            Hiddentask.Value = ""
            txtHoursHeader.Text = ""
        End Try
    End Sub

#Region " Control Events "

#Region "Week Links"

    ''' <summary>
    ''' Picks a date in the week: seven days on or back from TEWeek, or, for the current week, the
    ''' saved TEWeekBegin text if it parses and the client date if not. Its week start is then
    ''' stored, shown and saved. The headings, summary and day view are refreshed after that.
    ''' </summary>
    Private Sub fp_SetTimeCardWeek(ByRef pAddWeek As Boolean, ByRef pIsCurrentWeek As Boolean, Optional ByVal ispostbak As Boolean = True)
        Dim ld_Week As Date, ld_WeekStart As Date
        If Not pIsCurrentWeek Then
            If pAddWeek = True Then
                ld_Week = DateAdd(DateInterval.Day, 7, ViewState("TEWeek"))
            Else
                ld_Week = DateAdd(DateInterval.Day, -7, ViewState("TEWeek"))
            End If
        Else
            If Session("TEWeekBegin") Is Nothing OrElse Date.TryParse(Session("TEWeekBegin").ToString(), ld_Week) = False Then
                ld_Week = Session("ClientDate").Date
            End If
        End If

        ld_WeekStart = fp_GetWeekStartDate(ld_Week, Me.ViewState("StartOfWeek"))

        ' Builds text like "Wed, 3 Mar, 2021" from the first three letters of the weekday name and
        ' the culture's short month name; Session("TEWeekBegin") stores this text and reparses it
        ' on a later current-week call.
        txtTEWeek.Text = ld_WeekStart.DayOfWeek.ToString().Substring(0, 3) + ", " + CStr(ld_WeekStart.Day) + " " + ld_WeekStart.ToString("MMM") + ", " + CStr(ld_WeekStart.Year)
        Session("TEWeekBegin") = txtTEWeek.Text
        fp_SetWeekDayHeadings()

        fp_FillWeekSummary()

        cmdOneDay_Click(Nothing, Nothing)
    End Sub

#End Region

#End Region 'Control Events

End Class
