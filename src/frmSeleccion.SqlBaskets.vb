Partial Public Class frmSeleccion
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Builds, without running it, the T-SQL batch for the promotional activity export; only the
    ''' date query below is sent to the server here. The batch fills mytablePROMObasket with one row
    ''' per basket, version and month of registrations and promotion amounts, then
    ''' mytableModelosBasket with up to seven brand and model pairs for each of the first twelve
    ''' baskets. It reads #baskets and mytableMarcaOrden, which must exist in the same session when
    ''' it runs; GenerarTablaMaestra puts the SQL that fills the order table before it.
    ''' </summary>
    Private Function ConstruirSqlExcel_PromotionalActivity(ByVal mytablePROMObasket As String, ByVal mytableModelosBasket As String, ByVal mytableMarcaOrden As String) As String

        Dim Sql As String = ""
        Dim MyDs As DataSet

        ' ComprobarFechas runs first so that the VarConsultas date strings read below reflect the
        ' current selection.
        ComprobarFechas()
        'desde ( un año menos)
        Sql = "Select dateadd(month, 1, dbo.fechaInicioMesUnAñoMenos(Convert(Date,'" & VarConsultas.FechaHastaFormat2 & "')))"
        MyDs = New DataSet
        ' The server computes the start of the window: the result of dbo.fechaInicioMesUnAñoMenos
        ' for the to-date, moved one month later. An empty result or a non-date value makes the
        ' cast below throw.
        MyDs = WebDs.MyReader(Sql, True, "<WEB_SERVICE_KEY>", "Table")
        ' Turns that date into the yyyyMM01 text used in the FECHA filter; Format pads the month
        ' to two digits, so month 3 gives "03" and the string ends in "0301".
        Dim desdeSql As String = CType(MyDs.Tables("Table").Rows(0).Item(0), Date).Year & Format(CType(MyDs.Tables("Table").Rows(0).Item(0), Date).Month, "00") & "01"

        ' SELECT INTO fails when its target exists, so both output tables are dropped first; a
        ' rerun with the same names replaces them.
        Sql = String.Format(" IF OBJECT_ID('{0}', 'U') IS NOT NULL DROP TABLE {0}", mytablePROMObasket)
        Sql = Sql & String.Format(" IF OBJECT_ID('{0}', 'U') IS NOT NULL DROP TABLE {0}", mytableModelosBasket)

        ' #p holds the product rows of the basket's versions in the country datosBaskets(0) that
        ' are monitored there and lie in the user's segments, each carrying the basket columns
        ' from #baskets and the brand's ORDEN from mytableMarcaOrden.
        Sql = Sql & " SELECT	pa.COD_PAIS as COD_PAIS,pa.[GB] as pais,[ID_BASKET_BASKET], [MARCA_BASKET],ORDEN, [MODELO_BASKET], [BASKET],a.[id], "
        ' Segment label: POSSEG padded to two digits before the segment name. POSSEG 3 gives
        ' '00'+'3' = '003', cut to '03'; POSSEG 12 gives '0012', cut to '12'. The same expression
        ' is rebuilt when joining #p back to usrSegmentos, so both must stay identical.
        Sql = Sql & "RIGHT('00'+ ltrim(rtrim(str(POSSEG))),2) + ' ' + a.segmento AS segmento, "
        Sql = Sql & " a.[marca],[modelo],[version],[modelyear],[bodytype],[plazas],[fuel],[traccion],[cambio], "
        Sql = Sql & " [nptas],[num_velocidades],[acabados],[precio],[monitorizada_DE],[monitorizada_ES], "
        Sql = Sql & "[monitorizada_FR],[monitorizada_GB],[monitorizada_IT],[monitorizada_PT],[monitorizada_RU], "
        Sql = Sql & " [monitorizada_NE],[monitorizada_BE],[SEG1],[SEG2],[SEG3],[SEG4],[SEG5],[monitorizada_CR],[monitorizada_TR],"
        ' Each row of a version gets the highest co2, cc and cv among that version's rows in its
        ' country.
        Sql = Sql & " MAX(co2) over(partition BY pais,a.id) AS co2, MAX(cc) over(partition BY pais,a.id) AS cc, "
        Sql = Sql & " MAX(cv) over(partition BY pais,a.id) AS cv  "
        Sql = Sql & " INTO #p  "
        Sql = Sql & " FROM " & UserInfo.tablaProducto & " a, (SELECT distinct [ID_BASKET_BASKET], [MARCA_BASKET], [MODELO_BASKET], [BASKET],ID FROM #baskets) b,"
        Sql = Sql & "[Paises] pa, " & mytableMarcaOrden & " bmo,"
        Sql = Sql & " (SELECT	SEGMENTO,POSSEG FROM usrSegmentos WHERE IDUSER='" & UserInfo.IdUser & "' ) seg "
        ' The country code goes into both the compared value and the column name
        ' monitorizada_<code>, so it must be a code that has such a column in the product table.
        Sql = Sql & " WHERE ((pais = '" & datosBaskets(0) & "' AND monitorizada_" & datosBaskets(0) & " = 1)) AND a.SEGMENTO = seg.SEGMENTO "
        Sql = Sql & " AND a.ID=b.ID AND pa.COD_PAIS=a.pais "
        ' The inner join with mytableMarcaOrden keeps only brands listed there; a brand missing
        ' from the order table drops out of the export.
        Sql = Sql & " and bmo.MARCA=a.MARCA"

        ' Second statement: one row per basket, brand order, version, segment and month, with MAT
        ' summed and every promotion amount weighted by registrations. Total APB adds all sixteen
        ' types; CASH, TRADE_IN, G_FINAN, PRODUCT, SERVICE and DEALER split fourteen of them (DEMO
        ' and TEST appear only in the total), and MSDSC and MSBEST are kept apart and are not part
        ' of the total.
        Sql = Sql & " SELECT	p.Pais,[ID_BASKET_BASKET], [MARCA_BASKET], ORDEN,[MODELO_BASKET], [BASKET], "
        Sql = Sql & " P.ID,P.marca,P.modelo,RIGHT('00'+ ltrim(rtrim(str(POSSEG))),2) + ' ' + seg.segmento as SEGMENTO,SUM(MAT) AS mat,FECHA,"
        ' SUM over only NULLs is NULL, and NULL plus anything is NULL, so each term falls back to
        ' 0; otherwise one missing promotion type would blank the whole total.
        Sql = Sql & " CASE WHEN SUM(M.AFSAL) IS NOT NULL "
        ' Multiplying by 1.0 makes the product decimal, so integer amounts and registrations are
        ' not combined in integer arithmetic. Example: a month with AFSAL 200 and MAT 10 adds
        ' 2000.0.
        Sql = Sql & " THEN SUM(M.AFSAL*MAT*1.0) "
        Sql = Sql & " ELSE 0 "
        Sql = Sql & " END + "
        Sql = Sql & "	CASE WHEN SUM(M.BONUS) IS NOT NULL "
        Sql = Sql & " THEN SUM(M.BONUS*MAT*1.0) "
        Sql = Sql & " ELSE 0 "
        Sql = Sql & " END + 	"
        Sql = Sql & " CASE WHEN SUM(M.DEMO) IS NOT NULL "
        Sql = Sql & " THEN SUM(M.DEMO*MAT*1.0) "
        Sql = Sql & " ELSE 0 "
        Sql = Sql & " END + "
        Sql = Sql & "	CASE WHEN SUM(M.DSC) IS NOT NULL "
        Sql = Sql & " THEN SUM(M.DSC*MAT*1.0) "
        Sql = Sql & " ELSE 0 "
        Sql = Sql & " END + 	"
        Sql = Sql & " CASE WHEN SUM(M.EXTRA) IS NOT NULL "
        Sql = Sql & " THEN SUM(M.EXTRA*MAT*1.0) "
        Sql = Sql & " ELSE 0 "
        Sql = Sql & " END + "
        Sql = Sql & "	CASE WHEN SUM(M.FINAN) IS NOT NULL "
        Sql = Sql & " THEN SUM(M.FINAN*MAT*1.0) "
        Sql = Sql & " ELSE 0 "
        Sql = Sql & " END + 	"
        Sql = Sql & " CASE WHEN SUM(M.GOVMT) IS NOT NULL "
        Sql = Sql & " THEN SUM(M.GOVMT*MAT*1.0) "
        Sql = Sql & " ELSE 0 "
        Sql = Sql & " END + "
        Sql = Sql & "	CASE WHEN SUM(M.INS) IS NOT NULL "
        Sql = Sql & " THEN SUM(M.INS*MAT*1.0) "
        Sql = Sql & " ELSE 0 "
        Sql = Sql & " END + 	"
        Sql = Sql & " CASE WHEN SUM(M.LEAS) IS NOT NULL "
        Sql = Sql & " THEN SUM(M.LEAS*MAT*1.0) "
        Sql = Sql & " ELSE 0 "
        Sql = Sql & " END + "
        Sql = Sql & "	CASE WHEN SUM(M.OFFER) IS NOT NULL "
        Sql = Sql & " THEN SUM(M.OFFER*MAT*1.0) "
        Sql = Sql & " ELSE 0 "
        Sql = Sql & " END + 	"
        Sql = Sql & " CASE WHEN SUM(M.PRICE) IS NOT NULL "
        Sql = Sql & " THEN SUM(M.PRICE*MAT*1.0) "
        Sql = Sql & " ELSE 0 "
        Sql = Sql & " END + "
        Sql = Sql & "	CASE WHEN SUM(M.RGALL) IS NOT NULL "
        Sql = Sql & " THEN SUM(M.RGALL*MAT*1.0) "
        Sql = Sql & " ELSE 0 "
        Sql = Sql & " END + 	"
        Sql = Sql & " CASE WHEN SUM(M.SCRAP) IS NOT NULL "
        Sql = Sql & " THEN SUM(M.SCRAP*MAT*1.0) "
        Sql = Sql & " ELSE 0 "
        Sql = Sql & " END + "
        Sql = Sql & "	CASE WHEN SUM(M.STOCK) IS NOT NULL "
        Sql = Sql & " THEN SUM(M.STOCK*MAT*1.0) "
        Sql = Sql & " ELSE 0 "
        Sql = Sql & " END + 	"
        Sql = Sql & " CASE WHEN SUM(M.TEST) IS NOT NULL "
        Sql = Sql & " THEN SUM(M.TEST*MAT*1.0) "
        Sql = Sql & " ELSE 0 "
        Sql = Sql & " END + "
        Sql = Sql & "	CASE WHEN SUM(M.TRADN) IS NOT NULL "
        Sql = Sql & " THEN SUM(M.TRADN*MAT*1.0) "
        Sql = Sql & " ELSE 0  "
        Sql = Sql & "	END   AS [Total APB], 	"
        Sql = Sql & " CASE WHEN SUM(M.DSC) IS NOT NULL "
        Sql = Sql & " THEN SUM(M.DSC*MAT*1.0) "
        Sql = Sql & " ELSE 0 "
        Sql = Sql & " END +  	CASE WHEN SUM(M.STOCK) IS NOT NULL "
        Sql = Sql & " THEN SUM(M.STOCK*MAT*1.0)  ELSE 0  "
        Sql = Sql & "	END  AS CASH, 	"
        Sql = Sql & " CASE WHEN SUM(M.TRADN) IS NOT NULL "
        Sql = Sql & " THEN SUM(M.TRADN*MAT*1.0)  ELSE 0  END +  	CASE WHEN SUM(M.SCRAP) IS NOT NULL "
        Sql = Sql & " THEN SUM(M.SCRAP*MAT*1.0)  ELSE 0  END +  	 CASE WHEN SUM(M.GOVMT) IS NOT NULL "
        Sql = Sql & " THEN SUM(M.GOVMT*MAT*1.0)  ELSE 0  	END  AS TRADE_IN, 	"
        Sql = Sql & " CASE WHEN SUM(M.FINAN) IS NOT NULL "
        Sql = Sql & " THEN SUM(M.FINAN*MAT*1.0)  ELSE 0  END +  	CASE WHEN SUM(M.LEAS) IS NOT NULL "
        Sql = Sql & " THEN SUM(M.LEAS*MAT*1.0)  ELSE 0  	END AS G_FINAN, 	"
        Sql = Sql & " CASE WHEN SUM(M.EXTRA) IS NOT NULL "
        Sql = Sql & " THEN SUM(M.EXTRA*MAT*1.0)  ELSE 0  END +  	CASE WHEN SUM(M.OFFER) IS NOT NULL "
        Sql = Sql & " THEN SUM(M.OFFER*MAT*1.0)  ELSE 0  END +  	 CASE WHEN SUM(M.PRICE) IS NOT NULL "
        Sql = Sql & " THEN SUM(M.PRICE*MAT*1.0)  ELSE 0  	END AS PRODUCT, 	"
        Sql = Sql & "CASE WHEN SUM(M.AFSAL) IS NOT NULL "
        Sql = Sql & " THEN SUM(M.AFSAL*MAT*1.0)  ELSE 0  END +  	 CASE WHEN SUM(M.INS) IS NOT NULL "
        Sql = Sql & " THEN SUM(M.INS*MAT*1.0)  ELSE 0  	END AS SERVICE, 	"
        Sql = Sql & " CASE WHEN SUM(M.RGALL) IS NOT NULL "
        Sql = Sql & " THEN SUM(M.RGALL*MAT*1.0)  ELSE 0  END +  	CASE WHEN SUM(M.BONUS) IS NOT NULL "
        Sql = Sql & " THEN SUM(M.BONUS*MAT*1.0)  ELSE 0  	END AS DEALER,"
        Sql = Sql & " CASE WHEN SUM(M.MSDSC) IS NOT NULL "
        Sql = Sql & " THEN SUM(M.MSDSC*MAT*1.0)  ELSE 0  	END  AS MSDSC, 	"
        Sql = Sql & " CASE WHEN SUM(M.MSBEST) IS NOT NULL "
        Sql = Sql & " THEN SUM(M.MSBEST*MAT*1.0)  ELSE 0  	END AS MSBEST  "
        Sql = Sql & " into " & mytablePROMObasket
        ' Subquery M collapses the promotion table to one row per set of version attributes and
        ' month: MAT is averaged and each promotion type summed, so the outer SUM(type*MAT)
        ' weights one amount per month by that month's registrations.
        Sql = Sql & " FROM 	(	SELECT	PAIS,ID,FECHA,MARCA,MODELO,MODELYEAR,BODYTYPE,PLAZAS,FUEL,CO2,TRACCION, "
        Sql = Sql & "			CAMBIO,CV,CC,NPTAS,	NUM_VELOCIDADES,ACABADOS,VERSION,AVG(PRECIO) AS PRECIO, "
        Sql = Sql & "			 AVG(MAT)    AS MAT,SUM(AFSAL)  AS AFSAL,SUM(BONUS)  AS BONUS, "
        Sql = Sql & "			SUM(DEMO)   AS DEMO,SUM(DSC)    AS DSC,	SUM(EXTRA)  AS EXTRA, "
        Sql = Sql & "			SUM(FINAN)  AS FINAN,SUM(GOVMT)  AS GOVMT, SUM(INS)    AS INS, "
        Sql = Sql & "			SUM(LEAS)   AS LEAS,SUM(MARFIX) AS MARFIX,SUM(MARVAR) AS MARVAR, "
        Sql = Sql & "			SUM(MSBEST) AS MSBEST,SUM(MSDSC)  AS MSDSC,SUM(OFFER)  AS OFFER, "
        Sql = Sql & "			 SUM(PRICE)  AS PRICE,SUM(RGALL)  AS RGALL,SUM(SCRAP)  AS SCRAP, "
        Sql = Sql & "			SUM(STOCK)  AS STOCK,SUM(TEST)   AS TEST,SUM(TRADN)  AS TRADN  "
        Sql = Sql & "		 FROM " & UserInfo.tablaPromociones & " P WHERE   PAIS IN( '" & datosBaskets(0) & "') "
        ' FECHA is compared with the yyyyMM01 start and the to-date text, so the window runs from
        ' the month computed above to the selected end.
        Sql = Sql & "AND FECHA BETWEEN '" & desdeSql & "' AND '" & VarConsultas.FechaHastaFormat2 & "' "
        ' Var_Publi is pasted in as an IN list; when it is empty, rows of every PUBLI value are
        ' kept.
        If VarProducto.Var_Publi <> "" Then
            Sql = Sql & " AND PUBLI in (" & VarProducto.Var_Publi & ") "
        End If
        Sql = Sql & " GROUP BY Pais,ID,FECHA,MARCA,MODELO,MODELYEAR,BODYTYPE,PLAZAS,FUEL,CO2,TRACCION,CAMBIO,CV,CC,NPTAS,NUM_VELOCIDADES,	ACABADOS,VERSION ) M,#p P,(SELECT POSSEG,SEGMENTO FROM dbo.usrSegmentos WHERE IDuser='" & UserInfo.IdUser & "' ) seg  "
        ' A promotion row counts only when every product attribute equals the #p row; a NULL in
        ' any of these columns fails the equality and drops the row.
        Sql = Sql & " WHERE M.id = P.id And M.pais = P.COD_PAIS And M.MARCA = P.marca And M.MODELO = P.modelo And M.VERSION = P.version And M.MODELYEAR = P.modelyear And M.BODYTYPE = P.bodytype"
        Sql = Sql & " AND M.PLAZAS = P.plazas AND	M.FUEL = P.fueL AND	M.TRACCION = P.traccion AND M.CAMBIO = P.cambio AND	M.NPTAS = P.nptas AND M.NUM_VELOCIDADES = P.num_velocidades "
        ' The segment filter rebuilds the padded label, so seg keeps only the usrSegmentos row
        ' whose label matches P.SEGMENTO.
        Sql = Sql & " AND M.ACABADOS = P.acabados AND P.SEGMENTO=RIGHT('00'+ ltrim(rtrim(str(POSSEG))),2) + ' ' + seg.segmento "
        Sql = Sql & " GROUP BY p.Pais,[ID_BASKET_BASKET], [MARCA_BASKET], ORDEN,[MODELO_BASKET], [BASKET],"
        Sql = Sql & " P.ID,P.marca,P.modelo,FECHA,RIGHT('00'+ ltrim(rtrim(str(POSSEG))),2) + ' ' + seg.segmento"

        ' #baskets12 keeps the first twelve distinct baskets of the result, in brand, model and
        ' basket-name order; baskets past the twelfth get no model list.
        Sql = Sql & " select top 12 PAIS,ID_BASKET_BASKET,MARCA_BASKET,[MODELO_BASKET],[BASKET] "
        Sql = Sql & " into #baskets12"
        Sql = Sql & " from " & mytablePROMObasket
        Sql = Sql & " group by PAIS,ID_BASKET_BASKET,MARCA_BASKET,[MODELO_BASKET], [BASKET] order by MARCA_BASKET,MODELO_BASKET,BASKET"

        ' For each of those baskets the inner query lists its distinct brand, model and ORDEN
        ' combinations and numbers them by ascending ORDEN; keeping RowNum up to 7 leaves the
        ' seven with the lowest ORDEN. Example: nine models with ORDEN 1 to 9 keep 1 to 7; equal
        ' ORDEN values are numbered in no fixed order.
        Sql = Sql & " select * into " & mytableModelosBasket
        Sql = Sql & " from"
        Sql = Sql & " ("
        Sql = Sql & " select b.PAIS,b.ID_BASKET_BASKET,b.MARCA_BASKET,b.[MODELO_BASKET],b.[BASKET],a.MARCA,a.MODELO,a.ORDEN,"
        Sql = Sql & " ROW_NUMBER() OVER (PARTITION BY b.PAIS,b.ID_BASKET_BASKET,b.MARCA_BASKET,b.[MODELO_BASKET],b.[BASKET] ORDER BY a.ORDEN ASC) AS RowNum"
        Sql = Sql & " from " & mytablePROMObasket & " a,#baskets12 b"
        Sql = Sql & " where a.PAIS = b.PAIS And a.ID_BASKET_BASKET = b.ID_BASKET_BASKET And a.MARCA_BASKET = b.MARCA_BASKET And a.[MODELO_BASKET] = b.MODELO_BASKET And a.[BASKET] = b.BASKET"
        Sql = Sql & " group by b.PAIS,b.ID_BASKET_BASKET,b.MARCA_BASKET,b.[MODELO_BASKET],b.[BASKET],a.MARCA,a.MODELO,a.ORDEN "
        Sql = Sql & " ) a"
        Sql = Sql & " WHERE RowNum <= 7"

        ' Only the text is returned; the caller runs it in one batch so #p, #baskets and
        ' #baskets12 share a session.
        Return Sql

    End Function
    ''' <summary>
    ''' Builds the price position batch and returns it, or returns "" after telling the user when
    ''' the price or CV bands are missing. The batch fills mytable with one row per country label,
    ''' version, model, trim, price band and CV band, then myTableTop8models with the eight models
    ''' whose benefit per car varies most.
    ''' </summary>
    Private Function ConstruirSqlExcel_PricePosition(ByVal mytable As String, ByVal myTableTop8models As String) As String

        Dim Result As String = ""
        Dim Sql As String = ""

        ComprobarFechas()

        Sql = Sql & String.Format(" IF OBJECT_ID('{0}', 'U') IS NOT NULL DROP TABLE {0}", mytable)
        Sql = Sql & String.Format(" IF OBJECT_ID('{0}', 'U') IS NOT NULL DROP TABLE {0}", myTableTop8models)

        ' The segmento column is qualified with the product table name because usrSegmentos also
        ' has a SEGMENTO column.
        Sql = Sql & " SELECT	[pais],	[id], RIGHT('00'+ ltrim(rtrim(str(POSSEG))),2) + ' ' + " & UserInfo.tablaProducto & ".segmento AS segmento,"
        Sql = Sql & " [marca],[modelo],[version],[modelyear],[bodytype],[plazas],[fuel],[traccion],[cambio],"
        Sql = Sql & " [nptas],[num_velocidades],[acabados],[precio],[monitorizada_DE],[monitorizada_ES],"
        Sql = Sql & " [monitorizada_FR],[monitorizada_GB],[monitorizada_IT],[monitorizada_PT],[monitorizada_RU],"
        Sql = Sql & " [monitorizada_NE],[SEG1],[SEG2],[SEG3],[SEG4],[SEG5],[monitorizada_CR],[monitorizada_TR],"
        Sql = Sql & " MAX(co2) over(partition BY pais,id)                               AS co2,"
        Sql = Sql & " MAX(cc) over(partition BY pais,id)                                AS cc,"
        Sql = Sql & " MAX(cv) over(partition BY pais,id)                                AS cv "
        Sql = Sql & " INTO #p "
        Sql = Sql & " FROM " & UserInfo.tablaProducto & ","
        Sql = Sql & String.Format(" (SELECT	SEGMENTO,POSSEG FROM usrSegmentos WHERE IDUSER='{0}' ) seg ", UserInfo.IdUser)
        Sql = Sql & String.Format(" WHERE ((pais = '{0}' AND monitorizada_{0} = 1)) AND", datosBaskets(0))
        Sql = Sql & " " & UserInfo.tablaProducto & ".SEGMENTO = seg.SEGMENTO"
        ' Only versions listed in #baskets are kept; #baskets must exist in the session that runs
        ' the batch.
        Sql = Sql & " AND ID IN (SELECT ID FROM #baskets) "

        ' GB gets the label 'GB (€)'; every other country code passes unchanged. The GROUP BY
        ' below repeats this expression, so both must change together.
        Sql = Sql & " SELECT	CASE M.pais WHEN 'GB' THEN 'GB (€)' ELSE M.PAIS END                   AS pais,"
        ' precio is the registration-weighted sum SUM(PRECIO*MAT), rounded to two places, not an
        ' average.
        Sql = Sql & " P.ID,P.modelo,SUM(MAT) AS mat,ROUND(SUM(M.PRECIO*MAT*1.0) ,2)  AS precio,P.acabados,"
        Sql = Sql & " 	CASE WHEN SUM(M.AFSAL) IS NOT NULL "
        Sql = Sql & " THEN SUM(M.AFSAL*MAT*1.0) "
        Sql = Sql & " ELSE 0 "
        Sql = Sql & " END +"
        Sql = Sql & " 	CASE WHEN SUM(M.BONUS) IS NOT NULL "
        Sql = Sql & " THEN SUM(M.BONUS*MAT*1.0) "
        Sql = Sql & " ELSE 0 "
        Sql = Sql & " END +"
        Sql = Sql & " 	CASE WHEN SUM(M.DEMO) IS NOT NULL "
        Sql = Sql & " THEN SUM(M.DEMO*MAT*1.0) "
        Sql = Sql & " ELSE 0 "
        Sql = Sql & " END +"
        Sql = Sql & " 	CASE WHEN SUM(M.DSC) IS NOT NULL "
        Sql = Sql & " THEN SUM(M.DSC*MAT*1.0) "
        Sql = Sql & " ELSE 0 "
        Sql = Sql & " END +"
        Sql = Sql & " 	CASE WHEN SUM(M.EXTRA) IS NOT NULL "
        Sql = Sql & " THEN SUM(M.EXTRA*MAT*1.0) "
        Sql = Sql & " ELSE 0 "
        Sql = Sql & " END +"
        Sql = Sql & " 	CASE WHEN SUM(M.FINAN) IS NOT NULL "
        Sql = Sql & " THEN SUM(M.FINAN*MAT*1.0) "
        Sql = Sql & " ELSE 0 "
        Sql = Sql & " END +"
        Sql = Sql & " 	CASE WHEN SUM(M.GOVMT) IS NOT NULL "
        Sql = Sql & " THEN SUM(M.GOVMT*MAT*1.0) "
        Sql = Sql & " ELSE 0 "
        Sql = Sql & " END +"
        Sql = Sql & " 	CASE WHEN SUM(M.INS) IS NOT NULL "
        Sql = Sql & " THEN SUM(M.INS*MAT*1.0) "
        Sql = Sql & " ELSE 0 "
        Sql = Sql & " END +"
        Sql = Sql & " 	CASE WHEN SUM(M.LEAS) IS NOT NULL "
        Sql = Sql & " THEN SUM(M.LEAS*MAT*1.0) "
        Sql = Sql & " ELSE 0 "
        Sql = Sql & " END +"
        Sql = Sql & " 	CASE WHEN SUM(M.OFFER) IS NOT NULL "
        Sql = Sql & " THEN SUM(M.OFFER*MAT*1.0) "
        Sql = Sql & " ELSE 0 "
        Sql = Sql & " END +"
        Sql = Sql & " 	CASE WHEN SUM(M.PRICE) IS NOT NULL "
        Sql = Sql & " THEN SUM(M.PRICE*MAT*1.0) "
        Sql = Sql & " ELSE 0 "
        Sql = Sql & " END +"
        Sql = Sql & " 	CASE WHEN SUM(M.RGALL) IS NOT NULL "
        Sql = Sql & " THEN SUM(M.RGALL*MAT*1.0) "
        Sql = Sql & " ELSE 0 "
        Sql = Sql & " END +"
        Sql = Sql & " 	CASE WHEN SUM(M.SCRAP) IS NOT NULL "
        Sql = Sql & " THEN SUM(M.SCRAP*MAT*1.0) "
        Sql = Sql & " ELSE 0 "
        Sql = Sql & " END +"
        Sql = Sql & " 	CASE WHEN SUM(M.STOCK) IS NOT NULL "
        Sql = Sql & " THEN SUM(M.STOCK*MAT*1.0) "
        Sql = Sql & " ELSE 0 "
        Sql = Sql & " END +"
        Sql = Sql & " 	CASE WHEN SUM(M.TEST) IS NOT NULL "
        Sql = Sql & " THEN SUM(M.TEST*MAT*1.0) "
        Sql = Sql & " ELSE 0 "
        Sql = Sql & " END +"
        Sql = Sql & " 	CASE WHEN SUM(M.TRADN) IS NOT NULL "
        Sql = Sql & " THEN SUM(M.TRADN*MAT*1.0) "
        Sql = Sql & " ELSE 0 "
        ' beneficio holds the same sixteen-type total as Total APB in the promotional activity
        ' batch.
        Sql = Sql & " 	END                                 AS beneficio,"
        Sql = Sql & " 	CASE WHEN SUM(M.DSC) IS NOT NULL "
        Sql = Sql & " THEN SUM(M.DSC*MAT*1.0) "
        Sql = Sql & " ELSE 0 "
        Sql = Sql & " END + "
        Sql = Sql & " 	CASE WHEN SUM(M.STOCK) IS NOT NULL "
        Sql = Sql & " THEN SUM(M.STOCK*MAT*1.0) "
        Sql = Sql & " ELSE 0 "
        Sql = Sql & " 	END                                 AS CASH,"
        Sql = Sql & " 	CASE WHEN SUM(M.TRADN) IS NOT NULL "
        Sql = Sql & " THEN SUM(M.TRADN*MAT*1.0) "
        Sql = Sql & " ELSE 0 "
        Sql = Sql & " END + "
        Sql = Sql & " 	CASE WHEN SUM(M.SCRAP) IS NOT NULL "
        Sql = Sql & " THEN SUM(M.SCRAP*MAT*1.0) "
        Sql = Sql & " ELSE 0 "
        Sql = Sql & " END + "
        Sql = Sql & " 	CASE WHEN SUM(M.GOVMT) IS NOT NULL "
        Sql = Sql & " THEN SUM(M.GOVMT*MAT*1.0) "
        Sql = Sql & " ELSE 0 "
        Sql = Sql & " 	END                                 AS TRADE_IN,"
        Sql = Sql & " 	CASE WHEN SUM(M.FINAN) IS NOT NULL "
        Sql = Sql & " THEN SUM(M.FINAN*MAT*1.0) "
        Sql = Sql & " ELSE 0 "
        Sql = Sql & " END + "
        Sql = Sql & " 	CASE WHEN SUM(M.LEAS) IS NOT NULL "
        Sql = Sql & " THEN SUM(M.LEAS*MAT*1.0) "
        Sql = Sql & " ELSE 0 "
        Sql = Sql & " 	END                                 AS G_FINAN,"
        Sql = Sql & " 	CASE WHEN SUM(M.EXTRA) IS NOT NULL "
        Sql = Sql & " THEN SUM(M.EXTRA*MAT*1.0) "
        Sql = Sql & " ELSE 0 "
        Sql = Sql & " END + "
        Sql = Sql & " 	CASE WHEN SUM(M.OFFER) IS NOT NULL "
        Sql = Sql & " THEN SUM(M.OFFER*MAT*1.0) "
        Sql = Sql & " ELSE 0 "
        Sql = Sql & " END + "
        Sql = Sql & " 	CASE WHEN SUM(M.PRICE) IS NOT NULL "
        Sql = Sql & " THEN SUM(M.PRICE*MAT*1.0) "
        Sql = Sql & " ELSE 0 "
        Sql = Sql & " 	END                                 AS PRODUCT,"
        Sql = Sql & " 	CASE WHEN SUM(M.AFSAL) IS NOT NULL "
        Sql = Sql & " THEN SUM(M.AFSAL*MAT*1.0) "
        Sql = Sql & " ELSE 0 "
        Sql = Sql & " END + "
        Sql = Sql & " 	CASE WHEN SUM(M.INS) IS NOT NULL "
        Sql = Sql & " THEN SUM(M.INS*MAT*1.0) "
        Sql = Sql & " ELSE 0 "
        Sql = Sql & " 	END                                 AS SERVICE,"
        Sql = Sql & " 	CASE WHEN SUM(M.RGALL) IS NOT NULL "
        Sql = Sql & " THEN SUM(M.RGALL*MAT*1.0) "
        Sql = Sql & " ELSE 0 "
        Sql = Sql & " END + "
        Sql = Sql & " 	CASE WHEN SUM(M.BONUS) IS NOT NULL "
        Sql = Sql & " THEN SUM(M.BONUS*MAT*1.0) "
        Sql = Sql & " ELSE 0 "
        Sql = Sql & " 	END                                 AS DEALER,"

        ' FillSqlTramos returns a band expression that is added here as a select column and, with
        ' its "trPrecioAg=" prefix removed, as a GROUP BY term below, so it must come in that
        ' alias form.
        Dim campo As String = "PRICE"
        Dim stHaving As String = Funciones.FillSqlTramos(campo, o_interval, "", "")
        ' An empty result means no price bands are defined; Result stays "" and control jumps to
        ' Salida, so GenerarTablaMaestra gets no report SQL and runs nothing.
        If stHaving = "" Then
            MsgBox("No sections of Price", MsgBoxStyle.Exclamation, "360 Analyzer Tool")
            Result = ""
            GoTo Salida
        End If
        Sql = Sql & stHaving & ","

        campo = "CV"
        ' Same for the CV bands, whose text is reused in GROUP BY after removing "trCVAg=".
        Dim stHavingCv As String = Funciones.FillSqlTramos(campo, o_interval, "", "")
        If stHavingCv = "" Then
            MsgBox("No sections of CV", MsgBoxStyle.Exclamation, "360 Analyzer Tool")
            Result = ""
            GoTo Salida
        End If
        Sql = Sql & stHavingCv & ","

        Sql = Sql & " 	CASE WHEN SUM(M.MSDSC) IS NOT NULL "
        Sql = Sql & " THEN SUM(M.MSDSC*MAT*1.0) "
        Sql = Sql & " ELSE 0 "
        Sql = Sql & " 	END                                 AS MSDSC,"
        Sql = Sql & " 	CASE WHEN SUM(M.MSBEST) IS NOT NULL "
        Sql = Sql & " THEN SUM(M.MSBEST*MAT*1.0) "
        Sql = Sql & " ELSE 0 "
        Sql = Sql & " 	END                                 AS MSBEST "

        Sql = Sql & " into " & mytable
        Sql = Sql & " FROM"
        Sql = Sql & " 	(	SELECT	PAIS,ID,FECHA,MARCA,MODELO,MODELYEAR,BODYTYPE,PLAZAS,FUEL,CO2,TRACCION,"
        Sql = Sql & " 			CAMBIO,CV,CC,NPTAS,	NUM_VELOCIDADES,ACABADOS,VERSION,AVG(PRECIO) AS PRECIO,"
        Sql = Sql & " 			AVG(MAT)    AS MAT,SUM(AFSAL)  AS AFSAL,SUM(BONUS)  AS BONUS,"
        Sql = Sql & " 			SUM(DEMO)   AS DEMO,SUM(DSC)    AS DSC,	SUM(EXTRA)  AS EXTRA,"
        Sql = Sql & " 			SUM(FINAN)  AS FINAN,SUM(GOVMT)  AS GOVMT,SUM(INS)    AS INS,"
        Sql = Sql & " 			SUM(LEAS)   AS LEAS,SUM(MARFIX) AS MARFIX,SUM(MARVAR) AS MARVAR,"
        Sql = Sql & " 			SUM(MSBEST) AS MSBEST,SUM(MSDSC)  AS MSDSC,SUM(OFFER)  AS OFFER,"
        Sql = Sql & " 			SUM(PRICE)  AS PRICE,SUM(RGALL)  AS RGALL,SUM(SCRAP)  AS SCRAP,"
        Sql = Sql & " 			SUM(STOCK)  AS STOCK,SUM(TEST)   AS TEST,SUM(TRADN)  AS TRADN "
        ' Unlike the promotional activity batch, this filter uses the chosen from and to dates,
        ' keeps only PUBLI=1 rows when UserInfo.accessOnlyAboveTheLine is set, and restricts by
        ' the user's segments.
        Sql = Sql & " 		FROM " & UserInfo.tablaPromociones & " P "
        Sql = Sql & " 		WHERE "
        Sql = Sql & String.Format("  PAIS IN( '{0}')", datosBaskets(0))
        If UserInfo.accessOnlyAboveTheLine = True Then
            Sql = Sql & " and PUBLI=1 "
        End If
        Sql = Sql & String.Format(" 		AND FECHA BETWEEN '{0}' AND '{1}' AND", VarConsultas.FechaDesdeFormat2, VarConsultas.FechaHastaFormat2)

        Sql = Sql & String.Format(" 			SEGMENTO IN (SELECT	SEGMENTO FROM dbo.usrSegmentos WHERE IDuser='{0}' ) ", UserInfo.IdUser)

        Sql = Sql & " 		GROUP BY PAIS,ID,FECHA,MARCA,MODELO,MODELYEAR,BODYTYPE,PLAZAS,FUEL,CO2,TRACCION,"
        Sql = Sql & " 			CAMBIO,CV,CC,NPTAS,NUM_VELOCIDADES,	ACABADOS,VERSION ) M,#p P "
        Sql = Sql & " WHERE M.id = P.id AND M.pais = P.PAIS AND M.MARCA=P.marca AND M.MODELO=P.modelo AND"
        Sql = Sql & " 	M.VERSION = P.version AND M.MODELYEAR = P.modelyear AND M.BODYTYPE = P.bodytype AND"
        Sql = Sql & " 	M.PLAZAS = P.plazas AND	M.FUEL = P.fueL AND	M.TRACCION = P.traccion AND"
        Sql = Sql & " 	M.CAMBIO = P.cambio AND	M.NPTAS = P.nptas AND M.NUM_VELOCIDADES = P.num_velocidades AND"
        Sql = Sql & " 	M.ACABADOS = P.acabados "
        Sql = Sql & " GROUP BY CASE M.pais WHEN 'GB' THEN 'GB (€)' ELSE M.PAIS END,"
        Sql = Sql & " P.ID,P.modelo,P.acabados,"
        ' Grouping by the band expressions gives each price and CV band its own row per version.
        Sql = Sql & stHaving.Replace("trPrecioAg=", "")
        Sql = Sql & ","
        Sql = Sql & stHavingCv.Replace("trCVAg=", "")

        ' For each model with registrations, benefit per car is beneficio/mat per row; NULLIF
        ' turns mat 0 into NULL so that row yields NULL, which MAX and MIN skip. comp is the
        ' spread: rows at 500 and 800 per car give 300. The eight largest spreads are kept.
        Sql = Sql & String.Format(" select top 8 modelo into {0} from ", myTableTop8models)
        Sql = Sql & String.Format(" (select modelo,max(comp)-min(comp) as comp from (SELECT modelo,beneficio/nullif(mat,0) AS comp,mat FROM {0}) a group by modelo having sum(mat)>0) a", mytable)
        Sql = Sql & " order by comp desc"


        Result = Sql

