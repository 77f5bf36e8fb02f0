''' <summary>
''' Settings form that loads server, PABX, audio, integration and screen options from a
''' clsParametros instance into its controls, lets the user edit them, and writes them back through
''' the same class's properties when saving is confirmed. Load fills captions and tooltips from the
''' PARAMETROS_ text values, then copies stored values into controls. Many flags are stored as
''' integers, and depending on the field either any nonzero value or exactly 1 means on.
''' CheckedChanged handlers keep dependent controls consistent: Qualificar sub-options require
''' Qualificar, the two audio plug-in boxes exclude each other, and the PABX password box follows
''' its checkbox. Closing brings frmPrincipal back into view, and saving also pushes some values
''' straight to frmPrincipal.
''' </summary>
Public Class frmParametros

    Private Sub frmParametros_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' Brings frmPrincipal back into view once this form has closed.
        frmPrincipal.Show()
    End Sub

    Private Sub frmParametros_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Me.KeyPress
        ' Character code 27 is Escape; pressing it disposes the form without writing any setting,
        ' the same as the cancel button.
        If Asc(e.KeyChar) = 27 Then
            Me.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Stored values are applied in a fixed order: captions and tooltips first, then simple
    ''' assignments, then per-field blocks that override some of those assignments, and finally
    ''' license-based disabling.
    ''' </summary>
    Private Sub frmParametros_Load(sender As Object, e As EventArgs) Handles Me.Load
        '13/10/2009 
        Dim varParametros As New clsParametros
        ' Called first, ahead of every line below that reads a PARAMETROS_ text value.
        IdomaParametro()
        Me.Text = PARAMETROS_TITULO
        '-----Textos
        leabParametros.Text = PARAMETROS_ROT_Parametros
        fraServidorPhoenix.Text = PARAMETROS_ROT_Servphoenix
        leab_serv.Text = PARAMETROS_ROT_IPServer
        leabPort.Text = PARAMETROS_ROT_PortServer
        fraTransferenciaTela.Text = PARAMETROS_ROT_TransfTela
        Rad_tcpip.Text = PARAMETROS_TXT_Tcpip
        Rad_url.Text = PARAMETROS_TXT_URL
        Rad_txt.Text = PARAMETROS_TXT_Txt
        TxtPorta.Text = PARAMETROS_ROT_Porta
        fraPABX.Text = PARAMETROS_ROT_PABX
        ramal.Text = PARAMETROS_ROT_Ramallocal
        Aguardarlin.Text = PARAMETROS_ROT_AguardarLinha
        Externa.Text = PARAMETROS_ROT_LinhaExterna
        Retenção.Text = PARAMETROS_ROT_Retenção
        Captura.Text = PARAMETROS_ROT_Captura
        Rota.Text = PARAMETROS_ROT_Rota
        chkRota.Text = PARAMETROS_TXT_RotaPABX
        Refphoenix.Text = PARAMETROS_ROT_Prefphoenix
        chkAlertaFilaEspera.Text = PARAMETROS_TXT_Alertaespera
        chkSempreVisivel.Text = PARAMETROS_TXT_Sempvisivel
        chkPrimeiroPlano.Text = PARAMETROS_TXT_Ativaprimeiroplano
        chkAtendimentoAutomatico.Text = PARAMETROS_TXT_Atendauto
        chkSenhaPABX.Text = PARAMETROS_TXT_Senhaparadiscagem
        lblSenhaPABX.Text = PARAMETROS_ROT_SenhaPABX
        fraAudio.Text = PARAMETROS_ROT_Sinalizaçãosonora
        Arqwav.Text = PARAMETROS_ROT_Arqwav
        rad_autofalanteinterno.Text = PARAMETROS_TXT_Autofalanteinterno
        rad_placasom.Text = PARAMETROS_TXT_Btnplacasom
        Dispgravaçao.Text = PARAMETROS_ROT_Dispgravaçao
        ' Only the first eight characters of the product version are shown; for example a version
        ' of 2.5.1234.0 displays as 2.5.1234.
        verscliente.Text = PARAMETROS_ROT_Verscliente & " " & Mid(Application.ProductVersion, 1, 8)
        ' The local area code and default carrier come from the shared varCliente object, not from
        ' clsParametros, so they appear only as label text and are not saved by this form.
        lbldddlocal.Text = PARAMETROS_ROT_DDDlocal & " " & varCliente.DDDLocal
        lbloperpadrao.Text = PARAMETROS_ROT_Operpadrao & " " & varCliente.OperadoraPadrao
        btngravar.Text = PARAMETROS_ROT_Btngravar
        chk_bloqueiocaptura.Text = PARAMETROS_TXT_Bloqueiocaptura
        Chk_bloqueotransfer.Text = PARAMETROS_TXT_Bloqueiotransfer
        chk_solicperm.Text = PARAMETROS_TXT_Naosolicperm
        rot_telausuario.Text = PARAMETROS_ROT_Telausuario
        chk_telapadrão.Text = PARAMETROS_TXT_TelaPadrao
        chk_telaagendav.Text = PARAMETROS_TXT_TelaAgendaV
        chk_telaagendah.Text = PARAMETROS_TXT_TelaAgendaH
        rot_nivelgrav.Text = PARAMETROS_ROT_Nivelgrav
        rad_microfone.Text = PARAMETROS_TXT_Microfone
        rad_Linhaentr.Text = PARAMETROS_TXT_Linhaentr
        btncancela.Text = PARAMETROS_ROT_Btncancela
        chkretornoligacao.Text = AGENTE_TIP_Toolabandonadas
        chkQualificar.Text = PARAMETROS_TXT_QUALIFICA

        '-----Toolstrip
        Dim customToolTip = New ToolTip
        ' Timings are in milliseconds: a tip appears 150 ms after hovering, disappears after 1
        ' second and waits 250 ms when moving between controls; ShowAlways lets it appear even
        ' when the form is not the active window.
        customToolTip.AutoPopDelay = 1000
        customToolTip.InitialDelay = 150
        customToolTip.ReshowDelay = 250
        customToolTip.ShowAlways = True
        customToolTip.SetToolTip(txtIPPhoenixServer, PARAMETROS_TIP_Textipserv)
        customToolTip.SetToolTip(txtPortaPhoenixServer, PARAMETROS_TIP_Textportaserv)
        customToolTip.SetToolTip(txtRamal, PARAMETROS_TIP_Textramallocal)
        customToolTip.SetToolTip(txtTmpLinha, PARAMETROS_TIP_Textaguardlinha)
        customToolTip.SetToolTip(txtLinhaExterna, PARAMETROS_TIP_Textlinhaext)
        customToolTip.SetToolTip(txtRetencao, PARAMETROS_TIP_Textretencao)
        customToolTip.SetToolTip(txtCaptura, PARAMETROS_TIP_Textcapitura)
        customToolTip.SetToolTip(txtRota, PARAMETROS_TIP_TextBoxrota)
        customToolTip.SetToolTip(txtPortaIntegracao, PARAMETROS_TIP_Textporta)
        customToolTip.SetToolTip(txtSenhaPABX, PARAMETROS_TIP_text_SenhaPABX)
        customToolTip.SetToolTip(txtWav, PARAMETROS_TIP_Textarqwav)
        customToolTip.SetToolTip(dspaudio, PARAMETROS_TIP_dspaudio)
        customToolTip.SetToolTip(cmdArquivoAudio, PARAMETROS_TIP_btnabrir)
        customToolTip.SetToolTip(btncancela, PARAMETROS_TIP_Btncancela)
        customToolTip.SetToolTip(btngravar, PARAMETROS_TIP_btngravar)
        customToolTip.SetToolTip(chkPopUP, PARAMETROS_TIP_POPUP)
        customToolTip.SetToolTip(chkQualificar, PARAMETROS_TIP_QUALIFICA)
        customToolTip.SetToolTip(chkPowerDialing, PARAMETROS_TIP_PowerDialing)
        '--Aqui esta carregando o arquivo de configurações
        txtIPPhoenixServer.Text = varParametros.IPPhoenixServer
        txtPortaPhoenixServer.Text = varParametros.PortaPhoenixServer
        txtRamal.Text = varParametros.Ramal
        txtTmpLinha.Text = varParametros.TmpLinha
        txtLinhaExterna.Text = varParametros.LinhaExterna
        txtRetencao.Text = varParametros.Retencao
        txtCaptura.Text = varParametros.Captura
        txtRota.Text = varParametros.Rota
        txtSenhaPABX.Text = varParametros.SenhaDiscagemPABX
        txtWav.Text = varParametros.ArquivoAudio
        txtPortaIntegracao.Text = varParametros.PortaIntegracao
        ' ListDevice fills the dspaudio list, and this must happen before the stored device index
        ' is applied.
        varParametros.ListDevice(dspaudio)
        ' Setting SelectedIndex past the listed devices throws, so the stored index is only applied
        ' when it is below the Items.Count that ListDevice produced.
        If dspaudio.Items.Count > varParametros.DispositivoAudio Then dspaudio.SelectedIndex = varParametros.DispositivoAudio
        ' Provisional value: any nonzero port checks TCP/IP here, but the TipoIntegracao block
        ' further down always checks one of the three integration radios, and that decides the
        ' final choice.
        Rad_tcpip.Checked = (varParametros.PortaIntegracao <> 0)
        txtURL.Text = varParametros.URLIntegracao
        chkSempreVisivel.Checked = varParametros.SempreVisivel
        chkPrimeiroPlano.Checked = varParametros.PrimeiroPlano
        chkAlertaFilaEspera.Checked = varParametros.AlertaFilaEspera
        chkAtendimentoAutomatico.Checked = varParametros.AtendimentoAutomatico
        chkRota.Checked = varParametros.PabxRotaAuto
        chk_bloqueiocaptura.Checked = varParametros.CapturaChamada
        chk_solicperm.Checked = varParametros.SolicitarPausa
        Chk_bloqueotransfer.Checked = varParametros.AgentePausa
        chkSenhaPABX.Checked = varParametros.UtilizarSenhaDiscagem
        ' A TrackBar throws ArgumentOutOfRangeException for a value outside its Minimum to Maximum
        ' range, so the stored level must fit the range set on sldGravacao.
        sldGravacao.Value = varParametros.NivelGravacao 'indica o nivel de gravação inicial
        Chk_pausaLogin.Checked = varParametros.PausaLogin
        txtSenhaBANCO.Text = varParametros.SenhaBanco
        txtModuloWEB.Text = varParametros.ModuloWEB
        ' These flags are compared with zero, so both 1 and -1 check the box here; the Pop-up
        ' block further down narrows chkPopUP to exactly 1.
        chkPopUP.Checked = (varParametros.PopUP <> 0)
        chkQualificar.Checked = (varParametros.Qualificar <> 0)
        ' PowerDialing can only be changed when frmPrincipal.prtRefreshPowerDialing is greater
        ' than zero.
        chkPowerDialing.Enabled = frmPrincipal.prtRefreshPowerDialing > 0
        ' A disabled PowerDialing box is forced off here. The block at "POP-UP PowerDialing" below
        ' then sets Checked again from the stored value, keeping a disabled box off.
        If chkPowerDialing.Enabled Then chkPowerDialing.Checked = (varParametros.PowerDialing <> 0) Else chkPowerDialing.Checked = False
        chkretornoligacao.Checked = varParametros.RetornoLigacaoAbandonada
        ' Setting these two boxes fires their handlers, which check chkQualificar, and the blocks
        ' further down repeat the assignments. For example, with Qualificar 0 and
        ' QualificarInternas 1 stored, clearing Qualificar clears the sub-options, then Internas
        ' is checked again and re-checks Qualificar, so both end up checked.
        chkQualificarInternas.Checked = (varParametros.QualificarInternas <> 0)
        chkQualificarFechar.Checked = (varParametros.QualificarFechar <> 0)
        chkPosicaoTela.Checked = (varParametros.PosicaoTela <> 0)
        '---
        If varParametros.Audio = 0 Then 'seleciona o tipo de audio autofalante interno ou placasom
            rad_autofalanteinterno.Checked = True
            txtWav.Enabled = False
            cmdArquivoAudio.Enabled = False
        ElseIf varParametros.Audio = 1 Then
            rad_placasom.Checked = True
            txtWav.Enabled = True
            cmdArquivoAudio.Enabled = True
        End If
        ' Any nonzero recording type, not only 1, selects rad_Linhaentr.
        If varParametros.TipoGravacao = 0 Then
            rad_microfone.Checked = True
        Else
            rad_Linhaentr.Checked = True
        End If

        ' Repeats the checkbox assignment and also sets the password field's enabled state
        ' directly, matching what the chkSenhaPABX CheckedChanged handler does.
        If varParametros.UtilizarSenhaDiscagem Then  'utiliza senhar p discagem
            chkSenhaPABX.Checked = True
            txtSenhaPABX.Enabled = True
        Else
            chkSenhaPABX.Checked = False
            txtSenhaPABX.Enabled = False
        End If

        ' 0 selects TCP/IP and 1 selects URL; every other value, including negatives, falls to the
        ' text option.
        If varParametros.TipoIntegracao = 0 Then 'seleciona o tipo de integração
            Rad_tcpip.Checked = True
        ElseIf varParametros.TipoIntegracao = 1 Then
            Rad_url.Checked = True
        Else
            Rad_txt.Checked = True
        End If
        '----Tela de interface com o usuario
        If varParametros.TelaUsuario = 0 Then
            chk_telapadrão.Checked = True
        ElseIf varParametros.TelaUsuario = 1 Then
            chk_telaagendav.Checked = True
        Else
            chk_telaagendah.Checked = True
        End If
        '---- Pop-up Contato
        If varParametros.PopUP = 0 Then
            chkPopUP.Checked = False
        ElseIf varParametros.PopUP = 1 Then
            chkPopUP.Checked = True
        Else
            chkPopUP.Checked = False
        End If
        '----- POP-UP PowerDialing
        If varParametros.PowerDialing = 0 Then
            chkPowerDialing.Checked = False
        ElseIf varParametros.PowerDialing = 1 Then
            chkPowerDialing.Checked = chkPowerDialing.Enabled
        Else
            chkPowerDialing.Checked = False
        End If

        '----- Qualificar
        If varParametros.Qualificar = 0 Then
            chkQualificar.Checked = False
        ElseIf varParametros.Qualificar = 1 Then
            chkQualificar.Checked = True
        Else
            chkQualificar.Checked = True
        End If

        '----- Qualificar Internas
        If varParametros.QualificarInternas = 0 Then
            chkQualificarInternas.Checked = False
        ElseIf varParametros.QualificarInternas = 1 Then
            chkQualificarInternas.Checked = True
        Else
            chkQualificarInternas.Checked = False
        End If

        '----- Qualificar Fechar
        If varParametros.QualificarFechar = 0 Then
            chkQualificarFechar.Checked = False
        ElseIf varParametros.QualificarFechar = 1 Then
            chkQualificarFechar.Checked = True
        Else
            chkQualificarFechar.Checked = True
        End If

        '----- Re-posicionar Tela
        If varParametros.PosicaoTela Then
            chkPosicaoTela.Checked = True
        ElseIf varParametros.PosicaoTela = 1 Then
            chkPosicaoTela.Checked = False
        End If

        ' Both audio plug-in flags are tested as Booleans, and a zero flag leaves its box in the
        ' designer state. Checking either box unchecks the other through their handlers, and
        ' chkNAudio is applied second, so when both flags are nonzero the form loads with only
        ' chkNAudio checked.
        If varParametros.AudioPlugInWindows Then
            chkAudioWindows.Checked = True
        ElseIf varParametros.AudioPlugInWindows = 1 Then
            chkAudioWindows.Checked = False
        End If

        If varParametros.AudioNAudio Then
            chkNAudio.Checked = True
        ElseIf varParametros.AudioNAudio = 1 Then
            chkNAudio.Checked = False
        End If

        ' Any nonzero AtivarLOG checks the logging box, and 0 clears it.
        If varParametros.AtivarLOG Then
            chkAtivarLOG.Checked = True
        ElseIf varParametros.AtivarLOG = 0 Then
            chkAtivarLOG.Checked = False
        End If

        sldGravacao.Value = varParametros.NivelGravacao
        ' Drops this method's reference to the settings object once every value has been copied
        ' into the controls.
        varParametros = Nothing
        '---------------------------------------------------------------------- DESABILITA CAMPOS NAO LICENCIADO
        '--- PORTA INTEGRAÇÃO
        txtPortaPowerDialing.Enabled = varCliente.KitIntegracao
        If txtPortaPowerDialing.Enabled = False Then txtPortaPowerDialing.Text = ""
        '---- OUTROS PARAMETROS
        '----------------------------------------------------------------------
    End Sub

    ''' <summary>
    ''' Carries no Handles clause. The btngravar.Click event in this class is wired to
    ''' btngravar_Click_1, which does the same copy plus WEB module normalisation and the extra
    ''' flags.
    ''' </summary>
    Private Sub btngravar_Click(sender As Object, e As EventArgs)
        Dim varParametros As New clsParametros
        '--- Servidor 
        varParametros.IPPhoenixServer = Me.txtIPPhoenixServer.Text
        varParametros.PortaPhoenixServer = txtPortaPhoenixServer.Text
        '--- PABX
        varParametros.Ramal = txtRamal.Text
        varParametros.LinhaExterna = txtLinhaExterna.Text
        varParametros.Retencao = txtRetencao.Text
        varParametros.Captura = txtCaptura.Text
        varParametros.Rota = txtRota.Text
        varParametros.SenhaDiscagemPABX = txtSenhaPABX.Text
        '--- Audio
        varParametros.ArquivoAudio = txtWav.Text
        '---
        varParametros.PortaIntegracao = Val(Me.txtPortaIntegracao.Text)
        ' SelectedIndex is -1 when no device is chosen, and that -1 is stored as is.
        varParametros.DispositivoAudio = dspaudio.SelectedIndex
        varParametros.URLIntegracao = txtURL.Text
        varParametros.TmpLinha = txtTmpLinha.Text
        varParametros.SempreVisivel = chkSempreVisivel.Checked
        varParametros.PabxRotaAuto = chkRota.Checked
        varParametros.AtendimentoAutomatico = chkAtendimentoAutomatico.Checked
        varParametros.CapturaChamada = chk_bloqueiocaptura.Checked
        varParametros.SolicitarPausa = chk_solicperm.Checked
        varParametros.AlertaFilaEspera = chkAlertaFilaEspera.Checked
        varParametros.AgentePausa = Chk_bloqueotransfer.Checked
        varParametros.UtilizarSenhaDiscagem = chkSenhaPABX.Checked
        varParametros.NivelGravacao = sldGravacao.Value
        varParametros.RetornoLigacaoAbandonada = chkretornoligacao.Checked
        varParametros.PausaLogin = Chk_pausaLogin.Checked
        varParametros.PrimeiroPlano = chkPrimeiroPlano.Checked
        varParametros.SenhaBanco = txtSenhaBANCO.Text
        varParametros.ModuloWEB = txtModuloWEB.Text
        ' CInt of a checked box yields -1 in Visual Basic, not 1; PopUP is rewritten as 1 or 0
        ' near the end of this method.
        varParametros.PopUP = CInt(chkPopUP.Checked)
        varParametros.PowerDialing = CInt(chkPowerDialing.Checked)
        '---
        If rad_placasom.Checked Then
            ' Checks the WAV path only when the sound card is selected, using the same rules as
            ' btngravar_Click_1.
            If (Trim(Me.txtWav.Text) <> "") And (Trim(Me.txtWav.Text) <> "\") And (Trim(Me.txtWav.Text) <> ":") Then
                If Trim(Dir(Trim(Me.txtWav.Text))) = "" Then
                    MsgBox(PARAMETROS_MSG_dspaudio, MsgBoxStyle.Exclamation, "Validação de Dados")
                End If
            Else
                MsgBox(PARAMETROS_MSG_Confarqaudio, MsgBoxStyle.Exclamation, "Validação de Dados")
            End If
        End If
        '---
        If (chkSenhaPABX.Checked = True) And txtSenhaPABX.Text.Trim.Length < 1 Then
            MsgBox(PARAMETROS_MSG_text_SenhaPABX, MsgBoxStyle.Exclamation, "Validação de Dados")
        ElseIf MsgBox(PARAMETROS_MSG_Confparametros, MsgBoxStyle.Question + _
                      MsgBoxStyle.YesNo, "Confirmação") = MsgBoxResult.No Then
            Exit Sub
        Else
            Me.Dispose()
        End If

        '----- Controla a Tela
        If rad_autofalanteinterno.Checked Then
            varParametros.Audio = 0
            Me.txtWav.Enabled = True
            Me.cmdArquivoAudio.Enabled = False

        ElseIf rad_placasom.Checked Then
            varParametros.Audio = 1
            Me.txtWav.Enabled = False
            Me.cmdArquivoAudio.Enabled = True
        End If

        If rad_microfone.Checked Then
            varParametros.TipoGravacao = 0
        ElseIf rad_Linhaentr.Checked Then
            varParametros.TipoGravacao = 1
        End If
        '---
        If varParametros.UtilizarSenhaDiscagem Then
            Me.chkSenhaPABX.Checked = True
            Me.txtSenhaPABX.Enabled = True
        Else
            Me.chkSenhaPABX.Checked = False
            Me.txtSenhaPABX.Enabled = False
        End If

        '--- Tipo de Integração c/ o Host
        If Rad_tcpip.Checked Then
            varParametros.TipoIntegracao = 0
        ElseIf Rad_url.Checked Then
            varParametros.TipoIntegracao = 1
        ElseIf Rad_txt.Checked Then
            varParametros.TipoIntegracao = 2
        End If
        '---- Tela Original ou Agenda de Contatos
        If chk_telapadrão.Checked Then
            varParametros.TelaUsuario = 0
        ElseIf chk_telaagendav.Checked Then
            varParametros.TelaUsuario = 1
        ElseIf chk_telaagendah.Checked Then
            varParametros.TelaUsuario = 2
        End If
        '---- Pop-Up de contatos
        If chkPopUP.Checked Then
            varParametros.PopUP = 1
        Else
            varParametros.PopUP = 0
        End If
        '---- Nivel de Gravação de Audio
        varParametros.NivelGravacao = sldGravacao.Value
        varParametros = Nothing
    End Sub

    Private Sub btncancela_Click(sender As Object, e As EventArgs)
        ' Disposes the form without writing anything; the btncancela.Click event itself is handled
        ' by btncancela_Click_1.
        Me.Dispose()
    End Sub

    Private Sub Textipserv_GotFocus(sender As Object, e As EventArgs) Handles txtIPPhoenixServer.GotFocus
        ' Selecting the whole address on focus lets a new address be typed over the old one.
        txtIPPhoenixServer.SelectAll()
    End Sub

    Private Sub btnabrir_Click(sender As Object, e As EventArgs) Handles cmdArquivoAudio.Click
        ' Only an OK result replaces the path; cancelling the dialog keeps the current text.
        If OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            txtWav.Text = OpenFileDialog1.FileName
        End If
    End Sub

    Private Sub Textramallocal_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtRamal.KeyPress
        ' IsNumeric on a single character accepts digits, and every other key except Backspace is
        ' swallowed by setting Handled. The same filter guards txtPortaPhoenixServer,
        ' txtPortaIntegracao, txtTmpLinha, txtLinhaExterna, txtRetencao, txtCaptura and txtRota
        ' below.
        If Not IsNumeric(e.KeyChar) And Not e.KeyChar = vbBack Then
            e.Handled = True
        End If
    End Sub

    Private Sub text_SenhaPABX_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtSenhaPABX.KeyPress

    End Sub

    Private Sub CheckBoxsenhaparadiscagem_CheckedChanged(sender As Object, e As EventArgs) Handles chkSenhaPABX.CheckedChanged
        ' Keeps the password field editable only while the option is checked; this also fires
        ' during Load when the stored flag is applied.
        If chkSenhaPABX.Checked = False Then
            txtSenhaPABX.Enabled = False
        Else
            txtSenhaPABX.Enabled = True
        End If
    End Sub

    Private Sub autofalanteinterno_CheckedChanged(sender As Object, e As EventArgs) Handles rad_autofalanteinterno.CheckedChanged
        ' Checking the internal speaker disables the WAV path and browse button; when the sound
        ' card radio is chosen, this radio unchecks and they are enabled again.
        If rad_autofalanteinterno.Checked = True Then
            txtWav.Enabled = False
            cmdArquivoAudio.Enabled = False
        Else
            txtWav.Enabled = True
            cmdArquivoAudio.Enabled = True
        End If
    End Sub

    Private Sub Textportaserv_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtPortaPhoenixServer.KeyPress
        If Not IsNumeric(e.KeyChar) And Not e.KeyChar = vbBack Then
            e.Handled = True
        End If
    End Sub

    Private Sub Textporta_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtPortaIntegracao.KeyPress
        If Not IsNumeric(e.KeyChar) And Not e.KeyChar = vbBack Then
            e.Handled = True
        End If
    End Sub

    Private Sub Textaguardlinha_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtTmpLinha.KeyPress
        If Not IsNumeric(e.KeyChar) And Not e.KeyChar = vbBack Then
            e.Handled = True
        End If
    End Sub

    Private Sub Textlinhaext_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtLinhaExterna.KeyPress
        If Not IsNumeric(e.KeyChar) And Not e.KeyChar = vbBack Then
            e.Handled = True
        End If
    End Sub

    Private Sub Textretencao_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtRetencao.KeyPress
        If Not IsNumeric(e.KeyChar) And Not e.KeyChar = vbBack Then
            e.Handled = True
        End If
    End Sub

    Private Sub Textcapitura_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtCaptura.KeyPress
        If Not IsNumeric(e.KeyChar) And Not e.KeyChar = vbBack Then
            e.Handled = True
        End If
    End Sub

    Private Sub TextBoxrota_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtRota.KeyPress
        If Not IsNumeric(e.KeyChar) And Not e.KeyChar = vbBack Then
            e.Handled = True
        End If
    End Sub

    Private Sub btngravar_GotFocus(sender As Object, e As EventArgs)

    End Sub

    Private Sub Arqwav_GotFocus(sender As Object, e As EventArgs) Handles Arqwav.GotFocus

    End Sub

    Private Sub Textarqwav_GotFocus(sender As Object, e As EventArgs) Handles txtWav.GotFocus
        ' Selecting all text on focus lets a new path replace the old one in one step.
        txtWav.SelectAll()
    End Sub

    Private Sub ParâmetrosPABX_Enter(sender As Object, e As EventArgs) Handles fraPABX.Enter

    End Sub

    Private Sub text_SenhaPABX_TextChanged(sender As Object, e As EventArgs) Handles txtSenhaPABX.TextChanged
        ' Setting the mask on every change means the password appears as asterisks as soon as any
        ' text is present, including the stored value placed there during Load.
        txtSenhaPABX.PasswordChar = "*"

    End Sub


    Private Sub txtPortaIntegracao_TextChanged(sender As Object, e As EventArgs) Handles txtPortaIntegracao.TextChanged

    End Sub


    Private Sub txtModuloWEB_GotFocus(sender As Object, e As EventArgs) Handles txtModuloWEB.GotFocus

        If txtModuloWEB.Text = "" And txtIPPhoenixServer.Text <> "" Then
            txtModuloWEB.Text = "http://" & txtIPPhoenixServer.Text & "/"
        End If
    End Sub

    Private Sub txtPortaPhoenixServer_TextChanged(sender As Object, e As EventArgs) Handles txtPortaPhoenixServer.TextChanged

    End Sub

    Private Sub txtIPPhoenixServer_LostFocus(sender As Object, e As EventArgs) Handles txtIPPhoenixServer.LostFocus
        ' Applies the same default when leaving the IP field, so the suggestion appears without
        ' visiting the WEB module field.
        If txtModuloWEB.Text = "" And txtIPPhoenixServer.Text <> "" Then
            txtModuloWEB.Text = "http://" & txtIPPhoenixServer.Text & "/"
        End If
    End Sub

    Private Sub txtIPPhoenixServer_TextChanged(sender As Object, e As EventArgs) Handles txtIPPhoenixServer.TextChanged

    End Sub

    Private Sub chk_telapadrão_CheckedChanged(sender As Object, e As EventArgs) Handles chk_telapadrão.CheckedChanged

    End Sub

    Private Sub chk_telaagendav_CheckedChanged(sender As Object, e As EventArgs) Handles chk_telaagendav.CheckedChanged

    End Sub

    Private Sub chkAlertaFilaEspera_CheckedChanged(sender As Object, e As EventArgs) Handles chkAlertaFilaEspera.CheckedChanged

    End Sub

    Private Sub chkPopUP_CheckedChanged(sender As Object, e As EventArgs) Handles chkPopUP.CheckedChanged

    End Sub

    Private Sub chkAtendimentoAutomatico_CheckedChanged(sender As Object, e As EventArgs) Handles chkAtendimentoAutomatico.CheckedChanged

    End Sub

    Private Sub btncancela_Click_1(sender As Object, e As EventArgs) Handles btncancela.Click
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' Copies every control into a new clsParametros through its property setters, normalises the
    ''' WEB module address, then validates and asks for confirmation. The property assignments and
    ''' the frmPrincipal.AtivarLOG update happen before the confirmation prompt.
    ''' </summary>
    Private Sub btngravar_Click_1(sender As Object, e As EventArgs) Handles btngravar.Click
        Dim varParametros As New clsParametros
        '--- Servidor 
        varParametros.IPPhoenixServer = Me.txtIPPhoenixServer.Text
        varParametros.PortaPhoenixServer = txtPortaPhoenixServer.Text
        '--- PABX
        varParametros.Ramal = txtRamal.Text
        varParametros.LinhaExterna = txtLinhaExterna.Text
        varParametros.Retencao = txtRetencao.Text
        varParametros.Captura = txtCaptura.Text
        varParametros.Rota = txtRota.Text
        varParametros.SenhaDiscagemPABX = txtSenhaPABX.Text
        '--- Audio
        varParametros.ArquivoAudio = txtWav.Text
        '---
        varParametros.PortaIntegracao = Val(Me.txtPortaIntegracao.Text)
        varParametros.DispositivoAudio = dspaudio.SelectedIndex
        varParametros.URLIntegracao = txtURL.Text
        varParametros.TmpLinha = txtTmpLinha.Text
        varParametros.SempreVisivel = chkSempreVisivel.Checked
        varParametros.PabxRotaAuto = chkRota.Checked
        varParametros.AtendimentoAutomatico = chkAtendimentoAutomatico.Checked
        varParametros.CapturaChamada = chk_bloqueiocaptura.Checked
        varParametros.SolicitarPausa = chk_solicperm.Checked
        varParametros.AlertaFilaEspera = chkAlertaFilaEspera.Checked
        varParametros.AgentePausa = Chk_bloqueotransfer.Checked
        varParametros.UtilizarSenhaDiscagem = chkSenhaPABX.Checked
        varParametros.NivelGravacao = sldGravacao.Value
        varParametros.RetornoLigacaoAbandonada = chkretornoligacao.Checked
        varParametros.PausaLogin = Chk_pausaLogin.Checked
        varParametros.PrimeiroPlano = chkPrimeiroPlano.Checked
        varParametros.SenhaBanco = txtSenhaBANCO.Text

        '----- Verificando Módulo WEB
        Dim pos As Integer = InStrRev(txtModuloWEB.Text, "/") 'identifica a ultima barrar da url digitada 
        If Strings.Right(txtModuloWEB.Text, 1) <> "/" Then
            If Strings.Right(txtModuloWEB.Text, Len(txtIPPhoenixServer.Text)) <> txtIPPhoenixServer.Text Then
                If pos < Len(txtModuloWEB.Text) Then
                    txtModuloWEB.Text = Strings.Left(txtModuloWEB.Text, pos)
                End If
            Else
                txtModuloWEB.Text = "http://" & txtIPPhoenixServer.Text & "/"
            End If
        End If
        '-----
        varParametros.ModuloWEB = txtModuloWEB.Text
        ' CInt(True) is -1, so these flags hold -1 or 0 for now. PopUP, PowerDialing, Qualificar,
        ' QualificarInternas and QualificarFechar are rewritten as 1 or 0 after confirmation,
        ' while PosicaoTela and AudioPlugInWindows keep -1 for a checked box, which Load still
        ' reads as checked.
        varParametros.PopUP = CInt(chkPopUP.Checked)
        varParametros.Qualificar = CInt(chkQualificar.Checked)
        varParametros.PowerDialing = CInt(chkPowerDialing.Checked)
        varParametros.QualificarInternas = CInt(chkQualificarInternas.Checked)
        varParametros.QualificarFechar = CInt(chkQualificarFechar.Checked)
        varParametros.PosicaoTela = CInt(chkPosicaoTela.Checked)
        varParametros.AudioPlugInWindows = CInt(chkAudioWindows.Checked)
        ' IIf yields 1 or 0 for these two flags, and the nonzero test below switches logging on
        ' the main form right away.
        varParametros.AudioNAudio = IIf(chkNAudio.Checked, 1, 0)
        varParametros.AtivarLOG = IIf(chkAtivarLOG.Checked, 1, 0)
        frmPrincipal.AtivarLOG = (varParametros.AtivarLOG <> 0)
        '---
        If rad_placasom.Checked Then
            ' With the sound card selected, a path that is blank or only a backslash or colon
            ' shows PARAMETROS_MSG_Confarqaudio, and a path for which Dir returns nothing shows
            ' PARAMETROS_MSG_dspaudio. Neither warning stops the save.
            If (Trim(Me.txtWav.Text) <> "") And (Trim(Me.txtWav.Text) <> "\") And (Trim(Me.txtWav.Text) <> ":") Then
                If Trim(Dir(Trim(Me.txtWav.Text))) = "" Then
                    MsgBox(PARAMETROS_MSG_dspaudio, MsgBoxStyle.Exclamation, "Validação de Dados")
                End If
            Else
                MsgBox(PARAMETROS_MSG_Confarqaudio, MsgBoxStyle.Exclamation, "Validação de Dados")
            End If
        End If
        '---
        If (chkSenhaPABX.Checked = True) And txtSenhaPABX.Text.Trim.Length < 1 Then
            ' A checked password option with a blank or whitespace-only password stops the save
            ' after the warning and leaves the form open for correction.
            MsgBox(PARAMETROS_MSG_text_SenhaPABX, MsgBoxStyle.Exclamation, "Validação de Dados")
            Exit Sub
        ElseIf MsgBox(PARAMETROS_MSG_Confparametros, MsgBoxStyle.Question + _
                      MsgBoxStyle.YesNo, "Confirmação") = MsgBoxResult.No Then
            ' Answering No to the confirmation also leaves the form open with its edits.
            Exit Sub
        Else
            ' Dispose does not end this method; the remaining steps still run and finish filling
            ' varParametros.
            Me.Dispose()
        End If

        '----- ALTERA POSIÇÃO TELA PRINCIPAL
        If chkPosicaoTela.Checked Then
            ' Centres the main form in the screen working area; with a working height of 1040 and
            ' a form height of 600, Top becomes 520 - 300 = 220.
            frmPrincipal.Top = My.Computer.Screen.WorkingArea.Height / 2 - frmPrincipal.Height / 2
            frmPrincipal.Left = My.Computer.Screen.WorkingArea.Width / 2 - frmPrincipal.Width / 2
        End If

        '----- Controla a Tela
        If rad_autofalanteinterno.Checked Then
            ' Audio becomes 0 for the internal speaker or 1 for the sound card; with neither radio
            ' checked, it is left unassigned.
            varParametros.Audio = 0
            Me.txtWav.Enabled = True
            Me.cmdArquivoAudio.Enabled = False

        ElseIf rad_placasom.Checked Then
            varParametros.Audio = 1
            Me.txtWav.Enabled = False
            Me.cmdArquivoAudio.Enabled = True
        End If

        If rad_microfone.Checked Then
            ' TipoGravacao 0 maps back to rad_microfone on load, and any nonzero value maps to
            ' rad_Linhaentr.
            varParametros.TipoGravacao = 0
        ElseIf rad_Linhaentr.Checked Then
            varParametros.TipoGravacao = 1
        End If
        '---
        If varParametros.UtilizarSenhaDiscagem Then
            Me.chkSenhaPABX.Checked = True
            Me.txtSenhaPABX.Enabled = True
        Else
            Me.chkSenhaPABX.Checked = False
            Me.txtSenhaPABX.Enabled = False
        End If

        '--- Tipo de Integração c/ o Host
        If Rad_tcpip.Checked Then
            ' Integration types 0, 1 and 2 follow the radio order used on load, where any value
            ' above 1 maps back to the text option.
            varParametros.TipoIntegracao = 0
        ElseIf Rad_url.Checked Then
            varParametros.TipoIntegracao = 1
        ElseIf Rad_txt.Checked Then
            varParametros.TipoIntegracao = 2
        End If
        '---- Tela Original ou Agenda de Contatos
        If chk_telapadrão.Checked Then
            varParametros.TelaUsuario = 0
        ElseIf chk_telaagendav.Checked Then
            varParametros.TelaUsuario = 1
        ElseIf chk_telaagendah.Checked Then
            varParametros.TelaUsuario = 2
        End If
        '---- Pop-Up de contatos
        If chkPopUP.Checked Then
            ' Rewrites the -1 produced by CInt above as 1, the exact value that the Pop-up block
            ' in Load looks for; the PowerDialing and QualificarInternas blocks below do the same.
            varParametros.PopUP = 1
        Else
            varParametros.PopUP = 0
        End If
        '----- POP-UP PowerDialing
        If chkPowerDialing.Checked Then
            varParametros.PowerDialing = 1
        Else
            varParametros.PowerDialing = 0
        End If
        '----- Qualificar
        If chkQualificar.Checked Then
            varParametros.Qualificar = 1
        Else
            varParametros.Qualificar = 0
        End If
        '---- Qualificar Internas
        If chkQualificarInternas.Checked Then
            varParametros.QualificarInternas = 1
        Else
            varParametros.QualificarInternas = 0
        End If
        '---- Qualificar Fechar
        If chkQualificarFechar.Checked Then
            varParametros.QualificarFechar = 1
        Else
            varParametros.QualificarFechar = 0
        End If
        '---- Nivel de Gravação de Audio
        varParametros.NivelGravacao = sldGravacao.Value
        ' frmPrincipal.btnabandonadas is enabled or disabled to match RetornoLigacaoAbandonada
        ' straight away.
        frmPrincipal.btnabandonadas.Enabled = varParametros.RetornoLigacaoAbandonada
        varParametros = Nothing
        Me.Dispose()

    End Sub

    Private Sub txtModuloWEB_LostFocus(sender As Object, e As EventArgs) Handles txtModuloWEB.LostFocus
        If Trim(txtModuloWEB.Text) <> "" Then
            If Strings.Left(Strings.Right(txtModuloWEB.Text, 4), 1) <> "." Then
                If Strings.Right(txtModuloWEB.Text, 1) <> "/" Then txtModuloWEB.Text = txtModuloWEB.Text & "/"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Backing field for the Tela property; it stays Nothing until a caller sets Tela.
    ''' </summary>
    Private NomeTela As String
    Public Property Tela() As String
        Get
            Return NomeTela
        End Get
        Set(ByVal value As String)
            NomeTela = value
        End Set
    End Property

    Private Sub chkPosicaoTela_CheckedChanged(sender As Object, e As EventArgs) Handles chkPosicaoTela.CheckedChanged

    End Sub

    Private Sub chkQualificarFechar_CheckedChanged(sender As Object, e As EventArgs) Handles chkQualificarFechar.CheckedChanged
        ' Checking a Qualificar sub-option forces the main Qualificar box on, so a checked
        ' sub-option always comes with a checked chkQualificar.
        If chkQualificarFechar.Checked Then chkQualificar.Checked = True
    End Sub

    Private Sub chkQualificarInternas_CheckedChanged(sender As Object, e As EventArgs) Handles chkQualificarInternas.CheckedChanged
        If chkQualificarInternas.Checked Then chkQualificar.Checked = True
    End Sub

    Private Sub chkQualificar_CheckedChanged(sender As Object, e As EventArgs) Handles chkQualificar.CheckedChanged
        ' Unchecking Qualificar clears both sub-options, which enforces the same rule from the
        ' other side; checking it alone changes neither sub-option.
        If chkQualificar.Checked = False Then
            chkQualificarInternas.Checked = False
            chkQualificarFechar.Checked = False
        End If
    End Sub

    Private Sub chkPowerDialing_CheckedChanged(sender As Object, e As EventArgs) Handles chkPowerDialing.CheckedChanged

    End Sub

    Private Sub txtTmpLinha_TextChanged(sender As Object, e As EventArgs) Handles txtTmpLinha.TextChanged

    End Sub

    Private Sub chk_bloqueiocaptura_CheckedChanged(sender As Object, e As EventArgs) Handles chk_bloqueiocaptura.CheckedChanged

    End Sub

    Private Sub rad_Linhaentr_CheckedChanged(sender As Object, e As EventArgs) Handles rad_Linhaentr.CheckedChanged

    End Sub

    Private Sub sldGravacao_Scroll(sender As Object, e As EventArgs) Handles sldGravacao.Scroll

    End Sub

    Private Sub Rad_url_CheckedChanged(sender As Object, e As EventArgs) Handles Rad_url.CheckedChanged

    End Sub

    Private Sub btnlicenca_Click(sender As Object, e As EventArgs) Handles btnlicenca.Click
        ' The settings form is hidden while frmSplash is shown through MostraDialogo, and it
        ' reappears when that call returns.
        Me.Hide()
        MostraDialogo(frmSplash)
        Me.Show()
    End Sub

    Private Sub chkIntegraHost_CheckedChanged(sender As Object, e As EventArgs) Handles chkIntegraHost.CheckedChanged

    End Sub

    Private Sub txtPortaPowerDialing_TextChanged(sender As Object, e As EventArgs) Handles txtPortaPowerDialing.TextChanged

    End Sub

    Private Sub chkAudioWindows_CheckedChanged(sender As Object, e As EventArgs) Handles chkAudioWindows.CheckedChanged
        ' The two audio plug-in boxes exclude each other: checking one clears the other, while
        ' clearing one leaves the other as it is.
        If chkAudioWindows.Checked Then chkNAudio.Checked = False
    End Sub

    Private Sub chkNAudio_CheckedChanged(sender As Object, e As EventArgs) Handles chkNAudio.CheckedChanged
        If chkNAudio.Checked Then chkAudioWindows.Checked = False
    End Sub

    Private Sub chkAtivarLOG_CheckedChanged(sender As Object, e As EventArgs) Handles chkAtivarLOG.CheckedChanged

    End Sub
End Class
