''' <summary>
''' Checks the shared main window as Ventana starts it: loading sets the settings user and fills the
''' country, promotion, year, segment, target and channel lists, and clicking a group header widens
''' that group to 128 while the group clicked before it returns to 100.
''' </summary>
Public Class MainWindowTests

    <Fact>
    Public Sub StartFillsTheListsForTheSettingsUser()
        Dim f = Ventana()
        Assert.Equal("USRDEMO", AnalyzingPromotions.UserInfo.IdUser)
        Assert.Equal({"CR", "ES", "FR", "GB"}, Elementos(f.Dev_LstPais))
        Assert.Contains("DSC", Elementos(f.Dev_LstPromociones))
        Assert.Equal({"2025", "2026"}, Elementos(f.Dev_LstAñoDesde))
        Assert.NotEmpty(Elementos(f.Dev_LstSegmento))
        Assert.NotEmpty(Elementos(f.Dev_LstTargets))
        Assert.NotEmpty(Elementos(f.Dev_LstChannels))
        Assert.Equal("All", f.BarBelow.Caption)
    End Sub

    <Fact>
    Public Sub ClickedHeaderExpandsAndACollapsedOneStaysSmall()
        Dim f = Ventana()
        Clic(f.grpPuertas)
        Assert.Equal(128, f.grpPuertas.Width)
        Assert.Equal(100, f.grpTraccion.Width)
        Clic(f.grpTraccion)
        Assert.Equal(128, f.grpTraccion.Width)
        Assert.Equal(100, f.grpPuertas.Width)
    End Sub

End Class
