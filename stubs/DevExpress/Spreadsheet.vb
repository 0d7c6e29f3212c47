' Stand-in for DevExpress.Spreadsheet (the DevExpress Office File API workbook: IWorkbook, Worksheet, Range,
' DeleteMode), as the basket reports of frmSeleccion use it to fill the Excel report templates.
' It works on a real workbook held by ClosedXML; .xls files are read and written with NPOI (XlsConvert).
' Rows and columns are 0-based here, as in DevExpress. Cell values come back as CellValue (ToString of an
' empty cell is ""). Load and save with New Workbook(), LoadDocument(file or stream or bytes) and
' SaveDocument(file or stream). From the program, write DevExpress.Spreadsheet.DocumentFormat in full: the
' bare name DocumentFormat there means the OpenXml namespace. Charts in a loaded template are not kept.
Imports System.IO
Imports ClosedXML.Excel
Imports XRange = DevExpress.Spreadsheet.Range
Imports XlsConvert = Microsoft.Office.Interop.Excel.XlsConvert

Namespace DevExpress.Spreadsheet

    Public Enum DocumentFormat
        Undefined = 0
        Xlsx = 1
        Xls = 2
    End Enum

    Public Enum DeleteMode
        ShiftCellsUp
        ShiftCellsLeft
        EntireRow
        EntireColumn
    End Enum

    Public Interface IWorkbook
        Inherits IDisposable
        ReadOnly Property Worksheets As WorksheetCollection
        Sub BeginUpdate()
        Sub EndUpdate()
        Function LoadDocument(fileName As String, Optional format As DocumentFormat = DocumentFormat.Undefined) As Boolean
        Function LoadDocument(stream As Stream, Optional format As DocumentFormat = DocumentFormat.Undefined) As Boolean
        Function LoadDocument(buffer As Byte(), Optional format As DocumentFormat = DocumentFormat.Undefined) As Boolean
        Sub SaveDocument(fileName As String, Optional format As DocumentFormat = DocumentFormat.Undefined)
        Sub SaveDocument(stream As Stream, format As DocumentFormat)
    End Interface

    Public Class Workbook
        Implements IWorkbook
        Friend Xl As XLWorkbook
        Private ReadOnly _sheets As WorksheetCollection

        Public Sub New()
            Xl = New XLWorkbook()
            Xl.Worksheets.Add("Sheet1")
            _sheets = New WorksheetCollection(Me)
        End Sub

        Public ReadOnly Property Worksheets As WorksheetCollection Implements IWorkbook.Worksheets
            Get
                Return _sheets
            End Get
        End Property

        ' Updates are applied at once, so the update bracket only has to be accepted.
        Public Sub BeginUpdate() Implements IWorkbook.BeginUpdate
        End Sub
        Public Sub EndUpdate() Implements IWorkbook.EndUpdate
        End Sub

        ''' <summary>Loads .xlsx or .xls (found from the content).</summary>
        Public Function LoadDocument(fileName As String, Optional format As DocumentFormat = DocumentFormat.Undefined) As Boolean Implements IWorkbook.LoadDocument
            Using s = File.OpenRead(fileName)
                Return LoadDocument(s, format)
            End Using
        End Function
        Public Function LoadDocument(stream As Stream, Optional format As DocumentFormat = DocumentFormat.Undefined) As Boolean Implements IWorkbook.LoadDocument
            ' The format argument is ignored and True is returned whenever XlsConvert.Read does
            ' not throw. DevExpress instead reads the document in the format given when one is
            ' passed.
            Xl = XlsConvert.Read(stream)
            Return True
        End Function
        Public Function LoadDocument(buffer As Byte(), Optional format As DocumentFormat = DocumentFormat.Undefined) As Boolean Implements IWorkbook.LoadDocument
            Return LoadDocument(New MemoryStream(buffer), format)
        End Function

        ''' <summary>Saves as .xls when asked (or when the file name ends in .xls), else .xlsx.</summary>
        Public Sub SaveDocument(fileName As String, Optional format As DocumentFormat = DocumentFormat.Undefined) Implements IWorkbook.SaveDocument
            If format = DocumentFormat.Undefined Then format = If(XlsConvert.IsXls(fileName), DocumentFormat.Xls, DocumentFormat.Xlsx)
            Using s = File.Create(fileName)
                SaveDocument(s, format)
            End Using
        End Sub
        Public Sub SaveDocument(stream As Stream, format As DocumentFormat) Implements IWorkbook.SaveDocument
            If format = DocumentFormat.Xls Then XlsConvert.Write(Xl, stream) Else Xl.SaveAs(stream)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Xl.Dispose()
        End Sub
    End Class

    Public Class WorksheetCollection
        Implements IEnumerable
        Private ReadOnly _book As Workbook
        Friend Sub New(book As Workbook)
            _book = book
        End Sub
        Default Public ReadOnly Property Item(name As String) As Worksheet
            Get
                Return New Worksheet(_book.Xl.Worksheet(name))
            End Get
        End Property
        Default Public ReadOnly Property Item(index As Integer) As Worksheet
            Get
                Return New Worksheet(_book.Xl.Worksheet(index + 1))
            End Get
        End Property
        Public ReadOnly Property Count As Integer
            Get
                Return _book.Xl.Worksheets.Count
            End Get
        End Property
        Public Function Add(name As String) As Worksheet
            Return New Worksheet(_book.Xl.Worksheets.Add(name))
        End Function
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _book.Xl.Worksheets.Select(Function(w) New Worksheet(w)).ToList().GetEnumerator()
        End Function
    End Class

    Public Class Worksheet
        Friend ReadOnly Ws As IXLWorksheet
        Friend Sub New(ws As IXLWorksheet)
            Me.Ws = ws
        End Sub

        Public Property Name As String
            Get
                Return Ws.Name
            End Get
            Set(value As String)
                Ws.Name = value
            End Set
        End Property
        Public Property Visible As Boolean
            Get
                Return Ws.Visibility = XLWorksheetVisibility.Visible
            End Get
            Set(value As Boolean)
                Ws.Visibility = If(value, XLWorksheetVisibility.Visible, XLWorksheetVisibility.Hidden)
            End Set
        End Property

        ''' <summary>The cell at 0-based row and column.</summary>
        Public ReadOnly Property Cells(rowIndex As Integer, columnIndex As Integer) As Cell
            Get
                Return New Cell(Ws, rowIndex + 1, columnIndex + 1)
            End Get
        End Property
        ''' <summary>A range by A1 reference, e.g. "A5:L5".</summary>
        Public ReadOnly Property Range(reference As String) As XRange
            Get
                Dim a = Ws.Range(reference).RangeAddress
                Return New XRange(Ws, a.FirstAddress.RowNumber, a.FirstAddress.ColumnNumber, a.LastAddress.RowNumber, a.LastAddress.ColumnNumber)
            End Get
        End Property
        Public ReadOnly Property Rows As RowCollection
            Get
                Return New RowCollection(Ws)
            End Get
        End Property
        Public ReadOnly Property Columns As ColumnCollection
            Get
                Return New ColumnCollection(Ws)
            End Get
        End Property

        ''' <summary>Deletes the cells; ShiftCellsUp / ShiftCellsLeft move the cells below / right in.</summary>
        Public Sub DeleteCells(range As XRange, mode As DeleteMode)
            Select Case mode
                Case DeleteMode.ShiftCellsUp : range.XlRange.Delete(XLShiftDeletedCells.ShiftCellsUp)
                Case DeleteMode.ShiftCellsLeft : range.XlRange.Delete(XLShiftDeletedCells.ShiftCellsLeft)
                Case DeleteMode.EntireRow : Ws.Rows(range.TopRowIndex + 1, range.BottomRowIndex + 1).Delete()
                Case DeleteMode.EntireColumn : Ws.Columns(range.LeftColumnIndex + 1, range.RightColumnIndex + 1).Delete()
            End Select
        End Sub
    End Class

    ''' <summary>A block of cells (kept 1-based inside; the public indexes are 0-based).</summary>
    Public Class Range
        Friend ReadOnly Ws As IXLWorksheet
        Friend ReadOnly R1, C1, R2, C2 As Integer
        Friend Sub New(ws As IXLWorksheet, r1 As Integer, c1 As Integer, r2 As Integer, c2 As Integer)
            Me.Ws = ws : Me.R1 = r1 : Me.C1 = c1 : Me.R2 = r2 : Me.C2 = c2
        End Sub
        Friend ReadOnly Property XlRange As IXLRange
            Get
                Return Ws.Range(R1, C1, R2, C2)
            End Get
        End Property
        Public ReadOnly Property TopRowIndex As Integer
            Get
                Return R1 - 1
            End Get
        End Property
        Public ReadOnly Property BottomRowIndex As Integer
            Get
                Return R2 - 1
            End Get
        End Property
        Public ReadOnly Property LeftColumnIndex As Integer
            Get
                Return C1 - 1
            End Get
        End Property
        Public ReadOnly Property RightColumnIndex As Integer
            Get
                Return C2 - 1
            End Get
        End Property
        Public Function GetReferenceA1() As String
            Return XlRange.RangeAddress.ToStringRelative()
        End Function

        ''' <summary>The first cell's value as a CellValue; setting writes every cell of the range.</summary>
        Public Property Value As Object
            Get
                Return New CellValue(Ws.Cell(R1, C1))
            End Get
            Set(v As Object)
                If TypeOf v Is CellValue Then v = CType(v, CellValue).Raw
                For Each c In XlRange.Cells()
                    Global.Microsoft.Office.Interop.Excel.Range.SetCell(c, v)
                Next
            End Set
        End Property

        ''' <summary>"=..." for a formula cell, else the value as text; setting "=..." puts a formula.</summary>
        Public Property Formula As String
            Get
                Dim c = Ws.Cell(R1, C1)
                Return If(c.HasFormula, "=" & c.FormulaA1, c.GetString())
            End Get
            Set(v As String)
                If v IsNot Nothing AndAlso v.StartsWith("=") Then
                    For Each c In XlRange.Cells()
                        c.FormulaA1 = v.Substring(1)
                    Next
                Else
                    Value = If(IsNumeric(v), CObj(CDbl(v)), v)
                End If
            End Set
        End Property
        Public Property NumberFormat As String
            Get
                Return Ws.Cell(R1, C1).Style.NumberFormat.Format
            End Get
            Set(v As String)
                XlRange.Style.NumberFormat.Format = v
            End Set
        End Property
    End Class

    Public Class Cell
        Inherits XRange
        Friend Sub New(ws As IXLWorksheet, r As Integer, c As Integer)
            MyBase.New(ws, r, c, r, c)
        End Sub
        Public ReadOnly Property RowIndex As Integer
            Get
                Return TopRowIndex
            End Get
        End Property
        Public ReadOnly Property ColumnIndex As Integer
            Get
                Return LeftColumnIndex
            End Get
        End Property
    End Class

    ''' <summary>A cell's value: empty, number, text, boolean or date. ToString gives the plain text ("" when empty).</summary>
    Public Class CellValue
        Friend ReadOnly Raw As Object
        Friend Sub New(c As IXLCell)
            Raw = Global.Microsoft.Office.Interop.Excel.Range.ToObject(c)
        End Sub
        Public ReadOnly Property IsEmpty As Boolean
            Get
                Return Raw Is Nothing
            End Get
        End Property
        Public ReadOnly Property IsNumeric As Boolean
            Get
                Return TypeOf Raw Is Double
            End Get
        End Property
        Public ReadOnly Property IsText As Boolean
            Get
                Return TypeOf Raw Is String
            End Get
        End Property
        Public ReadOnly Property IsBoolean As Boolean
            Get
                Return TypeOf Raw Is Boolean
            End Get
        End Property
        Public ReadOnly Property IsDateTime As Boolean
            Get
                Return TypeOf Raw Is Date
            End Get
        End Property
        Public ReadOnly Property NumericValue As Double
            Get
                Return If(IsDateTime, CDate(Raw).ToOADate(), If(IsNumeric, CDbl(Raw), 0.0))
            End Get
        End Property
        Public ReadOnly Property TextValue As String
            Get
                Return If(IsText, CStr(Raw), Nothing)
            End Get
        End Property
        Public ReadOnly Property BooleanValue As Boolean
            Get
                Return IsBoolean AndAlso CBool(Raw)
            End Get
        End Property
        Public ReadOnly Property DateTimeValue As Date
            Get
                Return If(IsDateTime, CDate(Raw), Date.FromOADate(NumericValue))
            End Get
        End Property
        Public Overrides Function ToString() As String
            Return If(Raw Is Nothing, "", Convert.ToString(Raw, Globalization.CultureInfo.CurrentCulture))
        End Function
    End Class

    Public Class RowCollection
        Private ReadOnly _ws As IXLWorksheet
        Friend Sub New(ws As IXLWorksheet)
            _ws = ws
        End Sub
        Default Public ReadOnly Property Item(index As Integer) As Row
            Get
                Return New Row(_ws.Row(index + 1))
            End Get
        End Property
        ''' <summary>Deletes rows (0-based); the rows below move up.</summary>
        Public Sub Remove(index As Integer, Optional count As Integer = 1)
            _ws.Rows(index + 1, index + count).Delete()
        End Sub
        Public Sub Insert(index As Integer, Optional count As Integer = 1)
            _ws.Row(index + 1).InsertRowsAbove(count)
        End Sub
    End Class

    Public Class Row
        Private ReadOnly _r As IXLRow
        Friend Sub New(r As IXLRow)
            _r = r
        End Sub
        Public Property Visible As Boolean
            Get
                Return Not _r.IsHidden
            End Get
            Set(value As Boolean)
                If value Then _r.Unhide() Else _r.Hide()
            End Set
        End Property
        Public ReadOnly Property Index As Integer
            Get
                Return _r.RowNumber() - 1
            End Get
        End Property
    End Class

    Public Class ColumnCollection
        Private ReadOnly _ws As IXLWorksheet
        Friend Sub New(ws As IXLWorksheet)
            _ws = ws
        End Sub
        Default Public ReadOnly Property Item(index As Integer) As Column
            Get
                Return New Column(_ws.Column(index + 1))
            End Get
        End Property
        ''' <summary>Deletes columns (0-based); the columns to the right move left.</summary>
        Public Sub Remove(index As Integer, Optional count As Integer = 1)
            _ws.Columns(index + 1, index + count).Delete()
        End Sub
    End Class

    Public Class Column
        Private ReadOnly _c As IXLColumn
        Friend Sub New(c As IXLColumn)
            _c = c
        End Sub
        Public Property Visible As Boolean
            Get
                Return Not _c.IsHidden
            End Get
            Set(value As Boolean)
                If value Then _c.Unhide() Else _c.Hide()
            End Set
        End Property
        ''' <summary>
        ''' Width is ClosedXML's column width, which is measured in characters. DevExpress
        ''' Column.Width is measured in the workbook's unit of measure, which is document units
        ''' unless it is changed, so a number copied from DevExpress code gives a different width
        ''' here.
        ''' </summary>
        Public Property Width As Double
            Get
                Return _c.Width
            End Get
            Set(value As Double)
                _c.Width = value
            End Set
        End Property
    End Class

End Namespace
