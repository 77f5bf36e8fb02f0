' Builds and decodes ROSE messages encoded in ASN.1 BER that are exchanged with the switch over a
' socket. Request builders such as MakeCall, HoldCall or MonitorStart nest device and connection
' identifiers, load them into the shared lRose object as an invoke with the current intInvokeId
' and an opcode, and return the encoded bytes. SendData sends those bytes and advances
' intInvokeId. RecebeDadosCentral splits incoming length-prefixed frames, queues invokes in
' colEventos for ProcessaEventos and returns other frames to RespostaDadosCentral. SnapshotDevice
' and SnapShotResult share SnapShotInvokedDevice so that a snapshot reply can be traced back to
' its device.
Imports System.Data.SqlClient
Imports System.Net.Sockets
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.Data.OleDb

Partial Public Class clsDraravo

    ''' <summary>
    ''' Maps each DeviceTypeCallazo value to its display text; any value not listed in the Select
    ''' returns an empty string.
    ''' </summary>
    Private Function TypeCallaZo(ByVal Type As DeviceTypeCallazo) As String
        Select Case Type
            Case DeviceTypeCallazo.Ramal
                Return "Ramal"
            Case DeviceTypeCallazo.TroncoAnalógico
                Return "TroncoAnalógico"
            Case DeviceTypeCallazo.TroncoDigital
                Return "TroncoDigital"
            Case DeviceTypeCallazo.Porteiro
                Return "Porteiro"
            Case DeviceTypeCallazo.Correio
                Return "Correio"
            Case DeviceTypeCallazo.Estacionamento
                Return "Estacionamento"
            Case DeviceTypeCallazo.TroncoVoip
                Return "TroncoVoip"
            Case DeviceTypeCallazo.RamalDigital
                Return " RamalDigital "
            Case DeviceTypeCallazo.Grupo
                Return "Grupo"
            Case DeviceTypeCallazo.Modem
                Return "Modem "
            Case DeviceTypeCallazo.Generico
                Return " Generico "
            Case Else
                Return ""
        End Select


    End Function
    ''' <summary>
    ''' Decodes a device-list reply into a Collection of DeviceCallazo records, reading each
    ''' record's type, name, active flag and id.
    ''' </summary>
    Private Function SetCallazoFeatureResult(ByVal Externo() As Byte) As Collection
        Dim IAsn As New ASN
        Dim callazoDevice As DeviceCallazo
        Dim lista As New Collection
        Dim D As String

        Dim lisData As String = ""

        IAsn.BER = Externo

        ' Wrapper tags are peeled in this fixed order, each only when the current tag matches, so
        ' a reply without one of these wrappers just skips that step.
        If IAsn.TAG = 126 Then IAsn.BER = IAsn.CONTEUDO
        If IAsn.TAG = 161 Then IAsn.BER = IAsn.CONTEUDO
        If IAsn.TAG = 48 Then IAsn.BER = IAsn.CONTEUDO
        ' Tag 6 is an OBJECT IDENTIFIER; it is stepped over through EXTERNO to reach the element
        ' after it, not entered.
        If IAsn.TAG = 6 Then IAsn.BER = IAsn.EXTERNO
        If IAsn.TAG = 168 Then IAsn.BER = IAsn.CONTEUDO
        If IAsn.TAG = 161 Then IAsn.BER = IAsn.CONTEUDO
        If IAsn.TAG = 160 Then IAsn.BER = IAsn.CONTEUDO

        lisData = lisData + "active" & vbTab & "deviceId" & vbTab & "deviceName" & vbTab & "deviceType" & vbCrLf

        ' Each record is a SEQUENCE (tag 48). Externo is first set to the bytes after the record,
        ' so the reader can return there. Fields are read only when present, in the order
        ' ENUMERATED type (10), IA5String name (22), BOOLEAN active (1), INTEGER id (2).
        While IAsn.TAG = 48 'Sequance
            Externo = IAsn.EXTERNO
            IAsn.BER = IAsn.CONTEUDO
            If IAsn.TAG = 10 Then
                ' An ENUMERATED value has the same content octets as an INTEGER, so the integer
                ' decoder is used for the device type.
                IAsn.TIPO = ASN.BER_UNIV_CODE.INTEGER_TAG_CODE
                callazoDevice.deviceType = IAsn.VALOR
                IAsn.BER = IAsn.EXTERNO
            End If
            If IAsn.TAG = 22 Then
                IAsn.TIPO = ASN.BER_UNIV_CODE.IA5STRING_TAG_CODE
                callazoDevice.deviceName = IAsn.VALOR
                IAsn.BER = IAsn.EXTERNO
            End If
            If IAsn.TAG = 1 Then
                IAsn.TIPO = ASN.BER_UNIV_CODE.BOOLEAN_TAG_CODE
                callazoDevice.active = IAsn.VALOR
                IAsn.BER = IAsn.EXTERNO
                If callazoDevice.active = False Then
                    D = ""
                End If
            End If
            If IAsn.TAG = 2 Then
                IAsn.TIPO = ASN.BER_UNIV_CODE.INTEGER_TAG_CODE
                callazoDevice.deviceId = IAsn.VALOR
                ' When the id is read, the reader jumps back to the saved bytes after the record;
                ' the loop stops once the next element is not a SEQUENCE.
                IAsn.BER = Externo
            End If
            lista.Add(callazoDevice)
        End While
        Return lista
    End Function


    ''' <summary>
    ''' Decodes a snapshot reply and returns the connection state as text, or an empty string when
    ''' no known state element is found. id is the invoke id as text, the key that SnapshotDevice
    ''' stored in SnapShotInvokedDevice. CallID and Device are read into snapshot, but only
    ''' localCallState leaves the method.
    ''' </summary>
    Public Function SnapShotResult(ByVal Externo() As Byte, ByVal id As String) As String

        Dim ConnId As New ConnectionId
        Dim IAsn As New ASN
        Dim snapshot As SnapShotData

        Dim localCallState As LocalConnectionState
        Dim deviceSimpleConnectionState As SimpleCallState

        snapshot.localCallState = ""

        IAsn.BER = Externo

        ' Expected nesting is tag 118, then SEQUENCE (48), then an optional connection id (107), a
        ' local state under [0] (160, then 78) and a simple call state (129). Each level is
        ' entered only when its tag matches.
        If IAsn.TAG = 118 Then
            IAsn.BER = IAsn.CONTEUDO
            If IAsn.TAG = 48 Then
                IAsn.BER = IAsn.CONTEUDO
                If IAsn.TAG = 107 Then
                    ' ConnectionId decodes from the current position; IAsn then moves past it with
                    ' EXTERNO to the next element.
                    ConnId.BER = IAsn.BER
                    snapshot.CallID = ConnId.Call
                    snapshot.Device = ConnId.StaticID.VALOR
                    IAsn.BER = IAsn.EXTERNO
                End If
                If IAsn.TAG = 160 Then
                    IAsn.BER = IAsn.CONTEUDO
                    If IAsn.TAG = 78 Then
                        IAsn.TIPO = ASN.BER_UNIV_CODE.INTEGER_TAG_CODE
                        ' The tag 78 content is decoded as an integer and cast. A value that none
                        ' of the cases below match leaves localCallState empty.
                        localCallState = CType(IAsn.VALOR, LocalConnectionState)
                        Select Case localCallState
                            Case LocalConnectionState.connectionAlerting
                                snapshot.localCallState = "alerting"
                            Case LocalConnectionState.connectionConnected
                                snapshot.localCallState = "connect"
                            Case LocalConnectionState.connectionFailed
                                snapshot.localCallState = "fail"
                                ' On a failed connection, if this invoke id has a stored device
                                ' that is not empty, a ClearConnection for that device with an
                                ' empty call id is sent at once through EnviaDadosCentral.
                                If SnapShotInvokedDevice.Contains(id) Then
                                    If SnapShotInvokedDevice.Item(id) <> "" Then
                                        EnviaDadosCentral(ClearConnection(SnapShotInvokedDevice.Item(id), ""))
                                    End If
                                End If
                            Case LocalConnectionState.connectionHeld
                                snapshot.localCallState = "hold"
                            Case LocalConnectionState.connectionInitiated
                                snapshot.localCallState = "initiate"
                            Case LocalConnectionState.connectionNull
                                snapshot.localCallState = "null"
                            Case LocalConnectionState.connectionQueued
                                snapshot.localCallState = "queued"
                        End Select

                    End If
                End If
                ' When a simple call state element (129) is present, its text replaces any state
                ' set from tag 78.
                If IAsn.TAG = 129 Then
                    IAsn.TIPO = ASN.BER_UNIV_CODE.INTEGER_TAG_CODE
                    deviceSimpleConnectionState = CType(IAsn.VALOR, SimpleCallState)
                    Select Case deviceSimpleConnectionState ' 'Status de conexao Talvez seja melhor query CR-18
                        Case SimpleCallState.callNull
                            snapshot.localCallState = "null-null"
                        Case SimpleCallState.callPending
                            snapshot.localCallState = "null-initiate"
                        Case SimpleCallState.callOriginated
                            snapshot.localCallState = " null-connect"
                        Case SimpleCallState.callDelivered
                            snapshot.localCallState = "alerting-connect"
                        Case SimpleCallState.callDeliveredHeld
                            snapshot.localCallState = " alerting-held"
                        Case SimpleCallState.callReceived
                            snapshot.localCallState = " connect-alerting"
                        Case SimpleCallState.callEstablished
                            snapshot.localCallState = " connect-connect"
                        Case SimpleCallState.callEstablishedHeld
                            snapshot.localCallState = "connected-held"
                        Case SimpleCallState.callReceivedOnHold
                            snapshot.localCallState = " held-alerting"
                        Case SimpleCallState.callEstablishedOnHold
                            snapshot.localCallState = " held-connect"
                        Case SimpleCallState.callQueued
                            snapshot.localCallState = "queued-connect"
                        Case SimpleCallState.callQueuedHeld
                            snapshot.localCallState = " queued-held"
                        Case SimpleCallState.callFailed
                            snapshot.localCallState = " failed-connect"
                        Case SimpleCallState.callFailedHeld
                            snapshot.localCallState = " failed-held"
                    End Select
                    IAsn.BER = IAsn.EXTERNO
                End If
                If IAsn.TAG = 48 Then
                    IAsn.BER = IAsn.CONTEUDO
                End If
            End If
        End If

        ' For example, a reply whose local state is connectionConnected and that has no 129
        ' element returns "connect".
        Return snapshot.localCallState

    End Function

    ''' <summary>
    ''' Builds a ClearConnection invoke (opcode 5). The argument is the connection id alone, with no
    ''' outer SEQUENCE, and the device is given as a dialing number. SnapShotResult calls this with
    ''' an empty call id.
    ''' </summary>
    Public Function ClearConnection(ByVal Device As String, ByVal ConnectionToBeCleared As String) As Byte()
        Dim Id As New ConnectionId

        Id.CHOICE = ConnectionId.ENUM_CHOICE.staticID
        Id.Call = ConnectionToBeCleared
        Id.StaticID.CHOICE = DeviceId.ENUM_CHOICE.dialingNumber
        Id.StaticID.VALOR = Device
        ' lRose is shared by the builders and by the reply decoders. Each call overwrites it, so
        ' the returned bytes must be taken before another build or decode.
        lRose.CHOICE = ROSE.ENUM_CHOICE.invoke    'ClearConnection Complete 5 Done 
        With CType(lRose.VALOR, ROSE.Invoke)
            .argument = Id.BER
            .invokeId = intInvokeId
            .opcode = 5

        End With

        Return lRose.BER

    End Function
    ''' <summary>
    ''' Builds a conference invoke (opcode 6) from a held connection and an active connection, both
    ''' identified by dialing number.
    ''' </summary>
    Public Function ConferenceCall(ByVal HeldDevice As String, ByVal HeldCallId As String, ByVal activeDevice As String, ByVal activeCallId As String) As Byte()

        Dim HeldConnection As New ConnectionId
        Dim ActiveConnection As New ConnectionId
        Dim IAsn As New ASN

        HeldConnection.CHOICE = ConnectionId.ENUM_CHOICE.staticID
        HeldConnection.Call = HeldCallId
        HeldConnection.StaticID.CHOICE = DeviceId.ENUM_CHOICE.dialingNumber
        HeldConnection.StaticID.VALOR = HeldDevice

        ActiveConnection.CHOICE = ConnectionId.ENUM_CHOICE.staticID
        ActiveConnection.Call = activeCallId
        ActiveConnection.StaticID.CHOICE = DeviceId.ENUM_CHOICE.dialingNumber
        ActiveConnection.StaticID.VALOR = activeDevice
        ' EXTERNO puts the active connection right after the held one inside the same container,
        ' which fixes the held-then-active order.
        HeldConnection.EXTERNO = ActiveConnection.BER

        IAsn.CONTEUDO = HeldConnection.BER
        ' The pair is wrapped in context tag [2] constructed (162), not in a SEQUENCE.
        IAsn.TAG = 162
        lRose.CHOICE = ROSE.ENUM_CHOICE.invoke    'Conference 6 Requester
        With CType(lRose.VALOR, ROSE.Invoke)
            .argument = IAsn.BER
            .invokeId = intInvokeId
            .opcode = 6

        End With

        Return lRose.BER

    End Function

    ''' <summary>
    ''' Builds a park invoke (opcode 18): a SEQUENCE of the connection id followed by a DeviceCall
    ''' tagged Subject that holds parkTo. Only the DeviceCall's VALOR and Tag are set here.
    ''' </summary>
    Public Function ParkCall(ByVal Device As String, ByVal callId As String, ByVal parkTo As String) As Byte()

        Dim conId As New ConnectionId
        Dim Invk As ROSE.Invoke
        Dim dCall As New DeviceCall
        Dim IAsn As New ASN

        conId.CHOICE = ConnectionId.ENUM_CHOICE.staticID
        conId.Call = callId
        conId.StaticID.CHOICE = DeviceId.ENUM_CHOICE.dialingNumber
        conId.StaticID.VALOR = Device

        dCall.DeviceIdentifier.VALOR = parkTo
        dCall.Tag = DeviceCall.ENUM_TAG.Subject

        conId.EXTERNO = dCall.BER

        IAsn.EXTERNO = Nothing
        IAsn.CONTEUDO = conId.BER
        IAsn.TAG = 48

        lRose.CHOICE = ROSE.ENUM_CHOICE.invoke    'ParkCall 18 Done 
        Invk = lRose.VALOR
        Invk.argument = IAsn.BER
        Invk.invokeId = intInvokeId
        Invk.opcode = 18

        Return lRose.BER

    End Function
    ''' <summary>
    ''' Builds a consultation invoke (opcode 7): a SEQUENCE of the existing connection followed by a
    ''' DeviceCall tagged called for the consulted device.
    ''' </summary>
    Public Function ConsultationCall(ByVal Device As String, ByVal callId As String, ByVal consultedDevice As String) As Byte()

        Dim conId As New ConnectionId
        Dim IAsn As New ASN
        Dim dCall As New DeviceCall

        conId.CHOICE = ConnectionId.ENUM_CHOICE.staticID
        conId.Call = callId
        conId.StaticID.CHOICE = DeviceId.ENUM_CHOICE.dialingNumber
        conId.StaticID.VALOR = Device

        dCall.DeviceIdentifier.VALOR = consultedDevice
        dCall.Tag = DeviceCall.ENUM_TAG.called

        conId.EXTERNO = dCall.BER

        IAsn.EXTERNO = Nothing
        IAsn.CONTEUDO = conId.BER
        IAsn.TAG = 48

        lRose.CHOICE = ROSE.ENUM_CHOICE.invoke          'Consult 7 Requester 
        With CType(lRose.VALOR, ROSE.Invoke)
            .argument = IAsn.BER
            .invokeId = intInvokeId
            .opcode = 7

        End With

        Return lRose.BER

    End Function

    ''' <summary>
    ''' Builds opcode 8 in one of two shapes. With pickup, the new destination is a bare DeviceId
    ''' after the connection, wrapped in [1] (0xA1). Otherwise it is a DeviceCall tagged called with
    ''' a dialing number, wrapped in [0] (160).
    ''' </summary>
    Public Function DivertCall(ByVal Device As String, ByVal CallId As String, ByVal newDestination As String, Optional ByVal pickup As Boolean = False) As Byte()

        Dim Connid As New ConnectionId
        Dim dStatic As DeviceId
        Dim IAsn As New ASN
        Dim dCall As DeviceCall

        Connid.CHOICE = ConnectionId.ENUM_CHOICE.staticID
        Connid.Call = CallId
        Connid.StaticID.CHOICE = DeviceId.ENUM_CHOICE.dialingNumber
        Connid.StaticID.VALOR = Device

        If pickup Then
            dStatic = New DeviceId
            dStatic.VALOR = newDestination
            Connid.EXTERNO = dStatic.BER
            IAsn.CONTEUDO = Connid.BER
            IAsn.TAG = &HA1

        Else
            dCall = New DeviceCall()
            dCall.DeviceIdentifier.VALOR = newDestination
            dCall.Tag = DeviceCall.ENUM_TAG.called
            dCall.CHOICE = DeviceCall.ENUM_CHOICE.deviceIdentifier
            dCall.DeviceIdentifier.CHOICE = DeviceId.ENUM_CHOICE.dialingNumber
            Connid.EXTERNO = dCall.BER
            IAsn.CONTEUDO = Connid.BER
            IAsn.TAG = 160

        End If

        ' The encoded [0] or [1] element becomes the content and the tag becomes 48, which gives
        ' SEQUENCE { [n] { connection, destination } }.
        IAsn.CONTEUDO = IAsn.BER
        IAsn.TAG = 48

        ' A separate ROSE instance is used here, so building a divert leaves the shared lRose as
        ' it was.
        Dim divertRose As New ROSE
        'Pick Up 8 Requester
        divertRose.CHOICE = ROSE.ENUM_CHOICE.invoke
        With CType(divertRose.VALOR, ROSE.Invoke)
            .argument = IAsn.BER
            .invokeId = intInvokeId
            .opcode = 8

        End With


        Return divertRose.BER

    End Function
    ''' <summary>
    ''' Builds an answer invoke (opcode 2) whose argument is the connection id alone, in the same
    ''' form as ClearConnection.
    ''' </summary>
    Public Function AnswerCall(ByVal Device As String, ByVal callToBeAnswered As String) As Byte()

        Dim cId As New ConnectionId

        cId.CHOICE = ConnectionId.ENUM_CHOICE.staticID
        cId.Call = callToBeAnswered
        cId.StaticID.CHOICE = DeviceId.ENUM_CHOICE.dialingNumber
        cId.StaticID.VALOR = Device

        lRose.CHOICE = ROSE.ENUM_CHOICE.invoke
        With CType(lRose.VALOR, ROSE.Invoke)
            .argument = cId.BER
            .invokeId = intInvokeId
            .opcode = 2

        End With
        Return lRose.BER
    End Function

    ''' <summary>
    ''' Builds a make-call invoke (opcode 10): a SEQUENCE of the calling DeviceId followed by a
    ''' DeviceCall tagged called. No call id is included.
    ''' </summary>
    Public Function MakeCall(ByVal CallingDevice As String, ByVal CalledDevice As String) As Byte()

        Dim IAsn As New ASN
        Dim dStatic As New DeviceId
        Dim dCall As New DeviceCall

        dStatic.VALOR = CallingDevice
        dCall.DeviceIdentifier.VALOR = CalledDevice
        dCall.Tag = DeviceCall.ENUM_TAG.called
        dCall.CHOICE = DeviceCall.ENUM_CHOICE.deviceIdentifier
        dCall.DeviceIdentifier.CHOICE = DeviceId.ENUM_CHOICE.dialingNumber
        dStatic.EXTERNO = dCall.BER
        IAsn.EXTERNO = Nothing
        IAsn.CONTEUDO = dStatic.BER
        IAsn.TAG = 48
        lRose.CHOICE = ROSE.ENUM_CHOICE.invoke    'Make 10 Requester
        With CType(lRose.VALOR, ROSE.Invoke)
            .argument = IAsn.BER
            .invokeId = intInvokeId
            .opcode = 10

        End With

        Return lRose.BER

    End Function


    ''' <summary>
    ''' Builds a hold invoke (opcode 9) with the connection id wrapped in a SEQUENCE.
    ''' </summary>
    Public Function HoldCall(ByVal Device As String, ByVal CallId As String) As Byte()

        Dim IAsn As New ASN
        Dim Connid As New ConnectionId

        Connid.Call = CallId
        Connid.CHOICE = ConnectionId.ENUM_CHOICE.staticID
        Connid.StaticID.VALOR = Device
        IAsn.EXTERNO = Nothing
        IAsn.CONTEUDO = Connid.BER
        IAsn.TAG = 48
        lRose.CHOICE = ROSE.ENUM_CHOICE.invoke    'Hold 9 Request
        With CType(lRose.VALOR, ROSE.Invoke)
            .argument = IAsn.BER
            .invokeId = intInvokeId
            .opcode = 9

        End With

        Return lRose.BER

    End Function


    ''' <summary>
    ''' Returns Nothing and builds nothing when Val(Num(Device)) is zero or negative, so callers
    ''' must check the result before SendData. Otherwise the device id, in the form chosen by
    ''' Choice, is followed by a fixed pre-encoded block and wrapped in a SEQUENCE under opcode 71.
    ''' </summary>
    Public Function MonitorStart(ByVal Device As String, Optional ByVal Choice As DeviceId.ENUM_CHOICE = DeviceId.ENUM_CHOICE.dialingNumber) As Byte()
        Dim tiras As New ASN

        Dim d As New DeviceId
        If Val(Num(Device)) <= 0& Then Return Nothing
        d.CHOICE = Choice
        d.VALOR = Device
        ' These bytes are the same for every device, so changing them changes every monitor
        ' request.
        d.EXTERNO = tiras.FromHex("30 18 80 03 02 00 01 81 02 00 00 82 02 02 01 83 02 06 0D 85 02 01 01 84 01 FF 0A 01 01")
        tiras.EXTERNO = Nothing
        tiras.CONTEUDO = d.BER
        tiras.TAG = 48
        lRose.CHOICE = ROSE.ENUM_CHOICE.invoke   'MonitorStart(Device) Request
        With CType(lRose.VALOR, ROSE.Invoke)
            .argument = tiras.BER
            .invokeId = intInvokeId
            .opcode = 71
        End With
        Return lRose.BER

    End Function

    ''' <summary>
    ''' Builds opcode 12: a SEQUENCE of the device id followed by the feature as ENUMERATED (10).
    ''' </summary>
    Public Function QueryDevice(ByVal Device As String, ByVal feature As QueryDeviceFeature) As Byte()

        Dim IAsn As New ASN
        Dim dStatic As New DeviceId
        Dim dCall As New DeviceCall

        dStatic.VALOR = Device
        dStatic.CHOICE = DeviceId.ENUM_CHOICE.dialingNumber

        IAsn.TIPO = ASN.BER_UNIV_CODE.INTEGER_TAG_CODE
        IAsn.TAG = 10
        IAsn.VALOR = feature
        dStatic.EXTERNO = IAsn.BER
        ' IAsn is reused for the outer SEQUENCE, so EXTERNO is cleared and CONTEUDO is replaced to
        ' keep the enum's state out of the wrapper.
        IAsn.EXTERNO = Nothing
        IAsn.CONTEUDO = dStatic.BER
        IAsn.TAG = 48
        lRose.CHOICE = ROSE.ENUM_CHOICE.invoke
        With CType(lRose.VALOR, ROSE.Invoke)
            .argument = IAsn.BER
            .invokeId = intInvokeId
            .opcode = 12

        End With

        Return lRose.BER

    End Function

    ''' <summary>
    ''' Encodes the status as ENUMERATED, then uses that encoding as its own content and retags it
    ''' 48. The opcode 52 argument is therefore SEQUENCE { ENUMERATED status }.
    ''' </summary>
    Public Function SystemStatus(ByVal Status As Enum_SystemStatus) As Byte()

        Dim IAsn As New ASN

        IAsn.EXTERNO = Nothing
        IAsn.TIPO = ASN.BER_UNIV_CODE.INTEGER_TAG_CODE
        IAsn.TAG = 10
        IAsn.VALOR = Status
        IAsn.CONTEUDO = IAsn.BER
        IAsn.TAG = 48

        lRose.CHOICE = ROSE.ENUM_CHOICE.invoke
        With CType(lRose.VALOR, ROSE.Invoke)
            .argument = IAsn.BER
            .invokeId = intInvokeId
            .opcode = 52

        End With

        Return lRose.BER

    End Function


    ''' <summary>
    ''' Builds opcode 14, with the connection id as the invoke argument.
    ''' </summary>
    Public Function RetrieveCall(ByVal Device As String, ByVal CallId As String) As Byte()

        Dim IAsn As New ASN
        Dim Connid As New ConnectionId

        Connid.Call = CallId
        Connid.CHOICE = ConnectionId.ENUM_CHOICE.staticID
        Connid.StaticID.VALOR = Device
        IAsn.EXTERNO = Nothing
        IAsn.CONTEUDO = Connid.BER
        IAsn.TAG = 48

        lRose.CHOICE = ROSE.ENUM_CHOICE.invoke
        With CType(lRose.VALOR, ROSE.Invoke)
            .argument = Connid.BER
            .invokeId = intInvokeId
            .opcode = 14

        End With
        Return lRose.BER

    End Function

    ''' <summary>
    ''' Builds a snapshot invoke (opcode 74) with the device id alone as the argument. The device is
    ''' stored under the current invoke id as key, which is how SnapShotResult finds it.
    ''' Collection.Add raises an error on a duplicate key, so SendData must advance intInvokeId
    ''' between two snapshot builds.
    ''' </summary>
    Public Function SnapshotDevice(ByVal Device As String) As Byte()

        Dim staticDevice As New DeviceId
        Dim invk As ROSE.Invoke

        staticDevice.CHOICE = DeviceId.ENUM_CHOICE.dialingNumber
        staticDevice.VALOR = Device

        lRose.CHOICE = ROSE.ENUM_CHOICE.invoke
        invk = lRose.VALOR
        invk.argument = staticDevice.BER
        invk.invokeId = intInvokeId
        invk.opcode = 74
        SnapShotInvokedDevice.Add(Device, CStr(intInvokeId))
        Return lRose.BER

    End Function

    ''' <summary>
    ''' Decodes an error reply into lRose and returns it as returnError, or Nothing when the decoded
    ''' value is another type. Along the way it resets the device tracked for that invoke id and
    ''' updates the device found by LocalizaMonitoStart.
    ''' </summary>
    Private Function RoseErro(ByVal Ber() As Byte) As ROSE.returnError
        Dim IAsn As New ASN
        Dim disp As clsDispositivo

        lRose.BER = Ber


        disp = Me.LocalizaInvokedID(lRose.VALOR.invokeId)
        ' The device that was waiting on the failed invoke goes back to crossref "00 00",
        ' CONNECTION_CLEARED and no pending invoke.
        If Not IsNothing(disp) Then
            disp.crossref = "00 00"
            disp.estado = EstadoRamal.CONNECTION_CLEARED
            disp.InvokedId = 0
        End If

        disp = Me.LocalizaMonitoStart()
        ' The device found by LocalizaMonitoStart is given the current intInvokeId.
        If Not IsNothing(disp) Then
            disp.InvokedId = intInvokeId
        End If

        ' When the failed invoke is the one held in InvokedId, its snapshot entry is removed and
        ' InvokedId is cleared, so no later reply is matched to it.
        If lRose.VALOR.invokeId = InvokedId Then

            If SnapShotInvokedDevice.Contains(lRose.VALOR.invokeId) Then
                SnapShotInvokedDevice.Remove(CStr(lRose.VALOR.invokeId))
            End If
            InvokedId = 0
        End If

        If TypeName(lRose.VALOR) = "returnError" Then
            Return lRose.VALOR
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Does the same invoke cleanup as RoseErro for a reject reply. Any exception during decoding
    ''' is caught and ignored, so steps after the failing one do not run.
    ''' </summary>
    Public Sub RoseReject(ByVal Ber() As Byte)
        Dim erro As ROSE.reject

        Try
            Dim IAsn As New ASN
            lRose.BER = Ber

            If lRose.VALOR.invokeId = InvokedId Then

                If SnapShotInvokedDevice.Contains(lRose.VALOR.invokeId) Then
                    SnapShotInvokedDevice.Remove(CStr(lRose.VALOR.invokeId))
                End If
                InvokedId = 0
            End If

            If TypeName(lRose.VALOR) = "reject" Then
                erro = lRose.VALOR
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Builds opcode 19: a SEQUENCE of the connection id followed by the digits as an IA5String
    ''' (22).
    ''' </summary>
    Public Function SendDTMFTones(ByVal Device As String, ByVal CallId As String, ByVal charactersToSend As String) As Byte()

        Dim iasnCharactrsToSend As ASN
        Dim Connid As New ConnectionId
        Dim I As New ASN

        Connid.CHOICE = ConnectionId.ENUM_CHOICE.staticID
        Connid.Call = CallId
        Connid.StaticID.CHOICE = DeviceId.ENUM_CHOICE.dialingNumber
        Connid.StaticID.VALOR = Device

        iasnCharactrsToSend = New ASN
        iasnCharactrsToSend.TIPO = ASN.BER_UNIV_CODE.IA5STRING_TAG_CODE
        iasnCharactrsToSend.TAG = 22
        iasnCharactrsToSend.VALOR = charactersToSend

        Connid.EXTERNO = iasnCharactrsToSend.BER

        I.EXTERNO = Nothing
        I.CONTEUDO = Connid.BER
        I.TAG = 48

        lRose.CHOICE = ROSE.ENUM_CHOICE.invoke    'Send DTMF Tones (Must use Feature ?) 19 Requester

        With CType(lRose.VALOR, ROSE.Invoke)

            .argument = I.BER
            .invokeId = intInvokeId
            .opcode = 19

        End With

        Return lRose.BER

    End Function

    ''' <summary>
    ''' Enters the outer element once and decodes its first inner element as an OCTET STRING,
    ''' returned as a String. No tag is checked first.
    ''' </summary>
    Public Function MonitorStartResult(ByVal Externo() As Byte) As String

        Dim tiras As New ASN

        tiras.BER = Externo
        tiras.BER = tiras.CONTEUDO
        tiras.TIPO = ASN.BER_UNIV_CODE.OCTETSTRING_TAG_CODE

        Return tiras.VALOR

    End Function
    ''' <summary>
    ''' Sends a fixed pre-encoded argument under opcode 51; only the invoke id changes from call to
    ''' call.
    ''' </summary>
    Public Function callazoData() As Byte()

        lRose.CHOICE = ROSE.ENUM_CHOICE.invoke 'callazo Info
        With CType(lRose.VALOR, ROSE.Invoke)
            .argument = Me.FromHex("30 14 A1 12 30 10 06 08 2B 06 01 04 01 81 CC 1A A8 04 A0 02 80 00")
            .invokeId = intInvokeId
            .opcode = 51
        End With
        Return lRose.BER

    End Function

    ''' <summary>
    ''' Drains colEventos from the front, passing each event frame to EventosCentral and then
    ''' removing it. Because of On Error Resume Next, an exception in EventosCentral still reaches
    ''' Remove(1), so a failing event is dropped instead of blocking the queue.
    ''' </summary>
    Public Sub ProcessaEventos()

        On Error Resume Next
        Do While (colEventos.Count > 0)
            EventosCentral(colEventos(1))
            colEventos.Remove(1)
        Loop
    End Sub

    ''' <summary>
    ''' Appends any ready socket bytes to colByte, then cuts whole frames off its front. Each frame
    ''' is a 2-byte big-endian length followed by the body. For the bytes 00 0A A1 ... the length is
    ''' 0*256+10 = 10, so once at least 12 bytes are buffered, 10 body bytes are taken and 12 are
    ''' removed. Bodies starting with 161 (a ROSE invoke) go to colEventos. Any other body becomes
    ''' the return value, so if several arrive together only the last one is returned.
    ''' </summary>
    Private Function RecebeDadosCentral() As Byte()

        ' Socket.Select waits at most 5000 microseconds, and UltimoEvento is updated whenever the
        ' socket was readable. If the third buffered byte is not 161, 162, 163, 164 or 97, the
        ' whole buffer is discarded. A partial frame stays in colByte until the next call.
        On Error GoTo L0

10:     Dim NO As Integer
20:     Dim Resultado() As Byte

30:     listCentral.Clear()
40:     listCentral.Add(Sock)
50:     Socket.Select(listCentral, Nothing, Nothing, 5000)

60:     If listCentral.Count > 0 Then
70:         Sock.ReceiveTimeout = 5000


80:         NO = Sock.Receive(Recvbyte)
90:         If NO > 0 Then
100:            For i = 0 To NO - 1
110:                colByte.Add(Recvbyte(i))
120:            Next
130:        End If

140:        UltimoEvento = Now()

150:    End If


        '  11/06/15 - Bloqueio do rack conexão está inativa, por exemplo.
160:    Dim Pos As Integer = 0
170:    Dim ByteRespostaCentral() As Byte = Nothing

180:    If colByte.Count > 3 Then
190:        Pos = colByte(0) * 256 + colByte(1)

200:        If colByte(2) <> 161 And colByte(2) <> 162 And colByte(2) <> 163 And colByte(2) <> 164 And colByte(2) <> 97 Then
210:            colByte.Clear()
220:            Pos = 0
230:        End If

240:    End If
250:    Do While colByte.Count > 3 And Pos <= colByte.Count - 2

260:        If colByte(2) = 161 Then

270:            If Parametros.GravarLogEventos Then
280:                Log(colByte.GetRange(2, Pos).ToArray, " ")
290:            End If

300:            colEventos.Add(colByte.GetRange(2, Pos).ToArray)
310:            colByte.RemoveRange(0, Pos + 2)

320:        Else
330:            If Parametros.GravarLogEventos Then
340:                Log(colByte.GetRange(2, Pos).ToArray, " ")
350:            End If

360:            ByteRespostaCentral = colByte.GetRange(2, Pos).ToArray
370:            colByte.RemoveRange(0, Pos + 2)

380:        End If

390:        If colByte.Count > 3 Then
400:            Pos = colByte(0) * 256 + colByte(1)
410:        Else
420:            Pos = 0
430:        End If


440:    Loop


450:    Return ByteRespostaCentral

' Any runtime error jumps here, and the function returns Nothing.
L0:     'JOGO FORA
    End Function

    Private Function RespostaDadosCentral() As ROSE.ENUM_CHOICE
        Dim I As Integer = 0
        Dim Dados() As Byte = RecebeDadosCentral()

        Do While IsNothing(Dados)
            If I > 100 Then Exit Do
            I += 1
            Dados = RecebeDadosCentral()
        Loop

        If Not IsNothing(Dados) Then
            If Dados(0) = 162 Or Dados(0) = 163 Or Dados(0) = 164 Then
                lRose.BER = Dados 'retorno da central...Só posso ter retorno... sem invoke ...a central nunca envia um Reject para o executivo.!!
                Return lRose.CHOICE
            Else
                Return 0
            End If
        Else
            Return 0
        End If

    End Function

    ''' <summary>
    ''' The frame passed in already carries the invoke id it was built with. Incrementing
    ''' intInvokeId here gives the next built request a new id, and the output of EncHeader is what
    ''' is written to the socket.
    ''' </summary>
    Public Sub SendData(ByVal Data() As Byte)

        intInvokeId += 1
        Dim I As Integer
        I = Sock.Send(EncHeader(Data))

    End Sub


End Class
