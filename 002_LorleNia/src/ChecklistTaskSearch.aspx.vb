' Runs the task search form: on load it ends the response when the stored session ID differs from
' the current one, then initializes the filter controls from the "TaskSearchFindControl" session
' key and marks report center requests. Before render it tags the filter controls with table names
' and companion hidden fields. The three buttons share one handler that runs a new, extended or
' reduced search, keeping the last query text and result table in session so later searches can
' merge with or subtract from them. Results go to Search.SearchedDataTable, then the request moves
' to the task list, or, for report center requests, the row count goes to a client script.
Imports System.Web.UI.WebControls

Public Class ChecklistTaskSearch
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Instance field, so it starts False on every request; Page_Load sets it on postbacks too,
    ''' before the button handler reads it.
    ''' </summary>
    Dim bRequestFromReport As Boolean

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            ' Response.End stops the page here, so none of the steps below run for an expired
            ' session.
            Response.End()
        End If
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        ' Errors below are swallowed, so the date format info is still added even if
        ' initialization fails.
        Try
            If Not IsPostBack Then
                Search.gf_InitilizeControlsValues(Me, "TaskSearchFindControl")
            End If

            ''valid response with report center 
            If Search.gb_RequestFromReportCenter Then
                bRequestFromReport = True
                Dim hdn As New HiddenField()
                hdn.ID = "requestFrom"
                hdn.Value = "report"
                pnlmain.Controls.Add(hdn)
            End If

        Catch ex As Exception
        End Try
        AOCulture.gf_AddDateFormatInfo(Me)

    End Sub

    Private Sub Page_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
        Dim strTable As String
        strTable = "project"
        ' Each filter control is tagged with the table its value belongs to; "HiddenField" names
        ' the hidden control paired with a text box.
        txtproject_type_id_ft.Attributes.Add("tablename", strTable)
        txtproject_type_id_ft.Attributes.Add("HiddenField", "hdnproject_type_id")
        chkflag_billable_ft.Attributes.Add("tablename", strTable)
        chkflag_rfp_ft.Attributes.Add("tablename", strTable)
        chkflag_internal_ft.Attributes.Add("tablename", strTable)
        txtproject_number_ft.Attributes.Add("tablename", strTable)
        txtproject_Name_ft.Attributes.Add("tablename", strTable)
        txtproject_number_ft.Attributes.Add("MatchType", "exect")
        txtproject_Name_ft.Attributes.Add("MatchType", "exect")
        strTable = "project_phase"
        txtphase_name_ft.Attributes.Add("tablename", strTable)
        strTable = "project_task_type"
        txtdescription_ft.Attributes.Add("tablename", strTable)
        strTable = "project_task_user"
        txtuser_id_ft.Attributes.Add("tablename", strTable)
        txtuser_id_ft.Attributes.Add("HiddenField", "hdnuser_id_ft")
        strTable = "project_task_contact"
        txtcontact_id_ft.Attributes.Add("tablename", strTable)
        txtcontact_id_ft.Attributes.Add("HiddenField", "hdncontact_id_ft")
        ' This box gets a hidden field but no table name.
        txtcompleted_by_id.Attributes.Add("HiddenField", "hdncompleted_by_id")
    End Sub

    Protected Sub btnsearch_Click(sender As Object, e As EventArgs) Handles btnsearch.Click, btnextend.Click, btnreduce.Click
        Dim b As Button = DirectCast(sender, Button)
        ' Dispatch depends on the ClientID matching these IDs exactly after upper-casing; any
        ' other ID runs no search.
        Select Case b.ClientID.ToUpper
            Case "BTNSEARCH" : fp_SearchTask("NEW")
            Case "BTNREDUCE" : fp_SearchTask("REDUCE")
            Case "BTNEXTEND" : fp_SearchTask("EXTEND")
        End Select
    End Sub

    Private Sub fp_SearchTask(pSearchType As String)
        Try
            Dim strTargetURL As String = "../ListForms/TaskList.aspx?requestFromSearch=true"
            If Search.gb_RequestFromReportCenter Then
                strTargetURL = Search.ReportCenterURL
            End If

            Dim oSearch As New Search
            oSearch.ListOfRelation.Add("project_phase")
            oSearch.ListOfRelation.Add("project")

            Dim ls_Query = String.Empty
            Dim dt As DataTable = Nothing

            ' Without a stored query there is nothing to extend or reduce, so any button acts as a
            ' new search.
            If Session("PreviousSearchQueryTask") = Nothing Then
                pSearchType = "NEW"
            End If

            If pSearchType = "EXTEND" Then
                Dim dtExtendSearch As DataTable = Nothing
                ' The previous result comes from the session table when present, otherwise from
                ' running the stored query text again.
                If Session("dtPreviousSearchTableTask") Is Nothing Then
                    dtExtendSearch = TypeHelper.gf_GetDataTable(Session("PreviousSearchQueryTask").ToString())
                Else
                    dtExtendSearch = CType(Session("dtPreviousSearchTableTask"), DataTable)
                End If
                dt = oSearch.SearchResultSet(Me, _
                   GlobalSQL.GetMainSQL(GlobalSQL.enModule.Task), _
                   "project_task", _
                   GlobalSQL.GetMainSQL(GlobalSQL.enModule.Task, True), _
                   String.Empty, ls_Query, "EXTEND", "")
                If Not (dt Is Nothing) Then
                    Session("PreviousSearchQueryTask") = ls_Query
                    ' Merge appends the previous rows, and ToTable(True) keeps distinct rows:
                    ' previous {A,B,C} plus new {C,D} stores {A,B,C,D}.
                    dt.Merge(dtExtendSearch)
                    Session("dtPreviousSearchTableTask") = dt.DefaultView.ToTable(True)
                    Search.SearchedDataTable = CType(Session("dtPreviousSearchTableTask"), DataTable)
                Else
                    ' When the search returns no table, the previous result is shown and the
                    ' session is left unchanged.
                    Search.SearchedDataTable = dtExtendSearch
                End If
            ElseIf pSearchType = "REDUCE" Then
                Dim dtReduceSearch As DataTable = Nothing
                If Session("dtPreviousSearchTableTask") Is Nothing Then
                    dtReduceSearch = TypeHelper.gf_GetDataTable(Session("PreviousSearchQueryTask").ToString())
                Else
                    dtReduceSearch = CType(Session("dtPreviousSearchTableTask"), DataTable)
                End If
                dt = oSearch.SearchResultSet(Me, _
                   GlobalSQL.GetMainSQL(GlobalSQL.enModule.Task), _
                   "project_task", _
                   GlobalSQL.GetMainSQL(GlobalSQL.enModule.Task, True), _
                   String.Empty, ls_Query, "", "")
                If Not (dt Is Nothing) Then
                    Session("PreviousSearchQueryTask") = ls_Query
                    Dim dtnew As DataTable = Nothing
                    ' Except compares rows by column values and keeps previous rows absent from
                    ' the new result: previous {A,B,C} minus new {B} gives {A,C}.
                    Dim diffQuery = dtReduceSearch.AsEnumerable().Except(dt.AsEnumerable(), DataRowComparer.Default)
                    If Not (diffQuery Is Nothing) AndAlso (diffQuery.Count > 0) Then
                        dtnew = diffQuery.CopyToDataTable()
                    Else
                        ' When every previous row matched, an empty table with the previous columns
                        ' is stored and shown.
                        dtnew = dtReduceSearch.Clone()
                    End If
                    Session("dtPreviousSearchTableTask") = dtnew
                    If Not (dtnew Is Nothing) Then
                        Search.SearchedDataTable = dtnew
                    Else
                        Search.SearchedDataTable = dtReduceSearch
                    End If
                    ' Only the reduce path calls FillSearchedResultSet here.
                    SearchedResultSet.FillSearchedResultSet(Me, "project_task", Search.SearchedDataTable)
                End If
            ElseIf pSearchType = "NEW" Then
                Session("PreviousSearchQueryTask") = Nothing
                dt = oSearch.SearchResultSet(Me, _
                                             GlobalSQL.GetMainSQL(GlobalSQL.enModule.Task), _
                                             "project_task", _
                                             GlobalSQL.GetMainSQL(GlobalSQL.enModule.Task, True), _
                                             String.Empty, ls_Query, "", "")
                Session("PreviousSearchQueryTask") = ls_Query
                ' Clearing the stored table makes the next extend or reduce rebuild it from the
                ' new query text.
                Session("dtPreviousSearchTableTask") = Nothing
                Search.SearchedDataTable = dt
            End If
            ' Saves the entered filter values under the key that Page_Load passes when the page is
            ' next opened.
            Session("TaskSearchFindControl") = oSearch.PageControlsWithValues
            If bRequestFromReport Then
                Dim cnt As Integer = 0
                If Not IsNothing(dt) Then
                    ' The count comes from dt: for extend that is the merged table before
                    ' duplicates are removed, for reduce the new search result rather than the
                    ' reduced table.
                    cnt = dt.Rows.Count
                End If
                ClientScript.RegisterStartupScript(Me.Page.GetType(), "close", "<script>fp_SetRecordCount(" & cnt & ");</script>")
                ' The flag is reset so the next request is not treated as coming from the report
                ' center.
                Search.gb_RequestFromReportCenter = False
            Else
                ' Server.Transfer runs the target page within this same request.
                Server.Transfer(strTargetURL)
            End If
        Catch ex As Exception
            ' Throw rethrows the exception unchanged to the caller.
            Throw
        End Try
    End Sub
End Class
