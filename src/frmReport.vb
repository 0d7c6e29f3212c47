' Builds the versions comparison form and exports it to Excel. MostrarVersiones runs one batched
' query for the chosen versions' promotion averages, the user's access rights and the type
' captions. It loads one DatosVersion panel per version, and it hides the margin and
' mystery-shopping types the user may not see. BarBtnExportar_ItemClick then reads which headers
' are visible to hand out a worksheet row to each type. The row numbers go into the fila...
' fields, which PintarControl reads to write each panel into its own column. MostrarVersiones must
' therefore have set visibility before an export runs.
Imports DevExpress.XtraPivotGrid
Imports ChartFX.WinForms
Imports System.Data.SQLite
Imports System.Drawing.Printing
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports System.Globalization
Imports System.Threading.Thread
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraSpreadsheet
Imports TabStrip

Partial Public Class frmReport
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub BarBtnExportar_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BarBtnExportar.ItemClick
        Dim rutaLibro = ""
        ' The caller's culture is saved here so that the Excel calls can run under en-US; both the
        ' Catch and the Finally put it back.
        Dim cultureAct As CultureInfo = CurrentThread.CurrentCulture
        CurrentThread.CurrentCulture = New CultureInfo("en-US")
        ' Every row is reset to 0 first, so a type whose header was hidden since the last export
        ' is skipped by PintarControl rather than written at a stale row.
        filaMARFIX = 0
        filaMARVAR = 0
        filaMSDSC = 0
        filaMSBEST = 0
        filaDSC = 0
        filaSTOCK = 0
        filaAFSAL = 0
        filaEXTRA = 0
        filaGOVMT = 0
        filaINS = 0
        filaOFFER = 0
        filaPRICE = 0
        filaTEST = 0
        filaFINAN = 0
        filaLEAS = 0
        filaTRADN = 0
        filaSCRAP = 0
        filaDEMO = 0
        filaRGALL = 0
        filaBONUS = 0
        filaNOPRO = 0
        filaSUMA = 0
        Dim xlApp As Microsoft.Office.Interop.Excel.Application = Nothing
        Dim xlBook As Microsoft.Office.Interop.Excel.Workbook = Nothing
        Try
            Cursor.Current = Cursors.WaitCursor

            ' Category rows start at 4 because PintarControl fills rows 1 to 3 with brand and
            ' model, version and price.
            Dim fila As Integer = 4
            If grpTitMarfix.Visible = True Then
                filaMARFIX = fila
                fila = fila + 1
            End If
            If grpTitMarvar.Visible = True Then
                filaMARVAR = fila
                fila = fila + 1
            End If
            If grpTitMsdsc.Visible = True Then
                filaMSDSC = fila
                fila = fila + 1
            End If
            If grpTitMsbest.Visible = True Then
                filaMSBEST = fila
                fila = fila + 1
            End If
            If grpTitDsc.Visible = True Then
                filaDSC = fila
                fila = fila + 1
            End If
            If grpTitStock.Visible = True Then
                filaSTOCK = fila
                fila = fila + 1
            End If
            If grpTitAfsal.Visible = True Then
                filaAFSAL = fila
                fila = fila + 1
            End If
            If grpTitExtra.Visible = True Then
                filaEXTRA = fila
                fila = fila + 1
            End If
            If grpTitGovmt.Visible = True Then
                filaGOVMT = fila
                fila = fila + 1
            End If
            If grpTitIns.Visible = True Then
                filaINS = fila
                fila = fila + 1
            End If
            If grpTitOffer.Visible = True Then
                filaOFFER = fila
                fila = fila + 1
            End If
            If grpTitPrice.Visible = True Then
                filaPRICE = fila
                fila = fila + 1
            End If
            If grpTitTest.Visible = True Then
                filaTEST = fila
                fila = fila + 1
            End If
            If grpTitFinan.Visible = True Then
                filaFINAN = fila
                fila = fila + 1
            End If
            If grpTitLeas.Visible = True Then
                filaLEAS = fila
                fila = fila + 1
            End If
            If grpTitTradn.Visible = True Then
                filaTRADN = fila
                fila = fila + 1
            End If
            If grpTitScrap.Visible = True Then
                filaSCRAP = fila
                fila = fila + 1
            End If
            If grpTitDemo.Visible = True Then
                filaDEMO = fila
                fila = fila + 1
            End If
            If grpTitRgall.Visible = True Then
                filaRGALL = fila
                fila = fila + 1
            End If
            If grpTitBonus.Visible = True Then
                filaBONUS = fila
                fila = fila + 1
            End If
            If grpTitNopro.Visible = True Then
                filaNOPRO = fila
                fila = fila + 1
            End If
            ' One row (fila) is skipped before the sum, and it becomes the thin spacer. With the
            ' 17 always-shown types only, they take rows 4 to 20, row 21 is the spacer and the sum
            ' lands in row 22.
            filaSUMA = fila + 1
            ' A new Excel instance is created by late binding, and alerts are switched off so no
            ' prompt interrupts the automation.
            xlApp = CreateObject("Excel.Application")
            xlBook = xlApp.Workbooks.Add
            xlApp.DisplayAlerts = False
            ' Declared as Object, so every cells/Range/Rows call on the sheet is resolved at run
            ' time.
            Dim xlSheet As Object
            xlSheet = xlBook.Sheets(1)
            xlSheet.Columns("A:A").ColumnWidth = 4
            If grpTitMarfix.Visible = True Then
                xlSheet.cells(filaMARFIX, 2) = "MARFIX"
            End If
            If grpTitMarvar.Visible = True Then
                xlSheet.cells(filaMARVAR, 2) = "MARVAR"
            End If
            If grpTitMsdsc.Visible = True Then
                xlSheet.cells(filaMSDSC, 2) = "MSDSC"
            End If
            If grpTitMsbest.Visible = True Then
                xlSheet.cells(filaMSBEST, 2) = "MSBEST"
            End If
            If grpTitDsc.Visible = True Then xlSheet.cells(filaDSC, 2) = "DSC"
            If grpTitStock.Visible = True Then xlSheet.cells(filaSTOCK, 2) = "STOCK"
            If grpTitAfsal.Visible = True Then xlSheet.cells(filaAFSAL, 2) = "AFSAL"
            If grpTitExtra.Visible = True Then xlSheet.cells(filaEXTRA, 2) = "EXTRA"
            If grpTitGovmt.Visible = True Then xlSheet.cells(filaGOVMT, 2) = "GOVMT"
            If grpTitIns.Visible = True Then xlSheet.cells(filaINS, 2) = "INS"
            If grpTitOffer.Visible = True Then xlSheet.cells(filaOFFER, 2) = "OFFER"
            If grpTitPrice.Visible = True Then xlSheet.cells(filaPRICE, 2) = "PRICE"
            If grpTitTest.Visible = True Then xlSheet.cells(filaTEST, 2) = "TEST"
            If grpTitFinan.Visible = True Then xlSheet.cells(filaFINAN, 2) = "FINAN"
            If grpTitLeas.Visible = True Then xlSheet.cells(filaLEAS, 2) = "LEAS"
            If grpTitTradn.Visible = True Then xlSheet.cells(filaTRADN, 2) = "TRADN"
            If grpTitScrap.Visible = True Then xlSheet.cells(filaSCRAP, 2) = "SCRAP"
            If grpTitDemo.Visible = True Then xlSheet.cells(filaDEMO, 2) = "DEMO"
            If grpTitRgall.Visible = True Then xlSheet.cells(filaRGALL, 2) = "RGALL"
            If grpTitBonus.Visible = True Then xlSheet.cells(filaBONUS, 2) = "BONUS"
            If grpTitNopro.Visible = True Then xlSheet.cells(filaNOPRO, 2) = "NOPRO"
            ' Formats the label block in column B, from row 4 down to the last shown category,
            ' the row before the spacer (filaSUMA - 1).
            With xlSheet.Range(xlSheet.cells(4, 2), xlSheet.cells(filaSUMA - 2, 2))
                .HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignCenter
                .VerticalAlignment = Microsoft.Office.Interop.Excel.XlVAlign.xlVAlignBottom
                .WrapText = False
                .Orientation = 0
                .AddIndent = False
                .IndentLevel = 0
                .ShrinkToFit = False
                .ReadingOrder = Microsoft.Office.Interop.Excel.Constants.xlContext
                .MergeCells = False
            End With
            ' The label block loses any diagonal lines, then gets thin continuous edges plus
            ' inside lines, so each label sits in its own boxed cell.
            With xlSheet.Range(xlSheet.cells(4, 2), xlSheet.cells(filaSUMA - 2, 2)).Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlDiagonalDown)
                .LineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlLineStyleNone
            End With
            With xlSheet.Range(xlSheet.cells(4, 2), xlSheet.cells(filaSUMA - 2, 2)).Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlDiagonalUp)
                .LineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlLineStyleNone
            End With
            With xlSheet.Range(xlSheet.cells(4, 2), xlSheet.cells(filaSUMA - 2, 2)).Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeLeft)
                .LineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlContinuous
                .ColorIndex = 0
                .TintAndShade = 0
                .Weight = Microsoft.Office.Interop.Excel.XlBorderWeight.xlThin
            End With
            With xlSheet.Range(xlSheet.cells(4, 2), xlSheet.cells(filaSUMA - 2, 2)).Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeTop)
                .LineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlContinuous
                .ColorIndex = 0
                .TintAndShade = 0
                .Weight = Microsoft.Office.Interop.Excel.XlBorderWeight.xlThin
            End With
            With xlSheet.Range(xlSheet.cells(4, 2), xlSheet.cells(filaSUMA - 2, 2)).Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeBottom)
                .LineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlContinuous
                .ColorIndex = 0
                .TintAndShade = 0
                .Weight = Microsoft.Office.Interop.Excel.XlBorderWeight.xlThin
            End With
            With xlSheet.Range(xlSheet.cells(4, 2), xlSheet.cells(filaSUMA - 2, 2)).Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeRight)
                .LineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlContinuous
                .ColorIndex = 0
                .TintAndShade = 0
                .Weight = Microsoft.Office.Interop.Excel.XlBorderWeight.xlThin
            End With
            With xlSheet.Range(xlSheet.cells(4, 2), xlSheet.cells(filaSUMA - 2, 2)).Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlInsideVertical)
                .LineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlContinuous
                .ColorIndex = 0
                .TintAndShade = 0
                .Weight = Microsoft.Office.Interop.Excel.XlBorderWeight.xlThin
            End With
            With xlSheet.Range(xlSheet.cells(4, 2), xlSheet.cells(filaSUMA - 2, 2)).Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlInsideHorizontal)
                .LineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlContinuous
                .ColorIndex = 0
                .TintAndShade = 0
                .Weight = Microsoft.Office.Interop.Excel.XlBorderWeight.xlThin
            End With
            ' A solid fill using the theme colour darkened by about 15% sets the label column
            ' apart from the value columns.
            With xlSheet.Range(xlSheet.cells(4, 2), xlSheet.cells(filaSUMA - 2, 2)).Interior
                .Pattern = Microsoft.Office.Interop.Excel.XlPattern.xlPatternSolid
                .PatternColorIndex = Microsoft.Office.Interop.Excel.XlPattern.xlPatternAutomatic
                .ThemeColor = Microsoft.Office.Interop.Excel.XlThemeColor.xlThemeColorDark1
                .TintAndShade = -0.149998474074526
                .PatternTintAndShade = 0
            End With
            ' Panel DVn goes to column n + 2, so DV1 is column C. Only DV1 up to the version count
            ' are visible, so the value columns run without gaps, for example C, D and E for three
            ' versions.
            Dim k As Integer = 3
            If DV1.Visible = True Then
                PintarControl(xlBook, DV1, k)
            End If
            If DV2.Visible = True Then
                k = 4
                PintarControl(xlBook, DV2, k)
            End If
            If DV3.Visible = True Then
                k = 5
                PintarControl(xlBook, DV3, k)
            End If
            If DV4.Visible = True Then
                k = 6
                PintarControl(xlBook, DV4, k)
            End If
            If DV5.Visible = True Then
                k = 7
                PintarControl(xlBook, DV5, k)
            End If
            If DV6.Visible = True Then
                k = 8
                PintarControl(xlBook, DV6, k)
            End If
            If DV7.Visible = True Then
                k = 9
                PintarControl(xlBook, DV7, k)
            End If
            If DV8.Visible = True Then
                k = 10
                PintarControl(xlBook, DV8, k)
            End If
            If DV9.Visible = True Then
                k = 11
                PintarControl(xlBook, DV9, k)
            End If
            If DV10.Visible = True Then
                k = 12
                PintarControl(xlBook, DV10, k)
            End If
            If DV11.Visible = True Then
                k = 13
                PintarControl(xlBook, DV11, k)
            End If
            If DV12.Visible = True Then
                k = 14
                PintarControl(xlBook, DV12, k)
            End If
            ' Builds a whole-row address for the spacer row, for example "21:21" when filaSUMA is
            ' 22.
            Dim indexCeldas As String = (filaSUMA - 1).ToString & ":" & (filaSUMA - 1).ToString

            With xlSheet.Rows(indexCeldas)
                .RowHeight = 7.5
            End With
            ' On success Excel is shown and left open for the user; the references are only
            ' dropped and Quit is not called.
            xlApp.Visible = True

            If Not xlBook Is Nothing Then xlBook = Nothing
            If Not xlApp Is Nothing Then xlApp = Nothing
            If Not xlSheet Is Nothing Then xlSheet = Nothing
        Catch ex As Exception
            CurrentThread.CurrentCulture = cultureAct
            XtraMessageBox.Show("Error exporting data: " & vbCrLf & ex.Message, "360 Analyzer Tool", MessageBoxButtons.OK)
            ' On failure the half-built workbook is closed and the Excel instance is quit, so no
            ' hidden Excel process stays behind.
            If Not xlBook Is Nothing Then
                If rutaLibro <> "" Then xlBook.SaveAs(rutaLibro, Microsoft.Office.Interop.Excel.XlFileFormat.xlExcel8)
                CType(xlBook, Microsoft.Office.Interop.Excel._Workbook).Close()
            End If
            If Not xlBook Is Nothing Then xlBook = Nothing
            If Not xlApp Is Nothing Then xlApp.Quit() : xlApp = Nothing
        Finally
            CurrentThread.CurrentCulture = cultureAct
            Cursor.Current = Cursors.Default
        End Try


    End Sub

    ' The workbook rows of the categories and of the sum, handed out by each export (0: the
    ' category's header is hidden). Fields, not locals: PintarControl reads them.
    Private filaMARFIX, filaMARVAR, filaMSDSC, filaMSBEST, filaDSC, filaSTOCK, filaAFSAL, filaEXTRA, filaGOVMT, filaINS, filaOFFER As Integer
    ''' <summary>
    ''' The order here, in Cabeceras and in PintarControl's filas array must stay the same, because
    ''' all three are indexed in step with DatosVersion.Tipos.
    ''' </summary>
    Private filaPRICE, filaTEST, filaFINAN, filaLEAS, filaTRADN, filaSCRAP, filaDEMO, filaRGALL, filaBONUS, filaNOPRO, filaSUMA As Integer

    ' The headers in the order of DatosVersion.Tipos.
    Private Function Cabeceras() As GroupControl()
        ' Index i here is the header of DatosVersion.Tipos(i). MostrarVersiones uses that index to
        ' set captions and visibility, so adding a type means adding its header at the same
        ' position.
        Return {grpTitMarfix, grpTitMarvar, grpTitMsdsc, grpTitMsbest, grpTitDsc, grpTitStock, grpTitAfsal, grpTitExtra, grpTitGovmt, grpTitIns, grpTitOffer,
                grpTitPrice, grpTitTest, grpTitFinan, grpTitLeas, grpTitTradn, grpTitScrap, grpTitDemo, grpTitRgall, grpTitBonus, grpTitNopro}
    End Function

    ''' <summary>
    ''' Panel i shows versiones(i) and is exported to column i + 3. Twelve panels match the Take(12)
    ''' cap in MostrarVersiones.
    ''' </summary>
    Private Function Paneles() As DatosVersion()
        Return {DV1, DV2, DV3, DV4, DV5, DV6, DV7, DV8, DV9, DV10, DV11, DV12}
    End Function

    ''' <summary>
    ''' Shows the report for the versions of the version list's popup (frmSeleccion
    ''' Dev_LstVersion_MouseUp): the clicked version first, then the other selected ones, up to
    ''' twelve, one panel each. Their promotions come from UserInfo.tablaPromociones in the
    ''' selected countries (VarProducto.Var_Pais) and period (VarConsultas): per type X the amount
    ''' per car X weighted by registrations (MAT) over the rows that have the type, and its
    ''' brand, dealer and taxes parts X_B, X_D, X_T. The margins (MARFIX, MARVAR) and mystery
    ''' shopping (MSDSC, MSBEST) rows show only to users with access to them (usrAccessPromos;
    ''' mystery shopping also needs UserInfo.accessMysteryShopping); every other type always has
    ''' its row. NOPRO has no column: its row stays empty.
    ''' </summary>
    Public Sub MostrarVersiones(pulsada As String, seleccionadas As IEnumerable(Of String))
        ' Without a start date the query's period cannot be built, so nothing is loaded or shown.
        If String.IsNullOrEmpty(VarConsultas.FechaDesdeFormat2) Then
            MsgBox("Some time selection is missing", MsgBoxStyle.Critical, "360 Analyzer Tool")
            Exit Sub
        End If
        ' The clicked version leads, and any repeat of it among the selected ones is dropped. For
        ' example, pulsada "B" with seleccionadas {"A","B","C"} gives {"B","A","C"}. Anything past
        ' twelve is cut.
        Dim versiones = {pulsada}.Concat(seleccionadas.Where(Function(v) v <> pulsada)).Take(12).ToList()
        ' Wraps a value as an SQL string literal and doubles any inner quote, so O'X becomes
        ' 'O''X'.
        Dim q = Function(s As String) "'" & Replace(s, "'", "''") & "'"
        Dim cols As New System.Text.StringBuilder
        For Each t In DatosVersion.Tipos.Where(Function(x) x <> "NOPRO")
            For Each c In {t, t & "_B", t & "_D", t & "_T"}
                ' The weighted average divides by the MAT of rows where the base type t is
                ' present, and this holds for the _B/_D/_T parts too. For example, rows (t=100,
                ' MAT 10), (t=200, MAT 30) and (t null, MAT 60) give 7000 / 40 = 175. NULLIF turns
                ' a zero denominator into NULL instead of a division error.
                cols.AppendFormat(", SUM({0} * MAT) / NULLIF(SUM(CASE WHEN {1} IS NOT NULL THEN MAT END), 0) AS {0}", c, t)
            Next
        Next
        ' Var_Pais goes into IN (...) as it stands, so it must already be a list of quoted codes.
        ' Three SELECTs are sent as one batch, and their results are read below as Table, Table1
        ' and Table2 in that order.
        Dim sql As String = String.Format("SELECT VERSION, MAX(MARCA) AS MARCA, MAX(MODELO) AS MODELO, AVG(PRECIO) AS PRECIO{0} FROM {1} WHERE PAIS IN ({2}) " &
                                          "AND FECHA BETWEEN '{3}' AND '{4}' AND VERSION IN ({5}) GROUP BY VERSION ", cols, UserInfo.tablaPromociones,
                                          VarProducto.Var_Pais, VarConsultas.FechaDesdeFormat2, VarConsultas.FechaHastaFormat2, String.Join(",", versiones.Select(q)))
        sql &= "SELECT dimmed FROM usrAccessPromos WHERE IdUser = " & q(UserInfo.IdUser)
        sql &= " SELECT CONF_CODIGO, CONF_DESCRIPCION FROM Configuracion WHERE CONF_TIPO_DATO = 'Tipo_Promocion'"
        Dim ds As DataSet = WebDs.MyReader(sql, True, "SERVICE_KEY_PLACEHOLDER", "Table")

        Dim acceso As New List(Of String)
        For Each r As DataRow In ds.Tables("Table1").Rows
            acceso.Add(r(0).ToString.ToUpper)
        Next
        Dim cab = Cabeceras()
        ' Each configured promotion code is upper-cased and looked up in Tipos. A match renames
        ' that header's first child control, and codes with no match are ignored.
        For Each r As DataRow In ds.Tables("Table2").Rows
            Dim i = Array.IndexOf(DatosVersion.Tipos, r(0).ToString.ToUpper)
            If i >= 0 Then cab(i).Controls(0).Text = r(1).ToString
        Next
        ' Header placement starts below DV1's top by AltoCabecera and moves down by one AltoFila
        ' per shown header.
        Dim pan = Paneles(), y = DV1.Top + DatosVersion.AltoCabecera
        For i = 0 To pan.Length - 1
            ' Panels past the version count are hidden. The shown ones are always DV1 onward with
            ' no gaps, which the export's column numbering relies on.
            pan(i).Visible = i < versiones.Count
            If i >= versiones.Count Then Continue For
            Dim fila As DataRow = Nothing
            ' The group-by row for this version is found by scanning. If the version has no
            ' promotion rows for the chosen countries and period, fila stays Nothing and Cargar
            ' receives Nothing.
            For Each r As DataRow In ds.Tables("Table").Rows
                If r("VERSION").ToString = versiones(i) Then fila = r
            Next
            pan(i).Cargar(versiones(i), fila)
        Next
        ' Stacks the shown headers (and each panel its rows) at AltoFila, closing the hidden rows' gaps.
        For i = 0 To cab.Length - 1
            Dim t = DatosVersion.Tipos(i)
            ' "STOCK" is not in the list, so it is always shown. "MARFIX" is shown only if acceso
            ' holds MARFIX. "MSDSC" also needs accessMysteryShopping to be non-empty.
            Dim mostrar = Array.IndexOf({"MARFIX", "MARVAR", "MSDSC", "MSBEST"}, t) < 0 OrElse
                          (acceso.Contains(t) AndAlso (Not t.StartsWith("MS") OrElse UserInfo.accessMysteryShopping <> ""))
            cab(i).Visible = mostrar
            ' Only shown headers move y. If MARFIX is hidden and MARVAR is shown, MARVAR takes the
            ' first slot.
            If mostrar Then cab(i).Top = y : y += DatosVersion.AltoFila
            For Each p In pan
                p.MostrarFila(t, mostrar)
            Next
        Next
        ' Quotes are stripped from the country list for the caption, so 'ES','PT' reads as ES,PT.
        ' The dates come from the FechaDesdeFormat/FechaHastaFormat values, not from the Format2
        ' strings used in the query.
        Text = String.Format("Versions report - {0} - {1:MM/yyyy} to {2:MM/yyyy}", Replace(VarProducto.Var_Pais, "'", ""), VarConsultas.FechaDesdeFormat, VarConsultas.FechaHastaFormat)
        Show()
        ' Once shown (and scaled), the form takes the shown panels' size within the screen; it scrolls beyond.
        Dim area = Screen.FromControl(Me).WorkingArea, ultimo = pan(versiones.Count - 1)
        ' The form's client area reaches 8 px past the last panel, capped by the working area
        ' minus 16 px across and 40 px down. For example, on a 1920 px wide area with ultimo.Right
        ' = 2500, the width is 1904.
        ClientSize = New Size(Math.Min(area.Width - 16, ultimo.Right + 8), Math.Min(area.Height - 40, ultimo.Bottom + 8))
        CenterToScreen()
    End Sub

    ''' <summary>
    ''' Writes one panel into its column of the report's first sheet: brand and model, version and
    ''' average list price in rows 1 to 3, the amount per car of each shown type in the type's row
    ''' (fila..., empty where the version has none), and the sum of the benefit types in row
    ''' filaSUMA (labelled TOTAL in column B).
    ''' </summary>
    Private Sub PintarControl(book As Microsoft.Office.Interop.Excel.Workbook, panel As DatosVersion, column As Integer)
        ' A zero entry marks a type whose header was hidden at export time, and the loop below
        ' skips it.
        Dim filas As Integer() = {filaMARFIX, filaMARVAR, filaMSDSC, filaMSBEST, filaDSC, filaSTOCK, filaAFSAL, filaEXTRA, filaGOVMT, filaINS, filaOFFER,
                                  filaPRICE, filaTEST, filaFINAN, filaLEAS, filaTRADN, filaSCRAP, filaDEMO, filaRGALL, filaBONUS, filaNOPRO}
        Dim hoja As Object = book.Sheets(1)
        ' Trim drops the joining space when either brand or model is empty.
        hoja.Cells(1, column) = (panel.Marca & " " & panel.Modelo).Trim
        hoja.Cells(2, column) = panel.Version
        hoja.Cells(3, column) = panel.Precio
        For i = 0 To filas.Length - 1
            If filas(i) > 0 Then hoja.Cells(filas(i), column) = panel.Valor(DatosVersion.Tipos(i))
        Next
        ' Every panel writes the same label cell, so writing it again is harmless.
        hoja.Cells(filaSUMA, 2) = "TOTAL"
        hoja.Cells(filaSUMA, column) = panel.Suma
        hoja.Columns(column).ColumnWidth = 22
        ' The border and alignment range runs from row 1 to the sum row, so it also covers the
        ' spacer row.
        With hoja.Range(hoja.Cells(1, column), hoja.Cells(filaSUMA, column))
            .HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignCenter
            .Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeLeft).Weight = Microsoft.Office.Interop.Excel.XlBorderWeight.xlThin
            .Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeRight).Weight = Microsoft.Office.Interop.Excel.XlBorderWeight.xlThin
        End With
        ' The format starts at the price row and ends at the sum row, so amounts show with
        ' thousands separators and no decimals. For example, 12345.6 shows as 12,346.
        hoja.Range(hoja.Cells(3, column), hoja.Cells(filaSUMA, column)).NumberFormat = "#,##0"
        hoja.Range(hoja.Cells(1, column), hoja.Cells(2, column)).Font.Bold = True
        ' Wrapping is limited to the version name, because the 22-wide column can be narrower than
        ' long version names.
        hoja.Cells(2, column).WrapText = True
        hoja.Cells(filaSUMA, column).Font.Bold = True
    End Sub
End Class
