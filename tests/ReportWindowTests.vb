Imports System.Reflection
Imports AnalyzingPromotions
Imports DevExpress.XtraPivotGrid
Imports ChartFX.WinForms

''' <summary>The Reports window on a generated report: its pivot operations, saved cubes and options,
''' exports and mail, and charts.</summary>
Public Class ReportWindowTests

    ''' <summary>
    ''' The Reports window's default instance, the one Generate fills, so each test also sees the
    ''' tabs earlier tests left.
    ''' </summary>
    Private Shared ReadOnly Property Informes As frmInformesDev
        Get
            Return AnalyzingPromotions.My.MyProject.Forms.frmInformesDev
        End Get
    End Property

    ''' <summary>A new file name in the temp folder.</summary>
    Private Shared Function Fichero(nombre As String) As String
        ' Eight hex characters of a new Guid keep names apart between tests and runs, e.g.
        ' "1a2b3c4d_report.xlsx".
        Return Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N").Substring(0, 8) & "_" & nombre)
    End Function

    ''' <summary>
    ''' Clicks the Reports window's item; a file dialog that opens is answered as a user does (types fichero,
    ''' presses Save or Open). Returns the message boxes' texts; dialogos counts the file dialogs.
    ''' </summary>
    Private Shared Function ConFichero(texto As String, fichero As String, Optional ByRef dialogos As Integer = 0) As List(Of String)
        Dim n = 0, fl = BindingFlags.NonPublic Or BindingFlags.Instance
        Dim t As New Timer With {.Interval = 100}
        ' Finds the framework's file dialog form by class name, reads its owning FileDialog, types
        ' fichero into its name box and presses its Save/Open button; n counts each dialog
        ' answered.
        AddHandler t.Tick, Sub()
                               For Each m In Application.OpenForms.Cast(Of Form).Where(Function(x) x.GetType().Name = "DialogForm").ToList()
                                   Dim d = m.GetType().GetField("owner", fl).GetValue(m)
                                   CType(GetType(FileDialog).GetField("fileNameComboBox", fl).GetValue(d), ComboBox).Text = fichero
                                   CType(GetType(FileDialog).GetField("openSaveButton", fl).GetValue(d), Button).PerformClick()
                                   n += 1
                               Next
                           End Sub
        t.Start()
        Try
            ' Mensajes runs the click and answers any message box, so both timers tick inside the
            ' same modal loop.
            Return Mensajes(Sub() Pulsar(Informes, texto))
        Finally
            t.Stop()
            ' Set in Finally so the count comes back even when the click throws.
            dialogos = n
        End Try
    End Function

    Private Shared Function Celdas(pg As PivotGridControl) As String
        ' Row by row, every column of each row, joined with ";", so two grids give equal strings
        ' only with the same values in the same places.
        Return String.Join(";", From r In Enumerable.Range(0, pg.Cells.RowCount), c In Enumerable.Range(0, pg.Cells.ColumnCount)
                                Select Convert.ToString(pg.Cells.GetCellInfo(c, r).Value))
    End Function

    ''' <summary>The values of a row's cells that are no total (the order of the grid).</summary>
    Private Shared Function Valores(pg As PivotGridControl, fila As Integer) As List(Of Double)
        ' Total columns are skipped; with Regist. and Total APB the values alternate per month:
        ' Nov Regist., Nov APB, Dec Regist., Dec APB and so on.
        Return Enumerable.Range(0, pg.Cells.ColumnCount).Select(Function(c) pg.Cells.GetCellInfo(c, fila)).
            Where(Function(i) i.ColumnValueType = PivotGridValueType.Value).Select(Function(i) CDbl(i.Value)).ToList()
    End Function

    ''' <summary>The field's value at each column of cells (one per column item).</summary>
    Private Shared Function Columnas(pg As PivotGridControl, campo As String) As List(Of String)
        ' Each column item spans nd data columns, so every nd-th cell of row 0 gives one item: 30
        ' columns and 2 measures give 15 items, of which the 12 month ones are kept.
        Dim nd = pg.GetFieldsByArea(PivotArea.DataArea).Count
        Return Enumerable.Range(0, pg.Cells.ColumnCount \ nd).Select(Function(c) pg.Cells.GetCellInfo(c * nd, 0)).
            Where(Function(i) i.ColumnValueType = PivotGridValueType.Value).Select(Function(i) Convert.ToString(i.GetFieldValue(pg.Fields(campo))).Trim()).ToList()
    End Function

    ''' <summary>To 6 decimals: the ChartFX charts get the figures as text.</summary>
    Private Shared Function Redondos(xs As IEnumerable(Of Double)) As List(Of Double)
        Return xs.Select(Function(x) Math.Round(x, 6)).ToList()
    End Function

    Private Shared Function Pais(pg As PivotGridControl, fila As Integer) As String
        ' Read from the row's first cell; callers use StartsWith where the value carries a suffix,
        ' as "GB (€)" does.
        Return Convert.ToString(pg.Cells.GetCellInfo(0, fila).GetFieldValue(pg.Fields("pais")))
    End Function

