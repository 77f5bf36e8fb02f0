' Places and hangs up calls through the agent's PBX extension, and handles the main window's
' toolbar buttons, alert timers and waiting-queue display. Call state is read from the text of
' lblMensagem and from flags on varCliente, and settings come from Parametros; the dialling code
' waits on varCliente flags that are set elsewhere. Each dialled number goes through
' AdicionaChamada, which writes it to a fixed store of 500 ini slots per agent. Several controls
' use their Tag as state: the blink phase, the sound switch, and cycling counters that limit
' sounds to one tick in eight. The exit button shuts down timers, connections and helper processes
' in order before ending the program.
Imports System.Net.Sockets
Imports System.Threading

Partial Public Class frmPrincipal
    Inherits System.Windows.Forms.Form

#Disable Warning IDE1006 ' Naming Styles
#Enable Warning IDE1006 ' Naming Styles

#Disable Warning IDE1006 ' Naming Styles
#Enable Warning IDE1006 ' Naming Styles
#Disable Warning IDE1006 ' Naming Styles
#Enable Warning IDE1006 ' Naming Styles
#Disable Warning IDE1006 ' Naming Styles
#Enable Warning IDE1006 ' Naming Styles

#Disable Warning IDE1006 ' Naming Styles
#Enable Warning IDE1006 ' Naming Styles
#Disable Warning IDE1006 ' Naming Styles
#Enable Warning IDE1006 ' Naming Styles
#Disable Warning IDE1006 ' Naming Styles
#Enable Warning IDE1006 ' Naming Styles
#Disable Warning IDE1006 ' Naming Styles
#Enable Warning IDE1006 ' Naming Styles
#Disable Warning IDE1006 ' Naming Styles
#Enable Warning IDE1006 ' Naming Styles
#Disable Warning IDE1006 ' Naming Styles
#Enable Warning IDE1006 ' Naming Styles
#Disable Warning IDE1006 ' Naming Styles
#Enable Warning IDE1006 ' Naming Styles
#Disable Warning IDE1006 ' Naming Styles
#Enable Warning IDE1006 ' Naming Styles
#Disable Warning IDE1006 ' Naming Styles
#Enable Warning IDE1006 ' Naming Styles
#Disable Warning IDE1006 ' Naming Styles
#Enable Warning IDE1006 ' Naming Styles
#Disable Warning IDE1006 ' Naming Styles
#Enable Warning IDE1006 ' Naming Styles
#Disable Warning IDE1006 ' Naming Styles
#Enable Warning IDE1006 ' Naming Styles
#Disable Warning IDE1006 ' Naming Styles
#Enable Warning IDE1006 ' Naming Styles
#Disable Warning IDE1006 ' Naming Styles
#Enable Warning IDE1006 ' Naming Styles
#Disable Warning IDE1006 ' Naming Styles
#Enable Warning IDE1006 ' Naming Styles
#Disable Warning IDE1006 ' Naming Styles
#Enable Warning IDE1006 ' Naming Styles
#Disable Warning IDE1006 ' Naming Styles
#Enable Warning IDE1006 ' Naming Styles
#Disable Warning IDE1006 ' Naming Styles
#Enable Warning IDE1006 ' Naming Styles
#Disable Warning IDE1006 ' Naming Styles
#Enable Warning IDE1006 ' Naming Styles

    ''' <summary>
    ''' Chooses one of three actions from the current status text: hang up a call in progress, dial
    ''' an internal number, or dial an external one. Packets starting with Chr(254), Chr(255) or
    ''' Chr(253) go to EnviaPacoteDiscaPeloRamal, and the digits go to EnviaPacoteDiscagem.
    ''' </summary>
    Public Sub EnviaPacoteGanchoRamal(ByVal intTipoDiscagem As Integer)

        ' Records when this call action started, before any early exit.
        TempoDerruba = Now
        ' The number is normalised in the text box itself, so the rest of the method and the call
        ' log see the cleaned value.
        txtAssinante.Text = LimpaTelefone(Trim(txtAssinante.Text))
        lblTempo.ForeColor = Drawing.Color.Gray
        lblTempoEstado.ForeColor = Drawing.Color.Gray

        ' Verifica se ramal está motorando
        If lblMensagem.Text = AGENTE_MSG_LIGACAO_INTERNA Or lblMensagem.Text = AGENTE_MSG_LIGACAO_EXTERNA Or lblMensagem.Text = AGENTE_MSG_LIGACAO_CONSULTA_EXTERNA Or lblMensagem.Text = AGENTE_MSG_LIGACAO_CONSULTA_INTERNA Then
            ' Envia gancho para desligar
            EnviaPacoteDiscaPeloRamal(Chr(254), 0, "")
            ' While any of the four call-in-progress messages is shown, a click on this action
            ' only hangs up and never dials.
            Exit Sub
        End If

        ' Verifica se pode discar para falar com alguém
        If lblMensagem.Text = AGENTE_MSG_RAMAL_LIVRE And Val(Trim(txtAssinante.Text)) > 0 And varCliente.Externa = 0 Then
            ' Internal call: the status shows a free extension, the number is positive and the
            ' client is not in external mode. The whole number is sent in one packet after the
            ' hook byte, and the call is logged with type "I".
            varCliente.UltimoTelefone = txtAssinante.Text
            varCliente.UltimoTipo = varCliente.Externa
            AdicionaChamada(txtAssinante.Text, "A", "I")
            ' Envia a primeira parte da discagem.
            EnviaPacoteDiscagem(Chr(254) + txtAssinante.Text, False)
        Else
            ' External path. It is taken only when the extension is free and the number is
            ' non-zero; otherwise control falls through to the hook packet at the end.
            If lblMensagem.Text = AGENTE_MSG_RAMAL_LIVRE And Val(Trim(txtAssinante.Text)) <> 0 Then
                ' Se o telefone começar com zero e tiver mais de 4 digitos, verifica se tem DDD, caso contrário completa com DDD padrão
                If Mid(txtAssinante.Text.Trim(), 1, 1) = "0" And Len(Trim(txtAssinante.Text)) > 4 Then
                    ' Numbers of exactly 5 characters that start with "0" are rejected here.
                    ' Shorter ones skip the carrier check entirely.
                    If Len(Trim(txtAssinante.Text)) < 6 Then
                        MsgBox(AGENTE_MSG_NUMERO_INVALIDO)
                        Exit Sub
                    End If
                    ' For lengths 6, 10, 11 or 12 outside the 0800/0900/0300 ranges, the default
                    ' carrier is inserted after the leading zero. For example, "01234567890" with
                    ' carrier "99" becomes "0" + "99" + "1234567890" = "0991234567890".
                    If (Len(txtAssinante.Text) = 10 Or Len(txtAssinante.Text) = 11 Or Len(txtAssinante.Text) = 12 Or Len(txtAssinante.Text) = 6) And Mid(txtAssinante.Text, 1, 4) <> "0800" And Mid(txtAssinante.Text, 1, 4) <> "0900" And Mid(txtAssinante.Text, 1, 4) <> "0300" Then
                        txtAssinante.Text = "0" + varCliente.OperadoraPadrao + Mid(txtAssinante.Text, 2)
                    End If
                End If
                ' The number is logged only after any carrier insertion, so the history holds what
                ' is actually dialled.
                varCliente.UltimoTelefone = txtAssinante.Text
                varCliente.UltimoTipo = varCliente.Externa
                AdicionaChamada(txtAssinante.Text, "A", "E")
                ' The first model branch seizes the line itself and dials, then returns. It never
                ' reaches the line wait or the TmpLinha delay below.
                If varCliente.Modelo = "Draravo" Then
                    ' When a dialling password is configured, the password goes with the off-hook
                    ' byte instead of the external-line prefix.
                    If Parametros.UtilizarSenhaDiscagem Then
                        EnviaPacoteDiscaPeloRamal(Chr(254), intTipoDiscagem, Parametros.SenhaDiscagemPABX)
                        Dim cont As Integer = 0
                        ' cont rises by 2 on each pass, so the loop ends after the 13th pass (cont
                        ' 26 > 24), about 6.5 s of sleeping. DoEvents keeps queued messages
                        ' flowing, which lets RamalSaiuDoGancho change during the wait.
                        While True
                            Application.DoEvents()
                            cont += 1
                            Thread.Sleep(500)
                            If varCliente.RamalSaiuDoGancho Then Exit While
                            cont += 1
                            If cont > 24 Then
                                Exit While
                            End If
                        End While
                        ' If the extension never went off hook, nothing more is sent and the
                        ' number is not dialled. The call has already been logged above.
                        If Not varCliente.RamalSaiuDoGancho Then
                            Exit Sub
                        End If
                        ' Chr(255) carries the full number once the extension is off hook.
                        EnviaPacoteDiscaPeloRamal(Chr(255), intTipoDiscagem, txtAssinante.Text)
                        Exit Sub
                    Else
                        ' Same sequence as the password case, but it sends the external-line
                        ' prefix and waits for a shorter time.
                        EnviaPacoteDiscaPeloRamal(Chr(254), intTipoDiscagem, Parametros.LinhaExterna)
                        Dim cont As Integer = 0
                        While True
                            Application.DoEvents()
                            cont += 1
                            Thread.Sleep(500)
                            If varCliente.RamalSaiuDoGancho Then Exit While
                            cont += 1
                            ' Here the cap of 20 ends the loop after 11 passes (cont 22), about
                            ' 5.5 s.
                            If cont > 20 Then
                                Exit While
                            End If
                        End While
                        If Not varCliente.RamalSaiuDoGancho Then
                            Exit Sub
                        End If
                        EnviaPacoteDiscaPeloRamal(Chr(255), intTipoDiscagem, txtAssinante.Text)
                        Exit Sub
                    End If
                ElseIf varCliente.Modelo = "Panasonic" Then
                    If Parametros.UtilizarSenhaDiscagem Then
                        EnviaPacoteDiscaPeloRamal(Parametros.SenhaDiscagemPABX, intTipoDiscagem, txtAssinante.Text)
                    Else
                        ' A number such as "R21234" selects a route: the prefix becomes Rota & "9"
                        ' & "2", its second character.
                        If UCase(Mid(Trim(txtAssinante.Text), 1, 1)) = "R" Then
                            EnviaPacoteDiscaPeloRamal(Parametros.Rota & "9" & Mid(Trim(txtAssinante.Text), 2, 1), intTipoDiscagem, txtAssinante.Text)
                        Else
                            EnviaPacoteDiscaPeloRamal(Parametros.LinhaExterna, intTipoDiscagem, txtAssinante.Text)
                        End If
                    End If
                End If

                ' Unless the PBX picks the route automatically, the code waits about 3 s for
                ' RamalPegouLinha. If the line was not taken, it sends the same prefix once more
                ' and waits again; after a second miss it gives up without dialling.
                If Not Parametros.PabxRotaAuto Then
                    Dim cont As Integer = 0
                    While True
                        Application.DoEvents()
                        cont += 1
                        Thread.Sleep(500)
                        If varCliente.RamalPegouLinha Then Exit While
                        cont += 1
                        ' With the step of 2, cont > 10 is reached on the 6th pass, so each wait
                        ' is 3 s.
                        If cont > 10 Then
                            Exit While
                        End If
                    End While
                    If Not varCliente.RamalPegouLinha Then
                        If Parametros.UtilizarSenhaDiscagem Then
                            EnviaPacoteDiscaPeloRamal(Parametros.SenhaDiscagemPABX, intTipoDiscagem, txtAssinante.Text)
                        Else
                            If UCase(Mid(Trim(txtAssinante.Text), 1, 1)) = "R" Then
                                EnviaPacoteDiscaPeloRamal(Parametros.Rota & "9" & Mid(Trim(txtAssinante.Text), 2, 1), intTipoDiscagem, txtAssinante.Text)
                            Else
                                EnviaPacoteDiscaPeloRamal(Parametros.LinhaExterna, intTipoDiscagem, txtAssinante.Text)
                            End If
                        End If
                        cont = 0
                        While True
                            Application.DoEvents()
                            cont += 1
                            Thread.Sleep(500)
                            If varCliente.RamalPegouLinha Then Exit While
                            cont += 1
                            If cont > 10 Then
                                Exit While
                            End If
                        End While
                    End If
                    If Not varCliente.RamalPegouLinha Then
                        Exit Sub
                    End If
                End If

                ' Espera o tempo antes da linha.
                If Parametros.TmpLinha > 0 Then Thread.Sleep(Parametros.TmpLinha * 1000)
                ' Envia o número, sem o prefixo de rota quando houver
                If UCase(Mid(Trim(txtAssinante.Text), 1, 1)) = "R" Then
                    ' Mid(..., 3) drops the "R" and the route digit, so "R21234" dials "1234".
                    EnviaPacoteDiscagem(Mid(txtAssinante.Text, 3), True)
                Else
                    EnviaPacoteDiscagem(txtAssinante.Text, True)
                End If
                ' Returns before the final hook packet, which is sent only when the status was not
                ' a free extension or the number was zero.
                Exit Sub
            End If
            ' Envia o primeiro gancho
            EnviaPacoteDiscaPeloRamal(Chr(253), 0, "")
        End If

    End Sub

    ''' <summary>
    ''' Converts a count of seconds to "hh:mm:ss" using integer division and modulo. For example,
    ''' 3725 gives 3725 mod 60 = 5, Int(3725/60) = 62 and 62 mod 60 = 2, and Int(62/60) = 1, so the
    ''' result is "01:02:05". Hours are not wrapped, so 100 or more hours prints three or more
    ''' digits.
    ''' </summary>
    Public Function Chhmmss(ByVal lngSegundos As Long) As String
        'Variaveis
        Dim strSegundos, strMinuto, strHora As String
        'Segundos
        strSegundos = Format(lngSegundos Mod 60, "00")
        'Minutos
        strMinuto = Format(Int(lngSegundos / 60) Mod 60, "00")
        'Horas
        strHora = Format(Int(Int(lngSegundos / 60) / 60), "00")
        'Mostra os valores
        Return strHora & ":" & strMinuto & ":" & strSegundos
    End Function

#Disable Warning IDE1006 ' Naming Styles
    ''' <summary>
    ''' Writes one call to the agent's history: strAtiva "A" selects the "Ativas" section and any
    ''' other value selects "Receptivas". strInterna is stored as a one-character type flag. Each
    ''' agent has its own store, named "ph" plus the Apelido.
    ''' </summary>
    Private Sub AdicionaChamada(ByVal strTelefone As String, ByVal strAtiva As String, ByVal strInterna As String)
