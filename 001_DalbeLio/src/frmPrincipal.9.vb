' Partial form class for the telephony agent window. It routes incoming chat packets to the chat
' window, and it uses supervisor control characters to switch the productive-pause permission.
' Toolbar buttons drive dial packets for transfer, conference, hold (retention), capture,
' supervisor alert and manual recording. It also provides helpers that poll for replies, resize
' the layout, send text over the integration socket, hash and Base64-encode strings, and open web
' pages whose URLs carry the agent state built by GetParUrl. State is shared through varCliente,
' Parametros, colRetorno and PermissaoTransferencia. Several actions on a blank Panasonic setting
' send Chr(252) first and wait one second before the real digits.
Imports NAudio
Imports NAudio.Wave


Partial Public Class frmPrincipal
    Inherits System.Windows.Forms.Form

#Region " Disposição dos Objetos do Form (Properties / Atributos / Procedimentos de Evento)"

#End Region

#Region " Troca de Mensagem Chat "
    ''' <summary>
    ''' Element 3 of the packet is the sender and element 4 is the text. When the sender matches
    ''' SupervisorGrupo (case-insensitive), a first character of code 6 sets LiberaPausaProdutiva to
    ''' 0, code 21 sets it to 1, and any other text is shown in the chat. Text from any other sender
    ''' always goes to the chat. Asc raises on an empty string, so a supervisor packet needs
    ''' non-empty text.
    ''' </summary>
    Public Sub RecebePacoteChat(ByVal colPacote As Collection)
        If UCase(colPacote(3)) = UCase(varCliente.SupervisorGrupo) Then
            If Asc(Mid(colPacote(4), 1, 1)) = 6 Then

                varCliente.LiberaPausaProdutiva = 0
            ElseIf Asc(Mid(colPacote(4), 1, 1)) = 21 Then
                varCliente.LiberaPausaProdutiva = 1
            Else


                Dim bolAmbiente As Boolean
                bolAmbiente = False

                ' The lookup is by form name, so Name is set on the default frmChat instance
                ' before Show. That lets later packets find the open window instead of showing it
                ' again.
                If IsNothing(Application.OpenForms("frmChat")) Then
                    frmChat.Name = "frmChat"
                    frmChat.Show()
                End If
                frmChat.ReceberMensagem(colPacote(3), colPacote(4))

            End If

        Else
            Dim bolAmbiente As Boolean
            bolAmbiente = False

            If IsNothing(Application.OpenForms("frmChat")) Then
                frmChat.Name = "frmChat"
                frmChat.Show()
            End If
            frmChat.ReceberMensagem(colPacote(3), colPacote(4))
        End If


    End Sub
#End Region

#Region " Web: Ver Chamadas "

    ''' <summary>
    ''' Handles toolAtendimentos. A blank subscriber box opens the call report. Otherwise Externa is
    ''' marked 1 and the hook packet is sent with 1.
    ''' </summary>
    Private Sub toolDiscar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolAtendimentos.Click
        If txtAssinante.Text.Trim = "" Then
            WEB_VerChamadas()
        Else
            varCliente.Externa = 1
            EnviaPacoteGanchoRamal(1)
        End If
        If txtAssinante.Enabled Then txtAssinante.Focus()
    End Sub
    ''' <summary>
    ''' Builds the page address from ModuloWEB, the page name and the agent parameters. A blank
    ''' ModuloWEB does nothing, and any exception is discarded.
    ''' </summary>
    Private Sub WEB_VerChamadas()
        Dim frmWebForm As New frmWebForm

        Try
            If Parametros.ModuloWEB <> "" Then
                'Supervisor
                With frmWebForm
                    .Text = UCase("Relatório de Atendimento & Chamadas")
                    .ControlBox = True
                    .Width = 1100
                    .Height = 600
                    Dim MM_ServidorWEB As String = Parametros.ModuloWEB.ToString
                    ' Inside the With block, GetParUrl is called on the frmWebForm instance, not
                    ' on this class's own GetParUrl.
                    Dim MM_PaginaWEB As String = "att_phoenix.php?KEY=YOUR_ACCESS_KEY" & .GetParUrl(Parametros)

                    .WebBrowser.Navigate(Replace(MM_ServidorWEB & "/" & MM_PaginaWEB, "//att", "/att"))
                    .Show()
                End With
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Has no Handles clause. It works like the call button but marks Externa as 0, and it opens
    ''' the extension picker when the subscriber box is blank.
    ''' </summary>
    Private Sub toolAgenda_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If txtAssinante.Text.Trim <> "" Then
            varCliente.Externa = 0
            EnviaPacoteGanchoRamal(1)
        Else
            MostraDialogo(frmSelecionarRamal)
        End If

    End Sub

#End Region


#Region " Transferência "
    ''' <summary>
    ''' bolOcupado is untyped and goes through CBool. A true value dials the external line, and a
    ''' false value dials the subscriber number. Every Exit Function leaves the Integer result at 0,
    ''' so the result is 0 on a blank subscriber or a -1 dial result and 1 only after the final dial
    ''' succeeds.
    ''' </summary>
    Public Function EnviaPacoteTransferir(ByVal bolOcupado) As Integer

        If CBool(bolOcupado) Then
            If varCliente.Panasonic = "" Then
                If EnviaPacoteDiscaPeloRamal(Chr(252), 0, "") = -1 Then Exit Function
                ' Pauses one second between the Chr(252) packet and the number packet.
                Threading.Thread.Sleep(1000)
            End If
            If EnviaPacoteDiscaPeloRamal(Parametros.LinhaExterna, 0, "") = -1 Then Exit Function
        Else
            If txtAssinante.Text.Trim = "" Then Exit Function
            If varCliente.Panasonic = "" Then
                If EnviaPacoteDiscaPeloRamal(Chr(252), 0, "") = -1 Then Exit Function
                Threading.Thread.Sleep(1000)
            End If
            If EnviaPacoteDiscaPeloRamal(Me.txtAssinante.Text, 0, "") = -1 Then Exit Function
        End If
        EnviaPacoteTransferir = 1
    End Function

    ''' <summary>
    ''' Sends request type 20 and then blocks until PermissaoTransferencia leaves -1. The counter
    ''' starts at -1 and exceeds 5 on the seventh pass, so the wait gives up with 0 after about 7 ×
    ''' 600 ms = 4.2 s.
    ''' </summary>
    Public Function EnviaPacotePermissaoTransferencia(ByVal strRamal As String) As Integer
        Dim NumTentativas As Integer = -1
        Dim lngNSU As Long = NSU()
        PermissaoTransferencia = -1

        ' Frame layout: Chr(3), the fields separated by ";" (type, NSU, extension), then Chr(7).
        EnviaPacote("" & Chr(3) & "20;" & lngNSU & ";" & strRamal & ";" & Chr(7))

        While PermissaoTransferencia = -1
            ' DoEvents lets the receive handlers run and set PermissaoTransferencia while this
            ' loop waits.
            Application.DoEvents()
            Threading.Thread.Sleep(600)

            NumTentativas = NumTentativas + 1
            If NumTentativas > 5 Then Return 0
        End While

        Return PermissaoTransferencia
    End Function

    ''' <summary>
    ''' Handles toolAgendaInterna. The wait cursor covers the call that loads the extension list.
    ''' </summary>
    Private Sub toolTransferencia_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolAgendaInterna.Click
        Me.Cursor = Cursors.WaitCursor
        WEB_VerListaRamais()
        Me.Cursor = Cursors.Arrow
    End Sub

#End Region


#Region " Ferramentas "

#Region " Conferencia "
    ''' <summary>
    ''' The toggle state is kept in Tag. Only the exact value "Conferencia" sends the "7" suffix.
    ''' Any other Tag, including an unset one, sends the "0" suffix and resets Tag to "Conferencia".
    ''' </summary>
    Private Sub toolConferencia_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolConferencia.Click
        If toolConferencia.Tag = "Conferencia" Then
            Call EnviaPacoteDiscaPeloRamal(Chr(252) & "7", 0, "")
            toolConferencia.Tag = "Conferencia01.ico"
            toolConferencia.Checked = True
        Else
            Call EnviaPacoteDiscaPeloRamal(Chr(252) & "0", 0, "")
            toolConferencia.Tag = "Conferencia"
            toolConferencia.Checked = False
        End If
    End Sub
#End Region

#Region " Retencao "
    ''' <summary>
    ''' Turning hold on while not in productive pause first requests a pause, because completing the
    ''' hold enters the pause. If that request fails, the button stays unchecked and no hold packet
    ''' is sent. Turning hold off releases the pause only when state 1 shows this hold opened it.
    ''' </summary>
    Private Sub toolRetencao_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolRetencao.Click

        If Not toolRetencao.Checked Then

            toolRetencao.Image = ImageList2.Images.Item("espera_press")

            'aciona retencao
            If Not varCliente.PausaProdutiva Then
                ' State 1 means the hold started the pause, and state 3 means the agent was
                ' already paused. The release branch reads this value back.
                varCliente.EstadoPausaRetencao = 1

                'marca pausa produtiva pois ao concretizar retencao vai automatico entrar em pause produtiva
                If EnviaPacotePausaProdutiva(True, 0) = 1 Then
                    toolPausaProdutiva.Enabled = True
                Else
                    toolPausaProdutiva.Enabled = False
                    Exit Sub
                End If
            Else
                varCliente.EstadoPausaRetencao = 3
            End If

            booEspera = True
            EnviaPacoteRetencao(True)
            toolRetencao.Checked = True
        Else

            toolRetencao.Image = ImageList2.Images.Item("espera_normal")
            EnviaPacoteRetencao(False)

            toolRetencao.Checked = False
            If varCliente.EstadoPausaRetencao = 1 And toolPausaProdutiva.Enabled Then
                If EnviaPacotePausaProdutiva(False, 0) = 1 Then
                    toolPausaProdutiva.Enabled = True
                Else
                    toolPausaProdutiva.Enabled = False
                End If
            End If
            ' The button is re-enabled only for a subscriber text of at least 3 characters. For
            ' example, "12" leaves it disabled.
            toolRetencao.Enabled = Len(txtAssinante.Text.ToString) >= 3
        End If
    End Sub

    ''' <summary>
    ''' True sends the retention code with flag "R", after the Chr(252) packet and a one-second wait
    ''' on a blank Panasonic setting. False pulls the call back and then sends the capture code with
    ''' flag "C".
    ''' </summary>
    Public Sub EnviaPacoteRetencao(ByVal bolLigar As Boolean)

        If bolLigar Then

            'Precisa tirar do "hold"
            If varCliente.Panasonic = "" Then
                Call EnviaPacoteDiscaPeloRamal(Chr(252), 0, "")
                Application.DoEvents()
                Threading.Thread.Sleep(1000)
            End If

            'Locucao da retencao
            Call EnviaPacoteDiscaPeloRamal(Parametros.Retencao, 0, "R")

        Else
            'Volta com chamada normal
            If varCliente.Panasonic = "" Then

                ' Waits for RamalSaiuDoGancho over at most 7 polls (iIntervalor 0 to 6) of 500 ms
                ' each, about 3.5 s. If the extension is still on hook, the Chr(254) packet is
                ' sent once more with the same wait.
                Call EnviaPacoteDiscaPeloRamal(Chr(254), 0, "")
                Dim iIntervalor As Integer = 0
                While iIntervalor <= 6
                    Application.DoEvents()
                    Threading.Thread.Sleep(500)
                    If varCliente.RamalSaiuDoGancho Then Exit While
                    iIntervalor = iIntervalor + 1
                End While

                'testa se caiu no bip retencao para tentar novamente com * + Ramal
                Threading.Thread.Sleep(100)
                If Not varCliente.RamalSaiuDoGancho Then
                    Call EnviaPacoteDiscaPeloRamal(Chr(254), 0, "")
                    iIntervalor = 0
                    While iIntervalor <= 6
                        Application.DoEvents()
                        Threading.Thread.Sleep(500)
                        If varCliente.RamalSaiuDoGancho Then Exit While
                        iIntervalor = iIntervalor + 1
                    End While
                End If

                ' If both attempts leave the extension on hook, the capture packet is not sent.
                If Not varCliente.RamalSaiuDoGancho Then Exit Sub
            End If

            ' Joins the capture code, the retention code and "9" into one dial string.
            Call EnviaPacoteDiscaPeloRamal(Parametros.Captura & Parametros.Retencao & "9", 0, "C")

        End If


    End Sub
    ''' <summary>
    ''' Loops until colRetorno holds a reply whose element 2 equals the NSU. That reply is removed
    ''' from the 1-based collection and returned. The timeout is measured from varCliente.dtmEnvio,
    ''' not from this call. Once more than 5 s have passed, the function returns Nothing.
    ''' </summary>
    Public Function RetornoPacote(ByVal lngNSU As Long) As Collection
