Imports System.Reflection

' The tests share one main window, started as the program starts it, on one thread.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Module Programa

    ''' <summary>The main window's default instance, shown once: its Load reads the user and fills the lists.</summary>
    Function Ventana() As AnalyzingPromotions.frmSeleccion
        Dim f = AnalyzingPromotions.My.MyProject.Forms.frmSeleccion
        If Not f.Visible Then f.Show()
        Application.DoEvents()
        Return f
    End Function

    ''' <summary>Raises a control's Click as a mouse click on it would.</summary>
    Sub Clic(c As Control)
        GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, {EventArgs.Empty})
        Application.DoEvents()
    End Sub

    ''' <summary>Selects just the named items of a list and raises its MouseUp, as a user's pick does.</summary>
    Sub Elegir(lst As DevExpress.XtraEditors.ListBoxControl, ParamArray nombres() As String)
        lst.SelectedItems.Clear()
        For Each n In nombres
            lst.SetSelected(lst.FindStringExact(n), True)
        Next
        GetType(Control).GetMethod("OnMouseUp", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(lst, {New MouseEventArgs(MouseButtons.Left, 1, 1, 1, 0)})
        Application.DoEvents()
    End Sub

    Function Elementos(lst As ListBox) As List(Of String)
        Return lst.Items.Cast(Of Object).Select(Function(x) x.ToString).ToList()
    End Function

    ''' <summary>Clicks the bar item or menu entry with that caption, as a user's click on it does.</summary>
    Sub Pulsar(f As Form, texto As String)
        Dim item = Entradas(f.Controls).First(Function(t) t.Text = texto AndAlso t.Available)
        item.PerformClick()
        Application.DoEvents()
    End Sub

    Private Iterator Function Entradas(controles As Control.ControlCollection) As IEnumerable(Of ToolStripItem)
        For Each c As Control In controles
            If TypeOf c Is ToolStrip Then
                For Each t In Desplegar(CType(c, ToolStrip).Items)
                    Yield t
                Next
            End If
            For Each t In Entradas(c.Controls)
                Yield t
            Next
        Next
    End Function

    Private Iterator Function Desplegar(items As ToolStripItemCollection) As IEnumerable(Of ToolStripItem)
        For Each t As ToolStripItem In items
            Yield t
            If TypeOf t Is ToolStripDropDownItem Then
                For Each d In Desplegar(CType(t, ToolStripDropDownItem).DropDownItems)
                    Yield d
                Next
            End If
        Next
    End Function

    ''' <summary>The first column of the rows a statement gives on the sample data, through the program's data service.</summary>
    Function Consulta(sql As String) As List(Of String)
        Return AnalyzingPromotions.WebDs.MyReader(sql, True, "", "Table").Tables(0).Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString).ToList()
    End Function

    Function Seleccion(lst As ListBox) As List(Of String)
        Return lst.SelectedItems.Cast(Of Object).Select(Function(x) x.ToString).ToList()
    End Function

    ''' <summary>
    ''' Runs a step that may show message boxes, answers each with respuesta as a user would and
    ''' returns their texts.
    ''' </summary>
    Function Mensajes(paso As Action, Optional respuesta As DialogResult = DialogResult.OK) As List(Of String)
        Dim textos As New List(Of String)
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               For Each m In Application.OpenForms.Cast(Of Form).Where(Function(x) x.GetType().Name = "MessageBoxForm").ToList()
                                   textos.Add(m.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(m).ToString)
                                   m.DialogResult = respuesta
                                   m.Close()
                               Next
                           End Sub
        t.Start()
        Try
            paso()
            Application.DoEvents()
        Finally
            t.Stop()
        End Try
        Return textos
    End Function

End Module
