' Shows a project's time slips and expense slips in two paged, sortable DataGrids, filtered by a
' date range, a team member, a slip status and an invoice status. Page_Load checks the session,
' restores the saved date range and each grid's saved sort into ViewState, then binds. Each filter
' change, page change, sort and "RefreshGrid" postback ends in bindBottomGrid, which runs one
' parameterized query per slip type, with type 1 for gridDetails and type 2 for gridExpense, and
' stores both row counts in ViewState. The sort handlers write the chosen order to the user's
' settings as "column|cssclass|order", the format fp_getGridSortOrder reads back, so the two must
' stay in step. The footer-total handlers sum hours and totals from each grid's DataSource, which
' is assigned in this code only inside bindBottomGrid.
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Reflection
Imports System.Web.UI.DataVisualization.Charting
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Linq

Partial Public Class ProjectSlipsFilters
    Inherits System.Web.UI.Page

    Private TimeHrs As Single = 0
    ''' <summary>
    ''' Holds the summed time total from SlipTimeFooterTotals; it stays 0 when the user lacks
    ''' view_values, because the sum is skipped then.
    ''' </summary>
    Private TimeTotal As Single = 0
    Private ExpHrs As Single = 0
    ''' <summary>
    ''' Holds the summed expense total from SlipExpenseFooterTotals, under the same view_values
    ''' condition as TimeTotal.
    ''' </summary>
    Private ExpTotal As Single = 0

