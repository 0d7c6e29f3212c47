' Builds custom pivot-grid summaries for two data fields. For each cell, it reads the underlying
' source rows and adds up their columns. "Cl.IDAE" cells get a letter band from "A" to "G" based
' on the ratio of TotalEfi to mmes. "% / Merc" cells get a marca-to-mmes ratio.
Imports TabStrip
Imports DevExpress.XtraPivotGrid
Imports DevExpress.XtraPivotGrid.Data
Imports ChartFX.WinForms
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Columns
Imports System.Data.SqlClient
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Locations
Imports DevExpress.XtraSpreadsheet.Export
Imports DevExpress.Utils

Partial Public Class frmInformesDev
    Inherits DevExpress.XtraEditors.XtraForm

#Region "Calculo de % de cumplimiento de los Centros"

    ''' <summary>
    ''' Calcula el porcentaje actual de cobertura entre el Merchandising y el IDAE
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Public Sub Pgrid_CustomSummaryEvent(sender As Object, e As DevExpress.XtraPivotGrid.PivotGridCustomSummaryEventArgs)

        ' Any exception is caught and discarded, so the cell keeps whatever CustomValue it had
        ' before the failure.
        Try

            'Variable para la función
            Dim columns As String() = New String(0) {}
            ' Picks the source column names for each data field; for any other field the single
            ' slot stays Nothing.
            Select Case e.DataField.ToString
                Case "Cl.IDAE"
                    columns(0) = "TotalEfi"
                Case "% / Merc"
                    columns = New String(1) {}
                    columns(0) = "marca"
                    columns(1) = "mmes"
            End Select

            'Variable para la función
            Dim xp As Decimal, xt As Decimal, yp As Decimal

            Select Case e.DataField.ToString
                Case "Cl.IDAE"

                    ' The drill-down source holds the raw rows that feed the current pivot cell,
                    ' so the sums below cover only that cell.
                    Dim pdds As PivotDrillDownDataSource = e.CreateDrillDownDataSource()
                    ' Variable that accumulates summary values.
                    Dim pdd As PivotDrillDownDataRow
                    Dim i As Integer

                    For i = 0 To pdds.RowCount - 1

                        ' Retrieve a row.
                        pdd = pdds(i)
                        ' Sum the value from the appropriate column.
                        xp = xp + pdd(columns(0))
                        ' mmes is the denominator of the ratio, e.g. TotalEfi 30 and mmes 200 over
                        ' the cell's rows give 0.15.
                        xt = xt + pdd("mmes")

                    Next
                    ' With no rows, CustomValue is left unset.
                    If pdds.RowCount > 0 Then

                        Dim ratio As Decimal
                        ' A zero denominator is replaced by the marker -4.999999999999 so that it
                        ' reaches the "-" case rather than dividing by zero.
                        If xt = 0 Then
                            ratio = -4.999999999999D
                        Else
                            ratio = xp / xt
                        End If

                        ' The first true case wins; e.g. a ratio of 0.15 is in the -4.999999999998
                        ' to 5 band, so it gives "D", and a ratio of 30 gives "G".
                        Select Case True
                            Case ratio >= -100 And ratio < -25
                                e.CustomValue = "A" 'Rojo oscuro
                            Case ratio >= -25 And ratio < -15
                                e.CustomValue = "B" 'Rojo -Coral
                            Case ratio >= -15 And CDbl(ratio) < -4.999999999999
                                e.CustomValue = "C" 'Naranja Oscuro
                            Case ratio <= 5 And CDbl(ratio) >= -4.999999999998
                                e.CustomValue = "D" 'Amarillo
                            Case ratio <= 15 And ratio > 5
                                e.CustomValue = "E" 'verde claro
                            Case ratio <= 25 And ratio > 15
                                e.CustomValue = "F" 'Verde medio
                            Case ratio > 25
                                e.CustomValue = "G" 'verde oscuro
                            ' Only the zero-denominator marker matches here, because the bands
                            ' above exclude exactly -4.999999999999; ratios below -100 fall
                            ' through to Case Else.
                            Case CDbl(ratio) = -4.999999999999
                                e.CustomValue = "-"

                            Case Else
                                e.CustomValue = "-"
                        End Select
                    End If
                Case "% / Merc"

                    Dim pdds_puntos As PivotDrillDownDataSource = e.CreateDrillDownDataSource()
                    ' Variable that accumulates summary values.
                    Dim pdd_p As PivotDrillDownDataRow
                    Dim xp_p As Double
                    Dim i As Integer

                    ' xp_p sums per-row marca/mmes quotients, while xt and yp keep the separate
                    ' totals of marca and mmes.
                    For i = 0 To pdds_puntos.RowCount - 1

                        ' Retrieve a row.
                        pdd_p = pdds_puntos(i)
                        ' Sum the value from the appropriate column.
                        xp_p = xp_p + (pdd_p(columns(0)) / pdd_p(columns(1)))
                        yp = yp + pdd_p("mmes")
                        xt = xt + pdd_p("marca")
                    Next

                    ' One row gives that row's own quotient; e.g. marca 3 and mmes 6 give 0.5.
                    If pdds_puntos.RowCount = 1 Then
                        If yp = 0 Then
                            e.CustomValue = ""
                        Else
                            e.CustomValue = xp_p
                        End If
                    Else
                        ' With several rows the totals are divided, e.g. rows (4, 8) and (6, 2)
                        ' give 10/10 = 1. With no rows yp stays 0, so the cell shows "".
                        If yp = 0 Then
                            e.CustomValue = ""
                        Else
                            e.CustomValue = xt / yp

                        End If
                    End If

                ' No other data field gets a custom summary value.
                Case Else


            End Select

        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' The handler body is empty, so pivot cell values pass through unchanged.
    ''' </summary>
    Public Sub PGrid_CustomCellValue(sender As Object, e As DevExpress.XtraPivotGrid.PivotCellValueEventArgs)

    End Sub

#End Region

End Class
