' Runs a project task search page and hands its results either to the task list page or back to
' the report center. Page_Load checks the session, restores the criteria saved by the last search
' on a first load, and marks report-center requests. PreRender tags each criteria input with the
' table it filters. The three buttons all route to fp_SearchTask with NEW, REDUCE or EXTEND. That
' method keeps the last where clause and the combined result table in Session between searches, so
' EXTEND and REDUCE build on the previous result.
Imports System.Data
Imports System.Web.UI.WebControls
Public Class ChecklistTaskSearch
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Set in Page_Load on every request and read later in fp_SearchTask; page fields are not kept
    ''' across postbacks, so it must be set again on each load.
    ''' </summary>
    Dim bRequestFromReport As Boolean
#Region "Page Events"
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A session whose stored ID differs from the current one gets the timeout message, and
        ' Response.End stops the rest of the page from running.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        Try
            If Not IsPostBack Then
                ' On a first load, restores the criteria that fp_SearchTask saved under the
                ' "TaskSearchFindControl" key.
                Search.gf_InitilizeControlsValues(Me, "TaskSearchFindControl")
            End If
            ' Dynamic controls are not recreated on postback, so the "requestFrom" hidden field is
            ' added again on every load while the report-center flag is set.
            If Search.gb_RequestFromReportCenter Then
                bRequestFromReport = True
                Dim hdn As HiddenField
                hdn = New HiddenField
                hdn.ID = "requestFrom"
                hdn.Value = "report"
                pnlmain.Controls.Add(hdn)
            End If
        Catch ex As Exception
        End Try
        AOCulture.gf_AddDateFormatInfo(Me)
    End Sub

    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        Dim sTable As String
        '***** Project related inputs
        sTable = "project"
        ' The "tablename" attribute ties each input to the table it filters, and "HiddenField"
        ' names a companion hidden input.
        txtproject_type_id_ft.Attributes.Add("tablename", sTable)
        txtproject_type_id_ft.Attributes.Add("HiddenField", "hdnproject_type_id")
        chkflag_billable_ft.Attributes.Add("tablename", sTable)
        chkflag_rfp_ft.Attributes.Add("tablename", sTable)
        chkflag_internal_ft.Attributes.Add("tablename", sTable)
        txtproject_number_ft.Attributes.Add("tablename", sTable)
        txtproject_Name_ft.Attributes.Add("tablename", sTable)
        txtproject_number_ft.Attributes.Add("MatchType", "exect")
        txtproject_Name_ft.Attributes.Add("MatchType", "exect")
        '***** Project Phase related inputs
        sTable = "project_phase"
        txtphase_name_ft.Attributes.Add("tablename", sTable)
        '***** Project Task related inputs
        sTable = "project_task_type"
        txtdescription_ft.Attributes.Add("tablename", sTable)
        sTable = "project_task_user"
        txtuser_id_ft.Attributes.Add("tablename", sTable)
        txtuser_id_ft.Attributes.Add("HiddenField", "hdnuser_id_ft")
        sTable = "project_task_contact"
        txtcontact_id_ft.Attributes.Add("tablename", sTable)
        txtcontact_id_ft.Attributes.Add("HiddenField", "hdncontact_id_ft")
        txtcompleted_by_id.Attributes.Add("HiddenField", "hdncompleted_by_id")
    End Sub
#End Region
#Region "Button Events"
    Protected Sub btnsearch_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnsearch.Click, btnreduce.Click, btnextend.Click
        Dim btn As Button
        btn = DirectCast(sender, Button)
        ' This works only while each button's ClientID equals its bare ID, with no
        ' naming-container prefix.
        Select Case btn.ClientID.ToUpper
            Case "BTNSEARCH"
                fp_SearchTask("NEW")
            Case "BTNREDUCE"
                fp_SearchTask("REDUCE")
            Case "BTNEXTEND"
                fp_SearchTask("EXTEND")
        End Select
    End Sub
