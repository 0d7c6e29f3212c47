' Stand-in for Microsoft.Office.Interop.Excel (the Office PIA that drives a running Excel).
' There is no Excel here: the objects keep real workbooks in memory with ClosedXML (an .xls file is read and
' written with NPOI, see XlsConvert.vb). Application carries ProgId "Excel.Application", so the program's
' CreateObject("Excel.Application") makes one. Setting Application.Visible = True stands for "show Excel to
' the user": every open workbook is saved - to its own file if it has one, else as BookN.xlsx in the user's
' Documents folder (Environment.SpecialFolder.MyDocuments), where the user finds it.
' Worksheet and Range members are what frmReport.vb / frmInformesDev.ExportarHojas.vb call (mostly late-bound); settings
' that only a reader of the workbook would see are write-only.
Imports System.IO
Imports System.Runtime.InteropServices
Imports ClosedXML.Excel
Imports XRange = Microsoft.Office.Interop.Excel.Range
Imports XLTheme = ClosedXML.Excel.XLThemeColor

Namespace Microsoft.Office.Interop.Excel

    Public Enum Constants
        xlContext = -5002
        xlCenter = -4108
        xlNone = -4142
    End Enum
    Public Enum XlBordersIndex
        xlDiagonalDown = 5
        xlDiagonalUp = 6
        xlEdgeLeft = 7
        xlEdgeTop = 8
        xlEdgeBottom = 9
        xlEdgeRight = 10
        xlInsideVertical = 11
        xlInsideHorizontal = 12
    End Enum
    Public Enum XlBorderWeight
        xlHairline = 1
        xlThin = 2
        xlMedium = -4138
        xlThick = 4
    End Enum
    Public Enum XlLineStyle
        xlContinuous = 1
        xlDash = -4115
        xlDot = -4118
        xlDouble = -4119
        xlLineStyleNone = -4142
    End Enum
    Public Enum XlFileFormat
        xlOpenXMLWorkbook = 51
        xlExcel8 = 56
    End Enum
    Public Enum XlHAlign
        xlHAlignGeneral = 1
        xlHAlignCenter = -4108
        xlHAlignLeft = -4131
        xlHAlignRight = -4152
    End Enum
    Public Enum XlVAlign
        xlVAlignBottom = -4107
        xlVAlignCenter = -4108
        xlVAlignTop = -4160
    End Enum
    Public Enum XlPattern
        xlPatternSolid = 1
        xlPatternAutomatic = -4105
        xlPatternNone = -4142
    End Enum
    Public Enum XlThemeColor
        xlThemeColorDark1 = 1
        xlThemeColorLight1 = 2
        xlThemeColorDark2 = 3
        xlThemeColorLight2 = 4
        xlThemeColorAccent1 = 5
    End Enum

    <ComVisible(True), ProgId("Excel.Application"), Guid("00024500-0000-0000-C000-000000000046")>
    Public Class Application
        Private _visible As Boolean
        Friend BookCounter As Integer
        Public ReadOnly Property Workbooks As Workbooks
        Public Property DisplayAlerts As Boolean = True
        Public Property ScreenUpdating As Boolean = True

        Public Sub New()
            Workbooks = New Workbooks(Me)
        End Sub

        ''' <summary>Showing Excel saves every open workbook where the user can open it (see the file header).</summary>
        Public Property Visible As Boolean
            Get
                Return _visible
            End Get
            Set(value As Boolean)
                _visible = value
                If value Then
                    For Each b As Workbook In Workbooks
                        b.Save()
                    Next
                End If
            End Set
        End Property

        ''' <summary>Closes every workbook without saving.</summary>
        Public Sub Quit()
            Workbooks.List.Clear()
        End Sub

        ' A free name in the Documents folder: Book1.xlsx, else "Book1 (2).xlsx", ...
        Friend Shared Function DefaultPath(fileName As String) As String
            Dim docs = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
            Directory.CreateDirectory(docs)
            Dim p = Path.Combine(docs, fileName), n = 2
            While File.Exists(p)
                p = Path.Combine(docs, Path.GetFileNameWithoutExtension(fileName) & " (" & n & ")" & Path.GetExtension(fileName))
                n += 1
            End While
            Return p
        End Function
    End Class

    Public Class Workbooks
        Implements IEnumerable
        Private ReadOnly _app As Application
        Friend ReadOnly List As New List(Of Workbook)

        Friend Sub New(app As Application)
            _app = app
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return List.ToList().GetEnumerator()
        End Function
        ''' <summary>1-based by position, or by workbook name.</summary>
        Default Public ReadOnly Property Item(index As Object) As Workbook
            Get
                If TypeOf index Is String Then Return List.First(Function(b) String.Equals(b.Name, CStr(index), StringComparison.OrdinalIgnoreCase))
                Return List(CInt(index) - 1)
            End Get
        End Property

        ''' <summary>A new workbook with one empty sheet, named Book1, Book2, ...</summary>
        Public Function Add(Optional Template As Object = Nothing) As Workbook
            ' Template is not read, so every new book is blank with one sheet named Sheet1.
            Dim xl As New XLWorkbook()
            xl.Worksheets.Add("Sheet1")
            _app.BookCounter += 1
            Dim b As New Workbook(_app, xl, "Book" & _app.BookCounter, "", XlFileFormat.xlOpenXMLWorkbook)
            List.Add(b)
            Return b
        End Function

        ''' <summary>Opens an .xlsx (ClosedXML) or .xls (NPOI) file.</summary>
        Public Function Open(Filename As String, Optional UpdateLinks As Object = Nothing, Optional [ReadOnly] As Object = Nothing) As Workbook
            ' UpdateLinks and ReadOnly are not read, so a book opened read-only is still written
            ' back over its file by Save, where Excel refuses to save over a read-only book.
            Dim full = Path.GetFullPath(Filename), xl As XLWorkbook
            Using s = File.OpenRead(full)
                xl = XlsConvert.Read(s)
            End Using
            Dim b As New Workbook(_app, xl, Path.GetFileName(full), full, If(XlsConvert.IsXls(full), XlFileFormat.xlExcel8, XlFileFormat.xlOpenXMLWorkbook))
            List.Add(b)
            Return b
        End Function
    End Class

    Public Interface _Workbook
        Sub Close(Optional SaveChanges As Object = Nothing, Optional Filename As Object = Nothing, Optional RouteWorkbook As Object = Nothing)
    End Interface

    Public Class Workbook
        Implements _Workbook
        Friend ReadOnly App As Application, Xl As XLWorkbook
        Private _path, _name As String, _format As XlFileFormat

        Friend Sub New(app As Application, xl As XLWorkbook, name As String, path As String, format As XlFileFormat)
            Me.App = app : Me.Xl = xl : _name = name : _path = path : _format = format
            Sheets = New Sheets(Me)
        End Sub

        Public ReadOnly Property Sheets As Sheets
        Public ReadOnly Property Name As String
            Get
                Return _name
            End Get
        End Property
        Public ReadOnly Property FullName As String
            Get
                Return If(_path = "", _name, _path)
            End Get
        End Property
        Public ReadOnly Property Worksheets As Sheets
            Get
                Return Sheets
            End Get
        End Property

        ''' <summary>Writes the workbook to its file in its format (an unsaved new book goes to the Documents folder).</summary>
        Public Sub Save()
            If _path = "" Then SaveAs(Application.DefaultPath(_name & ".xlsx")) Else Write(_path, _format)
        End Sub

        ''' <summary>xlExcel8 writes .xls (NPOI), anything else .xlsx (ClosedXML). A name without extension gets one;
        ''' an empty name saves in the Documents folder under the book's name.</summary>
        Public Sub SaveAs(Optional Filename As Object = Nothing, Optional FileFormat As Object = Nothing)
            Dim f = If(TypeOf Filename Is String, CStr(Filename), "")
            ' Only xlExcel8 changes the output: any other FileFormat number, a CSV or text format
            ' included, still writes an .xlsx workbook.
            Dim fmt = If(IsNumeric(FileFormat), CType(CInt(FileFormat), XlFileFormat), If(XlsConvert.IsXls(f), XlFileFormat.xlExcel8, XlFileFormat.xlOpenXMLWorkbook))
            Dim ext = If(fmt = XlFileFormat.xlExcel8, ".xls", ".xlsx")
            If f = "" Then f = Application.DefaultPath(Path.GetFileNameWithoutExtension(_name) & ext)
            If Path.GetExtension(f) = "" Then f &= ext
            f = Path.GetFullPath(f)
            Write(f, fmt)
            _path = f : _name = Path.GetFileName(f) : _format = fmt
        End Sub

        Private Sub Write(file As String, fmt As XlFileFormat)
            Directory.CreateDirectory(Path.GetDirectoryName(file))
            If fmt = XlFileFormat.xlExcel8 Then
                Using s = System.IO.File.Create(file)
                    XlsConvert.Write(Xl, s)
                End Using
            Else
                Xl.SaveAs(file)
            End If
        End Sub

        ''' <summary>Closes the workbook (its changes are saved only when SaveChanges is True).</summary>
        Public Sub Close(Optional SaveChanges As Object = Nothing, Optional Filename As Object = Nothing, Optional RouteWorkbook As Object = Nothing) Implements _Workbook.Close
            ' With SaveChanges left out, Excel asks the user about unsaved changes; here the
            ' changes are dropped without a prompt.
            If TypeOf SaveChanges Is Boolean AndAlso CBool(SaveChanges) Then
                If TypeOf Filename Is String Then SaveAs(Filename) Else Save()
            End If
            App.Workbooks.List.Remove(Me)
        End Sub
    End Class

    Public Class Sheets
        Implements IEnumerable
        Private ReadOnly _book As Workbook

        Friend Sub New(book As Workbook)
            _book = book
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return _book.Xl.Worksheets.Count
            End Get
        End Property
        ''' <summary>1-based position or sheet name.</summary>
        Default Public ReadOnly Property Item(index As Object) As Worksheet
            Get
                Return New Worksheet(_book, If(TypeOf index Is String, _book.Xl.Worksheet(CStr(index)), _book.Xl.Worksheet(CInt(index))))
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _book.Xl.Worksheets.Select(Function(w) New Worksheet(_book, w)).ToList().GetEnumerator()
        End Function
    End Class

    Public Class Worksheet
        Friend Book As Workbook, Ws As IXLWorksheet

        Friend Sub New(book As Workbook, ws As IXLWorksheet)
            Me.Book = book : Me.Ws = ws
        End Sub

        Public Property Name As String
            Get
                Return Ws.Name
            End Get
            Set(value As String)
                Ws.Name = value
            End Set
        End Property

        ''' <summary>Cells(row, column) is one cell (1-based); assigning to it sets its value. Cells alone is the whole sheet.</summary>
        Public Property Cells(Optional RowIndex As Object = Nothing, Optional ColumnIndex As Object = Nothing) As Object
            Get
                If RowIndex Is Nothing Then Return New XRange(Me, 1, 1, XLHelper.MaxRowNumber, XLHelper.MaxColumnNumber)
                ' With only RowIndex given, this is column 1 of that row, so Cells(3) is A3. Excel
                ' counts single-index cells across the rows, which makes Cells(3) C1.
                Dim r = CInt(RowIndex), c = If(ColumnIndex Is Nothing, 1, ColumnNumber(ColumnIndex))
                Return New XRange(Me, r, c, r, c)
            End Get
            Set(value As Object)
                CType(Cells(RowIndex, ColumnIndex), XRange).Value = value
            End Set
        End Property

        ''' <summary>Range("A1"), Range("A1:B3"), Range(cell1, cell2) with Range or address arguments.</summary>
        Public ReadOnly Property Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As XRange
            Get
                Dim a = ToRange(Cell1), b = If(TypeOf Cell2 Is XRange OrElse TypeOf Cell2 Is String, ToRange(Cell2), a)
                Return New XRange(Me, Math.Min(a.R1, b.R1), Math.Min(a.C1, b.C1), Math.Max(a.R2, b.R2), Math.Max(a.C2, b.C2))
            End Get
        End Property
        Private Function ToRange(x As Object) As XRange
            If TypeOf x Is XRange Then Return CType(x, XRange)
            Dim a = Ws.Range(CStr(x)).RangeAddress
            Return New XRange(Me, a.FirstAddress.RowNumber, a.FirstAddress.ColumnNumber, a.LastAddress.RowNumber, a.LastAddress.ColumnNumber)
        End Function

        ''' <summary>Columns("A:A"), Columns("B"), Columns(2): whole columns.</summary>
        Public ReadOnly Property Columns(Index As Object) As XRange
            Get
                Dim parts = CStr(Index).Split(":"c)
                Return New XRange(Me, 1, ColumnNumber(parts(0)), XLHelper.MaxRowNumber, ColumnNumber(parts(parts.Length - 1)))
            End Get
        End Property
        ''' <summary>Rows("7:7"), Rows(7): whole rows.</summary>
        Public ReadOnly Property Rows(Index As Object) As XRange
            Get
                Dim parts = CStr(Index).Split(":"c)
                Return New XRange(Me, CInt(parts(0)), 1, CInt(parts(parts.Length - 1)), XLHelper.MaxColumnNumber)
            End Get
        End Property

        ''' <summary>Moves the sheet before/after a sheet of this or another workbook. A workbook left with no sheet
        ''' closes, as in Excel.</summary>
        Public Sub Move(Optional Before As Object = Nothing, Optional After As Object = Nothing)
            Dim target As Worksheet = If(TryCast(Before, Worksheet), TryCast(After, Worksheet))
            ' Excel's Move with neither argument puts the sheet into a new workbook; here it
            ' throws.
            If target Is Nothing Then Throw New ArgumentException("Move needs a Before or After sheet.")
            Dim pos = If(TypeOf Before Is Worksheet, target.Ws.Position, target.Ws.Position + 1)
            If target.Book Is Book Then
                Ws.Position = If(pos > Ws.Position, pos - 1, pos)
                Return
            End If
            Dim name = Ws.Name, n = 2
            While target.Book.Xl.Worksheets.Contains(name)
                name = Left(Ws.Name, 26) & " (" & n & ")" : n += 1
            End While
            Dim copy = Ws.CopyTo(target.Book.Xl, name, pos), src = Book
            src.Xl.Worksheets.Delete(Ws.Name)
            If src.Xl.Worksheets.Count = 0 Then src.App.Workbooks.List.Remove(src)
            Book = target.Book : Ws = copy
        End Sub

        ''' <summary>Makes this the sheet shown when the workbook opens.</summary>
        Public Sub [Select](Optional Replace As Object = Nothing)
            ' Replace is not read, so this sheet always becomes the only selected one, where Excel
            ' with Replace False adds it to the selected group.
            For Each w In Book.Xl.Worksheets
                w.TabSelected = w Is Ws : w.TabActive = w Is Ws
            Next
        End Sub
        Public Sub Activate()
            [Select]()
        End Sub
    End Class

    ''' <summary>A block of cells R1:C1..R2:C2 (1-based; whole rows/columns use the sheet's limits).</summary>
    Public Class Range
        Friend ReadOnly Sheet As Worksheet, R1, C1, R2, C2 As Integer

        Friend Sub New(sheet As Worksheet, r1 As Integer, c1 As Integer, r2 As Integer, c2 As Integer)
            Me.Sheet = sheet : Me.R1 = r1 : Me.C1 = c1 : Me.R2 = r2 : Me.C2 = c2
        End Sub

        Private Function WholeRows() As Boolean
            Return C1 = 1 AndAlso C2 = XLHelper.MaxColumnNumber
        End Function
        Private Function WholeColumns() As Boolean
            Return R1 = 1 AndAlso R2 = XLHelper.MaxRowNumber
        End Function
        Friend Function XlRange() As IXLRange
            Return Sheet.Ws.Range(R1, C1, R2, C2)
        End Function
        Friend Function First() As IXLCell
            Return Sheet.Ws.Cell(R1, C1)
        End Function
        Friend Function Style() As IXLStyle
            If WholeColumns() Then Return Sheet.Ws.Columns(C1, C2).Style
            If WholeRows() Then Return Sheet.Ws.Rows(R1, R2).Style
            Return XlRange().Style
        End Function

        Public ReadOnly Property Row As Integer
            Get
                Return R1
            End Get
        End Property
        Public ReadOnly Property Column As Integer
            Get
                Return C1
            End Get
        End Property
        Public ReadOnly Property EntireColumn As XRange
            Get
                Return New XRange(Sheet, 1, C1, XLHelper.MaxRowNumber, C2)
            End Get
        End Property
        Public ReadOnly Property EntireRow As XRange
            Get
                Return New XRange(Sheet, R1, 1, R2, XLHelper.MaxColumnNumber)
            End Get
        End Property

        ''' <summary>The first cell's value (Nothing when empty); setting writes every cell (a whole row/column up to
        ''' the used area; "=..." is a formula).</summary>
        Public Property Value As Object
            Get
                ' Only the first cell is read, where Excel gives a two-dimensional array for a
                ' block of cells.
                Return ToObject(First())
            End Get
            Set(v As Object)
                Dim last = Sheet.Ws.LastCellUsed()
                Dim rr2 = If(WholeColumns(), If(last Is Nothing, 1, last.Address.RowNumber), R2)
                Dim cc2 = If(WholeRows(), If(last Is Nothing, 1, last.Address.ColumnNumber), C2)
                For r = R1 To rr2
                    For c = C1 To cc2
                        SetCell(Sheet.Ws.Cell(r, c), v)
                    Next
                Next
            End Set
        End Property
        Public ReadOnly Property Text As String
            Get
                Return First().GetFormattedString()
            End Get
        End Property
        Public Property Formula As Object
            Get
                Return If(First().HasFormula, "=" & First().FormulaA1, First().GetString())
            End Get
            Set(v As Object)
                Value = v
            End Set
        End Property

        Friend Shared Function ToObject(cell As IXLCell) As Object
            Dim v = cell.Value
            Select Case v.Type
                Case XLDataType.Blank : Return Nothing
                Case XLDataType.Number : Return v.GetNumber()
                Case XLDataType.Boolean : Return v.GetBoolean()
                Case XLDataType.DateTime : Return v.GetDateTime()
                Case XLDataType.TimeSpan : Return v.GetTimeSpan().TotalDays
                Case Else : Return v.ToString()
            End Select
        End Function

        ''' <summary>
        ''' An array is not spread over the cells as Excel does: it falls to the last branch, so
        ''' every cell gets the array's type name from ToString.
        ''' </summary>
        Friend Shared Sub SetCell(cell As IXLCell, v As Object)
            If TypeOf v Is XRange Then v = CType(v, XRange).Value
            If v Is Nothing OrElse IsDBNull(v) Then
                cell.Clear(XLClearOptions.Contents)
            ElseIf TypeOf v Is String AndAlso CStr(v).StartsWith("=") AndAlso CStr(v).Length > 1 Then
                cell.FormulaA1 = CStr(v).Substring(1)
            ElseIf TypeOf v Is String OrElse TypeOf v Is Char Then
                cell.Value = CStr(v)
            ElseIf TypeOf v Is Boolean Then
                cell.Value = CBool(v)
            ElseIf TypeOf v Is Date Then
                cell.Value = CDate(v)
            ElseIf IsNumeric(v) Then
                cell.Value = CDbl(v)
            Else
                cell.Value = v.ToString()
            End If
        End Sub

        Public WriteOnly Property NumberFormat As Object
            Set(v As Object)
                Style().NumberFormat.Format = CStr(v)
            End Set
        End Property
        Public WriteOnly Property HorizontalAlignment As Object
            Set(v As Object)
                ' xlHAlignJustify, xlHAlignFill and any other Excel value not matched here become
                ' General.
                Style().Alignment.Horizontal = If(CInt(v) = XlHAlign.xlHAlignCenter, XLAlignmentHorizontalValues.Center, If(CInt(v) = XlHAlign.xlHAlignLeft, XLAlignmentHorizontalValues.Left,
                                                 If(CInt(v) = XlHAlign.xlHAlignRight, XLAlignmentHorizontalValues.Right, XLAlignmentHorizontalValues.General)))
            End Set
        End Property
        Public WriteOnly Property VerticalAlignment As Object
            Set(v As Object)
                ' Any value other than center and top becomes Bottom, Excel's justify and
                ' distributed included.
                Style().Alignment.Vertical = If(CInt(v) = XlVAlign.xlVAlignCenter, XLAlignmentVerticalValues.Center, If(CInt(v) = XlVAlign.xlVAlignTop, XLAlignmentVerticalValues.Top, XLAlignmentVerticalValues.Bottom))
            End Set
        End Property
        Public WriteOnly Property WrapText As Object
            Set(v As Object)
                Style().Alignment.WrapText = CBool(v)
            End Set
        End Property
        ''' <summary>Text angle -90..90 degrees.</summary>
        Public WriteOnly Property Orientation As Object
            Set(v As Object)
                Dim d = CInt(v)
                ' Excel's named orientation constants, such as xlUpward or xlVertical, lie outside
                ' -90..90 and are ignored here.
                If d >= -90 AndAlso d <= 90 Then Style().Alignment.TextRotation = If(d < 0, 90 - d, d)
            End Set
        End Property
        Public Property AddIndent As Object = False
        Public WriteOnly Property IndentLevel As Object
            Set(v As Object)
                Style().Alignment.Indent = CInt(v)
            End Set
        End Property
        Public WriteOnly Property ShrinkToFit As Object
            Set(v As Object)
                Style().Alignment.ShrinkToFit = CBool(v)
            End Set
        End Property
        ''' <summary>Reading order: xlContext (the default), 1 = left-to-right, 2 = right-to-left.</summary>
        Public WriteOnly Property ReadingOrder As Object
            Set(v As Object)
                ' Excel's own xlLTR and xlRTL constants are negative numbers, so they give
                ' ContextDependent here; only 1 and 2 set a direction.
                Style().Alignment.ReadingOrder = If(CInt(v) = 2, XLAlignmentReadingOrderValues.RightToLeft,
                                                    If(CInt(v) = 1, XLAlignmentReadingOrderValues.LeftToRight, XLAlignmentReadingOrderValues.ContextDependent))
            End Set
        End Property
        Public Property MergeCells As Object
            Get
                Return First().IsMerged()
            End Get
            Set(v As Object)
                If CBool(v) Then
                    Merge()
                Else
                    For Each m In Sheet.Ws.MergedRanges.Where(Function(x) x.Intersects(XlRange())).ToList()
                        m.Unmerge()
                    Next
                End If
            End Set
        End Property
        Public Sub Merge(Optional Across As Object = Nothing)
            ' Across is not read: where Excel merges each row separately when it is True, here the
            ' whole block becomes one merged cell.
            XlRange().Merge()
        End Sub

        Public Property ColumnWidth As Object
            Get
                Return Sheet.Ws.Column(C1).Width
            End Get
            Set(v As Object)
                Sheet.Ws.Columns(C1, C2).Width = CDbl(v)
            End Set
        End Property
        Public Property RowHeight As Object
            Get
                Return Sheet.Ws.Row(R1).Height
            End Get
            Set(v As Object)
                ' At most 10,001 rows are set: Cells.RowHeight = 15 sizes rows 1 to 10001, where
                ' Excel sizes every row.
                Sheet.Ws.Rows(R1, Math.Min(R2, R1 + 10000)).Height = CDbl(v)
            End Set
        End Property
        ''' <summary>Fits the columns (or, for whole rows, the rows) to their contents.</summary>
        Public Sub AutoFit()
            If WholeRows() Then Sheet.Ws.Rows(R1, R2).AdjustToContents() Else Sheet.Ws.Columns(C1, C2).AdjustToContents()
        End Sub
        ''' <summary>
        ''' Does nothing, unlike Excel, which makes these cells the selection on the active sheet.
        ''' </summary>
        Public Sub [Select]()
        End Sub

        Public ReadOnly Property Font As Font
            Get
                Return New Font(Me)
            End Get
        End Property
        Public ReadOnly Property Interior As Interior
            Get
                Return New Interior(Me)
            End Get
        End Property
        ''' <summary>Borders(xlEdgeLeft ...) is one edge; Borders alone is every edge and inside line.</summary>
        Public ReadOnly Property Borders(Optional Index As Object = Nothing) As Border
            Get
                If Not IsNumeric(Index) Then Return New Border(Me, {7, 8, 9, 10, 11, 12})
                Return New Border(Me, {CInt(Index)})
            End Get
        End Property

        ''' <summary>Excel colour number (R + G*256 + B*65536) to a ClosedXML colour.</summary>
        Friend Shared Function FromExcelColor(v As Object) As XLColor
            Dim n = CLng(v)
            Return XLColor.FromArgb(CInt(n And &HFF), CInt((n >> 8) And &HFF), CInt((n >> 16) And &HFF))
        End Function
        ''' <summary>Excel ColorIndex (1..56) to a ClosedXML colour; automatic/none gives Nothing.</summary>
        Friend Shared Function FromColorIndex(v As Object) As XLColor
            Dim i = CInt(v)
            Return If(i < 1 OrElse i > 56, Nothing, XLColor.FromIndex(i + 7))
        End Function
    End Class

    Public Class Font
        Private ReadOnly _r As XRange
        Friend Sub New(r As XRange)
            _r = r
        End Sub
        Public Property Bold As Object
            Get
                Return _r.First().Style.Font.Bold
            End Get
            Set(v As Object)
                _r.Style().Font.Bold = CBool(v)
            End Set
        End Property
        Public WriteOnly Property Italic As Object
            Set(v As Object)
                _r.Style().Font.Italic = CBool(v)
            End Set
        End Property
        Public WriteOnly Property Size As Object
            Set(v As Object)
                _r.Style().Font.FontSize = CDbl(v)
            End Set
        End Property
        Public WriteOnly Property Name As Object
            Set(v As Object)
                _r.Style().Font.FontName = CStr(v)
            End Set
        End Property
        Public WriteOnly Property Color As Object
            Set(v As Object)
                _r.Style().Font.FontColor = XRange.FromExcelColor(v)
            End Set
        End Property
        Public WriteOnly Property ColorIndex As Object
            Set(v As Object)
                Dim c = XRange.FromColorIndex(v)
                ' xlColorIndexAutomatic gives Nothing and leaves the font colour as it was, where
                ' Excel resets it to automatic.
                If c IsNot Nothing Then _r.Style().Font.FontColor = c
            End Set
        End Property
    End Class

    ''' <summary>Cell fill. Pattern none clears it; Color / ColorIndex / ThemeColor (+ TintAndShade) give a solid fill.</summary>
    Public Class Interior
        Private ReadOnly _r As XRange
        Private _theme As Object, _tint As Double
        Friend Sub New(r As XRange)
            _r = r
        End Sub
        Private Sub Solid(c As XLColor)
            If c Is Nothing Then Return
            _r.Style().Fill.PatternType = XLFillPatternValues.Solid
            _r.Style().Fill.BackgroundColor = c
        End Sub
        ' Excel's xlThemeColorDark1 is the theme's "Background 1" (white), Light1 its "Text 1".
        Private Sub ApplyTheme()
            If _theme Is Nothing Then Return
            Dim i = CInt(_theme)
            Dim th = If(i <= 4, {XLTheme.Background1, XLTheme.Text1, XLTheme.Background2, XLTheme.Text2}(Math.Max(i, 1) - 1), CType(XLTheme.Accent1 + i - 5, XLTheme))
            Solid(XLColor.FromTheme(th, _tint))
        End Sub
        Public WriteOnly Property Pattern As Object
            Set(v As Object)
                ' Every pattern but none becomes solid, so Excel's hatch and grey patterns, and
                ' xlPatternAutomatic, give a solid fill here.
                _r.Style().Fill.PatternType = If(CInt(v) = XlPattern.xlPatternNone, XLFillPatternValues.None, XLFillPatternValues.Solid)
            End Set
        End Property
        Public Property PatternColorIndex As Object = XlPattern.xlPatternAutomatic
        Public Property PatternTintAndShade As Object = 0
        Public WriteOnly Property ThemeColor As Object
            Set(v As Object)
                _theme = v : ApplyTheme()
            End Set
        End Property
        ''' <summary>Lightens (positive) or darkens (negative) the theme colour.</summary>
        Public WriteOnly Property TintAndShade As Object
            Set(v As Object)
                ' The theme index lives only on this object, and Range.Interior builds a new one
                ' on each access. Setting .Interior.ThemeColor and then .Interior.TintAndShade as
                ' two separate accesses therefore leaves the tint unapplied, while Excel tints the
                ' fill either way.
                _tint = CDbl(v) : ApplyTheme()
            End Set
        End Property
        Public WriteOnly Property Color As Object
            Set(v As Object)
                Solid(XRange.FromExcelColor(v))
            End Set
        End Property
        Public WriteOnly Property ColorIndex As Object
            Set(v As Object)
                If CInt(v) = XlPattern.xlPatternNone Then _r.Style().Fill.PatternType = XLFillPatternValues.None Else Solid(XRange.FromColorIndex(v))
            End Set
        End Property
    End Class

    ''' <summary>One or more edges of a range (Borders(index) or Borders); each setting is drawn at once.</summary>
    Public Class Border
        Private ReadOnly _r As XRange, _edges As Integer()
        ''' <summary>
        ''' Each Borders access starts again from a thin black continuous line, and every setter
        ''' redraws all three settings. Setting Color and then, through a new Borders access, Weight
        ''' turns the line black again; Excel keeps the edge's other settings.
        ''' </summary>
        Private _line As Integer = XlLineStyle.xlContinuous, _weight As Integer = XlBorderWeight.xlThin
        Private _color As XLColor = XLColor.Black
        Friend Sub New(r As XRange, edges As Integer())
            _r = r : _edges = edges
        End Sub

        Private Sub Draw()
            Dim k = XLBorderStyleValues.Thin
            ' A dash, dot or double line ignores the weight, so xlDash with xlMedium draws thin
            ' dashes, where Excel draws medium dashes.
            Select Case _line
                Case XlLineStyle.xlLineStyleNone : k = XLBorderStyleValues.None
                Case XlLineStyle.xlDash : k = XLBorderStyleValues.Dashed
                Case XlLineStyle.xlDot : k = XLBorderStyleValues.Dotted
                Case XlLineStyle.xlDouble : k = XLBorderStyleValues.Double
                Case Else
                    If _weight = XlBorderWeight.xlHairline Then k = XLBorderStyleValues.Hair
                    If _weight = XlBorderWeight.xlMedium Then k = XLBorderStyleValues.Medium
                    If _weight = XlBorderWeight.xlThick Then k = XLBorderStyleValues.Thick
            End Select
            Dim ws = _r.Sheet.Ws, R1 = _r.R1, C1 = _r.C1, R2 = _r.R2, C2 = _r.C2
            For Each e In _edges
                Select Case e
                    Case XlBordersIndex.xlEdgeLeft
                        With ws.Range(R1, C1, R2, C1).Style.Border : .LeftBorder = k : .LeftBorderColor = _color : End With
                    Case XlBordersIndex.xlEdgeRight
                        With ws.Range(R1, C2, R2, C2).Style.Border : .RightBorder = k : .RightBorderColor = _color : End With
                    Case XlBordersIndex.xlEdgeTop
                        With ws.Range(R1, C1, R1, C2).Style.Border : .TopBorder = k : .TopBorderColor = _color : End With
                    Case XlBordersIndex.xlEdgeBottom
                        With ws.Range(R2, C1, R2, C2).Style.Border : .BottomBorder = k : .BottomBorderColor = _color : End With
                    Case XlBordersIndex.xlInsideVertical
                        If C2 > C1 Then
                            With ws.Range(R1, C1, R2, C2 - 1).Style.Border : .RightBorder = k : .RightBorderColor = _color : End With
                        End If
                    Case XlBordersIndex.xlInsideHorizontal
                        If R2 > R1 Then
                            With ws.Range(R1, C1, R2 - 1, C2).Style.Border : .BottomBorder = k : .BottomBorderColor = _color : End With
                        End If
                    Case Else ' the diagonals
                        With ws.Range(R1, C1, R2, C2).Style.Border
                            If e = XlBordersIndex.xlDiagonalDown Then .DiagonalDown = k <> XLBorderStyleValues.None Else .DiagonalUp = k <> XLBorderStyleValues.None
                            If k <> XLBorderStyleValues.None Then .DiagonalBorder = k : .DiagonalBorderColor = _color
                        End With
                End Select
            Next
        End Sub

        Public WriteOnly Property LineStyle As Object
            Set(v As Object)
                _line = CInt(v) : Draw()
            End Set
        End Property
        Public WriteOnly Property Weight As Object
            Set(v As Object)
                _weight = CInt(v) : Draw()
            End Set
        End Property
        Public WriteOnly Property ColorIndex As Object
            Set(v As Object)
                _color = If(XRange.FromColorIndex(v), XLColor.Black) : Draw()
            End Set
        End Property
        Public WriteOnly Property Color As Object
            Set(v As Object)
                _color = XRange.FromExcelColor(v) : Draw()
            End Set
        End Property
        Public Property TintAndShade As Object = 0
    End Class

End Namespace
