Imports System.Web.UI.DataVisualization.Charting
Imports System.Data.SqlClient
Imports System.Data
Imports System.Drawing
Imports System.Drawing.Color
''' <summary>
''' No overview: Imports lines come first.
''' </summary>
Public Class AccountsReceivable
    Inherits System.Web.UI.Page
    Private f_sqlNative As SQLNative
    ''' <summary>
    ''' Holds the chart-definition rows loaded at the start of the build; the Finally block sets it
    ''' back to Nothing, so it has no meaning between requests.
    ''' </summary>
    Private f_dt As Data.DataTable = Nothing
    Private f_sql As String = ""
    ''' <summary>
    ''' The chart is rebuilt on every request, postbacks included, and any exception is caught
    ''' inside the builder, so the page still renders if the build fails.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        fp_BuildAccountsRecievableChart()
    End Sub


#Region "Chart Logic"
    ''' <summary>
    ''' Reads four stored series queries, one per aging bucket, and narrows their WHERE clauses with
    ''' the saved or posted filters. It runs each query into its own stacked column, then computes a
    ''' separate receivables total from the invoice table for the X-axis title. It has no declared
    ''' return type and returns no value.
    ''' </summary>
    Private Function fp_BuildAccountsRecievableChart()
        ' The readers are declared outside the Try so the Finally block can close any that an
        ' exception leaves open.
        Dim drQB As SqlDataReader = Nothing
        Dim drQB30 As SqlDataReader = Nothing
        Dim drQB60 As SqlDataReader = Nothing
        Dim drQB90 As SqlDataReader = Nothing
        f_sqlNative = New SQLNative
        ' Filters are loaded with the same chart id that the query below selects, so the filters
        ' and the series queries belong to the same chart.
        Dim myFilters As chartRTFilters
        'load search option from database
        myFilters = New ChartFilters().LoadFilterData("3B3B98B5-875A-40C0-8699-CFB5E29BA0A7")
        Try
            ' Returns one row per series. Column index 2 is series_sql_query, which is read by
            ' position further down.
            f_sql = "SELECT chart.chart_id,chart.chart_name,chart_series.series_sql_query,chart_series.series_label from chart INNER JOIN chart_series ON chart.chart_id=chart_series.chart_id WHERE chart.chart_id='3B3B98B5-875A-40C0-8699-CFB5E29BA0A7' ORDER By chart_name ASC;"
            f_dt = gf_GetDataTable2(CType(Session("cnGlobal"), Data.SqlClient.SqlConnection), f_sql)

            ' With no definition rows, no series are added and the axis titles are left as they
            ' are.
            If f_dt IsNot Nothing AndAlso f_dt.Rows.Count <> 0 Then

                ' The four buckets are stacked columns, and each one carries its own colour and
                ' legend text.
                Dim Series_0_30 As New Series()
                Dim Series_31_60 As New Series()
                Dim Series_61_90 As New Series()
                Dim Series_90 As New Series()
                Dim Series_gt_90 As New Series()
                ' Starts as the bare keyword so each filter can replace "WHERE" with "WHERE
                ' <condition> AND ". After a date filter it reads "WHERE I.invoice_date BETWEEN
                ' 'a' AND 'b' AND ", and the finalized-invoice condition appended later completes
                ' it.
                Dim sqlWhereOption As String = "WHERE"

                ' The gradient runs from Color at the top to BackSecondaryColor at the bottom.
                Series_0_30.LegendText = "0-30"
                Series_0_30.Color = ColorTranslator.FromHtml("#2F9143")
                Series_0_30.ChartType = SeriesChartType.StackedColumn
                Series_0_30.BackSecondaryColor = ColorTranslator.FromHtml("#96C440")
                Series_0_30.BackGradientStyle = GradientStyle.TopBottom


                Series_31_60.LegendText = "31-60"
                Series_31_60.Color = ColorTranslator.FromHtml("#3D89C8")
                Series_31_60.ChartType = SeriesChartType.StackedColumn
                Series_31_60.BackSecondaryColor = ColorTranslator.FromHtml("#28AAE6")
                Series_31_60.BackGradientStyle = GradientStyle.TopBottom

                Series_61_90.LegendText = "61-90"
                Series_61_90.Color = ColorTranslator.FromHtml("#E46E17")
                Series_61_90.ChartType = SeriesChartType.StackedColumn
                Series_61_90.BackSecondaryColor = System.Drawing.Color.SandyBrown
                Series_61_90.BackGradientStyle = GradientStyle.TopBottom

                ' The >90 bucket sets no secondary colour or gradient, only a border width.
                Series_gt_90.LegendText = ">90"
                Series_gt_90.Color = ColorTranslator.FromHtml("#EF3124")
                Series_gt_90.ChartType = SeriesChartType.StackedColumn
                Series_gt_90.BorderWidth = 5

                ' The row labelled 'Current' supplies the 0-30 bucket. If a label has no row, the
                ' (0) index throws, the Catch traces it, and the chart gets no series.
                ViewState("Current") = f_dt.Select("series_label='Current'")(0).ItemArray(2).ToString
                ViewState("31-60") = f_dt.Select("series_label='31-60'")(0).ItemArray(2).ToString
                ViewState("61-90") = f_dt.Select("series_label='61-90'")(0).ItemArray(2).ToString
                ViewState(">90") = f_dt.Select("series_label='>90'")(0).ItemArray(2).ToString
                ' Filters apply when the request was posted by btnSaveFilters or the stored
                ' filters report hasFilters. Otherwise the one-year default window in the Else
                ' branch is used.
                If (Not Request.Item(postEventSourceID) Is Nothing AndAlso Request.Item(postEventSourceID).Equals("btnSaveFilters")) OrElse myFilters.hasFilters Then

                    ' A range is applied only when both ends are present and non-empty; a
                    ' one-sided range is ignored.
                    If Not myFilters.fromDate Is Nothing AndAlso Not myFilters.toDate Is Nothing Then
                        If myFilters.fromDate.ToString <> "" AndAlso myFilters.toDate.ToString <> "" Then
                            ' String.Replace rewrites every "WHERE" in the stored SQL, subqueries
                            ' included. The inserted text itself starts with WHERE, so each later
                            ' filter lands in front of the earlier ones. The date range, for
                            ' example, ends up last in the final clause.
                            ViewState("Current") = ViewState("Current").ToString.Replace("WHERE", "WHERE I.invoice_date BETWEEN '" & AOCulture.gf_ConvertToSystemDate(myFilters.fromDate) & "' AND '" & AOCulture.gf_ConvertToSystemDate(myFilters.toDate) & "' AND ")
                            ViewState("31-60") = ViewState("31-60").ToString.Replace("WHERE", "WHERE I.invoice_date BETWEEN '" & AOCulture.gf_ConvertToSystemDate(myFilters.fromDate) & "' AND '" & AOCulture.gf_ConvertToSystemDate(myFilters.toDate) & "' AND ")
                            ViewState("61-90") = ViewState("61-90").ToString.Replace("WHERE", "WHERE I.invoice_date BETWEEN '" & AOCulture.gf_ConvertToSystemDate(myFilters.fromDate) & "' AND '" & AOCulture.gf_ConvertToSystemDate(myFilters.toDate) & "' AND ")
                            ViewState(">90") = ViewState(">90").ToString.Replace("WHERE", "WHERE I.invoice_date BETWEEN '" & AOCulture.gf_ConvertToSystemDate(myFilters.fromDate) & "' AND '" & AOCulture.gf_ConvertToSystemDate(myFilters.toDate) & "' AND ")
                            sqlWhereOption = sqlWhereOption.Replace("WHERE", "WHERE I.invoice_date BETWEEN '" & AOCulture.gf_ConvertToSystemDate(myFilters.fromDate) & "' AND '" & AOCulture.gf_ConvertToSystemDate(myFilters.toDate) & "' AND ")
                        End If
                    End If

                    ' The month-year comparison uses the web server's clock. Neither SQL MONTH nor
                    ' the .NET Month value is zero-padded, so both sides produce strings of the
                    ' same shape, such as "3-2024".
                    If myFilters.excludeCurrMonth Then
                        'MONTH() function is based on current date of the server when quering the db 
                        'when converting only gets current month and won't be able to search
                        ViewState("Current") = ViewState("Current").ToString.Replace("WHERE", "WHERE CONVERT(varchar(100), MONTH(I.invoice_date))+'-'+  Convert(varchar(100),YEAR(I.invoice_date))  <> '" & System.DateTime.Now.Month & "-" & System.DateTime.Now.Year & "' AND ")
                        ViewState("31-60") = ViewState("31-60").ToString.Replace("WHERE", "WHERE CONVERT(varchar(100), MONTH(I.invoice_date))+'-'+  Convert(varchar(100),YEAR(I.invoice_date))  <> '" & System.DateTime.Now.Month & "-" & System.DateTime.Now.Year & "' AND ")
                        ViewState("61-90") = ViewState("61-90").ToString.Replace("WHERE", "WHERE CONVERT(varchar(100), MONTH(I.invoice_date))+'-'+  Convert(varchar(100),YEAR(I.invoice_date))  <> '" & System.DateTime.Now.Month & "-" & System.DateTime.Now.Year & "' AND ")
                        ViewState(">90") = ViewState(">90").ToString.Replace("WHERE", "WHERE CONVERT(varchar(100), MONTH(I.invoice_date))+'-'+  Convert(varchar(100),YEAR(I.invoice_date))  <> '" & System.DateTime.Now.Month & "-" & System.DateTime.Now.Year & "' AND ")
                        sqlWhereOption = sqlWhereOption.Replace("WHERE", "WHERE CONVERT(varchar(100), MONTH(I.invoice_date))+'-'+  Convert(varchar(100),YEAR(I.invoice_date))  <> '" & System.DateTime.Now.Month & "-" & System.DateTime.Now.Year & "' AND ")
                    End If

                    ' Each id is wrapped in single quotes, any embedded quote is doubled, and the
                    ' values are comma-joined. Ids a and b give 'a','b'.
                    If Not myFilters.listPrincipal Is Nothing Then
                        Dim strPrincipals As String = ""
                        For Each f_Principal As String In myFilters.listPrincipal
                            If strPrincipals = "" Then
                                strPrincipals &= "'" & Replace(f_Principal, "'", "''") & "'"
                            Else
                                strPrincipals &= ",'" & Replace(f_Principal, "'", "''") & "'"
                            End If
                        Next
                        ViewState("Current") = ViewState("Current").ToString.Replace("WHERE", "WHERE  p.principle_id  IN(" & strPrincipals & " ) AND ")
                        ViewState("31-60") = ViewState("31-60").ToString.Replace("WHERE", "WHERE  p.principle_id  IN(" & strPrincipals & " ) AND ")
                        ViewState("61-90") = ViewState("61-90").ToString.Replace("WHERE", "WHERE  p.principle_id  IN(" & strPrincipals & " ) AND ")
                        ViewState(">90") = ViewState(">90").ToString.Replace("WHERE", "WHERE  p.principle_id  IN(" & strPrincipals & " ) AND ")
                        ' The total query reads only the invoice table. The first project-based
                        ' filter therefore inserts a left join to project aliased p ahead of
                        ' WHERE. The bucket queries get no join here, because their stored SQL
                        ' already refers to P.
                        sqlWhereOption = sqlWhereOption.Replace("WHERE", "left join project p on p.project_id=i.project_id WHERE  p.principle_id  IN(" & strPrincipals & " ) AND ")
                    End If

                    If Not myFilters.listDepartment Is Nothing Then
                        Dim strDepartments As String = ""
                        For Each f_Department As String In myFilters.listDepartment
                            If strDepartments = "" Then
                                strDepartments &= "'" & Replace(f_Department, "'", "''") & "'"
                            Else
                                strDepartments &= ",'" & Replace(f_Department, "'", "''") & "'"
                            End If
                        Next
                        ViewState("Current") = ViewState("Current").ToString.Replace("WHERE", "WHERE  P.department  IN(" & strDepartments & " ) AND ")
                        ViewState("31-60") = ViewState("31-60").ToString.Replace("WHERE", "WHERE  P.department  IN(" & strDepartments & " ) AND ")
                        ViewState("61-90") = ViewState("61-90").ToString.Replace("WHERE", "WHERE  P.department  IN(" & strDepartments & " ) AND ")
                        ViewState(">90") = ViewState(">90").ToString.Replace("WHERE", "WHERE  P.department  IN(" & strDepartments & " ) AND ")
                        ' The project join is added only if the principal filter has not already
                        ' added it. The department, active-project and leader blocks each test the
                        ' earlier filters for the same reason.
                        If Not myFilters.listPrincipal Is Nothing Then
                            sqlWhereOption = sqlWhereOption.Replace("WHERE", "WHERE  P.department  IN(" & strDepartments & " ) AND ")
                        Else
                            sqlWhereOption = sqlWhereOption.Replace("WHERE", " left join project p on p.project_id=i.project_id WHERE  P.department  IN(" & strDepartments & " ) AND ")
                        End If
                    End If

                    ' This adds an inner join that keeps only projects where the session user is a
                    ' project member, plus an Active status condition. Because the replace targets
                    ' "WHERE", the join text lands just before the WHERE keyword.
                    If myFilters.activeProjects Then
                        'Follow same logic from Customer_Chart.aspx.vb
                        'added check only for project members
                        ViewState("Current") = ViewState("Current").ToString.Replace("WHERE", "  INNER JOIN PROJECT_MEMBER PM ON PM.user_ID='" & Session("gs_user_id") & "' AND PM.Project_ID=P.Project_ID  WHERE P.Status = 'Active' AND ")
                        ViewState("31-60") = ViewState("31-60").ToString.Replace("WHERE", "  INNER JOIN PROJECT_MEMBER PM ON PM.user_ID='" & Session("gs_user_id") & "' AND PM.Project_ID=P.Project_ID  WHERE P.Status = 'Active' AND ")
                        ViewState("61-90") = ViewState("61-90").ToString.Replace("WHERE", "  INNER JOIN PROJECT_MEMBER PM ON PM.user_ID='" & Session("gs_user_id") & "' AND PM.Project_ID=P.Project_ID  WHERE P.Status = 'Active' AND ")
                        ViewState(">90") = ViewState(">90").ToString.Replace("WHERE", "  INNER JOIN PROJECT_MEMBER PM ON PM.user_ID='" & Session("gs_user_id") & "' AND PM.Project_ID=P.Project_ID  WHERE P.Status = 'Active' AND ")
                        ' If a principal or department filter already inserted the project join,
                        ' only the member join and the status condition are added.
                        If Not myFilters.listPrincipal Is Nothing OrElse Not myFilters.listDepartment Is Nothing Then
                            sqlWhereOption = sqlWhereOption.Replace("WHERE", "  INNER JOIN PROJECT_MEMBER PM ON PM.user_ID='" & Session("gs_user_id") & "' AND PM.Project_ID=P.Project_ID  WHERE P.Status = 'Active' AND ")
                        Else
                            sqlWhereOption = sqlWhereOption.Replace("WHERE", " left join project p on p.project_id=i.project_id  INNER JOIN PROJECT_MEMBER PM ON PM.user_ID='" & Session("gs_user_id") & "' AND PM.Project_ID=P.Project_ID  WHERE P.Status = 'Active' AND ")
                        End If
                    End If
                    If Not myFilters.listLeader Is Nothing Then
                        Dim strLeaders As String = ""
                        For Each leaderId As String In myFilters.listLeader
                            If strLeaders = "" Then
                                strLeaders &= "'" & Replace(leaderId, "'", "''") & "'"
                            Else
                                strLeaders &= ",'" & Replace(leaderId, "'", "''") & "'"
                            End If
                        Next
                        ViewState("Current") = ViewState("Current").ToString.Replace("WHERE", "WHERE  P.project_leader_id  IN(" & strLeaders & " ) AND ")
                        ViewState("31-60") = ViewState("31-60").ToString.Replace("WHERE", "WHERE  P.project_leader_id  IN(" & strLeaders & " ) AND ")
                        ViewState("61-90") = ViewState("61-90").ToString.Replace("WHERE", "WHERE  P.project_leader_id  IN(" & strLeaders & " ) AND ")
                        ViewState(">90") = ViewState(">90").ToString.Replace("WHERE", "WHERE  P.project_leader_id  IN(" & strLeaders & " ) AND ")
                        ' Active projects counts as having inserted the project join, because its
                        ' Else branch adds one.
                        If Not myFilters.listPrincipal Is Nothing OrElse Not myFilters.listDepartment Is Nothing OrElse myFilters.activeProjects Then
                            sqlWhereOption = sqlWhereOption.Replace("WHERE", "WHERE  P.project_leader_id  IN(" & strLeaders & " ) AND ")
                        Else
                            sqlWhereOption = sqlWhereOption.Replace("WHERE", " left join project p on p.project_id=i.project_id WHERE  P.project_leader_id  IN(" & strLeaders & " ) AND ")
                        End If
                    End If
                    'if has filters the cached query string is removed
                    Series_0_30.Points.Clear()
                    Series_31_60.Points.Clear()
                    Series_61_90.Points.Clear()
                    Series_gt_90.Points.Clear()
                    ' This removes any series already on the chart so that only the four added
                    ' below are drawn.
                    AR_Chart.Series.Clear()
                Else
                    'set default filter
                    ViewState("Current") = ViewState("Current").ToString.Replace("WHERE", "WHERE I.invoice_date BETWEEN '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & "' AND '" & Today.ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & "' AND ")
                    ' Both ends come from Today, formatted as yyyyMMdd with the invariant culture,
                    ' which gives a one-year window ending today. The buckets and the total query
                    ' all get the same window.
                    ViewState("31-60") = ViewState("31-60").ToString.Replace("WHERE", "WHERE I.invoice_date BETWEEN '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & "' AND '" & Today.ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & "' AND ")
                    ViewState("61-90") = ViewState("61-90").ToString.Replace("WHERE", "WHERE I.invoice_date BETWEEN '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & "' AND '" & Today.ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & "' AND ")
                    ViewState(">90") = ViewState(">90").ToString.Replace("WHERE", "WHERE I.invoice_date BETWEEN '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & "' AND '" & Today.ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & "' AND ")
                    sqlWhereOption = sqlWhereOption.Replace("WHERE", "WHERE I.invoice_date BETWEEN '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & "' AND '" & Today.ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & "' AND ")
                End If

                ' Every series gets a zero point in all four categories so the stacked columns
                ' line up. Each series then fills only its own index (0 to 3), so each column
                ' shows a single coloured bucket.
                Dim dateList As New ArrayList
                dateList.Add("0-30")
                dateList.Add("31-60")
                dateList.Add("61-90")
                dateList.Add(">90")
                For i = 0 To dateList.Count - 1
                    Series_0_30.Points.AddXY(dateList(i), 0)
                    Series_31_60.Points.AddXY(dateList(i), 0)
                    Series_61_90.Points.AddXY(dateList(i), 0)
                    Series_gt_90.Points.AddXY(dateList(i), 0)
                Next

                'datamining
                drQB = f_sqlNative.ExecuteSqlReader(ViewState("Current"))
                ' Each bucket query must return a TOTAL column. If it returns several rows, the
                ' last row's value is the one kept; if it returns none, the point stays at 0.
                While drQB.Read()
                    Series_0_30.Points(0).SetValueY(drQB.Item("TOTAL"))
                    Series_0_30.Points(0).ToolTip = AOCulture.gf_ApplyCurrencyFormat(drQB.Item("TOTAL"), 2)
                End While
                ' Each reader is closed as soon as it has been read. The Finally block closes it
                ' again only on the error path, and calling Close on an already closed
                ' SqlDataReader has no effect.
                drQB.Close()
                drQB30 = f_sqlNative.ExecuteSqlReader(ViewState("31-60"))
                While drQB30.Read()
                    Series_31_60.Points(1).SetValueY(drQB30.Item("TOTAL"))
                    Series_31_60.Points(1).ToolTip = AOCulture.gf_ApplyCurrencyFormat(drQB30.Item("TOTAL"), 2)
                End While
                drQB30.Close()
                drQB60 = f_sqlNative.ExecuteSqlReader(ViewState("61-90"))
                While drQB60.Read()
                    Series_61_90.Points(2).SetValueY(drQB60.Item("TOTAL"))
                    Series_61_90.Points(2).ToolTip = AOCulture.gf_ApplyCurrencyFormat(drQB60.Item("TOTAL"), 2)
                End While
                drQB60.Close()
                drQB90 = f_sqlNative.ExecuteSqlReader(ViewState(">90"))
                While drQB90.Read()
                    Series_gt_90.Points(3).SetValueY(drQB90.Item("TOTAL"))
                    Series_gt_90.Points(3).ToolTip = AOCulture.gf_ApplyCurrencyFormat(drQB90.Item("TOTAL"), 2)
                End While
                drQB90.Close()

                ' The order in which the series are added sets the stacking order and the legend
                ' order.
                AR_Chart.Series.Add(Series_0_30)
                AR_Chart.Series.Add(Series_31_60)
                AR_Chart.Series.Add(Series_61_90)
                AR_Chart.Series.Add(Series_gt_90)


                'Filter to display only finalized invoices
                If sqlWhereOption = "WHERE" Then
                    ' The keyword is still bare only when filters were requested but none of them
                    ' applied. Otherwise the clause ends in "AND ", and appending the condition
                    ' completes it.
                    sqlWhereOption = "where flag_finalized=1"
                Else
                    sqlWhereOption &= "  flag_finalized=1"
                End If
                Dim totalAR As String

                ' The CASE turns the NULL that SUM returns over zero matching rows into 0, and the
                ' sum is rounded to two decimals.
                totalAR = mdlData.gf_ExecuteQueryScalar("SELECT CASE WHEN ROUND(SUM(invoice_remaining),2) IS NULL THEN 0 ELSE ROUND(SUM(invoice_remaining),2) END AS TOTAL FROM invoice I  " & sqlWhereOption, CType(Session("cnGlobal"), Data.SqlClient.SqlConnection))
                ' A non-numeric scalar result is replaced with "0" before currency formatting.
                If Not IsNumeric(totalAR) Then
                    totalAR = "0"
                End If

                totalAR = AOCulture.gf_ApplyCurrencyFormat(totalAR, 2)
                ' The chart area is looked up by the name "chartArea". If it is not found, an
                ' exception is thrown and traced by the Catch.
                AR_Chart.ChartAreas("chartArea").AxisX.Title = "Total Receivables: " & totalAR
                AR_Chart.ChartAreas("chartArea").AxisY.Title = AOCulture.gf_getCurrencySymbol() & " Invoiced"
                AR_Chart.ChartAreas("chartArea").AxisX.MajorGrid.Enabled = False

            End If

        Catch ex As Exception
            'Never display actual error msg to user
            System.Diagnostics.Trace.TraceError(ex.ToString())
        Finally
            ' This runs on success and failure alike: it drops the definition table and closes any
            ' reader still open.
            f_dt = Nothing

            If Not drQB Is Nothing Then drQB.Close()
            If Not drQB30 Is Nothing Then drQB30.Close()
            If Not drQB60 Is Nothing Then drQB60.Close()
            If Not drQB90 Is Nothing Then drQB90.Close()
        End Try
    End Function


#End Region

End Class
