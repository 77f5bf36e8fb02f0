' STAND-IN for the telephone exchange (PABX) the server drives through clsDraravo. The exchange is a
' device that can't be had here: this small program plays it on a loopback port, with its own BER
' reading and writing (not the project's ASN.vb, so the two sides check each other).
' - The link: each message is a 2-byte big-endian length and a BER/ROSE body. It answers the
'   association (AARQ), lists its devices (opcode 51) from dispositivos.txt beside it, answers
'   MonitorStart (71) with a cross reference per device, and answers every other request with a
'   result, or with the error the server knows where the request can't be carried out.
' - The calls: it carries the calls the requests ask for (MakeCall, AnswerCall, ClearConnection,
'   ParkCall and retrieve, ConsultationCall, ConferenceCall, DivertCall, SendDTMFTones) and raises
'   the events (invoke 21) on every monitored device involved. An extension that hangs up
'   through the link, goes off-hook (MakeCall with no number) or dials the line's access code
'   (one or two digits: a trunk is seized, the number follows as DTMF) hears dial tone; if it
'   dials nothing within 3 seconds it hears a failed connection and the call is gone.
' - The outside world, on standard input or on the control port, one command a line:
'     liga <number> <extension>     an outside call on the trunk rings an extension
'     fila <number> <device>        an outside call on the trunk is queued to a routing device
'     atende <extension|number>     the party answers its ringing call
'     desliga <extension|number>    the party hangs up (the call ends)
'     transfere <extension> <device>  the extension hands its call over (e.g. an IVR port to a
'                                   routing device)
'     chamadas                      lists the calls
' Usage: mono Pabx.exe <port> [<control port>]
Module Central

    Private Class Dispositivo
        Public Nome As String
        Public Tipo As Integer
        Public Id As Integer
        Public Xref As Byte()
    End Class

    Private Class Parte
        Public Nome As String
        ' 0 null, 1 initiated, 2 alerting, 3 connected, 4 hold, 5 queued
        Public Estado As Integer
    End Class

    Private Class Chamada
        Public Id As Integer
        Public Chamador As String = ""
        Public Chamado As String = ""
        Public Tronco As String = ""
        Public Entrante As Boolean
        Public Estacionador As String = ""
        ' counts the times the caller was given dial tone on this call (see TomDeDiscar)
        Public Tom As Integer
        Public Partes As New List(Of Parte)
        Public Function Parte(ByVal nome As String) As Parte
            Return Partes.FirstOrDefault(Function(p) p.Nome = nome)
        End Function
    End Class

    Private Class Tlv
        Public Tag As Byte
        Public Valor As Byte()
        Public Filhos As New List(Of Tlv)
    End Class

    Private ReadOnly Dispositivos As New List(Of Dispositivo)
    Private ReadOnly Chamadas As New List(Of Chamada)
    Private ReadOnly Trava As New Object
    Private ProximaChamada As Integer = 1
    Private ProximoInvoke As Integer = 1
    Private Fluxo As NetworkStream

    Sub Main(ByVal args() As String)
        Dim pasta As String = IO.Path.GetDirectoryName(Reflection.Assembly.GetEntryAssembly().Location)
        For Each linha As String In IO.File.ReadAllLines(IO.Path.Combine(pasta, "dispositivos.txt"))
            Dim campos() As String = linha.Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
            If campos.Length < 2 OrElse campos(0).StartsWith("#") Then Continue For
            Dispositivos.Add(New Dispositivo With {.Nome = campos(0), .Tipo = CInt(campos(1)), .Id = Dispositivos.Count + 1})
        Next
        Dim escuta As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        escuta.Start()
        Fundo(Sub()
                  Do
                      Dim cliente As TcpClient = escuta.AcceptTcpClient()
                      cliente.NoDelay = True
                      Fundo(Sub() Enlace(cliente))
                  Loop
              End Sub)
        If args.Length > 1 Then
            Dim controle As New TcpListener(IPAddress.Loopback, CInt(args(1)))
            controle.Start()
            Fundo(Sub()
                      Do
                          Dim cliente As TcpClient = controle.AcceptTcpClient()
                          Fundo(Sub() Controla(New IO.StreamReader(cliente.GetStream()), New IO.StreamWriter(cliente.GetStream()) With {.AutoFlush = True}))
                      Loop
                  End Sub)
        End If
        Console.WriteLine("PABX stand-in on 127.0.0.1:" & args(0) & ", " & Dispositivos.Count & " devices")
        Controla(Console.In, Console.Out)
        If args.Length > 1 Then Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

    Private Sub Fundo(ByVal acao As Threading.ThreadStart)
        Dim t As New Threading.Thread(acao)
        t.IsBackground = True
        t.Start()
    End Sub

