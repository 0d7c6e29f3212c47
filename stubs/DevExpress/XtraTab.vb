' Stands in for DevExpress.XtraTab (DevExpress.XtraEditors assembly): a tab control and its pages over
' TabControl/TabPage, with SelectedTabPage, the SelectedPageChanged event and a BackColor of its own.
Namespace DevExpress.XtraTab

    Public Class TabPageChangedEventArgs
        Inherits EventArgs

        Public Sub New(prevPage As XtraTabPage, page As XtraTabPage)
            Me.PrevPage = prevPage
            Me.Page = page
        End Sub

        Public ReadOnly Property PrevPage As XtraTabPage
        Public ReadOnly Property Page As XtraTabPage
    End Class

    Public Delegate Sub TabPageChangedEventHandler(sender As Object, e As TabPageChangedEventArgs)

    Public Class XtraTabPage
        Inherits TabPage
    End Class

    Public Class XtraTabControl
        Inherits TabControl
        Implements ISupportInitialize

        Private shownPage As XtraTabPage
        Public Event SelectedPageChanged As TabPageChangedEventHandler
        Private _backColor As Color = Color.Empty

        ''' <summary>TabControl answers the system color whatever is set; this one keeps the color set.</summary>
        Public Overrides Property BackColor As Color
            Get
                Return If(_backColor.IsEmpty, MyBase.BackColor, _backColor)
            End Get
            Set(value As Color)
                _backColor = value
                OnBackColorChanged(EventArgs.Empty)
            End Set
        End Property

        ''' <summary>TabControl paints its own background with the system color, so the strip beside the page headers
        ''' is painted over with the color set.</summary>
        Protected Overrides Sub WndProc(ByRef m As Message)
            MyBase.WndProc(m)
            If m.Msg <> &HF OrElse _backColor.IsEmpty OrElse TabCount = 0 Then Return
            Dim r = GetTabRect(TabCount - 1)
            Using g = CreateGraphics(), b As New SolidBrush(_backColor)
                g.FillRectangle(b, r.Right + 2, 0, Width - r.Right - 2, r.Bottom)
            End Using
        End Sub

        Public Property SelectedTabPage As XtraTabPage
            Get
                Return TryCast(SelectedTab, XtraTabPage)
            End Get
            Set(value As XtraTabPage)
                SelectedTab = value
                CheckPageChanged()
            End Set
        End Property

        ''' <summary>Raises SelectedPageChanged when the selected page differs from the one last reported.</summary>
        Private Sub CheckPageChanged()
            Dim page = SelectedTabPage
            If page IsNot shownPage Then
                Dim prev = shownPage
                shownPage = page
                RaiseEvent SelectedPageChanged(Me, New TabPageChangedEventArgs(prev, page))
            End If
        End Sub

        Protected Overrides Sub OnSelectedIndexChanged(e As EventArgs)
            MyBase.OnSelectedIndexChanged(e)
            CheckPageChanged()
        End Sub

        Protected Overrides Sub OnControlRemoved(e As ControlEventArgs)
            MyBase.OnControlRemoved(e)
            ' Removing the last page while it is selected leaves SelectedIndex past the end until the
            ' TabControl selects another page (and raises SelectedIndexChanged).
            If SelectedIndex < TabCount Then CheckPageChanged()
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace
