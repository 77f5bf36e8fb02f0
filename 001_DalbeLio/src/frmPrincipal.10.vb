' Ties the agent form's telephony state to pages served by the configured web module and writes an
' hourly text log. Most calls build a URL from Parametros.ModuloWEB plus GetParUrl. WEB_GetValue
' fetches a value synchronously through a hidden frmWEBCTI browser, pumping messages until the
' page loads. Its answers feed shared fields such as intGravacao and refreshPowerDialing, and the
' agenda label. The other calls open a visible web form. lblAgenda's TextChanged handler
' re-queries the agenda, so code that clears that label while it is visible triggers a fetch.
Imports System.Threading
Imports System.Math
Imports System.Runtime.InteropServices
Imports NAudio
Imports NAudio.Wave

Partial Public Class frmPrincipal
    Inherits System.Windows.Forms.Form

    ''Início das funçõeds do Módulo WEB
    Private Sub WEB_Qualificar(strAtendimento As String)
        Dim strURL As String
        If txtAssinante.Enabled Then txtAssinante.Focus()
        ' When QualificarInternas is 0, numbers of seven or fewer characters are not qualified at
        ' all.
        If Parametros.QualificarInternas = 0 And Len(txtAssinante.Text.ToString) <= 7 Then Exit Sub
        Try
            If Parametros.ModuloWEB <> "" Then
                With WebQualifica
                    .ControlBox = True
                    .Text = UCase(PARAMETROS_TIP_QUALIFICA)
                    .Width = 630
                    .Height = 500
                    .QualificarFechar = Parametros.QualificarFechar
                    ' The form is shown before it is positioned. It is shown again at the end,
                    ' after being restored if it was minimized.
                    .Show()

                    If AtivarPOPUP Then
                        .Top = 0
                        ' With a campaign active and a number of at least seven characters, the
                        ' window opens at Left 560 instead of at the screen edge.
                        If Len(txtAssinante.Text.ToString) >= 7 And booCampanha Then
                            .Left = 560
                        Else
                            .Left = 0
                        End If
                    End If
                    strURL = Parametros.ModuloWEB.ToString & "/att_phoenix.php?KEY=d5HN4TTaNR2g35vdhP17KcZz-UXdYufS2B4DOymS--zZPYGJ&ID=" & strAtendimento & "&FN=" & txtAssinante.Text & GetParUrl(Parametros)
                    ' A ModuloWEB value ending in "/" would produce "//att", so the doubled slash
                    ' is collapsed here.
                    strURL = Replace(strURL, "//att", "/att")
                    .WebBrowser.Navigate(strURL)
                    If Parametros.AtivarLOG Then LogStep("WEB_Qualificar => " & strURL)
                    If .WindowState = FormWindowState.Minimized Then .WindowState = FormWindowState.Normal
                    .Show()
                End With
            End If
        Catch ex As Exception
            If Parametros.AtivarLOG Then LogStep("ERRO => WEB_Qualificar(Exception) => " & ex.Message, colRetorno)
        End Try
    End Sub

    Private Sub lblPerdas_Click(sender As Object, e As EventArgs) Handles lblPerdas.Click
        WEB_MostrarPerdas()
    End Sub

    Private Sub txtAssinante_TextChanged(sender As Object, e As EventArgs) Handles txtAssinante.TextChanged
        ' This only ever switches toolRetencao on, once three characters are typed. It stays
        ' untouched while the label shows the free-extension message.
        If lblMensagem.Text <> AGENTE_MSG_RAMAL_LIVRE And toolRetencao.Enabled = False Then toolRetencao.Enabled = Len(txtAssinante.Text.ToString) >= 3
        If Len(txtAssinante.Text.ToString) > 7 Then
            ' Numbers longer than seven characters are kept in Tag. Purely numeric ones also
            ' become the pending dial string.
            txtAssinante.Tag = txtAssinante.Text
            If IsNumeric(txtAssinante.Text) Then strDiscagem = txtAssinante.Text
        End If
    End Sub

    ''' <summary>
    ''' Frees the GDI region handle that CreateRoundRectRgn returns.
    ''' </summary>
    <DllImport("Gdi32.dll", EntryPoint:="DeleteObject")>
    Private Shared Function DeleteObject(hObject As IntPtr) As Boolean
    End Function

    Public Function WEB_VerificarAgenda() As Boolean
        Dim strCodGrupo As Object
        Dim strCodAgente As Object
        Dim strStatus As String
        Try
            ' Hiding the label before clearing its text keeps lblAgenda_TextChanged from calling
            ' this method again.
            lblAgenda.Visible = False
            If Parametros.ModuloWEB.ToString <> "" Then
                lblAgenda.Text = ""
                ' Codes are zero-padded to four digits, so agent 7 is sent as "0007".
                strCodAgente = Format(varCliente.CodAgente, "0000")
                strCodGrupo = Format(varCliente.CodGrupo, "0000")
                TempoAgenda = Now()
                strStatus = WEB_GetValue("att_phoenix.php?cmd=agenda&cg=" & strCodGrupo & "&ca=" & strCodAgente, "agenda")
                lblAgenda.Visible = Val(strStatus) > 0
                ' Val turns a non-numeric or empty reply into 0, which also keeps the label
                ' hidden.
                lblAgenda.Text = Val(strStatus)
                If lblAgenda.Visible Then
                    ' Corner ellipse is 5 by 1. On a 30x20 label the region spans (2,2) to
                    ' (28,18), trimming a two-pixel border.
                    Dim hRgn As IntPtr = CreateRoundRectRgn(2, 2, lblAgenda.Width - 2, lblAgenda.Height - 2, 5, 1)
                    Dim rgnAnterior As Region = lblAgenda.Region
                    lblAgenda.Region = Region.FromHrgn(hRgn)
                    ' The Region built from the handle does not own it, so the handle is deleted
                    ' right away. The previous region is disposed to release its resources.
                    DeleteObject(hRgn)
                    If rgnAnterior IsNot Nothing Then rgnAnterior.Dispose()
                End If

                lblAgenda.Top = 2
                lblAgenda.Left = 15
                lblAgenda.Refresh()
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            ' On failure the web features are disabled, and the function returns False by default.
            WEBDesabilitar(booSupervisorOK)
        End Try
    End Function

    Public Function WEB_VerificarGravacao() As String
        Dim strStatus As String
        Dim strCodGrupo As Object
        Dim strCodAgente As Object
        Try
            ' Once both intGravacao and intTempoMaximoReceptivo hold values other than -1, the
            ' server is not queried. The current time is returned as a string.
            If intGravacao <> -1 And intTempoMaximoReceptivo <> -1 Then
                Return Now()
            End If
            If frmWebAgenda.Visible Then Return ""

            If Parametros.ModuloWEB.ToString <> "" Then
                If TempoGravacao <> "" Then
                    ' Queries are throttled to one per 60 seconds when TempoGravacao is set.
                    If DateDiff("s", TempoGravacao, Now) < 60 Then
                        Return ""
                    End If
                End If
                ' WEB_GetValue pumps messages while waiting. The clock timer is stopped so its
                ' ticks cannot run in the middle of the fetch.
                TimerRelogio.Enabled = False
                ' If the label is visible, clearing it triggers lblAgenda_TextChanged and thus an
                ' agenda refresh.
                lblAgenda.Text = ""
                strCodGrupo = Format(varCliente.CodGrupo, "0000")
                strCodAgente = Format(varCliente.CodAgente, "0000")
                strStatus = WEB_GetValue("att_phoenix.php?cmd=agente&cg=" & strCodGrupo & "&ca=" & strCodAgente & "&pabx=" & varCliente.Modelo, "agente")
                If strStatus <> "" Then
                    WEB_SetAgente(strStatus)
                Else
                    TimerRelogio.Enabled = True
                End If
            Else
                intGravacao = 0
            End If

        Catch ex As Exception
            strStepLog = "ERRO => WEB_VerificarGravacao(Exception) => " & ex.Message
            If Parametros.AtivarLOG Then LogStep(Parametros.Ramal & " => " & strStepLog, colRetorno)
        End Try
        ' Every path past the early returns re-enables the timer, including the exception path.
        TimerRelogio.Enabled = True
        Return Now()
    End Function

    Sub WEB_SetAgente(strWEB As String)
        If strWEB <> "" Then
            Dim strSplit() As String
            ' The reply needs at least six ";"-separated fields, or indexing throws. For
            ' "1;30;600;2;0;5": intGravacao 1, refresh 30, receptive limit 600, agenda label "2"
            ' and visible, SolicitarPausa 0, intBackupEstacao 5.
            strSplit = Split(strWEB, ";", -1)
            Dim intTotalAgenda As Integer
            Dim intPausar As Integer

            intGravacao = Val(strSplit(0))
            refreshPowerDialing = Val(strSplit(1))
            intTempoMaximoReceptivo = Val(strSplit(2))

            'numero atual de compromissos da agenda
            intTotalAgenda = Val(strSplit(3))
            lblAgenda.Text = intTotalAgenda
            lblAgenda.Visible = intTotalAgenda > 0
            'Solicitar Pausa
            intPausar = Val(strSplit(4))
            intBackupEstacao = Val(strSplit(5))
            Parametros.SolicitarPausa = intPausar

        End If
    End Sub

    Public Sub FinalizarGravacaoProcesso(Optional TempoLimite As Boolean = False)
        Call GravacaoFinalizar()

        strAlertaGravacao = ""
        varCliente.DescMotivoGravacao = ""
        varCliente.ObservacaoGravacao = ""
        ' The "G" pattern stores the current culture's general date and long time.
        varCliente.HoraInicioGravacao = String.Format("{0:G}", Now())
        Toolregistrar_ligacao.Checked = False
        ' A time-limit finish also locks the register-call button, not just unchecks it.
        If TempoLimite Then Toolregistrar_ligacao.Enabled = False

    End Sub

    ''' <summary>
    ''' The hang-up button is disabled for the whole sequence and re-enabled at the end.
    ''' </summary>
    Sub Desligar()
        strDiscagem = ""
        Tooldesligar.Enabled = False
        varCliente.AgenteDesligou = True
        '-----------------------------------------------------
        'PONTO DE DESLIGAMENTO
        '-----------------------------------------------------
        If varCliente.Integracao Then
            ' Integrated calls with a number longer than seven characters report a "cancelar" to
            ' the web module before local state is reset.
            If txtAssinante.Text.Length > 7 Then WEB_VerInformacao(True, True, "cancelar")
        End If

        varCliente.CodigoAtendimentoAnterior = varCliente.CodigoAtendimento
        ' A missing previous code is stored as 0.
        If IsNothing(varCliente.CodigoAtendimentoAnterior) Then varCliente.CodigoAtendimentoAnterior = 0
        varCliente.CodigoAtendimento = 0
        ' Sends the Chr(253) packet through the extension with no number.
        Call EnviaPacoteDiscaPeloRamal(Chr(253), 0, "")
        txtAssinante.Text = ""

        varCliente.Integracao = False

        toolConferencia.Checked = False

        lblTempo.ForeColor = Color.Gray
        lblTempoEstado.ForeColor = Color.Gray

        Cursor = Cursors.Hand
        Tooldesligar.Enabled = True
    End Sub
    Private Sub lblAgenda_TextChanged(sender As Object, e As EventArgs) Handles lblAgenda.TextChanged
        ' Fires when WEB_VerificarGravacao clears the visible label. WEB_VerificarAgenda hides it
        ' before clearing, so this does not recurse.
        If lblAgenda.Visible And lblAgenda.Text = "" Then WEB_VerificarAgenda()
    End Sub

    Public Property AlertaGravacao As String
        Get
            Return strAlertaGravacao
        End Get
        Set(value As String)
            strAlertaGravacao = value
        End Set
    End Property

    'Rotina de armazenamento do Log
    Public Sub LogStep(strStep As String, Optional colPacote As Collection = Nothing)
        ''Primeiro a montagem da primeira linha do LOG
        Dim strLinha As String
        ' Each entry starts with the current time and ends in Chr(13).
        strLinha = Now() & " => " & strStep & Chr(13)
        Dim i As Integer
        Dim intFile As Integer
        Try
            ' FreeFile supplies an unused file number for the VB file API.
            intFile = FreeFile()
            If Not IsNothing(colPacote) Then
                If colPacote.Count > 0 Then
                    ' Collection items are numbered from 1, so each is logged as colPacote[1],
                    ' colPacote[2] and so on, followed by an end marker.
                    For i = 1 To colPacote.Count
                        strLinha = strLinha & "colPacote[" & i & "] => " & colPacote(i) & Chr(13)
                    Next
                End If
                strLinha = strLinha & "---- FIM ----" & Chr(13)
                ' A new file is used each hour. An entry written at 14:05 goes into the file whose
                ' name ends in "_14.log" in the startup folder.
                FileOpen(intFile, Application.StartupPath & "\log_" & Format(Now(), "yyyy_MM_dd_HH") & ".log", OpenMode.Append)

                PrintLine(intFile, strLinha)
                FileClose(intFile)
            Else

                FileOpen(intFile, Application.StartupPath & "\log_" & Format(Now(), "yyyy_MM_dd_HH") & ".log", OpenMode.Append)


                PrintLine(intFile, strLinha)
                FileClose(intFile)
            End If
        Catch ex As Exception

        End Try

    End Sub

    Private Sub lblLigEspera_Click(sender As Object, e As EventArgs) Handles lblLigEspera.Click
        Try
            ' The queue page is not opened while the label reads "Espera 00".
            If Parametros.ModuloWEB.ToString <> "" And lblLigEspera.Text <> "Espera 00" Then
                Dim strURL As String

                With frmWebForm
                    .Text = "FILA DE ESPERA"
                    .Tela = "filaespera"
                    .WindowState = FormWindowState.Normal
                    .Width = 510
                    .Height = 550

                    .Left = 0
                    .Top = 0

                    strURL = Parametros.ModuloWEB.ToString & "/att_phoenix.php?KEY=F52eMsKVRB17aYfS-IdzEIkP2e9pxq-5" & GetParUrl(Parametros)
                    strURL = Replace(strURL, "//att", "/att")
                    .WebBrowser.Navigate(strURL)
                    If Parametros.AtivarLOG Then LogStep("lblLigEspera => " & strURL)
                    .Show()

                End With
            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Each toolbar button below uses the same pair of handlers: a hand cursor while the mouse
    ''' moves over it and an arrow when it leaves.
    ''' </summary>
    Private Sub toolGancho_MouseLeave(sender As Object, e As EventArgs) Handles toolGancho.MouseLeave
        Cursor = Cursors.Arrow
    End Sub

    Private Sub toolGancho_MouseMove(sender As Object, e As MouseEventArgs) Handles toolGancho.MouseMove
        Cursor = Cursors.Hand
    End Sub

    Private Sub Tooldesligar_MouseLeave(sender As Object, e As EventArgs) Handles Tooldesligar.MouseLeave
        Cursor = Cursors.Arrow
    End Sub

    Private Sub Tooldesligar_MouseMove(sender As Object, e As MouseEventArgs) Handles Tooldesligar.MouseMove
        Cursor = Cursors.Hand
    End Sub

    Private Sub toolAtendimentos_MouseLeave(sender As Object, e As EventArgs) Handles toolAtendimentos.MouseLeave
        Cursor = Cursors.Arrow
    End Sub

    Private Sub toolAtendimentos_MouseMove(sender As Object, e As MouseEventArgs) Handles toolAtendimentos.MouseMove
        Cursor = Cursors.Hand
    End Sub

    Private Sub toolAgendaInterna_MouseLeave(sender As Object, e As EventArgs) Handles toolAgendaInterna.MouseLeave
        Cursor = Cursors.Arrow
    End Sub

    Private Sub toolAgendaInterna_MouseMove(sender As Object, e As MouseEventArgs) Handles toolAgendaInterna.MouseMove
        Cursor = Cursors.Hand
    End Sub

    Private Sub toolConferencia_MouseLeave(sender As Object, e As EventArgs) Handles toolConferencia.MouseLeave
        Cursor = Cursors.Arrow
    End Sub

    Private Sub toolConferencia_MouseMove(sender As Object, e As MouseEventArgs) Handles toolConferencia.MouseMove
        Cursor = Cursors.Hand
    End Sub

    Private Sub toolRetencao_MouseLeave(sender As Object, e As EventArgs) Handles toolRetencao.MouseLeave
        Cursor = Cursors.Arrow
    End Sub

    Private Sub toolRetencao_MouseMove(sender As Object, e As MouseEventArgs) Handles toolRetencao.MouseMove
        Cursor = Cursors.Hand
    End Sub

    Private Sub Toolregistrar_ligacao_MouseLeave(sender As Object, e As EventArgs) Handles Toolregistrar_ligacao.MouseLeave
        Cursor = Cursors.Arrow
    End Sub

    Private Sub Toolregistrar_ligacao_MouseMove(sender As Object, e As MouseEventArgs) Handles Toolregistrar_ligacao.MouseMove
        Cursor = Cursors.Hand
    End Sub

    Private Sub Toolapoiosupervisor_MouseLeave(sender As Object, e As EventArgs) Handles Toolapoiosupervisor.MouseLeave
        Cursor = Cursors.Arrow
    End Sub

    Private Sub Toolapoiosupervisor_MouseMove(sender As Object, e As MouseEventArgs) Handles Toolapoiosupervisor.MouseMove
        Cursor = Cursors.Hand
    End Sub

    Private Sub toolPausaProdutiva_MouseLeave(sender As Object, e As EventArgs) Handles toolPausaProdutiva.MouseLeave
        Cursor = Cursors.Arrow
    End Sub

    Private Sub toolPausaProdutiva_MouseMove(sender As Object, e As MouseEventArgs) Handles toolPausaProdutiva.MouseMove
        Cursor = Cursors.Hand
    End Sub

    Private Sub Toolcaptura_MouseLeave(sender As Object, e As EventArgs) Handles Toolcaptura.MouseLeave
        Cursor = Cursors.Arrow
    End Sub

    Private Sub Toolcaptura_MouseMove(sender As Object, e As MouseEventArgs) Handles Toolcaptura.MouseMove
        Cursor = Cursors.Hand
    End Sub

    Public Property prtDescMotivoGravacao As String
        Get
            Return varCliente.DescMotivoGravacao
        End Get
        Set(value As String)
            DescMotivoGravacao = value
        End Set
    End Property

    Public Property prtGravaAutServico As Boolean
        Get
            Return varCliente.GravaAutServico
        End Get
        Set(value As Boolean)
            GravaAutServico = value
        End Set
    End Property

    Public Property prtGravaAutAgente As Boolean
        Get
            Return varCliente.GravaAutAgente
        End Get
        Set(value As Boolean)
            GravaAutAgente = value
        End Set
    End Property


    Private Sub lblAgenda_Click(sender As Object, e As EventArgs) Handles lblAgenda.Click
        WEB_MostrarAgenda()
    End Sub

    Private Sub lblCodAtendimento_Click(sender As Object, e As EventArgs) Handles lblCodAtendimento.Click
        Try

            ' Only a positive numeric attendance code opens the qualification page. Errors are
            ' ignored.
            If Val(lblCodAtendimento.Text) > 0 Then WEB_Qualificar(lblCodAtendimento.Text)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub lblCodAtendimento_MouseHover(sender As Object, e As EventArgs) Handles lblCodAtendimento.MouseHover
        ' The hand cursor appears only when a click would open the qualification page.
        If Val(lblCodAtendimento.Text) > 0 Then
            Cursor = Cursors.Hand
        Else
            Cursor = Cursors.Arrow
        End If
    End Sub
    Public Property prtRefreshPowerDialing As Integer
        Get
            ' The same field is also set from the second field of WEB_SetAgente's reply.
            Return refreshPowerDialing
        End Get
        Set(value As Integer)
            refreshPowerDialing = value
        End Set
    End Property

    Private Sub lblTempoEstado_TextChanged(sender As Object, e As EventArgs) Handles lblTempoEstado.TextChanged
        ' The ForeColor check skips repainting labels that are already gray.
        If varCliente.TempoRamal = "00:00:00" And lblTempoEstado.ForeColor <> Color.Gray Then
            lblTempo.ForeColor = Color.Gray
            lblTempoEstado.ForeColor = Color.Gray
        End If
    End Sub

    Private Sub lblServico_TextChanged(sender As Object, e As EventArgs) Handles lblServico.TextChanged
        If lblServico.Text = "" Then
            lblTempo.ForeColor = Color.Gray
            lblTempoEstado.ForeColor = Color.Gray
        End If
    End Sub

    Public Sub WEB_SolicitarPausa(intMotivoPausa As Integer)
        ' A new, never-shown form is created per call only to send the pause request. It is
        ' disposed on every path.
        Dim FrmWebPausa As New frmWebForm
        Dim strURL As String
        Try
            With FrmWebPausa
                If Parametros.ModuloWEB <> "" Then
                    strURL = Parametros.ModuloWEB.ToString
                    ' A trailing "/" is removed before the path is appended.
                    If Microsoft.VisualBasic.Strings.Right(strURL.ToString, 1) = "/" Then strURL = Mid(strURL.ToString, 1, Len(strURL.ToString) - 1)
                    strURL = strURL & "/att_phoenix.php?KEY=fX8VjbP6o8PhVH1q_fBYHm7qGry_BhtZUfSynQ..&SP=" & intMotivoPausa & .GetParUrl(Parametros)
                    strURL = Replace(strURL, "//att", "/att")
                    ' Disposal is queued with BeginInvoke so the browser is not destroyed inside
                    ' its own DocumentCompleted event.
                    AddHandler .WebBrowser.DocumentCompleted, Sub(s As Object, ev As WebBrowserDocumentCompletedEventArgs) Me.BeginInvoke(New MethodInvoker(AddressOf FrmWebPausa.Dispose))
                    .WebBrowser.Navigate(strURL)
                    If Parametros.AtivarLOG Then LogStep("WEB_SolicitarPausa => " & strURL)
                Else
                    FrmWebPausa.Dispose()
                End If
            End With
        Catch ex As Exception
            FrmWebPausa.Dispose()
        End Try
    End Sub


    Public Function PrevInstance() As Boolean
        ' GetProcessesByName includes the current process. An upper bound above 0 means at least
        ' two processes share this name.
        If UBound(Process.GetProcessesByName(Process.GetCurrentProcess.ProcessName)) > 0 Then
            Return True
        End If
        Return False
    End Function

    Public Function WEB_GetValue(address As String, chave As String, Optional folder As String = "") As Object
        Dim strRetorno As String = Nothing
        Dim strURL As String = Parametros.ModuloWEB.ToString
        Dim frmWeb As frmWEBCTI
        Try
            frmWeb = frmWEBCTI
            If chave = "perdas" Then
                ' A "perdas" request more than 300 seconds after TempoPerdas returns an empty
                ' string without any navigation.
                If DateDiff("s", TempoPerdas, Now) > 300 Then Return ""
            End If
            If Microsoft.VisualBasic.Strings.Right(strURL.ToString, 1) = "/" Then strURL = Mid(strURL.ToString, 1, Len(strURL.ToString) - 1)
            If folder <> "" Then strURL = strURL & "/" & folder
            frmWeb.Hide()
            frmWeb.Tela = chave
            frmWeb.WebBrowser.Navigate(strURL & "/" & address)
            ' This loop blocks the caller, but DoEvents keeps handling window messages until the
            ' page finishes loading.
            Do While frmWeb.WebBrowser.ReadyState <> WebBrowserReadyState.Complete
                Application.DoEvents()
            Loop
            strRetorno = frmWeb.GetRetornoWEB
            ' The form is closed and disposed after each read. On an exception the result stays
            ' Nothing.
            frmWeb.Close()
            frmWeb.Dispose()
            frmWeb = Nothing
        Catch ex As Exception
            If Parametros.AtivarLOG Then LogStep("ERRO => WEB_GetValue(Exception) => " & ex.Message, colRetorno)
        End Try
        Return strRetorno
    End Function

    Private Sub WEB_MostrarPerdas()
        Dim strURL As String
        If txtAssinante.Enabled Then txtAssinante.Focus()
        ' The loss page works as a toggle. A second click hides it and rechecks losses instead of
        ' reloading.
        If frmWebPerdas.Visible Then
            frmWebPerdas.Hide()
            WEB_VerificarPerdas(True)
        Else
            Try
                If Parametros.ModuloWEB <> "" Then
                    With frmWebPerdas
                        .Text = UCase(ToolTip1.GetToolTip(btnabandonadas))
                        .Tela = "perdas"
                        .ControlBox = True
                        .Top = 0
                        .Left = 0
                        .Width = 910
                        .Height = 560
                        strURL = Parametros.ModuloWEB.ToString & "/att_phoenix.php?KEY=Ksl0sZ9KQ0PEtY1xVc5CxF15OnWu80IC" & GetParUrl(Parametros)
                        strURL = Replace(strURL, "//att", "/att")
                        .WebBrowser.Navigate(strURL)
                        If Parametros.AtivarLOG Then LogStep("WEB_MostrarPerdas => " & strURL)
                        ' The abandoned-calls button is switched to its alert image whenever the
                        ' loss page is opened.
                        btnabandonadas.Image = ImageList2.Images("perdas_alerta")
                        .Show()
                    End With
                End If
            Catch ex As Exception

            End Try
        End If
    End Sub

End Class
