''' <summary>
''' Holds the on-screen text for the call list, login and recording-reason screens as public
''' module-level strings. Each of these three modules has one Sub that picks a language from the
''' two-letter code in System.Globalization.RegionInfo.CurrentRegion.Name. Brazil ("BR") always gets
''' Portuguese. A fixed list of mostly Spanish-speaking codes and every other region get Spanish,
''' English, empty strings or no assignment at all, depending on the module. The strings are shared
''' global state: they are Nothing until the matching Sub runs, so it must be called before any code
''' reads them, and calling it again overwrites them for the current region. The modChat block
''' between #If False and #End If is not compiled.
''' </summary>
Module modchamadas
    ''' <summary>
    ''' Window caption for the call list. Outside Brazil it ends up empty, as does every other field
    ''' of this module once Idiomachamada has run.
    ''' </summary>
    Public CHAMADA_TITULO As String
    Public CHAMADA_ROT_ATIVA As String
    Public CHAMADA_ROT_RECEPTIVA As String
    Public CHAMADA_ROT_APAGAR As String
    Public CHAMADA_ROT_SAIR As String
    Public CHAMADA_ROT_DISCAR As String
    Public CHAMADA_ROT_DATA_HORA As String
    Public CHAMADA_ROT_TELEFONE As String
    Public CHAMADA_ROT_EXTERNA As String
    Public CHAMADA_ROT_DATA As String
    ''' <summary>
    ''' The TIP_ strings are kept apart from the ROT_ captions. In the Brazilian branch they repeat
    ''' the caption wording without the ampersand, e.g. "Apagar Lista" beside "Apagar &amp;Lista".
    ''' </summary>
    Public CHAMADA_TIP_lblapagar As String
    Public CHAMADA_TIP_lblsair As String
    Public CHAMADA_TIP_lbldiscar As String
    Public CHAMADA_TIP_lsvAtivas As String
    Public CHAMADA_TIP_lsvReceptivas As String


    ''' <summary>
    ''' Each of the three branches writes all fifteen fields, so after any call none of them is
    ''' Nothing.
    ''' </summary>
    Public Sub Idiomachamada()
        ' Name is the two-letter region code, e.g. "BR" for Brazil. A code such as "PT" matches no
        ' listed case and falls to Case Else.
        Select Case System.Globalization.RegionInfo.CurrentRegion.Name
            Case "BR"
                CHAMADA_TITULO = "LanmeZo Cliente - Relação de Chamadas"
                CHAMADA_ROT_ATIVA = "CHAMADAS ATIVAS: "
                CHAMADA_ROT_RECEPTIVA = "CHAMADAS RECEPTIVAS: "
                ' When the string is used as Windows Forms control text, the ampersand makes the
                ' next letter the access key. "Apagar &Lista" therefore displays as "Apagar
                ' Lista", with Alt+L as its shortcut.
                CHAMADA_ROT_APAGAR = "Apagar &Lista"
                CHAMADA_ROT_SAIR = "&Sair"
                CHAMADA_ROT_DISCAR = "&Discar"
                CHAMADA_ROT_DATA_HORA = "Data/Hora"
                CHAMADA_ROT_TELEFONE = "Telefone"
                CHAMADA_ROT_EXTERNA = "Externa"
                CHAMADA_ROT_DATA = "Data"
                CHAMADA_TIP_lblapagar = "Apagar Lista"
                CHAMADA_TIP_lblsair = "Sair"
                CHAMADA_TIP_lbldiscar = "Discar"
                CHAMADA_TIP_lsvAtivas = "Ligaçãos Ativas "
                CHAMADA_TIP_lsvReceptivas = "Ligações Receptivas"
            ' This list yields the same empty strings as Case Else, so this module's text gives
            ' these regions no separate wording.
            Case "CL", "AR", "CO", "BO", "CR", "ES", "NI", "PA", "PE", "RE", "UR", "VE", "PY", "UY", "MX", "HN", "SV", "GT", "DO", "EC"
                CHAMADA_TITULO = ""
                CHAMADA_ROT_ATIVA = ""
                CHAMADA_ROT_RECEPTIVA = ""
                CHAMADA_ROT_APAGAR = ""
                CHAMADA_ROT_SAIR = ""
                CHAMADA_ROT_DISCAR = ""
                CHAMADA_ROT_DATA_HORA = ""
                CHAMADA_ROT_TELEFONE = ""
                CHAMADA_ROT_EXTERNA = ""
                CHAMADA_ROT_DATA = ""
                CHAMADA_TIP_lblapagar = ""
                CHAMADA_TIP_lblsair = ""
                CHAMADA_TIP_lbldiscar = ""
                CHAMADA_TIP_lsvAtivas = ""
                CHAMADA_TIP_lsvReceptivas = ""
            ' Every region not matched above, English-speaking ones included, also ends with all
            ' fields set to empty strings.
            Case Else
                CHAMADA_TITULO = ""
                CHAMADA_ROT_ATIVA = ""
                CHAMADA_ROT_RECEPTIVA = ""
                CHAMADA_ROT_APAGAR = ""
                CHAMADA_ROT_SAIR = ""
                CHAMADA_ROT_DISCAR = ""
                CHAMADA_ROT_DATA_HORA = ""
                CHAMADA_ROT_TELEFONE = ""
                CHAMADA_ROT_EXTERNA = ""
                CHAMADA_ROT_DATA = ""
                CHAMADA_TIP_lblapagar = ""
                CHAMADA_TIP_lblsair = ""
                CHAMADA_TIP_lbldiscar = ""
                CHAMADA_TIP_lsvAtivas = ""
                CHAMADA_TIP_lsvReceptivas = ""
        End Select


    End Sub
