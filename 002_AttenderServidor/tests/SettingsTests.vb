''' <summary>
''' S23: every clsParametro key is read from and written to the INI beside the executable (here
''' the test runner).
''' </summary>
Public Class SettingsTests

    <Fact>
    Public Sub SettingWrittenIsReadBackAndTheConnectionStringFollowsIt()
        Dim ini As String = IO.Path.ChangeExtension(Reflection.Assembly.GetEntryAssembly().Location, "ini")
        Dim parametro As New clsParametro
        parametro.PhoenixPortaTCP = 5100
        parametro.ServidorSQL = "127.0.0.1,14330"

        Dim lido As New clsParametro
        Assert.Equal(5100, lido.PhoenixPortaTCP)
        Assert.Contains("ServidorSQL=127.0.0.1,14330", IO.File.ReadAllText(ini))
        Assert.Contains("server=127.0.0.1,14330;", lido.StringConexao)
        Assert.Equal(lido.StringConexao, lido.Item(""))
    End Sub

End Class
