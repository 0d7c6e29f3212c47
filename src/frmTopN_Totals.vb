Imports DevExpress.XtraEditors
Imports DevExpress.XtraPivotGrid

''' <summary>
''' Opened with tipoForm = "TOP_N" on the selected report: shows only the first N values of a row or
''' column field, ranked by a data field (largest first). "Show all" takes the limit off again.
''' </summary>
Public Class frmTopN_Totals
    Inherits XtraForm

    Public tipoForm As String = ""
    Private grid As PivotGridControl
    ''' <summary>
    ''' Row-area fields come first and column-area fields after them, in the same order as the items
    ''' of cmbCampo, so the combo's SelectedIndex is used directly as the index into this list.
    ''' </summary>
    Private ReadOnly campos As New List(Of PivotGridField)
    ''' <summary>
    ''' Data-area fields, kept in the same order as the items of cmbMedida, so either index serves
    ''' for both.
    ''' </summary>
    Private ReadOnly medidas As New List(Of PivotGridField)
    Friend WithEvents cmbCampo As ComboBoxEdit
    Friend WithEvents cmbMedida As ComboBoxEdit
    Friend WithEvents spinN As SpinEdit
    Friend WithEvents btnAplicar As SimpleButton
    Friend WithEvents btnTodos As SimpleButton
    Friend WithEvents btnCerrar As SimpleButton

    Public Sub New()
        cmbCampo = New ComboBoxEdit With {.DropDownStyle = ComboBoxStyle.DropDownList, .Location = New Point(120, 12), .Size = New Size(210, 21)}
        cmbMedida = New ComboBoxEdit With {.DropDownStyle = ComboBoxStyle.DropDownList, .Location = New Point(120, 42), .Size = New Size(210, 21)}
        ' The count can be set from 1 to 10000 and starts at 10.
        spinN = New SpinEdit With {.Minimum = 1, .Maximum = 10000, .Value = 10, .Location = New Point(120, 72), .Size = New Size(70, 20)}
        btnAplicar = New SimpleButton With {.Text = "Apply", .Location = New Point(12, 108), .Size = New Size(100, 26)}
        btnTodos = New SimpleButton With {.Text = "Show all", .Location = New Point(121, 108), .Size = New Size(100, 26)}
        btnCerrar = New SimpleButton With {.Text = "Close", .Location = New Point(230, 108), .Size = New Size(100, 26)}
        Controls.Add(New LabelControl With {.Text = "Field:", .Location = New Point(12, 15), .AutoSize = True})
        Controls.Add(New LabelControl With {.Text = "Ranked by:", .Location = New Point(12, 45), .AutoSize = True})
        Controls.Add(New LabelControl With {.Text = "Number of values:", .Location = New Point(12, 75), .AutoSize = True})
        Controls.AddRange(New Control() {cmbCampo, cmbMedida, spinN, btnAplicar, btnTodos, btnCerrar})
        ClientSize = New Size(345, 146)
        FormBorderStyle = FormBorderStyle.FixedToolWindow
        Name = "frmTopN_Totals"
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterScreen
        Text = "Top N values"
    End Sub

    ''' <summary>Lists the row and column fields and the data fields of the selected report.</summary>
    Private Sub frmTopN_Totals_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Takes the pivot grid from the report tab selected on frmInformesDev. A tab captioned
        ' "Help", a tab with no controls, or a first control that is not a PivotGridControl leaves
        ' grid Nothing, and then both lists stay empty.
        DevTab = frmInformesDev.XtraTab.SelectedTabPage
        If DevTab IsNot Nothing AndAlso DevTab.Text <> "Help" AndAlso DevTab.Controls.Count > 0 Then grid = TryCast(DevTab.Controls(0), PivotGridControl)
        ' Without a grid the combos have no items and SelectedIndex stays -1, so Apply and Show
        ' all return at once.
        If grid Is Nothing Then Exit Sub
        campos.AddRange(grid.GetFieldsByArea(PivotArea.RowArea))
        campos.AddRange(grid.GetFieldsByArea(PivotArea.ColumnArea))
        medidas.AddRange(grid.GetFieldsByArea(PivotArea.DataArea))
        cmbCampo.Items.AddRange(campos.Select(Function(f) CObj(f.ToString())).ToArray())
        cmbMedida.Items.AddRange(medidas.Select(Function(f) CObj(f.ToString())).ToArray())
        ' Setting the index raises SelectedIndexChanged, which loads that field's current limit
        ' and ranking measure into the controls.
        If campos.Count > 0 Then cmbCampo.SelectedIndex = 0
        If medidas.Count > 0 Then cmbMedida.SelectedIndex = 0
    End Sub

    Private Sub cmbCampo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbCampo.SelectedIndexChanged
        If cmbCampo.SelectedIndex < 0 Then Exit Sub
        Dim f As PivotGridField = campos(cmbCampo.SelectedIndex)
        ' A field that is already limited shows its count, capped at the spinner's maximum (for
        ' example, a TopValueCount of 25 sets the spinner to 25). A count of 0 means no limit, and
        ' the spinner keeps its previous value.
        If f.TopValueCount > 0 Then spinN.Value = Math.Min(spinN.Maximum, f.TopValueCount)
        ' The field's current ranking measure is preselected only when it is one of the data-area
        ' fields listed here.
        If f.SortBySummaryInfo.Field IsNot Nothing AndAlso medidas.Contains(f.SortBySummaryInfo.Field) Then cmbMedida.SelectedIndex = medidas.IndexOf(f.SortBySummaryInfo.Field)
    End Sub

    Private Sub btnAplicar_Click(sender As Object, e As EventArgs) Handles btnAplicar.Click
        If grid Is Nothing OrElse cmbCampo.SelectedIndex < 0 OrElse cmbMedida.SelectedIndex < 0 Then Exit Sub
        Dim f As PivotGridField = campos(cmbCampo.SelectedIndex)
        ' BeginUpdate and EndUpdate wrap the property changes so the grid recalculates once, after
        ' all of them.
        grid.BeginUpdate()
        ' Conditions are cleared so that any left over from earlier sorting do not take part in
        ' the ranking.
        f.SortBySummaryInfo.Conditions.Clear()
        f.SortBySummaryInfo.Field = medidas(cmbMedida.SelectedIndex)
        ' Descending order makes the first N values the largest. TopValueShowOthers set to False
        ' hides the rest, rather than gathering them into an extra "Others" item.
        f.SortOrder = PivotSortOrder.Descending
        f.TopValueShowOthers = False
        f.TopValueCount = CInt(spinN.Value)
        grid.EndUpdate()
    End Sub

    Private Sub btnTodos_Click(sender As Object, e As EventArgs) Handles btnTodos.Click
        If grid Is Nothing OrElse cmbCampo.SelectedIndex < 0 Then Exit Sub
        ' Only the limit is removed; the sort order and ranking measure from Apply stay, so the
        ' values remain ordered largest first.
        campos(cmbCampo.SelectedIndex).TopValueCount = 0
    End Sub

    Private Sub btnCerrar_Click(sender As Object, e As EventArgs) Handles btnCerrar.Click
        Close()
    End Sub
End Class
