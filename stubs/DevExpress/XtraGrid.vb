' Stands in for DevExpress.XtraGrid (GridControl), DevExpress.XtraGrid.Views.Base (BaseView),
' DevExpress.XtraGrid.Views.Grid (GridView, RowStyleEventArgs, options) and DevExpress.XtraGrid.Columns (GridColumn):
' the GridControl is a DataGridView bound to the DataTable; its GridView reads and styles the rows.
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Columns

Namespace DevExpress.XtraGrid
    Public Class GridControl
        Inherits DataGridView
        Private _main As BaseView
        Public ReadOnly Property ViewCollection As New List(Of BaseView)
        Public Property MenuManager As Object
        Public Sub New()
            AllowUserToAddRows = False
            AllowUserToDeleteRows = False
            RowHeadersVisible = False
            BackgroundColor = Color.White
            MainView = New GridView()
        End Sub
        ''' <summary>The view that reads and styles the rows (a GridView).</summary>
        Public Property MainView As BaseView
            Get
                Return _main
            End Get
            Set(value As BaseView)
                _main = value
                If value IsNot Nothing AndAlso value.GridControl IsNot Me Then value.GridControl = Me
            End Set
        End Property
        Public Sub RefreshDataSource()
            Dim t = TryCast(DataSource, DataTable)
            If t IsNot Nothing Then DataSource = Nothing : DataSource = t
            Refresh()
        End Sub
        Protected Overrides Sub OnCellFormatting(e As DataGridViewCellFormattingEventArgs)
            MyBase.OnCellFormatting(e)
            Dim v = TryCast(_main, GridView)
            If v IsNot Nothing AndAlso e.RowIndex >= 0 Then v.StyleCell(e)
        End Sub
    End Class
End Namespace

Namespace DevExpress.XtraGrid.Views.Base
    Public MustInherit Class BaseView
        Inherits Component
        Implements ISupportInitialize
        Private _grid As GridControl
        Public Property Name As String = ""
        Public Property GridControl As GridControl
            Get
                Return _grid
            End Get
            Set(value As GridControl)
                _grid = value
                If value IsNot Nothing AndAlso value.MainView IsNot Me Then value.MainView = Me
            End Set
        End Property
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class
End Namespace

Namespace DevExpress.XtraGrid.Columns
    Public Class OptionsColumn
        Friend Col As DataGridViewColumn
        Public Property AllowEdit As Boolean
            Get
                Return Not Col.ReadOnly
            End Get
            Set(value As Boolean)
                Col.ReadOnly = Not value
            End Set
        End Property
        Public Property [ReadOnly] As Boolean
            Get
                Return Col.ReadOnly
            End Get
            Set(value As Boolean)
                Col.ReadOnly = value
            End Set
        End Property
    End Class
    ''' <summary>A column of the grid (the DataGridView column bound to FieldName).</summary>
    Public Class GridColumn
        Public ReadOnly Property Column As DataGridViewColumn
        Public ReadOnly Property OptionsColumn As New OptionsColumn
        Friend Sub New(c As DataGridViewColumn)
            Column = c : OptionsColumn.Col = c
        End Sub
        Public ReadOnly Property FieldName As String
            Get
                Return Column.DataPropertyName
            End Get
        End Property
        Public Property Caption As String
            Get
                Return Column.HeaderText
            End Get
            Set(value As String)
                Column.HeaderText = value
            End Set
        End Property
        Public Property Visible As Boolean
            Get
                Return Column.Visible
            End Get
            Set(value As Boolean)
                Column.Visible = value
            End Set
        End Property
        Public Property Width As Integer
            Get
                Return Column.Width
            End Get
            Set(value As Integer)
                Column.Width = value
            End Set
        End Property
        Public Sub BestFit()
            Column.DataGridView?.AutoResizeColumn(Column.Index, DataGridViewAutoSizeColumnMode.AllCells)
        End Sub
    End Class
    Public Class GridColumnCollection
        Implements IEnumerable(Of GridColumn)
        Private ReadOnly _v As GridView
        Friend Sub New(v As GridView)
            _v = v
        End Sub
        Private Function Cols() As List(Of GridColumn)
            If _v.GridControl Is Nothing Then Return New List(Of GridColumn)
            ' Each call wraps the grid's current columns in new GridColumn objects, so two lookups
            ' of one column give different instances, unlike the DevExpress collection, which
            ' keeps the same column objects.
            Return _v.GridControl.Columns.Cast(Of DataGridViewColumn).Select(Function(c) New GridColumn(c)).ToList()
        End Function
        Default Public ReadOnly Property Item(index As Integer) As GridColumn
            Get
                Return Cols()(index)
            End Get
        End Property
        Default Public ReadOnly Property Item(fieldName As String) As GridColumn
            Get
                Return ColumnByFieldName(fieldName)
            End Get
        End Property
        Public Function ColumnByFieldName(fieldName As String) As GridColumn
            Return Cols().FirstOrDefault(Function(c) String.Equals(c.FieldName, fieldName, StringComparison.OrdinalIgnoreCase))
        End Function
        Public ReadOnly Property Count As Integer
            Get
                Return Cols().Count
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator(Of GridColumn) Implements IEnumerable(Of GridColumn).GetEnumerator
            Return Cols().GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class
End Namespace

