' Exports the pivot grid on the selected tab to files, and offers a few grid commands: rotate,
' expand, collapse, sort by a cell, totals, cube information and top-N. Each export handler stores
' the selected tab page in the DevTab field and casts that page's first control to a
' PivotGridControl. It then asks for a target path with a save dialog whose start folder is read
' from and written back to one shared GetSetting key, writes the file, and opens it with
' Process.Start. XLS and XLSX exports go through a PrintingSystem link with options and an
' optional cube footer; the other formats use the grid's own export methods, and the plain exports
' use EscribirSinFormato, which builds a spreadsheet cell by cell. Failures in the export handlers
' end in a message box rather than propagating.
Imports System.Data.SQLite
Imports System.IO
Imports DevExpress.Utils
Imports DevExpress.XtraBars
Imports DevExpress.XtraCharts
Imports DevExpress.XtraPivotGrid
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraTab
Imports DevExpress.XtraEditors

Partial Public Class frmInformesDev
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Data fields whose edit values PGrid_CustomEditValue multiplies by 100; it must hold a list
    ''' before that handler runs, since Contains is called on it directly.
    ''' </summary>
    Private FlPorcentaje As List(Of PivotGridField)

    ''' <summary>
    ''' Exports the grid as XLSX through a PrintableComponentLink, so the export options, the header
    ''' switches and the optional cube footer apply; the CSV, PDF, TXT, MHT and RTF exports skip all
    ''' of these.
    ''' </summary>
    Private Sub BtnExportXlsx_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BtnExportXlsx.ItemClick

        Try

            ' DevTab is a form-level field, so after any handler it keeps the page that was
            ' selected; a page captioned Help ends the handler with nothing written.
            DevTab = XtraTab.SelectedTabPage
            If DevTab.Text = "Help" Then
                Exit Sub
            End If
            ' The first control of the page is taken as the grid; a failing cast lands in the
            ' Catch below and is shown as a message.
            Dim PGrid = CType(DevTab.Controls(0), PivotGridControl)

            If PGrid IsNot Nothing Then
                Dim document As New SaveFileDialog
                document.DefaultExt = "xlsx"
                document.Filter = "XLSX files (*.xlsx)|*.xlsx"
                ' GetSetting reads the last export folder from the application settings under 360
                ' Analyzer Tool, USUARIO, DirInformes, and defaults to My Documents. Every handler
                ' in this file shares this key, so the folder chosen in one export becomes the
                ' start folder of all the others.
                document.InitialDirectory = GetSetting("360 Analyzer Tool", "USUARIO", "DirInformes", My.Computer.FileSystem.SpecialDirectories.MyDocuments)
                Dim ExportFilePath As String
                If document.ShowDialog = Windows.Forms.DialogResult.OK Then
                    ExportFilePath = document.FileName
                    ' Only the folder is stored, never the file name; cancelling the dialog leaves
                    ' the setting untouched and writes nothing.
                    SaveSetting("360 Analyzer Tool", "USUARIO", "DirInformes", IO.Path.GetDirectoryName(document.FileName))
                Else
                    Exit Sub
                End If

                Dim options As New XlsxExportOptions

                ' Native mode exports raw data with grid lines shown; when it is unchecked, the
                ' library's default layout is used.
                If chkNativeMode.Checked Then
                    options.RawDataMode = True
                    options.ShowGridLines = True
                End If

                ' TextExportMode.Value writes cell values as values rather than as their display
                ' text.
                options.TextExportMode = DevExpress.XtraPrinting.TextExportMode.Value
                ' The sheet is named after the chosen file: for C:\Reports\Sales.xlsx, the text
                ' after the last backslash is Sales.xlsx, and removing .xlsx leaves Sales.
                options.SheetName = document.FileName.Substring(document.FileName.LastIndexOf("\") + 1).Replace(".xlsx", "")

                ' These print options are set on the grid itself and are not restored afterwards,
                ' so they stay in force for later prints and exports of the same grid.
                PGrid.OptionsPrint.PrintFilterHeaders = DevExpress.Utils.DefaultBoolean.False
                PGrid.OptionsPrint.PrintDataHeaders = DevExpress.Utils.DefaultBoolean.False
                If chkNombreColumnas.Checked Then
                    PGrid.OptionsPrint.PrintColumnHeaders = DevExpress.Utils.DefaultBoolean.True
                Else
                    PGrid.OptionsPrint.PrintColumnHeaders = DevExpress.Utils.DefaultBoolean.False
                End If

                ' A fresh printing system and link are built for each export; the link is
                ' registered in ps.Links and pointed at ps through both properties before the grid
                ' is attached as its component.
                Dim ps As New PrintingSystem()
                Dim link As New PrintableComponentLink()
                ps.Links.AddRange(New Object() {link})
                link.PrintingSystem = ps
                link.PrintingSystemBase = ps
                link.Component = PGrid
                ' The footer handler is attached only to this new link, so the cube text appears
                ' only when the user's option asks for it.
                If UserInfo.ExportInformacionCubo Then
                    AddHandler link.CreateReportFooterArea, AddressOf printableComponentLink_CreateReportFooterArea
                End If

                ' The percent bar is toggled once before building the document and once after the
                ' export, so the grid is exported with its bar state flipped and then put back.
                ' Finally keeps the two calls paired even when the export fails.
                If TienePercentBar() Then
                    MostrarOcultarPercentBar()
                    Try
                        link.CreateDocument()
                        link.ExportToXlsx(ExportFilePath, options)
                    Finally
                        MostrarOcultarPercentBar()
                    End Try
                Else
                    link.CreateDocument()
                    link.ExportToXlsx(ExportFilePath, options)
                End If
                ' Both objects are disposed once the export completes; the link is never reused.
                link.Dispose()
                ps.Dispose()

                ' The file is opened with the program associated with its extension, and only when
                ' it now exists.
                If File.Exists(ExportFilePath) Then
                    Process.Start(ExportFilePath)
                End If
            End If

        Catch ex As Exception
            ' Any failure, from the cast to the export, is shown as a plain message and ends the
            ' handler.
            MsgBox(ex.Message)
        End Try

    End Sub

#Region "Exportar a Xlsx"

    ''' <summary>
    ''' Draws the cube information text into the report footer of the exported document; sender is
    ''' the link, whose component, read late-bound, is the grid handed to GetFooterCube.
    ''' </summary>
    Public Sub printableComponentLink_CreateReportFooterArea(sender As Object, e As CreateAreaEventArgs)

        Dim TextoInformacionCubo As String = GetFooterCube(sender.component)

        ' Define the pie caption position.
        Dim tb As TextBrick = e.Graph.DrawString(TextoInformacionCubo, Color.Navy, New RectangleF(0, 0, 500, 40), BorderSide.None)
        ' The text is navy Arial 8, left-aligned through StringAlignment.Near, in a 500 by 40 area
        ' at the footer's top-left corner without borders.
        tb.Font = New Font("Arial", 8)
        tb.StringFormat = New BrickStringFormat(StringAlignment.Near)

    End Sub
#End Region

    ''' <summary>
    ''' CSV export follows the same dialog-and-open path as XLSX but calls the grid's own export,
    ''' with no options, no header switches, no cube footer and no percent bar handling.
    ''' </summary>
    Private Sub BtnExportCsv_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BtnExportCsv.ItemClick

        Try

            DevTab = XtraTab.SelectedTabPage
            If DevTab.Text = "Help" Then
                Exit Sub
            End If
            Dim PGrid = CType(DevTab.Controls(0), PivotGridControl)
            If PGrid IsNot Nothing Then
                Dim document As New SaveFileDialog
                document.DefaultExt = "csv"
                document.Filter = "CSV files (*.csv)|*.csv"
                document.InitialDirectory = GetSetting("360 Analyzer Tool", "USUARIO", "DirInformes", My.Computer.FileSystem.SpecialDirectories.MyDocuments)
                Dim ExportFilePath As String
                If document.ShowDialog = Windows.Forms.DialogResult.OK Then
                    ExportFilePath = document.FileName
                    SaveSetting("360 Analyzer Tool", "USUARIO", "DirInformes", IO.Path.GetDirectoryName(document.FileName))
                Else
                    Exit Sub
                End If

                PGrid.ExportToCsv(ExportFilePath)

                If File.Exists(ExportFilePath) Then
                    Process.Start(ExportFilePath)
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Same flow as the CSV handler, using the grid's PDF export.
    ''' </summary>
    Private Sub BtnExportPdf_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BtnExportPdf.ItemClick

        Try
            DevTab = XtraTab.SelectedTabPage
            If DevTab.Text = "Help" Then
                Exit Sub
            End If
            Dim PGrid = CType(DevTab.Controls(0), PivotGridControl)
            If PGrid IsNot Nothing Then
                Dim document As New SaveFileDialog
                document.DefaultExt = "pdf"
                document.Filter = "PDF files (*.pdf)|*.pdf"
                document.InitialDirectory = GetSetting("360 Analyzer Tool", "USUARIO", "DirInformes", My.Computer.FileSystem.SpecialDirectories.MyDocuments)
                Dim ExportFilePath As String
                If document.ShowDialog = Windows.Forms.DialogResult.OK Then
                    ExportFilePath = document.FileName
                    SaveSetting("360 Analyzer Tool", "USUARIO", "DirInformes", IO.Path.GetDirectoryName(document.FileName))
                Else
                    Exit Sub
                End If

                PGrid.ExportToPdf(ExportFilePath)

                If File.Exists(ExportFilePath) Then
                    Process.Start(ExportFilePath)
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Same flow as the CSV handler, using the grid's text export.
    ''' </summary>
    Private Sub BtnExportTxt_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BtnExportTxt.ItemClick

        Try

            DevTab = XtraTab.SelectedTabPage
            If DevTab.Text = "Help" Then
                Exit Sub
            End If
            Dim PGrid = CType(DevTab.Controls(0), PivotGridControl)
            If PGrid IsNot Nothing Then
                Dim document As New SaveFileDialog
                document.DefaultExt = "txt"
                document.Filter = "TXT files (*.txt)|*.txt"
                document.InitialDirectory = GetSetting("360 Analyzer Tool", "USUARIO", "DirInformes", My.Computer.FileSystem.SpecialDirectories.MyDocuments)
                Dim ExportFilePath As String
                If document.ShowDialog = Windows.Forms.DialogResult.OK Then
                    ExportFilePath = document.FileName
                    SaveSetting("360 Analyzer Tool", "USUARIO", "DirInformes", IO.Path.GetDirectoryName(document.FileName))
                Else
                    Exit Sub
                End If

                PGrid.ExportToText(ExportFilePath)

                If File.Exists(ExportFilePath) Then
                    Process.Start(ExportFilePath)
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' XLS counterpart of the XLSX handler: same options, header switches, footer and percent bar
    ''' handling, but with XlsExportOptions and ExportToXls.
    ''' </summary>
    Private Sub BtnExportXls_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BtnExportXls.ItemClick

        Try
            DevTab = XtraTab.SelectedTabPage
            If DevTab.Text = "Help" Then
                Exit Sub
            End If
            Dim PGrid = CType(DevTab.Controls(0), PivotGridControl)
            If PGrid IsNot Nothing Then
                Dim document As New SaveFileDialog
                document.DefaultExt = "xls"
                document.Filter = "XLS files (*.xls)|*.xls"
                document.InitialDirectory = GetSetting("360 Analyzer Tool", "USUARIO", "DirInformes", My.Computer.FileSystem.SpecialDirectories.MyDocuments)
                Dim ExportFilePath As String
                If document.ShowDialog = Windows.Forms.DialogResult.OK Then
                    ExportFilePath = document.FileName
                    SaveSetting("360 Analyzer Tool", "USUARIO", "DirInformes", IO.Path.GetDirectoryName(document.FileName))
                Else
                    Exit Sub
                End If

                Dim options As New XlsExportOptions
                If chkNativeMode.Checked Then
                    options.RawDataMode = True
                    options.ShowGridLines = True
                End If

                options.TextExportMode = DevExpress.XtraPrinting.TextExportMode.Value
                ' Replace removes .xls from the file name, so Sales.xls gives the sheet name
                ' Sales.
                options.SheetName = document.FileName.Substring(document.FileName.LastIndexOf("\") + 1).Replace(".xls", "")

                PGrid.OptionsPrint.PrintFilterHeaders = DevExpress.Utils.DefaultBoolean.False
                PGrid.OptionsPrint.PrintDataHeaders = DevExpress.Utils.DefaultBoolean.False
                If chkNombreColumnas.Checked Then
                    PGrid.OptionsPrint.PrintColumnHeaders = DevExpress.Utils.DefaultBoolean.True
                Else
                    PGrid.OptionsPrint.PrintColumnHeaders = DevExpress.Utils.DefaultBoolean.False
                End If

                Dim ps As New PrintingSystem()
                Dim link As New PrintableComponentLink()
                ps.Links.AddRange(New Object() {link})
                link.PrintingSystem = ps
                link.PrintingSystemBase = ps
                link.Component = PGrid
                If UserInfo.ExportInformacionCubo Then
                    AddHandler link.CreateReportFooterArea, AddressOf printableComponentLink_CreateReportFooterArea
                End If

                ' The percent bar is flipped for the document build and the export, then flipped
                ' back, also when the export fails.
                If TienePercentBar() Then
                    MostrarOcultarPercentBar()
                    Try
                        link.CreateDocument()
                        link.ExportToXls(ExportFilePath, options)
                    Finally
                        MostrarOcultarPercentBar()
                    End Try
                Else
                    link.CreateDocument()
                    link.ExportToXls(ExportFilePath, options)
                End If
                link.Dispose()
                ps.Dispose()

                If File.Exists(ExportFilePath) Then
                    Process.Start(ExportFilePath)
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Same flow as the CSV handler, using the grid's MHT export.
    ''' </summary>
    Private Sub BtnExportMht_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BtnExportMht.ItemClick

        Try
            DevTab = XtraTab.SelectedTabPage
            If DevTab.Text = "Help" Then
                Exit Sub
            End If
            Dim PGrid = CType(DevTab.Controls(0), PivotGridControl)
            If PGrid IsNot Nothing Then
                Dim document As New SaveFileDialog
                document.DefaultExt = "mht"
                document.Filter = "MHT files (*.mht)|*.mht"
                document.InitialDirectory = GetSetting("360 Analyzer Tool", "USUARIO", "DirInformes", My.Computer.FileSystem.SpecialDirectories.MyDocuments)
                Dim ExportFilePath As String
                If document.ShowDialog = Windows.Forms.DialogResult.OK Then
                    ExportFilePath = document.FileName
                    SaveSetting("360 Analyzer Tool", "USUARIO", "DirInformes", IO.Path.GetDirectoryName(document.FileName))
                Else
                    Exit Sub
                End If

                PGrid.ExportToMht(ExportFilePath)

                If File.Exists(ExportFilePath) Then
                    Process.Start(ExportFilePath)
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Same flow as the CSV handler, using the grid's RTF export.
    ''' </summary>
    Private Sub BtnExportRtf_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BtnExportRtf.ItemClick

        Try
            DevTab = XtraTab.SelectedTabPage
            If DevTab.Text = "Help" Then
                Exit Sub
            End If
            Dim PGrid = CType(DevTab.Controls(0), PivotGridControl)
            If PGrid IsNot Nothing Then
                Dim document As New SaveFileDialog
                document.DefaultExt = "rtf"
                document.Filter = "RTF files (*.rtf)|*.rtf"
                document.InitialDirectory = GetSetting("360 Analyzer Tool", "USUARIO", "DirInformes", My.Computer.FileSystem.SpecialDirectories.MyDocuments)
                Dim ExportFilePath As String
                If document.ShowDialog = Windows.Forms.DialogResult.OK Then
                    ExportFilePath = document.FileName
                    SaveSetting("360 Analyzer Tool", "USUARIO", "DirInformes", IO.Path.GetDirectoryName(document.FileName))
                Else
                    Exit Sub
                End If

                PGrid.ExportToRtf(ExportFilePath)

                If File.Exists(ExportFilePath) Then
                    Process.Start(ExportFilePath)
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Plain XLS export of the values table; ExportSinFormato shows its own save dialog, so no path
    ''' is asked for here.
    ''' </summary>
    Private Sub BtnExportXlsSinFormato_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BtnExportXlsSinFormato.ItemClick

        Try
            DevTab = XtraTab.SelectedTabPage
            If DevTab.Text = "Help" Then
                Exit Sub
            End If
            Dim PGrid = CType(DevTab.Controls(0), PivotGridControl)
            If PGrid IsNot Nothing Then

                ' The two MostrarOcultarPercentBar calls bracket the export as in the XLSX
                ' handler, so the table is built with the bar state flipped.
                If TienePercentBar() Then
                    MostrarOcultarPercentBar()
                    ExportSinFormato(PGrid, "XLS")
                    MostrarOcultarPercentBar()
                Else
                    ExportSinFormato(PGrid, "XLS")
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' XLSX variant of the plain export; only the format string passed to ExportSinFormato differs.
    ''' </summary>
    Private Sub BtnExportXlsxSinFormato_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BtnExportXlsxSinFormato.ItemClick

        Try
            DevTab = XtraTab.SelectedTabPage
            If DevTab.Text = "Help" Then
                Exit Sub
            End If
            Dim PGrid = CType(DevTab.Controls(0), PivotGridControl)
            If PGrid IsNot Nothing Then

                If TienePercentBar() Then
                    MostrarOcultarPercentBar()
                    ExportSinFormato(PGrid, "XLSX")
                    MostrarOcultarPercentBar()
                Else
                    ExportSinFormato(PGrid, "XLSX")
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

