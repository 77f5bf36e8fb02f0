Imports System.Net.Sockets
Imports System.Threading
Partial Public Class frmPrincipal
    Inherits System.Windows.Forms.Form

#Region "TratamentoSocket"

    ''' <summary>
    ''' Runs on a socket worker thread for each completed receive. The handlers it calls marshal
    ''' their UI work to the form thread with BeginInvoke.
    ''' </summary>
    Private Sub ReceiveCallBack(ByVal ar As IAsyncResult)
        On Error GoTo ErroSocket
        Dim clientSocket As Socket
        Dim Recebidos As Integer
        Dim Pacote As String

        ' Once the nickname is "FIM", this returns before EndReceive and without a new
        ' BeginReceive, so reading from the socket stops for good.
        If varCliente.Apelido = "FIM" Then Exit Sub

        clientSocket = DirectCast(ar.AsyncState, Socket)

        If Not clientSocket.Connected Then '- PREENCHE VARIAVEL PARA FECHAMENTO
            GoTo ErroSocket
        Else
            Recebidos = clientSocket.EndReceive(ar)
            If Recebidos = 0 Then GoTo ErroSocket

            Pacote = ""
            ' colBuff carries data across callbacks, so a packet split over two receives is
            ' completed on the next one. Encoding.Default is the system ANSI code page, so both
            ' ends must use the same code page.
            colBuff = colBuff & System.Text.Encoding.Default.GetString(buff, 0, Recebidos)
            ' Framing is Chr(3) + fields + Chr(7). Example: Chr(3) & "0;2;X" & Chr(7) & "..."
            ' gives InStr = 7, Pacote = Substring(1, 5) = "0;2;X", and colBuff keeps what follows
            ' the Chr(7).
            While colBuff.Length > 0
                If colBuff.Substring(0, 1) = Chr(3) Then
                    If InStr(colBuff, Chr(7)) Then
                        Pacote = colBuff.Substring(1, (InStr(colBuff, Chr(7)) - 2))
                        colBuff = colBuff.Substring(InStr(colBuff, Chr(7)))
                        Call AnalisaPacote(TrataPacote(Pacote))
                    Else
                        ' The terminator has not arrived yet, so the partial packet stays in
                        ' colBuff until more data comes.
                        Exit While
                    End If
                Else
                    ' If the buffer does not start with Chr(3), all of it is dropped, including
                    ' any valid packets that follow the stray bytes.
                    colBuff = ""
                End If
            End While
            '- RECEBE TODO O PACOTE QUE ESTA TRAMITANDO
            clientSocket.BeginReceive(buff, 0, buff.Length, 0, AddressOf ReceiveCallBack, clientSocket)

            Exit Sub
