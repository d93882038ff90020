Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports bqtimelock2015netx64
Imports System.Threading.Thread
Imports System.Web.UI.Page
Public Class ProjectBugdets
    Inherits System.Web.UI.Page
#Region "Globals"

    Private fldvalue As Nullable(Of Decimal)

#End Region

#Region "Form Events"

    ''' <summary>
    ''' Each request first checks that the session's stored ID matches the live session, then
    ''' registers client hidden fields. A first load fills the grids, invoice links, delete
    ''' permissions and invoice dates. A postback is dispatched on the posted event target name:
    ''' delete job code, delete phase, finalize draft or delete draft. Any exception is only written
    ''' to the trace, and the page still renders.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A mismatch means the session has expired. Response.End stops the request, so nothing
        ' below runs for an expired session.
        If (Session("ID") <> Session.SessionID) Then
            Page.MaintainScrollPositionOnPostBack = False
            Call gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        ' These hidden fields expose the product flavor and mode to the page's client script.
        JS.RegisterHiddenField("hdnFlavor", gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        AOCulture.gf_AddSystemCurrencyInfo(Page)
        Try
            ' The project id is copied to a hidden field on every request, because lf_fillControl
            ' and lf_UpdateProject read the project from hdnProjectId rather than from Session.
            hdnProjectId.Value = Session("Pid").ToString()
            If Not Page.IsPostBack Then
                AOCulture.gf_SaveUserPageView(Me, SecModules.Projects, "ProjectBilling&BillingTab=budgetBtn", Session("pid"))

                ' The client id is copied only when it is non-empty; otherwise the hidden field
                ' keeps its markup value.
                If Not Session("clientid").ToString() = String.Empty Then
                    hdnClientId.Value = Session("clientid").ToString()
                End If

                billingclientTxt.Text = Session("clientname").ToString()
                lf_fillControl()
                ' The label is the current culture's currency symbol followed by "/Hrs", and the
                ' actual-hours label reuses the same text.
                dollarhours.Text = AOCulture.gf_getCurrencySymbol() + "/Hrs"
                dollarActhrs.Text = dollarhours.Text
                ' Capture Security on Invoicing.
                If Session("ProjectSec")(70) = "0" Then
                    ' Only the "0" case is written, so any other security value leaves
                    ' hdnCanCreateInv at whatever the markup holds.
                    hdnCanCreateInv.Value = "0"
                End If


                Dim projID As Guid = Guid.Parse(Session("pid"))
                ' A "0" result shows only the create-invoice link. Any other result shows the
                ' delete-draft and finalize-draft links and disables create, so a project never
                ' offers both a new invoice and a pending draft.
                If Invoice.HasDraftInvoice(projID.ToString, "1") = "0" Then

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
                ' security control

                If Session("ProjectSec")(14) = "0" Then
                    Me.hdnDeletePhase.Value = "false"
                Else
                    Me.hdnDeletePhase.Value = "true"
                End If
                If Session("ProjectSec")(13) = "0" Then
                    Me.hdnDeleteJobCode.Value = "false"
                Else
                    Me.hdnDeleteJobCode.Value = "true"

                End If
                fp_fillDates()
                ' hdnHelper carries the project's project_type_display value to the client.
                Me.hdnHelper.Value = mdlData.gf_ExecuteQueryScalar("SELECT project_type_display from project WHERE project_id = '" & Context.Session("pid") & "'", Context.Session("cnGlobal"))
            Else
                ' postEventSourceID and postEventArgumentID read the posted event target and
                ' argument, so client script chooses the action by name and passes the row id as
                ' the argument.
                If (Request.Form(postEventSourceID).Trim() = "deleteJobCode") Then
                    ' The security character is checked again on the server, so a posted delete
                    ' without permission is ignored; the grids are rebound either way.
                    If Session("ProjectSec")(13) <> "0" Then ff_DeleteJobCode(Request.Form(postEventArgumentID).Trim())
                    lf_fillControl()

                ElseIf (Request.Form(postEventSourceID).Trim() = "deletephase") Then
                    Dim oprojectphaseid As Guid
                    ' A malformed argument makes Guid.Parse throw, and the outer Catch only traces
                    ' it.
                    oprojectphaseid = Guid.Parse(Request.Form(postEventArgumentID).Trim())
                    Dim oprojectphase As New project_phase
                    ' A phase that slips already use is never deleted. Exit Sub also skips the
                    ' date and currency registration at the end of Page_Load for this response.
                    If project_phase.validateIfPhasehasSlips(oprojectphaseid.ToString()) = True Then
                        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "checkslip", "alert('This phase can not be deleted as it is already in use by slips for this project')", True)
                        Exit Sub
                    End If
                    If Session("ProjectSec")(14) <> "0" Then oprojectphase.delete_PhasesTasksCodes(oprojectphaseid.ToString())
                    lf_fillControl()

                ElseIf (Request.Form(postEventSourceID).Trim() = "fp_FinalizeDraft") Then
                    fp_FinalizeDraft()
                ElseIf (Request.Form(postEventSourceID).Trim() = "fp_deleteDraft") Then
                    fp_deleteDraft()
                End If
            End If
        Catch ex As Exception
            ' Turning trace on makes the written exception visible in the page trace output, and
            ' the page continues rendering.
            Trace.IsEnabled = True
            Trace.Write(ex.ToString())
        End Try
        AOCulture.gf_AddDateFormatAndCurrencyInfo(Me)
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Loads the phases and job codes into ViewState and binds the top-level grids with the root
    ''' rows. The RowDataBound handlers then bind each nested grid from the same ViewState tables.
    ''' After that, the project's rate and budget flags set the radio buttons and fixed-fee fields,
    ''' and the project_bill invoice method can force percent budgeting.
    ''' </summary>
    Public Sub lf_fillControl()
        Dim sSql As String
        Dim oTable, ochildTbl As DataTable
        Dim oDr As SqlDataReader
        Dim ExecSql As New SQLNative
        sSql = "Select * FROM project_phase WHERE project_id = '" & Session("pid").ToString() & "' ORDER BY sort_order ASC"
        oTable = project_phase.Get_Project_phases(sSql)
        If Not oTable Is Nothing Then
            ' The phase table is kept in ViewState so that ff_GridSource can filter child rows for
            ' every nested grid without another query; ViewState.Add replaces an earlier entry
            ' under the same key.
            Me.ViewState.Add("PhaseTable", oTable)
            ' The "parent_id IS NULL" filter picks the root phases only; the children are bound
            ' later, row by row.
            GrdProjectPhase.DataSource = ff_GridSource("parent_id IS NULL", 0)
            GrdProjectPhase.DataBind()
        End If
        oTable = project_job_code.gf_GetProjectDetailJobCodes(Guid.Parse(Me.hdnProjectId.Value))
        If Not oTable Is Nothing Then
            Me.ViewState.Add("JobCodeTable", oTable)
            GrdjobCodes.DataSource = ff_GridSource("parent_id IS NULL", 1)
            GrdjobCodes.DataBind()
        End If
        oTable = Project.gf_getProjectInfo(Guid.Parse(Me.hdnProjectId.Value))
        If Not oTable Is Nothing AndAlso oTable.Rows.Count > 0 Then
            ' Both flags are also kept in Session for other code that reads them.
            Session("flag_set_budget_by_percent") = oTable(0).Item("flag_set_budget_by_percent")
            Session("flag_set_rate") = oTable(0).Item("flag_set_rate")
            ' Appending "" turns DBNull into an empty string. Only "0" selects budgeting by rate;
            ' any other value, including null, selects hours.
            If Session("flag_set_rate") & "" = "0" Then
                rdobugdethour.Checked = False
                rdobugdetrate.Checked = True
            Else
                rdobugdetrate.Checked = False
                rdobugdethour.Checked = True
            End If

            ' Only "1" selects budget by percent; "0" or a null flag (which becomes "") selects
            ' budget by fee.
            If Session("flag_set_budget_by_percent") & "" = "1" Then
                rdobudgetpercent.Checked = True
                rdobudgetfee.Checked = False
            Else
                rdobudgetfee.Checked = True
                rdobudgetpercent.Checked = False
            End If
            txtfixedfeetotal.Text = oTable(0).Item("clc_phase_t_bgt_fees_fix").ToString
            Me.hdnFixedFeeToo.Value = oTable(0).Item("clc_phase_t_bgt_fees_fix").ToString
            Me.hiddenusertotalbugdetfee.Value = oTable(0).Item("user_total_budget_fees").ToString
            ' A null flag already reaches the fee branch above, so this line only sets the fee
            ' option again.
            If oTable(0).Item("flag_set_budget_by_percent") Is DBNull.Value Then
                rdobudgetfee.Checked = True
            End If

        End If
        sSql = "SELECT * FROM project_bill WHERE project_id = '" & Me.hdnProjectId.Value & "'"

        ' Only the first project_bill row for the project is read.
        oDr = ExecSql.ExecuteSqlReader(sSql)
        If (oDr.HasRows) Then
            oDr.Read()
            Me.hdnInvMethod.Value = oDr("invoice_method") & ""
            ' For these two invoice methods, the percent option is forced on whatever the project
            ' flag says. The fixed fee is taken again from the project info table loaded above.
            If Me.hdnInvMethod.Value = "Percent of Construction" Or Me.hdnInvMethod.Value = "Unit Cost" Then
                Me.rdobudgetpercent.Checked = True
                Me.hdnFixedFeeToo.Value = oTable(0).Item("clc_phase_t_bgt_fees_fix").ToString
            End If
        End If
        ' Closing the reader releases its connection before the request moves on.
        oDr.Close()
    End Sub

    ''' <summary>
    ''' Cuts the text to maxLength - 3 characters and appends a space and three dots, so a cut
    ''' result is maxLength + 1 characters long. For example, "ABCDEFGHIJ" with a maxLength of 8
    ''' gives "ABCDE ...". Text at or under the limit is returned unchanged.
    ''' </summary>
    Public Function TruncateString(ByVal strText As String, ByVal maxLength As Integer) As String
        If strText.Length > maxLength Then
            Return strText.Substring(0, maxLength - 3) + " ..."
        Else
            Return strText
        End If
    End Function

    ''' <summary>
    ''' Converts a currency-formatted string to a decimal and stores it in fldvalue. A zero result
    ''' is returned as Nothing so that the total is saved as null. A null conversion also returns
    ''' Nothing, because comparing Nothing to 0 is not True and the Else branch passes Nothing
    ''' through.
    ''' </summary>
    Private Function lf_getValue(ByVal value As String) As Nullable(Of Decimal)
        fldvalue = AOCulture.gf_ConvertAOCurrencyFormatedValueToSystemDecimalValue(value)
        If (fldvalue = 0) Then
            Return Nothing
        Else
            Return fldvalue
        End If
    End Function

    ''' <summary>
    ''' Counts the time_expense rows that use the job code on this project and deletes the job code
    ''' only when there are none; otherwise the user gets an alert. The function returns True when
    ''' the job code is deleted, when it is blocked, or when the id is empty, and returns False only
    ''' when an exception occurs.
    ''' </summary>
    Private Function ff_DeleteJobCode(ByVal pJobCodeId As String) As Boolean
        Try
            Dim oTable As DataTable
            Dim oJobCode As project_job_code
            Dim oRetValue As Object
            If pJobCodeId <> String.Empty Then
                ' lets find out if we can delete the job code (we cannot delete job code that is in use by double or timeclock
                Dim oJobCodeGuid As Guid = Guid.Parse(pJobCodeId)
                oRetValue = "SELECT COUNT(time_expense_id) FROM time_expense WHERE job_code_id='" & oJobCodeGuid.ToString() & "' AND project_id='" & Session("pid") & "'"
                oRetValue = mdlData.gf_ExecuteQueryScalar(oRetValue, HttpContext.Current.Session("cnGlobal"))
                ' An empty scalar result is treated as a count of zero, so CInt does not fail on
                ' it.
                If (oRetValue = "") Then
                    oRetValue = "0"
                End If
                If CInt(oRetValue) = 0 Then
                    oJobCode = New project_job_code
                    oJobCode.Delete_project_job_code(Guid.Parse(pJobCodeId), "")
                Else
                    Alert.Show("This Job code cannot be deleted as it is in use by the slips for this project.")
                End If
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

#End Region

#Region "update project callwhen update the phases"
    ''' <summary>
    ''' Saves the page's rate and budget options and the fee totals to the project. It then
    ''' recomputes the project_bill percent-of-construction values from the fixed fee. Both save
    ''' buttons call it before they write their grid rows.
    ''' </summary>
    Private Sub lf_UpdateProject()
        Dim oproject As New Project()
        Dim oprojectbill As New project_bill()
        Dim ocomissionFee As Decimal
        Dim ExecSql As New SQLNative
        Dim sSql As String
        Dim odrProjectBill As SqlDataReader
        If rdobugdethour.Checked = True Then
            oproject.flag_set_rate = 1
        Else
            oproject.flag_set_rate = 0
        End If

        If rdobudgetpercent.Checked = True Then
            oproject.flag_set_budget_by_percent = 1
        Else
            oproject.flag_set_budget_by_percent = 0
        End If
        ' The fixed fee is assigned only when the hidden value is numeric and not NaN; otherwise
        ' the property is left unset on the new Project object.
        If Not (IsNumeric(Me.hdnFixedFeeToo.Value) AndAlso Not Double.IsNaN(Me.hdnFixedFeeToo.Value)) Then
        Else
            oproject.clc_phase_t_bgt_fees_fix = Me.hdnFixedFeeToo.Value
        End If
        ' A total of zero reaches the project as null through lf_getValue.
        oproject.user_total_budget_fees = lf_getValue(hiddenusertotalbugdetfee.Value)

        oproject.Update_project(Guid.Parse(hdnProjectId.Value), False)

        ' Worked example: a fixed fee of 50000 with a poc_percent of 8 gives a poc_value of
        ' 6250.00, and a fee of 1000 with a percent of 3 gives 333.33. A non-numeric poc_percent
        ' is replaced by 1, so the value then equals the fee. A percent of 0 leaves poc_value
        ' unset.
        If Not IsNumeric(AOCulture.gf_ConvertAOCurrencyFormatedValueToSystemDecimalValue(Me.hdnFixedFeeToo.Value)) Then
        Else
            ocomissionFee = AOCulture.gf_ConvertAOCurrencyFormatedValueToSystemDecimalValue(Me.hdnFixedFeeToo.Value)

            sSql = "SELECT * FROM project_bill WHERE project_id = '" & Me.hdnProjectId.Value & "'"
            odrProjectBill = ExecSql.ExecuteSqlReader(sSql)
            If (odrProjectBill.HasRows) Then
                odrProjectBill.Read()

                oprojectbill.poc_fees_clc = ocomissionFee
                If Not IsNumeric(odrProjectBill("poc_percent")) Then
                    ocomissionFee = 1
                Else
                    ocomissionFee = odrProjectBill("poc_percent")
                End If
                If Not ocomissionFee = 0 Then
                    ' Rounding goes to two decimals, with midpoints away from zero, so 0.125
                    ' becomes 0.13.
                    oprojectbill.poc_value = Decimal.Round((oprojectbill.poc_fees_clc / ocomissionFee), 2, MidpointRounding.AwayFromZero)
                End If
                oprojectbill.poc_percent = ocomissionFee
                oprojectbill.Update_project_bill(odrProjectBill("project_bill_id"))
            End If
            odrProjectBill.Close()
        End If
    End Sub
