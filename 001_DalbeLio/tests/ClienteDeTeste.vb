Imports System.Net
Imports System.Net.Sockets
Imports System.Windows.Forms

''' <summary>
''' Test helper: the desktop as its start joins it (frmPrincipal's Load connects and opens the
''' login window), on a UI thread of its own, against a test's own loopback socket that plays the
''' server with the packets the server sends (port 15500, or PORTA_TESTE for a run of its own). Code that touches the forms runs on
''' that thread (NaTela): the default form instances belong to it.
''' </summary>
Friend Module ClienteDeTeste
    Private ui As Control
    Private escuta As TcpListener
    Public Servidor As ServidorFalso
    Public ReadOnly Mensagens As New List(Of String)

    ''' <summary>The desktop's default form instances (those of the UI thread).</summary>
    Public ReadOnly Property Formularios As Global.DalbeLio.My.MyProject.MyForms
        Get
            Return Global.DalbeLio.My.MyProject.Forms
        End Get
    End Property

    ''' <summary>The UI thread (one for every test: Mono's WinForms keeps to the thread that began it).</summary>
    Private Sub Tela()
        If ui IsNot Nothing Then Exit Sub
        Dim pronto As New Threading.ManualResetEvent(False)
        Dim t As New Threading.Thread(Sub()
                                          ui = New Control()
                                          ui.CreateControl()
                                          pronto.Set()
                                          Application.Run()
                                      End Sub)
        t.SetApartmentState(Threading.ApartmentState.STA)
        t.IsBackground = True
        t.Start()
        pronto.WaitOne()
        ' at the end of the run the desktop's loop is ended, as closing it would
        AddHandler AppDomain.CurrentDomain.ProcessExit, Sub()
                                                            ui.BeginInvoke(Sub() Application.ExitThread())
                                                            t.Join(3000)
                                                        End Sub
        ' message boxes are answered (and their text kept) as a user would close them
        Dim fechador As New Threading.Thread(Sub()
                                                 Do
                                                     Threading.Thread.Sleep(100)
                                                     Try
                                                         ui.Invoke(Sub()
                                                                         For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                                                             If f.GetType().Name = "MessageBoxForm" Then
                                                                                 SyncLock Mensagens
                                                                                     ' Mono's message box draws its text: it is kept in a field of its own
                                                                                     Dim texto As Reflection.FieldInfo = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                                                                                     Mensagens.Add(String.Join(" ", f.Controls.Cast(Of Control).Select(Function(c) c.Text)) & " " & f.Text & " " & If(texto Is Nothing, "", CStr(texto.GetValue(f))))
                                                                                 End SyncLock
                                                                                 ' the first button answers: OK or Yes
                                                                                 Dim primeiro As Button = f.Controls.OfType(Of Button).OrderBy(Function(b) b.Left).FirstOrDefault()
                                                                                 If primeiro IsNot Nothing Then
                                                                                     primeiro.PerformClick()
                                                                                 Else
                                                                                     f.DialogResult = DialogResult.Yes
                                                                                     f.Close()
                                                                                 End If
                                                                             End If
                                                                         Next
                                                                     End Sub)
                                                     Catch ex As Exception
                                                     End Try
                                                 Loop
                                             End Sub)
        fechador.IsBackground = True
        fechador.Start()
    End Sub

    Public Sub Inicia()
        Tela()
        If Servidor IsNot Nothing Then Exit Sub
        Dim porta As Integer = Val(If(Environment.GetEnvironmentVariable("PORTA_TESTE"), "15500"))
        NaTela(Sub()
                   Dim p As New clsParametros
                   p.IPPhoenixServer = "127.0.0.1"
                   p.PortaPhoenixServer = porta
                   p.PortaIntegracao = porta + 100
                   p.Ramal = "201"
               End Sub)
        escuta = New TcpListener(IPAddress.Loopback, porta)
        escuta.Start()
        ui.BeginInvoke(Sub() Formularios.frmPrincipal.Show())
        Servidor = New ServidorFalso(escuta.AcceptTcpClient())
        ' what the server sends on accept: the licence splash
        Servidor.Envia("0;10;Empresa Exemplo;Rua das Flores, 100;Sao Paulo;SP;01000-000;00.000.000/0001-00;ISENTO;contato@exemplo.com;Supervisor;0;Posicao de Atendimento;5;")
    End Sub

    ''' <summary>Logs the desktop in through its login window, answering as the server does.</summary>
    Public Sub Entra()
        Inicia()
        If NaTela(Function() varCliente.Autenticado) Then Exit Sub
        NaTela(Sub()
                   Formularios.frmLogin.txtAgente.Text = "maria"
                   Formularios.frmLogin.txtSenha.Text = "segredo"
                   Formularios.frmLogin.txtGrupo.Text = "Vendas"
                   Formularios.frmLogin.Login()
               End Sub)
        Dim login As String = Servidor.Espera("1;")
        Servidor.Responde(login, "1;11;21;/tmp/gravacoes/;1;1;0;1001;;False;1.0.0.0;Draravo;")
        Servidor.Responde(Servidor.Espera("14;"), "1;Lanche;2;Treinamento;")
        Servidor.Responde(Servidor.Espera("17;"), "1;Qualidade;2;Contestacao;")
        Aguarda(Function() NaTela(Function() Formularios.frmPrincipal.Visible And varCliente.Autenticado))
    End Sub

    ''' <summary>Runs on the UI thread without waiting (for what opens a modal window).</summary>
    Public Sub SemEsperar(ByVal a As Action)
        Tela()
        ui.BeginInvoke(a)
    End Sub

    Public Function NaTela(Of T)(ByVal f As Func(Of T)) As T
        Tela()
        Return CType(ui.Invoke(f), T)
    End Function

    Public Sub NaTela(ByVal a As Action)
        Tela()
        ui.Invoke(a)
    End Sub

    Public Function Aguarda(ByVal condicao As Func(Of Boolean), Optional ByVal segundos As Double = 5) As Boolean
        Dim limite As Date = Now.AddSeconds(segundos)
        Do Until condicao()
            If Now > limite Then Return False
            Threading.Thread.Sleep(20)
        Loop
        Return True
    End Function

    ''' <summary>The text of a message box the desktop showed since the call began, or Nothing.</summary>
    Public Function Mensagem(ByVal trecho As String, Optional ByVal segundos As Double = 5) As String
        Dim achada As String = Nothing
        Aguarda(Function()
                    SyncLock Mensagens
                        achada = Mensagens.FirstOrDefault(Function(m) m.Contains(trecho))
                        If achada IsNot Nothing Then Mensagens.Remove(achada)
                    End SyncLock
                    Return achada IsNot Nothing
                End Function, segundos)
        Return achada
    End Function

    ''' <summary>What a file the desktop writes holds once the desktop has closed it, or "".</summary>
    Public Function LidoAoFechar(ByVal caminho As String) As String
        Dim lido As String = ""
        Aguarda(Function()
                    Try
                        lido = IO.File.ReadAllText(caminho)
                    Catch ex As IO.IOException
                    End Try
                    Return lido <> ""
                End Function)
        Return lido
    End Function
End Module

''' <summary>The server's side of the desktop's socket: STX/BEL frames both ways.</summary>
Friend Class ServidorFalso
    Private ReadOnly cliente As TcpClient
    Private ReadOnly quadros As New List(Of String)
    Private resto As String = ""

    Public Sub New(ByVal c As TcpClient)
        cliente = c
    End Sub

    Public Sub Envia(ByVal texto As String)
        Dim bytes() As Byte = Text.Encoding.Default.GetBytes(Chr(3) & texto & Chr(7))
        cliente.GetStream().Write(bytes, 0, bytes.Length)
    End Sub

    ''' <summary>Answers a request with its code and NSU followed by the fields.</summary>
    Public Sub Responde(ByVal pedido As String, ByVal campos As String)
        Dim p() As String = pedido.Split(";"c)
        Envia(p(0) & ";" & p(1) & ";" & campos)
    End Sub

    ''' <summary>The first frame from the desktop (not yet taken) that starts with the prefix.</summary>
    Public Function Espera(ByVal prefixo As String, Optional ByVal segundos As Double = 5) As String
        Dim limite As Date = Now.AddSeconds(segundos)
        Do
            Dim achado As String = quadros.FirstOrDefault(Function(q) q.StartsWith(prefixo))
            If achado IsNot Nothing Then
                quadros.Remove(achado)
                Return achado
            End If
            If Now > limite Then Return Nothing
            Dim s As NetworkStream = cliente.GetStream()
            If s.DataAvailable Then
                Dim buffer(65535) As Byte
                resto &= Text.Encoding.Default.GetString(buffer, 0, s.Read(buffer, 0, buffer.Length))
                Do While resto.Contains(Chr(7))
                    Dim fim As Integer = resto.IndexOf(Chr(7))
                    quadros.Add(resto.Substring(0, fim).TrimStart(Chr(3)))
                    resto = resto.Substring(fim + 1)
                Loop
            Else
                Threading.Thread.Sleep(10)
            End If
        Loop
    End Function

    Public Sub Esquece()
        Espera(Chr(0), 0.3)
        quadros.Clear()
    End Sub
End Class
