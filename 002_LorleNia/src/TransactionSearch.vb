''' <summary>
''' Runs a transaction search whose results go either to the transaction list or back to a calling
''' report center. Page_Load checks the session, tags autocomplete fields and restores saved
''' criteria; the three buttons route into fp_SearchTransactions as NEW, EXTEND or REDUCE. The
''' session keys PreviousSearchQueryTransaction and dtPreviousSearchTableTransaction carry the last
''' query and accumulated table between postbacks, so EXTEND and REDUCE build on an earlier NEW
''' search. The chosen table is published through Search.SearchedDataTable.
''' </summary>
Public Class TransactionSearch
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Set in Page_Load for report-center requests; read after a search to return a record count
    ''' instead of transferring to the list.
    ''' </summary>
    Dim bRequestFromReport As Boolean

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim hdfvar As System.Web.UI.WebControls.HiddenField
        ' A stored ID that differs from the current SessionID counts as expired, and Response.End
        ' stops the page before any control is touched.
        If Session.Item("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        'Set attributes for project name and number search fields which are tagged on jquery autocomplete
        txtproject_name_ft.Attributes.Add("tablename", "project")
        txtproject_number_ft.Attributes.Add("tablename", "project")
        txtproject_number_ft.Attributes.Add("autocomplete", "off")

        txtcontact_name_fm.Attributes.Add("tablename", "contact")
        Try
            If Not IsPostBack Then
                ' The key matches the one fp_SearchTransactions saves PageControlsWithValues
                ' under, so criteria from the last search are restored on first load.
                Call Search.gf_InitilizeControlsValues(Me, "TransactionSearchFindControl")
            End If
            If Search.gb_RequestFromReportCenter Then
                bRequestFromReport = True
                ' The hidden field requestFrom=report is added to the panel so the rendered page
                ' carries the report-center mode.
                hdfvar = New System.Web.UI.WebControls.HiddenField()
                hdfvar.ID = "requestFrom"
                hdfvar.Value = "report"
                pnlmain.Controls.Add(hdfvar)
            End If
        Catch ex As Exception

        End Try
    End Sub

    Protected Sub btnsearch_Click(sender As Object, e As EventArgs) Handles btnsearch.Click, btnextend.Click, btnreduce.Click
        Dim btnSender As System.Web.UI.WebControls.Button = DirectCast(sender, System.Web.UI.WebControls.Button)
        ' This matches only when ClientID equals the bare button ID; a naming-container prefix
        ' makes every branch miss and no search runs.
        Dim sElement = btnSender.ClientID.ToUpper
        If sElement = "BTNSEARCH" Then
            fp_SearchTransactions("NEW")
        ElseIf sElement = "BTNREDUCE" Then
            fp_SearchTransactions("REDUCE")
        ElseIf sElement = "BTNEXTEND" Then
            fp_SearchTransactions("EXTEND")
        End If
    End Sub

    Private Sub fp_SearchTransactions(ByVal pSearchType As String)
        Const cs_QUERY_STRING_FROM_SEARCH As String = "requestFromSearch"
        Const cs_QUERY_STRING_CURRENT_PAGE As String = "Page"
        Try

            Dim sRedirectURL As String = "../ListForms/TransactionList.aspx?" & cs_QUERY_STRING_FROM_SEARCH & "=true"
            ' The current Page query value is appended to whichever URL was chosen, so paging
            ' carries over.
            If Search.gb_RequestFromReportCenter Then sRedirectURL = Search.ReportCenterURL
            If Not Request.QueryString(cs_QUERY_STRING_CURRENT_PAGE) Is Nothing AndAlso Not Request.QueryString(cs_QUERY_STRING_CURRENT_PAGE) = "" Then
                sRedirectURL &= "&" & cs_QUERY_STRING_CURRENT_PAGE & "=" & Request.QueryString(cs_QUERY_STRING_CURRENT_PAGE)
            End If
            Dim oSearch As New Search
            Dim dt As DataTable
            oSearch.ListOfRelation.Add("project")
            Dim sSearchQuery As String = String.Empty
            dt = Nothing
            ' Without a stored query there is nothing to extend or reduce, so any mode falls back
            ' to a fresh search.
            If Session("PreviousSearchQueryTransaction") = Nothing Then pSearchType = "NEW" 'If count search amount for EXTEND then the session is lost then we need to reopen the list from search again.
            If pSearchType = "EXTEND" Then
                Dim dtPrevious As DataTable = Nothing
                ' The cached table is preferred; if only the query survives, the previous results
                ' are rebuilt by running it again.
                If Session("dtPreviousSearchTableTransaction") Is Nothing Then
                    dtPrevious = TypeHelper.gf_GetDataTable(Session("PreviousSearchQueryTransaction").ToString)
                Else
                    dtPrevious = Session("dtPreviousSearchTableTransaction")
                End If
                ' sSearchQuery starts empty and after the call holds the query saved as the
                ' previous one.
                dt = oSearch.SearchResultSet(Me, GlobalSQL.GetMainSQL(GlobalSQL.enModule.Transaction, False, False), "transaction_table", GlobalSQL.GetMainSQL(GlobalSQL.enModule.Transaction, True, False), String.Empty, sSearchQuery, "EXTEND", "")

                If Not dt Is Nothing Then
                    Session("PreviousSearchQueryTransaction") = sSearchQuery
                    ' Merging then taking distinct rows unions old and new: previous {A,B} and new
                    ' {B,C} give {A,B,C}. A Nothing result leaves the previous table in use and
                    ' the session unchanged.
                    dt.Merge(dtPrevious)
                    Session("dtPreviousSearchTableTransaction") = dt.DefaultView.ToTable(True)
                    Search.SearchedDataTable = Session("dtPreviousSearchTableTransaction")
                Else
                    Search.SearchedDataTable = dtPrevious
                End If
            ElseIf pSearchType = "REDUCE" Then
                Dim dtPrevious As DataTable = Nothing
                If Session("dtPreviousSearchTableTransaction") Is Nothing Then
                    dtPrevious = TypeHelper.gf_GetDataTable(Session("PreviousSearchQueryTransaction").ToString)
                Else
                    dtPrevious = Session("dtPreviousSearchTableTransaction")
                End If
                dt = oSearch.SearchResultSet(Me, GlobalSQL.GetMainSQL(GlobalSQL.enModule.Transaction, False, False), "transaction_table", GlobalSQL.GetMainSQL(GlobalSQL.enModule.Transaction, True, False), String.Empty, sSearchQuery, "", "")
                If Not dt Is Nothing Then
                    Session("PreviousSearchQueryTransaction") = sSearchQuery
                    Dim dtsearched As DataTable = Nothing
                    Dim result = _
                        dtPrevious.AsEnumerable().Except(dt.AsEnumerable(), DataRowComparer.Default)
                    If Not result Is Nothing AndAlso result.Count > 0 Then
                        dtsearched = result.CopyToDataTable
                    Else
                        ' CopyToDataTable throws on an empty sequence, so an empty clone with the
                        ' same columns is used when every row was removed.
                        dtsearched = dtPrevious.Clone()
                    End If
                    Session("dtPreviousSearchTableTransaction") = dtsearched
                    If Not dtsearched Is Nothing Then
                        Search.SearchedDataTable = dtsearched
                    Else
                        Search.SearchedDataTable = dtPrevious
                    End If
                    Call SearchedResultSet.FillSearchedResultSet(Me, "transaction_table", Search.SearchedDataTable)
                End If
            ElseIf pSearchType = "NEW" Then
                ' Clearing the stored query and cached table makes a later EXTEND or REDUCE start
                ' from this result.
                Session("PreviousSearchQueryTransaction") = Nothing
                dt = oSearch.SearchResultSet(Me, GlobalSQL.GetMainSQL(GlobalSQL.enModule.Transaction, False, False), "transaction_table", GlobalSQL.GetMainSQL(GlobalSQL.enModule.Transaction, True, False), String.Empty, sSearchQuery, "", "")
                Session("PreviousSearchQueryTransaction") = sSearchQuery
                Session("dtPreviousSearchTableTransaction") = Nothing
                Search.SearchedDataTable = dt
            End If

            Session("TransactionSearchFindControl") = oSearch.PageControlsWithValues
            If bRequestFromReport Then
                Dim iCnt As Integer = 0
                ' The count comes from dt, the latest query's own result, and is 0 when that
                ' search returned Nothing.
                If Not IsNothing(dt) Then iCnt = dt.Rows.Count

                ClientScript.RegisterStartupScript(Page.GetType, "close", "<script>fp_SetRecordCount(" & iCnt & ");</script>")
                ' Resetting the shared flag and exiting skips the transfer, so the report center
                ' receives only the count.
                Search.gb_RequestFromReportCenter = False
                Exit Sub
            End If

            ' Server.Transfer serves the target page within this request; the catch block rethrows
            ' anything raised here unchanged.
            Server.Transfer(sRedirectURL)

        Catch ex As Exception
            Throw
        End Try
    End Sub
End Class
