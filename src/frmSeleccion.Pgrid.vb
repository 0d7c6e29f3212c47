Imports DevExpress.XtraPivotGrid
Imports DevExpress.Utils

Partial Public Class frmSeleccion
    Inherits DevExpress.XtraEditors.XtraForm

    ' The error of the last cube download, shown when the worker has finished.
    Private errorCubo As String = ""

    ''' <summary>
    ''' Downloads the cube and builds GenerarCubosDev.Pgrid (btnGenerarNew_ItemClick made it and waits
    ''' while the worker is busy, then adds it to a tab): builds the batch (PopulateRecordsetNew2017),
    ''' runs it through WebDs timing it in UserInfo.StartQuery/EndQuery, and lays out the grid on the
    ''' result. The grid has no handle yet, so it is filled here; the handlers it gets are those of
    ''' the frmInformesDev the tab goes to, the one of the window's thread.
    ''' </summary>
    Private Sub BgW2_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BgW2.DoWork
        errorCubo = ""
        Try
            ' The batch is built on the window's thread: it may show a message.
            If Not EnLaVentana(Function() GenerarCubosDev.PopulateRecordsetNew2017()) Then Exit Sub
            Declaraciones.UserInfo.StartQuery = Now
            Dim ds As DataSet = WebDs.MyReader(GenerarCubosDev.GetSqlCubo(), True, "SERVICE_KEY_PLACEHOLDER", "Table")
            Declaraciones.UserInfo.EndQuery = Now
            ' The cube is the last result set of the batch.
            Dim tabla As DataTable = If(ds.Tables.Count > 0, ds.Tables(ds.Tables.Count - 1), New DataTable("Table"))
            Declaraciones.UserInfo.NumReg = tabla.Rows.Count
            ConstruirPgrid(GenerarCubosDev.Pgrid, tabla, EnLaVentana(Function() frmInformesDev))
        Catch ex As Exception
            Declaraciones.UserInfo.EndQuery = Now
            errorCubo = ex.Message
        End Try
    End Sub

    Private Sub BgW2_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BgW2.RunWorkerCompleted
        If errorCubo <> "" Then
            MsgBox("The report could not be generated: " & errorCubo, MsgBoxStyle.Critical, "360 Analyzer Tool")
            errorCubo = ""
        End If
    End Sub

    ''' <summary>The hidden Generate button does what Generate (btnGenerarNew) does.</summary>
    Private Sub BtnGenerar_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BtnGenerar.ItemClick
        btnGenerarNew_ItemClick(sender, e)
    End Sub

    ''' <summary>
    ''' Runs f on the window's thread (waiting for it) when called from the worker and the window
    ''' exists: its messages and the default instances of the forms (one per thread) are that
    ''' thread's, e.g. the frmInformesDev that shows the report.
    ''' </summary>
    Private Function EnLaVentana(Of T)(f As Func(Of T)) As T
        If Me.IsHandleCreated AndAlso Me.InvokeRequired Then Return CType(Me.Invoke(f), T)
        Return f()
    End Function

    ''' <summary>
    ''' Lays out the pivot on the cube's table: one field per dimension column in the row (Vertical),
    ''' column (Horizontal) and filter areas in the order of VarCubo, one data field per measure of
    ''' VarCubo.VarCuboM that the table holds (caption as named; Regist. and Effort summed, the others
    ''' divided by the registrations or the price in GenerarCubosDev.Pgrid_CustomSummaryCubo; % measures
    ''' as percents), and the hidden INFORMATION_CUBE field whose Tag holds the selection.
    ''' </summary>
    Private Sub ConstruirPgrid(grid As PivotGridControl, tabla As DataTable, informes As frmInformesDev)
        grid.BeginUpdate()
        Try
            grid.Fields.Clear()
            grid.DataSource = tabla
            Dim areas As PivotArea() = {PivotArea.RowArea, PivotArea.ColumnArea, PivotArea.FilterArea}
            Dim listas As String() = {VarCubo.VarCuboV, VarCubo.VarCuboH, VarCubo.VarCuboF}
            For a As Integer = 0 To areas.Length - 1
                Dim indice As Integer = 0
                For Each dimension As String In Split(listas(a), ",")
                    Dim captions() As String = Nothing
                    Dim campos() As String = GenerarCubosDev.CamposDeDimension(dimension.Replace("'", "").Trim, captions)
                    For i As Integer = 0 To campos.Length - 1
                        If Not tabla.Columns.Contains(campos(i)) Then Continue For
                        Dim f As New PivotGridField(tabla.Columns(campos(i)).ColumnName, areas(a))
                        f.Caption = captions(i)
                        f.Name = "fld" & captions(i)
                        f.AreaIndex = indice
                        grid.Fields.Add(f)
                        indice += 1
                    Next
                Next
            Next

            Dim indiceMedida As Integer = 0
            For Each medida As String In Split(VarCubo.VarCuboM, ",")
                medida = medida.Replace("'", "").Trim
                If medida = "" Then Continue For
                Dim tipo As String = ""
                Dim campo As String = GenerarCubosDev.CampoDeMedida(medida, tipo)
                If Not tabla.Columns.Contains(campo) Then Continue For
                Dim f As New PivotGridField(tabla.Columns(campo).ColumnName, PivotArea.DataArea)
                f.Caption = medida
                f.Name = "fld" & medida
                f.Tag = medida
                f.SummaryType = If(tipo = "SUM", DevExpress.Data.PivotGrid.PivotSummaryType.Sum, DevExpress.Data.PivotGrid.PivotSummaryType.Custom)
                If tipo = "PRECIO" Then
                    f.CellFormat.FormatString = "#,0.00%"
                    f.CellFormat.FormatType = FormatType.Custom
                Else
                    f.CellFormat.FormatString = "#,0"
                    f.CellFormat.FormatType = FormatType.Numeric
                End If
                f.AreaIndex = indiceMedida
                grid.Fields.Add(f)
                indiceMedida += 1
            Next

            Dim info As New PivotGridField("INFORMATION_CUBE", PivotArea.FilterArea)
            info.Caption = "INFORMATION_CUBE"
            info.Name = "fldINFORMATION_CUBE"
            info.Visible = False
            info.Tag = InformacionCubo()
            grid.Fields.Add(info)

            AddHandler grid.CustomSummary, AddressOf GenerarCubosDev.Pgrid_CustomSummaryCubo
            AddHandler grid.CustomSummary, AddressOf informes.Pgrid_CustomSummaryEvent
            AddHandler grid.CustomDrawCell, AddressOf informes.Pgrid_CustomDrawCell
            AddHandler grid.CustomCellValue, AddressOf informes.PGrid_CustomCellValue
        Finally
            grid.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' The selection the cube was made from, as GetFooterCube and MostrarInformacionCubo read it:
    ''' "name" Chr(170) "value" entries joined by Chr(169), only those with a value.
    ''' </summary>
    Private Function InformacionCubo() As String
        Dim partes As New List(Of String)
        Dim añadir = Sub(nombre As String, valor As String)
                         valor = If(valor, "").Replace("'", "").Replace(",", ", ").Trim
                         If valor <> "" Then partes.Add(nombre & Chr(170) & valor)
                     End Sub
        With VarConsultas
            añadir("Period", GetMesName(.FechaDesdeFormat.Month) & " " & .FechaDesdeFormat.Year & " - " & GetMesName(.FechaHastaFormat.Month) & " " & .FechaHastaFormat.Year)
        End With
        With VarProducto
            añadir("Countries", .Var_Pais)
            añadir("Segments", .Var_Segmento)
            añadir("Types of promotion", .Var_Promocion)
            añadir("Brands", .Var_Marca)
            añadir("Models", .Var_Modelo)
            añadir("Body types", .Var_BodyType)
            añadir("Fuels", .Var_Fuel)
            añadir("Doors", .Var_Puertas)
            añadir("Wheel drive", .Var_Traccion)
            añadir("Model years", .Var_ModelYear)
            añadir("Co2", .Var_Co2)
            añadir("CC", .Var_CC)
            añadir("CV", .Var_CV)
            añadir("Transmissions", .Var_Cambio)
            añadir("Seats", .Var_Plazas)
            añadir("Speeds", .Var_Velocidades)
            añadir("Trims", .Var_Acabados)
            añadir("Versions", .Var_Versiones)
            añadir("Targets", .Var_Targets)
            añadir("Channels", .Var_Channels)
            añadir("Show all versions", If(.ShowAll, "Yes", ""))
        End With
        añadir("Advertised", If(strPubli = "1", "Yes", If(strPubli = "0", "No", "All")))
        añadir("Currency", If(inPounds, "Pounds for GB", "Euro"))
        If isBasketConsulta Then añadir("Basket", o_interval.Basket)
        añadir("Registers", Declaraciones.UserInfo.NumReg.ToString)
        Return String.Join(Chr(169), partes)
    End Function

End Class