#Enable Warning IDE1006 ' Naming Styles

        Try

            ' Percorre chamadas salvas para achar a posição livre ou a chamada mais antiga
            Dim intProximoIndice As Integer
            ' Holds the oldest timestamp seen so far. It starts at Date.MaxValue so that the first
            ' readable entry is older. Once an empty slot is found it is set to "", which turns
            ' off the date comparisons for the rest of the scan.
            Dim strPrimeiraChamada As String
            Dim strChamadaNoArquivo As String
            Dim strTempString As String
            strPrimeiraChamada = Date.MaxValue.ToString()
            Dim intIndiceNoArquivo As Integer
            ' Scans slots 1 to 500. If any slot is empty, the last empty slot wins, because each
            ' later empty slot overwrites the index. Otherwise the slot with the oldest parsable
            ' timestamp is reused. If no slot is empty and none has a readable date, the index
            ' stays 0.
            For intIndiceNoArquivo = 1 To 500
                If strAtiva = "A" Then
                    strTempString = Parametros.LeArquivoIni("Ativas", intIndiceNoArquivo, "ph" & varCliente.Apelido)
                Else
                    strTempString = Parametros.LeArquivoIni("Receptivas", intIndiceNoArquivo, "ph" & varCliente.Apelido)
                End If
                ' Entries are decrypted with direction -1 and trimmed, so a slot that is missing
                ' or blank counts as free.
                strChamadaNoArquivo = Trim(Parametros.Criptografa(strTempString, -1))
                If strChamadaNoArquivo = "" Then
                    intProximoIndice = intIndiceNoArquivo
                    strPrimeiraChamada = ""
                Else
                    If strPrimeiraChamada <> "" Then
                        ' The stored layout is a 10-character date at positions 1-10 and an
                        ' 8-character time at 11-18, followed by the type flag and the number. The
                        ' date and time are joined with a space so that IsDate/CDate can parse
                        ' them.
                        If IsDate(Mid(strChamadaNoArquivo, 1, 10) & " " & Mid(strChamadaNoArquivo, 11, 8)) And IsDate(strPrimeiraChamada) Then
                            If CDate(Mid(strChamadaNoArquivo, 1, 10) & " " & Mid(strChamadaNoArquivo, 11, 8)) < CDate(strPrimeiraChamada) Then
                                intProximoIndice = intIndiceNoArquivo
                                strPrimeiraChamada = Mid(strChamadaNoArquivo, 1, 10) & " " & Mid(strChamadaNoArquivo, 11, 8)
                            End If
                        End If
                    End If
                End If
            Next

            ' The same layout is written here. Entries are written with lanmezoon 1 and read back
            ' with -1.
            strChamadaNoArquivo = Parametros.Criptografa(Date.Now.ToString("dd/MM/yyyyHH:mm:ss") & strInterna & Trim(strTelefone), 1)

            ' The new entry is encrypted before it is stored. It overwrites whatever was in the
            ' chosen slot.
            If strAtiva = "A" Then
                Parametros.GravaArquivoIni("Ativas", intProximoIndice, strChamadaNoArquivo, "ph" & varCliente.Apelido)
            Else
                Parametros.GravaArquivoIni("Receptivas", intProximoIndice, strChamadaNoArquivo, "ph" & varCliente.Apelido)
            End If

        Catch erro As Exception
        End Try

        ' Any failure in reading or writing the history is ignored, and the window is still
        ' brought forward and focused afterwards.
        Try
            Me.UpdateZOrder()
            Me.Refresh()
            Me.Focus()
        Catch erro As Exception
        End Try

    End Sub

