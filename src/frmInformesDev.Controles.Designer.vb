Partial Class frmInformesDev
    Inherits DevExpress.XtraEditors.XtraForm

    Friend WithEvents BtnExportHtml As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnFilters As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents FaTabStripItem1 As FarsiLibrary.Win.FATabStripItem
    Friend WithEvents BtnExportXlsx As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnExportPdf As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnExportDoc As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnExportTxt As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnExportMht As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnExportRtf As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnExportImagen As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnExportCsv As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnExportXlsxSinFormato As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnExportXlsxMultiple As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarSubItem1 As DevExpress.XtraBars.BarSubItem
    Friend WithEvents btnOtherFormats As DevExpress.XtraBars.BarSubItem
    Friend WithEvents BarBtnTopNvalues As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarStaticItem1 As DevExpress.XtraBars.BarStaticItem
    Friend WithEvents BarStaticItem2 As DevExpress.XtraBars.BarStaticItem
    Friend WithEvents btnPiePagina As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btnCorreo As DevExpress.XtraBars.BarSubItem
    Friend WithEvents BarButtonItem1 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarButtonItem2 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btnMostrarPercentBar As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btnTotals As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents ImageMedidaCubo As System.Windows.Forms.ImageList
    Friend WithEvents ChkGraphics As DevExpress.XtraBars.BarCheckItem
    Friend WithEvents GrpChart As DevExpress.XtraEditors.GroupControl
    Friend WithEvents ChartDev As DevExpress.XtraCharts.ChartControl
    Friend WithEvents ChkSelection As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents ChkPoints As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents ChkSeries As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents LblChartType As DevExpress.XtraEditors.LabelControl
    Friend WithEvents CmbChart As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents SplitContainerControl1 As DevExpress.XtraEditors.SplitContainerControl
    Friend WithEvents XtraTab As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents chkNativeMode As DevExpress.XtraBars.BarCheckItem
    Friend WithEvents BarBtnListaCampos As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents lblChartPreview As DevExpress.XtraEditors.LabelControl
    Friend WithEvents chkMostrarValoresPorc As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents chkMedMovil As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents spinMedMov As DevExpress.XtraEditors.SpinEdit
    ''' <summary>
    ''' Designer code of the report area, called from InitializeComponent: the split container with
    ''' the report tabs (XtraTab) in its first panel and the chart group (GrpChart) in its second.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub CrearControlesInforme()
        Me.SplitContainerControl1 = New DevExpress.XtraEditors.SplitContainerControl()
        Me.XtraTab = New DevExpress.XtraTab.XtraTabControl()
        Me.GrpChart = New DevExpress.XtraEditors.GroupControl()
        Me.ChartDev = New DevExpress.XtraCharts.ChartControl()
        Me.LblChartType = New DevExpress.XtraEditors.LabelControl()
        Me.CmbChart = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ChkSeries = New DevExpress.XtraEditors.CheckEdit()
        Me.ChkPoints = New DevExpress.XtraEditors.CheckEdit()
        Me.ChkSelection = New DevExpress.XtraEditors.CheckEdit()
        Me.chkLeyend = New DevExpress.XtraEditors.CheckEdit()
        Me.chkMostrarValoresPorc = New DevExpress.XtraEditors.CheckEdit()
        Me.chkMedMovil = New DevExpress.XtraEditors.CheckEdit()
        Me.spinMedMov = New DevExpress.XtraEditors.SpinEdit()
        Me.lblChartPreview = New DevExpress.XtraEditors.LabelControl()
        Me.SplitContainerControl1.SuspendLayout()
        Me.GrpChart.SuspendLayout()
        '
        'SplitContainerControl1: tabs above, chart below
        '
        Me.SplitContainerControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainerControl1.Horizontal = False
        Me.SplitContainerControl1.Location = New System.Drawing.Point(0, 26)
        Me.SplitContainerControl1.Name = "SplitContainerControl1"
        Me.SplitContainerControl1.Size = New System.Drawing.Size(1100, 674)
        Me.SplitContainerControl1.SplitterPosition = 420
        Me.SplitContainerControl1.Panel1.Controls.Add(Me.XtraTab)
        Me.SplitContainerControl1.Panel2.Controls.Add(Me.GrpChart)
        Me.SplitContainerControl1.TabIndex = 0
        '
        'XtraTab: one page per report, its pivot grid as the page's first control
        '
        Me.XtraTab.Dock = System.Windows.Forms.DockStyle.Fill
        Me.XtraTab.Name = "XtraTab"
        Me.XtraTab.ShowToolTips = True
        Me.XtraTab.TabIndex = 0
        '
        'GrpChart
        '
        Me.GrpChart.Controls.Add(Me.ChartDev)
        Me.GrpChart.Controls.Add(Me.LblChartType)
        Me.GrpChart.Controls.Add(Me.CmbChart)
        Me.GrpChart.Controls.Add(Me.ChkSeries)
        Me.GrpChart.Controls.Add(Me.ChkPoints)
        Me.GrpChart.Controls.Add(Me.ChkSelection)
        Me.GrpChart.Controls.Add(Me.chkLeyend)
        Me.GrpChart.Controls.Add(Me.chkMostrarValoresPorc)
        Me.GrpChart.Controls.Add(Me.chkMedMovil)
        Me.GrpChart.Controls.Add(Me.spinMedMov)
        Me.GrpChart.Controls.Add(Me.lblChartPreview)
        Me.GrpChart.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GrpChart.Name = "GrpChart"
        Me.GrpChart.Size = New System.Drawing.Size(1100, 250)
        Me.GrpChart.TabIndex = 0
        Me.GrpChart.Text = "Chart"
        '
        'LblChartType
        '
        Me.LblChartType.AutoSize = True
        Me.LblChartType.Location = New System.Drawing.Point(8, 28)
        Me.LblChartType.Name = "LblChartType"
        Me.LblChartType.Text = "Chart type:"
        '
        'CmbChart: the chart types that CmbChart_SelectedIndexChanged sets
        '
        Me.CmbChart.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbChart.Items.AddRange(New Object() {"Bars", "Lines", "Splines", "Areas", "Points", "Pie"})
        Me.CmbChart.Location = New System.Drawing.Point(75, 24)
        Me.CmbChart.Name = "CmbChart"
        Me.CmbChart.Size = New System.Drawing.Size(125, 21)
        Me.CmbChart.TabIndex = 1
        '
        'ChkSeries, ChkPoints, ChkSelection, chkLeyend, chkMostrarValoresPorc, chkMedMovil
        '
        Me.ChkSeries.Location = New System.Drawing.Point(212, 24)
        Me.ChkSeries.Name = "ChkSeries"
        Me.ChkSeries.Properties.Caption = "Series by columns"
        Me.ChkSeries.Size = New System.Drawing.Size(120, 22)
        Me.ChkSeries.TabIndex = 2
        Me.ChkPoints.Location = New System.Drawing.Point(336, 24)
        Me.ChkPoints.Name = "ChkPoints"
        Me.ChkPoints.Properties.Caption = "Point labels"
        Me.ChkPoints.Size = New System.Drawing.Size(90, 22)
        Me.ChkPoints.TabIndex = 3
        Me.ChkSelection.Location = New System.Drawing.Point(430, 24)
        Me.ChkSelection.Name = "ChkSelection"
        Me.ChkSelection.Properties.Caption = "Selection only"
        Me.ChkSelection.Size = New System.Drawing.Size(100, 22)
        Me.ChkSelection.TabIndex = 4
        Me.chkLeyend.Checked = True
        Me.chkLeyend.Location = New System.Drawing.Point(534, 24)
        Me.chkLeyend.Name = "chkLeyend"
        Me.chkLeyend.Properties.Caption = "Legend"
        Me.chkLeyend.Size = New System.Drawing.Size(70, 22)
        Me.chkLeyend.TabIndex = 5
        Me.chkMostrarValoresPorc.Location = New System.Drawing.Point(608, 24)
        Me.chkMostrarValoresPorc.Name = "chkMostrarValoresPorc"
        Me.chkMostrarValoresPorc.Properties.Caption = "Values in %"
        Me.chkMostrarValoresPorc.Size = New System.Drawing.Size(90, 22)
        Me.chkMostrarValoresPorc.TabIndex = 6
        Me.chkMedMovil.Location = New System.Drawing.Point(702, 24)
        Me.chkMedMovil.Name = "chkMedMovil"
        Me.chkMedMovil.Properties.Caption = "Moving average"
        Me.chkMedMovil.Size = New System.Drawing.Size(110, 22)
        Me.chkMedMovil.TabIndex = 7
        '
        'spinMedMov: the moving average's period
        '
        Me.spinMedMov.Location = New System.Drawing.Point(814, 24)
        Me.spinMedMov.Maximum = New Decimal(New Integer() {50, 0, 0, 0})
        Me.spinMedMov.Minimum = New Decimal(New Integer() {2, 0, 0, 0})
        Me.spinMedMov.Name = "spinMedMov"
        Me.spinMedMov.Size = New System.Drawing.Size(50, 20)
        Me.spinMedMov.TabIndex = 8
        Me.spinMedMov.EditValue = 3
        '
        'lblChartPreview: opens the chart's print preview
        '
        Me.lblChartPreview.AutoSize = True
        Me.lblChartPreview.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblChartPreview.ForeColor = System.Drawing.Color.FromArgb(14, 66, 121)
        Me.lblChartPreview.Location = New System.Drawing.Point(880, 28)
        Me.lblChartPreview.Name = "lblChartPreview"
        Me.lblChartPreview.Text = "Print preview"
        '
        'ChartDev: draws the selected tab's pivot grid
        '
        Me.ChartDev.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom _
            Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.ChartDev.Location = New System.Drawing.Point(2, 50)
        Me.ChartDev.Name = "ChartDev"
        Me.ChartDev.Size = New System.Drawing.Size(1096, 198)
        Me.ChartDev.TabIndex = 9
        Me.CmbChart.SelectedIndex = 0
        Me.GrpChart.ResumeLayout(False)
        Me.GrpChart.PerformLayout()
        Me.SplitContainerControl1.ResumeLayout(False)
    End Sub
End Class
