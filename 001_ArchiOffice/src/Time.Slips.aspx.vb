Imports ArchiOffice
#Region " Imports "

Imports System
Imports System.Web
Imports System.Web.UI.WebControls

#End Region

Partial Public Class Time1
    Inherits System.Web.UI.Page


#Region " Export To Report Event "


#End Region

#Region "Private Variables"
#End Region

#Region "      Display Context Menu for one day "
    ''' <summary>
    ''' Shows the slips for the day chosen from the context menu. HiddenContextDayDate holds
    ''' "date*divname", and only the part before the "*" is used here. That part is either a date in
    ''' the user's culture format or the "#12:00:00 AM#" marker, which means no single day, so the
    ''' grid is filled for the whole week. Any parse or conversion error is swallowed and the grid
    ''' stays as it was.
    ''' </summary>
    Private Sub cmdOneDay_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOneDay.Click
        Try
            Dim ldt_Date As DateTime
            ' The marker is compared as literal text. It is not parsed as a date, so it must match
            ' the hidden field exactly, apart from surrounding spaces.
            If Split(HiddenContextDayDate.Value, "*")(0) Is Nothing OrElse Split(HiddenContextDayDate.Value, "*")(0).Trim = "#12:00:00 AM#".Trim Then
                fp_FillTE_grid(Nothing)
                fp_ColorCodeWeeKDays(Split(HiddenContextDayDate.Value, "*")(0))
            Else
                ' AOCulture converts the culture-formatted text to a system date before the grid
                ' is filtered to that one day.
                ldt_Date = AOCulture.gf_ConvertToSystemDate(Split(HiddenContextDayDate.Value, "*")(0))
                fp_FillTE_grid(ldt_Date)
                ' The DateTime is passed to a ByRef String parameter, so it reaches
                ' fp_ColorCodeWeeKDays as its string form.
                fp_ColorCodeWeeKDays(ldt_Date)
            End If

        Catch ex As Exception

        End Try
    End Sub

#End Region

#Region "Color Code Week Days"
    ''' <summary>
    ''' Sets the heading label to the employee name and, when one day is chosen, that day's long
    ''' date. The label text comes from HiddenContextDayDate; the argument only serves the TOTAL_DIV
    ''' check.
    ''' </summary>
    Private Sub fp_ColorCodeWeeKDays(ByRef pWeekDivSelected As String)
        Try
            ' "And" evaluates both sides. The argument's last character is dropped before the
            ' check, so "Total_Div1" becomes "TOTAL_DIV". An empty argument makes Substring throw;
            ' the Catch swallows it and the label is left unchanged.
            If Split(HiddenContextDayDate.Value, "*").Length > 0 _
                                   And pWeekDivSelected.ToUpper.Substring(0, pWeekDivSelected.Length - 1) <> "TOTAL_DIV" Then
                If Split(HiddenContextDayDate.Value, "*")(0) = "#12:00:00 AM#" Then
                    ' The Guid.Empty value in ddEmployee is the "All employees" entry, so the
                    ' label shows "All" with no date.
                    lbl_EmpNameAndWeekDay.Text = If(ddEmployee.SelectedValue = Guid.Empty.ToString, "All", ddEmployee.SelectedItem.Text)
                Else
                    Dim ldt_Date = AOCulture.gf_ConvertToSystemDate(Split(HiddenContextDayDate.Value, "*")(0))
                    ' Only an MM/DD/YYYY culture gets month-first text, "Name - DayOfWeek,
                    ' MonthName Day,Year". Every other format gets day-first text, "Name -
                    ' DayOfWeek, Day MonthName ,Year".
                    If AOCulture.MyCulture.DateFormat.ToUpper = "MM/DD/YYYY" Then
                        lbl_EmpNameAndWeekDay.Text = If(ddEmployee.SelectedValue = Guid.Empty.ToString, "All", ddEmployee.SelectedItem.Text) & " - " & ldt_Date.DayOfWeek.ToString & ", " & ldt_Date.ToString("MMMM") & " " & ldt_Date.Day & "," & ldt_Date.Year
                    Else
                        lbl_EmpNameAndWeekDay.Text = If(ddEmployee.SelectedValue = Guid.Empty.ToString, "All", ddEmployee.SelectedItem.Text) & " - " & ldt_Date.DayOfWeek.ToString & ", " & ldt_Date.Day & " " & ldt_Date.ToString("MMMM") & " ," & ldt_Date.Year
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
#End Region