Namespace DevExpress.XtraGrid.Views.Grid
    Public Enum GridMultiSelectMode
        RowSelect
        CellSelect
    End Enum
    Public Enum GridBestFitMode
        [Default]
        Fast
        Full
    End Enum
    ''' <summary>
    ''' The option classes only hold values and nothing in the stub reads them, so Editable,
    ''' MultiSelect, ShowGroupPanel or BestFitMode change nothing here, while in DevExpress they
    ''' govern editing, selection and layout.
    ''' </summary>
    Public Class GridOptionsSelection
        Public Property EnableAppearanceFocusedRow As Boolean = True
        Public Property EnableAppearanceHideSelection As Boolean = True
        Public Property MultiSelect As Boolean
        Public Property MultiSelectMode As GridMultiSelectMode = GridMultiSelectMode.RowSelect
    End Class
    Public Class GridOptionsView
        Public Property BestFitMode As GridBestFitMode = GridBestFitMode.Default
        Public Property ShowGroupPanel As Boolean = True
        Public Property ColumnAutoWidth As Boolean = True
        Public Property ShowIndicator As Boolean = True
    End Class
    Public Class GridOptionsBehavior
        Public Property Editable As Boolean = True
    End Class
    Public Class RowAppearance
        Public Property BackColor As Color = Color.Empty
        Public Property ForeColor As Color = Color.Empty
        Public Property Font As Font
    End Class
    Public Class RowStyleEventArgs
        Inherits EventArgs
        Public ReadOnly Property RowHandle As Integer
        Public ReadOnly Property Appearance As New RowAppearance
        Public Property HighPriority As Boolean
        Public Sub New(rowHandle As Integer)
            Me.RowHandle = rowHandle
        End Sub
    End Class

    ''' <summary>Rows and columns of the GridControl: values by row handle (row index) and field name, row styles.</summary>
    Public Class GridView
        Inherits BaseView
        Public Event RowStyle As EventHandler(Of RowStyleEventArgs)
        Public ReadOnly Property OptionsSelection As New GridOptionsSelection
        Public ReadOnly Property OptionsView As New GridOptionsView
        Public ReadOnly Property OptionsBehavior As New GridOptionsBehavior
        Public ReadOnly Property Columns As GridColumnCollection
        Public Sub New()
            Columns = New GridColumnCollection(Me)
        End Sub
        Public ReadOnly Property DataRowCount As Integer
            Get
                Return If(GridControl Is Nothing, 0, GridControl.Rows.Cast(Of DataGridViewRow).Count(Function(r) Not r.IsNewRow))
            End Get
        End Property
        Public ReadOnly Property RowCount As Integer
            Get
                Return DataRowCount
            End Get
        End Property
        Public Property FocusedRowHandle As Integer
            Get
                Return If(GridControl?.CurrentCell Is Nothing, -1, GridControl.CurrentCell.RowIndex)
            End Get
            Set(value As Integer)
                If value >= 0 AndAlso value < DataRowCount Then GridControl.CurrentCell = GridControl.Rows(value).Cells.Cast(Of DataGridViewCell).FirstOrDefault(Function(c) c.Visible)
            End Set
        End Property
        Private Function CellOf(rowHandle As Integer, fieldName As String) As DataGridViewCell
            Dim c = Columns.ColumnByFieldName(fieldName)
            If c Is Nothing OrElse rowHandle < 0 OrElse rowHandle >= DataRowCount Then Return Nothing
            Return GridControl.Rows(rowHandle).Cells(c.Column.Index)
        End Function
        ''' <summary>The value in a row (0-based) and column (field name); Nothing when either is not there.</summary>
        Public Function GetRowCellValue(rowHandle As Integer, fieldName As String) As Object
            Dim c = CellOf(rowHandle, fieldName)
            Return If(c Is Nothing, Nothing, c.Value)
        End Function
        Public Function GetRowCellValue(rowHandle As Integer, column As GridColumn) As Object
            Return GetRowCellValue(rowHandle, column.FieldName)
        End Function
        Public Sub SetRowCellValue(rowHandle As Integer, fieldName As String, value As Object)
            Dim c = CellOf(rowHandle, fieldName)
            If c IsNot Nothing Then c.Value = value
        End Sub
        Public Function GetDataRow(rowHandle As Integer) As DataRow
            If rowHandle < 0 OrElse rowHandle >= DataRowCount Then Return Nothing
            Return TryCast(GridControl.Rows(rowHandle).DataBoundItem, DataRowView)?.Row
        End Function
        Public Sub BestFitColumns()
            GridControl?.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)
        End Sub
        Public Sub RefreshData()
            GridControl?.Refresh()
        End Sub
        Public Sub PopulateColumns()
            GridControl?.RefreshDataSource()
        End Sub
        Friend Sub StyleCell(e As DataGridViewCellFormattingEventArgs)
            ' RowStyle is raised for each cell being formatted, so a handler runs once per cell of
            ' the row rather than once per row as in DevExpress, and HighPriority is never read.
            If RowStyleEvent Is Nothing Then Return
            Dim a As New RowStyleEventArgs(e.RowIndex)
            RaiseEvent RowStyle(Me, a)
            If Not a.Appearance.BackColor.IsEmpty Then e.CellStyle.BackColor = a.Appearance.BackColor
            If Not a.Appearance.ForeColor.IsEmpty Then e.CellStyle.ForeColor = a.Appearance.ForeColor
            If a.Appearance.Font IsNot Nothing Then e.CellStyle.Font = a.Appearance.Font
        End Sub
    End Class
End Namespace
