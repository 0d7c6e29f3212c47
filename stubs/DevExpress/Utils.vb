' Stands in for DevExpress.Utils (DevExpress.Data / DevExpress.Utils assemblies), DevExpress.LookAndFeel and
' DevExpress.Skins: the enums, the appearance and format settings objects, DefaultLookAndFeel and SkinManager.
Namespace DevExpress.Utils

    Public Enum DefaultBoolean
        [True]
        [False]
        [Default]
    End Enum

    Public Enum HorzAlignment
        [Default]
        Near
        Center
        Far
    End Enum

    Public Enum FormatType
        None
        Numeric
        DateTime
        Custom
    End Enum

    ''' <summary>How a value is shown: FormatString is a .NET composite ("{0}%") or format ("#,0.00%") string.</summary>
    Public Class FormatInfo
        Public Property FormatString As String = ""
        Public Property FormatType As FormatType = FormatType.None

        Public Function GetDisplayText(value As Object) As String
            If value Is Nothing OrElse IsDBNull(value) Then Return ""
            If FormatType = FormatType.None OrElse String.IsNullOrEmpty(FormatString) Then Return value.ToString()
            If FormatString.Contains("{") Then Return String.Format(FormatString, value)
            Dim f = TryCast(value, IFormattable)
            Return If(f Is Nothing, value.ToString(), f.ToString(FormatString, Nothing))
        End Function
    End Class

    Public Class TextOptions
        Public Property HAlignment As HorzAlignment
    End Class

    Public Class AppearanceOptions
        Public Property UseFont As Boolean
        Public Property UseForeColor As Boolean
        Public Property UseBackColor As Boolean
    End Class

    ''' <summary>Colours and font of a control or bar item; Changed tells the owner to show them.</summary>
    Public Class AppearanceObject
        Private _fore, _back As Color
        Private _font As Font
        Public Event Changed As EventHandler
        Public ReadOnly Property Options As New AppearanceOptions
        Public ReadOnly Property TextOptions As New TextOptions

        Public Property ForeColor As Color
            Get
                Return _fore
            End Get
            Set(value As Color)
                _fore = value
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property

        Public Property BackColor As Color
            Get
                Return _back
            End Get
            Set(value As Color)
                _back = value
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property

        Public Property Font As Font
            Get
                Return _font
            End Get
            Set(value As Font)
                _font = value
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property
    End Class

    ''' <summary>A collection that the designer code fills with AddRange.</summary>
    Public Class RangeCollection(Of T)
        Inherits System.Collections.ObjectModel.Collection(Of T)

        Public Sub AddRange(items As T())
            For Each i In items
                Add(i)
            Next
        End Sub
    End Class

End Namespace

Namespace DevExpress.LookAndFeel

    ''' <summary>The skin settings of a form (skins are not drawn here: Windows Forms draws the controls).</summary>
    Public Class UserLookAndFeel
        Public Property SkinName As String = "DevExpress Style"
        Public Property UseDefaultLookAndFeel As Boolean = True

        Public Sub SetSkinStyle(skinName As String)
            Me.SkinName = skinName
        End Sub
    End Class

    Public Class DefaultLookAndFeel
        Inherits Component

        Public ReadOnly Property LookAndFeel As New UserLookAndFeel

        Public Sub New()
        End Sub

        Public Sub New(container As IContainer)
            container.Add(Me)
        End Sub
    End Class

End Namespace

Namespace DevExpress.Skins

    Public NotInheritable Class SkinManager
        Public Shared Property FormSkinsEnabled As Boolean

        ''' <summary>Asks for skinned form borders; the forms keep the system borders here.</summary>
        Public Shared Sub EnableFormSkins()
            FormSkinsEnabled = True
        End Sub
    End Class

End Namespace
