' Reacts to extension-state packets from the telephony server, each handler covering the packet
' codes listed in its first comment. Every handler receives the parsed packet as a 1-based
' Collection and updates the status label, the call toolbar, txtAssinante and varCliente. The
' ringing and callback states also forward the caller number to the integration chosen by
' Parametros.TipoIntegracao: an STX/ETX framed message over SocketIntegracao, a URL query, or a
' le.tmp file. Later handlers read what earlier ones left in txtAssinante and varCliente, so the
' order in which packets arrive matters. Exceptions are caught and passed to LogStep together with
' the packet.
Imports System.Net.Sockets

Partial Public Class frmPrincipal
    Inherits System.Windows.Forms.Form

#If False Then ' AlertaGravacao e a propriedade de frmPrincipal.10.vb
    ''' <summary>
    ''' The #If False guard keeps this declaration out of compilation, so it adds no second member
    ''' to the partial class.
    ''' </summary>
    Public Property AlertaGravacao As String
#End If

    ''' <summary>
    ''' Callback state: shows the callback message, then hands the number in packet field 7 to the
    ''' configured integration. Integration type 2 also writes field 8 to the file.
    ''' </summary>
    Private Sub EstadoRamalRechamada(ByVal colPacote As Collection)
        'E3
        Try
            Me.lblMensagem.Text = AGENTE_MSG_RECHAMADA
            Me.lblMensagem.BackColor = Color.Blue
            Me.lblMensagem.ForeColor = Color.White

            If Me.Parametros.TipoIntegracao = 0 Then
                If Not IsNothing(SocketIntegracao) Then
                    If SocketIntegracao.Connected Then
                        ' Frame format: Chr(2), type "1;", field 11 (empty when the server sent
                        ' none), ";", the number, Chr(3).
                        EnviaIntegracao(Chr(2) & "1;" & If(colPacote.Count > 10, colPacote(11), "") & ";" & Trim(colPacote(7)) & Chr(3))
                    End If
                End If
            ElseIf Me.Parametros.TipoIntegracao = 1 Then
                Dim strDados As String

                ' A field 7 that starts with "N" sends AGENTE_MSG_NAO_IDENTIFICADA. Any other
                ' value sends txtAssinante's current text, not field 7.
                strDados = "?telefone=" & IIf(Mid(Trim(colPacote(7)), 1, 1) = "N", AGENTE_MSG_NAO_IDENTIFICADA, Me.txtAssinante.Text)
                strDados = strDados & "&matricula=" & varCliente.Matricula
                ' The date is written as year-month-day and the time on a 24-hour clock, both
                ' taken from the local clock.
                strDados = strDados & "&datainicio=" & Format(Now(), "yyyy-MM-dd")
                strDados = strDados & "&horainicio=" & Format(Now(), "HH:mm:ss")

                AbrirInternetExplorer(Parametros.URLIntegracao & strDados)
            Else
                ' If le.txt does not exist, the first Kill throws and le.tmp is not deleted, but
                ' the error is swallowed. The Output-mode open below recreates or truncates le.tmp
                ' in either case.
                Try
                    Kill(Parametros.URLIntegracao & "\le.txt")
                    Kill(Parametros.URLIntegracao & "\le.tmp")
                Catch ex As Exception
                End Try
                Dim FileNum As Integer

                ' FreeFile supplies an unused handle for the legacy FileOpen/PrintLine API, and
                ' FileClose releases it again.
                FileNum = FreeFile()
                FileOpen(FileNum, Parametros.URLIntegracao & "\le.tmp", OpenMode.Output)
                PrintLine(FileNum, Trim(colPacote(7)))
                PrintLine(FileNum, Trim(colPacote(8)))
                FileClose(FileNum)
            End If
        Catch ex As Exception
            strStepLog = "ERRO => EstadoRamalRechamada(Exception) => " & ex.Message
            LogStep(strStepLog, colPacote)
        End Try
    End Sub

    ''' <summary>
    ''' Blocked extension: clears both the on-screen state timer and the stored extension time, then
    ''' shows the blocked message.
    ''' </summary>
    Private Sub EstadoRamalBloqueado(ByVal colPacote As Collection)
        'EC
        Me.lblTempoEstado.Text = "00:00:00"
        varCliente.TempoRamal = "00:00:00"
        Me.lblMensagem.Text = AGENTE_MSG_RAMAL_BLOQUEADO
        Me.lblMensagem.BackColor = Color.Blue
        Me.lblMensagem.ForeColor = Color.White
    End Sub

    ''' <summary>
    ''' Unlike the blocked state, this resets only the stored extension time and leaves
    ''' lblTempoEstado as it was.
    ''' </summary>
    Private Sub EstadoRamalInapto(ByVal colPacote As Collection)
        'F2
        varCliente.TempoRamal = "00:00:00"
        Me.lblMensagem.Text = AGENTE_MSG_RAMAL_INAPTO
        Me.lblMensagem.BackColor = Color.Yellow
        Me.lblMensagem.ForeColor = Color.Black
    End Sub

    Private Sub EstadoChamandoInterna(ByVal colPacote As Collection)
        'B6, BE, B4
        Try
            Me.lblMensagem.Text = AGENTE_MSG_CHAMADA_INTERNA
            Me.lblMensagem.BackColor = Color.Purple
            Me.lblMensagem.ForeColor = Color.White

            ' Field 5 is shown as the other party. Hook, attendance and conference are disabled,
            ' and only hang-up stays available.
            Me.txtAssinante.Text = colPacote(5)
            Me.toolGancho.Enabled = False
            Me.Tooldesligar.Enabled = True
            Me.toolAtendimentos.Enabled = False
            Me.toolConferencia.Enabled = False
        Catch ex As Exception
            strStepLog = "ERRO => EstadoChamandoInterna(Exception) => " & ex.Message
            LogStep(strStepLog, colPacote)
        End Try
    End Sub

    Private Sub EstadoOcupadoInterna(ByVal colPacote As Collection)
        'BA, C0
        Try

            varCliente.TempoRamal = "00:00:00"
            ' Automatic recording starts only if service or agent auto-record is on and field 4,
            ' trimmed, equals this extension. It therefore starts on the side whose extension is
            ' in field 4.
            If varCliente.GravaAutServico Or varCliente.GravaAutAgente Then
                If Trim(Parametros.Ramal) = Trim(colPacote(4)) Then
                    GravacaoIniciar()
                    AlertaGravacao = "Gravação Automática"
                End If
            End If
            Me.lblMensagem.Text = AGENTE_MSG_OCUPADO_INTERNA
            Me.lblMensagem.BackColor = Color.Red
            Me.lblMensagem.ForeColor = Color.White

            ' Shows the party that is not this extension. With Ramal "2001", field 4 "2001" and
            ' field 5 "2005", it shows "2005". With field 4 "2005", it also shows "2005".
            Me.txtAssinante.Text = IIf(Trim(Parametros.Ramal) = Trim(colPacote(4)), Trim(colPacote(5)), Trim(colPacote(4)))
            If Me.txtAssinante.Text <> "" Then
                ' UltimaLista is rewritten only when the shown number changes, so repeated busy
                ' packets for one call leave it alone.
                If varCliente.UltimaLista <> Me.txtAssinante.Text Then
                    varCliente.UltimaLista = Me.txtAssinante.Text

                    If AtivarPOPUP Then
                    End If
                End If
            Else
            End If

            Me.toolGancho.Enabled = False
            Me.Tooldesligar.Enabled = True
            Me.toolAtendimentos.Enabled = False
            Me.toolConferencia.Enabled = False
            Me.toolRetencao.Enabled = True
            ' Once the call is up, the ringing beep and the wait timer are stopped.
            FinalizaBeep()
            tmrEspera.Enabled = False

            ' Manual call registration is enabled when intGravacao is set and agent auto-recording
            ' is off.
            If intGravacao And Not varCliente.GravaAutAgente Then
                Me.Toolregistrar_ligacao.Enabled = True
            End If

            ' Unchecks the conference toggle only if txtAssinante.Tag has at most 7 characters and
            ' the label, set just above, reads "CONFERÊNCIA".
            If Len(Me.txtAssinante.Tag) <= 7 Then
                If Me.lblMensagem.Text = "CONFERÊNCIA" Then
                    If Me.toolConferencia.Checked Then
                        Me.toolConferencia.Checked = False
                    End If
                End If
            End If
        Catch ex As Exception
            strStepLog = "ERRO => EstadoOcupadoInterna(Exception) => " & ex.Message
            LogStep(strStepLog, colPacote)
        End Try

    End Sub


    ''' <summary>
    ''' External dialing: the Static strDiscagem keeps its value between calls of this method. In
    ''' power-dialing mode the web lookup therefore runs once per new txtAssinante value, and only
    ''' while refreshPowerDialing is positive. Two BB packets for the same number refresh only once.
    ''' </summary>
    Private Sub EstadoDiscandoExterna(ByVal colPacote As Collection)
        'BB
        Static strDiscagem As String

        ' Marks that the extension has seized an outside line.
        varCliente.RamalPegouLinha = True
        Me.lblMensagem.Text = AGENTE_MSG_DISCAGEM_EXTERNA
        Me.lblMensagem.BackColor = Color.Red
        Me.lblMensagem.ForeColor = Color.White

        Me.toolGancho.Enabled = False
        Me.Tooldesligar.Enabled = True
        Me.toolAtendimentos.Enabled = False
        Me.toolConferencia.Enabled = False

        If Parametros.PowerDialing Then
            If Me.txtAssinante.Text <> strDiscagem Then
                strDiscagem = Me.txtAssinante.Text
                If refreshPowerDialing > 0 Then
                    WEB_VerInformacao(True, False, "")
                End If
            End If
        End If

        FinalizaBeep()
        tmrEspera.Enabled = False
    End Sub

    ''' <summary>
    ''' Outgoing external call answered: starts auto-recording without the extension check used for
    ''' internal calls, reports type "4" to the socket integration, and fixes the shown number.
    ''' </summary>
    Private Sub EstadoOcupadoExternaSainte(ByVal colPacote As Collection)
        'BD, C3, BF
        Try

            varCliente.TempoRamal = "00:00:00"
            If varCliente.GravaAutServico Or varCliente.GravaAutAgente Then
                GravacaoIniciar()
                AlertaGravacao = "Gravação Automática"
            End If
            ' The socket message carries txtAssinante as it was before the reassignment below,
            ' that is, the number shown by the previous state.
            If Not IsNothing(SocketIntegracao) Then
                If SocketIntegracao.Connected Then
                    EnviaIntegracao(Chr(2) & "4;" & Me.txtAssinante.Text & Chr(3))
                End If
            End If

            ' The text box is cleared first and then given the same "4;" frame that was sent to
            ' the socket.
            Me.txtTelefone.Text = ""
            Me.txtTelefone.Text = Chr(2) & "4;" & Me.txtAssinante.Text & Chr(3)
            Me.lblMensagem.Text = AGENTE_MSG_OCUPADO_EXTERNA

            Me.lblMensagem.BackColor = Color.Red
            Me.lblMensagem.ForeColor = Color.White
            ' When field 7 is blank, a numeric strDiscagem is shown, otherwise the unidentified
            ' message. Static locals are visible only in their own method, so this strDiscagem is
            ' not the one declared in EstadoDiscandoExterna.
            If Trim(colPacote(7)) = "" Then
                'Ou o teste abaixo está errado ou com uma falha no servidor
                If Not IsNumeric(strDiscagem) Then
                    Me.txtAssinante.Text = AGENTE_MSG_NAO_IDENTIFICADA
                Else
                    Me.txtAssinante.Text = strDiscagem
                End If
            Else
                Me.txtAssinante.Text = Trim(colPacote(7))
            End If

            Me.toolGancho.Enabled = False
            Me.Tooldesligar.Enabled = True
            Me.toolAtendimentos.Enabled = False
            Me.toolConferencia.Enabled = False
            Me.toolRetencao.Enabled = True
            FinalizaBeep()
            tmrEspera.Enabled = False

            If intGravacao And Not varCliente.GravaAutAgente Then
                Me.Toolregistrar_ligacao.Enabled = True
            End If
        Catch ex As Exception
            strStepLog = "ERRO => EstadoOcupadoExternaSainte(Exception) => " & ex.Message
            LogStep(strStepLog, colPacote)
        End Try

    End Sub

    Private Sub EstadoRingandoExterna(ByVal colPacote As Collection)
        Try
            'B9
            Me.lblMensagem.Text = AGENTE_MSG_LIGACAO_EXTERNA
            Me.lblMensagem.BackColor = Color.Red
            Me.lblMensagem.ForeColor = Color.White

            ' Restarts the beep timer with its Tag set to "0".
            tmrBeep.Tag = "0"
            tmrBeep.Enabled = True

            Me.toolGancho.Enabled = True
            Me.Tooldesligar.Enabled = True
            Me.toolAtendimentos.Enabled = False
            Me.toolConferencia.Enabled = False
            Me.toolRetencao.Enabled = True

            ' Auto-answer sends Chr(&HFE) through EnviaPacoteDiscaPeloRamal, but only while the
            ' stored extension state is below &H80 (128).
            If Parametros.AtendimentoAutomatico Then
                If varCliente.EstadoRamal < &H80 Then
                    EnviaPacoteDiscaPeloRamal(Chr(&HFE), 0, "")
                End If
            End If

            ' The service name from field 8 is cut to its first 20 characters.
            lblServico.Text = Mid(Trim(colPacote(8)), 1, 20)

            ' Field 9 equal to "1" turns on service auto-recording. The busy handlers read this
            ' flag when the call is answered.
            varCliente.GravaAutServico = IIf(Trim(colPacote(9)) = "1", True, False)
            If Trim(colPacote(7)) <> "" Then
                Me.txtAssinante.Text = colPacote(7)
                If Parametros.PopUP Then
                    WEB_VerInformacao(True, False, "")
                End If
                ' Strips the local area code before logging. With DDDLocal "11" and number
                ' "1133334444", the logged number is "33334444". A number from another area is
                ' logged whole.
                If Mid(Trim(colPacote(7)), 1, 2) = varCliente.DDDLocal Then
                    AdicionaChamada(Mid(Trim(colPacote(7)), 3), "R", "E")
                Else
                    AdicionaChamada(Trim(colPacote(7)), "R", "E")
                End If
                varCliente.UltimaLista = Me.txtAssinante.Text

                If Len(Me.txtAssinante.Text.ToString) > 7 Then
                    toolRetencao.Enabled = True
                End If
            Else
                Me.txtAssinante.Text = AGENTE_MSG_NAO_IDENTIFICADA
                AdicionaChamada(AGENTE_MSG_NAO_IDENTIFICADA, "R", "E")
            End If
            Me.txtTelefone.Text = ""
            ' This local frame carries the service name and the number, while the socket message
            ' below carries field 11 in place of the service.
            Me.txtTelefone.Text = Chr(2) & "1;" & Me.lblServico.Text & ";" & Me.txtAssinante.Text & Chr(3)

            If Me.Parametros.TipoIntegracao = 0 Then
                If Not IsNothing(SocketIntegracao) Then
                    If SocketIntegracao.Connected Then
                        ' External calls send packet field 11 (empty when the server sent none);
                        ' internal calls send "0".
                        EnviaIntegracao(Chr(2) & "1;" & If(colPacote.Count > 10, colPacote(11), "") & ";" & Me.txtAssinante.Text & Chr(3))
                    End If
                End If
            ElseIf Me.Parametros.TipoIntegracao = 1 Then
                Dim strDados As String

                strDados = "?telefone=" & IIf(Mid(Me.txtAssinante.Text, 1, 1) = "N", AGENTE_MSG_NAO_IDENTIFICADA, Me.txtAssinante.Text)
                strDados = strDados & "&matricula=" & varCliente.Matricula
                strDados = strDados & "&datainicio=" & Format(Now(), "yyyy-MM-dd")
                strDados = strDados & "&horainicio=" & Format(Now(), "HH:mm:ss")

                AbrirInternetExplorer(Parametros.URLIntegracao & strDados)
            Else
                Try
                    Kill(Parametros.URLIntegracao & "\le.txt")
                    Kill(Parametros.URLIntegracao & "\le.tmp")
                Catch ex As Exception
                End Try
                Dim FileNum As Integer

                FileNum = FreeFile()
                FileOpen(FileNum, Parametros.URLIntegracao & "\le.tmp", OpenMode.Output)
                PrintLine(FileNum, Me.txtAssinante.Text)
                PrintLine(FileNum, Me.lblServico.Text)
                FileClose(FileNum)
            End If

            ' Setting TopMost on and then off brings the form to the front without keeping it
            ' above other windows.
            If Parametros.PrimeiroPlano And Not Parametros.SempreVisivel Then
                Me.TopMost = True
                Me.TopMost = False
            End If

        Catch ex As Exception
            strStepLog = "ERRO => EstadoRingandoExterna(Exception) => " & ex.Message
            LogStep(strStepLog, colPacote)
        End Try

    End Sub

    ''' <summary>
    ''' External calling: reports type "2" with the number already in txtAssinante, before any of
    ''' the display updates.
    ''' </summary>
    Private Sub EstadoChamandoExterna(ByVal colPacote As Collection)
        'B2, BC
        Try
            If Not IsNothing(SocketIntegracao) Then
                If SocketIntegracao.Connected Then
                    EnviaIntegracao(Chr(2) & "2;" & Me.txtAssinante.Text & Chr(3))
                End If
            End If
            Me.lblMensagem.Text = AGENTE_MSG_CHAMADA_EXTERNA
            Me.lblMensagem.BackColor = Color.Red
            Me.lblMensagem.ForeColor = Color.Black
            ' Mid with only a start of 1 returns the whole string. "NÃO IDENTIFICADA" is therefore
            ' shown only when field 7 is exactly one NUL character.
            Me.txtTelefone.Text = IIf(Mid(colPacote(7), 1) = Chr(0), "NÃO IDENTIFICADA", colPacote(7))
            Me.toolGancho.Enabled = False
            Me.Tooldesligar.Enabled = True
            Me.toolAtendimentos.Enabled = False
            Me.toolConferencia.Enabled = False
        Catch ex As Exception
            strStepLog = "ERRO => EstadoChamandoExterna(Exception) => " & ex.Message
            LogStep(strStepLog, colPacote)
        End Try

    End Sub

    Private Sub EstadoChamandoConsultaInterna(ByVal colPacote As Collection)
        'BS
        Try
            Me.lblMensagem.Text = AGENTE_MSG_CONSULTA_INTERNA
            Me.lblMensagem.BackColor = Color.Purple
            Me.lblMensagem.ForeColor = Color.White

            Me.txtAssinante.Text = colPacote(5)

            ' While retention is not checked, it is enabled only for a number of at least 3
            ' characters. "201" enables it and "20" disables it.
            If Not toolRetencao.Checked Then
                toolRetencao.Enabled = Len(Me.txtAssinante.Text.ToString) >= 3
            End If

            Me.toolGancho.Enabled = False
            Me.Tooldesligar.Enabled = True
            Me.toolAtendimentos.Enabled = False
            Me.toolConferencia.Enabled = False
        Catch ex As Exception
            strStepLog = "ERRO => EstadoChamandoConsultaInterna(Exception) => " & ex.Message
            LogStep(strStepLog, colPacote)
        End Try

    End Sub

    ''' <summary>
    ''' Same steps as the internal consultation, but only the text colour is set, so the background
    ''' keeps the previous state's colour.
    ''' </summary>
    Private Sub EstadoChamandoConsultaExterna(ByVal colPacote As Collection)
        'BT
        Try
            Me.lblMensagem.Text = AGENTE_MSG_CONSULTA_EXTERNA
            Me.lblMensagem.ForeColor = Color.White

            Me.txtAssinante.Text = colPacote(5)

            If Not toolRetencao.Checked Then
                toolRetencao.Enabled = Len(Me.txtAssinante.Text.ToString) >= 3
            End If

            Me.toolGancho.Enabled = False
            Me.Tooldesligar.Enabled = True
            Me.toolAtendimentos.Enabled = False
            Me.toolConferencia.Enabled = False
        Catch ex As Exception
            strStepLog = "ERRO => EstadoChamandoConsultaExterna(Exception) => " & ex.Message
            LogStep(strStepLog, colPacote)
        End Try

    End Sub

    ''' <summary>
    ''' Internal ringing: mirrors the external ringing handler, but takes the caller from field 4
    ''' and logs the call with "I". It sends "0" in place of field 11 and writes 0 in place of the
    ''' service in the file.
    ''' </summary>
    Private Sub EstadoRingandoInterna(ByVal colPacote As Collection)
        'B8
        Try
            Me.lblMensagem.Text = AGENTE_MSG_LIGACAO_INTERNA
            Me.lblMensagem.BackColor = Color.Red
            Me.lblMensagem.ForeColor = Color.White

            tmrBeep.Tag = "0"
            tmrBeep.Enabled = True

            Me.ToolStrip1.TabIndex = 0
            Me.ToolStrip2.TabIndex = 0

            Me.toolGancho.Enabled = True
            Me.Tooldesligar.Enabled = True
            Me.toolAtendimentos.Enabled = False
            Me.toolConferencia.Enabled = False

            ' This test runs before txtAssinante is replaced below, so it measures the number left
            ' by the previous state.
            If Not toolRetencao.Checked Then
                toolRetencao.Enabled = Len(Me.txtAssinante.Text.ToString) >= 3
            End If

            If Parametros.AtendimentoAutomatico Then
                If varCliente.EstadoRamal < &H80 Then
                    EnviaPacoteDiscaPeloRamal(Chr(&HFE), 0, "")
                End If
            End If

            lblServico.Text = Mid((Trim(colPacote(8))), 1, 20)

            ' The internal caller in field 4 is logged as received, with no area-code stripping.
            If colPacote(4) <> "" Then
                Me.txtAssinante.Text = colPacote(4)
                AdicionaChamada(Me.txtAssinante.Text, "R", "I")
                varCliente.UltimaLista = Me.txtAssinante.Text
            Else
                Me.txtAssinante.Text = AGENTE_MSG_NAO_IDENTIFICADA
                AdicionaChamada(AGENTE_MSG_NAO_IDENTIFICADA, "R", "I")
            End If

            If Me.Parametros.TipoIntegracao = 0 Then
                If Not IsNothing(SocketIntegracao) Then
                    If SocketIntegracao.Connected Then
                        EnviaIntegracao(Chr(2) & "1;" & "0" & ";" & Me.txtAssinante.Text & Chr(3))
                    End If
                End If
            ElseIf Me.Parametros.TipoIntegracao = 1 Then
                Dim strDados As String

                strDados = "?telefone=" & IIf(Mid(Me.txtAssinante.Text, 1, 1) = "N", AGENTE_MSG_NAO_IDENTIFICADA, Me.txtAssinante.Text)
                strDados = strDados & "&matricula=" & varCliente.Matricula
                strDados = strDados & "&datainicio=" & Format(Now(), "yyyy-MM-dd")
                strDados = strDados & "&horainicio=" & Format(Now(), "HH:mm:ss")

                AbrirInternetExplorer(Parametros.URLIntegracao & strDados)
            Else
                Try
                    Kill(Parametros.URLIntegracao & "\le.txt")
                    Kill(Parametros.URLIntegracao & "\le.tmp")
                Catch ex As Exception
                End Try
                Dim FileNum As Integer

                FileNum = FreeFile()
                FileOpen(FileNum, Parametros.URLIntegracao & "\le.tmp", OpenMode.Output)
                PrintLine(FileNum, Me.txtAssinante.Text)
                ' The second file line is the literal 0 rather than the service name written for
                ' external calls.
                PrintLine(FileNum, 0)
                FileClose(FileNum)
            End If

            If Parametros.PrimeiroPlano And Not Parametros.SempreVisivel Then
                Me.TopMost = True
                Me.TopMost = False
            End If

        Catch ex As Exception
            strStepLog = "ERRO => EstadoRingandoInterna(Exception) => " & ex.Message
            LogStep(strStepLog, colPacote)
        End Try

    End Sub


End Class
