''' <summary>
''' S1 / J5: the server's start against the exchange stand-in, and a call carried through the
''' link into the device states (clsDraravo's own requests and event decoding).
''' </summary>
Public Class ExchangeStartTests
    Public Sub New()
        ServidorDeTeste.Inicia()
    End Sub

    <Fact>
    Public Sub StartAssociatesListsAndMonitorsEveryDevice()
        Assert.Equal(ReqDeviceCategoryAsnEnum.STATION, Dispositivo("201").categoria)
        Assert.Equal(ReqDeviceCategoryAsnEnum.NETWORKINTERFACE, Dispositivo("10").categoria)
        Assert.Equal(ReqDeviceCategoryAsnEnum.ROUTEINGDEVICE, Dispositivo("4000").categoria)
        Assert.Equal(1, Dispositivo("4000").CodServico)
        For Each ramal As String In New String() {"201", "202", "203", "10", "4000"}
            Assert.NotEqual("", Dispositivo(ramal).crossref)
        Next
    End Sub

    <Fact>
    Public Sub InternalCallRingsAnswersAndClears()
        Dim cti As clsDraravo = Dispositivo("202").CTI
        cti.EnviaDadosCentral(cti.MakeCall("202", "203"))
        ' a ringing extension last reached from outside still shows it (RING_EXTERNO)
        Assert.True(Aguarda(Function() (Dispositivo("203").estado = EstadoRamal.RING Or Dispositivo("203").estado = EstadoRamal.RING_EXTERNO) And Dispositivo("202").estado = EstadoRamal.CHAMANDO))

        Assert.Equal("ok", Central("atende 203"))
        Assert.True(Aguarda(Function() Dispositivo("203").estado = EstadoRamal.OCUPADO And Dispositivo("202").estado = EstadoRamal.OCUPADO))

        Assert.Equal("ok", Central("desliga 203"))
        Assert.True(Aguarda(Function() Dispositivo("203").estado = EstadoRamal.CONNECTION_CLEARED And Dispositivo("203").callId = ""))
    End Sub
End Class
