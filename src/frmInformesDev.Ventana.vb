' Handles the report window's pivot-grid tabs: it colours certain data cells and formats percent
' fields. It also opens charts, shows the cube information or prints it as a footer, and saves,
' exports, prints or e-mails the selected tab's grid. Most handlers read the selected tab page
' into the shared DevTab field, skip a tab titled "Help", and treat the tab's first control as the
' pivot grid; PivotGridActual wraps that lookup. Cube information is one string whose entries are
' separated by Chr(169), with Chr(170) between an entry's name and value. The exports share the
' remembered "DirInformes" folder setting, and Load registers application-wide error handlers that
' FormClosed removes.
Imports System.IO
Imports System.Net.Mail
Imports System.Threading
Imports DevExpress.XtraGrid
Imports DevExpress.Utils
Imports DevExpress.XtraBars
Imports DevExpress.XtraPivotGrid
Imports System.Runtime.InteropServices
Imports DevExpress.XtraCharts
Imports DevExpress.XtraEditors
Imports Microsoft.Win32

Partial Public Class frmInformesDev
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Splitter position as a fraction of the form height, taken in Load; a splitter at 300 in a
    ''' 600-high form gives 0.5.
    ''' </summary>
    Private porcSplit As Double
    ' The Wingdings font of the "Gr" cells, made once and shared by every cell draw.
    Private Shared ReadOnly FuenteGr As New Font("Wingdings", 14, FontStyle.Bold)
    Friend WithEvents chkNombreColumnas As DevExpress.XtraBars.BarCheckItem
    Friend WithEvents chkExportInformacionCubo As DevExpress.XtraBars.BarCheckItem
    Friend WithEvents chkLeyend As CheckEdit

    ''' <summary>
    ''' Colours a pivot cell by the name of its data field: positive values green, negative red,
    ''' zero navy for "Dif. Cuotas" and "GOP". "Gr" cells get a centred Wingdings glyph whose colour
    ''' depends on which of three characters it shows. Any exception, such as display text that does
    ''' not convert to a number, is swallowed, so the cell keeps its default look.
    ''' </summary>
    Public Sub Pgrid_CustomDrawCell(ByVal sender As Object, ByVal e As PivotCustomDrawCellEventArgs)
        Try

            ' Para la diferencia de cuotas 
            If e.DataField.ToString = "Dif. Cuotas" Then
                ' The " p" suffix is stripped before conversion, so "-2 p" becomes -2 and the cell
                ' is painted red; the conversion follows the current culture's number format.
                Dim value As Double = CType(e.DisplayText.Replace(" p", ""), Double)
                If value > 0 Then
                    e.Appearance.ForeColor = Color.FromArgb(0, 170, 0)
                ElseIf value < 0 Then
                    e.Appearance.ForeColor = Color.FromArgb(187, 0, 0)
                Else
                    e.Appearance.ForeColor = Color.FromArgb(0, 0, 128)
                End If
            End If

            ' Para el G.O.P
            If e.DataField.ToString = "GOP" Then

                ' Here the display text is converted unchanged, so it must already be a plain
                ' number in the current culture.
                Dim value As Double = CType(e.DisplayText, Double)
                If value > 0 Then
                    e.Appearance.ForeColor = Color.FromArgb(0, 170, 0)
                ElseIf value < 0 Then
                    e.Appearance.ForeColor = Color.FromArgb(187, 0, 0)
                Else
                    e.Appearance.ForeColor = Color.FromArgb(0, 0, 128)
                End If
            End If

            'Para las graficas por cuotas
            If e.DataField.ToString = "Gr" Then
                ' Reusing the shared font avoids creating a Font object on every cell draw.
                e.Appearance.Font = FuenteGr
                e.Appearance.TextOptions.HAlignment = HorzAlignment.Center

                ' The comparisons below need the display text to be exactly one character; any
                ' other text keeps the font and alignment but the default colour.
                Dim value As String = e.DisplayText

                If value = Chr(241) Then
                    e.Appearance.ForeColor = Color.FromArgb(0, 170, 0)
                ElseIf value = Chr(242) Then
                    e.Appearance.ForeColor = Color.FromArgb(187, 0, 0)
                ElseIf value = Chr(243) Then
                    e.Appearance.ForeColor = Color.FromArgb(0, 0, 128)
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Gives every data-area field of the selected grid whose caption contains "%" a percentage
    ''' format, except captions containing "% ^ aa.". The "%" custom format multiplies by 100, so
    ''' 0.125 shows as "12.50%". BeginUpdate and EndUpdate bracket the loop so the grid redraws
    ''' once.
    ''' </summary>
    Private Sub FormatearPercentsInCube()
        Dim pgrid As Devexpress.XtraPivotGrid.PivotGridControl = Nothing
        DevTab = XtraTab.SelectedTabPage

        If DevTab.Text <> "Help" Then
            pgrid = DevTab.Controls(0)
            If Not pgrid Is Nothing Then
                pgrid.BeginUpdate()
                Dim lstSelected As List(Of PivotGridField) = pgrid.GetFieldsByArea(PivotArea.DataArea)
                For Each fld As PivotGridField In lstSelected
                    If fld.Caption.Contains("%") And Not fld.Caption.Contains("% ^ aa.") And Not fld.Caption.Contains("% ^ aa. VO") Then
                        fld.CellFormat.FormatString = "#,0.00%"
                        fld.CellFormat.FormatType = FormatType.Custom
                    End If
                Next
                pgrid.EndUpdate()
            End If
        End If
    End Sub
    ''' <summary>
    ''' One handler for the six chart menu items. The item caption picks a code: 1 to 3 choose a
    ''' ChartFX gallery (lines, bars, pie), and 4 to 6 choose bubble type 1 to 3. An unrecognised
    ''' caption leaves before the selected tab is read. The chart is built from the selected grid
    ''' and the tab title, and the chart form is then brought to the front.
    ''' </summary>
    Private Sub CmenuClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnLines.ItemClick, BtnBars.ItemClick, BtnRadio.ItemClick, BtnArea.ItemClick, BtnVolume.ItemClick, BtnPies.ItemClick
        Dim TipoGraf As ChartFX.WinForms.Gallery
        Dim TipoBurbuja As Integer
        Dim Valor As Integer
        Dim pgrid As Devexpress.XtraPivotGrid.PivotGridControl

        'Control de que se quiere sacar
        Select Case CType(e, DevExpress.XtraBars.ItemClickEventArgs).Item.Caption
            Case "Lines"
                Valor = 1
                TipoGraf = ChartFX.WinForms.Gallery.Lines
            Case "Bars"
                Valor = 2
                TipoGraf = ChartFX.WinForms.Gallery.Bar
            Case "Pies"
                Valor = 3
                TipoGraf = ChartFX.WinForms.Gallery.Pie
            Case "By radio difference."
                Valor = 4
                TipoBurbuja = 1
            Case "By area difference."
                Valor = 5
                TipoBurbuja = 2
            Case "By volume difference."
                Valor = 6
                TipoBurbuja = 3
            Case Else
                Exit Sub
        End Select

        DevTab = XtraTab.SelectedTabPage
        If DevTab.Text <> "Help" Then
            pgrid = DevTab.Controls(0)
            If Not pgrid Is Nothing Then
                Select Case Valor
                    Case 1, 2, 3
                        ChartFxDev.Generar_GraficoDev(pgrid, DevTab.Text, TipoGraf)
                        frmChartfx.Focus()
                    Case 4, 5, 6
                        ChartFxDev.Grafico_BurbujaDev(pgrid, DevTab.Text, TipoBurbuja)
                        frmChartfx.Focus()
                End Select
            End If
        End If
    End Sub
    ''' <summary>
    ''' Turns the cube information string into a two-column table. Each Chr(169) entry is split at
    ''' Chr(170) into name and value, and entries with an empty name are skipped. For example "A"
    ''' Chr(170) "1" Chr(169) "B" Chr(170) "2" gives rows (A, 1) and (B, 2). The table is shown in
    ''' frmFiltros as a modal dialog; with no rows, only a message is shown.
    ''' </summary>
    Private Sub MostrarInformacionCubo(ByRef cubeInfo As String)
        Dim Grid As New GridControl
        Dim oTable As New DataTable("INFO")

        oTable.Columns.Add("Data", GetType(String))
        oTable.Columns.Add("Value", GetType(String))

        Dim arrPartsCube() As String = cubeInfo.Split(Chr(169))
        Dim i As Integer
        For i = 0 To arrPartsCube.Length - 1
            Dim pathCube() As String = arrPartsCube(i).Split(Chr(170))
            If pathCube(0) <> "" Then
                oTable.Rows.Add(pathCube(0), pathCube(1))
            End If
        Next

        If oTable.Rows.Count > 0 Then
            Grid.DataSource = oTable
            Grid.RefreshDataSource()

            frmFiltros.GridInfo = Grid
            frmFiltros.ShowDialog()
        Else
            MsgBox("There is not more information for this cube.", MsgBoxStyle.Information, "360 Analyzer Tool")
        End If
    End Sub
    ''' <summary>
    ''' Maps 1 to 12 to English month names; any other number gives "UnKnown".
    ''' </summary>
    Private Function TraducirMes(ByVal numMes As Integer) As String
        Select Case numMes
            Case 1
                Return "January"
            Case 2
                Return "February"
            Case 3
                Return "March"
            Case 4
                Return "April"
            Case 5
                Return "May"
            Case 6
                Return "June"
            Case 7
                Return "July"
            Case 8
                Return "August"
            Case 9
                Return "September"
            Case 10
                Return "October"
            Case 11
                Return "November"
            Case 12
                Return "December"
            Case Else
                Return "UnKnown"
        End Select
    End Function
    ''' <summary>
    ''' Builds the footer text from the Tag of the grid's INFORMATION_CUBE field: a "Filters" line,
    ''' then "name: value" pairs each followed by four spaces. Only entries with exactly two parts,
    ''' both non-empty, are used. If the lookup or the Tag fails, the catch returns an empty string.
    ''' </summary>
    Private Function GetFooterCube(ByVal grid As PivotGridControl) As String
        Try
            Dim strRes As String = "Filters" & vbCrLf
            Dim arrPartsCube() As String = grid.Fields.Item("INFORMATION_CUBE").Tag.ToString().Split(Chr(169))
            Dim i As Integer
            For i = 0 To arrPartsCube.Length - 1
                Dim pathCube() As String = arrPartsCube(i).Split(Chr(170))
                If pathCube.Length = 2 Then
                    If pathCube(0) <> "" And pathCube(1) <> "" Then
                        ' A name made only of spaces is joined to its value with a space instead
                        ' of ": ".
                        If pathCube(0).Replace(" ", "") <> "" Then
                            strRes = strRes & pathCube(0) & ": " & pathCube(1) & "    "
                        Else
                            strRes = strRes & pathCube(0) & " " & pathCube(1) & "    "
                        End If
                        ' The test is on the whole string, so once it passes 150 characters every
                        ' later entry also ends in a line break, and the rest appear one per line.
                        If strRes.Length > 150 Then
                            strRes = strRes & vbCrLf
                        End If
                    End If
                End If
            Next
            Return strRes
        Catch ex As Exception
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Removes the handlers added in Load, so a closed form no longer receives application-wide
    ''' exceptions.
    ''' </summary>
    Private Sub frmInformesDev_FormClosed(sender As Object, e As FormClosedEventArgs)
        RemoveHandler AppDomain.CurrentDomain.UnhandledException, AddressOf GLOBALERRORHANDLER
        RemoveHandler Application.ThreadException, AddressOf THREADERRORHANDLER
    End Sub
    Private Sub frmInformes2_FormClosing(sender As Object, e As FormClosingEventArgs)

    End Sub
    ''' <summary>
    ''' Registered on load for unhandled exceptions: the user is shown the error.
    ''' </summary>
    Private Sub GLOBALERRORHANDLER(ByVal sender As Object, ByVal args As UnhandledExceptionEventArgs)
        MsgBox(CType(args.ExceptionObject, Exception).Message, MsgBoxStyle.Critical, "360 Analyzer Tool")
    End Sub
    ''' <summary>
    ''' Receives exceptions raised on Windows Forms UI threads and shows only the message.
    ''' </summary>
    Private Sub THREADERRORHANDLER(ByVal sender As Object, ByVal args As ThreadExceptionEventArgs)
        MsgBox(args.Exception.Message, MsgBoxStyle.Critical, "360 Analyzer Tool")
    End Sub
    ''' <summary>
    ''' Registers both error handlers before anything else and sets up the chart for series
    ''' hit-testing and selection. It then puts the product version in the caption, hides the chart
    ''' group, records the splitter ratio, enables the toolbar and sets the legend from the
    ''' checkbox. Failures after the chart settings are ignored.
    ''' </summary>
    Private Sub frmInformesDev_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)
        AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf GLOBALERRORHANDLER
        AddHandler Application.ThreadException, AddressOf THREADERRORHANDLER

        ChartDev.RuntimeHitTesting = True
        ChartDev.SeriesSelectionMode = SeriesSelectionMode.Series
        Try

            Me.Text = "Reports {Ver. " + Application.ProductVersion + "}"
            GrpChart.Visible = False

            porcSplit = SplitContainerControl1.SplitterPosition / Me.Height
            HabilitarBotones(True)
            ChartDev.Legend.Visibility = If(chkLeyend.Checked, DefaultBoolean.True, DefaultBoolean.False)
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Enables or disables the report toolbar items together and shows or hides the tabs and
    ''' splitter with them. The multiple-XLS export stays hidden whatever Hab is. The two export
    ''' options are reloaded from the user's settings on each call.
    ''' </summary>
    Public Sub HabilitarBotones(ByVal Hab As Boolean)
        BtnExcel.Enabled = Hab
        BtnSave.Enabled = Hab
        BtnPrint.Enabled = Hab
        BtnRotate.Enabled = Hab
        BtnCollapse.Enabled = Hab
        BtnExpand.Enabled = Hab
        BtnOrdenarAbajo.Enabled = Hab
        BtnOrdenDer.Enabled = Hab
        BtnQuitarOrden.Enabled = Hab
        btnMostrarPercentBar.Enabled = Hab
        btnTotals.Enabled = Hab
        btnPiePagina.Enabled = Hab
        BtnGraphics.Enabled = Hab
        BarBtnTopNvalues.Enabled = Hab
        btnOtherFormats.Enabled = Hab
        BtnEmail.Enabled = Hab
        btnCorreo.Enabled = Hab

        BtnFilters.Enabled = Hab
        BarBtnListaCampos.Enabled = Hab
        XtraTab.Visible = Hab
        SplitContainerControl1.Visible = Hab
        BtnExportXlsMultiple.Visibility = BarItemVisibility.Never

        chkNombreColumnas.Checked = UserInfo.ExportNombreColumnas
        chkExportInformacionCubo.Checked = UserInfo.ExportInformacionCubo
    End Sub
    ''' <summary>
    ''' Writes or deletes a value under the current user's Windows AppCompatFlags\Layers key.
    ''' nombreClave is the value name and nombreApp the data. Data with a space that is not already
    ''' quoted is wrapped in quotes, so C:\My App becomes "C:\My App". Any failure, such as a
    ''' missing key or deleting a value that does not exist, returns False instead of throwing.
    ''' </summary>
    Private Function CambiarClave(ByVal nombreClave As String, ByVal nombreApp As String, ByVal CrearoBorrar As Boolean) As Boolean
        Try
            Using rootRegistro As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\Microsoft\Windows NT\CurrentVersion\AppCompatFlags\Layers",
                                                                              True)
                If Not nombreApp.StartsWith(Chr(34)) AndAlso nombreApp.IndexOf(" ") > -1 Then
                    nombreApp = Chr(34) & nombreApp & Chr(34)
                End If
                If CrearoBorrar = True Then
                    rootRegistro.SetValue(nombreClave, nombreApp)
                Else
                    rootRegistro.DeleteValue(nombreClave)
                End If
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Saves the selected grid with its layout to a chosen cube file, then opens a new mail in the
    ''' default mail handler with that file as attachment. The chosen folder is stored as the next
    ''' default.
    ''' </summary>
    Private Sub BtnEmailCube_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BtnEmailCube.ItemClick
        Dim pgrid As Devexpress.XtraPivotGrid.PivotGridControl
        DevTab = XtraTab.SelectedTabPage
        If DevTab.Text <> "Help" Then
            Dim SaveDialog As New SaveFileDialog
            SaveDialog.DefaultExt = "pelravelCube"
            SaveDialog.Filter = "Cube files (*.pelravelCube)|*.pelravelCube"
            SaveDialog.InitialDirectory = GetSetting("360 Analyzer Tool", "USUARIO", "DirInformes", My.Computer.FileSystem.SpecialDirectories.MyDocuments)
            If SaveDialog.ShowDialog() = DialogResult.OK Then
                Dim NombreFich As String = SaveDialog.FileName
                SaveSetting("360 Analyzer Tool", "USUARIO", "DirInformes", Path.GetDirectoryName(SaveDialog.FileName))

                Cursor.Current = Cursors.WaitCursor
                Try

                    ' The selected tab is read again after the dialog, and the Help tab ends the
                    ' handler here.
                    DevTab = XtraTab.SelectedTabPage
                    If DevTab.Text = "Help" Then
                        Exit Sub
                    End If
                    pgrid = DevTab.Controls(0)
                    If Not pgrid Is Nothing Then
                        pgrid.SavePivotGridToFile(NombreFich, True)
                        ComposeMail("360 Analyzer Tool", "", "", "", "Informe PELRAVEL visualizer", NombreFich)
                    End If

                Catch ex As Exception
                    MsgBox(ex.Message, MsgBoxStyle.Critical, "360 Analyzer Tool")
                    Cursor.Current = Cursors.Default
                End Try
                Cursor.Current = Cursors.Default
            End If
        End If
    End Sub
    ''' <summary>
    ''' Exports the selected grid to a file named by the user and sends it through MAPI with
    ''' SendMail. Any error is shown in a message box.
    ''' </summary>
    Private Sub BtnEmailExcel_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BtnEmailExcel.ItemClick
        Dim NombreFich As String = ""

        Try
            Dim pgrid As Devexpress.XtraPivotGrid.PivotGridControl

            DevTab = XtraTab.SelectedTabPage
            If DevTab.Text <> "Help" Then
                pgrid = DevTab.Controls(0)
                If Not pgrid Is Nothing Then
                    Dim SaveDialog As New SaveFileDialog
                    SaveDialog.DefaultExt = "xlsx,xls"
                    SaveDialog.Filter = "XLSX,XLS files (*.xlsx,*.xls)|*.xlsx;*.xls"
                    SaveDialog.InitialDirectory = GetSetting("360 Analyzer Tool", "USUARIO", "DirInformes", My.Computer.FileSystem.SpecialDirectories.MyDocuments)

                    If SaveDialog.ShowDialog() = DialogResult.OK Then
                        NombreFich = SaveDialog.FileName
                        SaveSetting("360 Analyzer Tool", "USUARIO", "DirInformes", Path.GetDirectoryName(SaveDialog.FileName))

                        ' The format is chosen by the last four characters: "report.xls" goes to
                        ' XLS, while "report.xlsx" ends in "xlsx" and goes to XLSX.
                        If NombreFich.Substring(NombreFich.Length - 4, 4) = ".xls" Then
                            pgrid.ExportToXls(NombreFich)
                        Else
                            pgrid.ExportToXlsx(NombreFich)
                        End If

                        SendMail("", "", "", "", "", NombreFich, True)
                    End If
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Builds a mailto URI and launches it, so the system's default mail handler opens it. Empty
    ''' subject, cc, bcc and body are left out, and each part present ends with "&amp;". The
    ''' attachment path is always added last with backslashes turned into slashes, so C:\r\a.x
    ''' becomes attach=C:/r/a.x.
    ''' </summary>
    Public Sub ComposeMail(ByVal Subject As String, ByVal Recipient As String,
     ByVal CC As String, ByVal BCC As String,
     ByVal Body As String, ByVal Attachment As String)
        Dim sb As New Text.StringBuilder()
        'Recipient
        sb.Append("mailto:")
        sb.Append(Recipient)
        sb.Append("?")
        'Subject
        If Subject <> "" Then
            sb.Append("subject=" & Subject & "&")
        End If
        'CC
        If CC <> "" Then
            sb.Append("cc=" & CC & "&")
        End If
        'BCC
        If BCC <> "" Then
            sb.Append("bcc=" & BCC & "&")
        End If
        'Body text
        If Body <> "" Then
            sb.Append("body=" & Body & "&")
        End If
        'Adding the attachment
        Dim sendAttd As New Attachment(Attachment)
        sendAttd.Dispose()
        sb.Append("attach=" & Attachment.Replace("\", "/"))
        System.Diagnostics.Process.Start(sb.ToString)
    End Sub
    ''' <summary>
    ''' Sends the file through Simple MAPI, signing on to the existing session without a logon
    ''' dialog. The message gets a fixed "360 Report" subject and text, a read receipt request and
    ''' the file as data attachment. Send(True) shows the mail client's dialog before sending. After
    ''' SignOff it returns True; any MAPI error reaches the caller.
    ''' </summary>
    Private Function SendMail(ByVal EM_TO As String, ByVal Em_CC As String,
                     ByVal EM_BCC As String, ByVal EM_Subject As String,
                     ByVal EM_Body As String, ByVal EM_Attachment As String,
                     ByVal Display As Boolean) As Object

        ' A failing MAPI step raises its error to the caller, which shows it.
        Dim Session As New MSMAPI.MAPISession
        Dim Message As New MSMAPI.MAPIMessages
        With Session
            .DownLoadMail = False
            .LogonUI = False
            .NewSession = False
            .SignOn()
        End With
        With Message
            .AddressModifiable = False
            .AddressResolveUI = False
            .FetchSorted = False
            .FetchUnreadOnly = False
            .SessionID = Session.SessionID
        End With
        With Message
            .Compose()
            .MsgReceiptRequested = True
            .MsgSubject = "360 Report"
            .MsgNoteText = "360 Report"
            ' Setting the index to the current count selects a new slot after any existing
            ' attachments; on a fresh Compose that is index 0.
            .AttachmentIndex = Message.AttachmentCount
            .AttachmentPathName = EM_Attachment

            .AttachmentName = EM_Attachment
            .AttachmentType = MSMAPI.AttachTypeConstants.mapData
            .Send(True)
        End With

        Session.SignOff()
        Return True
    End Function
    Private Sub Themes_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles _
        ThDevStyle.ItemClick,
        ThCaramel.ItemClick,
        ThOffice2013.ItemClick,
        Lilian.ItemClick,
        ThDevStyleDark.ItemClick,
        ThiMaginary.ItemClick,
        ThBlack.ItemClick,
        ThBlue.ItemClick

        ' The caption is the skin name; the next report tab reads the user's theme for its background.
        frmSeleccion.DefaultLookAndFeel1.LookAndFeel.SetSkinStyle(e.Item.Caption)
        Declaraciones.UserInfo.Tema = e.Item.Caption
    End Sub
    ''' <summary>
    ''' Exports the selected grid to a chosen HTML file and opens it with the default program if the
    ''' file was written. Errors are ignored without a message.
    ''' </summary>
    Private Sub BtnExportNormalHtml_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles BtnExportHtml.ItemClick
        Try
            Dim pgrid As Devexpress.XtraPivotGrid.PivotGridControl

            DevTab = XtraTab.SelectedTabPage
            If DevTab.Text <> "Help" Then
                pgrid = DevTab.Controls(0)

                If Not pgrid Is Nothing Then

                    Dim SaveDialog As New SaveFileDialog
                    SaveDialog.DefaultExt = "html"
                    SaveDialog.Filter = "HTML files (*.html)|*.html"
                    SaveDialog.InitialDirectory = GetSetting("360 Analyzer Tool", "USUARIO", "DirInformes", My.Computer.FileSystem.SpecialDirectories.MyDocuments)
                    If SaveDialog.ShowDialog() = DialogResult.OK Then
                        Dim NombreFich As String = SaveDialog.FileName
                        SaveSetting("360 Analyzer Tool", "USUARIO", "DirInformes", Path.GetDirectoryName(SaveDialog.FileName))

                        pgrid.ExportToHtml(NombreFich)
                        If IO.File.Exists(NombreFich) Then
                            Process.Start(NombreFich)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Clears the filter values of every field of the selected grid inside one update, so the grid
    ''' recalculates once.
    ''' </summary>
    Private Sub BtnFilters_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BtnFilters.ItemClick
        Dim pgrid As DevExpress.XtraPivotGrid.PivotGridControl

        DevTab = XtraTab.SelectedTabPage

        If DevTab.Text <> "Help" Then
            pgrid = DevTab.Controls(0)
            If Not pgrid Is Nothing Then
                pgrid.BeginUpdate()
                For i As Integer = 0 To pgrid.Fields.Count - 1
                    pgrid.Fields.Item(i).FilterValues.Clear()
                Next
                pgrid.EndUpdate()
            End If
        End If
    End Sub
    ''' <summary>
    ''' When the "FicheroCubo" setting holds a path, that cube is opened each time the menu gets
    ''' focus; errors are ignored.
    ''' </summary>
    Private Sub ContextMenu1_GotFocus(sender As Object, e As EventArgs) Handles ContextMenu1.GotFocus
        Try
            Dim SrcFichero As String = ""
            SrcFichero = GetSetting("360 Analyzer Tool", "Entorno", "FicheroCubo", "")
            If SrcFichero <> "" Then
                AbrirCuboDev(SrcFichero, "", True)
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Same check as the context-menu handler: each time this runs with a non-empty "FicheroCubo"
    ''' setting, the cube is opened again.
    ''' </summary>
    Private Sub frmInformes2_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim SrcFichero As String = ""
            SrcFichero = GetSetting("360 Analyzer Tool", "Entorno", "FicheroCubo", "")
            If SrcFichero <> "" Then
                AbrirCuboDev(SrcFichero, "", True)
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' The pivot grid of the selected tab (the tab's first control), or Nothing on the Help tab or
    ''' when no tab is open.
    ''' </summary>
    Private Function PivotGridActual() As PivotGridControl
        ' DevTab is set here as a side effect, so callers can use DevTab.Text afterwards, as
        ' BtnSave does. TryCast gives Nothing when the first control is not a pivot grid.
        DevTab = XtraTab.SelectedTabPage
        If DevTab Is Nothing OrElse DevTab.Text = "Help" OrElse DevTab.Controls.Count = 0 Then Return Nothing
        Return TryCast(DevTab.Controls(0), PivotGridControl)
    End Function
    ''' <summary>
    ''' Loads the cube information of the selected tab: the text of its INFORMATION_CUBE field (the
    ''' selection the report was made from, as GetFooterCube writes it) is kept in the tab's Tag and
    ''' shown as the tab's tooltip. A tab without that field gets no information.
    ''' </summary>
    Public Sub cargarInformationInCube()
        Try
            ' PivotGridActual also sets DevTab, which the next lines write to.
            Dim pgrid As PivotGridControl = PivotGridActual()
            If pgrid Is Nothing Then Exit Sub
            Dim info As String = GetFooterCube(pgrid)
            DevTab.Tag = New InfoGrid With {.lstInfo = info}
            DevTab.ToolTipText = info
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Opens a saved cube (.pelravelCube) in a new tab. The folder is remembered as for the exports.
    ''' </summary>
    Private Sub BtnAbrir_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BtnAbrir.ItemClick
        Dim OpenDialog As New OpenFileDialog
        OpenDialog.DefaultExt = "pelravelCube"
        OpenDialog.Filter = "Cube files (*.pelravelCube)|*.pelravelCube"
        OpenDialog.InitialDirectory = GetSetting("360 Analyzer Tool", "USUARIO", "DirInformes", My.Computer.FileSystem.SpecialDirectories.MyDocuments)
        If OpenDialog.ShowDialog() = DialogResult.OK Then
            SaveSetting("360 Analyzer Tool", "USUARIO", "DirInformes", Path.GetDirectoryName(OpenDialog.FileName))
            ' Passes False as the third argument, where the focus handlers pass True.
            AbrirCuboDev(OpenDialog.FileName, "", False)
        End If
    End Sub
    ''' <summary>
    ''' Saves the selected tab's pivot grid (data, layout and INFORMATION_CUBE) to a .pelravelCube file.
    ''' </summary>
    Private Sub BtnSave_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BtnSave.ItemClick
        Dim pgrid As PivotGridControl = PivotGridActual()
        If pgrid Is Nothing Then Exit Sub
        Dim SaveDialog As New SaveFileDialog
        SaveDialog.DefaultExt = "pelravelCube"
        SaveDialog.Filter = "Cube files (*.pelravelCube)|*.pelravelCube"
        ' The tab title is offered as the file name.
        SaveDialog.FileName = DevTab.Text
        SaveDialog.InitialDirectory = GetSetting("360 Analyzer Tool", "USUARIO", "DirInformes", My.Computer.FileSystem.SpecialDirectories.MyDocuments)
        If SaveDialog.ShowDialog() = DialogResult.OK Then
            SaveSetting("360 Analyzer Tool", "USUARIO", "DirInformes", Path.GetDirectoryName(SaveDialog.FileName))
            Cursor.Current = Cursors.WaitCursor
            Try
                pgrid.SavePivotGridToFile(SaveDialog.FileName, True)
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Critical, "360 Analyzer Tool")
            End Try
            Cursor.Current = Cursors.Default
        End If
    End Sub
    ''' <summary>
    ''' Print preview (with printing) of the selected tab's pivot grid, landscape and one page wide,
    ''' with the cube information as footer when the user's option asks for it.
    ''' </summary>
    Private Sub BtnPrint_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BtnPrint.ItemClick
        Dim pgrid As PivotGridControl = PivotGridActual()
        If pgrid Is Nothing Then Exit Sub
        Try
            ' The composite link has its own printing system; the footer handler is attached only
            ' when the user's export option is set. AutoFitToPagesWidth = 1 scales the grid to one
            ' page wide.
            Dim composite As New DevExpress.XtraPrintingLinks.CompositeLink(New DevExpress.XtraPrinting.PrintingSystem())
            Dim link As New DevExpress.XtraPrinting.PrintableComponentLink()
            link.Component = pgrid
            If UserInfo.ExportInformacionCubo Then
                AddHandler link.CreateReportFooterArea, AddressOf printableComponentLink_CreateReportFooterArea
            End If
            composite.Links.Add(link)
            composite.Landscape = True
            composite.PrintingSystem.Document.AutoFitToPagesWidth = 1
            composite.ShowRibbonPreviewDialog(Me.LookAndFeel)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "360 Analyzer Tool")
        End Try
    End Sub
End Class
