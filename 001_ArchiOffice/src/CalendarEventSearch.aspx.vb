' Runs calendar event searches over the event list's query and keeps each result in session, so a
' later search can widen (EXTEND) or narrow (REDUCE) it instead of starting again. Page_Load
' restores saved field values on first load and flags requests from the report center, PreRender
' tags fields with table names, and the three buttons all call fp_SearchCalendarEvents with a
' mode. Session keys PreviousSearchQueryCal, dtPreviousSearchTableCal and
' CalendarSearchFindControl carry state between requests. After searching, the page either
' transfers to the event list or report URL, or sends the row count to client script.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data.SqlClient

Partial Public Class CalendarEventSearch
    Inherits System.Web.UI.Page

#Region "Variables "
    ''' <summary>
    ''' Wraps EventList's query as a derived table aliased E; every SearchResultSet call receives
    ''' this same base query.
    ''' </summary>
    Dim gs_SQL = " Select * From (" & EventList.gs_SQL & " ) E "
    ''' <summary>
    ''' Set in Page_Load and read after a search to choose between reporting a count and
    ''' transferring. A new page instance is created per request, so it starts False each time.
    ''' </summary>
    Dim bRequestFromReport As Boolean
#End Region

    Private Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try

            If Not IsPostBack Then
                ' Passes the session key under which fp_SearchCalendarEvents saves the page's
                ' control values after each search.
                Search.gf_InitilizeControlsValues(Me, "CalendarSearchFindControl")
            End If

            If Search.gb_RequestFromReportCenter = True Then
                bRequestFromReport = True
                Dim hdn As New HiddenField
                hdn.ID = "requestFrom"
                hdn.Value = "report"
                ' Controls added in code are not recreated on postback, so this hidden field is
                ' added again on every load while the flag holds.
                pnlmain.Controls.Add(hdn)
            End If

            JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
            JS.RegisterHiddenField("hdnMode", mdlGlobalDeclarations.gs_ProductMode)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub Page_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender

        Dim li_tablename As String = "event_attendee"
        ' Each search field gets a tablename attribute naming the table its value relates to.
        txtclc_user_name_ft.Attributes.Add("tablename", li_tablename)

        li_tablename = "user_sync_event"
        chkflag_for_search_ft.Attributes.Add("tablename", li_tablename)

        li_tablename = "project"
        txtproject_name_fm.Attributes.Add("tablename", li_tablename)
        txtproject_number_fm.Attributes.Add("tablename", li_tablename)

        li_tablename = "event_type"
        txtname_fm.Attributes.Add("tablename", li_tablename)

    End Sub

    Protected Sub btnsearch_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnsearch.Click, btnreduce.Click, btnextend.Click

        Dim btn As Button = CType(sender, Button)
        ' Routing matches only when the ClientID equals the bare button name; any other ClientID
        ' runs no search.
        Dim controlname As String = btn.ClientID.ToUpper

        If controlname = "BTNSEARCH" Then
            fp_SearchCalendarEvents("NEW")
        ElseIf controlname = "BTNREDUCE" Then
            fp_SearchCalendarEvents("REDUCE")
        ElseIf controlname = "BTNEXTEND" Then
            fp_SearchCalendarEvents("EXTEND")
        End If

    End Sub

    Private Sub fp_SearchCalendarEvents(pSearchType As String)
        Try

            Dim NavigatePath = "../cal/EventList.aspx?Page=Calendar&requestFromSearch=true"
            Session("CalFilterBY") = Nothing

            If Search.gb_RequestFromReportCenter = True Then
                NavigatePath = Search.ReportCenterURL
            End If

            Dim objSearch As Search = New Search
            Dim NewQuery As String = String.Empty
            Dim dt As DataTable = Nothing

            ' Without a stored query there is nothing to extend or reduce, so the mode falls back
            ' to NEW; this also keeps the ToString calls below from running on Nothing.
            If Session("PreviousSearchQueryCal") = Nothing Then pSearchType = "NEW"

            If (pSearchType = "EXTEND") Then
                Dim dtPrev As DataTable = Nothing

                If Session("dtPreviousSearchTableCal") Is Nothing Then
                    ' No cached table after a NEW search, so the stored query is run again to
                    ' rebuild the previous results.
                    dtPrev = TypeHelper.gf_GetDataTable(Session("PreviousSearchQueryCal").ToString)
                Else
                    dtPrev = CType(Session("dtPreviousSearchTableCal"), DataTable)
                End If

                dt = objSearch.SearchResultSet(Me, gs_SQL, "event", String.Empty, String.Empty, NewQuery, "EXTEND", "")

                If Not dt Is Nothing Then
                    Session("PreviousSearchQueryCal") = NewQuery
                    dt.Merge(dtPrev)
                    ' ToTable(True) keeps distinct rows, so overlaps count once: 5 previous rows
                    ' plus 3 new ones, 2 shared, give 6.
                    Session("dtPreviousSearchTableCal") = dt.DefaultView.ToTable(True)
                    Search.SearchedDataTable = CType(Session("dtPreviousSearchTableCal"), DataTable)
                Else
                    ' A search returning Nothing leaves the previous results in place.
                    Search.SearchedDataTable = dtPrev
                End If
            ElseIf (pSearchType = "REDUCE") Then
                Dim dtOrig As DataTable = Nothing

                If Session("dtPreviousSearchTableCal") Is Nothing Then
                    dtOrig = TypeHelper.gf_GetDataTable(Session("PreviousSearchQueryCal").ToString)
                Else
                    dtOrig = CType(Session("dtPreviousSearchTableCal"), DataTable).DefaultView.ToTable(True)
                End If

                dt = objSearch.SearchResultSet(Me, gs_SQL, "event", String.Empty, String.Empty, NewQuery, "REDUCE", "")

                If Not dt Is Nothing Then
                    Session("PreviousSearchQueryCal") = NewQuery

                    Dim popupdt As DataTable = Nothing
                    ' Keeps previous rows absent from the new search, comparing all column values;
                    ' 5 previous rows with 2 matched leave 3.
                    Dim objectSql = dtOrig.AsEnumerable().Except(dt.AsEnumerable(), DataRowComparer.Default)

                    If objectSql IsNot Nothing AndAlso objectSql.Count > 0 Then
                        popupdt = objectSql.CopyToDataTable()
                    Else
                        ' CopyToDataTable throws on an empty sequence, so an empty clone with the
                        ' same columns stands in.
                        popupdt = dtOrig.Clone()
                    End If

                    Session("dtPreviousSearchTableCal") = popupdt

                    If Not popupdt Is Nothing Then
                        Search.SearchedDataTable = popupdt
                    Else
                        Search.SearchedDataTable = dtOrig
                    End If

                    SearchedResultSet.FillSearchedResultSet(Me, "event", Search.SearchedDataTable)
                End If
            ElseIf (pSearchType = "NEW") Then
                Session("PreviousSearchQueryCal") = Nothing

                dt = objSearch.SearchResultSet(Me, gs_SQL, "event", String.Empty, String.Empty, NewQuery, "", "")

                Session("PreviousSearchQueryCal") = NewQuery
                ' Clearing the cache makes a later EXTEND or REDUCE rebuild the previous results
                ' from PreviousSearchQueryCal.
                Session("dtPreviousSearchTableCal") = Nothing
                Search.SearchedDataTable = dt
            End If

            Session("CalendarSearchFindControl") = objSearch.PageControlsWithValues

            If bRequestFromReport = True Then
                Dim iRecordCount As Integer = 0
                If Not IsNothing(dt) Then
                    iRecordCount = dt.Rows.Count
                End If
                Me.ClientScript.RegisterStartupScript(Me.Page.GetType(), "close", "<script>fp_SetRecordCount(" & iRecordCount & ");</script>")
                ' Cleared so the next request is not treated as coming from the report center.
                Search.gb_RequestFromReportCenter = False
            Else
                ' Server.Transfer ends the request with a ThreadAbortException, which the Catch
                ' rethrows.
                Server.Transfer(NavigatePath)
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub
End Class
