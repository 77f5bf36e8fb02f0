Option Explicit On

Public Class frmLogin

#Region "Declarações"
    Private NomeTela As String
    Private lngNSU As Long
    Private Parametros As New clsParametros
#End Region

#Region "Rotinas"
    ''' <summary>
    ''' Handles the server's reply to a login request. Only a reply whose first item equals 1 is
    ''' processed, and its third item picks the outcome. A Nothing reply does nothing beyond the
    ''' optional log entry. Any exception is swallowed and is only recorded when logging is enabled.
    ''' </summary>
    Public Sub RecebePacoteLogin(ByVal colPacote As Collection)
        Try
            'Salva o log de eventos
            If Parametros.AtivarLOG Then
                LogStep("Login: " & Now, colPacote)
            End If

            'Subrotina para tratar o pacote de login
            If Not IsNothing(colPacote) Then
                ' Collection items are 1-based. Items 4 to 10 are read unconditionally on success,
                ' so an accepted reply must carry at least 10 items or the indexing throws and
                ' lands in the Catch.
                If colPacote(1) = 1 Then
                    Select Case colPacote(3)
                        Case 1 'Validado, pode logar
                            ' Status 1 (success) copies the trimmed typed credentials into the
                            ' shared client record before anything else, so later requests can use
                            ' them.
                            varCliente.Apelido = Trim(txtAgente.Text)
                            varCliente.Senha = Trim(txtSenha.Text)
                            varCliente.Grupo = Trim(txtGrupo.Text)

                            ' Items 11 to 14 are optional and each is guarded by Count. For
                            ' example, a 12-item reply sets SupervisorGrupo and E_SupervisorGrupo
                            ' but leaves Panasonic and Modelo untouched.
                            If colPacote.Count > 10 Then varCliente.SupervisorGrupo = colPacote(11)
                            If colPacote.Count > 11 Then varCliente.E_SupervisorGrupo = colPacote(12)
                            If colPacote.Count > 12 Then varCliente.Panasonic = colPacote(13)
                            If colPacote.Count > 13 Then varCliente.Modelo = colPacote(14)

                            ' The untrimmed agent and group are stored so the next start of the
                            ' form can prefill them from Parametros.
                            Parametros.LastLogin = txtAgente.Text
                            Parametros.LastGroup = txtGrupo.Text

                            varCliente.DDDLocal = Trim(colPacote(4))
                            varCliente.OperadoraPadrao = Trim(colPacote(5))
                            varCliente.CaminhoGravacaoAudio = IIf(Trim(colPacote(6)) = "\", Trim(colPacote(6)), Trim(colPacote(6)))
                            ' Forces a trailing backslash so file names can be appended directly.
                            ' For example, "C:\Rec" becomes "C:\Rec\", while "C:\Rec\" is kept.
                            If Strings.Right(varCliente.CaminhoGravacaoAudio, 1) <> "\" Then varCliente.CaminhoGravacaoAudio = varCliente.CaminhoGravacaoAudio + "\"
                            varCliente.CaminhoGravacaoPadrao = varCliente.CaminhoGravacaoAudio
                            If varCliente.CaminhoGravacaoAudio.Length > 0 Then
                                If Mid(varCliente.CaminhoGravacaoAudio, varCliente.CaminhoGravacaoAudio.Length) <> "\" Then varCliente.CaminhoGravacaoAudio = varCliente.CaminhoGravacaoAudio + "\"
                            Else
                                MsgBox(LOGIN_MSG_ValidarAudio, 64)
                            End If
                            varCliente.CodGrupo = Trim(colPacote(7))
                            varCliente.CodAgente = Trim(colPacote(8))
                            ' Only the exact text "1" enables automatic recording for the agent;
                            ' any other value gives False.
                            varCliente.GravaAutAgente = IIf(Trim(colPacote(9)) = "1", True, False)
                            varCliente.Matricula = Trim(colPacote(10))
                            ' Session clocks start from zero text in hh:mm:ss form.
                            varCliente.TempoRamal = "00:00:00"
                            varCliente.TempoPausa = "00:00:00"

                            Dim colPacoteNothing As Collection = Nothing
                            Dim colPacoteGravacaoAudio As Collection = Nothing
                            ' Requests the reason lists for productive pauses (packet type 14) and
                            ' for audio recording (type 17). Their replies are handled by
                            ' RecebePacoteMotivoPausaProdutiva and
                            ' RecebePacoteMotivoGravacaoAudio.
                            EnviaPacoteMotivoPausaProdutiva(colPacoteNothing)
                            EnviaPacoteMotivoGravacaoAudio(colPacoteGravacaoAudio)

                            ' RecebePacoteMotivoGravacaoAudio closes this form only when this flag
                            ' is already True. Closing the form while it is False ends the whole
                            ' application through the FormClosing handler.
                            varCliente.Autenticado = True

                            ' Shows the main form and starts its three timers; this form stays
                            ' open until the recording-reason reply arrives.
                            With frmPrincipal
                                .Show()
                                .WEB_VerInformacao(False, False, "") ' Seta a Informação Padrão de documentos
                                .Hora_data.Enabled = True
                                .TimerRelogio.Enabled = True
                                .tmrEspera.Enabled = True
                            End With

                        ' Status 2 (invalid information) restores the cursor and the button.
                        ' Unlike most other failures, it neither re-enables fraLogin nor calls
                        ' Show.
                        Case 2
                            Me.Cursor = Cursors.Default
                            Me.Enabled = True
                            btnLogin.Enabled = True
                            MsgBox(LOGIN_MSG_Informações_Inválida, MsgBoxStyle.Exclamation)
                            txtAgente.Focus()
                        ' Statuses 3 and 5 put the focus back on the group field; the other
                        ' failures use the agent field.
                        Case 3
                            Me.Cursor = Cursors.Default
                            fraLogin.Enabled = True
                            btnLogin.Enabled = True
                            Me.Show()
                            MsgBox(LOGIN_MSG_LoginErrado, MsgBoxStyle.Exclamation)
                            Me.Enabled = True
                            txtGrupo.Focus()
                        Case 4
                            Me.Cursor = Cursors.Default
                            fraLogin.Enabled = True
                            btnLogin.Enabled = True
                            Me.Show()
                            MsgBox(LOGIN_MSG_Login_Desativado, MsgBoxStyle.Exclamation)
                            Me.Enabled = True
                            txtAgente.Focus()
                        Case 5
                            Me.Cursor = Cursors.Default
                            fraLogin.Enabled = True
                            btnLogin.Enabled = True
                            Me.Show()
                            MsgBox(LOGIN_MSG_Horario_Login, MsgBoxStyle.Exclamation)
                            Me.Enabled = True
                            txtGrupo.Focus()
                        ' Status 6 (first login) keeps the raw, untrimmed agent and password text.
                        ' It then hides this form and opens the password dialog in "Cadastrar"
                        ' mode.
                        Case 6
                            Me.Cursor = Cursors.Default
                            fraLogin.Enabled = True
                            btnLogin.Enabled = True
                            Me.Show()
                            varCliente.Apelido = txtAgente.Text
                            varCliente.Senha = txtSenha.Text
                            Me.Visible = False
                            MsgBox(LOGIN_MSG_primeirologin, 48)
                            frmAlteraSenha.Tag = "Cadastrar"
                            MostraDialogo(frmAlteraSenha)

                        ' Status 7 builds its message from the upper-cased agent name typed by the
                        ' user.
                        Case 7
                            Me.Cursor = Cursors.Default
                            btnLogin.Enabled = True
                            MsgBox(LOGIN_MSG_Agente + UCase(txtAgente.Text) + LOGIN_MSG_logado_sistema, MsgBoxStyle.Exclamation)
                            txtAgente.Focus()
                        Case 8
                            Me.Cursor = Cursors.Default
                            fraLogin.Enabled = True
                            btnLogin.Enabled = True
                            Me.Show()
                            ' Statuses 8 and 9 include the configured extension from Parametros in
                            ' the message.
                            MsgBox(LOGIN_MSG_Ramal_1 + Parametros.Ramal + LOGIN_MSG_Ramal_2, MsgBoxStyle.Exclamation) 'Novo tratamento
                            Me.Enabled = True
                            txtAgente.Focus()
                        Case 9
                            Me.Cursor = Cursors.Default
                            fraLogin.Enabled = True
                            btnLogin.Enabled = True
                            Me.Show()
                            MsgBox(LOGIN_MSG_NumeraçãoRamal_1 + Parametros.Ramal + LOGIN_MSG_NumeraçãoRamal_2, MsgBoxStyle.Exclamation) 'Novo tratamento
                            Me.Enabled = True
                            txtAgente.Focus()
                        Case 10
                            Me.Cursor = Cursors.Default
                            fraLogin.Enabled = True
                            btnLogin.Enabled = True
                            Me.Show()
                            MsgBox(LOGIN_MSG_Usuários_permitidos, MsgBoxStyle.Exclamation)
                            Me.Enabled = True
                            txtAgente.Focus()
                        Case 99 'Aviso ou mensagem do servidor
                            Me.Cursor = Cursors.Default
                            fraLogin.Enabled = True
                            btnLogin.Enabled = True
                            Me.Show()
                            MsgBox(LOGIN_MSG_ValidaçãoLog, MsgBoxStyle.Exclamation)
                        ' Any status not listed here, including a missing one, gets the generic
                        ' status message.
                        Case Else 'Nao autenticado, não retornou status
                            Me.Cursor = Cursors.Default
                            fraLogin.Enabled = True
                            btnLogin.Enabled = True
                            Me.Show()
                            MsgBox(LOGIN_MSG_Status, MsgBoxStyle.Exclamation)
                    End Select

                End If
            End If

        Catch ex As Exception

            'Salva o log de eventos
            If Parametros.AtivarLOG Then LogStep("RecebePacoteLogin [" & Now & "]: " & ex.Message, colPacote)

        End Try
    End Sub

    ''' <summary>
    ''' Builds the login request as text fields separated by ";", framed by Chr(3) and Chr(7). For
    ''' agent "ana", password "x", group "5" and extension "200", the body is
    ''' "1;&lt;nsu&gt;;ana;x;5;200;2;" followed by the version. No ";" comes before Chr(7).
    ''' </summary>
    Private Function EnviaPacoteLogin(ByVal strNome As String, ByVal strSenha As String, ByVal strGrupo As String, ByRef colPacote As Collection) As Integer
        ' The extension is read from a freshly created clsParametros local that hides the
        ' form-level field.
        Dim Parametros As New clsParametros
        ' The NSU sequence value is kept in the shared lngNSU field, so this request and the type
        ' 14 request both overwrite it.
        lngNSU = NSU()
        Dim Pacote As String
        Pacote = Chr(3)                 'STX
        Pacote = Pacote & "1" & ";"     'Identificador do pacote
        Pacote = Pacote & lngNSU & ";"  'NSU
        Pacote = Pacote & strNome & ";" 'Login
        Pacote = Pacote & strSenha & ";" 'Senha
        Pacote = Pacote & strGrupo & ";" 'Grupo - se for 0, o agente é cadastrado como sendo de todos os grupos
        Pacote = Pacote & Parametros.Ramal & ";" 'Ramal
        Pacote = Pacote & "2;"
        Pacote = Pacote & Application.ProductVersion
        Pacote = Pacote & Chr(7)        'END
        EnviaPacote(Pacote)

    End Function

    ''' <summary>
    ''' Sends a type 14 request carrying only an NSU; the reasons arrive through
    ''' RecebePacoteMotivoPausaProdutiva.
    ''' </summary>
    Public Function EnviaPacoteMotivoPausaProdutiva(ByRef colPacote As Collection) As Integer
        lngNSU = NSU()
        Dim Pacote As String
        Pacote = Chr(3) & "14;" & lngNSU & ";" & Chr(7)
        EnviaPacote(Pacote)
    End Function

    ''' <summary>
    ''' Keeps its NSU in a local, so lngNSU still holds the value of the type 14 request sent just
    ''' before it.
    ''' </summary>
    Public Function EnviaPacoteMotivoGravacaoAudio(ByRef colPacote As Collection) As Integer
        Dim lngTmpNSU As Long
        lngTmpNSU = NSU()
        Dim Pacote As String
        Pacote = Chr(3) & "17;" & lngTmpNSU & ";" & Chr(7)
        EnviaPacote(Pacote)
    End Function

    'Recebe pacote de opções de motivo de abandono e pausa
