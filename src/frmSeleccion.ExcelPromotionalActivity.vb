Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSplashScreen

Partial Public Class frmSeleccion
    Inherits DevExpress.XtraEditors.XtraForm


    ''' <summary>
    ''' The promotional activity workbook of the chosen baskets (up to 12, 7 models each) over the 12
    ''' months up to the selected month: builds the master tables and the brand order, fills a copy of
    ''' the template (cover, baskets, APB by type of promotion, by month and quarter, by month) and
    ''' saves it under My Documents.
    ''' </summary>
    Private Sub GenerarExcel_PromotionalActivity()
        ' Stops before any table is built or workbook created when FechasElegidas returns False,
        ' so there is nothing to dispose or delete.
        If Not FechasElegidas() Then Exit Sub
        ' Three master-table names are fixed here and passed to every later step. They are also
        ' the names deleted in Finally, so they must stay the same for the whole run.
        Dim myTablePromoBaskets As String = NombreTablaMaestra("tmpPromoActivity")
        Dim myTableModelosBaskets As String = NombreTablaMaestra("tmpPromoActivityModels")
        Dim myTableMarcaOrden As String = NombreTablaMaestra("tmpPromoActivityOrder")
        ' The workbook is created before Try so that Finally can always dispose it. This includes
        ' the early Exit Sub below, because Finally still runs on that path.
        Dim workbook As IWorkbook = New Workbook
        Try
            Cursor.Current = Cursors.WaitCursor
            ' An empty string from GenerarTablaMaestra is taken to mean no rows for the basket in
            ' the period. Exiting here still runs Finally, so any master tables are dropped.
            If GenerarTablaMaestra("Promotional Activity", myTablePromoBaskets, myTableModelosBaskets, myTableMarcaOrden) = "" Then
                AvisarUsuario("There is no data for the basket in the selected period", MsgBoxStyle.Exclamation)
                Exit Sub
            End If
            ' Every sheet that the fill steps look up by name ("Cover", "Baskets", "Report", "type
            ' of promotion", "mes y quarter para tabla", "datos mes") comes from this template
            ' resource.
            workbook.LoadDocument(My.Resources.PromotionalActivity_template, DevExpress.Spreadsheet.DocumentFormat.Xlsx)
            SplashScreenManager.Default.SetWaitFormDescription("Fill in Cover and Baskets...")
            ' Must run first. Its result holds one column per basket, with row 0 as the basket id
            ' and row 1 as the model count. The other three fill steps need it to know how many
            ' basket blocks to write and which id to filter by.
            Dim dataBaskets(,) As String = InsertarFechas_Baskets(workbook, myTablePromoBaskets, myTableModelosBaskets)
            SplashScreenManager.Default.SetWaitFormDescription("Fill in type of promotion...")
            InsertarTypeOfPromotion(workbook, dataBaskets, myTablePromoBaskets, myTableModelosBaskets)
            SplashScreenManager.Default.SetWaitFormDescription("Fill in months and quarters...")
            InsertarMesQuarter(workbook, dataBaskets, myTablePromoBaskets, myTableModelosBaskets)
            SplashScreenManager.Default.SetWaitFormDescription("Fill in monthly data...")
            InsertarDatosMes(workbook, dataBaskets, myTablePromoBaskets, myTableModelosBaskets)
            SplashScreenManager.Default.SetWaitFormDescription("Saving report...")
            ' The file goes straight into My Documents. SaveDocument overwrites an existing file
            ' of the generated name, or fails into the Catch if that file is locked.
            Dim fichero As String = IO.Path.Combine(My.Computer.FileSystem.SpecialDirectories.MyDocuments, GenerarNombreFicheroExcel("Promotional Activity", datosBaskets))
            workbook.SaveDocument(fichero, DevExpress.Spreadsheet.DocumentFormat.Xlsx)
            AvisarUsuario("The report has been saved in:" & vbCrLf & fichero, MsgBoxStyle.Information)
        Catch ex As Exception
            AvisarUsuario("The report could not be made:" & vbCrLf & ex.Message, MsgBoxStyle.Critical)
        Finally
            ' Workbook disposal and table cleanup run on success, on failure and on the no-data
            ' exit alike.
            workbook.Dispose()
            Try
                ' Cleanup errors are swallowed so that a failed delete cannot replace the message
                ' the user was already shown.
                BorrarTablaMaestra(myTablePromoBaskets, myTableModelosBaskets, myTableMarcaOrden)
            Catch
            End Try
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Fills the "type of promotion" sheet in 16-row blocks, one per basket. Each block has up to
    ''' 14 model rows (up to 7 models times the two monthly periods) followed by the two TOTAL rows
    ''' for those periods. Rows whose column A stays empty are then removed so the blocks close up.
    ''' </summary>
    Private Sub InsertarTypeOfPromotion(ByRef workbook As DevExpress.Spreadsheet.IWorkbook, dataBaskets(,) As String, myTablePromoBaskets As String, myTableModelosBaskets As String)
        Try

            Dim sheet As Worksheet
            sheet = workbook.Worksheets("type of promotion")
            Dim strQuery As String = ""
            Dim strings(2) As String

            ' Arrays are references, so ConstruirStringsFechas fills this three-slot array in
            ' place even though it takes it ByVal.
            Call ConstruirStringsFechas("type of promotion", VarConsultas.FechaHastaFormat2, strings)


            Dim y As Integer
            For y = 0 To UBound(dataBaskets, 2)
                ' The outer select averages each benefit per car over the months of a period,
                ' weighting every month by its cars. For example, months with 10 and 30 cars at
                ' 100 and 200 per car give (1000+6000)/40 = 175.
                strQuery = "select Segmento as Segment,Orden,period,Modelo as Model,"
                strQuery += " cast(sum([CASH]*mat) / sum(mat) as int) as [CASH],cast(sum([TRADE_IN]*mat) / sum(mat) as int) as [TRADE_IN],cast(sum([G_FINAN]*mat) / sum(mat) as int) as [G_FINAN],"
                strQuery += " cast(sum([PRODUCT]*mat) / sum(mat) as int) as [PRODUCT],cast(sum([SERVICE]*mat) / sum(mat) as int) as [SERVICE],cast(sum([DEALER]*mat) / sum(mat) as int) as [DEALER],"
                strQuery += " cast(sum([Total APB]*mat) / sum(mat) as int) as [Total APB]"
                strQuery += " from"
                strQuery += " ("
                ' strings(0) opens the inner select with SEGMENTO and the period label. strings(1)
                ' adds each type's per-car value for one model and month. strings(2) keeps only
                ' the two last months.
                strQuery += strings(0)
                strQuery += " a.Modelo,a.ORDEN,sum(mat) as mat,"
                strQuery += strings(1)
                strQuery += " from " + myTablePromoBaskets + " a," + myTableModelosBaskets + " b where a.ID_BASKET_BASKET=b.ID_BASKET_BASKET "
                strQuery += " and a.marca=b.MARCA and a.modelo=b.MODELO and a.ID_BASKET_BASKET=" + dataBaskets(0, y)
                strQuery += strings(2)
                strQuery += " group by SEGMENTO,a.Marca,a.Modelo,a.ORDEN,fecha"
                strQuery += " ) a"
                strQuery += " group by SEGMENTO,period,Modelo,ORDEN"
                ' The batch carries a second select right after this ORDER BY. The data call
                ' therefore returns two result tables, "Table" and "Table1".
                strQuery += " order by orden asc,period desc"

                ' The TOTAL query repeats the same weighting, but across the basket's brands
                ' instead of per model. It gives one row per period with Orden left empty.
                strQuery += " select 'TOTAL' as Segment,'' as Orden,period,'TOTAL' as Model,"
                strQuery += " cast(sum([CASH]*mat) / sum(mat) as int) as [CASH],cast(sum([TRADE_IN]*mat) / sum(mat) as int) as [TRADE_IN],cast(sum([G_FINAN]*mat) / sum(mat) as int) as [G_FINAN],"
                strQuery += " cast(sum([PRODUCT]*mat) / sum(mat) as int) as [PRODUCT],cast(sum([SERVICE]*mat) / sum(mat) as int) as [SERVICE],cast(sum([DEALER]*mat) / sum(mat) as int) as [DEALER],"
                strQuery += " cast(sum([Total APB]*mat) / sum(mat) as int) as [Total APB]"
                strQuery += " from"
                strQuery += " ("
                ' Removing "SEGMENTO," lets the inner rows group by brand and month only, so all
                ' segments fold into the TOTAL line.
                strQuery += strings(0).Replace("SEGMENTO,", "")
                strQuery += " sum(mat) as mat,"
                strQuery += strings(1)
                strQuery += " from " + myTablePromoBaskets + " a," + myTableModelosBaskets + " b where a.ID_BASKET_BASKET=b.ID_BASKET_BASKET "
                strQuery += " and a.marca=b.MARCA and a.modelo=b.MODELO and a.ID_BASKET_BASKET=" + dataBaskets(0, y)
                strQuery += strings(2)
                strQuery += " group by a.Marca,fecha"
                strQuery += " ) a"
                strQuery += " group by period"
                strQuery += " order by period desc"

                ' The returned DataSet replaces the empty one just created.
                Dim ds As New DataSet
                ds = WebDs.MyReader(strQuery, True, "SERVICE_KEY_PLACEHOLDER", "Table")

                ' Column names are rewritten on row 0 for every basket. They come from the first
                ' select, and the TOTAL rows use the same column order.
                For i As Integer = 0 To ds.Tables("Table").Columns.Count - 1
                    sheet.Cells(0, i).Value = ds.Tables("Table").Columns(i).ToString
                Next

                For i As Integer = 0 To ds.Tables("Table").Rows.Count - 1
                    For j As Integer = 0 To ds.Tables("Table").Columns.Count - 1
                        ' Columns 0, 2 and 3 (Segment, period, Model) are written as text. Orden
                        ' and the benefit columns become integers. A NULL, which reads as "",
                        ' becomes 0, for instance when a period had no cars.
                        If j <= 3 And j <> 1 Then
                            sheet.Cells(1 + 16 * y + i, j).Value = ds.Tables("Table").Rows(i).Item(j).ToString
                        ElseIf ds.Tables("Table").Rows(i).Item(j).ToString = "" Then
                            sheet.Cells(1 + 16 * y + i, j).Value = 0
                        Else
                            sheet.Cells(1 + 16 * y + i, j).Value = CInt(ds.Tables("Table").Rows(i).Item(j).ToString)
                        End If
                    Next
                Next

                ' TOTAL rows start at 16*(y+1)-1. For the first basket that is rows 15 and 16,
                ' just below model rows 1 to 14, and for the second it is rows 31 and 32.
                For i As Integer = 0 To ds.Tables("Table1").Rows.Count - 1
                    For j As Integer = 0 To ds.Tables("Table1").Columns.Count - 1
                        If j <= 3 And j <> 1 Then
                            sheet.Cells(1 + (16 * (y + 1) - 1) + i - 1, j).Value = ds.Tables("Table1").Rows(i).Item(j).ToString
                        ElseIf ds.Tables("Table1").Rows(i).Item(j).ToString = "" Then
                            sheet.Cells(1 + (16 * (y + 1) - 1) + i - 1, j).Value = 0
                        Else
                            sheet.Cells(1 + (16 * (y + 1) - 1) + i - 1, j).Value = CInt(ds.Tables("Table1").Rows(i).Item(j).ToString)
                        End If
                    Next
                Next
            Next

            ' numFilas starts at 16 times the basket count, the last row any block can use. It
            ' shrinks by one with each removal.
            Dim fin As Boolean = False
            Dim numFilas As Integer = 16 * UBound(dataBaskets, 2) + 16

            ' Each pass scans from the top, deletes the first row whose column A is empty and then
            ' starts over. The loop ends only after a full pass finds no empty cell. Row 0 holds
            ' the header, so it is never removed.
            Do While fin = False
                For i As Integer = 0 To numFilas
                    If sheet.Cells(i, 0).Value.ToString = "" Then
                        sheet.Rows.Remove(i)
                        numFilas = numFilas - 1
                        fin = False
                        Exit For
                    Else
                        fin = True
                    End If
                Next
            Loop
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Fills "mes y quarter para tabla" in 8-row blocks per basket, starting at row 3: up to 7
    ''' model rows and then the TOTAL row. Slots for missing models are left blank here rather than
    ''' removed.
    ''' </summary>
    Private Sub InsertarMesQuarter(ByRef workbook As DevExpress.Spreadsheet.IWorkbook, dataBaskets(,) As String, myTablePromoBaskets As String, myTableModelosBaskets As String)
        Try
            Dim sheet As Worksheet
            sheet = workbook.Worksheets("mes y quarter para tabla")

            Dim strQuery As String = ""
            Dim strings(1) As String


            ' This type uses only two query parts. The date limits live inside each period
            ' column's CASE, so the query has no separate fecha filter.
            Call ConstruirStringsFechas("mes y quarter para tabla", VarConsultas.FechaHastaFormat2, strings)


            For y As Integer = 0 To UBound(dataBaskets, 2)
                ' strings(0) expands to one integer column per period: the selected month, then
                ' each calendar quarter touching the 12 months. Each is the car-weighted Total APB
                ' per car of the inner model-month rows.
                strQuery = " select Market,Segmento,Marca,Orden,Modelo,"
                strQuery += strings(0)
                strQuery += " from"
                strQuery += " ("
                strQuery += " select a.pais as Market,Segmento,a.Marca,a.Orden,a.Modelo,"
                strQuery += strings(1)
                strQuery += " from " + myTablePromoBaskets + " a," + myTableModelosBaskets + " b where a.ID_BASKET_BASKET=b.ID_BASKET_BASKET "
                strQuery += " and a.marca=b.MARCA and a.modelo=b.MODELO and a.ID_BASKET_BASKET=" + dataBaskets(0, y)
                strQuery += " group by a.pais,Segmento,a.Marca,a.Orden,a.Modelo,fecha"
                strQuery += " ) a"
                strQuery += " group by Market,SEGMENTO,Marca,Orden,Modelo"
                ' The TOTAL select follows in the same batch and arrives as "Table1".
                strQuery += " Order by Orden"

                ' The inner rows group by market, segment and month. The outer grouping uses
                ' constant brand, order and model values, so segments merge into one TOTAL row per
                ' market.
                strQuery += " select Market,'TOTAL' as Segmento,Marca,Orden,Modelo,"
                strQuery += strings(0)
                strQuery += " from"
                strQuery += " ("
                strQuery += " select a.pais as Market,Segmento,'TOTAL' as Marca,'' as Orden,'TOTAL' as Modelo,"
                strQuery += strings(1)
                strQuery += " from " + myTablePromoBaskets + " a," + myTableModelosBaskets + " b where a.ID_BASKET_BASKET=b.ID_BASKET_BASKET "
                strQuery += " and a.marca=b.MARCA and a.modelo=b.MODELO and a.ID_BASKET_BASKET=" + dataBaskets(0, y)
                strQuery += " group by a.pais,Segmento,fecha"
                strQuery += " ) a"
                ' This second select has no ORDER BY.
                strQuery += " group by Market,Marca,Orden,Modelo"


                Dim ds As New DataSet
                ds = WebDs.MyReader(strQuery, True, "SERVICE_KEY_PLACEHOLDER", "Table")

                ' Headers go on row 2, and the period names from strings(0) become the column
                ' titles.
                For i As Integer = 0 To ds.Tables("Table").Columns.Count - 1
                    sheet.Cells(2, i).Value = ds.Tables("Table").Columns(i).ToString
                Next

                For i As Integer = 0 To ds.Tables("Table").Rows.Count - 1
                    For j As Integer = 0 To ds.Tables("Table").Columns.Count - 1
                        ' Columns 0, 1, 2 and 4 (Market, Segmento, Marca, Modelo) are text. Orden
                        ' and the period columns are integers, with NULL written as 0.
                        If j <= 4 And j <> 3 Then
                            sheet.Cells(3 + 8 * y + i, j).Value = ds.Tables("Table").Rows(i).Item(j).ToString
                        ElseIf ds.Tables("Table").Rows(i).Item(j).ToString = "" Then
                            sheet.Cells(3 + 8 * y + i, j).Value = 0
                        Else
                            sheet.Cells(3 + 8 * y + i, j).Value = CInt(ds.Tables("Table").Rows(i).Item(j).ToString)
                        End If
                    Next
                Next

                ' The TOTAL row lands at 3+8*(y+1)-1: row 10 for the first basket, just after its
                ' seven model slots on rows 3 to 9.
                For i As Integer = 0 To ds.Tables("Table1").Rows.Count - 1
                    For j As Integer = 0 To ds.Tables("Table1").Columns.Count - 1
                        If j <= 4 And j <> 3 Then
                            sheet.Cells(3 + (8 * (y + 1) - 1) + i, j).Value = ds.Tables("Table1").Rows(i).Item(j).ToString
                        ElseIf ds.Tables("Table1").Rows(i).Item(j).ToString = "" Then
                            sheet.Cells(3 + (8 * (y + 1) - 1) + i, j).Value = 0
                        Else
                            sheet.Cells(3 + (8 * (y + 1) - 1) + i, j).Value = CInt(ds.Tables("Table1").Rows(i).Item(j).ToString)
                        End If
                    Next
                Next
            Next

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Fills "datos mes" in the same 8-row block layout as the month-and-quarter sheet, with one
    ''' column per month for the 12 months. It also writes readable month names on row 1 above the
    ''' data columns.
    ''' </summary>
    Private Sub InsertarDatosMes(ByRef workbook As IWorkbook, dataBaskets(,) As String, myTablePromoBaskets As String, myTableModelosBaskets As String)
        Try

            Dim sheet As Worksheet
            sheet = workbook.Worksheets("datos mes")
            Dim strQuery As String = ""
            Dim strings(2) As String


            ' For this type strings(2) is a comma list of month names. It matches the 12 columns
            ' of strings(0) one for one.
            Call ConstruirStringsFechas("datos mes", VarConsultas.FechaHastaFormat2, strings)

            For y As Integer = 0 To UBound(dataBaskets, 2)

                ' Market, Segmento, Marca and Orden take the first five columns, so the month
                ' columns start at column 5.
                strQuery = "select Market,Segmento,Marca as Brand,Orden,Modelo as Model,"
                strQuery += strings(0)
                strQuery += " from"
                strQuery += " ("
                strQuery += " select a.pais as Market,Segmento,a.Marca,a.Orden,a.Modelo,"
                strQuery += strings(1)
                strQuery += " from " + myTablePromoBaskets + " a," + myTableModelosBaskets + " b where a.ID_BASKET_BASKET=b.ID_BASKET_BASKET "
                strQuery += " and a.marca=b.MARCA and a.modelo=b.MODELO and a.ID_BASKET_BASKET=" + dataBaskets(0, y)
                strQuery += " group by a.pais,Segmento,a.Marca,a.Orden,a.Modelo,fecha"
                strQuery += " ) a"
                strQuery += " group by Market,Segmento,Marca,Orden,Modelo"
                strQuery += " Order by Orden"

                ' The TOTAL row weights the per-car Total APB of every segment of the basket by
                ' its cars, once per month column.
                strQuery += " select Market,'TOTAL' as Segmento,Marca as Brand,Orden,Modelo as Model,"
                strQuery += strings(0)
                strQuery += " from"
                strQuery += " ("
                strQuery += " select a.pais as Market,Segmento,'TOTAL' as Marca,'' as Orden,'TOTAL' as Modelo,"
                strQuery += strings(1)
                strQuery += " from " + myTablePromoBaskets + " a," + myTableModelosBaskets + " b where a.ID_BASKET_BASKET=b.ID_BASKET_BASKET "
                strQuery += " and a.marca=b.MARCA and a.modelo=b.MODELO and a.ID_BASKET_BASKET=" + dataBaskets(0, y)
                strQuery += " group by a.pais,Segmento,fecha"
                strQuery += " ) a"
                strQuery += " group by Market,Marca,Orden,Modelo"


                Dim ds As New DataSet
                ds = WebDs.MyReader(strQuery, True, "SERVICE_KEY_PLACEHOLDER", "Table")

                ' Row 2 receives the yyyy-MM column names. Row 1, written next, carries the month
                ' names above the same columns.
                For i As Integer = 0 To ds.Tables("Table").Columns.Count - 1
                    sheet.Cells(2, i).Value = ds.Tables("Table").Columns(i).ToString
                Next

                ' Splitting on commas assumes no month name contains a comma. Name i sits above
                ' column 5+i, which is data column i.
                Dim strMeses() As String = strings(2).Split(","c)
                For i As Integer = 0 To UBound(strMeses)
                    sheet.Cells(1, 5 + (i)).Value = strMeses(i)
                Next

                ' Same text and number rule as the other sheets. Column 3 (Orden) and the month
                ' columns are numeric, and NULL becomes 0.
                For i As Integer = 0 To ds.Tables("Table").Rows.Count - 1
                    For j As Integer = 0 To ds.Tables("Table").Columns.Count - 1
                        If j <= 4 And j <> 3 Then
                            sheet.Cells(3 + 8 * y + i, j).Value = ds.Tables("Table").Rows(i).Item(j).ToString
                        ElseIf ds.Tables("Table").Rows(i).Item(j).ToString = "" Then
                            sheet.Cells(3 + 8 * y + i, j).Value = 0
                        Else
                            sheet.Cells(3 + 8 * y + i, j).Value = CInt(ds.Tables("Table").Rows(i).Item(j).ToString)
                        End If
                    Next
                Next

                ' TOTAL row at 3+8*(y+1)-1, which is row 10 for the first basket and 18 for the
                ' second.
                For i As Integer = 0 To ds.Tables("Table1").Rows.Count - 1
                    For j As Integer = 0 To ds.Tables("Table1").Columns.Count - 1
                        If j <= 4 And j <> 3 Then
                            sheet.Cells(3 + (8 * (y + 1) - 1) + i, j).Value = ds.Tables("Table1").Rows(i).Item(j).ToString
                        ElseIf ds.Tables("Table1").Rows(i).Item(j).ToString = "" Then
                            sheet.Cells(3 + (8 * (y + 1) - 1) + i, j).Value = 0
                        Else
                            sheet.Cells(3 + (8 * (y + 1) - 1) + i, j).Value = CInt(ds.Tables("Table1").Rows(i).Item(j).ToString)
                        End If
                    Next
                Next
            Next

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' The period parts of the promotional activity queries, from the data-until date fechaHasta
    ''' (yyyyMMdd); the master table holds the 12 months up to that month. "type of promotion":
    ''' strings(0) opens the inner select with SEGMENTO and the period (that month or the month before,
    ''' as yyyy-MM), strings(1) gives each type's benefit per car, strings(2) keeps those two months.
    ''' "mes y quarter para tabla" (that month, then the calendar quarters of the 12 months) and "datos
    ''' mes" (the 12 months): strings(1) gives the inner rows' month, cars and Total APB per car,
    ''' strings(0) one column per period (the Total APB per car weighted by cars); for "datos mes"
    ''' strings(2) is the comma list of the months' names over those columns.
    ''' </summary>
    Private Sub ConstruirStringsFechas(ByVal tipo As String, ByVal fechaHasta As String, ByVal strings() As String)
        ' Invariant culture keeps both the parse and the yyyyMMdd and yyyy-MM texts independent of
        ' the machine's regional settings.
        Dim inv As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
        Dim hasta As Date = Date.ParseExact(fechaHasta, "yyyyMMdd", inv)
        ' Moving to the first of the month makes "fecha >= hasta" catch the whole selected month
        ' whatever day was passed in.
        hasta = New Date(hasta.Year, hasta.Month, 1)
        ' Wraps a date as a quoted yyyyMMdd literal for the SQL text.
        Dim f = Function(d As Date) "'" & d.ToString("yyyyMMdd", inv) & "'"
        If tipo = "type of promotion" Then
            ' Rows from the selected month on are labelled with that month and all earlier rows
            ' with the month before. The strings(2) filter limits the earlier rows to exactly that
            ' month.
            strings(0) = String.Format("select SEGMENTO,case when fecha>={0} then '{1}' else '{2}' end as period,", f(hasta), hasta.ToString("yyyy-MM", inv), hasta.AddMonths(-1).ToString("yyyy-MM", inv))
            ' Each type's sum is divided by the cars of the same model and month. nullif turns a
            ' zero-car month into NULL instead of a division error, and the outer weighted average
            ' then skips it.
            strings(1) = String.Join(",", From c In {"CASH", "TRADE_IN", "G_FINAN", "PRODUCT", "SERVICE", "DEALER", "Total APB"} Select String.Format("sum([{0}])/nullif(sum(mat),0) as [{0}]", c))
            ' Keeps only rows from the first day of the previous month on.
            strings(2) = " and fecha>=" & f(hasta.AddMonths(-1))
            Exit Sub
        End If
        ' Each period: its first month, the month after it ends, its column name.
        Dim periodos As New List(Of Tuple(Of Date, Date, String))
        ' The monthly type makes 12 one-month periods, from 11 months before hasta up to hasta,
        ' each ending at the next month's first day.
        If tipo = "datos mes" Then
            For i As Integer = -11 To 0
                periodos.Add(Tuple.Create(hasta.AddMonths(i), hasta.AddMonths(i + 1), hasta.AddMonths(i).ToString("yyyy-MM", inv)))
            Next
            ' Labels pair MesDesdeNumero's month name with the year, in the same order as the
            ' period columns.
            strings(2) = String.Join(",", From p In periodos Select MesDesdeNumero(p.Item1.Month) & " " & p.Item1.Year)
        Else
            ' The quarterly type starts with the selected month on its own and then adds the
            ' quarters.
            periodos.Add(Tuple.Create(hasta, hasta.AddMonths(1), hasta.ToString("yyyy-MM", inv)))
            ' The quarter loop starts from the quarter holding the earliest of the 12 months.
            Dim q As Date = hasta.AddMonths(-11)
            ' This snaps to the quarter's first month: months 1–3 map to 1, 4–6 to 4, and so on.
            ' With hasta in March, 11 months earlier is April, which gives four quarters, Q2 to
            ' Q1. With hasta in May it is June, snapped to April, which gives five quarters, Q2 to
            ' Q2.
            q = New Date(q.Year, ((q.Month - 1) \ 3) * 3 + 1, 1)
            Do While q <= hasta
                ' The column name is the year plus Q1 to Q4 from the quarter's first month. Each
                ' quarter runs three months up to the first day after it.
                periodos.Add(Tuple.Create(q, q.AddMonths(3), q.Year & " Q" & ((q.Month - 1) \ 3 + 1)))
                q = q.AddMonths(3)
            Loop
        End If
        ' The inner rows give per model and month the cars and the Total APB per car. nullif
        ' avoids division by zero.
        strings(1) = "fecha,sum(mat) as mat,sum([Total APB])/nullif(sum(mat),0) as apb"
        ' Each column keeps only inner rows within its half-open range [start, end). It sums
        ' apb*mat over mat, so the result is weighted by cars. A range with no cars gives NULL,
        ' which the fillers write as 0.
        strings(0) = String.Join(",", From p In periodos Select String.Format("cast(sum(case when fecha>={0} and fecha<{1} then apb*mat end)/nullif(sum(case when fecha>={0} and fecha<{1} then mat end),0) as int) as [{2}]", f(p.Item1), f(p.Item2), p.Item3))
    End Sub

    ''' <summary>
    ''' Fills Cover, Baskets and Report. It returns a 2-by-n array, with basket ids in row 0 and
    ''' model counts in row 1, in the order the baskets appear on the Baskets grid.
    ''' </summary>
    Private Function InsertarFechas_Baskets(ByRef workbook As IWorkbook, myTablePromoBaskets As String, myTableModelosBaskets As String) As String(,)
        Try

            Dim workSheetEstudio As Worksheet = workbook.Worksheets("Cover")

            Dim strQuery As String = ""
            ' The aggregate without GROUP BY returns a single row, so the loop below runs once.
            strQuery = String.Format(" select cast(min(fecha) as date) as beginDate,cast(max(FECHA) as date) as endDate,month(max(FECHA)) as numMonth from {0} order by 1", myTablePromoBaskets)
            Dim ds As New DataSet
            ds = WebDs.MyReader(strQuery, True, "SERVICE_KEY_PLACEHOLDER", "Table")
            Dim beginDate As Date
            Dim endDate As Date
            For i As Integer = 0 To ds.Tables("Table").Rows.Count - 1

                ' Dates go to C24 and D24 and the month name of the last date to C26. beginDate
                ' and endDate are kept for the Report time frame.
                workSheetEstudio.Cells(23, 2).Value = CDate(ds.Tables("Table").Rows(i).Item("beginDate").ToString)
                workSheetEstudio.Cells(23, 3).Value = CDate(ds.Tables("Table").Rows(i).Item("endDate").ToString)
                beginDate = CDate(ds.Tables("Table").Rows(i).Item("beginDate").ToString)
                endDate = CDate(ds.Tables("Table").Rows(i).Item("endDate").ToString)
                workSheetEstudio.Cells(25, 2).Value = MesDesdeNumero(CInt(ds.Tables("Table").Rows(i).Item("numMonth").ToString))
                ' The currency label in C27 depends on whether the first element of datosBaskets
                ' equals "GB".
                If datosBaskets(0) = "GB" Then
                    workSheetEstudio.Cells(26, 2).Value = "MARKET / £  "
                Else
                    workSheetEstudio.Cells(26, 2).Value = "MARKET / €  "
                End If

            Next

            workSheetEstudio = workbook.Worksheets("Baskets")
            ' One column at first. It grows with ReDim Preserve, which may only change the last
            ' dimension.
            Dim arrayBaskets(1, 0) As String

            ' The join matches BASKETS_MOD models whether or not they are wrapped in single
            ' quotes. In SQL '''' is one quote character, and the CASE strips one from each end
            ' before comparing.
            strQuery = String.Format("  select a.ID_BASKET_BASKET,a.MARCA_BASKET,a.BASKET,a.MODELO,[ID], [VERSION], [MODELYEAR], [BODYTYPE], [PLAZAS], [FUEL], [CO2], [TRACCION], [CAMBIO], [CV], [KW], [CC], [NPTAS], [NUM_VELOCIDADES], [ACABADOS], [PRECIO]  from " + myTableModelosBaskets + " a,BASKETS_MOD mo " &
                " where a.ID_BASKET_BASKET=mo.ID_BASKET and a.MODELO=case when left(mo.MODELO,1)='''' and  right(mo.MODELO,1) ='''' then left(right(mo.modelo,len(mo.modelo)-1),len(mo.modelo)-2) " &
                " else mo.modelo end " &
                " order by a.MARCA_BASKET,a.BASKET,Orden ")
            ds = WebDs.MyReader(strQuery, True, "SERVICE_KEY_PLACEHOLDER", "Table")

            Dim rowNum As Integer = 4
            Dim columnNum As Integer = 1
            Dim baskeIni As String = ""
            Dim numBase As Integer = 0
            Dim numModelInBasket As Integer = 0
            ' Rows are ordered by brand basket, basket and Orden, so each basket's models are
            ' contiguous and a change of BASKET marks the next basket.
            For i As Integer = 0 To ds.Tables("Table").Rows.Count - 1
                ' A new basket writes its name in its grid cell and its first model on the row
                ' below.
                If baskeIni <> ds.Tables("Table").Rows(i).Item("BASKET").ToString Then
                    baskeIni = ds.Tables("Table").Rows(i).Item("BASKET").ToString
                    numModelInBasket = 1
                    ' The new column is added before numBase is incremented, so the id goes to
                    ' index numBase while it still counts the earlier baskets.
                    ReDim Preserve arrayBaskets(1, numBase)
                    arrayBaskets(0, numBase) = ds.Tables("Table").Rows(i).Item("ID_BASKET_BASKET").ToString

                    ' Baskets fill a 4-wide grid in three bands starting on rows 4, 13 and 22. For
                    ' example, basket 6 lands at row 13, column 2.
                    numBase = numBase + 1
                    Select Case numBase

                        Case 1 To 4
                            rowNum = 4
                        Case 5 To 8
                            rowNum = 13
                        Case 9 To 12
                            rowNum = 22
                    End Select
                    Select Case numBase
                        Case 1, 5, 9
                            columnNum = 1
                        Case 2, 6, 10
                            columnNum = 2
                        Case 3, 7, 11
                            columnNum = 3
                        Case 4, 8, 12
                            columnNum = 4
                    End Select

                    workSheetEstudio.Cells(rowNum, columnNum).Value = ds.Tables("Table").Rows(i).Item("BASKET").ToString
                    rowNum = rowNum + 1
                    ' An ID of "0" writes the model name followed by its attribute text. Any other
                    ' ID writes the model, three spaces and the version.
                    If ds.Tables("Table").Rows(i).Item("ID").ToString = "0" Then
                        workSheetEstudio.Cells(rowNum, columnNum).Value = ds.Tables("Table").Rows(i).Item("MODELO").ToString
                        Dim myCommentario As String = crearComentario(ds.Tables("Table").Rows(i))
                        If myCommentario <> "" Then
                            workSheetEstudio.Cells(rowNum, columnNum).Value = workSheetEstudio.Cells(rowNum, columnNum).Value.ToString + myCommentario
                        End If
                    Else
                        workSheetEstudio.Cells(rowNum, columnNum).Value = ds.Tables("Table").Rows(i).Item("MODELO").ToString & Chr(32) & Chr(32) & Chr(32) & ds.Tables("Table").Rows(i).Item("VERSION").ToString
                    End If
                Else
                    ' Later models of the same basket go one row lower in the same column.
                    rowNum = rowNum + 1
                    If ds.Tables("Table").Rows(i).Item("ID").ToString = "0" Then
                        workSheetEstudio.Cells(rowNum, columnNum).Value = ds.Tables("Table").Rows(i).Item("MODELO").ToString
                        Dim myCommentario As String = crearComentario(ds.Tables("Table").Rows(i))
                        If myCommentario <> "" Then
                            workSheetEstudio.Cells(rowNum, columnNum).Value = workSheetEstudio.Cells(rowNum, columnNum).Value.ToString + myCommentario
                        End If
                    Else
                        workSheetEstudio.Cells(rowNum, columnNum).Value = ds.Tables("Table").Rows(i).Item("MODELO").ToString & Chr(32) & Chr(32) & Chr(32) & ds.Tables("Table").Rows(i).Item("VERSION").ToString
                    End If
                    numModelInBasket = numModelInBasket + 1
                End If
                ' The count is rewritten after every row, so when a basket ends it holds that
                ' basket's number of models.
                arrayBaskets(1, numBase - 1) = CStr(numModelInBasket)
            Next

            workSheetEstudio = workbook.Worksheets("Report")
            workSheetEstudio.Cells(3, 0).Value = "Time Frame: " + MesDesdeNumero(beginDate.Month) + "/" + CStr(beginDate.Year) + " - " + MesDesdeNumero(endDate.Month) + "/" + CStr(endDate.Year)


            ' Report rows 10 to 21 are one per basket slot, and slots beyond the baskets found are
            ' hidden. With 5 baskets, rows 15 to 21 are hidden.
            For i As Integer = UBound(arrayBaskets, 2) + 1 To 12 - 1
                workSheetEstudio.Rows(10 + i).Visible = False
            Next
            workSheetEstudio = workbook.Worksheets("Cover")
            ' G29 on Cover receives today's date without the time.
            workSheetEstudio.Cells(28, 6).Value = Now.Date


            Return arrayBaskets
        Catch ex As Exception
            Throw ex
        End Try

    End Function


    ''' <summary>
    ''' Builds ";Label:value" for each attribute that reads non-empty, so NULLs are skipped. The
    ''' leading semicolon separates the text from the model name it is appended to, and an empty
    ''' result means no attributes were found.
    ''' </summary>
    Private Function crearComentario(x As DataRow) As String
        Dim myComentario As String = ""
        If x.Item("MODELYEAR").ToString <> "" Then
            myComentario += ";Model year:" + x.Item("MODELYEAR").ToString
        End If
        If x.Item("BODYTYPE").ToString <> "" Then
            myComentario += ";Body Type:" + x.Item("BODYTYPE").ToString
        End If
        If x.Item("PLAZAS").ToString <> "" Then
            myComentario += ";Seats:" + x.Item("PLAZAS").ToString
        End If
        If x.Item("FUEL").ToString <> "" Then
            myComentario += ";Fuel:" + x.Item("FUEL").ToString
        End If
        If x.Item("CO2").ToString <> "" Then
            myComentario += ";Co2:" + x.Item("CO2").ToString
        End If
        If x.Item("TRACCION").ToString <> "" Then
            myComentario += ";Wheel drive:" + x.Item("TRACCION").ToString
        End If
        If x.Item("CAMBIO").ToString <> "" Then
            myComentario += ";Transmision:" + x.Item("CAMBIO").ToString
        End If
        If x.Item("CV").ToString <> "" Then
            myComentario += ";CV:" + x.Item("CV").ToString
        End If
        If x.Item("KW").ToString <> "" Then
            myComentario += ";KW:" + x.Item("KW").ToString
        End If
        If x.Item("CC").ToString <> "" Then
            myComentario += ";CC:" + x.Item("CC").ToString
        End If
        If x.Item("NPTAS").ToString <> "" Then
            myComentario += ";Doors:" + x.Item("NPTAS").ToString
        End If
        If x.Item("NUM_VELOCIDADES").ToString <> "" Then
            myComentario += ";Speeds:" + x.Item("NUM_VELOCIDADES").ToString
        End If
        If x.Item("ACABADOS").ToString <> "" Then
            myComentario += ";Trim:" + x.Item("ACABADOS").ToString
        End If
        If x.Item("PRECIO").ToString <> "" Then
            myComentario += ";Price:" + x.Item("PRECIO").ToString
        End If


        myComentario = myComentario + ""
        Return myComentario
    End Function

End Class
