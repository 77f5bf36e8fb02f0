' Turns BER-encoded event payloads into typed objects, with one nested class per event kind and
' all decoding done once in its constructor. All constructors except the two agent classes load an
' ASN helper with the bytes and proceed only when the first tag is 48. They then step into its
' content and walk the inner elements in a fixed order, taking each optional field only when the
' current tag matches and then moving on through EXTERNO. Integer state values become text through
' a seven-entry table that each instance builds for itself, and cause values become text through
' Eventos.EVENT_CAUSE. Results are exposed only through read-only properties, and fields the
' payload lacks keep their initial empty objects, Nothing or zero.
Partial Public Class clsDraravo


    Partial Public Class established
        ''' <summary>
        ''' Decodes an established event in the order connection, answering, calling, called,
        ''' lastRelanmezoon device, originating connection, state, cause. Each instance fills its
        ''' own copy of the 0 to 6 state table.
        ''' </summary>
        Private SpecificInfo As New Generic.Dictionary(Of Integer, String)
        ''' <summary>
        ''' Receives the buffer positioned at the tag-107 element, with its tag and length still
        ''' included, rather than that element's content. Every ConnectionId field in these classes
        ''' is filled the same way, while DeviceCall fields get only the content.
        ''' </summary>
        Private lestablishedConnection As New ConnectionId()
        ''' <summary>
        ''' Each device field stays a freshly constructed, unfilled DeviceCall when its tag is
        ''' absent, so callers cannot tell an absent device from an empty one through the property
        ''' alone.
        ''' </summary>
        Private lansweringDevice As New DeviceCall()
        Private lcallingDevice As New DeviceCall()
        Private lcalledDevice As New DeviceCall()
        Private llastRelanmezoonDevice As New DeviceCall()
        Private loriginatingConnection As New ConnectionId()
        ''' <summary>
        ''' Parsing is strictly positional: each block tests the current tag, consumes the element
        ''' on a match and advances, otherwise it leaves the cursor for the next test. For example,
        ''' content tagged 107, 97, 98, 78 (value 3), 10 fills the established connection, calling
        ''' and called devices and sets the state to "connected", and then the cause. The answering
        ''' and lastRelanmezoon devices stay unfilled because tags 99 and 100 never match. An
        ''' element that arrives out of this order is not picked up by any later block.
        ''' </summary>
        Public Sub New(ByVal Ber() As Byte)
            ' The table has to be filled before the ASN walk because the state lookup happens
            ' inside this constructor. Keys 0 to 6 are the only ones present.
            SpecificInfo.Add(0, "null")
            SpecificInfo.Add(1, "initiated")
            SpecificInfo.Add(2, "alerting")
            SpecificInfo.Add(3, "connected")
            SpecificInfo.Add(4, "hold")
            SpecificInfo.Add(5, "queued")
            SpecificInfo.Add(6, "fail")
            ' One helper serves as the cursor for the whole walk: each assignment to BER
            ' repositions it, and TAG, CONTEUDO, EXTERNO and VALOR then describe the element it
            ' now points at.
            Dim ASN1 As New ASN()
            Dim OffSet As Integer = 0
            ASN1.BER = Ber
            ' When the first tag is not 48, nothing is parsed and no exception is raised; every
            ' property keeps its default.
            If ASN1.TAG = 48 Then
                ' Steps into the outer element so that TAG now reports the first inner element.
                ASN1.BER = ASN1.CONTEUDO
                If ASN1.TAG = 107 Then
                    lestablishedConnection.BER = ASN1.BER
                    ' Moves the cursor past the consumed element so the next tag test sees the
                    ' following sibling.
                    ASN1.BER = ASN1.EXTERNO
                End If
                If ASN1.TAG = 99 Then
                    ' Only the content of the tag-99 element is handed over, so DeviceCall never
                    ' sees the tag itself.
                    lansweringDevice.BER = ASN1.CONTEUDO
                    ASN1.BER = ASN1.EXTERNO
                End If
                If ASN1.TAG = 97 Then
                    lcallingDevice.BER = ASN1.CONTEUDO
                    ASN1.BER = ASN1.EXTERNO
                End If
                If ASN1.TAG = 98 Then
                    lcalledDevice.BER = ASN1.CONTEUDO
                    ASN1.BER = ASN1.EXTERNO
                End If
                If ASN1.TAG = 100 Then
                    llastRelanmezoonDevice.BER = ASN1.CONTEUDO
                    ASN1.BER = ASN1.EXTERNO
                End If
                ' The second tag-107 test is reached only after the device blocks. When two
                ' connection elements arrive with no devices between them, the first fills
                ' establishedConnection and the second fills originatingConnection.
                If ASN1.TAG = 107 Then
                    loriginatingConnection.BER = ASN1.BER
                    ASN1.BER = ASN1.EXTERNO
                End If

                If ASN1.TAG = 78 Then
                    ' TIPO must be set before VALOR is read so that the element's bytes are
                    ' interpreted as an integer.
                    ASN1.TIPO = ASN.BER_UNIV_CODE.INTEGER_TAG_CODE
                    ' Values below 7 index the table directly. Larger values keep only their low
                    ' byte, so 259 And &HFF gives 3, which maps to "connected". A result that is
                    ' still not 0 to 6, such as 263 (low byte 7), or a negative value, has no key,
                    ' and the Dictionary indexer then throws KeyNotFoundException out of the
                    ' constructor.
                    If ASN1.VALOR < 7 Then
                        lEventSpecificInfo = SpecificInfo(ASN1.VALOR)
                    Else
                        lEventSpecificInfo = SpecificInfo(ASN1.VALOR And &HFF)
                    End If
                    ASN1.BER = ASN1.EXTERNO
                End If
                ' Skips any elements between the state and the cause. The loop stops on a tag-10
                ' element or when nothing follows the current one, so the last element is still
                ' checked by the test below. If the state block already left the cursor on tag 10,
                ' the loop body never runs.
                While (ASN1.EXTERNO.Length > 0) And (ASN1.TAG <> 10)
                    ASN1.BER = ASN1.EXTERNO
                End While
                If ASN1.TAG = 10 Then
                    ASN1.TIPO = ASN.BER_UNIV_CODE.INTEGER_TAG_CODE
                    ' Stores whatever text Eventos.EVENT_CAUSE returns for the integer value.
                    ' Cause stays Nothing when no tag-10 element exists.
                    lCause = Eventos.EVENT_CAUSE(ASN1.VALOR)
                    ASN1.BER = ASN1.EXTERNO
                End If
                While (ASN1.EXTERNO.Length > 0) And (ASN1.TAG <> 103)
                    ASN1.BER = ASN1.EXTERNO
                End While

            End If

        End Sub

        Public ReadOnly Property establishedConnection As ConnectionId
            Get
                Return lestablishedConnection
            End Get
        End Property
        Public ReadOnly Property answeringDevice As DeviceCall
            Get
                Return lansweringDevice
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
        ''' <summary>
        ''' Returns Nothing when the payload carried no tag-78 element.
        ''' </summary>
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
    ''' Decodes a failed event in the order connection, failing device (tag 99), called device (tag
    ''' 98), state, cause, using the same positional walk as established.
    ''' </summary>
    Public Class failed
        Private SpecificInfo As New Generic.Dictionary(Of Integer, String)
        Private lfailedConnection As New ConnectionId()
        Private lfailingDevice As New DeviceCall()
        Private lcalledDevice As New DeviceCall()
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
            Dim ASN1 As New ASN()
            Dim OffSet As Integer = 0
            ASN1.BER = Ber
            If ASN1.TAG = 48 Then
                ASN1.BER = ASN1.CONTEUDO
                If ASN1.TAG = 107 Then
                    lfailedConnection.BER = ASN1.BER
                    ASN1.BER = ASN1.EXTERNO
                End If
                If ASN1.TAG = 99 Then
                    ' Tag 99 here fills the failing device; the same tag means a different role in
                    ' each event class.
                    lfailingDevice.BER = ASN1.CONTEUDO
                    ASN1.BER = ASN1.EXTERNO
                End If
                If ASN1.TAG = 98 Then
                    lcalledDevice.BER = ASN1.CONTEUDO
                    ASN1.BER = ASN1.EXTERNO
                End If
                If ASN1.TAG = 78 Then
                    ASN1.TIPO = ASN.BER_UNIV_CODE.INTEGER_TAG_CODE
                    ' Unlike established, there is no low-byte masking here, so any value outside
                    ' 0 to 6 makes the lookup throw KeyNotFoundException.
                    lEventSpecificInfo = SpecificInfo(ASN1.VALOR)
                    ASN1.BER = ASN1.EXTERNO
                End If
                ' Same skip-to-cause loop as in established. It only runs when the cursor is not
                ' already on tag 10 and more elements follow.
                While (ASN1.EXTERNO.Length > 0) And (ASN1.TAG <> 10)
                    ASN1.BER = ASN1.EXTERNO
                End While
                If ASN1.TAG = 10 Then
                    ASN1.TIPO = ASN.BER_UNIV_CODE.INTEGER_TAG_CODE
                    lCause = Eventos.EVENT_CAUSE(ASN1.VALOR)
                    ASN1.BER = ASN1.EXTERNO
                End If

            End If

        End Sub

        Public ReadOnly Property failedConnection As ConnectionId
            Get
                Return lfailedConnection
            End Get
        End Property
        Public ReadOnly Property failingDevice As DeviceCall
            Get
                Return lfailingDevice
            End Get
        End Property

        Public ReadOnly Property calledDevice As DeviceCall
            Get
                Return lcalledDevice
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
    ''' Decodes a held event: connection, holding device (tag 99), state, cause. The state text is
    ''' stored as localConnectionInfo rather than as EventSpecificInfo.
    ''' </summary>
    Public Class held
        Private SpecificInfo As New Generic.Dictionary(Of Integer, String)
        Private lheldConnection As New ConnectionId()
        Private lholdingDevice As New DeviceCall()
        Private llocalConnectionInfo As String
        Private lCause As String
        Public Sub New(ByVal Ber() As Byte)
            SpecificInfo.Add(0, "null")
            SpecificInfo.Add(1, "initiated")
            SpecificInfo.Add(2, "alerting")
            SpecificInfo.Add(3, "connected")
            SpecificInfo.Add(4, "hold")
            SpecificInfo.Add(5, "queued")
            SpecificInfo.Add(6, "fail")
            Dim ASN1 As New ASN()
            Dim OffSet As Integer = 0
            ASN1.BER = Ber
            If ASN1.TAG = 48 Then
                ASN1.BER = ASN1.CONTEUDO
                If ASN1.TAG = 107 Then
                    lheldConnection.BER = ASN1.BER
                    ASN1.BER = ASN1.EXTERNO
                End If
                If ASN1.TAG = 99 Then
                    lholdingDevice.BER = ASN1.CONTEUDO
                    ASN1.BER = ASN1.EXTERNO
                End If
                If ASN1.TAG = 78 Then
                    ASN1.TIPO = ASN.BER_UNIV_CODE.INTEGER_TAG_CODE
                    ' The lookup requires a value from 0 to 6; any other value throws
                    ' KeyNotFoundException.
                    llocalConnectionInfo = SpecificInfo(ASN1.VALOR)
                    ASN1.BER = ASN1.EXTERNO
                End If
                While (ASN1.EXTERNO.Length > 0) And (ASN1.TAG <> 10)
                    ASN1.BER = ASN1.EXTERNO
                End While
                If ASN1.TAG = 10 Then
                    ASN1.TIPO = ASN.BER_UNIV_CODE.INTEGER_TAG_CODE
                    ' Cause text depends entirely on Eventos.EVENT_CAUSE and stays Nothing when no
                    ' tag-10 element is found.
                    lCause = Eventos.EVENT_CAUSE(ASN1.VALOR)
                    ASN1.BER = ASN1.EXTERNO
                End If

            End If

        End Sub
        Public ReadOnly Property heldConnection As ConnectionId
            Get
                Return lheldConnection
            End Get
        End Property
        Public ReadOnly Property holdingDevice As DeviceCall
            Get
                Return lholdingDevice
            End Get
        End Property
        Public ReadOnly Property localConnectionInfo As String
            Get
                Return llocalConnectionInfo
            End Get
        End Property
        Public ReadOnly Property Cause As String
            Get
                Return lCause
            End Get
        End Property


    End Class
    ''' <summary>
    ''' Decodes a network-reached event: outbound connection, trunk used (tag 99), called device
    ''' (tag 98), state, cause.
    ''' </summary>
    Public Class networkReached
        Private SpecificInfo As New Generic.Dictionary(Of Integer, String)
        Private loutboundConnection As New ConnectionId()
        Private ltrunkUsed As New DeviceCall()
        Private lcalledDevice As New DeviceCall()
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
            Dim ASN1 As New ASN()
            Dim OffSet As Integer = 0
            ASN1.BER = Ber
            If ASN1.TAG = 48 Then
                ASN1.BER = ASN1.CONTEUDO
                If ASN1.TAG = 107 Then
                    loutboundConnection.BER = ASN1.BER
                    ASN1.BER = ASN1.EXTERNO
                End If
                If ASN1.TAG = 99 Then
                    ' The trunk is read from tag 99 and stored as a DeviceCall, just like the
                    ' device fields of the other events.
                    ltrunkUsed.BER = ASN1.CONTEUDO
                    ASN1.BER = ASN1.EXTERNO
                End If
                If ASN1.TAG = 98 Then
                    lcalledDevice.BER = ASN1.CONTEUDO
                    ASN1.BER = ASN1.EXTERNO
                End If
                If ASN1.TAG = 78 Then
                    ASN1.TIPO = ASN.BER_UNIV_CODE.INTEGER_TAG_CODE
                    ' Only values 0 to 6 are accepted here; others throw KeyNotFoundException.
                    lEventSpecificInfo = SpecificInfo(ASN1.VALOR)
                    ASN1.BER = ASN1.EXTERNO
                End If
                While (ASN1.EXTERNO.Length > 0) And (ASN1.TAG <> 10)
                    ASN1.BER = ASN1.EXTERNO
                End While
                If ASN1.TAG = 10 Then
                    ASN1.TIPO = ASN.BER_UNIV_CODE.INTEGER_TAG_CODE
                    lCause = Eventos.EVENT_CAUSE(ASN1.VALOR)
                    ASN1.BER = ASN1.EXTERNO
                End If

            End If

        End Sub
        Public ReadOnly Property outboundConnection As ConnectionId
            Get
                Return loutboundConnection
            End Get
        End Property
        Public ReadOnly Property TrunkUsed As DeviceCall
            Get
                Return ltrunkUsed
            End Get
        End Property
        Public ReadOnly Property calledDevice As DeviceCall
            Get
                Return lcalledDevice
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
    ''' Decodes an originated event. The device tags come in the order 97, 98, 99, so the tag-99
    ''' originating device is expected after the calling and called devices, whereas in established
    ''' and queued tag 99 comes before them.
    ''' </summary>
    Public Class originated
        Private SpecificInfo As New Generic.Dictionary(Of Integer, String)
        Private loriginatedConnection As New ConnectionId()
        Private lcallingDevice As New DeviceCall()
        Private lcalledDevice As New DeviceCall()
        Private loriginatingDevice As New DeviceCall()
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
            Dim ASN1 As New ASN()
            Dim OffSet As Integer = 0
            ASN1.BER = Ber
            If ASN1.TAG = 48 Then
                ASN1.BER = ASN1.CONTEUDO
                If ASN1.TAG = 107 Then
                    loriginatedConnection.BER = ASN1.BER
                    ASN1.BER = ASN1.EXTERNO
                End If
                If ASN1.TAG = 97 Then
                    lcallingDevice.BER = ASN1.CONTEUDO
                    ASN1.BER = ASN1.EXTERNO
                End If
                If ASN1.TAG = 98 Then
                    lcalledDevice.BER = ASN1.CONTEUDO
                    ASN1.BER = ASN1.EXTERNO
                End If
                If ASN1.TAG = 99 Then
                    ' This block runs only after the 97 and 98 tests. A tag-99 element placed
                    ' before a tag-97 element therefore stops both calling and called from being
                    ' read.
                    loriginatingDevice.BER = ASN1.CONTEUDO
                    ASN1.BER = ASN1.EXTERNO
                End If
                If ASN1.TAG = 78 Then
                    ASN1.TIPO = ASN.BER_UNIV_CODE.INTEGER_TAG_CODE
                    ' Values outside 0 to 6 throw KeyNotFoundException, as in the other unmasked
                    ' lookups.
                    lEventSpecificInfo = SpecificInfo(ASN1.VALOR)
                    ASN1.BER = ASN1.EXTERNO
                End If
                While (ASN1.EXTERNO.Length > 0) And (ASN1.TAG <> 10)
                    ASN1.BER = ASN1.EXTERNO
                End While
                If ASN1.TAG = 10 Then
                    ASN1.TIPO = ASN.BER_UNIV_CODE.INTEGER_TAG_CODE
                    lCause = Eventos.EVENT_CAUSE(ASN1.VALOR)
                    ASN1.BER = ASN1.EXTERNO
                End If

            End If

        End Sub
        Public ReadOnly Property originatedConnection As ConnectionId
            Get
                Return loriginatedConnection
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
        Public ReadOnly Property OriginatingDevice As DeviceCall
            Get
                Return loriginatingDevice
            End Get
        End Property
        Public ReadOnly Property CorrelatorData As String
            Get
                Return lCorrelatorData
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
    ''' Decodes a retrieved event: connection, retrieving device (tag 99), an optional single extra
    ''' element, state stored as localConnectionInfo, cause.
    ''' </summary>
    Public Class retrieved
        Private SpecificInfo As New Generic.Dictionary(Of Integer, String)
        Private lretrievedConnection As New ConnectionId()
        Private lretrievingDevice As New DeviceCall()
        Private llocalConnectionInfo As String
        Private lCause As String
        Public Sub New(ByVal Ber() As Byte)
            SpecificInfo.Add(0, "null")
            SpecificInfo.Add(1, "initiated")
            SpecificInfo.Add(2, "alerting")
            SpecificInfo.Add(3, "connected")
            SpecificInfo.Add(4, "hold")
            SpecificInfo.Add(5, "queued")
            SpecificInfo.Add(6, "fail")
            Dim ASN1 As New ASN()
            Dim OffSet As Integer = 0
            ASN1.BER = Ber
            If ASN1.TAG = 48 Then
                ASN1.BER = ASN1.CONTEUDO
                If ASN1.TAG = 107 Then
                    lretrievedConnection.BER = ASN1.BER
                    ASN1.BER = ASN1.EXTERNO
                End If
                If ASN1.TAG = 99 Then
                    lretrievingDevice.BER = ASN1.CONTEUDO
                    ASN1.BER = ASN1.EXTERNO
                End If
                ' Skips exactly one element that is neither tag 78 nor tag 10, so one unrecognised
                ' element may sit between the device and the state. A tag 10 cause in that
                ' position is left for the loop below.
                If ASN1.TAG <> 78 And ASN1.TAG <> 10 Then ASN1.BER = ASN1.EXTERNO
                If ASN1.TAG = 78 Then
                    ASN1.TIPO = ASN.BER_UNIV_CODE.INTEGER_TAG_CODE
                    ' This lookup is reached either directly after the device or after exactly one
                    ' skipped element. A second unknown element in front of the state means the
                    ' state is never read.
                    llocalConnectionInfo = SpecificInfo(ASN1.VALOR)
                    ASN1.BER = ASN1.EXTERNO
                End If
                While (ASN1.EXTERNO.Length > 0) And (ASN1.TAG <> 10)
                    ASN1.BER = ASN1.EXTERNO
                End While
                If ASN1.TAG = 10 Then
                    ASN1.TIPO = ASN.BER_UNIV_CODE.INTEGER_TAG_CODE
                    ' The cause is read here whether it came straight after the device, after the
                    ' state, or was found by the skip loop above.
                    lCause = Eventos.EVENT_CAUSE(ASN1.VALOR)
                    ASN1.BER = ASN1.EXTERNO
                End If

            End If

        End Sub
        Public ReadOnly Property retrievedConnection As ConnectionId
            Get
                Return lretrievedConnection
            End Get
        End Property
        Public ReadOnly Property retrievingDevice As DeviceCall
            Get
                Return lretrievingDevice
            End Get
        End Property
        Public ReadOnly Property localConnectionInfo As String
            Get
                Return llocalConnectionInfo
            End Get
        End Property
        Public ReadOnly Property Cause As String
            Get
                Return lCause
            End Get
        End Property


    End Class
    ''' <summary>
    ''' Decodes a queued event in the order connection, queue, calling, called, lastRelanmezoon
    ''' device, the two counters, one optional extra element, state, cause.
    ''' </summary>
    Public Class queued
        ''' <summary>
        ''' The state table again holds only keys 0 to 6, and the lookup below is unmasked.
        ''' </summary>
        Private SpecificInfo As New Generic.Dictionary(Of Integer, String)
        Private lqueuedConnection As New ConnectionId()
        Private lqueue As New DeviceCall()
        Private lcallingDevice As New DeviceCall()
        Private lcalledDevice As New DeviceCall()
        Private llastRelanmezoonDevice As New DeviceCall()
        ''' <summary>
        ''' Stays 0 when tag 128 is absent, so a reported zero and a missing count look the same to
        ''' callers. The same holds for lcallsInFront and tag 129.
        ''' </summary>
        Private lnumberQueued As Integer
        Private lcallsInFront As Integer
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
            Dim ASN1 As New ASN()
            Dim OffSet As Integer = 0
            ASN1.BER = Ber
            If ASN1.TAG = 48 Then
                ASN1.BER = ASN1.CONTEUDO
                If ASN1.TAG = 107 Then
                    lqueuedConnection.BER = ASN1.BER
                    ASN1.BER = ASN1.EXTERNO
                End If
                If ASN1.TAG = 99 Then
                    lqueue.BER = ASN1.CONTEUDO
                    ASN1.BER = ASN1.EXTERNO
                End If
                If ASN1.TAG = 97 Then
                    lcallingDevice.BER = ASN1.CONTEUDO
                    ASN1.BER = ASN1.EXTERNO
                End If
                If ASN1.TAG = 98 Then
                    lcalledDevice.BER = ASN1.CONTEUDO
                    ASN1.BER = ASN1.EXTERNO
                End If
                If ASN1.TAG = 100 Then
                    llastRelanmezoonDevice.BER = ASN1.CONTEUDO
                    ASN1.BER = ASN1.EXTERNO
                End If
                ' The two counters are each optional but must appear in the order 128, then 129. A
                ' 129 element placed before a 128 element means the 128 value is not read.
                If ASN1.TAG = 128 Then
                    ASN1.TIPO = ASN.BER_UNIV_CODE.INTEGER_TAG_CODE
                    ' VALOR is assigned straight to an Integer field, so any narrowing happens
                    ' through VB's implicit conversion of the value VALOR returns.
                    lnumberQueued = ASN1.VALOR
                    ASN1.BER = ASN1.EXTERNO
                End If
                If ASN1.TAG = 129 Then
                    ASN1.TIPO = ASN.BER_UNIV_CODE.INTEGER_TAG_CODE
                    lcallsInFront = ASN1.VALOR
                    ASN1.BER = ASN1.EXTERNO
                End If
                ' Skips exactly one element that is neither tag 78 nor tag 10, after the optional
                ' counters. A tag 10 cause in that position is left for the loop below, as in retrieved.
                If ASN1.TAG <> 78 And ASN1.TAG <> 10 Then ASN1.BER = ASN1.EXTERNO
                If ASN1.TAG = 78 Then
                    ASN1.TIPO = ASN.BER_UNIV_CODE.INTEGER_TAG_CODE
                    ' Only values 0 to 6 are accepted; any other value throws
                    ' KeyNotFoundException.
                    lEventSpecificInfo = SpecificInfo(ASN1.VALOR)
                    ASN1.BER = ASN1.EXTERNO
                End If
                While (ASN1.EXTERNO.Length > 0) And (ASN1.TAG <> 10)
                    ASN1.BER = ASN1.EXTERNO
                End While
                If ASN1.TAG = 10 Then
                    ASN1.TIPO = ASN.BER_UNIV_CODE.INTEGER_TAG_CODE
                    lCause = Eventos.EVENT_CAUSE(ASN1.VALOR)
                    ASN1.BER = ASN1.EXTERNO
                End If
                While (ASN1.EXTERNO.Length > 0) And (ASN1.TAG <> 103)
                    ASN1.BER = ASN1.EXTERNO
                End While
            End If

        End Sub
        Public ReadOnly Property callsInFront As Integer
            Get
                Return lcallsInFront
            End Get
        End Property

        Public ReadOnly Property queuedConnection As ConnectionId
            Get
                Return lqueuedConnection
            End Get
        End Property

        Public ReadOnly Property queue As DeviceCall
            Get
                Return lqueue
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
        Public ReadOnly Property NumberQueued As Integer
            Get
                Return lnumberQueued
            End Get
        End Property

    End Class
    ''' <summary>
    ''' Decodes an impact event: connection, a tag-4 element read as an IA5 string, then a cause. It
    ''' has no state element and no skip loop.
    ''' </summary>
    Public Class ImpactEvent
        Private SpecificInfo As New Generic.Dictionary(Of Integer, String)
        Private lImpactEventConnection As New ConnectionId()
        Private lDigito As String
        Private llocalConnectionInfo As String
        Private lCause As String
        Public Sub New(ByVal Ber() As Byte)
            SpecificInfo.Add(0, "null")
            SpecificInfo.Add(1, "initiated")
            SpecificInfo.Add(2, "alerting")
            SpecificInfo.Add(3, "connected")
            SpecificInfo.Add(4, "hold")
            SpecificInfo.Add(5, "queued")
            SpecificInfo.Add(6, "fail")
            Dim ASN1 As New ASN()
            Dim OffSet As Integer = 0
            ASN1.BER = Ber
            If ASN1.TAG = 48 Then
                ASN1.BER = ASN1.CONTEUDO
                If ASN1.TAG = 107 Then
                    lImpactEventConnection.BER = ASN1.BER
                    ASN1.BER = ASN1.EXTERNO
                End If
                If ASN1.TAG = 4 Then
                    ' TIPO switches to IA5 string before VALOR is read, so the value is taken as
                    ' text.
                    ASN1.TIPO = ASN.BER_UNIV_CODE.IA5STRING_TAG_CODE
                    lDigito = ASN1.VALOR
                    ASN1.BER = ASN1.EXTERNO
                End If
                ' Without a skip loop, the cause is read only when it directly follows the tag-4
                ' element, or the connection if the tag-4 element is absent. Any other element in
                ' between leaves Cause as Nothing.
                If ASN1.TAG = 10 Then
                    ASN1.TIPO = ASN.BER_UNIV_CODE.INTEGER_TAG_CODE
                    lCause = Eventos.EVENT_CAUSE(ASN1.VALOR)
                    ASN1.BER = ASN1.EXTERNO
                End If
            End If

        End Sub
        Public ReadOnly Property ImpactEventConnection As ConnectionId
            Get
                Return lImpactEventConnection
            End Get
        End Property
        Public ReadOnly Property localConnectionInfo As String
            Get
                Return llocalConnectionInfo
            End Get
        End Property
        Public ReadOnly Property Cause As String
            Get
                Return lCause
            End Get
        End Property

    End Class
    ''' <summary>
    ''' Expects a bare tag-99 element at the start, with no outer tag-48 wrapper.
    ''' </summary>
    Public Class agentBusy
        Private SpecificInfo As New Generic.Dictionary(Of Integer, String)
        Private lagentDevice As New DeviceId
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
            Dim ASN1 As New ASN()
            Dim OffSet As Integer = 0
            ASN1.BER = Ber
            If ASN1.TAG = 99 Then
                ' Hands the entire input to DeviceId, tag and length included, whereas AgentReady
                ' hands over only the content.
                lagentDevice.BER = Ber
                ASN1.BER = ASN1.EXTERNO

            End If
        End Sub
        Public ReadOnly Property agentDevice As DeviceId
            Get
                Return lagentDevice
            End Get
        End Property

    End Class
    Public Class AgentReady
        Private SpecificInfo As New Generic.Dictionary(Of Integer, String)
        Private lagentDevice As New DeviceId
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
            Dim ASN1 As New ASN()
            Dim OffSet As Integer = 0
            ASN1.BER = Ber
            ' As in agentBusy, tag 99 must be the first element. Otherwise agentDevice stays a
            ' freshly constructed DeviceId.
            If ASN1.TAG = 99 Then
                ' Only the content of the tag-99 element reaches DeviceId.
                lagentDevice.BER = ASN1.CONTEUDO
                ASN1.BER = ASN1.EXTERNO

            End If
        End Sub
        Public ReadOnly Property agentDevice As DeviceId
            Get
                Return lagentDevice
            End Get
        End Property

    End Class
    Partial Public Class Conferenced
        ''' <summary>
        ''' Starts as an empty dictionary; nothing in this declaration adds the 0 to 6 entries that
        ''' the other classes load in their constructors.
        ''' </summary>
        Private SpecificInfo As New Generic.Dictionary(Of Integer, String)
        Private lEventSpecificInfo As String
        Private lCause As String

    End Class

End Class