#Region "Pivot operations, saved cubes, options"

    <Fact>
    Public Sub RotateSwapsRowsAndColumnsKeepingTheCells()
        Dim pg = ReportTests.Generar()
        ' Column 28 of row 2 is the Regist. grand total before rotating.
        Dim primera = pg.Cells.GetCellInfo(0, 0).Value, total = pg.Cells.GetCellInfo(28, 2).Value
        Pulsar(Informes, "Rotate")
        Assert.Equal({"strAnio", "strMes"}, pg.GetFieldsByArea(PivotArea.RowArea).Select(Function(x) x.FieldName))
        Assert.Equal({"pais"}, pg.GetFieldsByArea(PivotArea.ColumnArea).Select(Function(x) x.FieldName))
        ' Rotated: 15 rows (12 months, two year totals, grand total) and 6 columns (ES, GB and the
        ' grand total, two measures each), so the grand total moves to (4, 14).
        Assert.Equal(15, pg.Cells.RowCount)
        Assert.Equal(6, pg.Cells.ColumnCount)
        Assert.Equal(primera, pg.Cells.GetCellInfo(0, 0).Value)
        Assert.Equal(total, pg.Cells.GetCellInfo(4, 14).Value)
    End Sub

    <Fact>
    Public Sub CollapseShowsTheYearTotalsAndExpandTheMonths()
        Dim pg = ReportTests.Generar()
        ' Columns 0 to 3 are November and December 2025 for the two measures, so column 4 is
        ' 2025's Regist. total for the first row.
        Dim total2025 = pg.Cells.GetCellInfo(4, 0).Value
        Pulsar(Informes, "Collapse")
        ' Collapsed to 2025, 2026 and the grand total, two measures each: 6 columns, the first
        ' holding 2025's total.
        Assert.Equal(6, pg.Cells.ColumnCount)
        Assert.Equal(total2025, pg.Cells.GetCellInfo(0, 0).Value)
        Pulsar(Informes, "Expand")
        Assert.Equal(30, pg.Cells.ColumnCount)
    End Sub

    <Fact>
    Public Sub SortOrdersBySelectedCellAndRemoveSortUndoesIt()
        Dim pg = ReportTests.Generar()
        ' Total APB of November 2025: GB's is the larger.
        pg.Cells.Selection = New Rectangle(1, 0, 1, 1)
        ' The first press sorts by the selected cell with the largest first, so GB leads; pressing
        ' again on the same cell turns the order round.
        Pulsar(Informes, "Sort rows")
        Assert.StartsWith("GB", Pais(pg, 0))
        Pulsar(Informes, "Sort rows")
        Assert.Equal("ES", Pais(pg, 0))
        ' Regist. of the first row: 2026 has more months than 2025.
        pg.Cells.Selection = New Rectangle(0, 0, 1, 1)
        Pulsar(Informes, "Sort columns")
        Assert.Equal("2026", Columnas(pg, "strAnio")(0))
        Pulsar(Informes, "Remove sort")
        ' Remove sort brings back the order by field value: 2025 first and November as its first
        ' month.
        Assert.Equal("2025", Columnas(pg, "strAnio")(0))
        Assert.Equal("11.November", Columnas(pg, "strMes")(0))
    End Sub

    <Fact>
    Public Sub ADarkThemeGivesTheNextReportTabAGrayBackground()
        ReportTests.Generar()
        Assert.Equal(Color.White, Informes.XtraTab.BackColor)
        Pulsar(Informes, "Office 2010 Black")
        Try
            ' The background is set when a report tab is made, so Generate is pressed again after
            ' changing the theme; Finally puts the default style back for other tests.
            Pulsar(Ventana(), "Generate")
            Assert.Equal(Color.LightGray, Informes.XtraTab.BackColor)
        Finally
            Pulsar(Informes, "DevExpress Style")
        End Try
    End Sub

    <Fact>
    Public Sub TotalsButtonHidesAndShowsEveryTotal()
        Dim pg = ReportTests.Generar()
        Pulsar(Informes, "Totals")
        ' Without totals: the two country rows and 24 value columns (12 months by 2 measures); the
        ' second press brings back 3 rows and 30 columns.
        Assert.Equal(2, pg.Cells.RowCount)
        Assert.Equal(24, pg.Cells.ColumnCount)
        Pulsar(Informes, "Totals")
        Assert.Equal(3, pg.Cells.RowCount)
        Assert.Equal(30, pg.Cells.ColumnCount)
    End Sub

    <Fact>
    Public Sub SavedCubeReopensInANewTabWithTheSameCells()
        Dim pg = ReportTests.Generar()
        ' Sorted by November 2025's Regist.: ES first, where a descending sort by name alone puts GB.
        pg.Cells.Selection = New Rectangle(0, 0, 1, 1)
        Pulsar(Informes, "Sort rows")
        Dim f = Fichero("cube.pelravelCube")
        ' Empty means no message box came up; the file dialog itself is answered by ConFichero.
        Assert.Empty(ConFichero("Save", f))
        Dim tabs = Informes.XtraTab.TabPages.Count
        Assert.Empty(ConFichero("Open", f))
        Assert.Equal(tabs + 1, Informes.XtraTab.TabPages.Count)
        ' The new tab is titled with the file name without its extension.
        Assert.Equal(Path.GetFileNameWithoutExtension(f), DevTab.Text)
        Dim otro = CType(DevTab.Controls(0), PivotGridControl)
        Assert.NotSame(pg, otro)
        Assert.Equal(Celdas(pg), Celdas(otro))
        Assert.Equal("ES", Pais(otro, 0))
        ' The tab's tooltip carries the selection the cube was made from.
        Assert.Contains("Countries: ES, GB", DevTab.ToolTipText)
        ' A percent measure comes back with the bar that Generate gave it.
        Dim pc = ReportTests.Generar("Total APB%"), g = Fichero("percent.pelravelCube"), csv = Fichero("cells.csv")
        Assert.Empty(ConFichero("Save", g))
        Assert.Empty(ConFichero("Open", g))
        Dim abierto = CType(DevTab.Controls(0), PivotGridControl)
        Assert.NotNull(abierto.GetFieldsByArea(PivotArea.DataArea).Single().FieldEdit)
        ' Both grids are exported in turn to the same csv path; identical text means the opened
        ' cube shows the percent cells as Generate did.
        pc.ExportToCsv(csv)
        Dim textos = File.ReadAllText(csv)
        abierto.ExportToCsv(csv)
        Assert.Equal(textos, File.ReadAllText(csv))
    End Sub

    <Fact>
    Public Sub TopNShowsTheLargestMonthsOfEachYearUntilShowAll()
        Dim pg = ReportTests.Generar()
        Pulsar(Informes, "Top N values")
        Dim t = AnalyzingPromotions.My.MyProject.Forms.frmTopN_Totals
        Try
            t.cmbCampo.SelectedItem = "Month"
            t.cmbMedida.SelectedItem = "Regist."
            t.spinN.Value = 2
            t.btnAplicar.PerformClick()
            ' The top 2 months by Regist. within each year: 2025 has only November and December so
            ' both stay, and each year's months come largest first.
            Assert.Equal({"12.December", "11.November", "05.May", "10.October"}, Columnas(pg, "strMes"))
            t.btnTodos.PerformClick()
            ' Show all brings back all 12 months.
            Assert.Equal(12, Columnas(pg, "strMes").Count)
        Finally
            ' The Top N window is a default instance, so it is closed even when a check fails.
            t.Close()
        End Try
    End Sub

    <Fact>
    Public Sub ExportOptionsAreSavedAndReadBackAtStart()
        ReportTests.Generar()
        Dim nombres = UserInfo.ExportNombreColumnas, info = UserInfo.ExportInformacionCubo
        Dim valor = Function(tipo As String) Consulta("SELECT valor FROM usrOpciones WHERE iduser='" & UserInfo.IdUser & "' AND tipo='" & tipo & "'")
        ' With its row deleted, the column names option must be inserted again by the click, not
        ' just updated.
        WebDs.MyReader("DELETE FROM usrOpciones WHERE iduser='" & UserInfo.IdUser & "' AND tipo='EXPORTNOMBRECOLUMNAS'", False, "", "Table")
        Try
            Pulsar(Informes, "Export column names")
            Pulsar(Informes, "Export cube information")
            ' Each press flips its option and stores the new value as "YES" or "NO".
            Assert.Equal({If(nombres, "NO", "YES")}, valor("EXPORTNOMBRECOLUMNAS"))
            Assert.Equal({If(info, "NO", "YES")}, valor("EXPORTINFORMACIONCUBO"))
            ' The old values are put back in memory before CargarUsuario, so flipped values after
            ' it can only come from the stored rows.
            UserInfo.ExportNombreColumnas = nombres
            UserInfo.ExportInformacionCubo = info
            CargarUsuario(UserInfo.IdUser)
            Assert.Equal(Not nombres, UserInfo.ExportNombreColumnas)
            Assert.Equal(Not info, UserInfo.ExportInformacionCubo)
        Finally
            ' Setting the checkboxes back stores the original values again, which the last check
            ' shows for the column names option.
            Informes.chkNombreColumnas.Checked = nombres
            Informes.chkExportInformacionCubo.Checked = info
        End Try
        Assert.Equal({If(nombres, "YES", "NO")}, valor("EXPORTNOMBRECOLUMNAS"))
    End Sub

    <Fact>
    Public Sub HelpTabAndEmptyGridLeaveTheButtonsHarmless()
        Dim pg = ReportTests.Generar()
        Dim informe = DevTab
        Dim ayuda As New DevExpress.XtraTab.XtraTabPage With {.Text = "Help"}
        Informes.XtraTab.TabPages.Add(ayuda)
        Try
            ' With a tab holding no grid, each button must show no message box and open no file
            ' dialog.
            For Each b In {"Save", "Print", "Rotate", "Collapse", "Sort rows", "Totals", "Xlsx", "Xlsx unformatted", "Bars"}
                Dim dialogos As Integer
                Assert.Empty(ConFichero(b, Fichero("help.x"), dialogos))
                Assert.Equal(0, dialogos)
            Next
        Finally
            Informes.XtraTab.TabPages.Remove(ayuda)
        End Try
        ' The report tab is selected again before the grid checks.
        Informes.XtraTab.SelectedTabPage = informe
        ' Every country filtered out and no totals: no cell is left.
        pg.Fields("pais").FilterValues.SetValues({}, PivotFilterType.Included)
        ' Totals were on after Generate, so this press turns them off and the filtered grid is
        ' left with no cell.
        Pulsar(Informes, "Totals")
        Assert.Equal(0, pg.Cells.RowCount)
        ' Sorting a grid with no cell shows no message box.
        Assert.Empty(Mensajes(Sub()
                                  Pulsar(Informes, "Sort rows")
                                  Pulsar(Informes, "Sort columns")
                              End Sub))
        Assert.Null(ChartFxDev.GetGridTable(pg))
        Pulsar(Informes, "Clear filters")
        ' Clear filters brings back the two country rows; totals are still hidden.
        Assert.Equal(2, pg.Cells.RowCount)
    End Sub

