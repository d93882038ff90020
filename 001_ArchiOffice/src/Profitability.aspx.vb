' Builds a monthly column-and-line chart comparing gross revenue, cost and profit, drawing its SQL
' from three stored query texts that belong to one chart record. On the first request the chart
' record's rows go into ViewState, and every request rebuilds the chart from them. The saved
' filters, or a default of the past year, are spliced into each query by replacing its WHERE
' keyword. The union query fixes the list of months and the order of the points. The gross and
' cost readers then fill those points by month name, and profit is their difference point by
' point.
Imports System
Imports System.Data
Imports System.Drawing
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebParts
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.DataVisualization.Charting
Imports System.Data.SqlClient
Imports System.Drawing.Color
Imports System.Globalization

Public Class Profitability
    Inherits System.Web.UI.Page
#Region "Advanced _Chart System"

    Private oSqlNative As SQLNative
    ''' <summary>
    ''' Holds the chart's query rows only until they are stored in ViewState; the Finally block
    ''' clears it again.
    ''' </summary>
    Dim f_dt As DataTable = Nothing
    Dim f_sql As String = ""
#End Region

    ''' <summary>
    ''' Runs on every request, postbacks included, so the chart series are rebuilt each time and not
    ''' kept by the control.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        fp_BuildProfitabilityChart()

    End Sub
    ''' <summary>
    ''' A failure anywhere in the Try is logged and swallowed, so the page still renders.
    ''' </summary>
    Private Function fp_BuildProfitabilityChart()
        Dim rs As SqlDataReader = Nothing
        Dim rsi As SqlDataReader = Nothing
        Dim rscost As SqlDataReader = Nothing

        oSqlNative = New SQLNative
        ' Loads the saved filter choices for the same chart id that the query below selects.
        Dim Chart_Filters As chartRTFilters = New ChartFilters().LoadFilterData("969EA518-5D3C-4FC1-AAF7-629D435A1206")
        ' The Catch only logs, so any failure below leaves the chart with whatever series were
        ' added before it.
        Try

            ' Only the first request reads the chart definition; postbacks reuse the copy kept in
            ' ViewState.
            If Page.IsPostBack = False Then
                f_sql = "SELECT chart.chart_id,chart.chart_name,chart_series.series_sql_query,chart_series.series_label from chart INNER JOIN chart_series ON chart.chart_id=chart_series.chart_id WHERE chart.chart_id='969EA518-5D3C-4FC1-AAF7-629D435A1206' ORDER By chart_name ASC;"
                f_dt = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), f_sql)
                ViewState("dt_Profit") = f_dt
            End If

            ' With no definition rows there are no queries to run, and the chart is left without
            ' series.
            If ViewState("dt_Profit") IsNot Nothing AndAlso CType(ViewState("dt_Profit"), DataTable).Rows.Count <> 0 Then

                Dim grossSeries As New Series()
                Dim costSeries As New Series()

                Dim profitSeries As New Series()

                grossSeries.LegendText = "Gross"
                grossSeries.ChartType = SeriesChartType.Column
                grossSeries.Color = System.Drawing.ColorTranslator.FromHtml("#2F9143")
                grossSeries.BackSecondaryColor = System.Drawing.ColorTranslator.FromHtml("#96C440")

                grossSeries.BackGradientStyle = GradientStyle.TopBottom

                costSeries.LegendText = "Cost"
                costSeries.Color = System.Drawing.Color.Red
                costSeries.ChartType = SeriesChartType.Column

                profitSeries.LegendText = "Profit"
                profitSeries.Color = System.Drawing.ColorTranslator.FromHtml("#3D89C8")
                profitSeries.ChartType = SeriesChartType.Line
                profitSeries.BorderWidth = 5
                ' ItemArray(2) is series_sql_query, the third column selected above. All three
                ' texts are re-read from the stored table on every request, so filters added on an
                ' earlier postback never pile up. If any of the three labels is missing, the (0)
                ' index throws and nothing is drawn.
                ViewState("FullQueryGross") = CType(ViewState("dt_Profit"), DataTable).Select("series_label='Gross'")(0).ItemArray(2).ToString()
                ViewState("FullQueryCost") = CType(ViewState("dt_Profit"), DataTable).Select("series_label='Cost'")(0).ItemArray(2).ToString()
                ViewState("Unionquery") = CType(ViewState("dt_Profit"), DataTable).Select("series_label='UnionQuery'")(0).ItemArray(2).ToString()
                ' Filters apply when the postback came from btnSaveFilters or when saved filters
                ' exist; otherwise the default one-year window in the Else branch is used.
                If (Request(postEventSourceID) IsNot Nothing AndAlso Request(postEventSourceID).Equals("btnSaveFilters")) OrElse Chart_Filters.hasFilters Then
                    If Chart_Filters.fromDate IsNot Nothing AndAlso Chart_Filters.toDate IsNot Nothing Then
                        If Chart_Filters.fromDate.ToString() <> "" AndAlso Chart_Filters.toDate.ToString() <> "" Then
                            ' String.Replace swaps every WHERE in the text, so each WHERE in the
                            ' stored query receives the date condition.
                            ViewState("FullQueryGross") = ViewState("FullQueryGross").ToString().Replace("WHERE", "WHERE I.invoice_date BETWEEN '" & AOCulture.gf_ConvertToSystemDate(Chart_Filters.fromDate) & "' AND '" & AOCulture.gf_ConvertToSystemDate(Chart_Filters.toDate) & "' AND ")
                            ViewState("FullQueryCost") = ViewState("FullQueryCost").ToString().Replace("WHERE", "WHERE TE.slip_date BETWEEN '" & AOCulture.gf_ConvertToSystemDate(Chart_Filters.fromDate) & "' AND '" & AOCulture.gf_ConvertToSystemDate(Chart_Filters.toDate) & "' AND ")
                            ' The union query is matched on exact text, including the two spaces
                            ' after the first WHERE. A branch whose text differs gets no date
                            ' condition, and its months can then disagree with the gross and cost
                            ' results.
                            ViewState("Unionquery") = ViewState("Unionquery").ToString().Replace("WHERE  I.ol_client_id = 1 AND", "WHERE  I.ol_client_id = 1 AND I.invoice_date BETWEEN '" & AOCulture.gf_ConvertToSystemDate(Chart_Filters.fromDate) & "' AND '" & AOCulture.gf_ConvertToSystemDate(Chart_Filters.toDate) & "'  AND ").Replace("WHERE TE.ol_client_id = 1 AND", "WHERE TE.ol_client_id = 1 AND  TE.slip_date BETWEEN '" & AOCulture.gf_ConvertToSystemDate(Chart_Filters.fromDate) & "' AND '" & AOCulture.gf_ConvertToSystemDate(Chart_Filters.toDate) & "' AND ")
                        End If

                    End If

                    If Chart_Filters.excludeCurrMonth Then
                        ' The month-year string has no leading zero (month 3 gives "3-" then the
                        ' year), which matches what CONVERT(varchar, MONTH(...)) yields in SQL.
                        ViewState("FullQueryGross") = ViewState("FullQueryGross").ToString().Replace("WHERE", "WHERE CONVERT(varchar(100), MONTH(I.invoice_date))+'-'+  Convert(varchar(100),YEAR(I.invoice_date))  <> '" & DateTime.Now.Month & "-" & DateTime.Now.Year & "' AND ")
                        ViewState("FullQueryCost") = ViewState("FullQueryCost").ToString().Replace("WHERE", "WHERE (CONVERT(varchar(100), MONTH(TE.slip_date))+'-'+  Convert(varchar(100),YEAR(TE.slip_Date))  <> '" & DateTime.Now.Month & "-" & DateTime.Now.Year & "') AND  ")
                        ViewState("Unionquery") = ViewState("Unionquery").ToString().Replace("WHERE  I.ol_client_id = 1 AND", "WHERE  I.ol_client_id = 1 AND CONVERT(varchar(100), MONTH(I.invoice_date))+'-'+  Convert(varchar(100),YEAR(I.invoice_date))  <> '" & DateTime.Now.Month & "-" & DateTime.Now.Year & "' AND ").Replace("WHERE TE.ol_client_id = 1 AND", "WHERE TE.ol_client_id = 1 AND CONVERT(varchar(100), MONTH(TE.Slip_date))+'-'+  Convert(varchar(100),YEAR(TE.Slip_Date))  <> '" & DateTime.Now.Month & "-" & DateTime.Now.Year & "' AND ")
                    End If

                    If Not Chart_Filters.listPrincipal Is Nothing Then
                        Dim sList As String = ""
                        For Each sVal As String In Chart_Filters.listPrincipal
                            ' Each value has its quotes doubled and is wrapped in quotes, with
                            ' commas between values: A and O'B become 'A','O''B'.
                            If sList = "" Then sList = sList & "'" & Replace(sVal, "'", "''") & "'" Else sList = sList & ",'" & Replace(sVal, "'", "''") & "'"
                        Next
                        ViewState("FullQueryGross") = ViewState("FullQueryGross").ToString().Replace("WHERE", "WHERE  p.principle_id  IN(" & sList & " ) AND ")
                        ViewState("FullQueryCost") = ViewState("FullQueryCost").ToString().Replace("WHERE", "WHERE  p.principle_id  IN(" & sList & " ) AND ")
                        ' Later filters are inserted right after WHERE, so the condition applied
                        ' last ends up first in the clause.
                        ViewState("Unionquery") = ViewState("Unionquery").ToString().Replace("WHERE", "WHERE  p.principle_id  IN(" & sList & " ) AND ")
                    End If
                    If Not Chart_Filters.listDepartment Is Nothing Then
                        Dim sList As String = ""
                        For Each sVal As String In Chart_Filters.listDepartment
                            If sList = "" Then sList = sList & "'" & Replace(sVal, "'", "''") & "'" Else sList = sList & ",'" & Replace(sVal, "'", "''") & "'"
                        Next
                        ViewState("FullQueryGross") = ViewState("FullQueryGross").ToString().Replace("WHERE", "WHERE  P.department  IN(" & sList & " ) AND ")
                        ViewState("FullQueryCost") = ViewState("FullQueryCost").ToString().Replace("WHERE", "WHERE  P.department  IN(" & sList & " ) AND ")
                        ViewState("Unionquery") = ViewState("Unionquery").ToString().Replace("WHERE", "WHERE  P.department  IN(" & sList & " ) AND ")
                    End If

                    If Chart_Filters.activeProjects Then
                        ' The join goes in front of WHERE, so the stored query must already use
                        ' alias P for the project table. It limits rows to projects the session
                        ' user belongs to.
                        ViewState("FullQueryGross") = ViewState("FullQueryGross").ToString().Replace("WHERE", " INNER JOIN PROJECT_MEMBER PM ON PM.user_ID='" & Replace(Session("gs_user_id") & "", "'", "''") & "' AND PM.Project_ID=P.Project_ID  WHERE P.Status = 'Active' AND ")
                        ViewState("FullQueryCost") = ViewState("FullQueryCost").ToString().Replace("WHERE", " INNER JOIN PROJECT_MEMBER PM ON PM.user_ID='" & Replace(Session("gs_user_id") & "", "'", "''") & "' AND PM.Project_ID=P.Project_ID  WHERE P.Status = 'Active' AND ")
                        ViewState("Unionquery") = ViewState("Unionquery").ToString().Replace("WHERE", " INNER JOIN PROJECT_MEMBER PM ON PM.user_ID='" & Replace(Session("gs_user_id") & "", "'", "''") & "' AND PM.Project_ID=P.Project_ID  WHERE P.Status = 'Active' AND ")
                    End If


                    grossSeries.Points.Clear()
                    costSeries.Points.Clear()
                    profitSeries.Points.Clear()
                    ' Empties the chart's series collection so that only the three series built
                    ' below are shown.
                    Profitability_Chart.Series.Clear()
                Else
                    ' With no filters the range runs from one year ago to today. The yyyyMMdd
                    ' invariant form is read by SQL Server the same way under any language
                    ' setting.
                    ViewState("FullQueryGross") = ViewState("FullQueryGross").ToString().Replace("WHERE", "WHERE I.invoice_date BETWEEN '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyyMMdd", CultureInfo.InvariantCulture) & "' AND '" & Today.ToString("yyyyMMdd", CultureInfo.InvariantCulture) & "' AND ")
                    ViewState("FullQueryCost") = ViewState("FullQueryCost").ToString().Replace("WHERE", "WHERE TE.slip_date BETWEEN '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyyMMdd", CultureInfo.InvariantCulture) & "' AND '" & Today.ToString("yyyyMMdd", CultureInfo.InvariantCulture) & "' AND ")
                    ViewState("Unionquery") = ViewState("Unionquery").ToString().Replace("WHERE  I.ol_client_id = 1 AND", "WHERE  I.ol_client_id = 1 AND I.invoice_date BETWEEN '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyyMMdd", CultureInfo.InvariantCulture) & "' AND '" & Today.ToString("yyyyMMdd", CultureInfo.InvariantCulture) & "' AND ").Replace("WHERE TE.ol_client_id = 1 AND", "WHERE TE.ol_client_id = 1 AND TE.slip_date BETWEEN '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyyMMdd", CultureInfo.InvariantCulture) & "' AND '" & Today.ToString("yyyyMMdd", CultureInfo.InvariantCulture) & "' AND ")
                End If

                ' The union query supplies the x-axis months. Its row order becomes point order,
                ' and each row index is used later as the point index.
                Dim dt As DataTable = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), ViewState("Unionquery"))
                ' Every month gets a zero point in all three series, so indexes line up and months
                ' missing from the gross or cost results still show as zero.
                For i As Integer = 0 To dt.Rows.Count - 1
                    grossSeries.Points.AddXY((dt.Rows(i)("MyMonthName")), 0)
                    costSeries.Points.AddXY((dt.Rows(i)("MyMonthName")), 0)
                    profitSeries.Points.AddXY((dt.Rows(i)("MyMonthName")), 0)
                Next

                rs = oSqlNative.ExecuteSqlReader(ViewState("FullQueryGross"))


                Dim ind As Integer
                While rs.Read()

                    ' Finds the month's row in the union results and uses its index as the point
                    ' to update. If the union results hold three months and this row names the
                    ' second one, ind is 1. A month the union lacks makes (0) throw, and the catch
                    ' then leaves the chart without these series.
                    ind = dt.Rows.IndexOf(dt.Select("MyMonthName='" & rs("MyMonthName") & "'")(0))
                    grossSeries.Points.Item(ind).SetValueY(rs("MyRevenue"))
                    grossSeries.Points.Item(ind).ToolTip = AOCulture.gf_ApplyCurrencyFormat(rs("MyRevenue"), 2)
                End While

                rs.Close()

                ' The cost reader fills the cost points by the same month-index lookup that the
                ' gross loop uses.
                rscost = oSqlNative.ExecuteSqlReader(ViewState("FullQueryCost"))

                While rscost.Read()

                    ind = dt.Rows.IndexOf(dt.Select("MyMonthName='" & rscost("MyMonthName") & "'")(0))
                    costSeries.Points.Item(ind).SetValueY(rscost("TOTALCOST"))
                    costSeries.Points.Item(ind).ToolTip = AOCulture.gf_ApplyCurrencyFormat(rscost("TOTALCOST") & "", 2)
                End While
                rscost.Close()

                For i As Integer = 0 To dt.Rows.Count - 1


                    ' Profit is gross minus cost at the same index: 5000 gross and 3200 cost give
                    ' 1800. Months with no data stay at 0 in both series and give 0 profit.
                    profitSeries.Points.Item(i).SetValueY(grossSeries.Points.Item(i).YValues(0) - costSeries.Points.Item(i).YValues(0))
                    profitSeries.Points.Item(i).ToolTip = AOCulture.gf_ApplyCurrencyFormat((grossSeries.Points.Item(i).YValues(0) - costSeries.Points.Item(i).YValues(0)), 2)
                Next

                ' A line through a single point draws no segment, so one month is shown as a
                ' column with no border.
                If (dt.Rows.Count = 1) Then
                    profitSeries.ChartType = SeriesChartType.Column
                    profitSeries.BorderWidth = 0
                End If


                ' Series are added only after every query has succeeded, so a failure above leaves
                ' these three off the chart.
                Profitability_Chart.Series.Add(grossSeries)
                Profitability_Chart.Series.Add(costSeries)
                Profitability_Chart.Series.Add(profitSeries)

                Profitability_Chart.ChartAreas("chartArea").AxisX.Title = "Month/Year"
                ' The y-axis title starts with the currency symbol from AOCulture, matching the
                ' currency format used in the tooltips.
                Profitability_Chart.ChartAreas("chartArea").AxisY.Title = AOCulture.gf_getCurrencySymbol() + " Amount"

                Profitability_Chart.ChartAreas("chartArea").AxisX.MajorGrid.Enabled = False
                f_dt = Nothing
            End If
        Catch ex As Exception
            System.Diagnostics.Trace.TraceError(ex.ToString())
        Finally
            f_dt = Nothing
            ' Closes readers that an exception left open. On success rs and rscost were already
            ' closed above.
            If rs Is Nothing = False Then rs.Close()
            If rscost Is Nothing = False Then rscost.Close()
            If rsi Is Nothing = False Then rsi.Close()
        End Try
    End Function

End Class