#End Region

    Private Sub Button1_Click(sender As Object, e As EventArgs)
        Me.Close()
    End Sub

    Private Sub frmLogin_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        ' The Static flag survives between events, so AppActivate brings the window forward only
        ' on the first activation.
        Static jaAtivado As Boolean
        If Not jaAtivado Then
            jaAtivado = True
            AppActivate(Me.Text)
        End If
    End Sub

    Private Sub frmLogin_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' Closing the login screen before authentication disposes it and ends the program; after
        ' authentication the close is a normal one.
        If Not varCliente.Autenticado Then
            Me.Dispose()
            End
        End If
    End Sub
    Private Sub frmLogin_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If Not varCliente.Autenticado Then
            Me.Dispose()
            End
        End If
    End Sub
    Private Sub frmLogin_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' F2 and Enter both start a login, and F12 closes the form.
        If e.KeyCode = Keys.F2 Then 'Cadastro
            Login()
        ElseIf e.KeyCode = Keys.F12 Then 'Cancela inclusão
            Me.Close()
        ElseIf e.KeyCode = Keys.Enter Then
            Login()
        End If
    End Sub

    Public Sub Login()
        Try
            ' Locking on the type object serializes Login across every frmLogin instance. A second
            ' Enter or click waits until the first attempt has been sent and its reply handled.
            SyncLock GetType(frmLogin) 'O Synclock tem a função de travar tando que exista o grupo
                Me.Cursor = Cursors.WaitCursor
                ' The agent and the group must be non-blank, but an empty password is still sent.
                If txtAgente.Text.Trim = "" Then
                    MsgBox(LOGIN_TIP_txt_Usuario, MsgBoxStyle.Information)
                    txtAgente.Focus()
                ElseIf txtGrupo.Text.Trim = "" Then
                    MsgBox(LOGIN_TIP_txt_txtGrupo, MsgBoxStyle.Information)
                    txtGrupo.Focus()
                Else
                    Dim colPacote As Collection = Nothing
                    Dim intRet As Integer
                    ' EnviaPacoteLogin and RecebePacoteLogin run in sequence on the same colPacote
                    ' variable.
                    intRet = EnviaPacoteLogin(txtAgente.Text.Trim, txtSenha.Text.Trim, txtGrupo.Text.Trim, colPacote)
                    RecebePacoteLogin(colPacote)
                End If
                ' Reached on every path that does not throw, so the wait cursor is cleared after a
                ' validation message as well as after a send.
                Me.Cursor = Cursors.Default
            End SyncLock
        Catch ex As Exception
            If Parametros.AtivarLOG Then LogStep("SyncLock GetType [" & Now & "]: " & ex.Message, Nothing)
        End Try
    End Sub

    Private Sub frmLogin_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        ' Swallows the Enter and Esc characters (13 and 27) so they are not passed on as typed
        ' input once KeyDown has acted on them.
        If e.KeyChar = Chr(Keys.Enter) Or e.KeyChar = Chr(27) Then e.Handled = True
    End Sub

    Private Sub frmLogin_Leave(sender As Object, e As EventArgs) Handles Me.Leave
    End Sub

    Private Sub frmLogin_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' Loads the language resources before any LOGIN_ text is assigned below.
        IdomaLogin()

        Me.Text = LOGIN_TITULO

        Usuário.Text = LOGIN_ROT_USUÁRIO
        lblsenha.Text = LOGIN_ROT_SENHA
        Lblgrupo.Text = LOGIN_ROT_GRUPO

        lbllogversão.Text = LOGIN_ROT_Verscliente + " D: " + Mid(Application.ProductVersion, 1, 8)

        fraLogin.ForeColor = Color.Black

        'Criando um novo objeto tooptip 
        Dim ToolTip1 As New ToolTip()
        ' Delays are in milliseconds: each tip stays visible for one second.
        ToolTip1.AutoPopDelay = 1000
        ToolTip1.InitialDelay = 150
        ToolTip1.ReshowDelay = 250
        ' Force the ToolTip text to be displayed whether
        ' Or Not the form Is active.
        ToolTip1.ShowAlways = True

        ToolTip1.SetToolTip(txtAgente, LOGIN_TIP_txt_Usuario)
        ToolTip1.SetToolTip(txtSenha, LOGIN_TIP_txt_Text_senha)
        ToolTip1.SetToolTip(txtGrupo, LOGIN_TIP_txt_txtGrupo)
        ToolTip1.SetToolTip(btn_parametros, LOGIN_TIP_txt_Text_btn_parametros)
        ToolTip1.SetToolTip(btnLogin, LOGIN_TIP_btnLogin)

        ' Item 0 of the argument array is the program path, so 2, 3 or 4 items mean agent, agent
        ' plus password, or all three fields. Only the four-item form logs in automatically, and
        ' longer argument lists fill nothing.
        If Environment.GetCommandLineArgs.Length > 1 Then
            Dim vcArg = Environment.GetCommandLineArgs
            If vcArg.Length = 2 Then
                txtAgente.Text = Trim(vcArg(1))
            ElseIf vcArg.Length = 3 Then
                txtAgente.Text = Trim(vcArg(1))
                txtSenha.Text = Trim(vcArg(2))
            ElseIf vcArg.Length = 4 Then
                txtAgente.Text = Trim(vcArg(1))
                txtSenha.Text = Trim(vcArg(2))
                txtGrupo.Text = Trim(vcArg(3))
                Login()
            End If
        Else
            ' Without arguments, the last agent and group saved after a successful login are
            ' prefilled, and the password is left blank.
            txtAgente.Text = Parametros.LastLogin
            txtGrupo.Text = Parametros.LastGroup
            If txtAgente.Text <> "" Then
            Else

            End If

        End If

    End Sub

    Private Sub txtUsuario_GotFocus(sender As Object, e As EventArgs)
        ' Selecting all the text lets typing replace the previous value instead of appending to
        ' it.
        txtAgente.SelectAll()

    End Sub

    Private Sub txtGrupo_GotFocus(sender As Object, e As EventArgs)
        txtGrupo.SelectAll()
    End Sub

    Private Sub Textsenha_GotFocus(sender As Object, e As EventArgs)
        txtSenha.SelectAll()
    End Sub

    Private Sub btnLogin_Click_1(sender As Object, e As EventArgs)
        Login()
    End Sub

    Private Sub btn_parametros_Click(sender As Object, e As EventArgs) Handles btn_parametros.Click
        ' The login form is hidden while the parameters dialog is open and shown again afterwards,
        ' so any extension change is read by the next login.
        Me.Visible = False
        MostraDialogo(frmParametros)
        Me.Visible = True
    End Sub

    Private Sub btnLogin_Click(sender As Object, e As EventArgs) Handles btnLogin.Click
        Login()
    End Sub

    Private Sub btnsair_Click_1(sender As Object, e As EventArgs)
        ' Clears the authenticated flag before disposing, so the close handlers treat this as an
        ' unauthenticated exit.
        varCliente.Autenticado = False
        Me.Dispose()

    End Sub

    ''' <summary>
    ''' Rebuilds the productive-pause reasons from a reply laid out as code and description pairs
    ''' starting at item 3. For example, with Count 7 the pairs are (3,4) and (5,6), and item 7 is
    ''' ignored. Val turns a non-numeric code into 0.
    ''' </summary>
    Public Sub RecebePacoteMotivoPausaProdutiva(ByVal colPacote As Collection)

        If IsNothing(colPacote) Then
        Else
            varCliente.MotivoPausaProdutiva = New Collection
            Dim stcMotivo As stcMotivo
            For i As Integer = 3 To colPacote.Count - 1 Step 2
                stcMotivo = New stcMotivo
                stcMotivo.Cod = Val(colPacote(i))
                stcMotivo.Desc = Trim(colPacote(i + 1))
                varCliente.MotivoPausaProdutiva.Add(stcMotivo)
            Next
        End If
    End Sub

    'Recebe pacote de opções de motivo de gravação
    Public Sub RecebePacoteMotivoGravacaoAudio(ByVal colPacote As Collection)
        ' Same pair layout as the pause reasons. This reply also finishes the login handover when
        ' the client is already authenticated.
        Dim stcMotivo As stcMotivo
        Dim i As Integer
        If IsNothing(colPacote) Then
            Exit Sub
        End If
        varCliente.MotivoGravacaoAudio = New Collection
        For i = 3 To colPacote.Count - 1 Step 2
            stcMotivo = New stcMotivo
            stcMotivo.Cod = Val(colPacote(i))
            stcMotivo.Desc = Trim(colPacote(i + 1))
            varCliente.MotivoGravacaoAudio.Add(stcMotivo)
        Next
        'Ativa o ambiente de trabalho
        If varCliente.Autenticado Then
            ' Closing after authentication does not end the program. The main form is then
            ' formatted and made fully opaque.
            Me.Close()
            Me.Dispose()
            frmPrincipal.FormataTela()
            frmPrincipal.Opacity = 1
        End If
    End Sub

    ''' <summary>
    ''' Holds a screen name; nothing in this form reads NomeTela except this property.
    ''' </summary>
    Public Property Tela() As String
        Get
            Return NomeTela
        End Get
        Set(ByVal Value As String)
            NomeTela = Value
        End Set
    End Property

    Private Sub lbllogversão_Click(sender As Object, e As EventArgs) Handles lbllogversão.Click

    End Sub
End Class
