' Runs the RFI search page. Page_Load rejects requests whose session ID no longer matches, tags
' the lookup textboxes, restores the previous criteria on first load and marks report-center
' requests. All three buttons share one handler that runs a new, extend or reduce search. Extend
' and reduce combine the fresh result with the previous one, taken from the cached session table
' or from re-running the stored query. The table placed in Search.SearchedDataTable then goes
' either to the report center as a record count or to the RFI list page through Server.Transfer.
Imports System.Data
Imports System.Web.UI
Imports System.Web.UI.WebControls
Public Class RFISearch
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Set in Page_Load, which runs before the button click events, so fp_SearchRFI sees it in the
    ''' same request.
    ''' </summary>
    Dim bRequestFromReport As Boolean

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' When the stored ID differs from the current SessionID, the timeout message is written
        ' and Response.End stops the request, so nothing below runs.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            Call gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        Dim strTableName As String
        strTableName = "rfi_contact"
        txtcontact_id_ft.Attributes.Add("tablename", strTableName)


        txtcontact_id_ft.Attributes.Add("tablename", strTableName)
        ' The contact lookup also names the hidden field that goes with it.
        txtcontact_id_ft.Attributes.Add("HiddenField", "hdncontact_id_ft")

        strTableName = "project"
        txtproject_name_ft.Attributes.Add("tablename", strTableName)
        txtproject_number_ft.Attributes.Add("tablename", strTableName)
        Try
            If Not IsPostBack Then
                ' The project security string is fetched once per session; fp_SearchRFI reads its
                ' character at index 56.
                If Session("ProjectSec") Is Nothing Then
                    Session("ProjectSec") = Security.gf_getSecurity(Security.SecModules.Projects)
                End If
                ' On first load, restores the control values that fp_SearchRFI saves under the
                ' same session key after each search.
                Search.gf_InitilizeControlsValues(Me, "RFISearchFindControl")
            End If

            ' The hidden field is added on every request, postbacks included, because a
            ' dynamically added control is not recreated on its own.
            If Search.gb_RequestFromReportCenter Then
                bRequestFromReport = True
                Dim hdn As New HiddenField
                hdn.ID = "requestFrom"
                hdn.Value = "report"
                pnlmain.Controls.Add(hdn)
            End If

        Catch ex As Exception

        End Try
    End Sub

    Protected Sub btnsearch_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnsearch.Click, btnreduce.Click, btnextend.Click
        Dim btn As Button = CType(sender, Button)
        Dim id As String = btn.ClientID.ToUpper
        ' The mode is chosen from the uppercased ClientID; an ID that matches none of the cases
        ' runs no search.
        Select Case id
            Case "BTNSEARCH"
                fp_SearchRFI("NEW")
            Case "BTNREDUCE"
                fp_SearchRFI("REDUCE")
            Case "BTNEXTEND"
                fp_SearchRFI("EXTEND")
        End Select
    End Sub

    Private Sub fp_SearchRFI(ByVal pSearchType As String)
        Try
            ' The default target keeps the caller's page query value; a report-center request
            ' replaces it with Search.ReportCenterURL.
            Dim RedirectURL As String = "../ListForms/RFIList.aspx?requestFromSearch=true&page=" & Request.QueryString("page")
            If Search.gb_RequestFromReportCenter Then
                RedirectURL = Search.ReportCenterURL
            End If
            Dim objTemplatesSearch As New Search
            objTemplatesSearch.ListOfRelation.Add("rfi_project")
            objTemplatesSearch.ListOfRelation.Add("project")

            Dim strSearchQuery As String = String.Empty
            Dim dtTemp As DataTable = Nothing
            Dim dtList As DataTable
            Dim TempWhereClause As String = String.Empty

            ' A "0" at position 56 limits results to RFIs created by the current user; single
            ' quotes in the user ID are doubled.
            If Session("ProjectSec")(56) = "0" Then
                TempWhereClause = " Where Rfi.created_by_id='" & Session("gs_user_id").ToString.Replace("'", "''") & "'"
            End If
            ' With no stored query there is nothing to extend or reduce, so either mode falls back
            ' to a new search.
            If Session("PreviousSearchQueryRFI") = Nothing Then pSearchType = "NEW"

            If pSearchType = "EXTEND" Then
                Dim OldResult As DataTable = Nothing
                If Session("dtPreviousSearchTableRFI") Is Nothing Then
                    OldResult = TypeHelper.gf_GetDataTable(Session("PreviousSearchQueryRFI").ToString)
                Else
                    OldResult = CType(Session("dtPreviousSearchTableRFI"), DataTable)
                End If

                dtTemp = objTemplatesSearch.SearchResultSet(Me, GlobalSQL.GetMainSQL(GlobalSQL.enModule.RFI, False, False), "rfi", GlobalSQL.GetMainSQL(GlobalSQL.enModule.RFI, True, False), TempWhereClause, strSearchQuery, "EXTEND", "")
                If Not dtTemp Is Nothing Then
                    Session("PreviousSearchQueryRFI") = strSearchQuery

                    ' Merge appends the old rows to the new ones, and ToTable(True) keeps distinct
                    ' rows only: new {A,B} plus old {B,C} gives {A,B,C}. If the search returns
                    ' Nothing, the old result is shown and the session is left unchanged.
                    dtTemp.Merge(OldResult)
                    Session("dtPreviousSearchTableRFI") = dtTemp.DefaultView.ToTable(True)
                    Search.SearchedDataTable = CType(Session("dtPreviousSearchTableRFI"), DataTable)
                Else
                    Search.SearchedDataTable = OldResult
                End If
            ElseIf pSearchType = "REDUCE" Then
                Dim PreviousSearchTable As DataTable = Nothing
                If Session("dtPreviousSearchTableRFI") Is Nothing Then
                    PreviousSearchTable = TypeHelper.gf_GetDataTable(Session("PreviousSearchQueryRFI").ToString)
                Else
                    PreviousSearchTable = CType(Session("dtPreviousSearchTableRFI"), DataTable)
                End If
                dtTemp = objTemplatesSearch.SearchResultSet(Me, GlobalSQL.GetMainSQL(GlobalSQL.enModule.RFI, False, False), "rfi", GlobalSQL.GetMainSQL(GlobalSQL.enModule.RFI, True, False), TempWhereClause, strSearchQuery, "", "")
                If Not dtTemp Is Nothing Then
                    Session("PreviousSearchQueryRFI") = strSearchQuery
                    dtList = Nothing
                    ' Except with DataRowComparer.Default compares rows by the values of all their
                    ' columns: previous {A,B,C} minus new {B} leaves {A,C}.
                    Dim query As IEnumerable(Of DataRow) = PreviousSearchTable.AsEnumerable().Except(dtTemp.AsEnumerable(), DataRowComparer.Default)

                    ' CopyToDataTable throws on an empty sequence, so an empty difference gives an
                    ' empty table with the previous columns.
                    If Not query Is Nothing AndAlso query.Count > 0 Then dtList = query.CopyToDataTable Else dtList = PreviousSearchTable.Clone()

                    Session("dtPreviousSearchTableRFI") = dtList

                    If Not dtList Is Nothing Then
                        Search.SearchedDataTable = dtList
                    Else
                        Search.SearchedDataTable = PreviousSearchTable
                    End If
                    SearchedResultSet.FillSearchedResultSet(Me, "rfi", Search.SearchedDataTable)
                End If
            ElseIf pSearchType = "NEW" Then
                ' A new search clears the cached table, so a later extend or reduce rebuilds the
                ' previous result from the stored query.
                Session("PreviousSearchQueryRFI") = Nothing
                dtTemp = objTemplatesSearch.SearchResultSet(Me, GlobalSQL.GetMainSQL(GlobalSQL.enModule.RFI, False, False), "rfi", GlobalSQL.GetMainSQL(GlobalSQL.enModule.RFI, True, False), TempWhereClause, strSearchQuery, "", "")
                Session("PreviousSearchQueryRFI") = strSearchQuery
                Session("dtPreviousSearchTableRFI") = Nothing
                Search.SearchedDataTable = dtTemp
            End If
            Session("RFISearchFindControl") = objTemplatesSearch.PageControlsWithValues
            Session("RFISearchFindControlHidden") = objTemplatesSearch.PageControlsWithHiddenFields

            If bRequestFromReport Then
                ' The count comes from dtTemp. For a reduce, that is the rows matched by the new
                ' criteria, not the rows left over. For an extend, Merge has already added the old
                ' rows, counted before duplicates are removed.
                Dim iRecordCount As Integer = 0
                If Not IsNothing(dtTemp) Then
                    iRecordCount = dtTemp.Rows.Count
                End If
                ClientScript.RegisterStartupScript(Me.Page.GetType(), "close", "<script>fp_SetRecordCount(" & iRecordCount & ");</script>")
                ' The flag is cleared so the next search is not treated as a report request unless
                ' it is set again.
                Search.gb_RequestFromReportCenter = False
            Else
                ' Server.Transfer runs the list page within this same request. It ends this page
                ' with a ThreadAbortException, which the catch block rethrows.
                Server.Transfer(RedirectURL)
            End If

        Catch ex As Exception
            Throw
        End Try

    End Sub


End Class
