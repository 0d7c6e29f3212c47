Imports DevExpress.XtraEditors

' The CC / CV / CO2 / PRICE ranges that FillSqlTramos reads (BASKETS_TRA): the defaults (country XX,
' basket 0) and each basket's own. Save writes the grid's rows as the ranges of the chosen type.
Public Class frmTramosComp
    ''' <summary>
    ''' Ranges for the current country, basket and type. The table is Nothing when no basket or type
    ''' is selected, and Add and Save then do nothing.
    ''' </summary>
    Private dtTramos As DataTable

    ''' <summary>
    ''' Wraps a value as an SQL string literal and doubles embedded quotes, so O'Neil becomes
    ''' 'O''Neil'.
    ''' </summary>
    Private Function Q(value As String) As String
        Return "'" & Replace(value, "'", "''") & "'"
    End Function

    ''' <summary>
    ''' Runs a query through WebDs.MyReader and returns the result table named "Table".
    ''' </summary>
    Private Function Leer(sql As String) As DataTable
        Return WebDs.MyReader(sql, True, "WEBDS_KEY_PLACEHOLDER", "Table").Tables("Table")
    End Function

    Private Sub frmTramosComp_Load(sender As Object, e As EventArgs) Handles Me.Load
        cboTipo.Items.AddRange(New Object() {"CC", "CV", "CO2", "PRICE"})
        cboTipo.SelectedIndex = 0
        ' "XX" is added ahead of the countries from PAISES, so index 0, which is selected at load,
        ' is the default ranges.
        cboPais.Items.Add("XX")
        For Each r As DataRow In Leer("SELECT COD_PAIS FROM PAISES ORDER BY COD_PAIS").Rows
            cboPais.Items.Add(r(0).ToString)
        Next
        ' Selecting a country raises cboPais_SelectedIndexChanged, which fills the baskets and,
        ' through them, loads the ranges.
        cboPais.SelectedIndex = 0
    End Sub

    Private Sub cboPais_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboPais.SelectedIndexChanged
        cboBasket.Items.Clear()
        ' Country XX has only basket 0. Other countries list their BASKETS_DEF rows as "ID - MARCA
        ' MODELO - BASKET", and Filtro and Save read the leading number back by splitting at " -
        ' ".
        If cboPais.Text = "XX" Then
            cboBasket.Items.Add("0 - Default ranges")
        Else
            For Each r As DataRow In Leer("SELECT ID_BASKET, MARCA, MODELO, BASKET FROM BASKETS_DEF WHERE COD_PAIS=" & Q(cboPais.Text) & " ORDER BY ID_BASKET").Rows
                cboBasket.Items.Add(r("ID_BASKET").ToString & " - " & r("MARCA").ToString & " " & r("MODELO").ToString & " - " & r("BASKET").ToString)
            Next
        End If
        ' When a country has no baskets, no selection event fires. CargarTramos is called
        ' directly, and with no basket selected it empties the grid.
        If cboBasket.Items.Count > 0 Then cboBasket.SelectedIndex = 0 Else CargarTramos()
    End Sub

    ''' <summary>
    ''' Changing the basket or the type both reload the ranges.
    ''' </summary>
    Private Sub cboBasket_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboBasket.SelectedIndexChanged, cboTipo.SelectedIndexChanged
        CargarTramos()
    End Sub

    Private Function Filtro() As String
        ' For example, country ES, basket "12 - A B - C" and type CO2 give " WHERE COD_PAIS='ES'
        ' AND ID_BASKET=12 AND TIPO='CO2'".
        Return " WHERE COD_PAIS=" & Q(cboPais.Text) & " AND ID_BASKET=" & CInt(Split(cboBasket.Text, " - ")(0)) & " AND TIPO=" & Q(cboTipo.Text)
    End Function

    Private Sub CargarTramos()
        dtTramos = Nothing
        If cboBasket.SelectedIndex >= 0 And cboTipo.SelectedIndex >= 0 Then
            dtTramos = Leer("SELECT ID, DESDE, HASTA FROM BASKETS_TRA" & Filtro() & " ORDER BY ID")
        End If
        GridControl1.DataSource = dtTramos
        If dtTramos IsNot Nothing Then GridView1.Columns("ID").Caption = "Range" : GridView1.Columns("DESDE").Caption = "From" : GridView1.Columns("HASTA").Caption = "To"
    End Sub

    Private Sub btnAdd_Click(sender As Object, e As EventArgs) Handles btnAdd.Click
        If dtTramos Is Nothing Then Return
        ' Appends an empty row and focuses the last row so it can be typed into.
        dtTramos.Rows.Add(dtTramos.NewRow())
        GridView1.FocusedRowHandle = GridView1.DataRowCount - 1
    End Sub

    Private Sub btnDelete_Click(sender As Object, e As EventArgs) Handles btnDelete.Click
        Dim r As DataRow = GridView1.GetDataRow(GridView1.FocusedRowHandle)
        ' The row is only marked deleted in the DataTable. Because Save rebuilds the ranges from
        ' the rows the grid still shows, the database changes only on Save.
        If r IsNot Nothing Then r.Delete()
    End Sub

    Private Sub btnGuardar_Click(sender As Object, e As EventArgs) Handles btnGuardar.Click
        If dtTramos Is Nothing Then Return
        Dim inv As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
        ' Saving replaces the ranges. One batch deletes every range of this country, basket and
        ' type, then inserts one row per grid row, and it is all sent in a single call. A row that
        ' fails the checks returns before anything is sent.
        Dim sql As String = "DELETE FROM BASKETS_TRA" & Filtro()
        For i As Integer = 0 To GridView1.DataRowCount - 1
            Dim id As String = Trim(GridView1.GetRowCellValue(i, "ID").ToString)
            Dim desde As Object = GridView1.GetRowCellValue(i, "DESDE")
            Dim hasta As Object = GridView1.GetRowCellValue(i, "HASTA")
            ' A cell left empty in a new row gives "" as its ID and a non-numeric bound. For
            ' example, "1. <20000" with bounds 0 and 19999 passes, while bounds 20000 and 10000
            ' fail because From is greater than To.
            If id = "" OrElse Not IsNumeric(desde) OrElse Not IsNumeric(hasta) OrElse CDec(desde) > CDec(hasta) Then
                MsgBox("Row " & (i + 1) & ": each range needs a name (e.g. 1. <20000) and numeric bounds From <= To", MsgBoxStyle.Exclamation, "360 Analyzer Tool")
                Return
            End If
            ' The bounds are written with the invariant culture, so a decimal separator always
            ' comes out as a dot (1234,5 entered under a comma locale becomes 1234.5).
            sql &= vbCrLf & "INSERT INTO BASKETS_TRA (COD_PAIS, ID_BASKET, TIPO, ID, DESDE, HASTA) VALUES (" & Q(cboPais.Text) & ", " & CInt(Split(cboBasket.Text, " - ")(0)) & ", " &
                Q(cboTipo.Text) & ", " & Q(id) & ", " & CDec(desde).ToString(inv) & ", " & CDec(hasta).ToString(inv) & ")"
        Next
        Try
            WebDs.MyReader(sql, False, "WEBDS_KEY_PLACEHOLDER", "")
        Catch ex As Exception
            XtraMessageBox.Show("Error saving: " & vbCrLf & ex.Message, "360 Analyzer Tool", MessageBoxButtons.OK)
        End Try
        ' Reloads from the database, so after a failed save the grid shows what is stored and the
        ' unsaved edits are gone.
        CargarTramos()
    End Sub