#Region "Re-load Prg After PostBack"
    ''' <summary>
    ''' Session("IMAGE_PATH") is read by btnNew_Click to build the completion image path. It is
    ''' reset on every render, so any later postback finds it already set.
    ''' </summary>
    Private Sub Time1_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        Try
            Session("IMAGE_PATH") = "../AO_Images/"
        Catch ex As Exception

        End Try
    End Sub
#End Region

#Region "Grid Level Events"
    ''' <summary>
    ''' The delete button's CommandArgument carries the slip's time_expense_id as text. A value that
    ''' is not a Guid makes Guid.Parse throw, and the error is swallowed without deleting anything.
    ''' </summary>
    Private Sub gridTE_RowCommand(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewCommandEventArgs) Handles gridTE.RowCommand
        Try
            If e.CommandName = "fp_DeleteTE" Then
                Dim ColumnValue As String = CType(e.CommandArgument, String)
                fp_DeleteTE(Guid.Parse(ColumnValue))
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Runs once per bound grid row and adds that row's hours to the page's _Hours running total.
    ''' It also copies the slip id into the row's SlipID hidden field.
    ''' </summary>
    Private Sub gridTE_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles gridTE.RowDataBound
        Try
            If (e.Row.RowType = DataControlRowType.DataRow) Then

                Dim objrowview As System.Data.DataRowView

                objrowview = CType(e.Row.DataItem, System.Data.DataRowView)
                ' A DBNull hours value counts as 0, so empty rows leave the running total
                ' unchanged.
                _Hours += If(objrowview("Hours") IsNot DBNull.Value, objrowview("Hours"), 0)

                CType(e.Row.FindControl("SlipID"), HiddenField).Value = objrowview("time_expense_id").ToString

            End If
        Catch ex As Exception

        End Try
    End Sub

#End Region

#Region " Delete Function Called "
    ''' <summary>
    ''' Deletes the slip first, then rebuilds the day headings, the week summary and the grid. This
    ''' order ensures every refreshed view is built without the removed slip.
    ''' </summary>
    Private Sub fp_DeleteTE(ByRef pTEID As Guid)
        Try

            Time_Expense.DeleteTE(pTEID)
            fp_SetWeekDayHeadings()
            fp_FillWeekSummary()
            ' An empty hidden field, or one holding the whole-week marker, reloads the whole week.
            ' Otherwise the grid reloads for the day that was selected.
            If String.IsNullOrEmpty(HiddenContextDayDate.Value) OrElse HiddenContextDayDate.Value.Contains("#12:00:00 AM#") = True Then
                fp_FillTE_grid(Nothing)
            Else
                Dim ldt_Date = AOCulture.gf_ConvertToSystemDate(Split(HiddenContextDayDate.Value, "*")(0))
                fp_FillTE_grid(ldt_Date)
            End If
            'Initialize Control On Grid After Data Update
            lf_InitializeControls(False)
        Catch ex As Exception
            ' Any failure during the delete or the refresh shows a client-side message instead of
            ' an error page. The script is registered under the type and key "Alert Message",
            ' which is the same key the save messages use.
            Page.ClientScript.RegisterClientScriptBlock( _
                                GetType(ContactEdit), _
                                "Alert Message", _
                                "<script language=Javascript> gf_DisplayUpdateAddMessage('Time Slip could not be deleted.','MID'); </script>" _
                                            )
        End Try
    End Sub
#End Region

