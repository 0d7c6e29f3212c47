Imports DevExpress.XtraSplashScreen
Partial Public Module GenerarCubosDev
    Dim sqlCubo As String

    ' Pieces of the cube SQL that PopulateRecordsetNew2017 puts together: the dimension columns
    ' (SelectG, each ending in ","), their GROUP BY (GroupG, the same), the product filters on the
    ' promotions (WhereG; WhereGSinModelo without the model, WhereGModelo only the model, for CR
    ' whose models are renamed after the filter) and the #p product table (selProducto).
    Dim SelectG As String = ""
    Dim GroupG As String = ""
    Dim WhereG As String = ""
    Dim WhereGSinModelo As String = ""
    Dim WhereGModelo As String = ""
    Dim selProducto As String = ""

    ''' <summary>The pivot grid of the report being generated (BgW2 fills it, frmSeleccion adds it to a tab).</summary>
    Public Pgrid As DevExpress.XtraPivotGrid.PivotGridControl

    ' The sixteen promotion types whose sum is the benefit (MARFIX, MARVAR, MSDSC and MSBEST are
    ' apart), and the seven groups the types are shown in.
    Private ReadOnly TiposBeneficio() As String = {"AFSAL", "BONUS", "DEMO", "DSC", "EXTRA", "FINAN", "GOVMT", "INS", "LEAS", "OFFER", "PRICE", "RGALL", "SCRAP", "STOCK", "TEST", "TRADN"}
    Private ReadOnly GruposPromo()() As String = {
        New String() {"CASH", "DSC", "STOCK"},
        New String() {"TRADE_IN", "TRADN", "SCRAP", "GOVMT"},
        New String() {"G_FINAN", "FINAN", "LEAS"},
        New String() {"PRODUCT", "EXTRA", "OFFER", "PRICE"},
        New String() {"SERVICE", "AFSAL", "INS"},
        New String() {"DEALER", "RGALL", "BONUS"},
        New String() {"OTHER", "DEMO", "TEST"}}

    Public Function PopulateRecordsetNew2017() As Boolean
        Dim bRes As Boolean = True

        Dim dimensionesV As String = ""
        If VarCubo.VarCuboV <> "" Then dimensionesV &= VarCubo.VarCuboV & ","

        Dim dimensionesH As String = ""
        If VarCubo.VarCuboH <> "" Then dimensionesH &= VarCubo.VarCuboH & ","

        Dim dimensionesF As String = ""
        If VarCubo.VarCuboF <> "" Then dimensionesF &= VarCubo.VarCuboF & ","

        Dim dimensiones As String = ""
        dimensiones = dimensionesV & dimensionesH & dimensionesF
        If dimensiones <> "" Then dimensiones = Left(dimensiones, Len(dimensiones) - 1)
        Dim camposDimension As Object

        camposDimension = Split(dimensiones, ",")
        SelectG = ""
        GroupG = ""
        ConstruirSqlFromDimensiones(camposDimension)

        WhereG = ""
        WhereGSinModelo = ""
        WhereGModelo = ""
        ConstruirWhereFromFiltros()
        selProducto = ""
        selProducto = CalcularTablaProducto()

        'Tabla de targets Va en Producto para optimizar filtrado por COMPETITOR
        Dim sqlTargets As String = ""
        sqlTargets = sqlTargets & "select DISTINCT COD_PAIS as PAIS_TAR,FECHA as FECHA_TAR,PRO_ID as PRO_ID_TAR into #tar from PROMOCIONES_TARGETS "
        sqlTargets = sqlTargets & " where COD_PAIS IN (" & VarProducto.Var_Pais & ") " & vbTab & "AND "
        sqlTargets = sqlTargets & " FECHA BETWEEN '" & VarConsultas.FechaDesdeFormat2 & "' AND '" & VarConsultas.FechaHastaFormat2 & "' "
        sqlTargets = sqlTargets & " And TARGET in (" & VarProducto.Var_Targets & ") "
        'Tabla de camios ed moneda se va en cubo
        Dim SqlCambioMoneda As String = ""
        If inPounds = True Then
            SqlCambioMoneda = SqlCambioMoneda & "SELECT PAIS as PAIS_CM,MONEDA AS MONEDA_CM,FECHA   AS FECHA_CM,CAMBIO_MONEDA into #cm FROM Info_CAMBIO_MONEDA2 "
            SqlCambioMoneda = SqlCambioMoneda & " UNION"
            SqlCambioMoneda = SqlCambioMoneda & " SELECT COD_PAIS as PAIS_CM,'EURO' AS MONEDA_CM,FECHA   AS FECHA_CM,1 CAMBIO_MONEDA FROM Paises,(select distinct fecha from Info_Cambio_Moneda2) a"
            SqlCambioMoneda = SqlCambioMoneda & " where COD_PAIS not in (select distinct PAIS from Info_CAMBIO_MONEDA2) "
        Else
            SqlCambioMoneda = SqlCambioMoneda & "SELECT COD_PAIS as PAIS_CM,'EURO' AS MONEDA_CM,FECHA   AS FECHA_CM,1 CAMBIO_MONEDA into #cm FROM Paises,(select distinct fecha from Info_Cambio_Moneda2) a "
        End If

        '**********Construyo Sql de SELECT del cubo 
        If inPounds = True Then
            sqlCubo = "SELECT case M.pais when 'GB' then 'GB (£)' else M.PAIS end as pais,"
        Else
            sqlCubo = "SELECT case M.pais when 'GB' then 'GB (€)' else M.PAIS end as pais,"
        End If

        sqlCubo = sqlCubo & SelectG

        sqlCubo = sqlCubo & "str(year(M.fecha)) as strAnio,"
        sqlCubo = sqlCubo & " strMes=CASE Month(M.fecha) WHEN 1 THEN '01.January' WHEN 2 THEN '02.February' WHEN 3 THEN '03.March'"
        sqlCubo = sqlCubo & " WHEN 4 THEN '04.April' WHEN 5 THEN '05.May' WHEN 6 THEN '06.June' WHEN 7 THEN '07.July' WHEN 8 THEN '08.August'"
        sqlCubo = sqlCubo & " WHEN 9 THEN '09.September' WHEN 10 THEN '10.October' WHEN 11 THEN '11.November' ELSE '12.December' END,"
        sqlCubo = sqlCubo & "DATEADD(HH,5,CONVERT(DATETIME,RIGHT('0000'+CONVERT(VARCHAR(4),YEAR(FECHA)),4) + RIGHT('00'+CONVERT(VARCHAR(2),MONTH(FECHA)),2) + '01')) AS fecha,"
        sqlCubo = sqlCubo & "SUM(MAT) AS mat,"
        sqlCubo = sqlCubo & "ROUND(SUM(M.PRECIO*strCAMBIOMONEDAstrMAT*1.0) ,2) AS precio,"

        If is_Benefit() Or is_Effort() Or is_Brand() Or is_Dealer() Or is_Taxes() Or is_anyPROMO(False) Or is_anyPROMO_BRAND(False) Or is_anyPROMO_DEALER(False) Or is_anyPROMO_TAXES(False) Or is_anyGroupPROMO(False) Or is_APB_TAX_excl() Or is_Other_Contrib() Or is_Promotions_Tax_excl() Then
            ' Preparo las fórmulas de Benefit/Effort para que usen el campo precio("TOT.PRECIO"), el cubo siempre va agrupado
            sqlCubo += ConstruirSELECT_Benefit_Effort_PPAL_byTipo() ' Construccion de Select principal de Benefit /Effort
        End If

        If is_CC_Range = True Then
            Dim sqlTramos As String
            sqlTramos = FillSqlTramos("CC", o_interval, "", "")
            If sqlTramos = "" Then
                MsgBox("No sections of CC", MsgBoxStyle.Exclamation, "360 Analyzer Tool")
                bRes = False
                Exit Function
            Else
                sqlCubo = sqlCubo & sqlTramos & ","
                GroupG = GroupG & sqlTramos.Replace("trCCAg=", "") + ","
            End If
        End If

        If is_CV_Range = True Then
            Dim sqlTramos As String
            sqlTramos = FillSqlTramos("CV", o_interval, "", "")
            If sqlTramos = "" Then
                MsgBox("No sections of CV", MsgBoxStyle.Exclamation, "360 Analyzer Tool")
                bRes = False
                Exit Function
            Else
                sqlCubo = sqlCubo & sqlTramos & ","
                GroupG = GroupG & sqlTramos.Replace("trCVAg=", "") + ","
            End If
        End If

        If is_Co2_Range = True Then
            Dim sqlTramos As String
            sqlTramos = FillSqlTramos("CO2", o_interval, "", "")
            If sqlTramos = "" Then
                MsgBox("No sections of Co2", MsgBoxStyle.Exclamation, "360 Analyzer Tool")
                bRes = False
                Exit Function
            Else
                sqlCubo = sqlCubo & sqlTramos & ","
                GroupG = GroupG & sqlTramos.Replace("trCo2Ag=", "") + ","
            End If
        End If

        If is_Price_Range = True Then
            Dim sqlTramos As String
            sqlTramos = FillSqlTramos("PRICE", o_interval, "", "")
            If sqlTramos = "" Then
                MsgBox("No sections of Price", MsgBoxStyle.Exclamation, "360 Analyzer Tool")
                bRes = False
                Exit Function
            Else
                sqlCubo = sqlCubo & sqlTramos & ","
                GroupG = GroupG & sqlTramos.Replace("trPrecioAg=", "") + ","
            End If
        End If

        If is_MARFIX() Then sqlCubo &= "CASE WHEN SUM(M.MARFIX) is not null then SUM(M.MARFIX*strCAMBIOMONEDAstrMAT*1.0) else 0 end AS MARFIX,"

        If is_MARVAR() Then sqlCubo &= "CASE WHEN SUM(M.MARVAR) is not null then SUM(M.MARVAR*strCAMBIOMONEDAstrMAT*1.0) else 0 end AS MARVAR,"

        If is_MSDSC() Or is_MSDSC_percent() Or is_MSDSC_Price() Then sqlCubo &= "CASE WHEN SUM(M.MSDSC) is not null then SUM(M.MSDSC*strCAMBIOMONEDAstrMAT*1.0) else 0 end AS MSDSC,"

        If is_MSBEST() Or is_MSBEST_percent() Or is_MSBEST_Price() Then sqlCubo &= "CASE WHEN SUM(M.MSBEST) is not null then SUM(M.MSBEST*strCAMBIOMONEDAstrMAT*1.0) else 0 end AS MSBEST,"

        'Pongo CAMBIOMONEDA o EURO para los Importes en Moneda local
        If inPounds = True Then
            sqlCubo = sqlCubo.Replace("strCAMBIOMONEDAstr", "CAMBIO_MONEDA*")
        Else
            sqlCubo = sqlCubo.Replace("strCAMBIOMONEDAstr", "")
        End If

        'Por anonimizar Marketing Name y Version, suprimo las "," siguientes que estan en el SELECT para que no pondría , seguida de FROM "...,FROM", me cargaria el SQL
        If sqlCubo.Substring(sqlCubo.Length - 1, 1) = "," Then
            sqlCubo = sqlCubo.Substring(0, sqlCubo.Length - 1)
        End If

        '****Fin construyo Select cubo

        Dim bCdn As Boolean = ContieneMarketName(camposDimension)
        Dim Sql As String = ""
        Dim SqlPromo As String = ""
        Dim SqlMysteryShopping As String = ""

        If VarProducto.Var_Pais.Contains("CR") Then
            Sql &= "Select * into #m from (select PAIS,ID,FECHA,"
            Sql &= "CASE PAIS WHEN 'CR' THEN (CASE marca WHEN 'JALBEREX' THEN 'RSM' ELSE marca END) ELSE marca END AS marca, "
            Sql &= "CASE PAIS WHEN 'CR' THEN cr.modeloLocal ELSE modelo END AS MODELO,"
        Else
            Sql &= "select PAIS,ID,FECHA,"
            Sql &= "MARCA,MODELO,"
        End If
        Sql &= "MODELYEAR,BODYTYPE,PLAZAS,FUEL,CO2,TRACCION,CAMBIO,CV,CC,NPTAS,NUM_VELOCIDADES,ACABADOS,VERSION,"
        If UserInfo.accessCanales Then
            Sql &= "CANAL,"
        End If
        If is_Advertised() Then
            Sql &= "PUBLI=CASE WHEN PUBLI=1 then 'Yes' else 'No' end,"
        End If

        Sql &= "Avg(PRECIO) AS PRECIO,AVG(MAT) AS MAT,"

        Dim SqlAcum As String = ""
        SqlAcum &= "SUM(AFSAL_XXX) AS AFSAL_XXX,SUM(BONUS_XXX) AS BONUS_XXX,SUM(DEMO_XXX) AS DEMO_XXX,SUM(DSC_XXX) AS DSC_XXX,"
        SqlAcum &= "SUM(EXTRA_XXX) AS EXTRA_XXX,SUM(FINAN_XXX) AS FINAN_XXX,SUM(GOVMT_XXX) AS GOVMT_XXX,SUM(INS_XXX) AS INS_XXX,"
        SqlAcum &= "SUM(LEAS_XXX) AS LEAS_XXX,SUM(MARFIX_XXX) AS MARFIX_XXX,SUM(MARVAR_XXX) AS MARVAR_XXX,SUM(MSBEST_XXX) AS MSBEST_XXX,"
        SqlAcum &= "SUM(MSDSC_XXX) AS MSDSC_XXX,SUM(OFFER_XXX) AS OFFER_XXX,SUM(PRICE_XXX) AS PRICE_XXX,SUM(RGALL_XXX) AS RGALL_XXX,"
        SqlAcum &= "SUM(SCRAP_XXX) AS SCRAP_XXX,SUM(STOCK_XXX) AS STOCK_XXX,SUM(TEST_XXX) AS TEST_XXX,SUM(TRADN_XXX) AS TRADN_XXX,"

        If is_Benefit() Or is_Effort() Or is_anyPROMO(False) Or is_anyGroupPROMO(False) Or is_MARFIX() Or is_MARVAR() Or is_MSBEST() Or is_MSDSC() Or is_MSBEST_percent() Or is_MSBEST_Price() Or is_MSDSC_percent() Or is_MSDSC_Price() Or is_APB_TAX_excl() Or is_Other_Contrib() Then Sql &= SqlAcum.Replace("_XXX", "")

        If is_Brand() Or is_anyPROMO_BRAND(False) Or is_APB_TAX_excl() Or is_Other_Contrib() Or is_Promotions_Tax_excl() Then Sql &= SqlAcum.Replace("_XXX", "_B")

        If is_Dealer() Or is_anyPROMO_DEALER(False) Or is_APB_TAX_excl() Or is_Other_Contrib() Or is_Promotions_Tax_excl() Then Sql &= SqlAcum.Replace("_XXX", "_D")

        If is_Taxes() Or is_anyPROMO_TAXES(False) Or is_APB_TAX_excl() Or is_Other_Contrib() Or is_Promotions_Tax_excl() Then Sql &= SqlAcum.Replace("_XXX", "_T")

        ' Por anonimizar Marketing Name y Version, suprimo las "," siguientes que estan en el SELECT para que no pondría , seguida de FROM "...,FROM", me cargaria el SQL
        If Sql.Substring(Sql.Length - 1, 1) = "," Then
            Sql = Sql.Substring(0, Sql.Length - 1)
        End If

        If is_MysteryShopping() And UserInfo.accessMysteryShopping <> "%" Then
            If UserInfo.accessMysteryShopping = "Sin acceso" Then
                DevExpress.XtraSplashScreen.SplashScreenManager.CloseForm(False)
                MsgBox("User have no access to Mystery Shopping promotions.", MsgBoxStyle.Information, "360 Analyzer Tool")
                bRes = False
                Exit Function
            Else
                '*Tabla para Mystery Shooping 

                SqlMysteryShopping = "SELECT distinct COUNTRY as PAISMS,PRO_ID,DATE_PLAN as FECHAMS into #tempMS from Info_MysteryShopping "
                'Filtro de Targets
                If VarProducto.Var_Targets <> "" Then
                    SqlMysteryShopping = SqlMysteryShopping & ", #tar TAR "
                    SqlMysteryShopping = SqlMysteryShopping & " WHERE Country=PAIS_TAR AND Date_plan=FECHA_TAR And PRO_ID=PRO_ID_TAR And"
                Else
                    SqlMysteryShopping = SqlMysteryShopping & " WHERE "
                End If
                'Fin Filtro de Targets
                SqlMysteryShopping = SqlMysteryShopping & " COUNTRY IN ( " & VarProducto.Var_Pais & ") and Date_Plan BETWEEN '" & VarConsultas.FechaDesdeFormat2 & "' AND '" & VarConsultas.FechaHastaFormat2 & "' " & ConstruirWhereMysteryShopping(UserInfo.accessMysteryShopping) & " "

                If bCdn = True Or VarProducto.Var_Pais.Contains("CR") Then
                    If bCdn = True Then
                        If VarProducto.Var_Pais.Contains("CR") Then
                            SqlPromo = Sql & ",cm.MARKET_NAME FROM (SELECT P.* FROM " & UserInfo.tablaPromociones & " P "
                        Else
                            SqlPromo = Sql & ",cm.MARKET_NAME into #m FROM (SELECT P.* FROM " & UserInfo.tablaPromociones & " P "
                        End If
                    Else
                        If VarProducto.Var_Pais.Contains("CR") Then
                            SqlPromo = Sql & " FROM (SELECT P.* FROM " & UserInfo.tablaPromociones & " P "
                        Else
                            SqlPromo = Sql & " into #m FROM (SELECT P.* FROM " & UserInfo.tablaPromociones & " P "
                        End If
                    End If
                Else
                    If VarProducto.Var_Pais.Contains("CR") Then
                        SqlPromo = Sql & " FROM (SELECT P.* FROM " & UserInfo.tablaPromociones & " P "
                    Else
                        SqlPromo = Sql & " into #m FROM (SELECT P.* FROM " & UserInfo.tablaPromociones & " P "
                    End If
                End If

                'Filtro de Targets
                If VarProducto.Var_Targets <> "" Then
                    SqlPromo = SqlPromo & ", #tar TAR "
                    SqlPromo = SqlPromo & " WHERE PAIS=PAIS_TAR AND FECHA=FECHA_TAR And PRO_ID=PRO_ID_TAR And"
                Else
                    SqlPromo = SqlPromo & " WHERE "
                End If
                'Fin Filtro de Targets
                SqlPromo = SqlPromo & " PUBLI IN(" & strPubli & ") AND PAIS  IN( " & VarProducto.Var_Pais & ") AND FECHA BETWEEN '" & VarConsultas.FechaDesdeFormat2 & "' AND '" & VarConsultas.FechaHastaFormat2 & "' AND (P.MSDSC IS NULL AND P.MSBEST IS NULL) AND " & UserInfo.segmentoColumn & " IN (SELECT SEGMENTO FROM dbo.usrSegmentos WHERE iduser='" & Replace(UserInfo.IdUser, "'", "''") & "' "
                If VarProducto.Var_Segmento <> "" Then SqlPromo = SqlPromo & " and SEGMENTO in (" & VarProducto.Var_Segmento & ") "
                SqlPromo = SqlPromo & ") "

                If VarProducto.Var_Pais.Contains("CR") Then SqlPromo &= WhereGSinModelo Else SqlPromo &= WhereG

                SqlPromo = SqlPromo & " UNION ALL SELECT P.* FROM " & UserInfo.tablaPromociones & " P, " & "#tempMS" & " MS WHERE PUBLI IN(" & strPubli & ") AND PAIS  IN( " & VarProducto.Var_Pais & ") AND FECHA BETWEEN '" & VarConsultas.FechaDesdeFormat2 & "' AND '" & VarConsultas.FechaHastaFormat2 & "' AND (P.PRO_ID = MS.PRO_ID And P.PAIS = MS.PAISMS And P.FECHA = MS.FECHAMS AND (P.MSDSC IS NOT NULL OR P.MSBEST IS NOT NULL)) AND " & UserInfo.segmentoColumn & " IN (SELECT SEGMENTO FROM dbo.usrSegmentos WHERE iduser='" & Replace(UserInfo.IdUser, "'", "''") & "' "
                If VarProducto.Var_Segmento <> "" Then SqlPromo = SqlPromo & " and SEGMENTO in (" & VarProducto.Var_Segmento & ") "
                SqlPromo = SqlPromo & ") "

                If VarProducto.Var_Pais.Contains("CR") Then SqlPromo &= WhereGSinModelo Else SqlPromo &= WhereG

                SqlPromo = SqlPromo & ") P "
                If VarProducto.Var_Pais.Contains("CR") Then
                    If bCdn = True Then
                        SqlPromo &= "LEFT JOIN promosim_zaltemex.dbo.conf_CODMODELS cm "
                        SqlPromo &= "ON cm.MAKE = marca AND cm.MODEL = modelo "
                    End If
                    SqlPromo &= "left join #AliasCR cr on cr.MAKE = marca and cr.MODEL = modelo "
                End If
            End If
        Else

            If bCdn = True Or VarProducto.Var_Pais.Contains("CR") Then
                If bCdn = True Then
                    If VarProducto.Var_Pais.Contains("CR") Then
                        SqlPromo = Sql & ",cm.MARKET_NAME from " & UserInfo.tablaPromociones & " P "
                    Else
                        SqlPromo = Sql & ",cm.MARKET_NAME into #m from " & UserInfo.tablaPromociones & " P "
                    End If

                    SqlPromo &= "LEFT JOIN promosim_zaltemex.dbo.conf_CODMODELS cm "
                    SqlPromo &= "ON cm.MAKE = marca AND cm.MODEL = modelo "

                    If VarProducto.Var_Pais.Contains("CR") Then
                        SqlPromo &= "left join #AliasCR cr on cr.MAKE = marca and cr.MODEL = modelo "
                    End If
                Else
                    If VarProducto.Var_Pais.Contains("CR") Then
                        SqlPromo = Sql & " from " & UserInfo.tablaPromociones & " P "
                        SqlPromo &= "left join #AliasCR cr on cr.MAKE = marca and cr.MODEL = modelo "
                    Else
                        SqlPromo = Sql & " into #m from " & UserInfo.tablaPromociones & " P "
                    End If
                End If
            Else
                If VarProducto.Var_Pais.Contains("CR") Then
                    SqlPromo = Sql & " from " & UserInfo.tablaPromociones & " P "
                Else
                    SqlPromo = Sql & " into #m from " & UserInfo.tablaPromociones & " P "
                End If
            End If

            'Filtro de Targets
            If VarProducto.Var_Targets <> "" Then
                SqlPromo = SqlPromo & ", #tar TAR "
                SqlPromo = SqlPromo & " WHERE PAIS=PAIS_TAR AND FECHA=FECHA_TAR And PRO_ID=PRO_ID_TAR And"
            Else
                SqlPromo = SqlPromo & " WHERE "
            End If
            'Fin Filtro de Targets
            SqlPromo = SqlPromo & " PUBLI In(" & strPubli & ") And PAIS In( " & VarProducto.Var_Pais & ") "
            SqlPromo = SqlPromo & "And FECHA BETWEEN '" & VarConsultas.FechaDesdeFormat2 & "' AND '" & VarConsultas.FechaHastaFormat2 & "' "
            SqlPromo = SqlPromo & "AND " & UserInfo.segmentoColumn & " IN (SELECT SEGMENTO FROM dbo.usrSegmentos where iduser='" & Replace(UserInfo.IdUser, "'", "''") & "' "
            If VarProducto.Var_Segmento <> "" Then SqlPromo = SqlPromo & " and SEGMENTO in (" & VarProducto.Var_Segmento & ") "
            SqlPromo = SqlPromo & ") "
            If VarProducto.Var_Pais.Contains("CR") Then SqlPromo &= WhereGSinModelo Else SqlPromo &= WhereG

            'Condicion del filtro por publicidad, en la parte de NO Mystery Shopping (cuyas select ya filtran PUBLI), antes del group by de #m
            If VarProducto.Var_Publi <> "" Then
                SqlPromo &= " And PUBLI In (" & VarProducto.Var_Publi & ") "
            End If
            If UserInfo.accessOnlyAboveTheLine Then SqlPromo &= " And PUBLI=1 "

            '************************ FIN DE NO MYSTERY SHOPPING  *********************************************************************************
        End If


        'Usuarios sin acceso a Campaigns
        If VarProducto.Var_Channels <> "" Then
            SqlPromo &= " and CANAL in (" & VarProducto.Var_Channels & ") "
        End If


        SqlPromo = SqlPromo & "group by PAIS,ID,FECHA,"
        If VarProducto.Var_Pais.Contains("CR") Then
            SqlPromo &= "CASE PAIS WHEN 'CR' THEN ( CASE marca WHEN 'JALBEREX' THEN 'RSM' ELSE marca END ) ELSE marca END, "
            SqlPromo &= "CASE PAIS WHEN 'CR' THEN cr.modeloLocal ELSE modelo END,"
        Else
            SqlPromo = SqlPromo & "MARCA, MODELO,"
        End If
        SqlPromo = SqlPromo & "MODELYEAR,BODYTYPE,PLAZAS,FUEL,CO2,TRACCION,CAMBIO,CV,CC,NPTAS,NUM_VELOCIDADES,ACABADOS,VERSION "
        If UserInfo.accessCanales Then SqlPromo &= ",CANAL "
        If is_Advertised() Then SqlPromo &= ",CASE WHEN PUBLI=1 then 'Yes' else 'No' end "
        If bCdn = True Then SqlPromo &= ",cm.MARKET_NAME "
        If VarProducto.Var_Pais.Contains("CR") Then
            SqlPromo &= ") t1 "
            SqlPromo &= WhereGModelo
        Else
            SqlPromo &= " "
        End If

        Dim SQlCdn As String = ""
        If bCdn = True Or VarProducto.Var_Pais.Contains("CR") Then
            If bCdn = True Then
                If VarProducto.Var_Pais.Contains("CR") Then
                    SQlCdn = "select a.marca as make, a.MODELO as model, IIF(b.cr is null, a.modelolocal, b.cr) modeloLocal INTO #AliasCR from (select MARCA, MODELO, MODELOLOCAL from promosim_zaltemex.dbo.CR_Vista_Producto_Seg_Id group by MARCA, MODELO, MODELOLOCAL) a left join (select MAKE, model, CR from promosim_zaltemex.dbo.conf_CODMODELS where CR is not null) b on b.MAKE = a.MARCA and b.MODEL = a.MODELO "
                    SQlCdn &= "Select a.pais,a.id, a.segmento, "
                    SQlCdn &= "CASE A.PAIS WHEN 'CR' THEN (CASE a.marca  WHEN 'JALBEREX'  THEN 'RSM'  ELSE a.marca  END) ELSE a.marca END AS marca, "
                    SQlCdn &= "CASE A.PAIS WHEN 'CR' then cr.modeloLocal ELSE a.modelo END AS modelo, a.version, a.modelyear, a.bodytype, a.plazas, a.fuel, "
                    SQlCdn &= "a.traccion, a.cambio, a.nptas, a.num_velocidades, a.acabados, a.precio, a.monitorizada_DE, a.monitorizada_ES, "
                    SQlCdn &= "a.monitorizada_FR, a.monitorizada_GB, a.monitorizada_IT, a.monitorizada_PT, a.monitorizada_RU, a.monitorizada_NE, "
                    SQlCdn &= "a.SEG1, a.SEG2, a.SEG3, a.SEG4, a.SEG5, a.monitorizada_CR, a.monitorizada_TR, a.co2, a.cc, a.cv, cm.MARKET_NAME "
                    SQlCdn &= "INTO #p FROM (" & selProducto.Replace("INTO #p", "") & ") a LEFT JOIN promosim_zaltemex.dbo.conf_CODMODELS cm "
                    SQlCdn &= "on cm.MAKE = a.marca And cm.MODEL = a.modelo "
                    SQlCdn &= "left join #AliasCR cr on cr.MAKE = a.marca and cr.MODEL = a.modelo "
                Else
                    SQlCdn &= "Select a.*, cm.MARKET_NAME INTO #p FROM (" & selProducto.Replace("INTO #p", "") & ") a LEFT JOIN promosim_zaltemex.dbo.conf_CODMODELS cm "
                    SQlCdn &= "on cm.MAKE = a.marca and cm.MODEL = a.modelo "
                End If
            Else
                SQlCdn = "select a.marca as make, a.MODELO as model, IIF(b.cr is null, a.modelolocal, b.cr) modeloLocal INTO #AliasCR from (select MARCA, MODELO, MODELOLOCAL from promosim_zaltemex.dbo.CR_Vista_Producto_Seg_Id group by MARCA, MODELO, MODELOLOCAL) a left join (select MAKE, model, CR from promosim_zaltemex.dbo.conf_CODMODELS where CR is not null) b on b.MAKE = a.MARCA and b.MODEL = a.MODELO "
                SQlCdn &= "Select a.pais,a.id, a.segmento, "
                SQlCdn &= "CASE A.PAIS WHEN 'CR' THEN (CASE a.marca  WHEN 'JALBEREX'  THEN 'RSM'  ELSE a.marca  END) ELSE a.marca END AS marca, "
                SQlCdn &= "CASE A.PAIS WHEN 'CR' then cr.modeloLocal ELSE a.modelo END AS modelo, a.version, a.modelyear, a.bodytype, a.plazas, a.fuel, "
                SQlCdn &= "a.traccion, a.cambio, a.nptas, a.num_velocidades, a.acabados, a.precio, a.monitorizada_DE, a.monitorizada_ES, "
                SQlCdn &= "a.monitorizada_FR, a.monitorizada_GB, a.monitorizada_IT, a.monitorizada_PT, a.monitorizada_RU, a.monitorizada_NE, "
                SQlCdn &= "a.SEG1, a.SEG2, a.SEG3, a.SEG4, a.SEG5, a.monitorizada_CR, a.monitorizada_TR, a.co2, a.cc, a.cv "
                SQlCdn &= "INTO #p FROM (" & selProducto.Replace("INTO #p", "") & ") a left join #AliasCR cr on cr.MAKE = a.marca and cr.MODEL = a.modelo "
            End If
        End If


        Dim SqlDonde As String = ""

        If bCdn = True Or VarProducto.Var_Pais.Contains("CR") Then
            If VarProducto.Var_Targets <> "" Then
                SqlDonde = SQlCdn & vbCrLf & sqlTargets & vbCrLf & SqlMysteryShopping & vbCrLf
            Else
                SqlDonde = SQlCdn & vbCrLf & SqlMysteryShopping & vbCrLf
            End If
        Else
            If VarProducto.Var_Targets <> "" Then
                SqlDonde = selProducto & vbCrLf & sqlTargets & vbCrLf & SqlMysteryShopping & vbCrLf
            Else
                SqlDonde = selProducto & vbCrLf & SqlMysteryShopping & vbCrLf
            End If
        End If

        'Proceso final con construcción del Cubo
        SqlDonde = SqlDonde & SqlPromo & vbCrLf & SqlCambioMoneda
        sqlCubo = SqlDonde & vbCrLf & sqlCubo

        sqlCubo = sqlCubo & " FROM #m M,#p P,#cm CM "
        sqlCubo = sqlCubo & "WHERE M.id = P.id And M.pais = P.PAIS "
        sqlCubo = sqlCubo & "And M.MARCA=P.marca "
        sqlCubo = sqlCubo & "And M.MODELO=P.modelo "
        If bCdn = True Then
            sqlCubo = sqlCubo & "And M.MARKET_NAME=P.MARKET_NAME "
        End If
        sqlCubo = sqlCubo & "And M.VERSION = P.version "
        sqlCubo = sqlCubo & "And M.MODELYEAR = P.modelyear "
        sqlCubo = sqlCubo & "And M.BODYTYPE = P.bodytype "
        sqlCubo = sqlCubo & "And M.PLAZAS = P.plazas "
        sqlCubo = sqlCubo & "And M.FUEL = P.fueL "
        sqlCubo = sqlCubo & "And M.TRACCION = P.traccion "
        sqlCubo = sqlCubo & "And M.CAMBIO = P.cambio "
        sqlCubo = sqlCubo & "And M.NPTAS = P.nptas "
        sqlCubo = sqlCubo & "And M.NUM_VELOCIDADES = P.num_velocidades "
        sqlCubo = sqlCubo & "And M.ACABADOS = P.acabados "


        sqlCubo = sqlCubo & "And CM.FECHA_CM=M.FECHA "
        sqlCubo = sqlCubo & "And CM.PAIS_CM=M.PAIS "
        '**************** FIN Join promos y productos ***********************************************************

        sqlCubo = sqlCubo & "group by M.PAIS,"
        sqlCubo = sqlCubo & GroupG
        sqlCubo = sqlCubo & "year(M.fecha),month(M.fecha)"

        If isBasketConsulta Then
            sqlCubo = ConstruirTablaID_Baskets("Basket").ToString & sqlCubo
        End If

        Return bRes
    End Function

    ''' <summary>The batch that the last PopulateRecordsetNew2017 built; its last statement is the SELECT of the cube.</summary>
    Public Function GetSqlCubo() As String
        Return sqlCubo
    End Function

    ''' <summary>
    ''' The expression of a cube dimension in the SELECT and GROUP BY of the cube (M. the promotions of
    ''' #m, P. the products of #p). Country and Year + Month are always selected (pais, strAnio, strMes)
    ''' and the ranges come from FillSqlTramos, so they give "". Advertised and Channel are in #m only
    ''' when the dimension is chosen and the user sees the channels.
    ''' </summary>
    Private Function ExpresionDimension(ByVal dimension As String) As String
        Select Case dimension
            Case "Segment" : Return "P.SEGMENTO"
            Case "Brand" : Return "M.MARCA"
            Case "Model" : Return "M.MODELO"
            Case "Mod. Market Name" : Return "M.MARKET_NAME"
            Case "Model year" : Return "M.MODELYEAR"
            Case "Body Type" : Return "M.BODYTYPE"
            Case "Seats" : Return "M.PLAZAS"
            Case "Fuel" : Return "M.FUEL"
            Case "Co2" : Return "M.CO2"
            Case "Wheel drive" : Return "M.TRACCION"
            Case "Transmission" : Return "M.CAMBIO"
            Case "CV" : Return "M.CV"
            Case "CC" : Return "M.CC"
            Case "Doors" : Return "M.NPTAS"
            Case "Speeds" : Return "M.NUM_VELOCIDADES"
            Case "Trim" : Return "M.ACABADOS"
            Case "Version" : Return "M.VERSION"
            Case "Advertised" : Return "M.PUBLI"
            Case "Channel" : If UserInfo.accessCanales Then Return "M.CANAL"
        End Select
        Return ""
    End Function

    ''' <summary>
    ''' The columns of the cube's result that show a dimension, with their captions: a column named
    ''' as the dimension, pais for Country, strAnio and strMes (Year, Month) for Year + Month and
    ''' the trXXAg columns of FillSqlTramos for the ranges. None for an unknown dimension.
    ''' </summary>
    Public Function CamposDeDimension(ByVal dimension As String, Optional ByRef captions() As String = Nothing) As String()
        captions = New String() {dimension}
        Select Case dimension
            Case "Country" : Return New String() {"pais"}
            Case "Year + Month"
                captions = New String() {"Year", "Month"}
                Return New String() {"strAnio", "strMes"}
            Case "CC ranges" : Return New String() {"trCCAg"}
            Case "CV ranges" : Return New String() {"trCVAg"}
            Case "Co2 ranges" : Return New String() {"trCo2Ag"}
            Case "Price ranges" : Return New String() {"trPrecioAg"}
        End Select
        If ExpresionDimension(dimension) = "" Then
            captions = New String() {}
            Return New String() {}
        End If
        Return New String() {dimension}
    End Function

    ''' <summary>
    ''' Fills SelectG ("expr AS [Dimension],") and GroupG ("expr,") from the quoted dimension names of
    ''' the layout ('Brand', 'Model', ...).
    ''' </summary>
    Private Sub ConstruirSqlFromDimensiones(ByVal camposDimension As Object)
        For Each obj In camposDimension
            Dim dimension As String = obj.ToString.Replace("'", "")
            Dim expr As String = ExpresionDimension(dimension)
            If expr <> "" AndAlso Not GroupG.Contains(expr & ",") Then
                SelectG = SelectG & expr & " AS [" & dimension & "],"
                GroupG = GroupG & expr & ","
            End If
        Next
    End Sub

    ''' <summary>
    ''' The product filters of the selection (VarProducto, and the brands the user may see) as
    ''' " AND COLUMN IN (...)" conditions on the promotions: WhereG all of them, WhereGSinModelo all but
    ''' the model, WhereGModelo " WHERE MODELO IN (...)" (or "") for the CR table t1.
    ''' </summary>
    Private Sub ConstruirWhereFromFiltros()
        With VarProducto
            WhereGSinModelo = FiltroIn("MARCA", .Var_Marca) & FiltroIn("BODYTYPE", .Var_BodyType) & FiltroIn("FUEL", .Var_Fuel) &
                FiltroIn("NPTAS", .Var_Puertas) & FiltroIn("TRACCION", .Var_Traccion) & FiltroIn("MODELYEAR", .Var_ModelYear) &
                FiltroIn("CO2", .Var_Co2) & FiltroIn("CC", .Var_CC) & FiltroIn("CV", .Var_CV) & FiltroIn("CAMBIO", .Var_Cambio) &
                FiltroIn("PLAZAS", .Var_Plazas) & FiltroIn("NUM_VELOCIDADES", .Var_Velocidades) & FiltroIn("ACABADOS", .Var_Acabados) &
                FiltroIn("VERSION", .Var_Versiones)
            WhereGSinModelo = WhereGSinModelo & FiltroIn("MARCA", UserInfo.marcasAccess)
            WhereG = WhereGSinModelo & FiltroIn("MODELO", .Var_Modelo)
            If .Var_Modelo <> "" Then WhereGModelo = " WHERE MODELO IN (" & .Var_Modelo & ") "
        End With
    End Sub

    Private Function FiltroIn(ByVal columna As String, ByVal valores As String) As String
        If valores = "" Then Return ""
        Return " AND " & columna & " IN (" & valores & ") "
    End Function

    ''' <summary>
    ''' The #p table: the products of the selected countries in the user's segments (the segment
    ''' prefixed with its position, "01 B-SEG", so that it sorts as the user's list), monitored in
    ''' their country unless "show all", in the basket of a basket query, with the product filters.
    ''' It keeps "INTO #p" as written: the CR and Market Name statements take it out to wrap it.
    ''' </summary>
    Private Function CalcularTablaProducto() As String
        Dim Sql As String = ""
        Dim segCol As String = UserInfo.segmentoColumn
        Sql = Sql & "SELECT a.[pais],a.[id],RIGHT('00'+ ltrim(rtrim(str(seg.POSSEG))),2) + ' ' + a." & segCol & " AS segmento,"
        Sql = Sql & "a.[marca],a.[modelo],a.[version],a.[modelyear],a.[bodytype],a.[plazas],a.[fuel],a.[traccion],a.[cambio],"
        Sql = Sql & "a.[nptas],a.[num_velocidades],a.[acabados],a.[precio],a.[monitorizada_DE],a.[monitorizada_ES],"
        Sql = Sql & "a.[monitorizada_FR],a.[monitorizada_GB],a.[monitorizada_IT],a.[monitorizada_PT],a.[monitorizada_RU],"
        Sql = Sql & "a.[monitorizada_NE],a.[SEG1],a.[SEG2],a.[SEG3],a.[SEG4],a.[SEG5],a.[monitorizada_CR],a.[monitorizada_TR],"
        Sql = Sql & "a.[co2],a.[cc],a.[cv] "
        Sql = Sql & "INTO #p FROM " & UserInfo.tablaProducto & " a,"
        Sql = Sql & "(SELECT SEGMENTO,POSSEG FROM dbo.usrSegmentos WHERE iduser='" & Replace(UserInfo.IdUser, "'", "''") & "') seg "
        Sql = Sql & "WHERE a." & segCol & " = seg.SEGMENTO AND a.PAIS IN (" & VarProducto.Var_Pais & ") "
        If VarProducto.Var_Segmento <> "" Then Sql = Sql & "AND a." & segCol & " IN (" & VarProducto.Var_Segmento & ") "
        If Not VarProducto.ShowAll Then
            Dim monitorizadas As New List(Of String)
            For Each pais As String In Split(VarProducto.Var_Pais.Replace("'", ""), ",")
                pais = Trim(pais)
                If System.Text.RegularExpressions.Regex.IsMatch(pais, "^\w+$") Then monitorizadas.Add("(a.PAIS='" & pais & "' AND a.monitorizada_" & pais & "=1)")
            Next
            If monitorizadas.Count > 0 Then Sql = Sql & "AND (" & String.Join(" OR ", monitorizadas) & ") "
        End If
        If isBasketConsulta Then Sql = Sql & "AND a.ID IN (SELECT ID FROM #baskets) "
        If VarProducto.Var_Pais.Contains("CR") Then Sql = Sql & WhereGSinModelo Else Sql = Sql & WhereG
        Return Sql
    End Function

    Private Function SumaPonderada(ByVal campo As String) As String
        Return "CASE WHEN SUM(M." & campo & ") IS NOT NULL THEN SUM(M." & campo & "*strCAMBIOMONEDAstrMAT*1.0) ELSE 0 END"
    End Function

    Private Function SumaPonderadaTipos(ByVal tipos() As String, ByVal sufijo As String) As String
        Return String.Join(" + ", tipos.Select(Function(t) SumaPonderada(t & sufijo)))
    End Function

    Private Function is_Medida(ByVal nombre As String) As Boolean
        Return InStr(1, VarCubo.VarCuboM, "'" & nombre & "'") <> 0
    End Function

    ''' <summary>
    ''' The benefit measures of the cube as sums weighted by the registrations (SUM(amount per car *
    ''' MAT), as PruebasAutoDeal and ConstruirSqlExcel_PricePosition compute beneficio and the
    ''' groups), each named as its measure and ending in ",": the benefit of the sixteen types for
    ''' Total APB, Total APB% and Effort, the brand, dealer and taxes parts, the benefit without taxes,
    ''' the other contributions, brand plus dealer, the seven groups and each chosen type (and its _B,
    ''' _D and _T part). Only the sums that #m holds for this selection are used. The pivot divides
    ''' them by mat or precio (CampoDeMedida).
    ''' </summary>
    Private Function ConstruirSELECT_Benefit_Effort_PPAL_byTipo() As String
        Dim Sql As String = ""
        ' The same conditions as the SELECT of #m in PopulateRecordsetNew2017.
        Dim hay As Boolean = is_Benefit() Or is_Effort() Or is_anyPROMO(False) Or is_anyGroupPROMO(False) Or is_MARFIX() Or is_MARVAR() Or is_MSBEST() Or is_MSDSC() Or is_MSBEST_percent() Or is_MSBEST_Price() Or is_MSDSC_percent() Or is_MSDSC_Price() Or is_APB_TAX_excl() Or is_Other_Contrib()
        Dim hayB As Boolean = is_Brand() Or is_anyPROMO_BRAND(False) Or is_APB_TAX_excl() Or is_Other_Contrib() Or is_Promotions_Tax_excl()
        Dim hayD As Boolean = is_Dealer() Or is_anyPROMO_DEALER(False) Or is_APB_TAX_excl() Or is_Other_Contrib() Or is_Promotions_Tax_excl()
        Dim hayT As Boolean = is_Taxes() Or is_anyPROMO_TAXES(False) Or is_APB_TAX_excl() Or is_Other_Contrib() Or is_Promotions_Tax_excl()

        Dim beneficio As String = "(" & SumaPonderadaTipos(TiposBeneficio, "") & ")"
        Dim brand As String = "(" & SumaPonderadaTipos(TiposBeneficio, "_B") & ")"
        Dim dealer As String = "(" & SumaPonderadaTipos(TiposBeneficio, "_D") & ")"
        Dim taxes As String = "(" & SumaPonderadaTipos(TiposBeneficio, "_T") & ")"

        If hay Then
            If is_Medida("Total APB") Then Sql = Sql & beneficio & " AS [Total APB],"
            If is_TotalAPB_percent() Then Sql = Sql & beneficio & " AS [Total APB%],"
            If is_Effort() Then Sql = Sql & beneficio & " AS [Effort],"
            For Each grupo As String() In GruposPromo
                If is_Medida(grupo(0)) Then Sql = Sql & "(" & SumaPonderadaTipos(grupo.Skip(1).ToArray, "") & ") AS [" & grupo(0) & "],"
            Next
        End If
        If hayB And is_Brand() Then Sql = Sql & brand & " AS [Total Brand],"
        If hayD And is_Dealer() Then Sql = Sql & dealer & " AS [Total Dealer],"
        If hayT And is_Taxes() Then Sql = Sql & taxes & " AS [Total Taxes],"
        If hay And hayT And is_APB_TAX_excl() Then Sql = Sql & beneficio & " - " & taxes & " AS [APB TAX excl],"
        If hay And hayB And hayD And hayT And is_Other_Contrib() Then Sql = Sql & beneficio & " - " & brand & " - " & dealer & " - " & taxes & " AS [Other.Contrib],"
        If hayB And hayD And is_Promotions_Tax_excl() Then Sql = Sql & brand & " + " & dealer & " AS [Promotions Tax excl],"

        ' Each type chosen on its own, and its brand, dealer and taxes parts. MARFIX, MARVAR, MSDSC
        ' and MSBEST themselves are selected by PopulateRecordsetNew2017.
        Dim sufijos() As String = {"", "_B", "_D", "_T"}
        Dim haySufijo() As Boolean = {hay, hayB, hayD, hayT}
        For Each tipo As String In TiposBeneficio.Concat({"MARFIX", "MARVAR", "MSDSC", "MSBEST"})
            For i As Integer = 0 To sufijos.Length - 1
                If i = 0 AndAlso Not TiposBeneficio.Contains(tipo) Then Continue For
                If haySufijo(i) AndAlso is_Medida(tipo & sufijos(i)) Then Sql = Sql & SumaPonderada(tipo & sufijos(i)) & " AS [" & tipo & sufijos(i) & "],"
            Next
        Next

        Return Sql
    End Function

    ''' <summary>
    ''' How the pivot shows a measure from the columns of the cube: it returns the column summed
    ''' and in tipo how: "SUM" the sum (Regist., Effort), "MAT" per car, the sum over the sum of mat
    ''' (the amounts), "PRECIO" the sum over the sum of precio (the % measures, as a fraction) and
    ''' "PRICE" the price after the amount, (sum of precio - sum) over the sum of mat.
    ''' </summary>
    Public Function CampoDeMedida(ByVal medida As String, ByRef tipo As String) As String
        Select Case medida
            Case "Regist."
                tipo = "SUM" : Return "mat"
            Case "Effort"
                tipo = "SUM" : Return medida
            Case "Total APB%"
                tipo = "PRECIO" : Return medida
            Case "MSDSC%", "MSBEST%"
                tipo = "PRECIO" : Return medida.Replace("%", "")
            Case "MSDSC Price", "MSBEST Price"
                tipo = "PRICE" : Return medida.Replace(" Price", "")
        End Select
        tipo = "MAT"
        Return medida
    End Function

    ''' <summary>
    ''' CustomSummary of the cube's ratio measures (data fields with SummaryType Custom and the
    ''' measure's name in Tag): the ratio of the sums over the rows of the cell, as CampoDeMedida
    ''' says. A divisor of 0 leaves the cell empty.
    ''' </summary>
    Public Sub Pgrid_CustomSummaryCubo(ByVal sender As Object, ByVal e As DevExpress.XtraPivotGrid.PivotGridCustomSummaryEventArgs)
        If e.DataField Is Nothing OrElse e.DataField.Tag Is Nothing Then Exit Sub
        Dim tipo As String = ""
        Dim campo As String = CampoDeMedida(e.DataField.Tag.ToString, tipo)
        If tipo = "SUM" Then Exit Sub
        Dim suma As Double, mat As Double, precio As Double
        Try
            Dim pdds As DevExpress.XtraPivotGrid.PivotDrillDownDataSource = e.CreateDrillDownDataSource()
            For i As Integer = 0 To pdds.RowCount - 1
                suma += ValorNumerico(pdds(i)(campo))
                mat += ValorNumerico(pdds(i)("mat"))
                precio += ValorNumerico(pdds(i)("precio"))
            Next
        Catch ex As Exception
            Exit Sub
        End Try
        Select Case tipo
            Case "PRECIO"
                If precio <> 0 Then e.CustomValue = suma / precio
            Case "PRICE"
                If mat <> 0 Then e.CustomValue = (precio - suma) / mat
            Case Else
                If mat <> 0 Then e.CustomValue = suma / mat
        End Select
    End Sub

    Private Function ValorNumerico(ByVal valor As Object) As Double
        If valor Is Nothing OrElse IsDBNull(valor) Then Return 0
        Return CDbl(valor)
    End Function


End Module
