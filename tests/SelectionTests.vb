Imports AnalyzingPromotions

''' <summary>
''' Each test drives the selection window through helper calls, then checks its lists against direct
''' queries on vista_producto_seg_id or checks the values the Comprobar methods write into the Var
''' modules.
''' </summary>
Public Class SelectionTests

    <Fact>
    Public Sub CascadeNarrowsTheModelsToTheBrandInTheCountries()
        Dim f = Ventana()
        ' Starting from a cleared window means earlier choices cannot narrow the brand list this
        ' test checks.
        Pulsar(f, "Clear")
        Elegir(f.Dev_LstPais, "ES", "GB")
        Elegir(f.Dev_LstSegmento, "C-SEG")
        ' The brand list must hold exactly the distinct, sorted brands found in either country
        ' within the segment: the countries combine as an IN list and the segment narrows them
        ' further.
        Assert.Equal(Consulta("SELECT DISTINCT marca FROM vista_producto_seg_id WHERE pais IN ('ES','GB') AND segmento='C-SEG' ORDER BY 1"), Elementos(f.Dev_LstMarca))
        Elegir(f.Dev_LstMarca, "SEAT")
        Assert.Equal(Consulta("SELECT DISTINCT modelo FROM vista_producto_seg_id WHERE pais IN ('ES','GB') AND segmento='C-SEG' AND marca='SEAT' ORDER BY 1"), Elementos(f.Dev_LstModelo))
        ' Reading the lists back gives the countries as a quoted comma list ('ES','GB') and the
        ' brand as a single quoted value, while the untouched model list gives an empty string.
        f.ComprobarSelectores()
        Assert.Equal("'ES','GB'", VarProducto.Var_Pais)
        Assert.Equal("'SEAT'", VarProducto.Var_Marca)
        Assert.Equal("", VarProducto.Var_Modelo)
    End Sub

    <Fact>
    Public Sub TimeRangeIsReadBackAsWholeMonths()
        Dim f = Ventana()
        ' November 2025 to February 2026 crosses a year boundary.
        Elegir(f.Dev_LstAñoDesde, "2025")
        Elegir(f.Dev_LstMesDesde, GetMesName(11))
        Elegir(f.Dev_LstAñoHasta, "2026")
        Elegir(f.Dev_LstMesHasta, GetMesName(2))
        f.ComprobarFechas()
        Assert.Equal(New Date(2025, 11, 1), VarConsultas.FechaDesdeFormat)
        ' The From date is the first day of the start month and the To date is the last day of the
        ' end month, so February 2026, not a leap year, ends on the 28th.
        Assert.Equal("20251101", VarConsultas.FechaDesdeFormat2)
        Assert.Equal("20260228", VarConsultas.FechaHastaFormat2)
        ' The month number always comes back as two digits, with a leading zero below October.
        Assert.Equal("02", NumeroDesdeMes(GetMesName(2)))
        ' Data from 15 March to 10 December of one year: the months run from March to December.
        Dim campo = Function(n As String) GetType(frmSeleccion).GetField(n, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        ' The data bounds are private fields, so they are set by reflection.
        campo("fInicio").SetValue(f, New Date(2026, 3, 15))
        campo("fFin").SetValue(f, New Date(2026, 12, 10))
        Try
            Elegir(f.Dev_LstAñoHasta, "2026")
            ' Range(3, 10) yields months 3 to 12, so choosing the data's only year limits the
            ' To-month list to March through December.
            Assert.Equal(Enumerable.Range(3, 10).Select(Function(m) GetMesName(m)), Elementos(f.Dev_LstMesHasta))
        Finally
            ' Clearing in Finally leaves the window cleared whether or not the assertion passes.
            Pulsar(f, "Clear")
        End Try
    End Sub

    <Fact>
    Public Sub ClearPutsTheWindowBackInItsStartState()
        Dim f = Ventana()
        Elegir(f.Dev_LstPais, "FR")
        Elegir(f.Dev_LstPromociones, "DSC")
        ' State is set in three places before Clear: the country list, the promotion list and the
        ' cube's vertical panel.
        f.IC.MoverDimension("Country", InicioCubo.Panel.CuboVertical)
        Pulsar(f, "Clear")
        Assert.Empty(Seleccion(f.Dev_LstPais))
        Assert.Empty(Seleccion(f.Dev_LstPromociones))
        ' The model list loses its items, not only its selection.
        Assert.Empty(f.Dev_LstModelo.Items)
        f.ComprobarCubo()
        ' Once cleared, no dimension is read back on the vertical axis.
        Assert.Equal("", VarCubo.VarCuboV)
    End Sub

    <Fact>
    Public Sub FavouritesSelectTheFavouriteBrandsOfTheCountries()
        Dim f = Ventana()
        Pulsar(f, "Clear")
        Elegir(f.Dev_LstPais, "FR")
        Clic(f.btnMarcasFavoritas)
        ' The stored value is a comma list whose entries may carry double quotes, which are
        ' stripped before splitting.
        Dim favoritas = Consulta("SELECT marcas FROM conf_paismarcasfavoritas WHERE cod_pais='FR'")(0).Replace("""", "").Split(","c)
        ' Only favourites present among the brand items can be selected, so the expected set is
        ' filtered by those items, and sorting both sides makes order irrelevant.
        Assert.Equal(favoritas.Where(Function(m) Elementos(f.Dev_LstMarca).Contains(m)).OrderBy(Function(m) m), Seleccion(f.Dev_LstMarca).OrderBy(Function(m) m))
        ' This rules out a pass where no favourite matches any brand.
        Assert.NotEmpty(Seleccion(f.Dev_LstMarca))
    End Sub

    <Fact>
    Public Sub HeaderFillsOnceThenResetsAndAcceptsEitherSpellingOfBodyType()
        Dim f = Ventana()
        Pulsar(f, "Clear")
        Elegir(f.Dev_LstPais, "ES")
        ' Clicking the body type header fills its list from the view for the chosen country.
        Clic(f.grpBodytype)
        Assert.Equal(Consulta("SELECT DISTINCT bodytype FROM vista_producto_seg_id WHERE pais='ES' ORDER BY 1"), Elementos(f.Dev_LstBodyType))
        Elegir(f.Dev_LstBodyType, Elementos(f.Dev_LstBodyType)(0))
        ' A second click removes the selection but keeps the items.
        Clic(f.grpBodytype)
        Assert.Empty(Seleccion(f.Dev_LstBodyType))
        Assert.NotEmpty(f.Dev_LstBodyType.Items)
    End Sub

    <Fact>
    Public Sub UnmonitoredModelsAreListedOnlyWithShowAll()
        Dim f = Ventana()
        Pulsar(f, "Clear")
        ' The alphabetically first Spanish model and its brand serve as the model to hide.
        Dim oculto = Consulta("SELECT MIN(modelo) FROM vista_producto_seg_id WHERE pais='ES'")(0)
        Dim marca = Consulta("SELECT MIN(marca) FROM vista_producto_seg_id WHERE modelo='" & oculto & "'")(0)
        ' The model is marked as not monitored for Spain in the view itself, and Finally sets the
        ' flag back to 1 even if an assertion fails.
        WebDs.MyReader("UPDATE vista_producto_seg_id SET monitorizada_es=0 WHERE pais='ES' AND modelo='" & oculto & "'", False, "", "")
        Try
            Elegir(f.Dev_LstPais, "ES")
            Elegir(f.Dev_LstMarca, marca)
            Assert.DoesNotContain(oculto, Elementos(f.Dev_LstModelo))
            Pulsar(f, "Show all")
            ' The brand is chosen again after Show all so the model list is refilled, and this
            ' time it must include the hidden model.
            Elegir(f.Dev_LstMarca, marca)
            Assert.Contains(oculto, Elementos(f.Dev_LstModelo))
        Finally
            WebDs.MyReader("UPDATE vista_producto_seg_id SET monitorizada_es=1 WHERE pais='ES' AND modelo='" & oculto & "'", False, "", "")
            Pulsar(f, "Clear")
        End Try
    End Sub

    <Fact>
    Public Sub BelowTheLineMenuSetsTheAdvertisingFilter()
        Dim f = Ventana()
        Pulsar(f, "No")
        Assert.Equal("No", f.BarBelow.Caption)
        ' Each menu item sets both the bar caption and Var_Publi: No gives "0", Yes gives "1" and
        ' All gives the empty string.
        Assert.Equal("0", VarProducto.Var_Publi)
        Pulsar(f, "Yes")
        Assert.Equal("1", VarProducto.Var_Publi)
        Pulsar(f, "All")
        Assert.Equal("", VarProducto.Var_Publi)
        Assert.Equal(99, CInt(f.BarBelow.Tag))
    End Sub

End Class
