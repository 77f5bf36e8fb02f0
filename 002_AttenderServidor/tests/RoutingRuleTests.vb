''' <summary>
''' The flow rules a queued call is routed by: TrataRotina's conditions on the server as started,
''' and the routines of LocalizaAgenteLivre over the service's flow rows (named agent, extension,
''' hang-up). Rows lead to SequenciaVerd 2 when the condition holds, SequenciaFalso 3 when not.
''' </summary>
Public Class RoutingRuleTests
    Implements IDisposable
    ''' <summary>
    ''' Checks routing-flow rules in two ways. Proximo builds a one-row table and calls the running
    ''' server's TrataRotina directly, returning the sequence it chooses. The other tests rewrite
    ''' seeded flow row 1 so that a call queued at 4000 takes a given routine, then watch agents or
    ''' devices. Dispose ends leftover calls and restores that row to routine 1 with value '1',
    ''' which DatabaseTests also reads.
    ''' </summary>
    Private Const FORA As String = "1133334444"

    Public Sub New()
        ServidorDeTeste.Inicia()
        EncerraChamadas()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        EncerraChamadas()
        Banco.Executa("UPDATE cti_fluxo_rotina SET CodRotina=1, ValorRoteamento='1' WHERE IdFluxoRotina=1")
    End Sub

    Private Function Proximo(ByVal codRotina As Integer, ByVal valor As String, Optional ByVal preenche As Action(Of DataRow) = Nothing) As Long
        Dim tabela As New DataTable
        For Each coluna As String In New String() {"CodRotina", "ValorRoteamento", "SequenciaVerd", "SequenciaFalso", "SinalComparaData", "ComparaData", "ComparaHora",
                                                   "SinalDataIniPeriodo", "DataIniPeriodo", "HoraIniPeriodo", "SinalDataFimPeriodo", "DataFimPeriodo", "HoraFimPeriodo"}
            ' Every column is typed Object, so a test can store text, numbers or dates, and unset
            ' columns stay DBNull.
            tabela.Columns.Add(coluna, GetType(Object))
        Next
        Dim linha As DataRow = tabela.NewRow()
        linha("CodRotina") = codRotina
        linha("ValorRoteamento") = valor
        linha("SequenciaVerd") = 2
        linha("SequenciaFalso") = 3
        If preenche IsNot Nothing Then preenche(linha)
        ' The sequence starts at 9, which neither branch uses, so a routine that sets no sequence
        ' would show as 9.
        Dim sequencia As Long = 9
        ' TrataRotina must return the routine's own code; the chosen sequence comes back through
        ' the variable.
        Assert.Equal(codRotina, servidor.TrataRotina(linha, sequencia, 10))
        Return sequencia
    End Function

    <Fact>
    Public Sub WeekdayAndCallerConditionsTakeTheirBranch()
        ' Weekday with Sunday first gives 1 to 7, and hoje Mod 7 + 1 is tomorrow: Saturday 7
        ' becomes 1. The two values never match.
        Dim hoje As Integer = Weekday(Now, FirstDayOfWeek.Sunday)
        Assert.Equal(2, Proximo(14, CStr(hoje)))
        Assert.Equal(3, Proximo(14, CStr(hoje Mod 7 + 1)))
        ' Both caller routines read the external number on device "10". Routine 11 holds for its
        ' first digits "11" but not "21", and routine 12 needs the whole number.
        Dispositivo("10").AssinanteExterno = FORA
        Assert.Equal(2, Proximo(11, "11"))
        Assert.Equal(3, Proximo(11, "21"))
        Assert.Equal(2, Proximo(12, FORA))
        Assert.Equal(3, Proximo(12, "1133330000"))
        ' The hang-up routine sets sequence 0, so neither branch is taken.
        Assert.Equal(0, Proximo(15, "0"))
    End Sub

    <Fact>
    Public Sub DateAndPeriodConditionsTakeTheirBranch()
        Assert.Equal(2, Proximo(8, "", Sub(l)
                                             l("SinalComparaData") = "="
                                             l("ComparaData") = Today
                                         End Sub))
        Assert.Equal(3, Proximo(8, "", Sub(l)
                                             l("SinalComparaData") = ">"
                                             l("ComparaData") = Today
                                         End Sub))
        ' a working-day period: after 00:00 and before 23:59 (the end is read from HoraFimPeriodo)
        Assert.Equal(2, Proximo(9, "", Sub(l)
                                             l("SinalDataIniPeriodo") = ">"
                                             l("HoraIniPeriodo") = Today
                                             l("SinalDataFimPeriodo") = "<"
                                             l("HoraFimPeriodo") = Today.AddMinutes(23 * 60 + 59)
                                         End Sub))
        ' Both period ends are yesterday, so today falls outside and branch 3 is taken.
        Assert.Equal(3, Proximo(9, "", Sub(l)
                                             l("SinalDataIniPeriodo") = ">="
                                             l("DataIniPeriodo") = Today.AddDays(-1)
                                             l("SinalDataFimPeriodo") = "<="
                                             l("DataFimPeriodo") = Today.AddDays(-1)
                                         End Sub))
    End Sub

    <Fact>
    Public Sub NamedAgentRoutineOffersTheCallToThatAgent()
        ' Routine 2 with value '2' is expected to ring joao, even though maria logged in and
        ' became available first.
        Banco.Executa("UPDATE cti_fluxo_rotina SET CodRotina=2, ValorRoteamento='2' WHERE IdFluxoRotina=1")
        Using maria As New Agente, joao As New Agente
            maria.Entra("maria", "201")
            maria.Pede(4, "0")
            joao.Entra("joao", "202")
            joao.Pede(4, "0")
            Central("fila " & FORA & " 4000")
            Assert.NotNull(joao.Estado(66))
        End Using
    End Sub

    <Fact>
    Public Sub ExtensionRoutineOffersTheCallToAClearedExtension()
        ' 203 hangs up a call of its own first: its device is then CONNECTION_CLEARED (free)
        Central("liga 1199990000 203")
        Central("atende 203")
        Central("desliga 203")
        Assert.True(Aguarda(Function() Dispositivo("203").estado = EstadoRamal.CONNECTION_CLEARED))
        ' Routine 3 with value '203' is expected to ring the cleared extension 203 as an external
        ' call.
        Banco.Executa("UPDATE cti_fluxo_rotina SET CodRotina=3, ValorRoteamento='203' WHERE IdFluxoRotina=1")
        Central("fila " & FORA & " 4000")
        Assert.True(Aguarda(Function() Dispositivo("203").estado = EstadoRamal.RING_EXTERNO))
    End Sub

    <Fact>
    Public Sub HangUpRoutineClearsTheCallAndMarksIt()
        Banco.Executa("UPDATE cti_fluxo_rotina SET CodRotina=15, ValorRoteamento='0' WHERE IdFluxoRotina=1")
        ' IFNULL gives 0 on an empty table. Any call newer than this maximum is the one just
        ' queued, and it must end up with Abandonada 'F'.
        Dim antes As Long = CLng(Banco.Executa("SELECT IFNULL(MAX(NumChamada), 0) FROM cti_chamada"))
        Central("fila " & FORA & " 4000")
        Assert.True(Aguarda(Function() CStr(Banco.Executa("SELECT Abandonada FROM cti_chamada WHERE NumChamada>" & antes)) = "F"))
        Assert.Equal("", Central("chamadas"))
    End Sub
End Class
