Imports DevExpress.Spreadsheet

Partial Public Class frmSeleccion
    Inherits DevExpress.XtraEditors.XtraForm


    Private Sub InsertarTypeOfPromotion(ByRef workbook As DevExpress.Spreadsheet.IWorkbook, dataBaskets(,) As String, myTablePromoBaskets As String, myTableModelosBaskets As String)
        Try

            Dim sheet As Worksheet
            sheet = workbook.Worksheets("type of promotion")
            Dim strQuery As String = ""
            Dim strings(2) As String

            Call ContruirStringsFechas("type of promotion", VarConsultas.FechaHastaFormat2, strings)


            Dim y As Integer
            For y = 0 To UBound(dataBaskets, 2)
                strQuery = "select Segmento as Segment,Orden,period,Modelo as Model,"
                strQuery += " cast(sum([CASH]*mat) / sum(mat) as int) as [CASH],cast(sum([TRADE_IN]*mat) / sum(mat) as int) as [TRADE_IN],cast(sum([G_FINAN]*mat) / sum(mat) as int) as [G_FINAN],"
                strQuery += " cast(sum([PRODUCT]*mat) / sum(mat) as int) as [PRODUCT],cast(sum([SERVICE]*mat) / sum(mat) as int) as [SERVICE],cast(sum([DEALER]*mat) / sum(mat) as int) as [DEALER],"
                strQuery += " cast(sum([Total APB]*mat) / sum(mat) as int) as [Total APB]"
                strQuery += " from"
                strQuery += " ("
                strQuery += strings(0)
                strQuery += " a.Modelo,a.ORDEN,sum(mat) as mat,"
                strQuery += strings(1)
                strQuery += " from " + myTablePromoBaskets + " a," + myTableModelosBaskets + " b where a.ID_BASKET_BASKET=b.ID_BASKET_BASKET "
                strQuery += " and a.marca=b.MARCA and a.modelo=b.MODELO and a.ID_BASKET_BASKET=" + dataBaskets(0, y)
                strQuery += strings(2)
                strQuery += " group by SEGMENTO,a.Marca,a.Modelo,a.ORDEN,fecha"
                strQuery += " ) a"
                strQuery += " group by SEGMENTO,period,Modelo,ORDEN"
                strQuery += " order by orden asc,period desc"

                strQuery += " select 'TOTAL' as Segment,'' as Orden,period,'TOTAL' as Model,"
                strQuery += " cast(sum([CASH]*mat) / sum(mat) as int) as [CASH],cast(sum([TRADE_IN]*mat) / sum(mat) as int) as [TRADE_IN],cast(sum([G_FINAN]*mat) / sum(mat) as int) as [G_FINAN],"
                strQuery += " cast(sum([PRODUCT]*mat) / sum(mat) as int) as [PRODUCT],cast(sum([SERVICE]*mat) / sum(mat) as int) as [SERVICE],cast(sum([DEALER]*mat) / sum(mat) as int) as [DEALER],"
                strQuery += " cast(sum([Total APB]*mat) / sum(mat) as int) as [Total APB]"
                strQuery += " from"
                strQuery += " ("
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

                Dim ds As New DataSet
                ds = WebDs.MyReader(strQuery, True, "SERVICE_KEY_PLACEHOLDER", "Table")

                For i As Integer = 0 To ds.Tables("Table").Columns.Count - 1
                    sheet.Cells(0, i).Value = ds.Tables("Table").Columns(i).ToString
                Next

                For i As Integer = 0 To ds.Tables("Table").Rows.Count - 1
                    For j As Integer = 0 To ds.Tables("Table").Columns.Count - 1
                        If j <= 3 And j <> 1 Then
                            sheet.Cells(1 + 16 * y + i, j).Value = ds.Tables("Table").Rows(i).Item(j).ToString
                        ElseIf ds.Tables("Table").Rows(i).Item(j).ToString = "" Then
                            sheet.Cells(1 + 16 * y + i, j).Value = 0
                        Else
                            sheet.Cells(1 + 16 * y + i, j).Value = CInt(ds.Tables("Table").Rows(i).Item(j).ToString)
                        End If
                    Next
                Next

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

            Dim fin As Boolean = False
            Dim numFilas As Integer = 16 * UBound(dataBaskets, 2) + 16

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

    Private Sub InsertarMesQuarter(ByRef workbook As DevExpress.Spreadsheet.IWorkbook, dataBaskets(,) As String, myTablePromoBaskets As String, myTableModelosBaskets As String)
        Try
            Dim sheet As Worksheet
            sheet = workbook.Worksheets("mes y quarter para tabla")

            Dim strQuery As String = ""
            Dim strings(1) As String


            Call ContruirStringsFechas("mes y quarter para tabla", VarConsultas.FechaHastaFormat2, strings)


            For y As Integer = 0 To UBound(dataBaskets, 2)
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
                strQuery += " Order by Orden"

                strQuery += " select Market,'TOTAL' as Segmento,Marca,Orden,Modelo,"
                strQuery += strings(0)
                strQuery += " from"
                strQuery += " ("
                strQuery += " select a.pais as Market,Segmento,'TOTAL' as Marca,'' as Orden,'TOTAL' as Modelo,"
                strQuery += strings(1)
                strQuery += " from " + myTablePromoBaskets + " a," + myTableModelosBaskets + " b where a.ID_BASKET_BASKET=b.ID_BASKET_BASKET "
                strQuery += " and a.ID_BASKET_BASKET=" + dataBaskets(0, y)
                strQuery += " group by a.pais,Segmento,fecha"
                strQuery += " ) a"
                strQuery += " group by Market,Marca,Orden,Modelo"


                Dim ds As New DataSet
                ds = WebDs.MyReader(strQuery, True, "SERVICE_KEY_PLACEHOLDER", "Table")

                For i As Integer = 0 To ds.Tables("Table").Columns.Count - 1
                    sheet.Cells(2, i).Value = ds.Tables("Table").Columns(i).ToString
                Next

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

    Private Sub InsertarDatosMes(ByRef workbook As IWorkbook, dataBaskets(,) As String, myTablePromoBaskets As String, myTableModelosBaskets As String)
        Try

            Dim sheet As Worksheet
            sheet = workbook.Worksheets("datos mes")
            Dim strQuery As String = ""
            Dim strings(2) As String


            Call ContruirStringsFechas("datos mes", VarConsultas.FechaHastaFormat2, strings)

            For y As Integer = 0 To UBound(dataBaskets, 2)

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

                strQuery += " select Market,'TOTAL' as Segmento,Marca as Brand,Orden,Modelo as Model,"
                strQuery += strings(0)
                strQuery += " from"
                strQuery += " ("
                strQuery += " select a.pais as Market,Segmento,'TOTAL' as Marca,'' as Orden,'TOTAL' as Modelo,"
                strQuery += strings(1)
                strQuery += " from " + myTablePromoBaskets + " a," + myTableModelosBaskets + " b where a.ID_BASKET_BASKET=b.ID_BASKET_BASKET "
                strQuery += " and a.ID_BASKET_BASKET=" + dataBaskets(0, y)
                strQuery += " group by a.pais,Segmento,fecha"
                strQuery += " ) a"
                strQuery += " group by Market,Marca,Orden,Modelo"


                Dim ds As New DataSet
                ds = WebDs.MyReader(strQuery, True, "SERVICE_KEY_PLACEHOLDER", "Table")

                For i As Integer = 0 To ds.Tables("Table").Columns.Count - 1
                    sheet.Cells(2, i).Value = ds.Tables("Table").Columns(i).ToString
                Next

                Dim strBrandPlatfrom() As String = strings(2).Split(","c)
                For i As Integer = 0 To UBound(strBrandPlatfrom)
                    sheet.Cells(1, 5 + (i)).Value = strBrandPlatfrom(i)
                Next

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

    Private Function InsertarFechas_Baskets(ByRef workbook As IWorkbook, myTablePromoBaskets As String, myTableModelosBaskets As String) As String(,)
        Try

            Dim workSheetEstudio As Worksheet = workbook.Worksheets("Cover")

            Dim strQuery As String = ""
            strQuery = String.Format(" select cast(min(fecha) as date) as beginDate,cast(max(FECHA) as date) as endDate,month(max(FECHA)) as numMonth from {0} order by 1", myTablePromoBaskets)
            Dim ds As New DataSet
            ds = WebDs.MyReader(strQuery, True, "SERVICE_KEY_PLACEHOLDER", "Table")
            Dim beginDate As Date
            Dim endDate As Date
            For i As Integer = 0 To ds.Tables("Table").Rows.Count - 1

                workSheetEstudio.Cells(23, 2).Value = CDate(ds.Tables("Table").Rows(i).Item("beginDate").ToString)
                workSheetEstudio.Cells(23, 3).Value = CDate(ds.Tables("Table").Rows(i).Item("endDate").ToString)
                beginDate = CDate(ds.Tables("Table").Rows(i).Item("beginDate").ToString)
                endDate = CDate(ds.Tables("Table").Rows(i).Item("endDate").ToString)
                workSheetEstudio.Cells(25, 2).Value = MesDesdeNumero(CInt(ds.Tables("Table").Rows(i).Item("numMonth").ToString))
                If datosBaskets(0).ToString = "GB" Then
                    workSheetEstudio.Cells(26, 2).Value = "MARKET / £  "
                Else
                    workSheetEstudio.Cells(26, 2).Value = "MARKET / €  "
                End If

            Next

            workSheetEstudio = workbook.Worksheets("Baskets")
            Dim arrayBaskets(1, 0) As String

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
            For i As Integer = 0 To ds.Tables("Table").Rows.Count - 1
                If baskeIni <> ds.Tables("Table").Rows(i).Item("BASKET").ToString Then
                    baskeIni = ds.Tables("Table").Rows(i).Item("BASKET").ToString
                    numModelInBasket = 1
                    ReDim Preserve arrayBaskets(1, numBase)
                    arrayBaskets(0, numBase) = ds.Tables("Table").Rows(i).Item("ID_BASKET_BASKET").ToString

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
                arrayBaskets(1, numBase - 1) = CStr(numModelInBasket)
            Next

            workSheetEstudio = workbook.Worksheets("Report")
            workSheetEstudio.Cells(3, 0).Value = "Time Frame: " + MesDesdeNumero(beginDate.Month) + "/" + CStr(beginDate.Year) + " - " + MesDesdeNumero(endDate.Month) + "/" + CStr(endDate.Year)


            For i As Integer = UBound(arrayBaskets, 2) To 12 - 1
                workSheetEstudio.Rows(10 + i).Visible = False
            Next
            workSheetEstudio = workbook.Worksheets("Cover")
            workSheetEstudio.Cells(28, 6).Value = Now.Date


            Return arrayBaskets
        Catch ex As Exception
            Throw ex
        End Try

    End Function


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
