Partial Class frmPrincipal
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handles ImeModeChanged. The static flag keeps its value between events on this form
    ''' instance, so WEB_VerificarGravacao is called at most once, and only after the form is
    ''' visible, the client is authenticated and booSupervisorOK is set. It then moves focus back to
    ''' txtAssinante when another control is active. Any exception is swallowed by the empty Catch.
    ''' </summary>
    Private Sub frmPrincipal_ImeModeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ImeModeChanged
        Static blnGravacaoDisponivel As Boolean
        Try
            ' Se tem gravação, então verifica quantos minutos disponível em disco
            If Not blnGravacaoDisponivel And Me.Visible And varCliente.Autenticado And booSupervisorOK Then
                ' The flag is set before the web call, so a failing WEB_VerificarGravacao is not
                ' retried on later events.
                blnGravacaoDisponivel = True
                TempoGravacao = WEB_VerificarGravacao()
            End If
            If Me.Visible And Not Form.ActiveForm.ActiveControl.Name = "txtAssinante" Then
                txtAssinante.Focus()
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Keyboard shortcuts. Escape (27) and Enter (13) send the dial packet with Chr(253) or
    ''' Chr(254), as commands 2 and 1 of AnalisaPacoteIntegracao do. The symbol keys set e.Handled
    ''' so the character is not typed, then take the line off hook, show lists or start capture.
    ''' </summary>
    Private Sub frmPrincipal_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        Try
            If Asc(e.KeyChar) = 27 Then
                ' O Escape
                EnviaPacoteDiscaPeloRamal(Chr(253), 0, "")
            ElseIf Asc(e.KeyChar) = 13 Then
                ' O Enter
                EnviaPacoteDiscaPeloRamal(Chr(254), 0, "")
            ElseIf e.KeyChar = "/" Then
                ' Se teclar / e tiver conteúdo no número do telefone e tiver pelo menos um dígito
                e.Handled = True

                ' With a number typed, "/" dials it as an internal call (Externa = 0). With an
                ' empty box it shows the extension list instead.
                If txtAssinante.Text.Trim <> "" Then
                    varCliente.Externa = 0
                    EnviaPacoteGanchoRamal(1)
                Else
                    ' Mostrar a lista de Ramais
                    WEB_VerListaRamais()
                End If
            ElseIf e.KeyChar = "," Then
                ' Se teclar , então mostrar lista de chamadas no computador
                e.Handled = True
                WEB_VerChamadas()
            ElseIf e.KeyChar = "*" Then
                ' Se teclar * então inicia gravação corrente
                e.Handled = True
                EnviaPacoteCaptura()
            ElseIf e.KeyChar = "+" Then
                ' Se pressionar nas teclas de + ou - então envia pacote para mover recurso
                ' Se truncou o número tentar recuperar da TAG.
                If txtAssinante.Text = "" Then
                    ' The Tag is copied back only when it is longer than 7 characters. For
                    ' example, a Tag of "1133334444" is restored into the empty box, while "1234"
                    ' is not.
                    If Len(txtAssinante.Tag.ToString) > 7 Then txtAssinante.Text = txtAssinante.Tag
                End If
                e.Handled = True
                ' "+" marks the call as external (Externa = 1) before going off hook, while "-"
                ' below does the same with Externa = 0.
                varCliente.Externa = 1
                EnviaPacoteGanchoRamal(1)
            ElseIf e.KeyChar = "-" Then
                e.Handled = True
                varCliente.Externa = 0
                EnviaPacoteGanchoRamal(1)
            ElseIf e.KeyChar = "." Then
                e.Handled = True
                ' "." redials by restoring both the last call type and the last number before the
                ' hook packet is sent.
                varCliente.Externa = varCliente.UltimoTipo
                txtAssinante.Text = varCliente.UltimoTelefone
                EnviaPacoteGanchoRamal(1)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Resets the state fields and refuses to run twice. It then loops until the TCP client is
    ''' connected and receiving, and opens the optional integration listener. Next it places the
    ''' window, records the local IP and sizes the form. Last, it shows the login dialog if the
    ''' client is not yet authenticated.
    ''' </summary>
    Private Sub frmPrincipal_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim StatusConexao As Boolean
        ' Apelido "FIM" is also the stop signal in ReceiveCallBackIntegracao. Here it skips the
        ' whole initialisation.
        If varCliente.Apelido = "FIM" Then Exit Sub
        ' Define que está tudo assincrono.
        intGravacao = -1
        intTempoMaximoReceptivo = -1
        intBackupEstacao = -1
        booSupervisorOK = False
        booAtivarLOG = (Parametros.AtivarLOG <> 0)
        ''-----------------Checa a existência de um processo-----------------------
        If PrevInstance() Then
            MsgBox("Existe um processo semelhante ainda não encerrado, por favor aguarde encerramento e tente novamente!", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly)
            End
        End If

        Dim NomeMaquinaGUID As String = Environ("UserName")
        Dim NomeMaquina As String = Environ("COMPUTERNAME")

        IdiomaAgente()

        ' Making the labels children of the buttons draws them on top of the buttons, with
        ' positions relative to each button.
        Me.lblAgenda.Parent = Me.btnagenda
        Me.lblPerdas.Parent = Me.btnabandonadas

        ' Retries until the connection and receive start. On timeout or refusal the user may retry
        ' or, by answering No, end the process. Any other socket error closes the form and ends
        ' the application.
        Do
            Try
                Dim Cliente As New Net.Sockets.TcpClient
                ' When IPPhoenixServer equals "ServerLanmeZo", the parameters dialog is shown
                ' instead of connecting.
                If Parametros.IPPhoenixServer = "ServerLanmeZo" Then
                    frmParametros.Tela = "principal"
                    MostraDialogo(frmParametros)
                Else
                    Cliente.Connect(Parametros.IPPhoenixServer, Parametros.PortaPhoenixServer)
                    StatusConexao = True
                End If
                varCliente.Sock = Cliente.Client
                ' Incoming bytes land in the shared buff array and are handled by ReceiveCallBack.
                ' The socket is passed as state so the callback can finish the read on it.
                Cliente.Client.BeginReceive(buff, 0, buff.Length, Net.Sockets.SocketFlags.None, AddressOf ReceiveCallBack, Cliente.Client)
                Exit Do
            Catch ex As Net.Sockets.SocketException
                Select Case ex.SocketErrorCode
                    Case Net.Sockets.SocketError.TimedOut, Net.Sockets.SocketError.ConnectionRefused
                        If MsgBox(ex.Message & vbCr & "Tentar novamente?", MsgBoxStyle.YesNo) = vbYes Then
                            ' StatusConexao becomes True only after Connect returns. A failure
                            ' before that reopens the parameters dialog so the next pass uses the
                            ' new values. A failure after it closes the form.
                            If Not StatusConexao Then
                                frmParametros.Tela = "principal"
                                MostraDialogo(frmParametros)
                            Else
                                MsgBox(AGENTE_MSG_CLIENTE_DESCONECTADO, MsgBoxStyle.Critical)
                                Me.Close()
                                Exit Do
                            End If
                        Else
                            End
                        End If
                    Case Else
                        MsgBox(ex.Message & vbCr & "Falha de comunicação com Porta de Conexão.", MsgBoxStyle.Critical)
                        Me.Close()
                        End
                End Select
            End Try
        Loop

        ' Linha de comando
        If System.Environment.GetCommandLineArgs.Length > 1 Then
            Dim Parametro As String() = System.Environment.GetCommandLineArgs()
        End If
        If Parametros.SempreVisivel Then
            Me.TopMost = True
        End If
        AtivarPOPUP = Parametros.PopUP

        IdomaParametro()

        '-------Ativar Porta de Integração-------
        If Parametros.TipoIntegracao = 0 Then
            If Parametros.PortaIntegracao > 0 Then
                Dim serv As Net.Sockets.TcpListener = New Net.Sockets.TcpListener(Net.IPAddress.Any, Parametros.PortaIntegracao)
                Try
                    serv.Start()
                    serv.BeginAcceptSocket(AddressOf AcceptCallBackIntegracao, serv)
                Catch exInternal As Exception
                    MsgBox("Falha na Porta Integração!" & vbCrLf & exInternal.Message, MsgBoxStyle.Exclamation)
                End Try
            End If
        End If

        ' Posiciona a tela no top e left
        Try
            ' PosicaoTela 1 centres the form. Otherwise the saved WindowTOP/WindowLEFT are used
            ' unless the form would pass the primary screen's edge, in which case it centres as
            ' well. A negative saved value keeps the current coordinate and writes it back into
            ' Parametros.
            If Parametros.PosicaoTela = 1 Then
                Me.StartPosition = FormStartPosition.CenterScreen
            Else
                '' Posiciona a tela de acordo com TOP e LEFT
                Dim [sTOP] As String = Parametros.WindowTOP
                Dim sLEFT As String = Parametros.WindowLEFT

                If (Me.Height + [sTOP]) > Screen.PrimaryScreen.Bounds.Height Or (Me.Width + sLEFT) > Screen.PrimaryScreen.Bounds.Width Then
                    Me.StartPosition = FormStartPosition.CenterScreen
                Else
                    ' Inicia pelo TOP
                    If Val([sTOP]) >= 0 Then Me.Top = [sTOP] Else Parametros.WindowTOP = Me.Top
                    ' Inicia pelo LEFT
                    If Val(sLEFT) >= 0 Then Me.Left = sLEFT Else Parametros.WindowLEFT = Me.Left
                End If
            End If
            ' ------------- Descobre IP local da estação
            ips = Net.Dns.GetHostAddresses(Net.Dns.GetHostName)
            If UBound(ips) > 0 Then IPServer = ips(1).ToString() Else IPServer = ips(0).ToString
            For Z As Integer = 0 To ips.Length - 1
                If Len(ips(Z).ToString()) < 20 And InStr(ips(Z).ToString(), ":") = 0 Then
                    IPServer = ips(Z).ToString()
                    Exit For
                End If
            Next
            varCliente.IPCliente = IPServer
        Catch ex As Exception
        End Try

        ''' redimensiona a tela principal para visualizar uma boa parte da tela excluindo o email
        Me.Height = (grestadoramal.Height + grteclado.Height + gropcoes.Height + grferramenta.Height + grmsg.Height + grtelefone.Height + 30)
        btnabandonadas.Enabled = Parametros.RetornoLigacaoAbandonada

        ' The main form stays hidden while frmLogin is shown through MostraDialogo.
        If Not varCliente.Autenticado Then
            Me.Hide()
            MostraDialogo(frmLogin)
        End If

    End Sub

    ' Cria socket para receber integrações futuras de pacotes.
    Private Sub AcceptCallBackIntegracao(ByVal ar As IAsyncResult)
        Try
            ' vamos retornar o cliente tcp
            Dim serv As Net.Sockets.TcpListener = ar.AsyncState
            ' The accepted socket goes into the shared SocketIntegracao field. Each new connection
            ' replaces the reference to the previous one.
            SocketIntegracao = serv.EndAcceptSocket(ar)
            SocketIntegracao.BeginReceive(buffIntegracao, 0, buffIntegracao.Length, Net.Sockets.SocketFlags.None, AddressOf ReceiveCallBackIntegracao, SocketIntegracao)
            ' Inicia outro pedido de acesso
            serv.BeginAcceptSocket(AddressOf AcceptCallBackIntegracao, serv)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Decodes each read with the system default encoding and keeps it only if it starts with STX
    ''' (Chr(2)) and contains ETX (Chr(3)). After a non-empty read it receives again. A read of zero
    ''' bytes means the peer closed, so the socket is closed. On Error Resume Next lets any failure
    ''' fall through to the next statement.
    ''' </summary>
    Private Sub ReceiveCallBackIntegracao(ByVal ar As IAsyncResult)
        ' Aguarda receber pacotes de Integração e após tratamento desparam para analizar.
        On Error Resume Next
        ' se terminar 
        If varCliente.Apelido = "FIM" Then Exit Sub
        SocketIntegracao = ar.AsyncState
        Dim recebido As Int32 = SocketIntegracao.EndReceive(ar)
        If recebido > 0 Then
            ' envia para a função de tratamento de pacotes
            Dim strPacote As String = ""
            strPacote = System.Text.Encoding.Default.GetString(buffIntegracao, 0, recebido)
            If strPacote.Substring(0, 1) = Chr(2) Then
                If InStr(strPacote, Chr(3)) Then
                    ' Keeps the text between STX and the first ETX. For STX & "3;x" & ETX, InStr
                    ' returns 5 and Substring(1, 3) gives "3;x". Data after that ETX in the same
                    ' read is dropped.
                    strPacote = strPacote.Substring(1, InStr(strPacote, Chr(3)) - 2)
                    strPacote = strPacote.Substring(InStr(strPacote, Chr(3)))
                    AnalisaPacoteIntegracao(TrataPacote(strPacote))
                End If
            End If

            SocketIntegracao.BeginReceive(buffIntegracao, 0, buffIntegracao.Length, Net.Sockets.SocketFlags.None, AddressOf ReceiveCallBackIntegracao, SocketIntegracao)
        Else
            SocketIntegracao.Close()
        End If
    End Sub

    ' Trata pacotes recebidos do Sistema BDMKT
    Sub AnalisaPacoteIntegracao(colPacote As Collection)
        On Error GoTo L0

        ' Exits only when the client lacks KitIntegracao and the packet's last item is not -1. A
        ' last item of -1 is processed even without the kit.
        If Not varCliente.KitIntegracao And colPacote(colPacote.Count) <> -1 Then Exit Sub

        ' A call from the socket callback thread is reposted to the UI thread and returns. The
        ' packet is wrapped in an Object array because BeginInvoke takes its arguments that way.
        If Me.InvokeRequired Or Threading.Thread.CurrentThread.IsThreadPoolThread Then
            Dim reg() As Object = {colPacote}
            BeginInvoke(New delegateIntegracao(AddressOf AnalisaPacoteIntegracao), reg)
        Else
            Dim Telefone As String = ""
            Dim TelefoneOriginal As String = ""

            Select Case colPacote.Item(1)
                Case 1
                    ' Eexecuta chatHang
                    EnviaPacoteDiscaPeloRamal(Chr(254), 0, "")
                Case 2
                    ' Executa ChatHandOut
                    varCliente.AgenteDesligou = True
                    EnviaPacoteDiscaPeloRamal(Chr(253), 0, "")
                    SetAssinante("", 3)
                Case 3
                    ' Executa ChatDial
                    ' Define que foi chamada de Integração
                    Dim prefixo = "00"
                    If colPacote(3) <> "" Then
                        If colPacote(2) = "" Then prefixo &= varCliente.OperadoraPadrao
                        Telefone = prefixo & colPacote(2) & colPacote(3) & colPacote(4) & colPacote(5)
                    ElseIf colPacote(4) <> "" Then
                        Telefone = "0" & If(colPacote(2) = "", varCliente.OperadoraPadrao, colPacote(2)) & colPacote(4) & colPacote(5)
                    Else
                        Telefone = colPacote(5)
                    End If
                    ' Only a six-item packet marks the call as coming from integration. Any other
                    ' length clears the flag.
                    varCliente.Integracao = colPacote.Count = 6
                    SetAssinante(Telefone, 1)
                Case 4
                    ' Executa ChatTransfer
                    ' Se o telefone não for vazio então transfere para alguem.
                    If colPacote(2) <> "" Then
                        Telefone = colPacote(2)
                        SetAssinante(Telefone, 2)
                    End If
                Case 5
                    ' Executa ShowForm
                    ' Não executar nada
                Case 6
                    ' Executa pausa agente
                    If lblEstadoAgente.Text = AGENTE_PAUSA_LOGIN Then
                        toolPausaProdutiva.Enabled = False
                        Dim colRetorno As Collection = Nothing
                        If EnviaPacotePausaEventual(False, False, colRetorno) = 1 Then RecebePacotePausaEventual(colRetorno)
                    Else
                        ' Entra em modo de Pausa ENVIA PAUSA PARA SERVIÇO
                        ' Se DESLIGA = 1 então é código de pausa produtiva,
                        ' segunda parte será descrição
                        If colPacote(3) = 1 Then
                            ' Verifica a description do pacote
                            Dim uniMotivo As stcMotivo
                            ' The loop stops at the motive whose Cod equals item 2, leaving it in
                            ' uniMotivo so its description can be used.
                            For Each uniMotivo In varCliente.MotivoPausaProdutiva
                                If uniMotivo.Cod = Val(colPacote(2)) Then Exit For
                            Next
                            ' Envia um pacote de PausaProdutiva
                            varCliente.DescricaoPausaProdutiva = uniMotivo.Desc
                            ' The description is stored before sending, but the button is pressed
                            ' only when the send returns 1.
                            If EnviaPacotePausaProdutiva(True, Val(colPacote(2))) = 1 Then
                                toolPausaProdutiva.Checked = True
                                toolPausaProdutiva.Image = ImageList2.Images("pausa_press")
                            End If
                        Else
                            EnviaPacotePausaProdutiva(False, 0)
                            varCliente.DescricaoPausaProdutiva = ""
                        End If
                        ' Shows the pause description, which is empty after a pause ends.
                        SetEstadoAgente(varCliente.DescricaoPausaProdutiva, 0)
                    End If


                Case 7
                    ' Executa Transferencia
                    SetTransfere(colPacote(2), 0)
                Case 8
                    ' Executa Indisisponível (Carta Branca)
                    If colPacote(2) = "" Then
                        SetTransfere("#0", 0)
                    Else
                        SetTransfere(colPacote(2), 0)
                    End If

                Case 9999
                    ' Envia hora do servidor

                    If EnviaPacoteHoraServidor(TelefoneOriginal) = 1 Then EnviaIntegracao(Chr(2) & "9999;" & varCliente.HoraServidor & Chr(3))

            End Select
        End If
        Exit Sub
L0:
    End Sub

End Class
