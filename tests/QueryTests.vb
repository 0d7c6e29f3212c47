Imports System.Reflection
Imports System.Runtime.ExceptionServices
Imports AnalyzingPromotions

''' <summary>Saved queries (frmConsultas) as the "Queries" menu opens and loads them. Folders "trb..." are the tests' own.</summary>
Public Class QueryTests

    ''' <summary>
    ''' Begins with "trb" so that Borrar's LIKE 'trb%' also removes the folder and query that the
    ''' save test creates.
    ''' </summary>
    Const Carpeta = "trb folder"

    Private Shared Sub Borrar()
        ' Deletes only the demo user's rows in folders starting with "trb", so each test's Finally
        ' clears its own rows and leaves other saved queries alone; with no such rows it removes
        ' nothing.
        WebDs.MyReader("DELETE FROM usrConsultas WHERE IDUSER='USRDEMO' AND CARPETA LIKE 'trb%'", False, "", "Table")
    End Sub

    ''' <summary>The selection, time range, options and cube layout as the program reads them back.</summary>
    Private Shared Function Estado(f As frmSeleccion) As String
        ' The three Comprobar calls come before any shared value is read, so the string describes
        ' what the window holds at this moment and not an earlier state.
        f.ComprobarSelectores()
        f.ComprobarFechas()
        f.ComprobarCubo()
        ' Joins every public field of an object as name=value with "|", e.g. fields A=1 and B=2
        ' give "A=1|B=2"; two states match only when every such field matches.
        Dim campos = Function(o As Object) String.Join("|", o.GetType().GetFields().Select(Function(c) c.Name & "=" & CStr(c.GetValue(o))))
        ' The time range, the Pounds tick and the bottom bar caption are appended too, so a
        ' reloaded query has to restore them as well as the selection and the cube.
        Return campos(VarProducto) & campos(VarCubo) & VarConsultas.FechaDesdeFormat2 & "-" & VarConsultas.FechaHastaFormat2 & f.chkPounds.Checked & f.BarBelow.Caption
    End Function

    ''' <summary>Opens frmConsultas from the Queries menu and runs paso on it.</summary>
    Friend Shared Sub Consultas(paso As Action(Of frmConsultas))
        Dim f = Ventana()
        ' abrir clicks Queries and then the popup's entry, which shows frmConsultas modally;
        ' EnDialogo's timer runs paso on the dialog during that modal loop and then closes it.
        EnDialogo(Of frmConsultas)(Sub()
                                       Pulsar(f, "Queries")
                                       Emergente("Create/Delete querys ...")
                                   End Sub, paso)
    End Sub

    Private Shared Sub Carpetas(d As frmConsultas, nombre As String)
        ' FindStringExact gives -1 for a folder that isn't listed, and SetSelected then throws, so
        ' callers must pass a folder that exists.
        d.lstCarpetas.SetSelected(d.lstCarpetas.FindStringExact(nombre), True)
        Clic(d.lstCarpetas)
    End Sub

    <Fact>
    Public Sub SavedQueryComesBackFromTheMenu()
        Dim f = Ventana()
        Try
            ' Clear first, then Pounds and Show all, so the pounds tick and bar caption that
            ' Estado reads differ from a cleared window and the reload must bring them back.
            Pulsar(f, "Clear")
            Pulsar(f, "Pounds")
            Pulsar(f, "Show all")
            Elegir(f.Dev_LstPais, "GB")
            Elegir(f.Dev_LstSegmento, "B-SEG")
            Elegir(f.Dev_LstMarca, "SEAT")
            Elegir(f.Dev_LstPromociones, "DSC", "FINAN")
            Elegir(f.Dev_LstAñoDesde, "2025")
            Elegir(f.Dev_LstMesDesde, GetMesName(11))
            Elegir(f.Dev_LstAñoHasta, "2026")
            Elegir(f.Dev_LstMesHasta, GetMesName(2))
            f.IC.MoverDimension("Country", InicioCubo.Panel.CuboVertical)
            f.IC.MoverDimension("Brand", InicioCubo.Panel.CuboVertical)
            f.IC.MoverDimension("Year + Month", InicioCubo.Panel.CuboHorizontal)
            f.IC.MoverDimension("Segment", InicioCubo.Panel.CuboFiltros)
            f.IC.MoverMedida("Regist.")
            f.IC.MoverMedida("DSC_B")
            ' antes is compared twice: it must differ after Clear and must match again once the
            ' query is loaded from the menu.
            Dim antes = Estado(f)
            Dim textos As List(Of String) = Nothing
            Consultas(Sub(d)
                          d.txtCarpeta.Text = Carpeta
                          ' The folder is created and then selected, because saving with no folder
                          ' selected only gives "You must select a folder".
                          Clic(d.btnAddCarpeta)
                          Carpetas(d, Carpeta)
                          d.txtConsulta.Text = "trb query"
                          textos = Mensajes(Sub() Clic(d.btnAddConsulta))
                      End Sub)
            Assert.Equal({"Query save correctly"}, textos)
            Pulsar(f, "Clear")
            ' Shows that Clear changed the state, so the match below can only come from loading
            ' the saved query.
            Assert.NotEqual(antes, Estado(f))
            Pulsar(f, "Queries")
            ' The popup lists folders as submenus and their queries as entries; clicking "trb
            ' query" under the folder loads it into the window.
            Emergente(Carpeta, "trb query")
            Assert.Equal(antes, Estado(f))
        Finally
            ' Runs even when an assertion fails: the rows go and the shared window is cleared for
            ' the tests that follow.
            Borrar()
            Pulsar(f, "Clear")
        End Try
    End Sub

    ''' <summary>Rows of the tests' own folders (names only: what rename and delete act on).</summary>
    Private Shared Sub Poner(ParamArray filas()() As String)
        For Each r In filas
            ' Each pair is {folder, query}; only the identifying columns are set, so the time
            ' columns stay null, which the save test reads back as an empty anodesde.
            WebDs.MyReader("INSERT INTO usrConsultas (IDUSER,PASSUSER,CARPETA,NOMBRE) VALUES ('USRDEMO','demo','" & r(0) & "','" & r(1) & "')", False, "", "Table")
        Next
    End Sub

    Private Shared Function Guardadas() As List(Of String)
        ' Orders by the whole "folder/query" text, e.g. "trb a/trb q" before "trb a/trb r", so
        ' results compare against ordered arrays.
        Return Consulta("SELECT carpeta || '/' || nombre FROM usrconsultas WHERE carpeta LIKE 'trb%' ORDER BY 1")
    End Function

    <Fact>
    Public Sub RenamesAQueryThenItsFolder()
        Try
            Poner({"trb a", "trb q"}, {"trb a", "trb r"})
            Consultas(Sub(d)
                          Carpetas(d, "trb a")
                          Assert.Equal({"trb q", "trb r"}, Elementos(d.lstConsultas))
                          d.lstConsultas.SetSelected(0, True)
                          d.txtConsulta.Text = "trb q2"
                          Clic(d.btnEditConsulta)
                          ' The folder is clicked again before its rename, so btnEditCarpeta acts
                          ' on "trb a" with the name typed in txtCarpeta.
                          Carpetas(d, "trb a")
                          d.txtCarpeta.Text = "trb b"
                          Clic(d.btnEditCarpeta)
                          Assert.Contains("trb b", Elementos(d.lstCarpetas))
                          Assert.DoesNotContain("trb a", Elementos(d.lstCarpetas))
                      End Sub)
            ' "trb q2" shows the query rename, and both rows under "trb b" show the folder rename
            ' moved its queries.
            Assert.Equal({"trb b/trb q2", "trb b/trb r"}, Guardadas())
        Finally
            Borrar()
        End Try
    End Sub

    <Fact>
    Public Sub DeletesAQueryThenItsFolderOnlyWhenConfirmed()
        Try
            ' "trb c" is a second folder whose query must survive deleting "trb a".
            Poner({"trb a", "trb q"}, {"trb a", "trb r"}, {"trb c", "trb s"})
            Consultas(Sub(d)
                          Carpetas(d, "trb a")
                          d.lstConsultas.SetSelected(0, True)
                          Assert.Equal({"Are you sure do you want to delete the query?"}, Mensajes(Sub() Clic(d.btnDeleteConsulta), DialogResult.Yes))
                          Assert.Equal({"trb r"}, Elementos(d.lstConsultas))
                          ' Answering No must leave the stored rows exactly as they were, as the
                          ' next check shows.
                          Mensajes(Sub() Clic(d.btnDeleteCarpeta), DialogResult.No)
                          Assert.Equal({"trb a/trb r", "trb c/trb s"}, Guardadas())
                          Mensajes(Sub() Clic(d.btnDeleteCarpeta), DialogResult.Yes)
                          Assert.DoesNotContain("trb a", Elementos(d.lstCarpetas))
                      End Sub)
            Assert.Equal({"trb c/trb s"}, Guardadas())
        Finally
            Borrar()
        End Try
    End Sub

    <Fact>
    Public Sub SaveChecksNamesSelectionAndTimeAndAsksBeforeReplacing()
        Dim f = Ventana()
        Try
            Pulsar(f, "Clear")
            Poner({"trb a", "trb q"})
            Consultas(Sub(d)
                          Dim al = Function(b As Control) Mensajes(Sub() Clic(b))
                          d.txtCarpeta.Text = ""
                          ' Each check fixes only the failure before it so the next rule is
                          ' reached: empty folder name, "/" in a folder name, "<" in a query name,
                          ' no folder selected, no time selection.
                          Assert.Equal({"You must enter a folder name"}, al(d.btnAddCarpeta))
                          d.txtCarpeta.Text = "trb/x"
                          Assert.Equal({"You must enter a folder name without prohibited characters"}, al(d.btnAddCarpeta))
                          d.txtConsulta.Text = "trb<x"
                          Assert.Equal({"You must enter a query name without prohibited characters"}, al(d.btnAddConsulta))
                          d.txtConsulta.Text = "trb x"
                          Assert.Equal({"You must select a folder"}, al(d.btnAddConsulta))
                          Carpetas(d, "trb a")
                          Assert.Equal({"A selection time is missing"}, al(d.btnAddConsulta))
                          ' With a folder selected but the name emptied, it is the name rule that
                          ' fails, so that rule is checked before the time one.
                          d.txtConsulta.Text = ""
                          Assert.Equal({"You must enter a query name"}, al(d.btnAddConsulta))
                          ' Selecting the stored "trb q" makes later saves meet the same name in
                          ' the same folder, as the question below shows.
                          d.lstConsultas.SetSelected(0, True)
                          ' Without the time selection the saved query is kept: nothing is asked or replaced.
                          Assert.Equal({"A selection time is missing"}, Mensajes(Sub() Clic(d.btnAddConsulta), DialogResult.Yes))
                          ' coalesce turns the row's null anodesde into "", so one empty string
                          ' means the row was not overwritten.
                          Assert.Equal({""}, Consulta("SELECT coalesce(anodesde, '') FROM usrconsultas WHERE carpeta = 'trb a'"))
                          Elegir(f.Dev_LstAñoDesde, "2025")
                          Elegir(f.Dev_LstMesDesde, GetMesName(11))
                          Elegir(f.Dev_LstAñoHasta, "2026")
                          Elegir(f.Dev_LstMesHasta, GetMesName(2))
                          Dim pregunta = "A query with the same name already exists in the same folder, " & vbCrLf & "do you want to update the query?"
                          Assert.Equal({pregunta}, Mensajes(Sub() Clic(d.btnAddConsulta), DialogResult.No))
                          Assert.Equal({""}, Consulta("SELECT coalesce(anodesde, '') FROM usrconsultas WHERE carpeta = 'trb a'"))
                          ' Yes shows the question and then the success box within one click.
                          Assert.Equal({pregunta, "Query save correctly"}, Mensajes(Sub() Clic(d.btnAddConsulta), DialogResult.Yes))
                      End Sub)
            ' Replacing updated the existing row instead of adding a second one, and that row now
            ' holds the start year.
            Assert.Equal({"trb a/trb q"}, Guardadas())
            Assert.Equal({"2025"}, Consulta("SELECT anodesde FROM usrconsultas WHERE carpeta = 'trb a'"))
        Finally
            Borrar()
            Pulsar(f, "Clear")
        End Try
    End Sub

