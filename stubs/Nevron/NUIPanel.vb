' Stands in for Nevron User Interface for .NET (Nevron.UI.WinForm.Controls): NUIPanel, a plain panel.
Namespace Nevron.UI.WinForm.Controls

    Public Class NUIPanel
        Inherits Panel
    End Class

End Namespace
