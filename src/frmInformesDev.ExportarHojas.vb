' Exports the pivot grid on the selected tab page to Excel, to a cube file, or to a workbook with
' one sheet per value of a filter field, and switches percentage data fields between progress-bar
' and numeric display. Each entry point reads the current tab page into the shared DevTab field,
' skips the page captioned "Help", and treats the page's first control as the pivot grid. The
' multi-sheet export writes a full "General" export first. For each filter value it then narrows
' the filter, exports to a temp file and moves that file's sheet into the main workbook through
' Excel interop, and at the end it restores the filter values and the collapsed state. Progress
' bars are switched off around every document creation and switched back on afterwards, relying on
' MostrarOcultarPercentBar being a per-field toggle.
Imports System.IO
Imports System.Text
Imports DevExpress.Data
Imports DevExpress.XtraPrinting

Partial Public Class frmInformesDev
    Inherits DevExpress.XtraEditors.XtraForm

#Region "Exportación"

    ''' <summary>
    ''' Lets the user choose a file and exports the current grid to it, with the format taken from
    ''' the extension, then passes the file to SendMail. Any exception is shown in a message box and
    ''' does not propagate.
    ''' </summary>
    Private Sub BarButtonItem1_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem1.ItemClick
        Try
            DevTab = XtraTab.SelectedTabPage
            If DevTab.Text = "Help" Then Exit Sub
            ' The implicit conversion compiles only with Option Strict off; if the page's first
            ' control is not a pivot grid it throws, and the Catch below reports it.
            Dim grid As DevExpress.XtraPivotGrid.PivotGridControl = DevTab.Controls(0)
            If Not grid Is Nothing Then
                Dim dlg As New SaveFileDialog()

                dlg.DefaultExt = "xlsx,xls"
                dlg.Filter = "XLSX,XLS files (*.xlsx,*.xls)|*.xlsx;*.xls"
                ' The starting folder is the one remembered in the per-user settings by
                ' SaveSetting, falling back to My Documents when nothing has been stored yet.
                dlg.InitialDirectory = GetSetting("360 Analyzer Tool", "USUARIO", "DirInformes", My.Computer.FileSystem.SpecialDirectories.MyDocuments)

                If dlg.ShowDialog() = DialogResult.OK Then
                    Dim NombreFich As String = dlg.FileName
                    Microsoft.VisualBasic.SaveSetting("360 Analyzer Tool", "USUARIO", "DirInformes", System.IO.Path.GetDirectoryName(dlg.FileName))
                    ' Only the last four characters are compared. "a.xls" goes to the XLS export,
                    ' while "a.xlsx" ends in "xlsx" and, like any other extension, falls through
                    ' to XLSX.
                    If NombreFich.Substring(NombreFich.Length - 4, 4) = ".xls" Then
                        grid.ExportToXls(NombreFich)
                    Else
                        grid.ExportToXlsx(NombreFich)
                    End If
                    SendMail("", "", "", "", "", NombreFich, True)
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Saves the current grid to a cube file with SavePivotGridToFile, showing a wait cursor during
    ''' the save, and then passes the file to SendMail. Errors are shown with a critical icon.
    ''' </summary>
    Private Sub BarButtonItem2_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem2.ItemClick
        DevTab = XtraTab.SelectedTabPage
        If DevTab.Text = "Help" Then Exit Sub
        Dim dlg As New SaveFileDialog()
        dlg.DefaultExt = "pelravelCube"
        dlg.Filter = "Cube files (*.pelravelCube)|*.pelravelCube"
        dlg.InitialDirectory = GetSetting("360 Analyzer Tool", "USUARIO", "DirInformes", My.Computer.FileSystem.SpecialDirectories.MyDocuments)

        If dlg.ShowDialog() = DialogResult.OK Then
            Dim NombreFich As String = dlg.FileName
            Microsoft.VisualBasic.SaveSetting("360 Analyzer Tool", "USUARIO", "DirInformes", System.IO.Path.GetDirectoryName(dlg.FileName))
            Cursor.Current = Cursors.WaitCursor
            Try
                DevTab = XtraTab.SelectedTabPage
                If DevTab.Text = "Help" Then Exit Sub
                Dim grid As DevExpress.XtraPivotGrid.PivotGridControl = DevTab.Controls(0)
                If Not grid Is Nothing Then
                    grid.SavePivotGridToFile(NombreFich, True)
                    SendMail("", "", "", "", "", NombreFich, True)
                End If
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Critical, "360 Analyzer Tool")
                Cursor.Current = Cursors.Default
            End Try
            Cursor.Current = Cursors.Default
        End If
    End Sub
#End Region

    Private Sub btnMostrarPercentBar_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnMostrarPercentBar.ItemClick
        MostrarOcultarPercentBar()
    End Sub

    ''' <summary>
    ''' Returns True as soon as any data-area field whose caption contains "%" has an editor
    ''' attached, which MostrarOcultarPercentBar sets only in progress-bar mode. Unlike that method
    ''' it applies no caption exclusions. On the Help page it returns False without touching a grid.
    ''' </summary>
    Public Function tienePercentBar() As Boolean
        Dim tiene As Boolean = False
        DevTab = XtraTab.SelectedTabPage
        If DevTab.Text <> "Help" Then
            Dim grid As DevExpress.XtraPivotGrid.PivotGridControl = DevTab.Controls(0)
            grid.BeginUpdate()
            Dim col As List(Of DevExpress.XtraPivotGrid.PivotGridField) = grid.GetFieldsByArea(DevExpress.XtraPivotGrid.PivotArea.DataArea)
            For Each g As DevExpress.XtraPivotGrid.PivotGridField In col
                If g.Caption.Contains("%") Then
                    If Not g.FieldEdit Is Nothing Then
                        tiene = True
                        Exit For
                    End If
                End If
            Next
            grid.EndUpdate()
        End If
        Return tiene
    End Function
    ''' <summary>
    ''' Toggles each percentage data field on its own: a field with no editor gets a new
    ''' progress-bar repository item and a "{0}%" format, and a field with an editor loses it and
    ''' gets "#,0.00%". Calling the method twice therefore returns every field to its starting
    ''' state, and the export code relies on this to disable bars and then restore them. Fields
    ''' whose captions contain the excluded GAP or "% ^ aa." texts are never changed.
    ''' </summary>
    Public Sub MostrarOcultarPercentBar()

        DevTab = XtraTab.SelectedTabPage
        If DevTab.Text <> "Help" Then
            Dim grid As DevExpress.XtraPivotGrid.PivotGridControl = DevTab.Controls(0)
            grid.BeginUpdate()
            Dim col As List(Of DevExpress.XtraPivotGrid.PivotGridField) = grid.GetFieldsByArea(DevExpress.XtraPivotGrid.PivotArea.DataArea)
            For Each g As DevExpress.XtraPivotGrid.PivotGridField In col
                If g.Caption.Contains("%") And Not g.Caption.Contains("% ^ aa.") And Not g.Caption.Contains("% ^ aa. VO") And Not g.Caption.Contains("GAP MSDSC%") And Not g.Caption.Contains("GAP MSBEST%") Then
                    If g.FieldEdit Is Nothing Then
                        g.CellFormat.FormatString = "{0}%"
                        g.CellFormat.FormatType = DevExpress.Utils.FormatType.Custom

                        Dim rs As New DevExpress.XtraEditors.Repository.RepositoryItemProgressBar

                        g.FieldEdit = rs
                        ' FlPorcentaje, the form-level list, receives the field each time the
                        ' field is switched into bar mode.
                        FlPorcentaje.Add(g)
                        With rs
                            .DisplayFormat.FormatString = "{0}%"
                            .DisplayFormat.FormatType = DevExpress.Utils.FormatType.Custom
                            .Name = "RiPb1"
                            .ShowTitle = True
                        End With
                        ' Registering the item in the grid's RepositoryItems makes the grid hold
                        ' the editor that the field's FieldEdit now points to.
                        grid.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {rs})

                        ' Removing before adding keeps a single subscription of
                        ' PGrid_CustomEditValue no matter how many times fields are toggled.
                        ' RemoveHandler on a handler that is not attached does nothing.
                        RemoveHandler grid.CustomEditValue, AddressOf PGrid_CustomEditValue
                        AddHandler grid.CustomEditValue, AddressOf PGrid_CustomEditValue
                    Else
                        g.FieldEdit = Nothing

                        g.CellFormat.FormatString = "#,0.00%"
                        g.CellFormat.FormatType = DevExpress.Utils.FormatType.Custom

                        RemoveHandler grid.CustomEditValue, AddressOf PGrid_CustomEditValue
                        AddHandler grid.CustomEditValue, AddressOf PGrid_CustomEditValue
                    End If
                End If
            Next
            grid.EndUpdate()
            ' Best-fit failures are swallowed so that a layout error cannot undo or abort the
            ' toggle that has already been applied.
            Try
                grid.BestFitColumnArea()
                grid.BestFitRowArea()
            Catch ex As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Builds one Excel workbook from the grid: a "General" sheet with the grid as it stands, plus
    ''' one sheet per visible value of the single filter-area field. The format argument "XLSX"
    ''' selects XLSX export, and any other value selects XLS. Excel stays open and visible with the
    ''' saved workbook once the export succeeds.
    ''' </summary>
    Public Sub ExportMultiplePestañas(ByVal grid As DevExpress.XtraPivotGrid.PivotGridControl, ByVal file As String, ByVal formato As String)
        ' Excel is started before validation, so every early exit and the Catch call Quit.
        Dim xl As New Microsoft.Office.Interop.Excel.Application
        Try
            Dim x As Integer = 0,
                datafilter As DevExpress.XtraPivotGrid.PivotGridField = Nothing
            ' The export is split by exactly one visible filter-area field, ignoring
            ' INFORMATION_CUBE. With none or with two or more, the user is told, Excel is quit and
            ' nothing is exported.
            For Each f As DevExpress.XtraPivotGrid.PivotGridField In grid.Fields
                If f.Area = DevExpress.XtraPivotGrid.PivotArea.FilterArea And f.Caption <> "INFORMATION_CUBE" And f.Visible Then
                    x = x + 1
                    datafilter = f
                End If
            Next
            If x = 0 Then
                MsgBox("Tiene que haber una dimensión en filtros.", MsgBoxStyle.Information, "360 Analyzer Tool")
                xl.Quit()
                Exit Sub
            ElseIf x > 1 Then
                MsgBox("Tiene que haber una sóla dimensión en filtros.", MsgBoxStyle.Information, "360 Analyzer Tool")
                xl.Quit()
                Exit Sub
            End If
            ' The values are copied into an array before the loop rewrites FilterValues, and the
            ' same array is used to restore the filter at the end. With no visible values the
            ' array is empty (0 To -1) and the per-value loop does not run.
            Dim values(0 To datafilter.GetVisibleValues.Count - 1) As Object
            For i As Integer = 0 To datafilter.GetVisibleValues.Count - 1
                values(i) = datafilter.GetVisibleValues(i)
            Next

            ' The progress maximum is the value count plus one (UBound + 2); for example, three
            ' values give 4.
            MostrarProgressBar("360 Analyzer Tool", "Exportando a multiples hojas...", UBound(values) + 2, Me, 0, False)
            PerformStep("Exportando en diferentes hojas")

            Dim xlsxOptions As XlsxExportOptions = New DevExpress.XtraPrinting.XlsxExportOptions
            ' TextExportMode.Value writes cell values rather than their formatted display text.
            xlsxOptions.TextExportMode = TextExportMode.Value
            grid.OptionsPrint.PrintFilterHeaders = DevExpress.Utils.DefaultBoolean.False
            grid.OptionsPrint.PrintDataHeaders = DevExpress.Utils.DefaultBoolean.False
            If chkNombreColumnas.Checked Then
                grid.OptionsPrint.PrintColumnHeaders = DevExpress.Utils.DefaultBoolean.True
            Else
                grid.OptionsPrint.PrintColumnHeaders = DevExpress.Utils.DefaultBoolean.False
            End If

            Dim xlsOptions As XlsExportOptions = New DevExpress.XtraPrinting.XlsExportOptions
            xlsOptions.TextExportMode = TextExportMode.Value
            grid.OptionsPrint.PrintFilterHeaders = DevExpress.Utils.DefaultBoolean.False
            grid.OptionsPrint.PrintDataHeaders = DevExpress.Utils.DefaultBoolean.False
            If chkNombreColumnas.Checked Then
                grid.OptionsPrint.PrintColumnHeaders = DevExpress.Utils.DefaultBoolean.True
            Else
                grid.OptionsPrint.PrintColumnHeaders = DevExpress.Utils.DefaultBoolean.False
            End If
            Dim mstream As MemoryStream = New MemoryStream
            mstream.Dispose()
            mstream = New MemoryStream()
            ' The expand/collapse state is captured once so that it can be reapplied after each
            ' filter change and at the end, keeping every sheet's layout the same as the original
            ' grid's.
            grid.SaveCollapsedStateToStream(mstream)

            Dim printingSystem As DevExpress.XtraPrinting.PrintingSystem = New DevExpress.XtraPrinting.PrintingSystem()
            ' The link wraps the grid as a printable component of its own PrintingSystem;
            ' CreateDocument builds the document that the ExportToXls or ExportToXlsx call writes.
            Dim printableComponentLink As PrintableComponentLink = New PrintableComponentLink()

            printingSystem.Links.AddRange(New Object() {printableComponentLink})

            printableComponentLink.PrintingSystem = printingSystem
            printableComponentLink.PrintingSystemBase = printingSystem
            printableComponentLink.Component = grid

            If chkNativeMode.Checked Then
                ' Native mode exports raw data with grid lines and never adds the parameter
                ' footer.
                xlsxOptions.RawDataMode = True
                xlsxOptions.ShowGridLines = True
                xlsxOptions.TextExportMode = TextExportMode.Value

                xlsOptions.RawDataMode = True
                xlsOptions.ShowGridLines = True
                xlsOptions.TextExportMode = TextExportMode.Value

                grid.OptionsPrint.PrintFilterHeaders = DevExpress.Utils.DefaultBoolean.False
                grid.OptionsPrint.PrintDataHeaders = DevExpress.Utils.DefaultBoolean.False
                If chkNombreColumnas.Checked Then
                    grid.OptionsPrint.PrintColumnHeaders = DevExpress.Utils.DefaultBoolean.True
                Else
                    grid.OptionsPrint.PrintColumnHeaders = DevExpress.Utils.DefaultBoolean.False
                End If
            Else
                'Añadir el footer con los parámetros introducidos por el usuario solo si no es modo nativo y tiene permiso para exportar imformación el cubo.
                If UserInfo.ExportInformacionCubo Then
                    AddHandler printableComponentLink.CreateReportFooterArea, AddressOf printableComponentLink_CreateReportFooterArea
                End If

            End If

            If formato = "XLSX" Then
                ' Bars are turned off for the export because they are editor-drawn cells. Finally
                ' turns them back on even if the export throws.
                If tienePercentBar() Then
                    MostrarOcultarPercentBar()
                    Try
                        printableComponentLink.CreateDocument()
                        printableComponentLink.ExportToXlsx(file, xlsxOptions)
                    Finally
                        MostrarOcultarPercentBar()
                    End Try
                Else
                    printableComponentLink.CreateDocument()
                    printableComponentLink.ExportToXlsx(file, xlsxOptions)
                End If
            Else
                If tienePercentBar() Then
                    MostrarOcultarPercentBar()
                    Try
                        printableComponentLink.CreateDocument()
                        printableComponentLink.ExportToXls(file, xlsOptions)
                    Finally
                        MostrarOcultarPercentBar()
                    End Try
                Else
                    printableComponentLink.CreateDocument()
                    printableComponentLink.ExportToXls(file, xlsOptions)
                End If
            End If

            ' The file just written is reopened in Excel, and its first sheet becomes the
            ' "General" sheet that the per-value sheets are appended after.
            Dim workbook As Microsoft.Office.Interop.Excel.Workbook = xl.Workbooks.Open(file)
            workbook.Sheets(1).name = "General"
            For i As Integer = 0 To UBound(values)
                PerformStep("Exportando en diferentes hojas")
                grid.BeginUpdate()
                Try
                    Application.DoEvents()
                    ' The filter is reduced to exactly one included value. The DoEvents calls let
                    ' the UI process messages between the individual changes.
                    datafilter.FilterValues.Clear()
                    Application.DoEvents()
                    datafilter.FilterValues.Add(values(i))
                    Application.DoEvents()
                    datafilter.FilterValues.FilterType = DevExpress.XtraPivotGrid.PivotFilterType.Included
                    Application.DoEvents()
                    grid.Refresh()
                    Application.DoEvents()
                    grid.RefreshData()
                    Application.DoEvents()
                Finally
                    grid.EndUpdate()
                End Try
                ' The stream is rewound before every load because the previous load leaves its
                ' position at the end.
                mstream.Seek(0, SeekOrigin.Begin)
                grid.LoadCollapsedStateFromStream(mstream)

                Application.DoEvents()

                Dim printingSystem2 As DevExpress.XtraPrinting.PrintingSystem = New DevExpress.XtraPrinting.PrintingSystem()
                Dim printableComponentLink2 As PrintableComponentLink = New PrintableComponentLink()

                printingSystem2.Links.AddRange(New Object() {printableComponentLink2})

                printableComponentLink2.PrintingSystem = printingSystem2
                printableComponentLink2.PrintingSystemBase = printingSystem2
                printableComponentLink2.Component = grid

                If Not chkNativeMode.Checked Then
                    'Añadir el footer con los parámetros introducidos por el usuario solo si no es modo nativo y tiene permiso para exportar imformación el cubo.
                    If UserInfo.ExportInformacionCubo Then
                        AddHandler printableComponentLink2.CreateReportFooterArea, AddressOf printableComponentLink_CreateReportFooterArea
                    End If
                End If

                ' PathTemp is a form-level field; the temp folder under My Documents is created
                ' when it is missing.
                PathTemp = My.Computer.FileSystem.SpecialDirectories.MyDocuments + "\PELRAVEL\360 Analyzer Tool\" + "temp\"
                If Not My.Computer.FileSystem.DirectoryExists(PathTemp) Then My.Computer.FileSystem.CreateDirectory(PathTemp)
                ' Str adds a leading space for non-negative numbers, so i = 0 with "XLSX" gives
                ' "temp 0.XLSX".
                Dim file2 As String = PathTemp + "temp" + Str(i) + "." + formato

                If formato = "XLSX" Then
                    If tienePercentBar() Then
                        MostrarOcultarPercentBar()
                        Try
                            printableComponentLink2.CreateDocument()
                            printableComponentLink2.ExportToXlsx(file2, xlsxOptions)
                        Finally
                            MostrarOcultarPercentBar()
                        End Try
                    Else
                        printableComponentLink2.CreateDocument()
                        printableComponentLink2.ExportToXlsx(file2, xlsxOptions)
                    End If
                Else
                    If tienePercentBar() Then
                        MostrarOcultarPercentBar()
                        Try
                            printableComponentLink2.CreateDocument()
                            printableComponentLink2.ExportToXls(file2, xlsOptions)
                        Finally
                            MostrarOcultarPercentBar()
                        End Try
                    Else
                        printableComponentLink2.CreateDocument()
                        printableComponentLink2.ExportToXls(file2, xlsOptions)
                    End If
                End If

                ' Opens the temp export and moves its first sheet to the end of the main workbook
                ' by passing only the After argument.
                xl.Workbooks.Open(file2).Sheets(1).Move(, workbook.Sheets(workbook.Sheets.Count))
                ' Sheet names are cut to 30 characters and "/" becomes "-" to stay within Excel's
                ' naming rules; for example, a 40-character value keeps its first 30 characters,
                ' and "A/B" becomes "A-B".
                If values(i).ToString.Length > 30 Then
                    CType(workbook.Sheets(workbook.Sheets.Count), Microsoft.Office.Interop.Excel.Worksheet).Name = values(i).Substring(0, 30).ToString.Replace("/", "-")
                Else
                    CType(workbook.Sheets(workbook.Sheets.Count), Microsoft.Office.Interop.Excel.Worksheet).Name = values(i).ToString.Replace("/", "-")
                End If
                ' The temp file is deleted once its sheet has been moved into the main workbook.
                If System.IO.File.Exists(file2) Then System.IO.File.Delete(file2)
            Next
            ' Selecting the first sheet makes the workbook open on "General".
            xl.Workbooks(1).Sheets(1).select()

            ' The workbook is saved before Excel is shown, so the user sees the stored result.
            workbook.Save()
            xl.Visible = True
            PerformStep("Terminando proceso de exportación")
            grid.BeginUpdate()
            ' Puts back every snapshotted value as included and reloads the original collapsed
            ' state inside one update batch.
            datafilter.FilterValues.Clear()
            For i As Integer = 0 To UBound(values)
                datafilter.FilterValues.Add(values(i))
            Next
            datafilter.FilterValues.FilterType = DevExpress.XtraPivotGrid.PivotFilterType.Included
            mstream.Seek(0, SeekOrigin.Begin)
            grid.LoadCollapsedStateFromStream(mstream)
            grid.EndUpdate()
            frmProgressDialog.Close()
        Catch ex As Exception
            ' On failure, Excel is quit and the progress dialog is closed before the message is
            ' shown.
            xl.Quit()
            xl = Nothing
            frmProgressDialog.Close()
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Builds a column label for a cell by appending each column field's value followed by
    ''' separatorString. When there are several data fields the data field name is appended;
    ''' otherwise the trailing separator is removed. For a grand-total column, when the cell column
    ''' count equals the data-field count it returns data field y's name instead. With separator
    ''' ";", values "North" and "Q1" and one data field, the result is "North;Q1".
    ''' </summary>
    Private Function GetColumnFieldValueText(pivotGrid As DevExpress.XtraPivotGrid.PivotGridControl, cellInfo As DevExpress.XtraPivotGrid.PivotCellEventArgs, Optional y As Integer = 0) As String

        Dim sb As StringBuilder = New StringBuilder()
        Dim dataFields As List(Of DevExpress.XtraPivotGrid.PivotGridField) = pivotGrid.GetFieldsByArea(DevExpress.XtraPivotGrid.PivotArea.DataArea)
        If cellInfo.ColumnValueType = DevExpress.XtraPivotGrid.PivotGridValueType.GrandTotal Then
            If pivotGrid.Cells.ColumnCount <> dataFields.Count Then
                ' Jumping past the loop leaves sb empty, so the result is either the data field
                ' name or an empty string.
                GoTo SharedEnding
            End If
            sb.Append(dataFields(y).ToString())
            Return sb.ToString
        End If

        For Each f As DevExpress.XtraPivotGrid.PivotGridField In cellInfo.GetColumnFields()
            sb.Append(cellInfo.GetFieldValue(f))
            sb.Append(Me.separatorString)
        Next f
SharedEnding:
        If (pivotGrid.GetFieldsByArea(DevExpress.XtraPivotGrid.PivotArea.DataArea).Count > 1) Then
            sb.Append(cellInfo.DataField)
        ElseIf sb.Length > 0 Then
            sb.Remove(sb.Length - Me.separatorString.Length, Me.separatorString.Length)
        End If
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Text placed between column field values by GetColumnFieldValueText; its length is also used
    ''' to strip the final separator.
    ''' </summary>
    Private separatorString As String

End Class
