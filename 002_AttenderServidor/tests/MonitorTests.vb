Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' The supervision peers of the running server (S18-S20) and its installer (S24): a test's own
''' sockets play the UDP monitor (8001 ← 8000), the Concentre poller and the URA.
''' </summary>
Public Class MonitorTests
    Implements IDisposable
    ''' <summary>
    ''' Plays the server's supervision peers from the test process. A UDP socket on 8001 sends
    ''' packets to 8000 and reads the answers, one TCP client polls Concentre on 13000, and another
    ''' plays the URA on 14000. Every test starts, and Dispose ends, with no call left at the
    ''' exchange, so events from one test do not reach the next. Datagrams are read in arrival order
    ''' from one shared queue, so each test consumes the answers in the order the server sends them.
    ''' The last test only inspects the service installer type through reflection.
    ''' </summary>
    Private Const FORA As String = "1133334444"
    ''' <summary>
    ''' The socket is created once for the class, so all tests share one bound port and one receive
    ''' queue.
    ''' </summary>
    Private Shared ReadOnly monitor As New UdpClient(New IPEndPoint(IPAddress.Loopback, 8001))

    Public Sub New()
        ServidorDeTeste.Inicia()
        EncerraChamadas()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        EncerraChamadas()
    End Sub

    ''' <summary>A datagram: '0' + length high bits, length low byte, code, data.</summary>
    Private Shared Sub Envia(ByVal codigo As Byte, Optional ByVal dados As String = "")
        Dim corpo() As Byte = Text.Encoding.Default.GetBytes(dados)
        ' n counts the three header bytes plus the data. For the packet-31 text below (30 bytes),
        ' n is 33 and the header is &H30, 33. For n=300 the header would be &H31, 44.
        Dim n As Integer = corpo.Length + 3
        Dim pacote() As Byte = New Byte() {CByte(&H30 + (n >> 8)), CByte(n And &HFF), codigo}.Concat(corpo).ToArray()
        monitor.Send(pacote, pacote.Length, "127.0.0.1", 8000)
    End Sub

    ''' <summary>The data of the next datagram with this code (others are skipped), or Nothing.</summary>
    Private Shared Function Recebe(ByVal codigo As Byte, Optional ByVal segundos As Double = 5) As String
        ' The loop polls Available instead of blocking in Receive, so a missing answer ends in
        ' Nothing at the deadline instead of hanging the test.
        Dim limite As Date = Now.AddSeconds(segundos)
        Do While Now < limite
            If monitor.Available > 0 Then
                Dim origem As New IPEndPoint(IPAddress.Any, 0)
                Dim dados() As Byte = monitor.Receive(origem)
                ' Datagrams shorter than three bytes, or carrying another code, are consumed and
                ' dropped here, so a later Recebe can never see them.
                If dados.Length >= 3 AndAlso dados(2) = codigo Then Return Text.Encoding.Default.GetString(dados, 3, dados.Length - 3)
            Else
                Threading.Thread.Sleep(10)
            End If
        Loop
        Return Nothing
    End Function

    <Fact>
    Public Sub MonitorRequestsAreAnswered()
        ' Code 1 is answered with a dotted address, and a code-5 datagram naming extension 201
        ' follows without another request.
        Envia(1)
        Assert.Matches("^\d+\.\d+\.\d+\.\d+$", Recebe(1))
        Assert.Contains("R;201-1;", Recebe(5))
        Envia(3)
        ' Settings come back as Key=Value lines ending in CRLF. The values checked are the ones
        ' Banco.Prepara and ServidorDeTeste.Inicia wrote.
        Dim ajustes As String = Recebe(3)
        Assert.Contains("BancoSQL=attender" & vbCrLf, ajustes)
        Assert.Contains("CTI_Draravo_Porta=17001" & vbCrLf, ajustes)
        Envia(6)
        Assert.Equal("SYSTEMSTATUS", Recebe(6))
        ' Request 8 is answered under code 6, not 8.
        Envia(8)
        Assert.Equal("UPGRADE HARDLOCK", Recebe(6))
        Envia(2)
        Assert.Equal("DISCONNECTED", Recebe(2))
    End Sub

    <Fact>
    Public Sub MonitorWritesSettingsAndReconnectsTheExchange()
        Dim antes As New clsParametro
        ' RamalControle is set to 100 first, so the wait below can pass only after packet 31 has
        ' written its last line.
        antes.RamalControle = "100"
        Envia(31, "QtdeFila=21" & vbCrLf & "RamalControle=105")
        ' each line is written in turn: the last one shows the packet done
        Assert.True(Aguarda(Function() New clsParametro().RamalControle.ToString = "105"))
        Assert.Equal(21, New clsParametro().QtdeFila)
        ' After answering code 7, the server links to the exchange again. The wait needs 201
        ' associated and given a crossref once more.
        Envia(7)
        Assert.NotNull(Recebe(7))
        Assert.True(Aguarda(Function() Dispositivo("201").CTI.bAssociate And Dispositivo("201").crossref <> ""))
        Envia(2)
    End Sub

    <Fact>
    Public Sub MonitorIsToldOfAgentsDevicesQueueLicenceAndLogouts()
        ' After request 6, the server sends a code-7 datagram mentioning HardLock and then a
        ' code-8 datagram, and the test takes them in that order.
        Envia(6)
        Recebe(6)
        Assert.Contains("HardLock", Recebe(7))
        Assert.NotNull(Recebe(8))
        Using maria As New Agente
            maria.Entra("maria", "201")
            Assert.Contains(";maria;", Recebe(4))
            Central("liga " & FORA & " 201")
            Assert.Contains("201", Recebe(5))
        End Using
        ' Leaving the Using closes maria's socket, and the logout is then reported under code 41
        ' with her nickname as the whole data.
        Assert.Equal("maria", Recebe(41))
        Envia(2)
    End Sub

    <Fact>
    Public Sub ConcentreAndPacket23GetTheExtensionSnapshot()
        Central("liga " & FORA & " 202")
        Central("atende 202")
        ' The test waits for 202 to be busy before polling, so that the snapshot already holds the
        ' answered call.
        Assert.True(Aguarda(Function() Dispositivo("202").estado = EstadoRamal.OCUPADO_ENTRANTE))
        Using poller As New TcpClient("127.0.0.1", 13000)
            Dim texto As String = ""
            ' TCP data can arrive in pieces, so text accumulates across reads until a '|' appears.
            Assert.True(Aguarda(Function()
                                    Dim s As NetworkStream = poller.GetStream()
                                    If s.DataAvailable Then
                                        Dim buffer(8191) As Byte
                                        texto &= Text.Encoding.Default.GetString(buffer, 0, s.Read(buffer, 0, buffer.Length))
                                    End If
                                    Return texto.Contains("|")
                                End Function))
            Assert.Contains("202;1;" & FORA & ";", texto)
        End Using
        Using agente As New Agente
            ' Request 23 asks for the same extension row on the agent socket. Because the row
            ' comes unframed, Espera searches anywhere inside a frame.
            agente.Envia("23;1;")
            ' the snapshot comes unframed: it reaches the desktop glued to the next frame
            Dim resto As String = agente.Espera("202;1;" & FORA & ";", 5, emQualquerPonto:=True)
            Assert.NotNull(resto)
        End Using
    End Sub

    <Fact>
    Public Sub UraScreenPopReachesTheAgentAndItsAnswersAreStored()
        Using maria As New Agente, ura As New TcpClient("127.0.0.1", 14000)
            maria.Entra("maria", "201")
            maria.Pede(4, "0")
            ' Each call writes one XML request and returns what a single Read brings within five
            ' seconds, at most 1024 bytes.
            Dim pergunta = Function(xml As String) As String
                               Dim bytes() As Byte = Text.Encoding.Default.GetBytes(xml)
                               ura.GetStream().Write(bytes, 0, bytes.Length)
                               Dim buffer(1023) As Byte
                               ura.ReceiveTimeout = 5000
                               Return Text.Encoding.Default.GetString(buffer, 0, ura.GetStream().Read(buffer, 0, buffer.Length))
                           End Function
            Central("liga " & FORA & " 203")
            Central("atende 203")
            Assert.True(Aguarda(Function() Dispositivo("203").estado = EstadoRamal.OCUPADO_ENTRANTE))
            Assert.Equal("<URA><acao>screenpop</acao><retorno>sucesso</retorno></URA>",
                         pergunta("<URA><acao>screenpop</acao><ramal>203</ramal><cpf>12345678900</cpf></URA>"))
            Assert.Equal("ok", Central("transfere 203 4000"))
            ' The transfer to 4000 rings maria (state 66), and the CPF from the earlier screen pop
            ' arrives inside that ring event.
            Dim tocando As String = maria.Estado(66)
            Assert.Contains("<cpf>12345678900</cpf>", tocando)
            Dim resposta As String = pergunta("<URA><acao>pesquisa</acao><ramal>201</ramal></URA>")
            ' Splitting on both tags leaves the text between <codigo> and </codigo> at index 1.
            ' That code is then used as the NumChamada of the stored URA answer.
            Dim codigo As String = resposta.Split(New String() {"<codigo>", "</codigo>"}, StringSplitOptions.None)(1)
            Assert.Equal("<URA><acao>resposta</acao><retorno>sucesso</retorno></URA>",
                         pergunta("<URA><acao>resposta</acao><codigo>" & codigo & "</codigo><nota>9</nota></URA>"))
            Assert.Contains("<nota>9</nota>", CStr(Banco.Executa("SELECT XmlResp FROM cti_ura WHERE NumChamada=" & codigo)))
        End Using
    End Sub

    <Fact>
    Public Sub ServiceInstallerIsOfferedForTheDirecTIService()
        ' Finds the single type in the service assembly marked RunInstaller(True). Single throws
        ' if there is none or more than one.
        Dim tipo As Type = GetType(ServicePhoenixCTI).Assembly.GetTypes().Single(Function(t) t.GetCustomAttributes(GetType(ComponentModel.RunInstallerAttribute), False).Cast(Of ComponentModel.RunInstallerAttribute).Any(Function(a) a.RunInstaller))
        Dim instalador As System.Configuration.Install.Installer = CType(Activator.CreateInstance(tipo), System.Configuration.Install.Installer)
        Dim servico As ServiceProcess.ServiceInstaller = instalador.Installers.OfType(Of ServiceProcess.ServiceInstaller).Single()
        Assert.Equal(New ServicePhoenixCTI().ServiceName, servico.ServiceName)
        Assert.Equal(ServiceProcess.ServiceStartMode.Automatic, servico.StartType)
        Assert.Equal(ServiceProcess.ServiceAccount.LocalSystem, instalador.Installers.OfType(Of ServiceProcess.ServiceProcessInstaller).Single().Account)
    End Sub
End Class
