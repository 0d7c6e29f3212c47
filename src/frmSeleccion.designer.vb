<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSeleccion
    Inherits DevExpress.XtraEditors.XtraForm

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.BarManager1 = New DevExpress.XtraBars.BarManager(Me.components)
        Me.Bar2 = New DevExpress.XtraBars.Bar()
        Me.Bar1 = New DevExpress.XtraBars.Bar()
        Me.BarMenuConsultas = New DevExpress.XtraBars.BarSubItem()
        Me.btnGenerarNew = New DevExpress.XtraBars.BarButtonItem()
        Me.BarBtnLimpiar = New DevExpress.XtraBars.BarButtonItem()
        Me.BarChkMostrarTodas = New DevExpress.XtraBars.BarEditItem()
        Me.chkPounds = New DevExpress.XtraBars.BarCheckItem()
        Me.btnAllPromos = New DevExpress.XtraBars.BarButtonItem()
        Me.BarTxtBelow = New DevExpress.XtraBars.BarButtonItem()
        Me.BarBelow = New DevExpress.XtraBars.BarSubItem()
        Me.BarButtonItem1 = New DevExpress.XtraBars.BarButtonItem()
        Me.chkBaskets = New DevExpress.XtraBars.BarCheckItem()
        Me.btnBaskets = New DevExpress.XtraBars.BarButtonItem()
        Me.chkExcel_PricePos = New DevExpress.XtraBars.BarCheckItem()
        Me.btnExcel_PricePos = New DevExpress.XtraBars.BarButtonItem()
        Me.chkExcel_PromoActiv = New DevExpress.XtraBars.BarCheckItem()
        Me.btnExcel_PromoActiv = New DevExpress.XtraBars.BarButtonItem()
        Me.chkPPTX_AveragePromoBenef = New DevExpress.XtraBars.BarCheckItem()
        Me.btnPPTX_AveragePromoBenef = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnGenerar = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnFord = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnAudi = New DevExpress.XtraBars.BarButtonItem()
        Me.btnFordBMW = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnCmt = New DevExpress.XtraBars.BarButtonItem()
        Me.btnInfMSDSC = New DevExpress.XtraBars.BarButtonItem()
        Me.BarCheckItem1 = New DevExpress.XtraBars.BarCheckItem()
        Me.BarUser = New DevExpress.XtraBars.BarStaticItem()
        Me.BarVersion = New DevExpress.XtraBars.BarStaticItem()
        Me.BarDataUntil = New DevExpress.XtraBars.BarStaticItem()
        Me.BarSeg = New DevExpress.XtraBars.BarStaticItem()
        Me.BarEditItem1 = New DevExpress.XtraBars.BarEditItem()
        Me.chkMostrarTodas = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit()
        Me.RepositoryItemMarqueeProgressBar1 = New DevExpress.XtraEditors.Repository.RepositoryItemMarqueeProgressBar()
        Me.barDockControlTop = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlBottom = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlLeft = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlRight = New DevExpress.XtraBars.BarDockControl()
        Me.PopMenu = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.Img48 = New System.Windows.Forms.ImageList(Me.components)
        Me.BgW = New System.ComponentModel.BackgroundWorker()
        Me.BgW2 = New System.ComponentModel.BackgroundWorker()
        Me.DefaultLookAndFeel1 = New DevExpress.LookAndFeel.DefaultLookAndFeel(Me.components)
        Me.NuiPanel1 = New Nevron.UI.WinForm.Controls.NUIPanel()
        Me.Dev_Tab = New DevExpress.XtraTab.XtraTabControl()
        Me.Dev_TabProducto = New DevExpress.XtraTab.XtraTabPage()
        Me.Dev_TabChannels = New DevExpress.XtraTab.XtraTabPage()
        Me.GrpPromociones = New DevExpress.XtraEditors.GroupControl()
        Me.Dev_LstPromociones = New DevExpress.XtraEditors.ListBoxControl()
        Me.GrpPais = New DevExpress.XtraEditors.GroupControl()
        Me.Dev_LstPais = New DevExpress.XtraEditors.ListBoxControl()
        Me.grpSegmento = New DevExpress.XtraEditors.GroupControl()
        Me.Dev_LstSegmento = New DevExpress.XtraEditors.ListBoxControl()
        Me.grpMarca = New DevExpress.XtraEditors.GroupControl()
        Me.Dev_LstMarca = New DevExpress.XtraEditors.ListBoxControl()
        Me.grpModelo = New DevExpress.XtraEditors.GroupControl()
        Me.Dev_LstModelo = New DevExpress.XtraEditors.ListBoxControl()
        Me.grpBodytype = New DevExpress.XtraEditors.GroupControl()
        Me.Dev_LstBodyType = New DevExpress.XtraEditors.ListBoxControl()
        Me.grpFuel = New DevExpress.XtraEditors.GroupControl()
        Me.Dev_LstFuel = New DevExpress.XtraEditors.ListBoxControl()
        Me.grpPuertas = New DevExpress.XtraEditors.GroupControl()
        Me.Dev_LstPuertas = New DevExpress.XtraEditors.ListBoxControl()
        Me.grpTraccion = New DevExpress.XtraEditors.GroupControl()
        Me.Dev_LstTraccion = New DevExpress.XtraEditors.ListBoxControl()
        Me.grpModelYear = New DevExpress.XtraEditors.GroupControl()
        Me.Dev_LstModelYear = New DevExpress.XtraEditors.ListBoxControl()
        Me.grpCo2 = New DevExpress.XtraEditors.GroupControl()
        Me.Dev_LstCo2 = New DevExpress.XtraEditors.ListBoxControl()
        Me.grpCC = New DevExpress.XtraEditors.GroupControl()
        Me.Dev_LstCC = New DevExpress.XtraEditors.ListBoxControl()
        Me.grpCV = New DevExpress.XtraEditors.GroupControl()
        Me.Dev_LstCV = New DevExpress.XtraEditors.ListBoxControl()
        Me.grpCambio = New DevExpress.XtraEditors.GroupControl()
        Me.Dev_LstCambio = New DevExpress.XtraEditors.ListBoxControl()
        Me.grpPlazas = New DevExpress.XtraEditors.GroupControl()
        Me.Dev_LstPlazas = New DevExpress.XtraEditors.ListBoxControl()
        Me.grpVelocidades = New DevExpress.XtraEditors.GroupControl()
        Me.Dev_LstVelocidades = New DevExpress.XtraEditors.ListBoxControl()
        Me.grpAcabados = New DevExpress.XtraEditors.GroupControl()
        Me.Dev_LstAcabados = New DevExpress.XtraEditors.ListBoxControl()
        Me.grpVersiones = New DevExpress.XtraEditors.GroupControl()
        Me.Dev_LstVersion = New DevExpress.XtraEditors.ListBoxControl()
        Me.grpChannels = New DevExpress.XtraEditors.GroupControl()
        Me.Dev_LstChannels = New DevExpress.XtraEditors.ListBoxControl()
        Me.grpTargets = New DevExpress.XtraEditors.GroupControl()
        Me.Dev_LstTargets = New DevExpress.XtraEditors.ListBoxControl()
        Me.btnMarcasFavoritas = New DevExpress.XtraEditors.SimpleButton()
        Me.GrpDesde = New DevExpress.XtraEditors.GroupControl()
        Me.Dev_LstAñoDesde = New DevExpress.XtraEditors.ListBoxControl()
        Me.Dev_LstMesDesde = New DevExpress.XtraEditors.ListBoxControl()
        Me.GrpHasta = New DevExpress.XtraEditors.GroupControl()
        Me.Dev_LstAñoHasta = New DevExpress.XtraEditors.ListBoxControl()
        Me.Dev_LstMesHasta = New DevExpress.XtraEditors.ListBoxControl()
        Me.IC = New AnalyzingPromotions.InicioCubo()
        CType(Me.BarManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkMostrarTodas, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemMarqueeProgressBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PopMenu, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.NuiPanel1.SuspendLayout()
        CType(Me.Dev_Tab, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Dev_Tab.SuspendLayout()
        Me.Dev_TabProducto.SuspendLayout()
        Me.Dev_TabChannels.SuspendLayout()
        CType(Me.GrpPromociones, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GrpPromociones.SuspendLayout()
        CType(Me.Dev_LstPromociones, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GrpPais, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GrpPais.SuspendLayout()
        CType(Me.Dev_LstPais, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grpSegmento, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpSegmento.SuspendLayout()
        CType(Me.Dev_LstSegmento, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grpMarca, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpMarca.SuspendLayout()
        CType(Me.Dev_LstMarca, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grpModelo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpModelo.SuspendLayout()
        CType(Me.Dev_LstModelo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grpBodytype, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpBodytype.SuspendLayout()
        CType(Me.Dev_LstBodyType, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grpFuel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpFuel.SuspendLayout()
        CType(Me.Dev_LstFuel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grpPuertas, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpPuertas.SuspendLayout()
        CType(Me.Dev_LstPuertas, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grpTraccion, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpTraccion.SuspendLayout()
        CType(Me.Dev_LstTraccion, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grpModelYear, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpModelYear.SuspendLayout()
        CType(Me.Dev_LstModelYear, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grpCo2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpCo2.SuspendLayout()
        CType(Me.Dev_LstCo2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grpCC, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpCC.SuspendLayout()
        CType(Me.Dev_LstCC, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grpCV, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpCV.SuspendLayout()
        CType(Me.Dev_LstCV, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grpCambio, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpCambio.SuspendLayout()
        CType(Me.Dev_LstCambio, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grpPlazas, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpPlazas.SuspendLayout()
        CType(Me.Dev_LstPlazas, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grpVelocidades, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpVelocidades.SuspendLayout()
        CType(Me.Dev_LstVelocidades, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grpAcabados, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpAcabados.SuspendLayout()
        CType(Me.Dev_LstAcabados, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grpVersiones, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpVersiones.SuspendLayout()
        CType(Me.Dev_LstVersion, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grpChannels, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpChannels.SuspendLayout()
        CType(Me.Dev_LstChannels, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grpTargets, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpTargets.SuspendLayout()
        CType(Me.Dev_LstTargets, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GrpDesde, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GrpDesde.SuspendLayout()
        CType(Me.Dev_LstAñoDesde, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Dev_LstMesDesde, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GrpHasta, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GrpHasta.SuspendLayout()
        CType(Me.Dev_LstAñoHasta, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Dev_LstMesHasta, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'BarManager1
        '
        Me.BarManager1.Bars.AddRange(New DevExpress.XtraBars.Bar() {Me.Bar2, Me.Bar1})
        Me.BarManager1.DockControls.Add(Me.barDockControlTop)
        Me.BarManager1.DockControls.Add(Me.barDockControlBottom)
        Me.BarManager1.DockControls.Add(Me.barDockControlLeft)
        Me.BarManager1.DockControls.Add(Me.barDockControlRight)
        Me.BarManager1.Form = Me
        Me.BarManager1.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.BarMenuConsultas, Me.btnGenerarNew, Me.BarBtnLimpiar, Me.BarChkMostrarTodas, Me.chkPounds, Me.btnAllPromos, Me.BarTxtBelow, Me.BarBelow, Me.BarButtonItem1, Me.chkBaskets, Me.btnBaskets, Me.chkExcel_PricePos, Me.btnExcel_PricePos, Me.chkExcel_PromoActiv, Me.btnExcel_PromoActiv, Me.chkPPTX_AveragePromoBenef, Me.btnPPTX_AveragePromoBenef, Me.BtnGenerar, Me.BtnFord, Me.BtnAudi, Me.btnFordBMW, Me.BtnCmt, Me.btnInfMSDSC, Me.BarCheckItem1, Me.BarUser, Me.BarVersion, Me.BarDataUntil, Me.BarSeg, Me.BarEditItem1})
        Me.BarManager1.MainMenu = Me.Bar2
        Me.BarManager1.MaxItemId = 29
        Me.BarManager1.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.chkMostrarTodas, Me.RepositoryItemMarqueeProgressBar1})
        Me.BarManager1.StatusBar = Me.Bar1
        '
        'Bar2
        '
        Me.Bar2.BarName = "Main menu"
        Me.Bar2.DockCol = 0
        Me.Bar2.DockRow = 0
        Me.Bar2.DockStyle = DevExpress.XtraBars.BarDockStyle.Top
        Me.Bar2.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.BarMenuConsultas), New DevExpress.XtraBars.LinkPersistInfo(Me.btnGenerarNew), New DevExpress.XtraBars.LinkPersistInfo(Me.BarBtnLimpiar), New DevExpress.XtraBars.LinkPersistInfo(Me.BarChkMostrarTodas), New DevExpress.XtraBars.LinkPersistInfo(Me.chkPounds), New DevExpress.XtraBars.LinkPersistInfo(Me.btnAllPromos, True), New DevExpress.XtraBars.LinkPersistInfo(Me.BarTxtBelow, True), New DevExpress.XtraBars.LinkPersistInfo(Me.BarBelow), New DevExpress.XtraBars.LinkPersistInfo(Me.BarButtonItem1, True), New DevExpress.XtraBars.LinkPersistInfo(Me.chkBaskets, True), New DevExpress.XtraBars.LinkPersistInfo(Me.btnBaskets), New DevExpress.XtraBars.LinkPersistInfo(Me.chkExcel_PricePos, True), New DevExpress.XtraBars.LinkPersistInfo(Me.btnExcel_PricePos), New DevExpress.XtraBars.LinkPersistInfo(Me.chkExcel_PromoActiv, True), New DevExpress.XtraBars.LinkPersistInfo(Me.btnExcel_PromoActiv), New DevExpress.XtraBars.LinkPersistInfo(Me.chkPPTX_AveragePromoBenef, True), New DevExpress.XtraBars.LinkPersistInfo(Me.btnPPTX_AveragePromoBenef), New DevExpress.XtraBars.LinkPersistInfo(Me.BtnGenerar), New DevExpress.XtraBars.LinkPersistInfo(Me.BtnFord), New DevExpress.XtraBars.LinkPersistInfo(Me.BtnAudi), New DevExpress.XtraBars.LinkPersistInfo(Me.btnFordBMW), New DevExpress.XtraBars.LinkPersistInfo(Me.BtnCmt), New DevExpress.XtraBars.LinkPersistInfo(Me.btnInfMSDSC), New DevExpress.XtraBars.LinkPersistInfo(Me.BarCheckItem1)})
        Me.Bar2.OptionsBar.AllowQuickCustomization = False
        Me.Bar2.OptionsBar.DrawDragBorder = False
        Me.Bar2.OptionsBar.MultiLine = True
        Me.Bar2.OptionsBar.UseWholeRow = True
        Me.Bar2.Text = "Main menu"
        '
        'Bar1
        '
        Me.Bar1.BarName = "Status bar"
        Me.Bar1.DockCol = 0
        Me.Bar1.DockRow = 0
        Me.Bar1.DockStyle = DevExpress.XtraBars.BarDockStyle.Bottom
        Me.Bar1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.BarUser), New DevExpress.XtraBars.LinkPersistInfo(Me.BarVersion, True), New DevExpress.XtraBars.LinkPersistInfo(Me.BarDataUntil, True), New DevExpress.XtraBars.LinkPersistInfo(Me.BarSeg, True), New DevExpress.XtraBars.LinkPersistInfo(Me.BarEditItem1)})
        Me.Bar1.OptionsBar.AllowQuickCustomization = False
        Me.Bar1.OptionsBar.DrawDragBorder = False
        Me.Bar1.OptionsBar.UseWholeRow = True
        Me.Bar1.Text = "Status bar"
        '
        'BarMenuConsultas
        '
        Me.BarMenuConsultas.Caption = "Queries"
        Me.BarMenuConsultas.Id = 0
        Me.BarMenuConsultas.Name = "BarMenuConsultas"
        '
        'btnGenerarNew
        '
        Me.btnGenerarNew.Caption = "Generate"
        Me.btnGenerarNew.Id = 1
        Me.btnGenerarNew.Name = "btnGenerarNew"
        '
        'BarBtnLimpiar
        '
        Me.BarBtnLimpiar.Caption = "Clear"
        Me.BarBtnLimpiar.Id = 2
        Me.BarBtnLimpiar.Name = "BarBtnLimpiar"
        '
        'BarChkMostrarTodas
        '
        Me.BarChkMostrarTodas.Caption = "Show all"
        Me.BarChkMostrarTodas.Edit = Me.chkMostrarTodas
        Me.BarChkMostrarTodas.EditValue = False
        Me.BarChkMostrarTodas.Id = 3
        Me.BarChkMostrarTodas.Name = "BarChkMostrarTodas"
        '
        'chkPounds
        '
        Me.chkPounds.Caption = "Pounds"
        Me.chkPounds.Id = 4
        Me.chkPounds.Name = "chkPounds"
        '
        'btnAllPromos
        '
        Me.btnAllPromos.Caption = "All promos"
        Me.btnAllPromos.Id = 5
        Me.btnAllPromos.Name = "btnAllPromos"
        '
        'BarTxtBelow
        '
        Me.BarTxtBelow.Caption = "Below the line:"
        Me.BarTxtBelow.Id = 6
        Me.BarTxtBelow.Name = "BarTxtBelow"
        '
        'BarBelow
        '
        Me.BarBelow.Caption = "Choose"
        Me.BarBelow.Id = 7
        Me.BarBelow.Name = "BarBelow"
        '
        'BarButtonItem1
        '
        Me.BarButtonItem1.Caption = "Ranges"
        Me.BarButtonItem1.Id = 8
        Me.BarButtonItem1.Name = "BarButtonItem1"
        '
        'chkBaskets
        '
        Me.chkBaskets.Caption = "Baskets"
        Me.chkBaskets.Id = 9
        Me.chkBaskets.Name = "chkBaskets"
        '
        'btnBaskets
        '
        Me.btnBaskets.Caption = "Choose basket"
        Me.btnBaskets.Enabled = False
        Me.btnBaskets.Id = 10
        Me.btnBaskets.Name = "btnBaskets"
        '
        'chkExcel_PricePos
        '
        Me.chkExcel_PricePos.Caption = "Price position"
        Me.chkExcel_PricePos.Id = 11
        Me.chkExcel_PricePos.Name = "chkExcel_PricePos"
        '
        'btnExcel_PricePos
        '
        Me.btnExcel_PricePos.Caption = "Price position Excel"
        Me.btnExcel_PricePos.Enabled = False
        Me.btnExcel_PricePos.Id = 12
        Me.btnExcel_PricePos.Name = "btnExcel_PricePos"
        '
        'chkExcel_PromoActiv
        '
        Me.chkExcel_PromoActiv.Caption = "Promo activity"
        Me.chkExcel_PromoActiv.Id = 13
        Me.chkExcel_PromoActiv.Name = "chkExcel_PromoActiv"
        '
        'btnExcel_PromoActiv
        '
        Me.btnExcel_PromoActiv.Caption = "Promo activity Excel"
        Me.btnExcel_PromoActiv.Enabled = False
        Me.btnExcel_PromoActiv.Id = 14
        Me.btnExcel_PromoActiv.Name = "btnExcel_PromoActiv"
        '
        'chkPPTX_AveragePromoBenef
        '
        Me.chkPPTX_AveragePromoBenef.Caption = "Avg. promo benefit"
        Me.chkPPTX_AveragePromoBenef.Id = 15
        Me.chkPPTX_AveragePromoBenef.Name = "chkPPTX_AveragePromoBenef"
        '
        'btnPPTX_AveragePromoBenef
        '
        Me.btnPPTX_AveragePromoBenef.Caption = "Avg. promo benefit PPTX"
        Me.btnPPTX_AveragePromoBenef.Enabled = False
        Me.btnPPTX_AveragePromoBenef.Id = 16
        Me.btnPPTX_AveragePromoBenef.Name = "btnPPTX_AveragePromoBenef"
        '
        'BtnGenerar
        '
        Me.BtnGenerar.Caption = "Generate"
        Me.BtnGenerar.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        Me.BtnGenerar.Id = 17
        Me.BtnGenerar.Name = "BtnGenerar"
        '
        'BtnFord
        '
        Me.BtnFord.Caption = "Ford"
        Me.BtnFord.Id = 18
        Me.BtnFord.Name = "BtnFord"
        '
        'BtnAudi
        '
        Me.BtnAudi.Caption = "Audi"
        Me.BtnAudi.Id = 19
        Me.BtnAudi.Name = "BtnAudi"
        '
        'btnFordBMW
        '
        Me.btnFordBMW.Caption = "Ford / BMW"
        Me.btnFordBMW.Id = 20
        Me.btnFordBMW.Name = "btnFordBMW"
        '
        'BtnCmt
        '
        Me.BtnCmt.Caption = "CMT"
        Me.BtnCmt.Id = 21
        Me.BtnCmt.Name = "BtnCmt"
        '
        'btnInfMSDSC
        '
        Me.btnInfMSDSC.Caption = "MSDSC report"
        Me.btnInfMSDSC.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        Me.btnInfMSDSC.Id = 22
        Me.btnInfMSDSC.Name = "btnInfMSDSC"
        '
        'BarCheckItem1
        '
        Me.BarCheckItem1.Caption = "BarCheckItem1"
        Me.BarCheckItem1.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        Me.BarCheckItem1.Id = 23
        Me.BarCheckItem1.Name = "BarCheckItem1"
        '
        'BarUser
        '
        Me.BarUser.Caption = "User:"
        Me.BarUser.Id = 24
        Me.BarUser.Name = "BarUser"
        '
        'BarVersion
        '
        Me.BarVersion.Caption = "Ver."
        Me.BarVersion.Id = 25
        Me.BarVersion.Name = "BarVersion"
        '
        'BarDataUntil
        '
        Me.BarDataUntil.Caption = "Data until:"
        Me.BarDataUntil.Id = 26
        Me.BarDataUntil.Name = "BarDataUntil"
        '
        'BarSeg
        '
        Me.BarSeg.Caption = "Query time:"
        Me.BarSeg.Id = 27
        Me.BarSeg.Name = "BarSeg"
        '
        'BarEditItem1
        '
        Me.BarEditItem1.Caption = ""
        Me.BarEditItem1.Edit = Me.RepositoryItemMarqueeProgressBar1
        Me.BarEditItem1.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        Me.BarEditItem1.Id = 28
        Me.BarEditItem1.Name = "BarEditItem1"
        '
        'chkMostrarTodas
        '
        Me.chkMostrarTodas.Name = "chkMostrarTodas"
        '
        'RepositoryItemMarqueeProgressBar1
        '
        Me.RepositoryItemMarqueeProgressBar1.Name = "RepositoryItemMarqueeProgressBar1"
        '
        'barDockControlTop
        '
        Me.barDockControlTop.CausesValidation = False
        Me.barDockControlTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.barDockControlTop.Location = New System.Drawing.Point(0, 0)
        Me.barDockControlTop.Manager = Me.BarManager1
        Me.barDockControlTop.Size = New System.Drawing.Size(1100, 50)
        '
        'barDockControlBottom
        '
        Me.barDockControlBottom.CausesValidation = False
        Me.barDockControlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.barDockControlBottom.Location = New System.Drawing.Point(0, 668)
        Me.barDockControlBottom.Manager = Me.BarManager1
        Me.barDockControlBottom.Size = New System.Drawing.Size(1100, 22)
        '
        'barDockControlLeft
        '
        Me.barDockControlLeft.CausesValidation = False
        Me.barDockControlLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.barDockControlLeft.Location = New System.Drawing.Point(0, 50)
        Me.barDockControlLeft.Manager = Me.BarManager1
        Me.barDockControlLeft.Size = New System.Drawing.Size(0, 618)
        '
        'barDockControlRight
        '
        Me.barDockControlRight.CausesValidation = False
        Me.barDockControlRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.barDockControlRight.Location = New System.Drawing.Point(1100, 50)
        Me.barDockControlRight.Manager = Me.BarManager1
        Me.barDockControlRight.Size = New System.Drawing.Size(0, 618)
        '
        'PopMenu
        '
        Me.PopMenu.Manager = Me.BarManager1
        Me.PopMenu.Name = "PopMenu"
        '
        'Img48
        '
        Me.Img48.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.Img48.ImageSize = New System.Drawing.Size(48, 48)
        Me.Img48.TransparentColor = System.Drawing.Color.Transparent
        '
        'BgW2
        '
        Me.BgW2.WorkerReportsProgress = True
        Me.BgW2.WorkerSupportsCancellation = True
        '
        'DefaultLookAndFeel1
        '
        Me.DefaultLookAndFeel1.LookAndFeel.SkinName = "DevExpress Style"
        '
        'NuiPanel1
        '
        Me.NuiPanel1.Controls.Add(Me.IC)
        Me.NuiPanel1.Controls.Add(Me.GrpHasta)
        Me.NuiPanel1.Controls.Add(Me.GrpDesde)
        Me.NuiPanel1.Controls.Add(Me.Dev_Tab)
        Me.NuiPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.NuiPanel1.Location = New System.Drawing.Point(0, 50)
        Me.NuiPanel1.Name = "NuiPanel1"
        Me.NuiPanel1.Size = New System.Drawing.Size(1100, 618)
        Me.NuiPanel1.TabIndex = 0
        '
        'Dev_Tab
        '
        Me.Dev_Tab.Controls.Add(Me.Dev_TabProducto)
        Me.Dev_Tab.Controls.Add(Me.Dev_TabChannels)
        Me.Dev_Tab.Location = New System.Drawing.Point(4, 4)
        Me.Dev_Tab.Name = "Dev_Tab"
        Me.Dev_Tab.SelectedIndex = 0
        Me.Dev_Tab.Size = New System.Drawing.Size(822, 305)
        Me.Dev_Tab.TabIndex = 0
        '
        'Dev_TabProducto
        '
        Me.Dev_TabProducto.Controls.Add(Me.grpPuertas)
        Me.Dev_TabProducto.Controls.Add(Me.grpTraccion)
        Me.Dev_TabProducto.Controls.Add(Me.grpModelYear)
        Me.Dev_TabProducto.Controls.Add(Me.grpCo2)
        Me.Dev_TabProducto.Controls.Add(Me.grpCC)
        Me.Dev_TabProducto.Controls.Add(Me.grpCV)
        Me.Dev_TabProducto.Controls.Add(Me.grpCambio)
        Me.Dev_TabProducto.Controls.Add(Me.grpPlazas)
        Me.Dev_TabProducto.Controls.Add(Me.grpVelocidades)
        Me.Dev_TabProducto.Controls.Add(Me.grpAcabados)
        Me.Dev_TabProducto.Controls.Add(Me.grpVersiones)
        Me.Dev_TabProducto.Controls.Add(Me.GrpPromociones)
        Me.Dev_TabProducto.Controls.Add(Me.GrpPais)
        Me.Dev_TabProducto.Controls.Add(Me.grpSegmento)
        Me.Dev_TabProducto.Controls.Add(Me.grpMarca)
        Me.Dev_TabProducto.Controls.Add(Me.btnMarcasFavoritas)
        Me.Dev_TabProducto.Controls.Add(Me.grpModelo)
        Me.Dev_TabProducto.Controls.Add(Me.grpBodytype)
        Me.Dev_TabProducto.Controls.Add(Me.grpFuel)
        Me.Dev_TabProducto.Name = "Dev_TabProducto"
        Me.Dev_TabProducto.Size = New System.Drawing.Size(814, 279)
        Me.Dev_TabProducto.Text = "Product"
        '
        'Dev_TabChannels
        '
        Me.Dev_TabChannels.Controls.Add(Me.grpChannels)
        Me.Dev_TabChannels.Controls.Add(Me.grpTargets)
        Me.Dev_TabChannels.Name = "Dev_TabChannels"
        Me.Dev_TabChannels.Size = New System.Drawing.Size(814, 279)
        Me.Dev_TabChannels.Text = "Channels and targets"
        '
        'GrpPromociones
        '
        Me.GrpPromociones.Controls.Add(Me.Dev_LstPromociones)
        Me.GrpPromociones.Location = New System.Drawing.Point(4, 4)
        Me.GrpPromociones.Name = "GrpPromociones"
        Me.GrpPromociones.Size = New System.Drawing.Size(120, 265)
        Me.GrpPromociones.TabIndex = 0
        Me.GrpPromociones.Text = "Promotions"
        '
        'Dev_LstPromociones
        '
        Me.Dev_LstPromociones.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Dev_LstPromociones.Location = New System.Drawing.Point(2, 20)
        Me.Dev_LstPromociones.Name = "Dev_LstPromociones"
        Me.Dev_LstPromociones.Size = New System.Drawing.Size(116, 243)
        Me.Dev_LstPromociones.TabIndex = 0
        '
        'GrpPais
        '
        Me.GrpPais.Controls.Add(Me.Dev_LstPais)
        Me.GrpPais.Location = New System.Drawing.Point(128, 4)
        Me.GrpPais.Name = "GrpPais"
        Me.GrpPais.Size = New System.Drawing.Size(70, 265)
        Me.GrpPais.TabIndex = 1
        Me.GrpPais.Text = "Country"
        '
        'Dev_LstPais
        '
        Me.Dev_LstPais.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Dev_LstPais.Location = New System.Drawing.Point(2, 20)
        Me.Dev_LstPais.Name = "Dev_LstPais"
        Me.Dev_LstPais.Size = New System.Drawing.Size(66, 243)
        Me.Dev_LstPais.TabIndex = 0
        '
        'grpSegmento
        '
        Me.grpSegmento.Controls.Add(Me.Dev_LstSegmento)
        Me.grpSegmento.Location = New System.Drawing.Point(202, 4)
        Me.grpSegmento.Name = "grpSegmento"
        Me.grpSegmento.Size = New System.Drawing.Size(95, 265)
        Me.grpSegmento.TabIndex = 2
        Me.grpSegmento.Text = "Segment"
        '
        'Dev_LstSegmento
        '
        Me.Dev_LstSegmento.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Dev_LstSegmento.Location = New System.Drawing.Point(2, 20)
        Me.Dev_LstSegmento.Name = "Dev_LstSegmento"
        Me.Dev_LstSegmento.Size = New System.Drawing.Size(91, 243)
        Me.Dev_LstSegmento.TabIndex = 0
        '
        'grpMarca
        '
        Me.grpMarca.Controls.Add(Me.Dev_LstMarca)
        Me.grpMarca.Location = New System.Drawing.Point(301, 4)
        Me.grpMarca.Name = "grpMarca"
        Me.grpMarca.Size = New System.Drawing.Size(100, 238)
        Me.grpMarca.TabIndex = 3
        Me.grpMarca.Text = "Brand"
        '
        'Dev_LstMarca
        '
        Me.Dev_LstMarca.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Dev_LstMarca.Location = New System.Drawing.Point(2, 20)
        Me.Dev_LstMarca.Name = "Dev_LstMarca"
        Me.Dev_LstMarca.Size = New System.Drawing.Size(96, 216)
        Me.Dev_LstMarca.TabIndex = 0
        '
        'btnMarcasFavoritas
        '
        Me.btnMarcasFavoritas.Location = New System.Drawing.Point(301, 245)
        Me.btnMarcasFavoritas.Name = "btnMarcasFavoritas"
        Me.btnMarcasFavoritas.Size = New System.Drawing.Size(100, 24)
        Me.btnMarcasFavoritas.TabIndex = 4
        Me.btnMarcasFavoritas.Text = "Favourites"
        '
        'grpModelo
        '
        Me.grpModelo.Controls.Add(Me.Dev_LstModelo)
        Me.grpModelo.Location = New System.Drawing.Point(405, 4)
        Me.grpModelo.Name = "grpModelo"
        Me.grpModelo.Size = New System.Drawing.Size(100, 265)
        Me.grpModelo.TabIndex = 5
        Me.grpModelo.Text = "Model"
        '
        'Dev_LstModelo
        '
        Me.Dev_LstModelo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Dev_LstModelo.Location = New System.Drawing.Point(2, 20)
        Me.Dev_LstModelo.Name = "Dev_LstModelo"
        Me.Dev_LstModelo.Size = New System.Drawing.Size(96, 243)
        Me.Dev_LstModelo.TabIndex = 0
        '
        'grpBodytype
        '
        Me.grpBodytype.Controls.Add(Me.Dev_LstBodyType)
        Me.grpBodytype.Location = New System.Drawing.Point(509, 4)
        Me.grpBodytype.Name = "grpBodytype"
        Me.grpBodytype.Size = New System.Drawing.Size(85, 265)
        Me.grpBodytype.TabIndex = 6
        Me.grpBodytype.Text = "Body type"
        '
        'Dev_LstBodyType
        '
        Me.Dev_LstBodyType.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Dev_LstBodyType.Location = New System.Drawing.Point(2, 20)
        Me.Dev_LstBodyType.Name = "Dev_LstBodyType"
        Me.Dev_LstBodyType.Size = New System.Drawing.Size(81, 243)
        Me.Dev_LstBodyType.TabIndex = 0
        '
        'grpFuel
        '
        Me.grpFuel.Controls.Add(Me.Dev_LstFuel)
        Me.grpFuel.Location = New System.Drawing.Point(598, 4)
        Me.grpFuel.Name = "grpFuel"
        Me.grpFuel.Size = New System.Drawing.Size(81, 265)
        Me.grpFuel.TabIndex = 7
        Me.grpFuel.Text = "Fuel"
        '
        'Dev_LstFuel
        '
        Me.Dev_LstFuel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Dev_LstFuel.Location = New System.Drawing.Point(2, 20)
        Me.Dev_LstFuel.Name = "Dev_LstFuel"
        Me.Dev_LstFuel.Size = New System.Drawing.Size(77, 243)
        Me.Dev_LstFuel.TabIndex = 0
        '
        'grpPuertas
        '
        Me.grpPuertas.Controls.Add(Me.Dev_LstPuertas)
        Me.grpPuertas.Location = New System.Drawing.Point(711, 4)
        Me.grpPuertas.Name = "grpPuertas"
        Me.grpPuertas.Size = New System.Drawing.Size(100, 20)
        Me.grpPuertas.TabIndex = 8
        Me.grpPuertas.Text = "Doors"
        '
        'Dev_LstPuertas
        '
        Me.Dev_LstPuertas.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Dev_LstPuertas.Location = New System.Drawing.Point(2, 20)
        Me.Dev_LstPuertas.Name = "Dev_LstPuertas"
        Me.Dev_LstPuertas.Size = New System.Drawing.Size(124, 243)
        Me.Dev_LstPuertas.TabIndex = 0
        '
        'grpTraccion
        '
        Me.grpTraccion.Controls.Add(Me.Dev_LstTraccion)
        Me.grpTraccion.Location = New System.Drawing.Point(711, 25)
        Me.grpTraccion.Name = "grpTraccion"
        Me.grpTraccion.Size = New System.Drawing.Size(100, 20)
        Me.grpTraccion.TabIndex = 9
        Me.grpTraccion.Text = "Wheel drive"
        '
        'Dev_LstTraccion
        '
        Me.Dev_LstTraccion.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Dev_LstTraccion.Location = New System.Drawing.Point(2, 20)
        Me.Dev_LstTraccion.Name = "Dev_LstTraccion"
        Me.Dev_LstTraccion.Size = New System.Drawing.Size(124, 243)
        Me.Dev_LstTraccion.TabIndex = 0
        '
        'grpModelYear
        '
        Me.grpModelYear.Controls.Add(Me.Dev_LstModelYear)
        Me.grpModelYear.Location = New System.Drawing.Point(711, 46)
        Me.grpModelYear.Name = "grpModelYear"
        Me.grpModelYear.Size = New System.Drawing.Size(100, 20)
        Me.grpModelYear.TabIndex = 10
        Me.grpModelYear.Text = "Model year"
        '
        'Dev_LstModelYear
        '
        Me.Dev_LstModelYear.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Dev_LstModelYear.Location = New System.Drawing.Point(2, 20)
        Me.Dev_LstModelYear.Name = "Dev_LstModelYear"
        Me.Dev_LstModelYear.Size = New System.Drawing.Size(124, 243)
        Me.Dev_LstModelYear.TabIndex = 0
        '
        'grpCo2
        '
        Me.grpCo2.Controls.Add(Me.Dev_LstCo2)
        Me.grpCo2.Location = New System.Drawing.Point(711, 67)
        Me.grpCo2.Name = "grpCo2"
        Me.grpCo2.Size = New System.Drawing.Size(100, 20)
        Me.grpCo2.TabIndex = 11
        Me.grpCo2.Text = "Co2"
        '
        'Dev_LstCo2
        '
        Me.Dev_LstCo2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Dev_LstCo2.Location = New System.Drawing.Point(2, 20)
        Me.Dev_LstCo2.Name = "Dev_LstCo2"
        Me.Dev_LstCo2.Size = New System.Drawing.Size(124, 243)
        Me.Dev_LstCo2.TabIndex = 0
        '
        'grpCC
        '
        Me.grpCC.Controls.Add(Me.Dev_LstCC)
        Me.grpCC.Location = New System.Drawing.Point(711, 88)
        Me.grpCC.Name = "grpCC"
        Me.grpCC.Size = New System.Drawing.Size(100, 20)
        Me.grpCC.TabIndex = 12
        Me.grpCC.Text = "CC"
        '
        'Dev_LstCC
        '
        Me.Dev_LstCC.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Dev_LstCC.Location = New System.Drawing.Point(2, 20)
        Me.Dev_LstCC.Name = "Dev_LstCC"
        Me.Dev_LstCC.Size = New System.Drawing.Size(124, 243)
        Me.Dev_LstCC.TabIndex = 0
        '
        'grpCV
        '
        Me.grpCV.Controls.Add(Me.Dev_LstCV)
        Me.grpCV.Location = New System.Drawing.Point(711, 109)
        Me.grpCV.Name = "grpCV"
        Me.grpCV.Size = New System.Drawing.Size(100, 20)
        Me.grpCV.TabIndex = 13
        Me.grpCV.Text = "CV"
        '
        'Dev_LstCV
        '
        Me.Dev_LstCV.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Dev_LstCV.Location = New System.Drawing.Point(2, 20)
        Me.Dev_LstCV.Name = "Dev_LstCV"
        Me.Dev_LstCV.Size = New System.Drawing.Size(124, 243)
        Me.Dev_LstCV.TabIndex = 0
        '
        'grpCambio
        '
        Me.grpCambio.Controls.Add(Me.Dev_LstCambio)
        Me.grpCambio.Location = New System.Drawing.Point(711, 130)
        Me.grpCambio.Name = "grpCambio"
        Me.grpCambio.Size = New System.Drawing.Size(100, 20)
        Me.grpCambio.TabIndex = 14
        Me.grpCambio.Text = "Transmission"
        '
        'Dev_LstCambio
        '
        Me.Dev_LstCambio.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Dev_LstCambio.Location = New System.Drawing.Point(2, 20)
        Me.Dev_LstCambio.Name = "Dev_LstCambio"
        Me.Dev_LstCambio.Size = New System.Drawing.Size(124, 243)
        Me.Dev_LstCambio.TabIndex = 0
        '
        'grpPlazas
        '
        Me.grpPlazas.Controls.Add(Me.Dev_LstPlazas)
        Me.grpPlazas.Location = New System.Drawing.Point(711, 151)
        Me.grpPlazas.Name = "grpPlazas"
        Me.grpPlazas.Size = New System.Drawing.Size(100, 20)
        Me.grpPlazas.TabIndex = 15
        Me.grpPlazas.Text = "Seats"
        '
        'Dev_LstPlazas
        '
        Me.Dev_LstPlazas.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Dev_LstPlazas.Location = New System.Drawing.Point(2, 20)
        Me.Dev_LstPlazas.Name = "Dev_LstPlazas"
        Me.Dev_LstPlazas.Size = New System.Drawing.Size(124, 243)
        Me.Dev_LstPlazas.TabIndex = 0
        '
        'grpVelocidades
        '
        Me.grpVelocidades.Controls.Add(Me.Dev_LstVelocidades)
        Me.grpVelocidades.Location = New System.Drawing.Point(711, 172)
        Me.grpVelocidades.Name = "grpVelocidades"
        Me.grpVelocidades.Size = New System.Drawing.Size(100, 20)
        Me.grpVelocidades.TabIndex = 16
        Me.grpVelocidades.Text = "Speeds"
        '
        'Dev_LstVelocidades
        '
        Me.Dev_LstVelocidades.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Dev_LstVelocidades.Location = New System.Drawing.Point(2, 20)
        Me.Dev_LstVelocidades.Name = "Dev_LstVelocidades"
        Me.Dev_LstVelocidades.Size = New System.Drawing.Size(124, 243)
        Me.Dev_LstVelocidades.TabIndex = 0
        '
        'grpAcabados
        '
        Me.grpAcabados.Controls.Add(Me.Dev_LstAcabados)
        Me.grpAcabados.Location = New System.Drawing.Point(711, 193)
        Me.grpAcabados.Name = "grpAcabados"
        Me.grpAcabados.Size = New System.Drawing.Size(100, 20)
        Me.grpAcabados.TabIndex = 17
        Me.grpAcabados.Text = "Trim"
        '
        'Dev_LstAcabados
        '
        Me.Dev_LstAcabados.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Dev_LstAcabados.Location = New System.Drawing.Point(2, 20)
        Me.Dev_LstAcabados.Name = "Dev_LstAcabados"
        Me.Dev_LstAcabados.Size = New System.Drawing.Size(124, 243)
        Me.Dev_LstAcabados.TabIndex = 0
        '
        'grpVersiones
        '
        Me.grpVersiones.Controls.Add(Me.Dev_LstVersion)
        Me.grpVersiones.Location = New System.Drawing.Point(711, 214)
        Me.grpVersiones.Name = "grpVersiones"
        Me.grpVersiones.Size = New System.Drawing.Size(100, 20)
        Me.grpVersiones.TabIndex = 18
        Me.grpVersiones.Text = "Version"
        '
        'Dev_LstVersion
        '
        Me.Dev_LstVersion.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Dev_LstVersion.Location = New System.Drawing.Point(2, 20)
        Me.Dev_LstVersion.Name = "Dev_LstVersion"
        Me.Dev_LstVersion.Size = New System.Drawing.Size(124, 243)
        Me.Dev_LstVersion.TabIndex = 0
        '
        'grpChannels
        '
        Me.grpChannels.Controls.Add(Me.Dev_LstChannels)
        Me.grpChannels.Location = New System.Drawing.Point(4, 4)
        Me.grpChannels.Name = "grpChannels"
        Me.grpChannels.Size = New System.Drawing.Size(200, 265)
        Me.grpChannels.TabIndex = 19
        Me.grpChannels.Text = "Channels"
        '
        'Dev_LstChannels
        '
        Me.Dev_LstChannels.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Dev_LstChannels.Location = New System.Drawing.Point(2, 20)
        Me.Dev_LstChannels.Name = "Dev_LstChannels"
        Me.Dev_LstChannels.Size = New System.Drawing.Size(196, 243)
        Me.Dev_LstChannels.TabIndex = 0
        '
        'grpTargets
        '
        Me.grpTargets.Controls.Add(Me.Dev_LstTargets)
        Me.grpTargets.Location = New System.Drawing.Point(208, 4)
        Me.grpTargets.Name = "grpTargets"
        Me.grpTargets.Size = New System.Drawing.Size(250, 265)
        Me.grpTargets.TabIndex = 20
        Me.grpTargets.Text = "Targets"
        '
        'Dev_LstTargets
        '
        Me.Dev_LstTargets.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Dev_LstTargets.Location = New System.Drawing.Point(2, 20)
        Me.Dev_LstTargets.Name = "Dev_LstTargets"
        Me.Dev_LstTargets.Size = New System.Drawing.Size(246, 243)
        Me.Dev_LstTargets.TabIndex = 0
        '
        'GrpDesde
        '
        Me.GrpDesde.Controls.Add(Me.Dev_LstMesDesde)
        Me.GrpDesde.Controls.Add(Me.Dev_LstAñoDesde)
        Me.GrpDesde.Location = New System.Drawing.Point(830, 4)
        Me.GrpDesde.Name = "GrpDesde"
        Me.GrpDesde.Size = New System.Drawing.Size(130, 305)
        Me.GrpDesde.TabIndex = 1
        Me.GrpDesde.Text = "From"
        '
        'Dev_LstAñoDesde
        '
        Me.Dev_LstAñoDesde.Dock = System.Windows.Forms.DockStyle.Top
        Me.Dev_LstAñoDesde.Location = New System.Drawing.Point(2, 20)
        Me.Dev_LstAñoDesde.Name = "Dev_LstAñoDesde"
        Me.Dev_LstAñoDesde.Size = New System.Drawing.Size(126, 80)
        Me.Dev_LstAñoDesde.TabIndex = 0
        '
        'Dev_LstMesDesde
        '
        Me.Dev_LstMesDesde.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Dev_LstMesDesde.Location = New System.Drawing.Point(2, 100)
        Me.Dev_LstMesDesde.Name = "Dev_LstMesDesde"
        Me.Dev_LstMesDesde.Size = New System.Drawing.Size(126, 203)
        Me.Dev_LstMesDesde.TabIndex = 1
        '
        'GrpHasta
        '
        Me.GrpHasta.Controls.Add(Me.Dev_LstMesHasta)
        Me.GrpHasta.Controls.Add(Me.Dev_LstAñoHasta)
        Me.GrpHasta.Location = New System.Drawing.Point(964, 4)
        Me.GrpHasta.Name = "GrpHasta"
        Me.GrpHasta.Size = New System.Drawing.Size(130, 305)
        Me.GrpHasta.TabIndex = 2
        Me.GrpHasta.Text = "To"
        '
        'Dev_LstAñoHasta
        '
        Me.Dev_LstAñoHasta.Dock = System.Windows.Forms.DockStyle.Top
        Me.Dev_LstAñoHasta.Location = New System.Drawing.Point(2, 20)
        Me.Dev_LstAñoHasta.Name = "Dev_LstAñoHasta"
        Me.Dev_LstAñoHasta.Size = New System.Drawing.Size(126, 80)
        Me.Dev_LstAñoHasta.TabIndex = 0
        '
        'Dev_LstMesHasta
        '
        Me.Dev_LstMesHasta.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Dev_LstMesHasta.Location = New System.Drawing.Point(2, 100)
        Me.Dev_LstMesHasta.Name = "Dev_LstMesHasta"
        Me.Dev_LstMesHasta.Size = New System.Drawing.Size(126, 203)
        Me.Dev_LstMesHasta.TabIndex = 1
        '
        'IC
        '
        Me.IC.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.IC.Location = New System.Drawing.Point(4, 313)
        Me.IC.Name = "IC"
        Me.IC.Size = New System.Drawing.Size(1090, 301)
        Me.IC.TabIndex = 3
        '
        'frmSeleccion
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(1100, 690)
        Me.Controls.Add(Me.NuiPanel1)
        Me.Controls.Add(Me.barDockControlLeft)
        Me.Controls.Add(Me.barDockControlRight)
        Me.Controls.Add(Me.barDockControlBottom)
        Me.Controls.Add(Me.barDockControlTop)
        Me.MinimumSize = New System.Drawing.Size(1116, 600)
        Me.Name = "frmSeleccion"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Analyzing Promotions"
        CType(Me.BarManager1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkMostrarTodas, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemMarqueeProgressBar1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PopMenu, System.ComponentModel.ISupportInitialize).EndInit()
        Me.NuiPanel1.ResumeLayout(False)
        CType(Me.Dev_Tab, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Dev_Tab.ResumeLayout(False)
        Me.Dev_TabProducto.ResumeLayout(False)
        Me.Dev_TabChannels.ResumeLayout(False)
        CType(Me.GrpPromociones, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GrpPromociones.ResumeLayout(False)
        CType(Me.Dev_LstPromociones, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GrpPais, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GrpPais.ResumeLayout(False)
        CType(Me.Dev_LstPais, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grpSegmento, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpSegmento.ResumeLayout(False)
        CType(Me.Dev_LstSegmento, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grpMarca, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpMarca.ResumeLayout(False)
        CType(Me.Dev_LstMarca, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grpModelo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpModelo.ResumeLayout(False)
        CType(Me.Dev_LstModelo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grpBodytype, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpBodytype.ResumeLayout(False)
        CType(Me.Dev_LstBodyType, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grpFuel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpFuel.ResumeLayout(False)
        CType(Me.Dev_LstFuel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grpPuertas, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpPuertas.ResumeLayout(False)
        CType(Me.Dev_LstPuertas, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grpTraccion, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpTraccion.ResumeLayout(False)
        CType(Me.Dev_LstTraccion, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grpModelYear, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpModelYear.ResumeLayout(False)
        CType(Me.Dev_LstModelYear, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grpCo2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpCo2.ResumeLayout(False)
        CType(Me.Dev_LstCo2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grpCC, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpCC.ResumeLayout(False)
        CType(Me.Dev_LstCC, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grpCV, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpCV.ResumeLayout(False)
        CType(Me.Dev_LstCV, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grpCambio, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpCambio.ResumeLayout(False)
        CType(Me.Dev_LstCambio, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grpPlazas, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpPlazas.ResumeLayout(False)
        CType(Me.Dev_LstPlazas, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grpVelocidades, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpVelocidades.ResumeLayout(False)
        CType(Me.Dev_LstVelocidades, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grpAcabados, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpAcabados.ResumeLayout(False)
        CType(Me.Dev_LstAcabados, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grpVersiones, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpVersiones.ResumeLayout(False)
        CType(Me.Dev_LstVersion, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grpChannels, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpChannels.ResumeLayout(False)
        CType(Me.Dev_LstChannels, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grpTargets, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpTargets.ResumeLayout(False)
        CType(Me.Dev_LstTargets, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GrpDesde, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GrpDesde.ResumeLayout(False)
        CType(Me.Dev_LstAñoDesde, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Dev_LstMesDesde, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GrpHasta, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GrpHasta.ResumeLayout(False)
        CType(Me.Dev_LstAñoHasta, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Dev_LstMesHasta, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub


    Friend WithEvents BarManager1 As DevExpress.XtraBars.BarManager
    Friend WithEvents Bar2 As DevExpress.XtraBars.Bar
    Friend WithEvents barDockControlTop As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlBottom As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlLeft As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlRight As DevExpress.XtraBars.BarDockControl
    Friend WithEvents BtnGenerar As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents Img48 As System.Windows.Forms.ImageList
    Friend WithEvents GrpHasta As DevExpress.XtraEditors.GroupControl
    Friend WithEvents Dev_LstMesHasta As DevExpress.XtraEditors.ListBoxControl
    Friend WithEvents Dev_LstAñoHasta As DevExpress.XtraEditors.ListBoxControl
    Friend WithEvents GrpDesde As DevExpress.XtraEditors.GroupControl
    Friend WithEvents Dev_LstMesDesde As DevExpress.XtraEditors.ListBoxControl
    Friend WithEvents Dev_LstAñoDesde As DevExpress.XtraEditors.ListBoxControl
    Friend WithEvents GrpPromociones As DevExpress.XtraEditors.GroupControl
    Friend WithEvents Dev_LstPromociones As DevExpress.XtraEditors.ListBoxControl
    Friend WithEvents GrpPais As DevExpress.XtraEditors.GroupControl
    Friend WithEvents Dev_LstPais As DevExpress.XtraEditors.ListBoxControl
    Friend WithEvents BarEditItem1 As DevExpress.XtraBars.BarEditItem
    Friend WithEvents BgW As System.ComponentModel.BackgroundWorker
    Friend WithEvents BtnFord As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnAudi As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarTxtBelow As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarBelow As DevExpress.XtraBars.BarSubItem
    Friend WithEvents BtnCmt As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btnFordBMW As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents grpCV As DevExpress.XtraEditors.GroupControl
    Friend WithEvents Dev_LstCV As DevExpress.XtraEditors.ListBoxControl
    Friend WithEvents grpTraccion As DevExpress.XtraEditors.GroupControl
    Friend WithEvents Dev_LstTraccion As DevExpress.XtraEditors.ListBoxControl
    Friend WithEvents grpCo2 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents Dev_LstCo2 As DevExpress.XtraEditors.ListBoxControl
    Friend WithEvents grpFuel As DevExpress.XtraEditors.GroupControl
    Friend WithEvents Dev_LstFuel As DevExpress.XtraEditors.ListBoxControl
    Friend WithEvents grpPlazas As DevExpress.XtraEditors.GroupControl
    Friend WithEvents Dev_LstPlazas As DevExpress.XtraEditors.ListBoxControl
    Friend WithEvents grpBodytype As DevExpress.XtraEditors.GroupControl
    Friend WithEvents Dev_LstBodyType As DevExpress.XtraEditors.ListBoxControl
    Friend WithEvents grpModelYear As DevExpress.XtraEditors.GroupControl
    Friend WithEvents Dev_LstModelYear As DevExpress.XtraEditors.ListBoxControl
    Friend WithEvents grpModelo As DevExpress.XtraEditors.GroupControl
    Friend WithEvents Dev_LstModelo As DevExpress.XtraEditors.ListBoxControl
    Friend WithEvents grpMarca As DevExpress.XtraEditors.GroupControl
End Class