#Region "Display Current User System"
    ''' <summary>
    ''' Selects an employee in ddEmployee and reloads the time card week for them. When hassession
    ''' is False it selects the signed-in user and remembers that choice in
    ''' Session("TEselectedEmpID"). When it is True it restores the employee already stored there.
    ''' </summary>
    Protected Sub cmdMe_Click(ByVal sender As System.Object, ByVal e As System.EventArgs, Optional ByVal hassession As Boolean = False) Handles cmdMe.Click
        Dim lGuid_UserID As String
        Try
            lGuid_UserID = Session("gs_user_id").ToString
            If hassession = True Then
                lGuid_UserID = Session("TEselectedEmpID").ToString
            End If
            ' The old selection is cleared first so that marking another item Selected does not
            ' leave two items selected in the DropDownList.
            ddEmployee.SelectedIndex = -1
            ' FindByValue returns Nothing when the id is not in the list. The call then throws,
            ' and the rest of this handler is skipped.
            ddEmployee.Items.FindByValue(lGuid_UserID).Selected = True

            Me.fp_SetTimeCardWeek(False, True, IsPostBack)
            ' gridTE_HiddenuserID is the employee id that btnNew_Click later writes onto saved
            ' slips.
            gridTE_HiddenuserID.Value = ddEmployee.SelectedValue
            'Initialize Control On Grid After Data Update
            lf_InitializeControls(True)
            If hassession = False Then
                Session("TEselectedEmpID") = ddEmployee.SelectedValue
            End If

        Catch ex As Exception

        End Try
    End Sub

#End Region

#Region " Add New TE "

    ''' <summary>
    ''' Saves the header row as a new slip or as an update to the slip in Hidden_TEID, depending on
    ''' HiddenTE_UpdateType. listTE collects the name of each property that is set, and it becomes
    ''' ParamList, the list of fields CreateUpdateTimeExpense persists.
    ''' bIsClientStatusChangeToCharge marks the slip incomplete when job code, phase, hours, project
    ''' or a positive total is missing.
    ''' </summary>
    Protected Sub btnNew_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnNew.Click
        Try
            hdnBufferState.Value = 0
            Dim bIsChargeStatusChangeToNoCharge As Boolean
            Dim bIsClientStatusChangeToCharge As Boolean
            Dim objTimeExpense As New Time_Expense
            Dim bypassCheck As Boolean = False
            Dim UsrTaskFlag As Boolean = False
            Dim listTE As System.Collections.ArrayList
            listTE = New System.Collections.ArrayList
            ' Copy data into BO.TimeExpense
            If Not String.IsNullOrEmpty(gridTE_HiddenuserID.Value) Then
                If gridTE_HiddenuserID.Value <> Guid.Empty.ToString Then
                    If Not Guid.TryParse(gridTE_HiddenuserID.Value, objTimeExpense.user_id) Then Exit Sub
                End If
            Else
                Exit Sub
            End If

            ' Guid.Parse throws for an update whose Hidden_TEID is empty or invalid; the outer
            ' Catch then reports that the save failed.
            objTimeExpense.time_expense_id = If(HiddenTE_UpdateType.Value = "NEW", Guid.NewGuid(), Guid.Parse(Hidden_TEID.Value))
            listTE.Add("time_expense_id")
            objTimeExpense.ol_client_id = 1
            listTE.Add("ol_client_id")

            If HiddenTE_UpdateType.Value = "NEW" Then
                objTimeExpense.State = BoState.[New]

                bypassCheck = True

                Guid.TryParse(Session("gs_user_id").ToString, objTimeExpense.created_by_id)
                listTE.Add("created_by_id")
            Else
                objTimeExpense.State = BoState.Old
            End If

            listTE.Add("modified_by_id")

            If objTimeExpense.State = BoState.Old Then
                ' For an update, the stored row is loaded into the object first. Fields the form
                ' does not set keep their saved values, and the job code, project, rate type and
                ' charge status checks below compare against what is stored.
                Dim sqlData As DataTable = Time_Expense.gf_GetTimeExpenseDetail(objTimeExpense.time_expense_id)
                For Each drow In sqlData.Rows
                    If Not drow Is Nothing Then
                        TypeHelper.gf_FillObjectProperties(objTimeExpense, CType(drow, DataRow))
                        Exit For
                    End If
                Next
            End If

            ' modified_by_id and every field after it are assigned after the load, so values from
            ' the stored row cannot overwrite them.
            Guid.TryParse(Session("gs_user_id").ToString, objTimeExpense.modified_by_id)

            If Not String.IsNullOrEmpty(txtSlipDateheader.Text) Then
                objTimeExpense.slip_date = AOCulture.gf_ConvertToSystemDate(txtSlipDateheader.Text)
            Else
                ' A blank header date saves the slip on the current day.
                objTimeExpense.slip_date = Today
            End If
            listTE.Add("slip_date")

            If Not String.IsNullOrWhiteSpace(txtJobCodeHeader.Text) Then


                ' A job code name typed without a matching hidden id changes nothing. When a
                ' different id is chosen, UsrTaskFlag is set so gf_SetJobCodeRate can react to the
                ' change.
                If gridTE_HiddenJobCodeHeader.Value.Trim <> "" Then
                    If objTimeExpense.job_code_id.ToString <> gridTE_HiddenJobCodeHeader.Value Then
                        UsrTaskFlag = True
                    End If
                    objTimeExpense.job_code_id = Guid.Parse(gridTE_HiddenJobCodeHeader.Value)
                    listTE.Add("job_code_id")
                    objTimeExpense.clc_display_jobcodename = txtJobCodeHeader.Text
                    listTE.Add("clc_display_jobcodename")
                End If

            Else
                ' No job code marks the slip incomplete. For an existing slip it also clears the
                ' stored job code.
                bIsClientStatusChangeToCharge = True
                If objTimeExpense.State = BoState.Old Then
                    objTimeExpense.job_code_id = Guid.Empty
                    listTE.Add("job_code_id")
                    objTimeExpense.clc_display_jobcodename = Nothing
                    listTE.Add("clc_display_jobcodename")
                End If
            End If
            If Not String.IsNullOrWhiteSpace(txtPhaseHeader.Text) Then


                ' The phase follows the same rules as the job code. old_phase_id is filled from
                ' hdnOldPhaseID when that field is not empty, but it is not added to listTE.
                If gridTE_HiddenPhaseHeader.Value.Trim <> "" Then
                    objTimeExpense.phase_id = Guid.Parse(gridTE_HiddenPhaseHeader.Value)
                    listTE.Add("phase_id")
                    objTimeExpense.clc_display_phasename = txtPhaseHeader.Text
                    listTE.Add("clc_display_phasename")
                    If hdnOldPhaseID.Value <> "" Then
                        objTimeExpense.old_phase_id = Guid.Parse(hdnOldPhaseID.Value)
                    End If
                End If

            Else
                bIsClientStatusChangeToCharge = True

                If objTimeExpense.State = BoState.Old Then
                    objTimeExpense.phase_id = Guid.Empty
                    listTE.Add("phase_id")
                    objTimeExpense.clc_display_phasename = Nothing
                    listTE.Add("clc_display_phasename")
                End If
            End If


            objTimeExpense.clc_display_user_name = ddEmployee.SelectedItem.Text
            listTE.Add("clc_display_user_name")
            ' user_id is parsed again from the same hidden field. For the Guid.Empty id it stays
            ' empty.
            Guid.TryParse(gridTE_HiddenuserID.Value, objTimeExpense.user_id)
            listTE.Add("user_id")

            objTimeExpense.slip_type_id = 1
            listTE.Add("slip_type_id")

            ' IsNumeric filters out text before Decimal.TryParse runs. Blank or non-numeric hours
            ' mark the slip incomplete and leave hours at the loaded or default value, without
            ' adding it to listTE.
            If Not String.IsNullOrEmpty(txtHoursHeader.Text) AndAlso IsNumeric(txtHoursHeader.Text) Then
                Decimal.TryParse(txtHoursHeader.Text, objTimeExpense.hours)
                listTE.Add("hours")
            Else
                bIsClientStatusChangeToCharge = True
            End If

            ' A stored rate_type_id of 2 is kept as it is; any other value is forced to 1.
            If objTimeExpense.rate_type_id <> 2 Then
                objTimeExpense.rate_type_id = 1
                listTE.Add("rate_type_id")
            End If

            ' A charge_status_id of -1 survives unless the box is checked. For example, a stored
            ' -1 with the box unchecked stays -1 and is not saved; with the box checked it becomes
            ' 1. Any other status simply follows the checkbox, 1 for checked and 0 for unchecked.
            If objTimeExpense.charge_status_id <> -1 Then
                If chkChargeHeader.Checked = True Then
                    objTimeExpense.charge_status_id = 1
                    listTE.Add("charge_status_id")
                Else
                    objTimeExpense.charge_status_id = 0
                    listTE.Add("charge_status_id")
                End If
            ElseIf objTimeExpense.charge_status_id = -1 AndAlso chkChargeHeader.Checked = True Then
                objTimeExpense.charge_status_id = 1
                listTE.Add("charge_status_id")
            End If
            objTimeExpense.description = txtDescriptionHeader.Text
            listTE.Add("description")
            If objTimeExpense.State = BoState.[New] Then
                objTimeExpense.create_date = DateTime.Now
                listTE.Add("create_date")
            End If

            objTimeExpense.modify_date = DateTime.Now
            listTE.Add("modify_date")

            If objTimeExpense.State = BoState.[New] Then
                ' Only a new slip gets its cost_rate, read from User_Hr for the slip's user, with
                ' a null rate read as 0. An update keeps the cost rate loaded with the slip.
                objTimeExpense.cost_rate = gf_ExecuteQueryScalar("SELECT isnull(Cost_rate,0) FROM User_Hr WHERE User_ID='" & objTimeExpense.user_id.ToString & "'", Session("cnGlobal"))
                listTE.Add("cost_rate")
            End If


            ' These computed copies are taken before SetTotals runs, so they carry total and hours
            ' as they stand at this point.
            objTimeExpense.clc_total = objTimeExpense.total
            listTE.Add("clc_total")
            objTimeExpense.clc_time_hours = objTimeExpense.hours
            listTE.Add("clc_time_hours")
            objTimeExpense.clc_time_total = objTimeExpense.total
            listTE.Add("clc_time_total")

            ' A task is stored only when the task flag is "1" and both the task id and its name
            ' are present. Otherwise an update clears the task, while a new slip is left without
            ' one.
            If Hiddenusertaskfortask.Value.Trim = "1" AndAlso Not String.IsNullOrEmpty(Hiddentask.Value.Trim) AndAlso Not String.IsNullOrEmpty(txttask.Text) Then
                objTimeExpense.task_id = New Guid(Hiddentask.Value.Trim)
                listTE.Add("task_id")
                objTimeExpense.clc_display_taskname = txttask.Text
                listTE.Add("clc_display_taskname")

            Else
                If HiddenTE_UpdateType.Value <> "NEW" Then
                    objTimeExpense.task_id = Guid.Empty
                    listTE.Add("task_id")
                    objTimeExpense.clc_display_taskname = ""
                    listTE.Add("clc_display_taskname")
                End If
            End If

            ' State is set again from HiddenTE_UpdateType after the load, so the save path matches
            ' the update type.
            If HiddenTE_UpdateType.Value = "NEW" Then
                objTimeExpense.State = BoState.[New]
            Else
                objTimeExpense.State = BoState.Old
            End If

            ' A change of project also sets UsrTaskFlag before the job code rate is recalculated.
            If gridTE_HiddenProjectHeader.Value <> objTimeExpense.project_id.ToString Then
                UsrTaskFlag = True
            End If

            ' If gf_setProjectInfo returns False, the slip is marked incomplete.
            If TimeAndExpense.gf_setProjectInfo(gridTE_HiddenProjectHeader.Value, objTimeExpense, listTE) = False Then
                bIsClientStatusChangeToCharge = True
            End If

            gf_SetJobCodeRate(objTimeExpense, listTE, UsrTaskFlag, False, bIsChargeStatusChangeToNoCharge)

            ' The five tax fields are only added to the saved list when ApplyTax returns True.
            If TEDetail.ApplyTax(objTimeExpense) = True Then
                listTE.Add("tax_method")
                listTE.Add("tax1")
                listTE.Add("tax2")
                listTE.Add("flag_tax1")
                listTE.Add("flag_tax2")
            End If

            TEDetail.SetTotals(objTimeExpense)
            listTE.Add("total")
            listTE.Add("total_with_tax")

            ' A total of zero or less marks the slip incomplete even when every field was filled.
            If objTimeExpense.total <= 0 Then
                bIsClientStatusChangeToCharge = True

            End If
            ' The incomplete image wins over the charge status. A complete slip with status 1 gets
            ' the complete image and one with status 0 gets the no-charge image. With status -1
            ' the image is not set and not saved.
            If bIsClientStatusChangeToCharge = True Then
                objTimeExpense.completion_image = Session("IMAGE_PATH") & "slip_incomplete.png"
                listTE.Add("completion_image")
            Else
                If objTimeExpense.charge_status_id = 1 Then
                    objTimeExpense.completion_image = Session("IMAGE_PATH") & "slip_complete.png"
                    listTE.Add("completion_image")
                ElseIf objTimeExpense.charge_status_id = 0 Then

                    objTimeExpense.completion_image = Session("IMAGE_PATH") & "slip_nocharge.png"
                    listTE.Add("completion_image")
                End If
            End If

            objTimeExpense.ParamList = listTE
            ' The state is captured before saving so the message can say "Saved" for a new slip
            ' and "Updated" for an existing one.
            Dim vState As BoState = objTimeExpense.State

            If HiddenTE_UpdateType.Value = "NEW" Then
                objTimeExpense.CreateUpdateTimeExpense()
            Else
                ' After an update the form is switched back to "NEW", so the next click creates a
                ' new slip unless another slip is loaded for editing.
                objTimeExpense.CreateUpdateTimeExpense(True)
                HiddenTE_UpdateType.Value = "NEW"
            End If
            fp_SetWeekDayHeadings()
            fp_FillWeekSummary()

            'Initialize Control On Grid After Data Update
            lf_InitializeControls(False)

            Page.ClientScript.RegisterClientScriptBlock( _
                                GetType(ContactEdit), _
                                "Alert Message", _
                                String.Concat("<script language=Javascript> gf_DisplayUpdateAddMessage('", If(vState = BoState.[New], "Time Slip Saved Successfully.", "Time Slip Updated Successfully."), "','MID'); </script>") _
                                            )

            ' The grid is refilled for the saved slip's date, so the user sees the day they just
            ' posted to.
            fp_FillTE_grid(objTimeExpense.slip_date)
        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock( _
                                GetType(ContactEdit), _
                                "Alert Message", _
                                "<script language=Javascript> gf_DisplayUpdateAddMessage('Time Slip could not be saved.','MID'); </script>" _
                                            )
        Finally
        End Try
    End Sub
