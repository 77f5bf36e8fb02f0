''' <summary>
''' Each text on the settings screen is a public field here. All of them are Nothing until
''' IdomaParametro has run, so it must be called before any of them is read.
''' </summary>
Module modParametros
    ' Variaveis para controle de mudanca de idoma.
    ' Poderia ser feito com o recuros de resx 
    ' porem existe somente em visual 2008.
    'Tela LanmeZo Phoenix TELA DE PARAMETROS
    Public PARAMETROS_TITULO As String
    ''' <summary>
    ''' In the Brazil branch this caption gets the same text as PARAMETROS_TITULO. In the other two
    ''' branches the title is in uppercase and this caption is not, so code must not assume the two
    ''' are equal.
    ''' </summary>
    Public PARAMETROS_ROT_Parametros As String
    'variqveis de telas
    Public PARAMETROS_ROT_Servphoenix As String
    ''' <summary>
    ''' The Brazil branch ends this text with a trailing space and the other branches do not: "IP
    ''' LanmeZo Server " against "IP LanmeZo Server". Several other Brazil texts also end in a
    ''' blank, such as TransfTela, LinhaExterna and SenhaPABX. Code that compares any of these
    ''' values with a literal must match the exact spacing of the branch that ran.
    ''' </summary>
    Public PARAMETROS_ROT_IPServer As String
    Public PARAMETROS_ROT_PortServer As String
    Public PARAMETROS_ROT_TransfTela As String

    ''' <summary>
    ''' These three texts are identical in every branch.
    ''' </summary>
    Public PARAMETROS_TXT_Tcpip As String
    Public PARAMETROS_TXT_URL As String
    Public PARAMETROS_TXT_Txt As String

    Public PARAMETROS_ROT_Porta As String
    Public PARAMETROS_ROT_PABX As String
    Public PARAMETROS_ROT_Ramallocal As String
    ''' <summary>
    ''' Each field from here to the end of the module is set in all three branches, except
    ''' PARAMETROS_TXT_SenhaBanco and PARAMETROS_TXT_ModuloWEB. After one call, every other field
    ''' holds a string, even when that string is empty.
    ''' </summary>
    Public PARAMETROS_ROT_AguardarLinha As String
    Public PARAMETROS_ROT_LinhaExterna As String
    Public PARAMETROS_ROT_Retenção As String
    Public PARAMETROS_ROT_Captura As String
    Public PARAMETROS_ROT_Rota As String
    Public PARAMETROS_TXT_RotaPABX As String

    Public PARAMETROS_ROT_Prefphoenix As String
    Public PARAMETROS_TXT_Sempvisivel As String
    Public PARAMETROS_TXT_Ativaprimeiroplano As String
    Public PARAMETROS_TXT_Alertaespera As String
    Public PARAMETROS_TXT_Atendauto As String
    ''' <summary>
    ''' These texts go with the dial password. The six-digit length appears only as words inside
    ''' PARAMETROS_MSG_text_SenhaPABX, in all three branches. Nothing in this module checks the
    ''' length of a password.
    ''' </summary>
    Public PARAMETROS_TXT_Senhaparadiscagem As String

    Public PARAMETROS_ROT_SenhaPABX As String
    Public PARAMETROS_TXT_Bloqueiocaptura As String
    Public PARAMETROS_TXT_Bloqueiotransfer As String
    Public PARAMETROS_TXT_Naosolicperm As String

    ''' <summary>
    ''' The three options that follow go with this caption by name. Outside Brazil, the two
    ''' directory options differ only in their last letter, V or H, so any text match against them
    ''' must include that letter.
    ''' </summary>
    Public PARAMETROS_ROT_Telausuario As String
    Public PARAMETROS_TXT_TelaPadrao As String
    Public PARAMETROS_TXT_TelaAgendaV As String
    Public PARAMETROS_TXT_TelaAgendaH As String


    ''' <summary>
    ''' The identifier contains ç and ã. VB accepts Unicode letters in names, so every reference
    ''' must use the same accented characters. The same holds for PARAMETROS_ROT_Retenção and
    ''' PARAMETROS_ROT_Dispgravaçao, whose accents differ from this one.
    ''' </summary>
    Public PARAMETROS_ROT_Sinalizaçãosonora As String
    Public PARAMETROS_TXT_Autofalanteinterno As String
    Public PARAMETROS_TXT_Btnplacasom As String
    Public PARAMETROS_ROT_Arqwav As String

    Public PARAMETROS_ROT_Nivelgrav As String
    Public PARAMETROS_TXT_Microfone As String
    Public PARAMETROS_TXT_Linhaentr As String
    ''' <summary>
    ''' In every branch, Dispgravaçao, Verscliente, DDDlocal and Operpadrao end with a colon, and
    ''' the other captions do not.
    ''' </summary>
    Public PARAMETROS_ROT_Dispgravaçao As String
    Public PARAMETROS_ROT_Verscliente As String
    Public PARAMETROS_ROT_DDDlocal As String
    Public PARAMETROS_ROT_Operpadrao As String
    ''' <summary>
    ''' In each branch, Btncancela and Btngravar get exactly the same texts as
    ''' PARAMETROS_TIP_Btncancela and PARAMETROS_TIP_btngravar, for example "Cancel" and "Record" in
    ''' English. They are separate fields, so changing a caption leaves its tooltip as it was.
    ''' </summary>
    Public PARAMETROS_ROT_Btncancela As String
    Public PARAMETROS_ROT_Btngravar As String
    ''' <summary>
    ''' After IdomaParametro this field is never Nothing. Brazil gives it text, and the other
    ''' branches give it a string of Length 0. String methods called on it therefore do not fail,
    ''' but outside Brazil it shows no caption.
    ''' </summary>
    Public PARAMETROS_ROT_chkretornoligacao As String
    Public PARAMETROS_ROT_LoginPausa As String
    'Tootip
    Public PARAMETROS_TIP_Textipserv As String
    Public PARAMETROS_TIP_Textportaserv As String
    Public PARAMETROS_TIP_Textramallocal As String
    Public PARAMETROS_TIP_Textaguardlinha As String
    Public PARAMETROS_TIP_Textlinhaext As String
    Public PARAMETROS_TIP_Textretencao As String
    Public PARAMETROS_TIP_Textcapitura As String
    Public PARAMETROS_TIP_TextBoxrota As String
    Public PARAMETROS_TIP_Textporta As String
    Public PARAMETROS_TIP_text_SenhaPABX As String
    Public PARAMETROS_TIP_Textarqwav As String
    Public PARAMETROS_TIP_dspaudio As String
    Public PARAMETROS_TIP_btnabrir As String
    Public PARAMETROS_TIP_Btncancela As String
    Public PARAMETROS_TIP_btngravar As String

    'Mensagens
    Public PARAMETROS_MSG_Confarqaudio As String
    Public PARAMETROS_MSG_text_SenhaPABX As String
    Public PARAMETROS_MSG_dspaudio As String
    Public PARAMETROS_MSG_Confparametros As String
    'USADO COMO SENHA DO BANCO NA EXPRESS SE TIVER ALGUMA
    Public PARAMETROS_TXT_SenhaBanco As String
    ''' <summary>
    ''' IdomaParametro assigns neither this field nor PARAMETROS_TXT_SenhaBanco, so both stay
    ''' Nothing unless they are set from outside this module.
    ''' </summary>
    Public PARAMETROS_TXT_ModuloWEB As String
    Public PARAMETROS_TIP_POPUP As String
    Public PARAMETROS_TIP_PowerDialing As String
    Public PARAMETROS_TIP_QUALIFICA As String
    Public PARAMETROS_TXT_QUALIFICA As String

    ''' <summary>
    ''' Every region ends in one of three branches: Portuguese for Brazil, Spanish for the listed
    ''' regions, English for all others. Each branch assigns the same set of fields. A field added
    ''' here must be set in all three, or some region reads Nothing on the first call.
    ''' </summary>
    Public Sub IdomaParametro()
        ' ct1 is read once, at the start. After that each branch assigns only literals, so the
        ' outcome depends on this one string and on no other field or earlier call.
        Dim ct1 As String
        ' CurrentRegion follows the culture of the running thread. Name is compared below as an
        ' exact string.
        ct1 = Globalization.RegionInfo.CurrentRegion.Name
        ' Only the exact value "BR" selects this branch. A Name in any other form, such as
        ' "pt-BR", falls through to the list check below and then to English.
        If ct1 = "BR" Then
            PARAMETROS_TITULO = "Parâmetros Cliente LanmeZo"
            PARAMETROS_ROT_Parametros = "Parâmetros Cliente LanmeZo"
            PARAMETROS_ROT_Servphoenix = "Servidor LanmeZo"
            PARAMETROS_ROT_IPServer = "IP LanmeZo Server "
            PARAMETROS_ROT_PortServer = "Porta LanmeZo Server"
            PARAMETROS_ROT_TransfTela = "Transferência de Tela "
            PARAMETROS_TXT_Tcpip = "TCP/IP"
            PARAMETROS_TXT_URL = "URL"
            PARAMETROS_TXT_Txt = "TXT"
            PARAMETROS_ROT_Porta = "Porta"
            PARAMETROS_ROT_PABX = "Parâmetros do PABX"
            PARAMETROS_ROT_Ramallocal = "Ramal Local"
            PARAMETROS_ROT_Rota = "Rota"

            PARAMETROS_ROT_AguardarLinha = "Aguardar Linha"
            PARAMETROS_ROT_LinhaExterna = "Linha Externa "
            PARAMETROS_ROT_Retenção = "Retenção"
            PARAMETROS_ROT_Captura = "Captura"
            PARAMETROS_TXT_RotaPABX = "PABX c/ Rota Auto"

            PARAMETROS_ROT_Prefphoenix = "Preferências LanmeZo Cliente"
            PARAMETROS_TXT_Sempvisivel = "Sempre Visivel"
            PARAMETROS_TXT_Ativaprimeiroplano = "Ativar Primeiro Plano "
            PARAMETROS_TXT_Alertaespera = "Alerta fila de espera "
            PARAMETROS_TXT_Atendauto = "Atendimento Automatico "
            PARAMETROS_TXT_Senhaparadiscagem = "Utilizar senha p/ discagem "
            PARAMETROS_ROT_SenhaPABX = "Senha PABX "
            PARAMETROS_TXT_Bloqueiocaptura = "Bloquear Captura de Chamadas"
            PARAMETROS_TXT_Bloqueiotransfer = "Bloquear Transferência em Pausa"
            PARAMETROS_TXT_Naosolicperm = "Solicitar permissão p/ pausa"

            PARAMETROS_ROT_Telausuario = "Tela de interface com o usuario"
            PARAMETROS_TXT_TelaPadrao = "Padrão"
            PARAMETROS_TXT_TelaAgendaV = "Agenda Vertical"
            PARAMETROS_TXT_TelaAgendaH = "Agenda Horizontal"

            PARAMETROS_ROT_Sinalizaçãosonora = "Sinalizaçao Sonora de Chamadas"
            PARAMETROS_TXT_Autofalanteinterno = "Autofalante Interno"
            PARAMETROS_TXT_Btnplacasom = "Placa de som"
            PARAMETROS_ROT_Arqwav = "Arquivo Wav"

            PARAMETROS_ROT_Nivelgrav = "Nivel para Gravação de Chamadas"
            PARAMETROS_TXT_Microfone = "Microfone"
            PARAMETROS_TXT_Linhaentr = "Linha de Entrada"

            PARAMETROS_ROT_Dispgravaçao = "Dispositivo de Gravação de Chamadas:"
            PARAMETROS_ROT_Verscliente = "Versão do LanmeZo Cliente:"
            PARAMETROS_ROT_DDDlocal = "DDD Local:"
            PARAMETROS_ROT_Operpadrao = "Operadora Padrão:"
            PARAMETROS_ROT_Btncancela = "Cancelar"
            PARAMETROS_ROT_Btngravar = "Gravar"

            ' This caption has visible text only in this branch.
            PARAMETROS_ROT_chkretornoligacao = "Retorno para Ligação Abandonada"

            PARAMETROS_ROT_LoginPausa = "Login Com Pausa Ativa"

            'Tootip

            PARAMETROS_TIP_Textipserv = " Informe o IP do Servidor LanmeZo"
            PARAMETROS_TIP_Textportaserv = "Informe a porta do Servidor LanmeZo"
            PARAMETROS_TIP_Textramallocal = "Informe  o ramal local"
            PARAMETROS_TIP_Textaguardlinha = "Informe o tempo para aguardar Linha "
            PARAMETROS_TIP_Textlinhaext = "Informe o numero para dar linha "
            PARAMETROS_TIP_Textretencao = "Informe o numero para reter ligação"
            PARAMETROS_TIP_Textcapitura = "Informe o numero definido para capturar a ligação"
            PARAMETROS_TIP_TextBoxrota = "Informe a rota "
            PARAMETROS_TIP_Textporta = "Informe a porta"
            PARAMETROS_TIP_text_SenhaPABX = "Informe a senha do PABX"
            PARAMETROS_TIP_Textarqwav = "Clique no botão ao lado para selecionar e carregar um arquivo Wav"
            PARAMETROS_TIP_dspaudio = "Selecione o Dispositivo de Audio"
            PARAMETROS_TIP_btnabrir = "Clique para abrir um arquivo wav"
            PARAMETROS_TIP_Btncancela = "Cancelar"
            PARAMETROS_TIP_btngravar = "Gravar"
            PARAMETROS_TIP_POPUP = "Mostrar Informações da Chamada"
            PARAMETROS_TIP_PowerDialing = "Ativar Pop-Up com Informações de Contato"

            PARAMETROS_TIP_QUALIFICA = "Qualificar Atendimento"
            PARAMETROS_TXT_QUALIFICA = "Qualificação"

            'Mensagens
            PARAMETROS_MSG_text_SenhaPABX = "Senha do PABX para discagem deve ter 6 dígitos. Verifique!"
            PARAMETROS_MSG_dspaudio = "Arquivo de áudio é inválido. Verifique!"
            PARAMETROS_MSG_Confparametros = "Confirma gravação de novos parâmetros?"
            PARAMETROS_MSG_Confarqaudio = "Arquivo de áudio é válido !!"
        Else
            ' These regions get Spanish texts; the pause dialog shows English for them.
            If ct1 = "CL" Or _
                ct1 = "AR" Or _
                ct1 = "CO" Or _
                ct1 = "BO" Or _
                ct1 = "CR" Or _
                ct1 = "ES" Or _
                ct1 = "NI" Or _
                ct1 = "PA" Or _
                ct1 = "PE" Or _
                ct1 = "RE" Or _
                ct1 = "UR" Or _
                ct1 = "VE" Or _
                ct1 = "PY" Or _
                ct1 = "UY" Or _
                ct1 = "MX" Or _
                ct1 = "HN" Or _
                ct1 = "SV" Or _
                ct1 = "GT" Or _
                ct1 = "DO" Or _
                ct1 = "EC" Then
                ' The window title here is the same uppercase text as in the English branch.
                PARAMETROS_TITULO = "PARÂMETROS LanmeZo CLIENTE"
                ' The assignments from here on follow nearly the same order as the Brazil branch.
                ' Keeping the three branches in step makes it easier to see that a new field has
                ' been set in each of them.
                PARAMETROS_ROT_Parametros = "Parâmetros LanmeZo Cliente"
                ' This caption is an empty string in both non-Brazil branches. Only the Brazil
                ' branch gives it text.
                PARAMETROS_ROT_chkretornoligacao = ""
                PARAMETROS_ROT_Servphoenix = "Servidor LanmeZo"
                PARAMETROS_ROT_IPServer = "IP LanmeZo Server"
                PARAMETROS_ROT_PortServer = "Puerta LanmeZo Server"
                PARAMETROS_ROT_TransfTela = "Transferencia de pantalla"
                PARAMETROS_TXT_Tcpip = "TCP/IP"
                PARAMETROS_TXT_URL = "URL"
                PARAMETROS_TXT_Txt = "TXT"
                PARAMETROS_ROT_Porta = "Puerta"
                PARAMETROS_ROT_PABX = "Parámetros del PABX"
                ' This label and PARAMETROS_TIP_Textramallocal use the same term in this branch,
                ' "anexo". A change to one should be matched in the other.
                PARAMETROS_ROT_Ramallocal = "Anexo Local"
                PARAMETROS_ROT_Rota = "Ruta"
                PARAMETROS_ROT_AguardarLinha = "Línea de Espera"
                PARAMETROS_ROT_LinhaExterna = "Línea Externa"
                PARAMETROS_ROT_Retenção = "Retención"
                PARAMETROS_ROT_Captura = "Captura"
                PARAMETROS_TXT_RotaPABX = "PABX c/ Ruta Auto"
                PARAMETROS_ROT_Prefphoenix = "Preferencias del LanmeZo Cliente"
                PARAMETROS_TXT_Sempvisivel = "Siempre visible"
                PARAMETROS_TXT_Ativaprimeiroplano = "Habilitación de primer plano"
                PARAMETROS_TXT_Alertaespera = "Alerta de colas"
                PARAMETROS_TXT_Atendauto = "Automática de llamadas"
                PARAMETROS_TXT_Senhaparadiscagem = "Utilice Seña para acceso telefónico"
                PARAMETROS_ROT_SenhaPABX = "Seña PABX"
                PARAMETROS_TXT_Bloqueiocaptura = "Bloque de captura de llamadas"
                PARAMETROS_TXT_Bloqueiotransfer = "Bloque Transferencia de Agente en Pausa"
                PARAMETROS_TXT_Naosolicperm = "Pedir permiso p / Pausa"
                PARAMETROS_ROT_Telausuario = "Pantalla de interfaz de usuario"
                PARAMETROS_TXT_TelaPadrao = "Estándar"
                PARAMETROS_TXT_TelaAgendaV = "Directorio de contactos V"
                PARAMETROS_TXT_TelaAgendaH = "Directorio de contactos H"
                PARAMETROS_ROT_Sinalizaçãosonora = "Señalización de llamada Sonora"
                PARAMETROS_TXT_Autofalanteinterno = "Bocina interna"
                PARAMETROS_TXT_Btnplacasom = "Tarjeta de sonido"
                PARAMETROS_ROT_Arqwav = "Arquivo Wav"
                PARAMETROS_ROT_Nivelgrav = "Nivel para la grabación de llamadas"
                PARAMETROS_TXT_Microfone = "Micrófono"
                PARAMETROS_TXT_Linhaentr = "Entrada de línea"
                ' The colon kept at the end of this caption matches the rule that holds for these
                ' four captions in all three branches.
                PARAMETROS_ROT_Dispgravaçao = "Dispositivo de grabación de llamadas:"
                PARAMETROS_ROT_Verscliente = "Versión del LanmeZo Cliente:"
                PARAMETROS_ROT_DDDlocal = "DDD Local:"
                PARAMETROS_ROT_Operpadrao = "Operadora Padrao:"
                PARAMETROS_ROT_Btncancela = "Cancelar"
                PARAMETROS_ROT_Btngravar = "Grabar"
                ' LoginPausa gets the same text as in the Brazil branch.
                PARAMETROS_ROT_LoginPausa = "Login Com Pausa Ativa"
                'Tootip
                PARAMETROS_TIP_Textipserv = "Introduzca el IP del Servidor LanmeZo"
                PARAMETROS_TIP_Textportaserv = "Introduzca la Pueta del Servidor LanmeZo"
                PARAMETROS_TIP_Textramallocal = "Introduzca el anexo local"
                PARAMETROS_TIP_Textaguardlinha = "Introduzca el número de línea que esperar"
                PARAMETROS_TIP_Textlinhaext = "Ingrese el número de línea para indicar"
                PARAMETROS_TIP_Textretencao = "Introduce el número de retener enlace"
                PARAMETROS_TIP_Textcapitura = "Introduzca el número del sistema para capturar el enlace"
                PARAMETROS_TIP_TextBoxrota = "Introduzca la ruta"
                PARAMETROS_TIP_Textporta = "Introduzca la puerta"
                PARAMETROS_TIP_text_SenhaPABX = "Introduzca la Seña del PBX"
                PARAMETROS_TIP_Textarqwav = "Haga clic en el botón Siguiente para seleccionar y cargar un archivo wav"
                PARAMETROS_TIP_dspaudio = "Seleccione el dispositivo de audio"
                PARAMETROS_TIP_btnabrir = "Haga clic para abrir un archivo wav"
                PARAMETROS_TIP_Btncancela = "Cancelar"
                PARAMETROS_TIP_btngravar = "Grabar"
                ' These four texts are the same, word for word, as in the Brazil branch.
                PARAMETROS_TIP_POPUP = "Mostrar Informações da Chamada"
                PARAMETROS_TIP_PowerDialing = "Ativar Pop-Up com Informações de Contato"
                PARAMETROS_TIP_QUALIFICA = "Qualificar Atendimento"
                PARAMETROS_TXT_QUALIFICA = "Qualificação"
                'Mensajes
                PARAMETROS_MSG_text_SenhaPABX = "La seña para marcar el PBX deben tener seis dígitos. Verificación!"
                PARAMETROS_MSG_dspaudio = "Archivo de audio no es válido. Verificación!"
                PARAMETROS_MSG_Confparametros = "Confirma el registro de nuevos parámetros?"
                PARAMETROS_MSG_Confarqaudio = "Archivo de audio es válido!"
            Else
                ' Any region not matched above lands here, so every field that the other branches
                ' set is assigned whatever the region.
                PARAMETROS_TITULO = "PARÂMETROS LanmeZo CLIENTE"
                ' The title is identical to the Spanish branch, so the window title alone does not
                ' tell a Spanish region from an English one.
                PARAMETROS_ROT_Parametros = "Parameters LanmeZo Cliente"
                ' Empty here as well, as in the Spanish branch.
                PARAMETROS_ROT_chkretornoligacao = ""
                PARAMETROS_ROT_Servphoenix = "LanmeZo Servidor"
                PARAMETROS_ROT_IPServer = "IP LanmeZo Server"
                PARAMETROS_ROT_PortServer = "Port LanmeZo Server"
                PARAMETROS_ROT_TransfTela = "Transfer Screen"
                PARAMETROS_TXT_Tcpip = "TCP/IP"
                PARAMETROS_TXT_URL = "URL"
                PARAMETROS_TXT_Txt = "TXT"
                PARAMETROS_ROT_Porta = "Port"
                PARAMETROS_ROT_PABX = "PABX Parameters"
                ' The English label says "extension", while PARAMETROS_TIP_Textramallocal below
                ' says "local branch". The two fields are set independently, so each must be
                ' edited on its own.
                PARAMETROS_ROT_Ramallocal = "Local extension"
                PARAMETROS_ROT_Rota = "Route"
                PARAMETROS_ROT_AguardarLinha = "Line Wait"
                PARAMETROS_ROT_LinhaExterna = "External Line"
                PARAMETROS_ROT_Retenção = "Retention"
                PARAMETROS_ROT_Captura = "Capture"
                PARAMETROS_TXT_RotaPABX = "PABX w/ Route Auto"
                PARAMETROS_ROT_Prefphoenix = "LanmeZo Cliente Preferences"
                PARAMETROS_TXT_Sempvisivel = "Always Visible"
                PARAMETROS_TXT_Ativaprimeiroplano = "Enabling Foreground"
                PARAMETROS_TXT_Alertaespera = "Alert queue"
                PARAMETROS_TXT_Atendauto = "Automatic Call Receptive"
                PARAMETROS_TXT_Senhaparadiscagem = "Use password to dial"
                PARAMETROS_ROT_SenhaPABX = "PABX Password"
                PARAMETROS_TXT_Bloqueiocaptura = "Block Call Pickup"
                PARAMETROS_TXT_Bloqueiotransfer = "Block Transfer Agent Paused"
                PARAMETROS_TXT_Naosolicperm = "Request permission for Pause"
                PARAMETROS_ROT_Telausuario = "Screen user interface"
                PARAMETROS_TXT_TelaPadrao = "Standard"
                PARAMETROS_TXT_TelaAgendaV = "Contact Directory V"
                PARAMETROS_TXT_TelaAgendaH = "Contact Directory H"
                PARAMETROS_ROT_Sinalizaçãosonora = "Sonora Call Signaling"
                PARAMETROS_TXT_Autofalanteinterno = "Internal Speaker"
                PARAMETROS_TXT_Btnplacasom = "Sound card"
                PARAMETROS_ROT_Arqwav = "Wave File"
                PARAMETROS_ROT_Nivelgrav = "Level for Call Recordings"
                PARAMETROS_TXT_Microfone = "Microphone"
                PARAMETROS_TXT_Linhaentr = "Input Line"
                PARAMETROS_ROT_Dispgravaçao = "Call Recording Device:"
                PARAMETROS_ROT_Verscliente = "LanmeZo Client Version:"
                PARAMETROS_ROT_DDDlocal = "Local Code Area:"
                PARAMETROS_ROT_Operpadrao = "Default Provider:"
                PARAMETROS_ROT_Btncancela = "Cancel"
                ' Record is the English save-button caption, in the place of Gravar and Grabar in
                ' the other branches.
                PARAMETROS_ROT_Btngravar = "Record"
                ' This is the only branch in which LoginPausa is not the Portuguese text.
                PARAMETROS_ROT_LoginPausa = "Login with Active Pause"
                'Tootip
                PARAMETROS_TIP_Textipserv = "Enter the Server IP LanmeZo"
                PARAMETROS_TIP_Textportaserv = "Enter the Server port LanmeZo"
                PARAMETROS_TIP_Textramallocal = "Enter the local branch"
                PARAMETROS_TIP_Textaguardlinha = "Enter the wait time for line"
                PARAMETROS_TIP_Textlinhaext = "Enter the line number to give"
                PARAMETROS_TIP_Textretencao = "Enter the number to retain line"
                PARAMETROS_TIP_Textcapitura = "Enter the number set to capture the call"
                PARAMETROS_TIP_TextBoxrota = "Enter the route"
                PARAMETROS_TIP_Textporta = "Enter the Port"
                PARAMETROS_TIP_text_SenhaPABX = "Enter the password for the PBX"
                PARAMETROS_TIP_Textarqwav = "Click the button next to select and load a wav file"
                PARAMETROS_TIP_dspaudio = "Device Audio setup"
                PARAMETROS_TIP_btnabrir = "Click to open a wav file"
                PARAMETROS_TIP_Btncancela = "Cancel"
                PARAMETROS_TIP_btngravar = "Record"
                ' In this branch POPUP, QUALIFICA, TXT_QUALIFICA and PowerDialing are set in a
                ' different order from the other branches. No assignment reads another field, so
                ' the order changes nothing. This is also the only branch that gives these four
                ' fields non-Portuguese text.
                PARAMETROS_TIP_POPUP = "Active Info POP-UP about number calling"
                PARAMETROS_TIP_QUALIFICA = "Qualify Calling Record"
                PARAMETROS_TXT_QUALIFICA = "Qualify"
                PARAMETROS_TIP_PowerDialing = "Active Pop-Up with Contact Info"
                'Mensajes
                PARAMETROS_MSG_text_SenhaPABX = "Password to dial the PBX must have six digits. Check!"
                PARAMETROS_MSG_dspaudio = "Audio file is invalid. Check!"
                ' In every branch this message ends with a question mark, and the other three
                ' messages end with exclamation marks.
                PARAMETROS_MSG_Confparametros = "Confirms recording new parameters?"
                ' As in the other two branches, Confarqaudio is the last field assigned. Nothing
                ' depends on that position, and after this line the branch has set every field the
                ' Brazil branch sets.
                PARAMETROS_MSG_Confarqaudio = "Audio file is valid!"
            End If
        End If
    End Sub
End Module
