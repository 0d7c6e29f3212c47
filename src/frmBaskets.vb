Imports DevExpress.XtraEditors

' Baskets administration: the baskets of a country (BASKETS_DEF) and their models (BASKETS_MOD).
' A model row with ID 0 names whole models by quoted lists ('SEAT' / 'IBIZA','POLO'); any other ID
' is one version of the product table, whose attributes are copied from it.
Public Class frmBaskets
    ''' <summary>
    ''' Rows in the same order as the items of lstBaskets, so the selected index of the list is also
    ''' the row index; IdBasket and lstBaskets_SelectedIndexChanged rely on this.
    ''' </summary>
    Private dtBaskets As New DataTable
    ''' <summary>
    ''' Row index matches the item index of lstModelos. It is only reloaded when a basket is
    ''' selected, so it can still hold the rows of an earlier basket while lstModelos is empty.
    ''' </summary>
    Private dtModelos As New DataTable

    ''' <summary>
    ''' Puts the value in single quotes and doubles any quote inside it, so O'NEIL becomes
    ''' 'O''NEIL'. Every text value that goes into the SQL built here passes through it.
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

    ''' <summary>
    ''' Runs one or more statements joined by line breaks as a single call. On any exception it
    ''' shows the message and returns False, so callers skip their reload.
    ''' </summary>
    Private Function Ejecutar(sql As String) As Boolean
        Try
            WebDs.MyReader(sql, False, "WEBDS_KEY_PLACEHOLDER", "")
            Return True
        Catch ex As Exception
            XtraMessageBox.Show("Error saving: " & vbCrLf & ex.Message, "360 Analyzer Tool", MessageBoxButtons.OK)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Selecting the first country raises cboPais_SelectedIndexChanged, which loads its baskets;
    ''' with no countries every list stays empty.
    ''' </summary>
    Private Sub frmBaskets_Load(sender As Object, e As EventArgs) Handles Me.Load
        For Each r As DataRow In Leer("SELECT COD_PAIS FROM PAISES ORDER BY COD_PAIS").Rows
            cboPais.Items.Add(r(0).ToString)
        Next
        If cboPais.Items.Count > 0 Then cboPais.SelectedIndex = 0
    End Sub

    Private Sub cboPais_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboPais.SelectedIndexChanged
        CargarBaskets(-1)
    End Sub

    ''' <summary>
    ''' Reloads the baskets of the country and reselects the one whose ID is idSel (-1 matches
    ''' none). When nothing ends up selected, the handler is called directly so the text boxes and
    ''' the models list are cleared too.
    ''' </summary>
    Private Sub CargarBaskets(idSel As Integer)
        dtBaskets = Leer("SELECT ID_BASKET, MARCA, MODELO, BASKET FROM BASKETS_DEF WHERE COD_PAIS=" & Q(cboPais.Text) & " ORDER BY MARCA, MODELO, BASKET")
        lstBaskets.Items.Clear()
        For Each r As DataRow In dtBaskets.Rows
            lstBaskets.Items.Add(r("ID_BASKET").ToString & " - " & r("MARCA").ToString & " " & r("MODELO").ToString & " - " & r("BASKET").ToString)
            If CInt(r("ID_BASKET")) = idSel Then lstBaskets.SelectedIndex = lstBaskets.Items.Count - 1
        Next
        If lstBaskets.SelectedIndex < 0 Then lstBaskets_SelectedIndexChanged(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Needs a selected basket: a SelectedIndex of -1 would fail on the row lookup.
    ''' </summary>
    Private Function IdBasket() As Integer
        Return CInt(dtBaskets.Rows(lstBaskets.SelectedIndex)("ID_BASKET"))
    End Function

    Private Sub lstBaskets_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstBaskets.SelectedIndexChanged
        ' With no selection, a new empty row of dtBaskets stands in; its DBNull fields give ""
        ' through ToString, which blanks the three boxes.
        Dim r As DataRow = If(lstBaskets.SelectedIndex < 0, dtBaskets.NewRow(), dtBaskets.Rows(lstBaskets.SelectedIndex))
        txtMarca.Text = r("MARCA").ToString : txtModelo.Text = r("MODELO").ToString : txtBasket.Text = r("BASKET").ToString
        CargarModelos()
    End Sub

    ''' <summary>
    ''' Resets the model boxes to ID 0 with empty brand and model before loading. Ordering by ID
    ''' puts the whole-model rows (ID 0) first.
    ''' </summary>
    Private Sub CargarModelos()
        lstModelos.Items.Clear()
        txtId.Text = "0" : txtModMarca.Text = "" : txtModModelo.Text = ""
        If lstBaskets.SelectedIndex < 0 Then Return
        dtModelos = Leer("SELECT ID, MARCA, MODELO, VERSION FROM BASKETS_MOD WHERE COD_PAIS=" & Q(cboPais.Text) & " AND ID_BASKET=" & IdBasket() & " ORDER BY ID, MARCA, MODELO")
        For Each r As DataRow In dtModelos.Rows
            If r("ID").ToString = "0" Then
                lstModelos.Items.Add(r("MARCA").ToString & " " & r("MODELO").ToString)
            Else
                lstModelos.Items.Add(r("ID").ToString & ": " & r("MARCA").ToString & " " & r("MODELO").ToString & " " & r("VERSION").ToString)
            End If
        Next
    End Sub

    Private Sub lstModelos_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstModelos.SelectedIndexChanged
        If lstModelos.SelectedIndex < 0 Then Return
        Dim r As DataRow = dtModelos.Rows(lstModelos.SelectedIndex)
        txtId.Text = r("ID").ToString : txtModMarca.Text = r("MARCA").ToString : txtModModelo.Text = r("MODELO").ToString
    End Sub

    Private Function DatosBasketOk() As Boolean
        ' All three trimmed fields must be filled before a basket is added or changed.
        If Trim(txtMarca.Text) = "" Or Trim(txtModelo.Text) = "" Or Trim(txtBasket.Text) = "" Then
            MsgBox("You must enter the brand, the model and the basket name, e.g. Small cars (B-SEG)", MsgBoxStyle.Exclamation, "360 Analyzer Tool")
            Return False
        End If
        Return True
    End Function

    Private Sub btnAddBasket_Click(sender As Object, e As EventArgs) Handles btnAddBasket.Click
        If cboPais.SelectedIndex < 0 OrElse Not DatosBasketOk() Then Return
        ' The new ID is computed inside the INSERT as the highest ID_BASKET of the whole table,
        ' over every country, plus one; an empty table gives 1.
        If Ejecutar("INSERT INTO BASKETS_DEF (COD_PAIS, ID_BASKET, MARCA, MODELO, BASKET) SELECT " & Q(cboPais.Text) & ", isnull(max(ID_BASKET),0)+1, " &
                    Q(Trim(txtMarca.Text)) & ", " & Q(Trim(txtModelo.Text)) & ", " & Q(Trim(txtBasket.Text)) & " FROM BASKETS_DEF") Then
            ' The highest ID is read back so that the new basket is the one selected after the
            ' reload.
            CargarBaskets(CInt(Leer("SELECT max(ID_BASKET) AS ID FROM BASKETS_DEF").Rows(0)(0)))
        End If
    End Sub

    Private Sub btnEditBasket_Click(sender As Object, e As EventArgs) Handles btnEditBasket.Click
        If lstBaskets.SelectedIndex < 0 OrElse Not DatosBasketOk() Then Return
        Dim id As Integer = IdBasket()
        ' The UPDATE matches on ID_BASKET alone; btnAddBasket numbers IDs over the whole table,
        ' not per country.
        If Ejecutar("UPDATE BASKETS_DEF SET MARCA=" & Q(Trim(txtMarca.Text)) & ", MODELO=" & Q(Trim(txtModelo.Text)) & ", BASKET=" & Q(Trim(txtBasket.Text)) & " WHERE ID_BASKET=" & id) Then CargarBaskets(id)
    End Sub

    Private Sub btnDeleteBasket_Click(sender As Object, e As EventArgs) Handles btnDeleteBasket.Click
        If lstBaskets.SelectedIndex < 0 Then Return
        If XtraMessageBox.Show("Delete the basket " & lstBaskets.Text & " with its models and ranges?", "360 Analyzer Tool", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return
        ' The same country and basket filter is used on the three tables in one batch, with the
        ' models and ranges deleted before the definition.
        Dim w As String = " WHERE COD_PAIS=" & Q(cboPais.Text) & " AND ID_BASKET=" & IdBasket()
        If Ejecutar("DELETE FROM BASKETS_MOD" & w & vbCrLf & "DELETE FROM BASKETS_TRA" & w & vbCrLf & "DELETE FROM BASKETS_DEF" & w) Then CargarBaskets(-1)
    End Sub

    ''' <summary>The INSERT of the model in the text boxes ("" when it is not valid).</summary>
    Private Function InsertModelo() As String
        Dim pais As String = Q(cboPais.Text)
        ' Accepts only whole numbers: "12" passes, while "12.5" fails because 12.5 differs from
        ' Int(12.5) = 12.
        If Not IsNumeric(txtId.Text) OrElse CDbl(txtId.Text) <> Int(CDbl(txtId.Text)) Then
            MsgBox("The ID must be 0 (whole models) or the ID of a version", MsgBoxStyle.Exclamation, "360 Analyzer Tool")
            Return ""
        End If
        Dim id As Long = CLng(txtId.Text)
        ' For ID 0 the brand and model boxes become quoted lists through Lista, and then Q quotes
        ' them again as text. So SEAT,FORD is stored as the value 'SEAT','FORD'.
        If id = 0 Then
            If Trim(txtModMarca.Text) = "" Or Trim(txtModModelo.Text) = "" Then
                MsgBox("You must enter the brand and the model", MsgBoxStyle.Exclamation, "360 Analyzer Tool")
                Return ""
            End If
            Return "INSERT INTO BASKETS_MOD (COD_PAIS, ID_BASKET, ID, MARCA, MODELO) VALUES (" & pais & ", " & IdBasket() & ", 0, " &
                Q(Lista(txtModMarca.Text)) & ", " & Q(Lista(txtModModelo.Text)) & ")"
        End If
        ' Selects the version row of the country in the product table. It is counted first, so an
        ' unknown ID is reported instead of inserting nothing.
        Dim desde As String = " FROM " & UserInfo.tablaProducto & " WHERE PAIS=" & pais & " AND ID=" & id
        If CInt(Leer("SELECT count(*) AS N" & desde).Rows(0)(0)) = 0 Then
            MsgBox("There is no version " & id & " in " & cboPais.Text, MsgBoxStyle.Exclamation, "360 Analyzer Tool")
            Return ""
        End If
        ' Brand, model and the other attributes are copied from the product table, not taken from
        ' the boxes. KW is derived as CV*0.7355 rounded, so 150 CV gives 110.325, which becomes
        ' 110.
        Return "INSERT INTO BASKETS_MOD (COD_PAIS, ID_BASKET, ID, MARCA, MODELO, VERSION, MODELYEAR, BODYTYPE, PLAZAS, FUEL, CO2, TRACCION, CAMBIO, CV, KW, CC, NPTAS, NUM_VELOCIDADES, ACABADOS, PRECIO)" &
            " SELECT " & pais & ", " & IdBasket() & ", ID, MARCA, MODELO, VERSION, MODELYEAR, BODYTYPE, PLAZAS, FUEL, CO2, TRACCION, CAMBIO, CV, CAST(ROUND(CV*0.7355,0) AS int), CC, NPTAS, NUM_VELOCIDADES, ACABADOS, PRECIO" & desde
    End Function

    ''' <summary>SEAT,FORD as the quoted list 'SEAT','FORD'; a text that has quotes stays as written.</summary>
    Private Function Lista(texto As String) As String
        ' Text that already contains a quote is only trimmed. Otherwise each comma-separated piece
        ' is trimmed and quoted, so " SEAT , FORD" gives 'SEAT','FORD'.
        If texto.Contains("'") Then Return Trim(texto)
        Return String.Join(",", texto.Split(","c).Select(Function(s) "'" & Trim(s) & "'"))
    End Function

    Private Function DeleteModelo() As String
        ' Needs a selected model. The row is matched by country, basket, ID, brand and model, the
        ' columns that tell apart whole-model rows that share ID 0.
        Dim r As DataRow = dtModelos.Rows(lstModelos.SelectedIndex)
        Return "DELETE FROM BASKETS_MOD WHERE COD_PAIS=" & Q(cboPais.Text) & " AND ID_BASKET=" & IdBasket() & " AND ID=" & r("ID").ToString &
            " AND MARCA=" & Q(r("MARCA").ToString) & " AND MODELO=" & Q(r("MODELO").ToString)
    End Function

    Private Sub btnAddModelo_Click(sender As Object, e As EventArgs) Handles btnAddModelo.Click
        If lstBaskets.SelectedIndex < 0 Then Return
        Dim sql As String = InsertModelo()
        ' When InsertModelo rejects the input it returns "", and nothing is run.
        If sql <> "" AndAlso Ejecutar(sql) Then CargarModelos()
    End Sub

    Private Sub btnEditModelo_Click(sender As Object, e As EventArgs) Handles btnEditModelo.Click
        If lstModelos.SelectedIndex < 0 Then Return
        Dim sql As String = InsertModelo()
        ' A change deletes the selected row and inserts the one in the text boxes within one
        ' batch. The text boxes hold what the selection filled in, unless the user edited them.
        If sql <> "" AndAlso Ejecutar(DeleteModelo() & vbCrLf & sql) Then CargarModelos()
    End Sub

    Private Sub btnDeleteModelo_Click(sender As Object, e As EventArgs) Handles btnDeleteModelo.Click
        If lstModelos.SelectedIndex < 0 Then Return
        If Ejecutar(DeleteModelo()) Then CargarModelos()
    End Sub
End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmBaskets
    Inherits XtraForm

    Private Sub InitializeComponent()
        Me.cboPais = New ComboBoxEdit()
        Me.lstBaskets = New ListBoxControl()
        Me.lstModelos = New ListBoxControl()
        Me.txtMarca = New TextEdit()
        Me.txtModelo = New TextEdit()
        Me.txtBasket = New TextEdit()
        Me.txtId = New TextEdit()
        Me.txtModMarca = New TextEdit()
        Me.txtModModelo = New TextEdit()
        Me.btnAddBasket = New SimpleButton()
        Me.btnEditBasket = New SimpleButton()
        Me.btnDeleteBasket = New SimpleButton()
        Me.btnAddModelo = New SimpleButton()
        Me.btnEditModelo = New SimpleButton()
        Me.btnDeleteModelo = New SimpleButton()
        Me.btnCerrar = New SimpleButton()
        Me.SuspendLayout()
        Me.cboPais.DropDownStyle = ComboBoxStyle.DropDownList
        Me.cboPais.SetBounds(80, 12, 80, 21)
        Me.lstBaskets.SelectionMode = SelectionMode.One
        Me.lstBaskets.SetBounds(12, 62, 340, 200)
        Me.lstModelos.SelectionMode = SelectionMode.One
        Me.lstModelos.SetBounds(370, 62, 340, 200)
        Me.txtMarca.SetBounds(80, 270, 272, 20)
        Me.txtModelo.SetBounds(80, 296, 272, 20)
        Me.txtBasket.SetBounds(80, 322, 272, 20)
        Me.txtId.SetBounds(450, 270, 90, 20)
        Me.txtModMarca.SetBounds(450, 296, 260, 20)
        Me.txtModModelo.SetBounds(450, 322, 260, 20)
        Dim botones() As SimpleButton = {Me.btnAddBasket, Me.btnEditBasket, Me.btnDeleteBasket, Me.btnAddModelo, Me.btnEditModelo, Me.btnDeleteModelo}
        For i As Integer = 0 To 5
            botones(i).SetBounds(If(i < 3, 12, 370) + (i Mod 3) * 86, 352, 80, 26)
            botones(i).Text = {"Add", "Change", "Delete"}(i Mod 3)
        Next
        Me.btnCerrar.DialogResult = DialogResult.Cancel
        Me.btnCerrar.SetBounds(630, 392, 80, 26)
        Me.btnCerrar.Text = "Close"
        Dim etiquetas(,) As Object = {{"Country:", 12, 15}, {"Baskets of the country", 12, 44}, {"Models of the basket", 370, 44},
            {"Brand", 12, 273}, {"Model", 12, 299}, {"Basket", 12, 325}, {"ID (0 = model)", 370, 273}, {"Brand(s)", 370, 299}, {"Model(s)", 370, 325}}
        For i As Integer = 0 To etiquetas.GetUpperBound(0)
            Me.Controls.Add(New LabelControl With {.Text = etiquetas(i, 0), .AutoSize = True, .Location = New Point(etiquetas(i, 1), etiquetas(i, 2))})
        Next
        Me.AutoScaleDimensions = New SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = AutoScaleMode.Font
        Me.CancelButton = Me.btnCerrar
        Me.ClientSize = New Size(722, 430)
        Me.Controls.AddRange(New Control() {Me.cboPais, Me.lstBaskets, Me.txtMarca, Me.txtModelo, Me.txtBasket, Me.btnAddBasket, Me.btnEditBasket, Me.btnDeleteBasket,
            Me.lstModelos, Me.txtId, Me.txtModMarca, Me.txtModModelo, Me.btnAddModelo, Me.btnEditModelo, Me.btnDeleteModelo, Me.btnCerrar})
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmBaskets"
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Text = "Baskets administration"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub
    ''' <summary>
    ''' Declared WithEvents so that the Handles clauses of the other part of the class bind to these
    ''' controls.
    ''' </summary>
    Friend WithEvents cboPais As ComboBoxEdit
    Friend WithEvents lstBaskets As ListBoxControl
    Friend WithEvents lstModelos As ListBoxControl
    Friend WithEvents txtMarca As TextEdit
    Friend WithEvents txtModelo As TextEdit
    Friend WithEvents txtBasket As TextEdit
    Friend WithEvents txtId As TextEdit
    Friend WithEvents txtModMarca As TextEdit
    Friend WithEvents txtModModelo As TextEdit
    Friend WithEvents btnAddBasket As SimpleButton
    Friend WithEvents btnEditBasket As SimpleButton
    Friend WithEvents btnDeleteBasket As SimpleButton
    Friend WithEvents btnAddModelo As SimpleButton
    Friend WithEvents btnEditModelo As SimpleButton
    Friend WithEvents btnDeleteModelo As SimpleButton
    ''' <summary>
    ''' This button has no handler: it is the form's CancelButton with DialogResult Cancel, which
    ''' closes the dialog.
    ''' </summary>
    Friend WithEvents btnCerrar As SimpleButton
End Class
