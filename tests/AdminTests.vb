Imports AnalyzingPromotions

''' <summary>Basket administration: frmBaskets and frmGridListPrice from the basket menu, frmTramosComp from "Ranges".
''' Baskets named "trb..." and basket 901 are the tests' own.</summary>
Public Class AdminTests

    ''' <summary>
    ''' Runs statements whose result is not read back; the reads elsewhere pass True and take
    ''' Tables(0), while these setup and cleanup statements pass False.
    ''' </summary>
    Private Shared Sub Sql(texto As String)
        WebDs.MyReader(texto, False, "", "Table")
    End Sub

    ''' <summary>Opens an entry of the basket menu (shown by "Price position Excel") as a dialog and runs paso on it.</summary>
    Private Shared Sub DesdeCestas(Of T As Form)(entrada As String, paso As Action(Of T))
        Dim f = Ventana()
        ' The menu button only appears with the Price position output ticked, so it is ticked
        ' first; the Finally unticks it even when paso fails, so the next test starts with the
        ' output off.
        Pulsar(f, "Price position")
        Try
            ' The first action opens the dialog by pressing the Excel button and picking entrada
            ' from the pop-up menu; paso then runs on the dialog it opened.
            EnDialogo(Of T)(Sub()
                                Pulsar(f, "Price position Excel")
                                Emergente(entrada)
                            End Sub, paso)
        Finally
            Pulsar(f, "Price position")
        End Try
    End Sub

    <Fact>
    Public Sub BasketAddedAndRenamedShowsInTheBasketMenuUntilDeleted()
        Dim f = Ventana()
        Try
            ' Adds an FR basket, renames it through Edit, then adds a model row with ID 0 and two
            ' brands.
            DesdeCestas(Of frmBaskets)("Baskets administration",
                Sub(d)
                    d.cboPais.SelectedItem = "FR"
                    d.txtMarca.Text = "SEAT" : d.txtModelo.Text = "IBIZA" : d.txtBasket.Text = "trb basket"
                    Clic(d.btnAddBasket)
                    d.txtBasket.Text = "trb basket 2"
                    Clic(d.btnEditBasket)
                    d.txtId.Text = "0" : d.txtModMarca.Text = "SEAT,SKODA" : d.txtModModelo.Text = "IBIZA"
                    Clic(d.btnAddModelo)
                    ' The list shows each brand quoted and comma-joined, followed by the quoted
                    ' model.
                    Assert.Equal({"'SEAT','SKODA' 'IBIZA'"}, Elementos(d.lstModelos))
                End Sub)
            ' One FR row carrying the new name shows that Edit updated the row rather than adding
            ' a second one.
            Assert.Equal({"SEAT IBIZA trb basket 2"}, Consulta("SELECT marca || ' ' || modelo || ' ' || basket FROM baskets_def WHERE cod_pais = 'FR'"))
            ' DesdeCestas is not used here, so the menu is opened, closed and the output unticked
            ' by hand.
            Pulsar(f, "Price position")
            Pulsar(f, "Price position Excel")
            Dim menu = Emergido()
            Assert.NotNull(Entrada(menu, "FR", "SEAT", "IBIZA", "trb basket 2"))
            menu.Close()
            Pulsar(f, "Price position")
            DesdeCestas(Of frmBaskets)("Baskets administration",
                Sub(d)
                    d.cboPais.SelectedItem = "FR"
                    ' The test never sets the basket's id, so it reads the id from the table and
                    ' selects the list line that starts with that id and " - ".
                    d.lstBaskets.SetSelected(d.lstBaskets.FindString(Consulta("SELECT id_basket FROM baskets_def WHERE cod_pais = 'FR'")(0) & " - "), True)
                    ' Delete asks for confirmation, and the answer given is Yes.
                    Mensajes(Sub() Clic(d.btnDeleteBasket), DialogResult.Yes)
                    Assert.Empty(Elementos(d.lstBaskets))
                End Sub)
            ' Deleting the basket also removes its model rows from baskets_mod.
            Assert.Empty(Consulta("SELECT id_basket FROM baskets_def WHERE cod_pais = 'FR' UNION SELECT id_basket FROM baskets_mod WHERE cod_pais = 'FR'"))
        Finally
            ' The id is unknown, so rows are found by the 'trb' name. baskets_mod goes first
            ' because its subquery needs the baskets_def rows to still exist.
            Sql("DELETE FROM baskets_mod WHERE id_basket IN (SELECT id_basket FROM baskets_def WHERE basket LIKE 'trb%') DELETE FROM baskets_def WHERE basket LIKE 'trb%'")
        End Try
    End Sub

    <Fact>
    Public Sub ModelRowsAreWholeModelsOrAnExistingVersionCopiedWhole()
        ' The lowest FR version id serves as a version known to exist.
        Dim version = Consulta("SELECT id FROM vista_producto_seg_id WHERE pais = 'FR' ORDER BY id")(0)
        Try
            Sql("INSERT INTO baskets_def VALUES ('FR', 901, 'SEAT', 'TRB', 'trb models')")
            DesdeCestas(Of frmBaskets)("Baskets administration",
                Sub(d)
                    d.cboPais.SelectedItem = "FR"
                    ' Relies on 901 being first in the FR basket list.
                    d.lstBaskets.SelectedIndex = 0
                    ' anadir types an id, presses Add model and returns the messages raised.
                    Dim anadir = Function(id As String) Mensajes(Sub()
                                                                      d.txtId.Text = id
                                                                      Clic(d.btnAddModelo)
                                                                  End Sub)
                    ' The ID is checked in order: it must be a whole number, then a known FR
                    ' version, and ID 0 needs a brand and model. A real version passes with no
                    ' message.
                    Assert.Equal({"The ID must be 0 (whole models) or the ID of a version"}, anadir("1.5"))
                    Assert.Equal({"There is no version 99999 in FR"}, anadir("99999"))
                    Assert.Equal({"You must enter the brand and the model"}, anadir("0"))
                    Assert.Empty(anadir(version))
                End Sub)
            Dim copia = "marca, modelo, version, modelyear::text, bodytype, fuel, co2::text, cv::text, cc::text, precio::text"
            ' Each listed column of the chosen version must reappear in baskets_mod, compared as
            ' text joined by '|'.
            Assert.Equal(Consulta("SELECT concat_ws('|', " & copia & ") FROM vista_producto_seg_id WHERE pais = 'FR' AND id = " & version),
                         Consulta("SELECT concat_ws('|', " & copia & ") FROM baskets_mod WHERE id_basket = 901"))
        Finally
            ' Removes the model rows first, then the basket itself.
            Sql("DELETE FROM baskets_mod WHERE id_basket = 901 DELETE FROM baskets_def WHERE id_basket = 901")
        End Try
    End Sub

    ''' <summary>Opens "Ranges" on the CV ranges of basket FR 901 and runs paso on its grid.</summary>
    Private Shared Sub Tramos(paso As Action(Of frmTramosComp, DevExpress.XtraGrid.Views.Grid.GridView))
        ' The first action presses Ranges on the main window. After FR and CV are chosen, the
        ' basket box must show "id - brand model - name" for 901 before paso runs.
        EnDialogo(Of frmTramosComp)(Sub() Pulsar(Ventana(), "Ranges"),
                                    Sub(d)
                                        d.cboPais.SelectedItem = "FR"
                                        d.cboTipo.SelectedItem = "CV"
                                        Assert.Equal("901 - SEAT TRB - trb ranges", d.cboBasket.Text)
                                        paso(d, d.GridView1)
                                    End Sub)
    End Sub

    ''' <summary>
    ''' Only the country and basket id are set; FillSqlTramos is asked about this basket.
    ''' </summary>
    Private Shared ReadOnly FR901 As New TInterval With {.Cod_Pais = "FR", .Id_Basket = "901"}

    <Fact>
    Public Sub SavedRangesAreTheOnesFillSqlTramosReads()
        Try
            Sql("INSERT INTO baskets_def VALUES ('FR', 901, 'SEAT', 'TRB', 'trb ranges')")
            Tramos(Sub(d, v)
                       ' The new basket starts with no CV ranges.
                       Assert.Equal(0, v.DataRowCount)
                       ' Each row is a name, a From and a To. Values are written to the focused
                       ' row, the one btnAdd has just added.
                       For Each r In {({"1. low", 0, 120}), ({"2. high", 121, 999})}
                           Clic(d.btnAdd)
                           v.SetRowCellValue(v.FocusedRowHandle, "ID", r(0))
                           v.SetRowCellValue(v.FocusedRowHandle, "DESDE", r(1))
                           v.SetRowCellValue(v.FocusedRowHandle, "HASTA", r(2))
                       Next
                       Clic(d.btnGuardar)
                   End Sub)
            ' Only each To appears, as a bound with two decimals, tested in name order. For
            ' example CV 130 is above 120, so it falls to '2. high'.
            Assert.Equal("trCVAg=CASE WHEN P.CV<=120.00 THEN '1. low' WHEN P.CV<=999.00 THEN '2. high' END", FillSqlTramos("CV", FR901, "", ""))
        Finally
            Sql("DELETE FROM baskets_tra WHERE id_basket = 901 DELETE FROM baskets_def WHERE id_basket = 901")
        End Try
    End Sub

    <Fact>
    Public Sub BadRangesAreRefusedAndWithoutRangesTheDefaultsApply()
        Try
            Sql("INSERT INTO baskets_def VALUES ('FR', 901, 'SEAT', 'TRB', 'trb ranges') INSERT INTO baskets_tra VALUES ('FR', 901, 'CV', '1. low', 0, 120), ('FR', 901, 'CV', '2. high', 121, 999)")
            Tramos(Sub(d, v)
                       ' Row handle 1 gets a To of 50, below its From of 121. The refusal names it
                       ' as Row 2.
                       v.SetRowCellValue(1, "HASTA", 50)
                       Assert.Equal({"Row 2: each range needs a name (e.g. 1. <20000) and numeric bounds From <= To"}, Mensajes(Sub() Clic(d.btnGuardar)))
                       ' The refused save leaves the stored ranges unchanged.
                       Assert.Equal({"1. low 120.00", "2. high 999.00"}, Consulta("SELECT id || ' ' || hasta FROM baskets_tra WHERE id_basket = 901 ORDER BY id"))
                       v.FocusedRowHandle = 0
                       Clic(d.btnDelete)
                       ' Two deletes empty the grid. Saving the empty grid removes the basket's CV
                       ' ranges.
                       Clic(d.btnDelete)
                       Clic(d.btnGuardar)
                   End Sub)
            Assert.Empty(Consulta("SELECT id FROM baskets_tra WHERE id_basket = 901"))
            ' With no ranges of its own, the basket takes the default CV ranges, the first ending
            ' at 99.
            Assert.StartsWith("trCVAg=CASE WHEN P.CV<=99.00 THEN '1. <100 CV' WHEN P.CV<=139.00", FillSqlTramos("CV", FR901, "", ""))
        Finally
            Sql("DELETE FROM baskets_tra WHERE id_basket = 901 DELETE FROM baskets_def WHERE id_basket = 901")
        End Try
    End Sub

    <Fact>
    Public Sub ListPriceGridHasAColumnPerBasketAndSavesOnlyWhenEveryValueIsANumber()
        ' Twenty more baskets: the names of the columns run well past 500 characters.
        Sql("INSERT INTO baskets_valor_anual SELECT p, 'trb basket of a longer name ' || g, 1000 + g FROM (VALUES ('ES'), ('FR'), ('GB')) v(p), generate_series(1, 20) g")
        ' Every basket name, including the twenty added above, becomes a grid column beside
        ' COD_PAIS.
        Dim cestas = Consulta("SELECT DISTINCT basket FROM baskets_valor_anual ORDER BY 1")
        Try
            DesdeCestas(Of frmGridListPrice)("List Price",
                Sub(d)
                    Dim v = d.GridView1
                    ' c <> "COD_PAIS" is False only for COD_PAIS, and False sorts before True, so
                    ' COD_PAIS comes first and the rest follow alphabetically.
                    Assert.Equal({"COD_PAIS"}.Concat(cestas), v.Columns.Select(Function(c) c.FieldName).OrderBy(Function(c) c <> "COD_PAIS").ThenBy(Function(c) c))
                    ' fila finds a row index by the country text; the GB row is labelled "GB (£)".
                    Dim fila = Function(p As String) Enumerable.Range(0, v.DataRowCount).First(Function(i) v.GetRowCellValue(i, "COD_PAIS").ToString = p)
                    Assert.Equal(17800.0, v.GetRowCellValue(fila("FR"), "B-SEG"))
                    v.SetRowCellValue(fila("GB (£)"), "C-SEG", 24100)
                    ' FR has no C-SEG value yet: the grid is refused.
                    Assert.Equal({"Alguno de los valores no son numéricos"}, Mensajes(Sub() Clic(d.btnGuardar)))
                    ' The refused save wrote nothing, so GB keeps 24000.
                    Assert.Equal({"24000"}, Consulta("SELECT valor FROM baskets_valor_anual WHERE cod_pais = 'GB' AND basket = 'C-SEG'"))
                    v.SetRowCellValue(fila("FR"), "C-SEG", 25500)
                    ' Once FR has a C-SEG value, saving raises no message.
                    Assert.Empty(Mensajes(Sub() Clic(d.btnGuardar)))
                End Sub)
            Assert.Equal({"FR C-SEG 25500", "GB C-SEG 24100"}, Consulta("SELECT cod_pais || ' ' || basket || ' ' || valor FROM baskets_valor_anual WHERE basket = 'C-SEG' AND cod_pais <> 'ES' ORDER BY 1"))
        Finally
            ' AND binds before OR, so this deletes the 'trb' rows and the FR C-SEG row, then
            ' restores GB C-SEG to 24000.
            Sql("DELETE FROM baskets_valor_anual WHERE basket LIKE 'trb%' OR cod_pais = 'FR' AND basket = 'C-SEG' UPDATE baskets_valor_anual SET valor = 24000 WHERE cod_pais = 'GB' AND basket = 'C-SEG'")
        End Try
    End Sub

End Class
