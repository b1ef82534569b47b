''' <summary>
''' Checks the start state and the checksum: the main form opens with its title, the sorted port
''' names as its port list and the loader group disabled, and both CRC methods agree.
''' </summary>
Public Class StartTests
    <Fact>
    Sub MainWindowOpensWithPortsAndLoaderControlsDisabled()
        Dim form As WindowsApplication1.frmmain = Ui.NewMainForm()
        Ui.Run(Sub()
                   Dim ports() As String = IO.Ports.SerialPort.GetPortNames()
                   Array.Sort(ports)
                   Assert.Equal("SYTAVEL-Line Bootloader Version 2.0.2", form.Text)
                   Assert.Equal(ports, form.cmbport.Items.Cast(Of String).ToArray())
                   Assert.False(form.GroupBox2.Enabled)
               End Sub)
    End Sub

    <Fact>
    Sub ChecksumIsCrc16XmodemHighByteFirst()
        Dim crc As New WindowsApplication1.Eductor.Crc16Ccitt(WindowsApplication1.Eductor.InitialCrcValue.Zeros)
        ' The ASCII digits 1 to 9 give the standard check value 31C3, so these bytes prove high
        ' byte first.
        Assert.Equal(New Byte() {&H31, &HC3}, crc.ComputeChecksumBytes(Text.Encoding.ASCII.GetBytes("123456789")))
        Dim block(127) As Byte
        For i As Integer = 0 To 127
            block(i) = CByte(i * 7 And 255)
        Next
        Assert.Equal(crc.ComputeChecksumBytes(block), crc.SOHComputeChecksumBytes(block))
    End Sub
End Class
