' Collects project search criteria, runs them through Search over the Project, Contact and
' User_table relations, and then either transfers to the project list (or the report center URL)
' or, for report-center requests, hands the row count back to the client script. The session keeps
' the last WHERE text and the last result table, so a later search can extend or reduce the
' previous set instead of starting over. Page_Load checks the session and restores saved control
' values. The three buttons share one click handler that picks the search mode, and PreRender tags
' each filter field with the table it belongs to.
Imports ArchiOffice
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls
Namespace Global.ElriTec
Public Class ProjectSearch
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Set in Page_Load, which runs before the button click event, and read at the end of
    ''' fp_SearchProject. A new page instance is built for each request, so the flag starts False on
    ''' every postback.
    ''' </summary>
    Dim bRequestFromReport As Boolean

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A mismatch means the session expired. Response.End stops the request here, so nothing
        ' below runs for an expired session.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        Call JS.RegisterHiddenField("hdnFlavor", gs_ProdFlavorFullName)
        Call JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        Try
            If Not IsPostBack Then
                fp_FillCustomLabelDropdown()
                ' Runs only on the first load. It passes the session key that fp_SearchProject
                ' fills with PageControlsWithValues, so criteria from the last search reappear.
                Search.gf_InitilizeControlsValues(Me, "ProjectSearchFindControl")
            End If
            ' This is added on every request, postbacks included, because a control created in
            ' code is not rebuilt by view state.
            If Search.gb_RequestFromReportCenter Then
                bRequestFromReport = True
                Dim requestFrom As New HiddenField
                requestFrom.ID = "requestFrom"
                requestFrom.Value = "report"
                pnlmain.Controls.Add(requestFrom)
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Protected Sub btnsearch_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnsearch.Click, btnreduce.Click, btnextend.Click
        Dim btnsearch As System.Web.UI.WebControls.Button = sender
        ' The mode comes from the sender's ClientID, upper-cased. If a button sits in a naming
        ' container, its ClientID gains a prefix, no case matches, and the click does nothing.
        Select Case btnsearch.ClientID.ToUpper
            Case "BTNSEARCH"
                fp_SearchProject("NEW")
            Case "BTNREDUCE"
                fp_SearchProject("REDUCE")
            Case "BTNEXTEND"
                fp_SearchProject("EXTEND")
        End Select
    End Sub

    Private Sub fp_SearchProject(ByVal pSearchType As String)
        Try
            ' This is the default destination. A report-center request replaces it with
            ' Search.ReportCenterURL.
            Dim requestFromSearchURL As String = "../Project/ProjectList.aspx?requestFromSearch=true&Page=Project&SelectTab=true"
            If Search.gb_RequestFromReportCenter Then
                requestFromSearchURL = Search.ReportCenterURL
            End If
            Dim objSearch As New Search
            objSearch.ListOfRelation.Add("Project")
            objSearch.ListOfRelation.Add("Contact")
            objSearch.ListOfRelation.Add("User_table")
            Dim SQLWhereStr As String = String.Empty
            Dim dtsearchresultset As DataTable = Nothing
            ' Without a stored query there is nothing to extend or reduce, so the first click on
            ' either button runs a plain new search.
            If Session("PreviousSearchQueryProject") = Nothing Then pSearchType = "NEW"
            If pSearchType = "EXTEND" Then
                Dim dtPreviousSearch As DataTable = Nothing
                ' The cached table is cleared by every NEW search. In that case the previous set
                ' is rebuilt from the saved query text.
                If Session("dtPreviousSearchTableProject") Is Nothing Then
                    dtPreviousSearch = TypeHelper.gf_GetDataTable(Session("PreviousSearchQueryProject").ToString)
                Else
                    dtPreviousSearch = Session("dtPreviousSearchTableProject")
                End If
                dtsearchresultset = objSearch.SearchResultSet(Me, ProjectList.sSQLALL, "Project", ProjectList.sJOINSTR, "", SQLWhereStr, "EXTEND", "")
                If dtsearchresultset IsNot Nothing Then
                    Session("PreviousSearchQueryProject") = SQLWhereStr
                    ' Merge copies the previous rows into the new result. ToTable(True) then keeps
                    ' distinct rows across all columns, so a previous 10 rows plus a new 4 rows, 2
                    ' of them shared, leave 12.
                    dtsearchresultset.Merge(dtPreviousSearch)
                    Session("dtPreviousSearchTableProject") = dtsearchresultset.DefaultView.ToTable(True)
                    Search.SearchedDataTable = Session("dtPreviousSearchTableProject")
                Else
                    ' When the search returns Nothing, the previous set and the stored query stay
                    ' as they were.
                    Search.SearchedDataTable = dtPreviousSearch
                End If
            ElseIf pSearchType = "REDUCE" Then
                Dim dtPreviousSearch As DataTable = Nothing
                If Session("dtPreviousSearchTableProject") Is Nothing Then
                    dtPreviousSearch = TypeHelper.gf_GetDataTable(Session("PreviousSearchQueryProject").ToString)
                Else
                    dtPreviousSearch = Session("dtPreviousSearchTableProject")
                End If
                dtsearchresultset = objSearch.SearchResultSet(Me, ProjectList.sSQLALL, "Project", ProjectList.sJOINSTR, "", SQLWhereStr, "", "")
                If dtsearchresultset IsNot Nothing Then
                    Session("PreviousSearchQueryProject") = SQLWhereStr
                    Dim dtReduceView As DataTable = Nothing
                    ' Except drops from the previous set every row whose column values equal a row
                    ' matched by the new criteria. For example, 10 previous rows with 3 matched
                    ' leave 7.
                    Dim results As IEnumerable(Of DataRow) = dtPreviousSearch.AsEnumerable.Except(dtsearchresultset.AsEnumerable, DataRowComparer.Default)
                    ' CopyToDataTable throws on an empty sequence, which is why an empty clone is
                    ' used instead. Count enumerates the Except query once, and the copy
                    ' enumerates it again.
                    If results IsNot Nothing AndAlso results.Count > 0 Then
                        dtReduceView = results.CopyToDataTable
                    Else
                        dtReduceView = dtPreviousSearch.Clone
                    End If
                    ' When every row is removed, Session holds an empty table with the same
                    ' columns and no rows are shown.
                    Session("dtPreviousSearchTableProject") = dtReduceView
                    If dtReduceView IsNot Nothing Then
                        Search.SearchedDataTable = dtReduceView
                    Else
                        Search.SearchedDataTable = dtPreviousSearch
                    End If
                    ' Of the three branches, only this one calls FillSearchedResultSet here.
                    SearchedResultSet.FillSearchedResultSet(Me, "Project", Search.SearchedDataTable)
                End If
            ElseIf pSearchType = "NEW" Then
                ' Clearing the cached table below forces the next EXTEND or REDUCE to rebuild the
                ' previous set from this new query text.
                Session("PreviousSearchQueryProject") = Nothing
                dtsearchresultset = objSearch.SearchResultSet(Me, ProjectList.sSQLALL, "Project", ProjectList.sJOINSTR, "", SQLWhereStr, "", "")
                Session("PreviousSearchQueryProject") = SQLWhereStr
                Session("dtPreviousSearchTableProject") = Nothing
                Search.SearchedDataTable = dtsearchresultset
            End If
            ' This is saved for every mode, and Page_Load reads it back on the next first load.
            Session("ProjectSearchFindControl") = objSearch.PageControlsWithValues
            If bRequestFromReport Then
                Dim iRowCountFromSearch As Integer = 0
                ' The count is taken from dtsearchresultset, which is 0 when it is Nothing. For
                ' EXTEND that table already holds the merged previous rows, counted before
                ' duplicates are dropped. For REDUCE it holds the rows matched by the new
                ' criteria, not the rows left.
                If Not IsNothing(dtsearchresultset) Then iRowCountFromSearch = dtsearchresultset.Rows.Count
                ClientScript.RegisterStartupScript(Page.GetType(), "close", "<script>fp_SetRecordCount(" & iRowCountFromSearch & ");</script>")
                ' Resetting the shared flag makes later searches transfer normally.
                Search.gb_RequestFromReportCenter = False
            Else
                ' For an assign request, each caller value is URL-encoded and forwarded. The _id
                ' value goes out twice, as _id and as assignId. The default URL already carries a
                ' query string, so every value is joined with "&".
                If Request.QueryString("AssignProject") = "y" Then
                    ' Server.Transfer ends the request by raising ThreadAbortException, which the
                    ' Catch cannot swallow.
                    Server.Transfer(requestFromSearchURL & "&LogPage=" & Server.UrlEncode(Request.QueryString("LogPage")) & "&_id=" & Server.UrlEncode(Request.QueryString("_id")) & "&assignId=" & Server.UrlEncode(Request.QueryString("_id")) & "&Pid=" & Server.UrlEncode(Request.QueryString("Pid")) & "&AssignProject=y&caller=" & Server.UrlEncode(Request.QueryString("caller")) & "&LogID=" & Server.UrlEncode(Request.QueryString("LogID")) & "&PName=" & Server.UrlEncode(Request.QueryString("PName")) & "")
                Else
                    Server.Transfer(requestFromSearchURL)
                End If
            End If

        Catch ex As Exception
            ' A bare Throw rethrows the exception with its original stack trace.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Each filter control gets a "tablename" attribute, which is rendered into its HTML, naming
    ''' the table its criterion belongs to. Controls with no such attribute set here keep whatever
    ''' the markup gives them.
    ''' </summary>
    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        Dim sTableName As String = "project_address"
        txtproject_address1_ft.Attributes.Add("tablename", sTableName)
        txtproject_address2_ft.Attributes.Add("tablename", sTableName)
        txtproject_city_ft.Attributes.Add("tablename", sTableName)
        txtproject_zip_ft.Attributes.Add("tablename", sTableName)
        txtproject_state_ft.Attributes.Add("tablename", sTableName)
        txtproject_country_ft.Attributes.Add("tablename", sTableName)
        sTableName = "value_lists_values"

        sTableName = "project_job_code"
        txtjob_code_name_ft.Attributes.Add("tablename", sTableName)
        sTableName = "project_Phase"
        txtphase_name_ft.Attributes.Add("tablename", sTableName)
        sTableName = "project_bill"
        txtinterest_terms_ft.Attributes.Add("tablename", sTableName)
        txtinvoice_method_ft.Attributes.Add("tablename", sTableName)
        txtpayment_terms_ft.Attributes.Add("tablename", sTableName)
        sTableName = "project_misc"
        txtmisc_ft.Attributes.Add("tablename", sTableName)
        txtconstruction_cost_ft.Attributes.Add("tablename", sTableName)
        drscompletion_date_ft.Attributes.Add("tablename", sTableName)
        drsstart_date_ft.Attributes.Add("tablename", sTableName)
        sTableName = "project_member"
        txtmember_role_ft.Attributes.Add("tablename", sTableName)
        txtbill_rate_ft.Attributes.Add("tablename", sTableName)
        chkflag_approve_slips_ft.Attributes.Add("tablename", sTableName)
        chkflag_active_ft.Attributes.Add("tablename", sTableName)
        txtproject_team_id_ft.Attributes.Add("tablename", sTableName)
        txtmember_role_ft.Attributes.Add("tablename", sTableName)
        sTableName = "project_contact"
        chkis_default_ft.Attributes.Add("tablename", sTableName)
        txtcontact_id_ft.Attributes.Add("tablename", sTableName)
        txtcontact_role_ft.Attributes.Add("tablename", sTableName)
        sTableName = "project_function_codes"
        txtprojectfunctioncode_fm.Attributes.Add("tablename", sTableName)
        txtprojectfunctiondesc_fm.Attributes.Add("tablename", sTableName)
        sTableName = "project_profile_codes"
        txtprojectprofilecode_fm.Attributes.Add("tablename", sTableName)
        txtprojectprofiledesc_fm.Attributes.Add("tablename", sTableName)
        sTableName = "project_custom_field"
        txtfield_value_ft.Attributes.Add("tablename", sTableName)

        ' The value "exect" is used as it stands and is set only on these two fields.
        txtstatus.Attributes.Add("MatchType", "exect")
        txtproject_number.Attributes.Add("MatchType", "exect")
    End Sub

    ''' <summary>
    ''' Builds the custom-field dropdown from the distinct non-empty field names on the session
    ''' connection "cnGlobal". DISTINCT applies after LEFT, so names that share their first 50
    ''' characters show as one entry.
    ''' </summary>
    Private Sub fp_FillCustomLabelDropdown()
        Dim dt As DataTable = New DataTable
        Dim sSQL As String = "SELECT DISTINCT LEFT(field_name, 50) AS field_value From pref_project_custom_field WHERE ISNULL(field_name, '') <> ''"
        Dim cnAgency As SqlConnection = Session("cnGlobal")
        dt = gf_GetDataTable2(cnAgency, sSQL)
        ' If the query returns Nothing, the dropdown is left unbound.
        If dt Is Nothing Then Exit Sub

        Dim r As DataRow = dt.NewRow
        r(0) = String.Empty

        ' A blank row is inserted at position 0, so the first option is empty and no custom field
        ' is preselected.
        dt.Rows.InsertAt(r, 0)

        ddlCustomField_type_id.DataValueField = "field_value"
        ddlCustomField_type_id.DataTextField = "field_value"

        ddlCustomField_type_id.DataSource = dt
        ddlCustomField_type_id.DataBind()
    End Sub

End Class
End Namespace
