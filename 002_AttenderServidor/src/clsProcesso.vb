''' <summary>
''' Holds one client connection's session, agent or supervisor, and speaks a text protocol over its
''' socket: Receive and AbrePacote buffer incoming text, cut out frames that run from Chr(3) to
''' Chr(7), split them on ';' and hand them to AnalisaPacote, which dispatches on the first field to
''' one RecebePacote handler. Most handlers answer on the same socket with a frame that repeats the
''' command code and the second field, followed by a result. Agent and extension state changes go
''' through AlteraEstadoAgente and AlteraEstadoRamal, which add up per-state counts and durations
''' and broadcast a monitoring frame to every session in colProcesso whose TipoProcesso is
''' ProcessoSupervisor. Call control runs through the CTI object of the clsDispositivo bound at
''' login, found by extension in colDispositivo, so the call handlers need a successful login first.
''' Sessions share colProcesso, colDispositivo, colPedeNumero and gIntervencaoSupervisor with each
''' other.
''' </summary>
Public Class clsProcesso
    ''' <summary>
    ''' Extension device bound in RecebePacoteLogin; it stays Nothing when the login extension is
    ''' not found in colDispositivo or is not a positive number, and every CTI call made through it
    ''' then raises a NullReferenceException.
    ''' </summary>
    Public Dispositivo As clsDispositivo
    ''' <summary>
    ''' Connection of this session; EnviaPacote writes every reply here and disconnects it when a
    ''' send fails.
    ''' </summary>
    Public Socket As System.Net.Sockets.Socket
    ''' <summary>
    ''' Receive buffer: text that arrived after the last Chr(7) waits here until the rest of its
    ''' frame comes in.
    ''' </summary>
    Public strPacote As String
    Dim Sendbyte(4000) As Byte
    Dim strUdpResposta As String
    Public Apelido As String = ""
    ''' <summary>
    ''' Agent and group codes used as keys in the permission, chat, recording and state-record
    ''' queries below.
    ''' </summary>
    Public CodAgente As Long
    Public CodGrupo As Long
    Public Senha As String = ""
    Public Grupo As String = ""
    Public EnderecoIP As String = ""
    ''' <summary>
    ''' Permission flags read at login; Receptivo and ReceptivoPrioritario are only ever set to True
    ''' in this class, and all three go into every agent-state record that AlteraEstadoAgente
    ''' writes.
    ''' </summary>
    Public Ativo As Boolean
    Public Receptivo As Boolean
    Public ReceptivoPrioritario As Boolean
    ''' <summary>
    ''' Both take the login extension; NroRamalLogico identifies the session in monitoring frames
    ''' and in the power dialing lookup.
    ''' </summary>
    Public NroRamalFisico As String
    Public NroRamalLogico As String
    ''' <summary>
    ''' Current agent state; the default 0 is AgenteLogin.
    ''' </summary>
    Public EstadoAgente As ictiEstadoAgente
    ''' <summary>
    ''' Set by RecebePacoteDiscagem and cleared by AlteraEstadoRamal when a call ends; it decides
    ''' whether a finished LIN_OCUP call is counted as ativo interno or receptivo interno.
    ''' </summary>
    Public ModoAgenteAtivo As Boolean
    Public MotivoPausaProdutiva As Long
    ''' <summary>
    ''' Current extension state as an ictiEstadoRamal code; it changes only through
    ''' AlteraEstadoRamal.
    ''' </summary>
    Public StatusRamal As ictiEstadoRamal
    ''' <summary>
    ''' Defaults to 0, which is ProcessoSupervisor, so a session counts as a supervisor for
    ''' broadcasts until a login or a command 23 sets it to ProcessoAgente.
    ''' </summary>
    Public TipoProcesso As ictiTipoProcesso
    Public HoraLogin As Date
    Public HoraEstadoAgente As Date
    Public HoraEstadoRamal As Date
    ''' <summary>
    ''' Start time of the current agent state in MM/dd/yyyy HH:mm:ss form; AlteraEstadoAgente stores
    ''' it with each new state record before replacing it, so each record carries the time the
    ''' previous state began.
    ''' </summary>
    Public HoraEstadoString As String = ""
    Public NumChamadaAtiva As Integer
    Public NumChamadaReceptiva As Long
    Public CodAtendimento As Long
    Public AssinanteExt As String = ""
    Public RamalConsulta As String = ""
    Public NumTelefone As String = ""
    Public Sincronismo As Boolean
    ''' <summary>
    ''' True while a call is parked by the 'R' key; while it is True and CodAtendimento is non-zero,
    ''' AlteraEstadoRamal keeps the call data and skips call accounting when the extension goes
    ''' idle.
    ''' </summary>
    Public Retencao As Boolean
    ''' <summary>
    ''' Cleared by AlteraEstadoRamal on state changes and reported in the 'P' monitor line.
    ''' </summary>
    Public Selecionado As Boolean
    Public HoraSelecionado As Date
    Public TempoSelecionado As Date
    Public NumServico As String = ""
    Public DescrServico As String = ""
    Public CodServico As Long
    Public GravaAut As Boolean
    Public Matricula As String = ""
    Public Versao As String = ""

    ''' <summary>
    ''' Counts of finished periods per extension state and per pause type; they only grow during the
    ''' session and are reported in every monitoring frame.
    ''' </summary>
    Public NroLivre As Integer
    Public NroAtivoInterno As Integer
    Public NroAtivoExterno As Integer
    Public NroReceptivoInterno As Integer
    Public NroReceptivoExterno As Integer
    Public NroPausaDesligada As Integer
    Public NroPausaEventual As Integer
    Public NroPausaProdutiva As Integer

    ''' <summary>
    ''' Accumulated durations kept as Date values that start at Date.MinValue and grow by TimeSpan;
    ''' reports format them as HH:mm:ss, which shows only the time of day, so 25 hours reads as
    ''' 01:00:00.
    ''' </summary>
    Public TempoLivre As Date
    Public TempoAtivoInterno As Date
    Public TempoAtivoExterno As Date
    Public TempoReceptivoInterno As Date
    Public TempoReceptivoExterno As Date
    Public TempoPausaDesligada As Date
    Public TempoPausaEventual As Date
    Public TempoPausaProdutiva As Date


    ''' <summary>
    ''' Stores only the socket and resets the selection; identity, extension and device are filled
    ''' later by the login command.
    ''' </summary>
    Sub New(ByVal s As System.Net.Sockets.Socket)
        Me.Socket = s
        Me.HoraSelecionado = Now()
        Me.Selecionado = False
    End Sub
    ''' <summary>
    ''' Builds one semicolon-separated line that starts with 'P' and ends with a newline, and hands
    ''' it to EnviarPacoteMonitor with 4 as the first argument. Booleans appear as True or False and
    ''' HoraEstadoAgente uses the default Date text, unlike the Chr(3) frames. strUdpResposta is an
    ''' instance field, so the line is rebuilt from scratch on each call.
    ''' </summary>
    Private Sub EnviaMonitorProcesso()
        Dim p As clsProcesso = Me
        strUdpResposta = "P" & ";"
        strUdpResposta = strUdpResposta & p.NroRamalLogico & ";"
        strUdpResposta = strUdpResposta & p.Apelido & ";"
        strUdpResposta = strUdpResposta & p.Selecionado & ";"
        strUdpResposta = strUdpResposta & p.AssinanteExt & ";"
        strUdpResposta = strUdpResposta & p.StatusRamal & ";"
        strUdpResposta = strUdpResposta & p.EstadoAgente & ";"
        strUdpResposta = strUdpResposta & p.CodAtendimento & ";"

        strUdpResposta = strUdpResposta & p.DescrServico & ";"
        strUdpResposta = strUdpResposta & p.Grupo & ";"
        strUdpResposta = strUdpResposta & p.HoraEstadoAgente & vbNewLine


        EnviarPacoteMonitor(4, strUdpResposta, "")
    End Sub

    ''' <summary>
    ''' Appends the new text to the buffer and passes each complete piece ending in Chr(7),
    ''' terminator included, to AbrePacote, keeping the remainder. Example: a buffer of
    ''' Chr(3)&amp;'16;1;'&amp;Chr(7)&amp;Chr(3)&amp;'2;' gives AbrePacote its first seven
    ''' characters and keeps Chr(3)&amp;'2;' for later input.
    ''' </summary>
    Public Sub Receive(ByVal pac As String)
        Me.strPacote = Me.strPacote + pac
        Do While InStr(Me.strPacote, Chr(7)) > 0
            ' InStr is 1-based, so intPosFinal is also the number of characters to cut, Chr(7)
            ' included.
            Dim intPosFinal As Integer = InStr(Me.strPacote, Chr(7))
            ' The local strPacote shadows the buffer field; Me.strPacote still refers to the
            ' buffer.
            Dim strPacote As String = Mid(Me.strPacote, 1, intPosFinal)
            Me.strPacote = Me.strPacote.Remove(0, intPosFinal)
            AbrePacote(strPacote)
        Loop
    End Sub

    ''' <summary>
    ''' Second buffer used by AbrePacote; text that has a Chr(3) but no Chr(7) yet stays here
    ''' between calls.
    ''' </summary>
    Private pacoteEntrada As String
    ''' <summary>
    ''' Logs the piece, appends it to pacoteEntrada and then repeatedly cuts out the text between
    ''' the first Chr(3) and the next Chr(7) after it, splits it and dispatches it. Example:
    ''' 'x'&amp;Chr(3)&amp;'16;7;'&amp;Chr(7) gives a start of 2 and an end of 8, so Mid(…, 3, 5)
    ''' yields '16;7;' and the leading 'x' is dropped together with the frame.
    ''' </summary>
    Public Sub AbrePacote(ByVal strPacote As String)
        Dim log As New clsLog

        Try

            ' Login (1) and password change (15) frames carry credentials, so only a placeholder
            ' is logged for them; the check applies only when the piece begins with Chr(3).
            If Left(strPacote, 3) = Chr(3) & "1;" Or Left(strPacote, 4) = Chr(3) & "15;" Then
                log.LogAgente(Chr(3) & "***" & Chr(7), Me.Apelido)
            Else
                log.LogAgente(strPacote, Me.Apelido)
            End If

            pacoteEntrada += strPacote
            Dim intFimPacote As Integer
            Dim intIniPacote As Integer
            ' The loop stops when no Chr(3) remains or when the last Chr(3) has no Chr(7) after it
            ' yet; in the second case the incomplete frame stays buffered.
            Do
                intIniPacote = InStr(1, pacoteEntrada, Chr(3))
                If intIniPacote > 0 Then
                    intFimPacote = InStr(intIniPacote + 1, pacoteEntrada, Chr(7))
                    If intFimPacote > 0 Then
                        AnalisaPacote(TrataPacote(Mid(pacoteEntrada, intIniPacote + 1, intFimPacote - intIniPacote - 1)))
                        ' Everything up to and including the Chr(7) is discarded, including any
                        ' characters that came before the Chr(3).
                        pacoteEntrada = Mid(pacoteEntrada, intFimPacote + 1)
                    Else
                        Exit Do
                    End If
                End If
            Loop While (intIniPacote <> 0)
        Catch ex As Exception
            log.LogErro(ex, Me.Apelido, "AbrePacote")
        End Try
    End Sub

    ''' <summary>
    ''' Splits the frame body on ';' into a 1-based Collection, so item 1 is the command code and
    ''' item 2 is the value most handlers echo back. A trailing ';' gives a last empty item:
    ''' '3;45;777;' yields four items. A ';' inside a field cannot be escaped and splits that field.
    ''' After an error it returns Nothing, which makes AnalisaPacote fail and log.
    ''' </summary>
    Private Function TrataPacote(ByVal strPacote As String) As Collection
        Dim Pacote As Collection
        Dim aPacote() As String
        Dim Campo As String
        Try
            Pacote = New Collection
            aPacote = strPacote.Split(";")
            For Each Campo In aPacote
                Pacote.Add(Campo)
            Next
            TrataPacote = Pacote
        Catch ex As Exception
            Dim logUnhandled As New clsLog
            logUnhandled.LogErro(ex, Me.Apelido, "TrataPacote")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Dispatches on the command code in item 1; the string is converted to compare with the
    ''' integer Case values, so '07' also matches 7, and a non-numeric code raises an error that is
    ''' logged here. Codes with no Case, such as 19 or 25, are ignored and get no reply.
    ''' </summary>
    Private Sub AnalisaPacote(ByVal colPacote As Collection)
        Dim x As Integer
        Dim blnEnviaPacote As Boolean

        Try
            '-identifica o codigo do comando utilizado
            Select Case colPacote(1)
                Case 1      '-pacote de abertura de sessao
                    Me.RecebePacoteLogin(colPacote)

                    '--monitoração dos agentes
                    If colProcesso.Count > 0 Then
                        ' After a login, each session re-broadcasts its own monitoring frame, so a
                        ' supervisor that has just logged in receives the state of every session
                        ' and all supervisors receive the whole set again. This runs even when the
                        ' login was rejected.
                        For x = 1 To colProcesso.Count
                            If Not IsNothing(colProcesso.Item(x)) Then colProcesso.Item(x).EnviaPacoteMonitoracaoAgentes()
                        Next
                    End If

                Case 2      '-estado do ramal
                    Me.RecebePacoteEstadoRamal(colPacote)
                Case 3      '-pede numero para discar
                    Me.RecebePacotePedeNumero(colPacote)
                Case 4      '-pausa eventual
                    Me.RecebePacotePausaEventual(colPacote)
                Case 5      '-pausa produtiva
                    Me.RecebePacotePausaProdutiva(colPacote)
                Case 6      '-fila de espera
                    Me.RecebePacoteFilaDeEspera(colPacote)
                Case 7      '-monitoracao de agentes
                    Me.RecebePacoteMonitoracaoAgentes(colPacote)
                Case 8      '-chat
                    Me.RecebePacoteChat(colPacote)
                Case 9      '-disca pelo ramal
                    Me.RecebePacoteDiscaPeloRamal(colPacote)
                Case 10      '-disca
                    Me.RecebePacoteDiscagem(colPacote)
                Case 11     '-lista ramais
                    Me.RecebePacoteListaRamais(colPacote)
                Case 12     '-lista de agentes
                    Me.RecebePacoteListaAgentes(colPacote)
                Case 13     '-alerta para supervisor
                    Me.RecebePacoteAlertaSupervisor(colPacote)
                Case 14     '-motivo pausa produtiva
                    Me.RecebePacoteMotivoPausaProdutiva(colPacote)
                Case 15     '-atualiza senha
                    Me.RecebePacoteAtualizaSenha(colPacote)
                Case 16
                    Me.RecebePacoteHoraServidor(colPacote)
                Case 17
                    Me.RecebePacoteMotivoGravacaoAudio(colPacote)
                Case 18
                    Me.RecebePacoteGravacaoAudio(colPacote)
                Case 20 '--permissao de transferencia
                    Me.RecebePacotePermissaoTransferencia(colPacote)
                Case 21
                    Me.RecebePacoteCsta(colPacote)
                Case 22 'powerdial
                    Me.RecebePacotePowerDialing(colPacote)
                Case 23
                    ' Command 23 marks the session as an agent before the extension snapshot is
                    ' sent, which also removes it from supervisor broadcasts.
                    Me.TipoProcesso = ictiTipoProcesso.ProcessoAgente
                    Me.RecebePacoteMonitorEstadoRamal(colPacote)
                Case 24
                    Me.RecebePacoteLicUpgrade(colPacote)
            End Select
        Catch ex As Exception
            Dim log As New clsLog
            log.LogErro(ex, Me.Apelido, "AnalisaPacote")
            Exit Sub
        End Try
    End Sub

#Region "Pacode de Entrada"
    ''' <summary>
    ''' Expects item 3 as the nickname, 5 the group, 6 the extension, 7 the client type and 8 the
    ''' version, and items 3 to 7 all go to ValidaLogin. A profile above 1 is a rejection and is
    ''' returned in a short '1;id;profile' frame with nothing else changed. A profile of 0 or 1
    ''' loads permissions, sets the session identity, binds the device, records AgenteLogin and
    ''' returns the long '1' frame, after which the device receives the agent's identity.
    ''' </summary>
    Private Sub RecebePacoteLogin(ByVal colPacote As Collection)

        Dim dt As New clsData
        Dim intPerfilAcesso As Integer
        Dim strPacote As String
        Dim bolGravaAut As Boolean
        Dim log As New clsLog

        Try
            strPacote = ""
            intPerfilAcesso = dt.ValidaLogin(colPacote(3), colPacote(4), colPacote(5), colPacote(6), colPacote(7), CodAgente, CodGrupo, GravaAut, Matricula)
            Dim bolRamalInexistente As Boolean = True
            Dim Dispositivo As clsDispositivo

            For Each Dispositivo In colDispositivo
                If Dispositivo.ramal = Trim(colPacote(6)) Then
                    bolRamalInexistente = False
                    Exit For
                End If
            Next

            ' A type 2 client whose extension is not found in colDispositivo is refused with
            ' profile 9, whatever ValidaLogin returned.
            If bolRamalInexistente And colPacote(7) = 2 Then
                intPerfilAcesso = 9
            End If

            '-senha sem senha
            If intPerfilAcesso > 1 Then

                strPacote = strPacote & Chr(3) & "1" & ";"
                strPacote = strPacote & colPacote(2) & ";"
                strPacote = strPacote & intPerfilAcesso & Chr(7)
                EnviaPacote(strPacote)

                Exit Sub

            Else

                '--se o estado retornou 1 eh porque o login foi validado
                Me.Ativo = dt.ConsultaPermissaoAtivoGeral(Me.CodGrupo, Me.CodAgente)
                ' A result of 1 grants Receptivo and 2 grants ReceptivoPrioritario; any other
                ' value leaves both flags as they were.
                Select Case dt.ConsultaPermissaoReceptivo(CodAgente, Me.CodGrupo)
                    Case 1
                        Me.Receptivo = True
                    Case 2
                        Me.ReceptivoPrioritario = True
                End Select

                Me.HoraLogin = Now()
                Me.HoraEstadoAgente = Now()
                Me.HoraEstadoRamal = Now()
                Me.HoraEstadoString = String.Format("{0:MM/dd/yyyy HH:mm:ss}", Now())
                Me.Apelido = Trim(colPacote(3))
                Me.Grupo = Trim(colPacote(5))
                Me.NroRamalFisico = Trim(colPacote(6))
                Me.NroRamalLogico = Trim(colPacote(6))
                Me.Versao = colPacote(8)
                ' Type 1 makes a supervisor and types 2 and 3 make an agent; any other value
                ' leaves TipoProcesso at its default, which is ProcessoSupervisor.
                If Val(colPacote(7)) = 1 Then
                    Me.TipoProcesso = ictiTipoProcesso.ProcessoSupervisor
                ElseIf Val(colPacote(7)) = 2 Or Val(colPacote(7)) = 3 Then
                    Me.TipoProcesso = ictiTipoProcesso.ProcessoAgente
                End If

                For Each Dispositivo In colDispositivo
                    ' An extension is bound only when it matches and is a positive number, so '0'
                    ' or a non-numeric extension leaves Dispositivo as Nothing.
                    If Dispositivo.ramal = Trim(Me.NroRamalLogico) And Val(Me.NroRamalLogico) > 0 Then
                        Me.Dispositivo = Dispositivo
                        Exit For
                    End If
                Next

                ' Recording the login state writes the first state record and broadcasts to
                ' supervisors before the reply below is sent; for a new session EstadoAgente is
                ' still 0 here, so no pause time is added.
                Me.AlteraEstadoAgente(ictiEstadoAgente.AgenteLogin, 0)

                ' The success reply lists the echoed id, the profile, the results of
                ' ConsultaDDDLocal, ConsultaOperadoraPadrao and ConsultaCaminhoGravacaoAudio, the
                ' group and agent codes, GravaAut as 1 or 0, Matricula, the results of
                ' ConsultaSupervisorGrupo and E_SupervisorGrupo, the server assembly version and a
                ' fixed text, in that order.
                strPacote = strPacote & Chr(3) & "1;"
                strPacote = strPacote & colPacote(2) & ";"
                strPacote = strPacote & intPerfilAcesso & ";"
                strPacote = strPacote & dt.ConsultaDDDLocal & ";"
                strPacote = strPacote & dt.ConsultaOperadoraPadrao() & ";"
                strPacote = strPacote & dt.ConsultaCaminhoGravacaoAudio() & ";"
                strPacote = strPacote & Me.CodGrupo & ";"
                strPacote = strPacote & Me.CodAgente & ";"
                strPacote = strPacote & IIf(Me.GravaAut = True, "1", "0") & ";"
                strPacote = strPacote & Me.Matricula & ";"
                strPacote = strPacote & dt.ConsultaSupervisorGrupo(Me.CodGrupo) & ";"
                strPacote = strPacote & dt.E_SupervisorGrupo(Me.CodAgente) & ";"

                strPacote = strPacote & My.Application.Info.Version.ToString & ";"
                strPacote = strPacote & "Draravo;"

                strPacote = strPacote & Chr(7)
                EnviaPacote(strPacote)
                ' The device takes the session identity, and Retencao is copied from the device,
                ' so a retention already active on the extension carries into this session.
                If Not IsNothing(Me.Dispositivo) Then
                    Me.Dispositivo.CodAgente = Me.CodAgente
                    Me.Dispositivo.Apelido = Me.Apelido
                    Me.Dispositivo.CodGrupo = Me.CodGrupo
                    Me.Dispositivo.DescrGrupo = Me.Grupo
                    Me.Dispositivo.TipoProcesso = Me.TipoProcesso

                    Me.Retencao = Me.Dispositivo.RetencaoAtiva

                End If
            End If
        Catch ex As Exception
            log.LogErro(ex, Me.Apelido, "RecebePacoteLogin")
        End Try
        Try
        Catch ex As Exception
            log.LogErro(ex, Me.Apelido, "RecebePacoteLogin CSTA " & Me.Apelido)
        End Try

    End Sub
    ''' <summary>
    ''' NroRamalFisico is a String compared with Integer zeros, so it is converted to a number, and
    ''' a non-numeric extension raises an error that is logged here with no reply sent. Because the
    ''' three constants are all zero, an extension equal to 0 takes the first branch and any other
    ''' numeric one takes the Else branch. Either way the reply carries this session's own
    ''' StatusRamal, read through EstadoRamal(String, ByRef), and it needs a bound Dispositivo to be
    ''' sent.
    ''' </summary>
    Private Sub RecebePacoteEstadoRamal(ByVal colPacote As Collection)
        Dim logPE As New clsLog
        Try
            Dim intEstadoLivre As Integer = 0
            Dim intEstadoOcup As Integer = 0
            Dim intEstadoTRank As Byte = 0
            Dim A As String = ""
            Dim B As String = ""
            Dim C As String = ""
            Dim Externo As String = ""

            Dim crs As Long = 0
            Dim intRetorno As Integer = 0

            If NroRamalFisico = intEstadoLivre Then

                EstadoRamal(intEstadoLivre, intRetorno)

                EnviaPacoteEstadoRamal(intRetorno, A, B, C, Externo)
            ElseIf NroRamalFisico = intEstadoOcup Then

                EstadoRamal(intEstadoOcup, intRetorno)
                EnviaPacoteEstadoRamal(intRetorno, A, B, C, Externo)

            ElseIf NroRamalFisico = intEstadoTRank Then

                EstadoRamal(intEstadoTRank, intRetorno)
                EnviaPacoteEstadoRamal(intRetorno, A, B, C, Externo)

            Else
                EstadoRamal(NroRamalFisico, intRetorno)
                EnviaPacoteEstadoRamal(intRetorno, "", "", "", "")


            End If

        Catch ex As Exception
            logPE.LogErro(ex, "clsProcesso", "RecebePacoteEstadoRamal")
        End Try
    End Sub
    ''' <summary>
    ''' Keeps at most one pending number request per physical extension in colPedeNumero. An entry
    ''' younger than 30 seconds blocks a new one and the reply is '3;id;0'; an older one is removed
    ''' and replaced. Example: requests at 10:00:00 and 10:00:20 give a refusal for the second,
    ''' while a request at 10:00:31 replaces the entry.
    ''' </summary>
    Private Sub RecebePacotePedeNumero(ByVal colPacote As Collection)
        Dim enlace As Long
        Dim log As New clsLog
        Dim strPacote As String = ""
        Try
            For Each Registro As KeyValuePair(Of String, clsPedeNumero) In colPedeNumero
                If Registro.Value.NroRamalFisico = Me.NroRamalFisico Then
                    If DateDiff(DateInterval.Second, Registro.Value.HoraChamada, Now()) > 30 Then
                        ' Removing during the For Each is followed at once by Exit For, so the
                        ' enumerator is not advanced after the change.
                        colPedeNumero.Remove(Me.NroRamalFisico)
                        Exit For
                    Else
                        strPacote = strPacote & Chr(3) & "3;"
                        strPacote = strPacote & colPacote(2) & ";"
                        strPacote = strPacote & 0 & Chr(7)
                        EnviaPacote(strPacote)
                        Exit Sub
                    End If
                End If
            Next
            Dim oPedeNumero As New clsPedeNumero
            ' Val keeps only the leading numeric part of item 3, so 'abc' stores 0.
            oPedeNumero.Numero = Val(colPacote(3))
            oPedeNumero.NroRamalFisico = Me.NroRamalFisico
            oPedeNumero.Enlace = 0
            oPedeNumero.HoraChamada = Now()
            colPedeNumero.Add(Me.NroRamalFisico, oPedeNumero)

            strPacote = strPacote & Chr(3) & "3;"
            strPacote = strPacote & colPacote(2) & ";"
            strPacote = strPacote & enlace & Chr(7)
            EnviaPacote(strPacote)

        Catch ex As Exception
            log.LogErro(ex, "clsProcesso", "RecebePacotePedeNumero")
        End Try
    End Sub
    ''' <summary>
    ''' Item 3 selects the action: '2' enters AgentePausaEventual with no limit, '0' enters
    ''' AgentePausaDesligada, and any other value enters AgentePausaEventual only while fewer
    ''' sessions of the same group are in that state than ConsultaNumMaxPausa allows. The state
    ''' change, with its supervisor broadcast, happens before the reply, which ends in 1 when
    ''' accepted and 2 when refused.
    ''' </summary>
    Private Sub RecebePacotePausaEventual(ByVal colPacote As Collection)
        Dim intNumeroPausas As Integer
        Dim log As New clsLog
        Dim dt As New clsData
        Try
            Dim strPacote As String
            If colPacote(3) = "2" Then
                strPacote = Chr(3) & "4;"
                strPacote = strPacote & colPacote(2) & ";"
                strPacote = strPacote & colPacote(3) & ";1;" & Chr(7)
                Me.AlteraEstadoAgente(ictiEstadoAgente.AgentePausaEventual, 0)
            ElseIf colPacote(3) = "0" Then
                strPacote = Chr(3) & "4;"
                strPacote = strPacote & colPacote(2) & ";"
                strPacote = strPacote & colPacote(3) & ";1;" & Chr(7)
                Me.AlteraEstadoAgente(ictiEstadoAgente.AgentePausaDesligada, 0)
            Else
                '-- Buscando em blocomemoria o estado do agente
                For intCount As Integer = 1 To colProcesso.Count
                    ' The count includes this session if it is already in AgentePausaEventual.
                    ' Example: with a limit of 2 and two colleagues of the group already paused,
                    ' the count is 2, 2 >= 2, and the reply is '4;id;code;2;' with the state
                    ' unchanged.
                    If colProcesso(intCount).EstadoAgente = ictiEstadoAgente.AgentePausaEventual And _
                        colProcesso(intCount).CodGrupo = Me.CodGrupo Then

                        intNumeroPausas = intNumeroPausas + 1

                    End If
                Next intCount

                '--evento ocorrido: pausa enviada :  agente ja possui pausa eventual
                If intNumeroPausas >= dt.ConsultaNumMaxPausa(Me.CodGrupo) Then
                    strPacote = Chr(3) & "4;"
                    strPacote = strPacote & colPacote(2) & ";"
                    strPacote = strPacote & colPacote(3) & ";2;" & Chr(7)
                Else
                    '---evento ocorrido: pausa enviada :  agente  possui pausas liberadas 
                    'envia mensagem para o processo
                    strPacote = Chr(3) & "4;"
                    strPacote = strPacote & colPacote(2) & ";"
                    strPacote = strPacote & colPacote(3) & ";1;" & Chr(7)
                    Me.AlteraEstadoAgente(ictiEstadoAgente.AgentePausaEventual, 0)

                End If

            End If

            EnviaPacote(strPacote)

        Catch ex As Exception
            log.LogErro(ex, "clsProcesso", "RecebePacotePausaEventual")
        End Try

    End Sub
    ''' <summary>
    ''' Always replies with result 1 before changing state; item 3 equal to 1 enters
    ''' AgentePausaProdutiva and any other value enters AgentePausaDesligada, both with item 4 as
    ''' the pause reason. Conversion errors in items 3 or 4 are logged after the reply has already
    ''' gone out.
    ''' </summary>
    Private Sub RecebePacotePausaProdutiva(ByVal colPacote As Collection)
        Dim log As clsLog
        Dim db As New clsData
        Dim strPacote As String

        Try
            strPacote = Chr(3) & "5;"
            strPacote = strPacote & colPacote(2) & ";"
            strPacote = strPacote & colPacote(3) & ";1;" & Chr(7)
            Me.EnviaPacote(strPacote)
            If colPacote(3) = 1 Then
                Me.AlteraEstadoAgente(ictiEstadoAgente.AgentePausaProdutiva, colPacote(4))
            Else
                Me.AlteraEstadoAgente(ictiEstadoAgente.AgentePausaDesligada, colPacote(4))
            End If
        Catch ex As Exception
            log = New clsLog
            log.LogErro(ex, "clsProcesso", "RecebePacotePausaProdutiva")
        End Try

    End Sub
    ''' <summary>
    ''' Sets Sincronismo, asks StatusFilaDeEspera for the call count and waiting time for the value
    ''' in item 2, and replies with a '0;6' frame in the same layout as EnviaPacoteFilaEspera, with
    ''' item 2 where that method puts the service code.
    ''' </summary>
    Private Sub RecebePacoteFilaDeEspera(ByVal colPacote As Collection)
        Dim log As New clsLog
        Try
            Me.Sincronismo = True
            Dim intNroLigacao As Integer, strTempoFila As Long
            StatusFilaDeEspera(colPacote(2), intNroLigacao, strTempoFila)
            Dim strPacote As String = Chr(3) & "0;6;" & intNroLigacao & ";" & strTempoFila & ";" & colPacote(2) & ";" & Chr(7)
            EnviaPacote(strPacote)

        Catch ex As Exception
            log.LogErro(ex, "clsProcesso", "RecebePacoteFilaDeEspera")
        End Try
    End Sub
    ''' <summary>
    ''' Returns one frame with 30 fields for every session whose Apelido is non-empty, in the same
    ''' order as EnviaPacoteMonitoracaoAgentes, so sessions that have not logged in are skipped. The
    ''' three Hora fields here use the default Date text rather than the dd/MM/yyyy HH:mm:ss format
    ''' of the broadcast, while the current server time does use that format.
    ''' </summary>
    Private Sub RecebePacoteMonitoracaoAgentes(ByVal colPacote As Collection)
        Dim log As New clsLog
        Dim x As Integer
        Dim strPacote As String
        Try
            strPacote = ""
            strPacote = Chr(3) & "7;" & colPacote(2) & ";"
            For x = 1 To colProcesso.Count
                If colProcesso(x).Apelido <> "" Then
                    strPacote = strPacote & colProcesso(x).Apelido & ";"
                    strPacote = strPacote & colProcesso(x).CodAgente & ";"
                    strPacote = strPacote & colProcesso(x).Grupo & ";"
                    strPacote = strPacote & colProcesso(x).NroRamalLogico & ";"
                    strPacote = strPacote & colProcesso(x).EstadoAgente & ";"
                    strPacote = strPacote & colProcesso(x).StatusRamal & ";"
                    strPacote = strPacote & colProcesso(x).HoraLogin & ";"
                    strPacote = strPacote & colProcesso(x).HoraEstadoAgente & ";"
                    strPacote = strPacote & colProcesso(x).HoraEstadoRamal & ";"
                    strPacote = strPacote & String.Format("{0:dd/MM/yyyy HH:mm:ss}", Now) & ";"
                    strPacote = strPacote & colProcesso(x).CodGrupo & ";"
                    strPacote = strPacote & colProcesso(x).NroLivre & ";"
                    strPacote = strPacote & colProcesso(x).NroAtivoInterno & ";"
                    strPacote = strPacote & colProcesso(x).NroAtivoExterno & ";"
                    strPacote = strPacote & colProcesso(x).NroReceptivoInterno & ";"
                    strPacote = strPacote & colProcesso(x).NroReceptivoExterno & ";"
                    strPacote = strPacote & colProcesso(x).NroPausaDesligada & ";"
                    strPacote = strPacote & colProcesso(x).NroPausaEventual & ";"
                    strPacote = strPacote & colProcesso(x).NroPausaProdutiva & ";"
                    strPacote = strPacote & String.Format("{0:HH:mm:ss}", colProcesso(x).TempoLivre) & ";"
                    strPacote = strPacote & String.Format("{0:HH:mm:ss}", colProcesso(x).TempoAtivoInterno) & ";"
                    strPacote = strPacote & String.Format("{0:HH:mm:ss}", colProcesso(x).TempoAtivoExterno) & ";"
                    strPacote = strPacote & String.Format("{0:HH:mm:ss}", colProcesso(x).TempoReceptivoInterno) & ";"
                    strPacote = strPacote & String.Format("{0:HH:mm:ss}", colProcesso(x).TempoReceptivoExterno) & ";"
                    strPacote = strPacote & String.Format("{0:HH:mm:ss}", colProcesso(x).TempoPausaDesligada) & ";"
                    strPacote = strPacote & String.Format("{0:HH:mm:ss}", colProcesso(x).TempoPausaEventual) & ";"
                    strPacote = strPacote & String.Format("{0:HH:mm:ss}", colProcesso(x).TempoPausaProdutiva) & ";"
                    ' NumTelefone, set by RecebePacoteDiscagem, takes precedence over AssinanteExt
                    ' from the device; AlteraEstadoRamal clears both when the call ends.
                    strPacote = strPacote & IIf(colProcesso(x).NumTelefone = "", colProcesso(x).AssinanteExt, colProcesso(x).NumTelefone) & ";"
                    strPacote = strPacote & colProcesso(x).RamalConsulta & ";"
                    strPacote = strPacote & colProcesso(x).CodServico & ";"


                End If
            Next
            strPacote = strPacote & Chr(7)

            EnviaPacote(strPacote)

        Catch ex As Exception
            log.LogErro(ex, "clsProcesso", "RecebePacoteMonitoracaoAgentes")
        End Try
    End Sub
    ''' <summary>
    ''' Looks up the target session by the Apelido in item 3, ignoring case and taking the first
    ''' match. A target with a positive group is reached only if ConsultaPermissaoChat allows it; a
    ''' target with group 0 is reached without a check. The message in item 4 goes straight to the
    ''' target's socket, and the sender gets 1 if it was sent and 0 otherwise. Because TrataPacote
    ''' splits on ';', only the text before a ';' in the message is forwarded.
    ''' </summary>
    Private Sub RecebePacoteChat(ByVal colPacote As Collection)
        Dim CodAgenteDestino As Long
        Dim CodGrupoDestino As Long
        Dim log As New clsLog
        Dim dt As New clsData
        Dim objProc As clsProcesso
        Dim strPacote As String = ""
        Dim Dispositivo As clsDispositivo
        Try
            objProc = Nothing
            For intCount As Integer = 1 To colProcesso.Count
                If UCase(colProcesso(intCount).Apelido) = UCase(colPacote(3)) Then
                    CodAgenteDestino = colProcesso(intCount).CodAgente
                    CodGrupoDestino = colProcesso(intCount).CodGrupo
                    objProc = colProcesso(intCount)
                    Exit For
                End If
            Next
            ' CodGrupoDestino stays 0 when no session matched, which sends an unknown target to
            ' the Else branch and a 0 reply.
            If CodGrupoDestino > 0 Then
                If dt.ConsultaPermissaoChat(Me.CodAgente, Me.CodGrupo, CodAgenteDestino, CodGrupoDestino) Then
                    EnviaPacoteChat(Me.Apelido, colPacote(4), objProc.Socket)
                    strPacote = Chr(3) & "8;"
                    strPacote = strPacote & colPacote(2) & ";"
                    strPacote = strPacote & 1 & ";" & Chr(7)
                Else
                    strPacote = Chr(3) & "8;"
                    strPacote = strPacote & colPacote(2) & ";"
                    strPacote = strPacote & 0 & ";" & Chr(7)
                End If
            Else
                If Not IsNothing(objProc) Then EnviaPacoteChat(Me.Apelido, colPacote(4), objProc.Socket)
                strPacote = Chr(3) & "8;"
                strPacote = strPacote & colPacote(2) & ";"
                strPacote = strPacote & IIf(IsNothing(objProc), 0, 1) & ";" & Chr(7)
            End If
            EnviaPacote(strPacote)
        Catch ex As Exception
            log.LogErro(ex, "clsProcesso", "RecebePacoteChat")
        End Try
    End Sub
    ''' <summary>
    ''' Item 6 first selects a retention action: 'R' parks the current call on the same extension
    ''' and then clears the connection, 'C' makes a new call and sends a DTMF string only if
    ''' LocalizaRetencao finds a retained call, and 'T' sends a DTMF string on the current call. The
    ''' first character of item 4, read with Asc, then selects a key command, and the reply
    ''' '9;id;flag' carries 1 unless a permission check on a non-zero key type in item 5 refuses.
    ''' </summary>
    Private Sub RecebePacoteDiscaPeloRamal(ByVal colPacote As Collection)
        Dim dt As New clsData
        Dim strPacote As String
        Dim strAtivo As String
        Dim strTipoTecla As String
        Try
            strPacote = ""
            strAtivo = ""
            strTipoTecla = colPacote(5)


            If colPacote(6) = "R" Then
                '-- comando retenção 
                Dispositivo.CTI.EnviaDadosCentral(Dispositivo.CTI.ParkCall(Dispositivo.ramal, Dispositivo.callId, Dispositivo.ramal))
                ' Clearing strTipoTecla skips the permission check below, so parking and recovery
                ' always reply 1.
                strTipoTecla = ""
                Me.Retencao = True
                Dispositivo.CTI.EnviaDadosCentral(Dispositivo.CTI.ClearConnection(Dispositivo.ramal, ""))
            ElseIf colPacote(6) = "C" Then

                Dim Retencao As clsDispositivo = Dispositivo.CTI.LocalizaRetencao(Dispositivo.ramal)

                ' Recovery is attempted only when a retained call exists for this extension; the
                ' new call has no destination, and the DTMF string goes out on the device's
                ' callId.
                If Not IsNothing(Retencao) Then
                    Dispositivo.CTI.EnviaDadosCentral(Dispositivo.CTI.MakeCall(Dispositivo.ramal, ""))
                    Dispositivo.CTI.EnviaDadosCentral(Dispositivo.CTI.SendDTMFTones(Dispositivo.ramal, Dispositivo.callId, ".571*"))
                End If
                strTipoTecla = ""
                Me.Retencao = False
            ElseIf colPacote(6) = "T" Then
                Dispositivo.CTI.EnviaDadosCentral(Dispositivo.CTI.SendDTMFTones(Dispositivo.ramal, Dispositivo.callId, ".#0"))
            End If


            ' An empty item 4 means no key command, and the reply is 1 without a permission check.
            If colPacote(4) = "" Then
                strAtivo = "1"
            Else
                ' Codes 250 and 251 take no action here but still go through the permission check
                ' below.
                If Asc(colPacote(4)) = 250 Then
                    '-- comando login dispositivo
                ElseIf Asc(colPacote(4)) = 251 Then
                    '-- comando logout dispositivo
                ElseIf Asc(colPacote(4)) = 252 Then
                    '-- comando reativa chamada 
                    Dispositivo.CTI.EnviaDadosCentral(Dispositivo.CTI.ConferenceCall(Dispositivo.retencaoDevice, Dispositivo.retencaoCallId, Dispositivo.ramal, Dispositivo.callId))

                ElseIf Asc(colPacote(4)) = 253 Then
                    '-- comando logout dispositivo
                    Dispositivo.CTI.EnviaDadosCentral(Dispositivo.CTI.ClearConnection(Dispositivo.ramal, ""))

                ElseIf Asc(colPacote(4)) = 254 Then
                    '--comando discar
                    If colPacote(4).ToString.Trim.Length = 1 And colPacote(5).ToString.Trim = "0" And colPacote(6).ToString.Trim = "" Then
                        ' A lone code 254 with key type '0' and no number acts on the hook: it
                        ' answers the device's current call when callId is set and otherwise makes
                        ' a call with no destination.
                        If Dispositivo.callId = "" Then
                            Dispositivo.CTI.EnviaDadosCentral(Dispositivo.CTI.MakeCall(Dispositivo.ramal, ""))
                        Else
                            Dispositivo.CTI.EnviaDadosCentral(Dispositivo.CTI.AnswerCall(Dispositivo.ramal, Dispositivo.callId))
                        End If
                    ElseIf colPacote(4).ToString.Trim.Length = 1 Then
                        ' A lone code 254 with any other key type or number dials the number in
                        ' item 6.
                        Dispositivo.CTI.EnviaDadosCentral(Dispositivo.CTI.MakeCall(Dispositivo.ramal, colPacote(6)))
                    ElseIf Mid(colPacote(4), 2, 1) = "5" Then

                        ' Code 254 followed by '5' is a pickup: the digits from the third
                        ' character onward name the extension to take the ringing call from.
                        Dim strDisc As String = ""

                        For x As Integer = 3 To Len(colPacote(4))
                            If IsNumeric(Mid(colPacote(4), x, 1)) Then
                                strDisc &= Mid(colPacote(4), x, 1)
                            End If
                        Next

                        ' Only fewer than 7 digits count as an extension, and a single digit is
                        ' turned into 0. Example: Chr(254)&'5'&'2001' picks up from a ringing
                        ' station 2001, while Chr(254)&'5' or Chr(254)&'5'&'7' becomes 0, a group
                        ' pickup.
                        If Mid(colPacote(4), 2, 1) = 5 And strDisc.Trim.Length < 7 Then

                            If strDisc.Trim.Length = 1 Then strDisc = "0"
                            Dim Ring As Date = Date.MaxValue
                            Dim Rdg As clsDispositivo = Nothing
                            For Each Dv As clsDispositivo In colDispositivo
                                ' A group pickup takes the station of this group that has been
                                ' ringing longest, judged by the earliest HoraRing; Ring starts at
                                ' Date.MaxValue, so any ringing station wins the first comparison.
                                If Val(strDisc) = 0 Then
                                    If Dv.CodGrupo = Me.CodGrupo And Dv.categoria = ReqDeviceCategoryAsnEnum.STATION Then
                                        If (Dv.estado = AttenderServidor.EstadoRamal.RING Or Dv.estado = AttenderServidor.EstadoRamal.RING_CONSULTA Or Dv.estado = AttenderServidor.EstadoRamal.RING_CONSULTA_EXTERNA Or Dv.estado = AttenderServidor.EstadoRamal.RING_EXTERNO) Then
                                            If Dv.HoraRing < Ring Then
                                                Ring = Dv.HoraRing
                                                Rdg = Dv
                                            End If
                                        End If
                                    End If
                                Else
                                    ' A named pickup takes the first ringing station whose
                                    ' extension equals the digits, whatever its group.
                                    If Dv.categoria = ReqDeviceCategoryAsnEnum.STATION Then
                                        If (Dv.estado = AttenderServidor.EstadoRamal.RING Or Dv.estado = AttenderServidor.EstadoRamal.RING_CONSULTA Or Dv.estado = AttenderServidor.EstadoRamal.RING_CONSULTA_EXTERNA Or Dv.estado = AttenderServidor.EstadoRamal.RING_EXTERNO) Then
                                            If Dv.ramal = Trim(strDisc) Then
                                                Rdg = Dv
                                                Exit For
                                            End If
                                        End If
                                    End If
                                End If
                            Next

                            ' DivertCall moves the chosen ringing call to this session's
                            ' extension; when no ringing station matches, nothing is sent.
                            If Not IsNothing(Rdg) Then Dispositivo.CTI.EnviaDadosCentral(Dispositivo.CTI.DivertCall(Rdg.ramal, Rdg.callId, Dispositivo.ramal, False))
                        End If
                    End If
                ElseIf Asc(colPacote(4)) = 255 Then
                    '--comando Jump
                    Dim strJump As String = ""
                    ' Code 255 keeps only the digits of item 6 and sends them as DTMF on the
                    ' current call; when there are no digits, nothing is sent.
                    For x As Integer = 1 To Len(colPacote(6))
                        If IsNumeric(Mid(colPacote(6), x, 1)) Then
                            strJump = strJump & Mid(colPacote(6), x, 1)
                        End If
                    Next
                    If strJump.Trim <> "" Then
                        Dispositivo.CTI.EnviaDadosCentral(Dispositivo.CTI.SendDTMFTones(Dispositivo.ramal, Dispositivo.callId, strJump))
                    End If
                End If

                ' A non-zero key type in item 5 needs ConsultaPermissaoAtivo to pass, with item 6
                ' as the number; a key type that is 0, empty or non-numeric gives Val 0 and skips
                ' the check.
                If Val(strTipoTecla) <> 0 Then
                    If dt.ConsultaPermissaoAtivo(False, colPacote(6), colPacote(5), Me.CodGrupo, Me.CodAgente) Then
                        strAtivo = "1"
                    Else
                        strAtivo = "0"
                    End If
                Else
                    strAtivo = "1"

                End If
            End If


            strPacote = strPacote & Chr(3) & "9;"
            strPacote = strPacote & colPacote(2) & ";"
            strPacote = strPacote & strAtivo & ";"
            strPacote = strPacote & Chr(7)
            EnviaPacote(strPacote)

        Catch ex As Exception
            Dim logError As New clsLog
            logError.LogErro(ex, "clsProcesso", "RecebePacoteDiscaPeloRamal")
        End Try
    End Sub
    ''' <summary>
    ''' Marks the session as in active mode first, so the call that follows is counted as ativo
    ''' interno by AlteraEstadoRamal if it ends from LIN_OCUP. An empty number in item 4 hangs up
    ''' the current call. Mode '1' in item 3 dials the number as given, making a new call when the
    ''' extension is idle (LIN_INTE) and diverting the current call otherwise. Mode '0' needs
    ''' ConsultaPermissaoAtivo and then dials the number without its first character, so '41234'
    ''' dials '1234'. Any other mode leaves the flag empty, giving '10;id;;'.
    ''' </summary>
    Private Sub RecebePacoteDiscagem(ByVal colPacote As Collection)
        Dim log As New clsData
        Dim logError As clsLog
        Dim strPacote As String
        Dim strAtivo As String

        Try
            strPacote = ""
            strAtivo = ""
            Me.ModoAgenteAtivo = True
            If colPacote(4) = "" Then
                Me.Dispositivo.CTI.EnviaDadosCentral(Me.Dispositivo.CTI.ClearConnection(Me.NroRamalFisico, Me.Dispositivo.callId))
                strAtivo = "1"
            ElseIf colPacote(3) = "1" Then
                Me.NumTelefone = colPacote(4)
                If Me.StatusRamal = ictiEstadoRamal.ictiLIN_INTE Then
                    Me.Dispositivo.CTI.EnviaDadosCentral(Me.Dispositivo.CTI.MakeCall(Me.NroRamalFisico, colPacote(4)))
                Else
                    Me.Dispositivo.CTI.EnviaDadosCentral(Me.Dispositivo.CTI.DivertCall(Me.NroRamalLogico, Me.Dispositivo.callId, colPacote(4), False))
                End If
                strAtivo = "1"
            ElseIf colPacote(3) = "0" Then
                If log.ConsultaPermissaoAtivo(True, colPacote(4), 1, Me.CodGrupo, Me.CodAgente) Then
                    Me.NumTelefone = Mid(colPacote(4), 2)
                    Me.Dispositivo.CTI.EnviaDadosCentral(Me.Dispositivo.CTI.MakeCall(Me.NroRamalFisico, Me.NumTelefone))
                    strAtivo = "1"
                Else
                    strAtivo = "0"
                End If
            End If
            strPacote = strPacote & Chr(3) & "10;"
            strPacote = strPacote & colPacote(2) & ";"
            strPacote = strPacote & strAtivo & ";"
            strPacote = strPacote & Chr(7)
            EnviaPacote(strPacote)
        Catch ex As Exception
            logError = New clsLog
            logError.LogErro(ex, "clsProcesso", "RecebePacoteDiscaPeloRamal")
        End Try
    End Sub
    ''' <summary>
    ''' Replies '11;id;1;' followed by a number;description;state triple for each extension from
    ''' ConsultaDescricaoRamal; the state comes from the one-argument EstadoRamal and is 1
    ''' (ictiLIN_ENTR) for an extension with no matching station device.
    ''' </summary>
    Sub RecebePacoteListaRamais(ByVal colPacote As Collection)
        Dim log As New clsLog
        Dim db As New clsData
        Dim colRamais As Collection
        Dim strPacote As String = ""

        Try
            strPacote = Chr(3) & "11;" & colPacote(2) & ";1;"
            colRamais = db.ConsultaDescricaoRamal()
            For Each cslRamal As Collection In colRamais
                strPacote = strPacote & cslRamal.Item("NumRamal") & ";" & cslRamal.Item("DescrRamal") & ";" & EstadoRamal(cslRamal.Item("NumRamal").ToString) & ";"
            Next
            strPacote = strPacote & Chr(7)

            EnviaPacote(strPacote)

        Catch ex As Exception
            log.LogErro(ex, "clsProcesso", "RecebePacoteListaRamais")
        End Try

    End Sub
    ''' <summary>
    ''' Lists the nickname, logical extension, extension state and agent state of every logged-in
    ''' session, holding a lock on colProcesso while it reads.
    ''' </summary>
    Private Sub RecebePacoteListaAgentes(ByVal colPacote As Collection)
        Dim x As Integer
        Dim strPacote As String = ""
        Dim log As New clsLog

        Try
            strPacote = Chr(3) & "12;" & colPacote(2) & ";1;"

            SyncLock colProcesso
                For x = 1 To colProcesso.Count
                    If colProcesso(x).Apelido <> "" Then
                        strPacote = strPacote & colProcesso(x).Apelido & ";"
                        strPacote = strPacote & colProcesso(x).NroRamalLogico & ";"
                        strPacote = strPacote & colProcesso(x).StatusRamal & ";"
                        strPacote = strPacote & colProcesso(x).EstadoAgente & ";"
                    End If
                Next
            End SyncLock
            strPacote = strPacote & Chr(7)
            EnviaPacote(strPacote)
        Catch ex As Exception
            log.LogErro(ex, "clsProcesso", "RecebePacoteListaAgentes")
        End Try
    End Sub
    ''' <summary>
    ''' Forwards a '0;13;nickname;flag' frame to every logged-in supervisor session and sends no
    ''' reply to the sender. Afterwards, outside the error handler, flag '1' appends an intervention
    ''' record for this extension to gIntervencaoSupervisor, and any other value calls
    ''' LimpaIntervencao for it.
    ''' </summary>
    Private Sub RecebePacoteAlertaSupervisor(ByVal colPacote As Collection)
        Dim log As New clsLog
        Try
            For x As Integer = 1 To colProcesso.Count
                If colProcesso(x).TipoProcesso = ictiTipoProcesso.ProcessoSupervisor And colProcesso(x).Apelido <> "" Then
                    colProcesso(x).EnviaPacote(Me.EnviaPacoteAlertaSupervisor(Me.Apelido, colPacote(3)))

                End If
            Next
        Catch ex As Exception
            log.LogErro(ex, "clsProcesso", "RecebePacoteAlertaSupervisor")
        End Try

        If colPacote(3) = "1" Then
            ' Each record has the form extension;3;;agent;group; and ends with '|', so extension
            ' 2001, agent 15 and group 4 give '2001;3;;15;4;|'.
            gIntervencaoSupervisor &= Me.NroRamalFisico & ";3;;" & Me.CodAgente & ";" & Me.CodGrupo & ";|"
        Else
            LimpaIntervencao(Me.NroRamalFisico)
        End If

    End Sub
    ''' <summary>
    ''' Replies with the result of ConsultaMotivoPausaProdutiva for this agent and group as a single
    ''' field.
    ''' </summary>
    Private Sub RecebePacoteMotivoPausaProdutiva(ByVal colPacote As Collection)
        Dim strPacote As String
        Dim log As New clsLog
        Dim db As New clsData
        Try
            strPacote = Chr(3) & "14;"
            strPacote = strPacote & colPacote(2) & ";"
            strPacote = strPacote & db.ConsultaMotivoPausaProdutiva(Me.CodAgente, Me.CodGrupo) & ";"
            strPacote = strPacote & Chr(7)
            EnviaPacote(strPacote)
        Catch ex As Exception
            log.LogErro(ex, "clsProcesso", "RecebePacoteMotivoPausaProdutiva")
        End Try

    End Sub
    ''' <summary>
    ''' Passes items 3 and 4 to AtualizaSenha and returns its result code; AbrePacote keeps these
    ''' frames out of the agent log.
    ''' </summary>
    Private Sub RecebePacoteAtualizaSenha(ByVal colPacote As Collection)
        Dim intRetorno As Integer
        Dim log As New clsLog
        Dim db As New clsData
        Dim strPacote As String
        Try

            intRetorno = db.AtualizaSenha(colPacote(3), colPacote(4))

            strPacote = Chr(3) & "15;"
            strPacote = strPacote & colPacote(2) & ";"
            strPacote = strPacote & intRetorno & ";"
            strPacote = strPacote & Chr(7)
            EnviaPacote(strPacote)

        Catch ex As Exception
            log.LogErro(ex, "clsProcesso", "RecebePacoteAtualizaSenha")
        End Try

    End Sub
    ''' <summary>
    ''' Returns the server date as dd/MM/yyyy and the time as HH:mm:ss in two fields; Now is read
    ''' once for each, so the two can straddle midnight.
    ''' </summary>
    Private Sub RecebePacoteHoraServidor(ByVal colPacote As Collection)
        Dim log As New clsLog
        Dim strPacote As String

        Try
            strPacote = ""
            strPacote = Chr(3) & "16;"
            strPacote = strPacote & colPacote(2) & ";"
            strPacote = strPacote & String.Format("{0:dd/MM/yyyy}", Now) & ";"
            strPacote = strPacote & String.Format("{0:HH:mm:ss}", Now) & ";" & Chr(7)
            EnviaPacote(strPacote)
        Catch ex As Exception
            log.LogErro(ex, "clsProcesso", "RecebePacoteHoraServidor")
        End Try

    End Sub
    ''' <summary>
    ''' Replies with the result of ConsultaMotivoGravacaoAudio as a single field.
    ''' </summary>
    Private Sub RecebePacoteMotivoGravacaoAudio(ByVal colPacote As Collection)
        Dim log As New clsLog
        Dim db As New clsData
        Dim strPacote As String

        Try
            strPacote = Chr(3) & "17;"
            strPacote = strPacote & colPacote(2) & ";"
            strPacote = strPacote & db.ConsultaMotivoGravacaoAudio() & ";"
            strPacote = strPacote & Chr(7)
            EnviaPacote(strPacote)
        Catch ex As Exception
            log.LogErro(ex, "clsProcesso", "RecebePacoteMotivoGravacaoAudio")
        End Try

    End Sub
    ''' <summary>
    ''' Records an audio recording through IncluiRegistroGravacaoAudio using items 3 to 6. With more
    ''' than 7 items, item 7 supplies the attendance code and item 8 the last argument; otherwise
    ''' CodAtendimento and an empty string are used. The count includes the empty item after a
    ''' trailing ';': '18;id;a;b;c;d;' has 7 items and takes the second path, while
    ''' '18;id;a;b;c;d;e;f;' has 9 and takes the first.
    ''' </summary>
    Private Sub RecebePacoteGravacaoAudio(ByVal colPacote As Collection)
        Dim log As New clsLog
        Dim db As New clsData
        Dim strPacote As String = ""

        Try
            If colPacote.Count > 7 Then
                strPacote = Chr(3) & "18;"
                strPacote = strPacote & colPacote(2) & ";"
                strPacote = strPacote & db.IncluiRegistroGravacaoAudio(Me.CodAgente, Me.CodGrupo, colPacote(7), colPacote(3), colPacote(4), colPacote(5), colPacote(6), colPacote(8)) & ";"
                strPacote = strPacote & Chr(7)
            Else
                strPacote = Chr(3) & "18;"
                strPacote = strPacote & colPacote(2) & ";"
                strPacote = strPacote & db.IncluiRegistroGravacaoAudio(Me.CodAgente, Me.CodGrupo, Me.CodAtendimento, colPacote(3), colPacote(4), colPacote(5), colPacote(6), "") & ";"
                strPacote = strPacote & Chr(7)
            End If
            EnviaPacote(strPacote)
        Catch ex As Exception
            log.LogErro(ex, "clsProcesso", "RecebePacoteGravacaoAudio")
        End Try

    End Sub
    ''' <summary>
    ''' If ConsultaPermissaoTransferencia allows the extension in item 3, a consultation call from
    ''' the current call to that extension is started and the reply is 1; otherwise the reply is 0
    ''' and nothing is sent to the switch.
    ''' </summary>
    Public Sub RecebePacotePermissaoTransferencia(ByVal colPacote As Collection)
        Dim log As New clsLog
        Dim db As New clsData
        Dim strPacote As String
        Dim strRamal As String

        Try
            strRamal = Trim(colPacote(3))
            If db.ConsultaPermissaoTransferencia(Me.CodAgente, Me.CodGrupo, strRamal) Then
                Dispositivo.CTI.EnviaDadosCentral(Dispositivo.CTI.ConsultationCall(Dispositivo.ramal, Dispositivo.callId, strRamal))
                strPacote = Chr(3) & "20;"
                strPacote = strPacote & colPacote(2) & ";1;"
                strPacote = strPacote & Chr(7)
            Else
                strPacote = Chr(3) & "20;"
                strPacote = strPacote & colPacote(2) & ";0;"
                strPacote = strPacote & Chr(7)
            End If
            EnviaPacote(strPacote)
        Catch ex As Exception
            log.LogErro(ex, "clsProcesso", "RecebePacotePermissaoTransferencia")
        End Try

    End Sub
    ''' <summary>
    ''' Item 4 holds an action code: 1 clears the current call, and every value, known or not, is
    ''' echoed back in the reply.
    ''' </summary>
    Sub RecebePacoteCsta(ByVal colPacote As Collection)
        Dim log As New clsLog
        Dim db As New clsData
        Dim intPacote As Integer
        Dim strPacote As String
        Try
            intPacote = Val(colPacote(4))
            Select Case intPacote
                Case 1
                    Dispositivo.CTI.EnviaDadosCentral(Dispositivo.CTI.ClearConnection(Dispositivo.ramal, Dispositivo.callId))
            End Select
            strPacote = Chr(3) & "21;"
            strPacote = strPacote & colPacote(2) & ";"
            strPacote = strPacote & intPacote & ";"
            strPacote = strPacote & Chr(7)
            EnviaPacote(strPacote)
        Catch ex As Exception
            log.LogErro(ex, "clsProcesso", "RecebePacoteCsta")
        End Try
    End Sub
    ''' <summary>
    ''' Here item 2 is the logical extension of the target agent, item 3 the number and item 4 a
    ''' value to return. The first agent session with that extension makes the call from its own
    ''' device and receives '22;value', after which the method returns. When no agent matches, the
    ''' empty strPacoteSaida is sent to the caller, which sends zero bytes.
    ''' </summary>
    Sub RecebePacotePowerDialing(ByVal colPacote As Collection)
        Dim log As New clsLog
        Dim db As New clsData
        Dim strPacoteSaida As String
        Dim pr As clsProcesso
        Dim strAgenteDestino As String
        Dim strNumDiscagem As String
        Dim strRetorno As String

        Try
            strPacoteSaida = ""
            strAgenteDestino = colPacote(2)
            strNumDiscagem = colPacote(3)
            strRetorno = colPacote(4)

            For x As Integer = 1 To colProcesso.Count
                pr = colProcesso(x)
                If pr.TipoProcesso = ictiTipoProcesso.ProcessoAgente And pr.NroRamalLogico = strAgenteDestino Then
                    pr.Dispositivo.CTI.EnviaDadosCentral(pr.Dispositivo.CTI.MakeCall(strAgenteDestino, strNumDiscagem))
                    strPacoteSaida = Chr(3) & "22;" & strRetorno & ";" & Chr(7)
                    pr.EnviaPacote(strPacoteSaida)
                    Exit Sub
                End If
            Next

            EnviaPacote(strPacoteSaida)

        Catch ex As Exception
            log.LogErro(ex, "clsProcesso", "RecebePacoteCsta")
        End Try
    End Sub
    ''' <summary>
    ''' Returns one record per station device in the form extension;code;other
    ''' party;agent;group;service, each ending in '|', with no Chr(3), no Chr(7) and no echoed id.
    ''' Code 0 is a cleared connection, 2 a failure and 1 a device with a known other party;
    ''' stations with no other party are left out. There is no error handler here, so errors go to
    ''' the one in AnalisaPacote.
    ''' </summary>
    Sub RecebePacoteMonitorEstadoRamal(ByVal colPacote As Collection)
        Dim strPacote As String = ""
        For Each Dv As clsDispositivo In colDispositivo
            If Dv.categoria = ReqDeviceCategoryAsnEnum.STATION Then
                If Dv.estado = AttenderServidor.EstadoRamal.CONNECTION_CLEARED Then
                    strPacote = strPacote & Dv.ramal & ";0;" & Dv.origem & ";" & Dv.CodAgente & ";" & Dv.CodGrupo & ";" & Dv.CodServico & "|"
                ElseIf Dv.estado = AttenderServidor.EstadoRamal.FALHA Then
                    ' The other party is destino when this station is the origem, and origem
                    ' otherwise. Example: a device 2001 with origem 2001 and destino 2002 gives
                    ' '2001;…;2002', and a device 2002 with origem 2001 gives '2002;…;2001'.
                    If Dv.ramal = Dv.origem Then
                        strPacote = strPacote & Dv.ramal & ";2;" & Dv.destino & ";" & Dv.CodAgente & ";" & Dv.CodGrupo & ";" & Dv.CodServico & "|"
                    Else
                        strPacote = strPacote & Dv.ramal & ";2;" & Dv.origem & ";" & Dv.CodAgente & ";" & Dv.CodGrupo & ";" & Dv.CodServico & "|"
                    End If
                ElseIf Dv.ramal = Trim(Dv.origem) Then
                    If Trim(Dv.destino) <> "" Then
                        strPacote = strPacote & Dv.ramal & ";1;" & Dv.destino & ";" & Dv.CodAgente & ";" & Dv.CodGrupo & ";" & Dv.CodServico & "|"
                    End If
                ElseIf Trim(Dv.origem) <> "" Then
                    strPacote = strPacote & Dv.ramal & ";1;" & Dv.origem & ";" & Dv.CodAgente & ";" & Dv.CodGrupo & ";" & Dv.CodServico & "|"
                End If
            End If
        Next
        EnviaPacote(strPacote)
    End Sub
    ''' <summary>
    ''' Stores the path from ConsultaLicUpgrade in the shared licPath, writes the license file there
    ''' through clsHardLock.GravaArquivo, and replies with the path and that method's result.
    ''' </summary>
    Sub RecebePacoteLicUpgrade(ByVal colPacote As Collection)
        Dim log As New clsLog
        Dim db As New clsData
        Dim strPacote As String = ""
        Try
            licPath = db.ConsultaLicUpgrade
            Dim lic As New clsHardLock

            Dim strLicenca As String = lic.GravaArquivo(licPath)
            strPacote = Chr(3) & "24;"
            strPacote = strPacote & colPacote(2) & ";"
            strPacote = strPacote & licPath & ";"
            strPacote = strPacote & strLicenca & ";"
            strPacote = strPacote & Chr(7)
            EnviaPacote(strPacote)
        Catch ex As Exception
            log.LogErro(ex, "clsProcesso", "RecebePacoteLicUpgrade")
        End Try
    End Sub

#End Region

#Region "Pacotes de Saida"
    ''' <summary>
    ''' Encodes the text with the system's default ANSI code page, so characters outside it are
    ''' replaced, and writes it to this session's socket. The agent log gets the text only after a
    ''' successful send. On any failure the socket is disconnected without reuse, and an error from
    ''' Disconnect itself reaches the caller.
    ''' </summary>
    Public Sub EnviaPacote(ByVal strPacote As String)
        Dim log As New clsLog
        Dim Sendbyte() As Byte = System.Text.Encoding.Default.GetBytes(strPacote)
        Try
            Me.Socket.Send(Sendbyte, Sendbyte.Length, Net.Sockets.SocketFlags.None)
            log.LogAgente(strPacote, Me.Apelido)
        Catch ex As Exception
            Me.Socket.Disconnect(False)
        End Try

    End Sub
    ''' <summary>
    ''' Closes the current pause period, opens the new state and records it. The time since
    ''' HoraEstadoAgente is added to the Tempo field of the old state if that state was a pause, and
    ''' the counter of the new state is raised if it is a pause; login and logout are neither timed
    ''' nor counted. Example: a session in AgentePausaEventual since 10:00 that moves to AgenteLogin
    ''' at 10:05 adds 5 minutes to TempoPausaEventual and raises no counter. There is no same-state
    ''' check, so entering the current pause again counts as a new pause.
    ''' </summary>
    Public Sub AlteraEstadoAgente(ByRef udtNovoEstado As ictiEstadoAgente, ByRef lngMotivoPausaProdutiva As Long)
        Dim log As clsLog
        Dim db As clsData
        Try

            If EstadoAgente = ictiEstadoAgente.AgentePausaDesligada Then
                TempoPausaDesligada += (Now - HoraEstadoAgente)
            ElseIf EstadoAgente = ictiEstadoAgente.AgentePausaEventual Then
                TempoPausaEventual += (Now - HoraEstadoAgente)
            ElseIf EstadoAgente = ictiEstadoAgente.AgentePausaProdutiva Then
                TempoPausaProdutiva += (Now - HoraEstadoAgente)
            End If
            Me.EstadoAgente = udtNovoEstado
            If EstadoAgente = ictiEstadoAgente.AgentePausaDesligada Then
                NroPausaDesligada = NroPausaDesligada + 1
            ElseIf EstadoAgente = ictiEstadoAgente.AgentePausaEventual Then
                NroPausaEventual = NroPausaEventual + 1
            ElseIf EstadoAgente = ictiEstadoAgente.AgentePausaProdutiva Then
                NroPausaProdutiva = NroPausaProdutiva + 1
            End If
            db = New clsData
            ' The record is written before HoraEstadoString is renewed, so it pairs the new state
            ' with the time the previous state began.
            db.IncluiRegistroEstadoAgente(Me.CodAgente, Me.CodGrupo, Me.HoraEstadoString, Me.EstadoAgente, lngMotivoPausaProdutiva, Me.StatusRamal, Me.Ativo, Me.Receptivo, Me.ReceptivoPrioritario)
            db = Nothing
            Me.MotivoPausaProdutiva = lngMotivoPausaProdutiva
            ' The timestamps are reset only after the elapsed time above has been taken from them.
            Me.HoraEstadoAgente = Now()
            Me.HoraEstadoString = String.Format("{0:MM/dd/yyyy HH:mm:ss}", Now())
            ' The broadcast gives supervisors the new state together with the updated counters.
            Me.EnviaPacoteMonitoracaoAgentes()
        Catch ex As Exception
            log = New clsLog
            log.LogErro(ex, "clsProcesso", "AlteraEstadoAgente")
        End Try

    End Sub
    ''' <summary>
    ''' First sends the 'P' line from EnviaMonitorProcesso, then builds a '0;1' frame with the same
    ''' 30 fields as the command 7 reply and sends it to each session whose TipoProcesso is
    ''' ProcessoSupervisor. That includes sessions that have not logged in, since their default type
    ''' is ProcessoSupervisor. A failing send disconnects only that supervisor's socket, inside
    ''' EnviaPacote.
    ''' </summary>
    Public Sub EnviaPacoteMonitoracaoAgentes()
        Dim intErro As Integer
        EnviaMonitorProcesso()
        Dim log As New clsLog
        Try
            Dim strPacote As String = ""
            strPacote = strPacote & Chr(3) & "0;1;"
            strPacote = strPacote & Me.Apelido & ";"
            strPacote = strPacote & Me.CodAgente & ";"
            strPacote = strPacote & Me.Grupo & ";"
            strPacote = strPacote & Me.NroRamalLogico & ";"
            strPacote = strPacote & Me.EstadoAgente & ";"
            strPacote = strPacote & Me.StatusRamal & ";"

            '1
            strPacote = strPacote & String.Format("{0:dd/MM/yyyy HH:mm:ss}", Me.HoraLogin) & ";"
            '2
            strPacote = strPacote & String.Format("{0:dd/MM/yyyy HH:mm:ss}", Me.HoraEstadoAgente) & ";"
            '4
            strPacote = strPacote & String.Format("{0:dd/MM/yyyy HH:mm:ss}", Me.HoraEstadoRamal) & ";"
            '5
            strPacote = strPacote & String.Format("{0:dd/MM/yyyy HH:mm:ss}", Now) & ";"
            '6
            strPacote = strPacote & Me.CodGrupo & ";"
            '7
            strPacote = strPacote & Me.NroLivre & ";"
            '8
            strPacote = strPacote & Me.NroAtivoInterno & ";"
            '9
            strPacote = strPacote & Me.NroAtivoExterno & ";"
            '10
            strPacote = strPacote & Me.NroReceptivoInterno & ";"
            '11
            strPacote = strPacote & Me.NroReceptivoExterno & ";"
            '12
            strPacote = strPacote & Me.NroPausaDesligada & ";"
            '13
            strPacote = strPacote & Me.NroPausaEventual & ";"
            '14
            strPacote = strPacote & Me.NroPausaProdutiva & ";"
            '1
            strPacote = strPacote & String.Format("{0:HH:mm:ss}", Me.TempoLivre) & ";"
            strPacote = strPacote & String.Format("{0:HH:mm:ss}", Me.TempoAtivoInterno) & ";"
            strPacote = strPacote & String.Format("{0:HH:mm:ss}", Me.TempoAtivoExterno) & ";"
            strPacote = strPacote & String.Format("{0:HH:mm:ss}", Me.TempoReceptivoInterno) & ";"
            strPacote = strPacote & String.Format("{0:HH:mm:ss}", Me.TempoReceptivoExterno) & ";"
            strPacote = strPacote & String.Format("{0:HH:mm:ss}", Me.TempoPausaDesligada) & ";"
            strPacote = strPacote & String.Format("{0:HH:mm:ss}", Me.TempoPausaEventual) & ";"
            strPacote = strPacote & String.Format("{0:HH:mm:ss}", Me.TempoPausaProdutiva) & ";"
            strPacote = strPacote & IIf(Me.NumTelefone = "", Me.AssinanteExt, Me.NumTelefone) & ";"
            strPacote = strPacote & Me.RamalConsulta & ";"
            strPacote = strPacote & Me.CodServico & ";"


            strPacote = strPacote & Chr(7)

            Dim x As Integer
            For x = 1 To colProcesso.Count
                Dim p1 As clsProcesso = colProcesso(x)
                ' This session also receives the frame when it is itself of supervisor type.
                If p1.TipoProcesso = ictiTipoProcesso.ProcessoSupervisor Then p1.EnviaPacote(strPacote)
            Next
        Catch ex As Exception
            log.LogErro(ex, "clsProcesso", "EnviaPacoteMonitoracaoAgentes" & intErro)
        End Try
    End Sub
    ''' <summary>
    ''' Only builds the alert frame; RecebePacoteAlertaSupervisor sends it to each supervisor. After
    ''' an error it returns an empty string.
    ''' </summary>
    Public Function EnviaPacoteAlertaSupervisor(ByVal strAgente As String, ByVal strAtivar As String) As String
        Dim log As New clsLog
        Try
            Dim strPacoteSaida As String
            strPacoteSaida = Chr(3) & "0;13;" & strAgente & ";" & strAtivar & ";" & Chr(7)
            Return strPacoteSaida
        Catch ex As Exception
            log.LogErro(ex, "clsProcesso", "EnviaPacoteAlertaSupervisor")
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Returns this session's own StatusRamal; the extension argument is not read.
    ''' </summary>
    Public Function EstadoRamalBuffer(ByRef strNumeroLogico As String) As Integer
        Dim log As New clsLog
        Try
            Return Me.StatusRamal
        Catch ex As Exception
            log.LogErro(ex, "clsCTI", "EstadoRamalBuffer")
        End Try
        Return 0
    End Function
    ''' <summary>
    ''' Refreshes AssinanteExt and RamalConsulta from the bound device, applies the new state
    ''' through AlteraEstadoRamal, and sends a '0;2' frame whose fields are the state, the four
    ''' strings, strNumServico, the GravaAut flag as 1 or 0, and CodAtendimento. It needs a bound
    ''' Dispositivo; without one, the NullReferenceException reaches the caller.
    ''' </summary>
    Public Sub EnviaPacoteEstadoRamal(ByVal bytEstado As Integer, ByVal strA As String, ByVal strB As String, ByVal strC As String, ByVal strExterno As String, Optional ByVal strNumServico As String = "", Optional ByVal bolGravaAut As Boolean = False)
        Dim strPacote As String = ""
        Me.AssinanteExt = Me.Dispositivo.AssinanteExterno
        ' RamalConsulta becomes the other party: destino when this extension is the device's
        ' origem, origem otherwise.
        Me.RamalConsulta = IIf(Me.NroRamalLogico = Trim(Me.Dispositivo.origem), Me.Dispositivo.destino, Me.Dispositivo.origem)

        Me.AlteraEstadoRamal(bytEstado)


        ' 66 is ictiLIN_RSAI; for a receptive call in that state, a non-empty result from
        ' ConsultaRegistroURA is added as an extra field after CodAtendimento.
        If Me.NumChamadaReceptiva > 0 And bytEstado = 66 Then
            Dim db As New clsData
            Dim strDtmf As String = ""
            strDtmf = db.ConsultaRegistroURA(Me.NumChamadaReceptiva, "")
            If Not strDtmf = "" Then
                strPacote = strPacote & Chr(3) & "0;2;" & bytEstado & ";" & strA & ";" & strB & ";" & strC & ";" & strExterno & ";" & strNumServico & ";" & IIf(bolGravaAut = True, "1", "0") & ";" & Me.CodAtendimento & ";" & strDtmf & ";" & Chr(7)
            Else
                strPacote = strPacote & Chr(3) & "0;2;" & bytEstado & ";" & strA & ";" & strB & ";" & strC & ";" & strExterno & ";" & strNumServico & ";" & IIf(bolGravaAut = True, "1", "0") & ";" & Me.CodAtendimento & ";" & Chr(7)
            End If
        Else
            strPacote = strPacote & Chr(3) & "0;2;" & bytEstado & ";" & strA & ";" & strB & ";" & strC & ";" & strExterno & ";" & strNumServico & ";" & IIf(bolGravaAut = True, "1", "0") & ";" & Me.CodAtendimento & ";" & Chr(7)
        End If
        EnviaPacote(strPacote)
    End Sub
    ''' <summary>
    ''' Pushes queue status to this session alone: the call count, the seconds and the service code.
    ''' </summary>
    Public Sub EnviaPacoteFilaEspera(ByVal intNroLigacoes As Integer, ByVal lngSegundos As Integer, ByVal lngCodServico As Long)
        Dim log As New clsLog
        Try
            Me.EnviaPacote(Chr(3) & "0;6;" & intNroLigacoes & ";" & lngSegundos & ";" & lngCodServico & ";" & Chr(7))
        Catch ex As Exception
            log.LogErro(ex, "clsProcesso", "EnviaPacoteFilaEspera")
        End Try
        log = Nothing
    End Sub
    ''' <summary>
    ''' Writes straight to the given socket instead of going through EnviaPacote, so the message is
    ''' not put in the agent log, and a failed send is only logged, without disconnecting.
    ''' </summary>
    Private Sub EnviaPacoteChat(ByVal strAgente As String, ByVal strMensagem As String, ByVal sock As Net.Sockets.Socket)
        Dim log As New clsLog
        Try
            Dim strPacoteSaida As String
            strPacoteSaida = Chr(3) & "0;8;" & strAgente & ";" & strMensagem & ";" & Chr(7)
            Dim Sendbyte() As Byte = System.Text.Encoding.Default.GetBytes(strPacoteSaida)
            sock.Send(Sendbyte)
        Catch ex As Exception
            log.LogErro(ex, "clsProcesso", "EnviaPacoteChat")
        End Try
    End Sub
    ''' <summary>
    ''' Ends the accounting of the old state, then stores the new one and broadcasts. Moving to 0, 1
    ''' or 3 ends a call: unless a retention with a CodAtendimento is active, the call data is
    ''' cleared and the finished call is counted by its old state, 130 as ativo externo, 129 as
    ''' receptivo externo, and 128 as ativo or receptivo interno according to ModoAgenteAtivo.
    ''' Leaving 0 counts a free period. Example: 128 from 10:00 in active mode to 0 at 10:03 adds 3
    ''' minutes to TempoAtivoInterno, and 0 to 64 at 10:10 then adds 7 minutes to TempoLivre.
    ''' </summary>
    Public Sub AlteraEstadoRamal(ByVal bytNovoEstado As Byte)
        Dim log As New clsLog
        Dim db As New clsData
        Try
            ' A repeated state is ignored entirely, so it is neither counted nor broadcast.
            If Me.StatusRamal = bytNovoEstado Then Exit Sub
            '--incrementando estado livre, ocupado, pausa ou desconectado
            '---modificação para finalizar a chamada do agente
            If bytNovoEstado = 0 Or bytNovoEstado = 3 Or bytNovoEstado = 1 Then

                ' Because enum members share values, the states 0, 1 and 3 also cover
                ' ictiLIN_LIVR, ictiLIN_BLOQ and ictiLIN_INAP. With Retencao True and a non-zero
                ' CodAtendimento, the call data and counts are kept for the parked call.
                If Me.Retencao = False Or Me.CodAtendimento = 0 Then
                    Me.CodServico = 0
                    Me.Selecionado = False
                    Me.NumChamadaReceptiva = 0
                    Me.NumTelefone = ""
                    Me.AssinanteExt = ""
                    Me.NumServico = ""

                    If Me.StatusRamal = ictiEstadoRamal.ictiLIN_OSAI Then
                        Me.NroAtivoExterno += 1
                        Me.TempoAtivoExterno += (Now - Me.HoraEstadoRamal)
                    ElseIf Me.StatusRamal = ictiEstadoRamal.ictiLIN_OENT Then
                        Me.NroReceptivoExterno += 1
                        Me.TempoReceptivoExterno += (Now - Me.HoraEstadoRamal)
                    ElseIf Me.StatusRamal = ictiEstadoRamal.ictiLIN_OCUP And Me.ModoAgenteAtivo = True Then
                        Me.NroAtivoInterno += 1
                        Me.TempoAtivoInterno += (Now - Me.HoraEstadoRamal)
                    ElseIf Me.StatusRamal = ictiEstadoRamal.ictiLIN_OCUP And Me.ModoAgenteAtivo = False Then
                        Me.NroReceptivoInterno += 1
                        Me.TempoReceptivoInterno += (Now - Me.HoraEstadoRamal)
                    End If
                    ' Active mode lasts for one call only.
                    Me.ModoAgenteAtivo = False
                End If
            Else
                Me.Selecionado = False
            End If
            ' ictiLIN_INTE is 0, the same value as ictiLIN_LIVR, so any exit from state 0 counts
            ' as one free period.
            If Me.StatusRamal = ictiEstadoRamal.ictiLIN_INTE Then
                Me.NroLivre = Me.NroLivre + 1
                Me.TempoLivre += (Now - Me.HoraEstadoRamal)
            End If

            Me.StatusRamal = bytNovoEstado
            Me.HoraEstadoRamal = Now()
            EnviaPacoteMonitoracaoAgentes()
        Catch ex As Exception
            log.LogErro(ex, "clsProcesso", "AlteraEstadoRamal")
        End Try
    End Sub
    ''' <summary>
    ''' Returns this session's StatusRamal through intEstado and 1 as the result, without reading
    ''' the extension argument; RecebePacoteEstadoRamal uses this overload.
    ''' </summary>
    Public Function EstadoRamal(ByVal Ramal As String, ByRef intEstado As Integer) As Integer
        Dim log As New clsLog
        Try
            intEstado = Me.StatusRamal
            Return 1
        Catch ex As Exception
            log.LogErro(ex, "clsCTI", "EstadoRamal")
        End Try
        Return 0
    End Function
    ''' <summary>
    ''' Looks up a station device by its trimmed extension and maps the device's estado to an
    ''' ictiEstadoRamal code. When the For Each finds no match, Dv still holds the last item, so the
    ''' match is checked again before use; no match or an empty colDispositivo gives ictiLIN_ENTR.
    ''' After an error the function returns 0.
    ''' </summary>
    Private Function EstadoRamal(ByVal Ramal As String) As Integer

        Try
            Dim Dv As clsDispositivo = Nothing
            For Each Dv In colDispositivo
                If Dv.categoria = ReqDeviceCategoryAsnEnum.STATION Then
                    If Dv.ramal = Ramal.Trim Then
                        Exit For
                    End If
                End If
            Next
            If IsNothing(Dv) OrElse Dv.categoria <> ReqDeviceCategoryAsnEnum.STATION OrElse Dv.ramal <> Ramal.Trim Then Return ictiEstadoRamal.ictiLIN_ENTR
            Select Case Dv.estado
                Case AttenderServidor.EstadoRamal.NORMAL
                    Return ictiEstadoRamal.ictiLIN_LIVR
                Case AttenderServidor.EstadoRamal.CONNECTION_CLEARED
                    Return ictiEstadoRamal.ictiLIN_DISC
                Case AttenderServidor.EstadoRamal.HOLD
                    Return ictiEstadoRamal.ictiLIN_COIN
                Case AttenderServidor.EstadoRamal.DESLIGAR
                    Return ictiEstadoRamal.ictiLIN_DSCE
                Case AttenderServidor.EstadoRamal.CHAMADA
                    Return ictiEstadoRamal.ictiLIN_CHAM
                Case AttenderServidor.EstadoRamal.CHAMADA_EXTERNA
                    Return ictiEstadoRamal.ictiLIN_COEX
                Case AttenderServidor.EstadoRamal.RING
                    Return ictiEstadoRamal.ictiLIN_RING
                Case AttenderServidor.EstadoRamal.RING_EXTERNO
                    Return ictiEstadoRamal.ictiLIN_RSAI
                Case AttenderServidor.EstadoRamal.OCUPADO
                    Return ictiEstadoRamal.ictiLIN_OCUP
                Case AttenderServidor.EstadoRamal.ENTRANTE
                    Return ictiEstadoRamal.ictiLIN_OENT
                Case AttenderServidor.EstadoRamal.SAINDO
                    Return ictiEstadoRamal.ictiLIN_OSAI
                Case AttenderServidor.EstadoRamal.CONF_CONSULTA
                    Return ictiEstadoRamal.ictiLIN_CCIN
                Case AttenderServidor.EstadoRamal.CONF_CONSULTA_EXTERNA
                    Return ictiEstadoRamal.ictiLIN_CCEX
                Case AttenderServidor.EstadoRamal.RING_CONSULTA
                    Return ictiEstadoRamal.ictiLIN_RCIN
                Case AttenderServidor.EstadoRamal.RING_CONSULTA_EXTERNA
                    Return ictiEstadoRamal.ictiLIN_RCEX
                Case AttenderServidor.EstadoRamal.OCUP_CONSULTA
                    Return ictiEstadoRamal.ictiLIN_OCIN
                Case AttenderServidor.EstadoRamal.OCUP_CONSULTA_EXTERNA
                    Return ictiEstadoRamal.ictiLIN_OCEX
                Case AttenderServidor.EstadoRamal.RETIDO
                    Return ictiEstadoRamal.ictiLIN_RETI
                Case Else
                    Return ictiEstadoRamal.ictiLIN_ENTR
            End Select

        Catch ex As Exception
            Dim log As New clsLog
            log.LogErro(ex, "Processo", "EstadoRamal(integer)")

        End Try
    End Function
    ''' <summary>
    ''' Same mapping for a device already in hand; a Nothing device sends the method down its error
    ''' path, which logs and returns 0.
    ''' </summary>
    Private Function EstadoRamal(ByVal dv As clsDispositivo) As Integer
        Try
            Select Case dv.estado
                Case AttenderServidor.EstadoRamal.NORMAL
                    Return ictiEstadoRamal.ictiLIN_LIVR
                Case AttenderServidor.EstadoRamal.CONNECTION_CLEARED
                    Return ictiEstadoRamal.ictiLIN_DISC
                Case AttenderServidor.EstadoRamal.HOLD
                    Return ictiEstadoRamal.ictiLIN_COIN
                Case AttenderServidor.EstadoRamal.DESLIGAR
                    Return ictiEstadoRamal.ictiLIN_DSCE
                Case AttenderServidor.EstadoRamal.CHAMADA
                    Return ictiEstadoRamal.ictiLIN_CHAM
                Case AttenderServidor.EstadoRamal.CHAMADA_EXTERNA
                    Return ictiEstadoRamal.ictiLIN_COEX
                Case AttenderServidor.EstadoRamal.RING
                    Return ictiEstadoRamal.ictiLIN_RING
                Case AttenderServidor.EstadoRamal.RING_EXTERNO
                    Return ictiEstadoRamal.ictiLIN_RSAI
                Case AttenderServidor.EstadoRamal.OCUPADO
                    Return ictiEstadoRamal.ictiLIN_OCUP
                Case AttenderServidor.EstadoRamal.ENTRANTE
                    Return ictiEstadoRamal.ictiLIN_OENT
                Case AttenderServidor.EstadoRamal.SAINDO
                    Return ictiEstadoRamal.ictiLIN_OSAI
                Case AttenderServidor.EstadoRamal.CONF_CONSULTA
                    Return ictiEstadoRamal.ictiLIN_CCIN
                Case AttenderServidor.EstadoRamal.CONF_CONSULTA_EXTERNA
                    Return ictiEstadoRamal.ictiLIN_CCEX
                Case AttenderServidor.EstadoRamal.RING_CONSULTA
                    Return ictiEstadoRamal.ictiLIN_RCIN
                Case AttenderServidor.EstadoRamal.RING_CONSULTA_EXTERNA
                    Return ictiEstadoRamal.ictiLIN_RCEX
                Case AttenderServidor.EstadoRamal.OCUP_CONSULTA
                    Return ictiEstadoRamal.ictiLIN_OCIN
                Case AttenderServidor.EstadoRamal.OCUP_CONSULTA_EXTERNA
                    Return ictiEstadoRamal.ictiLIN_OCEX
                Case AttenderServidor.EstadoRamal.RETIDO
                    Return ictiEstadoRamal.ictiLIN_RETI
                Case Else
                    Return ictiEstadoRamal.ictiLIN_ENTR
            End Select

        Catch ex As Exception
            Dim log As New clsLog
            log.LogErro(ex, "Processo", "EstadoRamal(integer)")

        End Try
    End Function

    ''' <summary>
    ''' Sends a clear-connection request for the bound extension and inspects the ROSE answer that
    ''' comes back. Only an operational error with invalidCallingDevice is acted on: the device is
    ''' then marked NORMAL and EnviaEstadoRamal reports it. Any other answer, success included,
    ''' changes nothing here. There is no error handler, so a missing device or a failure reaches
    ''' the caller.
    ''' </summary>
    Public Sub Gancho()

        Dim Retorno As ROSE = Me.Dispositivo.CTI.EnviaDadosCentralRose(Me.Dispositivo.CTI.ClearConnection(Me.Dispositivo.ramal, ""))
        If Retorno.CHOICE = ROSE.ENUM_CHOICE.returnError Then
            Dim Erro As ROSE.returnError = CType(Retorno.VALOR, ROSE.returnError)
            If Erro.CHOICE = ROSE.returnError.enum_choice.operationalErrors Then
                If Erro.errorcode = ROSE.Operations.invalidCallingDevice Then
                    Me.Dispositivo.estado = AttenderServidor.EstadoRamal.NORMAL
                    EnviaEstadoRamal(Me.Dispositivo)
                End If
            End If
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Agent states as stored and broadcast; 0 is also the state of a new session.
    ''' </summary>
    Public Enum ictiEstadoAgente As Integer
        AgenteLogin = 0
        AgentePausaDesligada = 1
        AgentePausaEventual = 2
        AgentePausaProdutiva = 3
        AgenteLogout = 4
    End Enum

    ''' <summary>
    ''' Extension state codes. Several names share a value, such as ictiLIN_INTE and ictiLIN_LIVR
    ''' (0), ictiLIN_ENTR and ictiLIN_BLOQ (1), ictiLIN_DISC and ictiLIN_DSCI (16), ictiLIN_RING and
    ''' ictiLIN_RINT (64), and ictiLIN_OCUP and ictiLIN_OINT (128), so code cannot tell them apart.
    ''' Related states sit in bands: 16–17, 32–36, 64–68, 128–135 and 192–194.
    ''' </summary>
    Public Enum ictiEstadoRamal As Byte
        ictiLIN_INTE = 0
        ictiLIN_ENTR = 1
        ictiLIN_SAIN = 2
        ictiLIN_COIN = 3
        ictiLIN_COEX = 4
        ictiLIN_CFIN = 5
        ictiLIN_CFEX = 6
        ictiLIN_RETI = 7
        ictiLIN_LIVR = 0
        ictiLIN_BLOQ = 1
        ictiLIN_INOP = 2
        ictiLIN_INAP = 3
        ictiLIN_DISC = 16
        ictiLIN_DSCI = 16
        ictiLIN_DSCE = 17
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
        ictiLIN_OCUP = 128
        ictiLIN_OINT = 128
        ictiLIN_OENT = 129
        ictiLIN_OSAI = 130
        ictiLIN_OCIN = 131
        ictiLIN_OCEX = 132
        ictiLIN_OCFI = 133
        ictiLIN_OCFE = 134
        ictiLIN_ORET = 135
        ictiLIN_OESP = 192
        ictiLIN_OREN = 193
        ictiLIN_ORSA = 194
    End Enum

    ''' <summary>
    ''' The default 0 is ProcessoSupervisor, which decides who receives monitoring broadcasts.
    ''' </summary>
    Public Enum ictiTipoProcesso As Integer
        ProcessoSupervisor = 0
        ProcessoAgente = 1
    End Enum

End Class