FazerDeNovo:
        ' DoEvents lets the socket handlers append new replies to colRetorno between scans.
        System.Windows.Forms.Application.DoEvents()
        For i As Integer = 1 To colRetorno.Count
            Dim colRecebimento As Collection
            colRecebimento = colRetorno.Item(i)
            If colRecebimento(2) = lngNSU Then
                colRetorno.Remove(i)
                Return colRecebimento
            End If
        Next
        ' DateDiff with "s" counts whole second boundaries, so the limit is crossed at the sixth
        ' boundary after dtmEnvio.
        If DateDiff("s", varCliente.dtmEnvio, Now) > 5 Then
            Exit Function
        End If
        GoTo FazerDeNovo
    End Function


#End Region

#Region " Supervisor Toolapoiosupervisor"
    ''' <summary>
    ''' Switching the alert on checks the button whatever the send returns. Switching it off changes
    ''' the button and shows the message only when EnviaPacoteAlertaSupervisor(False) is true.
    ''' </summary>
    Private Sub Toolapoiosupervisor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Toolapoiosupervisor.Click
        If Not Toolapoiosupervisor.Checked Then
            EnviaPacoteAlertaSupervisor(True)
            Toolapoiosupervisor.Checked = True
            Toolapoiosupervisor.Image = ImageList2.Images.Item("supervisor_acionado")

            MsgBox(AGENTE_MSG_INTERVECAO_SUPERVISOR, MsgBoxStyle.Information)
        Else
            If EnviaPacoteAlertaSupervisor(False) Then
                Toolapoiosupervisor.Checked = False
                Toolapoiosupervisor.Image = ImageList2.Images.Item("supervisor_normal")

                MsgBox(AGENTE_MSG_INTERVENCAO_DESATIVADA, MsgBoxStyle.Information)
            End If
        End If
    End Sub
