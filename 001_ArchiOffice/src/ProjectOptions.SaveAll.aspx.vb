' Loads one project's billing settings into the page's controls and writes them back when the save
' link is clicked. fp_SetCtrlVals reads the project_bill row joined to project for the id in
' Session("pid"). It keeps that row's project_bill_id in ViewState and fills every invoice
' method's panel from the same adjustment columns, plus the tax, terms, output and draft-invoice
' fields. lnkSave_Click runs fp_SaveAll, which needs that ViewState id and builds a project_bill
' from the selected method's panel and the shared options. It then updates the row, saves the tax
' details and reloads the controls through fp_SetCtrlVals. lf_SetAdjustment copies one panel's
' adjustment controls into the object.
Imports System.Data.SqlTypes
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.DataVisualization.Charting
Imports System.Web.UI.HtmlControls
Imports System.Web.Security
Imports BQTimeLock2015Netx64

Partial Public Class ProjectOptions
    Inherits System.Web.UI.Page

#Region "MiscellaneousFunctions"
    ''' <summary>
    ''' Fills the billing controls from the stored row. When the query returns no row, none of the
    ''' project_bill controls change, but fp_setRetainerCtrls, the draft-invoice lookup and
    ''' fp_fillDates still run.
    ''' </summary>
    Private Sub fp_SetCtrlVals()
        Dim objSqlNative As New SQLNative
        Dim dbReader As SqlDataReader
        Dim dtTax As New DataTable
        Dim dtDraftInv As DataTable
        Dim strsql As String
        Dim Connection As SqlConnection

        ' Single quotes in the session project id are doubled before it goes inside the quoted
        ' literal, so a value a'b becomes a''b in the text.
        strsql = "SELECT pb.*, project_type_display FROM project_bill pb INNER JOIN project p ON pb.project_id=p.project_id WHERE pb.project_id = '" & Replace(Session("pid") & "", "'", "''") & "'"
        dbReader = objSqlNative.ExecuteSqlReader(strsql)
        If dbReader.HasRows Then
            ' Only the first row returned is read.
            dbReader.Read()
            ' fp_SaveAll reads this id back. When there is no row it is never added, and saving
            ' exits at once.
            Me.ViewState.Add("projBillId", dbReader("project_bill_id"))
            If IsNumeric(dbReader("invoice_summarize_by").ToString()) Then
                invoicesummarizebyLst.SelectedValue = dbReader("invoice_summarize_by")
            End If
            ' Maps the stored method name to a list value. Any other text, including null (which &
            ' "" turns into empty text), selects "HourlyRate". fp_SaveAll maps each value back,
            ' and its Case Else writes "Hourly Rate".
            Select Case dbReader("invoice_method") & ""
                Case "Stipulated Sum"
                    InvoiceMethodLst.SelectedValue = "ss"
                Case "Multiple of DSE/DPE"
                    InvoiceMethodLst.SelectedValue = "mod/DPE"
                Case "Percent of Construction"
                    InvoiceMethodLst.SelectedValue = "poc"
                Case "Unit Cost"
                    InvoiceMethodLst.SelectedValue = "UnitCost"
                Case Else
                    InvoiceMethodLst.SelectedValue = "HourlyRate"
            End Select
            ' Copies the chosen method's list value into a hidden field on the page.
            hdnInvMethod.Value = InvoiceMethodLst.SelectedValue
            If (dbReader("flag_cap") & "") = "1" Then
                hourlyCapChk.Checked = True
            Else
                hourlyCapChk.Checked = False
            End If
            ' The hourly panel is filled from the shared adjustment and cap columns. The ss, mod,
            ' poc and unit cost panels below read the same columns, so every panel shows the same
            ' values whichever method is stored.
            hourlyAmountTxb.Text = (dbReader("hourly_cap_amount") & "")
            hourlySlpAdjLst.SelectedValue = (dbReader("adjustment_type") & "")
            hourlyAdjbyLst.SelectedValue = (dbReader("adjustment_by") & "")
            hourlyApplytoLst.SelectedValue = (dbReader("adjustment_apply_to") & "")
            hourlyAdjTxb.Text = (dbReader("adjustment_amount") & "")
            hourlyAdjDescTxb.Text = (dbReader("adjustment_description") & "")

            Dim dtBudFee As New DataTable
            ' ssamountTxb shows the budget total from the first row of this table, formatted to
            ' two decimals.
            dtBudFee = Invoice.gf_GetProjBudDetails
            If Not dtBudFee Is Nothing AndAlso dtBudFee.Rows.Count > 0 Then
                ssamountTxb.Text = AOCulture.gf_ApplyCurrencyFormat(dtBudFee.Rows(0).Item("ssTotalBudFee").ToString(), 2)
            End If
            ' A null adjustment_type gives empty text, which IsNumeric rejects, so this list keeps
            ' its current selection.
            If IsNumeric(dbReader("adjustment_type").ToString) Then
                ssAdjLst.SelectedValue = dbReader("adjustment_type").ToString
            End If
            ssAdjbyLst.SelectedValue = (dbReader("adjustment_by") & "")
            ssApplytoLst.SelectedValue = (dbReader("adjustment_apply_to") & "")
            ssAdjTxb.Text = (dbReader("adjustment_amount") & "")
            ssAdjDescTxb.Text = (dbReader("adjustment_description") & "")

            modAdjLst.SelectedValue = (dbReader("adjustment_type") & "")
            modAdjbyLst.SelectedValue = (dbReader("adjustment_by") & "")
            modApplytoLst.SelectedValue = (dbReader("adjustment_apply_to") & "")
            modAdjVal.Text = (dbReader("adjustment_amount") & "")
            modAmountTxb.Text = (dbReader("hourly_cap_amount") & "")
            modAdjDescTxb.Text = (dbReader("adjustment_description") & "")
            If (dbReader("flag_cap") & "") = "1" Then
                modcapChk.Checked = True
            Else
                modcapChk.Checked = False
            End If
            modLst.SelectedValue = (dbReader("dsedpe_type") & "")
            modrateTxb.Text = (dbReader("dsedpe_rate") & "")

            If IsNumeric(dbReader("adjustment_type").ToString) Then
                pocAdjLst.SelectedValue = dbReader("adjustment_type").ToString
            End If
            pocAdjbyLst.SelectedValue = (dbReader("adjustment_by") & "")
            pocApplyLst.SelectedValue = (dbReader("adjustment_apply_to") & "")
            pocAdjTxb.Text = (dbReader("adjustment_amount") & "")
            pocDescTxb.Text = (dbReader("adjustment_description") & "")
            pocfeeTxb.Text = (dbReader("poc_fees_clc") & "")
            If IsNumeric(dbReader("poc_percent") & "") Then
                ' poc_percent is held as a fraction and shown times 100: 0.05 shows as 5.
                ' fp_SaveAll divides by 100 again.
                pocPercentTxb.Text = (dbReader("poc_percent")) * 100
            End If
            pocValueTxb.Text = (dbReader("poc_value") & "")

            If IsNumeric(dbReader("adjustment_type").ToString) Then
                ucAdjLst.SelectedValue = dbReader("adjustment_type").ToString
            End If
            unitcostAdjbyLst.SelectedValue = (dbReader("adjustment_by") & "")
            unitcostApplyLst.SelectedValue = (dbReader("adjustment_apply_to") & "")
            unitcostAdjTxt.Text = (dbReader("adjustment_amount") & "")
            unitcostDescTxt.Text = (dbReader("adjustment_description") & "")
            ' Both unit lists read unit_cost_units, but fp_SaveAll writes that column back only
            ' from unitcostRateLst.
            unitcostRateLst.SelectedValue = (dbReader("unit_cost_units") & "")
            unitcostsizeLst.SelectedValue = (dbReader("unit_cost_units") & "")
            unitcostrateTxb.Text = (dbReader("unit_cost_rate") & "")
            unitcostsizeTxb.Text = (dbReader("unit_cost_size") & "")
            ' The amount is rate times size when both are numeric: rate 12.5 and size 400 give
            ' 5000.
            If IsNumeric(unitcostrateTxb.Text.Trim) AndAlso IsNumeric(unitcostsizeTxb.Text.Trim) Then
                unitcostamountTxb.Text = (unitcostrateTxb.Text.Trim) * (unitcostsizeTxb.Text.Trim)
            End If

            ' With no product, or a product of "0" while the poc value is numeric, the amount
            ' falls back to the stored poc_value.
            If unitcostamountTxb.Text.Trim = "" Or (unitcostamountTxb.Text = "0" AndAlso IsNumeric(pocValueTxb.Text.Trim)) Then
                unitcostamountTxb.Text = pocValueTxb.Text
            End If
            ' The raw number goes into hdnUCAmt before the text box is reformatted as currency, so
            ' the hidden field keeps a plain numeric value.
            If IsNumeric(unitcostamountTxb.Text) Then
                hdnUCAmt.Value = unitcostamountTxb.Text
                unitcostamountTxb.Text = AOCulture.gf_ApplyCurrencyFormat(unitcostamountTxb.Text, 2)
            End If

            ' An empty expense_markup_by selects list value 1.
            pmarkupLst.SelectedValue = If((dbReader("expense_markup_by") & "") <> "", (dbReader("expense_markup_by") & ""), 1)
            ' For markup type "0" the stored fraction is shown times 100, the reverse of the
            ' division in fp_SaveAll. Other types show the stored amount unchanged.
            If Me.pmarkupLst.SelectedValue = "0" And IsNumeric(dbReader("expense_markup_amount") & "") Then
                expmarkupTxb.Text = dbReader("expense_markup_amount") * 100
            Else
                expmarkupTxb.Text = (dbReader("expense_markup_amount") & "")
            End If
            cmbShow.SelectedValue = (dbReader("show_optional_report") & "")
            If (dbReader("flag_include_statement") & "") = "1" Then
                includeStatementChk.Checked = True
            Else
                includeStatementChk.Checked = False
            End If
            If (dbReader("flag_show_retainer") & "") = "1" Then
                showretainerChk.Checked = True
            Else
                showretainerChk.Checked = False
            End If
            If (dbReader("flag_show_fee_calc") & "") = "1" Then
                showfeeCalculationChk.Checked = True
            Else
                showfeeCalculationChk.Checked = False
            End If
            ' Value "1" selects the invoice-total radio and any other value the project-balance
            ' radio. fp_SaveAll stores 1 only when the invoice-total radio is checked.
            If (dbReader("invoice_balance_due") & "") = "1" Then
                showinvoicetotalRdo.Checked = True
            Else
                showprojectbalanceRdo.Checked = True
            End If
            If dbReader("invoice_report").ToString <> "" Then
                invoicetemplateLst.SelectedValue = dbReader("invoice_report").ToString
            End If
            invoicemessageTxt.Text = (dbReader("invoice_message") & "")
            If (dbReader("flag_invoice_msg_top") & "") = "1" Then
                displayattopChk.Checked = True
            Else
                displayattopChk.Checked = False
            End If
            invoicetitleTxt.Text = (dbReader("invoice_title") & "")
            ' Value "1" selects RTF output. Every other value, including "0" and empty, selects
            ' PDF, which matches fp_SaveAll writing 1 only for RTF.
            If (dbReader("invoice_output") & "") = "0" Then
                PdfRdo.Checked = True
            ElseIf (dbReader("invoice_output") & "") = "" Then
                PdfRdo.Checked = True
            ElseIf (dbReader("invoice_output") & "") = "1" Then
                rtfRdo.Checked = True
            Else
                PdfRdo.Checked = True
            End If
            If (dbReader("flag_invoice_time") & "") = "1" Then
                invoicetimeslipChk.Checked = True
            Else
                invoicetimeslipChk.Checked = False
            End If
            If (dbReader("flag_invoice_exp") & "") = "1" Then
                invoiceexpenceChk.Checked = True
            Else
                invoiceexpenceChk.Checked = False
            End If

            ' The time and expense method values are kept in hidden fields rather than set on
            ' visible lists.
            hdnInvTimeLst.Value = (dbReader("invoice_time_method") & "")
            hdnInvExpLst.Value = (dbReader("invoice_exp_method") & "")

            ' BudByPerc is read from the first row of the budget table fetched above.
            hdnBudFeeType.Value = (dtBudFee.Rows(0).Item("BudByPerc") & "")

            If (dbReader("flag_invoice_time_showhrs") & "") = "1" Then
                showhoursChk.Checked = True
            Else
                showhoursChk.Checked = False
            End If
            If (dbReader("flag_invoice_time_showrate") & "") = "1" Then
                showrateChk.Checked = True
            Else
                showrateChk.Checked = False
            End If
            If (dbReader("flag_invoice_exp_qtyrate") & "") = "1" Then
                showquntyrateChk.Checked = True
            Else
                showquntyrateChk.Checked = False
            End If
            ' Tax labels come from the first row of the tax table. When that table is empty, fixed
            ' default labels are used instead.
            dtTax = tax.Get_Tax(tax.TaxFrom.TaxTable, "")
            If Not dtTax Is Nothing AndAlso dtTax.Rows.Count > 0 Then
                lblCstmTaxPST.Text = dtTax.Rows(0).Item("tax_label1").ToString
                lblCstmTaxGST.Text = dtTax.Rows(0).Item("tax_label2").ToString
                lblTimeTax.Text = dtTax.Rows(0).Item("tax_label1").ToString & "(%) :"
                lblExpTax.Text = dtTax.Rows(0).Item("tax_label2").ToString & "(%) :"
            Else
                lblCstmTaxPST.Text = "PST"
                lblCstmTaxGST.Text = "GST"
                lblTimeTax.Text = "Time (%) :"
                lblExpTax.Text = "Expense (%) :"
            End If
            txtapplyPST.Text = (dbReader("tax_rate1") & "")
            txtapplyGST.Text = (dbReader("tax_rate2") & "")
            txtTimeTxt.Text = (dbReader("tax_rate_time") & "")
            txtExpTxt.Text = (dbReader("tax_rate_exp") & "")
            ' "P6" multiplies by 100, adds a percent sign and shows six decimals, so a stored 0.07
            ' displays as roughly 7.000000 %, with spacing set by culture.
            If IsNumeric(txtapplyPST.Text) Then
                txtapplyPST.Text = Decimal.Parse(txtapplyPST.Text).ToString("P6")
            End If
            If IsNumeric(txtapplyGST.Text) Then
                txtapplyGST.Text = Decimal.Parse(txtapplyGST.Text).ToString("P6")
            End If

            If IsNumeric(txtTimeTxt.Text) Then
                txtTimeTxt.Text = Decimal.Parse(txtTimeTxt.Text).ToString("P6")
            End If
            If IsNumeric(txtExpTxt.Text) Then
                txtExpTxt.Text = Decimal.Parse(txtExpTxt.Text).ToString("P6")
            End If

            ddlTaxType.SelectedValue = (dbReader("tax_method") & "")
            ' hdnTaxArr holds six values, each followed by Chr(254): the two labels, then the four
            ' rates as stored rather than percent-formatted. Splitting on that character gives six
            ' values and a trailing empty item.
            hdnTaxArr.Value = lblCstmTaxPST.Text & Chr(254)
            hdnTaxArr.Value &= lblCstmTaxGST.Text & Chr(254)
            hdnTaxArr.Value &= dbReader("tax_rate1").ToString & Chr(254)
            hdnTaxArr.Value &= dbReader("tax_rate2").ToString & Chr(254)
            hdnTaxArr.Value &= dbReader("tax_rate_time").ToString & Chr(254)
            hdnTaxArr.Value &= dbReader("tax_rate_exp").ToString & Chr(254)
            hdnProjType.Value = dbReader("project_type_display").ToString

            ' A payment term is selected only when the column is non-null and not Guid.Empty.
            ' CType to Guid expects a uniqueidentifier value.
            If Not IsDBNull(dbReader("payment_terms")) AndAlso CType(dbReader("payment_terms"), Guid) <> Guid.Empty Then
                ddlpaymentterm.SelectedValue = dbReader("payment_terms").ToString
            End If

            If Not IsDBNull(dbReader("interest_terms")) AndAlso CType(dbReader("interest_terms"), Guid) <> Guid.Empty Then
                ddlInterestTerm.SelectedValue = dbReader("interest_terms").ToString
            End If

            ' The annual rate is shown only when it is numeric, so null leaves the text box as it
            ' was.
            If IsNumeric(dbReader("interest_rate").ToString) Then
                txtannualrate.Text = dbReader("interest_rate")
            End If

            If (dbReader("flag_compound_interest") & "") = "1" Then
                chkompoundintrest.Checked = True
            Else
                chkompoundintrest.Checked = False
            End If

            ' Null and any value other than "1" leave the task checkbox unchecked.
            If Not IsDBNull(dbReader("Flag_Show_Task")) AndAlso (dbReader("Flag_Show_Task") & "") = "1" Then
                showTaskForTime.Checked = True
            Else
                showTaskForTime.Checked = False
            End If

            If Not IsDBNull(dbReader("Flag_Show_Detailed_Draft")) AndAlso (dbReader("Flag_Show_Detailed_Draft") & "") = "1" Then
                showDetailedDraftChk.Checked = True
            Else
                showDetailedDraftChk.Checked = False
            End If

        End If
        ' Runs whether or not a project_bill row was found.
        fp_setRetainerCtrls()
        ' Looks for draft invoices of the project with ol_client_id 1. This query runs on the
        ' session's cnGlobal connection rather than through SQLNative.
        strsql = "SELECT invoice_number, ISNULL(flag_detaileddraft,0) AS flag_detaileddraft  FROM invoice WHERE project_id = '" & Replace(Session("pid") & "", "'", "''") & "'"
        strsql = strsql & " AND ol_client_id=1 AND flag_draft=1"
        Connection = Context.Session("cnGlobal")
        dtDraftInv = gf_GetDataTable2(Connection, strsql)
        If Not dtDraftInv Is Nothing AndAlso dtDraftInv.Rows.Count > 0 Then
            ' Only the first draft's number is kept. With no draft, the hidden field keeps its
            ' earlier value.
            hdnDraftInvNo.Value = dtDraftInv.Rows(0).Item("invoice_number")
        End If
        fp_fillDates()
    End Sub
#End Region

#Region "Save All Button Click"
    ''' <summary>
    ''' The save link only delegates to fp_SaveAll.
    ''' </summary>
    Private Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        fp_SaveAll()
    End Sub

