' Copies a loaded time/expense slip (`_timeexpenseObj`) into the edit page's text boxes, check
' boxes, drop-downs and the hidden fields that client script reads. fp_InitilizeControl does the
' filling. It calls setapproveby for the approval label and lf_setTaxRelatedDetail for the
' project's tax settings, which are packed into one hidden string.
' chkrequireApproval_CheckedChanged writes an approval change for the slip, then runs
' fp_InitilizeControl again so the page shows the state that was just stored. getPropertyValue
' reads one column of `_row` as text, with missing or DBNull values read as "".
#Region "Imports"
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data.SqlClient
Imports System.Drawing.Color
Imports System.Math
Imports LorleNia.AOCulture
Imports ArchiOffice.GeneralFunctions
#End Region
Partial Public Class TEDetail
    Inherits System.Web.UI.Page

#Region "Function that displays the Object data to the controls for Edit Mode"
    ''' ---------------------------------------------------------------------------------------------------------
    ''' Project  : AO
    ''' Class    : TEDetail
    ''' Function : fp_InitilizeControl
    ''' ---------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' This function is used to initilize control
    ''' </summary>
    ''' ---------------------------------------------------------------------------------------------------------
    Private Sub fp_InitilizeControl()
        ' With On Error Resume Next, a statement that raises (for example .Selected on a
        ' FindByValue that found nothing) is skipped and filling carries on with the next line.
        On Error Resume Next
        ' With no slip loaded, every control keeps whatever value it already had.
        If _timeexpenseObj Is Nothing Then
            Exit Sub
        End If
        Dim lc_controlsreadonly As Boolean
        If optTime.Checked Then lc_controlsreadonly = True
        ' A new slip whose date was never set (Nothing, i.e. DateTime.MinValue) gets today's date,
        ' so the date box never shows year 1.
        If _timeexpenseObj.State = BoState.New AndAlso _timeexpenseObj.slip_date = Nothing Then
            _timeexpenseObj.slip_date = Date.Now.Date
        End If
        txtEmpName.Text = _timeexpenseObj.clc_display_user_name

        'Populating the slip date,hours,description and ophase,note Field
        '===============================================================
        txtDate.Text = String.Format("{0:ddd, MMM dd,yyyy}", _timeexpenseObj.slip_date)
        ' "{0:f}" uses fixed-point notation with the culture's default number of decimals, so 7.5
        ' hours shows as "7.50" under en-US.
        txtHours.Text = String.Format("{0:f}", _timeexpenseObj.hours)
        txtDescription.Text = _timeexpenseObj.description
        txtNotes.Text = _timeexpenseObj.notes

        'changed the bill rate from slip to actual time_auth rate bill
        '====================================================
        txtRate.Text = AOCulture.gf_ApplyCurrencyFormat(_timeexpenseObj.bill_rate, 3)
        ' The flags are integers, and only a value of exactly 1 checks a box; 0 or any other value
        ' leaves it clear.
        chkrequireApproval.Checked = IIf(_timeexpenseObj.flag_approved = 1, True, False)
        chkApplymarkup.Checked = IIf(_timeexpenseObj.flag_markup = 1, True, False)
        chkEPO.Checked = IIf(_timeexpenseObj.flag_employee_paid_out = 1, True, False)
        chkClientNR.Checked = IIf(_timeexpenseObj.flag_reimbursable = 1, True, False)
        chkER.Checked = IIf(_timeexpenseObj.flag_employee_reimbursable = 1, True, False)
        Call setapproveby()

        Dim lc_rate As Double
        lc_rate = _timeexpenseObj.bill_rate

        'Poulating the project Name,Number and the AdditionalNumber field
        '================================================================
        pname.Value = _timeexpenseObj.clc_project_name()
        pnumber.Value = _timeexpenseObj.clc_project_number
        txtPhaseName.Text = _timeexpenseObj.clc_display_phasename
        txtJobCodeName.Text = _timeexpenseObj.clc_display_jobcodename
        ' With a blank completion_image the generic incomplete-slip icon is shown.
        imgSlipstatus.ImageUrl = If(_timeexpenseObj.completion_image.Trim() <> "", _timeexpenseObj.completion_image, "../AO_Images/slip_incomplete.png")
        txttask.Text = _timeexpenseObj.clc_display_taskname

        Dim lc_amt As Decimal = 0.0
        Decimal.TryParse(txtRate.Text, lc_amt)
        Dim lc_hr As Decimal = 0.0
        Decimal.TryParse(txtHours.Text, lc_hr)
        ' The amount label shows the stored total, not a product of the rate and hours parsed just
        ' above.
        lblAmount.Text = AOCulture.gf_ApplyCurrencyFormat(_timeexpenseObj.total, 3)
        lblTotalWithTax.Text = String.Format("{0:f}", _timeexpenseObj.total_with_tax)
        _istime = IIf(_timeexpenseObj.slip_type_id = 2, False, True)

        'Available And hidden Control Initilisation in Edit mode
        '=======================================================
        'hidden field for storing the Emp name,Project Name,PhaseName and Job Code Name in Edit Mode used in Javascript validation
        HiddenEmpName.Value = _timeexpenseObj.user_id.ToString
        HiddenPhaseName.Value = _timeexpenseObj.phase_id.ToString
        hdnOldPhaseID.Value = _timeexpenseObj.phase_id.ToString
        HiddenJobCodeName.Value = _timeexpenseObj.job_code_id.ToString
        Hidden_TEID.Value = _timeexpenseObj.time_expense_id.ToString
        ' A project id already posted in HiddenProjectName takes precedence over the slip's own
        ' project_id. A posted value of the form "guid|.rest" is cut at the first "|" so only the
        ' GUID part is parsed. If the text is not a GUID, TryParse writes Guid.Empty into
        ' project_id.
        If Not String.IsNullOrEmpty(HiddenProjectName.Value) AndAlso HiddenProjectName.Value <> Guid.Empty.ToString Then
            If HiddenProjectName.Value.Contains("|.") Then
                HiddenProjectName.Value = HiddenProjectName.Value.Split("|")(0)
            End If
            Guid.TryParse(HiddenProjectName.Value, _timeexpenseObj.project_id)
        End If
        ' This writes the resolved project id back, so the hidden field always ends in plain GUID
        ' form.
        HiddenProjectName.Value = _timeexpenseObj.project_id.ToString

        'Displaying the slip current status
        '=================================
        ddChargeStatus.SelectedIndex = -1
        ' Clearing SelectedIndex first keeps two items from being selected at once. If the status
        ' value is not in the list, the statement is skipped and nothing stays selected.
        ddChargeStatus.Items.FindByValue(_timeexpenseObj.charge_status_id).Selected = True
        ' This replaces the value assigned above: after this line only slip type 1 counts as time,
        ' so a type 3 slip turns from True to False here.
        _istime = If(_timeexpenseObj.slip_type_id = 1, True, False)

        imgSlipstatus.ImageUrl = If(_timeexpenseObj.completion_image.Trim() <> "", _timeexpenseObj.completion_image, "../AO_Images/slip_incomplete.png")

        'Initializing the Rate Type Drop down
        '-----------------------------------------------
        If _timeexpenseObj.rate_type_id <> Nothing Then
            ' This is reached only for a rate type other than the type's default value, so an
            ' unset rate type leaves the drop-down as it was.
            ddRateType.SelectedIndex = -1
            ddRateType.Items.FindByValue(_timeexpenseObj.rate_type_id).Selected = True
        End If

        ' Hiddenusertaskfortask becomes 1 only when the slip has a non-empty task GUID.
        ' lf_setTaxRelatedDetail later overwrites it from the project's use-tasks-for-time flag
        ' whenever a project id is set.
        Hiddentask.Value = _timeexpenseObj.task_id.ToString
        Hiddenusertaskfortask.Value = 0
        If Not String.IsNullOrEmpty(Hiddentask.Value.Trim) AndAlso Hiddentask.Value <> Guid.Empty.ToString Then
            If Guid.TryParse(Hiddentask.Value, _timeexpenseObj.task_id) Then
                Hiddenusertaskfortask.Value = 1
            End If
        End If

        ' hdnchkPST and hdnchkGST mirror the two tax check boxes as "CHECKED" or "" so client
        ' script can read their state.
        If _timeexpenseObj.flag_tax1 = 1 Then
            chkapplyPST.Checked = True
            hdnchkPST.Value = "CHECKED"
        Else
            chkapplyPST.Checked = False
            hdnchkPST.Value = ""
        End If
        If _timeexpenseObj.flag_tax2 = 1 Then
            chkapplyGST.Checked = True
            hdnchkGST.Value = "CHECKED"
        Else
            chkapplyGST.Checked = False
            hdnchkGST.Value = ""
        End If

        ' The tax method is selected only when the list actually holds that value; otherwise the
        ' current selection stays.
        If Not String.IsNullOrEmpty(_timeexpenseObj.tax_method) Then
            If (ddlTaxType.Items.FindByValue(_timeexpenseObj.tax_method) IsNot Nothing) Then
                ddlTaxType.SelectedIndex = -1
                ddlTaxType.Items.FindByValue(_timeexpenseObj.tax_method).Selected = True
            End If

        End If

        lblExt.Text = AOCulture.gf_ApplyCurrencyFormat(_timeexpenseObj.total.ToString(), 3)
        ' tax1 is stored as a fraction and shown as a percentage, so 0.07 becomes 7 before
        ' currency formatting. A non-numeric value shows a formatted "00".
        lblCalTax1.Text = IIf(IsNumeric(_timeexpenseObj.tax1), AOCulture.gf_ApplyCurrencyFormat((_timeexpenseObj.tax1 * 100).ToString(), 3), AOCulture.gf_ApplyCurrencyFormat("00", 3))
        txtapplyPST.Text = IIf(IsNumeric(_timeexpenseObj.tax1), AOCulture.gf_ApplyCurrencyFormat((_timeexpenseObj.tax1 * 100).ToString(), 3), AOCulture.gf_ApplyCurrencyFormat("00", 3))
        If IsNumeric(_timeexpenseObj.tax2) Then
            lblCalTax2.Text = _timeexpenseObj.tax2 * 100
            txtapplyGST.Text = _timeexpenseObj.tax2 * 100
        End If
        ' This replaces the plain "{0:f}" text set earlier with the currency-formatted total.
        lblTotalWithTax.Text = AOCulture.gf_ApplyCurrencyFormat(_timeexpenseObj.total_with_tax, 3)
        hdnreceiptName.Value = _timeexpenseObj.clc_display_receipt_attached

        'Displaying the Default Hours Remaining and Hours Used label Respectively
        '========================================================================
        Dim lc_dt As DataTable = Time_Expense.gf_GetHoursRemaining(_timeexpenseObj.phase_id, _timeexpenseObj.slip_type_id)
        ' Hours used and budget come from the first row returned for the slip's phase and slip
        ' type. With no rows, both labels keep their old text.
        Dim lc_HrsUsed As Decimal
        Dim lc_HrsTotal As Decimal
        Dim lc_balancedHours As Decimal
        If lc_dt IsNot Nothing AndAlso lc_dt.Rows.Count > 0 Then
            Decimal.TryParse(lc_dt(0)("tHours").ToString(), lc_HrsUsed)
            Decimal.TryParse(lc_dt(0)("budget_hours").ToString(), lc_HrsTotal)
            lc_balancedHours = lc_HrsTotal - lc_HrsUsed
            lblHrsRemaining.Text = lc_balancedHours.ToString()
            lblHrsUsed.Text = lc_HrsUsed
            ' The hidden values leave out this slip's own hours so the page can recompute them as
            ' the hours are edited. Example: budget 40, used 10 including this slip's 3 gives
            ' remaining 30 on screen, hiddenHoursUsed 7 and hiddenHoursRemaining 33.
            hiddenHoursUsed.Value = lc_HrsUsed - _timeexpenseObj.hours
            hiddenHoursRemaining.Value = lc_balancedHours + _timeexpenseObj.hours
        End If

        ' The packed form is "method;rate1;rate2" with rates as percentages, e.g. tax1 0.07 and
        ' tax2 0.05 give "<method>;7;5".
        taxParams.Value = _timeexpenseObj.tax_method & ";" & _timeexpenseObj.tax1 * 100 & ";" & _timeexpenseObj.tax2 * 100
        ' The role is matched by its display text when the slip carries a role name; otherwise it
        ' is matched by role_id.
        If Not String.IsNullOrEmpty(_timeexpenseObj.employee_role) Then
            If ddRole.Items.FindByText(_timeexpenseObj.employee_role) IsNot Nothing Then
                ddRole.SelectedIndex = -1
                ddRole.Items.FindByText(_timeexpenseObj.employee_role).Selected = True
            End If
        Else
            If ddRole.Items.FindByValue(_timeexpenseObj.role_id.ToString) IsNot Nothing Then
                ddRole.SelectedIndex = -1
                ddRole.Items.FindByValue(_timeexpenseObj.role_id.ToString).Selected = True
            End If
        End If


        Hiddenstate.Value = "SAVED"
        'start time end time management
        If String.Format("{0:d}", Date.Now.Date) = String.Format("{0:d}", _timeexpenseObj.start_time) Then
            ' Start and end times are shown only when they fall on today's date, compared as
            ' short-date strings. A time from any other day leaves its box empty.
            txtStartTime.Text = String.Format("{0:t}", _timeexpenseObj.start_time)
        Else
            txtStartTime.Text = ""
        End If
        If String.Format("{0:d}", Date.Now.Date) = String.Format("{0:d}", _timeexpenseObj.end_time) Then
            txtEndTime.Text = String.Format("{0:t}", _timeexpenseObj.end_time)
        Else
            txtEndTime.Text = ""
        End If
        ' A start time with no end time means a running timer, so the "on" image is shown; every
        ' other combination shows "off".
        If Not String.IsNullOrEmpty(txtStartTime.Text) AndAlso String.IsNullOrEmpty(txtEndTime.Text) Then
            cmd_Timer.ImageUrl = "../AO_Images/on.png"
        Else
            cmd_Timer.ImageUrl = "../AO_Images/off.png"
        End If

        ' The receipt link and path are filled only when flag_receipt is 1, and the path is built
        ' from the receipt name and project id.
        If _timeexpenseObj.flag_receipt = 1 Then
            lnkrcpt.Text = _timeexpenseObj.clc_display_receipt_attached
            hdnReceiptPath.Value = gf_GetReciptPath(lnkrcpt.Text, _timeexpenseObj.project_id.ToString)
        Else
            lnkrcpt.Text = ""
            hdnReceiptPath.Value = ""
        End If

        lnkslipstatus.Visible = True

        ' A slip with an invoice id shows "Billed" and the invoice number only when its image is
        ' the billed icon. An invoiced slip with any other image leaves the status label and
        ' invoice fields unchanged.
        If _timeexpenseObj.invoice_id <> Nothing AndAlso Not String.IsNullOrEmpty(_timeexpenseObj.invoice_id.ToString) Then
            If _timeexpenseObj.completion_image.ToUpper.Contains("slip_billed".ToUpper) Then
                lblStatus.Text = "Billed"
                lblInvoiceNumber.Text = _timeexpenseObj.clc_invoice_number
                lblInvoiceNumber.Visible = True
                hdninvoicid.Value = _timeexpenseObj.invoice_id.ToString
                hdninvoiceno.Value = _timeexpenseObj.clc_invoice_number
            End If
        Else
            hdninvoicid.Value = ""
            hdninvoiceno.Value = ""
            lblInvoiceNumber.Visible = False
            lblStatus.Text = "Current"
        End If
        ' The hidden rates hold percentages (0.07 becomes "7"). The two boxes below divide by 100
        ' again ("0.07"), which replaces the percentage text set earlier.
        hdntax_method.Value = _timeexpenseObj.tax_method
        hdntax_rate1.Value = _timeexpenseObj.tax1 * 100
        hdntax_rate2.Value = _timeexpenseObj.tax2 * 100
        If _timeexpenseObj.flag_tax1 = 1 Then
            chkapplyPST.Checked = True
        End If
        If _timeexpenseObj.flag_tax2 = 1 Then
            chkapplyGST.Checked = True
        End If
        txtapplyPST.Text = Decimal.Parse(hdntax_rate1.Value) / 100
        txtapplyGST.Text = Decimal.Parse(hdntax_rate2.Value) / 100


        ' Project tax details are loaded only for a slip with a non-empty project id.
        If _timeexpenseObj IsNot Nothing AndAlso _timeexpenseObj.project_id <> Nothing Then
            lf_setTaxRelatedDetail(_timeexpenseObj.project_id)
        End If

        ' The cost rate is kept raw in a hidden field and shown currency-formatted, and the hidden
        ' "changed" marker is set to 1 on every fill.
        hiddeniscostrate.Value = _timeexpenseObj.cost_rate
        txtusercostrate.Text = AOCulture.gf_ApplyCurrencyFormat(_timeexpenseObj.cost_rate, 3)
        hiddeniscostratechanged.Value = 1

        'visibling chkrequireApproval as per flag field
        chkrequireApproval.Visible = False
        'to chk whether slip_charge status is -1 or not
        If _timeexpenseObj.charge_status_id <> -1 Then
            ' The approval box appears only when the slip's charge status is not -1 and the
            ' current session user's project_member row for this project has flag_approve_slips =
            ' 1.
            Dim checksql As String = "select isnull(flag_approve_slips,0) as flag_approve_slips  from project_member where project_id='" & _timeexpenseObj.project_id.ToString & "' and user_id='" & Session("gs_user_id") & "'"
            Dim lc_checkObj As String = gf_ExecuteQueryScalar(checksql, CType(Session("cnGlobal"), SqlConnection))
            If Not String.IsNullOrEmpty(lc_checkObj) AndAlso lc_checkObj = "1" Then
                chkrequireApproval.Visible = True
            End If
        End If

        ' The expense type is matched by account code id first, then by the slip code's text.
        If (ddExpenseType.Items.FindByValue(_timeexpenseObj.account_code_id.ToString) IsNot Nothing) Then
            ddExpenseType.SelectedIndex = -1
            ddExpenseType.Items.FindByValue(_timeexpenseObj.account_code_id.ToString).Selected = True
        Else
            If (ddExpenseType.Items.FindByText(_timeexpenseObj.clc_slip_code.ToString) IsNot Nothing) Then
                ddExpenseType.Items.FindByText(_timeexpenseObj.clc_slip_code.ToString).Selected = True
            End If
        End If

        'hidden fields to save inital postback value for starttime and endtime for log purpose
        HiddenStartTime.Value = _timeexpenseObj.start_time
        ' Start and end times are saved as they were on load so a later postback can log what
        ' changed.
        HiddenEndTime.Value = _timeexpenseObj.end_time


    End Sub
    ''' <summary>
    ''' Reads the project's approval flag, tax settings and use-tasks-for-time flag, and sets the
    ''' slip's clc_project_requires_approval when approval is required. The tax settings are packed
    ''' as "key:value|." pairs, e.g. "tax_method:…|.tax_rate1:…|.…tax_rate_time:…|.", into
    ''' hdnprojecttaxdetail.
    ''' </summary>
    Private Sub lf_setTaxRelatedDetail(ByVal project_id As Guid)
        Try
            Dim ldt_taxdetail As DataTable = TypeHelper.gf_GetDataTable("select isnull(p.flag_slip_approval,0) as flag_slip_approval,pb.tax_method,ISNULL(flag_use_tasks_for_time, 0) As FUTFT, tax_rate1,tax_rate2,tax_rate_exp,tax_rate_time from project p inner join  project_bill pb on pb.project_id=p.project_id where p.project_id='" + project_id.ToString() & "'")
            Dim lc_taxString As String = String.Empty
            ' The string is rebuilt for each row, so only the last row's values remain. With zero
            ' rows hdnprojecttaxdetail becomes "" and Hiddenusertaskfortask keeps its earlier
            ' value.
            For Each ldr_row In ldt_taxdetail.Rows
                If ldr_row("flag_slip_approval") = 1 AndAlso _timeexpenseObj IsNot Nothing Then
                    _timeexpenseObj.clc_project_requires_approval = 1
                End If
                lc_taxString = "tax_method:" & ldr_row("tax_method").ToString & "|."
                lc_taxString = lc_taxString & "tax_rate1:" & ldr_row("tax_rate1").ToString & "|."
                lc_taxString = lc_taxString & "tax_rate2:" & ldr_row("tax_rate2").ToString & "|."
                lc_taxString = lc_taxString & "tax_rate_exp:" & ldr_row("tax_rate_exp").ToString & "|."
                lc_taxString = lc_taxString & "tax_rate_time:" & ldr_row("tax_rate_time").ToString & "|."
                If ldr_row("FUTFT").ToString = "1" Then
                    Hiddenusertaskfortask.Value = "1"
                Else
                    Hiddenusertaskfortask.Value = "0"
                End If
            Next
            hdnprojecttaxdetail.Value = lc_taxString
        Catch ex As Exception
            ' Any failure clears the tax string and turns the task flag off, so the page falls
            ' back to no project tax data.
            hdnprojecttaxdetail.Value = ""
            Hiddenusertaskfortask.Value = "0"
        End Try
    End Sub

    ''' <summary>
    ''' Returns the named column of `_row` as text, giving "" when the value is Nothing or DBNull.
    ''' </summary>
    Private Function getPropertyValue(ByVal _fieldName As String) As String
        If _row(_fieldName) IsNot Nothing Then
            Return If(_row(_fieldName) Is DBNull.Value, "", _row(_fieldName).ToString)
        Else
            Return ""
        End If
    End Function
