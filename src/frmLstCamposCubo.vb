Imports DevExpress.XtraEditors
Imports DevExpress.XtraPivotGrid

''' <summary>
''' The field list of the selected report: every field with its area. The buttons move the selected
''' fields to the rows, columns, filters or data, or hide them.
''' </summary>
Public Class frmLstCamposCubo
    Inherits XtraForm

    Private grid As PivotGridControl
    ''' <summary>
    ''' Holds the first control of the tab selected in frmInformesDev when that control is a pivot
    ''' grid. It stays Nothing when the tab is "Help", is empty or holds something else, and then
    ''' every button does nothing.
    ''' </summary>
    Private ReadOnly campos As New List(Of PivotGridField)
    ''' <summary>
    ''' Item i of this list always shows campos(i), because Rellenar adds items in campos order;
    ''' Mover relies on this to turn a selected index into a field.
    ''' </summary>
    Friend WithEvents lstCampos As ListBoxControl
    Friend WithEvents btnFilas As SimpleButton
    Friend WithEvents btnColumnas As SimpleButton
    Friend WithEvents btnFiltros As SimpleButton
    Friend WithEvents btnDatos As SimpleButton
    Friend WithEvents btnOcultar As SimpleButton
    Friend WithEvents btnCerrar As SimpleButton

    Public Sub New()
        Dim botones As New PanelControl With {.Dock = DockStyle.Right, .Width = 110, .Padding = New Padding(6)}
        lstCampos = New ListBoxControl With {.Dock = DockStyle.Fill, .Name = "lstCampos"}
        btnFilas = New SimpleButton With {.Text = "Rows"}
        btnColumnas = New SimpleButton With {.Text = "Columns"}
        btnFiltros = New SimpleButton With {.Text = "Filters"}
        btnDatos = New SimpleButton With {.Text = "Data"}
        btnOcultar = New SimpleButton With {.Text = "Hide"}
        btnCerrar = New SimpleButton With {.Text = "Close", .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom, .Height = 28}
        ' Docked children are laid out from the last added: the first button ends up on top.
        For Each b As SimpleButton In {btnOcultar, btnDatos, btnFiltros, btnColumnas, btnFilas}
            b.Dock = DockStyle.Top
            b.Height = 28
            botones.Controls.Add(b)
        Next
        ' The close button is added after the top-docked buttons, so it sits alone at the panel's
        ' bottom.
        botones.Controls.Add(btnCerrar)
        ' The list is added before the panel, so the right-docked panel is laid out first and the
        ' list fills only the space left over.
        Controls.Add(lstCampos)
        Controls.Add(botones)
        ' Pressing Esc clicks btnCerrar, so the dialog still closes with DialogResult.OK.
        CancelButton = btnCerrar
        ClientSize = New Size(420, 320)
        MinimizeBox = False
        Name = "frmLstCamposCubo"
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        Text = "Field list"
    End Sub

    Private Sub frmLstCamposCubo_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        DevTab = frmInformesDev.XtraTab.SelectedTabPage
        ' TryCast gives Nothing when the tab's first control is not a PivotGridControl, which the
        ' next line turns into an empty list.
        If DevTab IsNot Nothing AndAlso DevTab.Text <> "Help" AndAlso DevTab.Controls.Count > 0 Then grid = TryCast(DevTab.Controls(0), PivotGridControl)
        If grid Is Nothing Then Exit Sub
        For Each f As PivotGridField In grid.Fields
            ' The INFORMATION_CUBE field is left out, so it is never listed and cannot be moved or
            ' hidden.
            If f.FieldName <> "INFORMATION_CUBE" Then campos.Add(f)
        Next
        Rellenar()
    End Sub

    ''' <summary>Lists each field as "caption [area]" ("[Hidden]" when not shown), keeping the selection.</summary>
    Private Sub Rellenar()
        ' The selection is saved by index before the items are cleared. It can be restored after
        ' the rebuild because the items come back in the same order.
        Dim seleccion As List(Of Integer) = lstCampos.SelectedIndices.Cast(Of Integer)().ToList()
        lstCampos.BeginUpdate()
        lstCampos.Items.Clear()
        For Each f As PivotGridField In campos
            Dim area As String = "Hidden"
            If f.Visible Then
                Select Case f.Area
                    Case PivotArea.RowArea : area = "Rows"
                    Case PivotArea.ColumnArea : area = "Columns"
                    Case PivotArea.FilterArea : area = "Filters"
                    Case PivotArea.DataArea : area = "Data"
                End Select
            End If
            ' A row reads, for example, "Brand  [Rows]", or "Brand  [Hidden]" for a field that is
            ' not visible.
            lstCampos.Items.Add(f.ToString() & "  [" & area & "]")
        Next
        For Each i As Integer In seleccion
            lstCampos.SetSelected(i, True)
        Next
        lstCampos.EndUpdate()
    End Sub

    ''' <summary>Shows the selected fields in area, or hides them when area is Nothing.</summary>
    Private Sub Mover(ByVal area As PivotArea?)
        If grid Is Nothing OrElse lstCampos.SelectedIndices.Count = 0 Then Exit Sub
        ' Batching the changes lets the grid lay itself out once after all the selected fields
        ' have moved.
        grid.BeginUpdate()
        For Each i As Integer In lstCampos.SelectedIndices
            If area.HasValue Then
                ' A hidden field keeps its last area. Showing it again always sets both the area
                ' and Visible.
                campos(i).Area = area.Value
                campos(i).Visible = True
            Else
                campos(i).Visible = False
            End If
        Next
        grid.EndUpdate()
        ' Rebuilding the list refreshes every area label and keeps the same fields selected for
        ' the next button.
        Rellenar()
    End Sub

    Private Sub btnFilas_Click(sender As Object, e As EventArgs) Handles btnFilas.Click
        Mover(PivotArea.RowArea)
    End Sub

    Private Sub btnColumnas_Click(sender As Object, e As EventArgs) Handles btnColumnas.Click
        Mover(PivotArea.ColumnArea)
    End Sub

    Private Sub btnFiltros_Click(sender As Object, e As EventArgs) Handles btnFiltros.Click
        Mover(PivotArea.FilterArea)
    End Sub

    Private Sub btnDatos_Click(sender As Object, e As EventArgs) Handles btnDatos.Click
        Mover(PivotArea.DataArea)
    End Sub

    Private Sub btnOcultar_Click(sender As Object, e As EventArgs) Handles btnOcultar.Click
        ' Nothing becomes a PivotArea? with no value, which Mover treats as hiding the fields.
        Mover(Nothing)
    End Sub
End Class
