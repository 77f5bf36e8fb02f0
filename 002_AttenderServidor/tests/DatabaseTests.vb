''' <summary>
''' The server's own clsData against the database, through the SQL Server stand-in: each T-SQL
''' form the code sends, and the rules the jobs rest on.
''' </summary>
Public Class DatabaseTests
    ''' <summary>
    ''' Exercises the server's clsData directly against the test database, checking either the codes
    ''' its methods return or the rows they leave, read back through Banco.Executa. Login wraps
    ''' ValidaLogin in the licence retry, and the login test changes one row at a time so that each
    ''' result code has a single cause. Tests that alter shared seeded rows put them back in Finally
    ''' blocks, because the other test classes and the running server read the same tables.
    ''' </summary>
    Public Sub New()
        Banco.Prepara()
    End Sub

    ''' <summary>
    ''' Logs in with this many licences counted. A server started by another test zeroes them in
    ''' its hard-lock pass (no dongle), so a refusal 10 is met by counting again.
    ''' </summary>
    Private Function Login(ByVal apelido As String, ByVal senha As String, Optional ByVal grupo As String = "Vendas", Optional ByVal licencas As Integer = 5) As Integer
        Dim codAgente As Long, codGrupo As Long, gravaAut As Boolean, matricula As String = ""
        Dim resultado As Integer
        ' There are at most five tries. If every try answers 10, that last 10 is returned, and the
        ' zero-licence check depends on this.
        For tentativa As Integer = 1 To 5
            Banco.LicencaDeTeste(licencas)
            resultado = New clsData().ValidaLogin(apelido, senha, grupo, "201", "2", codAgente, codGrupo, gravaAut, matricula)
            If resultado <> 10 Then Exit For
        Next
        Return resultado
    End Function

    <Fact>
    Public Sub LoginIsRefusedWhileNoLicenceIsCountedAndEachCauseHasItsCode()
        Assert.Equal(10, Login("maria", "x", licencas:=0))

        ' With joao active and his password cleared, an unknown nickname answers 2 and joao
        ' himself answers 6.
        Banco.Executa("UPDATE cti_agentes SET Senha=NULL, Ativo='A' WHERE Apelido='joao'")
        Assert.Equal(2, Login("ninguem", "x"))
        Assert.Equal(6, Login("joao", "x"))
        ' Once a password exists, a wrong password answers 2, the same as an unknown nickname. A
        ' wrong group answers 3, and a login with everything right answers 1.
        Call New clsData().AtualizaSenha("joao", "segredo")
        Assert.Equal(2, Login("joao", "errada"))
        Assert.Equal(3, Login("joao", "segredo", "Outro"))
        Assert.Equal(1, Login("joao", "segredo"))

        Banco.Executa("UPDATE cti_agentes SET Ativo='I' WHERE Apelido='joao'")
        Assert.Equal(4, Login("joao", "segredo"))
        Banco.Executa("UPDATE cti_agentes SET Ativo='A' WHERE Apelido='joao'")

        ' Each schedule row becomes a window that opens and closes at 23:59, so the login answers
        ' 5. An occasional authorisation covering the current hour then lets the same login
        ' through with 1.
        Banco.Executa("UPDATE cti_grupo_horario SET HoraIni='23:59', HoraFim='23:59'")
        Try
            Assert.Equal(5, Login("joao", "segredo"))
            Banco.Executa("INSERT INTO cti_autoriz_atend_eventual VALUES (1, 2, NOW() - INTERVAL 1 HOUR, NOW() + INTERVAL 1 HOUR)")
            Assert.Equal(1, Login("joao", "segredo"))
        Finally
            ' This runs even when an assertion fails, because every other login expects the
            ' full-day schedule and an empty authorisation table.
            Banco.Executa("UPDATE cti_grupo_horario SET HoraIni='00:00', HoraFim='23:59'")
            Banco.Executa("DELETE FROM cti_autoriz_atend_eventual")
        End Try
    End Sub

    <Fact>
    Public Sub DialPermissionFollowsTheLongestPrefixRule()
        ' OutrosPrefix=1 is set on access 1, and '9123' is added as an extension of '9'. The two
        ' permission rows differ only in their last value.
        Banco.Executa("UPDATE cti_permissao_ativo SET OutrosPrefix=1 WHERE IdAcesso=1")
        Banco.Executa("INSERT INTO cti_prefix_espec VALUES (1, '9'), (2, '9123')")
        Banco.Executa("INSERT INTO cti_permissao_espec VALUES (1, 11, 1, 0), (1, 11, 2, 1)")
        Try
            Dim dados As New clsData
            ' 912345678 matches both prefixes and is allowed, while 998765432 matches only '9' and
            ' is refused, so the longer match decides. With True as the first argument, 202 is
            ' allowed although it matches neither prefix.
            Assert.True(dados.ConsultaPermissaoAtivo(False, "912345678", 1, 1, 2))
            Assert.False(dados.ConsultaPermissaoAtivo(False, "998765432", 1, 1, 2))
            Assert.True(dados.ConsultaPermissaoAtivo(True, "202", 1, 1, 2))
        Finally
            Banco.Executa("DELETE FROM cti_permissao_espec")
            Banco.Executa("DELETE FROM cti_prefix_espec")
            Banco.Executa("UPDATE cti_permissao_ativo SET OutrosPrefix=0 WHERE IdAcesso=1")
        End Try
    End Sub

    <Fact>
    Public Sub ServiceFlowComesWithTheSequencesOfItsBranches()
        ' Service 1's seeded flow has one row with value '1'. RoutingRuleTests rewrites that row
        ' and restores this value in its Dispose.
        Dim fluxo As DataTable = New clsData().ConsultaFluxoServico("1")
        Assert.Equal(1, fluxo.Rows.Count)
        Assert.Equal("1", fluxo.Rows(0)("ValorRoteamento").ToString)
        Assert.True(fluxo.Columns.Contains("SequenciaVerd"))
        Assert.True(fluxo.Columns.Contains("SequenciaFalso"))
    End Sub

    <Fact>
    Public Sub EachProcedureAnswersTheKeyOfTheRowItWrote()
        Dim dados As New clsData
        ' Each insert returns the key of the row it created, and the test proves this by selecting
        ' that row back with the key.
        Dim chamada As Integer = dados.IncluiRegistroChamada(0, "1133334444", "4000", "N", 1)
        Assert.True(chamada > 0)
        Assert.Equal("1133334444", Banco.Executa("SELECT NumAssinante FROM cti_chamada WHERE NumChamada=" & chamada))

        Dim atendimento As Long = dados.IncluiRegistroAtendimento(chamada, 1, 2, "201", 0, "S")
        Assert.True(atendimento > 0)
        Assert.Equal(CLng(chamada), CLng(Banco.Executa("SELECT NumChamada FROM cti_atendimento WHERE CodAtendimento=" & atendimento)))

        Dim ativa As String = dados.IncluiRegistroChamadaAtiva("99887766", 2, 1, "201", 0)
        Assert.Equal("201", Banco.Executa("SELECT NumRamal FROM cti_chamada_ativa WHERE NumChamada=" & ativa))

        ' The date is passed as MM/dd/yyyy HH:mm:ss text, and '.mp3' is appended to the stored
        ' name: 'arquivo' becomes 'arquivo.mp3'.
        Dim gravacao As Long = dados.IncluiRegistroGravacaoAudio(2, 1, atendimento, 1, "obs", Now.ToString("MM/dd/yyyy HH:mm:ss"), "/tmp/", "arquivo")
        Assert.Equal("arquivo.mp3", Banco.Executa("SELECT NomeArquivo FROM cti_grava_atend WHERE IdGravacao=" & gravacao))
    End Sub

    <Fact>
    Public Sub AgentStateRowsAreClosedAndTheCrashRecoveryClosesWhatWasLeftOpen()
        Dim dados As New clsData
        ' Agent 2 gets two states but only one row stays without DataFim, so recording the pause
        ' closed the login row.
        dados.IncluiRegistroEstadoAgente(2, 1, "", clsProcesso.ictiEstadoAgente.AgenteLogin, 0, 0, True, True, False)
        dados.IncluiRegistroEstadoAgente(2, 1, "", clsProcesso.ictiEstadoAgente.AgentePausaEventual, 0, 0, True, True, False)
        Assert.Equal(1L, CLng(Banco.Executa("SELECT COUNT(*) FROM cti_estado_agente WHERE CodAgente=2 AND DataFim IS NULL")))

        Dim chamada As Integer = dados.IncluiRegistroChamada(0, "1133334444", "4000", "N", 1)
        dados.IncluiRegistroAtendimento(chamada, 1, 2, "201", 0, "S")
        ' Recovery is checked across whole tables, not only this test's rows: no open state and no
        ' open attendance may remain, and the new call must get a HoraSaida.
        dados.AtualizaQuedaServidor()
        Assert.Equal(0L, CLng(Banco.Executa("SELECT COUNT(*) FROM cti_estado_agente WHERE DataFim IS NULL")))
        Assert.Equal(0L, CLng(Banco.Executa("SELECT COUNT(*) FROM cti_atendimento WHERE HoraFim IS NULL")))
        Assert.NotNull(Banco.Executa("SELECT HoraSaida FROM cti_chamada WHERE NumChamada=" & chamada))
    End Sub

    <Fact>
    Public Sub HardLockPassWithoutDongleZeroesTheLicences()
        ' Five licences are counted, then two passes run more than two seconds apart. The count is
        ' expected at 0 only after the second pass.
        Banco.LicencaDeTeste(5)
        Dim hardLock As New clsHardLock
        hardLock.HardLock()
        Threading.Thread.Sleep(2100)
        hardLock.HardLock()
        Assert.Equal(0, CInt(Banco.Executa("SELECT NumLicenca FROM sac_empresa_modulo WHERE CdSistema=2 AND CdModulo=3")))
    End Sub
End Class