#End Region
#Region "User Defined Function"
    Private Sub fp_SearchTask(ByVal pSearchType As String)
        Try
            Dim sGetPageName As String = "../ListForms/TaskList.aspx?requestFromSearch=true"
            If Search.gb_RequestFromReportCenter Then
                sGetPageName = Search.ReportCenterURL
            End If
            Dim obj As Search = New Search
            Dim dtSearchedData As DataTable
            obj.ListOfRelation.Add("project_phase")
            obj.ListOfRelation.Add("project")
            Dim sWhereClaus As String = String.Empty
            dtSearchedData = Nothing
            ' With no stored where clause there is nothing to extend or reduce, so the first
            ' search always runs as NEW.
            If Session("PreviousSearchQueryTask") = Nothing Then
                pSearchType = "NEW"
            End If
            If pSearchType = "EXTEND" Then
                Dim dtPreviousData As DataTable = Nothing
                If Session("dtPreviousSearchTableTask") Is Nothing Then
                    ' When no cached table exists, the previous result is rebuilt from the stored
                    ' where clause instead.
                    dtPreviousData = TypeHelper.gf_GetDataTable(Session("PreviousSearchQueryTask").ToString())
                Else
                    dtPreviousData = Session("dtPreviousSearchTableTask")
                End If
                ' The clause saved on the next line is whatever sWhereClaus holds after this call.
                dtSearchedData = obj.SearchResultSet(Me, TaskList.gs_SQL, "project_task", TaskList.gs_JoinClaus, String.Empty, sWhereClaus, "EXTEND", "")
                If dtSearchedData IsNot Nothing Then
                    Session("PreviousSearchQueryTask") = sWhereClaus
                    dtSearchedData.Merge(dtPreviousData)
                    ' ToTable(True) keeps only distinct rows, so rows found by both searches
                    ' appear once. For example, 3 previous rows plus 2 new rows that share 1 row
                    ' with them give 4 rows.
                    Session("dtPreviousSearchTableTask") = dtSearchedData.DefaultView.ToTable(True)
                    Search.SearchedDataTable = Session("dtPreviousSearchTableTask")
                Else
                    Search.SearchedDataTable = dtPreviousData
                End If
            ElseIf pSearchType = "REDUCE" Then
                Dim dtPreviousData As DataTable = Nothing
                If Session("dtPreviousSearchTableTask") Is Nothing Then
                    dtPreviousData = TypeHelper.gf_GetDataTable(Session("PreviousSearchQueryTask").ToString())
                Else
                    dtPreviousData = Session("dtPreviousSearchTableTask")
                End If
                dtSearchedData = obj.SearchResultSet(Me, TaskList.gs_SQL, "project_task", TaskList.gs_JoinClaus, String.Empty, sWhereClaus, "", "")
                If dtSearchedData IsNot Nothing Then
                    Session("PreviousSearchQueryTask") = sWhereClaus
                    Dim dt As DataTable = Nothing
                    ' Except with DataRowComparer compares field values and keeps the previous
                    ' rows the new search did not match. For example, previous rows A, B, C and
                    ' new rows B give A and C.
                    Dim result = dtPreviousData.AsEnumerable().Except(dtSearchedData.AsEnumerable(), DataRowComparer.Default)
                    ' CopyToDataTable throws on an empty sequence, hence the count check before
                    ' calling it.
                    If result IsNot Nothing AndAlso result.Count > 0 Then
                        dt = result.CopyToDataTable()
                    Else
                        ' If nothing remains, an empty table with the previous columns is stored
                        ' and shown.
                        dt = dtPreviousData.Clone()
                    End If
                    Session("dtPreviousSearchTableTask") = dt
                    If dt IsNot Nothing Then
                        Search.SearchedDataTable = dt
                    Else
                        Search.SearchedDataTable = dtPreviousData
                    End If
                    ' Only REDUCE fills the result set here; the other modes leave that to the
                    ' page they return to.
                    SearchedResultSet.FillSearchedResultSet(Me, "project_task", Search.SearchedDataTable)
                End If
            ElseIf pSearchType = "NEW" Then
                Session("PreviousSearchQueryTask") = Nothing
                dtSearchedData = obj.SearchResultSet(Me, TaskList.gs_SQL, "project_task", TaskList.gs_JoinClaus, String.Empty, sWhereClaus, "", "")
                Session("PreviousSearchQueryTask") = sWhereClaus
                ' Clearing the cached table makes a later EXTEND or REDUCE rebuild its base from
                ' the new where clause.
                Session("dtPreviousSearchTableTask") = Nothing
                Search.SearchedDataTable = dtSearchedData
            End If
            ' Saved so that Page_Load can restore these criteria the next time the page loads.
            Session("TaskSearchFindControl") = obj.PageControlsWithValues
            If bRequestFromReport Then
                Dim intSearchRecordCount As Integer = 0
                ' The count comes from the fresh search, not from the merged or reduced table.
                ' After a REDUCE that matched 2 of 5 previous rows, it reports 2.
                If Not IsNothing(dtSearchedData) Then
                    intSearchRecordCount = dtSearchedData.Rows.Count
                End If
                ClientScript.RegisterStartupScript(Me.Page.GetType(), "close", "<script>fp_SetRecordCount(" & intSearchRecordCount & ");</script>")
                ' The flag is reset so that later searches go to the task list unless the report
                ' center sets it again.
                Search.gb_RequestFromReportCenter = False
            Else
                ' Server.Transfer ends the current request with a ThreadAbortException, which the
                ' catch below rethrows unchanged.
                Server.Transfer(sGetPageName)
            End If

        Catch ex As Exception
            Throw
        End Try
    End Sub
#End Region
End Class
