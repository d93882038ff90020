' Edits the tax settings for the session's client, one settings row per client plus per-row tax
' flags or rates on that client's pref_job_codes records. On first load, fp_fillControls copies
' the stored row into the controls and ddTaxMethod_SelectedIndexChanged then shows the panels for
' the chosen method and binds its grid. Saving writes the header fields for the selected method
' and then only the grid rows that client script marked in hdnRowChanged. The ItemDataBound
' handlers attach that marking script to each data row's inputs, so they are the link between
' editing in the browser and saving.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class BillingTax
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' If the stored ID differs from the current session ID, the page writes the expiry message
        ' and Response.End stops the rest of the request.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        ' Filling must come first because it sets ddTaxMethod.SelectedValue, which the panel and
        ' grid logic then reads.
        If IsPostBack = False Then
            fp_fillControls()
            ddTaxMethod_SelectedIndexChanged(Nothing, Nothing)
        End If
        If Not IsPostBack Then AOCulture.gf_SaveUserPageView(Me, LorleNia.Security.SecModules.Preferances, "Tax:BillingTax", "")
    End Sub

    ''' <summary>
    ''' Header rates are typed as percents and stored as fractions: "7.5%" loses the "%" to give
    ''' 7.5, then 7.5 / 100 gives 0.075. Any text that IsNumeric rejects is saved as 0. Only the
    ''' fields for the selected method are assigned here.
    ''' </summary>
    Protected Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        Dim objTax As New tax
        objTax.federal_tax_id_number = txtFederalTaxIDNo.Text
        objTax.state_tax_id_number = txtStateTaxIDNo.Text
        objTax.tax_method = ddTaxMethod.SelectedItem.Value

        If ddTaxMethod.SelectedValue = "flat_rate" Then
            objTax.tax_label1 = txtFlatRateLabel.Text
            Dim lsTemp As String = txtFlatRateRate.Text.Replace("%", "")
            objTax.flat_rate_percent = If(IsNumeric(lsTemp), CDbl(lsTemp) / 100, 0)
        ElseIf ddTaxMethod.SelectedValue = "two_rates" Then
            objTax.tax_label1 = txtTwoRatesLabel1.Text
            objTax.tax_label2 = txtTwoRatesLabel2.Text
            Dim lsTemp As String = txtTwoRatesRate1.Text.Replace("%", "")
            Dim lsTemp2 As String = txtTwoRatesRate2.Text.Replace("%", "")
            objTax.rate1_percent = If(IsNumeric(lsTemp), CDbl(lsTemp) / 100, 0)
            objTax.rate2_percent = If(IsNumeric(lsTemp2), CDbl(lsTemp2) / 100, 0)
        ElseIf ddTaxMethod.SelectedValue = "slip_specific" Then
            objTax.tax_label1 = txtSlipLabel1.Text
            objTax.tax_label2 = txtSlipLabel2.Text
            Dim lsTemp As String = txtSlipRate1.Text.Replace("%", "")
            Dim lsTemp2 As String = txtSlipRate2.Text.Replace("%", "")
            objTax.time_slip_rate_percent = If(IsNumeric(lsTemp), CDbl(lsTemp) / 100, 0)
            objTax.expense_slip_rate_percent = If(IsNumeric(lsTemp2), CDbl(lsTemp2) / 100, 0)
            objTax.time_slip_rate_is_default = chkSlipDefault1.Checked
            objTax.expense_slip_rate_is_default = chkSlipDefault2.Checked
        End If

        ' A blank result means the client has no tax row yet, so a new one is inserted with a
        ' fresh Guid. Otherwise the existing row is updated by its id.
        Dim taxID As String = "SELECT tax_id FROM tax WHERE ol_client_id = '" & CInt(Session("gs_ol_client")) & "';"
        taxID = mdlData.gf_ExecuteQueryScalar(taxID, HttpContext.Current.Session("cnGlobal"))
        If taxID = "" Then
            objTax.ol_client_id = Session("gs_ol_client")
            objTax.tax_id = Guid.NewGuid()
            objTax.Insert_tax()
        Else
            objTax.Update_tax(Guid.Parse(taxID))
        End If

        ' The grid branch goes by the item's position in the list, not its value. Index 2 saves
        ' the expense grid and index 3 saves the slip grid, so reordering the list items changes
        ' which grid is written.
        If ddTaxMethod.SelectedIndex = 2 Then
            Dim objPrefJobCodes As New pref_job_codes
            Dim lnIndex As Integer
            For lnIndex = 0 To gridExpense.Items.Count - 1
                ' Only rows whose hidden field reads "RowChanged" (set in the browser by
                ' fpSetRowChangedState) are written. The marker is cleared so the same row is not
                ' saved again on the next postback.
                If CStr(CType(gridExpense.Items(lnIndex).FindControl("hdnRowChanged"), HiddenField).Value & "") <> "RowChanged" Then Continue For
                CType(gridExpense.Items(lnIndex).FindControl("hdnRowChanged"), HiddenField).Value = ""

                ' CInt(True) is -1 in VB, so Math.Abs turns a checked box into 1 and an unchecked
                ' one into 0.
                objPrefJobCodes.use_tax_rate_1 = Math.Abs(CInt(CType(gridExpense.Items(lnIndex).FindControl("chkTaxRate1"), CheckBox).Checked))
                objPrefJobCodes.use_tax_rate_2 = Math.Abs(CInt(CType(gridExpense.Items(lnIndex).FindControl("chkTaxRate2"), CheckBox).Checked))

                ' The first cell holds pref_job_code_id, the first column selected by
                ' bindExpenseGrid.
                objPrefJobCodes.Update_pref_job_codes(Guid.Parse(gridExpense.Items(lnIndex).Cells(0).Text))
            Next
            ' Rebinding reloads the grid so it shows the values as stored.
            bindExpenseGrid()
        ElseIf ddTaxMethod.SelectedIndex = 3 Then
            Dim objPrefJobCodes As New pref_job_codes
            Dim lnIndex As Integer
            For lnIndex = 0 To gridSlip.Items.Count - 1
                If CStr(CType(gridSlip.Items(lnIndex).FindControl("hdnRowChanged"), HiddenField).Value & "") <> "RowChanged" Then Continue For
                CType(gridSlip.Items(lnIndex).FindControl("hdnRowChanged"), HiddenField).Value = ""

                Dim lsTemp As String = CType(gridSlip.Items(lnIndex).FindControl("txtTaxRate"), TextBox).Text.Replace("%", "")
                ' Unlike the header rates, this value is stored as typed without dividing by 100:
                ' "8%" is saved as 8, and bindSlipGrid shows it back as "8.00%".
                objPrefJobCodes.tax_rate_percent = If(IsNumeric(lsTemp), CDbl(lsTemp), 0)

                objPrefJobCodes.Update_pref_job_codes(Guid.Parse(gridSlip.Items(lnIndex).Cells(0).Text))
            Next
            bindSlipGrid()
        End If
        ' The confirmation is queued as startup script under the key "Alert Message" and runs
        ' after the response reaches the browser.
        ScriptManager.RegisterStartupScript(Page, GetType(ContactEdit), "Alert Message", "javascript: gf_DisplayUpdateAddMessage('Information saved successfully.','MID');", True)
    End Sub

    Private Sub lnkSave_Click(sender As Object, e As EventArgs) Handles lnkSave.Click
        ' cmdSave_Click never reads its arguments, so passing Nothing is enough to reuse it.
        cmdSave_Click(Nothing, Nothing)
    End Sub

    Private Sub gridSlip_ItemDataBound(sender As Object, e As DataGridItemEventArgs) Handles gridSlip.ItemDataBound
        ' Header, footer and other non-data rows have no txtTaxRate, so only data rows get the
        ' handler.
        If (e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.SelectedItem) Then
            CType(e.Item.FindControl("txtTaxRate"), TextBox).Attributes.Add("onchange", "fpSetRowChangedState(this)")
        End If
    End Sub

    ''' <summary>
    ''' All five panels are hidden first, then only the ones for the chosen method are shown.
    ''' "no_tax" leaves everything hidden. The matching grid is rebound each time its panel is
    ''' shown.
    ''' </summary>
    Private Sub ddTaxMethod_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ddTaxMethod.SelectedIndexChanged
        pnlFlatRate.Style.Add("display", "none")
        pnlTwoRates.Style.Add("display", "none")
        pnlGridTwoRates.Style.Add("display", "none")
        pnlGridSlip.Style.Add("display", "none")
        pnlSlip.Style.Add("display", "none")

        If ddTaxMethod.SelectedValue = "two_rates" Then
            pnlTwoRates.Style.Add("display", "block")
            pnlGridTwoRates.Style.Add("display", "block")
            bindExpenseGrid()
        ElseIf ddTaxMethod.SelectedValue = "slip_specific" Then
            pnlSlip.Style.Add("display", "block")
            pnlGridSlip.Style.Add("display", "block")
            bindSlipGrid()
        ElseIf ddTaxMethod.SelectedValue = "flat_rate" Then
            pnlFlatRate.Style.Add("display", "block")
        ElseIf ddTaxMethod.SelectedValue = "no_tax" Then
        End If
    End Sub

    Private Sub bindExpenseGrid()
        Dim lsSql As String = "SELECT pref_job_code_id, [description], use_tax_rate_1, use_tax_rate_2 FROM [pref_job_codes] " &
            "WHERE ol_client_id = " & CInt(Session("gs_ol_client")) & ";"
        Dim cn As System.Data.SqlClient.SqlConnection = HttpContext.Current.Session("cnGlobal")
        Dim dt As DataTable = gf_GetDataTable2(cn, lsSql)

        gridExpense.DataSource = dt
        gridExpense.DataBind()
    End Sub

    Private Sub bindSlipGrid()
        ' The rate is formatted in SQL to two decimals with a trailing "%", so 8 becomes "8.00%".
        ' cmdSave_Click strips the "%" again before parsing.
        Dim lsSql As String = "SELECT pref_job_code_id, [description], Cast(CONVERT(DECIMAL(10,2),tax_rate_percent) as varchar(100) ) + '%' AS tax_rate_percent FROM [pref_job_codes] " &
            "WHERE ol_client_id = " & CInt(Session("gs_ol_client")) & ";"
        Dim cn As System.Data.SqlClient.SqlConnection = HttpContext.Current.Session("cnGlobal")
        Dim dt As DataTable = gf_GetDataTable2(cn, lsSql)

        gridSlip.DataSource = dt
        gridSlip.DataBind()
    End Sub

    Private Sub fp_fillControls()
        Dim selectCommand2 As String = "SELECT [federal_tax_id_number], [state_tax_id_number], [tax_method], [tax_label1], [tax_label2], [rate1_percent], [rate2_percent], [flat_rate_percent], [time_slip_rate_percent], [expense_slip_rate_percent], [time_slip_rate_is_default], [expense_slip_rate_is_default] FROM tax " &
        "WHERE ol_client_id = " & CInt(Session("gs_ol_client")) & ";"
        Dim cn As System.Data.SqlClient.SqlConnection = HttpContext.Current.Session("cnGlobal")
        Dim dt As DataTable = gf_GetDataTable2(cn, selectCommand2)

        ' With no stored row, every control keeps its markup default.
        If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
            txtFederalTaxIDNo.Text = dt.Rows(0)("federal_tax_id_number").ToString()
            txtStateTaxIDNo.Text = dt.Rows(0)("state_tax_id_number").ToString()
            ' tax_label1 is copied into all three first-label boxes, because the methods share one
            ' stored label column. Stored fractions are multiplied back by 100 with "%" appended,
            ' so 0.075 shows as "7.5%".
            ddTaxMethod.SelectedValue = dt.Rows(0)("tax_method").ToString()
            txtFlatRateLabel.Text = dt.Rows(0)("tax_label1").ToString()
            txtFlatRateRate.Text = CDbl(dt.Rows(0)("flat_rate_percent").ToString()) * 100 & "%"
            txtTwoRatesLabel1.Text = dt.Rows(0)("tax_label1").ToString()
            txtTwoRatesLabel2.Text = dt.Rows(0)("tax_label2").ToString()
            txtTwoRatesRate1.Text = CDbl(dt.Rows(0)("rate1_percent").ToString()) * 100 & "%"
            txtTwoRatesRate2.Text = CDbl(dt.Rows(0)("rate2_percent").ToString()) * 100 & "%"
            txtSlipLabel1.Text = dt.Rows(0)("tax_label1").ToString()
            txtSlipLabel2.Text = dt.Rows(0)("tax_label2").ToString()
            txtSlipRate1.Text = CDbl(dt.Rows(0)("time_slip_rate_percent").ToString()) * 100 & "%"
            txtSlipRate2.Text = CDbl(dt.Rows(0)("expense_slip_rate_percent").ToString()) * 100 & "%"
            chkSlipDefault1.Checked = CBool(dt.Rows(0)("time_slip_rate_is_default").ToString())
            chkSlipDefault2.Checked = CBool(dt.Rows(0)("expense_slip_rate_is_default").ToString())
        End If
    End Sub

    ''' <summary>
    ''' Returns False for DBNull or for any value that cannot be converted to Boolean. Otherwise it
    ''' returns the converted value.
    ''' </summary>
    Function ff_IsNull(ByVal objParam) As Boolean
        Try
            If IsDBNull(objParam) Then Return False
            Return CType(objParam, Boolean)
        Catch e As Exception
            Return False
        End Try
    End Function

    Private Sub gridExpense_ItemDataBound(sender As Object, e As DataGridItemEventArgs) Handles gridExpense.ItemDataBound
        ' Each checkbox marks its row on click, which is what lets cmdSave_Click pick up the
        ' change in the expense grid.
        If (e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.SelectedItem) Then
            CType(e.Item.FindControl("chkTaxRate1"), CheckBox).Attributes.Add("onclick", "fpSetRowChangedState(this)")
            CType(e.Item.FindControl("chkTaxRate2"), CheckBox).Attributes.Add("onclick", "fpSetRowChangedState(this)")
        End If
    End Sub
End Class
