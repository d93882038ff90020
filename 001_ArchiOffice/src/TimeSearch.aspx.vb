' The page collects time-entry search criteria and turns them into a result table that the time
' list page reads from shared search state. On load it turns away expired sessions, restores
' earlier criteria and applies a custom department label. Before rendering, it tags criteria
' controls with table names and match types for the search engine. The three buttons run one
' search routine in NEW, EXTEND or REDUCE mode, which keeps the last query text and the combined
' table in session so later searches can build on them. It then either redirects to the list page
' or, for the report center, sends the row count to client script.
Imports System.Web.UI.WebControls
Imports System.Web.HttpContext
Imports System.Linq

Public Class TimeSearch
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Set in Page_Load, which runs before the click handlers, and read at the end of fp_SearchTime
    ''' to choose between reporting a count and redirecting.
    ''' </summary>
    Dim bRequestFromReport As Boolean

    Protected Sub Page_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        ' A stored ID that differs from the current session ID counts as an expired session, and
        ' Response.End stops the request once the message is written.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Me.Response.Write(gs_SessionExpireMessageRoot)
            Me.Response.End()

        End If
    
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        Try
            ' Saved criteria are restored only on the first load, so values posted back by the
            ' user are not overwritten; the key matches the one written after each search.
            If IsPostBack = False Then
                Search.gf_InitilizeControlsValues(Me, "TimeSearchFindControl")
                fp_getDepartmentCustomLabel()
            End If
            ' The requestFrom hidden field lets client script see that this search was opened from
            ' the report center.
            If Search.gb_RequestFromReportCenter = True Then
                bRequestFromReport = True
                Dim objhdnFld As New HiddenField
                objhdnFld.ID = "requestFrom"
                objhdnFld.Value = "report"
                pnlmain.Controls.Add(objhdnFld)
            End If
        Catch ex As Exception

        End Try
    End Sub

    Protected Sub fp_getDepartmentCustomLabel()
        Dim strSQL As String
        Dim strDeptName As String
        ' A non-empty department preference replaces the label text; a null or empty result keeps
        ' the label's default text.
        strSQL = "Select department FROM preferences WHERE ol_client_id = " & Session("gs_ol_client") & ";"
        strDeptName = gf_ExecuteQueryScalar(strSQL, CType(System.Web.HttpContext.Current.Session("cnGlobal"), System.Data.SqlClient.SqlConnection))
        If strDeptName IsNot Nothing AndAlso strDeptName <> "" Then
            Me.lblProjDepartment.Text = strDeptName
        End If
    End Sub
    Private Sub Page_PreRender(sender As Object, e As System.EventArgs) Handles Me.PreRender
        ' The tablename attribute pairs each criteria control with the table that holds its
        ' column.
        Dim strTable As String = "project"
        Me.txtstatus_fm.Attributes.Add("tablename", strTable)
        Me.rdoproject_type_display_ft.Attributes.Add("tablename", strTable)
        Me.txtproject_name_fm.Attributes.Add("tablename", strTable)
        Me.txtproject_number_fm.Attributes.Add("tablename", strTable)
        Me.txtclc_project_type_name_fm.Attributes.Add("tablename", strTable)
        Me.txtdepartment_fm.Attributes.Add("tablename", strTable)

        strTable = "value_lists_values"
        ' Only this second assignment takes effect, so the principle control is tagged with
        ' Project.
        strTable = "Project"


        Me.txtprinciple_id_fm.Attributes.Add("tablename", strTable)
        strTable = "project_job_code"

        Me.rdoflag_cap_ft.Attributes.Add("tablename", strTable)
        strTable = "user_table"
        Me.txtclc_user_name_ft.Attributes.Add("tablename", strTable)
        ' These four controls carry a MatchType attribute and the other criteria controls do not.
        Me.txthours.Attributes.Add("MatchType", "exect")
        Me.txtproject_number_fm.Attributes.Add("MatchType", "exect")
        Me.txtstatus_fm.Attributes.Add("MatchType", "exect")
        Me.txtdepartment_fm.Attributes.Add("MatchType", "exect")

    End Sub

    ''' <summary>
    ''' One handler serves all three buttons; the upper-cased client ID picks the mode, and an ID
    ''' matching none of the three does nothing.
    ''' </summary>
    Protected Sub btnsearch_Click(sender As Object, e As System.EventArgs) Handles btnsearch.Click, btnextend.Click, btnreduce.Click


        Dim btnClicked As Button = DirectCast(sender, Button)
        Dim strBtnID As String = btnClicked.ClientID.ToUpper ' btnsearch,btnreduce, or btnextend

        If strBtnID = "BTNSEARCH" Then
            fp_SearchTime("NEW")
            Exit Sub
        End If
        If strBtnID = "BTNREDUCE" Then
            fp_SearchTime("REDUCE")
            Exit Sub
        End If
        If strBtnID = "BTNEXTEND" Then
            fp_SearchTime("EXTEND")
            Exit Sub
        End If
    End Sub

    Private Sub fp_SearchTime(ByVal pSearchType As String)
        Try
            Dim strFullPathListPageName As String
            strFullPathListPageName = "../TimeExpense/TEList.aspx?Page=Time&requestFromSearch=true"
            Dim SearchEngine As New Search
            SearchEngine.ListOfRelation.Add("user_table")
            SearchEngine.ListOfRelation.Add("project_job_code")
            SearchEngine.ListOfRelation.Add("project")
            Dim strQuery As String = String.Empty
            Dim rsSearch As DataTable = Nothing
            ' Every search is limited to the current client, and a user who lacks either view_all
            ' or view_hours_all is further limited to their own entries, with apostrophes doubled.
            Dim strSearchCriteria As String = "WHERE time_expense.ol_client_id = " & Session("gs_ol_client") & " "
            If Not (Security.gf_GetOneSecurity(Security.SecModules.TimeExpense, "view_all") AndAlso Security.gf_GetOneSecurity(Security.SecModules.TimeExpense, "view_hours_all")) Then
                strSearchCriteria += "AND time_expense.user_id='" + Session("gs_user_id").ToString().Replace("'", "''") + "' "
            End If
            ' With no earlier query in session, EXTEND and REDUCE both fall back to a NEW search.
            If Session("PreviousSearchQueryTime") = Nothing Then pSearchType = "NEW"
            If pSearchType = "EXTEND" Then 'Union
                Dim rsPreviousSearch As DataTable = Nothing
                ' The combined table cached by an earlier EXTEND or REDUCE is preferred; otherwise
                ' the stored query text is run again.
                If Session("dtPreviousSearchTableTime") Is Nothing Then
                    rsPreviousSearch = TypeHelper.gf_GetDataTable(Session("PreviousSearchQueryTime").ToString)
                Else
                    rsPreviousSearch = DirectCast(Session("dtPreviousSearchTableTime"), DataTable)
                End If

                rsSearch = SearchEngine.SearchResultSet(Me, TEList.gs_SQL, "time_expense", TEList.gs_JoinSQL, strSearchCriteria, strQuery, "EXTEND", "")
                If rsSearch IsNot Nothing Then
                    Session("PreviousSearchQueryTime") = strQuery
                    ' Keying both tables on time_expense_id makes Merge match rows by ID: previous
                    ' IDs 1,2 merged into new IDs 2,3 give 1,2,3 with row 2 once.
                    rsSearch.PrimaryKey = {rsSearch.Columns("time_expense_id")}
                    rsPreviousSearch.PrimaryKey = {rsPreviousSearch.Columns("time_expense_id")}
                    rsSearch.Merge(rsPreviousSearch)

                    Session("dtPreviousSearchTableTime") = rsSearch.DefaultView.ToTable 'Once we got data table containing union so overwrite session value with this union so if any other search in future extend it will union with this DT
                    Search.SearchedDataTable = DirectCast(Session("dtPreviousSearchTableTime"), DataTable)
                Else
                    ' When the new search returns nothing, the earlier results stand unchanged.
                    Search.SearchedDataTable = rsPreviousSearch
                End If
            ElseIf pSearchType = "REDUCE" Then 'Except: the new matches are taken out of the previous results
                Dim rsPreviousSearch As DataTable = Nothing
                If Session("dtPreviousSearchTableTime") Is Nothing Then
                    rsPreviousSearch = TypeHelper.gf_GetDataTable(Session("PreviousSearchQueryTime").ToString)
                Else
                    rsPreviousSearch = DirectCast(Session("dtPreviousSearchTableTime"), DataTable)
                End If

                rsSearch = SearchEngine.SearchResultSet(Me, TEList.gs_SQL, "time_expense", TEList.gs_JoinSQL, strSearchCriteria, strQuery, "", "")
                If rsSearch IsNot Nothing Then
                    Session("PreviousSearchQueryTime") = strQuery
                    Dim dtRes As DataTable = Nothing
                    ' DataRowComparer compares every column value, so previous rows 1,2,3 minus
                    ' new match 2 leave 1,3.
                    Dim results = rsPreviousSearch.AsEnumerable().Except(rsSearch.AsEnumerable, DataRowComparer.Default)
                    ' The Count check is needed because CopyToDataTable throws on an empty
                    ' sequence.
                    If (results IsNot Nothing AndAlso results.Count > 0) Then
                        dtRes = results.CopyToDataTable()
                    Else
                        dtRes = rsPreviousSearch.Clone()
                    End If
                    ' When nothing remains, an empty table with the same columns is stored and
                    ' shown.
                    Session("dtPreviousSearchTableTime") = dtRes
                    If dtRes Is Nothing = False Then
                        Search.SearchedDataTable = dtRes
                    Else
                        Search.SearchedDataTable = rsPreviousSearch
                    End If
                    ' This call appears only in the REDUCE branch.
                    SearchedResultSet.FillSearchedResultSet(Me, "time_expense", Search.SearchedDataTable)

                End If

            ElseIf pSearchType = "NEW" Then
                ' NEW drops the cached table, so a later EXTEND or REDUCE starts again from the
                ' stored query.
                Session("PreviousSearchQueryTime") = Nothing
                rsSearch = SearchEngine.SearchResultSet(Me, TEList.gs_SQL, "time_expense", TEList.gs_JoinSQL, strSearchCriteria, strQuery, "", "")
                Session("PreviousSearchQueryTime") = strQuery
                Session("dtPreviousSearchTableTime") = Nothing
                Search.SearchedDataTable = rsSearch
            End If
            ' Saved under the same key that Page_Load reads, so the criteria reappear on the next
            ' visit.
            Session("TimeSearchFindControl") = SearchEngine.PageControlsWithValues

            If bRequestFromReport = True Then
                Dim recordCount As Integer = 0
                If Not IsNothing(rsSearch) Then
                    ' Because Merge adds into rsSearch, an EXTEND count includes the earlier rows,
                    ' while a REDUCE count is the new matches rather than what remains.
                    recordCount = rsSearch.Rows.Count
                End If
                ClientScript.RegisterStartupScript(Me.Page.GetType(), "close", "<script>fp_SetRecordCount(" & recordCount & ");</script>")
                ' Clearing the flag lets the next search redirect normally.
                Search.gb_RequestFromReportCenter = False
            Else
                If Search.gb_RequestFromReportCenter = False Then
                    Response.Redirect(strFullPathListPageName)
                End If
            End If

        Catch ex As Exception
            ' A bare Throw passes the exception on with its original stack trace.
            Throw
        End Try
    End Sub

End Class
