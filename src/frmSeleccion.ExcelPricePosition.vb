' Builds the price position workbook from a template and saves it. GenerarExcel_PricePosition
' first creates two master tables: the basket's rows with price, benefit and range data, and the
' top models. It then loads the template and calls one fill routine per sheet. Each routine
' queries those tables through WebDs.MyReader and writes the results into fixed cells of its named
' sheet. The routines share only the workbook and the two table names, so the tables must exist
' before any of them runs. Each rethrows its errors, so the caller's Catch reports one message and
' its Finally always disposes the workbook and drops the tables.
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSplashScreen

Partial Public Class frmSeleccion
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Nombre de fichero de Excel
    ''' </summary>
    ''' <param name="tipo"></param>
    ''' <param name="datosBasket"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GenerarNombreFicheroExcel(ByVal tipo As String, ByVal datosBasket() As String) As String

        ' The name is built from datosBasket entries 0 to 3 in that order. Entry 0 is always used.
        ' For entries 1 to 3, a Nothing entry appends its "All …-" label and ends the loop, so
        ' later entries are ignored. For example, {"X","Y",Nothing,"7"} gives "X-Y-All car lines-"
        ' and basket 7 is never looked up.
        Dim nombreFichero As String = ""
        For i = 0 To 3
            Select Case i
                Case 0 : nombreFichero += datosBasket(i) & "-"
                Case 1 :
                    If IsNothing(datosBasket(i)) Then
                        nombreFichero += "All brands-"
                        Exit For
                    Else
                        nombreFichero += datosBasket(i) & "-"
                    End If
                Case 2 :
                    If IsNothing(datosBasket(i)) Then
                        nombreFichero += "All car lines-"
                        Exit For
                    Else
                        nombreFichero += datosBasket(i) & "-"
                    End If
                Case 3 :
                    If IsNothing(datosBasket(i)) Then
                        nombreFichero += "All baskets-"
                        Exit For
                    Else
                        Dim sSQL As String = ""
                        ' Entry 3 is a basket ID, not a name, so the displayed name is read from
                        ' BASKETS_DEF. Single quotes are doubled so the value stays inside the SQL
                        ' literal.
                        sSQL &= String.Format(" select BASKET from {0} WHERE ID_BASKET='{1}'", "BASKETS_DEF", datosBasket(i).Replace("'", "''"))

                        Dim dsN As New DataSet
                        dsN = WebDs.MyReader(sSQL, True, "WEBDS_PASSWORD_PLACEHOLDER", "Table")

                        ' An ID with no row in BASKETS_DEF leaves the table empty, so Rows(0)
                        ' throws. The exception reaches the caller's Catch, and no file is saved.
                        nombreFichero &= dsN.Tables("Table").Rows(0).Item(0).ToString & "-"
                    End If

            End Select
        Next

        ' Only these two tipo values add a tag. "Report", which GenerarExcel_PricePosition passes,
        ' adds nothing here.
        If tipo = "Promotional Activity" Then nombreFichero += "PromoActivity-"
        If tipo = "Average Promo Benefit" Then nombreFichero += "AvgPromoBenefit-"

        ' Appends a yyyyMMddHHmmss stamp with every part zero-padded to two digits (month 3
        ' becomes "03", hour 9 becomes "09"), so names made in different seconds differ and sort
        ' in time order.
        nombreFichero += Now.Year.ToString() & Format(Now.Month, "00") & Format(Now.Day, "00") & Format(Now.Hour, "00") & Format(Now.Minute, "00") & Format(Now.Second, "00")

        ' Any tipo other than "Average Promo Benefit", including "Report", gets the .xlsx
        ' extension that matches the SaveDocument format used by the caller.
        If tipo = "Average Promo Benefit" Then
            nombreFichero += ".pptx"
        Else
            nombreFichero += ".xlsx"
        End If

        Return nombreFichero

    End Function


    ''' <summary>
    ''' The price position workbook of the chosen baskets over the selected months: builds the master
    ''' tables (the basket's versions with price, benefits, price and HP ranges; the top 8 models), fills
    ''' a copy of the template (cover, charts #1 to #6, HP and trim volumes) and saves it under My
    ''' Documents. Without price ranges ConstruirSqlExcel_PricePosition has told the user already.
    ''' </summary>
    Private Sub GenerarExcel_PricePosition()
        ' FechasElegidas gates the whole report. On False nothing is created, so there is nothing
        ' to dispose or drop.
        If Not FechasElegidas() Then Exit Sub
        ' Both master table names come from NombreTablaMaestra. The same names must reach
        ' GenerarTablaMaestra, every fill routine and BorrarTablaMaestra, because that is how the
        ' steps share data.
        Dim myTable As String = NombreTablaMaestra("tmpPricePosition")
        Dim myTableTop8models As String = NombreTablaMaestra("tmpPricePositionTop8")
        ' The workbook is created before the Try so that the Finally can always dispose it.
        Dim workbook As IWorkbook = New Workbook
        Try
            Cursor.Current = Cursors.WaitCursor
            ' Without ranges of its own InsertarDatosBaskets leaves the basket as XX / Nothing: the
            ' default ranges, which BASKETS_TRA holds as country XX, basket 0.
            If o_interval.Id_Basket Is Nothing Then o_interval.Id_Basket = "0"
            ' An empty return means no master data for the period. The Exit Sub still runs the
            ' Finally, so the tables are dropped and the cursor is restored.
            If GenerarTablaMaestra("Report", myTable, myTableTop8models, "") = "" Then
                If SplashScreenManager.IsSplashFormVisible Then AvisarUsuario("There is no data for the basket in the selected period", MsgBoxStyle.Exclamation)
                Exit Sub
            End If
            ' Each run starts from a fresh copy of the embedded template. The fill routines write
            ' into its fixed cells and sheet names ("Cover", "chart #1" … "chart #6").
            workbook.LoadDocument(My.Resources.PricePosition_template, DevExpress.Spreadsheet.DocumentFormat.Xlsx)
            ' Each step updates the wait form text before it runs, so the user sees which sheet is
            ' being filled if a step is slow.
            SplashScreenManager.Default.SetWaitFormDescription("Fill in Cover...")
            InsertarFechas_Modelos(workbook, myTableTop8models)
            SplashScreenManager.Default.SetWaitFormDescription("Fill in chart #1...")
            GenerarChart1(workbook, myTable, myTableTop8models)
            SplashScreenManager.Default.SetWaitFormDescription("Fill in chart #2...")
            GenerarChart2(workbook, myTable, myTableTop8models)
            SplashScreenManager.Default.SetWaitFormDescription("Fill in chart #3...")
            GenerarChart3(workbook, myTable, myTableTop8models)
            SplashScreenManager.Default.SetWaitFormDescription("Fill in chart #4...")
            GenerarChart4(workbook, myTable, myTableTop8models)
            SplashScreenManager.Default.SetWaitFormDescription("Fill in chart #5...")
            GenerarChart5(workbook, myTable, myTableTop8models)
            SplashScreenManager.Default.SetWaitFormDescription("Fill in chart #6...")
            GenerarChart6(workbook, myTable, myTableTop8models)
            SplashScreenManager.Default.SetWaitFormDescription("Fill in HP distr volumes...")
            GenerarHPdistrvolumes(workbook, myTable, myTableTop8models)
            SplashScreenManager.Default.SetWaitFormDescription("Fill in Trim distr volumes...")
            GenerarTrimdistrvolumes(workbook, myTable, myTableTop8models)
            SplashScreenManager.Default.SetWaitFormDescription("Saving report...")
            ' The file goes to My Documents under the name built from datosBaskets.
            ' GenerarNombreFicheroExcel can itself query the database and throw; this is still
            ' caught below.
            Dim fichero As String = IO.Path.Combine(My.Computer.FileSystem.SpecialDirectories.MyDocuments, GenerarNombreFicheroExcel("Report", datosBaskets))
            workbook.SaveDocument(fichero, DevExpress.Spreadsheet.DocumentFormat.Xlsx)
            AvisarUsuario("The report has been saved in:" & vbCrLf & fichero, MsgBoxStyle.Information)
        Catch ex As Exception
            ' Any failure in the master tables, a fill routine or the save ends up here as one
            ' critical message with the exception text.
            AvisarUsuario("The report could not be made:" & vbCrLf & ex.Message, MsgBoxStyle.Critical)
        Finally
            ' Cleanup runs on success, on failure and on the early exit. A failure to drop the
            ' tables is swallowed so it cannot replace the message already shown.
            workbook.Dispose()
            Try
                BorrarTablaMaestra(myTable, myTableTop8models, "")
            Catch
            End Try
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Incluye los modelos TOP8, las fechas de proceso y fechas de generación de los datos
    ''' </summary>
    ''' <param name="workbook"></param>
    ''' <param name="myTableTop8models"></param>
    ''' <remarks></remarks>
    Private Sub InsertarFechas_Modelos(ByRef workbook As IWorkbook, ByVal myTableTop8models As String)
        Try
            Dim worksheet As Worksheet = workbook.Worksheets("Cover")

            '******************************************************************************************
            '   Obtiene los top 8 modelos
            '******************************************************************************************
            Dim sSQL As String = ""
            ' Rows come back ordered by the table's first column. The same ordering is used by
            ' chart #6, so model positions on the cover match that sheet's column order.
            sSQL = String.Format(" select * from {0} order by 1", myTableTop8models)

            Dim ds As New DataSet
            ds = WebDs.MyReader(sSQL, True, "WEBDS_PASSWORD_PLACEHOLDER", "Table")

            ' The cover holds eight names in two rows of four. Rows 0–3 go to row 15 and rows 4–7
            ' to row 16, and k Mod 4 maps both groups to columns 6–9 (index 5 goes to column 7).
            For k As Integer = 0 To ds.Tables("Table").Rows.Count - 1
                If k <= 3 Then
                    worksheet.Cells(15, 6 + k Mod 4).Value = ds.Tables("Table").Rows(k).Item("modelo").ToString
                Else
                    worksheet.Cells(16, 6 + k Mod 4).Value = ds.Tables("Table").Rows(k).Item("modelo").ToString
                End If
            Next

            ' The leading apostrophe makes the cell keep the text as typed instead of parsing it
            ' as a date. The first three letters of the month name are followed by the year.
            worksheet.Cells(27, 2).Value = String.Format("'{0} {1}", GetMesName(VarConsultas.FechaDesdeFormat.Month).Substring(0, 3), VarConsultas.FechaDesdeFormat.Year)
            worksheet.Cells(27, 3).Value = String.Format("'{0} {1}", GetMesName(VarConsultas.FechaHastaFormat.Month).Substring(0, 3), VarConsultas.FechaHastaFormat.Year)
            ' Only the last two characters of Euro5_FechaHastaAvailable are read, as a month
            ' number. Text that does not end in two digits makes CInt throw.
            worksheet.Cells(23, 1).Value = String.Format("'Last Update of registrations:  {0}", GetMesName(CInt(UserInfo.Euro5_FechaHastaAvailable.Substring(UserInfo.Euro5_FechaHastaAvailable.Length - 2, 2))))
            ' Uses an ISO-style yyyy-MM-dd date with the same apostrophe prefix as the other cover
            ' texts.
            worksheet.Cells(24, 1).Value = String.Format("'Report issued on:  {0}", Now.Date.ToString("yyyy-MM-dd"))

        Catch ex As Exception
            ' Rethrows so the error reaches GenerarExcel_PricePosition's Catch; the same pattern
            ' ends every fill routine below.
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' Rellena la gráfica "buybacksbymodel"
    ''' </summary>
    ''' <param name="workbook"></param>
    ''' <param name="myTable"></param>
    ''' <param name="myTableTop8models"></param>
    ''' <remarks></remarks>
    Private Sub GenerarChart1(ByRef workbook As IWorkbook, ByVal myTable As String, ByVal myTableTop8models As String)
        Try
            Dim worksheet As Worksheet = workbook.Worksheets("chart #1")

            '******************************************************************************************
            '   DATOS PARA ESCRIBIR EN EXCEL
            '******************************************************************************************
            Dim sSQL As String = ""
            ' The inner query turns each row's total into a per-unit price. The outer
            ' sum(precio*mat)/sum(mat) then gives a mat-weighted mean. Totals of 40000 over 2
            ' units and 30000 over 1 give 20000 and 30000 per unit, so the mean is 70000/3 ≈
            ' 23333. Min and max are taken over the per-unit values; a row with mat = 0 has none.
            sSQL &= " select a.modelo,min(precio) as minPrecio, max(precio) as maxPrecio,sum(precio*mat) / sum(mat) as precio from"
            sSQL &= String.Format(" (select modelo, precio / nullif(mat,0) as precio,mat from {0}) a,", myTable)
            ' The inner join with the top-models table limits every chart row to those models. Any
            ' other model in the master table is left out of this sheet.
            sSQL &= String.Format(" {0} b where a.modelo=b.modelo", myTableTop8models)
            sSQL &= " group by a.modelo order by a.modelo"

            Dim ds As DataSet = WebDs.MyReader(sSQL, True, "WEBDS_PASSWORD_PLACEHOLDER", "Table")

            ' Cell indexes are zero-based and row 0 holds the template's headers, so model k goes
            ' to row k+1. Values are written to columns A, B, C and E, and column D is left as the
            ' template has it.
            For k As Integer = 0 To ds.Tables("Table").Rows.Count - 1
                worksheet.Cells(k + 1, 0).Value = ds.Tables("Table").Rows(k).Item("modelo").ToString
                ' Each value goes through ToString before the conversion to Double. A NULL from
                ' the query becomes an empty string, the conversion throws, and the whole report
                ' stops.
                worksheet.Cells(k + 1, 1).Value = CType(ds.Tables("Table").Rows(k).Item("minPrecio").ToString, Double)
                worksheet.Cells(k + 1, 2).Value = CType(ds.Tables("Table").Rows(k).Item("maxPrecio").ToString, Double)
                worksheet.Cells(k + 1, 4).Value = CType(ds.Tables("Table").Rows(k).Item("precio").ToString, Double)
            Next

        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' Rellena la gráfica "ApbByModel"
    ''' </summary>
    ''' <param name="workbook"></param>
    ''' <param name="myTable"></param>
    ''' <param name="myTableTop8models"></param>
    ''' <remarks></remarks>
    Private Sub GenerarChart2(ByRef workbook As IWorkbook, ByVal myTable As String, ByVal myTableTop8models As String)
        Try
            Dim worksheet As Worksheet = workbook.Worksheets("chart #2")

            '******************************************************************************************
            '   DATOS PARA ESCRIBIR EN EXCEL
            '******************************************************************************************
            Dim sSQL As String = ""
            ' promoPrice is the mat-weighted mean price minus the mat-weighted mean benefit. Take
            ' rows (precio 40000, beneficio 4000, mat 2) and (30000, 3000, 1). The per-unit values
            ' are 20000/2000 and 30000/3000, so the means are 70000/3 ≈ 23333 and 7000/3 ≈ 2333,
            ' giving promoPrice = 21000, totalAPB ≈ 2333 and mat = 3.
            sSQL &= " select a.modelo,(sum(precio*mat) / sum(mat)) - (sum(beneficio*mat) / sum(mat)) as promoPrice,(sum(beneficio*mat) / sum(mat)) as totalAPB, sum(mat) as mat from"
            sSQL &= String.Format(" (select modelo,	beneficio / nullif(mat,0) AS beneficio,precio / nullif(mat,0) AS precio,mat  from {0}) a,", myTable)
            sSQL &= String.Format(" {0} b where a.modelo=b.modelo", myTableTop8models)
            sSQL &= " group by a.modelo order by a.modelo"
            Dim ds As DataSet = WebDs.MyReader(sSQL, True, "WEBDS_PASSWORD_PLACEHOLDER", "Table")

            ' Writes promoPrice, totalAPB and the unit count to columns B, C and E of each model
            ' row.
            For k As Integer = 0 To ds.Tables("Table").Rows.Count - 1
                worksheet.Cells(k + 1, 0).Value = ds.Tables("Table").Rows(k).Item("modelo").ToString
                worksheet.Cells(k + 1, 1).Value = CType(ds.Tables("Table").Rows(k).Item("promoPrice").ToString, Double)
                worksheet.Cells(k + 1, 2).Value = CType(ds.Tables("Table").Rows(k).Item("totalAPB").ToString, Double)
                worksheet.Cells(k + 1, 4).Value = CType(ds.Tables("Table").Rows(k).Item("mat").ToString, Double)
            Next
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' Rellena la gráfica "APB composition and promo channels by model"
    ''' </summary>
    ''' <param name="workbook"></param>
    ''' <param name="myTable"></param>
    ''' <param name="myTableTop8models"></param>
    ''' <remarks></remarks>
    Private Sub GenerarChart3(ByRef workbook As IWorkbook, ByVal myTable As String, ByVal myTableTop8models As String)
        Try
            Dim worksheet As Worksheet = workbook.Worksheets("chart #3")

            '******************************************************************************************
            '   DATOS PARA ESCRIBIR EN EXCEL
            '******************************************************************************************
            Dim sSQL As String = ""
            ' Each benefit component is turned into a per-unit value and then mat-weighted per
            ' model, in the same way as totalAPB.
            sSQL &= " select a.modelo,(sum(beneficio*mat) / sum(mat)) as totalAPB, sum(mat) as mat,"
            sSQL &= " (sum(CASH*mat) / sum(mat)) as CASH,(sum(TRADE_IN*mat) / sum(mat)) as TRADE_IN,"
            sSQL &= " (sum(G_FINAN*mat) / sum(mat)) as G_FINAN,(sum(PRODUCT*mat) / sum(mat)) as PRODUCT,"
            sSQL &= " (sum(SERVICE*mat) / sum(mat)) as SERVICE,(sum(DEALER*mat) / sum(mat)) as DEALER from"
            sSQL &= " (select  modelo, [beneficio]/ nullif(mat,0) as beneficio, [CASH]/ nullif(mat,0) as CASH, [TRADE_IN]/ nullif(mat,0) as TRADE_IN, "
            sSQL &= String.Format(" [G_FINAN]/ nullif(mat,0) as G_FINAN, [PRODUCT]/ nullif(mat,0) as PRODUCT, [SERVICE]/ nullif(mat,0) as SERVICE, [DEALER]/ nullif(mat,0) as DEALER, mat from {0}) a,", myTable)
            sSQL &= String.Format(" {0} b where a.modelo=b.modelo", myTableTop8models)
            sSQL &= " group by a.modelo order by a.modelo"

            Dim ds As DataSet = WebDs.MyReader(sSQL, True, "WEBDS_PASSWORD_PLACEHOLDER", "Table")

            ' Columns B to G take CASH, TRADE_IN, G_FINAN, PRODUCT, SERVICE and DEALER in that
            ' order, and column H takes totalAPB. The template's series depend on this column
            ' order.
            For k As Integer = 0 To ds.Tables("Table").Rows.Count - 1
                worksheet.Cells(k + 1, 0).Value = ds.Tables("Table").Rows(k).Item("modelo").ToString
                worksheet.Cells(k + 1, 1).Value = CType(ds.Tables("Table").Rows(k).Item("CASH").ToString, Double)
                worksheet.Cells(k + 1, 2).Value = CType(ds.Tables("Table").Rows(k).Item("TRADE_IN").ToString, Double)
                worksheet.Cells(k + 1, 3).Value = CType(ds.Tables("Table").Rows(k).Item("G_FINAN").ToString, Double)
                worksheet.Cells(k + 1, 4).Value = CType(ds.Tables("Table").Rows(k).Item("PRODUCT").ToString, Double)
                worksheet.Cells(k + 1, 5).Value = CType(ds.Tables("Table").Rows(k).Item("SERVICE").ToString, Double)
                worksheet.Cells(k + 1, 6).Value = CType(ds.Tables("Table").Rows(k).Item("DEALER").ToString, Double)
                worksheet.Cells(k + 1, 7).Value = CType(ds.Tables("Table").Rows(k).Item("totalAPB").ToString, Double)
            Next

        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' Rellena la gráfica "shopperPriceByModel por modelo"
    ''' </summary>
    ''' <param name="workbook"></param>
    ''' <param name="myTable"></param>
    ''' <param name="myTableTop8models"></param>
    ''' <remarks></remarks>
    Private Sub GenerarChart4(ByRef workbook As IWorkbook, ByVal myTable As String, ByVal myTableTop8models As String)
        Try
            Dim worksheet As Worksheet = workbook.Worksheets("chart #4")

            '******************************************************************************************
            '   DATOS PARA ESCRIBIR EN EXCEL
            '******************************************************************************************
            Dim sSQL As String = ""
            ' ShopperPrice is the weighted mean price minus the weighted mean MSBEST, following
            ' the same per-unit-then-weight pattern. For example, means of 23333 and 1500 give
            ' 21833.
            sSQL &= " select a.modelo,(sum(precio*mat) / sum(mat))- (sum(MSBEST*mat) / sum(mat)) as ShopperPrice, sum(mat) as mat,(sum(MSBEST*mat) / sum(mat)) as MSBEST from"
            sSQL &= String.Format(" (select modelo, [precio]/ nullif(mat,0) as precio, [MSBEST]/ nullif(mat,0) as MSBEST, mat  from {0}) a,", myTable)
            sSQL &= String.Format(" {0} b where a.modelo=b.modelo", myTableTop8models)
            sSQL &= " group by a.modelo order by a.modelo"
            Dim ds As New DataSet
            ds = WebDs.MyReader(sSQL, True, "WEBDS_PASSWORD_PLACEHOLDER", "Table")

            ' Only the model, ShopperPrice and MSBEST are written, to columns A to C.
            For k As Integer = 0 To ds.Tables("Table").Rows.Count - 1
                worksheet.Cells(k + 1, 0).Value = ds.Tables("Table").Rows(k).Item("modelo").ToString
                worksheet.Cells(k + 1, 1).Value = CType(ds.Tables("Table").Rows(k).Item("ShopperPrice").ToString, Double)
                worksheet.Cells(k + 1, 2).Value = CType(ds.Tables("Table").Rows(k).Item("MSBEST").ToString, Double)
            Next

        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' Rellena la gráfica "Prices por modelo"
    ''' </summary>
    ''' <param name="workbook"></param>
    ''' <param name="myTable"></param>
    ''' <param name="myTableTop8models"></param>
    ''' <remarks></remarks>
    Private Sub GenerarChart5(ByRef workbook As IWorkbook, ByVal myTable As String, ByVal myTableTop8models As String)
        Try
            Dim worksheet As Worksheet = workbook.Worksheets("chart #5")

            '******************************************************************************************
            '   DATOS PARA ESCRIBIR EN EXCEL
            '******************************************************************************************
            Dim sSQL As String = ""
            ' Puts three prices side by side: list price, list price minus benefit, and list price
            ' minus MSBEST. Each is a mat-weighted mean over the model's rows.
            sSQL &= " select a.modelo,(sum(precio*mat) / sum(mat)) as ListPrice,(sum(precio*mat) / sum(mat)) - (sum(beneficio*mat) / sum(mat)) as promoPrice,(sum(precio*mat) / sum(mat))- (sum(MSBEST*mat) / sum(mat)) as ShopperPrice, sum(mat) from"
            sSQL &= String.Format(" (select modelo, [beneficio]/ nullif(mat,0) as beneficio,[precio]/ nullif(mat,0) as precio, [MSBEST]/ nullif(mat,0) as MSBEST, mat  from {0}) a,", myTable)
            sSQL &= String.Format(" {0} b where a.modelo=b.modelo", myTableTop8models)
            sSQL &= " group by a.modelo order by a.modelo"
            Dim ds As New DataSet
            ds = WebDs.MyReader(sSQL, True, "WEBDS_PASSWORD_PLACEHOLDER", "Table")

            For k As Integer = 0 To ds.Tables("Table").Rows.Count - 1
                worksheet.Cells(k + 1, 0).Value = ds.Tables("Table").Rows(k).Item("modelo").ToString
                worksheet.Cells(k + 1, 1).Value = CType(ds.Tables("Table").Rows(k).Item("ListPrice").ToString, Double)
                ' The query's alias is promoPrice. The lookup by "PromoPrice" still finds that
                ' column because DataRow name lookup falls back to a case-insensitive match.
                worksheet.Cells(k + 1, 2).Value = CType(ds.Tables("Table").Rows(k).Item("PromoPrice").ToString, Double)
                worksheet.Cells(k + 1, 3).Value = CType(ds.Tables("Table").Rows(k).Item("ShopperPrice").ToString, Double)
            Next

        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' Rellena la gráfica "shareByTrPriceClass"
    ''' </summary>
    ''' <param name="workbook"></param>
    ''' <param name="myTable"></param>
    ''' <param name="myTableTop8models"></param>
    ''' <remarks></remarks>
    Private Sub GenerarChart6(ByRef workbook As IWorkbook, ByVal myTable As String, ByVal myTableTop8models As String)
        Try
            Dim worksheet As Worksheet = workbook.Worksheets("chart #6")

            '******************************************************************************************
            '   DATOS PARA ESCRIBIR EN EXCEL
            '******************************************************************************************
            Dim sSQL As String = ""
            ' The top models, in the same order as on the cover, become one pivot column each in
            ' the queries below.
            sSQL = String.Format(" select * from {0} order by 1", myTableTop8models)

            Dim ds As DataSet = WebDs.MyReader(sSQL, True, "WEBDS_PASSWORD_PLACEHOLDER", "Table")

            Dim modOrderColumns As String = ""
            Dim modCaseColumns As String = ""
            Dim modCaseTotalBasket As String = ""
            Dim modOrderColumnsTotalBasket As String = ""
            ' For each model, four SQL fragments are built: a NULL-safe sum of the model's column,
            ' a CASE that pivots mat into that column, the model's share of its own column total,
            ' and the GROUP BY list. With models M1 and M2 the pivot reads "'M1'=case when
            ' modelo='M1' then sum(mat) else 0 end,'M2'=…".
            For k As Integer = 0 To ds.Tables("Table").Rows.Count - 1
                modOrderColumns &= String.Format("isnull(sum([{0}]),0) as '{0}',", ds.Tables("Table").Rows(k).Item("Modelo"))
                modCaseColumns &= String.Format("'{0}'=case when modelo='{0}' then sum(mat) else 0 end,", ds.Tables("Table").Rows(k).Item("Modelo"))
                modCaseTotalBasket &= String.Format("[{0}]=case when sum(b.[{0}])=0 then 0 else a.[{0}] / (sum(b.[{0}])*1.0)end,", ds.Tables("Table").Rows(k).Item("Modelo"))
                modOrderColumnsTotalBasket &= String.Format("a.[{0}],", ds.Tables("Table").Rows(k).Item("Modelo"))
            Next
            ' totalBasket is appended last in every fragment, so it is always the final column.
            ' The header and value loops send that final column to column K.
            modOrderColumns &= "isnull(sum(totalBasket),0) as totalBasket "
            modCaseColumns &= "sum(mat) as totalBasket "
            modCaseTotalBasket &= "[totalBasket]=case when sum(b.[totalBasket])=0 then 0 else a.[totalBasket] / (sum(b.[totalBasket])*1.0) end "
            modOrderColumnsTotalBasket &= "a.[totalBasket] "

            ' The country and basket IDs are put into literals, so single quotes are doubled
            ' first. Id_Basket must already be set, and GenerarExcel_PricePosition sets it to "0"
            ' when it is Nothing.
            Dim codPais As String = o_interval.Cod_Pais.Replace("'", "''")
            Dim idBasket As String = o_interval.Id_Basket.Replace("'", "''")

            ' The first statement pivots mat per price range and model, then right-joins the
            ' basket's PRICE ranges from BASKETS_TRA. Every range appears even with no sales, and
            ' isnull turns empty cells into 0. The result is stored in #a.
            sSQL = "select b.trPrecioAg, "
            sSQL &= modOrderColumns
            sSQL &= " into #a"
            sSQL &= " from"
            sSQL &= " ("
            sSQL &= " select trPrecioAg,"
            sSQL &= modOrderColumns
            sSQL &= " from"
            sSQL &= " ("
            sSQL &= " select trPrecioAg,"
            sSQL &= modCaseColumns
            sSQL &= String.Format(" from {0}", myTable)
            sSQL &= " group by trPrecioAg,modelo"
            sSQL &= " ) a"
            sSQL &= " group by trPrecioAg"
            sSQL &= " ) a right join"
            sSQL &= " ("
            sSQL &= String.Format(" select distinct ID as trPrecioAg from BASKETS_TRA where COD_PAIS='{0}' and ID_BASKET='{1}' and Tipo='PRICE'", codPais, idBasket)
            sSQL &= " ) b"
            ' Both sides are given one explicit collation so the text comparison of range IDs uses
            ' a single collation.
            sSQL &= " on a.trPrecioAg collate Modern_Spanish_CI_AS=b.trPrecioAg collate Modern_Spanish_CI_AS"
            sSQL &= " group by b.trPrecioAg"
            sSQL &= " order by b.trPrecioAg"
            sSQL &= " "
            ' The second statement cross-joins #a with its single-row column totals and divides
            ' each cell by its column total. If M1 has 3 units in range A and 1 in range B, the
            ' shares are 0.75 and 0.25. A zero total gives 0 instead of dividing by zero.
            sSQL &= " select a.trPrecioAg, "
            sSQL &= modCaseTotalBasket
            sSQL &= " from #a a,(select "
            sSQL &= modOrderColumns
            sSQL &= "  from #a) b"
            sSQL &= " group by a.trPrecioAg,"
            sSQL &= modOrderColumnsTotalBasket
            sSQL &= " order by a.trPrecioAg"

            ds = WebDs.MyReader(sSQL, True, "WEBDS_PASSWORD_PLACEHOLDER", "Table")

            ' Headers start at column 1 because column 0 is the range ID. Model names fill B
            ' onward, and the last column (totalBasket) goes to column K. With eight models this
            ' leaves column J as the template has it.
            For k As Integer = 1 To ds.Tables("Table").Columns.Count - 1
                If k = ds.Tables("Table").Columns.Count - 1 Then
                    worksheet.Cells(0, 10).Value = ds.Tables("Table").Columns(k).ColumnName
                Else
                    worksheet.Cells(0, k).Value = ds.Tables("Table").Columns(k).ColumnName
                End If
            Next

            ' Share values use the same column mapping as the headers. Row k+1 holds range k in
            ' trPrecioAg order.
            For k As Integer = 0 To ds.Tables("Table").Rows.Count - 1
                For h As Integer = 1 To ds.Tables("Table").Columns.Count - 1
                    If h = 0 Then
                        worksheet.Cells(k + 1, 0).Value = ds.Tables("Table").Rows(k).Item(h).ToString
                    Else
                        If h = ds.Tables("Table").Columns.Count - 1 Then
                            worksheet.Cells(k + 1, 10).Value = CType(ds.Tables("Table").Rows(k).Item(h).ToString, Double)
                        Else
                            worksheet.Cells(k + 1, h).Value = CType(ds.Tables("Table").Rows(k).Item(h).ToString, Double)
                        End If
                    End If
                Next
            Next


            ' The range IDs are read again in ID order and written into column A as the row labels
            ' for the shares written above.
            sSQL = String.Format("select distinct ID as trPrecioAg from BASKETS_TRA where COD_PAIS='{0}' and ID_BASKET='{1}' and Tipo='PRICE' ORDER BY 1", codPais, idBasket)
            ds = WebDs.MyReader(sSQL, True, "WEBDS_PASSWORD_PLACEHOLDER", "Table")

            For k As Integer = 0 To ds.Tables("Table").Rows.Count - 1
                worksheet.Cells(k + 1, 0).Value = ds.Tables("Table").Rows(k).Item(0).ToString
            Next

            ' The template reserves rows 1 to 11 for price ranges. Each pass removes the first
            ' unused row, and the rows below shift up into that index. With 7 ranges the loop runs
            ' for k = 8 to 11, removing row 8 four times and leaving the header plus rows 1–7.
            For k As Integer = ds.Tables("Table").Rows.Count + 1 To 11
                worksheet.Rows.Remove(ds.Tables("Table").Rows.Count + 1)
            Next
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


End Class
