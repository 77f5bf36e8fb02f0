''' <summary>
''' Reads and writes application settings in the Parametros section of an INI file named after the
''' entry assembly, through the nested RegistroINI wrapper over the Windows profile-string
''' functions. Every property goes to the file on each get and set, with nothing cached, so any
''' instance sees edits made by another at once. Values are stored as text. Typed getters convert
''' the returned string implicitly, except those that pass it through Val. SenhaSQL runs through
''' Criptografa in both directions, so the file holds only the shifted password. StringConexao
''' assembles an ODBC connection string from the SQL properties.
''' </summary>
Public Class clsParametro

    ''' <summary>
    ''' One wrapper per clsParametro instance; its constructor fixes the INI path from the entry
    ''' assembly.
    ''' </summary>
    Private PhoenixKey As New RegistroINI


    Property CallBackDialing() As String
        Get
            Return PhoenixKey.GetValue("CallBackDialing", "")

        End Get
        Set(ByVal value As String)
            PhoenixKey.SetValue("CallBackDialing", value)
        End Set
    End Property
    Property DISA() As Integer
        Get
            ' The numeric default reaches GetValue as the text 0, and the result is converted back
            ' to Integer, so non-numeric text in the file throws InvalidCastException here.
            Return PhoenixKey.GetValue("DISA", 0)


        End Get
        Set(ByVal value As Integer)
            PhoenixKey.SetValue("DISA", value)
        End Set
    End Property

    Property DraravoRamalFila() As String
        Get
            Return PhoenixKey.GetValue("DraravoRamalFila", "")

        End Get
        Set(ByVal value As String)
            PhoenixKey.SetValue("DraravoRamalFila", value)
        End Set
    End Property
    Property Ogm() As Integer
        Get
            Return PhoenixKey.GetValue("Ogm", 1)


        End Get
        Set(ByVal value As Integer)
            PhoenixKey.SetValue("Ogm", value)
        End Set
    End Property
    Property OgmAtivo() As Boolean
        Get
            ' Text to Boolean: 0 gives False and any other number gives True. The setter writes
            ' True or False, which reads back unchanged.
            Return PhoenixKey.GetValue("OgmAtivo", 0)


        End Get
        Set(ByVal value As Boolean)
            PhoenixKey.SetValue("OgmAtivo", value)
        End Set
    End Property

    Property FilaMsg() As Boolean
        Get

            Return PhoenixKey.GetValue("FilaMsg", 0)
        End Get
        Set(ByVal value As Boolean)
            PhoenixKey.SetValue("FilaMsg", value)
        End Set
    End Property
    Property AtendeTronco() As Boolean
        Get

            Return PhoenixKey.GetValue("AtendeTronco", 1)
        End Get
        Set(ByVal value As Boolean)
            PhoenixKey.SetValue("AtendeTronco", value)
        End Set
    End Property
    Property BancoSQL() As String
        Get
            Dim NomeBanco As String = PhoenixKey.GetValue("BancoSQL", "")
            If NomeBanco = "" Then
                NomeBanco = ""
            End If

            Return NomeBanco
        End Get
        Set(ByVal value As String)
            PhoenixKey.SetValue("BancoSQL", value)
        End Set
    End Property

    Property DriverSQL() As String
        Get
            Return PhoenixKey.GetValue("DriverSQL", "{SQL Server}")
        End Get
        Set(ByVal value As String)
            PhoenixKey.SetValue("DriverSQL", value)
        End Set
    End Property
    Property GravarLogEventos() As String
        Get
            ' Typed as String with default 0; clsLog compares it with False in some places and
            ' with the text False in others, and the two comparisons treat 0 differently.
            Return PhoenixKey.GetValue("GravarLogEventos", 0)
        End Get
        Set(ByVal value As String)
            PhoenixKey.SetValue("GravarLogEventos", value)
        End Set
    End Property

    Property GravarLogPacotes() As String
        Get
            Return PhoenixKey.GetValue("GravarLogPacotes", 0)
        End Get
        Set(ByVal value As String)
            PhoenixKey.SetValue("GravarLogPacotes", value)
        End Set
    End Property

    Property GravarLogErro() As String
        Get
            Return PhoenixKey.GetValue("GravarLogErro", 0)
        End Get
        Set(ByVal value As String)
            PhoenixKey.SetValue("GravarLogErro", value)
        End Set
    End Property

    Property CTI_Ip() As String
        Get
            Return PhoenixKey.GetValue("CTI_Ip", "127.0.0.1")
        End Get
        Set(ByVal value As String)
            PhoenixKey.SetValue("CTI_Ip", value)
        End Set
    End Property

    Property CTI_Porta() As Integer
        Get
            Return PhoenixKey.GetValue("CTI_Porta", 33333)
        End Get
        Set(ByVal value As Integer)
            PhoenixKey.SetValue("CTI_Porta", value)
        End Set
    End Property
    Property CTI_Draravo_Ip() As String
        Get
            Return PhoenixKey.GetValue("CTI_Draravo_Ip", "127.0.0.1")
        End Get
        Set(ByVal value As String)
            PhoenixKey.SetValue("CTI_Draravo_Ip", value)
        End Set
    End Property

    Property CTI_Draravo_Porta() As Integer
        Get
            Return PhoenixKey.GetValue("CTI_Draravo_Porta", 7001)
        End Get
        Set(ByVal value As Integer)
            PhoenixKey.SetValue("CTI_Draravo_Porta", value)
        End Set
    End Property

    Property Fabricante() As String
        Get
            Return PhoenixKey.GetValue("Fabricante", "Callazo")
        End Get
        Set(ByVal value As String)
            PhoenixKey.SetValue("Fabricante", value)
        End Set
    End Property

    Property Modelo() As String
        Get
            Return PhoenixKey.GetValue("Modelo", "1")
        End Get
        Set(ByVal value As String)
            PhoenixKey.SetValue("Modelo", value)
        End Set
    End Property
    Property PhoenixPortaTCP() As Integer
        Get
            ' The key in the file is PortaTCP, not the property name. Val keeps only the leading
            ' number, so 5000x gives 5000 and text without digits gives 0 instead of throwing.
            Return Val(PhoenixKey.GetValue("PortaTCP", 5000))
        End Get
        Set(ByVal value As Integer)
            PhoenixKey.SetValue("PortaTCP", value)
        End Set
    End Property


    Property PhoenixHostTCP() As String
        Get
            ' Stored under the key HostTCP; the default is empty text.
            Return PhoenixKey.GetValue("HostTCP", "")
        End Get
        Set(ByVal value As String)
            PhoenixKey.SetValue("HostTCP", value)
        End Set
    End Property
    Property RamalControle() As String
        Get
            Return PhoenixKey.GetValue("RamalControle", "101")
        End Get
        Set(ByVal value As String)
            PhoenixKey.SetValue("RamalControle", value)
        End Set
    End Property
    Property QtdeFila() As Integer
        Get
            Return PhoenixKey.GetValue("QtdeFila", 20)
        End Get
        Set(ByVal value As Integer)
            PhoenixKey.SetValue("QtdeFila", value)
        End Set
    End Property
    Property UsuarioSQL() As String
        Get
            Return PhoenixKey.GetValue("UsuarioSQL", "")
        End Get
        Set(ByVal value As String)
            PhoenixKey.SetValue("UsuarioSQL", value)
        End Set
    End Property
    Property SenhaSQL() As String
        Get
            Dim Senha As String = PhoenixKey.GetValue("SenhaSQL", "")
            ' A blank stored value is returned as is, because decoding it would yield nothing
            ' anyway.
            If Senha.Trim <> "" Then
                Senha = Criptografa(Senha, -1)
            End If
            Return Senha
        End Get
        Set(ByVal value As String)
            ' Encoded with mode 1 so the matching getter, which decodes with -1, restores the
            ' original text.
            If value.Trim <> "" Then
                value = Criptografa(value, 1)
            End If
            PhoenixKey.SetValue("SenhaSQL", value)
        End Set
    End Property

    Property ServidorSQL() As String
        Get
            Return PhoenixKey.GetValue("ServidorSQL", "(local)")
        End Get
        Set(ByVal value As String)
            PhoenixKey.SetValue("ServidorSQL", value)
        End Set
    End Property

    ''' <summary>
    ''' With all defaults this yields driver={SQL Server};server=(local);database=;uid=;pwd= and
    ''' values are inserted unquoted.
    ''' </summary>
    ReadOnly Property StringConexao(Optional ByVal strSenha As String = "") As String
        Get
            Dim str_conexao = "driver=" & DriverSQL & ";"
            str_conexao &= "server=" & ServidorSQL & ";"
            str_conexao &= "database=" & BancoSQL & ";"
            str_conexao &= "uid=" & UsuarioSQL & ";"
            ' A non-empty argument replaces the stored password; an empty one falls back to the
            ' decoded SenhaSQL.
            If strSenha <> "" Then
                str_conexao &= "pwd=" & strSenha
            Else
                str_conexao &= "pwd=" & SenhaSQL
            End If
            Return str_conexao
        End Get
    End Property

    ''' <summary>
    ''' Same result as StringConexao with a required password argument.
    ''' </summary>
    ReadOnly Property Item(ByVal strSenha As String) As String
        Get
            Return StringConexao(strSenha)
        End Get
    End Property

    Property Concentre_Ip() As String
        Get
            Return PhoenixKey.GetValue("Concentre_Ip", "127.0.0.1")
        End Get
        Set(ByVal value As String)
            PhoenixKey.SetValue("Concentre_Ip", value)
        End Set
    End Property

    Property Concentre_Porta() As Integer
        Get
            Return Val(PhoenixKey.GetValue("Concentre_Porta", 3000))
        End Get
        Set(ByVal value As Integer)
            PhoenixKey.SetValue("Concentre_Porta", value)
        End Set
    End Property

    Property URA_Porta() As Integer
        Get
            Return Val(PhoenixKey.GetValue("URA_Porta", 4000))
        End Get
        Set(ByVal value As Integer)
            PhoenixKey.SetValue("URA_Porta", value)
        End Set
    End Property



    Property MonitoraRamais() As Boolean
        Get
            Return PhoenixKey.GetValue("MonitoraRamais", 0)
        End Get
        Set(ByVal value As Boolean)
            PhoenixKey.SetValue("MonitoraRamais", value)
        End Set
    End Property


    Property FormSizeW() As Integer
        Get
            ' Defaults of 1044 by 696 apply until a size is saved.
            Return PhoenixKey.GetValue("FormSizeW", 1044)
        End Get
        Set(ByVal value As Integer)
            PhoenixKey.SetValue("FormSizeW", value)
        End Set
    End Property

    Property FormSizeH() As Integer
        Get
            Return PhoenixKey.GetValue("FormSizeH", 696)
        End Get
        Set(ByVal value As Integer)
            PhoenixKey.SetValue("FormSizeH", value)
        End Set
    End Property




    ''' <summary>
    ''' Shifts each character code by an offset that depends on its position, and lMode sets the
    ''' lanmezoon. Decoding with -1 restores the input only while every shifted code stays within 0
    ''' to 255; otherwise the previous character is repeated.
    ''' </summary>
    Private Function Criptografa(ByVal sString, ByVal lMode) As String
        Dim i, lcount As Integer
        Dim sQuebra, sSaved, sMode As String
        Dim iValor As Integer = 0
        sQuebra = ""
        sSaved = ""
        sMode = ""

        ' Works one character at a time, so output length equals input length unless a shifted
        ' code falls outside 0 to 255.
        For i = 1 To Len(sString)
            sQuebra = (Asc(Mid(sString, i, 1)))
            lcount = 5
            While lcount >= 1
                ' With lcount starting at 5 and i at least 1, both quotients are non-zero, so the
                ' loop exits on its first pass and the offset is always iValor + 90.
                If (i / lcount <> 0) And (lcount / i <> 0) Then
                    ' Example with A (65) in mode 1 at the first position: 65 + (0 + 65 + 25) =
                    ' 155. Decoding 155 with -1 gives 155 - 90 = 65, back to A.
                    sQuebra = sQuebra + (iValor + 65 + (lcount * 5)) * lMode
                    ' When the code is out of range, sMode keeps its previous value, and at the
                    ' first position that is empty text, so nothing is appended.
                    If sQuebra >= 0 And sQuebra <= 255 Then
                        sMode = Chr(sQuebra)
                    End If
                    Exit While
                End If
                lcount = lcount - 1
            End While

            sSaved = sSaved & sMode
            ' iValor cycles 0, 3, 6, 9, 12, 15 and then back to 0, so offsets repeat every six
            ' characters: 90, 93, 96, 99, 102, 105.
            iValor = iValor + IIf(iValor = 15, -15, 3)
        Next i

        Criptografa = sSaved

    End Function

    ''' <summary>
    ''' Thin wrapper over GetPrivateProfileString and WritePrivateProfileString that always uses the
    ''' Parametros section of one file.
    ''' </summary>
    Private Class RegistroINI

        Private nome_arquivo As String

        ''' <summary>
        ''' Auto lets the runtime pick the ANSI or Unicode entry point and marshal the strings to
        ''' match.
        ''' </summary>
        Private Declare Auto Function GetPrivateProfileString Lib "Kernel32" _
                  (ByVal lpAppName As String, ByVal lpKeyName As String, _
                  ByVal lpDefault As String, ByVal lpReturnedString As System.Text.StringBuilder, _
                  ByVal nSize As Integer, ByVal lpFileName As String) As Integer

        Private Declare Auto Function WritePrivateProfileString Lib "Kernel32" (ByVal lpAppName As String, _
           ByVal lpKeyName As String, ByVal lpString As String, _
           ByVal lpFileName As String) As Integer

        Public Sub SetValue(ByVal lpKeyName As String, ByVal lpString As String)
            ' A key that does not exist yet is created on write, and a missing file is created
            ' too.
            WritePrivateProfileString("Parametros", lpKeyName, lpString, nome_arquivo & "ini")
        End Sub

        Public Function GetValue(ByVal key_name As String, ByVal default_value As String) As String
            ' Make a buffer and get the data.
            Dim key_value As New System.Text.StringBuilder(500)
            ' Returns default_value when the key or file is absent. The 500-character buffer holds
            ' at most 499 characters, so longer values come back truncated.
            GetPrivateProfileString("Parametros", key_name, default_value, key_value, 500, nome_arquivo & "ini")

            ' Return the result.
            Return key_value.ToString()
        End Function

        Public Sub New()
            nome_arquivo = Reflection.Assembly.GetEntryAssembly().Location()
            ' Removes the last three characters and keeps the dot, so Srv.exe plus ini becomes
            ' Srv.ini, next to the executable.
            Dim tam = Len(nome_arquivo) - 3
            nome_arquivo = Mid(nome_arquivo, 1, tam)
        End Sub

    End Class



End Class
