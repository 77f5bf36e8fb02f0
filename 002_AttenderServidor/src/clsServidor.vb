' Sets up three TCP listeners and a connection to each configured switch host, then runs one pass
' of a polling cycle each time Servidor is called. Each pass calls the listen and receive
' routines, polls the switches in colCentral, distributes queued calls in Retencao and
' periodically pushes queue status in TrataFilaEspera. Retencao rebuilds colFila from
' colDispositivo in entry-time order and hands devices to LocalizaAgenteLivre one at a time,
' diverting calls through each device's CTI link. The constructor must run before Servidor,
' because Servidor relies on the sockets and the colCentral entries it creates.
Imports System.Net.Sockets
Imports System.Net
Imports Unikey.Net
Imports System.IO
Imports System.Data.SqlClient
Partial Public Class clsServidor
    ''' <summary>
    ''' Loop variable for Servidor's For Each over colCentral.
    ''' </summary>
    Dim Central As clsDraravo
    ''' <summary>
    ''' Rebuilt on every Retencao pass and keyed by entry-time ticks, so the SortedDictionary
    ''' enumerates the longest-waiting device first.
    ''' </summary>
    Dim colFila As New SortedDictionary(Of Long, clsDispositivo)
    Dim strMonitorIp As String
    Dim timeMonitor As DateTime
    Dim Sendbyte(4095) As Byte
    Dim Recvbyte(4095) As Byte
    Dim rc As Integer
    Private gobjData As New clsData
    ''' <summary>
    ''' Set to True by Retencao after each call it distributes.
    ''' </summary>
    Dim bolFila As Boolean
    ''' <summary>
    ''' Used by TrataFilaEspera for service lookups; Retencao declares a local objData that hides
    ''' this field.
    ''' </summary>
    Dim objData As New clsData
    Dim HardLock As New clsHardLock
    Dim mcolUltimoRamal(1000) As String

    Public Sub New()
        Dim objCentral As clsDraravo
        Dim CodCentral() As String
        Dim nroCentral As Int16
        Dim objServidor As clsData

        Dim objParametro As New clsParametro
        ' Binds to PhoenixHostTCP when that parameter is non-empty, otherwise to every interface,
        ' on PhoenixPortaTCP in both cases.
        ListenSocket = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
        If objParametro.PhoenixHostTCP <> "" Then
            Dim ipserver As IPAddress
            ipserver = IPAddress.Parse(objParametro.PhoenixHostTCP)
            ListenSocket.Bind(New IPEndPoint(ipserver, objParametro.PhoenixPortaTCP))
        Else
            ListenSocket.Bind(New IPEndPoint(IPAddress.Any, objParametro.PhoenixPortaTCP))
        End If

        ' Each listener allows a backlog of 10 pending connections.
        ListenSocket.Listen(10)
        ListenSocketServico = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
        ListenSocketServico.Bind(New IPEndPoint(IPAddress.Any, objParametro.Concentre_Porta))
        ListenSocketServico.Listen(10)
        ListenSocketURA = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
        ListenSocketURA.Bind(New IPEndPoint(IPAddress.Any, objParametro.URA_Porta))
        ListenSocketURA.Listen(10)
        ' CTI_Draravo_Ip is a comma-separated list of host or host:port entries;
        ' "hostA:3000,hostB" gives hostA port 3000 and hostB the default CTI_Draravo_Porta.
        CodCentral = Parametro.CTI_Draravo_Ip.Split(CChar(","))
        nroCentral = 1

        For Each strCentral As String In CodCentral
            ' colCentral is keyed by host only, so a later entry for the same host with a
            ' different port is skipped. nroCentral still advances, so each switch is numbered by
            ' its list position: after a skipped duplicate, the third entry gets 3.
            If colCentral.Contains(strCentral.Split(CChar(":"))(0)) = False Then
                objCentral = New clsDraravo
                objCentral.Host = strCentral.Split(CChar(":"))(0)
                If strCentral.Split(CChar(":")).Length > 1 Then
                    ' Val yields 0 for non-numeric port text.
                    objCentral.Porta = CLng(Val(strCentral.Split(CChar(":"))(1)))
                Else
                    objCentral.Porta = Parametro.CTI_Draravo_Porta
                End If
                ' The connection is started before NroCentral is assigned.
                objCentral.IniciaConexao()
                objCentral.NroCentral = CShort(nroCentral)
                colCentral.Add(objCentral, strCentral.Split(CChar(":"))(0))
            End If
            nroCentral = CShort(nroCentral + 1)
        Next
        timeMonitor = Now
        objServidor = New clsData
        ' Runs once at startup, before any polling pass.
        objServidor.AtualizaQuedaServidor()
    End Sub
    Public Sub Servidor()
        ' With Resume Next, a failing step is skipped and the pass goes on, so one socket or
        ' switch error does not stop the cycle.
        On Error Resume Next
        HardLock.HardLock()
        EscultaServico()
        EscultaNovoProcesso()
        EscultaURA()
        RecebePacoteProcesso()
        ReceivePacoteMonitor()
        RecebePacoteURA()
        ' Only associated switches are polled with Selecionar, but LimpaRamalServico runs for
        ' every switch.
        For Each Central In colCentral
            If Central.bAssociate Then
                Central.Selecionar()
            End If
            Central.LimpaRamalServico()
        Next
        Retencao()

        TrataFilaEspera()
        ' A full garbage collection runs on every pass.
        GC.Collect()

    End Sub

    Private Sub Retencao()
        ' Errors inside the distribution loop fall through to the next statement instead of
        ' aborting the pass.
        On Error Resume Next
        Static contador As Int32 = 1
        Dim dtDevice As clsDispositivo
        Dim strDestino As String
        Dim objDevice As clsDispositivo
        Dim errorCode As Integer

        Dim ObjChamada As clsProcesso
        Dim DadosROSE As ROSE
        Dim pAconsultar As Int32

        Dim objData As clsData
        Dim ObjProcesso As clsProcesso
        Dim ObjErro As ROSE.returnError

        Dim cont As Int32
        Dim i As Int32
        Dim H As Int32
        strDestino = ""
        dtDevice = Nothing
        ' The queue is cleared and rebuilt from current device states on every pass.
        colFila.Clear()

        ' A busy network-interface device whose Tempo is more than one whole second old by
        ' DateDiff's count is moved to QUEUED.
        For Each objDevice In colDispositivo
            If objDevice.categoria = ReqDeviceCategoryAsnEnum.NETWORKINTERFACE And _
            objDevice.estado = EstadoRamal.OCUPADO Then
                If DateDiff(DateInterval.Second, objDevice.Tempo, Now) > 1 Then
                    objDevice.estado = EstadoRamal.QUEUED
                End If
            End If
            ' A distributed device that has waited past the timeout is requeued, and Tempo is
            ' pushed to a far-future date. DateDiff against Tempo is then negative, so the timeout
            ' checks stay quiet until Tempo is set to Now again.
            If objDevice.estado = EstadoRamal.DISTRIBUIDO Then
                If DateDiff(DateInterval.Second, objDevice.Tempo, Now) > 1 Then
                    objDevice.estado = EstadoRamal.QUEUED
                    objDevice.Tempo = CDate("23:59:59 01/01/2120")
                End If
            End If
            ' Only queued trunk or station devices with a service code and an inbound call record
            ' number join the queue.
            If objDevice.estado = EstadoRamal.QUEUED And _
            (objDevice.categoria = ReqDeviceCategoryAsnEnum.NETWORKINTERFACE Or objDevice.categoria = ReqDeviceCategoryAsnEnum.STATION) And objDevice.CodServico > 0 _
            And objDevice.NumChamadaReceptiva > 0 Then
                ' Devices with equal entry ticks get the smallest free offset: three devices at
                ' tick T are keyed T, T+1 and T+2, so each key stays unique and arrival order is
                ' kept.
                If colFila.ContainsKey(objDevice.HoraEntrada.Ticks) = False Then
                    colFila.Add(objDevice.HoraEntrada.Ticks, objDevice)
                Else
                    H = 1
                    While colFila.ContainsKey(objDevice.HoraEntrada.Ticks + CLng(H))
                        H += 1
                    End While
                    colFila.Add(objDevice.HoraEntrada.Ticks + CLng(H), objDevice)
                End If
            End If
        Next
        If colFila.Values.Count > 0 Then
            For Each dtDevice In colFila.Values
                If Not IsNothing(dtDevice) Then
                    ObjProcesso = Nothing
                    ' The returned code selects the branch. The agent-found branch diverts to
                    ' ObjProcesso's logical extension, and the all-busy branch diverts to
                    ' strDestino.
                    errorCode = LocalizaAgenteLivre(ObjProcesso, strDestino, CLng(dtDevice.ramal), CStr(dtDevice.CodServico), dtDevice.HoraEntrada)
                    If errorCode = CtiErrors.ConnectionOffered Or errorCode = CtiErrors.RequestInProgress Then
                        DadosROSE = dtDevice.CTI.EnviaDadosCentralRose(dtDevice.CTI.DivertCall(dtDevice.destino, dtDevice.callId, ObjProcesso.NroRamalLogico, False))

                        ' The error reply is decoded, but the device is marked DISTRIBUIDO
                        ' whatever the reply holds.
                        If DadosROSE.CHOICE = ROSE.ENUM_CHOICE.returnError Then
                            ObjErro = DirectCast(DadosROSE.VALOR, ROSE.returnError)
                            If ObjErro.CHOICE = ROSE.returnError.enum_choice.operationalErrors Then
                                If ObjErro.errorcode = ROSE.Operations.invalidCallingDevice Then
                                    If Not IsNothing(ObjProcesso) Then
                                    End If
                                End If
                            ElseIf ObjErro.CHOICE = ROSE.returnError.enum_choice.stateErrors Then
                                If ObjErro.StateIncompatibility = ROSE.StateIncompatibility.noActiveCall Then
                                    If Not IsNothing(ObjProcesso) Then
                                    End If
                                End If
                            End If
                        End If

                        ' Stamping Tempo lets the one-second check above requeue the call if it is
                        ' not picked up; the agent is flagged Selecionado and takes the service
                        ' details.
                        dtDevice.estado = EstadoRamal.DISTRIBUIDO
                        dtDevice.Tempo = Now
                        ObjProcesso.Selecionado = True
                        ObjProcesso.TempoSelecionado = Now
                        dtDevice.TransferidaEnlace = True
                        dtDevice.RetencaoAtiva = False
                        ObjProcesso.CodServico = dtDevice.CodServico
                        ObjProcesso.NumServico = dtDevice.NumServico
                        ObjProcesso.DescrServico = Trim(dtDevice.DescrServico)
                        bolFila = True
                        ' StatusFilaDeEspera fills pAconsultar and i for this service. Those
                        ' values go to every supervisor process whose Apelido is set.
                        StatusFilaDeEspera(CStr(dtDevice.CodServico), pAconsultar, i)
                        For cont = 1 To colProcesso.Count
                            ObjChamada = CType(colProcesso(cont), clsProcesso)
                            If ObjChamada.Apelido <> "" Then
                                If ObjChamada.TipoProcesso = clsProcesso.ictiTipoProcesso.ProcessoSupervisor Then
                                    ObjChamada.EnviaPacoteFilaEspera(pAconsultar, i, dtDevice.CodServico)
                                End If
                            End If
                        Next
                    ElseIf errorCode = CtiErrors.AllAgentBusy Then
                        ' When all agents are busy, the call record is updated and the call is
                        ' diverted to strDestino.
                        objData = New clsData
                        dtDevice.TransferidaEnlace = True
                        dtDevice.RetencaoAtiva = False
                        If errorCode = CtiErrors.AllAgentBusy Then
                            objData.AtualizaRegistroChamada(dtDevice.NumChamadaReceptiva, True, False, False, False, False, False, False)
                        Else
                            objData.AtualizaRegistroChamada(dtDevice.NumChamadaReceptiva, True, False, False, True, False, False, False)
                        End If

                        DadosROSE = dtDevice.CTI.EnviaDadosCentralRose(dtDevice.CTI.DivertCall(dtDevice.destino, dtDevice.callId, Trim(strDestino), False))
                        If DadosROSE.CHOICE = ROSE.ENUM_CHOICE.returnError Then
                            ObjErro = DirectCast(DadosROSE.VALOR, ROSE.returnError)
                            If ObjErro.CHOICE = ROSE.returnError.enum_choice.operationalErrors Then
                                If ObjErro.errorcode = ROSE.Operations.invalidCallingDevice Then
                                    If Not IsNothing(ObjProcesso) Then
                                    End If
                                End If
                            ElseIf ObjErro.CHOICE = ROSE.returnError.enum_choice.stateErrors Then
                                If ObjErro.StateIncompatibility = ROSE.StateIncompatibility.noActiveCall Then
                                    If Not IsNothing(ObjProcesso) Then
                                    End If
                                End If
                            End If
                        End If
                        dtDevice.estado = EstadoRamal.DISTRIBUIDO
                        dtDevice.Tempo = Now
                        dtDevice.Selecionado = True

                        bolFila = True
                        StatusFilaDeEspera(CStr(dtDevice.CodServico), pAconsultar, i)
                        cont = 0
                        ' Supervisors are notified here without the Apelido check used in the
                        ' agent-found branch.
                        For cont = 1 To colProcesso.Count
                            ObjChamada = CType(colProcesso(cont), clsProcesso)
                            If ObjChamada.TipoProcesso = clsProcesso.ictiTipoProcesso.ProcessoSupervisor Then
                                ObjChamada.EnviaPacoteFilaEspera(pAconsultar, i, dtDevice.CodServico)
                            End If
                        Next
                    ElseIf errorCode = CtiErrors.destinyNotAvailable Then
                    ElseIf errorCode = CtiErrors.AllSkillBusy Then
                        ' DesligaFluxo is set on the attached DISA device when it has an inbound
                        ' call record, or on the device itself when no DISA is attached. Then the
                        ' connection at RamalAtendedor is cleared.
                        If Not IsNothing(dtDevice.DisaAnexo) Then
                            If dtDevice.DisaAnexo.NumChamadaReceptiva > 0 Then
                                dtDevice.DisaAnexo.DesligaFluxo = True
                            End If
                        Else
                            dtDevice.DesligaFluxo = True
                        End If
                        dtDevice.CTI.EnviaDadosCentral(dtDevice.CTI.ClearConnection(Trim(dtDevice.RamalAtendedor), Trim(dtDevice.callId)))
                    End If
                    ' A positive code stops the pass, and the remaining queued devices wait for
                    ' the next Servidor call.
                    If errorCode > 0 Then

                        Exit For
                    End If
                End If
            Next
        End If
        GC.Collect()
    End Sub

    Private Sub TrataFilaEspera()
        ' The body runs once every 25 calls. stc goes 1 to 25 over 24 early exits, and on the 25th
        ' call 25 Mod 25 = 0 resets it to 1 and runs the body.
        Static stc As Integer = 1
        Dim processo As clsProcesso
        Dim varAux As Integer
        Dim varAux2 As Integer
        Dim colServico As Collection
        Dim tmpColServico As New Collection
        Dim dtServico As DataTable
        Dim Servico As DataRow
        Dim codservico As Integer
        Dim i As Int32
        Dim eqp As Int32

        If stc Mod 25 = 0 Then
            stc = 1
        Else
            stc += 1
            Exit Sub
        End If

        ' Fila Supervisor
        dtServico = objData.ConsultaServicos
        ' Each supervisor gets one packet per service row returned by ConsultaServicos.
        For Each processo In colProcesso
            If processo.TipoProcesso = clsProcesso.ictiTipoProcesso.ProcessoSupervisor Then
                For Each Servico In dtServico.Rows
                    codservico = CInt(Servico("CodServico").ToString)
                    StatusFilaDeEspera(CStr(codservico), varAux, i)
                    If processo.Apelido <> "" Then
                        processo.EnviaPacoteFilaEspera(varAux, i, codservico)
                    End If
                Next
            End If
        Next
        ' Sub Servico para Agente
        For Each processo In colProcesso

            ' The agent's and the group's service codes are merged into tmpColServico, keyed by
            ' code so each service is counted once.
            If processo.CodAgente > 0 Then
                colServico = objData.ConsultaServicoAgente(processo.CodAgente)
                For Each codservico In colServico
                    If tmpColServico.Contains(codservico.ToString) = False Then
                        tmpColServico.Add(codservico.ToString, codservico.ToString)
                    End If
                Next
            End If
            ' eqp is zeroed at the end of each iteration, so it is 0 whenever this test runs.
            If processo.CodGrupo > 0 And eqp = 0 Then
                colServico = objData.ConsultaServicoGrupo(processo.CodGrupo)
                For Each codservico In colServico
                    If tmpColServico.Contains(codservico.ToString) = False Then
                        tmpColServico.Add(codservico.ToString, codservico.ToString)
                    End If
                Next
            End If
            ' eqp sums the waiting counts over the merged services, and varAux2 keeps the largest
            ' i. Services with counts 2 and 3 and i values 40 and 15 yield eqp 5 and varAux2 40.
            For Each codservico In tmpColServico
                StatusFilaDeEspera(CStr(codservico), varAux, i)
                eqp = eqp + varAux
                If varAux2 < i Then
                    varAux2 = i
                End If
            Next

            ' Service code 0 marks the aggregate packet; every process gets one, with zeros when
            ' it has no services.
            processo.EnviaPacoteFilaEspera(eqp, varAux2, 0)
            eqp = 0
            varAux2 = 0
            tmpColServico.Clear()
        Next
        ' Service "0" gives the totals, sent to the monitor as message type 8 in "count;i" form,
        ' for example "3;40".
        StatusFilaDeEspera(CStr(0), varAux, i)
        EnviarPacoteMonitor(8, varAux & ";" & i, "")

        processo = Nothing
        colServico = Nothing
    End Sub
End Class
