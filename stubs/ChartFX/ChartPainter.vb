' Part of the stand-ins for ChartFX.WinForms (Chart.vb) and DevExpress.XtraCharts (ChartControl): draws a
' chart model with System.Drawing. (Mono's System.Windows.Forms.DataVisualization is only a skeleton - its
' Legends and Titles are Nothing and adding a chart area or series throws NotImplementedException - so the
' drawing is done here.) Panes are stacked top to bottom by Proportion; each pane draws bars, lines, areas,
' points and bubbles over category labels with a value axis (and a secondary axis on the right), or pies.
Imports System.Drawing.Drawing2D

Namespace StubCharts

    ''' <summary>
    ''' Draw fills the bounds white and shows the model's Message, or "No data", when there are no
    ''' series or no categories. Otherwise it reserves a legend column on the right of at most a
    ''' third of the width and splits the rest among the panes by Proportion, counting a zero or
    ''' negative proportion as one. DrawPane gives each pane its own value range from Scale, which
    ''' rounds the minimum and maximum outward to a step of 1, 2, 2.5, 5 or 10 times a power of ten,
    ''' aiming at about six intervals, and includes zero on the main axis when it has bars or areas.
    ''' Series colors come from the palette by a running index across panes unless a series sets its
    ''' own, and a pane whose series are all pies is drawn as a grid of pies instead. ChartSurface
    ''' paints the same model on screen and into a bitmap of at least 400 by 300 for copying.
    ''' </summary>
    Friend Enum SeriesKind
        Bar
        Line
        Spline
        Area
        Point
        Bubble
        Pie
    End Enum

    Friend Class SeriesModel
        Public Name As String = ""
        Public Kind As SeriesKind
        Public Color As Color = Color.Empty
        Public Values As Double() = {}
        Public Sizes As Double()
        Public LineWidth As Integer = 2
        Public Markers As Boolean = True
        Public Secondary As Boolean
        Public ShowLabels As Boolean
        Public LabelFormat As String = "#,0.##"
        Public Dashed As Boolean
    End Class

    Friend Class PaneModel
        Public Title As String = ""
        Public TitleFont As Font
        Public Proportion As Integer = 1
        Public YFormat As String = "#,0.##"
        Public Y2Format As String = "#,0.##"
        Public ShowY2 As Boolean = True
        Public YFont, XFont As Font
        Public Staggered As Boolean
        Public Series As New List(Of SeriesModel)
        Public ConstantLines As New List(Of KeyValuePair(Of String, Double))
    End Class

    Friend Class ChartModel
        Public Categories As New List(Of String)
        Public Panes As New List(Of PaneModel)
        Public ShowLegend As Boolean = True
        Public LegendFont As Font
        Public Message As String = ""
    End Class

    Friend Module ChartPainter
        ReadOnly Palette As Color() = {Color.FromArgb(79, 129, 189), Color.FromArgb(192, 80, 77), Color.FromArgb(155, 187, 89), Color.FromArgb(128, 100, 162),
            Color.FromArgb(75, 172, 198), Color.FromArgb(247, 150, 70), Color.FromArgb(44, 77, 117), Color.FromArgb(119, 44, 42), Color.FromArgb(95, 117, 48),
            Color.FromArgb(77, 59, 98), Color.FromArgb(39, 106, 124), Color.FromArgb(182, 87, 8)}

        Function PaletteColor(i As Integer) As Color
            Return Palette(i Mod Palette.Length)
        End Function

        Function ColorOf(s As SeriesModel, i As Integer) As Color
            Return If(s.Color.IsEmpty, Palette(i Mod Palette.Length), s.Color)
        End Function

        Sub Draw(g As Graphics, bounds As Rectangle, m As ChartModel, font As Font)
            g.SmoothingMode = SmoothingMode.AntiAlias
            g.FillRectangle(Brushes.White, bounds)
            Dim all = m.Panes.SelectMany(Function(p) p.Series).ToList()
            If all.Count = 0 OrElse m.Categories.Count = 0 Then
                g.DrawString(If(m.Message = "", "No data", m.Message), font, Brushes.Gray, bounds, New StringFormat() With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center})
                Return
            End If
            Dim area = Rectangle.Inflate(bounds, -6, -6)
            If m.ShowLegend Then
                Dim lf = If(m.LegendFont, font)
                Dim pies = all.All(Function(s) s.Kind = SeriesKind.Pie)
                Dim items = If(pies, m.Categories.Select(Function(c, i) Tuple.Create(c, Palette(i Mod Palette.Length))).ToList(),
                                     all.Select(Function(s, i) Tuple.Create(s.Name, ColorOf(s, i))).ToList())
                Dim w = CInt(Math.Min(area.Width / 3, items.Max(Function(t) g.MeasureString(t.Item1, lf).Width) + 24))
                Dim y = area.Top
                For Each t In items
                    If y + lf.Height > area.Bottom Then Exit For
                    Using b As New SolidBrush(t.Item2) : g.FillRectangle(b, area.Right - w, y + 2, 10, 10) : End Using
                    g.DrawString(t.Item1, lf, Brushes.Black, New RectangleF(area.Right - w + 14, y, w - 14, lf.Height + 2))
                    y += lf.Height + 3
                Next
                area.Width -= w + 6
            End If
            Dim total = m.Panes.Sum(Function(p) Math.Max(p.Proportion, 1))
            Dim top = area.Top, idx = 0
            For Each p In m.Panes
                Dim h = CInt(area.Height * Math.Max(p.Proportion, 1) / total)
                DrawPane(g, New Rectangle(area.Left, top, area.Width, h - 4), p, m.Categories, font, idx)
                top += h : idx += p.Series.Count
            Next
        End Sub

        Private Function NiceStep(range As Double) As Double
            If range <= 0 Then Return 1
            Dim raw = range / 6, mag = Math.Pow(10, Math.Floor(Math.Log10(raw)))
            For Each f In {1, 2, 2.5, 5, 10}
                If raw <= f * mag Then Return f * mag
            Next
            Return 10 * mag
        End Function

        Private Sub Scale(values As IEnumerable(Of Double), withZero As Boolean, ByRef lo As Double, ByRef hi As Double, ByRef stp As Double)
            Dim v = values.Where(Function(x) Not Double.IsNaN(x) AndAlso Not Double.IsInfinity(x)).ToList()
            lo = If(v.Count = 0, 0, v.Min()) : hi = If(v.Count = 0, 1, v.Max())
            If withZero Then lo = Math.Min(lo, 0) : hi = Math.Max(hi, 0)
            If hi = lo Then hi = lo + 1
            stp = NiceStep(hi - lo)
            lo = Math.Floor(lo / stp) * stp : hi = Math.Ceiling(hi / stp) * stp
        End Sub

        Private Function Fmt(v As Double, f As String) As String
            Try
                Return v.ToString(f)
            Catch
                Return v.ToString("#,0.##")
            End Try
        End Function

        Private Sub DrawPane(g As Graphics, r As Rectangle, p As PaneModel, cats As List(Of String), font As Font, colorBase As Integer)
            If p.Title <> "" Then
                Dim tf = If(p.TitleFont, New Font(font, FontStyle.Bold))
                g.DrawString(p.Title, tf, Brushes.Black, New RectangleF(r.Left, r.Top, r.Width, tf.Height + 2), New StringFormat() With {.Alignment = StringAlignment.Center})
                r = New Rectangle(r.Left, r.Top + tf.Height + 4, r.Width, r.Height - tf.Height - 4)
            End If
            If p.Series.Count = 0 OrElse r.Height < 20 Then Return
            If p.Series.All(Function(s) s.Kind = SeriesKind.Pie) Then
                DrawPies(g, r, p, cats, font) : Return
            End If
            Dim main = p.Series.Where(Function(s) Not s.Secondary).ToList(), sec = p.Series.Where(Function(s) s.Secondary).ToList()
            Dim lo, hi, stp, lo2, hi2, stp2 As Double
            Scale(main.SelectMany(Function(s) s.Values).Concat(p.ConstantLines.Select(Function(c) c.Value)), main.Any(Function(s) s.Kind = SeriesKind.Bar OrElse s.Kind = SeriesKind.Area), lo, hi, stp)
            Scale(sec.SelectMany(Function(s) s.Values), sec.Any(Function(s) s.Kind = SeriesKind.Bar), lo2, hi2, stp2)
            Dim yf = If(p.YFont, font), xf = If(p.XFont, font)
            Dim ticks = Enumerable.Range(0, CInt(Math.Round((hi - lo) / stp)) + 1).Select(Function(i) lo + i * stp).ToList()
            Dim leftW = CInt(ticks.Max(Function(t) g.MeasureString(Fmt(t, p.YFormat), yf).Width)) + 6
            Dim showSec = sec.Count > 0 AndAlso p.ShowY2
            Dim ticks2 = Enumerable.Range(0, CInt(Math.Round((hi2 - lo2) / stp2)) + 1).Select(Function(i) lo2 + i * stp2).ToList()
            Dim rightW = If(showSec, CInt(ticks2.Max(Function(t) g.MeasureString(Fmt(t, p.Y2Format), yf).Width)) + 6, 8)
            Dim bottomH = CInt(xf.Height * If(p.Staggered, 2, 1)) + 6
            Dim plot As New Rectangle(r.Left + leftW, r.Top + 4, r.Width - leftW - rightW, r.Height - bottomH - 4)
            If plot.Width < 10 OrElse plot.Height < 10 Then Return
            Dim yOf = Function(v As Double) CSng(plot.Bottom - (v - lo) / (hi - lo) * plot.Height)
            Dim y2Of = Function(v As Double) CSng(plot.Bottom - (v - lo2) / (hi2 - lo2) * plot.Height)
            ' grid and axes
            For Each t In ticks
                Dim y = yOf(t)
                g.DrawLine(Pens.Gainsboro, plot.Left, y, plot.Right, y)
                Dim s = Fmt(t, p.YFormat), sz = g.MeasureString(s, yf)
                g.DrawString(s, yf, Brushes.Black, plot.Left - sz.Width - 2, y - sz.Height / 2)
            Next
            If showSec Then
                For Each t In ticks2
                    Dim s = Fmt(t, p.Y2Format), sz = g.MeasureString(s, yf)
                    g.DrawString(s, yf, Brushes.Black, plot.Right + 2, y2Of(t) - sz.Height / 2)
                Next
            End If
            g.DrawRectangle(Pens.Gray, plot)
            Dim n = cats.Count, band = plot.Width / CSng(n)
            Dim cx = Function(i As Integer) plot.Left + band * (i + 0.5F)
            Dim every = Math.Max(1, CInt(Math.Ceiling(cats.Max(Function(c) g.MeasureString(If(c, ""), xf).Width) / If(p.Staggered, 2, 1) / band)))
            For i = 0 To n - 1
                If i Mod every <> 0 Then Continue For
                Dim s = If(cats(i), ""), sz = g.MeasureString(s, xf)
                Dim row = If(p.Staggered AndAlso (i \ every) Mod 2 = 1, 1, 0)
                g.DrawString(s, xf, Brushes.Black, cx(i) - sz.Width / 2, plot.Bottom + 3 + row * xf.Height)
            Next
            ' series
            Dim bars = p.Series.Where(Function(s) s.Kind = SeriesKind.Bar).ToList()
            Dim barW = band * 0.8F / Math.Max(bars.Count, 1)
            Dim maxSize = p.Series.Where(Function(s) s.Sizes IsNot Nothing).SelectMany(Function(s) s.Sizes).Where(Function(x) Not Double.IsNaN(x)).DefaultIfEmpty(1).Max()
            Dim clip = g.Clip
            g.SetClip(plot)
            For k = 0 To p.Series.Count - 1
                Dim s = p.Series(k), col = ColorOf(s, colorBase + k)
                Dim yy = If(s.Secondary, y2Of, yOf)
                Dim base = yy(If(s.Secondary, Math.Max(lo2, Math.Min(0, hi2)), Math.Max(lo, Math.Min(0, hi))))
                Dim pts As New List(Of PointF)
                Using b As New SolidBrush(col), pen As New Pen(col, Math.Max(s.LineWidth, 1))
                    If s.Dashed Then pen.DashStyle = DashStyle.Dash
                    For i = 0 To Math.Min(n, s.Values.Length) - 1
                        Dim v = s.Values(i)
                        If Double.IsNaN(v) Then Continue For
                        Dim y = yy(v)
                        Select Case s.Kind
                            Case SeriesKind.Bar
                                Dim x = cx(i) - band * 0.4F + bars.IndexOf(s) * barW
                                g.FillRectangle(b, x, Math.Min(y, base), Math.Max(barW - 1, 1), Math.Abs(base - y))
                            Case SeriesKind.Bubble
                                Dim sz = If(s.Sizes IsNot Nothing AndAlso i < s.Sizes.Length AndAlso Not Double.IsNaN(s.Sizes(i)), s.Sizes(i), maxSize)
                                Dim rad = CSng(Math.Max(3, Math.Sqrt(Math.Abs(sz) / If(maxSize = 0, 1, Math.Abs(maxSize))) * Math.Min(band, plot.Height) / 2.5))
                                Using fb As New SolidBrush(Color.FromArgb(160, col)) : g.FillEllipse(fb, cx(i) - rad, y - rad, 2 * rad, 2 * rad) : End Using
                            Case Else
                                pts.Add(New PointF(cx(i), y))
                        End Select
                        If s.ShowLabels Then
                            Dim t = Fmt(v, s.LabelFormat), tsz = g.MeasureString(t, font)
                            g.DrawString(t, font, Brushes.Black, cx(i) - tsz.Width / 2, y - tsz.Height - 1)
                        End If
                    Next
                    If pts.Count > 0 Then
                        If s.Kind = SeriesKind.Area AndAlso pts.Count > 1 Then
                            Dim poly = {New PointF(pts(0).X, base)}.Concat(pts).Concat({New PointF(pts(pts.Count - 1).X, base)}).ToArray()
                            Using fb As New SolidBrush(Color.FromArgb(170, col)) : g.FillPolygon(fb, poly) : End Using
                        ElseIf s.Kind = SeriesKind.Spline AndAlso pts.Count > 2 Then
                            g.DrawCurve(pen, pts.ToArray())
                        ElseIf s.Kind <> SeriesKind.Point AndAlso pts.Count > 1 Then
                            g.DrawLines(pen, pts.ToArray())
                        End If
                        If s.Markers OrElse s.Kind = SeriesKind.Point OrElse pts.Count = 1 Then
                            For Each pt In pts : g.FillRectangle(b, pt.X - 3, pt.Y - 3, 6, 6) : Next
                        End If
                    End If
                End Using
            Next
            For Each c In p.ConstantLines
                Dim y = yOf(c.Value)
                Using pen As New Pen(Color.DimGray, 1) With {.DashStyle = DashStyle.Dash}
                    g.DrawLine(pen, plot.Left, y, plot.Right, y)
                End Using
                g.DrawString(c.Key, font, Brushes.DimGray, plot.Left + 2, y - font.Height)
            Next
            g.Clip = clip
        End Sub

        Private Sub DrawPies(g As Graphics, r As Rectangle, p As PaneModel, cats As List(Of String), font As Font)
            Dim n = p.Series.Count
            Dim cols = CInt(Math.Ceiling(Math.Sqrt(n * r.Width / Math.Max(r.Height, 1)))), rows = CInt(Math.Ceiling(n / Math.Max(cols, 1)))
            Dim cw = r.Width \ Math.Max(cols, 1), ch = r.Height \ Math.Max(rows, 1)
            For k = 0 To n - 1
                Dim s = p.Series(k)
                Dim cell As New Rectangle(r.Left + (k Mod cols) * cw, r.Top + (k \ cols) * ch, cw, ch)
                g.DrawString(s.Name, font, Brushes.Black, New RectangleF(cell.Left, cell.Top, cell.Width, font.Height + 2), New StringFormat() With {.Alignment = StringAlignment.Center, .Trimming = StringTrimming.EllipsisCharacter})
                Dim d = Math.Min(cell.Width, cell.Height - font.Height - 4) - 8
                If d < 8 Then Continue For
                Dim pie As New RectangleF(cell.Left + (cell.Width - d) / 2.0F, cell.Top + font.Height + 4, d, d)
                Dim vals = s.Values.Select(Function(v) If(Double.IsNaN(v), 0, Math.Abs(v))).ToArray()
                Dim sum = vals.Sum()
                If sum = 0 Then g.DrawEllipse(Pens.Gray, pie) : Continue For
                Dim a = -90.0F
                For i = 0 To vals.Length - 1
                    Dim sweep = CSng(vals(i) / sum * 360)
                    Using b As New SolidBrush(Palette(i Mod Palette.Length)) : g.FillPie(b, pie.X, pie.Y, pie.Width, pie.Height, a, sweep) : End Using
                    g.DrawPie(Pens.White, pie.X, pie.Y, pie.Width, pie.Height, a, sweep)
                    If sweep > 12 Then
                        Dim mid = (a + sweep / 2) * Math.PI / 180, t = (vals(i) / sum).ToString("P0"), tsz = g.MeasureString(t, font)
                        g.DrawString(t, font, Brushes.White, CSng(pie.X + d / 2 + Math.Cos(mid) * d / 3 - tsz.Width / 2), CSng(pie.Y + d / 2 + Math.Sin(mid) * d / 3 - tsz.Height / 2))
                    End If
                    a += sweep
                Next
            Next
        End Sub
    End Module

    ''' <summary>A double-buffered surface that paints a chart model.</summary>
    Friend Class ChartSurface
        Inherits Control
        Public Model As New ChartModel()
        Public Sub New()
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
            BackColor = Color.White
        End Sub
        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            ChartPainter.Draw(e.Graphics, ClientRectangle, Model, Font)
        End Sub
        Public Function ToBitmap() As Bitmap
            Dim b As New Bitmap(Math.Max(Width, 400), Math.Max(Height, 300))
            Using g = Graphics.FromImage(b)
                ChartPainter.Draw(g, New Rectangle(0, 0, b.Width, b.Height), Model, Font)
            End Using
            Return b
        End Function
    End Class

End Namespace