#Region "Control input: the outside world"
    Private Sub Controla(ByVal entrada As IO.TextReader, ByVal saida As IO.TextWriter)
        Do
            Dim linha As String = entrada.ReadLine()
            If linha Is Nothing Then Exit Do
            Dim p() As String = linha.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
            If p.Length = 0 Then Continue Do
            Dim resposta As String = "ok"
            SyncLock Trava
                Select Case p(0).ToLower
                    Case "liga"
                        If p.Length < 3 OrElse Achar(p(2)) Is Nothing Then resposta = "erro" Else LigaDeFora(p(1), p(2))
                    Case "fila"
                        If p.Length < 3 OrElse Achar(p(2)) Is Nothing Then resposta = "erro" Else Fila(p(1), p(2))
                    Case "atende"
                        If p.Length < 2 OrElse Not Atende(p(1), -1) Then resposta = "erro"
                    Case "desliga"
                        If p.Length < 2 OrElse Not Desliga(p(1), -1) Then resposta = "erro"
                    Case "transfere"
                        If p.Length < 3 OrElse Achar(p(2)) Is Nothing OrElse Not Transfere(p(1), p(2)) Then resposta = "erro"
                    Case "chamadas"
                        resposta = String.Join(" | ", Chamadas.Select(Function(c) c.Id & ": " & String.Join(",", c.Partes.Select(Function(x) x.Nome & "=" & x.Estado))))
                    Case Else
                        resposta = "erro"
                End Select
            End SyncLock
            saida.WriteLine(resposta)
        Loop
    End Sub
#End Region

