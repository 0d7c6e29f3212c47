Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls

Imports DevExpress.XtraPivotGrid
Imports DevExpress.Utils
Imports DevExpress.XtraCharts
Imports DevExpress.Data.PivotGrid

Partial Public Class frmSeleccion
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Fills the promotion list and varPromos from a single call that sends two SELECT statements.
    ''' Both are limited to promotion types the user has rows for in usrAccessPromos and leave out
    ''' the same fixed codes. The first result set (Table) feeds Dev_LstPromociones in alphabetical
    ''' order, and the second (Table1) builds varPromos in CONF_ORDEN order.
    ''' </summary>
    Private Sub cargarPromociones()
        Dim strSQL As String = ""

        strSQL = "SELECT DISTINCT TIPO from (select conf_codigo as TIPO from promosim_zaltemex.dbo.Configuracion where CONF_TIPO_DATO='Tipo_Promocion') a,"
        ' Single quotes in IdUser are doubled so the value stays inside its SQL literal; a user
        ' O'Neil becomes 'O''Neil'.
        strSQL += " (SELECT dimmed FROM [dbo].[usrAccessPromos] where IdUser='" & Replace(UserInfo.IdUser, "'", "''") & "') ap "
        strSQL += " WHERE ap.dimmed=a.TIPO and TIPO not in ('MARFIX','MARVAR','MSDSC','MSBEST','NOPRO','DEMO','TEST')  order by 1"
        strSQL += " "
        ' The trailing space added above separates the two statements, and this second one is read
        ' back below as the table named Table1.
        strSQL += "SELECT CONF_CODIGO FROM [promosim_zaltemex].[dbo].[Configuracion],(SELECT dimmed FROM [dbo].[usrAccessPromos] where IdUser='" & Replace(UserInfo.IdUser, "'", "''") & "') ap  where ap.dimmed=[promosim_zaltemex].[dbo].[Configuracion].CONF_CODIGO and CONF_TIPO_DATO='Tipo_Promocion' and CONF_CODIGO not in ('MARFIX','MARVAR','MSDSC','MSBEST','NOPRO','DEMO','TEST') order by CONF_ORDEN"
        Dim ds As New System.Data.DataSet
        ds = WebDs.MyReader(strSQL, True, "SERVICE_KEY_PLACEHOLDER", "Table")

        With Dev_LstPromociones
            .Items.Clear

            If ds.Tables("Table").Rows.Count > 0 Then
                For I As Integer = 0 To ds.Tables("Table").Rows.Count - 1
                    .Items.Add(ds.Tables("Table").Rows(I).Item(0).ToString)
                Next
            End If

            ' Deselects the first item so the list opens with no promotion chosen.
            .SetSelected(0, False)
        End With

        varPromos = ""

        ' Builds a quoted list ready for an SQL IN clause; codes A and B give "'A','B',", and the
        ' trailing comma is trimmed afterwards to "'A','B'".
        For I As Integer = 0 To ds.Tables("Table1").Rows.Count - 1
            varPromos = String.Format("{0}'{1}',", varPromos, ds.Tables("Table1").Rows(I).Item(0))
        Next

        ' With no rows varPromos stays "", so the guard keeps Substring from being called with a
        ' negative length.
        If varPromos.Length > 0 Then varPromos = varPromos.Substring(0, varPromos.Length - 1)

    End Sub

    ''' <summary>
    ''' Users with accessCanales get every distinct segment of their product table in alphabetical
    ''' order. Other users get only the segments assigned to them in usrSegmentos that also exist in
    ''' SegmentosOlap, ordered by posseg. A failure is shown in a message box and not rethrown, so
    ''' InicializarVentana goes on to the next list.
    ''' </summary>
    Private Sub cargarSegmentos()
        Try

            Dim strSQL As New System.Text.StringBuilder

            If UserInfo.accessCanales Then
                strSQL.AppendLine("SELECT distinct SEGMENTO from " & UserInfo.tablaProducto & " ORDER BY 1")
            Else
                strSQL.AppendLine("SELECT Us.Segmento ")
                strSQL.AppendLine("FROM   dbo.usrSegmentos Us, ")
                strSQL.AppendLine("       SegmentosOlap s ")
                strSQL.AppendLine(String.Format("WHERE  iduser = '{0}' ", Replace(UserInfo.IdUser, "'", "''")))
                strSQL.AppendLine("       AND Us.segmento = s.segmento ")
                strSQL.AppendLine("ORDER  BY posseg ")
            End If

            Dim ds As New System.Data.DataSet
            ds = WebDs.MyReader(strSQL.ToString, True, "SERVICE_KEY_PLACEHOLDER", "Table")

            With Dev_LstSegmento
                .Items.Clear

                If ds.Tables("Table").Rows.Count > 0 Then
                    For I As Integer = 0 To ds.Tables("Table").Rows.Count - 1
                        .Items.Add(ds.Tables("Table").Rows(I).Item(0).ToString)
                    Next
                End If

                .SetSelected(0, False)
            End With


        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "360 Analyzer Tool")
        End Try

    End Sub

    ''' <summary>
    ''' The query returns ID_TARGET and TARGET. Only the TARGET text (column 1) goes into the list,
    ''' in ID_TARGET order.
    ''' </summary>
    Private Sub cargarTargets()
        Try

            Dim strSQL As New System.Text.StringBuilder

            strSQL.AppendLine("SELECT distinct ID_TARGET,TARGET FROM analyzing_promotions.dbo.[PROMOCIONES_TARGETS] order by ID_TARGET")

            Dim ds As New System.Data.DataSet
            ds = WebDs.MyReader(strSQL.ToString, True, "SERVICE_KEY_PLACEHOLDER", "Table")

            With Dev_LstTargets
                .Items.Clear

                If ds.Tables("Table").Rows.Count > 0 Then
                    For I As Integer = 0 To ds.Tables("Table").Rows.Count - 1
                        .Items.Add(ds.Tables("Table").Rows(I).Item(1).ToString)
                    Next
                End If

                .SetSelected(0, False)
            End With


        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "360 Analyzer Tool")
        End Try

    End Sub


    ''' <summary>
    ''' Lists the distinct channels found in the user's promotions table.
    ''' </summary>
    Private Sub cargarChannels()
        Try


            Dim strSQL As New System.Text.StringBuilder

            strSQL.AppendLine("SELECT distinct CANAL from " & UserInfo.tablaPromociones & " ORDER BY 1")

            Dim ds As New System.Data.DataSet
            ds = WebDs.MyReader(strSQL.ToString, True, "SERVICE_KEY_PLACEHOLDER", "Table")

            With Dev_LstChannels
                .Items.Clear

                If ds.Tables("Table").Rows.Count > 0 Then
                    For I As Integer = 0 To ds.Tables("Table").Rows.Count - 1
                        .Items.Add(ds.Tables("Table").Rows(I).Item(0).ToString)
                    Next
                End If

                .SetSelected(0, False)
            End With


        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "360 Analyzer Tool")
        End Try

    End Sub

    ''' <summary>
    ''' Works in two steps. First it gathers the favourite brands of every country row in
    ''' conf_paisMarcasfavoritas. It then lists the product-table brands that match those
    ''' favourites, the user's brand access and the current segment. If the configuration table has
    ''' no rows, Dev_LstMarca is not cleared and keeps its previous items.
    ''' </summary>
    Private Sub cargarMarcas()
        Try

            Dim strSQL As String = "SELECT * "
            strSQL += "from promosim_zaltemex.dbo.conf_paisMarcasfavoritas "
            strSQL += "order by cod_pais "

            Dim ds As New System.Data.DataSet
            ds = WebDs.MyReader(strSQL, True, "SERVICE_KEY_PLACEHOLDER", "Table")

            If ds.Tables("Table").Rows.Count > 0 Then

                Dim lResultado As New List(Of String)
                Dim varMarcas As String = ""
                For Each obj As DataRow In ds.Tables("Table").Rows

                    ' Double quotes are stripped before splitting on commas, so a stored value
                    ' "A","B" yields A and B; a limit of -1 keeps every piece.
                    For Each marca In Microsoft.VisualBasic.Split(obj("marcas").ToString.Replace("""", ""), ",", -1)

                        ' lResultado holds the brands already taken, so a brand that is a
                        ' favourite in several countries goes into varMarcas only once.
                        If Not ExisteString(marca, lResultado) Then
                            lResultado.Add(marca)

                            If varMarcas.Length > 0 Then varMarcas += ","

                            ' Each brand is quoted with its inner quotes doubled; brands A and B
                            ' build 'A','B'.
                            varMarcas += String.Format("'{0}'", marca.Replace("'", "''"))

                        End If

                    Next

                Next

                Dim varSegmento = ""
                ' Var_Segmento is inserted verbatim inside IN (...), so it has to be a ready-made
                ' quoted list.
                If VarProducto.Var_Segmento <> "" Then
                    varSegmento = VarProducto.Var_Segmento
                End If

                strSQL = "Select distinct marca "
                strSQL += "from " & UserInfo.tablaProducto & " "

                ' Without favourite brands, the marcasAccess filter is skipped as well. The
                ' segment condition then has to open the WHERE itself, which is why the branch
                ' below checks whether varMarcas is empty. For example, brand 'A' and segment 'S'
                ' give "where marca in ('A') and <segment column> in ('S') order by 1".
                If varMarcas.Length > 0 Then
                    strSQL += String.Format("where marca in ({0}) ", varMarcas)

                    If UserInfo.marcasAccess <> "" Then
                        strSQL += String.Format(" and marca in ({0}) ", UserInfo.marcasAccess)
                    End If
                End If

                If varSegmento <> "" Then
                    If varMarcas <> "" Then
                        strSQL += String.Format("and {0} in ({1}) ", UserInfo.segmentoColumn, varSegmento)

                    Else
                        strSQL += String.Format("where {0} in ({1}) ", UserInfo.segmentoColumn, varSegmento)
                    End If
                End If
                strSQL += "order by 1"

                Dim ds1 As New System.Data.DataSet
                ds1 = WebDs.MyReader(strSQL, True, "SERVICE_KEY_PLACEHOLDER", "Table")

                With Dev_LstMarca
                    .Items.Clear

                    If ds1.Tables("Table").Rows.Count > 0 Then
                        For I As Integer = 0 To ds1.Tables("Table").Rows.Count - 1
                            .Items.Add(ds1.Tables("Table").Rows(I).Item(0).ToString)
                        Next
                    End If
                    .SetSelected(0, False)
                End With

            End If

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "360 Analyzer Tool")
        End Try
    End Sub

    ''' <summary>
    ''' The user is loaded first because every query in InicializarVentana reads UserInfo. The
    ''' data-until caption comes last because fFin is set only by cargarAños, which runs inside
    ''' InicializarVentana.
    ''' </summary>
    Private Sub frmSeleccion_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        CargarUsuario(My.Settings.Usuario)
        InicializarVentana()
        BarUser.Caption = "User: " & UserInfo.IdUser
        BarVersion.Caption = "Ver. " & Application.ProductVersion
        BarDataUntil.Caption = "Data until: " & MesDesdeNumero(fFin.Month) & " " & fFin.Year
    End Sub

    ''' <summary>
    ''' Puts the window back in its start state: every list refilled from the database with
    ''' nothing selected, the product headers collapsed and the cube designer emptied.
    ''' </summary>
    Friend Sub InicializarVentana()
        ' cargando is True only for the duration of the refill and is reset after the last step.
        cargando = True
        ' These lists are only emptied here and, unlike the lists loaded below, are not refilled
        ' by this method.
        For Each lst As ListBoxControl In {Dev_LstModelo, Dev_LstBodyType, Dev_LstFuel, Dev_LstPuertas, Dev_LstTraccion, Dev_LstModelYear, Dev_LstCo2, Dev_LstCC, Dev_LstCV, Dev_LstCambio, Dev_LstPlazas, Dev_LstVelocidades, Dev_LstAcabados, Dev_LstVersion, Dev_LstMesDesde, Dev_LstMesHasta}
            lst.Items.Clear()
        Next
        SituarListas()
        cargarPromociones()
        cargarSegmentos()
        cargarTargets()
        cargarChannels()
        cargarMarcas()
        ' The market list follows the current state of the pounds checkbox.
        cargarPaises(chkPounds.Checked)
        CargarBelowLine()
        cargarAños()
        CargarInicioCubo(False)
        cargando = False
    End Sub

    ''' <summary>
    ''' Reads the first and last month of the promotions data into fInicio and fFin and lists
    ''' their years in both year lists.
    ''' </summary>
    Private Sub cargarAños()
        ' A single row gives both the earliest and the latest FECHA of the promotions table.
        Dim ds As DataSet = WebDs.MyReader("SELECT MIN(FECHA) AS fInicio, MAX(FECHA) AS fFin FROM " & UserInfo.tablaPromociones, True, "SERVICE_KEY_PLACEHOLDER", "Table")
        fInicio = CDate(ds.Tables("Table").Rows(0)("fInicio"))
        fFin = CDate(ds.Tables("Table").Rows(0)("fFin"))
        ' The last data month is also kept as yyyyMM text; a fFin in the third month of year Y
        ' gives "Y03".
        UserInfo.Euro5_FechaHastaAvailable = fFin.ToString("yyyyMM")
        For Each lst As ListBoxControl In {Dev_LstAñoDesde, Dev_LstAñoHasta}
            lst.Items.Clear()
            ' One item per year, both ends included: a first year N and a last year N+2 give three
            ' items.
            For año As Integer = fInicio.Year To fFin.Year
                lst.Items.Add(año.ToString)
            Next
            lst.SetSelected(0, False)
        Next
    End Sub

    ''' <summary>
    ''' Lists the user's markets; with pounds only those whose prices are in pounds (GB).
    ''' </summary>
    Private Sub cargarPaises(enLibras As Boolean)
        With Dev_LstPais
            .Items.Clear()
            ' The markets come in the order returned by PaisesUsuario for the chosen currency.
            For Each pais As String In PaisesUsuario(enLibras)
                .Items.Add(pais)
            Next
            .SetSelected(0, False)
        End With
        ' VaciarListas receives this list's own control name as a string, after the list has been
        ' refilled.
        VaciarListas("Dev_LstPais")
    End Sub

End Class