End Class

''' <summary>Menus and dialogs as the program shows them.</summary>
Module Ventanas

    ''' <summary>The popup menu the program has just shown.</summary>
    Function Emergido() As ContextMenuStrip
        ' ToolStripManager keeps weak references to tool strips in a private static list; the
        ' popup is looked up there and not through a form's controls.
        Dim lista = CType(GetType(ToolStripManager).GetField("toolstrips", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing), List(Of WeakReference))
        SyncLock lista
            ' Dead references give Nothing and are skipped; the last visible ContextMenuStrip is
            ' the one shown most recently, and Last throws when none is open.
            Return lista.Select(Function(w) TryCast(w.Target, ContextMenuStrip)).Last(Function(m) m IsNot Nothing AndAlso m.Visible)
        End SyncLock
    End Function

    ''' <summary>The entry at that caption path (submenus' captions, then the entry) of a menu; Nothing when not there.</summary>
    Function Entrada(menu As ToolStrip, ParamArray ruta() As String) As ToolStripItem
        ' Walks one caption per level: for ("trb folder", "trb query") it finds the folder among
        ' the top items, steps into its DropDownItems, then finds the query there.
        Dim items = menu.Items, t As ToolStripItem = Nothing
        For Each c In ruta
            t = items.Cast(Of ToolStripItem).FirstOrDefault(Function(x) x.Text = c)
            If t Is Nothing Then Return Nothing
            ' An entry without a dropdown leaves items unchanged, so a longer path searches the
            ' same level again.
            If TypeOf t Is ToolStripDropDownItem Then items = CType(t, ToolStripDropDownItem).DropDownItems
        Next
        Return t
    End Function

    ''' <summary>Clicks the entry at that caption path of the popup menu the program has just shown.</summary>
    Sub Emergente(ParamArray ruta() As String)
        Dim menu = Emergido(), t = Entrada(menu, ruta)
        ' The menu is closed before the click so it doesn't stay open over what the entry shows; t
        ' is Nothing for a wrong path and PerformClick then throws.
        menu.Close()
        t.PerformClick()
        Application.DoEvents()
    End Sub

    ''' <summary>Runs abrir, which shows a T modally, runs paso on it once it is shown, then closes it if still open.</summary>
    Sub EnDialogo(Of T As Form)(abrir As Action, paso As Action(Of T))
        Dim visto = False, fallo As ExceptionDispatchInfo = Nothing
        ' Timer ticks are handled by the UI thread's message loop, which keeps running inside the
        ' modal dialog, so paso runs before abrir returns.
        Dim tm As New Timer With {.Interval = 100}
        AddHandler tm.Tick, Sub()
                                Dim d = Application.OpenForms.OfType(Of T).FirstOrDefault(Function(x) x.Visible)
                                ' A tick that finds no visible T does nothing; visto keeps a tick
                                ' already queued from running paso a second time.
                                If d Is Nothing OrElse visto Then Return
                                visto = True
                                tm.Stop()
                                ' An exception is kept, not thrown: raised inside a tick it would
                                ' reach WinForms' thread exception handling instead of the test;
                                ' it is rethrown with its stack after abrir returns.
                                Try
                                    paso(d)
                                Catch ex As Exception
                                    fallo = ExceptionDispatchInfo.Capture(ex)
                                End Try
                                ' Closing ends the modal loop so abrir can return; paso may
                                ' already have closed the dialog.
                                If d.Visible Then d.Close()
                            End Sub
        tm.Start()
        Try
            abrir()
        Finally
            tm.Stop()
        End Try
        Assert.True(visto, GetType(T).Name & " was not shown")
        If fallo IsNot Nothing Then fallo.Throw()
    End Sub

End Module
