Imports System.Web.UI

Imports System.Web.UI.WebControls
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic.DateAndTime
Imports System.Web
Imports System.Web.UI.HtmlControls

Partial Public Class ProjectOptions
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Re-taxes the project's slips. It saves the page and the tax settings, reads the stored
    ''' project rates and per-job-code choices back, then recomputes tax, total and total_with_tax
    ''' for each matching slip and writes the result.
    ''' </summary>
    Protected Sub btntaxdone_Click(sender As Object, e As EventArgs) Handles btntaxdone.Click

        Dim sqlClient As New SQLNative()
        Dim dt_projectClientTax As System.Data.DataTable = New System.Data.DataTable
        Dim dt_projectjobcodes As System.Data.DataTable = New System.Data.DataTable
        Dim aProject(5) As String
        Dim strSQL As String
        Dim singleTime As Time_Expense
        Dim objTimeItem As System.Data.DataRow
        Dim dr As System.Data.DataRow
        Dim FinalTotal As Decimal
        Dim xi As Integer
        Dim tax1Amount As Decimal
        Dim tax2Amount As Decimal
        Dim invBill As project_bill

        Dim lstFieldNames As New ArrayList
        ' Saving first and then calling fp_SaveTaxDets means the rates and grid choices queried
        ' below are the ones just entered, not the previous ones.
        fp_SaveAll()

        invBill = New project_bill
        fp_SaveTaxDets(invBill)

        ' Columns land in aProject by position: 0 method, 1 tax_rate1, 2 tax_rate2, 3
        ' tax_rate_time, 4 tax_rate_exp. A null column becomes "" through ToString.
        strSQL = "SELECT tax_method, tax_rate1, tax_rate2, tax_rate_time, tax_rate_exp FROM project_bill WHERE project_id = '" & Replace(CStr(Session("pid")), "'", "''") & "' AND ol_client_id = " & Session("gs_ol_client") & ""
        dt_projectClientTax = sqlClient.ExecuteSqlDatatable(strSQL)

        If dt_projectClientTax IsNot Nothing AndAlso dt_projectClientTax.Rows.Count > 0 Then
            aProject(0) = dt_projectClientTax.Rows(0)(0).ToString
            aProject(1) = dt_projectClientTax.Rows(0)(1).ToString
            aProject(2) = dt_projectClientTax.Rows(0)(2).ToString
            aProject(3) = dt_projectClientTax.Rows(0)(3).ToString
            aProject(4) = dt_projectClientTax.Rows(0)(4).ToString
        Else
            ' Without a project_bill row for this project and client, no slip is retaxed.
            Exit Sub
        End If


        ' Holds each job code's two-rate flags and slip-specific rate, as written by
        ' fp_SaveGridTax; rows are looked up per slip by project_job_code_id.
        strSQL = "SELECT PJC.project_job_code_id, PJC.tax_tworates_userate1, PJC.tax_tworates_userate2, PJC.tax_slipspecific_rate FROM project_job_code PJC WHERE project_id = '" & Replace(CStr(Session("pid")), "'", "''") & "'  AND ol_client_id = " & Session("gs_ol_client") & " "
        dt_projectjobcodes = sqlClient.ExecuteSqlDatatable(strSQL)

        ' Only slips whose completion_image matches one of these three patterns are recalculated;
        ' the others keep their stored tax and totals.
        strSQL = "SELECT t.time_expense_id, t.tax1, t.tax2, t.charge_status_id, t.slip_type_id, t.rate_type_id, t.hours, t.bill_rate, t.flag_tax1, t.tax1, t.flag_tax2, t.tax2, t.total, t.job_code_id FROM time_expense t WHERE project_id = '" & Replace(CStr(Session("pid")), "'", "''") & "'  AND ol_client_id = " & Session("gs_ol_client") & " AND " & _
            "(completion_image LIKE '%slip_complete%' OR completion_image LIKE '%slip_approved%' OR completion_image LIKE '%slip_incomplete.png%')"

        dt_projectClientTax = sqlClient.ExecuteSqlDatatable(strSQL)

        If dt_projectClientTax IsNot Nothing AndAlso dt_projectClientTax.Rows.Count > 0 Then
            For xi = 0 To dt_projectClientTax.Rows.Count - 1
                dr = dt_projectClientTax.Rows(xi)
                singleTime = New Time_Expense
                FinalTotal = 0
                ' A numeric project rate overrides the slip's stored tax1. Only when tax_rate1 is
                ' null or non-numeric does the slip keep its own value, or 0 if that is not
                ' numeric either. The same holds for tax2 below.
                If IsNumeric(aProject(1)) Then
                    tax1Amount = CDec(aProject(1))
                Else
                    tax1Amount = IIf(IsNumeric(dr("tax1").ToString), dr("tax1"), 0)
                End If
                If IsNumeric(aProject(2)) Then
                    tax2Amount = CDec(aProject(2))
                Else
                    tax2Amount = IIf(IsNumeric(dr("tax2").ToString), dr("tax2"), 0)
                End If
                ' The stored tax_method decides how tax1, tax2 and their flags are set. An unknown
                ' or empty method sets none of them, though total and total_with_tax are still
                ' written.
                Select Case aProject(0)
                    Case "no_tax"
                        singleTime.tax1 = 0.0
                        singleTime.tax2 = 0.0
                        singleTime.flag_tax1 = 0
                        singleTime.flag_tax2 = 0
                        lstFieldNames.Add("tax1")
                        lstFieldNames.Add("tax2")
                        lstFieldNames.Add("flag_tax1")
                        lstFieldNames.Add("flag_tax2")
                    ' flat_rate sets tax2's flag to 0 but leaves tax2 itself unset and out of the
                    ' field list.
                    Case "flat_rate"
                        singleTime.tax1 = tax1Amount
                        singleTime.flag_tax1 = 1
                        singleTime.flag_tax2 = 0
                        lstFieldNames.Add("tax1")
                        lstFieldNames.Add("flag_tax1")
                        lstFieldNames.Add("flag_tax2")
                    Case "slip_specific"
                        ' A slip whose job code has no row in the job-code table is skipped with
                        ' no update. A null job_code_id gives "" here, which matches no row.
                        If dt_projectjobcodes.Select("project_job_code_id = '" & dr("job_code_id").ToString & "'").Length = 0 Then
                            GoTo EndSub
                        End If
                        objTimeItem = dt_projectjobcodes.Select("project_job_code_id = '" & dr("job_code_id").ToString & "'")(0)
                        ' A per-job-code rate above 0 wins. Otherwise slip_type_id 1 takes the
                        ' project's time rate and every other type takes the expense rate, all as
                        ' decimals such as 0.15.
                        If IsNumeric(objTimeItem("tax_slipspecific_rate") & "") AndAlso objTimeItem("tax_slipspecific_rate") > 0 Then
                            singleTime.tax1 = objTimeItem("tax_slipspecific_rate")
                        ElseIf dr("slip_type_id") & "" = 1 Then
                            singleTime.tax1 = IIf(IsNumeric(aProject(3)), aProject(3), 0)
                        Else
                            singleTime.tax1 = IIf(IsNumeric(aProject(4)), aProject(4), 0)
                        End If
                        singleTime.tax2 = 0
                        singleTime.flag_tax1 = 1
                        singleTime.flag_tax2 = 0
                        lstFieldNames.Add("tax1")
                        lstFieldNames.Add("tax2")
                        lstFieldNames.Add("flag_tax1")
                        lstFieldNames.Add("flag_tax2")
                    Case "two_rates"
                        ' A two-rates slip without a job code, or with one not in the table, is
                        ' skipped with no update.
                        If IsDBNull(dr("job_code_id")) OrElse dt_projectjobcodes.Select("project_job_code_id = '" & dr("job_code_id").ToString & "'").Length = 0 Then
                            GoTo EndSub
                        End If
                        objTimeItem = dt_projectjobcodes.Select("project_job_code_id = '" & dr("job_code_id").ToString & "'")(0)
                        ' The flags are 1 or 0, as saved by fp_SaveGridTax from the PST and GST
                        ' checkboxes; a checked PST box gives this slip the project tax1 rate and
                        ' sets its flag.
                        If objTimeItem("tax_tworates_userate1") = 1 Then
                            singleTime.tax1 = tax1Amount
                            singleTime.flag_tax1 = 1
                        Else
                            singleTime.tax1 = 0
                            singleTime.flag_tax1 = 0
                        End If
                        If objTimeItem("tax_tworates_userate2") = 1 Then
                            singleTime.tax2 = tax2Amount
                            singleTime.flag_tax2 = 1
                        Else
                            singleTime.tax2 = 0
                            singleTime.flag_tax2 = 0
                        End If
                        lstFieldNames.Add("tax1")
                        lstFieldNames.Add("tax2")
                        lstFieldNames.Add("flag_tax1")
                        lstFieldNames.Add("flag_tax2")
                End Select
                ' A slip with charge_status_id 0 and slip_type_id 1 gets a zero total, so any tax
                ' computed from it is also 0. VB's And evaluates both comparisons, so both columns
                ' are always read.
                If dr("charge_status_id") = 0 And dr("slip_type_id") = 1 Then
                    singleTime.total = 0
                    FinalTotal = 0
                ElseIf dr("rate_type_id") & "" = "2" And dr("bill_rate") & "" <> "" Then
                    ' Rate type 2 is a flat rate; any other type bills hours times rate, as the slip
                    ' page does. Without hours or rate the stored total is kept.
                    singleTime.total = dr("bill_rate")
                ElseIf dr("hours") & "" <> "" And dr("bill_rate") & "" <> "" Then
                    ' For example, 3 hours at a bill rate of 120 gives a total of 360.
                    singleTime.total = dr("hours") * dr("bill_rate")
                Else
                    singleTime.total = If(IsDBNull(dr("total")), 0, dr("total"))
                End If
                lstFieldNames.Add("total")
                ' Tax is added only when the slip's flag and tax columns were non-null when read,
                ' and the method is set and is not no_tax. The new rate times the new total is
                ' used: a total of 360 with tax1 0.07 adds 25.2.
                If dr("flag_tax1") & "" <> "" And dr("tax1") & "" <> "" And (aProject(0) & "" <> "" And aProject(0) & "" <> "no_tax") Then 'tax1
                    FinalTotal = singleTime.tax1 * singleTime.total
                End If
                ' The Then branch is empty, so tax2 is added only when the same kind of test as
                ' for tax1 holds. Continuing the example, tax2 0.05 adds 18, so total_with_tax
                ' becomes 360 + 43.2 = 403.2.
                If Not ((dr("flag_tax2") & "" <> "" And dr("tax2") & "" <> "" And aProject(0) & "" <> "" AndAlso aProject(0) & "" <> "no_tax")) Then
                Else
                    FinalTotal = FinalTotal + (singleTime.tax2 * singleTime.total)
                End If
                singleTime.total_with_tax = singleTime.total + FinalTotal
                lstFieldNames.Add("total_with_tax")
                singleTime.tax_method = aProject(0)
                lstFieldNames.Add("tax_method")
                singleTime.time_expense_id = dr("time_expense_id")
                lstFieldNames.Add("time_expense_id")
                ' The collected field-name list goes with the object, and CreateUpdateTimeExpense
                ' is called with it for the slip identified by time_expense_id.
                singleTime.ParamList = lstFieldNames
                singleTime.CreateUpdateTimeExpense(True, False)
                dr = Nothing
' The label sits inside the loop, so GoTo EndSub moves on to the next slip rather than leaving the
' method.
EndSub:
            Next
        End If

    End Sub


    ''' <summary>
    ''' Builds an Invoice from the page settings and asks gf_CreateInvoice for a draft. Its numeric
    ''' result decides which draft controls appear or which client dialog flag is set.
    ''' </summary>
    Private Sub btnContinue_Click(sender As Object, e As EventArgs) Handles btnContinue.Click
        Dim showprior As Boolean = False
        Dim dtStartDate As Date

        Dim noInvoiceType As String = "Project Balance"
        Dim newNo As Integer
        Dim pinvoice As New Invoice
        fp_SaveAll()

        'set the date controls
        If cutofstartdateTxt.Text.Trim <> "" Then
            ' A typed cut-off start turns on showprior, but the date itself comes from the hidden
            ' field. With no start entered, a fixed early date is used.
            showprior = True
            dtStartDate = AOCulture.gf_ConvertToSystemDate(hdncutofstartdate.Value)
        Else
            dtStartDate = CDate("01/01/2000")
        End If

        If showinvoicetotalRdo.Checked Then
            noInvoiceType = "Invoice Total"
        End If
        pinvoice.invoice_message = invoicemessageTxt.Text.Trim
        pinvoice.invoice_title = invoicetitleTxt.Text.Trim
        ' Non-numeric entries are replaced with 0 in the controls themselves, so the later
        ' conversions, such as CDbl on expmarkupTxb in the markup step, are not given them.
        If Not IsNumeric(hourlyAmountTxb.Text) Then
            hourlyAmountTxb.Text = 0
        End If
        If Not IsNumeric(hourlySlpAdjLst.Text) Then
            hourlySlpAdjLst.Text = 0
        End If
        If Not IsNumeric(expmarkupTxb.Text.Trim) Then
            expmarkupTxb.Text = 0
        End If
        pinvoice.project_id = Guid.Parse(Session("pid").ToString)
        pinvoice.ol_client_id = Session("gs_ol_client")
        pinvoice.cutOffStart = dtStartDate
        pinvoice.cutOffEnd = AOCulture.gf_ConvertToSystemDate(hdncutofenddate.Value)
        pinvoice.invoice_date = AOCulture.gf_ConvertToSystemDate(hdninvoicedate.Value)
        pinvoice.invoice_method = InvoiceMethodLst.SelectedItem.ToString
        pinvoice.user_id = Guid.Parse(Session("gs_user_id").ToString)
        pinvoice.expense_markup_by = pmarkupLst.SelectedValue
        ' When the markup-by list has the value 0, the entry is divided by 100, so 10 becomes 0.1;
        ' otherwise it is passed as entered.
        If pmarkupLst.SelectedValue = 0 And IsNumeric(expmarkupTxb.Text.Trim) Then
            pinvoice.expenseMarkup = CDbl(expmarkupTxb.Text.Trim) / 100
        Else
            pinvoice.expenseMarkup = CDbl(expmarkupTxb.Text.Trim)
        End If
        pinvoice.timeShow = invoicetimeslipChk.Checked
        pinvoice.expenseShow = invoiceexpenceChk.Checked
        pinvoice.flag_detaileddraft = showDetailedDraftChk.Checked

        ' Each method reads its adjustment from its own set of controls, and any method not named
        ' here uses the hourly controls. Only Multiple of DSE/DPE and the hourly default can carry
        ' a cap; the others set cap and capAmount to 0.
        Select Case pinvoice.invoice_method
            Case "Stipulated Sum"
                pinvoice.adjustmentMethod = ssAdjLst.SelectedValue
                pinvoice.adjustmentBy = ssAdjbyLst.SelectedItem.ToString
                pinvoice.adjustmentApplyTo = ssApplytoLst.SelectedValue
                pinvoice.adjustmentValue = IIf(IsNumeric(ssAdjTxb.Text.Trim), ssAdjTxb.Text.Trim, 0)
                pinvoice.cap = 0
                pinvoice.capAmount = 0
            Case "Multiple of DSE/DPE"
                pinvoice.adjustmentBy = modAdjbyLst.SelectedItem.ToString
                pinvoice.adjustmentMethod = modAdjLst.SelectedValue
                pinvoice.adjustmentApplyTo = modApplytoLst.SelectedValue
                pinvoice.adjustmentValue = IIf(IsNumeric(modAdjVal.Text.Trim), modAdjVal.Text.Trim, 0)
                ' Checked * -1 turns VB's True of -1 into 1, so the cap is 1 or 0.
                pinvoice.cap = modcapChk.Checked * -1
                pinvoice.capAmount = IIf(IsNumeric(modAmountTxb.Text.Trim), modAmountTxb.Text.Trim, 0)
                pinvoice.dpesMult = IIf(IsNumeric(modrateTxb.Text.Trim), modrateTxb.Text.Trim, 0)
                pinvoice.dpesType = modLst.SelectedItem.ToString
            Case "Percent of Construction"
                pinvoice.adjustmentMethod = pocAdjLst.SelectedValue
                pinvoice.adjustmentBy = pocAdjbyLst.SelectedItem.ToString
                pinvoice.adjustmentApplyTo = pocApplyLst.SelectedValue
                pinvoice.adjustmentValue = IIf(IsNumeric(pocAdjTxb.Text.Trim), pocAdjTxb.Text.Trim, 0)
                pinvoice.cap = 0
                pinvoice.capAmount = 0
            Case "Unit Cost"
                pinvoice.adjustmentMethod = ucAdjLst.SelectedValue
                pinvoice.adjustmentBy = unitcostAdjbyLst.SelectedItem.ToString
                pinvoice.adjustmentApplyTo = unitcostApplyLst.SelectedValue
                pinvoice.adjustmentValue = IIf(IsNumeric(unitcostAdjTxt.Text.Trim), unitcostAdjTxt.Text.Trim, 0)
                pinvoice.cap = 0
                pinvoice.capAmount = 0
            Case Else
                pinvoice.adjustmentBy = hourlyAdjbyLst.SelectedItem.ToString
                pinvoice.adjustmentMethod = hourlySlpAdjLst.SelectedValue
                pinvoice.adjustmentApplyTo = hourlyApplytoLst.SelectedValue
                pinvoice.adjustmentValue = IIf(IsNumeric(hourlyAdjTxb.Text.Trim), hourlyAdjTxb.Text.Trim, 0)
                pinvoice.cap = hourlyCapChk.Checked * -1
                pinvoice.capAmount = IIf(IsNumeric(hourlyAmountTxb.Text.Trim), hourlyAmountTxb.Text.Trim, 0)
        End Select
        ' pdraft starts empty. Whatever it holds after the create call is kept in hdnDraftInvNo,
        ' which lnkViewDraft_Click passes to the invoice preview.
        Dim pdraft As String = ""
        ' An empty permission field is sent as False rather than as an empty string.
        If hdnPermitted.Value = String.Empty Then
            hdnPermitted.Value = False
        End If
        pinvoice.alt_invoice_number = hdnCustInvNo.Value

        ' Result 0 shows the draft links and marks a draft as present; 1 alerts that a draft
        ' exists and shows the links; 4 to 7 pass the code to the client script as sDialog; any
        ' other value leaves the page unchanged.
        newNo = Invoice.gf_CreateInvoice(True, pinvoice, showprior, showretainerChk.Checked, showprojectbalanceRdo.Checked * -1, pdraft, hdnPermitted.Value, True)

        hdnDraftInvNo.Value = pdraft
        fp_setRetainerCtrls()
        If newNo = 0 Then
            hdnDraftExists.Value = 1
            btnactionFinalize.Visible = True
            lnkViewDraft.Visible = True
            lnkDelDraft.Visible = True
            lnkFinalizeDraft.Visible = True
            lnkFinDraftAndPrint.Visible = True
            fp_setRetainerCtrls()

            ' The retainer-finalize links appear only when the available retainer, refreshed by
            ' fp_setRetainerCtrls, is numeric and above 0.
            If IsNumeric(txtRetAvail.Text) AndAlso txtRetAvail.Text > 0.0 Then
                lnkFinRetDraft.Visible = True
                lnkFinRetDraftAndPrint.Visible = True
            End If

            ' Phases are reloaded so the grid shows the values after the draft, just as
            ' lnkDelDraft_Click does after deleting one.
            lf_fillprojectPhase()

            ' A number that differs from the suggested one is recorded as CustomInvNo for this
            ' invoice. lnkDelDraft_Click reads that setting to decide whether to put the draft
            ' number back into invoice_defaults, and then deletes it.
            If hdnCustInvNo.Value <> hdnInvNo.Value Then
                gf_WriteSettings(pinvoice.invoice_id.ToString, "CustomInvNo", True)
            End If


        ElseIf newNo = 1 Then
            ' Unlike result 0, this branch leaves hdnDraftExists unchanged and does not reload the
            ' phases.
            Alert.Show("Draft Invoice already there")

            btnactionFinalize.Visible = True
            lnkViewDraft.Visible = True
            lnkDelDraft.Visible = True
            lnkFinalizeDraft.Visible = True
            lnkFinDraftAndPrint.Visible = True
            If IsNumeric(txtRetAvail.Text) AndAlso txtRetAvail.Text > 0.0 Then
                lnkFinRetDraft.Visible = True
                lnkFinRetDraftAndPrint.Visible = True
            End If
        ElseIf newNo = 4 Then
            ' All four branches use the key MyWin, which lnkViewDraft_Click also uses; only one
            ' branch runs per click, and passing True wraps the assignment in script tags.
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectOptions), "MyWin",
            "sDialog = 4;", True)
        ElseIf newNo = 5 Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectOptions), "MyWin",
            "sDialog = 5;", True)
        ElseIf newNo = 6 Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectOptions), "MyWin",
            "sDialog = 6;", True)
        ElseIf newNo = 7 Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectOptions), "MyWin",
            "sDialog = 7;", True)
        End If

    End Sub

End Class
