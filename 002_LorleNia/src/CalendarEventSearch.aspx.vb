' Runs the calendar event search form, and lets a search start a new result set, extend the
' previous one or reduce it. Page_Load restores the values entered in the last search and
' registers client hidden fields. Page_PreRender tags the lookup text boxes with the table their
' suggestions come from. All three search buttons call fp_SearchCalendarEvents. It queries through
' Search and keeps the last query text and combined table in session for the next extend or
' reduce. It then either sends the row count to the report center through script or transfers to
' the event list.
Imports CrystalDecisions.Web
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Web.UI.WebControls
Public Class CalendarEventSearch
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' The module's main event query is wrapped as a derived table aliased E, and every
    ''' SearchResultSet call uses it as its base query.
    ''' </summary>
    Dim gs_SQL = " Select * From (" & GlobalSQL.GetMainSQL(GlobalSQL.enModule.Events, False, False) & " ) E "
    ''' <summary>
    ''' Set in Page_Load and read by the button handler; it works because ASP.NET raises Load before
    ''' postback events, and as a page field it starts False on each request.
    ''' </summary>
    Dim bRequestFromReport As Boolean

    Private Sub Page_Load(sender As Object, e As System.EventArgs) Handles Me.Load

        Try
            If Not IsPostBack Then

                ' Only on the first request; the key matches the one under which
                ' fp_SearchCalendarEvents saves the control values, so the form shows the last
                ' search.
                Search.gf_InitilizeControlsValues(Me, "CalendarSearchFindControl")


            End If
            'Client Information.
            If Search.gb_RequestFromReportCenter = True Then
                bRequestFromReport = True
                ' The hidden field requestFrom=report is added to pnlmain, so the rendered page
                ' also carries the report-center origin.
                Dim myHidden As New HiddenField
                myHidden.ID = "requestFrom"
                myHidden.Value = "report"
                pnlmain.Controls.Add(myHidden)
            End If
            'Requirement for client information
            JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
            JS.RegisterHiddenField("hdnMode", gs_ProductMode)
            Exit Sub
        Catch ex As Exception
        End Try

    End Sub
    Private Sub Page_PreRender(sender As Object, e As System.EventArgs) Handles Me.PreRender

        'Showing default suggestion in ajax Textbox
        Dim tablename As String


        ' Each suggestion box gets a tablename attribute naming the table its suggestions are
        ' drawn from; one variable is reused for each assignment.
        tablename = "event_attendee"
        txtclc_user_name_ft.Attributes.Add("tablename", tablename)
        tablename = "user_sync_event"
        chkflag_for_search_ft.Attributes.Add("tablename", tablename)



        tablename = "project"

        txtproject_name_fm.Attributes.Add("tablename", tablename)
        txtproject_number_fm.Attributes.Add("tablename", tablename)

        tablename = "event_type"
        txtname_fm.Attributes.Add("tablename", tablename)

    End Sub
