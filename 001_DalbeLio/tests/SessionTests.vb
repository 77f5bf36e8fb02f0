''' <summary>
''' The desktop's session jobs (C1, C2, C5, C8, C14, C17) from its start, through its own forms,
''' against a test socket that answers as the server does.
''' </summary>
Public Class SessionTests

    ''' <summary>
    ''' Runs the whole start and login through ClienteDeTeste.Entra and then checks what the
    ''' server's replies turned into on the desktop, plus the layout of both toolbars once the main
    ''' window is shown.
    ''' </summary>
    <Fact>
    Public Sub StartConnectsAndLoginOpensTheMainWindowWithTheServersData()
        ClienteDeTeste.Entra()
        Assert.True(NaTela(Function() varCliente.Autenticado))
        ' The login reply sends the folder with a trailing "/", and the stored value ends in "/\":
        ' a backslash is appended to whatever folder the server sends.
        Assert.Equal("/tmp/gravacoes/\", NaTela(Function() varCliente.CaminhoGravacaoAudio))
        ' Request 14 was answered with two code/name pairs (1 and 2), so the productive pause list
        ' must hold two entries.
        Assert.Equal(2, NaTela(Function() varCliente.MotivoPausaProdutiva.Count))
        ' The model is the last field of the login reply, after the version field.
        Assert.Equal("Draravo", NaTela(Function() varCliente.Modelo))
        ' the texts follow the machine's region (pt_BR here)
        Assert.Equal("RAMAL LIVRE", AGENTE_MSG_RAMAL_LIVRE)
        ' every item of both toolbars lies whole inside the window, and no other control covers it
        Dim cobertos As String() = NaTela(Function()
                                              ' Everything is compared in screen coordinates,
                                              ' because the bounds of a nested control are
                                              ' relative to its own parent and cannot be compared
                                              ' across levels.
                                              Dim f As Global.DalbeLio.frmPrincipal = Formularios.frmPrincipal
                                              Dim janela As Drawing.Rectangle = f.RectangleToScreen(f.ClientRectangle)
                                              Dim controles As New List(Of Control)
                                              ' Walks the control tree depth-first from the form;
                                              ' only visible controls are collected and descended
                                              ' into, so children of a hidden container never
                                              ' count as covering an item.
                                              Dim pendentes As New Stack(Of Control)({f})
                                              While pendentes.Count > 0
                                                  For Each c As Control In pendentes.Pop().Controls
                                                      ' In a single-line If the colon-joined statements
                                                      ' both belong to the If, so a hidden control is
                                                      ' neither kept nor searched.
                                                      If c.Visible Then controles.Add(c) : pendentes.Push(c)
                                                  Next
                                              End While
                                              ' Reports an item that overflowed out of the main
                                              ' strip, that reaches outside the client area, or
                                              ' that meets any visible control other than its own
                                              ' toolbar or a container of that toolbar; containers
                                              ' are excluded because they always enclose the
                                              ' toolbar.
                                              Return (From barra In {f.ToolStrip1, f.ToolStrip2}
                                                      From item In barra.Items.Cast(Of ToolStripItem)()
                                                      Where item.Available
                                                      Let r = barra.RectangleToScreen(item.Bounds)
                                                      Where item.Placement <> ToolStripItemPlacement.Main OrElse Not janela.Contains(r) OrElse
                                                            controles.Any(Function(c) c IsNot barra AndAlso Not c.Contains(barra) AndAlso c.Parent.RectangleToScreen(c.Bounds).IntersectsWith(r))
                                                      Select item.Name).ToArray()
                                          End Function)
        ' On failure xUnit lists the names of the offending items, which points straight at the
        ' toolbar entry to fix.
        Assert.Empty(cobertos)
    End Sub
End Class

''' <summary>The desktop's jobs once logged in (C5, C8, C11, C12, C14, C15, C16, C17, C6).</summary>
Public Class DesktopJobTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, so this runs before every test; Entra returns at
    ''' once when varCliente.Autenticado is already true, so the login happens only once per run.
    ''' </summary>
    Public Sub New()
        ClienteDeTeste.Entra()
        ' the web module is off unless a test turns it on: the timers' background queries would
        ' ask it
        NaTela(Sub()
                   ' A fresh clsParametros is enough to change a setting: later new instances see
                   ' the value, as SettingsScreenShowsAndSavesTheIni reads TmpLinha back through
                   ' one.
                   Dim parametros As New clsParametros
                   parametros.ModuloWEB = ""
               End Sub)
    End Sub

    ''' <summary>
    ''' Returns the default instance owned by the UI thread, so it is called inside NaTela or
    ''' SemEsperar lambdas only.
    ''' </summary>
    Private Shared Function Principal() As Global.DalbeLio.frmPrincipal
        Return Formularios.frmPrincipal
    End Function

    ''' <summary>Runs a button's Click handler of the main window, as its click does.</summary>
    Private Shared Sub Clica(ByVal tratador As String, ByVal botao As Object)
        ' Finds the private handler by its exact name and invokes it with the given sender and
        ' EventArgs.Empty; a renamed handler makes GetMethod return Nothing and the Invoke call
        ' throw.
        Principal().GetType().GetMethod(tratador, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Principal(), New Object() {botao, EventArgs.Empty})
    End Sub

    <Fact>
    Public Sub LoginPauseIsLeftFromTheToolbar()
        ' Event 4 puts the agent in the login pause, shown as "PAUSA LOGIN".
        Servidor.Envia("4;1;2;1;")
        Assert.True(Aguarda(Function() NaTela(Function() Principal().lblEstadoAgente.Text) = "PAUSA LOGIN"))
        ' Drops every frame already queued, so the Espera below finds the request this click sends
        ' rather than an older one.
        Servidor.Esquece()
        NaTela(Sub() Principal().toolPausaProdutiva.PerformClick())
        Dim pedido As String = Servidor.Espera("4;")
        ' The request to leave the pause ends with field 0.
        Assert.EndsWith(";0", pedido)
        ' Answered with the request's code and NSU first, as Responde builds it; the state label
        ' then turns to "PAUSA DESATIVADA".
        Servidor.Responde(pedido, "0;1;")
        Assert.True(Aguarda(Function() NaTela(Function() Principal().lblEstadoAgente.Text) = "PAUSA DESATIVADA"))
    End Sub

    <Fact>
    Public Sub SupervisorHelpIsAskedFor()
        NaTela(Sub() Principal().Toolapoiosupervisor.PerformClick())
        ' Only checks that a frame with code 13 leaves the desktop within five seconds; no answer
        ' is sent back.
        Assert.NotNull(Servidor.Espera("13;", 5))
    End Sub

    <Fact>
    Public Sub RingingCallIsShownAnsweredAndKeptInTheHistory()
        ' Event 2 fields after "0;2;": extension state (66 here), caller, extension, an empty
        ' field, caller again, service name, recording flag and attendance code.
        Servidor.Envia("0;2;66;1133334444;201;;1133334444;Atendimento;0;55;")
        Assert.True(Aguarda(Function() NaTela(Function() varCliente.EstadoRamal) = "66"))
        ' The caller field fills txtAssinante, and the last field (55) fills lblCodAtendimento.
        Assert.Equal("1133334444", NaTela(Function() Principal().txtAssinante.Text))
        Assert.Equal("55", NaTela(Function() Principal().lblCodAtendimento.Text))
        NaTela(Sub() Principal().toolGancho.PerformClick())
        ' Taking the hook sends a request 9 whose fourth field (index 3 after splitting on ";") is
        ' Chr(254).
        Assert.Equal(Chr(254), Servidor.Espera("9;").Split(";"c)(3))
        ' State 129 with the same call must be shown before hanging up, so the wait below confirms
        ' the desktop took it.
        Servidor.Envia("0;2;129;1133334444;201;;1133334444;Atendimento;0;55;")
        Assert.True(Aguarda(Function() NaTela(Function() varCliente.EstadoRamal) = "129"))
        NaTela(Sub() Principal().Tooldesligar.PerformClick())
        ' Hanging up sends the same request 9 with Chr(253) in the fourth field.
        Assert.Equal(Chr(253), Servidor.Espera("9;").Split(";"c)(3))
        ' State 0 frees the line, which ends the call and writes it to the history file named
        ' after the login.
        Servidor.Envia("0;2;0;;;;;;0;0;")
        ' Read on the UI thread right after the event is sent; the file has to carry a
        ' [Receptivas] section.
        Dim historico As String = NaTela(Function() IO.File.ReadAllText(IO.Path.Combine(Application.StartupPath, "phmaria.ini")))
        Assert.Contains("[Receptivas]", historico)
    End Sub

    <Fact>
    Public Sub WaitingQueueIsShown()
        ' Event 6 with a count of 3 is shown zero-padded to two digits, giving "Espera 03".
        Servidor.Envia("0;6;3;45;1;")
        Assert.True(Aguarda(Function() NaTela(Function() Principal().lblLigEspera.Text) = "Espera 03"))
    End Sub

    <Fact>
    Public Sub SoundSignallingIsToggled()
        ' The button's Tag holds the on/off state; two clicks must bring it back, which also
        ' leaves the setting as the test found it.
        Dim antes As String = NaTela(Function() CStr(Principal().btnsinalizacao.Tag))
        NaTela(Sub() Principal().btnsinalizacao.PerformClick())
        Assert.NotEqual(antes, NaTela(Function() CStr(Principal().btnsinalizacao.Tag)))
        NaTela(Sub() Principal().btnsinalizacao.PerformClick())
        Assert.Equal(antes, NaTela(Function() CStr(Principal().btnsinalizacao.Tag)))
    End Sub

    <Fact>
    Public Sub LicenceSplashShowsTheDataTheServerSent()
        ' Shows the splash the fake server fed on accept: Collection items 3 to 10 (the eight
        ' company fields) become the label lines, and from item 11 each pair becomes a row.
        NaTela(Sub() Formularios.frmSplash.Show())
        Dim empresa As String = NaTela(Function() Formularios.frmSplash.lblEmpresa.Text)
        Dim modulos As Integer = NaTela(Function() Formularios.frmSplash.lsvModulos.Items.Count)
        NaTela(Sub() Formularios.frmSplash.Close())
        Assert.Contains("Empresa Exemplo", empresa)
        ' "Supervisor;0" and "Posicao de Atendimento;5" are two pairs; the pair loop runs for i =
        ' 11 and 13, with or without a trailing empty item, so two rows.
        Assert.Equal(2, modulos)
    End Sub

    <Fact>
    Public Sub KanbanOpensTheAddressBuiltFromTheSettings()
        ' No Finally is needed: the constructor sets ModuloWEB back to empty before the next test.
        NaTela(Sub()
                   Dim parametros As New clsParametros
                   parametros.ModuloWEB = "http://127.0.0.1/cti"
               End Sub)
        NaTela(Sub() Principal().btnkanban.PerformClick())
        ' The base address has no trailing slash, yet the opened address has "/kanban/", so a
        ' separator is inserted between the setting and the page.
        Assert.StartsWith("http://127.0.0.1/cti/kanban/index.php?", SHDocVw.InternetExplorer.LastNavigated)
        Assert.Contains("&AP=maria", SHDocVw.InternetExplorer.LastNavigated)
    End Sub

    <Fact>
    Public Sub IntegrationPortAnswersTheCall()
        ' The desktop's integration port is PortaIntegracao, which Inicia sets to the test port
        ' plus 100: 15500 + 100 = 15600.
        Using integracao As New Net.Sockets.TcpClient("127.0.0.1", 15600)
            Escreve(integracao, "1;-1")
            ' Command 1 on the integration port takes the hook, giving the same Chr(254) request 9
            ' as the toolbar button.
            Assert.Equal(Chr(254), Servidor.Espera("9;").Split(";"c)(3))
        End Using
    End Sub

    <Fact>
    Public Sub IntegrationPortAsksTheServersTime()
        Using integracao As New Net.Sockets.TcpClient("127.0.0.1", 15600)
            ' Command 9999 makes the desktop ask the server for its time with request 16.
            Escreve(integracao, "9999;-1")
            ' The reply's two fields (date and time) are expected back on the integration socket
            ' after "9999;".
            Servidor.Responde(Servidor.Espera("16;"), "15/12/2026;10:20:30;")
            Dim resposta(99) As Byte
            ' With ReceiveTimeout set, a Read that gets nothing for five seconds throws instead of
            ' blocking the test for good.
            integracao.ReceiveTimeout = 5000
            ' a notice of a state an earlier test left on its way (e.g. 5, free) may come first
            Dim lido As String = ""
            ' A TCP read can return part of a frame or several frames, so bytes are gathered until
            ' the 9999 answer and a closing Chr(3) are both in.
            Do Until lido.Contains("9999;") AndAlso lido.EndsWith(Chr(3))
                lido &= Text.Encoding.Default.GetString(resposta, 0, integracao.GetStream().Read(resposta, 0, resposta.Length))
            Loop
            ' Contains rather than Equal, since a notice sent before the answer may sit in front
            ' of it in the same text.
            Assert.Contains(Chr(2) & "9999;15/12/2026;10:20:30" & Chr(3), lido)
        End Using
    End Sub

    <Fact>
    Public Sub PasswordIsChangedThroughItsWindow()
        ' The click opens the password window modally, so it runs without waiting and leaves this
        ' thread free to fill the window.
        SemEsperar(Sub() Principal().btnsenha.PerformClick())
        Assert.True(Aguarda(Function() NaTela(Function() Formularios.frmAlteraSenha.Visible)))
        NaTela(Sub()
                   Formularios.frmAlteraSenha.txtSenhaAtual.Text = "segredo"
                   Formularios.frmAlteraSenha.txtNovaSenha.Text = "nova1"
                   Formularios.frmAlteraSenha.txtConfirmacao.Text = "nova1"
                   Formularios.frmAlteraSenha.btnGravar.PerformClick()
               End Sub)
        ' Request 15 carries the login name at index 2 and the new password at index 3.
        Dim pedido() As String = Servidor.Espera("15;").Split(";"c)
        Assert.Equal(New String() {"maria", "nova1"}, New String() {pedido(2), pedido(3)})
        ' Responde takes the code and NSU from its first two fields, so the split pieces are
        ' joined back into the request.
        Servidor.Responde(String.Join(";", pedido), "1;")
        Assert.True(Aguarda(Function() NaTela(Function() varCliente.Senha) = "nova1"))
        ' Restored, so the current password this test types is still right if the change runs
        ' again in the same run.
        NaTela(Sub() varCliente.Senha = "segredo")
    End Sub

    <Fact>
    Public Sub ChatListsTheAgentsSendsAndReceives()
        ' The chat button's click is served by btnagendainterna_Click, so that handler is invoked
        ' with btnchat as sender.
        NaTela(Sub() Clica("btnagendainterna_Click", Principal().btnchat))
        Dim lista As String = Servidor.Espera("12;")
        ' Request 12 lists the agents; a reply with one agent's fields must give exactly one row
        ' in lsvAgente.
        Servidor.Responde(lista, "1;joao;202;0;1;")
        Assert.True(Aguarda(Function() NaTela(Function() Formularios.frmChat.lsvAgente.Items.Count) = 1))
        NaTela(Sub()
                   Dim chat As Global.DalbeLio.frmChat = Formularios.frmChat
                   ' The checked row is the recipient the typed text goes to.
                   chat.lsvAgente.Items(0).Checked = True
                   chat.txtEnviar.Text = "bom dia"
                   ' the Enter key in the text box, as typed
                   chat.GetType().GetMethod("txtEnviar_KeyPress", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(chat, New Object() {chat.txtEnviar, New KeyPressEventArgs(Chr(13))})
               End Sub)
        ' Request 8 ends with the typed text and a closing ";".
        Assert.EndsWith(";bom dia;", Servidor.Espera("8;"))
        ' Event 8 brings the sender's name and the text, which must show in txtReceber.
        Servidor.Envia("0;8;joao;oi maria;")
        Assert.True(Aguarda(Function() NaTela(Function() Formularios.frmChat.txtReceber.Text).Contains("oi maria")))
    End Sub

    <Fact>
    Public Sub WebWindowsBuildTheSessionsQuery()
        ' GetParUrl builds the query from the given settings and the session; RA is the extension
        ' "201" that Inicia stored.
        Dim consulta As String = NaTela(Function() Formularios.frmWebForm.GetParUrl(New clsParametros))
        Assert.Contains("&CG=1&CA=1&AP=maria", consulta)
        Assert.Contains("&RA=201", consulta)
    End Sub

    <Fact>
    Public Sub DialogClosedByItsOwnButtonGivesTheMainWindowBack()
        ' The settings window opens modally, so the click runs without waiting.
        SemEsperar(Sub() Principal().btnconfiguracao.PerformClick())
        Assert.True(Aguarda(Function() NaTela(Function() Formularios.frmParametros.Visible)))
        ' Cancelar disposes the window from its own handler
        NaTela(Sub() Formularios.frmParametros.btncancela.PerformClick())
        ' CanSelect is false while the control or any parent is disabled or hidden, so it proves
        ' the main window got its focus back after the modal window was disposed.
        Assert.True(Aguarda(Function() NaTela(Function() Principal().Enabled AndAlso Principal().btnchat.CanSelect)))
    End Sub

    <Fact>
    Public Sub SettingsScreenShowsAndSavesTheIni()
        ' a device index saved for a sound card that is gone: the screen still shows, and saves
        ' again, the settings that follow it
        NaTela(Sub()
                   Dim parametros As New clsParametros
                   ' Device index 3 while the test machine lists a single device, as the one-item
                   ' check below shows.
                   parametros.DispositivoAudio = 3
                   parametros.URLIntegracao = "http://127.0.0.1/crm"
               End Sub)
        SemEsperar(Sub() Clica("btnconfiguracao_Click", Principal().btnconfiguracao))
        Assert.True(Aguarda(Function() NaTela(Function() Formularios.frmParametros.Visible)))
        ' The port box shows the port Inicia stored; under PORTA_TESTE it would differ, but only
        ' the logout test runs in that child run.
        Assert.Equal("15500", NaTela(Function() Formularios.frmParametros.txtPortaPhoenixServer.Text))
        Assert.Equal(1, NaTela(Function() Formularios.frmParametros.dspaudio.Items.Count))
        NaTela(Sub()
                   ' TmpLinha typed as "2" must be saved and read back as the number 2 by a new
                   ' clsParametros.
                   Formularios.frmParametros.txtTmpLinha.Text = "2"
                   Formularios.frmParametros.btngravar.PerformClick()
               End Sub)
        Assert.True(Aguarda(Function() NaTela(Function() New clsParametros().TmpLinha) = 2))
        ' Saving must not lose URLIntegracao, which the window does not show changed.
        Assert.Equal("http://127.0.0.1/crm", NaTela(Function() New clsParametros().URLIntegracao))
        ' Closes the window and puts the device and integration address back, so later tests see
        ' the defaults.
        NaTela(Sub()
                   Formularios.frmParametros.Close()
                   Dim parametros As New clsParametros
                   parametros.DispositivoAudio = 0
                   parametros.URLIntegracao = ""
               End Sub)
    End Sub

    <Fact>
    Public Sub IntegrationTransferAsksPermissionThenTransfers()
        ' Drops old frames so the request 20 below belongs to this transfer.
        Servidor.Esquece()
        Using integracao As New Net.Sockets.TcpClient("127.0.0.1", 15600)
            ' Command 7 with extension 202 first asks the server for permission with request 20,
            ' which names 202.
            Escreve(integracao, "7;202;-1")
            Dim pedido As String = Servidor.Espera("20;")
            Assert.EndsWith(";202;", pedido)
            ' Reply 1 grants it; the desktop then transfers with a request 9 ending ";0;202;0;;".
            Servidor.Responde(pedido, "1;")
            Assert.EndsWith(";0;202;0;;", Servidor.Espera("9;", 8))
        End Using
    End Sub

    <Fact>
    Public Sub ServiceRecordedCallBecomesAnMp3AndARecord()
        ' Recordings go to a year-month folder under the login's recording path, with a Ligacoes
        ' subfolder.
        Dim pasta As String = IO.Path.Combine("/tmp/gravacoes", Now.ToString("yyyy-MM"), "Ligacoes")
        ' Counts the MP3 files already there, so a file left by an earlier run cannot satisfy the
        ' final check.
        Dim antes As Integer = If(IO.Directory.Exists(pasta), IO.Directory.GetFiles(pasta, "*.mp3").Length, 0)
        Servidor.Esquece()
        ' an answered call of a service that records (field 9 = 1), attendance 77
        Servidor.Envia("0;2;66;1133334444;201;;1133334444;Atendimento;1;77;")
        ' State 66 then 129 with the recording flag at 1 starts the recording by the service's own
        ' path.
        Servidor.Envia("0;2;129;1133334444;201;;1133334444;Atendimento;1;77;")
        Assert.True(Aguarda(Function() NaTela(Function() varCliente.GravacaoIniciada)))
        ' Gives the recording time to run before the line is freed.
        Threading.Thread.Sleep(1500)
        ' the line is free again; the server still names the attendance
        Servidor.Envia("0;2;0;;;;;;0;77;")
        Dim registro As String = Servidor.Espera("18;", 10)
        Assert.NotNull(registro)
        ' Field 7 of request 18 ends in the attendance code padded to eight digits: 77 becomes
        ' "_00000077".
        Assert.EndsWith("_00000077", registro.Split(";"c)(7))
        ' The server's answer with a record number closes the exchange; the MP3 then appears,
        ' waited for up to 20 seconds.
        Servidor.Responde(registro, "99;")
        Assert.True(Aguarda(Function() IO.Directory.Exists(pasta) AndAlso IO.Directory.GetFiles(pasta, "*.mp3").Length > antes, 20))
    End Sub

    <Fact>
    Public Sub NAudioRecordedCallBecomesAnMp3AndARecord()
        Dim pasta As String = IO.Path.Combine("/tmp/gravacoes", Now.ToString("yyyy-MM"), "Ligacoes")
        NaTela(Sub()
                   Dim parametros As New clsParametros
                   ' AudioPlugInWindows 0 sends the recording through NAudio instead; the Finally
                   ' puts 1 back whatever the outcome.
                   parametros.AudioPlugInWindows = 0
               End Sub)
        Try
            Servidor.Esquece()
            Servidor.Envia("0;2;66;1133334444;201;;1133334444;Atendimento;1;78;")
            Servidor.Envia("0;2;129;1133334444;201;;1133334444;Atendimento;1;78;")
            Assert.True(Aguarda(Function() NaTela(Function() varCliente.GravacaoIniciada)))
            Threading.Thread.Sleep(1000)
            Servidor.Envia("0;2;0;;;;;;0;78;")
            Dim registro As String = Servidor.Espera("18;", 10)
            ' The attendance 78 becomes the suffix "_00000078", and the final check looks for that
            ' exact file name.
            Assert.EndsWith("_00000078", registro.Split(";"c)(7))
            Servidor.Responde(registro, "98;")
            Assert.True(Aguarda(Function() IO.Directory.Exists(pasta) AndAlso IO.Directory.GetFiles(pasta, "*_00000078.mp3").Length > 0, 20))
        Finally
            NaTela(Sub()
                       Dim parametros As New clsParametros
                       parametros.AudioPlugInWindows = 1
                   End Sub)
        End Try
    End Sub

    <Fact>
    Public Sub WebWindowsNavigateToTheAddressesTheyBuild()
        ' Points the web module at a loopback address and turns the desktop's log on, returning
        ' the log file for this hour.
        Dim log As String = LogDaWeb()
        Try
            Servidor.Envia("0;2;129;1133334444;201;;1133334444;Atendimento;0;88;")
            ' The attendance code 88 must be on the label before its click, since the
            ' qualification address carries it as ID.
            Assert.True(Aguarda(Function() NaTela(Function() Principal().lblCodAtendimento.Text) = "88"))
            Servidor.Envia("0;6;2;30;1;")
            ' Count 2 shows as "Espera 02"; clicking the label then opens its page.
            Assert.True(Aguarda(Function() NaTela(Function() Principal().lblLigEspera.Text) = "Espera 02"))
            NaTela(Sub()
                       Clica("lblCodAtendimento_Click", Principal().lblCodAtendimento)
                       Clica("lblLigEspera_Click", Principal().lblLigEspera)
                       Clica("lblPerdas_Click", Principal().lblPerdas)
                   End Sub)
            ' Read right after NaTela returns; Invoke waits for the three handlers, so their log
            ' lines are already written.
            Dim texto As String = IO.File.ReadAllText(log)
            Assert.Contains("WEB_Qualificar => http://127.0.0.1/cti/att_phoenix.php?KEY=", texto)
            ' The qualification address carries the attendance, the caller as FN, and the session
            ' fields.
            Assert.Contains("&ID=88&FN=1133334444&CG=1&CA=1&AP=maria", texto)
            Assert.Contains("lblLigEspera => http://127.0.0.1/cti/att_phoenix.php?KEY=", texto)
            Assert.Contains("WEB_MostrarPerdas => http://127.0.0.1/cti/att_phoenix.php?KEY=", texto)
        Finally
            ' Turns the log off and frees the line even if an assertion failed.
            NaTela(Sub()
                       Dim parametros As New clsParametros
                       parametros.AtivarLOG = 0
                   End Sub)
            Servidor.Envia("0;2;0;;;;;;0;0;")
        End Try
    End Sub

    ''' <summary>C15: the web module's query reads the reply of a page served on loopback, through the browser engine.</summary>
    <Fact>
    Public Sub WebQueryReadsThePagesReply()
        ' An HttpListener on its own port answers every request with the same page, until Stop
        ' makes GetContext throw and the loop ends in the empty Catch.
        Dim paginas As New Net.HttpListener
        paginas.Prefixes.Add("http://127.0.0.1:15580/")
        paginas.Start()
        Dim servidorWeb As New Threading.Thread(Sub()
                                                   Try
                                                       Do
                                                           Dim contexto As Net.HttpListenerContext = paginas.GetContext()
                                                           ' The pre element holds the value the query must
                                                           ' return, and the title is what the desktop looks
                                                           ' for.
                                                           Dim corpo() As Byte = Text.Encoding.UTF8.GetBytes("<html><head><title>Call Center LanmeZo</title></head><body><pre>0;0;0;2;0;0</pre></body></html>")
                                                           contexto.Response.OutputStream.Write(corpo, 0, corpo.Length)
                                                           contexto.Response.Close()
                                                       Loop
                                                   Catch ex As Exception
                                                   End Try
                                               End Sub)
        servidorWeb.IsBackground = True
        servidorWeb.Start()
        Try
            NaTela(Sub()
                       Dim parametros As New clsParametros
                       parametros.ModuloWEB = "http://127.0.0.1:15580/"
                       ' WEB_OK is cleared first, so finding it true later proves this page's
                       ' answer set it.
                       Principal().WEB_OK = False
                   End Sub)
            Dim resposta As Object = Nothing
            ' Run with BeginInvoke so the test thread can poll the captured result, which stays
            ' Nothing until the call returns on the UI thread.
            SemEsperar(Sub() resposta = Principal().WEB_GetValue("att_phoenix.php?cmd=agente", "agente"))
            Assert.True(Aguarda(Function() resposta IsNot Nothing, 10))
            Assert.Equal("0;0;0;2;0;0", resposta)
            ' the page's title tells the desktop that the web module answered
            Assert.True(NaTela(Function() Principal().WEB_OK))
        Finally
            NaTela(Sub()
                       Dim parametros As New clsParametros
                       parametros.ModuloWEB = ""
                   End Sub)
            ' Stops the listener, which also ends the page thread.
            paginas.Stop()
        End Try
    End Sub

    ''' <summary>A private field of the main window (the web module's settings as the clock keeps them).</summary>
    Private Shared Function Campo(ByVal nome As String) As Reflection.FieldInfo
        ' Returns Nothing when the main window has no private instance field of that name, and
        ' SetValue or GetValue on it then throws.
        Return Principal().GetType().GetField(nome, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
    End Function

    ''' <summary>
    ''' C9/C15: the clock asks the web module for the agent's settings; its recording limit enables
    ''' Gravar on a call, and a manual recording left running past it is stopped.
    ''' </summary>
    <Fact>
    Public Sub RecordingLimitFromTheWebModuleEnablesGravarAndStopsTheRecording()
        ' Sets the agent's recording limit in the web module's database (group 1, agent 1) to 2.
        Banco("UPDATE web_agente SET TempoGravacao=2 WHERE CodGrupo=1 AND CodAgente=1")
        Dim limites() As String = {"intGravacao", "intTempoMaximoReceptivo"}
        ' Keeps the current values of the two limit fields, so the Finally can put them back after
        ' the clock overwrites them.
        Dim antes() As Object = NaTela(Function() limites.Select(Function(n) Campo(n).GetValue(Principal())).ToArray())
        LigaModuloWeb()
        Try
            ' asked now rather than within the minute; a count an earlier test left on the badge is
            ' hidden first, so the wait below is for this answer
            NaTela(Sub()
                       Principal().lblAgenda.Visible = False
                       ' Clearing the stored TempoGravacao makes the clock ask the web module
                       ' again.
                       Campo("TempoGravacao").SetValue(Principal(), "")
                   End Sub)
            ' maria's two agenda entries come with the settings
            Assert.True(Aguarda(Function() NaTela(Function() Principal().lblAgenda.Visible And Principal().lblAgenda.Text = "2"), 10))
            ' A call already answered (state 129) with the recording flag at 0: Gravar must become
            ' enabled because of the limit the settings brought.
            Servidor.Envia("0;2;129;1133334444;201;;1133334444;Atendimento;0;91;")
            Assert.True(Aguarda(Function() NaTela(Function() Principal().Toolregistrar_ligacao.Enabled)))
            Servidor.Esquece()
            ' The reason window opens modally, so the click runs without waiting.
            SemEsperar(Sub() Clica("Toolregistrar_ligacao_Click", Principal().Toolregistrar_ligacao))
            ' The two reasons are the ones request 17 was answered with at login.
            Assert.True(Aguarda(Function() NaTela(Function() Formularios.frmMotivoGravacao.Visible AndAlso Formularios.frmMotivoGravacao.lsvMotivos.Items.Count = 2)))
            NaTela(Sub()
                       Formularios.frmMotivoGravacao.lsvMotivos.Items(0).Selected = True
                       ' Selects the first reason and invokes the save handler directly, with
                       ' Nothing as sender.
                       Formularios.frmMotivoGravacao.GetType().GetMethod("btngravar_Click", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Formularios.frmMotivoGravacao, New Object() {Nothing, EventArgs.Empty})
                   End Sub)
            ' The message box is answered by ClienteDeTeste's closer; Mensagem waits up to ten
            ' seconds for its text.
            Assert.NotNull(Mensagem("tempo máximo permitido para gravação", 10))
            Dim registro As String = Servidor.Espera("18;", 5)
            ' Field 2 of request 18 is the reason code: the first row gives 1
            ' (CallRecordedWithTheReasonChosen picks the second row and gets 2).
            Assert.Equal("1", registro.Split(";"c)(2))
            Servidor.Responde(registro, "98;")
            ' Once stopped at the limit, Gravar is disabled again.
            Assert.False(NaTela(Function() Principal().Toolregistrar_ligacao.Enabled))
        Finally
            NaTela(Sub()
                       Dim parametros As New clsParametros
                       parametros.ModuloWEB = ""
                       For i As Integer = 0 To limites.Length - 1
                           ' Restores both limit fields saved before the test, by position in the
                           ' same names array.
                           Campo(limites(i)).SetValue(Principal(), antes(i))
                       Next
                   End Sub)
            Servidor.Envia("0;2;0;;;;;;0;0;")
        End Try
    End Sub

    ''' <summary>C15: the lost-calls button opens the web module's page and, closed again, shows the count of calls abandoned today.</summary>
    <Fact>
    Public Sub LostCallsCountComesFromTheWebModule()
        ' Adds one call abandoned today through ODBC parameters, so the count below is at least 1.
        Banco("INSERT INTO cti_chamada (HoraEntrada, NumServico, NumAssinante, Abandonada) VALUES (NOW(), ?, ?, 'S')", "4000", "1122223333")
        ' The expected count is read from the database rather than fixed, so rows left by earlier
        ' runs are counted too.
        Dim perdidas As String = Banco("SELECT COUNT(*) FROM cti_chamada WHERE Abandonada='S' AND HoraEntrada >= CURDATE()").ToString()
        LigaModuloWeb()
        Try
            NaTela(Sub()
                       ' The window is hidden and WEB_OK cleared first, so both checks below prove
                       ' this click.
                       Formularios.frmWebPerdas.Hide()
                       Principal().WEB_OK = False
                       Clica("btnabandonadas_Click", Principal().btnabandonadas)
                   End Sub)
            ' the page's title tells the desktop that the web module answered
            Assert.True(Aguarda(Function() NaTela(Function() Formularios.frmWebPerdas.Visible And Principal().WEB_OK), 10))
            ' A second click on the same button closes the page, after which the label shows the
            ' count of calls abandoned today.
            NaTela(Sub() Clica("btnabandonadas_Click", Principal().btnabandonadas))
            ' Compared as text with the database count, e.g. 3 rows shows "3".
            Assert.True(Aguarda(Function() NaTela(Function() Principal().lblPerdas.Visible And Principal().lblPerdas.Text = perdidas), 10))
        Finally
            NaTela(Sub()
                       Formularios.frmWebPerdas.Hide()
                       Dim parametros As New clsParametros
                       parametros.ModuloWEB = ""
                   End Sub)
        End Try
    End Sub

    ''' <summary>
    ''' C4: Sair ends the program (End), so the test runs itself again in a runner of its own, from a
    ''' copy of this folder (its own INI) on another port; what the desktop sent last is printed there
    ''' as the process ends.
    ''' </summary>
    <Fact>
    Public Sub LogoutHangsUpAndEndsTheProgram()
        ' Runs only in the child process that the branch below starts with PORTA_TESTE set.
        If Environment.GetEnvironmentVariable("PORTA_TESTE") IsNot Nothing Then
            Servidor.Esquece()
            ' Prints the last request 9 when the process ends, since End in the Sair handler ends
            ' it without returning to the test.
            AddHandler AppDomain.CurrentDomain.ProcessExit, Sub() Console.WriteLine("ULTIMO " & Servidor.Espera("9;", 2))
            SemEsperar(Sub() Clica("btnsair_Click", Principal().btnsair))
            ' Keeps the test alive until End ends the process; if End never comes, the child
            ' finishes normally and prints its summary, which the parent then finds.
            Threading.Thread.Sleep(60000)
            Exit Sub
        End If
        ' A copy of the binaries in a folder of its own, so the child's settings file lives apart
        ' from this run's.
        Dim pasta As String = IO.Path.Combine(IO.Path.GetTempPath(), "saida_teste")
        IO.Directory.CreateDirectory(pasta)
        For Each arquivo As String In IO.Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory)
            ' Only binaries and config files are copied, so no settings file of this run goes
            ' along.
            If {".dll", ".exe", ".so", ".config"}.Any(Function(tipo) arquivo.EndsWith(tipo)) Then IO.File.Copy(arquivo, IO.Path.Combine(pasta, IO.Path.GetFileName(arquivo)), True)
        Next
        ' Runs only this one method in the copied folder under xunit.console.
        Dim inicio As New ProcessStartInfo("mono", "xunit.console.exe DalbeLio.Tests.dll -noappdomain -noshadow -method DalbeLio.Tests.DesktopJobTests.LogoutHangsUpAndEndsTheProgram")
        inicio.WorkingDirectory = pasta
        inicio.UseShellExecute = False
        inicio.RedirectStandardOutput = True
        ' Port 15700 gives the child its own listener and an integration port of 15800, away from
        ' this run's 15500 and 15600.
        inicio.EnvironmentVariables("PORTA_TESTE") = "15700"
        Using filho As Process = Process.Start(inicio)
            ' Reading the output to its end before WaitForExit keeps the child from blocking on a
            ' full pipe.
            Dim saida As String = filho.StandardOutput.ReadToEnd()
            filho.WaitForExit()
            Assert.Contains("ULTIMO 9;", saida)
            ' The last request 9 is the hang-up: Chr(253) in the fourth field.
            Assert.Contains(";0;" & Chr(253) & ";0;;", saida)
            ' the program ended before the runner could print its summary
            Assert.DoesNotContain("Total:", saida)
            ' End leaves exit code 0.
            Assert.Equal(0, filho.ExitCode)
        End Using
    End Sub

    <Fact>
    Public Sub InformationAgendaExtensionListAndReportWindowsOpen()
        Dim log As String = LogDaWeb()
        Try
            NaTela(Sub()
                       ' Both handlers run on the UI thread inside one NaTela, before the keys are
                       ' sent.
                       Clica("btninformacao_Click", Principal().btnInformacao)
                       Clica("btnagenda_Click", Principal().btnagenda)
                       ' "/" with no number typed: the extension list
                       Principal().txtAssinante.Text = ""
                       Tecla("/"c)
                       ' "," the calls report
                       Tecla(","c)
                   End Sub)
            Assert.True(NaTela(Function() Formularios.frmModuloWeb.Visible))
            Assert.True(NaTela(Function() Formularios.frmWebAgenda.Visible))
            ' The extension list is found by its title, the upper-case form of the
            ' AGENTE_TIP_Toolagendainterna text.
            Assert.True(NaTela(Function() Application.OpenForms.OfType(Of frmWebForm).Any(Function(f) f.Visible And f.Text = UCase(AGENTE_TIP_Toolagendainterna))))
            Assert.True(NaTela(Function() Application.OpenForms.OfType(Of frmWebForm).Any(Function(f) f.Visible And f.Text.StartsWith("RELAT"))))
            Assert.Contains("WEB_VerInformacao => http://127.0.0.1/cti/att_phoenix.php", IO.File.ReadAllText(log))
        Finally
            ' Hides every window the test opened, copying OpenForms with ToList first, and turns
            ' the log off even after a failure.
            NaTela(Sub()
                       Formularios.frmModuloWeb.Hide()
                       Formularios.frmWebAgenda.Hide()
                       For Each f As frmWebForm In Application.OpenForms.OfType(Of frmWebForm).ToList()
                           f.Hide()
                       Next
                       Dim parametros As New clsParametros
                       parametros.AtivarLOG = 0
                   End Sub)
        End Try
    End Sub

    <Fact>
    Public Sub PauseRequestIsStoredByTheWebModule()
        LigaModuloWeb()
        NaTela(Sub()
                   Dim parametros As New clsParametros
                   ' With SolicitarPausa on, choosing a reason stores a request in the web module.
                   parametros.SolicitarPausa = True
               End Sub)
        Try
            Servidor.Esquece()
            NaTela(Sub()
                       Formularios.frmMotivoPausa.Show()
                       ' The first row is reason 1, the first pair of the login's request 14
                       ' reply.
                       Formularios.frmMotivoPausa.lsvMotivos.Items(0).Selected = True
                   End Sub)
            ' The handler shows a message box, so it runs without waiting while Mensagem below
            ' collects the text.
            SemEsperar(Sub() Formularios.frmMotivoPausa.GetType().GetMethod("cmdDiscar_Click", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Formularios.frmMotivoPausa, New Object() {Nothing, EventArgs.Empty}))
            Assert.NotNull(Mensagem("Monitoramento CTI"))
            ' The pause request the desktop still sends to the server ends with field 0.
            Assert.EndsWith(";0", Servidor.Espera("4;"))
            ' kept for supervision: the agent, her group and the reason chosen (1, Lanche)
            Assert.True(Aguarda(Function() CInt(Banco("SELECT COUNT(*) FROM web_solicitacao_pausa WHERE CodGrupo=1 AND CodAgente=1 AND Apelido='maria' AND CodMotivo=1")) > 0, 10))
        Finally
            NaTela(Sub()
                       Dim parametros As New clsParametros
                       parametros.ModuloWEB = ""
                       parametros.SolicitarPausa = False
                   End Sub)
        End Try
    End Sub

    ''' <summary>The web module at a loopback address and the desktop's own log on; the log's path.</summary>
    Private Shared Function LogDaWeb() As String
        ' The log file is named by the current hour, e.g. at 14:05 the name ends "_14.log".
        Return NaTela(Function()
                          Dim parametros As New clsParametros
                          parametros.ModuloWEB = "http://127.0.0.1/cti/"
                          parametros.AtivarLOG = 1
                          Return IO.Path.Combine(Application.StartupPath, "log_" & Now.ToString("yyyy_MM_dd_HH") & ".log")
                      End Function)
    End Function

    ''' <summary>A key of the main window, as the user types it there.</summary>
    Private Shared Sub Tecla(ByVal tecla As Char)
        ' Invokes the main window's KeyPress handler with the form itself as sender.
        Principal().GetType().GetMethod("frmPrincipal_KeyPress", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Principal(), New Object() {Principal(), New KeyPressEventArgs(tecla)})
    End Sub

    <Fact>
    Public Sub InternalDialAndRedialFromTheKeys()
        ' The line is freed first and the free text awaited, so the keys below act on an idle
        ' extension.
        Servidor.Envia("0;2;0;;;;;;0;0;")
        Assert.True(Aguarda(Function() NaTela(Function() Principal().lblMensagem.Text) = AGENTE_MSG_RAMAL_LIVRE))
        Servidor.Esquece()
        NaTela(Sub()
                   Principal().txtAssinante.Text = "202"
                   Tecla("-"c)
               End Sub)
        ' "-" with "202" typed dials it internally: request 10 ends with ";0;", Chr(254) and the
        ' number.
        Assert.EndsWith(";0;" & Chr(254) & "202;", Servidor.Espera("10;"))
        NaTela(Sub()
                   Principal().txtAssinante.Text = ""
                   ' "." with nothing typed repeats the last number, giving the same request 10.
                   Tecla("."c)
               End Sub)
        Assert.EndsWith(";0;" & Chr(254) & "202;", Servidor.Espera("10;"))
    End Sub

    <Fact>
    Public Sub ExternalDialTakesTheLineThenDialsWithTheCarrier()
        Servidor.Envia("0;2;0;;;;;;0;0;")
        Assert.True(Aguarda(Function() NaTela(Function() Principal().lblMensagem.Text) = AGENTE_MSG_RAMAL_LIVRE))
        Servidor.Esquece()
        ' A number with a leading zero is an external call.
        NaTela(Sub() Principal().txtAssinante.Text = "01133334444")
        ' Run without waiting, so this thread stays free to send the state-16 event that the dial
        ' follows.
        SemEsperar(Sub() Tecla("+"c))
        Assert.Equal(Chr(254), Servidor.Espera("9;").Split(";"c)(3))
        ' the exchange gives the line (dialling)
        Servidor.Envia("0;2;16;;;;;;0;0;")
        ' carrier 21 from the login goes after the leading zero
        Assert.EndsWith(";0;" & Chr(255) & ";1;0211133334444;", Servidor.Espera("9;", 8))
        ' Frees the line so the next test starts idle.
        Servidor.Envia("0;2;0;;;;;;0;0;")
    End Sub

    <Fact>
    Public Sub PickUpAndConferenceSendTheirKeys()
        Servidor.Esquece()
        NaTela(Sub()
                   Principal().txtAssinante.Text = ""
                   ' "*" with an empty number sends pickup: the fourth field is Chr(254) followed
                   ' by "55".
                   Tecla("*"c)
               End Sub)
        Assert.Equal(Chr(254) & "55", Servidor.Espera("9;").Split(";"c)(3))
        NaTela(Sub() Clica("toolConferencia_Click", Principal().toolConferencia))
        Dim conferencia As String = Servidor.Espera("9;").Split(";"c)(3)
        ' The first conference click sends Chr(252) followed by "7"; the second sends Chr(252)
        ' followed by "0".
        Assert.Equal(Chr(252) & "7", conferencia)
        NaTela(Sub() Clica("toolConferencia_Click", Principal().toolConferencia))
        Assert.Equal(Chr(252) & "0", Servidor.Espera("9;").Split(";"c)(3))
    End Sub

    <Fact>
    Public Sub CallRecordedWithTheReasonChosen()
        Servidor.Envia("0;2;66;1133334444;201;;1133334444;Atendimento;0;79;")
        Servidor.Envia("0;2;129;1133334444;201;;1133334444;Atendimento;0;79;")
        Assert.True(Aguarda(Function() NaTela(Function() Principal().lblCodAtendimento.Text) = "79"))
        Servidor.Esquece()
        SemEsperar(Sub() Clica("Toolregistrar_ligacao_Click", Principal().Toolregistrar_ligacao))
        Assert.True(Aguarda(Function() NaTela(Function() Formularios.frmMotivoGravacao.Visible AndAlso Formularios.frmMotivoGravacao.lsvMotivos.Items.Count = 2)))
        NaTela(Sub()
                   ' Clears any selection first, so only the second row, reason 2, is selected.
                   Formularios.frmMotivoGravacao.lsvMotivos.SelectedItems.Clear()
                   Formularios.frmMotivoGravacao.lsvMotivos.Items(1).Selected = True
                   Formularios.frmMotivoGravacao.GetType().GetMethod("btngravar_Click", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Formularios.frmMotivoGravacao, New Object() {Nothing, EventArgs.Empty})
               End Sub)
        ' The recording starts only after a reason is chosen.
        Assert.True(Aguarda(Function() NaTela(Function() varCliente.GravacaoIniciada)))
        Threading.Thread.Sleep(1000)
        Servidor.Envia("0;2;0;;;;;;0;79;")
        Dim registro() As String = Servidor.Espera("18;", 10).Split(";"c)
        ' the reason chosen (2, Contestacao)
        Assert.Equal("2", registro(2))
        ' The reply carries a record number; joining the split fields back lets Responde reuse the
        ' code and NSU.
        Servidor.Responde(String.Join(";", registro), "97;")
    End Sub

    ''' <summary>
    ''' Integration frames are Chr(2) ... Chr(3), unlike the server's Chr(3) ... Chr(7).
    ''' </summary>
    Private Shared Sub Escreve(ByVal integracao As Net.Sockets.TcpClient, ByVal comando As String)
        Dim bytes() As Byte = Text.Encoding.Default.GetBytes(Chr(2) & comando & Chr(3))
        integracao.GetStream().Write(bytes, 0, bytes.Length)
    End Sub

    <Fact>
    Public Sub IntegrationPortDialsHangsUpAndTellsOfTheRing()
        Servidor.Envia("0;2;0;;;;;;0;0;")
        Assert.True(Aguarda(Function() NaTela(Function() Principal().lblMensagem.Text) = AGENTE_MSG_RAMAL_LIVRE))
        Servidor.Esquece()
        Using integracao As New Net.Sockets.TcpClient("127.0.0.1", 15600)
            ' Command 4 with 202 dials it: the same request 10 as the "-" key.
            Escreve(integracao, "4;202;-1")
            Assert.EndsWith(";0;" & Chr(254) & "202;", Servidor.Espera("10;"))
            ' Command 2 hangs up: request 9 with Chr(253).
            Escreve(integracao, "2;-1")
            Assert.Equal(Chr(253), Servidor.Espera("9;").Split(";"c)(3))
            Servidor.Envia("0;2;66;1133334444;201;;1133334444;Atendimento;0;81;")
            Dim resposta(199) As Byte
            integracao.ReceiveTimeout = 5000
            ' A ring (state 66) is told on the integration socket as "1;" followed by an empty
            ' field and the caller, framed by Chr(2) and Chr(3).
            Dim aviso As String = Text.Encoding.Default.GetString(resposta, 0, integracao.GetStream().Read(resposta, 0, resposta.Length))
            Assert.Equal(Chr(2) & "1;;1133334444" & Chr(3), aviso)
        End Using
        ' Frees the line with the same attendance code.
        Servidor.Envia("0;2;0;;;;;;0;81;")
    End Sub

    <Fact>
    Public Sub FileIntegrationTellsOfTheRingAndAnswers()
        Dim pasta As String = IO.Path.Combine(IO.Path.GetTempPath(), "integracao_teste")
        IO.Directory.CreateDirectory(pasta)
        NaTela(Sub()
                   Dim parametros As New clsParametros
                   parametros.URLIntegracao = pasta
                   ' Type 2 is file integration in the folder set as URLIntegracao.
                   parametros.TipoIntegracao = 2
               End Sub)
        Try
            Servidor.Envia("0;2;66;1144445555;201;;1144445555;Atendimento;0;82;")
            ' A ring writes le.tmp in the folder, beginning with the caller; LidoAoFechar waits
            ' until it can be read with text in it.
            Assert.StartsWith("1144445555", LidoAoFechar(IO.Path.Combine(pasta, "le.tmp")))
            Servidor.Esquece()
            ' An empty la.txt dropped in the folder makes the desktop answer the call and then
            ' delete the file.
            IO.File.WriteAllText(IO.Path.Combine(pasta, "la.txt"), "")
            Assert.Equal(Chr(254), Servidor.Espera("9;").Split(";"c)(3))
            Assert.False(IO.File.Exists(IO.Path.Combine(pasta, "la.txt")))
        Finally
            ' Turns the integration off and frees the line whatever the outcome.
            NaTela(Sub()
                       Dim parametros As New clsParametros
                       parametros.TipoIntegracao = 0
                   End Sub)
            Servidor.Envia("0;2;0;;;;;;0;82;")
        End Try
    End Sub

    <Fact>
    Public Sub CompactViewAndTimeLabelToggleFromTheirLabels()
        NaTela(Sub()
                   Dim parametros As New clsParametros
                   ' TelaUsuario 0 starts from the full view, so the first click compacts.
                   parametros.TelaUsuario = 0
               End Sub)
        Dim inteira As Integer = NaTela(Function() Principal().Height)
        NaTela(Sub() Clica("lblEstadoAgente_Click", Principal().lblEstadoAgente))
        ' Compacted, the window's height is the extension-state group's height plus 27.
        Assert.Equal(NaTela(Function() Principal().grestadoramal.Height + 27), NaTela(Function() Principal().Height))
        NaTela(Sub() Clica("lblEstadoAgente_Click", Principal().lblEstadoAgente))
        Assert.True(NaTela(Function() Principal().Height) > 200)
        ' A second click restores the full height measured before.
        Assert.Equal(inteira, NaTela(Function() Principal().Height))
        NaTela(Sub()
                   Principal().lblTempo.Text = "Tempo Ramal:"
                   Clica("lblTempo_Click", Principal().lblTempo)
               End Sub)
        ' Clicking the time label switches "Tempo Ramal:" to "Tempo Pausa:".
        Assert.Equal("Tempo Pausa:", NaTela(Function() Principal().lblTempo.Text))
    End Sub

    <Fact>
    Public Sub HoldParksTheCallInAPauseAndRetrieveTakesItBack()
        ' the agent is out of pause (as when a call is routed to her)
        NaTela(Sub() Principal().EstadoAgenteLivre())
        Servidor.Envia("0;2;129;1133334444;201;;1133334444;Atendimento;0;83;")
        Assert.True(Aguarda(Function() NaTela(Function() varCliente.EstadoRamal) = "129"))
        Servidor.Esquece()
        ' The hold handler waits on the server's answer to request 5, so it runs without waiting.
        SemEsperar(Sub() Clica("toolRetencao_Click", Principal().toolRetencao))
        ' the hold puts the agent in a productive pause first
        Dim pausa As String = Servidor.Espera("5;")
        ' The productive pause request ends ";1;0;"; once it is answered, the hold's request 9
        ' follows.
        Assert.EndsWith(";1;0;", pausa)
        Servidor.Responde(pausa, "1;")
        ' the hold's announcement (Retencao) marked R, the park
        Assert.Equal("R", Servidor.Espera("9;").Split(";"c)(5))
        SemEsperar(Sub() Clica("toolRetencao_Click", Principal().toolRetencao))
        ' Captura & Retencao & "9" marked C, the retrieve
        Assert.Equal("C", Servidor.Espera("9;").Split(";"c)(5))
        Dim fim As String = Servidor.Espera("5;")
        ' After the retrieve, the pause is left with a request 5 ending ";0;0;".
        Assert.EndsWith(";0;0;", fim)
        Servidor.Responde(fim, "0;")
        Servidor.Envia("0;2;0;;;;;;0;83;")
    End Sub

    <Fact>
    Public Sub EveryExtensionStateShowsItsOwnText()
        Dim livre As String = AGENTE_MSG_RAMAL_LIVRE
        Dim textos As New Dictionary(Of Integer, String)
        ' Each state is entered from a free line, so its text must differ from the free text to
        ' pass.
        For Each estado As Integer In {1, 2, 3, 16, 17, 32, 33, 35, 36, 64, 65, 66, 67, 68, 71, 72, 128, 129, 130, 131, 132, 134, 193, 194}
            Servidor.Envia("0;2;0;;;;;;0;0;")
            Assert.True(Aguarda(Function() NaTela(Function() Principal().lblMensagem.Text) = livre))
            Servidor.Envia("0;2;" & estado & ";201;202;;1133334444;Atendimento;0;0;")
            ' The state number goes into the failure message, naming the state that showed no text
            ' of its own.
            Assert.True(Aguarda(Function() NaTela(Function() Principal().lblMensagem.Text) <> livre), "estado " & estado)
            textos(estado) = NaTela(Function() Principal().lblMensagem.Text)
        Next
        ' 133, the internal conference, keeps the call's text and marks the conference button
        Servidor.Envia("0;2;133;201;202;;1133334444;Atendimento;0;0;")
        ' State 133 is checked by the conference button rather than by the message; the button is
        ' unchecked afterwards for later tests.
        Assert.True(Aguarda(Function() NaTela(Function() Principal().toolConferencia.Checked)))
        NaTela(Sub() Principal().toolConferencia.Checked = False)
        Servidor.Envia("0;2;0;;;;;;0;0;")
        ' a call waiting behind the current one shows its caller
        NaTela(Sub() Principal().txtAssinante.Text = "")
        Servidor.Envia("0;2;193;201;202;;1133334444;Atendimento;0;0;")
        Assert.True(Aguarda(Function() NaTela(Function() Principal().txtAssinante.Text) = "1133334444"))
        Servidor.Envia("0;2;0;;;;;;0;0;")
        ' Spot checks: 66 shows the external call text, 129 the external busy text.
        Assert.Equal(AGENTE_MSG_LIGACAO_EXTERNA, textos(66))
        Assert.Equal(AGENTE_MSG_OCUPADO_EXTERNA, textos(129))
    End Sub

    <Fact>
    Public Sub UrlIntegrationOpensTheAddressOfTheRing()
        Dim atalho As String = IO.Path.Combine(IO.Path.GetTempPath(), "temp.url")
        ' Deleted first, so LidoAoFechar can only read the file this ring writes.
        IO.File.Delete(atalho)
        NaTela(Sub()
                   Dim parametros As New clsParametros
                   parametros.URLIntegracao = "http://127.0.0.1/crm"
                   ' Type 1 opens the ring as an address built on URLIntegracao.
                   parametros.TipoIntegracao = 1
               End Sub)
        Try
            Servidor.Envia("0;2;66;1155556666;201;;1155556666;Atendimento;0;84;")
            ' The address carries the caller, the registration 1001 from the login reply and
            ' today's date as yyyy-MM-dd.
            Assert.Contains("URL=http://127.0.0.1/crm?telefone=1155556666&matricula=1001&datainicio=" & Now.ToString("yyyy-MM-dd"), LidoAoFechar(atalho))
        Finally
            NaTela(Sub()
                       Dim parametros As New clsParametros
                       parametros.TipoIntegracao = 0
                   End Sub)
            Servidor.Envia("0;2;0;;;;;;0;84;")
        End Try
    End Sub

    <Fact>
    Public Sub LoginRefusalsShowTheirMessages()
        ' Refusal code mapped to the text it must show; code 8 adds the extension 201 to its text.
        Dim esperadas As New Dictionary(Of Integer, String) From {
            {2, LOGIN_MSG_Informações_Inválida}, {3, LOGIN_MSG_LoginErrado}, {4, LOGIN_MSG_Login_Desativado},
            {5, LOGIN_MSG_Horario_Login}, {8, LOGIN_MSG_Ramal_1 & "201"}, {10, LOGIN_MSG_Usuários_permitidos},
            {99, LOGIN_MSG_ValidaçãoLog}, {12, LOGIN_MSG_Status}}
        Try
            For Each codigo As Integer In esperadas.Keys
                ' A login reply as RecebePacoteLogin receives it: items "1", "0" and the refusal
                ' code.
                Dim resposta As New Collection
                resposta.Add("1")
                resposta.Add("0")
                resposta.Add(CStr(codigo))
                ' The refusal shows a modal message box, so the call runs without waiting.
                SemEsperar(Sub() Formularios.frmLogin.RecebePacoteLogin(resposta))
                ' An empty text would match any message box in Mensagem, so each text must be set
                ' for this region.
                Assert.NotEqual("", esperadas(codigo))
                Assert.NotNull(Mensagem(esperadas(codigo)))
            Next
        Finally
            ' Hides the login window the refusals left open, even after a failure.
            NaTela(Sub() Formularios.frmLogin.Hide())
        End Try
    End Sub
End Class
