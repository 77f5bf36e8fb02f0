' Keeps one connection to the telephone switch and builds and monitors the device list held in
' colDispositivo. IniciaConexao resets the socket and the crossref of this instance's devices,
' then calls ConectadoCentral. ConectadoCentral connects, sends a fixed association packet, waits
' for a reply starting with &H61 and sends callazoData. An opcode-51 result is turned into new
' devices, and MonitorStart is sent for each one LocalizaMonitoStart returns until none is left.
' Selecionar and LimpaRamalServico are the periodic steps that read events, send queued requests
' and reconnect after silence; they share Sock, Resultado and UltimoEvento with the connection
' code.
Imports System
Imports System.Collections.Generic
Imports System.Runtime.InteropServices
Imports System.Timers
Imports System.Threading
Imports System.Net.Sockets

Partial Public Class clsDraravo
    Public SnapShotInvokedDevice As New Collection
    ''' <summary>
    ''' Case-sensitive exact match on ramal, stopping at the first hit. The connect paths call it so
    ''' that a deviceName already present is not added a second time.
    ''' </summary>
    Private Function ContemDispositivo(ByVal Ramal As String) As Boolean
        For Each c As clsDispositivo In colDispositivo
            If c.ramal = Ramal Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Linear search that returns the first device whose InvokedId equals Id, or Nothing when no
    ''' device has it.
    ''' </summary>
    Private Function LocalizaInvokedID(ByVal Id As Integer) As clsDispositivo
        For Each c As clsDispositivo In colDispositivo
            If c.InvokedId = Id Then
                Return c
            End If
        Next
        Return Nothing
    End Function


    ''' <summary>
    ''' Returns the first device of this instance (CTI Is Me) that has no crossref yet and has one
    ''' of the four listed categories. The monitor-start loops depend on every pass giving the
    ''' chosen device a non-empty crossref, or this would return the same device again.
    ''' IniciaConexao clears crossref, so after a reconnect every device of this instance is picked
    ''' again.
    ''' </summary>
    Private Function LocalizaMonitoStart() As clsDispositivo
        For Each c As clsDispositivo In colDispositivo
            If c.CTI Is Me Then
                If c.crossref = "" And (c.categoria = ReqDeviceCategoryAsnEnum.NETWORKINTERFACE Or c.categoria = ReqDeviceCategoryAsnEnum.STATION Or c.categoria = ReqDeviceCategoryAsnEnum.ROUTEINGDEVICE Or c.categoria = ReqDeviceCategoryAsnEnum.RAMAL_FILA) Then
                    Return c
                End If
            End If
        Next
        Return Nothing
    End Function


    ''' <summary>
    ''' Same test as ContemDispositivo, but returns the first matching device instead of a Boolean.
    ''' </summary>
    Private Function LocalizaDisp(ByVal Ramal As String) As clsDispositivo
        For Each c As clsDispositivo In colDispositivo
            If c.ramal = Ramal Then
                Return c
            End If
        Next
        Return Nothing
    End Function


    ''' <summary>
    ''' Matches on destino rather than ramal, and both destino and callId must be equal.
    ''' </summary>
    Private Function LocalizaConnect(ByVal Ramal As String, ByVal CallId As String) As clsDispositivo
        For Each c As clsDispositivo In colDispositivo
            If c.destino = Ramal And c.callId = CallId Then
                Return c
            End If
        Next
        Return Nothing
    End Function


    ''' <summary>
    ''' Finds the other party of a call: the same callId on a different ramal. Example: devices 200
    ''' and 201 share callId "5", so LocalizaCallID("200","5") returns 201, or whichever other
    ''' device with that callId comes first in the collection.
    ''' </summary>
    Private Function LocalizaCallID(ByVal Ramal As String, ByVal CallId As String) As clsDispositivo
        For Each c As clsDispositivo In colDispositivo
            If c.ramal <> Ramal And c.callId = CallId Then
                Return c
            End If
        Next
        Return Nothing
    End Function


    ''' <summary>
    ''' Nothing or whitespace-only input returns Nothing at once. Otherwise it returns the first
    ''' device holding the number in retencaoDevice, skipping the device whose own ramal is that
    ''' number.
    ''' </summary>
    Public Function LocalizaRetencao(ByVal NumeroDispositivo As String) As clsDispositivo
        If IsNothing(NumeroDispositivo) Then
            Return Nothing
        End If
        If NumeroDispositivo.Trim = "" Then
            Return Nothing
        End If
        For Each c As clsDispositivo In colDispositivo
            If c.retencaoDevice = NumeroDispositivo And c.ramal <> NumeroDispositivo Then
                Return c
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Only a device in CONFERENCIA_INTERNA whose destino is the number, and which is not that
    ''' number itself, is returned.
    ''' </summary>
    Public Function LocalizaDestinoConferencia(ByVal NumeroDispositivo As String) As clsDispositivo
        For Each c As clsDispositivo In colDispositivo
            If c.destino = NumeroDispositivo And c.ramal <> NumeroDispositivo And c.estado = EstadoRamal.CONFERENCIA_INTERNA Then
                Return c
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns False when the CallBackDialing parameter is blank. Otherwise it tests the trimmed
    ''' length and a '9' at a fixed 1-based Mid position. Examples: "912345678" (9 characters, first
    ''' is '9') gives True, "11912345678" (11 characters, third is '9') gives True, and "31234567"
    ''' gives False.
    ''' </summary>
    Public Function CallBackDialing(ByVal NumeroOrigem As String) As Boolean
        Dim Pabx As String = Parametro.CallBackDialing
        If Pabx.Trim <> "" Then
            If (NumeroOrigem.Trim.Length = 8 And Mid(NumeroOrigem.Trim, 1, 1) = "9") Then
                Return True
            End If

            If (NumeroOrigem.Trim.Length = 9 And Mid(NumeroOrigem.Trim, 1, 1) = "9") Then
                Return True
            End If

            If (NumeroOrigem.Trim.Length = 10 And Mid(NumeroOrigem.Trim, 3, 1) = "9") Then
                Return True
            End If

            If (NumeroOrigem.Trim.Length = 11 And Mid(NumeroOrigem.Trim, 3, 1) = "9") Then
                Return True
            End If

            Return False
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Callback for Sock.BeginConnect. Because of On Error Resume Next, any statement that fails is
    ''' skipped and execution carries on with the next one. When Resultado is still Nothing at the
    ''' end, it starts another BeginConnect with itself as callback, which makes a retry chain.
    ''' </summary>
    Private Sub ConnectCentralCallBack(ByVal ar As IAsyncResult)
        On Error Resume Next
        Dim Buffer As Byte()
        Dim intResult As Integer
        Dim qtde As Integer
        Dim intCount As Integer

        ' Completes the asynchronous connect. If it fails, Sock.Connected stays False and the Else
        ' branch calls IniciaConexao.
        Sock.EndConnect(ar)
        If Sock.Connected = True Then
            colByte.Clear()
            colEventos.Clear()
            intInvokeId = 1
            intResult = Sock.Send(EncHeader(FromHex("60 29 80 02 07 f8 a1 09 06 07 2b 0c 00 81 5a 81 48 8a 02 06 b8 ac 14 a2 12 a0 10 30 0e 02 01 01 04 03 32 30 30 04 04 31 32 33 34")))
            Buffer = RecebeDadosCentral()
            intCount = 0
            ' Polls RecebeDadosCentral up to 300 more times with no pause between reads. On giving
            ' up it sets UltimoEvento, so LimpaRamalServico's 5-second check counts from this
            ' moment, then closes the socket.
            Do While IsNothing(Buffer)
                intCount = intCount + 1
                If intCount > 300 Then
                    UltimoEvento = Now
                    Sock.Close()
                    Exit Sub
                End If
                Buffer = RecebeDadosCentral()
            Loop
            Log(Buffer)
            ' Only a first byte of &H61 leads to sending callazoData. Any other value leaves
            ' Resultado as it was.
            If Buffer(0) = &H61 Then
                Resultado = EnviaDadosCentral(callazoData)
            End If
        Else
            Call IniciaConexao()
        End If

        If IsNothing(Resultado) Then
            Sock.BeginConnect(Host, Porta, AddressOf ConnectCentralCallBack, Nothing)
            Exit Sub
        Else
            ' SetCallazoFeatureResult gives a 1-based Collection of DeviceCallazo, which is why
            ' the loop runs from 1 to Count.
            If Resultado.opcode = 51 Then
                Dim Vetor As Collection = SetCallazoFeatureResult(Resultado.result)
                Dim dev As clsDraravo.DeviceCallazo
                Dim dp As clsDispositivo
                For qtde = 1 To Vetor.Count
                    dev = Vetor.Item(qtde)
                    ' Devices are kept only if they are active and one of the eight listed types.
                    ' Everything else is skipped.
                    If (dev.deviceType = clsDraravo.DeviceTypeCallazo.RamalDigital Or dev.deviceType = clsDraravo.DeviceTypeCallazo.Ramal Or dev.deviceType = clsDraravo.DeviceTypeCallazo.Grupo Or dev.deviceType = clsDraravo.DeviceTypeCallazo.TroncoAnalógico Or dev.deviceType = clsDraravo.DeviceTypeCallazo.RamalVoip Or dev.deviceType = clsDraravo.DeviceTypeCallazo.TroncoVoip Or dev.deviceType = clsDraravo.DeviceTypeCallazo.TroncoGSM Or dev.deviceType = clsDraravo.DeviceTypeCallazo.TroncoDigital) And dev.active = True Then
                        If ContemDispositivo(dev.deviceName) = False Then
                            dp = New clsDispositivo
                            ' RamalDigital, Grupo and TroncoDigital become STATION and the other
                            ' types become NETWORKINTERFACE. LocalizaMonitoStart accepts both
                            ' categories.
                            Select Case (dev.deviceType)
                                Case clsDraravo.DeviceTypeCallazo.RamalDigital, clsDraravo.DeviceTypeCallazo.Grupo
                                    dp.categoria = ReqDeviceCategoryAsnEnum.STATION
                                Case clsDraravo.DeviceTypeCallazo.TroncoDigital
                                    dp.categoria = ReqDeviceCategoryAsnEnum.STATION
                                Case clsDraravo.DeviceTypeCallazo.TroncoVoip
                                    dp.categoria = ReqDeviceCategoryAsnEnum.NETWORKINTERFACE
                                Case clsDraravo.DeviceTypeCallazo.RamalVoip, clsDraravo.DeviceTypeCallazo.TroncoGSM
                                    dp.categoria = ReqDeviceCategoryAsnEnum.NETWORKINTERFACE
                                Case clsDraravo.DeviceTypeCallazo.Ramal
                                    ' Ramal maps to NETWORKINTERFACE here as in
                                    ' ConectadoCentral, so LocalizaMonitoStart picks such
                                    ' devices for a monitor start.
                                    dp.categoria = ReqDeviceCategoryAsnEnum.NETWORKINTERFACE
                                Case clsDraravo.DeviceTypeCallazo.TroncoAnalógico
                                    dp.categoria = ReqDeviceCategoryAsnEnum.NETWORKINTERFACE
                            End Select
                            dp.deviceType = dev.deviceType
                            dp.CTI = Me
                            ' Here ramal is stored through Num, while ConectadoCentral stores
                            ' deviceName unchanged.
                            dp.ramal = Num(dev.deviceName)
                            dp.HoraEntrada = Now
                            dp.TOutAt = 15
                            colDispositivo.Add(dp)
                        End If
                    End If
                Next
                ' Runs after the device list is complete and before any MonitorStart is sent.
                InicializaServicos()
                Dim RamalIndex As clsDispositivo = LocalizaMonitoStart()
                ' Each pass sends MonitorStart for one device. Opcode 71 gives the crossref
                ' through MonitorStartResult. If crossref is still empty (no reply, another
                ' opcode, or an empty result), it is set to "00 00" so the device is not picked
                ' again. In that last case EnviaMonitor is called twice for the device.
                Do While Not IsNothing(RamalIndex)
                    Resultado = EnviaDadosCentral(MonitorStart(RamalIndex.ramal, DeviceId.ENUM_CHOICE.dialingNumber))
                    If Not IsNothing(Resultado) Then
                        If Resultado.opcode = 71 Then
                            RamalIndex.crossref = MonitorStartResult(Resultado.result)
                            RamalIndex.estado = EstadoRamal.NORMAL
                            Call EnviaMonitor(RamalIndex)
                        End If
                    End If
                    If RamalIndex.crossref = "" Then
                        RamalIndex.crossref = "00 00"
                        RamalIndex.estado = EstadoRamal.NORMAL
                        Call EnviaMonitor(RamalIndex)
                    End If
                    RamalIndex = LocalizaMonitoStart()
                Loop
            End If
        End If
        ' Reached only when neither early Exit Sub was taken.
        bAssociate = True
    End Sub


    ''' <summary>
    ''' Connects and associates synchronously, retrying in a loop. Each pass replaces Sock with the
    ''' socket of a new TcpClient and waits at most 2 seconds. If the wait times out, the socket is
    ''' disposed, Connected is False and the loop ends.
    ''' </summary>
    Private Sub ConectadoCentral()
        Dim Count As Integer = 0
        Do
            Dim tcpClient As New TcpClient()
            If Not IsNothing(Sock) Then
                Sock.Close()
                Sock = Nothing
                GC.Collect()
            End If

            Sock = tcpClient.Client

            Dim result As System.IAsyncResult = Sock.BeginConnect(Host, Porta, Nothing, Nothing)

            Dim success As Boolean = result.AsyncWaitHandle.WaitOne(TimeSpan.FromSeconds(2))

            If Not success Then
                LogErro.LogErro(Nothing, "IniciaConexao", "Falha na conexão com a Central " & Host)
                EnviarPacoteMonitor(7, "Falha na conexão com a Central " & Host)
                ' Não foi possível conectar 
                Sock.Dispose()
            Else
                ' Fim da conexão
                tcpClient.EndConnect(result)

                LogErro.LogErro(Nothing, "IniciaConexao", "Conectado com a central " & Host)
                EnviarPacoteMonitor(7, "Conectado com a central " & Host)
            End If

            ' On every new association, buffered bytes and pending events are dropped and the
            ' invoke id restarts at 1.
            If Sock.Connected = True Then
                colByte.Clear()
                colEventos.Clear()
                intInvokeId = 1
                Dim bufferDados As Byte() = FromHex("60 29 80 02 07 f8 a1 09 06 07 2b 0c 00 81 5a 81 48 8a 02 06 b8 ac 14 a2 12 a0 10 30 0e 02 01 01 04 03 32 30 30 04 04 31 32 33 34")
                Dim Buffer As Byte() = EncHeader(bufferDados)

                Dim intResult As Integer = Sock.Send(Buffer)
                Dim qtde As Integer
                Dim Vetor As Byte() = RecebeDadosCentral()
                qtde = 0
                ' The first read plus five retries one second apart gives six reads, about 5
                ' seconds. After that it sends the fixed bytes through EncHeader and leaves the
                ' Sub without setting bAssociate.
                Do While IsNothing(Vetor)
                    qtde += 1
                    If qtde > 5 Then
                        LogErro.LogErro(Nothing, "ConectadoCentral", "Central não aceita ASSOCIAÇÃO " & Host & "ConectadoCentral")
                        EnviarPacoteMonitor(7, "Central não aceita ASSOCIAÇÃO " & Host & "ConectadoCentral")
                        Sock.Send(Me.EncHeader(Me.FromHex("62 00")))
                        UltimoEvento = Now
                        Exit Sub
                    Else
                        Thread.Sleep(1000)
                        Vetor = RecebeDadosCentral()
                    End If
                Loop

                Log(Vetor)
                If Vetor(0) = &H61 Then
                    ' Cleared so that a result left from an earlier pass cannot satisfy the test
                    ' below.
                    Resultado = Nothing
                    LogErro.LogErro(Nothing, "ConectadoCentral", "Central aceita ASSOCIAÇÃO " & Host)
                    EnviarPacoteMonitor(7, "Central aceita ASSOCIAÇÃO " & Host)
                    Resultado = EnviaDadosCentral(callazoData)
                    ' Count starts at 0 and goes up once for each Nothing reply, so callazoData is
                    ' tried at most 11 times: on the 11th try Count is 10 and the loop ends even
                    ' with no result.
                    If IsNothing(Resultado) = False Or Count >= 10 Then
                        Exit Do
                    Else
                        Count = Count + 1
                        LogErro.LogErro(Nothing, "ConectadoCentral", "Falha após ASSOCIAÇÃO opcode 51 " & Host)
                        EnviarPacoteMonitor(7, "Falha após ASSOCIAÇÃO opcode 51 " & Host)
                    End If
                Else
                    ' Any first byte other than &H61 ends the loop with no retry.
                    Exit Do
                End If
            Else
                Exit Do
            End If
        Loop

        ' AndAlso keeps opcode from being read when Resultado is Nothing. The device handling
        ' matches ConnectCentralCallBack.
        If Not IsNothing(Resultado) AndAlso Resultado.opcode = 51 Then
            Dim Vetor As Collection = SetCallazoFeatureResult(Resultado.result)
            Dim dev As clsDraravo.DeviceCallazo
            Dim dp As clsDispositivo
            Dim qtde As Integer
            For qtde = 1 To Vetor.Count
                dev = Vetor.Item(qtde)
                If (dev.deviceType = clsDraravo.DeviceTypeCallazo.RamalDigital Or dev.deviceType = clsDraravo.DeviceTypeCallazo.Ramal Or dev.deviceType = clsDraravo.DeviceTypeCallazo.Grupo Or dev.deviceType = clsDraravo.DeviceTypeCallazo.TroncoAnalógico Or dev.deviceType = clsDraravo.DeviceTypeCallazo.RamalVoip Or dev.deviceType = clsDraravo.DeviceTypeCallazo.TroncoVoip Or dev.deviceType = clsDraravo.DeviceTypeCallazo.TroncoGSM Or dev.deviceType = clsDraravo.DeviceTypeCallazo.TroncoDigital) And dev.active = True Then
                    If ContemDispositivo(dev.deviceName) = False Then
                        dp = New clsDispositivo
                        Select Case (dev.deviceType)
                            Case clsDraravo.DeviceTypeCallazo.RamalDigital
                                dp.categoria = ReqDeviceCategoryAsnEnum.STATION
                            Case clsDraravo.DeviceTypeCallazo.Grupo
                                dp.categoria = ReqDeviceCategoryAsnEnum.STATION
                            Case clsDraravo.DeviceTypeCallazo.TroncoDigital
                                dp.categoria = ReqDeviceCategoryAsnEnum.STATION
                            Case clsDraravo.DeviceTypeCallazo.TroncoVoip
                                dp.categoria = ReqDeviceCategoryAsnEnum.NETWORKINTERFACE
                            Case clsDraravo.DeviceTypeCallazo.RamalVoip, clsDraravo.DeviceTypeCallazo.TroncoGSM
                                dp.categoria = ReqDeviceCategoryAsnEnum.NETWORKINTERFACE
                            Case clsDraravo.DeviceTypeCallazo.Ramal
                                dp.categoria = ReqDeviceCategoryAsnEnum.NETWORKINTERFACE
                            Case clsDraravo.DeviceTypeCallazo.TroncoAnalógico
                                dp.categoria = ReqDeviceCategoryAsnEnum.NETWORKINTERFACE
                        End Select

                        dp.deviceType = dev.deviceType
                        dp.CTI = Me
                        dp.ramal = dev.deviceName
                        dp.HoraEntrada = Now
                        dp.TOutAt = 15
                        colDispositivo.Add(dp)
                    End If
                End If
            Next

            InicializaServicos()
            Dim RamalIndex As clsDispositivo = LocalizaMonitoStart()

            ' Unlike the callback, a reply with another opcode, or no reply, sets crossref to "00
            ' 00" directly, so EnviaMonitor runs once per device per pass.
            Do While Not IsNothing(RamalIndex)
                Resultado = EnviaDadosCentral(MonitorStart(RamalIndex.ramal, DeviceId.ENUM_CHOICE.dialingNumber))

                If Not IsNothing(Resultado) Then

                    If Resultado.opcode = 71 Then
                        RamalIndex.crossref = MonitorStartResult(Resultado.result)
                        RamalIndex.estado = EstadoRamal.NORMAL
                        EnviaMonitor(RamalIndex)
                    Else
                        RamalIndex.crossref = "00 00"
                        RamalIndex.estado = EstadoRamal.NORMAL
                        EnviaMonitor(RamalIndex)
                    End If
                Else
                    RamalIndex.crossref = "00 00"
                    RamalIndex.estado = EstadoRamal.NORMAL
                    EnviaMonitor(RamalIndex)
                End If
                RamalIndex = LocalizaMonitoStart()
            Loop
        End If
        ' Set after the device and monitor work, or straight away when the loop ended without an
        ' opcode-51 result.
        bAssociate = True
    End Sub


    ''' <summary>
    ''' VB array bounds are inclusive, so this holds 4001 bytes.
    ''' </summary>
    Private Recvbyte(4000) As Byte
    Private Parametros As clsParametro = New clsParametro
    Private intInvokeId As Integer = 1
    Private listCentral As New ArrayList
    Private objData As New clsData
    Private colEventos As New Collection
    Private colDadosCTI As New Collection
    ''' <summary>
    ''' Holds the latest reply from EnviaDadosCentral and is shared by the connection code,
    ''' Selecionar and LimpaRamalServico.
    ''' </summary>
    Private Resultado As ROSE.returnResult
    ''' <summary>
    ''' Selecionar sends queued CTI data only while this is 0.
    ''' </summary>
    Private InvokedId As Long = 0
    Private UltimoSend As Date
    ''' <summary>
    ''' Timestamp for the silence checks. It is reset each time a reconnect is triggered, so the
    ''' same check does not fire again at once.
    ''' </summary>
    Private UltimoEvento As Date

    Public Sock As System.Net.Sockets.Socket
    Public RamalFila() As String
    Public QtdeFila As Integer
    Public NroCentral As Short
    Public obj As Object

    ''' <summary>
    ''' Reads the queue, queue-size and event-logging settings from clsParametro when the instance
    ''' is created.
    ''' </summary>
    Public Sub New()
        ' Split keeps any spaces around the commas; entries are trimmed where they are compared.
        RamalFila = Parametros.DraravoRamalFila.Split(",")
        QtdeFila = Parametros.QtdeFila
        GravaLog = Parametros.GravarLogEventos
        InvokedId = 0
        LogErro.LogErro(Nothing, "New", "Iniciando instancia com a Central")
        EnviarPacoteMonitor(7, "Iniciando instancia com a Central")
    End Sub

    ''' <summary>
    ''' A ROUTEINGDEVICE that has stayed outside CONNECTION_CLEARED and NORMAL gets a
    ''' ClearConnection, and its HoraEvento is reset so it waits again before the next clear.
    ''' DateDiff in minutes counts minute boundaries crossed, so 10:00:59 to 10:03:00 gives 3, which
    ''' is over 2.
    ''' </summary>
    Public Sub LimpaRamalServico()
        For Each d As clsDispositivo In colDispositivo
            If d.categoria = ReqDeviceCategoryAsnEnum.ROUTEINGDEVICE Then
                If DateDiff(DateInterval.Minute, d.HoraEvento, Now()) > 2 And d.estado <> EstadoRamal.CONNECTION_CLEARED And d.estado <> EstadoRamal.NORMAL Then
                    Resultado = EnviaDadosCentral(ClearConnection(d.ramal, ""))
                    d.HoraEvento = Now
                End If
            End If
        Next

        ' A dropped socket plus more than 5 seconds since UltimoEvento triggers a full reconnect
        ' through IniciaConexao.
        If DateDiff(DateInterval.Second, UltimoEvento, Now()) > 5 And (Sock.Connected = False) Then
            LogErro.LogErro(Nothing, "LimpaRamalServico", "Perda de conexão com a Central " & Host)
            EnviarPacoteMonitor(7, "Perda de conexão com a Central " & Host & "LimpaRamalServico")
            UltimoEvento = Now
            Call IniciaConexao()
        End If

        If DateDiff(DateInterval.Minute, UltimoEvento, Now()) > 2 And (Sock.Connected = False) Then
            LogErro.LogErro(Nothing, "LimpaRamalServico", "Mais de 2 minutos sem receber eventos. " & Host)
            EnviarPacoteMonitor(7, "Mais de 2 minutos sem receber eventos. " & Host & "LimpaRamalServico")
            UltimoEvento = Now
            Call IniciaConexao()
        End If
    End Sub

    ''' <summary>
    ''' Clears bAssociate and empties crossref on this instance's devices, so that after
    ''' ConectadoCentral associates again every device gets a new MonitorStart. Exceptions are
    ''' logged and not rethrown.
    ''' </summary>
    Public Sub IniciaConexao()
        Dim logger As New clsLog
        Dim ex As Exception

        Try
            logger.LogErro(Nothing, "clsDraravo", "Iniciando Conexão")
            EnviarPacoteMonitor(7, "Iniciando conexão com a Central " & Host)

            If IsNothing(Sock) = False Then
                Sock.Close()
                Sock.Dispose()
                Sock = Nothing
            End If

            bAssociate = False
            For Each DP As clsDispositivo In colDispositivo
                If DP.CTI Is Me Then
                    DP.crossref = ""
                End If
            Next

            ConectadoCentral()

        Catch ex
            logger.LogErro(ex, "clsDraravo", "IniciaConexao")
        End Try
    End Sub

    ''' <summary>
    ''' Periodic step, run with On Error Resume Next. After more than 300 seconds of silence it
    ''' sends SystemStatus, and a Nothing reply counts as a lost connection. It then reads and
    ''' processes events.
    ''' </summary>
    Public Sub Selecionar()
        On Error Resume Next

        If DateDiff(DateInterval.Second, UltimoEvento, Now) > 300 Then
            Resultado = EnviaDadosCentral(SystemStatus(Enum_SystemStatus.normal))
            If IsNothing(Resultado) Then
                LogErro.LogErro(Nothing, "Selecionar", "Perda de conexão com a Central " & Host & " System Status")
                EnviarPacoteMonitor(7, "Perda de conexão com a Central " & Host & " System Status")
                UltimoEvento = Now
                Call IniciaConexao()
            End If
        End If

        RecebeDadosCentral()
        ProcessaEventos()

        ' Takes queued requests first-in, first-out from the 1-based collection, one per call, and
        ' only while InvokedId is 0.
        If colDadosCTI.Count > 0 And InvokedId = 0 Then
            Dim dado As Byte() = colDadosCTI.Item(1)
            colDadosCTI.Remove(1)
            Dim Result As ROSE.returnResult = EnviaDadosCentral(dado)
        End If
    End Sub

    ''' <summary>
    ''' Goes through RamalFila in order and counts NETWORKINTERFACE devices in QUEUED state whose
    ''' destino is that entry. It returns the first entry whose count is below QtdeFila, or "" if
    ''' none is. Example: entries "500,501", QtdeFila 2, two devices queued to 500 and one to 501
    ''' gives "501".
    ''' </summary>
    Private Function SelecionaRamalFila() As String
        For Each Ramal As String In RamalFila
            Dim qtde As Integer = 0
            For Each disp As clsDispositivo In colDispositivo
                ' destino is compared with the entry as split from the parameter, after
                ' trimming.
                If disp.categoria = ReqDeviceCategoryAsnEnum.NETWORKINTERFACE And disp.estado = EstadoRamal.QUEUED And disp.destino = Ramal.Trim Then
                    qtde = qtde + 1
                End If
            Next


            If qtde < QtdeFila Then
                Return Num(Ramal).Trim
            End If
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Class-level buffer that EnviaMonitor overwrites on every call.
    ''' </summary>
    Dim strUdpResposta As String

    ''' <summary>
    ''' Builds a record that starts "R;" followed by ramal-NroCentral, for example "R;200-1;". Each
    ''' later field ends with " ;" and the last ends with CRLF. Enum fields appear as their numeric
    ''' values. The record is sent with EnviarPacoteMonitor code 5.
    ''' </summary>
    Private Sub EnviaMonitor(ByVal Ramal As clsDispositivo)
        strUdpResposta = "R;" & Ramal.ramal & "-" & Ramal.CTI.NroCentral & ";"
        strUdpResposta = strUdpResposta & Ramal.categoria & " ;"
        strUdpResposta = strUdpResposta & Ramal.callId & " ;"
        strUdpResposta = strUdpResposta & Ramal.crossref & " ;"
        strUdpResposta = strUdpResposta & Ramal.origem & " ;"
        strUdpResposta = strUdpResposta & Ramal.destino & " ;"
        strUdpResposta = strUdpResposta & Ramal.AssinanteExterno & " ;"
        strUdpResposta = strUdpResposta & Ramal.estado & " ;"
        strUdpResposta = strUdpResposta & Ramal.DescrServico & " ;"
        strUdpResposta = strUdpResposta & Ramal.CodAgente & " ;"
        strUdpResposta = strUdpResposta & Ramal.CodGrupo & " ;"
        strUdpResposta = strUdpResposta & Ramal.HoraEntrada & " ;"
        strUdpResposta = strUdpResposta & Ramal.HoraAtendimento & " ;"
        strUdpResposta = strUdpResposta & Ramal.NumChamadaReceptiva & " ;"
        strUdpResposta = strUdpResposta & Ramal.NumChamadaAtiva & " ;"
        strUdpResposta = strUdpResposta & Ramal.networkInterfaceOrigem & " ;"
        strUdpResposta = strUdpResposta & Ramal.networkInterfaceDestino & " ;"
        strUdpResposta = strUdpResposta & Ramal.CodAtendimento & vbCrLf
        EnviarPacoteMonitor(5, strUdpResposta)
    End Sub

    ''' <summary>
    ''' Cleared on every new association together with colEventos.
    ''' </summary>
    Private colByte As New List(Of Byte)
#Region "Comunicação com a central"
#Region "Envio"
    Private sckCti As Socket
    ''' <summary>
    ''' Defaults used by the connection code until Host and Porta are set.
    ''' </summary>
    Private sHost As String = "127.0.0.1"
    Private iPorta As Integer = 7000
    Public bAssociate As Boolean = False

    Property Host() As String
        Get
            Return sHost
        End Get
        Set(ByVal Value As String)
            sHost = Value
        End Set
    End Property

    ''' <summary>
    ''' Exposed as Long but stored with CInt, so setting a value outside the Integer range throws
    ''' OverflowException.
    ''' </summary>
    Property Porta() As Long
        Get
            Return iPorta
        End Get
        Set(ByVal Value As Long)
            iPorta = CInt(Value)
        End Set
    End Property


    ''' <summary>
    ''' Wraps bAssociate, which IniciaConexao sets False and the connect paths set True.
    ''' </summary>
    Property ASSOCIADO() As Boolean
        Get
            Return bAssociate
        End Get
        Set(ByVal Value As Boolean)
            bAssociate = Value
        End Set
    End Property
#End Region
#End Region

    ''' <summary>
    ''' Logger used everywhere in this class except IniciaConexao, which creates its own clsLog.
    ''' </summary>
    Private LogErro As New clsLog
    Private lRose As New ROSE
End Class
