Imports DevExpress.XtraPivotGrid
Imports DevExpress.XtraCharts

Partial Public Module GenerarCubosDev


    ''' <summary>
    ''' Builds, but does not run, a SQL script that creates an empty #baskets temp table and then
    ''' fills it with one INSERT per basket row. The "where 1=2" copies only the columns, never any
    ''' rows. The returned builder holds the CREATE statement followed by the INSERTs in row order.
    ''' </summary>
    Public Function ConstruirTablaID_Baskets(ByVal TIPO As String) As System.Text.StringBuilder
        Dim consulta As New System.Text.StringBuilder
        Dim consultaCreateTable As New System.Text.StringBuilder
        Dim empiezaCampos As Integer = 1
        Dim empiezaWhere As Integer = 0
        Dim dsDatos As DataSet
        Dim Consulta1 As String = ""
        ' Promo types keep the basket's descriptive columns beside each product ID. Here
        ' empiezaCampos=5 points at COD_PAIS_BASKET and empiezaWhere=4 at ID. In the default
        ' layout the same columns sit at indexes 1 and 0.
        Select Case TIPO
            Case "Promotional Activity", "Average Promo Benefit"
                consultaCreateTable.AppendLine("select [COD_PAIS_BASKET], [ID_BASKET_BASKET], [MARCA_BASKET], [MODELO_BASKET], [BASKET], [ID], [MARCA], [MODELO] into #baskets from Vista_Baskets where 1=2 ")
                consulta.AppendLine("select [ID_BASKET_BASKET], [MARCA_BASKET], [MODELO_BASKET], [BASKET],[ID],[COD_PAIS_BASKET],[MARCA], [MODELO], [VERSION], [MODELYEAR], [BODYTYPE], [PLAZAS], [FUEL], [CO2], [TRACCION], [CAMBIO],[CV], [CC], [NPTAS], [NUM_VELOCIDADES], [ACABADOS] from Vista_Baskets where ")
                empiezaCampos = 5
                empiezaWhere = 4
            Case Else
                consultaCreateTable.AppendLine("select ID into #baskets from " + UserInfo.tablaProducto + " where 1=2 ")
                consulta.AppendLine("select [ID],COD_PAIS_BASKET,[MARCA], [MODELO], [VERSION], [MODELYEAR], [BODYTYPE], [PLAZAS], [FUEL], [CO2], [TRACCION], [CAMBIO],[CV], [CC], [NPTAS], [NUM_VELOCIDADES], [ACABADOS] from Vista_Baskets where ")
                empiezaCampos = 1
                empiezaWhere = 0
        End Select

        ' The datosBaskets slots 0 to 3 narrow the basket lookup by country, brand, model and
        ' basket ID. Each condition is quoted and ends in " AND".
        If Not datosBaskets(0) = Nothing Then
            consulta.AppendLine(" COD_PAIS_BASKET='" + datosBaskets(0).Replace("'", "''") + "' AND")
        End If
        If Not datosBaskets(1) = Nothing Then
            consulta.AppendLine(" MARCA_BASKET='" + datosBaskets(1).Replace("'", "''") + "' AND")
        End If
        If Not datosBaskets(2) = Nothing Then
            consulta.AppendLine(" MODELO_BASKET='" + datosBaskets(2).Replace("'", "''") + "' AND")
        End If
        If Not datosBaskets(3) = Nothing Then
            consulta.AppendLine(" ID_BASKET_BASKET='" + datosBaskets(3).Replace("'", "''") + "' AND")
        End If
        ' With the two-character line break, Length - 5 lands on the "A" of the final " AND". The
        ' four removed characters are therefore "AND" and the carriage return.
        consulta = consulta.Remove(consulta.Length - 5, 4)

        dsDatos = New DataSet

        Consulta1 = ""
        ' Reads the basket definitions through the web service. Each returned row becomes one
        ' INSERT below.
        dsDatos = WebDs.MyReader(consulta.ToString, True, "YOUR_WEBSERVICE_KEY", "Table")
        For z = 0 To dsDatos.Tables("Table").Rows.Count - 1
            Select Case TIPO
                Case "Promotional Activity", "Average Promo Benefit"
                    ' Basket values are written in as quoted literals, so every product row the
                    ' INSERT selects carries its basket's labels.
                    Consulta1 = "insert into #baskets SELECT distinct '" + dsDatos.Tables("Table").Rows(z).Item("COD_PAIS_BASKET").ToString.Replace("'", "''") + "','" + dsDatos.Tables("Table").Rows(z).Item("ID_BASKET_BASKET").ToString.Replace("'", "''") + "','" + dsDatos.Tables("Table").Rows(z).Item("MARCA_BASKET").ToString.Replace("'", "''") + "','" + dsDatos.Tables("Table").Rows(z).Item("MODELO_BASKET").ToString.Replace("'", "''") + "','" + dsDatos.Tables("Table").Rows(z).Item("BASKET").ToString.Replace("'", "''") + "', ID, MARCA, MODELO "
                    Consulta1 = Consulta1 + " FROM " + UserInfo.tablaProducto + " WHERE "
                Case Else
                    Consulta1 = "insert into #baskets SELECT distinct ID"
                    Consulta1 = Consulta1 + " FROM " + UserInfo.tablaProducto + " WHERE "
            End Select
            ' An ID of "0" defines the basket by attributes. Each non-empty cell is pasted
            ' unquoted inside IN ( ), so it must already be a valid SQL list. Country is the
            ' exception and becomes an equality on [PAIS].
            Select Case dsDatos.Tables("Table").Rows(z).Item("ID").ToString
                Case "0"
                    For y = empiezaCampos To dsDatos.Tables("Table").Columns.Count - 1
                        If Not dsDatos.Tables("Table").Rows(z).Item(y).ToString = "" Then
                            If dsDatos.Tables("Table").Columns(y).ColumnName = "COD_PAIS_BASKET" Then
                                Consulta1 = Consulta1 + "[PAIS] ='" + dsDatos.Tables("Table").Rows(z).Item(y).ToString.Replace("'", "''") + "' AND "
                            Else
                                If dsDatos.Tables("Table").Columns(y).ColumnName.ToUpper = "MODELO" Then
                                    Consulta1 = Consulta1 + "[" + dsDatos.Tables("table").Columns(y).ColumnName + "] in ( " + dsDatos.Tables("Table").Rows(z).Item(y).ToString + ") AND "
                                Else
                                    Consulta1 = Consulta1 + "[" + dsDatos.Tables("table").Columns(y).ColumnName + "] in (" + dsDatos.Tables("Table").Rows(z).Item(y).ToString + ") AND "
                                End If
                            End If
                        End If
                    Next y
                ' For any other ID, every column from empiezaWhere on becomes an equality,
                ' including empty ones. COD_PAIS_BASKET is renamed to PAIS. For example, ID 123
                ' with country ES gives "[ID] = '123' AND [PAIS] = 'ES' AND ...".
                Case Else
                    For y = empiezaWhere To dsDatos.Tables("Table").Columns.Count - 1
                        Consulta1 = Consulta1 + "[" & dsDatos.Tables("Table").Columns(y).ColumnName.Replace("COD_PAIS_BASKET", "PAIS") & "] = '" + dsDatos.Tables("Table").Rows(z).Item(y).ToString.Replace("'", "''") + "' AND "
                    Next y
            End Select
            If TIPO = "Average Promo Benefit" Then
                ' Average Promo Benefit further limits the products to these three fuels.
                Consulta1 &= " fuel in ('Diesel','Gas','Petrol') AND "
            End If
            ' Drops "AND " from the last condition. For example, "[PAIS] = 'ES' AND " becomes
            ' "[PAIS] = 'ES' ".
            Consulta1 = Consulta1.Substring(0, Consulta1.Length - 4)
            consultaCreateTable.AppendLine(Consulta1)
            Consulta1 = ""
        Next z


        ' Returns a new builder that holds the whole script.
        ConstruirTablaID_Baskets = New System.Text.StringBuilder
        ConstruirTablaID_Baskets.Append(consultaCreateTable)

    End Function
    ''' <summary>
    ''' Returns either an empty string or a fragment starting with " AND", to be appended to an
    ''' existing WHERE clause. The value "%" means no restriction. Otherwise CLIENT_TYPE is wrapped
    ''' in '#' so the value matches only a whole '#'-separated token. For example, 'A#B' matches B,
    ''' but 'AB' does not.
    ''' </summary>
    Function ConstruirWhereMysteryShopping(ByVal accessMysteryShopping) As String
        ConstruirWhereMysteryShopping = ""
        If accessMysteryShopping <> "%" Then
            ConstruirWhereMysteryShopping += " AND '#' + CLIENT_TYPE + '#' like '%#" & Replace(CStr(accessMysteryShopping), "'", "''") & "#%' "
        End If
    End Function


End Module
