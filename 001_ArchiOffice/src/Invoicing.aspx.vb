Option Explicit On
Imports System.Data

Imports System.Data.SqlClient
Imports System.Web.Script.Serialization
Imports System.Web.UI.DataVisualization.Charting

''' <summary>
''' Draws the invoiced-amount-per-month chart, using a series query stored in the chart and
''' chart_series tables. On the first request the query row is loaded into ViewState. On every
''' request the query is copied from that row and filter conditions are spliced in by replacing its
''' WHERE keyword. The result is then run through SQLNative, and the reader's MyMonthName and Amount
''' columns are bound to one styled series on Invoicing_Chart.
''' </summary>
Public Class Invoicing
    Inherits System.Web.UI.Page
    Dim nativeSql As SQLNative
    Dim f_dt As DataTable = Nothing
    Dim f_sql As String = ""
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        fp_BuildInvoicingChart()

    End Sub
    Private Function fp_BuildInvoicingChart()
        Dim objSeries As New Series()
        Dim vr_sdr As SqlClient.SqlDataReader = Nothing
        nativeSql = New SQLNative()
        ' Filters are loaded under the same chart id that the query below selects, so both
        ' describe one chart.
        Dim filters = New ChartFilters().LoadFilterData("DE8315BC-5331-4B88-BAF3-D5A51A4C8D3D")
        Try
            ' Only the first request reads the database; postbacks reuse the DataTable kept in
            ' ViewState.
            If Not Page.IsPostBack Then
                f_sql = "SELECT chart.chart_id,chart.chart_name,chart_series.series_sql_query," _
                    & "chart_series.series_label from chart INNER JOIN chart_series ON chart.chart_id=chart_series.chart_id WHERE chart.chart_id='DE8315BC-5331-4B88-BAF3-D5A51A4C8D3D' ORDER By chart_name ASC;"
                f_dt = gf_GetDataTable2(Session("cnGlobal"), f_sql)
                ViewState("dt_Invoices") = f_dt
            End If
            ' With no stored query row, Exit Try jumps to Finally and no series is added.
            If ViewState("dt_Invoices") Is Nothing OrElse CType(ViewState("dt_Invoices"), DataTable).Rows.Count = 0 Then Exit Try

            ' The query is reset from the stored row on every request, so filters added here never
            ' pile up across postbacks.
            ViewState("FullQuery") = CType(ViewState("dt_Invoices"), DataTable).Rows(0)("series_sql_query").ToString
            ' Filters are applied when the save-filters button caused the postback or saved
            ' filters exist; otherwise the default one-year range below is used.
            If (Request(postEventSourceID) IsNot Nothing AndAlso Request(postEventSourceID).Equals("btnSaveFilters")) OrElse filters.hasFilters Then


                If filters.fromDate IsNot Nothing AndAlso filters.toDate IsNot Nothing Then
                    ' Both dates must be non-empty; a single bound adds no date condition.
                    If filters.fromDate.ToString <> "" AndAlso filters.toDate.ToString <> "" Then
                        ViewState("FullQuery") = ViewState("FullQuery").ToString.Replace("WHERE", "WHERE I.invoice_date BETWEEN '" & AOCulture.gf_ConvertToSystemDate(filters.fromDate) & "' AND '" & AOCulture.gf_ConvertToSystemDate(filters.toDate) & "' AND ")
                    End If
                End If

                If filters.excludeCurrMonth Then
                    ' The current month is dropped by comparing unpadded month-year text, e.g.
                    ' month 3 gives '3-' followed by the year, which matches what CONVERT produces
                    ' from MONTH and YEAR.
                    ViewState("FullQuery") = ViewState("FullQuery").ToString.Replace("WHERE", "WHERE CONVERT(varchar(100), MONTH(I.invoice_date))+'-'+  Convert(varchar(100),YEAR(I.invoice_date))  <> '" & Date.Now.Month & "-" & Date.Now.Year & "' AND ")
                End If

                If Not filters.listPrincipal Is Nothing Then
                    Dim strPrinciple As String = ""
                    ' Builds a quoted IN list with embedded quotes doubled, e.g. A and O'B become
                    ' 'A','O''B'.
                    For Each principal As String In filters.listPrincipal
                        If strPrinciple = "" Then
                            strPrinciple = strPrinciple & "'" & Replace(principal, "'", "''") & "'"
                        Else
                            strPrinciple = strPrinciple & ",'" & Replace(principal, "'", "''") & "'"
                        End If
                    Next
                    ViewState("FullQuery") = ViewState("FullQuery").ToString.Replace("WHERE", "WHERE  P.principle_id  IN(" & strPrinciple & " ) AND ")
                End If


                If Not filters.listDepartment Is Nothing Then
                    Dim strDepartment As String = ""
                    For Each Department In filters.listDepartment
                        If strDepartment = "" Then
                            strDepartment = strDepartment & "'" & Replace(Department, "'", "''") & "'"
                        Else
                            strDepartment = strDepartment & ",'" & Replace(Department, "'", "''") & "'"
                        End If
                    Next
                    ViewState("FullQuery") = ViewState("FullQuery").ToString.Replace("WHERE", "WHERE  P.department  IN(" & strDepartment & " ) AND ")
                End If


                If filters.activeProjects Then
                    ' The join is placed before WHERE, so only Active projects where the session
                    ' user is a member remain.
                    ViewState("FullQuery") = ViewState("FullQuery").ToString.Replace("WHERE", " INNER JOIN PROJECT_MEMBER PM ON PM.user_ID='" & Replace(CStr(Session("gs_user_id")), "'", "''") & "' AND PM.Project_ID=P.Project_ID  WHERE P.Status = 'Active' AND ")
                End If
                ' The chart is cleared here so the filtered series replaces any earlier one.
                objSeries.Points.Clear()
                Invoicing_Chart.Series.Clear()
            Else
                ' The default range runs from one year before today to today, in invariant
                ' yyyyMMdd form.
                ViewState("FullQuery") = ViewState("FullQuery").ToString.Replace("WHERE", "WHERE I.invoice_date BETWEEN '" & DateAdd(DateInterval.Year, -1, Today()).ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & "' AND '" & Today().ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & "' AND ")
            End If
            If Not ViewState("FullQuery") Is Nothing Then


                vr_sdr = nativeSql.ExecuteSqlReader(ViewState("FullQuery"))
            End If
            ' X values come from MyMonthName and Y values from Amount, so the stored query must
            ' return both columns.
            objSeries.Points.DataBindXY(vr_sdr, "MyMonthName", vr_sdr, "Amount")

            For i As Integer = 0 To objSeries.Points.Count - 1
                ' Each point's tooltip shows its amount in currency format with two decimals.
                objSeries.Points.Item(i).ToolTip = AOCulture.gf_ApplyCurrencyFormat(objSeries.Points.Item(i).YValues(0), 2)
            Next
            objSeries.Color = System.Drawing.ColorTranslator.FromHtml("#2F9143")
            objSeries.LegendText = "Invoices"
            objSeries.BorderWidth = 2
            objSeries.BackSecondaryColor = System.Drawing.ColorTranslator.FromHtml("#96C440")
            objSeries.BackGradientStyle = GradientStyle.TopBottom
            Invoicing_Chart.Series.Add(objSeries)
            Invoicing_Chart.ChartAreas("chartArea").AxisX.Title = "Month/Year"
            Invoicing_Chart.ChartAreas("chartArea").AxisY.Title = AOCulture.gf_getCurrencySymbol() & " Invoiced"
            Invoicing_Chart.ChartAreas("chartArea").AxisX.MajorGrid.Enabled = False
            Invoicing_Chart.Series(0).ToolTip = "Percent: #Amount"
            Invoicing_Chart.Series(0).LegendToolTip = "Income in #LABEL  is #VAL Amount"
            Invoicing_Chart.Series(0).LabelToolTip = "#Amount"
            ' The reader is closed and set to Nothing here so that Finally does not close it
            ' again.
            vr_sdr.Close()
            vr_sdr = Nothing
        Catch ex As Exception
            ' Errors are only traced, and the page still renders with the chart left unfilled.
            System.Diagnostics.Trace.TraceError(ex.ToString())
        Finally
            f_dt = Nothing
            ' This close runs only if an error happened after the reader was opened.
            If vr_sdr IsNot Nothing Then vr_sdr.Close()
        End Try
    End Function

End Class
