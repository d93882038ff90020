' Runs the time-entry search form and hands its results on to the time list or to the report
' center. On load it requires the stored session ID to match the current one, or it writes an
' expiry message and ends the response. On the first request it restores saved control values and
' the department label. The search, reduce and extend buttons all call fp_SearchTime, which keeps
' the last criteria and result table in session so that a later extend can merge with them and a
' later reduce can subtract from them.
Imports Microsoft.VisualBasic
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports System.IO
Imports System.Linq
Imports System.Web
Imports System.Web.HttpContext
Imports System.Web.Security
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.WebControls
Partial Public Class TimeSearch
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Set during load when the shared Search report-center flag is on, and read after a search to
    ''' choose between reporting a row count to the client and redirecting.
    ''' </summary>
    Dim bRequestFromReport As Boolean

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load


        'Checking if user is already logged in or not by checking session id
        If Session("ID") <> Session.SessionID Then
            ' Response.End stops page processing, so nothing below runs for an expired session.
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        Try
            If Not IsPostBack Then
                Search.gf_InitilizeControlsValues(Me, "TimeSearchFindControl")
                fp_getDepartmentCustomLabel()

            End If
            If Search.gb_RequestFromReportCenter Then
                bRequestFromReport = True
                ' A dynamically added control has to be added again on every request, so this runs
                ' on postbacks too and not only on the first load.
                Dim hdnreq As New WebControls.HiddenField
                hdnreq.ID = "requestFrom"
                hdnreq.Value = "report"
                Me.pnlmain.Controls.Add(hdnreq)

            End If
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Replaces the department label with the client's custom caption from preferences, and keeps
    ''' the markup's default text when the query returns Nothing or an empty string.
    ''' </summary>
    Protected Sub fp_getDepartmentCustomLabel()
        Dim strsql As String = "Select department FROM preferences WHERE ol_client_id = " & Session("gs_ol_client") & ";"
        Dim lbldepartment As String = gf_ExecuteQueryScalar(strsql, HttpContext.Current.Session("cnGlobal"))
        If lbldepartment IsNot Nothing AndAlso lbldepartment <> "" Then
            lblProjDepartment.Text = lbldepartment
        End If
    End Sub
    ''' <summary>
    ''' Runs after the click handlers, so these table-name and match-type attributes are written
    ''' into every rendered page.
    ''' </summary>
    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender

        Dim sTablename As String = "project"
        Me.txtstatus_fm.Attributes.Add("tablename", sTablename)
        Me.rdoproject_type_display_ft.Attributes.Add("tablename", sTablename)
        Me.txtproject_name_fm.Attributes.Add("tablename", sTablename)
        Me.txtproject_number_fm.Attributes.Add("tablename", sTablename)
        Me.txtclc_project_type_name_fm.Attributes.Add("tablename", sTablename)
        Me.txtdepartment_fm.Attributes.Add("tablename", sTablename)

        sTablename = "value_lists_values"
        sTablename = "Project"
        Me.txtprinciple_id_fm.Attributes.Add("tablename", sTablename)

        sTablename = "project_job_code"
        Me.rdoflag_cap_ft.Attributes.Add("tablename", sTablename)

        sTablename = "user_table"
        Me.txtclc_user_name_ft.Attributes.Add("tablename", sTablename)
        Me.txthours.Attributes.Add("MatchType", "exect")
        Me.txtproject_number_fm.Attributes.Add("MatchType", "exect")
        Me.txtstatus_fm.Attributes.Add("MatchType", "exect")
        Me.txtdepartment_fm.Attributes.Add("MatchType", "exect")
    End Sub


    ''' <summary>
    ''' One handler serves three buttons and picks the search mode from the clicked button's
    ''' ClientID.
    ''' </summary>
    Protected Sub btnsearch_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnsearch.Click, btnreduce.Click, btnextend.Click
        Dim btn As Button = CType(sender, Button)

        Select Case btn.ClientID.ToUpper
            Case "BTNSEARCH"
                fp_SearchTime("NEW")
            Case "BTNREDUCE"
                fp_SearchTime("REDUCE")
            Case "BTNEXTEND"
                fp_SearchTime("EXTEND")
        End Select
    End Sub
    Private Sub fp_SearchTime(ByVal pSearchType As String)
        Try
            Dim sRedirectPath As String = "../TimeExpense/TEList.aspx?Page=Time&requestFromSearch=true"
            Dim objSearch As New Search()
            objSearch.ListOfRelation.Add("user_table")
            objSearch.ListOfRelation.Add("project_job_code")
            objSearch.ListOfRelation.Add("project")

            Dim sqlCriteria As String = String.Empty
            Dim dtSearchData As DataTable = Nothing

            ' Without stored criteria there is nothing to extend or reduce, so any button acts as
            ' a new search.
            If Session("PreviousSearchQueryTime") = Nothing Then
                pSearchType = "NEW"
            End If
            If pSearchType = "EXTEND" Then
                Dim dtPreviousSearchData As DataTable = Nothing
                If Session("dtPreviousSearchTableTime") Is Nothing Then
                    dtPreviousSearchData = TypeHelper.gf_GetDataTable(Session("PreviousSearchQueryTime").ToString())
                Else
                    dtPreviousSearchData = Session("dtPreviousSearchTableTime")
                End If

                ' sqlCriteria is stored in session after this call, so whatever value it holds
                ' once SearchResultSet returns becomes the criteria for the next extend or reduce.
                dtSearchData = objSearch.SearchResultSet(Me, GlobalSQL.GetMainSQL(GlobalSQL.enModule.TE, False, False), "time_expense", GlobalSQL.GetMainSQL(GlobalSQL.enModule.TE, True, False), "WHERE time_expense.ol_client_id = 1 ", sqlCriteria, "EXTEND", "")

                If dtSearchData IsNot Nothing Then
                    Session("PreviousSearchQueryTime") = sqlCriteria
                    ' Merge matches rows on these keys, so a row found by both searches appears
                    ' once and takes its values from the previous table. For example, 3 new rows
                    ' and 4 previous rows sharing one time_expense_id give 6 rows.
                    dtSearchData.PrimaryKey = New DataColumn() {dtSearchData.Columns("time_expense_id")}
                    dtPreviousSearchData.PrimaryKey = New DataColumn() {dtPreviousSearchData.Columns("time_expense_id")}
                    dtSearchData.Merge(dtPreviousSearchData)

                    Session("dtPreviousSearchTableTime") = dtSearchData.DefaultView.ToTable
                    Search.SearchedDataTable = Session("dtPreviousSearchTableTime")

                Else
                    Search.SearchedDataTable = dtPreviousSearchData
                End If

            ElseIf pSearchType = "REDUCE" Then
                Dim dtPreviousSearchData As DataTable = Nothing
                If Session("dtPreviousSearchTableTime") Is Nothing Then
                    dtPreviousSearchData = TypeHelper.gf_GetDataTable(Session("PreviousSearchQueryTime").ToString())
                Else
                    dtPreviousSearchData = Session("dtPreviousSearchTableTime")
                End If

                dtSearchData = objSearch.SearchResultSet(Me, GlobalSQL.GetMainSQL(GlobalSQL.enModule.TE, False, False), "time_expense", GlobalSQL.GetMainSQL(GlobalSQL.enModule.TE, True, False), "WHERE time_expense.ol_client_id = 1 ", sqlCriteria, "", "")

                If dtSearchData IsNot Nothing Then
                    Session("PreviousSearchQueryTime") = sqlCriteria
                    Dim ExceptedRows As IEnumerable(Of DataRow) = Nothing
                    Dim FinalSearchResult As DataTable = Nothing

                    ' DataRowComparer.Default compares every column value, so a previous row is
                    ' removed only if the new search returns an identical row. For example, 5
                    ' previous rows and 2 matching new rows leave 3 rows.
                    ExceptedRows = dtPreviousSearchData.AsEnumerable.Except(dtSearchData.AsEnumerable, DataRowComparer.Default)

                    ' CopyToDataTable cannot build a table from zero rows, which is why the empty
                    ' case clones the previous table's schema instead.
                    If ExceptedRows IsNot Nothing AndAlso ExceptedRows.Count > 0 Then
                        FinalSearchResult = ExceptedRows.CopyToDataTable
                    Else
                        FinalSearchResult = dtPreviousSearchData.Clone()
                    End If

                    ' When every row is removed, an empty table with the same columns is cached
                    ' and shown.
                    Session("dtPreviousSearchTableTime") = FinalSearchResult

                    If FinalSearchResult IsNot Nothing Then
                        Search.SearchedDataTable = FinalSearchResult
                    Else
                        Search.SearchedDataTable = dtPreviousSearchData
                    End If
                    ' Only the reduce path fills the searched result set here; the new and extend
                    ' paths only set Search.SearchedDataTable.
                    SearchedResultSet.FillSearchedResultSet(Me, "time_expense", Search.SearchedDataTable)
                End If
            ElseIf pSearchType = "NEW" Then
                Session("PreviousSearchQueryTime") = Nothing
                dtSearchData = objSearch.SearchResultSet(Me, GlobalSQL.GetMainSQL(GlobalSQL.enModule.TE, False, False), "time_expense", GlobalSQL.GetMainSQL(GlobalSQL.enModule.TE, True, False), "WHERE time_expense.ol_client_id = 1 ", sqlCriteria, "", "")
                Session("PreviousSearchQueryTime") = sqlCriteria
                ' Clearing the cached table makes the next extend or reduce rebuild its base from
                ' the stored criteria.
                Session("dtPreviousSearchTableTime") = Nothing
                Search.SearchedDataTable = dtSearchData
            End If
            ' Stored under the same key that the first load passes to gf_InitilizeControlsValues,
            ' so the form reopens with these values.
            Session("TimeSearchFindControl") = objSearch.PageControlsWithValues
            If bRequestFromReport Then
                Dim nSearchRowCount = 0
                ' In the extend and reduce modes this counts only the rows from the latest query,
                ' not the merged or reduced table.
                If Not IsNothing(dtSearchData) Then nSearchRowCount = dtSearchData.Rows.Count
                ClientScript.RegisterStartupScript(Page.GetType(), "close", "<script>fp_SetRecordCount(" & nSearchRowCount & ");</script>")
                ' Resetting the shared flag stops later searches from being treated as
                ' report-center requests.
                Search.gb_RequestFromReportCenter = False
            Else
                If Not Search.gb_RequestFromReportCenter Then
                    Response.Redirect(sRedirectPath)
                End If
            End If
        Catch ex As Exception
            Throw
        End Try

    End Sub
End Class
