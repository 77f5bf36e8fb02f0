' Reads a hardware key's id and its per-module license counts, and stores those counts in
' SAC_EMPRESA_MODULO. HardLock keeps static state across calls on the same instance: a read
' timestamp and a counter of failed reads. It caches the last key id in
' PritenoSecurity.HARD_LOCK_ID. GravaArquivo writes a license file to the key and, on success,
' clears that cached id so HardLock reloads soon. GravaLicencaModulo is the one database write
' used by both; status text goes to the monitor through EnviarPacoteMonitor with code 7.
Imports System.Data.Odbc
Imports Integracao_Asterisk.br.com.callazo.ccmobile.util

Public Class clsHardLock

    Public Sub HardLock()
        Dim sHardKeyId As String

        Static qUpdateHardLock As Boolean = False

        ' tPrimeiraVez starts at Date.MinValue, so the first call passes both time checks below,
        ' and Contador counts consecutive reads that returned no key id.
        Static tPrimeiraVez As Date
        Static Contador As Integer


        If tPrimeiraVez.AddSeconds(60) > Now And PritenoSecurity.HARD_LOCK_ID <> "" Then
            Exit Sub
        End If

        If tPrimeiraVez.AddSeconds(2) > Now Then
            Exit Sub
        End If

        qUpdateHardLock = True
        ' The timestamp is taken before the read, so a failing read still starts the next waiting
        ' window.
        tPrimeiraVez = Now


        'pego o id do hardlock
        Dim qHardLock As New CallazoLanmezoSecurity
        sHardKeyId = qHardLock.GetHardkeyId


        ' One successful read resets the failure count to zero.
        If sHardKeyId = "" Then
            Contador += 1
        Else
            Contador = 0
        End If

        If sHardKeyId = "" Then
            ' Counts are zeroed only from the second consecutive empty read (Contador 2). A single
            ' miss only sends the monitor message. Modules 2, 3 and 4 are set to 0 and the cache
            ' is cleared, while module 9 keeps its last value.
            If Contador > 1 Then
                GravaLicencaModulo(2, 2, 0, "")
                GravaLicencaModulo(2, 3, 0, "")
                GravaLicencaModulo(2, 4, 0, "")

                PritenoSecurity.HARD_LOCK_ID = ""
            End If

            EnviarPacoteMonitor(7, "O HardLock não esta Conectado", "")
        Else
            ' All three branches (first id seen, a different key, the same key) rewrite modules 2,
            ' 3, 4 and 9 from the key. Only a changed key also sends a monitor message.
            If PritenoSecurity.HARD_LOCK_ID = "" Then

                PritenoSecurity.HARD_LOCK_ID = sHardKeyId

                Dim Total As Integer

                ' Each count is converted through its string form, so a value that is not numeric
                ' text makes CInt throw out of HardLock.
                Total = CInt(qHardLock.GetNumberOfLicencesOfSupervisor.ToString)
                GravaLicencaModulo(2, 2, Total, sHardKeyId)

                Total = CInt(qHardLock.GetNumberOfLicencesOfPa.ToString)
                GravaLicencaModulo(2, 3, Total, sHardKeyId)

                Total = CInt(qHardLock.GetNumberOfLicencesOfPowerDialing.ToString)
                GravaLicencaModulo(2, 4, Total, sHardKeyId)

                Total = CInt(qHardLock.GetNumberOfLicencesOfIntegracao.ToString)
                GravaLicencaModulo(2, 9, Total, sHardKeyId)


            ElseIf PritenoSecurity.HARD_LOCK_ID <> sHardKeyId Then
                EnviarPacoteMonitor(7, "O HardLock foi trocado.", "")
                PritenoSecurity.HARD_LOCK_ID = sHardKeyId

                Dim Total As Integer

                Total = CInt(qHardLock.GetNumberOfLicencesOfSupervisor.ToString)
                GravaLicencaModulo(2, 2, Total, sHardKeyId)

                Total = CInt(qHardLock.GetNumberOfLicencesOfPa.ToString)
                GravaLicencaModulo(2, 3, Total, sHardKeyId)

                Total = CInt(qHardLock.GetNumberOfLicencesOfPowerDialing.ToString)
                GravaLicencaModulo(2, 4, Total, sHardKeyId)

                Total = CInt(qHardLock.GetNumberOfLicencesOfIntegracao.ToString)
                GravaLicencaModulo(2, 9, Total, sHardKeyId)
            Else
                Dim Total As Integer

                Total = CInt(qHardLock.GetNumberOfLicencesOfSupervisor.ToString)
                GravaLicencaModulo(2, 2, Total, sHardKeyId)

                Total = CInt(qHardLock.GetNumberOfLicencesOfPa.ToString)
                GravaLicencaModulo(2, 3, Total, sHardKeyId)

                Total = CInt(qHardLock.GetNumberOfLicencesOfPowerDialing.ToString)
                GravaLicencaModulo(2, 4, Total, sHardKeyId)

                Total = CInt(qHardLock.GetNumberOfLicencesOfIntegracao.ToString)
                GravaLicencaModulo(2, 9, Total, sHardKeyId)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the same status text it sends to the monitor and to the error log. Codes -400 to
    ''' -403 and -100 have fixed messages, and any other nonzero code is reported by its number.
    ''' </summary>
    Public Function GravaArquivo(Arquivo As String) As String

        GravaArquivo = ""

        Dim qLog As New clsLog

        Dim oHardlockComm As New CallazoLanmezoSecurity

        Dim erro As Integer = oHardlockComm.WriteFileLicence(Arquivo)

        If erro <> 0 Then
            Select Case erro
                Case -400
                    EnviarPacoteMonitor(7, "Erro ao enviar arquivo: Arquivo já enviado", "")
                    qLog.LogErro(Nothing, "HardLock", "Erro ao enviar arquivo: Arquivo já enviado")
                    Return "Erro ao enviar arquivo: Arquivo já enviado"
                Case -401
                    EnviarPacoteMonitor(7, "Erro ao enviar arquivo: Formato do arquivo incorreto", "")
                    qLog.LogErro(Nothing, "HardLock", "Erro ao enviar arquivo: Formato do arquivo incorreto")
                    Return "Erro ao enviar arquivo: Formato do arquivo incorreto"
                Case -402
                    EnviarPacoteMonitor(7, "Erro ao enviar arquivo: Arquivo inexistente", "")
                    qLog.LogErro(Nothing, "HardLock", "Erro ao enviar arquivo: Arquivo inexistente")
                    Return "Erro ao enviar arquivo: Arquivo inexistente"
                Case -403
                    EnviarPacoteMonitor(7, "Erro ao enviar arquivo: Id da chave no arquivo diferente do Id da chave conectada", "")
                    qLog.LogErro(Nothing, "HardLock", "Erro ao enviar arquivo: Id da chave no arquivo diferente do Id da chave conectada")
                    Return "Erro ao enviar arquivo: Id da chave no arquivo diferente do Id da chave conectada"
                Case -100
                    EnviarPacoteMonitor(7, "Erro ao enviar arquivo: Chave não encontrada", "")
                    qLog.LogErro(Nothing, "HardLock", "Erro ao enviar arquivo: Chave não encontrada")
                    Return "Erro ao enviar arquivo: Chave não encontrada"
                Case Else
                    EnviarPacoteMonitor(7, "Erro ao enviar arquivo: " & erro.ToString, "")
                    qLog.LogErro(Nothing, "HardLock", "Erro ao enviar arquivo: " & erro.ToString)
                    Return "Erro ao enviar arquivo: " & erro.ToString
            End Select
        Else
            ' Clearing the cached id removes the 60-second wait, so the next HardLock call
            ' re-reads the key and reloads the counts.
            PritenoSecurity.HARD_LOCK_ID = ""
            licPath = ""
            EnviarPacoteMonitor(7, "Arquivo atualizado com sucesso", "")
            qLog.LogErro(Nothing, "HardLock", "Arquivo atualizado com sucesso")
            Return "Arquivo atualizado com sucesso"
        End If

    End Function

    ''' <summary>
    ''' A negative NumLicenca skips the write entirely, while zero is written. The same value fills
    ''' both the NumLicenca and NumUsuario columns of the row matching Sistema and Modulo.
    ''' </summary>
    Public Sub GravaLicencaModulo(Sistema As Integer, Modulo As Integer, NumLicenca As Integer, HardLockId As String)
        If NumLicenca >= 0 Then
            Dim Param As New clsParametro
            Dim qSQL As String = ""
            Dim qRetorno As Integer = 0
            Using vMyConn As New OdbcConnection(Param.Item(""))

                Using cmd As OdbcCommand = vMyConn.CreateCommand

                    qSQL = "UPDATE SAC_EMPRESA_MODULO SET NumLicenca =" & NumLicenca & ",NumUsuario=" & NumLicenca & " ,HardLock=? WHERE CdSistema = " & Sistema & " AND CdModulo = " & Modulo

                    cmd.CommandText = qSQL
                    ' ODBC binds "?" markers by position, so this single parameter fills the
                    ' HardLock placeholder whatever its name.
                    cmd.Parameters.AddWithValue("@HardLock", HardLockId)
                    vMyConn.Open()
                    cmd.ExecuteNonQuery()
                    vMyConn.Close()
                End Using
            End Using
            Param = Nothing
        End If
    End Sub

End Class
