''' <summary>
''' Helpers shared by the forms: month names and numbers, country names and codes, list look-ups.
''' </summary>
Partial Public Module Funciones

    ' The month lists show these names (cargarFechasAño), and NumeroDesdeMes reads them back.
    Private ReadOnly NombresMes As String() = {"January", "February", "March", "April", "May", "June", "July", "August", "September", "October", "November", "December"}

    ' COD_PAIS -> English name, read once from Paises.
    Private nombresPais As Dictionary(Of String, String)

    ''' <summary>The name of month 1-12, as the month lists show it, e.g. 3 gives "March".</summary>
    Public Function GetMesName(mes As Integer) As String
        Return NombresMes(mes - 1)
    End Function

    ''' <summary>The name of month 1-12 for titles and captions ("Data until: March 2018").</summary>
    Public Function MesDesdeNumero(mes As Integer) As String
        Return GetMesName(mes)
    End Function

    ''' <summary>
    ''' The month number, two digits, of a name that GetMesName gives: "March" gives "03". An
    ''' unknown name gives "".
    ''' </summary>
    Public Function NumeroDesdeMes(nombreMes As String) As String
        For i As Integer = 0 To NombresMes.Length - 1
            If String.Equals(NombresMes(i), Trim(nombreMes), StringComparison.OrdinalIgnoreCase) Then Return (i + 1).ToString("00")
        Next
        Return ""
    End Function

    ''' <summary>True when the list already holds the value (exact, case-sensitive match).</summary>
    Public Function ExisteString(valor As String, lista As List(Of String)) As Boolean
        Return lista IsNot Nothing AndAlso lista.Contains(valor)
    End Function

    Private Function NombresPaises() As Dictionary(Of String, String)
        If nombresPais Is Nothing Then
            Dim d As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            Dim ds As DataSet = WebDs.MyReader("SELECT COD_PAIS, GB FROM Paises", True, "SERVICE_KEY_PLACEHOLDER", "Table")
            For Each r As DataRow In ds.Tables("Table").Rows
                d(r(0).ToString.Trim) = r(1).ToString.Trim
            Next
            nombresPais = d
        End If
        Return nombresPais
    End Function

    ''' <summary>The English name of a country code from Paises ("GB" gives "United Kingdom"); an unknown code is returned as it is.</summary>
    Public Function GetNombrePais(codigo As String) As String
        Dim nombre As String = Nothing
        If codigo IsNot Nothing AndAlso NombresPaises().TryGetValue(codigo.Trim, nombre) AndAlso nombre <> "" Then Return nombre
        Return codigo
    End Function

    ''' <summary>
    ''' The country code of a country list item, which is a code or, after a saved query is loaded
    ''' (its countries are saved by name), a name: the inverse of GetNombrePais.
    ''' </summary>
    Public Function GetCodigoPais(paisTexto As String) As String
        Dim texto As String = Trim(paisTexto)
        If NombresPaises().ContainsKey(texto) Then Return texto
        For Each kv In NombresPaises()
            If String.Equals(kv.Value, texto, StringComparison.OrdinalIgnoreCase) Then Return kv.Key
        Next
        Return texto
    End Function

    ''' <summary>The values as the quoted comma list that SQL IN (...) takes: 'ES','GB' ("" for none).</summary>
    Public Function ListaSql(valores As IEnumerable(Of String)) As String
        Return String.Join(",", valores.Select(Function(v) "'" & Replace(v, "'", "''") & "'"))
    End Function

End Module
