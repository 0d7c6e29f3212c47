Imports System.Reflection
Imports System.Runtime.Remoting.Messaging
Imports System.Runtime.Remoting.Proxies
Imports AnalyzingPromotions
Imports ClosedXML.Excel

''' <summary>The versions report (frmReport) from the version list's popup and its workbook; the ads page (frmPublicidad).</summary>
Public Class VersionsReportTests

    <Fact>
    Public Sub ExportedWorkbookHoldsEachVersionsFiguresUnderTheCategoryRows()
        Dim f = Ventana()
        Pulsar(f, "Clear")
        ' Spain, November 2025 to February 2026, which the check query below spells as '20251101'
        ' and '20260228'.
        Elegir(f.Dev_LstPais, "ES")
        Elegir(f.Dev_LstAñoDesde, "2025")
        Elegir(f.Dev_LstMesDesde, GetMesName(11))
        Elegir(f.Dev_LstAñoHasta, "2026")
        Elegir(f.Dev_LstMesHasta, GetMesName(2))
        Clic(f.grpVersiones)
        ' Clicking the version header fills the list, and its first two versions are selected.
        Dim versiones = Elementos(f.Dev_LstVersion).Take(2).ToArray
        Elegir(f.Dev_LstVersion, versiones)
        ' The popup on the second version opens the report, which is taken as the last open
        ' frmReport.
        Emergente(versiones(1))
        Dim informe = Application.OpenForms.OfType(Of frmReport).Last()
        Dim docs = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
        ' Recording the Book*.xlsx files already in Documents lets Single find the one workbook
        ' the export adds.
        Dim antes = Directory.GetFiles(docs, "Book*.xlsx")
        Dim libro As String = Nothing
        Try
            Pulsar(informe, "Export to Excel")
            libro = Directory.GetFiles(docs, "Book*.xlsx").Except(antes).Single()
            Using wb As New XLWorkbook(libro)
                Dim h = wb.Worksheet(1)
                ' Column B rows 4 to 24 hold the 21 category names in DatosVersion.Tipos order,
                ' and row 26 holds TOTAL.
                Assert.Equal(DatosVersion.Tipos, Enumerable.Range(4, 21).Select(Function(r) h.Cell(r, 2).GetString()))
                Assert.Equal("TOTAL", h.Cell(26, 2).GetString())
                ' The clicked version first, then the other selected one.
                For Each c In {3, 4}
                    ' Column 3 holds versiones(1), the clicked version, and column 4 holds
                    ' versiones(0).
                    Dim v = versiones(If(c = 3, 1, 0))
                    ' The version's raw promotion rows for the same country and months form the
                    ' reference.
                    Dim filas = WebDs.MyReader("SELECT * FROM vista_promociones WHERE pais = 'ES' AND fecha BETWEEN '20251101' AND '20260228' AND version = '" & v & "'", True, "", "Table").Tables(0).Rows.Cast(Of DataRow).ToList()
                    Assert.Equal(v, h.Cell(2, c).GetString())
                    ' Row 1 joins brand and model from the first row, and row 2 is the version.
                    Assert.Equal(filas(0)("marca") & " " & filas(0)("modelo"), h.Cell(1, c).GetString())
                    Dim suma = 0.0
                    For r = 4 To 24
                        Dim t = h.Cell(r, 2).GetString().ToLower, celda = h.Cell(r, c)
                        ' Each lowercased category name is a column of the view; nopro is given no
                        ' rows, so its cell must be empty, as must the cell of any category whose
                        ' values are all null.
                        Dim con = If(t = "nopro", New List(Of DataRow), filas.Where(Function(x) Not IsDBNull(x(t))).ToList())
                        If con.Count = 0 Then
                            Assert.True(celda.IsEmpty(), t)
                            Continue For
                        End If
                        ' Each cell is the mat-weighted mean, for example values 10 and 20 with
                        ' mat 1 and 3 give (10+60)/4 = 17.5, compared to 2 decimal places.
                        Dim esperado = con.Sum(Function(x) CDbl(x(t)) * CDbl(x("mat"))) / con.Sum(Function(x) CDbl(x("mat")))
                        Assert.Equal(esperado, celda.GetDouble(), 2)
                        ' TOTAL adds every category cell except marfix, marvar, msdsc and msbest.
                        If Not {"marfix", "marvar", "msdsc", "msbest"}.Contains(t) Then suma += celda.GetDouble()
                    Next
                    Assert.Equal(suma, h.Cell(26, c).GetDouble(), 6)
                Next
                ' Only two versions were selected, so column 5 has no version.
                Assert.True(h.Cell(2, 5).IsEmpty())
            End Using
        Finally
            ' Finally closes the report, deletes the exported workbook and clears the window even
            ' when an assertion fails.
            informe.Close()
            If libro IsNot Nothing Then File.Delete(libro)
            Pulsar(f, "Clear")
        End Try
    End Sub

    ''' <summary>Mono's WebBrowser has no engine: a stand-in engine whose navigation records the address it is sent to.</summary>
    Private Class Motor
        Inherits RealProxy
        ''' <summary>
        ''' Proxy returned for the Navigation property; it is Nothing on the inner engine.
        ''' </summary>
        Private ReadOnly navegacion As Motor
        ''' <summary>
        ''' Address given to the last Go call, or Nothing if Go was never called.
        ''' </summary>
        Public Direccion As String

        Sub New(tipo As Type, Optional navegacion As Motor = Nothing)
            MyBase.New(tipo)
            Me.navegacion = navegacion
        End Sub

        Public Overrides Function Invoke(msg As IMessage) As IMessage
            ' Every call made on the transparent proxy arrives here as a message.
            Dim m = CType(msg, IMethodCallMessage), tipo = CType(m.MethodBase, MethodInfo).ReturnType
            If m.MethodName = "Go" Then Direccion = CStr(m.Args(0))
            ' get_Navigation hands out the inner engine's proxy; value-type results get a default
            ' instance rather than Nothing, and reference types and Void get Nothing.
            Dim r = If(m.MethodName = "get_Navigation", navegacion.GetTransparentProxy(), If(tipo.IsValueType AndAlso tipo IsNot GetType(Void), Activator.CreateInstance(tipo), Nothing))
            ' No out arguments are returned.
            Return New ReturnMessage(r, Nothing, 0, m.LogicalCallContext, m)
        End Function
    End Class

    ''' <summary>The address the ads page loads: its Load run again with a recording engine in its browser.</summary>
    Private Shared Function Direccion(p As frmPublicidad) As String
        ' webHost is the private engine field of WebBrowserBase.
        Dim campo = GetType(WebBrowserBase).GetField("webHost", BindingFlags.NonPublic Or BindingFlags.Instance)
        Dim original = campo.GetValue(p.webBrw)
        ' The inner engine takes the type of the Navigation property declared on the webHost
        ' field's type.
        Dim nav As New Motor(campo.FieldType.GetProperty("Navigation").PropertyType)
        ' The browser's engine is swapped for a proxy whose Navigation leads to nav.
        campo.SetValue(p.webBrw, New Motor(campo.FieldType, nav).GetTransparentProxy())
        Try
            ' Form.OnLoad is run again by reflection so the page's Load handler navigates through
            ' the swapped engine.
            GetType(Form).GetMethod("OnLoad", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(p, {EventArgs.Empty})
        Finally
            ' The original engine goes back even if Load throws.
            campo.SetValue(p.webBrw, original)
        End Try
        Return nav.Direccion
    End Function

    <Fact>
    Public Sub AdsPageOpensOnTheFirstCountryAtTheServiceHost()
        Dim f = Ventana()
        Pulsar(f, "Clear")
        ' With no country chosen, CMT raises exactly one message.
        Assert.Equal({"You must select a country"}, Mensajes(Sub() Pulsar(f, "CMT")))
        ' A loaded query lists its countries by name: the page still gets the code.
        Pulsar(f, "Queries")
        ' Loads the Demo query named Spain B-SEG registrations from the Queries popup.
        Emergente("Demo", "Spain B-SEG registrations")
        Pulsar(f, "CMT")
        ' The page is taken as the last open frmPublicidad.
        Dim p = Application.OpenForms.OfType(Of frmPublicidad).Last()
        Try
            ' The address carries the country code ES, not the country name, and IdPro is left
            ' empty.
            Assert.Equal("http://127.0.0.1/CMT/AnalyzingProm.aspx?Pais=ES&IdPro=", Direccion(p))
        Finally
            p.Close()
            Pulsar(f, "Clear")
        End Try
    End Sub

End Class
