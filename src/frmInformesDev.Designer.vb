<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmInformesDev
    Inherits DevExpress.XtraEditors.XtraForm

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    Public Sub New()
        InitializeComponent()
        ' Percentage fields shown as progress bars (MostrarOcultarPercentBar adds to it).
        FlPorcentaje = New List(Of DevExpress.XtraPivotGrid.PivotGridField)
        ' The handlers that the form's code declares without a Handles clause.
        AddHandler Me.Load, AddressOf frmInformesDev_Load
        AddHandler Me.FormClosed, AddressOf frmInformesDev_FormClosed
        AddHandler Me.FormClosing, AddressOf frmInformes2_FormClosing
        AddHandler Me.Activated, AddressOf frmInformes2_GotFocus
        AddHandler Me.SizeChanged, AddressOf frmInformesDev_SizeChanged
        AddHandler chkNombreColumnas.CheckedChanged, AddressOf chkNombreColumnas_CheckedChanged
        AddHandler chkExportInformacionCubo.CheckedChanged, AddressOf chkExportInformacionCubo_CheckedChanged
        AddHandler chkLeyend.CheckedChanged, AddressOf chkLeyend_CheckedChanged
    End Sub

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ContextMenu1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ImageMedidaCubo = New System.Windows.Forms.ImageList(Me.components)
        Me.BarManager1 = New DevExpress.XtraBars.BarManager(Me.components)
        Me.Bar2 = New DevExpress.XtraBars.Bar()
        Me.barDockControlTop = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlBottom = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlLeft = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlRight = New DevExpress.XtraBars.BarDockControl()
        Me.BtnAbrir = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnSave = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnPrint = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnRotate = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnCollapse = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnExpand = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnOrdenarAbajo = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnOrdenDer = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnQuitarOrden = New DevExpress.XtraBars.BarButtonItem()
        Me.btnTotals = New DevExpress.XtraBars.BarButtonItem()
        Me.btnMostrarPercentBar = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnExcel = New DevExpress.XtraBars.BarSubItem()
        Me.BtnExportXlsx = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnExportXls = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnExportXlsxSinFormato = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnExportXlsSinFormato = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnExportXlsxMultiple = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnExportXlsMultiple = New DevExpress.XtraBars.BarButtonItem()
        Me.btnOtherFormats = New DevExpress.XtraBars.BarSubItem()
        Me.BtnExportCsv = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnExportTxt = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnExportHtml = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnExportMht = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnExportRtf = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnExportPdf = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnExportDoc = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnExportImagen = New DevExpress.XtraBars.BarButtonItem()
        Me.BarStaticItem1 = New DevExpress.XtraBars.BarStaticItem()
        Me.BarStaticItem2 = New DevExpress.XtraBars.BarStaticItem()
        Me.chkNativeMode = New DevExpress.XtraBars.BarCheckItem()
        Me.chkNombreColumnas = New DevExpress.XtraBars.BarCheckItem()
        Me.chkExportInformacionCubo = New DevExpress.XtraBars.BarCheckItem()
        Me.BtnEmail = New DevExpress.XtraBars.BarSubItem()
        Me.BtnEmailCube = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnEmailExcel = New DevExpress.XtraBars.BarButtonItem()
        Me.btnCorreo = New DevExpress.XtraBars.BarSubItem()
        Me.BarButtonItem1 = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItem2 = New DevExpress.XtraBars.BarButtonItem()
        Me.BarSubItem1 = New DevExpress.XtraBars.BarSubItem()
        Me.BtnFilters = New DevExpress.XtraBars.BarButtonItem()
        Me.BarBtnTopNvalues = New DevExpress.XtraBars.BarButtonItem()
        Me.BarBtnListaCampos = New DevExpress.XtraBars.BarButtonItem()
        Me.btnPiePagina = New DevExpress.XtraBars.BarButtonItem()
        Me.ChkGraphics = New DevExpress.XtraBars.BarCheckItem()
        Me.BtnGraphics = New DevExpress.XtraBars.BarSubItem()
        Me.BtnLines = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnBars = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnPies = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnBubbles = New DevExpress.XtraBars.BarSubItem()
        Me.BtnRadio = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnArea = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnVolume = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnTheme = New DevExpress.XtraBars.BarSubItem()
        Me.ThDevStyle = New DevExpress.XtraBars.BarButtonItem()
        Me.ThCaramel = New DevExpress.XtraBars.BarButtonItem()
        Me.ThOffice2013 = New DevExpress.XtraBars.BarButtonItem()
        Me.Lilian = New DevExpress.XtraBars.BarButtonItem()
        Me.ThDevStyleDark = New DevExpress.XtraBars.BarButtonItem()
        Me.ThiMaginary = New DevExpress.XtraBars.BarButtonItem()
        Me.ThBlack = New DevExpress.XtraBars.BarButtonItem()
        Me.ThBlue = New DevExpress.XtraBars.BarButtonItem()
        Me.FaTabStripItem1 = New FarsiLibrary.Win.FATabStripItem()
        CType(Me.BarManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        ' The split container with the report tabs and the chart group (frmInformesDev.Controles.Designer.vb).
        CrearControlesInforme()
        '
        'ImageMedidaCubo
        '
        Me.ImageMedidaCubo.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageMedidaCubo.ImageSize = New System.Drawing.Size(16, 16)
        '
        'ContextMenu1
        '
        Me.ContextMenu1.Name = "ContextMenu1"
        '
        'BarManager1
        '
        Me.BarManager1.Bars.AddRange(New DevExpress.XtraBars.Bar() {Me.Bar2})
        Me.BarManager1.DockControls.Add(Me.barDockControlTop)
        Me.BarManager1.DockControls.Add(Me.barDockControlBottom)
        Me.BarManager1.DockControls.Add(Me.barDockControlLeft)
        Me.BarManager1.DockControls.Add(Me.barDockControlRight)
        Me.BarManager1.Form = Me
        Me.BarManager1.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.BtnAbrir, Me.BtnSave, Me.BtnPrint, Me.BtnRotate, Me.BtnCollapse,
            Me.BtnExpand, Me.BtnOrdenarAbajo, Me.BtnOrdenDer, Me.BtnQuitarOrden, Me.btnTotals, Me.btnMostrarPercentBar, Me.BtnExcel,
            Me.BtnExportXlsx, Me.BtnExportXls, Me.BtnExportXlsxSinFormato, Me.BtnExportXlsSinFormato, Me.BtnExportXlsxMultiple,
            Me.BtnExportXlsMultiple, Me.btnOtherFormats, Me.BtnExportCsv, Me.BtnExportTxt, Me.BtnExportHtml, Me.BtnExportMht,
            Me.BtnExportRtf, Me.BtnExportPdf, Me.BtnExportDoc, Me.BtnExportImagen, Me.BarStaticItem1, Me.BarStaticItem2,
            Me.chkNativeMode, Me.chkNombreColumnas, Me.chkExportInformacionCubo, Me.BtnEmail, Me.BtnEmailCube, Me.BtnEmailExcel,
            Me.btnCorreo, Me.BarButtonItem1, Me.BarButtonItem2, Me.BarSubItem1, Me.BtnFilters, Me.BarBtnTopNvalues,
            Me.BarBtnListaCampos, Me.btnPiePagina, Me.ChkGraphics, Me.BtnGraphics, Me.BtnLines, Me.BtnBars, Me.BtnPies,
            Me.BtnBubbles, Me.BtnRadio, Me.BtnArea, Me.BtnVolume, Me.BtnTheme, Me.ThDevStyle, Me.ThCaramel, Me.ThOffice2013,
            Me.Lilian, Me.ThDevStyleDark, Me.ThiMaginary, Me.ThBlack, Me.ThBlue})
        Me.BarManager1.MainMenu = Me.Bar2
        Me.BarManager1.MaxItemId = 61
        '
        'Bar2
        '
        Me.Bar2.BarName = "Main menu"
        Me.Bar2.DockCol = 0
        Me.Bar2.DockRow = 0
        Me.Bar2.DockStyle = DevExpress.XtraBars.BarDockStyle.Top
        Me.Bar2.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {
            New DevExpress.XtraBars.LinkPersistInfo(Me.BtnAbrir), New DevExpress.XtraBars.LinkPersistInfo(Me.BtnSave),
            New DevExpress.XtraBars.LinkPersistInfo(Me.BtnPrint), New DevExpress.XtraBars.LinkPersistInfo(Me.BtnExcel, True),
            New DevExpress.XtraBars.LinkPersistInfo(Me.BtnEmail), New DevExpress.XtraBars.LinkPersistInfo(Me.btnCorreo),
            New DevExpress.XtraBars.LinkPersistInfo(Me.BtnRotate, True), New DevExpress.XtraBars.LinkPersistInfo(Me.BtnCollapse),
            New DevExpress.XtraBars.LinkPersistInfo(Me.BtnExpand), New DevExpress.XtraBars.LinkPersistInfo(Me.BtnOrdenarAbajo, True),
            New DevExpress.XtraBars.LinkPersistInfo(Me.BtnOrdenDer), New DevExpress.XtraBars.LinkPersistInfo(Me.BtnQuitarOrden),
            New DevExpress.XtraBars.LinkPersistInfo(Me.btnTotals, True), New DevExpress.XtraBars.LinkPersistInfo(Me.btnMostrarPercentBar),
            New DevExpress.XtraBars.LinkPersistInfo(Me.BarSubItem1, True), New DevExpress.XtraBars.LinkPersistInfo(Me.ChkGraphics, True),
            New DevExpress.XtraBars.LinkPersistInfo(Me.BtnGraphics), New DevExpress.XtraBars.LinkPersistInfo(Me.BtnTheme, True)})
        Me.Bar2.OptionsBar.AllowQuickCustomization = False
        Me.Bar2.OptionsBar.DrawDragBorder = False
        Me.Bar2.OptionsBar.MultiLine = True
        Me.Bar2.OptionsBar.UseWholeRow = True
        Me.Bar2.Text = "Main menu"
        '
        'Bar items: open, save, print and the pivot operations
        '
        Me.BtnAbrir.Caption = "Open"
        Me.BtnAbrir.Id = 0
        Me.BtnAbrir.Name = "BtnAbrir"
        Me.BtnSave.Caption = "Save"
        Me.BtnSave.Id = 1
        Me.BtnSave.Name = "BtnSave"
        Me.BtnPrint.Caption = "Print"
        Me.BtnPrint.Id = 2
        Me.BtnPrint.Name = "BtnPrint"
        Me.BtnRotate.Caption = "Rotate"
        Me.BtnRotate.Id = 3
        Me.BtnRotate.Name = "BtnRotate"
        Me.BtnCollapse.Caption = "Collapse"
        Me.BtnCollapse.Id = 4
        Me.BtnCollapse.Name = "BtnCollapse"
        Me.BtnExpand.Caption = "Expand"
        Me.BtnExpand.Id = 5
        Me.BtnExpand.Name = "BtnExpand"
        Me.BtnOrdenarAbajo.Caption = "Sort rows"
        Me.BtnOrdenarAbajo.Id = 6
        Me.BtnOrdenarAbajo.Name = "BtnOrdenarAbajo"
        Me.BtnOrdenDer.Caption = "Sort columns"
        Me.BtnOrdenDer.Id = 7
        Me.BtnOrdenDer.Name = "BtnOrdenDer"
        Me.BtnQuitarOrden.Caption = "Remove sort"
        Me.BtnQuitarOrden.Id = 8
        Me.BtnQuitarOrden.Name = "BtnQuitarOrden"
        Me.btnTotals.Caption = "Totals"
        Me.btnTotals.Id = 9
        Me.btnTotals.Name = "btnTotals"
        Me.btnMostrarPercentBar.Caption = "Percent bars"
        Me.btnMostrarPercentBar.Id = 10
        Me.btnMostrarPercentBar.Name = "btnMostrarPercentBar"
        '
        'BtnExcel: the export sub-menu
        '
        Me.BtnExcel.Caption = "Export"
        Me.BtnExcel.Id = 11
        Me.BtnExcel.Name = "BtnExcel"
        Me.BtnExcel.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {
            New DevExpress.XtraBars.LinkPersistInfo(Me.BtnExportXlsx), New DevExpress.XtraBars.LinkPersistInfo(Me.BtnExportXls),
            New DevExpress.XtraBars.LinkPersistInfo(Me.BtnExportXlsxSinFormato, True), New DevExpress.XtraBars.LinkPersistInfo(Me.BtnExportXlsSinFormato),
            New DevExpress.XtraBars.LinkPersistInfo(Me.BtnExportXlsxMultiple, True), New DevExpress.XtraBars.LinkPersistInfo(Me.BtnExportXlsMultiple),
            New DevExpress.XtraBars.LinkPersistInfo(Me.btnOtherFormats, True), New DevExpress.XtraBars.LinkPersistInfo(Me.BarStaticItem1, True),
            New DevExpress.XtraBars.LinkPersistInfo(Me.chkNativeMode), New DevExpress.XtraBars.LinkPersistInfo(Me.chkNombreColumnas),
            New DevExpress.XtraBars.LinkPersistInfo(Me.chkExportInformacionCubo)})
        Me.BtnExportXlsx.Caption = "Xlsx"
        Me.BtnExportXlsx.Id = 12
        Me.BtnExportXlsx.Name = "BtnExportXlsx"
        Me.BtnExportXls.Caption = "Xls"
        Me.BtnExportXls.Id = 13
        Me.BtnExportXls.Name = "BtnExportXls"
        Me.BtnExportXlsxSinFormato.Caption = "Xlsx unformatted"
        Me.BtnExportXlsxSinFormato.Id = 14
        Me.BtnExportXlsxSinFormato.Name = "BtnExportXlsxSinFormato"
        Me.BtnExportXlsSinFormato.Caption = "Xls unformatted"
        Me.BtnExportXlsSinFormato.Id = 15
        Me.BtnExportXlsSinFormato.Name = "BtnExportXlsSinFormato"
        Me.BtnExportXlsxMultiple.Caption = "Xlsx, one sheet per filter value"
        Me.BtnExportXlsxMultiple.Id = 16
        Me.BtnExportXlsxMultiple.Name = "BtnExportXlsxMultiple"
        Me.BtnExportXlsMultiple.Caption = "Xls, one sheet per filter value"
        Me.BtnExportXlsMultiple.Id = 17
        Me.BtnExportXlsMultiple.Name = "BtnExportXlsMultiple"
        Me.btnOtherFormats.Caption = "Other formats"
        Me.btnOtherFormats.Id = 18
        Me.btnOtherFormats.Name = "btnOtherFormats"
        Me.btnOtherFormats.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {
            New DevExpress.XtraBars.LinkPersistInfo(Me.BtnExportCsv), New DevExpress.XtraBars.LinkPersistInfo(Me.BtnExportTxt),
            New DevExpress.XtraBars.LinkPersistInfo(Me.BtnExportHtml), New DevExpress.XtraBars.LinkPersistInfo(Me.BtnExportMht),
            New DevExpress.XtraBars.LinkPersistInfo(Me.BtnExportRtf), New DevExpress.XtraBars.LinkPersistInfo(Me.BtnExportPdf)})
        Me.BtnExportCsv.Caption = "Csv"
        Me.BtnExportCsv.Id = 19
        Me.BtnExportCsv.Name = "BtnExportCsv"
        Me.BtnExportTxt.Caption = "Txt"
        Me.BtnExportTxt.Id = 20
        Me.BtnExportTxt.Name = "BtnExportTxt"
        Me.BtnExportHtml.Caption = "Html"
        Me.BtnExportHtml.Id = 21
        Me.BtnExportHtml.Name = "BtnExportHtml"
        Me.BtnExportMht.Caption = "Mht"
        Me.BtnExportMht.Id = 22
        Me.BtnExportMht.Name = "BtnExportMht"
        Me.BtnExportRtf.Caption = "Rtf"
        Me.BtnExportRtf.Id = 23
        Me.BtnExportRtf.Name = "BtnExportRtf"
        Me.BtnExportPdf.Caption = "Pdf"
        Me.BtnExportPdf.Id = 24
        Me.BtnExportPdf.Name = "BtnExportPdf"
        ' Doc and image exports have no handler in the code: the items exist but are not shown.
        Me.BtnExportDoc.Caption = "Doc"
        Me.BtnExportDoc.Id = 25
        Me.BtnExportDoc.Name = "BtnExportDoc"
        Me.BtnExportDoc.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        Me.BtnExportImagen.Caption = "Image"
        Me.BtnExportImagen.Id = 26
        Me.BtnExportImagen.Name = "BtnExportImagen"
        Me.BtnExportImagen.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        Me.BarStaticItem1.Caption = "Export options"
        Me.BarStaticItem1.Id = 27
        Me.BarStaticItem1.Name = "BarStaticItem1"
        Me.BarStaticItem2.Caption = ""
        Me.BarStaticItem2.Id = 28
        Me.BarStaticItem2.Name = "BarStaticItem2"
        Me.chkNativeMode.Caption = "Native mode (plain data)"
        Me.chkNativeMode.Id = 29
        Me.chkNativeMode.Name = "chkNativeMode"
        Me.chkNombreColumnas.Caption = "Export column names"
        Me.chkNombreColumnas.Id = 30
        Me.chkNombreColumnas.Name = "chkNombreColumnas"
        Me.chkExportInformacionCubo.Caption = "Export cube information"
        Me.chkExportInformacionCubo.Id = 31
        Me.chkExportInformacionCubo.Name = "chkExportInformacionCubo"
        '
        'BtnEmail and btnCorreo: the e-mail sub-menus
        '
        Me.BtnEmail.Caption = "E-mail"
        Me.BtnEmail.Id = 32
        Me.BtnEmail.Name = "BtnEmail"
        Me.BtnEmail.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {
            New DevExpress.XtraBars.LinkPersistInfo(Me.BtnEmailCube), New DevExpress.XtraBars.LinkPersistInfo(Me.BtnEmailExcel)})
        Me.BtnEmailCube.Caption = "Cube"
        Me.BtnEmailCube.Id = 33
        Me.BtnEmailCube.Name = "BtnEmailCube"
        Me.BtnEmailExcel.Caption = "Excel"
        Me.BtnEmailExcel.Id = 34
        Me.BtnEmailExcel.Name = "BtnEmailExcel"
        Me.btnCorreo.Caption = "Mail client"
        Me.btnCorreo.Id = 35
        Me.btnCorreo.Name = "btnCorreo"
        Me.btnCorreo.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {
            New DevExpress.XtraBars.LinkPersistInfo(Me.BarButtonItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.BarButtonItem2)})
        Me.BarButtonItem1.Caption = "Excel"
        Me.BarButtonItem1.Id = 36
        Me.BarButtonItem1.Name = "BarButtonItem1"
        Me.BarButtonItem2.Caption = "Cube"
        Me.BarButtonItem2.Id = 37
        Me.BarButtonItem2.Name = "BarButtonItem2"
        '
        'BarSubItem1: filters, top N, field list and cube information
        '
        Me.BarSubItem1.Caption = "Cube"
        Me.BarSubItem1.Id = 38
        Me.BarSubItem1.Name = "BarSubItem1"
        Me.BarSubItem1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {
            New DevExpress.XtraBars.LinkPersistInfo(Me.BtnFilters), New DevExpress.XtraBars.LinkPersistInfo(Me.BarBtnTopNvalues),
            New DevExpress.XtraBars.LinkPersistInfo(Me.BarBtnListaCampos), New DevExpress.XtraBars.LinkPersistInfo(Me.btnPiePagina, True)})
        Me.BtnFilters.Caption = "Clear filters"
        Me.BtnFilters.Id = 39
        Me.BtnFilters.Name = "BtnFilters"
        Me.BarBtnTopNvalues.Caption = "Top N values"
        Me.BarBtnTopNvalues.Id = 40
        Me.BarBtnTopNvalues.Name = "BarBtnTopNvalues"
        Me.BarBtnListaCampos.Caption = "Field list"
        Me.BarBtnListaCampos.Id = 41
        Me.BarBtnListaCampos.Name = "BarBtnListaCampos"
        Me.btnPiePagina.Caption = "Cube information"
        Me.btnPiePagina.Id = 42
        Me.btnPiePagina.Name = "btnPiePagina"
        '
        'ChkGraphics and BtnGraphics: the chart under the grid and the ChartFX charts
        '
        Me.ChkGraphics.Caption = "Chart"
        Me.ChkGraphics.Id = 43
        Me.ChkGraphics.Name = "ChkGraphics"
        Me.BtnGraphics.Caption = "Charts"
        Me.BtnGraphics.Id = 44
        Me.BtnGraphics.Name = "BtnGraphics"
        Me.BtnGraphics.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {
            New DevExpress.XtraBars.LinkPersistInfo(Me.BtnLines), New DevExpress.XtraBars.LinkPersistInfo(Me.BtnBars),
            New DevExpress.XtraBars.LinkPersistInfo(Me.BtnPies), New DevExpress.XtraBars.LinkPersistInfo(Me.BtnBubbles, True)})
        ' CmenuClick tells the charts apart by these captions.
        Me.BtnLines.Caption = "Lines"
        Me.BtnLines.Id = 45
        Me.BtnLines.Name = "BtnLines"
        Me.BtnBars.Caption = "Bars"
        Me.BtnBars.Id = 46
        Me.BtnBars.Name = "BtnBars"
        Me.BtnPies.Caption = "Pies"
        Me.BtnPies.Id = 47
        Me.BtnPies.Name = "BtnPies"
        Me.BtnBubbles.Caption = "Bubbles"
        Me.BtnBubbles.Id = 48
        Me.BtnBubbles.Name = "BtnBubbles"
        Me.BtnBubbles.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {
            New DevExpress.XtraBars.LinkPersistInfo(Me.BtnRadio), New DevExpress.XtraBars.LinkPersistInfo(Me.BtnArea),
            New DevExpress.XtraBars.LinkPersistInfo(Me.BtnVolume)})
        Me.BtnRadio.Caption = "By radio difference."
        Me.BtnRadio.Id = 49
        Me.BtnRadio.Name = "BtnRadio"
        Me.BtnArea.Caption = "By area difference."
        Me.BtnArea.Id = 50
        Me.BtnArea.Name = "BtnArea"
        Me.BtnVolume.Caption = "By volume difference."
        Me.BtnVolume.Id = 51
        Me.BtnVolume.Name = "BtnVolume"
        '
        'BtnTheme: the themes sub-menu
        '
        Me.BtnTheme.Caption = "Themes"
        Me.BtnTheme.Id = 52
        Me.BtnTheme.Name = "BtnTheme"
        Me.BtnTheme.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {
            New DevExpress.XtraBars.LinkPersistInfo(Me.ThDevStyle), New DevExpress.XtraBars.LinkPersistInfo(Me.ThDevStyleDark),
            New DevExpress.XtraBars.LinkPersistInfo(Me.ThCaramel), New DevExpress.XtraBars.LinkPersistInfo(Me.ThOffice2013),
            New DevExpress.XtraBars.LinkPersistInfo(Me.Lilian), New DevExpress.XtraBars.LinkPersistInfo(Me.ThiMaginary),
            New DevExpress.XtraBars.LinkPersistInfo(Me.ThBlack), New DevExpress.XtraBars.LinkPersistInfo(Me.ThBlue)})
        Me.ThDevStyle.Caption = "DevExpress Style"
        Me.ThDevStyle.Id = 53
        Me.ThDevStyle.Name = "ThDevStyle"
        Me.ThCaramel.Caption = "Caramel"
        Me.ThCaramel.Id = 54
        Me.ThCaramel.Name = "ThCaramel"
        Me.ThOffice2013.Caption = "Office 2013"
        Me.ThOffice2013.Id = 55
        Me.ThOffice2013.Name = "ThOffice2013"
        Me.Lilian.Caption = "Lilian"
        Me.Lilian.Id = 56
        Me.Lilian.Name = "Lilian"
        Me.ThDevStyleDark.Caption = "DevExpress Dark Style"
        Me.ThDevStyleDark.Id = 57
        Me.ThDevStyleDark.Name = "ThDevStyleDark"
        Me.ThiMaginary.Caption = "iMaginary"
        Me.ThiMaginary.Id = 58
        Me.ThiMaginary.Name = "ThiMaginary"
        Me.ThBlack.Caption = "Office 2010 Black"
        Me.ThBlack.Id = 59
        Me.ThBlack.Name = "ThBlack"
        Me.ThBlue.Caption = "Office 2010 Blue"
        Me.ThBlue.Id = 60
        Me.ThBlue.Name = "ThBlue"
        '
        'barDockControls
        '
        Me.barDockControlTop.CausesValidation = False
        Me.barDockControlTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.barDockControlTop.Location = New System.Drawing.Point(0, 0)
        Me.barDockControlTop.Size = New System.Drawing.Size(1100, 26)
        Me.barDockControlBottom.CausesValidation = False
        Me.barDockControlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.barDockControlBottom.Location = New System.Drawing.Point(0, 700)
        Me.barDockControlBottom.Size = New System.Drawing.Size(1100, 0)
        Me.barDockControlLeft.CausesValidation = False
        Me.barDockControlLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.barDockControlLeft.Location = New System.Drawing.Point(0, 26)
        Me.barDockControlLeft.Size = New System.Drawing.Size(0, 674)
        Me.barDockControlRight.CausesValidation = False
        Me.barDockControlRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.barDockControlRight.Location = New System.Drawing.Point(1100, 26)
        Me.barDockControlRight.Size = New System.Drawing.Size(0, 674)
        '
        'FaTabStripItem1 (not shown)
        '
        Me.FaTabStripItem1.Name = "FaTabStripItem1"
        Me.FaTabStripItem1.Visible = False
        '
        'frmInformesDev
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1100, 700)
        Me.Controls.Add(Me.SplitContainerControl1)
        Me.Controls.Add(Me.barDockControlLeft)
        Me.Controls.Add(Me.barDockControlRight)
        Me.Controls.Add(Me.barDockControlBottom)
        Me.Controls.Add(Me.barDockControlTop)
        Me.MinimumSize = New System.Drawing.Size(640, 480)
        Me.Name = "frmInformesDev"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Reports"
        CType(Me.BarManager1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents ContextMenu1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents BarManager1 As DevExpress.XtraBars.BarManager
    Friend WithEvents Bar2 As DevExpress.XtraBars.Bar
    Friend WithEvents BtnAbrir As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnSave As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnPrint As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnRotate As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnCollapse As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnExpand As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnOrdenarAbajo As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnOrdenDer As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnQuitarOrden As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnExcel As DevExpress.XtraBars.BarSubItem
    Friend WithEvents BtnExportXls As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnExportXlsSinFormato As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnExportXlsMultiple As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents barDockControlTop As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlBottom As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlLeft As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlRight As DevExpress.XtraBars.BarDockControl
    Friend WithEvents BtnGraphics As DevExpress.XtraBars.BarSubItem

    Friend WithEvents BtnLines As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnBars As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnBubbles As DevExpress.XtraBars.BarSubItem

    Friend WithEvents BtnRadio As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnArea As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnVolume As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnPies As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnEmail As DevExpress.XtraBars.BarSubItem

    Friend WithEvents BtnEmailCube As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnEmailExcel As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnTheme As DevExpress.XtraBars.BarSubItem

    Friend WithEvents ThDevStyle As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents ThCaramel As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents ThOffice2013 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents Lilian As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents ThDevStyleDark As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents ThiMaginary As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents ThBlack As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents ThBlue As DevExpress.XtraBars.BarButtonItem
End Class