#End Region


#Region "grid events"

#Region "Project Phases"

    ''' <summary>
    ''' Resets the buffer-state flag and saves the project-level options first. It then walks the
    ''' phase grid and its nested grids, saving each row, and finally rebinds everything from the
    ''' database.
    ''' </summary>
    Protected Sub btnsaveProjectPhase_DataBinding(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnksavephase.Click
        Me.hdnBufferState.Value = "0"
        lf_UpdateProject()
        ' The ID is pinned because fp_UpdateGridVals derives each child grid's name from its
        ' parent's ID. A name ending in a letter yields "GrdProjectPhase1" for the first nested
        ' level.
        Me.GrdProjectPhase.ID = "GrdProjectPhase"
        fp_UpdateGridVals(Me.GrdProjectPhase)


        lf_fillControl()
    End Sub

    ''' <summary>
    ''' Builds a project_phase from each row's hidden fields and checkboxes and updates it. It then
    ''' looks in the same row for the nested grid, named by bumping the trailing digit of the
    ''' current grid's ID, and recurses into it when that grid has rows. An exception stops the walk
    ''' with a single alert, and rows saved before it stay saved.
    ''' </summary>
    Private Sub fp_UpdateGridVals(ByVal pGrid As GridView)
        Dim oProjectPhase As project_phase
        Dim oChildGrid As GridView
        Dim oUpdateRes As Boolean
        Dim sChildGridName, LastChar, tmpstr As String
        Try
            For Each oDataItem As GridViewRow In pGrid.Rows
                oProjectPhase = New project_phase()
                oProjectPhase.project_phase_id = New Guid(CType(oDataItem.FindControl("pid"), HiddenField).Value)
                ' IIf maps an unchecked box to 0 and a checked box to 1, and CShort converts that
                ' to the flag type.
                oProjectPhase.flag_hourly_fee = CShort(IIf(CType(oDataItem.FindControl("chkhourlyfeeflag"), CheckBox).Checked = False, 0, 1))
                oProjectPhase.flag_hourly_cap = CShort(IIf(CType(oDataItem.FindControl("chkflaghourlycap"), CheckBox).Checked = False, 0, 1))
                oProjectPhase.flag_active = CShort(IIf(CType(oDataItem.FindControl("chkflag_active"), CheckBox).Checked = False, 0, 1))
                ' A hidden value that is Nothing or blank becomes 0.0; any other value is
                ' converted implicitly to the property's type when assigned.
                If (CType(oDataItem.FindControl("hiddenbugdetpercent"), HiddenField).Value <> Nothing AndAlso CType(oDataItem.FindControl("hiddenbugdetpercent"), HiddenField).Value <> String.Empty) = False Then
                    oProjectPhase.budget_percent = 0.0
                Else
                    oProjectPhase.budget_percent = CType(oDataItem.FindControl("hiddenbugdetpercent"), HiddenField).Value
                End If
                ' The clc_ copies are set equal to the values that were entered.
                oProjectPhase.clc_budget_percent = oProjectPhase.budget_percent

                If (CType(oDataItem.FindControl("hiddenbugdethours"), HiddenField).Value <> Nothing AndAlso CType(oDataItem.FindControl("hiddenbugdethours"), HiddenField).Value <> String.Empty) = False Then
                    oProjectPhase.budget_hours = 0.0
                Else
                    oProjectPhase.budget_hours = CType(oDataItem.FindControl("hiddenbugdethours"), HiddenField).Value
                End If
                oProjectPhase.clc_budget_hours = oProjectPhase.budget_hours
                If (CType(oDataItem.FindControl("hiddenbugdetrate"), HiddenField).Value <> Nothing AndAlso CType(oDataItem.FindControl("hiddenbugdetrate"), HiddenField).Value <> String.Empty) = False Then
                    oProjectPhase.budget_rate = 0.0
                Else
                    oProjectPhase.budget_rate = CType(oDataItem.FindControl("hiddenbugdetrate"), HiddenField).Value
                End If
                ' The expanded state is saved only when the hidden value is numeric, so the tree
                ' keeps its open nodes after the rebind.
                If IsNumeric(CType(oDataItem.FindControl("hdnExpanded"), HiddenField).Value) Then
                    oProjectPhase.node_expanded = CType(CType(oDataItem.FindControl("hdnExpanded"), HiddenField).Value, Short?)
                End If
                oProjectPhase.clc_budget_rate = oProjectPhase.budget_rate
                ' A phase marked hourly keeps only its hourly fee and zeroes both fixed fields.
                ' Any other phase keeps only its fixed fee, zeroes the hourly fields and sets the
                ' remaining fee to the fixed budget minus the fixed amount already invoiced.
                If (oProjectPhase.flag_hourly_fee = 1) Then
                    If (CType(oDataItem.FindControl("hiddenbugdetfeehourly"), HiddenField).Value <> Nothing AndAlso CType(oDataItem.FindControl("hiddenbugdetfeehourly"), HiddenField).Value <> String.Empty) = False Then
                        oProjectPhase.budget_fees_hourly = 0.0
                    Else
                        oProjectPhase.budget_fees_hourly = CType(oDataItem.FindControl("hiddenbugdetfeehourly"), HiddenField).Value
                    End If
                    oProjectPhase.clc_budget_fees_hourly = oProjectPhase.budget_fees_hourly
                    oProjectPhase.budget_fees_fixed = 0.0
                    oProjectPhase.clc_budget_fees_fixed = 0.0
                Else
                    If (CType(oDataItem.FindControl("hiddenbugdetfeefixed"), HiddenField).Value <> Nothing AndAlso CType(oDataItem.FindControl("hiddenbugdetfeefixed"), HiddenField).Value <> String.Empty) = False Then
                        oProjectPhase.budget_fees_fixed = 0.0
                    Else
                        oProjectPhase.budget_fees_fixed = CType(oDataItem.FindControl("hiddenbugdetfeefixed"), HiddenField).Value
                    End If
                    oProjectPhase.clc_budget_fees_fixed = oProjectPhase.budget_fees_fixed
                    oProjectPhase.budget_fees_hourly = 0.0
                    oProjectPhase.clc_budget_fees_hourly = 0.0

                    If Not IsNumeric(oProjectPhase.budget_fees_fixed) Then
                        oProjectPhase.budget_fees_fixed = 0
                    End If
                    If Not IsNumeric(oProjectPhase.clc_invoiced_fees_fixed) Then
                        oProjectPhase.clc_invoiced_fees_fixed = 0
                    End If
                    oProjectPhase.clc_invoiced_fees_remaining = oProjectPhase.budget_fees_fixed - oProjectPhase.clc_invoiced_fees_fixed
                End If
                ' Dates are written only for rows whose hdnParent label text is empty. IIf
                ' evaluates both arguments, so the date conversion also runs on an empty value;
                ' the empty check only chooses which result is stored.
                If CType(oDataItem.FindControl("hdnParent"), Label).Text = "" Then
                    oProjectPhase.start_date = IIf(CType(oDataItem.FindControl("hdnStartDate"), HiddenField).Value = String.Empty, Nothing, AOCulture.gf_ConvertToSystemDate(CType(oDataItem.FindControl("hdnStartDate"), HiddenField).Value))
                    oProjectPhase.end_date = IIf(CType(oDataItem.FindControl("hdnEndDate"), HiddenField).Value = String.Empty _
                           , Nothing, AOCulture.gf_ConvertToSystemDate(CType(oDataItem.FindControl("hdnEndDate"), HiddenField).Value))
                End If
                oUpdateRes = oProjectPhase.Update_project_phase(oProjectPhase.project_phase_id, True)
                sChildGridName = pGrid.ID
                ' A trailing digit is raised by one, so "GrdProjectPhase1" becomes
                ' "GrdProjectPhase2"; a name without one gets "1" appended. Replace changes every
                ' occurrence of that character in the name.
                If IsNumeric(sChildGridName.Substring(sChildGridName.Length - 1, 1)) Then
                    LastChar = sChildGridName.Substring(sChildGridName.Length - 1, 1)
                    sChildGridName = sChildGridName.Replace(LastChar, CDbl(LastChar) + 1)
                Else
                    sChildGridName = sChildGridName + "1"
                End If

                oChildGrid = DirectCast(oDataItem.FindControl(sChildGridName), GridView)
                If Not oChildGrid Is Nothing AndAlso oChildGrid.Rows.Count > 0 Then
                    fp_UpdateGridVals(oChildGrid)
                End If
            Next
        Catch ex As Exception
            Alert.Show("The phases could not be saved.")
        Finally
        End Try
        ' This rebind runs at the end of every call, including each recursive call on a nested
        ' grid.
        lf_fillControl()
    End Sub

    ''' <summary>
    ''' Binds the first nested level for a root phase. A null node_has_children flag counts as
    ''' having children here, while the deeper levels require "1".
    ''' </summary>
    Private Sub GrdProjectPhase_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles GrdProjectPhase.RowDataBound
        Dim oGriViewRow As GridViewRow = e.Row
        If oGriViewRow.DataItem Is Nothing Then Exit Sub

        If e.Row.DataItem("node_has_children") & "" = "" Or e.Row.DataItem("node_has_children") & "" = "1" Then
            Dim oChildGrid As GridView = DirectCast(oGriViewRow.FindControl("GrdProjectPhase1"), GridView)
            oChildGrid.DataSource = ff_GridSource("parent_id = '" & e.Row.DataItem("project_phase_id").ToString() & "'", 0)
            oChildGrid.DataBind()
        End If
    End Sub

    ''' <summary>
    ''' Binds the next nesting level for a numbered grid by raising the sender's trailing digit, for
    ''' example from "GrdProjectPhase1" to "GrdProjectPhase2". CDbl requires that the sender's ID
    ''' ends in a digit.
    ''' </summary>
    Protected Sub ProjectPhaseGrdN_RowBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs)
        Dim oGriViewRow As GridViewRow = e.Row
        Dim childgridName, LastChar, parentGridName As String
        Dim oChildGrid As GridView

        If oGriViewRow.DataItem Is Nothing Then Exit Sub
        parentGridName = CType(sender, GridView).ID
        LastChar = parentGridName.Substring(parentGridName.Length - 1, 1)
        parentGridName = parentGridName.Replace(LastChar, CDbl(LastChar) + 1)

        If e.Row.DataItem("node_has_children") & "" = "1" Then
            oChildGrid = DirectCast(oGriViewRow.FindControl(parentGridName), GridView)
            oChildGrid.DataSource = ff_GridSource("parent_id = '" & e.Row.DataItem("project_phase_id").ToString() & "'", 0)
            oChildGrid.DataBind()
        End If
    End Sub

    ''' <summary>
    ''' Returns a new table with the same columns as the cached phase table (pOption 0) or job code
    ''' table (any other value), holding the rows that match the filter expression. pFilter uses
    ''' DataTable.Select syntax, such as "parent_id IS NULL" or "parent_id = '&lt;guid&gt;'".
    ''' </summary>
    Private Function ff_GridSource(ByVal pFilter As String, ByVal pOption As Short) As DataTable
        Dim oArrayRow As DataRow()
        Dim ochildTbl As New DataTable
        Dim oChildRow As DataRow
        If pOption = 0 Then
            ochildTbl = DirectCast(Me.ViewState("PhaseTable"), DataTable).Clone
            oArrayRow = DirectCast(Me.ViewState("PhaseTable"), DataTable).Select(pFilter)
        Else
            ochildTbl = DirectCast(Me.ViewState("JobCodeTable"), DataTable).Clone
            oArrayRow = DirectCast(Me.ViewState("JobCodeTable"), DataTable).Select(pFilter)
        End If
        For Each row As DataRow In oArrayRow
            If row("node_has_children").ToString() = "1" Then
                ' A parent row is bound with no budget_rate. The change is made on the row of the
                ' cached ViewState table itself, before the row is copied.
                row("budget_rate") = DBNull.Value
            End If
            ochildTbl.ImportRow(row)
        Next

        Return ochildTbl
    End Function

#End Region

#Region "Job Codes Grid Code"

    ''' <summary>
    ''' Binds the first nested job code level, but only for rows whose flag is exactly "1"; a null
    ''' flag gets no child grid, unlike the phase grid.
    ''' </summary>
    Private Sub GrdjobCodes_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles GrdjobCodes.RowDataBound
        Dim oGriViewRow As GridViewRow = e.Row
        If oGriViewRow.DataItem Is Nothing Then Exit Sub
        If e.Row.DataItem("node_has_children") & "" = "1" Then
            Dim oChildGrid As GridView = DirectCast(oGriViewRow.FindControl("GrdjobCodes1"), GridView)
            oChildGrid.DataSource = ff_GridSource("parent_id = '" & e.Row.DataItem("project_job_code_id").ToString() & "'", 1)
            oChildGrid.DataBind()
        End If
    End Sub

    ''' <summary>
    ''' Binds deeper job code levels using the same trailing-digit naming as the phase grids, for
    ''' example from "GrdjobCodes1" to "GrdjobCodes2".
    ''' </summary>
    Protected Sub JobCodeGrdN_RowBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs)
        Dim oGriViewRow As GridViewRow = e.Row
        Dim childgridName, LastChar, parentGridName As String
        Dim oChildGrid As GridView

        If oGriViewRow.DataItem Is Nothing Then Exit Sub
        parentGridName = CType(sender, GridView).ID
        LastChar = parentGridName.Substring(parentGridName.Length - 1, 1)
        parentGridName = parentGridName.Replace(LastChar, CDbl(LastChar) + 1)

        If e.Row.DataItem("node_has_children") & "" = "1" Then
            oChildGrid = DirectCast(oGriViewRow.FindControl(parentGridName), GridView)
            oChildGrid.DataSource = ff_GridSource("parent_id = '" & e.Row.DataItem("project_job_code_id").ToString() & "'", 1)
            oChildGrid.DataBind()
        End If
    End Sub

    ''' <summary>
    ''' Saves the project-level options, then every job code row at every nesting level, then
    ''' rebinds once. fp_UpdateJCGridVals does no rebind of its own.
    ''' </summary>
    Private Sub lnksavejobcode_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnksavejobcode.Click
        Me.hdnBufferState.Value = "0"
        lf_UpdateProject()
        fp_UpdateJCGridVals(Me.GrdjobCodes)
        lf_fillControl()
    End Sub

    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        ' The currency mask is applied to the six total boxes on every request, after all event
        ' handlers have set their values.
        AOCulture.gf_ApplyFormat(AOCulture.Format.IsMaskValueCurrency, txtbudgettoalfee, txtfixedfeetotal, txthourlyfeetotal, txttotalhorrate, txttotalavgjobcodrate, txttotaljobcodefee)
    End Sub


    ''' <summary>
    ''' Mirrors fp_UpdateGridVals for job codes. Each hidden value that is not numeric is saved as
    ''' 0, modify_date is set to the server's current time, and nested grids are found by the same
    ''' digit-bump naming. An exception ends the walk with a single alert.
    ''' </summary>
    Private Sub fp_UpdateJCGridVals(ByVal pGrid As GridView)
        Dim oJobcode As project_job_code
        Dim oChildGrid As GridView
        Dim oUpdateRes As Boolean
        Dim sChildGridName, LastChar, tmpstr As String
        Try
            ' odataitem has no declared type, so FindControl(...).Value and .Checked are resolved
            ' late at run time; a missing or differently typed control throws and ends the save
            ' through the Catch.
            For Each odataitem In pGrid.Rows
                oJobcode = New project_job_code()
                oJobcode.project_job_code_id = New Guid(odataitem.FindControl("pjcid").Value.ToString())
                oJobcode.flag_cap = CShort(IIf(odataitem.FindControl("chkflagcap").Checked = False, 0, 1))
                oJobcode.flag_active = CShort(IIf(odataitem.FindControl("chkflag_active").Checked = False, 0, 1))

                If (IsNumeric(odataitem.FindControl("hiddenbudgethours").Value)) Then
                    oJobcode.budget_hours = CDbl(odataitem.FindControl("hiddenbudgethours").Value)
                Else
                    oJobcode.budget_hours = 0.0
                End If
                oJobcode.clc_budget_hours = oJobcode.budget_hours

                If (IsNumeric(odataitem.FindControl("hiddenbudgetrate").Value)) Then
                    oJobcode.budget_rate = CDbl(odataitem.FindControl("hiddenbudgetrate").Value)
                Else
                    oJobcode.budget_rate = 0.0
                End If
                oJobcode.clc_budget_rate = oJobcode.budget_rate

                If (IsNumeric(odataitem.FindControl("hiddenbudgetfees").Value)) Then
                    oJobcode.budget_fees = CDbl(odataitem.FindControl("hiddenbudgetfees").Value)
                Else
                    oJobcode.budget_fees = 0.0
                End If
                oJobcode.clc_budget_fees = oJobcode.budget_fees

                If (IsNumeric(odataitem.FindControl("hiddenbudgetfeesrate").Value)) Then
                    oJobcode.bill_rate = CDbl(odataitem.FindControl("hiddenbudgetfeesrate").Value)
                Else
                    oJobcode.bill_rate = 0.0
                End If


                oJobcode.modify_date = System.DateTime.Now
                ' node_expanded is set only when the hidden value is numeric, so the expand state
                ' is kept.
                If (IsNumeric(odataitem.FindControl("hdnExpanded").Value)) Then
                    oJobcode.node_expanded = CShort(odataitem.FindControl("hdnExpanded").Value)
                End If
                oUpdateRes = oJobcode.Update_project_job_code(oJobcode.project_job_code_id)
                sChildGridName = pGrid.ID
                If IsNumeric(sChildGridName.Substring(sChildGridName.Length - 1, 1)) Then
                    LastChar = sChildGridName.Substring(sChildGridName.Length - 1, 1)
                    sChildGridName = sChildGridName.Replace(LastChar, CDbl(LastChar) + 1)
                Else
                    sChildGridName = sChildGridName & "1"
                End If

                oChildGrid = odataitem.FindControl(sChildGridName)
                If Not oChildGrid Is Nothing AndAlso oChildGrid.Rows.Count > 0 Then
                    fp_UpdateJCGridVals(oChildGrid)
                End If
            Next

        Catch ex As Exception
            Alert.Show("The job codes could not be saved.")
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Stores the chosen invoice and cutoff dates as settings and reads them back through
    ''' fp_fillDates. It then generates the invoice for the cutoff range and switches the links
    ''' according to the result: codes "4" to "7" set a client dialog number, and any other
    ''' non-empty result is an invoice number that is previewed as a draft.
    ''' </summary>
    Protected Sub btnGenerateInvoice_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnContinue.Click
        Dim sInvNum As String
        Dim tcutofstartdate As DateTime
        Dim tcutofenddate As DateTime
        Try
            ' The dates are written before fp_fillDates so that the text boxes read below hold the
            ' stored values in the user's date format.
            gf_WriteSettings("", "INVOICEDATE", AOCulture.gf_ConvertToSystemDate(Me.hdninvoicedate.Value))
            gf_WriteSettings("", "CUTOFENDDATE", AOCulture.gf_ConvertToSystemDate(Me.hdncutofenddate.Value))
            If Me.hdncutofstartdate.Value <> "" Then
                gf_WriteSettings("", "CUTOFSTARTDATE", AOCulture.gf_ConvertToSystemDate(Me.hdncutofstartdate.Value))
            Else
                ' An empty start date is stored as the empty string, which leads to the 2000
                ' default below.
                gf_WriteSettings("", "CUTOFSTARTDATE", Me.hdncutofstartdate.Value)
            End If
            fp_fillDates()
            If cutofstartdateTxt.Text <> "" Then
                tcutofstartdate = AOCulture.gf_ConvertToSystemDate(cutofstartdateTxt.Text)
            Else
                ' With no start date the range begins at 1 January 2000, and with no end date it
                ' ends today.
                tcutofstartdate = CType("01/01/2000", Date)
            End If
            If cutofenddateTxt.Text <> "" Then
                tcutofenddate = AOCulture.gf_ConvertToSystemDate(cutofenddateTxt.Text)
            Else
                tcutofenddate = Today.Date
            End If
            sInvNum = Invoice.gf_GenerateInvoice(Session("Pid").ToString(), Me, AOCulture.gf_ConvertToSystemDate(Me.hdninvoicedate.Value), tcutofstartdate, tcutofenddate, False, True, Me.hdnPermitted.Value, Me.hdnCustInvNo.Value)

            If sInvNum = "4" Then
                ' Each code registers "sDialog = n;" under the same "MyWin" key, and the create
                ' link is shown again because no draft exists.
                Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "MyWin", "sDialog = 4;", True)
                lnkDeleteDraft.Visible = False
                lnkFinDraft.Visible = False
                lnkCreateInv.Visible = True
            ElseIf sInvNum = "5" Then
                Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "MyWin", "sDialog = 5;", True)
                lnkDeleteDraft.Visible = False
                lnkFinDraft.Visible = False
                lnkCreateInv.Visible = True
            ElseIf sInvNum = "6" Then
                Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "MyWin", "sDialog = 6;", True)
                lnkDeleteDraft.Visible = False
                lnkFinDraft.Visible = False
                lnkCreateInv.Visible = True
            ElseIf sInvNum = "7" Then
                Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "MyWin", "sDialog = 7;", True)
                lnkDeleteDraft.Visible = False
                lnkFinDraft.Visible = False
                lnkCreateInv.Visible = True
            ElseIf sInvNum <> "" Then
                lnkCreateInv.Visible = False
                lnkDeleteDraft.Visible = True
                lnkFinDraft.Visible = True
                Invoice.gf_PreviewInvoice(sInvNum, False, "", False, False)
                Me.hdnChkPreview.Value = ""
                ' hdnPermitted is reset after a draft is created, so the next generation passes
                ' "False".
                Me.hdnPermitted.Value = "False"
            End If
        Catch ex As Exception
            Alert.Show("The invoice could not be created.")
        End Try
    End Sub

