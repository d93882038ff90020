Imports System.data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data
Imports System.Linq
Partial Public Class TEList
    Inherits System.Web.UI.Page
    Dim uid As String
    ''' <summary>
    ''' Hours summed over the bound "Time" rows by lf_SetGlobalTEInfo. It stays Nothing unless a
    ''' non-empty table was bound during this request, and Page_PreRender then keeps whatever the
    ''' text box already held.
    ''' </summary>
    Dim time_agg_time_hours As Nullable(Of Decimal)
    ''' <summary>
    ''' Sum of the total column over the bound "Time" rows. It is filled and read the same way as
    ''' time_agg_time_hours.
    ''' </summary>
    Dim time_agg_time_total As Nullable(Of Decimal)
    ''' <summary>
    ''' Sum of the total column over the bound "Expense" rows. It is filled and read the same way as
    ''' time_agg_time_hours.
    ''' </summary>
    Dim time_agg_exp_total As Nullable(Of Decimal)
    ''' <summary>
    ''' The table the grid was last bound to in BindGrid. It is copied to Session("TESource") so
    ''' that fp_Sort can re-sort it in memory without querying again.
    ''' </summary>
    Dim TEDataSource As DataTable
    ''' <summary>
    ''' gs_SQL is completed as gs_SQL + table name + gs_JoinSQL by the quick search,
    ''' BindUpdatedSlips and btnDeleteAll_Click. It returns the same column names as the query in
    ''' BindGrid, so the grid binds either way. It uses the table name rather than the alias t, and
    ''' for expenses it takes clc_slip_code rather than the account code name.
    ''' </summary>
    Public Shared gs_SQL As String = "SELECT time_expense.time_expense_id, time_expense.slip_date, Project.project_number as clc_project_number, Project.project_name as clc_project_name, project_phase.phase_name as clc_display_phasename, CASE WHEN time_expense.slip_type_id = 2 THEN time_expense.clc_slip_code ELSE project_job_code.job_code_name END as job_code_name, CASE when project_task.task  is null then '' else project_task.task +'/' end +isnull(time_expense.description,'') as clc_display_taskname, CASE WHEN time_expense.slip_type_id = 2 THEN 'Expense' ELSE 'Time' END As slip_type_id,  time_expense.project_id,time_expense.phase_id,time_expense.job_code_id,time_expense.task_id,time_expense.user_id, time_expense.hours, time_expense.bill_rate, time_expense.total, user_table.clc_user_name As UserName, isnull(time_expense.completion_image, '../AO_Images/slip_incomplete_sm.png') As clc_completion_image, '../TimeExpense/TimeAndExpense.aspx?id=' +  convert(varchar(40), time_expense_id) As postbackURL,user_table.initials FROM ", gs_JoinSQL = " Left JOIN user_table  ON time_expense.user_id = user_table.user_id Left JOIN project_job_code  ON time_expense.job_code_id = project_job_code.project_job_code_id  left join Project on Project.project_id=time_expense.project_id left join project_phase on project_phase.project_phase_id=time_expense.phase_id left join project_task on project_task.project_task_id=time_expense.task_id "
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' The stored Session("ID") must equal the current session id. If it does not, the timeout
        ' message is written and Response.End stops the request, so nothing below runs.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        ' These hidden values are set on every request, postbacks included, so client script can
        ' always read them.
        hdnAOMode.Value = Session("Mode")
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        ' The page view and the detail-page module are recorded on the first load only.
        If Not (IsPostBack) Then
            AOCulture.gf_SaveUserPageView(Me, Security.SecModules.TimeExpense, "TEList", "")
            System.Web.HttpContext.Current.Session("DetailPage") = Security.SecModules.TimeExpense.ToString
        End If
        ' Any exception from the security setup or the first bind is caught and discarded. The
        ' page then renders with whatever the grid already holds.
        Try
            Time_Expense.SetUserSecurity(Me)
            If Not Me.Page.IsPostBack Then
                ' This default only survives if fp_getGridSortOrder throws before it assigns
                ' OrderBy. On a normal run, fp_getGridSortOrder replaces it with the saved order
                ' or with "project_number ASC".
                ViewState("OrderBy") = "slip_date "
                fp_getGridSortOrder()
                BindGrid(False, False, False)
            End If
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Builds one query and binds gridTE from it, picking a single source in this order: invoice
    ''' query string, find-all, search page, Session("slipsid") ids or sorting, Session("TeFilerBY")
    ''' filter, quick find, then the default top 50. After binding, it records the SQL, caches the
    ''' table, recomputes totals and the id list, and stores the row count for the client total.
    ''' </summary>
    Private Sub BindGrid(Optional findall As Boolean = False, Optional issorting As Boolean = False, Optional pFind As Boolean = False)
        Try
            Dim slipId As String
            Dim sSQL As String = ""
            ' ANDCON is a placeholder that sits between the joins and the ORDER BY. Each branch
            ' below replaces it with a WHERE clause or a single space. The requestFromSearch and
            ' quick-find branches bind from elsewhere, so the token is still in the text saved to
            ' ViewState("sSQL").
            sSQL = "SELECT t.time_expense_id, t.slip_date, Project.project_number as clc_project_number, Project.project_name as clc_project_name, project_phase.phase_name as clc_display_phasename,  CASE WHEN t.slip_type_id = 2 THEN account_code.Name ELSE project_job_code.job_code_name END as job_code_name,case when project_task.task  is null then '' else project_task.task +'/' end +isnull(t.description,'') as clc_display_taskname , CASE WHEN t.slip_type_id = 2 THEN 'Expense' ELSE 'Time' END As slip_type_id,  t.project_id,t.phase_id,t.job_code_id,t.task_id,t.user_id,  t.hours, t.bill_rate, t.total, u.clc_user_name As UserName, isnull(t.completion_image, '../AO_Images/slip_incomplete.png')  As clc_completion_image, '../TimeExpense/TimeAndExpense.aspx?id=' +  convert(varchar(40), time_expense_id) As postbackURL, u.initials FROM  time_expense t Left JOIN user_table u ON t.user_id = u.user_id left JOIN project_job_code  ON t.job_code_id = project_job_code.project_job_code_id  left join Project   on Project.project_id=t.project_id left join account_code on t.account_code_id=account_code.account_code_id left join project_phase on project_phase.project_phase_id=t.phase_id left join project_task on project_task.project_task_id=t.task_id   ANDCON "
            ' OrderBy comes from ViewState. It holds only a column that lf_IsGridSortOrder or
            ' lf_IsGridSortExpression matched against the grid's own sort expressions, or a fixed
            ' default.
            sSQL += " ORDER BY  " & ViewState("OrderBy") & ""
            ' In invoice mode, flag "C" keeps slips whose job code flag_cap contains 1, "N" those
            ' containing 0, and "R" expense slips with flag_reimbursable=0. Any other flag keeps
            ' all slips of the invoice. Single quotes in invid are doubled before it goes into the
            ' literal.
            If Not (Request.QueryString("requestFromInvoice") Is Nothing) Then

                If Request.QueryString("flag") = "C" Then
                    sSQL = sSQL.Replace("ANDCON", " WHERE project_job_code.flag_cap like '%1%' AND t.invoice_id='" + Request.QueryString("invid").Trim.Replace("'", "''") + "'")
                ElseIf Request.QueryString("flag") = "N" Then
                    sSQL = sSQL.Replace("ANDCON", " WHERE project_job_code.flag_cap like '%0%' AND t.invoice_id='" + Request.QueryString("invid").Trim.Replace("'", "''") + "'")
                ElseIf Request.QueryString("flag") = "R" Then
                    sSQL = sSQL.Replace("ANDCON", " WHERE slip_type_id=2 AND t.flag_reimbursable=0 AND t.invoice_id='" + Request.QueryString("invid").Trim.Replace("'", "''") + "'")
                ElseIf Not Request.QueryString("invid") Is Nothing Then
                    sSQL = sSQL.Replace("ANDCON", " WHERE t.invoice_id='" + Request.QueryString("invid").Trim.Replace("'", "''") + "'")
                End If
                Search.gf_BindGrid(Me, gridTE, "time_expense", True, sSQL, gridTE.PageSize)
            End If

            ' An empty quoted list "''" is replaced by Guid.Empty in quotes, so the IN list built
            ' below holds a GUID-shaped value rather than an empty string.
            If Session("slipsid") IsNot Nothing AndAlso Session("slipsid").ToString = "''" Then
                Session("slipsid") = "'" & Guid.Empty.ToString & "'"
            End If
            ' In invoice mode nothing more is bound unless find-all or quick find was asked for.
            ' Those two override the invoice binding done above.
            If Not (Request.QueryString("requestFromInvoice") Is Nothing) AndAlso Not findall AndAlso Not pFind Then
                ' grid already bound to the invoice slips above
            ElseIf findall Then
                Dim isFullAcess As Integer
                ' Unrestricted listing needs both view_all and view_hours_all. Here 0 means
                ' unrestricted; any other value limits the rows to the signed-in user's own slips.
                If Security.gf_GetOneSecurity(Security.SecModules.TimeExpense, "view_all") = True AndAlso Security.gf_GetOneSecurity(Security.SecModules.TimeExpense, "view_hours_all") = True Then
                    isFullAcess = 0
                Else
                    isFullAcess = 1
                End If
                If isFullAcess <> 0 Then
                    sSQL = sSQL.Replace("ANDCON", " Where t.user_id='" + Session("gs_user_id").ToString + "'")
                Else
                    sSQL = sSQL.Replace("ANDCON", " ")
                End If
                Search.gf_BindGrid(Me, gridTE, "time_expense", True, sSQL, gridTE.PageSize)
                ' The id selection is cleared, so later binds fall through to the other branches
                ' instead of staying limited to earlier ids.
                Session("slipsid") = Nothing
            Else
                ' When arriving from the search page, gf_BindGrid gets False and an empty SQL
                ' string instead of a query. Sorting and quick find skip this branch.
                If Not (Page.Request.QueryString("requestFromSearch") Is Nothing) AndAlso issorting = False And pFind = False Then
                    Search.gf_BindGrid(Me, gridTE, "time_expense", False, String.Empty, gridTE.PageSize)
                ElseIf Session("slipsid") IsNot Nothing OrElse issorting = True Then
                    slipId = Session("slipsid")
                    If Not String.IsNullOrEmpty(slipId) Then
                        ' slipsid holds comma-separated quoted ids. For example, "'a1','b2'"
                        ' becomes " WHERE  time_expense_id in ( 'a1','b2')".
                        slipId = " WHERE  time_expense_id in ( " + slipId + ")"
                        sSQL = sSQL.Replace("ANDCON", slipId)
                    Else
                        sSQL = sSQL.Replace("ANDCON", " ")
                    End If
                    Search.gf_BindGrid(Me, gridTE, "time_expense", True, sSQL, gridTE.PageSize)
                ElseIf (Session("TeFilerBY") IsNot Nothing AndAlso Not String.IsNullOrEmpty(Session("TeFilerBY").ToString.Trim)) OrElse issorting = True Then
                    Dim filterBy As String = Session("TeFilerBY")
                    If Not String.IsNullOrEmpty(filterBy) AndAlso Not String.IsNullOrWhiteSpace(filterBy) Then
                        filterBy = filterBy.Replace("WHERE", "").Trim
                        filterBy = filterBy.Replace("Time_Expense.", "t.").Trim
                        filterBy = " WHERE   " & filterBy & ""
                        sSQL = sSQL.Replace("ANDCON", filterBy)
                    Else
                        sSQL = sSQL.Replace("ANDCON", " ")
                    End If
                    Search.gf_BindGrid(Me, gridTE, "time_expense", True, sSQL, gridTE.PageSize)
                ElseIf pFind = True Then
                    ' These names follow gs_SQL's table names and output aliases, not the alias t
                    ' used in sSQL. The result is bound directly, without the ORDER BY from
                    ' ViewState.
                    Dim strSearchColumns() As String = {"Project.project_number", "Project.project_name", "project_phase.phase_name", "time_expense.clc_slip_code", "job_code_name", "project_task.task", "user_table.clc_user_name"}
                    gridTE.DataSource = gf_QuickSearchTable(gs_SQL + " time_expense " + gs_JoinSQL, " time_expense", strSearchColumns, txtFind.Text.Trim)
                    gridTE.DataBind()
                Else
                    Dim isFullAcess As Integer
                    If Security.gf_GetOneSecurity(Security.SecModules.TimeExpense, "view_all") = True AndAlso Security.gf_GetOneSecurity(Security.SecModules.TimeExpense, "view_hours_all") = True Then
                        isFullAcess = 0
                    Else
                        isFullAcess = 1
                    End If
                    ' This is the same permission rule as the find-all branch: without full view
                    ' rights, only the user's own slips are shown.
                    If isFullAcess <> 0 Then
                        sSQL = sSQL.Replace("ANDCON", " Where t.user_id='" + Session("gs_user_id").ToString + "'")
                    Else
                        sSQL = sSQL.Replace("ANDCON", " ")
                    End If
                    ' "SELECT" occurs once in sSQL, so this caps the default list at the first 50
                    ' rows of the current ORDER BY.
                    sSQL = sSQL.Replace("SELECT", "SELECT top 50")
                    Search.gf_BindGrid(Me, gridTE, "time_expense", True, sSQL, gridTE.PageSize)
                End If
            End If
            ViewState("sSQL") = sSQL
            ' This assumes gf_BindGrid or the quick search left a DataTable on the grid. If it is
            ' Nothing, the Rows access below throws, which is caught, so the count and the total
            ' script are skipped.
            TEDataSource = gridTE.DataSource
            Session("TESource") = TEDataSource
            lf_SetGlobalTEInfo(TEDataSource)
            ' The bound table and its id column are passed on, keeping the session slip list in
            ' step with what the grid shows.
            Time_Expense.gf_SetSessionSlipsID(Me, TEDataSource, "time_expense_id", False, Nothing, Nothing)
            ' The row count is kept in a hidden field, because fp_Sort and fp_SetGridTotalRecords
            ' read it on later steps that have no fresh query.
            hndslipCount.Value = TEDataSource.Rows.Count
            fp_SetGridTotalRecords()
        Catch ex As Exception

        End Try
    End Sub
    Private Sub gridTE_PageIndexChanging(sender As Object, e As GridViewPageEventArgs) Handles gridTE.PageIndexChanging
        ' Paging rebinds with default arguments, so the source is chosen again from the query
        ' string and session state. The page index is not reset.
        gridTE.PageIndex = e.NewPageIndex
        BindGrid(False, False, False)
    End Sub
    Protected Sub gridTE_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles gridTE.RowDataBound

        Dim sortText As String

        ' Each header cell gets a "Sort by" tooltip, except columns with empty header text. The
        ' "Ext" column, matched case-insensitively, reads "Sort By Extended Price".
        If e.Row.RowType = DataControlRowType.Header Then
            ' Column index i is used as the cell index, which assumes one header cell per grid
            ' column.
            For i As Integer = 0 To gridTE.Columns.Count - 1
                If String.IsNullOrEmpty(gridTE.Columns(i).HeaderText) Then
                    Continue For
                End If
                If "Ext".ToUpper = gridTE.Columns(i).HeaderText.ToUpper Then
                    sortText = "Sort By Extended Price"
                Else
                    sortText = "Sort by " & gridTE.Columns(i).HeaderText
                End If
                e.Row.Cells(i).ToolTip = sortText
            Next
        End If
        Dim tGuid As New Guid
        Dim p As String = String.Empty
        Dim t As String = String.Empty
        If e.Row.RowType = System.Web.UI.WebControls.DataControlRowType.DataRow Then
            p = CType(e.Row.FindControl("lblpname"), System.Web.UI.WebControls.Label).Text
            t = CType(e.Row.FindControl("lblpnum"), System.Web.UI.WebControls.Label).Text
            ' Without view_values, the bill rate and extended total labels stay in the row but are
            ' hidden with CSS.
            If Security.gf_GetOneSecurity(Security.SecModules.TimeExpense, "view_values") <> True Then
                CType(e.Row.FindControl("lbllbillrate"), System.Web.UI.WebControls.Label).Style.Add("display", "none")
                CType(e.Row.FindControl("lbllexttotal"), System.Web.UI.WebControls.Label).Style.Add("display", "none")
            End If
        End If
    End Sub
    ''' <summary>
    ''' Changes the sort on a header click. It checks the expression against the grid columns, then
    ''' works out the direction and updates the header classes. It saves
    ''' "columnIndex|cssClass|orderBy" as a per-user setting and re-sorts the table cached in
    ''' Session("TESource"), without a new query.
    ''' </summary>
    Private Sub fp_Sort(ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs)
        Try
            Dim li As Integer
            Dim sImage, sOrder As String
            Dim sCol As Single
            ' Only expressions that match a grid column's SortExpression are accepted. The result
            ' ends up in dv.Sort and in the ORDER BY of BindGrid.
            If Not lf_IsGridSortExpression(e.SortExpression) Then
                Exit Sub
            End If
            ' The same field clicked again flips between ASC and DESC. A new field starts at ASC.
            If Me.ViewState("fs_LastSortField") = e.SortExpression.ToString Then
                If Me.ViewState("fs_LastSortOrder") = "ASC" Then
                    Me.ViewState("OrderBy") = e.SortExpression.ToString & " DESC"
                    Me.ViewState("fs_LastSortOrder") = "DESC"
                Else
                    Me.ViewState("OrderBy") = e.SortExpression.ToString & " ASC"
                    Me.ViewState("fs_LastSortOrder") = "ASC"
                End If
            Else
                Me.ViewState("OrderBy") = e.SortExpression.ToString & " ASC"
                Me.ViewState("fs_LastSortField") = e.SortExpression.ToString
                Me.ViewState("fs_LastSortOrder") = "ASC"
            End If
            ' This header-class pass starts at column 1, so column 0 never changes class. For the
            ' clicked column, gridHeaderNoSort and gridHeaderSortASC lead to DESC, and
            ' gridHeaderSortDESC leads to ASC. The OrderBy set by the toggle above is overwritten.
            ' For example, a first click on an unsorted column gives DESC.
            For li = 1 To gridTE.Columns.Count - 1
                If gridTE.Columns(li).SortExpression = "" Then
                    Continue For
                End If
                If e.SortExpression = gridTE.Columns(li).SortExpression Then
                    If gridTE.Columns(li).HeaderStyle.CssClass = "gridHeaderNoSort" Then
                        gridTE.Columns(li).HeaderStyle.CssClass = "gridHeaderSortDESC"
                        sImage = CStr(li) & "|" & "gridHeaderSortDESC"
                        Me.ViewState("OrderBy") = e.SortExpression.ToString & " DESC"
                    Else
                        If gridTE.Columns(li).HeaderStyle.CssClass = "gridHeaderSortASC" Then
                            gridTE.Columns(li).HeaderStyle.CssClass = "gridHeaderSortDESC"
                            sImage = CStr(li) & "|" & "gridHeaderSortDESC"
                            Me.ViewState("OrderBy") = e.SortExpression.ToString & " DESC"
                        ElseIf gridTE.Columns(li).HeaderStyle.CssClass = "gridHeaderSortDESC" Then
                            gridTE.Columns(li).HeaderStyle.CssClass = "gridHeaderSortASC"
                            sImage = CStr(li) & "|" & "gridHeaderSortASC"
                            Me.ViewState("OrderBy") = e.SortExpression.ToString & " ASC"
                        Else
                            gridTE.Columns(li).HeaderStyle.CssClass = "gridHeaderNoSort"
                        End If
                    End If
                Else
                    gridTE.Columns(li).HeaderStyle.CssClass = "gridHeaderNoSort"
                End If
            Next
            ' The key is "TEListSortOrder|" plus the user id. A stored value looks like
            ' "3|gridHeaderSortDESC|slip_date DESC", and fp_getGridSortOrder reads it back on the
            ' next first load.
            sOrder = "TEListSortOrder|" + Session("gs_user_Id").ToString
            sImage = sImage + "|" & ViewState("OrderBy")
            gf_WriteSettings("", sOrder, sImage)
            ' The cached table is re-sorted through its DefaultView, so the sort names must be
            ' columns of that table. The totals are recomputed from the same rows.
            If Not Session("TESource") Is Nothing Then
                Dim dv As DataView = CType(Session("TESource"), DataTable).DefaultView
                dv.Sort = ViewState("OrderBy")
                gridTE.DataSource = dv
                gridTE.DataBind()
                lf_SetGlobalTEInfo(Session("TESource"))
                If Not gridTE.DataSource Is Nothing Then
                    ' The count comes from the hidden field set during the last BindGrid, because
                    ' sorting does not query again.
                    sCol = hndslipCount.Value
                End If
                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "Tot2", "gf_SetGridTotalRecords('gridTE', " & sCol & ", 25)", True)
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Copies the selected slip as a new slip and then shows only the copy. Each detail row becomes
    ''' a new Time_Expense with a fresh id, current create and modify dates, an empty qblinkid and
    ''' the current user as creator. A malformed id in teselectedid makes New Guid throw, and the
    ''' exception is caught.
    ''' </summary>
    Protected Sub lnkduplicate_Click(sender As Object, e As EventArgs) Handles lnkduplicate.Click
        Try
            Dim cSlips As String = teselectedid.Value
            If Not String.IsNullOrEmpty(cSlips) Then
                Dim teId As Guid = New Guid(cSlips)
                Dim dtdd As DataTable = Time_Expense.gf_GetTimeExpenseDetail(teId)
                For Each row In dtdd.Rows
                    Dim teItem As New Time_Expense
                    TypeHelper.gf_FillObjectProperties(teItem, row)
                    If Not teItem Is Nothing Then
                        teItem.time_expense_id = Guid.NewGuid
                        teItem.modify_date = Date.Now
                        teItem.create_date = Date.Now
                        teItem.qblinkid = ""
                        If Not Session("gs_user_id") Is Nothing Then
                            teItem.created_by_id = New Guid(Session("gs_user_id").ToString)
                            teItem.modified_by_id = teItem.created_by_id
                        End If
                        ' A billed or draft copy loses its invoice link. Its status image becomes
                        ' approved if the project requires approval, otherwise complete.
                        If teItem.completion_image.Contains("slip_billed.png") OrElse teItem.completion_image.Contains("slip_draft.png") Then
                            If teItem.clc_project_requires_approval = 1 Then
                                teItem.completion_image = teItem.completion_image.Replace("slip_billed.png", "slip_approved.png").Replace("slip_draft.png", "slip_approved.png")
                            Else
                                teItem.completion_image = teItem.completion_image.Replace("slip_billed.png", "slip_complete.png").Replace("slip_draft.png", "slip_complete.png")
                            End If
                            teItem.clc_invoice_number = ""
                            teItem.invoice_id = Nothing
                        End If
                        ' On projects that require approval, flag_approved is cleared and approved
                        ' becomes complete. Traced through both steps, a billed slip on such a
                        ' project goes slip_billed.png, then slip_approved.png, then
                        ' slip_complete.png.
                        If teItem.clc_project_requires_approval = 1 Then
                            teItem.flag_approved = Nothing
                            teItem.completion_image = teItem.completion_image.Replace("slip_approved.png", "slip_complete.png")
                        End If
                        teItem.CreateUpdateTimeExpense(False, True)
                        ' Setting slipsid to the single new id makes BindGrid take its id-list
                        ' branch, so the grid lists just the copy.
                        Session("slipsid") = "'" & teItem.time_expense_id.ToString & "'"
                        BindGrid()
                    End If
                Next
            End If
        Catch ex As Exception

        End Try
    End Sub
    Protected Sub btnfindall_Click(sender As Object, e As EventArgs) Handles btnfindall.Click
        ' Find-all lists every slip, or only the user's own without full view rights, and clears
        ' Session("slipsid").
        BindGrid(True)
    End Sub
    Private Sub Page_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
        Try
            ' Each box shows the new sum when one was computed in this request. Otherwise it keeps
            ' its current text, or shows a formatted zero if the box is empty.
            If time_agg_time_hours.HasValue Then
                txthours.Text = AOCulture.gf_ApplyDecimalFormat(time_agg_time_hours.Value, 2)
            Else
                If String.IsNullOrEmpty(txthours.Text) Then
                    txthours.Text = AOCulture.gf_ApplyDecimalFormat("0.00")
                End If

            End If
            If time_agg_time_total.HasValue Then
                txttime.Text = AOCulture.gf_ApplyCurrencyFormat(time_agg_time_total.Value, 2)
            Else
                If String.IsNullOrEmpty(txttime.Text) Then
                    txttime.Text = AOCulture.gf_ApplyCurrencyFormat("0.00", 2)
                End If

            End If
            If time_agg_exp_total.HasValue Then
                txtexpense.Text = AOCulture.gf_ApplyCurrencyFormat(time_agg_exp_total.Value, 2)
            Else
                If String.IsNullOrEmpty(txtexpense.Text) Then
                    txtexpense.Text = AOCulture.gf_ApplyCurrencyFormat("0.00", 2)
                End If

            End If

            ' Without view_values, the time and expense amount labels and boxes are hidden. The
            ' hours box stays visible.
            If Security.gf_GetOneSecurity(Security.SecModules.TimeExpense, "view_values") <> True Then
                lblTime.Style.Add("display", "none")
                lblExpense.Style.Add("display", "none")
                txttime.Style.Add("display", "none")
                txtexpense.Style.Add("display", "none")

            End If
        Catch ex As Exception

        End Try
    End Sub
    Private Sub gridTE_Sorting(sender As Object, e As GridViewSortEventArgs) Handles gridTE.Sorting
        fp_Sort(e)
    End Sub
    ''' <summary>
    ''' Re-queries exactly the ids in Session("SLISPIDLIST") after a bulk change, so the grid shows
    ''' the same slips with their new values. The query has no ORDER BY, so the database decides the
    ''' row order. A missing session entry throws here, and the caller catches it.
    ''' </summary>
    Private Sub BindUpdatedSlips()
        Dim dtSlip = TypeHelper.gf_GetDataTable(gs_SQL + " Time_Expense " & gs_JoinSQL & " where Time_expense_id in(" & Session("SLISPIDLIST").ToString & ")")
        If Not dtSlip Is Nothing Then
            gridTE.DataSource = dtSlip
            gridTE.DataBind()
            Session("TESource") = dtSlip
            lf_SetGlobalTEInfo(dtSlip)

        End If
    End Sub
    Protected Sub lnkBill_Click(sender As Object, e As EventArgs) Handles lnkBill.Click
        Try
            ' Loads finalized invoices for the project in hdnProjectID. An empty or invalid id
            ' makes Guid.Parse throw, which is caught before the dialog is shown.
            Me.ddlInvoices.DataSource = Time_Expense.gf_GetProjectInvoicesForTEUpdate(System.Guid.Parse(Me.hdnProjectID.Value))
            Me.ddlInvoices.DataTextField = "InvoiceDtl"
            Me.ddlInvoices.DataValueField = "Invoice_id"
            Me.ddlInvoices.DataBind()

            ' With no invoice to pick, the dialog becomes a message with a single "Okay" button.
            If Me.ddlInvoices.Items.Count = 0 Then
                Me.lbInvoiceMsg.Text = "The list of slip(s) cannot be marked as billed because the selected project has no finalized invoice."
                Me.ddlInvoices.Visible = False
                Me.btnMarkBilled.Visible = False
                Me.btnCancelBilled.Text = "Okay"
            Else
                Me.ddlInvoices.Visible = True
                Me.btnMarkBilled.Visible = True
                Me.btnCancelBilled.Text = "Cancel"
            End If
            Me.ClientScript.RegisterStartupScript(Me.Page.GetType(), "close", "<script>lf_showDialog('divbilled');</script>")
        Catch ex As Exception

        End Try
    End Sub
    Protected Sub btnMarkBilled_Click(sender As Object, e As EventArgs) Handles btnMarkBilled.Click
        Try
            Dim updateParam As New Time_Expense.UpdateParamValue()
            ' Only a parsable invoice id goes on. The invoice number is looked up by that id and
            ' passed with it, and only slips in complete, approved or draft state are billed.
            If Guid.TryParse(Me.ddlInvoices.SelectedValue, updateParam.NewID) Then
                updateParam.NewValue = gf_ExecuteQueryScalar("select Invoice_Number from invoice where invoice_id='" + updateParam.NewID.ToString + "'", Session("cnGlobal"))
                Time_Expense.gf_Update(Me, Time_Expense.UpdateType.BILL, updateParam, " (upper(completion_image) like '%SLIP_COMPLETE%' or upper(completion_image) like '%APPROVED%'  or upper(completion_image) like '%DRAFT%')", False)
                BindUpdatedSlips()
            End If
        Catch ex As Exception
            Me.ClientScript.RegisterStartupScript(Me.Page.GetType(), "billerror", "<script>alert('The selected slip(s) could not be marked as billed.');</script>")

        End Try
    End Sub
    Protected Sub lnkProject_Click(sender As Object, e As EventArgs) Handles lnkProject.Click
        Try
            Me.ddlProject.DataSource = Time_Expense.gf_GetProjectForTEUpdate()
            Me.ddlProject.DataTextField = "project_name"
            Me.ddlProject.DataValueField = "project_id"
            Me.ddlProject.DataBind()
            Me.ClientScript.RegisterStartupScript(Me.Page.GetType(), "close", "<script>lf_showDialog('divChangeProject');</script>")
        Catch ex As Exception

        End Try
    End Sub
    Protected Sub btnUpdateUpdateChrgStatus_Click(sender As Object, e As EventArgs) Handles btnUpdateUpdateChrgStatus.Click
        Try
            Dim updateParam As New Time_Expense.UpdateParamValue()
            updateParam.NewValue = Me.ddlchargestatus.SelectedValue
            ' The charge status is applied only to slips whose image names complete, hold,
            ' approved or no-charge.
            Time_Expense.gf_Update(Me, Time_Expense.UpdateType.CHARGESTATUS, updateParam, " (upper(completion_image) like '%COMPLETE%' or upper(completion_image) like '%HOLD%' or upper(completion_image) like '%APPROVED%' or upper(completion_image) like '%SLIP_NOCHARGE%' ) ", False)
            BindUpdatedSlips()
        Catch ex As Exception
            Me.ClientScript.RegisterStartupScript(Me.Page.GetType(), "updateerror", "<script>alert('The selected slip(s) could not be updated.');</script>")

        End Try
    End Sub
    Protected Sub btnUpdateCoseRate_Click(sender As Object, e As EventArgs) Handles btnUpdateCoseRate.Click
        Try
            Dim updateParam As New Time_Expense.UpdateParamValue
            Dim dec As Decimal = 0.0
            ' The text is parsed with the current culture but written to SQL with the invariant
            ' culture. For example, "12,5" in a comma-decimal culture becomes 12.5.
            If Decimal.TryParse(Me.txtCostRate.Text, dec) = True Then
                updateParam.NewValue = Me.txtCostRate.Text
                Dim sSQl As String = "Update Time_Expense set Cost_Rate=" & dec.ToString(System.Globalization.CultureInfo.InvariantCulture) & " Where 1=1 "
                ' Permissions pick the rows. With both cost rights every slip is updated, with
                ' only time cost rights slip_type_id=1, and with only expense cost rights
                ' slip_type_id=2. With neither, nothing is updated. True is passed because the
                ' string is a full UPDATE statement, as lnkUpdte_Click does with its isUpdate
                ' flag.
                If Security.gf_GetOneSecurity(Security.SecModules.TimeExpense, "edit_time_cost") = True AndAlso Security.gf_GetOneSecurity(Security.SecModules.TimeExpense, "edit_expense_cost") = True Then
                    sSQl = "Update Time_Expense set Cost_Rate=" & dec.ToString(System.Globalization.CultureInfo.InvariantCulture) & " Where 1=1 "
                ElseIf Security.gf_GetOneSecurity(Security.SecModules.TimeExpense, "edit_time_cost") = True Then
                    sSQl = "Update Time_Expense set Cost_Rate=" & dec.ToString(System.Globalization.CultureInfo.InvariantCulture) & " Where slip_type_id=1 "
                ElseIf Security.gf_GetOneSecurity(Security.SecModules.TimeExpense, "edit_expense_cost") = True Then
                    sSQl = "Update Time_Expense set Cost_Rate=" & dec.ToString(System.Globalization.CultureInfo.InvariantCulture) & " Where slip_type_id=2 "
                Else
                    Exit Sub
                End If
                Time_Expense.gf_Update(Me, Time_Expense.UpdateType.COSTRATE, updateParam, sSQl, True)
                BindUpdatedSlips()
            End If
        Catch ex As Exception
            Me.ClientScript.RegisterStartupScript(Me.Page.GetType(), "updateerror", "<script>alert('The selected slip(s) could not be updated.');</script>")

        End Try

    End Sub
    Protected Sub btnUpdatePhJb_Click(sender As Object, e As EventArgs) Handles btnUpdatePhJb.Click
        Try
            ' hdnoptionChose picks the change: "0" changes phase and job code, "1" only the phase,
            ' "2" only the job code. Any other value updates and rebinds nothing.
            Dim chose As String = Me.hdnoptionChose.Value
            If String.IsNullOrEmpty(chose) Then Exit Sub
            Dim updateParam As New Time_Expense.UpdateParamValue
            ' Slips whose image names billed or draft are excluded from phase and job code
            ' changes.
            Dim whereClauseStr As String = " (upper(completion_image) not like '%BILLED%' and upper(completion_image) not like '%DRAFT%' ) "
            If chose = "0" Then
                updateParam.NewPhaseName = Me.txtPhase.Text
                updateParam.NewJobCodeName = Me.txtjobCode.Text
                ' newJobCode holds "id|..."; only the part before the first "|" is parsed as the
                ' job code id. Both ids must parse before anything is updated.
                If Guid.TryParse(Me.newPhaseID.Value, updateParam.NewPhaseID) = True AndAlso Guid.TryParse(Me.newJobCode.Value.Split("|")(0), updateParam.NewJobCodeID) = True Then
                    Time_Expense.gf_Update(Me, Time_Expense.UpdateType.BOTHPHJB, updateParam, whereClauseStr, False)
                End If
            ElseIf chose = "1" Then
                If Guid.TryParse(Me.newPhaseID.Value, updateParam.NewPhaseID) = True Then
                    updateParam.NewPhaseName = Me.txtPhase.Text
                    Time_Expense.gf_Update(Me, Time_Expense.UpdateType.PHASE, updateParam, whereClauseStr, False)
                End If

            ElseIf chose = "2" Then
                updateParam.NewJobCodeName = Me.txtjobCode.Text
                If Guid.TryParse(Me.newJobCode.Value.Split("|")(0), updateParam.NewJobCodeID) = True Then
                    Time_Expense.gf_Update(Me, Time_Expense.UpdateType.JOBCODE, updateParam, whereClauseStr, False)
                End If
            End If
            If chose = "0" OrElse chose = "1" OrElse chose = "2" Then
                BindUpdatedSlips()
            End If
        Catch ex As Exception
            Me.ClientScript.RegisterStartupScript(Me.Page.GetType(), "updateerror", "<script>alert('The selected slip(s) could not be updated.');</script>")

        End Try
    End Sub
    Protected Sub btnUpdateProject_Click(sender As Object, e As EventArgs) Handles btnUpdateProject.Click
        Try
            ' The update runs only when a project is picked and it differs from the current one in
            ' hdnProjectID.
            If Not String.IsNullOrEmpty(Me.ddlProject.SelectedValue) AndAlso Me.hdnProjectID.Value <> Me.ddlProject.SelectedValue Then
                Dim updateParam As New Time_Expense.UpdateParamValue()
                updateParam.NewProjectID = Guid.Parse(Me.ddlProject.SelectedValue)
                Time_Expense.gf_Update(Me, Time_Expense.UpdateType.PROJECT, updateParam, "", False)
                BindUpdatedSlips()
            End If
        Catch ex As Exception
            Me.ClientScript.RegisterStartupScript(Me.Page.GetType(), "updateerror", "<script>alert('The selected slip(s) could not be updated.');</script>")

        End Try
    End Sub
    Private Sub lnkUpdte_Click(sender As Object, e As EventArgs) Handles lnkApprove.Click, lnkNonReimb.Click, lnkReimb.Click, lnkBillRate.Click, lnkCostRate.Click, lnkChrgStatus.Click, lnkEmpReimb.Click, lnkEmpNonReimb.Click, lnkEmpPaidOut.Click, lnkEmpNotPaidOut.Click, lnkApplyMarkUP.Click, lnkRemoveMarkUp.Click, lnkUnBill.Click, lnkUnApprove.Click
        Try
            Dim lnkBtn As LinkButton = sender
            Dim whereClauseStr As String = ""
            Dim updateType As Time_Expense.UpdateType
            Dim updateParam As New Time_Expense.UpdateParamValue
            Dim isUpdate As Boolean = False
            whereClauseStr = " (upper(completion_image)  like '%COMPLETE%' or upper(completion_image)  like '%APPROVED%' or upper(completion_image)  like '%HOLD%'  EMP_RMB_PAIDOUT )  "
            Select Case lnkBtn.ID
                Case "lnkUnBill"
                    updateType = Time_Expense.UpdateType.UNBILL
                    whereClauseStr = " upper(completion_image) like '%BILLED%'"
                Case "lnkApprove"
                    updateType = Time_Expense.UpdateType.APPROVE
                    whereClauseStr = " (upper(completion_image) like '%SLIP_COMPLETE%' or upper(completion_image)  like '%SLIP_NOCHARGE%') "
                Case "lnkUnApprove"
                    updateType = Time_Expense.UpdateType.UNAPPROVE
                    whereClauseStr = " upper(completion_image) like '%SLIP_APPROVED%'"
                Case "lnkBillRate"
                    updateType = Time_Expense.UpdateType.BILLRATE
                Case "lnkChrgStatus"
                    updateType = Time_Expense.UpdateType.CHARGESTATUS
                Case "lnkReimb"
                    updateType = Time_Expense.UpdateType.REIMBURSABLE
                    ' For reimbursable flags, approved is swapped for no-charge in the base
                    ' condition. The result is "Update ... Where slip_type_id=2 and (...
                    ' '%COMPLETE%' or ... '%SLIP_NOCHARGE%' or ... '%HOLD%' )".
                    whereClauseStr = whereClauseStr.Replace("%APPROVED%", "%SLIP_NOCHARGE%")

                    whereClauseStr = "Update Time_Expense set flag_reimbursable=0 Where slip_type_id=2 and " & whereClauseStr
                    isUpdate = True
                Case "lnkNonReimb"
                    updateType = Time_Expense.UpdateType.NONREIMBURSABLE
                    whereClauseStr = whereClauseStr.Replace("%APPROVED%", "%SLIP_NOCHARGE%")
                    whereClauseStr = "Update Time_Expense set flag_reimbursable=1 Where slip_type_id=2 and " & whereClauseStr
                    isUpdate = True
                Case "lnkEmpReimb"
                    updateType = Time_Expense.UpdateType.EMP_REIMBURSABLE
                    whereClauseStr = whereClauseStr.Replace("EMP_RMB_PAIDOUT", "or upper(completion_image)  like '%BILLED%'   or upper(completion_image)  like '%DRAFT%'  or upper(completion_image)  like '%SLIP_NOCHARGE%' ")
                    whereClauseStr = "Update Time_Expense set flag_employee_reimbursable=1 Where slip_type_id=2 and " & whereClauseStr
                    isUpdate = True
                Case "lnkEmpNonReimb"
                    updateType = Time_Expense.UpdateType.EMP_NONRREIMBURSABLE
                    whereClauseStr = whereClauseStr.Replace("EMP_RMB_PAIDOUT", "or upper(completion_image)  like '%BILLED%'   or upper(completion_image)  like '%DRAFT%'  or upper(completion_image)  like '%SLIP_NOCHARGE%' ")
                    whereClauseStr = "Update Time_Expense set flag_employee_reimbursable=0 Where slip_type_id=2 and " & whereClauseStr
                    isUpdate = True
                Case "lnkEmpPaidOut"
                    updateType = Time_Expense.UpdateType.EMP_PAIDOUT
                    whereClauseStr = whereClauseStr.Replace("EMP_RMB_PAIDOUT", "or upper(completion_image)  like '%BILLED%'   or upper(completion_image)  like '%DRAFT%'  or upper(completion_image)  like '%SLIP_NOCHARGE%' ")
                    ' Paid out is set only on expense slips already marked employee reimbursable.
                    whereClauseStr = "Update Time_Expense set flag_employee_paid_out=1 Where slip_type_id=2  and flag_employee_reimbursable=1 and " & whereClauseStr
                    isUpdate = True
                Case "lnkEmpNotPaidOut"
                    updateType = Time_Expense.UpdateType.EMP_NOTPAIDOUT
                    whereClauseStr = whereClauseStr.Replace("EMP_RMB_PAIDOUT", "or upper(completion_image)  like '%BILLED%'   or upper(completion_image)  like '%DRAFT%'  or upper(completion_image)  like '%SLIP_NOCHARGE%' ")
                    whereClauseStr = "Update Time_Expense set flag_employee_paid_out=0 Where slip_type_id=2 and " & whereClauseStr
                    isUpdate = True
                Case "lnkApplyMarkUP"
                    updateType = Time_Expense.UpdateType.APPLYMARKUP
                    updateType = Time_Expense.UpdateType.EMP_NOTPAIDOUT
                    whereClauseStr = whereClauseStr.Replace("%APPROVED%", "%SLIP_NOCHARGE%")
                    whereClauseStr = "Update Time_Expense set flag_markup=1 Where slip_type_id=2 and " & whereClauseStr
                    isUpdate = True
                Case "lnkRemoveMarkUp"
                    updateType = Time_Expense.UpdateType.REMOVEMARKUP
                    updateType = Time_Expense.UpdateType.EMP_NOTPAIDOUT
                    whereClauseStr = whereClauseStr.Replace("%APPROVED%", "%SLIP_NOCHARGE%")
                    whereClauseStr = "Update Time_Expense set flag_markup=0 Where slip_type_id=2 and " & whereClauseStr
                    isUpdate = True

            End Select
            ' Cases that did not replace the token drop it here, leaving the plain complete,
            ' approved or hold condition.
            whereClauseStr = whereClauseStr.Replace("EMP_RMB_PAIDOUT", "")
            Time_Expense.gf_Update(Me, updateType, updateParam, whereClauseStr, isUpdate)
            BindUpdatedSlips()
        Catch ex As Exception
            Me.ClientScript.RegisterStartupScript(Me.Page.GetType(), "updateerror", "<script>alert('The selected slip(s) could not be updated.');</script>")

        End Try
    End Sub


    Private Sub btnDeleteAll_Click(sender As Object, e As EventArgs) Handles btnDeleteAll.Click
        Try
            Dim ssql As String
            ' SLISPIDLIST is the quoted id list of the last bound rows, set by lf_SetGlobalTEInfo.
            Dim tSlipList As String = Session("SLISPIDLIST").ToString()
            Dim dtSlip As DataTable
            ' Only slips in complete, hold or no-charge state are deleted. Without delete_all,
            ' only the user's own slips are deleted.
            ssql = "Delete FROM time_expense WHERE time_expense_id in(" + tSlipList + ") and (upper(completion_image)  like '%COMPLETE%' or upper(completion_image)  like '%HOLD%' OR upper(completion_image)  like '%NOCHARGE%') "
            If Security.gf_GetOneSecurity(Security.SecModules.TimeExpense, "delete_all") <> True Then
                ssql = "Delete FROM time_expense WHERE time_expense_id in(" + tSlipList + ") and (upper(completion_image)  like '%COMPLETE%' or upper(completion_image)  like '%HOLD%' OR upper(completion_image)  like '%NOCHARGE%') and user_id='" + Session("gs_user_id").ToString + "' "
            End If
            gf_ExecuteQuery(Session("cnGlobal"), ssql)
            ' The same ids are queried again, so the grid shows only the slips that could not be
            ' deleted. When none remain, the page view is saved as "Time".
            dtSlip = TypeHelper.gf_GetDataTable(gs_SQL + " Time_Expense " & gs_JoinSQL & " where Time_expense_id in(" & tSlipList & ")")
            If dtSlip Is Nothing OrElse dtSlip.Rows.Count = 0 Then
                AOCulture.gf_SaveUserPageView(Me, Security.SecModules.TimeExpense, "Time", "")
            End If
            gridTE.DataSource = dtSlip
            gridTE.DataBind()
            Session("TESource") = dtSlip
            lf_SetGlobalTEInfo(dtSlip)
        Catch ex As Exception

        End Try
    End Sub
    Private Sub btnDelete_Click(sender As Object, e As EventArgs) Handles btnDelete.Click
        Try
            Dim tSlip As String = teselectedid.Value
            Dim gu As New Guid
            ' The id must parse as a Guid before it is placed in the statement. Unlike delete-all,
            ' slips on hold are not deleted here.
            If Guid.TryParse(tSlip, gu) Then
                Dim ssql As String = "Delete FROM time_expense WHERE time_expense_id ='" + tSlip + "' and (upper(completion_image)  like '%COMPLETE%' OR upper(completion_image)  like '%NOCHARGE%')"
                If Security.gf_GetOneSecurity(Security.SecModules.TimeExpense, "delete_all") <> True Then
                    ssql += " and user_id='" + Session("gs_user_id").ToString + "'"
                End If
                gf_ExecuteQuery(Session("cnGlobal"), ssql)
                ' BindGrid with defaults re-runs the normal source choice. If Session("slipsid")
                ' still lists the deleted id, the row simply drops out.
                BindGrid()
            End If

        Catch ex As Exception

        End Try
    End Sub
    Private Sub cmdFind_Click(sender As Object, e As ImageClickEventArgs) Handles cmdFind.Click
        ' Quick find searches gs_SQL's columns for the text in txtFind.
        BindGrid(False, False, True)
    End Sub
    Private Sub fp_SetGridTotalRecords()
        Try
            Dim sTotal As Single
            ' The total is 0 when the grid has no data source. Otherwise the row count stored by
            ' BindGrid is converted from the hidden field's text.
            If Not gridTE.DataSource Is Nothing Then
                sTotal = hndslipCount.Value
            End If
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "Tot", "gf_SetGridTotalRecords('gridTE', " & sTotal & ", 25)", True)
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Restores the sort saved by fp_Sort for this user. The last "|" segment becomes OrderBy only
    ''' if lf_IsGridSortOrder accepts it. The first two segments restore the column index and its
    ''' header class. An empty or rejected setting falls back to "project_number ASC".
    ''' </summary>
    Private Sub fp_getGridSortOrder()
        Try
            Dim tSQL As String = ""
            Dim sOrder As String
            Dim sImage As String
            Dim i As Integer
            sOrder = "TEListSortOrder|" + Session("gs_user_Id")
            sImage = gf_GetSettings(tSQL, sOrder, "", "String")
            If sImage = "" Then
                Me.ViewState("OrderBy") = "project_number ASC"
            Else
                Dim tOrderBy As String = sImage.Split("|")(sImage.Split("|").Length - 1)
                If lf_IsGridSortOrder(tOrderBy) Then
                    Me.ViewState("OrderBy") = tOrderBy
                    ' A non-numeric first segment, or an index outside gridTE.Columns, throws. The
                    ' exception is caught after OrderBy has already been set.
                    i = sImage.Split("|")(0)
                    gridTE.Columns(i).HeaderStyle.CssClass = sImage.Split("|")(1)
                Else
                    Me.ViewState("OrderBy") = "project_number ASC"
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Sort text is accepted only when it exactly matches, case-sensitively, a non-empty
    ''' SortExpression of a grid column.
    ''' </summary>
    Private Function lf_IsGridSortExpression(ByVal sortExpression As String) As Boolean
        If String.IsNullOrEmpty(sortExpression) Then Return False
        For li As Integer = 0 To gridTE.Columns.Count - 1
            If Not String.IsNullOrEmpty(gridTE.Columns(li).SortExpression) AndAlso gridTE.Columns(li).SortExpression = sortExpression Then
                Return True
            End If
        Next
        Return False
    End Function
    Private Function lf_IsGridSortOrder(ByVal orderBy As String) As Boolean
        If String.IsNullOrEmpty(orderBy) Then Return False
        Dim tOrder As String = orderBy.Trim
        ' A trailing " ASC" or " DESC" in any letter case is removed before the column check. For
        ' example, "slip_date desc" checks "slip_date". Text with no direction is checked as a
        ' whole.
        For Each tDirection As String In New String() {" ASC", " DESC"}
            If tOrder.EndsWith(tDirection, StringComparison.OrdinalIgnoreCase) Then
                Return lf_IsGridSortExpression(tOrder.Substring(0, tOrder.Length - tDirection.Length))
            End If
        Next
        Return lf_IsGridSortExpression(tOrder)
    End Function
    ''' <summary>Where PrintReport shows the report (its formula-count argument).</summary>
    Private Enum ReportOutput As Short
        Screen = 0
    End Enum
    ''' <summary>
    ''' Keeps the listed slips for the list actions (Session("SLISPIDLIST"): quoted ids, as
    ''' Time_Expense.gf_Update reads them) and their totals for the boxes below the list: time hours,
    ''' time amount and expense amount.
    ''' </summary>
    Private Sub lf_SetGlobalTEInfo(ByVal slips As DataTable)
        ' An empty or missing table stores the quoted Guid.Empty as the id list and returns before
        ' the sums. The totals then keep their previous state.
        If slips Is Nothing OrElse slips.Rows.Count = 0 Then
            Session("SLISPIDLIST") = "'" & Guid.Empty.ToString & "'"
            Exit Sub
        End If
        ' The list has the form "'id1','id2'", ready to drop into an SQL IN (...) clause.
        Session("SLISPIDLIST") = String.Join(",", slips.AsEnumerable().Select(Function(r) "'" & r("time_expense_id").ToString & "'").ToArray())
        ' DBNull amounts count as 0, so a slip with no hours or total does not stop the sum.
        Dim amount = Function(r As DataRow, column As String) If(IsDBNull(r(column)), 0D, CDec(r(column)))
        ' Rows are split on the text "Time" or "Expense" produced by the SQL CASE, not on the
        ' numeric type, so the table must come from one of this page's queries.
        Dim times = slips.AsEnumerable().Where(Function(r) r("slip_type_id").ToString = "Time")
        time_agg_time_hours = times.Sum(Function(r) amount(r, "hours"))
        time_agg_time_total = times.Sum(Function(r) amount(r, "total"))
        time_agg_exp_total = slips.AsEnumerable().Where(Function(r) r("slip_type_id").ToString = "Expense").Sum(Function(r) amount(r, "total"))
    End Sub
    Private Sub lnkPrintTElist_Click(sender As Object, e As EventArgs) Handles lnkPrintTElist.Click
        Try
            Dim reportName As String
            Dim selectText As String
            Dim tEObjectNamesInReport() As String
            Dim tUserDefineColumnsInReport() As String
            Dim selectFormulas As String
            Dim _blnGroupPage As Boolean
            Dim workbookZipPath As String = ""

            reportName = "Time Expense List"
            ' The report selection uses the id list in Session("slipsNavigationID"), not the
            ' grid's own list.
            selectText = "TEID IN (" & Session("slipsNavigationID") & ")"
            Dim reportSesionName As String = "ReportDocument_" & reportName
            ' The report opens in a new window only when PrintReport returns an empty string and
            ' the report document is present in session under its name.
            If report.PrintReport(reportName, ReportOutput.Screen, selectFormulas, Nothing, tEObjectNamesInReport, tUserDefineColumnsInReport, _blnGroupPage, selectText, workbookZipPath) = String.Empty Then
                If Session(reportSesionName) IsNot Nothing Then
                    Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "MyWin", "<script language=Javascript>window.open('../Main/ReportCenter.aspx?LoadApp=CONTEXTREPORT&SessionName=" & Server.UrlEncode(reportSesionName) & "','_Blank','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');</script>")
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

End Class
