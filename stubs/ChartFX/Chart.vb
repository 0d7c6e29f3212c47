' Stand-in for ChartFX.WinForms (Software FX Chart FX 7): the Chart control and the members ChartFxDev.vb uses.
' Chart is a Control that draws its data with ChartPainter.vb (System.Drawing; Mono's DataVisualization cannot
' draw): one block per pane (stacked by Proportion), one series per data series, X labels from AxisX.Labels,
' axis formats from DataFormat / LabelsFormat, the data grid (a DataGridView) under the chart, and a tool bar
' and context menu to change the gallery or copy the picture. The drawing is (re)built when the control is
' laid out or shown, and by Refresh. A value that was never set is not drawn. Gallery.Bubble takes series
' pairs: Y from series 2k, bubble size from series 2k+1. View3D, Highlight and DataSourceSettings are kept
' as settings only.
Imports StubCharts

Namespace ChartFX.WinForms

    ''' <summary>
    ''' Rebuild turns the chart's settings into a ChartModel of categories, pane models and series
    ''' models, hands it to the ChartSurface that fills the control, then refills the data grid and
    ''' invalidates the surface. A point with no AxisX label falls back to its one-based number, a
    ''' series with no Pane or with a pane not in Panes goes to the first pane, and a series' own
    ''' gallery, when set, overrides the chart-wide one. ChartData gives NaN for any cell never
    ''' written, so the gaps reach the painter as NaN and the grid as blank cells. The _ready flag
    ''' keeps Rebuild from running before the constructor has added the child controls and tool
    ''' buttons. The context menu is built from those buttons only once, the first time ContextMenus
    ''' is on.
    ''' </summary>
    Public Enum Gallery
        Lines = 1
        Bar = 2
        Area = 3
        Scatter = 4
        Pie = 5
        Curve = 6
        Bubble = 11
    End Enum
    Public Enum AxisFormat
        None = 0
        Number = 1
        Currency = 2
        Scientific = 3
        Percentage = 4
    End Enum
    Public Enum DataSourceStyles
        None = 0
        Table = 1
    End Enum
    Public Enum DockArea
        Top = 1
        Bottom = 2
        Left = 3
        Right = 4
    End Enum
    Public Enum HighlightSpeed
        None = 0
        Slow = 1
        Fast = 2
    End Enum
    Public Enum MarkerShape
        None = 0
        Rect = 1
        Circle = 2
        Triangle = 3
        Diamond = 4
        Cube = 5
    End Enum

    ''' <summary>The chart's values: Data(series, point). Setting past the end grows the table.</summary>
    Public Class ChartData
        Private ReadOnly _v As New List(Of List(Of Double))
        Private _points As Integer
        Public Property Series As Integer
            Get
                Return _v.Count
            End Get
            Set(value As Integer)
                While _v.Count < value : _v.Add(New List(Of Double)) : End While
                If _v.Count > value Then _v.RemoveRange(value, _v.Count - value)
            End Set
        End Property
        Public Property Points As Integer
            Get
                Return _points
            End Get
            Set(value As Integer)
                _points = value
            End Set
        End Property
        Default Public Property Item(series As Integer, point As Integer) As Double
            Get
                If series >= _v.Count OrElse point >= _v(series).Count Then Return Double.NaN
                Return _v(series)(point)
            End Get
            Set(value As Double)
                If series >= _v.Count Then Me.Series = series + 1
                Dim row = _v(series)
                While row.Count <= point : row.Add(Double.NaN) : End While
                row(point) = value
                If point >= _points Then _points = point + 1
            End Set
        End Property
        Public Sub Clear()
            _v.Clear() : _points = 0
        End Sub
    End Class

    Public Class ValueFormat
        Public Property Decimals As Integer = -1
        Public Property Format As AxisFormat = AxisFormat.None
        Public Property CustomFormat As String = ""
        Friend ReadOnly Property IsSet As Boolean
            Get
                Return CustomFormat <> "" OrElse Format <> AxisFormat.None OrElse Decimals >= 0
            End Get
        End Property
        ''' <summary>As a .NET format string.</summary>
        Friend Function NetFormat() As String
            Dim d = If(Decimals >= 0, Decimals.ToString(), "")
            If Format = AxisFormat.Percentage Then Return "P" & If(d = "", "0", d)
            If Format = AxisFormat.Currency Then Return "C" & d
            If Format = AxisFormat.Scientific Then Return "E" & d
            If CustomFormat <> "" Then Return CustomFormat
            If d <> "" Then Return "N" & d
            Return "#,0.##"
        End Function
    End Class

    ''' <summary>Axis labels by point index.</summary>
    Public Class AxisLabels
        Private ReadOnly _l As New Dictionary(Of Integer, String)
        Default Public Property Item(index As Integer) As String
            Get
                Dim s As String = Nothing
                Return If(_l.TryGetValue(index, s), s, Nothing)
            End Get
            Set(value As String)
                _l(index) = value
            End Set
        End Property
    End Class

    Public Class Axis
        Public ReadOnly Property Labels As New AxisLabels()
        Public Property Staggered As Boolean
        Public ReadOnly Property DataFormat As New ValueFormat()
        Public ReadOnly Property LabelsFormat As New ValueFormat()
        Public Property Font As Font
        Public Property Visible As Boolean = True
        Friend Function LabelFormat() As String
            Return If(LabelsFormat.IsSet, LabelsFormat, DataFormat).NetFormat()
        End Function
    End Class

    Public Class Title
        Public Property Text As String = ""
        Public Property Font As Font
    End Class

    Public Class Pane
        Public ReadOnly Property Title As New Title()
        Public Property AxisY As New Axis()
        Public Property Proportion As Integer = 1
        Public Property Separation As Integer
    End Class

    Public Class PaneCollection
        Implements IEnumerable
        Private ReadOnly _l As New List(Of Pane)
        Friend Sub New(first As Pane)
            _l.Add(first)
        End Sub
        Default Public ReadOnly Property Item(index As Integer) As Pane
            Get
                Return _l(index)
            End Get
        End Property
        Public ReadOnly Property Count As Integer
            Get
                Return _l.Count
            End Get
        End Property
        Public Sub Add(pane As Pane)
            _l.Add(pane)
        End Sub
        Friend Function IndexOf(p As Pane) As Integer
            Return _l.IndexOf(p)
        End Function
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _l.GetEnumerator()
        End Function
    End Class

    Public Class LineAttributes
        Public Property Width As Integer = 1
    End Class

    Public Class SeriesAttributes
        Friend GalleryValue As Gallery?
        Public Property Text As String
        Public Property Pane As Pane
        Public Property AxisY As Axis
        Public Property Color As Color = Color.Empty
        Public Property Visible As Boolean = True
        Public Property Gallery As Gallery
            Get
                Return GalleryValue.GetValueOrDefault(Gallery.Lines)
            End Get
            Set(value As Gallery)
                GalleryValue = value
            End Set
        End Property
    End Class

    Public Class SeriesAttributesCollection
        Private ReadOnly _l As New List(Of SeriesAttributes)
        Default Public ReadOnly Property Item(index As Integer) As SeriesAttributes
            Get
                While _l.Count <= index : _l.Add(New SeriesAttributes()) : End While
                Return _l(index)
            End Get
        End Property
    End Class

    Public Class AllSeriesAttributes
        Public ReadOnly Property Line As New LineAttributes()
        Public Property MarkerShape As MarkerShape = MarkerShape.Rect
        Public Property Volume As Integer = 80
    End Class

    Public Class PointLabelAttributes
        Public Property Visible As Boolean
    End Class
    Public Class PointAttributes
        Public ReadOnly Property PointLabels As New PointLabelAttributes()
    End Class
    ''' <summary>Hover highlight; PointLabels.Visible shows the value in a tool tip over each point.</summary>
    Public Class Highlight
        Public ReadOnly Property PointAttributes As New PointAttributes()
        Public Property Speed As HighlightSpeed = HighlightSpeed.Fast
    End Class
    Public Class View3D
        Public Property Enabled As Boolean
        Public Property Cluster As Boolean
    End Class
    Public Class LegendBox
        Public Property Visible As Boolean = True
        Public Property Font As Font
    End Class
    Public Class DataGridSettings
        Public Property Visible As Boolean
        Public Property Dock As DockArea = DockArea.Bottom
        Public Property Font As Font
    End Class
    Public Class ToolBarSettings
        Public Property Visible As Boolean
    End Class
    Public Class DataSourceSettings
        Public Property Style As DataSourceStyles = DataSourceStyles.None
    End Class

    Public Class Chart
        Inherits Control

        Private ReadOnly _surface As New ChartSurface() With {.Dock = DockStyle.Fill}
        Private ReadOnly _grid As New DataGridView() With {.Dock = DockStyle.Bottom, .ReadOnly = True, .AllowUserToAddRows = False,
            .RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.EnableResizing, .BackgroundColor = SystemColors.Window, .Visible = False}
        Private ReadOnly _tools As New ToolStrip() With {.Dock = DockStyle.Top, .Visible = False, .GripStyle = ToolStripGripStyle.Hidden}
        Private _built, _ready As Boolean

        Public ReadOnly Property Data As New ChartData()
        Public ReadOnly Property Series As New SeriesAttributesCollection()
        Public ReadOnly Property AxisX As New Axis()
        Public ReadOnly Property AxisY As New Axis()
        Public ReadOnly Property AxisY2 As New Axis() With {.Visible = False}
        Public ReadOnly Property Panes As PaneCollection
        Public ReadOnly Property LegendBox As New LegendBox()
        Public ReadOnly Property DataGrid As New DataGridSettings()
        Public ReadOnly Property ToolBar As New ToolBarSettings()
        Public ReadOnly Property DataSourceSettings As New DataSourceSettings()
        Public ReadOnly Property Highlight As New Highlight()
        Public ReadOnly Property View3D As New View3D()
        Public ReadOnly Property AllSeries As New AllSeriesAttributes()
        Public Property ContextMenus As Boolean

        Private _gallery As Gallery = Gallery.Lines
        ''' <summary>The gallery of every series.</summary>
        Public Property Gallery As Gallery
            Get
                Return _gallery
            End Get
            Set(value As Gallery)
                _gallery = value
                For i = 0 To Math.Max(Data.Series, 1) - 1
                    Series(i).Gallery = value
                Next
            End Set
        End Property

        Public Sub New()
            Panes = New PaneCollection(New Pane() With {.AxisY = AxisY})
            Controls.Add(_surface) : Controls.Add(_grid) : Controls.Add(_tools)
            For Each g In {Gallery.Bar, Gallery.Lines, Gallery.Area, Gallery.Pie}
                Dim gal = g
                _tools.Items.Add(New ToolStripButton(g.ToString(), Nothing, Sub() ChangeGallery(gal)))
            Next
            _tools.Items.Add(New ToolStripSeparator())
            _tools.Items.Add(New ToolStripButton("Copy", Nothing, Sub() CopyPicture()))
            _ready = True
        End Sub

        Private Sub ChangeGallery(g As Gallery)
            Gallery = g
            Rebuild()
        End Sub

        ''' <summary>Puts the chart picture on the clipboard.</summary>
        Public Sub CopyPicture()
            Clipboard.SetImage(_surface.ToBitmap())
        End Sub

        Protected Overrides Sub OnLayout(e As LayoutEventArgs)
            If Not _built Then Rebuild()
            MyBase.OnLayout(e)
        End Sub
        Protected Overrides Sub OnVisibleChanged(e As EventArgs)
            If Visible Then Rebuild()
            MyBase.OnVisibleChanged(e)
        End Sub
        Public Overrides Sub Refresh()
            Rebuild()
            MyBase.Refresh()
        End Sub

        Private Shared Function Kind(g As Gallery) As SeriesKind
            Select Case g
                Case Gallery.Bar : Return SeriesKind.Bar
                Case Gallery.Area : Return SeriesKind.Area
                Case Gallery.Scatter : Return SeriesKind.Point
                Case Gallery.Pie : Return SeriesKind.Pie
                Case Gallery.Curve : Return SeriesKind.Spline
                Case Gallery.Bubble : Return SeriesKind.Bubble
                Case Else : Return SeriesKind.Line
            End Select
        End Function

        Private Function Row(s As Integer) As Double()
            Return Enumerable.Range(0, Data.Points).Select(Function(p) Data(s, p)).ToArray()
        End Function

        ''' <summary>Draws the current data and settings.</summary>
        Public Sub Rebuild()
            If Not _ready Then Return
            _built = True
            _tools.Visible = ToolBar.Visible
            If ContextMenus AndAlso _surface.ContextMenuStrip Is Nothing Then
                Dim m As New ContextMenuStrip()
                For Each it As ToolStripItem In _tools.Items
                    Dim src = it
                    If TypeOf it Is ToolStripSeparator Then m.Items.Add(New ToolStripSeparator()) Else m.Items.Add(it.Text, Nothing, Sub() src.PerformClick())
                Next
                _surface.ContextMenuStrip = m
            End If
            Dim model As New ChartModel() With {.ShowLegend = LegendBox.Visible, .LegendFont = LegendBox.Font}
            For p = 0 To Data.Points - 1
                model.Categories.Add(If(AxisX.Labels(p), CStr(p + 1)))
            Next
            For Each pane As Pane In Panes
                model.Panes.Add(New PaneModel() With {.Title = pane.Title.Text, .TitleFont = pane.Title.Font, .Proportion = pane.Proportion,
                    .YFormat = pane.AxisY.LabelFormat(), .Y2Format = AxisY2.LabelFormat(), .ShowY2 = AxisY2.Visible,
                    .YFont = pane.AxisY.Font, .XFont = AxisX.Font, .Staggered = AxisX.Staggered})
            Next
            For s = 0 To Data.Series - 1
                Dim attr = Series(s)
                Dim g = If(attr.GalleryValue, _gallery)
                If Not attr.Visible OrElse (g = Gallery.Bubble AndAlso s Mod 2 = 1) Then Continue For
                Dim sm As New SeriesModel() With {.Name = If(String.IsNullOrEmpty(attr.Text), "Series " & (s + 1), attr.Text), .Kind = Kind(g),
                    .Color = attr.Color, .Values = Row(s), .LineWidth = AllSeries.Line.Width, .Markers = AllSeries.MarkerShape <> MarkerShape.None,
                    .Secondary = attr.AxisY Is AxisY2}
                If g = Gallery.Bubble AndAlso s + 1 < Data.Series Then sm.Sizes = Row(s + 1)
                model.Panes(If(attr.Pane Is Nothing, 0, Math.Max(Panes.IndexOf(attr.Pane), 0))).Series.Add(sm)
            Next
            _surface.Model = model
            FillGrid()
            _surface.Invalidate()
        End Sub

        ' The data grid: one row per series, one column per point.
        Private Sub FillGrid()
            _grid.Visible = DataGrid.Visible
            If Not DataGrid.Visible Then Return
            _grid.Dock = If(DataGrid.Dock = DockArea.Top, DockStyle.Top, If(DataGrid.Dock = DockArea.Left, DockStyle.Left, If(DataGrid.Dock = DockArea.Right, DockStyle.Right, DockStyle.Bottom)))
            If DataGrid.Font IsNot Nothing Then _grid.Font = DataGrid.Font
            _grid.Rows.Clear() : _grid.Columns.Clear()
            For p = 0 To Data.Points - 1
                Dim col = _grid.Columns.Add("p" & p, If(AxisX.Labels(p), CStr(p + 1)))
                _grid.Columns(col).SortMode = DataGridViewColumnSortMode.NotSortable
                _grid.Columns(col).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            Next
            If _grid.Columns.Count = 0 Then Return
            For s = 0 To Data.Series - 1
                Dim attr = Series(s)
                Dim fmt = If(attr.AxisY, If(attr.Pane, Panes(0)).AxisY).DataFormat.NetFormat()
                Dim row = _grid.Rows.Add(Enumerable.Range(0, Data.Points).Select(Function(p) If(Double.IsNaN(Data(s, p)), "", Data(s, p).ToString(fmt))).ToArray())
                _grid.Rows(row).HeaderCell.Value = If(String.IsNullOrEmpty(attr.Text), "Series " & (s + 1), attr.Text)
            Next
            If _grid.Rows.Count > 0 Then _grid.RowHeadersWidth = Math.Min(300, _grid.Rows.Cast(Of DataGridViewRow).Max(Function(r) TextRenderer.MeasureText(CStr(r.HeaderCell.Value), _grid.Font).Width) + 24)
            _grid.DefaultCellStyle.SelectionBackColor = Color.LightSteelBlue : _grid.DefaultCellStyle.SelectionForeColor = Color.Black
            _grid.ClearSelection()
            Dim h = _grid.ColumnHeadersHeight + _grid.Rows.Cast(Of DataGridViewRow).Sum(Function(r) r.Height) + 20
            If _grid.Dock = DockStyle.Top OrElse _grid.Dock = DockStyle.Bottom Then _grid.Height = Math.Min(h, Math.Max(Height * 2 \ 5, 60))
        End Sub
    End Class

End Namespace
