' Builds a project performance page: header details, two nested grids of rolled-up hours and money
' (project phases, and job codes with Flag_Cap = 0), grid totals, and a profit figure on an
' accrued or cash basis. Page_Load checks the session and, on the first request only, fills the
' header, binds the phase grid, binds the job-code grid, then runs the profit calculation. Each
' grid binder loads a flat table into a page field, writes parent totals into it, and binds only
' the root rows. The RowDataBound handlers then bind each child grid from the same field through
' ff_GridSource, so the field must be filled before DataBind. Every query goes through
' ff_GetProjectTable, which takes its connection and the @pid value from session state.
Imports HTMLText = System.Web.HTTPUtility
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Configuration.ConfigurationManager
Public Class ProjectPerformance
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Flat phase rows for the current project, set by fp_BindBasicQVGrid and read by ff_GridSource
    ''' while nested grids bind; it starts empty on each request and is filled only on the first
    ''' load.
    ''' </summary>
    Private dtBasic As New DataTable
    ''' <summary>
    ''' Flat job-code rows, filled by fp_BindAddlQVGrid and used by ff_GridSource in the same way as
    ''' dtBasic.
    ''' </summary>
    Private dtAddl As New DataTable

#Region " Page Load "

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' A session whose stored ID differs from the current one gets the expiry message, and
        ' Response.End stops the rest of the request.
        If Session("ID") <> Session.SessionID Then

            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()

        End If

        hdnAOMode.Value = Session("Mode")

        'if you need to set hiddenfields from codebehind.  put code like this anwhere in the codebehind:
        JS.RegisterHiddenField("hdnFlavor", gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        ' Radio postbacks go through radioAccured_CheckedChanged, so this block runs only on the
        ' first request.
        If Not Page.IsPostBack Then

            ' With no stored choice the page defaults to the accrued basis; the session value
            ' restores the last choice on later visits.
            If Session("radioAccured") Is Nothing Then
                Session("radioAccured") = 1
            End If
            radioAccured.Checked = (CInt(Session("radioAccured")) = 1)
            radioCash.Checked = Not radioAccured.Checked

            ' refresh runs after the grids because it only fills the profit boxes and does not
            ' depend on the grid tables.
            fp_FillQuickViewData()
            fp_BindBasicQVGrid()
            fp_BindAddlQVGrid()
            refresh()
        End If

    End Sub

#End Region

    Private Sub fp_FillQuickViewData()

       ' The LEFT JOIN keeps a project with no contact; contact_name then comes back null and is
       ' shown as an empty string.
       Dim sSQl As String = "SELECT p.project_number,p.project_name,c.contact_id,c.contact_name FROM project p LEFT JOIN contact c ON p.contact_id=c.contact_id WHERE p.project_id=@pid;"
        Dim dtQV As New DataTable
        dtQV = ff_GetProjectTable(sSQl)

        If dtQV.Rows.Count > 0 Then
            ' Only the first row is used; if the project is not found the header controls keep
            ' their markup values.
            txtProjNo.Text = dtQV.Rows(0)("project_number")
            txtProjName.Text = dtQV.Rows(0)("project_name")
            txtBillingClient.Text = If(Not IsDBNull(dtQV.Rows(0)("contact_name")), dtQV.Rows(0)("contact_name"), "")
            lnkBillingClient.Attributes.Add("onclick", "javascript: parent.parent.window.location = '../Contact/ContactEdit.aspx?Page=Contact&ContactId=" & dtQV.Rows(0)("contact_id").ToString & "'; return false;")
        End If
    End Sub

    ''' <summary>
    ''' Loads phase figures twice: dtTree links each phase to the ancestors above it, and dtBasic
    ''' holds one row per phase. Leaf figures from dtTree are summed into each parent row of dtBasic
    ''' before the grid binds.
    ''' </summary>
    Private Sub fp_BindBasicQVGrid()

        Dim dtTree As DataTable
        Dim sSQL As String
        ' The recursive CTE walks parent_id upward, so each row pairs a leaf or branch (pid) with
        ' one node on its path; joining E on pid attaches that pid's figures, and root-level pairs
        ' are dropped by the final WHERE.
        sSQL = "WITH FindParent ([project_phase_id], [parent_id], pid) AS "
        sSQL &= "( SELECT a.[project_phase_id], a.[parent_id], a.[project_phase_id] as pid "
        sSQL &= "FROM project_phase a LEFT JOIN project_phase b	ON a.project_phase_id=b.parent_id "
        sSQL &= "UNION ALL "
        sSQL &= "SELECT c.[project_phase_id], c.[parent_id], pid "
        sSQL &= "FROM project_phase AS c INNER JOIN FindParent AS d ON c.[project_phase_id] = d.[parent_id] ) "
        sSQL &= "SELECT * "
        sSQL &= "FROM FindParent INNER JOIN ( SELECT P.Project_ID, P.Project_phase_id, MAX(Phase_Name) AS phase_name,Round(ISNULL(MAX([aHours]),0),0) AS TotalHours, "
        sSQL &= "MAX(CONVERT(VARCHAR(36), P.parent_id)) As parent_id, MAX(ISNULL(P.node_has_children, 0)) As node_has_children, Round(ISNULL(MAX(P.budget_hours),0),0) AS BudgetedHours, "
        ' Over-budget hours are hours above budget, 0 when there is no budget or hours are under
        ' it: 45 hours on a 40-hour budget gives 5, and any hours on a 0 budget give 0.
        sSQL &= "Round(CASE WHEN ISNULL(MAX(P.budget_hours),0)=0 THEN 0 ELSE  "
        sSQL &= "CASE  WHEN ISnull(MAX([Hours]),0) -ISNULL(MAX(P.budget_hours),0)  <0 THEN 0 ELSE ISnull(MAX([Hours]),0) -ISNULL(MAX(P.budget_hours),0)  END END,0) AS OverBudgetedHours, "
        ' Remaining is the hourly or fixed fee budget, chosen by Flag_hourly_fee, minus billed
        ' amounts; a 1000 budget with 600 billed gives 400, and a zero budget gives 0 even after
        ' billing.
        sSQL &= "MAX(CostAmt) AS clc_qv_cost,ISNULL(SUM(I.Amount),0) AS clc_qv_billed, CASE WHEN MAX(P.Flag_hourly_fee)=1 THEN  "
        sSQL &= "CASE WHEN ISNULL(MAX(budget_fees_hourly),0)=0 THEN 0 ELSE  ISNULL(MAX(budget_fees_hourly),0)-ISNULL(SUM(I.Amount),0) END ELSE "
        sSQL &= "CASE WHEN  ISNULL(MAX(budget_fees_fixed),0)=0 THEN 0 ELSE ISNULL(MAX(budget_fees_fixed),0)-ISNULL(SUM(I.Amount),0) END END  AS clc_qv_remaining FROM Project_Phase P "
        ' Time is pre-grouped per phase, so joining several invoice lines does not repeat cost;
        ' only Flag_Cap = 1 job codes and entries whose completion_image lacks INCOMPLETE count.
        sSQL &= "LEFT JOIN  (SELECT phase_id, SUm(cost_rate* hours) as CostAmt,Sum(TE.hours) as hours, SUM(CASE WHEN slip_type_id = 1 THEN hours ELSE 0 END) as aHours FROM (SELECT  hours,job_code_id,phase_id,completion_image,cost_rate,slip_type_id   FROM Time_Expense WHERE Project_ID = @pid) TE INNER JOIN "
        sSQL &= "Project_Job_Code PJ ON PJ.Project_Job_Code_id= TE.Job_code_id WHERE PJ.Flag_Cap=1  AND UPPER(completion_image) NOT LIKE '%INCOMPLETE%' Group By phase_id ) TE ON TE.Phase_id=P.Project_Phase_ID "
        ' Draft invoices are excluded by the inner join condition on flag_draft.
        sSQL &= "LEFT JOIN (Invoice_lineitems I INNER JOIN invoice Inv On I.invoice_id=Inv.invoice_id AND Isnull(Inv.flag_draft,0) =0) ON I.Project_Phase_id=P.Project_Phase_ID WHERE  P.project_id = @pid "
        sSQL &= "GROUP BY P.Project_ID,P.Project_phase_id) E ON FindParent.pid= E.Project_phase_id  Where FindParent.Parent_id is not null"

        dtTree = ff_GetProjectTable(sSQL)

        ' Same per-phase figures without the tree; hours here count only slip_type_id = 1 entries.
        sSQL = "SELECT P.Project_ID, P.Project_phase_id, MAX(Phase_Name) AS phase_name,Round(ISNULL(MAX([Hours]),0),0) AS TotalHours, "
        sSQL &= "MAX(CONVERT(VARCHAR(36), P.parent_id)) As parent_id, MAX(ISNULL(P.node_has_children, 0)) As node_has_children, "
        sSQL &= "Round(ISNULL(MAX(P.budget_hours),0),0) AS BudgetedHours, Round(CASE WHEN ISNULL(MAX(P.budget_hours),0)=0 THEN 0 ELSE  CASE  WHEN ISnull(MAX([Hours]),0) -ISNULL(MAX(P.budget_hours),0)  <0 THEN 0 ELSE ISnull(MAX([Hours]),0) -ISNULL(MAX(P.budget_hours),0)  END END,0) AS OverBudgetedHours, "
        sSQL &= "MAX(CostAmt) AS clc_qv_cost,ISNULL(SUM(I.Amount),0) AS clc_qv_billed, "
        sSQL &= "CASE WHEN MAX(P.Flag_hourly_fee)=1 THEN  CASE WHEN ISNULL(MAX(budget_fees_hourly),0)=0 THEN 0 ELSE  ISNULL(MAX(budget_fees_hourly),0)-ISNULL(SUM(I.Amount),0) END ELSE CASE WHEN  ISNULL(MAX(budget_fees_fixed),0)=0 THEN 0 ELSE ISNULL(MAX(budget_fees_fixed),0)-ISNULL(SUM(I.Amount),0) END END  AS clc_qv_remaining "
        sSQL &= "FROM Project_Phase P LEFT JOIN  (SELECT phase_id, SUM(cost_rate* hours) as CostAmt,Sum(CASE WHEN slip_type_id = 1 THEN [hours] ELSE 0 END) as hours FROM (SELECT phase_id,hours,cost_rate,Job_code_id,completion_image,slip_type_id  FROM Time_Expense  WHERE project_id =@pid) TE "
        sSQL &= "INNER JOIN Project_Job_Code PJ ON PJ.Project_Job_Code_id= TE.Job_code_id WHERE PJ.Flag_Cap=1  AND UPPER(completion_image) NOT LIKE '%INCOMPLETE%' Group By phase_id ) TE "
        sSQL &= "ON TE.Phase_id=P.Project_Phase_ID LEFT JOIN (Invoice_lineitems I INNER JOIN invoice Inv On I.invoice_id=Inv.invoice_id AND Isnull(Inv.flag_draft,0) =0) ON I.Project_Phase_id=P.Project_Phase_ID "
        sSQL &= "WHERE P.project_id = @pid GROUP BY P.Project_ID,P.Project_phase_id"
        sSQL &= " ORDER BY MAX(P.sort_order)"

        dtBasic = ff_GetProjectTable(sSQL)

        ' The labels sum leaf rows only, so the parent totals written below do not count twice.
        lf_fillBasicServices(dtBasic, True)
        Dim drs() As DataRow = dtBasic.Select("node_has_children=1")
        For i = 0 To drs.Length - 1
            ' Compute returns DBNull when no leaf rows match; appending "" and passing through Val
            ' turns that into 0. Two leaf children with costs 100 and 250 give the parent 350.
            drs(i)("clc_qv_cost") = Val(dtTree.Compute("SUM(clc_qv_cost)", "parent_id='" & drs(i)("project_phase_id").ToString() & "' AND node_has_children=0") & "")
            drs(i)("clc_qv_billed") = Val(dtTree.Compute("SUM(clc_qv_billed)", "parent_id='" & drs(i)("project_phase_id").ToString() & "' AND node_has_children=0") & "")
            drs(i)("clc_qv_remaining") = Val(dtTree.Compute("SUM(clc_qv_remaining)", "parent_id='" & drs(i)("project_phase_id").ToString() & "' AND node_has_children=0") & "")
            drs(i)("TotalHours") = Val(dtTree.Compute("SUM(TotalHours)", "parent_id='" & drs(i)("project_phase_id").ToString() & "'  AND node_has_children=0") & "")
            drs(i)("BudgetedHours") = Val(dtTree.Compute("SUM(BudgetedHours)", "parent_id='" & drs(i)("project_phase_id").ToString() & "'  AND node_has_children=0") & "")
            ' A parent is overwritten only when its summed hours exceed its summed budget (40
            ' against 30 gives 10); otherwise it keeps the value from its own SQL row.
            If drs(i)("TotalHours") - drs(i)("BudgetedHours") > 0 Then
                drs(i)("OverBudgetedHours") = drs(i)("TotalHours") - drs(i)("BudgetedHours")
            End If
        Next

        ' Only root rows bind here; deeper levels bind in the RowDataBound handlers.
        gridBasicServices.DataSource = ff_GridSource(True, "parent_id IS NULL")
        gridBasicServices.DataBind()

    End Sub

    ''' <summary>
    ''' Repeats the phase-grid pattern for job codes with Flag_Cap = 0. Invoice lines are summed per
    ''' job code before the join and are not filtered on draft status, and time entries are joined
    ''' row by row.
    ''' </summary>
    Private Sub fp_BindAddlQVGrid()
        Dim dtTree As DataTable
        Dim sSQL As String
        sSQL = "WITH FindParent ([project_Job_Code_id], [parent_id], pid) AS "
        sSQL &= " ( SELECT a.[project_Job_Code_id], a.[parent_id], a.[project_Job_Code_id] as pid"
        sSQL &= " FROM project_job_code a LEFT JOIN project_job_code b	ON a.[project_Job_Code_id]=b.parent_id"
        sSQL &= " UNION ALL"
        sSQL &= "  SELECT c.[project_Job_Code_id], c.[parent_id], pid"
        sSQL &= " FROM project_job_code AS c INNER JOIN FindParent AS d ON c.[project_Job_Code_id] = d.[parent_id] )"
        sSQL &= " SELECT *"
        sSQL &= " FROM FindParent   INNER JOIN (SELECT P.Project_ID,P.Project_Job_Code_ID,MAX(Job_code_Name) AS Job_Code,ROUND(ISNULL(SUM([Hours]),0),0) AS TotalHours,"
        sSQL &= "  MAX(CONVERT(VARCHAR(36), P.parent_id)) As parent_id,MAX(ISNULL(P.node_has_children, 0)) As node_has_children, ROUND(ISNULL(MAX(P.budget_hours),0),0) AS BudgetedHours, "
        ' Over-budget is 0 when no hours are logged; 12 hours against a 10-hour budget gives 2.
        sSQL &= " ROUND(CASE WHEN ISnull(SUM([Hours]),0)=0 THEN 0 ELSE "
        sSQL &= " CASE WHEN ISnull(SUM([Hours]),0) -ISNULL(MAX(P.budget_hours),0) <0 THEN 0 ELSE ISnull(SUM([Hours]),0) -ISNULL(MAX(P.budget_hours),0)  END END,0) AS OverBudgetedHours, "
        ' Invoice amounts are already one summed value per job code, so MAX just picks it out of
        ' the repeated joined rows.
        sSQL &= " SUM([Hours]*Cost_Rate) AS clc_qv_cost,ISNULL(MAX(I.Amount),0) AS clc_qv_billed, "
        sSQL &= " CASE WHEN ISNULL(MAX(budget_fees),0)=0 THEN 0 Else ISNULL(MAX(budget_fees),0)-ISNULL(MAX(I.Amount),0) END AS clc_qv_remaining "
        sSQL &= "  FROM Project_Job_Code P LEFT JOIN  Time_Expense TE ON TE.Job_Code_ID = P.Project_Job_Code_ID LEFT JOIN (Select Project_JobCode_ID,SUM(Amount) as Amount "
        sSQL &= " FROM Invoice_lineitems  Group By Project_jobcode_id) I  ON I.Project_JobCode_ID=P.Project_Job_Code_ID  WHERE P.Flag_Cap = 0 AND "
        sSQL &= "  P.project_id = @pid GROUP BY P.Project_ID, P.Project_Job_Code_ID) Q"
        sSQL &= "  ON Q.project_job_code_id=FindParent.pid  WHERE FindParent.parent_id is not null"

        dtTree = ff_GetProjectTable(sSQL)

        sSQL = "SELECT P.Project_ID,P.Project_Job_Code_ID,MAX(Job_code_Name) AS Job_Code,ROUND(ISNULL(SUM([Hours]),0),0) AS TotalHours, MAX(CONVERT(VARCHAR(36), P.parent_id)) As parent_id,"
        sSQL &= "MAX(ISNULL(P.node_has_children, 0)) As node_has_children, ROUND(ISNULL(MAX(P.budget_hours),0),0) AS BudgetedHours, ROUND(CASE WHEN ISnull(SUM([Hours]),0)=0 THEN 0 ELSE CASE WHEN ISnull(SUM([Hours]),0) -ISNULL(MAX(P.budget_hours),0) <0 THEN 0 ELSE ISnull(SUM([Hours]),0) -ISNULL(MAX(P.budget_hours),0)  END END,0) AS OverBudgetedHours, "
        sSQL &= "SUM([Hours]*Cost_Rate) AS clc_qv_cost,ISNULL(MAX(I.Amount),0) AS clc_qv_billed, CASE WHEN ISNULL(MAX(budget_fees),0)=0 THEN 0 Else ISNULL(MAX(budget_fees),0)-ISNULL(MAX(I.Amount),0) END AS clc_qv_remaining  "
        sSQL &= "FROM Project_Job_Code P LEFT JOIN  Time_Expense TE ON TE.Job_Code_ID = P.Project_Job_Code_ID LEFT JOIN "
        sSQL &= "(Select Project_JobCode_ID,SUM(Amount) as Amount FROM Invoice_lineitems  Group By Project_jobcode_id) I "
        sSQL &= " ON I.Project_JobCode_ID=P.Project_Job_Code_ID "
        ' The null test keeps job codes with no time entries, which the LEFT JOIN returns with
        ' null columns; a job code whose only entries have another slip type drops out.
        sSQL &= " WHERE P.Flag_Cap = 0 AND P.project_id = @pid  AND (TE.Slip_type_ID=1  or TE.time_Expense_id is null) GROUP BY P.Project_ID, P.Project_Job_Code_ID "

        dtAddl = ff_GetProjectTable(sSQL)

        lf_fillBasicServices(dtAddl, False)
        Dim drs() As DataRow = dtAddl.Select("node_has_children=1")
        For i = 0 To drs.Length - 1
            drs(i)("clc_qv_cost") = Val(dtTree.Compute("SUM(clc_qv_cost)", "parent_id='" & drs(i)("project_job_code_id").ToString() & "' AND node_has_children=0") & "")
            drs(i)("clc_qv_billed") = Val(dtTree.Compute("SUM(clc_qv_billed)", "parent_id='" & drs(i)("project_job_code_id").ToString() & "' AND node_has_children=0") & "")
            drs(i)("clc_qv_remaining") = Val(dtTree.Compute("SUM(clc_qv_remaining)", "parent_id='" & drs(i)("project_job_code_id").ToString() & "' AND node_has_children=0") & "")
            drs(i)("TotalHours") = Val(dtTree.Compute("SUM(TotalHours)", "parent_id='" & drs(i)("project_job_code_id").ToString() & "' AND node_has_children=0") & "")
            drs(i)("BudgetedHours") = Val(dtTree.Compute("SUM(BudgetedHours)", "parent_id='" & drs(i)("project_job_code_id").ToString() & "' AND node_has_children=0") & "")
            ' Unlike the phase grid, a parent's over-budget hours are the sum of its leaves'
            ' over-budget hours.
            drs(i)("OverBudgetedHours") = Val(dtTree.Compute("SUM(OverBudgetedHours)", "parent_id='" & drs(i)("project_job_code_id").ToString() & "' AND node_has_children=0") & "")
        Next
        gridAdditionalServices.DataSource = ff_GridSource(False, "parent_id IS NULL")
        gridAdditionalServices.DataBind()
    End Sub

#Region "totals"
    ''' <summary>
    ''' Writes the leaf sums of cost, billed and remaining into the basic-service labels when
    ''' serviceType is True, or into the three lblATot labels otherwise. An empty table yields
    ''' DBNull sums, which show as 0.
    ''' </summary>
    Public Sub lf_fillBasicServices(ByVal _tbl As DataTable, ByVal serviceType As Boolean)
        If serviceType Then
            lblBCostToDate.Text = lf_convertoDecimal(_tbl.Compute("SUM(clc_qv_cost)", "node_has_children=0"))
            lblBBilledToDate.Text = lf_convertoDecimal(_tbl.Compute("SUM(clc_qv_billed)", "node_has_children=0"))
            lblBTotalBilled.Text = lf_convertoDecimal(_tbl.Compute("SUM(clc_qv_remaining)", "node_has_children=0"))
        Else

            lblATotTotalHours.Text = lf_convertoDecimal(_tbl.Compute("SUM(clc_qv_cost)", "node_has_children=0"))
            lblATotBudHours.Text = lf_convertoDecimal(_tbl.Compute("SUM(clc_qv_billed)", "node_has_children=0"))
            lblATotOverBudHours.Text = lf_convertoDecimal(_tbl.Compute("SUM(clc_qv_remaining)", "node_has_children=0"))
          
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Clone copies only the schema, and ImportRow copies each row matching the filter, so every
    ''' grid gets its own table while dtBasic or dtAddl stays unchanged.
    ''' </summary>
    Private Function ff_GridSource(ByVal pIsBasic As Boolean, ByVal pFilter As String) As DataTable
        Dim dt As New DataTable
        Dim dr() As DataRow

        If pIsBasic Then
            dt = dtBasic.Clone
            dr = dtBasic.Select(pFilter)
        Else
            dt = dtAddl.Clone
            dr = dtAddl.Select(pFilter)
        End If

        For Each r As DataRow In dr
            dt.ImportRow(r)
        Next

        ' Return the dt
        Return dt

    End Function

    ''' <summary>
    ''' Child-grid handler that works at any depth by naming the next grid from the current one. For
    ''' example, gridBasicServices1 ends in "1", giving gridBasicServices2.
    ''' </summary>
    Public Sub gridBasicServicesN_RowBound(ByVal sender As Object, ByVal e As GridViewRowEventArgs)

        If e.Row.DataItem Is Nothing Then Exit Sub

        ' Get a reference to the grid and its ID
        Dim gridView As GridView = DirectCast(sender, GridView)
        Dim gridViewID As String = gridView.ID

        ' This is the ID of the next inner grid
        ' We must increase the last digit of the CURRENT GridID (x) to get the ID of the next inner one (x + 1)
        ' Grid1 -> Grid2 -> Grid3 ...
        Dim childLevel As String = gridViewID.Substring(gridViewID.Length - 1, 1)
        ' Replace swaps every occurrence of that digit, and CDbl throws if the ID does not end in
        ' a digit; level 9 becomes 10.
        gridViewID = gridViewID.Replace(childLevel, CStr(CDbl(childLevel) + 1))

        ' Concatenating "" turns the column value into text so it can be compared with "1".
        If e.Row.DataItem("node_has_children") & "" = "1" Then
            ' FindControl returns Nothing when the row's template has no grid with that ID, and
            ' the next line then throws.
            Dim gridViewNextLevel As GridView = DirectCast(e.Row.FindControl(gridViewID), GridView)
            gridViewNextLevel.DataSource = ff_GridSource(True, "parent_id = '" & e.Row.DataItem("project_phase_id").ToString & "'")
            gridViewNextLevel.DataBind()
        End If

    End Sub

    ''' <summary>
    ''' Same as gridBasicServicesN_RowBound but for job codes, reading from dtAddl and keying on
    ''' project_job_code_id.
    ''' </summary>
    Public Sub gridAddlServicesN_RowBound(ByVal sender As Object, ByVal e As GridViewRowEventArgs)

        If e.Row.DataItem Is Nothing Then Exit Sub

        ' Get a reference to the grid and its ID
        Dim gridView As GridView = DirectCast(sender, GridView)
        Dim gridViewID As String = gridView.ID

        ' This is the ID of the next inner grid
        ' We must increase the last digit of the CURRENT GridID (x) to get the ID of the next inner one (x + 1)
        ' Grid1 -> Grid2 -> Grid3 ...
        Dim childLevel As String = gridViewID.Substring(gridViewID.Length - 1, 1)
        gridViewID = gridViewID.Replace(childLevel, CStr(CDbl(childLevel) + 1))

        If e.Row.DataItem("node_has_children") & "" = "1" Then
            Dim gridViewNextLevel As GridView = DirectCast(e.Row.FindControl(gridViewID), GridView)
            gridViewNextLevel.DataSource = ff_GridSource(False, "parent_id = '" & e.Row.DataItem("project_job_code_id").ToString & "'")
            gridViewNextLevel.DataBind()
        End If

    End Sub

    Private Function lf_convertoDecimal(ByVal fld As Object) As Decimal
        ' DBNull from Compute converts to an empty string, so missing sums become 0 instead of
        ' failing in Convert.ToDecimal.
        If String.IsNullOrEmpty(fld.ToString()) Then
            Return 0
        Else
            Return Convert.ToDecimal(fld)
        End If
    End Function

    Private Function ff_GetProjectTable(ByVal sSQL As String) As DataTable
        Dim dt As New DataTable
        ' Uses the connection kept in Session("cnGlobal"); the data adapter opens and closes it
        ' around Fill if it is closed.
        Using cmd As New System.Data.SqlClient.SqlCommand(sSQL, CType(System.Web.HttpContext.Current.Session("cnGlobal"), System.Data.SqlClient.SqlConnection))
            ' Every query run through here must use @pid, which is always bound to the session
            ' project ID as a string.
            cmd.Parameters.AddWithValue("@pid", Convert.ToString(Session("pid")))
            Using da As New System.Data.SqlClient.SqlDataAdapter(cmd)
                da.Fill(dt)
            End Using
        End Using
        Return dt
    End Function

    Private Sub ProjectPerformance_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles Me.PreRender
        ' Money formatting runs at PreRender, after Page_Load and the radio handler have written
        ' their values.
        AOCulture.gf_ApplyFormat(AOCulture.Format.Money, lblBBilledToDate, lblBCostToDate, lblBTotalBilled, lblATotBudHours, lblATotOverBudHours, lblATotTotalHours, txtTotalCostToDate, txtNetBillPlusMarkup, txtTotalAccuredProfit)

    End Sub

    ''' <summary>
    ''' Fills the profit boxes for the selected basis and stores the choice (1 for accrued, 0 for
    ''' cash) for the next first load.
    ''' </summary>
    Private Sub refresh()
        If radioAccured.Checked Then
            fp_AccruedCalculations()
            Session("radioAccured") = 1
        Else
            fp_CashCalculations()
            Session("radioAccured") = 0
        End If

    End Sub
    ''' <summary>
    ''' Accrued profit is net invoiced revenue minus cost, and the percentage is 1 minus cost over
    ''' revenue. Revenue 10000 and cost 7500 give 2500 and 25%; revenue 0 leaves Perc at 0 and shows
    ''' 0%.
    ''' </summary>
    Private Sub fp_AccruedCalculations()
        Dim totalCostToAddSperated As Double = 0
        Dim zeroFlag As Boolean = False, sSQL As String
        'Net Accured Revenue
        sSQL = "SELECT SUM(ISNULL(invoice_amount,0)) - SUM(ISNULL(tax_amount1, 0))- SUM(ISNULL(tax_amount2, 0)) As NetAccurued from invoice WHERE project_id = @pid"
        Dim dt As New DataTable
        dt = ff_GetProjectTable(sSQL)
        Dim NetAccruedVal As Double = If(dt.Rows.Count > 0 AndAlso dt.Rows(0)("NetAccurued") IsNot System.DBNull.Value, dt.Rows(0)("NetAccurued"), 0)

        'Total costs to date
        sSQL = "select SUM(ISNULL(ISNULL(cost_rate, 0) * ISNULL(hours, 0), 0)) from time_expense WHERE project_id = @pid AND UPPER(completion_image) NOT LIKE '%INCOMPLETE%'"
        dt = ff_GetProjectTable(sSQL)
        Dim TotalCostToDateVal As Double = If(dt.Rows.Count > 0 AndAlso Not dt.Rows(0)(0) Is System.DBNull.Value, CType(dt.Rows(0)(0), Double), 0)

        totalCostToAddSperated = NetAccruedVal - TotalCostToDateVal

        Dim Perc As Double
        Dim flag As Integer
        If totalCostToAddSperated < 0 Then
            flag = -1
        Else
            flag = 1
        End If
        If NetAccruedVal = 0 Then
            zeroFlag = True
        ElseIf zeroFlag = False Then
            Perc = 1 - (TotalCostToDateVal / NetAccruedVal)
            If Not Double.IsNaN(Perc) Then
                flag = 1
            Else
                Perc = 0
                zeroFlag = False
            End If
        End If

        txtTotalCostToDate.Text = Math.Round(TotalCostToDateVal, 2)
        txtNetBillPlusMarkup.Text = Math.Round(NetAccruedVal, 2)
        txtTotalAccuredProfit.Text = Math.Round(totalCostToAddSperated, 2)


        txtProfitability.Text = Math.Round((Perc * 100), 2)
        txtProfitability.Text &= "%"

    End Sub


    ''' <summary>
    ''' Cash profit is payments received minus cost minus invoiced tax, with the percentage 1 minus
    ''' cost over (payments minus tax). Payments 5000, tax 500 and cost 3000 give 1500 and 33.33%.
    ''' </summary>
    Private Sub fp_CashCalculations()
        Dim sValue As Double = 0
        Dim totalCostToAddSperated As Double = 0
        Dim zeroFlag As Boolean, sSQL As String
        'Total costs to date
        sSQL = "SELECT SUM(ISNULL(ISNULL(cost_rate, 0) * ISNULL(hours, 0), 0)) from time_expense WHERE project_id = @pid AND UPPER(completion_image) NOT LIKE '%INCOMPLETE%'"
        Dim dt As New DataTable
        dt = ff_GetProjectTable(sSQL)
        Dim TotalCostToDateVal As Double = If(dt.Rows.Count > 0 AndAlso Not dt.Rows(0)(0) Is System.DBNull.Value, CType(dt.Rows(0)(0), Double), 0)

        ' Payments and overpayments add, refunds subtract, and retainer items count only when
        ' applied from a retainer and not flagged as a retainer refund; each is rounded to 2
        ' places, and only ol_client_id = 1 rows count.
        sSQL = " SELECT SUM ( ROUND( CASE WHEN T.trans_type = 'Payment' THEN T.amount WHEN T.trans_type = 'Overpayment' THEN T.amount WHEN T.trans_type = 'Refund' THEN T.amount * -1 WHEN T.trans_type = 'Retainer' AND T1.flag_payment_from_retainer = 1  AND (t.flag_retainer_refund IS NULL OR t.flag_retainer_refund = 0) THEN T.amount ELSE NULL END ,2)) AS 'Payment' FROM  [transaction_items] T LEFT JOIN [transaction_table] t1 ON t.trans_id = t1.trans_id WHERE T.project_id = @pid AND T.ol_client_id = 1 ;"
        dt = ff_GetProjectTable(sSQL)

        'Net Cash Revenue
        sSQL = "SELECT  SUM(ISNULL(tax_amount1, 0))+ SUM(ISNULL(tax_amount2, 0)) As NetAccurued from invoice WHERE project_id = @pid"
        Dim dtDiff As DataTable = ff_GetProjectTable(sSQL)
        ' SUM over no invoices gives a null row; appending "" and Val make it 0.
        Dim BillPaymetRecDifferenceVal As Decimal = Val(If(dtDiff.Rows.Count > 0, dtDiff.Rows(0)(0), "") & "")
        Dim PaymentVal As Double = If(dt.Rows.Count > 0 AndAlso Not dt.Rows(0)(0) Is System.DBNull.Value, CType(dt.Rows(0)(0), Double), 0)
        Dim flag As Double
        If PaymentVal < 0 Then flag = -1 Else flag = 1

        totalCostToAddSperated = (PaymentVal) - TotalCostToDateVal - BillPaymetRecDifferenceVal

        Dim Perc As Double
        ' No payments forces Perc to 1, which the next step turns into 0, so the page shows 0%.
        ' Payments equal to the tax total divide by zero in Double arithmetic, giving infinity or
        ' NaN rather than an exception.
        If PaymentVal = 0 Then
            Perc = 1
            zeroFlag = True
        Else
            Perc = TotalCostToDateVal / (PaymentVal - BillPaymetRecDifferenceVal)
        End If
        Perc = 1 - Perc
        If Not zeroFlag Then
            sValue = Perc
            ' A negative payment total flips the percentage's sign.
            Perc = Perc * flag
        Else
            sValue = 0
            zeroFlag = False
        End If

        txtTotalCostToDate.Text = Math.Round(TotalCostToDateVal, 2)
        ' The revenue box shows gross payments, not payments minus tax.
        txtNetBillPlusMarkup.Text = Math.Round(PaymentVal, 2)
        txtTotalAccuredProfit.Text = Math.Round(totalCostToAddSperated, 2)


        txtProfitability.Text = Math.Round((Perc * 100), 2)
        txtProfitability.Text &= "%"

    End Sub

    ''' <summary>
    ''' Handles both radio buttons; only the profit boxes are recalculated, and the grids are not
    ''' rebound.
    ''' </summary>
    Protected Sub radioAccured_CheckedChanged(sender As Object, e As EventArgs) Handles radioAccured.CheckedChanged, radioCash.CheckedChanged
        refresh()
    End Sub


    ''' <summary>
    ''' Fills the first nested level under the top phase grid with a fixed child ID; deeper levels
    ''' go through gridBasicServicesN_RowBound.
    ''' </summary>
    Private Sub gridBasicServices_RowDataBound(sender As Object, e As GridViewRowEventArgs) Handles gridBasicServices.RowDataBound
        If e.Row.DataItem Is Nothing Then Exit Sub

        If e.Row.DataItem("node_has_children") & "" = "1" Then
            Dim gridViewNextLevel As GridView = DirectCast(e.Row.FindControl("gridBasicServices1"), GridView)
            gridViewNextLevel.DataSource = ff_GridSource(True, "parent_id = '" & e.Row.DataItem("project_phase_id").ToString & "'")
            gridViewNextLevel.DataBind()
        End If

    End Sub

    ''' <summary>
    ''' Same as the phase version but for the job-code grid, using dtAddl and the
    ''' gridAdditionalServices1 child grid.
    ''' </summary>
    Private Sub gridAdditionalServices_RowDataBound(sender As Object, e As GridViewRowEventArgs) Handles gridAdditionalServices.RowDataBound
        If e.Row.DataItem Is Nothing Then Exit Sub

        If e.Row.DataItem("node_has_children") & "" = "1" Then
            Dim gridViewNextLevel As GridView = DirectCast(e.Row.FindControl("gridAdditionalServices1"), GridView)
            gridViewNextLevel.DataSource = ff_GridSource(False, "parent_id = '" & e.Row.DataItem("project_job_code_id").ToString & "'")
            gridViewNextLevel.DataBind()
        End If

    End Sub
End Class
