''' <summary>
''' A small progress window: a text over a bar. MostrarProgressBar shows it and PerformStep moves it
''' on; the callers close it with frmProgressDialog.Close().
''' </summary>
Public Class frmProgressDialog
    Inherits DevExpress.XtraEditors.XtraForm

    Friend lblTexto As DevExpress.XtraEditors.LabelControl
    Friend barra As ProgressBar

    Public Sub New()
        lblTexto = New DevExpress.XtraEditors.LabelControl With {.AutoSize = False, .Location = New Point(12, 12), .Size = New Size(336, 18)}
        barra = New ProgressBar With {.Location = New Point(12, 38), .Size = New Size(336, 20), .Step = 1}
        Controls.Add(lblTexto)
        Controls.Add(barra)
        ClientSize = New Size(360, 72)
        ControlBox = False
        FormBorderStyle = FormBorderStyle.FixedDialog
        Name = "frmProgressDialog"
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterScreen
    End Sub
End Class

''' <summary>Shows and moves on the progress window (frmProgressDialog).</summary>
Public Module ProgressDialog

    ''' <summary>
    ''' Shows frmProgressDialog centred on owner (on the screen without one): title as its caption,
    ''' text over a bar of maxSteps steps at start. topMost keeps it above every window.
    ''' </summary>
    Public Sub MostrarProgressBar(ByVal title As String, ByVal text As String, ByVal maxSteps As Integer, ByVal owner As Form,
                                  ByVal start As Integer, ByVal topMost As Boolean)
        Dim f As frmProgressDialog = frmProgressDialog
        f.Text = title
        f.lblTexto.Text = text
        f.barra.Maximum = Math.Max(1, maxSteps)
        f.barra.Value = Math.Min(Math.Max(0, start), f.barra.Maximum)
        f.TopMost = topMost
        If Not f.Visible Then
            If owner IsNot Nothing AndAlso owner.Visible Then
                f.StartPosition = FormStartPosition.Manual
                f.Location = New Point(owner.Left + (owner.Width - f.Width) \ 2, owner.Top + (owner.Height - f.Height) \ 2)
                f.Show(owner)
            Else
                f.Show()
            End If
        End If
        f.Refresh()
    End Sub

    ''' <summary>Moves the shown progress window one step on, with text; does nothing when none is shown.</summary>
    Public Sub PerformStep(ByVal text As String)
        Dim f As frmProgressDialog = Application.OpenForms.OfType(Of frmProgressDialog)().FirstOrDefault()
        If f Is Nothing Then Exit Sub
        f.lblTexto.Text = text
        f.barra.PerformStep()
        f.Refresh()
    End Sub

End Module
