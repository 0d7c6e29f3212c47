' Drives the product filter cascade of the selection form: a chain of list boxes, ordered by the
' comma-separated lstList, where each list is filled from the product table with only the values
' that the selections above it allow. A header click either fills its list for the first time or
' unselects it and refills the lists after it. A mouse-up on a list refills the following lists
' and then unselects everything below it. The shared flag cargando is raised while a list is
' unselected by code, and the mouse-up handlers do nothing while it is set. The headers from doors
' on share one screen slot, so opening one collapses the rest. ComprobarSelectores and
' ComprobarFechas copy the selections and the month range into VarProducto and VarConsultas for
' the report queries.
Imports AnalyzingPromotions.Declaraciones
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Alerter
Imports DevExpress.XtraEditors
Imports DevExpress.XtraPivotGrid
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraPrinting.Native
Imports System.Math


Partial Public Class frmSeleccion
    Inherits DevExpress.XtraEditors.XtraForm

#Region "Filtros"

    ''' <summary>
    ''' Clears the selection of every row one index at a time and leaves the items in place; unlike
    ''' DeseleccionarCombo it does not raise cargando.
    ''' </summary>
    Private Sub DesmarcarLista(lst As ListBoxControl)
        For i As Integer = 0 To lst.ItemCount - 1
            lst.SetSelected(i, False)
        Next
    End Sub

    ''' <summary>
    ''' Unselects all rows with cargando raised, so the MouseUp handlers, which check the flag,
    ''' ignore the change; the flag is then set to False rather than restored to its earlier value.
    ''' </summary>
    Private Sub DeseleccionarCombo(Combo As ListBoxControl)
        cargando = True
        Combo.UnSelectAll()
        cargando = False
    End Sub

    ''' <summary>
    ''' Empties the items of the lists that follow senderName in lstList order, or of senderName and
    ''' the lists after it when beginInIt is True; selections are not touched separately, since the
    ''' rows themselves go.
    ''' </summary>
    Private Sub VaciarListas(senderName As String, Optional beginInIt As Boolean = False)
        Try
            Dim aLst As String() = Split(lstList, ",")
            Dim startFill As Boolean = False
            Dim start As String = ""
            ' Finds where clearing starts; for the last name aLst(i + 1) is out of range, the
            ' empty Catch ends the call, and nothing is cleared; if senderName is not in lstList,
            ' start stays empty and only an empty entry of lstList could match it.
            For i As Integer = 0 To UBound(aLst)
                If senderName = aLst(i) Then
                    If beginInIt Then
                        start = aLst(i)
                        Exit For
                    Else
                        start = aLst(i + 1)
                        Exit For
                    End If
                End If
            Next
            ' Once start is met startFill stays True, so every later name is cleared as well; for
            ' "A,B,C,D" with senderName B, C and D are emptied.
            For Each lst In aLst
                If lst = start Then startFill = True
                If startFill Then
                    ' Only controls placed directly on Dev_TabProducto are searched, and the type
                    ' test compares the exact type name, so a control of a derived list type would
                    ' not match.
                    For Each ctrl As Object In Dev_TabProducto.Controls
                        If ctrl.GetType().ToString() = "DevExpress.XtraEditors.ListBoxControl" Then
                            If ctrl.name = lst Then
                                ctrl.items.clear()
                            End If
                        End If
                    Next
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Collapses the headers from doors to versions into a column of 100×20 strips at x 711, 21
    ''' pixels apart from y 4, so grpCC, the fifth, sits at 4 + 4×21 = 88; a header click then
    ''' enlarges only its own group over this column.
    ''' </summary>
    Private Sub SituarListas()
        With grpPuertas
            .Location = New Point(711, 4)
            .Size = New Size(100, 20)
        End With
        With grpTraccion
            .Location = New Point(711, 25)
            .Size = New Size(100, 20)
        End With
        With grpModelYear
            .Location = New Point(711, 46)
            .Size = New Size(100, 20)
        End With
        With grpCo2
            .Location = New Point(711, 67)
            .Size = New Size(100, 20)
        End With
        With grpCC
            .Location = New Point(711, 88)
            .Size = New Size(100, 20)
        End With
        With grpCV
            .Location = New Point(711, 109)
            .Size = New Size(100, 20)
        End With
        With grpCambio
            .Location = New Point(711, 130)
            .Size = New Size(100, 20)
        End With
        With grpPlazas
            .Location = New Point(711, 151)
            .Size = New Size(100, 20)
        End With
        With grpVelocidades
            .Location = New Point(711, 172)
            .Size = New Size(100, 20)
        End With
        With grpAcabados
            .Location = New Point(711, 193)
            .Size = New Size(100, 20)
        End With
        With grpVersiones
            .Location = New Point(711, 214)
            .Size = New Size(100, 20)
        End With
    End Sub

    '***************POR PAIS***********
    Private Sub DesmarcarListasDesdePais(incluida As Boolean)
        ' incluida True also unselects the country list itself, which is the case after it was
        ' filled for the first time; the remaining calls cover every list below it.
        If incluida Then DesmarcarLista(Dev_LstPais)
        DesmarcarLista(Dev_LstSegmento)
        DesmarcarLista(Dev_LstMarca)
        DesmarcarLista(Dev_LstModelo)
        DesmarcarLista(Dev_LstBodyType)
        DesmarcarLista(Dev_LstFuel)
        DesmarcarLista(Dev_LstPuertas)
        DesmarcarLista(Dev_LstTraccion)
        DesmarcarLista(Dev_LstModelYear)
        DesmarcarLista(Dev_LstCo2)
        DesmarcarLista(Dev_LstCC)
        DesmarcarLista(Dev_LstCV)
        DesmarcarLista(Dev_LstCambio)
        DesmarcarLista(Dev_LstPlazas)
        DesmarcarLista(Dev_LstVelocidades)
        DesmarcarLista(Dev_LstAcabados)
        DesmarcarLista(Dev_LstVersion)
    End Sub

    ''' <summary>
    ''' Ignored while cargando is set; otherwise unselects the brand list and every list below it,
    ''' without refilling any list.
    ''' </summary>
    Private Sub Dev_LstPais_MouseUp(sender As Object, e As MouseEventArgs) Handles Dev_LstPais.MouseUp
        If Not cargando Then
            DesmarcarListasDesdeMarca(True)
        End If
    End Sub

    ''' <summary>
    ''' With items present, the list is unselected first and only then are the following lists
    ''' refilled, so they are rebuilt from all the user's markets (CodigosPais with nothing
    ''' selected); with no items the list itself is filled (firstFill True) and left unselected.
    ''' </summary>
    Private Sub GrpPais_Click(sender As Object, e As EventArgs) Handles GrpPais.Click
        If Dev_LstPais.Items.Count > 0 Then
            DeseleccionarCombo(Dev_LstPais)
            RellenarListasProducto("Dev_LstPais", sender, False)
            DesmarcarListasDesdePais(False)
        Else
            RellenarListasProducto("Dev_LstPais", sender, True)
            DesmarcarListasDesdePais(True)
        End If
    End Sub

    '***************POR SEGMENTO***********
    Private Sub DesmarcarListasDesdeSegmento(incluida As Boolean)
        ' incluida True includes the segment list itself; every list from brand down is always
        ' unselected.
        If incluida Then DesmarcarLista(Dev_LstSegmento)
        DesmarcarLista(Dev_LstMarca)
        DesmarcarLista(Dev_LstModelo)
        DesmarcarLista(Dev_LstBodyType)
        DesmarcarLista(Dev_LstFuel)
        DesmarcarLista(Dev_LstPuertas)
        DesmarcarLista(Dev_LstTraccion)
        DesmarcarLista(Dev_LstModelYear)
        DesmarcarLista(Dev_LstCo2)
        DesmarcarLista(Dev_LstCC)
        DesmarcarLista(Dev_LstCV)
        DesmarcarLista(Dev_LstCambio)
        DesmarcarLista(Dev_LstPlazas)
        DesmarcarLista(Dev_LstVelocidades)
        DesmarcarLista(Dev_LstAcabados)
        DesmarcarLista(Dev_LstVersion)
    End Sub

    ''' <summary>
    ''' Refills the lists after the segment list from its new selection, then empties the lists from
    ''' body type on, and the model list too unless is_selected_MSDSC is True; since this runs after
    ''' the refill, any of those lists the refill just filled comes back empty and waits for its
    ''' header click.
    ''' </summary>
    Private Sub Dev_LstSegmento_MouseUp(sender As Object, e As MouseEventArgs) Handles Dev_LstSegmento.MouseUp
        If Not cargando Then
            ' The position of sender's name in lstList decides where refilling starts.
            RellenarListasProducto(sender.name, sender, False)
            If Not is_selected_MSDSC Then
                Dev_LstModelo.Items.Clear()
            End If
            Dev_LstBodyType.Items.Clear()
            Dev_LstFuel.Items.Clear()
            Dev_LstPuertas.Items.Clear()
            Dev_LstTraccion.Items.Clear()
            Dev_LstModelYear.Items.Clear()
            Dev_LstCo2.Items.Clear()
            Dev_LstCC.Items.Clear()
            Dev_LstCV.Items.Clear()
            Dev_LstCambio.Items.Clear()
            Dev_LstPlazas.Items.Clear()
            Dev_LstVelocidades.Items.Clear()
            Dev_LstAcabados.Items.Clear()
            Dev_LstVersion.Items.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as the country header: unselecting before the refill keeps this list's old
    ''' selection out of the filters of the lists below.
    ''' </summary>
    Private Sub GrpSegmento_Click(sender As Object, e As EventArgs) Handles grpSegmento.Click
        If Dev_LstSegmento.Items.Count > 0 Then
            DeseleccionarCombo(Dev_LstSegmento)
            RellenarListasProducto("Dev_LstSegmento", sender, False)
            DesmarcarListasDesdeSegmento(False)
        Else
            RellenarListasProducto("Dev_LstSegmento", sender, True)
            DesmarcarListasDesdeSegmento(True)
        End If
    End Sub

    '***************POR MARCA***********
    Private Sub DesmarcarListasDesdeMarca(incluida As Boolean)
        ' incluida True includes the brand list; the model list and every list below it are always
        ' unselected.
        If incluida Then DesmarcarLista(Dev_LstMarca)
        DesmarcarLista(Dev_LstModelo)
        DesmarcarLista(Dev_LstBodyType)
        DesmarcarLista(Dev_LstFuel)
        DesmarcarLista(Dev_LstPuertas)
        DesmarcarLista(Dev_LstTraccion)
        DesmarcarLista(Dev_LstModelYear)
        DesmarcarLista(Dev_LstCo2)
        DesmarcarLista(Dev_LstCC)
        DesmarcarLista(Dev_LstCV)
        DesmarcarLista(Dev_LstCambio)
        DesmarcarLista(Dev_LstPlazas)
        DesmarcarLista(Dev_LstVelocidades)
        DesmarcarLista(Dev_LstAcabados)
        DesmarcarLista(Dev_LstVersion)
    End Sub

    ''' <summary>
    ''' Order matters: the refill has to read the new brand selection before the lists below are
    ''' unselected.
    ''' </summary>
    Private Sub Dev_LstMarca_MouseUp(sender As Object, e As MouseEventArgs) Handles Dev_LstMarca.MouseUp
        If Not cargando Then
            RellenarListasProducto(sender.name, sender, False)
            DesmarcarListasDesdeMarca(False)
        End If
    End Sub

    ''' <summary>
    ''' Filled list: unselect it, then refill the lists after it without a brand filter from it;
    ''' empty list: fill it for the first time.
    ''' </summary>
    Private Sub grpMarca_Click(sender As Object, e As EventArgs) Handles grpMarca.Click
        If Dev_LstMarca.Items.Count > 0 Then
            DeseleccionarCombo(Dev_LstMarca)
            RellenarListasProducto("Dev_LstMarca", sender, False)
            DesmarcarListasDesdeMarca(False)
        Else
            RellenarListasProducto("Dev_LstMarca", sender, True)
            DesmarcarListasDesdeMarca(True)
        End If
    End Sub

    '***************POR MODELO***********
    Private Sub DesmarcarListasDesdeModelo(incluida As Boolean)
        ' incluida True includes the model list; every list from body type down is always
        ' unselected.
        If incluida Then DesmarcarLista(Dev_LstModelo)
        DesmarcarLista(Dev_LstBodyType)
        DesmarcarLista(Dev_LstFuel)
        DesmarcarLista(Dev_LstPuertas)
        DesmarcarLista(Dev_LstTraccion)
        DesmarcarLista(Dev_LstModelYear)
        DesmarcarLista(Dev_LstCo2)
        DesmarcarLista(Dev_LstCC)
        DesmarcarLista(Dev_LstCV)
        DesmarcarLista(Dev_LstCambio)
        DesmarcarLista(Dev_LstPlazas)
        DesmarcarLista(Dev_LstVelocidades)
        DesmarcarLista(Dev_LstAcabados)
        DesmarcarLista(Dev_LstVersion)
    End Sub

    ''' <summary>
    ''' Refills the lists after the model list from the new selection, then unselects the lists
    ''' below it.
    ''' </summary>
    Private Sub Dev_LstModelo_MouseUp(sender As Object, e As MouseEventArgs) Handles Dev_LstModelo.MouseUp
        If Not cargando Then
            RellenarListasProducto(sender.name, sender, False)
            DesmarcarListasDesdeModelo(False)
        End If
    End Sub

    ''' <summary>
    ''' Same first-fill or unselect-and-refill choice, decided by whether the model list holds
    ''' items.
    ''' </summary>
    Private Sub grpModelo_Click(sender As Object, e As EventArgs) Handles grpModelo.Click
        If Dev_LstModelo.Items.Count > 0 Then
            DeseleccionarCombo(Dev_LstModelo)
            RellenarListasProducto("Dev_LstModelo", sender, False)
            DesmarcarListasDesdeModelo(False)
        Else
            RellenarListasProducto("Dev_LstModelo", sender, True)
            DesmarcarListasDesdeModelo(True)
        End If
    End Sub

    '***************POR BODYTYPE***********
    Private Sub DesmarcarListasDesdeBodytype(incluida As Boolean)
        ' incluida True includes the body type list; the fuel list and every list below it are
        ' always unselected.
        If incluida Then DesmarcarLista(Dev_LstBodyType)
        DesmarcarLista(Dev_LstFuel)
        DesmarcarLista(Dev_LstPuertas)
        DesmarcarLista(Dev_LstTraccion)
        DesmarcarLista(Dev_LstModelYear)
        DesmarcarLista(Dev_LstCo2)
        DesmarcarLista(Dev_LstCC)
        DesmarcarLista(Dev_LstCV)
        DesmarcarLista(Dev_LstCambio)
        DesmarcarLista(Dev_LstPlazas)
        DesmarcarLista(Dev_LstVelocidades)
        DesmarcarLista(Dev_LstAcabados)
        DesmarcarLista(Dev_LstVersion)
    End Sub

    ''' <summary>
    ''' Refills the lists after body type from its new selection, then unselects the lists below.
    ''' </summary>
    Private Sub Dev_LstBodytype_MouseUp(sender As Object, e As MouseEventArgs) Handles Dev_LstBodyType.MouseUp
        If Not cargando Then
            RellenarListasProducto(sender.name, sender, False)
            DesmarcarListasDesdeBodytype(False)
        End If
    End Sub

    ''' <summary>
    ''' The name passed differs in case from the control name; RellenarListasProducto and
    ''' ListaProducto match it case-insensitively.
    ''' </summary>
    Private Sub grpBodytype_Click(sender As Object, e As EventArgs) Handles grpBodytype.Click
        If Dev_LstBodyType.Items.Count > 0 Then
            DeseleccionarCombo(Dev_LstBodyType)
            RellenarListasProducto("Dev_LstBodytype", sender, False)
            DesmarcarListasDesdeBodytype(False)
        Else
            RellenarListasProducto("Dev_LstBodytype", sender, True)
            DesmarcarListasDesdeBodytype(True)
        End If
    End Sub

    '***************POR FUEL***********
    Private Sub DesmarcarListasDesdeFuel(incluida As Boolean)
        ' incluida True includes the fuel list; the doors list and every list below it are always
        ' unselected.
        If incluida Then DesmarcarLista(Dev_LstFuel)
        DesmarcarLista(Dev_LstPuertas)
        DesmarcarLista(Dev_LstTraccion)
        DesmarcarLista(Dev_LstModelYear)
        DesmarcarLista(Dev_LstCo2)
        DesmarcarLista(Dev_LstCC)
        DesmarcarLista(Dev_LstCV)
        DesmarcarLista(Dev_LstCambio)
        DesmarcarLista(Dev_LstPlazas)
        DesmarcarLista(Dev_LstVelocidades)
        DesmarcarLista(Dev_LstAcabados)
        DesmarcarLista(Dev_LstVersion)
    End Sub

    ''' <summary>
    ''' Refills the lists after fuel from its new selection, then unselects the lists below.
    ''' </summary>
    Private Sub Dev_LstFuel_MouseUp(sender As Object, e As MouseEventArgs) Handles Dev_LstFuel.MouseUp
        If Not cargando Then
            RellenarListasProducto(sender.name, sender, False)
            DesmarcarListasDesdeFuel(False)
        End If
    End Sub

    ''' <summary>
    ''' Same first-fill or unselect-and-refill choice, decided by whether the fuel list holds items.
    ''' </summary>
    Private Sub grpFuel_Click(sender As Object, e As EventArgs) Handles grpFuel.Click
        If Dev_LstFuel.Items.Count > 0 Then
            DeseleccionarCombo(Dev_LstFuel)
            RellenarListasProducto("Dev_LstFuel", sender, False)
            DesmarcarListasDesdeFuel(False)
        Else
            RellenarListasProducto("Dev_LstFuel", sender, True)
            DesmarcarListasDesdeFuel(True)
        End If
    End Sub

    '***************POR PUERTAS***********
    Private Sub DesmarcarListasDesdePuertas()
        ' No incluida parameter: the doors list keeps its own selection; only the lists from
        ' traction down are unselected.
        DesmarcarLista(Dev_LstTraccion)
        DesmarcarLista(Dev_LstModelYear)
        DesmarcarLista(Dev_LstCo2)
        DesmarcarLista(Dev_LstCC)
        DesmarcarLista(Dev_LstCV)
        DesmarcarLista(Dev_LstCambio)
        DesmarcarLista(Dev_LstPlazas)
        DesmarcarLista(Dev_LstVelocidades)
        DesmarcarLista(Dev_LstAcabados)
        DesmarcarLista(Dev_LstVersion)
    End Sub

    ''' <summary>
    ''' Refills the lists after doors from its new selection, then unselects the lists below.
    ''' </summary>
    Private Sub Dev_LstPuertas_MouseUp(sender As Object, e As MouseEventArgs) Handles Dev_LstPuertas.MouseUp
        If Not cargando Then
            RellenarListasProducto(sender.name, sender, False)
            DesmarcarListasDesdePuertas()
        End If
    End Sub

    Private Sub grpPuertas_Click(sender As Object, e As EventArgs) Handles grpPuertas.Click
        ' Width 128 marks an opened header: clicking it unselects the doors list and empties every
        ' list after it (VaciarListas starts at the next name), with the header's size left as it
        ' is; clicking a collapsed header collapses all of them and opens this one at 683,4 in
        ' 128×265.
        If grpPuertas.Size.Width = 128 Then
            DeseleccionarCombo(Dev_LstPuertas)
            VaciarListas("Dev_LstPuertas")
        Else
            SituarListas()
            With grpPuertas
                .Location = New Point(683, 4)
                .Size = New Size(128, 265)
            End With
            ' A list that already holds items keeps them and its selection: the handler returns
            ' before any fill or unselecting below.
            If Dev_LstPuertas.Items.Count > 0 Then Exit Sub
            RellenarListasProducto("Dev_LstPuertas", sender, True)
            ' Makes sure row 0 is not left selected after the first fill.
            Dev_LstPuertas.SetSelected(0, False)
        End If
        ' Reached on both branches except the early exit above.
        DesmarcarListasDesdePuertas()
    End Sub

    '***************POR TRACCION***********
    Private Sub DesmarcarListasDesdeTraccion()
        ' Unselects the lists from model year down; the traction list keeps its selection.
        DesmarcarLista(Dev_LstModelYear)
        DesmarcarLista(Dev_LstCo2)
        DesmarcarLista(Dev_LstCC)
        DesmarcarLista(Dev_LstCV)
        DesmarcarLista(Dev_LstCambio)
        DesmarcarLista(Dev_LstPlazas)
        DesmarcarLista(Dev_LstVelocidades)
        DesmarcarLista(Dev_LstAcabados)
        DesmarcarLista(Dev_LstVersion)
    End Sub

    ''' <summary>
    ''' Refills the lists after traction from its new selection, then unselects the lists below.
    ''' </summary>
    Private Sub Dev_LstTraccion_MouseUp(sender As Object, e As MouseEventArgs) Handles Dev_LstTraccion.MouseUp
        If Not cargando Then
            RellenarListasProducto(sender.name, sender, False)
            DesmarcarListasDesdeTraccion()
        End If
    End Sub

    ''' <summary>
    ''' Same open/collapse toggle as the doors header: an opened header unselects traction and
    ''' empties the following lists; a collapsed one opens and, if still empty, gets its first fill.
    ''' </summary>
    Private Sub grpTraccion_Click(sender As Object, e As EventArgs) Handles grpTraccion.Click
        If grpTraccion.Size.Width = 128 Then
            DeseleccionarCombo(Dev_LstTraccion)
            VaciarListas("Dev_LstTraccion")
        Else
            SituarListas()
            With grpTraccion
                .Location = New Point(683, 4)
                .Size = New Size(128, 265)
            End With
            If Dev_LstTraccion.Items.Count > 0 Then Exit Sub
            RellenarListasProducto("Dev_LstTraccion", sender, True)
            Dev_LstTraccion.SetSelected(0, False)
        End If
        DesmarcarListasDesdeTraccion()
    End Sub

    '***************POR MODEL YEAR***********
    Private Sub DesmarcarListasDesdeModelYear()
        ' Unselects the lists from CO2 down; the model year list keeps its selection.
        DesmarcarLista(Dev_LstCo2)
        DesmarcarLista(Dev_LstCC)
        DesmarcarLista(Dev_LstCV)
        DesmarcarLista(Dev_LstCambio)
        DesmarcarLista(Dev_LstPlazas)
        DesmarcarLista(Dev_LstVelocidades)
        DesmarcarLista(Dev_LstAcabados)
        DesmarcarLista(Dev_LstVersion)
    End Sub

    ''' <summary>
    ''' Refills the lists after model year from its new selection, then unselects the lists below.
    ''' </summary>
    Private Sub Dev_LstModelYear_MouseUp(sender As Object, e As MouseEventArgs) Handles Dev_LstModelYear.MouseUp
        If Not cargando Then
            RellenarListasProducto(sender.name, sender, False)
            DesmarcarListasDesdeModelYear()
        End If
    End Sub

    ''' <summary>
    ''' Same open/collapse toggle as the doors header, applied to the model year list.
    ''' </summary>
    Private Sub grpModelYear_Click(sender As Object, e As EventArgs) Handles grpModelYear.Click
        If grpModelYear.Size.Width = 128 Then
            DeseleccionarCombo(Dev_LstModelYear)
            VaciarListas("Dev_LstModelYear")
        Else
            SituarListas()
            With grpModelYear
                .Location = New Point(683, 4)
                .Size = New Size(128, 265)
            End With
            ' An already filled list returns here, keeping its items and selection.
            If Dev_LstModelYear.Items.Count > 0 Then Exit Sub
            RellenarListasProducto("Dev_LstModelYear", sender, True)
            Dev_LstModelYear.SetSelected(0, False)
        End If
        DesmarcarListasDesdeModelYear()
    End Sub

    '***************POR CO2***********
    Private Sub DesmarcarListasDesdeCo2()
        ' Unselects the lists from CC down; the CO2 list keeps its selection.
        DesmarcarLista(Dev_LstCC)
        DesmarcarLista(Dev_LstCV)
        DesmarcarLista(Dev_LstCambio)
        DesmarcarLista(Dev_LstPlazas)
        DesmarcarLista(Dev_LstVelocidades)
        DesmarcarLista(Dev_LstAcabados)
        DesmarcarLista(Dev_LstVersion)
    End Sub

    ''' <summary>
    ''' Refills the lists after CO2 from its new selection, then unselects the lists below.
    ''' </summary>
    Private Sub Dev_LstCo2_MouseUp(sender As Object, e As MouseEventArgs) Handles Dev_LstCo2.MouseUp
        If Not cargando Then
            RellenarListasProducto(sender.name, sender, False)
            DesmarcarListasDesdeCo2()
        End If
    End Sub

    ''' <summary>
    ''' Same open/collapse toggle as the doors header, applied to the CO2 list.
    ''' </summary>
    Private Sub grpCo2_Click(sender As Object, e As EventArgs) Handles grpCo2.Click
        If grpCo2.Size.Width = 128 Then
            DeseleccionarCombo(Dev_LstCo2)
            VaciarListas("Dev_LstCo2")
        Else
            SituarListas()
            With grpCo2
                .Location = New Point(683, 4)
                .Size = New Size(128, 265)
            End With
            If Dev_LstCo2.Items.Count > 0 Then Exit Sub
            RellenarListasProducto("Dev_LstCo2", sender, True)
            Dev_LstCo2.SetSelected(0, False)
        End If
        DesmarcarListasDesdeCo2()
    End Sub

    '***************POR CC***********
    Private Sub DesmarcarListasDesdeCC()
        ' Unselects the lists from CV down; the CC list keeps its selection.
        DesmarcarLista(Dev_LstCV)
        DesmarcarLista(Dev_LstCambio)
        DesmarcarLista(Dev_LstPlazas)
        DesmarcarLista(Dev_LstVelocidades)
        DesmarcarLista(Dev_LstAcabados)
        DesmarcarLista(Dev_LstVersion)
    End Sub

    ''' <summary>
    ''' Refills the lists after CC from its new selection, then unselects the lists below.
    ''' </summary>
    Private Sub Dev_LstCC_MouseUp(sender As Object, e As MouseEventArgs) Handles Dev_LstCC.MouseUp
        If Not cargando Then
            RellenarListasProducto(sender.name, sender, False)
            DesmarcarListasDesdeCC()
        End If
    End Sub

    ''' <summary>
    ''' Same open/collapse toggle as the doors header, applied to the CC list.
    ''' </summary>
    Private Sub grpCC_Click(sender As Object, e As EventArgs) Handles grpCC.Click
        If grpCC.Size.Width = 128 Then
            DeseleccionarCombo(Dev_LstCC)
            VaciarListas("Dev_LstCC")
        Else
            SituarListas()
            With grpCC
                .Location = New Point(683, 4)
                .Size = New Size(128, 265)
            End With
            If Dev_LstCC.Items.Count > 0 Then Exit Sub
            RellenarListasProducto("Dev_LstCC", sender, True)
            Dev_LstCC.SetSelected(0, False)
        End If
        DesmarcarListasDesdeCC()
    End Sub

    '***************POR CV***********
    Private Sub DesmarcarListasDesdeCV()
        ' Unselects the lists from gearbox down; the CV list keeps its selection.
        DesmarcarLista(Dev_LstCambio)
        DesmarcarLista(Dev_LstPlazas)
        DesmarcarLista(Dev_LstVelocidades)
        DesmarcarLista(Dev_LstAcabados)
        DesmarcarLista(Dev_LstVersion)
    End Sub

    ''' <summary>
    ''' Refills the lists after CV from its new selection, then unselects the lists below.
    ''' </summary>
    Private Sub Dev_LstCV_MouseUp(sender As Object, e As MouseEventArgs) Handles Dev_LstCV.MouseUp
        If Not cargando Then
            RellenarListasProducto(sender.name, sender, False)
            DesmarcarListasDesdeCV()
        End If
    End Sub

    ''' <summary>
    ''' Same open/collapse toggle as the doors header, applied to the CV list.
    ''' </summary>
    Private Sub grpCV_Click(sender As Object, e As EventArgs) Handles grpCV.Click
        If grpCV.Size.Width = 128 Then
            DeseleccionarCombo(Dev_LstCV)
            VaciarListas("Dev_LstCV")
        Else
            SituarListas()
            With grpCV
                .Location = New Point(683, 4)
                .Size = New Size(128, 265)
            End With
            If Dev_LstCV.Items.Count > 0 Then Exit Sub
            RellenarListasProducto("Dev_LstCV", sender, True)
            Dev_LstCV.SetSelected(0, False)
        End If
        DesmarcarListasDesdeCV()
    End Sub

    '***************POR ...CAMBIO***********
    Private Sub DesmarcarListasDesdeCambio()
        ' Unselects the lists from seats down; the gearbox list keeps its selection.
        DesmarcarLista(Dev_LstPlazas)
        DesmarcarLista(Dev_LstVelocidades)
        DesmarcarLista(Dev_LstAcabados)
        DesmarcarLista(Dev_LstVersion)
    End Sub

    ''' <summary>
    ''' Refills the lists after gearbox from its new selection, then unselects the lists below.
    ''' </summary>
    Private Sub Dev_LstCambio_MouseUp(sender As Object, e As MouseEventArgs) Handles Dev_LstCambio.MouseUp
        If Not cargando Then
            RellenarListasProducto(sender.name, sender, False)
            DesmarcarListasDesdeCambio()
        End If
    End Sub

    ''' <summary>
    ''' Same open/collapse toggle as the doors header, applied to the gearbox list.
    ''' </summary>
    Private Sub grpCambio_Click(sender As Object, e As EventArgs) Handles grpCambio.Click
        If grpCambio.Size.Width = 128 Then
            DeseleccionarCombo(Dev_LstCambio)
            VaciarListas("Dev_LstCambio")
        Else
            SituarListas()
            With grpCambio
                .Location = New Point(683, 4)
                .Size = New Size(128, 265)
            End With
            If Dev_LstCambio.Items.Count > 0 Then Exit Sub
            RellenarListasProducto("Dev_LstCambio", sender, True)
            Dev_LstCambio.SetSelected(0, False)
        End If
        DesmarcarListasDesdeCambio()
    End Sub

    '***************POR PLAZAS***********
    Private Sub DesmarcarListasDesdePlazas()
        ' Unselects the speeds, trims and versions lists; the seats list keeps its selection.
        DesmarcarLista(Dev_LstVelocidades)
        DesmarcarLista(Dev_LstAcabados)
        DesmarcarLista(Dev_LstVersion)
    End Sub

    ''' <summary>
    ''' Refills the lists after seats from its new selection, then unselects the lists below.
    ''' </summary>
    Private Sub Dev_LstPlazas_MouseUp(sender As Object, e As MouseEventArgs) Handles Dev_LstPlazas.MouseUp
        If Not cargando Then
            RellenarListasProducto(sender.name, sender, False)
            DesmarcarListasDesdePlazas()
        End If
    End Sub

    ''' <summary>
    ''' Same open/collapse toggle as the doors header, applied to the seats list.
    ''' </summary>
    Private Sub grpPlazas_Click(sender As Object, e As EventArgs) Handles grpPlazas.Click
        If grpPlazas.Size.Width = 128 Then
            DeseleccionarCombo(Dev_LstPlazas)
            VaciarListas("Dev_LstPlazas")
        Else
            SituarListas()
            With grpPlazas
                .Location = New Point(683, 4)
                .Size = New Size(128, 265)
            End With
            If Dev_LstPlazas.Items.Count > 0 Then Exit Sub
            RellenarListasProducto("Dev_LstPlazas", sender, True)
            Dev_LstPlazas.SetSelected(0, False)
        End If
        DesmarcarListasDesdePlazas()
    End Sub

    '***************POR VELOCIDADES***********
    Private Sub DesmarcarListasDesdeVelocidades()
        ' Unselects the trims and versions lists; the speeds list keeps its selection.
        DesmarcarLista(Dev_LstAcabados)
        DesmarcarLista(Dev_LstVersion)
    End Sub

    ''' <summary>
    ''' Refills the lists after speeds from its new selection, then unselects trims and versions.
    ''' </summary>
    Private Sub Dev_LstVelocidades_MouseUp(sender As Object, e As MouseEventArgs) Handles Dev_LstVelocidades.MouseUp
        If Not cargando Then
            RellenarListasProducto(sender.name, sender, False)
            DesmarcarListasDesdeVelocidades()
        End If
    End Sub

#End Region

#Region "Cascada de producto"

    ''' <summary>
    ''' The product list that a name of lstList names, found without regard to case (so
    ''' "Dev_LstBodytype" finds Dev_LstBodyType), with the product-table column it lists in
    ''' columna. Nothing for a name outside the cascade.
    ''' </summary>
    Private Function ListaProducto(nombre As String, Optional ByRef columna As String = "") As ListBoxControl
        ' The match is on the trimmed, lower-cased name, so lstList entries may carry spaces or
        ' any mix of case.
        Select Case LCase(Trim(nombre))
            Case "dev_lstpais" : columna = "pais" : Return Dev_LstPais
            ' The segment column comes from UserInfo.segmentoColumn, so it can differ per user,
            ' unlike the fixed column names of the other lists.
            Case "dev_lstsegmento" : columna = UserInfo.segmentoColumn : Return Dev_LstSegmento
            Case "dev_lstmarca" : columna = "marca" : Return Dev_LstMarca
            Case "dev_lstmodelo" : columna = "modelo" : Return Dev_LstModelo
            Case "dev_lstbodytype" : columna = "bodytype" : Return Dev_LstBodyType
            Case "dev_lstfuel" : columna = "fuel" : Return Dev_LstFuel
            Case "dev_lstpuertas" : columna = "nptas" : Return Dev_LstPuertas
            Case "dev_lsttraccion" : columna = "traccion" : Return Dev_LstTraccion
            Case "dev_lstmodelyear" : columna = "modelyear" : Return Dev_LstModelYear
            Case "dev_lstco2" : columna = "co2" : Return Dev_LstCo2
            Case "dev_lstcc" : columna = "cc" : Return Dev_LstCC
            Case "dev_lstcv" : columna = "cv" : Return Dev_LstCV
            Case "dev_lstcambio" : columna = "cambio" : Return Dev_LstCambio
            Case "dev_lstplazas" : columna = "plazas" : Return Dev_LstPlazas
            Case "dev_lstvelocidades" : columna = "num_velocidades" : Return Dev_LstVelocidades
            Case "dev_lstacabados" : columna = "acabados" : Return Dev_LstAcabados
            Case "dev_lstversion" : columna = "version" : Return Dev_LstVersion
        End Select
        ' For any other name, such as the promotions list, columna is left unchanged; every caller
        ' here checks for Nothing and skips that entry.
        Return Nothing
    End Function

    ''' <summary>
    ''' Each selected item is taken as text, in the list's selection order; nothing selected gives
    ''' an empty list, which callers treat as no restriction.
    ''' </summary>
    Private Function ValoresSeleccionados(lst As ListBoxControl) As List(Of String)
        Dim valores As New List(Of String)
        For Each item As Object In lst.SelectedItems
            valores.Add(item.ToString)
        Next
        Return valores
    End Function

    ''' <summary>"Show all": the lists (and the report) also take the versions that are not
    ''' monitored in their country (monitorizada_XX = 0).</summary>
    Private Function MostrarTodasMarcado() As Boolean
        Dim marcado As Boolean = False
        ' EditValue Nothing or text that does not parse as a Boolean both leave marcado False.
        If BarChkMostrarTodas.EditValue IsNot Nothing Then Boolean.TryParse(BarChkMostrarTodas.EditValue.ToString, marcado)
        Return marcado
    End Function

    ''' <summary>The user's markets (usrMercados); with pounds only GB, as cargarPaises lists them.</summary>
    Private Function PaisesUsuario(enLibras As Boolean) As List(Of String)
        ' Single quotes in IdUser are doubled so the id stays inside its SQL literal.
        Dim strSQL As String = "SELECT Mercados FROM dbo.usrMercados WHERE IdUser='" & Replace(UserInfo.IdUser, "'", "''") & "'"
        ' With pounds, the result is GB alone, or empty if GB is not among the user's markets.
        If enLibras Then strSQL &= " AND Mercados='GB'"
        Dim ds As DataSet = WebDs.MyReader(strSQL & " ORDER BY 1", True, "SERVICE_KEY_PLACEHOLDER", "Table")
        ' Each market value is trimmed, so padding from the database does not reach the IN lists
        ' built from it.
        Return ds.Tables("Table").Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString.Trim).ToList
    End Function

    ''' <summary>The codes of the selected countries (items are codes or, after a saved query is
    ''' loaded, names); with none selected, all the user's markets.</summary>
    Private Function CodigosPais() As List(Of String)
        ' GetCodigoPais turns each selected item into a code, whether the list shows codes or
        ' names.
        Dim codigos As List(Of String) = ValoresSeleccionados(Dev_LstPais).Select(Function(p) GetCodigoPais(p)).ToList
        ' An empty selection falls back to the user's markets, so the result is empty only if the
        ' user has none.
        If codigos.Count = 0 Then codigos = PaisesUsuario(chkPounds.Checked)
        Return codigos
    End Function

    ''' <summary>
    ''' The conditions on the product table for the list at position posicion of lstList: the
    ''' selected countries (else the user's markets), monitored versions unless "show all", the
    ''' user's segments and brands, and the selections of every list above it.
    ''' </summary>
    Private Function FiltroProducto(posicion As Integer) As String
        Dim aLst As String() = Split(lstList, ",")
        Dim condiciones As New List(Of String)
        ' Position 0 of lstList has no list above it, so it takes all the user's markets; later
        ' positions take the selected countries through CodigosPais.
        Dim paises As List(Of String) = If(posicion > 0, CodigosPais(), PaisesUsuario(chkPounds.Checked))
        ' With no countries at all, neither the pais condition nor the monitored filter is added.
        If paises.Count > 0 Then
            condiciones.Add("pais IN (" & ListaSql(paises) & ")")
            If Not MostrarTodasMarcado() Then
                ' Only codes made only of word characters are put into a monitorizada_XX column
                ' name; ES and GB give (pais='ES' AND monitorizada_ES=1) OR (pais='GB' AND
                ' monitorizada_GB=1), and if no code qualifies no monitored condition is added.
                Dim monitorizadas = paises.Where(Function(p) System.Text.RegularExpressions.Regex.IsMatch(p, "^\w+$")).Select(Function(p) String.Format("(pais='{0}' AND monitorizada_{0}=1)", p))
                If monitorizadas.Any Then condiciones.Add("(" & String.Join(" OR ", monitorizadas) & ")")
            End If
        End If
        ' Users without channel access are limited to the segments listed for them in
        ' usrSegmentos, matched on their own segment column.
        If Not UserInfo.accessCanales Then
            condiciones.Add(String.Format("{0} IN (SELECT SEGMENTO FROM dbo.usrSegmentos WHERE IdUser='{1}')", UserInfo.segmentoColumn, Replace(UserInfo.IdUser, "'", "''")))
        End If
        ' marcasAccess is placed between the parentheses as it is, so it has to be a finished SQL
        ' value list.
        If UserInfo.marcasAccess <> "" Then condiciones.Add("marca IN (" & UserInfo.marcasAccess & ")")
        ' The loop starts at 1: the entry at position 0 adds no IN condition of its own here, and
        ' lists with nothing selected add nothing.
        For i As Integer = 1 To posicion - 1
            Dim columna As String = ""
            Dim lst As ListBoxControl = ListaProducto(aLst(i), columna)
            If lst Is Nothing Then Continue For
            Dim valores As List(Of String) = ValoresSeleccionados(lst)
            If valores.Count > 0 Then condiciones.Add(columna & " IN (" & ListaSql(valores) & ")")
        Next
        ' An empty string when no condition applies; LlenarListaProducto then adds no AND.
        Return String.Join(" AND ", condiciones)
    End Function

    ''' <summary>Fills the list at position posicion of lstList with the distinct values that
    ''' FiltroProducto allows, nothing selected.</summary>
    Private Sub LlenarListaProducto(posicion As Integer)
        Dim columna As String = ""
        ' posicion has to be a valid index of lstList; the caller gets it from the same list.
        Dim lst As ListBoxControl = ListaProducto(Split(lstList, ",")(posicion), columna)
        If lst Is Nothing Then Exit Sub
        ' For columna "cc" this reads SELECT DISTINCT cc FROM the user's product table WHERE cc IS
        ' NOT NULL, then the filter and ORDER BY 1.
        Dim strSQL As String = String.Format("SELECT DISTINCT {0} FROM {1} WHERE {0} IS NOT NULL", columna, UserInfo.tablaProducto)
        Dim filtro As String = FiltroProducto(posicion)
        If filtro <> "" Then strSQL &= " AND " & filtro
        Dim ds As DataSet = WebDs.MyReader(strSQL & " ORDER BY 1", True, "SERVICE_KEY_PLACEHOLDER", "Table")
        ' The query runs before BeginUpdate, so a failing query leaves the list as it was; items
        ' are added as strings, which is what ValoresSeleccionados reads back.
        lst.BeginUpdate()
        lst.Items.Clear()
        For Each r As DataRow In ds.Tables("Table").Rows
            lst.Items.Add(r(0).ToString)
        Next
        lst.EndUpdate()
    End Sub

    ''' <summary>
    ''' Fills the product lists from UserInfo.tablaProducto. firstFill True fills listName itself
    ''' from the selections of the lists above it (lstList order). firstFill False means that the
    ''' selection of listName changed: the next list is refilled, and so is every later list that
    ''' already holds items, so that none keeps values the new selection excludes; later empty
    ''' lists wait until their header is clicked.
    ''' </summary>
    Friend Sub RellenarListasProducto(listName As String, sender As Object, firstFill As Boolean)
        Dim aLst As String() = Split(lstList, ",")
        ' Case-insensitive, trimmed match, so "Dev_LstBodytype" finds its entry; a name not in
        ' lstList makes the whole call do nothing.
        Dim posicion As Integer = Array.FindIndex(aLst, Function(n) String.Equals(Trim(n), Trim(listName), StringComparison.OrdinalIgnoreCase))
        If posicion < 0 Then Exit Sub
        ' Refreshes the shared mostrarTodas field from the check box before any list is filled.
        mostrarTodas = MostrarTodasMarcado()
        Try
            Cursor.Current = Cursors.WaitCursor
            If firstFill Then
                LlenarListaProducto(posicion)
            Else
                ' A change at position 2 always refills position 3, and 4 onward only if they
                ' already hold items; each fill empties its list, so lists refilled later in the
                ' loop see no selection from those above.
                For i As Integer = posicion + 1 To UBound(aLst)
                    Dim lst As ListBoxControl = ListaProducto(aLst(i))
                    If lst IsNot Nothing AndAlso (i = posicion + 1 OrElse lst.Items.Count > 0) Then LlenarListaProducto(i)
                Next
            End If
        Catch ex As Exception
            ' Any failure, such as a query error, shows a message; lists already refilled earlier
            ' in the loop stay refilled.
            MsgBox("Error filling the lists: " & ex.Message, MsgBoxStyle.Critical, "360 Analyzer Tool")
        Finally
            ' Runs on both paths, so the wait cursor never outlives the call.
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Reads the selections into VarProducto as quoted comma lists ('ES','GB'), "" where nothing
    ''' is selected; the countries as codes, all the user's markets when none is selected, since the
    ''' report SQL always filters PAIS IN (...). Var_Publi is kept: the below-the-line menu sets it.
    ''' </summary>
    Friend Sub ComprobarSelectores()
        mostrarTodas = MostrarTodasMarcado()
        With VarProducto
            ' Countries become codes and fall back to all the user's markets, so Var_Pais is empty
            ' only when the user has no markets.
            .Var_Pais = ListaSql(CodigosPais())
            .Var_Segmento = ListaSql(ValoresSeleccionados(Dev_LstSegmento))
            ' Promotions, targets and channels are read here too, though they take no part in the
            ' product cascade.
            .Var_Promocion = ListaSql(ValoresSeleccionados(Dev_LstPromociones))
            .Var_Marca = ListaSql(ValoresSeleccionados(Dev_LstMarca))
            .Var_Modelo = ListaSql(ValoresSeleccionados(Dev_LstModelo))
            .Var_BodyType = ListaSql(ValoresSeleccionados(Dev_LstBodyType))
            .Var_Fuel = ListaSql(ValoresSeleccionados(Dev_LstFuel))
            .Var_Puertas = ListaSql(ValoresSeleccionados(Dev_LstPuertas))
            .Var_Traccion = ListaSql(ValoresSeleccionados(Dev_LstTraccion))
            .Var_ModelYear = ListaSql(ValoresSeleccionados(Dev_LstModelYear))
            .Var_Co2 = ListaSql(ValoresSeleccionados(Dev_LstCo2))
            .Var_CC = ListaSql(ValoresSeleccionados(Dev_LstCC))
            .Var_CV = ListaSql(ValoresSeleccionados(Dev_LstCV))
            .Var_Cambio = ListaSql(ValoresSeleccionados(Dev_LstCambio))
            .Var_Plazas = ListaSql(ValoresSeleccionados(Dev_LstPlazas))
            .Var_Velocidades = ListaSql(ValoresSeleccionados(Dev_LstVelocidades))
            .Var_Acabados = ListaSql(ValoresSeleccionados(Dev_LstAcabados))
            .Var_Versiones = ListaSql(ValoresSeleccionados(Dev_LstVersion))
            .Var_Targets = ListaSql(ValoresSeleccionados(Dev_LstTargets))
            .Var_Channels = ListaSql(ValoresSeleccionados(Dev_LstChannels))
            ' ShowAll carries the same check box state that FiltroProducto used for the monitored
            ' filter.
            .ShowAll = mostrarTodas
        End With
    End Sub

    ''' <summary>
    ''' Reads the time range into VarConsultas: from the first day of the from-month to the last
    ''' day of the to-month, so that FECHA BETWEEN FechaDesdeFormat2 AND FechaHastaFormat2
    ''' (yyyyMMdd) takes both months whole. Nothing changes while a year or month is unselected.
    ''' </summary>
    Friend Sub ComprobarFechas()
        ' Exits if any of the four lists has no selection, keeping the previous range.
        If Dev_LstAñoDesde.SelectedItem Is Nothing OrElse Dev_LstMesDesde.SelectedItem Is Nothing OrElse
           Dev_LstAñoHasta.SelectedItem Is Nothing OrElse Dev_LstMesHasta.SelectedItem Is Nothing Then Exit Sub
        With VarConsultas
            .FechaDesdeFormat = New Date(CInt(Dev_LstAñoDesde.SelectedItem.ToString), CInt(NumeroDesdeMes(Dev_LstMesDesde.SelectedItem.ToString)), 1)
            ' The to-date is the first of the month plus one month minus one day; February in a
            ' leap year gives 1 March minus one day, the 29th, so FechaHastaFormat2 ends in 0229.
            .FechaHastaFormat = New Date(CInt(Dev_LstAñoHasta.SelectedItem.ToString), CInt(NumeroDesdeMes(Dev_LstMesHasta.SelectedItem.ToString)), 1).AddMonths(1).AddDays(-1)
            ' Invariant culture keeps the yyyyMMdd text in Gregorian digits whatever the user's
            ' regional settings.
            .FechaDesdeFormat2 = .FechaDesdeFormat.ToString("yyyyMMdd", Globalization.CultureInfo.InvariantCulture)
            .FechaHastaFormat2 = .FechaHastaFormat.ToString("yyyyMMdd", Globalization.CultureInfo.InvariantCulture)
        End With
    End Sub

#End Region

End Class
