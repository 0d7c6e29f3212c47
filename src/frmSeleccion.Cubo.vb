' Runs the cube report flow of the selection form. The cube designer IC holds dimensions and
' measures in four panels, and ComprobarCubo copies them into VarCubo as quoted comma lists.
' btnGenerarNew_ItemClick checks the month range, puts 'Year + Month' and 'Country' into the
' filters when the user removed them, and runs BgW2 while pumping messages. It then places
' GenerarCubosDev.Pgrid in a new tab of frmInformesDev. The BarBelow menu built by CargarBelowLine
' sets Var_Publi and a Tag of 99, 0 or 1, which the generate handler reads into strPubli.
' CargarInicioCubo and ConstruirMedidasPromo rebuild the designer's measures from the promotion
' types in varPromos.
Imports System.Math
Imports DevExpress.XtraEditors
Imports System.ComponentModel
Imports DevExpress.XtraSplashScreen
Imports DevExpress.XtraPivotGrid
Imports DevExpress.XtraTab

Partial Public Class frmSeleccion
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Generates one report tab per click. The early exits for bad input come before the splash
    ''' form is shown, so only the later path has to close it.
    ''' </summary>
    Private Sub btnGenerarNew_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnGenerarNew.ItemClick
        'inicio

        Cursor.Current = Cursors.WaitCursor
        ' The button is off while the report is made; every exit path puts it back to follow the
        ' baskets check.
        btnGenerarNew.Enabled = False

        Declaraciones.UserInfo.NumReg = 0
        ' Lets the disabled button and wait cursor paint before the checks and the query start.
        Application.DoEvents()
        Dim strFechaDesde As New classFecha
        Dim strFechaHasta As New classFecha
        If Dev_LstAñoDesde.SelectedItems.Count = 0 Or _
           Dev_LstAñoHasta.SelectedItems.Count = 0 Or _
           Dev_LstMesDesde.SelectedItems.Count = 0 Or _
           Dev_LstMesHasta.SelectedItems.Count = 0 Then
            MsgBox("Some time selection is missing", MsgBoxStyle.Critical, "360 Analyzer Tool")
            btnGenerarNew.Enabled = Not chkBaskets.Checked
            Exit Sub
        Else
            strFechaDesde.strDate = String.Format("#01/{0}/{1}#", NumeroDesdeMes(Dev_LstMesDesde.SelectedItem.ToString), Dev_LstAñoDesde.SelectedItem)
            strFechaHasta.strDate = String.Format("#28/{0}/{1}#", NumeroDesdeMes(Dev_LstMesHasta.SelectedItem.ToString), Dev_LstAñoHasta.SelectedItem)

            ' The same two dates as year-month-day text, with the same day 1 and day 28.
            strFechaDesde.strString = String.Format("{0}-{1}-01", Dev_LstAñoDesde.SelectedItem, NumeroDesdeMes(Dev_LstMesDesde.SelectedItem.ToString))
            strFechaHasta.strString = String.Format("{0}-{1}-28", Dev_LstAñoHasta.SelectedItem, NumeroDesdeMes(Dev_LstMesHasta.SelectedItem.ToString))

            Dim FechaDesdeCheck As New DateTime(Convert.ToInt32(Dev_LstAñoDesde.SelectedItem.ToString), Convert.ToInt32(NumeroDesdeMes(Dev_LstMesDesde.SelectedItem.ToString)), 1)
            Dim FechaHastaCheck As New DateTime(Convert.ToInt32(Dev_LstAñoHasta.SelectedItem.ToString), Convert.ToInt32(NumeroDesdeMes(Dev_LstMesHasta.SelectedItem.ToString)), 28)
            ' Comparing day 1 with day 28 lets a single month pass, for example May to May. Only a
            ' start month after the end month is refused: May 2023 to April 2023 gives 2023-05-01
            ' > 2023-04-28.
            If FechaDesdeCheck > FechaHastaCheck Then
                btnGenerarNew.Enabled = Not chkBaskets.Checked
                MsgBox("Check if end date is greater or equal than start date", MsgBoxStyle.Critical, "360 Analyzer Tool")
                Exit Sub
            End If
        End If
        Cursor.Current = Cursors.WaitCursor

        ' Must run before the panel checks below, which read the VarCubo strings it fills.
        ComprobarCubo()
        Cursor.Current = Cursors.WaitCursor

        ' "0,1" means both promotion states. Tag 99 is the "All" entry of CargarBelowLine; any
        ' other tag (0 or 1) is used as it stands.
        strPubli = "0,1"
        If BarBelow.Tag <> 99 Then
            strPubli = BarBelow.Tag
        End If

        'Estos if son por sí el usuario elimina tiempo
        If Not VarCubo.VarCuboV.Contains("'Year + Month'") AndAlso _
           Not VarCubo.VarCuboH.Contains("'Year + Month'") AndAlso _
           Not VarCubo.VarCuboF.Contains("'Year + Month'") Then

            ' The Contains tests above look for the quoted name, so 'Country' is matched only as a
            ' whole list entry. Each missing field goes to the front of the filters. For example
            ' "'Brand'" becomes "'Year + Month','Brand'" and then "'Country','Year +
            ' Month','Brand'".
            If VarCubo.VarCuboF = "" Then
                VarCubo.VarCuboF = "'Year + Month'"
            Else
                VarCubo.VarCuboF = String.Format("'Year + Month',{0}", VarCubo.VarCuboF)
            End If
        End If
        'Estos if son por sí el usuario elimina Zona
        If Not VarCubo.VarCuboV.Contains("'Country'") AndAlso _
            Not VarCubo.VarCuboH.Contains("'Country'") AndAlso _
            Not VarCubo.VarCuboF.Contains("'Country'") Then

            If VarCubo.VarCuboF = "" Then
                VarCubo.VarCuboF = "'Country'"
            Else
                VarCubo.VarCuboF = String.Format("'Country',{0}", VarCubo.VarCuboF)
            End If
        End If

        Application.DoEvents()
        'comprobaciones
        Cursor.Current = Cursors.WaitCursor
        ' This runs after the forced additions, which only touch the filter panel, so the user
        ' still needs a vertical or horizontal dimension.
        If VarCubo.VarCuboV = "" And VarCubo.VarCuboH = "" Then
            MsgBox("There must be at least one dimension in 'Vertical' or 'Horizontal'", MsgBoxStyle.Critical, "360 Analyzer Tool")
            btnGenerarNew.Enabled = Not chkBaskets.Checked
            Exit Sub
        End If
        If VarCubo.VarCuboM = "" Then
            MsgBox("There must be at least one measure", MsgBoxStyle.Critical, "360 Analyzer Tool")
            btnGenerarNew.Enabled = Not chkBaskets.Checked
            Exit Sub
        End If

        Cursor.Current = Cursors.WaitCursor
        ComprobarSelectores()
        ComprobarFechas()

        Cursor.Current = Cursors.WaitCursor
        Dim L As New List(Of String)
        L.Add(Dev_LstMesDesde.SelectedItem.ToString)
        L.Add(Dev_LstAñoDesde.SelectedItem.ToString)
        L.Add(Dev_LstMesHasta.SelectedItem.ToString)
        L.Add(Dev_LstAñoHasta.SelectedItem.ToString)
        Application.DoEvents()

        ' The splash stays up through the worker run and is closed in the Finally below.
        SplashScreenManager.ShowForm(Me, GetType(WaitForm_SetDescription.WaitForm1), True, True, False)

        SplashScreenManager.Default.SetWaitFormCaption("Downloading data...")
        SplashScreenManager.Default.SetWaitFormDescription("Please wait.")

        With BgW2
            .WorkerSupportsCancellation = True
            .WorkerReportsProgress = True
        End With

        Cursor.Current = Cursors.WaitCursor
        ' A new grid for every run, so each report tab keeps its own PivotGridControl and earlier
        ' tabs are left untouched.
        GenerarCubosDev.Pgrid = New PivotGridControl
        BgW2.RunWorkerAsync()
        ' Holds this handler until BgW2 ends, while DoEvents keeps the form and splash responsive.
        ' Everything after this loop uses the grid the run produced.
        While (BgW2.IsBusy = True)
            Application.DoEvents()
        End While
        BgW2.CancelAsync()
        Cursor.Current = Cursors.Default
        Cursor.Current = Cursors.Default
        'Generamos el cubo
        btnGenerarNew.Enabled = Not chkBaskets.Checked
        Dim PestañaNombre As String = "Report "
        ' The counter only grows, giving tab captions "Report 1", "Report 2" and so on.
        IdPest += 1
        PestañaNombre &= IdPest
        'Crear pestaña añadir pivot y mostrar informe
        DevTab = New DevExpress.XtraTab.XtraTabPage With {.Text = PestañaNombre}
        With frmInformesDev
            .Show()

            DevTab.ForeColor = Color.FromArgb(14, 66, 121)
            .XtraTab.TabPages.Add(DevTab)

            Dim ColorBK As Color = Color.White

            .XtraTab.ForeColor = Color.FromArgb(14, 66, 121)
            ' Only these two dark themes switch the tab background from white to light gray.
            If Declaraciones.UserInfo.Tema = "DevExpress Dark Style" OrElse Declaraciones.UserInfo.Tema = "Office 2010 Black" Then
                ColorBK = Color.LightGray
            End If
            .XtraTab.BackColor = ColorBK

            'Botones
            .HabilitarBotones(True)
            'Grafico
            DevTab.Controls.Add(GenerarCubosDev.Pgrid)
            If Declaraciones.UserInfo.OpcionGraficosInforme Then frmInformesDev.MostrarOcultarPercentBar()
            ' The chart is bound to the same pivot grid, so it shows that report's data. It is
            ' filled only when ChkGraphics is checked.
            If .ChkGraphics.Checked = True Then
                .GrpChart.Visible = True

                If .ChkGraphics.Checked Then
                    .ChartDev.Series.Clear()
                    .ChartDev.DataSource = GenerarCubosDev.Pgrid
                    .OpcionesGrafico(GenerarCubosDev.Pgrid)
                    .CmbChart_SelectedIndexChanged(Nothing, Nothing)
                End If
            End If

            .Focus()
        End With

        Try

            GenerarCubosDev.Pgrid.Dock = DockStyle.Fill
            ' Milliseconds divided by 1000 and shown with two decimals; for example 2350 ms shows
            ' "Query time: 2.35 s".
            Dim span As TimeSpan = Declaraciones.UserInfo.EndQuery - Declaraciones.UserInfo.StartQuery
            Declaraciones.UserInfo.LastQueryTime = span.TotalMilliseconds / 1000
            BarSeg.Caption = "Query time: " & Declaraciones.UserInfo.LastQueryTime.ToString("0.00") & " s"
            Dim L2 As New List(Of String)
            L2.Add(Dev_LstMesDesde.SelectedItem.ToString)
            L2.Add(Dev_LstAñoDesde.SelectedItem.ToString)
            L2.Add(Dev_LstMesHasta.SelectedItem.ToString)
            L2.Add(Dev_LstAñoHasta.SelectedItem.ToString)

            frmInformesDev.cargarInformationInCube()

        Catch sqlex As SqlClient.SqlException
            MsgBox(sqlex.Message, MsgBoxStyle.Critical, "360 Analyzer Tool")
        Finally
            ' Runs on success and on any exception. Only a SqlException is caught and shown as a
            ' message.
            SplashScreenManager.CloseForm(False)
        End Try
        Application.DoEvents()
        Cursor.Current = Cursors.Default
        'fin
        btnGenerarNew.Enabled = Not chkBaskets.Checked

    End Sub
    ''' <summary>
    ''' Rebuilds the promotion filter menu. Clearing it first stops entries from repeating on
    ''' reload. Users with accessOnlyAboveTheLine get only "Yes".
    ''' </summary>
    Private Sub CargarBelowLine()
        Me.BarBelow.ItemLinks.Clear()
        Dim bbi As New DevExpress.XtraBars.BarButtonItem()

        ' adding links to the Items Menu 
        If Not Declaraciones.UserInfo.accessOnlyAboveTheLine Then
            With bbi
                .Caption = "All"
                .Tag = 99
                .Name = "All"
                AddHandler .ItemClick, AddressOf popBarBelowClick
                Me.BarBelow.AddItem(bbi)
            End With
            ' Each entry gets its own item and handler. popBarBelowClick and the generate handler
            ' read the tags 99, 0 and 1.
            bbi = Nothing
            bbi = New DevExpress.XtraBars.BarButtonItem()
            With bbi
                .Caption = "No"
                .Tag = 0
                .Name = "No"
                AddHandler .ItemClick, AddressOf popBarBelowClick
                Me.BarBelow.AddItem(bbi)
            End With
        End If
        bbi = Nothing
        bbi = New DevExpress.XtraBars.BarButtonItem() With {.Caption = "Yes"}
        With bbi
            .Tag = 1
            .Name = "Yes"
        End With
        AddHandler bbi.ItemClick, AddressOf popBarBelowClick
        Me.BarBelow.AddItem(bbi)

        If Not Declaraciones.UserInfo.accessOnlyAboveTheLine Then
            ' "Choose" means no entry was picked yet, so only then are Tag and color set. The
            ' caption is reset whatever it held. Loading sets Var_Publi to "0,1" here, while
            ' clicking "All" later sets it to "".
            If BarBelow.Caption = "Choose" Then
                BarBelow.Caption = "All"
                BarBelow.Tag = 99
                BarBelow.Appearance.ForeColor = BarTxtBelow.Appearance.ForeColor
            End If
            BarBelow.Caption = "All"
            VarProducto.Var_Publi = "0,1"
        Else
            If BarBelow.Caption = "Choose" Then
                BarBelow.Caption = "Yes"
                BarBelow.Tag = 1
                BarBelow.Appearance.ForeColor = BarTxtBelow.Appearance.ForeColor
            End If
            BarBelow.Caption = "Yes"
            VarProducto.Var_Publi = "1"
        End If
    End Sub
    Private Sub popBarBelowClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Cursor.Current = Cursors.WaitCursor
        ' sender is read late-bound through its pressed link. "All" restores the normal text
        ' color, while "No" and "Yes" turn the caption dark red to mark a narrowed filter.
        Me.BarBelow.Caption = sender.pressedlink.caption
        Me.BarBelow.Tag = sender.pressedlink.item.tag
        If sender.pressedlink.item.tag = 99 Then
            Me.BarBelow.Appearance.ForeColor = Me.BarTxtBelow.Appearance.ForeColor
            VarProducto.Var_Publi = ""
        ElseIf sender.pressedlink.item.tag = 0 Then
            VarProducto.Var_Publi = "0"
            Me.BarBelow.Appearance.ForeColor = Color.DarkRed
        Else
            VarProducto.Var_Publi = "1"
            Me.BarBelow.Appearance.ForeColor = Color.DarkRed
        End If
        Cursor.Current = Cursors.Default
    End Sub
    Private Sub Dev_LstPromociones_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Dev_LstPromociones.MouseUp
        ConstruirMedidasPromo()
    End Sub
    ''' <summary>
    ''' The order matters: read the panels, check the selectors, remove only the promotion measures,
    ''' then add them back for the current list selection. Any error is shown as a message, and the
    ''' cursor is restored either way.
    ''' </summary>
    Private Sub ConstruirMedidasPromo()
        Try
            Cursor.Current = Cursors.WaitCursor
            ComprobarCubo()
            ComprobarSelectores()
            IC.LimpiarPanelMedidasPromo(False)
            CargarInicioCubo(True)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "360 Analyzer Tool")
        Finally
            Cursor.Current = Cursors.Default
        End Try

    End Sub
    ''' <summary>
    ''' The country list is reloaded with the new setting before inPounds is updated.
    ''' </summary>
    Private Sub chkPounds_CheckedChanged(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles chkPounds.CheckedChanged
        If chkPounds.Checked = True Then
            cargarPaises(True)
            inPounds = True
        Else
            cargarPaises(False)
            inPounds = False
        End If
    End Sub
    Private Sub btnAllPromos_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnAllPromos.ItemClick
        ' The button toggles. With no promotion measure in the designer it adds "Regist." if
        ' missing, then every type in varPromos with its quotes stripped. Otherwise it removes all
        ' promotion measures.
        If is_No_Promo_In_Selection() Then
            If Not is_Matricul() Then
                IC.MoverMedida("Regist.")
            End If
            Dim arrPromos() As String = varPromos.Split(","c)
            For i As Integer = 0 To UBound(arrPromos)
                IC.MoverMedida(arrPromos(i).Replace("'", ""))
            Next
        Else
            IC.LimpiarPanelMedidasPromo(True)
        End If

        ' The measure list is collapsed and expanded again around a short wait from Export.Espera.
        IC.Colapsar_Medidas()
        Export.Espera(0.0005F)
        IC.Expandir_Medidas()

        ' Copies the panels again so VarCubo matches the measures just moved.
        ComprobarCubo()
    End Sub
    ''' <summary>
    ''' True only when none of the sixteen is_ checks finds its type. ComprobarCubo runs first so
    ''' VarCubo reflects the current panels. The non-short-circuit And evaluates every check.
    ''' </summary>
    Private Function is_No_Promo_In_Selection() As Boolean
        Dim trigger As Boolean = False
        ComprobarCubo()
        If Not is_AFSAL() And Not is_BONUS() And Not is_DEMO() And Not is_DSC() And Not is_EXTRA() And
           Not is_FINAN() And Not is_GOVMT() And Not is_INS() And Not is_LEAS() And Not is_OFFER() And
           Not is_PRICE() And Not is_RGALL() And Not is_SCRAP() And Not is_STOCK() And Not is_TEST() And
           Not is_TRADN() Then trigger = True
        Return trigger
    End Function
    Private Sub BarButtonItem1_ItemClick_1(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnBaskets.ItemClick
        cargarBasketsPais()

    End Sub

    ' The dimensions and measures of the cube designer, spelled as the is_ checks of
    ' GenerarCubosDev and the SQL builders look for them.
    Private Shared ReadOnly dimensionesCubo() As String = {"Year + Month", "Country", "Segment", "Brand", "Model",
        "Mod. Market Name", "Model year", "Body Type", "Seats", "Fuel", "Co2", "Wheel drive", "Transmission", "CV", "CC",
        "Doors", "Speeds", "Trim", "Version", "Advertised", "CC ranges", "CV ranges", "Co2 ranges", "Price ranges"}
    ''' <summary>
    ''' Measures are added to IC in this order after the dimensions.
    ''' </summary>
    Private Shared ReadOnly medidasCubo() As String = {"Regist.", "Total APB", "Total APB%", "Effort", "Total Brand",
        "Total Dealer", "Total Taxes", "APB TAX excl", "Other.Contrib", "Promotions Tax excl",
        "CASH", "TRADE_IN", "G_FINAN", "PRODUCT", "SERVICE", "DEALER", "OTHER",
        "MARFIX", "MARFIX_B", "MARFIX_D", "MARFIX_T", "MARVAR", "MARVAR_B", "MARVAR_D", "MARVAR_T",
        "MSDSC", "MSDSC%", "MSDSC Price", "MSDSC_B", "MSDSC_D", "MSDSC_T",
        "MSBEST", "MSBEST%", "MSBEST Price", "MSBEST_B", "MSBEST_D", "MSBEST_T"}

    ''' <summary>
    ''' Fills the cube designer IC. With soloPromociones False it starts again from the full lists
    ''' of dimensions and measures. With True it only adds the measures of the promotion types,
    ''' after IC.LimpiarPanelMedidasPromo(False) took the old ones out. The types are those selected
    ''' in Dev_LstPromociones, or all of varPromos when none is (the header click unselects them
    ''' all); each gives the measures TYPE, TYPE_B, TYPE_D and TYPE_T.
    ''' </summary>
    Public Sub CargarInicioCubo(soloPromociones As Boolean)
        ' Emptying IC first stops a full reload from repeating entries.
        If Not soloPromociones Then
            IC.Vaciar()
            For Each nombre As String In dimensionesCubo
                IC.AñadirDimension(nombre)
            Next
            ' The promotions are grouped by channel only for users with access to the channels.
            If UserInfo.accessCanales Then IC.AñadirDimension("Channel")
            For Each nombre As String In medidasCubo
                IC.AñadirMedida(nombre)
            Next
        End If
        Dim seleccion As New List(Of String)
        For Each item As Object In Dev_LstPromociones.SelectedItems
            seleccion.Add(item.ToString)
        Next
        ' For example, varPromos "'CASH','DSC'" with nothing selected adds CASH, CASH_B, CASH_D,
        ' CASH_T, DSC, DSC_B, DSC_D and DSC_T. Selecting only DSC adds just its four. Empty
        ' entries, such as one left by a trailing comma, are skipped.
        For Each tipo As String In varPromos.Replace("'", "").Split(","c)
            If tipo <> "" AndAlso (seleccion.Count = 0 OrElse seleccion.Contains(tipo)) Then
                For Each sufijo As String In {"", "_B", "_D", "_T"}
                    IC.AñadirMedida(tipo & sufijo, True)
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reads the four panels of IC into VarCubo as quoted comma lists in panel order, for example
    ''' "'Year + Month','Country'", and "" for an empty panel.
    ''' </summary>
    Public Sub ComprobarCubo()
        ' The checks in the generate handler and is_No_Promo_In_Selection read these four strings,
        ' so this must run after any change in the designer.
        VarCubo.VarCuboV = ListaCubo(InicioCubo.Panel.CuboVertical)
        VarCubo.VarCuboH = ListaCubo(InicioCubo.Panel.CuboHorizontal)
        VarCubo.VarCuboF = ListaCubo(InicioCubo.Panel.CuboFiltros)
        VarCubo.VarCuboM = ListaCubo(InicioCubo.Panel.CuboMedidas)
    End Sub

    ''' <summary>
    ''' For example, {"Brand","Model"} gives "'Brand','Model'", one name gives "'Brand'", and an
    ''' empty panel gives "".
    ''' </summary>
    Private Function ListaCubo(cubo As InicioCubo.Panel) As String
        Dim nombres() As String = IC.Elementos(cubo)
        If nombres.Length = 0 Then Return ""
        Return "'" & String.Join("','", nombres) & "'"
    End Function
End Class
