Imports System.Net.Sockets
Imports System.Runtime.CompilerServices
Imports System.Text
Imports System.Xml
Imports System.Collections.Generic

''' <summary>
''' Runs the server's socket front ends and holds the state they share. Agent clients connect on
''' ListenSocket and are kept in colProcesso under their socket's hash code. Service clients on
''' ListenSocketServico get one snapshot of extension states per connection. IVR clients on
''' ListenSocketURA send XML requests that read colDispositivo or store screen-pop messages in
''' colUraMensagem. Monitor tools talk over UDP using a 3-byte framed packet, sending requests to
''' port 8000 and receiving replies on port 8001. Each Escuta/Recebe routine waits at most 5 ms in
''' Socket.Select (the timeout is in microseconds), so a caller must run them repeatedly, and only
''' after the listening sockets are created.
''' </summary>
Module modPhoenixCTI

    Public Const PROCESSOAGENTE As Integer = 1
    Public Const MAX_RAMAL As Integer = 1024

    Public ListenSocket As Socket
    Public ListenSocketServico As Socket
    Public ListenSocketURA As Socket
    Public licPath As String = ""
    ''' <summary>
    ''' Labels are looked up by position. Positions that have no name hold their own index as text,
    ''' for example "3" at index 3.
    ''' </summary>
    Public ESTADO() As String = {"0", "FORA DO GANCHO", "NETWORKREACHED", "3", "LIVRE", "5", "FILA", "AB.FILA", "INOPERANTE", "RING", "RING_EXTERNO", "CHAMANDO", "CHAMANDO_EXTERNO", "OCUPADO", "OCUPADO_ENTRANTE", "OCUPADO_SAINTE", "RETENCAO", "CHAMANDO_CONSULTA", "CHAMANDO_CONSULTA_EXTERNA", "RING_CONSULTA", "RING_CONSULTA_EXTERNA", "OCUPADO_CONSULTA", "OCUPADO_CONSULTA_EXTERNA", "DISTRIBUIDO", "CONFERENCIA_EXTERNA", "CONFERENCIA_INTERNA", "OGM_FILA"}

    ''' <summary>
    ''' Screen-pop message saved for one call. CallId is its key in colUraMensagem, and Data is the
    ''' time it was stored, which EscultaURA uses to drop it after 5 minutes.
    ''' </summary>
    Public Class clsURA
        Public CallId As String
        Public XML As String
        Public Data As Date
    End Class

    ''' <summary>
    ''' Removes from the pipe-separated gIntervencaoSupervisor every entry that contains the
    ''' extension followed by ";3", then rebuilds the list with a trailing pipe. Example:
    ''' "2001;3;9|2002;3;8|" with sRamal "2001" becomes "2002;3;8|". The test is a substring match,
    ''' so for sRamal "20" an entry containing "120;3" is removed as well.
    ''' </summary>
    Public Sub LimpaIntervencao(ByVal sRamal As String)
        ' With no pipe there is no well-formed entry to keep, so the whole value is cleared.
        If InStr(gIntervencaoSupervisor, "|") = 0 Then
            gIntervencaoSupervisor = ""
            Exit Sub
        End If
        Dim Supervisor_Ramal() As String
        Supervisor_Ramal = gIntervencaoSupervisor.Split(CChar("|"))
        If Supervisor_Ramal.Count > 0 Then
            Dim sSuperRamal As String
            ' The global is emptied first and only the surviving entries are appended back, which
            ' also drops the empty piece that follows the trailing pipe.
            gIntervencaoSupervisor = ""
            For Each sSuperRamal In Supervisor_Ramal
                If sSuperRamal <> "" And InStr(sSuperRamal, sRamal & ";3") = 0 Then
                    gIntervencaoSupervisor = gIntervencaoSupervisor & sSuperRamal & "|"
                End If

            Next
        End If


    End Sub
    ''' <summary>
    ''' Mode 1 encrypts through clsSecurity.EncryptRJ256, and any other mode decrypts, always with
    ''' the same two fixed strings as key and IV. Both parameters are untyped, so the comparison
    ''' with 1 follows late-bound rules.
    ''' </summary>
    Public Function txtCriptografa(ByVal sString, ByVal lMode)
        Dim strChave1, strChave2 As String

        strChave1 = "KEY_PLACEHOLDER_0000000000000001"
        strChave2 = "IV_PLACEHOLDER_00000000000000002"
        Dim objSecurity As New clsSecurity
        If lMode = 1 Then
            txtCriptografa = objSecurity.EncryptRJ256(strChave1, strChave2, sString)
        Else
            txtCriptografa = objSecurity.DecryptRJ256(strChave1, strChave2, sString)
        End If
    End Function

    ''' <summary>
    ''' Turns space-separated hex tokens into bytes, ignoring letter case. Example: "1F 0a" gives
    ''' {31, 10}, because 1*16+15 and 0*16+10. Returns Nothing if no token yields a value or if
    ''' anything throws.
    ''' </summary>
    Public Function HextoDec(ByVal Code As String) As Byte()
        Dim HexCaracteres As String = "0123456789abcdef"
        Dim strHex() As String = Code.Split(CChar(" "))
        Dim TextoHex As String
        Dim Buffer() As Byte = Nothing
        Dim I As Int32
        Dim byte16 As Int32
        Dim byte1 As Int32

        Try
            For Each TextoHex In strHex
                TextoHex = LCase(TextoHex)
                ' A two-character token is read as high digit * 16 + low digit. InStr returns 0
                ' for an unknown character, so that digit becomes -1 and is subtracted.
                If TextoHex.Length = 2 Then
                    byte16 = InStr(HexCaracteres, Mid(TextoHex, 2, 1)) - 1
                    byte1 = (InStr(HexCaracteres, Mid(TextoHex, 1, 1)) - 1) * 16
                    byte16 = byte16 + byte1
                Else
                    ' For a one-character token, this is the digit's value.
                    byte16 = InStr(HexCaracteres, TextoHex) - 1
                End If
                If byte16 >= 0 Then
                    ReDim Preserve Buffer(I)
                    Buffer(I) = byte16
                End If
                I = I + 1
            Next

            Return Buffer
        Catch ex As Exception
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Agent client connections, keyed by their socket's GetHashCode() as a string. NovoProcesso
    ''' and FinalizaProcesso both use this key.
    ''' </summary>
    Public colOgm As New Collection
    Public colProcesso As New Collection
    ''' <summary>
    ''' Open IVR sockets, keyed by hash code. Index 1 is the oldest, and RecebePacoteURA closes it
    ''' first when the count exceeds 50.
    ''' </summary>
    Public colURA As New Collection
    ''' <summary>
    ''' Stored screen-pop messages keyed by CallId. Stale entries are purged in EscultaURA.
    ''' </summary>
    Public colUraMensagem As New Collection
    Public Parametro As New clsParametro
    Public colCentral As New Collection
    Public QtdeFila As Integer
    ''' <summary>
    ''' IP addresses of UDP monitors, each used as its own key. ReceivePacoteMonitor adds any sender
    ''' and removes one on request code 2.
    ''' </summary>
    Public colMonitor As New Collection
    Public TempoEspera As DateTime
    Public colPedeNumero As New SortedDictionary(Of String, clsPedeNumero)
    Public colDispositivo As New List(Of clsDispositivo)
    Public colCti As Queue = New Queue
    Public colCtiReceve As Queue = New Queue
    Public gSystemStatus As Boolean = False
    Public StatusConexao As Boolean = False
    Public GravaLog As Boolean = False
    Public GravaLogCsta As Boolean = False
    Public buftemp As [Byte]()
    Public Class clsPedeNumero
        Public Numero As Int32
        Public NroRamalFisico As String
        Public Enlace As Int32
        Public HoraChamada As DateTime
    End Class
    ''' <summary>
    ''' Returns the first agent process whose logical extension equals Ramal, or Nothing. It scans
    ''' the 1-based Collection in order.
    ''' </summary>
    Public Function LocalizaProcesso(ByVal Ramal As String) As clsProcesso
        Dim I As Int32

        If colProcesso.Count = 0 Then
            Return Nothing
        End If

        ' The scan runs under colDispositivo's lock, so it waits while any other code holds that
        ' lock.
        SyncLock colDispositivo
            For I = 1 To colProcesso.Count
                If Not IsNothing(colProcesso(I)) Then
                    If colProcesso(I).NroRamalLogico = Ramal Then
                        Return colProcesso(I)
                    End If
                End If
            Next
        End SyncLock
        Return Nothing
    End Function

    ''' <summary>
    ''' Linear search for the first device with this extension. No lock is taken here, and Nothing
    ''' means no match.
    ''' </summary>
    Public Function LocalizaDispositivo(ByVal Ramal As String) As clsDispositivo
        Dim dispositivo As clsDispositivo
        For Each dispositivo In colDispositivo
            If dispositivo.ramal = Ramal Then
                Return dispositivo
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Finds a stored IVR message by call id, under the same lock that EscultaURA takes while
    ''' purging.
    ''' </summary>
    Public Function LocalizaURA(ByVal CallId As String) As clsURA
        Dim I As Int32
        Dim UraMensagem As clsURA

        If colUraMensagem.Count = 0 Then
            Return Nothing
        End If

        SyncLock colUraMensagem
            For I = 1 To colUraMensagem.Count
                UraMensagem = colUraMensagem(I)
                If UraMensagem.CallId = CallId Then
                    Return UraMensagem
                End If
            Next
        End SyncLock
        Return Nothing
    End Function
    ''' <summary>
    ''' Byte count from the last Receive. RecebePacoteURA and RecebePacoteProcesso both use it.
    ''' </summary>
    Dim rc As Int32


    ''' <summary>
    ''' Counts queued calls and measures how long the oldest one has waited. Only devices in QUEUED
    ''' state with category NETWORKINTERFACE, DISA, VOICEUNIT or STATION are counted. Example: two
    ''' calls queued at 10:00:00 and 10:00:30, checked at 10:01:00, give intNroVias 2 and
    ''' lngSegundos 60.
    ''' </summary>
    Public Sub StatusFilaDeEspera(ByVal lngCodServico As String, ByRef intNroVias As Integer, ByRef lngSegundos As Long)
        intNroVias = 0
        lngSegundos = 0
        ' Far-future starting value, so the first queued entry time always replaces it as the
        ' minimum.
        Dim Hora As Date = CDate("23:59:59 01/01/2120")
        Dim Distribuindo As clsDispositivo

        ' Code "0" means any service and counts every device with a positive CodServico. A
        ' non-numeric code makes CDbl throw out of this routine.
        If CDbl(lngCodServico) = 0 Then
            For Each Distribuindo In colDispositivo
                If Distribuindo.CodServico > 0 And Distribuindo.estado = EstadoRamal.QUEUED And (Distribuindo.categoria = ReqDeviceCategoryAsnEnum.NETWORKINTERFACE Or Distribuindo.categoria = ReqDeviceCategoryAsnEnum.DISA Or Distribuindo.categoria = ReqDeviceCategoryAsnEnum.VOICEUNIT Or Distribuindo.categoria = ReqDeviceCategoryAsnEnum.STATION) Then
                    intNroVias = intNroVias + 1
                    If Not IsNothing(Distribuindo.HoraEntrada) Then
                        If Distribuindo.HoraEntrada < Hora Then
                            Hora = Distribuindo.HoraEntrada
                        End If
                    End If
                End If
            Next
        Else
            For Each Distribuindo In colDispositivo
                If Distribuindo.CodServico = CDbl(lngCodServico) And Distribuindo.estado = EstadoRamal.QUEUED And (Distribuindo.categoria = ReqDeviceCategoryAsnEnum.NETWORKINTERFACE Or Distribuindo.categoria = ReqDeviceCategoryAsnEnum.DISA Or Distribuindo.categoria = ReqDeviceCategoryAsnEnum.VOICEUNIT Or Distribuindo.categoria = ReqDeviceCategoryAsnEnum.STATION) Then
                    intNroVias = intNroVias + 1
                    If Distribuindo.HoraEntrada < Hora Then
                        Hora = Distribuindo.HoraEntrada
                    End If
                End If
            Next
        End If

        ' With nothing queued, lngSegundos stays 0 rather than the gap to the starting value.
        If intNroVias > 0 Then
            lngSegundos = DateDiff("s", Hora, Now)
        End If
    End Sub

    ''' <summary>
    ''' One UDP client and one 10001-byte buffer shared by every EnviarPacoteMonitor call. Each send
    ''' overwrites the buffer's header and payload.
    ''' </summary>
    Dim UdpCliente As New UdpClient
    Private Sendbyte(10000) As [Byte]

    ''' <summary>
    ''' Pushes a device's state to the agent process logged on that extension. The CTI state is
    ''' translated to the client's ictiEstadoRamal code, and the call number is copied before
    ''' sending. Only the first matching process is notified.
    ''' </summary>
    Public Sub EnviaEstadoRamal(ByVal Ramal As clsDispositivo)
        Dim icti As clsProcesso.ictiEstadoRamal
        For Each processo As clsProcesso In colProcesso
            If processo.NroRamalLogico = Ramal.ramal Then

                Select Case Ramal.estado
                    Case EstadoRamal.CONNECTED
                        icti = clsProcesso.ictiEstadoRamal.ictiLIN_INTE
                    Case EstadoRamal.CONNECTION_CLEARED
                        icti = clsProcesso.ictiEstadoRamal.ictiLIN_DISC
                    Case EstadoRamal.QUEUED
                        icti = clsProcesso.ictiEstadoRamal.ictiLIN_COIN
                    Case EstadoRamal.CALLOUT_DIALLING
                        icti = clsProcesso.ictiEstadoRamal.ictiLIN_DSCE
                    Case EstadoRamal.CALLOUT_RINGING
                        icti = clsProcesso.ictiEstadoRamal.ictiLIN_CHAM
                    Case EstadoRamal.CALLOUT_RINGING_ER
                        icti = clsProcesso.ictiEstadoRamal.ictiLIN_CEXT
                    Case EstadoRamal.CALLIN_RINGING
                        icti = clsProcesso.ictiEstadoRamal.ictiLIN_RING
                    Case EstadoRamal.CALLIN_ALERT_SENT
                        icti = clsProcesso.ictiEstadoRamal.ictiLIN_RSAI
                    Case EstadoRamal.CALLOUT_CONNECTED
                        icti = clsProcesso.ictiEstadoRamal.ictiLIN_OCUP
                    Case EstadoRamal.CALLIN_CONNECTED
                        icti = clsProcesso.ictiEstadoRamal.ictiLIN_OENT
                    Case EstadoRamal.CALLIN_CONNECTED_ER
                        icti = clsProcesso.ictiEstadoRamal.ictiLIN_OSAI
                    Case EstadoRamal.CALLIN_RINGBACK
                        icti = clsProcesso.ictiEstadoRamal.ictiLIN_CCIN
                    Case EstadoRamal.CALLIN_RINGBACK_ER
                        icti = clsProcesso.ictiEstadoRamal.ictiLIN_CCEX
                    Case EstadoRamal.CALLIN_RINGING_CONSULTATION
                        icti = clsProcesso.ictiEstadoRamal.ictiLIN_RCIN
                    Case EstadoRamal.CALLIN_RINGING_CONSULTATION_ER
                        icti = clsProcesso.ictiEstadoRamal.ictiLIN_RCEX
                    Case EstadoRamal.CALLOUT_CONNECTED_CONSULTATION
                        icti = clsProcesso.ictiEstadoRamal.ictiLIN_OCIN
                    Case EstadoRamal.CALLOUT_CONNECTED_CONSULTATION_ER
                        icti = clsProcesso.ictiEstadoRamal.ictiLIN_OCEX
                    Case EstadoRamal.HOLD_LOCAL
                        icti = clsProcesso.ictiEstadoRamal.ictiLIN_RETI
                    Case EstadoRamal.TALK_CONFERENCE_INTERNAL
                        icti = clsProcesso.ictiEstadoRamal.ictiLIN_OCFI
                    Case EstadoRamal.TALK_CONFERENCE_EXTERNAL
                        icti = clsProcesso.ictiEstadoRamal.ictiLIN_OCFE
                    ' Any state not listed above, including FALHA, is reported as ictiLIN_ENTR.
                    Case Else
                        icti = clsProcesso.ictiEstadoRamal.ictiLIN_ENTR
                End Select
                processo.NumChamadaReceptiva = Ramal.URANumChamada
                processo.EnviaPacoteEstadoRamal(icti, Ramal.origem, Ramal.destino, "", Ramal.AssinanteExterno, processo.DescrServico, processo.GravaAut)
                ' Returning here means the agent fields below are cleared only when no process
                ' owns the extension.
                Exit Sub
            End If
        Next

        ' Once the extension has neither an active nor a receptive call, its agent, group and
        ' nickname data are reset.
        If Ramal.NumChamadaAtiva = 0 And Ramal.NumChamadaReceptiva = 0 Then
            Ramal.CodAgente = 0
            Ramal.CodGrupo = 0
            Ramal.Apelido = ""
            Ramal.DescrGrupo = ""
        End If
    End Sub

    ''' <summary>
    ''' Frames Dados and sends it by UDP to port 8001. Byte 0 is ASCII '0' plus the high bits of the
    ''' total length, byte 1 is the low 8 bits, and byte 2 is the code. Example: 4093 bytes in total
    ''' gives byte 0 = 48+15 and byte 1 = 253. ReceivePacoteMonitor reads the same 12-bit length
    ''' back.
    ''' </summary>
    Public Sub EnviarPacoteMonitor(ByVal Codigo As Integer, ByVal Dados As String, Optional ByVal Remote As String = "")
        UdpCliente.EnableBroadcast = True
        Dim TamPacote As Integer
        TamPacote = Dados.Length + 3
        Sendbyte(0) = CByte(Asc("0") + (TamPacote >> 8))
        Sendbyte(1) = CByte(TamPacote And 255)
        Sendbyte(2) = CByte(Codigo)

        Array.Copy(Encoding.Default.GetBytes(Dados), 0, Sendbyte, 3, TamPacote - 3)

        ' Without a Remote address the packet goes to every registered monitor. Otherwise it goes
        ' only to the requester.
        If Remote = "" Then
            Dim strIP As String
            For Each strIP In colMonitor
                UdpCliente.Send(Sendbyte, TamPacote, strIP, 8001)
            Next
        Else
            UdpCliente.Send(Sendbyte, TamPacote, Remote, 8001)
        End If
    End Sub

    ''' <summary>
    ''' Reply text built by ReceivePacoteMonitor. EnviaMonitorProcesso overwrites it with one
    ''' process line on each call.
    ''' </summary>
    Dim strUdpResposta As String
    Dim strUdpRespostaTmp As String
    ''' <summary>
    ''' Builds the snapshot sent to service clients as "ramal;state;otherParty;agent;group;service|"
    ''' for STATION devices only. State 0 means cleared, 2 means failure, and 1 means in a call.
    ''' Example: extension 2001 calling 3000, agent 5, group 2, service 7 gives
    ''' "2001;1;3000;5;2;7|".
    ''' </summary>
    Function PacoteMonitorEstadoRamal() As [Byte]()
        Dim Pacote As String = ""
        For Each Ramal As clsDispositivo In colDispositivo
            Dim processo As clsProcesso = LocalizaProcesso(Ramal.ramal)
            Dim strCodServico As Integer = 0
            If Not IsNothing(processo) Then
                strCodServico = processo.CodServico
            End If
            If Ramal.categoria = ReqDeviceCategoryAsnEnum.STATION Then
                If Ramal.estado = EstadoRamal.CONNECTION_CLEARED Then
                    Pacote = Pacote & Ramal.ramal & ";0;" & Ramal.origem & ";" & Ramal.CodAgente & ";" & Ramal.CodGrupo & ";" & strCodServico & "|"
                ElseIf Ramal.estado = EstadoRamal.FALHA Then
                    ' On failure the other party is the destination if this extension placed the
                    ' call, and the origin otherwise.
                    If Ramal.ramal = Ramal.origem Then
                        Pacote = Pacote & Ramal.ramal & ";2;" & Ramal.destino & ";" & Ramal.CodAgente & ";" & Ramal.CodGrupo & ";" & strCodServico & "|"
                    Else
                        Pacote = Pacote & Ramal.ramal & ";2;" & Ramal.origem & ";" & Ramal.CodAgente & ";" & Ramal.CodGrupo & ";" & strCodServico & "|"
                    End If
                ElseIf Ramal.ramal = Trim(Ramal.origem) Then
                    If Trim(Ramal.destino) <> "" Then
                        Pacote = Pacote & Ramal.ramal & ";1;" & Ramal.destino & ";" & Ramal.CodAgente & ";" & Ramal.CodGrupo & ";" & strCodServico & "|"
                    End If
                ElseIf Trim(Ramal.origem) <> "" Then
                    Pacote = Pacote & Ramal.ramal & ";1;" & Ramal.origem & ";" & Ramal.CodAgente & ";" & Ramal.CodGrupo & ";" & strCodServico & "|"
                End If
            End If
        Next
        ' Supervisor intervention entries are appended raw after the station records.
        If Not gIntervencaoSupervisor.Trim() = "" Then
            Pacote = Pacote & gIntervencaoSupervisor
            ' Once the list has grown past 60 characters, it is sent this one time and then
            ' cleared.
            If gIntervencaoSupervisor.Length > 60 Then
                gIntervencaoSupervisor = ""
            End If
        End If
        Return Encoding.Default.GetBytes(Pacote)
    End Function

    ''' <summary>
    ''' Accepts any pending service connection, sends it one snapshot, and closes it at the end of
    ''' the Using block.
    ''' </summary>
    Public Sub EscultaServico()
        Try
            listenList.Clear()
            listenList.Add(ListenSocketServico)
            ' Select drops the listening socket from the list unless a connection is pending
            ' within 5 ms, so the loop runs zero or one time.
            Socket.Select(listenList, Nothing, Nothing, 5000)
            For Each Mysocket As Socket In listenList
                Using ClientSocket As Socket = Mysocket.Accept
                    ClientSocket.Send(PacoteMonitorEstadoRamal)
                End Using
            Next
        Catch ex As Exception
            Dim Log As New clsLog
            Log.LogErro(ex, "modPhoenix", "EscultaServico")
        End Try
    End Sub
    ''' <summary>
    ''' Accepts a pending agent client and registers it through NovoProcesso. Errors, including a
    ''' failing splash query, are only logged.
    ''' </summary>
    Public Sub EscultaNovoProcesso()
        Try
            listenList.Clear()
            listenList.Add(ListenSocket)
            Socket.Select(listenList, Nothing, Nothing, 5000)
            For Each Mysocket As Socket In listenList
                NovoProcesso(Mysocket.Accept)
            Next
        Catch ex As Exception
            Dim Log As New clsLog
            Log.LogErro(ex, "modPhoenix", "EscultaNovoProcesso")
        End Try

    End Sub

    ''' <summary>
    ''' First purges stored screen-pop messages, then accepts new IVR connections into colURA.
    ''' </summary>
    Public Sub EscultaURA()
        Try
            SyncLock colUraMensagem
                ' The loop runs backward so that removing an index does not shift entries not yet
                ' checked.
                For NumReg As Integer = colUraMensagem.Count To 1 Step -1
                    If Not IsNothing(colUraMensagem(NumReg)) Then
                        Dim UraMensagem As clsURA = colUraMensagem(NumReg)
                        ' Messages older than 5 minutes, or with a blank call id, are dropped.
                        If UraMensagem.Data.AddMinutes(5) < Now() Or UraMensagem.CallId.Trim() = "" Then
                            colUraMensagem.Remove(NumReg)
                        End If
                    End If
                Next
            End SyncLock

            listenURA.Clear()
            listenURA.Add(ListenSocketURA)
            Socket.Select(listenURA, Nothing, Nothing, 5000)
            For Each Mysocket As Socket In listenURA
                Dim ClientSocket As Socket = Mysocket.Accept
                ' The integer hash becomes the string key that RecebePacoteURA later removes with
                ' GetHashCode.ToString().
                colURA.Add(ClientSocket, ClientSocket.GetHashCode())
            Next
        Catch ex As Exception
            Dim Log As New clsLog
            Log.LogErro(ex, "modPhoenix", "EscultaNovoProcesso")
        End Try

    End Sub

    ''' <summary>
    ''' Reusable lists passed to Socket.Select, which trims each list down to the ready sockets.
    ''' </summary>
    Dim listenList As New ArrayList
    Dim listProcesso As New ArrayList
    Dim listenURA As New ArrayList
    ''' <summary>
    ''' Reads one request from each ready IVR socket, handles it, and writes an XML reply on the
    ''' same socket. Requests are expected as
    ''' &lt;URA&gt;&lt;acao/&gt;&lt;ramal/&gt;&lt;codigo/&gt;&lt;nipoucpf/&gt;&lt;/URA&gt;. Any read
    ''' failure closes that socket and removes it.
    ''' </summary>
    Sub RecebePacoteURA()
        Dim Buffer As [Byte]()
        ' When there are more than 50 connections, the oldest is closed before polling.
        If colURA.Count > 50 Then
            CType(colURA(1), Socket).Close()
            colURA.Remove(1)
        End If

        listenURA.Clear()
        For Each Mysocket As Socket In colURA
            listenURA.Add(Mysocket)
        Next
        If listenURA.Count > 0 Then
            Dim Log As New clsLog
            Socket.Select(listenURA, Nothing, Nothing, 5000)
            For Each MySocket As Socket In listenURA
                ' New Byte(1024) holds 1025 bytes, so a longer request is read only partly in this
                ' pass.
                Buffer = New [Byte](1024) {}
                Try
                    rc = MySocket.Receive(Buffer, SocketFlags.None)
                    ' A zero-byte read means the peer closed the connection, handled in the Else
                    ' branch.
                    If rc > 0 Then
                        Dim PacoteEntrada As String
                        PacoteEntrada = Encoding.Default.GetString(Buffer, 0, rc)
                        Log.LogURA(PacoteEntrada)
                        Dim PacoteSaida As String = ""

                        Dim objXMLURA As New XmlDocument
                        ' Without a resolver, external entities and DTDs in the request are not
                        ' fetched.
                        objXMLURA.XmlResolver = Nothing
                        Try
                            objXMLURA.LoadXml(PacoteEntrada)
                            If objXMLURA.DocumentElement.Name.ToUpper() = "URA" Then
                                If objXMLURA.ChildNodes.Count > 0 Then
                                    Dim Acao As String = ""
                                    Dim Ramal As String = ""
                                    Dim Codigo As Integer = 0
                                    Dim NipOuCPF As String = ""

                                    ' Reads the children of the document's first node, matching
                                    ' tag names without regard to case. If a tag repeats, its last
                                    ' value wins.
                                    For Each element As XmlElement In objXMLURA.ChildNodes(0).ChildNodes
                                        Select Case element.LocalName.ToUpper
                                            Case "ACAO"
                                                Acao = element.InnerText.Trim()
                                            Case "RAMAL"
                                                Ramal = element.InnerText.Trim()
                                            Case "CODIGO"
                                                ' A non-numeric codigo throws here, and the request
                                                ' is answered with the ERRO reply.
                                                Codigo = CInt(element.InnerText.Trim())
                                            Case "NIPOUCPF"
                                                NipOuCPF = element.InnerText.Trim()
                                        End Select
                                    Next

                                    Select Case Acao.ToLower
                                        Case "screenpop"
                                            Dim DispObj As clsDispositivo = LocalizaDispositivo(Ramal)
                                            If Not IsNothing(DispObj) Then
                                                ' A screen pop needs a current call id. Any older
                                                ' message for that call is replaced, so there is at
                                                ' most one per call, and LocalizaURA later finds it
                                                ' by call id.
                                                If Not DispObj.callId.Trim = "" Then
                                                    If colUraMensagem.Contains(DispObj.callId.Trim) Then
                                                        colUraMensagem.Remove(DispObj.callId.Trim())
                                                    End If
                                                    Dim UraMensagem As New clsURA
                                                    UraMensagem.CallId = DispObj.callId.Trim
                                                    UraMensagem.XML = PacoteEntrada
                                                    UraMensagem.Data = Now()
                                                    colUraMensagem.Add(UraMensagem, UraMensagem.CallId)

                                                    PacoteSaida = "<URA><acao>screenpop</acao><retorno>sucesso</retorno></URA>"
                                                    MySocket.Send(Encoding.Default.GetBytes(PacoteSaida))
                                                Else
                                                    PacoteSaida = "<URA><acao>screenpop</acao><retorno>falha</retorno></URA>"
                                                    MySocket.Send(Encoding.Default.GetBytes(PacoteSaida))
                                                End If
                                            Else
                                                PacoteSaida = "<URA><acao>screenpop</acao><retorno>falha</retorno></URA>"
                                                MySocket.Send(Encoding.Default.GetBytes(PacoteSaida))
                                            End If

                                        Case "pesquisa"
                                            Dim DispObj As clsDispositivo = LocalizaDispositivo(Ramal)
                                            If Not IsNothing(DispObj) Then
                                                ' Looks for any device in the same call, not only
                                                ' this extension, that carries a receptive call
                                                ' number, and returns the first one found as
                                                ' <codigo>.
                                                If Not DispObj.callId = "" Then
                                                    Dim Encontrado As Boolean = False
                                                    For Each Dispositivo As clsDispositivo In colDispositivo
                                                        If Dispositivo.callId = DispObj.callId And Dispositivo.NumChamadaReceptiva > 0 Then
                                                            PacoteSaida = "<URA><acao>pesquisa</acao><retorno>sucesso</retorno><codigo>" & Dispositivo.NumChamadaReceptiva & "</codigo></URA>"
                                                            MySocket.Send(Encoding.Default.GetBytes(PacoteSaida))
                                                            Encontrado = True
                                                            Exit For
                                                        End If
                                                    Next
                                                    If Not Encontrado Then
                                                        PacoteSaida = "<URA><acao>pesquisa</acao><retorno>falha</retorno></URA>"
                                                        MySocket.Send(Encoding.Default.GetBytes(PacoteSaida))
                                                    End If
                                                Else
                                                    PacoteSaida = "<URA><acao>pesquisa</acao><retorno>falha</retorno></URA>"
                                                    MySocket.Send(Encoding.Default.GetBytes(PacoteSaida))
                                                End If
                                            Else
                                                PacoteSaida = "<URA><acao>pesquisa</acao><retorno>falha</retorno></URA>"
                                                MySocket.Send(Encoding.Default.GetBytes(PacoteSaida))
                                            End If
                                        ' The raw request is stored against Codigo through
                                        ' clsData.AtualizaRegistroURA. Success is returned unless
                                        ' that call throws.
                                        Case "resposta"
                                            Dim objData As New clsData
                                            objData.AtualizaRegistroURA(Codigo, PacoteEntrada)
                                            PacoteSaida = "<URA><acao>resposta</acao><retorno>sucesso</retorno></URA>"
                                            MySocket.Send(Encoding.Default.GetBytes(PacoteSaida))
                                    End Select
                                End If
                                ' Logs the reply for every request whose root is URA. An unknown
                                ' acao sends nothing and logs an empty string.
                                Log.LogURA(PacoteSaida)
                            End If
                        Catch ex As Exception
                            ' Reached on malformed XML, a bad codigo, a non-element child, or a
                            ' failure while handling the request. The socket stays open.
                            Dim Retorno As String = "<URA><ERRO>FALHA</ERRO></URA>"
                            MySocket.Send(Encoding.Default.GetBytes(Retorno))
                        End Try
                    Else
                        MySocket.Close()
                        colURA.Remove(MySocket.GetHashCode.ToString())
                    End If
                Catch ex As Exception
                    MySocket.Close()
                    colURA.Remove(MySocket.GetHashCode.ToString())
                End Try
            Next
        End If
    End Sub
    ''' <summary>
    ''' Reads from each ready agent socket and passes the text to the clsProcesso that owns the
    ''' socket. A closed or failing socket ends that agent's session.
    ''' </summary>
    Sub RecebePacoteProcesso()
        listProcesso.Clear()
        ' Sockets are copied into a separate list, so FinalizaProcesso can remove entries from
        ' colProcesso while this loop runs.
        For Each processo As clsProcesso In colProcesso
            listProcesso.Add(processo.Socket)
        Next

        If listProcesso.Count > 0 Then
            Dim Buffer As [Byte]()

            Socket.Select(listProcesso, Nothing, Nothing, 5000)
            For Each MySocket As Socket In listProcesso
                Buffer = New [Byte](1024) {}
                Try
                    rc = MySocket.Receive(Buffer, SocketFlags.None)
                    If rc > 0 Then
                        Dim Pacote As String
                        Pacote = Encoding.Default.GetString(Buffer, 0, rc)
                        For Each Processo As clsProcesso In colProcesso
                            ' The owner is found by comparing socket hash codes, the same value
                            ' used as the colProcesso key.
                            If Processo.Socket.GetHashCode() = MySocket.GetHashCode() Then
                                Processo.Receive(Pacote)
                                ' After each packet the process's monitor line is rebroadcast.
                                ' EnviaMonitorProcesso skips it if the line is unchanged.
                                EnviaMonitorProcesso(Processo)
                                Exit For
                            End If
                        Next
                    Else
                        FinalizaProcesso(MySocket)
                    End If
                Catch ex As Exception
                    FinalizaProcesso(MySocket)
                End Try

            Next
        End If
    End Sub

    ''' <summary>
    ''' Bound to UDP port 8000, where monitors send requests. Replies go to port 8001.
    ''' </summary>
    Private UdpBroadcaster As New UdpClient(8000)
    ''' <summary>
    ''' Handles at most one pending monitor datagram per call and returns at once when none is
    ''' waiting. It registers the sender, decodes the framed header written by EnviarPacoteMonitor,
    ''' and answers according to the code in byte 2.
    ''' </summary>
    Public Sub ReceivePacoteMonitor()
        Static iRamal As String
        Dim strIP As System.Net.IPEndPoint
        Dim RecBuf As [Byte]()
        Dim strUdpPacote As String
        Dim iChamada As Integer
        Dim iCodigo As Integer
        Dim i As Integer

        Try
            If UdpBroadcaster.Available = 0 Then Exit Sub
            iCodigo = 0
            iChamada = 0
            strIP = New System.Net.IPEndPoint(Net.IPAddress.Any, 8000)
            RecBuf = UdpBroadcaster.Receive(strIP)

            ' The sender's IP address is the reply target for every answer below.
            strUdpPacote = strIP.Address.ToString()

            If colMonitor.Contains(strIP.Address.ToString()) = False Then
                colMonitor.Add(strIP.Address.ToString(), strIP.Address.ToString())
            End If

            If RecBuf.Length > 0 Then
                ' Accepts only frames whose first byte has high nibble 0x30. The low nibble gives
                ' bits 8 to 11 of the length. Example: bytes 48, 20, 1 give length 20, code 1, and
                ' 17 payload bytes starting at offset 3.
                If (RecBuf(0) And 240) = 48 Then
                    iChamada = RecBuf(1) + (RecBuf(0) And 15) * 256
                    ' The stated length must fit inside the datagram, and any trailing bytes are
                    ' ignored.
                    If iChamada <= RecBuf.Length Then
                        iCodigo = RecBuf(2)
                        iRamal = Encoding.Default.GetString(RecBuf, 3, iChamada - 3)

                        Select Case iCodigo
                            ' A full snapshot comes back in three parts. The server version is
                            ' sent as code 1, process lines as code 4, and one line per device as
                            ' code 5.
                            Case 1
                                strUdpRespostaTmp = ""
                                EnviarPacoteMonitor(1, My.Application.Info.Version.ToString, strUdpPacote)

                                strUdpResposta = ""

                                For Each processo As clsProcesso In colProcesso
                                    If Not processo.NroRamalLogico = "" Then
                                        EnviaMonitorProcesso(processo)
                                    End If
                                Next
                                ' Each EnviaMonitorProcesso call replaces strUdpResposta, so at
                                ' this point it holds only the last process's line.
                                If strUdpResposta.Length > 0 Then
                                    EnviarPacoteMonitor(4, strUdpResposta, strUdpPacote)
                                End If

                                strUdpResposta = ""
                                For Each Ramal As clsDispositivo In colDispositivo
                                    strUdpRespostaTmp = "R;" & Ramal.ramal & "-" & Ramal.CTI.NroCentral & ";"
                                    strUdpRespostaTmp = strUdpRespostaTmp & Ramal.categoria & ";"
                                    strUdpRespostaTmp = strUdpRespostaTmp & Ramal.callId & ";"
                                    strUdpRespostaTmp = strUdpRespostaTmp & Ramal.crossref & ";"
                                    strUdpRespostaTmp = strUdpRespostaTmp & Ramal.origem & ";"
                                    strUdpRespostaTmp = strUdpRespostaTmp & Ramal.destino & ";"
                                    strUdpRespostaTmp = strUdpRespostaTmp & Ramal.AssinanteExterno & ";"
                                    strUdpRespostaTmp = strUdpRespostaTmp & Ramal.estado & ";"
                                    strUdpRespostaTmp = strUdpRespostaTmp & Ramal.DescrServico & ";"
                                    strUdpRespostaTmp = strUdpRespostaTmp & Ramal.CodAgente & ";"
                                    strUdpRespostaTmp = strUdpRespostaTmp & Ramal.CodGrupo & ";"
                                    strUdpRespostaTmp = strUdpRespostaTmp & Ramal.HoraEntrada & ";"
                                    strUdpRespostaTmp = strUdpRespostaTmp & Ramal.HoraAtendimento & vbCrLf

                                    ' Device lines are grouped into payloads of at most 4090
                                    ' characters, which keeps each frame within the 4095 bytes the
                                    ' 12-bit length can express. Example: 4000 buffered plus a
                                    ' 100-character line gives 4100, so the 4000 are sent and the
                                    ' new line starts the next payload.
                                    Dim iTam As Int32 = strUdpResposta.Length + strUdpRespostaTmp.Length
                                    If iTam = 4090 Then
                                        EnviarPacoteMonitor(5, strUdpResposta & strUdpRespostaTmp, strUdpPacote)
                                        strUdpResposta = ""
                                    ElseIf iTam > 4090 Then
                                        EnviarPacoteMonitor(5, strUdpResposta, strUdpPacote)
                                        strUdpResposta = strUdpRespostaTmp
                                    Else
                                        strUdpResposta = strUdpResposta + strUdpRespostaTmp
                                    End If
                                Next
                                If strUdpResposta.Length > 0 Then EnviarPacoteMonitor(5, strUdpResposta, strUdpPacote)
                            Case 2
                                ' Removes this monitor by index, walking backward so that removals
                                ' do not skip entries.
                                For i = colMonitor.Count To 1 Step -1
                                    If colMonitor(i) = strUdpPacote Then
                                        colMonitor.Remove(i)
                                    End If
                                Next
                                EnviarPacoteMonitor(2, "DISCONNECTED", strUdpPacote)
                            Case 3
                                ' Sends the current parameters as name=value lines separated by
                                ' CRLF.
                                strUdpResposta = "MonitoraRamais=" & Parametro.MonitoraRamais & vbCrLf
                                strUdpResposta = strUdpResposta & "DraravoRamalFila=" & Parametro.DraravoRamalFila & vbCrLf
                                strUdpResposta = strUdpResposta & "AtendeTronco=" & Parametro.AtendeTronco & vbCrLf
                                strUdpResposta = strUdpResposta & "FilaMsg=" & Parametro.FilaMsg & vbCrLf
                                strUdpResposta = strUdpResposta & "PhoenixPortaTCP=" & Parametro.PhoenixPortaTCP & vbCrLf
                                strUdpResposta = strUdpResposta & "RamalControle=" & Parametro.RamalControle & vbCrLf
                                strUdpResposta = strUdpResposta & "GravarLogPacotes=" & Parametro.GravarLogPacotes & vbCrLf
                                strUdpResposta = strUdpResposta & "GravarLogEventos=" & Parametro.GravarLogEventos & vbCrLf
                                strUdpResposta = strUdpResposta & "QtdeFila=" & Parametro.QtdeFila & vbCrLf
                                strUdpResposta = strUdpResposta & "DriverSQL=" & Parametro.DriverSQL & vbCrLf
                                strUdpResposta = strUdpResposta & "ServidorSQL=" & Parametro.ServidorSQL & vbCrLf
                                strUdpResposta = strUdpResposta & "BancoSQL=" & Parametro.BancoSQL & vbCrLf
                                strUdpResposta = strUdpResposta & "UsuarioSQL=" & Parametro.UsuarioSQL & vbCrLf
                                strUdpResposta = strUdpResposta & "SenhaSQL=" & Parametro.SenhaSQL & vbCrLf
                                strUdpResposta = strUdpResposta & "Concentre_Porta=" & Parametro.Concentre_Porta & vbCrLf
                                strUdpResposta = strUdpResposta & "Concentre_Ip=" & Parametro.Concentre_Ip & vbCrLf
                                strUdpResposta = strUdpResposta & "CTI_Draravo_Porta=" & Parametro.CTI_Draravo_Porta & vbCrLf
                                strUdpResposta = strUdpResposta & "CTI_Draravo_Ip=" & Parametro.CTI_Draravo_Ip & vbCrLf
                                EnviarPacoteMonitor(3, strUdpResposta, strUdpPacote)
                            Case 31
                                ' CChar(vbCrLf) keeps only the carriage return, so lines split at
                                ' CR. The line feed left at the start of the next line is removed
                                ' by Trim on the name.
                                For Each strParam As String In iRamal.Split(CChar(vbCrLf))
                                    ' Unknown names are ignored. A value is cut at its first "=",
                                    ' and a known name with no "=" throws into the outer handler,
                                    ' leaving the rest of the payload unapplied.
                                    Select Case strParam.Split(CChar("="))(0).Trim()
                                        Case "MonitoraRamais"
                                            Parametro.MonitoraRamais = strParam.Split(CChar("="))(1).Trim()
                                        Case "DraravoRamalFila"
                                            Parametro.DraravoRamalFila = strParam.Split(CChar("="))(1).Trim()
                                        Case "AtendeTronco"
                                            Parametro.AtendeTronco = strParam.Split(CChar("="))(1).Trim()
                                        Case "FilaMsg"
                                            Parametro.FilaMsg = strParam.Split(CChar("="))(1).Trim()
                                        Case "PhoenixPortaTCP"
                                            Parametro.PhoenixPortaTCP = strParam.Split(CChar("="))(1).Trim()
                                        Case "RamalControle"
                                            Parametro.RamalControle = strParam.Split(CChar("="))(1).Trim()
                                        Case "GravarLogPacotes"
                                            Parametro.GravarLogPacotes = strParam.Split(CChar("="))(1).Trim()
                                        Case "GravarLogEventos"
                                            Parametro.GravarLogEventos = strParam.Split(CChar("="))(1).Trim()
                                            ' The event-log switch is copied into GravaLog so it
                                            ' takes effect straight away.
                                            GravaLog = Parametro.GravarLogEventos
                                        Case "QtdeFila"
                                            Parametro.QtdeFila = strParam.Split(CChar("="))(1).Trim()
                                        Case "DriverSQL"
                                            Parametro.DriverSQL = strParam.Split(CChar("="))(1).Trim()
                                        Case "ServidorSQL"
                                            Parametro.ServidorSQL = strParam.Split(CChar("="))(1).Trim()
                                        Case "BancoSQL"
                                            Parametro.BancoSQL = strParam.Split(CChar("="))(1).Trim()
                                        Case "UsuarioSQL"
                                            Parametro.UsuarioSQL = strParam.Split(CChar("="))(1).Trim()
                                        Case "SenhaSQL"
                                            Parametro.SenhaSQL = strParam.Split(CChar("="))(1).Trim()
                                        Case "CTI_Draravo_Porta"
                                            Parametro.CTI_Draravo_Porta = strParam.Split(CChar("="))(1).Trim()
                                        Case "CTI_Draravo_Ip"
                                            Parametro.CTI_Draravo_Ip = strParam.Split(CChar("="))(1).Trim()
                                        Case "Concentre_Porta"
                                            Parametro.Concentre_Porta = strParam.Split(CChar("="))(1).Trim()
                                        Case "Concentre_Ip"
                                            Parametro.Concentre_Ip = strParam.Split(CChar("="))(1).Trim()
                                    End Select
                                Next
                            Case 6
                                EnviarPacoteMonitor(6, "SYSTEMSTATUS", strUdpPacote)
                            Case 7
                                ' Every central connection is marked as not associated and started
                                ' again.
                                For Each item As clsDraravo In colCentral
                                    item.bAssociate = False
                                    item.IniciaConexao()
                                Next
                            Case 8
                                Dim objData As New clsData
                                ' If the license query fails, licPath keeps its previous value.
                                ' The reply is sent either way.
                                Try
                                    licPath = objData.ConsultaLicUpgrade()
                                Catch ex As Exception

                                End Try
                                EnviarPacoteMonitor(6, "UPGRADE HARDLOCK", strUdpPacote)

                        End Select
                    End If
                End If
            End If
        Catch ex As Exception
            Dim Log As New clsLog
            Log.LogErro(ex, "modPhoenix", "EscultaNovoProcesso")
        End Try

    End Sub

    ''' <summary>
    ''' Ends an agent session. Agent data is cleared on its device and the agent is logged out,
    ''' monitors are told with code 41 and the agent's nickname, and then the entry is removed and
    ''' the socket closed.
    ''' </summary>
    Private Sub FinalizaProcesso(ByVal s As Socket)
        Dim processo As clsProcesso
        If colProcesso.Contains(s.GetHashCode().ToString()) Then
            processo = colProcesso(s.GetHashCode().ToString())
            If Not IsNothing(processo.Dispositivo) Then
                processo.Dispositivo.CodAgente = 0
                processo.Dispositivo.CodGrupo = 0
                processo.Dispositivo.DescrGrupo = ""
                processo.Dispositivo.Apelido = ""
                processo.AlteraEstadoAgente(clsProcesso.ictiEstadoAgente.AgenteLogout, 0)
            End If
            EnviarPacoteMonitor(41, processo.Apelido)
        End If
        colProcesso.Remove(s.GetHashCode().ToString())
        s.Close()


    End Sub


    Private Sub NovoProcesso(ByVal s As Socket)
        ' The socket's hash string is the key that FinalizaProcesso and RecebePacoteProcesso use
        ' to find this process again.
        colProcesso.Add(New clsProcesso(s), s.GetHashCode().ToString())
        EnviaPacoteSplash(s)
    End Sub

    ''' <summary>
    ''' Broadcasts one "P;" line describing an agent process to every monitor with code 4. A line
    ''' identical to the last one sent is skipped.
    ''' </summary>
    Private Sub EnviaMonitorProcesso(ByVal PROCESSO As clsProcesso)
        ' A single static is shared by all processes, so the comparison is only against whichever
        ' line was sent most recently.
        Static strUdpResposta2 As String
        strUdpResposta = "P;" & PROCESSO.NroRamalLogico & ";"
        strUdpResposta = strUdpResposta & PROCESSO.Apelido & ";"
        strUdpResposta = strUdpResposta & PROCESSO.Selecionado & ";"
        strUdpResposta = strUdpResposta & PROCESSO.AssinanteExt & ";"
        strUdpResposta = strUdpResposta & PROCESSO.StatusRamal & ";"
        strUdpResposta = strUdpResposta & PROCESSO.EstadoAgente & ";"
        strUdpResposta = strUdpResposta & PROCESSO.CodAtendimento & ";"
        strUdpResposta = strUdpResposta & PROCESSO.DescrServico & ";"
        strUdpResposta = strUdpResposta & PROCESSO.Grupo & ";"
        strUdpResposta = strUdpResposta & PROCESSO.HoraEstadoAgente & vbCrLf

        If strUdpResposta2 <> strUdpResposta Then
            strUdpResposta2 = strUdpResposta
            EnviarPacoteMonitor(4, strUdpResposta)
        End If
    End Sub

    ''' <summary>
    ''' Sends a new agent client its first message: Chr(3), "0;10;", the splash text from
    ''' clsData.ConsultaSplash, then Chr(7). Only send errors are caught here, while an exception
    ''' from the query reaches the caller.
    ''' </summary>
    Private Sub EnviaPacoteSplash(ByVal SockProcesso As Socket)
        Dim Log As New clsLog
        Dim Pacote As String = ""
        Dim objData As New clsData
        Pacote = Pacote & Chr(3) & "0;10" & ";" & objData.ConsultaSplash & Chr(7)
        Dim arrPacote As [Byte]() = Encoding.Default.GetBytes(Pacote)
        Try
            SockProcesso.Send(arrPacote, arrPacote.Length, SocketFlags.None)
        Catch ex As Exception
            Log.LogErro(ex, "modPhoenix", "EnviaPacoteSplash")
        End Try
    End Sub


    ''' <summary>
    ''' Pipe-terminated supervisor intervention entries. LimpaIntervencao removes entries for an
    ''' extension, and PacoteMonitorEstadoRamal appends them to each snapshot.
    ''' </summary>
    Public gIntervencaoSupervisor As String = ""
End Module
