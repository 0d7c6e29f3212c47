Imports DevExpress
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraPivotGrid

''' <summary>
''' Keeps named saved queries, grouped in folders, as rows of the usrConsultas table, and every
''' statement filters on the current UserInfo.IdUser and UserInfo.PassUser. On load the folder list
''' is filled, and clicking a folder fills the query list. The add, edit and delete buttons run SQL
''' through WebDs.MyReader and then reload or trim the lists. GrabarConsulta copies the current
''' frmSeleccion, VarProducto and VarCubo state into a single inserted row, and CargarConsulta reads
''' such a row back into UserInfo.consulta and pushes it into frmSeleccion's lists and the cube
''' panels. The shared cargando flag is raised while lists are refilled or a query is applied, and
''' lstCarpetas_Click does nothing while it is True.
''' </summary>
Public Class frmConsultas
    ''' <summary>
    ''' Set to True around list refills and while CargarConsulta applies a row. lstCarpetas_Click
    ''' returns at once while it is True, and both CargarConsulta exit paths reset it to False.
    ''' </summary>
    Dim cargando As Boolean = False
    ''' <summary>
    ''' Doubles every single quote so the value can sit inside a '...' SQL literal, for example
    ''' O'Neil becomes O''Neil. A Nothing value is returned unchanged. Every value placed in a WHERE
    ''' clause in this class goes through this function.
    ''' </summary>
    Private Function SqlText(value As String) As String
        If value Is Nothing Then Return value
        Return value.Replace("'", "''")
    End Function
    Private Sub frmConsultas_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' A single tooltip instance serves all six folder and query buttons. It shows after 500
        ' ms, stays for 5 s, and appears even when the form is inactive.
        Dim tp1 As ToolTip = New ToolTip()
        tp1.AutoPopDelay = 5000
        tp1.InitialDelay = 500
        tp1.ReshowDelay = 500
        tp1.ShowAlways = True
        ' définition de la couleur du texte du ToolTip1
        tp1.ForeColor = Color.SteelBlue
        ' définition de l'icône du  ToolTip() 
        tp1.ToolTipIcon = ToolTipIcon.Info
        ' définition du titre du ToolTip()
        tp1.ToolTipTitle = "360 Analyzer Tool"
        tp1.SetToolTip(btnAddCarpeta, "Add folder")
        tp1.SetToolTip(btnEditCarpeta, "Edit folder")
        tp1.SetToolTip(btnDeleteCarpeta, "Delete folder")
        tp1.SetToolTip(btnAddConsulta, "Add query")
        tp1.SetToolTip(btnEditConsulta, "Edit query")
        tp1.SetToolTip(btnDeleteConsulta, "Delete query")
        ' Fills the folder list first, so the deselect calls below only act on lists that hold
        ' items.
        CargarConsultasUsuario()
        If lstCarpetas.Items.Count > 0 Then lstCarpetas.SetSelected(0, False)
        If lstConsultas.Items.Count > 0 Then lstConsultas.SetSelected(0, False)
    End Sub
    ''' <summary>
    ''' Clears both lists and both name boxes. It then loads the distinct folder names of this
    ''' user's rows in sorted order, because GROUP BY CARPETA removes duplicates. If the user has no
    ''' rows, both lists stay empty. Errors are shown in a message box and leave the lists cleared.
    ''' </summary>
    Private Sub CargarConsultasUsuario()

        lstCarpetas.Items.Clear()
        lstConsultas.Items.Clear()
        Dim sql As String = "select CARPETA from usrConsultas where "
        sql = sql & "IDUSER='" & SqlText(UserInfo.IdUser) & "' AND PASSUSER='" & SqlText(UserInfo.PassUser) & "' "
        sql = sql + " group by CARPETA order by CARPETA"
        txtCarpeta.Text = ""
        txtConsulta.Text = ""
        Try
            Dim ds1 As DataSet = New DataSet()
            ' With True as the second argument, the result is read as a DataSet whose rows are in
            ' the table named "Table". Calls with False below discard the result.
            ds1 = WebDs.MyReader(sql, True, "WEBDS_KEY_PLACEHOLDER", "Table")
            If ds1.Tables("Table").Rows.Count > 0 Then
                ' Raised while the folder list is being refilled so that lstCarpetas_Click ignores
                ' the change, and lowered after EndUpdate.
                cargando = True
                lstCarpetas.BeginUpdate()
                lstCarpetas.Items.Clear()
                For i As Integer = 0 To ds1.Tables("Table").Rows.Count - 1
                    lstCarpetas.Items.Add(ds1.Tables("Table").Rows(i)(0).ToString)
                Next
                lstCarpetas.EndUpdate()
                cargando = False
            End If
        Catch ex As Exception
            XtraMessageBox.Show("Error getting query: " & vbCrLf & ex.Message, "360 Analyzer Tool", MessageBoxButtons.OK)
        End Try

    End Sub
    ''' <summary>
    ''' Only adds the name to the on-screen list and writes nothing to the table. Folders are
    ''' derived from query rows, so a new folder appears in the next load only after a query has
    ''' been saved into it. A name that is already in the list is added again.
    ''' </summary>
    Private Sub btnAddCarpeta_Click(sender As Object, e As EventArgs) Handles btnAddCarpeta.Click
        If txtCarpeta.Text = "" Then
            MsgBox("You must enter a folder name", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "360 Analyzer Tool")
            Exit Sub
        End If
        ' Rejects names containing any of < > / or \. An empty name was already refused above.
        If txtCarpeta.Text.IndexOf("<") <> -1 Or txtCarpeta.Text.IndexOf(">") <> -1 Or txtCarpeta.Text.IndexOf("/") <> -1 Or txtCarpeta.Text.IndexOf("\") <> -1 Then
            MsgBox("You must enter a folder name without prohibited characters", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "360 Analyzer Tool")
            Exit Sub
        End If
        lstCarpetas.Items.Add(txtCarpeta.Text)
    End Sub
    ''' <summary>
    ''' Checks only for prohibited characters. The empty-name check happens in GrabarConsulta, and
    ''' only when no query is selected in lstConsultas.
    ''' </summary>
    Private Sub btnAddConsulta_Click(sender As Object, e As EventArgs) Handles btnAddConsulta.Click
        If txtConsulta.Text.IndexOf("<") <> -1 Or txtConsulta.Text.IndexOf(">") <> -1 Or txtConsulta.Text.IndexOf("/") <> -1 Or txtConsulta.Text.IndexOf("\") <> -1 Then
            MsgBox("You must enter a query name without prohibited characters", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "360 Analyzer Tool")
            Exit Sub
        End If


        GrabarConsulta()
    End Sub
    ''' <summary>
    ''' Exactly one folder must be selected. If a query is selected in lstConsultas, its name is
    ''' used and txtConsulta is ignored, so saving while a query is selected rewrites that query.
    ''' The row is written with delete-then-insert, and the form closes after a successful insert.
    ''' </summary>
    Sub GrabarConsulta()
        If lstCarpetas.SelectedItems.Count <> 1 Then
            MsgBox("You must select a folder", MsgBoxStyle.Exclamation, "360 Analyzer Tool")
            Return
        End If
        Dim carpeta As String = lstCarpetas.Items(lstCarpetas.SelectedIndex).ToString
        Dim name As String
        If lstConsultas.SelectedItems.Count = 1 Then
            name = lstConsultas.Items(lstConsultas.SelectedIndex).ToString
        Else
            If txtConsulta.Text = "" Then
                MsgBox("You must enter a query name", MsgBoxStyle.Exclamation, "360 Analyzer Tool")
                Return
            End If
            name = txtConsulta.Text
        End If
        ' Both frmSeleccion checks run before the four period lists are tested, because every
        ' later value is read from frmSeleccion and the global selections.
        frmSeleccion.ComprobarSelectores()
        frmSeleccion.ComprobarCubo()
        Try
            ' All four period lists (year and month, from and to) must each have a selection.
            ' Their SelectedItem values are dereferenced in the insert below.
            If frmSeleccion.Dev_LstAñoDesde.SelectedItems.Count = 0 Or frmSeleccion.Dev_LstAñoHasta.SelectedItems.Count = 0 Or frmSeleccion.Dev_LstMesDesde.SelectedItems.Count = 0 Or frmSeleccion.Dev_LstMesHasta.SelectedItems.Count = 0 Then
                MsgBox("A selection time is missing", MsgBoxStyle.Critical, "360 Analyzer Tool")
                Exit Sub
            End If
            Dim sql As String = "Select * from usrConsultas WHERE " &
            "CARPETA='" & SqlText(carpeta) & "' AND NOMBRE='" & SqlText(name) & "' AND IDUSER='" & SqlText(UserInfo.IdUser) & "' " &
            "AND PASSUSER='" & SqlText(UserInfo.PassUser) & "' "
            Dim ds1 As DataSet = New DataSet()
            ds1 = WebDs.MyReader(sql, True, "WEBDS_KEY_PLACEHOLDER", "Table")
            ' A row with the same folder and name already exists. Yes deletes it so the insert
            ' below replaces it. No, the default button, returns without saving anything.
            If ds1.Tables("Table").Rows.Count > 0 Then
                If XtraMessageBox.Show("A query with the same name already exists in the same folder, " & vbCrLf &
                                       "do you want to update the query?", "360 Analyzer Tool", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                    sql = "DELETE FROM usrConsultas WHERE IDUSER='" & SqlText(UserInfo.IdUser) & "' AND CARPETA='" & SqlText(carpeta) & "' AND " &
                     "NOMBRE='" & SqlText(name) & "' AND PASSUSER='" & SqlText(UserInfo.PassUser) & "' "
                    WebDs.MyReader(sql, False, "WEBDS_KEY_PLACEHOLDER", "Table")
                Else
                    Return
                End If
            End If
            ' Rebuilds the country list as quoted display names. For example, Var_Pais "'A','B'"
            ' splits into "'A'" and "'B'". Each item is stripped of its quotes and passed through
            ' GetNombrePais, then requoted, giving "'nameA','nameB'".
            Dim paises As String = ""
            Dim mispaises As String() = VarProducto.Var_Pais.Split(","c)
            For i As Integer = 0 To mispaises.Length - 1
                If paises.Length > 0 Then paises = paises & ","
                paises = paises & "'" & GetNombrePais(mispaises(i).Replace("'", "")) & "'"
            Next

            sql = "insert into usrConsultas "
            sql = sql & "(IDUSER,PASSUSER,CARPETA,NOMBRE,ANODESDE,MESDESDE,ANOHASTA,MESHASTA,SHOWALL,"
            sql = sql & "TIPOS_PROMOCION,PAISES,SEGMENTOS,MARCAS,MODELOS,BODYTYPE,FUEL,PUERTAS,TRACCION,"
            sql = sql & "MODELYEAR,CO2,CC,CV,CAMBIO,PLAZAS,NUM_VELOCIDADES,ACABADOS,VERSIONES,"
            sql = sql & "CUBOV,CUBOH,CUBOF,CUBOM,BELOWTHELINE,POUNDS,TARGETS) "
            sql = sql & "values ("
            sql = sql & "'" & SqlText(UserInfo.IdUser) & "',"
            sql = sql & "'" & SqlText(UserInfo.PassUser) & "',"
            sql = sql & "'" & SqlText(carpeta) & "',"
            sql = sql & "'" & SqlText(name) & "',"
            sql = sql & "'" & SqlText(frmSeleccion.Dev_LstAñoDesde.SelectedItem.ToString) & "',"
            sql = sql & "'" & SqlText(frmSeleccion.Dev_LstMesDesde.SelectedItem.ToString) & "',"
            sql = sql & "'" & SqlText(frmSeleccion.Dev_LstAñoHasta.SelectedItem.ToString) & "',"
            sql = sql & "'" & SqlText(frmSeleccion.Dev_LstMesHasta.SelectedItem.ToString) & "',"
            ' The Boolean is stored as 1 or 0.
            sql = sql & Convert.ToInt32(VarProducto.ShowAll) & ","
            ' List values swap single quotes for double quotes (Chr(34)) instead of doubling them,
            ' so the literal holds no single quote. CargarConsulta swaps them back. For example,
            ' 'nameA','nameB' is stored as "nameA","nameB".
            sql = sql & "'" & Replace(VarProducto.Var_Promocion, "'", Chr(34)) & "',"
            sql = sql & "'" & Replace(paises, "'", Chr(34)) & "',"
            sql = sql & "'" & Replace(VarProducto.Var_Segmento, "'", Chr(34)) & "',"
            sql = sql & "'" & Replace(VarProducto.Var_Marca, "'", Chr(34)) & "',"
            sql = sql & "'" & Replace(VarProducto.Var_Modelo, "'", Chr(34)) & "',"
            sql = sql & "'" & Replace(VarProducto.Var_BodyType, "'", Chr(34)) & "',"
            sql = sql & "'" & Replace(VarProducto.Var_Fuel, "'", Chr(34)) & "',"
            sql = sql & "'" & Replace(VarProducto.Var_Puertas, "'", Chr(34)) & "',"
            sql = sql & "'" & Replace(VarProducto.Var_Traccion, "'", Chr(34)) & "',"
            sql = sql & "'" & Replace(VarProducto.Var_ModelYear, "'", Chr(34)) & "',"
            sql = sql & "'" & Replace(VarProducto.Var_Co2, "'", Chr(34)) & "',"
            sql = sql & "'" & Replace(VarProducto.Var_CC, "'", Chr(34)) & "',"
            sql = sql & "'" & Replace(VarProducto.Var_CV, "'", Chr(34)) & "',"
            sql = sql & "'" & Replace(VarProducto.Var_Cambio, "'", Chr(34)) & "',"
            sql = sql & "'" & Replace(VarProducto.Var_Plazas, "'", Chr(34)) & "',"
            sql = sql & "'" & Replace(VarProducto.Var_Velocidades, "'", Chr(34)) & "',"
            sql = sql & "'" & Replace(VarProducto.Var_Acabados, "'", Chr(34)) & "',"
            sql = sql & "'" & Replace(VarProducto.Var_Versiones, "'", Chr(34)) & "',"
            sql = sql & "'" & Replace(VarCubo.VarCuboV, "'", Chr(34)) & "',"
            sql = sql & "'" & Replace(VarCubo.VarCuboH, "'", Chr(34)) & "',"
            sql = sql & "'" & Replace(VarCubo.VarCuboF, "'", Chr(34)) & "',"
            sql = sql & "'" & Replace(VarCubo.VarCuboM, "'", Chr(34)) & "',"
            ' The caption text of BarBelow is stored as-is, and CargarConsulta writes it back to
            ' the same caption.
            sql = sql & "'" & Replace(frmSeleccion.BarBelow.Caption, "'", Chr(34)) & "',"
            ' Stored as 1 or 0 from the Pounds check box.
            sql = sql & Convert.ToInt32(frmSeleccion.chkPounds.Checked) & ","
            sql = sql & "'" & Replace(VarProducto.Var_Targets, "'", Chr(34)) & "')"
            WebDs.MyReader(sql, False, "WEBDS_KEY_PLACEHOLDER", "Table")
            MsgBox("Query save correctly", MsgBoxStyle.Information, "360 Analyzer Tool")
            ' The form closes only after the insert returned without an exception. Any failure
            ' above lands in the catch block, and the form stays open.
            Me.Close()
        Catch ex As Exception
            XtraMessageBox.Show("Error saving query: " & vbCrLf & ex.Message, "360 Analyzer Tool", MessageBoxButtons.OK)
        End Try
    End Sub
    ''' <summary>
    ''' Renames a folder by setting CARPETA on every row of this user that has the selected folder
    ''' name, then reloads both lists through CargarConsultasUsuario. That reload clears the query
    ''' list and the selection.
    ''' </summary>
    Private Sub btnEditCarpeta_Click(sender As Object, e As EventArgs) Handles btnEditCarpeta.Click
        If lstCarpetas.SelectedItems.Count = 0 Then
            MsgBox("You must select a folder", MsgBoxStyle.Exclamation, "360 Analyzer Tool")
            Exit Sub
        End If
        If txtCarpeta.Text = "" Then
            MsgBox("You must enter a folder name", MsgBoxStyle.Exclamation, "360 Analyzer Tool")
            Exit Sub
        End If
        Dim sql As String = "UPDATE usrConsultas  SET CARPETA='" & SqlText(txtCarpeta.Text) & "' WHERE IDUSER='" & SqlText(UserInfo.IdUser) & "' " _
                             & " AND PASSUSER='" & SqlText(UserInfo.PassUser) & "' AND CARPETA='" & SqlText(lstCarpetas.SelectedItem) & "'"

        Try
            WebDs.MyReader(sql, False, "WEBDS_KEY_PLACEHOLDER", "Table")
            CargarConsultasUsuario()
        Catch ex As Exception
            XtraMessageBox.Show("Error deleting query: " & vbCrLf & ex.Message, "360 Analyzer Tool", MessageBoxButtons.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Renames a single query in place. It needs a selected folder, exactly one selected query and
    ''' a non-empty new name. The UPDATE matches the old folder and name, and the lists are then
    ''' reloaded from the table.
    ''' </summary>
    Private Sub btnEditConsulta_Click(sender As Object, e As EventArgs) Handles btnEditConsulta.Click
        If lstCarpetas.SelectedItems.Count = 0 Then
            MsgBox("You must select a folder", MsgBoxStyle.Exclamation, "360 Analyzer Tool")
            Exit Sub
        End If
        If lstConsultas.SelectedItems.Count <> 1 Then
            MsgBox("You must select a query", MsgBoxStyle.Exclamation, "360 Analyzer Tool")
            Exit Sub
        End If
        If txtConsulta.Text = "" Then
            MsgBox("You must enter a query name", MsgBoxStyle.Exclamation, "360 Analyzer Tool")
            Return
        End If

        Dim sql As String = "UPDATE usrConsultas  SET NOMBRE='" & SqlText(txtConsulta.Text) & "' WHERE IDUSER='" & SqlText(UserInfo.IdUser) & "' " _
                             & " AND PASSUSER='" & SqlText(UserInfo.PassUser) & "' AND CARPETA='" & SqlText(lstCarpetas.SelectedItem) & "'" _
                             & " AND NOMBRE='" & SqlText(lstConsultas.SelectedItem) & "'"

        Try
            WebDs.MyReader(sql, False, "WEBDS_KEY_PLACEHOLDER", "Table")
            CargarConsultasUsuario()
        Catch ex As Exception
            XtraMessageBox.Show("Error deleting query: " & vbCrLf & ex.Message, "360 Analyzer Tool", MessageBoxButtons.OK)
        End Try
    End Sub
    ''' <summary>
    ''' Deleting a folder removes every query row of this user in that folder, after a confirmation
    ''' whose default button is No.
    ''' </summary>
    Private Sub btnDeleteCarpeta_Click(sender As Object, e As EventArgs) Handles btnDeleteCarpeta.Click
        If lstCarpetas.SelectedItems.Count = 0 Then
            MsgBox("You must select a folder", MsgBoxStyle.Exclamation, "360 Analyzer Tool")
            Exit Sub
        End If
        If XtraMessageBox.Show("If you delete the folder, all its querys will be deleted..., " & vbCrLf &
            "are you sure you want to delete the folder?", "360 Analyzer Tool", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
            Dim carpeta As String = lstCarpetas.Items(lstCarpetas.SelectedIndex).ToString
            Dim sql As String = "DELETE from usrConsultas WHERE IDUSER='" & SqlText(UserInfo.IdUser) & "' and  CARPETA='" & SqlText(carpeta) & "' AND PASSUSER='" & SqlText(UserInfo.PassUser) & "'"
            Try
                WebDs.MyReader(sql, False, "WEBDS_KEY_PLACEHOLDER", "Table")
                ' The folder is removed from the list only after the DELETE returned without an
                ' exception, so the list still shows it if the call failed.
                lstCarpetas.Items.RemoveAt(lstCarpetas.SelectedIndex)
            Catch ex As Exception
                XtraMessageBox.Show("Error deleting folder: " & vbCrLf & ex.Message, "360 Analyzer Tool", MessageBoxButtons.OK)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Deletes the one row matching the selected folder and query after a confirmation whose
    ''' default button is No. On success only that list entry is removed, and the table is not read
    ''' again.
    ''' </summary>
    Private Sub btnDeleteConsulta_Click(sender As Object, e As EventArgs) Handles btnDeleteConsulta.Click
        If lstCarpetas.SelectedItems.Count = 0 Then
            MsgBox("You must select a folder", MsgBoxStyle.Exclamation, "360 Analyzer Tool")
            Exit Sub
        End If
        Dim carpeta As String = lstCarpetas.SelectedItem.ToString
        Dim consulta As String
        If lstConsultas.SelectedItems.Count = 1 Then
            consulta = lstConsultas.SelectedItem.ToString
        Else
            MsgBox("You must select a query", MsgBoxStyle.Exclamation, "360 Analyzer Tool")
            Exit Sub
        End If
        If XtraMessageBox.Show("Are you sure do you want to delete the query?", "360 Analyzer Tool", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
            Dim sql As String = "DELETE from usrConsultas WHERE IDUSER='" & SqlText(UserInfo.IdUser) & "' and CARPETA='" & SqlText(carpeta) & "' And NOMBRE ='" & SqlText(consulta) & "' AND PASSUSER='" & SqlText(UserInfo.PassUser) & "'"
            Try
                WebDs.MyReader(sql, False, "WEBDS_KEY_PLACEHOLDER", "Table")
                lstConsultas.Items.RemoveAt(lstConsultas.SelectedIndex)
            Catch ex As Exception
                XtraMessageBox.Show("Error deleting query: " & vbCrLf & ex.Message, "360 Analyzer Tool", MessageBoxButtons.OK)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Blanks every field of UserInfo.consulta. CargarConsulta calls it after reading, so if no row
    ''' matched, every field is left empty.
    ''' </summary>
    Private Sub BorrarRegistroConsultausuario()
        UserInfo.consulta.ANODESDE = ""
        UserInfo.consulta.MESDESDE = ""
        UserInfo.consulta.ANOHASTA = ""
        UserInfo.consulta.MESHASTA = ""
        UserInfo.consulta.PAISES = ""
        UserInfo.consulta.TIPOS_PROMOCION = ""
        UserInfo.consulta.SHOWALL = ""
        UserInfo.consulta.SEGMENTO = ""
        UserInfo.consulta.MARCA = ""
        UserInfo.consulta.MODELO = ""
        UserInfo.consulta.BODYTYPE = ""
        UserInfo.consulta.FUEL = ""
        UserInfo.consulta.NUMPUERTAS = ""
        UserInfo.consulta.TRACCION = ""
        UserInfo.consulta.MODELYEAR = ""
        UserInfo.consulta.CO2 = ""
        UserInfo.consulta.CC = ""
        UserInfo.consulta.CV = ""
        UserInfo.consulta.CAMBIO = ""
        UserInfo.consulta.PLAZAS = ""
        UserInfo.consulta.VELOCIDADES = ""
        UserInfo.consulta.ACABADOS = ""
        UserInfo.consulta.VERSIONES = ""
        UserInfo.consulta.CUBOV = ""
        UserInfo.consulta.CUBOH = ""
        UserInfo.consulta.CUBOF = ""
        UserInfo.consulta.CUBOM = ""
        UserInfo.consulta.BELOWTHELINE = ""
        UserInfo.consulta.POUNDS = ""
        UserInfo.consulta.TARGETS = ""

    End Sub
    ''' <summary>
    ''' Public entry that applies a saved query to frmSeleccion. esBatch, indice and total only
    ''' change the final progress text, for example "Exporting query 3 de 10". The steps are: reset
    ''' the selection window, read the row, blank UserInfo.consulta, copy the columns into it, then
    ''' push each value into its list or cube panel. The cube is collapsed and shown whether or not
    ''' the read succeeded.
    ''' </summary>
    Sub CargarConsulta(carpeta As String, consulta As String, Optional esBatch As Boolean = False, Optional indice As Integer = 0, Optional total As Integer = 0)
        frmSeleccion.InicializarVentana()
        PerformStep("Getting query...")
        Cursor.Current = Cursors.WaitCursor
        ' All four key columns must match, so a folder and name that belong to another user return
        ' no row.
        Dim sql As String = "SELECT * from usrConsultas WHERE IDUSER='" & SqlText(UserInfo.IdUser) & "' AND CARPETA='" & SqlText(carpeta) & "' AND NOMBRE='" & SqlText(consulta) & "' " _
            & "AND PASSUSER='" & SqlText(UserInfo.PassUser) & "' "
        Try
            Dim ds As DataSet = New DataSet()
            ds = WebDs.MyReader(sql, True, "WEBDS_KEY_PLACEHOLDER", "Table")
            PerformStep("Getting query...")
            Cursor.Current = Cursors.WaitCursor
            BorrarRegistroConsultausuario()
            PerformStep("Getting query...")
            Cursor.Current = Cursors.WaitCursor
            If ds.Tables("Table").Rows.Count > 0 Then

                ' Each column is copied with double quotes turned back into single quotes. This
                ' reverses the replacement GrabarConsulta applies, so "nameA","nameB" becomes
                ' 'nameA','nameB' again.
                UserInfo.consulta.ANODESDE = Replace(ds.Tables("Table").Rows(0)("ANODESDE").ToString, Chr(34), "'")
                UserInfo.consulta.MESDESDE = Replace(ds.Tables("Table").Rows(0)("MESDESDE").ToString, Chr(34), "'")
                UserInfo.consulta.ANOHASTA = Replace(ds.Tables("Table").Rows(0)("ANOHASTA").ToString, Chr(34), "'")
                UserInfo.consulta.MESHASTA = Replace(ds.Tables("Table").Rows(0)("MESHASTA").ToString, Chr(34), "'")
                UserInfo.consulta.SHOWALL = Replace(ds.Tables("Table").Rows(0)("SHOWALL").ToString, Chr(34), "'")
                UserInfo.consulta.TIPOS_PROMOCION = Replace(ds.Tables("Table").Rows(0)("TIPOS_PROMOCION").ToString, Chr(34), "'")
                UserInfo.consulta.PAISES = Replace(ds.Tables("Table").Rows(0)("PAISES"), Chr(34), "'")
                UserInfo.consulta.SEGMENTO = Replace(ds.Tables("Table").Rows(0)("SEGMENTOS").ToString, Chr(34), "'")
                UserInfo.consulta.MARCA = Replace(ds.Tables("Table").Rows(0)("MARCAS").ToString, Chr(34), "'")
                UserInfo.consulta.MODELO = Replace(ds.Tables("Table").Rows(0)("MODELOS").ToString, Chr(34), "'")
                UserInfo.consulta.BODYTYPE = Replace(ds.Tables("Table").Rows(0)("BODYTYPE").ToString, Chr(34), "'")
                UserInfo.consulta.FUEL = Replace(ds.Tables("Table").Rows(0)("FUEL").ToString, Chr(34), "'")
                UserInfo.consulta.NUMPUERTAS = Replace(ds.Tables("Table").Rows(0)("PUERTAS").ToString, Chr(34), "'")
                UserInfo.consulta.TRACCION = Replace(ds.Tables("Table").Rows(0)("TRACCION"), Chr(34), "'")
                UserInfo.consulta.MODELYEAR = Replace(ds.Tables("Table").Rows(0)("MODELYEAR").ToString, Chr(34), "'")
                UserInfo.consulta.CO2 = Replace(ds.Tables("Table").Rows(0)("CO2").ToString, Chr(34), "'")
                UserInfo.consulta.CC = Replace(ds.Tables("Table").Rows(0)("CC").ToString, Chr(34), "'")
                UserInfo.consulta.CV = Replace(ds.Tables("Table").Rows(0)("CV").ToString, Chr(34), "'")
                UserInfo.consulta.CAMBIO = Replace(ds.Tables("Table").Rows(0)("CAMBIO").ToString, Chr(34), "'")
                UserInfo.consulta.PLAZAS = Replace(ds.Tables("Table").Rows(0)("PLAZAS").ToString, Chr(34), "'")
                UserInfo.consulta.VELOCIDADES = Replace(ds.Tables("Table").Rows(0)("NUM_VELOCIDADES").ToString, Chr(34), "'")
                UserInfo.consulta.ACABADOS = Replace(ds.Tables("Table").Rows(0)("ACABADOS").ToString, Chr(34), "'")
                UserInfo.consulta.VERSIONES = Replace(ds.Tables("Table").Rows(0)("VERSIONES").ToString, Chr(34), "'")
                UserInfo.consulta.CUBOV = Replace(ds.Tables("Table").Rows(0)("CUBOV").ToString, Chr(34), "'")
                UserInfo.consulta.CUBOH = Replace(ds.Tables("Table").Rows(0)("CUBOH").ToString, Chr(34), "'")
                UserInfo.consulta.CUBOF = Replace(ds.Tables("Table").Rows(0)("CUBOF").ToString, Chr(34), "'")
                UserInfo.consulta.CUBOM = Replace(ds.Tables("Table").Rows(0)("CUBOM").ToString, Chr(34), "'")
                UserInfo.consulta.BELOWTHELINE = Replace(ds.Tables("Table").Rows(0)("BELOWTHELINE").ToString, Chr(34), "'")
                UserInfo.consulta.POUNDS = Replace(ds.Tables("Table").Rows(0)("POUNDS").ToString, Chr(34), "'")
                UserInfo.consulta.TARGETS = Replace(ds.Tables("Table").Rows(0)("TARGETS").ToString, Chr(34), "'")
                ' The table is no longer needed once every field has been copied into
                ' UserInfo.consulta.
                ds.Tables.Clear()

                ' The four period lists are loaded before cargando is raised.
                ' CargarObjetoFromConsulta only selects their existing entries and does not
                ' replace them.
                CargarObjetoFromConsulta(frmSeleccion.Dev_LstAñoDesde, UserInfo.consulta.ANODESDE)
                CargarObjetoFromConsulta(frmSeleccion.Dev_LstMesDesde, UserInfo.consulta.MESDESDE)
                CargarObjetoFromConsulta(frmSeleccion.Dev_LstAñoHasta, UserInfo.consulta.ANOHASTA)
                CargarObjetoFromConsulta(frmSeleccion.Dev_LstMesHasta, UserInfo.consulta.MESHASTA)
                cargando = True
                frmSeleccion.BarBelow.Caption = UserInfo.consulta.BELOWTHELINE
                frmSeleccion.chkPounds.Checked = Convert.ToBoolean(UserInfo.consulta.POUNDS)
                ' Each remaining list gets its stored items, and the next method replaces the
                ' list's items with them.
                CargarObjetoFromConsulta(frmSeleccion.Dev_LstPromociones, UserInfo.consulta.TIPOS_PROMOCION)
                CargarObjetoFromConsulta(frmSeleccion.Dev_LstPais, UserInfo.consulta.PAISES)
                CargarObjetoFromConsulta(frmSeleccion.Dev_LstSegmento, UserInfo.consulta.SEGMENTO)
                CargarObjetoFromConsulta(frmSeleccion.Dev_LstMarca, UserInfo.consulta.MARCA)
                CargarObjetoFromConsulta(frmSeleccion.Dev_LstModelo, UserInfo.consulta.MODELO)
                CargarObjetoFromConsulta(frmSeleccion.Dev_LstBodyType, UserInfo.consulta.BODYTYPE)
                CargarObjetoFromConsulta(frmSeleccion.Dev_LstFuel, UserInfo.consulta.FUEL)
                CargarObjetoFromConsulta(frmSeleccion.Dev_LstPuertas, UserInfo.consulta.NUMPUERTAS)
                CargarObjetoFromConsulta(frmSeleccion.Dev_LstTraccion, UserInfo.consulta.TRACCION)
                CargarObjetoFromConsulta(frmSeleccion.Dev_LstModelYear, UserInfo.consulta.MODELYEAR)
                CargarObjetoFromConsulta(frmSeleccion.Dev_LstCo2, UserInfo.consulta.CO2)
                CargarObjetoFromConsulta(frmSeleccion.Dev_LstCC, UserInfo.consulta.CC)
                CargarObjetoFromConsulta(frmSeleccion.Dev_LstCV, UserInfo.consulta.CV)
                CargarObjetoFromConsulta(frmSeleccion.Dev_LstCambio, UserInfo.consulta.CAMBIO)
                CargarObjetoFromConsulta(frmSeleccion.Dev_LstPlazas, UserInfo.consulta.PLAZAS)
                CargarObjetoFromConsulta(frmSeleccion.Dev_LstVelocidades, UserInfo.consulta.VELOCIDADES)
                CargarObjetoFromConsulta(frmSeleccion.Dev_LstAcabados, UserInfo.consulta.ACABADOS)
                CargarObjetoFromConsulta(frmSeleccion.Dev_LstVersion, UserInfo.consulta.VERSIONES)
                CargarObjetoFromConsulta(frmSeleccion.Dev_LstTargets, UserInfo.consulta.TARGETS)
                frmSeleccion.BarChkMostrarTodas.EditValue = Convert.ToBoolean(UserInfo.consulta.SHOWALL)
                ' These calls use the panel overload, which moves each stored field into the named
                ' cube area through frmSeleccion.IC.
                CargarObjetoFromConsulta(InicioCubo.Panel.CuboVertical, UserInfo.consulta.CUBOV)
                CargarObjetoFromConsulta(InicioCubo.Panel.CuboHorizontal, UserInfo.consulta.CUBOH)
                CargarObjetoFromConsulta(InicioCubo.Panel.CuboFiltros, UserInfo.consulta.CUBOF)
                CargarObjetoFromConsulta(InicioCubo.Panel.CuboMedidas, UserInfo.consulta.CUBOM)
                ' Runs after every list and panel has been set, so the check sees the fully
                ' restored selection.
                frmSeleccion.ComprobarSelectores()
                Dim micarga As New List(Of String)
                micarga.Add(frmSeleccion.Dev_LstMesDesde.SelectedItem.ToString)
                micarga.Add(frmSeleccion.Dev_LstAñoDesde.SelectedItem.ToString)
                micarga.Add(frmSeleccion.Dev_LstMesHasta.SelectedItem.ToString)
                micarga.Add(frmSeleccion.Dev_LstAñoHasta.SelectedItem.ToString)
                cargando = False
            End If
        Catch ex As Exception
            cargando = False
            XtraMessageBox.Show("Error getting query: " & vbCrLf & ex.Message, "360 Analyzer Tool", MessageBoxButtons.OK)
            ' After an error the cube is still made visible before the common tail below.
            frmSeleccion.IC.Visible = True
        End Try
        ' Runs on every path, including when no row was found or an exception occurred.
        frmSeleccion.IC.ColapsarCubo()
        If esBatch Then
            PerformStep("Exporting query " & indice & " de " & total)
            Cursor.Current = Cursors.WaitCursor
        Else
            PerformStep("Getting query...")
            Cursor.Current = Cursors.WaitCursor
        End If
        frmSeleccion.IC.Visible = True
        cargando = False
        Cursor.Current = Cursors.Default
    End Sub
    ''' <summary>
    ''' Clears the list's selection first. The stored string comes in one of two formats. If it does
    ''' not start with a quote, it is split on commas, so "2019,2020" gives 2019 and 2020. If it
    ''' starts with a quote, it is split on "','" after the outer quotes are removed, so "'A,
    ''' Inc','B'" gives "A, Inc" and B, and a comma inside an item survives. The ABCDEFGHIJ marker
    ''' stands in for the separator so that Split can take a single token.
    ''' </summary>
    Sub CargarObjetoFromConsulta(ByRef lst As ListBoxControl, items As String, Optional soloId As Boolean = False)
        Dim item As String = ""
        For i As Integer = 0 To lst.ItemCount - 1
            lst.SetSelected(i, False)
        Next
        ' In Visual Basic an empty string compares equal to Nothing, so both Nothing and "" skip
        ' the block. The list then keeps its items and only has its selection cleared.
        If items <> Nothing Then
            If items.Length <> 0 Then
                If items.Substring(0, 1) <> "'" Then
                    items = items.Replace(",", "ABCDEFGHIJ")
                Else
                    items = items.Replace("','", "ABCDEFGHIJ")
                    If items.Substring(0, 1) = "'" Then
                        items = items.Substring(1, items.Length - 1)
                    End If
                    If items.Substring(items.Length - 1, 1) = "'" Then
                        items = items.Substring(0, items.Length - 1)
                    End If
                End If
                Dim micarga() As String = Split(items, "ABCDEFGHIJ")
                lst.BeginUpdate()
                ' For the four period lists, matched by control name, the existing entries are
                ' kept and only reselected. Every other list has its items replaced by the stored
                ' values.
                If InStr("Dev_LstAñoDesde,Dev_LstMesDesde,Dev_LstAñoHasta,Dev_LstMesHasta", lst.Name) = 0 Then
                    lst.Items.Clear()
                Else
                    For i As Integer = 0 To lst.ItemCount - 1
                        lst.SetSelected(i, False)
                    Next
                End If
                For Each item In micarga
                    If InStr("Dev_LstAñoDesde,Dev_LstMesDesde,Dev_LstAñoHasta,Dev_LstMesHasta", lst.Name) = 0 Then
                        lst.Items.Add(item)
                    End If
                    ' FindStringExact returns the first exact match, so among duplicate entries
                    ' only the first is selected. Values missing from a period list select
                    ' nothing.
                    Dim indice As Integer = lst.FindStringExact(item)
                    If indice >= 0 Then lst.SetSelected(indice, True)
                Next
                lst.EndUpdate()
            End If
        End If
    End Sub

    ''' <summary>
    ''' The quoted form is flattened to a plain comma list, so "'Brand','Model'" becomes Brand,Model
    ''' and then splits into two items. Here an item cannot contain a comma. The measures panel goes
    ''' through MoverMedida, and every other panel goes through MoverDimension with that panel.
    ''' </summary>
    Sub CargarObjetoFromConsulta(cubo As InicioCubo.Panel, items As String)
        Dim item As String = ""
        If items <> Nothing Then
            If items.Length <> 0 Then
                items = Replace(items, "','", ",")
                If items.Substring(0, 1) = "'" Then
                    items = items.Substring(1, items.Length - 1)
                End If
                If items.Substring(items.Length - 1, 1) = "'" Then
                    items = items.Substring(0, items.Length - 1)
                End If
                Dim micarga() As String = Split(items, ",")
                For Each item In micarga
                    If cubo = InicioCubo.Panel.CuboMedidas Then
                        frmSeleccion.IC.MoverMedida(item)
                    Else
                        frmSeleccion.IC.MoverDimension(item, cubo)
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reloads the query list for the clicked folder and does nothing while cargando is True. The
    ''' list is emptied first, so it stays empty when no folder is selected, when the folder has no
    ''' rows, or when the read fails.
    ''' </summary>
    Private Sub lstCarpetas_Click(sender As Object, e As EventArgs) Handles lstCarpetas.Click
        If cargando = True Then Exit Sub
        lstConsultas.Items.Clear()
        If lstCarpetas.SelectedIndex = -1 Then Exit Sub
        Dim sql = "SELECT NOMBRE from usrConsultas where IDUSER='" & SqlText(UserInfo.IdUser) & "' AND CARPETA='" & SqlText(lstCarpetas.Items(lstCarpetas.SelectedIndex).ToString) & "' " _
                  & "AND PASSUSER='" & SqlText(UserInfo.PassUser) & "' order by NOMBRE"
        Try
            Dim ds1 As DataSet = New DataSet()
            ds1 = WebDs.MyReader(sql, True, "WEBDS_KEY_PLACEHOLDER", "Table")
            If ds1.Tables("Table").Rows.Count > 0 Then
                cargando = True
                lstConsultas.BeginUpdate()
                lstConsultas.Items.Clear()
                For i As Integer = 0 To ds1.Tables("Table").Rows.Count - 1
                    lstConsultas.Items.Add(ds1.Tables("Table").Rows(i)(0).ToString)
                Next
                lstConsultas.EndUpdate()
                ' Leaves the first query unselected. This matters because GrabarConsulta takes a
                ' selected query's name in place of the text box.
                lstConsultas.SetSelected(0, False)
                cargando = False
            End If
        Catch ex As Exception
            XtraMessageBox.Show("Error getting query: " & vbCrLf & ex.Message, "360 Analyzer Tool", MessageBoxButtons.OK)
        End Try
    End Sub


End Class
