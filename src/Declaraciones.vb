''' <summary>
''' Globals of the program: the user, the selection read back from the main window, the cube
''' layout, the basket interval and the data service.
''' </summary>
Public Module Declaraciones

    ''' <summary>
    ''' Every field is a String, even the flags SHOWALL, BELOWTHELINE and POUNDS. The query
    ''' selection is stored in UserInfo.consulta.
    ''' </summary>
    Public Structure TConsulta
        Public ANODESDE, MESDESDE, ANOHASTA, MESHASTA, SHOWALL, TIPOS_PROMOCION, PAISES, SEGMENTO, MARCA, MODELO As String
        Public BODYTYPE, FUEL, NUMPUERTAS, TRACCION, MODELYEAR, CO2, CC, CV, CAMBIO, PLAZAS As String
        Public VELOCIDADES, ACABADOS, VERSIONES, TARGETS, CUBOV, CUBOH, CUBOF, CUBOM, BELOWTHELINE, POUNDS As String
    End Structure

    ''' <summary>
    ''' CargarUsuario fills the account, access and export fields of this structure from usrUsuarios
    ''' and usrOpciones.
    ''' </summary>
    Public Structure TUserInfo
        Public IdUser, PassUser, Empresa As String
        Public tablaPromociones, tablaProducto, segmentoColumn, marcasAccess As String
        Public accessCanales, accessBasketsAdmin, accessOnlyAboveTheLine As Boolean
        Public accessMysteryShopping As String
        Public ExportNombreColumnas, ExportInformacionCubo As Boolean
        Public Euro5_FechaHastaAvailable As String
        Public NumReg As Integer
        Public Tema As String
        Public OpcionGraficosInforme As Boolean
        Public StartQuery, EndQuery As DateTime
        Public LastQueryTime As Double
        Public consulta As TConsulta
    End Structure

    Public Structure TVarCubo
        Public VarCuboV, VarCuboH, VarCuboF, VarCuboM As String
    End Structure

    Public Structure TVarProducto
        Public Var_Pais, Var_Segmento, Var_Publi, Var_Targets, Var_Channels, Var_Promocion, Var_Marca, Var_Modelo As String
        Public Var_BodyType, Var_Fuel, Var_Puertas, Var_Traccion, Var_ModelYear, Var_Co2, Var_CC, Var_CV As String
        Public Var_Cambio, Var_Plazas, Var_Velocidades, Var_Acabados, Var_Versiones As String
        Public ShowAll As Boolean
    End Structure

    Public Structure TVarConsultas
        Public FechaDesdeFormat, FechaHastaFormat As Date
        Public FechaDesdeFormat2, FechaHastaFormat2 As String
    End Structure

    Public Structure TInterval
        Public Cod_Pais, Id_Basket, Basket As String
    End Structure

    ''' <summary>
    ''' UserInfo is a Structure, so assigning it to a local variable copies it. Changes must go
    ''' through UserInfo itself, as the With block in CargarUsuario does.
    ''' </summary>
    Public UserInfo As TUserInfo
    Public VarCubo As TVarCubo
    Public VarProducto As TVarProducto
    Public VarConsultas As TVarConsultas
    Public o_interval As TInterval

    ''' <summary>
    ''' The service is created once, when the module is first used, with its URL and connection
    ''' string from the settings. Every database read shown here goes through its MyReader.
    ''' </summary>
    Public WebDs As New WebReference.Service With {.Url = My.Settings.WebDsUrl, .ConnectionString = My.Settings.DbConnection}

    ''' <summary>
    ''' Four slots that start empty.
    ''' </summary>
    Public datosBaskets As String() = {"", "", "", ""}
    Public DevTab As DevExpress.XtraTab.XtraTabPage
    Public inPounds As Boolean
    Public strPubli As String = ""
    Public isBasketConsulta, isBasketExcel As Boolean
    Public IdPest, IdPest_2 As Integer
    Public PathTemp As String = ""
    Public varPromos As String = ""
    ' The cascade order of the product lists, which VaciarListas walks.
    Public lstList As String = "Dev_LstPais,Dev_LstSegmento,Dev_LstMarca,Dev_LstModelo,Dev_LstBodyType,Dev_LstFuel,Dev_LstPuertas,Dev_LstTraccion,Dev_LstModelYear,Dev_LstCo2,Dev_LstCC,Dev_LstCV,Dev_LstCambio,Dev_LstPlazas,Dev_LstVelocidades,Dev_LstAcabados,Dev_LstVersion"
    Public is_selected_MSDSC As Boolean
    Public mostrarTodas As Boolean

    ''' <summary>
    ''' Reads the user that the settings name, with its access settings and export options, into
    ''' UserInfo.
    ''' </summary>
    Public Sub CargarUsuario(idUser As String)
        ' The id is placed inside a quoted SQL literal with each single quote doubled, so a'b is
        ' sent as 'a''b'.
        Dim ds As DataSet = WebDs.MyReader("SELECT * FROM usrUsuarios WHERE IdUser='" & Replace(idUser, "'", "''") & "'", True, "SERVICE_KEY_PLACEHOLDER", "Table")
        ' An unknown id throws before any field is written. With several matching rows, only the
        ' first is read.
        If ds.Tables("Table").Rows.Count = 0 Then Throw New ApplicationException("Unknown user " & idUser)
        Dim r As DataRow = ds.Tables("Table").Rows(0)
        ' Only the fields read from usrUsuarios here and the two export flags below are set.
        ' StartQuery, EndQuery, LastQueryTime, NumReg, Euro5_FechaHastaAvailable and consulta keep
        ' whatever they held before.
        With UserInfo
            .IdUser = r("IdUser").ToString
            .PassUser = r("PassUser").ToString
            .Empresa = r("Empresa").ToString
            .tablaPromociones = r("tablaPromociones").ToString
            .tablaProducto = r("tablaProducto").ToString
            .segmentoColumn = r("segmentoColumn").ToString
            .marcasAccess = r("marcasAccess").ToString
            ' CBool needs a value in these bit columns. A NULL throws InvalidCastException, and
            ' the fields already assigned above stay changed.
            .accessCanales = CBool(r("accessCanales"))
            .accessBasketsAdmin = CBool(r("accessBasketsAdmin"))
            .accessMysteryShopping = r("accessMysteryShopping").ToString
            .accessOnlyAboveTheLine = CBool(r("acessOnlyAboveTheLine"))
            .Tema = r("Tema").ToString
            .OpcionGraficosInforme = CBool(r("OpcionGraficosInforme"))
        End With
        ' The export options as frmInformesDev saves them in usrOpciones ("YES"/"NO").
        ds = WebDs.MyReader("SELECT tipo, valor FROM usrOpciones WHERE iduser='" & Replace(UserInfo.IdUser, "'", "''") & "' and passuser='" & Replace(UserInfo.PassUser, "'", "''") & "'", True, "SERVICE_KEY_PLACEHOLDER", "Table")
        ' Rows match the IdUser and PassUser just loaded. Any other tipo is ignored. When an
        ' option row is missing, its flag is not reset and keeps its earlier value.
        For Each o As DataRow In ds.Tables("Table").Rows
            ' The comparison is exact and case-sensitive, so "yes" or "Y" reads as False.
            If o("tipo").ToString = "EXPORTNOMBRECOLUMNAS" Then UserInfo.ExportNombreColumnas = (o("valor").ToString = "YES")
            If o("tipo").ToString = "EXPORTINFORMACIONCUBO" Then UserInfo.ExportInformacionCubo = (o("valor").ToString = "YES")
        Next
    End Sub

End Module
