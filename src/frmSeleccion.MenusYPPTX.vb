' Drives the selection form's product lists, month lists, saved-query menu and the Average Promo
' Benefit slides. Clicking a group box toggles it between its expanded 128-pixel layout and a
' cleared state, refilling its list on first expansion. A year choice fills the month list,
' clamped to fInicio and fFin. Queries appear in a popup whose clicks, like every BarManager1
' item, reach BarManager1_ItemClick, which routes on the item's Name. For baskets, datosBaskets is
' set per basket, then the embedded template is written to My Documents, opened, filled and saved.
Imports System.IO
Imports DevExpress.Utils
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid

Imports System.Runtime.InteropServices
Imports DevExpress.Spreadsheet
Imports Aspose.Slides
Imports DevExpress.Data.Filtering
Imports DevExpress.XtraCharts
Partial Public Class frmSeleccion
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Each list handler here does nothing while this is True.
    ''' </summary>
    Dim cargando As Boolean
    ''' <summary>
    ''' Bounds that cargarFechasAño clamps a year's months to.
    ''' </summary>
    Dim fInicio, fFin As DateTime

    Private Sub grpVelocidades_Click(sender As Object, e As EventArgs) Handles grpVelocidades.Click
        ' A width of 128 marks the expanded layout, so a second click clears the list's selection
        ' and empties it instead of expanding again.
        If grpVelocidades.Size.Width = 128 Then
            DeseleccionarCombo(Dev_LstVelocidades)
            VaciarListas("Dev_LstVelocidades", False)
        Else
            SituarListas()
            With grpVelocidades
                .Location = New Point(683, 4)
                .Size = New Size(128, 265)
            End With
            ' The list is filled only the first time. When it already has items the Exit Sub also
            ' skips DesmarcarListasDesdeVelocidades, which otherwise runs after both a collapse
            ' and a first fill.
            If Dev_LstVelocidades.Items.Count <= 0 Then
                RellenarListasProducto("Dev_LstVelocidades", sender, True)

                Dev_LstVelocidades.SetSelected(0, False)
            Else
                Exit Sub
            End If
        End If

        DesmarcarListasDesdeVelocidades()
    End Sub


    ''' <summary>
    ''' A finish choice clears the marks of only the version list.
    ''' </summary>
    Private Sub DesmarcarListasDesdeAcabados()

        DesmarcarLista(Dev_LstVersion)

    End Sub

    Private Sub Dev_LstAcabados_MouseUp(sender As Object, e As MouseEventArgs) Handles Dev_LstAcabados.MouseUp
        If cargando = False Then

            ' The sender's Name picks which list the refill starts from.
            RellenarListasProducto(sender.name, sender, False)
            DesmarcarListasDesdeAcabados()

        End If

    End Sub


    Private Sub grpAcabados_Click(sender As Object, e As EventArgs) Handles grpAcabados.Click

        ' Same toggle as grpVelocidades_Click, but with no marks cleared in other lists
        ' afterwards.
        If grpAcabados.Size.Width = 128 Then
            DeseleccionarCombo(Dev_LstAcabados)
            VaciarListas("Dev_LstAcabados", False)
        Else
            SituarListas()
            With grpAcabados
                .Location = New Point(683, 4)
                .Size = New Size(128, 265)
            End With
            If Dev_LstAcabados.Items.Count <= 0 Then
                RellenarListasProducto("Dev_LstAcabados", sender, True)
                Dev_LstAcabados.SetSelected(0, False)
            End If
        End If

    End Sub


    Private Sub grpVersiones_Click(sender As Object, e As EventArgs) Handles grpVersiones.Click
        If grpVersiones.Size.Width = 128 Then
            DeseleccionarCombo(Dev_LstVersion)
            VaciarListas("Dev_LstVersion", False)
        Else
            SituarListas()
            With grpVersiones
                .Location = New Point(683, 4)
                .Size = New Size(128, 265)
            End With
            If Dev_LstVersion.Items.Count <= 0 Then
                RellenarListasProducto("Dev_LstVersion", sender, True)
                Dev_LstVersion.SetSelected(0, False)
            End If
        End If

    End Sub
    Private Sub grpPromociones_Click(sender As Object, e As EventArgs) Handles GrpPromociones.Click

        Try
            Cursor.Current = Cursors.WaitCursor
            ' Clearing the promotion choice is followed by resetting the panel and cube state that
            ' depend on it; the order of these calls is kept as shown.
            DeseleccionarCombo(Dev_LstPromociones)

            ' 28022018 Al cambiar las promos el sistema debe  volver a verificar la posibilidad de añadir retailers a la seleccion
            ' dado que al haber cambiado su seleccion, esto modifica los retailers disponibles.
            ComprobarSelectores()

            IC.LimpiarPanelMedidasPromo(False)

            ' 16082018
            CargarInicioCubo(True)
            is_selected_MSDSC = False

        Catch ex As Exception
            ' Any error is only shown to the user; the Finally still restores the cursor.
            MsgBox(ex.Message, MsgBoxStyle.Critical, "360 Analyzer Tool")
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub


    Private Sub Dev_LstAñoDesde_SelectedValueChanged(sender As Object, e As EventArgs) Handles Dev_LstAñoDesde.SelectedValueChanged
        If cargando = False Then
            ' A cleared selection leaves the month list untouched.
            If Not Dev_LstAñoDesde.SelectedItem Is Nothing Then
                cargarFechasAño(Dev_LstMesDesde, Dev_LstAñoDesde.SelectedItem.ToString)
            End If
        End If

    End Sub

    Private Sub Dev_LstAñoHasta_SelectedValueChanged(sender As Object, e As EventArgs) Handles Dev_LstAñoHasta.SelectedValueChanged
        If cargando = False Then
            If Not Dev_LstAñoHasta.SelectedItem Is Nothing Then
                cargarFechasAño(Dev_LstMesHasta, Dev_LstAñoHasta.SelectedItem.ToString)
            End If
        End If
    End Sub

    Private Sub cargarFechasAño(ByVal lista As ListBoxControl, ByVal año As String)

        Dim meses As List(Of String)
        lista.Items.Clear()
        ' The whole year is clamped to fInicio..fFin: a year starting before fInicio starts at
        ' fInicio, and one ending after fFin ends at fFin. Convert.ToInt32 throws on a non-numeric
        ' year.
        Dim aDesde As New DateTime(Convert.ToInt32(año), 1, 1)
        Dim aHasta As New DateTime(Convert.ToInt32(año), 12, 31)
        Dim fechaD As DateTime
        Dim fechaH As DateTime

        If aDesde >= fInicio Then
            fechaD = aDesde
        Else
            fechaD = fInicio
        End If

        If fFin >= aHasta Then
            fechaH = aHasta
        Else
            fechaH = fFin
        End If

        meses = New List(Of String)


        ' Stepping starts on the day of fInicio; a month is listed when its first day falls
        ' within fFin. Example: fInicio 15 Mar and fFin 10 Dec of the same year list Mar through
        ' Dec.
        Do While New DateTime(fechaD.Year, fechaD.Month, 1) <= fechaH
            ' Month names are added through ExisteString's check, so a name already in meses is
            ' not added a second time.
            If ExisteString(GetMesName(fechaD.Month), meses) = False Then
                meses.Add(GetMesName(fechaD.Month))
            End If
            fechaD = fechaD.AddMonths(1)
        Loop

        ' A year entirely outside fInicio..fFin gives an empty meses, and the list stays empty.
        For n = 0 To meses.Count - 1
            lista.Items.Add(meses(n))
        Next

        ' Leaves the first month unselected after the refill.
        lista.SetSelected(0, False)

    End Sub

    ' 01 Carga el submenu con las querys que el usuario tiene  a su disposición
    Private Sub BarMenuConsultas_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BarMenuConsultas.ItemClick
        ' parte 1 Carga del submenu de usuario para mostrar las querys  de carpeta en carpeta
        Dim PopUpConsulta As New DevExpress.XtraBars.PopupMenu
        With PopUpConsulta
            ' Attaching to BarManager1 makes clicks on these items arrive in
            ' BarManager1_ItemClick.
            .Manager = BarManager1
            .MenuAppearance.MenuCaption.TextOptions.HAlignment = HorzAlignment.Center
            .ShowCaption = True
        End With

        Dim SelectCadena As String = "SELECT distinct CARPETA,NOMBRE "
        SelectCadena = SelectCadena & "from usrConsultas  "
        ' Single quotes in the user values are doubled so they stay inside the SQL string
        ' literals.
        SelectCadena = SelectCadena & String.Format("WHERE IDUSER = '{0}' ", Replace(UserInfo.IdUser, "'", "''"))
        ' Ordering by folder then name keeps each folder's rows together, which the loop below
        ' relies on to create one submenu per folder.
        SelectCadena = SelectCadena & String.Format("and PASSUSER='{0}' order by 1,2", Replace(UserInfo.PassUser, "'", "''"))
        Dim dsConsultas As New DataSet
        dsConsultas = WebDs.MyReader(SelectCadena, True, "WEBDS_KEY_PLACEHOLDER", "Table")

        Dim carpetarep As String = ""
        Dim SubMenuConsulta As New DevExpress.XtraBars.BarSubItem
        PopUpConsulta.ItemLinks.Clear()
        ' The create/delete entry always comes first, before any folder.
        Dim ItemCrear As New DevExpress.XtraBars.BarButtonItem
        With ItemCrear
            .Tag = "Crear"
            .Caption = "Create/Delete querys ..."
            .Name = "Crear"
        End With

        PopUpConsulta.AddItem(ItemCrear)

        For i As Integer = 0 To dsConsultas.Tables("Table").Rows.Count - 1
            ' A new submenu starts only when the folder differs from the previous row's.
            If carpetarep <> dsConsultas.Tables("Table").Rows(i)("CARPETA") Then
                SubMenuConsulta = CargarSubMenu(PopUpConsulta, dsConsultas.Tables("Table").Rows(i)("CARPETA"), dsConsultas.Tables("Table").Rows(i)("CARPETA"), "Carpeta") ' Carga un submenu con el nombre de la carpeta

                carpetarep = dsConsultas.Tables("Table").Rows(i)("CARPETA")
            End If
            Dim ItemConsulta As New DevExpress.XtraBars.BarButtonItem
            With ItemConsulta
                .Tag = dsConsultas.Tables("Table").Rows(i)("NOMBRE")
                .Caption = dsConsultas.Tables("Table").Rows(i)("NOMBRE")
                ' Every query item shares the Name "Consulta", which the click handler routes on;
                ' the query name travels in Tag and the folder in the owning submenu's Tag.
                .Name = "Consulta"
            End With
            SubMenuConsulta.AddItem(ItemConsulta)
        Next

        ' parte 2 una vez previamente cargado el submenú

        PopUpConsulta.ShowPopup(System.Windows.Forms.Cursor.Position)

    End Sub

    ''' <summary>
    ''' Creates a submenu with the given tag, caption and name, adds it to the popup and returns it
    ''' so items can be added under it.
    ''' </summary>
    Private Function CargarSubMenu(ByRef PopUp As PopupMenu, ByVal MyTag As String, ByVal MyCaption As String, ByVal MyName As String) As BarSubItem
        Dim Submenu As New BarSubItem
        With Submenu
            .Tag = MyTag
            .Caption = MyCaption
            .Name = MyName
        End With
        PopUp.AddItem(Submenu)
        Return Submenu
    End Function


    Private Sub BarManager1_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarManager1.ItemClick


        ' Items without a link or a Tag are ignored. So are submenus, recognised by their type
        ' name, which only open their children.
        If e.Link IsNot Nothing Then

            If Not e.Link.Item.Tag Is Nothing Then

                If e.Link.Item.ToString <> "DevExpress.XtraBars.BarSubItem" Then

                    Dim item As DevExpress.XtraBars.BarButtonItem = Nothing
                    Dim ConsultaTAG As String = ""
                    Dim CarpetaTAG As String = ""

                    Select Case e.Link.Item.Name
                        Case "Crear"
                            frmConsultas.ShowDialog()
                        Case "Administración"
                            frmBaskets.ShowDialog()
                            frmBaskets.Dispose()
                        Case "List Price"
                            frmGridListPrice.ShowDialog()
                            frmGridListPrice.Dispose()
                        Case "Version"
                            ' A version of Dev_LstVersion_MouseUp's popup: the versions report, that version first.
                            ComprobarSelectores()
                            ComprobarFechas()
                            Dim frmVersiones As New frmReport
                            frmVersiones.MostrarVersiones(e.Link.Item.Tag.ToString, From v As Object In Dev_LstVersion.SelectedItems Select CStr(v))
                        Case "Consulta"

                            ' A progress dialog and wait cursor stay up while the query loads. The
                            ' dialog is closed at the end of this branch.
                            MostrarProgressBar("360 Analyzer Tool", "Downloading data...", 16, Me, 0, False)

                            Cursor.Current = Cursors.WaitCursor

                            item = e.Link.Item
                            CarpetaTAG = CType(e.Link.OwnerItem, DevExpress.XtraBars.BarSubItem).Tag
                            ConsultaTAG = item.Tag
                            PerformStep("Downloading data...")
                            Cursor.Current = Cursors.WaitCursor

                            frmConsultas.CargarConsulta(CarpetaTAG, ConsultaTAG, False, 0, 0)
                            ' Taken from the query just loaded, so it must follow CargarConsulta.
                            mostrarTodas = Convert.ToBoolean(UserInfo.consulta.SHOWALL)

                            PerformStep("Downloading data...")
                            Cursor.Current = Cursors.WaitCursor

                            frmProgressDialog.Close()
                            Cursor.Current = Cursors.Default

                        Case "BASKET", "ALL_BRANDS", "ALL_CAR_LINES", "ALL_BASKETS"
                            item = e.Link.Item
                            CarpetaTAG = CType(e.Link.OwnerItem, DevExpress.XtraBars.BarSubItem).Tag
                            ConsultaTAG = item.Tag
                            ' datosBaskets holds the basket selection: country code, brand, model
                            ' and basket id in elements 0 to 3, matching GetListOfBaskets'
                            ' columns.
                            datosBaskets = InsertarDatosBaskets(item.Tag)
                            ' Only the first checked output option runs; the checks are tried in
                            ' this order.
                            If chkBaskets.Checked Then
                                btnGenerarNew_ItemClick(Nothing, Nothing)
                            ElseIf chkExcel_PricePos.Checked Then
                                GenerarExcel_PricePosition()
                            ElseIf chkExcel_PromoActiv.Checked Then
                                GenerarExcel_PromotionalActivity()
                            ElseIf chkPPTX_AveragePromoBenef.Checked Then

                                ' The selection may cover many baskets. Each row overwrites all
                                ' four elements of datosBaskets, so each presentation sees one
                                ' basket.
                                Dim dtsBaskets As Data.DataSet = GetListOfBaskets(datosBaskets)

                                For i = 0 To dtsBaskets.Tables(0).Rows.Count - 1

                                    datosBaskets(0) = dtsBaskets.Tables(0).Rows(i)(0).ToString
                                    datosBaskets(1) = dtsBaskets.Tables(0).Rows(i)(1).ToString
                                    datosBaskets(2) = dtsBaskets.Tables(0).Rows(i)(2).ToString
                                    datosBaskets(3) = dtsBaskets.Tables(0).Rows(i)(3).ToString
                                    ' A False result, such as from missing dates or a failed
                                    ' presentation, stops the remaining baskets. A basket with no
                                    ' data returns True, and the loop goes on.
                                    If GenerarPPTX_AveragePromoBenefit() = False Then
                                        Exit For
                                    End If
                                Next

                            End If



                    End Select
                End If

            End If


        End If

    End Sub

    ''' <summary>
    ''' Lists the distinct baskets matching datosBaskets. The country is always filtered; brand,
    ''' model and id only when set.
    ''' </summary>
    Private Function GetListOfBaskets(ByVal datosBaskets() As String) As Data.DataSet

        Dim Select2 As String

        Select2 = " Select distinct COD_PAIS_BASKET, MARCA_BASKET, MODELO_BASKET,ID_BASKET from Vista_Baskets where COD_PAIS_BASKET= '" & Replace(datosBaskets(0), "'", "''") & "'"

        ' In VB a string compared with Nothing treats Nothing as empty, so both Nothing and ""
        ' skip the filter. For example, only elements 0 and 1 filled gives country and brand
        ' filters alone.
        If datosBaskets(1) <> Nothing Then
            Select2 = Select2 & " AND MARCA_BASKET=" & "'" & Replace(datosBaskets(1), "'", "''") & "'"
        End If

        If datosBaskets(2) <> Nothing Then
            Select2 = Select2 & " AND MODELO_BASKET=" & "'" & Replace(datosBaskets(2), "'", "''") & "'"
        End If

        If datosBaskets(3) <> Nothing Then
            Select2 = Select2 & " AND ID_BASKET=" & "'" & Replace(datosBaskets(3), "'", "''") & "'"
        End If

        Return WebDs.MyReader(Select2, True, "WEBDS_KEY_PLACEHOLDER", "Table")
    End Function

    ''' <summary>
    ''' The average promo benefit presentation of the basket in datosBaskets for the selected month:
    ''' builds the basket's APB table, fills a copy of the dummy4 template (flag, texts, the differences
    ''' to SEAT) and saves it under My Documents. False when it could not be made; a basket without
    ''' data is only reported.
    ''' </summary>
    Private Function GenerarPPTX_AveragePromoBenefit() As Boolean
        ' Returning False here, before any table exists, makes the caller stop looping over
        ' baskets.
        If Not FechasElegidas() Then Return False
        Dim myTable As String = NombreTablaMaestra("tmpAvgPromoBenefit")
        Dim presentacion As Presentation = Nothing
        Try
            Cursor.Current = Cursors.WaitCursor
            ' An empty result from GenerarTablaMaestra is taken as no data. The Finally still
            ' drops the table.
            If GenerarTablaMaestra("Average Promo Benefit", myTable, myTable, "") = "" Then
                AvisarUsuario(String.Format("There is no data for basket {2} of {0} {1} in the selected month", datosBaskets(1), datosBaskets(2), datosBaskets(3)), MsgBoxStyle.Exclamation)
                Return True
            End If
            DevExpress.XtraSplashScreen.SplashScreenManager.Default.SetWaitFormDescription("Fill in presentation...")
            ' The template is rewritten from the embedded resource before every presentation, so
            ' each basket starts from an unfilled copy.
            GrabarPlantilla()
            presentacion = New Presentation(String.Format("{0}\dummy4.pptx", My.Computer.FileSystem.SpecialDirectories.MyDocuments))
            ' The month and year shown on the slide both come from FechaHastaFormat.
            InsertarDatosBasket(presentacion, datosBaskets, VarConsultas.FechaHastaFormat.Month.ToString, VarConsultas.FechaHastaFormat.Year.ToString, myTable)
            Dim fichero As String = Path.Combine(My.Computer.FileSystem.SpecialDirectories.MyDocuments, GenerarNombreFicheroExcel("Average Promo Benefit", datosBaskets))
            presentacion.Save(fichero, Aspose.Slides.Export.SaveFormat.Pptx)
            AvisarUsuario("The presentation has been saved in:" & vbCrLf & fichero, MsgBoxStyle.Information)
            Return True
        Catch ex As Exception
            AvisarUsuario("The presentation could not be made:" & vbCrLf & ex.Message, MsgBoxStyle.Critical)
            Return False
        Finally
            ' Disposal and table removal run on every path. A failure to drop the table is
            ' swallowed so it cannot replace the result already returned.
            If presentacion IsNot Nothing Then presentacion.Dispose()
            Try
                BorrarTablaMaestra(myTable, myTable, "")
            Catch
            End Try
            Cursor.Current = Cursors.Default
        End Try
    End Function

    ''' <summary>
    ''' Writes the embedded template bytes to dummy4.pptx in My Documents, replacing any earlier
    ''' copy, and leaves the file there. Errors go back to GenerarPPTX_AveragePromoBenefit, which
    ''' reports them.
    ''' </summary>
    Private Sub GrabarPlantilla()

        Try

            If File.Exists(String.Format("{0}\dummy4.pptx", My.Computer.FileSystem.SpecialDirectories.MyDocuments)) Then
                File.Delete(String.Format("{0}\dummy4.pptx", My.Computer.FileSystem.SpecialDirectories.MyDocuments))
            End If

            ' The resource is read fully into a byte array of its length and written in one call.
            Dim mstream As New System.IO.MemoryStream(My.Resources.dummy4_20180223)
            Dim arrImage() As Byte = New Byte(Convert.ToInt32(mstream.Length()) - 1) {}
            mstream.Read(arrImage, 0, arrImage.Length)
            mstream.Close()
            Dim fstream As New System.IO.FileStream(String.Format("{0}\dummy4.pptx", My.Computer.FileSystem.SpecialDirectories.MyDocuments), _
                                      System.IO.FileMode.Create, _
                                      System.IO.FileAccess.Write)
            fstream.Write(arrImage, 0, arrImage.Length)
            fstream.Close()

        Catch ex As Exception
            Throw
        End Try

    End Sub
    ''' <summary>
    ''' Fills the first slide by shape index. Indexes 3, 4, 6, 7, 11, 12 and 18 depend on the
    ''' template's shape order and must change together with it.
    ''' </summary>
    Private Sub InsertarDatosBasket(ByRef presentation As Presentation, ByVal datosBasket() As String, ByVal fechames As String, ByVal año As String, ByVal table2 As String)

        InsertarBandera(presentation, datosBasket(0))

        Dim slide As ISlide = presentation.Slides(0)

        Dim Select1 As String = ""
        Select1 = String.Format(" select BASKET from {0} WHERE ID_BASKET='{1}'", "BASKETS_DEF", Replace(datosBasket(3), "'", "''"))

        Dim dsBasket As New DataSet
        ' The basket's description is read from BASKETS_DEF by id. Later lines expect at least one
        ' row.
        dsBasket = WebDs.MyReader(Select1, True, "WEBDS_KEY_PLACEHOLDER", "Table")

        CType(slide.Shapes(3), AutoShape).TextFrame.Text = datosBasket(0) & " – " & MesDesdeNumero(CInt(fechames)) & "  " & año
        'NO BORRAR vertical
        Dim apb15pct As AutoShape = CType(slide.Shapes(11), AutoShape)
        Dim apb As AutoShape = CType(slide.Shapes(6), AutoShape)
        Dim model0 As AutoShape = CType(slide.Shapes(7), AutoShape)

        ' Only the country code "GB" switches the labels to pounds; every other code gets euros.
        If datosBasket(0) <> "GB" Then
            apb15pct.TextFrame.Text = ("Average Promo benefit (€)")
            apb.TextFrame.Text = ("All trims Average Promo benefit (€)")
            model0.TextFrame.Text = ("APB(€)")
        Else  'UK 
            apb15pct.TextFrame.Text = ("Average Promo benefit (£)")
            apb.TextFrame.Text = ("All trims Average Promo benefit (£)")
            model0.TextFrame.Text = ("APB(£)")
        End If

        CType(slide.Shapes(12), AutoShape).TextFrame.Text = dsBasket.Tables("Table").Rows(0)(0).ToString & " average promotion benefit"
        CType(slide.Shapes(4), AutoShape).TextFrame.Text = "REGULAR PROMOTION REPORT / Prepared by VV-2 / " & MesDesdeNumero(CInt(fechames)) & "  " & año

        Dim nombreBasket As String

        nombreBasket = dsBasket.Tables("Table").Rows(0)(0).ToString

        ' Keeps the text between the first '(' and the first ')': "Compact (C1) 5dr" gives "C1".
        ' That value is the key for the annual value lookup.
        nombreBasket = nombreBasket.Substring(nombreBasket.IndexOf("(") + 1, nombreBasket.IndexOf(")") - nombreBasket.IndexOf("(") - 1)


        ' One batch with three steps: a one-row temp table #a, then #a itself as Tables(0), then
        ' the differences as Tables(1). isnull turns a missing brand or annual value into 0.
        Select1 = "select isnull(APBbasket,0) as APBbasket,isnull(APBseat,0) as APBseat,isnull(APBskoda,0) as APBskoda,isnull(APBvw,0) as APBvw,isnull(valorAnual,0) as valorAnual "
        Select1 = Select1 & " into #a from "
        ' The basket row (Brand='') is the left-join base. When it is missing, #a and both result
        ' sets are empty.
        Select1 = Select1 & " ((((select round([APB (€)],0) as APBbasket from " & table2 & " where Brand='') a left join "
        Select1 = Select1 & " (select round([APB (€)],0) As APBseat from " & table2 & " where Brand='SEAT') b on 1=1) " & " left join "
        Select1 = Select1 & " (select round([APB (€)],0) as APBskoda from " & table2 & " where Brand='SKODA') c on 1=1) left join " & " "
        Select1 = Select1 & " (select round([APB (€)],0) As APBvw from " & table2 & " where Brand='VOLKSWAGEN') e on 1=1) left join "
        Select1 = Select1 & " (select round(VALOR,0) as valorAnual from BASKETS_VALOR_ANUAL where COD_PAIS='" & Replace(datosBasket(0), "'", "''") & "' and BASKET='" & Replace(nombreBasket, "'", "''") & "') d on 1=1"

        Select1 = Select1 & " select * from #a"

        Select1 = Select1 & " select "
        ' Each brand gets three values: the difference from SEAT, its sign as '+', '-' or '', and
        ' the difference as a percentage of the annual value (0 without one). Example: basket 1200,
        ' SEAT 1000, valorAnual 20000 gives 200, '+' and 1.
        Select1 = Select1 & " APBbasket-APBseat as basket1,basket2=case when SIGN(APBbasket-APBseat)=1 then '+' when SIGN(APBbasket-APBseat)=-1 then '-' else '' end,isnull(round(((APBbasket-APBseat) / nullif(valorAnual,0)) * 100,0),0) as basket3,"
        Select1 = Select1 & " APBskoda-APBseat as skoda1,skoda2=case when SIGN(APBskoda-APBseat)=1 then '+' when SIGN(APBskoda-APBseat)=-1 then '-' else '' end,isnull(round(((APBskoda-APBseat) / nullif(valorAnual,0)) * 100,0),0) as skoda3,"
        Select1 = Select1 & " APBvw-APBseat as vw1,vw2=case when SIGN(APBvw-APBseat)=1 then '+' when SIGN(APBvw-APBseat)=-1 then '-' else '' end,isnull(round(((APBvw-APBseat) / nullif(valorAnual,0)) * 100,0),0) as vw3 "
        Select1 = Select1 & " from #a "

        dsBasket = WebDs.MyReader(Select1, True, "WEBDS_KEY_PLACEHOLDER", "Table")

        Dim bbasket As Boolean = True
        ' Also True for a basket row whose APBseat is not 0. An APBseat of 0 makes it False, so
        ' the text stays empty then too.
        Dim bseat As Boolean = dsBasket.Tables(1).Rows.Count = 1
        Dim bskoda As Boolean = True
        Dim bvw As Boolean = True

        ' Without exactly one row in the second result set (no basket row in table2) bseat is
        ' False and the text stays empty. A brand whose APB came back as 0 is left out of the text.
        If dsBasket.Tables(1).Rows.Count = 1 Then
            bbasket = CInt(dsBasket.Tables(0).Rows(0)("APBbasket")) <> 0
            bseat = CInt(dsBasket.Tables(0).Rows(0)("APBseat")) <> 0
            bskoda = CInt(dsBasket.Tables(0).Rows(0)("APBskoda")) <> 0

            bvw = CInt(dsBasket.Tables(0).Rows(0)("APBvw")) <> 0

            Dim val As Integer = CInt(dsBasket.Tables(0).Rows(0)("valorAnual"))

        End If

        Dim texto As String = ""
        If bseat = True Then


            If bbasket = True Then

                ' The sign comes from the '+' or '-' column and the number is printed unsigned.
                ' For example, a difference of -150 with percent -1 gives "Ø BKT: -150 (~-1P)".
                ' Each entry ends with vbCr, so every brand starts a new paragraph.
                texto += ("Ø BKT: " & dsBasket.Tables(1).Rows(0)("basket2") & Math.Abs(CInt(dsBasket.Tables(1).Rows(0)("basket1"))) & " (~" & dsBasket.Tables(1).Rows(0)("basket2")) & Math.Abs(dsBasket.Tables(1).Rows(0)("basket3")) & "P)" & vbCr


            End If
            If bskoda = True Then

                texto += ("SKO: " & dsBasket.Tables(1).Rows(0)("skoda2") & Math.Abs(CInt(dsBasket.Tables(1).Rows(0)("skoda1"))) & " (~" & dsBasket.Tables(1).Rows(0)("skoda2")) & Math.Abs(dsBasket.Tables(1).Rows(0)("skoda3")) & "P)" & vbCr

            End If
            If bvw = True Then

                texto += ("VW: " & dsBasket.Tables(1).Rows(0)("vw2") & Math.Abs(CInt(dsBasket.Tables(1).Rows(0)("vw1"))) & " (~" & dsBasket.Tables(1).Rows(0)("vw2")) & Math.Abs(dsBasket.Tables(1).Rows(0)("vw3")) & "P)" & vbCr

            End If


        End If

        ' Always assigned, so a basket without values clears the shape's template text.
        CType(slide.Shapes(18), AutoShape).TextFrame.Text = (texto)

    End Sub

    ''' <summary>
    ''' Puts the country's flag in the top right corner of the first slide: the image resource
    ''' flag_[country] where there is one, else the blank placeholder flag_blank.
    ''' </summary>
    Private Sub InsertarBandera(ByRef presentation As Presentation, ByVal country As String)
        ' TryCast gives Nothing when the resource is missing or is not an image, and the blank
        ' flag is used then.
        Dim bandera As Image = TryCast(My.Resources.ResourceManager.GetObject("flag_" & country), Image)
        If bandera Is Nothing Then bandera = My.Resources.flag_blank
        ' The image must first join the presentation's image collection before a picture frame can
        ' show it.
        Dim imagen As IPPImage = presentation.Images.AddImage(bandera)
        presentation.Slides(0).Shapes.AddPictureFrame(ShapeType.Rectangle, 870, 18, 66, 44, imagen)
    End Sub



End Class