#End Region

#Region " Navigate To Perticular Grid Page "
    ''' <summary>
    ''' Changing the grid page reloads the grid with no day filter.
    ''' </summary>
    Protected Sub gridTE_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles gridTE.PageIndexChanging
        gridTE.PageIndex = e.NewPageIndex
        fp_FillTE_grid(Nothing)
    End Sub
#End Region

#Region "  Print and Export Reports "

    ''' <summary>
    ''' Rewrites HiddenContextDayDate as "date*divname", taking the date from the label of the day
    ''' div named after the "*". The last character of the name is dropped, so "Mon_Div1" becomes
    ''' "MON_DIV". A value with no "*" throws here without being caught. A name that matches no case
    ''' leaves the field unchanged.
    ''' </summary>
    Private Sub setSeletctedDate()
        Dim sWeekDay As String = Split(HiddenContextDayDate.Value, "*")(1)
        Dim sStartDate As String
        Select Case sWeekDay.ToUpper.Substring(0, sWeekDay.Length - 1)
            Case "SUN_DIV"
                sStartDate = CType(Sun_Div1.FindControl("Sun_Date"), Label).Text
            Case "MON_DIV"
                sStartDate = CType(Mon_Div1.FindControl("Mon_Date"), Label).Text
            Case "TUE_DIV"
                sStartDate = CType(Tue_Div1.FindControl("Tue_Date"), Label).Text
            Case "WED_DIV"
                sStartDate = CType(Wed_Div1.FindControl("Wed_Date"), Label).Text
            Case "THU_DIV"
                sStartDate = CType(Thu_Div1.FindControl("Thu_Date"), Label).Text
            Case "FRI_DIV"
                sStartDate = CType(Fri_Div1.FindControl("Fri_Date"), Label).Text
            Case "SAT_DIV"
                sStartDate = CType(Sat_Div1.FindControl("Sun_Date"), Label).Text
            Case "TOTAL_DIV"
                sStartDate = CType(Total_Div1.FindControl("Sat_Date"), Label).Text
        End Select
        If Not String.IsNullOrEmpty(sStartDate) Then
            HiddenContextDayDate.Value = sStartDate & "*" & sWeekDay
        End If
    End Sub
    ''' <summary>
    ''' Prints the "Time Card" report for the week shown in txtTEWeek. The selected employee is
    ''' added to the filter unless the "All" (all-zero Guid) entry is chosen. Errors are swallowed.
    ''' </summary>
    Private Sub RunReport()
        Try

            Dim i As Integer
            Dim rptname As String
            Dim rptpath As String
            Dim newstr As String
            Dim whereclause As String
            Dim ldt_fromdate As Date

            i = 0
            rptname = "Time Card"

            ldt_fromdate = DateTime.Parse(AOCulture.gf_ConvertToSystemDate(txtTEWeek.Text))

            If Not String.IsNullOrEmpty(ddEmployee.SelectedValue) And Not ddEmployee.SelectedValue = "00000000-0000-0000-0000-000000000000" Then
                whereclause = " te.user_id='" & ddEmployee.SelectedValue.Replace("'", "''") & "'  AND  "
            End If
            ' The range runs inclusively from the week start to six days later, seven days in all.
            ' Both dates are written as invariant yyyyMMdd text, so the culture does not change
            ' the filter.
            whereclause = whereclause & " (te.slip_date >= '" & ldt_fromdate.ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & "' AND te.slip_date <= '" & ldt_fromdate.AddDays(6).ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & "') AND "

            newstr = "ReportDocument_" & rptname

            If report.PrintReport(rptname, CShort(i), Nothing, whereclause, Nothing, Nothing, False) = String.Empty Then
            End If
        Catch ex As Exception

        End Try
    End Sub

#End Region

#Region " Changes for TS11 "

    ''' <summary>
    ''' Snaps any date typed into txtTEWeek back to the start of its week, using the start day kept
    ''' in ViewState("StartOfWeek"). The box is then rewritten in "Ddd, d MMM, yyyy" form, and the
    ''' headings, summary and whole-week grid are rebuilt in that order.
    ''' </summary>
    Private Sub txtTEWeek_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTEWeek.TextChanged
        Try
            hdnBufferState.Value = 0
            Dim dtTemp As DateTime = DateTime.Parse(AOCulture.gf_ConvertToSystemDate(txtTEWeek.Text))
            Dim sdtOfWeek As DateTime = fp_GetWeekStartDate(dtTemp, ViewState("StartOfWeek"))

            txtTEWeek.Text = sdtOfWeek.DayOfWeek.ToString.Substring(0, 3) & ", " & sdtOfWeek.Day & " " & sdtOfWeek.ToString("MMM") & ", " & sdtOfWeek.Year

            ' The rewritten text is parsed back into Session("TEWeekBegin"), while
            ' ViewState("TEWeek") keeps the DateTime itself.
            Session("TEWeekBegin") = DateTime.Parse(txtTEWeek.Text)
            ViewState("TEWeek") = sdtOfWeek

            fp_SetWeekDayHeadings()
            fp_FillWeekSummary()
            fp_FillTE_grid(Nothing)

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Reads the start-of-week day number from invoice_defaults for the session's client, with any
    ''' quotes in the client value doubled. An empty result falls back to 1.
    ''' </summary>
    Private Function fp_getStartOfWeek()
        Dim Query = "SELECT start_of_week_day_number FROM invoice_defaults WHERE ol_client_id = '" & Replace(CStr(Session("gs_ol_client")), "'", "''") & "';"
        fp_getStartOfWeek = gf_ExecuteQueryScalar(Query, HttpContext.Current.Session("cnGlobal"))

        If fp_getStartOfWeek = "" Then
            fp_getStartOfWeek = 1
        End If

    End Function
#End Region

End Class
