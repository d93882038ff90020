Imports System.Data.SqlClient
Imports System.Web.UI.DataVisualization.Charting
Imports System.Web.UI

''' <summary>
''' Builds a stacked column chart for one chart id on every page load: it reads the chart's stored
''' SQL statements, rewrites their WHERE clauses by plain string replacement according to the saved
''' filters, runs them and places each month's Charge and No Charge percentages on the chart.
''' </summary>
Public Class Realisation
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Created anew for each build and used only to open the two series readers; the month list
    ''' goes through the session connection instead.
    ''' </summary>
    Private f_sqlNative As SQLNative
    ''' <summary>
    ''' Holds the chart's series definition rows only until they are copied into ViewState; the
    ''' Finally block sets it back to Nothing.
    ''' </summary>
    Private f_dt As DataTable = Nothing
    Private f_sql As String = ""

    ''' <summary>
    ''' Runs on every request, postbacks included, so the chart is always rebuilt from the stored
    ''' queries and the current filters.
    ''' </summary>
    Protected Sub Page_Load(sender As Object, e As System.EventArgs) Handles Me.Load

        fp_BuildRealizationChart()

    End Sub


    Private Function fp_BuildRealizationChart()
        Dim dr As SqlDataReader = Nothing
        Dim dr2 As SqlDataReader = Nothing

        ' Get met database

        f_sqlNative = New SQLNative

        ' The filters are loaded by the same chart id that the series query below selects, so both
        ' describe the same chart.
        Dim filters As chartRTFilters = New ChartFilters().LoadFilterData("1987C174-A270-481B-851C-950A984BC779")



        Try
            Dim dt As DataTable
            'build the series here  
            f_sql = "SELECT chart.chart_id,chart.chart_name,chart_series.series_sql_query," &
                                                "chart_series.series_label " &
                                                "from chart INNER JOIN chart_series " &
                                                "ON chart.chart_id=chart_series.chart_id " &
                                                "WHERE chart.chart_id='1987C174-A270-481B-851C-950A984BC779' " &
                                                "ORDER By chart_name ASC;"

            ' The SELECT order matters: column 2 of each row is series_sql_query, and the later
            ' ItemArray(2) reads depend on it.
            f_dt = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), f_sql)
            ViewState("dt_Realization") = f_dt


            ' With no definition rows the method ends here, so no series are added and the chart
            ' keeps only what the page markup gives it.
            If ViewState("dt_Realization") Is Nothing OrElse CType(ViewState("dt_Realization"), DataTable).Rows.Count = 0 Then
                Exit Function
            End If

            ' Both series are stacked per month, series1 carrying the Charge percentages and
            ' series2 the No Charge ones.
            Dim series1 As New Series
            Dim series2 As New Series

            series1.LegendText = "Charge"
            series1.ChartType = SeriesChartType.StackedColumn
            series1.Color = System.Drawing.ColorTranslator.FromHtml("#96C440")
            series2.LegendText = "No Charge"
            series2.ChartType = SeriesChartType.StackedColumn
            series2.Color = System.Drawing.ColorTranslator.FromHtml("#28AAE6")

            ' Each label takes the first matching row; if a label row is missing, indexing (0)
            ' throws and the Catch only traces it, so no series appear.
            ViewState("FullQuery_Charge") = CType(ViewState("dt_Realization"), DataTable).Select("series_label='Charge'")(0).ItemArray(2).ToString()
            ViewState("FullQuery_NoCharge") = CType(ViewState("dt_Realization"), DataTable).Select("series_label='No Charge'")(0).ItemArray(2).ToString()
            ViewState("Unionquery") = CType(ViewState("dt_Realization"), DataTable).Select("series_label='UnionQuery'")(0).ItemArray(2).ToString()

            ' for updating the chart after filters applies
            If (Request.Item("__EVENTTARGET") IsNot Nothing AndAlso Request.Item("__EVENTTARGET").Equals("btnSaveFilters")) OrElse filters.hasFilters Then


                ''1. changing the full query based on date from datepicker control

                If filters.fromDate IsNot Nothing AndAlso filters.toDate IsNot Nothing Then

                    ' Every filter edits all three queries alike so that the month list and both
                    ' series stay aligned. It works by replacing the exact anchor text "WHERE
                    ' TE.ol_client_id = 1" or "WHERE  T.ol_client_id = 1" (two spaces) with the
                    ' anchor plus an extra condition. A query without that exact text is left
                    ' unfiltered.
                    If filters.fromDate.ToString() <> "" AndAlso filters.toDate.ToString() <> "" Then

                        ' The anchor is kept at the start of the replacement, so the filters that
                        ' follow can still find it.
                        ViewState("FullQuery_Charge") = ViewState("FullQuery_Charge").ToString().Replace("WHERE  TE.ol_client_id = 1", "WHERE  TE.ol_client_id = 1 AND TE.Slip_Date BETWEEN '" & AOCulture.gf_ConvertToSystemDate(filters.fromDate) & "' " & "AND '" & AOCulture.gf_ConvertToSystemDate(filters.toDate) & "' ").Replace("WHERE  T.ol_client_id = 1", "WHERE  T.ol_client_id = 1 AND T.Slip_Date BETWEEN '" & AOCulture.gf_ConvertToSystemDate(filters.fromDate) & "' " & "AND '" & AOCulture.gf_ConvertToSystemDate(filters.toDate) & "' ")
                        ViewState("FullQuery_NoCharge") = ViewState("FullQuery_NoCharge").ToString().Replace("WHERE  TE.ol_client_id = 1", "WHERE  TE.ol_client_id = 1 AND TE.Slip_Date BETWEEN '" & AOCulture.gf_ConvertToSystemDate(filters.fromDate) & "' " & "AND '" & AOCulture.gf_ConvertToSystemDate(filters.toDate) & "' ").Replace("WHERE  T.ol_client_id = 1", "WHERE  T.ol_client_id = 1 AND T.Slip_Date BETWEEN '" & AOCulture.gf_ConvertToSystemDate(filters.fromDate) & "' " & "AND '" & AOCulture.gf_ConvertToSystemDate(filters.toDate) & "' ")
                        ViewState("Unionquery") = ViewState("Unionquery").ToString().Replace("WHERE  TE.ol_client_id = 1", "WHERE  TE.ol_client_id = 1 AND TE.Slip_Date BETWEEN '" & AOCulture.gf_ConvertToSystemDate(filters.fromDate) & "' " & "AND '" & AOCulture.gf_ConvertToSystemDate(filters.toDate) & "' ").Replace("WHERE  T.ol_client_id = 1", "WHERE  T.ol_client_id = 1 AND T.Slip_Date BETWEEN '" & AOCulture.gf_ConvertToSystemDate(filters.fromDate) & "' " & "AND '" & AOCulture.gf_ConvertToSystemDate(filters.toDate) & "' ")

                    End If
                End If


                ''2. exclude current month filter
                If filters.excludeCurrMonth = True Then
                    ' The month and year are compared as text without leading zeros; for month M
                    ' of year Y the literal is 'M-Y', matching how CONVERT renders MONTH and YEAR.
                    ViewState("FullQuery_Charge") = ViewState("FullQuery_Charge").ToString().Replace("WHERE  TE.ol_client_id = 1", "WHERE  TE.ol_client_id = 1 AND CONVERT(varchar(100), MONTH(TE.Slip_Date))+'-'+  Convert(varchar(100),YEAR(TE.Slip_Date))  <> '" & System.DateTime.Now.Month & "-" & System.DateTime.Now.Year & "' ").Replace("WHERE  T.ol_client_id = 1", "WHERE  T.ol_client_id = 1 AND CONVERT(varchar(100), MONTH(T.Slip_Date))+'-'+  Convert(varchar(100),YEAR(T.Slip_Date))  <> '" & System.DateTime.Now.Month & "-" & System.DateTime.Now.Year & "' ")
                    ViewState("FullQuery_NoCharge") = ViewState("FullQuery_NoCharge").ToString().Replace("WHERE  TE.ol_client_id = 1", "WHERE  TE.ol_client_id = 1 AND CONVERT(varchar(100), MONTH(TE.Slip_Date))+'-'+  Convert(varchar(100),YEAR(TE.Slip_Date))  <> '" & System.DateTime.Now.Month & "-" & System.DateTime.Now.Year & "' ").Replace("WHERE  T.ol_client_id = 1", "WHERE  T.ol_client_id = 1 AND CONVERT(varchar(100), MONTH(T.Slip_Date))+'-'+  Convert(varchar(100),YEAR(T.Slip_Date))  <> '" & System.DateTime.Now.Month & "-" & System.DateTime.Now.Year & "' ")
                    ViewState("Unionquery") = ViewState("Unionquery").ToString().Replace("WHERE  TE.ol_client_id = 1", "WHERE  TE.ol_client_id = 1 AND CONVERT(varchar(100), MONTH(TE.Slip_Date))+'-'+  Convert(varchar(100),YEAR(TE.Slip_Date))  <> '" & System.DateTime.Now.Month & "-" & System.DateTime.Now.Year & "' ").Replace("WHERE  T.ol_client_id = 1", "WHERE  T.ol_client_id = 1 AND CONVERT(varchar(100), MONTH(T.Slip_Date))+'-'+  Convert(varchar(100),YEAR(T.Slip_Date))  <> '" & System.DateTime.Now.Month & "-" & System.DateTime.Now.Year & "' ")
                End If


                ''3. Filters for Principal, departmentt 
                If filters.listPrincipal IsNot Nothing Then
                    ' Builds a quoted, comma-separated IN list, doubling embedded quotes; for
                    ' example the items A'B and C become 'A''B','C'.
                    Dim principal As String = ""
                    For Each principalStr As String In filters.listPrincipal
                        If principal = "" Then
                            principal = principal & "'" & Replace(principalStr, "'", "''") & "'"
                        Else
                            principal = principal & ",'" & Replace(principalStr, "'", "''") & "'"
                        End If
                    Next

                    ' The condition is added at both anchor forms, so every query part filtered on
                    ' TE or T is limited to the chosen principals.
                    ViewState("FullQuery_Charge") = ViewState("FullQuery_Charge").ToString().Replace("WHERE  TE.ol_client_id = 1", "WHERE  TE.ol_client_id = 1 AND " & "  p.principle_id IN(" & principal & " )").Replace("WHERE  T.ol_client_id = 1", "WHERE  T.ol_client_id = 1 AND p.principle_id  IN(" & principal & " ) ")
                    ViewState("FullQuery_NoCharge") = ViewState("FullQuery_NoCharge").ToString().Replace("WHERE  TE.ol_client_id = 1", "WHERE  TE.ol_client_id = 1 AND " & "  p.principle_id  IN(" & principal & " )").Replace("WHERE  T.ol_client_id = 1", "WHERE  T.ol_client_id = 1 AND p.principle_id  IN(" & principal & " ) ")
                    ViewState("Unionquery") = ViewState("Unionquery").ToString().Replace("WHERE  TE.ol_client_id = 1", "WHERE  TE.ol_client_id = 1 AND " & "  p.principle_id  IN(" & principal & " )").Replace("WHERE  T.ol_client_id = 1", "WHERE  T.ol_client_id = 1 AND p.principle_id  IN(" & principal & " ) ")


                End If

                If filters.listDepartment IsNot Nothing Then
                    ' Same list building as for principals, applied to the department values.
                    Dim depart As String = ""
                    For Each departStr As String In filters.listDepartment
                        If depart = "" Then
                            depart = depart & "'" & Replace(departStr, "'", "''") & "'"
                        Else
                            depart = depart & ",'" & Replace(departStr, "'", "''") & "'"
                        End If
                    Next

                    ' Unlike the filters above, this replaces every "WHERE" in the query,
                    ' including those inside subqueries or union parts. Afterwards the text reads
                    ' "WHERE P.department IN(...) AND  TE.ol_client_id", so the anchor no longer
                    ' matches. That is why it must run after the anchor-based filters. Replace is
                    ' case sensitive, so a lowercase "where" is left alone.
                    ViewState("FullQuery_Charge") = ViewState("FullQuery_Charge").ToString().Replace("WHERE", "WHERE P.department " & " IN(" & depart & " ) AND ")
                    ViewState("FullQuery_NoCharge") = ViewState("FullQuery_NoCharge").ToString().Replace("WHERE", "WHERE P.department " & " IN(" & depart & " ) AND ")
                    ViewState("Unionquery") = ViewState("Unionquery").ToString().Replace("WHERE", "WHERE P.department " & " IN(" & depart & " ) AND ")

                End If

                ' Puts a join on PROJECT_MEMBER for the session user before every WHERE and
                ' requires P.Status = 'Active'. Run after the department filter, the result is
                ' "INNER JOIN ... WHERE P.Status = 'Active' AND  P.department IN(...) AND ...".
                ' Each WHERE must therefore have alias P in scope.
                If filters.activeProjects = True Then
                    ViewState("FullQuery_Charge") = ViewState("FullQuery_Charge").ToString().Replace("WHERE", " INNER JOIN PROJECT_MEMBER PM ON PM.user_ID='" & Session("gs_user_id") & "' AND PM.Project_ID=P.Project_ID " & " WHERE P.Status = 'Active' AND ")
                    ViewState("FullQuery_NoCharge") = ViewState("FullQuery_NoCharge").ToString().Replace("WHERE", " INNER JOIN PROJECT_MEMBER PM ON PM.user_ID='" & Session("gs_user_id") & "' AND PM.Project_ID=P.Project_ID " & " WHERE P.Status = 'Active' AND ")
                    ViewState("Unionquery") = ViewState("Unionquery").ToString().Replace("WHERE", " INNER JOIN PROJECT_MEMBER PM ON PM.user_ID='" & Session("gs_user_id") & "' AND PM.Project_ID=P.Project_ID " & " WHERE P.Status = 'Active' AND ")
                End If

                ' series1 and series2 were just created, so only the chart's existing series are
                ' really removed; this leaves the two series added at the end as the only ones.
                series1.Points.Clear()
                series2.Points.Clear()
                Realization_Chart.Series.Clear()
            Else
                ' With no filters the default window runs from one year before today up to today.
                ' Dates are written as yyyyMMdd with the invariant culture, a form SQL Server
                ' reads the same way whatever its language or date format settings.
                ViewState("FullQuery_Charge") = ViewState("FullQuery_Charge").ToString().Replace("WHERE  TE.ol_client_id = 1", "WHERE  TE.ol_client_id = 1 AND TE.slip_date BETWEEN '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & "' " & "AND '" & Today.ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & "' ").Replace("WHERE  T.ol_client_id = 1", "WHERE  T.ol_client_id = 1 AND T.slip_date BETWEEN '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & "' " & "AND '" & Today.ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & "' ")
                ViewState("FullQuery_NoCharge") = ViewState("FullQuery_NoCharge").ToString().Replace("WHERE  TE.ol_client_id = 1", "WHERE  TE.ol_client_id = 1 AND TE.slip_date BETWEEN '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & "' " & "AND '" & Today.ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & "' ").Replace("WHERE  T.ol_client_id = 1", "WHERE  T.ol_client_id = 1 AND T.slip_date BETWEEN '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & "' " & "AND '" & Today.ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & "' ")
                ViewState("Unionquery") = ViewState("Unionquery").ToString().Replace("WHERE  TE.ol_client_id = 1", "WHERE  TE.ol_client_id = 1 AND TE.slip_date BETWEEN '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & "' " & "AND '" & Today.ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & "' ").Replace("WHERE  T.ol_client_id = 1", "WHERE  T.ol_client_id = 1 AND  T.slip_date BETWEEN '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & "' " & "AND '" & Today.ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & "' ")
            End If

            ' The rows of the UnionQuery result, read by MyMonthName, set the x-axis categories
            ' and their order; both series are matched against them.
            dt = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), ViewState("Unionquery"))


            'add first series
            If Not ViewState("FullQuery_Charge") Is Nothing Then
                dr = f_sqlNative.ExecuteSqlReader(ViewState("FullQuery_Charge"))
            End If

            Dim i As Integer


            ' Each series gets one zero point per month row in the same order, so a point's index
            ' equals its row index in dt, and months without data show as zero.
            For i = 0 To dt.Rows.Count - 1
                series1.Points.AddXY(dt.Rows(i).Item("MyMonthName"), New Object() {0})
                series2.Points.AddXY(dt.Rows(i).Item("MyMonthName"), New Object() {0})

            Next

            Dim index As Integer
            While dr.Read

                ' Finds the month's row in dt and sets the point at that index; if the reader
                ' returns month row 4, point 4 is updated. A month name missing from dt leaves
                ' Select empty, and (0) throws into the Catch.
                index = dt.Rows.IndexOf(dt.Select("MyMonthName='" & dr("MyMonthName") & "'")(0))
                series1.Points(index).SetValueY(New Object() {dr("EFFICIENCY")})
                ' The tooltip shows the raw value with a percent sign, so a value of 75 reads
                ' "75%".
                series1.Points(index).ToolTip = dr("EFFICIENCY").ToString() & "%"


            End While
            ' The first reader is closed before the second opens. The Finally block closes it
            ' again, and closing an already closed SqlDataReader has no effect.
            dr.Close()
            If Not ViewState("FullQuery_NoCharge") Is Nothing Then
                dr2 = f_sqlNative.ExecuteSqlReader(ViewState("FullQuery_NoCharge"))
            End If

            While dr2.Read
                ' Same index lookup as for Charge, filling the No Charge series from the second
                ' query.
                index = dt.Rows.IndexOf(dt.Select("MyMonthName='" & dr2("MyMonthName") & "'")(0))
                series2.Points(index).SetValueY(New Object() {dr2("EFFICIENCY")})
                series2.Points(index).ToolTip = dr2("EFFICIENCY").ToString() & "%"

            End While
            dr2.Close()

            ' The series are added only after all their values are set, so a failure part way
            ' through leaves them off the chart.
            Realization_Chart.Series.Add(series1)
            Realization_Chart.Series.Add(series2)

            ' The values are percentages, so the Y axis is fixed at 100; a chart area named
            ' "chartArea" must exist on the chart control.
            Realization_Chart.ChartAreas("chartArea").AxisY.Maximum = 100
            Realization_Chart.ChartAreas("chartArea").AxisX.Title = "Month/Year"
            Realization_Chart.ChartAreas("chartArea").AxisY.Title = "% Efficiency"
            Realization_Chart.ChartAreas("chartArea").AxisX.MajorGrid.Enabled = False


        Catch ex As Exception
            ' Any failure, such as a missing label row or an unmatched month, is only traced; the
            ' page still renders, but the series are never added.
            System.Diagnostics.Trace.TraceError(ex.ToString())
        Finally

            ' Runs on every path: it drops the definition table and closes whichever readers were
            ' opened.
            f_dt = Nothing

            If dr IsNot Nothing Then
                dr.Close()
            End If
            If dr2 IsNot Nothing Then
                dr2.Close()
            End If
        End Try
    End Function


End Class
