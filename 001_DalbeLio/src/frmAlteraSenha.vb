''' <summary>
''' Password change form that checks the user's input, sends the new password to the server as a
''' delimited packet and handles the server's reply. The form's Tag sets the mode. "Alterar" first
''' requires the current password to match varCliente.Senha. "Cadastrar" skips that check and, once
''' the reply arrives, returns to frmLogin. The reply comes back through Retorno, separate from the
''' send.
''' </summary>
Public Class frmAlteraSenha

    ''' <summary>
    ''' Set from NSU() each time a request packet is built.
    ''' </summary>
    Private lngNSU As Long

    ''' <summary>
    ''' Passes the collection of reply fields on to RecebePacoteAtualizaSenha.
    ''' </summary>
    Private Sub Retorno(ByVal colPacote As Collection)
        RecebePacoteAtualizaSenha(colPacote)
    End Sub

    Private Sub frmAlteraSenha_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        If e.KeyCode = Keys.F2 Then
            'Salvar 
            AlteraSenha()
        ElseIf e.KeyCode = Keys.F12 Then
            'Sair 
            Me.Close()
        ElseIf e.KeyCode = Keys.Enter Then
            AlteraSenha()
        End If

    End Sub

    Private Sub frmAlteraSenha_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Idoma_senha()

        Me.Text = UCase(Logsistema_TITULO.ToString)
        rot_loginsistema.Text = Logsistema_rot_loginsistema
        lblUsuário.Text = Logsistema_rot_Usuário
        lblsenha.Text = Logsistema_rot_senha
        rot_Confsenha.Text = Logsistema_rot_Confsenha
        btnGravar.Text = Logsistema_rot_Grav
        btn_Cancelar.Text = Logsistema_rot_Cancelar

        Dim tool As New ToolTip()
        ' AutoPopDelay is in milliseconds, so each tip hides after one second.
        tool.AutoPopDelay = 1000
        tool.InitialDelay = 150
        tool.ReshowDelay = 250
        tool.ShowAlways = True

        tool.SetToolTip(txtSenhaAtual, Logsistema_TIP_txt_Usuario)
        tool.SetToolTip(txtNovaSenha, Logsistema_TIP_txt_Text_Senha)
        tool.SetToolTip(txtConfirmacao, Logsistema_TIP_txt_Confsenha)
        tool.SetToolTip(btnGravar, Logsistema_TIP_Grav)
        tool.SetToolTip(btn_Cancelar, Logsistema_TIP_Cancelar)

        ' All three password boxes are cleared on every load.
        txtNovaSenha.Text = ""
        txtConfirmacao.Text = ""
        txtSenhaAtual.Text = ""

    End Sub

    Private Sub btn_Cancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_Cancelar.Click
        Me.Dispose()
    End Sub

    Private Sub AlteraSenha()

        ' Only "Alterar" mode checks the current password; "Cadastrar" mode goes straight to the
        ' new-password rules.
        If Me.Tag = "Alterar" Then
            If txtSenhaAtual.Text <> varCliente.Senha Then
                MsgBox(Logsistema_MSG_senha, MsgBoxStyle.Exclamation)
                Call txtSenhaAtual.Focus()
                Exit Sub
            End If
        End If

        ' The semicolon is refused because it separates fields in the packet; a password such as
        ' "a;b" would split into an extra field.
        If Trim(txtNovaSenha.Text.Trim) = "" OrElse txtNovaSenha.Text.Contains(";") Then
            MsgBox(Logsistema_MSG_SenhaInvalida, MsgBoxStyle.Exclamation)
            Call txtNovaSenha.Focus()
            Exit Sub
        ElseIf txtNovaSenha.Text <> txtConfirmacao.Text Then
            MsgBox(Logsistema_MSG_Confsenha, MsgBoxStyle.Exclamation)
            Call txtNovaSenha.Focus()
            Exit Sub
        End If

        ' The form stays disabled only while EnviaPacote runs, because the reply is handled later
        ' by RecebePacoteAtualizaSenha.
        Me.Cursor = Cursors.WaitCursor
        Me.Enabled = False
        Call EnviaPacoteAtualizaSenha(varCliente.Apelido, txtConfirmacao.Text)
        Me.Cursor = Cursors.Default
        Me.Enabled = True

    End Sub

    Private Sub EnviaPacoteAtualizaSenha(ByVal strApelido As String, ByVal strNovaSenha As String)
        Dim strPacote As String
        lngNSU = NSU()
        ' With NSU 42, nickname "ana" and password "x1", the packet is ChrW(3) & "15;42;ana;x1;" &
        ' ChrW(7).
        strPacote = ChrW(3) & "15;" & lngNSU & ";" & _
                    strApelido & ";" & _
                    strNovaSenha & ";" & ChrW(7)
        Call EnviaPacote(strPacote)
    End Sub

    Sub RecebePacoteAtualizaSenha(ByVal colPacote As Collection)
        ' Collection indexes start at 1, so this is the third reply field; 1 means success.
        Select Case colPacote(3)
            Case 1
                ' Pacote OK 

                Me.Visible = False

                ' Updates the stored password, so a later "Alterar" check compares against the new
                ' value.
                varCliente.Senha = txtConfirmacao.Text

                MsgBox(Logsistema_MSG_SUCESSO, MsgBoxStyle.Information)

                ' In registration mode the new password is copied into the login form, and login
                ' starts at once.
                If Me.Tag = "Cadastrar" Then
                    frmLogin.txtSenha.Text = varCliente.Senha
                    frmLogin.Visible = True
                    Call frmLogin.Login()
                End If

            Case Else

                Me.Visible = False
                MsgBox(Logsistema_MSG_ERRO_ALTERACAO, MsgBoxStyle.Information)

                If Me.Tag = "Cadastrar" Then
                    frmLogin.Visible = True
                End If
        End Select
    End Sub

    Private Sub btnGravar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGravar.Click
        AlteraSenha()
    End Sub

    Private Sub txtSenhaAtual_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSenhaAtual.TextChanged

    End Sub
End Class