#End Region

#Region " Captura "
    Private Sub Toolcaptura_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Toolcaptura.Click
        EnviaPacoteCaptura()
    End Sub
#End Region

#Region " Registrar Ligação "
    ''' <summary>
    ''' The clock timer is stopped while the reason dialog is shown and restarted after it.
    ''' Unchecking acts only on a "Gravação Manual" Tag, and answering No leaves the recording
    ''' running and the button checked. Any exception unchecks the button and restarts the timer.
    ''' </summary>
    Private Sub Toolregistrar_ligacao_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Toolregistrar_ligacao.Click
        Try

            If Not Toolregistrar_ligacao.Checked Then
                Toolregistrar_ligacao.Tag = "Gravação Manual"
                Toolregistrar_ligacao.Checked = True
                TimerRelogio.Enabled = False
                MostraDialogo(frmMotivoGravacao)
                TimerRelogio.Enabled = True
            Else
                If Toolregistrar_ligacao.Tag = "Gravação Manual" Then
                    If MsgBox(AGENTE_MSG_CONFFIMGRAVACAO, MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Confirmação") = MsgBoxResult.No Then
                        Exit Sub
                    End If
                    Toolregistrar_ligacao.Tag = ""
                    FinalizarGravacaoProcesso(False)
                End If
            End If
        Catch ex As Exception
            Toolregistrar_ligacao.Checked = False
            TimerRelogio.Enabled = True
        End Try
    End Sub
#End Region

#End Region

#Region " Tela Principal "
    ''' <summary>
    ''' Toggles between a collapsed and an expanded layout for each TelaUsuario mode. Mode 0
    ''' collapses to the status group plus 27 when taller than 200, and otherwise expands to the sum
    ''' of the six group heights plus 30. Mode 1 switches between 120 and 431 using 291 as the
    ''' threshold. Mode 2 switches on width and moves the status group and hides or shows the
    ''' message and phone groups.
    ''' </summary>
    Private Sub lblEstadoAgente_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblEstadoAgente.Click
        Try

            Select Case Parametros.TelaUsuario
                Case 0      'Completa
                    If Me.Height > 200 Then
                        Me.Height = grestadoramal.Height + 27
                    Else
                        Me.Height = grestadoramal.Height + grteclado.Height + gropcoes.Height + grferramenta.Height + grmsg.Height + grtelefone.Height + 30
                    End If

                Case 1      'Reduzida
                    If Me.Height > 291 Then
                        Me.Height = 120
                    Else
                        Me.Height = 431
                    End If

                Case 2
                    If Me.Width > 300 Then
                        Me.Size = New System.Drawing.Size(206, 120)
                        grestadoramal.Location = New Point(3, 1)
                        grmsg.Visible = False
                        grtelefone.Visible = False
                    Else
                        Me.Size = New System.Drawing.Size(409, 260)
                        grestadoramal.Location = New Point(205, 1)
                        grmsg.Visible = True
                        grtelefone.Visible = True
                    End If
            End Select

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Switching back to extension time turns the labels red when a service is shown, a maximum is
    ''' set, the message contains "OCUPADO" and TempoRamal exceeds the maximum. For example,
    ''' "00:05:30" gives 330 s, which exceeds a limit of 300.
    ''' </summary>
    Private Sub lblTempo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblTempo.Click
        If lblTempo.Text = "Tempo Ramal:" Then
            lblTempo.Text = "Tempo Pausa:"
            lblTempoEstado.Text = varCliente.TempoPausa
            lblTempo.ForeColor = Color.Gray
            lblTempoEstado.ForeColor = Color.Gray
        Else
            lblTempo.Text = "Tempo Ramal:"
            lblTempoEstado.Text = varCliente.TempoRamal
            lblTempo.ForeColor = Color.Gray
            lblTempoEstado.ForeColor = Color.Gray

            'verifica o intervalo maximo de recepção de cada ligação
            If lblServico.Text <> "" Then
                If intTempoMaximoReceptivo > 0 Then
                    If InStr(lblMensagem.Text, "OCUPADO") > 0 Then
                        ' Both strings fall on today's date, so the difference is TempoRamal in
                        ' seconds. This requires TempoRamal to parse as a time of day.
                        If DateDiff("s", Date.Now.ToString("dd/MM/yyyy 00:00:00"), Date.Now.ToString("dd/MM/yyyy " & varCliente.TempoRamal)) > intTempoMaximoReceptivo Then
                            lblTempo.Text = "Tempo Ramal:"
                            lblTempoEstado.Text = varCliente.TempoRamal
                            lblTempo.ForeColor = Color.Red
                            lblTempoEstado.ForeColor = Color.Red
                        End If
                    End If
                End If
            End If

        End If
    End Sub
    Private Sub lbldata_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lbldata.Click
        ' DateString gives the month-first date. It shows until the first tick replaces it with
        ' the day-first date and time.
        lbldata.Text = DateString
        Hora_data.Enabled = True
    End Sub
    Private Sub Hora_data_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Hora_data.Tick
        ' Ticks while the form is hidden leave the label unchanged.
        If Me.Visible Then
            ' "HH" is the 24-hour clock, so 14:05 shows as 14:05.
            lbldata.Text = Date.Now.ToString("dd/MM/yyyy HH:mm:ss")
        End If
    End Sub

#End Region

#Region " Socket Integração "
    ''' <summary>
    ''' Blank text, a missing socket or a closed socket are skipped without error. The text is sent
    ''' in the system ANSI code page, and send failures are discarded.
    ''' </summary>
    Private Sub EnviaIntegracao(ByVal texto As String)
        Try
            If texto.Trim = "" Then Exit Sub
            If IsNothing(SocketIntegracao) Then Exit Sub
            If Not SocketIntegracao.Connected Then Exit Sub
            SocketIntegracao.Send(System.Text.Encoding.Default.GetBytes(texto))

        Catch ex As Exception

        End Try
    End Sub
#End Region

#Region " Métodos de Criptografia  "

#Region " Encrypt / Decrypt "
    ''' <summary>
    ''' Returns the Base64 form of the SHA-1 hash of the UTF-16 bytes. The 20-byte hash always gives
    ''' 28 characters, and the value cannot be turned back into the input.
    ''' </summary>
    Private Function Encripta(ByVal TextoEncriptar)
        Dim Enc = System.Text.Encoding.Unicode
        Dim Barray As Byte() = Enc.GetBytes(TextoEncriptar)
        Dim sha1 As New System.Security.Cryptography.SHA1Managed
        Barray = sha1.ComputeHash(Barray)

        Encripta = Convert.ToBase64String(Barray)

        Return Encripta
    End Function

    ''' <summary>
    ''' The returned value is the Base64 form of the UTF-16 bytes of Data, so it can be decoded
    ''' back.
    ''' </summary>
    Private Function Encrypt(ByVal Data)
        Dim byteData As Byte()

        Dim strHash As Object = Convert.ToBase64String((New System.Security.Cryptography.SHA1Managed).ComputeHash(System.Text.Encoding.ASCII.GetBytes(Data)))

        byteData = System.Text.Encoding.Unicode.GetBytes(Data)
        Encrypt = Convert.ToBase64String(byteData)
        Return Encrypt
    End Function

    ''' <summary>
    ''' Decodes Base64 and reads the bytes as ASCII, so any byte above 127 becomes "?".
    ''' </summary>
    Private Function Decrypt(ByVal Data)
        Dim decryValue As Byte()
        decryValue = Convert.FromBase64String(Data)
        Decrypt = System.Text.Encoding.ASCII.GetString(decryValue)

        Return Decrypt
    End Function

