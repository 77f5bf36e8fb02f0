Imports NAudio.CoreAudioApi
Imports NAudio.Wave
''' <summary>
''' Dialog for choosing the recording reason. Every path that starts a recording stores the reason
''' code, reason text, note and start time in varCliente.
''' </summary>
Public Class frmMotivoGravacao
    Dim mdtmInicio As Date

    Private Sub frmgravacao_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles Me.DoubleClick
        ' Double-clicking the form starts a recording the same way cmdgravar does; sender and args
        ' are not used.
        cmdgravar_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Runs however the dialog closes, so the main window's record-call button is always enabled
    ''' again.
    ''' </summary>
    Private Sub frmMotivoGravacao_FormClosed(sender As Object, _
    ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        '------------------------------------------------------------------------------------------------
        ' Objetivo: Reabilitar o botão de registro de ligação no formulário principal
        ' Parâmetros:
        ' Retorno :
        '------------------------------------------------------------------------------------------------
        frmPrincipal.Toolregistrar_ligacao.Enabled = True

    End Sub

    Private Sub frmMotivoGravacao_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '------------------------------------------------------------------------------------------------
        ' Objetivo: carregar os textos dos rótulos de acordo com o idioma configurado
        ' Parâmetros:
        ' Retorno :
        '------------------------------------------------------------------------------------------------
        Idomagravacao()
        '---------------------------------------------------------------------------------------------------------------------------
        '----Alterar Icones nas abas conforme IDIOMA------
        tabMotivo.Text = GRAVACAO_TITULO
        ' These texts are global values read after Idomagravacao has run above, so they follow the
        ' configured language.
        lblmotivo.Text = GRAVACAO_ROT_TITULO
        lblobs.Text = GRAVACAO_ROT_OBSERVACAO
        lblsair.Text = GRAVACAO_ROT_SAIR
        lblgravar.Text = GRAVACAO_ROT_TITULO_GRAVAR
        lblregistrar.Text = GRAVACAO_ROT_TITULO_REGISTRAR
        '-----------------------------------------------------

        '--- Reconciliar o tooltip dos botões ---
        Dim objTooltip As New ToolTip()
        ' In milliseconds: a tip appears 150 after hovering and hides after 1000.
        objTooltip.AutoPopDelay = 1000
        objTooltip.InitialDelay = 150
        objTooltip.ReshowDelay = 250
        objTooltip.ShowAlways = True

        objTooltip.SetToolTip(Me.cmdsair, GRAVACAO_TIP_cmdsairr)
        objTooltip.SetToolTip(Me.cmdgravar, GRAVACAO_TIP_cmdgravarr)
        objTooltip.SetToolTip(Me.cmdRegistrar, GRAVACAO_TIP_cmdRegistrar)
        objTooltip.SetToolTip(Me.lsvMotivos, GRAVACAO_TIP_lsvMotivos)
        objTooltip.SetToolTip(Me.txtobs, GRAVACAO_TIP_txtobs)
        '------------------------------------------------------------------------------

        Dim tmpMotivo As stcMotivo
        Dim itmLista As ListViewItem

        mdtmInicio = Now

        lsvMotivos.Items.Clear()

        For Each tmpMotivo In varCliente.MotivoGravacaoAudio

            ' The key is the code as text and the visible text is the description; the code is
            ' also kept in Tag for the clicks below.
            itmLista = lsvMotivos.Items.Add(CStr(tmpMotivo.Cod), tmpMotivo.Desc, "")
            itmLista.Tag = tmpMotivo.Cod

        Next tmpMotivo

        ' The first reason starts selected, so Gravar works without a click; an empty list leaves
        ' nothing selected.
        If lsvMotivos.Items.Count > 0 Then lsvMotivos.Items(0).Selected = True

    End Sub

    Private Sub lsvMotivos_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lsvMotivos.ColumnClick
        '------------------------------------------------------------------------------------------------
        ' Objetivo: Alternar a ordenação da lista ao clicar na coluna
        ' Parâmetros:
        ' Retorno : 
        '------------------------------------------------------------------------------------------------

        If lsvMotivos.Sorting = SortOrder.Ascending Then
            ' Sorting orders the items by their text, the description; each item's Tag keeps its
            ' code.
            lsvMotivos.Sorting = SortOrder.Descending
        Else
            lsvMotivos.Sorting = SortOrder.Ascending
        End If

    End Sub

    Private Sub cmdsair_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdsair.Click
        '------------------------------------------------------------------------------------------------
        ' Objetivo: Botão para fechar form e desabilitar a gravação antes da iniciação da gravação
        ' Parâmetros:
        ' Retorno : 
        '------------------------------------------------------------------------------------------------

        frmPrincipal.Toolregistrar_ligacao.Checked = False

        Me.Dispose()

    End Sub

    Private Sub cmdgravar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdgravar.Click
        '------------------------------------------------------------------------------------------------
        ' Objetivo: Botão de gravar com observação, definir valores dos parametros de gravação de audio
        '           e solicitar o início da gravação
        ' Parâmetros:
        ' Retorno : 
        '------------------------------------------------------------------------------------------------

        ' Inicia a gravação com observação

        Dim objAudio As clsMixer

        If lsvMotivos.SelectedItems Is Nothing = False Then 'Verifica se o valor da lista é nulo diferente do item selecionado na lista

            objAudio = New clsMixer

            If lsvMotivos.SelectedItems.Count > 0 Then 'Verifica se a quantidade de itens selecionados é maior que zero

                varCliente.CodMotivoGravacao = CInt(lsvMotivos.SelectedItems.Item(0).Tag)
                varCliente.DescMotivoGravacao = lsvMotivos.SelectedItems.Item(0).Text

            Else

                ' With no selection the recording is stored as code 0 with the text "Gravação
                ' Manual".
                varCliente.CodMotivoGravacao = 0
                varCliente.DescMotivoGravacao = "Gravação Manual"

            End If

            frmPrincipal.GravacaoIniciar()

            Me.Visible = False ' esta linha não deve ser removida pois permite que o formulário desapareça mais rápido

            varCliente.ObservacaoGravacao = Trim(txtobs.Text)
            varCliente.HoraInicioGravacao = Now
        End If

        Me.Dispose()

    End Sub

    Private Sub cmdRegistrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRegistrar.Click
        '------------------------------------------------------------------------------------------------
        ' Objetivo: Botão de Inicia gravação sem observação
        ' Parâmetros:
        ' Retorno : 
        '------------------------------------------------------------------------------------------------
        Try

            ' Inicia a gravação sem observação

            If Not lsvMotivos.SelectedItems Is Nothing Then

                ' With no reason selected the attendant is warned and the form stays open.
                If lsvMotivos.SelectedItems.Count = 0 Then
                    MsgBox("Selecione o Motivo de Gravação!", MsgBoxStyle.Exclamation)
                    Exit Sub
                End If
                varCliente.CodMotivoGravacao = CInt(lsvMotivos.SelectedItems.Item(0).Tag)
                varCliente.DescMotivoGravacao = lsvMotivos.SelectedItems.Item(0).Text
                varCliente.ObservacaoGravacao = Trim(txtobs.Text)
                varCliente.HoraInicioGravacao = Now

                ' This only sends the recording packet; it does not call GravacaoIniciar.
                frmPrincipal.EnviaPacoteGravacaoAudio()
                frmPrincipal.Toolregistrar_ligacao.Checked = False

                Me.Dispose()

            End If

        Catch excGeral As Exception

        End Try

    End Sub

    Private Sub cmdsair_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdsair.Disposed
        ' Not while the form itself is being disposed (which disposes cmdsair): .NET ignores that
        ' second Dispose, Mono re-enters it without end.
        If Not Me.Disposing Then Me.Dispose()
    End Sub

    Private Sub btngravar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btngravar.Click

        ' Inicia a gravação com observação
        Dim objAudio As clsMixer

        Try

            ' With no reason selected the attendant is warned and the dialog stays open.
            If lsvMotivos.SelectedItems Is Nothing = True Then

                MsgBox("Selecione o Motivo de Gravação!", MsgBoxStyle.Exclamation)
                Exit Sub

            ElseIf lsvMotivos.SelectedItems.Count = 0 Then

                MsgBox("Selecione o Motivo de Gravação!", MsgBoxStyle.Exclamation)
                Exit Sub

            End If

            If lsvMotivos.SelectedItems Is Nothing = False Then

                ' A running automatic recording is stopped first, but only when the description
                ' equals exactly "Gravação Automática" and one of the two automatic flags is set.
                If frmPrincipal.prtDescMotivoGravacao = "Gravação Automática" Then

                    If frmPrincipal.prtGravaAutServico = True Or frmPrincipal.prtGravaAutAgente = True Then

                        frmPrincipal.FinalizarGravacao()

                    End If

                End If

                objAudio = New clsMixer

                frmPrincipal.GravacaoIniciar()

                Me.Visible = False ' esta linha não deve ser removida pois permite que o formulário desapareça mais rápido

                If lsvMotivos.SelectedItems.Count > 0 Then 'Verifica se a quantidade de itens selecionados é maior que zero

                    varCliente.CodMotivoGravacao = CInt(lsvMotivos.SelectedItems.Item(0).Tag)
                    varCliente.DescMotivoGravacao = lsvMotivos.SelectedItems.Item(0).Text

                Else

                    varCliente.CodMotivoGravacao = 0
                    varCliente.DescMotivoGravacao = "Gravação Manual"

                End If

                ' The main window receives the reason text that was just chosen.
                frmPrincipal.AlertaGravacao = varCliente.DescMotivoGravacao

                varCliente.ObservacaoGravacao = Trim(txtobs.Text)
                varCliente.HoraInicioGravacao = Now

                Me.Dispose()

            End If

        Catch excGeral As Exception

        End Try

    End Sub

    Private Sub btncancela_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btncancela.Click

        ' Clearing Tag and Checked returns the main window's record-call toggle to its off state.
        frmPrincipal.Toolregistrar_ligacao.Tag = ""
        frmPrincipal.Toolregistrar_ligacao.Checked = False
        Me.Dispose()

    End Sub

End Class
