' Stand-in for DevExpress.XtraCharts (ChartControl and what frmInformesDev*.vb use of it: Series, SeriesTemplate,
' Legend, CrosshairOptions, XYDiagram, series views with Indicators, MovingAverage, SeriesSelectionMode, plus
' ChangeView / ConstantLine / SimpleMovingAverage for the chart-type, zero-line and moving-average options).
' ChartControl is a Control that paints itself with ChartPainter (stubs/ChartFX/ChartPainter.vb, System.Drawing:
' Mono's DataVisualization cannot draw). DataSource = a PivotGridControl makes one series per chart series of
' PivotGridControl.GetChartData() (views from SeriesTemplate, redrawn on the grid's ChartDataChanged); series
' added by code are drawn as well. Text patterns "{V:fmt}" give the value format of labels and axis.
Imports System.Text.RegularExpressions
Imports DevExpress.Utils
Imports DevExpress.XtraPivotGrid
Imports StubCharts

Namespace DevExpress.XtraCharts

    Public Enum ViewType
        Bar
        Line
        Spline
        Area
        Point
        Pie
    End Enum

    Public Enum SeriesSelectionMode
        Point
        Series
        Argument
    End Enum

    ''' <summary>Any change of a drawn setting makes every ChartControl repaint.</summary>
    Friend NotInheritable Class ChartChanges
        Public Shared Event Changed As EventHandler
        Public Shared Sub Touch()
            RaiseEvent Changed(Nothing, EventArgs.Empty)
        End Sub
    End Class

    Public Class TextPatternHolder
        Private _p As String = ""
        ''' <summary>e.g. "{V:0.00%}" or "{V:n}".</summary>
        Public Property TextPattern As String
            Get
                Return _p
            End Get
            Set(value As String)
                _p = If(value, "") : ChartChanges.Touch()
            End Set
        End Property
        Friend Function ValueFormat() As String
            ' Only the format after "V:" is read, with "#,0.##" when there is none. DevExpress
            ' patterns also take placeholders such as {A} and {S}, which this stub neither fills
            ' in nor draws.
            Dim m = Regex.Match(_p, "\{V(?::([^}]*))?\}")
            Return If(m.Success AndAlso m.Groups(1).Value <> "", m.Groups(1).Value, "#,0.##")
        End Function
    End Class

    Public Class Legend
        Private _v As DefaultBoolean = DefaultBoolean.Default
        ''' <summary>Only True or Default show the legend (False, or a Boolean True converted to -1, hides it).</summary>
        Public Property Visibility As DefaultBoolean
            Get
                Return _v
            End Get
            Set(value As DefaultBoolean)
                _v = value : ChartChanges.Touch()
            End Set
        End Property
    End Class

    Public Class CrosshairOptions
        Public Property ShowArgumentLine As Boolean
        Public Property ShowValueLine As Boolean
    End Class

    Public MustInherit Class Indicator
        Private _visible As Boolean = True
        Private _color As Color = Color.Empty
        Public Property Name As String = ""
        Public Property LegendText As String = ""
        Public Property ShowInLegend As Boolean = True
        Public Property Visible As Boolean
            Get
                Return _visible
            End Get
            Set(value As Boolean)
                _visible = value : ChartChanges.Touch()
            End Set
        End Property
        Public Property Color As Color
            Get
                Return _color
            End Get
            Set(value As Color)
                _color = value : ChartChanges.Touch()
            End Set
        End Property
        ''' <summary>The indicator's line over the series values (NaN where it has no value).</summary>
        Friend MustOverride Function Compute(values As Double()) As Double()
    End Class

    Public MustInherit Class MovingAverage
        Inherits Indicator
        Private _n As Integer = 10
        Public Property PointsCount As Integer
            Get
                Return _n
            End Get
            Set(value As Integer)
                _n = Math.Max(1, value) : ChartChanges.Touch()
            End Set
        End Property
    End Class

    ''' <summary>The mean of the last PointsCount values.</summary>
    Public Class SimpleMovingAverage
        Inherits MovingAverage
        Public Sub New()
        End Sub
        Public Sub New(name As String)
            Me.Name = name
        End Sub
        Friend Overrides Function Compute(values As Double()) As Double()
            Dim r(values.Length - 1) As Double
            For i = 0 To values.Length - 1
                Dim w = values.Skip(Math.Max(0, i - PointsCount + 1)).Take(Math.Min(i + 1, PointsCount)).Where(Function(v) Not Double.IsNaN(v)).ToList()
                r(i) = If(i + 1 >= PointsCount AndAlso w.Count > 0, w.Average(), Double.NaN)
            Next
            Return r
        End Function
    End Class

    ''' <summary>A collection whose every change marks the chart for redrawing.</summary>
    Public Class ChartCollection(Of T)
        Inherits System.Collections.ObjectModel.Collection(Of T)
        Protected Overrides Sub InsertItem(index As Integer, item As T)
            MyBase.InsertItem(index, item) : ChartChanges.Touch()
        End Sub
        Protected Overrides Sub RemoveItem(index As Integer)
            MyBase.RemoveItem(index) : ChartChanges.Touch()
        End Sub
        Protected Overrides Sub ClearItems()
            MyBase.ClearItems() : ChartChanges.Touch()
        End Sub
    End Class

    Public Class IndicatorCollection
        Inherits ChartCollection(Of Indicator)
    End Class

    Public MustInherit Class SeriesViewBase
        Private _color As Color = Color.Empty
        Public Property Color As Color
            Get
                Return _color
            End Get
            Set(value As Color)
                _color = value : ChartChanges.Touch()
            End Set
        End Property
        Friend MustOverride ReadOnly Property Kind As SeriesKind
        Friend Shared Function Create(t As ViewType) As SeriesViewBase
            Select Case t
                Case ViewType.Line : Return New LineSeriesView()
                Case ViewType.Spline : Return New SplineSeriesView()
                Case ViewType.Area : Return New AreaSeriesView()
                Case ViewType.Point : Return New PointSeriesView()
                Case ViewType.Pie : Return New PieSeriesView()
                Case Else : Return New SideBySideBarSeriesView()
            End Select
        End Function
    End Class

    Public MustInherit Class XYDiagram2DSeriesViewBase
        Inherits SeriesViewBase
        Public ReadOnly Property Indicators As New IndicatorCollection()
    End Class

    Public Class SideBySideBarSeriesView
        Inherits XYDiagram2DSeriesViewBase
        Friend Overrides ReadOnly Property Kind As SeriesKind = SeriesKind.Bar
    End Class
    Public Class LineSeriesView
        Inherits XYDiagram2DSeriesViewBase
        Friend Overrides ReadOnly Property Kind As SeriesKind = SeriesKind.Line
    End Class
    Public Class SplineSeriesView
        Inherits XYDiagram2DSeriesViewBase
        Friend Overrides ReadOnly Property Kind As SeriesKind = SeriesKind.Spline
    End Class
    Public Class AreaSeriesView
        Inherits XYDiagram2DSeriesViewBase
        Friend Overrides ReadOnly Property Kind As SeriesKind = SeriesKind.Area
    End Class
    Public Class PointSeriesView
        Inherits XYDiagram2DSeriesViewBase
        Friend Overrides ReadOnly Property Kind As SeriesKind = SeriesKind.Point
    End Class
    Public Class PieSeriesView
        Inherits SeriesViewBase
        Friend Overrides ReadOnly Property Kind As SeriesKind = SeriesKind.Pie
    End Class

    Public Class SeriesBase
        Private _view As SeriesViewBase = New SideBySideBarSeriesView()
        Private _labels As DefaultBoolean = DefaultBoolean.Default
        Public ReadOnly Property Label As New TextPatternHolder()
        ''' <summary>
        ''' Stored but never read when drawing, unlike DevExpress, where it sets the series' legend
        ''' text.
        ''' </summary>
        Public Property LegendTextPattern As String = ""
        Public Property Visible As Boolean = True
        Public Overridable Property View As SeriesViewBase
            Get
                Return _view
            End Get
            Set(value As SeriesViewBase)
                _view = value : ChartChanges.Touch()
            End Set
        End Property
        ''' <summary>DefaultBoolean.True writes each point's value over it.</summary>
        Public Property LabelsVisibility As DefaultBoolean
            Get
                Return _labels
            End Get
            Set(value As DefaultBoolean)
                _labels = value : ChartChanges.Touch()
            End Set
        End Property
        ''' <summary>Changes the view type; the moving averages stay when both views have indicators.</summary>
        Public Sub ChangeView(t As ViewType)
            Dim nv = SeriesViewBase.Create(t), old = TryCast(View, XYDiagram2DSeriesViewBase), xy = TryCast(nv, XYDiagram2DSeriesViewBase)
            If old IsNot Nothing AndAlso xy IsNot Nothing Then
                For Each i In old.Indicators : xy.Indicators.Add(i) : Next
            End If
            nv.Color = View.Color
            View = nv
        End Sub
    End Class

    Public Class SeriesTemplate
        Inherits SeriesBase
    End Class

    Public Class SeriesPoint
        Public Property Argument As String
        Public Property Values As Double()
        Public Sub New(argument As Object, ParamArray values As Double())
            Me.Argument = Convert.ToString(argument) : Me.Values = values
        End Sub
    End Class

    Public Class SeriesPointCollection
        Inherits ChartCollection(Of SeriesPoint)
    End Class

    Public Class Series
        Inherits SeriesBase
        Friend Template As SeriesTemplate
        Public Property Name As String = ""
        Public ReadOnly Property Points As New SeriesPointCollection()
        Public Sub New()
        End Sub
        Public Sub New(name As String, t As ViewType)
            Me.Name = name : View = SeriesViewBase.Create(t)
        End Sub
        ''' <summary>A series made from the data source uses the template's view (and its indicators).</summary>
        Public Overrides Property View As SeriesViewBase
            Get
                Return If(Template IsNot Nothing, Template.View, MyBase.View)
            End Get
            Set(value As SeriesViewBase)
                MyBase.View = value
            End Set
        End Property
    End Class

    Public Class SeriesCollection
        Inherits ChartCollection(Of Series)
    End Class

    Public Class ConstantLine
        Public Property Name As String = ""
        Public Property AxisValue As Object = 0
        Public Property Visible As Boolean = True
        Public Sub New()
        End Sub
        Public Sub New(name As String, axisValue As Object)
            Me.Name = name : Me.AxisValue = axisValue
        End Sub
    End Class

    Public Class ConstantLineCollection
        Inherits ChartCollection(Of ConstantLine)
    End Class

    Public Class Axis
        Public ReadOnly Property Label As New TextPatternHolder()
        Public ReadOnly Property ConstantLines As New ConstantLineCollection()
    End Class

    Public Class Diagram
    End Class
    Public Class SimpleDiagram
        Inherits Diagram
    End Class
    Public Class XYDiagram
        Inherits Diagram
        Public ReadOnly Property AxisX As New Axis()
        Public ReadOnly Property AxisY As New Axis()
    End Class

    Public Class ChartControl
        Inherits Control
        Private _source As Object
        Private ReadOnly _xy As New XYDiagram(), _simple As New SimpleDiagram()

        Public ReadOnly Property Series As New SeriesCollection()
        Public ReadOnly Property SeriesTemplate As New SeriesTemplate()
        Public ReadOnly Property Legend As New Legend()
        ''' <summary>
        ''' CrosshairOptions, RuntimeHitTesting and SeriesSelectionMode are only stored: this stub
        ''' draws no crosshair and does no hit testing or selection, unlike DevExpress.
        ''' </summary>
        Public ReadOnly Property CrosshairOptions As New CrosshairOptions()
        Public Property RuntimeHitTesting As Boolean
        Public Property SeriesSelectionMode As SeriesSelectionMode = SeriesSelectionMode.Point

        Public Sub New()
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
            BackColor = Color.White
            AddHandler ChartChanges.Changed, AddressOf OnChartChanged
        End Sub
        Protected Overrides Sub Dispose(disposing As Boolean)
            RemoveHandler ChartChanges.Changed, AddressOf OnChartChanged
            DataSource = Nothing
            MyBase.Dispose(disposing)
        End Sub
        Private Sub OnChartChanged(sender As Object, e As EventArgs)
            Invalidate()
        End Sub

        ''' <summary>XYDiagram, or SimpleDiagram when the series are pies.</summary>
        Public ReadOnly Property Diagram As Diagram
            Get
                Dim v = If(Series.Count > 0, Series(0).View, SeriesTemplate.View)
                Return If(TypeOf v Is PieSeriesView, CType(_simple, Diagram), _xy)
            End Get
        End Property

        ''' <summary>A PivotGridControl: its chart data become series, renewed when the grid changes.</summary>
        Public Property DataSource As Object
            Get
                Return _source
            End Get
            Set(value As Object)
                Dim old = TryCast(_source, PivotGridControl)
                If old IsNot Nothing Then RemoveHandler old.ChartDataChanged, AddressOf OnDataChanged
                _source = value
                Dim pg = TryCast(value, PivotGridControl)
                If pg IsNot Nothing Then AddHandler pg.ChartDataChanged, AddressOf OnDataChanged
                RefreshData()
            End Set
        End Property
        Private Sub OnDataChanged(sender As Object, e As EventArgs)
            If InvokeRequired Then BeginInvoke(New Action(AddressOf RefreshData)) Else RefreshData()
        End Sub

        ''' <summary>Rebuilds the series that come from the data source.</summary>
        Public Sub RefreshData()
            For Each s In Series.Where(Function(x) x.Template IsNot Nothing).ToList()
                Series.Remove(s)
            Next
            Dim pg = TryCast(_source, PivotGridControl)
            ' A DataTable source is read from fixed columns named "Series", "Argument" and
            ' "Value". DevExpress instead takes the columns from SeriesDataMember and the
            ' template's ArgumentDataMember and ValueDataMembers.
            Dim dt = If(pg IsNot Nothing, pg.GetChartData(), TryCast(_source, DataTable))
            If dt IsNot Nothing Then
                Dim made As New Dictionary(Of String, Series)
                For Each r As DataRow In dt.Rows
                    Dim name = Convert.ToString(r("Series")), s As Series = Nothing
                    If Not made.TryGetValue(name, s) Then
                        ' These generated series are added to the Series collection, where code
                        ' can see and change them. In DevExpress, series made from SeriesTemplate
                        ' are not part of ChartControl.Series.
                        s = New Series() With {.Name = name, .Template = SeriesTemplate}
                        made(name) = s : Series.Add(s)
                    End If
                    s.Points.Add(New SeriesPoint(r("Argument"), If(IsDBNull(r("Value")), Double.NaN, CDbl(r("Value")))))
                Next
            End If
            Invalidate()
        End Sub

        Friend Function BuildModel() As ChartModel
            Dim m As New ChartModel() With {.ShowLegend = Legend.Visibility = DefaultBoolean.True OrElse Legend.Visibility = DefaultBoolean.Default, .Message = If(_source Is Nothing, "", "No data")}
            Dim shown = Series.Where(Function(s) s.Visible AndAlso s.Points.Count > 0).ToList()
            For Each s In shown
                For Each p In s.Points
                    If Not m.Categories.Contains(p.Argument) Then m.Categories.Add(p.Argument)
                Next
            Next
            Dim pane As New PaneModel() With {.YFormat = _xy.AxisY.Label.ValueFormat()}
            ' Only AxisY's constant lines and label format reach the drawing. Those set on AxisX
            ' are kept but not drawn, unlike DevExpress.
            For Each c In _xy.AxisY.ConstantLines.Where(Function(x) x.Visible)
                pane.ConstantLines.Add(New KeyValuePair(Of String, Double)(c.Name, CDbl(c.AxisValue)))
            Next
            m.Panes.Add(pane)
            For k = 0 To shown.Count - 1
                Dim s = shown(k), src As SeriesBase = If(s.Template, CType(s, SeriesBase))
                Dim vals = m.Categories.Select(Function(a) s.Points.Where(Function(p) p.Argument = a).Select(Function(p) If(p.Values.Length > 0, p.Values(0), Double.NaN)).DefaultIfEmpty(Double.NaN).First()).ToArray()
                Dim sm As New SeriesModel() With {.Name = s.Name, .Kind = s.View.Kind, .Color = If(s.View.Color.IsEmpty, ChartPainter.PaletteColor(k), s.View.Color), .Values = vals, .Markers = s.View.Kind <> SeriesKind.Bar,
                    .ShowLabels = src.LabelsVisibility = DefaultBoolean.True, .LabelFormat = src.Label.ValueFormat()}
                pane.Series.Add(sm)
                Dim xy = TryCast(s.View, XYDiagram2DSeriesViewBase)
                If xy Is Nothing Then Continue For
                ' ShowInLegend and LegendText are not read here. DevExpress uses them for the
                ' indicator's legend entry.
                For Each ind In xy.Indicators.Where(Function(i) i.Visible)
                    pane.Series.Add(New SeriesModel() With {.Name = If(ind.Name <> "", ind.Name & " - ", "") & s.Name, .Kind = SeriesKind.Line, .Dashed = True,
                        .Color = If(ind.Color.IsEmpty, sm.Color, ind.Color), .Values = ind.Compute(vals), .Markers = False, .LineWidth = 2})
                Next
            Next
            Return m
        End Function

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            ChartPainter.Draw(e.Graphics, ClientRectangle, BuildModel(), Font)
        End Sub

        ''' <summary>Writes the chart as a picture (the size of the control, at least 400 x 300).</summary>
        Public Sub ExportToImage(filePath As String, format As Imaging.ImageFormat)
            Using b As New Bitmap(Math.Max(Width, 400), Math.Max(Height, 300))
                Using g = Graphics.FromImage(b)
                    ChartPainter.Draw(g, New Rectangle(0, 0, b.Width, b.Height), BuildModel(), Font)
                End Using
                b.Save(filePath, format)
            End Using
        End Sub
    End Class

End Namespace
