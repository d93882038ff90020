' Runs the submittal search form. Page_Load checks the session, tags the search boxes with table
' names, loads project security once per session and, on first load, refills the controls from the
' last search. Each of the three buttons calls fp_SearchSubmittals in NEW, REDUCE or EXTEND mode.
' It combines the new result with the previous one, which is kept in session as query text and as
' a cached table, and publishes the outcome through Search.SearchedDataTable. It then either
' transfers to the submittals list or, for a Report Center request, sends the row count to client
' script.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Public Class SubmittalsSearch
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Set in Page_Load and read in fp_SearchSubmittals. Click handlers run after Load, so the flag
    ''' is already set when a search reads it, and a new page instance starts it at False on each
    ''' request.
    ''' </summary>
    Dim bRequestFromReport As Boolean
#Region "Page Event"
    ' ****************************************************************************************************
    ' ****************************************************************************************************
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        'If Session has expired then display the message and stop the execution of the page. 
        If Session.Item("ID") <> Session.SessionID Then
            'Session expired flag 
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If


        ' Hidden fields expose product flavor and mode to client-side script on the page.
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        Dim ls_Table As String
        ' Smart search on contact name
        ls_Table = "submittal_contact"
        txtcontact_id_ft.Attributes.Add("tablename", ls_Table)
        txtcontact_id_ft.Attributes.Add("tablename", ls_Table)
        ' The contact box gets a table name and the id of the hidden field that holds the chosen
        ' contact's id.
        txtcontact_id_ft.Attributes.Add("HiddenField", "hdncontact_id_ft")
        ' Smart search on project number/name
        ls_Table = "project"
        txtproject_number_ft.Attributes.Add("tablename", ls_Table)
        txtproject_name_ft.Attributes.Add("tablename", ls_Table)
        ' Smart search on submittal status
        ls_Table = "value_lists_values"
        ' The status box uses the table name V1, the same name fp_SearchSubmittals adds to the
        ' relation list.
        txtstatus_id_ft.Attributes.Add("tablename", "V1")
        txtsubmittal_type_id_ft.Attributes.Add("tablename", ls_Table)
        ' Smart search on Submittal type
        Try
            If Not IsPostBack Then
                '---- get the Security ----
                ' The security level should NOT be read again if it is already in the session variable.
                If Session("ProjectSec") Is Nothing Then
                    ' Loaded once per session; fp_SearchSubmittals reads character 50 of this
                    ' value to decide whether results are limited to the user's own submittals.
                    Session("ProjectSec") = LorleNia.Security.gf_getSecurity(LorleNia.Security.SecModules.Projects)
                End If

                ' Only on first load, the controls are refilled from the values that
                ' fp_SearchSubmittals saved under the SubmittalsSearchFindControl session key.
                Search.gf_InitilizeControlsValues(Me, "SubmittalsSearchFindControl")
            End If

            ' From the Report Center: report a count instead of listing
            If Search.gb_RequestFromReportCenter Then
                ' Hidden field requestFrom=report is added to the main panel so client script can
                ' tell it is in report mode.
                bRequestFromReport = True
                Dim HiddenField = New HiddenField()
                HiddenField.ID = "requestFrom"
                HiddenField.Value = "report"
                pnlmain.Controls.Add(HiddenField)
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ' ****************************************************************************************************
    ' ****************************************************************************************************
    Private Sub Page_PreRender(sender As Object, e As System.EventArgs) Handles Me.PreRender
    End Sub

#End Region


    '''<summary>
    ''' get the props in the form
    '''</summary>
    '''<remarks></remarks>
    Protected Sub btnsearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnsearch.Click, btnextend.Click, btnreduce.Click
        ' The same handler serves all three buttons, so sender is always one of those Buttons.
        Dim ls_Scrsearch_Opion As Button = sender
        Dim ls_focus As String

        '------------------------
        ' get the search method
        '------------------------
        ls_focus = ls_Scrsearch_Opion.ClientID.ToUpper
        ' New, reduce or extend search, by the button that started it
        If ls_focus = "BTNSEARCH" Then
            ' The uppercased ClientID is compared with the button names; a sender that matches
            ' none of the three runs no search.
            fp_SearchSubmittals("NEW")  'search new
        ElseIf ls_focus = "BTNREDUCE" Then
            fp_SearchSubmittals("REDUCE") ' Eliminating the current result
        ElseIf ls_focus = "BTNEXTEND" Then
            fp_SearchSubmittals("EXTEND") 'search within current results
        End If

    End Sub

    Private Sub fp_SearchSubmittals(ByVal pSearchType As String)
        Dim ls_SearchTitles As String
        Dim ldt_result As DataTable
        Dim ls_SearchURL As String

        Try
            ' The list page is told the request comes from a search and keeps the current page
            ' query value.
            ls_SearchURL = "../ListForms/SubmittalsList.aspx?requestFromSearch=true&page=" & Request.QueryString("page")

            'Change the redirect URL' if it's from the report center
            If Search.gb_RequestFromReportCenter Then
                ls_SearchURL = Search.ReportCenterURL
            End If

            Dim obj As New Search()
            ' Smart search on submittal type and status
            obj.ListOfRelation.Add("user_table")
            obj.ListOfRelation.Add("submittal_project")
            obj.ListOfRelation.Add("project")
            obj.ListOfRelation.Add("value_lists_values")
            obj.ListOfRelation.Add("V1")
            ls_SearchTitles = String.Empty
            ldt_result = Nothing
            Dim ls_headerCondition As String
            ls_headerCondition = String.Empty
            ' If character 50 of the security string is "0", every search below is filtered to
            ' rows created by the current user. For example, user id 42 gets " Where
            ' Submittal.created_by_id='42'".
            If Session("ProjectSec")(50) = "0" Then
                ls_headerCondition = " Where Submittal.created_by_id='" & _
                                        Session("gs_user_id").ToString() & "'"
            End If
            ' Without a saved previous query there is nothing to extend or reduce, so the search
            ' falls back to NEW.
            If Session("PreviousSearchQuerySubmittal") = Nothing Then
                pSearchType = "NEW"
            End If

            If pSearchType = "EXTEND" Then
                Dim ldt_PreviousSearch As DataTable
                ldt_PreviousSearch = Nothing
                If Session("dtPreviousSearchTableSubmittal") Is Nothing Then
                    ' When no cached table exists, the previous result is rebuilt by running the
                    ' saved query text again.
                    ldt_PreviousSearch = TypeHelper.gf_GetDataTable(Session("PreviousSearchQuerySubmittal").ToString())
                Else
                    ldt_PreviousSearch = Session("dtPreviousSearchTableSubmittal")
                End If

                ldt_result = obj.SearchResultSet(Me, SubmittalsList.gs_SQL, "submittal", SubmittalsList.gs_JoinClaus, ls_headerCondition, ls_SearchTitles, "EXTEND", "")

                'Block the possibility to search on an EMPTY datatable
                If Not ldt_result Is Nothing Then

                    Session("PreviousSearchQuerySubmittal") = ls_SearchTitles
                    ' Merged rows from both searches can repeat. ToTable(True) keeps distinct rows
                    ' across all columns, so new A,B plus previous B,C becomes A,B,C.
                    ldt_result.Merge(ldt_PreviousSearch)
                    Session("dtPreviousSearchTableSubmittal") = ldt_result.DefaultView.ToTable(True)
                    Search.SearchedDataTable = Session("dtPreviousSearchTableSubmittal")

                Else ' else not ldt_result is nothing
                    ' With no new result, the previous result is shown and neither session key
                    ' changes.
                    Search.SearchedDataTable = ldt_PreviousSearch
                End If


            ElseIf pSearchType = "REDUCE" Then
                Dim ldt_PreviousSearch As DataTable
                ldt_PreviousSearch = Nothing
                If Session("dtPreviousSearchTableSubmittal") Is Nothing Then
                    ldt_PreviousSearch = TypeHelper.gf_GetDataTable(Session("PreviousSearchQuerySubmittal").ToString())
                Else
                    ldt_PreviousSearch = Session("dtPreviousSearchTableSubmittal")
                End If

                ldt_result = obj.SearchResultSet(Me, SubmittalsList.gs_SQL, "submittal", SubmittalsList.gs_JoinClaus, ls_headerCondition, ls_SearchTitles, "", "")
                'Block the possibility to search on an EMPTY datatable
                If Not ldt_result Is Nothing Then

                    Session("PreviousSearchQuerySubmittal") = ls_SearchTitles

                    Dim ldt_resultReduce As DataTable = Nothing

                    ' The result keeps previous rows whose column values match no row of the new
                    ' search. For example, previous A,B,C minus new B leaves A,C.
                    Dim lenumerableRowCollection As IEnumerable(Of DataRow) = ldt_PreviousSearch.AsEnumerable.Except(ldt_result.AsEnumerable, DataRowComparer.Default)
                    ' CopyToDataTable throws on an empty sequence, so the empty case clones the
                    ' previous table's columns instead.
                    If Not lenumerableRowCollection Is Nothing AndAlso lenumerableRowCollection.Count > 0 Then
                        ldt_resultReduce = lenumerableRowCollection.CopyToDataTable()
                    Else
                        ldt_resultReduce = ldt_PreviousSearch.Clone()
                    End If

                    ' When every previous row matched, an empty table with the same columns is
                    ' stored and shown.
                    Session("dtPreviousSearchTableSubmittal") = ldt_resultReduce

                    If Not ldt_resultReduce Is Nothing Then
                        Search.SearchedDataTable = ldt_resultReduce
                    Else
                        Search.SearchedDataTable = ldt_PreviousSearch
                    End If
                    ' The reduced table is passed to SearchedResultSet.FillSearchedResultSet,
                    ' which this method calls only in REDUCE mode.
                    SearchedResultSet.FillSearchedResultSet(Me, "submittal", Search.SearchedDataTable)

                End If ' not ldt_result is nothing

            ElseIf pSearchType = "NEW" Then
                ' A new search clears the saved query before searching and then stores the new
                ' query text. It also drops the cached table, so the next EXTEND or REDUCE
                ' rebuilds the previous result from that text.
                Session("PreviousSearchQuerySubmittal") = Nothing

                ldt_result = obj.SearchResultSet(Me, SubmittalsList.gs_SQL, "submittal", SubmittalsList.gs_JoinClaus, ls_headerCondition, ls_SearchTitles, "", "")
                Session("PreviousSearchQuerySubmittal") = ls_SearchTitles
                Session("dtPreviousSearchTableSubmittal") = Nothing
                Search.SearchedDataTable = ldt_result

            End If
            ' Saved control values let Page_Load refill the form on the next visit.
            Session("SubmittalsSearchFindControl") = obj.PageControlsWithValues
            Session("SubmittalsSearchFindControlHidden") = obj.PageControlsWithHiddenFields


            ' Add the list result to the search form when in report center context
            If bRequestFromReport Then

                Dim recordCount As Integer = 0
                ' The count is taken from this search's raw result, not the merged or reduced
                ' table. It stays 0 when that result is Nothing.
                If Not IsNothing(ldt_result) Then
                    recordCount = ldt_result.Rows.Count
                End If

                ClientScript.RegisterStartupScript(Me.Page.GetType(), "close", "<script>fp_SetRecordCount(" & recordCount & ");</script>")

                ' The report flag is reset so later searches go to the list page, and Exit Sub
                ' skips the transfer.
                Search.gb_RequestFromReportCenter = False
                Exit Sub
            End If
            ' Server.Transfer runs the target page on the server, so the browser's address stays
            ' on this page.
            Server.Transfer(ls_SearchURL)

        Catch ex As Exception
            Throw
        End Try
    End Sub
End Class
