''' <summary>
''' S1 / J5: the server's start against the exchange stand-in (clsDraravo's own requests and
''' event decoding). A call carried through the link into the device states is in TelephonyTests.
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
End Class
