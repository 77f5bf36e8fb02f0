' Reads the identifier of an attached Unikey hardware key and reports license counts through
' PritenoSecurity. GetHardkeyId builds a 16-hex-digit ID straight from the key through the Unikey
' API. It compares that ID with the serial string PritenoSecurity reports, and returns it as
' colon-separated byte pairs only when the two match. The four license getters each query
' PritenoSecurity for one product code and then call finalize. Failures become an empty string or
' zero instead of an exception.
Imports Unikey.Net.Apis

Public Class CallazoLanmezoSecurity

#Region "Erros HardKey"

    ''' <summary>
    ''' Every Unikey call below is checked against SUCCESS; the other constants in this region give
    ''' names to nonzero result codes.
    ''' </summary>
    Private Const SUCCESS As Integer = 0
    Private Const ERROR_UNIKEY_NOT_FOUND As Integer = 200
    Private Const ERROR_UNIKEY_INVALID_PASSWORD As Integer = 201
    Private Const ERROR_UNIKEY_INVALID_PASSWORD_OR_ID As Integer = 202
    Private Const ERROR_UNIKEY_SET_SOFTID_FAILED As Integer = 203
    Private Const ERROR_INVALID_ADDR_OR_SIZE As Integer = 204
    Private Const ERROR_UNIKEY_UNKNOWN_COMMAND As Integer = 205
    Private Const ERROR_UNIKEY_READ_MEMORY As Integer = 207
    Private Const ERROR_UNIKEY_WRITE_MEMORY As Integer = 208
    Private Const ERROR_UNIKEY_RANDOM As Integer = 209
    Private Const ERROR_UNIKEY_SEED As Integer = 210
    Private Const ERROR_UNIKEY_CALCULATE As Integer = 211
    Private Const ERROR_UNIKEY_NEED_OPEN As Integer = 212
    Private Const ERROR_UNIKEY_OPEN_OVERFLOW As Integer = 213
    Private Const ERROR_UNIKEY_NOMORE As Integer = 214
    Private Const ERROR_UNIKEY_UNIKEYNEED_FIND As Integer = 215
    Private Const ERROR_UNIKEY_MODULE As Integer = 216
    Private Const ERROR_UNIKEY_AR_BAD_COMMAND As Integer = 217
    Private Const ERROR_UNIKEY_AR_UNKNOWN_OPCODE As Integer = 218
    Private Const ERROR_UNIKEY_AR_WRON_GBEGIN As Integer = 219
    Private Const ERROR_UNIKEY_AR_WRONG_END As Integer = 220
    Private Const ERROR_UNIKEY_AR_VALUE_OVERFLOW As Integer = 221
    Private Const ERROR_UNIKEY_INVALID_KEY As Integer = 222
    Private Const ERROR_UNIKEY_VERIFY_ADV_PASSWORD As Integer = 223
    Private Const ERROR_UNIKEY_INVALID_KEY_STORE As Integer = 224
    Private Const ERROR_UNIKEY_GENERATE_NEW_PASSWORD As Integer = 225
    Private Const ERROR_UNIKEY_READ_UPDATETAG As Integer = 226
    Private Const ERROR_UNIKEY_WRITE_UPDATETAG As Integer = 227
    Private Const ERROR_UNIKEY_ENCRYPT_FAILED As Integer = 228
    Private Const ERROR_UNIKEY_DECRYPT_FAILED As Integer = 229
    Private Const ERROR_UNIKEY_READ_TIME As Integer = 230
    Private Const ERROR_UNIKEY_WRITE_TIME As Integer = 231
    Private Const ERROR_UNIKEY_WRITE_TIME_MODULE As Integer = 232
    Private Const ERROR_UNIKEY_COMPARE_TIME_MODULE As Integer = 233
    Private Const ERROR_UNIKEY_TIME_MODULE_NOT_NULL As Integer = 234
    Private Const ERROR_UNIKEY_TIME_MODULE_OVERDUR As Integer = 235
    Private Const ERROR_UNIKEY_ALREADY_LOCKED As Integer = 236

    Private Const NET_UNIEKY_ERROR_BASE As Integer = 100
    Private Const NET_UNIKEY_MEMORY_ERROR As Integer = 101
    Private Const NET_UNIKEY_SEND_ERROR As Integer = 102
    Private Const NET_UNIKEY_RECEIVE_ERROR As Integer = 103
    Private Const NET_UNIKEY_MESSAGE_WRONG As Integer = 104
    Private Const NET_UNIKEY_SETUP_SOCKET_ERROR As Integer = 105
    Private Const NET_UNIKEY_CLIENT_EXSIT As Integer = 106
    Private Const NET_UNIKEY_TOO_MANY_CLIENT As Integer = 107
    Private Const NET_UNIKEY_IN_BLACKLIST As Integer = 108
    Private Const NET_UNIKEY_OUT_WHITELIST As Integer = 109
    Private Const NET_UNIKEY_MESSAGE_CHANGE As Integer = 110
    Private Const NET_UNIKEY_AREADY_START As Integer = 111
    Private Const NET_UNIKEY_SOCKET_INIT_FAILED As Integer = 112
    Private Const NET_UNIKEY_SOCKET_BIND_FAILED As Integer = 113
    Private Const NET_UNIKEY_SOCKET_LISTEN_FAILED As Integer = 114
    Private Const NET_UNIKEY_START_UDP_SERVER_FAILED As Integer = 115
    Private Const NET_UNIKEY_TOO_LONG_MESSAGE As Integer = 116
    Private Const NET_UNIKEY_NOT_WORKING As Integer = 117
    Private Const NET_UNIKEY_DISCARD_BY_SERVER As Integer = 118

    ''' <summary>
    ''' These public negative values do not overlap the positive 100-series network codes or the
    ''' 200-series key codes above.
    ''' </summary>
    Public Const CALLAZO_FILE_ALREDY_SENT As Integer = -400
    Public Const CALLAZO_FILE_FORMAT_INCORRECT As Integer = -401
    Public Const CALLAZO_FILE_NOT_EXISTS As Integer = -402
    Public Const CALLAZO_FILE_HARDKEY_ID_INCORRECT As Integer = -403
    Public Const CALLAZO_HARDKEY_NOT_FOUND As Integer = -100
    Public Const CALLAZO_HARDKEY_SUCCESS As Integer = 0

