' Handles call events for one monitored device at a time, updating its clsDispositivo object: the
' estado, the caller and called parties, the network-interface direction fields and the call and
' attendance record numbers. Other devices are read and sometimes updated through LocalizaDisp,
' LocalizaRetencao and LocalizaProcesso. Database writes go through objData or new clsData
' instances. Commands go to the switch through EnviaDadosCentral, and each reply is kept in
' Resultado. Handlers share state through the device fields: EventoServiceInitiated clears the
' direction fields, EventoDelivered sets them, and EventoEstablished later reads them to pick
' states and to create or chain records.
Partial Public Class clsDraravo

    Private Sub EventoDelivered(ByVal delivered As delivered, ByVal disp As clsDispositivo)
        Dim objdisp As clsDispositivo
        Dim objExterno As clsDispositivo
        Dim retencao As clsDispositivo
        Dim esperando As clsDispositivo
        Dim dsp As clsDispositivo
        Dim objDataAtiva As clsData
        Dim CodAtendimento As clsData

        disp.causa = delivered.Cause
        disp.callId = delivered.connection.Call
        disp.origem = delivered.callingDevice.VALOR
        disp.destino = delivered.alertingDevice.VALOR
        If delivered.EventSpecificInfo = "alerting" Then
            If disp.categoria = ReqDeviceCategoryAsnEnum.ROUTEINGDEVICE Then
                ' Automatic answering needs Parametros.AtendeTronco on and a device type other
                ' than Grupo. VB's And evaluates both operands.
                If Parametros.AtendeTronco And disp.deviceType <> DeviceTypeCallazo.Grupo Then
                    ' Nothing here means the calling party is not a device that LocalizaDisp
                    ' returns.
                    objdisp = LocalizaDisp(delivered.callingDevice.VALOR)
                    If IsNothing(objdisp) Then
                        ' When CallBackDialing is True for the caller, the call is not answered
                        ' here. A call record flagged "B" is inserted instead and then updated
                        ' with only the last flag True. Its number goes into NumChamadaReceptiva,
                        ' which later steps test for > 0.
                        If CallBackDialing(disp.origem) = True Then
                            disp.NumChamadaReceptiva = objData.IncluiRegistroChamada(disp.ramal, disp.origem, disp.NumServico, "B", disp.CodServico)
                            objData.AtualizaRegistroChamada(disp.NumChamadaReceptiva, False, False, False, False, False, False, True)
                        Else
                            Resultado = EnviaDadosCentral(AnswerCall(delivered.connection.StaticID.VALOR, delivered.connection.Call))
                        End If
                    ElseIf objdisp.CodAgente = 0 And objdisp.CodGrupo = 0 And IsNothing(LocalizaRetencao(objdisp.ramal)) Then
                        Resultado = EnviaDadosCentral(AnswerCall(delivered.connection.StaticID.VALOR, delivered.connection.Call))
                    End If
                End If
            Else
                If disp.categoria = ReqDeviceCategoryAsnEnum.STATION Then
                    If disp.networkInterfaceDestino <> "" Then
                        disp.estado = EstadoRamal.RING_EXTERNO
                    Else
                        disp.estado = EstadoRamal.RING
                    End If
                Else
                    ' Categories other than STATION and RAMAL_FILA keep their current estado on
                    ' alerting.
                    If disp.categoria = ReqDeviceCategoryAsnEnum.RAMAL_FILA Then
                        disp.estado = EstadoRamal.RING
                    End If
                End If
            End If
        Else
            If delivered.EventSpecificInfo = "connected" Then
                ' objdisp is the alerting device. When it is a routing device, its service data
                ' and timing values are copied onto disp, so disp keeps them after that device
                ' moves on.
                objdisp = LocalizaDisp(delivered.alertingDevice.VALOR)
                If Not IsNothing(objdisp) Then
                    If objdisp.categoria = ReqDeviceCategoryAsnEnum.ROUTEINGDEVICE Then
                        disp.DescrServico = objdisp.DescrServico.Trim
                        disp.NumServico = objdisp.NumServico
                        disp.CodServico = objdisp.CodServico
                        disp.Tma = objdisp.Tma
                        disp.Tmf = objdisp.Tmf
                        disp.RamalAtendedor = objdisp.RamalAtendedor
                    Else
                        If objdisp.categoria = ReqDeviceCategoryAsnEnum.STATION Then
                            ' Group and agent are copied from a station only when both are
                            ' positive and disp already holds a receptive call record.
                            If objdisp.CodGrupo > 0 And objdisp.CodAgente > 0 And disp.NumChamadaReceptiva > 0 Then
                                disp.CodGrupo = objdisp.CodGrupo
                                disp.CodAgente = objdisp.CodAgente
                            End If
                        End If
                    End If
                End If
                ' Direction is decided by whether the connection's StaticID is disp's own ramal.
                ' If it is, disp is calling out: the alerting device becomes the external party
                ' and disp becomes the origin interface. Otherwise the call is incoming: the
                ' caller is the external party, and the same fields are mirrored onto the alerting
                ' device, along with the record number as URANumChamada.
                If disp.categoria = ReqDeviceCategoryAsnEnum.NETWORKINTERFACE Then
                    If disp.ramal = delivered.connection.StaticID.VALOR Then
                        disp.AssinanteExterno = delivered.alertingDevice.VALOR
                        disp.networkInterfaceOrigem = disp.ramal
                        disp.networkInterfaceDestino = ""
                        disp.estado = EstadoRamal.CHAMANDO_EXTERNO
                    Else
                        disp.AssinanteExterno = delivered.callingDevice.VALOR
                        disp.networkInterfaceOrigem = ""
                        disp.networkInterfaceDestino = disp.ramal
                        disp.estado = EstadoRamal.RING_EXTERNO
                        If Not IsNothing(objdisp) Then
                            objdisp.networkInterfaceOrigem = ""
                            objdisp.networkInterfaceDestino = disp.ramal
                            objdisp.AssinanteExterno = delivered.callingDevice.VALOR
                            objdisp.URANumChamada = disp.NumChamadaReceptiva
                        End If
                    End If
                    ' This is the same alerting-device lookup as objdisp. When that device is a
                    ' queue device, QUEUED replaces the estado set just above.
                    objExterno = LocalizaDisp(delivered.alertingDevice.VALOR)
                    If Not IsNothing(objExterno) Then
                        If objExterno.categoria = ReqDeviceCategoryAsnEnum.RAMAL_FILA Then
                            disp.estado = EstadoRamal.QUEUED
                        End If
                    End If
                Else
                    If disp.categoria = ReqDeviceCategoryAsnEnum.STATION Then
                        disp.HoraRing = Now
                        retencao = LocalizaRetencao(disp.ramal)
                        If Not IsNothing(retencao) Then
                            dsp = LocalizaDisp(delivered.connection.StaticID.VALOR)
                            If Not IsNothing(dsp) Then
                                If dsp.categoria = ReqDeviceCategoryAsnEnum.NETWORKINTERFACE Then
                                    disp.AssinanteExterno = delivered.alertingDevice.VALOR
                                    disp.networkInterfaceOrigem = disp.ramal
                                    disp.networkInterfaceDestino = ""
                                    disp.estado = EstadoRamal.CHAMANDO_EXTERNO
                                End If
                            End If
                            If retencao.networkInterfaceOrigem <> "" Then
                                disp.estado = EstadoRamal.CHAMANDO_CONSULTA_EXTERNA
                            Else
                                disp.estado = EstadoRamal.CHAMANDO_CONSULTA
                            End If
                        Else
                            ' With no retention, direction comes only from disp's own
                            ' networkInterfaceOrigem.
                            If disp.networkInterfaceOrigem <> "" Then
                                disp.estado = EstadoRamal.CHAMANDO_EXTERNO
                            Else
                                disp.estado = EstadoRamal.CHAMANDO
                            End If
                        End If
                    Else
                        If disp.categoria = ReqDeviceCategoryAsnEnum.RAMAL_FILA Then
                            disp.estado = EstadoRamal.CHAMANDO
                        End If
                    End If
                End If

                ' Exit from the queue is recorded once per receptive record. The alerting device
                ' must be a station, and SaidaFila must still be False, as EventoEstablished
                ' leaves it when it creates the record. Setting SaidaFila to True stops later
                ' "connected" deliveries from updating the record again.
                If disp.NumChamadaReceptiva > 0 And Not disp.SaidaFila Then
                    esperando = LocalizaDisp(delivered.alertingDevice.VALOR)
                    If Not IsNothing(esperando) Then
                        If esperando.categoria = ReqDeviceCategoryAsnEnum.STATION Then
                            CodAtendimento = New clsData
                            disp.HoraAtendimento = Now
                            CodAtendimento.AtualizaRegistroChamada(disp.NumChamadaReceptiva, True, False, False, False, False, False, False)
                            disp.SaidaFila = True
                        End If
                    End If
                End If
                ' For an active call, the record's numbers are refreshed with the called and
                ' alerting devices on every "connected" delivery.
                If disp.NumChamadaAtiva > 0 Then
                    objDataAtiva = New clsData
                    objDataAtiva.AtualizaTelefoneChamdaAtiva(disp.NumChamadaAtiva, delivered.calledDevice.VALOR, delivered.alertingDevice.VALOR)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs a cause-specific section (transfer with connected, newCall with connected, or recall)
    ''' and then steps that run for any cause. Those later steps may overwrite the estado set
    ''' earlier, so the final state mostly comes from the retention and direction checks near the
    ''' end. callId, origem and destino are assigned only at the end, so earlier reads of them see
    ''' the previous event's values.
    ''' </summary>
    Private Sub EventoEstablished(ByVal established As established, ByVal disp As clsDispositivo)
        Dim retencao As clsDispositivo
        Dim objdisp As clsDispositivo
        Dim objAtu As clsDispositivo
        Dim objsvc As clsData
        Dim RetDisp As clsDispositivo
        Dim objAtendimento As clsData
        Dim objCTI As clsDispositivo
        Dim objProcesso As clsProcesso
        Dim objNovoAtendimento As clsData
        Dim objCallingDevice As clsDispositivo

        If established.Cause = "transfer" And established.EventSpecificInfo = "connected" Then
            If disp.categoria = ReqDeviceCategoryAsnEnum.ROUTEINGDEVICE Then
                If Parametros.AtendeTronco And disp.deviceType <> DeviceTypeCallazo.Grupo Then
                    ' A routing device with automatic answering gets DTMF "." followed by
                    ' SelecionaRamalFila, sent on disp.callId, which still holds the previous
                    ' event's call id.
                    Resultado = EnviaDadosCentral(SendDTMFTones(disp.ramal, disp.callId, "." & SelecionaRamalFila))
                End If
            Else
                ' When disp is the answering party of the transfer, the attendance of the device
                ' the call came from is marked "S". That device is found through
                ' networkInterfaceDestino when it is set, else through disp.origem from the
                ' previous event.
                If disp.ramal = established.answeringDevice.VALOR Then
                    If disp.networkInterfaceDestino <> "" Then
                        objdisp = LocalizaDisp(disp.networkInterfaceDestino)
                        If Not IsNothing(objdisp) Then
                            If objdisp.NumChamadaReceptiva > 0 And objdisp.CodAtendimento > 0 Then
                                objData.AtualizaStatusAtendimento(objdisp.CodAtendimento, "S")
                            End If
                        End If
                    Else
                        objAtu = LocalizaDisp(disp.origem)
                        If Not IsNothing(objAtu) Then
                            If objAtu.NumChamadaReceptiva > 0 And objAtu.CodAtendimento > 0 Then
                                objData.AtualizaStatusAtendimento(objAtu.CodAtendimento, "S")
                            End If
                        End If
                    End If
                End If
                ' These two checks are independent. A device with both an active and a receptive
                ' number and an attendance is first marked "N", then "S".
                If disp.NumChamadaAtiva > 0 And disp.CodAtendimento > 0 Then
                    objData.AtualizaStatusAtendimento(disp.CodAtendimento, "N")
                End If

                If disp.NumChamadaReceptiva > 0 And disp.CodAtendimento > 0 Then
                    objData.AtualizaStatusAtendimento(disp.CodAtendimento, "S")
                End If

            End If
        Else
            If established.Cause = "newCall" And established.EventSpecificInfo = "connected" Then
                If disp.categoria = ReqDeviceCategoryAsnEnum.NETWORKINTERFACE Then
                    ' An interface is marked busy-incoming only when EventoDelivered made it the
                    ' destination side.
                    If disp.networkInterfaceDestino = disp.ramal Then
                        disp.estado = EstadoRamal.OCUPADO_ENTRANTE
                        disp.AssinanteExterno = established.callingDevice.VALOR
                    End If
                    objdisp = LocalizaDisp(established.answeringDevice.VALOR)
                    If Not IsNothing(objdisp) Then
                        ' A new incoming call record (flag "N") is opened only when the answering
                        ' device is a routing device and disp has no receptive record yet.
                        ' Repeated events for the same call therefore do not insert duplicates.
                        ' SaidaFila is reset so the queue exit in EventoDelivered can be recorded
                        ' once for this record.
                        If objdisp.categoria = ReqDeviceCategoryAsnEnum.ROUTEINGDEVICE And disp.NumChamadaReceptiva = 0 Then
                            disp.origem = established.callingDevice.VALOR
                            disp.destino = established.calledDevice.VALOR
                            disp.AssinanteExterno = established.callingDevice.VALOR
                            disp.networkInterfaceDestino = disp.ramal
                            disp.CodServico = objdisp.CodServico
                            disp.DescrServico = objdisp.DescrServico
                            disp.NumServico = objdisp.NumServico
                            disp.CodGrupo = 0
                            disp.CodAgente = 0
                            disp.SaidaFila = False
                            objNovoAtendimento = New clsData
                            disp.NumChamadaReceptiva = objNovoAtendimento.IncluiRegistroChamada(disp.ramal, disp.origem, disp.NumServico, "N", disp.CodServico)
                            disp.ServicoVIP = objNovoAtendimento.ConsultaTelefoneVIP(disp.origem, disp.CodServico)
                            disp.HoraEntrada = Now
                        End If
                    End If
                Else
                    If disp.categoria = ReqDeviceCategoryAsnEnum.STATION Then
                        If disp.networkInterfaceOrigem.Trim <> "" Then
                            disp.estado = EstadoRamal.OCUPADO_SAINTE
                            disp.AssinanteExterno = established.answeringDevice.VALOR
                        Else
                            disp.estado = EstadoRamal.OCUPADO
                            disp.AssinanteExterno = ""
                        End If
                        RetDisp = LocalizaDisp(established.answeringDevice.VALOR)
                        If Not IsNothing(RetDisp) Then
                            ' Same record creation as for an interface, but a station with a group
                            ' or agent code is skipped. For example, a station with CodAgente 5
                            ' answered via a routing device opens no receptive record here.
                            If RetDisp.categoria = ReqDeviceCategoryAsnEnum.ROUTEINGDEVICE And disp.NumChamadaReceptiva = 0 And disp.CodGrupo = 0 And disp.CodAgente = 0 Then
                                disp.origem = established.callingDevice.VALOR
                                disp.destino = established.calledDevice.VALOR
                                disp.CodServico = RetDisp.CodServico
                                disp.DescrServico = RetDisp.DescrServico
                                disp.NumServico = RetDisp.NumServico
                                disp.CodGrupo = 0
                                disp.CodAgente = 0
                                disp.SaidaFila = False
                                objsvc = New clsData
                                disp.NumChamadaReceptiva = objsvc.IncluiRegistroChamada(disp.ramal, disp.origem, disp.NumServico, "N", disp.CodServico)
                                disp.ServicoVIP = objsvc.ConsultaTelefoneVIP(disp.origem, disp.CodServico)
                                disp.HoraEntrada = Now
                            End If
                        End If
                    Else
                        If disp.categoria = ReqDeviceCategoryAsnEnum.ROUTEINGDEVICE Then
                            If disp.networkInterfaceDestino.Trim <> "" Then
                                disp.estado = EstadoRamal.OCUPADO_ENTRANTE
                                disp.AssinanteExterno = established.callingDevice.VALOR
                            Else
                                disp.estado = EstadoRamal.OCUPADO
                                disp.AssinanteExterno = ""
                            End If
                            ' Same DTMF queue selection as in the transfer branch, sent after the
                            ' routing device's estado is set.
                            If Parametros.AtendeTronco And disp.deviceType <> DeviceTypeCallazo.Grupo Then
                                Resultado = EnviaDadosCentral(SendDTMFTones(disp.ramal, disp.callId, "." & SelecionaRamalFila))
                            End If
                        End If
                    End If
                End If
            Else
                ' A recall only triggers the routing-device DTMF here; its attendance handling
                ' follows below.
                If established.Cause = "recall" Then
                    If disp.categoria = ReqDeviceCategoryAsnEnum.ROUTEINGDEVICE Then
                        If Parametros.AtendeTronco And disp.deviceType <> DeviceTypeCallazo.Grupo Then
                            Resultado = EnviaDadosCentral(SendDTMFTones(disp.ramal, disp.callId, "." & SelecionaRamalFila))
                        End If
                    End If
                End If
            End If
        End If
        ' When disp answered, the estado is recomputed from networkInterfaceDestino, replacing
        ' whatever the cause branch set.
        If established.answeringDevice.VALOR = disp.ramal Then
            If disp.networkInterfaceDestino <> "" Then
                disp.estado = EstadoRamal.OCUPADO_ENTRANTE
                disp.AssinanteExterno = established.callingDevice.VALOR
            Else
                disp.estado = EstadoRamal.OCUPADO
                disp.AssinanteExterno = ""
            End If
        End If
        If disp.NumChamadaReceptiva > 0 And (disp.categoria = ReqDeviceCategoryAsnEnum.NETWORKINTERFACE Or disp.categoria = ReqDeviceCategoryAsnEnum.STATION) Then
            objAtendimento = New clsData
            ' The attendant is the device named by the established connection's StaticID,
            ' converted with Num before the lookup. Nothing is recorded if it is not found.
            objCTI = LocalizaDisp(Num(established.establishedConnection.StaticID.VALOR))
            If Not IsNothing(objCTI) Then
                If established.Cause = "transfer" Or established.Cause = "newCall" Then
                    ' A transfer or new call creates an attendance only for a station attendant
                    ' with group and agent codes, and only while TransferenciaAtendimento is
                    ' False. The first attendance passes 0 as its predecessor. Later ones chain:
                    ' for example, CodAtendimento 40 moves to CodAtendimentoAnterior and the new
                    ' row is inserted with 40 as its predecessor.
                    If objCTI.CodGrupo > 0 And objCTI.CodAgente > 0 And Not disp.TransferenciaAtendimento And objCTI.categoria = ReqDeviceCategoryAsnEnum.STATION Then
                        disp.CodGrupo = objCTI.CodGrupo
                        disp.CodAgente = objCTI.CodAgente

                        If disp.CodAtendimento = 0 Then
                            disp.CodAtendimento = objAtendimento.IncluiRegistroAtendimento(disp.NumChamadaReceptiva, disp.CodGrupo, disp.CodAgente, established.establishedConnection.StaticID.VALOR, 0, "S")
                        Else
                            disp.CodAtendimentoAnterior = disp.CodAtendimento
                            disp.CodAtendimento = objAtendimento.IncluiRegistroAtendimento(disp.NumChamadaReceptiva, disp.CodGrupo, disp.CodAgente, established.establishedConnection.StaticID.VALOR, disp.CodAtendimentoAnterior, "S")
                        End If

                        ' The process registered for the attendant's device receives the current
                        ' attendance id.
                        objProcesso = LocalizaProcesso(established.establishedConnection.StaticID.VALOR)
                        If Not IsNothing(objProcesso) Then
                            objProcesso.CodAtendimento = disp.CodAtendimento
                        End If
                    End If
                Else
                    ' A recall answered by the device it was called to chains a new attendance and
                    ' then updates the previous one with "". The process is updated even when no
                    ' attendance existed, and then receives the unchanged value.
                    If established.Cause = "recall" And established.calledDevice.VALOR = established.answeringDevice.VALOR And objCTI.categoria = ReqDeviceCategoryAsnEnum.STATION Then
                        If disp.CodAtendimento > 0 Then
                            disp.CodAtendimentoAnterior = disp.CodAtendimento
                            disp.CodAtendimento = objAtendimento.IncluiRegistroAtendimento(disp.NumChamadaReceptiva, disp.CodGrupo, disp.CodAgente, established.establishedConnection.StaticID.VALOR, disp.CodAtendimentoAnterior, "S")
                            objAtendimento.AtualizaRegistroAtendimento(disp.CodAtendimentoAnterior, "")
                        End If
                        objProcesso = LocalizaProcesso(established.establishedConnection.StaticID.VALOR)
                        If Not IsNothing(objProcesso) Then
                            objProcesso.CodAtendimento = disp.CodAtendimento
                        End If
                    End If
                End If
                ' Cleared whenever the attendant was found, so the flag suppresses attendance
                ' creation for a single established event.
                disp.TransferenciaAtendimento = False
            End If
        End If
        If disp.NumChamadaAtiva > 0 Then
            objAtendimento = New clsData
            ' For an active call, the estado is first set by category. The calling device must
            ' have group and agent codes, and its ramal must equal disp's as strings, meaning disp
            ' itself placed the call.
            If disp.categoria = ReqDeviceCategoryAsnEnum.NETWORKINTERFACE Then
                disp.estado = EstadoRamal.OCUPADO_SAINTE
            Else
                disp.estado = EstadoRamal.OCUPADO
            End If

            objCallingDevice = LocalizaDisp(CStr(established.callingDevice.VALOR))
            If Not IsNothing(objCallingDevice) Then
                If (objCallingDevice.CodGrupo > 0 And objCallingDevice.CodAgente > 0) And Not disp.TransferenciaAtendimento And CStr(disp.ramal) = objCallingDevice.ramal Then
                    disp.CodGrupoChamadaAtiva = objCallingDevice.CodGrupo
                    disp.CodAgenteChamadaAtiva = objCallingDevice.CodAgente
                    ' The first attendance of an active call also marks the call answered. Later
                    ' ones update the previous attendance with "" before inserting the chained
                    ' row, which is the reverse of the recall order above.
                    If disp.CodAtendimento = 0 Then
                        disp.CodAtendimento = objAtendimento.IncluiRegistroAtendimento(disp.NumChamadaAtiva, disp.CodGrupoChamadaAtiva, disp.CodAgenteChamadaAtiva, disp.origem, 0, "N")
                        objAtendimento.AtualizaAtendidaChamadaAtiva(disp.NumChamadaAtiva)
                    Else
                        disp.CodAtendimentoAnterior = disp.CodAtendimento
                        objAtendimento.AtualizaRegistroAtendimento(disp.CodAtendimentoAnterior, "")
                        disp.CodAtendimento = objAtendimento.IncluiRegistroAtendimento(disp.NumChamadaAtiva, disp.CodGrupoChamadaAtiva, disp.CodAgenteChamadaAtiva, disp.origem, disp.CodAtendimentoAnterior, "N")
                    End If
                    objProcesso = LocalizaProcesso(CStr(established.callingDevice.VALOR))
                    If Not IsNothing(objProcesso) Then
                        objProcesso.CodAtendimento = disp.CodAtendimento
                    End If
                End If
            End If
            ' Cleared even when the calling device is not found, unlike the receptive block, which
            ' clears it only when the attendant is found.
            disp.TransferenciaAtendimento = False
        End If
        ' A retention on this ramal turns the busy state into a consultation state, external when
        ' the held record came from an interface.
        retencao = LocalizaRetencao(disp.ramal)
        If Not IsNothing(retencao) Then
            If retencao.networkInterfaceOrigem <> "" Then
                disp.estado = EstadoRamal.OCUPADO_CONSULTA_EXTERNA
            Else
                disp.estado = EstadoRamal.OCUPADO_CONSULTA
            End If
        End If
        ' Without a retention, or on recall even with one, the estado is recomputed from the
        ' direction fields, overriding the consultation state just set. For an outgoing call, the
        ' external party is the answering device's identifier.
        If IsNothing(retencao) Or established.Cause = "recall" Then
            If disp.networkInterfaceOrigem <> "" Then
                disp.estado = EstadoRamal.OCUPADO_SAINTE
                disp.AssinanteExterno = established.answeringDevice.DeviceIdentifier.VALOR
            Else
                If disp.networkInterfaceDestino <> "" Then
                    disp.estado = EstadoRamal.OCUPADO_ENTRANTE
                    disp.AssinanteExterno = established.callingDevice.VALOR
                Else
                    disp.estado = EstadoRamal.OCUPADO
                    disp.AssinanteExterno = ""
                End If
            End If
        End If
        ' Written last on purpose: earlier steps in this method read these fields as left by the
        ' previous event.
        disp.causa = established.Cause
        disp.callId = established.establishedConnection.Call
        disp.origem = established.callingDevice.DeviceIdentifier.VALOR
        disp.destino = established.answeringDevice.DeviceIdentifier.VALOR
    End Sub

    ''' <summary>
    ''' Acts by device category. A group is marked failed and the failing device's connection is
    ''' cleared. A trunk is always marked failed but cleared only when it is the failing device.
    ''' Other categories are left unchanged.
    ''' </summary>
    Private Sub EventoFailed(ByVal failed As failed, ByVal disp As clsDispositivo)
        Select Case disp.categoria
            Case ReqDeviceCategoryAsnEnum.GRUPO
                disp.estado = EstadoRamal.FALHA

                Resultado = EnviaDadosCentral(ClearConnection(failed.failingDevice.VALOR, ""))
            Case ReqDeviceCategoryAsnEnum.RAMAL
                ' A ramal reacts only to a timeout or blocked cause, and only when it has a
                ' number, a non-blank call id and a process registered under its ramal.
                If failed.Cause = "timeout" Or failed.Cause = "blocked" Then
                    If disp.ramal > 0 And Trim(disp.callId) <> "" And failed.Cause <> "incompatibleDestination" And Not IsNothing(LocalizaProcesso(disp.ramal)) Then
                        disp.estado = EstadoRamal.FALHA
                        If disp.categoria <> ReqDeviceCategoryAsnEnum.NETWORKINTERFACE Then
                            Resultado = EnviaDadosCentral(ClearConnection(disp.ramal, ""))
                        End If
                    End If
                End If
            Case ReqDeviceCategoryAsnEnum.TRONCO
                disp.estado = EstadoRamal.FALHA
                If failed.failingDevice.VALOR = disp.ramal Then
                    Resultado = EnviaDadosCentral(ClearConnection(disp.ramal, ""))
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Keeps the held connection's call and device on disp alongside the RETENCAO state.
    ''' </summary>
    Private Sub EventoHeld(ByVal held As held, ByVal disp As clsDispositivo)
        disp.causa = held.Cause
        disp.estado = EstadoRamal.RETENCAO
        disp.retencaoCallId = held.heldConnection.Call
        disp.retencaoDevice = held.heldConnection.StaticID.VALOR
    End Sub

    Private Sub EventoServiceInitiated(ByVal IniciatedService As IniciatedService, ByVal disp As clsDispositivo)
        ' Acts only when the initiating connection is disp's own. It resets the parties and
        ' direction fields to empty, so the non-empty checks in EventoDelivered and
        ' EventoEstablished start fresh for the new call.
        If disp.ramal = IniciatedService.InitiatedConnection.StaticID.VALOR Then
            disp.causa = IniciatedService.Cause
            disp.estado = EstadoRamal.INITIATED
            disp.callId = IniciatedService.InitiatedConnection.Call
            disp.origem = ""
            disp.destino = ""
            disp.networkInterfaceOrigem = ""
            disp.networkInterfaceDestino = ""
            disp.AssinanteExterno = ""
        End If
    End Sub

End Class
