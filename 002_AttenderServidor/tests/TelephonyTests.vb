''' <summary>
''' The telephony jobs (S9-S12, S14-S17) from an agent's packet or an exchange event to the
''' requests, events and records they lead to, through the running server and the exchange
''' stand-in. Calls from outside come on trunk 10 from 1133334444.
''' </summary>
Public Class TelephonyTests
    Implements IDisposable
    ''' <summary>
    ''' Outside number for every call from outside; the exchange's atende and desliga commands also
    ''' take it to act for the caller's side, which the exchange keeps as a party of its own.
    ''' </summary>
    Private Const FORA As String = "1133334444"
    ''' <summary>
    ''' Single-character markers sent as the third field of request 9; they are strings so an
    ''' extension can follow one, as in Atender &amp; "5202" below.
    ''' </summary>
    Private ReadOnly Atender As String = Chr(254)
    Private ReadOnly Desligar As String = Chr(253)
    Private ReadOnly Conferencia As String = Chr(252)
    Private ReadOnly Digitos As String = Chr(255)

    ''' <summary>
    ''' xUnit builds a new instance and disposes it for every test, so EncerraChamadas runs before
    ''' and after each test, not once for the class.
    ''' </summary>
    Public Sub New()
        ServidorDeTeste.Inicia()
        EncerraChamadas()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        EncerraChamadas()
    End Sub

    ''' <summary>Logged in and out of the login pause: available for calls.</summary>
    Private Shared Function Livre(ByVal apelido As String, ByVal ramal As String) As Agente
        Dim a As New Agente
        ' The caller owns the returned agent and must dispose it; every test does so with Using.
        a.Entra(apelido, ramal)
        a.Pede(4, "0")
        Return a
    End Function

    Private Shared Function Campo(ByVal quadro As String, ByVal n As Integer) As String
        ' Fields are counted from 1: Campo("a;b;c", 2) gives "b", and asking past the last field
        ' throws IndexOutOfRangeException.
        Return quadro.Split(";"c)(n - 1)
    End Function

    <Fact>
    Public Sub AgentAnswersHangsUpFromTheDesktopAndGetsTheNextQueuedCall()
        Using maria As Agente = Livre("maria", "201")
            Assert.Equal("ok", Central("liga " & FORA & " 201"))
            ' The call rings the extension directly: field 4 of the frame is the caller's number
            ' and field 5 is the extension.
            Assert.StartsWith("0;2;66;" & FORA & ";201;", maria.Estado(66))
            ' "1;" is the accepted reply; the permission tests below expect "0;" once a right is
            ' taken away.
            Assert.Equal("1;", SemNsu(maria.Pede(9, "0", Atender, "0", "")))
            Assert.NotNull(maria.Estado(129))
            Assert.Equal("1;", SemNsu(maria.Pede(9, "0", Desligar, "0", "")))
            Assert.NotNull(maria.Estado(16))
            ' off-hook with dial tone, she dials nothing: the failed connection sets her free
            Assert.NotNull(maria.Estado(0, 10))
            ' The exchange holds dial tone for 3 seconds before the failed connection, and the
            ' second argument of Estado allows for that wait.
            Central("fila " & FORA & " 4000")
            Assert.NotNull(maria.Estado(66, 10))
        End Using
    End Sub

    <Fact>
    Public Sub OutsideDialTakesTheLineThenDialsTheNumber()
        Using maria As Agente = Livre("maria", "201")
            ' as the desktop dials with the model Draravo: the line's access code, then the digits
            maria.Pede(9, "0", Atender, "1", "0")
            Assert.NotNull(maria.Estado(16))
            ' a local number is allowed by the company's own area code, also beside another area's row
            Banco.Executa("INSERT INTO cti_permissao_ddd VALUES (1, 21, NULL)")
            Try
                Assert.Equal("1;", SemNsu(maria.Pede(9, "0", Digitos, "1", "99887766")))
            Finally
                ' Every row is deleted, so the test expects the table to start empty.
                Banco.Executa("DELETE FROM cti_permissao_ddd")
            End Try
            Assert.NotNull(maria.Estado(33))
            Assert.Equal("ok", Central("atende 99887766"))
            Assert.NotNull(maria.Estado(130))
            Central("desliga 99887766")
            ' Hanging up from the far end leaves the extension talking, which the exchange reports
            ' as a failed connection; the agent must still come back to state 0.
            Assert.NotNull(maria.Estado(0))
        End Using
    End Sub

    <Fact>
    Public Sub CallerHangingUpLeavesTheAgentFree()
        Using maria As Agente = Livre("maria", "201")
            Central("liga " & FORA & " 201")
            ' Here the extension answers through the exchange itself, not through the desktop's
            ' request 9.
            Assert.Equal("ok", Central("atende 201"))
            Assert.NotNull(maria.Estado(129))
            Assert.Equal("ok", Central("desliga " & FORA))
            Assert.NotNull(maria.Estado(0))
        End Using
    End Sub

    <Fact>
    Public Sub CallAbandonedWhileRingingLeavesTheAgentFreeForTheNext()
        Using maria As Agente = Livre("maria", "201")
            Central("fila " & FORA & " 4000")
            Assert.NotNull(maria.Estado(66))
            ' When a call is abandoned, the exchange reports the ringing extension's own
            ' connection as failed, so the server clears it.
            Central("desliga " & FORA)
            Assert.NotNull(maria.Estado(0))
            ' A second queued call reaching the agent proves the abandoned one left the agent
            ' free, not stuck ringing.
            Central("fila " & FORA & " 4000")
            Assert.NotNull(maria.Estado(66, 10))
        End Using
    End Sub

    <Fact>
    Public Sub OffHookDtmfAndPickUpOfAnotherExtensionsCall()
        Using maria As Agente = Livre("maria", "201"), joao As Agente = Livre("joao", "203")
            Assert.Equal("1;", SemNsu(joao.Pede(9, "0", Atender, "0", "")))
            Assert.NotNull(joao.Estado(17))
            ' The chamadas reply lists each party as name=state, and the trunk is named 10; going
            ' off-hook with no number gives dial tone without seizing a trunk.
            Assert.DoesNotContain("10=", Central("chamadas"))     ' off-hook takes no trunk
            Assert.Equal("1;", SemNsu(joao.Pede(9, "0", Digitos, "0", "123")))
            joao.Pede(9, "0", Desligar, "0", "")

            Central("liga " & FORA & " 202")
            Assert.True(Aguarda(Function() Dispositivo("202").estado = EstadoRamal.RING_EXTERNO))
            ' No agent is logged in at 202, so its ringing call can only be taken by this pick-up
            ' from 201.
            Assert.Equal("1;", SemNsu(maria.Pede(9, "0", Atender & "5202", "0", "")))
            Assert.NotNull(maria.Estado(66))
            Central("desliga " & FORA)
        End Using
    End Sub

    <Fact>
    Public Sub ExternalDialIsAnsweredAndRecorded()
        Using maria As Agente = Livre("maria", "201")
            ' The second field of request 10 chooses the kind of dial: "1" for an outside number
            ' here, "0" for an extension in the next test.
            Assert.Equal("1;", SemNsu(maria.Pede(10, "1", "99887766")))
            Assert.NotNull(maria.Estado(33))
            Assert.Equal("ok", Central("atende 99887766"))
            Assert.NotNull(maria.Estado(130))
            ' MAX over the concatenation returns one value, so a single query checks both the
            ' dialled number and the answered flag.
            Assert.True(Aguarda(Function() CStr(Banco.Executa("SELECT MAX(CONCAT(NumAssinanteB, '/', Atendida)) FROM cti_chamada_ativa WHERE CodAgente=1")) = "99887766/S"))
            Central("desliga 99887766")
            Assert.NotNull(maria.Estado(0))
        End Using
    End Sub

    <Fact>
    Public Sub InternalDialNeedsItsPermission()
        Using maria As Agente = Livre("maria", "201")
            Assert.Equal("1;", SemNsu(maria.Pede(10, "0", Atender & "202")))
            Assert.True(Aguarda(Function() Dispositivo("202").estado = EstadoRamal.RING And Dispositivo("201").estado = EstadoRamal.CHAMANDO))
            Assert.NotNull(maria.Estado(32))
            Assert.Equal("ok", Central("atende 202"))
            Assert.True(Aguarda(Function() Dispositivo("202").estado = EstadoRamal.OCUPADO And Dispositivo("201").estado = EstadoRamal.OCUPADO))
            Assert.Equal("ok", Central("desliga 202"))
            Assert.True(Aguarda(Function() Dispositivo("202").estado = EstadoRamal.CONNECTION_CLEARED And Dispositivo("202").callId = ""))
            ' With DiscInterna at 0, the same dial is refused with "0;"; the Finally sets it back
            ' to 1 so later tests keep the permission.
            Banco.Executa("UPDATE cti_permissao_ativo SET DiscInterna=0")
            Try
                Assert.Equal("0;", SemNsu(maria.Pede(10, "0", Atender & "202")))
            Finally
                Banco.Executa("UPDATE cti_permissao_ativo SET DiscInterna=1")
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub TransferNeedsItsPermissionAndIsCompletedByConference()
        Using maria As Agente = Livre("maria", "201"), joao As Agente = Livre("joao", "202")
            Central("liga " & FORA & " 201")
            Central("atende 201")
            Assert.NotNull(maria.Estado(129))
            ' Only 202 has an agent logged in here: the transfer to 203 is refused and the one to
            ' 202 goes through.
            Assert.Equal("0;", SemNsu(maria.Pede(20, "203")))
            Assert.Equal("1;", SemNsu(maria.Pede(20, "202")))
            Assert.True(Aguarda(Function() Dispositivo("202").estado = EstadoRamal.RING Or Dispositivo("202").estado = EstadoRamal.RING_EXTERNO))
            Assert.Equal("ok", Central("atende 202"))
            Assert.True(Aguarda(Function() Dispositivo("201").estado = EstadoRamal.OCUPADO_CONSULTA))
            ' With the consultation answered, the conference request joins the held call and the
            ' active call, which completes the transfer.
            Assert.Equal("1;", SemNsu(maria.Pede(9, "0", Conferencia, "0", "")))
            Assert.NotNull(maria.Estado(133))
            Central("desliga " & FORA)
        End Using
    End Sub

    <Fact>
    Public Sub ParkedCallIsRetrieved()
        Using maria As Agente = Livre("maria", "201")
            Central("liga " & FORA & " 201")
            Central("atende 201")
            Assert.NotNull(maria.Estado(129))
            Assert.Equal("1;", SemNsu(maria.Pede(9, "0", "6", "0", "R")))
            Assert.True(Aguarda(Function() Dispositivo("201").estado = EstadoRamal.RETENCAO))
            Assert.Equal("1;", SemNsu(maria.Pede(9, "0", "569", "0", "C")))
            ' The check needs both a state other than the park and an empty park device, so a mere
            ' state change does not pass.
            Assert.True(Aguarda(Function() Dispositivo("201").estado <> EstadoRamal.RETENCAO And Dispositivo("201").retencaoDevice = ""))
            Central("desliga " & FORA)
        End Using
    End Sub

    <Fact>
    Public Sub CstaClearAndPowerDialForAnotherAgent()
        Using maria As Agente = Livre("maria", "201"), joao As Agente = Livre("joao", "202")
            ' A raw frame from one agent names the other agent's extension, a number and a
            ' campaign; the other agent must get a frame that echoes the campaign.
            maria.Envia("22;202;99887766;campanha7")
            Assert.NotNull(joao.Espera("22;campanha7;"))
            Assert.NotNull(joao.Estado(33))
            Assert.Equal("1;", SemNsu(joao.Pede(21, "0", "1")))
            Assert.True(Aguarda(Function() Dispositivo("202").estado = EstadoRamal.CONNECTION_CLEARED))
        End Using
    End Sub

    <Fact>
    Public Sub QueuedCallGoesToTheFreeAgentAndIsRecorded()
        Using maria As Agente = Livre("maria", "201")
            Assert.Equal("ok", Central("fila " & FORA & " 4000"))
            Assert.NotNull(maria.Estado(66))
            Central("atende 201")
            Dim ocupado As String = maria.Estado(129)
            ' Field 10 of the busy frame is the attendance code, which ties the frame to the
            ' database rows checked next.
            Dim atendimento As String = Campo(ocupado, 10)
            Assert.True(Val(atendimento) > 0)
            Dim chamada As Object = Banco.Executa("SELECT NumChamada FROM cti_atendimento WHERE Receptiva='S' AND CodAgente=1 AND CodAtendimento=" & atendimento)
            Assert.NotNull(chamada)
            ' A set HoraSaidaEspera shows the call left the queue, and Abandonada must be N
            ' because an agent took it.
            Assert.Equal("N", Banco.Executa("SELECT Abandonada FROM cti_chamada WHERE HoraSaidaEspera IS NOT NULL AND NumChamada=" & chamada.ToString))
            Central("desliga " & FORA)
            ' HoraSaida is written only after the hangup reaches the server, so the query is
            ' polled.
            Assert.True(Aguarda(Function() Not IsDBNull(Banco.Executa("SELECT HoraSaida FROM cti_chamada WHERE NumChamada=" & chamada.ToString))))
        End Using
    End Sub

    <Fact>
    Public Sub CallWaitingWithNoFreeAgentIsCountedAndAbandoned()
        ' Neither agent goes through Livre, so both stay in the login pause.
        Using maria As New Agente, supervisor As New Agente
            supervisor.Entra("joao", "202", tipo:="1")
            ' a supervisor's figures per service: waiting calls, longest wait in seconds, service
            Assert.NotNull(supervisor.Espera("0;6;0;0;1;", 10))
            maria.Entra("maria", "201")   ' still in the login pause: not distributable
            ' The highest call number is taken first so the later query sees only this test's
            ' call; IFNULL gives 0 when the table is empty.
            Dim antes As Long = CLng(Banco.Executa("SELECT IFNULL(MAX(NumChamada), 0) FROM cti_chamada"))
            Central("fila " & FORA & " 4000")
            Assert.NotNull(maria.Espera("0;6;1;"))
            Central("desliga " & FORA)
            ' No agent was free, so the queued call must end marked abandoned.
            Assert.True(Aguarda(Function() CStr(Banco.Executa("SELECT Abandonada FROM cti_chamada WHERE NumChamada>" & antes)) = "S"))
        End Using
    End Sub
End Class
