Imports ArchiOffice
Imports System.Web.UI.WebControls

Namespace Global.ElriTec
''' <summary>
''' Builds a project billing summary page from two tables, one for phases and one for job codes,
''' each holding budget, actual and invoiced figures. On first load lf_fillGrids queries both
''' tables, rolls child values up into their parent rows, stores the tables in ViewState and binds
''' the top-level rows; the row-bound handlers then fill nested grids by filtering the stored tables
''' on parent_id. lf_fillPhaseTotal and then lf_filljobTotal fill the Decimal fields and the label
''' tooltips, in that order, because the grand totals in the second method add fields set by the
''' first. Postbacks whose event target is fp_FinalizeDraft or fp_deleteDraft act on the project's
''' draft invoice, and the button handlers generate an invoice or open the summary report. The
''' invoice and cut-off dates are saved with gf_WriteSettings and read back into the form by
''' fp_fillDates after each invoice action.
''' </summary>
Public Class ProjectSummary
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Set from Session("Pid") on first load only; the other methods parse the session value again
    ''' instead of reading this field.
    ''' </summary>
    Private _projectId As Guid?
    ''' <summary>
    ''' Phase budget totals over top-level rows, set by lf_fillPhaseTotal. b_feeExp receives the
    ''' summed BudHourlyFee column and b_HoursFee the summed BudFeeExp column, and the tooltips and
    ''' grand totals use them in that sense.
    ''' </summary>
    Protected b_Percent As Decimal = New Decimal()
    Protected b_Hours As Decimal = New Decimal()
    Protected b_feeExp As Decimal = New Decimal()
    Protected b_HoursFee As Decimal = New Decimal()
    Protected b_budgetRate As Decimal = New Decimal()

    ''' <summary>
    ''' Phase actual totals; a_Percent stays 0 unless the two phase budget fee totals add up to more
    ''' than zero.
    ''' </summary>
    Protected a_Percent As Decimal = New Decimal()
    Protected a_actRate As Decimal = New Decimal()
    Protected a_Hours As Decimal = New Decimal()
    Protected a_feeExp As Decimal = New Decimal()

    ''' <summary>
    ''' Phase invoiced totals; i_Percent keeps its zero default under the same budget condition as
    ''' a_Percent.
    ''' </summary>
    Protected i_Percent As Decimal = New Decimal()
    Protected i_HoursFee As Decimal = New Decimal()
    Protected i_feeExp As Decimal = New Decimal()
    Protected i_remain As Decimal = New Decimal()

    ''' <summary>
    ''' Job-code budget totals, set by lf_filljobTotal from the top-level job-code rows.
    ''' </summary>
    Protected jb_Hours As Decimal = New Decimal()
    Protected jb_feeExp As Decimal = New Decimal()
    Protected jb_brate As Decimal = New Decimal()
    Protected jb_HoursFee As Decimal = New Decimal()

    ''' <summary>
    ''' Job-code actual totals; ja_Percent stays 0 when jb_feeExp is not positive.
    ''' </summary>
    Protected ja_Percent As Decimal = New Decimal()
    Protected ja_Hours As Decimal = New Decimal()
    Protected ja_brate As Decimal = New Decimal()
    Protected ja_feeExp As Decimal = New Decimal()

    ''' <summary>
    ''' Job-code invoiced totals; ji_Percent is guarded by the same positive jb_feeExp test.
    ''' </summary>
    Protected ji_Percent As Decimal = New Decimal()
    Protected ji_Fee As Decimal = New Decimal()
    Protected ji_remain As Decimal = New Decimal()

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        'check for session id
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            mdlGlobalProcs.gp_DisplaySessionTimeOutMessage()
            Response.Write(mdlGlobalDeclarations.gs_SessionExpireMessageRoot)
            Response.End()
            'If not expired then visit the form portion:
        End If
        ' These hidden fields are registered on every request, postbacks included, so the client
        ' always receives the product flavor and mode.
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", mdlGlobalDeclarations.gs_ProductMode)
        ' Any exception inside this block is only written to the trace, so the page still renders
        ' with whatever was filled before the failure.
        Try
            If (Not Page.IsPostBack) Then
                ' Session("Pid") has to hold a GUID string; if it does not, the exception is
                ' caught below and the grids stay unbound.
                _projectId = New Guid(Me.Session("Pid").ToString())
                If Not Session("clientid").ToString() = String.Empty Then
                    hdnClientId.Value = (Session("clientid").ToString())
                End If
                billingclientTxt.Text = Session("clientname").ToString()
                ' Binds both grids and fills the total fields before the currency labels below are
                ' set.
                lf_fillGrids()
                AOCulture.gf_AddSystemCurrencyInfo(Me)
                ' The currency symbol is built once here and copied into the other per-hour
                ' captions, so they all match.
                lblperhourtext.Text = AOCulture.gf_getCurrencySymbol() + "/Hours"
                jobCodeHourlyRadiotext.Text = lblperhourtext.Text
                dollarhours.Text = AOCulture.gf_getCurrencySymbol() + "/Hr"
                dollardhrdbudget.Text = dollarhours.Text
                dollarhoursbudgetAdd.Text = dollarhours.Text
                dollarActhours.Text = dollarhours.Text

                ' Only a "0" at index 70 of the ProjectSec session value clears hdnCanCreateInv;
                ' any other character leaves the field as it was.
                If Session("ProjectSec")(70) = "0" Then
                    hdnCanCreateInv.Value = "0"
                End If
                Dim id As Guid = System.Guid.Parse(CStr(Session("pid")))
                ' A result of 0 means the project has no draft, so only the create link is
                ' offered. Any other result hides the create link and shows the delete and
                ' finalize draft links instead.
                If Invoice.HasDraftInvoice(id.ToString(), "1") = 0 Then
                    lnkCreateInv.Visible = True
                    lnkDeleteDraft.Visible = False
                    lnkCreateInv.Disabled = False
                    lnkFinDraft.Visible = False
                Else
                    lnkCreateInv.Visible = False
                    lnkDeleteDraft.Visible = True
                    lnkCreateInv.Disabled = True
                    lnkFinDraft.Visible = True
                End If
                ' Without the view_values right on the TimeExpense module, the hidden field tells
                ' the client side that slip values are not to be shown.
                If Not LorleNia.Security.gf_GetOneSecurity(LorleNia.Security.SecModules.TimeExpense, "view_values") Then
                    hdnviewslipvalue.Value = "false"
                End If
                ' The project's project_type_display value is passed to the client through
                ' hdnHelper.
                hdnHelper.Value = mdlData.gf_ExecuteQueryScalar("SELECT project_type_display from project WHERE project_id = '" & id.ToString() & "'", Context.Session("cnGlobal"))
                ' Loads the saved invoice and cut-off dates and the next invoice number into the
                ' form.
                fp_fillDates()
                AOCulture.gf_SaveUserPageView(Me, LorleNia.Security.SecModules.Projects, "ProjectBilling&BillingTab=btnsummary", Session("pid"))

            Else
                ' On postback the form field named by postEventSourceID holds the event target.
                ' The two draft actions are dispatched here by that name, and other targets fall
                ' through to normal control events. The grids are not requeried on postback, so
                ' they rely on their view state.
                If Request.Form(postEventSourceID).Trim() = "fp_FinalizeDraft" Then
                    fp_FinalizeDraft()
                ElseIf Request.Form(postEventSourceID).Trim() = "fp_deleteDraft" Then
                    fp_deleteDraft()
                End If
            End If
        Catch ex As Exception
            ' Tracing is switched on for this request so the exception text becomes visible.
            Trace.IsEnabled = True
            Trace.Write(ex.ToString())
        End Try
        ' Runs after the Try block on every request, including failed ones and postbacks.
        AOCulture.gf_AddDateFormatAndCurrencyInfo(Me)
    End Sub
    ''' <summary>
    ''' Keeps maxLength - 3 characters and appends " ...", so the result is one character longer
    ''' than maxLength. For example, "ABCDEFGHIJ" with maxLength 8 becomes "ABCDE ...", which is 9
    ''' characters. A maxLength below 3 makes Substring throw.
    ''' </summary>
    Public Function TruncateString(ByVal strText As String, ByVal maxLength As Integer) As String
        If strText.Length > maxLength Then
            Return strText.Substring(0, maxLength - 3) + " ..."
        Else
            Return strText
        End If
    End Function
    ''' <summary>
    ''' Runs two queries, one per phase and one per job code. Each result is rolled up the parent
    ''' tree, stored in ViewState for the nested grids, bound at the top level and totalled into the
    ''' page fields.
    ''' </summary>
    Private Sub lf_fillGrids()
        Dim gPid As Guid
        Guid.TryParse(Convert.ToString(Session("pid")), gPid)
        ' Per phase, time_expense rows of this project count only when they are reimbursable or
        ' capped non-type-2 slips, and type-2 slips with flag_cap 0 add 0. Percentages divide by
        ' the hourly budget when flag_hourly_fee = 1 and by the fixed budget otherwise, and a zero
        ' budget gives 0. For example, an hourly budget of 1000 with FeeExp 250 gives ActPerc
        ' 0.25. InvRem for a fixed phase with budget 5000 and 1200 invoiced is 3800; hourly phases
        ' get a remainder only when flag_hourly_cap = 1. Invoiced sums exclude draft invoices.
        Dim strSQL As String = "SELECT pp.*, ROUND(ISNULL(pp.clc_budget_percent, 0), 2) AS clc_budget_percent, ROUND(ISNULL(pp.budget_hours, 0), 2) As budget_hours, pp.phase_name, pp.budget_rate, pp.budget_fees_fixed AS BudFeeExp, pp.budget_fees_hourly As BudHourlyFee, " +
     "CASE WHEN pp.flag_hourly_fee = 1 THEN (CASE WHEN ISNULL(budget_fees_hourly,0) > 0 THEN ISNULL(te.FeeExp,0)/budget_fees_hourly ELSE 0 END)ELSE (CASE WHEN ISNULL(budget_fees_fixed,0) > 0 THEN ISNULL(te.FeeExp,0)/budget_fees_fixed ELSE 0 END) END As ActPerc," +
     "ROUND(ISNULL(BasicHours, 0), 2) AS BasicHours, CASE WHEN ISNULL(BasicHours, 0) > 0 THEN ISNULL(te.FeeExp,0)/BasicHours ELSE 0 END As ActRate, ISNULL(te.FeeExp,0) As ActFeeExp," +
     "CASE WHEN pp.flag_hourly_fee = 1 THEN CASE WHEN ISNULL(budget_fees_hourly,0) > 0 THEN ISNULL(Invcd, 0)/budget_fees_hourly ELSE 0 END ELSE CASE WHEN ISNULL(budget_fees_fixed,0) > 0 THEN ISNULL(Invcd, 0)/budget_fees_fixed ELSE 0 END END As InvPerc, " +
     "CASE WHEN pp.flag_hourly_fee = 1 THEN NULL ELSE Invcd END As InvFeeExp, CASE WHEN pp.flag_hourly_fee = 1 THEN Invcd ELSE NULL END As InvHRFee, " +
     "CASE WHEN pp.flag_hourly_fee = 1  THEN CASE WHEN (ISNULL(pp.budget_fees_hourly, 0) <> 0 AND pp.flag_hourly_cap = 1) THEN ISNULL(budget_fees_hourly, 0)- ISNULL(Invcd, 0) ELSE 0 End ELSE CASE WHEN ISNULL(budget_fees_fixed, 0) <> 0 THEN ISNULL(budget_fees_fixed, 0)- ISNULL(Invcd, 0) ELSE 0 End END As InvRem " +
            "From project_phase pp LEFT JOIN (SELECT SUM(CASE WHEN slip_type_id = 2 AND flag_cap = 0 THEN 0 ELSE ISNULL(total, 0) END) As FeeExp, SUM(CASE WHEN slip_type_id <> 2 THEN hours ELSE 0 END) As BasicHours, phase_id FROM (SELECT * " +
                                             "FROM time_expense WHERE project_id ='" & gPid.ToString() & "') te INNER JOIN project_job_code PJC ON te.job_code_id = PJC.project_job_code_id WHERE ISNULL(flag_reimbursable, 0) = 1 OR (flag_cap =1 AND slip_type_id <> 2) " +
     "GROUP BY phase_id) te ON pp.project_phase_id=te.phase_id " +
        "LEFT JOIN (SELECT SUM(ISNULL(IL.amount, 0)) AS Invcd, IL.project_phase_id FROM invoice_lineitems IL INNER JOIN invoice I ON I.invoice_id=IL.invoice_id " +
     "WHERE ISNULL(i.flag_draft, 0) <> 1 GROUP BY IL.project_phase_id) IL ON pp.project_phase_id=IL.project_phase_id " +
     "Where project_id = '" & gPid.ToString() & "' " +
     "ORDER BY sort_order"
        ' The rollup must happen before the table is stored and totalled, so that parent rows
        ' carry their subtree sums. Because the method swallows its own errors, a failed rollup
        ' leaves the table partly updated.
        Dim tbl As DataTable = TypeHelper.gf_GetDataTable(strSQL)
        fp_VerifyColSums(tbl)
        If Not tbl Is Nothing Then
            ' ff_GridSource and the nested row handlers read this stored copy, so the key name
            ' must match what they select.
            ViewState.Add("PhaseTable", tbl)
            ' Only rows without a parent are bound here; deeper levels are bound from the
            ' RowDataBound handlers.
            grdprojectPhase.DataSource = ff_GridSource("parent_id IS NULL", 0)
            grdprojectPhase.DataBind()
            ' Must run before lf_filljobTotal, which adds these phase fields into the grand
            ' totals.
            lf_fillPhaseTotal(tbl)
        End If

        ' Per job code, FeeExp and AddHours come from type-1 slips and reimbursable type-2 slips.
        ' InvFee sums only slips whose completion_image equals the billed image path. ActRate has
        ' no ELSE branch, so it is NULL when AddHours is 0. Only job codes with flag_cap = 0 of
        ' this project are returned.
        strSQL = "SELECT PJC.*, ISNULL(FeeExp, 0) As FeeExp, AddHours, CASE WHEN ISNULL(budget_fees,0) > 0 THEN ISNULL(te.FeeExp,0)/budget_fees ELSE 0 END As ActPerc, CASE WHEN AddHours <> 0 THEN ISNULL(te.FeeExp,0)/AddHours END As ActRate, " +
            "InvFee, CASE WHEN ISNULL(budget_fees,0) > 0 THEN ISNULL(InvFee, 0)/budget_fees ELSE 0 END As InvPct, CASE WHEN ISNULL(budget_fees,0) <> 0 THEN ISNULL(budget_fees, 0) - ISNULL(InvFee, 0) ELSE 0 END As InvRem " +
                 "FROM project_job_code PJC LEFT JOIN (SELECT job_code_id, SUM(ISNULL(total, 0)) As FeeExp, SUM(hours) As AddHours FROM time_expense WHERE slip_type_id = 1 OR (slip_type_id = 2 AND flag_reimbursable = 1) " +
            "GROUP BY job_code_id) TE ON PJC.project_job_code_id = TE.job_code_id " +
            "LEFT JOIN (SELECT job_code_id, SUM(ISNULL(total, 0)) As InvFee FROM time_expense WHERE completion_image = '../AO_Images/slip_billed.png' AND (slip_type_id = 1 OR (slip_type_id = 2 AND flag_reimbursable = 1)) GROUP BY job_code_id) TEB ON PJC.project_job_code_id = TEB.job_code_id " +
     "Where project_id = '" & gPid.ToString() & "' AND flag_cap = 0 " +
     "ORDER BY sort_order"
        tbl = TypeHelper.gf_GetDataTable(strSQL)
        ' Same rollup as for phases, but with isAdditional True so that parent rows are located by
        ' project_job_code_id.
        fp_VerifyColSumsAdditional(tbl)
        If Not tbl Is Nothing Then
            ViewState.Add("JobCodeTable", tbl)
            grdprojectjobcode.DataSource = ff_GridSource("parent_id IS NULL", 1)
            grdprojectjobcode.DataBind()
            lf_filljobTotal(tbl)
        End If

    End Sub
    ''' <summary>
    ''' Sums only rows whose parent_id is null, because after the rollup those rows already hold
    ''' their children's values; adding children too would count them twice. Rates are summed, not
    ''' averaged.
    ''' </summary>
    Private Sub lf_fillPhaseTotal(ByVal tbl As DataTable)
        b_Percent = (From t In tbl Where IsDBNull(t("parent_id")) Select lf_convertoDecimal(t("clc_budget_percent"))).Sum
        b_Hours = (From t In tbl Where IsDBNull(t("parent_id")) Select lf_convertoDecimal(t("budget_hours"))).Sum
        b_budgetRate = (From t In tbl Where IsDBNull(t("parent_id")) Select lf_convertoDecimal(t("budget_rate"))).Sum
        b_feeExp = (From t In tbl Where IsDBNull(t("parent_id")) Select lf_convertoDecimal(t("BudHourlyFee"))).Sum
        b_HoursFee = (From t In tbl Where IsDBNull(t("parent_id")) Select lf_convertoDecimal(t("BudFeeExp"))).Sum

        a_actRate = (From t In tbl Where IsDBNull(t("parent_id")) Select lf_convertoDecimal(t("ActRate"))).Sum
        a_Hours = (From t In tbl Where IsDBNull(t("parent_id")) Select lf_convertoDecimal(t("BasicHours"))).Sum
        a_feeExp = (From t In tbl Where IsDBNull(t("parent_id")) Select lf_convertoDecimal(t("ActFeeExp"))).Sum
        ' a_Percent divides the actual fee by both budget fees combined. For example, with
        ' BudHourlyFee totals of 2000, BudFeeExp totals of 3000 and an ActFeeExp total of 1250,
        ' a_Percent is 1250 / 5000 = 0.25.
        If (b_feeExp + b_HoursFee) > 0 Then
            a_Percent = a_feeExp / (b_feeExp + b_HoursFee)
        End If

        ' i_HoursFee takes the fixed-fee invoiced column and i_feeExp the hourly invoiced column.
        ' fexp then repeats the fixed-fee sum for rows whose flag_hourly_fee is "0".
        i_HoursFee = (From t In tbl Where IsDBNull(t("parent_id")) Select lf_convertoDecimal(t("InvFeeExp"))).Sum
        i_feeExp = (From t In tbl Where IsDBNull(t("parent_id")) Select lf_convertoDecimal(t("InvHRFee"))).Sum
        Dim fexp As Decimal = (From t In tbl Where IsDBNull(t("parent_id")) And t("flag_hourly_fee") = "0" Select lf_convertoDecimal(t("InvFeeExp"))).Sum
        i_remain = (From t In tbl Where IsDBNull(t("parent_id")) Select lf_convertoDecimal(t("InvRem"))).Sum
        ' The invoiced percent adds the hourly and fixed invoiced amounts over the same combined
        ' budget. For example, (500 + 1000) / (2000 + 3000) = 0.3.
        If (b_feeExp + b_HoursFee) > 0 Then
            i_Percent = (i_feeExp + fexp) / (b_feeExp + b_HoursFee)
        End If

        ' Tooltips carry the totals formatted to two decimals: N2 for hours and the currency
        ' format for money.
        Label2.ToolTip = b_Hours.ToString("N2")
        Label3.ToolTip = AOCulture.gf_ApplyCurrencyFormat(b_budgetRate.ToString(), 2)
        lblbHrFees.ToolTip = AOCulture.gf_ApplyCurrencyFormat(b_HoursFee.ToString(), 2)
        Label4.ToolTip = AOCulture.gf_ApplyCurrencyFormat(b_feeExp.ToString(), 2)
        lblActHrs.ToolTip = a_Hours.ToString("N2")
        lblactRate.ToolTip = AOCulture.gf_ApplyCurrencyFormat(a_actRate.ToString(), 2)

        lblAFeeExp.ToolTip = AOCulture.gf_ApplyCurrencyFormat(a_feeExp.ToString(), 2)

        lblIhrsFee.ToolTip = AOCulture.gf_ApplyCurrencyFormat(i_HoursFee.ToString(), 2)
        lblIfeeExp.ToolTip = AOCulture.gf_ApplyCurrencyFormat(i_feeExp.ToString(), 2)
        lblremain.ToolTip = AOCulture.gf_ApplyCurrencyFormat(i_remain.ToString(), 2)
    End Sub
    ''' <summary>
    ''' Totals the top-level job-code rows. The clc_budget_hours, clc_budget_fees and budget_rate
    ''' columns come from project_job_code through PJC.*, and the rolled-up clc_budget_fees serves
    ''' as the percentage base.
    ''' </summary>
    Private Sub lf_filljobTotal(tbl As DataTable)
        jb_Hours = (From t In tbl Where IsDBNull(t("parent_id")) Select lf_convertoDecimal(t("clc_budget_hours"))).Sum
        jb_brate = (From t In tbl Where IsDBNull(t("parent_id")) Select lf_convertoDecimal(t("budget_rate"))).Sum
        jb_feeExp = (From t In tbl Where IsDBNull(t("parent_id")) Select lf_convertoDecimal(t("clc_budget_fees"))).Sum
        ja_Hours = (From t In tbl Where IsDBNull(t("parent_id")) Select lf_convertoDecimal(t("AddHours"))).Sum
        ja_brate = (From t In tbl Where IsDBNull(t("parent_id")) Select lf_convertoDecimal(t("ActRate"))).Sum
        ja_feeExp = (From t In tbl Where IsDBNull(t("parent_id")) Select lf_convertoDecimal(t("FeeExp"))).Sum
        ' With jb_feeExp 800 and ja_feeExp 200, ja_Percent is 0.25; with a base of 0 or less, the
        ' percentage keeps its default of 0.
        If jb_feeExp > 0 Then
            ja_Percent = ja_feeExp / jb_feeExp
        End If
        ji_Fee = (From t In tbl Where IsDBNull(t("parent_id")) Select lf_convertoDecimal(t("InvFee"))).Sum
        ji_remain = (From t In tbl Where IsDBNull(t("parent_id")) Select lf_convertoDecimal(t("InvRem"))).Sum
        If jb_feeExp > 0 Then
            ji_Percent = ji_Fee / jb_feeExp
        End If
        lbljbhours.ToolTip = jb_Hours.ToString("n2")
        lbljbudgetrate.ToolTip = AOCulture.gf_ApplyCurrencyFormat(jb_brate.ToString(), 2)
        lbljb_feeexp.ToolTip = AOCulture.gf_ApplyCurrencyFormat(jb_feeExp.ToString(), 2)
        lbljahours.ToolTip = ja_Hours.ToString("N2")
        lbljbAvgActaulRate.ToolTip = AOCulture.gf_ApplyCurrencyFormat(ja_brate.ToString(), 2)
        lbljaFeeEXp.ToolTip = AOCulture.gf_ApplyCurrencyFormat(ja_feeExp.ToString(), 2)
        lbljiFee.ToolTip = AOCulture.gf_ApplyCurrencyFormat(ji_Fee.ToString(), 2)
        lbljiremain.ToolTip = AOCulture.gf_ApplyCurrencyFormat(ji_remain.ToString(), 2)

        ' Grand totals add the phase fields set earlier to the job-code fields. lblGrandBHrFee and
        ' lblGrandInvHRFee show the phase value alone, with no job-code term added.
        lblGrandBHrs.ToolTip = (b_Hours + jb_Hours).ToString("n2")
        lblGrandBHourRate.ToolTip = AOCulture.gf_ApplyCurrencyFormat((b_budgetRate + jb_brate).ToString(), 2)
        lblGrandBFeeExpFee.ToolTip = AOCulture.gf_ApplyCurrencyFormat((b_HoursFee + jb_feeExp).ToString(), 2)
        lblGrandBHrFee.ToolTip = AOCulture.gf_ApplyCurrencyFormat(b_feeExp.ToString(), 2)

        lblGrandAHrs.ToolTip = (a_Hours + ja_Hours).ToString("N2")
        lblGrandAHourRate.ToolTip = AOCulture.gf_ApplyCurrencyFormat((a_actRate + ja_brate).ToString(), 2)
        lblGrandAFeeExp.ToolTip = AOCulture.gf_ApplyCurrencyFormat((a_feeExp + ja_feeExp).ToString(), 2)

        lblGrandInvFeeExp.ToolTip = AOCulture.gf_ApplyCurrencyFormat((i_HoursFee + ji_Fee).ToString(), 2)
        lblGrandInvHRFee.ToolTip = AOCulture.gf_ApplyCurrencyFormat((i_feeExp).ToString(), 2)
        lblGrandRem.ToolTip = AOCulture.gf_ApplyCurrencyFormat((i_remain + ji_remain).ToString(), 2)
    End Sub
    ''' <summary>
    ''' A DBNull value has an empty string form, so a null column counts as 0. Any other value goes
    ''' through Convert.ToDecimal, which throws for non-numeric text.
    ''' </summary>
    Private Function lf_convertoDecimal(ByVal fld As Object) As Decimal
        If String.IsNullOrEmpty(fld.ToString()) Then
            Return 0
        End If
        Return Convert.ToDecimal(fld)
    End Function
    Private Sub ProjectSummary_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
    End Sub
    ''' <summary>
    ''' Shared handler for nested phase grids below the first level. The child grid id is formed by
    ''' incrementing the last character of this grid's id, so "grdprojectPhase1" looks for
    ''' "grdprojectPhase2". Replace changes every occurrence of that character, and a last digit of
    ''' 9 yields "10".
    ''' </summary>
    Protected Sub ProjectPhaseGrdN_RowBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs)
        Dim row As GridViewRow = e.Row
        If row.DataItem Is Nothing Then Return
        Dim tempId As String = (CType(sender, GridView).ID)
        Dim stmp1 As String = tempId.Substring(tempId.Length - 1, 1)
        tempId = tempId.Replace(stmp1, CType(stmp1, Double) + 1)
        ' Appending "" turns DBNull into an empty string, so only the value "1" causes the child
        ' grid to be bound, using the phase table (option 0) filtered by this row's
        ' project_phase_id.
        If (e.Row.DataItem()("node_has_children") & "") = "1" Then

            Dim gv As GridView = CType(row.FindControl(tempId), GridView)
            gv.DataSource = Me.ff_GridSource("parent_id = '" & e.Row.DataItem()("project_phase_id").ToString() & "'", 0)
            gv.DataBind()
        End If

        ' Each percent label has its last two characters stripped. The rest is parsed as an
        ' Integer, rounded away from zero, passed through TypeHelper.TruncateString with 3, and "
        ' %" is put back. For example, "45 %" becomes "45" and then "45 %" again. Texts of two
        ' characters or fewer are left unchanged.
        If e.Row.RowType = DataControlRowType.DataRow Then
            Dim l As Label
            l = TryCast(e.Row.FindControl("lblBudPer"), Label)
            l.Text = If(l.Text.Length > 2, TypeHelper.TruncateString(Math.Round(CType(CType(l.Text.Substring(0, l.Text.Length - 2).Trim(), Integer), Decimal), MidpointRounding.AwayFromZero), 3, True) + " %", l.Text)
            l = TryCast(e.Row.FindControl("lblPrjActPct"), Label)
            l.Text = If(l.Text.Length > 2, TypeHelper.TruncateString(Math.Round(CType(CType(l.Text.Substring(0, l.Text.Length - 2).Trim(), Integer), Decimal), MidpointRounding.AwayFromZero), 3, True) + " %", l.Text)
            l = TryCast(e.Row.FindControl("lblInvPct"), Label)
            l.Text = If(l.Text.Length > 2, TypeHelper.TruncateString(Math.Round(CType(CType(l.Text.Substring(0, l.Text.Length - 2).Trim(), Integer), Decimal), MidpointRounding.AwayFromZero), 3, True) + " %", l.Text)
        End If
    End Sub
    ''' <summary>
    ''' Top-level phase grid handler; its child grid is named grdprojectPhase1, and deeper levels
    ''' are handled by ProjectPhaseGrdN_RowBound.
    ''' </summary>
    Private Sub grdprojectPhase_RowDataBound(sender As Object, e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles grdprojectPhase.RowDataBound
        Dim row As GridViewRow = e.Row
        If row.DataItem Is Nothing Then Return
        If (e.Row.DataItem()("node_has_children") & "") = "1" Then

            Dim gv As GridView = CType(row.FindControl("grdprojectPhase1"), GridView)
            gv.DataSource = Me.ff_GridSource("parent_id = '" & e.Row.DataItem()("project_phase_id").ToString() & "'", 0)
            gv.DataBind()
        End If

        If e.Row.RowType = DataControlRowType.DataRow Then
            Dim l As Label
            l = TryCast(e.Row.FindControl("lblBudPer"), Label)
            l.Text = If(l.Text.Length > 2, TypeHelper.TruncateString(Math.Round(CType(CType(l.Text.Substring(0, l.Text.Length - 2).Trim(), Integer), Decimal), MidpointRounding.AwayFromZero), 3, True) + " %", l.Text)
            l = TryCast(e.Row.FindControl("lblPrjActPct"), Label)
            l.Text = If(l.Text.Length > 2, TypeHelper.TruncateString(Math.Round(CType(CType(l.Text.Substring(0, l.Text.Length - 2).Trim(), Integer), Decimal), MidpointRounding.AwayFromZero), 3, True) + " %", l.Text)
            l = TryCast(e.Row.FindControl("lblInvPct"), Label)
            l.Text = If(l.Text.Length > 2, TypeHelper.TruncateString(Math.Round(CType(CType(l.Text.Substring(0, l.Text.Length - 2).Trim(), Integer), Decimal), MidpointRounding.AwayFromZero), 3, True) + " %", l.Text)
        End If
    End Sub

    ''' <summary>
    ''' Copies the rows matching pFilter, ordered by sort_order, from the stored phase table
    ''' (pOption 0) or job-code table (any other value) into an empty clone. Binding therefore works
    ''' on a copy, and a filter with no matches yields an empty table with the same columns.
    ''' </summary>
    Private Function ff_GridSource(pFilter As String, pOption As Int16) As DataTable
        Dim lTbl As New DataTable
        Dim LDataRow As DataRow
        If pOption = 0 Then
            ' Phases
            lTbl = CType(Me.ViewState("PhaseTable"), DataTable).Clone()
            For Each LDataRow In CType(Me.ViewState("PhaseTable"), DataTable).Select(pFilter, "sort_order")
                lTbl.ImportRow(LDataRow)
            Next
        Else
            ' Job Codes
            lTbl = CType(ViewState("JobCodeTable"), DataTable).Clone()
            For Each LDataRow In CType(ViewState("JobCodeTable"), DataTable).Select(pFilter, "sort_order")
                lTbl.ImportRow(LDataRow)
            Next
        End If

        Return lTbl
    End Function
    ''' <summary>
    ''' Top-level job-code handler. Child rows are found by project_job_code_id in
    ''' grdprojectjobcode1, using option 1.
    ''' </summary>
    Private Sub grdprojectjobcode_RowDataBound(sender As Object, e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles grdprojectjobcode.RowDataBound
        Dim row As GridViewRow = e.Row
        If row.DataItem Is Nothing Then Return
        If (e.Row.DataItem()("node_has_children") & "") = "1" Then

            Dim gv As GridView = CType(row.FindControl("grdprojectjobcode1"), GridView)
            gv.DataSource = Me.ff_GridSource("parent_id = '" & e.Row.DataItem()("project_job_code_id").ToString() & "'", 1)
            gv.DataBind()
        End If

        If e.Row.RowType = DataControlRowType.DataRow Then
            Dim l As Label

            ' Unlike the phase grids, a label is reformatted only when its text contains "%", so
            ' other label text is left as it stands.
            l = TryCast(e.Row.FindControl("lblJCActPercent"), Label)
            If l.Text.Contains("%") Then
                l.Text = If(l.Text.Length > 2, TypeHelper.TruncateString(Math.Round(CType(CType(l.Text.Substring(0, l.Text.Length - 2).Trim(), Integer), Decimal), MidpointRounding.AwayFromZero), 3, True) + " %", l.Text)
            End If
            l = TryCast(e.Row.FindControl("lblInvPercent"), Label)
            If l.Text.Contains("%") Then
                l.Text = If(l.Text.Length > 2, TypeHelper.TruncateString(Math.Round(CType(CType(l.Text.Substring(0, l.Text.Length - 2).Trim(), Integer), Decimal), MidpointRounding.AwayFromZero), 3, True) + " %", l.Text)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Shared handler for nested job-code grids, with the same id-increment rule as
    ''' ProjectPhaseGrdN_RowBound: "grdprojectjobcode1" leads to "grdprojectjobcode2".
    ''' </summary>
    Protected Sub JobCodeGrdN_RowBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs)
        Dim row As GridViewRow = e.Row
        If row.DataItem Is Nothing Then Return
        Dim tempId As String = (CType(sender, GridView).ID)
        Dim stmp1 As String = tempId.Substring(tempId.Length - 1, 1)
        tempId = tempId.Replace(stmp1, CType(stmp1, Double) + 1)
        If (e.Row.DataItem()("node_has_children") & "") = "1" Then
            Dim gv As GridView = CType(row.FindControl(tempId), GridView)
            gv.DataSource = Me.ff_GridSource("parent_id = '" & e.Row.DataItem()("project_job_code_id").ToString() & "'", 1)
            gv.DataBind()
        End If

        If e.Row.RowType = DataControlRowType.DataRow Then
            Dim l As Label

            l = TryCast(e.Row.FindControl("lblJCActPercent"), Label)
            If l.Text.Contains("%") Then
                l.Text = If(l.Text.Length > 2, TypeHelper.TruncateString(Math.Round(CType(CType(l.Text.Substring(0, l.Text.Length - 2).Trim(), Integer), Decimal), MidpointRounding.AwayFromZero), 3, True) + " %", l.Text)
            End If
            l = TryCast(e.Row.FindControl("lblInvPercent"), Label)
            If l.Text.Contains("%") Then
                l.Text = If(l.Text.Length > 2, TypeHelper.TruncateString(Math.Round(CType(CType(l.Text.Substring(0, l.Text.Length - 2).Trim(), Integer), Decimal), MidpointRounding.AwayFromZero), 3, True) + " %", l.Text)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rolls each listed phase column up to the parent rows, then recomputes the ratio columns for
    ''' the parents from the summed values. BudFeeExp and BudHourlyFee are not in the list, so each
    ''' parent keeps its own budget. Errors are swallowed.
    ''' </summary>
    Private Sub fp_VerifyColSums(ByRef _tbl As DataTable)
        Dim sCols() As String = {"BasicHours", "ActRate", "ActFeeExp", "InvFeeExp", "InvHRFee", "InvPerc", "ActPerc", "InvRem"}
        Try
            For Each sCol As String In sCols
                fp_CheckTableCalcs(_tbl, sCol, False)
            Next

            For Each oRow As DataRow In _tbl.Rows
                If oRow("node_has_children").ToString = "1" Then
                    ' For a parent with children, ActPerc becomes the rolled-up ActFeeExp over its
                    ' own BudFeeExp whatever its fee type. For example, children of 1000 and 600
                    ' against a budget of 4000 give 0.4. AndAlso stops the division when the
                    ' budget is zero.
                    If IsNumeric(oRow("BudFeeExp").ToString) And IsNumeric(oRow("ActFeeExp").ToString) AndAlso CType(oRow("BudFeeExp").ToString, Double) <> 0 Then
                        oRow("ActPerc") = oRow("ActFeeExp") / oRow("BudFeeExp")
                    End If
                End If
                ' InvPerc is recomputed for every row, using the hourly columns when
                ' flag_hourly_fee is "1" and the fixed-fee columns otherwise.
                If oRow("flag_hourly_fee").ToString = "1" Then
                    If IsNumeric(oRow("BudHourlyFee").ToString) And IsNumeric(oRow("InvHRFee").ToString) AndAlso CType(oRow("BudHourlyFee").ToString, Double) <> 0 Then
                        oRow("InvPerc") = oRow("InvHRFee") / oRow("BudHourlyFee")
                    End If
                Else
                    If IsNumeric(oRow("BudFeeExp").ToString) And IsNumeric(oRow("InvFeeExp").ToString) AndAlso CType(oRow("BudFeeExp").ToString, Double) <> 0 Then
                        oRow("InvPerc") = oRow("InvFeeExp") / oRow("BudFeeExp")
                    End If
                End If
            Next

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Job-code version of the rollup. clc_budget_fees is summed up the tree, but the ratios below
    ''' divide by each row's own budget_fees. InvPct is recomputed for every row with a nonzero
    ''' budget_fees, not just for parents.
    ''' </summary>
    Private Sub fp_VerifyColSumsAdditional(ByRef _tbl As DataTable)
        Dim sCols() As String = {"AddHours", "ActRate", "FeeExp", "clc_budget_fees", "InvFee", "InvPct", "ActPerc", "InvRem"}
        Try
            For Each sCol As String In sCols
                fp_CheckTableCalcs(_tbl, sCol, True)
            Next

            For Each oRow As DataRow In _tbl.Rows
                If oRow("node_has_children").ToString = "1" Then
                    If IsNumeric(oRow("budget_fees").ToString) And IsNumeric(oRow("clc_budget_fees").ToString) AndAlso CType(oRow("budget_fees").ToString, Double) <> 0 Then
                        oRow("ActPerc") = oRow("FeeExp") / oRow("budget_fees")
                    End If
                End If
                If IsNumeric(oRow("budget_fees").ToString) And IsNumeric(oRow("InvFee").ToString) AndAlso CType(oRow("budget_fees").ToString, Double) <> 0 Then
                    oRow("InvPct") = oRow("InvFee") / oRow("budget_fees")
                End If
            Next

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Selects rows with no children of their own that have a parent. For each distinct parent_id,
    ''' it sums the column over all rows carrying that parent_id and writes the total into the
    ''' parent row, found by project_phase_id or project_job_code_id. For example, children of 100
    ''' and 250 give their parent 350. IsNumeric skips the write when the sum comes back empty. It
    ''' then hands the updated parent ids to fp_UpdateParents to climb further.
    ''' </summary>
    Private Sub fp_CheckTableCalcs(ByRef _tbl As DataTable, sColName As String, Optional isAdditional As Boolean = False)
        Try
            Dim oChildRows() As DataRow
            Dim pParents As New List(Of String)
            Dim sTotal As String
            oChildRows = _tbl.Select("(node_has_children IS NULL OR node_has_children = 0) AND (parent_id IS NOT NULL OR parent_id <> '')")
            If oChildRows.Length > 0 Then
                For Each oRow As DataRow In oChildRows
                    If Not pParents.Contains(oRow("parent_id").ToString) Then
                        pParents.Add(oRow("parent_id").ToString)
                        sTotal = _tbl.Compute("SUM(" & sColName & ")", "parent_id='" & oRow("parent_id").ToString & "'").ToString
                        If IsNumeric(sTotal) Then
                            If isAdditional Then
                                ' Select(...)(0) throws when no parent row matches. The empty
                                ' Catch then ends the rollup for this column, and the rows already
                                ' written keep their new values.
                                _tbl.Select("project_job_code_id='" & oRow("parent_id").ToString & "'")(0)(sColName) = sTotal
                            Else
                                _tbl.Select("project_phase_id='" & oRow("parent_id").ToString & "'")(0)(sColName) = sTotal
                            End If
                        End If
                    End If
                Next
                If isAdditional Then
                    fp_UpdateParents(_tbl, pParents, sColName, True)
                Else
                    fp_UpdateParents(_tbl, pParents, sColName, False)
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Climbs one level per call. For each parent just updated, it reads that row's own parent_id,
    ''' sums the column over all rows under that grandparent (now including the updated totals) and
    ''' writes the sum into the grandparent. The new ids are then passed to a recursive call. For
    ''' example, a leaf L under P under G: P is set by fp_CheckTableCalcs, G is set here, and the
    ''' next call finds no rows for G's null parent_id, so no ids are added and the recursion ends.
    ''' </summary>
    Private Sub fp_UpdateParents(ByRef _tbl As DataTable, pParents As List(Of String), sColName As String, Optional isAdditional As Boolean = False)
        Dim oParents() As DataRow
        Dim oRows() As DataRow
        Dim oRow As DataRow
        Dim pNewParents As New List(Of String)
        Dim sTotal As String
        Try
            For iCnt As Integer = 0 To pParents.Count - 1
                If isAdditional Then
                    oRows = _tbl.Select("project_job_code_id = '" & pParents(iCnt) & "'")
                Else
                    oRows = _tbl.Select("project_phase_id = '" & pParents(iCnt) & "'")
                End If

                If oRows.Length > 0 Then
                    oParents = _tbl.Select("parent_id = '" & oRows(0)("parent_id").ToString & "'")
                End If

                If oParents.Length > 0 Then
                    oRow = oParents(0)
                    If Not pNewParents.Contains(oRow("parent_id").ToString) Then
                        pNewParents.Add(oRow("parent_id").ToString)
                        sTotal = _tbl.Compute("SUM(" & sColName & ")", "parent_id='" & oRow("parent_id").ToString & "'").ToString
                        If IsNumeric(sTotal) Then
                            If isAdditional Then
                                _tbl.Select("project_job_code_id='" & oRow("parent_id").ToString & "'")(0)(sColName) = sTotal
                            Else
                                _tbl.Select("project_phase_id='" & oRow("parent_id").ToString & "'")(0)(sColName) = sTotal
                            End If
                        End If
                    End If
                End If
            Next
            If pNewParents.Count > 0 Then
                If isAdditional Then
                    fp_UpdateParents(_tbl, pNewParents, sColName, True)
                Else
                    fp_UpdateParents(_tbl, pNewParents, sColName, False)
                End If
            End If

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' A report document is expected in session under the name "ReportDocument_Project Summary".
    ''' When PrintReport returns an empty string and that session entry exists, a script opens the
    ''' report center in a new window keyed by the URL-encoded session name. The grids are then
    ''' requeried and rebound. Exceptions are swallowed.
    ''' </summary>
    Private Sub rptProjectSummary_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles rptProjectSummary.Click
        Try
            Dim sTitle As String = "Project Summary"
            Dim sParams(0) As String
            Dim sReportFile As String = Nothing
            Dim sSessionName As String = "ReportDocument_" & sTitle
            sParams(0) = Session("pid").ToString().TrimEnd()
            If report.PrintReport(sTitle, 0, sReportFile, Nothing, Nothing, sParams, False, Nothing, "") = String.Empty Then
                If Not (Session(sSessionName) Is Nothing) Then
                    Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "MyWin", "<script language=Javascript>window.open('../Main/ReportCenter.aspx?LoadApp=CONTEXTREPORT&SessionName=" + Server.UrlEncode(sSessionName) + "','_Blank','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');</script>")
                End If
            End If
            lf_fillGrids()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Saves the dates from the hidden fields as settings, then reloads them through fp_fillDates.
    ''' The cut-off range is therefore read from the freshly formatted text boxes rather than from
    ''' the raw hidden values.
    ''' </summary>
    Protected Sub btnGenerateInvoice_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnContinue.Click
        Try
            Dim lstrStartDate As Date
            Dim lstrEndDate As Date

            gf_WriteSettings("", "INVOICEDATE", AOCulture.gf_ConvertToSystemDate(hdninvoicedate.Value))
            gf_WriteSettings("", "CUTOFENDDATE", AOCulture.gf_ConvertToSystemDate(hdncutofenddate.Value))
            If Not hdncutofstartdate.Value = "" Then
                gf_WriteSettings("", "CUTOFSTARTDATE", AOCulture.gf_ConvertToSystemDate(hdncutofstartdate.Value))
            Else
                ' An empty start date is stored as the empty hidden value instead of being
                ' converted.
                gf_WriteSettings("", "CUTOFSTARTDATE", hdncutofstartdate.Value)
            End If
            fp_fillDates()
            If cutofstartdateTxt.Text <> "" Then
                lstrStartDate = AOCulture.gf_ConvertToSystemDate(cutofstartdateTxt.Text)
            Else
                ' An empty start date falls back to 1 January 2000, and an empty end date falls
                ' back to today.
                lstrStartDate = CDate("01/01/2000")
            End If

            If cutofenddateTxt.Text <> "" Then
                lstrEndDate = AOCulture.gf_ConvertToSystemDate(cutofenddateTxt.Text)
            Else
                lstrEndDate = Today.Date
            End If

            Dim sInvoiceID As String = Invoice.gf_GenerateInvoice(Session("Pid").ToString(), Me, AOCulture.gf_ConvertToSystemDate(hdninvoicedate.Value), lstrStartDate, lstrEndDate, False, True, hdnPermitted.Value, hdnCustInvNo.Value)

            ' The results "4", "5", "6" and "7" are not invoice ids. Each sets the client variable
            ' sDialog to that number, restores the create link and leaves the handler.
            If sInvoiceID = "4" Then
                Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "MyWin", "sDialog = 4;", True)
                lnkDeleteDraft.Visible = False
                lnkFinDraft.Visible = False
                lnkCreateInv.Visible = True
                Exit Sub
            ElseIf sInvoiceID = "5" Then
                Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "MyWin", "sDialog = 5;", True)
                lnkDeleteDraft.Visible = False
                lnkFinDraft.Visible = False
                lnkCreateInv.Visible = True
                Exit Sub
            ElseIf sInvoiceID = "6" Then
                Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "MyWin", "sDialog = 6;", True)
                lnkDeleteDraft.Visible = False
                lnkFinDraft.Visible = False
                lnkCreateInv.Visible = True
                Exit Sub
            ElseIf sInvoiceID = "7" Then
                Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "MyWin", "sDialog = 7;", True)
                lnkDeleteDraft.Visible = False
                lnkFinDraft.Visible = False
                lnkCreateInv.Visible = True
                Exit Sub
            End If
            ' Any other non-empty result is used as the new draft invoice id: the draft links are
            ' shown and the invoice is previewed. An empty result leaves the links untouched.
            If sInvoiceID <> "" Then
                lnkCreateInv.Visible = False
                lnkDeleteDraft.Visible = True
                lnkFinDraft.Visible = True
                Invoice.gf_PreviewInvoice(sInvoiceID, False, "", False, False)
                ' The preview flag and the permission field are reset after a successful
                ' generation.
                hdnChkPreview.Value = ""
                hdnPermitted.Value = "False"
            End If
            fp_fillDates()
        Catch ex As Exception
            Trace.Write(ex.ToString())
            Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "InvGenError", "alert('The invoice could not be generated.');", True)
        End Try
    End Sub
    ''' <summary>
    ''' Finalizes the project's draft through Invoice.finalizeInvoice. On success it loads the
    ''' client project row for this project, copies its retainer and project balances into a Project
    ''' object and calls Update_project for that row's project id and for the session project. It
    ''' then refreshes the client's billing colour and restores the create link. On failure both
    ''' draft links stay visible.
    ''' </summary>
    Private Function fp_FinalizeDraft() As Boolean
        Dim pid As Guid = System.Guid.Parse(CStr(Session("pid")))
        Dim strProjectId As String = pid.ToString()
        Dim strInvoiceNumber As String = ""
        If Invoice.finalizeInvoice(strProjectId, strInvoiceNumber) = True Then
            Dim dtblclientproject As New DataTable
            dtblclientproject = Project.gf_GetClientProjects(Guid.Parse(Session("clientid").ToString()), 1, Session("pid").ToString)
            If Not dtblclientproject Is Nothing AndAlso dtblclientproject.Rows.Count > 0 Then
                Dim objproject As New Project
                ' The balance columns go through CStr and Decimal.Parse before conversion to
                ' Double, so these columns have to hold numeric text.
                objproject.clc_project_retainer_balance = Convert.ToDouble(Decimal.Parse(CStr(dtblclientproject.Rows(0)("clc_project_retainer_balance"))))
                objproject.clc_t_project_balance = Convert.ToDouble(Decimal.Parse(CStr(dtblclientproject.Rows(0)("clc_t_project_balance"))))
                objproject.Update_project(Guid.Parse(dtblclientproject.Rows(0)("project_id").ToString()), False)
                objproject.Update_project(Guid.Parse(CStr(Session("pid"))), False)
            End If
            Contact.gf_BillingColor(Session("clientid").ToString())
            lnkCreateInv.Visible = True
            lnkDeleteDraft.Visible = False
            lnkFinDraft.Visible = False
        Else
            lnkDeleteDraft.Visible = True
            lnkFinDraft.Visible = True
        End If
        fp_fillDates()
    End Function
    ''' <summary>
    ''' Reads the project's draft invoices and deletes the first one returned. blnError starts as
    ''' True, so when no draft row is found the links still switch back to the create state. The
    ''' Finally block closes the reader even when the empty Catch absorbs an error.
    ''' </summary>
    Private Sub fp_deleteDraft()
        Dim SQL As New SQLNative
        Dim rst As SqlClient.SqlDataReader = Nothing
        Dim blnError As Boolean = True
        Try
            Dim gPid As Guid
            Guid.TryParse(Convert.ToString(Session("pid")), gPid)
            Dim strSql As String = "SELECT invoice_id, alt_invoice_number from invoice WHERE project_id = '" & gPid.ToString() & "' AND flag_draft = 1"
            rst = SQL.ExecuteSqlReader(strSql)
            If rst.HasRows Then
                rst.Read()
                ' Only a True result from deleteAnyInvoice resets the links below; on False the
                ' draft links stay as they were.
                blnError = Invoice.deleteAnyInvoice(rst(0).ToString(), Session("pid").ToString(), Session("gs_ol_client").ToString(), True)
            End If
            If blnError Then
                lnkCreateInv.Visible = True
                lnkDeleteDraft.Visible = False
                lnkFinDraft.Visible = False
            End If
            fp_fillDates()
        Catch
        Finally
            If rst IsNot Nothing Then rst.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Reads the three saved dates, formats them for display and writes each one to both its hidden
    ''' field and its text box, so the client and the server see the same value. Because
    ''' invoiceNumber_increment is called with False, txtInvNum is refreshed with the next invoice
    ''' number.
    ''' </summary>
    Private Sub fp_fillDates()
        Dim sInvoiceDate As String = AOCulture.gf_ApplyDateFormat(gf_GetSettings("", "INVOICEDATE", "", "String"))
        Dim sEndDate As String = AOCulture.gf_ApplyDateFormat(gf_GetSettings("", "CUTOFENDDATE", "", "String"))
        Dim sStartDate As String = AOCulture.gf_ApplyDateFormat(gf_GetSettings("", "CUTOFSTARTDATE", "", "String"))
        hdncutofenddate.Value = sEndDate
        hdninvoicedate.Value = sInvoiceDate
        invoicedateTxt.Text = sInvoiceDate
        txtInvNum.Text = Invoice.invoiceNumber_increment(False)
        cutofenddateTxt.Text = sEndDate
        hdncutofstartdate.Value = sStartDate
        cutofstartdateTxt.Text = sStartDate
    End Sub

End Class
End Namespace
