' Builds a monthly time-and-expense column chart on every page load. The SQL for each series is
' read from the chart and chart_series tables on non-postback requests and cached in
' Session("dt_TE"). Each query is then rewritten by replacing the WHERE keyword, which adds date,
' user, department, active-project and current-month criteria from the saved chart filters. The
' union query supplies the month slots on the X axis, and each category query then writes its
' totals into the matching slot. All five series share these positions, so every category query
' must return only months that the union query also returns.
Imports System.Web.UI.DataVisualization.Charting

Public Class TimeExpense
    Inherits System.Web.UI.Page

#Region "Page Variables"
    ''' <summary>
    ''' Created anew on each build and used only for the per-category reader queries; the union
    ''' query and the chart definitions go through the session connection instead.
    ''' </summary>
    Private sqlNativeData As SQLNative
    ''' <summary>
    ''' Chart definition rows, one per series, with series_label used to pick a row and
    ''' series_sql_query read by position as column index 2.
    ''' </summary>
    Dim f_dt As DataTable = Nothing
    Dim f_sql As String = ""

#End Region

#Region "Page Events"

    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load

        fp_BuildTimeExpenseChart()

    End Sub
#End Region

#Region "Chart Methods"
    ''' <summary>
    ''' Draws only for the ENTERPRISE product flavour; otherwise the chart stays empty. The result
    ''' is always Nothing. Any exception is logged after the reader is closed, so a failing query
    ''' leaves a partly built or empty chart.
    ''' </summary>
    Private Function fp_BuildTimeExpenseChart()

        'Create Conn
        sqlNativeData = New SQLNative
        ' The filter set is keyed by the same chart identifier that appears in the definition
        ' query below, so both must change together if the chart is re-keyed.
        Dim filtersReturned As chartRTFilters = New ChartFilters().LoadFilterData("281CD783-2A42-4F31-ADAB-7F29CC6C61CA")
        Dim dt As DataTable
        Dim chargeSeries As Series, noChargeSeries As Series, reimbSeries As Series, nonReimbSeries As Series, internalSeries As Series
        ' Declared without a value because the Catch block tests it for Nothing before closing it.
        Dim rdr As SqlClient.SqlDataReader
        Dim rowIndex As Integer
        Dim chargeMonthQuery As String
        Dim noChargeMonthQuery As String
        Dim allExpenseMonthQuery As String
        Dim reimbMonthQuery As String
        Dim nonReimbMonthQuery As String
        Dim internalMonthQuery As String
        Dim whereOraCriteria As String
        Dim singleuser As String
        Dim departmentCriteria As String

        Try
            If TimeLockRegLic.gs_ProdFlavorFullName.ToUpper = "ENTERPRISE" Then
                ' Definitions are fetched only on a first request and then reused from the session
                ' on postbacks, so edits to chart_series rows show up only after a fresh,
                ' non-postback load.
                If Not Page.IsPostBack Then
                    f_sql = "SELECT chart.chart_id,chart.chart_name,chart_series.series_sql_query,chart_series.series_label " &
                             "from chart INNER JOIN chart_series ON chart.chart_id=chart_series.chart_id " &
                             "WHERE chart.chart_id='281CD783-2A42-4F31-ADAB-7F29CC6C61CA' ORDER By chart_name ASC;"
                    f_dt = gf_GetDataTable2(CType(Session("cnGlobal"), SqlClient.SqlConnection), f_sql)

                    Session("dt_TE") = f_dt
                End If

                ' A missing or empty cached table returns before any series is created, which
                ' leaves the chart control without series.
                If Session("dt_TE") Is Nothing OrElse CType(Session("dt_TE"), Data.DataTable).Rows.Count = 0 Then
                    Return Nothing
                Else
                    f_dt = CType(Session("dt_TE"), Data.DataTable)
                End If

                chargeSeries = New Series()
                noChargeSeries = New Series()
                reimbSeries = New Series()
                nonReimbSeries = New Series()
                internalSeries = New Series()

                '==== Set&Apply a Chart Properties ==================================================
                chargeSeries.LegendText = "Charge"
                chargeSeries.ChartType = SeriesChartType.Column
                chargeSeries.Color = System.Drawing.ColorTranslator.FromHtml("#2F9143")
                chargeSeries.BackSecondaryColor = System.Drawing.ColorTranslator.FromHtml("#96C440")
                chargeSeries.BackGradientStyle = GradientStyle.TopBottom
                noChargeSeries.LegendText = "No Charge"
                noChargeSeries.Color = System.Drawing.Color.Red
                noChargeSeries.ChartType = SeriesChartType.Column
                internalSeries.LegendText = "Internal"
                internalSeries.ChartType = SeriesChartType.Column
                internalSeries.Color = System.Drawing.ColorTranslator.FromHtml("#3D89C8")
                internalSeries.BackSecondaryColor = System.Drawing.ColorTranslator.FromHtml("#28AAE6")
                internalSeries.BackGradientStyle = GradientStyle.TopBottom
                reimbSeries.LegendText = "Reimb"
                reimbSeries.ChartType = SeriesChartType.Column
                reimbSeries.Color = System.Drawing.ColorTranslator.FromHtml("#00d300")
                nonReimbSeries.LegendText = "Non-Reimb"
                nonReimbSeries.Color = System.Drawing.ColorTranslator.FromHtml("#E46E17")
                nonReimbSeries.ChartType = SeriesChartType.Column

                ' Each label must match at least one definition row. On no match, indexing (0)
                ' throws, the Catch logs the error, and no series is added. Column 2 is
                ' series_sql_query because of the column order in the SELECT above.
                allExpenseMonthQuery = f_dt.Select("series_label='UnionQuery'")(0).ItemArray(2).ToString
                chargeMonthQuery = f_dt.Select("series_label='Charge'")(0).ItemArray(2).ToString
                noChargeMonthQuery = f_dt.Select("series_label='No Charge'")(0).ItemArray(2).ToString
                reimbMonthQuery = f_dt.Select("series_label='Reimb. - Expenses'")(0).ItemArray(2).ToString
                nonReimbMonthQuery = f_dt.Select("series_label='Non-Reimb. - Expenses'")(0).ItemArray(2).ToString
                internalMonthQuery = f_dt.Select("series_label='Internal'")(0).ItemArray(2).ToString

                '==== Change Query if Filters are passed in ===========================================================================
                whereOraCriteria = "WHERE"
                ' Runs when the postback came from btnSaveFilters or saved filters exist. Every
                ' criterion below is applied by String.Replace, which swaps each case-sensitive
                ' occurrence of WHERE with "WHERE <criterion> AND ". For example, "... WHERE X=1"
                ' becomes "... WHERE TE.Slip_Date BETWEEN 'a' AND 'b' AND X=1". Later replacements
                ' match the new WHERE, so criteria stack in front of the earlier ones, and a query
                ' with several WHEREs gets the criterion at each.
                If (Request.Item(postEventSourceID) IsNot Nothing AndAlso Request.Item(postEventSourceID).Equals("btnSaveFilters")) OrElse filtersReturned.hasFilters Then
                    If filtersReturned.fromDate IsNot Nothing AndAlso filtersReturned.toDate IsNot Nothing Then
                        If filtersReturned.fromDate.ToString <> "" AndAlso filtersReturned.toDate.ToString <> "" Then
                            ' Both dates are converted to system date form and their single quotes
                            ' are doubled, because they are embedded as SQL string literals.
                            whereOraCriteria = "WHERE TE.Slip_Date BETWEEN '" & Replace(CStr(AOCulture.gf_ConvertToSystemDate(filtersReturned.fromDate)), "'", "''") & "' AND '" & Replace(CStr(AOCulture.gf_ConvertToSystemDate(filtersReturned.toDate)), "'", "''") & "' AND "
                            chargeMonthQuery = chargeMonthQuery.Replace("WHERE", whereOraCriteria)
                            noChargeMonthQuery = noChargeMonthQuery.Replace("WHERE", whereOraCriteria)
                            allExpenseMonthQuery = allExpenseMonthQuery.Replace("WHERE", whereOraCriteria)
                            reimbMonthQuery = reimbMonthQuery.Replace("WHERE", whereOraCriteria)
                            nonReimbMonthQuery = nonReimbMonthQuery.Replace("WHERE", whereOraCriteria)
                            internalMonthQuery = internalMonthQuery.Replace("WHERE", whereOraCriteria)
                        End If
                    End If
                    '==== Gather Data into a list for filtering users
                    If Not filtersReturned.listUsers Is Nothing Then
                        ' Builds a comma-separated quoted list with doubled quotes. For example,
                        ' users A and O'B give 'A','O''B'.
                        singleuser = ""
                        For Each userName As String In filtersReturned.listUsers
                            If singleuser = "" Then
                                singleuser = singleuser & "'" & Replace(userName, "'", "''") & "'"
                            Else
                                singleuser = singleuser & ",'" & Replace(userName, "'", "''") & "'"
                            End If
                        Next
                        ' The criterion uses alias TE, so every stored query must name the
                        ' time-entry table TE.
                        whereOraCriteria = "WHERE TE.User_ID  IN(" & singleuser & " ) AND "
                        allExpenseMonthQuery = allExpenseMonthQuery.Replace("WHERE", whereOraCriteria)
                        chargeMonthQuery = chargeMonthQuery.Replace("WHERE", whereOraCriteria)
                        noChargeMonthQuery = noChargeMonthQuery.Replace("WHERE", whereOraCriteria)
                        reimbMonthQuery = reimbMonthQuery.Replace("WHERE", whereOraCriteria)
                        nonReimbMonthQuery = nonReimbMonthQuery.Replace("WHERE", whereOraCriteria)
                        internalMonthQuery = internalMonthQuery.Replace("WHERE", whereOraCriteria)
                    End If
                    '==== Gather Data into a list for filtering departments
                    If Not filtersReturned.listDepartment Is Nothing Then
                        departmentCriteria = ""
                        For Each department As String In filtersReturned.listDepartment
                            If departmentCriteria = "" Then
                                departmentCriteria = departmentCriteria & "'" & Replace(department, "'", "''") & "'"
                            Else
                                departmentCriteria = departmentCriteria & ",'" & Replace(department, "'", "''") & "'"
                            End If
                        Next
                        ' Refers to alias P, so every stored query must join the project table
                        ' under that alias.
                        whereOraCriteria = "WHERE  P.department  IN(" & departmentCriteria & " ) AND "
                        allExpenseMonthQuery = allExpenseMonthQuery.Replace("WHERE", whereOraCriteria)
                        chargeMonthQuery = chargeMonthQuery.Replace("WHERE", whereOraCriteria)
                        noChargeMonthQuery = noChargeMonthQuery.Replace("WHERE", whereOraCriteria)
                        reimbMonthQuery = reimbMonthQuery.Replace("WHERE", whereOraCriteria)
                        nonReimbMonthQuery = nonReimbMonthQuery.Replace("WHERE", whereOraCriteria)
                        internalMonthQuery = internalMonthQuery.Replace("WHERE", whereOraCriteria)
                    End If
                    chargeSeries.Points.Clear()
                    noChargeSeries.Points.Clear()
                    noChargeSeries.Points.Clear()
                    reimbSeries.Points.Clear()
                    nonReimbSeries.Points.Clear()
                    internalSeries.Points.Clear()
                    ' Clears any series already held by the chart control before the five below
                    ' are added. Only this filtered branch does so.
                    chart_time_expense.Series.Clear()
                Else
                    ' no filters at all
                    whereOraCriteria = "WHERE TE.Slip_Date BETWEEN '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & "' AND '" & Today.ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & "' AND "
                    ' With no filters, the range runs from one year before today up to today. Both
                    ' ends are written as yyyyMMdd in the invariant culture, so the literal does
                    ' not depend on the server culture.
                    allExpenseMonthQuery = allExpenseMonthQuery.Replace("WHERE", whereOraCriteria)
                    chargeMonthQuery = chargeMonthQuery.Replace("WHERE", whereOraCriteria)
                    noChargeMonthQuery = noChargeMonthQuery.Replace("WHERE", whereOraCriteria)
                    reimbMonthQuery = reimbMonthQuery.Replace("WHERE", whereOraCriteria)
                    nonReimbMonthQuery = nonReimbMonthQuery.Replace("WHERE", whereOraCriteria)
                    internalMonthQuery = internalMonthQuery.Replace("WHERE", whereOraCriteria)

                End If


                ' Applied in both branches. The replacement inserts an INNER JOIN on
                ' PROJECT_MEMBER just before WHERE, so WHERE must directly follow the FROM and
                ' JOIN list. It limits rows to active projects where the session user is a member.
                If filtersReturned.activeProjects Then
                    'If filtered by active projects add the join to the project_member table 
                    whereOraCriteria = " INNER JOIN PROJECT_MEMBER PM ON PM.user_ID='" & Session("gs_user_id") & "' AND PM.Project_ID=P.Project_ID  WHERE P.Status = 'Active' AND "
                    allExpenseMonthQuery = allExpenseMonthQuery.Replace("WHERE", whereOraCriteria)
                    chargeMonthQuery = chargeMonthQuery.Replace("WHERE", whereOraCriteria)
                    noChargeMonthQuery = noChargeMonthQuery.Replace("WHERE", whereOraCriteria)
                    reimbMonthQuery = reimbMonthQuery.Replace("WHERE", whereOraCriteria)
                    nonReimbMonthQuery = nonReimbMonthQuery.Replace("WHERE", whereOraCriteria)
                    internalMonthQuery = internalMonthQuery.Replace("WHERE", whereOraCriteria)
                End If
                If filtersReturned.excludeCurrMonth Then
                    ' Compares unpadded "month-year" text on both sides. For example, month 3 of
                    ' year N gives '3-N' from .NET, and CONVERT(varchar, MONTH()) also yields no
                    ' leading zero, so the two texts match for the current month.
                    whereOraCriteria = "WHERE CONVERT(varchar(100), MONTH(te.slip_date))+'-'+  Convert(varchar(100),YEAR(te.slip_date))  <> '" & DateTime.Now.Month & "-" & DateTime.Now.Year & "' AND "
                    allExpenseMonthQuery = allExpenseMonthQuery.Replace("WHERE", whereOraCriteria)
                    chargeMonthQuery = chargeMonthQuery.Replace("WHERE", whereOraCriteria)
                    noChargeMonthQuery = noChargeMonthQuery.Replace("WHERE", whereOraCriteria)
                    reimbMonthQuery = reimbMonthQuery.Replace("WHERE", whereOraCriteria)
                    nonReimbMonthQuery = nonReimbMonthQuery.Replace("WHERE", whereOraCriteria)
                    internalMonthQuery = internalMonthQuery.Replace("WHERE", whereOraCriteria)
                End If

                ' Each union-query row adds one zero-valued point, labelled by MyMonthName, to
                ' every series. Point index i in each series therefore corresponds to row i of dt,
                ' and months with no category data stay at zero.
                dt = gf_GetDataTable2(CType(Session("cnGlobal"), SqlClient.SqlConnection), allExpenseMonthQuery)
                For i As Integer = 0 To dt.Rows.Count - 1
                    chargeSeries.Points.AddXY(dt.Rows(i)("MyMonthName"), 0)
                    noChargeSeries.Points.AddXY(dt.Rows(i)("MyMonthName"), 0)
                    reimbSeries.Points.AddXY(dt.Rows(i)("MyMonthName"), 0)
                    nonReimbSeries.Points.AddXY(dt.Rows(i)("MyMonthName"), 0)
                    internalSeries.Points.AddXY(dt.Rows(i)("MyMonthName"), 0)
                Next i

                'Filter on Charge-Category------------------------------------
                If filtersReturned.chargeStatus = chartRTFilters.ChargeCats.Charge OrElse filtersReturned.chargeStatus = chartRTFilters.ChargeCats.All Then
                    ' Queried only when the charge filter is Charge or All; otherwise every Charge
                    ' point keeps its zero placeholder.
                    rdr = sqlNativeData.ExecuteSqlReader(chargeMonthQuery)
                    While rdr.Read
                        ' Maps each reader row to its month slot by finding the dt row with the
                        ' same MyMonthName. A month absent from the union result makes Select
                        ' empty, so (0) throws and processing stops in the Catch.
                        rowIndex = dt.Rows.IndexOf(dt.Select("MyMonthName='" & rdr("MyMonthName") & "'")(0))
                        ' Replaces the zero placeholder with the FEES total and sets a two-decimal
                        ' currency tooltip for that column.
                        chargeSeries.Points(rowIndex).SetValueY(New Object() {rdr("FEES")})
                        chargeSeries.Points(rowIndex).ToolTip = AOCulture.gf_ApplyCurrencyFormat(rdr("FEES"), 2)
                    End While
                    rdr.Close()
                End If

                'Filter on No_Charge-Category------------------------------------
                If filtersReturned.chargeStatus = chartRTFilters.ChargeCats.NoCharge OrElse filtersReturned.chargeStatus = chartRTFilters.ChargeCats.All Then
                    ' Same slot mapping as the Charge loop, run only when the charge filter is
                    ' NoCharge or All.
                    rdr = sqlNativeData.ExecuteSqlReader(noChargeMonthQuery)
                    While rdr.Read
                        rowIndex = dt.Rows.IndexOf(dt.Select("MyMonthName='" & rdr("MyMonthName") & "'")(0))
                        noChargeSeries.Points(rowIndex).SetValueY(New Object() {rdr("FEES")})
                        noChargeSeries.Points(rowIndex).ToolTip = AOCulture.gf_ApplyCurrencyFormat(rdr("FEES"), 2)
                    End While
                    rdr.Close()
                End If

                'Filter on Internal------------------------------------
                rdr = sqlNativeData.ExecuteSqlReader(internalMonthQuery)
                ' Internal totals are read whatever the charge and reimbursement filters are set
                ' to.
                While rdr.Read
                    rowIndex = dt.Rows.IndexOf(dt.Select("MyMonthName='" & rdr("MyMonthName") & "'")(0))
                    internalSeries.Points(rowIndex).SetValueY(New Object() {rdr("FEES")})
                    internalSeries.Points(rowIndex).ToolTip = AOCulture.gf_ApplyCurrencyFormat(rdr("FEES"), 2)
                End While
                rdr.Close()

                ' Reimbursable expenses are read only when the reimbursement filter is
                ' Reimbursable or All.
                If filtersReturned.reimbStatus = chartRTFilters.ReimbCats.Reimbursable OrElse filtersReturned.reimbStatus = chartRTFilters.ReimbCats.All Then
                    rdr = sqlNativeData.ExecuteSqlReader(reimbMonthQuery)
                    While rdr.Read
                        rowIndex = dt.Rows.IndexOf(dt.Select("MyMonthName='" & rdr("MyMonthName") & "'")(0))
                        reimbSeries.Points(rowIndex).SetValueY(New Object() {rdr("FEES")})
                        reimbSeries.Points(rowIndex).ToolTip = AOCulture.gf_ApplyCurrencyFormat(rdr("FEES"), 2)
                    End While
                    rdr.Close()
                End If

                ' Non-reimbursable expenses are read only when the reimbursement filter is
                ' NonReimbursable or All.
                If filtersReturned.reimbStatus = chartRTFilters.ReimbCats.NonReimbursable OrElse filtersReturned.reimbStatus = chartRTFilters.ReimbCats.All Then
                    rdr = sqlNativeData.ExecuteSqlReader(nonReimbMonthQuery)
                    While rdr.Read
                        rowIndex = dt.Rows.IndexOf(dt.Select("MyMonthName='" & rdr("MyMonthName") & "'")(0))
                        nonReimbSeries.Points(rowIndex).SetValueY(New Object() {rdr("FEES")})
                        nonReimbSeries.Points(rowIndex).ToolTip = AOCulture.gf_ApplyCurrencyFormat(rdr("FEES"), 2)
                    End While
                    rdr.Close()
                End If

                ' The order of adding fixes the legend and drawing order: Charge, No Charge,
                ' Internal, Reimb, Non-Reimb.
                chart_time_expense.Series.Add(chargeSeries)
                chart_time_expense.Series.Add(noChargeSeries)
                chart_time_expense.Series.Add(internalSeries)
                chart_time_expense.Series.Add(reimbSeries)
                chart_time_expense.Series.Add(nonReimbSeries)

                ' The chart area is looked up by the name "chartArea", so an area with that name
                ' must be defined on the control.
                chart_time_expense.ChartAreas("chartArea").AxisX.Title = "Month/Year"
                chart_time_expense.ChartAreas("chartArea").AxisY.Title = AOCulture.gf_getCurrencySymbol() & " Amount"
                chart_time_expense.ChartAreas("chartArea").AxisX.MajorGrid.Enabled = False
            End If

        Catch ex As Exception
            ' A reader left open by a failing read loop is closed here; the exception itself is
            ' written to the trace log.
            If Not rdr Is Nothing Then rdr.Close()
            System.Diagnostics.Trace.TraceError("TimeExpense chart: " & ex.ToString())

        Finally

        End Try
    End Function

#End Region

End Class
