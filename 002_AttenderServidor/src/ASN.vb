' Encodes and decodes one BER tag-length-value element, keeping its class, form and tag number,
' its content bytes, and any bytes that came after it in the source buffer. Assigning BER runs
' DEC_TAG to set class, form and tag number, then DEC_CONTEUDO to cut out the content and store
' the rest in EXTERNO. A caller can therefore walk consecutive elements by giving EXTERNO to a new
' instance. Reading BER rebuilds the tag bytes with MAKE_TAG_ID and the length with DEF_LEN, then
' appends EXTERNO. VALOR converts content to and from integers, hex strings, ASCII text and
' booleans, chosen by TIPO or else by the tag number.
Imports System.BitConverter
Imports System.Math

Public Class ASN

  ''' <summary>
  ''' Universal tag numbers as in the ITU-T X.690 encoding rules; used both as the element's tag
  ''' number and as the TIPO interpretation override.
  ''' </summary>
  Enum BER_UNIV_CODE
    NO_TAG_CODE = 0
    BOOLEAN_TAG_CODE = 1

    INTEGER_TAG_CODE = 2

    BITSTRING_TAG_CODE = 3
    OCTETSTRING_TAG_CODE = 4
    NULLTYPE_TAG_CODE = 5

    OID_TAG_CODE = 6
    OD_TAG_CODE = 7
    EXTERNAL_TAG_CODE = 8
    REAL_TAG_CODE = 9
    ENUM_TAG_CODE = 10
    UTF8STRING_TAG_CODE = 12
    RELATIVE_OID_TAG_CODE = 13
    SEQ_TAG_CODE = 16
    SET_TAG_CODE = 17
    NUMERICSTRING_TAG_CODE = 18
    PRINTABLESTRING_TAG_CODE = 19
    TELETEXSTRING_TAG_CODE = 20
    VIDEOTEXSTRING_TAG_CODE = 21
    IA5STRING_TAG_CODE = 22
    UTCTIME_TAG_CODE = 23
    GENERALIZEDTIME_TAG_CODE = 24
    GRAPHICSTRING_TAG_CODE = 25
    VISIBLESTRING_TAG_CODE = 26
    GENERALSTRING_TAG_CODE = 27
    UNIVERSALSTRING_TAG_CODE = 28
    BMPSTRING_TAG_CODE = 30
  End Enum

  ''' <summary>
  ''' The positive values are the class bits 7-6 of the first identifier octet, ORed in directly by
  ''' MAKE_TAG_ID and masked out with &amp;HC0 when decoding.
  ''' </summary>
  Enum BER_CLASSE
    ANY_CLASS = -2
    NULL_CLASS = -1
    UNIV = &H0
    APPL = &H40
    CNTX = &H80
    PRIV = &HC0
  End Enum

  ''' <summary>
  ''' CONS is bit 6 (&amp;H20) of the first identifier octet, the constructed flag; PRIM leaves it
  ''' clear.
  ''' </summary>
  Enum BER_FORMA
    ANY_FORM = -2
    NULL_FORM = -1
    PRIM = &H0
    CONS = &H20
  End Enum

#Region "Atributes"
  ''' <summary>
  ''' When non-zero, VALOR reads and writes the content as this type instead of lUniCode, e.g. a
  ''' context-tagged element holding an INTEGER.
  ''' </summary>
  Private lTipo As BER_UNIV_CODE
  Private lUniCode As BER_UNIV_CODE
  Private lClasse As BER_CLASSE
  Private lForma As BER_FORMA

  ''' <summary>
  ''' Filled by DEC_CONTEUDO with everything past the decoded element and appended unchanged by the
  ''' BER getter.
  ''' </summary>
  Private lExterno() As Byte   'Conteudos Posteriores do Mesmo Buffer
  Private lConteudo() As Byte  'Conteudo Interno do Tag ID
