''' <summary>
''' The cube designer of the main window: the available dimensions and measures on one side and
''' the four panels of the cube (Vertical, Horizontal, Filters, Measures) on the other. A double
''' click moves an item to its usual panel (a dimension to Vertical, a measure to Measures) and
''' back; drag and drop moves it to any panel that takes its kind, at the place it is dropped.
''' Each name is in one list only. frmSeleccion fills the lists (CargarInicioCubo) and reads the
''' panels back (ComprobarCubo).
''' </summary>
Public Class InicioCubo
    Inherits UserControl

    Public Enum Panel
        CuboVertical
        CuboHorizontal
        CuboFiltros
        CuboMedidas
    End Enum

    Private ReadOnly split As New SplitContainer With {.Dock = DockStyle.Fill}
    Private ReadOnly tblDisponibles As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 1, .RowCount = 4}
    Private ReadOnly lblDimensiones As New Label With {.Name = "lblDimensiones"}
    Private ReadOnly lblMedidas As New Label With {.Name = "lblMedidas"}
    Private ReadOnly lstDimensiones As ListBox = NuevaLista("lstDimensiones")
    Private ReadOnly lstMedidas As ListBox = NuevaLista("lstMedidas")
    Private ReadOnly paneles(3) As ListBox

    ' Every name known as a measure; the fixed measures (not those of the promotion types); the
    ' measures of the selected promotion types; the order the names were added in, which an item
    ' moved back to an available list keeps.
    Private ReadOnly medidas As New HashSet(Of String)
    Private ReadOnly fijas As New HashSet(Of String)
    Private ReadOnly promos As New HashSet(Of String)
    Private ReadOnly orden As New Dictionary(Of String, Integer)
    ' The promotion measures that LimpiarPanelMedidasPromo(False) took out of the Measures panel:
    ' they go back there when AñadirMedida adds them again.
    Private ReadOnly promosEnPanel As New List(Of String)

    Private dragLista As ListBox
    Private dragInicio As Point

    Public Sub New()
        Dim tblPaneles As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 2, .RowCount = 2}
        Dim titulos() As String = {"Vertical", "Horizontal", "Filters", "Measures"}
        For i As Integer = 0 To 1
            tblPaneles.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50))
            tblPaneles.RowStyles.Add(New RowStyle(SizeType.Percent, 50))
        Next
        For i As Integer = 0 To 3
            paneles(i) = NuevaLista("lst" & CType(i, Panel).ToString)
            Dim grp As New GroupBox With {.Text = titulos(i), .Dock = DockStyle.Fill}
            grp.Controls.Add(paneles(i))
            tblPaneles.Controls.Add(grp, i Mod 2, i \ 2)
        Next

        ' The headers are labels: a click folds or unfolds the list below.
        For Each lbl As Label In {lblDimensiones, lblMedidas}
            lbl.Dock = DockStyle.Fill
            lbl.BorderStyle = BorderStyle.FixedSingle
            lbl.TextAlign = ContentAlignment.MiddleLeft
            lbl.Cursor = Cursors.Hand
            AddHandler lbl.Click, AddressOf Cabecera_Click
        Next
        tblDisponibles.RowStyles.Add(New RowStyle(SizeType.Absolute, 26))
        tblDisponibles.RowStyles.Add(New RowStyle(SizeType.Percent, 50))
        tblDisponibles.RowStyles.Add(New RowStyle(SizeType.Absolute, 26))
        tblDisponibles.RowStyles.Add(New RowStyle(SizeType.Percent, 50))
        tblDisponibles.Controls.Add(lblDimensiones, 0, 0)
        tblDisponibles.Controls.Add(lstDimensiones, 0, 1)
        tblDisponibles.Controls.Add(lblMedidas, 0, 2)
        tblDisponibles.Controls.Add(lstMedidas, 0, 3)
        Plegar(lstDimensiones, False)
        Plegar(lstMedidas, False)

        split.Panel1.Controls.Add(tblDisponibles)
        split.Panel2.Controls.Add(tblPaneles)
        Controls.Add(split)
        Size = New Size(480, 360)
    End Sub

    Private Function NuevaLista(nombre As String) As ListBox
        ' ItemHeight leaves room for the underscore of names like TRADE_IN (Mono clips it otherwise).
        Dim lst As New ListBox With {.Name = nombre, .Dock = DockStyle.Fill, .IntegralHeight = False, .AllowDrop = True, .ItemHeight = 18}
        AddHandler lst.DoubleClick, AddressOf Lista_DoubleClick
        AddHandler lst.MouseDown, AddressOf Lista_MouseDown
        AddHandler lst.MouseMove, AddressOf Lista_MouseMove
        AddHandler lst.DragOver, AddressOf Lista_DragOver
        AddHandler lst.DragDrop, AddressOf Lista_DragDrop
        Return lst
    End Function

    ' The available lists sit beside the panels when the control is wide, above them when it is tall.
    Protected Overrides Sub OnResize(e As EventArgs)
        MyBase.OnResize(e)
        If split Is Nothing OrElse Width < 40 OrElse Height < 40 Then Exit Sub
        split.Orientation = If(Width >= Height, Orientation.Vertical, Orientation.Horizontal)
        Dim total As Integer = If(split.Orientation = Orientation.Vertical, Width, Height)
        split.SplitterDistance = Math.Max(20, total * 2 \ 5)
    End Sub

