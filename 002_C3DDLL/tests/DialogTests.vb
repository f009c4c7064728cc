Imports System.Reflection
Imports System.Runtime.InteropServices
Imports C3DDLL.C3DDLL

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs each command as the Civil 3D stand-in does, while a timer plays the user: each tick takes
''' the next step on the topmost open form (the dialog, or a message box or file dialog over it).
''' Each runs in an application domain of its own, as in a start of its own: under Mono, Windows
''' Forms stays broken in a domain where a dialog disposed itself in Load.
''' </summary>
Public Class DialogTests
    ''' <summary>
    ''' Runs one scenario in a new application domain made with the current domain's setup, so it
    ''' shares the base directory. The scenario and command cross over through SetData and run in
    ''' Roda. A failure comes back only as text under "erro", which is asserted here so the test
    ''' fails in this domain, and the domain is unloaded even then.
    ''' </summary>
    Private Shared Sub EmDominioProprio(ByVal cenario As Action(Of String), Optional ByVal comando As String = Nothing)
        Dim dominio As AppDomain = AppDomain.CreateDomain(cenario.Method.Name, Nothing, AppDomain.CurrentDomain.SetupInformation)
        Try
            dominio.SetData("cenario", cenario)
            dominio.SetData("comando", comando)
            dominio.DoCallBack(AddressOf Roda)
            Dim erro As Object = dominio.GetData("erro")
            Assert.True(erro Is Nothing, CStr(erro))
        Finally
            AppDomain.Unload(dominio)
        End Try
    End Sub

    ''' <summary>
    ''' Any exception, xUnit assertion failures included, becomes its ToString text, the only form
    ''' in which it is handed back.
    ''' </summary>
    Private Shared Sub Roda()
        Try
            CType(AppDomain.CurrentDomain.GetData("cenario"), Action(Of String))(CStr(AppDomain.CurrentDomain.GetData("comando")))
        Catch ex As Exception
            AppDomain.CurrentDomain.SetData("erro", ex.ToString())
        End Try
    End Sub

    Private Shared ReadOnly Exemplo As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Exemplo.xml")
    Private Shared ReadOnly Teste As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Teste.xml")

    ''' <summary>
    ''' Civil3D.Program.Main returns only once the command's dialog has closed, and meanwhile the
    ''' timer hands the steps, in order, to the topmost form. After the last step it waits 20 ticks,
    ''' 20 × 150 ms = 3 s, for the forms to close, else it fails the run as a dialog left open.
    ''' </summary>
    Private Shared Sub Executa(ByVal desenho As String, ByVal comando As String, ByVal ParamArray passos() As Action(Of Form))
        Dim i, espera As Integer
        Dim pendente As Boolean
        Dim erro As Exception = Nothing
        Dim relogio As New Timer With {.Interval = 150}
        ' A step runs posted to the form, not in the tick, so that a message box it opens does not
        ' hold the timer up.
        AddHandler relogio.Tick, Sub()
                                     ' Disposed forms are left out, so a step never lands on a
                                     ' form that is already gone.
                                     Dim abertos As List(Of Form) = Application.OpenForms.Cast(Of Form)().Where(Function(f) Not f.IsDisposed).ToList()
                                     If abertos.Count = 0 Or pendente Then Return
                                     If i = passos.Length Then
                                         espera = espera + 1
                                         If espera < 20 Then Return
                                         erro = New Exception("A dialog was left open.")
                                         relogio.Stop()
                                         abertos.ForEach(Sub(f) f.Close())
                                         Return
                                     End If
                                     ' i counts the steps started, so it gives the 1-based number
                                     ' of a failing step, and pendente keeps the next tick from
                                     ' posting another step before this one begins.
                                     i = i + 1
                                     pendente = True
                                     Dim passo As Action(Of Form) = passos(i - 1)
                                     abertos.Last().BeginInvoke(Sub()
                                                                    ' The flag is cleared before the step runs because a
                                                                    ' step that opens a modal box, a message box or the
                                                                    ' save dialog, returns only when that box closes.
                                                                    ' The next tick must be free to post the step that
                                                                    ' closes it.
                                                                    pendente = False
                                                                    Try
                                                                        passo(abertos.Last())
                                                                    Catch ex As Exception
                                                                        ' Only the first error is kept, and closing every
                                                                        ' open form lets Main return so Executa can report
                                                                        ' it.
                                                                        If erro Is Nothing Then erro = ex
                                                                        relogio.Stop()
                                                                        abertos.ForEach(Sub(f) f.Close())
                                                                    End Try
                                                                End Sub)
                                 End Sub
        relogio.Start()
        Try
            Civil3D.Program.Main({desenho, GetType(DLLC3DDLLCommands).Assembly.Location, comando})
        Finally
            relogio.Stop()
        End Try
        If erro IsNot Nothing Then Throw New Exception("Step " & i & " failed", erro)
        Assert.Equal(passos.Length, i)
        Assert.All(Application.OpenForms.Cast(Of Form)(), Sub(f) Assert.True(f.IsDisposed))
    End Sub

    ''' <summary>
    ''' Searches the form and all nested controls by name, and Single throws when no control, or
    ''' more than one, has that name.
    ''' </summary>
    Private Shared Function Controle(Of T As Control)(ByVal f As Form, ByVal nome As String) As T
        Return CType(f.Controls.Find(nome, True).Single(), T)
    End Function

    Private Shared Sub Clica(ByVal f As Form, ByVal nome As String)
        Controle(Of Button)(f, nome).PerformClick()
    End Sub

    ' Types a station into a box and leaves it.
    Private Shared Sub Digita(ByVal f As Form, ByVal nome As String, ByVal texto As String)
        ' Setting Text does not raise LostFocus, so the protected OnLostFocus is invoked through
        ' reflection to run the dialog's station check, as when the user leaves the box.
        Dim caixa As TextBox = Controle(Of TextBox)(f, nome)
        caixa.Text = texto
        GetType(Control).GetMethod("OnLostFocus", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(caixa, {EventArgs.Empty})
    End Sub

    ' Closes the message box on top, which must show this text.
    Private Shared Function Mensagem(ByVal texto As String) As Action(Of Form)
        Return Sub(f)
                   ' The message box's text is read from its private "msgbox_text" field, a name
                   ' of the Windows Forms implementation in use.
                   Assert.Equal(texto, f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f))
                   f.Close()
               End Sub
    End Function

    Private Shared Function Linhas(ByVal f As Form) As String()
        ' Each row becomes "x" when checked, then the subitems after SubItems(0), the item's own
        ' text, joined by "|". "xRua B||5+0.000|10+13.330|20" is a checked row with an empty
        ' second column.
        Return Controle(Of ListView)(f, "ListView").Items.Cast(Of ListViewItem)().Select(Function(item) If(item.Checked, "x", "") & String.Join("|", item.SubItems.Cast(Of ListViewItem.ListViewSubItem)().Skip(1).Select(Function(s) s.Text))).ToArray()
    End Function

    <Fact>
    Public Sub AlinhamentoHorizontalListsEditsAndRefusesTheReport()
        EmDominioProprio(AddressOf AlinhamentoHorizontal)
    End Sub

    Private Shared Sub AlinhamentoHorizontal(ByVal comando As String)
        Dim relatorio As String = IO.Path.Combine(IO.Path.GetTempPath(), "RelTeste.xls")
        Dim marcadas As Boolean() = Nothing
        Executa(Exemplo, "RelAlinhamentoHorizontal",
            Sub(f)
                Assert.Equal({"xEixo Principal|Avenida central|0+0.000|27+10.500|20", "xAcesso Norte|Ligação ao bairro|61+14.560|78+14.000|20",
                              "xRua A|Rua do loteamento|0+0.000|8+17.300|20", "xRua B||5+0.000|10+13.330|20"}, Linhas(f))
                Assert.Equal(IO.Path.Combine(IO.Path.GetDirectoryName(Exemplo), "RelAlinhamentoHorizontal.xls"), Controle(Of TextBox)(f, "ReportFileNameEdit").Text)
                ' Unchecking CheckBox1 must uncheck every row, and checking it again must check
                ' them all; the states are read in between.
                Controle(Of CheckBox)(f, "CheckBox1").Checked = False
                marcadas = Controle(Of ListView)(f, "ListView").Items.Cast(Of ListViewItem)().Select(Function(item) item.Checked).ToArray()
                Controle(Of CheckBox)(f, "CheckBox1").Checked = True
                Assert.Equal({False, False, False, False}, marcadas)
                Assert.All(Linhas(f), Sub(linha) Assert.StartsWith("x", linha))
                ' With row 1 selected, the typed stations replace that row's range: "62+5" reads
                ' as 62 × 20 + 5 = 1245 m and shows as 62+5.000.
                Controle(Of ListView)(f, "ListView").Items(1).Selected = True
                Digita(f, "StartStaEdit", "62+5")
                Digita(f, "EndStaEdit", "70+0")
                Assert.Equal("xAcesso Norte|Ligação ao bairro|62+5.000|70+0.000|20", Linhas(f)(1))
                ' 61+0 is 1220 m, before the alignment's start at 61+14.560 (1234.56 m), so the
                ' out-of-range message shows and the next step closes it; the start box then holds
                ' its old text again.
                Digita(f, "StartStaEdit", "61+0")
            End Sub,
            Mensagem("The StartStation Value is out of range"),
            Sub(f)
                Assert.Equal("61+14.560", Controle(Of TextBox)(f, "StartStaEdit").Text)
                Digita(f, "EndStaEdit", "setenta")
            End Sub,
            Mensagem("Please input right format for station."),
            Sub(f)
                ' With no row selected, typed stations leave the rows alone, and row 1 keeps
                ' 61+14.560 to 70+0.000.
                Controle(Of ListView)(f, "ListView").SelectedItems.Clear()
                Digita(f, "EndStaEdit", "65+0")
                Digita(f, "StartStaEdit", "63+0")
                Assert.Equal("xAcesso Norte|Ligação ao bairro|61+14.560|70+0.000|20", Linhas(f)(1))
                Clica(f, "FileSelectionButton")
            End Sub,
            Sub(dialogo)
                ' The save dialog's name box is found by the default report name and given the
                ' temporary path before Save is pressed.
                dialogo.Controls.OfType(Of ComboBox)().Single(Function(c) c.Text = "RelAlinhamentoHorizontal.xls").Text = relatorio
                dialogo.Controls.OfType(Of Button)().Single(Function(b) b.Text = "Save").PerformClick()
            End Sub,
            Sub(f)
                Assert.Equal(relatorio, Controle(Of TextBox)(f, "ReportFileNameEdit").Text)
                ' Executing shows the protection-key message, and the expected text is whatever
                ' ChecaHardLock returns in this run.
                Clica(f, "ExecuteButton")
            End Sub,
            Mensagem(Util.ChecaHardLock()))
        Assert.Null(DLLC3DDLLCommands.g_oCivilApp)
    End Sub

    ''' <summary>
    ''' dup and dup2 let a step point standard output, descriptor 1, at a file and then restore it.
    ''' </summary>
    <DllImport("libc")>
    Private Shared Function dup(ByVal fd As Integer) As Integer
    End Function

    <DllImport("libc")>
    Private Shared Function dup2(ByVal fd As Integer, ByVal fd2 As Integer) As Integer
    End Function

    <Fact>
    Public Sub AjudaAsksHtmlHelpForTheTopicAndCancelarCloses()
        EmDominioProprio(AddressOf AjudaECancelar)
    End Sub

    Private Shared Sub AjudaECancelar(ByVal comando As String)
        Dim saida As String = IO.Path.GetTempFileName()
        Executa(Teste, "RelAlinhamentoHorizontal",
            Sub(f)
                Using arquivo As New IO.FileStream(saida, IO.FileMode.Create)
                    ' Descriptor 1 is copied first so it can be restored after the click. What
                    ' HTML Help is asked for lands in the file, which the Using closes before the
                    ' next step reads it.
                    Dim salvo As Integer = dup(1)
                    dup2(CInt(arquivo.SafeFileHandle.DangerousGetHandle()), 1)
                    Clica(f, "HelpButton")
                    dup2(salvo, 1)
                End Using
            End Sub,
            Sub(f)
                Assert.Contains("file " & IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "C3DDLLRelatorios.chm") & ", command 15, topic 5790", IO.File.ReadAllText(saida))
                ' 50 is the increment the dialogs set for a drawing in feet, so Teste's drawing is
                ' in feet.
                Assert.Equal(50, DataExtractorAlinhamentoHorizontal.g_staInc)
                Clica(f, "CancelButton")
            End Sub)
    End Sub

    <Theory>
    <InlineData("RelAlinhamentoHorizontalComplementar")>
    <InlineData("RelHorizontalPorEstaca")>
    Public Sub TheOtherDialogsShowTheHardlockMessageAndClose(ByVal comando As String)
        ' Each of the other two commands must show only the protection-key message and close, all
        ' in one step.
        EmDominioProprio(AddressOf RecusaPelaChave, comando)
    End Sub

    Private Shared Sub RecusaPelaChave(ByVal comando As String)
        Executa(Teste, comando, Mensagem(Util.ChecaHardLock()))
    End Sub
End Class