ErroSocket:
            ' Any runtime error in this callback lands here, and End terminates the whole process
            ' without running form closing events.
            MsgBox(AGENTE_MSG_CLIENTE_DESCONECTADO, MsgBoxStyle.Critical)
            End
        End If
    End Sub

    ''' <summary>
    ''' Every decoded packet goes through here. Field 1 equal to 0 marks a server event, whose type
    ''' is in field 2. Any other value is a reply whose type is field 1 itself.
    ''' </summary>
    Private Sub AnalisaPacote(ByVal colPacote As Collection)
        varCliente.Sincronismo = True
        '- VERIFICA SE EH PACOTE DE RESPOSTA OU ALGUM EVENTO NO SISTEMA
        If colPacote(1) = 0 Then
            TrataEvento(colPacote)
        Else
            TrataResposta(colPacote)
        End If
    End Sub

    Private Sub SetTransfere(ByVal Texto As String, ByVal Externo As Integer)

        If Me.InvokeRequired = True Or Threading.Thread.CurrentThread.IsThreadPoolThread Then
            Dim d As New SetText(AddressOf SetTransfere)
            Dim args() As Object = {Texto, Externo}
            Me.BeginInvoke(d, args)
        ElseIf Texto.Trim <> "" Then
            Dim objParametros As New clsParametros
            ' Transferring to the agent's own extension is ignored.
            If objParametros.Ramal = Texto.Trim Then Exit Sub 'VERIFICA SE RAMAL PARA TRANSFERIR O MESMO VALOR DO RAMAL PRINCIPAL
            Dim staRAMAL_BUSY As Boolean = False
            ' The target goes into the number box, which the transfer and the dial send (as
            ' frmSelecionarRamal's OK does).
            txtAssinante.Text = Texto.Trim
            If toolAgendaInterna.Enabled Then                 'SE AGENTE INTERNO OU EXTERNO
                ' The transfer is sent only when the permission request returns 1.
                If EnviaPacotePermissaoTransferencia(Texto.Trim) = 1 Then EnviaPacoteTransferir(False) Else MsgBox(SELECIONA_Msg_MsgBox, MsgBoxStyle.Exclamation) 'TRANSFERIR CHAMADA
            Else
                EnviaPacoteGanchoRamal(1)
            End If
        Else
        End If
    End Sub

    Private Sub SetAssinante(ByVal Texto As String, ByVal Externo As Integer)


        If Me.InvokeRequired = True Or Threading.Thread.CurrentThread.IsThreadPoolThread Then
            Dim d As New SetText(AddressOf SetAssinante)
            Dim args() As Object = {Texto, Externo}
            Me.BeginInvoke(d, args)
        Else
            txtAssinante.Text = Texto
            ' Non-numeric text is shown but does not replace strDiscagem, so the last numeric
            ' number is kept.
            If IsNumeric(txtAssinante.Text) = True Then
                strDiscagem = txtAssinante.Text
            End If

            ' Values other than 1 and 2 only update the text box and leave the agent type as it
            ' is.
            If Externo = 1 Then
                varCliente.Externa = 1 'AGENTE DO TIPO EXTERNO
                EnviaPacoteGanchoRamal(1) 'TROCA TIPO DE AGENTE NO SERVIDOR
            ElseIf Externo = 2 Then
                varCliente.Externa = 0 'AGENTE DO TIPO INTERNO
                EnviaPacoteGanchoRamal(2) 'TROCA TIPO DE AGENTE NO SERVIDOR
            End If
        End If
    End Sub

    Private Sub SetEstadoAgente(ByVal Texto As String, ByVal Externo As Integer)
        Try
            If Me.InvokeRequired = True Or Threading.Thread.CurrentThread.IsThreadPoolThread Then
                Dim d As New SetText(AddressOf SetEstadoAgente)
                Dim args() As Object = {Texto, Externo}
                Me.BeginInvoke(d, args)
            Else

                lblEstadoAgente.Text = Texto
                ' An empty state is shown as the pause caption.
                If lblEstadoAgente.Text = "" Then lblEstadoAgente.Text = AGENTE_ROT_PAUSA
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Event type comes from field 2. A second call through BeginInvoke runs the Select on the UI
    ''' thread.
    ''' </summary>
    Private Sub TrataEvento(ByVal colPacote As Collection)
        If varCliente.Apelido = "FIM" Then Exit Sub
        Try
            If Me.InvokeRequired = True Or Threading.Thread.CurrentThread.IsThreadPoolThread Then
                Dim d As New delegateTrata(AddressOf TrataEvento)
                Dim args() As Object = {colPacote}
                Me.BeginInvoke(d, args)
            Else
                Select Case colPacote(2)
                    Case 2 'RECEBE O ESTADO ATUAL DO RAMAL
                        Call RecebePacoteEstadoRamal(colPacote)
                    Case 6 'RECEBE PACOTE COM DADOS DOS CLIENTES AGUARDANDO
                        Call RecebePacoteFilaDeEspera(colPacote)
                    Case 7 '- RECEBE PACOTE COM A LISTA DE PAUSAS PARA O EVENTO DE FIM OU INICIO
                        Call RecebePacotePausaEventual(colPacote)
                    Case 8 'RECEBE PACOTE DE CHAT
                        Call RecebePacoteChat(colPacote)
                    Case 9 'SOCKET DO PROCESSAMENTO CORTOU
                        ' This only warns. The client is not closed and the socket is not touched.
                        MsgBox(AGENTE_MSG_CLIENTE_DESCONECTADO, MsgBoxStyle.Critical) '- MENSAGEM PARA O USUARIO
                    Case 10 'PACOTE PARA INICIAR TROCA DE SENHA PARA AGENTE FORCADO
                        ' All four timers stop before the modal login opens, and nothing here
                        ' turns them back on.
                        TimerRelogio.Enabled = False
                        tmrBeep.Enabled = False
                        tmrEspera.Enabled = False
                        Hora_data.Enabled = False
                        ' The packet has to reach frmSplash before ShowDialog, so the password
                        ' change screen has it when it opens.
                        frmSplash.SetPacote(colPacote)
                        ' Before the first login (the packet comes at the connection) the start
                        ' opens the login window itself: a second ShowDialog of it is refused on
                        ' .NET and re-entered, while the first is being built, on Mono.
                        If Not varCliente.Autenticado Then Exit Select
                        MostraDialogo(frmLogin)
                        ' An agent who does not authenticate after the forced change loses the
                        ' main form.
                        If varCliente.Autenticado <> True Then
                            Me.Close()
                            Exit Sub
                        End If
                End Select
            End If
        Catch ex As Exception
            strStepLog = "ERRO => TrataEvento(Exception) => " & ex.Message
            LogStep(strStepLog, colPacote)
        End Try
    End Sub

    ''' <summary>
    ''' Reply type comes from field 1, and the value is usually in field 3.
    ''' </summary>
    Private Sub TrataResposta(ByVal colPacote As Collection)

        If Me.InvokeRequired = True Or Threading.Thread.CurrentThread.IsThreadPoolThread Then
            Dim d As New delegateTrata(AddressOf TrataResposta)
            Dim args() As Object = {colPacote}
            Me.BeginInvoke(d, args)
            ' Without this exit, LiberaFilaPacote would also run on the socket thread, in addition
            ' to the marshalled call.
            Exit Sub
        End If

        Select Case colPacote(1)
            Case 1 'LOGIN DO USUARIO NO SISTEMA
                ' Replies meant for a dialog are passed on only while that form is open and
                ' visible. Otherwise they are dropped.
                If Not IsNothing(Application.OpenForms("frmLogin")) Then
                    If Application.OpenForms("frmLogin").Visible = True Then frmLogin.RecebePacoteLogin(colPacote)
                End If
            Case 4 'PAUSA DO RAMAL
                Call RecebePacotePausaEventual(colPacote)
            Case 5 'PAUSA PRODUTIVA
                Call RecebePacotePausaProdutiva(colPacote)
            Case 8 'PERMISSÃO DE CHAT PARA O RAMAL
                If colPacote(3) <> "1" Then
                    MsgBox(AGENTE_MSG_SEM_PERMISSAO_CHAT)
                End If
            Case 9 'PERMISSÃO PARA DISCAR
                ' Dialling and DDR replies hang up before showing the message, so the call does
                ' not stay up after a "0" refusal.
                If colPacote(3) = "0" Then
                    Call Desligar()
                    MsgBox(AGENTE_MSG_SEM_PERMISSAO_DISCAGEM)
                End If
            Case 10 'PERMISSÃO PARA ENVIAR DDR
                If colPacote(3) = "0" Then
                    Call Desligar()
                    MsgBox(AGENTE_MSG_SEM_PERMISSAO_DISCAGEM)
                End If
            Case 11 'LISTA PARA SELEÇÃO DO RAMAL
                If Not IsNothing(Application.OpenForms("frmSelecionarRamal")) Then
                    If Application.OpenForms("frmSelecionarRamal").Visible = True Then Call frmSelecionarRamal.AtualizaListaRamal(colPacote)
                End If

            Case 12 'LISTA PARA SELEÇÃO DO AGENTE
                If Not IsNothing(Application.OpenForms("frmSelecionarRamal")) Then
                    If Application.OpenForms("frmSelecionarRamal").Visible = True Then Call frmSelecionarRamal.AtualizaListaAgente(colPacote)
                End If
                If Not IsNothing(Application.OpenForms("frmChat")) Then
                    If Application.OpenForms("frmChat").Visible = True Then Call frmChat.AtualizaListaAgente(colPacote)
                End If

            Case 14 'NOVO PACOTE RECEBIDO NO CLIENTE COM A LISTA DE PAUSAS CADASTRADAS PARA ORDENACAO CLIENTE EM 2 COLUNAS
                If Not IsNothing(Application.OpenForms("frmLogin")) Then
                    If Application.OpenForms("frmLogin").Visible = True Then
                        Call frmLogin.RecebePacoteMotivoPausaProdutiva(colPacote)
                    End If
                End If
            Case 15
                If Not IsNothing(Application.OpenForms("frmAlteraSenha")) Then
                    If Application.OpenForms("frmAlteraSenha").Visible = True Then
                        Call frmAlteraSenha.RecebePacoteAtualizaSenha(colPacote)
                    End If
                End If
            Case 16
                Call RecebePacotePausaHoraServidor(colPacote)

            Case 17 'Caso o usuario nao queira exibir o motivo de grava
                If Not IsNothing(Application.OpenForms("frmLogin")) Then
                    If Application.OpenForms("frmLogin").Visible = True Then
                        Call frmLogin.RecebePacoteMotivoGravacaoAudio(colPacote)
                    End If
                End If

            Case 18 'recebe o ultimo codigo de gravacao
                varCliente.CodigoGravacao = colPacote(3)

            Case 20 'recebe informações sobre permissao de transferencia
                ' Field 3 is converted implicitly from String to Integer. A non-numeric value
                ' throws InvalidCastException on the UI thread, where nothing here catches it.
                Me.PermissaoTransferencia = colPacote(3)

            Case 22
                ' This reply carries its text in field 2, not field 3.
                ToolTip1.SetToolTip(Me.lblServico, colPacote(2))
                Me.lblServico.Text = colPacote(2)

        End Select
        '- ATIVA FILA PARA PROCESSAR PACOTE DE RETORNO
        Call LiberaFilaPacote()
    End Sub

    ''' <summary>
    ''' Splits on ";" and trims each field, keyed "1", "2", ... so keys match positions. Example:
    ''' "0; 2 ;;X" gives "0", "2", "", "X". A trailing ";" adds no empty field, and an empty string
    ''' gives an empty collection.
    ''' </summary>
    Public Function TrataPacote(ByVal strPacote As String) As Collection

        Dim PosInicio As Integer
        Dim PosFim As Integer
        Dim colPacote As New Collection
        Dim strChave As Integer

        PosInicio = 1
        While 1 = 1

            strChave = strChave + 1
            PosFim = InStr(PosInicio, strPacote, ";")
            If PosFim > 0 Then
                colPacote.Add(Trim(Mid(strPacote, PosInicio, PosFim - PosInicio)), CStr(strChave))
                PosInicio = PosFim + 1
            Else
                If Len(strPacote) >= PosInicio Then
                    colPacote.Add(Trim(Mid(strPacote, PosInicio)), CStr(strChave))
                    Exit While
                Else
                    Exit While
                End If
            End If
        End While

        Return colPacote

    End Function

    ''' <summary>
    ''' Keeps only the digits 0-9, plus an "R" or "r" when it is the first character. Example:
    ''' "r(11) 5555-1234" becomes "r1155551234". Empty input returns "".
    ''' </summary>
    Private Function LimpaTelefone(ByVal strTelefone As String) As String

        '- VARIAVEIS
        Dim strAux As String
        Dim strAux2 As String
        Dim intAux As Integer

        '- PREENCHE A VARIAVEL
        strAux = ""

        '- LIMPA O NUMERO, PEGANDO APENAS CARACTERES NUMERICOS
        For intAux = 1 To Len(strTelefone)
            '- Pega o caracter
            strAux2 = Mid(strTelefone, intAux, 1)
            '- Se for caracter numerico, ou for R, então pega
            If UCase(strAux2) = "R" And intAux = 1 Or Asc(strAux2) > 47 And Asc(strAux2) < 58 Then
                strAux = strAux + strAux2
            End If
        Next

        '- PASSA PARA A FUNÇÃO
        LimpaTelefone = strAux

    End Function

