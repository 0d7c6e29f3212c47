''' <summary>
''' The ranges (tramos) of a basket: FillSqlTramos, for module Funciones.
''' </summary>
Partial Public Module Funciones

    ''' <summary>
    ''' The range CASE of campo ("CC", "CV", "CO2" or "PRICE") from BASKETS_TRA, as a named select item
    ''' "trCCAg=CASE WHEN P.CC&lt;=999.00 THEN '1. &lt;1000 cc' WHEN ... END" (trCVAg, trCo2Ag, trPrecioAg for
    ''' the others; the callers strip "name=" to group by it). The ranges are those of the basket of
    ''' interval (COD_PAIS, ID_BASKET), else the defaults (XX, basket 0); each takes the values up to its
    ''' upper bound, in the order of the lower bounds, so gaps between bounds fall into the next range.
    ''' It also fills col1 and col2 for a table with one column per range: col2 "SUM(CASE WHEN trCVAg='r'
    ''' THEN mat ELSE 0 END) AS [r]," per range (the registrations of the range, over rows that hold
    ''' trCVAg and mat) and col1 "isnull(SUM([r]),0) AS [r]," (the same columns summed again a level up).
    ''' "" (and empty col1/col2) when there is no range or campo is unknown.
    ''' </summary>
    Public Function FillSqlTramos(ByVal campo As String, ByVal interval As TInterval, ByRef col1 As String, ByRef col2 As String) As String
        Dim nombre As String, columna As String
        col1 = ""
        col2 = ""
        Select Case UCase(Trim(campo))
            Case "CC" : nombre = "trCCAg" : columna = "P.CC"
            Case "CV" : nombre = "trCVAg" : columna = "P.CV"
            Case "CO2" : nombre = "trCo2Ag" : columna = "P.CO2"
            Case "PRICE" : nombre = "trPrecioAg" : columna = "P.PRECIO"
            Case Else : Return ""
        End Select

        Dim tramos As DataTable = Nothing
        If interval.Cod_Pais <> "" AndAlso interval.Id_Basket <> "" Then tramos = LeerTramos(interval.Cod_Pais, interval.Id_Basket, campo)
        If tramos Is Nothing OrElse tramos.Rows.Count = 0 Then tramos = LeerTramos("XX", "0", campo)
        If tramos.Rows.Count = 0 Then Return ""

        Dim sql As String = nombre & "=CASE"
        For Each r As DataRow In tramos.Rows
            Dim etiqueta As String = Replace(r("ID").ToString, "'", "''")
            Dim hasta As String = Convert.ToDecimal(r("HASTA")).ToString(Globalization.CultureInfo.InvariantCulture)
            sql &= " WHEN " & columna & "<=" & hasta & " THEN '" & etiqueta & "'"
            col2 &= "SUM(CASE WHEN " & nombre & "='" & etiqueta & "' THEN mat ELSE 0 END) AS [" & r("ID").ToString.Replace("]", "]]") & "],"
            col1 &= "isnull(SUM([" & r("ID").ToString.Replace("]", "]]") & "]),0) AS [" & r("ID").ToString.Replace("]", "]]") & "],"
        Next
        sql &= " END"
        Return sql
    End Function

    Private Function LeerTramos(ByVal codPais As String, ByVal idBasket As String, ByVal tipo As String) As DataTable
        Dim sql As String = "SELECT ID, DESDE, HASTA FROM BASKETS_TRA WHERE COD_PAIS='" & Replace(codPais, "'", "''") & "' AND ID_BASKET='" & Replace(idBasket, "'", "''") & "' AND TIPO='" & Replace(UCase(Trim(tipo)), "'", "''") & "' ORDER BY DESDE, HASTA"
        Return WebDs.MyReader(sql, True, "SERVICE_KEY_PLACEHOLDER", "Table").Tables("Table")
    End Function

End Module
