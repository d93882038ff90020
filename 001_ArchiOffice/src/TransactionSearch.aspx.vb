' Collects transaction search criteria, runs the search through the Search helper, and then either
' forwards to the transaction list or, for report center requests, passes a row count to client
' script. Page_Load turns away requests whose stored session ID does not match and restores saved
' criteria on first load. It also marks requests that come from the report center. The three
' buttons share one handler, which picks NEW, EXTEND or REDUCE. fp_SearchTransactions combines the
' new result with the previous query and table kept in session under
' "PreviousSearchQueryTransaction" and "dtPreviousSearchTableTransaction".
Imports System.Web.UI.WebControls

Public Class TransactionSearch
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Set during Load on every request, before any click handler runs; fp_SearchTransactions reads
    ''' it to choose between a startup script and Server.Transfer.
    ''' </summary>
    Private bRequestFromReport As Boolean ' To check whether request is from report center or not, Ex- from Project Treiving Report
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A mismatch ends the response here, so nothing below runs for an expired session.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        'Adding two line for finding flavors& Product Mode
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        'Adding title to show table name
        txtproject_name_ft.Attributes.Add("tablename", "project")
        txtproject_number_ft.Attributes.Add("tablename", "project")
        txtproject_number_ft.Attributes.Add("autocomplete", "off")

        txtcontact_name_fm.Attributes.Add("tablename", "contact")

        ' Any exception in this block is caught and ignored, so the page still renders, possibly
        ' without restored values or the report flag.
        Try
            If Not IsPostBack Then
                ' Restores the control values that fp_SearchTransactions saved under the same
                ' session key, only on first load so posted values are not overwritten.
                Search.gf_InitilizeControlsValues(Me, "TransactionSearchFindControl")
            End If


            If Search.gb_RequestFromReportCenter Then
                bRequestFromReport = True
                ' Adds a hidden "requestFrom" field with the value "report" to pnlmain.
                Dim oHiddenField As New HiddenField
                oHiddenField.ID = "requestFrom"
                oHiddenField.Value = "report"
                pnlmain.Controls.Add(oHiddenField)
            End If

        Catch ex As Exception

        End Try
    End Sub
    Protected Sub btnsearch_Click(sender As Object, e As EventArgs) Handles btnsearch.Click, btnextend.Click, btnreduce.Click
        Dim btnSearchClicked As Button
        btnSearchClicked = CType(sender, Button)
        'Search Tranction from the given Search Criteria
        Select Case btnSearchClicked.ClientID.ToUpper()
            Case "BTNSEARCH"
                fp_SearchTransactions("NEW")
            Case "BTNREDUCE"
                fp_SearchTransactions("REDUCE")
            Case "BTNEXTEND"
                fp_SearchTransactions("EXTEND")
        End Select
    End Sub
    Private Sub fp_SearchTransactions(ByVal pSearchType As String)

        Try
            Dim StrRedirect As String
            StrRedirect = "../ListForms/TransactionList.aspx?requestFromSearch=true"
            If Search.gb_RequestFromReportCenter Then
                StrRedirect = Search.ReportCenterURL
            End If

            ' Appended with "&" because the default URL already carries a query string.
            If Request.QueryString("Page") IsNot Nothing AndAlso Request.QueryString("Page") <> "" Then
                StrRedirect = StrRedirect + "&Page=" + Request.QueryString("Page")
            End If

            Dim mysearch As New Search
            mysearch.ListOfRelation.Add("project")
            Dim strQuery As String = String.Empty
            Dim oPreviousTable As DataTable = Nothing

            ' With no previous query, EXTEND and REDUCE both fall back to a fresh search.
            If Session("PreviousSearchQueryTransaction") = Nothing Then
                pSearchType = "NEW"
            End If


            'Code added to search as combinde search
            If pSearchType = "EXTEND" Then
                Dim dtPreviousTable As DataTable = Nothing
                ' Uses the cached table if there is one; otherwise it rebuilds the table by
                ' running the saved query again.
                If Session("dtPreviousSearchTableTransaction") Is Nothing Then
                    dtPreviousTable = TypeHelper.gf_GetDataTable(Session("PreviousSearchQueryTransaction").ToString())
                Else
                    dtPreviousTable = CType(Session("dtPreviousSearchTableTransaction"), DataTable)
                End If
                oPreviousTable = mysearch.SearchResultSet(Me, TransactionListf.gs_SQL, "transaction_table", TransactionListf.gs_JoinClaus, String.Empty, strQuery, "EXTEND", "")

                If Not oPreviousTable Is Nothing Then
                    Session("PreviousSearchQueryTransaction") = strQuery
                    ' ToTable(True) below keeps only rows that are distinct across all columns:
                    ' previous rows {A,B,C} merged with new rows {C,D} give {A,B,C,D}.
                    oPreviousTable.Merge(dtPreviousTable)
                    ''Set the session to the searched unique data table
                    Session("dtPreviousSearchTableTransaction") = oPreviousTable.DefaultView.ToTable(True)
                    Search.SearchedDataTable = CType(Session("dtPreviousSearchTableTransaction"), DataTable)
                Else
                    ' If the new search returns Nothing, the previous result stays as the current
                    ' one.
                    Search.SearchedDataTable = dtPreviousTable
                End If

            ElseIf pSearchType = "REDUCE" Then ' To reduce the searched data table
                Dim dtPreviousTable As DataTable = Nothing
                If Session("dtPreviousSearchTableTransaction") Is Nothing Then
                    dtPreviousTable = TypeHelper.gf_GetDataTable(Session("PreviousSearchQueryTransaction").ToString())
                Else
                    dtPreviousTable = CType(Session("dtPreviousSearchTableTransaction"), DataTable)
                End If
                oPreviousTable = mysearch.SearchResultSet(Me, TransactionListf.gs_SQL, "transaction_table", TransactionListf.gs_JoinClaus, String.Empty, strQuery, "", "")

                If Not oPreviousTable Is Nothing Then

                    Session("PreviousSearchQueryTransaction") = strQuery
                    Dim dtDifference As DataTable = Nothing
                    ' DataRowComparer compares column values, so this keeps the previous rows that
                    ' are absent from the new result: {A,B,C} minus {B} gives {A,C}.
                    Dim differenceQuery = dtPreviousTable.AsEnumerable().Except(oPreviousTable.AsEnumerable(), DataRowComparer.Default)

                    If differenceQuery IsNot Nothing AndAlso differenceQuery.Count > 0 Then
                        dtDifference = differenceQuery.CopyToDataTable()
                    Else
                        ' CopyToDataTable throws on an empty sequence, so an empty clone with the
                        ' same columns is used instead.
                        dtDifference = dtPreviousTable.Clone()
                    End If

                    'Set the session to the searched unique data table
                    Session("dtPreviousSearchTableTransaction") = dtDifference

                    If Not dtDifference Is Nothing Then
                        Search.SearchedDataTable = dtDifference
                    Else
                        Search.SearchedDataTable = dtPreviousTable
                    End If
                    SearchedResultSet.FillSearchedResultSet(Me, "transaction_table", Search.SearchedDataTable)
                End If

            ElseIf pSearchType = "NEW" Then
                ' The saved query is cleared before the search so that strQuery is the only query
                ' stored afterwards.
                Session("PreviousSearchQueryTransaction") = Nothing
                oPreviousTable = mysearch.SearchResultSet(Me, TransactionListf.gs_SQL, "transaction_table", TransactionListf.gs_JoinClaus, String.Empty, strQuery, "", "")
                Session("PreviousSearchQueryTransaction") = strQuery
                ' Clearing the cached table makes a later EXTEND or REDUCE rebuild from the new
                ' query.
                Session("dtPreviousSearchTableTransaction") = Nothing
                Search.SearchedDataTable = oPreviousTable
            End If
            ' Page_Load reads these saved values back the next time the page is opened.
            Session("TransactionSearchFindControl") = mysearch.PageControlsWithValues

            If bRequestFromReport Then
                Dim iRecordCount As Integer = 0
                If Not IsNothing(oPreviousTable) Then
                    ' The count comes from oPreviousTable, which is the merged table in EXTEND and
                    ' the new search result in REDUCE, not the difference.
                    iRecordCount = oPreviousTable.Rows.Count
                End If
                ClientScript.RegisterStartupScript(Page.GetType(), "close", "<script>fp_SetRecordCount(" & iRecordCount & ");</script>")
                ' Reset so that later searches go to the list page.
                Search.gb_RequestFromReportCenter = False
            Else
                Server.Transfer(StrRedirect)
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub
End Class
