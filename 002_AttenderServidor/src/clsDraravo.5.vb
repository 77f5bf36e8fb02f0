' Processes call-control events from the switch and keeps the in-memory device objects
' (clsDispositivo) and call records in step with them. Each Evento* handler receives the parsed
' event and the device it was reported for. It writes that device's cause, call id, origin,
' destination, trunk and state fields, finds related devices through LocalizaDisp and copies route
' and agent data onto them. Depending on the case, it creates or updates call and attendance
' records through clsData, or sends a ClearConnection or AnswerCall request through
' EnviaDadosCentral when Parametros.AtendeTronco is on. The nested Eventos class has one field for
' each event kind and a CHOICE value that says which kind an instance carries.
Imports System.Xml.Serialization
Imports System.ServiceProcess
Imports System.Net.Sockets


Partial Public Class clsDraravo

    ''' <summary>
    ''' Runs in three stages: it sets route fields from the kind of originating device, then makes
    ''' changes by disp's own category, and finally, for a new call placed by a logged agent, opens
    ''' an active-call record on the related device.
    ''' </summary>
    Private Sub EventoOriginated(ByVal originated As originated, ByVal disp As clsDispositivo)
        Dim disp1 As clsDispositivo
        Dim disp2 As clsDispositivo
        Dim disp3 As clsDispositivo
        disp.causa = originated.Cause
        ' If the originating device is not found, or is neither a trunk nor this same station, the
        ' route fields keep whatever an earlier event left in them.
        disp1 = LocalizaDisp(CStr(originated.OriginatingDevice.VALOR))
        If Not IsNothing(disp1) Then
            ' The call came in through a trunk: the trunk id goes into networkInterfaceOrigem, and
            ' the called number becomes the external subscriber.
            If disp1.categoria = ReqDeviceCategoryAsnEnum.NETWORKINTERFACE Then
                disp.origem = originated.originatedConnection.StaticID.VALOR
                disp.callId = originated.originatedConnection.Call
                disp.destino = originated.calledDevice.VALOR
                disp.networkInterfaceOrigem = originated.OriginatingDevice.VALOR
                disp.networkInterfaceDestino = ""
                disp.AssinanteExterno = originated.calledDevice.VALOR
            ElseIf (disp1.categoria = ReqDeviceCategoryAsnEnum.STATION) And (disp.ramal = disp1.ramal) Then

                disp.origem = originated.originatedConnection.StaticID.VALOR
                disp.callId = originated.originatedConnection.Call
                disp.destino = originated.calledDevice.VALOR
                disp.networkInterfaceOrigem = ""
                disp.networkInterfaceDestino = ""
                disp.AssinanteExterno = ""


            End If
        End If

        ' Only RAMAL_FILA sets ORIGINED without a condition; a STATION reaches that state only
        ' when the event's specific info is the literal "connected".
        Select Case disp.categoria
            Case ReqDeviceCategoryAsnEnum.RAMAL_FILA
                disp.destino = originated.calledDevice.VALOR
                disp.estado = EstadoRamal.ORIGINED
                ' When trunk answering is on, a queue extension's new connection is dropped at
                ' once unless the device is a Grupo; the switch's reply is kept in Resultado.
                If (Parametros.AtendeTronco = True) And (disp.deviceType <> DeviceTypeCallazo.Grupo) Then
                    Resultado = EnviaDadosCentral(ClearConnection(disp.ramal, originated.originatedConnection.Call))
                End If
            Case ReqDeviceCategoryAsnEnum.STATION
                If originated.EventSpecificInfo = "connected" Then
                    disp.estado = EstadoRamal.ORIGINED
                End If
            Case ReqDeviceCategoryAsnEnum.ROUTEINGDEVICE
                If originated.EventSpecificInfo = "connected" Then
                    disp.origem = originated.callingDevice.VALOR
                    disp.destino = originated.calledDevice.VALOR
                    ' The same originating device is looked up again. AssinanteExterno is cleared
                    ' first, so it stays empty unless that device turns out to be a trunk.
                    disp2 = LocalizaDisp(CStr(originated.OriginatingDevice.VALOR))
                    disp.AssinanteExterno = ""
                    If Not IsNothing(disp2) Then
                        If disp2.categoria = ReqDeviceCategoryAsnEnum.NETWORKINTERFACE Then
                            disp.networkInterfaceDestino = ""
                            disp.networkInterfaceOrigem = disp2.ramal
                            disp.AssinanteExterno = originated.calledDevice.VALOR
                        Else
                            disp.networkInterfaceDestino = ""
                            disp.networkInterfaceOrigem = ""
                        End If
                    End If
                End If
        End Select

        ' An active call is only recorded for a "newCall" placed by a station with positive agent
        ' and group codes whose process type is ProcessoAgente.
        If originated.Cause = "newCall" Then
            If (disp.categoria = ReqDeviceCategoryAsnEnum.STATION) And (disp.CodAgente > 0) And (disp.CodGrupo > 0) And (disp.TipoProcesso = ictiTipoProcesso.ProcessoAgente) Then
                ' Nothing is recorded when LocalizaRetencao returns an entry for this extension.
                disp3 = LocalizaRetencao(disp.ramal)
                If IsNothing(disp3) Then
                    disp2 = LocalizaDisp(CStr(originated.OriginatingDevice.VALOR))
                    If Not IsNothing(disp2) Then
                        ' The record goes on the originating device, not on disp. A routing device
                        ' records the called number and disp.origem with flag 1. A station records
                        ' the external subscriber and its own stored origin with flag 0.
                        Select Case disp2.categoria
                            Case ReqDeviceCategoryAsnEnum.ROUTEINGDEVICE
                                disp2.CodAgenteChamadaAtiva = disp.CodAgente
                                disp2.CodGrupoChamadaAtiva = disp.CodGrupo
                                disp2.destino = originated.calledDevice.VALOR
                                disp2.origem = originated.callingDevice.VALOR
                                disp2.NumChamadaAtiva = objData.IncluiRegistroChamadaAtiva(disp2.destino, disp2.CodAgenteChamadaAtiva, disp2.CodGrupoChamadaAtiva, disp.origem, 1)
                            Case ReqDeviceCategoryAsnEnum.STATION
                                ' For a station originator, the device is looked up again by the
                                ' calling number, and the returned record number is kept in
                                ' NumChamadaAtiva.
                                disp2 = LocalizaDisp(CStr(originated.callingDevice.VALOR))
                                If Not IsNothing(disp2) Then
                                    disp2.CodAgenteChamadaAtiva = disp.CodAgente
                                    disp2.CodGrupoChamadaAtiva = disp.CodGrupo
                                    disp2.AssinanteExterno = originated.calledDevice.VALOR
                                    disp2.NumChamadaAtiva = objData.IncluiRegistroChamadaAtiva(disp2.AssinanteExterno, disp2.CodAgenteChamadaAtiva, disp2.CodGrupoChamadaAtiva, disp2.origem, 0)
                                End If

                        End Select
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles an outbound call reaching the external network: the device is marked NETWORKREACHED
    ''' and the trunk used is tied to the call.
    ''' </summary>
    Private Sub EventoNetworkReached(ByVal networkReached As networkReached, ByVal disp As clsDispositivo)
        Dim disp1 As clsDispositivo
        disp.causa = networkReached.Cause
        disp.estado = EstadoRamal.NETWORKREACHED
        disp.callId = networkReached.outboundConnection.Call
        If disp.categoria = ReqDeviceCategoryAsnEnum.STATION Then
            disp.origem = disp.ramal
            ' For a station, the trunk's device object gets the extension as its origin. If an
            ' agent and group are logged, it also gets the external subscriber and agent/group
            ' codes, so that later events on the trunk can be attributed to that agent.
            disp1 = LocalizaDisp(networkReached.TrunkUsed.DeviceIdentifier.VALOR)
            If Not IsNothing(disp1) Then
                disp1.origem = disp.ramal
                If (disp1.categoria = ReqDeviceCategoryAsnEnum.NETWORKINTERFACE) And (disp.CodAgente > 0) And (disp.CodGrupo > 0) Then
                    disp1.networkInterfaceOrigem = disp1.ramal
                    ' Mid from position 2 drops the first character of the called number, e.g.
                    ' "91133334444" becomes "1133334444".
                    disp1.AssinanteExterno = Mid(networkReached.calledDevice.VALOR, 2)
                    disp1.CodAgenteChamadaAtiva = disp.CodAgente
                    disp1.CodGrupoChamadaAtiva = disp.CodGrupo
                End If
            End If
        End If
        ' These assignments run for every category, so after this event the device always names
        ' the used trunk as its origin interface.
        disp.networkInterfaceOrigem = networkReached.TrunkUsed.DeviceIdentifier.VALOR
        disp.networkInterfaceDestino = ""
        disp.AssinanteExterno = Mid(networkReached.calledDevice.VALOR, 2)
    End Sub

    ''' <summary>
    ''' Handles a held call being resumed. Only trunks and stations update linked processes and the
    ''' partner device; other categories just record the cause and call id.
    ''' </summary>
    Private Sub EventoRetrieved(ByVal retrieved As retrieved, ByVal disp As clsDispositivo)
        Dim disp2 As clsDispositivo
        Dim ClearProc As clsProcesso
        Dim ClearProc1 As clsProcesso
        If (disp.categoria = ReqDeviceCategoryAsnEnum.NETWORKINTERFACE) Or (disp.categoria = ReqDeviceCategoryAsnEnum.STATION) Then
            disp.causa = retrieved.Cause
            disp.callId = retrieved.retrievedConnection.Call
            ' The retention fields are cleared because the call is no longer held.
            disp.retencaoCallId = ""
            disp.retencaoDevice = ""
            ' Both checks can run. The active-call process is found by origin and the
            ' receptive-call process by destination, and each one gets the device's current
            ' attendance code.
            If (disp.NumChamadaAtiva > 0) Or (disp.NumChamadaReceptiva > 0) Then
                If disp.NumChamadaAtiva > 0 Then
                    ClearProc = LocalizaProcesso(disp.origem)
                    If Not IsNothing(ClearProc) Then
                        ClearProc.CodAtendimento = disp.CodAtendimento
                    End If

                End If
                If disp.NumChamadaReceptiva > 0 Then
                    ClearProc1 = LocalizaProcesso(disp.destino)
                    If Not IsNothing(ClearProc1) Then
                        ClearProc1.CodAtendimento = disp.CodAtendimento
                    End If

                End If
            End If
            ' The device named by the connection's static id takes the same route, and both
            ' devices get the same busy state.
            disp2 = LocalizaDisp(CStr(retrieved.retrievedConnection.StaticID.VALOR))
            If Not IsNothing(disp2) Then
                disp.causa = retrieved.Cause
                disp2.origem = disp.origem
                disp2.destino = disp.destino
                disp2.networkInterfaceOrigem = disp.networkInterfaceOrigem
                disp2.networkInterfaceDestino = disp.networkInterfaceDestino

                ' The direction is chosen from the trunk fields. A destination trunk means
                ' incoming, and the external party is disp.origem. Otherwise an origin trunk means
                ' outgoing, and the external party is disp.destino. With both fields empty the
                ' call is internal.
                If disp2.networkInterfaceDestino <> "" Then
                    disp.estado = EstadoRamal.OCUPADO_ENTRANTE
                    disp2.estado = EstadoRamal.OCUPADO_ENTRANTE
                    disp2.AssinanteExterno = disp.origem
                ElseIf disp.networkInterfaceOrigem <> "" Then
                    disp.estado = EstadoRamal.OCUPADO_SAINTE
                    disp2.estado = EstadoRamal.OCUPADO_SAINTE
                    disp2.AssinanteExterno = disp.destino
                Else
                    disp.estado = EstadoRamal.OCUPADO
                    disp2.estado = EstadoRamal.OCUPADO
                    disp2.AssinanteExterno = ""
                End If

            End If

        Else
            disp.causa = retrieved.Cause
            disp.callId = retrieved.retrievedConnection.Call
        End If
    End Sub

    ''' <summary>
    ''' Handles a call entering a queue. Causes "park" and "busy" skip all the bookkeeping; only the
    ''' routing-device clear and the busy check below apply to them.
    ''' </summary>
    Private Sub EventoQueued(ByVal queued As queued, ByVal disp As clsDispositivo)
        Dim sParametros As clsParametro
        Dim disp1 As clsDispositivo
        Dim objData1 As clsData
        Dim CodServico As Integer
        Dim NumServico As String
        Dim DescrServico As String
        Dim objData2 As clsData
        Dim disp3 As clsDispositivo

        If queued.Cause <> "park" And queued.Cause <> "busy" Then
            sParametros = New clsParametro
            disp.SaidaFila = False
            disp.HoraEntrada = Now

            disp.causa = queued.Cause
            disp.callId = queued.queuedConnection.Call
            disp.estado = EstadoRamal.QUEUED
            disp.origem = queued.callingDevice.VALOR
            disp.destino = queued.queue.VALOR
            ' Service data is only copied when the queue is a known routing device and no
            ' retention entry exists for the caller.
            If (disp.categoria = ReqDeviceCategoryAsnEnum.NETWORKINTERFACE) Or (disp.categoria = ReqDeviceCategoryAsnEnum.STATION) Then
                disp1 = LocalizaDisp(Trim(disp.destino))
                If Not IsNothing(disp1) And IsNothing(LocalizaRetencao(disp.origem)) Then
                    If disp1.categoria = ReqDeviceCategoryAsnEnum.ROUTEINGDEVICE Then
                        disp.CodServico = disp1.CodServico
                        disp.NumServico = disp1.NumServico
                        disp.DescrServico = disp1.DescrServico


                        ' For a portfolio queue and a caller number longer than 8 characters, a
                        ' portfolio service lookup is tried. Its code, number and description
                        ' replace the queue's only when the returned code is above 0.
                        If (disp1.Carteira = True) And (disp.origem.Length > 8) Then
                            objData1 = New clsData
                            NumServico = ""
                            DescrServico = ""
                            CodServico = objData1.ConsultaServicoCarteira(disp.origem.Trim(), NumServico, DescrServico)
                            If CodServico > 0 Then
                                disp.CodServico = CodServico
                                disp.NumServico = NumServico
                                disp.DescrServico = DescrServico
                            End If
                        End If

                        disp.RamalAtendedor = disp1.RamalAtendedor
                        disp.Tma = disp1.Tma
                        disp.Tmf = disp1.Tmf
                        ' A receptive-call record is created only while NumChamadaReceptiva is 0,
                        ' so a repeated queued event for the same call does not create a second
                        ' record; group and agent are reset because nobody has answered yet.
                        If disp.NumChamadaReceptiva = 0 Then
                            disp.CodGrupo = 0
                            disp.CodAgente = 0
                            disp.SaidaFila = False
                            objData2 = New clsData
                            disp.NumChamadaReceptiva = objData2.IncluiRegistroChamada(disp.ramal, disp.origem, disp.NumServico, "N", disp.CodServico)
                            disp.ServicoVIP = objData2.ConsultaTelefoneVIP(disp.origem, disp.CodServico)
                            disp.HoraEntrada = Now

                        End If
                    End If

                End If
            End If
            ' This is a fallback for trunks that still have no record, for example when the queue
            ' lookup above found nothing. It is skipped when the cause is "noAvailableAgents".
            If (disp.categoria = ReqDeviceCategoryAsnEnum.NETWORKINTERFACE) And (disp.NumChamadaReceptiva = 0) And (queued.Cause <> "noAvailableAgents") Then
                objData2 = New clsData
                disp.NumChamadaReceptiva = objData2.IncluiRegistroChamada(disp.ramal, disp.origem, disp.NumServico, "N", disp.CodServico)
                disp.ServicoVIP = objData2.ConsultaTelefoneVIP(disp.origem, disp.CodServico)
                disp.HoraEntrada = Now
                disp.SaidaFila = False
            End If

        End If

        ' A routing device that reports itself as the caller is cleared when trunk answering is on
        ' and it is not a Grupo.
        If (disp.categoria = ReqDeviceCategoryAsnEnum.ROUTEINGDEVICE) And (disp.ramal = queued.callingDevice.VALOR) Then

            If (Parametros.AtendeTronco = True) And (disp.deviceType <> DeviceTypeCallazo.Grupo) Then

                EnviaDadosCentral(ClearConnection(queued.callingDevice.VALOR, queued.queuedConnection.Call))
            End If
        End If

        ' A busy queueing attempt against a device whose state is FALHA clears that device's
        ' connection with an empty call id. The Grupo test is made on disp, not on the called
        ' device.
        If queued.Cause = "busy" Then
            disp3 = LocalizaDisp(queued.calledDevice.VALOR)
            If Not IsNothing(disp3) Then
                If disp3.estado = EstadoRamal.FALHA Then
                    If (Parametros.AtendeTronco = True) And (disp.deviceType <> DeviceTypeCallazo.Grupo) Then
                        EnviaDadosCentral(ClearConnection(queued.calledDevice.VALOR, ""))
                    End If
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Works in two passes. The first sets state and route fields according to EventSpecificInfo
    ''' ("null", "alerting", "connected", "queued"). The second closes, chains or creates attendance
    ''' and call records for "alerting" and "connected".
    ''' </summary>
    Private Sub EventoTransferred(ByVal transferred As transferred, ByVal disp As clsDispositivo)
        Dim disp1 As clsDispositivo
        Dim disp2 As clsDispositivo
        Dim ClearProc As clsProcesso
        Dim objData1 As clsData
        Dim ura As clsURA
        Dim dispgrupo As clsDispositivo

        disp.retencaoCallId = ""
        disp.retencaoDevice = ""
        ' "null" means the call has left this device, so every route and retention field is reset
        ' and the state becomes CONNECTION_CLEARED.
        If (transferred.EventSpecificInfo = "null") Then
            disp.callId = ""
            disp.origem = ""
            disp.destino = ""
            disp.networkInterfaceOrigem = ""
            disp.networkInterfaceDestino = ""
            disp.AssinanteExterno = ""
            disp.retencaoCallId = ""
            disp.retencaoDevice = ""
            disp.estado = EstadoRamal.CONNECTION_CLEARED
        ElseIf (transferred.EventSpecificInfo = "alerting") Then

            disp.destino = transferred.transferredToDevice.VALOR
            If (disp.categoria = ReqDeviceCategoryAsnEnum.RAMAL_FILA) Then
                disp.estado = EstadoRamal.QUEUED
            Else
                ' A non-empty destination trunk marks the ringing as external.
                If disp.networkInterfaceDestino <> "" Then
                    disp.estado = EstadoRamal.RING_EXTERNO
                Else
                    disp.estado = EstadoRamal.RING
                End If
            End If

        ElseIf (transferred.EventSpecificInfo = "connected") Then

            disp.destino = transferred.transferredToDevice.VALOR
            If transferred.transferredConnections.Count > 0 Then
                disp.callId = transferred.transferredConnections(0).Call
            End If
            ' The call went to another device. If that device is a queue extension or a Grupo
            ' routing device, disp is marked QUEUED. The target gets disp's id as its destination
            ' trunk when disp is a trunk, and an empty value otherwise.
            If disp.ramal <> transferred.transferredToDevice.VALOR Then
                disp1 = LocalizaDisp(transferred.transferredToDevice.VALOR)
                If Not IsNothing(disp1) Then
                    If (disp1.categoria = ReqDeviceCategoryAsnEnum.RAMAL_FILA) Or ((disp1.deviceType = DeviceTypeCallazo.Grupo) And (disp1.categoria = ReqDeviceCategoryAsnEnum.ROUTEINGDEVICE)) Then
                        disp.estado = EstadoRamal.QUEUED
                    End If
                    If (disp.categoria = ReqDeviceCategoryAsnEnum.NETWORKINTERFACE) Then
                        disp1.networkInterfaceDestino = disp.ramal
                    Else
                        disp1.networkInterfaceDestino = ""
                    End If
                End If
            Else
                ' The call was transferred to this same device, so it is now busy; it is incoming
                ' if a destination trunk is set.
                If disp.networkInterfaceDestino <> "" Then
                    disp.estado = EstadoRamal.OCUPADO_ENTRANTE
                Else
                    disp.estado = EstadoRamal.OCUPADO
                End If
            End If

        ElseIf (transferred.EventSpecificInfo = "queued") Then
            If disp.categoria = ReqDeviceCategoryAsnEnum.RAMAL_FILA Then
                disp.estado = EstadoRamal.QUEUED
            ElseIf (disp.categoria = ReqDeviceCategoryAsnEnum.NETWORKINTERFACE) Then
                disp.estado = EstadoRamal.QUEUED
            End If
        End If

        If transferred.EventSpecificInfo = "alerting" Then
            ' When the transfer is still ringing, the current attendance is closed with status "P"
            ' and the code is zeroed, so a later connected event starts with no attendance code to
            ' chain from.
            If disp.CodAtendimento > 0 Then
                objData.AtualizaStatusAtendimento(disp.CodAtendimento, "P")
                disp.CodAtendimento = 0
            End If
        ElseIf transferred.EventSpecificInfo = "connected" Then
            disp2 = LocalizaDisp(transferred.transferredToDevice.VALOR)
            If Not IsNothing(disp2) Then
                If disp2.categoria = ReqDeviceCategoryAsnEnum.STATION Then

                    disp2.callId = disp.callId
                    ' Each open call gets a new attendance for the target agent, chained to the
                    ' previous code, and the previous record is then updated with an empty value.
                    ' If both counts are above 0, two records are created, and the receptive one
                    ' chains to the active one just created.
                    If disp.NumChamadaAtiva > 0 Then
                        disp.CodAtendimentoAnterior = disp.CodAtendimento
                        disp.TransferenciaAtendimento = True
                        disp.CodAtendimento = objData.IncluiRegistroAtendimento(disp.NumChamadaAtiva, disp2.CodGrupo, disp2.CodAgente, transferred.transferredToDevice.VALOR, disp.CodAtendimentoAnterior, "N")
                        objData.AtualizaRegistroAtendimento(disp.CodAtendimentoAnterior, "")
                    End If
                    If disp.NumChamadaReceptiva > 0 Then
                        disp.CodAtendimentoAnterior = disp.CodAtendimento
                        disp.TransferenciaAtendimento = True
                        disp.CodAtendimento = objData.IncluiRegistroAtendimento(disp.NumChamadaReceptiva, disp2.CodGrupo, disp2.CodAgente, transferred.transferredToDevice.VALOR, disp.CodAtendimentoAnterior, "S")
                        objData.AtualizaRegistroAtendimento(disp.CodAtendimentoAnterior, "")
                        If disp.categoria = ReqDeviceCategoryAsnEnum.NETWORKINTERFACE Then
                            disp2.AssinanteExterno = disp.AssinanteExterno
                        End If

                    End If
                    ' The target station and its process take the final attendance code and the
                    ' service data, so that later events on that extension refer to the right
                    ' records.
                    disp2.CodAtendimento = disp.CodAtendimento
                    ClearProc = LocalizaProcesso(transferred.transferredToDevice.VALOR)
                    If Not IsNothing(ClearProc) Then
                        ClearProc.CodAtendimento = disp.CodAtendimento
                        ClearProc.CodServico = disp.CodServico
                        ClearProc.NumServico = disp.NumServico
                        ClearProc.DescrServico = Trim(disp.DescrServico)
                    End If


                ElseIf (disp2.categoria = ReqDeviceCategoryAsnEnum.ROUTEINGDEVICE) And (disp.ramal <> disp2.ramal) Then
                    ' FinalizaChamada runs while disp still holds its old record numbers. The
                    ' receptive count is zeroed afterwards, and a new call record is opened under
                    ' the routing device's service.
                    FinalizaChamada(disp)
                    disp2.callId = disp.callId
                    disp.NumChamadaReceptiva = 0
                    disp.CodServico = disp2.CodServico
                    disp.DescrServico = disp2.DescrServico
                    disp.NumServico = disp2.NumServico
                    disp.CodGrupo = 0
                    disp.CodAgente = 0
                    disp.SaidaFila = False
                    objData1 = New clsData
                    disp.NumChamadaReceptiva = objData1.IncluiRegistroChamada(disp.ramal, disp.origem, disp.NumServico, "N", disp.CodServico)
                    disp.ServicoVIP = objData1.ConsultaTelefoneVIP(disp.origem, disp.CodServico)
                    disp.HoraEntrada = Now
                    If (Parametros.AtendeTronco = True) And (disp2.deviceType <> DeviceTypeCallazo.Grupo) Then
                        ' The routing device is told to answer the call only when trunk answering
                        ' is on and the device is not a Grupo.
                        Resultado = EnviaDadosCentral(AnswerCall(disp2.ramal, disp.callId))

                    End If
                    ' A Grupo target puts the call back in a queue and takes the call id from the
                    ' first transferred connection, if there is one.
                    If (disp2.deviceType = DeviceTypeCallazo.Grupo) Then
                        disp.SaidaFila = False
                        disp.HoraEntrada = Now
                        disp.causa = transferred.Cause
                        disp.destino = transferred.transferredToDevice.VALOR
                        If transferred.transferredConnections.Count > 0 Then
                            disp.callId = transferred.transferredConnections(0).Call
                        End If
                        disp.estado = EstadoRamal.QUEUED
                        If disp.categoria = ReqDeviceCategoryAsnEnum.NETWORKINTERFACE Then

                            dispgrupo = LocalizaDisp(Trim(disp.destino))
                            If Not IsNothing(dispgrupo) Then
                                If dispgrupo.categoria = ReqDeviceCategoryAsnEnum.ROUTEINGDEVICE And dispgrupo.deviceType <> DeviceTypeCallazo.Grupo Then
                                    disp.CodServico = dispgrupo.CodServico
                                    disp.NumServico = dispgrupo.NumServico
                                    disp.DescrServico = dispgrupo.DescrServico
                                    disp.RamalAtendedor = dispgrupo.RamalAtendedor
                                    disp.Tma = dispgrupo.Tma
                                    disp.Tmf = dispgrupo.Tmf

                                    ' NumChamadaReceptiva was set just above, so this block only
                                    ' runs if IncluiRegistroChamada returned 0.
                                    If disp.NumChamadaReceptiva = 0 Then

                                        disp.CodGrupo = 0
                                        disp.CodAgente = 0
                                        disp.SaidaFila = False


                                        disp.NumChamadaReceptiva = objData1.IncluiRegistroChamada(disp.ramal, disp.origem, disp.NumServico, "N", disp.CodServico)
                                        disp.ServicoVIP = objData1.ConsultaTelefoneVIP(disp.origem, disp.CodServico)
                                        disp.HoraEntrada = Now

                                    End If
                                End If
                            End If
                        End If
                        ' Interactive-menu data kept under the old call id is saved against the
                        ' receptive record. The entry is then removed by its own CallId, and also
                        ' by the old call id if that key is still present.
                        ura = LocalizaURA(transferred.primaryOldCall.Call)
                        If Not IsNothing(ura) Then
                            objData1.IncluiRegistroURA(disp.NumChamadaReceptiva, ura.XML)
                            colUraMensagem.Remove(ura.CallId)
                            If colUraMensagem.Contains(transferred.primaryOldCall.Call) Then
                                colUraMensagem.Remove(transferred.primaryOldCall.Call)
                            End If
                        End If
                    End If
                End If

            End If
        End If
    End Sub
    Partial Public Class Eventos
        ''' <summary>
        ''' Maps numeric cause codes to cause names. It is Shared, so every Eventos instance sees
        ''' the same table.
        ''' </summary>
        Public Shared EVENT_CAUSE As New Dictionary(Of Integer, String)

        Private lBer As Byte()
        Private lValue As Object
        Private lcrossRefIdentifier As String
        ''' <summary>
        ''' Says which of the per-kind fields below holds this instance's event payload.
        ''' </summary>
        Private lChoice As Eventos.ENUM_CALLCONTROLEVENTS
        Private lconnectionCleared As connectionCleared
        Private lconferenced As Conferenced
        Private ldelivered As delivered
        Private ldiverted As diverted
        Private lestablished As established
        Private lfailed As failed
        Private lheld As held
        Private lnetworkReached As networkReached
        Private loriginated As originated
        Private lretrieved As retrieved
        Private lqueued As queued
        Private lInicatedService As IniciatedService
        Private ltransferred As transferred
        Private lagentbusy As agentBusy
        Private lagentready As AgentReady
        Private lserviceCompletionFailure As serviceCompletionFailure
        Private lKmeOgmStatus As KmeOgmStatus

        Private ImpactEvent As ImpactEvent
        Private lbackInService As backInService
        Private loutOfServiceEvent As outOfServiceEvent
        ''' <summary>
        ''' Gets or sets the kind without checking it against the payload fields, which are not
        ''' touched.
        ''' </summary>
        Public Property CHOICE() As Eventos.ENUM_CALLCONTROLEVENTS
            Get
                Return Me.lChoice
            End Get
            Set(ByVal Value As Eventos.ENUM_CALLCONTROLEVENTS)
                Me.lChoice = Value
            End Set
        End Property
    End Class
End Class
