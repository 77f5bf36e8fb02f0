''' <summary>
''' The agent-session jobs (S2-S8, S13, S21, S22) through the running server: a test's own socket
''' plays the desktop. Logins are behind the licence (the test counts its own).
''' </summary>
Public Class AgentSessionTests
    ''' <summary>
    ''' Every test instance calls ServidorDeTeste.Inicia before its own sockets connect.
    ''' </summary>
    Public Sub New()
        ServidorDeTeste.Inicia()
    End Sub

    ''' <summary>
    ''' Splits a reply frame on semicolons. The login tests read field 2 as the outcome.
    ''' </summary>
    Private Shared Function Campos(ByVal quadro As String) As String()
        Return quadro.Split(";"c)
    End Function

    <Fact>
    Public Sub ConnectionGetsTheSplashAndClosingLogsTheAgentOut()
        ' Baseline count of agent 1's rows with state code 4, taken before connecting. The last
        ' assert then expects exactly one more such row with DataFim set.
        Dim saidas As Long = CLng(Banco.Executa("SELECT COUNT(*) FROM cti_estado_agente WHERE CodAgente=1 AND CodEstado=4"))
        Using supervisor As New Agente
            ' A plain connection receives a frame starting "0;10;" without asking for it, and the
            ' test waits for that frame.
            Dim splash As String = supervisor.Espera("0;10;")
            Assert.StartsWith("0;10;Empresa Exemplo;Rua das Flores, 100;Sao Paulo;SP;", splash)
            Assert.Contains("Posicao de Atendimento;", splash)
            Using maria As New Agente
                ' Appending ";" and checking for the prefix "1;" amounts to asserting that field 2
                ' equals "1".
                Assert.StartsWith("1;", Campos(maria.Entra("maria", "201"))(2) & ";")
            End Using
        End Using
        ' Leaving both Using blocks closes the sockets. By then the server must have closed one
        ' more state-4 row for agent 1.
        Assert.Equal(saidas + 1, CLng(Banco.Executa("SELECT COUNT(*) FROM cti_estado_agente WHERE CodAgente=1 AND CodEstado=4 AND DataFim IS NOT NULL")))
    End Sub

    <Fact>
    Public Sub LoginRefusedWithoutLicenceAndAcceptedBehindIt()
        Using maria As New Agente
            Banco.LicencaDeTeste(0)
            ' With the test licence count set to 0, a raw request 1 must be answered with
            ' "1;2;10". The Entra login after it is then asserted to succeed.
            Assert.Equal("1;2;10", maria.Pede(1, "maria", "segredo", "Vendas", "201", "2", "1.0.0.0"))
            Dim ok() As String = Campos(maria.Entra("maria", "201"))
            ' 1;NSU;1;DDD;operadora;gravacoes;grupo;agente;gravaAut;matricula;supervisor;eSupervisor;versao;Draravo;
            Assert.Equal(New String() {"1", "11", "21", "/tmp/gravacoes/", "1", "1", "0", "1001"}, New String() {ok(2), ok(3), ok(4), ok(5), ok(6), ok(7), ok(8), ok(9)})
            Assert.Equal("Draravo", ok(13))
        End Using
    End Sub

    <Fact>
    Public Sub EachLoginRefusalHasItsOwnCause()
        Using maria As New Agente, outro As New Agente
            ' An unknown user and a wrong password both end in 2. Extension 299 ends in 9.
            Assert.EndsWith(";2", outro.Entra("ninguem", "202"))
            Assert.EndsWith(";2", outro.Entra("joao", "202", "errada"))
            Assert.EndsWith(";9", outro.Entra("joao", "299"))
            ' Once the first socket holds user maria on extension 201, that user from another
            ' socket ends in 7. Extension 201 with another user ends in 8.
            maria.Entra("maria", "201")
            Assert.EndsWith(";7", outro.Entra("maria", "202"))
            Assert.EndsWith(";8", outro.Entra("joao", "201"))
        End Using
    End Sub

    ''' <summary>
    ''' Returns "CodEstado/CodMotivo" for the agent's still-open state row, which is the row whose
    ''' DataFim is NULL.
    ''' </summary>
    Private Shared Function EstadoAberto(ByVal codAgente As Integer) As String
        Return CStr(Banco.Executa("SELECT CONCAT(CodEstado, '/', CodMotivo) FROM cti_estado_agente WHERE CodAgente=" & codAgente & " AND DataFim IS NULL"))
    End Function

    <Fact>
    Public Sub PausesAreRecordedAndSupervisorsSeeThem()
        Using supervisor As New Agente, maria As New Agente
            maria.Entra("maria", "201")
            Assert.Equal("2;1;", SemNsu(maria.Pede(4, "2")))
            Assert.NotNull(supervisor.Espera("0;1;maria;"))
            ' The database check is polled through Aguarda rather than read once.
            Assert.True(Aguarda(Function() EstadoAberto(1) = "2/0"))
            ' Request 5 with arguments 1 and 2 must leave an open row of state 3 with reason 2.
            Assert.Equal("1;1;", SemNsu(maria.Pede(5, "1", "2")))
            Assert.True(Aguarda(Function() EstadoAberto(1) = "3/2"))
            Assert.Equal("0;1;", SemNsu(maria.Pede(4, "0")))
            Assert.True(Aguarda(Function() EstadoAberto(1) = "1/0"))
            ' NumMaxPausa is set to 0 for every group, so pause request 4 with 1 is answered with
            ' "1;2;". The Finally puts NULL back even when the assert fails.
            Banco.Executa("UPDATE cti_grupo SET NumMaxPausa=0")
            Try
                Assert.Equal("1;2;", SemNsu(maria.Pede(4, "1")))
            Finally
                Banco.Executa("UPDATE cti_grupo SET NumMaxPausa=NULL")
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub ListsAnswerWithTheirRows()
        Using maria As New Agente
            maria.Entra("maria", "201")
            Assert.Equal("1;Lanche;2;Treinamento;", SemNsu(maria.Pede(14)))
            Assert.Equal("1;Qualidade;2;Contestacao;", SemNsu(maria.Pede(17)))
            Assert.StartsWith("1;201;Ramal 201;", SemNsu(maria.Pede(11)))
            Assert.StartsWith("1;maria;201;", SemNsu(maria.Pede(12)))
            Assert.StartsWith("maria;1;Vendas;201;", SemNsu(maria.Pede(7)))
            Assert.Matches("^\d\d/\d\d/\d{4};\d\d:\d\d:\d\d;$", SemNsu(maria.Pede(16)))
            Assert.Equal("0", SemNsu(maria.Pede(3, "1133334444")))
            ' Envia sends a frame without waiting for a reply. The server must then push a frame
            ' starting with "0;2;", and later one starting with "0;6;".
            maria.Envia("2;99")
            Assert.NotNull(maria.Espera("0;2;"))
            maria.Envia("6;0;")
            Assert.NotNull(maria.Espera("0;6;"))
        End Using
    End Sub

    <Fact>
    Public Sub ChatReachesTheOtherAgent()
        Using maria As New Agente, joao As New Agente
            maria.Entra("maria", "201")
            joao.Entra("joao", "202")
            ' A message to a logged-in user is answered with "1;" and reaches that user's socket
            ' with the sender's name in front. A message to an unknown user is answered with "0;".
            Assert.Equal("1;", SemNsu(maria.Pede(8, "joao", "bom dia", "")))
            Assert.NotNull(joao.Espera("0;8;maria;bom dia;"))
            Assert.Equal("0;", SemNsu(maria.Pede(8, "ninguem", "bom dia", "")))
        End Using
    End Sub

    <Fact>
    Public Sub ChangedPasswordIsTheOneTheNextLoginTakes()
        Try
            Using joao As New Agente
                Assert.Equal("1;", SemNsu(joao.Pede(15, "joao", "trocada", "")))
                ' After the change, login with the old password ends in 2, and login with the new
                ' one has field 2 equal to 1.
                Assert.EndsWith(";2", joao.Entra("joao", "202"))
                Assert.Equal("1", Campos(joao.Entra("joao", "202", "trocada"))(2))
            End Using
        Finally
            ' The Finally sets the password back through clsData directly, so later tests can
            ' still log this user in even when an assert above fails.
            Call New clsData().AtualizaSenha("joao", "segredo")
        End Try
    End Sub

    <Fact>
    Public Sub SupervisorAlertReachesSupervisorsAndTheInterventionList()
        Using supervisor As New Agente, maria As New Agente
            ' Passing tipo:="1" logs this socket in as the supervisor that receives the alert
            ' frames.
            supervisor.Entra("joao", "202", tipo:="1")
            maria.Entra("maria", "201")
            maria.Envia("13;50;1;")
            Assert.NotNull(supervisor.Espera("0;13;maria;1;"))
            ' gIntervencaoSupervisor is read directly from the server running in the test process.
            ' The alert from extension 201 must show up there as an entry ending in "|".
            Assert.True(Aguarda(Function() gIntervencaoSupervisor.Contains("201;3;;1;1;|")))
            ' The following frame 13 with 0 must also reach the supervisor, this time ending in 0.
            maria.Envia("13;51;0;")
            Assert.NotNull(supervisor.Espera("0;13;maria;0;"))
        End Using
    End Sub

    <Fact>
    Public Sub RecordingIsRecordedWithTheProcedureKey()
        Using maria As New Agente
            maria.Entra("maria", "201")
            ' Request 18 answers with the new recording id followed by ";". That separator is
            ' trimmed before the id goes into the SQL. The stored file name must be the given key
            ' with ".mp3" appended.
            Dim id As String = SemNsu(maria.Pede(18, "1", "cliente pediu", "12/15/2026 10:00:00", "/tmp/gravacoes/", "0", "0001_0001_20261215-100000_00000000", "")).TrimEnd(";"c)
            Assert.Equal("0001_0001_20261215-100000_00000000.mp3", Banco.Executa("SELECT NomeArquivo FROM cti_grava_atend WHERE IdGravacao=" & id))
        End Using
    End Sub

    <Fact>
    Public Sub LicenceUpgradeIsAnsweredWithTheModulesRefusal()
        Using maria As New Agente
            ' Request 24 must be answered with an empty first field followed by the error text.
            Assert.Equal(";Erro ao enviar arquivo: Chave não encontrada;", SemNsu(maria.Pede(24)))
        End Using
    End Sub

    <Fact>
    Public Sub PacketsAreLoggedBesideTheExecutableWithThePasswordMasked()
        Using maria As New Agente
            maria.Entra("maria", "201")
        End Using
        ' The log folder is the entry assembly's directory, and each log file name carries the
        ' date as ddMMyy.
        Dim pasta As String = IO.Path.GetDirectoryName(Reflection.Assembly.GetEntryAssembly().Location)
        Dim log As String
        ' shared read: the server keeps writing the file (FileShare.None) for the other sockets
        Using arquivo As New IO.FileStream(IO.Path.Combine(pasta, "Agente" & Now.ToString("ddMMyy") & ".log"), IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
            log = New IO.StreamReader(arquivo, Text.Encoding.Default).ReadToEnd()
        End Using
        Assert.Contains("maria", log)
        ' The user name must appear in the packet log, but the password sent at login must not.
        Assert.DoesNotContain("segredo", log)
        Assert.True(IO.File.Exists(IO.Path.Combine(pasta, "LogCsta" & Now.ToString("ddMMyy") & ".log")))
    End Sub
End Class
