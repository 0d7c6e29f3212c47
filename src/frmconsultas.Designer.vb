<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmConsultas
    Inherits DevExpress.XtraEditors.XtraForm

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmConsultas))
        Me.BarManager1 = New DevExpress.XtraBars.BarManager(Me.components)
        Me.barDockControlTop = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlBottom = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlLeft = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlRight = New DevExpress.XtraBars.BarDockControl()
        Me.BarBtnVolver = New DevExpress.XtraBars.BarButtonItem()
        Me.BarBtnVistaPrevia = New DevExpress.XtraBars.BarButtonItem()
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        Me.btnDeleteCarpeta = New DevExpress.XtraEditors.SimpleButton()
        Me.btnEditCarpeta = New DevExpress.XtraEditors.SimpleButton()
        Me.btnAddCarpeta = New DevExpress.XtraEditors.SimpleButton()
        Me.txtCarpeta = New DevExpress.XtraEditors.TextEdit()
        Me.Grp_Carpeta = New DevExpress.XtraEditors.GroupControl()
        Me.lstCarpetas = New DevExpress.XtraEditors.ListBoxControl()
        Me.GroupControl2 = New DevExpress.XtraEditors.GroupControl()
        Me.btnDeleteConsulta = New DevExpress.XtraEditors.SimpleButton()
        Me.btnEditConsulta = New DevExpress.XtraEditors.SimpleButton()
        Me.btnAddConsulta = New DevExpress.XtraEditors.SimpleButton()
        Me.txtConsulta = New DevExpress.XtraEditors.TextEdit()
        Me.Grp_Consultas = New DevExpress.XtraEditors.GroupControl()
        Me.lstConsultas = New DevExpress.XtraEditors.ListBoxControl()
        CType(Me.BarManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        CType(Me.txtCarpeta.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Grp_Carpeta, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Grp_Carpeta.SuspendLayout()
        CType(Me.lstCarpetas, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl2.SuspendLayout()
        CType(Me.txtConsulta.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Grp_Consultas, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Grp_Consultas.SuspendLayout()
        CType(Me.lstConsultas, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'BarManager1
        '
        Me.BarManager1.DockControls.Add(Me.barDockControlTop)
        Me.BarManager1.DockControls.Add(Me.barDockControlBottom)
        Me.BarManager1.DockControls.Add(Me.barDockControlLeft)
        Me.BarManager1.DockControls.Add(Me.barDockControlRight)
        Me.BarManager1.Form = Me
        Me.BarManager1.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.BarBtnVolver, Me.BarBtnVistaPrevia})
        Me.BarManager1.MaxItemId = 2
        '
        'barDockControlTop
        '
        Me.barDockControlTop.CausesValidation = False
        Me.barDockControlTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.barDockControlTop.Location = New System.Drawing.Point(0, 0)
        Me.barDockControlTop.Size = New System.Drawing.Size(538, 0)
        '
        'barDockControlBottom
        '
        Me.barDockControlBottom.CausesValidation = False
        Me.barDockControlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.barDockControlBottom.Location = New System.Drawing.Point(0, 392)
        Me.barDockControlBottom.Size = New System.Drawing.Size(538, 0)
        '
        'barDockControlLeft
        '
        Me.barDockControlLeft.CausesValidation = False
        Me.barDockControlLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.barDockControlLeft.Location = New System.Drawing.Point(0, 0)
        Me.barDockControlLeft.Size = New System.Drawing.Size(0, 392)
        '
        'barDockControlRight
        '
        Me.barDockControlRight.CausesValidation = False
        Me.barDockControlRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.barDockControlRight.Location = New System.Drawing.Point(538, 0)
        Me.barDockControlRight.Size = New System.Drawing.Size(0, 392)
        '
        'BarBtnVolver
        '
        Me.BarBtnVolver.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Right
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
        'GroupControl1
        '
        Me.GroupControl1.Controls.Add(Me.btnDeleteCarpeta)
        Me.GroupControl1.Controls.Add(Me.btnEditCarpeta)
        Me.GroupControl1.Controls.Add(Me.btnAddCarpeta)
        Me.GroupControl1.Controls.Add(Me.txtCarpeta)
        Me.GroupControl1.Controls.Add(Me.Grp_Carpeta)
        Me.GroupControl1.Location = New System.Drawing.Point(9, 4)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.ShowCaption = False
        Me.GroupControl1.Size = New System.Drawing.Size(255, 383)
        Me.GroupControl1.TabIndex = 5
        Me.GroupControl1.Text = "GroupControl1"
        '
        'btnDeleteCarpeta
        '
        Me.btnDeleteCarpeta.Image = CType(resources.GetObject("btnDeleteCarpeta.Image"), System.Drawing.Image)
        Me.btnDeleteCarpeta.Location = New System.Drawing.Point(216, 342)
        Me.btnDeleteCarpeta.Name = "btnDeleteCarpeta"
        Me.btnDeleteCarpeta.Size = New System.Drawing.Size(32, 32)
        Me.btnDeleteCarpeta.TabIndex = 4
        '
        'btnEditCarpeta
        '
        Me.btnEditCarpeta.Image = CType(resources.GetObject("btnEditCarpeta.Image"), System.Drawing.Image)
        Me.btnEditCarpeta.Location = New System.Drawing.Point(55, 342)
        Me.btnEditCarpeta.Name = "btnEditCarpeta"
        Me.btnEditCarpeta.Size = New System.Drawing.Size(32, 32)
        Me.btnEditCarpeta.TabIndex = 3
        '
        'btnAddCarpeta
        '
        Me.btnAddCarpeta.Image = CType(resources.GetObject("btnAddCarpeta.Image"), System.Drawing.Image)
        Me.btnAddCarpeta.Location = New System.Drawing.Point(7, 342)
        Me.btnAddCarpeta.Name = "btnAddCarpeta"
        Me.btnAddCarpeta.Size = New System.Drawing.Size(32, 32)
        Me.btnAddCarpeta.TabIndex = 2
        '
        'txtCarpeta
        '
        Me.txtCarpeta.Location = New System.Drawing.Point(7, 310)
        Me.txtCarpeta.MenuManager = Me.BarManager1
        Me.txtCarpeta.Name = "txtCarpeta"
        Me.txtCarpeta.Properties.Appearance.BackColor = System.Drawing.Color.Cornsilk
        Me.txtCarpeta.Properties.Appearance.Options.UseBackColor = True
        Me.txtCarpeta.Size = New System.Drawing.Size(241, 20)
        Me.txtCarpeta.TabIndex = 1
        '
        'Grp_Carpeta
        '
        Me.Grp_Carpeta.Controls.Add(Me.lstCarpetas)
        Me.Grp_Carpeta.Location = New System.Drawing.Point(7, 9)
        Me.Grp_Carpeta.Name = "Grp_Carpeta"
        Me.Grp_Carpeta.Size = New System.Drawing.Size(241, 295)
        Me.Grp_Carpeta.TabIndex = 0
        Me.Grp_Carpeta.Text = "Folders"
        '
        'lstCarpetas
        '
        Me.lstCarpetas.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstCarpetas.Location = New System.Drawing.Point(2, 21)
        Me.lstCarpetas.Name = "lstCarpetas"
        Me.lstCarpetas.Size = New System.Drawing.Size(237, 272)
        Me.lstCarpetas.TabIndex = 0
        '
        'GroupControl2
        '
        Me.GroupControl2.Controls.Add(Me.btnDeleteConsulta)
        Me.GroupControl2.Controls.Add(Me.btnEditConsulta)
        Me.GroupControl2.Controls.Add(Me.btnAddConsulta)
        Me.GroupControl2.Controls.Add(Me.txtConsulta)
        Me.GroupControl2.Controls.Add(Me.Grp_Consultas)
        Me.GroupControl2.Location = New System.Drawing.Point(273, 4)
        Me.GroupControl2.Name = "GroupControl2"
        Me.GroupControl2.ShowCaption = False
        Me.GroupControl2.Size = New System.Drawing.Size(255, 383)
        Me.GroupControl2.TabIndex = 6
        Me.GroupControl2.Text = "GroupControl2"
        '
        'btnDeleteConsulta
        '
        Me.btnDeleteConsulta.Image = CType(resources.GetObject("btnDeleteConsulta.Image"), System.Drawing.Image)
        Me.btnDeleteConsulta.Location = New System.Drawing.Point(216, 342)
        Me.btnDeleteConsulta.Name = "btnDeleteConsulta"
        Me.btnDeleteConsulta.Size = New System.Drawing.Size(32, 32)
        Me.btnDeleteConsulta.TabIndex = 7
        '
        'btnEditConsulta
        '
        Me.btnEditConsulta.Image = CType(resources.GetObject("btnEditConsulta.Image"), System.Drawing.Image)
        Me.btnEditConsulta.Location = New System.Drawing.Point(55, 342)
        Me.btnEditConsulta.Name = "btnEditConsulta"
        Me.btnEditConsulta.Size = New System.Drawing.Size(32, 32)
        Me.btnEditConsulta.TabIndex = 6
        '
        'btnAddConsulta
        '
        Me.btnAddConsulta.Image = CType(resources.GetObject("btnAddConsulta.Image"), System.Drawing.Image)
        Me.btnAddConsulta.Location = New System.Drawing.Point(7, 342)
        Me.btnAddConsulta.Name = "btnAddConsulta"
        Me.btnAddConsulta.Size = New System.Drawing.Size(32, 32)
        Me.btnAddConsulta.TabIndex = 5
        '
        'txtConsulta
        '
        Me.txtConsulta.Location = New System.Drawing.Point(7, 310)
        Me.txtConsulta.MenuManager = Me.BarManager1
        Me.txtConsulta.Name = "txtConsulta"
        Me.txtConsulta.Properties.Appearance.BackColor = System.Drawing.Color.Cornsilk
        Me.txtConsulta.Properties.Appearance.Options.UseBackColor = True
        Me.txtConsulta.Size = New System.Drawing.Size(241, 20)
        Me.txtConsulta.TabIndex = 2
        '
        'Grp_Consultas
        '
        Me.Grp_Consultas.Controls.Add(Me.lstConsultas)
        Me.Grp_Consultas.Location = New System.Drawing.Point(7, 9)
        Me.Grp_Consultas.Name = "Grp_Consultas"
        Me.Grp_Consultas.Size = New System.Drawing.Size(241, 295)
        Me.Grp_Consultas.TabIndex = 0
        Me.Grp_Consultas.Text = "Querys"
        '
        'lstConsultas
        '
        Me.lstConsultas.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstConsultas.Location = New System.Drawing.Point(2, 21)
        Me.lstConsultas.Name = "lstConsultas"
        Me.lstConsultas.Size = New System.Drawing.Size(237, 272)
        Me.lstConsultas.TabIndex = 0
        '
        'frmConsultas
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(538, 392)
        Me.Controls.Add(Me.GroupControl2)
        Me.Controls.Add(Me.GroupControl1)
        Me.Controls.Add(Me.barDockControlLeft)
        Me.Controls.Add(Me.barDockControlRight)
        Me.Controls.Add(Me.barDockControlBottom)
        Me.Controls.Add(Me.barDockControlTop)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmConsultas"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Querys"
        CType(Me.BarManager1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        CType(Me.txtCarpeta.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Grp_Carpeta, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Grp_Carpeta.ResumeLayout(False)
        CType(Me.lstCarpetas, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl2.ResumeLayout(False)
        CType(Me.txtConsulta.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Grp_Consultas, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Grp_Consultas.ResumeLayout(False)
        CType(Me.lstConsultas, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents BarManager1 As DevExpress.XtraBars.BarManager
    Friend WithEvents barDockControlTop As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlBottom As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlLeft As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlRight As DevExpress.XtraBars.BarDockControl
    Friend WithEvents BarBtnVolver As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarBtnVistaPrevia As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents GroupControl2 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents Grp_Consultas As DevExpress.XtraEditors.GroupControl
    Friend WithEvents GroupControl1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents txtCarpeta As DevExpress.XtraEditors.TextEdit
    Friend WithEvents Grp_Carpeta As DevExpress.XtraEditors.GroupControl
    Friend WithEvents btnDeleteConsulta As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnEditConsulta As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnAddConsulta As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents txtConsulta As DevExpress.XtraEditors.TextEdit
    Friend WithEvents lstConsultas As DevExpress.XtraEditors.ListBoxControl
    Friend WithEvents btnDeleteCarpeta As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnEditCarpeta As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnAddCarpeta As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents lstCarpetas As DevExpress.XtraEditors.ListBoxControl
End Class