#Region "General Procs"

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' A session whose stored ID differs from the current SessionID is treated as expired;
        ' Response.End stops the request, so nothing below runs for it.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        ' Exposes the assembly version and product mode to client script as hidden fields, on
        ' every request.
        JS.RegisterHiddenField("hdnFlavor", Reflection.Assembly.GetExecutingAssembly.GetName().Version.ToString)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        ' The dates are restored into the range control before binding because bindBottomGrid
        ' copies the control's dates back into Session; binding first would overwrite the saved
        ' range.
        If Not Page.IsPostBack Then

            If Not Session("dtfrom") Is Nothing Then
                drsslip_date.FromDate = Session("dtfrom")
            End If
            If Not Session("dtto") Is Nothing Then
                drsslip_date.ToDate = Session("dtto")
            End If
            Fill_dropdownList()
            ' Sort orders must be in ViewState before the first bind, since bindBottomGrid reads
            ' sortTEBy and sortELBy from there and falls back to slip_date only when they are
            ' empty.
            fp_getGridSortOrder(gridDetails, "ProjectTimeSortOrder")
            fp_getGridSortOrder(gridExpense, "ProjectExpenseSortOrder")
            bindBottomGrid("")
            If Not Session("dtfrom") Is Nothing Then
                ' The text boxes are refilled with the culture's date format so the shown dates
                ' match the user's locale.
                CType(drsslip_date.FindControl("txtfromdate"), TextBox).Text = AOCulture.gf_ApplyDateFormat(CStr(Session("dtfrom")))
            End If
            If Not Session("dtto") Is Nothing Then
                CType(drsslip_date.FindControl("txttodate"), TextBox).Text = AOCulture.gf_ApplyDateFormat(CStr(Session("dtto")))
            End If

            If Not Session("EmpName") Is Nothing Then
                lbldisplayEmpName.Text = Session("EmpName")
            End If
        Else

            ' On postback, client script can ask for a fresh bind by posting with "RefreshGrid" as
            ' the event source.
            Dim controlName As String = Page.Request.Params.Get(postEventSourceID)
            If controlName = "RefreshGrid" Then
                bindBottomGrid("")
            End If

        End If
        drsslip_date.PostBackRequired = True

        AOCulture.gf_AddDateFormatInfo(Me)

        ' Users without view_values get hdnviewslipvalue set to "false" so client script can hide
        ' money values.
        If LorleNia.Security.gf_GetOneSecurity(LorleNia.Security.SecModules.TimeExpense, "view_values") = False Then
            hdnviewslipvalue.Value = "false"
        End If


    End Sub

    Private Sub gridDetails_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridDetails.PageIndexChanged

        ' bindBottomGrid resets this index to 0 when it points past the last row of the new data.
        gridDetails.CurrentPageIndex = e.NewPageIndex()
        bindBottomGrid("")

    End Sub
    Private Sub Fill_dropdownList()

        ' The empty first entry means no filter; every other text must match a Case label in
        ' bindBottomGrid exactly, or that choice filters nothing.
        Dim values() As String = {"", "Approved", "UnApproved", "Complete", "Incomplete", "Charge", "NoCharge", "Hold"}
        Dim drpvalues() As String = {"", "Billed", "Draft", "Current"}

        ddlStatus.DataSource = values

        ' With empty text and value fields, each string in the array serves as both the shown text
        ' and the value.
        ddlStatus.DataTextField = ""
        ddlStatus.DataValueField = ""
        ddlStatus.DataBind()

        ddInvStatus.DataSource = drpvalues

        ddInvStatus.DataTextField = ""
        ddInvStatus.DataValueField = ""
        ddInvStatus.DataBind()

    End Sub

    Protected Sub gridDetails_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles gridDetails.SelectedIndexChanged

    End Sub
    Protected Sub ddlStatus_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ddlStatus.SelectedIndexChanged
        bindBottomGrid("")

    End Sub
    Protected Sub radBasic_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles radBasic.CheckedChanged
        ' Each radio writes its own Session key and then rebinds both grids with the current
        ' filters.
        Session("radbasic") = "y"
        bindBottomGrid("")

    End Sub
    Protected Sub radAdditional_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles radAdditional.CheckedChanged
        Session("radbadditional") = "Y"
        bindBottomGrid("")

    End Sub
    Protected Sub radBoth_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles radBoth.CheckedChanged
        Session("radboth") = "Y"
        bindBottomGrid("")
    End Sub

    Private Sub gridExpense_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridExpense.ItemDataBound
        ' Header and footer rows have no edit button, so only data rows get the link.
        If Not ((e.Item.ItemType = ListItemType.Footer) Or (e.Item.ItemType = ListItemType.Header)) Then
            ' The first cell's text is put straight into the edit URL as the slip id.
            Dim slipId As String = e.Item.Cells(0).Text
            ' The link replaces the location of the window two frames up with the time/expense
            ' detail page; returning false stops the button's own postback.
            CType(e.Item.FindControl("cmd_EditExpense"), ImageButton).Attributes.Add("onclick", "javascript:window.parent.parent.location = '../TimeExpense/TimeAndExpense.aspx?Page=Time&destinationpage=TeDetail&id=" + slipId + "'; return false;")
        End If

        ' Only data rows carry the completion button, which is hidden for users without
        ' view_values.
        If (e.Item.ItemType = ListItemType.AlternatingItem) Or (e.Item.ItemType = ListItemType.Item) Or (e.Item.ItemType = ListItemType.SelectedItem) Then
            If LorleNia.Security.gf_GetOneSecurity(LorleNia.Security.SecModules.TimeExpense, "view_values") = False Then
                CType(e.Item.FindControl("cmd_CompStatus"), ImageButton).Style.Add("display", "none")
            End If
        End If
    End Sub
    Private Sub gridExpense_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridExpense.PageIndexChanged
        gridExpense.CurrentPageIndex = e.NewPageIndex()
        bindBottomGrid("")
    End Sub

    Protected Sub gridExpense_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles gridExpense.SelectedIndexChanged

    End Sub
    Protected Sub gridDetails_ItemDataBound(sender As Object, e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridDetails.ItemDataBound
        If Not ((e.Item.ItemType = ListItemType.Footer) Or (e.Item.ItemType = ListItemType.Header)) Then
            ' Same edit link as in the expense grid; both open the detail page with Page=Time.
            Dim slipId As String = e.Item.Cells(0).Text
            CType(e.Item.FindControl("cmd_EditTime"), ImageButton).Attributes.Add("onclick", "javascript:window.parent.parent.location = '../TimeExpense/TimeAndExpense.aspx?Page=Time&destinationpage=TeDetail&id=" + slipId + "'; return false;")
        End If

        If (e.Item.ItemType = ListItemType.AlternatingItem) Or (e.Item.ItemType = ListItemType.Item) Or (e.Item.ItemType = ListItemType.SelectedItem) Then
            If LorleNia.Security.gf_GetOneSecurity(LorleNia.Security.SecModules.TimeExpense, "view_values") = False Then
                CType(e.Item.FindControl("cmd_CompStatus"), ImageButton).Style.Add("display", "none")
            End If
        End If

        ' Header cells get a "Sort by <header>" tooltip, one per grid column.
        If e.Item.ItemType = ListItemType.Header Then
            Dim i As Integer
            For i = 0 To gridDetails.Columns.Count - 1
                e.Item.Cells(i).ToolTip = "Sort by " + gridDetails.Columns(i).HeaderText
            Next
        End If
    End Sub
    Public Sub SlipTimeFooterTotals(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs)
        Try
            ' DataSource holds a DataTable only in a request where bindBottomGrid has run;
            ' otherwise the cast or the sum throws, and the Catch leaves the labels as they were.
            Dim dt As DataTable = gridDetails.DataSource
            ' Empty or null hours count as 0; for example, hours of 2.5, empty and 1 sum to 3.5.
            lblTEHrs.Text = dt.AsEnumerable().Select(Function(tbl) Convert.ToDecimal(If(String.IsNullOrEmpty(tbl("hours").ToString()), 0, tbl("hours")))).Sum()

            If LorleNia.Security.gf_GetOneSecurity(LorleNia.Security.SecModules.TimeExpense, "view_values") = True Then
                TimeTotal = dt.AsEnumerable().Select(Function(tbl) Convert.ToDecimal(If(String.IsNullOrEmpty(tbl("total").ToString()), 0, tbl("total")))).Sum()
                lblTETotal.Text = AOCulture.gf_ApplyCurrencyFormat(TimeTotal, 2)
            End If
            ' TotalSlips counts every matching time row, not only the rows on the current page.
            lblTESlips.Text = "Total Slips: " & Me.ViewState("TotalSlips") & ""

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' This writes to the same three labels as SlipTimeFooterTotals, so whichever runs last sets
    ''' the text. The expense total is shown only with view_values.
    ''' </summary>
    Public Sub SlipExpenseFooterTotals(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs)
        Try
            ' Same pattern as the time footer but over the expense rows, with TotalExp as the
            ' count.
            Dim dt As DataTable = gridExpense.DataSource

            lblTEHrs.Text = dt.AsEnumerable().Select(Function(tbl) Convert.ToDecimal(If(String.IsNullOrEmpty(tbl("hours").ToString()), 0, tbl("hours")))).Sum()
            If LorleNia.Security.gf_GetOneSecurity(LorleNia.Security.SecModules.TimeExpense, "view_values") = True Then
                ExpTotal = dt.AsEnumerable().Select(Function(tbl) Convert.ToDecimal(If(String.IsNullOrEmpty(tbl("total").ToString()), 0, tbl("total")))).Sum()
                lblTETotal.Text = AOCulture.gf_ApplyCurrencyFormat(ExpTotal, 2)
            End If
            lblTESlips.Text = "Total Slips: " & Me.ViewState("TotalExp") & ""
        Catch ex As Exception
        End Try
    End Sub
    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
    End Sub

    Protected Sub ddInvStatus_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddInvStatus.SelectedIndexChanged
        bindBottomGrid("")
    End Sub


    Private Sub gridDetails_SortCommand(source As Object, e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridDetails.SortCommand
        Try

            ' fs_LastSortField and fs_LastSortOrder are shared with gridExpense_SortCommand, so a
            ' click on one grid affects the toggle on the other.
            If Me.ViewState("fs_LastSortField") = e.SortExpression.ToString Then
                If Me.ViewState("fs_LastSortOrder") = "ASC" Then
                    Me.ViewState("sortTEBy") = e.SortExpression.ToString & " DESC"
                    Me.ViewState("fs_LastSortOrder") = "DESC"
                Else
                    Me.ViewState("sortTEBy") = e.SortExpression.ToString & " ASC"
                    Me.ViewState("fs_LastSortOrder") = "ASC"
                End If
            Else
                ' A different column than last time starts at DESC.
                Me.ViewState("sortTEBy") = e.SortExpression.ToString & " DESC"
                Me.ViewState("fs_LastSortField") = e.SortExpression.ToString
                Me.ViewState("fs_LastSortOrder") = "DESC"
            End If

            Dim sSortExpression As String

            ' The header CSS class overrides the toggle above for the clicked column: NoSort or
            ' SortASC becomes DESC, and SortDESC becomes ASC, so repeated clicks alternate. The
            ' loop starts at column 1, so column 0 is never restyled.
            For i As Integer = 1 To gridDetails.Columns.Count - 1


                ' Columns without a sort expression are left untouched.
                If gridDetails.Columns(i).SortExpression = "" Then
                    'do nothing
                Else
                    If e.SortExpression = gridDetails.Columns(i).SortExpression Then
                        If gridDetails.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort" Then
                            gridDetails.Columns(i).HeaderStyle.CssClass = "gridHeaderSortDESC"
                            sSortExpression = CStr(i) & "|gridHeaderSortDESC"
                            Me.ViewState("sortTEBy") = e.SortExpression.ToString & " DESC"
                        ElseIf gridDetails.Columns(i).HeaderStyle.CssClass = "gridHeaderSortASC" Then
                            gridDetails.Columns(i).HeaderStyle.CssClass = "gridHeaderSortDESC"
                            sSortExpression = CStr(i) & "|gridHeaderSortDESC"
                            Me.ViewState("sortTEBy") = e.SortExpression.ToString & " DESC"
                        ElseIf gridDetails.Columns(i).HeaderStyle.CssClass = "gridHeaderSortDESC" Then
                            gridDetails.Columns(i).HeaderStyle.CssClass = "gridHeaderSortASC"
                            sSortExpression = CStr(i) & "|gridHeaderSortASC"
                            Me.ViewState("sortTEBy") = e.SortExpression.ToString & " ASC"
                        Else
                            ' An unrecognized class is reset to NoSort, and the order from the
                            ' toggle above stays in sortTEBy.
                            gridDetails.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort"
                        End If
                    Else
                        ' All other sortable columns are reset so only the clicked column shows a
                        ' sort arrow.
                        gridDetails.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort"
                    End If
                End If
            Next

            ' The setting key is "ProjectTimeSortOrder|<user id>" and the value is
            ' "column|cssclass|order", for example "3|gridHeaderSortDESC|T.hours DESC", which
            ' fp_getGridSortOrder splits on "|".
            Dim ssettingnames As String = "ProjectTimeSortOrder" + "|" + Session("gs_user_Id").ToString
            Dim svalues As String = sSortExpression + "|" & Me.ViewState("sortTEBy")
            Call gf_WriteSettings("", ssettingnames, svalues)

            ' bindBottomGrid takes the order for this grid from ViewState("sortTEBy").
            Me.bindBottomGrid(Me.ViewState("sortTEBy"))
        Catch ex As Exception
        End Try
    End Sub

    Private Sub gridExpense_SortCommand(source As Object, e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridExpense.SortCommand
        Try

            ' Mirrors gridDetails_SortCommand but stores the order in sortELBy and saves it under
            ' ProjectExpenseSortOrder.
            If Me.ViewState("fs_LastSortField") = e.SortExpression.ToString Then
                If Me.ViewState("fs_LastSortOrder") = "ASC" Then
                    Me.ViewState("sortELBy") = e.SortExpression.ToString & " DESC"
                    Me.ViewState("fs_LastSortOrder") = "DESC"
                Else
                    Me.ViewState("sortELBy") = e.SortExpression.ToString & " ASC"
                    Me.ViewState("fs_LastSortOrder") = "ASC"
                End If
            Else
                Me.ViewState("sortELBy") = e.SortExpression.ToString & " DESC"
                Me.ViewState("fs_LastSortField") = e.SortExpression.ToString
                Me.ViewState("fs_LastSortOrder") = "DESC"
            End If

            Dim sSortExpression As String

            ' As in the time grid, column 0 is skipped and only the clicked column keeps a sort
            ' class.
            For i As Integer = 1 To gridExpense.Columns.Count - 1


                If gridExpense.Columns(i).SortExpression = "" Then
                    'do nothing
                Else
                    If e.SortExpression = gridExpense.Columns(i).SortExpression Then
                        If gridExpense.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort" Then
                            gridExpense.Columns(i).HeaderStyle.CssClass = "gridHeaderSortDESC"
                            sSortExpression = CStr(i) & "|gridHeaderSortDESC"
                            Me.ViewState("sortELBy") = e.SortExpression.ToString & " DESC"
                        ElseIf gridExpense.Columns(i).HeaderStyle.CssClass = "gridHeaderSortASC" Then
                            gridExpense.Columns(i).HeaderStyle.CssClass = "gridHeaderSortDESC"
                            sSortExpression = CStr(i) & "|gridHeaderSortDESC"
                            Me.ViewState("sortELBy") = e.SortExpression.ToString & " DESC"
                        ElseIf gridExpense.Columns(i).HeaderStyle.CssClass = "gridHeaderSortDESC" Then
                            gridExpense.Columns(i).HeaderStyle.CssClass = "gridHeaderSortASC"
                            sSortExpression = CStr(i) & "|gridHeaderSortASC"
                            Me.ViewState("sortELBy") = e.SortExpression.ToString & " ASC"
                        Else
                            gridExpense.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort"
                        End If
                    Else
                        gridExpense.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort"
                    End If
                End If
            Next

            ' Saved in the same "column|cssclass|order" form read back by fp_getGridSortOrder.
            Dim ssettingnames As String = "ProjectExpenseSortOrder" + "|" + Session("gs_user_Id").ToString
            Dim svalues As String = sSortExpression + "|" & Me.ViewState("sortELBy")
            Call gf_WriteSettings("", ssettingnames, svalues)

            Me.bindBottomGrid(Me.ViewState("sortELBy"))
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Restores the user's saved sort for one grid. pParam must be "ProjectTimeSortOrder" or
    ''' "ProjectExpenseSortOrder". Any other name leaves ViewState unchanged.
    ''' </summary>
    ''' <summary>
    ''' Fills the project's time slips (gridDetails) and expense slips (gridExpense) of the Slips
    ''' tab's lower part: the project in Session("pid"), the team member chosen above
    ''' (Session("EmpName")), the dates, the slip status and the invoice status, ddlrowsno rows a
    ''' page, ordered by pSortBy or the grid's saved order.
    ''' </summary>
    Private Sub bindBottomGrid(ByVal pSortBy As String)
        ' Any exception is caught and ignored, so a failed query or bad page size stops the bind
        ' and the grids keep whatever they last held.
        Try
            Dim slips As New Dictionary(Of Integer, DataTable)
            ' Type 1 rows feed gridDetails (time) and type 2 rows feed gridExpense (expenses);
            ' both use the same filters.
            For Each slipType As Integer In {1, 2}
                Dim cmd As SqlCommand = CType(Session("cnGlobal"), SqlConnection).CreateCommand()
                ' The joins are LEFT joins, so slips with no matching user, phase, job code or
                ' account still appear, with null names.
                Dim sql As String = "SELECT T.time_expense_id, T.slip_date, u.clc_user_name, pp.phase_name, pjc.job_code_name, ac.name AS expense_type, T.description, T.hours, T.bill_rate, T.total, T.completion_image " &
                    "FROM time_expense T LEFT JOIN user_table u ON u.user_id = T.user_id LEFT JOIN project_phase pp ON pp.project_phase_id = T.phase_id " &
                    "LEFT JOIN project_job_code pjc ON pjc.project_job_code_id = T.job_code_id LEFT JOIN account_code ac ON ac.account_code_id = T.account_code_id " &
                    "WHERE T.project_id = @project AND T.slip_type_id = @type"
                ' Session("pid") must hold a GUID string; anything else makes the Guid constructor
                ' throw, and nothing is bound.
                cmd.Parameters.AddWithValue("@project", New Guid(Session("pid").ToString()))
                cmd.Parameters.AddWithValue("@type", slipType)
                ' "All Team Members" or no name means no employee filter; otherwise slips are
                ' matched on the user's display name.
                If Session("EmpName") IsNot Nothing AndAlso CStr(Session("EmpName")) <> "All Team Members" Then
                    sql &= " AND u.clc_user_name = @employee"
                    cmd.Parameters.AddWithValue("@employee", CStr(Session("EmpName")))
                End If
                ' The current range is written back to Session so the next first load restores it.
                Session("dtfrom") = drsslip_date.FromDate
                Session("dtto") = drsslip_date.ToDate
                If drsslip_date.FromDate.HasValue Then
                    sql &= " AND T.slip_date >= @from"
                    cmd.Parameters.AddWithValue("@from", drsslip_date.FromDate.Value.Date)
                End If
                ' The upper bound is the day after To, exclusive, so slips timed at any hour on
                ' the To date still match.
                If drsslip_date.ToDate.HasValue Then
                    sql &= " AND T.slip_date < @to"
                    cmd.Parameters.AddWithValue("@to", drsslip_date.ToDate.Value.Date.AddDays(1))
                End If
                ' An empty selection matches no Case and adds no condition. Approval, completion
                ' and invoice states are found by text inside completion_image, and charge status
                ' by charge_status_id 1, 0 or -1.
                Select Case ddlStatus.SelectedValue
                    Case "Approved" : sql &= " AND T.completion_image LIKE '%slip_approved%'"
                    Case "UnApproved" : sql &= " AND ISNULL(T.flag_approved, 0) = 0"
                    Case "Complete" : sql &= " AND T.completion_image LIKE '%slip_complete%'"
                    Case "Incomplete" : sql &= " AND T.completion_image LIKE '%slip_incomplete%'"
                    Case "Charge" : sql &= " AND T.charge_status_id = 1"
                    Case "NoCharge" : sql &= " AND T.charge_status_id = 0"
                    Case "Hold" : sql &= " AND T.charge_status_id = -1"
                End Select
                Select Case ddInvStatus.SelectedValue
                    Case "Billed" : sql &= " AND T.completion_image LIKE '%slip_billed%'"
                    Case "Draft" : sql &= " AND T.completion_image LIKE '%slip_draft%'"
                    ' "Current" covers slips that are either complete or approved.
                    Case "Current" : sql &= " AND (T.completion_image LIKE '%slip_complete%' OR T.completion_image LIKE '%slip_approved%')"
                End Select
                ' Each grid has its own stored order; an empty one falls back to slip_date.
                Dim sortBy As String = If(slipType = 1, CStr(ViewState("sortTEBy")), CStr(ViewState("sortELBy")))
                cmd.CommandText = sql & " ORDER BY " & If(String.IsNullOrEmpty(sortBy), "T.slip_date", sortBy)
                slips(slipType) = New DataTable
                Call New SqlDataAdapter(cmd).Fill(slips(slipType))
            Next
            ' These counts feed the "Total Slips" footer labels.
            ViewState("TotalSlips") = slips(1).Rows.Count
            ViewState("TotalExp") = slips(2).Rows.Count
            For Each grid As DataGrid In {gridDetails, gridExpense}
                ' The page size comes from ddlrowsno, so a non-numeric value there throws and ends
                ' the bind.
                grid.PageSize = CInt(ddlrowsno.SelectedValue)
                grid.DataSource = slips(If(grid Is gridDetails, 1, 2))
                ' For example, page index 2 with 20 rows a page starts at row 40; if the new
                ' filter leaves 30 rows, 40 >= 30, so the grid returns to the first page instead
                ' of showing an invalid page.
                If grid.CurrentPageIndex * grid.PageSize >= CType(grid.DataSource, DataTable).Rows.Count Then grid.CurrentPageIndex = 0
                grid.DataBind()
            Next
        Catch ex As Exception
        End Try
    End Sub

    Private Sub fp_getGridSortOrder(ByVal grid_name As DataGrid, ByVal pParam As String)
        Try

            Dim sSection As String = ""
            Dim sSetting As String = pParam & "|" + Session("gs_user_Id")
            Dim sValue As String
            ' An empty value means no order has been saved for this user and grid.
            sValue = gf_GetSettings(sSection, sSetting, "", "String")

            Select Case pParam
                Case "ProjectTimeSortOrder"

                    If sValue = "" Then
                        Me.ViewState("sortTEBy") = "T.slip_date"
                    Else
                        ' A stored "3|gridHeaderSortASC|T.hours ASC" gives the order "T.hours ASC"
                        ' and puts the class gridHeaderSortASC on column 3, restoring the arrow. A
                        ' value with fewer than three parts throws, the Catch ignores it, and the
                        ' order may stay unset.
                        Me.ViewState("sortTEBy") = sValue.Split("|")(2)
                        Dim iCol As Integer = sValue.Split("|")(0)
                        grid_name.Columns(iCol).HeaderStyle.CssClass = sValue.Split("|")(1)
                    End If

                Case "ProjectExpenseSortOrder"

                    If sValue = "" Then
                        ' Same default and parsing as the time grid, stored in sortELBy.
                        Me.ViewState("sortELBy") = "T.slip_date"
                    Else
                        Me.ViewState("sortELBy") = sValue.Split("|")(2)
                        Dim iCol As Integer = sValue.Split("|")(0)
                        grid_name.Columns(iCol).HeaderStyle.CssClass = sValue.Split("|")(1)
                    End If

            End Select
        Catch ex As Exception
        End Try
    End Sub
#End Region
    Protected Sub ddlrowsno_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ddlrowsno.SelectedIndexChanged
        ' A new page size rebinds both grids; bindBottomGrid returns a grid to its first page when
        ' the old page no longer exists.
        bindBottomGrid("")
    End Sub
End Class