#End Region

#Region "Handle Checked Change Event"
    Protected Sub chkrequireApproval_CheckedChanged(ByVal sender As Object, e As System.EventArgs) Handles chkrequireApproval.CheckedChanged
        Try
            'Added condition for hadndle System.InvalidOperationException: Cannot be called during client callbacks. that comes due to ajax call 
            If Request.Form(postEventSourceID) IsNot Nothing AndAlso (Request.Form(postEventSourceID).Trim.Contains("saveBtn") OrElse _
                                                                        Request.Form(postEventSourceID).Trim.Contains("markasbilled") OrElse
                                                                        Request.Form(postEventSourceID).Trim.Contains("selctrowid")) Then
                ' Postbacks raised by a control whose id contains saveBtn, markasbilled or
                ' selctrowid return at once, so no approval change is made in those requests.
                Return
            End If

            ' Billed and draft slips cannot change approval here. The controls are reloaded from
            ' the object, which puts the check box back to its stored state.
            If _timeexpenseObj IsNot Nothing AndAlso _timeexpenseObj.completion_image IsNot Nothing Then
                If _timeexpenseObj.completion_image.ToUpper.Contains("slip_billed.png".ToUpper) OrElse _timeexpenseObj.completion_image.ToUpper.Contains("slip_draft.png".ToUpper) Then
                    fp_InitilizeControl()
                    Exit Sub
                End If
            ElseIf _slipinselectdindexchanged Then
                Exit Sub
            End If

            Dim lc_arylst As New ArrayList
            ' Approval changes apply only when the charge status drop-down is not -1. A user
            ' without the mark_approved right leaves with the controls not reloaded.
            If ddChargeStatus.SelectedValue <> "-1" Then
                If Not Security.gf_GetOneSecurity(Security.SecModules.TimeExpense, "mark_approved") Then
                    Exit Sub
                End If
                ' Checking the box on a slip whose charge status is not -1 passes the slip to
                ' fp_CreateUpdate_TimeExpense with True. Clearing the box takes the unapproval
                ' path below.
                If chkrequireApproval.Checked AndAlso _timeexpenseObj.charge_status_id <> "-1" Then
                    fp_CreateUpdate_TimeExpense(True)
                Else
                    _timeexpenseObj.flag_approved = 0
                    ' An unapproved slip gets the no-charge icon when its charge status is 0, and
                    ' the complete icon for any other status.
                    If _timeexpenseObj.charge_status_id = 0 Then
                        _timeexpenseObj.completion_image = "../AO_Images/slip_nocharge.png"
                        lc_arylst.Add("completion_image")
                    Else
                        _timeexpenseObj.completion_image = "../AO_Images/slip_complete.png"
                        lc_arylst.Add("completion_image")
                    End If
                    lblApprovedBy.Text = ""
                    ' On unapproval the slip keeps no approver (Guid.Empty, as a slip without one
                    ' is read); the date records when the approval was taken back.
                    _timeexpenseObj.approved_by_id = Guid.Empty
                    _timeexpenseObj.approved_date = Date.Now
                    lc_arylst.Add("time_expense_id")
                    lc_arylst.Add("approved_by_id")
                    lc_arylst.Add("flag_approved")
                    lc_arylst.Add("approved_date")
                    lc_arylst.Add("completion_image")
                    ' ParamList names the fields attached to the object before
                    ' CreateUpdateTimeExpense(True, False) runs.
                    _timeexpenseObj.ParamList = lc_arylst
                    _timeexpenseObj.CreateUpdateTimeExpense(True, False)
                    ' The message is registered under one type and key, so a second registration
                    ' with the same pair in the same request is ignored.
                    Page.ClientScript.RegisterClientScriptBlock(GetType(ArchiOffice.ContactEdit), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage(' Slip Updated Successfully.','MID'); </script>")
                    hdnBufferState.Value = "0"
                End If
            End If
            ' The controls are refilled after every path that gets this far, so the page matches
            ' the slip's current values.
            Call fp_InitilizeControl()
        Catch ex As Exception
            ' On any exception the failure message is shown and the controls are still refilled
            ' from the object.
            Page.ClientScript.RegisterClientScriptBlock(GetType(ArchiOffice.ContactEdit), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage(' Slip could not be updated.','MID'); </script>")
            Call fp_InitilizeControl()
        End Try
    End Sub
#End Region
    'to set approver which is not employee at present
    Private Sub setapproveby()
        ' Any error jumps to errhand, which leaves the approval label as it was.
        On Error GoTo errhand
        'check if approved by is guid
        If Guid.TryParse(_timeexpenseObj.approved_by_id.ToString, _timeexpenseObj.approved_by_id) = False Then
            ' The routine continues only when the approver id's text parses as a GUID.
            Exit Sub
        End If

        Dim ldt_userDetail As DataTable = users.gf_GetUserDetail(_timeexpenseObj.approved_by_id)

        If ldt_userDetail IsNot Nothing AndAlso ldt_userDetail.Rows.Count > 0 Then
            ' Initials come from the first row of the approver's user details. When no row is
            ' found, ApprovedBy_Initials keeps its earlier value.
            _timeexpenseObj.ApprovedBy_Initials = ldt_userDetail(0)("initials")
        End If
        ' The label reads like "Approved by AB On <date>" using the culture date format, and it is
        ' cleared when no initials are known.
        If Not String.IsNullOrEmpty(_timeexpenseObj.ApprovedBy_Initials) Then
            lblApprovedBy.Text = "Approved by " & _timeexpenseObj.ApprovedBy_Initials & " On " & AOCulture.gf_ApplyDateFormat(_timeexpenseObj.approved_date.Date)
        Else
            lblApprovedBy.Text = ""
        End If

errhand:
        Exit Sub
    End Sub
End Class
