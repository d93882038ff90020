' Runs the billing search page, which searches finalized invoices. Page_Load checks the session
' and restores saved control values, and each of the three search buttons sends a search type to
' fp_SearchBilling. That method keeps the last query text and result table in session under
' "PreviousSearchQueryBill" and "dtPreviousSearchTableBill", so EXTEND adds rows to the previous
' result and REDUCE removes rows from it. It then either sends a record count to the report center
' through script or transfers to the invoice list.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient

Partial Public Class BillingSearch
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Set in Page_Load whenever Search.gb_RequestFromReportCenter is true, and read later in
    ''' fp_SearchBilling to choose between the record-count script and the transfer.
    ''' </summary>
    Dim bRequestFromReport As Boolean

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A session whose stored ID no longer matches the current SessionID gets the expiry
        ' message, and Response.End stops the request before any search code runs.
        If Session("ID") <> Session.SessionID Then 'Session Expired
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        Try
            ' Saved control values are loaded only on the first request, because view state keeps
            ' them across postbacks.
            If Not IsPostBack Then
                Search.gf_InitilizeControlsValues(Me, "BillingSearchControl")
            End If
            ' The hidden "requestFrom" field is added again on every request while the flag holds,
            ' because a dynamically added control does not survive a postback by itself.
            If Search.gb_RequestFromReportCenter Then
                bRequestFromReport = True
                Dim hdnCtrl As New System.Web.UI.WebControls.HiddenField
                hdnCtrl.ID = "requestFrom"
                hdnCtrl.Value = "report"
                pnlmain.Controls.Add(hdnCtrl)
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub Page_PreRender(sender As Object, e As System.EventArgs) Handles Me.PreRender

        ' These values render as HTML attributes on each text box, naming the table it searches
        ' and, for person lookups, the hidden field that holds the chosen ID.
        Dim sTableName As String = "project"
        txtproject_name_ft.Attributes.Add("tablename", sTableName)
        txtproject_number_ft.Attributes.Add("tablename", sTableName)
        txtproject_leader_id_fm.Attributes.Add("tablename", sTableName)
        txtproject_leader_id_fm.Attributes.Add("HiddenField", "hdnproject_leader_id_fm")
        txtoriginator_id_fm.Attributes.Add("tablename", sTableName)
        txtoriginator_id_fm.Attributes.Add("HiddenField", "hdnoriginator_id_fm")
        txtprinciple_id_fm.Attributes.Add("tablename", sTableName)
        txtprinciple_id_fm.Attributes.Add("HiddenField", "hdnprinciple_id_fm")

        sTableName = "contact"
        txtcontact_name_fm.Attributes.Add("tablename", sTableName)

    End Sub

    Protected Sub btnsearch_Click(sender As Object, e As EventArgs) Handles btnsearch.Click, btnreduce.Click, btnextend.Click
        Dim button As Button = CType(sender, Button)
        ' The match uses the rendered ClientID, so it depends on the buttons rendering exactly as
        ' btnsearch, btnreduce and btnextend.
        Dim sClientId As String = button.ClientID.ToUpper
        If sClientId = "BTNSEARCH" Then
            fp_SearchBilling("NEW")
        ElseIf sClientId = "BTNREDUCE" Then
            fp_SearchBilling("REDUCE")
        ElseIf sClientId = "BTNEXTEND" Then
            fp_SearchBilling("EXTEND")
        End If
    End Sub

    Private Sub fp_SearchBilling(pSearchType As String)

        Dim dtImportResult As DataTable
        Dim objSearch As Search
        Try
            ' The invoice list gets the "_id" query value as ContactId, and ReturnPage falls back
            ' to "Search" when the caller gave none.
            Dim sReturnPage As String = "../ListForms/InvoiceList.aspx?requestFromSearch=true&ContactId=" + Request.QueryString("_id")
            If Request.QueryString("ReturnPage") IsNot Nothing And Request.QueryString("ReturnPage") <> String.Empty Then
                sReturnPage = sReturnPage + "&ReturnPage=" + Request.QueryString("ReturnPage")
            Else
                sReturnPage = sReturnPage + "&ReturnPage=Search"
            End If
            objSearch = New Search
            objSearch.ListOfRelation.Add("invoice")
            objSearch.ListOfRelation.Add("project")
            Dim sSearchQuery As String = String.Empty
            dtImportResult = Nothing
            ' With no previous query stored, any type falls back to NEW, so EXTEND and REDUCE
            ' always have a prior result to work with.
            If Session("PreviousSearchQueryBill") = Nothing Then
                pSearchType = "NEW"
            End If
            If pSearchType = "EXTEND" Then
                Dim dtSearchCriteria As DataTable = Nothing
                ' The previous rows come from the stored table, or are rebuilt from the stored
                ' query text when NEW has cleared that table.
                If Session("dtPreviousSearchTableBill") Is Nothing Then
                    dtSearchCriteria = TypeHelper.gf_GetDataTable(Session("PreviousSearchQueryBill").ToString)
                Else
                    dtSearchCriteria = CType(Session("dtPreviousSearchTableBill"), DataTable)
                End If
                dtImportResult = objSearch.SearchResultSet(Me, InvoiceList.gs_SQL, "Invoice", CStr(InvoiceList.gs_JoinClaus),
                                                      String.Empty, sSearchQuery, pSearchType, "")
                If dtImportResult IsNot Nothing Then
                    Session("PreviousSearchQueryBill") = sSearchQuery
                    dtImportResult.Merge(dtSearchCriteria)
                    ' Merge followed by ToTable(True) removes duplicates: previous rows A,B plus
                    ' new rows B,C give A,B,C.
                    Session("dtPreviousSearchTableBill") = dtImportResult.DefaultView.ToTable(True)
                    Search.SearchedDataTable = CType(Session("dtPreviousSearchTableBill"), DataTable)
                Else
                    ' When the new search returns Nothing, the previous rows stay in place and the
                    ' session is left as it was.
                    Search.SearchedDataTable = dtSearchCriteria
                End If

            ElseIf pSearchType = "REDUCE" Then
                Dim dtSearchCriteria As DataTable = Nothing
                If Session("dtPreviousSearchTableBill") Is Nothing Then
                    dtSearchCriteria = TypeHelper.gf_GetDataTable(Session("PreviousSearchQueryBill").ToString)
                Else
                    dtSearchCriteria = CType(Session("dtPreviousSearchTableBill"), DataTable)
                End If
                dtImportResult = objSearch.SearchResultSet(Me, InvoiceList.gs_SQL, "Invoice", CStr(InvoiceList.gs_JoinClaus),
                                                       String.Empty, sSearchQuery, "", "")
                Session("PreviousSearchQueryBill") = sSearchQuery
                If dtImportResult IsNot Nothing Then
                    Session("PreviousSearchQueryBill") = sSearchQuery
                    Dim dtSearchResult As DataTable = dtSearchCriteria.Clone()
                    ' Except compares every column value, so previous rows A,B,C minus new rows B
                    ' leave A,C; both tables need the same column layout.
                    Dim dtReduceSearchResult = dtSearchCriteria.AsEnumerable().Except(dtImportResult.AsEnumerable(), DataRowComparer.Default)
                    ' CopyToDataTable throws on an empty sequence, so the column-only clone is
                    ' kept in that case.
                    If dtReduceSearchResult IsNot Nothing AndAlso dtReduceSearchResult.Count > 0 Then
                        dtSearchResult = dtReduceSearchResult.CopyToDataTable
                    End If
                    ' If every row was removed, the stored table is an empty table with the
                    ' previous columns.
                    Session("dtPreviousSearchTableBill") = dtSearchResult
                    If dtSearchResult IsNot Nothing Then
                        Search.SearchedDataTable = dtSearchResult
                    Else
                        Search.SearchedDataTable = dtSearchCriteria
                    End If
                    SearchedResultSet.FillSearchedResultSet(Me, "Invoice", Search.SearchedDataTable)
                End If
            ElseIf pSearchType = "NEW" Then
                Session("PreviousSearchQueryBill") = Nothing
                ' NEW always limits results to finalized invoices and clears the stored table, so
                ' the next EXTEND or REDUCE rebuilds the prior rows from the query text.
                dtImportResult = objSearch.SearchResultSet(Me, InvoiceList.gs_SQL, "Invoice", CStr(InvoiceList.gs_JoinClaus),
                                                       " where invoice.flag_finalized=1", sSearchQuery, "", "")
                Session("PreviousSearchQueryBill") = sSearchQuery
                Session("dtPreviousSearchTableBill") = Nothing
                Search.SearchedDataTable = dtImportResult
            End If

            ' Saved here so that gf_InitilizeControlsValues can refill the criteria on the next
            ' first load.
            Session("BillingSearchControl") = objSearch.PageControlsWithValues

            If bRequestFromReport Then
                Dim iRecordCount As Integer = 0
                If Not IsNothing(dtImportResult) Then
                    ' The count covers only this search's raw result, not the merged or reduced
                    ' table.
                    iRecordCount = dtImportResult.Rows.Count
                End If
                ClientScript.RegisterStartupScript(Page.GetType(), "close", "<script>fp_SetRecordCount(" & iRecordCount & ");</script>")
                ' The flag is reset so that later searches transfer to the invoice list unless the
                ' report center sets it again.
                Search.gb_RequestFromReportCenter = False
            Else
                ' Server.Transfer ends the request by raising a ThreadAbortException, and the
                ' Catch passes it on unchanged.
                Server.Transfer(sReturnPage)
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

End Class
