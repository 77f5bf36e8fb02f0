''' <summary>
''' Shows the productive-pause reasons and sends the agent's choice as framed packets: each starts
''' with Chr(3), then a type code and a sequence number from NSU(), then semicolon-separated fields,
''' and ends with Chr(7). The pause button branches on varCliente.LiberaPausaProdutiva. If
''' SolicitarPausa holds, it sends an approval request. Otherwise it sends a type "5" activation.
''' Cancel, timeout and every exit from the pause button close the form with Dispose.
''' </summary>
Public Class frmMotivoPausa

    ''' <summary>
    ''' Set on Load; tmrFim_Tick measures the 15-second timeout from it.
    ''' </summary>
    Dim mdtmInicio As DateTime

    Private Sub EnviaPacoteChat(ByVal strAgente As String, ByVal strMensagem As String)

        Dim lngNSU As Long

        Dim strPacote As String
        Dim intRetorno As Integer

        lngNSU = NSU()
        ' Type "8" packet, e.g. NSU 15, agent "A", text "x" gives Chr(3) & "8;15;A;x;" & Chr(7).
        strPacote = Chr(3) & "8" & ";" & lngNSU & ";" & strAgente & ";" & strMensagem & ";" & Chr(7)
        intRetorno = EnviaPacote(strPacote)

    End Sub

    Public Function EnviaSupervisor(ByVal strPacote As String) As Boolean

        Dim Inicio As Date
        Dim Objo As New clsParametros
        EnviaPacoteChat(varCliente.SupervisorGrupo, strPacote)

        EnviaSupervisor = True


        ' Waits while LiberaPausaProdutiva stays 2, pumping messages so other handlers can change
        ' it; returns False if still 2 after 10 seconds, True once it changes.
        Inicio = Now
        Do While varCliente.LiberaPausaProdutiva = 2
            Application.DoEvents()
            If (Inicio.AddSeconds(10) < Now) Then
                EnviaSupervisor = False
                Exit Function
            End If
        Loop

        EnviaSupervisor = True
    End Function

    Private Sub cmdDiscar_Click(sender As System.Object, e As System.EventArgs) Handles cmdDiscar.Click
        If lsvMotivos.SelectedItems Is Nothing Then Exit Sub
        Me.Cursor = Cursors.WaitCursor
        ' Reset to 0 so that, when SolicitarPausa is false, the direct-pause branch below runs.
        varCliente.LiberaPausaProdutiva = 0
        Dim Obj As New clsParametros
        If Obj.SolicitarPausa Then
            ' The value 2 marks a pending approval; the request goes out through frmPrincipal with
            ' the reason code from the item Tag.
            varCliente.LiberaPausaProdutiva = 2
            If lsvMotivos.SelectedItems.Count > 0 Then
                tmrFim.Enabled = False
                Me.Hide()
                frmPrincipal.lblEstadoAgente.Text = "Solicitação de Pausa"
                frmPrincipal.WEB_SolicitarPausa(lsvMotivos.SelectedItems(0).Tag)
                MsgBox("Solicitação para Aprovação de Pausa foi transmitida para Supervisão!", MsgBoxStyle.Information, "Monitoramento CTI")
                EnviaPacotePausaEventual(False, False)
                Me.Cursor = Cursors.Default
                Me.Dispose()
                Exit Sub
            End If
        End If

        ' With 0 the reason code is read back from Tag with Val and activated via a type "5"
        ' packet; with 1 a type "4" packet with flag 0 is sent instead.
        If varCliente.LiberaPausaProdutiva = 0 Then
            If lsvMotivos.SelectedItems.Count > 0 Then
                varCliente.DescricaoPausaProdutiva = lsvMotivos.SelectedItems(0).Text
                If EnviaPacotePausaProdutiva(True, Val(lsvMotivos.SelectedItems(0).Tag)) = 1 Then
                    frmPrincipal.toolPausaProdutiva.Checked = True
                End If
            End If

        ElseIf varCliente.LiberaPausaProdutiva = 1 Then
            EnviaPacotePausaEventual(False, False)
        End If
        Me.Cursor = Cursors.Default
        Me.Dispose()

    End Sub

    Public Function EnviaPacotePausaEventual(ByVal bolAtivar As Boolean, ByVal bolTemp As Boolean) As Integer
        Dim lngNSU As Long
        Dim strPacotePausa As String
        lngNSU = NSU()
        ' bolTemp overrides bolAtivar with flag "2"; otherwise flag is "1" or "0", e.g. NSU 15,
        ' inactive gives Chr(3) & "4;15;0" & Chr(7).
        If bolTemp Then   'Pede para liberar pausa temporária
            strPacotePausa = Chr(3) & "4" & ";" & lngNSU & ";2" & Chr(7)
        Else
            strPacotePausa = Chr(3) & "4" & ";" & lngNSU & ";" & IIf(bolAtivar, "1", "0") & Chr(7)
        End If
        If EnviaPacote(strPacotePausa) Then
            Return 0

        End If
    End Function

    Public Function EnviaPacotePausaProdutiva(ByVal bolAtivar As Boolean, ByVal intCodMotivo As Integer) As Integer

        lngNSU = NSU()
        Dim strPacotePausa As String
        ' E.g. activating reason 3 with NSU 15 gives Chr(3) & "5;15;1;3;" & Chr(7).
        strPacotePausa = Chr(3) & "5" & ";" & lngNSU & ";" & IIf(bolAtivar, "1", "0") & ";" & intCodMotivo & ";" & Chr(7)
        EnviaPacote(strPacotePausa)
        ' Returns 1 whatever EnviaPacote reports, so the caller's check of 1 passes after any
        ' send.
        Return 1

    End Function

    Private Sub frmMotivoPausa_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Dim Motivo As stcMotivo
        Dim lvl As ListViewItem
        ' Runs before the captions and tooltips are taken from the PAUSA_ values.
        Idomapausa()
        Tabpausa.Text = PAUSA_TITULO
        lblmotivo.Text = PAUSA_ROT_TITULO
        cmdSair.Text = PAUSA_ROT_SAIR
        cmdDiscar.Text = PAUSA_ROT_PAUSA
        Dim toolHelp As New ToolTip
        toolHelp.AutoPopDelay = 1000
        toolHelp.InitialDelay = 150
        toolHelp.ReshowDelay = 250
        toolHelp.ShowAlways = True
        toolHelp.SetToolTip(lsvMotivos, PAUSA_TIP_ListView1)
        toolHelp.SetToolTip(cmdSair, PAUSA_TIP_cmdSair)
        toolHelp.SetToolTip(cmdDiscar, PAUSA_TIP_cmdDiscar)

        mdtmInicio = Now
        lsvMotivos.Items.Clear()
        For Each Motivo In varCliente.MotivoPausaProdutiva
            ' Item key is the code as text and the label is the description; Tag keeps the code
            ' for the pause handlers.
            lvl = lsvMotivos.Items.Add(CStr(Motivo.Cod), Motivo.Desc, "")
            lvl.Tag = Motivo.Cod
        Next
        ' Preselects the first reason so the pause button has a selection straight away.
        If lsvMotivos.Items.Count > 0 Then lsvMotivos.Items.Item(0).Selected = True
    End Sub

    Private Sub cmdSair_Click(sender As System.Object, e As System.EventArgs) Handles cmdSair.Click
        EnviaPacotePausaEventual(False, False)
        Me.Dispose()
    End Sub

    Private Sub lsvMotivos_ColumnClick(sender As Object, e As System.Windows.Forms.ColumnClickEventArgs) Handles lsvMotivos.ColumnClick
        ' Each column click flips the order of the item texts.
        If lsvMotivos.Sorting = SortOrder.Ascending Then
            lsvMotivos.Sorting = SortOrder.Descending
        Else
            lsvMotivos.Sorting = SortOrder.Ascending
        End If
    End Sub

    Private Sub lsvMotivos_DoubleClick(sender As Object, e As System.EventArgs) Handles lsvMotivos.DoubleClick
        ' Double-clicking a reason acts like pressing the pause button.
        cmdDiscar_Click(Nothing, Nothing)
    End Sub

    Private Sub tmrFim_Tick(sender As System.Object, e As System.EventArgs) Handles tmrFim.Tick
        ' Closes the form from the first tick more than 15 seconds after Load, using the
        ' three-argument frmPrincipal sender.
        If DateDiff("s", mdtmInicio, Now) > 15 Then
            frmPrincipal.EnviaPacotePausaEventual(False, False, Nothing)
            Me.Dispose()
        End If
    End Sub

    Private Sub Tabpausa_Click(sender As System.Object, e As System.EventArgs) Handles Tabpausa.Click

    End Sub
End Class
