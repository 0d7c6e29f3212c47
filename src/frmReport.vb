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
        Dim rutaImg = ""
        Dim cultureAct As CultureInfo = CurrentThread.CurrentCulture
        ' Excel interop calls run under en-US so formatting does not depend on the user's locale.
        ' The caller's culture is captured above and restored in Finally on every path.
        CurrentThread.CurrentCulture = New CultureInfo("en-US")
        ' A zero row marks a category whose group is hidden. Every counter is reset because these
        ' fields keep their values from any earlier export.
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
        Dim wb As Microsoft.Office.Interop.Excel.Application = Nothing
        Dim oBooks As Microsoft.Office.Interop.Excel.Workbook = Nothing
        Try
            Cursor.Current = Cursors.WaitCursor

            ' Category rows start at row 4 and are handed out in the fixed order below, one per
            ' visible group, so hidden groups leave no gaps. Example: if only Marfix, Dsc and
            ' Nopro are visible, they get rows 4, 5 and 6, fila ends at 7, and filaSUMA is 8.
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
            ' Skipping one row leaves a spacer between the last category and the sum row. That
            ' spacer is the row shrunk near the end.
            filaSUMA = fila + 1
            ' This late-bound ProgID call starts a new Excel instance. If Excel cannot be started,
            ' control passes to the Catch block.
            wb = CreateObject("Excel.Application")
            oBooks = wb.Workbooks.Add
            ' Stops Excel prompts from blocking the automation calls that follow.
            wb.DisplayAlerts = False
            ' Declared as Object, so member calls such as cells are resolved at run time.
            Dim xlSheet As Object
            xlSheet = oBooks.Sheets(1)
            ' Narrows column A to a margin; the labels go in column B.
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
            xlSheet.cells(filaDSC, 2) = "DSC"
            xlSheet.cells(filaSTOCK, 2) = "STOCK"
            xlSheet.cells(filaAFSAL, 2) = "AFSAL"
            xlSheet.cells(filaEXTRA, 2) = "EXTRA"
            xlSheet.cells(filaGOVMT, 2) = "GOVMT"
            xlSheet.cells(filaINS, 2) = "INS"
            xlSheet.cells(filaOFFER, 2) = "OFFER"
            xlSheet.cells(filaPRICE, 2) = "PRICE"
            xlSheet.cells(filaTEST, 2) = "TEST"
            xlSheet.cells(filaFINAN, 2) = "FINAN"
            xlSheet.cells(filaLEAS, 2) = "LEAS"
            xlSheet.cells(filaTRADN, 2) = "TRADN"
            xlSheet.cells(filaSCRAP, 2) = "SCRAP"
            xlSheet.cells(filaDEMO, 2) = "DEMO"
            xlSheet.cells(filaRGALL, 2) = "RGALL"
            xlSheet.cells(filaBONUS, 2) = "BONUS"
            xlSheet.cells(filaNOPRO, 2) = "NOPRO"
            ' Formats the label block in column B, from row 4 down to the NOPRO row, since NOPRO
            ' is the last category in the fixed order.
            With xlSheet.Range(xlSheet.cells(4, 2), xlSheet.cells(filaNOPRO, 2))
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
            ' Clears any diagonal lines, then draws thin outer and inner borders around every
            ' label cell.
            With xlSheet.Range(xlSheet.cells(4, 2), xlSheet.cells(filaNOPRO, 2)).Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlDiagonalDown)
                .LineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlLineStyleNone
            End With
            With xlSheet.Range(xlSheet.cells(4, 2), xlSheet.cells(filaNOPRO, 2)).Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlDiagonalUp)
                .LineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlLineStyleNone
            End With
            With xlSheet.Range(xlSheet.cells(4, 2), xlSheet.cells(filaNOPRO, 2)).Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeLeft)
                .LineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlContinuous
                .ColorIndex = 0
                .TintAndShade = 0
                .Weight = Microsoft.Office.Interop.Excel.XlBorderWeight.xlThin
            End With
            With xlSheet.Range(xlSheet.cells(4, 2), xlSheet.cells(filaNOPRO, 2)).Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeTop)
                .LineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlContinuous
                .ColorIndex = 0
                .TintAndShade = 0
                .Weight = Microsoft.Office.Interop.Excel.XlBorderWeight.xlThin
            End With
            With xlSheet.Range(xlSheet.cells(4, 2), xlSheet.cells(filaNOPRO, 2)).Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeBottom)
                .LineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlContinuous
                .ColorIndex = 0
                .TintAndShade = 0
                .Weight = Microsoft.Office.Interop.Excel.XlBorderWeight.xlThin
            End With
            With xlSheet.Range(xlSheet.cells(4, 2), xlSheet.cells(filaNOPRO, 2)).Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeRight)
                .LineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlContinuous
                .ColorIndex = 0
                .TintAndShade = 0
                .Weight = Microsoft.Office.Interop.Excel.XlBorderWeight.xlThin
            End With
            With xlSheet.Range(xlSheet.cells(4, 2), xlSheet.cells(filaNOPRO, 2)).Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlInsideVertical)
                .LineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlContinuous
                .ColorIndex = 0
                .TintAndShade = 0
                .Weight = Microsoft.Office.Interop.Excel.XlBorderWeight.xlThin
            End With
            With xlSheet.Range(xlSheet.cells(4, 2), xlSheet.cells(filaNOPRO, 2)).Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlInsideHorizontal)
                .LineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlContinuous
                .ColorIndex = 0
                .TintAndShade = 0
                .Weight = Microsoft.Office.Interop.Excel.XlBorderWeight.xlThin
            End With
            ' A solid fill in the background theme colour, darkened by about 15 percent, shades
            ' the label column.
            With xlSheet.Range(xlSheet.cells(4, 2), xlSheet.cells(filaNOPRO, 2)).Interior
                .Pattern = Microsoft.Office.Interop.Excel.XlPattern.xlPatternSolid
                .PatternColorIndex = Microsoft.Office.Interop.Excel.XlPattern.xlPatternAutomatic
                .ThemeColor = Microsoft.Office.Interop.Excel.XlThemeColor.xlThemeColorDark1
                .TintAndShade = -0.149998474074526
                .PatternTintAndShade = 0
            End With
            ' Each panel has a fixed column: DV1 goes in column 3 (C), DV2 in 4, up to DV12 in 14.
            ' A hidden panel leaves its column empty instead of shifting the later panels left.
            Dim k As Integer = 3
            If DV1.Visible = True Then
                PintarControl(oBooks, DV1, k)
            End If
            If DV2.Visible = True Then
                k = 4
                PintarControl(oBooks, DV2, k)
            End If
            If DV3.Visible = True Then
                k = 5
                PintarControl(oBooks, DV3, k)
            End If
            If DV4.Visible = True Then
                k = 6
                PintarControl(oBooks, DV4, k)
            End If
            If DV5.Visible = True Then
                k = 7
                PintarControl(oBooks, DV5, k)
            End If
            If DV6.Visible = True Then
                k = 8
                PintarControl(oBooks, DV6, k)
            End If
            If DV7.Visible = True Then
                k = 9
                PintarControl(oBooks, DV7, k)
            End If
            If DV8.Visible = True Then
                k = 10
                PintarControl(oBooks, DV8, k)
            End If
            If DV9.Visible = True Then
                k = 11
                PintarControl(oBooks, DV9, k)
            End If
            If DV10.Visible = True Then
                k = 12
                PintarControl(oBooks, DV10, k)
            End If
            If DV11.Visible = True Then
                k = 13
                PintarControl(oBooks, DV11, k)
            End If
            If DV12.Visible = True Then
                k = 14
                PintarControl(oBooks, DV12, k)
            End If
            ' This row is filaSUMA - 1, the spacer row directly after the last category. Example:
            ' with filaSUMA = 8 the range is "7:7".
            Dim indexCeldas As String = (filaSUMA - 1).ToString & ":" & (filaSUMA - 1).ToString

            With xlSheet.Rows(indexCeldas)
                ' Shrinks the spacer to 7.5 points so it reads as a thin separator.
                .RowHeight = 7.5
            End With
            ' Hands the workbook to the user. Excel stays open after this method returns.
            wb.Visible = True

            ' These lines only drop the .NET references. They do not close Excel or the workbook.
            If Not oBooks Is Nothing Then oBooks = Nothing
            If Not wb Is Nothing Then wb = Nothing
            If Not xlSheet Is Nothing Then xlSheet = Nothing
        Catch ex As Exception
            ' Restored before the message box so the error is shown under the user's culture.
            ' Finally restores it again, which does no harm.
            CurrentThread.CurrentCulture = cultureAct
            XtraMessageBox.Show("Error exporting data: " & vbCrLf & ex.Message, "360 Analyzer Tool", MessageBoxButtons.OK)
            If Not oBooks Is Nothing Then
                oBooks.SaveAs(rutaImg, Microsoft.Office.Interop.Excel.XlFileFormat.xlExcel8)
                CType(oBooks, Microsoft.Office.Interop.Excel._Workbook).Close()
            End If
            If Not oBooks Is Nothing Then oBooks = Nothing
            If Not wb Is Nothing Then wb = Nothing
        Finally
            CurrentThread.CurrentCulture = cultureAct
            ' Resets the wait cursor whether the export succeeded or failed.
            Cursor.Current = Cursors.Default
        End Try


    End Sub
End Class
