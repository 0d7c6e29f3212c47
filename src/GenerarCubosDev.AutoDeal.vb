' Builds, without running it, one T-SQL batch of three statements that report monthly vehicle
' sales, incentives and AutoDeal invoice figures, plus a helper that looks for a quoted dimension
' label in a collection. The first statement fills #AutoDeal with monthly averages per country and
' product from the invoice table. The second joins those rows with the promotions table into #M.
' The third rolls #M up by country, segment, vehicle attributes and month, weighting each figure
' by MAT, and then drops both temp tables. Temp tables last only for their session, so the whole
' string has to run as one batch on one connection.
Imports System.Text
Imports DevExpress.XtraEditors
Imports System.Data.SqlClient


Partial Public Module GenerarCubosDev

    ''' <summary>
    ''' Takes no parameters; the country list, date window and user id in the segment filter are all
    ''' fixed in the text, so a caller can only run the string as it is returned.
    ''' </summary>
    Private Function PruebasAutoDeal() As String
        Dim sql As New StringBuilder
        ' Pasted straight into both IN (...) clauses, so it must stay a comma-separated list of
        ' single-quoted codes.
        Dim listaPaises As String = "'ES','GB','FR','DE','IT'"

        ' Each invoice is given the first day of its month, using the invoice date when present
        ' and the order date otherwise. RIGHT('00'+'3',2) turns month 3 into '03', and the year is
        ' padded to four digits, so year+month+'01' is always an eight-character yyyymmdd string
        ' that CONVERT turns into a DATETIME. SQL Server won't accept a select alias in WHERE or
        ' GROUP BY, so the same CASE is repeated there. All three copies must stay identical, or
        ' rows filtered on one month end up grouped under another. Only rows with FACTURA_COMPLETA
        ' = 1 are counted.
        sql.AppendLine("SELECT PAIS," &
                       "        fecha =CASE" &
                       "                 WHEN fecha_factura IS NOT NULL THEN CONVERT(DATETIME, RIGHT('0000'+CONVERT(VARCHAR(4), Year(FECHA_FACTURA)), 4)" &
                       "                                                                   + RIGHT('00'+CONVERT(VARCHAR(2), Month(FECHA_FACTURA)), 2)" &
                       "                                                                   + '01')" &
                       "                 ELSE CONVERT(DATETIME, RIGHT('0000'+CONVERT(VARCHAR(4), Year(FECHA_PEDIDO)), 4)" &
                       "                                        + RIGHT('00'+CONVERT(VARCHAR(2), Month(FECHA_PEDIDO)), 2)" &
                       "                                        + '01')" &
                       "               END," &
                       "        ID_PRODUCTO," &
                       "        Avg(PVP_FINAL_EURO)       AS pvp_final_euro," &
                       "        Avg(DESCUENTO_TOTAL_EURO) AS descuento_total_euro," &
                       "        Avg(TOTAL_EQUIP_EURO)     AS total_equip_euro INTO   #AutoDeal" &
                       " FROM   autodeal.dbo.facturas" &
                       " WHERE  PAIS IN (" & listaPaises & " )" &
                       "        AND CASE" &
                       "              WHEN fecha_factura IS NOT NULL THEN CONVERT(DATETIME, RIGHT('0000'+CONVERT(VARCHAR(4), Year(FECHA_FACTURA)), 4)" &
                       "                                                                + RIGHT('00'+CONVERT(VARCHAR(2), Month(FECHA_FACTURA)), 2)" &
                       "                                                                + '01')" &
                       "              ELSE CONVERT(DATETIME, RIGHT('0000'+CONVERT(VARCHAR(4), Year(FECHA_PEDIDO)), 4)" &
                       "                                     + RIGHT('00'+CONVERT(VARCHAR(2), Month(FECHA_PEDIDO)), 2)" &
                       "                                     + '01')" &
                       "            END >= '20130101'" &
                       "        AND FACTURA_COMPLETA = 1" &
                       " GROUP  BY pais," &
                       "           CASE" &
                       "             WHEN fecha_factura IS NOT NULL THEN CONVERT(DATETIME, RIGHT('0000'+CONVERT(VARCHAR(4), Year(FECHA_FACTURA)), 4)" &
                       "                                                               + RIGHT('00'+CONVERT(VARCHAR(2), Month(FECHA_FACTURA)), 2)" &
                       "                                                               + '01')" &
                       "             ELSE CONVERT(DATETIME, RIGHT('0000'+CONVERT(VARCHAR(4), Year(FECHA_PEDIDO)), 4)" &
                       "                                    + RIGHT('00'+CONVERT(VARCHAR(2), Month(FECHA_PEDIDO)), 2)" &
                       "                                    + '01')" &
                       "           END," &
                       "           ID_PRODUCTO" &
                       " ORDER  BY FECHA ")
        ' A blank line keeps the next SELECT apart from the previous statement inside the single
        ' batch.
        sql.AppendLine(" ")

        ' Because #AutoDeal is grouped by country, month and product, each promotion row matches
        ' at most one AutoDeal row. The join therefore never multiplies promotion rows, and the
        ' Avg over a.* simply carries that row's value through.
        sql.AppendLine("SELECT p.PAIS, ")
        sql.AppendLine("       p.ID, ")
        sql.AppendLine("       p.FECHA, ")
        sql.AppendLine("       MARCA, ")
        sql.AppendLine("       MODELO, ")
        sql.AppendLine("       MODELYEAR, ")
        sql.AppendLine("       BODYTYPE, ")
        sql.AppendLine("       PLAZAS, ")
        sql.AppendLine("       FUEL, ")
        sql.AppendLine("       CO2, ")
        sql.AppendLine("       TRACCION, ")
        sql.AppendLine("       CAMBIO, ")
        sql.AppendLine("       CV, ")
        sql.AppendLine("       CC, ")
        sql.AppendLine("       NPTAS, ")
        sql.AppendLine("       NUM_VELOCIDADES, ")
        sql.AppendLine("       ACABADOS, ")
        sql.AppendLine("       VERSION, SEGMENTO,")
        ' PRECIO and MAT are averaged while every incentive column is summed, per vehicle version
        ' per month; the third statement multiplies these by MAT.
        sql.AppendLine("       Avg(PRECIO)                 AS precio, ")
        sql.AppendLine("       Avg(MAT)                    AS mat, ")
        sql.AppendLine("       Sum(AFSAL)                  AS afsal, ")
        sql.AppendLine("       Sum(BONUS)                  AS bonus, ")
        sql.AppendLine("       Sum(DEMO)                   AS demo, ")
        sql.AppendLine("       Sum(DSC)                    AS dsc, ")
        sql.AppendLine("       Sum(EXTRA)                  AS extra, ")
        sql.AppendLine("       Sum(FINAN)                  AS finan, ")
        sql.AppendLine("       Sum(GOVMT)                  AS govmt, ")
        sql.AppendLine("       Sum(INS)                    AS ins, ")
        sql.AppendLine("       Sum(LEAS)                   AS leas, ")
        sql.AppendLine("       Sum(MARFIX)                 AS marfix, ")
        sql.AppendLine("       Sum(MARVAR)                 AS marvar, ")
        sql.AppendLine("       Sum(MSBEST)                 AS msbest, ")
        sql.AppendLine("       Sum(MSDSC)                  AS msdsc, ")
        sql.AppendLine("       Sum(OFFER)                  AS offer, ")
        sql.AppendLine("       Sum(PRICE)                  AS price, ")
        sql.AppendLine("       Sum(RGALL)                  AS rgall, ")
        sql.AppendLine("       Sum(SCRAP)                  AS scrap, ")
        sql.AppendLine("       Sum(STOCK)                  AS stock, ")
        sql.AppendLine("       Sum(TEST)                   AS test, ")
        sql.AppendLine("       Sum(TRADN)                  AS tradn, ")
        sql.AppendLine("       Avg(a.PVP_FINAL_EURO)       AS price_ad, ")
        sql.AppendLine("       Avg(a.DESCUENTO_TOTAL_EURO) AS disc_ad, ")
        sql.AppendLine("       Avg(a.TOTAL_EQUIP_EURO)     AS equip_ad ")
        sql.AppendLine("INTO   #M ")
        ' Whatever UserInfo.tablaPromociones holds is written verbatim as the table name.
        sql.AppendLine("FROM   " & UserInfo.tablaPromociones & " p, ")
        sql.AppendLine("       #AutoDeal a ")
        sql.AppendLine(String.Format("WHERE  p.PAIS IN ({0}) ", listaPaises))
        ' Promotion rows are kept only inside a fixed month range. A promotion month needs a
        ' matching month in #AutoDeal, which starts at the same lower bound.
        sql.AppendLine("       AND p.FECHA BETWEEN '20130101' AND '20150331' ")
        ' Keeps only the segments listed in dbo.usrSegmentos for the fixed user id given here.
        sql.AppendLine("       AND SEGMENTO IN (SELECT SEGMENTO ")
        sql.AppendLine("                        FROM   dbo.usrSegmentos ")
        sql.AppendLine("                        WHERE  iduser = 'USRDEMO') ")
        ' The comma join in FROM becomes an inner join through these three conditions, so
        ' promotion rows with no AutoDeal row for the same country, month and product are dropped.
        ' a.FECHA is always a month start, so p.FECHA has to match it exactly.
        sql.AppendLine("       AND a.PAIS = p.PAIS ")
        sql.AppendLine("       AND a.FECHA = p.FECHA ")
        sql.AppendLine("       AND a.ID_PRODUCTO = p.ID ")
        sql.AppendLine("GROUP  BY p.PAIS, ")
        sql.AppendLine("          p.ID, ")
        sql.AppendLine("          p.FECHA, ")
        sql.AppendLine("          MARCA, ")
        sql.AppendLine("          MODELO, ")
        sql.AppendLine("          MODELYEAR, ")
        sql.AppendLine("          BODYTYPE, ")
        sql.AppendLine("          PLAZAS, ")
        sql.AppendLine("          FUEL, ")
        sql.AppendLine("          CO2, ")
        sql.AppendLine("          TRACCION, ")
        sql.AppendLine("          CAMBIO, ")
        sql.AppendLine("          CV, ")
        sql.AppendLine("          CC, ")
        sql.AppendLine("          NPTAS, ")
        sql.AppendLine("          NUM_VELOCIDADES, ")
        sql.AppendLine("          ACABADOS, ")
        sql.AppendLine("          VERSION,SEGMENTO ")

        sql.AppendLine(" ")

        ' Final result set: one row per country, segment, brand, model, body type, fuel, gearbox,
        ' version and month. GB is relabelled 'GB (€)', and the same CASE is repeated in GROUP BY
        ' so the relabelled value can be selected.
        sql.AppendLine("SELECT CASE M.pais ")
        sql.AppendLine("         WHEN 'GB' THEN 'GB (€)' ")
        sql.AppendLine("         ELSE M.PAIS ")
        sql.AppendLine("       END                                                                                                                                                                                                                         AS pais, ")
        sql.AppendLine("       M.SEGMENTO                                                                                                                                                                                                                  AS segmento, ")
        sql.AppendLine("       M.marca, ")
        sql.AppendLine("       M.modelo, ")
        sql.AppendLine("       M.bodytype, ")
        sql.AppendLine("       M.fuel, ")
        sql.AppendLine("       M.cambio, ")
        sql.AppendLine("       M.version, ")
        ' STR without a length pads the year on the left with spaces to ten characters, so stranio
        ' is not a bare four-digit string.
        sql.AppendLine("       Str(Year(M.fecha))                                                                                                                                                                                                          AS stranio, ")
        sql.AppendLine("       dbo.Getnombremes_gb(Month(M.fecha))                                                                                                                                                                                         AS strmes, ")
        ' Rebuilds the month start from Year and Month, which are the grouping keys, so this
        ' expression is valid next to the aggregates, and then adds five hours. The unqualified
        ' FECHA resolves to #M's column.
        sql.AppendLine("       Dateadd(HH, 5, CONVERT(DATETIME, RIGHT('0000'+CONVERT(VARCHAR(4), Year(FECHA)), 4) ")
        sql.AppendLine("                                        + RIGHT('00'+CONVERT(VARCHAR(2), Month(FECHA)), 2) ")
        sql.AppendLine("                                        + '01'))                                                                                                                                                                                   AS fecha, ")
        sql.AppendLine("       Sum(MAT)                                                                                                                                                                                                                    AS mat, ")
        ' A volume-weighted total rather than an average: rows with PRECIO 20000 and MAT 3 and
        ' with PRECIO 22000 and MAT 1 give 60000 + 22000 = 82000, and dividing by mat (4) gives
        ' 20500. Multiplying by 1.0 moves the arithmetic out of integer types before summing.
        sql.AppendLine("       Round(Sum(M.PRECIO * MAT * 1.0), 2)                                                                                                                                                                                         AS precio, ")
        ' beneficio adds sixteen incentive components, each weighted by MAT. Each CASE turns a
        ' component whose group sum is NULL into 0. Without that, one missing component would make
        ' the whole total NULL, since NULL plus anything is NULL. MARFIX, MSBEST and MSDSC are not
        ' part of this total and are returned separately below.
        sql.AppendLine("       CASE WHEN Sum(M.AFSAL) IS NOT NULL THEN Sum(M.AFSAL*MAT*1.0) ELSE 0 END + CASE WHEN Sum(M.BONUS) IS NOT NULL THEN Sum(M.BONUS*MAT*1.0) ELSE 0 END + CASE WHEN Sum(M.DEMO) IS NOT NULL THEN Sum(M.DEMO*MAT*1.0) ELSE 0 END + CASE WHEN Sum(M.DSC) IS NOT NULL THEN Sum(M.DSC*MAT*1.0) ELSE 0 END + CASE WHEN Sum(M.EXTRA) IS NOT NULL THEN Sum(M.EXTRA*MAT*1.0) ELSE 0 END + CASE WHEN Sum(M.FINAN) IS NOT NULL THEN Sum(M.FINAN*MAT*1.0) ELSE 0 END + CASE WHEN Sum(M.GOVMT) IS NOT NULL THEN Sum(M.GOVMT*MAT*1.0) ELSE 0 END + CASE WHEN Sum(M.INS) IS NOT NULL THEN Sum(M.INS*MAT*1.0) ELSE 0 END + CASE WHEN Sum(M.LEAS) IS NOT NULL THEN Sum(M.LEAS*MAT*1.0) ELSE 0 END + CASE WHEN Sum(M.OFFER) IS NOT NULL THEN Sum(M.OFFER*MAT*1.0) ELSE 0 END + CASE WHEN Sum(M.PRICE) IS NOT NULL THEN Sum(M.PRICE*MAT*1.0) ELSE 0 END + CASE WHEN Sum(M.RGALL) IS NOT NULL THEN Sum(M.RGALL*MAT*1.0) ELSE 0 END + CASE WHEN Sum(M.SCRAP) IS NOT NULL THEN Sum(M.SCRAP*MAT*1.0) ELSE 0 END ")
        sql.AppendLine("       + CASE WHEN Sum(M.STOCK) IS NOT NULL THEN Sum(M.STOCK*MAT*1.0) ELSE 0 END + CASE WHEN Sum(M.TEST) IS NOT NULL THEN Sum(M.TEST*MAT*1.0) ELSE 0 END + CASE WHEN Sum(M.TRADN) IS NOT NULL THEN Sum(M.TRADN*MAT*1.0) ELSE 0 END AS beneficio, ")
        ' Uses the same NULL-to-zero pattern and MAT weighting as beneficio, but as its own
        ' column.
        sql.AppendLine("       CASE ")
        sql.AppendLine("         WHEN Sum(M.MARFIX) IS NOT NULL THEN Sum(M.MARFIX * MAT * 1.0) ")
        sql.AppendLine("         ELSE 0 ")
        sql.AppendLine("       END                                                                                                                                                                                                                         AS MARFIX, ")
        sql.AppendLine("       CASE ")
        sql.AppendLine("         WHEN Sum(M.MSBEST) IS NOT NULL THEN Sum(M.MSBEST * MAT * 1.0) ")
        sql.AppendLine("         ELSE 0 ")
        sql.AppendLine("       END                                                                                                                                                                                                                         AS MSBEST, ")
        sql.AppendLine("       CASE ")
        sql.AppendLine("         WHEN Sum(M.MSDSC) IS NOT NULL THEN Sum(M.MSDSC * MAT * 1.0) ")
        sql.AppendLine("         ELSE 0 ")
        sql.AppendLine("       END                                                                                                                                                                                                                         AS MSDSC, ")
        ' The AutoDeal averages from #M are weighted by MAT the same way, so dividing them by mat
        ' gives a volume-weighted average per output row.
        sql.AppendLine("       CASE ")
        sql.AppendLine("         WHEN Sum(M.Price_AD) IS NOT NULL THEN Sum(M.Price_AD * MAT * 1.0) ")
        sql.AppendLine("         ELSE 0 ")
        sql.AppendLine("       END                                                                                                                                                                                                                         AS Price_AD, ")
        sql.AppendLine("       CASE ")
        sql.AppendLine("         WHEN Sum(M.Disc_AD) IS NOT NULL THEN Sum(M.Disc_AD * MAT * 1.0) ")
        sql.AppendLine("         ELSE 0 ")
        sql.AppendLine("       END                                                                                                                                                                                                                         AS Disc_AD, ")
        sql.AppendLine("       CASE ")
        sql.AppendLine("         WHEN Sum(M.Equip_AD) IS NOT NULL THEN Sum(M.Equip_AD * MAT * 1.0) ")
        sql.AppendLine("         ELSE 0 ")
        sql.AppendLine("       END                                                                                                                                                                                                                         AS Equip_AD ")
        sql.AppendLine("FROM   #M M ")
        ' Groups by year and month rather than by fecha itself, which keeps the grouping
        ' consistent with the stranio, strmes and fecha expressions above.
        sql.AppendLine("GROUP  BY CASE M.pais ")
        sql.AppendLine("            WHEN 'GB' THEN 'GB (€)' ")
        sql.AppendLine("            ELSE M.PAIS ")
        sql.AppendLine("          END, ")
        sql.AppendLine("          M.SEGMENTO, ")
        sql.AppendLine("          M.marca, ")
        sql.AppendLine("          M.modelo, ")
        sql.AppendLine("          M.bodytype, ")
        sql.AppendLine("          M.fuel, ")
        sql.AppendLine("          M.cambio, ")
        sql.AppendLine("          M.version, ")
        sql.AppendLine("          Year(M.fecha), ")
        sql.AppendLine("          Month(M.fecha)")
        sql.AppendLine(" ")
        ' Cleans up both temp tables at the end of the batch. If an earlier statement fails, they
        ' remain until the session closes, and a second run on that session would then fail at
        ' SELECT ... INTO #AutoDeal.
        sql.AppendLine("DROP TABLE #AutoDeal, #M ")

        ' Returns only the text; running it and reading the third statement's result set is left
        ' to the caller.
        Return sql.ToString
    End Function

    ''' <summary>
    ''' The parameter has no declared type, so it is Object and is enumerated late-bound; anything
    ''' For Each can walk works. Each element is compared through ToString against the label
    ''' including its single quotes, so only elements stored already quoted match. The loop stops at
    ''' the first match, and an empty collection yields False.
    ''' </summary>
    Private Function ContieneMarketName(ByVal matrizDim) As Boolean
        Dim res As Boolean = False
        For Each obj In matrizDim
            If obj.ToString = "'Mod. Market Name'" Then
                res = True
                Exit For
            End If
        Next
        Return res
    End Function

End Module
