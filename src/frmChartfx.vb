''' <summary>
''' The ChartFX charts of the reports: ChartFxDev.Generar_GraficoDev and Grafico_BurbujaDev add one
''' tab per chart to XtraTab. A double click on a tab closes it.
''' </summary>
Public Class frmChartfx
    Inherits DevExpress.XtraEditors.XtraForm

    Friend WithEvents XtraTab As DevExpress.XtraTab.XtraTabControl

    Public Sub New()
        XtraTab = New DevExpress.XtraTab.XtraTabControl With {.Dock = DockStyle.Fill, .Name = "XtraTab"}
        Controls.Add(XtraTab)
        ClientSize = New Size(900, 600)
        Name = "frmChartfx"
        StartPosition = FormStartPosition.CenterScreen
        Text = "Charts"
    End Sub

    Private Sub XtraTab_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles XtraTab.MouseDoubleClick
        For i As Integer = 0 To XtraTab.TabPages.Count - 1
            If XtraTab.GetTabRect(i).Contains(e.Location) Then
                XtraTab.TabPages(i).Dispose()
                Exit For
            End If
        Next
    End Sub
End Class
