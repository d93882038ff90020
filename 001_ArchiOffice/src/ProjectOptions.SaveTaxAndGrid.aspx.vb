' Saves a project's billing tax settings and the per-row values of its job-code and phase grids,
' and handles viewing or deleting the project's draft invoice. fp_SaveTaxDets reads the tax type
' dropdown and turns the entered percentages into decimals on the passed project_bill. For
' two_rates and slip_specific it first calls fp_SaveGridTax to store per-job-code choices.
' fp_SaveGridDetails walks phase rows and recurses into nested grids. The draft handlers either
' open a preview report window or delete the draft, put its number back into invoice_defaults and
' hide the draft links.
Imports Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports clsSharedFunctions.clsSharedFunctions
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Math

Partial Public Class ProjectOptions
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' The rates are set on obj in place; when ViewState holds no pbID, grid rows may already have
    ''' been saved but the bill is neither updated nor are the controls refreshed.
    ''' </summary>
    Private Sub fp_SaveTaxDets(ByVal obj As project_bill)
        ' Appending "" turns a missing ViewState entry into an empty string, which the pbid check
        ' below relies on.
        Dim pbid As String = Me.ViewState("pbID") & ""
        'remove % if any
        Me.txtapplyPST.Text = Me.txtapplyPST.Text.Replace("%", "")
        ' The percent signs are removed from the textboxes themselves, so the cleaned text stays
        ' on the page after postback.
        Me.txtapplyGST.Text = Me.txtapplyGST.Text.Replace("%", "")
        ' pstRate starts at 0, so non-numeric input stores a 0 rate; for example "7.5%" becomes
        ' "7.5" and then 0.075.
        Dim pstRate As Double
        If Me.ddlTaxType.SelectedValue = "flat_rate" Then
            If IsNumeric(Me.txtapplyPST.Text.Trim) Then
                pstRate = (Me.txtapplyPST.Text.Trim) / 100
            End If
            obj.tax_rate1 = pstRate
        ElseIf Me.ddlTaxType.SelectedValue = "no_tax" Then
            'nothing to do
        ElseIf Me.ddlTaxType.SelectedValue = "two_rates" Then
            'Pass the type (PST, then GST)
            fp_SaveGridTax("two_rates")

            'Save global rates 
            If IsNumeric(Me.txtapplyPST.Text.Trim) Then
                pstRate = (Me.txtapplyPST.Text.Trim) / 100
            End If
            obj.tax_rate1 = pstRate
            ' Reset so that a non-numeric GST entry does not inherit the PST value just computed.
            pstRate = 0
            If IsNumeric(Me.txtapplyGST.Text.Trim) Then
                pstRate = (Me.txtapplyGST.Text.Trim) / 100
            End If
            obj.tax_rate2 = pstRate
        ElseIf Me.ddlTaxType.SelectedValue = "slip_specific" Then
            ' The slip_specific branch uses its own time and expense textboxes rather than the
            ' PST/GST boxes.
            Me.txtTimeTxt.Text = Me.txtTimeTxt.Text.Replace("%", "")
            Me.txtExpTxt.Text = Me.txtExpTxt.Text.Replace("%", "")

            'Pass the type (PST, then GST)
            fp_SaveGridTax("slip_specific")

            'Save global rates 
            Dim pstRate1 As Double
            ' Here the text is converted to Double first and divided afterward; the result is the
            ' same, for example "13" gives 0.13.
            If IsNumeric(Me.txtTimeTxt.Text.Trim) Then
                pstRate1 = Me.txtTimeTxt.Text.Trim
            End If
            pstRate1 = pstRate1 / 100
            obj.tax_rate_time = pstRate1

            ' Reset so that a non-numeric expense rate does not reuse the time rate.
            pstRate1 = 0
            If IsNumeric(Me.txtExpTxt.Text.Trim) Then
                pstRate1 = Me.txtExpTxt.Text.Trim
            End If
            pstRate1 = pstRate1 / 100
            obj.tax_rate_exp = pstRate1
        End If
        If pbid = "" Then
            Exit Sub
        End If

        ' The stored tax_method is the dropdown's value string, for example "two_rates".
        obj.tax_method = Me.ddlTaxType.SelectedValue
        obj.Update_project_bill(Guid.Parse(pbid))

        fp_SetCtrlVals()
    End Sub

    ''' <summary>
    ''' Grids are looked up as gridDetails, then gridDetails2, gridDetails3 and gridDetails4; the
    ''' loop stops at the first name that Me.FindControl does not find.
    ''' </summary>
    Private Sub fp_SaveGridTax(ByVal pTaxType As String)
        'Depending if type or two_rates, we save User checks of PST / GST. If slip_specific, save rate as % ( / 100 )
        Dim gv As GridView
        Dim ctrlName As String = "gridDetails"
        Dim rate As Double
        Dim txtRate As String
        For i = 1 To 4
            If i > 1 Then
                ctrlName = "gridDetails" & i
            End If
            If Not (Me.FindControl(ctrlName) Is Nothing) Then
                gv = Me.FindControl(ctrlName)
            Else
                Exit For
            End If
            ' A new project_job_code is built for each row and only the tax fields for the chosen
            ' type are set before the update.
            Dim obj As project_job_code
            Dim jcid As String
            Dim r As GridViewRow
            For Each r In gv.Rows
                'PST and GST are the first columns (1,2), if the first letter is S. the taxing per line is incorporated
                obj = New project_job_code
                jcid = CType(r.FindControl("jcid"), HiddenField).Value
                ' For slip_specific, a row whose rate is not numeric is skipped with Continue For,
                ' so no update is made for it.
                If pTaxType = "slip_specific" Then
                    txtRate = CType(r.FindControl("txtRate"), TextBox).Text.Trim
                    txtRate = txtRate.Replace("%", "")
                    'No trailing % before trying to saving
                    If IsNumeric(txtRate) Then
                        ' Relies on implicit string-to-Double conversion; "5%" becomes "5" and is
                        ' stored as 0.05.
                        rate = txtRate
                        rate = rate / 100 'user enters %, but is saved as a decimal
                        obj.tax_slipspecific_rate = rate
                    Else
                        'Dont save zero, but dont raise an error loop
                        Continue For
                    End If
                Else
                    ' In VB, True converts to -1, so multiplying by -1 stores 1 when the box is
                    ' checked and 0 when it is not.
                    obj.tax_tworates_userate1 = CType(r.FindControl("chkPST"), CheckBox).Checked * -1
                    obj.tax_tworates_userate2 = CType(r.FindControl("chkGST"), CheckBox).Checked * -1
                End If
                obj.Update_project_job_code(Guid.Parse(jcid))
            Next
        Next


    End Sub

    ''' <summary>
    ''' Each row's hidden fields are copied onto a new project_phase and saved, and then the row's
    ''' child grid, if any, is saved recursively.
    ''' </summary>
    Private Sub fp_SaveGridDetails(ByVal gv As GridView)
        ' echoValues stays empty, so every control ID is used exactly as written.
        Dim echoValues As String = ""
        Dim gvNum As String
        Dim r As GridViewRow
        For Each r In gv.Rows
            Dim obj As New project_phase
            Dim phaseID As String = CType(r.FindControl(echoValues & "hdnphaseid"), HiddenField).Value

            ' Non-numeric current amounts are saved as 0; fields without an Else branch, such as
            ' the remaining amount and bill percent, keep the new object's defaults.
            If IsNumeric(CType(r.FindControl(echoValues & "hdncurramt"), HiddenField).Value) Then
                obj.invoice_bill_fees = CType(r.FindControl(echoValues & "hdncurramt" & echoValues), HiddenField).Value
            Else
                obj.invoice_bill_fees = 0
            End If

            If IsNumeric(CType(r.FindControl(echoValues & "hdnremamt"), HiddenField).Value) Then
                obj.clc_invoiced_fees_remaining = CType(r.FindControl(echoValues & "hdnremamt"), HiddenField).Value
            End If
            If IsNumeric(CType(r.FindControl(echoValues & "hdncurrinvpct"), HiddenField).Value) Then
                obj.invoice_bill_percent = CType(r.FindControl(echoValues & "hdncurrinvpct"), HiddenField).Value
            End If
            obj.flag_show_on_invoice = CType(r.FindControl(echoValues & "showchkbox"), CheckBox).Checked * -1

            If IsNumeric(CType(r.FindControl(echoValues & "hdnPastPercent"), HiddenField).Value) Then
                obj.clc_invoiced_percent = CType(r.FindControl(echoValues & "hdnPastPercent"), HiddenField).Value
            Else
                obj.clc_invoiced_percent = 0
            End If
            If IsNumeric(CType(r.FindControl(echoValues & "hdnlastinvoiced"), HiddenField).Value) Then
                obj.clc_invoiced_fees_fixed = CType(r.FindControl(echoValues & "hdnlastinvoiced"), HiddenField).Value
            Else
                obj.clc_invoiced_fees_fixed = 0
            End If

            If IsNumeric(CType(r.FindControl(echoValues & "hdnActPerc"), HiddenField).Value) Then
                obj.clc_actual_percent = CType(r.FindControl(echoValues & "hdnActPerc"), HiddenField).Value
            Else
                obj.clc_actual_percent = 0
            End If
            If IsNumeric(CType(r.FindControl(echoValues & "hdnActHrs"), HiddenField).Value) Then
                obj.clc_actual_fees_total = CType(r.FindControl(echoValues & "hdnActHrs"), HiddenField).Value
            Else
                obj.clc_actual_fees_total = 0
            End If
            If IsNumeric(CType(r.FindControl(echoValues & "hdnExpanded"), HiddenField).Value) Then
                ' The expanded flag is stored as a Short, so its hidden value must fit that range.
                obj.node_expanded_for_billing = CShort(CType(r.FindControl(echoValues & "hdnExpanded"), HiddenField).Value)
            End If

            obj.Update_project_phase(Guid.Parse(phaseID), False)
            gvNum = gv.ID
            ' The child grid ID is derived from the current one: "gridDetails" becomes
            ' "gridDetails1", and "gridDetails1" becomes "gridDetails2".
            If IsNumeric(gvNum.Substring((gvNum.Length - 1), 1)) Then 'The first ID is gridDetails, then we ad +1
                Dim num As String = gvNum.Substring((gvNum.Length - 1), 1)
                gvNum = gvNum.Replace(num, CStr(CDbl(num) + 1))
            Else
                gvNum = gvNum & "1"
            End If
            ' The child grid is searched inside the current row, not on the page.
            Dim gv2 As GridView = CType(r.FindControl(gvNum), GridView)

            ' Recursion ends when a row has no child grid or its child grid has no rows.
            If Not gv2 Is Nothing AndAlso gv2.Rows.Count > 0 Then
                fp_SaveGridDetails(gv2)
            End If

        Next
    End Sub

    ''' <summary>
    ''' The preview is built first, and Session("AbortTemplateLoad") then decides whether the report
    ''' window opens.
    ''' </summary>
    Private Sub lnkViewDraft_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkViewDraft.Click
        Call Invoice.gf_PreviewInvoice(Me.hdnDraftInvNo.Value, False, "", False, False)
        ' The flag is cleared so that it suppresses only this one preview.
        If Session("AbortTemplateLoad") = True Then
            Session("AbortTemplateLoad") = False
        Else
            Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectOptions), _
                "MyWin", "<script language=Javascript>" _
                    & "window.open('../Main/ReportCenter.aspx?LoadApp=CONTEXTREPORT&SessionName=""','Test'," _
                    & "'status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1," _
                    & " width=900');" & "</script>")
        End If

        Exit Sub
    End Sub

    Private Sub lnkDelDraft_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkDelDraft.Click
        'Deletes draft invoice, and resets invoice settings

        Dim cmd As SqlDataReader = Nothing
        Dim s As SQLNative
        Dim sql As String
        Dim DraftInvNumber As String
        Dim bSuccess As Boolean = True

        s = New SQLNative

        Try
            ' Single quotes in the session project id are doubled before the id is placed in the
            ' SQL text.
            sql = "SELECT invoice_id, alt_invoice_number from invoice WHERE project_id = '" & (Session("pid") & "").Replace("'", "''") _
                & "' AND flag_draft = 1"

            cmd = s.ExecuteSqlReader(sql)
            DraftInvNumber = ""
            ' Only the first draft row is read; its invoice id and alternate number drive the
            ' deletion and the later updates.
            If cmd.HasRows = True Then
                cmd.Read()
                DraftInvNumber = cmd(1).ToString

                'Invoice class deletes invoice
                bSuccess = Invoice.deleteAnyInvoice(cmd(0).ToString, Session("pid").ToString, Session("gs_ol_client").ToString, True)

            End If

            lf_fillprojectPhase()
            ' bSuccess starts as True, so this block also runs when no draft exists; the HasRows
            ' checks inside it guard the parts that need a row.
            If bSuccess = True Then
                'If a custom invoice number is used, skip
                If DraftInvNumber <> "" AndAlso Not CBool(gf_GetSettings(cmd(0).ToString, "CustomInvNo", False, "String")) Then
                    'Else lower the invoice numbers / update option
                    sql = "UPDATE invoice_defaults SET invoice_number = '" & DraftInvNumber.Replace("'", "''") & "'"
                    ' The reader is still open here, so cmd(0) above can still be read for the
                    ' settings lookup.
                    Call gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sql)
                End If

                'Delete Settings
                If cmd.HasRows = True Then
                    ' The per-invoice setting is stored under the invoice id followed by
                    ' "_CustomInvNo".
                    sql = "DELETE FROM AOSTABLE WHERE ParamName = '" & cmd(0).ToString.Replace("'", "''") & "_CustomInvNo'"
                    Call gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sql)
                End If

                'Set controlls
                Me.hdnDraftExists.Value = 0
                ' All draft actions are hidden once the draft is gone.
                Me.btnactionFinalize.Visible = False
                Me.lnkViewDraft.Visible = False
                Me.lnkDelDraft.Visible = False
                Me.lnkFinalizeDraft.Visible = False
                Me.lnkFinDraftAndPrint.Visible = False
                Me.lnkFinRetDraft.Visible = False
                Me.lnkFinRetDraftAndPrint.Visible = False
            End If
            ' Leaving inside Try still runs Finally, so the reader is closed and the dates are
            ' refilled.
            Exit Sub

        Catch ex As Exception

        Finally
            ' Exceptions are caught without any action, and this block still runs on every path.
            If cmd IsNot Nothing Then cmd.Close()
            fp_fillDates()

        End Try
    End Sub

    ''' <summary>
    ''' Returns 0 for DBNull; any other value goes through VB's implicit conversion to Integer.
    ''' </summary>
    Protected Function fixnull(ByVal blnIn As Object) As Integer
        If IsDBNull(blnIn) Then
            Return 0
        Else
            Return blnIn
        End If
    End Function

    '===============================================================================================================================================
    '  Page controls
    '===============================================================================================================================================
End Class