#End Region

#Region "Uteis"

    Sub FormataTela()

        'GLPI 19412
        Call IdiomaAgente()

        'Colocando Titulo em idioma escolhido
        NotifyIcon1.Text = AGENTE_TITULO
        ' Only the first 8 characters of ProductVersion are used. Example: "1.2.345.6789" becomes
        ' "1.2.345.".
        AGENTE_ROT_NUMERO_VERSAO = " D:" & Mid(Application.ProductVersion, 1, 8)
        Me.Text = Me.Text & " - Versão D:" & Mid(Application.ProductVersion, 1, 8)

        '- ATUALIZA CAMPOS NA TELA
        Me.lblgrupo.Text = AGENTE_ROT_GRUPO
        Me.lbldata.Text = AGENTE_ROT_DATA
        Me.lblLigEspera.Text = AGENTE_ROT_ESPERA
        Me.lblTempoEspera.Text = AGENTE_ROT_TEMPO
        Me.lblEstadoAgente.Text = ""
        Me.lblTempo.Text = AGENTE_ROT_TEMPO_RAMAL
        Me.lblTempo.ForeColor = System.Drawing.Color.Gray
        Me.lblTempoEstado.ForeColor = System.Drawing.Color.Gray
        Me.lblMensagem.Text = AGENTE_MSG_RAMAL_LIVRE

        '- CONFIGURA MENSAGEM A SER MOSTRADA NA MINI-AJUDA
        '- 1s de tempo de atraso
        Me.ToolTip1.AutoPopDelay = 1000
        Me.ToolTip1.InitialDelay = 150
        Me.ToolTip1.ReshowDelay = 250
        Me.ToolTip1.ShowAlways = True


        'GLPI 19412
        Me.ToolTip1.SetToolTip(Me.txtAssinante, AGENTE_TIP_txtTelefone)
        Me.ToolTip1.SetToolTip(Me.txtAssinante, AGENTE_TIP_txtAssinante)
        Me.ToolTip1.SetToolTip(Me.btnsinalizacao, AGENTE_TIP_btnsinalizacao)
        Me.ToolTip1.SetToolTip(Me.btnsenha, AGENTE_TIP_btnsenha)
        Me.ToolTip1.SetToolTip(Me.btnconfiguracao, AGENTE_TIP_btnconfiguracao)
        Me.ToolTip1.SetToolTip(Me.btnsair, AGENTE_TIP_btnsair)
        Me.ToolTip1.SetToolTip(Me.lblTempoEstado, AGENTE_TIP_TEMP_AGENTE_RAMAL2)
        Me.ToolTip1.SetToolTip(Me.lblgrupo, AGENTE_TIP_GRUPO)
        Me.ToolTip1.SetToolTip(Me.lbldata, AGENTE_TIP_DATA)
        Me.ToolTip1.SetToolTip(Me.lblversao1, AGENTE_ROT_VERSAO)
        Me.ToolTip1.SetToolTip(Me.lblLigEspera, AGENTE_ROT_ESPERA)
        Me.ToolTip1.SetToolTip(Me.lblTempoEspera, AGENTE_ROT_TEMPO)
        Me.ToolTip1.SetToolTip(Me.lblEstadoAgente, AGENTE_ROT_PAUSA)
        Me.ToolTip1.SetToolTip(Me.lblTempo, AGENTE_TIP_TEMPO_ESTADO)
        Me.ToolTip1.SetToolTip(Me.lblTempoEstado, AGENTE_TIP_TEMPO_ESTADO)
        Me.ToolTip1.SetToolTip(Me.lblMensagem, AGENTE_MSG_RAMAL_LIVRE)
        Me.ToolTip1.SetToolTip(Me.lblLigEspera, AGENTE_TIP_ESPERA)
        Me.ToolTip1.SetToolTip(Me.lblTempoEspera, AGENTE_TIP_MAIOR_ESPERA)
        Me.ToolTip1.SetToolTip(Me.lblEstadoAgente, AGENTE_TIP_ESTADO_ATUAL)
        Me.ToolTip1.SetToolTip(Me.lblMensagem, AGENTE_TIP_SITUACAO_RAMAL)
        Me.ToolTip1.SetToolTip(Me.btnajuda, AGENTE_TIP_Sobre)
        Me.ToolTip1.SetToolTip(Me.btnabandonadas, AGENTE_TIP_Toolabandonadas)
        Me.ToolTip1.SetToolTip(Me.btnkanban, AGENTE_TIP_Toolquadroaviso)
        Me.ToolTip1.SetToolTip(Me.btnInformacao, AGENTE_TIP_Toolinformacao)
        Me.ToolTip1.SetToolTip(Me.btnchat, AGENTE_TIP_Toolchat)

        Me.toolGancho.ToolTipText = AGENTE_TIP_toolatender
        Me.Tooldesligar.ToolTipText = AGENTE_TIP_Tooldesligar
        Me.toolAtendimentos.ToolTipText = AGENTE_TIP_Toolinciardiscagem
        Me.toolAgendaInterna.ToolTipText = AGENTE_TIP_Toolagendainterna
        Me.toolConferencia.ToolTipText = AGENTE_TIP_Toolconferencia
        Me.toolRetencao.ToolTipText = AGENTE_TIP_Toolespera
        Me.Toolregistrar_ligacao.ToolTipText = AGENTE_TIP_Toolregistrar_ligacao
        Me.Toolapoiosupervisor.ToolTipText = AGENTE_TIP_Toolapoiosupervisor
        Me.toolPausaProdutiva.ToolTipText = AGENTE_TIP_Tooliniciar_finalizar_pausa
        Me.Toolcaptura.ToolTipText = AGENTE_TIP_Toolcaptura

        ' DateString replaces the caption set above. It is in MM-dd-yyyy form whatever the
        ' regional settings.
        Me.lbldata.Text = DateString

        '- VERIFICA SE O USUARIO EXIBE PARAMETROS NA TELA
        Parametros.TelaUsuario = 0

        'GLPI  19353
        Select Case Parametros.TelaUsuario
            Case 0, 1  'SE NÃO EXIBE PARAMETROS
                ' The form height is the sum of the six groups' heights plus 30 pixels.
                Me.Height = Me.grestadoramal.Height + Me.grteclado.Height + Me.gropcoes.Height + Me.grferramenta.Height + Me.grmsg.Height + Me.grtelefone.Height + 30

            Case 2 'NOVO CLIENTE - ONDE EXIBE O PARAMETROS NOME 
                ' Height is taken before grtelefone is resized to 131, so it uses the group's
                ' previous height.
                Me.Height = Me.grestadoramal.Height + Me.grteclado.Height + Me.gropcoes.Height + Me.grferramenta.Height + Me.grmsg.Height + Me.grtelefone.Height + 30

                Me.grtelefone.Height = 131

                'ATUALIZANDO A POSIÇÃO DOS COMPONENTES NA TELA
                Me.grmsg.Location = New System.Drawing.Point(3, 2)
                Me.grtelefone.Location = New System.Drawing.Point(3, 45)
                Me.gropcoes.Location = New System.Drawing.Point(3, 176)
                Me.grestadoramal.Location = New System.Drawing.Point(205, 1)
                Me.grteclado.Location = New System.Drawing.Point(205, 97)
                Me.grferramenta.Location = New System.Drawing.Point(205, 175)
                Me.txtnome.Enabled = True

        End Select

        Me.lblgrupo.Text = UCase(varCliente.Grupo) & " - " & UCase(varCliente.Apelido)
        Dim colPacote As Collection = Nothing

        If Parametros.PausaLogin = True Then
            ' The pause request goes out before the queue and extension state requests, and the
            ' collection passed is Nothing.
            Call EnviaPacotePausaEventual(True, True, colPacote)
        Else
            Call EnviaPacotePausaEventual(False, False, colPacote)
        End If
        Call EnviaPacoteFilaDeEspera() '- BUSCA AS FILAS PARA POSSIVEIS TRANSFERENCIAS
        EnviaPacoteEstadoRamal() '- BUSCA QUAL O ESTADO ATUAL PARA O AGENTE LOGADO

        varCliente.TempoRamal = "00:00:00"
        varCliente.TempoPausa = "00:00:00"
        varCliente.CodMotivoGravacao = -1

        Me.Toolregistrar_ligacao.Tag = "Gravação"
        Me.toolConferencia.Tag = "Conferencia"

        If Parametros.PortaIntegracao > 0 Then
        End If

        If Val(refreshPowerDialing) = 0 Then
        End If

        Me.TimerRelogio.Enabled = True
        ' Now is converted to a String using the current culture's date format.
        TempoPowerDialing = Now
        If Parametros.CapturaChamada = True Then
            ' CapturaChamada = True turns the capture button off.
            Me.Toolcaptura.Enabled = False
        Else
            Me.Toolcaptura.Enabled = True
        End If
    End Sub

    '===========================================================================
    ' CHAMADA EXECUTÁVEL
    Sub AbrirInternetExplorer(ByVal strURL As String)
        ' Any failure while writing the file or starting rundll32 is skipped without notice.
        On Error Resume Next
        Dim s As String
        Dim f As Integer

        f = FreeFile()

        ' The same temp.url in the user's temp folder is overwritten on each call.
        FileOpen(f, System.IO.Path.Combine(System.IO.Path.GetTempPath(), "temp.url"), OpenMode.Output)
        PrintLine(f, "[InternetShortcut]")
        PrintLine(f, "URL=" & strURL)
        FileClose(f)
        ' The browser is reached through an Internet Shortcut file opened by shdocvw's OpenURL,
        ' not by passing the address directly.
        s = Shell("rundll32.exe shdocvw.dll,OpenURL " & System.IO.Path.Combine(System.IO.Path.GetTempPath(), "temp.url"), AppWinStyle.NormalFocus)
    End Sub

#End Region

End Class
