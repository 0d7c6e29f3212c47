Imports AnalyzingPromotions
Imports DevExpress.XtraPivotGrid

''' <summary>
''' Builds a report from the shared main window and checks its pivot figures against the same sums
''' computed by SQL on the sample data, along with the checks Generate makes before it runs.
''' </summary>
Public Class ReportTests

    ''' <summary>Lays out Country x Year + Month with Regist. and Total APB for ES and GB, Nov 2025 - Oct 2026, and presses Generate.</summary>
    Friend Shared Function Generar(ParamArray medidas() As String) As PivotGridControl
        Dim f = Ventana()
        ' Clear first so that selections left by earlier tests don't reach this report.
        Pulsar(f, "Clear")
        Elegir(f.Dev_LstPais, "ES", "GB")
        Elegir(f.Dev_LstAñoDesde, "2025")
        Elegir(f.Dev_LstMesDesde, GetMesName(11))
        Elegir(f.Dev_LstAñoHasta, "2026")
        Elegir(f.Dev_LstMesHasta, GetMesName(10))
        f.IC.MoverDimension("Country", InicioCubo.Panel.CuboVertical)
        f.IC.MoverDimension("Year + Month", InicioCubo.Panel.CuboHorizontal)
        ' With no arguments the two default measures are used; passed measures replace them, e.g.
        ' Generar("Total Brand") gives a one-measure cube.
        For Each m In If(medidas.Length > 0, medidas, {"Regist.", "Total APB"})
            f.IC.MoverMedida(m)
        Next
        Pulsar(f, "Generate")
        ' The grid is taken from the first control of DevTab once Generate has run.
        Return CType(DevTab.Controls(0), PivotGridControl)
    End Function

    Private Shared Function Total(pg As PivotGridControl, fila As Integer, medida As Integer) As Double
        ' The last column block holds the grand totals of each measure.
        Dim c = pg.Cells.GetCellInfo(pg.Cells.ColumnCount - 2 + medida, fila)
        Return CDbl(c.Value)
    End Function

    <Fact>
    Public Sub GenerateShowsTheCubeWithTheSampleTotals()
        Dim pg = Generar()
        ' Same countries and dates as the report; rows with msdsc or msbest set are left out of
        ' the expected sums.
        Dim ds = WebDs.MyReader("SELECT pais, SUM(mat) AS m FROM vista_promociones WHERE pais IN ('ES','GB') AND fecha BETWEEN '20251101' AND '20261031' AND msdsc IS NULL AND msbest IS NULL GROUP BY pais ORDER BY pais", True, "", "Table").Tables(0)
        ' Three rows: ES, GB and the grand total row, in the order the SQL sorts them.
        Assert.Equal(3, pg.Cells.RowCount)
        Assert.Equal(CDbl(ds.Rows(0)("m")), Total(pg, 0, 0), 3)
        Assert.Equal(CDbl(ds.Rows(1)("m")), Total(pg, 1, 0), 3)
        Assert.Equal(CDbl(ds.Rows(0)("m")) + CDbl(ds.Rows(1)("m")), Total(pg, 2, 0), 3)
        ' The sixteen promotion columns summed, each null read as 0; the per-car figure is
        ' SUM(apb*mat)/SUM(mat), a weighted average.
        Dim apb = String.Join("+", {"afsal", "bonus", "demo", "dsc", "extra", "finan", "govmt", "ins", "leas", "offer", "price", "rgall", "scrap", "stock", "test", "tradn"}.Select(Function(t) "isnull(" & t & ",0)"))
        Dim porCoche = WebDs.MyReader("SELECT SUM((" & apb & ")*mat)/SUM(mat) AS a FROM vista_promociones WHERE pais IN ('ES','GB') AND fecha BETWEEN '20251101' AND '20261031' AND msdsc IS NULL AND msbest IS NULL", True, "", "Table").Tables(0).Rows(0)("a")
        ' Total APB's grand total is that weighted average, not a plain sum, compared to 2
        ' decimals.
        Assert.Equal(CDbl(porCoche), Total(pg, 2, 1), 2)
        Assert.Equal(24, UserInfo.NumReg)
        Assert.Matches("^Query time: \d+\.\d\d s$", Ventana().BarSeg.Caption)
    End Sub

    <Fact>
    Public Sub GenerateCannotBePressedAgainWhileTheQueryRuns()
        Dim f = Ventana(), activo As Boolean? = Nothing
        ' DoWork runs on the worker's thread as the query starts, so activo records the button as
        ' it is during the run.
        Dim mirar As System.ComponentModel.DoWorkEventHandler = Sub() activo = f.btnGenerarNew.Enabled
        AddHandler f.BgW2.DoWork, mirar
        Try
            Generar()
        Finally
            RemoveHandler f.BgW2.DoWork, mirar
        End Try
        Assert.False(activo)
        ' Once the run ends the button is enabled again.
        Assert.True(f.btnGenerarNew.Enabled)
    End Sub

    <Fact>
    Public Sub GenerateRefusesAnIncompleteSelection()
        Dim f = Ventana()
        Pulsar(f, "Clear")
        ' Each step fixes only the failure before it: no time at all, an end before the start
        ' (March 2026 to December 2025), no dimension placed, then no measure.
        Assert.Equal({"Some time selection is missing"}, Mensajes(Sub() Pulsar(f, "Generate")))
        Elegir(f.Dev_LstAñoDesde, "2026")
        Elegir(f.Dev_LstMesDesde, GetMesName(3))
        Elegir(f.Dev_LstAñoHasta, "2025")
        Elegir(f.Dev_LstMesHasta, GetMesName(12))
        Assert.Equal({"Check if end date is greater or equal than start date"}, Mensajes(Sub() Pulsar(f, "Generate")))
        Elegir(f.Dev_LstAñoHasta, "2026")
        Elegir(f.Dev_LstMesHasta, GetMesName(5))
        Assert.Equal({"There must be at least one dimension in 'Vertical' or 'Horizontal'"}, Mensajes(Sub() Pulsar(f, "Generate")))
        f.IC.MoverDimension("Country", InicioCubo.Panel.CuboVertical)
        Assert.Equal({"There must be at least one measure"}, Mensajes(Sub() Pulsar(f, "Generate")))
    End Sub

    <Fact>
    Public Sub TotalBrandAloneGetsItsFigures()
        Dim pg = Generar("Total Brand")
        ' The same sixteen columns with the "_b" suffix; the one measure's grand total is the last
        ' cell of row 2, the grand total row.
        Dim marca = String.Join("+", {"afsal", "bonus", "demo", "dsc", "extra", "finan", "govmt", "ins", "leas", "offer", "price", "rgall", "scrap", "stock", "test", "tradn"}.Select(Function(t) "isnull(" & t & "_b,0)"))
        Dim porCoche = WebDs.MyReader("SELECT SUM((" & marca & ")*mat)/SUM(mat) AS a FROM vista_promociones WHERE pais IN ('ES','GB') AND fecha BETWEEN '20251101' AND '20261031' AND msdsc IS NULL AND msbest IS NULL", True, "", "Table").Tables(0).Rows(0)("a")
        Assert.Equal(CDbl(porCoche), CDbl(pg.Cells.GetCellInfo(pg.Cells.ColumnCount - 1, 2).Value), 2)
    End Sub

End Class