#Region "Search"


    ''' <summary>
    ''' The three buttons share this handler and it dispatches on the upper-cased ClientID; any
    ''' other ID matches no case and does nothing.
    ''' </summary>
    Protected Sub btnsearch_Click(sender As Object, e As System.EventArgs) Handles btnsearch.Click, btnreduce.Click, btnextend.Click

        Dim btn As Button
        btn = CType(sender, Button)
        Select Case btn.ClientID.ToUpper
            Case "BTNSEARCH"
                fp_SearchCalendarEvents("NEW")
            Case "BTNREDUCE"
                fp_SearchCalendarEvents("REDUCE")
            Case "BTNEXTEND"
                fp_SearchCalendarEvents("EXTEND")
        End Select

    End Sub


    Private Sub fp_SearchCalendarEvents(ByVal pSearchType As String)
        Try
            Dim dt As DataTable
            Dim psearchfilter As String = "../cal/EventList.aspx?Page=Calendar&requestFromSearch=true"
            ' The calendar filter from a previous visit is cleared on every search.
            Session("CalFilterBY") = Nothing


            If Search.gb_RequestFromReportCenter = True Then
                psearchfilter = Search.ReportCenterURL
            End If
            Dim objsearch As New Search
            Dim gsSQL As String = String.Empty
            dt = Nothing

            'EXTEND RESULT SET,i.e Result set will be merged with previous result set based on search condition
            If Session("PreviousSearchQueryCal") = Nothing Then
                ' With no stored previous query there is nothing to extend or reduce, so both fall
                ' back to a new search.
                pSearchType = "NEW"
            End If
            If pSearchType = "EXTEND" Then
                Dim dtPreviousTable As DataTable
                dtPreviousTable = Nothing
                ' When no combined table is cached, the previous result is rebuilt by running the
                ' stored query text again.
                If Session("dtPreviousSearchTableCal") Is Nothing Then
                    dtPreviousTable = TypeHelper.gf_GetDataTable(Session("PreviousSearchQueryCal").ToString)
                Else
                    dtPreviousTable = Session("dtPreviousSearchTableCal")
                End If

                ' gsSQL is stored afterwards as the new previous query.
                dt = objsearch.SearchResultSet(Me, gs_SQL, "event", String.Empty, String.Empty, gsSQL, "EXTEND", "")
                If (dt IsNot Nothing) Then
                    Session("PreviousSearchQueryCal") = gsSQL
                    dt.Merge(dtPreviousTable)
                    ' ToTable(True) keeps only distinct rows, so a row found by both searches
                    ' appears once; for example, 3 previous rows plus 2 new rows with 1 in common
                    ' give 4.
                    Session("dtPreviousSearchTableCal") = dt.DefaultView.ToTable(True)
                    Search.SearchedDataTable = CType(Session("dtPreviousSearchTableCal"), System.Data.DataTable)
                Else
                    ' When the extend query returns Nothing, the previous result is shown and the
                    ' stored query is left unchanged.
                    Search.SearchedDataTable = dtPreviousTable
                End If
            ElseIf pSearchType = "REDUCE" Then
                Dim dtPreviousTable As DataTable
                dtPreviousTable = Nothing
                If Session("dtPreviousSearchTableCal") Is Nothing Then
                    dtPreviousTable = TypeHelper.gf_GetDataTable(Session("PreviousSearchQueryCal").ToString)
                Else
                    dtPreviousTable = CType(Session("dtPreviousSearchTableCal"), DataTable).DefaultView.ToTable(True)
                End If

                dt = objsearch.SearchResultSet(Me, gs_SQL, "event", String.Empty, String.Empty, gsSQL, "REDUCE", "")

                If dt IsNot Nothing Then
                    Session("PreviousSearchQueryCal") = gsSQL
                    'Reduce the existing searched result by deduction,i.e lessing the datatable which resulted from materialized view
                    'based on search condition from prevoiudataset hold in Session("PreviousSearchQuery") session object
                    Dim reducedDataTable = dtPreviousTable.AsEnumerable().Except(dt.AsEnumerable(), DataRowComparer.Default)
                    ' Except removes, by value, the rows the reduce query matched; for example, 5
                    ' previous rows with 2 matched leave 3.
                    Dim reducedTable As DataTable = Nothing
                    ' CopyToDataTable throws on an empty sequence, so when the reduce query matched
                    ' every previous row an empty table with the previous columns is used instead.
                    If reducedDataTable IsNot Nothing AndAlso reducedDataTable.Count > 0 Then

                        reducedTable = reducedDataTable.CopyToDataTable()
                    Else
                        reducedTable = dtPreviousTable.Clone()
                    End If

                    Session("dtPreviousSearchTableCal") = reducedTable
                    If reducedTable IsNot Nothing Then
                        Search.SearchedDataTable = reducedTable
                    Else
                        Search.SearchedDataTable = dtPreviousTable
                    End If
                    ' Of the three modes, only the reduce path fills the result set here.
                    SearchedResultSet.FillSearchedResultSet(Me, "event", Search.SearchedDataTable)
                End If

                'NEW RESULT SET
            ElseIf pSearchType = "NEW" Then
                ' A new search discards the stored query and the cached table, so a later extend
                ' or reduce builds on this result alone.
                Session("PreviousSearchQueryCal") = Nothing

                dt = objsearch.SearchResultSet(Me, gs_SQL, "event", String.Empty, String.Empty, gsSQL, "", "")
                Session("PreviousSearchQueryCal") = gsSQL
                Session("dtPreviousSearchTableCal") = Nothing
                Search.SearchedDataTable = dt

            End If
            'Set Controls with current values

            'In case of historical search the below code added
            'to set the value in control where user had done the search
            Session("CalendarSearchFindControl") = objsearch.PageControlsWithValues

            ' The count comes from dt, the latest query's own result, and is 0 when that is
            ' Nothing. The flag is then reset, so the next search transfers normally.
            If bRequestFromReport = True Then
                Dim RecCount As Integer = 0
                If Not IsNothing(dt) Then
                    RecCount = dt.Rows.Count
                End If

                ClientScript.RegisterStartupScript(Me.Page.GetType(), "close", "<script>fp_SetRecordCount(" & RecCount & ");</script>")

                Search.gb_RequestFromReportCenter = False
            Else
                ' The transfer goes to the event list, or to the report center URL when the search
                ' came from there.
                Server.Transfer(psearchfilter)
            End If


        Catch ex As Exception
            Throw
        End Try
    End Sub


#End Region

End Class
