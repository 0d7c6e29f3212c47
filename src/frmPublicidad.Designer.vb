<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPublicidad
    Inherits DevExpress.XtraEditors.XtraForm

    'Form esinvalida a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPublicidad))
        Me.pnlPubli = New DevExpress.XtraEditors.PanelControl()
        Me.webBrw = New System.Windows.Forms.WebBrowser()
        Me.BarManager1 = New DevExpress.XtraBars.BarManager(Me.components)
        Me.Bar2 = New DevExpress.XtraBars.Bar()
        Me.BarBtnVolver = New DevExpress.XtraBars.BarButtonItem()
        Me.BarBtnVistaPrevia = New DevExpress.XtraBars.BarButtonItem()
        Me.barDockControlTop = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlBottom = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlLeft = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlRight = New DevExpress.XtraBars.BarDockControl()
        CType(Me.pnlPubli, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlPubli.SuspendLayout()
        CType(Me.BarManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlPubli
        '
        Me.pnlPubli.Controls.Add(Me.webBrw)
        Me.pnlPubli.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlPubli.Location = New System.Drawing.Point(0, 32)
        Me.pnlPubli.Name = "pnlPubli"
        Me.pnlPubli.Size = New System.Drawing.Size(964, 558)
        Me.pnlPubli.TabIndex = 0
        '
        'webBrw
        '
        Me.webBrw.Dock = System.Windows.Forms.DockStyle.Fill
        Me.webBrw.Location = New System.Drawing.Point(2, 2)
        Me.webBrw.MinimumSize = New System.Drawing.Size(20, 20)
        Me.webBrw.Name = "webBrw"
        Me.webBrw.Size = New System.Drawing.Size(960, 554)
        Me.webBrw.TabIndex = 0
        '
        'BarManager1
        '
        Me.BarManager1.Bars.AddRange(New DevExpress.XtraBars.Bar() {Me.Bar2})
        Me.BarManager1.DockControls.Add(Me.barDockControlTop)
        Me.BarManager1.DockControls.Add(Me.barDockControlBottom)
        Me.BarManager1.DockControls.Add(Me.barDockControlLeft)
        Me.BarManager1.DockControls.Add(Me.barDockControlRight)
        Me.BarManager1.Form = Me
        Me.BarManager1.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.BarBtnVolver, Me.BarBtnVistaPrevia})
        Me.BarManager1.MainMenu = Me.Bar2
        Me.BarManager1.MaxItemId = 2
        '
        'Bar2
        '
        Me.Bar2.BarName = "Main menu"
        Me.Bar2.DockCol = 0
        Me.Bar2.DockRow = 0
        Me.Bar2.DockStyle = DevExpress.XtraBars.BarDockStyle.Top
        Me.Bar2.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.BarBtnVolver), New DevExpress.XtraBars.LinkPersistInfo(Me.BarBtnVistaPrevia, True)})
        Me.Bar2.OptionsBar.AllowQuickCustomization = False
        Me.Bar2.OptionsBar.DrawDragBorder = False
        Me.Bar2.OptionsBar.MultiLine = True
        Me.Bar2.OptionsBar.RotateWhenVertical = False
        Me.Bar2.OptionsBar.UseWholeRow = True
        Me.Bar2.Text = "Main menu"
        '
        'BarBtnVolver
        '
        Me.BarBtnVolver.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Far
        Me.BarBtnVolver.Caption = "Go Back"
        Me.BarBtnVolver.Glyph = CType(resources.GetObject("BarBtnVolver.Glyph"), System.Drawing.Image)
        Me.BarBtnVolver.Id = 0
        Me.BarBtnVolver.Name = "BarBtnVolver"
        '
        'BarBtnVistaPrevia
        '
        Me.BarBtnVistaPrevia.Caption = "Print preview"
        Me.BarBtnVistaPrevia.Glyph = CType(resources.GetObject("BarBtnVistaPrevia.Glyph"), System.Drawing.Image)
        Me.BarBtnVistaPrevia.Id = 1
        Me.BarBtnVistaPrevia.Name = "BarBtnVistaPrevia"
        '
        'barDockControlTop
        '
        Me.barDockControlTop.CausesValidation = False
        Me.barDockControlTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.barDockControlTop.Location = New System.Drawing.Point(0, 0)
        Me.barDockControlTop.Size = New System.Drawing.Size(964, 32)
        '
        'barDockControlBottom
        '
        Me.barDockControlBottom.CausesValidation = False
        Me.barDockControlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.barDockControlBottom.Location = New System.Drawing.Point(0, 590)
        Me.barDockControlBottom.Size = New System.Drawing.Size(964, 0)
        '
        'barDockControlLeft
        '
        Me.barDockControlLeft.CausesValidation = False
        Me.barDockControlLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.barDockControlLeft.Location = New System.Drawing.Point(0, 32)
        Me.barDockControlLeft.Size = New System.Drawing.Size(0, 558)
        '
        'barDockControlRight
        '
        Me.barDockControlRight.CausesValidation = False
        Me.barDockControlRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.barDockControlRight.Location = New System.Drawing.Point(964, 32)
        Me.barDockControlRight.Size = New System.Drawing.Size(0, 558)
        '
        'frmPublicidad
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(964, 590)
        Me.Controls.Add(Me.pnlPubli)
        Me.Controls.Add(Me.barDockControlLeft)
        Me.Controls.Add(Me.barDockControlRight)
        Me.Controls.Add(Me.barDockControlBottom)
        Me.Controls.Add(Me.barDockControlTop)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(980, 628)
        Me.Name = "frmPublicidad"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Ads {Monitor OnLine}"
        CType(Me.pnlPubli, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlPubli.ResumeLayout(False)
        CType(Me.BarManager1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlPubli As DevExpress.XtraEditors.PanelControl
    Friend WithEvents BarManager1 As DevExpress.XtraBars.BarManager
    Friend WithEvents Bar2 As DevExpress.XtraBars.Bar
    Friend WithEvents barDockControlTop As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlBottom As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlLeft As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlRight As DevExpress.XtraBars.BarDockControl
    Friend WithEvents BarBtnVolver As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents webBrw As System.Windows.Forms.WebBrowser
    Friend WithEvents BarBtnVistaPrevia As DevExpress.XtraBars.BarButtonItem
End Class