End Module
' Segunda copia de modChat: a de modChat.vb (mais completa) e a que entra no build.
#If False Then
Module modChat
    Public CHAT_LIVRE As String
    Public CHAT_INOPERANTE As String
    Public CHAT_INAPTO As String
    Public CHAT_OCUPADO As String

    Public Sub IdomaChat()
        Select Case System.Globalization.RegionInfo.CurrentRegion.Name
            Case "BR"
                CHAT_LIVRE = "Livre"
                CHAT_INOPERANTE = "Inoperante"
                CHAT_INAPTO = "Inapto"
                CHAT_OCUPADO = "Ocupado"

            Case "CL", "AR", "CO", "BO", "CR", "ES", "NI", "PA", "PE", "RE", "UR", "VE", "PY", "UY", "MX", "HN", "SV", "GT", "DO", "EC"
                ' Return leaves the four fields as they were, which is Nothing on a first call.
                ' Case Else likewise assigns nothing.
                Return

            Case Else


        End Select


    End Sub

End Module
#End If
''' <summary>
''' Captions, hover texts and refusal messages for the login window, such as a wrong password, a
''' disabled login, an extension in use or too many users.
''' </summary>
Module modLogin
    Public LOGIN_ENTRAR As String
    Public LOGIN_CANCELAR As String
    Public LOGIN_TITULO As String
    Public LOGIN_ROT_USUÁRIO As String
    Public LOGIN_ROT_SENHA As String
    Public LOGIN_ROT_GRUPO As String
    Public LOGIN_ROT_Configuração As String
    Public LOGIN_ROT_LoginSistema As String
    Public LOGIN_ROT_Verscliente As String
    Public LOGIN_TIP_txt_Usuario As String
    Public LOGIN_TIP_txt_Text_senha As String
    Public LOGIN_TIP_txt_txtGrupo As String
    Public LOGIN_TIP_txt_Text_btn_parametros As String
    Public LOGIN_TIP_btnLogin As String
    Public LOGIN_TIP_btnsair As String
    Public LOGIN_MSG_FALHA_CONEXAO As String
    Public LOGIN_MSG_ As String
    Public LOGIN_MSG_Login_Desativado As String
    Public LOGIN_MSG_LoginErrado As String
    Public LOGIN_MSG_logado_sistema As String
    Public LOGIN_MSG_Agente As String
    Public LOGIN_MSG_Informações_Inválida As String
    Public LOGIN_MSG_Horario_Login As String
    Public LOGIN_MSG_primeirologin As String
    ''' <summary>
    ''' Fields ending in _1 and _2 are two halves of one sentence, with a trailing and a leading
    ''' space. Joined around a value, LOGIN_MSG_Ramal_1 &amp; "201" &amp; LOGIN_MSG_Ramal_2 gives
    ''' "Ramal 201 já está em uso no sistema!" in the Brazilian branch. LOGIN_MSG_Agente and
    ''' LOGIN_MSG_logado_sistema are built the same way.
    ''' </summary>
    Public LOGIN_MSG_Ramal_1 As String
    Public LOGIN_MSG_Ramal_2 As String
    Public LOGIN_MSG_NumeraçãoRamal_1 As String
    Public LOGIN_MSG_NumeraçãoRamal_2 As String
    Public LOGIN_MSG_Usuários_permitidos As String
    Public LOGIN_MSG_ValidaçãoLog As String
    Public LOGIN_MSG_Status As String
    Public LOGIN_MSG_Cadastrar As String
    Public LOGIN_MSG_ValidarAudio As String

    ''' <summary>
    ''' Here, unlike the other modules, all three branches supply real text: Portuguese for "BR",
    ''' Spanish for the listed codes and English for all others. Each branch sets every field of the
    ''' module except LOGIN_MSG_, which keeps its prior value.
    ''' </summary>
    Public Sub IdomaLogin()
        Select Case System.Globalization.RegionInfo.CurrentRegion.Name
            Case "BR"
                ' The key names in parentheses are only part of the caption. Nothing in this file
                ' binds F2 or F12 to any action.
                LOGIN_ENTRAR = "Entrar(F2)"
                LOGIN_CANCELAR = "Cancelar(F12)"
                LOGIN_TITULO = "Login Cliente"
                LOGIN_ROT_USUÁRIO = "Usuário"
                LOGIN_ROT_SENHA = "Senha"
                LOGIN_ROT_GRUPO = "Grupo"
                LOGIN_ROT_Configuração = "Configurações "
                LOGIN_ROT_LoginSistema = "Login LanmeZo Cliente  "
                LOGIN_ROT_Verscliente = "Versão "
                LOGIN_TIP_txt_Usuario = "Informe o Usuário do Sistema  "
                LOGIN_TIP_txt_Text_senha = "Informe a Senha do Usuário"
                LOGIN_TIP_txt_txtGrupo = "Informe o Grupo Cadastrado no Sistema"
                LOGIN_TIP_txt_Text_btn_parametros = "Clique Para Acessar as Configurações de Parametros  "
                LOGIN_TIP_btnLogin = "Clique Para Entrar no Sistema"
                LOGIN_TIP_btnsair = "Clique Para Sair"
                ' vbCrLf splits the message into two lines when it is displayed.
                LOGIN_MSG_FALHA_CONEXAO = "Não é possível conectar com LanmeZo Servidor" & vbCrLf & "Verificar as configurações"
                LOGIN_MSG_Informações_Inválida = "Nome inválido ou senha incorreta!"
                LOGIN_MSG_Agente = "Agente "
                LOGIN_MSG_logado_sistema = " já está logado no sistema!"
                LOGIN_MSG_LoginErrado = "Não é permitido seu login neste grupo!"
                LOGIN_MSG_Login_Desativado = "Seu login está desativado neste grupo!"
                LOGIN_MSG_Horario_Login = "Não é permitido seu login neste horário para o grupo selecionado!"
                LOGIN_MSG_primeirologin = "Este é seu primeiro login! Você deve cadastrar sua senha."
                LOGIN_MSG_Ramal_1 = "Ramal "
                LOGIN_MSG_Ramal_2 = " já está em uso no sistema!"
                LOGIN_MSG_NumeraçãoRamal_1 = "Plano de numeração para o ramal "
                LOGIN_MSG_NumeraçãoRamal_2 = " é inválido!"
                LOGIN_MSG_Usuários_permitidos = "Excedido o número de usuários permitidos!"
                LOGIN_MSG_ValidaçãoLog = "Erro na validação de login!" & vbCrLf & " Verifique a estrutura da base de dados."
                LOGIN_MSG_Status = "Procedimento de login informou status inválido!"
                LOGIN_MSG_Cadastrar = "Cadastrar"
                LOGIN_MSG_ValidarAudio = "Validar configuração de áudio."

            ' LOGIN_ROT_Verscliente and LOGIN_MSG_ValidarAudio are empty in this branch and in
            ' Case Else. Any text built from them is therefore shorter outside Brazil, e.g. a
            ' version label becomes just the version value.
            Case "CL", "AR", "CO", "BO", "CR", "ES", "NI", "PA", "PE", "RE", "UR", "VE", "PY", "UY", "MX", "HN", "SV", "GT", "DO", "EC"
                LOGIN_ENTRAR = "Logon(F2)"
                LOGIN_CANCELAR = "Cancelar(F12)"
                LOGIN_TITULO = "Login Cliente"
                LOGIN_ROT_USUÁRIO = "Usuario"
                ' The leading and trailing spaces are part of the label text here and in the
                ' English branch, so trimming them would change the displayed layout.
                LOGIN_ROT_SENHA = " Seña "
                LOGIN_ROT_GRUPO = "Grupo"
                LOGIN_ROT_Configuração = "Configuración"
                LOGIN_ROT_LoginSistema = "Login LanmeZo Cliente "
                LOGIN_ROT_Verscliente = ""
                LOGIN_TIP_txt_Usuario = "Informar el usuario del sistema  "
                LOGIN_TIP_txt_Text_senha = "Introduzca la seña del usuario"
                LOGIN_TIP_txt_txtGrupo = "Escriba el nombre del grupo del usuario"
                LOGIN_TIP_txt_Text_btn_parametros = "Haz clic aquí para acceder a la configuración de los parámetros  "
                LOGIN_TIP_btnLogin = "Hacer clic para conectarse"
                LOGIN_TIP_btnsair = "Haga clic para salir"
                LOGIN_MSG_FALHA_CONEXAO = "No se puede conectar con el Servidor de LanmeZo" & vbCrLf & "Compruebe los ajustes de configuratión"
                LOGIN_MSG_Informações_Inválida = "Nombre no válido o seña incorrecta!"
                LOGIN_MSG_Agente = "Agente "
                LOGIN_MSG_logado_sistema = " ya ha iniciado sesión en el sistema!"
                LOGIN_MSG_LoginErrado = "Su entrada no está permitida en este grupo!"
                LOGIN_MSG_Login_Desativado = "Su entrada está desactivada en este grupo!"
                LOGIN_MSG_Horario_Login = "No se permite iniciar sesión en este momento para el grupo seleccionado!"
                LOGIN_MSG_primeirologin = "Esta es su primera entrada! Usted debe registrar su Seña."
                LOGIN_MSG_Ramal_1 = "Anexo "
                LOGIN_MSG_Ramal_2 = " ya está en uso en el sistema!"
                LOGIN_MSG_NumeraçãoRamal_1 = "Plan de numeración para la ampliación "
                LOGIN_MSG_NumeraçãoRamal_2 = " no es válido!"
                LOGIN_MSG_Usuários_permitidos = "Se ha superado el número de usuarios permitidos!"
                LOGIN_MSG_ValidaçãoLog = "Error en la validación de entrada!" & vbCrLf & " Revise la estructura de la base de datos."
                LOGIN_MSG_Status = "Procedimiento de inicio de sesión informó estado no válido!"
                LOGIN_MSG_Cadastrar = "Cadastrar"
                LOGIN_MSG_ValidarAudio = ""
            ' English is the fallback for every region code not named in the two cases above.
            Case Else
                LOGIN_ENTRAR = "Logon(F2)"
                LOGIN_CANCELAR = "Cancel(F12)"
                LOGIN_TITULO = "Login Cliente"
                LOGIN_ROT_USUÁRIO = "User"
                LOGIN_ROT_SENHA = " Password "
                LOGIN_ROT_GRUPO = "Group"
                LOGIN_ROT_Configuração = "Settings"
                LOGIN_ROT_LoginSistema = "Login LanmeZo Cliente "
                LOGIN_ROT_Verscliente = ""
                LOGIN_TIP_txt_Usuario = "Inform System User  "
                LOGIN_TIP_txt_Text_senha = "Enter the User Password"
                LOGIN_TIP_txt_txtGrupo = "Inform Group Joined System"
                LOGIN_TIP_txt_Text_btn_parametros = "Click to access the settings of Parameters  "
                LOGIN_TIP_btnLogin = "Click to Log In"
                LOGIN_TIP_btnsair = "Click to Exit"
                LOGIN_MSG_FALHA_CONEXAO = "Unable to connect with LanmeZo Server" & vbCrLf & "Check the settings"
                LOGIN_MSG_Informações_Inválida = "Invalid name or password incorrect!"
                LOGIN_MSG_Agente = "Agent "
                LOGIN_MSG_logado_sistema = " already logged into the system!"
                LOGIN_MSG_LoginErrado = "Your login is not allowed in this group!"
                LOGIN_MSG_Login_Desativado = "Your login is disabled in this group!"
                LOGIN_MSG_Horario_Login = "Not allowed to login at this time for the selected group!"
                LOGIN_MSG_primeirologin = "This is your first login! You must register your password."
                LOGIN_MSG_Ramal_1 = "Branch "
                LOGIN_MSG_Ramal_2 = " is already in use in the system!"
                LOGIN_MSG_NumeraçãoRamal_1 = "Numbering plan for the extension "
                LOGIN_MSG_NumeraçãoRamal_2 = " is invalid!"
                LOGIN_MSG_Usuários_permitidos = "Exceeded the number of allowed users!"
                LOGIN_MSG_ValidaçãoLog = "Error in validating login!" & vbCrLf & " Check the structure of the database."
                LOGIN_MSG_Status = "Login procedure reported invalid status!"
                LOGIN_MSG_Cadastrar = "Register"
                LOGIN_MSG_ValidarAudio = ""
        End Select

    End Sub



End Module
''' <summary>
''' Text for the window where a recording reason and notes are entered, plus the recording
''' confirmation prompt and the "recording active" notice.
''' </summary>
Module modMotivoGravacao
    Public GRAVACAO_TITULO As String
    ''' <summary>
    ''' GRAVACAO_TITULO holds the full window caption ("LanmeZo Cliente - Motivo do Atendimento"),
    ''' while GRAVACAO_ROT_TITULO holds the selection prompt. The similar names hold different
    ''' texts.
    ''' </summary>
    Public GRAVACAO_ROT_TITULO As String
    Public GRAVACAO_ROT_OBSERVACAO As String
    Public GRAVACAO_ROT_SAIR As String
    Public GRAVACAO_ROT_TITULO_REGISTRAR As String
    Public GRAVACAO_ROT_TITULO_GRAVAR As String
    Public GRAVACAO_MSG_CONFIRMA_GRAVACAO As String
    Public GRAVACAO_MSG_GRAVACAO_ATIVA As String

    Public GRAVACAO_TIP_cmdsairr As String
    Public GRAVACAO_TIP_cmdgravarr As String
    Public GRAVACAO_TIP_cmdRegistrar As String
    Public GRAVACAO_TIP_lsvMotivos As String
    Public GRAVACAO_TIP_txtobs As String

    ''' <summary>
    ''' Only the "BR" branch assigns anything, and it sets all thirteen fields.
    ''' </summary>
    Public Sub Idomagravacao()
        Select Case System.Globalization.RegionInfo.CurrentRegion.Name
            Case "BR"
                GRAVACAO_MSG_CONFIRMA_GRAVACAO = "Confirma gravação de áudio?"
                GRAVACAO_MSG_GRAVACAO_ATIVA = "GRAVAÇÃO DE ÁUDIO ATIVADA!"
                GRAVACAO_TITULO = "LanmeZo Cliente - Motivo do Atendimento"
                GRAVACAO_ROT_TITULO = "Selecione o Motivo da Gravação:"
                GRAVACAO_ROT_OBSERVACAO = "Observações para este atendimento:"
                GRAVACAO_ROT_SAIR = "Sair"
                GRAVACAO_ROT_TITULO_REGISTRAR = "Registrar"
                GRAVACAO_ROT_TITULO_GRAVAR = "Gravar"
                GRAVACAO_TIP_cmdsairr = "Sair"
                GRAVACAO_TIP_cmdgravarr = "Gravar"
                GRAVACAO_TIP_cmdRegistrar = "Registrar"
                GRAVACAO_TIP_lsvMotivos = " Motivo do Atendimento"
                GRAVACAO_TIP_txtobs = "Digite as Observações para o Atendimento"

            ' Return exits before any assignment, so for these regions the fields keep their
            ' previous values. They stay Nothing if the Sub has never run under Brazilian regional
            ' settings.
            Case "CL", "AR", "CO", "BO", "CR", "ES", "NI", "PA", "PE", "RE", "UR", "VE", "PY", "UY", "MX", "HN", "SV", "GT", "DO", "EC"
                Return
            ' Case Else has the same effect by assigning nothing. Outside Brazil, readers of these
            ' fields therefore get Nothing rather than the empty strings modchamadas supplies.
            Case Else


        End Select
    End Sub
End Module
