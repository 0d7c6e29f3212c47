''' <summary>
''' Helpers of the Reports window: a short wait that keeps the window responsive, and the opening of
''' saved cubes.
''' </summary>
Public Module Export

    ''' <summary>Waits seconds while the program keeps handling its window messages (repaints, clicks).</summary>
    Public Sub Espera(ByVal seconds As Single)
        Dim reloj As Stopwatch = Stopwatch.StartNew()
        Do
            Application.DoEvents()
            If reloj.Elapsed.TotalSeconds >= seconds Then Exit Do
            Threading.Thread.Sleep(1)
        Loop
    End Sub

    ''' <summary>
    ''' Opens a cube saved with SavePivotGridToFile (.pelravelCube: data, layout and INFORMATION_CUBE)
    ''' in a new tab of the Reports window, named nombre or else after the file. borrarFicheroCubo
    ''' empties the "FicheroCubo" setting first, so that a cube handed over through it opens once.
    ''' </summary>
    Public Sub AbrirCuboDev(ByVal fichero As String, ByVal nombre As String, ByVal borrarFicheroCubo As Boolean)
        If borrarFicheroCubo Then SaveSetting("360 Analyzer Tool", "Entorno", "FicheroCubo", "")
        If Not IO.File.Exists(fichero) Then
            MsgBox("The cube file does not exist: " & fichero, MsgBoxStyle.Exclamation, "360 Analyzer Tool")
            Exit Sub
        End If
        Cursor.Current = Cursors.WaitCursor
        Try
            Dim informes As frmInformesDev = frmInformesDev
            Dim grid As New DevExpress.XtraPivotGrid.PivotGridControl
            grid.RestorePivotGridFromFile(fichero)
            grid.Dock = DockStyle.Fill
            AddHandler grid.CustomSummary, AddressOf GenerarCubosDev.Pgrid_CustomSummaryCubo
            AddHandler grid.CustomSummary, AddressOf informes.Pgrid_CustomSummaryEvent
            AddHandler grid.CustomDrawCell, AddressOf informes.Pgrid_CustomDrawCell
            AddHandler grid.CustomCellValue, AddressOf informes.PGrid_CustomCellValue

            informes.Show()
            ' The grid goes in before the tab is added, so that selecting the new tab finds it.
            DevTab = New DevExpress.XtraTab.XtraTabPage With {.Text = If(nombre <> "", nombre, IO.Path.GetFileNameWithoutExtension(fichero))}
            DevTab.ForeColor = Color.FromArgb(14, 66, 121)
            DevTab.Controls.Add(grid)
            informes.XtraTab.TabPages.Add(DevTab)
            informes.HabilitarBotones(True)
            ' The file keeps a percent field's "{0}%" format but not its bar: a tab saved with bars gets them back.
            If grid.GetFieldsByArea(DevExpress.XtraPivotGrid.PivotArea.DataArea).Exists(Function(g) g.CellFormat.FormatString = "{0}%") Then informes.MostrarOcultarPercentBar()
            informes.GrpChart.Visible = informes.ChkGraphics.Checked
            informes.cargarInformationInCube()
            informes.Focus()
        Catch ex As Exception
            MsgBox("The cube could not be opened: " & ex.Message, MsgBoxStyle.Exclamation, "360 Analyzer Tool")
        End Try
        Cursor.Current = Cursors.Default
    End Sub

End Module
