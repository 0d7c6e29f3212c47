' Stands in for DevExpress.XtraPivotGrid (PivotGridControl, PivotGridField, their cells, options and events),
' DevExpress.XtraPivotGrid.Data, DevExpress.XtraPivotGrid.Customization and DevExpress.Data.PivotGrid.
' The control pivots its DataTable for real (row x column field values, sums or custom summaries, totals and
' grand totals, filters, sorting, collapsing) and shows the result in a DataGridView.
Imports System.IO
Imports System.Globalization
Imports DevExpress.Utils
Imports DevExpress.Data.PivotGrid
Imports DevExpress.XtraPivotGrid.Data
Imports DevExpress.XtraEditors.Repository

Namespace DevExpress.Data.PivotGrid
    ''' <summary>
    ''' The library's PivotSummaryType also holds StdDev, StdDevp, Var and Varp, which are missing
    ''' here, so Custom does not have the library's integer value; SavePivotGridToFile writes that
    ''' integer.
    ''' </summary>
    Public Enum PivotSummaryType
        Count
        Sum
        Min
        Max
        Average
        Custom
    End Enum
End Namespace

Namespace DevExpress.XtraPivotGrid
    Public Enum PivotArea
        RowArea
        ColumnArea
        FilterArea
        DataArea
    End Enum
    Public Enum PivotGridValueType
        Value
        Total
        GrandTotal
        CustomTotal
    End Enum
    Public Enum PivotFilterType
        Excluded
        Included
    End Enum
    Public Enum PivotSortOrder
        Ascending
        Descending
    End Enum
    Public Enum PivotChartFieldValuesProvideMode
        [Default]
        Value
        DisplayText
    End Enum

    ''' <summary>Filter of a field: Included = only these values, Excluded = all but these. Clear shows all.</summary>
    Public Class PivotGridFieldFilterValues
        Friend Owner As PivotGridField
        Private ReadOnly _vals As New List(Of Object)
        Private _type As PivotFilterType = PivotFilterType.Excluded
        Public Property FilterType As PivotFilterType
            Get
                Return _type
            End Get
            Set(value As PivotFilterType)
                _type = value : Changed()
            End Set
        End Property
        Public ReadOnly Property Count As Integer
            Get
                Return _vals.Count
            End Get
        End Property
        Public ReadOnly Property Values As Object()
            Get
                Return _vals.ToArray()
            End Get
        End Property
        ''' <summary>True when the filter hides something.</summary>
        Public ReadOnly Property HasFilter As Boolean
            Get
                Return _type = PivotFilterType.Included OrElse _vals.Count > 0
            End Get
        End Property
        Public Sub Add(value As Object)
            If Not Contains(value) Then _vals.Add(value)
            Changed()
        End Sub
        Public Sub Remove(value As Object)
            _vals.RemoveAll(Function(v) PivotGridControl.KeyOf(v) = PivotGridControl.KeyOf(value))
            Changed()
        End Sub
        Public Sub Clear()
            _vals.Clear() : _type = PivotFilterType.Excluded : Changed()
        End Sub
        Public Sub ShowAll()
            Clear()
        End Sub
        Public Sub SetValues(values As Object(), filterType As PivotFilterType)
            _vals.Clear()
            For Each v In values
                If Not Contains(v) Then _vals.Add(v)
            Next
            _type = filterType : Changed()
        End Sub
        Public Function Contains(value As Object) As Boolean
            Dim k = PivotGridControl.KeyOf(value)
            Return _vals.Exists(Function(v) PivotGridControl.KeyOf(v) = k)
        End Function
        Friend Function Passes(value As Object) As Boolean
            Return Contains(value) = (_type = PivotFilterType.Included)
        End Function
        Private Sub Changed()
            If Owner IsNot Nothing Then Owner.Changed()
        End Sub
    End Class

    Public Class PivotGridFieldOptions
        ''' <summary>
        ''' Nothing in this stub reads AllowDrag, AllowExpand, AllowFilter, AllowSort or
        ''' ShowGrandTotal; only ShowTotals is used. The library uses these flags to block dragging,
        ''' expanding, filtering and sorting by the user and to hide the field's grand total.
        ''' </summary>
        Public Property AllowDrag As Boolean = True
        Public Property AllowExpand As Boolean = True
        Public Property AllowFilter As Boolean = True
        Public Property AllowSort As Boolean = True
        Public Property ShowGrandTotal As Boolean = True
        ''' <summary>Whether this (outer) field shows subtotals; read at the next recalculation.</summary>
        Public Property ShowTotals As Boolean = True
    End Class
    ''' <summary>Sort a field's values by the summary of a data field (Field, or FieldName/caption).</summary>
    Public Class PivotGridFieldSortBySummaryInfo
        Friend Owner As PivotGridField
        Private _f As PivotGridField, _n As String = ""
        Public Property Field As PivotGridField
            Get
                Return _f
            End Get
            Set(value As PivotGridField)
                _f = value : If Owner IsNot Nothing Then Owner.Changed()
            End Set
        End Property
        Public Property FieldName As String
            Get
                Return _n
            End Get
            Set(value As String)
                _n = If(value, "") : If Owner IsNot Nothing Then Owner.Changed()
            End Set
        End Property
        ''' <summary>When not empty, the sorting summary counts only the source rows whose condition fields hold these values.</summary>
        Public ReadOnly Property Conditions As New PivotGridFieldSortConditionCollection(Me)
        Public Sub Reset()
            _f = Nothing : _n = ""
            If Conditions.Count > 0 Then Conditions.Clear() Else If Owner IsNot Nothing Then Owner.Changed()
        End Sub
    End Class
    ''' <summary>Sort by summary only over the rows where Field equals Value (e.g. within one column).</summary>
    Public Class PivotGridFieldSortCondition
        Public ReadOnly Property Field As PivotGridField
        Public ReadOnly Property Value As Object
        Public Sub New(field As PivotGridField, value As Object)
            Me.Field = field : Me.Value = value
        End Sub
    End Class
    Public Class PivotGridFieldSortConditionCollection
        Inherits ObjectModel.Collection(Of PivotGridFieldSortCondition)
        Private ReadOnly _info As PivotGridFieldSortBySummaryInfo
        Friend Sub New(info As PivotGridFieldSortBySummaryInfo)
            _info = info
        End Sub
        Private Sub Changed()
            If _info.Owner IsNot Nothing Then _info.Owner.Changed()
        End Sub
        Protected Overrides Sub InsertItem(index As Integer, item As PivotGridFieldSortCondition)
            MyBase.InsertItem(index, item) : Changed()
        End Sub
        Protected Overrides Sub SetItem(index As Integer, item As PivotGridFieldSortCondition)
            MyBase.SetItem(index, item) : Changed()
        End Sub
        Protected Overrides Sub RemoveItem(index As Integer)
            MyBase.RemoveItem(index) : Changed()
        End Sub
        Protected Overrides Sub ClearItems()
            Dim had = Count > 0
            MyBase.ClearItems()
            If had Then Changed()
        End Sub
    End Class

    Public Class PivotGridField
        Friend Owner As PivotGridControl
        Friend Order As Integer
        Private _pending As Integer = -1
        Private _area As PivotArea = PivotArea.FilterArea
        Private _visible As Boolean = True
        Private _sort As PivotSortOrder = PivotSortOrder.Ascending
        Private _summary As PivotSummaryType = PivotSummaryType.Sum
        Private _top As Integer
        Private _fieldName As String = ""
        Friend CollapsedAll As Boolean
        Friend ReadOnly PathState As New Dictionary(Of String, Boolean)
        Friend ReadOnly ValueState As New Dictionary(Of String, Boolean)

        Public Sub New()
            FilterValues.Owner = Me : SortBySummaryInfo.Owner = Me
        End Sub
        Public Sub New(fieldName As String, area As PivotArea)
            Me.New()
            _fieldName = fieldName : _area = area
        End Sub

        Public Property Name As String = ""
        Public Property Caption As String = ""
        Public Property Tag As Object
        ''' <summary>
        ''' Width is stored and saved but never applied to a DisplayGrid column, unlike the library,
        ''' where it sets the width of the field's column.
        ''' </summary>
        Public Property Width As Integer = 100
        Public Property MinWidth As Integer = 20
        ''' <summary>
        ''' Ignored here: AddLevel drops the values past TopValueCount and never adds the library's
        ''' "Others" item that gathers them.
        ''' </summary>
        Public Property TopValueShowOthers As Boolean
        Public Property FieldEdit As RepositoryItem
        Public ReadOnly Property CellFormat As New FormatInfo
        Public ReadOnly Property ValueFormat As New FormatInfo
        Public ReadOnly Property Options As New PivotGridFieldOptions
        Public ReadOnly Property FilterValues As New PivotGridFieldFilterValues
        Public ReadOnly Property SortBySummaryInfo As New PivotGridFieldSortBySummaryInfo

        Public Property FieldName As String
            Get
                Return _fieldName
            End Get
            Set(value As String)
                _fieldName = If(value, "") : Changed()
            End Set
        End Property
        Public Property Area As PivotArea
            Get
                Return _area
            End Get
            Set(value As PivotArea)
                If value = _area Then Return
                _area = value
                If Owner IsNot Nothing Then Order = Owner.MaxOrder(value) + 1
                Changed()
            End Set
        End Property
        ''' <summary>Position among the visible fields of the area (-1 when hidden). Setting it moves the field there.</summary>
        Public Property AreaIndex As Integer
            Get
                If Owner Is Nothing Then Return _pending
                Return Owner.GetFieldsByArea(_area).IndexOf(Me)
            End Get
            Set(value As Integer)
                If Owner Is Nothing Then _pending = value : Return
                Dim l = Owner.GetFieldsByArea(_area)
                l.Remove(Me)
                l.Insert(Math.Max(0, Math.Min(value, l.Count)), Me)
                For i = 0 To l.Count - 1
                    l(i).Order = i
                Next
                Changed()
            End Set
        End Property
        Public Property Visible As Boolean
            Get
                Return _visible
            End Get
            Set(value As Boolean)
                _visible = value : Changed()
            End Set
        End Property
        Public Property SortOrder As PivotSortOrder
            Get
                Return _sort
            End Get
            Set(value As PivotSortOrder)
                _sort = value : Changed()
            End Set
        End Property
        Public Property SummaryType As PivotSummaryType
            Get
                Return _summary
            End Get
            Set(value As PivotSummaryType)
                _summary = value : Changed()
            End Set
        End Property
        ''' <summary>Shows only the first N values (after sorting) of this field in each group; 0 = all.</summary>
        Public Property TopValueCount As Integer
            Get
                Return _top
            End Get
            Set(value As Integer)
                _top = value : Changed()
            End Set
        End Property
        Public ReadOnly Property Index As Integer
            Get
                Return If(Owner Is Nothing, -1, Owner.Fields.IndexOf(Me))
            End Get
        End Property
        Public ReadOnly Property PivotGrid As PivotGridControl
            Get
                Return Owner
            End Get
        End Property

        Friend Sub Attach(o As PivotGridControl)
            Owner = o
            Order = o.MaxOrder(_area) + 1
            If _pending >= 0 Then AreaIndex = _pending : _pending = -1
        End Sub
        Friend Sub Changed()
            If Owner IsNot Nothing Then Owner.OnLayoutChanged()
        End Sub
        Friend Function ValueOf(r As DataRow) As Object
            Dim i = r.Table.Columns.IndexOf(_fieldName)
            If i < 0 Then Return Nothing
            Dim v = r(i)
            Return If(IsDBNull(v), Nothing, v)
        End Function
        Friend Function IsCollapsed(pathKey As String, valueKey As String) As Boolean
            Dim b As Boolean
            If PathState.TryGetValue(pathKey, b) OrElse ValueState.TryGetValue(valueKey, b) Then Return b
            Return CollapsedAll
        End Function

        Public Function GetDisplayText(value As Object) As String
            Return ValueFormat.GetDisplayText(value)
        End Function
        ''' <summary>The values of this field that pass its own filter, sorted.</summary>
        Public Function GetVisibleValues() As List(Of Object)
            Return GetUniqueValues().Where(Function(v) Not FilterValues.HasFilter OrElse FilterValues.Passes(v)).ToList()
        End Function
        ''' <summary>All distinct values of this field in the data source, sorted.</summary>
        Public Function GetUniqueValues() As List(Of Object)
            Dim seen As New Dictionary(Of String, Object)
            If Owner IsNot Nothing Then
                For Each r In Owner.SourceRows()
                    Dim v = ValueOf(r), k = PivotGridControl.KeyOf(v)
                    If Not seen.ContainsKey(k) Then seen(k) = v
                Next
            End If
            Dim l = seen.Values.ToList()
            l.Sort(AddressOf PivotGridControl.CompareValues)
            Return l
        End Function
        Public Sub CollapseAll()
            SetAll(True)
        End Sub
        Public Sub ExpandAll()
            SetAll(False)
        End Sub
        Private Sub SetAll(c As Boolean)
            CollapsedAll = c : PathState.Clear() : ValueState.Clear() : Changed()
        End Sub
        Public Sub CollapseValue(value As Object)
            ValueState(PivotGridControl.KeyOf(value)) = True : Changed()
        End Sub
        Public Sub ExpandValue(value As Object)
            ValueState(PivotGridControl.KeyOf(value)) = False : Changed()
        End Sub
        Public Sub BestFit()
            If Owner IsNot Nothing Then Owner.BestFit()
        End Sub
        Public Overrides Function ToString() As String
            Return If(String.IsNullOrEmpty(Caption), If(String.IsNullOrEmpty(_fieldName), Name, _fieldName), Caption)
        End Function
    End Class

    Public Class PivotGridFieldCollection
        Inherits ObjectModel.Collection(Of PivotGridField)
        Private ReadOnly _owner As PivotGridControl
        Friend Sub New(owner As PivotGridControl)
            _owner = owner
        End Sub
        Protected Overrides Sub InsertItem(index As Integer, item As PivotGridField)
            MyBase.InsertItem(index, item)
            item.Attach(_owner)
            _owner.OnLayoutChanged()
        End Sub
        Protected Overrides Sub RemoveItem(index As Integer)
            Me(index).Owner = Nothing
            MyBase.RemoveItem(index)
            _owner.OnLayoutChanged()
        End Sub
        Protected Overrides Sub ClearItems()
            For Each f In Me
                f.Owner = Nothing
            Next
            MyBase.ClearItems()
            _owner.OnLayoutChanged()
        End Sub
        Public Overloads Function Add(fieldName As String, area As PivotArea) As PivotGridField
            Dim f As New PivotGridField(fieldName, area)
            Add(f)
            Return f
        End Function
        Public Sub AddRange(fields As PivotGridField())
            _owner.BeginUpdate()
            For Each f In fields
                Add(f)
            Next
            _owner.EndUpdate()
        End Sub
        ''' <summary>The field with this FieldName (else Name, else Caption), or Nothing.</summary>
        Default Public Overloads ReadOnly Property Item(fieldName As String) As PivotGridField
            Get
                Return GetFieldByName(fieldName)
            End Get
        End Property
        Public Function GetFieldByName(name As String) As PivotGridField
            Return If(Me.FirstOrDefault(Function(f) f.FieldName = name),
                   If(Me.FirstOrDefault(Function(f) f.Name = name), Me.FirstOrDefault(Function(f) f.Caption = name)))
        End Function
        Public Function GetVisibleFieldCount(area As PivotArea) As Integer
            Return _owner.GetFieldsByArea(area).Count
        End Function
    End Class

    ''' <summary>One row or column of the pivot: a field value (Level = depth), a subtotal or the grand total.</summary>
    Friend Class PItem
        Public Type As PivotGridValueType = PivotGridValueType.GrandTotal
        Public Level As Integer = -1
        Public Path As Object() = {}
        Public Keys As String() = {}
    End Class
    ''' <summary>A cell of the laid-out pivot as shown and exported.
    ''' Kind: 0 empty, 1 field caption, 2 field value, 3 data cell, 4 total data cell.</summary>
    Friend Class LCell
        Public Text As String = ""
        Public Value As Object
        Public Kind As Integer
        Public Span As Integer = 1
        Public Merged As Boolean
        Public Format As String = ""
        Public Right As Boolean
        Public CellCol As Integer = -1, CellRow As Integer = -1
        Public Item As PItem, Lvl As Integer, IsRow As Boolean
    End Class

    Public Class PivotGridOptionsView
        Friend Owner As PivotGridControl
        Private _rt As Boolean = True, _ct As Boolean = True, _rgt As Boolean = True, _cgt As Boolean = True, _single As Boolean
        Public Property ShowRowTotals As Boolean
            Get
                Return _rt
            End Get
            Set(value As Boolean)
                _rt = value : Owner.OnLayoutChanged()
            End Set
        End Property
        Public Property ShowColumnTotals As Boolean
            Get
                Return _ct
            End Get
            Set(value As Boolean)
                _ct = value : Owner.OnLayoutChanged()
            End Set
        End Property
        Public Property ShowRowGrandTotals As Boolean
            Get
                Return _rgt
            End Get
            Set(value As Boolean)
                _rgt = value : Owner.OnLayoutChanged()
            End Set
        End Property
        Public Property ShowColumnGrandTotals As Boolean
            Get
                Return _cgt
            End Get
            Set(value As Boolean)
                _cgt = value : Owner.OnLayoutChanged()
            End Set
        End Property
        ''' <summary>Shows a subtotal also for a group holding a single inner value (off by default).</summary>
        Public Property ShowTotalsForSingleValues As Boolean
            Get
                Return _single
            End Get
            Set(value As Boolean)
                _single = value : Owner.OnLayoutChanged()
            End Set
        End Property
        Public Property ShowGrandTotalsForSingleValues As Boolean
        ''' <summary>
        ''' Like ShowDataHeaders, ShowFilterHeaders, ShowFilterSeparatorBar,
        ''' ShowGrandTotalsForSingleValues and ShowCustomTotalsForSingleValues, this is only stored.
        ''' RefreshView always builds the layout with every header line, whereas the library hides
        ''' those header areas when they are turned off.
        ''' </summary>
        Public Property ShowColumnHeaders As Boolean = True
        Public Property ShowRowHeaders As Boolean = True
        Public Property ShowDataHeaders As Boolean = True
        Public Property ShowFilterHeaders As Boolean = True
        Public Property ShowFilterSeparatorBar As Boolean = True
        Public Property ShowCustomTotalsForSingleValues As Boolean
    End Class
    ''' <summary>What prints and exports show (Default = True).</summary>
    Public Class PivotGridOptionsPrint
        Public Property PrintFilterHeaders As DefaultBoolean = DefaultBoolean.Default
        Public Property PrintDataHeaders As DefaultBoolean = DefaultBoolean.Default
        Public Property PrintColumnHeaders As DefaultBoolean = DefaultBoolean.Default
        Public Property PrintRowHeaders As DefaultBoolean = DefaultBoolean.Default
        Public Property PrintHorzLines As DefaultBoolean = DefaultBoolean.Default
        Public Property PrintVertLines As DefaultBoolean = DefaultBoolean.Default
        Public Property PrintHeadersOnEveryPage As Boolean = True
        Public Property UsePrintAppearance As Boolean
    End Class
    ''' <summary>How GetChartData hands the cells to a chart.</summary>
    ''' <summary>Changing any option raises the grid's ChartDataChanged.</summary>
    Public Class PivotGridOptionsChartDataSource
        Friend Owner As PivotGridControl
        Private _b() As Boolean = {True, True, False, False, False, False}, _m As PivotChartFieldValuesProvideMode, _n(1) As Integer
        Private Sub SetV(Of T)(ByRef f As T, v As T)
            If Equals(f, v) Then Return
            f = v
            If Owner IsNot Nothing Then Owner.OnChartOptionsChanged()
        End Sub
        Public Property SelectionOnly As Boolean
            Get
                Return _b(0)
            End Get
            Set(v As Boolean)
                SetV(_b(0), v)
            End Set
        End Property
        Public Property ProvideDataByColumns As Boolean
            Get
                Return _b(1)
            End Get
            Set(v As Boolean)
                SetV(_b(1), v)
            End Set
        End Property
        Public Property ProvideColumnTotals As Boolean
            Get
                Return _b(2)
            End Get
            Set(v As Boolean)
                SetV(_b(2), v)
            End Set
        End Property
        Public Property ProvideRowTotals As Boolean
            Get
                Return _b(3)
            End Get
            Set(v As Boolean)
                SetV(_b(3), v)
            End Set
        End Property
        Public Property ProvideColumnGrandTotals As Boolean
            Get
                Return _b(4)
            End Get
            Set(v As Boolean)
                SetV(_b(4), v)
            End Set
        End Property
        Public Property ProvideRowGrandTotals As Boolean
            Get
                Return _b(5)
            End Get
            Set(v As Boolean)
                SetV(_b(5), v)
            End Set
        End Property
        Public Property FieldValuesProvideMode As PivotChartFieldValuesProvideMode
            Get
                Return _m
            End Get
            Set(v As PivotChartFieldValuesProvideMode)
                SetV(_m, v)
            End Set
        End Property
        Public Property MaxAllowedSeriesCount As Integer
            Get
                Return _n(0)
            End Get
            Set(v As Integer)
                SetV(_n(0), v)
            End Set
        End Property
        Public Property MaxAllowedPointCountInSeries As Integer
            Get
                Return _n(1)
            End Get
            Set(v As Integer)
                SetV(_n(1), v)
            End Set
        End Property
    End Class
    Public Class PivotGridOptionsCustomization
        ''' <summary>
        ''' None of these flags is read in this stub, whereas the library uses them to stop the user
        ''' from dragging, expanding, filtering, sorting or editing the prefilter.
        ''' </summary>
        Public Property AllowDrag As Boolean = True
        Public Property AllowExpand As Boolean = True
        Public Property AllowFilter As Boolean = True
        Public Property AllowSort As Boolean = True
        Public Property AllowPrefilter As Boolean = True
    End Class
    Public Class PivotGridOptionsBehavior
        ''' <summary>
        ''' This is a plain Integer that nothing reads; the library uses an enumeration here, and it
        ''' steers how BestFit measures.
        ''' </summary>
        Public Property BestFitMode As Integer
        Public Property ApplyBestFitOnFieldDragging As Boolean
    End Class
    Public Class PivotGridOptionsSelection
        ''' <summary>
        ''' MultiSelect and CellSelection are not read; DisplayGrid's selection stays as the
        ''' constructor sets it, whatever these hold.
        ''' </summary>
        Public Property MultiSelect As Boolean = True
        Public Property CellSelection As Boolean = True
    End Class

    ''' <summary>A pivot cell: indexes, value, value types of its row and column, and the field values on its axes.</summary>
    Public Class PivotCellEventArgs
        Inherits EventArgs
        Friend ReadOnly Grid As PivotGridControl
        Private _value As Object
        Public ReadOnly Property ColumnIndex As Integer
        Public ReadOnly Property RowIndex As Integer
        Friend Sub New(grid As PivotGridControl, columnIndex As Integer, rowIndex As Integer)
            Me.Grid = grid : Me.ColumnIndex = columnIndex : Me.RowIndex = rowIndex
            _value = grid.Values(rowIndex, columnIndex)
        End Sub
        Friend ReadOnly Property RowItem As PItem
            Get
                Return Grid.RowItems(RowIndex)
            End Get
        End Property
        Friend ReadOnly Property ColItem As PItem
            Get
                Return Grid.ColItems(ColumnIndex \ Math.Max(1, Grid.DataF.Count))
            End Get
        End Property
        Public Overridable Property Value As Object
            Get
                Return _value
            End Get
            Set(value As Object)
                _value = value
            End Set
        End Property
        Public ReadOnly Property DisplayText As String
            Get
                Return Grid.FormatCell(_value, DataField)
            End Get
        End Property
        Public ReadOnly Property DataField As PivotGridField
            Get
                Return If(Grid.DataF.Count = 0, Nothing, Grid.DataF(ColumnIndex Mod Grid.DataF.Count))
            End Get
        End Property
        Public ReadOnly Property RowValueType As PivotGridValueType
            Get
                Return RowItem.Type
            End Get
        End Property
        Public ReadOnly Property ColumnValueType As PivotGridValueType
            Get
                Return ColItem.Type
            End Get
        End Property
        ''' <summary>The innermost row field of this cell's row (Nothing on the grand total).</summary>
        Public ReadOnly Property RowField As PivotGridField
            Get
                Return If(RowItem.Level < 0, Nothing, Grid.RowF(RowItem.Level))
            End Get
        End Property
        Public ReadOnly Property ColumnField As PivotGridField
            Get
                Return If(ColItem.Level < 0, Nothing, Grid.ColF(ColItem.Level))
            End Get
        End Property
        Public ReadOnly Property RowFieldIndex As Integer
            Get
                Return RowItem.Level
            End Get
        End Property
        Public ReadOnly Property ColumnFieldIndex As Integer
            Get
                Return ColItem.Level
            End Get
        End Property
        ''' <summary>The value of a row or column field for this cell, or Nothing when the field is not on its path.</summary>
        Public Function GetFieldValue(field As PivotGridField) As Object
            Dim i = Grid.RowF.IndexOf(field)
            If i >= 0 Then Return If(i <= RowItem.Level, RowItem.Path(i), Nothing)
            i = Grid.ColF.IndexOf(field)
            If i >= 0 Then Return If(i <= ColItem.Level, ColItem.Path(i), Nothing)
            Return Nothing
        End Function
        Public Function GetColumnFields() As PivotGridField()
            Return Grid.ColF.Take(ColItem.Level + 1).ToArray()
        End Function
        Public Function GetRowFields() As PivotGridField()
            Return Grid.RowF.Take(RowItem.Level + 1).ToArray()
        End Function
        Public Function CreateDrillDownDataSource() As PivotDrillDownDataSource
            Return New PivotDrillDownDataSource(Grid.CellRowsOf(RowIndex, ColumnIndex \ Math.Max(1, Grid.DataF.Count)), Grid)
        End Function
    End Class
    ''' <summary>Raised for every cell after its summary; set Value to change what the cell holds.</summary>
    Public Class PivotCellValueEventArgs
        Inherits PivotCellEventArgs
        Friend Sub New(grid As PivotGridControl, c As Integer, r As Integer)
            MyBase.New(grid, c, r)
        End Sub
    End Class
    Public Class PivotCustomDrawCellBaseEventArgs
        Inherits PivotCellEventArgs
        ''' <summary>
        ''' Handled and Bounds are never set or read, and Graphics stays Nothing. OnCellFormatting
        ''' raises the event and applies only the Appearance colors, font and horizontal alignment,
        ''' while the library hands handlers the drawing surface and the cell bounds and lets
        ''' Handled skip its own painting.
        ''' </summary>
        Public Property Handled As Boolean
        Public Property Bounds As Rectangle
        Friend Sub New(grid As PivotGridControl, c As Integer, r As Integer)
            MyBase.New(grid, c, r)
        End Sub
    End Class
    Public Class PivotCustomDrawCellEventArgs
        Inherits PivotCustomDrawCellBaseEventArgs
        Public ReadOnly Property Appearance As New AppearanceObject
        Public Property Graphics As Graphics
        Friend Sub New(grid As PivotGridControl, c As Integer, r As Integer)
            MyBase.New(grid, c, r)
        End Sub
    End Class
    ''' <summary>Raised for cells of fields with a FieldEdit: Value is what the editor shows.</summary>
    Public Class CustomEditValueEventArgs
        Inherits EventArgs
        Public Property Value As Object
        Public ReadOnly Property DataField As PivotGridField
        Public ReadOnly Property CellInfo As PivotCellEventArgs
        Friend Sub New(ci As PivotCellEventArgs, value As Object)
            CellInfo = ci : DataField = ci.DataField : Me.Value = value
        End Sub
    End Class
    ''' <summary>Raised for each cell of a data field whose SummaryType is Custom; set CustomValue.</summary>
    Public Class PivotGridCustomSummaryEventArgs
        Inherits EventArgs
        Private ReadOnly _rows As List(Of DataRow), _grid As PivotGridControl
        Public ReadOnly Property DataField As PivotGridField
        Public ReadOnly Property RowField As PivotGridField
        Public ReadOnly Property ColumnField As PivotGridField
        Public ReadOnly Property RowFieldValue As Object
        Public ReadOnly Property ColumnFieldValue As Object
        Public Property CustomValue As Object
        Friend Sub New(grid As PivotGridControl, f As PivotGridField, rows As List(Of DataRow), ri As PItem, ci As PItem)
            _grid = grid : _rows = rows : DataField = f
            If ri.Level >= 0 Then RowField = grid.RowF(ri.Level) : RowFieldValue = ri.Path(ri.Level)
            If ci.Level >= 0 Then ColumnField = grid.ColF(ci.Level) : ColumnFieldValue = ci.Path(ci.Level)
        End Sub
        Public ReadOnly Property FieldName As String
            Get
                Return DataField.FieldName
            End Get
        End Property
        Public Function CreateDrillDownDataSource() As PivotDrillDownDataSource
            Return New PivotDrillDownDataSource(_rows, _grid)
        End Function
    End Class
    ''' <summary>The data source rows behind a cell.</summary>
    Public Class PivotDrillDownDataSource
        Implements IEnumerable(Of PivotDrillDownDataRow)
        Private ReadOnly _rows As List(Of DataRow), _grid As PivotGridControl
        Friend Sub New(rows As List(Of DataRow), grid As PivotGridControl)
            _rows = If(rows, New List(Of DataRow)) : _grid = grid
        End Sub
        Public ReadOnly Property RowCount As Integer
            Get
                Return _rows.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(index As Integer) As PivotDrillDownDataRow
            Get
                Return New PivotDrillDownDataRow(_rows(index), index, _grid)
            End Get
        End Property
        Public Function GetValue(rowIndex As Integer, fieldName As String) As Object
            Return Item(rowIndex)(fieldName)
        End Function
        Public Function GetEnumerator() As IEnumerator(Of PivotDrillDownDataRow) Implements IEnumerable(Of PivotDrillDownDataRow).GetEnumerator
            Return Enumerable.Range(0, _rows.Count).Select(Function(i) Item(i)).GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class
    ''' <summary>One data source row; the default indexer takes a column name (or a field's caption) and gives Nothing for NULL.</summary>
    Public Class PivotDrillDownDataRow
        Private ReadOnly _grid As PivotGridControl
        Public ReadOnly Property Row As DataRow
        Public ReadOnly Property Index As Integer
        Friend Sub New(r As DataRow, i As Integer, grid As PivotGridControl)
            Row = r : Index = i : _grid = grid
        End Sub
        Default Public ReadOnly Property Item(name As String) As Object
            Get
                Dim i = Row.Table.Columns.IndexOf(name)
                If i < 0 AndAlso _grid IsNot Nothing Then
                    Dim f = _grid.Fields(name)
                    If f IsNot Nothing Then i = Row.Table.Columns.IndexOf(f.FieldName)
                End If
                If i < 0 Then Throw New ArgumentException("No column " & name)
                Return If(IsDBNull(Row(i)), Nothing, Row(i))
            End Get
        End Property
        Default Public ReadOnly Property Item(field As PivotGridField) As Object
            Get
                Return Item(field.FieldName)
            End Get
        End Property
    End Class

    ''' <summary>The pivot grid. Fields go to the row, column, filter and data areas; the control sums each data field
    ''' per row x column field value combination with subtotals and grand totals, and shows it in a DataGridView.</summary>
    Public Class PivotGridControl
        Inherits Panel
        Implements ISupportInitialize

        Private _summaryHandlers As EventHandler(Of PivotGridCustomSummaryEventArgs), _cellValueHandlers As EventHandler(Of PivotCellValueEventArgs)
        ''' <summary>Joining or leaving recalculates, so a handler added after the data still gives the values.</summary>
        Public Custom Event CustomSummary As EventHandler(Of PivotGridCustomSummaryEventArgs)
            AddHandler(value As EventHandler(Of PivotGridCustomSummaryEventArgs))
                _summaryHandlers = CType([Delegate].Combine(_summaryHandlers, value), EventHandler(Of PivotGridCustomSummaryEventArgs)) : OnLayoutChanged()
            End AddHandler
            RemoveHandler(value As EventHandler(Of PivotGridCustomSummaryEventArgs))
                _summaryHandlers = CType([Delegate].Remove(_summaryHandlers, value), EventHandler(Of PivotGridCustomSummaryEventArgs)) : OnLayoutChanged()
            End RemoveHandler
            RaiseEvent(sender As Object, e As PivotGridCustomSummaryEventArgs)
                If _summaryHandlers IsNot Nothing Then _summaryHandlers(sender, e)
            End RaiseEvent
        End Event
        Public Custom Event CustomCellValue As EventHandler(Of PivotCellValueEventArgs)
            AddHandler(value As EventHandler(Of PivotCellValueEventArgs))
                _cellValueHandlers = CType([Delegate].Combine(_cellValueHandlers, value), EventHandler(Of PivotCellValueEventArgs)) : OnLayoutChanged()
            End AddHandler
            RemoveHandler(value As EventHandler(Of PivotCellValueEventArgs))
                _cellValueHandlers = CType([Delegate].Remove(_cellValueHandlers, value), EventHandler(Of PivotCellValueEventArgs)) : OnLayoutChanged()
            End RemoveHandler
            RaiseEvent(sender As Object, e As PivotCellValueEventArgs)
                If _cellValueHandlers IsNot Nothing Then _cellValueHandlers(sender, e)
            End RaiseEvent
        End Event
        Public Event CustomDrawCell As EventHandler(Of PivotCustomDrawCellEventArgs)
        Public Event CustomEditValue As EventHandler(Of CustomEditValueEventArgs)
        Public Event CellClick As EventHandler(Of PivotCellEventArgs)
        Public Event CellDoubleClick As EventHandler(Of PivotCellEventArgs)
        ''' <summary>Raised after every recalculation or selection change (charts bound to the grid redraw on it).</summary>
        Public Event ChartDataChanged As EventHandler

        Public ReadOnly Property Fields As PivotGridFieldCollection
        Public ReadOnly Property Cells As PivotGridCells
        Public ReadOnly Property OptionsView As New PivotGridOptionsView
        Public ReadOnly Property OptionsPrint As New PivotGridOptionsPrint
        Public ReadOnly Property OptionsChartDataSource As New PivotGridOptionsChartDataSource
        Public ReadOnly Property OptionsCustomization As New PivotGridOptionsCustomization
        Public ReadOnly Property OptionsBehavior As New PivotGridOptionsBehavior
        Public ReadOnly Property OptionsSelection As New PivotGridOptionsSelection
        Public ReadOnly Property RepositoryItems As New RepositoryItemCollection
        ''' <summary>The DataGridView that shows the pivot.</summary>
        Public ReadOnly Property DisplayGrid As New DataGridView

        Private ReadOnly _uiThread As Integer = Threading.Thread.CurrentThread.ManagedThreadId
        Private _viewDirty As Boolean
        Private _ds As Object, _lock As Integer, _dirty As Boolean = True, _layout As New List(Of LCell()), _custForm As Form
        Friend RowF, ColF, DataF As New List(Of PivotGridField)
        Friend RowItems, ColItems As New List(Of PItem)
        Friend Values As Object(,) = New Object(-1, -1) {}
        Private _cellRows As New Dictionary(Of Long, List(Of DataRow))

        Public Sub New()
            Fields = New PivotGridFieldCollection(Me)
            Cells = New PivotGridCells(Me)
            OptionsView.Owner = Me : OptionsChartDataSource.Owner = Me
            Size = New Size(400, 300)
            With DisplayGrid
                .Dock = DockStyle.Fill
                .VirtualMode = True
                .ReadOnly = True
                .AllowUserToAddRows = False
                .AllowUserToDeleteRows = False
                .AllowUserToResizeRows = False
                .RowHeadersVisible = False
                .ColumnHeadersVisible = False
                .SelectionMode = DataGridViewSelectionMode.CellSelect
                .BackgroundColor = Color.White
                .DefaultCellStyle.WrapMode = DataGridViewTriState.False
            End With
            Controls.Add(DisplayGrid)
            AddHandler DisplayGrid.CellValueNeeded, Sub(s, e) e.Value = LayoutCell(e.RowIndex, e.ColumnIndex)?.Text
            AddHandler DisplayGrid.CellFormatting, AddressOf OnCellFormatting
            AddHandler DisplayGrid.CellPainting, AddressOf OnCellPainting
            AddHandler DisplayGrid.CellDoubleClick, AddressOf OnGridDoubleClick
            AddHandler DisplayGrid.CellClick, Sub(s, e)
                                                  Dim lc = LayoutCell(e.RowIndex, e.ColumnIndex)
                                                  If lc IsNot Nothing AndAlso lc.CellRow >= 0 Then RaiseEvent CellClick(Me, Cells.GetCellInfo(lc.CellCol, lc.CellRow))
                                              End Sub
            AddHandler DisplayGrid.SelectionChanged, AddressOf OnGridSelection
            AddHandler DisplayGrid.CurrentCellChanged, Sub(s, e)
                                                           Dim cc = DisplayGrid.CurrentCell
                                                           Dim lc = If(cc Is Nothing, Nothing, LayoutCell(cc.RowIndex, cc.ColumnIndex))
                                                           If lc IsNot Nothing AndAlso lc.CellRow >= 0 Then Cells.FocusedCell = New Point(lc.CellCol, lc.CellRow)
                                                       End Sub
        End Sub

#Region "Data and updates"
        ''' <summary>A DataTable, DataView or DataSet (its first table).</summary>
        Public Property DataSource As Object
            Get
                Return _ds
            End Get
            Set(value As Object)
                _ds = value : OnLayoutChanged()
            End Set
        End Property
        Friend Function SourceRows() As List(Of DataRow)
            Dim ds = _ds
            If TypeOf ds Is DataSet Then ds = If(CType(ds, DataSet).Tables.Count > 0, CType(ds, DataSet).Tables(0), Nothing)
            If TypeOf ds Is DataView Then Return CType(ds, DataView).Cast(Of DataRowView).Select(Function(v) v.Row).ToList()
            If TypeOf ds Is DataTable Then Return CType(ds, DataTable).Rows.Cast(Of DataRow).Where(Function(r) r.RowState <> DataRowState.Deleted).ToList()
            Return New List(Of DataRow)
        End Function
        Public Sub BeginUpdate()
            _lock += 1
        End Sub
        Public Sub EndUpdate()
            _lock = Math.Max(0, _lock - 1)
            _dirty = True
            If _lock = 0 Then RefreshView()
        End Sub
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            BeginUpdate()
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
            EndUpdate()
        End Sub
        ''' <summary>Recalculates from the data source and redraws.</summary>
        Public Sub RefreshData()
            _dirty = True
            If _lock = 0 Then RefreshView()
        End Sub
        Public Overrides Sub Refresh()
            If _lock = 0 Then RefreshView()
            MyBase.Refresh()
        End Sub
        Public ReadOnly Property IsUpdateLocked As Boolean
            Get
                Return _lock > 0
            End Get
        End Property
        Friend Sub OnLayoutChanged()
            _dirty = True
            If _lock = 0 Then RefreshView()
        End Sub
        Friend Function MaxOrder(area As PivotArea) As Integer
            Return Fields.Where(Function(f) f.Area = area).Select(Function(f) f.Order).DefaultIfEmpty(-1).Max()
        End Function
        Public Function GetFieldsByArea(area As PivotArea) As List(Of PivotGridField)
            Return Fields.Where(Function(f) f.Visible AndAlso f.Area = area).OrderBy(Function(f) f.Order).ThenBy(Function(f) Fields.IndexOf(f)).ToList()
        End Function
        Public Function GetFieldByArea(area As PivotArea, areaIndex As Integer) As PivotGridField
            Dim l = GetFieldsByArea(area)
            Return If(areaIndex >= 0 AndAlso areaIndex < l.Count, l(areaIndex), Nothing)
        End Function
#End Region

#Region "Pivoting"
        Friend Shared Function IsNum(v As Object) As Boolean
            If v Is Nothing Then Return False
            Dim t = Type.GetTypeCode(v.GetType())
            Return t >= TypeCode.SByte AndAlso t <= TypeCode.Decimal
        End Function
        ''' <summary>A key equal for equal values (numbers of any type compare by value).</summary>
        Friend Shared Function KeyOf(v As Object) As String
            If v Is Nothing OrElse IsDBNull(v) Then Return "~"
            If IsNum(v) Then Return "n" & Convert.ToDouble(v).ToString("R", CultureInfo.InvariantCulture)
            If TypeOf v Is DateTime Then Return "d" & CDate(v).Ticks
            Return "s" & v.ToString()
        End Function
        Friend Shared Function CompareValues(a As Object, b As Object) As Integer
            Dim an = a Is Nothing OrElse IsDBNull(a), bn = b Is Nothing OrElse IsDBNull(b)
            If an OrElse bn Then Return If(an, If(bn, 0, -1), 1)
            If IsNum(a) AndAlso IsNum(b) Then Return Convert.ToDouble(a).CompareTo(Convert.ToDouble(b))
            If TypeOf a Is DateTime AndAlso TypeOf b Is DateTime Then Return CDate(a).CompareTo(CDate(b))
            Return String.Compare(a.ToString(), b.ToString(), StringComparison.CurrentCulture)
        End Function
        Private Shared Function ToNum(v As Object, ByRef d As Double) As Boolean
            If IsNum(v) Then d = Convert.ToDouble(v) : Return True
            Return v IsNot Nothing AndAlso Not IsDBNull(v) AndAlso Double.TryParse(v.ToString(), NumberStyles.Float, CultureInfo.InvariantCulture, d)
        End Function

        ''' <summary>The summary of a data field over some data source rows (Nothing when no row has a value).</summary>
        Friend Function Summarize(rows As List(Of DataRow), f As PivotGridField, st As PivotSummaryType) As Object
            If rows Is Nothing OrElse rows.Count = 0 OrElse rows(0).Table.Columns.IndexOf(f.FieldName) < 0 Then Return Nothing
            Dim col = rows(0).Table.Columns(f.FieldName), tc = Type.GetTypeCode(col.DataType)
            Dim dec = tc >= TypeCode.SByte AndAlso tc <= TypeCode.UInt64 OrElse tc = TypeCode.Decimal, mm = st = PivotSummaryType.Min OrElse st = PivotSummaryType.Max
            Dim n = 0, sd As Decimal, sf As Double, mn As Object = Nothing, mx As Object = Nothing
            For Each r In rows
                Dim v = r(col), d As Double
                If IsDBNull(v) Then Continue For
                n += 1
                If mm Then
                    If mn Is Nothing OrElse CompareValues(v, mn) < 0 Then mn = v
                    If mx Is Nothing OrElse CompareValues(v, mx) > 0 Then mx = v
                ElseIf dec Then
                    sd += Convert.ToDecimal(v)
                ElseIf ToNum(v, d) Then
                    sf += d
                End If
            Next
            If st = PivotSummaryType.Count Then Return n
            If n = 0 Then Return Nothing
            Select Case st
                Case PivotSummaryType.Min : Return mn
                Case PivotSummaryType.Max : Return mx
                Case PivotSummaryType.Average : Return If(dec, CObj(sd / n), CObj(sf / n))
                Case Else : Return If(dec, CObj(sd), CObj(sf))
            End Select
        End Function

        ''' <summary>The summary that a cell over these rows shows: a custom one through CustomSummary.</summary>
        Private Function SummaryOf(rows As List(Of DataRow), f As PivotGridField) As Object
            If f.SummaryType <> PivotSummaryType.Custom Then Return Summarize(rows, f, f.SummaryType)
            Dim e As New PivotGridCustomSummaryEventArgs(Me, f, rows, New PItem, New PItem)
            RaiseEvent CustomSummary(Me, e)
            Return e.CustomValue
        End Function

        ''' <summary>A data source row with the values and path keys of its row fields, then its column fields.</summary>
        Private Class SrcRow
            Public Row As DataRow, V As Object(), K As String()
        End Class
        Friend Sub EnsureComputed()
            If Not _dirty Then Return
            _dirty = False
            RowF = GetFieldsByArea(PivotArea.RowArea)
            ColF = GetFieldsByArea(PivotArea.ColumnArea)
            DataF = GetFieldsByArea(PivotArea.DataArea)
            Dim filters = Fields.Where(Function(f) f.Visible AndAlso f.Area <> PivotArea.DataArea AndAlso f.FilterValues.HasFilter).ToList()
            Dim axis = RowF.Concat(ColF).ToList(), nR = RowF.Count
            Dim src As New List(Of SrcRow)
            For Each r In SourceRows()
                If Not filters.All(Function(f) f.FilterValues.Passes(f.ValueOf(r))) Then Continue For
                Dim x As New SrcRow With {.Row = r, .V = New Object(axis.Count - 1) {}, .K = New String(axis.Count - 1) {}}
                For i = 0 To axis.Count - 1
                    x.V(i) = axis(i).ValueOf(r)
                    x.K(i) = If(i = 0 OrElse i = nR, "", x.K(i - 1)) & ChrW(1) & KeyOf(x.V(i))
                Next
                src.Add(x)
            Next
            RowItems = BuildItems(RowF, 0, src, OptionsView.ShowRowTotals, OptionsView.ShowRowGrandTotals)
            ColItems = BuildItems(ColF, nR, src, OptionsView.ShowColumnTotals, OptionsView.ShowColumnGrandTotals)
            Dim rIdx = IndexItems(RowItems), cIdx = IndexItems(ColItems)
            _cellRows = New Dictionary(Of Long, List(Of DataRow))
            For Each r In src
                Dim cis = MemberOf(r, nR, ColF.Count, cIdx)
                For Each ri In MemberOf(r, 0, nR, rIdx)
                    For Each ci In cis
                        Dim k = CLng(ri) * ColItems.Count + ci, l As List(Of DataRow) = Nothing
                        If Not _cellRows.TryGetValue(k, l) Then l = New List(Of DataRow) : _cellRows(k) = l
                        l.Add(r.Row)
                    Next
                Next
            Next
            Dim nD = Math.Max(1, DataF.Count)
            Values = New Object(RowItems.Count - 1, ColItems.Count * nD - 1) {}
            If DataF.Count = 0 Then Return
            For Each kv In _cellRows
                Dim ri = CInt(kv.Key \ ColItems.Count), ci = CInt(kv.Key Mod ColItems.Count)
                For d = 0 To DataF.Count - 1
                    Dim f = DataF(d)
                    If f.SummaryType = PivotSummaryType.Custom Then
                        Dim e As New PivotGridCustomSummaryEventArgs(Me, f, kv.Value, RowItems(ri), ColItems(ci))
                        RaiseEvent CustomSummary(Me, e)
                        Values(ri, ci * nD + d) = e.CustomValue
                    Else
                        Values(ri, ci * nD + d) = Summarize(kv.Value, f, f.SummaryType)
                    End If
                Next
            Next
            If _cellValueHandlers IsNot Nothing Then
                For r = 0 To RowItems.Count - 1
                    For c = 0 To ColItems.Count * nD - 1
                        Dim e As New PivotCellValueEventArgs(Me, c, r)
                        RaiseEvent CustomCellValue(Me, e)
                        Values(r, c) = e.Value
                    Next
                Next
            End If
        End Sub

        Private Function BuildItems(fs As List(Of PivotGridField), off As Integer, rows As List(Of SrcRow), totals As Boolean, grand As Boolean) As List(Of PItem)
            Dim res As New List(Of PItem)
            If fs.Count > 0 Then AddLevel(fs, off, 0, New PItem, rows, res, totals)
            If grand OrElse fs.Count = 0 Then res.Add(New PItem)
            Return res
        End Function
        Private Function AddLevel(fs As List(Of PivotGridField), off As Integer, lvl As Integer, parent As PItem, rows As List(Of SrcRow), res As List(Of PItem), totals As Boolean) As Integer
            Dim f = fs(lvl), groups As New Dictionary(Of String, List(Of SrcRow)), first As New Dictionary(Of String, SrcRow)
            For Each r In rows
                Dim k = r.K(off + lvl), g As List(Of SrcRow) = Nothing
                If Not groups.TryGetValue(k, g) Then g = New List(Of SrcRow) : groups(k) = g : first(k) = r
                g.Add(r)
            Next
            Dim keys = groups.Keys.ToList(), val = Function(k As String) first(k).V(off + lvl)
            Dim sf = If(f.SortBySummaryInfo.Field, If(f.SortBySummaryInfo.FieldName = "", Nothing, Fields(f.SortBySummaryInfo.FieldName)))
            If sf IsNot Nothing Then
                Dim conds = f.SortBySummaryInfo.Conditions.Where(Function(c) c.Field IsNot Nothing).Select(Function(c) Tuple.Create(c.Field, KeyOf(c.Value))).ToList()
                Dim sums = keys.ToDictionary(Function(k) k, Function(k)
                                                              Dim d As Double
                                                              Dim rs = groups(k).Select(Function(x) x.Row).Where(Function(r) conds.All(Function(c) KeyOf(c.Item1.ValueOf(r)) = c.Item2)).ToList()
                                                              Return If(ToNum(SummaryOf(rs, sf), d), d, Double.MinValue)
                                                          End Function)
                keys.Sort(Function(a, b) sums(a).CompareTo(sums(b)))
            Else
                keys.Sort(Function(a, b) CompareValues(val(a), val(b)))
            End If
            If f.SortOrder = PivotSortOrder.Descending Then keys.Reverse()
            If f.TopValueCount > 0 AndAlso keys.Count > f.TopValueCount Then keys = keys.Take(f.TopValueCount).ToList()
            For Each k In keys
                Dim it As New PItem With {.Type = PivotGridValueType.Value, .Level = lvl, .Path = parent.Path.Concat({val(k)}).ToArray(), .Keys = parent.Keys.Concat({k}).ToArray()}
                If lvl = fs.Count - 1 OrElse f.IsCollapsed(k, KeyOf(val(k))) Then
                    res.Add(it)
                Else
                    Dim n = AddLevel(fs, off, lvl + 1, it, groups(k), res, totals)
                    If totals AndAlso f.Options.ShowTotals AndAlso (n > 1 OrElse OptionsView.ShowTotalsForSingleValues) Then
                        res.Add(New PItem With {.Type = PivotGridValueType.Total, .Level = lvl, .Path = it.Path, .Keys = it.Keys})
                    End If
                End If
            Next
            Return keys.Count
        End Function
        Private Shared Function IndexItems(items As List(Of PItem)) As Dictionary(Of String, Integer)
            Dim d As New Dictionary(Of String, Integer)
            For i = 0 To items.Count - 1
                Dim it = items(i)
                d(If(it.Type = PivotGridValueType.GrandTotal, "G", If(it.Type = PivotGridValueType.Total, "T", "V") & it.Keys(it.Level))) = i
            Next
            Return d
        End Function
        ''' <summary>The indexes of the items (value, subtotals, grand total) that a data row counts in.</summary>
        Private Shared Function MemberOf(r As SrcRow, off As Integer, n As Integer, idx As Dictionary(Of String, Integer)) As List(Of Integer)
            Dim res As New List(Of Integer), i As Integer
            For l = 0 To n - 1
                If idx.TryGetValue("T" & r.K(off + l), i) Then res.Add(i)
                If idx.TryGetValue("V" & r.K(off + l), i) Then res.Add(i) : Exit For
            Next
            If idx.TryGetValue("G", i) Then res.Add(i)
            Return res
        End Function
        Friend Function CellRowsOf(rowIndex As Integer, colItem As Integer) As List(Of DataRow)
            Dim l As List(Of DataRow) = Nothing
            _cellRows.TryGetValue(CLng(rowIndex) * ColItems.Count + colItem, l)
            Return If(l, New List(Of DataRow))
        End Function
        ''' <summary>The Excel number format for a cell format, or "" when there is none.</summary>
        Friend Shared Function ExcelFormat(fi As FormatInfo) As String
            Dim f = If(fi.FormatString, "")
            If fi.FormatType = FormatType.None OrElse f = "" OrElse f.Contains("{") Then Return ""
            Dim m = System.Text.RegularExpressions.Regex.Match(f, "^([nNfFpP])(\d*)$")
            If Not m.Success Then Return f
            Dim d = If(m.Groups(2).Value = "", 2, CInt(m.Groups(2).Value))
            Dim dec = If(d > 0, "." & New String("0"c, d), "")
            Select Case Char.ToLower(m.Groups(1).Value(0))
                Case "n"c : Return "#,##0" & dec
                Case "f"c : Return "0" & dec
                Case Else : Return "0" & dec & "%"
            End Select
        End Function
        Friend Function FormatCell(v As Object, f As PivotGridField) As String
            If f Is Nothing OrElse TypeOf v Is String Then Return If(v Is Nothing, "", Convert.ToString(v))
            Return f.CellFormat.GetDisplayText(v)
        End Function
        ''' <summary>Display text of a cell, through CustomEditValue for fields that have a FieldEdit.</summary>
        Friend Function CellText(c As Integer, r As Integer, ByRef editValue As Object) As String
            Dim ci = Cells.GetCellInfo(c, r), f = ci.DataField
            editValue = ci.Value
            If f IsNot Nothing AndAlso f.FieldEdit IsNot Nothing AndAlso ci.Value IsNot Nothing Then
                Dim e As New CustomEditValueEventArgs(ci, ci.Value)
                RaiseEvent CustomEditValue(Me, e)
                editValue = e.Value
            End If
            Return FormatCell(editValue, f)
        End Function
        Friend Function ItemText(it As PItem, fs As List(Of PivotGridField)) As String
            If it.Type = PivotGridValueType.GrandTotal Then Return "Grand Total"
            Dim s = String.Join(" | ", Enumerable.Range(0, it.Level + 1).Select(Function(i) fs(i).GetDisplayText(it.Path(i))))
            Return If(it.Type = PivotGridValueType.Total, s & " Total", s)
        End Function
#End Region

#Region "Cell access"
        ''' <summary>The value of a row or column field at a cell row (row fields) or cell column (column fields).</summary>
        Public Function GetFieldValue(field As PivotGridField, lastLevelIndex As Integer) As Object
            EnsureComputed()
            Dim i = RowF.IndexOf(field)
            If i >= 0 Then
                Dim it = RowItems(lastLevelIndex)
                Return If(i <= it.Level, it.Path(i), Nothing)
            End If
            i = ColF.IndexOf(field)
            If i < 0 Then Return Nothing
            Dim ct = ColItems(lastLevelIndex \ Math.Max(1, DataF.Count))
            Return If(i <= ct.Level, ct.Path(i), Nothing)
        End Function
        Public Function GetFieldValueType(field As PivotGridField, lastLevelIndex As Integer) As PivotGridValueType
            EnsureComputed()
            Return If(RowF.Contains(field), RowItems(lastLevelIndex).Type, ColItems(lastLevelIndex \ Math.Max(1, DataF.Count)).Type)
        End Function
        Public Function GetCellValue(columnIndex As Integer, rowIndex As Integer) As Object
            EnsureComputed()
            Return Values(rowIndex, columnIndex)
        End Function
        ''' <summary>The value for these column field values and row field values (outer first; fewer values = a subtotal,
        ''' none = the grand total) of a data field.</summary>
        Public Function GetCellValue(columnValues As Object(), rowValues As Object(), dataField As PivotGridField) As Object
            EnsureComputed()
            Dim r = FindItem(RowItems, rowValues), c = FindItem(ColItems, columnValues), d = DataF.IndexOf(dataField)
            If r < 0 OrElse c < 0 OrElse d < 0 Then Return Nothing
            Return Values(r, c * DataF.Count + d)
        End Function
        Private Shared Function FindItem(items As List(Of PItem), vals As Object()) As Integer
            vals = If(vals, New Object() {})
            Dim keys = String.Concat(vals.Select(Function(v) ChrW(1) & KeyOf(v)))
            Return items.FindIndex(Function(it) If(vals.Length = 0, it.Type = PivotGridValueType.GrandTotal, it.Level = vals.Length - 1 AndAlso it.Keys(it.Level) = keys AndAlso (it.Type = PivotGridValueType.Total OrElse it.Type = PivotGridValueType.Value)))
        End Function
#End Region

#Region "Layout"
        ''' <summary>The pivot as a table of text lines: optional filter and header lines, column field value lines, then one line
        ''' per row item. raw repeats outer values on every line and merges nothing.</summary>
        Friend Function BuildLayout(colH As Boolean, rowH As Boolean, dataH As Boolean, filterH As Boolean, raw As Boolean) As List(Of LCell())
            EnsureComputed()
            Dim nR = RowF.Count, nC = ColF.Count, nD = DataF.Count, nL = Math.Max(nR, 1), nCells = ColItems.Count * Math.Max(1, nD), W = nL + nCells
            Dim res As New List(Of LCell())
            Dim newLine = Function() Enumerable.Range(0, W).Select(Function(i) New LCell).ToArray()
            If filterH Then
                Dim cols = TryCast(If(TypeOf _ds Is DataView, CType(_ds, DataView).Table, If(TypeOf _ds Is DataSet, Nothing, _ds)), DataTable)?.Columns
                For Each f In GetFieldsByArea(PivotArea.FilterArea).Where(Function(x) cols Is Nothing OrElse cols.Contains(x.FieldName))
                    Dim ln = newLine()
                    ln(0).Kind = 1
                    ln(0).Text = f.ToString() & ": " & If(f.FilterValues.HasFilter, String.Join(", ", f.GetVisibleValues().Select(Function(v) f.GetDisplayText(v))), "(All)")
                    res.Add(ln)
                Next
            End If
            If (dataH AndAlso nD > 0) OrElse (colH AndAlso nC > 0) Then
                Dim ln = newLine()
                If dataH AndAlso nD > 0 Then ln(0).Kind = 1 : ln(0).Text = String.Join(", ", DataF.Select(Function(f) f.ToString()))
                If colH Then
                    For i = 0 To Math.Min(nC, nCells) - 1
                        ln(nL + i).Kind = 1 : ln(nL + i).Text = ColF(i).ToString()
                    Next
                End If
                res.Add(ln)
            End If
            Dim nLines = If(nC = 0, 1, nC + If(nD > 1, 1, 0))
            For l = 0 To nLines - 1
                Dim ln = newLine(), prevId As String = Nothing, start As LCell = Nothing
                For c = 0 To nCells - 1
                    Dim ci = c \ Math.Max(1, nD), d = c Mod Math.Max(1, nD), id As String = "c" & c, txt As String = ""
                    If nC = 0 Then
                        txt = If(nD > 0, DataF(d).ToString(), "Grand Total")
                    ElseIf l = nC Then
                        txt = DataF(d).ToString()
                    Else
                        ItemLabel(ColItems(ci), l, ci, ColF, id, txt)
                    End If
                    Dim cell = ln(nL + c)
                    cell.Kind = 2 : cell.Text = txt : cell.Item = ColItems(ci) : cell.Lvl = l
                    If Not raw AndAlso id = prevId Then
                        cell.Text = "" : cell.Merged = True : start.Span += 1
                    Else
                        start = cell
                    End If
                    prevId = id
                Next
                If l = nLines - 1 AndAlso rowH Then
                    For i = 0 To nR - 1
                        ln(i).Kind = 1 : ln(i).Text = RowF(i).ToString()
                    Next
                End If
                res.Add(ln)
            Next
            Dim prev(nL - 1) As String
            For r = 0 To RowItems.Count - 1
                Dim ln = newLine(), it = RowItems(r)
                For l = 0 To nL - 1
                    Dim id As String = "g", txt As String = If(l = 0, "Grand Total", "")
                    If nR > 0 Then ItemLabel(it, l, r, RowF, id, txt)
                    ln(l).Kind = 2 : ln(l).Item = it : ln(l).Lvl = l : ln(l).IsRow = True
                    ln(l).Text = If(Not raw AndAlso id = prev(l), "", txt)
                    prev(l) = id
                Next
                For c = 0 To nCells - 1
                    Dim ed As Object = Nothing, f = If(nD > 0, DataF(c Mod nD), Nothing)
                    Dim tot = it.Type <> PivotGridValueType.Value OrElse ColItems(c \ Math.Max(1, nD)).Type <> PivotGridValueType.Value
                    ln(nL + c) = New LCell With {.Kind = If(tot, 4, 3), .Value = Values(r, c), .Text = CellText(c, r, ed), .CellCol = c, .CellRow = r,
                        .Format = If(f Is Nothing, "", ExcelFormat(f.CellFormat)), .Right = IsNum(Values(r, c))}
                Next
                res.Add(ln)
            Next
            Return res
        End Function
        Private Sub ItemLabel(it As PItem, l As Integer, idx As Integer, fs As List(Of PivotGridField), ByRef id As String, ByRef txt As String)
            Select Case it.Type
                Case PivotGridValueType.GrandTotal
                    id = "G" & idx : txt = If(l = 0, "Grand Total", "")
                Case PivotGridValueType.Total
                    If l < it.Level Then
                        id = "V" & it.Keys(l) : txt = fs(l).GetDisplayText(it.Path(l))
                    Else
                        id = "T" & idx : txt = If(l = it.Level, fs(l).GetDisplayText(it.Path(l)) & " Total", "")
                    End If
                Case Else
                    If l <= it.Level Then
                        id = "V" & it.Keys(l) : txt = fs(l).GetDisplayText(it.Path(l))
                    Else
                        id = "X" & idx : txt = ""
                    End If
            End Select
        End Sub
        ''' <summary>The layout that prints and exports use, following OptionsPrint.</summary>
        Friend Function PrintLayout(raw As Boolean) As List(Of LCell())
            Dim o = OptionsPrint
            Return BuildLayout(o.PrintColumnHeaders <> DefaultBoolean.False, o.PrintRowHeaders <> DefaultBoolean.False,
                               o.PrintDataHeaders <> DefaultBoolean.False, o.PrintFilterHeaders <> DefaultBoolean.False, raw)
        End Function
#End Region

#Region "Display"
        Private Function LayoutCell(r As Integer, c As Integer) As LCell
            If r < 0 OrElse c < 0 OrElse r >= _layout.Count OrElse c >= _layout(r).Length Then Return Nothing
            Return _layout(r)(c)
        End Function
        ''' <summary>Rebuilds the shown grid. Changes made on another thread (the report worker) wait for the control's thread.</summary>
        Private Sub RefreshView()
            If Threading.Thread.CurrentThread.ManagedThreadId <> _uiThread Then
                _viewDirty = True
                If IsHandleCreated Then BeginInvoke(New MethodInvoker(AddressOf RefreshView))
                Return
            End If
            _viewDirty = False
            EnsureComputed()
            _layout = BuildLayout(True, True, True, True, False)
            Dim g = DisplayGrid, w = If(_layout.Count = 0, 0, _layout(0).Length)
            g.RowCount = 0
            g.ColumnCount = w
            For Each col As DataGridViewColumn In g.Columns
                col.SortMode = DataGridViewColumnSortMode.NotSortable
            Next
            g.RowCount = _layout.Count
            Dim heads = _layout.FindIndex(Function(ln) ln.Any(Function(x) x.CellRow >= 0))
            If heads > 0 AndAlso heads < g.RowCount Then g.Rows(heads - 1).Frozen = True
            Dim nL = Math.Max(1, RowF.Count)
            If w > nL Then g.Columns(nL - 1).Frozen = True
            g.ClearSelection()
            g.Invalidate()
            RaiseEvent ChartDataChanged(Me, EventArgs.Empty)
        End Sub
        Protected Overrides Sub OnHandleCreated(e As EventArgs)
            MyBase.OnHandleCreated(e)
            If _viewDirty Then RefreshView()
        End Sub
        Private Sub OnCellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs)
            Dim lc = LayoutCell(e.RowIndex, e.ColumnIndex)
            If lc Is Nothing Then Return
            Dim st = e.CellStyle
            Select Case lc.Kind
                Case 1 : st.BackColor = Color.FromArgb(221, 230, 242) : st.Font = New Font(DisplayGrid.Font, FontStyle.Bold)
                Case 2 : st.BackColor = Color.FromArgb(242, 242, 242)
                Case 4 : st.BackColor = Color.FromArgb(250, 246, 232) : st.Font = New Font(DisplayGrid.Font, FontStyle.Bold)
            End Select
            If lc.CellRow < 0 Then st.SelectionBackColor = st.BackColor : st.SelectionForeColor = st.ForeColor : Return
            st.Alignment = If(lc.Right, DataGridViewContentAlignment.MiddleRight, DataGridViewContentAlignment.MiddleLeft)
            If CustomDrawCellEvent Is Nothing Then Return
            Dim a As New PivotCustomDrawCellEventArgs(Me, lc.CellCol, lc.CellRow)
            RaiseEvent CustomDrawCell(Me, a)
            Dim ap = a.Appearance
            If Not ap.ForeColor.IsEmpty Then st.ForeColor = ap.ForeColor
            If Not ap.BackColor.IsEmpty Then st.BackColor = ap.BackColor
            If ap.Font IsNot Nothing Then st.Font = ap.Font
            Select Case ap.TextOptions.HAlignment
                Case HorzAlignment.Near : st.Alignment = DataGridViewContentAlignment.MiddleLeft
                Case HorzAlignment.Center : st.Alignment = DataGridViewContentAlignment.MiddleCenter
                Case HorzAlignment.Far : st.Alignment = DataGridViewContentAlignment.MiddleRight
            End Select
        End Sub
        ''' <summary>Cells of a field with a FieldEdit (the percent bar) get a bar as long as their edit value (0-100).</summary>
        Private Sub OnCellPainting(sender As Object, e As DataGridViewCellPaintingEventArgs)
            Dim lc = LayoutCell(e.RowIndex, e.ColumnIndex)
            If lc Is Nothing OrElse lc.CellRow < 0 OrElse DataF.Count = 0 OrElse DataF(lc.CellCol Mod DataF.Count).FieldEdit Is Nothing Then Return
            Dim ed As Object = Nothing, d As Double
            CellText(lc.CellCol, lc.CellRow, ed)
            If Not ToNum(ed, d) Then Return
            e.PaintBackground(e.ClipBounds, True)
            Dim b = e.CellBounds
            Dim wBar = CInt((b.Width - 4) * Math.Max(0, Math.Min(1, d / 100)))
            Using br As New SolidBrush(Color.FromArgb(120, 170, 220))
                e.Graphics.FillRectangle(br, b.X + 2, b.Y + 3, wBar, b.Height - 6)
            End Using
            e.PaintContent(e.ClipBounds)
            e.Handled = True
        End Sub
        ''' <summary>Double-clicking an outer field value collapses or expands it; a data cell raises CellDoubleClick.</summary>
        Private Sub OnGridDoubleClick(sender As Object, e As DataGridViewCellEventArgs)
            Dim lc = LayoutCell(e.RowIndex, e.ColumnIndex)
            If lc Is Nothing Then Return
            If lc.CellRow >= 0 Then RaiseEvent CellDoubleClick(Me, Cells.GetCellInfo(lc.CellCol, lc.CellRow)) : Return
            If lc.Kind <> 2 OrElse lc.Item Is Nothing OrElse lc.Item.Type = PivotGridValueType.GrandTotal Then Return
            Dim fs = If(lc.IsRow, RowF, ColF)
            If lc.Lvl >= fs.Count - 1 OrElse lc.Lvl > lc.Item.Level Then Return
            Dim f = fs(lc.Lvl), key = lc.Item.Keys(lc.Lvl)
            f.PathState(key) = Not f.IsCollapsed(key, KeyOf(lc.Item.Path(lc.Lvl)))
            OnLayoutChanged()
        End Sub
        Private Sub OnGridSelection(sender As Object, e As EventArgs)
            Dim sel = DisplayGrid.SelectedCells.Cast(Of DataGridViewCell).Select(Function(x) LayoutCell(x.RowIndex, x.ColumnIndex)).Where(Function(x) x IsNot Nothing AndAlso x.CellRow >= 0).ToList()
            If sel.Count = 0 Then
                Cells.SetSelection(Rectangle.Empty)
            Else
                Dim x0 = sel.Min(Function(x) x.CellCol), y0 = sel.Min(Function(x) x.CellRow)
                Cells.SetSelection(New Rectangle(x0, y0, sel.Max(Function(x) x.CellCol) - x0 + 1, sel.Max(Function(x) x.CellRow) - y0 + 1))
            End If
        End Sub
        ''' <summary>A changed chart option: the chart follows at once (or at EndUpdate when locked).</summary>
        Friend Sub OnChartOptionsChanged()
            If _lock = 0 Then RaiseEvent ChartDataChanged(Me, EventArgs.Empty)
        End Sub
        Friend Sub OnSelectionChanged()
            If OptionsChartDataSource.SelectionOnly Then RaiseEvent ChartDataChanged(Me, EventArgs.Empty)
        End Sub
        Public Sub BestFit()
            If _dirty Then RefreshView()
            DisplayGrid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)
        End Sub
        Public Sub BestFitRowArea()
            If _dirty Then RefreshView()
            For i = 0 To Math.Min(Math.Max(1, RowF.Count), DisplayGrid.ColumnCount) - 1
                DisplayGrid.AutoResizeColumn(i, DataGridViewAutoSizeColumnMode.AllCells)
            Next
        End Sub
        Public Sub BestFitColumnArea()
            If _dirty Then RefreshView()
            For i = Math.Max(1, RowF.Count) To DisplayGrid.ColumnCount - 1
                DisplayGrid.AutoResizeColumn(i, DataGridViewAutoSizeColumnMode.AllCells)
            Next
        End Sub
        ''' <summary>
        ''' considerRowArea is ignored and every column is fitted through BestFit. The library fits
        ''' only the data header area, taking the row area into account when asked.
        ''' </summary>
        Public Sub BestFitDataHeaders(considerRowArea As Boolean)
            BestFit()
        End Sub
#End Region

#Region "Collapse and expand"
        Private Sub SetCollapsed(fs As IEnumerable(Of PivotGridField), c As Boolean)
            BeginUpdate()
            For Each f In fs
                If c Then f.CollapseAll() Else f.ExpandAll()
            Next
            EndUpdate()
        End Sub
        Public Sub CollapseAll()
            SetCollapsed(Fields, True)
        End Sub
        Public Sub ExpandAll()
            SetCollapsed(Fields, False)
        End Sub
        Public Sub CollapseAllRows()
            SetCollapsed(GetFieldsByArea(PivotArea.RowArea), True)
        End Sub
        Public Sub ExpandAllRows()
            SetCollapsed(GetFieldsByArea(PivotArea.RowArea), False)
        End Sub
        Public Sub CollapseAllColumns()
            SetCollapsed(GetFieldsByArea(PivotArea.ColumnArea), True)
        End Sub
        Public Sub ExpandAllColumns()
            SetCollapsed(GetFieldsByArea(PivotArea.ColumnArea), False)
        End Sub
        ''' <summary>
        ''' The stream holds this stub's own binary layout: the field count, then for each field its
        ''' FieldName, its collapse flag and two key-to-flag maps. It is not the library's
        ''' collapsed-state format, so streams do not pass between the two.
        ''' </summary>
        Public Sub SaveCollapsedStateToStream(stream As Stream)
            Using w As New BinaryWriter(stream, System.Text.Encoding.UTF8, True)
                w.Write(Fields.Count)
                For Each f In Fields
                    w.Write(f.FieldName) : w.Write(f.CollapsedAll)
                    For Each d In {f.PathState, f.ValueState}
                        w.Write(d.Count)
                        For Each kv In d
                            w.Write(kv.Key) : w.Write(kv.Value)
                        Next
                    Next
                Next
            End Using
        End Sub
        Public Sub LoadCollapsedStateFromStream(stream As Stream)
            Using rd As New BinaryReader(stream, System.Text.Encoding.UTF8, True)
                Dim n = rd.ReadInt32()
                For i = 1 To n
                    Dim name = rd.ReadString()
                    Dim f = Fields.FirstOrDefault(Function(x) x.FieldName = name)
                    Dim all = rd.ReadBoolean()
                    If f IsNot Nothing Then f.CollapsedAll = all : f.PathState.Clear() : f.ValueState.Clear()
                    For Each d In {If(f?.PathState, New Dictionary(Of String, Boolean)), If(f?.ValueState, New Dictionary(Of String, Boolean))}
                        Dim m = rd.ReadInt32()
                        For j = 1 To m
                            d(rd.ReadString()) = rd.ReadBoolean()
                        Next
                    Next
                Next
            End Using
            OnLayoutChanged()
        End Sub
#End Region

#Region "Save and restore"
        ''' <summary>Writes the fields (areas, order, captions, formats, filters, tags) and, with saveData, the data itself
        ''' to an XML file that RestorePivotGridFromFile reads back.</summary>
        Public Sub SavePivotGridToFile(path As String, Optional saveData As Boolean = True)
            Dim ds As New DataSet("PivotGrid")
            Dim t = ds.Tables.Add("PivotFields")
            For Each n In {"FieldName", "Name", "Caption", "Area", "AreaIndex", "Visible", "Tag", "SummaryType", "SortOrder", "CellFormatType", "CellFormat", "ValueFormatType", "ValueFormat", "FilterType", "Collapsed", "Width", "TopValueCount", "SortBySummary"}
                t.Columns.Add(n, GetType(String))
            Next
            Dim fv = ds.Tables.Add("PivotFilters")
            fv.Columns.Add("Field", GetType(Integer)) : fv.Columns.Add("Value", GetType(String))
            Dim sc = ds.Tables.Add("PivotSortConditions")
            sc.Columns.Add("Field", GetType(Integer)) : sc.Columns.Add("Condition", GetType(Integer)) : sc.Columns.Add("Value", GetType(String))
            For i = 0 To Fields.Count - 1
                Dim f = Fields(i)
                t.Rows.Add(f.FieldName, f.Name, f.Caption, CInt(f.Area), f.Order, f.Visible, Convert.ToString(f.Tag), CInt(f.SummaryType), CInt(f.SortOrder),
                           CInt(f.CellFormat.FormatType), f.CellFormat.FormatString, CInt(f.ValueFormat.FormatType), f.ValueFormat.FormatString,
                           CInt(f.FilterValues.FilterType), f.CollapsedAll, f.Width, f.TopValueCount, Fields.IndexOf(f.SortBySummaryInfo.Field))
                For Each c In f.SortBySummaryInfo.Conditions
                    sc.Rows.Add(i, Fields.IndexOf(c.Field), Convert.ToString(c.Value, CultureInfo.InvariantCulture))
                Next
                For Each v In f.FilterValues.Values
                    fv.Rows.Add(i, Convert.ToString(v, CultureInfo.InvariantCulture))
                Next
            Next
            Dim src = SourceRows()
            If saveData AndAlso src.Count > 0 Then
                Dim data = src(0).Table.Clone()
                data.TableName = "PivotData"
                For Each r In src
                    data.ImportRow(r)
                Next
                ds.Tables.Add(data)
            End If
            ds.WriteXml(path, XmlWriteMode.WriteSchema)
        End Sub
        ''' <summary>Reads a file written by SavePivotGridToFile: replaces the fields and, if it holds data, the data source.</summary>
        Public Sub RestorePivotGridFromFile(path As String)
            Dim ds As New DataSet()
            ds.ReadXml(path, XmlReadMode.ReadSchema)
            BeginUpdate()
            Try
                If ds.Tables.Contains("PivotData") Then
                    Dim data = ds.Tables("PivotData")
                    ds.Tables.Remove(data)
                    DataSource = data
                End If
                Fields.Clear()
                Dim table = TryCast(_ds, DataTable)
                Dim tipo = Function(n As String) If(table IsNot Nothing AndAlso table.Columns.Contains(n), table.Columns(n).DataType, GetType(String))
                For Each r As DataRow In ds.Tables("PivotFields").Rows
                    Dim f As New PivotGridField(CStr(r("FieldName")), CType(CInt(r("Area")), PivotArea)) With {
                        .Name = If(TryCast(r("Name"), String), ""), .Caption = If(TryCast(r("Caption"), String), ""), .Tag = If(IsDBNull(r("Tag")), Nothing, r("Tag")),
                        .Visible = CBool(r("Visible")), .SummaryType = CType(CInt(r("SummaryType")), PivotSummaryType), .SortOrder = CType(CInt(r("SortOrder")), PivotSortOrder),
                        .Width = CInt(r("Width")), .TopValueCount = CInt(r("TopValueCount"))}
                    f.CellFormat.FormatType = CType(CInt(r("CellFormatType")), FormatType) : f.CellFormat.FormatString = If(TryCast(r("CellFormat"), String), "")
                    f.ValueFormat.FormatType = CType(CInt(r("ValueFormatType")), FormatType) : f.ValueFormat.FormatString = If(TryCast(r("ValueFormat"), String), "")
                    Fields.Add(f)
                    f.Order = CInt(r("AreaIndex")) : f.CollapsedAll = CBool(r("Collapsed"))
                    Dim vals = ds.Tables("PivotFilters").Select("Field = " & (Fields.Count - 1)).Select(Function(x) Convert.ChangeType(x("Value"), tipo(f.FieldName), CultureInfo.InvariantCulture)).ToArray()
                    f.FilterValues.SetValues(vals, CType(CInt(r("FilterType")), PivotFilterType))
                Next
                ' The sorts by summary name other fields, so they are set once every field is back.
                For i = 0 To Fields.Count - 1
                    Dim s = CInt(ds.Tables("PivotFields").Rows(i)("SortBySummary"))
                    If s >= 0 Then Fields(i).SortBySummaryInfo.Field = Fields(s)
                    For Each c In ds.Tables("PivotSortConditions").Select("Field = " & i)
                        Dim cf = Fields(CInt(c("Condition")))
                        Fields(i).SortBySummaryInfo.Conditions.Add(New PivotGridFieldSortCondition(cf, Convert.ChangeType(c("Value"), tipo(cf.FieldName), CultureInfo.InvariantCulture)))
                    Next
                Next
            Finally
                EndUpdate()
            End Try
        End Sub
#End Region

#Region "Customization, printing, exports, chart data"
        ''' <summary>Shows the field list form (fields, areas, visibility).</summary>
        Public Sub ShowCustomization()
            DestroyCustomization()
            ' This field list is a grid with an area box and a visible box per field, applied at
            ' once. It has none of the drag-and-drop area lists of the library's customization
            ' form.
            _custForm = New Customization.PivotCustomizationForm(Me)
            _custForm.Show(FindForm())
        End Sub
        Public Sub DestroyCustomization()
            If _custForm IsNot Nothing Then _custForm.Close() : _custForm.Dispose() : _custForm = Nothing
        End Sub
        Private Function MakeLink() As XtraPrinting.PrintableComponentLink
            Dim l As New XtraPrinting.PrintableComponentLink With {.Component = Me}
            l.CreateDocument()
            Return l
        End Function
        Public Sub ShowPrintPreview()
            MakeLink().ShowPreviewDialog()
        End Sub
        Public Sub ShowRibbonPrintPreview()
            ' No ribbon here: this opens the same preview dialog as ShowPrintPreview, while the
            ' library shows a ribbon-style preview form.
            ShowPrintPreview()
        End Sub
        Public Sub Print()
            MakeLink().Print()
        End Sub
        Public Sub ExportToXlsx(filePath As String, Optional options As XtraPrinting.XlsxExportOptions = Nothing)
            MakeLink().ExportToXlsx(filePath, options)
        End Sub
        Public Sub ExportToXls(filePath As String, Optional options As XtraPrinting.XlsExportOptions = Nothing)
            MakeLink().ExportToXls(filePath, options)
        End Sub
        Public Sub ExportToCsv(filePath As String)
            MakeLink().ExportToCsv(filePath)
        End Sub
        Public Sub ExportToText(filePath As String)
            MakeLink().ExportToText(filePath)
        End Sub
        Public Sub ExportToHtml(filePath As String)
            MakeLink().ExportToHtml(filePath)
        End Sub
        Public Sub ExportToMht(filePath As String)
            MakeLink().ExportToMht(filePath)
        End Sub
        Public Sub ExportToRtf(filePath As String)
            MakeLink().ExportToRtf(filePath)
        End Sub
        Public Sub ExportToPdf(filePath As String)
            MakeLink().ExportToPdf(filePath)
        End Sub

        ''' <summary>The cells as chart points (columns Series, Argument: String; Value: Double), following
        ''' OptionsChartDataSource: by columns (series = column values) or rows, totals and grand totals on request,
        ''' the selection only, at most MaxAllowedSeriesCount series and MaxAllowedPointCountInSeries points (0 = no limit).</summary>
        Public Function GetChartData() As DataTable
            EnsureComputed()
            Dim o = OptionsChartDataSource, nD = Math.Max(1, DataF.Count)
            Dim dt As New DataTable("ChartData")
            dt.Columns.Add("Series", GetType(String)) : dt.Columns.Add("Argument", GetType(String)) : dt.Columns.Add("Value", GetType(Double))
            Dim sel = Cells.Selection, useSel = o.SelectionOnly AndAlso sel.Width > 0 AndAlso sel.Height > 0
            Dim ok = Function(it As PItem, tot As Boolean, grand As Boolean, n As Integer) it.Type = PivotGridValueType.Value OrElse
                         (it.Type = PivotGridValueType.Total AndAlso tot) OrElse (it.Type = PivotGridValueType.GrandTotal AndAlso (grand OrElse n = 0))
            Dim counts As New Dictionary(Of String, Integer)
            For r = 0 To RowItems.Count - 1
                If Not ok(RowItems(r), o.ProvideRowTotals, o.ProvideRowGrandTotals, RowF.Count) Then Continue For
                For c = 0 To ColItems.Count * nD - 1
                    Dim ci = ColItems(c \ nD), d As Double
                    If Not ok(ci, o.ProvideColumnTotals, o.ProvideColumnGrandTotals, ColF.Count) OrElse (useSel AndAlso Not sel.Contains(c, r)) Then Continue For
                    If Not ToNum(Values(r, c), d) Then Continue For
                    Dim colText = If(ColF.Count = 0 AndAlso DataF.Count > 0, DataF(c Mod nD).ToString(), ItemText(ci, ColF) & If(DataF.Count > 1, " | " & DataF(c Mod nD).ToString(), ""))
                    Dim rowText = ItemText(RowItems(r), RowF)
                    Dim s = If(o.ProvideDataByColumns, colText, rowText), a = If(o.ProvideDataByColumns, rowText, colText), n As Integer
                    If Not counts.TryGetValue(s, n) Then
                        If o.MaxAllowedSeriesCount > 0 AndAlso counts.Count >= o.MaxAllowedSeriesCount Then Continue For
                    End If
                    If o.MaxAllowedPointCountInSeries > 0 AndAlso n >= o.MaxAllowedPointCountInSeries Then Continue For
                    counts(s) = n + 1
                    dt.Rows.Add(s, a, d)
                Next
            Next
            Return dt
        End Function
#End Region
    End Class
End Namespace

Namespace DevExpress.XtraPivotGrid.Data
    ''' <summary>The cells of a pivot grid: RowCount x ColumnCount, totals included; column index = column item x data field.</summary>
    Public Class PivotGridCells
        Private ReadOnly _g As PivotGridControl
        Private _sel As Rectangle
        Friend Sub New(g As PivotGridControl)
            _g = g
        End Sub
        Public ReadOnly Property RowCount As Integer
            Get
                _g.EnsureComputed()
                Return _g.RowItems.Count
            End Get
        End Property
        Public ReadOnly Property ColumnCount As Integer
            Get
                _g.EnsureComputed()
                Return _g.ColItems.Count * Math.Max(1, _g.DataF.Count)
            End Get
        End Property
        Public Function GetCellInfo(columnIndex As Integer, rowIndex As Integer) As PivotCellEventArgs
            _g.EnsureComputed()
            Return New PivotCellEventArgs(_g, columnIndex, rowIndex)
        End Function
        ''' <summary>Selected cells (x = column, y = row); the grid's own selection sets it too.</summary>
        Public Property Selection As Rectangle
            Get
                Return _sel
            End Get
            Set(value As Rectangle)
                SetSelection(value)
            End Set
        End Property
        Friend Sub SetSelection(r As Rectangle)
            If r = _sel Then Return
            _sel = r
            _g.OnSelectionChanged()
        End Sub
        Private _focus As Point
        ''' <summary>The grid's current data cell (x = column, y = row), kept inside the cells.</summary>
        Public Property FocusedCell As Point
            Get
                Return New Point(Math.Max(0, Math.Min(_focus.X, ColumnCount - 1)), Math.Max(0, Math.Min(_focus.Y, RowCount - 1)))
            End Get
            Set(value As Point)
                _focus = value
            End Set
        End Property
    End Class
End Namespace

Namespace DevExpress.XtraPivotGrid.Customization
    ''' <summary>The field list: each field's area and visibility, applied at once.</summary>
    Public Class PivotCustomizationForm
        Inherits Form
        Public Sub New(g As PivotGridControl)
            Text = "PivotGrid Field List" : Size = New Size(380, 420) : FormBorderStyle = FormBorderStyle.SizableToolWindow
            Dim dgv As New DataGridView With {.Dock = DockStyle.Fill, .AllowUserToAddRows = False, .RowHeadersVisible = False, .AutoGenerateColumns = False}
            dgv.Columns.Add(New DataGridViewTextBoxColumn With {.HeaderText = "Field", .ReadOnly = True, .Width = 160})
            Dim areaCol As New DataGridViewComboBoxColumn With {.HeaderText = "Area", .Width = 110}
            areaCol.Items.AddRange([Enum].GetNames(GetType(PivotArea)))
            dgv.Columns.Add(areaCol)
            dgv.Columns.Add(New DataGridViewCheckBoxColumn With {.HeaderText = "Visible", .Width = 60})
            For Each f In g.Fields
                dgv.Rows.Add(f.ToString(), f.Area.ToString(), f.Visible)
            Next
            AddHandler dgv.CurrentCellDirtyStateChanged, Sub() dgv.CommitEdit(DataGridViewDataErrorContexts.Commit)
            AddHandler dgv.CellValueChanged, Sub(s, e)
                                                 If e.RowIndex < 0 OrElse e.RowIndex >= g.Fields.Count Then Return
                                                 Dim f = g.Fields(e.RowIndex), v = dgv.Rows(e.RowIndex).Cells(e.ColumnIndex).Value
                                                 If e.ColumnIndex = 1 Then f.Area = CType([Enum].Parse(GetType(PivotArea), CStr(v)), PivotArea)
                                                 If e.ColumnIndex = 2 Then f.Visible = CBool(v)
                                             End Sub
            Controls.Add(dgv)
        End Sub
    End Class
End Namespace
