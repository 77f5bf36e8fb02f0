''' <summary>
''' C13: the client's settings and call history live in INI files beside the executable (here the
''' test runner), read and written through clsParametros.
''' </summary>
Public Class SettingsTests

    <Fact>
    Public Sub SettingWrittenIsReadBackFromTheIniBesideTheExecutable()
        Dim ini As String = Path.ChangeExtension(System.Windows.Forms.Application.ExecutablePath, "ini")
        File.Delete(ini)
        Dim parametros As New clsParametros
        Assert.Equal(5000, parametros.PortaPhoenixServer)

        parametros.Ramal = "201"
        parametros.PortaPhoenixServer = 5100

        Dim lidos As New clsParametros
        Assert.Equal("201", lidos.Ramal)
        Assert.Equal(5100, lidos.PortaPhoenixServer)
        Assert.Contains("Ramal=201", File.ReadAllText(ini))
    End Sub

    <Fact>
    Public Sub CallHistoryFileKeepsEachSectionApart()
        Dim parametros As New clsParametros
        parametros.GravaArquivoIni("Ativas", "1", "A", "phmaria")
        parametros.GravaArquivoIni("Receptivas", "1", "R", "phmaria")
        parametros.GravaArquivoIni("Ativas", "1", "A2", "phmaria")

        Assert.Equal("A2", parametros.LeArquivoIni("Ativas", "1", "phmaria"))
        Assert.Equal("R", parametros.LeArquivoIni("Receptivas", "1", "phmaria"))
        Assert.Equal("", parametros.LeArquivoIni("Receptivas", "2", "phmaria"))
    End Sub

End Class