#Region "Filling and reading (frmSeleccion)"

    ''' <summary>Empties every list and forgets every name.</summary>
    Public Sub Vaciar()
        For Each lst As ListBox In Listas()
            lst.Items.Clear()
        Next
        medidas.Clear() : fijas.Clear() : promos.Clear() : orden.Clear() : promosEnPanel.Clear()
    End Sub

    Public Sub AñadirDimension(nombre As String)
        Registrar(nombre)
        If Buscar(nombre) Is Nothing Then Mover(nombre, lstDimensiones)
    End Sub

    ''' <summary>
    ''' Adds a measure to the available measures. esPromo marks the measures of a promotion type,
    ''' which LimpiarPanelMedidasPromo takes out again.
    ''' </summary>
    Public Sub AñadirMedida(nombre As String, Optional esPromo As Boolean = False)
        Registrar(nombre)
        medidas.Add(nombre)
        If esPromo Then promos.Add(nombre) Else fijas.Add(nombre)
        If Buscar(nombre) IsNot Nothing Then Exit Sub
        If promosEnPanel.Remove(nombre) Then
            Mover(nombre, paneles(Panel.CuboMedidas))
        Else
            Mover(nombre, lstMedidas)
        End If
    End Sub

    ''' <summary>The names in a panel, in panel order.</summary>
    Public Function Elementos(cubo As Panel) As String()
        Return paneles(cubo).Items.Cast(Of Object).Select(Function(o) o.ToString).ToArray()
    End Function

#End Region

