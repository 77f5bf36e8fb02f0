''' <summary>
''' S21: the licence stays in force. With no dongle, a licence file is refused with the module's
''' "key not found" answer, and no key id is read.
''' </summary>
Public Class LicenceTests

    <Fact>
    Public Sub LicenceFileIsRefusedWithKeyNotFound()
        Dim hardLock As New clsHardLock
        Assert.Equal("Erro ao enviar arquivo: Chave não encontrada", hardLock.GravaArquivo("licenca.lic"))
        Assert.Equal("", New CallazoLanmezoSecurity().GetHardkeyId())
    End Sub

End Class
