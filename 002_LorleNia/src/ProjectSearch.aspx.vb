' Runs a project search form and hands the result table to Search.SearchedDataTable. On first load
' it fills a custom-field dropdown and initialises controls from the session key where each search
' saves the form's values. A new search replaces the stored result. Extend merges new rows into
' the previous result, and reduce removes the new rows from it, with the last query and the cached
' table kept in session between requests. A report-center caller then gets a record count through
' startup script, and any other caller is transferred to the project list page.
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports BQTimeLock2015Netx64
Imports System.IO

Public Class ProjectSearch
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Set in Page_Load when the request comes from the report center and read later by
    ''' fp_SearchProject. Load runs before the button click events, so the value is in place by the
    ''' time the search reads it; a new page instance starts it at False on each request.
    ''' </summary>
    Private bRequestFromReport As Boolean

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A stored session ID that differs from the current one ends the request after the expiry
        ' message is written, so nothing below runs.
        If Session("ID") <> Me.Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        Try
            If Not IsPostBack Then
                fp_FillCustomLabelDropdown()
                Search.gf_InitilizeControlsValues(Me, "ProjectSearchFindControl")
            End If
            ' This runs on postbacks too, so the "requestFrom" hidden field is rebuilt on every
            ' request while the report-center flag stays set.
            If Search.gb_RequestFromReportCenter Then
                bRequestFromReport = True
                Dim xhdnrequestFrom As New HiddenField()
                xhdnrequestFrom.ID = "requestFrom"
                xhdnrequestFrom.Value = "report"
                pnlmain.Controls.Add(xhdnrequestFrom)
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' One handler serves all three buttons. The sender's ClientID is compared in upper case to
    ''' pick the search type; any other ID falls through and does nothing.
    ''' </summary>
    Protected Sub btnsearch_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnsearch.Click, btnextend.Click, btnreduce.Click
        Dim btn As Button
        btn = sender
        Select Case btn.ClientID.ToUpper()
            Case "BTNSEARCH"
                fp_SearchProject("NEW")
            Case "BTNREDUCE"
                fp_SearchProject("REDUCE")
            Case "BTNEXTEND"
                fp_SearchProject("EXTEND")
        End Select
    End Sub

    Private Sub fp_SearchProject(ByVal pSearchType As String)
        Dim xRedirectionUrl As String
        Try
            xRedirectionUrl = "../Project/ProjectList.aspx?requestFromSearch=true&Page=Project&SelectTab=true"
            ' A report-center caller gets its own return URL instead of the project list.
            If Search.gb_RequestFromReportCenter Then
                xRedirectionUrl = Search.ReportCenterURL
            End If

            Dim xSearch As New Search()
            xSearch.ListOfRelation.Add("Project")
            xSearch.ListOfRelation.Add("Contact")
            xSearch.ListOfRelation.Add("User_table")
            Dim xstrSearchQuery As String = String.Empty
            Dim xdtTable As DataTable = Nothing
            ' With no previous query in session, extend and reduce have nothing to build on, so
            ' the search becomes a new one.
            If Session("PreviousSearchQueryProject") = Nothing Then
                pSearchType = "NEW"
            End If
            If pSearchType = "EXTEND" Then
                Dim xdtTablePrevious As DataTable = Nothing
                ' The previous result comes from the cached table when there is one. Otherwise the
                ' stored query is run again; this happens on the first extend or reduce after a
                ' new search, because a new search clears the cached table.
                If Session("dtPreviousSearchTableProject") Is Nothing Then
                    xdtTablePrevious = TypeHelper.gf_GetDataTable(Session("PreviousSearchQueryProject").ToString())
                Else
                    xdtTablePrevious = Session("dtPreviousSearchTableProject")
                End If

                ' The query text left in xstrSearchQuery becomes the stored previous query when
                ' rows come back.
                xdtTable = xSearch.SearchResultSet(Me, GlobalSQL.GetMainSQL(GlobalSQL.enModule.Project, False, False), "Project", GlobalSQL.GetMainSQL(GlobalSQL.enModule.Project, True, False), "", xstrSearchQuery, "EXTEND", "")
                If Not xdtTable Is Nothing Then
                    Session("PreviousSearchQueryProject") = xstrSearchQuery
                    xdtTable.Merge(xdtTablePrevious)
                    ' Merge appends the previous rows, and ToTable(True) keeps distinct rows
                    ' across all columns. For example, previous {A,B} and new {B,C} give three
                    ' rows, not four.
                    Session("dtPreviousSearchTableProject") = xdtTable.DefaultView.ToTable(True)
                    Search.SearchedDataTable = Session("dtPreviousSearchTableProject")
                Else
                    ' When the new search returns no table, the previous result and previous query
                    ' stay unchanged.
                    Search.SearchedDataTable = xdtTablePrevious
                End If
            ElseIf pSearchType = "REDUCE" Then
                Dim xdtTablePrevious As DataTable = Nothing
                If Session("dtPreviousSearchTableProject") Is Nothing Then
                    xdtTablePrevious = TypeHelper.gf_GetDataTable(Session("PreviousSearchQueryProject").ToString())
                Else
                    xdtTablePrevious = Session("dtPreviousSearchTableProject")
                End If
                xdtTable = xSearch.SearchResultSet(Me, GlobalSQL.GetMainSQL(GlobalSQL.enModule.Project, False, False), "Project", GlobalSQL.GetMainSQL(GlobalSQL.enModule.Project, True, False), "", xstrSearchQuery, "", "")
                If Not xdtTable Is Nothing Then
                    Session("PreviousSearchQueryProject") = xstrSearchQuery
                    Dim xFinalDT As DataTable = Nothing
                    ' Rows are compared by column values. For example, previous {A,B,C} minus new
                    ' {B} leaves {A,C}.
                    Dim querySearchedData As IEnumerable(Of DataRow) = xdtTablePrevious.AsEnumerable().Except(xdtTable.AsEnumerable(), DataRowComparer.Default)
                    ' CopyToDataTable throws on an empty sequence, hence the count check. When
                    ' every row is removed, an empty table with the same columns is kept.
                    If querySearchedData IsNot Nothing AndAlso querySearchedData.Count > 0 Then
                        xFinalDT = querySearchedData.CopyToDataTable()
                    Else
                        xFinalDT = xdtTablePrevious.Clone()
                    End If
                    Session("dtPreviousSearchTableProject") = xFinalDT
                    If Not xFinalDT Is Nothing Then
                        Search.SearchedDataTable = xFinalDT
                    Else
                        Search.SearchedDataTable = xdtTablePrevious
                    End If
                    ' Only the reduce branch fills the searched result set here.
                    SearchedResultSet.FillSearchedResultSet(Me, "Project", Search.SearchedDataTable)
                End If
            ElseIf pSearchType = "NEW" Then
                ' A new search drops both the old query and the cached table, so a later extend or
                ' reduce starts from this search.
                Session("PreviousSearchQueryProject") = Nothing
                xdtTable = xSearch.SearchResultSet(Me, GlobalSQL.GetMainSQL(GlobalSQL.enModule.Project, False, False), "Project", GlobalSQL.GetMainSQL(GlobalSQL.enModule.Project, True, False), "", xstrSearchQuery, "", "")
                Session("PreviousSearchQueryProject") = xstrSearchQuery
                Session("dtPreviousSearchTableProject") = Nothing
                Search.SearchedDataTable = xdtTable
            End If
            ' Saved under the key that Page_Load passes to gf_InitilizeControlsValues on the next
            ' first load.
            Session("ProjectSearchFindControl") = xSearch.PageControlsWithValues
            If bRequestFromReport Then
                ' The count is the rows returned by this search alone, not the merged or reduced
                ' total kept in session.
                Dim xRecordCount As Integer = 0
                If Not IsNothing(xdtTable) Then
                    xRecordCount = xdtTable.Rows.Count
                End If
                ClientScript.RegisterStartupScript(Me.Page.GetType(), "close", "<script>fp_SetRecordCount(" & xRecordCount & ");</script>")
                ' Clearing the flag stops the next request from being treated as a report-center
                ' call. Exit Sub skips the transfer.
                Search.gb_RequestFromReportCenter = False
                Exit Sub
            Else
                If Request.QueryString("AssignProject") = "y" Then
                    ' The assignment parameters are forwarded, each URL-encoded. The incoming _id
                    ' is sent both as _id and as assignId.
                    Server.Transfer(xRedirectionUrl & "&LogPage=" & Server.UrlEncode(Request.QueryString("LogPage")) & "&_id=" & Server.UrlEncode(Request.QueryString("_id")) & "&assignId=" & Server.UrlEncode(Request.QueryString("_id")) & "&Pid=" & Server.UrlEncode(Request.QueryString("Pid")) & "&AssignProject=y&caller=" & Server.UrlEncode(Request.QueryString("caller")) & "&LogID=" & Server.UrlEncode(Request.QueryString("LogID")) & "&PName=" & Server.UrlEncode(Request.QueryString("PName")) & "")
                Else
                    Server.Transfer(xRedirectionUrl)
                End If
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Each filter control gets its table name as a "tablename" HTML attribute. The status and
    ''' project number boxes also get a MatchType attribute.
    ''' </summary>
    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        Dim xAttrTableName As String = String.Empty

        xAttrTableName = "project_address"
        txtproject_address1_ft.Attributes.Add("tablename", xAttrTableName)
        txtproject_address2_ft.Attributes.Add("tablename", xAttrTableName)
        txtproject_city_ft.Attributes.Add("tablename", xAttrTableName)
        txtproject_zip_ft.Attributes.Add("tablename", xAttrTableName)
        txtproject_state_ft.Attributes.Add("tablename", xAttrTableName)
        txtproject_country_ft.Attributes.Add("tablename", xAttrTableName)

        xAttrTableName = "value_lists_values"

        xAttrTableName = "project_job_code"
        txtjob_code_name_ft.Attributes.Add("tablename", xAttrTableName)

        xAttrTableName = "project_Phase"
        txtphase_name_ft.Attributes.Add("tablename", xAttrTableName)

        xAttrTableName = "project_bill"
        txtinterest_terms_ft.Attributes.Add("tablename", xAttrTableName)
        txtinvoice_method_ft.Attributes.Add("tablename", xAttrTableName)
        txtpayment_terms_ft.Attributes.Add("tablename", xAttrTableName)

        xAttrTableName = "project_misc"
        txtmisc_ft.Attributes.Add("tablename", xAttrTableName)
        txtconstruction_cost_ft.Attributes.Add("tablename", xAttrTableName)
        drscompletion_date_ft.Attributes.Add("tablename", xAttrTableName)
        drsstart_date_ft.Attributes.Add("tablename", xAttrTableName)

        xAttrTableName = "project_member"
        txtmember_role_ft.Attributes.Add("tablename", xAttrTableName)
        txtbill_rate_ft.Attributes.Add("tablename", xAttrTableName)
        chkflag_approve_slips_ft.Attributes.Add("tablename", xAttrTableName)
        chkflag_active_ft.Attributes.Add("tablename", xAttrTableName)
        txtproject_team_id_ft.Attributes.Add("tablename", xAttrTableName)
        txtmember_role_ft.Attributes.Add("tablename", xAttrTableName)

        xAttrTableName = "project_contact"
        chkis_default_ft.Attributes.Add("tablename", xAttrTableName)
        txtcontact_id_ft.Attributes.Add("tablename", xAttrTableName)
        txtcontact_role_ft.Attributes.Add("tablename", xAttrTableName)

        xAttrTableName = "project_function_codes"
        txtprojectfunctioncode_fm.Attributes.Add("tablename", xAttrTableName)
        txtprojectfunctiondesc_fm.Attributes.Add("tablename", xAttrTableName)

        xAttrTableName = "project_profile_codes"
        txtprojectprofilecode_fm.Attributes.Add("tablename", xAttrTableName)
        txtprojectprofiledesc_fm.Attributes.Add("tablename", xAttrTableName)

        xAttrTableName = "project_custom_field"
        txtfield_value_ft.Attributes.Add("tablename", xAttrTableName)

        txtstatus.Attributes.Add("MatchType", "exect")
        txtproject_number.Attributes.Add("MatchType", "exect")

    End Sub

    ''' <summary>
    ''' Fills the custom-field dropdown with distinct, non-empty field names, each cut to 50
    ''' characters. If the query gives back Nothing, the dropdown is left unbound.
    ''' </summary>
    Private Sub fp_FillCustomLabelDropdown()
        Dim xdtCustomFieldLabels As New DataTable
        Dim xStrQuery As String
        xStrQuery = "SELECT DISTINCT LEFT(field_name, 50) AS field_value From pref_project_custom_field WHERE ISNULL(field_name, '') <> ''"
        xdtCustomFieldLabels = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), xStrQuery)
        If xdtCustomFieldLabels Is Nothing Then
            Exit Sub
        End If
        Dim xNewRow As DataRow
        ' A blank first row makes "no custom field" the default choice. The same column supplies
        ' both the value and the text.
        xNewRow = xdtCustomFieldLabels.NewRow()
        xNewRow(0) = String.Empty
        xdtCustomFieldLabels.Rows.InsertAt(xNewRow, 0)
        ddlCustomField_type_id.DataValueField = "field_value"
        ddlCustomField_type_id.DataTextField = "field_value"
        ddlCustomField_type_id.DataSource = xdtCustomFieldLabels
        ddlCustomField_type_id.DataBind()
    End Sub

End Class