#End Region

#Region "Declaracoes, enumeracoes e constantes"

    ' constantes que sao utilizadas pelas funcoes, usado por redundancia
    Private Const pPassword1 As UShort = 35740
    ''' <summary>
    ''' GetHardKeyIdDirect passes pPassword1 and pPassword2 to UniKey_User_Logon.
    ''' </summary>
    Private Const pPassword2 As UShort = 39769
    Private Const pPassword3 As UShort = 2611
    Private Const pPassword4 As UShort = 19951
#End Region

    ''' <summary>
    ''' Retorna o hardkey ID caso essa seja callazo
    ''' </summary>
    Private Function GetHardKeyIdDirect() As String

        Dim retorno As Long
        Dim hid As Long
        Dim ndx As Integer
        Dim total As Long
        Dim hardKeyId As String
        Dim listHdk(32) As Long
        Dim lista2(16) As Long
        Dim max As Long = 0
        Dim i As Integer = 0

        ' As used below, listHdk holds the handle of each found key and lista2 holds its hardware
        ' ID, with max set to the number found; the arrays have 33 and 17 slots.
        retorno = UnikeyAppApis.UniKey_Find(listHdk, lista2, max)
        If retorno <> SUCCESS Then
            Return ""
        End If

        ' Tries each found key in order with the password pair and keeps the index of the first
        ' one that accepts it; i counts from 1, so i - 1 indexes the zero-based arrays. If none
        ' accepts, retorno keeps the last failing code and the method returns an empty string.
        For i = 1 To max
            retorno = UnikeyAppApis.UniKey_User_Logon(listHdk(i - 1), pPassword1, pPassword2)
            If retorno = SUCCESS Then
                ndx = i - 1
                Exit For
            End If
        Next i
        If retorno <> SUCCESS Then
            Return ""
        End If

        hid = lista2(ndx)

        ' UniKey_User_Logon() returns different HID value and actual HID value if advanced password was modified, reload the Hardware ID here
        total = 0
        ' The soft ID is read from the same handle that logged on and becomes the upper half of
        ' the result.
        retorno = UnikeyAppApis.UniKey_Read_SoftID(listHdk(ndx), total)
        If retorno <> SUCCESS Then
            Return ""
        End If

        ' Each part is padded to eight uppercase hex digits, soft ID first; for example total = 26
        ' and hid = 255 give "0000001A000000FF".
        hardKeyId = total.ToString("X8") & hid.ToString("X8")
        Return hardKeyId
    End Function

    ''' <summary>
    ''' Returns the count verifyProductLicense gives for product code 4000, or 0 if anything throws;
    ''' finalize runs only when the check returns normally.
    ''' </summary>
    Public Function GetNumberOfLicencesOfPa() As Integer
        Try
            Dim retorno As Integer
            retorno = PritenoSecurity.verifyProductLicense(4000)
            PritenoSecurity.finalize()
            Return retorno
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as GetNumberOfLicencesOfPa, with product code 4001.
    ''' </summary>
    Public Function GetNumberOfLicencesOfSupervisor() As Integer
        Try
            Dim retorno As Integer
            retorno = PritenoSecurity.verifyProductLicense(4001)
            PritenoSecurity.finalize()
            Return retorno
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Same pattern, with product code 4002.
    ''' </summary>
    Public Function GetNumberOfLicencesOfPowerDialing() As Integer
        Try
            Dim retorno As Integer
            retorno = PritenoSecurity.verifyProductLicense(4002)
            PritenoSecurity.finalize()
            Return retorno
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Same pattern, with product code 4003.
    ''' </summary>
    Public Function GetNumberOfLicencesOfIntegracao() As Integer
        Try
            Dim retorno As Integer
            retorno = PritenoSecurity.verifyProductLicense(4003)
            PritenoSecurity.finalize()
            Return retorno
        Catch ex As Exception
            Return 0
        End Try
    End Function

    Public Function GetHardkeyId() As String
        Dim id As String
        Dim id2 As String
        Dim id3 As String
        Dim temp As String()
        Dim i As Integer
        Try
            ' The ID read through PritenoSecurity and the one read straight from the key must
            ' match exactly, letter case included, before anything is returned.
            id3 = PritenoSecurity.getSerialIdAsString()
            id2 = GetHardKeyIdDirect()
            If id2.Equals(id3) Then
                'formata a hardkey de forma que só os números reais dela fiquem separados.
                temp = New String(8) {}
                ' Takes eight two-character slices at offsets 0, 2, ..., 14, so id2 must have at
                ' least 16 characters; when both IDs are empty the first Substring throws and the
                ' catch returns an empty string.
                For i = 0 To 7
                    temp(i) = id2.Substring(2 * i, 2)
                Next
                ' temp has nine slots (0 to 8) but only eight are filled, so Join adds a colon
                ' before the empty last slot, and Remove strips it; "0000001A000000FF" becomes
                ' "00:00:00:1A:00:00:00:FF".
                id = String.Join(":", temp)
                id = id.Remove(id.Length - 1)
            Else
                id = ""
            End If
        Catch ex As Exception
            id = ""
        End Try
        ' finalize is called after the Try block, so it runs whether the IDs matched, differed or
        ' an exception was caught.
        PritenoSecurity.finalize()
        Return id
    End Function

    Public Function WriteFileLicence(ByVal FileName As String) As Integer
        ' Passes the file name straight through and returns PritenoSecurity's result unchanged,
        ' with no exception handling and no finalize call.
        Return PritenoSecurity.writeFileLicence(FileName)
    End Function

End Class
