' Web-module panels, a lost-call indicator and call audio recording for the main form. The web
' helpers build URLs on Parametros.ModuloWEB and load them into the embedded browsers of other
' forms. booSupervisorOK, exposed as WEB_OK, must be set before the lost-call poll does anything.
' Recording runs in order: GravacaoIniciar starts capture once per call code, either through
' clsMixer or through NAudio into output.wav in the startup folder. GravacaoFinalizar sends the
' recording packet, finishes the capture and resets the recording fields of varCliente.
' VerificaPastaGravacao makes the monthly folders and falls back to the startup folder when the
' network path fails.
Imports System.IO
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Partial Public Class frmPrincipal
    Inherits System.Windows.Forms.Form

    Delegate Sub SetText(ByVal Texto As String, ByVal Externo As Integer)
    Delegate Sub delegateIntegracao(ByVal colPacote As Collection)
    Delegate Sub delegateTrata(ByVal colPacote As Collection)

#If False Then ' CreateRoundRectRgn e a declaracao de frmPrincipal.vb
    <DllImport("Gdi32.dll", EntryPoint:="CreateRoundRectRgn")>
    Private Shared Function CreateRoundRectRgn(ByVal iLeft As Integer, ByVal iTop As Integer, ByVal iRight As Integer, ByVal iBottom As Integer, ByVal iWidth As Integer, ByVal iHeight As Integer) As IntPtr
    End Function
