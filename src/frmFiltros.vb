''' <summary>
''' The cube information of a report: MostrarInformacionCubo sets GridInfo to a grid of the
''' selection's Data/Value rows, which fills the form.
''' </summary>
Public Class frmFiltros
    Inherits DevExpress.XtraEditors.XtraForm

    Private _gridInfo As DevExpress.XtraGrid.GridControl
    Friend WithEvents btnCerrar As DevExpress.XtraEditors.SimpleButton

    Public Sub New()
        btnCerrar = New DevExpress.XtraEditors.SimpleButton With {.Text = "Close", .Dock = DockStyle.Bottom, .Height = 28,
                                                                 .DialogResult = DialogResult.OK, .Name = "btnCerrar"}
        Controls.Add(btnCerrar)
        AcceptButton = btnCerrar
        CancelButton = btnCerrar
        ClientSize = New Size(560, 380)
        MinimizeBox = False
        Name = "frmFiltros"
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        Text = "Cube information"
    End Sub

    ''' <summary>The grid shown; a new one replaces the one shown before.</summary>
    Public Property GridInfo As DevExpress.XtraGrid.GridControl
        Get
            Return _gridInfo
        End Get
        Set(value As DevExpress.XtraGrid.GridControl)
            If _gridInfo IsNot Nothing AndAlso _gridInfo IsNot value Then
                Controls.Remove(_gridInfo)
                _gridInfo.Dispose()
            End If
            _gridInfo = value
            If value IsNot Nothing Then
                value.Dock = DockStyle.Fill
                Controls.Add(value)
                value.BringToFront()
            End If
        End Set
    End Property
End Class
