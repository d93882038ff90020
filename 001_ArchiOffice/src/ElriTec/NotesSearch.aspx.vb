' Runs a notes search page. Page_Load rejects requests whose session ID check fails, tags the
' criteria text boxes with table names, restores saved criteria on first load and flags
' report-center requests. The three search buttons share one handler that calls fp_SearchNotes
' with NEW, REDUCE or EXTEND. That method runs the search, combines the result with the previous
' result cached in session, and saves the control values. It then either sends a record count back
' to the report center or transfers to the notes list page.
Imports ArchiOffice
Imports System.Data
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebControl
Imports System.Web.UI.HtmlControls
Namespace Global.ElriTec
Public Class NotesSearch
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Set in Page_Load for report-center requests and read in fp_SearchNotes to choose between the
    ''' count script and the transfer; a new page instance starts it as False on each request.
    ''' </summary>
    Dim bRequestFromReport As Boolean

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim sTablename As String
        Dim hidreqfrm As HiddenField

        ' When the stored ID differs from the current session ID, the expiry message is written
        ' and Response.End stops the request, so nothing below runs.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        sTablename = "note_contact"
        ' These attributes are rendered onto the text boxes' HTML; the contact box also names its
        ' hidden field, hdncontact_id_ft.
        txtcontact_id_ft.Attributes.Add("tablename", sTablename)
        txtcontact_id_ft.Attributes.Add("HiddenField", "hdncontact_id_ft")

        sTablename = "project"
        txtproject_number_ft.Attributes.Add("tablename", sTablename)
        txtproject_name_ft.Attributes.Add("tablename", sTablename)

        sTablename = "user_table"
        txtclc_user_name_ft.Attributes.Add("tablename", sTablename)

        Try

            If (Not IsPostBack) Then
                ' The project security value is fetched once and then reused from session;
                ' fp_SearchNotes reads it by index.
                If Session("ProjectSec") Is Nothing Then
                    Session("ProjectSec") = gf_getSecurity(SecModules.Projects)
                End If

                ' Restores the values that fp_SearchNotes saved under the NotesSearchFindControl
                ' key, so earlier criteria reappear.
                Search.gf_InitilizeControlsValues(Me, "NotesSearchFindControl")
            End If
            ' Runs on postbacks too, because a control added in code must be added again on every
            ' request to exist.
            If Search.gb_RequestFromReportCenter Then
                bRequestFromReport = True
                hidreqfrm = New HiddenField
                hidreqfrm.ID = "requestFrom"
                hidreqfrm.Value = "report"
                pnlmain.Controls.Add(hidreqfrm)
            End If

        Catch ex As Exception

        End Try

    End Sub

    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender

    End Sub
    'This Method is used to call the NotesList page to execute the query after serach button click
    Protected Sub btnsearch_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnsearch.Click, btnreduce.Click, btnextend.Click
        Dim senderButton As Button = CType(sender, Button)
        ' One handler serves all three buttons; the upper-cased ClientID picks the search mode.
        Select Case senderButton.ClientID.ToUpper
            Case "BTNSEARCH"
                fp_SearchNotes("NEW")
            Case "BTNREDUCE"
                fp_SearchNotes("REDUCE")
            Case "BTNEXTEND"
                fp_SearchNotes("EXTEND")
        End Select
    End Sub

    Protected Sub fp_SearchNotes(ByVal pSearchType As String)
        Dim rsReportdata As DataTable
        Dim objSearch As Search
        Dim strQueryForSearchCriteria As String
        Dim strQueryForListDisplay As String
        Dim strWhereClauseForSec As String
        Dim rsPerviousTable As DataTable
        Dim rsPreviousTable As DataTable
        Dim diff As IEnumerable(Of DataRow)
        Dim rsMergedTable As DataTable
        Dim iRptRecCount As Integer

        Try
            ' The incoming page value is passed on to the list page.
            strQueryForListDisplay = "../ListForms/NotesList.aspx?requestFromSearch=true&page=" & Request.QueryString("page")

            If Search.gb_RequestFromReportCenter = True Then
                strQueryForListDisplay = Search.ReportCenterURL
            End If

            objSearch = New Search
            objSearch.ListOfRelation.Add("user_table")
            objSearch.ListOfRelation.Add("note_project")
            objSearch.ListOfRelation.Add("project")
            objSearch.ListOfRelation.Add("pref_note_type")

            strQueryForSearchCriteria = String.Empty
            rsReportdata = Nothing

            strWhereClauseForSec = String.Empty


            ' When the security string has "0" at index 38, results are limited to notes created
            ' by the current user.
            If Session("ProjectSec")(38) = "0" Then
                ' Single quotes in the user id are doubled so it stays inside the SQL string
                ' literal.
                strWhereClauseForSec = " Where Notes.created_by_id='" & Session("gs_user_id").ToString.Replace("'", "''") & "'"
            End If
            ' With no stored previous query, REDUCE and EXTEND fall back to a NEW search.
            If Session("PreviousSearchQueryNotes") = Nothing Then
                pSearchType = "NEW"
            End If
            If pSearchType = "EXTEND" Then
                rsPerviousTable = Nothing

                ' The cached result table is used first; otherwise the stored query text is run
                ' again to rebuild it.
                If Session("dtPreviousSearchTableNotes") Is Nothing Then
                    rsPerviousTable = TypeHelper.gf_GetDataTable(Session("PreviousSearchQueryNotes").ToString)

                Else
                    rsPerviousTable = CType(Session("dtPreviousSearchTableNotes"), DataTable)
                End If

                rsReportdata = objSearch.SearchResultSet(Me, NotesList.gs_SQL, "note", NotesList.gs_JoinClaus, strWhereClauseForSec, strQueryForSearchCriteria, "EXTEND", "")

                If Not rsReportdata Is Nothing Then
                    Session("PreviousSearchQueryNotes") = strQueryForSearchCriteria
                    rsReportdata.Merge(rsPerviousTable)
                    ' ToTable(True) keeps distinct rows across all columns, so previous rows A,B
                    ' merged with new rows B,C give A,B,C.
                    Session("dtPreviousSearchTableNotes") = rsReportdata.DefaultView.ToTable(True)
                    Search.SearchedDataTable = CType(Session("dtPreviousSearchTableNotes"), DataTable)
                Else
                    ' When the new search returns nothing, the previous result is shown and the
                    ' cache is left unchanged.
                    Search.SearchedDataTable = rsPerviousTable
                End If

            ElseIf pSearchType = "REDUCE" Then

                rsPreviousTable = Nothing

                If Session("dtPreviousSearchTableNotes") Is Nothing Then
                    rsPreviousTable = TypeHelper.gf_GetDataTable(Session("PreviousSearchQueryNotes").ToString)
                Else
                    rsPreviousTable = CType(Session("dtPreviousSearchTableNotes"), DataTable)
                End If


                rsReportdata = objSearch.SearchResultSet(Me, NotesList.gs_SQL, "note", NotesList.gs_JoinClaus, strWhereClauseForSec, strQueryForSearchCriteria, "", "")

                Session("PreviousSearchQueryNotes") = strQueryForSearchCriteria
                If Not rsReportdata Is Nothing Then
                    Session("PreviousSearchQueryNotes") = strQueryForSearchCriteria
                    rsMergedTable = Nothing

                    ' Keeps the previous rows that have no equal row in the new result, comparing
                    ' every column value; previous A,B,C with new B leaves A,C.
                    diff = rsPreviousTable.AsEnumerable().Except(rsReportdata.AsEnumerable(), DataRowComparer.Default())

                    If (Not diff Is Nothing AndAlso diff.Count() > 0) Then
                        rsMergedTable = diff.CopyToDataTable()
                    Else
                        rsMergedTable = rsPreviousTable.Clone()
                    End If
                    ' When every previous row matches, the cached table is set to an empty table
                    ' with the same columns, and the display shows no rows.
                    Session("dtPreviousSearchTableNotes") = rsMergedTable

                    If Not rsMergedTable Is Nothing Then
                        Search.SearchedDataTable = rsMergedTable
                    Else
                        Search.SearchedDataTable = rsPreviousTable
                    End If
                    SearchedResultSet.FillSearchedResultSet(Me, "note", Search.SearchedDataTable)
                End If

            ElseIf pSearchType = "NEW" Then

                Session("PreviousSearchQueryNotes") = Nothing

                ' A NEW search adds more relation tables to the four above before it runs.
                objSearch.ListOfRelation.AddRange(New String() {"note_project", "note_contact", "project", "user_table", "value_lists_values", "note"})

                rsReportdata = objSearch.SearchResultSet(Me, NotesList.gs_SQL, "note", NotesList.gs_JoinClaus, strWhereClauseForSec, strQueryForSearchCriteria, "", "")

                Session("PreviousSearchQueryNotes") = strQueryForSearchCriteria
                ' Clearing the cached table makes a later EXTEND or REDUCE rebuild it from the
                ' stored query.
                Session("dtPreviousSearchTableNotes") = Nothing
                Search.SearchedDataTable = rsReportdata
            End If
            ' These session keys are the ones Page_Load reads to refill the controls.
            Session("NotesSearchFindControl") = objSearch.PageControlsWithValues
            Session("NotesSearchFindControlHidden") = objSearch.PageControlsWithHiddenFields


            If bRequestFromReport Then
                iRptRecCount = 0
                If Not (IsNothing(rsReportdata)) Then
                    ' The count is 0 when the search returned no table.
                    iRptRecCount = rsReportdata.Rows.Count()
                End If
                ' The client function fp_SetRecordCount receives the row count of this search's
                ' result.
                ClientScript.RegisterStartupScript(Page.GetType(), "close", "<script>fp_SetRecordCount(" & iRptRecCount & ");</script>")
                ' The flag is reset so later requests are no longer treated as report-center
                ' requests.
                Search.gb_RequestFromReportCenter = False
            Else
                ' Server.Transfer hands execution to the list page on the server and ends this
                ' page by raising an abort exception, which the Catch below throws again.
                Server.Transfer(strQueryForListDisplay)
            End If

        Catch ex As Exception
            Throw
        End Try

    End Sub

End Class
End Namespace