#Region "The link"
    Private Sub Enlace(ByVal cliente As TcpClient)
        Dim s As NetworkStream = cliente.GetStream()
        SyncLock Trava
            Fluxo = s
        End SyncLock
        Try
            Do
                Dim cabecalho(1) As Byte
                If Not Le(s, cabecalho) Then Exit Do
                Dim corpo((CInt(cabecalho(0)) << 8 Or cabecalho(1)) - 1) As Byte
                If Not Le(s, corpo) Then Exit Do
                SyncLock Trava
                    Trata(corpo)
                End SyncLock
            Loop
        Catch ex As Exception
            Console.WriteLine("link: " & ex.Message)
        End Try
        cliente.Close()
    End Sub

    Private Function Le(ByVal s As NetworkStream, ByVal buffer() As Byte) As Boolean
        Dim lidos As Integer = 0
        Do While lidos < buffer.Length
            Dim n As Integer = s.Read(buffer, lidos, buffer.Length - lidos)
            If n <= 0 Then Return False
            lidos += n
        Loop
        Return True
    End Function

    Private Sub Envia(ByVal apdu() As Byte)
        If Fluxo Is Nothing Then Exit Sub
        Dim quadro(apdu.Length + 1) As Byte
        quadro(0) = CByte(apdu.Length >> 8)
        quadro(1) = CByte(apdu.Length And &HFF)
        apdu.CopyTo(quadro, 2)
        Try
            Fluxo.Write(quadro, 0, quadro.Length)
        Catch ex As Exception
            Fluxo = Nothing
        End Try
    End Sub

    Private Sub Trata(ByVal corpo() As Byte)
        If corpo(0) = &H60 Then
            Envia(New Byte() {&H61, &H3, &H80, &H1, &H0})    ' AARE: association accepted
            Exit Sub
        End If
        If corpo(0) <> &HA1 Then Exit Sub
        Dim invoke As Tlv = LeBer(corpo, 0, corpo.Length)(0)
        Dim id As Integer = Inteiro(invoke.Filhos(0).Valor)
        Dim operacao As Integer = Inteiro(invoke.Filhos(1).Valor)
        ' what the argument names: connections (call, device), loose devices, the called device,
        ' the park destination, the DTMF digits
        Dim conexoes As New List(Of KeyValuePair(Of Integer, String))
        Dim soltos As New List(Of String)
        Dim chamado As String = "", alvo As String = "", digitos As String = ""
        Dim percorre As Action(Of List(Of Tlv)) = Nothing
        percorre = Sub(lista As List(Of Tlv))
                       For Each t As Tlv In lista
                           Select Case t.Tag
                               Case &H6B
                                   Dim chamadaId As Integer = -1, aparelho As String = ""
                                   For Each f As Tlv In t.Filhos
                                       If f.Tag = &H82 Then chamadaId = Inteiro(f.Valor)
                                       If f.Tag = &H80 Then aparelho = Texto(f.Valor)
                                   Next
                                   conexoes.Add(New KeyValuePair(Of Integer, String)(chamadaId, aparelho))
                               Case &H62
                                   chamado = If(t.Filhos.Count > 0, Texto(t.Filhos(0).Valor), "")
                               Case &H63
                                   alvo = If(t.Filhos.Count > 0, Texto(t.Filhos(0).Valor), "")
                               Case &H80
                                   soltos.Add(Texto(t.Valor))
                               Case &H16
                                   digitos = Texto(t.Valor)
                               Case Else
                                   percorre(t.Filhos)
                           End Select
                       Next
                   End Sub
        percorre(invoke.Filhos.Skip(2).ToList())

        Select Case operacao
            Case 51 ' escape: the device list
                Dim registros As New List(Of Byte)
                For Each d As Dispositivo In Dispositivos
                    registros.AddRange(Ber(&H30, Ber(&HA, Num(d.Tipo)), Ber(&H16, Encoding.ASCII.GetBytes(d.Nome)), Ber(&H1, New Byte() {&HFF}), Ber(&H2, Num(d.Id))))
                Next
                Resultado(id, operacao, Ber(&H30, registros.ToArray()))
            Case 71 ' MonitorStart
                Dim d As Dispositivo = If(soltos.Count > 0, Achar(soltos(0)), Nothing)
                If d Is Nothing Then
                    Erro(id, &H81, 5)
                Else
                    d.Xref = New Byte() {CByte(d.Id >> 8), CByte(d.Id And &HFF)}
                    Resultado(id, operacao, Ber(&H30, Ber(&H55, d.Xref)))
                End If
            Case 10 ' MakeCall
                Resultado(id, operacao)
                Discar(soltos(0), chamado)
            Case 2 ' AnswerCall
                If conexoes.Count = 0 OrElse Not Atende(conexoes(0).Value, conexoes(0).Key, True) Then Erro(id, &H82, 4) Else Resultado(id, operacao) : Atende(conexoes(0).Value, conexoes(0).Key)
            Case 5 ' ClearConnection
                If conexoes.Count = 0 OrElse Not Desliga(conexoes(0).Value, conexoes(0).Key, True) Then
                    Erro(id, &H81, 5)   ' invalidCallingDevice: nothing to clear there
                Else
                    Resultado(id, operacao)
                    Desliga(conexoes(0).Value, conexoes(0).Key)
                    ' an extension that hangs up through the link stays off-hook, with dial tone
                    Dim ramal As String = conexoes(0).Value
                    If EhRamal(ramal) AndAlso Not Chamadas.Any(Function(x) x.Parte(ramal) IsNot Nothing) Then
                        Dim c As Chamada = Nova(ramal, "")
                        c.Partes.Add(New Parte With {.Nome = ramal, .Estado = 1})
                        TomDeDiscar(c)
                    End If
                End If
            Case 6 ' ConferenceCall(held, active)
                If conexoes.Count < 2 OrElse PorId(conexoes(0).Key) Is Nothing OrElse PorId(conexoes(1).Key) Is Nothing Then
                    Erro(id, &H82, 4)
                Else
                    Resultado(id, operacao)
                    Conferencia(conexoes(0), conexoes(1))
                End If
            Case 7 ' ConsultationCall
                If conexoes.Count = 0 OrElse PorId(conexoes(0).Key) Is Nothing Then Erro(id, &H82, 4) Else Resultado(id, operacao) : Consulta(conexoes(0).Value, PorId(conexoes(0).Key), chamado)
            Case 8 ' DivertCall (an extension already on a call can't take it)
                If conexoes.Count = 0 OrElse PorId(conexoes(0).Key) Is Nothing Then
                    Erro(id, &H82, 4)
                ElseIf Chamadas.Any(Function(x) x.Parte(chamado) IsNot Nothing AndAlso Achar(chamado) IsNot Nothing) Then
                    Erro(id, &H81, 5)
                Else
                    Resultado(id, operacao)
                    Desvia(conexoes(0).Value, PorId(conexoes(0).Key), chamado)
                End If
            Case 18 ' ParkCall
                If conexoes.Count = 0 OrElse PorId(conexoes(0).Key) Is Nothing Then Erro(id, &H82, 4) Else Resultado(id, operacao) : Estaciona(conexoes(0).Value, PorId(conexoes(0).Key))
            Case 19 ' SendDTMFTones
                Resultado(id, operacao)
                If conexoes.Count > 0 Then Tons(conexoes(0).Value, conexoes(0).Key, digitos)
            Case Else ' SystemStatus and the rest
                Resultado(id, operacao)
        End Select
    End Sub

    Private Sub Resultado(ByVal id As Integer, ByVal operacao As Integer, Optional ByVal resultado() As Byte = Nothing)
        Envia(Ber(&HA2, Ber(&H2, Num(id)), Ber(&H30, Ber(&H2, Num(operacao)), If(resultado, New Byte() {}))))
    End Sub

    ''' <summary>&amp;H81 operational error (5 invalidCallingDevice), &amp;H82 state error (4 noActiveCall).</summary>
    Private Sub Erro(ByVal id As Integer, ByVal tipo As Byte, ByVal codigo As Integer)
        Envia(Ber(&HA3, Ber(&H2, Num(id)), Ber(&H2, Num(1)), Ber(tipo, Num(codigo))))
    End Sub
#End Region

#Region "Calls"
    Private Function Achar(ByVal nome As String) As Dispositivo
        Return Dispositivos.FirstOrDefault(Function(d) d.Nome = nome)
    End Function

    Private Function PorId(ByVal id As Integer) As Chamada
        Return Chamadas.FirstOrDefault(Function(c) c.Id = id)
    End Function

    Private Function Tronco() As String
        Dim d As Dispositivo = Dispositivos.FirstOrDefault(Function(x) x.Tipo = 0 Or x.Tipo = 1 Or x.Tipo = 2 Or x.Tipo = 6 Or x.Tipo = 13)
        Return If(d Is Nothing, "", d.Nome)
    End Function

    Private Function Nova(ByVal chamador As String, ByVal chamado As String) As Chamada
        Dim c As New Chamada With {.Id = ProximaChamada, .Chamador = chamador, .Chamado = chamado}
        ProximaChamada += 1
        Chamadas.Add(c)
        Return c
    End Function

    Private Sub Discar(ByVal origem As String, ByVal destino As String)
        Dim c As Chamada = Chamadas.FirstOrDefault(Function(x) x.Chamador = origem AndAlso x.Parte(origem) IsNot Nothing AndAlso x.Parte(origem).Estado = 1)
        If c Is Nothing Then
            c = Nova(origem, destino)
            c.Partes.Add(New Parte With {.Nome = origem, .Estado = 1})
            Evento(origem, &HAC, Con(c.Id, origem), Estado(1), Causa(22))          ' serviceInitiated
        End If
        If destino = "" Then
            TomDeDiscar(c)      ' off-hook: the exchange's dial tone, no trunk
            Exit Sub
        End If
        If Achar(destino) Is Nothing AndAlso destino.Length <= 2 Then
            ' a line access code (one or two digits) seizes the trunk: the extension hears the
            ' line's dial tone, off-hook with its connection cleared as after a call, and the
            ' number follows as DTMF
            Linha(c)
            Evento(origem, &HA2, Con(c.Id, origem), Disp(&H63, origem), Estado(0), Causa(48)) ' connectionCleared
            TomDeDiscar(c)
            Exit Sub
        End If
        c.Chamado = destino
        c.Parte(origem).Estado = 3
        Evento(origem, &HA9, Con(c.Id, origem), Disp(&H61, origem), Disp(&H62, destino), Disp(&H63, origem), Estado(3), Causa(22)) ' originated
        If Achar(destino) IsNot Nothing Then
            Toca(c, destino)
        Else
            Linha(c)
            Evento(origem, &HA8, Con(c.Id, origem), Disp(&H63, c.Tronco), Disp(&H62, destino), Estado(3), Causa(22)) ' networkReached
            ChamaFora(c, destino)
        End If
    End Sub

    Private Function EhRamal(ByVal nome As String) As Boolean
        Dim d As Dispositivo = Achar(nome)
        Return d IsNot Nothing AndAlso (d.Tipo = 0 Or d.Tipo = 7 Or d.Tipo = 11)
    End Function

    ''' <summary>The caller of the call is off-hook with dial tone (the exchange's, or the line's
    ''' once a trunk is seized): if nothing is dialled within a few seconds it hears a failed
    ''' connection (fail), as an extension left on the line when the other party hangs up, and the
    ''' call is gone.</summary>
    Private Sub TomDeDiscar(ByVal c As Chamada)
        c.Tom += 1
        Dim tom As Integer = c.Tom
        Fundo(Sub()
                  Threading.Thread.Sleep(3000)
                  SyncLock Trava
                      If Not Chamadas.Contains(c) OrElse c.Tom <> tom OrElse c.Parte(c.Chamador).Estado <> 1 Then Exit Sub
                      Chamadas.Remove(c)
                      For Each p As Parte In c.Partes
                          Evento(p.Nome, &HA2, Con(c.Id, p.Nome), Disp(&H63, p.Nome), Estado(If(p.Nome = c.Chamador, 6, 0)), Causa(48)) ' connectionCleared
                      Next
                  End SyncLock
              End Sub)
    End Sub

    ''' <summary>An extension or routing device starts ringing with the call.</summary>
    Private Sub Toca(ByVal c As Chamada, ByVal destino As String)
        c.Partes.Add(New Parte With {.Nome = destino, .Estado = 2})
        If c.Entrante Then Evento(c.Tronco, &HA3, Con(c.Id, destino), Disp(&H63, destino), Disp(&H61, c.Chamador), Disp(&H62, c.Chamado), Estado(3), Causa(22))
        Evento(destino, &HA3, Con(c.Id, destino), Disp(&H63, destino), Disp(&H61, c.Chamador), Disp(&H62, c.Chamado), Estado(2), Causa(22))
        If Not c.Entrante Then Evento(c.Chamador, &HA3, Con(c.Id, destino), Disp(&H63, destino), Disp(&H61, c.Chamador), Disp(&H62, c.Chamado), Estado(3), Causa(22))
    End Sub

    ''' <summary>An outside number starts ringing through the seized trunk.</summary>
    Private Sub ChamaFora(ByVal c As Chamada, ByVal numero As String)
        Linha(c)
        c.Chamado = numero
        c.Partes.Add(New Parte With {.Nome = numero, .Estado = 2})
        Evento(c.Tronco, &HA3, Con(c.Id, c.Tronco), Disp(&H63, numero), Disp(&H61, c.Chamador), Disp(&H62, numero), Estado(3), Causa(22))
        Evento(c.Chamador, &HA3, Con(c.Id, c.Chamador), Disp(&H63, numero), Disp(&H61, c.Chamador), Disp(&H62, numero), Estado(3), Causa(22))
    End Sub

    ''' <summary>The call seizes a trunk, if it has none yet.</summary>
    Private Sub Linha(ByVal c As Chamada)
        If c.Tronco <> "" Then Exit Sub
        c.Tronco = Tronco()
        c.Partes.Add(New Parte With {.Nome = c.Tronco, .Estado = 3})
    End Sub

    ''' <summary>A call from an outside number, come in on a trunk.</summary>
    Private Function DeFora(ByVal numero As String, ByVal destino As String) As Chamada
        Dim c As Chamada = Nova(numero, destino)
        c.Entrante = True
        c.Tronco = Tronco()
        c.Partes.Add(New Parte With {.Nome = numero, .Estado = 3})
        c.Partes.Add(New Parte With {.Nome = c.Tronco, .Estado = 3})
        Return c
    End Function

    Private Sub LigaDeFora(ByVal numero As String, ByVal ramal As String)
        Toca(DeFora(numero, ramal), ramal)
    End Sub

    Private Sub Fila(ByVal numero As String, ByVal servico As String)
        Dim c As Chamada = DeFora(numero, servico)
        c.Partes.Add(New Parte With {.Nome = servico, .Estado = 5})
        Evento(c.Tronco, &HAA, Con(c.Id, c.Tronco), Disp(&H63, servico), Disp(&H61, numero), Disp(&H62, servico), Estado(5), Causa(42)) ' queued
    End Sub

    ''' <summary>The ringing party answers; with soConfere only tells whether it can.</summary>
    Private Function Atende(ByVal quem As String, ByVal id As Integer, Optional ByVal soConfere As Boolean = False) As Boolean
        Dim c As Chamada = Chamadas.FirstOrDefault(Function(x) (id < 0 OrElse x.Id = id) AndAlso x.Parte(quem) IsNot Nothing AndAlso x.Parte(quem).Estado = 2)
        If c Is Nothing Or soConfere Then Return c IsNot Nothing
        c.Parte(quem).Estado = 3
        Dim conexao As String = If(Achar(quem) IsNot Nothing, quem, c.Tronco)
        For Each p As Parte In c.Partes.ToList()
            Evento(p.Nome, &HA5, Con(c.Id, conexao), Disp(&H63, quem), Disp(&H61, c.Chamador), Disp(&H62, c.Chamado), Estado(3), Causa(22)) ' established
        Next
        Return True
    End Function

    ''' <summary>The party hangs up and the call ends; with soConfere only tells whether it can.</summary>
    Private Function Desliga(ByVal quem As String, ByVal id As Integer, Optional ByVal soConfere As Boolean = False) As Boolean
        Dim c As Chamada = Chamadas.FirstOrDefault(Function(x) (id < 0 OrElse x.Id = id) AndAlso x.Parte(quem) IsNot Nothing AndAlso x.Parte(quem).Estado <> 4 AndAlso x.Estacionador <> quem)
        If c Is Nothing Or soConfere Then Return c IsNot Nothing
        ' connectionCleared: the party that hangs up, trunks, routing devices and parties not yet
        ' talking are cleared (null), but an extension left ringing by an abandoned call is told
        ' that its own connection failed (fail), so the server clears it and sets it free; an
        ' extension left talking on the line hears the tone of a failed connection (fail).
        For Each p As Parte In c.Partes
            If p.Nome = quem OrElse p.Estado <> 3 OrElse Not EhRamal(p.Nome) Then
                Dim tocando As Boolean = p.Nome <> quem AndAlso p.Estado = 2 AndAlso EhRamal(p.Nome)
                Evento(p.Nome, &HA2, Con(c.Id, p.Nome), Disp(&H63, p.Nome), Estado(If(tocando, 6, 0)), Causa(48))
            Else
                Evento(p.Nome, &HA2, Con(c.Id, quem), Disp(&H63, quem), Estado(6), Causa(48))
            End If
        Next
        Chamadas.Remove(c)
        Return True
    End Function

    ''' <summary>The extension leaves its call, which goes on to the device: queued at a routing
    ''' device, ringing at an extension.</summary>
    Private Function Transfere(ByVal quem As String, ByVal destino As String) As Boolean
        Dim c As Chamada = Chamadas.FirstOrDefault(Function(x) x.Parte(quem) IsNot Nothing AndAlso x.Parte(quem).Estado = 3)
        If c Is Nothing Then Return False
        c.Partes.Remove(c.Parte(quem))
        Dim fila As Boolean = Achar(destino).Tipo = 8
        c.Partes.Add(New Parte With {.Nome = destino, .Estado = If(fila, 5, 2)})
        c.Chamado = destino
        Dim lista As New List(Of Byte)
        For Each p As Parte In c.Partes
            If Achar(p.Nome) IsNot Nothing Then lista.AddRange(Ber(&H30, Con(c.Id, p.Nome)))
        Next
        Dim conexoes() As Byte = Ber(&H30, Ber(&H30, lista.ToArray()))
        Evento(quem, &HAD, Con(c.Id, quem), Disp(&H63, quem), Disp(&H63, destino), conexoes, Estado(0), Causa(52)) ' transferred
        For Each p As Parte In c.Partes
            Evento(p.Nome, &HAD, Con(c.Id, quem), Disp(&H63, quem), Disp(&H63, destino), conexoes, Estado(p.Estado), Causa(52))
        Next
        Return True
    End Function

    Private Sub Desvia(ByVal origem As String, ByVal c As Chamada, ByVal destino As String)
        Dim parte As Parte = c.Parte(origem)
        If parte IsNot Nothing AndAlso parte.Estado = 1 AndAlso c.Tronco <> "" Then
            Discar(origem, destino)     ' a seized trunk dials the number
            Exit Sub
        End If
        If parte IsNot Nothing Then c.Partes.Remove(parte)
        Evento(origem, &HA4, Con(c.Id, origem), Disp(&H63, origem), Disp(&H63, destino), Estado(0), Causa(28)) ' diverted
        If Achar(destino) IsNot Nothing Then Toca(c, destino) Else ChamaFora(c, destino)
    End Sub

    Private Sub Estaciona(ByVal quem As String, ByVal c As Chamada)
        If c.Parte(quem) IsNot Nothing Then c.Parte(quem).Estado = 4
        c.Estacionador = quem
        For Each p As Parte In c.Partes
            Evento(p.Nome, &HA7, Con(c.Id, quem), Disp(&H63, quem), Estado(If(p.Nome = quem, 4, 3)), Causa(25)) ' held (park)
        Next
    End Sub

    Private Sub Tons(ByVal quem As String, ByVal id As Integer, ByVal digitos As String)
        If digitos = ".571*" Then   ' retrieve the call parked by this extension
            Dim estacionada As Chamada = Chamadas.FirstOrDefault(Function(x) x.Estacionador = quem)
            If estacionada Is Nothing Then Exit Sub
            Chamadas.RemoveAll(Function(x) x.Partes.Count = 1 AndAlso x.Chamador = quem AndAlso x.Partes(0).Estado = 1)
            estacionada.Estacionador = ""
            estacionada.Parte(quem).Estado = 3
            For Each p As Parte In estacionada.Partes
                Evento(p.Nome, &HAB, Con(estacionada.Id, quem), Disp(&H63, quem), Estado(3), Causa(22)) ' retrieved
            Next
            Exit Sub
        End If
        Dim c As Chamada = Chamadas.FirstOrDefault(Function(x) (id < 0 OrElse x.Id = id) AndAlso x.Parte(quem) IsNot Nothing)
        If c Is Nothing Then Exit Sub
        If c.Tronco <> "" AndAlso c.Parte(quem).Estado = 1 Then
            Discar(quem, digitos.TrimStart("."c))     ' the number, on the line's dial tone
        ElseIf digitos.StartsWith(".") AndAlso Achar(digitos.Substring(1)) IsNot Nothing Then
            Desvia(quem, c, digitos.Substring(1))
        End If
    End Sub

    Private Sub Consulta(ByVal quem As String, ByVal c As Chamada, ByVal consultado As String)
        If c.Parte(quem) IsNot Nothing Then c.Parte(quem).Estado = 4
        For Each p As Parte In c.Partes
            Evento(p.Nome, &HA7, Con(c.Id, quem), Disp(&H63, quem), Estado(If(p.Nome = quem, 4, 3)), Causa(37)) ' held (consultation)
        Next
        Dim segunda As Chamada = Nova(quem, consultado)
        segunda.Partes.Add(New Parte With {.Nome = quem, .Estado = 3})
        Evento(quem, &HA9, Con(segunda.Id, quem), Disp(&H61, quem), Disp(&H62, consultado), Disp(&H63, quem), Estado(3), Causa(37)) ' originated
        If Achar(consultado) IsNot Nothing Then Toca(segunda, consultado) Else ChamaFora(segunda, consultado)
    End Sub

    Private Sub Conferencia(ByVal retida As KeyValuePair(Of Integer, String), ByVal ativa As KeyValuePair(Of Integer, String))
        Dim c1 As Chamada = PorId(retida.Key), c2 As Chamada = PorId(ativa.Key)
        If c1 Is c2 Then Exit Sub
        For Each p As Parte In c2.Partes
            If c1.Parte(p.Nome) Is Nothing Then c1.Partes.Add(p)
        Next
        For Each p As Parte In c1.Partes
            p.Estado = 3
        Next
        Chamadas.Remove(c2)
        Dim incluido As String = c2.Chamado
        Dim lista As New List(Of Byte)
        For Each p As Parte In c1.Partes
            lista.AddRange(Ber(&H30, Ber(&HA0, Con(c1.Id, p.Nome))))
        Next
        For Each p As Parte In c1.Partes
            Evento(p.Nome, &HA1, Con(retida.Key, retida.Value), Con(ativa.Key, ativa.Value), Disp(&H63, ativa.Value), Disp(&H63, incluido), Ber(&H30, lista.ToArray()), Estado(3), Causa(22)) ' conferenced
        Next
    End Sub
#End Region

#Region "Events and BER"
    ''' <summary>Event (invoke 21) for a monitored device: its cross reference and the call-control event.</summary>
    Private Sub Evento(ByVal aparelho As String, ByVal tag As Byte, ByVal ParamArray campos()() As Byte)
        Dim d As Dispositivo = Achar(aparelho)
        If d Is Nothing OrElse d.Xref Is Nothing Then Exit Sub
        Dim argumento() As Byte = Ber(&H30, Ber(&H55, d.Xref), Ber(&HA0, Ber(tag, Ber(&H30, campos))))
        Envia(Ber(&HA1, Ber(&H2, Num(ProximoInvoke)), Ber(&H2, Num(21)), argumento))
        ProximoInvoke = If(ProximoInvoke >= 30000, 1, ProximoInvoke + 1)
    End Sub

    Private Function Con(ByVal id As Integer, ByVal aparelho As String) As Byte()
        Return Ber(&H6B, Ber(&H82, Num(id)), Ber(&H80, Encoding.ASCII.GetBytes(aparelho)))
    End Function

    Private Function Disp(ByVal tag As Byte, ByVal aparelho As String) As Byte()
        Return Ber(tag, Ber(&H80, Encoding.ASCII.GetBytes(aparelho)))
    End Function

    Private Function Estado(ByVal n As Integer) As Byte()
        Return Ber(&H4E, Num(n))
    End Function

    Private Function Causa(ByVal n As Integer) As Byte()
        Return Ber(&HA, Num(n))
    End Function

    Private Function Ber(ByVal tag As Byte, ByVal ParamArray partes()() As Byte) As Byte()
        Dim conteudo As New List(Of Byte)
        For Each p As Byte() In partes
            conteudo.AddRange(p)
        Next
        Dim saida As New List(Of Byte) From {tag}
        Dim n As Integer = conteudo.Count
        If n < 128 Then
            saida.Add(CByte(n))
        ElseIf n < 256 Then
            saida.AddRange(New Byte() {&H81, CByte(n)})
        Else
            saida.AddRange(New Byte() {&H82, CByte(n >> 8), CByte(n And &HFF)})
        End If
        saida.AddRange(conteudo)
        Return saida.ToArray()
    End Function

    ''' <summary>An INTEGER's content: big-endian two's complement, as few bytes as it takes.</summary>
    Private Function Num(ByVal valor As Integer) As Byte()
        Dim b() As Byte = BitConverter.GetBytes(valor)
        Array.Reverse(b)
        Dim i As Integer = 0
        Do While i < 3 AndAlso ((b(i) = 0 AndAlso b(i + 1) < &H80) OrElse (b(i) = &HFF AndAlso b(i + 1) >= &H80))
            i += 1
        Loop
        Return b.Skip(i).ToArray()
    End Function

    Private Function Inteiro(ByVal b() As Byte) As Integer
        Dim v As Integer = If(b.Length > 0 AndAlso b(0) >= &H80, -1, 0)
        For Each x As Byte In b
            v = (v << 8) Or x
        Next
        Return v
    End Function

    Private Function Texto(ByVal b() As Byte) As String
        Return Encoding.ASCII.GetString(b)
    End Function

    Private Function LeBer(ByVal b() As Byte, ByVal inicio As Integer, ByVal fim As Integer) As List(Of Tlv)
        Dim lista As New List(Of Tlv)
        Dim i As Integer = inicio
        Do While i + 1 < fim
            Dim t As New Tlv With {.Tag = b(i)}
            Dim n As Integer = b(i + 1)
            i += 2
            If n > &H80 Then
                Dim bytes As Integer = n And &H7F
                n = 0
                For k As Integer = 1 To bytes
                    n = (n << 8) Or b(i)
                    i += 1
                Next
            End If
            n = Math.Min(n, fim - i)
            t.Valor = New Byte(n - 1) {}
            Array.Copy(b, i, t.Valor, 0, n)
            If (t.Tag And &H20) <> 0 Then t.Filhos = LeBer(b, i, i + n)
            lista.Add(t)
            i += n
        Loop
        Return lista
    End Function
#End Region

End Module
