''' <summary>
''' S23: every clsParametro key is read from and written to the INI beside the executable (here
''' the test runner).
''' </summary>
Public Class SettingsTests

    <Fact>
    Public Sub SettingWrittenIsReadBackAndTheConnectionStringFollowsIt()
        Dim ini As String = IO.Path.ChangeExtension(Reflection.Assembly.GetEntryAssembly().Location, "ini")
        Dim parametro As New clsParametro
        Banco.Prepara()
        parametro.QtdeFila = 25
        parametro.BancoSQL = "outro"
        Try
            Dim lido As New clsParametro
            Assert.Equal(25, lido.QtdeFila)
            Assert.Contains("BancoSQL=outro", IO.File.ReadAllText(ini))
            Assert.Contains("database=outro;", lido.StringConexao)
            Assert.Equal(lido.StringConexao, lido.Item(""))
        Finally
            parametro.BancoSQL = "attender"
        End Try
    End Sub

End Class