#Disable Warning IDE1006 ' Naming Styles
    ''' <summary>
    ''' Each tick swaps the hook button image and the message colour between red and green, which
    ''' makes the answer button blink. The Tag pair "Atendido"/"Atende" records which phase is
    ''' showing.
    ''' </summary>
    Private Sub tmrBeep_Tick(sender As Object, e As EventArgs) Handles tmrBeep.Tick
#Enable Warning IDE1006 ' Naming Styles
        ' Static keeps the flag between ticks. It records whether an audio file was started, so
        ' the beep mode can stop it later.
        Static tocando As Boolean
        If toolGancho.Tag = "Atendido" Then
            toolGancho.Image = ImageList2.Images("atender_normal")
            toolGancho.Tag = "Atende"
            lblMensagem.BackColor = Color.Red
        Else
            toolGancho.Image = ImageList2.Images("atender_press")
            toolGancho.Tag = "Atendido"
            lblMensagem.BackColor = Color.FromArgb(0, 192, 0)
        End If

        ' Sound is made only when the sound switch is on and the tick counter is at 0. Since the
        ' counter cycles 0 to 7, that is one tick in every eight.
        If btnsinalizacao.Tag = "sound" And Val(tmrBeep.Tag) = 0 Then
            ' Audio 0 uses two system beeps; any other value plays the configured file.
            If Parametros.Audio = 0 Then
                Beep()
                Beep()
                If tocando Then
                    My.Computer.Audio.Stop()
                    tocando = False
                End If
            Else
                My.Computer.Audio.Play(Parametros.ArquivoAudio)
                tocando = True
            End If
        End If
        ' The tick counter lives in the timer's Tag as text. When it reaches "8" it resets to "0".
        tmrBeep.Tag = CStr(Val(tmrBeep.Tag) + 1)
        If tmrBeep.Tag = "8" Then
            tmrBeep.Tag = "0"
        End If

    End Sub

#Disable Warning IDE1006 ' Naming Styles
    ''' <summary>
    ''' Stops the blinking timer and any audio file that is playing. The button image and colours
    ''' stay in whichever phase was last shown.
    ''' </summary>
    Private Sub FinalizaBeep()
#Enable Warning IDE1006 ' Naming Styles
        tmrBeep.Enabled = False
        My.Computer.Audio.Stop()

    End Sub

#Disable Warning IDE1006 ' Naming Styles
    ''' <summary>
    ''' Gives the same one-in-eight sound cadence as tmrBeep for the waiting-queue alert, but
    ''' without blinking. It keeps its own static flag and counter.
    ''' </summary>
    Private Sub tmrEspera_Tick(sender As Object, e As EventArgs) Handles tmrEspera.Tick
#Enable Warning IDE1006 ' Naming Styles
        Static tocando2 As Boolean
        If btnsinalizacao.Tag = "sound" And Val(tmrEspera.Tag) = 0 Then
            If Parametros.Audio = 0 Then
                Beep()
                Beep()
                If tocando2 Then
                    My.Computer.Audio.Stop()
                    tocando2 = False
                End If
            Else
                My.Computer.Audio.Play(Parametros.ArquivoAudio)
                tocando2 = True
            End If
        End If
        tmrEspera.Tag = CStr(Val(tmrEspera.Tag) + 1)
        If tmrEspera.Tag = "8" Then
            tmrEspera.Tag = "0"
        End If
    End Sub

#Disable Warning IDE1006 ' Naming Styles
    ''' <summary>
    ''' Ends the program only after the user confirms; Cancel, the default button, does nothing.
    ''' </summary>
    Private Sub btnsair_Click(sender As Object, e As EventArgs) Handles btnsair.Click