#End Region

  ''' <summary>
  ''' Both buffers start empty so BER and VALOR can take Length without a null check.
  ''' </summary>
  Public Sub New()
    Array.Resize(lExterno, 0)
    Array.Resize(lConteudo, 0)
  End Sub

  Public Property CONTEUDO() As Byte()
    Get
      Return lConteudo
    End Get
    Set(ByVal Value As Byte())
      ' Nothing is replaced by an empty array, so the getter never hands back Nothing after a set.
      If IsNothing(Value) Then Array.Resize(Value, 0)
      lConteudo = Value
    End Set
  End Property

  Public Property EXTERNO() As Byte()
    Get
      Return lExterno
    End Get
    Set(ByVal Value As Byte())
      If IsNothing(Value) Then Array.Resize(Value, 0)
      lExterno = Value
    End Set
  End Property

  Public Property TIPO() As BER_UNIV_CODE
    Get
      Return lTipo
    End Get
    Set(ByVal Value As BER_UNIV_CODE)
      lTipo = Value
    End Set
  End Property

  Public Property CODE() As BER_UNIV_CODE
    Get
      Return lUniCode
    End Get
    Set(ByVal Value As BER_UNIV_CODE)
      lUniCode = Value
    End Set
  End Property

  Public Property CLASSE() As BER_CLASSE
    Get
      Return lClasse
    End Get
    Set(ByVal Value As BER_CLASSE)
      lClasse = Value
    End Set
  End Property

  Public Property FORMA() As BER_FORMA
    Get
      Return lForma
    End Get
    Set(ByVal Value As BER_FORMA)
      lForma = Value
    End Set
  End Property

  Public Property TAG() As Integer
    Get
      ' Big-endian identifier bytes read as one integer, e.g. context class, constructed, tag 1
      ' gives &HA1 = 161; tag 40 in universal class gives &H1F28.
      Return BitConvToInt(MAKE_TAG_ID(lUniCode, lClasse, lForma), 0)
    End Get
    Set(Value As Integer)
      Dim Buff() As Byte
      ' BitConv gives the minimal big-endian bytes, so one byte is a low-tag identifier and two
      ' bytes are &H1F plus the tag number.
      Buff = BitConv(Value)
      lClasse = Buff(0) And &HC0
      lForma = Buff(0) And &H20

      If Buff.Length = 1 Then
        lUniCode = Buff(0) And &H1F
      ElseIf Buff.Length = 2 Then
        lUniCode = Buff(1) And &H7F
      End If
    End Set
  End Property


  Public Property VALOR() As Object
    Get
      Dim XTag As BER_UNIV_CODE
      ' A TIPO of NO_TAG_CODE means no override, so the tag number decides the conversion.
      If lTipo = BER_UNIV_CODE.NO_TAG_CODE Then
        XTag = lUniCode
      Else
        XTag = lTipo
      End If

      Select Case XTag
        Case BER_UNIV_CODE.INTEGER_TAG_CODE
          Dim Res As Integer
          Dim Buff() As Byte
          Array.Resize(Buff, 4)

          ' Content is big-endian two's complement of one to four bytes; it is reversed into a
          ' little-endian buffer and sign-extended with &HFF. For example, [FF 38] gives bytes 38
          ' FF FF FF = -200. Empty or longer content matches no case and yields 0.
          Select Case lConteudo.Length - 1
            Case 0
              Buff(0) = lConteudo(0)
              If Buff(0) > 127 Then
                Buff(1) = &HFF
                Buff(2) = &HFF
                Buff(3) = &HFF
              End If

            Case 1
              Buff(0) = lConteudo(1)
              Buff(1) = lConteudo(0)
              If Buff(1) > 127 Then
                Buff(2) = &HFF
                Buff(3) = &HFF
              End If

            Case 2
              Buff(0) = lConteudo(2)
              Buff(1) = lConteudo(1)
              Buff(2) = lConteudo(0)
              If Buff(2) > 127 Then
                Buff(3) = &HFF
              End If

            Case 3
              Buff(0) = lConteudo(3)
              Buff(1) = lConteudo(2)
              Buff(2) = lConteudo(1)
              Buff(3) = lConteudo(0)

          End Select
          Res = BitConverter.ToInt32(Buff, 0)
          Return Res

        Case BER_UNIV_CODE.OCTETSTRING_TAG_CODE
          Return Me.ToHex(Me.CONTEUDO)

        Case BER_UNIV_CODE.IA5STRING_TAG_CODE
          Return System.Text.Encoding.ASCII.GetString(lConteudo)

        Case BER_UNIV_CODE.BOOLEAN_TAG_CODE
          ' Needs at least one content byte; any non-zero first byte counts as True.
          If lConteudo(0) > 0 Then Return True Else Return False

        Case Else
          Return Nothing
      End Select
    End Get
    Set(Value As Object)
      Dim XTag As BER_UNIV_CODE
      If lTipo = BER_UNIV_CODE.NO_TAG_CODE Then
        XTag = lUniCode
      Else
        XTag = lTipo
      End If
      Select Case XTag
        Case BER_UNIV_CODE.INTEGER_TAG_CODE
          Dim Res() As Byte
          Res = GetBytes(CInt(Value))
          ' Uses the smallest byte count whose signed range holds the value and writes big-endian.
          ' For example, 200 falls outside -128..127, so it takes two bytes [00 C8], and the
          ' leading zero keeps it positive.
          If Value <= 127 And Value >= -128 Then
            Array.Resize(lConteudo, 1)
            lConteudo(0) = Res(0)
          ElseIf Value <= 32767 And Value >= -32768 Then
            Array.Resize(lConteudo, 2)
            lConteudo(0) = Res(1)
            lConteudo(1) = Res(0)
          ElseIf Value <= 8388607 And Value >= -8388608 Then
            Array.Resize(lConteudo, 3)
            lConteudo(0) = Res(2)
            lConteudo(1) = Res(1)
            lConteudo(2) = Res(0)
          ElseIf Value <= 2147483647 And Value >= -2147483648 Then
            Array.Resize(lConteudo, 4)
            lConteudo(0) = Res(3)
            lConteudo(1) = Res(2)
            lConteudo(2) = Res(1)
            lConteudo(3) = Res(0)
          End If

        Case BER_UNIV_CODE.OCTETSTRING_TAG_CODE
          ' Expects text such as "0A FF"; FromHex returns Nothing for blank text, which becomes
          ' empty content.
          lConteudo = FromHex(Value)
          If IsNothing(lConteudo) Then Array.Resize(lConteudo, 0)

        Case BER_UNIV_CODE.IA5STRING_TAG_CODE
          'Setar String 
          lConteudo = System.Text.Encoding.ASCII.GetBytes(Value)

        Case BER_UNIV_CODE.BOOLEAN_TAG_CODE
          Array.Resize(lConteudo, 1)
          ' True is written as &HFF and False as &H00; types not listed here leave the content
          ' unchanged.
          If Value = 0 Then lConteudo(0) = &H0 Else lConteudo(0) = &HFF

      End Select
    End Set
  End Property

  Public Property BER() As Byte()
    Get
      Dim TagId() As Byte
      Dim BuxLen() As Byte
      Dim Tot As Integer

      GC.Collect()

      ' Example: INTEGER 200, universal, primitive gives tag [02], length [02] and content [00
      ' C8], so the output is 02 02 00 C8 followed by EXTERNO.
      If IsNothing(lConteudo) Then Array.Resize(lConteudo, 0)

      TagId = MAKE_TAG_ID(lUniCode, lClasse, lForma)
      BuxLen = DEF_LEN(lConteudo)
      Tot = 0

      Dim Res As Integer = TagId.Length + (BuxLen.Length + lConteudo.Length)
      Dim Data() As Byte = Nothing
      Dim Data2() As Byte = Nothing
      Array.Resize(Data, Res)

      TagId.CopyTo(Data, Tot)
      Tot += TagId.Length

      BuxLen.CopyTo(Data, Tot)
      Tot += BuxLen.Length

      lConteudo.CopyTo(Data, Tot)

      Array.Resize(Data2, Data.Length + lExterno.Length)

      Data.CopyTo(Data2, 0)

      Buffer.BlockCopy(lExterno, 0, Data2, Data.Length, lExterno.Length)

      Return Data2
    End Get

    Set(Value As Byte())
      ' DEC_TAG takes its argument ByRef and turns Nothing into an empty array, so DEC_CONTEUDO
      ' never receives Nothing; both calls set class, form and tag number from the same leading
      ' bytes.
      Dim Buf() As Byte = Value
      Dim Buff() As Byte
      Buff = DEC_TAG(Buf)
      lConteudo = DEC_CONTEUDO(Buf)
    End Set
  End Property

#Region "Bit Conversores - HL/LH"

  ''' <summary>
  ''' Treats the bytes as big-endian: after the in-place reverse, byte i is weighted by 256^i. [1F
  ''' 28] gives &amp;H28 + &amp;H1F*256 = 7976.
  ''' </summary>
  Private Function BitConvToInt(Buff() As Byte, Optional size As Integer = 0) As Integer

    Dim Res As Integer = 0

    If size > 0 Then Array.Resize(Buff, size)

    Array.Reverse(Buff)
    For i = 0 To Buff.Length - 1
      Res += Buff(i) * Math.Pow(256, i)
    Next

    Return Res
  End Function

  Private Function BitConv(Int As Integer) As Byte()
    Dim Data() As Byte = GetBytes(Int)

    ' GetBytes is little-endian, so zero high bytes are trimmed from the end before reversing to
    ' big-endian, e.g. &HA1 gives A1 00 00 00, then [A1].
    If Data(3) = &H0 Then Array.Resize(Data, 3)
    If Data(2) = &H0 Then Array.Resize(Data, 2)
    If Data(1) = &H0 Then Array.Resize(Data, 1)

    Array.Reverse(Data)
    Return Data
  End Function

  ' Funções Auxiliares
  Public Function ToHex(Number() As Byte) As String

    ' Each byte becomes two uppercase hex digits, joined by single spaces, e.g. [0A FF] gives "0A
    ' FF"; an empty array gives "".
    Dim S As String
    Dim B As Byte
    Dim Res As String = ""

    For Each B In Number
      S = Hex(B).Trim.ToUpper
      Res = Res & IIf(S.Length = 1, "0" & S, S) & " "
    Next
    Return Res.Trim
  End Function

  Public Function FromHex(HexDec As String) As Byte()
    Dim hStr As String
    Dim Str() As String
    Dim Buff() As Byte
    Dim Idx As Integer
    Dim j As Integer
    Dim Chars() As Char = {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9", "A", "B", "C", "D", "E", "F"}

    If IsNothing(HexDec) Then HexDec = ""
    Dim Src As String = HexDec.Trim
    Str = Src.Split(" ")
    Buff = Nothing
    Idx = 0

    ' Empty tokens from repeated spaces are skipped; a single-digit token gets a leading zero;
    ' only the first two characters are used; a character outside 0-9/A-F adds nothing for its
    ' nibble. Blank input leaves Buff as Nothing.
    For Each hStr In Str
      If hStr <> "" Then
        Array.Resize(Buff, Idx + 1)
        hStr = hStr.Trim.ToUpper
        If hStr.Length = 1 Then hStr = "0" & hStr
        For j = 0 To UBound(Chars)
          If Chars(j) = Mid(hStr, 1, 1) Then
            Buff(Idx) = j * 16
            Exit For
          End If
        Next
        For j = 0 To UBound(Chars)
          If Chars(j) = Mid(hStr, 2, 1) Then
            Buff(Idx) += j
            Exit For
          End If
        Next
        Idx += 1
      End If
    Next

    Return Buff
  End Function

  ''' <summary>
  ''' Concatenates buff1 then buff2 into a new array, treating Nothing as empty.
  ''' </summary>
  Public Function Soma(buff1() As Byte, buff2() As Byte) As Byte()
    Dim Res() As Byte = Nothing

    If IsNothing(buff1) Then Array.Resize(buff1, 0)
    If IsNothing(buff2) Then Array.Resize(buff2, 0)

    Array.Resize(Res, buff1.Length + buff2.Length)
    buff1.CopyTo(Res, 0)
    Buffer.BlockCopy(buff2, 0, Res, buff1.Length, buff2.Length)

    Return Res
  End Function

