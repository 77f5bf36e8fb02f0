' Drives the agent form from telephony server packets and finishes call recordings.
' RecebePacoteEstadoRamal reads the extension state from each packet, remembers it in
' varCliente.EstadoRamal and runs the matching Estado* handler only when that state changes. The
' handlers reset the call fields, repaint the status label and toolbar, and send STX/ETX codes to
' the integration socket. When the extension goes free, EstadoRamalLivre may call
' FinalizarGravacao, which encodes output.wav to MP3, copies it to the shared folder and clears
' the file name. EnviaPacoteGravacaoAudio builds that file name and asks the server for a
' recording code.
Imports System.IO
Imports System.Net.Sockets
Imports System.Threading
Imports DalbeLio.modPrincipal
Imports DalbeLio.clsParametros
Imports NAudio.Wave
Imports System.Runtime.InteropServices

Partial Public Class frmPrincipal
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Converts the captured output.wav to MP3 and copies it to the destination folder's Ligacoes
    ''' subfolder, using varCliente.ArquivoGravacao as the file name. It depends on
    ''' EnviaPacoteGravacaoAudio having set that name and on a nonzero attendance code being shown
    ''' in lblCodAtendimento.
    ''' </summary>
    Public Sub FinalizarGravacao()
        Dim arq_wav, arq_mp3 As Object, arq_dst As String
        Dim strArqGravacao As String
        Dim strMensagem As String

        strArqGravacao = varCliente.ArquivoGravacao

        ' The destination is CaminhoGravacaoAudio followed by the subfolder that
        ' VerificaPastaGravacao returns, so the returned value is treated as relative to that
        ' root.
        arq_dst = VerificaPastaGravacao(varCliente.CaminhoGravacaoAudio, False)
        arq_dst = varCliente.CaminhoGravacaoAudio & arq_dst

        ' With no call in progress (an empty or non-numeric label gives Val = 0), there is nothing
        ' to finalize.
        If Val(lblCodAtendimento.Text) = 0 Then
            Exit Sub
        Else
            ' The last 8 characters of the file name are the zero-padded attendance code (1234
            ' gives "00001234"). If that code matches the one already stored, this call was
            ' already finalized and the method returns, except during a callback ("retorno").
            If (varCliente.strGravaAtendimento = Microsoft.VisualBasic.Right(varCliente.ArquivoGravacao, 8)) And (toolRetencao.Tag <> "retorno") Then Exit Sub
            varCliente.strGravaAtendimento = Microsoft.VisualBasic.Right(varCliente.ArquivoGravacao, 8)
            ' A file name that does not end in a numeric code, including an empty one, gives 0 and
            ' stops here before the recorder is touched.
            If Val(varCliente.strGravaAtendimento) = 0 Then Exit Sub
            strArqGravacao = varCliente.ArquivoGravacao
            Try
                ' Stopping the recorder comes first so that output.wav is closed before the
                ' encoder reads it; a failure is only logged and the steps below still run.
                RecordingStopped()
            Catch ex As Exception
                If AtivarLOG Then
                    LogStep(Parametros.Ramal & " => " & "[FinalizarGravacao][Exception]: " & ex.Message, Nothing)
                End If
            End Try

            arq_wav = System.IO.Path.Combine(Application.StartupPath, "output.wav")
            arq_mp3 = System.IO.Path.Combine(Application.StartupPath, strArqGravacao & ".mp3")
            ' If the recorder produced no WAV, the method returns before the status label is
            ' changed, so nothing needs restoring.
            If Not System.IO.File.Exists(arq_wav) Then Exit Sub
            strMensagem = lblMensagem.Text
            lblMensagem.Text = "FINALIZANDO AGUARDE"
            Try
                If AtivarLOG Then
                    LogStep(Parametros.Ramal & " => " & "passo 1: " & Application.StartupPath & "\lame.exe -b 16 -m m " & arq_wav & " " & arq_mp3, Nothing)
                End If
                ' 2.14 - shell com smb
                Me.Enabled = False
                ' Disabling the form blocks user input during the blocking encode. DoEvents lets
                ' the "FINALIZANDO AGUARDE" text and the disabled state paint before the UI thread
                ' waits.
                Application.DoEvents()
                ' Runs the encoder hidden and waits for it to exit, producing a 16 kbps mono MP3
                ' next to the executable. Paths are wrapped in quotes so spaces survive.
                Call Shell("""" & Application.StartupPath & "\lame.exe"" -b 16 -m m """ & arq_wav & """ """ & arq_mp3 & """", AppWinStyle.Hide, True)
                Me.Enabled = True
                varCliente.GravacaoHabilitada = Me.get_FileSize(arq_mp3) ' GravacaoHabilitada recebe o tamanho do arquivo mp3 antes da movimentação
                If AtivarLOG Then
                    LogStep(Parametros.Ramal & " => " & "passo 2: " & arq_mp3 & " => " & arq_dst & "Ligacoes\" & strArqGravacao & ".mp3", Nothing)
                End If

                ' The shared folder path is used as it is, also when the server runs Linux.
                FileCopy(arq_mp3, arq_dst & "Ligacoes\" & strArqGravacao & ".mp3")
                ' Reached only after the copy succeeded. If FileCopy throws, the outer Catch runs,
                ' both local files stay, and ArquivoGravacao is not cleared.
                Try
                    If AtivarLOG Then
                        LogStep(Parametros.Ramal & " => " & "passo 3 [ARQUIVO WAV NÃO EXCLUIDO LOG ATIVO]: " & arq_wav, Nothing)

                    End If
                    ' The WAV is deleted in every case once the copy has been made, so the next
                    ' recording starts from a fresh output.wav.
                    Kill(arq_wav)
                    ' A local MP3 copy is kept when station backup is on (nonzero) or when logging
                    ' is active; otherwise it is deleted.
                    If intBackupEstacao = 0 Then
                        If AtivarLOG Then
                            LogStep(Parametros.Ramal & " => " & "passo 4 [ARQUIVO MP3 NÃO EXCLUIDO LOG ATIVO]: " & arq_mp3, Nothing)
                        Else
                            Kill(arq_mp3)
                        End If
                    Else
                    End If
                    ' Clearing the name makes any later call end at the numeric-code check above.
                    varCliente.ArquivoGravacao = ""
                    Me.Enabled = True
                Catch ex1 As Exception
                    If AtivarLOG Then
                        LogStep(Parametros.Ramal & " => " & "[FinalizarGravacao][Exception]: " & ex1.Message, Nothing)
                    End If
                    Me.Enabled = True
                End Try
            Catch ex As Exception
                If AtivarLOG Then
                    LogStep(Parametros.Ramal & " => " & "Erro na Gravação de Áudio! " & vbNewLine & ex.Message & vbCr & strArqGravacao & vbCr & arq_dst, Nothing)
                End If
                Me.Enabled = True
            End Try

            ' Every path past the WAV check, including both Catch blocks, reaches this line, so
            ' the earlier status text always comes back.
            lblMensagem.Text = strMensagem

        End If



    End Sub


    ''' <summary>
    ''' Names the recording, sends packet 18 to the server and waits briefly for the server to
    ''' assign a recording code. Returns that code, or 0 on timeout.
    ''' </summary>
    Public Function EnviaPacoteGravacaoAudio() As Long
        Dim pacote As String
        Dim lngNsu As Long
        Dim arq_dst As String
        Dim vDataHora As String
        Dim vContador As Integer
        Dim varMixer As clsMixer


        varMixer = New clsMixer

        ' The folder is resolved through a new clsMixer and then prefixed with the audio root,
        ' giving root + subfolder + "Ligacoes\".
        arq_dst = varMixer.VerificaPastaGravacao(varCliente.CaminhoGravacaoAudio, False)
        arq_dst = arq_dst & "Ligacoes\"
        arq_dst = varCliente.CaminhoGravacaoAudio & arq_dst

        ' The file name has four fields: group, agent, start time and attendance code. For
        ' example, group 12, agent 34 and attendance 1234 give
        ' "0012_0034_<yyyyMMdd-HHmmss>_00001234". FinalizarGravacao relies on the 8-digit suffix.
        vDataHora = Format(varCliente.HoraInicioGravacao, "yyyyMMdd-HHmmss")

        ' 2.,15
        varCliente.ArquivoGravacao = _
                String.Format("{0:0000}", varCliente.CodGrupo) & "_" & _
                String.Format("{0:0000}", varCliente.CodAgente) & "_" & _
                vDataHora & "_" & String.Format("{0:00000000}", Val(lblCodAtendimento.Text))

        ' The NSU value becomes the packet's second field, right after the packet type.
        lngNsu = NSU()
        ' Packet 18 is framed by Chr(3) and Chr(7) with ';' between fields. Any ';' in the
        ' free-text observation is sent as ',' so later fields keep their place. The start time is
        ' sent as MM/dd/yyyy HH:mm:ss.
        pacote = Chr(3) & "18" & ";" & _
                 lngNsu & ";" & _
                 varCliente.CodMotivoGravacao & ";" & _
                 Replace(varCliente.ObservacaoGravacao, ";", ",") & ";" & _
                 Format(varCliente.HoraInicioGravacao, "MM/dd/yyyy HH:mm:ss") & ";" & _
                 arq_dst & ";" & _
                 varCliente.CodigoAtendimento & ";" & _
                 varCliente.ArquivoGravacao & ";" & Chr(7)

        ' The reply is not read here. The loop below only watches varCliente.CodigoGravacao, so it
        ' waits only if that value is 0 when the call starts.
        EnviaPacote(pacote)

        ' esperar o servico codigo da gravacao
        Do Until varCliente.CodigoGravacao <> 0
            ' DoEvents keeps the form responsive and lets queued UI-thread work run between polls.
            System.Windows.Forms.Application.DoEvents()
            System.Threading.Thread.Sleep(300)
            vContador = vContador + 1
            ' The counter passes 5 after six 300 ms sleeps, so the method gives up after about 1.8
            ' seconds and returns 0.
            If vContador > 5 Then
                Return 0
            End If
        Loop

        EnviaPacoteGravacaoAudio = varCliente.CodigoGravacao
    End Function

    ''' <summary>
    ''' The server time is stored as item 3 and item 4 joined by ';', and only when item 1 is
    ''' positive. Otherwise the stored time is left unchanged.
    ''' </summary>
    Public Sub RecebePacotePausaHoraServidor(ByVal colPacote As Collection)
        ' Hora
        If colPacote.Item(1) > 0 Then
            varCliente.HoraServidor = colPacote.Item(3) & ";" & colPacote.Item(4)
        Else
        End If

    End Sub

    ''' <summary>
    ''' Refreshes the attendance code on every packet, but dispatches to a state handler only when
    ''' item 3 differs from the stored state. Any exception is logged together with the packet.
    ''' </summary>
    Public Sub RecebePacoteEstadoRamal(ByVal colPacote As Collection)
        ' This Static value survives between calls, so WEB_Qualificar runs once per new attendance
        ' code rather than on every repeated packet.
        Static strCodAtendimentoAuxiliar As String
        Try
            If colPacote.Count >= 10 Then
                lblCodAtendimento.Text = colPacote.Item(10)
                ' Passing the text through Val normalizes the code: "00001234" is stored as
                ' "1234", and non-numeric text becomes "0".
                varCliente.CodigoAtendimento = CStr(Val(lblCodAtendimento.Text))

                If Parametros.Qualificar Then
                    If Val(Trim(lblCodAtendimento.Text)) > 0 Then
                        If strCodAtendimentoAuxiliar <> lblCodAtendimento.Text Then
                            strCodAtendimentoAuxiliar = lblCodAtendimento.Text
                            WEB_Qualificar(strCodAtendimentoAuxiliar)
                        End If
                    End If
                End If
            Else
                lblCodAtendimento.Text = ""
            End If

            ' A repeated state ends processing here. The label update above still happens, but the
            ' handlers and the toolbar change below do not.
            If colPacote.Item(3) = varCliente.EstadoRamal Then Exit Sub

            varCliente.EstadoRamal = colPacote.Item(3)
            ' Disabling only changes Enabled. EstadoRamalLivre still reads the button's Checked
            ' value afterward.
            Toolregistrar_ligacao.Enabled = False

            ' strStepLog records which handler ran so that a later LogStep shows the step. A state
            ' with no Case is still stored, but no handler runs.
            Select Case varCliente.EstadoRamal
                Case enumEstado.LI
                    strStepLog = "EstadoRamalLivre() => " & enumEstado.LI
                    EstadoRamalLivre(colPacote)
                Case enumEstado.BL
                    strStepLog = "EstadoRamalBloqueado() => " & enumEstado.BL
                    EstadoRamalBloqueado(colPacote)
                Case enumEstado.IOP
                    strStepLog = "EstadoRamalInoperante() => " & enumEstado.IOP
                    EstadoRamalInoperante(colPacote)
                    ' The inoperative and unfit states also hang up the line right after the
                    ' display update.
                    Desligar()
                    System.Threading.Thread.Sleep(1)
                Case enumEstado.INA
                    strStepLog = "EstadoRamalInapto() => " & enumEstado.INA
                    EstadoRamalInapto(colPacote)
                    Desligar()
                    System.Threading.Thread.Sleep(1)
                Case enumEstado.D_INT
                    strStepLog = "EstadoDiscandoInterna() => " & enumEstado.D_INT
                    EstadoDiscandoInterna(colPacote)
                Case enumEstado.C_INT
                    strStepLog = "EstadoChamandoInterna() => " & enumEstado.C_INT
                    EstadoChamandoInterna(colPacote)
                Case enumEstado.OC_INT
                    strStepLog = "EstadoOcupadoInterna() => " & enumEstado.OC_INT
                    EstadoOcupadoInterna(colPacote)
                Case enumEstado.D_EXT
                    strStepLog = "EstadoDiscandoExterna() => " & enumEstado.D_EXT
                    EstadoDiscandoExterna(colPacote)
                Case enumEstado.OC_EXT_ORSYP
                    strStepLog = "EstadoOcupadoExternaSainte() => " & enumEstado.OC_EXT_ORSYP
                    EstadoOcupadoExternaSainte(colPacote)
                Case enumEstado.C_EXT
                    strStepLog = "EstadoChamandoExterna() => " & enumEstado.C_EXT
                    EstadoChamandoExterna(colPacote)
                Case enumEstado.C_CONS_INT
                    strStepLog = "EstadoChamandoConsultaInterna() => " & enumEstado.C_CONS_INT
                    EstadoChamandoConsultaInterna(colPacote)
                Case enumEstado.C_CONS_EXT
                    strStepLog = "EstadoChamandoConsultaExterna() => " & enumEstado.C_CONS_EXT
                    EstadoChamandoConsultaExterna(colPacote)
                Case enumEstado.ORIG_IN
                    strStepLog = "EstadoRingandoInterna() => " & enumEstado.ORIG_IN
                    EstadoRingandoInterna(colPacote)
                Case enumEstado.ORIG_EXT_ORENP
                    strStepLog = "EstadoRingandoExterna() => " & enumEstado.ORIG_EXT_ORENP
                    EstadoRingandoExterna(colPacote)
                Case enumEstado.ORIG_EXT_ORSYP
                    strStepLog = "EstadoRingandoExterna() => " & enumEstado.ORIG_EXT_ORSYP
                    EstadoRingandoExterna(colPacote)
                Case enumEstado.O_CONS_IN
                    strStepLog = "EstadoRingandoConsultaInterna() => " & enumEstado.O_CONS_IN
                    EstadoRingandoConsultaInterna(colPacote)
                Case enumEstado.O_CONS_EXT
                    strStepLog = "EstadoRingandoConsultaExterna() => " & enumEstado.O_CONS_EXT
                    EstadoRingandoConsultaExterna(colPacote)
                Case enumEstado.OC_EXT_ORENP
                    strStepLog = "EstadoOcupadoExternaEntrante() => " & enumEstado.OC_EXT_ORENP
                    EstadoOcupadoExternaEntrante(colPacote)
                Case enumEstado.OC_CONS_INT
                    strStepLog = "EstadoOcupadoConsultaInterna() => " & enumEstado.OC_CONS_INT
                    EstadoOcupadoConsultaInterna(colPacote)
                Case enumEstado.OC_CONS_EXT
                    strStepLog = "EstadoOcupadoConsultaExterna() => " & enumEstado.OC_CONS_EXT
                    EstadoOcupadoConsultaExterna(colPacote)
                Case enumEstado.OC_CONF_INT
                    strStepLog = "EstadoOcupadoConferenciaInterna() => " & enumEstado.OC_CONF_INT
                    EstadoOcupadoConferenciaInterna(colPacote)
                Case enumEstado.OC_CONF_EXT
                    strStepLog = "EstadoOcupadoConferenciaExterna() => " & enumEstado.OC_CONF_EXT
                    EstadoOcupadoConferenciaExterna(colPacote)
                Case enumEstado.ESPERA_ORIG_IN_ENVIADO
                    strStepLog = "EstadoRingandoEmEspera(ictiLIN_OREN) => " & enumEstado.ESPERA_ORIG_IN_ENVIADO
                    EstadoRingandoEmEspera(colPacote)
                Case enumEstado.ESPERA_ORIG_IN_RECEBIDO
                    strStepLog = "EstadoRingandoEmEspera(ictiLIN_ORSA) => " & enumEstado.ESPERA_ORIG_IN_RECEBIDO
                    EstadoRingandoEmEspera(colPacote)
                Case enumEstado.RETIDO_OGM
                    strStepLog = "EstadoRetidoOgm() => " & enumEstado.RETIDO_OGM
                    EstadoRetidoOgm(colPacote)
                Case enumEstado.TENTE_NOVAMENTE
                    strStepLog = "EstadoRamalRechamada() => " & enumEstado.TENTE_NOVAMENTE
                    EstadoRamalRechamada(colPacote)
            End Select

        Catch ex As Exception
            strStepLog = "ERRO => RecebePacoteEstadoRamal(Exception) => " & ex.Message
            LogStep(strStepLog, colPacote)
        End Try

    End Sub

    ''' <summary>
    ''' Sets the agent label from item 3. A value of 0 frees the agent, and 1 or 2 shows the
    ''' eventual pause. Any other value only re-enables the productive-pause button and zeroes the
    ''' pause timer.
    ''' </summary>
    Public Sub RecebePacotePausaEventual(ByVal colPacote As Collection)

        toolPausaProdutiva.Enabled = True
        varCliente.TempoPausa = "00:00:00"

        Select Case colPacote.Item(3)
            Case 0
                EstadoAgenteLivre()
                varCliente.PausaProdutiva = False
            Case 1, 2
                EstadoAgentePausaEventual()
                varCliente.PausaProdutiva = True
        End Select
    End Sub

    ''' <summary>
    ''' Same pattern as the eventual pause, but only 1 shows the productive pause, and this handler
    ''' leaves the pause button as it is.
    ''' </summary>
    Private Sub RecebePacotePausaProdutiva(ByVal colPacote As Collection)
        varCliente.TempoPausa = "00:00:00"
        Select Case colPacote.Item(3)
            Case 0
                EstadoAgenteLivre()
                varCliente.PausaProdutiva = False
            Case 1
                EstadoAgentePausaProdutiva()
                varCliente.PausaProdutiva = True
        End Select
    End Sub

    ''' <summary>
    ''' Shows the agent as free in green and clears the productive-pause description, so the next
    ''' productive pause falls back to the default text unless a new description is set.
    ''' </summary>
    Public Sub EstadoAgenteLivre()

        lblEstadoAgente.Text = AGENTE_ROT_PAUSA
        lblEstadoAgente.ForeColor = Color.White
        lblEstadoAgente.BackColor = Color.FromArgb(0, 192, 0)
        varCliente.DescricaoPausaProdutiva = ""
        ToolTip1.SetToolTip(lblEstadoAgente, AGENTE_TIP_ESTADO_ATUAL)

    End Sub

    Private Sub EstadoAgentePausaEventual()
        lblEstadoAgente.Text = AGENTE_PAUSA_LOGIN
        lblEstadoAgente.ForeColor = Color.Black
        lblEstadoAgente.BackColor = Color.Yellow

    End Sub

    Private Sub EstadoAgentePausaProdutiva()
        ' A description made only of spaces counts as empty, so the uppercase default text is
        ' shown instead. The tooltip still gets the raw description.
        If varCliente.DescricaoPausaProdutiva.Trim <> "" Then
            lblEstadoAgente.Text = varCliente.DescricaoPausaProdutiva
        Else
            lblEstadoAgente.Text = UCase(AGENTE_PAUSA_PRODUTIVA)
        End If
        lblEstadoAgente.ForeColor = Color.Black
        lblEstadoAgente.BackColor = Color.Yellow
        ToolTip1.SetToolTip(lblEstadoAgente, varCliente.DescricaoPausaProdutiva)
    End Sub

    ''' <summary>
    ''' Closes out the finished call, resets per-call fields for the next call and shows the free
    ''' state. Exceptions are logged with the packet instead of being rethrown.
    ''' </summary>
    Private Sub EstadoRamalLivre(ByVal colPacote As Collection)

        Try
            strStepLog = "EstadoRamalLivre(StepInto)"


            ' A manually requested recording is always ended and its button unchecked. Automatic
            ' recordings are ended only outside a callback.
            If Toolregistrar_ligacao.Checked Then

                GravacaoFinalizar()
                Toolregistrar_ligacao.Checked = False

            Else
                If toolRetencao.Tag <> "retorno" Then
                    ' With automatic recording by the service or the agent, GravacaoFinalizar runs
                    ' only if the recording is not already marked OK. Otherwise it runs only when
                    ' the reason text is exactly "Gravação Automática".
                    If (varCliente.GravaAutServico Or varCliente.GravaAutAgente) Then
                        If Not varCliente.GravacaoOK Then
                            GravacaoFinalizar()
                        End If
                    Else

                        If varCliente.DescMotivoGravacao = "Gravação Automática" Then
                            GravacaoFinalizar()
                        End If
                    End If

                End If
            End If
            varCliente.DescMotivoGravacao = ""
            varCliente.ObservacaoGravacao = ""
            ' Setting the start time to now here gives the next recording its start time, which
            ' EnviaPacoteGravacaoAudio formats into the file name and packet.
            varCliente.HoraInicioGravacao = Now
            lblTempoEstado.Text = "00:00:00"

            varCliente.TempoRamal = "00:00:00"
            lblServico.Text = ""
            txtAssinante.Text = ""
            varCliente.RamalSaiuDoGancho = False
            varCliente.RamalPegouLinha = False
            ' The integration client gets STX 5 ETX when the agent hung up and STX 6 ETX
            ' otherwise, but only over a connected socket. The same code is always written to
            ' txtTelefone below.
            If Not IsNothing(SocketIntegracao) Then
                If SocketIntegracao.Connected Then
                    If varCliente.AgenteDesligou Then
                        EnviaIntegracao(Chr(2) & "5" & Chr(3))
                    Else
                        EnviaIntegracao(Chr(2) & "6" & Chr(3))
                    End If
                End If
            End If


            If varCliente.AgenteDesligou Then
                txtTelefone.Text = ""
                txtTelefone.Text = Chr(2) & "5" & Chr(3)
            Else
                txtTelefone.Text = ""
                txtTelefone.Text = Chr(2) & "6" & Chr(3)
            End If

            ' A positive callback number shows the callback message instead. The power-dialing
            ' timestamp is reset only in the plain free case.
            If Val(Me.lblRetorno.Text) > 0 Then
                lblMensagem.Text = AGENTE_MSG_RECHAMADA
            Else
                lblMensagem.Text = AGENTE_MSG_RAMAL_LIVRE
                TempoPowerDialing = Now
            End If
            lblMensagem.ForeColor = Color.White
            lblMensagem.BackColor = Color.FromArgb(0, 192, 0)


            toolGancho.Enabled = True
            Tooldesligar.Enabled = True
            toolAtendimentos.Enabled = True
            toolConferencia.Enabled = False
            toolConferencia.Checked = False
            toolGancho.Image = ImageList2.Images("atender_normal")
            FinalizaBeep()

            ' This test must run before CodMotivoGravacao is reset to -1 on the next line;
            ' reversing the order would skip FinalizarGravacao for reason 0.
            If varCliente.CodMotivoGravacao = 0 Then
                FinalizarGravacao()
            End If
            varCliente.CodMotivoGravacao = -1
            varCliente.GravaAutServico = False
        Catch ex As Exception
            strStepLog = "EstadoRamalLivre(Exception) => " & ex.Message
            LogStep(strStepLog, colPacote)
        End Try
    End Sub

    ''' <summary>
    ''' Resets the same per-call fields and sends the same integration codes as the free state, but
    ''' finishes no recording and shows the OGM message in red on yellow.
    ''' </summary>
    Private Sub EstadoRetidoOgm(ByVal colPacote As Collection)
        'Retido Ogm
        'Ligacao Retorno
        varCliente.CodMotivoGravacao = -1
        varCliente.GravaAutServico = False

        lblTempoEstado.Text = "00:00:00"
        varCliente.TempoRamal = "00:00:00"
        lblServico.Text = ""
        txtAssinante.Text = ""

        varCliente.RamalSaiuDoGancho = False
        varCliente.RamalPegouLinha = False
        If Not IsNothing(SocketIntegracao) Then
            If SocketIntegracao.Connected Then
                If varCliente.AgenteDesligou Then
                    EnviaIntegracao(Chr(2) & "5" & Chr(3))
                Else
                    EnviaIntegracao(Chr(2) & "6" & Chr(3))
                End If
            End If
        End If

        If varCliente.AgenteDesligou Then
            txtTelefone.Text = ""
            txtTelefone.Text = Chr(2) & "5" & Chr(3)
        Else
            txtTelefone.Text = ""
            txtTelefone.Text = Chr(2) & "6" & Chr(3)
        End If
        lblMensagem.Text = AGENTE_MSG_ESCUTANDO_OGM
        lblMensagem.ForeColor = Color.Red
        lblMensagem.BackColor = Color.Yellow

        toolGancho.Enabled = True
        Tooldesligar.Enabled = True
        toolAtendimentos.Enabled = True
        toolConferencia.Enabled = False
        toolGancho.Image = ImageList2.Images("atender_normal")

        FinalizaBeep()

        ' Setting TopMost and then clearing it brings the window to the front without keeping it
        ' above other windows. This is skipped when the window is already set to always stay
        ' visible.
        If Parametros.PrimeiroPlano And Not Parametros.SempreVisivel Then
            TopMost = True
            TopMost = False
        End If
    End Sub

    ''' <summary>
    ''' Marks the extension off-hook and chooses the dial message from the length of the typed
    ''' number. Fewer than 7 characters counts as internal: "2045" gives purple, while "33334444"
    ''' gives red for an external call.
    ''' </summary>
    Private Sub EstadoDiscandoInterna(ByVal colPacote As Collection)
        Try
            varCliente.RamalSaiuDoGancho = True
            If Len(txtAssinante.Text.ToString) < 7 Then
                lblMensagem.BackColor = Color.Purple
                lblMensagem.Text = AGENTE_MSG_DISCAGEM_INTERNA
            Else
                lblMensagem.BackColor = Color.Red
                lblMensagem.Text = AGENTE_MSG_DISCAGEM_EXTERNA
            End If

            lblMensagem.ForeColor = Color.White
            toolGancho.Enabled = False
            Tooldesligar.Enabled = True
            toolAtendimentos.Enabled = False
            toolConferencia.Enabled = False
            ' The retention button's Enabled value changes only while it is checked, and it turns
            ' on once at least 3 characters are typed. When it is unchecked, its Enabled value is
            ' left as it was.
            If toolRetencao.Checked Then
                If Len(txtAssinante.Text.ToString) >= 3 Then
                    toolRetencao.Enabled = True
                Else
                    toolRetencao.Enabled = False
                End If
            End If
            FinalizaBeep()
            ' Dialing stops the wait timer, so any waiting-time display it drives stops updating.
            tmrEspera.Enabled = False

        Catch ex As Exception
            strStepLog = "ERRO => EstadoDiscandoInterna(Exception) => " & ex.Message
            LogStep(strStepLog, colPacote)
        End Try
    End Sub

    ''' <summary>
    ''' Only resets the extension timer and paints the message gray. RecebePacoteEstadoRamal hangs
    ''' up the line after this returns.
    ''' </summary>
    Private Sub EstadoRamalInoperante(ByVal colPacote As Collection)
        varCliente.TempoRamal = "00:00:00" ' Resetar Tempo
        lblMensagem.Text = AGENTE_MSG_RAMAL_INOPERANTE
        lblMensagem.BackColor = Color.Gray
        lblMensagem.ForeColor = Color.Black
    End Sub

End Class
