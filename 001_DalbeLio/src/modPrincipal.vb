' Holds the client's process-wide state and the helpers its forms share: the session record
' varCliente, the interface texts for the machine's region, a rolling sequence number, an outgoing
' packet queue, an hourly log writer and a dialog wrapper. The AGENTE_ texts stay Nothing until
' IdiomaAgente assigns them. NSU yields the next sequence number, and EnviaPacote keys its queue
' by the number before each packet's first ';' and writes the oldest entry to varCliente.Sock. A
' write closes a send gate, and LiberaFilaPacote reopens it and pushes the next waiting packet.
' enumEstado supplies the codes kept in varCliente.EstadoRamal.
Imports System.Net.Sockets

Module modPrincipal

    ''' <summary>
    ''' Last value handed out by NSU. It starts at 0, so the first call returns 1. It is Public, so
    ''' any code that writes it changes where the sequence resumes.
    ''' </summary>
    Public lngNSU As Long
    ''' <summary>
    ''' Session record of the logged-in agent. Because it is a Structure, assigning it to a local
    ''' copies its fields, and changes made to that copy do not reach this variable. Its Socket and
    ''' Collection fields are references, though, so a copy still points at the same objects.
    ''' </summary>
    Public varCliente As structCliente

    ''' <summary>
    ''' Caption texts filled by IdiomaAgente. Each stays Nothing until a branch there assigns it.
    ''' AGENTE_TIP_HORA1 and AGENTE_TIP_DATA1 are not assigned by any branch.
    ''' </summary>
    Public AGENTE_TITULO As String
    Public AGENTE_ROT_TITULO As String
    Public AGENTE_ROT_SERVICO As String
    Public AGENTE_ROT_ATENDIMENTO As String
    Public AGENTE_ROT_TELEFONE As String
    Public AGENTE_ROT_NOME As String

    Public AGENTE_ROT_ESPERA As String
    Public AGENTE_ROT_TEMPO As String
    Public AGENTE_ROT_PAUSA As String
    Public AGENTE_ROT_TEMPO_RAMAL As String
    Public AGENTE_ROT_TEMPO_ESTADO As String
    Public AGENTE_ROT_MENSAGEM As String
    Public AGENTE_ROT_NOME_ASSINANTE As String

    Public AGENTE_TECLADO As String
    Public AGENTE_PESQUISA As String
    Public AGENTE_INCLUSAO As String

    Public AGENTE_ROT_PESQUISA As String
    Public AGENTE_ROT_INCLUSAO As String
    Public AGENTE_ROT_GRUPO As String
    Public AGENTE_ROT_AGENTE As String
    Public AGENTE_ROT_DATA As String
    Public AGENTE_ROT_HORA As String
    Public AGENTE_ROT_GRAVAÇÃO_ÁUDIO_DESATIVADA As String

    Public AGENTE_ROT_VERSAO As String
    Public AGENTE_ROT_NUMERO_VERSAO As String

    Public AGENTE_TIP_DATA As String
    Public AGENTE_TIP_HORA As String

    Public AGENTE_ROT_GRUPO1 As String

    Public AGENTE_PAUSA_LOGIN As String
    Public AGENTE_PAUSA_EVENTUAL As String
    Public AGENTE_PAUSA_PRODUTIVA As String

    Public AGENTE_TIP_txtservico As String
    Public AGENTE_TIP_txtatendimento As String
    Public AGENTE_TIP_txtTelefone As String
    Public AGENTE_TIP_txtAssinante As String


    Public AGENTE_TIP_Sobre As String
    Public AGENTE_TIP_Toolinformacao As String
    Public AGENTE_TIP_Toolinclusao As String
    Public AGENTE_TIP_Toolabandonadas As String
    Public AGENTE_TIP_Toolquadroaviso As String
    Public AGENTE_TIP_Toolagendainterna As String
    Public AGENTE_TIP_Toolajuda As String
    Public AGENTE_TIP_toolatender As String
    Public AGENTE_TIP_Tooldesligar As String
    Public AGENTE_TIP_Toolinciardiscagem As String
    Public AGENTE_TIP_Toollista As String
    Public AGENTE_TIP_Tooltrasferir As String
    Public AGENTE_TIP_Toolconferencia As String
    Public AGENTE_TIP_toolconferencias As String
    Public AGENTE_TIP_Toolespera As String
    Public AGENTE_TIP_Toolregistrar_ligacao As String
    Public AGENTE_TIP_Toolapoiosupervisor As String
    Public AGENTE_TIP_Tooliniciar_finalizar_pausa As String
    Public AGENTE_TIP_Toolcaptura As String
    Public AGENTE_TIP_Toolchat As String

    Public AGENTE_TIP_btnsinalizacao As String
    Public AGENTE_TIP_btnsenha As String
    Public AGENTE_TIP_btnconfiguracao As String
    Public AGENTE_TIP_btnsair As String

    Public AGENTE_TIP_GRUPO As String
    Public AGENTE_TIP_AGENTE As String
    Public AGENTE_TIP_HORA1 As String
    Public AGENTE_TIP_DATA1 As String
    Public AGENTE_TIP_ESPERA As String
    Public AGENTE_TIP_MAIOR_ESPERA As String
    Public AGENTE_TIP_ESTADO_ATUAL As String
    Public AGENTE_TIP_TEMPO_ESTADO As String
    Public AGENTE_TIP_TEMP_AGENTE_RAMAL As String
    Public AGENTE_TIP_SITUACAO_RAMAL As String
    Public AGENTE_TIP_TEMP_AGENTE_RAMAL2 As String
    Public AGENTE_TIP_SOBRE_SISTEMA As String

    ''' <summary>
    ''' Status and prompt texts. IdiomaAgente gives these the same Portuguese wording in every
    ''' branch, so the region mainly changes the ROT_ and TIP_ texts.
    ''' </summary>
    Public AGENTE_MSG_NUMERO_INVALIDO As String
    Public AGENTE_MSG_COMANDO_INVALIDO As String
    Public AGENTE_MSG_DISCAGEM_INVALIDA As String
    Public AGENTE_MSG_INTERVECAO_SUPERVISOR As String
    Public AGENTE_MSG_INTERVENCAO_DESATIVADA As String
    Public AGENTE_MSG_SAIDA_SISTEMA As String
    Public AGENTE_MSG_SEM_PERMISSAO_DISCAGEM As String
    Public AGENTE_MSG_SEM_PERMISSAO_CHAT As String
    Public AGENTE_MSG_RAMAL_INAPTO As String
    Public AGENTE_MSG_DISCAGEM_INTERNA As String
    Public AGENTE_MSG_DISCAGEM_EXTERNA As String
    Public AGENTE_MSG_LIGACAO_INTERNA As String
    Public AGENTE_MSG_LIGACAO_EXTERNA As String
    Public AGENTE_MSG_CHAMADA_INTERNA As String
    Public AGENTE_MSG_CHAMADA_EXTERNA As String
    Public AGENTE_MSG_RAMAL_BLOQUEADO As String
    Public AGENTE_MSG_RAMAL_INOPERANTE As String
    Public AGENTE_MSG_RAMAL_LIVRE As String
    Public AGENTE_MSG_CONSULTA_INTERNA As String
    Public AGENTE_MSG_CONSULTA_EXTERNA As String
    Public AGENTE_MSG_LIGACAO_CONSULTA_INTERNA As String
    Public AGENTE_MSG_LIGACAO_CONSULTA_EXTERNA As String
    Public AGENTE_MSG_OCUPADO_INTERNA As String
    Public AGENTE_MSG_OCUPADO_EXTERNA As String
    Public AGENTE_MSG_CONFERENCIA_INTERNA As String
    Public AGENTE_MSG_CONFERENCIA_EXTERNA As String
    Public AGENTE_MSG_LIGACAO_ESPERA As String
    Public AGENTE_MSG_SERVIDOR_NAO_RESPONDE As String
    Public AGENTE_MSG_CHAMADA_RETENCAO As String
    Public AGENTE_MSG_CLIENTE_DESCONECTADO As String
    Public AGENTE_MSG_Limitepausaeventual As String
    Public AGENTE_MSG_ESCUTANDO_OGM As String
    Public AGENTE_MSG_RECHAMADA As String
    Public AGENTE_MSG_NAO_IDENTIFICADA As String
    Public AGENTE_MSG_CONFFIMGRAVACAO As String


    ''' <summary>
    ''' Extension state codes kept in structCliente.EstadoRamal. Values repeat across names:
    ''' ictiLIN_ENTR and ictiLIN_BLOQ are both 1, and ictiLIN_LIVR and ictiLIN_INTE are both 0.
    ''' Comparisons therefore work on the number, and ToString of a value may return any name that
    ''' shares it. A new member given a value already in use silently becomes an alias.
    ''' </summary>
    Public Enum enumEstado
        ictiLIN_ENTR = 1
        ictiLIN_SAIN = 2
        ictiLIN_COEX = 4
        ictiLIN_CFIN = 5
        ictiLIN_CFEX = 6
        ictiLIN_RETI = 7
        ictiLIN_LIVR = 0
        ictiLIN_BLOQ = 1
        ictiLIN_INOP = 2
        ictiLIN_INAP = 3
        ''' <summary>
        ''' The DISC, CHAM, RING and OCUP group names carry the base values 16, 32, 64 and 128, and
        ''' each variant adds a small offset to its base. For example, ictiLIN_CEXT = 32 + 1 = 33
        ''' and ictiLIN_OCFE = 128 + 6 = 134, while ictiLIN_OESP = 192 equals 128 + 64.
        ''' </summary>
        ictiLIN_DISC = 16
        ictiLIN_DSCI = 16
        ictiLIN_DSCE = 17
        ictiLIN_INTE = 0
        ictiLIN_COIN = 3
        ictiLIN_CHAM = 32
        ictiLIN_CINT = 32
        ictiLIN_CEXT = 33
        ictiLIN_CCIN = 35
        ictiLIN_CCEX = 36
        ictiLIN_RING = 64
        ictiLIN_RINT = 64
        ictiLIN_RENT = 65
        ictiLIN_RSAI = 66
        ictiLIN_RCIN = 67
        ictiLIN_RCEX = 68
        ictiLIN_ESPE = 71
        ictiLIN_OCUP = 128
        ictiLIN_OINT = 128
        ictiLIN_OENT = 129
        ictiLIN_OSAI = 130
        ictiLIN_OCIN = 131
        ictiLIN_OCEX = 132
        ictiLIN_OCFI = 133
        ictiLIN_OCFE = 134
        ictiLIN_ORET = 135
        ictiLIN_RREC = 72
        ictiLIN_OESP = 192
        ictiLIN_OREN = 193
        ictiLIN_ORSA = 194

        'nomes usados por RecebePacoteEstadoRamal (frmPrincipal.4.vb)
        LI = ictiLIN_LIVR
        ''' <summary>
        ''' These aliases reuse existing values. BL = ictiLIN_BLOQ = 1 is also ictiLIN_ENTR, so a
        ''' test against BL also matches an extension whose code came from ictiLIN_ENTR.
        ''' </summary>
        BL = ictiLIN_BLOQ
        IOP = ictiLIN_INOP
        INA = ictiLIN_INAP
        D_INT = ictiLIN_DSCI
        D_EXT = ictiLIN_DSCE
        C_INT = ictiLIN_CINT
        C_EXT = ictiLIN_CEXT
        C_CONS_INT = ictiLIN_CCIN
        C_CONS_EXT = ictiLIN_CCEX
        ORIG_IN = ictiLIN_RINT
        ORIG_EXT_ORENP = ictiLIN_RENT
        ORIG_EXT_ORSYP = ictiLIN_RSAI
        O_CONS_IN = ictiLIN_RCIN
        O_CONS_EXT = ictiLIN_RCEX
        OC_INT = ictiLIN_OINT
        OC_EXT_ORENP = ictiLIN_OENT
        OC_EXT_ORSYP = ictiLIN_OSAI
        OC_CONS_INT = ictiLIN_OCIN
        OC_CONS_EXT = ictiLIN_OCEX
        OC_CONF_INT = ictiLIN_OCFI
        OC_CONF_EXT = ictiLIN_OCFE
        ESPERA_ORIG_IN_ENVIADO = ictiLIN_OREN
        ESPERA_ORIG_IN_RECEBIDO = ictiLIN_ORSA
        RETIDO_OGM = ictiLIN_ESPE
        TENTE_NOVAMENTE = ictiLIN_RREC
    End Enum

    ''' <summary>
    ''' Everything the client keeps about the agent's session and current call, held in the single
    ''' module copy varCliente. The Socket and Collection fields start as Nothing and must be
    ''' created before use, since calling a member on Nothing throws.
    ''' </summary>
    Public Structure structCliente

        ''' <summary>
        ''' Socket that every EnviaPacote write goes through. If it is Nothing or unusable, the send
        ''' throws, and EnviaPacote reports the error and ends the application.
        ''' </summary>
        Dim Sock As Socket

        Dim DDDLocal As String
        Dim OperadoraPadrao As String
        Dim Sincronismo As Boolean
        Dim Apelido As String
        Dim Grupo As String
        Dim Senha As String
        Dim CodAgente As Integer
        Dim CodGrupo As Integer
        Dim TempoRamal As String
        Dim TempoPausa As String

        Dim CodMotivoGravacao As Integer
        Dim Autenticado As Boolean
        Dim UltimoTelefone As String
        Dim UltimoTipo As Integer
        Dim UltimaLista As String
        Dim Panasonic As String
        ''' <summary>
        ''' Current extension state as an enumEstado code. Because values repeat in that enum, read
        ''' it as a number rather than by member name.
        ''' </summary>
        Dim EstadoRamal As enumEstado
        Dim Externa As String
        Dim GravaAutAgente As Boolean
        Dim dtmEnvio As Date
        Dim HoraInicioGravacao As Date
        Dim ObservacaoGravacao As String
        Dim CaminhoGravacaoAudio As String
        Dim CaminhoGravacaoPadrao As String
        Dim GravaAutServico As Boolean
        Dim CodigoGravacao As Long
        Dim DescMotivoGravacao As String

        Dim Matricula As String
        Dim SupervisorGrupo As String
        Dim E_SupervisorGrupo As String
        Dim Modelo As String
        Dim EstadoPausaRetencao As Integer
        ''' <summary>
        ''' These are reference fields inside a value type, so every copy of varCliente shares the
        ''' same Collection objects.
        ''' </summary>
        Dim MotivoPausaProdutiva As Collection
        Dim MotivoGravacaoAudio As Collection
        Dim DescricaoPausaProdutiva As String
        Dim AgenteDesligou As Boolean
        Dim RamalSaiuDoGancho As Boolean
        Dim RamalPegouLinha As Boolean
        Dim LiberaPausaProdutiva As Integer
        Dim PausaProdutiva As Boolean
        Dim HoraServidor As String
        Dim IPCliente As String
        Dim ArquivoGravacao As String
        Dim CodigoAtendimento As String
        Dim CodigoAtendimentoAnterior As String
        Dim DiscagemManual As Boolean
        Dim GravacaoOK As Boolean
        Dim PowerDialing As Boolean
        Dim Integracao As Boolean
        Dim KitIntegracao As Boolean
        Dim strGravaAtendimento As String
        Dim intCaminhoRede As Integer
        Dim GravacaoHabilitada As Boolean
        Dim GravacaoIniciada As Boolean

        ''' <summary>
        ''' Codigo do idioma ("pt-BR", "en-US", "es-ES") lido por IdomaChat: o da cultura da maquina.
        ''' </summary>
        ReadOnly Property Idoma As String
            Get
                ' The value is read fresh on each access, so it follows CurrentCulture as it is
                ' now. It returns the whole culture name, while IdiomaAgente reads only the
                ' two-letter region, so a culture "es-ES" gives "es-ES" here and "ES" there.
                Return System.Globalization.CultureInfo.CurrentCulture.Name
            End Get
        End Property
    End Structure

    ''' <summary>
    ''' Packets waiting to be written, keyed by their number (see EnviaPacote) and always sent from
    ''' index 1, the oldest entry, because Collection indexes start at 1.
    ''' </summary>
    Private colEnvio As New Collection
    ''' <summary>
    ''' Send gate. True lets the next EnviaPacote call write the head packet, and a write sets it
    ''' back to False. It opens again through LiberaFilaPacote, through the blocked-call counter p,
    ''' or whenever exactly one packet is queued.
    ''' </summary>
    Private bEnvio As Boolean = True


    ''' <summary>
    ''' Fills the interface texts from the machine's region. "BR" selects Portuguese, the codes in
    ''' the second Case select Spanish, and any other region gets English. Each branch assigns its
    ''' own set of fields, and a field a branch leaves out keeps whatever it held before. Calling
    ''' this again after a region change can therefore mix texts from two branches.
    ''' </summary>
    Public Sub IdiomaAgente()

        ' The region Name is compared by exact string against two-letter codes such as "BR", so
        ' the Case labels must stay in upper case.
        Dim loc As String = System.Globalization.RegionInfo.CurrentRegion.Name

        Select Case loc
            Case "BR"
                ' Portuguese texts. Only this branch sets AGENTE_ROT_GRUPO1 and
                ' AGENTE_ROT_GRAVAÇÃO_ÁUDIO_DESATIVADA and gives the three PAUSA_ captions
                ' non-empty values.
                AGENTE_TITULO = "LanmeZo Cliente"
                AGENTE_ROT_TITULO = "LanmeZo Cliente"
                AGENTE_ROT_SERVICO = "Serviço"
                AGENTE_ROT_ATENDIMENTO = "Atendimento"
                AGENTE_ROT_TELEFONE = "Telefone"
                AGENTE_ROT_NOME = " Nome"
                AGENTE_ROT_ESPERA = "Espera  00"
                AGENTE_ROT_TEMPO = "Tempo 00:00"
                AGENTE_ROT_PAUSA = "PAUSA DESATIVADA"
                AGENTE_ROT_TEMPO_RAMAL = "Tempo Ramal:"
                AGENTE_ROT_TEMPO_ESTADO = "00:00:00"
                AGENTE_ROT_MENSAGEM = " RAMAL LIVRE"
                AGENTE_ROT_NOME_ASSINANTE = "Nome"
                AGENTE_ROT_GRAVAÇÃO_ÁUDIO_DESATIVADA = "GRAVAÇÃO DE ÁUDIO DESATIVADA!"
                AGENTE_ROT_PESQUISA = "Pesquisa"
                AGENTE_ROT_INCLUSAO = "Incluir Cadastro"
                AGENTE_ROT_GRUPO = "Nome do Grupo"
                AGENTE_ROT_GRUPO1 = "Nome do Grupo"
                AGENTE_ROT_AGENTE = "Nome do Agente"
                AGENTE_ROT_DATA = "00\00\0000"
                AGENTE_ROT_HORA = " 00:00:00"
                AGENTE_ROT_VERSAO = "Versão"
                AGENTE_ROT_NUMERO_VERSAO = ""
                AGENTE_PAUSA_LOGIN = "PAUSA LOGIN"
                AGENTE_PAUSA_EVENTUAL = "PAUSA EVENTUAL"
                AGENTE_PAUSA_PRODUTIVA = " Pausa Produtiva"
                AGENTE_TIP_txtservico = "Serviço "
                AGENTE_TIP_txtatendimento = "Numero do Atendimento"
                AGENTE_TIP_txtTelefone = "Telefone do Cliente"
                AGENTE_TIP_txtAssinante = "Nome do Cliente "
                AGENTE_TIP_btnsinalizacao = "Ligar\Desligar sinalização sonora"
                AGENTE_TIP_btnsenha = "Alterar Senha do Agente "
                AGENTE_TIP_btnconfiguracao = " Configurações da P.A"
                AGENTE_TIP_btnsair = " Sair do Sistema"
                AGENTE_TIP_DATA = "Data Atual"
                AGENTE_TIP_HORA = "Hora"
                AGENTE_TIP_GRUPO = "Nome do Grupo"
                AGENTE_TIP_AGENTE = "Nome do Agente"
                AGENTE_TIP_ESPERA = "Quantidades de Ligações Aguardando Atendimento do Grupo"
                AGENTE_TIP_MAIOR_ESPERA = "Maior Tempo em Espera Neste Momento "
                AGENTE_TIP_ESTADO_ATUAL = "Estado Atual do Controle de Pausa"
                AGENTE_TIP_TEMP_AGENTE_RAMAL = "Tempo do Agente no Estado Atual"
                AGENTE_TIP_SITUACAO_RAMAL = "Situação Atual do Ramal Conectado a P.A"
                AGENTE_TIP_TEMP_AGENTE_RAMAL2 = "Tempo do Agente no Estado Atual"
                AGENTE_TIP_TEMPO_ESTADO = "Tempo do Agente no Estado Atual"
                AGENTE_TIP_Sobre = "Sobre o Sistema e Licença"
                AGENTE_TIP_Toolinformacao = "Ver Campanha Ativa / Consultar Contatos (Fone)"
                AGENTE_TIP_Toolinclusao = " Insere / Altera Contato"
                AGENTE_TIP_Toolabandonadas = "Mostra Relatório de Perdas"
                AGENTE_TIP_Toolquadroaviso = "Quadro de Avisos"
                AGENTE_TIP_Toolagendainterna = "Lista Interna de Ramais"
                AGENTE_TIP_Toolajuda = "Sobre o Sistema"
                AGENTE_TIP_toolatender = "Atender Chamada Telefônica <ENTER>"
                AGENTE_TIP_Tooldesligar = "Desligar Chamada Telefônica <ESC>"
                AGENTE_TIP_Toolinciardiscagem = "Atendimentos do Dia / Iniciar Discagem <VIRGULA>"
                AGENTE_TIP_Toollista = "Abrir lista de Agentes e Ramais </>"
                AGENTE_TIP_Tooltrasferir = "Trasferir a Ligação "
                AGENTE_TIP_Toolconferencia = "Estabelecer Conferência "
                AGENTE_TIP_toolconferencias = "Estabelecer Conferência "
                AGENTE_TIP_Toolespera = "Colocar Cliente em Espera "
                AGENTE_TIP_Toolregistrar_ligacao = "Registrar\Gravar Atendimento "
                AGENTE_TIP_Toolapoiosupervisor = "Solicitar Apoio do Supervisor do Grupo "
                AGENTE_TIP_Tooliniciar_finalizar_pausa = "Inciar\Finalizar pausa  "
                AGENTE_TIP_Toolcaptura = "Capturar Chamada <*>"
                AGENTE_TIP_Toolchat = "Iniciar Conversação via Teclado "

                AGENTE_TIP_SOBRE_SISTEMA = "Informações Sobre o Sistema"

                AGENTE_MSG_SAIDA_SISTEMA = "Confirma Saída do Sistema?"
                AGENTE_MSG_SEM_PERMISSAO_DISCAGEM = "SEM PERMISSÃO PARA DISCAGEM!"
                AGENTE_MSG_SEM_PERMISSAO_CHAT = "SEM PERMISSÃO PARA CHAT!"
                AGENTE_MSG_RAMAL_INAPTO = "RAMAL INAPTO"
                AGENTE_MSG_DISCAGEM_INTERNA = "DISCAGEM INTERNA"
                AGENTE_MSG_LIGACAO_INTERNA = "LIGAÇÃO INTERNA"
                AGENTE_MSG_DISCAGEM_EXTERNA = "DISCAGEM EXTERNA"
                AGENTE_MSG_LIGACAO_EXTERNA = "LIGAÇÃO EXTERNA"
                AGENTE_MSG_CHAMADA_INTERNA = "CHAMADA INTERNA"
                AGENTE_MSG_CHAMADA_EXTERNA = "CHAMADA EXTERNA"
                AGENTE_MSG_RAMAL_BLOQUEADO = "RAMAL BLOQUEADO"
                AGENTE_MSG_RAMAL_INOPERANTE = "RAMAL INOPERANTE"
                AGENTE_MSG_RAMAL_LIVRE = "RAMAL LIVRE"
                AGENTE_MSG_CONSULTA_INTERNA = "CH. CONSULTA INTERNA"
                AGENTE_MSG_CONSULTA_EXTERNA = "CH. CONSULTA EXTERNA"
                AGENTE_MSG_LIGACAO_CONSULTA_INTERNA = "LIG. CONSULTA INTERNA"
                AGENTE_MSG_LIGACAO_CONSULTA_EXTERNA = "LIG. CONSULTA EXTERNA"
                AGENTE_MSG_OCUPADO_INTERNA = "OCUPADO INTERNA"
                AGENTE_MSG_OCUPADO_EXTERNA = "OCUPADO EXTERNA"
                AGENTE_MSG_CONFERENCIA_INTERNA = "CONFERENCIA"
                AGENTE_MSG_CONFERENCIA_EXTERNA = "CONFERENCIA"
                AGENTE_MSG_LIGACAO_ESPERA = "LIGAÇÃO EM ESPERA"
                AGENTE_MSG_NAO_IDENTIFICADA = "NÃO IDENTIFICADA"

                AGENTE_MSG_NUMERO_INVALIDO = "Número inválido para discagem. Verifique!"
                AGENTE_MSG_COMANDO_INVALIDO = "Não foi possível completar o comando. Tente novamente!"
                AGENTE_MSG_DISCAGEM_INVALIDA = "Discagem Inválida"
                AGENTE_MSG_INTERVECAO_SUPERVISOR = "Intervenção do Supervisor Solicitada"
                AGENTE_MSG_INTERVENCAO_DESATIVADA = "Intervenção do Supervisor Desativada"
                AGENTE_MSG_SERVIDOR_NAO_RESPONDE = "Servidor LanmeZo não responde, verifique conexões de rede e configuração do sistema. Efetue login novamente!"
                AGENTE_MSG_CHAMADA_RETENCAO = "Chamada em retenção a mais de 1 minuto!"
                AGENTE_MSG_CLIENTE_DESCONECTADO = "Servidor não localizado. Contate o Supervisor."
                AGENTE_MSG_Limitepausaeventual = "Limite de pausa eventual atingido. Aguarde."
                AGENTE_MSG_ESCUTANDO_OGM = "ESCUTANDO MSG"
                AGENTE_MSG_RECHAMADA = "RECHAMADA"
                SELECIONA_Msg_MsgBox = "SEM PERMISSÃO PARA TRANSFERIR!"
                AGENTE_MSG_CONFFIMGRAVACAO = "Confirma Encerramento de Gravação?"

            ' Spanish texts for the listed codes. This branch does not set
            ' AGENTE_TIP_TEMP_AGENTE_RAMAL or AGENTE_TIP_TEMP_AGENTE_RAMAL2, so they keep any
            ' earlier value, which is Nothing on a first call.
            Case "CL", "AR", "CO", "BO", "CR", "ES", "NI", "PA", "PE", "RE", "UR", "VE", "PY", "UY", "MX", "HN", "SV", "GT", "DO", "EC"

                AGENTE_TITULO = "LanmeZo Cliente"
                AGENTE_ROT_TITULO = "LanmeZo Cliente"
                AGENTE_ROT_SERVICO = "Servicio"
                AGENTE_ROT_ATENDIMENTO = "Atendimiento"
                AGENTE_ROT_TELEFONE = "Teléfono"
                AGENTE_ROT_NOME = " Nombre"
                AGENTE_ROT_ESPERA = "Espera  00"
                AGENTE_ROT_TEMPO = "Tiempo 00:00"
                AGENTE_ROT_PAUSA = "PAUSA CON DISCAPACIDAD"
                AGENTE_ROT_TEMPO_RAMAL = "Tiempo Anexo:"
                AGENTE_ROT_TEMPO_ESTADO = "00:00:00"
                AGENTE_ROT_MENSAGEM = " ANEXO LIBRE"
                AGENTE_ROT_NOME_ASSINANTE = "Nombre"
                AGENTE_ROT_PESQUISA = "Búsqueda"
                AGENTE_ROT_INCLUSAO = "Incluir Registro"
                AGENTE_ROT_GRUPO = "text1"
                AGENTE_ROT_AGENTE = "text"
                AGENTE_ROT_DATA = "00\00\0000"
                AGENTE_ROT_HORA = " 00:00:00"
                AGENTE_ROT_VERSAO = "Versión"
                AGENTE_ROT_NUMERO_VERSAO = ""
                ' The three pause captions are empty strings here and in the English branch, so
                ' anything showing them displays nothing for these regions.
                AGENTE_PAUSA_LOGIN = ""
                AGENTE_PAUSA_EVENTUAL = ""
                AGENTE_PAUSA_PRODUTIVA = ""

                AGENTE_TIP_txtservico = "Servicio"
                AGENTE_TIP_txtatendimento = "Número de Atención"
                AGENTE_TIP_txtTelefone = "Teléfono del cliente"
                AGENTE_TIP_txtAssinante = "Nombre del cliente "


                AGENTE_TIP_btnsinalizacao = "Gire a la vuelta \ fuera audible"
                AGENTE_TIP_btnsenha = "Cambiar la contraseña de agente "
                AGENTE_TIP_btnconfiguracao = " Ajustes P.A"
                AGENTE_TIP_btnsair = " Salir del sistema"


                AGENTE_TIP_DATA = "Fecha Actual"
                AGENTE_TIP_HORA = "Tiempo"
                AGENTE_TIP_GRUPO = "grupo"
                AGENTE_TIP_AGENTE = "Nombre del agente"
                AGENTE_TIP_ESPERA = "cantidades de enlaces sigue esperando grupo"
                AGENTE_TIP_MAIOR_ESPERA = "más tiempo de espera en el momento "
                AGENTE_TIP_ESTADO_ATUAL = "estado actual de la pausa de control"
                AGENTE_TIP_SITUACAO_RAMAL = "estado actual de la extensión conectada a P.A"
                AGENTE_TIP_TEMPO_ESTADO = "el tiempo empleado en el estado actual"
                AGENTE_TIP_Toolabandonadas = " Buscar Enlaces Perdas"
                AGENTE_TIP_Toolquadroaviso = "Quadro de Avisos"
                AGENTE_TIP_Toolagendainterna = "Lista Interna de Ramais"
                AGENTE_TIP_Toolajuda = "Sobre el sistema"

                AGENTE_TIP_toolatender = "Teléfono Contestación de llamadas <ENTER> "
                AGENTE_TIP_Tooldesligar = "Call Off Telefónica <ESC>"
                AGENTE_TIP_Toolinciardiscagem = "Iniciar <coma> Marcador de teléfono"
                AGENTE_TIP_Toollista = "Abrir lista de agentes y sucursales </>"
                AGENTE_TIP_Tooltrasferir = "trasferimento conexión"
                AGENTE_TIP_Toolconferencia = "El establecimiento de reuniones"
                AGENTE_TIP_toolconferencias = "El establecimiento de reuniones"
                AGENTE_TIP_Toolespera = "Poner en espera de clientes"
                AGENTE_TIP_Toolregistrar_ligacao = "Registro \ récord de asistencia"
                AGENTE_TIP_Toolapoiosupervisor = "Solicitud de Asistencia Consejero del Grupo"
                AGENTE_TIP_Tooliniciar_finalizar_pausa = "Fin \ Start posible pausa"
                AGENTE_TIP_Toolcaptura = "Captura de Llamadas <*>"
                AGENTE_TIP_Toolchat = "Iniciar una conversación a través del teclado"
                AGENTE_TIP_Sobre = "Sobre o Sistema e Licença"
                AGENTE_TIP_Toolinformacao = "Ver Campanha Ativa / Consultar Contatos (Fone)"
                AGENTE_TIP_Toolinclusao = "Insertar / Altera Contacto"

                AGENTE_TIP_SOBRE_SISTEMA = ""

                AGENTE_MSG_SAIDA_SISTEMA = "Confirma Saída do Sistema?"
                AGENTE_MSG_SEM_PERMISSAO_DISCAGEM = "SEM PERMISSÃO PARA DISCAGEM!"
                AGENTE_MSG_SEM_PERMISSAO_CHAT = "SEM PERMISSÃO PARA CHAT!"
                AGENTE_MSG_RAMAL_INAPTO = "RAMAL INAPTO"
                AGENTE_MSG_DISCAGEM_INTERNA = "DISCAGEM INTERNA"
                AGENTE_MSG_LIGACAO_INTERNA = "LIGAÇÃO INTERNA"
                AGENTE_MSG_DISCAGEM_EXTERNA = "DISCAGEM EXTERNA"
                AGENTE_MSG_LIGACAO_EXTERNA = "LIGAÇÃO EXTERNA"
                AGENTE_MSG_CHAMADA_INTERNA = "CHAMADA INTERNA"
                AGENTE_MSG_CHAMADA_EXTERNA = "CHAMADA EXTERNA"
                AGENTE_MSG_RAMAL_BLOQUEADO = "RAMAL BLOQUEADO"
                AGENTE_MSG_RAMAL_INOPERANTE = "RAMAL INOPERANTE"
                AGENTE_MSG_RAMAL_LIVRE = "RAMAL LIVRE"
                AGENTE_MSG_CONSULTA_INTERNA = "CH. CONSULTA INTERNA"
                AGENTE_MSG_CONSULTA_EXTERNA = "CH. CONSULTA EXTERNA"
                AGENTE_MSG_LIGACAO_CONSULTA_INTERNA = "LIG. CONSULTA INTERNA"
                AGENTE_MSG_LIGACAO_CONSULTA_EXTERNA = "LIG. CONSULTA EXTERNA"
                AGENTE_MSG_OCUPADO_INTERNA = "OCUPADO INTERNA"
                AGENTE_MSG_OCUPADO_EXTERNA = "OCUPADO EXTERNA"
                AGENTE_MSG_CONFERENCIA_INTERNA = "CONFERENCIA"
                AGENTE_MSG_CONFERENCIA_EXTERNA = "CONFERENCIA"
                AGENTE_MSG_LIGACAO_ESPERA = "LIGAÇÃO EM ESPERA"
                AGENTE_MSG_NAO_IDENTIFICADA = "NÃO IDENTIFICADA"
                AGENTE_MSG_NUMERO_INVALIDO = "Número inválido para discagem. Verifique!"
                AGENTE_MSG_COMANDO_INVALIDO = "Não foi possível completar o comando. Tente novamente!"
                AGENTE_MSG_DISCAGEM_INVALIDA = "Discagem Inválida"
                AGENTE_MSG_INTERVECAO_SUPERVISOR = "Intervenção do Supervisor Solicitada"
                AGENTE_MSG_INTERVENCAO_DESATIVADA = "Intervenção do Supervisor Desativada"
                AGENTE_MSG_SERVIDOR_NAO_RESPONDE = "Servidor LanmeZo não responde, verifique conexões de rede e configuração do sistema. Efetue login novamente!"
                AGENTE_MSG_CHAMADA_RETENCAO = "Chamada em retenção a mais de 1 minuto!"
                AGENTE_MSG_CLIENTE_DESCONECTADO = "Servidor não localizado. Contate o Supervisor."
                AGENTE_MSG_Limitepausaeventual = "Limite de pausa eventual atingido. Aguarde."
                AGENTE_MSG_ESCUTANDO_OGM = "ESCUTANDO MSG"
                AGENTE_MSG_RECHAMADA = "RECHAMADA"
                SELECIONA_Msg_MsgBox = "SEM PERMISSÃO PARA TRANSFERIR!"
                AGENTE_MSG_CONFFIMGRAVACAO = "Confirma Encerramento de Gravação?"

            ' Any region code not named above ends up here and gets the English captions. The MSG_
            ' texts stay in Portuguese.
            Case Else
                AGENTE_TITULO = "LanmeZo Client"
                AGENTE_ROT_TITULO = "LanmeZo Client"
                AGENTE_ROT_SERVICO = "Service"
                AGENTE_ROT_ATENDIMENTO = "Call"
                AGENTE_ROT_TELEFONE = "Phone"
                AGENTE_ROT_NOME = " Name"
                AGENTE_ROT_ESPERA = "Waiting  00"
                AGENTE_ROT_TEMPO = "Time 00:00"
                AGENTE_ROT_PAUSA = "BREAK OFF"
                AGENTE_ROT_TEMPO_RAMAL = "Time Extension:"
                AGENTE_ROT_TEMPO_ESTADO = "00:00:00"
                AGENTE_ROT_MENSAGEM = " FREE EXTENSION"
                AGENTE_ROT_NOME_ASSINANTE = "Name"
                AGENTE_ROT_PESQUISA = "Search"
                AGENTE_ROT_INCLUSAO = "Include Registration"
                AGENTE_ROT_GRUPO = "text1"
                AGENTE_ROT_AGENTE = "text"
                AGENTE_ROT_DATA = "00\00\0000"
                AGENTE_ROT_HORA = " 00:00:00"
                AGENTE_ROT_VERSAO = "Version"
                AGENTE_ROT_NUMERO_VERSAO = ""
                AGENTE_PAUSA_LOGIN = ""
                AGENTE_PAUSA_EVENTUAL = ""
                AGENTE_PAUSA_PRODUTIVA = ""
                AGENTE_TIP_TEMP_AGENTE_RAMAL2 = "teste"
                AGENTE_TIP_txtservico = "Service"
                AGENTE_TIP_txtatendimento = "Number of Care"
                AGENTE_TIP_txtTelefone = "Telephone Customer"
                AGENTE_TIP_txtAssinante = "Customer Name"
                AGENTE_TIP_btnsinalizacao = "Turn \ Turn off audible"
                AGENTE_TIP_btnsenha = "Change agent password"
                AGENTE_TIP_btnconfiguracao = "Settings P.A"
                AGENTE_TIP_btnsair = "Exit System "
                AGENTE_TIP_GRUPO = "group"
                AGENTE_TIP_AGENTE = "gent name"
                AGENTE_TIP_HORA = "time"
                AGENTE_TIP_DATA = "current date"
                AGENTE_TIP_ESPERA = "cantidad sigue waiting group of loops"
                AGENTE_TIP_MAIOR_ESPERA = "más tiempo en el waiting time "
                AGENTE_TIP_ESTADO_ATUAL = "current state of her pause control"
                AGENTE_TIP_TEMP_AGENTE_RAMAL = "el tiempo empleado en el present state"
                AGENTE_TIP_SITUACAO_RAMAL = "current state of her Extensión connected to P.A"
                AGENTE_TIP_TEMPO_ESTADO = "time staff member in the current state"
                AGENTE_TIP_Sobre = "About System and Licence"
                AGENTE_TIP_Toolinformacao = "Ver Campanha Ativa / Consultar Contatos (Fone)"
                AGENTE_TIP_Toolinclusao = "    Inserts / Amendment Contact"
                AGENTE_TIP_Toolajuda = "About the System"
                AGENTE_TIP_toolatender = "Answering Phone Call <ENTER>"
                AGENTE_TIP_Tooldesligar = "Hang up Phone Call <ESC>"
                AGENTE_TIP_Toolinciardiscagem = "Start Phone Dialer <comma>"
                AGENTE_TIP_Toollista = "open list of agents and branches </>"
                AGENTE_TIP_Tooltrasferir = "trasferimento Connection"
                AGENTE_TIP_Toolconferencia = "Establishing Conference"
                AGENTE_TIP_toolconferencias = "Establishing Conference"
                AGENTE_TIP_Toolespera = "Putting Client Waiting"
                AGENTE_TIP_Toolregistrar_ligacao = "Register \ Record Attendance"
                AGENTE_TIP_Toolapoiosupervisor = "Request Assistance Advisor Group"
                AGENTE_TIP_Tooliniciar_finalizar_pausa = "Start \ End pause Possible"
                AGENTE_TIP_Toolcaptura = "Call Capture <*>"
                AGENTE_TIP_Toolchat = "Start Conversation via Keyboard"
                AGENTE_TIP_Toolabandonadas = "Links Search Lost"
                AGENTE_TIP_Toolquadroaviso = "Quadro de Avisos"
                AGENTE_TIP_Toolagendainterna = "Lista Interna de Ramais"
                AGENTE_TIP_SOBRE_SISTEMA = ""
                AGENTE_MSG_SAIDA_SISTEMA = "Confirma Saída do Sistema?"
                AGENTE_MSG_SEM_PERMISSAO_DISCAGEM = "SEM PERMISSÃO PARA DISCAGEM!"
                AGENTE_MSG_SEM_PERMISSAO_CHAT = "SEM PERMISSÃO PARA CHAT!"
                AGENTE_MSG_RAMAL_INAPTO = "RAMAL INAPTO"
                AGENTE_MSG_DISCAGEM_INTERNA = "DISCAGEM INTERNA"
                AGENTE_MSG_LIGACAO_INTERNA = "LIGAÇÃO INTERNA"
                AGENTE_MSG_DISCAGEM_EXTERNA = "DISCAGEM EXTERNA"
                AGENTE_MSG_LIGACAO_EXTERNA = "LIGAÇÃO EXTERNA"
                AGENTE_MSG_CHAMADA_INTERNA = "CHAMADA INTERNA"
                AGENTE_MSG_CHAMADA_EXTERNA = "CHAMADA EXTERNA"
                AGENTE_MSG_RAMAL_BLOQUEADO = "RAMAL BLOQUEADO"
                AGENTE_MSG_RAMAL_INOPERANTE = "RAMAL INOPERANTE"
                AGENTE_MSG_RAMAL_LIVRE = "RAMAL LIVRE"
                AGENTE_MSG_CONSULTA_INTERNA = "CH. CONSULTA INTERNA"
                AGENTE_MSG_CONSULTA_EXTERNA = "CH. CONSULTA EXTERNA"
                AGENTE_MSG_LIGACAO_CONSULTA_INTERNA = "LIG. CONSULTA INTERNA"
                AGENTE_MSG_LIGACAO_CONSULTA_EXTERNA = "LIG. CONSULTA EXTERNA"
                AGENTE_MSG_OCUPADO_INTERNA = "OCUPADO INTERNA"
                AGENTE_MSG_OCUPADO_EXTERNA = "OCUPADO EXTERNA"
                AGENTE_MSG_CONFERENCIA_INTERNA = "CONFERENCIA"
                AGENTE_MSG_CONFERENCIA_EXTERNA = "CONFERENCIA"
                AGENTE_MSG_LIGACAO_ESPERA = "LIGAÇÃO EM ESPERA"
                AGENTE_MSG_NAO_IDENTIFICADA = "NÃO IDENTIFICADA"
                AGENTE_MSG_NUMERO_INVALIDO = "Número inválido para discagem. Verifique!"
                AGENTE_MSG_COMANDO_INVALIDO = "Não foi possível completar o comando. Tente novamente!"
                AGENTE_MSG_DISCAGEM_INVALIDA = "Discagem Inválida"
                AGENTE_MSG_INTERVECAO_SUPERVISOR = "Intervenção do Supervisor Solicitada"
                AGENTE_MSG_INTERVENCAO_DESATIVADA = "Intervenção do Supervisor Desativada"
                AGENTE_MSG_SERVIDOR_NAO_RESPONDE = "Servidor LanmeZo não responde, verifique conexões de rede e configuração do sistema. Efetue login novamente!"
                AGENTE_MSG_CHAMADA_RETENCAO = "Chamada em retenção a mais de 1 minuto!"
                AGENTE_MSG_CLIENTE_DESCONECTADO = "Servidor não localizado. Contate o Supervisor."
                AGENTE_MSG_Limitepausaeventual = "Limite de pausa eventual atingido. Aguarde."
                AGENTE_MSG_ESCUTANDO_OGM = "ESCUTANDO MSG"
                AGENTE_MSG_RECHAMADA = "RECHAMADA"
                SELECIONA_Msg_MsgBox = "SEM PERMISSÃO PARA TRANSFERIR!"
                AGENTE_MSG_CONFFIMGRAVACAO = "Confirma Encerramento de Gravação?"
        End Select

    End Sub

    ''' <summary>
    ''' Advances the shared counter and returns it, cycling through 1 to 1000000, so it never
    ''' returns 0 once called.
    ''' </summary>
    Public Function NSU() As Long
        ' From 999999 the counter steps to 1000000 and returns that; the next call sees 1000000
        ' and returns 1. The wrap test checks equality only, so it depends on lngNSU staying
        ' inside that range.
        If lngNSU = 1000000 Then lngNSU = 1 Else lngNSU = lngNSU + 1
        Return lngNSU
    End Function

    ''' <summary>
    ''' Opens the gate and, if packets are waiting, sends the oldest one. Each call releases at most
    ''' one packet, because EnviaPacote closes the gate again after writing.
    ''' </summary>
    Public Sub LiberaFilaPacote()
        bEnvio = True
        If colEnvio.Count > 0 Then EnviaPacote()
    End Sub

    ''' <summary>
    ''' Counts EnviaPacote calls made while the gate is closed. When the count passes 3 it resets to
    ''' 0 and the gate reopens, so a gate that LiberaFilaPacote never releases still opens on the
    ''' fourth such call. The counter is not reset when the gate opens any other way, so its count
    ''' carries into the next closed spell.
    ''' </summary>
    Private p As Integer

    ''' <summary>
    ''' Queues pacote when it is not empty, then writes at most one packet, the oldest queued, if
    ''' the gate is open. It returns the byte count from Socket.Send, or 0 when nothing was written.
    ''' Called with no argument, it only tries to flush the head of the queue, which is how
    ''' LiberaFilaPacote uses it.
    ''' </summary>
    Public Function EnviaPacote(Optional ByVal pacote As String = "") As Integer

        Dim numPacote As String
        Dim data As Byte()
        Const delim As String = ";"

        ' While the gate is closed, this blocked call is counted, and more than three such calls
        ' force the gate open before the queue is checked.
        If bEnvio = False Then
            p = p + 1
            If p > 3 Then
                p = 0
                bEnvio = True
            End If
        End If

        Try

            If pacote <> "" Then
                ' The queue key is the numeric value Val reads from the text before the first ';'.
                ' "0042;..." and "42;..." both key to "42", "12a;..." keys to "12", and a first
                ' field with no leading digits keys to "0".
                numPacote = CStr(Val(pacote.Split(CChar(delim))(0)))
                ' A packet whose number is already queued replaces the waiting one. Removing first
                ' avoids the duplicate-key error from Collection.Add, and the new text goes to the
                ' end of the queue rather than the old position.
                If colEnvio.Contains(numPacote) Then
                    colEnvio.Remove(numPacote)
                End If
                colEnvio.Add(pacote, numPacote)
            End If

            ' With exactly one packet queued, the gate is forced open whatever its state, so a
            ' packet arriving at an empty queue is written in this same call.
            If colEnvio.Count = 1 Then
                bEnvio = True
            End If

            ' Only item 1 is written per call. It is removed only after Send returns, so a packet
            ' whose send throws is never taken out of the queue.
            If colEnvio.Count > 0 And bEnvio = True Then
                ' The gate is closed before sending, so later packets wait for LiberaFilaPacote,
                ' the blocked-call counter or a queue of exactly one.
                bEnvio = False
                ' Encoding.Default follows the platform's default encoding, so accented text can
                ' turn into different bytes on differently configured machines.
                data = Text.Encoding.Default.GetBytes(colEnvio.Item(1))
                ' The byte count that Send reports becomes the function result.
                EnviaPacote = varCliente.Sock.Send(data, data.Length, SocketFlags.None)
                colEnvio.Remove(1)
            End If

        Catch ex As Exception

            ' Any failure, such as a socket that is Nothing or closed, is shown in a message box.
            ' End then stops the whole application abruptly, and anything still queued is lost.
            MsgBox(ex.Message)
            End

        End Try

    End Function

    ''' <summary>
    ''' Pairs a numeric code with its description text.
    ''' </summary>
    Public Structure stcMotivo

        Dim Cod As Integer
        Dim Desc As String

    End Structure

    ''' <summary>
    ''' Appends one record to an hourly log file next to the executable. The record holds the
    ''' strStep text and, when colPacote is passed, each of its items numbered from 1 followed by a
    ''' "---- FIM ----" line. Any error, such as a file in use or no write permission, is swallowed,
    ''' so logging never stops the caller but can lose records silently.
    ''' </summary>
    Public Sub LogStep(ByVal strStep As String, Optional ByVal colPacote As Collection = Nothing)

        Dim strTexto As String

        ' vbCr alone separates the lines inside a record, and PrintLine adds its own line end
        ' after the whole text.
        strTexto = "strStep => " & strStep & vbCr

        Try

            Dim log_FI As Integer
            ' FreeFile picks a file number not in use. Each record is opened, written and closed
            ' in one go, so no file stays open between calls.
            log_FI = FreeFile()

            ' An empty collection writes the step line and the terminator. Nothing writes the step
            ' line only, with no terminator.
            If Not IsNothing(colPacote) Then
                If colPacote.Count > 0 Then
                    For i As Integer = 1 To colPacote.Count
                        strTexto = strTexto & "colPacote[" & i & "] => " & colPacote(i) & vbCr
                    Next
                End If

                strTexto = strTexto & "---- FIM ----" & vbCr

                ' The yyyy_MM_dd_HH pattern changes the file name every clock hour, giving one
                ' file per hour. OpenMode.Append creates the file when it does not exist yet.
                FileOpen(log_FI, Application.StartupPath & "\log_" & Format(Now, "yyyy_MM_dd_HH") & ".log", OpenMode.Append)
                PrintLine(log_FI, strTexto)
                FileClose(log_FI)

            Else

                FileOpen(log_FI, Application.StartupPath & "\log_" & Format(Now, "yyyy_MM_dd_HH") & ".log", OpenMode.Append)
                PrintLine(log_FI, strTexto)
                FileClose(log_FI)

            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Shows a dialog with ShowDialog, then enables again the windows that were enabled before it,
    ''' as .NET's ShowDialog does. Mono enables them only when the dialog closes, not when it
    ''' disposes itself (Me.Dispose()).
    ''' </summary>
    Public Sub MostraDialogo(ByVal dialogo As Form)
        ' The snapshot is taken before ShowDialog because, while the dialog is up, the other forms
        ' are disabled and could no longer be told apart from those that were disabled beforehand.
        Dim habilitadas As List(Of Form) = Application.OpenForms.Cast(Of Form).Where(Function(f) f.Enabled).ToList()
        ' Blocks until the dialog closes or hides. The dialog is not disposed here.
        dialogo.ShowDialog()
        For Each f As Form In habilitadas
            ' Forms disposed while the dialog was open are skipped, and forms that were already
            ' disabled before the call stay disabled.
            If Not f.IsDisposed Then f.Enabled = True
        Next
    End Sub

End Module
