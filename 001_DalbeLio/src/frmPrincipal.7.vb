' Drives the main form's periodic work from a timer whose ticks are counted as one second each. On
' every tick the handler advances the extension and pause clocks and, at set intervals, polls the
' server for extension state, abandoned calls, recording status and the agenda. It also acts on
' marker files left by an integration in a folder and adjusts the status label for conference,
' consult and busy states. The remaining functions build packets for EnviaPacote, mostly as
' Chr(3), a type code, an NSU from NSU() and semicolon-separated fields, closed by Chr(7). Two of
' them wait up to about 1.8 s, calling DoEvents, for a reply to set a varCliente field.
Imports System.IO
Imports System.Threading

Partial Public Class frmPrincipal
    Inherits System.Windows.Forms.Form

    Private Sub TimerRelogio_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimerRelogio.Tick
        ' Static keeps the count between ticks, cycling 0 to 5, so the extension state request
        ' goes out on every sixth tick.
        Static intAtualizaRamal As Integer
        Dim dtPerdas As Date

        If intAtualizaRamal = 5 Then
            EnviaPacoteEstadoRamal()
            intAtualizaRamal = 0
        Else
            intAtualizaRamal += 1
        End If
        ' The clock is kept as "hh:mm:ss" text: it is turned into seconds since midnight,
        ' incremented and passed back through Chhmmss, e.g. "00:01:59" is 119 s, then 120. At
        ' 23:59:59 it wraps to midnight.
        If varCliente.TempoRamal = "23:59:59" Then  ' Ligados 24 hrs
            varCliente.TempoRamal = "00:00:00"
        Else
            varCliente.TempoRamal = Chhmmss(DateDiff("s", "00:00:00", varCliente.TempoRamal) + 1)
        End If

        ' Both clocks advance on every tick; only the lblTempo caption decides which one is shown.
        If varCliente.TempoPausa = "23:59:59" Then  ' Ligados 24 hrs
            varCliente.TempoPausa = "00:00:00"
        Else
            varCliente.TempoPausa = Chhmmss(DateDiff("s", "00:00:00", varCliente.TempoPausa) + 1)
        End If
        If lblTempo.Text = "Tempo Ramal:" Then
            lblTempoEstado.Text = varCliente.TempoRamal
        Else
            lblTempoEstado.Text = varCliente.TempoPausa
        End If
        ' The wait clock runs only once something has set it above zero. Mid from position 4 drops
        ' the first three characters, so a value of 75 shows as "01:15" when Chhmmss gives
        ' "00:01:15".
        If longTempoEspera > 0 Then
            longTempoEspera = longTempoEspera + 1
            lblTempoEspera.Text = "Tempo " & Mid(Chhmmss(longTempoEspera), 4)
        End If
        If lblLigEspera.Text <> "00" Then
            dtPerdas = dtPerdas.AddSeconds(1)
        End If

        ' The timer's Tag serves as a one-shot slot: a digit string placed there is dialled on the
        ' next tick and then cleared, so it is sent once.
        If TimerRelogio.Tag <> "" Then
            EnviaPacoteDiscaPeloRamal(TimerRelogio.Tag)
            TimerRelogio.Tag = ""
        End If

        ' Verifica tempo Máximo Receptivo
        If intTempoMaximoReceptivo > 0 Then
            If lblServico.Text <> "" Then
                If InStr(lblMensagem.Text, "OCUPADO") > 0 Then
                    ' Subtracting today's midnight from today's date at TempoRamal's time gives
                    ' TempoRamal in seconds. Above the limit, while a service is shown and the
                    ' message contains "OCUPADO", the display switches to the extension clock in
                    ' red.
                    If DateDiff("s", DateTime.Now.ToString("dd/MM/yyyy 00:00:00"), DateTime.Now.ToString("dd/MM/yyyy " + varCliente.TempoRamal)) > intTempoMaximoReceptivo Then
                        lblTempo.Text = "Tempo Ramal:"
                        lblTempoEstado.Text = varCliente.TempoRamal
                        lblTempo.ForeColor = Color.Red
                        lblTempoEstado.ForeColor = Color.Red
                    End If
                End If
            End If
        End If

        'Se for retorno de gancho pegar leitura no arquivo
        Try
            ' With integration type 2, marker files in URLIntegracao are checked in the order ld,
            ' la, ls, lt, and only the first one found is handled on this tick. Each file is
            ' deleted after use so it acts once. Any error here is caught and the tick goes on.
            If Parametros.TipoIntegracao = 2 Then
                If Dir(Parametros.URLIntegracao & "\ld.txt", vbNormal) <> "" Then
                    Kill(Parametros.URLIntegracao & "\ld.txt")
                    varCliente.AgenteDesligou = True
                    EnviaPacoteDiscaPeloRamal(Chr(253))

                ElseIf Dir(Parametros.URLIntegracao & "\la.txt", vbNormal) <> "" Then
                    Kill(Parametros.URLIntegracao & "\la.txt")
                    EnviaPacoteDiscaPeloRamal(Chr(254))

                ElseIf Dir(Parametros.URLIntegracao & "\ls.txt", vbNormal) <> "" Then
                    Dim Nr As Integer
                    Dim Sr As StreamReader
                    Dim Strings As String
                    Nr = FreeFile()
                    Sr = New StreamReader(Parametros.URLIntegracao & "\ls.txt")
                    Strings = Sr.ReadLine
                    Sr.Close()
                    Kill(Parametros.URLIntegracao & "\ls.txt")
                    txtAssinante.Text = Strings
                    ' The first line of ls.txt is the subscriber number; fewer than 7 characters
                    ' after trimming counts as internal (Externa 0, hook packet 1), otherwise
                    ' external, e.g. "2045" internal, "1133334444" external.
                    If Strings.Trim.Length < 7 Then
                        varCliente.Externa = 0
                        EnviaPacoteGanchoRamal(1)
                    Else
                        varCliente.Externa = 1
                        EnviaPacoteGanchoRamal(2)
                    End If

                ElseIf Dir(Parametros.URLIntegracao & "\lt.txt", vbNormal) <> "" Then
                    Dim Nr As Integer
                    Dim Sr As StreamReader
                    Dim Strings As String
                    Nr = FreeFile()
                    Sr = New StreamReader(Parametros.URLIntegracao & "\lt.txt")
                    Strings = Sr.ReadLine
                    Sr.Close()
                    Kill(Parametros.URLIntegracao & "\lt.txt")
                    ' The first line of lt.txt is passed unchanged as the transfer permission
                    ' content.
                    EnviaPacotePermissaoTransferencia(Strings)
                End If
            End If
        Catch ex As Exception

        End Try

        Try
            If Parametros.RetornoLigacaoAbandonada And booSupervisorOK Then
                ' Abandoned calls are checked only when the parameter is on, the supervisor link
                ' is up and more than 300 s have passed since TempoPerdas.
                If DateDiff("s", TempoPerdas, Now) > 300 Then
                    WEB_VerificarPerdas(False)
                End If
            End If
        Catch ex As Exception

        End Try

        If txtAssinante.Text = "" Then
            If lblMensagem.Text = AGENTE_MSG_RAMAL_LIVRE Then
                'ENCERRA INTERVENÇÃO
                If toolRetencao.Enabled = True And toolRetencao.Checked = False Then
                    ' In this branch txtAssinante is empty, so the length test is false and the
                    ' retention tool is disabled.
                    toolRetencao.Enabled = (Len(txtAssinante.Text.ToString) >= 3)
                ElseIf toolConferencia.Checked = True And lblMensagem.BackColor = Color.Red Then
                    ' Inicio Conferência Cega
                    If lblMensagem.Text = AGENTE_MSG_OCUPADO_INTERNA Or toolConferencia.Checked = True Then
                        lblMensagem.Text = "INTERCALAÇÃO"
                    End If
                    ' Fim Conferência Cega
                ElseIf lblEstadoAgente.Text = AGENTE_ROT_PAUSA Then
                    If refreshPowerDialing > 0 Then
                        ' While paused, power dialing information is refreshed every
                        ' refreshPowerDialing seconds.
                        If DateDiff("s", TempoPowerDialing, Now) > refreshPowerDialing Or TempoPowerDialing = "" Then
                            TempoPowerDialing = Now
                            WEB_VerInformacao(Parametros.PowerDialing, True, "")
                        End If
                    End If
                    If lblMensagem.Text = AGENTE_MSG_OCUPADO_INTERNA Then
                        lblMensagem.Text = "CONFERÊNCIA"
                    End If

                End If

            ElseIf lblMensagem.Text = AGENTE_MSG_DISCAGEM_INTERNA And txtAssinante.Text = "" Then
                If toolConferencia.Checked Then
                    lblMensagem.Text = "CONFERÊNCIA"
                    txtAssinante.Text = txtAssinante.Tag
                    toolConferencia.Checked = False
                End If
            ElseIf toolConferencia.Checked Then
                ' Inicio Conferência Cega
                If lblMensagem.Text = AGENTE_MSG_OCUPADO_INTERNA Then
                    lblMensagem.Text = "CONFERÊNCIA"
                End If
                ' Fim Conferência Cega

            End If
        ElseIf lblMensagem.Text = AGENTE_MSG_DISCAGEM_EXTERNA And lblEstadoAgente.BackColor <> Color.Yellow Then
            ' Static ultAss remembers the last number seen while dialing externally, so the
            ' information lookup runs once per new number, not on every tick.
            Static ultAss As String
            If txtAssinante.Text <> "" Then
                If txtAssinante.Text <> ultAss Then
                    ultAss = txtAssinante.Text
                    If (Parametros.PowerDialing And refreshPowerDialing > 0) Then
                        WEB_VerInformacao(True, False, "")
                    End If
                End If
            End If

        ElseIf lblMensagem.Text = AGENTE_MSG_RAMAL_BLOQUEADO And Len(txtAssinante.Text.ToString) <= 5 Then
            ' When blocked with a number of at most 5 characters, the message becomes the internal
            ' consult text.
            lblMensagem.Text = AGENTE_MSG_CONSULTA_INTERNA

        ElseIf booEspera Then
            ' A pending wait resolves a red consult message into busy internal (number of 5
            ' characters or fewer) or busy external. Clearing booEspera keeps it from running
            ' again.
            If lblMensagem.Text = AGENTE_MSG_CONSULTA_INTERNA And lblMensagem.BackColor = Color.Red Then
                If Len(txtAssinante.Text.ToString) <= 5 Then
                    lblMensagem.Text = AGENTE_MSG_OCUPADO_INTERNA
                Else
                    lblMensagem.Text = AGENTE_MSG_OCUPADO_EXTERNA
                End If
                booEspera = False
            End If
        ElseIf toolConferencia.Checked Then
            ' Inicio Conferência Cega
            If lblMensagem.Text = AGENTE_MSG_OCUPADO_INTERNA Then
                lblMensagem.Text = "CONFERÊNCIA"
            End If
            ' Fim Conferência Cega

        End If

        ' A value of -1 in either setting means recording status is fetched from the server, at
        ' once when TempoGravacao is empty and then every 60 s. Otherwise the local maximum
        ' recording time is enforced.
        If intGravacao = -1 Or intTempoMaximoReceptivo = -1 Then
            If TempoGravacao = "" Then
                TempoGravacao = WEB_VerificarGravacao()
            ElseIf DateDiff("s", TempoGravacao, Now) > 60 Then              'Verificar Gravação a cada 60 segundos
                TempoGravacao = WEB_VerificarGravacao()
            End If
        Else
            ' Verifica a necessidade de desativar a gravação por conta do tempo parametrizado para gravaçao em servico
            If Toolregistrar_ligacao.Checked = True Then
                If varCliente.DescMotivoGravacao <> "Gravação Automática" And IsDate(varCliente.HoraInicioGravacao) Then
                    ' Only recordings whose reason is not the automatic one and whose start time
                    ' parses as a date are limited. With intGravacao 600 and a start of 10:00:00,
                    ' the limit fires from 10:10:01.
                    If DateDiff("s", varCliente.HoraInicioGravacao, Now) > intGravacao Then
                        ' The stored start time stops the finish and alert from repeating on later
                        ' ticks for the same recording; it is compared as text, as the reason's text
                        ' that frmMotivoGravacao keeps there is no date.
                        If strAlertaGravacao <> "" AndAlso strAlertaGravacao <> CStr(varCliente.HoraInicioGravacao) Then
                            ' Se o supervisosr ativou mais de uma vez a gravação, existem várias chamadas desse mesmo trecho de código. Este artificio serve para controla-las
                            strAlertaGravacao = varCliente.HoraInicioGravacao
                            FinalizarGravacaoProcesso(True)
                            MsgBox("Você atingiu o tempo máximo permitido para gravação!" & vbCrLf & AGENTE_ROT_GRAVAÇÃO_ÁUDIO_DESATIVADA, MsgBoxStyle.Exclamation)
                        End If
                    End If
                End If
            End If
        End If
        Try
            If booSupervisorOK Then
                ' The agenda is checked while the supervisor link is up, first when TempoAgenda is
                ' empty and then every 180 s. Errors are swallowed.
                If DateDiff("s", TempoAgenda, Now) > 180 Or TempoAgenda = "" Then WEB_VerificarAgenda()
            End If
        Catch ex As Exception

        End Try

    End Sub
    Public Function EnviaPacoteAlertaSupervisor(ByVal bolAtivar As Boolean) As Integer
        Dim sPacote As String

        Dim lngNSU As Long

        lngNSU = NSU()

        ' With NSU 42 and bolAtivar True the packet is Chr(3) & "13;42;1;" & Chr(7). The function
        ' returns 1 after handing the packet to EnviaPacote.
        sPacote = Chr(3) & "13" & ";" & lngNSU & ";" & IIf(bolAtivar, "1", "0") & ";"

        sPacote = sPacote & Chr(7)

        EnviaPacote(sPacote)

        EnviaPacoteAlertaSupervisor = 1

    End Function
    Public Sub EnviaPacoteCaptura()
        ' Sends Chr(254), then "5", then the trimmed subscriber, or a second "5" when it is blank,
        ' e.g. blank gives Chr(254) & "55" and "2045" gives Chr(254) & "52045".
        EnviaPacoteDiscaPeloRamal(Chr(254) & "5" & IIf(Trim(txtAssinante.Text) = "", "5", Trim(txtAssinante.Text)))
    End Sub
    Public Function EnviaPacoteDiscaPeloRamal(ByVal strDigito As String, Optional ByVal intTipoDiscagem As Integer = 0, Optional ByVal strTelefone As String = "") As Integer
        Dim sPacote As String

        TempoDerruba = Now
        ' Assigns the form-level lngNSU rather than a local, so the last NSU used stays visible to
        ' other members. TempoDerruba records the send time.
        lngNSU = NSU()

        TempoDerruba = Now
        ' Ex.
        ' "9; NSU; 0; Tecla digitada; 1= Digito disparador, sendo o segundo digito; 0"

        sPacote = Chr(3) & "9" & ";" & lngNSU & ";" & "0;" & strDigito & ";" & intTipoDiscagem & ";" & strTelefone & ";" & Chr(7)
        EnviaPacote(sPacote)

    End Function
    Public Function EnviaPacoteEstadoRamal() As Integer
        Dim sPacote As String


        lngNSU = NSU()

        ' 2; NSU
        sPacote = Chr(3) & "2" & ";" & lngNSU & Chr(7)

        EnviaPacote(sPacote)
    End Function
    Public Function EnviaPacoteFilaDeEspera() As Integer
        Dim sPacote As String
        Dim lngNSU As Long

        lngNSU = NSU()

        ' Type 6 carries the fixed field "0;" after the type code.
        sPacote = Chr(3) & "6" & ";" & "0;" & Chr(7)

        EnviaPacote(sPacote)

    End Function
    Public Function EnviaPacotePausaEventual(ByVal bolAtivar As Boolean, ByVal bolTemp As Boolean, ByRef colPacote As Collection) As Integer
        Dim sPacote As String
        Dim intNaoRecebido As Integer

        intNaoRecebido = 0

        lngNSU = NSU()

        '4;NSU[;0/1]
        If bolTemp Then
            sPacote = Chr(3) & "4" & ";" & lngNSU & ";2" & Chr(7)
        Else
            sPacote = Chr(3) & "4" & ";" & lngNSU & ";" & IIf(bolAtivar, "1", "0") & Chr(7)
        End If
        EnviaPacote(sPacote)

    End Function
    Public Function EnviaPacotePausaProdutiva(ByVal bolAtivar As Boolean, ByVal intCodMotivo As Integer) As Integer
        Dim sPacote As String
        Dim intNaoRecebido As Integer

        intNaoRecebido = 0

        lngNSU = NSU()


        '5;NSU;0/1;codMotivo
        sPacote = Chr(3) & "5" & ";" & lngNSU & ";" & IIf(bolAtivar, "1", "0") & ";" & intCodMotivo & ";" & Chr(7)
        EnviaPacote(sPacote)

        ' Polls six times at 300 ms, with DoEvents letting the reply be handled, until
        ' PausaProdutiva becomes True. Returns 1 if it did, 0 if not.
        While varCliente.PausaProdutiva <> True
            Application.DoEvents()
            Thread.Sleep(300)
            intNaoRecebido = intNaoRecebido + 1
            If intNaoRecebido > 5 Then
                Exit While
            End If
        End While
        If varCliente.PausaProdutiva = True Then
            Return 1
        Else
            Return 0
        End If
    End Function
    Public Function EnviaPacoteHoraServidor(ByRef strHoraServidor) As Integer
        Dim sPacote As String
        Dim lngNSU As Long
        Dim intRepeteVerificacao As Integer = 0

        lngNSU = NSU()

        ' Cleared before sending so that a time left over from an earlier request is not taken as
        ' this reply.
        varCliente.HoraServidor = ""

        sPacote = Chr(3) & "16" & ";" & lngNSU & ";" & Chr(7)
        EnviaPacote(sPacote)

        ' Polls six times at 300 ms (about 1.8 s), letting the reply (queued to this UI thread) be
        ' handled in between, as the transfer permission's wait does. Returns -1 if no time arrived.
        While varCliente.HoraServidor = ""
            Application.DoEvents()
            Thread.Sleep(300)
            intRepeteVerificacao = intRepeteVerificacao + 1
            If intRepeteVerificacao > 5 Then
                Exit While
            End If
        End While
        If varCliente.HoraServidor <> "" Then
            Return 1
        Else
            Return -1
        End If

    End Function
    Public Function EnviaPacoteDiscagem(ByVal strNumero As String, ByVal bolExterno As Boolean) As Integer
        Dim sPacote As String
        Dim lngNSU As Long
        lngNSU = NSU()
        ' Type 10 sends 1 for an external number or 0 for internal, then the number, e.g. Chr(3) &
        ' "10;NSU;1;1133334444;" & Chr(7).
        sPacote = Chr(3) & "10" & ";" & lngNSU & ";" & IIf(bolExterno, "1", "0") & ";" & strNumero & ";" & Chr(7)
        EnviaPacote(sPacote)

    End Function

End Class
