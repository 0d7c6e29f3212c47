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
    ''' Clears each row one by one instead of calling UnSelectAll, and does not set cargando, so
    ''' handlers that check that flag are not suppressed while this runs.
    ''' </summary>
    Private Sub DesmarcarLista(lst As ListBoxControl)
        For i As Integer = 0 To lst.ItemCount - 1
            lst.SetSelected(i, False)
        Next
    End Sub

    ''' <summary>
    ''' Raises cargando around UnSelectAll so that MouseUp handlers, which all test that flag, skip
    ''' refilling or clearing while the selection is being reset here.
    ''' </summary>
    Private Sub DeseleccionarCombo(Combo As ListBoxControl)
        cargando = True
        Combo.UnSelectAll()
        cargando = False
    End Sub

    ''' <summary>
    ''' Empties the items (not only the selection) of every list that comes after senderName in the
    ''' comma-separated order of lstList, or from senderName itself when beginInIt is True. Example:
    ''' with lstList "A,B,C,D" and senderName "B", C and D are emptied; with beginInIt True, B, C
    ''' and D are.
    ''' </summary>
    Private Sub VaciarListas(senderName As String, Optional beginInIt As Boolean = False)
        Try
            Dim aLst As String() = Split(lstList, ",")
            Dim startFill As Boolean = False
            Dim start As String = ""
            ' The order of names in lstList is the cascade order; a list placed in the wrong
            ' position there is emptied at the wrong step.
            For i As Integer = 0 To UBound(aLst)
                If senderName = aLst(i) Then
                    If beginInIt Then
                        start = aLst(i)
                        Exit For
                    Else
                        ' When senderName is the last name in lstList, i + 1 is past the end and
                        ' the exception is swallowed by the Catch below, so no list is emptied.
                        start = aLst(i + 1)
                        Exit For
                    End If
                End If
            Next
            ' Once start is matched, every later name in lstList is also cleared, because
            ' startFill is never reset.
            For Each lst In aLst
                If lst = start Then startFill = True
                If startFill Then
                    ' Controls only holds the direct children of Dev_TabProducto, so a list placed
                    ' inside another container on the tab is not found here.
                    For Each ctrl As Object In Dev_TabProducto.Controls
                        ' The type is compared by its exact full name, so a class derived from
                        ' ListBoxControl would not match. Name and Items are then reached through
                        ' late binding on Object.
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
    ''' Collapses every optional filter header into a 100 x 20 strip at x = 711, stacked 21 pixels
    ''' apart from y = 4 to y = 214. The group click handlers then expand one header to 128 x 265 at
    ''' x = 683. Its right edge stays at 811, the same as a collapsed strip, since 683 + 128 = 711 +
    ''' 100.
    ''' </summary>
    Private Sub SituarListas()
        ' Each group click handler treats a width of 128 as "this group is expanded". If these
        ' sizes or the expanded size change, those checks must change with them.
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
        ' incluida is False when the caller has just refilled or reset this list itself, so only
        ' the lists below it are cleared.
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
    ''' Unlike the other lists, a click here refills nothing. It only clears selections from Marca
    ''' downward, and leaves Segmento as it is.
    ''' </summary>
    Private Sub Dev_LstPais_MouseUp(sender As Object, e As MouseEventArgs) Handles Dev_LstPais.MouseUp
        If Not cargando Then
            DesmarcarListasDesdeMarca(True)
        End If
    End Sub

    Private Sub GrpPais_Click(sender As Object, e As EventArgs) Handles GrpPais.Click
        ' A list that already has items is reset and its dependants are refilled. An empty list is
        ' filled for the first time with the last argument True, and its own selection is cleared
        ' as well.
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
    ''' After refilling, the items of every list below Segmento are emptied, not only deselected, so
    ''' they must be filled again before they can be used.
    ''' </summary>
    Private Sub Dev_LstSegmento_MouseUp(sender As Object, e As MouseEventArgs) Handles Dev_LstSegmento.MouseUp
        If Not cargando Then
            RellenarListasProducto(sender.name, sender, False)
            ' Modelo keeps its items while is_selected_MSDSC is True; every other list below it is
            ' emptied.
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

    Private Sub Dev_LstMarca_MouseUp(sender As Object, e As MouseEventArgs) Handles Dev_LstMarca.MouseUp
        If Not cargando Then
            RellenarListasProducto(sender.name, sender, False)
            DesmarcarListasDesdeMarca(False)
        End If
    End Sub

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

    Private Sub Dev_LstModelo_MouseUp(sender As Object, e As MouseEventArgs) Handles Dev_LstModelo.MouseUp
        If Not cargando Then
            RellenarListasProducto(sender.name, sender, False)
            DesmarcarListasDesdeModelo(False)
        End If
    End Sub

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

    Private Sub Dev_LstBodytype_MouseUp(sender As Object, e As MouseEventArgs) Handles Dev_LstBodyType.MouseUp
        If Not cargando Then
            RellenarListasProducto(sender.name, sender, False)
            DesmarcarListasDesdeBodytype(False)
        End If
    End Sub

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

    Private Sub Dev_LstFuel_MouseUp(sender As Object, e As MouseEventArgs) Handles Dev_LstFuel.MouseUp
        If Not cargando Then
            RellenarListasProducto(sender.name, sender, False)
            DesmarcarListasDesdeFuel(False)
        End If
    End Sub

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

    Private Sub Dev_LstPuertas_MouseUp(sender As Object, e As MouseEventArgs) Handles Dev_LstPuertas.MouseUp
        If Not cargando Then
            RellenarListasProducto(sender.name, sender, False)
            DesmarcarListasDesdePuertas()
        End If
    End Sub

    Private Sub grpPuertas_Click(sender As Object, e As EventArgs) Handles grpPuertas.Click
        ' Width 128 means the group is already expanded. A further click resets its selection and
        ' empties the lists after it in lstList, and it does not collapse the header.
        If grpPuertas.Size.Width = 128 Then
            DeseleccionarCombo(Dev_LstPuertas)
            VaciarListas("Dev_LstPuertas")
        Else
            ' All headers are collapsed first, so only this one stays expanded over the shared
            ' area.
            SituarListas()
            With grpPuertas
                .Location = New Point(683, 4)
                .Size = New Size(128, 265)
            End With
            ' When the list was filled earlier, re-expanding it returns here. This keeps its
            ' selection and the selections below it, because DesmarcarListasDesdePuertas is
            ' skipped.
            If Dev_LstPuertas.Items.Count > 0 Then Exit Sub
            RellenarListasProducto("Dev_LstPuertas", sender, True)
            ' Clears the selection on the first row after the fill, so opening the group does not
            ' start with a value already chosen.
            Dev_LstPuertas.SetSelected(0, False)
        End If
        ' Reached after a reset of an expanded group or after a first fill. Either way, the
        ' selections below Puertas are dropped.
        DesmarcarListasDesdePuertas()
    End Sub

    '***************POR TRACCION***********
    Private Sub DesmarcarListasDesdeTraccion()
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

    Private Sub Dev_LstTraccion_MouseUp(sender As Object, e As MouseEventArgs) Handles Dev_LstTraccion.MouseUp
        If Not cargando Then
            RellenarListasProducto(sender.name, sender, False)
            DesmarcarListasDesdeTraccion()
        End If
    End Sub

    Private Sub grpTraccion_Click(sender As Object, e As EventArgs) Handles grpTraccion.Click
        ' Uses the same expanded-width test, layout and early exit as grpPuertas_Click.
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
        DesmarcarLista(Dev_LstCo2)
        DesmarcarLista(Dev_LstCC)
        DesmarcarLista(Dev_LstCV)
        DesmarcarLista(Dev_LstCambio)
        DesmarcarLista(Dev_LstPlazas)
        DesmarcarLista(Dev_LstVelocidades)
        DesmarcarLista(Dev_LstAcabados)
        DesmarcarLista(Dev_LstVersion)
    End Sub

    Private Sub Dev_LstModelYear_MouseUp(sender As Object, e As MouseEventArgs) Handles Dev_LstModelYear.MouseUp
        If Not cargando Then
            RellenarListasProducto(sender.name, sender, False)
            DesmarcarListasDesdeModelYear()
        End If
    End Sub

    Private Sub grpModelYear_Click(sender As Object, e As EventArgs) Handles grpModelYear.Click
        ' Uses the same expanded-width test, layout and early exit as grpPuertas_Click.
        If grpModelYear.Size.Width = 128 Then
            DeseleccionarCombo(Dev_LstModelYear)
            VaciarListas("Dev_LstModelYear")
        Else
            SituarListas()
            With grpModelYear
                .Location = New Point(683, 4)
                .Size = New Size(128, 265)
            End With
            If Dev_LstModelYear.Items.Count > 0 Then Exit Sub
            RellenarListasProducto("Dev_LstModelYear", sender, True)
            Dev_LstModelYear.SetSelected(0, False)
        End If
        DesmarcarListasDesdeModelYear()
    End Sub

    '***************POR CO2***********
    Private Sub DesmarcarListasDesdeCo2()
        DesmarcarLista(Dev_LstCC)
        DesmarcarLista(Dev_LstCV)
        DesmarcarLista(Dev_LstCambio)
        DesmarcarLista(Dev_LstPlazas)
        DesmarcarLista(Dev_LstVelocidades)
        DesmarcarLista(Dev_LstAcabados)
        DesmarcarLista(Dev_LstVersion)
    End Sub

    Private Sub Dev_LstCo2_MouseUp(sender As Object, e As MouseEventArgs) Handles Dev_LstCo2.MouseUp
        If Not cargando Then
            RellenarListasProducto(sender.name, sender, False)
            DesmarcarListasDesdeCo2()
        End If
    End Sub

    Private Sub grpCo2_Click(sender As Object, e As EventArgs) Handles grpCo2.Click
        ' Uses the same expanded-width test, layout and early exit as grpPuertas_Click.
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
        DesmarcarLista(Dev_LstCV)
        DesmarcarLista(Dev_LstCambio)
        DesmarcarLista(Dev_LstPlazas)
        DesmarcarLista(Dev_LstVelocidades)
        DesmarcarLista(Dev_LstAcabados)
        DesmarcarLista(Dev_LstVersion)
    End Sub

    Private Sub Dev_LstCC_MouseUp(sender As Object, e As MouseEventArgs) Handles Dev_LstCC.MouseUp
        If Not cargando Then
            RellenarListasProducto(sender.name, sender, False)
            DesmarcarListasDesdeCC()
        End If
    End Sub

    Private Sub grpCC_Click(sender As Object, e As EventArgs) Handles grpCC.Click
        ' Uses the same expanded-width test, layout and early exit as grpPuertas_Click.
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
        DesmarcarLista(Dev_LstCambio)
        DesmarcarLista(Dev_LstPlazas)
        DesmarcarLista(Dev_LstVelocidades)
        DesmarcarLista(Dev_LstAcabados)
        DesmarcarLista(Dev_LstVersion)
    End Sub

    Private Sub Dev_LstCV_MouseUp(sender As Object, e As MouseEventArgs) Handles Dev_LstCV.MouseUp
        If Not cargando Then
            RellenarListasProducto(sender.name, sender, False)
            DesmarcarListasDesdeCV()
        End If
    End Sub

    Private Sub grpCV_Click(sender As Object, e As EventArgs) Handles grpCV.Click
        ' Uses the same expanded-width test, layout and early exit as grpPuertas_Click.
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
        DesmarcarLista(Dev_LstPlazas)
        DesmarcarLista(Dev_LstVelocidades)
        DesmarcarLista(Dev_LstAcabados)
        DesmarcarLista(Dev_LstVersion)
    End Sub

    Private Sub Dev_LstCambio_MouseUp(sender As Object, e As MouseEventArgs) Handles Dev_LstCambio.MouseUp
        If Not cargando Then
            RellenarListasProducto(sender.name, sender, False)
            DesmarcarListasDesdeCambio()
        End If
    End Sub

    Private Sub grpCambio_Click(sender As Object, e As EventArgs) Handles grpCambio.Click
        ' Uses the same expanded-width test, layout and early exit as grpPuertas_Click.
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
        DesmarcarLista(Dev_LstVelocidades)
        DesmarcarLista(Dev_LstAcabados)
        DesmarcarLista(Dev_LstVersion)
    End Sub

    Private Sub Dev_LstPlazas_MouseUp(sender As Object, e As MouseEventArgs) Handles Dev_LstPlazas.MouseUp
        If Not cargando Then
            RellenarListasProducto(sender.name, sender, False)
            DesmarcarListasDesdePlazas()
        End If
    End Sub

    Private Sub grpPlazas_Click(sender As Object, e As EventArgs) Handles grpPlazas.Click
        ' Uses the same expanded-width test, layout and early exit as grpPuertas_Click.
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
        DesmarcarLista(Dev_LstAcabados)
        DesmarcarLista(Dev_LstVersion)
    End Sub

    Private Sub Dev_LstVelocidades_MouseUp(sender As Object, e As MouseEventArgs) Handles Dev_LstVelocidades.MouseUp
        If Not cargando Then
            RellenarListasProducto(sender.name, sender, False)
            DesmarcarListasDesdeVelocidades()
        End If
    End Sub

#End Region

End Class
