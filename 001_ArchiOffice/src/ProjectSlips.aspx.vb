' Shows time and expense slip summaries for the project whose id is in Session("pid"): hours and
' totals per team member, expense totals per account code, and a phase tree comparing budget with
' actual figures. On the first load, three bind methods build SQL strings, run them on the session
' connection and bind the results. bindGridHours fills PhaseTable, rolls child values up into
' their parents and binds only the root phases. The row-bound handlers then fill each nested grid
' from the same PhaseTable through ff_GridSource, so they only work in a request where
' bindGridHours has already run. Selecting a row stores its id in a hidden field and runs
' RefreshbottomGrid() on the client, and value labels are hidden when the view_values right comes
' back as "0".
Imports System.Data
Imports System.Data.SqlClient
Imports ArchiOffice.mdlGlobalProcs
Imports ArchiOffice.mdlGlobalDeclarations
Imports LorleNia.mdlData
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Partial Public Class ProjectSlips
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Phase rows for the current request, shared by bindGridHours, ff_GridSource and the row-bound
    ''' handlers. It is a page field, so it starts empty on every request until bindGridHours loads
    ''' it.
    ''' </summary>
    Private PhaseTable As New DataTable

    ''' <summary>
    ''' When Session("ID") does not match the current session id, the timeout message is written and
    ''' Response.End stops the request, so none of the binding below runs.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        'Check for open session
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        ' These hidden fields are registered on every request, postbacks included.
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        Try
            ' The grids are bound only on the first load; on later postbacks the paging and
            ' selection handlers rebind what they need.
            If Not IsPostBack Then
                bindGridEmployee()
                bindGridHours()
                bindGridExpense()
                AOCulture.gf_AddDateFormatAndCurrencyInfo(Me)
                ' Clears any member name left from an earlier visit.
                ' gridEmployee_SelectedIndexChanged and lnkclearfilterleft_Click set it again.
                Session("EmpName") = Nothing
                AOCulture.gf_SaveUserPageView(Me, LorleNia.Security.SecModules.Projects, "ProjectSlips", CType(Session("pid"), String))
            End If
            ' Currency info is added on every request, while the date format info above is added
            ' only on the first load.
            AOCulture.gf_AddSystemCurrencyInfo(Me)
            ' hdnviewslipvalue is only ever set to "false" here. When the right is granted, it
            ' keeps the value it has in the markup.
            If LorleNia.Security.gf_GetOneSecurity(LorleNia.Security.SecModules.TimeExpense, "view_values") = False Then
                hdnviewslipvalue.Value = "false"
            End If
        Catch eh As Exception
            Throw
        End Try
    End Sub

    Protected Sub bindGridEmployee()
        Try
            Dim pid As String
            ' Single quotes are doubled because pid goes inside a quoted SQL literal, so O'x
            ' becomes O''x.
            pid = Session("pid").ToString().Replace("'", "''")
            ' The inner query takes this project's slips and counts hours and total as 0 when
            ' completion_image contains "incomplete". It matches them to members by user and
            ' project, keeps slip_type_id 1 and sums per project_member_id. The left join keeps
            ' members with no slips, COALESCE turns their null sums into 0, and the outer GROUP BY
            ' user_id uses MAX to pick one name and sort order per user. Members are listed with
            ' the highest sort_order first.
            Dim sql As String
            '-- added the sort_order to get the user in order
            sql = "SELECT MAX(PM.sort_order) AS sort_order, " & _
                    "PM.user_id, MAX(U.clc_user_name) As clc_user_name, " & _
                    "COALESCE(SUM(T.hours),0) AS hours, " & _
                    "COALESCE(SUM(T.total),0) AS total FROM project_member PM " & _
                    "INNER JOIN user_table u ON PM.user_id = u.user_id " & _
                    "LEFT JOIN (SELECT project_member_id, SUM(hours) As hours, " & _
                    "SUM(total) As total FROM project_member PM LEFT JOIN " & _
                    "(SELECT CASE WHEN completion_image NOT LIKE '%incomplete%' " & _
                    "THEN hours ELSE 0 END AS  hours, user_id," & _
                    "slip_type_id, project_id,CASE WHEN completion_image NOT LIKE " & _
                    "'%incomplete%' THEN total ELSE 0 END AS total FROM Time_Expense " & _
                    " WHERE project_id='" & pid & "') " & _
                    " TE ON PM.user_id = TE.user_id AND te.project_id = pm.project_id " & _
                    "WHERE te.slip_type_id = 1 GROUP BY PM.project_member_id) t " & _
                    "ON PM.project_member_id = t.project_member_id WHERE PM.project_id='" & pid & "' GROUP BY PM.user_id ORDER BY sort_order DESC"

            ' If anything in this method throws, the empty Catch below absorbs it and the grid is
            ' left unbound.
            gridEmployee.DataSource = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), sql)
            gridEmployee.DataBind()

        Catch ex As Exception
        End Try
    End Sub

    Protected Sub bindGridExpense()
        Try
            Dim pid As String
            pid = Session("pid").ToString().Replace("'", "''")
            Dim sql As String

            ' Only expense slips (slip_type_id 2) with ol_client_id 1 for this project are
            ' included, and incomplete slips add 0. The left join keeps slips whose account code
            ' has no match, with a null name. Rows are grouped by slip code and account code.
            sql = "SELECT AC.name as clc_slip_code, TE.account_code_id,"
            sql += "COALESCE(SUM(CASE WHEN completion_image NOT LIKE '%incomplete%' THEN TE.hours ELSE 0 END),0) AS hours, COALESCE(SUM(CASE WHEN completion_image NOT LIKE '%incomplete%' THEN TE.total ELSE 0 END),0) AS total"
            sql += " FROM time_expense TE"
            sql += " LEFT OUTER JOIN account_code AC "
            sql += "ON AC.account_code_id = TE.account_code_id"
            sql += " where TE.slip_type_id = 2 AND TE.ol_client_id =1 AND  TE.project_id='" & pid & "' AND TE.slip_type_id = '2' "
            sql += " GROUP BY TE.clc_slip_code, TE.account_code_id,AC.name  ORDER BY TE.clc_slip_code;"

            gridexpense.DataSource = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), sql)
            gridexpense.DataBind()

        Catch ex As Exception
        End Try
    End Sub

    Protected Sub bindGridHours()
        Dim strsql As String

        ' Budget fees come from budget_fees_hourly or budget_fees_fixed, chosen by
        ' flag_hourly_fee. Actual hours count only non-expense slips whose project job code has
        ' flag_cap = 1. Actual fees also need flag_reimbursable to be 0 or null. Expenses add the
        ' totals of every slip_type_id 2 row. The inner join to project_job_code drops slips with
        ' no matching job code. Variances subtract actuals, with a null actual counted as 0, so a
        ' phase with budget 40 and no slips shows 40.
        Try

            '07/09/10 updated the query to return the summation of the expenses
            ' This is to replace the clc_actual_hours to return only the billable hours. 
            ' 02/12/10 added the TE.clc_expenses in the select of the query and removed from the subuery 
            ' 11/29/10 Updated the query to only pull the billable hours ( (slip_type_id <> 2 AND flag_reimbursable = 0) or (slip_type_id= 2 AND flag_reimbursable = 1)) the variance hours and fees remain the same. 
            ' 10/10/11 Updated the query to handle the cap. 
            strsql = "SELECT project_phase_id, phase_name, budget_hours AS clc_budget_hours, " & _
                "CASE WHEN flag_hourly_fee = 1 THEN budget_fees_hourly ELSE  budget_fees_fixed " & _
                "END As clc_budget_fees_total, TE.clc_expenses, TE.clc_actual_hours, " & _
                "TE.clc_actual_fees_total, parent_id, node_has_children, " & _
                "budget_hours - IsNull(TE.clc_actual_hours, 0) AS clc_variance_hours, " & _
                "CASE WHEN flag_hourly_fee = 1 THEN budget_fees_hourly - IsNull(TE.clc_actual_fees_total,0) " & _
                "ELSE IsNull(budget_fees_fixed,0) - IsNull(TE.clc_actual_fees_total,0) END AS clc_variance_fees_total " & _
                "FROM project_phase PP LEFT JOIN" & _
                " (SELECT phase_id, SUM(TimeHrs) AS clc_actual_hours, " & _
                "SUM(TimeTot) As clc_actual_fees_total,SUM(ExpenseTot) As clc_expenses" & _
                " FROM (SELECT phase_id, CASE WHEN slip_type_id <> 2 AND PJC.flag_cap = 1 THEN hours " & _
                "ELSE 0 END As TimeHrs, CASE WHEN slip_type_id = 2 THEN total ELSE 0 END As ExpenseTot, " & _
                "CASE WHEN slip_type_id <> 2  THEN CASE WHEN " & _
                " ISNULL(flag_reimbursable, 0) = 0 AND PJC.flag_cap = 1" & _
                " THEN total ELSE 0 END ELSE 0 END As TimeTot FROM " & _
                "(SELECT hours,phase_id,slip_type_id,flag_reimbursable,total,job_code_id FROM Time_Expense " & _
                " WHERE Project_ID='" & Session("pid").ToString.Replace("'", "''") & "') " & _
                " TE INNER JOIN project_job_code PJC ON TE.job_code_id = PJC.project_job_code_id)time_expense " & _
                "GROUP BY phase_id) TE ON TE.phase_id = PP.project_phase_id" & _
                " where project_id= '" & Session("pid").ToString.Replace("'", "''") & "' ORDER BY PP.sort_order, node_level DESC;"

            ' Loaded in query order: by sort_order first, then node_level descending.
            PhaseTable = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), strsql)

            'Update values of parent nodes
            For Each row As DataRow In PhaseTable.Rows
                ' Each parent's values are replaced by the sum of its direct children, and its own
                ' budget is ignored; children of 10 and 15 budget hours give the parent 25.
                ' Compute reads the children's current values, so a parent includes rolled-up
                ' grandchildren only if those child rows came earlier in this loop. SUM skips
                ' nulls, and when every child value is null the parent gets a null.
                If row("node_has_children").ToString() = "1" Then
                    row("clc_budget_hours") = PhaseTable.Compute("SUM(clc_budget_hours)", "parent_id='" & row("project_phase_id").ToString() & "'")
                    row("clc_budget_fees_total") = PhaseTable.Compute("SUM(clc_budget_fees_total)", "parent_id='" & row("project_phase_id").ToString() & "'")
                    row("clc_expenses") = PhaseTable.Compute("SUM(clc_expenses)", "parent_id='" & row("project_phase_id").ToString() & "'")
                    row("clc_actual_hours") = PhaseTable.Compute("SUM(clc_actual_hours)", "parent_id='" & row("project_phase_id").ToString() & "'")
                    row("clc_actual_fees_total") = PhaseTable.Compute("SUM(clc_actual_fees_total)", "parent_id='" & row("project_phase_id").ToString() & "'")
                    row("clc_variance_hours") = PhaseTable.Compute("SUM(clc_variance_hours)", "parent_id='" & row("project_phase_id").ToString() & "'")
                    row("clc_variance_fees_total") = PhaseTable.Compute("SUM(clc_variance_fees_total)", "parent_id='" & row("project_phase_id").ToString() & "'")
                End If
            Next
            'bind the main grid
            If (Not PhaseTable Is Nothing) Then
                ' Only root phases go to the two top-level grids, and both grids get the same
                ' rows. Deeper levels are bound row by row in the RowDataBound handlers.
                gridHours.DataSource = ff_GridSource("parent_id IS NULL")
                gridHours.DataBind()
                gridphaseexpense.DataSource = ff_GridSource("parent_id IS NULL")
                gridphaseexpense.DataBind()
            End If
            Dim rest As String
            ' The approval flag is read as a single value, not as a table.
            rest = "select flag_slip_approval from project Where project_id= '" & Session("pid").ToString.Replace("'", "''") & "';"
            rest = gf_ExecuteQueryScalar(rest, HttpContext.Current.Session("cnGlobal")) 'Need to use this method not execute query based methods like others.
            ' An empty result or "0" leaves the box unchecked; any other value, such as "1",
            ' checks it.
            If rest = "" Or rest = "0" Then
                chkSlipRequireApproval.Checked = False
            Else
                chkSlipRequireApproval.Checked = True
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns a new table with PhaseTable's columns, holding copies of the rows that match
    ''' pFilter. The callers pass either "parent_id IS NULL" for roots or parent_id = 'id' for one
    ''' node's children.
    ''' </summary>
    Private Function ff_GridSource(ByVal pFilter As String) As DataTable
        Dim rows As DataRow()
        Dim GridTable As New DataTable

        ' Clone copies only the schema, so ImportRow below can add rows with the same columns.
        GridTable = PhaseTable.Clone

        rows = PhaseTable.Select(pFilter)

        For Each row As DataRow In rows
            GridTable.ImportRow(row)
        Next

        Return GridTable
    End Function

    Protected Sub ProjectPhaseGrdN_RowBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs)
        'Expand collapse sub proj
        If e.Item.ItemType = ListItemType.Header Or e.Item.ItemType = ListItemType.Footer Then
            Exit Sub
        End If
        Dim item As DataGridItem = e.Item
        If item Is Nothing Then
            Exit Sub
        End If

        Dim strgridid As String
        Dim strLastDigitCntr As String

        strgridid = CType(sender, DataGrid).ID
        ' Works out the nested grid's id by taking the last character of this grid's id, adding 1,
        ' and replacing that character everywhere in the id. For example, grid1 becomes grid2. An
        ' id like grid11 becomes grid22, and a last character that is not a digit makes the
        ' addition throw.
        strLastDigitCntr = strgridid.Substring(strgridid.Length - 1, 1)
        strgridid = strgridid.Replace(strLastDigitCntr, strLastDigitCntr + 1)

        Dim hasChild As String
        ' This DataGrid version reads the has-children flag from the text of cell 3, not from the
        ' data item. Appending "" keeps a null from failing the comparison.
        hasChild = item.Cells(3).Text.Trim & ""
        If hasChild = "1" Then
            Dim strTable As String
            Dim ctrImg As DataGrid
            ctrImg = CType(item.FindControl(strgridid), DataGrid)
            ' Selects the direct children of this row's phase from PhaseTable.
            strTable = "parent_id = '" & item.DataItem("project_phase_id").ToString() & "'"
            ctrImg.DataSource = ff_GridSource(strTable)
            ctrImg.DataBind()
        End If
    End Sub

    ''' <summary>
    ''' Binds a nested level of the phase expense tree, using the same id-increment rule as the
    ''' handlers above to find the grid one level down.
    ''' </summary>
    Protected Sub gridphaseexpenseN_RowBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs)
        'Expand collapse sub proj
        If e.Row.DataItem Is Nothing Then
            Exit Sub
        End If

        ' The security result is compared with "0" here and in the other row handlers, but with
        ' False in Page_Load.
        If LorleNia.Security.gf_GetOneSecurity(LorleNia.Security.SecModules.TimeExpense, "view_values") = "0" Then
            CType(e.Row.FindControl("lblHoursTimeBudget"), Label).Style.Add("display", "none")
            CType(e.Row.FindControl("lblHoursTimeActual"), Label).Style.Add("display", "none")
            CType(e.Row.FindControl("lblHoursTimeRem"), Label).Style.Add("display", "none")
        End If

        Dim strgridid As String
        Dim strLastDigitCntr As String

        strgridid = CType(sender, GridView).ID
        strLastDigitCntr = strgridid.Substring(strgridid.Length - 1, 1)
        strgridid = strgridid.Replace(strLastDigitCntr, strLastDigitCntr + 1)


        ' Appending "" turns a DBNull flag into "", so rows without the flag are treated as
        ' leaves.
        If (e.Row.DataItem("node_has_children") & "") = "1" Then
            Dim gridHours As GridView
            Dim sql As String

            gridHours = CType(e.Row.FindControl(strgridid), GridView)
            sql = "parent_id = '" & e.Row.DataItem("project_phase_id").ToString() & "'"
            gridHours.DataSource = ff_GridSource(sql)
            gridHours.DataBind()
        End If
    End Sub

#Region "events"

    Private Sub gridEmployee_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridEmployee.PageIndexChanged
        ' The page index is set before rebinding so the grid shows the new page. The startup
        ' script then refreshes the lower grid on the client.
        gridEmployee.PageIndex = e.NewPageIndex
        bindGridEmployee()
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "go", "RefreshbottomGrid()", True)
    End Sub

    Private Sub gridHours_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridHours.PageIndexChanged
        gridHours.PageIndex = e.NewPageIndex
        ' bindGridHours also rebinds gridphaseexpense and reloads the approval checkbox from the
        ' database.
        bindGridHours()
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "go", "RefreshbottomGrid()", True)
    End Sub

    Protected Sub gridEmployee_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridEmployee.SelectedIndexChanged
        ' The member name is kept in the session, and the user id is read from cell 1 of the
        ' selected row.
        Session("EmpName") = CType(gridEmployee.SelectedRow.FindControl("userName"), LinkButton).Text
        hdnuserid.Value = gridEmployee.SelectedRow.Cells(1).Text
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "go", "RefreshbottomGrid()", True)
    End Sub

    ''' <summary>
    ''' Fills the first nested level (gridphaseexpense1) of the top-level expense tree. Header and
    ''' footer rows have no DataItem and leave through the first check.
    ''' </summary>
    Private Sub gridphaseexpense_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles gridphaseexpense.RowDataBound
        If e.Row.DataItem Is Nothing Then
            Exit Sub
        End If

        If (e.Row.DataItem("node_has_children") & "") = "1" Then
            Dim gridHours As GridView
            Dim sql As String

            ' This level's child grid id is fixed. Deeper levels derive theirs in
            ' gridphaseexpenseN_RowBound.
            gridHours = CType(e.Row.FindControl("gridphaseexpense1"), GridView)
            sql = "parent_id = '" & e.Row.DataItem("project_phase_id").ToString() & "'"
            gridHours.DataSource = ff_GridSource(sql)
            gridHours.DataBind()
        End If

        If e.Row.RowType <> DataControlRowType.DataRow Then Exit Sub
        ' Runs only for data rows, after the child grid has been bound.
        If LorleNia.Security.gf_GetOneSecurity(LorleNia.Security.SecModules.TimeExpense, "view_values") = "0" Then
            CType(e.Row.FindControl("lblTETotal"), Label).Style.Add("display", "none")
        End If
    End Sub

    Private Sub gridphaseexpense_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridphaseexpense.PageIndexChanged
        gridphaseexpense.PageIndex = e.NewPageIndex
        ' This rebinds gridHours too, because both grids come from bindGridHours.
        bindGridHours()
    End Sub

    Protected Sub gridphaseexpense_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles gridphaseexpense.SelectedIndexChanged
        ' The phase id is read from cell 1 of the selected row and passed to the client refresh.
        hdnphaseid.Value = gridphaseexpense.SelectedRow.Cells(1).Text
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "go", "RefreshbottomGrid()", True)
    End Sub

    Protected Sub gridexpense_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridexpense.PageIndexChanged
        gridexpense.PageIndex = e.NewPageIndex
        bindGridExpense()
    End Sub

    Protected Sub chkSlipRequireApproval_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkSlipRequireApproval.CheckedChanged
        Dim projectid As Guid
        ' Guid.Parse throws if the session value is not a GUID string.
        projectid = Guid.Parse(Session("pid"))
        Dim update_project As New Project
        update_project.project_id = projectid
        ' In VB, CInt(True) is -1, so Abs turns a checked box into 1; an unchecked box gives 0.
        update_project.flag_slip_approval = Math.Abs(CInt(chkSlipRequireApproval.Checked))
        update_project.Update_project(projectid, False)
        ' The confirmation script is registered under ContactEdit's type with the key "Alert
        ' Message".
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ArchiOffice.ContactEdit), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Slip updated successfully.','TOP'); </script>")


    End Sub

    Private Sub gridexpense_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles gridexpense.RowDataBound
        If e.Row.RowType <> DataControlRowType.DataRow Then Exit Sub
        If LorleNia.Security.gf_GetOneSecurity(LorleNia.Security.SecModules.TimeExpense, "view_values") = "0" Then
            CType(e.Row.FindControl("lblEmployeeExpenseAmount"), Label).Style.Add("display", "none")
        End If


    End Sub

    Private Sub gridexpense_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles gridexpense.SelectedIndexChanged
        ' gridEmployee selection writes to the same hidden field, so whichever row was selected
        ' last supplies the id.
        hdnuserid.Value = gridexpense.SelectedRow.Cells(1).Text 'Cell 1 holds the id, cell 0 is the row number.
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "go", "RefreshbottomGrid()", True)
    End Sub

    ''' <summary>
    ''' Text no longer than maxLength is returned unchanged.
    ''' </summary>
    Public Function TruncateString(ByVal strText As String, ByVal maxLength As Integer) As String
        If strText.Length > maxLength Then
            ' Keeps maxLength - 3 characters and adds the 4-character " ...", so the result is
            ' one character longer than the limit. For example, ("ABCDEFGHIJ", 8) gives "ABCDE
            ' ...". A limit below 3 makes Substring throw.
            Return strText.Substring(0, maxLength - 3) + " ..."
        Else
            Return strText
        End If
    End Function

    ''' <summary>
    ''' Hides the time amount label for data rows when the user lacks the view_values right.
    ''' </summary>
    Protected Sub gridEmployee_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles gridEmployee.RowDataBound
        If e.Row.RowType <> DataControlRowType.DataRow Then Exit Sub
        If LorleNia.Security.gf_GetOneSecurity(LorleNia.Security.SecModules.TimeExpense, "view_values") = "0" Then
            CType(e.Row.FindControl("lblEmployeeTimeAmount"), Label).Style.Add("display", "none")
        End If
    End Sub

    ''' <summary>
    ''' The RowType check comes first, so header and footer rows never reach the DataItem access
    ''' below.
    ''' </summary>
    Protected Sub gridHours_RowDataBound(sender As Object, e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles gridHours.RowDataBound
        If e.Row.RowType <> DataControlRowType.DataRow Then Exit Sub
        If LorleNia.Security.gf_GetOneSecurity(LorleNia.Security.SecModules.TimeExpense, "view_values") = "0" Then
            CType(e.Row.FindControl("lblHoursTimeBudget"), Label).Style.Add("display", "none")
            CType(e.Row.FindControl("lblHoursTimeActual"), Label).Style.Add("display", "none")
            CType(e.Row.FindControl("lblHoursTimeRem"), Label).Style.Add("display", "none")
        End If
        If ((e.Row.DataItem("node_has_children") & "") = "1") Then
            Dim gridHours As GridView
            Dim sql As String

            ' Binds the first nested hours level. Deeper levels are handled by
            ' gridHoursN_RowBound.
            gridHours = CType(e.Row.FindControl("gridHours1"), GridView)
            sql = "parent_id = '" & e.Row.DataItem("project_phase_id").ToString() & "'"
            gridHours.DataSource = ff_GridSource(sql)
            gridHours.DataBind()
        End If
    End Sub

    Private Sub Page_PreRender(sender As Object, e As System.EventArgs) Handles Me.PreRender
        ' Built on every request from the current session values. The project id and name are
        ' URL-encoded before they go into the query string.
        Dim slipUrl As String = "../TimeExpense/TimeAndExpense.aspx" & "?Page=Time&destinationpage=TEDetail&ProjectId=" & HttpUtility.UrlEncode(Convert.ToString(Session("pid"))) & "&slipType=TESLIP" & "&pName=" & HttpUtility.UrlEncode(Convert.ToString(Session("pname")))
        ' The whole URL is also JavaScript-encoded so it fits inside the single-quoted string.
        ' Returning false stops the link from posting back, so only the parent window navigates.
        lnknew.Attributes.Add("onclick", "javascript:parent.window.location = '" & HttpUtility.JavaScriptStringEncode(slipUrl) & "'; return false;")
    End Sub

    ''' <summary>
    ''' Binds nested hours levels below the first one and finds each child grid by incrementing the
    ''' last character of this grid's id.
    ''' </summary>
    Protected Sub gridHoursN_RowBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs)
        'Expand collapse sub proj
        If e.Row.DataItem Is Nothing Then
            Exit Sub
        End If

        If LorleNia.Security.gf_GetOneSecurity(LorleNia.Security.SecModules.TimeExpense, "view_values") = "0" Then
            CType(e.Row.FindControl("lblHoursTimeBudget"), Label).Style.Add("display", "none")
            CType(e.Row.FindControl("lblHoursTimeActual"), Label).Style.Add("display", "none")
            CType(e.Row.FindControl("lblHoursTimeRem"), Label).Style.Add("display", "none")
        End If

        Dim strgridid As String
        Dim strLastDigitCntr As String

        strgridid = CType(sender, GridView).ID
        strLastDigitCntr = strgridid.Substring(strgridid.Length - 1, 1)
        strgridid = strgridid.Replace(strLastDigitCntr, strLastDigitCntr + 1)


        ' Leaf phases skip this block, so their child grid stays unbound.
        If (e.Row.DataItem("node_has_children") & "") = "1" Then
            Dim gridHours As GridView
            Dim sql As String

            gridHours = CType(e.Row.FindControl(strgridid), GridView)
            sql = "parent_id = '" & e.Row.DataItem("project_phase_id").ToString() & "'"
            gridHours.DataSource = ff_GridSource(sql)
            gridHours.DataBind()
        End If
    End Sub

    Private Sub lnkclearfilterleft_Click(sender As Object, e As System.EventArgs) Handles lnkclearfilterleft.Click
        ' Sets the member filter back to every member and runs clearFilters('FL') on the client
        ' once the page loads.
        Session("EmpName") = "All Team Members"
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "ClearLeftFilters", "javascript:clearFilters('FL');", True)
    End Sub

#End Region

End Class