' Single exit: both early returns and the normal path leave through here with Result.
Salida:
        ConstruirSqlExcel_PricePosition = Result

    End Function

    ''' <summary>
    ''' The APB table of the basket for the selected month (the month of FechaHastaFormat): one row per
    ''' brand of #tempOrden with Brand, ORDEN and [APB (€)], the benefit per car of all promotion types
    ''' weighted by the registrations of the basket's versions (#baskets), and the basket's own row,
    ''' Brand ''. Brands without registrations have no row.
    ''' </summary>
    Private Function ConstruirSqlPPTX_AveragePromoBenefit(ByVal table As String) As String
        ' Only the to-date month is used, so the dates are refreshed first.
        ComprobarFechas()
        ' The sixteen promotion types are joined into one sum, each NULL sum read as 0; the first
        ' two give "isnull(SUM(M.AFSAL),0) + isnull(SUM(M.BONUS),0)".
        Dim tipos() As String = {"AFSAL", "BONUS", "DEMO", "DSC", "EXTRA", "FINAN", "GOVMT", "INS", "LEAS", "OFFER", "PRICE", "RGALL", "SCRAP", "STOCK", "TEST", "TRADN"}
        Dim Sql As String = String.Format(" IF OBJECT_ID('{0}', 'U') IS NOT NULL DROP TABLE {0}", table)
        ' One row per version and month: its registrations and the sum of its promotions' amounts.
        Sql &= " SELECT M.MARCA, AVG(M.MAT) AS MAT, " & String.Join(" + ", From t In tipos Select "isnull(SUM(M." & t & "),0)") & " AS APB INTO #apb"
        ' Single quotes in the country code are doubled so it stays one SQL literal.
        Sql &= String.Format(" FROM {0} M WHERE M.PAIS='{1}' AND M.ID IN (SELECT ID FROM #baskets)", UserInfo.tablaPromociones, Replace(datosBaskets(0), "'", "''"))
        ' The window starts on the first of the to-date's month; InvariantCulture keeps the digits
        ' and format independent of the user's locale.
        Sql &= String.Format(" AND M.FECHA BETWEEN '{0}' AND '{1}'", VarConsultas.FechaHastaFormat.ToString("yyyyMM01", Globalization.CultureInfo.InvariantCulture), VarConsultas.FechaHastaFormat2)
        If UserInfo.accessOnlyAboveTheLine Then Sql &= " AND M.PUBLI=1"
        Sql &= " GROUP BY M.ID, M.FECHA, M.MARCA"
        ' Registration-weighted mean per brand: versions with APB 1000 and MAT 10 and with APB
        ' 2000 and MAT 30 give (10000 + 60000) / 40 = 1750. The join with #tempOrden keeps only
        ' brands in that table and supplies ORDEN.
        Sql &= " SELECT a.MARCA AS Brand, o.ORDEN, SUM(a.APB*a.MAT) / SUM(a.MAT) AS [APB (€)] INTO " & table
        Sql &= " FROM #apb a, #tempOrden o WHERE o.MARCA = a.MARCA GROUP BY a.MARCA, o.ORDEN HAVING SUM(a.MAT) > 0"
        ' The basket row aggregates every brand of #tempOrden at once; with no GROUP BY, HAVING
        ' applies to the whole set, so nothing is inserted when total MAT is 0 and no division by
        ' zero occurs.
        Sql &= " INSERT INTO " & table & " SELECT '', 0, SUM(a.APB*a.MAT) / SUM(a.MAT)"
        Sql &= " FROM #apb a, #tempOrden o WHERE o.MARCA = a.MARCA HAVING SUM(a.MAT) > 0"
        Return Sql
    End Function

    ''' <summary>
    ''' Splits datos on "***" into country, two text parts and basket id, stores them in o_interval
    ''' and checks the id against BASKETS_TRA. A missing part stays Nothing in the returned array;
    ''' datos with more than four parts would index past retvetData.
    ''' </summary>
    Private Function InsertarDatosBaskets(ByVal datos As String) As String()
        Dim retvetData(3) As String
        Dim myArray() As String = Split(datos, "***")
        For i As Integer = 0 To myArray.GetLength(0) - 1
            retvetData(i) = myArray(i)
        Next
        With o_interval
            .Cod_Pais = myArray(0)
            If UBound(myArray) >= 3 Then
                .Id_Basket = myArray(3)
            End If
            If UBound(myArray) >= 2 Then
                ' The basket text joins the second and third parts with " -- ", so parts "A" and
                ' "B" give "A -- B".
                .Basket = String.Format("{0} -- {1}", myArray(1), myArray(2))
            End If
        End With
        ' Without an id (Nothing or empty, which compare equal here), or when BASKETS_TRA has no
        ' row for the country and id, o_interval is reset to code "XX" with no id.
        If o_interval.Id_Basket <> Nothing Then
            ' The id is inserted without quotes, so it must be numeric text, while the country
            ' code has its quotes doubled.
            Dim Sql As String = String.Format("SELECT count(*) AS Nreg FROM BASKETS_TRA WHERE COD_PAIS = '{0}' and ID_BASKET= {1}", Replace(o_interval.Cod_Pais, "'", "''"), o_interval.Id_Basket)
            If WebDs.MyReader(Sql, True, "<WEB_SERVICE_KEY>", "Table").Tables("Table").Rows(0).Item("Nreg") = 0 Then
                o_interval.Cod_Pais = "XX"
                o_interval.Id_Basket = Nothing
            End If
        Else
            o_interval.Cod_Pais = "XX"
            o_interval.Id_Basket = Nothing
        End If
        Return retvetData
    End Function

    Private Sub Dev_LstVersion_MouseUp(sender As Object, e As MouseEventArgs) Handles Dev_LstVersion.MouseUp
        ' On release of any mouse button with a selection, a popup menu built here lists the
        ' selected versions.
        If Me.Dev_LstVersion.SelectedItems.Count > 0 Then
            Dim ContextMenu1 As DevExpress.XtraBars.PopupMenu = New DevExpress.XtraBars.PopupMenu
            ContextMenu1.Manager = Me.BarManager1
            With ContextMenu1
                .MenuAppearance.MenuCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
                .ShowCaption = False
            End With

            ContextMenu1.ItemLinks.Clear()
            ' Up to 25 selections each become a menu item with the version text in Tag and
            ' Caption; from 26 on, a single notice item replaces them.
            If Me.Dev_LstVersion.SelectedItems.Count < 26 Then
                For i As Integer = 0 To (Me.Dev_LstVersion.SelectedItems.Count - 1)
                    Dim Btn_mnu As New DevExpress.XtraBars.BarButtonItem
                    With Btn_mnu
                        .Tag = Me.Dev_LstVersion.SelectedItems(i).ToString
                        .Caption = Me.Dev_LstVersion.SelectedItems(i).ToString
                        .Name = "Version"
                    End With
                    ContextMenu1.AddItem(Btn_mnu)
                Next
            Else
                Dim Btn_mnu As New DevExpress.XtraBars.BarButtonItem
                With Btn_mnu
                    .Tag = "Aviso"
                    .Caption = "The menu only appears if less than 25 elements have been selected."
                    .Name = "Aviso"
                End With
                ContextMenu1.AddItem(Btn_mnu)
            End If
            ' The popup opens at the screen position of the cursor rather than at the list's mouse
            ' coordinates.
            ContextMenu1.ShowPopup(Cursor.Position)
        End If

    End Sub


End Class