#End Region

#End Region

#Region " Botões de Ferramentas "
    ''' <summary>
    ''' Handles btnajuda. Opens the PDF next to the executable through the shell's file association,
    ''' and a failure shows the path and the error.
    ''' </summary>
    Private Sub btnpesquisa_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnajuda.Click

        Dim strCaminho As String = Application.StartupPath & "\clientelanmezo.pdf"

        Try
            Process.Start(strCaminho)

        Catch ex As Exception

            MsgBox("Falha ao abrir documento: " & strCaminho & vbNewLine & ex.Message, MsgBoxStyle.Critical)

        End Try

    End Sub

    Private Sub btninformacao_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnInformacao.Click
        Me.Cursor = Cursors.WaitCursor
        ' The first argument is the inverse of booCampanha.
        WEB_VerInformacao(Not booCampanha, False, "")
        If txtAssinante.Enabled Then txtAssinante.Focus()
        Me.Cursor = Cursors.Arrow
    End Sub
    Private Sub btnabandonadas_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnabandonadas.Click
        WEB_MostrarPerdas()
        If txtAssinante.Enabled Then txtAssinante.Focus()
    End Sub
    Private Sub btnagenda_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnagenda.Click
        WEB_MostrarAgenda()
    End Sub
    ''' <summary>
    ''' Handles btnchat. Shows the default frmChat instance without setting its Name.
    ''' </summary>
    Private Sub btnagendainterna_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnchat.Click
        If txtAssinante.Enabled Then txtAssinante.Focus()
        frmChat.Show()
    End Sub
    ''' <summary>
    ''' Handles btnkanban. Builds the kanban address with this class's GetParUrl, whose leading
    ''' "&amp;" follows the "?" directly. It opens a separate Internet Explorer window via COM
    ''' automation at the top-left corner, 1100 by 600, with no toolbar or address bar.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnkanban.Click
        Try
            Dim MM_ServidorWEB As String 'Server WEB
            Dim MM_PaginaWEB As String   'Pagina WEB

            If Parametros.ModuloWEB <> "" Then
                'Supervisor
                MM_ServidorWEB = Parametros.ModuloWEB.ToString
                MM_PaginaWEB = "kanban/index.php?" + GetParUrl(Parametros)

                ' Collapses a doubled slash only where the text "//att" appears. It does not
                ' change the kanban path.
                MM_ServidorWEB = Replace(MM_ServidorWEB & "/" & MM_PaginaWEB, "//att", "/att")


                Dim browser As New SHDocVw.InternetExplorer

                browser.Left = 0
                browser.Top = 0
                browser.Width = 1100
                browser.Height = 600
                browser.Navigate(MM_ServidorWEB)
                browser.ToolBar = 0  'no
                browser.AddressBar = False
                browser.Resizable = True  'yes
                browser.Visible = True 'yes

            End If
        Catch ex As Exception

        End Try

    End Sub
#End Region

    'Geticiona e retorna os parâmetros que são enviados por URL para os sistemas WEB
    Private Function GetParUrl(ByVal Parametros As clsParametros) As String

        ' Every pair starts with "&", so callers append this after a query that already has a key
        ' or "?". AP, ER and PH are URL-encoded, PA is "PAUSA" or empty, and VC holds the
        ' first 8 characters of the version.
        GetParUrl = "&CG=" & varCliente.CodGrupo & "&CA=" & varCliente.CodAgente & "&AP=" & Uri.EscapeDataString(varCliente.Apelido & "") & "&PP=" & Parametros.PortaIntegracao & "&RA=" & Parametros.Ramal & "&LE=" & Parametros.LinhaExterna & "&OP=" & varCliente.OperadoraPadrao & "&PS=" & Parametros.PortaPhoenixServer & "&IP=" & varCliente.IPCliente & "&PA=" & _
                    IIf(varCliente.PausaProdutiva, "PAUSA", "") & "&ER=" & Uri.EscapeDataString(lblMensagem.Text & "") & "&VC=" & Mid(Application.ProductVersion, 1, 8) & "&PH=" & Uri.EscapeDataString(Application.StartupPath & "")

    End Function

End Class
