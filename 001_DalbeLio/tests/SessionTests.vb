''' <summary>
''' The desktop's session jobs (C1, C2, C5, C8, C14, C17) from its start, through its own forms,
''' against a test socket that answers as the server does.
''' </summary>
Public Class SessionTests

    <Fact>
    Public Sub StartConnectsAndLoginOpensTheMainWindowWithTheServersData()
        ClienteDeTeste.Entra()
        Assert.True(NaTela(Function() varCliente.Autenticado))
        Assert.Equal("/tmp/gravacoes/\", NaTela(Function() varCliente.CaminhoGravacaoAudio))
        Assert.Equal(2, NaTela(Function() varCliente.MotivoPausaProdutiva.Count))
        Assert.Equal("Draravo", NaTela(Function() varCliente.Modelo))
    End Sub
End Class
