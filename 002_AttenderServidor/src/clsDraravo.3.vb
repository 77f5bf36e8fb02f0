' Sends ROSE-encoded requests to the central over a socket and turns the central's event reports
' into per-extension state. Outgoing packets get EncHeader's two-byte length prefix and may be
' logged as hex. For invokes, EnviaDadosCentral and EnviaDadosCentralRose match the reply by
' invoke id through the shared lRose field. Incoming packets enter EventosCentral, which finds the
' clsDispositivo by cross-reference id and dispatches to the Evento handlers. When a call ends,
' FinalizaChamada writes call and service records through objData, and InicializaServicos uses the
' send path to clear connections on service and queue extensions.
Imports System.Data
Imports System
Imports System.IO
Imports System.Net.Sockets
Imports System.Text
Imports AttenderServidor.clsDraravo.Eventos

Partial Public Class clsDraravo

    ''' <summary>
    ''' Returns the returnResult of a confirmed request, or Nothing when the socket is down, the
    ''' packet is not an invoke, no reply arrives, or the reply carries another choice or invoke id.
    ''' </summary>
    Public Function EnviaDadosCentral(ByVal Data() As Byte) As ROSE.returnResult
        Dim i As Integer

        If Sock.Connected Then

            ' Decoding the outgoing packet into the shared lRose lets the code read its CHOICE and
            ' invokeId before sending, so lRose is overwritten on every call and must not be
            ' relied on by other code across a send.
            lRose.BER = Data
            intInvokeId = intInvokeId + 1

            ' Each packet is sent with EncHeader's two-byte length prefix; only a send that
            ' reports more than zero bytes is logged, and Log itself also checks GravaLog.
            i = Sock.Send(EncHeader(Data))
            If i > 0 Then
                If Parametros.GravarLogEventos Then
                    Log(Data)
                End If
            End If

            ' Only invokes expect a reply; for any other choice InvokedId is reset to 0 and the
            ' method returns Nothing without waiting.
            If lRose.CHOICE = ROSE.ENUM_CHOICE.invoke Then
                InvokedId = CLng(lRose.VALOR.invokeId)
                If Not IsNothing(RespostaDadosCentral()) Then
                    ' lRose is read again after RespostaDadosCentral, so the match uses whatever
                    ' lRose holds at that point; a returnResult is accepted only when its invokeId
                    ' equals the id saved from the request.
                    Select Case lRose.CHOICE
                        Case ROSE.ENUM_CHOICE.returnResult
                            If lRose.VALOR.invokeId = InvokedId Then
                                Return CType(lRose.VALOR, ROSE.returnResult)
                            End If
                    End Select
                End If
            Else
                InvokedId = 0
            End If
        End If

        Return Nothing
    End Function


    ''' <summary>
    ''' Same send-and-wait path as EnviaDadosCentral, but returns the whole ROSE so callers can also
    ''' inspect a returnError; a reply of any other choice or invoke id gives Nothing.
    ''' </summary>
    Public Function EnviaDadosCentralRose(ByVal Data() As Byte) As ROSE
        Dim i As Integer

        If Sock.Connected Then

            lRose.BER = Data
            intInvokeId = intInvokeId + 1

            i = Sock.Send(EncHeader(Data))
            If i > 0 Then
                If Parametros.GravarLogEventos Then
                    Log(Data)
                End If
            End If

            If lRose.CHOICE = ROSE.ENUM_CHOICE.invoke Then
                InvokedId = CLng(lRose.VALOR.invokeId)
                If Not IsNothing(RespostaDadosCentral()) Then
                    Select Case lRose.CHOICE
                        Case ROSE.ENUM_CHOICE.returnResult
                            If lRose.VALOR.invokeId = InvokedId Then
                                Return lRose
                            End If
                        ' Returning errors lets EventoConnectionCleared read the error code after
                        ' a ClearConnection request.
                        Case ROSE.ENUM_CHOICE.returnError
                            If lRose.VALOR.invokeId = InvokedId Then
                                Return lRose
                            End If
                    End Select
                End If
            Else
                InvokedId = 0
            End If
        End If

        Return Nothing
    End Function


    ''' <summary>
    ''' Prefixes the packet with its length as two big-endian bytes; e.g. 300 bytes (0x012C) gives
    ''' header bytes 1 and 44. Only the low 16 bits of the length are written. The input array is
    ''' only read.
    ''' </summary>
    Public Shared Function EncHeader(ByRef b() As Byte) As Byte()

        Dim Tam As Long = b.Length
        Dim Retorno() As Byte = Nothing
        Array.Resize(Retorno, b.Length + 2)

        b.CopyTo(Retorno, 2)
        ' Masking with 65280 keeps the high byte, and dividing by 256 moves it down so it fits in
        ' a Byte.
        Dim cont As Byte = (Tam And 65280) / 256
        Buffer.SetByte(Retorno, 0, cont)
        cont = Tam And 255
        Buffer.SetByte(Retorno, 1, cont)
        Return Retorno

    End Function

    ''' <summary>
    ''' Renders each byte as two uppercase hex digits separated by single spaces, e.g. {10, 255}
    ''' gives "0A FF"; an empty array gives an empty string after the final Trim.
    ''' </summary>
    Public Function ToHex(ByVal Number As Byte()) As String
        Dim Dec As Byte
        Dim Hex As String
        Dim Retorno As String = ""

        For Each Dec In Number
            Hex = Microsoft.VisualBasic.Hex(Dec).Trim.ToUpper
            Retorno = Retorno & IIf(Hex.Length = 1, "0" & Hex, Hex) & " "
        Next

        Return Retorno.Trim

    End Function

    ''' <summary>
    ''' Parses the space-separated text that ToHex produces back into bytes, e.g. "0a ff" gives {10,
    ''' 255}. Empty tokens from repeated spaces are skipped, and input with no tokens returns
    ''' Nothing, not an empty array.
    ''' </summary>
    Public Shared Function FromHex(ByVal HexDec As String) As Byte()


        If IsNothing(HexDec) Then HexDec = ""
        Dim strDec = HexDec.Trim()

        Dim arrayDec() As String = strDec.Split(" ")
        Dim Number() As Byte = Nothing
        Dim x As Integer = 0
        Dim Byte1 As String
        Dim i As Integer
        Dim j As Integer

        Dim hexvals() As Char = New Char() {"0"c, "1"c, "2"c, "3"c, "4"c, "5"c, "6"c, "7"c, "8"c, _
                                 "9"c, "A"c, "B"c, "C"c, "D"c, "E"c, "F"c}

        For Each Byte1 In arrayDec
            If Byte1 <> "" Then
                ' The array grows by one element per non-empty token, so its length equals the
                ' number of tokens parsed.
                ReDim Preserve Number(x)
                Byte1 = Byte1.Trim.ToUpper
                ' A single digit is treated as the low nibble, so "A" gives 10.
                If Byte1.Length = 1 Then Byte1 = "0" & Byte1
                ' Only the first two characters count; a character not found in hexvals adds
                ' nothing, so it acts as 0.
                For i = 0 To UBound(hexvals)
                    If hexvals(i) = Mid$(Byte1, 1, 1) Then
                        Number(x) = i * 16
                        Exit For
                    End If
                Next i

                For j = 0 To UBound(hexvals)
                    If hexvals(j) = Mid$(Byte1, 2, 1) Then
                        Number(x) += j
                        Exit For
                    End If
                Next j
                x = x + 1
            End If
        Next
        Return Number

    End Function

    ''' <summary>
    ''' Appends one line per packet: a timestamp, Origem (a single space when omitted), two spaces,
    ''' and the packet in hex, written as ASCII.
    ''' </summary>
    Private Sub Log(ByVal Buf As Byte(), Optional ByVal Origem As String = " ")

        If Not GravaLog Then Exit Sub

        Dim pStream As FileStream
        Dim vArquivoLog As String
        Dim Msg() As Byte
        Dim StrEvento As String
        Dim Diretorio As String
        Dim i As Integer

        StrEvento = ToHex(Buf)

        Diretorio = System.Reflection.Assembly.GetEntryAssembly.Location

        ' Cut the path after its last separator, keeping it, so the log sits beside the
        ' executable; one file per day, named from ddMMyy.
        For i = Len(Diretorio) To 1 Step -1
            If Mid(Diretorio, i, 1) = IO.Path.DirectorySeparatorChar Then
                Diretorio = Mid(Diretorio, 1, i)
                Exit For
            End If
        Next

        vArquivoLog = Diretorio & "LogCsta" & Now.ToString("ddMMyy") & ".log"

        ' Locking on the type serializes writes from every instance in the process, which matters
        ' because the file is opened with FileShare.None and a second open would fail.
        SyncLock GetType(clsDraravo)
            pStream = File.Open(vArquivoLog, FileMode.Append, FileAccess.Write, FileShare.None)
            Dim linha As String = Now.ToString("dd/MM/yyyy HH:mm:ss") & Origem & "  " & StrEvento & vbCrLf
            Msg = System.Text.Encoding.ASCII.GetBytes(linha)
            pStream.Write(Msg, 0, Msg.Length)
            pStream.Close()
            pStream = Nothing
        End SyncLock
    End Sub

    ''' <summary>
    ''' Keeps only the characters that IsNumeric accepts, in their original order, e.g. "R2001A"
    ''' gives "2001".
    ''' </summary>
    Public Function Num(ByVal n() As Char) As String
        Dim Retorno As String = ""

        For Each i As Char In n
            If IsNumeric(i) Then
                Retorno = Retorno & i
            End If
        Next
        Return Retorno

    End Function
    ''' <summary>
    ''' Closes the database records of a finished call. The receptive-call part runs only for
    ''' network-interface or station devices with a receptive call number; the active-call and
    ''' open-service cleanup at the end runs for every device.
    ''' </summary>
    Private Sub FinalizaChamada(ByVal Ramal As clsDispositivo)
        Dim CodAtendimento As Integer

        If (Ramal.categoria = ReqDeviceCategoryAsnEnum.NETWORKINTERFACE Or Ramal.categoria = ReqDeviceCategoryAsnEnum.STATION) And Ramal.NumChamadaReceptiva > 0 Then

            ' With no service record (CodAtendimento = 0) the call was not answered: DesligaFluxo
            ' marks a call dropped by the flow, SaidaFila marks one that left a queue and is
            ' recorded as abandoned.
            If Ramal.NumChamadaReceptiva > 0 And Ramal.CodAtendimento = 0 Then

                If Ramal.DesligaFluxo Then
                    objData.AtualizaRegistroChamada(Ramal.NumChamadaReceptiva, False, True)
                    objData.AtualizaRegistroChamada(Ramal.NumChamadaReceptiva, False, False, False, True)
                    ' The flag is cleared here so a later call on this device does not inherit it.
                    Ramal.DesligaFluxo = False
                Else
                    If Not Ramal.SaidaFila Then
                        objData.AtualizaRegistroChamada(Ramal.NumChamadaReceptiva, False, True)
                    Else

                        'ABANDONO
                        CodAtendimento = objData.IncluiRegistroAtendimento(Ramal.NumChamadaReceptiva, Ramal.CodGrupo, Ramal.CodAgente, Ramal.destino, 0, "P")
                        'Salva Fila de Abandono
                        objData.AtualizaRegistroAtendimento(CodAtendimento, "")
                        ' The abandonment is stored as a new service record of type "P" that is
                        ' closed at once, and the call record is then updated with its seventh
                        ' flag set.
                        objData.AtualizaRegistroChamada(Ramal.NumChamadaReceptiva, False, False, False, False, False, True, False)

                    End If

                End If


                Ramal.estado = EstadoRamal.ABANDONO_FILA
                Ramal.NumChamadaReceptiva = 0

            ElseIf Ramal.NumChamadaReceptiva > 0 And Ramal.CodAtendimento > 0 Then
                'FINaliza retorno URA
                objData.AtualizaRegistroChamada(Ramal.NumChamadaReceptiva, )

                ' With a service record open, the call record is updated with default flags and
                ' the service record is closed before the receptive call number is cleared.
                If Ramal.CodAtendimento > 0 Then
                    objData.AtualizaRegistroAtendimento(Ramal.CodAtendimento, "")
                    Ramal.CodAtendimento = 0
                End If

                Ramal.NumChamadaReceptiva = 0
            End If

            ' Service data is cleared so the next call starts with no service attached.
            Ramal.NumServico = ""
            Ramal.CodServico = 0
            Ramal.DescrServico = ""
            Ramal.RamalAtendedor = ""
            Ramal.TransferenciaAtendimento = False
            Ramal.estado = EstadoRamal.CONNECTION_CLEARED

        End If


        ' Runs after the receptive branch and for any category, so an active call or a still-open
        ' service record is closed even on devices the block above skips.
        If Ramal.NumChamadaAtiva > 0 Then
            objData.AtualizaRegistroChamadaAtiva(Ramal.NumChamadaAtiva)
            Ramal.NumChamadaAtiva = 0
        End If

        If Ramal.CodAtendimento > 0 Then
            objData.AtualizaRegistroAtendimento(Ramal.CodAtendimento, "")
            Ramal.CodAtendimento = 0
        End If
    End Sub


    ''' <summary>
    ''' Assigns the rows from ConsultaServicos to the devices found by their RamalAtendedor, marking
    ''' them as routing devices. It then marks the extensions listed in DraravoRamalFila as queue
    ''' extensions. Each matched device gets a 15 TOutAt and a ClearConnection request with an empty
    ''' call id.
    ''' </summary>
    Private Sub InicializaServicos()
        Dim TabelaServicos As DataTable
        Dim registro As DataRow
        Dim Disp As clsDispositivo
        Dim strLista As String
        Dim strRegistro As String

        TabelaServicos = objData.ConsultaServicos
        If IsNothing(TabelaServicos) Then Exit Sub

        Disp = New clsDispositivo

        For Each registro In TabelaServicos.Rows
            Disp = LocalizaDisp(Trim(registro.Item("RamalAtendedor").ToString))

            If Not IsNothing(Disp) Then
                Disp.CodServico = registro.Item("CodServico").ToString
                Disp.DescrServico = registro.Item("DescrServico").ToString
                Disp.NumServico = registro.Item("NumServico").ToString
                Disp.Tma = registro.Item("TempoMedioServico").ToString
                Disp.Tmf = registro.Item("TempoMaxFilaEspera").ToString
                ' An empty IdCarteira becomes False; any other value is stored as read from the
                ' row.
                Disp.Carteira = IIf(registro.Item("IdCarteira").ToString = "", False, registro.Item("IdCarteira"))
                Disp.RamalAtendedor = Trim(registro.Item("RamalAtendedor").ToString)
                Disp.categoria = ReqDeviceCategoryAsnEnum.ROUTEINGDEVICE
                Disp.HoraEntrada = Now
                Disp.TOutAt = 15

                EnviaDadosCentral(ClearConnection(Disp.ramal, ""))
            End If
        Next

        strLista = Parametros.DraravoRamalFila

        For Each strRegistro In strLista.Split(",")
            ' DraravoRamalFila is a comma-separated list; entries whose Val is not above zero,
            ' such as blanks, are skipped.
            If Val(strRegistro) > 0 Then
                ' The untrimmed entry is passed to LocalizaDisp, while the trimmed one is stored
                ' as the device's ramal.
                Disp = LocalizaDisp(strRegistro)

                If Not IsNothing(Disp) Then
                    Disp.categoria = ReqDeviceCategoryAsnEnum.RAMAL_FILA
                    Disp.ramal = Trim(strRegistro)
                    Disp.HoraEntrada = Now
                    Disp.TOutAt = 15

                    EnviaDadosCentral(ClearConnection(Disp.ramal, ""))
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Only invokes whose opcode is 21 are handled; any other packet is dropped. The local lRose
    ''' shadows the shared field, so decoding events here does not overwrite the request state that
    ''' EnviaDadosCentral reads.
    ''' </summary>
    Private Sub EventosCentral(ByVal pacote As Byte())
        Dim lRose As New ROSE
        Dim apdu As ROSE.Invoke = Nothing
        Dim lEvento As clsDraravo.Eventos
        Dim lDispositivo As clsDispositivo
        Dim opcode As clsDraravo.Eventos.ENUM_CALLCONTROLEVENTS


        lRose.BER = pacote
        If lRose.CHOICE = ROSE.ENUM_CHOICE.invoke Then

            apdu = CType(lRose.VALOR, ROSE.Invoke)

            If apdu.opcode = 21 Then
                lEvento = New clsDraravo.Eventos
                lEvento.BER = apdu.argument

                ' The first device whose crossref equals the event's CrossRef gets the event; Exit
                ' For stops the search, so later devices with the same crossref are never updated.
                For Each lDispositivo In colDispositivo
                    If lDispositivo.crossref = lEvento.CrossRef Then

                        lDispositivo.HoraEvento = Now

                        If Not IsNothing(lEvento) Then
                            Select Case lEvento.CHOICE

                                Case ENUM_CALLCONTROLEVENTS.conferenced
                                    EventoConferenced(lEvento.conferenced, lDispositivo)

                                Case ENUM_CALLCONTROLEVENTS.connectionCleared
                                    EventoConnectionCleared(lEvento.connectionCleared, lDispositivo)

                                Case ENUM_CALLCONTROLEVENTS.diverted
                                    EventoDiverted(lEvento.diverted, lDispositivo)

                                Case ENUM_CALLCONTROLEVENTS.delivered
                                    EventoDelivered(lEvento.delivered, lDispositivo)

                                Case ENUM_CALLCONTROLEVENTS.established
                                    EventoEstablished(lEvento.established, lDispositivo)

                                Case ENUM_CALLCONTROLEVENTS.failed
                                    EventoFailed(lEvento.failed, lDispositivo)

                                Case ENUM_CALLCONTROLEVENTS.held
                                    EventoHeld(lEvento.held, lDispositivo)

                                Case ENUM_CALLCONTROLEVENTS.InitiatedService
                                    EventoServiceInitiated(lEvento.IniciatedService, lDispositivo)

                                Case ENUM_CALLCONTROLEVENTS.originated
                                    EventoOriginated(lEvento.originated, lDispositivo)

                                Case ENUM_CALLCONTROLEVENTS.networkReached
                                    EventoNetworkReached(lEvento.networkReached, lDispositivo)

                                Case ENUM_CALLCONTROLEVENTS.retrieved
                                    EventoRetrieved(lEvento.retrieved, lDispositivo)

                                ' This choice is matched on purpose with no action, so the event
                                ' still stamps HoraEvento and reaches EnviaMonitor below.
                                Case ENUM_CALLCONTROLEVENTS.serviceInitiated

                                Case ENUM_CALLCONTROLEVENTS.queued
                                    EventoQueued(lEvento.queued, lDispositivo)

                                Case ENUM_CALLCONTROLEVENTS.transferred
                                    EventoTransferred(lEvento.transferred, lDispositivo)

                                Case ENUM_CALLCONTROLEVENTS.agentLoggedOn
                                    lDispositivo.estado = EstadoRamal.NORMAL

                                Case ENUM_CALLCONTROLEVENTS.agentLoggedOff
                                    lDispositivo.estado = EstadoRamal.CONNECTION_CLEARED

                            End Select
                        End If

                        ' Every matched device is reported to the monitor whatever the event was,
                        ' but only stations get their state sent through EnviaEstadoRamal.
                        EnviaMonitor(lDispositivo)

                        If lDispositivo.categoria = ReqDeviceCategoryAsnEnum.STATION Then
                            Call EnviaEstadoRamal(lDispositivo)
                        End If

                        Exit For
                    End If
                Next
                lEvento = Nothing
            End If
        End If
        apdu = Nothing
        lRose = Nothing
    End Sub

    ''' <summary>
    ''' Entering a conference ends any hold, so the held call id and device are cleared.
    ''' </summary>
    Private Sub EventoConferenced(ByVal Conferenced As Conferenced, ByVal disp As clsDispositivo)

        disp.estado = EstadoRamal.CONFERENCIA_INTERNA
        disp.retencaoCallId = ""
        disp.retencaoDevice = ""

    End Sub

    ''' <summary>
    ''' Acts only on a "normalClearing" cause, which it records in disp.causa first. FinalizaChamada
    ''' runs first and can set estado to CONNECTION_CLEARED, which the CONFERENCIA_INTERNA checks
    ''' below then see. Queue extensions are reset at the end whatever the cause.
    ''' </summary>
    Private Sub EventoConnectionCleared(ByVal connectionCleared As connectionCleared, ByVal disp As clsDispositivo)
        Dim Disp2 As clsDispositivo
        Dim erroRose As ROSE.returnError
        Dim Retorno As ROSE
        Dim Processo As clsProcesso

        disp.causa = connectionCleared.Cause
        If connectionCleared.Cause = "normalClearing" And connectionCleared.Cause <> "park" Then
            FinalizaChamada(disp)

            ' The call is fully cleared when this extension released its own call, or when a
            ' conference ends with EventSpecificInfo "null".
            If (connectionCleared.releasingDevice.VALOR = disp.ramal And connectionCleared.droppedConnection.Call = disp.callId) Or (connectionCleared.EventSpecificInfo = "null" And disp.estado = EstadoRamal.CONFERENCIA_INTERNA) Then
                disp.callId = ""
                disp.origem = ""
                disp.destino = ""
                disp.networkInterfaceOrigem = ""
                disp.networkInterfaceDestino = ""
                disp.AssinanteExterno = ""
                disp.estado = EstadoRamal.CONNECTION_CLEARED
                disp.networkInterfaceDestino = ""
                disp.networkInterfaceOrigem = ""
                disp.CodAtendimento = 0
                disp.TransferenciaAtendimento = False
                disp.URANumChamada = 0

            ElseIf connectionCleared.EventSpecificInfo = "connected" Then

                disp.callId = connectionCleared.droppedConnection.Call

                If disp.estado = EstadoRamal.CONFERENCIA_INTERNA Then
                    disp.retencaoDevice = ""
                    disp.retencaoCallId = ""

                    Disp2 = LocalizaDestinoConferencia(disp.ramal)

                    If Not IsNothing(Disp2) Then
                        disp.networkInterfaceOrigem = Disp2.networkInterfaceOrigem
                        disp.networkInterfaceDestino = Disp2.networkInterfaceDestino
                        disp.AssinanteExterno = Disp2.AssinanteExterno

                        disp.origem = Disp2.origem
                        disp.destino = Disp2.destino
                    End If

                    ' The busy state follows which network interface is set: an origin interface
                    ' gives OCUPADO_SAINTE, a destination one gives OCUPADO_ENTRANTE, and neither
                    ' gives OCUPADO with the external subscriber cleared; the conference partner
                    ' gets the same state.
                    If disp.networkInterfaceOrigem <> "" Then
                        disp.estado = EstadoRamal.OCUPADO_SAINTE
                        If Not IsNothing(Disp2) Then Disp2.estado = EstadoRamal.OCUPADO_SAINTE
                    ElseIf disp.networkInterfaceDestino <> "" Then
                        disp.estado = EstadoRamal.OCUPADO_ENTRANTE
                        If Not IsNothing(Disp2) Then Disp2.estado = EstadoRamal.OCUPADO_ENTRANTE
                    Else
                        disp.estado = EstadoRamal.OCUPADO
                        If Not IsNothing(Disp2) Then Disp2.estado = EstadoRamal.OCUPADO
                        disp.AssinanteExterno = ""
                    End If

                End If
            End If

            ' Clearing the held call also ends the hold record, so the device is not left pointing
            ' at a dropped call.
            If connectionCleared.droppedConnection.Call = disp.retencaoCallId Then
                disp.retencaoDevice = ""
                disp.retencaoCallId = ""
            End If

            ' After a failed clearing the connection is cleared again. A returnError with
            ' operational error invalidCallingDevice sets the device to NORMAL and reports it, but
            ' only if LocalizaProcesso finds a process for the extension.
            If connectionCleared.EventSpecificInfo = "fail" Then
                Retorno = EnviaDadosCentralRose(ClearConnection(disp.ramal, connectionCleared.droppedConnection.Call))

                If Not IsNothing(Retorno) AndAlso Retorno.CHOICE = ROSE.ENUM_CHOICE.returnError Then
                    erroRose = CType(Retorno.VALOR, ROSE.returnError)

                    If erroRose.CHOICE = ROSE.returnError.enum_choice.operationalErrors Then
                        If erroRose.errorcode = ROSE.Operations.invalidCallingDevice Then

                            Processo = LocalizaProcesso(disp.ramal)
                            If Not IsNothing(Processo) Then
                                disp.estado = EstadoRamal.NORMAL
                                Call EnviaEstadoRamal(disp)
                            End If

                        End If
                    End If
                End If

            End If

            ' A routing device still reported as queued gets a new ClearConnection; the reply is
            ' kept in the Resultado field.
            If connectionCleared.EventSpecificInfo = "queued" And disp.categoria = ReqDeviceCategoryAsnEnum.ROUTEINGDEVICE Then
                Resultado = EnviaDadosCentral(ClearConnection(disp.ramal, ""))
            End If

        End If

        ' Queue extensions are reset on every clearing, including causes other than
        ' normalClearing.
        If disp.categoria = ReqDeviceCategoryAsnEnum.RAMAL_FILA Then
            disp.callId = ""
            disp.origem = ""
            disp.destino = ""
            disp.networkInterfaceOrigem = ""
            disp.networkInterfaceDestino = ""
            disp.AssinanteExterno = ""
            disp.estado = EstadoRamal.CONNECTION_CLEARED
            disp.networkInterfaceDestino = ""
            disp.networkInterfaceOrigem = ""
        End If

    End Sub

    ''' <summary>
    ''' Only the device that diverted the call is reset; for any other device in the event nothing
    ''' changes.
    ''' </summary>
    Private Sub EventoDiverted(ByVal diverted As diverted, ByVal disp As clsDispositivo)

        If diverted.divertingDevice.VALOR = disp.ramal Then
            disp.callId = ""
            disp.origem = ""
            disp.destino = ""
            disp.networkInterfaceOrigem = ""
            disp.networkInterfaceDestino = ""
            disp.AssinanteExterno = ""
            disp.estado = EstadoRamal.CONNECTION_CLEARED
        End If

    End Sub


End Class
