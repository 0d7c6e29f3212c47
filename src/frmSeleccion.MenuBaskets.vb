Imports DevExpress.XtraBars

Partial Public Class frmSeleccion
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Builds and shows, at the cursor, a popup of the baskets the user may see, nested country
    ''' &gt; brand &gt; model &gt; basket, with an "All ..." entry at each level. Clicks are handled
    ''' by BarManager1_ItemClick, which dispatches on each item's Name and reads the selection from
    ''' its Tag.
    ''' </summary>
    Private Sub cargarBasketsPais()
        Dim popupMenu As New PopupMenu()
        With popupMenu
            ' Binding the popup to BarManager1 is what routes clicks on its items to
            ' BarManager1_ItemClick.
            .Manager = BarManager1
            .MenuAppearance.MenuCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            .ShowCaption = True
        End With
        popupMenu.ItemLinks.Clear()
        Dim menuPais As New BarSubItem()
        Dim vPais As String = ""
        Dim menuMarca As New BarSubItem()
        Dim vMarca As String = ""
        Dim menuModelo As New BarSubItem()
        Dim vModelo As String = ""

        ' The two admin entries are matched by Name in BarManager1_ItemClick, which opens
        ' frmBaskets or frmGridListPrice modally.
        If UserInfo.accessBasketsAdmin Then
            Dim boton As New BarButtonItem
            With boton
                .Tag = "Administración"
                .Caption = "Baskets administration"
                .Name = "Administración"
                .Glyph = My.Resources.refresh_2
            End With
            popupMenu.AddItem(boton)

            Dim boton_list_price As New BarButtonItem
            With boton_list_price
                .Tag = "List Price"
                .Caption = "List Price"
                .Name = "List Price"
                .Glyph = My.Resources.price_info_512
            End With
            popupMenu.AddItem(boton_list_price)
        End If

        ' The joins keep only baskets that meet three conditions: the brand is assigned to the
        ' user's company, the country is one of the user's markets, and the basket has a row in
        ' BASKETS_MOD. Ordering by country, brand, model and basket name is required. The loop
        ' below opens a new submenu only when a value differs from the previous row, so unsorted
        ' rows would split one country or brand over several submenus.
        Dim query As String = "SELECT distinct b.COD_PAIS,b.ID_BASKET,b.MARCA,b.MODELO,b.BASKET FROM BASKETS_DEF b,usrEmpresasBasketsUsuarios e,usrMercados m,BASKETS_MOD mod where b.MARCA=e.MARCA_BASKET and m.Mercados= b.COD_PAIS and m.IdUser =e.IdUser AND b.COD_PAIS=mod.COD_PAIS and b.ID_BASKET=mod.ID_BASKET"
        ' Single quotes are doubled so the user id and company stay inside their SQL string
        ' literals.
        Dim idUserSql As String = Replace(UserInfo.IdUser, "'", "''")
        Dim empresaSql As String = Replace(UserInfo.Empresa, "'", "''")
        query += $" and  m.IdUser='{idUserSql}' and e.Empresa='{empresaSql}' order by 1,3,4,5"
        Dim DS As New DataSet
        DS = WebDs.MyReader(query, True, "<password>", "Table")
        ' The dashed line only separates the admin entries from the baskets, so it is added just
        ' when both are present.
        If DS.Tables("Table").Rows.Count > 0 And UserInfo.accessBasketsAdmin Then
            Dim boton_static As New BarStaticItem()
            With boton_static
                .Tag = ""
                .Caption = "-----------------------------"
                .Name = ""
                .TextAlignment = StringAlignment.Center
            End With
            popupMenu.AddItem(boton_static)
        End If

        Dim beginGroup As Boolean = False
        For i As Integer = 0 To DS.Tables("Table").Rows.Count - 1
            ' vPais, vMarca and vModelo hold the previous row's values, and a change at one level
            ' starts new submenus from that level down. Example: rows (ES,A,M1), (ES,A,M2),
            ' (ES,B,M3), (FR,A,M1) give country submenus ES and FR. ES holds brands A and B, and A
            ' holds models M1 and M2.
            If vPais <> DS.Tables("Table").Rows(i).Item("COD_PAIS") Then
                ' Clearing the lower levels on a new country forces a fresh brand and model
                ' submenu even when the brand or model equals the previous country's.
                vMarca = ""
                vModelo = ""
                If vMarca <> DS.Tables("Table").Rows(i).Item("MARCA") Then
                    vModelo = ""
                    ' Country submenus go straight onto the popup through the PopupMenu overload,
                    ' and their Tag and Caption are both the country code.
                    menuPais = CargarSubMenuBasket(popupMenu, DS.Tables("Table").Rows(i).Item("COD_PAIS"), DS.Tables("Table").Rows(i).Item("COD_PAIS"), "COD_PAIS", beginGroup)
                    vPais = DS.Tables("Table").Rows(i).Item("COD_PAIS")

                    ' Each "All" button's Tag carries only the levels fixed so far, joined by
                    ' "***". That is one part for all brands, two for all car lines and three for
                    ' all baskets, while a basket button carries four.
                    Dim boton_todas_marcas As New BarButtonItem
                    With boton_todas_marcas
                        .Tag = DS.Tables("Table").Rows(i).Item("COD_PAIS")
                        .Caption = "All brands"
                        .Name = "ALL_BRANDS"
                        .Glyph = My.Resources.all
                    End With
                    menuPais.AddItem(boton_todas_marcas)

                    menuMarca = CargarSubMenuBasket(menuPais, DS.Tables("Table").Rows(i).Item("MARCA"), DS.Tables("Table").Rows(i).Item("MARCA"), "MARCA", beginGroup)
                    vMarca = DS.Tables("Table").Rows(i).Item("MARCA")

                    Dim boton_todas_carlines As New BarButtonItem
                    With boton_todas_carlines
                        .Tag = $"{DS.Tables("Table").Rows(i).Item("COD_PAIS")}***{DS.Tables("Table").Rows(i).Item("MARCA")}"
                        .Caption = "All car lines"
                        .Name = "ALL_CAR_LINES"
                        .Glyph = My.Resources.all
                    End With
                    menuMarca.AddItem(boton_todas_carlines)

                    ' The model submenu's Tag is the brand, not the model. The model appears only
                    ' in its Caption and in the Tags of the buttons under it.
                    menuModelo = CargarSubMenuBasket(menuMarca, DS.Tables("Table").Rows(i).Item("MARCA"), DS.Tables("Table").Rows(i).Item("MODELO"), "MODELO", beginGroup)
                    vModelo = DS.Tables("Table").Rows(i).Item("MODELO")

                    Dim boton_todos_baskets As New BarButtonItem
                    With boton_todos_baskets
                        .Tag = $"{DS.Tables("Table").Rows(i).Item("COD_PAIS")}***{DS.Tables("Table").Rows(i).Item("MARCA")}***{DS.Tables("Table").Rows(i).Item("MODELO")}"
                        .Caption = "All baskets"
                        .Name = "ALL_BASKETS"
                        .Glyph = My.Resources.all
                    End With
                    menuModelo.AddItem(boton_todos_baskets)
                Else
                    If vModelo <> DS.Tables("Table").Rows(i).Item("MODELO") Then
                        menuModelo = CargarSubMenuBasket(menuMarca, DS.Tables("Table").Rows(i).Item("MARCA"), DS.Tables("Table").Rows(i).Item("MODELO"), "MODELO", beginGroup)
                        vModelo = DS.Tables("Table").Rows(i).Item("MODELO")
                    End If
                End If
            Else
                ' Same country, new brand: a brand submenu is added to the current country
                ' submenu, together with its "All car lines" entry and its first model.
                If vMarca <> DS.Tables("Table").Rows(i).Item("MARCA") Then
                    menuMarca = CargarSubMenuBasket(menuPais, DS.Tables("Table").Rows(i).Item("MARCA"), DS.Tables("Table").Rows(i).Item("MARCA"), "MARCA", beginGroup)
                    vMarca = DS.Tables("Table").Rows(i).Item("MARCA")

                    Dim boton_todas_carlines As New BarButtonItem
                    With boton_todas_carlines
                        .Tag = $"{DS.Tables("Table").Rows(i).Item("COD_PAIS")}***{DS.Tables("Table").Rows(i).Item("MARCA")}"
                        .Caption = "All car lines"
                        .Name = "ALL_CAR_LINES"
                        .Glyph = My.Resources.all
                    End With
                    menuMarca.AddItem(boton_todas_carlines)

                    menuModelo = CargarSubMenuBasket(menuMarca, DS.Tables("Table").Rows(i).Item("MARCA"), DS.Tables("Table").Rows(i).Item("MODELO"), "MODELO", beginGroup)
                    vModelo = DS.Tables("Table").Rows(i).Item("MODELO")

                    Dim boton_todos_baskets As New BarButtonItem
                    With boton_todos_baskets
                        .Tag = $"{DS.Tables("Table").Rows(i).Item("COD_PAIS")}***{DS.Tables("Table").Rows(i).Item("MARCA")}***{DS.Tables("Table").Rows(i).Item("MODELO")}"
                        .Caption = "All baskets"
                        .Name = "ALL_BASKETS"
                        .Glyph = My.Resources.all
                    End With
                    menuModelo.AddItem(boton_todos_baskets)
                Else
                    ' Same brand, new model: only the model submenu and its "All baskets" entry
                    ' are needed.
                    If vModelo <> DS.Tables("Table").Rows(i).Item("MODELO") Then
                        menuModelo = CargarSubMenuBasket(menuMarca, DS.Tables("Table").Rows(i).Item("MARCA"), DS.Tables("Table").Rows(i).Item("MODELO"), "MODELO", beginGroup)
                        vModelo = DS.Tables("Table").Rows(i).Item("MODELO")

                        Dim boton_todos_baskets As New BarButtonItem
                        With boton_todos_baskets
                            .Tag = $"{DS.Tables("Table").Rows(i).Item("COD_PAIS")}***{DS.Tables("Table").Rows(i).Item("MARCA")}***{DS.Tables("Table").Rows(i).Item("MODELO")}"
                            .Caption = "All baskets"
                            .Name = "ALL_BASKETS"
                            .Glyph = My.Resources.all
                        End With
                        menuModelo.AddItem(boton_todos_baskets)
                    End If
                End If
            End If
            ' Every row adds exactly one basket button, under whichever model submenu is current
            ' after the checks above. Example: a row ES, A, M1, 12 gets Tag "ES***A***M1***12" and
            ' the BASKET column as its caption.
            Dim boton_basket As New BarButtonItem
            With boton_basket
                .Tag = $"{DS.Tables("Table").Rows(i).Item("COD_PAIS")}***{DS.Tables("Table").Rows(i).Item("MARCA")}***{DS.Tables("Table").Rows(i).Item("MODELO")}***{DS.Tables("Table").Rows(i).Item("ID_BASKET")}"
                .Caption = DS.Tables("Table").Rows(i).Item("BASKET")
                .Name = "BASKET"
            End With
            menuModelo.AddItem(boton_basket)
        Next
        popupMenu.ShowPopup(Cursor.Position)
    End Sub

    ''' <summary>
    ''' Overload for the top level. It adds the submenu directly to the popup and returns it so the
    ''' caller can fill it.
    ''' </summary>
    Private Function CargarSubMenuBasket(ByRef PopUp As PopupMenu, MyTag As String, MyCaption As String, MyName As String, Optional beginGroup As Boolean = False) As BarSubItem
        Dim Submenu As New BarSubItem() With {.Tag = MyTag, .Caption = MyCaption, .Name = MyName}
        PopUp.AddItem(Submenu)
        Return Submenu
    End Function

    ''' <summary>
    ''' Overload for nested levels. With beginGroup set, a centered dashed static item is added
    ''' before the submenu as a visual separator.
    ''' </summary>
    Private Function CargarSubMenuBasket(ByRef PopUp As BarSubItem, MyTag As String, MyCaption As String, MyName As String, Optional beginGroup As Boolean = False) As BarSubItem
        If beginGroup Then
            Dim boton_static As New BarStaticItem()
            With boton_static
                .Tag = ""
                .Caption = "-----------------------------"
                .Name = ""
                .TextAlignment = StringAlignment.Center
            End With
            PopUp.AddItem(boton_static)
        End If

        Dim Submenu As New BarSubItem() With {.Tag = MyTag, .Caption = MyCaption, .Name = MyName}
        PopUp.AddItem(Submenu)
        Return Submenu
    End Function

    ''' <summary>
    ''' Baskets mode and the three report outputs are kept mutually exclusive: checking this box
    ''' unchecks the others and disables their buttons.
    ''' </summary>
    Private Sub chkBaskets_CheckedChanged(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles chkBaskets.CheckedChanged
        ' The basket button follows this box, while the price position and promotional activity
        ' buttons are turned off whenever baskets mode is on.
        btnBaskets.Enabled = chkBaskets.Checked
        btnExcel_PricePos.Enabled = Not chkBaskets.Checked
        btnExcel_PromoActiv.Enabled = Not chkBaskets.Checked
        If chkBaskets.Checked Then
            ' Unchecking the other boxes here may run their own CheckedChanged handlers. The
            ' generate buttons, queries menu, first-page controls, clear button and mode flags are
            ' set again below, so those values come from this handler.
            chkExcel_PricePos.Checked = Not chkBaskets.Checked
            btnExcel_PricePos.Enabled = Not chkBaskets.Checked
            chkExcel_PromoActiv.Checked = Not chkBaskets.Checked
            btnExcel_PromoActiv.Enabled = Not chkBaskets.Checked

            chkPPTX_AveragePromoBenef.Checked = Not chkBaskets.Checked
            btnPPTX_AveragePromoBenef.Enabled = Not chkBaskets.Checked

        End If

        ' On uncheck, each output button follows its own checkbox again, so an output that is
        ' still checked keeps its button enabled.
        If Not chkBaskets.Checked Then
            btnExcel_PricePos.Enabled = chkExcel_PricePos.Checked
            btnExcel_PromoActiv.Enabled = chkExcel_PromoActiv.Checked
            btnPPTX_AveragePromoBenef.Enabled = chkPPTX_AveragePromoBenef.Checked
        End If

        ' While the basket button is enabled, the normal generate buttons and the saved-queries
        ' menu are off, and they come back on when it is not.
        btnGenerarNew.Enabled = Not btnBaskets.Enabled
        BtnGenerar.Enabled = Not btnBaskets.Enabled
        BarMenuConsultas.Enabled = Not btnBaskets.Enabled

        ' The controls are reached late-bound by name. The promotions group and list stay enabled
        ' so promotions can still be chosen in baskets mode, whereas the other three handlers
        ' toggle every control on the page.
        For Each c In Dev_Tab.TabPages(0).Controls
            If c.name <> "GrpPromociones" And c.name <> "Dev_LstPromociones" Then
                c.enabled = Not btnBaskets.Enabled
            End If
        Next

        If chkBaskets.Checked Then
            btnBaskets.Appearance.ForeColor = Color.DarkRed
        Else
            btnBaskets.Appearance.ForeColor = Color.Black
            ' Leaving baskets mode empties the four basket parts, in the order country, brand,
            ' model, id that BarManager1_ItemClick fills them.
            datosBaskets(0) = ""
            datosBaskets(1) = ""
            datosBaskets(2) = ""
            datosBaskets(3) = ""
        End If

        BarBtnLimpiar.Enabled = Not chkBaskets.Checked

        ' isBasketExcel is taken from the price position box here, but the other handlers take it
        ' from their own box, so it reflects whichever handler ran last.
        isBasketConsulta = chkBaskets.Checked
        isBasketExcel = chkExcel_PricePos.Checked


    End Sub

    Private Sub BarButtonItem1_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem1.ItemClick
        ' Disposing the default instance after the modal dialog closes makes the next access
        ' create a fresh form.
        frmTramosComp.ShowDialog()
        frmTramosComp.Dispose()
    End Sub

    ''' <summary>
    ''' Same exclusion scheme as chkBaskets_CheckedChanged, with the price position Excel as the
    ''' active output. Here every control on the first tab page, IC, the pounds option and the clear
    ''' button are toggled together with it.
    ''' </summary>
    Private Sub chkExcel_PricePos_CheckedChanged(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles chkExcel_PricePos.CheckedChanged
        btnExcel_PricePos.Enabled = chkExcel_PricePos.Checked
        btnBaskets.Enabled = Not chkExcel_PricePos.Checked
        If chkExcel_PricePos.Checked Then
            chkBaskets.Checked = Not chkExcel_PricePos.Checked
            btnBaskets.Enabled = Not chkExcel_PricePos.Checked
            chkExcel_PromoActiv.Checked = Not chkExcel_PricePos.Checked
            btnExcel_PromoActiv.Enabled = Not chkExcel_PricePos.Checked

            chkPPTX_AveragePromoBenef.Checked = Not chkExcel_PricePos.Checked
            btnPPTX_AveragePromoBenef.Enabled = Not chkExcel_PricePos.Checked

        End If
        If Not chkExcel_PricePos.Checked Then
            btnBaskets.Enabled = chkBaskets.Checked
            btnExcel_PromoActiv.Enabled = chkExcel_PromoActiv.Checked
            btnPPTX_AveragePromoBenef.Enabled = chkPPTX_AveragePromoBenef.Checked
        End If

        btnGenerarNew.Enabled = Not btnExcel_PricePos.Enabled
        BtnGenerar.Enabled = Not btnExcel_PricePos.Enabled
        BarMenuConsultas.Enabled = Not btnExcel_PricePos.Enabled

        For Each c In Dev_Tab.TabPages(0).Controls
            c.enabled = Not btnExcel_PricePos.Enabled
        Next
        IC.Enabled = Not btnExcel_PricePos.Enabled

        chkPounds.Enabled = Not btnExcel_PricePos.Enabled
        BarBtnLimpiar.Enabled = Not btnExcel_PricePos.Enabled

        isBasketConsulta = chkBaskets.Checked
        isBasketExcel = chkExcel_PricePos.Checked

    End Sub

    ''' <summary>
    ''' All three output buttons open the same basket menu. Which output is produced is decided when
    ''' a basket is clicked, from whichever checkbox is checked at that moment.
    ''' </summary>
    Private Sub btnExcel_PricePos_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnExcel_PricePos.ItemClick
        cargarBasketsPais()
    End Sub

    Private Sub btnExcel_PromoActiv_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnExcel_PromoActiv.ItemClick
        cargarBasketsPais()
    End Sub

    ''' <summary>
    ''' Same exclusion scheme, with the promotional activity Excel as the active output.
    ''' </summary>
    Private Sub chkExcel_PromoActiv_CheckedChanged(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles chkExcel_PromoActiv.CheckedChanged
        btnExcel_PromoActiv.Enabled = chkExcel_PromoActiv.Checked
        btnBaskets.Enabled = Not chkExcel_PromoActiv.Checked
        If chkExcel_PromoActiv.Checked Then
            chkBaskets.Checked = Not chkExcel_PromoActiv.Checked
            btnBaskets.Enabled = Not chkExcel_PromoActiv.Checked
            chkExcel_PricePos.Checked = Not chkExcel_PromoActiv.Checked
            btnExcel_PricePos.Enabled = Not chkExcel_PromoActiv.Checked

            chkPPTX_AveragePromoBenef.Checked = Not chkExcel_PromoActiv.Checked
            btnPPTX_AveragePromoBenef.Enabled = Not chkExcel_PromoActiv.Checked

        End If
        If Not chkExcel_PromoActiv.Checked Then
            btnBaskets.Enabled = chkBaskets.Checked
            btnExcel_PricePos.Enabled = chkExcel_PricePos.Checked
            btnPPTX_AveragePromoBenef.Enabled = chkPPTX_AveragePromoBenef.Checked
        End If
        btnGenerarNew.Enabled = Not btnExcel_PromoActiv.Enabled
        BtnGenerar.Enabled = Not btnExcel_PromoActiv.Enabled
        BarMenuConsultas.Enabled = Not btnExcel_PromoActiv.Enabled

        For Each c In Dev_Tab.TabPages(0).Controls
            c.enabled = Not btnExcel_PromoActiv.Enabled
        Next
        IC.Enabled = Not btnExcel_PromoActiv.Enabled

        chkPounds.Enabled = Not btnExcel_PromoActiv.Enabled
        BarBtnLimpiar.Enabled = Not btnExcel_PromoActiv.Enabled


        isBasketConsulta = chkBaskets.Checked
        isBasketExcel = chkExcel_PromoActiv.Checked

    End Sub

    Private Sub grpTargets_MouseDoubleClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles grpTargets.MouseDoubleClick
        DesmarcarLista(Dev_LstTargets)
    End Sub

    Private Sub btnPPTX_AveragePromoBenef_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnPPTX_AveragePromoBenef.ItemClick
        cargarBasketsPais()
    End Sub

    ''' <summary>
    ''' Refills the brand list from the selections above it and selects those of marcas that it
    ''' holds; the lists below are then refilled and deselected, as a click on the list does.
    ''' </summary>
    Private Sub SeleccionarMarcas(marcas As IEnumerable(Of String), sender As Object)
        RellenarListasProducto("Dev_LstMarca", sender, True)
        ' cargando is raised so the list handlers ignore selections made from code. It must be
        ' lowered before the second refill, which then behaves as a user click would.
        cargando = True
        DesmarcarLista(Dev_LstMarca)
        For Each marca As String In marcas
            ' Names are trimmed and matched exactly. A name missing from the refilled list is
            ' skipped, so an empty or unmatched set leaves no brand selected.
            Dim indice As Integer = Dev_LstMarca.FindStringExact(Trim(marca))
            If indice >= 0 Then Dev_LstMarca.SetSelected(indice, True)
        Next
        cargando = False
        RellenarListasProducto("Dev_LstMarca", sender, False)
        DesmarcarListasDesdeMarca(False)
    End Sub

    ''' <summary>Selects the favourite brands (conf_paisMarcasfavoritas) of the selected countries.</summary>
    Private Sub btnMarcasFavoritas_Click(sender As Object, e As EventArgs) Handles btnMarcasFavoritas.Click
        ' A country is required because the favourites are read per selected country code.
        If Dev_LstPais.SelectedItems.Count = 0 Then
            MsgBox("You must select a country", MsgBoxStyle.Exclamation, "360 Analyzer Tool")
            Exit Sub
        End If
        Dim ds As DataSet = WebDs.MyReader("SELECT marcas FROM promosim_zaltemex.dbo.conf_paisMarcasfavoritas WHERE cod_pais IN (" & ListaSql(CodigosPais()) & ")", True, "SERVICE_KEY_PLACEHOLDER", "Table")
        Dim marcas As New List(Of String)
        For Each fila As DataRow In ds.Tables("Table").Rows
            ' Each country's marcas field is a comma list: double quotes are stripped, blanks
            ' skipped, and ExisteString drops duplicates across countries. Example: rows "A","B"
            ' and B, C give A, B, C.
            For Each marca As String In Split(fila("marcas").ToString.Replace("""", ""), ",")
                If Trim(marca) <> "" AndAlso Not ExisteString(Trim(marca), marcas) Then marcas.Add(Trim(marca))
            Next
        Next
        SeleccionarMarcas(marcas, sender)
    End Sub

    ' The brand presets of the main menu.
    Private Sub BtnFord_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BtnFord.ItemClick
        ' Each preset passes a fixed brand list, and brands missing from the refilled list are
        ' skipped.
        SeleccionarMarcas({"FORD"}, sender)
    End Sub

    Private Sub BtnAudi_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BtnAudi.ItemClick
        SeleccionarMarcas({"AUDI"}, sender)
    End Sub

    Private Sub btnFordBMW_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnFordBMW.ItemClick
        SeleccionarMarcas({"FORD", "BMW"}, sender)
    End Sub

    ''' <summary>Opens the CMT ads monitor (frmPublicidad) on the first selected country.</summary>
    Private Sub BtnCmt_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BtnCmt.ItemClick
        If Dev_LstPais.SelectedItems.Count = 0 Then
            MsgBox("You must select a country", MsgBoxStyle.Exclamation, "360 Analyzer Tool")
            Exit Sub
        End If
        ' Only the first selected country is used even when several are selected. Its item text
        ' goes through GetCodigoPais, and the form opens non-modally with an empty id_Promocion.
        Dim frm As New frmPublicidad With {.pais = GetCodigoPais(Dev_LstPais.SelectedItems(0).ToString), .id_Promocion = ""}
        frm.Show()
    End Sub

    ''' <summary>
    ''' Clears every selection, the options and the cube layout back to the start state:
    ''' InicializarVentana refills the lists and empties the cube designer, and "Choose" makes
    ''' CargarBelowLine put back the below-the-line default with its tag and colour.
    ''' </summary>
    Private Sub BarBtnLimpiar_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarBtnLimpiar.ItemClick
        ' The wait cursor is restored in Finally even if one of the reset steps throws.
        Cursor.Current = Cursors.WaitCursor
        Try
            For Each lst As DevExpress.XtraEditors.ListBoxControl In {Dev_LstPais, Dev_LstSegmento, Dev_LstMarca, Dev_LstPromociones, Dev_LstTargets, Dev_LstChannels, Dev_LstAñoDesde, Dev_LstMesDesde, Dev_LstAñoHasta, Dev_LstMesHasta}
                DeseleccionarCombo(lst)
            Next
            BarChkMostrarTodas.EditValue = False
            If chkPounds.Checked Then chkPounds.Checked = False
            BarBelow.Caption = "Choose"
            is_selected_MSDSC = False
            ' A fresh TVarConsultas discards every value held from the previous query.
            VarConsultas = New TVarConsultas
            ' Read back first: cargarMarcas, run by InicializarVentana, filters by VarProducto.Var_Segmento.
            ComprobarSelectores()
            InicializarVentana()
            ComprobarCubo()
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Same exclusion scheme, with the PPTX output as the active one. When it is unchecked, each
    ''' other output button follows its own checkbox.
    ''' </summary>
    Private Sub chkPPTX_AveragePromoBenef_CheckedChanged(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles chkPPTX_AveragePromoBenef.CheckedChanged
        btnPPTX_AveragePromoBenef.Enabled = chkPPTX_AveragePromoBenef.Checked
        btnBaskets.Enabled = Not chkPPTX_AveragePromoBenef.Checked
        If chkPPTX_AveragePromoBenef.Checked Then
            chkBaskets.Checked = Not chkPPTX_AveragePromoBenef.Checked
            btnBaskets.Enabled = Not chkPPTX_AveragePromoBenef.Checked
            chkExcel_PricePos.Checked = Not chkPPTX_AveragePromoBenef.Checked
            btnExcel_PricePos.Enabled = Not chkPPTX_AveragePromoBenef.Checked
            chkExcel_PromoActiv.Checked = Not chkPPTX_AveragePromoBenef.Checked
            btnExcel_PromoActiv.Enabled = Not chkPPTX_AveragePromoBenef.Checked
        End If
        If Not chkPPTX_AveragePromoBenef.Checked Then
            btnBaskets.Enabled = chkBaskets.Checked
            btnExcel_PricePos.Enabled = chkExcel_PricePos.Checked
            btnExcel_PromoActiv.Enabled = chkExcel_PromoActiv.Checked
        End If
        btnGenerarNew.Enabled = Not btnPPTX_AveragePromoBenef.Enabled
        BtnGenerar.Enabled = Not btnPPTX_AveragePromoBenef.Enabled
        BarMenuConsultas.Enabled = Not btnPPTX_AveragePromoBenef.Enabled

        For Each c In Dev_Tab.TabPages(0).Controls
            c.enabled = Not btnPPTX_AveragePromoBenef.Enabled
        Next
        IC.Enabled = Not btnPPTX_AveragePromoBenef.Enabled

        chkPounds.Enabled = Not btnPPTX_AveragePromoBenef.Enabled
        BarBtnLimpiar.Enabled = Not btnPPTX_AveragePromoBenef.Enabled

        isBasketConsulta = chkBaskets.Checked
        isBasketExcel = chkPPTX_AveragePromoBenef.Checked
    End Sub

End Class
