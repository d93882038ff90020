Imports System
Imports System.Data
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Math
Imports System.Data.SqlClient
''' <summary>
''' Page that lists one employee's expense slips (slip_type_id 2) for a chosen week or day and saves
''' a new or edited slip from header controls. Week state lives in ViewState("ELWeek") and
''' ViewState("StartOfWeek"), the selected day in HiddenContextDayDate as "date*DivName", and the
''' chosen employee and week in Session, so most handlers first rewrite the week headings and then
''' refill the week summary and the grid from those values.
''' </summary>
Public Class Expense
    Inherits System.Web.UI.Page
    Dim dt As DataTable = Nothing
    Dim dr As DataRow = Nothing
    ''' <summary>
    ''' Query text buffer reused by fp_FillELGrid, which starts it afresh on each call.
    ''' </summary>
    Dim ls_SQL As String = ""
    Dim data_set As New DataSet
    ''' <summary>
    ''' Running sum of the Total column, added to for each data row in gridEL_RowDataBound; a page
    ''' instance serves one request, so it starts at zero each time.
    ''' </summary>
    Dim _Total As Double
    ''' <summary>
    ''' Checks the session first, then on first load sets up the week start, employee list, week and
    ''' header form; on postback it only watches for a report request, since control events do the
    ''' rest.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A mismatch between the stored ID and the current session ID is treated as an expired
        ' session: the timeout message is written and Response.End stops the request, so nothing
        ' below runs.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            Call gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        ' Base folder prefixed to the completion image name when a new slip is saved.
        Session("IMAGE_PATH") = "../AO_Images/"
        If Not IsPostBack Then
            ' Must be stored before the week is computed, because fp_SetExpenseLogWeek passes
            ' ViewState("StartOfWeek") to fp_GetWeekStartDate.
            ViewState("StartOfWeek") = fp_getStartOfWeek()
            ' fp_FillEmployeeDD already calls cmdMe_Click, which sets the week and the form; the
            ' two calls after it run the same steps again for the selected employee.
            fp_FillEmployeeDD()
            fp_SetExpenseLogWeek(False, True)
            lf_InitializeControls(True)
        Else
            ' A postback whose event source field equals RUNREPORT in any letter case builds the
            ' expense report; other postbacks are left to their control handlers.
            If Not Request.Form(postEventSourceID) Is Nothing AndAlso Request.Form(postEventSourceID).ToUpper = "RUNREPORT" Then RunReport()
        End If
        AOCulture.gf_AddDateFormatAndCurrencyInfo(Me)
        hdnFlavour.Value = TimeLockRegLic.gs_ProdFlavorFullName
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        ' The page view is recorded only on the first load, not on each postback.
        If Not IsPostBack Then AOCulture.gf_SaveUserPageView(Me, LorleNia.Security.SecModules.TimeExpense, "Expense", "")
        filenamechanged.Value = String.Empty
    End Sub

    ''' <summary>rate_type_id of a slip: quantity times rate, or the rate as the amount.</summary>
    Private Enum EnumRateType
        Manual = 1
        NotApplicable = 2
    End Enum
    ''' <summary>
    ''' Fills a Time_Expense from the header controls and saves it as a new or existing slip. Each
    ''' property it sets has its name appended to ParamList, which is attached to the object before
    ''' the save. bReturn marks the slip incomplete when phase, quantity, job code, cost, expense
    ''' type or project is missing or the total is not above zero; for new slips that picks the
    ''' incomplete or complete image. Any exception shows a failure message instead.
    ''' </summary>
    Public Sub fp_SaveExpenseLog() Handles btnNew.Click
        Dim Time_Expense = New Time_Expense
        Dim ParamList = New ArrayList
        Dim bReturn As Boolean
        Dim dsReturnValues As DataTable
        Dim BoValue As Object
        Try
            Me.hdnBufferState.Value = "0"
            filenamechanged.Value = String.Empty
            ' The empty GUID is the blank "All" entry of the employee list, so no slip is saved
            ' for it; text that is not a GUID also exits on the next line.
            If String.IsNullOrEmpty(gridTE_HiddenuserID.Value) = False AndAlso gridTE_HiddenuserID.Value = Guid.Empty.ToString Then Exit Sub
            If Not Guid.TryParse(gridTE_HiddenuserID.Value, Time_Expense.user_id) = True Then Exit Sub

            ' Guid.Parse throws on a malformed hidden id, which sends control to the catch and the
            ' failure message.
            Time_Expense.time_expense_id = If(HiddenTE_UpdateType.Value = "NEW", Guid.NewGuid(), Guid.Parse(Hidden_TEID.Value))
            ParamList.Add("time_expense_id")  '1
            If HiddenTE_UpdateType.Value = "NEW" Then
                Time_Expense.State = BoState.New
                ' If the session user id does not parse, created_by_id keeps the default empty
                ' GUID.
                Guid.TryParse(Session("gs_user_id").ToString(), Time_Expense.created_by_id)
                ParamList.Add("created_by_id") '2
                ' New slips always start with charge status 1.
                Time_Expense.charge_status_id = 1
                ParamList.Add("charge_status_id") '3
            Else
                Time_Expense.State = BoState.Old
            End If
            '-------condition changed------------------
            Guid.TryParse(Session("gs_user_id").ToString(), Time_Expense.modified_by_id)
            ParamList.Add("modified_by_id") '4
            If Time_Expense.State = BoState.Old Then
                ' For an existing slip the stored row is reloaded and its columns are copied onto
                ' the object, so fields the form does not show keep their stored values.
                dsReturnValues = Time_Expense.gf_GetTimeExpenseDetail(Time_Expense.time_expense_id)
                If Not dsReturnValues Is Nothing AndAlso dsReturnValues.Rows.Count > 0 Then
                    BoValue = Time_Expense
                    TypeHelper.gf_FillObjectProperties(BoValue, dsReturnValues.AsEnumerable.ElementAtOrDefault(0))
                    Time_Expense = BoValue
                    ' Set again because copying the stored row replaced modified_by_id with the
                    ' previous editor.
                    Guid.TryParse(Session("gs_user_id").ToString(), Time_Expense.modified_by_id)
                End If
            End If
            '-------condition changed------------------
            Time_Expense.ol_client_id = 1
            ParamList.Add("ol_client_id") '5
            Guid.TryParse(gridTE_HiddenuserID.Value, Time_Expense.user_id)
            ParamList.Add("user_id") '6
            ' The display name is the dropdown text, not a lookup by user id.
            Time_Expense.clc_display_user_name = ddEmployee.SelectedItem.Text
            ParamList.Add("clc_display_user_name") '7
            ' With no phase chosen the slip is marked incomplete; an existing slip also has its
            ' phase cleared to the empty GUID and its display name set to Nothing so the stored
            ' phase is removed.
            If Not String.IsNullOrEmpty(gridTE_HiddenPhaseHeader.Value) AndAlso gridTE_HiddenPhaseHeader.Value.Trim <> "" Then
                Time_Expense.phase_id = Guid.Parse(gridTE_HiddenPhaseHeader.Value)
                ParamList.Add("phase_id") '8
                Time_Expense.clc_display_phasename = txtPhaseHeader.Text
                ParamList.Add("clc_display_phasename") '9
                ' hdnOldPhaseID holds the phase the form was loaded with (set in
                ' lf_InitializeControls), giving the save both the old and new phase.
                If hdnOldPhaseID.Value <> "" Then Time_Expense.old_phase_id = Guid.Parse(hdnOldPhaseID.Value)
            Else
                bReturn = True
                If Time_Expense.State = BoState.Old Then
                    Time_Expense.phase_id = Guid.Empty
                    ParamList.Add("phase_id") '8
                    Time_Expense.clc_display_phasename = Nothing
                    ParamList.Add("clc_display_phasename") '9
                End If
            End If
            ' A blank slip date falls back to the client's date from the session, with the time
            ' part dropped.
            If Not String.IsNullOrEmpty(txtSlipDateheader.Text) Then
                Time_Expense.slip_date = AOCulture.gf_ConvertToSystemDate(txtSlipDateheader.Text)
            Else
                Time_Expense.slip_date = Session("ClientDate").Date
            End If
            ParamList.Add("slip_date") '11
            ' Type 2 is the only slip type this page reads back; the grid and summary queries
            ' filter on Slip_Type_Id=2.
            Time_Expense.slip_type_id = 2  '12
            ParamList.Add("slip_type_id")
            ' The quantity is stored in the hours field. Blank or non-numeric text leaves hours
            ' untouched (the stored value for an existing slip) and marks the slip incomplete.
            If txtQtyHeader.Text <> "" AndAlso (IsNumeric(txtQtyHeader.Text)) Then
                Time_Expense.hours = CDbl(txtQtyHeader.Text)
                ParamList.Add("hours") '14
            Else
                bReturn = True
            End If
            ' A slip loaded with rate type NotApplicable (2) keeps it; any other value, including
            ' 0 on a new object, becomes Manual (1).
            If Not Time_Expense.rate_type_id = EnumRateType.NotApplicable Then
                Time_Expense.rate_type_id = EnumRateType.Manual  'Make by default as manual
                ParamList.Add("rate_type_id") '15
            End If
            Time_Expense.description = txtDescriptionHeader.Text   '17
            ParamList.Add("description")
            ' Both branches list the flag name, so the reimbursable flags are written on every
            ' save, as 1 or 0.
            If chkNRIHeader.Checked = True Then
                Time_Expense.flag_reimbursable = 1
                ParamList.Add("flag_reimbursable")  '18
            Else
                Time_Expense.flag_reimbursable = 0
                ParamList.Add("flag_reimbursable")  '18
            End If
            If chkERHeader.Checked = True Then
                Time_Expense.flag_employee_reimbursable = 1
                ParamList.Add("flag_employee_reimbursable")  '18
            Else
                Time_Expense.flag_employee_reimbursable = 0
                ParamList.Add("flag_employee_reimbursable")  '18
            End If
            ' Same rule as the phase: a missing job code marks the slip incomplete and clears the
            ' stored job code on an existing slip.
            If Not String.IsNullOrEmpty(gridTE_HiddenJobCodeHeader.Value) AndAlso gridTE_HiddenJobCodeHeader.Value.Trim <> "" Then
                Time_Expense.job_code_id = Guid.Parse(gridTE_HiddenJobCodeHeader.Value)
                ParamList.Add("job_code_id")  '21
                Time_Expense.clc_display_jobcodename = txtJobCodeHeader.Text
                ParamList.Add("clc_display_jobcodename") '22
            Else
                bReturn = True
                If Time_Expense.State = BoState.Old Then
                    Time_Expense.job_code_id = Guid.Empty
                    ParamList.Add("job_code_id")  '21
                    Time_Expense.clc_display_jobcodename = Nothing
                    ParamList.Add("clc_display_jobcodename") '22
                End If
            End If


            ' create_date is set here on every save and set again just before a new slip is
            ' inserted.
            Time_Expense.create_date = Date.Now()  '23
            ParamList.Add("create_date")
            Time_Expense.modify_date = Date.Now()
            ParamList.Add("modify_date") '24
            '25
            If txtCostHeader.Text <> "" AndAlso IsNumeric(txtCostHeader.Text) Then
                Time_Expense.bill_rate = CDbl(txtCostHeader.Text)
                ParamList.Add("bill_rate") '27
            Else
                bReturn = True
            End If
            '26

            If Double.TryParse(hndBrate.Value, Time_Expense.cost_rate) Then
                If (Time_Expense.cost_rate = 0) Then
                    Time_Expense.cost_rate = Time_Expense.bill_rate
                End If
                ParamList.Add("cost_rate")   '28
            Else
                If Time_Expense.State = BoState.New Then
                    Double.TryParse(txtCostHeader.Text, Time_Expense.cost_rate)
                    ParamList.Add("cost_rate")
                End If
            End If


            ' Markup is looked up only when the chosen expense type differs from the one already
            ' on the slip and parses as a GUID. A mark_up text of "0" gives flag_markup 0 and any
            ' other returned text gives 1; a Nothing result leaves the flag unchanged.
            If Not gridEL_HiddenExpenseTypeHeader.Value.Trim = "" Then
                If Not Time_Expense.account_code_id.ToString = gridEL_HiddenExpenseTypeHeader.Value AndAlso Guid.TryParse(gridEL_HiddenExpenseTypeHeader.Value, Time_Expense.account_code_id) Then
                    Dim lsResult As String = gf_ExecuteQueryScalar("SELECT isnull( mark_up,0) as mark_up FROM account_code WHERE account_code_id ='" & Time_Expense.account_code_id.ToString & "'", Session("cnGlobal"))
                    If Not lsResult Is Nothing Then
                        Time_Expense.flag_markup = If(lsResult = "0", 0, 1)
                        ParamList.Add("flag_markup")  '29
                    End If
                End If
                ' Parsed again unconditionally; text that is not a GUID throws here and ends in
                ' the failure message.
                Time_Expense.account_code_id = Guid.Parse(gridEL_HiddenExpenseTypeHeader.Value)
                ParamList.Add("account_code_id")  '34
            Else
                bReturn = True
            End If
            ' gf_setProjectInfo receives ParamList too; a False return marks the slip incomplete.
            If Not TimeAndExpense.gf_setProjectInfo(gridTE_HiddenProjectHeader.Value, Time_Expense, ParamList) Then bReturn = True

            ' Taxes are applied before totals are set. The tax and total names are listed whatever
            ' those calls change.
            TEDetail.ApplyTax(Time_Expense)
            ParamList.Add("tax_method")  '1
            ParamList.Add("tax1")  '1
            ParamList.Add("tax2")  '1

            ParamList.Add("flag_tax1")  '1
            ParamList.Add("flag_tax2")  '1
            TEDetail.SetTotals(Time_Expense)

            ParamList.Add("total")   '34
            ParamList.Add("total_with_tax")  '1
            Time1.gf_SetJobCodeRate(Time_Expense, ParamList, False, True, False)
            Time_Expense.clc_slip_code = txtExpenseTypeHeader.Text
            ParamList.Add("clc_slip_code")
            ' An expense slip carries no time figures, so both time totals are zero and the
            ' expense total mirrors total.
            Time_Expense.clc_time_hours = 0
            ParamList.Add("clc_time_hours")  '35
            Time_Expense.clc_time_total = 0
            ParamList.Add("clc_time_total")  '36
            Time_Expense.clc_exp_total = Time_Expense.total
            ParamList.Add("clc_exp_total")  '36
            If Time_Expense.total <= 0 Then
                bReturn = True
            End If
            ' Only new slips get a completion image; an existing slip keeps the image it was
            ' stored with.
            If HiddenTE_UpdateType.Value = "NEW" Then
                If bReturn Then
                    Time_Expense.completion_image = Session("IMAGE_PATH") & "slip_incomplete.png"
                    ParamList.Add("completion_image")
                Else
                    Time_Expense.completion_image = Session("IMAGE_PATH") & "slip_complete.png"
                    ParamList.Add("completion_image")
                End If
            End If
            Time_Expense.ParamList = ParamList

            '--------------Receipt------------
            Time_Expense.modify_date = Date.Now()  '24
            ' Captured before the save so the message below still reflects whether this slip was
            ' new or existing.
            Dim bState = Time_Expense.State
            ' A slip that had a receipt but whose receipt name was cleared on the form has its
            ' file deleted and its receipt fields reset to 0 and Nothing.
            If Time_Expense.flag_receipt = 1 AndAlso String.IsNullOrEmpty(hdnreceiptName.Value) Then
                TEDetail.lf_DeleteRecipt(Time_Expense.project_id.ToString(), Time_Expense.clc_display_receipt_attached, If(Time_Expense.State = BoState.New, 0, 1))
                Time_Expense.flag_receipt = 0
                ParamList.Add("flag_receipt")
                Time_Expense.clc_display_receipt_attached = Nothing
                ParamList.Add("clc_display_receipt_attached")
            ElseIf Time_Expense.flag_receipt = 1 AndAlso Not String.IsNullOrEmpty(hdnreceiptName.Value) AndAlso floadreceipt.HasFile Then
                TEDetail.lf_DeleteRecipt(Time_Expense.project_id.ToString(), Time_Expense.clc_display_receipt_attached, If(Time_Expense.State = BoState.New, 0, 1))
            End If
            If floadreceipt.HasFile Then
                TEDetail.gf_CreateRecipt(Time_Expense, lnkrcpt, floadreceipt, filenamechanged, ParamList, False)
            End If
            '------------------ end Receipt-------------------------------
            If HiddenTE_UpdateType.Value = "NEW" Then
                ' The first argument is False for an insert and True for an update.
                Time_Expense.create_date = Now()
                Time_Expense.CreateUpdateTimeExpense(False, False)
            Else
                Time_Expense.CreateUpdateTimeExpense(True, False)
            End If

            ' After saving, the week headings and summary are refreshed and the header is reset
            ' without prefill. The grid is then reloaded for the saved slip's date, so it shows
            ' that day.
            fp_SetWeekDayHeadings()
            fp_FillWeekSummary()
            lf_InitializeControls(False)

            Page.ClientScript.RegisterClientScriptBlock(GetType(ContactEdit), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('" & If(bState = BoState.New, "Expense Slip Saved Successfully.", "Expense Slip Updated Successfully.") & "','MID'); </script>")
            fp_FillELGrid(Time_Expense.slip_date)
        Catch ex As Exception
            ' Any exception above, including parse failures, shows only this generic message;
            ' nothing is rethrown.
            Page.ClientScript.RegisterClientScriptBlock(GetType(ContactEdit), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Expense Slip could not be saved.','MID'); </script>")
        End Try
    End Sub
    ''' <summary>
    ''' Resets the header to NEW mode for the selected employee. With loadpreviourecord and the
    ''' user's prefill preference on, it copies project, phase, job code, flags and date from the
    ''' employee's last type-2 slip. The Finally block always clears expense type, description,
    ''' quantity and cost, even after an early exit or error.
    ''' </summary>
    Private Sub lf_InitializeControls(Optional loadpreviourecord As Boolean = False)
        Try
            gridTE_HiddenuserID.Value = ddEmployee.SelectedValue
            HiddenTE_UpdateType.Value = "NEW"
            Hidden_TEID.Value = ""
            Hidden_modified_by_id.Value = ""
            Dim lBo As Time_Expense = Nothing
            If loadpreviourecord AndAlso TimeAndExpense.gf_GetUserPrefSetting(Me, Nothing, False).flag_prefilledTE Then
                lBo = Time_Expense.gf_GetUserLastTESlip(Guid.Parse(ddEmployee.SelectedValue), 2)
                If lBo IsNot Nothing Then txtSlipDateheader.Text = AOCulture.gf_ApplyDateFormat(lBo.slip_date.ToString)
            ElseIf TimeAndExpense.gf_GetUserPrefSetting(Me, Nothing, False).flag_prefilledTE Then  'lbo === nothing
                Exit Sub
            End If

            ' Without a previous slip the hidden project, phase and job code ids are blank, which
            ' the save treats as missing.
            gridTE_HiddenPhaseHeader.Value = If(lBo Is Nothing, "", lBo.phase_id.ToString)
            hdnOldPhaseID.Value = gridTE_HiddenPhaseHeader.Value
            gridTE_HiddenProjectHeader.Value = If(lBo Is Nothing, "", lBo.project_id.ToString)
            gridTE_HiddenJobCodeHeader.Value = If(lBo Is Nothing, "", lBo.job_code_id.ToString)


            ' Both hidden taxes start at zero for each fresh form.
            Hidden_Tax1.Value = 0
            Hidden_Tax2.Value = 0
            txtJobCodeHeader.Text = If(lBo IsNot Nothing, lBo.clc_display_jobcodename, "")
            txtPhaseHeader.Text = If(lBo IsNot Nothing, lBo.clc_display_phasename, "")
            If Not lBo Is Nothing Then
                ' The format's [Project_name] and [Project_Number] placeholders are replaced with
                ' the previous slip's values. If the result is nothing but colons, the plain
                ' project name is used instead. Example: "[Project_Number]:[Project_name]" with
                ' number "P1" and name "Hall" gives "P1:Hall"; with both empty it gives ":", which
                ' falls back to the name.
                Dim PrFormat = Time_Expense.gf_GetProjectDisplayListFormat(TimeAndExpense.gf_GetUserPrefSetting(Me, Nothing, False).time_project_vl_format_Code)
                If PrFormat.Length > 0 Then
                    PrFormat = PrFormat.Replace("[Project_name]", lBo.clc_project_name)
                    PrFormat = PrFormat.Replace("[Project_Number]", lBo.clc_project_number)
                    If PrFormat.Replace(":", "").Length > 0 Then
                        txtProjectHeader.Text = PrFormat
                    Else
                        txtProjectHeader.Text = If(lBo IsNot Nothing, lBo.clc_project_name, "")
                    End If
                Else : txtProjectHeader.Text = lBo.clc_project_name
                End If
            Else : txtProjectHeader.Text = ""
            End If


            chkNRIHeader.Checked = If(lBo IsNot Nothing AndAlso lBo.flag_reimbursable = 1, True, False)
            chkERHeader.Checked = If(lBo IsNot Nothing AndAlso lBo.flag_employee_reimbursable = 1, True, False)
            gridTE_HiddenuserID.Value = ddEmployee.SelectedValue
        Catch ex As Exception

        Finally
            ' Runs on every path, so the per-slip fields never carry over to the next entry.
            txtExpenseTypeHeader.Text = ""  'account code
            gridEL_HiddenExpenseTypeHeader.Value = ""
            txtDescriptionHeader.Text = ""
            txtQtyHeader.Text = ""
            txtCostHeader.Text = ""
        End Try
    End Sub
    ''' <summary>
    ''' Binds the employees returned for the session user. The rest depends on three permissions:
    ''' lacking any of them selects the second list item; holding all of them adds a blank item
    ''' whose value is the empty GUID at the top, which stands for all employees. cmdMe_Click then
    ''' selects the session user or the employee stored earlier in the session.
    ''' </summary>
    Private Sub fp_FillEmployeeDD()
        Try
            Dim dt As New DataTable
            dt = TEDetail.gf_GetTEEmployees(Session("gs_user_id").ToString)
            ddEmployee.DataSource = dt
            ddEmployee.DataTextField = "User_Logon"
            ddEmployee.DataValueField = "User_ID"
            ddEmployee.DataBind()


            If Not LorleNia.Security.gf_GetOneSecurity(LorleNia.Security.SecModules.TimeExpense, "view_all") OrElse Not LorleNia.Security.gf_GetOneSecurity(LorleNia.Security.SecModules.TimeExpense, "view_hours_all") OrElse Not LorleNia.Security.gf_GetOneSecurity(LorleNia.Security.SecModules.TimeExpense, "edit_all") Then
                ddEmployee.SelectedIndex = -1
                ' Index 1 needs at least two items; with fewer, the exception is swallowed and
                ' cmdMe_Click is not reached.
                ddEmployee.SelectedIndex = 1
            Else
                ddEmployee.SelectedIndex = -1
                ddEmployee.Items.Insert(0, New ListItem("", Guid.Empty.ToString))
            End If

            Dim hassession = False
            If Session("TEselectedEmpID") IsNot Nothing Then
                hassession = True
            End If
            ' hassession tells cmdMe_Click to restore the employee stored by
            ' ddEmployee_SelectedIndexChanged instead of the session user.
            cmdMe_Click(Nothing, Nothing, hassession)

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Works out which week to show and refreshes the week display. Paging moves
    ''' ViewState("ELWeek") by plus or minus 7 days. The "current week" case uses
    ''' Session("TEWeekBegin") when it parses, otherwise the client date. The text of the week start
    ''' is stored back into that session key, and the grid and day label are then refilled through
    ''' cmdOneDay_Click.
    ''' </summary>
    Private Sub fp_SetExpenseLogWeek(ByRef pAddWeek As Boolean, ByRef pIsCurrentWeek As Boolean)
        Dim l_DateRef As Date
        Dim l_StartOfWeekDate As Date
        Try

            If pIsCurrentWeek = False Then
                If pAddWeek Then
                    l_DateRef = DateAdd(DateInterval.Day, 7, CType(ViewState("ELWeek"), Date))
                Else
                    l_DateRef = DateAdd(DateInterval.Day, -7, CType(ViewState("ELWeek"), Date))
                End If
            Else
                ' Session("TEWeekBegin") holds the last shown week, so a "current week" call
                ' returns to that week until cmdThisWeek resets it to the client date.
                If Session("TEWeekBegin") Is Nothing OrElse Date.TryParse(Session("TEWeekBegin").ToString, l_DateRef) = False Then
                    l_DateRef = Session("ClientDate").Date
                End If
            End If
            ' Besides returning the start date, this call stores ViewState("ELWeek") and
            ' ViewState("StartOfWeekToday"), which the headings and later paging read.
            l_StartOfWeekDate = fp_GetWeekStartDate(l_DateRef, ViewState("StartOfWeek"))


            ' Builds text from the three-letter day name, abbreviated month, day and year in that
            ' order; txtTEWeek_TextChanged writes the day before the month.
            txtTEWeek.Text = l_StartOfWeekDate.DayOfWeek.ToString.Substring(0, 3) & ", " & l_StartOfWeekDate.ToString("MMM") & " " & l_StartOfWeekDate.Day & ", " & l_StartOfWeekDate.Year
            Session("TEWeekBegin") = txtTEWeek.Text
            fp_SetWeekDayHeadings()
            fp_FillWeekSummary()

            cmdOneDay_Click(Nothing, Nothing)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Loads expense slips into the grid: the whole week of ViewState("ELWeek") when pDayContext is
    ''' left at its default, otherwise one day. It also sets the slip date in the header, the
    ''' session list of slip ids used for navigation, and the total text box. An empty result gets
    ''' one hidden placeholder row so the grid still renders its columns.
    ''' </summary>
    Private Sub fp_FillELGrid(Optional ByRef pDayContext As Date = Nothing)
        Dim dt As DataTable
        Dim dr As DataRow
        ' Despite its name, hasdata is True only when the placeholder row was inserted.
        Dim hasdata As Boolean  'we insert an empty rec to display the fields

        Try
            ls_SQL = "SELECT  "
            ls_SQL = ls_SQL & "time_expense.time_expense_id as time_expense_id,time_expense.modified_by_id,time_expense.phase_id,time_expense.project_id,time_expense.job_code_id,account_code_id,"
            ls_SQL = ls_SQL & "CONVERT(VARCHAR(10),Slip_Date,101) AS Slip_Date,Initials AS EmpName,p.project_number as clc_project_number,p.project_name as  clc_project_name,pp.phase_name as clc_display_phasename  , pjc.job_code_name  as  job_code_name ,'Expense' as  slip_type_id ,clc_slip_code AS [Expense Type],Description, isnull(flag_reimbursable,0)  AS [NRI],isnull(flag_employee_reimbursable,0) AS [ER], Hours AS [Qty],cost_rate AS [Cost],Time_Expense.bill_rate,total,"
            ls_SQL = ls_SQL & "REPLACE(REPLACE (Completion_Image,'media:///','../AO_Images/'),'IMAGE_PATH','../AO_Images/') AS Completion_Image,tax1,tax2,  "
            ls_SQL = ls_SQL & " isnull(flag_receipt,0) as flag_receipt,clc_display_receipt_attached ,"
            ls_SQL = ls_SQL & "  Time_Expense.user_id,User_Table.initials "
            ' Left joins keep slips with no user, phase, job code or project; the week summary
            ' uses an inner join on project, so a slip without a project appears here but is left
            ' out of the summary totals.
            ls_SQL = ls_SQL & " From Time_Expense  left JOIN User_Table ON Time_Expense.user_id = User_Table.user_id   left join project_phase pp on time_expense.phase_id=pp.project_phase_id    left join project_job_code pjc on time_expense.job_code_id=pjc.project_job_code_id    left join project_task pt on time_expense.task_id=pt.project_task_id   left JOIN project p on p.project_id=time_expense.project_id WHERE  Slip_Type_Id=2 "

            ' The empty GUID is the "All" entry, so no user filter is added; @userId is still
            ' supplied below but goes unused then.
            If ddEmployee.SelectedValue <> Guid.Empty.ToString Then ls_SQL += " And Time_Expense.user_id=@userId  "

            Dim sDate As DateTime
            ' An unparsable ViewState value leaves sDate at DateTime.MinValue.
            DateTime.TryParse(ViewState("ELWeek"), sDate)

            Dim sqlCmd = CType(Session("cnGlobal"), SqlConnection).CreateCommand
            sqlCmd.Parameters.Add(New SqlParameter("@sDate", SqlDbType.DateTime)).Value = sDate
            sqlCmd.Parameters.Add(New SqlParameter("@eDate", SqlDbType.DateTime)).Value = sDate.AddDays(7)
            sqlCmd.Parameters.AddWithValue("@userId", ddEmployee.SelectedValue)
            ' A Date parameter left as Nothing equals DateTime.MinValue, which selects the week
            ' range: sDate inclusive up to sDate plus 7 days exclusive.
            If pDayContext = DateTime.MinValue Then
                ls_SQL += " And Slip_Date  >= @sDate AND Slip_Date < @eDate "
            Else
                ' Style 107 turns slip_date into date-only text and back, dropping the time so
                ' every slip on that day matches.
                ls_SQL += " AND Convert(DateTime, Convert(varchar(50), slip_date, 107))= '" & mdlGlobalFunctions.gf_GetMeDate(pDayContext) & "' "
            End If
            ls_SQL += " and  Slip_type_id=2 "
            ' Without view_all permission, only the session user's slips are returned, whatever
            ' employee is selected.
            If Not LorleNia.Security.gf_GetOneSecurity(LorleNia.Security.SecModules.TimeExpense, "view_all") Then
                ls_SQL += " AND Time_Expense.user_id ='" & Session("gs_user_id").ToString() & "' "
            End If
            ls_SQL += "ORDER BY Time_Expense.Slip_Date,Time_Expense.create_date DESC;"
            sqlCmd.CommandText = ls_SQL
            Dim da As New SqlDataAdapter(sqlCmd)
            dt = New DataTable
            da.Fill(dt)
            ' The placeholder row gets 0 for NRI and ER, and is hidden once bound.
            If Not dt Is Nothing AndAlso dt.Rows.Count = 0 Then
                dr = dt.NewRow
                dr("NRI") = 0
                dr("ER") = 0
                dt.Rows.InsertAt(dr, 0)
                hasdata = True
            End If

            gridEL.DataSource = dt
            gridEL.DataBind()
            If hasdata Then gridEL.Rows(0).Visible = False
            Try
                lbl_EmpNameAndWeekDay.Text = ddEmployee.SelectedItem.Text
            Catch ex As Exception
            Finally

            End Try

            ' HiddenContextDayDate holds "date*DivName", as written by fp_SetWeekDayHeadings or
            ' setSeletctedDate; without a "Div" part, or with the literal "#12:00:00 AM#", the
            ' header date falls back to today.
            If HiddenContextDayDate.Value = "" OrElse HiddenContextDayDate.Value.Contains("#12:00:00 AM#") OrElse Not HiddenContextDayDate.Value.Contains("Div") Then
                txtSlipDateheader.Text = AOCulture.gf_ApplyDateFormat(Today)
            Else
                txtSlipDateheader.Text = AOCulture.gf_ApplyDateFormat(Date.Parse(Split(HiddenContextDayDate.Value, "*")(0)))
            End If

            ' The slip id list becomes the single quoted '1' when only the placeholder or no row
            ' exists.
            If dt Is Nothing OrElse dt.Rows.Count = 0 OrElse hasdata Then
                Session("slipsid") = "'" & 1 & "'"
            ElseIf dt.Rows.Count > 0 Then
                'when there is no data avoid assigning 1 to slipsid
                Time_Expense.gf_SetSessionSlipsID(Me, dt, "time_expense_id", False, Nothing, Nothing)
                ' When navigation ids were set, they replace slipsid and the session filter is
                ' cleared.
                If Not String.IsNullOrEmpty(Session("slipsNavigationID").ToString) Then
                    Session("slipsid") = Session("slipsNavigationID")
                    Session("TeFilerBY") = Nothing
                End If
            End If
        Catch ex As Exception

        Finally
            If Not dt Is Nothing Then
                ' Compute's Sum skips DBNull, so the placeholder row, whose Total is null, adds
                ' nothing.
                txttotalexpense.Text = AOCulture.gf_ApplyCurrencyFormat(dt.Compute("sum(Total)", String.Empty).ToString, 3)
            Else : txttotalexpense.Text = "0.00"
            End If
            dt.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' DatePart("w") gives the date's 1-to-7 position in a week beginning on pStartOfWeek;
    ''' subtracting it and adding 1 steps back to the week's first day. Example: Sunday start and a
    ''' Wednesday on day 2 of a month gives 2-4+1 = -1, which DateSerial rolls back into the
    ''' previous month's second-to-last day, a Sunday. It also stores the result in
    ''' ViewState("ELWeek") and the start of the client date's week in
    ''' ViewState("StartOfWeekToday"). On error it returns the default Date.
    ''' </summary>
    Private Function fp_GetWeekStartDate(ByVal pDate As Date, Optional ByVal pStartOfWeek As Microsoft.VisualBasic.FirstDayOfWeek = Microsoft.VisualBasic.FirstDayOfWeek.Sunday) As Date
        Try
            fp_GetWeekStartDate = DateSerial(Year(pDate), Month(pDate), Day(pDate) - DatePart("w", pDate, pStartOfWeek) + 1)
            ViewState("ELWeek") = fp_GetWeekStartDate
            ViewState("StartOfWeekToday") = DateSerial(Year(CType(Session("ClientDate"), Date)), Month(CType(Session("ClientDate"), Date)), Day(CType(Session("ClientDate"), Date)) - DatePart("w", Session("ClientDate"), pStartOfWeek) + 1)
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Fills the seven date labels with ELWeek plus 0 to 6 days and the day labels with their
    ''' actual weekday names, which follow the configured start day rather than the label names. It
    ''' then picks a default day: the client date when this is the current week, otherwise the day
    ''' at the same position in the shown week. That becomes HiddenContextDayDate unless a selection
    ''' is already held on postback.
    ''' </summary>
    Private Sub fp_SetWeekDayHeadings()
        Dim l_WeekContextDayDate As Date
        Dim WeekDivSelected As String = ""
        Try
            WeekDivSelected = ""
            Sun_Date.Text = ViewState("ELWeek")
            lblSunday.Text = CType(Sun_Date.Text, Date).DayOfWeek.ToString
            Mon_Date.Text = DateAdd(DateInterval.Day, 1, ViewState("ELWeek"))
            lblMonday.Text = CType(Mon_Date.Text, Date).DayOfWeek.ToString
            Tue_Date.Text = DateAdd(DateInterval.Day, 2, ViewState("ELWeek"))
            lblTuesday.Text = CType(Tue_Date.Text, Date).DayOfWeek.ToString
            Wed_Date.Text = DateAdd(DateInterval.Day, 3, ViewState("ELWeek"))
            lblWednesday.Text = CType(Wed_Date.Text, Date).DayOfWeek.ToString
            Thu_Date.Text = DateAdd(DateInterval.Day, 4, ViewState("ELWeek"))
            lblThursday.Text = CType(Thu_Date.Text, Date).DayOfWeek.ToString
            Fri_Date.Text = DateAdd(DateInterval.Day, 5, ViewState("ELWeek"))
            lblFriday.Text = CType(Fri_Date.Text, Date).DayOfWeek.ToString
            Sat_Date.Text = DateAdd(DateInterval.Day, 6, ViewState("ELWeek"))
            lblSaturday.Text = CType(Sat_Date.Text, Date).DayOfWeek.ToString
            Dim diffDays As TimeSpan
            Dim l_Date2 As Date
            ' Example for another week: if the client date is the fourth day of its own week,
            ' diffDays is -3, so the default day is ELWeek plus 3.
            If CType(ViewState("ELWeek"), Date) <> CType(ViewState("StartOfWeekToday"), Date) Then
                diffDays = CType(ViewState("StartOfWeekToday"), Date) - CType(Session("ClientDate"), Date).Date
                l_Date2 = DateAdd(DateInterval.Day, Abs(diffDays.Days), CType(ViewState("ELWeek"), Date))
            Else
                l_Date2 = Session("ClientDate").Date
            End If
            If Sun_Date.Text = l_Date2.Date.ToShortDateString Then
                WeekDivSelected = "Sun_Div1"
                Date.TryParse((Sun_Date.Text), l_WeekContextDayDate)
            ElseIf Mon_Date.Text = l_Date2.Date.ToShortDateString Then
                WeekDivSelected = "Mon_Div1"
                Date.TryParse((Mon_Date.Text), l_WeekContextDayDate)
            ElseIf Tue_Date.Text = l_Date2.Date.ToShortDateString Then
                WeekDivSelected = "Tue_Div1"
                Date.TryParse((Tue_Date.Text), l_WeekContextDayDate)
            ElseIf Wed_Date.Text = l_Date2.Date.ToShortDateString Then
                WeekDivSelected = "Wed_Div1"
                Date.TryParse((Wed_Date.Text), l_WeekContextDayDate)
            ElseIf Thu_Date.Text = l_Date2.Date.ToShortDateString Then
                WeekDivSelected = "Thu_Div1"
                Date.TryParse((Thu_Date.Text), l_WeekContextDayDate)
            ElseIf Fri_Date.Text = l_Date2.Date.ToShortDateString Then
                WeekDivSelected = "Fri_Div1"
                Date.TryParse((Fri_Date.Text), l_WeekContextDayDate)
            ElseIf Sat_Date.Text = l_Date2.Date.ToShortDateString Then
                WeekDivSelected = "Sat_Div1"
                Date.TryParse((Sat_Date.Text), l_WeekContextDayDate)
            End If
            ' A day chosen earlier ("date*Div…") survives postbacks; on first load, or when the
            ' value is missing or has no div part, the computed day replaces it.
            If String.IsNullOrEmpty(HiddenContextDayDate.Value) OrElse Not HiddenContextDayDate.Value.Contains("Div") OrElse Not IsPostBack Then
                HiddenContextDayDate.Value = AOCulture.gf_ApplyDateFormat(l_WeekContextDayDate.ToShortDateString) & "*" & WeekDivSelected
            End If

            AOCulture.gf_ApplyFormat(AOCulture.Format.Date2, Sun_Date, Mon_Date, Tue_Date, Wed_Date, Thu_Date, Fri_Date, Sat_Date)

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Runs one aggregate query for the shown week: the week total plus one sum per date label, in
    ''' label order, with the same employee filter as the grid. It reads the date labels, so
    ''' fp_SetWeekDayHeadings must run first. Each summary label shows the formatted amount, or "-"
    ''' when the sum is null or zero.
    ''' </summary>
    Private Sub fp_FillWeekSummary()
        Dim dt As DataTable
        Dim lssql As String
        Try
            lssql = "SELECT SUM(Total) AS Total_Expense,"
            lssql = lssql & "SUM(CASE WHEN Convert(datetime, CONVERT(varchar(50),slip_date,107))='" & AOCulture.gf_ConvertToSystemDate(Sun_Date.Text).ToString & "' THEN  Total ELSE 0 END ) AS Sun_Expense,"
            lssql = lssql & "SUM(CASE WHEN Convert(datetime, CONVERT(varchar(50),slip_date,107))='" & AOCulture.gf_ConvertToSystemDate(Mon_Date.Text).ToString & "' THEN  Total ELSE 0 END ) AS Mon_Expense,"
            lssql = lssql & "SUM(CASE WHEN Convert(datetime, CONVERT(varchar(50),slip_date,107))='" & AOCulture.gf_ConvertToSystemDate(Tue_Date.Text).ToString & "' THEN  Total ELSE 0 END ) AS Tue_Expense,"
            lssql = lssql & "SUM(CASE WHEN Convert(datetime, CONVERT(varchar(50),slip_date,107))='" & AOCulture.gf_ConvertToSystemDate(Wed_Date.Text).ToString & "' THEN  Total ELSE 0 END ) AS Wed_Expense,"
            lssql = lssql & "SUM(CASE WHEN Convert(datetime, CONVERT(varchar(50),slip_date,107))='" & AOCulture.gf_ConvertToSystemDate(Thu_Date.Text).ToString & "' THEN  Total ELSE 0 END ) AS Thu_Expense,"
            lssql = lssql & "SUM(CASE WHEN Convert(datetime, CONVERT(varchar(50),slip_date,107))='" & AOCulture.gf_ConvertToSystemDate(Fri_Date.Text).ToString & "' THEN  Total ELSE 0 END ) AS Fri_Expense,"
            lssql = lssql & "SUM(CASE WHEN Convert(datetime, CONVERT(varchar(50),slip_date,107))='" & AOCulture.gf_ConvertToSystemDate(Sat_Date.Text).ToString & "' THEN  Total ELSE 0 END ) AS Sat_Expense "
            lssql = lssql & "FROM Time_Expense INNER JOIN Project ON Project.Project_ID=Time_Expense.Project_ID WHERE Slip_Type_Id=2 "

            If ddEmployee.SelectedValue <> Guid.Empty.ToString Then lssql = lssql & "  AND Time_Expense.user_id='" & Guid.Parse(ddEmployee.SelectedValue).ToString & "'  "
            ' The week range is ELWeek inclusive to seven days later exclusive, compared on
            ' date-only values.
            lssql += "  And Convert(datetime, CONVERT(varchar(50),slip_date,107)) >= '" & ViewState("ELWeek") & "' AND Convert(datetime, CONVERT(varchar(50),slip_date,107)) < '" & DateAdd("d", 7, ViewState("ELWeek")) & "'"
            dt = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), lssql)
            If Not dt Is Nothing Then
                ' With no matching slips every SUM is NULL, so each summary label shows "-".
                Exp_Ent_Total.Text = If(dt.Rows(0)("Total_Expense") IsNot DBNull.Value, IIf(dt.Rows(0)("Total_Expense") <> 0, "<a href'> <Font Color='Black'>" & AOCulture.gf_ApplyCurrencyFormat(dt.Rows(0)("Total_Expense"), 2) & "</Font> </a>", "-"), "-")
                Exp_Ent_SUN.Text = If(dt.Rows(0)("Sun_Expense") IsNot DBNull.Value, IIf(dt.Rows(0)("Sun_Expense") <> 0, "<a href'> <Font Color='Black'>" & AOCulture.gf_ApplyCurrencyFormat(dt.Rows(0)("Sun_Expense"), 2) & "</Font> </a>", "-"), "-")
                Exp_Ent_MON.Text = If(dt.Rows(0)("Mon_Expense") IsNot DBNull.Value, IIf(dt.Rows(0)("Mon_Expense") <> 0, "<a href'> <Font Color='Black'>" & AOCulture.gf_ApplyCurrencyFormat(dt.Rows(0)("Mon_Expense"), 2) & "</Font> </a>", "-"), "-")
                Exp_Ent_TUE.Text = If(dt.Rows(0)("Tue_Expense") IsNot DBNull.Value, IIf(dt.Rows(0)("Tue_Expense") <> 0, "<a href'> <Font Color='Black'>" & AOCulture.gf_ApplyCurrencyFormat(dt.Rows(0)("Tue_Expense"), 2) & "</Font> </a>", "-"), "-")
                Exp_Ent_Wed.Text = If(dt.Rows(0)("Wed_Expense") IsNot DBNull.Value, IIf(dt.Rows(0)("Wed_Expense") <> 0, "<a href'> <Font Color='Black'>" & AOCulture.gf_ApplyCurrencyFormat(dt.Rows(0)("Wed_Expense"), 2) & "</Font> </a>", "-"), "-")
                Exp_Ent_THU.Text = If(dt.Rows(0)("Thu_Expense") IsNot DBNull.Value, IIf(dt.Rows(0)("Thu_Expense") <> 0, "<a href'> <Font Color='Black'>" & AOCulture.gf_ApplyCurrencyFormat(dt.Rows(0)("Thu_Expense"), 2) & "</Font> </a>", "-"), "-")
                Exp_Ent_FRI.Text = If(dt.Rows(0)("Fri_Expense") IsNot DBNull.Value, IIf(dt.Rows(0)("Fri_Expense") <> 0, "<a href'> <Font Color='Black'>" & AOCulture.gf_ApplyCurrencyFormat(dt.Rows(0)("Fri_Expense"), 2) & "</Font> </a>", "-"), "-")
                Exp_Ent_SAT.Text = If(dt.Rows(0)("Sat_Expense") IsNot DBNull.Value, IIf(dt.Rows(0)("Sat_Expense") <> 0, "<a href'> <Font Color='Black'>" & AOCulture.gf_ApplyCurrencyFormat(dt.Rows(0)("Sat_Expense"), 2) & "</Font> </a>", "-"), "-")
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Header cells get "Sort by" tooltips. Data rows add their Total to _Total, store the slip id
    ''' in the row's hidden field, and hide the attachment icon unless flag_receipt is "1". The
    ''' placeholder row's null flag_receipt also hides the icon.
    ''' </summary>
    Private Sub gridEL_RowDataBound(sender As Object, e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles gridEL.RowDataBound
        Dim index As Integer
        Dim drv As DataRowView
        If e.Row.RowType = DataControlRowType.Header Then
            For index = 0 To gridEL.Columns.Count - 1
                e.Row.Cells(index).ToolTip = "Sort by " & gridEL.Columns(index).HeaderText
            Next
        Else
            Try
                If e.Row.RowType = DataControlRowType.DataRow Then

                    drv = e.Row.DataItem
                    _Total = _Total + If(Not drv("Total") Is DBNull.Value, drv("Total"), 0)

                    DirectCast(e.Row.FindControl("slipid"), HiddenField).Value = drv("time_expense_id").ToString

                    If drv("flag_receipt").ToString <> "1" Then
                        e.Row.FindControl("imgHasAtchmnt").Visible = False
                    End If
                End If
            Catch ex As Exception

            End Try
        End If
    End Sub
    ''' <summary>
    ''' The selected employee is kept in Session("TEselectedEmpID"), so later first loads restore it
    ''' through fp_FillEmployeeDD and cmdMe_Click.
    ''' </summary>
    Private Sub ddEmployee_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddEmployee.SelectedIndexChanged
        Me.hdnBufferState.Value = 0
        Call fp_SetExpenseLogWeek(False, True)
        gridTE_HiddenuserID.Value = ddEmployee.SelectedValue
        Session("TEselectedEmpID") = ddEmployee.SelectedValue
        Call lf_InitializeControls(True)
    End Sub
    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        Try
            ' Reset on every render so saves on the next postback can build image paths from it.
            Session("IMAGE_PATH") = "../AO_Images/"
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' After deleting, refreshes headings and summary, then reloads the grid for the selected day,
    ''' or the whole week when no day is held or the held day is the literal "#12:00:00 AM#", and
    ''' finally resets the header form.
    ''' </summary>
    Private Sub fp_DeleteTE(ByRef pTEID As Guid)
        Try
            Time_Expense.DeleteTE(pTEID)
            fp_SetWeekDayHeadings()
            fp_FillWeekSummary()


            If String.IsNullOrEmpty(HiddenContextDayDate.Value) OrElse HiddenContextDayDate.Value.Contains("#12:00:00 AM#") Then
                fp_FillELGrid()
            Else : fp_FillELGrid(AOCulture.gf_ConvertToSystemDate(Split(HiddenContextDayDate.Value, "*")(0)))
            End If

            lf_InitializeControls(False)
        Catch ex As Exception
            '-- ignore
        End Try
    End Sub

    Private Sub gridEL_RowCommand(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewCommandEventArgs) Handles gridEL.RowCommand
        Dim lsTEID As String
        Try
            ' Delete commands carry the slip id as text; Guid.Parse throws on bad text and the
            ' catch ignores it.
            If e.CommandName = "fp_DeleteTE" Then
                lsTEID = CType(e.CommandArgument, String)
                fp_DeleteTE(Guid.Parse(lsTEID))
            ElseIf e.CommandName = "fp_DownloadReciptTE" Then
                Dim lsPath As String
                ' Only the first row with a non-empty receipt path is used. In "HOST" mode the
                ' file is streamed in this response; otherwise a startup script opens it on the
                ' client through fp_LaunchDoc.
                Dim dt As DataTable = TypeHelper.gf_GetDataTable("SELECT project_id, isnull(flag_receipt,0) as flag_receipt,clc_display_receipt_attached from time_expense where time_expense_id='" & Guid.Parse(CStr(e.CommandArgument)).ToString & "'")
                For Each row In dt.Rows
                    lsPath = TEDetail.gf_GetReciptPath(row("clc_display_receipt_attached").ToString, row("project_id").ToString)
                    If Not String.IsNullOrEmpty(lsPath) Then
                        If Session("Mode") = "HOST" Then
                            Call Document.gf_DownloadFile(Response, lsPath)
                        Else
                            Me.ClientScript.RegisterStartupScript(Me.Page.GetType, "OpenDoc", "<script>fp_LaunchDoc('" & lsPath & "');</script>")
                        End If
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Splits HiddenContextDayDate at "*": part 0 is the day and part 1 the div name. A real day
    ''' loads that day's slips; the literal "#12:00:00 AM#" loads the whole week. A value without
    ''' "*" makes index 1 throw, and the catch ends the handler.
    ''' </summary>
    Private Sub cmdOneDay_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOneDay.Click
        Try
            If Split(HiddenContextDayDate.Value, "*")(0) IsNot Nothing AndAlso Not (Split(HiddenContextDayDate.Value, "*")(0).Trim = "#12:00:00 AM#".Trim) Then
                fp_FillELGrid(AOCulture.gf_ConvertToSystemDate(Split(HiddenContextDayDate.Value, "*")(0)))
                fp_ColorCodeWeeKDays(Split(HiddenContextDayDate.Value, "*")(1))
            Else
                fp_FillELGrid()
                fp_ColorCodeWeeKDays(Split(HiddenContextDayDate.Value, "*")(1))
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Only sets the heading label: "All" or the employee name, plus the weekday and date of the
    ''' selected day, with the month before the day only when the culture date format is MM/DD/YYYY.
    ''' The div name minus its last character is compared with TOTAL_DIV (for example "Wed_Div1"
    ''' becomes "WED_DIV"), and the total column leaves the label unchanged.
    ''' </summary>
    Private Sub fp_ColorCodeWeeKDays(ByRef pWeekDivSelected As String)
        Dim l_WeekContextDayDate As Date
        Try
            ' And evaluates both sides, so an empty div name throws in Substring and the catch
            ' leaves the label as it was.
            If Split(HiddenContextDayDate.Value, "*").Length > 0 And pWeekDivSelected.ToUpper.Substring(0, pWeekDivSelected.Length - 1) <> "TOTAL_DIV" Then
                If Split(HiddenContextDayDate.Value, "*")(0) = "#12:00:00 AM#" Then
                    lbl_EmpNameAndWeekDay.Text = If(ddEmployee.SelectedValue = Guid.Empty.ToString, "All", ddEmployee.SelectedItem.Text)
                Else
                    l_WeekContextDayDate = AOCulture.gf_ConvertToSystemDate(Split(HiddenContextDayDate.Value, "*")(0))
                    If AOCulture.MyCulture.DateFormat.ToUpper = "MM/DD/YYYY" Then
                        lbl_EmpNameAndWeekDay.Text = If(ddEmployee.SelectedValue = Guid.Empty.ToString, "All", ddEmployee.SelectedItem.Text) & " - " & l_WeekContextDayDate.DayOfWeek.ToString & ", " & l_WeekContextDayDate.ToString("MMMM") & " " & l_WeekContextDayDate.Day & "," & l_WeekContextDayDate.Year
                    Else
                        lbl_EmpNameAndWeekDay.Text = If(ddEmployee.SelectedValue = Guid.Empty.ToString, "All", ddEmployee.SelectedItem.Text) & " - " & l_WeekContextDayDate.DayOfWeek.ToString & ", " & l_WeekContextDayDate.Day & " " & l_WeekContextDayDate.ToString("MMMM") & " ," & l_WeekContextDayDate.Year
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' fp_SetExpenseLogWeek reloads the grid for the previously held day; setSeletctedDate then
    ''' maps the same weekday column onto the new week's date, and the second cmdOneDay_Click shows
    ''' that day.
    ''' </summary>
    Protected Sub cmdNextWeek_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNextWeek.Click
        fp_SetExpenseLogWeek(True, False)
        setSeletctedDate()
        cmdOneDay_Click(Nothing, Nothing)

    End Sub

    Protected Sub cmdThisWeek_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdThisWeek.Click
        ' Points the stored week at the client date, so the current-week branch of
        ' fp_SetExpenseLogWeek shows the week containing today.
        Session("TEWeekBegin") = Session("ClientDate").Date
        fp_SetExpenseLogWeek(False, True)
        setSeletctedDate()
        cmdOneDay_Click(Nothing, Nothing)
    End Sub

    Protected Sub cmdPreviousWeek_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPreviousWeek.Click
        fp_SetExpenseLogWeek(False, False)
        setSeletctedDate()
        cmdOneDay_Click(Nothing, Nothing)

    End Sub

    ''' <summary>
    ''' Parses the typed week text with the current culture and snaps it to the week start. The text
    ''' is rewritten with the day before the month, and the parsed start is stored in
    ''' Session("TEWeekBegin"). The grid is then refilled for the whole week, not a single day.
    ''' </summary>
    Protected Sub txtTEWeek_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTEWeek.TextChanged
        Try
            Me.hdnBufferState.Value = "0"
            Dim l_DateRef = Date.Parse(txtTEWeek.Text)
            Dim l_StartOfWeekDate As Date = fp_GetWeekStartDate(l_DateRef, CType(ViewState("StartOfWeek"), FirstDayOfWeek))
            txtTEWeek.Text = l_StartOfWeekDate.DayOfWeek.ToString.Substring(0, 3) & ", " & l_StartOfWeekDate.Day & " " & l_StartOfWeekDate.ToString("MMM") & ", " & l_StartOfWeekDate.Year
            Session("TEWeekBegin") = Date.Parse(txtTEWeek.Text)
            fp_SetWeekDayHeadings()
            fp_FillWeekSummary()
            fp_FillELGrid()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Selects the session user, or the employee stored in Session("TEselectedEmpID") when
    ''' hassession is True, then resets the week and the prefilled form. If the id is not in the
    ''' list, FindByValue returns Nothing, the exception is swallowed and the remaining steps are
    ''' skipped.
    ''' </summary>
    Protected Sub cmdMe_Click(ByVal sender As Object, ByVal e As System.EventArgs, Optional ByVal hassession As Boolean = False) Handles cmdMe.Click
        Dim lsID As String
        Try
            lsID = Session("gs_user_id").ToString
            If hassession Then lsID = Session("TEselectedEmpID").ToString
            ddEmployee.SelectedIndex = -1
            ddEmployee.Items.FindByValue(lsID).Selected = True
            fp_SetExpenseLogWeek(False, True)
            gridTE_HiddenuserID.Value = lsID
            lf_InitializeControls(True)
            ' Only a choice that did not come from the session is stored back, so a restored
            ' selection is left as it was.
            If Not hassession Then Session("TEselectedEmpID") = ddEmployee.SelectedValue
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds HiddenContextDayDate from the date label of the selected column, so paging keeps
    ''' the same weekday column but uses its new date. The div name minus its last character picks
    ''' the column, and an empty date leaves the value unchanged.
    ''' </summary>
    Private Sub setSeletctedDate()
        Dim lswtnames As String() = (Split(HiddenContextDayDate.Value, "*"))
        Dim l_strDayDivSelected As String = lswtnames(1)
        Dim lsSelectedDate As String = ""
        Select Case l_strDayDivSelected.ToUpper.Substring(0, l_strDayDivSelected.Length - 1)
            Case "SUN_DIV"
                lsSelectedDate = CType(Sun_Div1.FindControl("Sun_Date"), Label).Text
            Case "MON_DIV"
                lsSelectedDate = CType(Mon_Div1.FindControl("Mon_Date"), Label).Text
            Case "TUE_DIV"
                lsSelectedDate = CType(Tue_Div1.FindControl("Tue_Date"), Label).Text
            Case "WED_DIV"
                lsSelectedDate = CType(Wed_Div1.FindControl("Wed_Date"), Label).Text
            Case "THU_DIV"
                lsSelectedDate = CType(Thu_Div1.FindControl("Thu_Date"), Label).Text
            Case "FRI_DIV"
                lsSelectedDate = CType(Fri_Div1.FindControl("Fri_Date"), Label).Text
            Case "SAT_DIV"
                lsSelectedDate = CType(Sat_Div1.FindControl("Sat_Date"), Label).Text
            Case "TOTAL_DIV"
                lsSelectedDate = CType(Total_Div1.FindControl("Sat_Date"), Label).Text
        End Select
        If Not String.IsNullOrEmpty(lsSelectedDate) Then HiddenContextDayDate.Value = lsSelectedDate & "*" & l_strDayDivSelected
    End Sub

    ''' <summary>
    ''' Opens the receipt named in hdnreceiptName for the header's project; with no project chosen
    ''' nothing happens.
    ''' </summary>
    Protected Sub lnkrcpt_Click(sender As Object, e As EventArgs) Handles lnkrcpt.Click
        Dim lsPath As String
        Try
            If String.IsNullOrEmpty(gridTE_HiddenProjectHeader.Value) Then
                Exit Sub
            End If
            lsPath = TEDetail.gf_GetReciptPath(hdnreceiptName.Value, gridTE_HiddenProjectHeader.Value)
            If Not String.IsNullOrEmpty(lsPath) Then

                Me.ClientScript.RegisterStartupScript(Me.Page.GetType, "OpenDoc", "<script>fp_LaunchDoc('" & lsPath & "');</script>")
            End If
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Builds the record filter for the "Expense Card" report: an optional user_id condition plus
    ''' slip dates from the shown week start to six days later, both inclusive, in invariant
    ''' yyyyMMdd form. The filter ends with a trailing AND. When PrintReport returns an empty string
    ''' and a report document is stored under ReportDocument_Expense Card, a script opens
    ''' ReportCenter in a new window for it.
    ''' </summary>
    Private Sub RunReport()
        Try
            Dim ScopeIndex As Integer = 1
            Dim ReportName As String = "Expense Card"
            Dim LabelPromptFields() As String = {"selectedUser"}
            Dim LabelContentFields() As String = {""}
            Dim RecFormula As String = ""
            Dim WhereClause As String = ""

            ' The employee filter is skipped for a blank value or the empty-GUID "All" entry.
            If Not String.IsNullOrEmpty(ddEmployee.SelectedValue) And ddEmployee.SelectedValue <> Guid.Empty.ToString Then
                WhereClause = "{Report_DataTable.USERID}=""" & ddEmployee.SelectedValue & """ AND "
            End If

            ' txtTEWeek holds the week start label, which is converted to a system date before
            ' parsing.
            Dim dteSelectedDate As Date = Date.Parse(AOCulture.gf_ConvertToSystemDate(txtTEWeek.Text))
            Dim ReportSessionName As String = "ReportDocument_" & ReportName

            If Not String.IsNullOrEmpty(ddEmployee.SelectedValue) And ddEmployee.SelectedValue <> Guid.Empty.ToString Then
                RecFormula = " te.user_id='" & ddEmployee.SelectedValue & "'  AND  "

            End If
            RecFormula = RecFormula & " (te.slip_date >= '" & dteSelectedDate.ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & "' AND te.slip_date <= '" & dteSelectedDate.AddDays(6.0#).ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & "') AND "
            LabelContentFields(0) = """" & ddEmployee.SelectedItem.Text & """"


            If report.PrintReport(ReportName, ScopeIndex, Nothing, RecFormula, Nothing, Nothing, False, "", "") = String.Empty Then
                '-- Second Page / New Page
                If Not Session(ReportSessionName) Is Nothing Then
                    Page.ClientScript.RegisterClientScriptBlock(Me.GetType, "MyWin", _
                    "<script language=Javascript>window.open('../Main/ReportCenter.aspx?LoadApp=CONTEXTREPORT&SessionName=" & Server.UrlEncode(ReportSessionName) & "','Test','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');</script>")

                End If
            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Reads the client's configured start-of-week number. An empty result falls back to 1, which
    ''' is Sunday in FirstDayOfWeek; any other result is returned unchanged and converted where it
    ''' is used.
    ''' </summary>
    Private Function fp_getStartOfWeek()
        Dim tmpValue As Object

        tmpValue = "SELECT start_of_week_day_number FROM invoice_defaults WHERE ol_client_id = '" & Session("gs_ol_client") & "';"
        tmpValue = gf_ExecuteQueryScalar(CStr(tmpValue), HttpContext.Current.Session("cnGlobal"))
        If tmpValue = "" Then
            Return 1
        Else
            Return tmpValue
        End If

    End Function


End Class
