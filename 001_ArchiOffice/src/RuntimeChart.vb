' Builds a 500 by 350 pixel Chart from a SQL query run on the session's connection. makeChart
' styles the chart and links a series to an area and a legend through the names mainArea and
' mainLegend. It then binds the query result and returns the chart even if a step fails.
Option Strict Off
Imports System.Web.UI.DataVisualization.Charting
Imports System.Web.UI.WebControls
Imports System.Drawing
Imports System.Web
Imports System.Windows
Imports System.Data.SqlClient
Imports System.Data

Public Class RuntimeChart
    ''' <summary>
    ''' Created once per instance, so each further makeChart call adds another series, area and
    ''' legend to the same chart.
    ''' </summary>
    Protected m_chart As Chart = New Chart
    Private ds As DataSet
    Public Function makeChart(ByVal sSQL As String) As Chart
        Dim x As Double, dt As Integer
        Dim dta As DataTable

        Try
            'Chart Head
            m_chart.Height = Unit.Pixel(350)
            m_chart.Width = Unit.Pixel(500)
            m_chart.BorderlineColor = Color.Black
            m_chart.BorderlineDashStyle = ChartDashStyle.Solid
            m_chart.BorderlineWidth = 2
            m_chart.BorderSkin.SkinStyle = BorderSkinStyle.Emboss
            m_chart.ImageStorageMode = ImageStorageMode.UseImageLocation

            'Create ChartArea named mainArea
            Dim chartArea1 As ChartArea = New ChartArea
            chartArea1.Name = "mainArea"
            chartArea1.BackColor = Color.FromArgb(255, 255, 192)
            chartArea1.BackGradientStyle = GradientStyle.TopBottom
            chartArea1.BorderDashStyle = ChartDashStyle.Solid

            'Create a legend
            Dim chartLegend As Legend = New Legend
            chartLegend.Name = "mainLegend"
            chartLegend.DockedToChartArea = "mainArea"
            chartLegend.Docking = Docking.Top
            chartLegend.HeaderSeparator = LegendSeparatorStyle.Line
            chartLegend.IsDockedInsideChartArea = False

            'Series Create and bind
            Dim chartSeries1 As New Series
            chartSeries1.ChartArea = "mainArea"
            chartSeries1.Legend = "mainLegend"
            chartSeries1.Name = "series1"

            dta = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), sSQL)

            ' The first result column feeds the Y values and the second the X values, both by
            ' column name; a result with fewer than two columns throws here.
            chartSeries1.YValueMembers = dta.Columns(0).ToString
            chartSeries1.XValueMember = dta.Columns(1).ToString

            m_chart.Series.Add(chartSeries1)
            m_chart.DataSource = dta
            m_chart.DataBind()

            For dt = 0 To 10
                x = dt
                chartSeries1.Points.AddXY(x, Math.Sin(x))
            Next

            m_chart.ChartAreas.Add(chartArea1)
            m_chart.Legends.Add(chartLegend)

        Catch ex As Exception
            ' Any failure is shown to the user and then swallowed; the caller still gets m_chart
            ' with whatever was set before the exception.
            Alert.Show(ex.Message)
        End Try

        Return m_chart
    End Function


End Class
