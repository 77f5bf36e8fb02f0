' Appends timestamped lines to log files in the folder of the running executable, one file per
' kind of traffic. Each method first builds a new clsParametro and checks a flag read from the
' settings file, so turning a log on or off takes effect on the next call. All writers lock on the
' clsLog type, which serializes appends across every instance and method in the process. The
' constructor sets the folder prefix that every file name starts with.
Imports System.Net.Sockets
Imports System.Text
Imports Microsoft.VisualBasic
Imports System.IO


Public Class clsLog

    Dim nome_arquivo As String

    Sub LogErro(ByVal objErro As Object, ByVal strModulo As String, ByVal strLocal As String)
        Dim parametro As New clsParametro
        ' GravarLogErro is text, and comparing it with False converts it to Boolean: the default 0
        ' or a stored False skips logging. Text that is neither numeric nor True/False throws
        ' here, outside the Try.
        If parametro.GravarLogErro = False Then
            Exit Sub
        End If
        Dim strErro As String
        If IsNothing(objErro) Then
            strErro = ""
        Else
            strErro = objErro.Message
        End If
        Dim strArquivo As String = nome_arquivo & "Erro" & String.Format("{0:ddMMyy}", Now) & ".log"
        Dim strMsg As String = String.Format("{0:G}", Now) & "; " & strModulo & "; " & strLocal & "; " & strErro & vbCrLf
        Try
            ' The lock spans open, write and close because FileShare.None would make a second
            ' concurrent File.Open in this process fail instead of wait.
            SyncLock GetType(clsLog)
                Dim fs As FileStream = File.Open(strArquivo, FileMode.Append, FileAccess.Write, FileShare.None)
                Dim info As Byte() = Encoding.Default.GetBytes(strMsg)
                fs.Write(info, 0, info.Length)
                fs.Close()
            End SyncLock
        Catch ex As Exception

        End Try

    End Sub

    Sub LogEvento(ByVal Pac As Byte())
        Dim parametro As New clsParametro
        If parametro.GravarLogEventos = False Then
            Exit Sub
        End If
        ' This name carries no date, so all event entries accumulate in a single file.
        Dim strArquivo As String = nome_arquivo & "Eventos.log"
        Try
            SyncLock GetType(clsLog)
                Dim fs As FileStream = File.Open(strArquivo, FileMode.Append, FileAccess.Write, FileShare.None)
                ' AsnEncodedData without an OID formats the raw bytes as hexadecimal text, and
                ' False keeps it on one line.
                Dim asn As New Security.Cryptography.AsnEncodedData(Pac)
                Dim strMsg As String = String.Format("{0:G}", Now) & "   " & asn.Format(False) & vbCrLf
                Dim info As Byte() = Encoding.Default.GetBytes(strMsg)
                fs.Write(info, 0, info.Length)
                fs.Close()
            End SyncLock
        Catch ex As Exception
        End Try

    End Sub

    Sub LogURA(ByVal Pac As String)
        Dim parametro As New clsParametro
        ' Compared as text here, so only a stored value of exactly False stops this log. The
        ' default 0 lets entries through, unlike the Boolean comparison in LogEvento.
        If parametro.GravarLogEventos = "False" Then
            Exit Sub
        End If
        Dim strArquivo As String = nome_arquivo & "LogURA" & Now.ToString("ddMMyy") & ".log"
        ' No Try surrounds this block, so an open or write failure propagates to the caller.
        SyncLock GetType(clsLog)
            Dim fs As FileStream = File.Open(strArquivo, FileMode.Append, FileAccess.Write, FileShare.None)
            Dim strMsg As String = Now.ToString("dd/MM/yyyy HH:mm:ss") & Pac & vbCrLf
            Dim info As Byte() = Encoding.ASCII.GetBytes(strMsg)
            fs.Write(info, 0, info.Length)
            fs.Close()
        End SyncLock

    End Sub

    Sub LogAgente(ByVal Pac As String, Optional ByVal Remoto As String = "")
        Dim parametro As New clsParametro
        If parametro.GravarLogPacotes = False Then
            Exit Sub
        End If
        Dim strArquivo As String = nome_arquivo & "Agente" & String.Format("{0:ddMMyy}", Now) & ".log"
        SyncLock GetType(clsLog)
            Dim fs As FileStream = File.Open(strArquivo, FileMode.Append, FileAccess.Write, FileShare.None)
            Dim texto = {String.Format("{0:G}", Now), " ", Remoto, " ", Pac, vbCrLf}
            Dim strMsg As [String] = String.Concat(texto)
            Dim info As Byte() = Encoding.Default.GetBytes(strMsg)
            fs.Write(info, 0, info.Length)
            fs.Close()
        End SyncLock

    End Sub

    Sub LogCsta(ByVal Pac As String, Optional ByVal Origem As String = " ")
        Dim parametro As New clsParametro
        If parametro.GravarLogEventos = "False" Then
            Exit Sub
        End If
        Dim strArquivo As String = nome_arquivo & "LogCsta" & Now.ToString("ddMMyy") & ".log"
        SyncLock GetType(clsLog)
            Dim fs As FileStream = File.Open(strArquivo, FileMode.Append, FileAccess.Write, FileShare.None)
            Dim texto = {Now.ToString("dd/MM/yyyy HH:mm:ss"), Origem, "  ", Pac, vbCrLf}
            Dim strMsg As [String] = String.Concat(texto)
            Dim info As Byte() = Encoding.ASCII.GetBytes(strMsg)
            fs.Write(info, 0, info.Length)
            fs.Close()
        End SyncLock

    End Sub

    ''' <summary>
    ''' Keeps the path up to and including the last separator, so C:\App\Srv.exe becomes C:\App\.
    ''' </summary>
    Sub New()
        nome_arquivo = Reflection.Assembly.GetEntryAssembly().Location()
        ' Scans backwards for the last separator; if none is found, the whole assembly path stays
        ' as the prefix.
        For i As Integer = Len(nome_arquivo) To 1 Step -1
            If Mid(nome_arquivo, i, 1) = IO.Path.DirectorySeparatorChar Then
                nome_arquivo = Mid(nome_arquivo, 1, i)
                Exit For
            End If
        Next
    End Sub

End Class
