' Part of the stand-ins for Microsoft.Office.Interop.Excel and DevExpress.Spreadsheet: moves a workbook between
' the old binary .xls format (read and written with NPOI's HSSF) and ClosedXML's in-memory workbook.
' It carries values, formulas where NPOI can parse them, bold, number formats, column widths, row heights,
' hidden rows and merged cells.
Imports System.IO
Imports ClosedXML.Excel
Imports NPOI.HSSF.UserModel
Imports NPOI.SS.UserModel
Imports NPOI.SS.Util

Namespace Microsoft.Office.Interop.Excel

    ''' <summary>
    ''' Read buffers the whole stream and then copies each HSSF sheet into a new ClosedXML workbook
    ''' cell by cell. Write walks the used cells, columns, rows and merges of each ClosedXML sheet
    ''' into a fresh HSSF workbook, sharing one NPOI style for each pair of bold flag and number
    ''' format.
    ''' </summary>
    Friend Module XlsConvert

        ''' <summary>Column number from a letter ("B", "$AA") or a number.</summary>
        Function ColumnNumber(x As Object) As Integer
            Dim s = CStr(x).Trim()
            If IsNumeric(s) Then Return CInt(s)
            Return XLHelper.GetColumnNumberFromLetter(s.Replace("$", ""))
        End Function

        Function IsXls(file As String) As Boolean
            Return String.Equals(Path.GetExtension(file), ".xls", StringComparison.OrdinalIgnoreCase)
        End Function

        ''' <summary>Reads an .xls stream; a stream that is really .xlsx (a zip) is read as such.</summary>
        Function Read(s As Stream) As XLWorkbook
            Dim ms As New MemoryStream()
            s.CopyTo(ms) : ms.Position = 0
            If ms.Length > 1 AndAlso ms.GetBuffer()(0) = AscW("P"c) AndAlso ms.GetBuffer()(1) = AscW("K"c) Then Return New XLWorkbook(ms)
            Dim h As New HSSFWorkbook(ms)
            Dim xl As New XLWorkbook()
            For i = 0 To h.NumberOfSheets - 1
                Dim src = h.GetSheetAt(i)
                Dim ws = xl.Worksheets.Add(h.GetSheetName(i))
                Dim maxCol = 0
                For r = src.FirstRowNum To src.LastRowNum
                    Dim row = src.GetRow(r)
                    If row Is Nothing Then Continue For
                    If row.ZeroHeight Then ws.Row(r + 1).Hide()
                    If row.IsFormatted OrElse row.Height <> src.DefaultRowHeight Then ws.Row(r + 1).Height = row.HeightInPoints
                    For Each c As ICell In row.Cells
                        maxCol = Math.Max(maxCol, c.ColumnIndex)
                        Dim cell = ws.Cell(r + 1, c.ColumnIndex + 1)
                        Dim t = c.CellType
                        If t = CellType.Formula Then
                            Try
                                cell.FormulaA1 = c.CellFormula
                            Catch
                            End Try
                            t = c.CachedFormulaResultType
                        End If
                        If Not cell.HasFormula Then
                            Select Case t
                                Case CellType.Numeric
                                    If DateUtil.IsCellDateFormatted(c) Then cell.Value = c.DateCellValue.GetValueOrDefault() Else cell.Value = c.NumericCellValue
                                Case CellType.String : cell.Value = c.StringCellValue
                                Case CellType.Boolean : cell.Value = c.BooleanCellValue
                                Case CellType.Error : cell.Value = FormulaError.ForInt(c.ErrorCellValue).String
                            End Select
                        End If
                        Dim st = c.CellStyle
                        If st IsNot Nothing Then
                            If st.GetFont(h).IsBold Then cell.Style.Font.Bold = True
                            Dim f = st.GetDataFormatString()
                            ' A date cell's own format string is dropped here, so the cell keeps
                            ' only its DateTime value, unlike Excel, which keeps a cell's number
                            ' format when it opens a workbook.
                            If f IsNot Nothing AndAlso f <> "General" AndAlso Not DateUtil.IsCellDateFormatted(c) Then cell.Style.NumberFormat.Format = f
                        End If
                    Next
                Next
                For c = 0 To maxCol
                    If src.GetColumnWidth(c) <> src.DefaultColumnWidth * 256 Then ws.Column(c + 1).Width = src.GetColumnWidth(c) / 256.0
                Next
                For m = 0 To src.NumMergedRegions - 1
                    Dim a = src.GetMergedRegion(m)
                    ws.Range(a.FirstRow + 1, a.FirstColumn + 1, a.LastRow + 1, a.LastColumn + 1).Merge()
                Next
            Next
            If xl.Worksheets.Count = 0 Then xl.Worksheets.Add("Sheet1")
            Return xl
        End Function

        ''' <summary>Writes the workbook as .xls.</summary>
        Sub Write(xl As XLWorkbook, s As Stream)
            Dim h As New HSSFWorkbook()
            Dim styles As New Dictionary(Of String, ICellStyle)
            Dim styleFor = Function(bold As Boolean, fmt As String) As ICellStyle
                               Dim key = bold & "|" & fmt
                               If Not styles.ContainsKey(key) Then
                                   Dim st = h.CreateCellStyle()
                                   If bold Then
                                       Dim f = h.CreateFont() : f.IsBold = True : st.SetFont(f)
                                   End If
                                   If fmt <> "" Then st.DataFormat = h.CreateDataFormat().GetFormat(fmt)
                                   styles(key) = st
                               End If
                               Return styles(key)
                           End Function
            For Each ws In xl.Worksheets
                Dim sh = h.CreateSheet(ws.Name)
                For Each cell In ws.CellsUsed(XLCellsUsedOptions.Contents Or XLCellsUsedOptions.NormalFormats)
                    Dim row = If(sh.GetRow(cell.Address.RowNumber - 1), sh.CreateRow(cell.Address.RowNumber - 1))
                    Dim c = row.CreateCell(cell.Address.ColumnNumber - 1)
                    Dim fmt = cell.Style.NumberFormat.Format
                    Dim written = False
                    If cell.HasFormula Then
                        Try
                            c.SetCellFormula(cell.FormulaA1) : written = True
                        Catch
                        End Try
                    End If
                    Dim v = cell.CachedValue
                    If Not written Then
                        Select Case v.Type
                            Case XLDataType.Number : c.SetCellValue(v.GetNumber())
                            Case XLDataType.Boolean : c.SetCellValue(v.GetBoolean())
                            Case XLDataType.DateTime
                                c.SetCellValue(v.GetDateTime())
                                If fmt = "" Then fmt = If(v.GetDateTime().TimeOfDay = TimeSpan.Zero, "dd/mm/yyyy", "dd/mm/yyyy hh:mm")
                            Case XLDataType.TimeSpan : c.SetCellValue(v.GetTimeSpan().TotalDays)
                            Case XLDataType.Blank
                            Case Else : c.SetCellValue(v.ToString())
                        End Select
                    End If
                    If cell.Style.Font.Bold OrElse fmt <> "" Then c.CellStyle = styleFor(cell.Style.Font.Bold, fmt)
                Next
                For Each col In ws.ColumnsUsed()
                    sh.SetColumnWidth(col.ColumnNumber() - 1, CInt(Math.Min(255, col.Width) * 256))
                Next
                For Each r In ws.RowsUsed()
                    Dim row = If(sh.GetRow(r.RowNumber() - 1), sh.CreateRow(r.RowNumber() - 1))
                    If r.IsHidden Then row.ZeroHeight = True
                    If Math.Abs(r.Height - ws.RowHeight) > 0.01 Then row.HeightInPoints = CSng(r.Height)
                Next
                For Each m In ws.MergedRanges
                    Dim a = m.RangeAddress
                    sh.AddMergedRegion(New CellRangeAddress(a.FirstAddress.RowNumber - 1, a.LastAddress.RowNumber - 1, a.FirstAddress.ColumnNumber - 1, a.LastAddress.ColumnNumber - 1))
                Next
            Next
            h.Write(s)
        End Sub

    End Module

End Namespace
