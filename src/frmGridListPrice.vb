Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.Utils
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraBars

Public Class frmGridListPrice

    Private Sub frmGridListPrice_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
    End Sub

    Private Sub frmGridListPrice_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Dim Sqls As String = ""
        Sqls = Sqls + " Declare @columnas varchar(max)"
        Sqls = Sqls + " Set @columnas = ''"
        ' Each distinct basket is appended as a bracketed name plus comma, so baskets A and B give
        ' "[A],[B],".
        Sqls = Sqls + " Select @columnas = coalesce(@columnas + '[' + cast(BASKET as varchar(100)) + '],', '')"
        Sqls = Sqls + " FROM (select distinct basket from BASKETS_VALOR_ANUAL) as DTM"
        ' Drops the trailing comma, turning "[A],[B]," into "[A],[B]" for the PIVOT column list.
        Sqls = Sqls + " Set @columnas = left(@columnas,LEN(@columnas)-1)"
        Sqls = Sqls + " Declare @SQLString nvarchar(max);"
        ' Pivots to one row per country and one column per basket, averaging VALOR per cell, with
        ' GB shown as "GB (£)".
        Sqls = Sqls + " Set @SQLString = N'SELECT * FROM (SELECT COD_PAIS=CASE WHEN COD_PAIS=''GB'' then ''GB (£)'' else COD_PAIS END, BASKET,VALOR FROM BASKETS_VALOR_ANUAL) AS SourceTable PIVOT (AVG(VALOR) FOR BASKET IN (' + @columnas + ')) AS PivotTable;'"
        Sqls = Sqls + " EXECUTE sp_executesql @SQLString"

        Dim DSGrid As New DataSet
        DSGrid = WebDs.MyReader(Sqls, True, "Pd37Gs5h", "Table")
        GridControl1.DataSource = DSGrid.Tables(0)
        ' Keeps the country column read-only, because the save step uses it as the row key.
        GridView1.Columns(0).OptionsColumn.AllowEdit = False
        GridControl1.Visible = True


    End Sub
    Private Sub GridControl1_DoubleClick(sender As Object, e As EventArgs) Handles GridControl1.DoubleClick
        Cursor.Current = Cursors.WaitCursor
    End Sub

    Public Sub GridView1_RowStyle(sender As Object, e As DevExpress.XtraGrid.Views.Grid.RowStyleEventArgs) Handles GridView1.RowStyle

    End Sub


    Private Sub btnGuardar_Click(sender As System.Object, e As System.EventArgs) Handles btnGuardar.Click
        Try
            'validacion para Guardar 

            Dim Sqls As String = "select distinct basket from BASKETS_VALOR_ANUAL"
            Dim DSGrid As New DataSet
            DSGrid = WebDs.MyReader(Sqls, True, "Pd37Gs5h", "Table")

            ' Loop bounds are last indexes, so an empty grid or basket list writes nothing.
            Dim uRows As Integer = GridView1.DataRowCount - 1
            Dim uColumns As Integer = DSGrid.Tables("Table").Rows.Count - 1

            Dim Sql As String = ""
            For filas = 0 To uRows
                For columnas = 0 To uColumns
                    ' Grid columns carry the basket names from the pivot, so each basket name is
                    ' used as the column field name.
                    If IsNumeric(GridView1.GetRowCellValue(filas, DSGrid.Tables("Table").Rows(columnas).Item(0).ToString)) Then
                        ' Substring(0, 2) turns "GB (£)" back into "GB", and quotes are doubled
                        ' before going into the SQL text.
                        Sql = Sql + "delete from BASKETS_VALOR_ANUAL where COD_PAIS='" + GridView1.GetRowCellValue(filas, "COD_PAIS").ToString.Substring(0, 2).Replace("'", "''") + "' and BASKET='" + DSGrid.Tables("Table").Rows(columnas).Item(0).ToString.Replace("'", "''") + "'"
                        Sql = Sql + vbCrLf
                        ' Replacing the comma with a point turns "12,5" into the literal 12.5.
                        Sql = Sql + "insert into BASKETS_VALOR_ANUAL values('" + GridView1.GetRowCellValue(filas, "COD_PAIS").ToString.Substring(0, 2).Replace("'", "''") + "','" + DSGrid.Tables("Table").Rows(columnas).Item(0).ToString.Replace("'", "''") + "'," + GridView1.GetRowCellValue(filas, DSGrid.Tables("Table").Rows(columnas).Item(0).ToString()).ToString.Replace(",", ".") + ")"
                        Sql = Sql + vbCrLf
                    Else
                        ' One non-numeric cell discards the whole batch, so nothing is written.
                        Sql = ""
                        MsgBox("Alguno de los valores no son numéricos")
                        Exit Sub
                    End If
                Next
            Next
            ' All delete/insert pairs go to the database in a single call.
            If Sql <> "" Then
                WebDs.MyReader(Sql, False, "Pd37Gs5h", "")
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub


End Class
