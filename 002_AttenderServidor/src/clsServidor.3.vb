' Chooses the next sequence number from one configured routine row and returns which routine was
' evaluated. TrataRotina looks up the device first, then lets CodRotina pick a test: a fixed jump,
' a date or time comparison, a two-sided date or time window, a prefix or exact match on the
' device's AssinanteExterno, or a weekday test. Every test produces a True or False outcome. That
' outcome selects the row's SequenciaVerd or SequenciaFalso column, which is written into the
' caller's ByRef variable. Any exception inside the handler is logged and turns the return value
' into 0, and the caller's sequence is left as it was when the failure came before the assignment.
Imports Unikey.Net
Imports System.ServiceProcess.ServiceBase
Imports System.ServiceProcess
Imports System.Configuration.Install.Installer
Imports AttenderServidor.modPhoenixCTI

Partial Public Class clsServidor

    ''' <summary>
    ''' Returns CodRotina after a completed evaluation and 0 after a caught exception. lngSequencia
    ''' is written only on paths that reach an assignment. An unhandled CodRotina, an unrecognised
    ''' start sign in codes 8 and 9, or a failure before the assignment all leave the incoming value
    ''' untouched, so a caller that needs a defined sequence has to preset it.
    ''' </summary>
    Public Function TrataRotina(ByVal rsRotina As DataRow, ByRef lngSequencia As Long, ByVal device As Long) As Integer

        ' This lookup runs before the Try, so an exception raised here reaches the caller instead
        ' of being logged. The result is read only by codes 11 and 12. If it is Nothing there,
        ' reading AssinanteExterno throws a NullReferenceException, which the handler logs before
        ' returning 0.
        Dim dispositivo As clsDispositivo = LocalizaDispositivo(device)

        ' Stays 0 unless the whole Select finishes without throwing, which is how the return value
        ' separates a failed evaluation from a completed one.
        Dim intRotina As Integer = 0
        ' Trimmed sign for code 8. Only =, >, <, >=, <= and <> are handled, and any other text
        ' matches no branch and assigns nothing.
        Dim varSinalComparaData As String
        ' Trimmed sign for the start test of code 9, with the same six recognised values as the
        ' code 8 sign.
        Dim varSinalDataIniPeriodo As String
        ' Starts False, and every test can only set it to True. Any test that does not hold, or an
        ' end sign in code 9 that matches no Case, therefore ends in the SequenciaFalso branch.
        Dim bytResult As Boolean

        ' The guarded region covers the dispatch and the capture of the code, so conversion errors
        ' from any column of the row end in a log entry and a 0 return rather than an exception.
        Try

            ' The column value is an Object compared against integer literals through late-bound
            ' conversion. A code that matches no Case skips every assignment, yet it is still
            ' returned at the end, so the caller cannot tell it apart from a handled code by the
            ' return value alone.
            Select Case rsRotina("CodRotina")
                ' These codes test nothing and always continue with the false-branch sequence,
                ' exactly like code 16.
                Case 1, 2, 3, 7 'Se a rotina comparar apenas a sequencia
                    ' DBNull.ToString returns an empty string, so a null column and an empty one
                    ' both map to sequence 0. The same check guards every sequence assignment in
                    ' this method.
                    If rsRotina("SequenciaFalso").ToString = "" Then
                        lngSequencia = 0
                    Else
                        ' The Object is converted implicitly to Long. Text that is not numeric
                        ' throws InvalidCastException before the assignment, so the handler logs
                        ' it, lngSequencia keeps its incoming value and 0 is returned.
                        lngSequencia = rsRotina("SequenciaFalso")
                    End If
                ' Code 8 compares the current moment with one configured point. An empty
                ' ComparaData means time of day only, and an empty ComparaHora means calendar day
                ' only. When both are filled, the day and the time are each tested separately with
                ' the same sign and both must hold.
                Case 8 'Se a rotina for comparação de datas
                    ' ToString before Trim turns a null sign into an empty string. That matches
                    ' none of the six branches, so nothing is assigned and 8 is still returned.
                    varSinalComparaData = Trim(rsRotina("SinalComparaData").ToString)
                    If varSinalComparaData = "=" Then
                        ' ComparaData is checked first. When both columns are empty, the time-only
                        ' branch runs, and CDate on the null ComparaHora throws
                        ' InvalidCastException, ending in the logged 0 return.
                        If rsRotina("ComparaData").ToString = "" Then
                            ' Both sides are formatted as 24-hour HH:mm and parsed back, so
                            ' seconds and any date part are dropped and only hour and minute are
                            ' compared. With ComparaHora 14:30:45 and a call at 14:30:05, both
                            ' become 14:30 and compare equal for that whole minute.
                            If CDate(Now.ToString("HH:mm")) = CDate(CDate(rsRotina("ComparaHora")).ToString("HH:mm")) Then
                                bytResult = True
                            End If
                        ElseIf rsRotina("ComparaHora").ToString = "" Then
                            ' Formatting to dd/MM/yyyy and parsing back strips the time of day, so
                            ' only the calendar day is compared. The separator comes from the
                            ' current culture, and the parse also uses that culture, so the round
                            ' trip relies on it reading the day before the month.
                            If CDate(Now.ToString("dd/MM/yyyy")) = CDate(CDate(rsRotina("ComparaData")).ToString("dd/MM/yyyy")) Then
                                bytResult = True
                            End If
                        Else
                            ' VB's And evaluates both operands, so both conversions always run,
                            ' and a bad value in either column throws even when the other test
                            ' already failed. With sign =, the configured day and the configured
                            ' minute must both match, so the result is True during one minute on
                            ' one day.
                            If CDate(Now.ToString("dd/MM/yyyy")) = CDate(CDate(rsRotina("ComparaData")).ToString("dd/MM/yyyy")) And CDate(Now.ToString("HH:mm")) = CDate(CDate(rsRotina("ComparaHora")).ToString("HH:mm")) Then
                                bytResult = True
                            End If
                        End If
                        ' The True or False outcome is mapped onto the row's two sequence columns.
                        ' The same mapping follows every sign branch of codes 8 and 9.
                        If bytResult = True Then
                            If rsRotina("SequenciaVerd").ToString = "" Then
                                lngSequencia = 0
                            Else
                                lngSequencia = rsRotina("SequenciaVerd")
                            End If
                        Else
                            If rsRotina("SequenciaFalso").ToString = "" Then
                                lngSequencia = 0
                            Else
                                lngSequencia = rsRotina("SequenciaFalso")
                            End If
                        End If
                    ElseIf varSinalComparaData = ">" Then
                        If rsRotina("ComparaData").ToString = "" Then
                            ' Strictly after, by whole minutes. With ComparaHora 12:00, a call at
                            ' 12:00:59 compares 12:00 > 12:00, which is False, and the first True
                            ' comes at 12:01. It stays True until 23:59, then is False again after
                            ' midnight because no date is involved.
                            If CDate(Now.ToString("HH:mm")) > CDate(CDate(rsRotina("ComparaHora")).ToString("HH:mm")) Then
                                bytResult = True
                            End If
                        ElseIf rsRotina("ComparaHora").ToString = "" Then
                            ' Date-only > is False on the configured day and True for the whole of
                            ' every later day.
                            If CDate(Now.ToString("dd/MM/yyyy")) > CDate(CDate(rsRotina("ComparaData")).ToString("dd/MM/yyyy")) Then
                                bytResult = True
                            End If
                        Else
                            ' Each part must be greater on its own, not the combined moment. With
                            ' day D at 14:00 configured, a call on day D+1 at 09:00 gives date
                            ' True and time False. The result is False and SequenciaFalso is used.
                            If CDate(Now.ToString("dd/MM/yyyy")) > CDate(CDate(rsRotina("ComparaData")).ToString("dd/MM/yyyy")) And CDate(Now.ToString("HH:mm")) > CDate(CDate(rsRotina("ComparaHora")).ToString("HH:mm")) Then
                                bytResult = True
                            End If
                        End If
                        If bytResult = True Then
                            If rsRotina("SequenciaVerd").ToString = "" Then
                                lngSequencia = 0
                            Else
                                lngSequencia = rsRotina("SequenciaVerd")
                            End If
                        Else
                            If rsRotina("SequenciaFalso").ToString = "" Then
                                lngSequencia = 0
                            Else
                                lngSequencia = rsRotina("SequenciaFalso")
                            End If
                        End If
                    ElseIf varSinalComparaData = "<" Then
                        If rsRotina("ComparaData").ToString = "" Then
                            ' Strictly before. ComparaHora 08:00 is True from 00:00 through 07:59
                            ' and False from 08:00 until midnight, every day, since only the clock
                            ' is compared.
                            If CDate(Now.ToString("HH:mm")) < CDate(CDate(rsRotina("ComparaHora")).ToString("HH:mm")) Then
                                bytResult = True
                            End If
                        ElseIf rsRotina("ComparaHora").ToString = "" Then
                            ' Date-only < is True on every day before ComparaData and False from
                            ' that day onward.
                            If CDate(Now.ToString("dd/MM/yyyy")) < CDate(CDate(rsRotina("ComparaData")).ToString("dd/MM/yyyy")) Then
                                bytResult = True
                            End If
                        Else
                            ' Both parts must be earlier. With day D at 18:00 configured, a call
                            ' on day D-1 at 20:00 gives date True and time False, so the
                            ' false-branch sequence is chosen.
                            If CDate(Now.ToString("dd/MM/yyyy")) < CDate(CDate(rsRotina("ComparaData")).ToString("dd/MM/yyyy")) And CDate(Now.ToString("HH:mm")) < CDate(CDate(rsRotina("ComparaHora")).ToString("HH:mm")) Then
                                bytResult = True
                            End If
                        End If
                        If bytResult = True Then
                            If rsRotina("SequenciaVerd").ToString = "" Then
                                lngSequencia = 0
                            Else
                                lngSequencia = rsRotina("SequenciaVerd")
                            End If
                        Else
                            If rsRotina("SequenciaFalso").ToString = "" Then
                                lngSequencia = 0
                            Else
                                lngSequencia = rsRotina("SequenciaFalso")
                            End If
                        End If
                    ElseIf varSinalComparaData = ">=" Then
                        If rsRotina("ComparaData").ToString = "" Then
                            ' >= includes the configured minute. ComparaHora 09:00 is True from
                            ' 09:00 through 23:59 and False from 00:00 to 08:59.
                            If CDate(Now.ToString("HH:mm")) >= CDate(CDate(rsRotina("ComparaHora")).ToString("HH:mm")) Then
                                bytResult = True
                            End If
                        ElseIf rsRotina("ComparaHora").ToString = "" Then
                            ' Date-only >= turns True at the start of the configured day and stays
                            ' True on all later days.
                            If CDate(Now.ToString("dd/MM/yyyy")) >= CDate(CDate(rsRotina("ComparaData")).ToString("dd/MM/yyyy")) Then
                                bytResult = True
                            End If
                        Else
                            ' Each part must reach its own threshold. With day D at 09:00
                            ' configured, a call on day D+3 at 08:00 is False even though that
                            ' moment is later overall.
                            If CDate(Now.ToString("dd/MM/yyyy")) >= CDate(CDate(rsRotina("ComparaData")).ToString("dd/MM/yyyy")) And CDate(Now.ToString("HH:mm")) >= CDate(CDate(rsRotina("ComparaHora")).ToString("HH:mm")) Then
                                bytResult = True
                            End If
                        End If
                        If bytResult = True Then
                            If rsRotina("SequenciaVerd").ToString = "" Then
                                lngSequencia = 0
                            Else
                                lngSequencia = rsRotina("SequenciaVerd")
                            End If
                        Else
                            If rsRotina("SequenciaFalso").ToString = "" Then
                                lngSequencia = 0
                            Else
                                lngSequencia = rsRotina("SequenciaFalso")
                            End If
                        End If
                    ElseIf varSinalComparaData = "<=" Then
                        If rsRotina("ComparaData").ToString = "" Then
                            ' <= includes the configured minute. ComparaHora 17:30 holds from
                            ' 00:00 through 17:59:59, since the seconds are dropped before
                            ' comparing.
                            If CDate(Now.ToString("HH:mm")) <= CDate(CDate(rsRotina("ComparaHora")).ToString("HH:mm")) Then
                                bytResult = True
                            End If
                        ElseIf rsRotina("ComparaHora").ToString = "" Then
                            ' Date-only <= is True on the configured day and on every earlier day.
                            If CDate(Now.ToString("dd/MM/yyyy")) <= CDate(CDate(rsRotina("ComparaData")).ToString("dd/MM/yyyy")) Then
                                bytResult = True
                            End If
                        Else
                            ' With day D at 17:30 configured, a call on day D-1 at 10:00 is True,
                            ' while a call on day D-1 at 18:00 is False because the time part
                            ' fails.
                            If CDate(Now.ToString("dd/MM/yyyy")) <= CDate(CDate(rsRotina("ComparaData")).ToString("dd/MM/yyyy")) And CDate(Now.ToString("HH:mm")) <= CDate(CDate(rsRotina("ComparaHora")).ToString("HH:mm")) Then
                                bytResult = True
                            End If
                        End If
                        If bytResult = True Then
                            If rsRotina("SequenciaVerd").ToString = "" Then
                                lngSequencia = 0
                            Else
                                lngSequencia = rsRotina("SequenciaVerd")
                            End If
                        Else
                            If rsRotina("SequenciaFalso").ToString = "" Then
                                lngSequencia = 0
                            Else
                                lngSequencia = rsRotina("SequenciaFalso")
                            End If
                        End If
                    ElseIf varSinalComparaData = "<>" Then
                        If rsRotina("ComparaData").ToString = "" Then
                            ' In time-only mode, <> is True for every minute except the configured
                            ' one, which is 1439 of the 1440 minutes in a day.
                            If CDate(Now.ToString("HH:mm")) <> CDate(CDate(rsRotina("ComparaHora")).ToString("HH:mm")) Then
                                bytResult = True
                            End If
                        ElseIf rsRotina("ComparaHora").ToString = "" Then
                            ' Date-only <> is True on every day except the configured one.
                            If CDate(Now.ToString("dd/MM/yyyy")) <> CDate(CDate(rsRotina("ComparaData")).ToString("dd/MM/yyyy")) Then
                                bytResult = True
                            End If
                        Else
                            ' Both parts must differ. On the configured day the result is False at
                            ' any time, and on any other day it is False only during the
                            ' configured minute.
                            If CDate(Now.ToString("dd/MM/yyyy")) <> CDate(CDate(rsRotina("ComparaData")).ToString("dd/MM/yyyy")) And CDate(Now.ToString("HH:mm")) <> CDate(CDate(rsRotina("ComparaHora")).ToString("HH:mm")) Then
                                bytResult = True
                            End If
                        End If
                        If bytResult = True Then
                            If rsRotina("SequenciaVerd").ToString = "" Then
                                lngSequencia = 0
                            Else
                                lngSequencia = rsRotina("SequenciaVerd")
                            End If
                        Else
                            If rsRotina("SequenciaFalso").ToString = "" Then
                                lngSequencia = 0
                            Else
                                lngSequencia = rsRotina("SequenciaFalso")
                            End If
                        End If
                    End If
                ' Code 9 tests a window with two signs. The start test compares now with
                ' DataIniPeriodo and HoraIniPeriodo, and only if it holds does the end test
                ' compare now with DataFimPeriodo and HoraFimPeriodo. The mode is chosen from the
                ' start columns alone: time only, date only, or both. That mode is reused for the
                ' end test, whose columns are never checked for emptiness.
                Case 9 'Se a rotina for irão entre as datas
                    ' Unlike code 8, the column is passed to Trim without ToString. A null sign
                    ' cannot be converted to String and throws InvalidCastException, so it ends in
                    ' the logged 0 return instead of a silent no-match.
                    varSinalDataIniPeriodo = Trim(rsRotina("SinalDataIniPeriodo"))
                    If varSinalDataIniPeriodo = "=" Then
                        ' An empty DataIniPeriodo puts both tests in clock-only mode, so both hour
                        ' columns must hold times. A null HoraFimPeriodo throws only once the
                        ' start test has passed and the end sign matches a Case.
                        If rsRotina("DataIniPeriodo").ToString = "" Then
                            ' With start sign =, the start test holds only during the configured
                            ' minute, so the window can be True in at most that one minute.
                            If CDate(Now.ToString("HH:mm")) = CDate(CDate(rsRotina("HoraIniPeriodo")).ToString("HH:mm")) Then
                                ' The end sign is compared as an Object without trimming, so it
                                ' must equal one of the six signs exactly. A sign text that
                                ' matches none leaves bytResult False and leads to SequenciaFalso,
                                ' not to an unchanged lngSequencia.
                                Select Case rsRotina("SinalDataFimPeriodo")
                                    Case "="
                                        ' With both signs =, the result can only be True when both
                                        ' hour columns hold the same minute. With HoraIniPeriodo
                                        ' 10:00 and HoraFimPeriodo 10:05, the end test never
                                        ' passes while the start test holds.
                                        If CDate(Now.ToString("HH:mm")) = CDate(CDate(rsRotina("HoraFimPeriodo")).ToString("HH:mm")) Then
                                            bytResult = True
                                        End If
                                    Case ">"
                                        If CDate(Now.ToString("HH:mm")) > CDate(CDate(rsRotina("HoraFimPeriodo")).ToString("HH:mm")) Then
                                            bytResult = True
                                        End If
                                    Case "<"
                                        If CDate(Now.ToString("HH:mm")) < CDate(CDate(rsRotina("HoraFimPeriodo")).ToString("HH:mm")) Then
                                            bytResult = True
                                        End If
                                    Case ">="
                                        If CDate(Now.ToString("HH:mm")) >= CDate(CDate(rsRotina("HoraFimPeriodo")).ToString("HH:mm")) Then
                                            bytResult = True
                                        End If
                                    Case "<="
                                        If CDate(Now.ToString("HH:mm")) <= CDate(CDate(rsRotina("HoraFimPeriodo")).ToString("HH:mm")) Then
                                            bytResult = True
                                        End If
                                    Case "<>"
                                        If CDate(Now.ToString("HH:mm")) <> CDate(CDate(rsRotina("HoraFimPeriodo")).ToString("HH:mm")) Then
                                            bytResult = True
                                        End If
                                End Select
                            End If
                        ElseIf rsRotina("HoraIniPeriodo").ToString = "" Then
                            ' Date-only mode is selected when HoraIniPeriodo is empty. Here the
                            ' start day must be today, and the end test then compares today with
                            ' DataFimPeriodo using the end sign.
                            If CDate(Now.ToString("dd/MM/yyyy")) = CDate(CDate(rsRotina("DataIniPeriodo")).ToString("dd/MM/yyyy")) Then
                                Select Case rsRotina("SinalDataFimPeriodo")
                                    Case "="
                                        If CDate(Now.ToString("dd/MM/yyyy")) = CDate(CDate(rsRotina("DataFimPeriodo")).ToString("dd/MM/yyyy")) Then
                                            bytResult = True
                                        End If
                                    Case ">"
                                        If CDate(Now.ToString("dd/MM/yyyy")) > CDate(CDate(rsRotina("DataFimPeriodo")).ToString("dd/MM/yyyy")) Then
                                            bytResult = True
                                        End If
                                    Case "<"
                                        If CDate(Now.ToString("dd/MM/yyyy")) < CDate(CDate(rsRotina("DataFimPeriodo")).ToString("dd/MM/yyyy")) Then
                                            bytResult = True
                                        End If
                                    Case ">="
                                        If CDate(Now.ToString("dd/MM/yyyy")) >= CDate(CDate(rsRotina("DataFimPeriodo")).ToString("dd/MM/yyyy")) Then
                                            bytResult = True
                                        End If
                                    Case "<="
                                        If CDate(Now.ToString("dd/MM/yyyy")) <= CDate(CDate(rsRotina("DataFimPeriodo")).ToString("dd/MM/yyyy")) Then
                                            bytResult = True
                                        End If
                                    Case "<>"
                                        If CDate(Now.ToString("dd/MM/yyyy")) <> CDate(CDate(rsRotina("DataFimPeriodo")).ToString("dd/MM/yyyy")) Then
                                            bytResult = True
                                        End If
                                End Select
                            End If
                        Else
                            ' Full mode compares the date and the clock separately against the
                            ' start columns. The end test then reads both end columns directly, so
                            ' a null DataFimPeriodo or HoraFimPeriodo throws once the start test
                            ' passes and an end sign matches.
                            If CDate(Now.ToString("dd/MM/yyyy")) = CDate(CDate(rsRotina("DataIniPeriodo")).ToString("dd/MM/yyyy")) And CDate(Now.ToString("HH:mm")) = CDate(CDate(rsRotina("HoraIniPeriodo")).ToString("HH:mm")) Then
                                Select Case rsRotina("SinalDataFimPeriodo")
                                    Case "="
                                        ' With both signs = in full mode, now must match the start
                                        ' day and minute and also the end day and minute. That can
                                        ' only succeed when the start and end columns hold the
                                        ' same day and the same minute.
                                        If CDate(Now.ToString("dd/MM/yyyy")) = CDate(CDate(rsRotina("DataFimPeriodo")).ToString("dd/MM/yyyy")) And CDate(Now.ToString("HH:mm")) = CDate(CDate(rsRotina("HoraFimPeriodo")).ToString("HH:mm")) Then
                                            bytResult = True
                                        End If
                                    Case ">"
                                        If CDate(Now.ToString("dd/MM/yyyy")) > CDate(CDate(rsRotina("DataFimPeriodo")).ToString("dd/MM/yyyy")) And CDate(Now.ToString("HH:mm")) > CDate(CDate(rsRotina("HoraFimPeriodo")).ToString("HH:mm")) Then
                                            bytResult = True
                                        End If
                                    Case "<"
                                        If CDate(Now.ToString("dd/MM/yyyy")) < CDate(CDate(rsRotina("DataFimPeriodo")).ToString("dd/MM/yyyy")) And CDate(Now.ToString("HH:mm")) < CDate(CDate(rsRotina("HoraFimPeriodo")).ToString("HH:mm")) Then
                                            bytResult = True
                                        End If
                                    Case ">="
                                        If CDate(Now.ToString("dd/MM/yyyy")) >= CDate(CDate(rsRotina("DataFimPeriodo")).ToString("dd/MM/yyyy")) And CDate(Now.ToString("HH:mm")) >= CDate(CDate(rsRotina("HoraFimPeriodo")).ToString("HH:mm")) Then
                                            bytResult = True
                                        End If
                                    Case "<="
                                        If CDate(Now.ToString("dd/MM/yyyy")) <= CDate(CDate(rsRotina("DataFimPeriodo")).ToString("dd/MM/yyyy")) And CDate(Now.ToString("HH:mm")) <= CDate(CDate(rsRotina("HoraFimPeriodo")).ToString("HH:mm")) Then
                                            bytResult = True
                                        End If
                                    Case "<>"
                                        If CDate(Now.ToString("dd/MM/yyyy")) <> CDate(CDate(rsRotina("DataFimPeriodo")).ToString("dd/MM/yyyy")) And CDate(Now.ToString("HH:mm")) <> CDate(CDate(rsRotina("HoraFimPeriodo")).ToString("HH:mm")) Then
                                            bytResult = True
                                        End If
                                End Select
                            End If
                        End If
                        ' A failed start test, a failed end test and an unmatched end sign all
                        ' arrive here with bytResult still False.
                        If bytResult = True Then
                            If rsRotina("SequenciaVerd").ToString = "" Then
                                lngSequencia = 0
                            Else
                                lngSequencia = rsRotina("SequenciaVerd")
                            End If
                        Else
                            If rsRotina("SequenciaFalso").ToString = "" Then
                                lngSequencia = 0
                            Else
                                lngSequencia = rsRotina("SequenciaFalso")
                            End If
                        End If
                    ElseIf varSinalDataIniPeriodo = ">" Then
                        If rsRotina("DataIniPeriodo").ToString = "" Then
                            ' Start > 08:00 with end < 12:00 holds from 08:01 through 11:59. At
                            ' 08:00 itself the start test is False and the end test is never
                            ' reached.
                            If CDate(Now.ToString("HH:mm")) > CDate(CDate(rsRotina("HoraIniPeriodo")).ToString("HH:mm")) Then
                                Select Case rsRotina("SinalDataFimPeriodo")
                                    Case "="
                                        If CDate(Now.ToString("HH:mm")) = CDate(CDate(rsRotina("HoraFimPeriodo")).ToString("HH:mm")) Then
                                            bytResult = True
                                        End If
                                    Case ">"
                                        If CDate(Now.ToString("HH:mm")) > CDate(CDate(rsRotina("HoraFimPeriodo")).ToString("HH:mm")) Then
                                            bytResult = True
                                        End If
                                    Case "<"
                                        If CDate(Now.ToString("HH:mm")) < CDate(CDate(rsRotina("HoraFimPeriodo")).ToString("HH:mm")) Then
                                            bytResult = True
                                        End If
                                    Case ">="
                                        If CDate(Now.ToString("HH:mm")) >= CDate(CDate(rsRotina("HoraFimPeriodo")).ToString("HH:mm")) Then
                                            bytResult = True
                                        End If
                                    Case "<="
                                        If CDate(Now.ToString("HH:mm")) <= CDate(CDate(rsRotina("HoraFimPeriodo")).ToString("HH:mm")) Then
                                            bytResult = True
                                        End If
                                    Case "<>"
                                        If CDate(Now.ToString("HH:mm")) <> CDate(CDate(rsRotina("HoraFimPeriodo")).ToString("HH:mm")) Then
                                            bytResult = True
                                        End If
                                End Select
                            End If
                        ElseIf rsRotina("HoraIniPeriodo").ToString = "" Then
                            ' Start > day D with end < day D+5 holds on days D+1 through D+4.
                            If CDate(Now.ToString("dd/MM/yyyy")) > CDate(CDate(rsRotina("DataIniPeriodo")).ToString("dd/MM/yyyy")) Then
                                Select Case rsRotina("SinalDataFimPeriodo")
                                    Case "="
                                        If CDate(Now.ToString("dd/MM/yyyy")) = CDate(CDate(rsRotina("DataFimPeriodo")).ToString("dd/MM/yyyy")) Then
                                            bytResult = True
                                        End If
                                    Case ">"
                                        If CDate(Now.ToString("dd/MM/yyyy")) > CDate(CDate(rsRotina("DataFimPeriodo")).ToString("dd/MM/yyyy")) Then
                                            bytResult = True
                                        End If
                                    Case "<"
                                        If CDate(Now.ToString("dd/MM/yyyy")) < CDate(CDate(rsRotina("DataFimPeriodo")).ToString("dd/MM/yyyy")) Then
                                            bytResult = True
                                        End If
                                    Case ">="
                                        If CDate(Now.ToString("dd/MM/yyyy")) >= CDate(CDate(rsRotina("DataFimPeriodo")).ToString("dd/MM/yyyy")) Then
                                            bytResult = True
                                        End If
                                    Case "<="
                                        If CDate(Now.ToString("dd/MM/yyyy")) <= CDate(CDate(rsRotina("DataFimPeriodo")).ToString("dd/MM/yyyy")) Then
                                            bytResult = True
                                        End If
                                    Case "<>"
                                        If CDate(Now.ToString("dd/MM/yyyy")) <> CDate(CDate(rsRotina("DataFimPeriodo")).ToString("dd/MM/yyyy")) Then
                                            bytResult = True
                                        End If
                                End Select
                            End If
                        Else
                            ' The start test needs a later day and, independently, a later clock
                            ' time. A call on a later day but before HoraIniPeriodo never reaches
                            ' the end test and selects SequenciaFalso.
                            If CDate(Now.ToString("dd/MM/yyyy")) > CDate(CDate(rsRotina("DataIniPeriodo")).ToString("dd/MM/yyyy")) And CDate(Now.ToString("HH:mm")) > CDate(CDate(rsRotina("HoraIniPeriodo")).ToString("HH:mm")) Then
                                Select Case rsRotina("SinalDataFimPeriodo")
                                    Case "="
                                        If CDate(Now.ToString("dd/MM/yyyy")) = CDate(CDate(rsRotina("DataFimPeriodo")).ToString("dd/MM/yyyy")) And CDate(Now.ToString("HH:mm")) = CDate(CDate(rsRotina("HoraFimPeriodo")).ToString("HH:mm")) Then
                                            bytResult = True
                                        End If
                                    Case ">"
                                        If CDate(Now.ToString("dd/MM/yyyy")) > CDate(CDate(rsRotina("DataFimPeriodo")).ToString("dd/MM/yyyy")) And CDate(Now.ToString("HH:mm")) > CDate(CDate(rsRotina("HoraFimPeriodo")).ToString("HH:mm")) Then
                                            bytResult = True
                                        End If
                                    Case "<"
                                        If CDate(Now.ToString("dd/MM/yyyy")) < CDate(CDate(rsRotina("DataFimPeriodo")).ToString("dd/MM/yyyy")) And CDate(Now.ToString("HH:mm")) < CDate(CDate(rsRotina("HoraFimPeriodo")).ToString("HH:mm")) Then
                                            bytResult = True
                                        End If
                                    Case ">="
                                        If CDate(Now.ToString("dd/MM/yyyy")) >= CDate(CDate(rsRotina("DataFimPeriodo")).ToString("dd/MM/yyyy")) And CDate(Now.ToString("HH:mm")) >= CDate(CDate(rsRotina("HoraFimPeriodo")).ToString("HH:mm")) Then
                                            bytResult = True
                                        End If
                                    Case "<="
                                        If CDate(Now.ToString("dd/MM/yyyy")) <= CDate(CDate(rsRotina("DataFimPeriodo")).ToString("dd/MM/yyyy")) And CDate(Now.ToString("HH:mm")) <= CDate(CDate(rsRotina("HoraFimPeriodo")).ToString("HH:mm")) Then
                                            bytResult = True
                                        End If
                                    Case "<>"
                                        If CDate(Now.ToString("dd/MM/yyyy")) <> CDate(CDate(rsRotina("DataFimPeriodo")).ToString("dd/MM/yyyy")) And CDate(Now.ToString("HH:mm")) <> CDate(CDate(rsRotina("HoraFimPeriodo")).ToString("HH:mm")) Then
                                            bytResult = True
                                        End If
                                End Select
                            End If
                        End If
                        If bytResult = True Then
                            If rsRotina("SequenciaVerd").ToString = "" Then
                                lngSequencia = 0
                            Else
                                lngSequencia = rsRotina("SequenciaVerd")
                            End If
                        Else
                            If rsRotina("SequenciaFalso").ToString = "" Then
                                lngSequencia = 0
                            Else
                                lngSequencia = rsRotina("SequenciaFalso")
                            End If
                        End If
                    ElseIf varSinalDataIniPeriodo = "<" Then
                        If rsRotina("DataIniPeriodo").ToString = "" Then
                            ' Start < works as an upper bound. Start < 12:00 with end > 08:00
                            ' gives the same 08:01 to 11:59 window as the > and < pairing with the
                            ' signs swapped.
                            If CDate(Now.ToString("HH:mm")) < CDate(CDate(rsRotina("HoraIniPeriodo")).ToString("HH:mm")) Then
                                Select Case rsRotina("SinalDataFimPeriodo")
                                    Case "="
                                        If CDate(Now.ToString("HH:mm")) = CDate(CDate(rsRotina("HoraFimPeriodo")).ToString("HH:mm")) Then
                                            bytResult = True
                                        End If
                                    Case ">"
                                        If CDate(Now.ToString("HH:mm")) > CDate(CDate(rsRotina("HoraFimPeriodo")).ToString("HH:mm")) Then
                                            bytResult = True
                                        End If
                                    Case "<"
                                        If CDate(Now.ToString("HH:mm")) < CDate(CDate(rsRotina("HoraFimPeriodo")).ToString("HH:mm")) Then
                                            bytResult = True
                                        End If
                                    Case ">="
                                        If CDate(Now.ToString("HH:mm")) >= CDate(CDate(rsRotina("HoraFimPeriodo")).ToString("HH:mm")) Then
                                            bytResult = True
                                        End If
                                    Case "<="
                                        If CDate(Now.ToString("HH:mm")) <= CDate(CDate(rsRotina("HoraFimPeriodo")).ToString("HH:mm")) Then
                                            bytResult = True
                                        End If
                                    Case "<>"
                                        If CDate(Now.ToString("HH:mm")) <> CDate(CDate(rsRotina("HoraFimPeriodo")).ToString("HH:mm")) Then
                                            bytResult = True
                                        End If
                                End Select
                            End If
                        ElseIf rsRotina("HoraIniPeriodo").ToString = "" Then
                            If CDate(Now.ToString("dd/MM/yyyy")) < CDate(CDate(rsRotina("DataIniPeriodo")).ToString("dd/MM/yyyy")) Then
                                Select Case rsRotina("SinalDataFimPeriodo")
                                    Case "="
                                        If CDate(Now.ToString("dd/MM/yyyy")) = CDate(CDate(rsRotina("DataFimPeriodo")).ToString("dd/MM/yyyy")) Then
                                            bytResult = True
                                        End If
                                    Case ">"
                                        ' With start < day D, an end > day E allows only the days
                                        ' strictly between them. Start < day 20 with end > day 17
                                        ' holds on days 18 and 19 of that month.
                                        If CDate(Now.ToString("dd/MM/yyyy")) > CDate(CDate(rsRotina("DataFimPeriodo")).ToString("dd/MM/yyyy")) Then
                                            bytResult = True
                                        End If
                                    Case "<"
                                        If CDate(Now.ToString("dd/MM/yyyy")) < CDate(CDate(rsRotina("DataFimPeriodo")).ToString("dd/MM/yyyy")) Then
                                            bytResult = True
                                        End If
                                    Case ">="
                                        If CDate(Now.ToString("dd/MM/yyyy")) >= CDate(CDate(rsRotina("DataFimPeriodo")).ToString("dd/MM/yyyy")) Then
                                            bytResult = True
                                        End If
                                    Case "<="
                                        If CDate(Now.ToString("dd/MM/yyyy")) <= CDate(CDate(rsRotina("DataFimPeriodo")).ToString("dd/MM/yyyy")) Then
                                            bytResult = True
                                        End If
                                    Case "<>"
                                        If CDate(Now.ToString("dd/MM/yyyy")) <> CDate(CDate(rsRotina("DataFimPeriodo")).ToString("dd/MM/yyyy")) Then
                                            bytResult = True
                                        End If
                                End Select
                            End If
                        Else
                            ' As in the other full-mode branches, the start test fails whenever
                            ' either the day or the clock is not below its threshold, whatever the
                            ' other part says.
                            If CDate(Now.ToString("dd/MM/yyyy")) < CDate(CDate(rsRotina("DataIniPeriodo")).ToString("dd/MM/yyyy")) And CDate(Now.ToString("HH:mm")) < CDate(CDate(rsRotina("HoraIniPeriodo")).ToString("HH:mm")) Then
                                Select Case rsRotina("SinalDataFimPeriodo")
                                    Case "="
                                        If CDate(Now.ToString("dd/MM/yyyy")) = CDate(CDate(rsRotina("DataFimPeriodo")).ToString("dd/MM/yyyy")) And CDate(Now.ToString("HH:mm")) = CDate(CDate(rsRotina("HoraFimPeriodo")).ToString("HH:mm")) Then
                                            bytResult = True
                                        End If
                                    Case ">"
                                        If CDate(Now.ToString("dd/MM/yyyy")) > CDate(CDate(rsRotina("DataFimPeriodo")).ToString("dd/MM/yyyy")) And CDate(Now.ToString("HH:mm")) > CDate(CDate(rsRotina("HoraFimPeriodo")).ToString("HH:mm")) Then
                                            bytResult = True
                                        End If
                                    Case "<"
                                        If CDate(Now.ToString("dd/MM/yyyy")) < CDate(CDate(rsRotina("DataFimPeriodo")).ToString("dd/MM/yyyy")) And CDate(Now.ToString("HH:mm")) < CDate(CDate(rsRotina("HoraFimPeriodo")).ToString("HH:mm")) Then
                                            bytResult = True
                                        End If
                                    Case ">="
                                        If CDate(Now.ToString("dd/MM/yyyy")) >= CDate(CDate(rsRotina("DataFimPeriodo")).ToString("dd/MM/yyyy")) And CDate(Now.ToString("HH:mm")) >= CDate(CDate(rsRotina("HoraFimPeriodo")).ToString("HH:mm")) Then
                                            bytResult = True
                                        End If
                                    Case "<="
                                        If CDate(Now.ToString("dd/MM/yyyy")) <= CDate(CDate(rsRotina("DataFimPeriodo")).ToString("dd/MM/yyyy")) And CDate(Now.ToString("HH:mm")) <= CDate(CDate(rsRotina("HoraFimPeriodo")).ToString("HH:mm")) Then
                                            bytResult = True
                                        End If
                                    Case "<>"
                                        If CDate(Now.ToString("dd/MM/yyyy")) <> CDate(CDate(rsRotina("DataFimPeriodo")).ToString("dd/MM/yyyy")) And CDate(Now.ToString("HH:mm")) <> CDate(CDate(rsRotina("HoraFimPeriodo")).ToString("HH:mm")) Then
                                            bytResult = True
                                        End If
                                End Select
                            End If
                        End If
                        If bytResult = True Then
                            If rsRotina("SequenciaVerd").ToString = "" Then
                                lngSequencia = 0
                            Else
                                lngSequencia = rsRotina("SequenciaVerd")
                            End If
                        Else
                            If rsRotina("SequenciaFalso").ToString = "" Then
                                lngSequencia = 0
                            Else
                                lngSequencia = rsRotina("SequenciaFalso")
                            End If
                        End If
                    ElseIf varSinalDataIniPeriodo = ">=" Then
                        If rsRotina("DataIniPeriodo").ToString = "" Then
                            ' The inclusive window. Start >= 08:00 with end <= 18:00 is True from
                            ' 08:00 through 18:00. At 12:30 both tests hold and SequenciaVerd is
                            ' used, while at 18:01 the end test fails and SequenciaFalso is used.
                            If CDate(Now.ToString("HH:mm")) >= CDate(CDate(rsRotina("HoraIniPeriodo")).ToString("HH:mm")) Then
                                Select Case rsRotina("SinalDataFimPeriodo")
                                    Case "="
                                        If CDate(Now.ToString("HH:mm")) = CDate(CDate(rsRotina("HoraFimPeriodo")).ToString("HH:mm")) Then
                                            bytResult = True
                                        End If
                                    Case ">"
                                        If CDate(Now.ToString("HH:mm")) > CDate(CDate(rsRotina("HoraFimPeriodo")).ToString("HH:mm")) Then
                                            bytResult = True
                                        End If
                                    Case "<"
                                        If CDate(Now.ToString("HH:mm")) < CDate(CDate(rsRotina("HoraFimPeriodo")).ToString("HH:mm")) Then
                                            bytResult = True
                                        End If
                                    Case ">="
                                        If CDate(Now.ToString("HH:mm")) >= CDate(CDate(rsRotina("HoraFimPeriodo")).ToString("HH:mm")) Then
                                            bytResult = True
                                        End If
                                    Case "<="
                                        ' The clock does not wrap past midnight, so start >= 22:00
                                        ' with end <= 06:00 is never True. At 23:00 the end test
                                        ' 23:00 <= 06:00 is False, and at 05:00 the start test
                                        ' 05:00 >= 22:00 is False.
                                        If CDate(Now.ToString("HH:mm")) <= CDate(CDate(rsRotina("HoraFimPeriodo")).ToString("HH:mm")) Then
                                            bytResult = True
                                        End If
                                    Case "<>"
                                        If CDate(Now.ToString("HH:mm")) <> CDate(CDate(rsRotina("HoraFimPeriodo")).ToString("HH:mm")) Then
                                            bytResult = True
                                        End If
                                End Select
                            End If
                        ElseIf rsRotina("HoraIniPeriodo").ToString = "" Then
                            ' Start >= day D with end <= day D+6 covers seven calendar days,
                            ' including both ends.
                            If CDate(Now.ToString("dd/MM/yyyy")) >= CDate(CDate(rsRotina("DataIniPeriodo")).ToString("dd/MM/yyyy")) Then
                                Select Case rsRotina("SinalDataFimPeriodo")
                                    Case "="
                                        If CDate(Now.ToString("dd/MM/yyyy")) = CDate(CDate(rsRotina("DataFimPeriodo")).ToString("dd/MM/yyyy")) Then
                                            bytResult = True
                                        End If
                                    Case ">"
                                        If CDate(Now.ToString("dd/MM/yyyy")) > CDate(CDate(rsRotina("DataFimPeriodo")).ToString("dd/MM/yyyy")) Then
                                            bytResult = True
                                        End If
                                    Case "<"
                                        If CDate(Now.ToString("dd/MM/yyyy")) < CDate(CDate(rsRotina("DataFimPeriodo")).ToString("dd/MM/yyyy")) Then
                                            bytResult = True
                                        End If
                                    Case ">="
                                        If CDate(Now.ToString("dd/MM/yyyy")) >= CDate(CDate(rsRotina("DataFimPeriodo")).ToString("dd/MM/yyyy")) Then
                                            bytResult = True
                                        End If
                                    Case "<="
                                        If CDate(Now.ToString("dd/MM/yyyy")) <= CDate(CDate(rsRotina("DataFimPeriodo")).ToString("dd/MM/yyyy")) Then
                                            bytResult = True
                                        End If
                                    Case "<>"
                                        If CDate(Now.ToString("dd/MM/yyyy")) <> CDate(CDate(rsRotina("DataFimPeriodo")).ToString("dd/MM/yyyy")) Then
                                            bytResult = True
                                        End If
                                End Select
                            End If
                        Else
                            ' Clock and day must each lie in range independently. Start >= day D
                            ' 08:00 with end <= day D+2 18:00 is True at 12:00 on each of days D,
                            ' D+1 and D+2, and False at 20:00 on any of them.
                            If CDate(Now.ToString("dd/MM/yyyy")) >= CDate(CDate(rsRotina("DataIniPeriodo")).ToString("dd/MM/yyyy")) And CDate(Now.ToString("HH:mm")) >= CDate(CDate(rsRotina("HoraIniPeriodo")).ToString("HH:mm")) Then
                                Select Case rsRotina("SinalDataFimPeriodo")
                                    Case "="
                                        If CDate(Now.ToString("dd/MM/yyyy")) = CDate(CDate(rsRotina("DataFimPeriodo")).ToString("dd/MM/yyyy")) And CDate(Now.ToString("HH:mm")) = CDate(CDate(rsRotina("HoraFimPeriodo")).ToString("HH:mm")) Then
                                            bytResult = True
                                        End If
                                    Case ">"
                                        If CDate(Now.ToString("dd/MM/yyyy")) > CDate(CDate(rsRotina("DataFimPeriodo")).ToString("dd/MM/yyyy")) And CDate(Now.ToString("HH:mm")) > CDate(CDate(rsRotina("HoraFimPeriodo")).ToString("HH:mm")) Then
                                            bytResult = True
                                        End If
                                    Case "<"
                                        If CDate(Now.ToString("dd/MM/yyyy")) < CDate(CDate(rsRotina("DataFimPeriodo")).ToString("dd/MM/yyyy")) And CDate(Now.ToString("HH:mm")) < CDate(CDate(rsRotina("HoraFimPeriodo")).ToString("HH:mm")) Then
                                            bytResult = True
                                        End If
                                    Case ">="
                                        If CDate(Now.ToString("dd/MM/yyyy")) >= CDate(CDate(rsRotina("DataFimPeriodo")).ToString("dd/MM/yyyy")) And CDate(Now.ToString("HH:mm")) >= CDate(CDate(rsRotina("HoraFimPeriodo")).ToString("HH:mm")) Then
                                            bytResult = True
                                        End If
                                    Case "<="
                                        If CDate(Now.ToString("dd/MM/yyyy")) <= CDate(CDate(rsRotina("DataFimPeriodo")).ToString("dd/MM/yyyy")) And CDate(Now.ToString("HH:mm")) <= CDate(CDate(rsRotina("HoraFimPeriodo")).ToString("HH:mm")) Then
                                            bytResult = True
                                        End If
                                    Case "<>"
                                        If CDate(Now.ToString("dd/MM/yyyy")) <> CDate(CDate(rsRotina("DataFimPeriodo")).ToString("dd/MM/yyyy")) And CDate(Now.ToString("HH:mm")) <> CDate(CDate(rsRotina("HoraFimPeriodo")).ToString("HH:mm")) Then
                                            bytResult = True
                                        End If
                                End Select
                            End If
                        End If
                        If bytResult = True Then
                            If rsRotina("SequenciaVerd").ToString = "" Then
                                lngSequencia = 0
                            Else
                                lngSequencia = rsRotina("SequenciaVerd")
                            End If
                        Else
                            If rsRotina("SequenciaFalso").ToString = "" Then
                                lngSequencia = 0
                            Else
                                lngSequencia = rsRotina("SequenciaFalso")
                            End If
                        End If
                    ElseIf varSinalDataIniPeriodo = "<=" Then
                        If rsRotina("DataIniPeriodo").ToString = "" Then
                            ' Start <= acts as an inclusive upper bound on the clock. Start <=
                            ' 17:00 with end >= 09:00 holds from 09:00 through 17:00.
                            If CDate(Now.ToString("HH:mm")) <= CDate(CDate(rsRotina("HoraIniPeriodo")).ToString("HH:mm")) Then
                                Select Case rsRotina("SinalDataFimPeriodo")
                                    Case "="
                                        If CDate(Now.ToString("HH:mm")) = CDate(CDate(rsRotina("HoraFimPeriodo")).ToString("HH:mm")) Then
                                            bytResult = True
                                        End If
                                    Case ">"
                                        If CDate(Now.ToString("HH:mm")) > CDate(CDate(rsRotina("HoraFimPeriodo")).ToString("HH:mm")) Then
                                            bytResult = True
                                        End If
                                    Case "<"
                                        If CDate(Now.ToString("HH:mm")) < CDate(CDate(rsRotina("HoraFimPeriodo")).ToString("HH:mm")) Then
                                            bytResult = True
                                        End If
                                    Case ">="
                                        If CDate(Now.ToString("HH:mm")) >= CDate(CDate(rsRotina("HoraFimPeriodo")).ToString("HH:mm")) Then
                                            bytResult = True
                                        End If
                                    Case "<="
                                        If CDate(Now.ToString("HH:mm")) <= CDate(CDate(rsRotina("HoraFimPeriodo")).ToString("HH:mm")) Then
                                            bytResult = True
                                        End If
                                    Case "<>"
                                        If CDate(Now.ToString("HH:mm")) <> CDate(CDate(rsRotina("HoraFimPeriodo")).ToString("HH:mm")) Then
                                            bytResult = True
                                        End If
                                End Select
                            End If
                        ElseIf rsRotina("HoraIniPeriodo").ToString = "" Then
                            ' Start <= day D with end >= day D-2 holds on days D-2, D-1 and D.
                            If CDate(Now.ToString("dd/MM/yyyy")) <= CDate(CDate(rsRotina("DataIniPeriodo")).ToString("dd/MM/yyyy")) Then
                                Select Case rsRotina("SinalDataFimPeriodo")
                                    Case "="
                                        If CDate(Now.ToString("dd/MM/yyyy")) = CDate(CDate(rsRotina("DataFimPeriodo")).ToString("dd/MM/yyyy")) Then
                                            bytResult = True
                                        End If
                                    Case ">"
                                        If CDate(Now.ToString("dd/MM/yyyy")) > CDate(CDate(rsRotina("DataFimPeriodo")).ToString("dd/MM/yyyy")) Then
                                            bytResult = True
                                        End If
                                    Case "<"
                                        If CDate(Now.ToString("dd/MM/yyyy")) < CDate(CDate(rsRotina("DataFimPeriodo")).ToString("dd/MM/yyyy")) Then
                                            bytResult = True
                                        End If
                                    Case ">="
                                        If CDate(Now.ToString("dd/MM/yyyy")) >= CDate(CDate(rsRotina("DataFimPeriodo")).ToString("dd/MM/yyyy")) Then
                                            bytResult = True
                                        End If
                                    Case "<="
                                        If CDate(Now.ToString("dd/MM/yyyy")) <= CDate(CDate(rsRotina("DataFimPeriodo")).ToString("dd/MM/yyyy")) Then
                                            bytResult = True
                                        End If
                                    Case "<>"
                                        If CDate(Now.ToString("dd/MM/yyyy")) <> CDate(CDate(rsRotina("DataFimPeriodo")).ToString("dd/MM/yyyy")) Then
                                            bytResult = True
                                        End If
                                End Select
                            End If
                        Else
                            If CDate(Now.ToString("dd/MM/yyyy")) <= CDate(CDate(rsRotina("DataIniPeriodo")).ToString("dd/MM/yyyy")) And CDate(Now.ToString("HH:mm")) <= CDate(CDate(rsRotina("HoraIniPeriodo")).ToString("HH:mm")) Then
                                Select Case rsRotina("SinalDataFimPeriodo")
                                    Case "="
                                        If CDate(Now.ToString("dd/MM/yyyy")) = CDate(CDate(rsRotina("DataFimPeriodo")).ToString("dd/MM/yyyy")) And CDate(Now.ToString("HH:mm")) = CDate(CDate(rsRotina("HoraFimPeriodo")).ToString("HH:mm")) Then
                                            bytResult = True
                                        End If
                                    Case ">"
                                        If CDate(Now.ToString("dd/MM/yyyy")) > CDate(CDate(rsRotina("DataFimPeriodo")).ToString("dd/MM/yyyy")) And CDate(Now.ToString("HH:mm")) > CDate(CDate(rsRotina("HoraFimPeriodo")).ToString("HH:mm")) Then
                                            bytResult = True
                                        End If
                                    Case "<"
                                        If CDate(Now.ToString("dd/MM/yyyy")) < CDate(CDate(rsRotina("DataFimPeriodo")).ToString("dd/MM/yyyy")) And CDate(Now.ToString("HH:mm")) < CDate(CDate(rsRotina("HoraFimPeriodo")).ToString("HH:mm")) Then
                                            bytResult = True
                                        End If
                                    Case ">="
                                        If CDate(Now.ToString("dd/MM/yyyy")) >= CDate(CDate(rsRotina("DataFimPeriodo")).ToString("dd/MM/yyyy")) And CDate(Now.ToString("HH:mm")) >= CDate(CDate(rsRotina("HoraFimPeriodo")).ToString("HH:mm")) Then
                                            bytResult = True
                                        End If
                                    Case "<="
                                        If CDate(Now.ToString("dd/MM/yyyy")) <= CDate(CDate(rsRotina("DataFimPeriodo")).ToString("dd/MM/yyyy")) And CDate(Now.ToString("HH:mm")) <= CDate(CDate(rsRotina("HoraFimPeriodo")).ToString("HH:mm")) Then
                                            bytResult = True
                                        End If
                                    Case "<>"
                                        If CDate(Now.ToString("dd/MM/yyyy")) <> CDate(CDate(rsRotina("DataFimPeriodo")).ToString("dd/MM/yyyy")) And CDate(Now.ToString("HH:mm")) <> CDate(CDate(rsRotina("HoraFimPeriodo")).ToString("HH:mm")) Then
                                            bytResult = True
                                        End If
                                End Select
                            End If
                        End If
                        If bytResult = True Then
                            If rsRotina("SequenciaVerd").ToString = "" Then
                                lngSequencia = 0
                            Else
                                lngSequencia = rsRotina("SequenciaVerd")
                            End If
                        Else
                            If rsRotina("SequenciaFalso").ToString = "" Then
                                lngSequencia = 0
                            Else
                                lngSequencia = rsRotina("SequenciaFalso")
                            End If
                        End If
                    ElseIf varSinalDataIniPeriodo = "<>" Then
                        If rsRotina("DataIniPeriodo").ToString = "" Then
                            ' Start <> excludes one minute. Start <> 12:00 with end <> 12:30 is
                            ' True at every minute except 12:00 and 12:30.
                            If CDate(Now.ToString("HH:mm")) <> CDate(CDate(rsRotina("HoraIniPeriodo")).ToString("HH:mm")) Then
                                Select Case rsRotina("SinalDataFimPeriodo")
                                    Case "="
                                        If CDate(Now.ToString("HH:mm")) = CDate(CDate(rsRotina("HoraFimPeriodo")).ToString("HH:mm")) Then
                                            bytResult = True
                                        End If
                                    Case ">"
                                        If CDate(Now.ToString("HH:mm")) > CDate(CDate(rsRotina("HoraFimPeriodo")).ToString("HH:mm")) Then
                                            bytResult = True
                                        End If
                                    Case "<"
                                        If CDate(Now.ToString("HH:mm")) < CDate(CDate(rsRotina("HoraFimPeriodo")).ToString("HH:mm")) Then
                                            bytResult = True
                                        End If
                                    Case ">="
                                        If CDate(Now.ToString("HH:mm")) >= CDate(CDate(rsRotina("HoraFimPeriodo")).ToString("HH:mm")) Then
                                            bytResult = True
                                        End If
                                    Case "<="
                                        If CDate(Now.ToString("HH:mm")) <= CDate(CDate(rsRotina("HoraFimPeriodo")).ToString("HH:mm")) Then
                                            bytResult = True
                                        End If
                                    Case "<>"
                                        If CDate(Now.ToString("HH:mm")) <> CDate(CDate(rsRotina("HoraFimPeriodo")).ToString("HH:mm")) Then
                                            bytResult = True
                                        End If
                                End Select
                            End If
                        ElseIf rsRotina("HoraIniPeriodo").ToString = "" Then
                            ' Start <> day D with end = day E is True only on day E, and only if E
                            ' differs from D.
                            If CDate(Now.ToString("dd/MM/yyyy")) <> CDate(CDate(rsRotina("DataIniPeriodo")).ToString("dd/MM/yyyy")) Then
                                Select Case rsRotina("SinalDataFimPeriodo")
                                    Case "="
                                        If CDate(Now.ToString("dd/MM/yyyy")) = CDate(CDate(rsRotina("DataFimPeriodo")).ToString("dd/MM/yyyy")) Then
                                            bytResult = True
                                        End If
                                    Case ">"
                                        If CDate(Now.ToString("dd/MM/yyyy")) > CDate(CDate(rsRotina("DataFimPeriodo")).ToString("dd/MM/yyyy")) Then
                                            bytResult = True
                                        End If
                                    Case "<"
                                        If CDate(Now.ToString("dd/MM/yyyy")) < CDate(CDate(rsRotina("DataFimPeriodo")).ToString("dd/MM/yyyy")) Then
                                            bytResult = True
                                        End If
                                    Case ">="
                                        If CDate(Now.ToString("dd/MM/yyyy")) >= CDate(CDate(rsRotina("DataFimPeriodo")).ToString("dd/MM/yyyy")) Then
                                            bytResult = True
                                        End If
                                    Case "<="
                                        If CDate(Now.ToString("dd/MM/yyyy")) <= CDate(CDate(rsRotina("DataFimPeriodo")).ToString("dd/MM/yyyy")) Then
                                            bytResult = True
                                        End If
                                    Case "<>"
                                        If CDate(Now.ToString("dd/MM/yyyy")) <> CDate(CDate(rsRotina("DataFimPeriodo")).ToString("dd/MM/yyyy")) Then
                                            bytResult = True
                                        End If
                                End Select
                            End If
                        Else
                            ' In full mode the start test needs both the day and the minute to
                            ' differ from the start columns. On the start day the whole window is
                            ' therefore False at any time.
                            If CDate(Now.ToString("dd/MM/yyyy")) <> CDate(CDate(rsRotina("DataIniPeriodo")).ToString("dd/MM/yyyy")) And CDate(Now.ToString("HH:mm")) <> CDate(CDate(rsRotina("HoraIniPeriodo")).ToString("HH:mm")) Then
                                Select Case rsRotina("SinalDataFimPeriodo")
                                    Case "="
                                        If CDate(Now.ToString("dd/MM/yyyy")) = CDate(CDate(rsRotina("DataFimPeriodo")).ToString("dd/MM/yyyy")) And CDate(Now.ToString("HH:mm")) = CDate(CDate(rsRotina("HoraFimPeriodo")).ToString("HH:mm")) Then
                                            bytResult = True
                                        End If
                                    Case ">"
                                        If CDate(Now.ToString("dd/MM/yyyy")) > CDate(CDate(rsRotina("DataFimPeriodo")).ToString("dd/MM/yyyy")) And CDate(Now.ToString("HH:mm")) > CDate(CDate(rsRotina("HoraFimPeriodo")).ToString("HH:mm")) Then
                                            bytResult = True
                                        End If
                                    Case "<"
                                        If CDate(Now.ToString("dd/MM/yyyy")) < CDate(CDate(rsRotina("DataFimPeriodo")).ToString("dd/MM/yyyy")) And CDate(Now.ToString("HH:mm")) < CDate(CDate(rsRotina("HoraFimPeriodo")).ToString("HH:mm")) Then
                                            bytResult = True
                                        End If
                                    Case ">="
                                        If CDate(Now.ToString("dd/MM/yyyy")) >= CDate(CDate(rsRotina("DataFimPeriodo")).ToString("dd/MM/yyyy")) And CDate(Now.ToString("HH:mm")) >= CDate(CDate(rsRotina("HoraFimPeriodo")).ToString("HH:mm")) Then
                                            bytResult = True
                                        End If
                                    Case "<="
                                        If CDate(Now.ToString("dd/MM/yyyy")) <= CDate(CDate(rsRotina("DataFimPeriodo")).ToString("dd/MM/yyyy")) And CDate(Now.ToString("HH:mm")) <= CDate(CDate(rsRotina("HoraFimPeriodo")).ToString("HH:mm")) Then
                                            bytResult = True
                                        End If
                                    Case "<>"
                                        If CDate(Now.ToString("dd/MM/yyyy")) <> CDate(CDate(rsRotina("DataFimPeriodo")).ToString("dd/MM/yyyy")) And CDate(Now.ToString("HH:mm")) <> CDate(CDate(rsRotina("HoraFimPeriodo")).ToString("HH:mm")) Then
                                            bytResult = True
                                        End If
                                End Select
                            End If
                        End If
                        If bytResult = True Then
                            If rsRotina("SequenciaVerd").ToString = "" Then
                                lngSequencia = 0
                            Else
                                lngSequencia = rsRotina("SequenciaVerd")
                            End If
                        Else
                            If rsRotina("SequenciaFalso").ToString = "" Then
                                lngSequencia = 0
                            Else
                                lngSequencia = rsRotina("SequenciaFalso")
                            End If
                        End If
                    End If
                ' Code 11 compares ValorRoteamento with the first two and the first three
                ' characters of the device's AssinanteExterno, after trimming both. Two-character
                ' and three-character values share this one code.
                Case 11
                    ' Left returns the whole string when it is shorter than the count, and VB's Or
                    ' evaluates both sides. If AssinanteExterno trims to 1234567, then 12 and 123
                    ' match, while 1234 matches neither and selects SequenciaFalso. A null
                    ' ValorRoteamento cannot be converted for Trim and throws into the handler.
                    If (Trim(rsRotina("ValorRoteamento")) = Left(Trim(dispositivo.AssinanteExterno), 2)) Or (Trim(rsRotina("ValorRoteamento")) = Left(Trim(dispositivo.AssinanteExterno), 3)) Then
                        If rsRotina("SequenciaVerd").ToString = "" Then
                            lngSequencia = 0
                        Else
                            lngSequencia = rsRotina("SequenciaVerd")
                        End If
                    Else
                        If rsRotina("SequenciaFalso").ToString = "" Then
                            lngSequencia = 0
                        Else
                            lngSequencia = rsRotina("SequenciaFalso")
                        End If
                    End If
                Case 12 'Compara o ramal de origem com o valor que foi inserido
                    ' Code 12 requires the whole trimmed AssinanteExterno to equal the trimmed
                    ' ValorRoteamento. A value that matches only as a prefix selects
                    ' SequenciaFalso.
                    If (Trim(rsRotina("ValorRoteamento")) = Trim(dispositivo.AssinanteExterno)) Then
                        If rsRotina("SequenciaVerd").ToString = "" Then
                            lngSequencia = 0
                        Else
                            lngSequencia = rsRotina("SequenciaVerd")
                        End If
                    Else
                        If rsRotina("SequenciaFalso").ToString = "" Then
                            lngSequencia = 0
                        Else
                            lngSequencia = rsRotina("SequenciaFalso")
                        End If
                    End If
                Case 14 'Se a rotina for comparação dos dias da semana

                    ' Weekday with FirstDayOfWeek.Sunday numbers the days from 1 for Sunday
                    ' through 7 for Saturday, so a ValorRoteamento of 2 selects Monday. Val reads
                    ' the leading number and ignores the rest, so 6x also means Friday. Text
                    ' without leading digits gives 0, which no weekday equals, so it always leads
                    ' to SequenciaFalso.
                    If Weekday(Now, FirstDayOfWeek.Sunday) = Val(Trim(rsRotina("ValorRoteamento"))) Then
                        If rsRotina("SequenciaVerd").ToString = "" Then
                            lngSequencia = 0
                        Else
                            lngSequencia = rsRotina("SequenciaVerd")
                        End If
                    Else
                        If rsRotina("SequenciaFalso").ToString = "" Then
                            lngSequencia = 0
                        Else
                            lngSequencia = rsRotina("SequenciaFalso")
                        End If
                    End If
                ' These codes assign 0 without reading either sequence column, so only CodRotina
                ' needs to be filled for them.
                Case 4, 5, 6, 10, 13, 15 'Se a rotina cair apenas no comparar sequencia, então pode sair sem executar nada
                    lngSequencia = 0
                ' Takes the false-branch sequence unconditionally, the same way as codes 1, 2, 3
                ' and 7.
                Case 16 'Comparação simples
                    If rsRotina("SequenciaFalso").ToString = "" Then
                        lngSequencia = 0
                    Else
                        lngSequencia = rsRotina("SequenciaFalso")
                    End If
            End Select
            ' Reached only after the Select completes. The Object is converted to Integer, so
            ' every code is returned as itself, including codes that no Case handles.
            intRotina = rsRotina("CodRotina")
        Catch ex As Exception

            'Se algum erro acontecer, colocar no log do arquivo.
            Dim objLogErro As New clsLog
            ' The exception is written through clsLog with fixed tag strings and then swallowed.
            ' The caller sees only the 0 return, and lngSequencia may still hold its incoming
            ' value.
            objLogErro.LogErro(ex, "clsCallazoCTI", "fTrataRotina")

        End Try

        ' A 0 comes from a caught exception or from a row whose CodRotina is itself 0. Any other
        ' value is the code of the routine that was evaluated.
        Return intRotina

    End Function

End Class
