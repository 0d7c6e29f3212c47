Namespace WaitForm_SetDescription

    ''' <summary>
    ''' The wait form that SplashScreenManager shows while a report or a presentation is made; it shows
    ''' the caption and the description that SetWaitFormCaption/SetWaitFormDescription send.
    ''' </summary>
    Public Class WaitForm1
        Inherits DevExpress.XtraWaitForm.WaitForm

        Friend progressPanel1 As DevExpress.XtraWaitForm.ProgressPanel

        Public Sub New()
            progressPanel1 = New DevExpress.XtraWaitForm.ProgressPanel With {.Dock = DockStyle.Fill, .Name = "progressPanel1"}
            Controls.Add(progressPanel1)
            ClientSize = New Size(260, 76)
            Name = "WaitForm1"
            Text = "Please wait"
        End Sub

        Public Overrides Sub SetCaption(ByVal caption As String)
            MyBase.SetCaption(caption)
            progressPanel1.Caption = caption
        End Sub

        Public Overrides Sub SetDescription(ByVal description As String)
            MyBase.SetDescription(description)
            progressPanel1.Description = description
        End Sub
    End Class

End Namespace
