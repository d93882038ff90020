' Builds a time or expense slip from the page's form controls and saves it through the slip object
' held in Session. Each field written onto that object also has its column name appended to a
' parameter list, and the save call receives that list with the object. Missing required inputs
' mark the slip Incomplete, which sets its stored status image and the on-page status label.
' Approval fields are added only after the main fill, and only when requested. After the save the
' page shows a message, reloads the slip grid and records the slip type in the user's preferences,
' while lf_DeleteRecipt removes a receipt file from a project's receipt folder.
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI

Partial Public Class TEDetail
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Fills and saves the current slip. When setApproved is True and the slip ends up complete or
    ''' no-charge, approver, date and charge status are also written. Any exception skips the rest
    ''' of the save path and shows an alert, and the Finally block always logs the page view.
    ''' </summary>
    Private Sub fp_CreateUpdate_TimeExpense(Optional ByVal setApproved As Boolean = False)



        Try
            '*** Get the current instance from the Session
            Dim _timeexpObj As Time_Expense = Session("_timeExpObj")
            '*** Create new empty List used to save the Custom BO Params 
            Dim _newParamList As New ArrayList
            ' Defaults to True, so a state that is neither New nor Old is saved as an update.
            ' Insert versus update is decided from _timeexpenseObj's state, while the field-level
            ' checks below read the Session instance's State.
            Dim _IsUpdate As Boolean = True
            Dim isIncomplete As Boolean = False
            ' Stays False unless optTime is checked, so any other choice is saved as an expense
            ' slip (slip_type_id 2).
            Dim IsTimeSlip As Boolean
            Dim StoredState As BoState


            If optTime.Checked Then
                IsTimeSlip = True
                _istime = True
            End If
            '' we are in a new 
            If _timeexpenseObj.State = BoState.New Then
                _IsUpdate = False
                ' TryParse leaves created_by_id as Guid.Empty when the session user id is not a
                ' valid GUID text.
                Guid.TryParse(CStr(Session("gs_user_id")), _timeexpObj.created_by_id)
                _newParamList.Add("created_by_id")
            ElseIf _timeexpenseObj.State = BoState.Old Then
                _IsUpdate = True
            End If

            '*** Fill mandatory fields and controls and create new UID for new BO
            _timeexpObj.modified_by_id = _timeexpObj.created_by_id
            ' This is a provisional value; the edit path below overwrites modified_by_id with the
            ' current session user.
            _newParamList.Add("modified_by_id")

            ' Editing is allowed when the user holds the "edit_all" right or the slip's employee
            ' is the current user. With _canEdit 0 the whole field block is skipped, and the list
            ' carries only created_by_id (new slips), modified_by_id, any approval fields and, on
            ' updates, time_expense_id.
            Dim _canEdit As Integer
            If LorleNia.Security.gf_GetOneSecurity(LorleNia.Security.SecModules.TimeExpense, "edit_all") = False _
                AndAlso Session("gs_user_id").ToString() <> HiddenEmpName.Value Then
                _canEdit = 0
            Else
                _canEdit = 1
            End If
            ' The Integer converts to Boolean here, so 1 enters the block and 0 skips it.
            If (_canEdit) Then
                '' we are in a new 
                If _timeexpObj.State = BoState.New Then
                    ' A new slip gets its key only inside the edit block, right before the fields
                    ' that depend on it are listed.
                    _timeexpObj.time_expense_id = Guid.NewGuid()
                    _newParamList.Add("time_expense_id")
                Else
                    _timeexpObj.time_expense_id = _timeexpObj.time_expense_id
                    _newParamList.Add("time_expense_id")
                End If
                ' An empty or blank date falls back to today, and the textbox is rewritten so the
                ' page shows the date that was saved.
                If String.IsNullOrEmpty(txtDate.Text) Or String.IsNullOrWhiteSpace(txtDate.Text) Then
                    txtDate.Text = AOCulture.gf_ApplyDateTimeFormat(Today, AOCulture.Format.AODate)
                End If
                _timeexpObj.slip_date = AOCulture.gf_ConvertToSystemDate(txtDate.Text)
                _newParamList.Add("slip_date")
                _timeexpObj.ol_client_id = 1
                _newParamList.Add("ol_client_id")
                ' 1 means time and 2 means expense; the _istime reset and the UserTEPref update
                ' after the save depend on this mapping.
                _timeexpObj.slip_type_id = If(IsTimeSlip = False, 2, 1)
                _newParamList.Add("slip_type_id")

                ' Every missing required piece (employee, phase, job code, hours, rate, expense
                ' type, zero total, project) sets isIncomplete, which marks the slip Incomplete.
                ' Cleared values are written back only for existing slips; a new slip just leaves
                ' them unset.
                If (HiddenEmpName.Value.Trim() <> "" AndAlso HiddenEmpName.Value <> Guid.Empty.ToString()) Then
                    ' Guid.Parse throws on malformed text, which lands in the outer Catch and
                    ' aborts the save with the failure alert.
                    _timeexpObj.user_id = Guid.Parse(HiddenEmpName.Value)
                    _newParamList.Add("user_id")
                    _timeexpObj.clc_display_user_name = txtEmpName.Text
                    _newParamList.Add("clc_display_user_name")
                Else
                    isIncomplete = True
                    If _timeexpObj.State = BoState.Old Then
                        _timeexpObj.user_id = Guid.Empty
                        _newParamList.Add("user_id")
                        _timeexpObj.clc_display_user_name = Nothing
                        _newParamList.Add("clc_display_user_name")
                    End If
                End If

                ' Requires a GUID in Session("gs_user_id"); a missing or malformed value throws
                ' and aborts the save.
                _timeexpObj.modified_by_id = Guid.Parse(CStr(Session("gs_user_id")))
                _newParamList.Add("modified_by_id")


                ' A phase counts only when both its hidden id and its visible name are filled, so
                ' clearing the textbox alone also marks the slip Incomplete.
                If (HiddenPhaseName.Value.Trim() <> "" AndAlso _
                    HiddenPhaseName.Value <> Guid.Empty.ToString() AndAlso txtPhaseName.Text <> "") Then
                    _timeexpObj.phase_id = Guid.Parse(HiddenPhaseName.Value)
                    _newParamList.Add("phase_id")
                    _timeexpObj.clc_display_phasename = txtPhaseName.Text
                    _newParamList.Add("clc_display_phasename")
                    If Not hdnOldPhaseID.Value = "" Then
                        _timeexpObj.old_phase_id = Guid.Parse(hdnOldPhaseID.Value)
                    End If
                Else
                    isIncomplete = True
                    If _timeexpObj.State = BoState.Old Then
                        _timeexpObj.phase_id = Nothing
                        _newParamList.Add("phase_id")
                        _timeexpObj.clc_display_phasename = ""
                        _newParamList.Add("clc_display_phasename")
                    End If
                End If

                If (HiddenJobCodeName.Value.Trim() <> "" AndAlso _
                    HiddenJobCodeName.Value <> Guid.Empty.ToString() AndAlso txtJobCodeName.Text <> "") Then
                    _timeexpObj.job_code_id = Guid.Parse(HiddenJobCodeName.Value)
                    _newParamList.Add("job_code_id")
                    _timeexpObj.clc_display_jobcodename = txtJobCodeName.Text
                    _newParamList.Add("clc_display_jobcodename")

                Else
                    isIncomplete = True
                    If _timeexpObj.State = BoState.Old Then
                        _timeexpObj.job_code_id = Guid.Empty
                        _newParamList.Add("job_code_id")
                        _timeexpObj.clc_display_jobcodename = ""
                        _newParamList.Add("clc_display_jobcodename")
                    End If
                End If
                ' IsNumeric guards the parse. Empty or non-numeric text stores 0 hours and marks
                ' the slip Incomplete, and hours is listed in both cases.
                If (Not String.IsNullOrEmpty(txtHours.Text) AndAlso IsNumeric(txtHours.Text)) Then
                    Decimal.TryParse(txtHours.Text, _timeexpObj.hours)
                    _newParamList.Add("hours")
                Else
                    isIncomplete = True
                    _timeexpObj.hours = 0
                    _newParamList.Add("hours")
                End If

                ' rate_type_id 2 is treated as a flat rate when the total is computed; any other
                ' value multiplies hours by rate.
                _timeexpObj.rate_type_id = ddRateType.SelectedValue
                _newParamList.Add("rate_type_id")
                _timeexpObj.charge_status_id = ddChargeStatus.SelectedValue
                _newParamList.Add("charge_status_id")

                _timeexpObj.description = txtDescription.Text
                _newParamList.Add("description")
                _timeexpObj.notes = txtNotes.Text
                _newParamList.Add("notes")

                ' PST and GST
                If (_timeexpObj.job_code_id <> Guid.Empty) Then
                    ' Tax rates come from hidden fields only when a job code is set and the tax
                    ' method is not "no_tax" (compared case-insensitively). A "%" sign is
                    ' stripped, so "7.5 %" becomes "7.5", and non-numeric text becomes 0.
                    If Not String.IsNullOrEmpty(hdntax_method.Value) AndAlso _
                    hdntax_method.Value.ToUpper <> "no_tax".ToUpper Then
                        Try
                            If Not String.IsNullOrEmpty(hdntax_rate1.Value) Then
                                hdntax_rate1.Value = hdntax_rate1.Value.Replace("%", "").Trim()
                            End If
                            If Not String.IsNullOrEmpty(hdntax_rate2.Value) Then
                                hdntax_rate2.Value = hdntax_rate2.Value.Replace("%", "").Trim()
                            End If
                            If Not IsNumeric(hdntax_rate1.Value) Then
                                hdntax_rate1.Value = 0
                            End If
                            If Not IsNumeric(hdntax_rate2.Value) Then
                                hdntax_rate2.Value = 0
                            End If
                            txtapplyPST.Text = hdntax_rate1.Value
                            txtapplyGST.Text = hdntax_rate2.Value
                            _timeexpObj.tax_method = hdntax_method.Value
                        Catch ex As Exception
                            txtapplyPST.Text = 0
                            txtapplyGST.Text = 0
                        End Try

                    Else
                        txtapplyPST.Text = 0
                        txtapplyGST.Text = 0
                        _timeexpObj.tax_method = "no_tax"
                        hdntax_method.Value = "no_tax"
                        txtapplyPST.Text = 0
                        txtapplyGST.Text = 0


                    End If

                Else
                    ' Without a job code no tax applies and the method is blanked, so the blank
                    ' value is what gets stored as tax_method.
                    txtapplyPST.Text = 0
                    txtapplyGST.Text = 0
                    hdntax_method.Value = ""
                End If

                ' Percent text becomes a fraction: "5" gives tax1 0.05. This depends on implicit
                ' conversion of the textbox text to a number.
                _timeexpObj.tax1 = txtapplyPST.Text / 100
                _newParamList.Add("tax1")
                _timeexpObj.tax2 = txtapplyGST.Text / 100
                _newParamList.Add("tax2")


                ' A flag is 1 only when its hidden field holds "CHECKED" in any letter case; the
                ' flags decide whether tax1 and tax2 enter total_with_tax.
                _timeexpObj.flag_tax1 = If(hdnchkPST.Value.ToUpper <> "CHECKED", 0, 1)
                _newParamList.Add("flag_tax1")
                _timeexpObj.flag_tax2 = If(hdnchkGST.Value.ToUpper <> "CHECKED", 0, 1)
                _newParamList.Add("flag_tax2")

                ' Saves tax1/tax2 (PST/GST) along with their flags
                _timeexpObj.tax_method = hdntax_method.Value
                _newParamList.Add("tax_method")


                ' Start and end times are handled only for time slips on a product flavor other
                ' than BASIC. Invalid or missing times are cleared on existing slips and left
                ' unset on new ones.
                If (IsTimeSlip AndAlso TimeLockRegLic.gs_ProdFlavorFullName.ToUpper <> "BASIC") Then

                    ' TryParse only validates, writing into a throwaway target; the value itself
                    ' is read by Date.Parse on the next line.
                    If (Not String.IsNullOrEmpty(HiddenStartTime.Value) AndAlso Date.TryParse(HiddenStartTime.Value, CDate(Date.MinValue)) AndAlso _
                      Not String.IsNullOrEmpty(txtStartTime.Text)) Then

                        _timeexpObj.start_time = Date.Parse(HiddenStartTime.Value)
                        _newParamList.Add("start_time")
                    ElseIf _timeexpObj.State = BoState.Old Then
                        _timeexpObj.start_time = Nothing
                        _newParamList.Add("start_time")
                    End If

                    If (Not String.IsNullOrEmpty(HiddenEndTime.Value) AndAlso Date.TryParse(HiddenEndTime.Value, CDate(Date.MinValue)) AndAlso _
                      Not String.IsNullOrEmpty(txtEndTime.Text)) Then
                        _timeexpObj.end_time = Date.Parse(HiddenEndTime.Value)
                        _newParamList.Add("end_time")
                    ElseIf _timeexpObj.State = BoState.Old Then
                        _timeexpObj.end_time = Nothing
                        _newParamList.Add("end_time")
                    End If
                End If

                ' The rate text is read in the application's currency format. An empty rate stores
                ' 0 and marks the slip Incomplete, which also forces a zero total.
                If txtRate.Text <> "" Then
                    _timeexpObj.bill_rate = AOCulture.gf_ConvertAOCurrencyFormatedValueToSystemDecimalValue(txtRate.Text)
                    _newParamList.Add("bill_rate")
                Else
                    isIncomplete = True
                    _timeexpObj.bill_rate = 0
                    _newParamList.Add("bill_rate")
                End If
                ' With flat rate 2 the total equals the rate. Otherwise, for example, 3 hours at
                ' 120 gives 360. With tax1 0.05 flagged and tax2 0.07 not flagged, total_with_tax
                ' is 360 + 18 + 0 = 378, since each tax applies to the pre-tax total.
                If _timeexpObj.rate_type_id = 2 Then
                    ''if flat rate then 
                    _timeexpObj.total = _timeexpObj.bill_rate
                    _newParamList.Add("total")
                    _timeexpObj.total_with_tax = _timeexpObj.total + If(_timeexpObj.flag_tax1 <> 1, 0, _timeexpObj.tax1 * _timeexpObj.total) + If(_timeexpObj.flag_tax2 <> 1, 0, _timeexpObj.tax2 * _timeexpObj.total)
                    _newParamList.Add("total_with_tax")
                Else

                    ''then total = hours*rate
                    _timeexpObj.total = _timeexpObj.hours * _timeexpObj.bill_rate
                    _newParamList.Add("total")
                    _timeexpObj.total_with_tax = _timeexpObj.total + If(_timeexpObj.flag_tax1 <> 1, 0, _timeexpObj.tax1 * _timeexpObj.total) + If(_timeexpObj.flag_tax2 <> 1, 0, _timeexpObj.tax2 * _timeexpObj.total)
                    _newParamList.Add("total_with_tax")
                End If

                ' Expense slips require an expense type or they become Incomplete. For time slips
                ' the role is optional, and a missing role only clears the stored role on updates.
                If (Not IsTimeSlip) Then
                    If (ddExpenseType.SelectedValue = "") Then

                        If _IsUpdate Then
                            _timeexpObj.account_code_id = Guid.Empty
                            _newParamList.Add("account_code_id")
                            _timeexpObj.clc_slip_code = Nothing
                            _newParamList.Add("clc_slip_code")
                        End If
                        isIncomplete = True
                    Else
                        _timeexpObj.account_code_id = Guid.Parse(ddExpenseType.SelectedValue)
                        _newParamList.Add("account_code_id")
                        _timeexpObj.clc_slip_code = ddExpenseType.SelectedItem.Text
                        _newParamList.Add("clc_slip_code")

                    End If
                ElseIf (ddRole.SelectedValue = "") Then
                    If _IsUpdate Then

                        _timeexpObj.employee_role = Nothing
                        _newParamList.Add("employee_role")
                        _timeexpObj.role_id = Guid.Empty
                        _newParamList.Add("role_id")
                    End If

                Else
                    ' TryParse leaves role_id as Guid.Empty if the dropdown value is not a GUID,
                    ' while the role text is still stored.
                    Guid.TryParse(ddRole.SelectedValue, _timeexpObj.role_id)
                    _newParamList.Add("role_id")
                    _timeexpObj.employee_role = ddRole.SelectedItem.Text
                    _newParamList.Add("employee_role")

                End If

                If chkApplymarkup.Checked Then
                    _timeexpObj.flag_markup = 1
                    _newParamList.Add("flag_markup")
                Else
                    _timeexpObj.flag_markup = 0
                    _newParamList.Add("flag_markup")
                End If
                ' The client-reimbursable flag is set only for expense slips, even when the
                ' checkbox is ticked on a time slip.
                If chkClientNR.Checked AndAlso optExpense.Checked Then
                    _timeexpObj.flag_reimbursable = 1
                    _newParamList.Add("flag_reimbursable")
                Else
                    _timeexpObj.flag_reimbursable = 0
                    _newParamList.Add("flag_reimbursable")
                End If
                If chkER.Checked Then
                    _timeexpObj.flag_employee_reimbursable = 1
                    _newParamList.Add("flag_employee_reimbursable")
                Else
                    _timeexpObj.flag_employee_reimbursable = 0
                    _newParamList.Add("flag_employee_reimbursable")
                End If
                If chkEPO.Checked Then
                    _timeexpObj.flag_employee_paid_out = 1
                    _newParamList.Add("flag_employee_paid_out")
                Else
                    _timeexpObj.flag_employee_paid_out = 0
                    _newParamList.Add("flag_employee_paid_out")
                End If


                ' The cost rate is chosen in order. An explicitly changed cost rate from the
                ' hidden fields wins. Next, for expense slips with an account code, that code's
                ' cost rate is used. Otherwise the employee's rate from User_Hr applies.
                If (Not String.IsNullOrEmpty(hiddeniscostratechanged.Value) AndAlso CDbl(hiddeniscostratechanged.Value) = 1 _
                    AndAlso Not String.IsNullOrEmpty(hiddeniscostrate.Value)) Then
                    _timeexpObj.cost_rate = hiddeniscostrate.Value
                    _newParamList.Add("cost_rate")

                ElseIf (Not IsTimeSlip AndAlso (_timeexpObj.account_code_id <> Guid.Empty)) Then
                    Dim objrate As Object = gf_ExecuteQueryScalar("SELECT isnull(cost_rate,0) as cost_rate From account_code WHERE account_code_id = '" & _timeexpObj.account_code_id.ToString & "'", Session("cnGlobal"))
                    ' A null, zero or non-numeric account cost rate falls back to the bill rate;
                    ' an account rate of 0 with a bill rate of 45 stores 45.
                    If Not objrate Is Nothing AndAlso Not objrate.ToString = "0" AndAlso IsNumeric(objrate.ToString) Then
                        Decimal.TryParse(objrate.ToString, _timeexpObj.cost_rate)
                    Else
                        _timeexpObj.cost_rate = _timeexpObj.bill_rate
                    End If
                    _newParamList.Add("cost_rate")

                Else
                    Dim costUserId As Guid
                    ' If HiddenEmpName is not a GUID, the lookup runs with Guid.Empty.
                    Guid.TryParse(HiddenEmpName.Value, costUserId)
                    _timeexpObj.cost_rate = gf_ExecuteQueryScalar("SELECT isnull(Cost_rate,0) FROM User_Hr WHERE User_ID='" & costUserId.ToString() & "'", Session("cnGlobal"))
                    _newParamList.Add("cost_rate")
                End If


                ' The calculated totals mirror total. Time slips fill the time hours and time
                ' total, expense slips fill only the expense total, and the other column is left
                ' untouched.
                _timeexpObj.clc_total = _timeexpObj.total
                _newParamList.Add("clc_total")

                If (IsTimeSlip) Then
                    _timeexpObj.clc_time_hours = _timeexpObj.hours
                    _newParamList.Add("clc_time_hours")
                    _timeexpObj.clc_time_total = _timeexpObj.total
                    _newParamList.Add("clc_time_total")
                Else
                    _timeexpObj.clc_exp_total = _timeexpObj.total
                    _newParamList.Add("clc_exp_total")
                End If

                If Session("IMAGE_PATH") Is Nothing Then
                    Session("IMAGE_PATH") = "../AO_Images/"

                End If

                ' A zero total always means Incomplete, so 0 hours on an hourly slip or a 0 flat
                ' rate both qualify.
                If _timeexpObj.total = 0 Then
                    isIncomplete = True
                End If

                ' A task is saved only when the hidden task flag is "1" and both the task id and
                ' name are present. New Guid throws on a malformed id.
                If (Hiddenusertaskfortask.Value.Trim() = "1" AndAlso Not String.IsNullOrEmpty(Hiddentask.Value.Trim()) _
                   AndAlso Not String.IsNullOrEmpty(txttask.Text)) Then
                    _timeexpObj.task_id = New Guid(Hiddentask.Value.Trim())
                    _newParamList.Add("task_id")
                    _timeexpObj.clc_display_taskname = txttask.Text
                    _newParamList.Add("clc_display_taskname")
                ElseIf (_IsUpdate) Then

                    _timeexpObj.task_id = Guid.Empty
                    _newParamList.Add("task_id")
                    _timeexpObj.clc_display_taskname = Nothing
                    _newParamList.Add("clc_display_taskname")
                End If

                txttask.Text = _timeexpenseObj.clc_display_taskname

                If (_IsUpdate) Then
                    _timeexpObj.modify_date = DateTime.Now
                    _newParamList.Add("modify_date")

                Else

                    _timeexpObj.create_date = DateTime.Now
                    _newParamList.Add("create_date")
                    _timeexpObj.modify_date = DateTime.Now
                    _newParamList.Add("modify_date")
                End If

                ' gf_setProjectInfo receives the list so it can add the project fields itself. A
                ' False result marks the slip Incomplete.
                If Not TimeAndExpense.gf_setProjectInfo(HiddenProjectName.Value, _timeexpObj, _newParamList) Then

                    isIncomplete = True

                End If
                ' Incomplete overrides every other status. A complete slip with charge status -1
                ' shows Hold and one with 0 shows No Charge. The image paths written here are
                ' compared again in the approval step and after the save, so changing them changes
                ' approval behaviour.
                If (isIncomplete = True) Then

                    _timeexpObj.completion_image = "../AO_Images/slip_incomplete.png"
                    _newParamList.Add("completion_image")

                    imgSlipstatus.ImageUrl = "../AO_Images/slip_incomplete.png"
                    lblTEStatus.Text = "Incomplete"

                Else
                    _timeexpObj.completion_image = "../AO_Images/slip_complete.png"
                    _newParamList.Add("completion_image")
                    imgSlipstatus.ImageUrl = "../AO_Images/slip_complete.png"
                    lblTEStatus.Text = "Complete"

                    ' The dropdown text is compared with numbers through implicit conversion.
                    If (ddChargeStatus.SelectedValue = -1) Then

                        _timeexpObj.completion_image = "../AO_Images/slip_hold.png"
                        _newParamList.Add("completion_image")
                        imgSlipstatus.ImageUrl = "../AO_Images/slip_hold.png"
                        lblTEStatus.Text = "Hold"
                    ElseIf (ddChargeStatus.SelectedValue = 0) Then
                        _timeexpObj.completion_image = "../AO_Images/slip_nocharge.png"
                        _newParamList.Add("completion_image")
                        imgSlipstatus.ImageUrl = "../AO_Images/slip_nocharge.png"
                        lblTEStatus.Text = "No Charge"
                    End If
                End If
                ' Support attaching a receipt with PRIDENIX time expense
                Try
                    ' When an expense slip has an uploaded file and an employee, a receipt is
                    ' created. An existing expense slip whose receipt name was cleared has its
                    ' file deleted and its receipt flag reset. An existing time slip always has
                    ' its receipt fields cleared. Errors here are swallowed so the save still
                    ' proceeds.
                    If (Not IsTimeSlip AndAlso floadreceipt.HasFile AndAlso Not String.IsNullOrEmpty(HiddenEmpName.Value)) Then
                        gf_CreateRecipt(_timeexpObj, lnkrcpt, floadreceipt, filenamechanged, _newParamList, _IsUpdate)
                    ElseIf (_IsUpdate AndAlso Not IsTimeSlip) Then
                        If (_timeexpObj.flag_receipt = 1 AndAlso String.IsNullOrEmpty(hdnreceiptName.Value)) Then

                            lf_DeleteRecipt(_timeexpObj.project_id.ToString, lnkrcpt.Text, _IsUpdate)

                            _timeexpObj.flag_receipt = 0
                            _newParamList.Add("flag_receipt")
                            _timeexpObj.clc_display_receipt_attached = Nothing
                            _newParamList.Add("clc_display_receipt_attached")
                        End If

                    ElseIf (_IsUpdate AndAlso IsTimeSlip) Then

                        _timeexpObj.flag_receipt = 0
                        _newParamList.Add("flag_receipt")
                        _timeexpObj.clc_display_receipt_attached = Nothing
                        _newParamList.Add("clc_display_receipt_attached")
                    End If
                Catch ex As Exception

                End Try
                _timeexpObj.ParamList = _newParamList
                ' Rounding comes after total_with_tax is computed, so that value is rounded from
                ' the unrounded total. Totals and rates keep 3 decimals and hours keep 2.
                _timeexpObj.total = Math.Round(_timeexpObj.total, 3)
                _timeexpObj.total_with_tax = Math.Round(_timeexpObj.total_with_tax, 3)
                _timeexpObj.hours = Math.Round(_timeexpObj.hours, 2)
                _timeexpObj.bill_rate = Math.Round(_timeexpObj.bill_rate, 3)
                _timeexpObj.cost_rate = Math.Round(_timeexpObj.cost_rate, 3)


            End If


            ' Approval applies only to slips that ended Complete or No Charge and are not on Hold.
            ' The approver and date are written even when chkrequireApproval is off. The Contains
            ' checks keep each column name from being listed twice.
            If (setApproved AndAlso (_timeexpObj.completion_image = "../AO_Images/slip_complete.png" Or _timeexpObj.completion_image = "../AO_Images/slip_nocharge.png")) Then
                If ddChargeStatus.SelectedValue <> "-1" Then
                    _timeexpObj.charge_status_id = ddChargeStatus.SelectedValue
                    If (chkrequireApproval.Checked AndAlso _timeexpObj.charge_status_id <> Double.Parse("-1")) Then
                        _timeexpObj.flag_approved = 1
                        _timeexpObj.completion_image = "../AO_Images/slip_approved.png"
                        setapproveby()

                    End If
                    _timeexpObj.approved_by_id = New Guid(Session("gs_user_id").ToString)
                    _timeexpObj.approved_date = DateTime.Now
                    If (Not _newParamList.Contains("completion_image")) Then

                        _newParamList.Add("completion_image")
                    End If
                    If (Not _newParamList.Contains("time_expense_id")) Then
                        _newParamList.Add("time_expense_id")
                    End If
                    If (Not _newParamList.Contains("approved_by_id")) Then
                        _newParamList.Add("approved_by_id")
                    End If
                    If (Not _newParamList.Contains("approved_date")) Then
                        _newParamList.Add("approved_date")
                    End If
                    If (Not _newParamList.Contains("charge_status_id")) Then
                        _newParamList.Add("charge_status_id")
                    End If
                    If (Not _newParamList.Contains("flag_approved")) Then
                        _newParamList.Add("flag_approved")
                    End If
                    hdnBufferState.Value = "0"
                End If
            End If

            ' The state is read before CreateUpdateTimeExpense, so the message reflects whether
            ' the slip was new when it was saved.
            StoredState = _timeexpObj.State
            ' An update is keyed by time_expense_id, so it must be in the list even when the field
            ' copy above was skipped.
            If _IsUpdate AndAlso Not _newParamList.Contains("time_expense_id") Then _newParamList.Add("time_expense_id")
            ' The list is reassigned here so that the approval columns and the key added after the
            ' edit block are included in the save.
            _timeexpObj.ParamList = _newParamList
            _timeexpObj.CreateUpdateTimeExpense(_IsUpdate, False)

            If (_timeexpObj.slip_type_id = 2) Then
                _istime = False
            End If

            Page.ClientScript.RegisterClientScriptBlock(GetType(ContactEdit), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('" & If(StoredState <> BoState.New, " Slip Updated Successfully.", " Slip Saved Successfully.") & "','MID'); </script>")
            ' The approved controls appear only when the image is still slip_complete.png. When
            ' chkrequireApproval switched it to slip_approved.png, the panel stays as it was.
            If setApproved AndAlso (_timeexpObj.completion_image.Contains("slip_complete.png") AndAlso _timeexpObj.charge_status_id <> -1) Then
                pnlApprovedcontrols.Visible = True
                pnlApprovedcontrols.Enabled = True
            End If


            ' These hidden fields tell the page's client script that the slip was saved and that
            ' the form is back in a new state.
            Hiddenstate.Value = "SAVED"
            datastate.Value = "NEW"

            ' Set focus to the Label control on the page after save or cancel
            Label1.Focus()

            ' Reloads the grid with every slip so the saved row appears.
            fp_FillTEGrid("ALL")

            'Set current Time and Expense slip type
            If Not Session("UserTEPref") Is Nothing Then
                Dim UserTESetting1 As TimeAndExpense.UserTESetting = Session("UserTEPref")
                ' The preference stores "Time" only for slip_type_id 1; every other type is
                ' recorded as "EXPENSE".
                UserTESetting1.time_expense_slip_type = If(_timeexpObj.slip_type_id <> 1, "EXPENSE", "Time")
                Session("UserTEPref") = UserTESetting1
            End If

        Catch ex As Exception
            ' A failure can come before or after CreateUpdateTimeExpense, so this alert does not
            ' tell whether the record was written.
            Page.ClientScript.RegisterClientScriptBlock(GetType(ContactEdit), "Error Message", "<script language=Javascript> alert('Slip could not be saved.'); </script>")
        Finally
            ' Runs on success and failure alike, logging the view under _timeexpenseObj's id.
            AOCulture.gf_SaveUserPageView(Me, LorleNia.Security.SecModules.TimeExpense, "TEDetail", _timeexpenseObj.time_expense_id.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the named receipt from the project's document path under Expense_Receipts. It
    ''' returns at once when either the name or the project id is empty, creates the folder if it is
    ''' missing, and swallows any file-system error.
    ''' </summary>
    Public Shared Sub lf_DeleteRecipt(project_id As String, ByVal receiptName As String, ByVal _IsUpdate As Boolean)

        Try
            If String.IsNullOrEmpty(receiptName) Or String.IsNullOrEmpty(project_id) Then
                Return
            End If
            Dim GetPath As String = Document.gf_GetProjectDocPath(project_id)
            Dim strCheckTaskNameFolderExist As Boolean
            strCheckTaskNameFolderExist = New System.IO.DirectoryInfo(GetPath & "/Expense_Receipts").Exists()
            If Not strCheckTaskNameFolderExist Then System.IO.Directory.CreateDirectory(GetPath & "/Expense_Receipts")
            If System.IO.File.Exists(GetPath & "/Expense_Receipts/" & receiptName) Then
                System.IO.File.Delete(GetPath & "/Expense_Receipts/" & receiptName)
            End If
        Catch theException As System.Exception
        End Try

    End Sub

End Class
