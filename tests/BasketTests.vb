Imports AnalyzingPromotions
Imports ClosedXML.Excel
Imports DocumentFormat.OpenXml.Packaging
Imports A = DocumentFormat.OpenXml.Drawing
Imports P = DocumentFormat.OpenXml.Presentation

''' <summary>
''' The basket outputs as a user makes them: tick the output, open the basket menu with its button, pick
''' country > brand > model > basket. Sample basket 1 is ES SEAT IBIZA "Small cars (B-SEG)" (IBIZA, POLO, FABIA, FIESTA).
''' </summary>
Public Class BasketTests

    Private Shared ReadOnly Docs As String = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
    Private Shared ReadOnly Basket1 As String() = {"ES", "SEAT", "IBIZA", "Small cars (B-SEG)"}
    Private Const Modelos1 = "modelo IN ('IBIZA','POLO','FABIA','FIESTA')"
    Private Shared ReadOnly Apb As String = String.Join("+", "afsal bonus demo dsc extra finan govmt ins leas offer price rgall scrap stock test tradn".Split(" "c).Select(Function(t) "isnull(" & t & ",0)"))

    ''' <summary>Clears the window and picks the months from desde to hasta (year, month).</summary>
    Private Shared Function Meses(desde As Integer(), hasta As Integer()) As frmSeleccion
        Dim f = Ventana()
        Pulsar(f, "Clear")
        Elegir(f.Dev_LstAñoDesde, CStr(desde(0)))
        Elegir(f.Dev_LstMesDesde, GetMesName(desde(1)))
        Elegir(f.Dev_LstAñoHasta, CStr(hasta(0)))
        Elegir(f.Dev_LstMesHasta, GetMesName(hasta(1)))
        Return f
    End Function

    ''' <summary>
    ''' Ticks the check item salida, picks ruta from the menu of its button (caption boton), answering every message (and
    ''' working in the brand order dialog with orden), then unticks it. Returns the messages and the files written,
    ''' by name, read and then deleted with the program's template copy.
    ''' </summary>
    Private Shared Function Pedir(salida As String, boton As String, ruta As String(), Optional orden As Action(Of frmSelecMarcaOrden) = Nothing) As (Textos As List(Of String), Ficheros As Dictionary(Of String, Byte()))
        Dim f = Ventana(), antes = Directory.GetFiles(Docs)
        Dim abrir As Action = Sub()
                                  Pulsar(f, boton)
                                  Emergente(ruta)
                              End Sub
        Pulsar(f, salida)
        Try
            Dim textos = Mensajes(Sub() If orden Is Nothing Then abrir() Else EnDialogo(abrir, orden))
            Return (textos, Directory.GetFiles(Docs).Except(antes).Where(Function(x) Path.GetFileName(x) <> "dummy4.pptx").ToDictionary(Function(x) Path.GetFileName(x), Function(x) File.ReadAllBytes(x)))
        Finally
            Pulsar(f, salida)
            For Each x In Directory.GetFiles(Docs).Except(antes).Concat({Path.Combine(Docs, "dummy4.pptx")})
                File.Delete(x)
            Next
        End Try
    End Function

    ''' <summary>The name of the one file written, checked against the pattern of its name and the message that gives its place.</summary>
    Private Shared Function Unico(r As (Textos As List(Of String), Ficheros As Dictionary(Of String, Byte())), patron As String, aviso As String) As Byte()
        Dim nombre = Assert.Single(r.Ficheros.Keys)
        Assert.Matches("^" & patron & "-\d{14}\.(xlsx|pptx)$", nombre)
        Assert.Equal({aviso & vbCrLf & Path.Combine(Docs, nombre)}, r.Textos)
        Return r.Ficheros(nombre)
    End Function

    ''' <summary>Per car of each version and month: registrations m and APB, summed by grupo (registrations) and weighted.</summary>
    Private Shared Function PorCoche(filtro As String, grupo As String) As DataTable
        Return WebDs.MyReader("SELECT " & grupo & ", sum(m) AS m, sum(a*m)/sum(m) AS apb FROM (SELECT id, fecha, marca, modelo, avg(mat) AS m, sum(" & Apb &
            ") AS a FROM vista_promociones WHERE " & filtro & " GROUP BY id, fecha, marca, modelo) x GROUP BY " & grupo & " ORDER BY " & grupo, True, "", "Table").Tables(0)
    End Function

    ''' <summary>The texts of the shapes of the slide, paragraphs joined by | (an empty last one left out), and "picture" for each picture, in order.</summary>
    Private Shared Function Diapositiva(pptx As Byte()) As List(Of String)
        Using d = PresentationDocument.Open(New MemoryStream(pptx), False)
            Return d.PresentationPart.SlideParts.Single().Slide.Descendants().Where(Function(x) TypeOf x Is P.Shape OrElse TypeOf x Is P.Picture).
                Select(Function(x) If(TypeOf x Is P.Picture, "picture", String.Join("|", x.Descendants(Of A.Paragraph).Select(Function(p) p.InnerText)).TrimEnd("|"c))).
                Where(Function(t) t <> "").ToList()
        End Using
    End Function

    Private Shared Function Celdas(hoja As IXLWorksheet, rango As String) As List(Of String)
        Return hoja.Range(rango).Cells().Select(Function(c) c.GetString()).ToList()
    End Function

    <Fact>
    Public Sub PricePositionExcelHoldsTheBasketFigures()
        Meses({2026, 1}, {2026, 6})
        Dim xlsx = Unico(Pedir("Price position", "Price position Excel", Basket1), "ES-SEAT-IBIZA-Small cars \(B-SEG\)", "The report has been saved in:")
        Dim esperado = PorCoche("pais = 'ES' AND fecha BETWEEN '20260101' AND '20260628' AND " & Modelos1, "modelo")
        Using libro As New XLWorkbook(New MemoryStream(xlsx))
            Dim hoja = libro.Worksheet("chart #2")
            For k = 0 To 3
                Dim r = esperado.Rows(k)
                Assert.Equal(r("modelo").ToString, hoja.Cell(k + 2, 1).GetString())
                Assert.Equal(CDbl(r("apb")), hoja.Cell(k + 2, 3).GetDouble(), 6)
                Assert.Equal(CDbl(r("m")), hoja.Cell(k + 2, 5).GetDouble())
            Next
            Assert.Equal(Consulta("SELECT id FROM baskets_tra WHERE cod_pais = 'ES' AND id_basket = 1 AND tipo = 'PRICE' ORDER BY id"), Celdas(libro.Worksheet("chart #6"), "A2:A4"))
        End Using
    End Sub

    <Fact>
    Public Sub PromoActivityExcelHoldsTheMonthlyFiguresInTheChosenBrandOrder()
        Meses({2026, 1}, {2026, 6})
        Dim marcas As List(Of String) = Nothing
        Dim xlsx = Unico(Pedir("Promo activity", "Promo activity Excel", Basket1, Sub(d)
                                                                                      marcas = Elementos(d.lstMarcas)
                                                                                      d.lstMarcas.SelectedItem = "VOLKSWAGEN"
                                                                                      Clic(d.btnAceptar)
                                                                                  End Sub), "ES-SEAT-IBIZA-Small cars \(B-SEG\)-PromoActivity", "The report has been saved in:")
        Assert.Equal({"FORD", "SEAT", "SKODA", "VOLKSWAGEN"}, marcas)
        Using libro As New XLWorkbook(New MemoryStream(xlsx))
            Assert.Equal("Small cars (B-SEG)", libro.Worksheet("Baskets").Cell("B5").GetString())
            Assert.Equal("MARKET / €  ", libro.Worksheet("Cover").Cell("C27").GetString())
            Dim hoja = libro.Worksheet("datos mes")
            Assert.Equal({"VOLKSWAGEN", "FORD", "SEAT", "SKODA"}, Celdas(hoja, "C4:C7"))
            Dim meses = Celdas(hoja, "F3:Q3")
            Assert.Equal("2025-07", meses(0))
            Assert.Equal("2026-06", meses(11))
            Dim modelos = Celdas(hoja, "E4:E7")
            For Each r As DataRow In PorCoche("pais = 'ES' AND fecha BETWEEN '20250701' AND '20260628' AND " & Modelos1, "modelo, fecha").Rows
                Dim celda = hoja.Cell(4 + modelos.IndexOf(r("modelo").ToString), 6 + meses.IndexOf(CDate(r("fecha")).ToString("yyyy-MM")))
                Assert.InRange(celda.GetDouble(), CDbl(r("apb")) - 1, CDbl(r("apb")) + 1)
            Next
            ' The report lists the one basket: its row shows, the rows of the eleven others are hidden.
            Dim informe = libro.Worksheet("Report")
            Assert.Equal({False, True, True}, {informe.Row(11).IsHidden, informe.Row(12).IsHidden, informe.Row(22).IsHidden})
        End Using
    End Sub

    <Fact>
    Public Sub PricePositionTakesAVersionWithoutRegistrations()
        Meses({2026, 1}, {2026, 6})
        ' A version of the IBIZA that registered no car in March 2026.
        WebDs.MyReader("SELECT * INTO #p FROM vista_producto_seg_id WHERE pais = 'ES' AND id = 101 UPDATE #p SET id = 9901, version = 'trb none' INSERT INTO vista_producto_seg_id SELECT * FROM #p " &
                       "SELECT * INTO #m FROM vista_promociones WHERE pais = 'ES' AND id = 101 AND fecha = '20260301' UPDATE #m SET id = 9901, version = 'trb none', mat = 0 INSERT INTO vista_promociones SELECT * FROM #m", False, "", "Table")
        Try
            Unico(Pedir("Price position", "Price position Excel", Basket1), "ES-SEAT-IBIZA-Small cars \(B-SEG\)", "The report has been saved in:")
        Finally
            WebDs.MyReader("DELETE FROM vista_promociones WHERE id = 9901 DELETE FROM vista_producto_seg_id WHERE id = 9901", False, "", "Table")
        End Try
    End Sub

    ''' <summary>The text that compares a brand's (or the basket's) APB with SEAT's, as the slide gives it.</summary>
    Private Shared Function ConSeat(nombre As String, apb As Double, seat As Double, anual As Double) As String
        Dim d = apb - seat, signo = If(d > 0, "+", If(d < 0, "-", ""))
        Return nombre & ": " & signo & Math.Abs(d) & " (~" & signo & Math.Abs(Math.Round(d / anual * 100, MidpointRounding.AwayFromZero)) & "P)"
    End Function

    <Fact>
    Public Sub AvgPromoBenefitPptxComparesTheBasketWithSeat()
        Meses({2026, 1}, {2026, 6})
        Dim pptx = Unico(Pedir("Avg. promo benefit", "Avg. promo benefit PPTX", Basket1), "ES-SEAT-IBIZA-Small cars \(B-SEG\)-AvgPromoBenefit", "The presentation has been saved in:")
        Dim filas = PorCoche("pais = 'ES' AND fecha = '20260601' AND " & Modelos1, "marca").Rows.Cast(Of DataRow)
        Dim apb = filas.ToDictionary(Function(r) r("marca").ToString, Function(r) Math.Round(CDbl(r("apb")), MidpointRounding.AwayFromZero))
        Dim cesta = Math.Round(filas.Sum(Function(r) CDbl(r("apb")) * CDbl(r("m"))) / filas.Sum(Function(r) CDbl(r("m"))), MidpointRounding.AwayFromZero)
        Dim anual = CDbl(Consulta("SELECT valor FROM baskets_valor_anual WHERE cod_pais = 'ES' AND basket = 'B-SEG'")(0))
        ' The slide's lines for the basket, SKODA and VOLKSWAGEN against SEAT, with that annual value.
        Dim diferencias = Function(valor As Double) String.Join("|", ConSeat("Ø BKT", cesta, apb("SEAT"), valor), ConSeat("SKO", apb("SKODA"), apb("SEAT"), valor), ConSeat("VW", apb("VOLKSWAGEN"), apb("SEAT"), valor))
        Assert.Equal({"ES – June  2026", "REGULAR PROMOTION REPORT / Prepared by VV-2 / June  2026", "All trims Average Promo benefit (€)", "APB(€)",
                      "Average Promo benefit (€)", "Small cars (B-SEG) average promotion benefit", "Difference to SEAT",
                      diferencias(anual), "picture"},
                     Diapositiva(pptx))
        ' Without the basket's annual value the differences are given with no percentage.
        WebDs.MyReader("UPDATE baskets_valor_anual SET basket = 'trb B-SEG' WHERE cod_pais = 'ES' AND basket = 'B-SEG'", False, "", "Table")
        Try
            pptx = Unico(Pedir("Avg. promo benefit", "Avg. promo benefit PPTX", Basket1), "ES-SEAT-IBIZA-Small cars \(B-SEG\)-AvgPromoBenefit", "The presentation has been saved in:")
        Finally
            WebDs.MyReader("UPDATE baskets_valor_anual SET basket = 'B-SEG' WHERE basket = 'trb B-SEG'", False, "", "Table")
        End Try
        Assert.Equal(diferencias(Double.PositiveInfinity), Diapositiva(pptx)(7))
    End Sub

    <Fact>
    Public Sub BasketCubeHoldsOnlyTheBasketVersions()
        ' Basket 2 (ES SEAT LEON): LEON, OCTAVIA, FOCUS and A3, and of the GOLF only version 106.
        Dim f = Meses({2026, 1}, {2026, 6})
        f.IC.MoverDimension("Model", InicioCubo.Panel.CuboVertical)
        f.IC.MoverMedida("Regist.")
        Pedir("Baskets", "Choose basket", {"ES", "SEAT", "LEON", "Compact cars (C-SEG)"})
        Dim pg = CType(DevTab.Controls(0), DevExpress.XtraPivotGrid.PivotGridControl)
        Dim filas = Enumerable.Range(0, pg.Cells.RowCount - 1).Select(Function(r) pg.Cells.GetCellInfo(0, r).GetFieldValue(pg.Fields("Model")).ToString & "=" & CDbl(pg.Cells.GetCellInfo(0, r).Value))
        Assert.Equal(Consulta("SELECT modelo || '=' || sum(mat) FROM vista_promociones WHERE pais = 'ES' AND fecha BETWEEN '20260101' AND '20260628' AND msdsc IS NULL AND msbest IS NULL" &
                              " AND (modelo IN ('LEON','OCTAVIA','FOCUS','A3') OR id = 106) GROUP BY modelo ORDER BY modelo"), filas)
    End Sub

    <Fact>
    Public Sub PricePositionNeedsTheMonthsAndPriceRanges()
        Dim f = Ventana()
        Pulsar(f, "Clear")
        Dim gb = {"GB", "SEAT", "IBIZA", "Small cars (B-SEG)"}
        Dim r = Pedir("Price position", "Price position Excel", gb)
        Assert.Equal({"Some time selection is missing"}, r.Textos)
        Assert.Empty(r.Ficheros)
        Meses({2026, 1}, {2026, 6})
        ' Basket 4 has no ranges of its own; without the default price ranges there are none.
        WebDs.MyReader("UPDATE baskets_tra SET tipo = 'TRBPRICE' WHERE cod_pais = 'XX' AND tipo = 'PRICE'", False, "", "Table")
        Try
            r = Pedir("Price position", "Price position Excel", gb)
        Finally
            WebDs.MyReader("UPDATE baskets_tra SET tipo = 'PRICE' WHERE tipo = 'TRBPRICE'", False, "", "Table")
        End Try
        Assert.Equal({"No sections of Price"}, r.Textos)
        Assert.Empty(r.Ficheros)
    End Sub

    <Fact>
    Public Sub AllBrandsAndAllBasketsExcelsCoverEveryBasketBelowTheEntry()
        Meses({2026, 1}, {2026, 6})
        ' No brand chosen: the brands keep their alphabetical order.
        Dim xlsx = Unico(Pedir("Promo activity", "Promo activity Excel", {"ES", "All brands"}, Sub(d) Clic(d.btnAceptar)), "ES-All brands-PromoActivity", "The report has been saved in:")
        Using libro As New XLWorkbook(New MemoryStream(xlsx))
            Assert.Equal(Consulta("SELECT basket FROM baskets_def WHERE cod_pais = 'ES' ORDER BY marca, basket, id_basket"), Celdas(libro.Worksheet("Baskets"), "B5:D5"))
        End Using
        ' GB basket 4 has no ranges of its own: the default price ranges (XX, 0).
        xlsx = Unico(Pedir("Price position", "Price position Excel", {"GB", "SEAT", "IBIZA", "All baskets"}), "GB-SEAT-IBIZA-All baskets", "The report has been saved in:")
        Using libro As New XLWorkbook(New MemoryStream(xlsx))
            Assert.Equal(Consulta("SELECT id FROM baskets_tra WHERE cod_pais = 'XX' AND tipo = 'PRICE' ORDER BY id"), Celdas(libro.Worksheet("chart #6"), "A2:A4"))
            Assert.Equal({"FABIA", "FIESTA", "IBIZA", "POLO"}, Celdas(libro.Worksheet("chart #2"), "A2:A5"))
        End Using
    End Sub

    <Fact>
    Public Sub PresentationsAreMadeForEachBasketOfTheEntryWithTheSeatTexts()
        Meses({2026, 1}, {2026, 6})
        Dim r = Pedir("Avg. promo benefit", "Avg. promo benefit PPTX", {"ES", "SEAT", "All car lines"})
        Dim nombres = r.Ficheros.Keys.OrderBy(Function(n) n).ToList()
        Assert.Equal(2, nombres.Count)
        Assert.Matches("^ES-SEAT-IBIZA-Small cars \(B-SEG\)-AvgPromoBenefit-\d{14}\.pptx$", nombres(0))
        Assert.Matches("^ES-SEAT-LEON-Compact cars \(C-SEG\)-AvgPromoBenefit-\d{14}\.pptx$", nombres(1))
        Assert.Equal(2, r.Textos.Count)
        ' Basket 2's only VOLKSWAGEN is a hybrid, which the presentation leaves out: no VW line.
        Dim leon = Diapositiva(r.Ficheros(nombres(1)))
        Assert.Equal("Compact cars (C-SEG) average promotion benefit", leon(5))
        Assert.Equal({"Ø BKT", "SKO"}, leon(7).Split("|"c).Select(Function(t) t.Split(":"c)(0)))
        ' GB: pounds.
        Dim gb = Diapositiva(Unico(Pedir("Avg. promo benefit", "Avg. promo benefit PPTX", {"GB", "All brands"}), "GB-SEAT-IBIZA-Small cars \(B-SEG\)-AvgPromoBenefit", "The presentation has been saved in:"))
        Assert.Equal({"GB – June  2026", "All trims Average Promo benefit (£)", "APB(£)", "Average Promo benefit (£)"}, {gb(0), gb(2), gb(3), gb(4)})
    End Sub

End Class