#End Region

#Region "finalize and delete draft"

    ''' <summary>
    ''' Finalizes the project's draft invoice. On success it copies the retainer and total balances
    ''' from the client's project row back to the projects, recolors the client's billing state and
    ''' shows the create link again. On failure the draft links stay visible. The dates are
    ''' refreshed in both cases.
    ''' </summary>
    Private Function fp_FinalizeDraft() As Boolean
        Dim pid As Guid = Guid.Parse(Session("pid"))
        Dim result As Boolean = Invoice.finalizeInvoice(pid.ToString(), "")
        Dim tbl As New DataTable
        If result = True Then
            ' The call passes the client id, the value 1 and the current project id; only the
            ' first returned row is used.
            tbl = Project.gf_GetClientProjects(Guid.Parse(Session("clientid").ToString()), CInt(1), Session("pid").ToString())
            If Not tbl Is Nothing AndAlso tbl.Rows.Count > 0 Then
                Dim ProjObject As New Project
                ProjObject.clc_project_retainer_balance = Decimal.Parse(tbl.Rows(0).Item("clc_project_retainer_balance"))
                ProjObject.clc_t_project_balance = Decimal.Parse(tbl.Rows(0).Item("clc_t_project_balance"))
                ' The update is applied to the project id from the returned row and then again to
                ' the session's project.
                ProjObject.Update_project(Guid.Parse(tbl.Rows(0).Item("project_id").ToString), False)
                ProjObject.Update_project(Guid.Parse(Session("pid")), False)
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
    ''' Deletes the project's first draft invoice (flag_draft = 1) through deleteAnyInvoice. result
    ''' starts as True, so when there is no draft the links still reset to the create state.
    ''' Exceptions are swallowed, and the reader is closed in Finally.
    ''' </summary>
    Private Sub fp_deleteDraft()
        Dim ExecSql As New SQLNative
        Dim sSql As String
        Dim odrProjectBill As SqlDataReader
        Dim result As Boolean = True
        Try
            sSql = "SELECT invoice_id, alt_invoice_number from invoice WHERE project_id = '" & Session("pid") & "' AND flag_draft = 1"
            odrProjectBill = ExecSql.ExecuteSqlReader(sSql)
            If odrProjectBill.HasRows Then
                odrProjectBill.Read()
                result = Invoice.deleteAnyInvoice(odrProjectBill.Item(0).ToString, Session("pid").ToString, Session("gs_ol_client").ToString, True)
            End If
            If result Then
                lnkCreateInv.Visible = True
                lnkDeleteDraft.Visible = False
                lnkFinDraft.Visible = False
            End If
        Catch ex As Exception
        Finally
            odrProjectBill.Close()
        End Try
        fp_fillDates()
    End Sub


    ''' <summary>
    ''' Reads the stored invoice, cutoff-end and cutoff-start dates from settings, formats them for
    ''' the user's culture and writes each to both its hidden field and its text box. It also shows
    ''' the next invoice number. It runs on first load and after every invoice action, so the boxes
    ''' always match the stored settings.
    ''' </summary>
    Private Sub fp_fillDates()
        Dim sInvDate As String = ""
        Dim scutofenddate As String = ""
        Dim scutofstartdate As String = ""
        sInvDate = AOCulture.gf_ApplyDateFormat(gf_GetSettings("", "INVOICEDATE", "", "String"))
        scutofenddate = AOCulture.gf_ApplyDateFormat(gf_GetSettings("", "CUTOFENDDATE", "", "String"))
        scutofstartdate = AOCulture.gf_ApplyDateFormat(gf_GetSettings("", "CUTOFSTARTDATE", "", "String"))
        Me.hdncutofenddate.Value = scutofenddate
        Me.hdninvoicedate.Value = sInvDate
        Me.invoicedateTxt.Text = sInvDate
        ' invoiceNumber_increment is called with False to get the number shown in txtInvNum.
        Me.txtInvNum.Text = Invoice.invoiceNumber_increment(False)
        Me.cutofenddateTxt.Text = scutofenddate
        Me.hdncutofstartdate.Value = scutofstartdate
        Me.cutofstartdateTxt.Text = scutofstartdate
    End Sub

#End Region

#End Region

End Class