#End Region

#Region "Save All"
    ''' <summary>
    ''' Writes the billing controls back into the project's project_bill row (the reverse of
    ''' fp_SetCtrlVals, the adjustment and cap fields from the panel of the chosen invoice method),
    ''' then the tax details, and reloads the controls.
    ''' </summary>
    Private Sub fp_SaveAll()
        ' Empty when fp_SetCtrlVals found no row, in which case nothing is written.
        Dim billID As String = Convert.ToString(Me.ViewState("projBillId"))
        If billID = "" Then Exit Sub
        Dim obj As New project_bill
        ' Each branch reads only the selected method's panel, so edits made in the other panels
        ' are not saved.
        Select Case InvoiceMethodLst.SelectedValue
            Case "ss"
                obj.invoice_method = "Stipulated Sum"
                lf_SetAdjustment(obj, ssAdjLst, ssAdjbyLst, ssApplytoLst, ssAdjTxb, ssAdjDescTxb)
            Case "mod/DPE"
                obj.invoice_method = "Multiple of DSE/DPE"
                lf_SetAdjustment(obj, modAdjLst, modAdjbyLst, modApplytoLst, modAdjVal, modAdjDescTxb)
                ' Cap flag and cap amount are written only for the mod and hourly methods, the two
                ' panels that have a cap.
                obj.flag_cap = If(modcapChk.Checked, 1, 0)
                ' Val reads the leading number of the text and gives 0 for empty or non-numeric
                ' text.
                obj.hourly_cap_amount = Val(modAmountTxb.Text)
                obj.dsedpe_type = modLst.SelectedValue
                obj.dsedpe_rate = Val(modrateTxb.Text)
            Case "poc"
                obj.invoice_method = "Percent of Construction"
                lf_SetAdjustment(obj, pocAdjLst, pocAdjbyLst, pocApplyLst, pocAdjTxb, pocDescTxb)
                obj.poc_value = Val(pocValueTxb.Text)
                ' A percent entered as 5 is stored as 0.05, matching the times-100 display on
                ' load.
                obj.poc_percent = Val(pocPercentTxb.Text) / 100
            Case "UnitCost"
                obj.invoice_method = "Unit Cost"
                lf_SetAdjustment(obj, ucAdjLst, unitcostAdjbyLst, unitcostApplyLst, unitcostAdjTxt, unitcostDescTxt)
                ' unit_cost_units is taken from unitcostRateLst, not unitcostsizeLst.
                obj.unit_cost_units = unitcostRateLst.SelectedValue
                obj.unit_cost_rate = Val(unitcostrateTxb.Text)
                obj.unit_cost_size = Val(unitcostsizeTxb.Text)
            Case Else
                obj.invoice_method = "Hourly Rate"
                lf_SetAdjustment(obj, hourlySlpAdjLst, hourlyAdjbyLst, hourlyApplytoLst, hourlyAdjTxb, hourlyAdjDescTxb)
                obj.flag_cap = If(hourlyCapChk.Checked, 1, 0)
                obj.hourly_cap_amount = Val(hourlyAmountTxb.Text)
        End Select
        ' List values are written only when numeric and are converted to Short. An empty selection
        ' leaves the property unset.
        If IsNumeric(invoicesummarizebyLst.SelectedValue) Then obj.invoice_summarize_by = CShort(invoicesummarizebyLst.SelectedValue)
        If IsNumeric(pmarkupLst.SelectedValue) Then
            obj.expense_markup_by = CShort(pmarkupLst.SelectedValue)
            ' Type "0" is a percent shown as 15 and stored as 0.15.
            obj.expense_markup_amount = If(pmarkupLst.SelectedValue = "0", Val(expmarkupTxb.Text) / 100, Val(expmarkupTxb.Text))
        End If
        If IsNumeric(cmbShow.SelectedValue) Then obj.show_optional_report = CShort(cmbShow.SelectedValue)
        obj.flag_include_statement = If(includeStatementChk.Checked, 1, 0)
        obj.flag_show_retainer = If(showretainerChk.Checked, 1, 0)
        obj.flag_show_fee_calc = If(showfeeCalculationChk.Checked, 1, 0)
        obj.invoice_balance_due = If(showinvoicetotalRdo.Checked, 1, 0)
        Dim report As Guid
        ' The report is set only when the template value parses as a Guid. Otherwise
        ' invoice_report is left unset.
        If Guid.TryParse(invoicetemplateLst.SelectedValue, report) Then obj.invoice_report = report
        obj.invoice_message = invoicemessageTxt.Text
        obj.flag_invoice_msg_top = If(displayattopChk.Checked, 1, 0)
        obj.invoice_title = invoicetitleTxt.Text
        ' RTF is stored as 1 and PDF as 0, the values fp_SetCtrlVals reads back.
        obj.invoice_output = If(rtfRdo.Checked, 1, 0)
        obj.flag_invoice_time = If(invoicetimeslipChk.Checked, 1, 0)
        obj.flag_invoice_exp = If(invoiceexpenceChk.Checked, 1, 0)
        ' Guid.Parse throws FormatException when the ViewState id is not a GUID, and then neither
        ' the update nor the tax save runs.
        obj.Update_project_bill(Guid.Parse(billID))
        ' Tax details are saved in a separate step, with a fresh project_bill, after the main
        ' update.
        fp_SaveTaxDets(New project_bill)
        ' Reloading shows the stored values in display form again, such as the percent-formatted
        ' taxes and currency amounts.
        fp_SetCtrlVals()
    End Sub

    ''' <summary>The adjustment fields of one invoice method's panel.</summary>
    Friend Shared Sub lf_SetAdjustment(ByVal obj As project_bill, ByVal typeLst As ListControl, ByVal byLst As ListControl, ByVal applyLst As ListControl, ByVal amountTxt As TextBox, ByVal descTxt As TextBox)
        ' Each list value is copied only when numeric, and the amount goes through Val, so empty
        ' text stores 0. Being Shared, the method works on any panel's controls passed in.
        If IsNumeric(typeLst.SelectedValue) Then obj.adjustment_type = CShort(typeLst.SelectedValue)
        If IsNumeric(byLst.SelectedValue) Then obj.adjustment_by = CShort(byLst.SelectedValue)
        If IsNumeric(applyLst.SelectedValue) Then obj.adjustment_apply_to = CShort(applyLst.SelectedValue)
        obj.adjustment_amount = Val(amountTxt.Text)
        obj.adjustment_description = descTxt.Text
    End Sub
#End Region
End Class
