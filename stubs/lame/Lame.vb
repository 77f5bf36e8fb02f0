' STAND-IN for lame.exe, the MP3 encoder the desktop runs beside its executable
' ("lame.exe -b 16 -m m <file>.wav <file>.mp3"). It hands the same arguments to Debian's lame,
' the Windows paths (backslashes) written as paths of this machine, and answers its exit code.
Module Lame
    Function Main(ByVal args() As String) As Integer
        Dim argumentos As String = String.Join(" ", args.Select(Function(a) """" & a.Replace("\", "/") & """"))
        Dim info As New Diagnostics.ProcessStartInfo("lame", "--quiet " & argumentos)
        info.UseShellExecute = False
        Using encoder As Diagnostics.Process = Diagnostics.Process.Start(info)
            encoder.WaitForExit()
            Return encoder.ExitCode
        End Using
    End Function
End Module