#End Region


#Region "Encoder"

  ''' <summary>
  ''' Class and form bits are ORed into the first byte only, which in long form is the &amp;H1F
  ''' marker byte.
  ''' </summary>
  Private Function MAKE_TAG_ID(UniCode As BER_UNIV_CODE, pClasse As BER_CLASSE, pForma As BER_FORMA) As Byte()
    Dim Buff() As Byte

    Buff = MAKE_TAG_ID_CODE(UniCode)
    Buff(0) = Buff(0) Or pClasse Or pForma
    Return Buff

  End Function

  ''' <summary>
  ''' Returns the content bytes of the element at the start of buff and stores every byte after it
  ''' in lExterno. Example: [30 03 02 01 05 04 00] gives content [02 01 05] and lExterno [04 00].
  ''' </summary>
  Private Function DEC_CONTEUDO(buff() As Byte) As Byte()

    Dim data() As Byte = Nothing
    Dim data2() As Byte = Nothing
    Dim k As Integer
    Dim len As Integer
    Dim LTag As Integer
    Dim i As Integer

    ' An empty buffer returns at once and leaves lExterno as it was.
    If buff.Length = 0 Then Return buff

    LTag = DEC_TAG(buff).Length
    k = LTag

    If LTag >= buff.Length Then
      Throw New ArgumentException("Comprimento BER ausente no buffer.", "buff")
    End If

    ' Short form: one length byte holds the content length. Long form: the low 7 bits count the
    ' length bytes that follow, and only counts 1 to 3 are read; other counts leave the content
    ' length at 0.
    If buff(LTag) < &H80 Then
      len = 1
      i = buff(LTag)
    Else
      len = buff(LTag) And &H7F
      If len <= 3 AndAlso LTag + len >= buff.Length Then
        Throw New ArgumentException("Comprimento BER excede o buffer.", "buff")
      End If
      If len = 1 Then
        i = buff(1 + LTag)
      ElseIf len = 2 Then
        i = CInt(buff(1 + LTag) * 256 + buff(2 + LTag))
      ElseIf len = 3 Then
        i = CInt(buff(1 + LTag) * 65536 + buff(2 + LTag) * 256 + buff(3 + LTag))
      End If
      ' len now counts every length byte including the first, e.g. 81 C8 gives 2 bytes and content
      ' length 200.
      len += 1
    End If

    ' len becomes the offset where content starts; after adding i it marks where the trailing
    ' bytes begin.
    len += LTag

    If i < 0 OrElse i > buff.Length - len Then
      Throw New ArgumentException("Comprimento BER excede o buffer.", "buff")
    End If

    Array.Resize(data, i)

    Buffer.BlockCopy(buff, len, data, 0, i)

    len += i

    Array.Resize(data2, buff.Length - len)
    Buffer.BlockCopy(buff, len, data2, 0, data2.Length)
    lExterno = data2

    Return data
  End Function

  ''' <summary>
  ''' Chooses the identifier layout by tag number: below 31 fits in the first byte, below 128 needs
  ''' &amp;H1F plus one byte, below 16384 needs &amp;H1F plus two base-128 bytes; larger numbers
  ''' give Nothing.
  ''' </summary>
  Private Function MAKE_TAG_ID_CODE(cd As Long)
    If cd < 31 Then
      Return MAKE_TAG_ID_CODE1(cd)
    ElseIf cd < 128 Then
      Return MAKE_TAG_ID_CODE2(cd)
    ElseIf cd < 16384 Then
      Return MAKE_TAG_ID_CODE3(cd)
    End If
    Return Nothing
  End Function

  Private Function MAKE_TAG_ID_CODE1(cd As Long) As Byte()
    Dim Data() As Byte
    Array.Resize(Data, 1)
    Data(0) = cd
    Return Data
  End Function

  Private Function MAKE_TAG_ID_CODE2(cd As Long) As Byte()
    Dim Data() As Byte
    Array.Resize(Data, 2)
    Data(0) = &H1F
    Data(1) = cd
    Return Data
  End Function

  ''' <summary>
  ''' Base-128 with the high bit set on all but the last byte, e.g. 200 gives 1F 81 48.
  ''' </summary>
  Private Function MAKE_TAG_ID_CODE3(cd As Long) As Byte()
    Dim Data() As Byte
    Array.Resize(Data, 3)
    Data(0) = &H1F
    Data(1) = ((cd >> 7) And &H7F) Or &H80
    Data(2) = cd And &H7F
    Return Data
  End Function

  ''' <summary>
  ''' Short form only below 127, so a length of exactly 127 is written as 81 7F; 256 to 65535 use 82
  ''' plus two big-endian bytes; longer content gives Nothing.
  ''' </summary>
  Private Function DEF_LEN(lBER() As Byte) As Byte()

    If IsNothing(lBER) Then Return Nothing

    Dim len() As Byte = Nothing

    If lBER.Length < 127 Then
      Array.Resize(len, 1)
      len(0) = CInt(lBER.Length) And &H7F
    ElseIf lBER.Length < 256 Then
      Array.Resize(len, 2)
      len(0) = &H81
      len(1) = CInt(lBER.Length) And &HFF
    ElseIf lBER.Length < 65536 Then
      Array.Resize(len, 3)
      len(0) = &H82
      len(1) = (CInt(lBER.Length) And &HFF00) >> 8
      len(2) = CInt(lBER.Length) And &HFF
    End If

    Return len
  End Function

  ''' <summary>
  ''' Returns the identifier bytes at the start of buff and, as a side effect, sets lClasse, lForma
  ''' and lUniCode from them.
  ''' </summary>
  Private Function DEC_TAG(ByRef buff() As Byte) As Byte()
    Dim rez() As Byte
    Dim i As Integer
    Dim TagId() As Byte = Nothing

    If IsNothing(buff) Then Array.Resize(buff, 0)
    If buff.Length = 0 Then Return Nothing

    ' Low five bits all set mark the long form: bytes are gathered until a byte after the first
    ' has its high bit clear.
    If (buff(0) And &H1F) <> &H1F Then
      Array.Resize(TagId, 1)
      TagId(0) = buff(0)
    Else
      For i = 0 To UBound(buff)
        Array.Resize(TagId, i + 1)
        TagId(i) = buff(i)
        If i > 0 AndAlso buff(i) <= &H7F Then Exit For
      Next
    End If
    rez = TagId

    lClasse = rez(0) And &HC0
    lForma = rez(0) And &H20

    If rez.Length = 1 Then
      lUniCode = rez(0) And &H1F
    ElseIf rez.Length = 2 Then
      lUniCode = rez(1) And &H7F
    ElseIf rez.Length = 3 Then
      ' Two base-128 digits, e.g. BF 81 48 gives class CNTX, form CONS and tag (1 << 7) Or &H48 =
      ' 200.
      lUniCode = ((CInt(rez(1)) And &H7F) << 7) Or (CInt(rez(2)) And &H7F)
    End If
    Return TagId
  End Function

#End Region


End Class