#Region "Exportar multiples dimensiones en pestañas"

    ''' <summary>
    ''' Asks for an XLS path and hands the grid, the path and the format XLS to
    ''' ExportMultiplePestañas; unlike the XLSX variant, it counts no filter fields first.
    ''' </summary>
    Private Sub BtnExportXlsMultiple_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BtnExportXlsMultiple.ItemClick

        Try
            DevTab = XtraTab.SelectedTabPage
            If DevTab.Text = "Help" Then
                Exit Sub
            End If
            Dim PGrid = CType(DevTab.Controls(0), PivotGridControl)
            If PGrid IsNot Nothing Then
                Dim document As New SaveFileDialog
                document.DefaultExt = "xls"
                document.Filter = "XLS files (*.xls)|*.xls"
                document.InitialDirectory = GetSetting("360 Analyzer Tool", "USUARIO", "DirInformes", My.Computer.FileSystem.SpecialDirectories.MyDocuments)
                Dim ExportFilePath As String
                If document.ShowDialog = Windows.Forms.DialogResult.OK Then
                    ExportFilePath = document.FileName
                    SaveSetting("360 Analyzer Tool", "USUARIO", "DirInformes", IO.Path.GetDirectoryName(document.FileName))
                Else
                    Exit Sub
                End If

                ExportMultiplePestañas(PGrid, ExportFilePath, "XLS")

            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    Private Sub BtnExportXlsxMultiple_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BtnExportXlsxMultiple.ItemClick

        Try
            DevTab = XtraTab.SelectedTabPage
            If DevTab.Text = "Help" Then
                Exit Sub
            End If
            Dim PGrid = CType(DevTab.Controls(0), PivotGridControl)
            If PGrid IsNot Nothing Then
                ' Counts the filter-area fields other than the one captioned INFORMATION_CUBE, and
                ' exactly one is required. For example, Region plus INFORMATION_CUBE counts 1 and
                ' passes, while Region and Year count 2 and are refused.
                Dim NumeroFiltros As Integer = 0
                For Each Campo As PivotGridField In PGrid.Fields
                    If Campo.Area = PivotArea.FilterArea And Campo.Caption <> "INFORMATION_CUBE" Then
                        NumeroFiltros += 1
                    End If
                Next
                ' The check runs before the save dialog, so no path is asked for and no folder
                ' setting is saved when the layout is refused.
                If NumeroFiltros = 0 Then
                    XtraMessageBox.Show("Tiene que haber una dimensión en filtros.", "360 Analyzer Tool", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                ElseIf NumeroFiltros > 1 Then
                    XtraMessageBox.Show("Tiene que haber una sóla dimensión en filtros.", "360 Analyzer Tool", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
                Dim document As New SaveFileDialog
                document.DefaultExt = "xlsx"
                document.Filter = "XLSX files (*.xlsx)|*.xlsx"
                document.InitialDirectory = GetSetting("360 Analyzer Tool", "USUARIO", "DirInformes", My.Computer.FileSystem.SpecialDirectories.MyDocuments)
                Dim ExportFilePath As String
                If document.ShowDialog = Windows.Forms.DialogResult.OK Then
                    ExportFilePath = document.FileName
                    SaveSetting("360 Analyzer Tool", "USUARIO", "DirInformes", IO.Path.GetDirectoryName(document.FileName))
                Else
                    Exit Sub
                End If

                ExportMultiplePestañas(PGrid, ExportFilePath, "XLSX")

            End If
        Catch ex As Exception
            ' This handler reports errors in a warning box with the application caption instead of
            ' MsgBox.
            XtraMessageBox.Show(ex.Message, "360 Analyzer Tool", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Uses the default instance of frmTopN_Totals: tipoForm is set before Show, and setting
    ''' TopMost after Show keeps the window above the others.
    ''' </summary>
    Private Sub BarBtnTopNvalues_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BarBtnTopNvalues.ItemClick
        frmTopN_Totals.tipoForm = "TOP_N"
        frmTopN_Totals.Show()
        frmTopN_Totals.TopMost = True

    End Sub

    ''' <summary>
    ''' Shows the cube information of the selected grid when it has a field named INFORMATION_CUBE,
    ''' passing that field's Tag as a string.
    ''' </summary>
    Private Sub btnPiePagina_ItemClick(sender As Object, e As ItemClickEventArgs) Handles btnPiePagina.ItemClick
        Dim esta = False
        DevTab = XtraTab.SelectedTabPage
        If DevTab.Text <> "Help" Then
            Dim PGrid = CType(DevTab.Controls(0), PivotGridControl)
            If PGrid IsNot Nothing Then
                ' The loop only sets the flag and does not stop at the first match; a grid without
                ' the field gets the No information message instead.
                For i As Integer = 0 To PGrid.Fields.Count - 1
                    If PGrid.Fields(i).FieldName = "INFORMATION_CUBE" Then
                        esta = True
                    End If
                Next
            End If
            If esta Then
                Dim ListadoFiltro As PivotGridField
                Dim strfiltro As String
                With PGrid
                    ' The field is looked up by name through the Fields indexer.
                    ListadoFiltro = .Fields("INFORMATION_CUBE")
                    strfiltro = CStr(ListadoFiltro.Tag)
                End With
                MostrarInformacionCubo(strfiltro)
                ' Whatever strfiltro holds after MostrarInformacionCubo returns is written back to
                ' the field's Tag.
                ListadoFiltro.Tag = strfiltro
            Else
                MsgBox("No information in this cube.", MsgBoxStyle.Information, "360 Analyzer Tool")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Scales the edit value of the fields listed in FlPorcentaje by 100, so 0.25 becomes 25. Other
    ''' fields, and a null e, are left alone. The method has no Handles clause, so it runs only
    ''' where it has been attached with AddHandler.
    ''' </summary>
    Private Sub PGrid_CustomEditValue(sender As Object, e As CustomEditValueEventArgs)

        If e IsNot Nothing AndAlso FlPorcentaje.Contains(e.DataField) Then
            e.Value = Convert.ToDouble(e.Value) * 100
        End If

    End Sub

    ''' <summary>
    ''' Exports the plain table of the grid's values: one column per row field, then one per cell
    ''' column (named by its column field values, and its data field when there are several), one row
    ''' per cell row. Totals and grand totals are left out, except the grand total that is the only
    ''' column (no column fields) or row (no row fields). format is "XLS" or "XLSX".
    ''' </summary>
    Public Sub ExportSinFormato(ByVal grid As PivotGridControl, ByVal format As String)
        ' format gives both the filter caption and the extension: XLSX yields XLSX files
        ' (*.xlsx)|*.xlsx.
        Dim ext As String = format.ToLower()
        Dim document As New SaveFileDialog
        document.DefaultExt = ext
        document.Filter = format & " files (*." & ext & ")|*." & ext
        document.InitialDirectory = GetSetting("360 Analyzer Tool", "USUARIO", "DirInformes", My.Computer.FileSystem.SpecialDirectories.MyDocuments)
        ' Cancelling ends the export before any folder setting is saved or any file is written.
        If document.ShowDialog <> Windows.Forms.DialogResult.OK Then Exit Sub
        Dim ExportFilePath As String = document.FileName
        SaveSetting("360 Analyzer Tool", "USUARIO", "DirInformes", IO.Path.GetDirectoryName(ExportFilePath))
        ' EscribirSinFormato writes the file, which is opened afterwards only if it exists.
        EscribirSinFormato(grid, ExportFilePath, format)
        If File.Exists(ExportFilePath) Then
            Process.Start(ExportFilePath)
        End If
    End Sub

    ''' <summary>Writes the plain table of ExportSinFormato to fichero, as XLSX when format is "XLSX", else XLS.</summary>
    Friend Sub EscribirSinFormato(ByVal grid As PivotGridControl, ByVal fichero As String, ByVal format As String)
        ' Each area's field list is read once; its order decides the order of the row-field
        ' columns and of the parts of each column header.
        Dim rowFields As List(Of PivotGridField) = grid.GetFieldsByArea(PivotArea.RowArea)
        Dim colFields As List(Of PivotGridField) = grid.GetFieldsByArea(PivotArea.ColumnArea)
        Dim dataFields As List(Of PivotGridField) = grid.GetFieldsByArea(PivotArea.DataArea)
        Dim filas As New List(Of Integer), columnas As New List(Of Integer)
        ' Rows are classified by the row value type of their first cell. Data rows are kept and
        ' total rows are dropped; the grand total row is kept only when there are no row fields,
        ' since it is then the only row.
        For r As Integer = 0 To grid.Cells.RowCount - 1
            Dim t As PivotGridValueType = grid.Cells.GetCellInfo(0, r).RowValueType
            If t = PivotGridValueType.Value OrElse (rowFields.Count = 0 AndAlso t = PivotGridValueType.GrandTotal) Then filas.Add(r)
        Next
        ' Columns follow the same rule, using the column value type of the cell in row 0.
        For c As Integer = 0 To grid.Cells.ColumnCount - 1
            Dim t As PivotGridValueType = grid.Cells.GetCellInfo(c, 0).ColumnValueType
            If t = PivotGridValueType.Value OrElse (colFields.Count = 0 AndAlso t = PivotGridValueType.GrandTotal) Then columnas.Add(c)
        Next

        Using book As New DevExpress.Spreadsheet.Workbook()
            Dim sheet As DevExpress.Spreadsheet.Worksheet = book.Worksheets(0)
            ' A new workbook already has its first sheet at Worksheets(0), so it is renamed Data
            ' rather than added.
            sheet.Name = "Data"
            ' Sheet row 0 holds the headers: the row field captions as given by ToString, then one
            ' header for each kept column.
            For i As Integer = 0 To rowFields.Count - 1
                sheet.Cells(0, i).Value = rowFields(i).ToString()
            Next
            For j As Integer = 0 To columnas.Count - 1
                ' Column headers are read from the cell in the first kept row; FirstOrDefault
                ' gives row 0 when no row was kept.
                Dim cell As PivotCellEventArgs = grid.Cells.GetCellInfo(columnas(j), filas.FirstOrDefault())
                Dim partes As New List(Of String)
                For Each f As PivotGridField In colFields
                    partes.Add(Convert.ToString(cell.GetFieldValue(f)))
                Next
                ' The data field name is added when several data fields share the columns or when
                ' there is no column field to name the column. For example, column fields Region
                ' and Channel with data fields Sales and Units give the header North | Retail |
                ' Sales, while a single data field gives North | Retail.
                If (dataFields.Count > 1 OrElse partes.Count = 0) AndAlso cell.DataField IsNot Nothing Then partes.Add(cell.DataField.ToString())
                sheet.Cells(0, rowFields.Count + j).Value = String.Join(" | ", partes)
            Next
            ' Data starts at sheet row 1: sheet row i + 1 is grid row filas(i), and its row-field
            ' values come from that row's first cell.
            For i As Integer = 0 To filas.Count - 1
                For k As Integer = 0 To rowFields.Count - 1
                    sheet.Cells(i + 1, k).Value = grid.Cells.GetCellInfo(0, filas(i)).GetFieldValue(rowFields(k))
                Next
                For j As Integer = 0 To columnas.Count - 1
                    Dim v As Object = grid.Cells.GetCellInfo(columnas(j), filas(i)).Value
                    ' Null and DBNull values leave the sheet cell empty instead of writing a
                    ' value.
                    If v IsNot Nothing AndAlso Not IsDBNull(v) Then sheet.Cells(i + 1, rowFields.Count + j).Value = v
                Next
            Next
            ' The cube information goes under the table when the user's option asks for it.
            If UserInfo.ExportInformacionCubo Then
                ' The footer text is split on CrLf with empty entries dropped, so blank lines take
                ' no sheet row.
                Dim lineas() As String = GetFooterCube(grid).Split(New String() {vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
                For i As Integer = 0 To lineas.Length - 1
                    ' With 5 data rows, the table fills sheet rows 1 to 5, row 6 stays blank, and
                    ' the first footer line goes to row 7 (filas.Count + 2) in column 0.
                    sheet.Cells(filas.Count + 2 + i, 0).Value = lineas(i)
                Next
            End If
            ' Only the exact string XLSX selects the Xlsx format; any other value, including
            ' lower-case xlsx, saves as Xls.
            book.SaveDocument(fichero, If(format = "XLSX", DevExpress.Spreadsheet.DocumentFormat.Xlsx, DevExpress.Spreadsheet.DocumentFormat.Xls))
        End Using
    End Sub

    ''' <summary>Rotates the selected tab's grid: the row fields go to the columns and the column fields to the rows.</summary>
    Private Sub BtnRotate_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BtnRotate.ItemClick
        ' PivotGridActual gives the grid to act on; Nothing ends the command.
        Dim PGrid As PivotGridControl = PivotGridActual()
        If PGrid Is Nothing Then Exit Sub
        ' Both lists are taken before any field moves, so the fields moved by the first loop are
        ' not moved back by the second.
        Dim filas As List(Of PivotGridField) = PGrid.GetFieldsByArea(PivotArea.RowArea)
        Dim columnas As List(Of PivotGridField) = PGrid.GetFieldsByArea(PivotArea.ColumnArea)
        ' BeginUpdate and EndUpdate wrap the moves so the grid lays itself out once, at the end.
        PGrid.BeginUpdate()
        For Each f As PivotGridField In filas
            f.Area = PivotArea.ColumnArea
        Next
        For Each f As PivotGridField In columnas
            f.Area = PivotArea.RowArea
        Next
        PGrid.EndUpdate()
    End Sub

    ''' <summary>
    ''' Collapses every expandable row and column value of the current grid; no grid means nothing
    ''' happens.
    ''' </summary>
    Private Sub BtnCollapse_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BtnCollapse.ItemClick
        Dim PGrid As PivotGridControl = PivotGridActual()
        If PGrid IsNot Nothing Then PGrid.CollapseAll()
    End Sub

    ''' <summary>
    ''' Expands every row and column value of the current grid; no grid means nothing happens.
    ''' </summary>
    Private Sub BtnExpand_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BtnExpand.ItemClick
        Dim PGrid As PivotGridControl = PivotGridActual()
        If PGrid IsNot Nothing Then PGrid.ExpandAll()
    End Sub

    ''' <summary>Sorts the rows by the values of the selected cell's column (largest first; again: smallest first).</summary>
    Private Sub BtnOrdenarAbajo_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BtnOrdenarAbajo.ItemClick
        ' True makes OrdenarPorCelda sort the row fields.
        OrdenarPorCelda(True)
    End Sub

    ''' <summary>Sorts the columns by the values of the selected cell's row.</summary>
    Private Sub BtnOrdenDer_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BtnOrdenDer.ItemClick
        ' False makes OrdenarPorCelda sort the column fields.
        OrdenarPorCelda(False)
    End Sub

    ''' <summary>
    ''' Sorts the row fields (porFilas) or the column fields by the summary of the selected cell's
    ''' data field, restricted to the selected cell's column (or row) values.
    ''' </summary>
    Private Sub OrdenarPorCelda(ByVal porFilas As Boolean)
        Dim PGrid As PivotGridControl = PivotGridActual()
        ' No grid, or a grid without cells, leaves nothing to sort.
        If PGrid Is Nothing OrElse PGrid.Cells.RowCount = 0 OrElse PGrid.Cells.ColumnCount = 0 Then Exit Sub
        Dim sel As Rectangle = PGrid.Cells.Selection
        ' A non-empty selection uses its top-left cell; otherwise the focused cell is used.
        Dim celda As Point = If(sel.Width > 0 AndAlso sel.Height > 0, sel.Location, PGrid.Cells.FocusedCell)
        Dim info As PivotCellEventArgs = PGrid.Cells.GetCellInfo(celda.X, celda.Y)
        ' Cells without a data field give no summary to sort by, so the command does nothing
        ' there.
        If info.DataField Is Nothing Then Exit Sub
        Dim campos As List(Of PivotGridField) = PGrid.GetFieldsByArea(If(porFilas, PivotArea.RowArea, PivotArea.ColumnArea))
        ' Sorting rows is limited to the cell's column field values, and sorting columns to its
        ' row field values. For example, a Sales cell under Region North sorts the row fields by
        ' Sales within North.
        Dim condiciones() As PivotGridField = If(porFilas, info.GetColumnFields(), info.GetRowFields())
        If campos.Count = 0 Then Exit Sub
        ' A second click on the same sort turns it round.
        Dim orden As PivotSortOrder = PivotSortOrder.Descending
        ' The toggle looks only at the first field's data field and order. A descending sort by
        ' the same data field becomes ascending, even when it was made from another cell; any
        ' other state starts descending.
        If campos(0).SortBySummaryInfo.Field Is info.DataField AndAlso campos(0).SortOrder = PivotSortOrder.Descending Then orden = PivotSortOrder.Ascending
        PGrid.BeginUpdate()
        ' Every field of the area gets the same data field, conditions and order, so all nesting
        ' levels sort alike.
        For Each f As PivotGridField In campos
            f.SortBySummaryInfo.Field = info.DataField
            ' Old conditions are cleared first, so earlier clicks do not add up.
            f.SortBySummaryInfo.Conditions.Clear()
            For Each c As PivotGridField In condiciones
                f.SortBySummaryInfo.Conditions.Add(New PivotGridFieldSortCondition(c, info.GetFieldValue(c)))
            Next
            f.SortOrder = orden
        Next
        PGrid.EndUpdate()
    End Sub

    ''' <summary>Removes every sort: the fields go back to their values in ascending order.</summary>
    Private Sub BtnQuitarOrden_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BtnQuitarOrden.ItemClick
        Dim PGrid As PivotGridControl = PivotGridActual()
        If PGrid Is Nothing Then Exit Sub
        PGrid.BeginUpdate()
        ' All fields of the grid are reset, whatever their area; Reset is called after the
        ' conditions are emptied.
        For Each f As PivotGridField In PGrid.Fields
            f.SortBySummaryInfo.Conditions.Clear()
            f.SortBySummaryInfo.Reset()
            f.SortOrder = PivotSortOrder.Ascending
        Next
        PGrid.EndUpdate()
    End Sub

    ''' <summary>Shows or hides the totals and grand totals of rows and columns.</summary>
    Private Sub btnTotals_ItemClick(sender As Object, e As ItemClickEventArgs) Handles btnTotals.ItemClick
        Dim PGrid As PivotGridControl = PivotGridActual()
        If PGrid Is Nothing Then Exit Sub
        ' Only ShowRowTotals is read, and all four options take its negation, so options that
        ' differed end up alike. For example, row totals shown with grand totals hidden leads to
        ' all four hidden.
        Dim mostrar As Boolean = Not PGrid.OptionsView.ShowRowTotals
        PGrid.BeginUpdate()
        PGrid.OptionsView.ShowRowTotals = mostrar
        PGrid.OptionsView.ShowColumnTotals = mostrar
        PGrid.OptionsView.ShowRowGrandTotals = mostrar
        PGrid.OptionsView.ShowColumnGrandTotals = mostrar
        PGrid.EndUpdate()
    End Sub
End Class
