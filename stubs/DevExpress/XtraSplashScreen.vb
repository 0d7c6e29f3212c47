' Stands in for DevExpress.XtraSplashScreen and DevExpress.XtraWaitForm (DevExpress.XtraEditors assembly):
' SplashScreenManager shows a small wait form of a given type over its owner and passes the caption and
' description texts on to it; WaitForm is the base of such forms, ProgressPanel a caption/description panel.
Namespace DevExpress.XtraSplashScreen

    Public Class SplashScreenManager
        Private Shared ReadOnly instance As New SplashScreenManager
        Private form As Form

        ''' <summary>The manager of the open wait form; its Set... calls do nothing while none is open.</summary>
        Public Shared ReadOnly Property [Default] As SplashScreenManager
            Get
                Return instance
            End Get
        End Property

        Public Shared ReadOnly Property IsSplashFormVisible As Boolean
            Get
                Return instance.form IsNot Nothing AndAlso Not instance.form.IsDisposed
            End Get
        End Property

        ''' <summary>Shows a new form of formType centred on parentForm (on the screen without one).</summary>
        Public Shared Sub ShowForm(parentForm As Form, formType As Type, Optional useFadeIn As Boolean = False,
                                   Optional useFadeOut As Boolean = False, Optional throwExceptionIfAlreadyOpened As Boolean = True)
            If IsSplashFormVisible Then
                If throwExceptionIfAlreadyOpened Then Throw New InvalidOperationException("The wait form is already shown.")
                Return
            End If
            Dim f = DirectCast(Activator.CreateInstance(formType), Form)
            f.ShowInTaskbar = False
            If parentForm IsNot Nothing AndAlso parentForm.Visible Then
                f.StartPosition = FormStartPosition.Manual
                f.Location = New Point(parentForm.Left + (parentForm.Width - f.Width) \ 2, parentForm.Top + (parentForm.Height - f.Height) \ 2)
                f.Show(parentForm)
            Else
                f.StartPosition = FormStartPosition.CenterScreen
                f.Show()
            End If
            f.Refresh()
            instance.form = f
        End Sub

        Public Shared Sub CloseForm(Optional throwExceptionIfAlreadyClosed As Boolean = False)
            Dim f = instance.form
            instance.form = Nothing
            If f Is Nothing OrElse f.IsDisposed Then
                If throwExceptionIfAlreadyClosed Then Throw New InvalidOperationException("No wait form is shown.")
                Return
            End If
            OnFormThread(f, Sub()
                                f.Close()
                                f.Dispose()
                            End Sub)
        End Sub

        Public Sub SetWaitFormCaption(caption As String)
            Dim w = TryCast(form, DevExpress.XtraWaitForm.WaitForm)
            If w IsNot Nothing AndAlso Not w.IsDisposed Then OnFormThread(w, Sub()
                                                                             w.SetCaption(caption)
                                                                             w.Refresh()
                                                                         End Sub)
        End Sub

        Public Sub SetWaitFormDescription(description As String)
            Dim w = TryCast(form, DevExpress.XtraWaitForm.WaitForm)
            If w IsNot Nothing AndAlso Not w.IsDisposed Then OnFormThread(w, Sub()
                                                                             w.SetDescription(description)
                                                                             w.Refresh()
                                                                         End Sub)
        End Sub

        ''' <summary>Runs the action on the form's thread (a background worker may send texts).</summary>
        Private Shared Sub OnFormThread(f As Form, action As Action)
            If f.InvokeRequired Then f.BeginInvoke(action) Else action()
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraWaitForm

    ''' <summary>A borderless form without a taskbar button; a derived form shows the texts it is sent.</summary>
    Public Class WaitForm
        Inherits DevExpress.XtraEditors.XtraForm

        Public Sub New()
            FormBorderStyle = FormBorderStyle.None
            ShowInTaskbar = False
            StartPosition = FormStartPosition.CenterParent
        End Sub

        Public Overridable Sub SetCaption(caption As String)
        End Sub

        Public Overridable Sub SetDescription(description As String)
        End Sub
    End Class

    ''' <summary>A bold caption over a description, with a running marquee bar.</summary>
    Public Class ProgressPanel
        Inherits Panel

        Private ReadOnly lblCaption As New Label With {.Dock = DockStyle.Top, .Height = 22, .Text = "Please Wait",
                                                        .TextAlign = ContentAlignment.BottomLeft}
        Private ReadOnly lblDescription As New Label With {.Dock = DockStyle.Top, .Height = 20, .Text = "Loading ...",
                                                            .TextAlign = ContentAlignment.TopLeft}
        Private ReadOnly bar As New ProgressBar With {.Dock = DockStyle.Bottom, .Height = 10, .Style = ProgressBarStyle.Marquee}

        Public Sub New()
            lblCaption.Font = New Font(Font, FontStyle.Bold)
            Controls.Add(bar)
            Controls.Add(lblDescription)
            Controls.Add(lblCaption)
            Padding = New Padding(8)
        End Sub

        Public Property Caption As String
            Get
                Return lblCaption.Text
            End Get
            Set(value As String)
                lblCaption.Text = value
            End Set
        End Property

        Public Property Description As String
            Get
                Return lblDescription.Text
            End Get
            Set(value As String)
                lblDescription.Text = value
            End Set
        End Property
    End Class

End Namespace
