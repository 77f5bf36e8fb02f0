' Updates the form for each ringing, busy, consult, conference and waiting-call state packet. Each
' handler takes a Collection already split from a packet and reads fields by VB's 1-based
' position: 4 and 5 as the two extensions, compared with Parametros.Ramal, 7 as the caller number
' and 8 as the service text. From these it sets the red and white alert label, the caller box and
' which toolbar buttons are enabled. Ringing handlers start tmrBeep, while busy handlers call
' FinalizaBeep and stop tmrEspera. Every handler catches its own exceptions and passes strStepLog
' with the packet to LogStep, so a bad field leaves the form partly updated instead of raising.
Partial Public Class frmPrincipal
    Inherits System.Windows.Forms.Form

    'Classe Parametros

    Private d As String

#Region "Ocupado"

    Private Sub EstadoRingandoConsultaInterna(ByVal colPacote As Collection)
        'Estado Ligando para Consulta Interna
        'Variável Estado do Paralelo=3X
        'Exibe mensagem
        'Trata mensagem
        Try

            lblMensagem.Text = AGENTE_MSG_LIGACAO_CONSULTA_INTERNA
            lblMensagem.BackColor = Color.Red
            lblMensagem.ForeColor = Color.White
            ' The Tag is reset to "0" before the timer is enabled, so every ring starts the beep
            ' timer from the same Tag value.
            tmrBeep.Tag = "0"
            tmrBeep.Enabled = True
            ToolStrip1.TabIndex = 0
            ToolStrip2.TabIndex = 0
            toolGancho.Enabled = True
            Tooldesligar.Enabled = True
            toolAtendimentos.Enabled = False
            toolConferencia.Enabled = False

            ' A dial packet carrying Chr(254) is sent only when auto-answer is on and EstadoRamal,
            ' converted to an integer, is below 128. If EstadoRamal is not numeric, CInt throws
            ' and the Catch skips the rest of the handler, including the caller text.
            If Parametros.AtendimentoAutomatico Then
                'Descarrega  o Gancho caso esteja aliviado
                If CInt(varCliente.EstadoRamal) < 128 Then
                    Call EnviaPacoteDiscaPeloRamal(Chr(254), 0, "")
                End If
            End If

            ' Field 4 fills the caller box before the retention check below, which measures this
            ' text.
            txtAssinante.Text = colPacote(4)

            ' A retention already checked keeps its enabled state. Otherwise retention is enabled
            ' only for a displayed number of at least three characters: "12" disables it and "201"
            ' enables it.
            If Not toolRetencao.Checked Then
                'Caso não seja uma mensagem exibida no state chamada esta contendo retenção 
                toolRetencao.Enabled = (Len(txtAssinante.Text.ToString) >= 3)
            End If

            ' Setting TopMost to true and then to false raises the window above the others once
            ' without pinning it. This happens only when PrimeiroPlano is set and SempreVisivel is
            ' not.
            If Parametros.PrimeiroPlano And Not Parametros.SempreVisivel Then
                'Apresenta tela na ordem principal
                TopMost = True
                TopMost = False
            End If

        Catch Ex As Exception
            strStepLog = "ERRO => EstadoRingandoConsultaInterna(Exception) => " & Ex.Message

            LogStep(strStepLog, colPacote)
        End Try

    End Sub

    Private Sub EstadoRingandoConsultaExterna(ByVal colPacote As Collection)
        'Estado Ligando para Consulta Externa
        'Variável Estado do Paralelo=4X
        'Trata mensagem
        Try
            If Parametros.PrimeiroPlano And Not Parametros.SempreVisivel Then
                'Apresenta tela na ordem principal
                TopMost = True
                TopMost = False
            End If
            lblMensagem.Text = AGENTE_MSG_LIGACAO_CONSULTA_EXTERNA
            lblMensagem.BackColor = Color.Red
            lblMensagem.ForeColor = Color.White
            ' The form height is the sum of six group heights plus 30. For example, groups of 40,
            ' 160, 60, 30, 30 and 50 give 400. Unlike the internal consult handler, this one does
            ' not fill the caller box or touch retention.
            Me.Height = grestadoramal.Height + grteclado.Height + gropcoes.Height + grferramenta.Height + grmsg.Height + grtelefone.Height + 30

            tmrBeep.Tag = "0"
            tmrBeep.Enabled = True
            toolGancho.Enabled = True
            Tooldesligar.Enabled = True
            toolAtendimentos.Enabled = False
            toolConferencia.Enabled = False

            If Parametros.AtendimentoAutomatico Then
                'Descarrega  o Gancho caso esteja aliviado
                If CInt(varCliente.EstadoRamal) < 128 Then
                    Call EnviaPacoteDiscaPeloRamal(Chr(254), 0, "")
                End If
            End If

        Catch Ex As Exception
            strStepLog = "ERRO => EstadoRingandoConsultaExterna(Exception) => " & Ex.Message

            LogStep(strStepLog, colPacote)
        End Try

    End Sub

    Private Sub EstadoOcupadoExternaEntrante(ByVal colPacote As Collection)
        'Estado Chamada Externa
        'Variável Estado do Paralelo=9X
        'Exibe mensagem
        'Trata mensagem
        Try
            ' Recording starts only when service or agent auto-recording is on, CodigoAtendimento
            ' parsed as a number is above zero, and it differs from the previous code. A repeated
            ' packet for the same attendance therefore does not start a second recording, and a
            ' code of "0" never records.
            If varCliente.GravaAutServico Or varCliente.GravaAutAgente Then
                If CDbl(varCliente.CodigoAtendimento) > 0 And varCliente.CodigoAtendimento <> varCliente.CodigoAtendimentoAnterior Then
                    GravacaoIniciar()
                    AlertaGravacao = "Gravação Automática"
                End If
            End If

            varCliente.TempoRamal = "00:00:00"

            txtTelefone.Text = ""
            ' This uses txtAssinante as it stands before field 7 replaces it below, so the framed
            ' text between STX and ETX holds the previously displayed number.
            txtTelefone.Text = Chr(2) & "3;4424;" & txtAssinante.Text & Chr(3)
            lblServico.Text = (Trim(colPacote(8)))

            lblMensagem.Text = AGENTE_MSG_OCUPADO_EXTERNA
            lblMensagem.BackColor = Color.Red
            lblMensagem.ForeColor = Color.White

            ' When field 7 is filled, the call is listed only if the trimmed number differs from
            ' UltimaLista. This way repeated packets for the same caller add a single entry.
            If Not Trim(colPacote(7)) = "" Then
                txtAssinante.Text = colPacote(7)

                'DDD + numero (obtem da central)
                If varCliente.UltimaLista <> Trim(colPacote(7)) Then
                    ' A number whose first two digits equal DDDLocal is listed without them. With
                    ' DDDLocal "11", "1155550000" is listed as "55550000". Any other number is
                    ' listed whole.
                    If Mid(Trim(colPacote(7)), 1, 2) = varCliente.DDDLocal Then
                        AdicionaChamada(Mid(Trim(colPacote(7)), 3), "R", "E")
                    Else
                        AdicionaChamada(Trim(colPacote(7)), "R", "E")
                    End If
                    varCliente.UltimaLista = txtAssinante.Text
                End If

            Else
                ' The screen shows the accented label, while the call list receives the unaccented
                ' text.
                txtAssinante.Text = "NÃO IDENTIFICADA"
                AdicionaChamada("NAO IDENTIFICADA", "R", "E")
            End If

            'Manda para integração
            If Not IsNothing(SocketIntegracao) Then
                If SocketIntegracao.Connected Then
                    ' The integration message uses the "3;" prefix, then the full trimmed service
                    ' field and the displayed number, framed by STX and ETX.
                    EnviaIntegracao(Chr(2) & "3;" & Trim(colPacote(8)) & ";" & txtAssinante.Text & Chr(3))
                End If
            End If

            toolGancho.Enabled = False
            Tooldesligar.Enabled = True
            toolAtendimentos.Enabled = False
            toolConferencia.Enabled = False
            toolRetencao.Enabled = True
            Call FinalizaBeep()

            tmrEspera.Enabled = False

            ' The registration button is only ever enabled here, when intGravacao is set and agent
            ' auto-recording is off. In every other case it keeps its previous state.
            If (intGravacao And Not varCliente.GravaAutAgente) Then
                Toolregistrar_ligacao.Enabled = True
            End If

        Catch Ex As Exception
            strStepLog = "ERRO => EstadoOcupadoExternaEntrante(Exception) => " & Ex.Message

            Call LogStep(strStepLog, colPacote)
        End Try

    End Sub

    Private Sub EstadoOcupadoConsultaInterna(ByVal colPacote As Collection)
        'Estado Em Consulta Interna
        'Variável Estado do Paralelo=5X
        'Exibe mensagem
        'Trata mensagem
        Try

            lblMensagem.Text = AGENTE_MSG_CONSULTA_INTERNA
            lblMensagem.BackColor = Color.Red
            lblMensagem.ForeColor = Color.White
            ' The caller box shows whichever of fields 4 and 5 is not this extension. If field 4
            ' equals Parametros.Ramal, field 5 is shown; otherwise field 4 is shown.
            txtAssinante.Text = (IIf((Parametros.Ramal = colPacote(4)), colPacote(5), colPacote(4)))
            toolGancho.Enabled = False
            Tooldesligar.Enabled = True
            toolAtendimentos.Enabled = False
            toolConferencia.Enabled = True

            If (Not toolRetencao.Checked) Then
                toolRetencao.Enabled = (Len(txtAssinante.Text.ToString) >= 3)
            End If

            ' Beep and wait timers both stop because the call is now connected rather than
            ' ringing.
            Call FinalizaBeep()

            tmrEspera.Enabled = False

        Catch Ex As Exception
            strStepLog = "ERRO => EstadoOcupadoConsultaInterna(Exception) => " & Ex.Message

            Call LogStep(strStepLog, colPacote)
        End Try

    End Sub

    Private Sub EstadoOcupadoConsultaExterna(ByVal colPacote As Collection)
        'Estado Em Consulta Externa
        'Variável Estado do Paralelo=6X
        'Exibe mensagem
        'Trata mensagem

        Try

            lblMensagem.Text = AGENTE_MSG_CONSULTA_EXTERNA
            lblMensagem.BackColor = Color.Red
            lblMensagem.ForeColor = Color.White
            ' The other party is chosen as in the internal consult. Unlike that handler, this one
            ' can also enable the registration button below.
            txtAssinante.Text = (IIf((Parametros.Ramal = colPacote(4)), colPacote(5), colPacote(4)))
            toolGancho.Enabled = False
            Tooldesligar.Enabled = True
            toolAtendimentos.Enabled = False
            toolConferencia.Enabled = True

            If Not toolRetencao.Checked Then
                toolRetencao.Enabled = (Len(txtAssinante.Text.ToString) >= 3)
            End If

            Call FinalizaBeep()

            tmrEspera.Enabled = False

            If (intGravacao And Not varCliente.GravaAutAgente) Then
                Toolregistrar_ligacao.Enabled = True
            End If
        Catch Ex As Exception
            strStepLog = "ERRO => EstadoOcupadoConsultaExterna(Exception) => " & Ex.Message

            Call LogStep(strStepLog, colPacote)
        End Try

    End Sub

    Private Sub EstadoOcupadoConferenciaInterna(ByVal colPacote As Collection)
        'Estado Em Conferencia Interna
        'Exibe mensagem

        'Palavra Chave – [13]
        'Estado do telefone Físico – [4]
        'Nome do Servico - [Ser/Login]
        'Data – [14/02/2011]
        'Hora - [11:32:29]
        'Tempo em Segundos caso ocupado ou tocando – 84 (ou em branco).
        Try
            ' TempoDerruba is stamped before the filter, so it changes even for packets that are
            ' ignored.
            TempoDerruba = Now
            ' A packet is ignored, with the form untouched, only when the Tag holds more than 7
            ' characters, fields 4 and 5 differ, and neither equals this extension. An empty or
            ' short Tag lets every packet through.
            If txtAssinante.Tag <> "" Then

                If Len(txtAssinante.Tag) > 7 Then

                    If colPacote(4) <> colPacote(5) Then
                        If colPacote(4) <> Parametros.Ramal And colPacote(5) <> Parametros.Ramal Then
                            Exit Sub
                        End If
                    End If
                End If
            End If

            ' The label text is left as it was; only its colors and the conference check change.
            toolConferencia.Checked = True
            lblMensagem.BackColor = Color.Red
            lblMensagem.ForeColor = Color.White
            txtAssinante.Text = (IIf((Parametros.Ramal = colPacote(4)), colPacote(5), colPacote(4)))

            ' The Tag keeps this side's extension, the opposite of the displayed one. With Ramal
            ' "201" and fields "201","305", the text is "305" and the Tag is "201". Being 3
            ' characters long, that Tag does not trigger the filter above on the next packet.
            txtAssinante.Tag = (IIf((Parametros.Ramal = colPacote(4)), colPacote(4), colPacote(5)))
            toolGancho.Enabled = False
            Tooldesligar.Enabled = True
            toolAtendimentos.Enabled = False
            toolConferencia.Enabled = True

            If Not toolRetencao.Checked Then
                toolRetencao.Enabled = (Len(txtAssinante.Text.ToString) >= 3)
            End If

            Call FinalizaBeep()

            tmrEspera.Enabled = False

            If (intGravacao And Not varCliente.GravaAutAgente) Then
                Toolregistrar_ligacao.Enabled = True
            End If
        Catch Ex As Exception
            strStepLog = "ERRO => EstadoOcupadoConferenciaInterna(Exception) => " & Ex.Message

            Call LogStep(strStepLog, colPacote)
        End Try

    End Sub

    Private Sub EstadoOcupadoConferenciaExterna(ByVal colPacote As Collection)
        'Estado Em Conferencia Externa
        'Exibe mensagem
        'Palavra Chave – [17]
        'Estado do telefone Físico – [5]
        'Nome do Servico - [Ser/Login]
        'Data – [14/02/2011]
        'Hora - [11:33:54]
        Try
            toolConferencia.Checked = True
            lblMensagem.Text = AGENTE_MSG_CONFERENCIA_EXTERNA
            lblMensagem.BackColor = Color.Red
            lblMensagem.ForeColor = Color.White
            ' A blank field 7 shows the not-identified message. The caller number is not added to
            ' the call list in this state.
            txtAssinante.Text = (IIf((Trim(colPacote(7)) = ""), AGENTE_MSG_NAO_IDENTIFICADA, colPacote(7)))
            toolGancho.Enabled = False
            Tooldesligar.Enabled = True
            toolAtendimentos.Enabled = False
            toolConferencia.Enabled = True

            If Not toolRetencao.Checked Then
                toolRetencao.Enabled = (Len(txtAssinante.Text.ToString) >= 3)
            End If

            Call FinalizaBeep()

            tmrEspera.Enabled = False

            If (intGravacao And Not varCliente.GravaAutAgente) Then
                Toolregistrar_ligacao.Enabled = True
            End If

        Catch Ex As Exception
            strStepLog = "ERRO => EstadoOcupadoConferenciaExterna(Exception) => " & Ex.Message

            Call LogStep(strStepLog, colPacote)
        End Try

    End Sub

    Private Sub EstadoRingandoEmEspera(ByVal colPacote As Collection)
        'Estado Chamada Externa
        'Variável Estado do Paralelo=9X
        'Exibe mensagem
        'Trata mensagem
        Try
            lblMensagem.Text = AGENTE_MSG_LIGACAO_ESPERA
            lblMensagem.BackColor = Color.Red
            lblMensagem.ForeColor = Color.White

            tmrBeep.Tag = "0"
            tmrBeep.Enabled = True
            ToolStrip1.TabIndex = 0
            ToolStrip2.TabIndex = 0

            toolGancho.Enabled = False
            Tooldesligar.Enabled = True
            toolAtendimentos.Enabled = False
            toolConferencia.Enabled = False
            toolRetencao.Enabled = True

            ' Only the service field from its 20th character onward is shown. A trimmed field of
            ' 25 characters leaves 6, and one shorter than 20 gives an empty label.
            lblServico.Text = Mid(Trim(colPacote(8)), 20)
            ' Unlike EstadoOcupadoExternaEntrante, there is no UltimaLista check here, so each
            ' waiting packet with a number adds a list entry, while UltimaLista is still updated.
            If Not Trim(colPacote(7)) = "" Then
                txtAssinante.Text = colPacote(7)

                'DDD + numero (obtem da central)
                If Mid(Trim(colPacote(7)), 1, 2) = varCliente.DDDLocal Then
                    AdicionaChamada(Mid(Trim(colPacote(7)), 3), "R", "E")
                Else
                    AdicionaChamada(Trim(colPacote(7)), "R", "E")
                End If
                varCliente.UltimaLista = txtAssinante.Text
            Else
                txtAssinante.Text = "NÃO IDENTIFICADA"
                AdicionaChamada("NAO IDENTIFICADA", "R", "E")
            End If

            'Manda para integração
            If Not IsNothing(SocketIntegracao) Then
                If SocketIntegracao.Connected Then
                    ' This message uses the "1;" prefix and sends the shortened label text rather
                    ' than the full service field.
                    EnviaIntegracao(Chr(2) & "1;" & lblServico.Text & ";" & txtAssinante.Text & Chr(3))
                End If
            End If

            ' The window is raised last, after the list and the integration are updated.
            If Parametros.PrimeiroPlano And Not Parametros.SempreVisivel Then
                'Apresenta tela na ordem principal
                TopMost = True
                TopMost = False
            End If

        Catch Ex As Exception
            strStepLog = "ERRO => EstadoRingandoEmEspera(Exception) => " & Ex.Message

            Call LogStep(strStepLog, colPacote)
        End Try

    End Sub

#End Region

End Class
