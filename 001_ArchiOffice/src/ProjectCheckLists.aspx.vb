' Shows a project's phases as nested checklist grids and copies template tasks into a chosen
' phase. Page_Load reads the project's two option flags and the phase query, and
' fp_FillGridChecklistTop keeps the query result in ViewState as "PhaseTable". ff_GridSource
' filters that cached table, so the top grid gets the root phases and each row-bound handler fills
' the next nested grid with that row's children. hdnSelectedPhaseId carries the chosen phase
' between requests; it comes from the query string or defaults to the first top row. lnkLoad_Click
' needs both the cached table and that id, and copies template task types, tasks and their users
' into the phase before re-linking parent tasks.
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class ProjectCheckLists
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' When the session's stored ID no longer matches the live session id, the expiry message
        ' is written and Response.End stops the request, so nothing below runs for an expired
        ' session.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        Try
            ' Data is loaded on the first request or on a postback whose event argument is
            ' "Refresh"; other postbacks rely on control state and the cached ViewState table.
            If Me.Page.IsPostBack = False Or Request.Form(postEventArgumentID) = "Refresh" Then
                ' The box is locked here, but fp_FillControls runs afterwards and sets its checked
                ' state again from the stored flag.
                If TimeLockRegLic.gs_ProdFlavorFullName.ToUpper = "BASIC" Then
                    chkUseTFT.Checked = False 'flag_use_tasks_for_time (default)
                    chkUseTFT.Enabled = False
                End If

                'Procs
                fp_FillControls()
                fp_FillGridChecklistTop()
                ' The hidden id is set after the grid is bound, so it replaces the first-row
                ' default chosen during binding, and the startup script then loads that phase's
                ' tasks.
                If Request.QueryString("PhaseId") <> Nothing Then
                    hdnSelectedPhaseId.Value = Request.QueryString("PhaseId").ToString
                    ClientScript.RegisterStartupScript(Me.Page.GetType(), "load", "<script>fp_GridFirstLoad();</script>")
                End If
            End If
            Call AOCulture.gf_AddDateFormatAndCurrencyInfo(Me)
            Call AOCulture.gf_AddSystemCurrencyInfo(Me)
            ' The page view is recorded only on the first request, not on postbacks, with the
            ' session's project id.
            If Not IsPostBack Then AOCulture.gf_SaveUserPageView(Me, LorleNia.Security.SecModules.Projects, "ProjectCheckLists", Session("pid"))
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Reads the project's two flags, with NULL read as 0, into the two check boxes; when no
    ''' project row comes back the boxes keep their current state.
    ''' </summary>
    Private Sub fp_FillControls()
        Dim CnSQL As SQLNative = New SQLNative
        Dim dr As SqlDataReader
        Dim sSQL As String

        sSQL = "SELECT ISNULL(flag_use_tasks_for_time, 0) As FUTFT, " _
             & "ISNULL(flag_use_estimated_progress,0) As FUEP " _
             & "From Project " _
             & "WHERE project_id = '" & Session("pid") & "'"

        dr = CnSQL.ExecuteSqlReader(sSQL)

        If dr.HasRows Then
            dr.Read()
            chkUseTFT.Checked = dr.Item(0) * -1 'Converts a 0(false) an 1(true) at db level 
            chkUseCompProg.Checked = dr.Item(1) * -1 'Converts a 0(false) an 1(true) at db level 
        End If
        dr.Close()
    End Sub

    ''' <summary>
    ''' Builds one row per phase of the session project, with actual hours summed from time_expense
    ''' rows of slip type 1; the LEFT JOIN keeps phases with no such time, whose clc_actual_hours is
    ''' then NULL.
    ''' </summary>
    Private Sub fp_FillGridChecklistTop()
        Try
            Dim dt As New DataTable
            Dim pid As String = Session("pid").ToString
            Dim sql As String = "SELECT project_phase_id, " & _
                        "phase_name, " & _
                        "budget_hours, " & _
                        " clc_tasks_budget_hours," & _
                        "te.clc_actual_hours, " & _
                        "ISNULL(clc_budget_percent, 1) As clc_budget_percent, " & _
                        "clc_t_bdgt_hrs_compl_tsks, " & _
                        "node_has_children,parent_id, "
            ' Task percentages default to 0 and are rounded to two decimals, while
            ' clc_budget_percent defaults to 1.
            sql = sql & " ROUND(ISNULL(clc_tasks_percent, 0),2) AS clc_tasks_percent, "
            sql = sql & "ROUND(ISNULL(clc_tasks_percent_estimated,0), 2) AS clc_tasks_percent_estimated, " _
                      & "pref_phase_id " _
                      & "FROM project_phase LEFT JOIN "
            sql = sql & " (select sum(hours) as clc_actual_hours,phase_id from time_expense  " & _
                        " where slip_type_id = 1 " & _
                        " AND project_id= '" + pid + "'" & _
                        "   Group BY Phase_id) TE ON  TE.phase_id=project_phase.project_phase_id"
            sql = sql & " WHERE project_id= '" & pid & "' " & _
                        "ORDER BY sort_order, phase_name ;"
            dt = mdlData.gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), sql)
            ' The whole table, child phases included, is cached so later postbacks can bind any
            ' level without a new query; only rows with no parent feed the top grid.
            If dt IsNot Nothing Then
                'store it
                Me.ViewState.Add("PhaseTable", dt)
                'apply sort
                gridCheckListTop.DataSource = ff_GridSource("parent_id IS NULL")
                gridCheckListTop.DataBind()
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Header and footer rows carry no DataItem and are skipped. The first data row becomes the
    ''' selected phase only while nothing is selected yet.
    ''' </summary>
    Private Sub gridCheckListTop_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles gridCheckListTop.RowDataBound
        Dim row As GridViewRow = e.Row
        If row.DataItem Is Nothing Then
            Exit Sub
        End If
        If row.RowIndex = 0 And hdnSelectedPhaseId.Value = String.Empty Then
            hdnSelectedPhaseId.Value = e.Row.DataItem("project_phase_id").ToString
        End If
        ' Appending "" turns a NULL node_has_children into an empty string, so the comparison with
        ' "1" is simply false.
        If e.Row.DataItem("node_has_children") & "" = "1" Then
            Dim grid As GridView = CType(row.FindControl("gridCheckListTop1"), GridView)
            grid.DataSource = ff_GridSource("parent_id = '" & e.Row.DataItem("project_phase_id").ToString & "'")
            grid.DataBind()
        End If
    End Sub

    Protected Sub gridCheckListTopN_RowBound(sender As Object, e As System.Web.UI.WebControls.GridViewRowEventArgs)
        Dim row As GridViewRow = e.Row
        If row.DataItem Is Nothing Then
            Exit Sub
        End If
        '-- next grid whether it is child 
        Dim gridId As String = CType(sender, GridView).ID
        ' The level is the last character of the sender's ID and the child grid is named with that
        ' digit plus one, e.g. "gridCheckListTop1" gives "1" and the inner grid
        ' "gridCheckListTop2".
        Dim nLevel As String = gridId.Substring(gridId.Length - 1, 1)
        gridId = gridId.Replace(nLevel, CStr(CDbl(nLevel) + 1))
        If e.Row.DataItem("node_has_children") & "" = "1" Then
            Dim grid As GridView = CType(row.FindControl(gridId), GridView)
            grid.DataSource = ff_GridSource("parent_id = '" & e.Row.DataItem("project_phase_id").ToString & "'")
            grid.DataBind()
        End If
    End Sub

    ''' <summary>
    ''' Clone copies only the columns of the cached table and ImportRow copies each row matching the
    ''' Select filter, so callers get a separate table and sorting it leaves the cache untouched.
    ''' The cached table must already exist from fp_FillGridChecklistTop on this or an earlier
    ''' request.
    ''' </summary>
    Private Function ff_GridSource(ByVal pFilter As String) As DataTable
        Dim dataT As New DataTable
        dataT = CType(Me.ViewState("PhaseTable"), DataTable).Clone
        'apply filter
        Dim dr As DataRow
        For Each dr In CType(Me.ViewState("PhaseTable"), DataTable).Select(pFilter)
            dataT.ImportRow(dr)
        Next
        Return dataT
    End Function

    ''' <summary>
    ''' Resets hdnBufferState to 0 and saves only the two option flags through a new Project object
    ''' keyed by the session project id. VB's True is -1, so multiplying by -1 gives 1.
    ''' </summary>
    Private Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        hdnBufferState.Value = 0
        Dim phase As New Project
        phase.flag_use_tasks_for_time = chkUseTFT.Checked * -1 'true 1, false 0
        phase.flag_use_estimated_progress = chkUseCompProg.Checked * -1 'true 1, false 0
        phase.Update_project(Guid.Parse(Session("pid")), False)
    End Sub

    ''' <summary>
    ''' Reloads the phase table from the database; the rebind is unsorted, so any order set by the
    ''' sort handler is dropped.
    ''' </summary>
    Private Sub chkUseCompProg_CheckedChanged(sender As Object, e As System.EventArgs) Handles chkUseCompProg.CheckedChanged
        fp_FillGridChecklistTop()
    End Sub

    Private Sub gridCheckListTop_Sorting(sender As Object, e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles _
        gridCheckListTop.Sorting

        ' A stored "Asc" becomes "Desc" and anything else, including no value yet, becomes "Asc",
        ' so the first click sorts ascending; If reads the integer 1 or 0 as True or False.
        Dim sSortDir As Integer = If(Not ViewState("sSortDir") Is Nothing AndAlso ViewState("sSortDir").ToString() = "Asc", 1, 0)
        If sSortDir Then
            'Current Asc + click = change to Desc 
            ViewState("sSortDir") = "Desc"
        Else
            ViewState("sSortDir") = "Asc"
        End If

        Dim dataT As DataTable = ff_GridSource("parent_id IS NULL")
        If Not dataT Is Nothing Then
            Dim dv As DataView = New DataView(dataT)
            ' For example "phase_name Asc". Only root rows are sorted here; child grids are
            ' rebound in the cached order as each row binds.
            dv.Sort = e.SortExpression & " " & ViewState("sSortDir").ToString
            gridCheckListTop.DataSource = dv
            gridCheckListTop.DataBind()
        End If
    End Sub

    ''' <summary>
    ''' Copies template tasks of the project's type into the selected phase, adding any missing
    ''' template task types first, then gives each new child task the project task made from its
    ''' template parent.
    ''' </summary>
    Private Sub lnkLoad_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkLoad.Click
        Dim nodesHasTasks As New List(Of String)
        Dim nodesList As New List(Of String)
        Dim dtTt As New DataTable
        Dim dt As New DataTable
        Dim cmdCheck As New SqlCommand, str, ProjectType As String

        ' The task frame shows the picked phase's tasks again once the page is back.
        ClientScript.RegisterStartupScript(Me.Page.GetType(), "load", "<script>fp_GridFirstLoad();</script>")
        Dim selectedPhaseId As Guid
        ' The hidden phase id must be a GUID, since it is parsed for every insert below; with no
        ' phase picked there is nothing to look up.
        If Not Guid.TryParse(hdnSelectedPhaseId.Value, selectedPhaseId) Then
            Exit Sub
        End If

        ' The selected phase must be in the cached phase table; when that table has no rows the
        ' check is skipped.
        If CType(Me.ViewState("PhaseTable"), DataTable).Rows.Count > 0 _
            AndAlso CType(Me.ViewState("PhaseTable"), DataTable).Select("project_phase_id = '" & hdnSelectedPhaseId.Value & "'").Length = 0 Then
            Exit Sub
        End If

        Dim dr As SqlDataReader
        Dim list_builder As String
        Dim new_task As project_task
        str = "SELECT flag_billable, " _
                & "flag_rfp, " _
                & "flag_internal " _
                & "FROM project " _
                & "WHERE project_id = '" & Session("pid").ToString & "'"
        With cmdCheck
            .CommandText = str
            .Connection = HttpContext.Current.Session("cnGlobal")
            dr = .ExecuteReader
        End With
        ' Billable wins over RFP, and any other project gets an empty type. When no row is read,
        ' ProjectType stays Nothing, which VB string comparison treats as equal to "", so the
        ' method also exits.
        If dr.Read Then
            If dr("flag_billable").ToString = "1" Then
                ProjectType = Project.gfgetProjectType("Billable")
            ElseIf dr("flag_rfp").ToString = "1" Then
                ProjectType = Project.gfgetProjectType("RFP")
            Else
                ProjectType = ""
            End If

        End If
        dr.Close()
        If ProjectType = "" Then
            Exit Sub
        End If
        'check if there are reference task to insert in this project
        str = "SELECT COUNT(PT.pref_task_id)" & _
               " FROM pref_task PT " & _
               " LEFT JOIN " & _
               " (SELECT *  FROM project_task WHERE project_id = '" & _
                Session("pid").ToString & "' AND phase_id ='" & hdnSelectedPhaseId.Value & "') PPT " & _
               "ON PT.pref_task_id = PPT.pref_task_id" & _
               " WHERE  PPT.project_task_id IS NULL" & _
               " AND  pref_project_type_id = '" & ProjectType & "'"

        ' Counts template tasks of this type with no project task in the phase yet (the LEFT JOIN
        ' rows whose task id is NULL); an empty or zero count stops here, so once all are copied
        ' repeated clicks add nothing.
        list_builder = mdlData.gf_ExecuteQueryScalar(str, HttpContext.Current.Session("cnGlobal"))
        If list_builder = "" OrElse CInt(list_builder) <= 0 Then
            Exit Sub
        End If
        list_builder = ""
        'if the relathionship betwee phase and template does not exist at all
        str = "SELECT Top 1 pref_phase_id" & _
              " FROM project_phase" & _
              " WHERE project_phase_id = '" & hdnSelectedPhaseId.Value & "'"
        ' Task types are copied only when the phase is linked to a template phase. Each template
        ' type missing from the phase gets a new project_task_type row, and its id joins a quoted
        ' list such as "'id1', 'id2', ".
        Dim prefPhaseId As String = mdlData.gf_ExecuteQueryScalar(str, HttpContext.Current.Session("cnGlobal"))
        If (Not IsDBNull(prefPhaseId)) AndAlso prefPhaseId & "" <> "" Then
            str = "SELECT *" &
                  " From pref_task_type" &
                  " WHERE pref_task_type_id NOT IN (SELECT pref_task_type_id" &
                  " FROM project_task_type WHERE project_phase_id = '" & hdnSelectedPhaseId.Value & "') " &
                  "and pref_phase_id ='" & prefPhaseId & "'"
            dtTt = mdlData.gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), str)
            For Each drr As DataRow In dtTt.Rows
                Dim ptt As New project_task_type
                With ptt
                    .project_task_type_id = System.Guid.NewGuid
                    .project_phase_id = Guid.Parse(hdnSelectedPhaseId.Value)
                    .pref_task_type_id = drr("pref_task_type_id")
                    .description = drr("description")
                    .ol_client_id = drr("ol_client_id")
                    .Insert_project_task_type()
                End With
                list_builder &= "'" & drr("pref_task_type_id").ToString & "', "
            Next
        End If

        ' When no type was inserted in this call the list comes from the phase's existing task
        ' types; when some were, the list holds only those.
        If list_builder = "" Then
            str = "SELECT pref_task_type_id" &
            " FROM project_task_type" &
            " WHERE project_phase_id = '" & hdnSelectedPhaseId.Value & "'"
            With cmdCheck
                .CommandText = str
                .Connection = HttpContext.Current.Session("cnGlobal")
                dr = .ExecuteReader
            End With

            While dr.Read
                list_builder &= "'" & dr(0).ToString & "', "
            End While
        End If
        dr.Close()
        ' "Null" makes the IN clause match no row, since SQL IN never matches NULL. Otherwise the
        ' text from the last comma on is cut, so "'a', 'b', " becomes "'a', 'b'".
        If list_builder = "" Then
            list_builder = "Null"
        Else
            list_builder = list_builder.Remove(list_builder.LastIndexOf(","))
        End If
        ' Full template task rows still missing from the phase, limited to the project type and
        ' the listed task types.
        str = "SELECT *" _
               & " FROM pref_task PT " _
               & " LEFT JOIN " _
               & " (SELECT *  FROM project_task WHERE project_id = '" _
               & Session("pid").ToString & "' AND phase_id = '" & hdnSelectedPhaseId.Value & "') PPT " _
               & "ON PT.pref_task_id = PPT.pref_task_id" _
               & " WHERE  PPT.project_task_id IS NULL" _
               & " AND  pref_project_type_id = '" & ProjectType & "' AND pref_task_type_id IN (" & list_builder & ")"
        dt = mdlData.gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), str)
        If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then

            For Each drr As DataRow In dt.Rows
                new_task = New project_task
                With new_task
                    .project_task_id = System.Guid.NewGuid
                    .project_id = System.Guid.Parse(Session("pid"))
                    .phase_id = System.Guid.Parse(hdnSelectedPhaseId.Value)
                    .created_by_id = System.Guid.Parse(Session("gs_user_id"))
                    .create_date = Now
                    .task = drr("description").ToString
                    .ol_client_id = 1
                    .budget_hours = If(Not IsDBNull(drr("budget_hours")), drr("budget_hours"), 0)
                    ' The template parent id is kept for now and recorded once in nodesHasTasks;
                    ' the loop after the inserts replaces it with the project task made from that
                    ' parent.
                    If drr("parent_id").ToString() <> "" AndAlso CType(drr("parent_id"), Guid) <> Guid.Empty Then
                        .parent_id = drr("parent_id")
                        If Not nodesHasTasks.Contains(drr("parent_id").ToString) Then
                            nodesHasTasks.Add(drr("parent_id").ToString)
                        End If
                    End If
                    .sort_order = drr("sort_order")
                    .task_comment = drr("task_comment") & ""
                    .pref_task_id = drr("pref_task_id")
                    'Artf75748 Add project_task_type
                    str = "SELECT project_task_type_id " _
                           & "FROM project_task_type " _
                           & "WHERE pref_task_type_id = '" _
                           & drr("pref_task_type_id").ToString & "' AND project_phase_id = '" & hdnSelectedPhaseId.Value & "'"

                    ' str now holds the lookup result, the phase's project task type created from
                    ' this task's template type, and the field stays unset when there is none.
                    str = mdlData.gf_ExecuteQueryScalar(str, HttpContext.Current.Session("cnGlobal"))
                    If str <> "" Then
                        .project_task_type_id = Guid.Parse(str)
                    End If
                    .status = "Pending"
                    .Insert_project_task()
                    ' After the insert, a task type column that holds a template type id is
                    ' rewritten to the project_task_type row whose pref_task_type_id equals it.
                    str = "UPDATE project_task " _
                          & " SET project_task_type_id = ptt.project_task_type_id" _
                          & " FROM project_task_type ptt" _
                          & " WHERE(project_task.project_task_type_id = ptt.pref_task_type_id) AND project_task_id = '" & .project_task_id.ToString & "'"
                    mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), str)
                    'Insert users
                    str = "SELECT user_id, ol_client_id" _
                          & " FROM pref_task_user" _
                          & " WHERE pref_task_id = '" & drr("pref_task_id").ToString & "'"
                    ' Each user assigned to the template task is copied onto the new task through
                    ' the new task's id.
                    dtTt = mdlData.gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), str)

                    For Each row As DataRow In dtTt.Rows
                        Dim new_task_user As New project_task_user
                        With new_task_user
                            .project_task_user_id = System.Guid.NewGuid
                            .ol_client_id = row("ol_client_id")
                            .task_id = new_task.project_task_id
                            .user_id = row("user_id")
                            .Insert_project_task_user()
                        End With
                    Next
                End With
            Next
        End If
        ' Re-read after the inserts, so the parent lookup sees tasks created in this call as well
        ' as earlier ones.
        str = "SELECT project_task_id, pref_task_id, parent_id " & _
            "FROM project_task " & _
            "WHERE project_id = '" & Session("pid").ToString & "' AND phase_id = '" & hdnSelectedPhaseId.Value & "'"
        dt = mdlData.gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), str)

        ' Tasks were inserted with the template's parent id. Each is now re-pointed to the project
        ' task created from that template parent, found in the phase's tasks re-read just above,
        ' and that task is marked as having children.
        For Each parentNode As String In nodesHasTasks
            Dim foundRows As DataRow() = dt.Select("pref_task_id = '" & parentNode & "'")
            Dim dr4 As DataRow = Nothing
            If foundRows.Length > 0 Then dr4 = foundRows(0)
            ' The template parent has no task in this phase, so its children keep the template
            ' id as parent.
            If dr4 Is Nothing Then
                Continue For 'task notys in this phase 
            End If
            ' The update reaches every task in the phase that still holds this template parent id,
            ' including tasks left from earlier runs.
            str = "UPDATE project_task SET" & _
                  " parent_id = '" & dr4("project_task_id").ToString & _
                  "' WHERE parent_id = '" & parentNode & "' AND phase_id = '" & hdnSelectedPhaseId.Value & "' AND project_id = '" & _
                  Session("pid") & "'"
            mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), str)
            str = "UPDATE project_task SET node_has_children = 1 WHERE project_task_id = '" & dr4("project_task_id").ToString & "'"
            mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), str)
        Next

    End Sub

End Class
