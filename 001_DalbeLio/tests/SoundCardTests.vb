''' <summary>
''' C9 / C13: the recorder (clsMixer, through MCI) and the settings screen's device list, against
''' the sound card the machine offers.
''' </summary>
Public Class SoundCardTests

    <Fact>
    Public Sub MciRecordingIsSavedAsWaveOfTheFormatSetAndTheTimeRecorded()
        Dim wav As String = NaTela(Function() Path.Combine(System.Windows.Forms.Application.StartupPath, "teste_mci.wav"))
        ' Deleting any leftover file first means the read below can only see what this run saved.
        File.Delete(wav)
        Dim mixer As clsMixer = NaTela(Function() New clsMixer)
        NaTela(Sub() mixer.RecordWave(0))
        ' The recording runs for about one second. The duration check below accepts 0.9 to 2.0
        ' seconds around it.
        Threading.Thread.Sleep(1000)
        NaTela(Sub() mixer.SaveWave("teste_mci.wav", 0))
        NaTela(Sub() mixer.CloseWave(0))

        ' The offsets are those of the canonical WAV header: channel count at 22, sample rate at
        ' 24, bits per sample at 34 and data chunk size at 40.
        Dim dados As Byte() = File.ReadAllBytes(wav)
        Assert.Equal("RIFF", Text.Encoding.ASCII.GetString(dados, 0, 4))
        Assert.Equal(1, BitConverter.ToInt16(dados, 22))        ' mono
        Assert.Equal(11025, BitConverter.ToInt32(dados, 24))    ' samples per second
        Assert.Equal(8, BitConverter.ToInt16(dados, 34))        ' bits per sample
        ' With 8-bit mono each sample is one byte, so the data size divided by 11025 gives
        ' seconds. For example, 11025 bytes is 1.0 s.
        Dim segundos As Double = BitConverter.ToInt32(dados, 40) / 11025
        Assert.InRange(segundos, 0.9, 2.0)
    End Sub

    <Fact>
    Public Sub DeviceListOffersTheInputDevice()
        ' The ComboBox is created, filled and read inside the UI-thread call, and only the item
        ' array comes back.
        Dim nomes As Object() = NaTela(Function()
                                           Dim combo As New System.Windows.Forms.ComboBox
                                           Dim parametros As New clsParametros
                                           parametros.ListDevice(combo)
                                           Return combo.Items.Cast(Of Object).ToArray()
                                       End Function)
        ' Exactly one device is expected, and its name must begin with "Entrada".
        Assert.Single(nomes)
        Assert.StartsWith("Entrada", CStr(nomes(0)))
    End Sub

End Class
