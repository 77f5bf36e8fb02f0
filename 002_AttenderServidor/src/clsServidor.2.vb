' Picks where an incoming call for a service should go by walking that service's routing-flow rows
' and reporting a routine code, plus the chosen agent process or extension through ByRef
' arguments. TrataRotina classifies each row. Group and agent routines scan colProcesso, extension
' routines scan colDispositivo, and the group round-robin keeps its position in mcolUltimoRamal
' between calls. A Static flag stops calls from overlapping. Any process still flagged Selecionado
' more than a second after HoraSelecionado is released before each search.
Option Strict Off
Option Explicit On
Imports System.Data
Imports AttenderServidor.clsProcesso
Imports AttenderServidor.ProtocoloTcp
Partial Public Class clsServidor
    ''' <summary>
    ''' Returns 1 (group agent) or 2 (specific agent) with objRetorno set; 3 (extension), 5
    ''' (destination) or 15 with strRamal set; 7 for an outbound route; and 0 when nothing is found,
    ''' while the overflow wait is running, when another call is in progress, when the flow is
    ''' empty, or when an exception occurs.
    ''' </summary>
    Public Function LocalizaAgenteLivre(ByRef objRetorno As clsProcesso, ByRef strRamal As String, _
                                        ByVal device As Long, _
                                        ByVal strNumServico As String, _
                                        ByVal dtaHoraEntrada As Date) As Integer

        Dim estadoRamal As ictiEstadoRamal
        Dim iRetorno As Integer = 0
        Dim iOrd As Long
        ' A Static local keeps its value across calls on the same instance, so it works as a busy
        ' flag. Every exit path below must clear it, or every later call would return 0.
        Static iOperacao As Boolean

        Dim rsFluxoServico As DataTable

        Try

            ' LocalizaAgenteLivre has not been assigned at this point, so a call that overlaps
            ' another one returns 0.
            If iOperacao Then Exit Function

            iOperacao = True


            Dim objAgenteEspecifico As clsProcesso
            Dim daRamo As DataRow

            Dim vRamal As String

            Dim iProc As Integer
            Dim i1 As Integer
            Dim i2 As Integer
            Dim i4 As Integer
            Dim i5 As Integer
            Dim i6 As Integer
            Dim objTemp As clsProcesso
            Dim ctrTentativas As Integer
            Dim vrData As Date

            ctrTentativas = 0
            objAgenteEspecifico = Nothing
            objTemp = Nothing
            rsFluxoServico = Nothing

            Dim tmpTempoTransbordo As Integer = 0

            ' The rows come back in the order the flow is walked, and iOrd is a 1-based position
            ' into them.
            rsFluxoServico = gobjData.ConsultaFluxoServico(strNumServico)

            If rsFluxoServico.Rows.Count = 0 Then
                ' This exit skips the assignment at the end, so the function returns its default
                ' of 0.
                iOperacao = False
                Exit Function
            End If

            'retira a prioridade do processo que tem um agente selecionado há mais de 1 segundo, mas não tomou o telefone.
            For iProc = 1 To colProcesso.Count
                If Not IsNothing(colProcesso(iProc)) Then
                    objTemp = colProcesso(iProc)
                    If Val(objTemp.NroRamalLogico) > 0 Then
                        ' Clamps a future state time to Now so that the oldest-HoraEstadoRamal
                        ' comparisons below never see a time ahead of the clock.
                        If objTemp.HoraEstadoRamal > Now Then
                            objTemp.HoraEstadoRamal = Now
                        End If
                        ' Example: selected at 10:00:00 and checked at 10:00:02 gives DateDiff 2,
                        ' which is more than 1, so the process is deselected, its time is reset
                        ' and Gancho is called.
                        If DateDiff(DateInterval.Second, objTemp.HoraSelecionado, Now) > 1 And objTemp.Selecionado Then
                            objTemp.Selecionado = False
                            objTemp.HoraSelecionado = Now
                            objTemp.Gancho()
                        End If
                    End If
                End If
            Next

            ' Nothing in this method moves iOrd after this line. Which row is read next depends on
            ' what TrataRotina leaves in it, and a value of 0 makes most routines stop.
            iOrd = 1

            While 1 = 1
                'aguarda o processamento da rotina atual para favorecer a atribuição simultânea de chamadas ociosas em fila
                ctrTentativas = ctrTentativas + 1

                ' Caps the loop at 50 passes, so it ends even if iOrd keeps pointing at a row that
                ' never resolves.
                If ctrTentativas > 50 Then
                    iOperacao = False
                    Exit While
                End If

                If iOrd > rsFluxoServico.Rows.Count Or iOrd = 0 Then
                    Exit While
                End If

                daRamo = rsFluxoServico.Rows(iOrd - 1)

                ' The overflow time adds up across every pass, including repeated visits to the
                ' same row. Example: two passes over a row with 15 give 30 seconds.
                tmpTempoTransbordo = tmpTempoTransbordo + Val(daRamo.Item("TempoTransbordo").ToString)

                Select Case TrataRotina(daRamo, iOrd, device)

                    Case 1 'pesquisa um agente livre de um determinado grupo 1-9888 

                        ' Date.MaxValue as the starting point means the first matching agent
                        ' always wins, and then the agent with the earliest HoraEstadoRamal
                        ' (longest in its state) replaces it.
                        vrData = Date.MaxValue

                        For i1 = 1 To colProcesso.Count
                            If Not IsNothing(colProcesso(i1)) Then
                                objTemp = colProcesso(i1)
                                If Val(objTemp.NroRamalLogico) > 0 Then

                                    estadoRamal = objTemp.StatusRamal

                                    ' The first pass considers only ReceptivoPrioritario agents.
                                    ' The second pass below falls back to any Receptivo agent with
                                    ' the same criteria.
                                    If objTemp.CodGrupo = Val(Trim(daRamo.Item("ValorRoteamento").ToString)) And _
                                            objTemp.ReceptivoPrioritario And _
                                            (estadoRamal = ictiEstadoRamal.ictiLIN_INTE) And _
                                            objTemp.EstadoAgente = ictiEstadoAgente.AgentePausaDesligada And _
                                            objTemp.TipoProcesso = ictiTipoProcesso.ProcessoAgente And _
                                            objTemp.Apelido <> "" And _
                                            Not objTemp.Selecionado Then

                                        If objTemp.HoraEstadoRamal < vrData Then
                                            vrData = objTemp.HoraEstadoRamal
                                            objAgenteEspecifico = objTemp
                                        End If
                                    End If
                                End If
                            End If
                        Next

                        ' Reset so the fallback pass picks its own oldest candidate instead of
                        ' comparing against the first pass's time.
                        vrData = Date.MaxValue

                        If IsNothing(objAgenteEspecifico) Then

                            For i2 = 1 To colProcesso.Count
                                If Not IsNothing(colProcesso(i2)) Then
                                    objTemp = colProcesso(i2)
                                    If Val(objTemp.NroRamalLogico) > 0 Then

                                        estadoRamal = objTemp.StatusRamal

                                        If objTemp.CodGrupo = Val(Trim(daRamo.Item("ValorRoteamento").ToString)) And _
                                                objTemp.Receptivo And _
                                                (estadoRamal = ictiEstadoRamal.ictiLIN_INTE) And _
                                                objTemp.EstadoAgente = ictiEstadoAgente.AgentePausaDesligada And _
                                                objTemp.TipoProcesso = ictiTipoProcesso.ProcessoAgente And _
                                                objTemp.Apelido <> "" And _
                                                Not objTemp.Selecionado Then

                                            If objTemp.HoraEstadoRamal < vrData Then
                                                vrData = objTemp.HoraEstadoRamal
                                                objAgenteEspecifico = objTemp
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        End If

                        If Not IsNothing(objAgenteEspecifico) Then
                            ' HoraSelecionado is stamped here. The release loop at the top
                            ' compares it against the clock on the next call.
                            objAgenteEspecifico.HoraSelecionado = Now
                            objRetorno = objAgenteEspecifico

                            iRetorno = 1
                            Exit While
                        Else
                            ' While entry time plus the accumulated overflow seconds is still in
                            ' the future, the method stops and returns 0. Example: the call
                            ' entered at 10:00:00, overflow is 30, and now is 10:00:10, so it
                            ' waits. With 0 overflow it simply loops again.
                            If DateAdd(DateInterval.Second, tmpTempoTransbordo, dtaHoraEntrada) > Now And tmpTempoTransbordo > 0 Then
                                Exit While
                            ElseIf iOrd = 0 Then
                                Exit While
                            End If
                        End If


                    Case 2 '1-9889    pesquisa um determinado agente que está apto
                        vrData = Date.MaxValue

                        Dim cont2 As Integer

                        cont2 = 0

                        Dim objtmp As clsProcesso

                        For cont2 = 1 To colProcesso.Count
                            objtmp = colProcesso(cont2)
                            ' Same eligibility rules as the group search, but matched on
                            ' CodAgente, and with no receptive check.
                            If Not IsNothing(objtmp) AndAlso objtmp.CodAgente = Val(Trim(daRamo.Item("ValorRoteamento"))) And _
                                    (objtmp.StatusRamal = ictiEstadoRamal.ictiLIN_INTE) And _
                                    (objtmp.EstadoAgente = ictiEstadoAgente.AgentePausaDesligada) And _
                                    objtmp.TipoProcesso = ictiTipoProcesso.ProcessoAgente And _
                                    objtmp.Apelido <> "" And _
                                    Not objtmp.Selecionado Then
                                If objtmp.HoraEstadoRamal < vrData Then
                                    vrData = objtmp.HoraEstadoRamal
                                    objAgenteEspecifico = objtmp
                                End If

                            End If
                        Next

                        If Not IsNothing(objAgenteEspecifico) Then
                            objAgenteEspecifico.HoraSelecionado = Now
                            objRetorno = objAgenteEspecifico

                            iRetorno = 2
                            Exit While
                        Else
                            If DateAdd(DateInterval.Second, tmpTempoTransbordo, dtaHoraEntrada) > Now And tmpTempoTransbordo > 0 Then
                                Exit While
                            ElseIf iOrd = 0 Then
                                Exit While
                            End If
                        End If
                    Case 3 '1-9890    pesquisa a disponibilidade de um determinado Ramal conectado

                        Dim i7 As Integer = 0
                        ' colDispositivo is indexed from 0 here, unlike the 1-based colProcesso
                        ' loops.
                        For i7 = 0 To colDispositivo.Count - 1
                            If colDispositivo(i7).ramal = Trim(daRamo.Item("ValorRoteamento").ToString) Then

                                ' Only CONNECTION_CLEARED counts as available. Any other state of
                                ' the matching extension leaves the device scan through
                                ' continueloop1 and goes to the next pass.
                                If colDispositivo(i7).estado = AttenderServidor.EstadoRamal.CONNECTION_CLEARED Then

                                    strRamal = daRamo.Item("ValorRoteamento").ToString
                                    ' Routing ends here with this extension as the result.
                                    iRetorno = 3
                                    Exit While

                                ElseIf iOrd = 0 Then
                                    Exit While
                                End If

                                GoTo continueloop1

                            End If

                        Next

