' Decodes BER-encoded call-control event messages into typed event objects. Assigning bytes to
' Eventos.BER walks the outer sequence and reads an optional crossRefIdentifier. It then uses
' nested context-specific tags to pick one event kind, records that kind in lChoice, and passes
' that element's content to the constructor of the matching event class. Each event class, such as
' IniciatedService, connectionCleared, delivered, diverted or serviceCompletionFailure, walks its
' own sequence in a fixed tag order. It fills ConnectionId and device objects and turns integer
' codes into names. Cause names come from the shared EVENT_CAUSE table, which the Eventos
' constructor refills, so a cause resolves only to what that table holds when the event object is
' built.
Partial Public Class clsDraravo
    Partial Public Class Eventos

        ''' <summary>
        ''' Starts as a new ConnectionId, so Connection does not return Nothing unless a caller
        ''' assigns Nothing; decoding through BER never changes it.
        ''' </summary>
        Private lConnectId As New ConnectionId
        'EVENTOS
        Public Enum ENUM_CALLCONTROLEVENTS
            serviceInitiated = 1
            conferenced = 2
            connectionCleared = 3
            delivered = 4
            diverted = 6
            established = 7
            failed = 8
            held = 9
            networkReached = 11
            originated = 13
            queued = 14
            retrieved = 15
            transferred = 17
            AgentBusyEvent = 18
            AgentReady = 19
            serviceCompletionFailure = 20
            KmeOgmStatus = 21
            PrivateEvent = 22
            BackInServiceEvent = 23
            OutOfServiceEvent = 24
            InitiatedService = serviceInitiated
            agentLoggedOn = AgentReady
            agentLoggedOff = 25
        End Enum
        Public Enum ENUM_EVENTSPECIFICINFO
            callControlEvents = 0
            callAssociatedEvents = 1
            mediaAttachmentEvents = 2
            physicalDeviceFeatureEvents = 3
            logicalDeviceFeatureEvents = 4
            deviceMaintenanceEvents = 5
            voiceUnitEvents = 6
            vendorSpecEvents = 7
        End Enum

        ''' <summary>
        ''' EVENT_CAUSE is reached as Eventos.EVENT_CAUSE, so every instance shares one table. It is
        ''' cleared first because Dictionary.Add throws ArgumentException on a key that is already
        ''' present, so building a second Eventos would otherwise fail. Keys are added out of
        ''' numeric order, which does not matter for keyed lookup. A code that is not listed, such
        ''' as 57, makes TryGetValue in the event classes write Nothing to their Cause.
        ''' </summary>
        Public Sub New()
            EVENT_CAUSE.Clear()
            EVENT_CAUSE.Add(1, "activeMonitor")
            EVENT_CAUSE.Add(2, "alternate")
            EVENT_CAUSE.Add(35, "blocked")
            EVENT_CAUSE.Add(3, "busy")
            EVENT_CAUSE.Add(4, "callBack")
            EVENT_CAUSE.Add(5, "callCancelled")
            EVENT_CAUSE.Add(6, "callForwardImmediate")
            EVENT_CAUSE.Add(7, "callForwardBusy")
            EVENT_CAUSE.Add(8, "callForwardNoAnswer")
            EVENT_CAUSE.Add(9, "callForward")
            EVENT_CAUSE.Add(10, "callNotAnswered")
            EVENT_CAUSE.Add(11, "callPickup")
            EVENT_CAUSE.Add(12, "campOn")
            EVENT_CAUSE.Add(36, "characterCountReached")
            EVENT_CAUSE.Add(37, "consultation")
            EVENT_CAUSE.Add(13, "destNotObtainable")
            EVENT_CAUSE.Add(38, "distributed")
            EVENT_CAUSE.Add(14, "doNotDisturb")
            EVENT_CAUSE.Add(39, "dTMFToneDetected")
            EVENT_CAUSE.Add(40, "durationExceeded")
            EVENT_CAUSE.Add(41, "endOfDataDetected")
            EVENT_CAUSE.Add(42, "enteringDistribution")
            EVENT_CAUSE.Add(43, "forcedPause")
            EVENT_CAUSE.Add(15, "incompatibleDestination")
            EVENT_CAUSE.Add(16, "invalidAccountCode")
            EVENT_CAUSE.Add(17, "keyOperation")
            EVENT_CAUSE.Add(18, "lockout")
            EVENT_CAUSE.Add(19, "maintenance")
            EVENT_CAUSE.Add(44, "makeCall")
            EVENT_CAUSE.Add(45, "messageSizeExceeded")
            EVENT_CAUSE.Add(20, "networkCongestion")
            EVENT_CAUSE.Add(21, "networkNotObtainable")
            EVENT_CAUSE.Add(46, "networkSignal")
            EVENT_CAUSE.Add(22, "newCall")
            EVENT_CAUSE.Add(47, "nextMessage")
            EVENT_CAUSE.Add(23, "noAvailableAgents")
            EVENT_CAUSE.Add(48, "normalClearing")
            EVENT_CAUSE.Add(49, "noSpeechDetected")
            EVENT_CAUSE.Add(50, "numberChanged")
            EVENT_CAUSE.Add(24, "override")
            EVENT_CAUSE.Add(25, "park")
            EVENT_CAUSE.Add(26, "overflow")
            EVENT_CAUSE.Add(27, "recall")
            EVENT_CAUSE.Add(28, "redirected")
            EVENT_CAUSE.Add(29, "reorderTone")
            EVENT_CAUSE.Add(30, "resourcesNotAvailable")
            EVENT_CAUSE.Add(31, "silentMonitor")
            EVENT_CAUSE.Add(51, "singleStepConference")
            EVENT_CAUSE.Add(52, "singleStepTransfer")
            EVENT_CAUSE.Add(53, "speechDetected")
            EVENT_CAUSE.Add(54, "switchTerminated")
            EVENT_CAUSE.Add(55, "terminationCharacterReceived")
            EVENT_CAUSE.Add(56, "timeout")
            EVENT_CAUSE.Add(32, "transfer")
            EVENT_CAUSE.Add(33, "trunksBusy")
            EVENT_CAUSE.Add(34, "voiceUnitInitiator")
        End Sub

        ''' <summary>
        ''' A plain get/set over lConnectId; decoding through BER neither reads nor replaces this
        ''' value.
        ''' </summary>
        Public Property Connection As ConnectionId
            Get
                Return lConnectId

            End Get
            Set(value As ConnectionId)
                lConnectId = value
            End Set
        End Property
        ''' <summary>
        ''' The getter returns the exact bytes last assigned, even when decoding stopped early or
        ''' matched no event.
        ''' </summary>
        Public Property BER As Byte()
            Get
                Return lBer
            End Get
            Set(ByVal value As Byte())
                lBer = value
                ' lChoice is reset so that a message matching no handled tag reports 0 and not the
                ' previous event's code. The decoded event objects and lcrossRefIdentifier are not
                ' reset, so a reader must go by lChoice to know which field this message filled.
                lChoice = 0
                Dim ASN_1 As New ASN
                Dim w, x, y, z, k, tag, tmpLen As Integer
                ASN_1.BER = value ' desmonta o TAG principal
                ' &H30 is the BER universal constructed SEQUENCE tag. Any other first tag leaves
                ' lBer stored and lChoice at 0.
                If ASN_1.TAG <> &H30 Then 'se não tem informação 
                    Exit Property
                End If


                'constroi o elemento 'choice'
                ASN_1.EXTERNO = Nothing
                'sub elemento de 'choice'
                ASN_1.BER = ASN_1.CONTEUDO

                'headerExistente ?
                If ASN_1.TAG = &H55 Then 'crossRefIdentifier
                    ' Setting TIPO to octet string makes VALOR yield the element's bytes as a
                    ' value that CType turns into the String kept for CrossRef.
                    ASN_1.TIPO = ASN.BER_UNIV_CODE.OCTETSTRING_TAG_CODE
                    lcrossRefIdentifier = CType(ASN_1.VALOR, String)

                End If

                'proximo tag
                ASN_1.BER = ASN_1.EXTERNO
                'limpa o buffer
                ASN_1.EXTERNO = Nothing

                ' The step to the next sibling just above runs whether or not &H55 matched, so the
                ' choice is always read from the second element of the sequence. Context-specific
                ' constructed tags are &HA0 plus a number, so subtracting &HA0 gives the choice
                ' index. For example, &HA3 gives 3 and &HA7 gives 7.
                Select Case ASN_1.TAG - &HA0
                    Case 0 'evento
                        ASN_1.EXTERNO = Nothing
                        ASN_1.BER = ASN_1.CONTEUDO

                        ' Here the offset is &HA1, not &HA0. Inner tag &HA1 gives case 0
                        ' (conferenced), &HA3 gives case 2 (delivered) and &HAD gives case 12
                        ' (transferred). An inner &HA0 gives -1, matches nothing and leaves
                        ' lChoice at 0.
                        Select Case ASN_1.TAG - &HA1
                            Case 0
                                lChoice = ENUM_CALLCONTROLEVENTS.conferenced
                                lconferenced = New Conferenced(ASN_1.CONTEUDO)
                            Case 1
                                lChoice = ENUM_CALLCONTROLEVENTS.connectionCleared
                                lconnectionCleared = New connectionCleared(ASN_1.CONTEUDO)
                            Case 2
                                lChoice = ENUM_CALLCONTROLEVENTS.delivered
                                ldelivered = New delivered(ASN_1.CONTEUDO)

                            Case 3
                                lChoice = ENUM_CALLCONTROLEVENTS.diverted
                                ldiverted = New diverted(ASN_1.CONTEUDO)

                            Case 4
                                lChoice = ENUM_CALLCONTROLEVENTS.established
                                lestablished = New established(ASN_1.CONTEUDO)

                            Case 5
                                lChoice = ENUM_CALLCONTROLEVENTS.failed
                                lfailed = New failed(ASN_1.CONTEUDO)

                            Case 6
                                lChoice = ENUM_CALLCONTROLEVENTS.held
                                lheld = New held(ASN_1.CONTEUDO)

                            Case 7
                                lChoice = ENUM_CALLCONTROLEVENTS.networkReached
                                lnetworkReached = New networkReached(ASN_1.CONTEUDO)

                            Case 8
                                lChoice = ENUM_CALLCONTROLEVENTS.originated
                                loriginated = New originated(ASN_1.CONTEUDO)

                            Case 9
                                lChoice = ENUM_CALLCONTROLEVENTS.queued
                                lqueued = New queued(ASN_1.CONTEUDO)

                            Case 10
                                lChoice = ENUM_CALLCONTROLEVENTS.retrieved
                                lretrieved = New retrieved(ASN_1.CONTEUDO)

                            Case 11
                                ' Index 11 (tag &HAC) sets the code serviceInitiated, but the
                                ' object is stored as IniciatedService and is read through the
                                ' IniciatedService property.
                                lChoice = ENUM_CALLCONTROLEVENTS.serviceInitiated
                                lInicatedService = New IniciatedService(ASN_1.CONTEUDO)

                            Case 12
                                lChoice = ENUM_CALLCONTROLEVENTS.transferred
                                ltransferred = New transferred(ASN_1.CONTEUDO)
                        End Select
                    Case 1 'servicos
                        ASN_1.EXTERNO = Nothing
                        ASN_1.BER = ASN_1.CONTEUDO
                        ' Only inner tag &HA4 produces a result, serviceCompletionFailure. Inner
                        ' tags &HA0 to &HA3 leave lChoice at 0.
                        Select Case ASN_1.TAG - &HA0
                            Case 0

                            Case 1

                            Case 2

                            Case 3

                            Case 4
                                lChoice = ENUM_CALLCONTROLEVENTS.serviceCompletionFailure
                                lserviceCompletionFailure = New serviceCompletionFailure(ASN_1.CONTEUDO)
                        End Select
                    ' Outer choices 2, 5 and 6 (tags &HA2, &HA5, &HA6) decode nothing and leave
                    ' lChoice at 0.
                    Case 2 'AgentBusy

                    Case 3 'VoiceUnit
                        ASN_1.EXTERNO = Nothing
                        ASN_1.BER = ASN_1.CONTEUDO
                        ' Inner &HA0 yields BackInServiceEvent (23) and inner &HA1 yields
                        ' OutOfServiceEvent (24). Any other inner tag leaves lChoice at 0.
                        Select Case ASN_1.TAG - &HA0
                            Case 0 'BackInService
                                lChoice = ENUM_CALLCONTROLEVENTS.BackInServiceEvent
                                lbackInService = New backInService(ASN_1.CONTEUDO)

                            Case 1
                                lChoice = ENUM_CALLCONTROLEVENTS.OutOfServiceEvent
                                loutOfServiceEvent = New outOfServiceEvent(ASN_1.CONTEUDO)
                        End Select
                    Case 4
                        ASN_1.EXTERNO = Nothing
                        ASN_1.BER = ASN_1.CONTEUDO

                        Select Case ASN_1.TAG - &HA0
                            Case 0
                                lChoice = ENUM_CALLCONTROLEVENTS.PrivateEvent
                                ' The field assigned here has the same name as the class it holds.
                                ' It is set from inner tag &HA0, with lChoice set to PrivateEvent
                                ' (22).
                                ImpactEvent = New ImpactEvent(ASN_1.CONTEUDO)
                            Case 4
                                ' Inner tag &HA4 sets code 19, which is also the value of
                                ' agentLoggedOn.
                                lChoice = ENUM_CALLCONTROLEVENTS.AgentReady
                                lagentready = New AgentReady(ASN_1.CONTEUDO)
                        End Select
                    Case 5 'evento de serviço int (activemonitor/silentmonitor/callbackmessage)
                    Case 6 'evento de servico sip (activemonitor/silentmonitor/callbackmessage)
                    Case 7
                        ASN_1.EXTERNO = Nothing
                        ASN_1.BER = ASN_1.CONTEUDO
                        ' Reaching KmeOgmStatus takes four tags in a row: outer &HA7, then &HA0,
                        ' then &HA7, then &HA2, since &HA2 minus &HA1 gives 1. A different tag at
                        ' any level leaves lChoice at 0.
                        If ASN_1.TAG = &HA0 Then
                            ASN_1.BER = ASN_1.CONTEUDO
                            tag = ASN_1.TAG
                            If tag = &HA7 Then
                                ASN_1.BER = ASN_1.CONTEUDO
                                ' The offset is &HA1 again, so only inner tag &HA2 (index 1) fills
                                ' an object. The other listed cases are matched but decode
                                ' nothing.
                                Select Case ASN_1.TAG - &HA1
                                    Case 0 'KeyManagement
                                    Case 1 'OgmStatus
                                        lChoice = ENUM_CALLCONTROLEVENTS.KmeOgmStatus
                                        lKmeOgmStatus = New KmeOgmStatus(ASN_1.CONTEUDO)
                                    Case 2 'ExtendedAuthenticationStatus
                                    Case 3 'ACDServiceStatus
                                    Case 4 'HereIAmStatus
                                    Case 5 'AuthenticationEvent
                                    Case 6 'AgentStateIndicatedEvent
                                    Case 7 'AgentStatisticEvent
                                End Select
                            End If
                        End If

                End Select
            End Set

        End Property
        ''' <summary>
        ''' Holds the value from the most recent message that carried &amp;H55. A message without it
        ''' leaves the earlier value in place.
        ''' </summary>
        Public ReadOnly Property CrossRef As String
            Get
                Return lcrossRefIdentifier
            End Get
        End Property
        ''' <summary>
        ''' Each event getter returns the object from the last message of that kind, even after
        ''' later messages of other kinds, so check lChoice before reading.
        ''' </summary>
        Public ReadOnly Property conferenced As Conferenced
            Get
                Return lconferenced
            End Get
        End Property
        Public ReadOnly Property IniciatedService As IniciatedService
            Get
                Return lInicatedService
            End Get
        End Property
        Public ReadOnly Property networkReached As networkReached
            Get
                Return lnetworkReached
            End Get
        End Property
        Public ReadOnly Property originated As originated
            Get
                Return loriginated
            End Get
        End Property
        Public ReadOnly Property queued As queued
            Get
                Return lqueued
            End Get
        End Property
        Public ReadOnly Property retrieved As retrieved
            Get
                Return lretrieved
            End Get
        End Property
        Public ReadOnly Property serviceCompletionFailure As serviceCompletionFailure
            Get
                Return lserviceCompletionFailure
            End Get
        End Property

        Public ReadOnly Property delivered As delivered
            Get
                Return ldelivered
            End Get
        End Property
        Public ReadOnly Property diverted As diverted
            Get
                Return ldiverted
            End Get
        End Property
        Public ReadOnly Property established As established
            Get
                Return lestablished
            End Get
        End Property
        Public ReadOnly Property connectionCleared As connectionCleared
            Get
                Return lconnectionCleared
            End Get
        End Property
        Public ReadOnly Property failed As failed
            Get
                Return lfailed
            End Get
        End Property
        Public ReadOnly Property held As held
            Get
                Return lheld
            End Get
        End Property
        Public ReadOnly Property Agentready As AgentReady
            Get
                Return lagentready
            End Get
        End Property
        Public ReadOnly Property transferred As transferred
            Get
                Return ltransferred
            End Get
        End Property
        Public ReadOnly Property KmeOgmStatus As KmeOgmStatus
            Get
                Return lKmeOgmStatus
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Decodes the content of an initiated-service event. It reads a connection identifier
    ''' (&amp;H6B), then a connection state (&amp;H4E), then searches the remaining siblings for the
    ''' cause (&amp;HA). The elements must come in that order for the first two to be picked up.
    ''' </summary>
    Public Class IniciatedService
        ''' <summary>
        ''' Maps the &amp;H4E integer 0 to 6 to a state name and is rebuilt for each instance. For
        ''' example, 3 gives "connected". A value outside 0 to 6 makes TryGetValue write Nothing, so
        ''' LocalConnectionInfo is Nothing.
        ''' </summary>
        Private SpecificInfo As New Dictionary(Of Integer, String)
        Private lInitiatedConnection As New ConnectionId
        Private lLocalConnectionInfo As String
        Private lCause As String
        Public Sub New(ByVal Ber() As Byte)
            SpecificInfo.Add(0, "null")
            SpecificInfo.Add(1, "initiated")
            SpecificInfo.Add(2, "alerting")
            SpecificInfo.Add(3, "connected")
            SpecificInfo.Add(4, "hold")
            SpecificInfo.Add(5, "queued")
            SpecificInfo.Add(6, "fail")

            Dim ASN_2 As New ASN
            Dim x As Integer = 0
            ASN_2.BER = Ber
            If ASN_2.TAG = &H30 Then
                ASN_2.BER = ASN_2.CONTEUDO
                If ASN_2.TAG = &H6B Then 'IniciatedConnection
                    ' ConnectionId is given ASN_2.BER, which starts at the &H6B tag itself, while
                    ' device fields in the other classes are given only CONTEUDO.
                    lInitiatedConnection.BER = ASN_2.BER
                    ASN_2.BER = ASN_2.EXTERNO
                End If
                If ASN_2.TAG = &H4E Then
                    ASN_2.TIPO = ASN.BER_UNIV_CODE.INTEGER_TAG_CODE
                    SpecificInfo.TryGetValue(CType(ASN_2.VALOR, Integer), lLocalConnectionInfo)
                    ASN_2.BER = ASN_2.EXTERNO
                End If
                ' Skips any siblings between the state and the cause. For a sequence &H6B, &H4E,
                ' X, &HA, the loop runs once, moving from X to &HA. When the sibling list runs
                ' out, the loop stops, and the last element is still tested for &HA below.
                Do While ASN_2.EXTERNO.Length > 0 And ASN_2.TAG <> &HA
                    ASN_2.BER = ASN_2.EXTERNO
                Loop
                If ASN_2.TAG = &HA Then
                    ASN_2.TIPO = ASN.BER_UNIV_CODE.INTEGER_TAG_CODE
                    ' &HA is the BER universal ENUMERATED tag. Its integer is looked up in the
                    ' shared cause table, so 22 gives "newCall", 48 gives "normalClearing", and an
                    ' unlisted code gives Nothing.
                    Eventos.EVENT_CAUSE.TryGetValue(CType(ASN_2.VALOR, Integer), lCause)
                    ASN_2.BER = ASN_2.EXTERNO
                End If
            End If
        End Sub
        ''' <summary>
        ''' If no &amp;H6B element was present, this returns the empty ConnectionId created with the
        ''' instance, never Nothing.
        ''' </summary>
        Public ReadOnly Property InitiatedConnection As ConnectionId
            Get
                Return lInitiatedConnection
            End Get
        End Property
        Public ReadOnly Property LocalConnectionInfo As String
            Get
                Return lLocalConnectionInfo
            End Get
        End Property
        Public ReadOnly Property Cause As String
            Get
                Return lCause
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Decodes a connection-cleared event in fixed order: dropped connection (&amp;H6B), releasing
    ''' device (&amp;H63), state (&amp;H4E), then a search for the cause (&amp;HA). A missing
    ''' element is skipped without error, and the matching property keeps its initial empty object
    ''' or Nothing.
    ''' </summary>
    Public Class connectionCleared
        Private SpecificInfo As New Dictionary(Of Integer, String)
        Private ldroppedConnection As New ConnectionId
        Private lreleasingDevice As New DeviceCall
        Private lEventSpecificInfo As String
        Private lCause As String

        Public Sub New(ByVal Ber() As Byte)

            SpecificInfo.Add(0, "null")
            SpecificInfo.Add(1, "initiated")
            SpecificInfo.Add(2, "alerting")
            SpecificInfo.Add(3, "connected")
            SpecificInfo.Add(4, "hold")
            SpecificInfo.Add(5, "queued")
            SpecificInfo.Add(6, "fail")

            Dim ASN_2 As New ASN
            Dim x As Integer = 0
            ASN_2.BER = Ber
            If ASN_2.TAG = &H30 Then
                ASN_2.BER = ASN_2.CONTEUDO

                If ASN_2.TAG = &H6B Then 'IniciatedConnection
                    ' The &H6B element fills droppedConnection, whatever the trailing comment
                    ' calls it.
                    ldroppedConnection.BER = ASN_2.BER
                    ASN_2.BER = ASN_2.EXTERNO
                End If

                If ASN_2.TAG = &H63 Then 'releaseingDevice
                    ' DeviceCall is given only the element's content, without the &H63 tag and
                    ' length.
                    lreleasingDevice.BER = ASN_2.CONTEUDO
                    ASN_2.BER = ASN_2.EXTERNO
                End If

                If ASN_2.TAG = &H4E Then
                    ASN_2.TIPO = ASN.BER_UNIV_CODE.INTEGER_TAG_CODE
                    SpecificInfo.TryGetValue(CType(ASN_2.VALOR, Integer), lEventSpecificInfo)
                    ASN_2.BER = ASN_2.EXTERNO
                End If
                ' This search works the same way as the one in IniciatedService. Elements between
                ' the state and the cause are passed over unread.
                Do While ASN_2.EXTERNO.Length > 0 And ASN_2.TAG <> &HA
                    ASN_2.BER = ASN_2.EXTERNO
                Loop
                If ASN_2.TAG = &HA Then
                    ASN_2.TIPO = ASN.BER_UNIV_CODE.INTEGER_TAG_CODE
                    Eventos.EVENT_CAUSE.TryGetValue(CType(ASN_2.VALOR, Integer), lCause)
                    ASN_2.BER = ASN_2.EXTERNO
                End If

            End If
        End Sub
        Public ReadOnly Property droppedConnection As ConnectionId
            Get
                Return ldroppedConnection
            End Get
        End Property
        Public ReadOnly Property releasingDevice As DeviceCall
            Get
                Return lreleasingDevice
            End Get
        End Property
        Public ReadOnly Property EventSpecificInfo As String
            Get
                Return lEventSpecificInfo
            End Get
        End Property
        Public ReadOnly Property Cause As String
            Get
                Return lCause
            End Get
        End Property


    End Class

    ''' <summary>
    ''' Decodes a delivered event: a connection, up to four device elements in fixed tag order, an
    ''' optional originating connection, a state and a cause. Each device property returns an empty
    ''' DeviceCall when its tag was absent.
    ''' </summary>
    Public Class delivered
        Private SpecificInfo As New Dictionary(Of Integer, String)
        Private lconnection As New ConnectionId
        Private lalertingDevice As New DeviceCall
        Private lcallingDevice As New DeviceCall
        Private lcalledDevice As New DeviceCall
        Private llastRelanmezoonDevice As New DeviceCall
        Private loriginatingConnection As New ConnectionId
        Private lCorrelatorData As String
        Private lEventSpecificInfo As String
        Private lCause As String
        Public Sub New(ByVal Ber() As Byte)

            SpecificInfo.Add(0, "null")
            SpecificInfo.Add(1, "initiated")
            SpecificInfo.Add(2, "alerting")
            SpecificInfo.Add(3, "connected")
            SpecificInfo.Add(4, "hold")
            SpecificInfo.Add(5, "queued")
            SpecificInfo.Add(6, "fail")
            Dim ASN_2 As New ASN
            Dim x As Integer = 0
            ASN_2.BER = Ber
            If ASN_2.TAG = &H30 Then
                ASN_2.BER = ASN_2.CONTEUDO
                ' The first &H6B goes to connection. Because the test at the originating
                ' connection repeats the same tag, a second &H6B is stored there only when it
                ' directly follows the last device element that was present.
                If ASN_2.TAG = &H6B Then 'Connection
                    lconnection.BER = ASN_2.BER
                    ASN_2.BER = ASN_2.EXTERNO
                End If
                ' Device tags are tested in fixed order: &H63 alerting, &H61 calling, &H62 called,
                ' &H64 last relanmezoon. An element out of that order matches none of the later
                ' tests and is passed over by the cause search.
                If ASN_2.TAG = &H63 Then
                    lalertingDevice.BER = ASN_2.CONTEUDO
                    ASN_2.BER = ASN_2.EXTERNO
                End If
                If ASN_2.TAG = &H61 Then
                    lcallingDevice.BER = ASN_2.CONTEUDO
                    ASN_2.BER = ASN_2.EXTERNO
                End If
                If ASN_2.TAG = &H62 Then
                    lcalledDevice.BER = ASN_2.CONTEUDO
                    ASN_2.BER = ASN_2.EXTERNO
                End If
                If ASN_2.TAG = &H64 Then
                    llastRelanmezoonDevice.BER = ASN_2.CONTEUDO
                    ASN_2.BER = ASN_2.EXTERNO
                End If
                If ASN_2.TAG = &H6B Then 'Connection
                    loriginatingConnection.BER = ASN_2.BER
                    ASN_2.BER = ASN_2.EXTERNO
                End If
                ' The state integer uses the same 0 to 6 table as the other event classes. For
                ' example, 2 gives "alerting".
                If ASN_2.TAG = &H4E Then
                    ASN_2.TIPO = ASN.BER_UNIV_CODE.INTEGER_TAG_CODE
                    SpecificInfo.TryGetValue(CType(ASN_2.VALOR, Integer), lEventSpecificInfo)
                    ASN_2.BER = ASN_2.EXTERNO
                End If
                Do While ASN_2.EXTERNO.Length > 0 And ASN_2.TAG <> &HA
                    ASN_2.BER = ASN_2.EXTERNO
                Loop
                ' When the loop above stopped because the siblings ran out, this test still checks
                ' the last element. If that element is not &HA, Cause stays Nothing.
                If ASN_2.TAG = &HA Then
                    ASN_2.TIPO = ASN.BER_UNIV_CODE.INTEGER_TAG_CODE
                    Eventos.EVENT_CAUSE.TryGetValue(CType(ASN_2.VALOR, Integer), lCause)
                    ASN_2.BER = ASN_2.EXTERNO
                End If
                Do While ASN_2.EXTERNO.Length > 0 And ASN_2.TAG <> &H65
                    ASN_2.BER = ASN_2.EXTERNO
                Loop
            End If

        End Sub
        Public ReadOnly Property connection As ConnectionId
            Get
                Return lconnection
            End Get
        End Property
        Public ReadOnly Property alertingDevice As DeviceCall
            Get
                Return lalertingDevice
            End Get
        End Property
        Public ReadOnly Property callingDevice As DeviceCall
            Get
                Return lcallingDevice
            End Get
        End Property
        Public ReadOnly Property calledDevice As DeviceCall
            Get
                Return lcalledDevice
            End Get
        End Property
        Public ReadOnly Property lastRelanmezoonDevice As DeviceCall
            Get
                Return llastRelanmezoonDevice
            End Get
        End Property
        Public ReadOnly Property EventSpecificInfo As String
            Get
                Return lEventSpecificInfo
            End Get
        End Property
        Public ReadOnly Property Cause As String
            Get
                Return lCause
            End Get
        End Property
        Public ReadOnly Property CorrelatorData As String
            Get
                Return lCorrelatorData
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Decodes a diverted event: a connection (&amp;H6B), a diverting device (&amp;H63), a new
    ''' destination (&amp;H62 or &amp;H63), a state and a cause. Device fields are DeviceId objects
    ''' given each element's content.
    ''' </summary>
    Public Class diverted
        Private SpecificInfo As New Dictionary(Of Integer, String)
        Private lconnection As New ConnectionId
        Private ldivertingDevice As New DeviceId
        Private lnewDestination As New DeviceId
        Private lEventSpecificInfo As String
        Private lCause As String
        Private lnetworkCallingDevice As New DeviceId
        Private lnetworkCalledDevice As New DeviceId

        Public Sub New(ByVal Ber() As Byte)

            SpecificInfo.Add(0, "null")
            SpecificInfo.Add(1, "initiated")
            SpecificInfo.Add(2, "alerting")
            SpecificInfo.Add(3, "connected")
            SpecificInfo.Add(4, "hold")
            SpecificInfo.Add(5, "queued")
            SpecificInfo.Add(6, "fail")

            Dim ASN_2 As New ASN
            Dim x As Integer = 0
            ASN_2.BER = Ber
            If ASN_2.TAG = &H30 Then
                ASN_2.BER = ASN_2.CONTEUDO

                If ASN_2.TAG = &H6B Then 'Connection
                    ' As in the other classes, ConnectionId is given the buffer starting at the
                    ' &H6B tag, not just its content.
                    lconnection.BER = ASN_2.BER
                    ASN_2.BER = ASN_2.EXTERNO
                End If

                ' The first &H63 goes to divertingDevice. A following &H62, or a second &H63,
                ' goes to newDestination only if it follows directly.
                If ASN_2.TAG = &H63 Then 'divertintDevice
                    ldivertingDevice.BER = ASN_2.CONTEUDO
                    ASN_2.BER = ASN_2.EXTERNO
                End If

                If ASN_2.TAG = &H62 OrElse ASN_2.TAG = &H63 Then 'NewDestination
                    lnewDestination.BER = ASN_2.CONTEUDO
                    ASN_2.BER = ASN_2.EXTERNO
                End If

                ' Exactly one element is skipped when the next tag is neither &H4E nor the cause.
                ' If two elements come before it, the state is not read.
                If ASN_2.TAG <> &H4E AndAlso ASN_2.TAG <> &HA Then
                    ASN_2.BER = ASN_2.EXTERNO
                End If

                ' This is reached either directly or after the single skip above. With a sequence
                ' &H6B, &H63, &H62, X, &H4E, the skip moves from X to &H4E and the state is read.
                If ASN_2.TAG = &H4E Then
                    ASN_2.TIPO = ASN.BER_UNIV_CODE.INTEGER_TAG_CODE
                    SpecificInfo.TryGetValue(CType(ASN_2.VALOR, Integer), lEventSpecificInfo)
                    ASN_2.BER = ASN_2.EXTERNO
                End If
                'resultList -> diverted device
                Do While ASN_2.EXTERNO.Length > 0 And ASN_2.TAG <> &HA
                    ASN_2.BER = ASN_2.EXTERNO
                Loop
                ' The cause is read from the first &HA found after the state. If none is found,
                ' Cause stays Nothing.
                If ASN_2.TAG = &HA Then
                    ASN_2.TIPO = ASN.BER_UNIV_CODE.INTEGER_TAG_CODE
                    Eventos.EVENT_CAUSE.TryGetValue(CType(ASN_2.VALOR, Integer), lCause)
                    ASN_2.BER = ASN_2.EXTERNO
                End If

            End If
        End Sub
        Public ReadOnly Property connection As ConnectionId
            Get
                Return lconnection
            End Get
        End Property
        Public ReadOnly Property divertingDevice As DeviceId
            Get
                Return ldivertingDevice
            End Get
        End Property
        Public ReadOnly Property newDestination As DeviceId
            Get
                Return lnewDestination
            End Get
        End Property
        Public ReadOnly Property EventSpecificInfo As String
            Get
                Return lEventSpecificInfo
            End Get
        End Property
        Public ReadOnly Property Cause As String
            Get
                Return lCause
            End Get
        End Property
        Public ReadOnly Property networkCalledDevice As DeviceId
            Get
                Return lnetworkCalledDevice
            End Get
        End Property
        Public ReadOnly Property networkCallingDevice As DeviceId
            Get
                Return lnetworkCallingDevice
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Decodes a service-completion-failure event by position rather than by tag. Inside the
    ''' &amp;H30 sequence, the first element is given to the device identifier, the second to the
    ''' connection identifier, and the third is read as the state only if it carries &amp;H4E. The
    ''' cause is then found by a tag search.
    ''' </summary>
    Public Class serviceCompletionFailure
        Private SpecificInfo As New Dictionary(Of Integer, String)
        Private lconnectionID As New ConnectionId
        Private ldeviceID As New DeviceId
        Private llocalConnectionState As String
        Private lCause As String

        Public Sub New(ByVal Ber() As Byte)

            SpecificInfo.Add(0, "null")
            SpecificInfo.Add(1, "initiated")
            SpecificInfo.Add(2, "alerting")
            SpecificInfo.Add(3, "connected")
            SpecificInfo.Add(4, "hold")
            SpecificInfo.Add(5, "queued")
            SpecificInfo.Add(6, "fail")

            Dim ASN_2 As New ASN
            Dim ASN_3 As New ASN
            Dim x As Integer = 0
            ASN_2.BER = Ber
            If ASN_2.TAG = &H30 Then
                ' ASN_3 walks the sibling list by position while ASN_2 stays on the outer element
                ' so that the cause search can restart from the start of the sequence.
                ASN_3.BER = ASN_2.CONTEUDO
                ' DeviceId is given the whole content of the sequence, starting at its first
                ' element, and ConnectionId is given everything after that first element.
                ldeviceID.BER = ASN_2.CONTEUDO
                lconnectionID.BER = ASN_3.EXTERNO
                ASN_3.BER = ASN_3.EXTERNO
                ' Two steps from the first element land on the third, so the state is looked for
                ' only at position three. For example, with elements D, C, &H4E, the third is
                ' read; with D, &H4E, the state is not read.
                ASN_3.BER = ASN_3.EXTERNO

                If ASN_3.TAG = &H4E Then
                    ASN_3.TIPO = ASN.BER_UNIV_CODE.INTEGER_TAG_CODE
                    SpecificInfo.TryGetValue(CType(ASN_3.VALOR, Integer), llocalConnectionState)
                End If
                ' Resets ASN_2 to the first element of the sequence so that the loop below
                ' searches inside it for the cause.
                ASN_2.BER = ASN_2.CONTEUDO
            End If
            ' This loop walks the elements inside the &H30 sequence to find the cause. It also
            ' runs when the first tag was not &H30, walking the outer level.
            Do While ASN_2.EXTERNO.Length > 0 And ASN_2.TAG <> &HA
                ASN_2.BER = ASN_2.EXTERNO
            Loop
            ' The cause code is looked up in the shared table. For example, 13 gives
            ' "destNotObtainable", and an unlisted code leaves Cause Nothing.
            If ASN_2.TAG = &HA Then
                ASN_2.TIPO = ASN.BER_UNIV_CODE.INTEGER_TAG_CODE
                Eventos.EVENT_CAUSE.TryGetValue(CType(ASN_2.VALOR, Integer), lCause)
                ASN_2.BER = ASN_2.EXTERNO
            End If
        End Sub

        ''' <summary>
        ''' Returns the ConnectionId created with the instance. It stays empty when the first tag
        ''' was not &amp;H30.
        ''' </summary>
        Public ReadOnly Property connectionID As ConnectionId
            Get
                Return lconnectionID
            End Get
        End Property
        Public ReadOnly Property deviceID As DeviceId
            Get
                Return ldeviceID
            End Get
        End Property
        Public ReadOnly Property localConnectionState As String
            Get
                Return llocalConnectionState
            End Get
        End Property
        Public ReadOnly Property Cause As String
            Get
                Return lCause
            End Get
        End Property
    End Class

    Partial Public Class established
        ''' <summary>
        ''' The BER setter in Eventos creates established from the content of inner tag &amp;HA5
        ''' (index 4) of the event choice and sets lChoice to established (7).
        ''' </summary>
        Private lcorrelatorData As String
        Private lEventSpecificInfo As String
        Private lCause As String

    End Class

End Class
