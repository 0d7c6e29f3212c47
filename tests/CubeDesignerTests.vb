Imports AnalyzingPromotions

Public Class CubeDesignerTests

    <Fact>
    Public Sub MovedItemsAreReadBackInPanelOrder()
        Dim f = Ventana()
        Pulsar(f, "Clear")
        f.IC.MoverDimension("Country", InicioCubo.Panel.CuboVertical)
        f.IC.MoverDimension("Brand", InicioCubo.Panel.CuboVertical)
        f.IC.MoverDimension("Year + Month", InicioCubo.Panel.CuboHorizontal)
        f.IC.MoverDimension("Segment", InicioCubo.Panel.CuboFiltros)
        f.IC.MoverMedida("Regist.")
        f.IC.MoverMedida("Total APB")
        ' ComprobarCubo reads the panels back into VarCubo, one string per panel. Each string
        ' lists the quoted captions, comma-separated, in the order they were moved.
        f.ComprobarCubo()
        Assert.Equal("'Country','Brand'", VarCubo.VarCuboV)
        Assert.Equal("'Year + Month'", VarCubo.VarCuboH)
        Assert.Equal("'Segment'", VarCubo.VarCuboF)
        Assert.Equal("'Regist.','Total APB'", VarCubo.VarCuboM)
    End Sub

    <Fact>
    Public Sub AllPromotionsTogglesEveryPromotionMeasureOnAndOff()
        Dim f = Ventana()
        Pulsar(f, "Clear")
        Pulsar(f, "All promos")
        ' varPromos holds quoted, comma-separated types. The quotes are stripped so each type can
        ' be looked for, quoted again, among the measures.
        Dim tipos = varPromos.Replace("'", "").Split(","c)
        For Each t In tipos
            Assert.Contains("'" & t & "'", VarCubo.VarCuboM)
        Next
        ' Regist. stays first, and after the second press it is the only measure left.
        Assert.StartsWith("'Regist.'", VarCubo.VarCuboM)
        Pulsar(f, "All promos")
        Assert.Equal("'Regist.'", VarCubo.VarCuboM)
    End Sub

    <Fact>
    Public Sub PromotionPickKeepsOnlyTheMeasuresOfTheChosenTypes()
        Dim f = Ventana()
        Pulsar(f, "Clear")
        Elegir(f.Dev_LstPromociones, "DSC", "FINAN")
        f.IC.MoverMedida("DSC_B")
        f.IC.MoverMedida("FINAN")
        ' Narrowing the pick to FINAN drops DSC_B once the cube is checked, even though DSC_B was
        ' already moved in.
        Elegir(f.Dev_LstPromociones, "FINAN")
        f.ComprobarCubo()
        Assert.Equal("'FINAN'", VarCubo.VarCuboM)
    End Sub

End Class