continueloop1:

                    Case 5 'liga para o destino informado
                        iRetorno = 5

                        strRamal = daRamo.Item("ValorRoteamento").ToString.Trim
                        Exit While

                    ' No destination is written to strRamal for this code; only the return value
                    ' carries the result.
                    Case 7 'oferta a chamada para uma rota de saída
                        iRetorno = 7
                        Exit While

                    ' These routines choose nothing here. The loop just takes another pass unless
                    ' iOrd is 0.
                    Case 4, 6, 8 To 14
                        If iOrd = 0 Then
                            Exit While
                        End If

                    Case 15
                        iRetorno = 15
                        ' With Option Strict Off, the number 0 is converted to the string "0".
                        strRamal = 0
                        Exit While

                    Case 16
                        Dim col As Collection
                        strRamal = ""
                        ' The returned Collection is 1-based, and mcolUltimoRamal is keyed by the
                        ' group number from ValorRoteamento.
                        col = gobjData.ConsultaRamaisGrupo(Val(Trim(daRamo.Item("ValorRoteamento").ToString)))

                        If col.Count > 0 Then

                            'controle de distribuição séquencial entre os ramais de um grupo

                            If mcolUltimoRamal(Val(Trim(daRamo.Item("ValorRoteamento").ToString))) = "" Then
                                ' On first use the stored target becomes col(2), so the scan below
                                ' actually starts checking at the second extension of the group.
                                vRamal = col(1)
                                mcolUltimoRamal(Val(Trim(daRamo.Item("ValorRoteamento").ToString))) = col(IIf(col.Count = 1, 1, 2)) 'seta o próximo alvo
                            Else
                                vRamal = mcolUltimoRamal(Val(Trim(daRamo.Item("ValorRoteamento").ToString)))
                            End If

                            ' A match moves vRamal to the next extension, which then matches on
                            ' the next index. The scan therefore walks forward with wraparound
                            ' until an extension is accepted or the list ends. Example: with
                            ' {A,B,C} and B stored, C is checked first, then A.
                            For i4 = 1 To col.Count
                                If vRamal = col(i4) Then

                                    If i4 = col.Count Then
                                        vRamal = col(1)
                                    Else
                                        vRamal = col(i4 + 1)
                                    End If

                                    i5 = 0
                                    For i5 = 0 To colDispositivo.Count - 1
                                        If colDispositivo(i5).ramal = Trim(vRamal) Then

                                            estadoRamal = colDispositivo(i5).estado
                                            Exit For
                                        End If
                                    Next i5
                                    ' A For loop that finishes without Exit For leaves i5 equal to
                                    ' Count. So i5 < Count means the extension was found among the
                                    ' devices.
                                    If i5 < colDispositivo.Count AndAlso estadoRamal = ictiEstadoRamal.ictiLIN_COEX Then
                                        strRamal = vRamal
                                        ' This stores col(i4+1), the extension just chosen.
                                        ' Example: the match at i4=2 sets vRamal to col(3) and
                                        ' stores col(3), so the next call starts checking after
                                        ' it.
                                        mcolUltimoRamal(Val(Trim(daRamo.Item("ValorRoteamento")))) = col(IIf(i4 = col.Count, 1, i4 + 1)) 'seta o próximo alvo
                                        Exit For
                                    End If
                                End If

                            Next i4

                            'procura um agente do grupo chamando
                            If strRamal = "" Then

                                For i4 = 1 To col.Count
                                    vRamal = col(i4)

                                    For i6 = 1 To colProcesso.Count
                                        If colProcesso.Item(i6).NroRamalLogico = Trim(vRamal) Then
                                            estadoRamal = colProcesso.Item(i6).StatusRamal
                                            Exit For
                                        End If
                                    Next i6


                                    ' LocalizaProcesso supplies the Selecionado check, so an agent
                                    ' already offered another call is skipped.
                                    If estadoRamal = ictiEstadoRamal.ictiLIN_INTE And Not LocalizaProcesso(Trim(vRamal)).Selecionado Then
                                        strRamal = vRamal
                                        ' Unlike the round-robin branch, this stores the extension
                                        ' after the one chosen.
                                        mcolUltimoRamal(Val(Trim(daRamo.Item("ValorRoteamento")))) = col(IIf(i4 = col.Count, 1, i4 + 1)) 'seta o próximo alvo
                                        Exit For
                                    End If
                                Next
                            End If
                        End If

                        If strRamal <> "" Then
                            ' Group distribution reports 3, the same code as a single-extension
                            ' match, because the caller gets a dialable extension in strRamal
                            ' either way.
                            iRetorno = 3
                            Exit While 'retorna pronto pra discar
                        ElseIf DateAdd(DateInterval.Second, tmpTempoTransbordo, dtaHoraEntrada) > Now And tmpTempoTransbordo > 0 Then
                            Exit While
                        ElseIf iOrd = 0 Then
                            Exit While
                        End If

                End Select

            End While

            ' The flag is cleared here on normal completion, including every Exit While path.
            iOperacao = False
        Catch ex As Exception
            Dim objLog As New clsLog
            ' The error is logged and the flag is cleared. Whatever iRetorno held when the
            ' exception was raised is still returned.
            objLog.LogErro(ex, "clsCallazoCTI", "fLocalizaAgenteLivre")
            iOperacao = False
        End Try

        LocalizaAgenteLivre = iRetorno
    End Function

End Class
