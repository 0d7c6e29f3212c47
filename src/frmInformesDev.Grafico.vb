Imports System.ComponentModel
Imports DevExpress.Spreadsheet
Imports DevExpress.Office.Utils
Imports DevExpress.Utils
Imports DevExpress.XtraPivotGrid
Imports DevExpress.XtraPivotGrid.Data
Imports DevExpress.Data
Imports DevExpress.Utils.Win
Imports DevExpress.Utils.Drawing
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraPrintingLinks
Imports DevExpress.Utils.Frames
Imports DevExpress.XtraCharts
Imports DevExpress.XtraPivotGrid.Customization
Imports DevExpress.XtraTab

Partial Public Class frmInformesDev
    Inherits DevExpress.XtraEditors.XtraForm

    Public Class InfoGrid
        Public lstInfo As String
    End Class

#Region "grafico dev ex"

    ''' <summary>
    ''' When checked, the chart takes its data only from the cells selected in the current tab's
    ''' pivot grid. The Help tab holds no grid and is skipped. Any failure, such as a first control
    ''' that is not a PivotGridControl, ends in the message box below.
    ''' </summary>
    Private Sub ChkSelection_CheckedChanged(sender As Object, e As EventArgs) Handles ChkSelection.CheckedChanged
        Try

            DevTab = Me.XtraTab.SelectedTabPage


            If DevTab.Text = "Help" Then Exit Sub

            ' CType throws if the first control is not a pivot grid, and indexing throws if the
            ' page has no controls; both reach the Catch.
            Dim Grid As PivotGridControl = CType(DevTab.Controls(0), PivotGridControl)

            If Grid Is Nothing Then Exit Sub

            ' Toggle the option to use selected cells only.
            Grid.OptionsChartDataSource.SelectionOnly = ChkSelection.Checked
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "360 Analyzer Tool")
        End Try
    End Sub

    ''' <summary>
    ''' Copies the chart check boxes into the grid's chart data source options, so it must run after
    ''' ChartDev.DataSource has been set to this grid. Callers then call
    ''' CmbChart_SelectedIndexChanged to choose the view. ChkPoints is first set from the template's
    ''' current label visibility, so the check box follows the chart and its handler writes back the
    ''' same value.
    ''' </summary>
    Public Sub OpcionesGrafico(ByRef Grid As DevExpress.XtraPivotGrid.PivotGridControl)
        Try

            ChkPoints.Checked = ChartDev.SeriesTemplate.LabelsVisibility = DefaultBoolean.True

            ' Value mode passes field values as they are, not their display text, so the chart
            ' works on the real values.
            Grid.OptionsChartDataSource.FieldValuesProvideMode = PivotChartFieldValuesProvideMode.Value
            Grid.OptionsChartDataSource.ProvideDataByColumns = ChkSeries.Checked
            Grid.OptionsChartDataSource.SelectionOnly = ChkSelection.Checked

            ' Row and column totals are left out so that totals do not appear as extra series or
            ' points.
            Grid.OptionsChartDataSource.ProvideColumnTotals = False
            Grid.OptionsChartDataSource.ProvideRowTotals = False

            ' These two limits cap how much the grid hands to the chart: 50 series and 240 points
            ' in each series.
            Grid.OptionsChartDataSource.MaxAllowedSeriesCount = 50
            Grid.OptionsChartDataSource.MaxAllowedPointCountInSeries = 240

            ChartDev.CrosshairOptions.ShowArgumentLine = True

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "360 Analyzer Tool")
        End Try
    End Sub

    ''' <summary>
    ''' Each page added to the tab control becomes the selected page. That raises
    ''' SelectedPageChanged, which points Pgrid and the chart at the new grid. e.Control is
    ''' converted to a tab page without an explicit cast.
    ''' </summary>
    Private Sub XtraTab_ControlAdded(sender As Object, e As ControlEventArgs) Handles XtraTab.ControlAdded
        XtraTab.SelectedTabPage = e.Control
    End Sub

    ''' <summary>
    ''' With no tabs left, HabilitarBotones is called with False and the chart group is hidden.
    ''' </summary>
    Private Sub XtraTab_ControlRemoved(sender As Object, e As ControlEventArgs) Handles XtraTab.ControlRemoved
        If XtraTab.TabPages.Count < 1 Then
            HabilitarBotones(False)
            GrpChart.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Runs on every tab change. It points the shared Pgrid at the new page's grid, closes the TopN
    ''' and field-list forms, and destroys each tab's grid customization form. Then, if the chart is
    ''' shown, it rebinds the chart with the same sequence as ChkGraphics_CheckedChanged.
    ''' </summary>
    Private Sub XtraTab_SelectedPageChanged(sender As Object, e As TabPageChangedEventArgs) Handles XtraTab.SelectedPageChanged
        Dim Tab_Actual As XtraTabPage
        Dim Ctr_PgridControl As PivotGridControl

        DevTab = Me.XtraTab.SelectedTabPage

        If DevTab IsNot Nothing Then
            If DevTab.Text = "Help" Then Exit Sub
            If DevTab IsNot Nothing Then
                If DevTab.Controls.Count >= 1 Then
                    ' e.Page is the page just selected, the same page as DevTab. Pgrid is also
                    ' read by isPorcFirstMedida.
                    Pgrid = e.Page.Controls(0)

                    ' Errors here are ignored. A tab whose first control is not a pivot grid ends
                    ' the loop, and the tabs after it keep their customization forms.
                    Try
                        frmTopN_Totals.Close()
                        frmLstCamposCubo.Close()
                        For Each Tab_Actual In XtraTab.TabPages
                            Ctr_PgridControl = Tab_Actual.Controls(0)
                            Ctr_PgridControl.DestroyCustomization()
                        Next
                    Catch ex As Exception

                    End Try

                    ' Old series are cleared before the data source changes, so none from the
                    ' previous grid remain. The view and the options that depend on it are then
                    ' applied again.
                    If ChkGraphics.Checked = True Then
                        ChartDev.Series.Clear()
                        ChartDev.DataSource = Pgrid
                        OpcionesGrafico(Pgrid)

                        CmbChart_SelectedIndexChanged(Nothing, Nothing)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens the field-list form modally, but only when the current tab has a grid; errors are
    ''' ignored. Disposing the default instance afterwards makes the next reference to
    ''' frmLstCamposCubo create a new form.
    ''' </summary>
    Private Sub BarButtonItem3_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarBtnListaCampos.ItemClick
        Try

            DevTab = Me.XtraTab.SelectedTabPage

            If DevTab.Text = "Help" Then Exit Sub

            Dim Grid As PivotGridControl = CType(DevTab.Controls(0), PivotGridControl)

            If Grid Is Nothing Then Exit Sub

            frmLstCamposCubo.ShowDialog()
            frmLstCamposCubo.Dispose()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' True only when Pgrid exists and its first data-area field's text contains "%". With no data
    ''' fields, index 0 throws and the Catch leaves the result False.
    ''' </summary>
    Private Function isPorcFirstMedida() As Boolean
        isPorcFirstMedida = False
        Try
            If Pgrid Is Nothing Then Exit Function
            If Pgrid.GetFieldsByArea(DevExpress.XtraPivotGrid.PivotArea.DataArea)(0).ToString.Contains("%") Then
                isPorcFirstMedida = True
                Exit Function
            Else
                isPorcFirstMedida = False
            End If
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Wraps the chart in a composite link on a new printing system, sets landscape, and opens the
    ''' ribbon print preview with this form's look and feel.
    ''' </summary>
    Private Sub lblChartPreview_Click(sender As Object, e As EventArgs) Handles lblChartPreview.Click
        If ChartDev IsNot Nothing Then
            Dim composite As CompositeLink = New CompositeLink(New PrintingSystem())
            Dim link As PrintableComponentLink = New PrintableComponentLink()
            ' reference the required control in the PrintableComponent property.
            link.Component = ChartDev
            composite.Links.Add(link)
            composite.Landscape = True

            ' Scales the printout so the chart fits the width of one page.
            composite.PrintingSystem.Document.AutoFitToPagesWidth = 1

            ' Invoke the Ribbon Print Preview form
            ' to show the report preview and printing options.
            composite.ShowRibbonPreviewDialog(Me.LookAndFeel)
        End If
    End Sub


    ''' <summary>
    ''' Handles chkMostrarValoresPorc. "{V:0.00%}" multiplies by 100, so 0.125 shows as 12.50%.
    ''' "{V:n}" shows a grouped number, such as 1,234.50 in an English culture. When the diagram is
    ''' not an XYDiagram, as with a pie, only the legend and label patterns change.
    ''' CmbChart_SelectedIndexChanged calls it with Nothing to apply the current setting again.
    ''' </summary>
    Private Sub CheckEdit1_CheckedChanged(sender As Object, e As EventArgs) Handles chkMostrarValoresPorc.CheckedChanged
        Try

            Dim diagram As XYDiagram = TryCast(ChartDev.Diagram, XYDiagram)
            If chkMostrarValoresPorc.Checked = True Then
                If diagram IsNot Nothing Then diagram.AxisY.Label.TextPattern = "{V:0.00%}"

                ChartDev.SeriesTemplate.LegendTextPattern = "{V:0.00%}"
                ChartDev.SeriesTemplate.Label.TextPattern = "{V:0.00%}"

            Else
                If diagram IsNot Nothing Then diagram.AxisY.Label.TextPattern = "{V:n}"
                ChartDev.SeriesTemplate.LegendTextPattern = "{V:n}"
                ChartDev.SeriesTemplate.Label.TextPattern = "{V:n}"
            End If

            ' The zero line is shown only in percent mode.
            AñadirLineadeCero(chkMostrarValoresPorc.Checked)
            diagram = Nothing

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "360 Analyzer Tool")

        End Try
    End Sub

    ''' <summary>
    ''' A new period rebuilds the moving average. AñadirMedidaMovil removes the old indicator first,
    ''' so changing the period replaces the line instead of adding a second one.
    ''' </summary>
    Private Sub SpinEdit1_EditValueChanged(sender As Object, e As EventArgs) Handles spinMedMov.EditValueChanged
        Try
            AñadirMedidaMovil(chkMedMovil.Checked)
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Reads indicators from the first series created from the data, not from the template. It
    ''' returns Nothing when there are no series or the view is not an XY 2D view; otherwise it
    ''' returns a list, which may be empty.
    ''' </summary>
    Private ReadOnly Property MovingAverageIndicators As List(Of MovingAverage)
        Get
            If ChartDev.Series.Count = 0 Then
                Return Nothing
            End If

            Dim xyView As XYDiagram2DSeriesViewBase = TryCast(ChartDev.Series(0).View, XYDiagram2DSeriesViewBase)
            If xyView Is Nothing Then
                Return Nothing
            End If

            Dim lista As List(Of MovingAverage) = New List(Of MovingAverage)()
            For Each ind As Indicator In xyView.Indicators
                Dim TmpMovingAverage = TryCast(ind, MovingAverage)
                If TmpMovingAverage IsNot Nothing Then
                    lista.Add(TmpMovingAverage)
                End If
            Next

            If lista IsNot Nothing Then
                Return lista
            Else
                Return Nothing
            End If
        End Get
    End Property

    Private Sub chkMedMovil_CheckedChanged(sender As Object, e As EventArgs) Handles chkMedMovil.CheckedChanged

        AñadirMedidaMovil(chkMedMovil.Checked)
    End Sub

#End Region

    Private Sub BarButtonItem3_ItemClick_1(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs)

    End Sub

    ''' <summary>
    ''' Doubles every single quote, so a'b becomes a''b and the value stays inside one quoted SQL
    ''' literal.
    ''' </summary>
    Private Shared Function TextoSql(ByVal valor As String) As String
        Return Replace(valor, "'", "''")
    End Function

    ''' <summary>
    ''' Updates the in-memory flag first, then saves it as "YES" or "NO" in usrOpciones under the
    ''' user id, pass value and tipo EXPORTNOMBRECOLUMNAS.
    ''' </summary>
    Private Sub chkNombreColumnas_CheckedChanged(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs)
        UserInfo.ExportNombreColumnas = chkNombreColumnas.Checked

        Dim Sql As String = "Select * from usrOpciones where iduser='" & TextoSql(UserInfo.IdUser) & "' and passuser='" & TextoSql(UserInfo.PassUser) & "' and tipo='EXPORTNOMBRECOLUMNAS' "
        Dim Ds As New DataSet
        Ds = WebDs.MyReader(Sql, True, "YOUR_SERVICE_KEY", "Table")
        Dim TmpValor As String = "YES"
        If Not UserInfo.ExportNombreColumnas Then TmpValor = "NO"
        ' No row yet means insert; otherwise update. This keeps one row for each user and option.
        ' The insert names no columns, so the value order must match the table's column order: id,
        ' pass, tipo, value.
        If Ds.Tables("Table").Rows.Count = 0 Then
            Sql = "insert into usrOpciones values ('" & TextoSql(UserInfo.IdUser) & "','" & TextoSql(UserInfo.PassUser) & "','EXPORTNOMBRECOLUMNAS','" & TmpValor & "')"
        Else
            Sql = "update usrOpciones set VALOR='" & TmpValor & "' WHERE iduser='" & TextoSql(UserInfo.IdUser) & "' and passuser='" & TextoSql(UserInfo.PassUser) & "' and tipo='EXPORTNOMBRECOLUMNAS' "
        End If
        WebDs.MyReader(Sql, False, "YOUR_SERVICE_KEY", "Table")
    End Sub

    ''' <summary>
    ''' Same pattern for EXPORTINFORMACIONCUBO. This flag decides whether ExportMultiplePestañas
    ''' adds the cube footer to each exported sheet.
    ''' </summary>
    Private Sub chkExportInformacionCubo_CheckedChanged(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs)
        UserInfo.ExportInformacionCubo = chkExportInformacionCubo.Checked

        Dim Sql As String = "Select * from usrOpciones where iduser='" & TextoSql(UserInfo.IdUser) & "' and passuser='" & TextoSql(UserInfo.PassUser) & "' and tipo='EXPORTINFORMACIONCUBO' "
        Dim Ds As New DataSet
        Ds = WebDs.MyReader(Sql, True, "YOUR_SERVICE_KEY", "Table")
        Dim TmpValor As String = "YES"
        If Not UserInfo.ExportInformacionCubo Then TmpValor = "NO"
        If Ds.Tables("Table").Rows.Count = 0 Then
            Sql = "insert into usrOpciones values ('" & TextoSql(UserInfo.IdUser) & "','" & TextoSql(UserInfo.PassUser) & "','EXPORTINFORMACIONCUBO','" & TmpValor & "')"
        Else
            Sql = "update usrOpciones set VALOR='" & TmpValor & "' WHERE iduser='" & TextoSql(UserInfo.IdUser) & "' and passuser='" & TextoSql(UserInfo.PassUser) & "' and tipo='EXPORTINFORMACIONCUBO' "
        End If
        WebDs.MyReader(Sql, False, "YOUR_SERVICE_KEY", "Table")
    End Sub

    ''' <summary>
    ''' porcSplit is the splitter position as a fraction of the form height. For example, 0.4 on a
    ''' height of 800 gives 320. Zero means no ratio is set, and the splitter is left alone.
    ''' </summary>
    Private Sub frmInformesDev_SizeChanged(sender As Object, e As EventArgs)
        ' Con este código mantenemos el tamaño del Split a un proporcional.
        If porcSplit <> 0 Then
            Me.SplitContainerControl1.SplitterPosition = CInt(Me.Height * porcSplit)
        End If
    End Sub

    ''' <summary>
    ''' After the user drags the splitter, the ratio is recomputed; for example, 300 on a height of
    ''' 750 gives 0.4. It is updated only when already nonzero, so this handler never sets it the
    ''' first time.
    ''' </summary>
    Private Sub SplitContainerControl1_MouseUp(sender As Object, e As EventArgs) Handles SplitContainerControl1.MouseUp
        DevTab = Me.XtraTab.SelectedTabPage
        If DevTab IsNot Nothing Then
            If DevTab.Text = "Help" Then Exit Sub
            If porcSplit <> 0 Then
                porcSplit = SplitContainerControl1.SplitterPosition / Me.Height
            End If
        End If
    End Sub

    Private Sub chkLeyend_CheckedChanged(sender As Object, e As EventArgs)
        ChartDev.Legend.Visibility = If(chkLeyend.Checked, DefaultBoolean.True, DefaultBoolean.False)
    End Sub

