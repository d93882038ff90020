' Searches finalized invoices. It checks the session, tags the lookup textboxes with their related
' tables, and on each button click runs an invoice search through the Search helper. A new search
' stores its query text in the session. Extend merges fresh results into the previous set and
' reduce removes fresh results from it, and both keep the combined table in the session for the
' next refinement. The control values are then saved, and the result either goes to the invoice
' list by server transfer or, when the page was opened from the report center, only its row count
' goes to a client script.
Imports System.Web.UI.WebControls
Public Class BillingSearch
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Set in Page_Load from Search.gb_RequestFromReportCenter, and read by fp_SearchBilling to
    ''' choose between reporting a count and transferring.
    ''' </summary>
    Dim bRequestFromReport As Boolean

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' A stored ID that differs from the current session ID is treated as an expired session,
        ' and Response.End stops the page before anything else runs.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        ' These hidden fields pass the product flavor and mode to client script.
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        Try
            If Not IsPostBack Then
                ' Saved values fill the controls only on first load, so input posted back by the
                ' user is not overwritten; fp_SearchBilling writes this same session key.
                Search.gf_InitilizeControlsValues(Me, "BillingSearchControl")
            End If

            ' The "requestFrom" field is added on every request, postbacks included, because
            ' controls added in code are not recreated automatically.
            If Search.gb_RequestFromReportCenter = True Then
                bRequestFromReport = True
                Dim hdn As New HiddenField
                hdn.ID = "requestFrom"
                hdn.Value = "report"
                pnlmain.Controls.Add(hdn)
            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' The tablename attribute names the table a lookup textbox searches, and HiddenField names the
    ''' field that receives the chosen ID for the three person lookups.
    ''' </summary>
    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        'set the value of tablename and hidden field for all relation search example project_leader
        Dim relatedTable As String = "project"
        txtproject_name_ft.Attributes.Add("tablename", relatedTable)
        txtproject_number_ft.Attributes.Add("tablename", relatedTable)
        txtproject_leader_id_fm.Attributes.Add("tablename", relatedTable)
        txtproject_leader_id_fm.Attributes.Add("HiddenField", "hdnproject_leader_id_fm")
        txtoriginator_id_fm.Attributes.Add("tablename", relatedTable)
        txtoriginator_id_fm.Attributes.Add("HiddenField", "hdnoriginator_id_fm")
        txtprinciple_id_fm.Attributes.Add("tablename", relatedTable)
        txtprinciple_id_fm.Attributes.Add("HiddenField", "hdnprinciple_id_fm")

        relatedTable = "contact"
        txtcontact_name_fm.Attributes.Add("tablename", relatedTable)

    End Sub
    Protected Sub btnsearch_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnextend.Click, btnsearch.Click, btnreduce.Click
        Dim btnsearch As Button = DirectCast(sender, Button)
        ' The match uses the upper-cased ClientID, so it works only while the buttons render with
        ' IDs that are exactly btnsearch, btnreduce and btnextend.
        Select Case btnsearch.ClientID.ToUpper
            Case "BTNSEARCH"
                Call fp_SearchBilling("NEW")
            Case "BTNREDUCE"
                Call fp_SearchBilling("REDUCE")
            Case "BTNEXTEND"
                Call fp_SearchBilling("EXTEND")
        End Select
    End Sub

    Private Sub fp_SearchBilling(ByVal pSearchType As String)
        Try
            Dim returnURL As String = "../ListForms/InvoiceList.aspx?requestFromSearch=true&ContactId=" + Request.QueryString("_id")
            ' ReturnPage is passed on when given and not empty; otherwise the list is told to
            ' return to Search.
            If IsNothing(Request.QueryString("ReturnPage")) = False And Request.QueryString("ReturnPage") <> String.Empty Then
                returnURL = returnURL + "&ReturnPage=" + Request.QueryString("ReturnPage")
            Else
                returnURL = returnURL + "&ReturnPage=Search"
            End If

            Dim objSearchLogic As New Search
            objSearchLogic.ListOfRelation.Add("invoice")
            objSearchLogic.ListOfRelation.Add("project")
            Dim strQuery As String = String.Empty


            Dim dtNewSearchResultSet As DataTable = Nothing
            ' With no stored previous query there is nothing to extend or reduce, so any button
            ' runs a new search.
            If Session("PreviousSearchQueryBill") = Nothing Then
                pSearchType = "NEW"
            End If
            If pSearchType = "EXTEND" Then
                Dim PreviousSearchUnion As DataTable = Nothing
                ' The cached table is used first; without it, the previous result is rebuilt by
                ' running the stored query text again.
                If IsNothing(Session("dtPreviousSearchTableBill")) = True Then
                    PreviousSearchUnion = TypeHelper.gf_GetDataTable(Session("PreviousSearchQueryBill").ToString)
                Else
                    PreviousSearchUnion = Session("dtPreviousSearchTableBill")
                End If

                dtNewSearchResultSet = objSearchLogic.SearchResultSet(Me, GlobalSQL.GetMainSQL(GlobalSQL.enModule.Invoice, False, False), "Invoice", GlobalSQL.GetMainSQL(GlobalSQL.enModule.Invoice, True, False), "", strQuery, "EXTEND", "")
                If Not IsNothing(dtNewSearchResultSet) Then
                    ' strQuery is stored after the call as the query text for the next extend or
                    ' reduce.
                    Session("PreviousSearchQueryBill") = strQuery
                    dtNewSearchResultSet.Merge(PreviousSearchUnion)
                    ' Merge appends the previous rows and ToTable(True) keeps distinct rows only:
                    ' 5 previous rows plus 3 new ones, 1 of them shared, give 7.
                    Session("dtPreviousSearchTableBill") = (dtNewSearchResultSet.DefaultView.ToTable(True))
                    Search.SearchedDataTable = Session("dtPreviousSearchTableBill")
                Else
                    ' A search that returns no table leaves the previous set shown unchanged.
                    Search.SearchedDataTable = PreviousSearchUnion
                End If

            ElseIf pSearchType = "REDUCE" Then
                Dim PreviousSearchUnion As DataTable = Nothing
                If IsNothing(Session("dtPreviousSearchTableBill")) = True Then
                    PreviousSearchUnion = TypeHelper.gf_GetDataTable(Session("PreviousSearchQueryBill").ToString)
                Else
                    PreviousSearchUnion = Session("dtPreviousSearchTableBill")
                End If
                dtNewSearchResultSet = objSearchLogic.SearchResultSet(Me, GlobalSQL.GetMainSQL(GlobalSQL.enModule.Invoice, False, False), "Invoice", GlobalSQL.GetMainSQL(GlobalSQL.enModule.Invoice, True, False), "", strQuery, "", "")
                Session("PreviousSearchQueryBill") = strQuery
                If Not IsNothing(dtNewSearchResultSet) Then
                    Session("PreviousSearchQueryBill") = strQuery
                    Dim dtResult As DataTable = Nothing
                    ' DataRowComparer.Default compares rows by all column values, so every
                    ' previous row equal to a new result is dropped: 5 previous rows and 2 matches
                    ' leave 3.
                    Dim rows = PreviousSearchUnion.AsEnumerable().Except(dtNewSearchResultSet.AsEnumerable(), DataRowComparer.Default)
                    Dim rowCount = If(rows Is Nothing, 0, rows.Count())
                    If rowCount > 0 Then
                        dtResult = rows.CopyToDataTable()
                    Else
                        dtResult = PreviousSearchUnion.Clone()
                    End If
                    ' When every row is removed, an empty table with the same columns is stored
                    ' and shown.
                    Session("dtPreviousSearchTableBill") = dtResult
                    If Not IsNothing(dtResult) Then
                        Search.SearchedDataTable = dtResult
                    Else
                        Search.SearchedDataTable = PreviousSearchUnion
                    End If
                    ' Only the reduce branch fills the shown result set here.
                    SearchedResultSet.FillSearchedResultSet(Me, "Invoice", Search.SearchedDataTable)
                End If
            ElseIf pSearchType = "NEW" Then
                Session("PreviousSearchQueryBill") = Nothing
                ' A new search is limited to finalized invoices, and the cached table is cleared
                ' so that a later extend or reduce rebuilds from the stored query.
                dtNewSearchResultSet = objSearchLogic.SearchResultSet(Me, GlobalSQL.GetMainSQL(GlobalSQL.enModule.Invoice, False, False), "Invoice", GlobalSQL.GetMainSQL(GlobalSQL.enModule.Invoice, True, False), " where invoice.flag_finalized=1", strQuery, "", "")
                Session("PreviousSearchQueryBill") = strQuery
                Session("dtPreviousSearchTableBill") = Nothing
                Search.SearchedDataTable = dtNewSearchResultSet
            End If

            Session("BillingSearchControl") = objSearchLogic.PageControlsWithValues

            If bRequestFromReport = True Then
                Dim iQty As Integer = 0
                If Not IsNothing(dtNewSearchResultSet) Then
                    ' The count is taken from the latest search only, not from the merged or
                    ' reduced set.
                    iQty = dtNewSearchResultSet.Rows.Count
                End If
                Me.ClientScript.RegisterStartupScript(Me.Page.GetType(), "close", "<script>fp_SetRecordCount(" & iQty & ");</script>")
                ' The flag is reset so that the next search transfers to the list instead.
                Search.gb_RequestFromReportCenter = False
            Else
                Server.Transfer(returnURL)
            End If

        Catch ex As Exception
            ' Server.Transfer ends the response with a ThreadAbortException, and rethrowing it
            ' here lets that exception propagate.
            Throw
        End Try

    End Sub

End Class
