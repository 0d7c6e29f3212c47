Imports DevExpress.XtraEditors

''' <summary>
''' Asks a basket administrator which brand leads the promotional activity report: lists the brands
''' (column MARCA) that sql returns and puts the chosen one in frmSeleccion.marcaSeleccionadaOrden,
''' "" when none is chosen (the brands then keep the order of sql).
''' </summary>
Public Class frmSelecMarcaOrden
    Inherits XtraForm

    Public sql As String = ""
    Friend WithEvents lstMarcas As New ListBoxControl With {.SelectionMode = SelectionMode.One, .Dock = DockStyle.Fill}
    Friend WithEvents btnAceptar As New SimpleButton With {.Text = "OK", .Dock = DockStyle.Bottom, .Height = 28}

    Public Sub New()
        Controls.Add(lstMarcas)
        Controls.Add(New LabelControl With {.Text = "Brand shown first:", .Dock = DockStyle.Top, .Height = 22, .TextAlign = ContentAlignment.MiddleLeft})
        Controls.Add(btnAceptar)
        AcceptButton = btnAceptar
        ClientSize = New Size(260, 300)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        Text = "Brand order"
    End Sub

    ' The default instance is shown again for each report, so the list is read each time it shows.
    Private Sub frmSelecMarcaOrden_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        If Not Visible Then Return
        frmSeleccion.marcaSeleccionadaOrden = ""
        lstMarcas.Items.Clear()
        For Each r As DataRow In WebDs.MyReader(sql, True, "WEBDS_KEY_PLACEHOLDER", "Table").Tables("Table").Rows
            lstMarcas.Items.Add(r("MARCA").ToString)
        Next
    End Sub

    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click, lstMarcas.DoubleClick
        If lstMarcas.SelectedItem IsNot Nothing Then frmSeleccion.marcaSeleccionadaOrden = lstMarcas.SelectedItem.ToString
        Close()
    End Sub
End Class
