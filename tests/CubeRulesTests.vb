Imports AnalyzingPromotions
Imports DevExpress.XtraPivotGrid

Public Class CubeRulesTests

    <Fact>
    Public Sub RangesComeFromTheBasketElseFromTheDefaults()
        Dim col1 = "", col2 = ""
        Dim cesta As New TInterval With {.Cod_Pais = "ES", .Id_Basket = "1"}
        ' FillSqlTramos returns "name=CASE ..." and also fills col1 and col2, which the asserts
        ' below read.
        Dim tramo = Funciones.FillSqlTramos("CV", cesta, col1, col2)
        ' The text after '=' is the CASE expression, run against every product. CV 99 gives '1.
        ' <100 CV' and CV 100 gives '2. >=100 CV'.
        Dim filas = WebDs.MyReader("SELECT P.CV AS cv, " & tramo.Substring(tramo.IndexOf("="c) + 1) & " AS r FROM vista_producto_seg_id P", True, "", "Table").Tables(0)
        For Each r As DataRow In filas.Rows
            Assert.Equal(If(CInt(r("cv")) <= 99, "1. <100 CV", "2. >=100 CV"), r("r").ToString)
        Next
        ' col2 aliases each range as a column, and col1 sums each one, with null as 0.
        Assert.Contains("AS [2. >=100 CV],", col2)
        Assert.Contains("isnull(SUM([1. <100 CV]),0)", col1)
        ' The basket has no CC ranges of its own: the defaults of XX apply.
        Assert.Contains("'2. 1000-1599 cc'", Funciones.FillSqlTramos("CC", cesta, col1, col2))
        ' KW has no ranges anywhere, so the result is "" and col1 is left empty.
        Assert.Equal("", Funciones.FillSqlTramos("KW", cesta, col1, col2))
        Assert.Equal("", col1)
    End Sub

    <Fact>
    Public Sub IdaeSummaryFallsIntoItsBandsAndMercRatioIsARatioOfSums()
        Dim t As New DataTable
        t.Columns.Add("Country") : t.Columns.Add("TotalEfi", GetType(Decimal)) : t.Columns.Add("mmes", GetType(Decimal)) : t.Columns.Add("marca", GetType(Decimal))
        ' Country D has two rows, so its cells summarize both rows: TotalEfi 1+3, mmes 4+8 and
        ' marca 2+6.
        t.Rows.Add("A", -60, 2, 2) : t.Rows.Add("B", 10, 1, 2) : t.Rows.Add("C", 5, 0, 1) : t.Rows.Add("D", 1, 4, 2) : t.Rows.Add("D", 3, 8, 6)
        Dim pg As New PivotGridControl With {.DataSource = t}
        pg.Fields.Add(New PivotGridField("Country", PivotArea.RowArea))
        pg.Fields.Add(New PivotGridField("TotalEfi", PivotArea.DataArea) With {.Caption = "Cl.IDAE", .SummaryType = DevExpress.Data.PivotGrid.PivotSummaryType.Custom})
        pg.Fields.Add(New PivotGridField("marca", PivotArea.DataArea) With {.Caption = "% / Merc", .SummaryType = DevExpress.Data.PivotGrid.PivotSummaryType.Custom})
        ' One handler on a new frmInformesDev computes both custom summaries.
        AddHandler pg.CustomSummary, AddressOf New frmInformesDev().Pgrid_CustomSummaryEvent
        ' Column 0 is Cl.IDAE and column 1 is % / Merc. Rows run A to D.
        Dim celda = Function(c As Integer, r As Integer) pg.Cells.GetCellInfo(c, r).Value
        Assert.Equal({"A", "E", "-", "D"}, Enumerable.Range(0, 4).Select(Function(r) celda(0, r).ToString))
        ' For D the ratio is 8/12, about 0.6667, rather than the mean of 2/4 and 6/8, which is
        ' 0.625.
        Assert.Equal(8D / 12D, CDec(celda(1, 3)), 6)
        ' A zero mmes makes marca/mmes throw, which ends the handler with no value.
        Assert.Null(celda(1, 2))
    End Sub

End Class
