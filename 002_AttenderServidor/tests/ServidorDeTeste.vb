Imports System.Net.Sockets

''' <summary>
''' Test helper: the server as its start joins it (clsServidor: listeners, exchange link, passes),
''' run in this process against the exchange stand-in (started here, driven through its standard
''' input) and the database of scripts/db.sh. Ports: agents 15000, Concentre 13000, URA 14000,
''' exchange 17001; UDP monitor 8000 as the code fixes it.
''' </summary>
Friend Module ServidorDeTeste
    Private pabx As Process
    Public servidor As clsServidor
    Private ReadOnly trava As New Object
    Private parar As Boolean

    Public Sub Inicia()
        SyncLock trava
            If servidor IsNot Nothing Then Exit Sub
            Banco.Prepara()
            Dim p As New clsParametro
            p.PhoenixPortaTCP = 15000
            p.PhoenixHostTCP = "127.0.0.1"
            p.Concentre_Porta = 13000
            p.URA_Porta = 14000
            p.CTI_Draravo_Ip = "127.0.0.1"
            p.CTI_Draravo_Porta = 17001
            p.GravarLogErro = "1"
            p.GravarLogPacotes = "1"
            p.GravarLogEventos = "1"
            Dim raiz As String = IO.Path.GetFullPath(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", ".."))
            Dim info As New ProcessStartInfo("mono", """" & IO.Path.Combine(raiz, "stubs", "pabx", "bin", "Debug", "net48", "Pabx.exe") & """ 17001")
            info.UseShellExecute = False
            info.RedirectStandardInput = True
            info.RedirectStandardOutput = True
            pabx = Process.Start(info)
            pabx.StandardOutput.ReadLine()
            Dim dados As New clsData
            dados.AtualizaSenha("maria", "segredo")
            dados.AtualizaSenha("joao", "segredo")
            servidor = New clsServidor()
            Dim passos As New Threading.Thread(Sub()
                                                   Do Until parar
                                                       servidor.Servidor()
                                                   Loop
                                               End Sub)
            passos.IsBackground = True
            passos.Start()
            AddHandler AppDomain.CurrentDomain.ProcessExit, Sub()
                                                                parar = True
                                                                passos.Join(2000)
                                                                If Not pabx.HasExited Then pabx.Kill()
                                                            End Sub
        End SyncLock
    End Sub

    ''' <summary>A line to the exchange stand-in's control input (liga, fila, atende, desliga).</summary>
    Public Function Central(ByVal comando As String) As String
        SyncLock trava
            pabx.StandardInput.WriteLine(comando)
            Return pabx.StandardOutput.ReadLine()
        End SyncLock
    End Function

    ''' <summary>Ends every call the exchange stand-in still carries, so a test starts with none.</summary>
    Public Sub EncerraChamadas()
        Do
            Dim lista As String = Central("chamadas")
            If lista = "" Then Exit Do
            ' "id: parte=estado,parte=estado | ..." : the first party of the first call hangs up
            Central("desliga " & lista.Split(":"c)(1).Split("="c)(0).Trim())
        Loop
        Threading.Thread.Sleep(200)
    End Sub

    Public Function Dispositivo(ByVal ramal As String) As clsDispositivo
        SyncLock colDispositivo
            Return colDispositivo.FirstOrDefault(Function(d) d.ramal = ramal)
        End SyncLock
    End Function

    ''' <summary>The fields of a reply after its code and NSU.</summary>
    Public Function SemNsu(ByVal quadro As String) As String
        Return quadro.Substring(quadro.IndexOf(";"c, quadro.IndexOf(";"c) + 1) + 1)
    End Function

    ''' <summary>Waits until the condition holds (the server works in its own passes).</summary>
    Public Function Aguarda(ByVal condicao As Func(Of Boolean), Optional ByVal segundos As Double = 5) As Boolean
        Dim limite As Date = Now.AddSeconds(segundos)
        Do Until condicao()
            If Now > limite Then Return False
            Threading.Thread.Sleep(20)
        Loop
        Return True
    End Function
End Module

''' <summary>A desktop as the server sees it: a TCP socket on the agent port, STX/BEL frames.</summary>
Friend Class Agente
    Implements IDisposable
    Private ReadOnly cliente As TcpClient
    Private ReadOnly quadros As New List(Of String)
    Private resto As String = ""
    Private nsu As Integer = 1
    Public Apelido As String = ""

    Public Sub New()
        ServidorDeTeste.Inicia()
        cliente = New TcpClient("127.0.0.1", 15000)
    End Sub

    Public Sub Envia(ByVal texto As String)
        Dim bytes() As Byte = Text.Encoding.Default.GetBytes(Chr(3) & texto & Chr(7))
        cliente.GetStream().Write(bytes, 0, bytes.Length)
    End Sub

    ''' <summary>Sends code;NSU;fields and waits for the reply that starts with code;NSU.</summary>
    ''' <summary>Waits for the extension-state event 0;2 with this state code.</summary>
    Public Function Estado(ByVal codigo As Integer, Optional ByVal segundos As Double = 5) As String
        Return Espera("0;2;" & codigo & ";", segundos)
    End Function

    Public Function Pede(ByVal codigo As Integer, ByVal ParamArray campos() As String) As String
        nsu += 1
        Envia(codigo & ";" & nsu & ";" & String.Join(";", campos))
        Return Espera(codigo & ";" & nsu & ";")
    End Function

    ''' <summary>The first frame (not yet taken) that starts with the prefix, or Nothing.</summary>
    Public Function Espera(ByVal prefixo As String, Optional ByVal segundos As Double = 5, Optional ByVal emQualquerPonto As Boolean = False) As String
        Dim limite As Date = Now.AddSeconds(segundos)
        Do
            Dim achado As String = quadros.FirstOrDefault(Function(q) If(emQualquerPonto, q.Contains(prefixo), q.StartsWith(prefixo)))
            If achado IsNot Nothing Then
                quadros.Remove(achado)
                Return achado
            End If
            If Now > limite Then Return Nothing
            Dim s As NetworkStream = cliente.GetStream()
            If s.DataAvailable Then
                Dim buffer(65535) As Byte
                Dim n As Integer = s.Read(buffer, 0, buffer.Length)
                resto &= Text.Encoding.Default.GetString(buffer, 0, n)
                Do While resto.Contains(Chr(7))
                    Dim fim As Integer = resto.IndexOf(Chr(7))
                    quadros.Add(resto.Substring(0, fim).TrimStart(Chr(3)))
                    resto = resto.Substring(fim + 1)
                Loop
            Else
                Threading.Thread.Sleep(10)
            End If
        Loop
    End Function

    ''' <summary>
    ''' Logs in behind the licence: the test counts its own licence first. The server's hard-lock
    ''' pass zeroes it again within seconds (no dongle), so a refusal 10 is met by counting again.
    ''' </summary>
    Public Function Entra(ByVal apelido As String, ByVal ramal As String, Optional ByVal senha As String = "segredo", Optional ByVal tipo As String = "2") As String
        Me.Apelido = apelido
        Dim resposta As String = Nothing
        For tentativa As Integer = 1 To 5
            Banco.LicencaDeTeste(10)
            resposta = Pede(1, apelido, senha, "Vendas", ramal, tipo, "1.0.0.0")
            If resposta IsNot Nothing AndAlso Not resposta.EndsWith(";10") Then Exit For
        Next
        Return resposta
    End Function

    ''' <summary>Closing the socket is the logout; waits until the server has let the agent go.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        cliente.Close()
        If Apelido <> "" Then
            ServidorDeTeste.Aguarda(Function()
                                        Try
                                            For Each p As clsProcesso In colProcesso.Cast(Of clsProcesso).ToList()
                                                If p.Apelido = Apelido Then Return False
                                            Next
                                            Return True
                                        Catch ex As ArgumentOutOfRangeException
                                            ' the server changed the list while it was read: look again
                                            Return False
                                        End Try
                                    End Function)
        End If
    End Sub
End Class
