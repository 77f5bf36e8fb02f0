''' <summary>
''' The exchange link: requests built by clsDraravo, read back by the project's own ROSE/ASN.
''' </summary>
Public Class ExchangeLinkTests

    ''' <summary>
    ''' Builds a make-call request with clsDraravo and compares its bytes with a fixed frame. It
    ''' then feeds the same bytes to ROSE and checks that they read back as an invoke with opcode 10
    ''' whose argument holds both numbers.
    ''' </summary>
    <Fact>
    Public Sub MakeCallRequestDecodesToOpcode10WithBothDevices()
        Dim cti As New clsDraravo
        Dim frame As Byte() = cti.MakeCall("201", "99887766")
        Assert.Equal("A1 19 02 01 01 02 01 0A 30 11 80 03 32 30 31 62 0A 80 08 39 39 38 38 37 37 36 36",
                     BitConverter.ToString(frame).Replace("-", " "))

        Dim rose As New ROSE
        rose.BER = frame
        Assert.Equal(ROSE.ENUM_CHOICE.invoke, rose.CHOICE)
        Dim invoke As ROSE.Invoke = CType(rose.VALOR, ROSE.Invoke)
        Assert.Equal(10, invoke.opcode)
        Dim text As String = System.Text.Encoding.ASCII.GetString(invoke.argument)
        Assert.Contains("201", text)
        Assert.Contains("99887766", text)
    End Sub

End Class
