' Turns the cells of a DevExpress pivot grid into ChartFX charts, each shown on a new tab of
' frmChartfx. GetGridTable flattens the grid into a DataTable. Its leading columns hold the
' row-field values and the remaining columns hold at most the first two measures, with totals
' dropped; GetColumnFieldValueText names those measure columns. Generar_GraficoDev draws one
' series per table row per measure and puts a second measure in a second pane. Grafico_BurbujaDev
' pairs the two measures as bubble Y values and bubble sizes. Both chart routines number their
' tabs through the shared counter IdPest_2.
Imports System.Text
Imports DevExpress.XtraPivotGrid
Imports ChartFX.WinForms
Imports AnalyzingPromotions.Declaraciones

Module ChartFxDev

    ''' <summary>
    ''' Used only by the bubble-size conversions in Grafico_BurbujaDev.
    ''' </summary>
    Private Const Pi As Double = 3.14159265358979
    ''' <summary>
    ''' Draws one series per table row and measure. BarrasOLineas picks the gallery, defaulting to
    ''' bars, and StrTab is appended to the tab title.
    ''' </summary>
    Public Sub Generar_GraficoDev(ByVal mview As PivotGridControl, ByVal StrTab As String, Optional ByVal BarrasOLineas As Gallery = Gallery.Bar)

        Dim campoactual As String = ""

        Dim ColIndex, RowIndex, cant_Seriesactual, Cant_SeriesAgregadas As Integer

        Dim NewLine As String = vbNewLine, FormatoNumero As String = "#,0"

        With mview
            ' Grids of more than 1000 cells ask for confirmation first. The message counts series
            ' as grid rows times measures, so 50 rows, 25 columns and 2 measures report 100 series
            ' of 25 points.
            If .Cells.ColumnCount * .Cells.RowCount > 1000 Then
                Dim Mensaje As MsgBoxResult = MsgBox("El gráfico que va a generar tiene: " & NewLine & FormatNumber(.Cells.RowCount * .GetFieldsByArea(PivotArea.DataArea).Count, 0, , , True) & " series y" & NewLine & FormatNumber(.Cells.ColumnCount, 0, , , True) & " puntos por serie." & NewLine & NewLine & "¿Está seguro que quiere dibujar el gráfico?", MsgBoxStyle.Information + MsgBoxStyle.YesNo, "360 Analyzer Tool")
                If Mensaje = MsgBoxResult.No Then
                    Exit Sub
                End If
            End If
        End With

        ' A pivot with no rows gives Nothing, and the user is told there is nothing to draw.
        Dim data As DataTable = GetGridTable(mview)
        If data Is Nothing Then MsgBox("No hay datos para dibujar el gráfico.", MsgBoxStyle.Information, "360 Analyzer Tool") : Exit Sub

        Dim RowFields As List(Of PivotGridField) = mview.GetFieldsByArea(PivotArea.RowArea)
        Dim colFields As List(Of PivotGridField) = mview.GetFieldsByArea(PivotArea.ColumnArea)
        Dim DataFields As List(Of PivotGridField) = mview.GetFieldsByArea(PivotArea.DataArea)

        ' From here on, a runtime error skips only the failing statement, so a bad cell or index
        ' leaves part of the chart unset instead of stopping the routine.
        On Error Resume Next

        ' FrameMaxX is the number of measure columns, so CantidadColumnas - FrameMaxX below equals
        ' RowFields.Count, the index of the first measure column.
        Dim FrameMaxX As Integer = data.Columns.Count - RowFields.Count
        Dim CantidadColumnas As Integer = data.Columns.Count
        Dim CantidadFilas As Integer = data.Rows.Count
        Dim CantidadSeries As Integer = 0

        Dim MiGrafico As New Chart

        With MiGrafico

            .Data.Clear()

            ' With two measures the series count doubles, one block of rows per measure, and each
            ' series gets half the measure columns as points: 6 measure columns over 4 rows give 8
            ' series of 3 points. CantidadSeries becomes the column step used below.
            If DataFields.Count > 1 Then
                .Data.Series = CantidadFilas * 2
                .Data.Points = (CantidadColumnas - RowFields.Count) / 2
                CantidadSeries = 2
            Else
                .Data.Series = CantidadFilas
                .Data.Points = CantidadColumnas - RowFields.Count
                CantidadSeries = 1
            End If

            ' First pass: series 0 to CantidadFilas - 1 take the first measure and are drawn as
            ' bars in the default pane.
            For RowIndex = 0 To CantidadFilas - 1

                .Series(RowIndex).Gallery = Gallery.Bar
                campoactual = ""

                ' Joins the row-field values with '|' to form the series caption; row values North
                ' and Retail give 'North|Retail'.
                For ColIndex = 0 To CantidadColumnas - FrameMaxX - 1
                    campoactual &= data.Rows(RowIndex).Item(ColIndex).ToString() & "|"
                Next

                ' Drops the trailing separator left by the loop.
                campoactual = campoactual.Substring(0, campoactual.Length - 1)
                .Series(RowIndex).Text = campoactual
                cant_Seriesactual = 0

                ' Starts at the first measure column and steps by CantidadSeries, so with two
                ' measures it reads every other column. This expects the two measures to alternate
                ' in the table; with 2 row fields it reads columns 2, 4 and 6 for the first
                ' measure.
                For ColIndex = CantidadColumnas - FrameMaxX To CantidadColumnas - 1 Step CantidadSeries
                    .Data(RowIndex, cant_Seriesactual) = data.Rows(RowIndex).Item(ColIndex).ToString()

                    If DataFields.Count > 1 Then
                        ' Axis labels are the column headers with the measure names removed, so
                        ' 'East | Q1 | Sales' becomes 'East | Q1 | '. Every row rewrites the same
                        ' labels.
                        .AxisX.Labels(cant_Seriesactual) = data.Columns(ColIndex).ToString.Replace(DataFields(1).ToString(), "").Replace(DataFields(0).ToString(), "")
                    Else
                        .AxisX.Labels(cant_Seriesactual) = data.Columns(ColIndex).ToString.Replace(DataFields(0).ToString(), "")
                    End If

                    cant_Seriesactual += 1
                Next
                Cant_SeriesAgregadas += 1
            Next

            .ContextMenus = True
            .ToolBar.Visible = True
            .DataGrid.Visible = True
            .DataSourceSettings.Style = DataSourceStyles.Table
            .DataGrid.Dock = DockArea.Bottom
            .DataGrid.Font = New Font("Univers Condensed", 8.0!)
            .Highlight.PointAttributes.PointLabels.Visible = True

            .Highlight.Speed = HighlightSpeed.Fast

            .Gallery = BarrasOLineas

            If BarrasOLineas = Gallery.Pie Then
                .View3D.Enabled = True
            End If

            .AllSeries.Line.Width = 2
            .AllSeries.MarkerShape = MarkerShape.None

            'primer Caption
            .Panes(0).Title.Text = DataFields(0).ToString()
            .Panes(0).Title.Font = New Font("Univers Condensed", 8.0!, FontStyle.Bold)

            .AxisX.Staggered = True

            ' A '%' in the first measure's name switches its Y axis to percentages with two
            ' decimals. FormatoNumero also becomes '#,0.00', which the X-axis formats below then
            ' use.
            If DataFields(0).ToString().Contains("%") Then
                FormatoNumero = "#,0.00"
                .AxisY.DataFormat.Decimals = 2
                .AxisY.DataFormat.Format = AxisFormat.Percentage
                .AxisY.LabelsFormat.Format = AxisFormat.Percentage
            Else
                .AxisY.DataFormat.CustomFormat = FormatoNumero
                .AxisY.LabelsFormat.CustomFormat = FormatoNumero
            End If

            .AxisX.DataFormat.CustomFormat = FormatoNumero
            .AxisX.LabelsFormat.CustomFormat = FormatoNumero

            .AxisX.Font = New Font("Univers Condensed", 8.0!)

            .AxisY.Staggered = True
            .AxisY.Font = New Font("Univers Condensed", 8.0!)

            .LegendBox.Visible = False
            .LegendBox.Font = New Font("Univers Condensed", 8.0!)

        End With

        ' Second pass, only for two measures: series CantidadFilas to 2·CantidadFilas - 1 continue
        ' from Cant_SeriesAgregadas, which the first pass left at CantidadFilas, and are placed in
        ' a second pane.
        If DataFields.Count > 1 Then

            With MiGrafico

                ' The added pane becomes Panes(1), which the series and axis settings below refer
                ' to.
                .Panes.Add(New Pane)

                For RowIndex = 0 To CantidadFilas - 1
                    .Series(Cant_SeriesAgregadas).Gallery = BarrasOLineas
                    .Series(Cant_SeriesAgregadas).Pane = .Panes(1)
                    campoactual = ""

                    For ColIndex = 0 To CantidadColumnas - FrameMaxX - 1
                        campoactual &= data.Rows(RowIndex).Item(ColIndex).ToString() & "|"
                    Next

                    campoactual = campoactual.Substring(0, campoactual.Length - 1)
                    .Series(Cant_SeriesAgregadas).Text = campoactual
                    cant_Seriesactual = 0

                    ' Offset by one from the first pass, so it reads the second measure's columns
                    ' (3, 5 and 7 in the example above).
                    For ColIndex = CantidadColumnas - FrameMaxX + 1 To CantidadColumnas - 1 Step CantidadSeries
                        .Data(Cant_SeriesAgregadas, cant_Seriesactual) = data.Rows(RowIndex).Item(ColIndex).ToString()

                        ' Inside this block DataFields.Count is always above 1, so only this first
                        ' branch runs.
                        If DataFields.Count > 1 Then
                            .AxisX.Labels(cant_Seriesactual) = data.Columns(ColIndex).ToString.Replace(DataFields(1).ToString(), "").Replace(DataFields(0).ToString(), "")
                        Else
                            .AxisX.Labels(cant_Seriesactual) = data.Columns(ColIndex).ToString.Replace(DataFields(0).ToString(), "")
                        End If

                        cant_Seriesactual += 1
                    Next

                    Cant_SeriesAgregadas += 1
                Next

                ' The second pane gets its own percentage or integer Y format, chosen from the
                ' second measure's name.
                If DataFields(1).ToString().Contains("%") Then
                    .Panes(1).AxisY.DataFormat.Decimals = 2
                    .Panes(1).AxisY.DataFormat.Format = AxisFormat.Percentage
                    .Panes(1).AxisY.LabelsFormat.Format = AxisFormat.Percentage
                Else
                    FormatoNumero = "#,0"
                    .Panes(1).AxisY.DataFormat.CustomFormat = FormatoNumero
                    .Panes(1).AxisY.LabelsFormat.CustomFormat = FormatoNumero
                End If

                .Panes(1).AxisY.Staggered = True
                .Panes(1).AxisY.Font = New Font("Univers Condensed", 8.0!)

                ' Proportions 17 and 13 size the two panes relative to each other, giving the
                ' first measure the taller pane.
                .Panes(0).Proportion = 17
                'primer Caption
                .Panes(0).Title.Text = DataFields(0).ToString()
                .Panes(0).Title.Font = New Font("Univers Condensed", 8.0!, FontStyle.Bold)
                .Panes(0).Separation = 10

                .Panes(1).Proportion = 13
                'segundo Caption
                .Panes(1).Title.Text = DataFields(1).ToString()
                .Panes(1).Title.Font = New Font("Univers Condensed", 8.0!, FontStyle.Bold)
                .Panes(1).Separation = 10

            End With
        End If

        ' Clears only this routine's ByVal copy of the reference; the caller's variable still
        ' points at the grid.
        mview = Nothing

        DevExpress.Skins.SkinManager.EnableFormSkins()

        frmChartfx.Show()
        MiGrafico.Dock = DockStyle.Fill

        Dim MiTab As String = "Graph "
        ' IdPest_2 is incremented before use and shared with Grafico_BurbujaDev, so tab titles run
        ' 'Graph 1: ...', 'Graph 2: ...' across both chart kinds.
        IdPest_2 += 1

        MiTab &= IdPest_2 & ": " & StrTab

        Dim xtraTab2 As New DevExpress.XtraTab.XtraTabPage()
        xtraTab2.Name = MiTab
        xtraTab2.Text = MiTab

        ' The chart is added to the new tab after the tab joins the form, and Dock = Fill makes it
        ' fill that page.
        frmChartfx.XtraTab.TabPages.Add(xtraTab2)
        xtraTab2.Controls.Add(MiGrafico)

    End Sub

    ''' <summary>
    ''' Draws a bubble chart from the first two measures: the second gives each bubble's Y and the
    ''' first gives its size, transformed according to BubbleSize (1, 2 or 3).
    ''' </summary>
    Public Sub Grafico_BurbujaDev(ByVal mview As PivotGridControl, ByVal StrTab As String, ByVal BubbleSize As Long)

        Dim campoactual As String = ""
        Dim ColIndex, cant_Seriesactual, RowIndex, CantSeries, Cant_SeriesAgregadas As Integer
        Dim NewLine As String = vbNewLine

        Dim MiGrafico As New Chart
        Dim data As DataTable = GetGridTable(mview)
        If data Is Nothing Then MsgBox("No hay datos para dibujar el gráfico.", MsgBoxStyle.Information, "360 Analyzer Tool") : Exit Sub
        Dim RowFields As List(Of PivotGridField) = mview.GetFieldsByArea(PivotArea.RowArea)
        Dim colFields As List(Of PivotGridField) = mview.GetFieldsByArea(PivotArea.ColumnArea)
        Dim DataFields As List(Of PivotGridField) = mview.GetFieldsByArea(PivotArea.DataArea)

        ' Checked after GetGridTable, so an empty grid reports missing data before the two-measure
        ' requirement.
        If mview.Fields.GetVisibleFieldCount(PivotArea.DataArea) < 2 Then
            MsgBox("Para dibujar un gráfico de burbujas se necesitan dos medidas," & NewLine & "la primera medida le da el tamaño a la burbuja," & NewLine & "la segunda medida se graficará en el eje de las 'Y'.", MsgBoxStyle.Information, "360 Analyzer Tool")
            Exit Sub
        End If

        With mview

            ' Bubble charts ask for confirmation past 250 cells, a lower limit than the 1000 used
            ' by Generar_GraficoDev.
            If .Cells.ColumnCount * .Cells.RowCount > 250 Then
                Dim Mensaje As MsgBoxResult = MsgBox("El gráfico que va a generar tiene: " & NewLine & .Cells.ColumnCount & " series y" & NewLine & .Cells.RowCount & " puntos por serie." & NewLine & NewLine & "¿Está seguro que quiere dibujar el gráfico?", MsgBoxStyle.Information + MsgBoxStyle.YesNo, "360 Analyzer Tool")
                If Mensaje = MsgBoxResult.No Then
                    Exit Sub
                End If
            End If

        End With

        On Error Resume Next

        ' As in Generar_GraficoDev, CantidadColumnas - FrameMaxX equals RowFields.Count, where the
        ' measure column pairs begin.
        Dim FrameMaxX As Integer = data.Columns.Count - RowFields.Count

        Dim CantidadColumnas As Integer = data.Columns.Count
        Dim CantidadFilas As Integer = data.Rows.Count
        Dim CantidadSeries As Integer = 2

        With MiGrafico
            .Data.Clear()
            .Data.Series = CantidadFilas * 2
            ' Each point uses one column pair, so 6 measure columns give 3 points per series. The
            ' doubled series count holds a Y series and a size series for each row.
            .Data.Points = (CantidadColumnas - RowFields.Count) / 2

            For RowIndex = 0 To CantidadFilas - 1

                ' Row r's Y values go to series 2r and its sizes to series 2r+1 (1, 3, 5 and so on),
                ' which is moved to the hidden secondary Y axis.
                CantSeries = Cant_SeriesAgregadas + 1

                If RowIndex = 0 Then
                    CantSeries = 0
                End If

                Cant_SeriesAgregadas = CantSeries + 1

                .Series(Cant_SeriesAgregadas).AxisY = .AxisY2
                campoactual = ""

                For ColIndex = 0 To CantidadColumnas - FrameMaxX - 1
                    campoactual &= data.Rows(RowIndex).Item(ColIndex).ToString() & "|"
                Next

                campoactual = campoactual.Substring(0, campoactual.Length - 1)
                .Series(CantSeries).Text = campoactual
                cant_Seriesactual = 0

                For ColIndex = CantidadColumnas - FrameMaxX To CantidadColumnas - 1 Step CantidadSeries
                    ' One point per column pair: Y comes from the column after ColIndex, which holds the second measure.
                    .Data(CantSeries, cant_Seriesactual) = data.Rows(RowIndex).Item(ColIndex + 1).ToString()

                    ' BubbleSize 1 uses the first measure unchanged as the size. Any value other
                    ' than 1, 2 or 3 leaves the size series empty.
                    If BubbleSize = 1 Then
                        .Data(Cant_SeriesAgregadas, cant_Seriesactual) = data.Rows(RowIndex).Item(ColIndex).ToString()
                    ElseIf BubbleSize = 2 Then '(4πr²)
                        ' Mode 2 treats the measure as a sphere's surface area and sizes the
                        ' bubble by its radius, sqrt(v / 4π); v = 100 gives about 2.82. A
                        ' non-numeric cell makes CDbl fail, and that statement is skipped.
                        .Data(Cant_SeriesAgregadas, cant_Seriesactual) = System.Math.Sqrt(CDbl(data.Rows(RowIndex).Item(ColIndex).ToString()) / (4 * Pi))
                    ElseIf BubbleSize = 3 Then '(4/3πr³)
                        ' Mode 3 treats the measure as a sphere's volume and sizes the bubble by
                        ' the cube root of v / (4/3)π; v = 100 gives about 2.88. Large values
                        ' therefore grow the bubble far more slowly than in mode 1.
                        .Data(Cant_SeriesAgregadas, cant_Seriesactual) = System.Math.Pow(CDbl(data.Rows(RowIndex).Item(ColIndex).ToString()) / ((4 / 3) * Pi), (1 / 3))
                    End If

                    ' Labels take the header of the pair's first column with both measure names
                    ' stripped.
                    .AxisX.Labels(cant_Seriesactual) = data.Columns(ColIndex).ToString.Replace(DataFields(1).ToString(), "").Replace(DataFields(0).ToString(), "")
                    cant_Seriesactual += 1

                Next
                CantSeries += 1

            Next
            .ContextMenus = True
            .ToolBar.Visible = True
            .DataGrid.Visible = True
            .DataSourceSettings.Style = DataSourceStyles.Table
            .DataGrid.Dock = DockArea.Bottom
            .DataGrid.Font = New Font("Univers Condensed", 8.0!)
            .Highlight.PointAttributes.PointLabels.Visible = True

            .Highlight.Speed = HighlightSpeed.Fast
            .Gallery = Gallery.Bubble
            .AllSeries.Line.Width = 2
            .AllSeries.MarkerShape = MarkerShape.Cube

            .AxisX.Staggered = True
            .AxisX.DataFormat.CustomFormat = "#,0"
            .AxisX.LabelsFormat.CustomFormat = "#,0"
            .AxisX.Font = New Font("Univers Condensed", 8.0!)
            .AxisY.Staggered = True
            .AxisY.DataFormat.CustomFormat = "#,0"
            .AxisY.LabelsFormat.CustomFormat = "#,0"
            .AxisY.Font = New Font("Univers Condensed", 8.0!)
            .LegendBox.Visible = False
            .LegendBox.Font = New Font("Univers Condensed", 8.0!)
            .View3D.Enabled = True
            .View3D.Cluster = True
            .AllSeries.Volume = 500
            .AxisY2.Visible = False
            .AxisY2.Staggered = True
            .AxisY2.DataFormat.CustomFormat = "#,0"
            .AxisY2.LabelsFormat.CustomFormat = "#,0"
            .AxisY2.Font = New Font("Univers Condensed", 8.0!)

        End With

        mview = Nothing

        DevExpress.Skins.SkinManager.EnableFormSkins()

        frmChartfx.Show()
        MiGrafico.Dock = DockStyle.Fill

        Dim MiTab As String = "Graph "

        ' Tab numbering is shared with Generar_GraficoDev through IdPest_2.
        IdPest_2 += 1
        MiTab &= IdPest_2 & ": " & StrTab

        Dim xtraTab2 As New DevExpress.XtraTab.XtraTabPage()
        xtraTab2.Name = MiTab
        xtraTab2.Text = MiTab

        frmChartfx.XtraTab.TabPages.Add(xtraTab2)
        xtraTab2.Controls.Add(MiGrafico)

    End Sub

    ''' <summary>
    ''' Flattens the visible pivot cells into a table with one column per row field, then one per
    ''' non-total column cell of the first two measures. It adds one row per non-total pivot row and
    ''' returns Nothing when the grid has no rows.
    ''' </summary>
    Public Function GetGridTable(ByVal pivotGridControl1 As PivotGridControl) As DataTable
        Dim dt As DataTable = New DataTable()

        If pivotGridControl1.Cells.RowCount = 0 Then
            Return Nothing
        End If

        Dim RowFields As List(Of PivotGridField) = pivotGridControl1.GetFieldsByArea(PivotArea.RowArea)
        Dim DataFields As List(Of PivotGridField) = pivotGridControl1.GetFieldsByArea(PivotArea.DataArea)

        ' Row-field columns come first, named after their fields; rows fill them later by each
        ' field's AreaIndex.
        For Each gf As PivotGridField In RowFields
            dt.Columns.Add(gf.ToString())
        Next

        ' When the grid has exactly as many columns as measures, the names of the first two
        ' measures are also added as columns.
        If pivotGridControl1.Cells.ColumnCount = DataFields.Count Then
            For i = 0 To DataFields.Count - 1
                If i <= 1 Then
                    dt.Columns.Add(DataFields(i).ToString())
                End If
            Next
        End If

        ' Headers come from pivot row 0. Each column whose cell belongs to one of the first two
        ' measures, and is not a total, grand total or custom total, adds a column named by
        ' GetColumnFieldValueText. Measures after the second are ignored throughout.
        For c = 0 To pivotGridControl1.Cells.ColumnCount - 1
            For datativo = 0 To DataFields.Count - 1
                If datativo <= 1 Then
                    If pivotGridControl1.Cells.GetCellInfo(c, 0).DataField.ToString() = DataFields(datativo).ToString() Then
                        If pivotGridControl1.Cells.GetCellInfo(c, 0).ColumnValueType <> DevExpress.XtraPivotGrid.PivotGridValueType.GrandTotal And pivotGridControl1.Cells.GetCellInfo(c, 0).ColumnValueType <> DevExpress.XtraPivotGrid.PivotGridValueType.Total And pivotGridControl1.Cells.GetCellInfo(c, 0).ColumnValueType <> DevExpress.XtraPivotGrid.PivotGridValueType.CustomTotal Then
                            dt.Columns.Add(GetColumnFieldValueText(pivotGridControl1, pivotGridControl1.Cells.GetCellInfo(c, 0)))
                        End If
                    End If
                End If
            Next
        Next c

        ' While rows are filled, a failing assignment is skipped, which leaves that table cell
        ' empty.
        On Error Resume Next

        Dim m = 0

        For r = 0 To pivotGridControl1.Cells.RowCount - 1
            Dim ci1 As PivotCellEventArgs = pivotGridControl1.Cells.GetCellInfo(0, r)
            ' Total rows are skipped unless the grid has a single row, so a grid showing only its
            ' grand total still yields one table row.
            If ci1.RowValueType <> DevExpress.XtraPivotGrid.PivotGridValueType.Value And pivotGridControl1.Cells.RowCount > 1 And ci1.RowValueType <> DevExpress.XtraPivotGrid.PivotGridValueType.Value Then Continue For

            Dim dr As DataRow = dt.NewRow()

            If RowFields.Count = 0 Then
                dr(0) = "Total"
            Else
                ' Each row field's value for this pivot row goes to the column at that field's
                ' AreaIndex.
                For Each gf As PivotGridField In RowFields
                    dr(gf.AreaIndex) = ci1.GetFieldValue(gf)
                Next
            End If

            ' m counts the measure values written in this row and offsets them past the row-field
            ' columns; it is reset to 0 after each row.
            If pivotGridControl1.Cells.ColumnCount = DataFields.Count Then
                For datativo = 0 To DataFields.Count - 1
                    If datativo <= 1 Then
                        ' In the one-column-per-measure layout, cell column i is expected to carry
                        ' measure i, so a value is written only when the two match.
                        If pivotGridControl1.Cells.GetCellInfo(datativo, r).DataField.ToString() = DataFields(datativo).ToString() Then
                            dr(m + RowFields.Count) = pivotGridControl1.Cells.GetCellInfo(datativo, r).Value
                            m += 1
                        End If
                    End If
                Next
            Else
                ' Otherwise values pass the same measure and non-total filter used for the
                ' headers, so values land in header order.
                For c = 0 To pivotGridControl1.Cells.ColumnCount - 1
                    For datativo = 0 To DataFields.Count - 1
                        If datativo <= 1 Then
                            If pivotGridControl1.Cells.GetCellInfo(c, r).DataField.ToString() = DataFields(datativo).ToString() Then
                                If pivotGridControl1.Cells.GetCellInfo(c, r).ColumnValueType <> DevExpress.XtraPivotGrid.PivotGridValueType.GrandTotal And pivotGridControl1.Cells.GetCellInfo(c, r).ColumnValueType <> DevExpress.XtraPivotGrid.PivotGridValueType.Total And pivotGridControl1.Cells.GetCellInfo(c, r).ColumnValueType <> DevExpress.XtraPivotGrid.PivotGridValueType.CustomTotal Then
                                    dr(m + RowFields.Count) = pivotGridControl1.Cells.GetCellInfo(c, r).Value
                                    m += 1
                                End If
                            End If
                        End If
                    Next
                Next c
            End If

            dt.Rows.Add(dr)
            m = 0
        Next r

        Return dt
    End Function

    ''' <summary>
    ''' Placed between column-field values in headers; its length is also used to trim the trailing
    ''' copy.
    ''' </summary>
    Private separatorString As String = " | "
    ''' <summary>
    ''' Builds a column header from the cell's column-field display values joined by ' | ', ending
    ''' with the measure name when the grid has several measures. The result is 'East | Q1 | Sales'
    ''' with two measures and 'East | Q1' with one. Total, grand-total and custom-total cells return
    ''' an empty string.
    ''' </summary>
    Private Function GetColumnFieldValueText(ByVal pivotGrid As PivotGridControl, ByVal cellInfo As PivotCellEventArgs) As String
        Dim texto As String = ""

        Dim sb As StringBuilder = New StringBuilder()

        If Not (cellInfo.ColumnValueType = DevExpress.XtraPivotGrid.PivotGridValueType.GrandTotal Or cellInfo.ColumnValueType = DevExpress.XtraPivotGrid.PivotGridValueType.Total Or cellInfo.ColumnValueType = DevExpress.XtraPivotGrid.PivotGridValueType.CustomTotal) Then

            For Each field As PivotGridField In cellInfo.GetColumnFields()
                sb.Append(field.GetDisplayText(cellInfo.GetFieldValue(field)))
                sb.Append(separatorString)
            Next field

            If pivotGrid.GetFieldsByArea(PivotArea.DataArea).Count > 1 Then
                sb.Append(cellInfo.DataField)
            Else
                sb.Remove(sb.Length - separatorString.Length, separatorString.Length)
            End If

            texto = sb.ToString()
        End If

        Return texto
    End Function

End Module
