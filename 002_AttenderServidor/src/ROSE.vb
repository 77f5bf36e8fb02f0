''' <summary>
''' Converts between BER bytes and a remote-operation PDU that is one of four alternatives: invoke,
''' returnResult, returnError or reject. CHOICE and the BER setter both replace lValue with a new
''' object of the nested class for that alternative, and callers cast what VALOR returns. The BER
''' getter serializes only invoke and returnResult, while the setter decodes all four outer tags.
''' Both go through the ASN helper one element at a time. returnError also turns a numeric parameter
''' into text through a table filled in its constructor.
''' </summary>
Public Class ROSE
    ''' <summary>
    ''' Stays zero until CHOICE or the BER setter assigns it, and zero matches no ENUM_CHOICE value,
    ''' so the BER getter then returns Nothing.
    ''' </summary>
    Private lChoice As ENUM_CHOICE
    Public Property CHOICE() As ENUM_CHOICE
        Get
            Return lChoice
        End Get
        Set(ByVal value As ENUM_CHOICE)
            lChoice = value
            ' Setting CHOICE discards the current payload: each of the four known values installs
            ' a fresh, empty object. Set CHOICE first and fill the object from VALOR afterwards. A
            ' value outside 1–4 changes lChoice but leaves the old lValue in place.
            Select Case value
                Case ENUM_CHOICE.invoke
                    lValue = New Invoke
                Case ENUM_CHOICE.returnResult
                    lValue = New returnResult
                Case ENUM_CHOICE.returnError
                    lValue = New returnError
                Case ENUM_CHOICE.reject
                    lValue = New reject
            End Select
        End Set
    End Property

    Private lBer() As Byte
    Public Sub New()
        ' ReDim to -1 yields a zero-length array, so lBer starts empty rather than Nothing.
        ReDim lBer(-1)
    End Sub
    ''' <summary>
    ''' The getter encodes the current payload and the setter decodes bytes into a new one, and both
    ''' work through lChoice and lValue. Outer tags 161–164 are the BER context-specific constructed
    ''' tags [1]–[4] (0xA1–0xA4) that name the alternative.
    ''' </summary>
    Public Property BER() As Byte()
        Get
            Select Case lChoice
                Case ENUM_CHOICE.invoke
                    ' As used here, EXTERNO carries the bytes that come after the element being
                    ' built. The PDU is therefore assembled from its tail forward: argument, then
                    ' the opcode element before it, then invokeId before both, then everything
                    ' wrapped in tag 161.
                    Dim tagc As New ASN
                    With CType(lValue, Invoke)
                        tagc.EXTERNO = .argument
                        ' Tag 2 is the universal INTEGER tag, and TIPO tells ASN to treat VALOR as
                        ' an integer.
                        tagc.TAG = 2
                        tagc.TIPO = ASN.BER_UNIV_CODE.INTEGER_TAG_CODE
                        tagc.VALOR = .opcode
                        ' The opcode element together with the argument now becomes the tail that
                        ' follows the invokeId element.
                        tagc.EXTERNO = tagc.BER
                        tagc.TAG = 2
                        tagc.TIPO = ASN.BER_UNIV_CODE.INTEGER_TAG_CODE
                        tagc.VALOR = .invokeId
                        ' The invokeId element and all that follows it become the content of the
                        ' outer element. Clearing EXTERNO keeps any bytes from trailing the 161
                        ' wrapper. Result shape: [1] { INTEGER invokeId, INTEGER opcode, argument
                        ' bytes }.
                        tagc.CONTEUDO = tagc.BER
                        tagc.EXTERNO = Nothing
                        tagc.TAG = 161
                        Return tagc.BER
                    End With
                Case ENUM_CHOICE.returnResult
                    Dim tagc As New ASN
                    With CType(lValue, returnResult)
                        ' Layout built here: [2] (0xA2) { INTEGER invokeId, SEQUENCE { INTEGER
                        ' opcode, result bytes } }. The opcode and result are packed first.
                        tagc.EXTERNO = .result
                        tagc.TAG = 2
                        tagc.TIPO = ASN.BER_UNIV_CODE.INTEGER_TAG_CODE
                        tagc.VALOR = .opcode
                        tagc.CONTEUDO = tagc.BER
                        ' Tag 48 is the universal constructed SEQUENCE (0x30). It wraps the opcode
                        ' element and the result that CONTEUDO now holds.
                        tagc.TAG = 48
                        ' EXTERNO is cleared before BER is read so that nothing trails the
                        ' SEQUENCE. Those bytes then become the tail behind the invokeId element.
                        tagc.EXTERNO = Nothing
                        tagc.EXTERNO = tagc.BER
                        tagc.TAG = 2
                        tagc.TIPO = ASN.BER_UNIV_CODE.INTEGER_TAG_CODE
                        tagc.VALOR = .invokeId
                        tagc.CONTEUDO = tagc.BER
                        tagc.EXTERNO = Nothing
                        ' The invokeId and the SEQUENCE become the content of the 162 wrapper,
                        ' with EXTERNO cleared again so the output ends there.
                        tagc.TAG = 162
                        Return tagc.BER
                    End With
                ' Only invoke and returnResult are serialized. Any other lChoice, including
                ' returnError and reject, falls through to the Return Nothing below.
                Case 163
                Case 164

            End Select
            Return Nothing
        End Get
        Set(ByVal value As Byte())
            Dim tag As New ASN
            ' Parses the outermost element of the input. Its tag selects the alternative and a new
            ' payload object. A tag outside 161–164 leaves lChoice and lValue as they were.
            tag.BER = value

            Select Case tag.TAG
                Case 161
                    lChoice = ENUM_CHOICE.invoke
                    lValue = New Invoke
                    With CType(lValue, Invoke)
                        ' Descends into the outer content, where the first element should be the
                        ' INTEGER invokeId. If its tag is not 2, invokeId stays 0.
                        tag.BER = tag.CONTEUDO
                        If tag.TAG = 2 Then
                            tag.TIPO = ASN.BER_UNIV_CODE.INTEGER_TAG_CODE
                            .invokeId = tag.VALOR
                        End If
                        ' Reloading from EXTERNO moves to the next sibling element, where the
                        ' opcode INTEGER is expected.
                        tag.BER = tag.EXTERNO
                        If tag.TAG = 2 Then
                            tag.TIPO = ASN.BER_UNIV_CODE.INTEGER_TAG_CODE
                            .opcode = tag.VALOR
                        End If
                        ' Whatever follows the opcode is kept undecoded as raw bytes in argument,
                        ' which mirrors how the getter appends argument.
                        .argument = tag.EXTERNO
                    End With
                Case 162
                    lChoice = ENUM_CHOICE.returnResult
                    lValue = New returnResult
                    With CType(lValue, returnResult)
                        ' Mirrors the getter's returnResult layout: invokeId first, then a
                        ' SEQUENCE holding the opcode and the result bytes.
                        tag.BER = tag.CONTEUDO
                        If tag.TAG = 2 Then
                            tag.TIPO = ASN.BER_UNIV_CODE.INTEGER_TAG_CODE
                            .invokeId = tag.VALOR
                        End If
                        tag.BER = tag.EXTERNO
                        ' Only a SEQUENCE (48) is opened to read the opcode from its first
                        ' element. Otherwise opcode stays 0 and result takes whatever trails that
                        ' second element.
                        If tag.TAG = 48 Then
                            tag.BER = tag.CONTEUDO
                            tag.TIPO = ASN.BER_UNIV_CODE.INTEGER_TAG_CODE
                            .opcode = tag.VALOR
                        End If
                        ' Depending on the branch above, result is the tail inside the SEQUENCE or
                        ' the tail after the second element.
                        .result = tag.EXTERNO
                    End With
                Case 163
                    lChoice = ENUM_CHOICE.returnError
                    lValue = New returnError
                    With CType(lValue, returnError)
                        ' Same start as the other alternatives: descend into the content and read
                        ' the leading INTEGER invokeId if tag 2 is present.
                        tag.BER = tag.CONTEUDO
                        If tag.TAG = 2 Then
                            tag.TIPO = ASN.BER_UNIV_CODE.INTEGER_TAG_CODE
                            .invokeId = tag.VALOR
                        End If
                        tag.BER = tag.EXTERNO
                        ' When the element after invokeId is an INTEGER, the code steps past it
                        ' and checks the next tag. 129 ([1] primitive, 0x81) records an
                        ' operational error code and 130 ([2] primitive, 0x82) a
                        ' state-incompatibility value, and each moves on to the following element.
                        If tag.TAG = 2 Then
                            tag.TIPO = ASN.BER_UNIV_CODE.INTEGER_TAG_CODE
                            tag.BER = tag.EXTERNO
                            If tag.TAG = 129 Then
                                ' Example: a value of 12 under tag 129 sets CHOICE to
                                ' operationalErrors and errorcode to
                                ' Operations.invalidCSTADeviceIdentifier.
                                .CHOICE = returnError.enum_choice.operationalErrors
                                .errorcode = tag.VALOR
                                tag.BER = tag.EXTERNO
                            End If
                            If tag.TAG = 130 Then
                                Dim erro As StateIncompatibility = tag.VALOR
                                .CHOICE = returnError.enum_choice.stateErrors
                                .StateIncompatibility = tag.VALOR
                                tag.BER = tag.EXTERNO
                            End If
                        End If
                        ' A following [0] (160) or [2] (162) constructed element carries a
                        ' parameter. Assigning it through the property also fills descricao from
                        ' operatonsErrors, and the cursor then moves past the element.
                        If tag.TAG = 160 Then
                            tag.BER = tag.CONTEUDO
                            .parameter = tag.VALOR
                            tag.BER = tag.EXTERNO
                        End If
                        If tag.TAG = 162 Then
                            tag.BER = tag.CONTEUDO
                            .parameter = tag.VALOR
                            tag.BER = tag.EXTERNO
                        End If
                        If tag.TAG = 10 Then
                        End If

                    End With
                Case 164
                    lChoice = ENUM_CHOICE.reject
                    lValue = New reject
                    With CType(lValue, reject)
                        tag.BER = tag.CONTEUDO
                        If tag.TAG = 2 Then
                            tag.TIPO = ASN.BER_UNIV_CODE.INTEGER_TAG_CODE
                            .invokeId = tag.VALOR
                        End If
                        ' The tag of the element after invokeId names the problem family: 128
                        ' general, 129 invoke, 130 returnResult and 131 returnError, the context
                        ' tags [0]–[3] in primitive form. Any other tag leaves CHOICE Nothing.
                        tag.BER = tag.EXTERNO
                        Select Case tag.TAG
                            Case 128
                                .CHOICE = "general"
                            Case 129
                                .CHOICE = "invoke"
                                ' Only invoke problems are decoded further. VALOR 0–7 maps to a
                                ' name, and any other value leaves InvokeProblem Nothing. For
                                ' example, A4 { INTEGER invokeId, 81 with value 1 } yields CHOICE
                                ' "invoke" and InvokeProblem "unrecognisedOperation".
                                Select Case tag.VALOR
                                    Case 0
                                        .InvokeProblem = "duplicateInvocation"
                                    Case 1
                                        .InvokeProblem = "unrecognisedOperation"
                                    Case 2
                                        .InvokeProblem = "mistypedArgument"
                                    Case 3
                                        .InvokeProblem = "resourceLimitation"
                                    Case 4
                                        .InvokeProblem = "releaseInProgress"
                                    Case 5
                                        .InvokeProblem = "unrecognisedLinkedId"
                                    Case 6
                                        .InvokeProblem = "linkedResponseUnexpected"
                                    Case 7
                                        .InvokeProblem = "unexpectedLinkedOperation"
                                End Select
                            Case 130
                                .CHOICE = "returnResult"
                            Case 131
                                .CHOICE = "returnError"
                        End Select
                    End With
            End Select
        End Set
    End Property
    ''' <summary>
    ''' Holds an Invoke, returnResult, returnError or reject matching lChoice, or Nothing before any
    ''' choice is made.
    ''' </summary>
    Private lValue As Object
    ''' <summary>
    ''' Read-only, so the payload object can be replaced only through CHOICE or BER. Its fields stay
    ''' writable, which is how a caller fills an invoke before reading BER.
    ''' </summary>
    Public ReadOnly Property VALOR() As Object
        Get
            Return lValue
        End Get
    End Property
    ''' <summary>
    ''' Fields of an invoke PDU. argument holds the encoded bytes that follow the opcode and passes
    ''' through both directions unparsed.
    ''' </summary>
    Public Class Invoke
        Private linvokeId As Integer
        Private lopcode As Integer
        Private largument() As Byte
        Public Property invokeId() As Integer
            Get
                Return linvokeId
            End Get
            Set(ByVal value As Integer)
                linvokeId = value
            End Set
        End Property
        Public Property opcode() As Integer
            Get
                Return lopcode
            End Get
            Set(ByVal value As Integer)
                lopcode = value
            End Set
        End Property
        Public Property argument() As Byte()
            Get
                Return largument
            End Get
            Set(ByVal value As Byte())
                largument = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Same shape as Invoke, except that result holds the bytes after the opcode inside the
    ''' SEQUENCE.
    ''' </summary>
    Public Class returnResult
        Private linvokeId As Integer
        Private lopcode As Integer
        Private lresult() As Byte
        Public Property invokeId() As Integer
            Get
                Return linvokeId
            End Get
            Set(ByVal value As Integer)
                linvokeId = value
            End Set
        End Property
        Public Property opcode() As Integer
            Get
                Return lopcode
            End Get
            Set(ByVal value As Integer)
                lopcode = value
            End Set
        End Property
        Public Property result() As Byte()
            Get
                Return lresult
            End Get
            Set(ByVal value As Byte())
                lresult = value
            End Set
        End Property
    End Class
    ''' <summary>
    ''' Each instance builds its own code-to-name table in New, and parameter is the only member
    ''' that writes descricao.
    ''' </summary>
    Public Class returnError
        ''' <summary>
        ''' Filled in New. The parameter setter reads it, so it has to exist before parameter is
        ''' assigned.
        ''' </summary>
        Public operatonsErrors As Dictionary(Of Integer, String)
        Private linvokeId As Integer
        ''' <summary>
        ''' Typed as Operations, but the decoder stores whatever integer arrives. Codes outside 1–27
        ''' have no enum name.
        ''' </summary>
        Private lopcode As Operations
        Private lStateIncompatibility As StateIncompatibility
        Private lparameter As Integer
        Private ldescricao As String
        ''' <summary>
        ''' Nothing until parameter is set.
        ''' </summary>
        Public ReadOnly Property descricao() As String
            Get
                Return ldescricao
            End Get
        End Property
        Private lchoice As enum_choice
        Public Property CHOICE() As enum_choice
            Get
                Return lchoice
            End Get
            Set(ByVal value As enum_choice)
                lchoice = value
            End Set
        End Property
        ''' <summary>
        ''' Numbered from 1, so operationalErrors is 1 and stateErrors is 2. The BER decoder assigns
        ''' only these two.
        ''' </summary>
        Enum enum_choice
            operationalErrors = 1
            stateErrors
            systemResourceErrors
            subscribedResourceAvailabilityErrors
            performanceErrors
            securityErrors
            unspecifiedErrors
            nonStandardErrors
        End Enum
        ''' <summary>
        ''' Looks the new value up in operatonsErrors. For example, 31 gives descricao
        ''' "invalidParameterValue" and 14 gives "invalidDestination".
        ''' </summary>
        Public Property parameter() As Integer
            Get
                Return lparameter
            End Get
            Set(ByVal value As Integer)
                lparameter = value
                ' A code with no entry in the table leaves descricao as Nothing.
                If Not operatonsErrors.TryGetValue(lparameter, ldescricao) Then
                    ldescricao = Nothing
                End If
            End Set
        End Property

        Public Property invokeId() As Integer
            Get
                Return linvokeId
            End Get
            Set(ByVal value As Integer)
                linvokeId = value
            End Set
        End Property
        Public Property errorcode() As Operations
            Get
                Return lopcode
            End Get
            Set(ByVal value As Operations)
                lopcode = value

            End Set
        End Property
        Public Property StateIncompatibility() As StateIncompatibility
            Get
                Return lStateIncompatibility
            End Get
            Set(ByVal value As StateIncompatibility)
                lStateIncompatibility = value
            End Set
        End Property

        ''' <summary>
        ''' Fills the lookup that parameter uses. Dictionary.Add throws ArgumentException on a
        ''' repeated key, so any new entry needs a code not already added here.
        ''' </summary>
        Public Sub New()
            operatonsErrors = New Dictionary(Of Integer, String)
            operatonsErrors.Clear()
            operatonsErrors.Add(1, "Generic")
            operatonsErrors.Add(29, "atLeastOneConditionalParameterNotProvided")
            operatonsErrors.Add(30, "eatureAlreadySet")
            operatonsErrors.Add(25, "invalidMsgID")
            operatonsErrors.Add(31, "invalidParameterValue")
            operatonsErrors.Add(21, "invalidAccountCode")
            operatonsErrors.Add(32, "invalidAgentGroup")
            operatonsErrors.Add(33, "invalidAgentIdentifier")
            operatonsErrors.Add(34, "invalidAgentPassword")
            operatonsErrors.Add(35, "invalidAgentState")
            operatonsErrors.Add(36, "invalidAlertTime")
            operatonsErrors.Add(16, "invalidAllocationState")
            operatonsErrors.Add(22, "invalidAuthCode")
            operatonsErrors.Add(37, "invalidAutoAnswer")
            operatonsErrors.Add(38, "invalidBitRate")
            operatonsErrors.Add(39, "invalidButtonIdentifier")
            operatonsErrors.Add(42, "invalidCallType")
            operatonsErrors.Add(43, "invalidConnectionRate")
            operatonsErrors.Add(44, "invalidConsultPurpose")
            operatonsErrors.Add(20, "invalidCorrelatorData")
            operatonsErrors.Add(17, "invalidCrossRefID")
            operatonsErrors.Add(45, "invalidDelayTolerance")
            operatonsErrors.Add(14, "invalidDestination")
            operatonsErrors.Add(46, "invalidDestinationDetect")
            operatonsErrors.Add(47, "invalidDoNotDisturb")
            operatonsErrors.Add(48, " invalidEscapeCrossRefID")
            operatonsErrors.Add(15, " invalidFeature")
            operatonsErrors.Add(28, " invalidFile")
            operatonsErrors.Add(49, " invalidFlowLanmezoon")
            operatonsErrors.Add(7, " invalidForwardingDestination")
            operatonsErrors.Add(51, " invalidForwardingFlag")
            operatonsErrors.Add(52, " invalidForwardingType")
            operatonsErrors.Add(53, " invalidHookswitchType")
            operatonsErrors.Add(54, "invalidHookswitchComponent")
            operatonsErrors.Add(55, "invalidLampMode")
            operatonsErrors.Add(56, "invalidLampID")
            operatonsErrors.Add(57, "invalidMessageWaitingSetting")
            operatonsErrors.Add(58, "invalidMicrophoneGain")
            operatonsErrors.Add(59, "invalidMicrophoneMute")
            operatonsErrors.Add(60, "invalidMonitorCrossRefID")
            operatonsErrors.Add(61, "invalidMonitorFilter")
            operatonsErrors.Add(62, "invalidMonitorObject")
            operatonsErrors.Add(63, "invalidMonitorType")
            operatonsErrors.Add(64, "invalidNumberOFChannels")
            operatonsErrors.Add(65, "invalidParticipationType")
            operatonsErrors.Add(66, "invalidRemainRetry")
            operatonsErrors.Add(67, "invalidRingCount")
            operatonsErrors.Add(68, "invalidRingPattern")
            operatonsErrors.Add(69, "invalidRingVolume")
            operatonsErrors.Add(70, "invalidRouteingAlgorithm")
            operatonsErrors.Add(71, "invalidRouteingCrossRefID")
            operatonsErrors.Add(72, "invalidRouteRegistrationCrossRefID")
            operatonsErrors.Add(73, "invalidSpeakerVolume")
            operatonsErrors.Add(74, "invalidSpeakerMute")
            operatonsErrors.Add(75, "invalidSwitchingSubdomainCharsType")
            operatonsErrors.Add(18, "invalidObjectType")
            operatonsErrors.Add(76, "invalidActiveCallObject")
            operatonsErrors.Add(77, "invalidCalledDeviceObjectType")
            operatonsErrors.Add(78, "invalidCallingDeviceObjectType")
            operatonsErrors.Add(79, "invalidCallToBePickedUpObjectType")
            operatonsErrors.Add(80, "invalidCallToDivertObjectType")
            operatonsErrors.Add(81, "invalidCallToParkObjectType")
            operatonsErrors.Add(195, "invalidDestinationDeviceObject")
            operatonsErrors.Add(82, "invalidHeldCallObject")
            operatonsErrors.Add(83, "invalidMonitorObjectType")
            operatonsErrors.Add(84, "invalidParkToObjectType")
            operatonsErrors.Add(26, "messageIDRequired")
            operatonsErrors.Add(85, "notDifferentDevices")
            operatonsErrors.Add(86, "notSameDevice")
            operatonsErrors.Add(4, "objectNotKnown")
            operatonsErrors.Add(11, "invalidCallID")
            operatonsErrors.Add(87, "invalidActiveCallID")
            operatonsErrors.Add(88, "invalidHeldCallID")
            operatonsErrors.Add(13, "invalidConnectionID")
            operatonsErrors.Add(89, "invalidActiveConnectionID")
            operatonsErrors.Add(90, "invalidHeldConnectionID")
            operatonsErrors.Add(12, "invalidDeviceID")
            operatonsErrors.Add(91, "invalidActiveDeviceID")
            operatonsErrors.Add(6, "invalidCalledDeviceID")
            operatonsErrors.Add(5, "invalidCallingDeviceID")
            operatonsErrors.Add(92, "invalidCallToParkDeviceID")
            operatonsErrors.Add(93, "invalidDestinationDeviceID")
            operatonsErrors.Add(94, "invalidDivertingDeviceID")
            operatonsErrors.Add(95, "invalidHeldDeviceID")
            operatonsErrors.Add(96, "invalidParkToDeviceID")
            operatonsErrors.Add(97, "invalidPickUpDeviceID")
            operatonsErrors.Add(98, "parameterNotSupported")
            operatonsErrors.Add(99, "accountCodeNotSupported")
            operatonsErrors.Add(100, "agentGroupNotSupported")
            operatonsErrors.Add(101, "agentPasswordNotSupported")
            operatonsErrors.Add(102, "agentStateNotSupported")
            operatonsErrors.Add(103, "alertTimeNotSupported")
            operatonsErrors.Add(104, "allocationNotSupported")
            operatonsErrors.Add(105, "authorisationCodeNotSupported")
            operatonsErrors.Add(106, "autoAnswerNotSupported")
            operatonsErrors.Add(107, "bitRateNotSupported")
            operatonsErrors.Add(108, "buttonNotSupported")
            operatonsErrors.Add(109, "callTypeNotSupported")
            operatonsErrors.Add(110, "charactersToSendNotSupported")
            operatonsErrors.Add(111, "connectionRateNotSupported")
            operatonsErrors.Add(112, "connectionReservationNotSupported")
            operatonsErrors.Add(113, "consultPurposeNotSupported")
            operatonsErrors.Add(114, "correlatorDataNotSupported")
            operatonsErrors.Add(115, "delayToleranceNotSupported")
            operatonsErrors.Add(116, "destinationDetectNotSupported")
            operatonsErrors.Add(117, "digitModeNotSupported")
            operatonsErrors.Add(118, "errorValueNotSupported")
            operatonsErrors.Add(119, "flowLanmezoonNotSupported")
            operatonsErrors.Add(120, "forwardingDestinationNotSupported")
            operatonsErrors.Add(121, "lampNotSupported")
            operatonsErrors.Add(122, "monitorTypeNotSupported")
            operatonsErrors.Add(123, "numberOfChannelsNotSupported")
            operatonsErrors.Add(124, "parameterTypeNotSupported")
            operatonsErrors.Add(125, "priorityNotSupported")
            operatonsErrors.Add(126, "privateDataNotSupported")
            operatonsErrors.Add(127, "pulseDurationNotSupported")
            operatonsErrors.Add(128, "pulseRateNotSupported")
            operatonsErrors.Add(129, "pulseRateNotSupported")
            operatonsErrors.Add(130, "ringCountNotSupported")
            operatonsErrors.Add(131, "routeUsedNotSupported")
            operatonsErrors.Add(132, "securityNotSupported")
            operatonsErrors.Add(133, "swSubdomainCCIETypeNotSupported")
            operatonsErrors.Add(134, "toneDurationNotSupported")
            operatonsErrors.Add(135, "sysStatRegIDNotSupported")
            operatonsErrors.Add(136, "userDataNotSupported")
            operatonsErrors.Add(8, "privilegeViolationSpecifiedDevice")
            operatonsErrors.Add(137, "privilegeViolationActiveDevice")
            operatonsErrors.Add(9, "privilegeViolationCalledDevice")
            operatonsErrors.Add(10, "privilegeViolationCallingDevice")
            operatonsErrors.Add(138, "privilegeViolationCallToParkDevice")
            operatonsErrors.Add(139, "privilegeViolationDestinationDevice")
            operatonsErrors.Add(140, "privilegeViolationOnDivertingDevice")
            operatonsErrors.Add(141, "privilegeViolationHeldDevice")
            operatonsErrors.Add(142, "privilegeViolationOnParkToDevice")
            operatonsErrors.Add(143, "privilegeViolationPickUpDevice")
            operatonsErrors.Add(144, "routeingTimerExpired")
            operatonsErrors.Add(2, "requestIncompatibleWithObject")
            operatonsErrors.Add(145, "requestIncompatibleWithConnection")
            operatonsErrors.Add(146, "requestIncompatibleWithActiveConnection")
            operatonsErrors.Add(147, "requestIncompatibleWithHeldConnection")
            operatonsErrors.Add(148, "requestIncompatibleWithDevice")
            operatonsErrors.Add(24, "requestIncompatibleWithCalledDevice")
            operatonsErrors.Add(23, "requestIncompatibleWithCallingDevice")
            operatonsErrors.Add(149, "requestIncompatibleWithSubjectDevice")
            operatonsErrors.Add(150, "requestIncompatibleWithActiveDevice")
            operatonsErrors.Add(151, "requestIncompatibleWithCallToParkDevice")
            operatonsErrors.Add(152, "requestIncompatibleWithDestinationDevice")
            operatonsErrors.Add(153, "requestIncompatibleWithDivertingDevice")
            operatonsErrors.Add(154, "requestIncompatibleWithHeldDevice")
            operatonsErrors.Add(27, "requestIncompatibleWithMedia")
            operatonsErrors.Add(155, "requestIncompatibleWithParkToDevice")
            operatonsErrors.Add(156, "requestIncompatibleWithPickupDevice")
            operatonsErrors.Add(50, "serviceNotSupported")
            operatonsErrors.Add(19, "securityViolation")
            operatonsErrors.Add(3, "valueOutOfRange")
            operatonsErrors.Add(157, "agentStateOutOfRange")
            operatonsErrors.Add(158, "alertTimeOutOfRange")
            operatonsErrors.Add(159, "allocationOutOfRange")
            operatonsErrors.Add(160, "autoAnswerOutOfRange")
            operatonsErrors.Add(161, "bitRateOutOfRange")
            operatonsErrors.Add(162, "callTypeOutOfRange")
            operatonsErrors.Add(163, "connectionRateOutOfRange")
            operatonsErrors.Add(164, "connectionReservoationOutOfRange")
            operatonsErrors.Add(165, "consultPurposeOutOfRange")
            operatonsErrors.Add(166, "correlatorDataOutOfRange")
            operatonsErrors.Add(167, "delayToleranceOutOfRange")
            operatonsErrors.Add(168, "destinationDetectOutOfRange")
            operatonsErrors.Add(169, "digitModeOutOfRange")
            operatonsErrors.Add(170, "doNotDisturbOutOfRange")
            operatonsErrors.Add(171, "flowLanmezoonOutOfRange")
            operatonsErrors.Add(172, "forwardingFlagOutOfRange")
            operatonsErrors.Add(173, "forwardingTypeOutOfRange")
            operatonsErrors.Add(174, "hookswitchComponentOutOfRange")
            operatonsErrors.Add(175, "hookswitchTypeOutOfRange")
            operatonsErrors.Add(176, "lampModeOutOfRange")
            operatonsErrors.Add(177, "messageWaitingSettingOutOfRange")
            operatonsErrors.Add(178, "micGainOutOfRange")
            operatonsErrors.Add(179, "micMuteOutOfRange")
            operatonsErrors.Add(180, "monitorTypeOutOfRange")
            operatonsErrors.Add(181, "numberOfChannelsOutOfRange")
            operatonsErrors.Add(182, "participationTypeOutOfRange")
            operatonsErrors.Add(183, "pulseDurationOutOfRange")
            operatonsErrors.Add(184, "pulseRateOutOfRange")
            operatonsErrors.Add(185, "ringCountOutOfRange")
            operatonsErrors.Add(186, "ringPatternOutOfRange")
            operatonsErrors.Add(187, "ringVolumnOutOfRange")
            operatonsErrors.Add(188, "routeingAlgorithmOutOfRange")
            operatonsErrors.Add(189, "speakerMuteOutOfRange")
            operatonsErrors.Add(190, "speakerVolumeOutOfRange")
            operatonsErrors.Add(191, "switchingCcittTypeOutOfRange")
            operatonsErrors.Add(192, "systemStatusOutOfRange")
            operatonsErrors.Add(193, "toneCharacterOutOfRange")
            operatonsErrors.Add(194, "toneDurationOutOfRange")
        End Sub
    End Class
    ''' <summary>
    ''' CHOICE and InvokeProblem are plain strings written by the BER decoder. Both stay Nothing
    ''' when the problem tag or value is not recognized.
    ''' </summary>
    Public Class reject
        Private linvokeId As Integer
        Public Property InvokeProblem() As String
        Public Property CHOICE() As String
        Public Property invokeId() As Integer
            Get
                Return linvokeId
            End Get
            Set(ByVal value As Integer)
                linvokeId = value
            End Set
        End Property
    End Class
    ''' <summary>
    ''' Starts at 1, so a new ROSE, whose lChoice is 0, matches none of these.
    ''' </summary>
    Public Enum ENUM_CHOICE
        invoke = 1
        returnResult
        returnError
        reject
    End Enum
    ''' <summary>
    ''' Numbered 1–27 in declaration order. Each value lines up with the same key in
    ''' operatonsErrors; for example, 12 is invalidCSTADeviceIdentifier here and "invalidDeviceID"
    ''' there.
    ''' </summary>
    Public Enum Operations
        generic = 1
        requestIncompatibleWithObject
        valueOutOfRange
        objectNotKnown
        invalidCallingDevice
        invalidCalledDevice
        invalidForwardingDestination
        privilegeViolationOnSpecifiedDevice
        privilegeViolationOnCalledDevice
        privilegeViolationOnCallingDevice
        invalidCSTACallIdentifier
        invalidCSTADeviceIdentifier
        invalidCSTAConnectionIdentifier
        invalidDestination
        invalidFeature
        invalidAllocationState
        invalidCrossRefID
        invalidObjectType
        securityViolation
        invalidCSTAApplicationCorrelator
        invalidAccountCode
        invalidAuthorisationCode
        requestIncompatibleWithCallingDevice
        requestIncompatibleWithCalledDevice
        invalidMessageIdentifier
        messageIdentifierRequired
        mediaIncompatible
    End Enum
    ''' <summary>
    ''' Numbered 1–14 in declaration order, so for example noActiveCall is 4. The decoder fills it
    ''' from a [2] primitive value in a returnError.
    ''' </summary>
    Public Enum StateIncompatibility
        generic = 1
        invalidObjectState
        invalidConnectionID
        noActiveCall
        noHeldCall
        noCallToClear
        noConnectionToClear
        noCallToAnswer
        noCallToComplete
        notAbleToPlay
        notAbleToResume
        endOfMessage
        beginingOfMessage
        messageSuspended
    End Enum

End Class