#End If

    ''' <summary>
    ''' Returns "" when the form is hidden or the supervisor flag is off. It returns the current
    ''' time after a check, and the time five minutes ago when no check ran or an error was caught.
    ''' A forced call skips the interval test.
    ''' </summary>
    Public Function WEB_VerificarPerdas(Optional ByVal booForce As Boolean = False) As String

        If Not Me.Visible Then Return ""

        Try
            If Not booSupervisorOK Then
                Return ""
            End If

            ' Checks at most once every 300 seconds. Example: last check at 10:00:00 and now
            ' 10:05:01 gives 301, so it refreshes; at 10:04:59 it returns the five-minutes-ago
            ' value instead.
            If DateDiff("s", TempoPerdas, Now, vbSunday, FirstWeekOfYear.Jan1) > 300 Or booForce Then
                If Not Parametros.ModuloWEB.ToString = "" Then
                    lblPerdas.Text = ""
                    TempoPerdas = Now
                    Dim strResponse As String = WEB_GetValue("att_phoenix.php?cmd=perdas", "perdas", "")
                    lblPerdas.Text = strResponse
                    ' The count text from the server drives visibility. Val("3") is 3, so the
                    ' badge shows; an empty or non-numeric reply gives 0 and hides it.
                    lblPerdas.Visible = Val(strResponse) > 0
                    If lblPerdas.Visible Then btnabandonadas.Image = ImageList2.Images.Item("perdas_alerta") Else btnabandonadas.Image = ImageList2.Images.Item("perdas_normal")
                    If Parametros.AtivarLOG Then LogStep("Total Perdas: " & lblPerdas.Text, colRetorno)

                    If Val(lblPerdas.Text) > 0 Then
                        Me.ToolTip1.SetToolTip(Me.btnabandonadas, "[" & CStr(Val(lblPerdas.Text)) & "] " & AGENTE_TIP_Toolabandonadas)
                        ' Clips the badge to a rounded rectangle inset by 2 pixels.
                        ' Region.FromHrgn builds its own region, so the GDI handle is deleted
                        ' right after. The replaced region is disposed only once the new one is
                        ' assigned.
                        Dim hRgn As IntPtr = CreateRoundRectRgn(2, 2, lblPerdas.Width - 2, lblPerdas.Height - 2, 5, 1)
                        Dim rgnAnterior As System.Drawing.Region = Me.lblPerdas.Region
                        Me.lblPerdas.Region = System.Drawing.Region.FromHrgn(hRgn)
                        DeleteObject(hRgn)
                        If rgnAnterior IsNot Nothing Then rgnAnterior.Dispose()
                    Else
                        Me.ToolTip1.SetToolTip(Me.btnabandonadas, AGENTE_TIP_Toolabandonadas)
                    End If
                    Me.lblPerdas.Top = 2
                    Me.lblPerdas.Left = 15
                    Me.lblPerdas.Refresh()
                    Return Now
                Else
                    btnabandonadas.Image = ImageList2.Images.Item("perdas_normal")
                    Return Now
                End If
            End If

        Catch ex As Exception
            If Parametros.AtivarLOG Then LogStep("ERRO => WEB_VerificarPerdas(Exception) => " & ex.Message, colRetorno)
        End Try
        Return DateAdd(DateInterval.Minute, -5, Now)
    End Function
    ''' <summary>
    ''' The condition below opens or refreshes the page when activation is asked for, when the
    ''' window is hidden or minimised, or when the call is automatic. Otherwise it hides a visible
    ''' window. When booAtivar is False on a hidden window, the page still loads, and the block
    ''' after it keeps the window hidden. The function returns booAtivar even if an exception was
    ''' logged.
    ''' </summary>
    Public Function WEB_VerInformacao(Optional ByVal booAtivar As Boolean = True, Optional ByVal booAutomatico As Boolean = False, Optional ByVal strCmd As String = "") As Object
        Static strRAMAL_DISCADO As String
        Try
            Dim strURLWEB As String
            Dim Formulario As frmModuloWeb = My.Forms.frmModuloWeb
            TempoPowerDialing = Now
            booCampanha = False
            Formulario.Text = Me.ToolTip1.GetToolTip(Me.btnInformacao)
            Formulario.Tela = "powerdialing"
            If booAtivar Or Not Formulario.Visible Or Formulario.WindowState = FormWindowState.Minimized Or booAutomatico Then
                Formulario.WindowState = FormWindowState.Normal
                Formulario.Width = 510
                If Not txtAssinante.Text = "" Then
                    strRAMAL_DISCADO = txtAssinante.Text
                    ' The window is taller while a subscriber number is typed: 675 instead of 550,
                    ' each plus telaCliente.
                    Formulario.Height = 675 + telaCliente
                Else
                    Formulario.Height = 550 + telaCliente
                End If
                If Parametros.Qualificar Then
                    If Not txtAssinante.Text = "" Then
                        Formulario.Left = 0
                        Formulario.Top = 0
                    End If
                End If
                ' A command "x" becomes "&cmd=x" in the query string. An empty command adds
                ' nothing.
                If Not strCmd = "" Then strCmd = "&cmd=" & strCmd
                strURLWEB = Replace(Parametros.ModuloWEB.ToString & "/att_phoenix.php?KEY=YOUR_ATT_KEY" & strCmd & "&PD=visible&FN=" & txtAssinante.Text & GetParUrl(Parametros), "//att", "/att")
                Formulario.WebBrowser.Navigate(strURLWEB)
                ' Only the part before "?" is logged, so the key and the subscriber number stay
                ' out of the log.
                If Parametros.AtivarLOG Then LogStep("WEB_VerInformacao => " & Split(strURLWEB, "?")(0), Nothing)
                If booAtivar Then
                    If Not booAutomatico Then Formulario.Show()
                    Formulario.ShowInTaskbar = True
                    booCampanha = True
                    btnInformacao.Image = ImageList2.Images.Item("discautomatica_press")
                End If
            Else
                If Formulario.Visible Then
                    If Not booAutomatico Then Formulario.Hide()
                    Formulario.ShowInTaskbar = False
                    booCampanha = False
                    btnInformacao.Image = ImageList2.Images.Item("discautomatica_normal")
                End If
            End If
            If Not booAtivar Then
                If Not booAutomatico Then Formulario.Hide()
                Formulario.ShowInTaskbar = False
                booCampanha = False
                btnInformacao.Image = ImageList2.Images.Item("discautomatica_normal")
            End If
            Formulario = Nothing
        Catch ex As Exception
            If Parametros.AtivarLOG Then LogStep("ERRO => WEB_VerInformacao(Exception) => " & ex.Message, colRetorno)
        End Try
        Return booAtivar
    End Function
    Private Sub WEBDesabilitar(ByVal boSupervisorOK As Boolean)
    End Sub
    Public Property WEB_OK() As Boolean
        Get
            Return booSupervisorOK
        End Get
        Set(ByVal value As Boolean)
            booSupervisorOK = value
        End Set
    End Property
    ''' <summary>
    ''' Opens a new frmWebForm on each call with the extension list page. This handler logs failures
    ''' without checking AtivarLOG, and it writes them to colPacotePausa.
    ''' </summary>
    Public Sub WEB_VerListaRamais()
        Try
            Dim ff As New frmWebForm
            If Not Parametros.ModuloWEB = "" Then
                With ff
                    .ControlBox = True
                    .Text = UCase(AGENTE_TIP_Toolagendainterna)
                    .Width = 1100
                    .Height = 600
                    Dim strNomeServidor As String = Parametros.ModuloWEB.ToString
                    Dim strParametro As String = "att_phoenix.php?KEY=YOUR_RAMAIS_KEY" & .GetParUrl(Parametros)
                    .WebBrowser.Navigate(Replace(strNomeServidor & "/" & strParametro, "//att", "/att"))
                    .Show()
                End With
            End If
            ' Focus goes back to the subscriber box so typing can go on after the web window
            ' opens.
            If txtAssinante.Enabled Then txtAssinante.Focus()
        Catch ex As Exception
            strStepLog = "ERRO => WEB_VerListaRamais(Exception) => " & ex.Message
            LogStep(strStepLog, colPacotePausa)
        End Try
    End Sub
    ''' <summary>
    ''' Toggles the agenda window. Hiding it also runs WEB_VerificarAgenda. Showing it loads the
    ''' agenda for the current call code and subscriber number.
    ''' </summary>
    Private Sub WEB_MostrarAgenda()
        If txtAssinante.Enabled Then txtAssinante.Focus()
        If frmWebAgenda.Visible Then
            frmWebAgenda.Hide()
            WEB_VerificarAgenda()
        Else
            Try
                If Not Parametros.ModuloWEB = "" Then
                    With frmWebAgenda
                        .Tela = "agenda"
                        .ControlBox = True
                        .Text = UCase(Me.ToolTip1.GetToolTip(Me.btnagenda))
                        .Top = 0
                        .Left = 0
                        .Width = 1100
                        .Height = 600
                        Dim strNomeServidor As String = Parametros.ModuloWEB.ToString
                        Dim strParametro As String = "agenda/index.php?KEY=YOUR_AGENDA_KEY" & "&ID=" & lblCodAtendimento.Text & "&FN=" & txtAssinante.Text & GetParUrl(Parametros)
                        .WebBrowser.Navigate(Replace(strNomeServidor & "/" & strParametro, "//agenda", "/agenda"))
                        .Show()
                    End With
                End If
            Catch ex As Exception
                If Parametros.AtivarLOG Then LogStep("ERRO => WEB_MostrarAgenda(Exception) => " & ex.Message, colRetorno)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Brings the window whose title matches this form to the front. Any failure, such as no
    ''' matching window, is ignored.
    ''' </summary>
    Public Sub AtivaCliente()
        Try
            AppActivate(Me.Text)
            If txtAssinante.Enabled Then txtAssinante.Focus()
        Catch ex As Exception

        End Try
    End Sub
    Public Property AtivarLOG As Boolean
        Get
            Return booAtivarLOG
        End Get
        Set(ByVal value As Boolean)
            booAtivarLOG = value
        End Set
    End Property

    ''' <summary>
    ''' Runs only for a positive numeric call code while the status message is not the
    ''' free-extension message. The static copy of the last code stops a second start for the same
    ''' call. Example: two calls with "123" start one recording.
    ''' </summary>
    Public Sub GravacaoIniciar()
        Static codAtendimentoAnterior As String
        Try
            If Not (Val(Trim(lblCodAtendimento.Text)) > 0 And Not lblMensagem.Text = AGENTE_MSG_RAMAL_LIVRE) Then Exit Sub

            If Not codAtendimentoAnterior = lblCodAtendimento.Text Then
                codAtendimentoAnterior = lblCodAtendimento.Text

                ' The second guard compares the call codes held in varCliente, so it is skipped
                ' when that record already marks this call as the previous one.
                If Not varCliente.CodigoAtendimento = varCliente.CodigoAtendimentoAnterior Then
                    varCliente.GravacaoOK = False
                    varCliente.GravacaoIniciada = True
                    varCliente.CodMotivoGravacao = 0
                    varCliente.DescMotivoGravacao = "Gravação Automática"
                    varCliente.ObservacaoGravacao = "Gravação Automática"
                    varCliente.HoraInicioGravacao = String.Format("{0:G}", Now())
                    Try

                        ' A leftover output.wav from an earlier capture is dealt with first. On
                        ' the mixer path, a pending recording name is finished through
                        ' FinalizarGravacao; otherwise the file is deleted. Errors here are
                        ' swallowed so a locked file does not block the new recording.
                        If System.IO.File.Exists(System.IO.Path.Combine(Application.StartupPath, "output.wav")) Then
                            If Parametros.AudioPlugInWindows Then
                                If Not varCliente.ArquivoGravacao = "" Then
                                    FinalizarGravacao()
                                Else
                                    Kill(System.IO.Path.Combine(Application.StartupPath, "output.wav"))
                                End If
                            Else
                                Kill(System.IO.Path.Combine(Application.StartupPath, "output.wav"))
                            End If
                        End If
                    Catch ex As Exception
                    End Try
                    If Parametros.AudioPlugInWindows Then
                        Dim objMixer As New clsMixer
                        objMixer.IniciarGravacao(Parametros.AtivarLOG)
                    Else
                        StartRecording()
                    End If
                End If
            End If
        Catch ex As Exception
            ' Clearing the remembered code lets the next call retry the start after a failure.
            codAtendimentoAnterior = ""
            varCliente.GravacaoIniciada = False
            If Parametros.AtivarLOG Then LogStep(Parametros.Ramal & " => GravacaoIniciar [" & Now() & "] => " & ex.Message, colRetorno)
        End Try
    End Sub

    ''' <summary>
    ''' A zero or non-numeric call code makes Val return 0, so nothing is finalised. DoEvents lets
    ''' pending messages run before the packet is sent.
    ''' </summary>
    Public Sub GravacaoFinalizar()

        If Val(lblCodAtendimento.Text) = 0 Then Exit Sub
        Application.DoEvents()
        If Parametros.AudioPlugInWindows Then
            Dim objMixer As New clsMixer
            lngCodigoGravacao = Me.EnviaPacoteGravacaoAudio
            objMixer.Linux = Parametros.Linux
            Call objMixer.FinalizarGravacao(lngCodigoGravacao, varCliente.CodAgente, varCliente.CodGrupo, varCliente.CaminhoGravacaoAudio, intBackupEstacao, Parametros.AtivarLOG)
            ' The recording counts as enabled only if the MP3 exists in the startup folder and is
            ' larger than 5 bytes; see get_FileSize.
            varCliente.GravacaoHabilitada = get_FileSize(Application.StartupPath & "\" & varCliente.ArquivoGravacao & ".mp3")
        Else
            lngCodigoGravacao = Me.EnviaPacoteGravacaoAudio
            FinalizarGravacao()
        End If
        varCliente.DescMotivoGravacao = ""
        varCliente.ObservacaoGravacao = ""
        ' After finishing, the start time is reset to now and the flags are set to finished
        ' (GravacaoOK True, GravacaoIniciada False).
        varCliente.HoraInicioGravacao = String.Format("{0:G}", Now())
        varCliente.GravacaoOK = True
        varCliente.GravacaoIniciada = False
    End Sub

    ''' <summary>
    ''' Holds the "yyyy-MM" text of the month whose folders were last checked.
    ''' </summary>
    Private mesPastaGravacao As String

    ''' <summary>
    ''' CaminhoGravacaoAudio is joined to the month text with no separator, so it must end in a path
    ''' separator. Dir returns "" for a missing folder, and only then is it created.
    ''' </summary>
    Public Function VerificaPastaGravacao(ByVal CaminhoGravacaoAudio As String, Optional ByVal booForceLocal As Boolean = False) As String
        Dim dataAtual As String = DateTime.Now.ToString("yyyy-MM")
        Dim strRetorno As String
        Try
            ' Zero means the folders have not been checked yet; it is set back to 0 when the month
            ' changes, so this block runs once a month. It is set to -1 first, so any MkDir failure
            ' leaves the local fallback in force.
            If mesPastaGravacao <> dataAtual Then
                mesPastaGravacao = dataAtual
                varCliente.intCaminhoRede = 0
            End If
            If varCliente.intCaminhoRede = 0 Then
                Application.DoEvents()
                varCliente.intCaminhoRede = -1
                Dim strDir As String = Dir(Application.StartupPath & "\" & dataAtual, vbDirectory)
                If strDir = "" Then MkDir(Application.StartupPath & "\" & dataAtual)
                strDir = Dir(Application.StartupPath & "\" & dataAtual & "\Ligacoes", vbDirectory)
                If strDir = "" Then MkDir(Application.StartupPath & "\" & dataAtual & "\Ligacoes")
                strDir = Dir(Application.StartupPath & "\" & dataAtual & "\Chat", vbDirectory)
                If strDir = "" Then MkDir(Application.StartupPath & "\" & dataAtual & "\Chat")
                ' The flag is set to 1 after the local folders exist but before the network ones.
                ' A failure on the network side goes to the Catch, which sets -1 and stays local
                ' until the month changes.
                varCliente.intCaminhoRede = 1
                strDir = Dir(CaminhoGravacaoAudio & dataAtual, vbDirectory)
                If strDir = "" Then MkDir(CaminhoGravacaoAudio & dataAtual)
                strDir = Dir(CaminhoGravacaoAudio & dataAtual & "\Ligacoes", vbDirectory)
                If strDir = "" Then MkDir(CaminhoGravacaoAudio & dataAtual & "\Ligacoes")
                strDir = Dir(CaminhoGravacaoAudio & dataAtual & "\Chat", vbDirectory)
                If strDir = "" Then MkDir(CaminhoGravacaoAudio & dataAtual & "\Chat")
            End If
            ' A forced local call returns an absolute path under CaminhoGravacaoPadrao. Otherwise
            ' only the relative "yyyy-MM\" part is returned. The base path is switched to the
            ' startup folder when the network is marked unusable.
            If booForceLocal Then
                strRetorno = varCliente.CaminhoGravacaoPadrao & "\" & dataAtual & "\Ligacoes\"
            Else
                If varCliente.intCaminhoRede = -1 Then varCliente.CaminhoGravacaoAudio = Application.StartupPath & "\"
                strRetorno = dataAtual & "\"
            End If
        Catch ex As Exception
            varCliente.intCaminhoRede = -1
            varCliente.CaminhoGravacaoAudio = Application.StartupPath & "\"
            strRetorno = dataAtual & "\"
        End Try
        Return strRetorno
    End Function

    ''' <summary>
    ''' Despite the name, this returns a Boolean. It is True only when the file exists and is longer
    ''' than 5 bytes, so a missing file or a header-only file gives False.
    ''' </summary>
    Public Function get_FileSize(ByVal TheFile As String) As Boolean
        Dim FileLen As Integer
        If Not System.IO.File.Exists(TheFile) Then Return False

        FileLen = My.Computer.FileSystem.GetFileInfo(TheFile).Length
        If AtivarLOG Then LogStep(TheFile & " => " & FileLen, Nothing)

        If FileLen > 5 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Captures 44100 Hz mono audio into output.wav in the startup folder, which is the file
    ''' GravacaoIniciar later cleans up. Each call makes a new WaveIn and attaches both handlers to
    ''' it.
    ''' </summary>
    Public Sub StartRecording()
        MemoryStream = New MemoryStream
        WaveIn = New NAudio.Wave.WaveIn
        WaveIn.WaveFormat = New NAudio.Wave.WaveFormat(44100, 1)
        WaveFile = New NAudio.Wave.WaveFileWriter(System.IO.Path.Combine(Application.StartupPath, "output.wav"), WaveIn.WaveFormat)
        AddHandler WaveIn.DataAvailable, AddressOf RecordedDataAvailable
        AddHandler WaveIn.RecordingStopped, AddressOf RecordingStopped
        WaveIn.StartRecording()
    End Sub

    Private Sub RecordedDataAvailable(ByVal sender As Object, ByVal e As NAudio.Wave.WaveInEventArgs)
        Try
            If WaveFile Is Nothing = False Then
                ' Writes only the BytesRecorded part of the buffer, since the buffer can be larger
                ' than the data. Flushing after each chunk keeps the file on disk current. Any
                ' write failure is swallowed so the capture callback never throws.
                WaveFile.Write(e.Buffer, 0, e.BytesRecorded)
                WaveFile.Flush()
            End If
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Declared without parameters, it is still accepted as the RecordingStopped handler through
    ''' relaxed delegate conversion. Closing the writer completes the WAV file before it is
    ''' disposed.
    ''' </summary>
    Private Sub RecordingStopped()
        WaveIn.StopRecording()
        WaveFile.Close()
        WaveFile.Dispose()
        MemoryStream.Position = 0
    End Sub


End Class
