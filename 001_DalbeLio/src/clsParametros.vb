' Keeps the application's settings in an INI file named after the executable. Each setting is a
' property whose getter reads the Parametros section and whose setter writes straight back, with
' nothing cached between calls. The constructor must fill nome_arquivo before any property is
' used, because LeINI and Gravaini build the file path from it. GravaArquivoIni and LeArquivoIni
' handle other INI files in the startup folder, under any section. The database password passes
' through clsSecurity, so only Base64 ciphertext is stored. ListDevice fills a combo box with
' wave-input device names through winmm.
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.Marshal
Imports System.Windows.Forms.Application

Public Class clsParametros

#Region "API criar arquivo INI"
    'Declaração das funções de manipulação de arquivos Texto (.ini)
    Private Declare Auto Function WritePrivateProfileString Lib "Kernel32" (ByVal lpAppName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Int32
    Private Declare Auto Function GetPrivateProfileString Lib "Kernel32" (ByVal lpAppName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As System.Text.StringBuilder, ByVal nSize As Int32, ByVal lpFileName As String) As Int32
    ''' <summary>
    ''' Length of the inline device-name buffer: szPname is marshalled as a fixed 32-character field
    ''' so the structure layout matches the record waveInGetDevCaps fills.
    ''' </summary>
    Const MAXPNAMELEN = 32
    ''' <summary>
    ''' Executable path minus its last three characters, set in New; appending "ini" gives the
    ''' settings file used by LeINI and Gravaini.
    ''' </summary>
    Private nome_arquivo As String
#End Region
    ''' <summary>
    ''' Field order and sizes follow the native capability record, since the structure is passed by
    ''' reference and filled in place.
    ''' </summary>
    Private Structure WAVEINCAPS
        Public wMid As Short
        Public wPid As Short
        Public vDriverVersion As Integer
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=MAXPNAMELEN)> _
        Public szPname As String
        Public dwFormats As Integer
        Public wChannels As Short
        Public wReserved As Short
    End Structure
    Private Declare Function waveInGetNumDevs Lib "winmm.dll" () As Integer
    ''' <summary>
    ''' ANSI entry point, so the device name comes back as single-byte characters into the
    ''' 32-character field.
    ''' </summary>
    Private Declare Function waveInGetDevCaps Lib "winmm.dll" _
            Alias "waveInGetDevCapsA" (ByVal uDeviceID As Integer, _
            ByRef pwic As WAVEINCAPS, _
            ByVal cbwic As Integer) As Integer

    ''' <summary>
    ''' Appends one item per wave-input device, in device ID order 0 to n-1, after any items already
    ''' in the combo; with no devices waveInGetNumDevs gives 0 and nothing is added.
    ''' </summary>
    Public Sub ListDevice(ByRef Combo As ComboBox)
        On Error Resume Next
        Dim lDev As Long
        Dim varVeReg As Integer
        Dim wic As New WAVEINCAPS

        Dim lNumberOfDevices As Long = waveInGetNumDevs()
        For lDev = 0 To lNumberOfDevices - 1
            ' The same wic is reused on every pass, each call overwriting its fields before the
            ' name is read.
            varVeReg = waveInGetDevCaps(lDev, wic, Len(wic))
            Combo.Items.Add(wic.szPname)
        Next lDev

    End Sub

    ''' <summary>
    ''' Every property setter ends here: the value goes to the Parametros section of the
    ''' executable-named INI file, and the Windows call creates the file, section or key as needed.
    ''' </summary>
    Private Sub Gravaini(ByVal lpKeyName As String, ByVal lpString As String)

        Dim sName As String = "Parametros"
        WritePrivateProfileString(sName, lpKeyName, lpString, nome_arquivo & "ini")

    End Sub

    ''' <summary>
    ''' Returns default_value when the key or file is missing, and values longer than 499 characters
    ''' come back truncated to the 500-character buffer. The result is a string that typed
    ''' properties convert, so an Integer property holding non-numeric text throws on read.
    ''' </summary>
    Private Function LeINI(ByVal key_name As String, ByVal default_value As String) As String
        Dim szReturn As New System.Text.StringBuilder(500)
        GetPrivateProfileString("Parametros", key_name, default_value, szReturn, 500, nome_arquivo & "ini")
        LeINI = szReturn.ToString
    End Function

    Public Sub GravaArquivoIni(ByVal NomeAplicacao As String, ByVal key_name As String, ByVal Valor As String, ByVal NomeArquivo As String)
        'Grava dados no Arquivo INI passado por parametro
        NomeArquivo = Replace(NomeArquivo, "\", "")
        NomeArquivo = Application.StartupPath & "\" & NomeArquivo
        WritePrivateProfileString(NomeAplicacao, key_name, Valor, NomeArquivo & ".ini")
    End Sub

    ''' <summary>
    ''' Builds the same path as GravaArquivoIni for the same NomeArquivo, so the two pair up; a
    ''' missing key yields an empty string.
    ''' </summary>
    Public Function LeArquivoIni(ByVal NomeAplicacao As String, ByVal key_name As String, ByVal NomeArquivo As String) As String
        Dim szReturn As New System.Text.StringBuilder(500)
        NomeArquivo = Replace(NomeArquivo, "\", "")
        NomeArquivo = Application.StartupPath & "\" & NomeArquivo
        GetPrivateProfileString(NomeAplicacao, key_name, "", szReturn, 500, NomeArquivo & ".ini")
        LeArquivoIni = szReturn.ToString
    End Function

#Region "Retorna Parametros INI"


    ''' <summary>
    ''' Booleans are written as the text True or False, and the default 0 converts to False on read.
    ''' </summary>
    Public Property AlertaFilaEspera() As Boolean
        Get
            AlertaFilaEspera = LeINI("AlertaFilaEspera", 0)
        End Get
        Set(ByVal Value As Boolean)
            Gravaini("AlertaFilaEspera", Value)
        End Set
    End Property
    Public Property ArquivoAudio() As String
        Get
            ArquivoAudio = LeINI("ArquivoAudio", "")
        End Get
        Set(ByVal Value As String)
            Gravaini("ArquivoAudio", Value)
        End Set
    End Property
    Public Property AtendimentoAutomatico() As Boolean
        Get
            AtendimentoAutomatico = LeINI("AtendimentoAutomatico", 0)
        End Get
        Set(ByVal Value As Boolean)
            Gravaini("AtendimentoAutomatico", Value)
        End Set
    End Property
    Public Property Audio() As Integer
        Get
            Audio = LeINI("Audio", 0)
        End Get
        Set(ByVal Value As Integer)
            Gravaini("Audio", Value)
        End Set
    End Property
    ''' <summary>
    ''' Each getter passes its own default, returned only while the key is absent: here 5, elsewhere
    ''' 90 for NivelGravacao, 3000 for PortaIntegracao, 6 for Retencao and 8 for Rota. After any
    ''' write the stored text wins.
    ''' </summary>
    Public Property Captura() As Integer
        Get
            Captura = LeINI("Captura", 5)
        End Get
        Set(ByVal Value As Integer)
            Gravaini("Captura", Value)
        End Set
    End Property
    ''' <summary>
    ''' Shifts each character code by an amount built from a key that cycles 0, 3, 6, 9, 12, 15, 0,
    ''' ... across positions, multiplied by lMode, so a numeric lMode of 1 adds the shift and -1
    ''' (True) subtracts it.
    ''' </summary>
    Public Function Criptografa(ByVal sString, ByVal lMode) As String

        'sString = sentença ser criptografado/descriptografado
        'lMode = False 'Criptografar, True 'Descriptografar
        Dim bContador As Integer
        Dim lLoop As Integer
        Dim bKey As Integer
        Dim bTemp As String
        Dim sChar As String
        Dim sRet As String
        bTemp = ""
        sChar = ""
        sRet = ""
        For lLoop = 1 To Len(sString) 'For que controla as letras da frase
            bTemp = Asc(Mid(sString, lLoop, 1)) 'letra(s) a ser codificada
            For bContador = 5 To 1 Step -1 'Looping reverso
                ' Both quotients are positive for every lLoop from 1, so the first pass, with
                ' bContador = 5, takes this branch and exits. The shift is therefore (bKey + 65 +
                ' 25) × lMode = (bKey + 90) × lMode.
                If Not lLoop / bContador = 0 And Not bContador / lLoop = 0 Then 'Testa para evitar divisão por zero
                    ' Worked example: for the second character bKey is 3, so with lMode = 1 code
                    ' 65 becomes 65 + 93 = 158, and with lMode = -1 code 158 returns to 65.
                    bTemp = bTemp + (((bKey + 65) + (5 * bContador)) * lMode)
                    ' A result outside 0 to 255 leaves sChar unchanged, so the previous output
                    ' character (or nothing, at the start) is appended again.
                    If bTemp >= 0 And bTemp <= 255 Then sChar = Chr(bTemp) 'Testa para ver se o número está dentro dos parâmetros dos códigos ASC
                    Exit For
                End If
            Next bContador
            sRet = sRet & sChar
            ' bKey rises by 3 and wraps from 15 back to 0, repeating every six characters.
            bKey = bKey + IIf(bKey = 15, -15, 3)  'Se bKey==15 então subraia 15 senão some 3
        Next
        'bkey varia de 0 à 15
        Criptografa = sRet
    End Function
    Public Property DispositivoAudio() As Integer
        Get
            DispositivoAudio = LeINI("DispositivoAudio", 0)
        End Get
        Set(ByVal Value As Integer)
            Gravaini("DispositivoAudio", Value)
        End Set
    End Property
    ''' <summary>
    ''' The INI key is IPLanmeZoServer, not the property name. Renaming the key would leave values
    ''' already saved in existing files unread.
    ''' </summary>
    Public Property IPPhoenixServer() As String
        Get
            IPPhoenixServer = LeINI("IPLanmeZoServer", "")
        End Get
        Set(ByVal Value As String)
            Gravaini("IPLanmeZoServer", Value)
        End Set
    End Property
    Public Property LastGroup() As String
        Get
            LastGroup = LeINI("LastGroup", "")
        End Get
        Set(ByVal Value As String)
            Gravaini("LastGroup", Value)
        End Set
    End Property
    Public Property LastLogin() As String
        Get
            LastLogin = LeINI("LastLogin", "")
        End Get
        Set(ByVal Value As String)
            Gravaini("LastLogin", Value)
        End Set
    End Property
    Public Property LinhaExterna() As Integer
        Get
            LinhaExterna = LeINI("LinhaExterna", 0)
        End Get
        Set(ByVal Value As Integer)
            Gravaini("LinhaExterna", Value)
        End Set
    End Property
    Public Property NivelGravacao() As Integer
        Get
            NivelGravacao = LeINI("NivelGravacao", 90)
        End Get
        Set(ByVal Value As Integer)
            Gravaini("NivelGravacao", Value)
        End Set
    End Property
    Public Property PabxRotaAuto() As Boolean
        Get
            PabxRotaAuto = LeINI("PabxRotaAuto", False)
        End Get
        Set(ByVal Value As Boolean)
            Gravaini("PabxRotaAuto", Value)
        End Set
    End Property
    Public Property PermissaoPausa() As Boolean
        Get
            PermissaoPausa = LeINI("PermissaoPausa", False)
        End Get
        Set(ByVal Value As Boolean)
            Gravaini("PermissaoPausa", Value)
        End Set
    End Property
    ''' <summary>
    ''' Reads and writes the same PermissaoPausa key as the PermissaoPausa property, so setting
    ''' either changes both. Only the default differs: True here, False there.
    ''' </summary>
    Public Property PausaLogin() As Boolean
        Get
            PausaLogin = LeINI("PermissaoPausa", True)
        End Get
        Set(ByVal Value As Boolean)
            Gravaini("PermissaoPausa", Value)
        End Set
    End Property
    Public Property PortaIntegracao() As Integer
        Get
            PortaIntegracao = LeINI("PortaIntegracao", 3000)
        End Get
        Set(ByVal Value As Integer)
            Gravaini("PortaIntegracao", Value)
        End Set
    End Property
    ''' <summary>
    ''' The stored key is PortaLanmeZoServer. Changing it loses ports already saved.
    ''' </summary>
    Public Property PortaPhoenixServer() As Integer
        Get
            PortaPhoenixServer = LeINI("PortaLanmeZoServer", 5000)
        End Get
        Set(ByVal Value As Integer)
            Gravaini("PortaLanmeZoServer", Value)
        End Set
    End Property
    Public Property PrimeiroPlano() As Boolean
        Get
            PrimeiroPlano = LeINI("PrimeiroPlano", True)
        End Get
        Set(ByVal Value As Boolean)
            Gravaini("PrimeiroPlano", Value)
        End Set
    End Property
    Public Property Ramal() As String
        Get
            Ramal = LeINI("Ramal", "")
        End Get
        Set(ByVal Value As String)
            Gravaini("Ramal", Value)
        End Set
    End Property
    Public Property Retencao() As Integer
        Get
            Retencao = LeINI("Retencao", 6)
        End Get
        Set(ByVal Value As Integer)
            Gravaini("Retencao", Value)
        End Set
    End Property
    Public Property Rota() As Integer
        Get
            Rota = LeINI("Rota", 8)
        End Get
        Set(ByVal Value As Integer)
            Gravaini("Rota", Value)
        End Set
    End Property
    Public Property SempreVisivel() As Boolean
        Get
            SempreVisivel = LeINI("SempreVisivel", False)
        End Get
        Set(ByVal Value As Boolean)
            Gravaini("SempreVisivel", Value)
        End Set
    End Property
    Public Property RetornoLigacaoAbandonada() As Boolean
        Get
            RetornoLigacaoAbandonada = LeINI("RetornoLigacaoAbandonada", False)
        End Get
        Set(ByVal Value As Boolean)
            Gravaini("RetornoLigacaoAbandonada", Value)
        End Set
    End Property
    ''' <summary>
    ''' Kept as plain text in the INI file, unlike SenhaBanco, which goes through clsSecurity.
    ''' </summary>
    Public Property SenhaDiscagemPABX() As String
        Get
            SenhaDiscagemPABX = LeINI("SenhaDiscagemPABX", "")
        End Get
        Set(ByVal Value As String)
            Gravaini("SenhaDiscagemPABX", Value)
        End Set
    End Property
    Public Property TelaUsuario() As Integer
        Get
            TelaUsuario = LeINI("TelaUsuario", 0)
        End Get
        Set(ByVal Value As Integer)
            Gravaini("TelaUsuario", Value)
        End Set
    End Property
    ''' <summary>
    ''' The stored key is spelled CapturaChamda, and existing files hold the value under that
    ''' spelling.
    ''' </summary>
    Public Property CapturaChamada() As Boolean
        Get
            CapturaChamada = LeINI("CapturaChamda", False)
        End Get
        Set(ByVal Value As Boolean)
            Gravaini("CapturaChamda", Value)
        End Set
    End Property
    Public Property AgentePausa() As Boolean
        Get
            AgentePausa = LeINI("AgentePausa", False)
        End Get
        Set(ByVal Value As Boolean)
            Gravaini("AgentePausa", Value)
        End Set
    End Property
    Public Property SolicitarPausa() As Boolean
        Get
            SolicitarPausa = LeINI("SolicitarPausa", False)
        End Get
        Set(ByVal Value As Boolean)
            Gravaini("SolicitarPausa", Value)
        End Set
    End Property
    Public Property TipoGravacao() As Integer
        Get
            TipoGravacao = LeINI("TipoGravacao", 0)
        End Get
        Set(ByVal Value As Integer)
            Gravaini("TipoGravacao", Value)
        End Set
    End Property

    Public Property TipoIntegracao() As Integer
        Get
            TipoIntegracao = LeINI("TipoIntegracao", 0)
        End Get
        Set(ByVal Value As Integer)
            Gravaini("TipoIntegracao", Value)
        End Set
    End Property

    Public Property TmpLinha() As Integer
        Get
            TmpLinha = LeINI("TmpLinha", 0)
        End Get
        Set(ByVal Value As Integer)
            Gravaini("TmpLinha", Value)
        End Set
    End Property
    Public Property URLIntegracao() As String
        Get
            URLIntegracao = LeINI("URLIntegracao", "")
        End Get
        Set(ByVal Value As String)
            Gravaini("URLIntegracao", Value)
        End Set
    End Property
    Public Property UtilizarSenhaDiscagem() As Boolean
        Get
            UtilizarSenhaDiscagem = LeINI("UtilizarSenhaDiscagem", False)
        End Get
        Set(ByVal Value As Boolean)
            Gravaini("UtilizarSenhaDiscagem", Value)
        End Set
    End Property
    ''' <summary>
    ''' The same sKy and sIV must be used to write and to read SenhaDataBase, or previously stored
    ''' passwords no longer decrypt.
    ''' </summary>
    Private clsSeguranca As New clsSecurity
    ''' <summary>
    ''' Its ASCII form must be 32 bytes to fit the 256-bit key and block size set in clsSecurity;
    ''' sIV has the same requirement.
    ''' </summary>
    Private sKy As String = "KEY_PLACEHOLDER_32_CHARACTERS_00"
    Private sIV As String = "IV_PLACEHOLDER_32_CHARACTERS_000"
    Private strSenha As String = "DB_PASSWORD_PLACEHOLDER"
    Public Property SenhaBanco() As String
        Get
            Dim Ret As Object = LeINI("SenhaDataBase", "")
            ' An absent key reads back as the empty default, so strSenha is returned. Otherwise
            ' the stored Base64 text is decrypted, and text that fails to decrypt yields Nothing
            ' because DecryptRJ256 catches its own exceptions.
            If Ret = "" Then
                Return strSenha
            Else
                Return clsSeguranca.DecryptRJ256(sKy, sIV, Ret)
            End If
        End Get
        Set(ByVal Value As String)
            ' Only the Base64 ciphertext reaches the INI file, never the plain password.
            Dim Criptografia As Object = clsSeguranca.EncryptRJ256(sKy, sIV, Value)
            Gravaini("SenhaDataBase", Criptografia)
        End Set
    End Property
    Public Property ModuloWEB() As String
        Get
            ModuloWEB = LeINI("ModuloWEB", "")
        End Get
        Set(ByVal Value As String)
            Gravaini("ModuloWEB", Value)
        End Set
    End Property
    Public Property WindowTOP() As String
        Get
            WindowTOP = LeINI("WindowTOP", "0")
        End Get
        Set(ByVal Value As String)
            Gravaini("WindowTOP", Value)
        End Set
    End Property
    Public Property WindowLEFT() As String
        Get
            WindowLEFT = LeINI("WindowLEFT", "0")
        End Get
        Set(ByVal Value As String)
            Gravaini("WindowLEFT", Value)
        End Set
    End Property
    Public Property PopUP() As Integer
        Get
            PopUP = LeINI("PopUP", 0)
        End Get
        Set(ByVal Value As Integer)
            Gravaini("PopUP", Value)
        End Set
    End Property
    Public Property Qualificar() As Integer
        Get
            Qualificar = LeINI("Qualificar", 0)
        End Get
        Set(ByVal Value As Integer)
            Gravaini("Qualificar", Value)
        End Set
    End Property
    Public Property PowerDialing() As Integer
        Get
            PowerDialing = LeINI("PowerDialing", 0)
        End Get
        Set(ByVal Value As Integer)
            Gravaini("PowerDialing", Value)
        End Set
    End Property
    Public Property QualificarInternas() As Integer
        Get
            QualificarInternas = LeINI("QualificarInternas", 0)
        End Get
        Set(ByVal Value As Integer)
            Gravaini("QualificarInternas", Value)
        End Set
    End Property
    Public Property QualificarFechar() As Integer
        Get
            QualificarFechar = LeINI("QualificarFechar", 1)
        End Get
        Set(ByVal Value As Integer)
            Gravaini("QualificarFechar", Value)
        End Set
    End Property
    Public Property PosicaoTela() As Integer
        Get
            PosicaoTela = LeINI("PosicaoTela", 1)
        End Get
        Set(ByVal Value As Integer)
            Gravaini("PosicaoTela", Value)
        End Set
    End Property
    ''' <summary>
    ''' Derives the settings file from the executable path once, so every later read and write
    ''' targets the same file.
    ''' </summary>
    Public Sub New()
        Dim strFile As String
        strFile = Application.ExecutablePath
        Dim pos As Integer
        ' Cutting three characters keeps the dot: C:\app\prog.exe becomes C:\app\prog., and
        ' appending "ini" gives C:\app\prog.ini. An extension of any other length would give a
        ' different file name.
        pos = Len(strFile) - 3
        nome_arquivo = Mid(strFile, 1, pos)


    End Sub
    ''' <summary>
    ''' Integer settings are written as decimal text, e.g. 1 becomes "1", and read back by
    ''' converting the returned string; the default here is 1 rather than 0.
    ''' </summary>
    Public Property AudioPlugInWindows() As Integer
        Get
            AudioPlugInWindows = LeINI("AudioPlugInWindows", 1)
        End Get
        Set(ByVal Value As Integer)
            Gravaini("AudioPlugInWindows", Value)
        End Set
    End Property
    Public Property AudioNAudio() As Integer
        Get
            AudioNAudio = LeINI("AudioNAudio", 0)
        End Get
        Set(ByVal Value As Integer)
            Gravaini("AudioNAudio", Value)
        End Set
    End Property
    Public Property Linux() As Integer
        Get
            Linux = LeINI("Linux", 0)
        End Get
        Set(ByVal Value As Integer)
            Gravaini("Linux", Value)
        End Set
    End Property
    Public Property AtivarLOG() As Integer
        Get
            AtivarLOG = LeINI("AtivarLOG", 0)
        End Get
        Set(ByVal Value As Integer)
            Gravaini("AtivarLOG", Value)
        End Set
    End Property
#End Region

End Class