#End Region

#Region "Exports and mail"

    ''' <summary>The texts and numbers of a workbook's first sheet, read with ClosedXML (xlsx) or NPOI (xls).</summary>
    Private Shared Function Hoja(fichero As String) As List(Of Object)
        Dim res As New List(Of Object)
        ' A ".xlsx" name does not end in ".xls", so it takes the ClosedXML branch.
        If fichero.EndsWith(".xls") Then
            Using s = File.OpenRead(fichero)
                For Each r As NPOI.SS.UserModel.IRow In New NPOI.HSSF.UserModel.HSSFWorkbook(s).GetSheetAt(0)
                    ' Numeric cells come back as Double and the rest as String, so tests can look
                    ' for numbers such as 538.0 and for texts alike.
                    res.AddRange(r.Cells.Select(Function(c) If(c.CellType = NPOI.SS.UserModel.CellType.Numeric, CObj(c.NumericCellValue), c.StringCellValue)))
                Next
            End Using
        Else
            Using wb As New ClosedXML.Excel.XLWorkbook(fichero)
                res.AddRange(wb.Worksheet(1).CellsUsed().Select(Function(c) If(c.DataType = ClosedXML.Excel.XLDataType.Number, CObj(c.GetDouble()), c.GetString())))
            End Using
        End If
        Return res
    End Function

    <Fact>
    Public Sub XlsxExportHoldsThePivotWithColumnNamesAndCubeInformation()
        ReportTests.Generar()
        Informes.chkNombreColumnas.Checked = True
        Informes.chkExportInformacionCubo.Checked = True
        Dim f = Fichero("report.xlsx")
        ConFichero("Xlsx", f)
        Dim celdas = Hoja(f)
        ' The numbers are looked for as Doubles, so they must be written as numeric cells to be
        ' found.
        For Each v In {"Country", "Year", "Month", "Regist.", "Total APB", "ES", "GB (€)", "Grand Total", "11.November", 538.0, 11265.0}
            Assert.Contains(v, celdas)
        Next
        ' The cube information includes a period line for November 2025 to October 2026.
        Assert.Contains(celdas, Function(c) c.ToString().StartsWith("Period: November 2025 - October 2026"))
    End Sub

    <Fact>
    Public Sub XlsExportLeavesOutColumnNamesAndCubeInformationWhenUnticked()
        ReportTests.Generar()
        ' The options are saved first and put back in Finally, since unticking them changes the
        ' user's stored options.
        Dim nombres = UserInfo.ExportNombreColumnas, info = UserInfo.ExportInformacionCubo
        Informes.chkNombreColumnas.Checked = False
        Informes.chkExportInformacionCubo.Checked = False
        Try
            Dim f = Fichero("report.xls")
            ConFichero("Xls", f)
            Dim celdas = Hoja(f)
            For Each v In {"Country", "ES", "GB (€)", "Grand Total", "11.November", 538.0, 11265.0}
                Assert.Contains(v, celdas)
            Next
            Assert.DoesNotContain("Year", celdas)
            Assert.DoesNotContain(celdas, Function(c) c.ToString().StartsWith("Period:"))
        Finally
            Informes.chkNombreColumnas.Checked = nombres
            Informes.chkExportInformacionCubo.Checked = info
        End Try
    End Sub

    <Theory>
    <InlineData("Csv", ".csv")>
    <InlineData("Txt", ".txt")>
    <InlineData("Html", ".html")>
    <InlineData("Mht", ".mht")>
    <InlineData("Rtf", ".rtf")>
    Public Sub TextExportHoldsTheHeadersAndFigures(boton As String, extension As String)
        ReportTests.Generar()
        Dim f = Fichero("report" & extension)
        ConFichero(boton, f)
        Dim texto = File.ReadAllText(f)
        ' Text formats write figures with thousands separators, as in "5,308".
        For Each s In {"Country", "Regist.", "Total APB", "ES", "Grand Total", "11.November", "5,308", "11,265"}
            Assert.Contains(s, texto)
        Next
    End Sub

    <Fact>
    Public Sub PdfExportIsAPdfOfThePivot()
        ReportTests.Generar()
        Dim f = Fichero("report.pdf")
        ConFichero("Pdf", f)
        Dim bytes = File.ReadAllBytes(f)
        ' Every PDF starts with the bytes "%PDF"; the length check keeps an almost empty file from
        ' passing.
        Assert.Equal("%PDF", Text.Encoding.ASCII.GetString(bytes, 0, 4))
        Assert.True(bytes.Length > 5000, bytes.Length.ToString())
    End Sub

    <Fact>
    Public Sub UnformattedXlsxHoldsThePlainTableWithoutTotals()
        ReportTests.Generar()
        Dim f = Fichero("plain.xlsx")
        ConFichero("Xlsx unformatted", f)
        Using wb As New ClosedXML.Excel.XLWorkbook(f)
            Dim ws = wb.Worksheet("Data")
            Assert.Equal("Country", ws.Cell(1, 1).GetString())
            ' Each header of a value column joins year, month and measure with " | ".
            Assert.EndsWith("2025 | 11.November | Regist.", ws.Cell(1, 2).GetString())
            ' 25 used columns: the country column and 24 value columns, no total columns.
            Assert.Equal(25, ws.Row(1).LastCellUsed().Address.ColumnNumber)
            ' Row 4 has an empty first cell, so only ES and GB are listed as countries.
            Assert.Equal({"ES", "GB (€)", ""}, {ws.Cell(2, 1).GetString(), ws.Cell(3, 1).GetString(), ws.Cell(4, 1).GetString()})
            Assert.Equal(538, ws.Cell(2, 2).GetDouble())
        End Using
    End Sub

    <Fact>
    Public Sub SheetPerFilterValueNeedsExactlyOneFilterField()
        Dim pg = ReportTests.Generar()
        Const boton = "Xlsx, one sheet per filter value"
        Dim f = Fichero("sheets.xlsx"), dialogos As Integer
        ' With no field in the filter area the export is refused with this message.
        Assert.Equal({"Tiene que haber una dimensión en filtros."}, ConFichero(boton, f, dialogos))
        pg.Fields("pais").Area = PivotArea.FilterArea
        pg.Fields("strAnio").Area = PivotArea.FilterArea
        Assert.Equal({"Tiene que haber una sóla dimensión en filtros."}, ConFichero(boton, f, dialogos))
        ' Refused exports open no file dialog.
        Assert.Equal(0, dialogos)
        pg.Fields("strAnio").Area = PivotArea.ColumnArea
        ' Only pais is in the filter area now, so there is one sheet per country besides
        ' "General".
        Dim antes = Celdas(pg)
        ConFichero(boton, f)
        Using wb As New ClosedXML.Excel.XLWorkbook(f)
            Assert.Equal({"General", "ES", "GB (€)"}, wb.Worksheets.Select(Function(w) w.Name))
            Dim numeros = Function(h As String) wb.Worksheet(h).CellsUsed().Where(Function(c) c.DataType = ClosedXML.Excel.XLDataType.Number).Select(Function(c) c.GetDouble()).ToList()
            ' 850 equals 538 + 312; its absence on the ES sheet shows each country sheet is
            ' filtered to that country.
            Assert.Contains(850.0, numeros("General"))
            Assert.Contains(538.0, numeros("ES"))
            Assert.DoesNotContain(850.0, numeros("ES"))
            Assert.Contains(312.0, numeros("GB (€)"))
        End Using
        ' Exporting sheet by sheet leaves the grid's cells as they were.
        Assert.Equal(antes, Celdas(pg))
    End Sub

    <Fact>
    Public Sub MailOfExcelWritesTheMessageWithTheWorkbookAttached()
        ReportTests.Generar()
        Dim f = Fichero("mail.xlsx")
        Assert.Empty(ConFichero("Excel", f))
        ' The message file is the one in the outbox that names this workbook.
        Dim eml = Directory.GetFiles(MSMAPI.MAPIMessages.OutboxFolder, "*.eml").Single(Function(x) File.ReadAllText(x).Contains(Path.GetFileName(f)))
        ' Line breaks are removed so the base64 body, split over lines in the message, matches the
        ' file's encoding written on one line.
        Dim texto = File.ReadAllText(eml).Replace(vbCrLf, "")
        File.Delete(eml)
        Assert.Contains("Subject: 360 Report", texto)
        Assert.Contains("filename=""" & Path.GetFileName(f) & """", texto)
        Assert.Contains(Convert.ToBase64String(File.ReadAllBytes(f)), texto)
        ' A mail client that cannot take the message: the user is told.
        Dim outbox = MSMAPI.MAPIMessages.OutboxFolder, aparte = outbox & ".trb"
        ' The outbox directory is moved aside and a file with its name put in its place, so
        ' writing the message fails; Finally restores the directory.
        Directory.Move(outbox, aparte)
        File.WriteAllText(outbox, "")
        Try
            ' The failure is told to the user in a single message box.
            Assert.Single(ConFichero("Excel", Fichero("mail.xlsx")))
        Finally
            File.Delete(outbox)
            Directory.Move(aparte, outbox)
        End Try
    End Sub

    <Fact>
    Public Sub AnErrorInAnEventOfTheWindowIsShown()
        ReportTests.Generar()
        ' What WinForms does with an exception that a window's event handler throws.
        Assert.Equal({"trb error"}, Mensajes(Sub() Application.OnThreadException(New InvalidOperationException("trb error"))))
    End Sub

#End Region

#Region "Charts"

    <Fact>
    Public Sub ChartShowsThePivotCellsAsSeriesOfRowsOrColumns()
        Dim pg = ReportTests.Generar()
        Dim inf = Informes
        Pulsar(inf, "Chart")
        Try
            Assert.True(inf.GrpChart.Visible)
            ' By default each pivot row is one series, with the row's value cells as points.
            Assert.Equal({"ES", "GB (€)"}, inf.ChartDev.Series.Select(Function(s) s.Name))
            For r = 0 To 1
                Assert.Equal(Valores(pg, r), inf.ChartDev.Series(r).Points.Select(Function(p) p.Values(0)))
            Next
            inf.ChkSeries.Checked = True
            ' Series by column: 24 series, one per month and measure, series 1 being November's
            ' Total APB for ES and GB.
            Assert.Equal(24, inf.ChartDev.Series.Count)
            Assert.Equal({Valores(pg, 0)(1), Valores(pg, 1)(1)}, inf.ChartDev.Series(1).Points.Select(Function(p) p.Values(0)))
            inf.chkMedMovil.Checked = True
            inf.CmbChart.SelectedItem = "Lines"
            Dim vista = TryCast(inf.ChartDev.Series(0).View, DevExpress.XtraCharts.LineSeriesView)
            Assert.NotNull(vista)
            ' The moving average adds one indicator to the line view.
            Assert.Single(vista.Indicators)
            Assert.Empty(Mensajes(Sub() inf.CmbChart.SelectedItem = "Pie"))
        Finally
            ' The options are put back and Chart pressed again, which hides the chart group for
            ' the other tests.
            inf.chkMedMovil.Checked = False
            inf.ChkSeries.Checked = False
            inf.CmbChart.SelectedItem = "Bars"
            Pulsar(inf, "Chart")
        End Try
        Assert.False(inf.GrpChart.Visible)
    End Sub

    Private Shared Function UltimoGrafico() As Chart
        Dim tabs = AnalyzingPromotions.My.MyProject.Forms.frmChartfx.XtraTab.TabPages
        ' The newest chart is on the last tab of the chart window.
        Return CType(tabs(tabs.Count - 1).Controls(0), Chart)
    End Function

    <Fact>
    Public Sub BarChartHasOneSeriesPerRowWithTheColumnValues()
        Dim pg = ReportTests.Generar()
        ' Hiding Total APB leaves one measure, so one pane with one series per row.
        pg.Fields("Total APB").Visible = False
        Pulsar(Informes, "Bars")
        Dim c = UltimoGrafico()
        Assert.Equal(2, c.Data.Series)
        Assert.Equal(1, c.Panes.Count)
        Assert.Equal({"ES", "GB (€)"}, {c.Series(0).Text, c.Series(1).Text})
        For r = 0 To 1
            Assert.Equal(Redondos(Valores(pg, r)), Redondos(Enumerable.Range(0, c.Data.Points).Select(Function(p) c.Data(r, p))))
        Next
        ' The first X label is the first month of the report.
        Assert.Contains("11.November", c.AxisX.Labels(0))
    End Sub

    <Fact>
    Public Sub BarChartOfTwoMeasuresDrawsTheSecondInASecondPane()
        Dim pg = ReportTests.Generar()
        Pulsar(Informes, "Bars")
        Dim c = UltimoGrafico()
        ' Two measures give four series: ES and GB Regist. (0, 1), then ES and GB Total APB (2,
        ' 3), the last two in the second pane.
        Assert.Equal(4, c.Data.Series)
        Assert.Equal(12, c.Data.Points)
        Assert.Equal({"Regist.", "Total APB"}, {c.Panes(0).Title.Text, c.Panes(1).Title.Text})
        Assert.Same(c.Panes(1), c.Series(3).Pane)
        Dim v = Valores(pg, 1)
        ' GB's row alternates the measures, so v(2p) is month p's Regist. and v(2p + 1) its Total
        ' APB.
        Assert.Equal(Redondos(Enumerable.Range(0, 12).Select(Function(p) v(2 * p))), Redondos(Enumerable.Range(0, 12).Select(Function(p) c.Data(1, p))))
        Assert.Equal(Redondos(Enumerable.Range(0, 12).Select(Function(p) v(2 * p + 1))), Redondos(Enumerable.Range(0, 12).Select(Function(p) c.Data(3, p))))
    End Sub

    <Fact>
    Public Sub BubblesNeedTwoMeasures()
        Dim pg = ReportTests.Generar()
        Pulsar(Informes, "By area difference.")
        Dim tabs = AnalyzingPromotions.My.MyProject.Forms.frmChartfx.XtraTab.TabPages.Count
        Dim c = UltimoGrafico()
        Assert.Equal(Gallery.Bubble, c.Gallery)
        ' The first bubble's value is ES's November Total APB, the second value cell of row 0.
        Assert.Equal(Valores(pg, 0)(1), c.Data(0, 0), 6)
        pg.Fields("Total APB").Visible = False
        ' With one measure the bubble chart is refused with a message and no new chart tab is
        ' added.
        Dim m = Mensajes(Sub() Pulsar(Informes, "By area difference."))
        Assert.StartsWith("Para dibujar un gráfico de burbujas se necesitan dos medidas", Assert.Single(m))
        Assert.Equal(tabs, AnalyzingPromotions.My.MyProject.Forms.frmChartfx.XtraTab.TabPages.Count)
    End Sub

    <Fact>
    Public Sub BubblesPairEachRowsTotalApbWithItsRegistAsSize()
        Dim pg = ReportTests.Generar()
        ' The Regist. value is turned into a bubble size: as a radius, as an area 4πr² or as a
        ' volume (4/3)πr³; under the area rule a Regist. of 4π gives size 1.
        Dim tamaños As New Dictionary(Of String, Func(Of Double, Double)) From {
            {"By radio difference.", Function(x) x}, {"By area difference.", Function(x) Math.Sqrt(x / (4 * Math.PI))},
            {"By volume difference.", Function(x) Math.Pow(x / (4 / 3 * Math.PI), 1 / 3)}}
        For Each t In tamaños
            Pulsar(Informes, t.Key)
            Dim c = UltimoGrafico()
            Assert.Equal(4, c.Data.Series)
            For r = 0 To 1
                ' A row's value cells alternate Regist. and Total APB, one pair per month.
                Dim v = Valores(pg, r)
                Assert.Equal(v.Count \ 2, c.Data.Points)
                ' Series 2r holds row r's Total APB and series 2r + 1 its Regist. turned into a
                ' size.
                Assert.Equal(Redondos(Enumerable.Range(0, v.Count \ 2).Select(Function(p) v(2 * p + 1))), Redondos(Enumerable.Range(0, c.Data.Points).Select(Function(p) c.Data(2 * r, p))))
                Assert.Equal(Redondos(Enumerable.Range(0, v.Count \ 2).Select(Function(p) t.Value(v(2 * p)))), Redondos(Enumerable.Range(0, c.Data.Points).Select(Function(p) c.Data(2 * r + 1, p))))
            Next
        Next
    End Sub

    <Fact>
    Public Sub GridTableKeepsTheValueCellsOfTheFirstTwoMeasures()
        ReportTests.Generar()
        ' A third measure is added and Generate pressed again, so the grid holds three measures.
        Ventana().IC.MoverMedida("Total Brand")
        Pulsar(Ventana(), "Generate")
        Dim pg = CType(DevTab.Controls(0), PivotGridControl)
        Dim t = ChartFxDev.GetGridTable(pg)
        ' Totals, the grand total row and the third measure are left out.
        Assert.Equal({"ES", "GB (€)"}, t.Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString()))
        ' A label column plus 12 months by 2 measures; the third measure is dropped.
        Assert.Equal(1 + 24, t.Columns.Count)
        ' The grid has three cells per month and the table two, so grid column 1 (November Total
        ' APB) is table column 2, and grid column 3 (December Regist.) is table column 3.
        Assert.Equal(CDbl(pg.Cells.GetCellInfo(1, 0).Value), CDbl(t.Rows(0)(2)), 6)
        Assert.Equal(CDbl(pg.Cells.GetCellInfo(3, 1).Value), CDbl(t.Rows(1)(3)), 6)
        ' One row (no row field): the grand total row is kept.
        pg.Fields("pais").Area = PivotArea.FilterArea
        t = ChartFxDev.GetGridTable(pg)
        ' With pais moved to the filters the only row is the grand total, kept, and there is no
        ' label column.
        Assert.Equal(1, t.Rows.Count)
        Assert.Equal(CDbl(pg.Cells.GetCellInfo(0, 0).Value), CDbl(t.Rows(0)(0)), 6)
        ' No column field: one column per measure, the first two.
        pg.Fields("pais").Area = PivotArea.RowArea
        pg.Fields("strAnio").Area = PivotArea.FilterArea
        pg.Fields("strMes").Area = PivotArea.FilterArea
        t = ChartFxDev.GetGridTable(pg)
        Assert.Equal({"Country", "Regist.", "Total APB"}, t.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName))
        ' Grid column 1 of row 1 is GB's Total APB, table column 2 of GB's row.
        Assert.Equal(CDbl(pg.Cells.GetCellInfo(1, 1).Value), CDbl(t.Rows(1)(2)), 6)
    End Sub

#End Region

End Class