#Region "Methods the program calls"

    ''' <summary>Moves a measure to the Measures panel (a name no list holds is added there).</summary>
    Public Sub MoverMedida(nombre As String)
        If String.IsNullOrEmpty(nombre) Then Exit Sub
        Registrar(nombre)
        medidas.Add(nombre)
        Mover(nombre, paneles(Panel.CuboMedidas))
    End Sub

    ''' <summary>Moves a dimension to a panel (a name no list holds is added there).</summary>
    Public Sub MoverDimension(nombre As String, cubo As Panel)
        If String.IsNullOrEmpty(nombre) Then Exit Sub
        Registrar(nombre)
        Mover(nombre, paneles(cubo))
    End Sub

    ''' <summary>
    ''' Takes the measures of the promotion types (every measure that is not a fixed one) out of
    ''' the Measures panel. With soloPanel True they go back to the available measures (the
    ''' all-promotions toggle); one of a type that is not loaded is dropped. With False they are
    ''' removed from the available measures too, before CargarInicioCubo(True) adds those of the
    ''' selected types again; the ones that were in the panel go back there.
    ''' </summary>
    Public Sub LimpiarPanelMedidasPromo(soloPanel As Boolean)
        Dim panelMedidas As ListBox = paneles(Panel.CuboMedidas)
        If Not soloPanel Then promosEnPanel.Clear()
        For Each nombre As String In panelMedidas.Items.Cast(Of String).ToList()
            If fijas.Contains(nombre) Then Continue For
            If soloPanel AndAlso promos.Contains(nombre) Then
                Mover(nombre, lstMedidas)
            Else
                panelMedidas.Items.Remove(nombre)
                If Not soloPanel Then promosEnPanel.Add(nombre)
            End If
        Next
        If Not soloPanel Then
            For Each nombre As String In promos
                lstMedidas.Items.Remove(nombre)
            Next
            promos.Clear()
        End If
    End Sub

    Public Sub ColapsarCubo()
        Plegar(lstDimensiones, True)
        Plegar(lstMedidas, True)
    End Sub

    Public Sub Colapsar_Medidas()
        Plegar(lstMedidas, True)
    End Sub

    Public Sub Expandir_Medidas()
        Plegar(lstMedidas, False)
    End Sub

#End Region

#Region "Moving"

    Private Function Listas() As ListBox()
        Return {lstDimensiones, lstMedidas, paneles(0), paneles(1), paneles(2), paneles(3)}
    End Function

    Private Function Buscar(nombre As String) As ListBox
        Return Listas().FirstOrDefault(Function(l) l.Items.Contains(nombre))
    End Function

    Private Sub Registrar(nombre As String)
        If Not orden.ContainsKey(nombre) Then orden(nombre) = orden.Count
    End Sub

    Private Function Disponible(nombre As String) As ListBox
        Return If(medidas.Contains(nombre), lstMedidas, lstDimensiones)
    End Function

    Private Function EsDeMedidas(lst As ListBox) As Boolean
        Return lst Is lstMedidas OrElse lst Is paneles(Panel.CuboMedidas)
    End Function

    ''' <summary>
    ''' Moves nombre to destino at posicion; -1 puts it at the end of a panel, or at its place of
    ''' origin in an available list.
    ''' </summary>
    Private Sub Mover(nombre As String, destino As ListBox, Optional posicion As Integer = -1)
        Dim origen As ListBox = Buscar(nombre)
        If origen Is destino AndAlso posicion < 0 Then Exit Sub
        If origen IsNot Nothing Then
            Dim anterior As Integer = origen.Items.IndexOf(nombre)
            origen.Items.RemoveAt(anterior)
            If origen Is destino AndAlso anterior < posicion Then posicion -= 1
        End If
        If posicion < 0 AndAlso (destino Is lstMedidas OrElse destino Is lstDimensiones) Then
            posicion = destino.Items.Cast(Of String).Count(Function(n) orden(n) < orden(nombre))
        End If
        If posicion < 0 OrElse posicion > destino.Items.Count Then posicion = destino.Items.Count
        destino.Items.Insert(posicion, nombre)
    End Sub

    Private Sub Lista_DoubleClick(sender As Object, e As EventArgs)
        Dim lst As ListBox = DirectCast(sender, ListBox)
        If lst.SelectedItem Is Nothing Then Exit Sub
        Dim nombre As String = lst.SelectedItem.ToString
        If lst Is lstDimensiones Then
            Mover(nombre, paneles(Panel.CuboVertical))
        ElseIf lst Is lstMedidas Then
            Mover(nombre, paneles(Panel.CuboMedidas))
        Else
            Mover(nombre, Disponible(nombre))
        End If
    End Sub

    Private Sub Lista_MouseDown(sender As Object, e As MouseEventArgs)
        dragLista = If(e.Button = MouseButtons.Left, DirectCast(sender, ListBox), Nothing)
        dragInicio = e.Location
    End Sub

    Private Sub Lista_MouseMove(sender As Object, e As MouseEventArgs)
        If dragLista IsNot sender OrElse e.Button <> MouseButtons.Left Then Exit Sub
        If Math.Abs(e.X - dragInicio.X) < SystemInformation.DragSize.Width AndAlso
           Math.Abs(e.Y - dragInicio.Y) < SystemInformation.DragSize.Height Then Exit Sub
        Dim indice As Integer = dragLista.IndexFromPoint(dragInicio)
        dragLista = Nothing
        If indice >= 0 Then DirectCast(sender, ListBox).DoDragDrop(DirectCast(sender, ListBox).Items(indice).ToString, DragDropEffects.Move)
    End Sub

    Private Sub Lista_DragOver(sender As Object, e As DragEventArgs)
        Dim nombre As String = TryCast(e.Data.GetData(GetType(String)), String)
        Dim admite As Boolean = nombre IsNot Nothing AndAlso Buscar(nombre) IsNot Nothing AndAlso
                                EsDeMedidas(DirectCast(sender, ListBox)) = medidas.Contains(nombre)
        e.Effect = If(admite, DragDropEffects.Move, DragDropEffects.None)
    End Sub

    Private Sub Lista_DragDrop(sender As Object, e As DragEventArgs)
        Dim lst As ListBox = DirectCast(sender, ListBox)
        Dim nombre As String = TryCast(e.Data.GetData(GetType(String)), String)
        If nombre Is Nothing OrElse EsDeMedidas(lst) <> medidas.Contains(nombre) Then Exit Sub
        Dim posicion As Integer = lst.IndexFromPoint(lst.PointToClient(New Point(e.X, e.Y)))
        ' Dropped on an available list, an item goes back to its place there.
        If lst Is lstMedidas OrElse lst Is lstDimensiones Then posicion = -1
        Mover(nombre, lst, posicion)
    End Sub

#End Region

#Region "Collapsing the available lists"

    Private Sub Plegar(lst As ListBox, plegado As Boolean)
        Dim lbl As Label = If(lst Is lstMedidas, lblMedidas, lblDimensiones)
        lst.Visible = Not plegado
        tblDisponibles.RowStyles(tblDisponibles.GetRow(lst)) = If(plegado, New RowStyle(SizeType.Absolute, 0), New RowStyle(SizeType.Percent, 50))
        lbl.Text = If(plegado, "+ ", "- ") & If(lst Is lstMedidas, "Measures", "Dimensions")
    End Sub

    Private Sub Cabecera_Click(sender As Object, e As EventArgs)
        Dim lst As ListBox = If(sender Is lblMedidas, lstMedidas, lstDimensiones)
        Plegar(lst, lst.Visible)
    End Sub

#End Region

End Class