#Enable Warning IDE1006 ' Naming Styles
        If MsgBox(AGENTE_MSG_SAIDA_SISTEMA, MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2 + MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then

            Dim TempLogoff As String

            ' The timers are stopped first so that they cannot run while the teardown below is in
            ' progress.
            Hora_data.Enabled = False
            TimerRelogio.Enabled = False
            tmrEspera.Enabled = False
            ' The logout request is sent only when a web module address is set. Any "//att" in the
            ' built address is collapsed to "/att".
            If Parametros.ModuloWEB.ToString() <> "" Then
                TempLogoff = Replace(Parametros.ModuloWEB.ToString() & "/logout.php?KEY=YOUR_API_KEY" & GetParUrl(Parametros) & "&PD=visible&FN=", "//att", "/att")
                frmWebForm.WebBrowser.Navigate(TempLogoff)
                Me.Hide()
                ' This keeps the process alive for 2 seconds after the logout page is requested.
                ' Messages are pumped during the wait so the browser can process the request.
                For intEspera As Integer = 1 To 40
                    Application.DoEvents()
                    System.Threading.Thread.Sleep(50)
                Next
            End If
            ' The agent is marked as disconnected and its Apelido is replaced with "FIM". A hook
            ' packet is then sent to the extension.
            varCliente.AgenteDesligou = True
            varCliente.Apelido = "FIM"
            EnviaPacoteDiscaPeloRamal(Chr(253), 0, "")
            txtAssinante.Text = ""
            Try
                ' The window position is saved to the settings before the form closes.
                Parametros.WindowTOP = Me.Top
                Parametros.WindowLEFT = Me.Left
            Catch erro As Exception
            End Try
            ' Each cleanup step has its own Try, so a failure in one does not stop the later ones.
            Try
                NotifyIcon1.Dispose()
            Catch erro As Exception
            End Try
            Try
                If Not IsNothing(SocketIntegracao) Then
                    SocketIntegracao.Dispose()
                End If
            Catch erro As Exception
            End Try
            Try
                If Not IsNothing(varCliente.Sock) Then
                    If varCliente.Sock.Connected Then
                        varCliente.Sock.Disconnect(True)
                    End If
                End If
            Catch erro As Exception
            End Try
            Try
                ' The helper process is stopped twice: first with taskkill, then by killing any
                ' remaining processes found by name.
                Shell("taskkill /F /IM ""Cliente LanmeZo.exe""", AppWinStyle.Hide)
                For Each P As Process In Process.GetProcessesByName("Cliente LanmeZo")
                    P.Kill()
                Next
            Catch erro As Exception

            End Try
            Try
                ' End terminates the whole process, so nothing after it runs.
                Me.Close()
                Me.Dispose()
                End
            Catch erro As Exception

            End Try
        End If
    End Sub

#Disable Warning IDE1006 ' Naming Styles
    ''' <summary>
    ''' Three cases. During the login pause it requests an occasional pause and handles the reply
    ''' only when the call returns 1. If the productive pause is active, it ends that pause.
    ''' Otherwise it requests a pause and asks the user for the reason in a dialog.
    ''' </summary>
    Private Sub toolPausaProdutiva_Click(sender As Object, e As EventArgs) Handles toolPausaProdutiva.Click
#Enable Warning IDE1006 ' Naming Styles
        Dim colPacote As Collection = Nothing
        Try
            If lblEstadoAgente.Text = AGENTE_PAUSA_LOGIN Then
                ' The button is disabled before the request in the login-pause case.
                toolPausaProdutiva.Enabled = False
                If EnviaPacotePausaEventual(False, False, colPacote) = 1 Then
                    RecebePacotePausaEventual(colPacote)
                Else
                    txtAssinante.Text = ""
                End If
                TempoPowerDialing = Now
            Else
                If lblEstadoAgente.Text = varCliente.DescricaoPausaProdutiva Then
                    EnviaPacotePausaProdutiva(False, 0)
                    varCliente.DescricaoPausaProdutiva = ""
                    toolPausaProdutiva.Checked = False
                    txtAssinante.Text = ""
                Else
                    ' The return value is not checked here. The label shows whatever description
                    ' was set while frmMotivoPausa was open.
                    EnviaPacotePausaEventual(True, True, colPacote)
                    MostraDialogo(frmMotivoPausa)
                    lblEstadoAgente.Text = varCliente.DescricaoPausaProdutiva
                End If
            End If
            ' In power-dialing mode the web information is refreshed after any of the three cases.
            ' Errors anywhere in this handler are ignored.
            If Parametros.PowerDialing Then
                WEB_VerInformacao(True, True, "")
            End If
        Catch erro As Exception
        End Try
    End Sub

#Disable Warning IDE1006 ' Naming Styles
    ''' <summary>
    ''' Toggles the sound switch that the two alert timers read through Tag. Turning sound off also
    ''' stops any audio file that is playing.
    ''' </summary>
    Private Sub btnsinalizacao_Click(sender As Object, e As EventArgs) Handles btnsinalizacao.Click
#Enable Warning IDE1006 ' Naming Styles
        If txtAssinante.Enabled Then
            txtAssinante.Focus()
        End If
        If btnsinalizacao.Tag = "sound_off" Then
            btnsinalizacao.Image = ImageList2.Images("comsom_normal")
            btnsinalizacao.Tag = "sound"

        Else
            btnsinalizacao.Image = ImageList2.Images("semsom_normal")
            btnsinalizacao.Tag = "sound_off"
            My.Computer.Audio.Stop()
        End If
    End Sub

#Disable Warning IDE1006 ' Naming Styles
    ''' <summary>
    ''' Tag "Alterar" is set before the password dialog opens, so the dialog opens with that Tag in
    ''' place.
    ''' </summary>
    Private Sub btnsenha_Click(sender As Object, e As EventArgs) Handles btnsenha.Click
#Enable Warning IDE1006 ' Naming Styles
        If txtAssinante.Enabled Then
            txtAssinante.Focus()
        End If
        frmAlteraSenha.Tag = "Alterar"
        MostraDialogo(frmAlteraSenha)
    End Sub

#Disable Warning IDE1006 ' Naming Styles
    ''' <summary>
    ''' After the settings dialog closes, a new clsParametros is created. The lines that follow
    ''' apply its values: always-on-top, the check for lost calls and the capture button.
    ''' </summary>
    Private Sub btnconfiguracao_Click(sender As Object, e As EventArgs) Handles btnconfiguracao.Click
#Enable Warning IDE1006 ' Naming Styles
        If txtAssinante.Enabled Then
            txtAssinante.Focus()
        End If
        frmParametros.Tela = "principal"
        lblPerdas.Visible = False
        MostraDialogo(frmParametros)

        Parametros = New clsParametros
        If Parametros.SempreVisivel Then
            Me.TopMost = True
        Else
            Me.TopMost = False
        End If
        If Parametros.RetornoLigacaoAbandonada Then
            WEB_VerificarPerdas(False)
        End If
        ' The capture button is disabled when CapturaChamada is on, and enabled otherwise.
        If Parametros.CapturaChamada Then
            Toolcaptura.Enabled = False
        Else
            Toolcaptura.Enabled = True
        End If
    End Sub

#Disable Warning IDE1006 ' Naming Styles
    ''' <summary>
    ''' Numbers longer than 7 characters are kept in the text box's Tag before the hook packet is
    ''' sent.
    ''' </summary>
    Private Sub toolGancho_Click(sender As Object, e As EventArgs) Handles toolGancho.Click
#Enable Warning IDE1006 ' Naming Styles
        If Len(txtAssinante.Text) > 7 Then
            txtAssinante.Tag = txtAssinante.Text
        End If
        EnviaPacoteDiscaPeloRamal(Chr(254), 0, "")
    End Sub

#Disable Warning IDE1006 ' Naming Styles
    Private Sub Tooldesligar_Click(sender As Object, e As EventArgs) Handles Tooldesligar.Click
#Enable Warning IDE1006 ' Naming Styles
        Desligar()
    End Sub

    ''' <summary>
    ''' Shows the waiting-queue counts from a server packet, read with 1-based Collection indices.
    ''' Item 3 is the number of calls waiting, item 4 the waiting time in seconds, and item 6 the
    ''' return count when the packet has more than 5 items. Nothing happens until the agent is
    ''' authenticated.
    ''' </summary>
    Public Sub RecebePacoteFilaDeEspera(ByVal colPacote As Collection)

        If Not varCliente.Autenticado Then
            ' Se não tiver logado não pode fazer nada
            Exit Sub
        End If

        ' Right("00" & n, 2) pads to two digits, so 3 gives "03". It also keeps only the last two
        ' digits, so 123 shows as "23".
        lblLigEspera.Text = "Espera " & Microsoft.VisualBasic.Right("00" & colPacote.Item(3).ToString(), 2)
        If colPacote.Count > 5 Then
            lblRetorno.Text = "Retorno " & Microsoft.VisualBasic.Right("00" & colPacote.Item(6).ToString(), 2)
        End If
        If colPacote.Item(3) > 0 Then
            longTempoEspera = colPacote.Item(4)
            ' Mid(..., 4) drops the "hh:" part. For example, 125 seconds gives "00:02:05", which
            ' is shown as "02:05".
            lblTempoEspera.Text = "Tempo " & Mid(Chhmmss(longTempoEspera), 4)
            ' The waiting alert sound starts only when alerts are on and the extension is free.
            ' The counter is reset so that the first tick sounds.
            If Parametros.AlertaFilaEspera And varCliente.EstadoRamal = enumEstado.ictiLIN_LIVR Then
                tmrEspera.Tag = "0"
                tmrEspera.Enabled = True
                If Parametros.PrimeiroPlano And Not Parametros.SempreVisivel Then
                    ' Setting TopMost on and then off raises the window without leaving it pinned
                    ' above other windows.
                    Me.TopMost = True
                    Me.TopMost = False
                    ' Traz o cliente para a frente
                    AtivaCliente()
                End If
            End If
        Else
            ' An empty queue clears the timer and the waiting time only when the label shows
            ' "Espera 00". A larger queue count that is still non-positive leaves them as they
            ' are.
            If lblLigEspera.Text = "Espera 00" Then
                lblTempoEspera.Text = "Tempo 00:00"
                longTempoEspera = 0
                tmrEspera.Enabled = False
            End If
        End If


    End Sub

End Class
