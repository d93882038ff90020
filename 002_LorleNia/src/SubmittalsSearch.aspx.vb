' Runs the submittal search form: on load it checks the session, tags each lookup text box with
' the source it draws from, and restores earlier field values on first load. A click on any of the
' three search buttons picks a new, extend or reduce search. The search is built through a Search
' object, and its result is combined with the previous result kept in session under
' "PreviousSearchQuerySubmittal" and "dtPreviousSearchTableSubmittal". The final table goes to
' Search.SearchedDataTable. The request is then transferred to the submittals list, or, when the
' page serves the report center, only a row count is sent to client script.
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class SubmittalsSearch
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Set in Page_Load and read at the end of fp_SearchSubmittals; as a page field it starts False
    ''' again on every request.
    ''' </summary>
    Dim bRequestFromReport As Boolean
    '======================================================================================================================================
    'End of Global Section
    '======================================================================================================================================

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim s_DDTableName As String

        Dim lo_hdn As HiddenField
        ' A session whose stored "ID" differs from the current session id is treated as expired,
        ' and Response.End stops the request so nothing below runs.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)


        ' The "tablename" attribute tells the lookup which source a text box draws from; the
        ' contact box also names its paired hidden field "hdncontact_id_ft".
        s_DDTableName = "submittal_contact"
        txtcontact_id_ft.Attributes.Add("tablename", s_DDTableName)
        txtcontact_id_ft.Attributes.Add("tablename", s_DDTableName)
        txtcontact_id_ft.Attributes.Add("HiddenField", "hdncontact_id_ft")


        s_DDTableName = "project"
        txtproject_number_ft.Attributes.Add("tablename", s_DDTableName)
        txtproject_name_ft.Attributes.Add("tablename", s_DDTableName)

        s_DDTableName = "value_lists_values"
        ' The status box is tagged "V1" instead of s_DDTableName, matching the "V1" relation that
        ' fp_SearchSubmittals adds to the search.
        txtstatus_id_ft.Attributes.Add("tablename", "V1")
        txtsubmittal_type_id_ft.Attributes.Add("tablename", s_DDTableName)

        Try
            If Not Page.IsPostBack Then
                ' Security is read once per session and cached; fp_SearchSubmittals checks
                ' position 50 of it.
                If Session("ProjectSec") Is Nothing Then Session("ProjectSec") = Security.gf_getSecurity(Security.SecModules.Projects)

                ' Restores the field values saved at the end of the last search, only on first
                ' load so values posted back by the user are not overwritten.
                Call Search.gf_InitilizeControlsValues(Me, "SubmittalsSearchFindControl")
            End If


            ' The hidden "requestFrom" field is added on every request, postbacks included,
            ' because dynamically added controls are not recreated automatically.
            If Search.gb_RequestFromReportCenter = True Then
                bRequestFromReport = True
                lo_hdn = New HiddenField
                lo_hdn.ID = "requestFrom"
                lo_hdn.Value = "report"
                pnlmain.Controls.Add(lo_hdn)
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender

    End Sub

    ''' <summary>
    ''' One handler serves three buttons and picks the mode from the upper-cased ClientID; a button
    ''' whose ClientID differs from these three strings matches no branch and does nothing.
    ''' </summary>
    Protected Sub btnsearch_Click(sender As Object, e As EventArgs) Handles btnsearch.Click, btnextend.Click, btnreduce.Click
        Dim btn As Button = DirectCast(sender, Button)
        Dim s_ID As String = btn.ClientID.ToUpper

        Select Case s_ID
            Case "BTNSEARCH"
                fp_SearchSubmittals("NEW")
            Case "BTNREDUCE"
                fp_SearchSubmittals("REDUCE")
            Case "BTNEXTEND"
                fp_SearchSubmittals("EXTEND")
        End Select
    End Sub

    Private Sub fp_SearchSubmittals(pSearchType As String)
        Try

            Dim s_URL = "../ListForms/SubmittalsList.aspx?requestFromSearch=true&" & "page=" & Request.QueryString("page")
            If Search.gb_RequestFromReportCenter Then
                s_URL = Search.ReportCenterURL
            End If

            Dim loSearch As New Search()
            loSearch.ListOfRelation.Add("user_table")
            loSearch.ListOfRelation.Add("submittal_project")
            loSearch.ListOfRelation.Add("project")
            loSearch.ListOfRelation.Add("value_lists_values")
            loSearch.ListOfRelation.Add("V1")

            Dim ls_Query As String = String.Empty
            Dim ldt_Searched As DataTable = Nothing
            Dim s_UserLevelFilter As String = String.Empty
            'Only Admin is allowed without where clause to access all the table
            If Session("ProjectSec")(50) = "0" Then
                ' When position 50 of the cached security value is "0", only submittals created by
                ' the current user are returned; quotes in the user id are doubled so it stays a
                ' single SQL string literal.
                s_UserLevelFilter = " Where Submittal.created_by_id='" & Replace(Session("gs_user_id").ToString(), "'", "''") & "'"
            End If

            'If No Query was run before change Search Type to New Search to prevent extend, merge, or reduce
            If Session("PreviousSearchQuerySubmittal") = Nothing Then pSearchType = "NEW"

            'If Clicked extend Search
            If pSearchType = "EXTEND" Then
                Dim ldt_CurrentTable As DataTable = Nothing


                ' The cached table exists only after an extend or reduce; after a new search it is
                ' Nothing, so the previous result is rebuilt by running the stored query text.
                If Session("dtPreviousSearchTableSubmittal") Is Nothing Then
                    ldt_CurrentTable = TypeHelper.gf_GetDataTable(Session("PreviousSearchQuerySubmittal").ToString())
                Else
                    ldt_CurrentTable = Session("dtPreviousSearchTableSubmittal")
                End If

                ldt_Searched = loSearch.SearchResultSet(Me, GlobalSQL.GetMainSQL(GlobalSQL.enModule.Submittal, False, False), "submittal", GlobalSQL.GetMainSQL(GlobalSQL.enModule.Submittal, True, False), s_UserLevelFilter, ls_Query, "EXTEND", "")

                If ldt_Searched IsNot Nothing Then
                    Session("PreviousSearchQuerySubmittal") = ls_Query
                    ldt_Searched.Merge(ldt_CurrentTable)
                    ' Merge appends the previous rows and ToTable(True) keeps distinct rows, so
                    ' previous {A,B} and new {B,C} become {A,B,C}.
                    Session("dtPreviousSearchTableSubmittal") = ldt_Searched.DefaultView.ToTable(True)
                    Search.SearchedDataTable = Session("dtPreviousSearchTableSubmittal")
                Else
                    ' When the search returns Nothing, the previous result is shown unchanged and
                    ' the stored query is kept.
                    Search.SearchedDataTable = ldt_CurrentTable
                End If
            ElseIf pSearchType = "REDUCE" Then 'If Clicked Reduce Search
                Dim ldt_CurrentTable As DataTable = Nothing, ldt_NewTable As DataTable = Nothing

                If Session("dtPreviousSearchTableSubmittal") Is Nothing Then
                    ldt_CurrentTable = TypeHelper.gf_GetDataTable(Session("PreviousSearchQuerySubmittal").ToString())
                Else
                    ldt_CurrentTable = Session("dtPreviousSearchTableSubmittal")
                End If

                ldt_Searched = loSearch.SearchResultSet(Me, GlobalSQL.GetMainSQL(GlobalSQL.enModule.Submittal, False, False), "submittal", GlobalSQL.GetMainSQL(GlobalSQL.enModule.Submittal, True, False), s_UserLevelFilter, ls_Query, "", "")

                If ldt_Searched IsNot Nothing Then
                    Session("PreviousSearchQuerySubmittal") = ls_Query
                    ' DataRowComparer compares rows by column values, so every current row equal
                    ' to a newly found row is dropped: current {A,B,C} and search {B} leave {A,C}.
                    Dim list As IEnumerable(Of DataRow) = ldt_CurrentTable.AsEnumerable().Except(ldt_Searched.AsEnumerable(), DataRowComparer.Default)


                    ' CopyToDataTable throws on an empty sequence, hence the count check. When
                    ' every row is removed, an empty table with the same columns is cached and
                    ' shown.
                    If list IsNot Nothing AndAlso list.Count > 0 Then
                        ldt_NewTable = list.CopyToDataTable()
                    Else
                        ldt_NewTable = ldt_CurrentTable.Clone()
                    End If
                    Session("dtPreviousSearchTableSubmittal") = ldt_NewTable

                    If ldt_NewTable IsNot Nothing Then
                        Search.SearchedDataTable = ldt_NewTable
                    Else
                        Search.SearchedDataTable = ldt_CurrentTable
                    End If

                    ' Of the three modes, only reduce fills the searched result set here.
                    Call SearchedResultSet.FillSearchedResultSet(Me, "submittal", Search.SearchedDataTable)
                End If
            ElseIf pSearchType = "NEW" Then
                ' Clearing the stored query before searching and the cached table afterwards makes
                ' the next extend or reduce start from this search alone.
                Session("PreviousSearchQuerySubmittal") = Nothing
                ldt_Searched = loSearch.SearchResultSet(Me, GlobalSQL.GetMainSQL(GlobalSQL.enModule.Submittal, False, False), "submittal", GlobalSQL.GetMainSQL(GlobalSQL.enModule.Submittal, True, False), s_UserLevelFilter, ls_Query, "", "")

                Session("PreviousSearchQuerySubmittal") = ls_Query
                Session("dtPreviousSearchTableSubmittal") = Nothing
                Search.SearchedDataTable = ldt_Searched

            End If

            ' These are the values that gf_InitilizeControlsValues restores in Page_Load on the
            ' next first load.
            Session("SubmittalsSearchFindControl") = loSearch.PageControlsWithValues
            Session("SubmittalsSearchFindControlHidden") = loSearch.PageControlsWithHiddenFields
            If bRequestFromReport Then
                Dim li_count As Integer = 0
                If Not IsNothing(ldt_Searched) Then
                    li_count = ldt_Searched.Rows.Count
                End If
                ' The count comes from ldt_Searched and is 0 when that is Nothing; the flag is
                ' reset so later searches go to the list page.
                ClientScript.RegisterStartupScript(Page.GetType(), "close", "<script>fp_SetRecordCount(" & li_count & ");</script>")
                Search.gb_RequestFromReportCenter = False
            Else
                ' Server.Transfer runs the list page in the same request, so the browser address
                ' stays on this page.
                Server.Transfer(s_URL)
            End If

        Catch ex As Exception
        End Try
    End Sub

End Class
