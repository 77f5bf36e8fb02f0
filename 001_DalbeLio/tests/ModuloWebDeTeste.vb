Imports System.Data.Odbc

''' <summary>
''' Test helper: the web module stand-in (stubs/webmodulo) on loopback port 15680 against the
''' database of scripts/db.sh, started once for the run; the desktop's Módulo WEB points at it.
''' </summary>
Friend Module ModuloWebDeTeste
    Private Const StringConexao As String = "Driver={MariaDB Unicode};Server=127.0.0.1;Port=13306;Database=attender;Uid=attender;Pwd=ctiadmin"
    Private modulo As Process

    Public Sub LigaModuloWeb()
        If modulo Is Nothing Then
            Dim raiz As String = IO.Path.GetFullPath(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", ".."))
            Dim info As New ProcessStartInfo("mono", """" & IO.Path.Combine(raiz, "stubs", "webmodulo", "bin", "Debug", "net48", "ModuloWeb.exe") & """ 15680 """ & StringConexao & """")
            info.UseShellExecute = False
            info.RedirectStandardOutput = True
            modulo = Process.Start(info)
            modulo.StandardOutput.ReadLine()
            ' its log is read as it is written, so that it never waits on a full pipe
            Dim leitura As New Threading.Thread(Sub()
                                                    Do While modulo.StandardOutput.ReadLine() IsNot Nothing
                                                    Loop
                                                End Sub)
            leitura.IsBackground = True
            leitura.Start()
            AddHandler AppDomain.CurrentDomain.ProcessExit, Sub()
                                                                If Not modulo.HasExited Then modulo.Kill()
                                                            End Sub
        End If
        NaTela(Sub()
                   Dim parametros As New clsParametros
                   parametros.ModuloWEB = "http://127.0.0.1:15680/"
               End Sub)
    End Sub

    ''' <summary>Runs the SQL on the database, its values as parameters; the first column of the first row.</summary>
    Public Function Banco(ByVal sql As String, ByVal ParamArray valores() As Object) As Object
        Using conexao As New OdbcConnection(StringConexao)
            conexao.Open()
            Using comando As New OdbcCommand(sql, conexao)
                For Each valor As Object In valores
                    comando.Parameters.AddWithValue("?", valor)
                Next
                Return comando.ExecuteScalar()
            End Using
        End Using
    End Function
End Module
