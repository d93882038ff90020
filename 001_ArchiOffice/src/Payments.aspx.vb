Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.UI.DataVisualization.Charting
Imports System.Drawing
Imports System.Web.UI
Imports System.Web.UI.WebControls


''' <summary>
''' Code-behind page that renders a stacked column chart of payments and retainer payments per
''' month; every load rebuilds it from series queries stored in the database.
''' </summary>
Public Class Payments
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Runs the two per-series readers, while the month list and the series definitions come
    ''' through mdlData on the session connection.
    ''' </summary>
    Private sqlNative As SQLNative
    ''' <summary>
    ''' Scratch table holding the chart's series definitions; it is cleared in the Finally block
    ''' once the chart is built.
    ''' </summary>
    Dim f_dt As DataTable = Nothing
    Dim f_sql As String = ""

    ''' <summary>
    ''' Runs on every request, postbacks included, so the queries are always rebuilt from their
    ''' stored text and filters never pile up across postbacks.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        fp_BuildRealizationChart()
    End Sub

    ''' <summary>
    ''' Declared as a Function with no return type, so it returns Object (Nothing); Page_Load
    ''' ignores the result and only the chart's side effects matter.
    ''' </summary>
    Private Function fp_BuildRealizationChart()

        Dim ds_Data_1 As SqlDataReader = Nothing
        Dim ds_Data_2 As SqlDataReader = Nothing
        sqlNative = New SQLNative()

        Dim paymentsFilters As chartRTFilters
        ' Loads the saved filter settings for the same chart id that the series query below
        ' selects.
        paymentsFilters = (New ChartFilters).LoadFilterData("C369D719-AC6D-4004-96A3-5DE1B76E67B6")

        Try
            ' Each returned row is one series; column 2 of each row (series_sql_query) is the SQL
            ' text the lines below read through ItemArray(2).
            f_sql = "SELECT chart.chart_id,chart.chart_name,chart_series.series_sql_query,chart_series.series_label from chart INNER JOIN chart_series ON chart.chart_id=chart_series.chart_id WHERE chart.chart_id='C369D719-AC6D-4004-96A3-5DE1B76E67B6' ORDER By chart_name ASC;"
            f_dt = mdlData.gf_GetDataTable2(CType(Session("cnGlobal"), SqlClient.SqlConnection), f_sql)
            If f_dt IsNot Nothing AndAlso f_dt.Rows.Count <> 0 Then
                Dim series1 As Series
                Dim series2 As Series
                series1 = New Series
                series2 = New Series

                series1.LegendText = "Payments"
                series1.ChartType = SeriesChartType.StackedColumn
                series1.Color = System.Drawing.ColorTranslator.FromHtml("#449C42")
                series2.LegendText = "Retainer Payments"
                series2.ChartType = SeriesChartType.StackedColumn
                series2.Color = System.Drawing.ColorTranslator.FromHtml("#96C440")
                ' Select(...)(0) throws if no row has that label; the Catch then logs the error
                ' and the chart is left without series.
                Me.ViewState("FullQuery_Payments") = f_dt.Select("series_label='Payments'")(0).ItemArray(2).ToString
                Me.ViewState("FullQuery_Retainer") = f_dt.Select("series_label='Retainer Payments'")(0).ItemArray(2).ToString
                Me.ViewState("Unionquery") = f_dt.Select("series_label='UnionQuery'")(0).ItemArray(2).ToString
                ' Filters are applied when the postback came from btnSaveFilters or when saved
                ' filters exist; otherwise the Else branch applies a default one-year window.
                If (Not Request.Item(postEventSourceID) Is Nothing AndAlso Request.Item(postEventSourceID).Equals("btnSaveFilters")) _
                    OrElse paymentsFilters.hasFilters Then
                    'Filter queries based on filters
                    'DATE FILTER
                    If Not paymentsFilters.fromDate Is Nothing AndAlso Not paymentsFilters.toDate Is Nothing Then
                        ' String.Replace swaps every "WHERE" in the query, so each filter's
                        ' condition is put at the front of every WHERE clause, and a later filter
                        ' ends up ahead of an earlier one, e.g. "WHERE T.ol_client_id = 1" becomes
                        ' "WHERE T.transaction_date BETWEEN 'a' AND 'b' AND T.ol_client_id = 1".
                        If paymentsFilters.fromDate.ToString <> "" AndAlso paymentsFilters.toDate.ToString <> "" Then
                            ViewState("FullQuery_Payments") = ViewState("FullQuery_Payments").ToString.Replace("WHERE", "WHERE T.transaction_date BETWEEN '" & AOCulture.gf_ConvertToSystemDate(paymentsFilters.fromDate) & "' AND '" & AOCulture.gf_ConvertToSystemDate(paymentsFilters.toDate) & "' AND ")
                            ViewState("FullQuery_Retainer") = ViewState("FullQuery_Retainer").ToString.Replace("WHERE", "WHERE T.transaction_date BETWEEN '" & AOCulture.gf_ConvertToSystemDate(paymentsFilters.fromDate) & "' AND '" & AOCulture.gf_ConvertToSystemDate(paymentsFilters.toDate) & "' AND ")
                            ViewState("Unionquery") = ViewState("Unionquery").ToString.Replace("WHERE", "WHERE T.transaction_date BETWEEN '" & AOCulture.gf_ConvertToSystemDate(paymentsFilters.fromDate) & "' AND '" & AOCulture.gf_ConvertToSystemDate(paymentsFilters.toDate) & "' AND ")
                        End If
                    End If
                    'exlude current month
                    If paymentsFilters.excludeCurrMonth Then

                        ' Both sides build "month-year" with no leading zero, because MONTH()
                        ' converted to varchar and Date.Now.Month both give e.g. "3", so rows from
                        ' the server's current month, such as "3-<year>", are left out.
                        ViewState("FullQuery_Payments") = ViewState("FullQuery_Payments").ToString.Replace("WHERE", "WHERE CONVERT(varchar(100), MONTH(T.transaction_date))+'-'+  Convert(varchar(100),YEAR(T.transaction_date))  <> '" & Date.Now.Month & "-" & Date.Now.Year & "' AND ")
                        ViewState("FullQuery_Retainer") = ViewState("FullQuery_Retainer").ToString.Replace("WHERE", "WHERE CONVERT(varchar(100), MONTH(T.transaction_date))+'-'+  Convert(varchar(100),YEAR(T.transaction_date))  <> '" & Date.Now.Month & "-" & Date.Now.Year & "' AND ")
                        ViewState("Unionquery") = ViewState("Unionquery").ToString.Replace("WHERE", "WHERE CONVERT(varchar(100), MONTH(T.transaction_date))+'-'+  Convert(varchar(100),YEAR(T.transaction_date))  <> '" & Date.Now.Month & "-" & Date.Now.Year & "' AND ")

                    End If

                    ' LIST PRINCIPAL
                    If Not paymentsFilters.listPrincipal Is Nothing Then
                        Dim listPrincipals As String = ""
                        ' Builds a quoted, comma-separated list with embedded quotes doubled, e.g.
                        ' items A and O'B give 'A','O''B'.
                        For Each item As String In paymentsFilters.listPrincipal
                            If listPrincipals = "" Then
                                listPrincipals = listPrincipals & "'" & Replace(item, "'", "''") & "'"
                            Else
                                listPrincipals = listPrincipals & ",'" & Replace(item, "'", "''") & "'"
                            End If
                        Next
                        ' Inserted after the date and month conditions, so in the final text it
                        ' precedes them in each WHERE clause.
                        ViewState("FullQuery_Payments") = ViewState("FullQuery_Payments").ToString.Replace("WHERE", "WHERE  P.principle_id  IN(" & listPrincipals & " ) AND ")
                        ViewState("FullQuery_Retainer") = ViewState("FullQuery_Retainer").ToString.Replace("WHERE", "WHERE  P.principle_id  IN(" & listPrincipals & " ) AND ")
                        ViewState("Unionquery") = ViewState("Unionquery").ToString.Replace("WHERE", "WHERE  P.principle_id  IN(" & listPrincipals & " ) AND ")
                    End If
                    ' LIST DEPARTMENT
                    If Not paymentsFilters.listDepartment Is Nothing Then
                        Dim listDepartments As String = ""
                        For Each item As String In paymentsFilters.listDepartment
                            If listDepartments = "" Then
                                listDepartments = listDepartments & "'" & Replace(item, "'", "''") & "'"
                            Else
                                listDepartments = listDepartments & ",'" & Replace(item, "'", "''") & "'"
                            End If
                        Next
                        ViewState("FullQuery_Payments") = ViewState("FullQuery_Payments").ToString.Replace("WHERE", "WHERE P.department  IN(" & listDepartments & " ) AND ")
                        ViewState("FullQuery_Retainer") = ViewState("FullQuery_Retainer").ToString.Replace("WHERE", "WHERE P.department  IN(" & listDepartments & " ) AND ")
                        ViewState("Unionquery") = ViewState("Unionquery").ToString.Replace("WHERE", "WHERE P.department  IN(" & listDepartments & " ) AND ")
                    End If
                    'Exlude Inactive Projects
                    If paymentsFilters.activeProjects Then

                        ' The replacement puts a join to PROJECT_MEMBER ahead of the WHERE
                        ' keyword, so only projects the session user belongs to and whose status
                        ' is Active are counted.
                        ViewState("FullQuery_Payments") = ViewState("FullQuery_Payments").ToString.Replace("WHERE", " INNER JOIN PROJECT_MEMBER PM ON PM.user_ID='" & Session("gs_user_id") & "' AND PM.Project_ID=P.Project_ID  WHERE P.Status = 'Active' AND ")
                        ViewState("FullQuery_Retainer") = ViewState("FullQuery_Retainer").ToString.Replace("WHERE", " INNER JOIN PROJECT_MEMBER PM ON PM.user_ID='" & Session("gs_user_id") & "' AND PM.Project_ID=P.Project_ID  WHERE P.Status = 'Active' AND ")
                        ViewState("Unionquery") = ViewState("Unionquery").ToString.Replace("WHERE", " INNER JOIN PROJECT_MEMBER PM ON PM.user_ID='" & Session("gs_user_id") & "' AND PM.Project_ID=P.Project_ID  WHERE P.Status = 'Active' AND ")

                    End If

                    ' The new series are still empty; clearing the chart's series drops any series
                    ' it already held, so only the two added below are shown.
                    series1.Points.Clear()
                    series2.Points.Clear()
                    payments_Chart.Series.Clear()


                Else
                    ' Matches only the exact text "WHERE  T.ol_client_id = 1" with two spaces;
                    ' when it is found, rows are limited to the range from the same day one year
                    ' back to today, both as invariant yyyyMMdd strings.
                    ViewState("FullQuery_Payments") = ViewState("FullQuery_Payments").ToString.Replace("WHERE  T.ol_client_id = 1", "WHERE  T.ol_client_id = 1 AND T.transaction_date BETWEEN '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & "' AND '" & Today.ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & "' ")
                    ViewState("FullQuery_Retainer") = ViewState("FullQuery_Retainer").ToString.Replace("WHERE  T.ol_client_id = 1", "WHERE  T.ol_client_id = 1 AND T.transaction_date BETWEEN '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & "' AND '" & Today.ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & "' ")
                    ViewState("Unionquery") = ViewState("Unionquery").ToString.Replace("WHERE  T.ol_client_id = 1", "WHERE  T.ol_client_id = 1 AND T.transaction_date BETWEEN '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & "' AND '" & Today.ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & "' ")
                End If
                'Payments
                Dim dt As DataTable = mdlData.gf_GetDataTable2(CType(Session("cnGlobal"), SqlClient.SqlConnection), Me.ViewState("Unionquery"))
                ' The union query's rows decide which months form the x axis, and this reader
                ' supplies the payment amounts placed on them.
                If (Not Me.ViewState("FullQuery_Payments") Is Nothing) Then ds_Data_1 = sqlNative.ExecuteSqlReader(Me.ViewState("FullQuery_Payments"))
                Dim index As Integer
                ' Every month gets a zero point in both series in row order, so point index equals
                ' row index in dt; months without data then show zero and the stacks stay aligned.
                For i As Integer = 0 To dt.Rows.Count - 1
                    series1.Points.AddXY(dt.Rows(i)("MyMonthName"), New Object() _
                    {0})
                    series2.Points.AddXY(dt.Rows(i)("MyMonthName"), New Object() _
                    {0})
                Next
                ' Each reader row is matched to its month's row in dt, and that row's index picks
                ' the point to overwrite; a month missing from the union result makes
                ' Select(...)(0) throw, which ends in the Catch.
                While ds_Data_1.Read()
                    index = dt.Rows.IndexOf(dt.Select("MyMonthName='" & ds_Data_1("MyMonthName") & "'")(0))
                    ' SetValueY replaces the zero placeholder with the amount, and the tooltip
                    ' shows that value in currency format with two decimals.
                    series1.Points(index).SetValueY(New Object() {ds_Data_1("amount")})
                    series1.Points(index).ToolTip = AOCulture.gf_ApplyCurrencyFormat(CObj(series1.Points(index).YValues(0)), 2)
                End While
                ds_Data_1.Close()
                'Retainer Payments
                If Not Me.ViewState("FullQuery_Retainer") Is Nothing Then ds_Data_2 = sqlNative.ExecuteSqlReader(Me.ViewState("FullQuery_Retainer"))
                ' Fills the retainer series the same way as the payments series, using the same
                ' month-to-index lookup so each bar stacks on the matching payments bar.
                While ds_Data_2.Read()
                    index = dt.Rows.IndexOf(dt.Select("MyMonthName='" & ds_Data_2("MyMonthName") & "'")(0))
                    series2.Points(index).SetValueY(New Object() {ds_Data_2("amount")})
                    series2.Points(index).ToolTip = AOCulture.gf_ApplyCurrencyFormat(CObj(series2.Points(index).YValues(0)), 2)
                End While
                ds_Data_2.Close()
                'Adding to Series
                payments_Chart.Series.Add(series1)
                ' Series are drawn in the order added, so payments form the lower part of each
                ' stacked column and retainer payments the upper part.
                payments_Chart.Series.Add(series2)
                payments_Chart.ChartAreas("chartArea").AxisX.Title = "Month/Year"
                ' The y-axis title starts with the culture's currency symbol, matching the
                ' currency format used in the point tooltips.
                payments_Chart.ChartAreas("chartArea").AxisY.Title = AOCulture.gf_getCurrencySymbol() & " Payments"
                payments_Chart.ChartAreas("chartArea").AxisX.MajorGrid.Enabled = False

            End If

        Catch ex As Exception
            ' Any failure, from a missing series label to a query error, is only traced, and the
            ' page still renders with whatever the chart holds at that point.
            System.Diagnostics.Trace.TraceError(ex.ToString())
        Finally

            ' Closes the readers even when an exception skipped the Close calls above; calling
            ' Close on a reader that is already closed has no effect.
            f_dt = Nothing
            If ds_Data_1 IsNot Nothing Then ds_Data_1.Close()
            If ds_Data_2 IsNot Nothing Then ds_Data_2.Close()
        End Try


    End Function
End Class
