' Stands in for DevExpress.XtraEditors (DevExpress.XtraEditors assembly): the form base, the editors and
' containers of the forms, each over the nearest Windows Forms control, and XtraMessageBox.
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Repository

Namespace DevExpress.XtraEditors

    Public Class XtraForm
        Inherits Form

        Public ReadOnly Property LookAndFeel As New DevExpress.LookAndFeel.UserLookAndFeel
    End Class

    ''' <summary>
    ''' A panel with a caption header 20 pixels high; its children fill the area under the header.
    ''' Click and MouseDoubleClick come from clicks on the control's own surface, which is the
    ''' header when a child fills the rest. A clicked group comes to the front, so a header that
    ''' the code expands over its neighbours is seen whole.
    ''' </summary>
    Public Class GroupControl
        Inherits Panel
        Implements ISupportInitialize

        Private Const HeaderHeight As Integer = 20
        Private _showCaption As Boolean = True

        Public Sub New()
            SetStyle(ControlStyles.ResizeRedraw Or ControlStyles.OptimizedDoubleBuffer, True)
            Padding = New Padding(2, HeaderHeight, 2, 2)
        End Sub

        Public Property ShowCaption As Boolean
            Get
                Return _showCaption
            End Get
            Set(value As Boolean)
                _showCaption = value
                Padding = New Padding(2, If(value, HeaderHeight, 2), 2, 2)
                Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' A clicked group is brought to the front here, while a DevExpress GroupControl does not
        ''' change its z-order when clicked.
        ''' </summary>
        Protected Overrides Sub OnClick(e As EventArgs)
            BringToFront()
            MyBase.OnClick(e)
        End Sub

        Protected Overrides Sub OnTextChanged(e As EventArgs)
            MyBase.OnTextChanged(e)
            Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            If _showCaption Then
                Dim header As New Rectangle(1, 1, Width - 2, HeaderHeight - 1)
                e.Graphics.FillRectangle(SystemBrushes.ControlLight, header)
                e.Graphics.DrawLine(SystemPens.ControlDark, 0, HeaderHeight - 1, Width, HeaderHeight - 1)
                Using f As New Font(Font, FontStyle.Bold)
                    TextRenderer.DrawText(e.Graphics, Text, f, New Rectangle(4, 0, Width - 8, HeaderHeight),
                                          ForeColor, TextFormatFlags.VerticalCenter Or TextFormatFlags.Left Or TextFormatFlags.EndEllipsis)
                End Using
            End If
            e.Graphics.DrawRectangle(SystemPens.ControlDark, 0, 0, Width - 1, Height - 1)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>A list box with multi-select (Ctrl/Shift) that tolerates indexes past its end.</summary>
    Public Class ListBoxControl
        Inherits ListBox
        Implements ISupportInitialize

        Public Sub New()
            ' Multi-select is switched on by default in this stub, while a DevExpress
            ' ListBoxControl starts with SelectionMode.One.
            SelectionMode = SelectionMode.MultiExtended
            IntegralHeight = False
        End Sub

        Public ReadOnly Property ItemCount As Integer
            Get
                Return Items.Count
            End Get
        End Property

        Public Shadows Sub SetSelected(index As Integer, value As Boolean)
            ' Indexes outside the list are ignored, whereas the inherited ListBox.SetSelected
            ' throws ArgumentOutOfRangeException for them.
            If index >= 0 AndAlso index < Items.Count Then MyBase.SetSelected(index, value)
        End Sub

        Public Sub UnSelectAll()
            ClearSelected()
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class LabelControl
        Inherits Label
    End Class

    Public Enum ImageLocation
        [Default]
        MiddleCenter
        MiddleLeft
        MiddleRight
    End Enum

    Public Class SimpleButtonImageOptions
        Private ReadOnly owner As Button
        Private _location As ImageLocation

        Friend Sub New(owner As Button)
            Me.owner = owner
        End Sub

        Public Property Image As Image
            Get
                Return owner.Image
            End Get
            Set(value As Image)
                owner.Image = value
            End Set
        End Property

        Public Property Location As ImageLocation
            Get
                Return _location
            End Get
            Set(value As ImageLocation)
                _location = value
                Select Case value
                    Case ImageLocation.MiddleLeft
                        owner.ImageAlign = ContentAlignment.MiddleLeft
                        owner.TextImageRelation = TextImageRelation.ImageBeforeText
                    Case ImageLocation.MiddleRight
                        owner.ImageAlign = ContentAlignment.MiddleRight
                        owner.TextImageRelation = TextImageRelation.TextBeforeImage
                    Case Else
                        owner.ImageAlign = ContentAlignment.MiddleCenter
                        owner.TextImageRelation = TextImageRelation.Overlay
                End Select
            End Set
        End Property
    End Class

    Public Class SimpleButton
        Inherits Button

        Private Shared ReadOnly tips As New ToolTip
        Private _toolTip As String = ""
        Public ReadOnly Property Appearance As New AppearanceObject
        Public ReadOnly Property ImageOptions As SimpleButtonImageOptions

        Public Sub New()
            ImageOptions = New SimpleButtonImageOptions(Me)
            ' Only the appearance's Font reaches the button and its colors are ignored here,
            ' unlike a DevExpress SimpleButton, which also paints with the appearance's back and
            ' fore colors.
            AddHandler Appearance.Changed, Sub() If Appearance.Font IsNot Nothing Then Font = Appearance.Font
        End Sub

        Public Property ToolTip As String
            Get
                Return _toolTip
            End Get
            Set(value As String)
                _toolTip = value
                tips.SetToolTip(Me, value)
            End Set
        End Property
    End Class

    Public Class CheckEdit
        Inherits CheckBox

        Public ReadOnly Property Properties As New RepositoryItemCheckEdit

        Public Sub New()
            AddHandler Properties.CaptionChanged, Sub() Text = Properties.Caption
        End Sub
    End Class

    Public Class TextEdit
        Inherits TextBox

        Public ReadOnly Property Properties As New RepositoryItemTextEdit
        Public Property MenuManager As DevExpress.XtraBars.BarManager

        Public Sub New()
            ' Only a non-empty BackColor is copied from Properties.Appearance, while a DevExpress
            ' TextEdit also applies the appearance's fore color and font.
            AddHandler Properties.Appearance.Changed,
                Sub() If Not Properties.Appearance.BackColor.IsEmpty Then BackColor = Properties.Appearance.BackColor
        End Sub
    End Class

    Public Class SpinEdit
        Inherits NumericUpDown

        Public Event EditValueChanged As EventHandler

        Public Property EditValue As Object
            Get
                Return Value
            End Get
            Set(v As Object)
                ' Nothing converts to 0. A value outside Minimum to Maximum (0 to 100 by default)
                ' throws ArgumentOutOfRangeException, as NumericUpDown.Value does, while a
                ' DevExpress SpinEdit with its default MinValue and MaxValue of 0 sets no limits.
                Value = Convert.ToDecimal(v)
            End Set
        End Property

        Protected Overrides Sub OnValueChanged(e As EventArgs)
            MyBase.OnValueChanged(e)
            RaiseEvent EditValueChanged(Me, e)
        End Sub
    End Class

    Public Class ComboBoxEdit
        Inherits ComboBox
    End Class

    Public Class PanelControl
        Inherits Panel
        Implements ISupportInitialize

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class SplitContainerControl
        Inherits SplitContainer

        Public Property SplitterPosition As Integer
            Get
                Return SplitterDistance
            End Get
            Set(value As Integer)
                SplitterDistance = value
            End Set
        End Property

        ''' <summary>True puts the panels side by side, False one above the other.</summary>
        Public Property Horizontal As Boolean
            Get
                Return Orientation = Orientation.Vertical
            End Get
            Set(value As Boolean)
                Orientation = If(value, Orientation.Vertical, Orientation.Horizontal)
            End Set
        End Property
    End Class

    Public NotInheritable Class XtraMessageBox
        Public Shared Function Show(text As String) As DialogResult
            Return MessageBox.Show(text)
        End Function

        Public Shared Function Show(text As String, caption As String) As DialogResult
            Return MessageBox.Show(text, caption)
        End Function

        Public Shared Function Show(text As String, caption As String, buttons As MessageBoxButtons) As DialogResult
            Return MessageBox.Show(text, caption, buttons)
        End Function

        Public Shared Function Show(text As String, caption As String, buttons As MessageBoxButtons, icon As MessageBoxIcon) As DialogResult
            Return MessageBox.Show(text, caption, buttons, icon)
        End Function

        Public Shared Function Show(text As String, caption As String, buttons As MessageBoxButtons, icon As MessageBoxIcon,
                                    defaultButton As MessageBoxDefaultButton) As DialogResult
            Return MessageBox.Show(text, caption, buttons, icon, defaultButton)
        End Function
    End Class

End Namespace

Namespace DevExpress.XtraEditors.Repository

    ''' <summary>The settings of an editor, shared by the controls and cells that use it.</summary>
    Public Class RepositoryItem
        Inherits Component
        Implements ISupportInitialize

        Public Property Name As String = ""

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class RepositoryItemCollection
        Inherits DevExpress.Utils.RangeCollection(Of RepositoryItem)
    End Class

    Public Class RepositoryItemTextEdit
        Inherits RepositoryItem

        Public ReadOnly Property Appearance As New AppearanceObject
    End Class

    Public Class RepositoryItemDateEdit
        Inherits RepositoryItemTextEdit
    End Class

    Public Class RepositoryItemCheckEdit
        Inherits RepositoryItem

        Private _caption As String = ""
        Friend Event CaptionChanged As EventHandler

        Public Property Caption As String
            Get
                Return _caption
            End Get
            Set(value As String)
                _caption = value
                RaiseEvent CaptionChanged(Me, EventArgs.Empty)
            End Set
        End Property
    End Class

    Public Class RepositoryItemMarqueeProgressBar
        Inherits RepositoryItem
    End Class

    Public Class RepositoryItemProgressBar
        Inherits RepositoryItem

        Public ReadOnly Property DisplayFormat As New FormatInfo
        Public Property ShowTitle As Boolean
    End Class

End Namespace
