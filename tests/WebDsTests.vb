Imports Npgsql

''' <summary>The data service stand-in (stubs/WebDs) on the sample database (stubs/db/start.sh): statements
''' copied from src/ (with the values their code puts in) run through MyReader, checked against the sample
''' data or against plain PostgreSQL queries that say the same.</summary>
Public Class WebDsTests

    Private Shared Function Run(sql As String, Optional returnsRows As Boolean = True) As DataSet
        Return New WebReference.Service().MyReader(sql, returnsRows, "KEY", "Table")
    End Function

    ''' <summary>Plain PostgreSQL, not through the rewrite: the expected rows.</summary>
    Private Shared Function Pg(sql As String) As DataTable
        Using conn As New NpgsqlConnection(New WebReference.Service().ConnectionString)
            conn.Open()
            Dim dt As New DataTable
            dt.Load(New NpgsqlCommand(sql, conn).ExecuteReader())
            Return dt
        End Using
    End Function

    Private Shared Function Col(t As DataTable, Optional c As Integer = 0) As String()
        Return t.Rows.Cast(Of DataRow).Select(Function(r) r(c).ToString).ToArray
    End Function

    <Fact>
    Public Sub Batches_and_temp_tables()
        ' frmSeleccion.cargarPromociones: two SELECTs in one batch give Table and Table1.
        Dim ds = Run("SELECT DISTINCT TIPO from (select conf_codigo as TIPO from promosim_zaltemex.dbo.Configuracion where CONF_TIPO_DATO='Tipo_Promocion') a, (SELECT dimmed FROM [dbo].[usrAccessPromos] where IdUser='USRSEAT') ap  WHERE ap.dimmed=a.TIPO and TIPO not in ('MARFIX','MARVAR','MSDSC','MSBEST','NOPRO','DEMO','TEST')  order by 1 " &
                     "SELECT CONF_CODIGO FROM [promosim_zaltemex].[dbo].[Configuracion],(SELECT dimmed FROM [dbo].[usrAccessPromos] where IdUser='USRSEAT') ap  where ap.dimmed=[promosim_zaltemex].[dbo].[Configuracion].CONF_CODIGO and CONF_TIPO_DATO='Tipo_Promocion' and CONF_CODIGO not in ('MARFIX','MARVAR','MSDSC','MSBEST','NOPRO','DEMO','TEST') order by CONF_ORDEN")
        Dim visible = "FROM configuracion c JOIN usraccesspromos a ON a.dimmed = c.conf_codigo AND a.iduser = 'USRSEAT' WHERE conf_codigo NOT IN ('MARFIX','MARVAR','MSDSC','MSBEST','NOPRO','DEMO','TEST')"
        Assert.Equal(Col(Pg("SELECT conf_codigo " & visible & " ORDER BY 1")), Col(ds.Tables("Table")))
        Assert.Equal(Col(Pg("SELECT conf_codigo " & visible & " ORDER BY conf_orden")), Col(ds.Tables("Table1")))
        Assert.Equal("TIPO", ds.Tables("Table").Columns(0).ColumnName)

        ' GenerarCubosDev.2 ConstruirTablaID_Baskets (basket ES 1) and frmSeleccion.7's #p: #temp tables
        ' made by SELECT INTO and INSERT ... SELECT, read by later statements of the batch.
        ds = Run("select [COD_PAIS_BASKET], [ID_BASKET_BASKET], [MARCA_BASKET], [MODELO_BASKET], [BASKET], [ID], [MARCA], [MODELO] into #baskets from Vista_Baskets where 1=2 " & vbCrLf &
                 "insert into #baskets SELECT distinct 'ES','1','SEAT','IBIZA','Small cars (B-SEG)', ID, MARCA, MODELO  FROM vista_producto_seg_id WHERE [PAIS] ='ES' AND [MARCA] in ('FORD') AND [MODELO] in ( 'FIESTA') " & vbCrLf &
                 "insert into #baskets SELECT distinct 'ES','1','SEAT','IBIZA','Small cars (B-SEG)', ID, MARCA, MODELO  FROM vista_producto_seg_id WHERE [PAIS] ='ES' AND [MARCA] in ('SEAT') AND [MODELO] in ( 'IBIZA') " & vbCrLf &
                 " SELECT	[pais],	[id], RIGHT('00'+ ltrim(rtrim(str(POSSEG))),2) + ' ' + vista_producto_seg_id.segmento AS segmento, [marca],[modelo],[version] INTO #p  FROM vista_producto_seg_id, (SELECT	SEGMENTO,POSSEG FROM usrSegmentos WHERE IDUSER='USRDEMO' ) seg  WHERE ((pais = 'ES' AND monitorizada_ES = 1)) AND vista_producto_seg_id.SEGMENTO = seg.SEGMENTO AND ID IN (SELECT ID FROM #baskets) " &
                 " select * from #p order by id")
        Assert.Equal({"101", "102", "110"}, Col(ds.Tables("Table"), 1))
        Assert.Equal("01 B-SEG", ds.Tables("Table").Rows(0)("segmento"))
        ' #temp tables live for one call, as on the service's connection.
        Assert.ThrowsAny(Of Exception)(Function() Run("select * from #p"))

        ' frmSeleccion.3 InsertarDatosBasket: SELECT INTO #a, then two result sets from #a. Its APB table
        ' (written by the PPTX builder) is made here from the sample data.
        Run("IF OBJECT_ID('tmpWebDsApb', 'U') IS NOT NULL DROP TABLE tmpWebDsApb " &
            "select marca as Brand, round(avg(precio) / 10, 0) as [APB (€)] into tmpWebDsApb from vista_producto_seg_id where pais = 'ES' group by marca " &
            "insert into tmpWebDsApb values ('', 2500)", False)
        Dim t2 = "tmpWebDsApb"
        Dim s = "select isnull(APBbasket,0) as APBbasket,isnull(APBseat,0) as APBseat,isnull(APBskoda,0) as APBskoda,isnull(APBvw,0) as APBvw,isnull(valorAnual,0) as valorAnual "
        s &= " into #a from  ((((select round([APB (€)],0) as APBbasket from " & t2 & " where Brand='') a left join  (select round([APB (€)],0) As APBseat from " & t2 & " where Brand='SEAT') b on 1=1)  left join  (select round([APB (€)],0) as APBskoda from " & t2 & " where Brand='SKODA') c on 1=1) left join   (select round([APB (€)],0) As APBvw from " & t2 & " where Brand='VOLKSWAGEN') e on 1=1) left join  (select round(VALOR,0) as valorAnual from BASKETS_VALOR_ANUAL where COD_PAIS='ES' and BASKET='B-SEG') d on 1=1"
        s &= " select * from #a select  APBbasket-APBseat as basket1,basket2=case when SIGN(APBbasket-APBseat)=1 then '+' when SIGN(APBbasket-APBseat)=-1 then '-' else '' end,round(((APBbasket-APBseat) / valorAnual) * 100,0) as basket3,"
        s &= " APBskoda-APBseat as skoda1,skoda2=case when SIGN(APBskoda-APBseat)=1 then '+' when SIGN(APBskoda-APBseat)=-1 then '-' else '' end,round(((APBskoda-APBseat) / valorAnual) * 100,0) as skoda3,"
        s &= " APBvw-APBseat as vw1,vw2=case when SIGN(APBvw-APBseat)=1 then '+' when SIGN(APBvw-APBseat)=-1 then '-' else '' end,round(((APBvw-APBseat) / valorAnual) * 100,0) as vw3  from #a "
        ds = Run(s)
        Dim a = ds.Tables(0).Rows(0), b = ds.Tables("Table1").Rows(0)
        Dim seat = CDbl(Pg("SELECT round(avg(precio) / 10, 0) FROM vista_producto_seg_id WHERE pais = 'ES' AND marca = 'SEAT'").Rows(0)(0))
        Assert.Equal({2500, seat, 18000}, {CDbl(a("APBbasket")), CDbl(a("APBseat")), CDbl(a("valorAnual"))})
        Assert.Equal(2500 - seat, CDbl(b("basket1")))
        Assert.Equal(If(2500 > seat, "+", "-"), b("basket2"))
        Assert.Equal(Math.Round((2500 - seat) / 18000 * 100, MidpointRounding.AwayFromZero), CDbl(b("basket3")))
        Run("DROP TABLE tmpWebDsApb", False)
    End Sub

    <Fact>
    Public Sub Names_and_prefixes()
        ' frmSeleccion.cargarTargets, cargarMarcas, cargarSegmentos: db.dbo. and dbo. prefixes, [names].
        Dim t = Run("SELECT distinct ID_TARGET,TARGET FROM analyzing_promotions.dbo.[PROMOCIONES_TARGETS] order by ID_TARGET").Tables("Table")
        Assert.Equal({"Private buyers", "Fleets", "Young drivers", "Conquest"}, Col(t, 1))
        t = Run("SELECT * from promosim_zaltemex.dbo.conf_paisMarcasfavoritas order by cod_pais ").Tables("Table")
        Assert.Equal({"CR", "ES", "FR", "GB"}, Col(t))
        t = Run("SELECT Us.Segmento " & vbCrLf & "FROM   dbo.usrSegmentos Us, " & vbCrLf & "       SegmentosOlap s " & vbCrLf & "WHERE  iduser = 'USRDEMO' " & vbCrLf & "       AND Us.segmento = s.segmento " & vbCrLf & "ORDER  BY posseg ").Tables("Table")
        Assert.Equal({"B-SEG", "C-SEG", "SUV"}, Col(t))

        ' GenerarCubosDev.2 ConstruirTablaID_Baskets compares the column names case-sensitively
        ' (ColumnName = "COD_PAIS_BASKET"): they come back as the T-SQL writes them.
        t = Run("select [ID_BASKET_BASKET], [MARCA_BASKET], [MODELO_BASKET], [BASKET],[ID],[COD_PAIS_BASKET],[MARCA], [MODELO], [VERSION], [MODELYEAR], [BODYTYPE], [PLAZAS], [FUEL], [CO2], [TRACCION], [CAMBIO],[CV], [CC], [NPTAS], [NUM_VELOCIDADES], [ACABADOS] from Vista_Baskets where " & vbCrLf &
                " COD_PAIS_BASKET='GB' AND" & vbCrLf & " MARCA_BASKET='SEAT' AND" & vbCrLf & " ID_BASKET_BASKET='4' " & vbCrLf).Tables("Table")
        Assert.Equal("COD_PAIS_BASKET", t.Columns(5).ColumnName)
        Assert.Equal("NUM_VELOCIDADES", t.Columns(19).ColumnName)
        Assert.Equal({"'FORD'", "'VOLKSWAGEN'", "'SEAT'", "SKODA"}.OrderBy(Function(x) x), Col(t, 6).OrderBy(Function(x) x))

        ' frmSeleccion.7 InsertarDatosBaskets: a bare number against an int column.
        Assert.Equal(5L, Run("SELECT count(*) AS Nreg FROM BASKETS_TRA WHERE COD_PAIS = 'ES' and ID_BASKET= 1").Tables("Table").Rows(0).Item("Nreg"))
    End Sub

    <Fact>
    Public Sub Select_list_aliases_and_top()
        ' The price table that frmSeleccion.7 ConstruirSqlExcel_PricePisition writes, made here from the sample
        ' data (basket ES 1's PRICE ranges), then its TOP 8 ... INTO and frmSeleccion.5 GenerarChart6.
        Run("IF OBJECT_ID('tmpWebDsPP', 'U') IS NOT NULL DROP TABLE tmpWebDsPP IF OBJECT_ID('tmpWebDsTop8', 'U') IS NOT NULL DROP TABLE tmpWebDsTop8 " &
            "select v.modelo, t.ID as trPrecioAg, mat, precio * mat as precio, (isnull(dsc,0) + isnull(finan,0)) * mat as beneficio into tmpWebDsPP from vista_promociones v, BASKETS_TRA t " &
            "where v.pais = 'ES' and t.COD_PAIS = 'ES' and t.ID_BASKET = 1 and t.Tipo = 'PRICE' and v.precio between t.desde and t.hasta", False)
        Run(String.Format(" select top 8 modelo into {0} from ", "tmpWebDsTop8") &
            String.Format(" (select modelo,max(comp)-min(comp) as comp from (SELECT modelo,beneficio/mat AS comp,mat FROM {0}) a group by modelo having sum(mat)>0) a", "tmpWebDsPP") &
            " order by comp desc", False)
        Dim ds = Run(String.Format(" select * from {0} order by 1", "tmpWebDsTop8"))
        Assert.Equal(Col(Pg("SELECT modelo FROM (SELECT modelo, max(beneficio / mat) - min(beneficio / mat) AS comp FROM tmpwebdspp GROUP BY modelo ORDER BY comp DESC, modelo LIMIT 8) a ORDER BY 1")), Col(ds.Tables("Table")))

        ' GenerarChart6: 'IBIZA'=case ..., [IBIZA]=case ..., as 'SERIE 1', with the model names as columns.
        Dim modOrderColumns = "", modCaseColumns = "", modCaseTotalBasket = "", modOrderColumnsTotalBasket = ""
        For k As Integer = 0 To ds.Tables("Table").Rows.Count - 1
            modOrderColumns &= String.Format("isnull(sum([{0}]),0) as '{0}',", ds.Tables("Table").Rows(k).Item("Modelo"))
            modCaseColumns &= String.Format("'{0}'=case when modelo='{0}' then sum(mat) else 0 end,", ds.Tables("Table").Rows(k).Item("Modelo"))
            modCaseTotalBasket &= String.Format("[{0}]=case when sum(b.[{0}])=0 then 0 else a.[{0}] / (sum(b.[{0}])*1.0)end,", ds.Tables("Table").Rows(k).Item("Modelo"))
            modOrderColumnsTotalBasket &= String.Format("a.[{0}],", ds.Tables("Table").Rows(k).Item("Modelo"))
        Next
        modOrderColumns &= "isnull(sum(totalBasket),0) as totalBasket "
        modCaseColumns &= "sum(mat) as totalBasket "
        modCaseTotalBasket &= "[totalBasket]=case when sum(b.[totalBasket])=0 then 0 else a.[totalBasket] / (sum(b.[totalBasket])*1.0) end "
        modOrderColumnsTotalBasket &= "a.[totalBasket] "
        Dim s = "select b.trPrecioAg, " & modOrderColumns & " into #a from ( select trPrecioAg," & modOrderColumns & " from ( select trPrecioAg," & modCaseColumns & " from tmpWebDsPP group by trPrecioAg,modelo ) a group by trPrecioAg ) a right join"
        s &= " ( select distinct ID as trPrecioAg from BASKETS_TRA where COD_PAIS='ES' and ID_BASKET='1' and Tipo='PRICE' ) b on a.trPrecioAg collate Modern_Spanish_CI_AS=b.trPrecioAg collate Modern_Spanish_CI_AS group by b.trPrecioAg order by b.trPrecioAg "
        s &= " select a.trPrecioAg, " & modCaseTotalBasket & " from #a a,(select " & modOrderColumns & "  from #a) b group by a.trPrecioAg," & modOrderColumnsTotalBasket
        Dim t = Run(s).Tables("Table")
        Assert.Equal({"trPrecioAg"}.Concat(Col(ds.Tables("Table"))).Concat({"totalBasket"}), t.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName))
        Assert.Equal(3, t.Rows.Count)
        For Each c As DataColumn In t.Columns   ' each model's registrations shared out over the price ranges
            If c.Ordinal > 0 Then Assert.Equal(1.0, t.Rows.Cast(Of DataRow).Sum(Function(r) CDbl(r(c))), 6)
        Next
        Dim serie1 = Pg("SELECT t.id, sum(v.mat) FROM vista_promociones v JOIN baskets_tra t ON t.cod_pais = 'ES' AND t.id_basket = 1 AND t.tipo = 'PRICE' AND v.precio BETWEEN t.desde AND t.hasta WHERE v.pais = 'ES' AND v.modelo = 'SERIE 1' GROUP BY t.id")
        Assert.Equal(1, serie1.Rows.Count) ' SERIE 1 lies in one price range only
        Assert.Equal(1.0, CDbl(t.Select("trPrecioAg = '" & serie1.Rows(0)(0).ToString & "'")(0)("SERIE 1")), 6)
        Run("DROP TABLE tmpWebDsPP DROP TABLE tmpWebDsTop8", False)
    End Sub

    <Fact>
    Public Sub Functions_and_concatenation()
        ' frmSeleccion.7: dateadd, CONVERT(Date, ...) and the schema's function with dbo.
        Assert.Equal(#12/1/2025#, CDate(Run("Select dateadd(month, 1, dbo.fechaInicioMesUnAñoMenos(Convert(Date,'20261130')))").Tables("Table").Rows(0)(0)))

        ' GenerarCubosDev: #cm in pounds (SELECT INTO with UNION), and the cube's select list (str(year()),
        ' strMes = CASE, DATEADD(HH, 5, CONVERT(DATETIME, text + text)), ROUND) over it.
        Dim s = "SELECT PAIS as PAIS_CM,MONEDA AS MONEDA_CM,FECHA   AS FECHA_CM,CAMBIO_MONEDA into #cm FROM Info_CAMBIO_MONEDA2  UNION SELECT COD_PAIS as PAIS_CM,'EURO' AS MONEDA_CM,FECHA   AS FECHA_CM,1 CAMBIO_MONEDA FROM Paises,(select distinct fecha from Info_Cambio_Moneda2) a where COD_PAIS not in (select distinct PAIS from Info_CAMBIO_MONEDA2) " & vbCrLf
        s &= "SELECT case M.pais when 'GB' then 'GB (£)' else M.PAIS end as pais,str(year(M.fecha)) as strAnio, strMes=CASE Month(M.fecha) WHEN 1 THEN '01.January' WHEN 2 THEN '02.February' WHEN 3 THEN '03.March'"
        s &= " WHEN 4 THEN '04.April' WHEN 5 THEN '05.May' WHEN 6 THEN '06.June' WHEN 7 THEN '07.July' WHEN 8 THEN '08.August'"
        s &= " WHEN 9 THEN '09.September' WHEN 10 THEN '10.October' WHEN 11 THEN '11.November' ELSE '12.December' END,"
        s &= "DATEADD(HH,5,CONVERT(DATETIME,RIGHT('0000'+CONVERT(VARCHAR(4),YEAR(FECHA)),4) + RIGHT('00'+CONVERT(VARCHAR(2),MONTH(FECHA)),2) + '01')) AS fecha,"
        s &= "SUM(MAT) AS mat,ROUND(SUM(M.PRECIO*CAMBIO_MONEDA*MAT*1.0) ,2) AS precio FROM vista_promociones M,#cm CM WHERE CM.FECHA_CM=M.FECHA And CM.PAIS_CM=M.PAIS AND M.PAIS IN ('GB','ES') group by M.PAIS,year(M.fecha),month(M.fecha) order by 1, 2, 3"
        Dim t = Run(s).Tables("Table")
        Dim r = t.Rows(t.Rows.Count - 1)
        Assert.Equal({"GB (£)", "      2026", "11.November", "2026-11-01 05:00"}, {r("pais"), r("strAnio"), r("strMes"), CDate(r("fecha")).ToString("yyyy-MM-dd HH:mm")})
        Dim gb = Pg("SELECT sum(p.mat), round(sum(p.precio * c.cambio_moneda * p.mat)::numeric, 2) FROM vista_promociones p JOIN info_cambio_moneda2 c ON c.pais = p.pais AND c.fecha = p.fecha WHERE p.pais = 'GB' AND p.fecha = '2026-11-01'").Rows(0)
        Assert.Equal({CDbl(gb(0)), CDbl(gb(1))}, {CDbl(r("mat")), CDbl(r("precio"))})
        Assert.Equal(28, t.Rows.Count)

        ' GenerarCubosDev mystery shopping: '#' + CLIENT_TYPE + '#' like ...
        Dim n = Run("SELECT distinct COUNTRY as PAISMS,PRO_ID,DATE_PLAN as FECHAMS into #tempMS from Info_MysteryShopping  WHERE  COUNTRY IN ( 'ES','GB') and Date_Plan BETWEEN '20251201' AND '20261130'  AND '#' + CLIENT_TYPE + '#' like '%#PRIVATE#%'  select count(*) from #tempMS").Tables("Table").Rows(0)(0)
        Assert.Equal(Pg("SELECT count(DISTINCT (country, pro_id, date_plan)) FROM info_mysteryshopping WHERE country IN ('ES','GB') AND date_plan BETWEEN '2025-12-01' AND '2026-11-30' AND client_type = 'PRIVATE'").Rows(0)(0), n)

        ' GenerarCubosDev #AliasCR: IIF and a bare alias, db.dbo. prefixes.
        t = Run("select a.marca as make, a.MODELO as model, IIF(b.cr is null, a.modelolocal, b.cr) modeloLocal INTO #AliasCR from (select MARCA, MODELO, MODELOLOCAL from promosim_zaltemex.dbo.CR_Vista_Producto_Seg_Id group by MARCA, MODELO, MODELOLOCAL) a left join (select MAKE, model, CR from promosim_zaltemex.dbo.conf_CODMODELS where CR is not null) b on b.MAKE = a.MARCA and b.MODEL = a.MODELO " &
                "select * from #AliasCR order by 1, 2").Tables("Table")
        Assert.Equal("modeloLocal", t.Columns(2).ColumnName)
        Assert.Equal(Col(Pg("SELECT coalesce(b.cr, a.modelolocal) FROM (SELECT DISTINCT marca, modelo, modelolocal FROM cr_vista_producto_seg_id) a LEFT JOIN conf_codmodels b ON b.make = a.marca AND b.model = a.modelo AND b.cr IS NOT NULL ORDER BY a.marca, a.modelo")), Col(t, 2))
    End Sub

    <Fact>
    Public Sub Variables_sp_executesql_and_pivot()
        ' frmGridListPrice Load: DECLARE/SET/SELECT @v = ..., EXECUTE sp_executesql of a PIVOT.
        Dim Sqls As String = ""
        Sqls = Sqls + " Declare @columnas varchar(max)"
        Sqls = Sqls + " Set @columnas = ''"
        Sqls = Sqls + " Select @columnas = coalesce(@columnas + '[' + cast(BASKET as varchar(100)) + '],', '')"
        Sqls = Sqls + " FROM (select distinct basket from BASKETS_VALOR_ANUAL) as DTM"
        Sqls = Sqls + " Set @columnas = left(@columnas,LEN(@columnas)-1)"
        Sqls = Sqls + " Declare @SQLString nvarchar(500);"
        Sqls = Sqls + " Set @SQLString = N'SELECT * FROM (SELECT COD_PAIS=CASE WHEN COD_PAIS=''GB'' then ''GB (£)'' else COD_PAIS END, BASKET,VALOR FROM BASKETS_VALOR_ANUAL) AS SourceTable PIVOT (AVG(VALOR) FOR BASKET IN (' + @columnas + ')) AS PivotTable;'"
        Sqls = Sqls + " EXECUTE sp_executesql @SQLString"
        Dim t = Run(Sqls).Tables(0)
        Dim baskets = Col(Pg("SELECT DISTINCT basket FROM baskets_valor_anual ORDER BY 1"))
        Assert.Equal({"COD_PAIS"}.Concat(baskets).OrderBy(Function(x) x), t.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName).OrderBy(Function(x) x))
        Dim values = Pg("SELECT cod_pais, basket, avg(valor) FROM baskets_valor_anual GROUP BY 1, 2")
        Assert.Equal(values.Rows.Cast(Of DataRow).Select(Function(v) v(0).ToString).Distinct.Count, t.Rows.Count)
        For Each v As DataRow In values.Rows
            Dim row = t.Select("COD_PAIS = '" & If(v(0).ToString = "GB", "GB (£)", v(0).ToString) & "'")(0)
            Assert.Equal(CDbl(v(2)), CDbl(row(v(1).ToString)))
        Next
        Assert.True(t.Select("COD_PAIS = 'FR'")(0).IsNull("C-SEG")) ' no FR row for C-SEG

        ' btnGuardar: the grid's values written back (delete + insert per cell) as one batch without rows.
        Dim fr = CDbl(t.Select("COD_PAIS = 'FR'")(0)("B-SEG"))
        Dim Sql = "delete from BASKETS_VALOR_ANUAL where COD_PAIS='FR' and BASKET='B-SEG'" & vbCrLf & "insert into BASKETS_VALOR_ANUAL values('FR','B-SEG'," & fr.ToString(Globalization.CultureInfo.InvariantCulture) & ")" & vbCrLf
        Assert.Equal(0, Run(Sql, False).Tables.Count)
        Assert.Equal(fr, CDbl(Pg("SELECT valor FROM baskets_valor_anual WHERE cod_pais = 'FR' AND basket = 'B-SEG'").Rows.Cast(Of DataRow).Single()(0)))
    End Sub

End Class
