' Decodes BER-encoded event parameters for conferences, transfers, announcement-port status and
' device service changes into read-only objects, and holds the identifier types and enums those
' objects use. Each event class takes the raw bytes in its constructor and walks them one element
' at a time with an ASN reader: setting BER to CONTEUDO steps into an element, and setting it to
' EXTERNO steps past it to the next one. ConnectionId, DeviceId and DeviceCall decode themselves
' through their own BER setters and keep in EXTERNO the bytes left after what they read. Their BER
' getters rebuild the encoding and append those bytes back. Fields are matched in a fixed order,
' so an optional element that is absent leaves its property at its initial value.
Imports System.Xml.Serialization
Imports AttenderServidor.clsDraravo.Chamada
Imports AttenderServidor.clsDraravo.MakeCall
Imports AttenderServidor.EzAcswLib
Imports AttenderServidor.clsDraravo.ConferenceCall
Imports AttenderServidor.clsDraravo.Conferenced

Partial Public Class clsDraravo
#Region "Estruturas"


    Partial Class Conferenced
        ''' <summary>
        ''' One conference member reduced to two strings: the call number and the static device
        ''' value of a connection entry.
        ''' </summary>
        Public Structure ConnectionList
            Dim CallId As String
            Dim Device As String
        End Structure

        Public ReadOnly Property primaryOldCall As ConnectionId
            Get
                Return lprimaryOldCall
            End Get
        End Property

        Public ReadOnly Property conferencingDevice As DeviceId
            Get
                Return lconferencingDevice
            End Get
        End Property

        Public ReadOnly Property addedParty As DeviceId
            Get
                Return laddedParty
            End Get
        End Property

        ''' <summary>
        ''' Filled in wire order by the constructor, one item per tag-160 entry; it stays empty when
        ''' the list has no such entries.
        ''' </summary>
        Public ReadOnly Property conferenceConnections As List(Of ConnectionList)
            Get
                Return lconferenceConnections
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

        ''' <summary>
        ''' Fields start as empty objects, so the getters return an object with default contents
        ''' rather than Nothing when an element is absent.
        ''' </summary>
        Private lprimaryOldCall As New ConnectionId
        Private lsecondaryOldCall As New ConnectionId
        Private lconferencingDevice As New DeviceId
        Private laddedParty As New DeviceId
        Private lconferenceConnections As New List(Of ConnectionList)

        ''' <summary>
        ''' Reads the fields in a fixed order: up to two tag-107 connections, up to two tag-99
        ''' devices, a tag-48 connection list, the tag-78 state code and then the tag-10 cause. Each
        ''' step tests the current element and advances only on a match, so any step whose tag is
        ''' missing is skipped without moving the position.
        ''' </summary>
        Public Sub New(ByVal Ber() As Byte)
            ' Maps the number in the tag-78 element to the text exposed by EventSpecificInfo;
            ' codes 0 to 6 line up with LocalConnectionState.
            SpecificInfo.Add(0, "null")
            SpecificInfo.Add(1, "initiated")
            SpecificInfo.Add(2, "alerting")
            SpecificInfo.Add(3, "connected")
            SpecificInfo.Add(4, "hold")
            SpecificInfo.Add(5, "queued")
            SpecificInfo.Add(6, "fail")

            Dim conteudo As New ASN
            Dim Tasn As New ASN
            Dim Temp As New ConnectionId
            Dim temptag As Integer
            conteudo.BER = Ber
            ' Only input that starts with a universal SEQUENCE (tag 48) is decoded; any other
            ' input leaves every property at its initial value.
            If conteudo.TAG = 48 Then
                conteudo.BER = conteudo.CONTEUDO
                If conteudo.TAG = 107 Then

                    ' The whole tag-107 element, tag included, is passed because the ConnectionId
                    ' setter looks for tag 107 itself. The devices below get CONTEUDO instead,
                    ' because the DeviceId setter expects to see tag 128 or 129 first.
                    lprimaryOldCall.BER = conteudo.BER
                    conteudo.BER = conteudo.EXTERNO
                End If
                ' Both checks test the same tag on consecutive elements, so the first tag-107
                ' element always becomes the primary call and only a second adjacent one becomes
                ' the secondary call. The two tag-99 checks below work the same way.
                If conteudo.TAG = 107 Then
                    lsecondaryOldCall.BER = conteudo.BER
                    conteudo.BER = conteudo.EXTERNO
                End If
                If conteudo.TAG = 99 Then
                    lconferencingDevice.BER = conteudo.CONTEUDO
                    conteudo.BER = conteudo.EXTERNO
                End If
                If conteudo.TAG = 99 Then
                    laddedParty.BER = conteudo.CONTEUDO
                    conteudo.BER = conteudo.EXTERNO
                End If
                If conteudo.TAG = 48 Then
                    Dim Conteudo2() As Byte = conteudo.CONTEUDO
                    ' Conteudo2 holds the items not yet read. Each pass takes one item and shrinks
                    ' Conteudo2 to what follows it, so the loop ends when the list is used up. An
                    ' empty list adds nothing.
                    While (Conteudo2.Length > 0)
                        Tasn.BER = Conteudo2
                        Conteudo2 = Tasn.EXTERNO
                        If Tasn.TAG = 48 Then Tasn.BER = Tasn.CONTEUDO

                        If Tasn.TAG = 160 Then
                            ' Temp is given a fresh ConnectionId for every entry, so an entry
                            ' never shows values from the one before it. Its Call and StaticID
                            ' value are copied into a fresh ConnectionList.
                            Temp = New ConnectionId
                            Temp.BER = Tasn.CONTEUDO
                            Dim Temp2 As New ConnectionList
                            Temp2.CallId = Temp.Call
                            Temp2.Device = Temp.StaticID.VALOR
                            lconferenceConnections.Add(Temp2)
                        End If

                        If Tasn.TAG = 163 Then
                            Dim tmp As New ASN
                            tmp.BER = Tasn.CONTEUDO
                            If tmp.TAG = 48 Then
                            End If
                        End If
                        If Tasn.TAG = 166 Then
                            Dim tmp As New ASN
                            tmp.BER = Tasn.CONTEUDO
                            If tmp.TAG = 48 Then
                            End If

                        End If
                    End While
                    conteudo.BER = conteudo.EXTERNO
                End If
                ' Skips exactly one element when the current one is not tag 78. One element
                ' between the list and the state code is passed over, but if two lie in between
                ' the state code is not read.
                If conteudo.TAG <> 78 Then
                    conteudo.BER = conteudo.EXTERNO
                End If
                If conteudo.TAG = 78 Then
                    ' TIPO is switched to integer so that VALOR reads the content of this
                    ' application-tagged element as a number.
                    conteudo.TIPO = ASN.BER_UNIV_CODE.INTEGER_TAG_CODE
                    ' For example, content 3 yields "connected".
                    lEventSpecificInfo = SpecificInfo.Item(conteudo.VALOR)
                    conteudo.BER = conteudo.EXTERNO
                End If

                ' Advances until a tag-10 element is current or nothing follows. For example, with
                ' elements [X, Y, 10] left, X and Y are stepped past and the loop stops on 10. If
                ' no tag 10 is present, the loop stops on the last element and the check below
                ' fails.
                While conteudo.EXTERNO.Length > 0 And conteudo.TAG <> 10
                    conteudo.BER = conteudo.EXTERNO
                End While

                If conteudo.TAG = 10 Then
                    conteudo.TIPO = ASN.BER_UNIV_CODE.INTEGER_TAG_CODE
                    ' The cause number is turned into text through the
                    ' clsDraravo.Eventos.EVENT_CAUSE table.
                    lCause = clsDraravo.Eventos.EVENT_CAUSE.Item(conteudo.VALOR)
                    conteudo.BER = conteudo.EXTERNO
                End If
            End If
        End Sub

    End Class


    ''' <summary>
    ''' Decodes a transfer event in the same field order as Conferenced. Here the two devices are
    ''' DeviceCall objects, and the connection list is kept as ConnectionId objects rather than
    ''' strings.
    ''' </summary>
    Public Class transferred

        Public ReadOnly Property primaryOldCall As ConnectionId
            Get
                Return lprimaryOldCall
            End Get
        End Property

        Public ReadOnly Property transferringDevice As DeviceCall
            Get
                Return ltransferringDevice
            End Get
        End Property


        Public ReadOnly Property transferredToDevice As DeviceCall
            Get
                Return ltransferredToDevice
            End Get
        End Property


        Public ReadOnly Property transferredConnections As List(Of ConnectionId)
            Get
                Return ltransferredConnections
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

        Public Structure ConnectionList
            Dim CallId As String
            Dim Device As String
        End Structure

        ''' <summary>
        ''' Maps the tag-78 number to its state name; codes 0 to 6 match LocalConnectionState.
        ''' </summary>
        Private SpecificInfo As New Dictionary(Of Integer, String)
        Private lprimaryOldCall As New ConnectionId
        Private lsecondaryOldCall As New ConnectionId
        Private ltransferringDevice As New DeviceCall
        Private ltransferredToDevice As New DeviceCall
        Private ltransferredConnections As New List(Of ConnectionId)

        Private lEventSpecificInfo As String
        Private lCause As String

        ''' <summary>
        ''' Walks the bytes the same way as the Conferenced constructor: each step tests the current
        ''' element's tag and advances past it only on a match.
        ''' </summary>
        Public Sub New(ByVal Ber() As Byte)
            SpecificInfo.Add(0, "null")
            SpecificInfo.Add(1, "initiated")
            SpecificInfo.Add(2, "alerting")
            SpecificInfo.Add(3, "connected")
            SpecificInfo.Add(4, "hold")
            SpecificInfo.Add(5, "queued")
            SpecificInfo.Add(6, "fail")

            Dim conteudo As New ASN
            Dim Tasn As New ASN
            Dim Temp As New ConnectionId
            Dim temptag As Integer
            conteudo.BER = Ber
            If conteudo.TAG = 48 Then
                conteudo.BER = conteudo.CONTEUDO
                If conteudo.TAG = 107 Then
                    lprimaryOldCall.BER = conteudo.BER
                    conteudo.BER = conteudo.EXTERNO
                End If
                If conteudo.TAG = 107 Then
                    lsecondaryOldCall.BER = conteudo.BER
                    conteudo.BER = conteudo.EXTERNO
                End If
                If conteudo.TAG = 99 Then
                    ' The DeviceCall setter receives the content of the tag-99 element, so it sees
                    ' either a 128/129 device identifier or a 135/136 null marker.
                    ltransferringDevice.BER = conteudo.CONTEUDO
                    conteudo.BER = conteudo.EXTERNO
                End If
                If conteudo.TAG = 99 Then
                    ltransferredToDevice.BER = conteudo.CONTEUDO
                    conteudo.BER = conteudo.EXTERNO
                End If
                If conteudo.TAG = 48 Then
                    ' Goes down two levels before iterating: the list's content is opened once
                    ' more, so the items are read from inside the first element of the list.
                    Tasn.BER = conteudo.CONTEUDO
                    Dim Conteudo2() As Byte = Tasn.CONTEUDO
                    While (Conteudo2.Length > 0)
                        Tasn.BER = Conteudo2
                        Conteudo2 = Tasn.EXTERNO
                        ' Only items that are SEQUENCEs starting with a tag-107 element become
                        ' entries; other items are passed over. Each new ConnectionId gets the
                        ' whole 107 element and decodes it through its own setter.
                        If Tasn.TAG = 48 Then
                            Tasn.BER = Tasn.CONTEUDO
                            If Tasn.TAG = 107 Then
                                Dim temmp As New ConnectionId
                                temmp.BER = Tasn.BER
                                ltransferredConnections.Add(temmp)
                            End If
                        End If
                    End While
                    conteudo.BER = conteudo.EXTERNO
                End If
            End If
            ' These steps sit outside the tag-48 block, so for input that does not start with a
            ' SEQUENCE they test the outer element itself.
            If conteudo.TAG = 78 Then
                conteudo.TIPO = ASN.BER_UNIV_CODE.INTEGER_TAG_CODE
                lEventSpecificInfo = SpecificInfo.Item(conteudo.VALOR)
                conteudo.BER = conteudo.EXTERNO
            End If

            ' Same scan as in Conferenced: it stops on the first tag-10 element, or on the last
            ' element when there is none.
            While conteudo.EXTERNO.Length > 0 And conteudo.TAG <> 10
                conteudo.BER = conteudo.EXTERNO
            End While

            If conteudo.TAG = 10 Then
                conteudo.TIPO = ASN.BER_UNIV_CODE.INTEGER_TAG_CODE
                lCause = clsDraravo.Eventos.EVENT_CAUSE.Item(conteudo.VALOR)
                conteudo.BER = conteudo.EXTERNO
            End If
        End Sub

    End Class

    ''' <summary>
    ''' Holds a status read from a connection, a state, a numeric id and a port device, each
    ''' optional and expected in that order.
    ''' </summary>
    Public Class KmeOgmStatus


        Public ReadOnly Property connection As ConnectionId
            Get
                Return lconnection
            End Get
        End Property

        Public ReadOnly Property ogmPortNumber As DeviceId
            Get
                Return logmPortNumber
            End Get
        End Property

        Public ReadOnly Property state As Integer
            Get
                Return lstate
            End Get
        End Property

        Public ReadOnly Property ogmId As Integer
            Get
                Return logmId
            End Get
        End Property

        Private lconnection As New ConnectionId
        Private logmPortNumber As New DeviceId
        Private lstate As Integer
        Private logmId As Integer

        ''' <summary>
        ''' Each field is read only when its tag is current, and the position then moves past it, so
        ''' an absent field does not shift the ones after it.
        ''' </summary>
        Public Sub New(ByVal Ber() As Byte)
            Dim conteudo As New ASN
            Dim Tasn As New ASN
            Dim temptag As Integer
            conteudo.BER = Ber
            If conteudo.TAG = 48 Then
                conteudo.BER = conteudo.CONTEUDO
                If conteudo.TAG = 107 Then
                    lconnection.BER = conteudo.BER
                    conteudo.BER = conteudo.EXTERNO
                End If
                ' Tag 10 is the universal ENUMERATED tag; TIPO is set to integer so that VALOR
                ' gives the number stored in state.
                If conteudo.TAG = 10 Then
                    conteudo.TIPO = ASN.BER_UNIV_CODE.INTEGER_TAG_CODE
                    lstate = conteudo.VALOR
                    conteudo.BER = conteudo.EXTERNO
                End If
                ' Tag 2 is the universal INTEGER tag, read straight into ogmId.
                If conteudo.TAG = 2 Then
                    logmId = conteudo.VALOR
                    conteudo.BER = conteudo.EXTERNO
                End If
                ' The port device comes from the content of a trailing SEQUENCE; it is the last
                ' field, so the position is not advanced.
                If conteudo.TAG = 48 Then
                    logmPortNumber.BER = conteudo.CONTEUDO
                End If

            End If
        End Sub
    End Class

    Public Class backInService
        Private ldevice As New DeviceId

        Public ReadOnly Property Device As DeviceId
            Get
                Return ldevice
            End Get
        End Property


        Private lCause As String

        ''' <summary>
        ''' The device is read from the content of the outer SEQUENCE. Decoding then continues from
        ''' ldevice.EXTERNO, the bytes after the device inside that SEQUENCE, so a cause is found
        ''' only when it directly follows the device.
        ''' </summary>
        Public Sub New(ByVal Ber() As Byte)
            Dim conteudo As New ASN
            Dim temptag As Integer
            conteudo.BER = Ber
            If conteudo.TAG = 48 Then

                ldevice.BER = conteudo.CONTEUDO
                conteudo.BER = ldevice.EXTERNO
            End If
            If conteudo.TAG = 10 Then
                conteudo.TIPO = ASN.BER_UNIV_CODE.INTEGER_TAG_CODE
                lCause = clsDraravo.Eventos.EVENT_CAUSE.Item(conteudo.VALOR)
            End If

        End Sub
    End Class

    Public Class outOfServiceEvent
        Private ldevice As New DeviceId

        Public ReadOnly Property Device As DeviceId
            Get
                Return ldevice
            End Get
        End Property

        Private lEventSpecificInfo As String
        Private lCause As String

        ''' <summary>
        ''' Same layout as backInService: a device inside the outer SEQUENCE, optionally followed by
        ''' a tag-10 cause read from the device's leftover bytes.
        ''' </summary>
        Public Sub New(ByVal Ber() As Byte)
            Dim conteudo As New ASN
            Dim temptag As Integer
            conteudo.BER = Ber
            If conteudo.TAG = 48 Then

                ldevice.BER = conteudo.CONTEUDO
                conteudo.BER = ldevice.EXTERNO
            End If
            If conteudo.TAG = 10 Then
                conteudo.TIPO = ASN.BER_UNIV_CODE.INTEGER_TAG_CODE
                lCause = clsDraravo.Eventos.EVENT_CAUSE.Item(conteudo.VALOR)
            End If



        End Sub

    End Class

    ''' <summary>
    ''' Connection identifier encoded as an application tag-107 element. Its content is an optional
    ''' tag-130 call number followed by either a static device (128/129) or a tag-131 dynamic id.
    ''' The setter fills the fields from that layout, and the getter rebuilds it.
    ''' </summary>
    Public Class ConnectionId
        Public Enum ENUM_CHOICE
            staticID = 0
            dynamicID = 1
        End Enum

        Private lBer() As Byte
        Private lExterno() As Byte
        Private lValue
        Private lCallId As String


        Public Property EXTERNO() As Byte()
            Get
                Return lExterno
            End Get
            Set(ByVal value As Byte())
                ' Nothing is stored as an empty array so the BER getter can use Length and
                ' BlockCopy on lExterno without a null check.
                If IsNothing(value) Then Array.Resize(value, 0)
                lExterno = value
            End Set
        End Property

        Private lChoice As ENUM_CHOICE
        Private lStaticID As New DeviceId
        Private lDynamicID As String
        Private lCall As String

        ''' <summary>
        ''' Set by the BER setter from the CODE of the first element, unless that element is a
        ''' SEQUENCE.
        ''' </summary>
        Private limplicit As Integer = 0

        Public Property IMPLICIT As Integer
            Get
                Return limplicit
            End Get
            Set(ByVal value As Integer)
                limplicit = value
            End Set
        End Property

        Public Property CHOICE As ENUM_CHOICE
            Get
                Return lChoice
            End Get
            Set(ByVal value As ENUM_CHOICE)
                lChoice = value
            End Set
        End Property

        Public Property DynamicID As String
            Get
                Return lDynamicID
            End Get
            Set(ByVal value As String)
                lDynamicID = value
            End Set
        End Property

        Public Property StaticID As DeviceId
            Get
                Return lStaticID
            End Get
            Set(ByVal value As DeviceId)
                lStaticID = value
            End Set
        End Property

        Public Property [Call]() As String
            Get
                Return lCall
            End Get
            Set(ByVal value As String)

                lCall = value

            End Set
        End Property


        ''' <summary>
        ''' Builds the element from its parts. For example, Call "5" with a static deviceNumber
        ''' device gives 107{130 "5", 129 device}, and lExterno is appended after it. With Call
        ''' blank, only the device element ends up inside 107.
        ''' </summary>
        Public Property BER() As Byte()
            Get
                Dim ASN As New ASN
                Dim TempBer() As Byte
                Dim resultado() As Byte
                ' An unset call number compares equal to "" in VB, so no tag-130 element is built.
                If Trim(lCall) <> "" Then
                    With ASN
                        .TIPO = ASN.BER_UNIV_CODE.INTEGER_TAG_CODE
                        .VALOR = lCall
                        .TAG = 130
                    End With
                End If

                Select Case lChoice
                    Case 0
                        If lCall = "" Then
                            ASN.BER = lStaticID.BER
                        Else
                            ' When there is a call number, the device bytes go into EXTERNO so
                            ' that they follow the 130 element. Otherwise the device encoding
                            ' itself becomes the working element.
                            ASN.EXTERNO = lStaticID.BER
                        End If

                    Case 1
                        Dim Dyn As New ASN
                        Dyn.EXTERNO = Nothing
                        Dyn.VALOR = lDynamicID
                        Dyn.TIPO = ASN.BER_UNIV_CODE.OCTETSTRING_TAG_CODE

                        Dyn.TAG = 131

                        If Trim(lCall) = "" Then
                            ASN.BER = Dyn.BER
                        Else
                            ASN.EXTERNO = Dyn.BER
                        End If

                End Select
                ' Everything built so far becomes the content of a new element whose trailing
                ' bytes are cleared and whose tag is set to 107.
                ASN.CONTEUDO = ASN.BER

                ASN.EXTERNO = Nothing
                ASN.TAG = 107
                TempBer = ASN.BER
                resultado = Nothing
                ' The result is the 107 element followed by lExterno, so bytes kept by the setter
                ' come back after the element.
                Array.Resize(resultado, TempBer.Length + lExterno.Length)
                TempBer.CopyTo(resultado, 0)

                Buffer.BlockCopy(lExterno, 0, resultado, TempBer.Length, lExterno.Length)
                Return resultado
            End Get
            Set(ByVal value As Byte())
                Dim ASN As New ASN
                Dim ASN2 As New ASN

                ' ASN2 reads the input as given so that its CODE can be taken, while ASN is
                ' changed below.
                ASN2.BER = value
                ASN.BER = value
                ' Bytes after the outer element are cleared before stepping in, so the EXTERNO
                ' kept at the end comes from inside the 107 content: whatever follows the id
                ' element read last.
                ASN.EXTERNO = Nothing
                If ASN.TAG <> &H30 Then
                    limplicit = ASN2.CODE
                End If
                ' A leading 130 (call number) is optional. After it, 128 or 129 selects the static device
                ' and 131 an octet-string dynamic ID. Any other tag leaves CHOICE and both IDs
                ' unchanged.
                If ASN.TAG = 107 Then

                    ASN.BER = ASN.CONTEUDO
                    If ASN.TAG = 130 Then
                        lCall = ASN.VALOR
                        ASN.BER = ASN.EXTERNO
                    End If

                    If ASN.TAG = 128 Or ASN.TAG = 129 Then
                        lChoice = ENUM_CHOICE.staticID
                        lStaticID.BER = ASN.BER
                    ElseIf ASN.TAG = 131 Then
                        lChoice = ENUM_CHOICE.dynamicID
                        ASN.TIPO = ASN.BER_UNIV_CODE.OCTETSTRING_TAG_CODE
                        lDynamicID = ASN.VALOR
                    End If
                End If

                lExterno = ASN.EXTERNO

            End Set
        End Property

        ''' <summary>
        ''' Empty arrays make lExterno.Length valid in the BER getter before anything has been
        ''' decoded.
        ''' </summary>
        Public Sub New()
            Array.Resize(lBer, 0)
            Array.Resize(lExterno, 0)
        End Sub

    End Class

    ''' <summary>
    ''' Device number encoded as one context element: a dialing number is an IA5 string under tag
    ''' 128, and a device number is an integer under tag 129.
    ''' </summary>
    Public Class DeviceId
        Public Enum ENUM_CHOICE
            dialingNumber = 0
            deviceNumber = 1
        End Enum
        Private lChoice As ENUM_CHOICE
        Private lBer() As Byte
        Private lValue
        Private lExterno() As Byte
        ''' <summary>
        ''' Starts with empty arrays so the BER getter can take lExterno.Length before any decode.
        ''' </summary>
        Public Sub New()
            Array.Resize(lBer, 0)
            Array.Resize(lExterno, 0)
        End Sub
        Public Property CHOICE() As ENUM_CHOICE
            Get
                Return lChoice
            End Get
            Set(ByVal value As ENUM_CHOICE)
                lChoice = value
            End Set
        End Property
        Public Property EXTERNO() As Byte()
            Get
                Return lExterno
            End Get
            Set(ByVal value As Byte())
                If IsNothing(value) Then Array.Resize(value, 0)
                lExterno = value
            End Set
        End Property
        ''' <summary>
        ''' Encodes lValue under the tag chosen by CHOICE and appends lExterno. For example,
        ''' deviceNumber with VALOR 2000 gives a tag-129 integer element followed by any kept
        ''' trailing bytes.
        ''' </summary>
        Public Property BER() As Byte()
            Get
                Dim ASN As New ASN

                Select Case lChoice
                    Case 0
                        ASN.TIPO = ASN.BER_UNIV_CODE.IA5STRING_TAG_CODE
                        ASN.VALOR = lValue
                        ASN.TAG = 128
                    Case 1
                        ASN.TIPO = ASN.BER_UNIV_CODE.INTEGER_TAG_CODE
                        ASN.VALOR = lValue
                        ASN.TAG = 129
                End Select
                Dim TempBer() As Byte = ASN.BER
                Dim resultado() As Byte
                resultado = Nothing
                Array.Resize(resultado, TempBer.Length + lExterno.Length)
                TempBer.CopyTo(resultado, 0)
                Buffer.BlockCopy(lExterno, 0, resultado, TempBer.Length, lExterno.Length)
                Return resultado

            End Get
            Set(ByVal value As Byte())
                ' Any tag other than 128 or 129 leaves CHOICE and VALOR as they were. lExterno is
                ' still replaced by the bytes after the element, which lets callers continue
                ' decoding from EXTERNO.
                Dim ASN As New ASN
                ASN.BER = value

                Select Case ASN.TAG
                    Case 128 'choice:dialingNumber
                        lChoice = ENUM_CHOICE.dialingNumber
                        ASN.TIPO = ASN.BER_UNIV_CODE.IA5STRING_TAG_CODE
                        lValue = ASN.VALOR
                    Case 129 'choice:deviceNumber
                        lChoice = ENUM_CHOICE.deviceNumber
                        ASN.TIPO = ASN.BER_UNIV_CODE.INTEGER_TAG_CODE
                        lValue = ASN.VALOR
                End Select
                lExterno = ASN.EXTERNO
            End Set
        End Property
        ''' <summary>
        ''' Untyped; it holds whatever ASN.VALOR returned for the chosen encoding.
        ''' </summary>
        Public Property VALOR()
            Get
                Return lValue
            End Get
            Set(ByVal value)
                lValue = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' A device that is either a DeviceId wrapped in one of the ENUM_TAG application tags or a null
    ''' marker: tag 135 for notKnown, tag 136 for notRequired.
    ''' </summary>
    Public Class DeviceCall
        Public Enum ENUM_CHOICE
            deviceIdentifier = 0
            notKnown = 1
            notRequired = 2
        End Enum
        ''' <summary>
        ''' Outer tag used only when CHOICE is deviceIdentifier.
        ''' </summary>
        Public Enum ENUM_TAG
            calling = &H61
            called = &H62
            Subject = &H63
        End Enum
        Private lChoice As ENUM_CHOICE
        Private lTag As ENUM_TAG
        Private lBer() As Byte
        Private lValue
        Private lExterno() As Byte
        Private lDeviceIdentifier As New DeviceId
        Public Sub New()
            Array.Resize(lBer, 0)
            Array.Resize(lExterno, 0)
        End Sub
        Public Property CHOICE() As ENUM_CHOICE
            Get
                Return lChoice
            End Get
            Set(ByVal value As ENUM_CHOICE)
                lChoice = value
            End Set
        End Property
        Public Property EXTERNO() As Byte()
            Get
                Return lExterno
            End Get
            Set(ByVal value As Byte())
                If IsNothing(value) Then Array.Resize(value, 0)
                lExterno = value
            End Set
        End Property
        ''' <summary>
        ''' Null markers are written with value 0 under tag 135 or 136. For deviceIdentifier, the
        ''' full DeviceId encoding, including its own trailing bytes, becomes the content under Tag.
        ''' </summary>
        Public Property BER() As Byte()
            Get
                Dim ASN As New ASN

                Select Case lChoice
                    Case 1
                        ASN.TIPO = ASN.BER_UNIV_CODE.NULLTYPE_TAG_CODE
                        ASN.VALOR = 0
                        ASN.TAG = 135
                    Case 2
                        ASN.TIPO = ASN.BER_UNIV_CODE.NULLTYPE_TAG_CODE
                        ASN.VALOR = 0
                        ASN.TAG = 136
                    Case 0
                        ASN.CONTEUDO = lDeviceIdentifier.BER
                        ASN.TAG = lTag
                End Select
                Dim TempBer() As Byte = ASN.BER
                Dim resultado() As Byte
                resultado = Nothing
                Array.Resize(resultado, TempBer.Length + lExterno.Length)
                TempBer.CopyTo(resultado, 0)
                Buffer.BlockCopy(lExterno, 0, resultado, TempBer.Length, lExterno.Length)
                Return resultado
            End Get
            Set(ByVal value As Byte())
                Dim ASN As New ASN
                ASN.BER = value
                ' Tags 128 and 129 fill DeviceIdentifier and copy its value but leave CHOICE
                ' unchanged. Tags 130 to 134, and any tag not listed, change nothing apart from
                ' lExterno.
                Select Case ASN.TAG
                    Case 128, 129
                        lDeviceIdentifier.BER = ASN.BER
                        lValue = lDeviceIdentifier.VALOR
                    Case 130
                    Case 131
                    Case 132
                    Case 133
                    Case 134
                    Case 135
                        lChoice = ENUM_CHOICE.notKnown
                        ASN.TIPO = ASN.BER_UNIV_CODE.NULLTYPE_TAG_CODE
                        lValue = ASN.VALOR
                    Case 136
                        lChoice = ENUM_CHOICE.notRequired
                        ASN.TIPO = ASN.BER_UNIV_CODE.NULLTYPE_TAG_CODE
                        lValue = ASN.VALOR
                End Select
                lExterno = ASN.EXTERNO
            End Set
        End Property
        Public Property VALOR()
            Get
                ' A value never set is returned as "".
                Return IIf(IsNothing(lValue), "", lValue)
            End Get
            Set(ByVal value)
                lValue = value
            End Set
        End Property
        Public Property DeviceIdentifier() As DeviceId
            Get
                Return lDeviceIdentifier
            End Get
            Set(ByVal value As DeviceId)
                lDeviceIdentifier = value
            End Set
        End Property
        Public Property Tag() As ENUM_TAG
            Get
                Return lTag
            End Get
            Set(ByVal value As ENUM_TAG)
                lTag = value
            End Set
        End Property
    End Class
#End Region

#Region "Enums"

    'State of local CO Connection  (status)
    Enum LocalConnectionState
        ''' <summary>
        ''' Members are numbered 0 to 6. The connection-prefixed names are aliases with the same
        ''' numbers, for example connectionHeld = hold = 4, matching the state codes the event
        ''' decoders map to text.
        ''' </summary>
        null
        initiate
        alerting
        connect
        hold
        queued
        fail
        connectionNull = null
        connectionInitiated = initiate
        connectionAlerting = alerting
        connectionConnected = connect
        connectionHeld = hold
        connectionQueued = queued
        connectionFailed = fail
    End Enum

    Enum ReqDeviceCategoryAsnEnum
        ''' <summary>
        ''' Numbered by declaration order from 0 (ACD1) to 13 (RAMAL_FILA). GRUPO, RAMAL and TRONCO
        ''' reuse the values of ROUTEINGDEVICE (7), STATION (8) and NETWORKINTERFACE (5), so they
        ''' compare equal to those members. Inserting a member shifts all later values.
        ''' </summary>
        ACD1
        GROUPACD
        GROUPHUNT
        GROUPPICK
        GROUPOTHER
        NETWORKINTERFACE
        PARK2
        ROUTEINGDEVICE
        STATION
        VOICEUNIT
        OTHER7
        DISA
        VM
        RAMAL_FILA
        GRUPO = ROUTEINGDEVICE
        RAMAL = STATION
        TRONCO = NETWORKINTERFACE
    End Enum

    Enum Enum_SystemStatus
        ''' <summary>
        ''' Numbered 0 (initializing) to 7 (overloadRelieved) by declaration order.
        ''' </summary>
        initializing
        enabled
        normal
        messagesLost
        disabled
        overloadImminent
        overloadReached
        overloadRelieved
    End Enum


    Public Enum SimpleCallState
        ''' <summary>
        ''' Values are explicit and not consecutive. Each held variant is one above its base, for
        ''' example callDelivered 35 and callDeliveredHeld 36, or callFailed 99 and callFailedHeld
        ''' 100.
        ''' </summary>
        callNull = 0
        callPending = 1
        callOriginated = 3
        callDelivered = 35
        callDeliveredHeld = 36
        callReceived = 50
        callEstablished = 51
        callEstablishedHeld = 52
        callReceivedOnHold = 66
        callEstablishedOnHold = 67
        callQueued = 83
        callQueuedHeld = 84
        callFailed = 99
        callFailedHeld = 100
    End Enum

    Public Enum QueryDeviceFeature
        msgWaitingOn
        doNotDisturbOn
        forward
        ''' <summary>
        ''' The explicit 4 skips 3; the members after it keep counting from there, so agentState is
        ''' 5 and speakerVolume is 9.
        ''' </summary>
        deviceInfo = 4
        agentState
        routingEnabled
        autoAnswer
        microphoneMuteOn
        speakerMuteOn
        speakerVolume
    End Enum

    Public Enum DeviceTypeCallazo
        ''' <summary>
        ''' Explicit numbers with gaps (9, 12 and 14 to 253 are unused); the stored value is the
        ''' number, not the position in the list.
        ''' </summary>
        Ramal = 0
        TroncoAnalógico = 1
        TroncoDigital = 2
        Porteiro = 3
        Correio = 4
        Estacionamento = 5
        TroncoVoip = 6
        RamalDigital = 7
        Grupo = 8
        Modem = 10
        RamalVoip = 11
        TroncoGSM = 13
        Generico = 254
    End Enum


#End Region

#Region "estrutura DG"


    ''' <summary>
    ''' Snapshot row kept entirely as strings, including the call state and the device profile.
    ''' </summary>
    Public Structure SnapShotData
        Dim CallID As String
        Dim Device As String
        Dim localCallState As String
        Dim deviceProfile As String
    End Structure

    ''' <summary>
    ''' Device entry pairing a DeviceTypeCallazo value with its name, active flag and numeric id.
    ''' </summary>
    Public Structure DeviceCallazo
        Dim deviceType As DeviceTypeCallazo
        Dim deviceName As String
        Dim active As Boolean
        Dim deviceId As Integer
    End Structure
#End Region

#Region "Acd"
    Public Enum EstadoRamal
        ''' <summary>
        ''' Numbered 0 (NORMAL) to 27 (RECHAMADA) by declaration order, so inserting or reordering
        ''' members changes the numbers of all members after that point.
        ''' </summary>
        NORMAL
        INITIATED
        NETWORKREACHED
        ORIGINED
        CONNECTION_CLEARED
        DELIVERED
        QUEUED
        ABANDONO_FILA
        FALHA
        RING
        RING_EXTERNO
        CHAMANDO
        CHAMANDO_EXTERNO
        OCUPADO
        OCUPADO_ENTRANTE
        OCUPADO_SAINTE
        RETENCAO
        CHAMANDO_CONSULTA
        CHAMANDO_CONSULTA_EXTERNA
        RING_CONSULTA
        RING_CONSULTA_EXTERNA
        OCUPADO_CONSULTA
        OCUPADO_CONSULTA_EXTERNA
        DISTRIBUIDO
        CONFERENCIA_EXTERNA
        CONFERENCIA_INTERNA
        OGM_FILA
        RECHAMADA
    End Enum

#End Region

End Class
