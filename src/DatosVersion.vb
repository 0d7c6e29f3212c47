''' <summary>
''' One version's column of the versions report (frmReport): a header with brand, model, version
''' and average list price, then one row per promotion type in the report's order (Tipos: the
''' order of frmReport's grpTit headers and of its workbook rows), showing the amount per car of
''' the type as the row's caption and its brand / dealer / taxes parts under it, and at the foot
''' the sum of the benefit types. A row is hidden with its header (MostrarFila), so the rows of
''' every panel stay level with the headers.
''' </summary>
Public Class DatosVersion
    Inherits System.Windows.Forms.UserControl

    Public Shared ReadOnly Tipos As String() = {"MARFIX", "MARVAR", "MSDSC", "MSBEST", "DSC", "STOCK", "AFSAL", "EXTRA", "GOVMT", "INS", "OFFER",
                                                "PRICE", "TEST", "FINAN", "LEAS", "TRADN", "SCRAP", "DEMO", "RGALL", "BONUS", "NOPRO"}
    ' Not part of the promotional benefit (GenerarCubosDev's "beneficio"): margins, mystery shopping, NOPRO.
    Private Shared ReadOnly FueraDeSuma As String() = {"MARFIX", "MARVAR", "MSDSC", "MSBEST", "NOPRO"}
    Public Const AltoCabecera As Integer = 60, AltoFila As Integer = 36

    Private ReadOnly lblCabecera As New DevExpress.XtraEditors.LabelControl
    Private ReadOnly lblSuma As New DevExpress.XtraEditors.LabelControl
    Private ReadOnly filas As New Dictionary(Of String, DevExpress.XtraEditors.GroupControl)
    Private ReadOnly ocultas As New HashSet(Of String)
    Private ReadOnly valores As New Dictionary(Of String, Object)

    Public Property Marca As String = ""
    Public Property Modelo As String = ""
    Public Property Version As String = ""
    ''' <summary>Average list price in the period (Nothing without data).</summary>
    Public Property Precio As Object

    Public Sub New()
        BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        With lblCabecera
            .AutoSize = False
            .Font = New Font(Font, FontStyle.Bold)
            .TextAlign = ContentAlignment.MiddleCenter
        End With
        lblSuma.AutoSize = False
        lblSuma.Font = lblCabecera.Font
        lblSuma.TextAlign = ContentAlignment.MiddleCenter
        Controls.Add(lblCabecera)
        For Each t In Tipos
            Dim g As New DevExpress.XtraEditors.GroupControl With {.Text = "-", .Name = "grp" & t}
            g.Controls.Add(New DevExpress.XtraEditors.LabelControl With {.Dock = DockStyle.Fill, .AutoSize = False, .TextAlign = ContentAlignment.MiddleCenter,
                                                                         .Font = New Font(Font.FontFamily, 7)})
            filas(t) = g
            Controls.Add(g)
        Next
        Controls.Add(lblSuma)
        Colocar()
    End Sub

    ''' <summary>Shows or hides the row of a type (with its header in frmReport).</summary>
    Public Sub MostrarFila(tipo As String, mostrar As Boolean)
        If mostrar Then ocultas.Remove(tipo) Else ocultas.Add(tipo)
        filas(tipo).Visible = mostrar
        Colocar()
    End Sub

    ' Stacks the shown rows under the header at AltoFila each, then the sum, and fits the height.
    Private Sub Colocar()
        Dim w = ClientSize.Width, y = AltoCabecera
        lblCabecera.SetBounds(0, 0, w, AltoCabecera - 2)
        For Each t In Tipos
            If ocultas.Contains(t) Then Continue For
            filas(t).SetBounds(1, y, w - 2, AltoFila - 2)
            y += AltoFila
        Next
        lblSuma.SetBounds(0, y, w, 22)
        Height = y + 24 + (Height - ClientSize.Height)
    End Sub

    Protected Overrides Sub OnClientSizeChanged(e As EventArgs)
        MyBase.OnClientSizeChanged(e)
        If filas.Count = Tipos.Length Then Colocar()
    End Sub

    ''' <summary>
    ''' Shows a version's figures: r holds per type X the weighted amounts per car X, X_B, X_D, X_T
    ''' (a type without a column, or without promotions in the period, shows "-"), and MARCA,
    ''' MODELO, PRECIO; r Nothing means no promotions found.
    ''' </summary>
    Public Sub Cargar(nombreVersion As String, r As DataRow)
        Version = nombreVersion
        Marca = If(r Is Nothing, "", r("MARCA").ToString)
        Modelo = If(r Is Nothing, "", r("MODELO").ToString)
        Precio = If(r Is Nothing OrElse IsDBNull(r("PRECIO")), Nothing, CObj(Math.Round(CDbl(r("PRECIO")), 0)))
        For Each t In Tipos
            Dim total As Object = Nothing, partes = ""
            If r IsNot Nothing AndAlso r.Table.Columns.Contains(t) AndAlso Not IsDBNull(r(t)) Then
                total = Math.Round(CDbl(r(t)), 2)
                partes = String.Format("B {0:N0}  D {1:N0}  T {2:N0}", r(t & "_B"), r(t & "_D"), r(t & "_T"))
            End If
            valores(t) = total
            filas(t).Text = If(total Is Nothing, "-", CDbl(total).ToString("N0"))
            filas(t).Controls(0).Text = partes
        Next
        lblCabecera.Text = (Marca & " " & Modelo).Trim & vbCrLf & Version & vbCrLf & If(Precio Is Nothing, "", CDbl(Precio).ToString("N0"))
        lblSuma.Text = "Total " & Suma().ToString("N0")
    End Sub

    ''' <summary>The amount per car of a type (Nothing when it has none).</summary>
    Public Function Valor(tipo As String) As Object
        Return If(valores.ContainsKey(tipo), valores(tipo), Nothing)
    End Function

    ''' <summary>Sum of the benefit types' amounts per car (all types but margins, mystery shopping and NOPRO).</summary>
    Public Function Suma() As Double
        Return Tipos.Where(Function(t) Not FueraDeSuma.Contains(t) AndAlso Valor(t) IsNot Nothing).Sum(Function(t) CDbl(Valor(t)))
    End Function

End Class