End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmTramosComp
    Inherits XtraForm

    Private Sub InitializeComponent()
        Me.cboPais = New ComboBoxEdit()
        Me.cboBasket = New ComboBoxEdit()
        Me.cboTipo = New ComboBoxEdit()
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.btnAdd = New SimpleButton()
        Me.btnDelete = New SimpleButton()
        Me.btnGuardar = New SimpleButton()
        Me.SuspendLayout()
        Me.cboPais.DropDownStyle = ComboBoxStyle.DropDownList
        Me.cboPais.SetBounds(70, 12, 70, 21)
        Me.cboBasket.DropDownStyle = ComboBoxStyle.DropDownList
        Me.cboBasket.SetBounds(70, 39, 380, 21)
        Me.cboTipo.DropDownStyle = ComboBoxStyle.DropDownList
        Me.cboTipo.SetBounds(70, 66, 90, 21)
        Me.GridControl1.SetBounds(12, 96, 438, 220)
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.OptionsView.ShowGroupPanel = False
        Me.btnAdd.SetBounds(12, 324, 80, 26)
        Me.btnAdd.Text = "Add"
        Me.btnDelete.SetBounds(98, 324, 80, 26)
        Me.btnDelete.Text = "Delete"
        Me.btnGuardar.SetBounds(370, 324, 80, 26)
        Me.btnGuardar.Text = "Save"
        Me.btnGuardar.ToolTip = "Save the ranges of this type"
        Dim etiquetas(,) As Object = {{"Country:", 15}, {"Basket:", 42}, {"Type:", 69}}
        For i As Integer = 0 To 2
            Me.Controls.Add(New LabelControl With {.Text = etiquetas(i, 0), .AutoSize = True, .Location = New Point(12, etiquetas(i, 1))})
        Next
        Me.AutoScaleDimensions = New SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = AutoScaleMode.Font
        Me.ClientSize = New Size(462, 362)
        Me.Controls.AddRange(New Control() {Me.cboPais, Me.cboBasket, Me.cboTipo, Me.GridControl1, Me.btnAdd, Me.btnDelete, Me.btnGuardar})
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmTramosComp"
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Text = "Ranges (CC, CV, CO2, price)"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub
    Friend WithEvents cboPais As ComboBoxEdit
    Friend WithEvents cboBasket As ComboBoxEdit
    Friend WithEvents cboTipo As ComboBoxEdit
    Friend WithEvents GridControl1 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents btnAdd As SimpleButton
    Friend WithEvents btnDelete As SimpleButton
    Friend WithEvents btnGuardar As SimpleButton
End Class
