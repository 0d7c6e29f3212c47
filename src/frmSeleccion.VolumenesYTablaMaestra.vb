Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSplashScreen

Partial Public Class frmSeleccion
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Brand picked in frmSelecMarcaOrden, read by ConstruirTablaOrden_Baskets after the dialog
    ''' closes; when not empty, that brand gets ORDEN 1.
    ''' </summary>
    Public marcaSeleccionadaOrden As String

    'Subs Distribution Volumes...
    '___________________________________________________________________________
    Private Sub GenerarHPdistrvolumes(ByRef workbook As DevExpress.Spreadsheet.IWorkbook, myTable As String, myTableTop8models As String)
        Try
            Dim worksheet As Worksheet = workbook.Worksheets("HP distr volumes")

            Dim ds As New DataSet
            Dim sql As String = ""

            Dim col1 As String = ""
            Dim col2 As String = ""
            ' col1 and col2 are used below as the CV band column fragments, so this call must fill
            ' them; col2 goes into the innermost query, which also groups by trCVAg, and col1 into
            ' the middle one.
            FillSqlTramos("CV", o_interval, col1, col2)

            ' The innermost query sums mat per price and CV band, the middle one per price band;
            ' the right join with the PRICE bands of BASKETS_TRA gives every defined band a row,
            ' and isnull turns bands without registrations into 0.
            sql = "select b.trPrecioAg, "
            sql += col1
            sql += " isnull(SUM(totalBasket),0)       AS Total "
            sql += " from"
            sql += " ("
            sql += " select trPrecioAg,"
            sql += col1
            sql += " isnull(SUM(totalBasket),0)       AS totalBasket "
            sql += " from"
            sql += " ("
            sql += " select trPrecioAg,"
            sql += col2
            sql += " SUM(mat) AS totalBasket"
            sql += " from " & myTable
            ' Placeholder replaced before each run: by nothing for the basket table, and by a
            ' MODELO filter for each model's block.
            sql += " STR*MODELO*STR "
            sql += " group by trPrecioAg,trCVAg"
            sql += " ) a"
            sql += " group by trPrecioAg"
            sql += " ) a right join"
            sql += " ("
            sql += " select distinct ID as trPrecioAg from BASKETS_TRA where COD_PAIS='" & Replace(o_interval.Cod_Pais, "'", "''") & "' and ID_BASKET='" & Replace(o_interval.Id_Basket, "'", "''") & "' and Tipo='PRICE'"
            sql += " ) b"
            ' Both sides use the same case-insensitive collation, so the join compares band names
            ' alike whatever the columns' own collations.
            sql += " on a.trPrecioAg collate Modern_Spanish_CI_AS=b.trPrecioAg collate Modern_Spanish_CI_AS"
            sql += " group by b.trPrecioAg"
            sql += " order by b.trPrecioAg"

            ds = WebDs.MyReader(sql.Replace("STR*MODELO*STR", ""), True, "YOUR_SERVICE_KEY", "Table")

            ' Headers go on zero-based row 2; band columns start at column 1, while the last
            ' result column, Total, always goes to column 11 (L), the sheet's total column,
            ' whatever the band count.
            For NumCols As Integer = 1 To ds.Tables("Table").Columns.Count - 1
                If NumCols = ds.Tables("Table").Columns.Count - 1 Then
                    worksheet.Cells(2, 11).Value = ds.Tables("Table").Columns.Item(NumCols).ColumnName
                Else
                    worksheet.Cells(2, NumCols).Value = ds.Tables("Table").Columns.Item(NumCols).ColumnName
                End If
            Next

            ' Data starts on zero-based row 3; column 0 is the band name as text and the rest are
            ' converted with CDbl, which throws on non-numeric text.
            For numRows As Integer = 0 To ds.Tables("Table").Rows.Count - 1
                For NumCols As Integer = 0 To ds.Tables("Table").Columns.Count - 1
                    If NumCols = 0 Then
                        worksheet.Cells(numRows + 3, NumCols).Value = ds.Tables("Table").Rows(numRows)(NumCols).ToString
                    ElseIf NumCols = ds.Tables("Table").Columns.Count - 1 Then
                        worksheet.Cells(numRows + 3, 11).Value = CDbl(ds.Tables("Table").Rows(numRows)(NumCols).ToString)
                    Else
                        worksheet.Cells(numRows + 3, NumCols).Value = CDbl(ds.Tables("Table").Rows(numRows)(NumCols).ToString)
                    End If
                Next
            Next
            ' Result columns are the band name, one column per CV band and Total, so numCols1 is
            ' the CV band count plus two.
            Dim numCols1 As Integer = ds.Tables("Table").Columns.Count

            Dim sql1 As String = ""
            sql1 = String.Format(" select * from {0} order by 1", myTableTop8models)

            Dim ds2 As New DataSet
            ds2 = WebDs.MyReader(sql1, True, "YOUR_SERVICE_KEY", "Table")

            ' Model k writes its name at zero-based row 11k+3, column 14 (O), and its rows from
            ' 11k+4, with bands from column 15 and the total at column 25 (Z). Example: the second
            ' model (k = 1) has its name on row 14 and data from row 15.
            For numrows2 As Integer = 0 To ds2.Tables("Table").Rows.Count - 1
                ds = WebDs.MyReader(sql.Replace("STR*MODELO*STR", String.Format("WHERE MODELO='{0}' ", Replace(ds2.Tables("Table").Rows(numrows2)("modelo").ToString, "'", "''"))), True, "YOUR_SERVICE_KEY", "Table")
                worksheet.Cells(numrows2 * 11 + 3, 14).Value = ds2.Tables("Table").Rows(numrows2)("modelo").ToString
                For numRows As Integer = 0 To ds.Tables("Table").Rows.Count - 1
                    For NumCols As Integer = 1 To ds.Tables("Table").Columns.Count - 1
                        If NumCols = ds.Tables("Table").Columns.Count - 1 Then
                            worksheet.Cells(numrows2 * 11 + 4 + numRows, 25).Value = CDbl(ds.Tables("Table").Rows(numRows)(NumCols).ToString)
                        Else
                            worksheet.Cells(numrows2 * 11 + 4 + numRows, 14 + NumCols).Value = CDbl(ds.Tables("Table").Rows(numRows)(NumCols).ToString)
                        End If
                    Next
                Next
            Next
            Dim worksheet2 As Worksheet = workbook.Worksheets("HP distr volumes%")
            Dim np As Integer
            ' np is the number of price bands, the row count each table above received.
            sql = String.Format("select distinct ID as trPrecioAg from BASKETS_TRA where COD_PAIS='{0}' and ID_BASKET='{1}' and Tipo='PRICE'", Replace(o_interval.Cod_Pais, "'", "''"), Replace(o_interval.Id_Basket, "'", "''"))
            ds = WebDs.MyReader(sql, True, "YOUR_SERVICE_KEY", "Table")
            np = ds.Tables("Table").Rows.Count
            Dim myRange As Range
            ' Ten band rows are laid out at sheet rows 4 to 13; this deletes sheet row 4+np
            ' repeatedly, each time shifting the rest up, 10-np times on both sheets. Example: np
            ' = 6 deletes four rows at sheet row 10.
            For numrows As Integer = 4 + np To 13
                myRange = worksheet.Range(String.Format("A{0}{1}{2}{3}", 4 + np, ":", "L", 4 + np))
                worksheet.DeleteCells(myRange, DeleteMode.ShiftCellsUp)
                myRange = worksheet2.Range(String.Format("A{0}{1}{2}{3}", 4 + np, ":", "L", 4 + np))
                worksheet2.DeleteCells(myRange, DeleteMode.ShiftCellsUp)
            Next
            ' Blocks are handled from the last up so deletions in a lower block do not move the
            ' addresses of blocks above. A block with a model loses its 10-np unused band rows
            ' below its data; a block without one loses all eleven rows from its name row.
            For NumRows2 As Integer = 7 To 0 Step -1
                If NumRows2 <= ds2.Tables("Table").Rows.Count - 1 Then
                    For numrows As Integer = NumRows2 * 11 + 4 + np To NumRows2 * 11 + 4 + 9
                        myRange = worksheet.Range(String.Format("O{0}{1}{2}{3}", NumRows2 * 11 + 5 + np, ":", "Z", NumRows2 * 11 + 5 + np))
                        worksheet.DeleteCells(myRange, DeleteMode.ShiftCellsUp)
                        myRange = worksheet2.Range(String.Format("O{0}{1}{2}{3}", NumRows2 * 11 + 5 + np, ":", "Z", NumRows2 * 11 + 5 + np))
                        worksheet2.DeleteCells(myRange, DeleteMode.ShiftCellsUp)
                    Next
                Else
                    For numrows As Integer = NumRows2 * 11 + 4 - 1 To NumRows2 * 11 + 4 + 9
                        myRange = worksheet.Range(String.Format("O{0}{1}{2}{3}", NumRows2 * 11 + 4, ":", "Z", NumRows2 * 11 + 4))
                        worksheet.DeleteCells(myRange, DeleteMode.ShiftCellsUp)
                        myRange = worksheet2.Range(String.Format("O{0}{1}{2}{3}", NumRows2 * 11 + 4, ":", "Z", NumRows2 * 11 + 4))
                        worksheet2.DeleteCells(myRange, DeleteMode.ShiftCellsUp)
                    Next
                End If
            Next

            ' The right-hand blocks have ten CV band columns, 15 to 24; this removes the unused
            ' ones after the last used band. It runs before the left-hand removal, which would
            ' otherwise shift these columns.
            For NumCols As Integer = 14 + numCols1 - 1 To 24
                worksheet.Columns.Remove(14 + numCols1 - 1)
                worksheet2.Columns.Remove(14 + numCols1 - 1)
            Next

            ' Same for the basket table, whose unused band columns run from numCols1-1 to 10.
            For numCols As Integer = numCols1 - 1 To 10
                worksheet.Columns.Remove(numCols1 - 1)
                worksheet2.Columns.Remove(numCols1 - 1)
            Next
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Fills "Trim distr volumes" with one 51-row block per top-eight model: the model's trims as
    ''' rows, CV bands as columns and a total. It then removes the unused rows of each block on this
    ''' sheet and "Trim distr volumes %", repairs the Total general formulas and removes unused band
    ''' columns.
    ''' </summary>
    Private Sub GenerarTrimdistrvolumes(ByRef workbook As DevExpress.Spreadsheet.IWorkbook, myTable As String, myTableTop8models As String)
        Try
            Dim worksheet As Worksheet = workbook.Worksheets("Trim distr volumes")

            Dim ds As New DataSet
            Dim sql As String = ""

            Dim ds2 As New DataSet

            Dim col1 As String = ""
            Dim col2 As String = ""
            FillSqlTramos("CV", o_interval, col1, col2)

            sql = String.Format(" select * from {0} order by 1", myTableTop8models)
            ds2 = WebDs.MyReader(sql, True, "YOUR_SERVICE_KEY", "Table")

            ' Eight slots, one per model block; the top-models table holds at most eight rows
            ' because ConstruirSqlExcel_PricePosition selects top 8.
            Dim valoresPrecios(7) As Integer
            Dim valoresDatos(7) As Integer
            Dim NumCol As Integer = 0

            For numRows2 As Integer = 0 To ds2.Tables("Table").Rows.Count - 1
                ' Inner query: per trim and CV band, registrations and sum(precio*mat)/sum(mat);
                ' the outer query sums per trim and orders trims by the sum of those price values.
                sql = "SELECT	acabados," & col1
                sql += " isnull(SUM(totalBasket),0)      AS totalBasket "
                sql += " FROM ("
                sql += " SELECT 	acabados,sum(precio*mat)/sum(mat) as precio," & col2
                sql += " SUM(mat) AS totalBasket "
                sql += " FROM " & myTable
                sql += " STR*MODELO*STR"
                sql += " GROUP BY acabados,trCVAg)a GROUP BY acabados order by sum(precio) "

                ' Progress percentage: the third of eight models gives 300/8 = 37.5, which
                ' Math.Round turns into 38.
                SplashScreenManager.Default.SetWaitFormDescription(String.Format("Fill in Trim distr volumes... {0}%", Math.Round(CDbl((numRows2 + 1) * 100) / CDbl(ds2.Tables("Table").Rows.Count), 0)))
                ds = WebDs.MyReader(sql.Replace("STR*MODELO*STR", String.Format("WHERE MODELO='{0}' ", Replace(ds2.Tables("Table").Rows(numRows2)("modelo").ToString, "'", "''"))), True, "YOUR_SERVICE_KEY", "Table")
                ' Block k has the model name on row 51k+6 and trims from 51k+7; the total column
                ' is 11 as on the HP sheet.
                worksheet.Cells(51 * numRows2 + 6, 0).Value = ds2.Tables("Table").Rows(numRows2)("modelo").ToString
                NumCol = ds.Tables("Table").Columns.Count

                For numRows As Integer = 0 To ds.Tables("Table").Rows.Count - 1
                    For NumCols As Integer = 0 To ds.Tables("Table").Columns.Count - 1
                        If NumCols = 0 Then
                            worksheet.Cells(51 * numRows2 + 7 + numRows, NumCols).Value = ds.Tables("Table").Rows(numRows)(NumCols).ToString
                        ElseIf NumCols = ds.Tables("Table").Columns.Count - 1 Then
                            worksheet.Cells(51 * numRows2 + 7 + numRows, 11).Value = CDbl(ds.Tables("Table").Rows(numRows)(NumCols).ToString)
                        Else
                            worksheet.Cells(51 * numRows2 + 7 + numRows, NumCols).Value = CDbl(ds.Tables("Table").Rows(numRows)(NumCols).ToString)
                        End If
                    Next
                Next
                ' valoresPrecios is the first row after the trims and valoresDatos the last row
                ' before the next block's name row. Example: k = 0 with five trims gives rows 12
                ' to 56, which are removed below.
                valoresPrecios(numRows2) = 51 * numRows2 + 7 + ds.Tables("Table").Rows.Count
                valoresDatos(numRows2) = 51 * (numRows2 + 1) + 7 - 2
            Next
            SplashScreenManager.Default.SetWaitFormDescription("Rendering report...")
            ' Blocks without a model still hold 0 and are widened to start at their name row,
            ' 51k+6, so the whole block is removed.
            For numRows2 As Integer = 0 To UBound(valoresDatos)
                If valoresPrecios(numRows2).ToString = "0" Then
                    valoresPrecios(numRows2) = 51 * numRows2 + 7 - 1
                    valoresDatos(numRows2) = 51 * (numRows2 + 1) + 7 - 2
                End If
            Next

            Dim worksheet2 As Worksheet = workbook.Worksheets("Trim distr volumes %")
            Dim contRe As Integer = 1
            ' BeginUpdate batches the many removals; EndUpdate sits in Finally so it runs even
            ' when a removal throws.
            workbook.BeginUpdate()
            ' Blocks are removed from the last to the first, and each block from its bottom row
            ' up, so indices still to be used do not shift.
            For contador As Integer = UBound(valoresDatos) To 0 Step -1
                SplashScreenManager.Default.SetWaitFormDescription(String.Format("Rendering report... {0}%", Math.Round(CDbl(contRe * 100) / CDbl(UBound(valoresDatos) + 1), 0)))
                For index As Integer = valoresDatos(contador) To valoresPrecios(contador) Step -1
                    worksheet.Rows.Remove(index)
                    worksheet2.Rows.Remove(index)
                Next
                contRe += 1
            Next
            ' Looks for the "Total general" label in column 0 within the first 1001 rows; when it
            ' is absent, cont stays 0 and the formulas of row 0 are edited.
            Dim cont As Integer = 0
            For contador As Integer = 0 To 1000
                If worksheet.Cells(contador, 0).Value.ToString = "Total general" Then
                    cont = contador
                    Exit For
                End If
            Next
            For contador As Integer = 1 To 11
                ' Removing rows leaves broken-reference entries followed by the ";" separator in
                ' the total formulas; deleting that text keeps the remaining references.
                worksheet.Cells(cont, contador).Formula = worksheet.Cells(cont, contador).Formula.Replace("#¡REF!;", "")
            Next

            ' NumCol is the column count of the last model's result, the CV band count plus two;
            ' columns from NumCol-1 through 10 were unused band columns and are removed from both
            ' sheets.
            For NumCols As Integer = NumCol - 1 To 10
                worksheet.Columns.Remove(NumCol - 1)
                worksheet2.Columns.Remove(NumCol - 1)
            Next
        Catch ex As Exception
            Throw ex
        Finally
            workbook.EndUpdate()
        End Try
    End Sub


    'Subs used in GeneretePPTX
    '___________________________________________________________________________
    Private Function GenerarTablaMaestra(tipo As String, mytable1 As String, mytable2 As String, mytable3 As String) As String
        Try
            Dim result As String = ""
            Dim Sql As New System.Text.StringBuilder
            Dim SqlGraph As New System.Text.StringBuilder

            Select Case tipo
                Case "Report"
                    Sql.Append(ConstruirTablaID_Baskets(tipo))
                    SqlGraph.Append(ConstruirSqlExcel_PricePosition(mytable1, mytable2))
                Case "Promotional Activity"
                    Sql.Append(ConstruirTablaID_Baskets(tipo))
                    Sql.Append(ConstruirTablaOrden_Baskets(tipo, mytable3))
                    SqlGraph.Append(ConstruirSqlExcel_PromotionalActivity(mytable1, mytable2, mytable3))
                Case "Average Promo Benefit"
                    Sql.Append(ConstruirTablaID_Baskets(tipo))
                    ' This type always uses #tempOrden, the table the average benefit batch joins
                    ' with.
                    Sql.Append(ConstruirTablaOrden_Baskets(tipo, "#tempOrden"))
                    SqlGraph.Append(ConstruirSqlPPTX_AveragePromoBenefit(mytable1))
                Case Else
            End Select

            'Saving data for other working with them.
            If SqlGraph.Length = 0 Then
                Return result
            Else
                Sql.Append(SqlGraph)
            End If

            ' The wait form opens only after the SQL is built, which for Promotional Activity may
            ' already have shown the brand dialog.
            SplashScreenManager.ShowForm(Me, GetType(WaitForm_SetDescription.WaitForm1), True, True, False)
            SplashScreenManager.Default.SetWaitFormDescription("Fetching data...")
            ' Runs the whole batch without reading a result set.
            WebDs.MyReader(Sql.ToString, False, "YOUR_SERVICE_KEY", "")
            result = mytable1

            Sql.Clear()
            Sql.Append("Select count(*) from " & mytable1)
            ' A count of "0" means the batch produced no rows, and the caller gets "" as for a
            ' failed build.
            If WebDs.MyReader(Sql.ToString, True, "YOUR_SERVICE_KEY", "table").Tables("table").Rows(0)(0).ToString = "0" Then
                result = ""
            End If

            Return result
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>The name of a master table of this user: nombre_IdUser (letters, digits and _ only).</summary>
    Private Function NombreTablaMaestra(ByVal nombre As String) As String
        ' Non-word characters of IdUser are dropped, so nombre "T" with IdUser "ab.c-1" gives
        ' "T_abc1".
        Return nombre & "_" & System.Text.RegularExpressions.Regex.Replace(UserInfo.IdUser, "\W", "")
    End Function

    ''' <summary>True when the from and to months are chosen (ComprobarFechas has read them into VarConsultas); else tells the user.</summary>
    Private Function FechasElegidas() As Boolean
        If Dev_LstAñoDesde.SelectedItem Is Nothing OrElse Dev_LstMesDesde.SelectedItem Is Nothing OrElse
           Dev_LstAñoHasta.SelectedItem Is Nothing OrElse Dev_LstMesHasta.SelectedItem Is Nothing Then
            MsgBox("Some time selection is missing", MsgBoxStyle.Critical, "360 Analyzer Tool")
            Return False
        End If
        ComprobarFechas()
        Return True
    End Function

    ''' <summary>Closes the wait form of the basket outputs and tells the user texto.</summary>
    Private Sub AvisarUsuario(ByVal texto As String, ByVal estilo As MsgBoxStyle)
        SplashScreenManager.CloseForm(False)
        Cursor.Current = Cursors.Default
        MsgBox(texto, estilo, "360 Analyzer Tool")
    End Sub

    ''' <summary>
    ''' Returns SQL that creates mytableMarcaOrden and inserts each brand with its ORDEN, the brands
    ''' coming from a query on Vista_Baskets for the current basket, run here. For Promotional
    ''' Activity the first brand is the one an admin picks in frmSelecMarcaOrden or else the
    ''' basket's own brand; for Average Promo Benefit three fixed brands get fixed positions around
    ''' the rest.
    ''' </summary>
    Private Function ConstruirTablaOrden_Baskets(TIPO As String, mytableMarcaOrden As String) As String
        Dim sql1 As New System.Text.StringBuilder
        Dim sql As New System.Text.StringBuilder

        ' Single quotes are stripped from brand names, so they can be pasted into the insert
        ' literals below without escaping.
        sql1.AppendLine(String.Format("Select distinct replace([MARCA],'''','') as MARCA from Vista_Baskets where "))
        ' Each non-empty part of datosBaskets adds one condition ending in "AND".
        If Not datosBaskets(0) = Nothing Then sql1.AppendLine(String.Format(" COD_PAIS_BASKET='{0}' AND", Replace(datosBaskets(0), "'", "''")))
        If Not datosBaskets(1) = Nothing Then sql1.AppendLine(String.Format(" MARCA_BASKET='{0}' AND", Replace(datosBaskets(1), "'", "''")))
        If Not datosBaskets(2) = Nothing Then sql1.AppendLine(String.Format(" MODELO_BASKET='{0}' AND", Replace(datosBaskets(2), "'", "''")))
        If Not datosBaskets(3) = Nothing Then sql1.AppendLine(String.Format(" ID_BASKET_BASKET='{0}' AND", Replace(datosBaskets(3), "'", "''")))
        If TIPO = "Average Promo Benefit" Then
            sql1.AppendLine(String.Format(" replace([MARCA],'''','') not in ('SEAT','VOLKSWAGEN','SKODA') AND"))
        End If
        ' Cuts the last "AND" of the condition list, counting back from a two-character line
        ' break; at least one condition must have been added or the cut would fall inside "where".
        sql1 = sql1.Remove(sql1.Length - 5, 4)
        sql1.AppendLine(String.Format(" Order by 1"))

        If TIPO = "Promotional Activity" Then
            ' Only Promotional Activity names a permanent table that can remain from an earlier
            ' run; the other caller passes #tempOrden.
            sql.AppendLine(String.Format(" IF OBJECT_ID('{0}', 'U') IS NOT NULL DROP	TABLE {0} ", mytableMarcaOrden))
        End If
        sql.AppendLine(String.Format(" CREATE TABLE {0}([MARCA] nvarchar(75) NULL,[ORDEN] int NULL ) ", mytableMarcaOrden))
        If TIPO = "Promotional Activity" Then
            If UserInfo.accessBasketsAdmin Then
                ' The dialog gets the brand query, and the wait form is closed before the modal
                ' dialog opens.
                frmSelecMarcaOrden.sql = sql1.ToString
                SplashScreenManager.CloseForm()
                frmSelecMarcaOrden.ShowDialog()

                Dim ds As New DataSet
                ds = WebDs.MyReader(sql1.ToString, True, "YOUR_SERVICE_KEY", "Table")
                ' The chosen brand gets ORDEN 1 and the others 2, 3, … in query order, skipping
                ' it. Example: brands A, B, C with B chosen give B 1, A 2, C 3.
                If Not marcaSeleccionadaOrden = "" Then
                    sql.AppendLine(String.Format("insert into {1} values('{0}',1)", Replace(marcaSeleccionadaOrden, "'", "''"), mytableMarcaOrden))
                    Dim cont As Integer = 2
                    For numRows As Integer = 0 To ds.Tables("Table").Rows.Count - 1
                        If Not ds.Tables("Table").Rows(numRows)("MARCA").ToString = marcaSeleccionadaOrden Then
                            sql.AppendLine(String.Format("insert into {2} values('{0}',{1})", ds.Tables("Table").Rows(numRows)("MARCA").ToString, cont, mytableMarcaOrden))
                            cont += 1
                        End If
                    Next
                Else
                    ' With no choice, brands get 1 to n in query order.
                    For numRows As Integer = 0 To ds.Tables("Table").Rows.Count - 1
                        sql.AppendLine(String.Format("insert into {2} values('{0}',{1})", ds.Tables("Table").Rows(numRows)("MARCA").ToString, numRows + 1, mytableMarcaOrden))
                    Next
                End If
            Else
                Dim ds As New DataSet
                ds = WebDs.MyReader(sql1.ToString, True, "YOUR_SERVICE_KEY", "Table")
                ' Users without admin access get the basket's own brand, datosBaskets(1), first in
                ' the same way.
                If Not datosBaskets(1) = Nothing Then
                    sql.AppendLine(String.Format("insert into {1} values('{0}',1)", Replace(datosBaskets(1), "'", "''"), mytableMarcaOrden))
                    Dim cont As Integer = 2
                    For numRows As Integer = 0 To ds.Tables("Table").Rows.Count - 1
                        If Not ds.Tables("Table").Rows(numRows)("MARCA").ToString = datosBaskets(1) Then
                            sql.AppendLine(String.Format("insert into {2} values('{0}',{1})", ds.Tables("Table").Rows(numRows)("MARCA").ToString, cont, mytableMarcaOrden))
                            cont += 1
                        End If
                    Next
                Else
                    For numRows As Integer = 0 To ds.Tables("Table").Rows.Count - 1
                        sql.AppendLine(String.Format("insert into {2} values('{0}',{1})", ds.Tables("Table").Rows(numRows)("MARCA").ToString, numRows + 1, mytableMarcaOrden))
                    Next
                End If
            End If
        Else
            ' The three fixed brands are excluded from the query; one gets ORDEN 1, the listed
            ' brands 11, 12, … in query order, and the other two 97 and 98. Example: three listed
            ' brands take 11, 12 and 13.
            Dim ds As New DataSet
            ds = WebDs.MyReader(sql1.ToString, True, "YOUR_SERVICE_KEY", "Table")
            sql.AppendLine(String.Format("insert into {1} values('{0}',1)", "SEAT", mytableMarcaOrden))
            For numRows As Integer = 0 To ds.Tables("Table").Rows.Count - 1
                sql.AppendLine(String.Format("insert into {2} values('{0}',{1})", ds.Tables("Table").Rows(numRows)("MARCA").ToString, 10 + numRows + 1, mytableMarcaOrden))
            Next
            sql.AppendLine(String.Format("insert into {1} values('{0}',{2})", "VOLKSWAGEN", mytableMarcaOrden, 97))
            sql.AppendLine(String.Format("insert into {1} values('{0}',{2})", "SKODA", mytableMarcaOrden, 98))
        End If

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Drops the tables of a finished report; the brand order table is dropped only when a name is
    ''' given.
    ''' </summary>
    Private Sub BorrarTablaMaestra(mytable As String, myTableTop8models As String, mytableMarcaOrden As String)
        Dim Sql As String = ""

        Sql += String.Format(" IF OBJECT_ID('{0}', 'U') IS NOT NULL DROP TABLE {0}", mytable)
        Sql += String.Format(" IF OBJECT_ID('{0}', 'U') IS NOT NULL DROP TABLE {0}", myTableTop8models)
        If Not mytableMarcaOrden = "" Then
            Sql += String.Format(" IF OBJECT_ID('{0}', 'U') IS NOT NULL DROP TABLE {0}", mytableMarcaOrden)
        End If
        WebDs.MyReader(Sql, False, "YOUR_SERVICE_KEY", "")
    End Sub

End Class
