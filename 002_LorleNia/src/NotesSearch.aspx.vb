' Notes search page: on load it turns away requests whose session no longer matches, tags the
' lookup textboxes with their source tables, and on first load restores the filter values from the
' last search. The search, reduce and extend buttons all go to fp_SearchNotes, which runs the
' search and combines it with the previous result kept in session under "PreviousSearchQueryNotes"
' and "dtPreviousSearchTableNotes". It then hands the result to the notes list page, or for
' report-center requests writes a record count back to the client.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.HttpRequest
Public Class NotesSearch
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Set in Page_Load and read in fp_SearchNotes; Load runs before the click handlers, so the
    ''' flag is already set when a search runs in the same request.
    ''' </summary>
    Dim bRequestFromReport As Boolean

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Response.End stops the page here, so nothing below runs for a session that does not
        ' match.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        Dim sSearchTable As String = "note_contact"
        ' These become HTML attributes on the rendered textboxes; the project number and project
        ' name boxes share the project table.
        txtcontact_id_ft.Attributes.Add("tablename", sSearchTable)
        txtcontact_id_ft.Attributes.Add("HiddenField", "hdncontact_id_ft")

        sSearchTable = "project"
        txtproject_number_ft.Attributes.Add("tablename", sSearchTable)
        txtproject_name_ft.Attributes.Add("tablename", sSearchTable)

        sSearchTable = "user_table"
        txtclc_user_name_ft.Attributes.Add("tablename", sSearchTable)

        Try
            If (Not IsPostBack) Then
                ' Security is fetched once per session and cached; fp_SearchNotes reads entry 38
                ' of it.
                If (Session("ProjectSec") Is Nothing) Then
                    Session("ProjectSec") = Security.gf_getSecurity(Security.SecModules.Projects)
                End If
                ' Restores the filter values that fp_SearchNotes saves under
                ' "NotesSearchFindControl" after each search.
                Search.gf_InitilizeControlsValues(Me, "NotesSearchFindControl")
            End If
            If Search.gb_RequestFromReportCenter Then
                bRequestFromReport = True
                ' The hidden field is added on every request, postbacks included, so it is present
                ' whenever the report-center flag is set.
                Dim hdnRequestFrom As HiddenField = New HiddenField
                hdnRequestFrom.ID = "requestFrom"
                hdnRequestFrom.Value = "report"
                pnlmain.Controls.Add(hdnRequestFrom)
            End If
        Catch ex As Exception
        End Try
    End Sub
    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
    End Sub
    Protected Sub btnsearch_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnsearch.Click, btnreduce.Click, btnextend.Click

        Dim btn As Button = CType(sender, Button)
        ' Matching is on the upper-cased ClientID, so it works only while the buttons' client IDs
        ' have no container prefix.
        Dim sbtnName As String = btn.ClientID.ToUpper
        Select Case sbtnName
            Case "BTNSEARCH"
                fp_SearchNotes("NEW")
                Exit Select
            Case "BTNREDUCE"
                fp_SearchNotes("REDUCE")
                Exit Select
            Case "BTNEXTEND"
                fp_SearchNotes("EXTEND")
                Exit Select
        End Select
    End Sub
    Protected Sub fp_SearchNotes(ByVal pSearchType As String)
        Try

            Dim SearchPagePath As String
            ' The incoming page number is passed on to the list page.
            SearchPagePath = "../ListForms/NotesList.aspx?requestFromSearch=true&page=" + Request.QueryString("page")
            If Search.gb_RequestFromReportCenter = True Then
                SearchPagePath = Search.ReportCenterURL
            End If
            Dim objSearch As New Search()
            objSearch.ListOfRelation.Add("user_table")
            objSearch.ListOfRelation.Add("note_project")
            objSearch.ListOfRelation.Add("project")
            objSearch.ListOfRelation.Add("pref_note_type")
            Dim sSearchQuery As String = String.Empty
            Dim dt As DataTable = Nothing
            Dim sSearchField As String = String.Empty

            ' When entry 38 of project security is "0", results are limited to notes created by
            ' the current user; quotes in the user id are doubled for the SQL literal.
            If Session("ProjectSec")(38) = "0" Then 'view own only 
                sSearchField = " Where Notes.created_by_id='" & Session("gs_user_id").ToString.Replace("'", "''") & "'"
            End If

            ' With no previous query there is nothing to extend or reduce, so either request runs
            ' as a new search.
            If Session("PreviousSearchQueryNotes") = Nothing Then
                pSearchType = "NEW"
            End If

            If pSearchType = "EXTEND" Then
                Dim dtPrevSearch As DataTable = Nothing
                ' The cached result table is used if present; otherwise the stored query text is
                ' run again.
                If Session("dtPreviousSearchTableNotes") Is Nothing Then
                    dtPrevSearch = TypeHelper.gf_GetDataTable(Session("PreviousSearchQueryNotes").ToString)
                Else
                    dtPrevSearch = CType(Session("dtPreviousSearchTableNotes"), DataTable)
                End If
                dt = objSearch.SearchResultSet(Me, GlobalSQL.GetMainSQL(GlobalSQL.enModule.Note, False, False), "note", GlobalSQL.GetMainSQL(GlobalSQL.enModule.Note, True, False), sSearchField, sSearchQuery, "EXTEND", "")
                If dt IsNot Nothing Then
                    Session("PreviousSearchQueryNotes") = sSearchQuery
                    ' Merging and then calling ToTable(True) drops rows that match in every
                    ' column: 5 previous rows plus 3 new rows, 2 of them shared, give 6.
                    dt.Merge(dtPrevSearch)
                    Session("dtPreviousSearchTableNotes") = dt.DefaultView.ToTable(True)
                    Search.SearchedDataTable = CType(Session("dtPreviousSearchTableNotes"), DataTable)
                Else
                    Search.SearchedDataTable = dtPrevSearch
                End If

            ElseIf pSearchType = "REDUCE" Then 'reduce
                Dim dtSearchResults As DataTable = Nothing
                If Session("dtPreviousSearchTableNotes") Is Nothing Then
                    dtSearchResults = TypeHelper.gf_GetDataTable(Session("PreviousSearchQueryNotes").ToString)
                Else
                    dtSearchResults = CType(Session("dtPreviousSearchTableNotes"), DataTable)
                End If
                dt = objSearch.SearchResultSet(Me, GlobalSQL.GetMainSQL(GlobalSQL.enModule.Note, False, False), "note", GlobalSQL.GetMainSQL(GlobalSQL.enModule.Note, True, False), sSearchField, sSearchQuery, "", "")
                Session("PreviousSearchQueryNotes") = sSearchQuery
                If dt IsNot Nothing Then
                    Session("PreviousSearchQueryNotes") = sSearchQuery
                    Dim dtnew As DataTable = Nothing
                    ' Except with DataRowComparer compares rows by column values and keeps
                    ' previous rows that the new search did not return: 10 previous rows, 4 of
                    ' them matched now, leave 6.
                    Dim result As IEnumerable(Of DataRow) = dtSearchResults.AsEnumerable().Except(dt.AsEnumerable(), DataRowComparer.Default)
                    If result IsNot Nothing AndAlso result.Count > 0 Then
                        dtnew = result.CopyToDataTable()
                    Else
                        dtnew = dtSearchResults.Clone()
                    End If
                    ' When no rows remain, an empty table with the same columns is stored and
                    ' shown.
                    Session("dtPreviousSearchTableNotes") = dtnew
                    If dtnew IsNot Nothing Then
                        Search.SearchedDataTable = dtnew
                    Else
                        Search.SearchedDataTable = dtSearchResults
                    End If
                    ' Only this branch fills the searched result set here before the transfer.
                    SearchedResultSet.FillSearchedResultSet(Me, "note", Search.SearchedDataTable)
                End If


            ElseIf pSearchType = "NEW" Then 'new
                ' The cleared query is set again after the search; the extra relations repeat some
                ' of those added above.
                Session("PreviousSearchQueryNotes") = Nothing
                objSearch.ListOfRelation.AddRange(New String() {"note_project", "note_contact", "project", "user_table", "value_lists_values", "note"})
                dt = objSearch.SearchResultSet(Me, GlobalSQL.GetMainSQL(GlobalSQL.enModule.Note, False, False), "note", GlobalSQL.GetMainSQL(GlobalSQL.enModule.Note, True, False), sSearchField, sSearchQuery, "", "")
                Session("PreviousSearchQueryNotes") = sSearchQuery
                ' Clearing the cached table makes a later extend or reduce rebuild the previous
                ' result from the stored query.
                Session("dtPreviousSearchTableNotes") = Nothing
                Search.SearchedDataTable = dt
            End If
            ' These values let Page_Load restore the filters on the next visit.
            Session("NotesSearchFindControl") = objSearch.PageControlsWithValues
            Session("NotesSearchFindControlHidden") = objSearch.PageControlsWithHiddenFields
            If bRequestFromReport = True Then
                Dim iCount As Integer = 0
                If Not IsNothing(dt) Then
                    iCount = dt.Rows.Count
                End If
                ' The client receives the row count, or 0 when the search returned no table; the
                ' flag is then reset so the next request is not treated as coming from the report
                ' center.
                ClientScript.RegisterStartupScript(Me.Page.[GetType](), "close", "<script>fp_SetRecordCount(" & iCount & ");</script>")
                Search.gb_RequestFromReportCenter = False
            Else
                ' Server.Transfer runs the list page in the same request, and the browser URL
                ' stays on this page.
                Server.Transfer(SearchPagePath)
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

End Class
