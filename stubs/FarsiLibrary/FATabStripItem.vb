' Stands in for FarsiLibrary.Win (FATabStrip): FATabStripItem, a plain tab item (a panel whose Title is its text).
Namespace FarsiLibrary.Win

    Public Class FATabStripItem
        Inherits Panel

        Public Property Title As String
            Get
                Return Text
            End Get
            Set(value As String)
                Text = value
            End Set
        End Property
    End Class

End Namespace
