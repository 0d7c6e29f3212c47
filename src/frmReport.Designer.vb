Imports DevExpress
Imports DevExpress.XtraEditors
Partial Class frmReport
    Inherits DevExpress.XtraEditors.XtraForm

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        InitializeComponent()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    ' The type headers (grpTit...) stand in column 0 under the versions' headers, one row of
    ' DatosVersion.AltoFila (36) each, in the order of the workbook rows; DV1..DV12 stand to their
    ' right, 110 apart (frmReport.vb ColocarFilas closes the gaps of hidden rows).
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.grpTitMarfix = New GroupControl()
        Me.lblTitMarfix = New LabelControl()
        Me.grpTitMarvar = New GroupControl()
        Me.lblTitMarvar = New LabelControl()
        Me.grpTitMsdsc = New GroupControl()
        Me.lblTitMsdsc = New LabelControl()
        Me.grpTitMsbest = New GroupControl()
        Me.lblTitMsbest = New LabelControl()
        Me.grpTitDsc = New GroupControl()
        Me.lblTitDsc = New LabelControl()
        Me.grpTitStock = New GroupControl()
        Me.lblTitStock = New LabelControl()
        Me.grpTitAfsal = New GroupControl()
        Me.lblTitAfsal = New LabelControl()
        Me.grpTitExtra = New GroupControl()
        Me.lblTitExtra = New LabelControl()
        Me.grpTitGovmt = New GroupControl()
        Me.lblTitGovmt = New LabelControl()
        Me.grpTitIns = New GroupControl()
        Me.lblTitIns = New LabelControl()
        Me.grpTitOffer = New GroupControl()
        Me.lblTitOffer = New LabelControl()
        Me.grpTitPrice = New GroupControl()
        Me.lblTitPrice = New LabelControl()
        Me.grpTitTest = New GroupControl()
        Me.lblTitTest = New LabelControl()
        Me.grpTitFinan = New GroupControl()
        Me.lblTitFinan = New LabelControl()
        Me.grpTitLeas = New GroupControl()
        Me.lblTitLeas = New LabelControl()
        Me.grpTitTradn = New GroupControl()
        Me.lblTitTradn = New LabelControl()
        Me.grpTitScrap = New GroupControl()
        Me.lblTitScrap = New LabelControl()
        Me.grpTitDemo = New GroupControl()
        Me.lblTitDemo = New LabelControl()
        Me.grpTitRgall = New GroupControl()
        Me.lblTitRgall = New LabelControl()
        Me.grpTitBonus = New GroupControl()
        Me.lblTitBonus = New LabelControl()
        Me.grpTitNopro = New GroupControl()
        Me.lblTitNopro = New LabelControl()
        Me.DV1 = New AnalyzingPromotions.DatosVersion()
        Me.DV2 = New AnalyzingPromotions.DatosVersion()
        Me.DV3 = New AnalyzingPromotions.DatosVersion()
        Me.DV4 = New AnalyzingPromotions.DatosVersion()
        Me.DV5 = New AnalyzingPromotions.DatosVersion()
        Me.DV6 = New AnalyzingPromotions.DatosVersion()
        Me.DV7 = New AnalyzingPromotions.DatosVersion()
        Me.DV8 = New AnalyzingPromotions.DatosVersion()
        Me.DV9 = New AnalyzingPromotions.DatosVersion()
        Me.DV10 = New AnalyzingPromotions.DatosVersion()
        Me.DV11 = New AnalyzingPromotions.DatosVersion()
        Me.DV12 = New AnalyzingPromotions.DatosVersion()
        Me.BarManager1 = New XtraBars.BarManager(Me.components)
        Me.Bar2 = New XtraBars.Bar()
        Me.BarBtnExportar = New XtraBars.BarButtonItem()
        Me.barDockControlTop = New XtraBars.BarDockControl()
        Me.barDockControlBottom = New XtraBars.BarDockControl()
        Me.barDockControlLeft = New XtraBars.BarDockControl()
        Me.barDockControlRight = New XtraBars.BarDockControl()
        Me.RepTxtDescripcion = New Repository.RepositoryItemTextEdit()
        Me.RepTxtComentarios = New Repository.RepositoryItemTextEdit()
        Me.RepTxtNombre = New Repository.RepositoryItemTextEdit()
        Me.RepFechaInicio = New Repository.RepositoryItemDateEdit()
        Me.RepFechaFin = New Repository.RepositoryItemDateEdit()
        Me.RepAdjComp = New Repository.RepositoryItemTextEdit()
        Me.RepAdjProduct = New Repository.RepositoryItemTextEdit()
        Me.RepositoryItemTextEdit1 = New Repository.RepositoryItemTextEdit()
        Me.RepositoryItemTextEdit2 = New Repository.RepositoryItemTextEdit()
        Me.RepAdjTR = New Repository.RepositoryItemTextEdit()
        Me.Img48 = New System.Windows.Forms.ImageList(Me.components)
        CType(Me.BarManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        Me.grpTitMarfix.Controls.Add(Me.lblTitMarfix)
        Me.grpTitMarfix.Location = New Point(4, 92)
        Me.grpTitMarfix.Name = "grpTitMarfix"
        Me.grpTitMarfix.Size = New Size(150, 34)
        Me.grpTitMarfix.Text = "MARFIX"
        Me.lblTitMarfix.Dock = DockStyle.Fill
        Me.grpTitMarvar.Controls.Add(Me.lblTitMarvar)
        Me.grpTitMarvar.Location = New Point(4, 128)
        Me.grpTitMarvar.Name = "grpTitMarvar"
        Me.grpTitMarvar.Size = New Size(150, 34)
        Me.grpTitMarvar.Text = "MARVAR"
        Me.lblTitMarvar.Dock = DockStyle.Fill
        Me.grpTitMsdsc.Controls.Add(Me.lblTitMsdsc)
        Me.grpTitMsdsc.Location = New Point(4, 164)
        Me.grpTitMsdsc.Name = "grpTitMsdsc"
        Me.grpTitMsdsc.Size = New Size(150, 34)
        Me.grpTitMsdsc.Text = "MSDSC"
        Me.lblTitMsdsc.Dock = DockStyle.Fill
        Me.grpTitMsbest.Controls.Add(Me.lblTitMsbest)
        Me.grpTitMsbest.Location = New Point(4, 200)
        Me.grpTitMsbest.Name = "grpTitMsbest"
        Me.grpTitMsbest.Size = New Size(150, 34)
        Me.grpTitMsbest.Text = "MSBEST"
        Me.lblTitMsbest.Dock = DockStyle.Fill
        Me.grpTitDsc.Controls.Add(Me.lblTitDsc)
        Me.grpTitDsc.Location = New Point(4, 236)
        Me.grpTitDsc.Name = "grpTitDsc"
        Me.grpTitDsc.Size = New Size(150, 34)
        Me.grpTitDsc.Text = "DSC"
        Me.lblTitDsc.Dock = DockStyle.Fill
        Me.grpTitStock.Controls.Add(Me.lblTitStock)
        Me.grpTitStock.Location = New Point(4, 272)
        Me.grpTitStock.Name = "grpTitStock"
        Me.grpTitStock.Size = New Size(150, 34)
        Me.grpTitStock.Text = "STOCK"
        Me.lblTitStock.Dock = DockStyle.Fill
        Me.grpTitAfsal.Controls.Add(Me.lblTitAfsal)
        Me.grpTitAfsal.Location = New Point(4, 308)
        Me.grpTitAfsal.Name = "grpTitAfsal"
        Me.grpTitAfsal.Size = New Size(150, 34)
        Me.grpTitAfsal.Text = "AFSAL"
        Me.lblTitAfsal.Dock = DockStyle.Fill
        Me.grpTitExtra.Controls.Add(Me.lblTitExtra)
        Me.grpTitExtra.Location = New Point(4, 344)
        Me.grpTitExtra.Name = "grpTitExtra"
        Me.grpTitExtra.Size = New Size(150, 34)
        Me.grpTitExtra.Text = "EXTRA"
        Me.lblTitExtra.Dock = DockStyle.Fill
        Me.grpTitGovmt.Controls.Add(Me.lblTitGovmt)
        Me.grpTitGovmt.Location = New Point(4, 380)
        Me.grpTitGovmt.Name = "grpTitGovmt"
        Me.grpTitGovmt.Size = New Size(150, 34)
        Me.grpTitGovmt.Text = "GOVMT"
        Me.lblTitGovmt.Dock = DockStyle.Fill
        Me.grpTitIns.Controls.Add(Me.lblTitIns)
        Me.grpTitIns.Location = New Point(4, 416)
        Me.grpTitIns.Name = "grpTitIns"
        Me.grpTitIns.Size = New Size(150, 34)
        Me.grpTitIns.Text = "INS"
        Me.lblTitIns.Dock = DockStyle.Fill
        Me.grpTitOffer.Controls.Add(Me.lblTitOffer)
        Me.grpTitOffer.Location = New Point(4, 452)
        Me.grpTitOffer.Name = "grpTitOffer"
        Me.grpTitOffer.Size = New Size(150, 34)
        Me.grpTitOffer.Text = "OFFER"
        Me.lblTitOffer.Dock = DockStyle.Fill
        Me.grpTitPrice.Controls.Add(Me.lblTitPrice)
        Me.grpTitPrice.Location = New Point(4, 488)
        Me.grpTitPrice.Name = "grpTitPrice"
        Me.grpTitPrice.Size = New Size(150, 34)
        Me.grpTitPrice.Text = "PRICE"
        Me.lblTitPrice.Dock = DockStyle.Fill
        Me.grpTitTest.Controls.Add(Me.lblTitTest)
        Me.grpTitTest.Location = New Point(4, 524)
        Me.grpTitTest.Name = "grpTitTest"
        Me.grpTitTest.Size = New Size(150, 34)
        Me.grpTitTest.Text = "TEST"
        Me.lblTitTest.Dock = DockStyle.Fill
        Me.grpTitFinan.Controls.Add(Me.lblTitFinan)
        Me.grpTitFinan.Location = New Point(4, 560)
        Me.grpTitFinan.Name = "grpTitFinan"
        Me.grpTitFinan.Size = New Size(150, 34)
        Me.grpTitFinan.Text = "FINAN"
        Me.lblTitFinan.Dock = DockStyle.Fill
        Me.grpTitLeas.Controls.Add(Me.lblTitLeas)
        Me.grpTitLeas.Location = New Point(4, 596)
        Me.grpTitLeas.Name = "grpTitLeas"
        Me.grpTitLeas.Size = New Size(150, 34)
        Me.grpTitLeas.Text = "LEAS"
        Me.lblTitLeas.Dock = DockStyle.Fill
        Me.grpTitTradn.Controls.Add(Me.lblTitTradn)
        Me.grpTitTradn.Location = New Point(4, 632)
        Me.grpTitTradn.Name = "grpTitTradn"
        Me.grpTitTradn.Size = New Size(150, 34)
        Me.grpTitTradn.Text = "TRADN"
        Me.lblTitTradn.Dock = DockStyle.Fill
        Me.grpTitScrap.Controls.Add(Me.lblTitScrap)
        Me.grpTitScrap.Location = New Point(4, 668)
        Me.grpTitScrap.Name = "grpTitScrap"
        Me.grpTitScrap.Size = New Size(150, 34)
        Me.grpTitScrap.Text = "SCRAP"
        Me.lblTitScrap.Dock = DockStyle.Fill
        Me.grpTitDemo.Controls.Add(Me.lblTitDemo)
        Me.grpTitDemo.Location = New Point(4, 704)
        Me.grpTitDemo.Name = "grpTitDemo"
        Me.grpTitDemo.Size = New Size(150, 34)
        Me.grpTitDemo.Text = "DEMO"
        Me.lblTitDemo.Dock = DockStyle.Fill
        Me.grpTitRgall.Controls.Add(Me.lblTitRgall)
        Me.grpTitRgall.Location = New Point(4, 740)
        Me.grpTitRgall.Name = "grpTitRgall"
        Me.grpTitRgall.Size = New Size(150, 34)
        Me.grpTitRgall.Text = "RGALL"
        Me.lblTitRgall.Dock = DockStyle.Fill
        Me.grpTitBonus.Controls.Add(Me.lblTitBonus)
        Me.grpTitBonus.Location = New Point(4, 776)
        Me.grpTitBonus.Name = "grpTitBonus"
        Me.grpTitBonus.Size = New Size(150, 34)
        Me.grpTitBonus.Text = "BONUS"
        Me.lblTitBonus.Dock = DockStyle.Fill
        Me.grpTitNopro.Controls.Add(Me.lblTitNopro)
        Me.grpTitNopro.Location = New Point(4, 812)
        Me.grpTitNopro.Name = "grpTitNopro"
        Me.grpTitNopro.Size = New Size(150, 34)
        Me.grpTitNopro.Text = "NOPRO"
        Me.lblTitNopro.Dock = DockStyle.Fill
        Me.DV1.Location = New Point(158, 32)
        Me.DV1.Name = "DV1"
        Me.DV1.Size = New Size(106, 840)
        Me.DV2.Location = New Point(268, 32)
        Me.DV2.Name = "DV2"
        Me.DV2.Size = New Size(106, 840)
        Me.DV3.Location = New Point(378, 32)
        Me.DV3.Name = "DV3"
        Me.DV3.Size = New Size(106, 840)
        Me.DV4.Location = New Point(488, 32)
        Me.DV4.Name = "DV4"
        Me.DV4.Size = New Size(106, 840)
        Me.DV5.Location = New Point(598, 32)
        Me.DV5.Name = "DV5"
        Me.DV5.Size = New Size(106, 840)
        Me.DV6.Location = New Point(708, 32)
        Me.DV6.Name = "DV6"
        Me.DV6.Size = New Size(106, 840)
        Me.DV7.Location = New Point(818, 32)
        Me.DV7.Name = "DV7"
        Me.DV7.Size = New Size(106, 840)
        Me.DV8.Location = New Point(928, 32)
        Me.DV8.Name = "DV8"
        Me.DV8.Size = New Size(106, 840)
        Me.DV9.Location = New Point(1038, 32)
        Me.DV9.Name = "DV9"
        Me.DV9.Size = New Size(106, 840)
        Me.DV10.Location = New Point(1148, 32)
        Me.DV10.Name = "DV10"
        Me.DV10.Size = New Size(106, 840)
        Me.DV11.Location = New Point(1258, 32)
        Me.DV11.Name = "DV11"
        Me.DV11.Size = New Size(106, 840)
        Me.DV12.Location = New Point(1368, 32)
        Me.DV12.Name = "DV12"
        Me.DV12.Size = New Size(106, 840)
        Me.BarManager1.Bars.AddRange(New XtraBars.Bar() {Me.Bar2})
        Me.BarManager1.DockControls.Add(Me.barDockControlTop)
        Me.BarManager1.DockControls.Add(Me.barDockControlBottom)
        Me.BarManager1.DockControls.Add(Me.barDockControlLeft)
        Me.BarManager1.DockControls.Add(Me.barDockControlRight)
        Me.BarManager1.Form = Me
        Me.BarManager1.Items.AddRange(New XtraBars.BarItem() {Me.BarBtnExportar})
        Me.BarManager1.MainMenu = Me.Bar2
        Me.BarManager1.MaxItemId = 1
        Me.BarManager1.RepositoryItems.AddRange(New Repository.RepositoryItem() {Me.RepTxtDescripcion, Me.RepTxtComentarios, Me.RepTxtNombre, Me.RepFechaInicio, Me.RepFechaFin, Me.RepAdjComp, Me.RepAdjProduct, Me.RepositoryItemTextEdit1, Me.RepositoryItemTextEdit2, Me.RepAdjTR})
        Me.Bar2.BarName = "Main menu"
        Me.Bar2.DockStyle = XtraBars.BarDockStyle.Top
        Me.Bar2.LinksPersistInfo.AddRange(New XtraBars.LinkPersistInfo() {New XtraBars.LinkPersistInfo(Me.BarBtnExportar)})
        Me.Bar2.OptionsBar.UseWholeRow = True
        Me.Bar2.Text = "Main menu"
        Me.BarBtnExportar.Caption = "Export to Excel"
        Me.BarBtnExportar.Id = 0
        Me.BarBtnExportar.Name = "BarBtnExportar"
        Me.barDockControlTop.CausesValidation = False
        Me.barDockControlTop.Dock = DockStyle.Top
        Me.barDockControlBottom.CausesValidation = False
        Me.barDockControlBottom.Dock = DockStyle.Bottom
        Me.barDockControlLeft.CausesValidation = False
        Me.barDockControlLeft.Dock = DockStyle.Left
        Me.barDockControlRight.CausesValidation = False
        Me.barDockControlRight.Dock = DockStyle.Right
        Me.Img48.ImageSize = New Size(48, 48)
        Me.Img48.TransparentColor = System.Drawing.Color.Transparent
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.ClientSize = New Size(1480, 880)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.grpTitMarfix, Me.grpTitMarvar, Me.grpTitMsdsc, Me.grpTitMsbest, Me.grpTitDsc, Me.grpTitStock, Me.grpTitAfsal, Me.grpTitExtra, Me.grpTitGovmt, Me.grpTitIns, Me.grpTitOffer, Me.grpTitPrice, Me.grpTitTest, Me.grpTitFinan, Me.grpTitLeas, Me.grpTitTradn, Me.grpTitScrap, Me.grpTitDemo, Me.grpTitRgall, Me.grpTitBonus, Me.grpTitNopro, Me.DV1, Me.DV2, Me.DV3, Me.DV4, Me.DV5, Me.DV6, Me.DV7, Me.DV8, Me.DV9, Me.DV10, Me.DV11, Me.DV12})
        Me.Controls.Add(Me.barDockControlLeft)
        Me.Controls.Add(Me.barDockControlRight)
        Me.Controls.Add(Me.barDockControlBottom)
        Me.Controls.Add(Me.barDockControlTop)
        Me.Name = "frmReport"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Versions report"
        CType(Me.BarManager1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents grpTitScrap As DevExpress.XtraEditors.GroupControl
    Friend WithEvents lblTitScrap As DevExpress.XtraEditors.LabelControl
    Friend WithEvents grpTitTradn As DevExpress.XtraEditors.GroupControl
    Friend WithEvents lblTitTradn As DevExpress.XtraEditors.LabelControl
    Friend WithEvents grpTitLeas As DevExpress.XtraEditors.GroupControl
    Friend WithEvents lblTitLeas As DevExpress.XtraEditors.LabelControl
    Friend WithEvents grpTitFinan As DevExpress.XtraEditors.GroupControl
    Friend WithEvents lblTitFinan As DevExpress.XtraEditors.LabelControl
    Friend WithEvents grpTitNopro As DevExpress.XtraEditors.GroupControl
    Friend WithEvents lblTitNopro As DevExpress.XtraEditors.LabelControl
    Friend WithEvents grpTitBonus As DevExpress.XtraEditors.GroupControl
    Friend WithEvents lblTitBonus As DevExpress.XtraEditors.LabelControl
    Friend WithEvents grpTitRgall As DevExpress.XtraEditors.GroupControl
    Friend WithEvents lblTitRgall As DevExpress.XtraEditors.LabelControl
    Friend WithEvents grpTitDemo As DevExpress.XtraEditors.GroupControl
    Friend WithEvents lblTitDemo As DevExpress.XtraEditors.LabelControl
    Friend WithEvents grpTitTest As DevExpress.XtraEditors.GroupControl
    Friend WithEvents lblTitTest As DevExpress.XtraEditors.LabelControl
    Friend WithEvents grpTitPrice As DevExpress.XtraEditors.GroupControl
    Friend WithEvents lblTitPrice As DevExpress.XtraEditors.LabelControl
    Friend WithEvents grpTitOffer As DevExpress.XtraEditors.GroupControl
    Friend WithEvents lblTitOffer As DevExpress.XtraEditors.LabelControl
    Friend WithEvents grpTitIns As DevExpress.XtraEditors.GroupControl
    Friend WithEvents lblTitIns As DevExpress.XtraEditors.LabelControl
    Friend WithEvents grpTitGovmt As DevExpress.XtraEditors.GroupControl
    Friend WithEvents lblTitGovmt As DevExpress.XtraEditors.LabelControl
    Friend WithEvents grpTitExtra As DevExpress.XtraEditors.GroupControl
    Friend WithEvents lblTitExtra As DevExpress.XtraEditors.LabelControl
    Friend WithEvents grpTitAfsal As DevExpress.XtraEditors.GroupControl
    Friend WithEvents lblTitAfsal As DevExpress.XtraEditors.LabelControl
    Friend WithEvents grpTitStock As DevExpress.XtraEditors.GroupControl
    Friend WithEvents lblTitStock As DevExpress.XtraEditors.LabelControl
    Friend WithEvents grpTitDsc As DevExpress.XtraEditors.GroupControl
    Friend WithEvents lblTitDsc As DevExpress.XtraEditors.LabelControl
    Friend WithEvents grpTitMsbest As DevExpress.XtraEditors.GroupControl
    Friend WithEvents lblTitMsbest As DevExpress.XtraEditors.LabelControl
    Friend WithEvents grpTitMsdsc As DevExpress.XtraEditors.GroupControl
    Friend WithEvents lblTitMsdsc As DevExpress.XtraEditors.LabelControl
    Friend WithEvents grpTitMarvar As DevExpress.XtraEditors.GroupControl
    Friend WithEvents lblTitMarvar As DevExpress.XtraEditors.LabelControl
    Friend WithEvents grpTitMarfix As DevExpress.XtraEditors.GroupControl
    Friend WithEvents lblTitMarfix As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DV1 As DatosVersion
    Friend WithEvents DV2 As DatosVersion
    Friend WithEvents DV3 As DatosVersion
    Friend WithEvents DV4 As DatosVersion
    Friend WithEvents DV5 As DatosVersion
    Friend WithEvents BarManager1 As DevExpress.XtraBars.BarManager
    Friend WithEvents Bar2 As DevExpress.XtraBars.Bar
    Friend WithEvents RepTxtDescripcion As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Friend WithEvents RepTxtComentarios As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Friend WithEvents BarBtnExportar As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents barDockControlTop As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlBottom As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlLeft As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlRight As DevExpress.XtraBars.BarDockControl
    Friend WithEvents RepTxtNombre As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Friend WithEvents RepFechaInicio As DevExpress.XtraEditors.Repository.RepositoryItemDateEdit
    Friend WithEvents RepFechaFin As DevExpress.XtraEditors.Repository.RepositoryItemDateEdit
    Friend WithEvents RepAdjComp As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Friend WithEvents RepAdjProduct As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Friend WithEvents RepositoryItemTextEdit1 As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Friend WithEvents RepositoryItemTextEdit2 As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Friend WithEvents RepAdjTR As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Friend WithEvents Img48 As System.Windows.Forms.ImageList
    Friend WithEvents DV12 As DatosVersion
    Friend WithEvents DV11 As DatosVersion
    Friend WithEvents DV10 As DatosVersion
    Friend WithEvents DV9 As DatosVersion
    Friend WithEvents DV8 As DatosVersion
    Friend WithEvents DV7 As DatosVersion
    Friend WithEvents DV6 As DatosVersion
End Class
