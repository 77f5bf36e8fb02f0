''' <summary>
''' C13: the client's settings and call history live in INI files beside the executable (here the
''' test runner), read and written through clsParametros.
''' </summary>
Public Class SettingsTests

    ''' <summary>
    ''' A fresh instance writes three values, one of them a password.
    ''' </summary>
    <Fact>
    Public Sub SettingWrittenIsReadBackFromTheIniBesideTheExecutable()
        ' The INI path is obtained on the UI thread through NaTela. It is the runner's executable
        ' path with its extension changed, which is the file the final assert reads.
        Dim ini As String = NaTela(Function() Path.ChangeExtension(System.Windows.Forms.Application.ExecutablePath, "ini"))
        Dim parametros As clsParametros = NaTela(Function() New clsParametros)
        parametros.LastGroup = "Vendas"
        parametros.TmpLinha = 3
        parametros.SenhaBanco = "segredo"   ' kept encrypted

        ' A second, newly built instance must produce the same values, including the password the
        ' first one stored.
        Dim lidos As clsParametros = NaTela(Function() New clsParametros)
        Assert.Equal("Vendas", lidos.LastGroup)
        Assert.Equal(3, lidos.TmpLinha)
        Assert.Equal("segredo", lidos.SenhaBanco)
        Assert.Contains("LastGroup=Vendas", File.ReadAllText(ini))
    End Sub

    <Fact>
    Public Sub CallHistoryFileKeepsEachSectionApart()
        Dim parametros As clsParametros = NaTela(Function() New clsParametros)
        parametros.GravaArquivoIni("Ativas", "1", "A", "phmaria")
        parametros.GravaArquivoIni("Receptivas", "1", "R", "phmaria")
        ' A second write to the same section and key replaces the first value. Key 1 of the other
        ' section keeps its own value.
        parametros.GravaArquivoIni("Ativas", "1", "A2", "phmaria")

        Assert.Equal("A2", parametros.LeArquivoIni("Ativas", "1", "phmaria"))
        Assert.Equal("R", parametros.LeArquivoIni("Receptivas", "1", "phmaria"))
        ' A key never written reads back as an empty string.
        Assert.Equal("", parametros.LeArquivoIni("Receptivas", "2", "phmaria"))
    End Sub

End Class
