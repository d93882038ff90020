' The ASP.NET Chart control is a renderer, not rebuilt: a plain stand-in control with the called
' members (Series, Points.AddXY/DataBindXY, ChartAreas, Titles, Legends, the enums, PostPaint) that
' renders its titles and its series' points as a plain HTML table. PostPaint is raised once per
' render with a Graphics over a bitmap of the chart's size; what the handler draws there is shown
' as an image above the table.
Imports System.Collections.ObjectModel
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace System.Web.UI.DataVisualization.Charting

    Public Enum SeriesChartType
        Point = 0
        Line = 3
        Spline = 4
        Bar = 7
        StackedBar = 8
        Column = 10
        StackedColumn = 11
        Area = 13
        Pie = 17
        Doughnut = 18
    End Enum

    Public Enum GradientStyle
        None = 0
        LeftRight = 1
        TopBottom = 2
        Center = 3
    End Enum

    Public Enum ChartDashStyle
        NotSet = 0
        Dash = 1
        DashDot = 2
        DashDotDot = 3
        Dot = 4
        Solid = 5
    End Enum

    Public Enum ChartColorPalette
        None = 0
        Bright = 1
        Grayscale = 2
        Excel = 3
        Light = 4
        Pastel = 5
        EarthTones = 6
        SemiTransparent = 7
        Berry = 8
        Chocolate = 9
        Fire = 10
        SeaGreen = 11
        BrightPastel = 12
    End Enum

    Public Enum BorderSkinStyle
        None = 0
        Emboss = 1
        Raised = 2
        Sunken = 3
    End Enum

    Public Enum ImageStorageMode
        UseHttpHandler = 0
        UseImageLocation = 1
    End Enum

    Public Enum Docking
        Top = 0
        Right = 1
        Bottom = 2
        Left = 3
    End Enum

    Public Enum LegendSeparatorStyle
        None = 0
        Line = 1
        ThickLine = 2
        DoubleLine = 3
    End Enum

    Public Class BorderSkin
        Public Property SkinStyle As BorderSkinStyle
    End Class

    Public Class Grid
        Public Property Enabled As Boolean = True
        Public Property LineColor As Color = Color.Black
        Public Property LineDashStyle As ChartDashStyle = ChartDashStyle.Solid
    End Class

    Public Class Axis
        Public Property Title As String = ""
        Public Property LineColor As Color = Color.Black
        Public Property Interval As Double
        Public Property Maximum As Double = Double.NaN
        Public ReadOnly Property MajorGrid As New Grid()
    End Class

    Public Class Area3DStyle
        Public Property Enable3D As Boolean
        Public Property Rotation As Integer
        Public Property Perspective As Integer
        Public Property Inclination As Integer
        Public Property IsRightAngleAxes As Boolean = True
        Public Property WallWidth As Integer
        Public Property IsClustered As Boolean
    End Class

    Public Class ChartArea
        Public Property Name As String = ""
        Public Property BackColor As Color
        Public Property BackSecondaryColor As Color
        Public Property BackGradientStyle As GradientStyle
        Public Property BorderColor As Color
        Public Property BorderDashStyle As ChartDashStyle
        Public Property ShadowColor As Color
        <PersistenceMode(PersistenceMode.InnerProperty)>
        Public ReadOnly Property AxisX As New Axis()
        <PersistenceMode(PersistenceMode.InnerProperty)>
        Public ReadOnly Property AxisY As New Axis()
        <PersistenceMode(PersistenceMode.InnerProperty)>
        Public ReadOnly Property Area3DStyle As New Area3DStyle()
    End Class

    Public Class Legend
        Public Property Name As String = ""
        Public Property DockedToChartArea As String = ""
        Public Property Docking As Docking = Docking.Right
        Public Property HeaderSeparator As LegendSeparatorStyle
        Public Property IsDockedInsideChartArea As Boolean = True
    End Class

    Public Class Title
        Public Property Name As String = ""
        Public Property Text As String = ""
    End Class

    Public Class DataPoint
        Public Property XValue As Double
        Public Property AxisLabel As String = ""
        Public Property YValues As Double() = New Double() {0}
        Public Property ToolTip As String = ""

        Public Sub SetValueY(ByVal ParamArray yValue As Object())
            Dim values(yValue.Length - 1) As Double
            For i As Integer = 0 To yValue.Length - 1
                values(i) = ToDouble(yValue(i))
            Next
            YValues = values
        End Sub

        Friend Shared Function ToDouble(ByVal value As Object) As Double
            ' Nothing and DBNull both become 0, so a missing value is shown as a zero point, while
            ' the real control's data binding marks such a point as empty.
            If value Is Nothing OrElse IsDBNull(value) Then Return 0
            Return Convert.ToDouble(value, Global.System.Globalization.CultureInfo.CurrentCulture)
        End Function
    End Class

    Public Class DataPointCollection
        Inherits Collection(Of DataPoint)

        ''' <summary>Adds a point; a numeric or date X is the X value, anything else its label.</summary>
        Public Function AddXY(ByVal xValue As Object, ByVal ParamArray yValue As Object()) As Integer
            Dim point As New DataPoint()
            If TypeOf xValue Is Date Then
                point.XValue = CDate(xValue).ToOADate()
                point.AxisLabel = CDate(xValue).ToShortDateString()
            ElseIf xValue IsNot Nothing AndAlso Not IsDBNull(xValue) AndAlso (TypeOf xValue Is Double OrElse TypeOf xValue Is Integer OrElse TypeOf xValue Is Decimal OrElse TypeOf xValue Is Single OrElse TypeOf xValue Is Long OrElse TypeOf xValue Is Short) Then
                point.XValue = Convert.ToDouble(xValue)
            Else
                point.XValue = Count + 1
                point.AxisLabel = Convert.ToString(xValue)
            End If
            point.SetValueY(yValue)
            Add(point)
            Return Count - 1
        End Function

        ''' <summary>Adds one point per row: X from xField of xSource, Y from yField of ySource
        ''' (a DataTable, DataView, data reader or any list of rows; the same object may be both).</summary>
        Public Sub DataBindXY(ByVal xSource As IEnumerable, ByVal xField As String, ByVal ySource As IEnumerable, ByVal yField As String)
            Dim xRows As List(Of Object) = ReadRows(xSource)
            Dim yRows As List(Of Object) = If(ySource Is xSource, xRows, ReadRows(ySource))
            For i As Integer = 0 To Math.Min(xRows.Count, yRows.Count) - 1
                AddXY(FieldOf(xRows(i), xField), FieldOf(yRows(i), yField))
            Next
        End Sub

        ' A data reader can be read once only, so each of its records is copied by field name.
        Private Shared Function ReadRows(ByVal source As IEnumerable) As List(Of Object)
            Dim rows As New List(Of Object)
            If TypeOf source Is Global.System.Data.DataTable Then source = DirectCast(source, Global.System.Data.DataTable).DefaultView
            For Each row As Object In source
                If TypeOf row Is Global.System.Data.IDataRecord Then
                    Dim record = DirectCast(row, Global.System.Data.IDataRecord)
                    Dim copy As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
                    For f As Integer = 0 To record.FieldCount - 1
                        copy(record.GetName(f)) = record.GetValue(f)
                    Next
                    row = copy
                End If
                rows.Add(row)
            Next
            Return rows
        End Function

        Private Shared Function FieldOf(ByVal row As Object, ByVal field As String) As Object
            If TypeOf row Is Dictionary(Of String, Object) Then Return DirectCast(row, Dictionary(Of String, Object))(field)
            If TypeOf row Is Global.System.Data.DataRowView Then Return DirectCast(row, Global.System.Data.DataRowView)(field)
            If TypeOf row Is Global.System.Data.DataRow Then Return DirectCast(row, Global.System.Data.DataRow)(field)
            Return DataBinder.Eval(row, field)
        End Function
    End Class

    Public Class Series
        Public Property Name As String = ""
        Public Property ChartArea As String = ""
        Public Property Legend As String = ""
        Public Property LegendText As String = ""
        Public Property Color As Color
        Public Property ChartType As SeriesChartType = SeriesChartType.Column
        Public Property BackSecondaryColor As Color
        Public Property BackGradientStyle As GradientStyle
        Public Property BorderWidth As Integer = 1
        Public Property ToolTip As String = ""
        Public Property LegendToolTip As String = ""
        Public Property LabelToolTip As String = ""
        Public Property XValueMember As String = ""
        Public Property YValueMembers As String = ""
        Public ReadOnly Property Points As New DataPointCollection()
    End Class

    ''' <summary>A list of named elements, read by index or by name.</summary>
    Public Class NamedCollection(Of T As Class)
        Inherits Collection(Of T)
        Private ReadOnly m_nameGetter As Func(Of T, String)

        Friend Sub New(ByVal nameGetter As Func(Of T, String))
            m_nameGetter = nameGetter
        End Sub

        Default Public Overloads ReadOnly Property Item(ByVal name As String) As T
            Get
                For Each element As T In Me
                    If String.Equals(m_nameGetter(element), name, StringComparison.Ordinal) Then Return element
                Next
                Throw New ArgumentException("No element named '" & name & "'.")
            End Get
        End Property
    End Class

    Public Class SeriesCollection
        Inherits NamedCollection(Of Series)
        Public Sub New()
            MyBase.New(Function(s) s.Name)
        End Sub
    End Class

    Public Class ChartAreaCollection
        Inherits NamedCollection(Of ChartArea)
        Public Sub New()
            MyBase.New(Function(a) a.Name)
        End Sub
    End Class

    Public Class LegendCollection
        Inherits NamedCollection(Of Legend)
        Public Sub New()
            MyBase.New(Function(l) l.Name)
        End Sub
    End Class

    Public Class TitleCollection
        Inherits NamedCollection(Of Title)
        Public Sub New()
            MyBase.New(Function(t) t.Name)
        End Sub

        Public Overloads Function Add(ByVal text As String) As Title
            Dim title As New Title With {.Text = text}
            Add(title)
            Return title
        End Function
    End Class

    Public Class ChartGraphics
        Public Property Graphics As Graphics
    End Class

    Public Class ChartPaintEventArgs
        Inherits EventArgs
        Public Property Chart As Chart
        Public Property ChartElement As Object
        Public Property ChartGraphics As ChartGraphics
    End Class

    <ParseChildren(True), PersistChildren(False)>
    Public Class Chart
        Inherits WebControl

        Public Event PostPaint As EventHandler(Of ChartPaintEventArgs)

        <PersistenceMode(PersistenceMode.InnerProperty)>
        Public ReadOnly Property Series As New SeriesCollection()
        <PersistenceMode(PersistenceMode.InnerProperty)>
        Public ReadOnly Property ChartAreas As New ChartAreaCollection()
        <PersistenceMode(PersistenceMode.InnerProperty)>
        Public ReadOnly Property Titles As New TitleCollection()
        <PersistenceMode(PersistenceMode.InnerProperty)>
        Public ReadOnly Property Legends As New LegendCollection()
        Public ReadOnly Property BorderSkin As New BorderSkin()
        Public Property Palette As ChartColorPalette = ChartColorPalette.BrightPastel
        Public Property BackSecondaryColor As Color
        Public Property BackGradientStyle As GradientStyle
        Public Property BorderlineWidth As Integer = 1
        Public Property BorderlineColor As Color
        Public Property BorderlineDashStyle As ChartDashStyle
        Public Property ImageStorageMode As ImageStorageMode
        Public Property DataSource As Object

        ''' <summary>Fills each series that names an XValueMember and YValueMembers from DataSource.</summary>
        Public Overrides Sub DataBind()
            MyBase.DataBind()
            Dim rows = TryCast(DataSource, IEnumerable)
            If rows Is Nothing Then Return
            For Each s As Series In Series
                If s.XValueMember <> "" AndAlso s.YValueMembers <> "" Then
                    ' Only the first name in a comma-separated YValueMembers is bound, so each
                    ' point gets a single Y value, while the real Chart.DataBind gives a point one
                    ' Y value for each listed member.
                    s.Points.DataBindXY(rows, s.XValueMember, rows, s.YValueMembers.Split(","c)(0).Trim())
                End If
            Next
        End Sub

        Protected Overrides ReadOnly Property TagKey As HtmlTextWriterTag
            Get
                Return HtmlTextWriterTag.Div
            End Get
        End Property

        Protected Overrides Sub RenderContents(ByVal writer As HtmlTextWriter)
            For Each t As Title In Titles
                writer.Write("<div class=""chart-title"">" & HttpUtility.HtmlEncode(t.Text) & "</div>")
            Next
            RenderPostPaint(writer)
            Dim area As ChartArea = If(ChartAreas.Count > 0, ChartAreas(0), Nothing)
            writer.Write("<table class=""chart-data"" border=""1"">")
            If area IsNot Nothing AndAlso (area.AxisX.Title <> "" OrElse area.AxisY.Title <> "") Then
                writer.Write("<caption>" & HttpUtility.HtmlEncode(area.AxisX.Title & If(area.AxisX.Title <> "" AndAlso area.AxisY.Title <> "", " / ", "") & area.AxisY.Title) & "</caption>")
            End If
            writer.Write("<tr><th>Series</th><th>X</th><th>Y</th></tr>")
            For Each s As Series In Series
                Dim label As String = If(s.LegendText <> "", s.LegendText, s.Name)
                For Each p As DataPoint In s.Points
                    writer.Write("<tr title=""" & HttpUtility.HtmlAttributeEncode(p.ToolTip) & """><td>" & HttpUtility.HtmlEncode(label) & "</td><td>" &
                                 HttpUtility.HtmlEncode(If(p.AxisLabel <> "", p.AxisLabel, p.XValue.ToString())) & "</td><td>" &
                                 HttpUtility.HtmlEncode(String.Join(", ", Array.ConvertAll(p.YValues, Function(y) y.ToString()))) & "</td></tr>")
                Next
            Next
            writer.Write("</table>")
        End Sub

        ' PostPaint handlers draw on a bitmap of the chart's size, shown as a PNG image.
        Private Sub RenderPostPaint(ByVal writer As HtmlTextWriter)
            If PostPaintEvent Is Nothing Then Return
            Dim w As Integer = If(Width.IsEmpty, 300, CInt(Width.Value))
            Dim h As Integer = If(Height.IsEmpty, 300, CInt(Height.Value))
            Using bmp As New Bitmap(w, h), g As Graphics = Graphics.FromImage(bmp)
                g.Clear(Color.White)
                ' ChartElement is always the chart itself and the handler runs only once, while
                ' the real control raises PostPaint for each painted element (chart, chart areas,
                ' legends, titles), so a handler that waits for a ChartArea element draws nothing
                ' here.
                RaiseEvent PostPaint(Me, New ChartPaintEventArgs With {.Chart = Me, .ChartElement = Me, .ChartGraphics = New ChartGraphics With {.Graphics = g}})
                Using ms As New MemoryStream()
                    bmp.Save(ms, ImageFormat.Png)
                    writer.Write("<img class=""chart-paint"" alt="""" src=""data:image/png;base64," & Convert.ToBase64String(ms.ToArray()) & """ />")
                End Using
            End Using
        End Sub
    End Class

End Namespace