#Region "Opciones del gráfico"

    ''' <summary>
    ''' Shows or hides the chart group. Shown, the chart draws the selected tab's pivot grid with the
    ''' chart options of the group.
    ''' </summary>
    Private Sub ChkGraphics_CheckedChanged(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles ChkGraphics.CheckedChanged
        GrpChart.Visible = ChkGraphics.Checked
        ' Hiding the chart leaves its binding and series as they are.
        If Not ChkGraphics.Checked Then Exit Sub
        Dim grid As PivotGridControl = PivotGridActual()
        If grid Is Nothing Then Exit Sub
        ' Series are cleared first so that none from the previously bound grid remain.
        ChartDev.Series.Clear()
        ChartDev.DataSource = grid
        OpcionesGrafico(grid)
        CmbChart_SelectedIndexChanged(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Sets the chart type that CmbChart holds on every series of ChartDev, then puts back what
    ''' depends on the series: point labels, the percent patterns and zero line, the moving average.
    ''' </summary>
    Public Sub CmbChart_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CmbChart.SelectedIndexChanged
        Try
            ' The grid's chart options may have changed since the chart last read its data.
            ChartDev.RefreshData()
            ' Any item not listed, including no selection (CStr of Nothing is ""), gives bars.
            Dim vista As ViewType
            Select Case CStr(CmbChart.SelectedItem)
                Case "Lines"
                    vista = ViewType.Line
                Case "Splines"
                    vista = ViewType.Spline
                Case "Areas"
                    vista = ViewType.Area
                Case "Points"
                    vista = ViewType.Point
                Case "Pie"
                    vista = ViewType.Pie
                Case Else
                    vista = ViewType.Bar
            End Select
            ' The view is changed on the series template, so every series the grid produces uses
            ' it. The steps below then apply labels, percent patterns and the moving average again
            ' to the new view.
            ChartDev.SeriesTemplate.ChangeView(vista)
            ChartDev.SeriesTemplate.LabelsVisibility = If(ChkPoints.Checked, DefaultBoolean.True, DefaultBoolean.False)
            ' Nothing is passed because that handler reads neither sender nor e; it only applies
            ' the current percent setting again.
            CheckEdit1_CheckedChanged(Nothing, Nothing)
            AñadirMedidaMovil(chkMedMovil.Checked)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>Point labels on or off.</summary>
    Private Sub ChkPoints_CheckedChanged(sender As Object, e As EventArgs) Handles ChkPoints.CheckedChanged
        Try
            ChartDev.SeriesTemplate.LabelsVisibility = If(ChkPoints.Checked, DefaultBoolean.True, DefaultBoolean.False)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>Series from the grid's columns (checked) or from its rows.</summary>
    Private Sub ChkSeries_CheckedChanged(sender As Object, e As EventArgs) Handles ChkSeries.CheckedChanged
        ' Switching between columns and rows and then refreshing swaps which grid axis becomes the
        ' series.
        Try
            Dim grid As PivotGridControl = PivotGridActual()
            If grid Is Nothing Then Exit Sub
            grid.OptionsChartDataSource.ProvideDataByColumns = ChkSeries.Checked
            ChartDev.RefreshData()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>Adds (show) or removes the line at 0 on the value axis.</summary>
    Public Sub AñadirLineadeCero(ByVal show As Boolean)
        ' Iterates over a copy, because the loop removes items from the collection. Every line
        ' named "Zero" is removed before one is optionally added, so repeated calls keep at most
        ' one.
        Dim diagram As XYDiagram = TryCast(ChartDev.Diagram, XYDiagram)
        If diagram Is Nothing Then Exit Sub
        For Each linea As ConstantLine In diagram.AxisY.ConstantLines.Cast(Of ConstantLine)().ToList()
            If linea.Name = "Zero" Then diagram.AxisY.ConstantLines.Remove(linea)
        Next
        If show Then
            diagram.AxisY.ConstantLines.Add(New ConstantLine("Zero", 0))
        End If
    End Sub

    ''' <summary>
    ''' Adds (show) a simple moving average of spinMedMov's period to the series template's view, so
    ''' that every series made from the grid draws one, or removes it.
    ''' </summary>
    Public Sub AñadirMedidaMovil(ByVal show As Boolean)
        ' Works on the template's view, so each series built from the grid gets the indicator. For
        ' a view that is not XY 2D, such as a pie, nothing is added or removed.
        Dim view As XYDiagram2DSeriesViewBase = TryCast(ChartDev.SeriesTemplate.View, XYDiagram2DSeriesViewBase)
        If view Is Nothing Then Exit Sub
        ' Every moving average is removed, not only simple ones, so at most one remains after this
        ' call.
        For Each media As MovingAverage In view.Indicators.OfType(Of MovingAverage)().ToList()
            view.Indicators.Remove(media)
        Next
        If show Then
            ' The period is at least 2: a spin value of 0 or 1 gives 2, and 7 gives 7. CInt rounds
            ' halves to even, so 2.5 gives 2.
            Dim periodo As Integer = Math.Max(2, CInt(spinMedMov.Value))
            view.Indicators.Add(New SimpleMovingAverage With {.Name = "Moving average (" & periodo & ")", .PointsCount = periodo})
        End If
    End Sub

#End Region
End Class
