' Saves time and expense slips, stores receipt uploads, moves the slip grid between days and
' clears the form. Save_Click takes the slip from Session("_timeExpObj"). It chooses between a
' limited field update for slips whose completion_image marks them draft, billed or approved, and
' the full fp_CreateUpdate_TimeExpense path. The day buttons share Session("gridDate"), refill the
' grid and then reload the current slip. Most handlers catch exceptions and continue without
' reporting them.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.IO
Partial Public Class TEDetail
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Puts the uploaded file in the project's Expense_Receipts folder under a name that is not
    ''' already taken. It then sets flag_receipt and clc_display_receipt_attached on obj and adds
    ''' both names to ParamFieldList, so the later update writes those columns.
    ''' </summary>
    Public Shared Sub gf_CreateRecipt(ByVal obj As Time_Expense, ByVal lnkrcpt As LinkButton, ByVal floadreceipt As FileUpload, ByRef filenamechanged As HiddenField, ByRef ParamFieldList As ArrayList, ByVal _IsUpdate As Boolean)
        Dim strFileName As String
        Dim strFilePath As String
        Try
            ' The receipt named by the link text is removed first, even when no new file has been
            ' posted.
            lf_DeleteRecipt(obj.project_id.ToString(), lnkrcpt.Text, _IsUpdate)
            strFilePath = Document.get_DocumentPath(obj.project_id.ToString, 0)
            ' Makes sure the Expense_Receipts folder exists before SaveAs writes into it.
            Dim expPath As Boolean = IO.Directory.Exists(strFilePath & "/Expense_Receipts")
            If expPath = False Then
                System.IO.Directory.CreateDirectory(strFilePath & "/Expense_Receipts")
            End If
            If String.IsNullOrEmpty(strFilePath) = False AndAlso floadreceipt.HasFile Then
                strFileName = Path.GetFileName(floadreceipt.FileName)
                Dim postedName As String = Path.GetFileName(floadreceipt.PostedFile.FileName)
                ' Extension is the text after the last dot, so "scan.pdf" gives "pdf".
                Dim ext As String = strFileName.Substring(strFileName.LastIndexOf(".") + 1)
                strFilePath = strFilePath.Replace("/", "\")
                Dim _count As Integer = 1
                ' Loops until no file with the candidate name exists, trying counter values 1, 2,
                ' 3 and so on.
                While IO.File.Exists(strFilePath & "/Expense_Receipts/" & strFileName)
                    ' Each try is built again from the posted name, so counters do not pile up. It
                    ' drops the last five characters: "bill.jpeg" becomes "bill" + "1" + ".jpeg",
                    ' giving "bill1.jpeg". "scan.pdf" becomes "sca1.pdf".
                    strFileName = Left(postedName, postedName.Length - 5) + _count.ToString() + "." + ext
                    ' Rewritten on every pass, so the message ends up naming the final chosen
                    ' file.
                    filenamechanged.Value = "An Expense Receipt file with the same name already exists for this Project at:" & strFilePath & "\" & "Expense_Receipts.  The new Expense Receipt file  has been renamed to:" & "[" & strFileName & "]"
                    _count += 1
                End While
                floadreceipt.SaveAs(strFilePath & "/Expense_Receipts/" & strFileName)
                obj.flag_receipt = 1
                ParamFieldList.Add("flag_receipt")
                obj.clc_display_receipt_attached = strFileName
                ParamFieldList.Add("clc_display_receipt_attached")
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Moves the grid date forward one day and refills the grid. The label shows the short weekday,
    ''' day number, short month name and year.
    ''' </summary>
    Private Sub cmdNextDayGrid_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNextDayGrid.Click
        Try
            Session("gridDate") = DateAdd(DateInterval.Day, 1, CDate(Session("gridDate")))
            fp_FillTEGrid("ALL")
            txtGridDate.Text = CDate(Session("gridDate")).DayOfWeek.ToString().Substring(0, 3) + ", " + CStr(CDate(Session("gridDate")).Day) + " " + (CDate(Session("gridDate"))).ToString("MMM") + ", " + CStr(CDate(Session("gridDate")).Year)
            ' The form is reloaded only when a slip that is not new is being edited.
            If (_timeexpenseObj IsNot Nothing AndAlso _timeexpenseObj.State <> BoState.New) Then
                fp_InitilizeControl()
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Same as the next-day handler, but moves the grid date back one day.
    ''' </summary>
    Private Sub cmdPrevDayGrid_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrevDayGrid.Click
        Try
            Session("gridDate") = DateAdd(DateInterval.Day, -1, CDate(Session("gridDate")))
            fp_FillTEGrid("ALL")
            txtGridDate.Text = CDate(Session("gridDate")).DayOfWeek.ToString().Substring(0, 3) + ", " + CStr(CDate(Session("gridDate")).Day) + " " + (CDate(Session("gridDate"))).ToString("MMM") + ", " + CStr(CDate(Session("gridDate")).Year)
            If (_timeexpenseObj IsNot Nothing AndAlso _timeexpenseObj.State <> BoState.New) Then
                fp_InitilizeControl()
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub cmdTodaytDayGrid_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdTodaytDayGrid.Click
        Try
            ' Resets the grid to the date part of the client's current date held in session.
            Session("gridDate") = Session("ClientDate").Date
            fp_FillTEGrid("ALL")
            txtGridDate.Text = CDate(Session("gridDate")).DayOfWeek.ToString().Substring(0, 3) + ", " + CStr(CDate(Session("gridDate")).Day) + " " + (CDate(Session("gridDate"))).ToString("MMM") + ", " + CStr(CDate(Session("gridDate")).Year)
            If (_timeexpenseObj IsNot Nothing AndAlso _timeexpenseObj.State <> BoState.New) Then
                fp_InitilizeControl()
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Callers that pass True for isBtnSaveNewClicked get a blank slip loaded after the save.
    ''' </summary>
    Protected Sub Save_Click(sender As Object, e As System.EventArgs, Optional ByVal isBtnSaveNewClicked As Boolean = False) Handles saveBtn.Click
        Try
            Dim obj2 As Time_Expense = CType(Session.Item("_timeExpObj"), Time_Expense)
            ' A draft, billed or approved slip is detected by those markers in its
            ' completion_image. Such a slip gets only a narrow update of the fields added to
            ' ParamList below.
            If (obj2 IsNot Nothing AndAlso obj2.completion_image IsNot Nothing AndAlso (obj2.completion_image.Contains("slip_draft") OrElse obj2.completion_image.Contains("slip_billed") OrElse obj2.completion_image.Contains("slip_approved"))) Then
                ' A fresh ParamList limits the update to the columns named from here on.
                obj2.ParamList = New ArrayList
                ' Only type 2 slips get the paid-out, reimbursable and receipt handling. Type 1 is
                ' treated as time when the cost right is picked below.
                If obj2.slip_type_id = 2 Then
                    ' Without this right the flag is neither set nor listed, so its stored value
                    ' stays as it is.
                    If Security.gf_GetOneSecurity(Security.SecModules.TimeExpense, "mark_paid_out_after_AB") Then
                        If chkEPO.Checked Then
                            obj2.flag_employee_paid_out = 1
                        Else
                            obj2.flag_employee_paid_out = 0
                        End If
                        obj2.ParamList.Add("flag_employee_paid_out")
                    End If
                    If Security.gf_GetOneSecurity(Security.SecModules.TimeExpense, "mark_reimbursable_after_AB") Then
                        If chkER.Checked Then
                            obj2.flag_employee_reimbursable = 1
                        Else
                            obj2.flag_employee_reimbursable = 0
                        End If
                        obj2.ParamList.Add("flag_employee_reimbursable")
                    End If
                    Try
                        ' A new upload is saved only when HiddenEmpName has a value. Otherwise, if
                        ' a receipt is on record and hdnreceiptName is empty, the receipt counts
                        ' as removed: its file is deleted and both receipt fields are cleared.
                        If floadreceipt.HasFile AndAlso Not String.IsNullOrEmpty(HiddenEmpName.Value) Then
                            Dim sscreateRecipt As Time_Expense = obj2
                            Dim llRcpt As LinkButton = lnkrcpt
                            Dim fuReceipt As FileUpload = floadreceipt
                            gf_CreateRecipt(sscreateRecipt, llRcpt, fuReceipt, filenamechanged, obj2.ParamList, True)
                        ElseIf obj2.flag_receipt = 1 AndAlso String.IsNullOrEmpty(hdnreceiptName.Value) Then
                            lf_DeleteRecipt(obj2.project_id.ToString(), lnkrcpt.Text, True)
                            obj2.flag_receipt = 0
                            obj2.ParamList.Add("flag_receipt")
                            obj2.clc_display_receipt_attached = Nothing
                            obj2.ParamList.Add("clc_display_receipt_attached")
                        End If
                    Catch ex As Exception

                    End Try
                End If
                ' The hidden value is compared with the number 1, so the string "1" matches.
                If Not String.IsNullOrEmpty(hiddeniscostratechanged.Value) AndAlso hiddeniscostratechanged.Value = 1 AndAlso Not String.IsNullOrEmpty(hiddeniscostrate.Value) Then
                    obj2.cost_rate = Double.Parse(hiddeniscostrate.Value)
                    ' cost_rate is always changed on the object, but it is saved only when the
                    ' user holds the cost right for that slip type.
                    If Security.gf_GetOneSecurity(Security.SecModules.TimeExpense, If(obj2.slip_type_id = 1, "edit_time_cost", "edit_expense_cost")) Then
                        obj2.ParamList.Add("cost_rate")
                    End If
                End If
                obj2.notes = txtNotes.Text
                obj2.ParamList.Add("notes")
                obj2.ParamList.Add("time_expense_id")
                obj2.CreateUpdateTimeExpense(True, False)
                Page.ClientScript.RegisterClientScriptBlock(GetType(ContactEdit), "Save Alert", "<script language=Javascript> gf_DisplayUpdateAddMessage('Slip Updated Successfully.','MID'); </script>")
                ' Save & New puts a blank slip in session and fills the form from it. A plain save
                ' keeps the edited slip and reloads its controls.
                If isBtnSaveNewClicked Then
                    _timeexpenseObj = New Time_Expense
                    Session.Item("_timeExpObj") = _timeexpenseObj
                    lf_fillControl(True)
                Else
                    _timeexpenseObj = obj2
                    fp_InitilizeControl()
                End If
            Else
                ' Slips without those status markers go through the full create-or-update path.
                _timeexpenseObj = obj2
                fp_CreateUpdate_TimeExpense(False)
                If isBtnSaveNewClicked Then

                    _timeexpenseObj = New Time_Expense()
                    ' A new slip starts with charge status 1, which the limited-update path does
                    ' not set.
                    _timeexpenseObj.charge_status_id = 1
                    Session.Item("_timeExpObj") = _timeexpenseObj
                    lf_fillControl(True)
                Else
                    fp_InitilizeControl()
                End If
            End If
        Catch ex1 As Exception
            ' Any exception in either branch ends in this alert, and the session object is left as
            ' it was.
            Page.ClientScript.RegisterClientScriptBlock(GetType(ContactEdit), "Error Message", "<script language=Javascript> alert('Slip could not be saved.'); </script>")
        Finally
            ' Runs on success and on failure, so the buffer flag is always reset to "0".
            hdnBufferState.Value = "0"
        End Try

    End Sub
    ''' <summary>
    ''' Returns every entry control to its empty default. lblStatus is set twice, and its final
    ''' value is "Incomplete", which matches the incomplete status image.
    ''' </summary>
    Private Sub fp_ClearControls()
        txtEmpName.Text = ""
        txtProjectName.Text = ""
        pname.Value = ""
        txtPhaseName.Text = ""
        txtJobCodeName.Text = ""
        txtDate.Text = ""
        optTime.Checked = True
        chkER.Checked = False
        chkEPO.Checked = False
        ddRole.SelectedIndex = -1
        lblHrsRemaining.Text = 0
        lblHrsUsed.Text = 0
        chkClientNR.Checked = False
        chkApplymarkup.Checked = False
        txtStartTime.Text = ""
        txtEndTime.Text = ""
        txtHours.Text = ""
        txtRate.Text = ""
        lblAmount.Text = "0.000"
        ddRateType.SelectedItem.Text = ""
        lblTotalWithTax.Text = ""
        ddChargeStatus.SelectedIndex = -1
        lblStatus.Text = "Current"
        txtDescription.Text = ""
        txtNotes.Text = ""
        Hidden_TEID.Value = ""
        HiddenEmpName.Value = ""
        HiddenEndTime.Value = ""
        imgSlipstatus.ImageUrl = "../AO_Images/slip_incomplete.png"
        lblStatus.Text = "Incomplete"
        hdninvoicid.Value = ""
        hdninvoiceno.Value = ""
    End Sub
End Class
