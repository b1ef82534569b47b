''' <summary>
''' Sends one file as a YModem batch (CRC mode) through the port of the default instance frmmain.
''' </summary>
Public Class Ymodem
    Const SOH As Byte = &H1
    Const STX As Byte = &H2
    Const EOT As Byte = &H4
    Const ACK As Byte = &H6
    Const NAK As Byte = &H15
    Const CAN As Byte = &H18
    Const CRC_REQUEST As Byte = &H43 ' "C"
    Const TRIES As Integer = 10
    ' The receiver repeats its "C" about every 11 s, so one missed request is met by the next.
    Const REQUEST_TIMEOUT As Integer = 25000
    Const ANSWER_TIMEOUT As Integer = 10000

    Dim crc As New Eductor.Crc16Ccitt(Eductor.InitialCrcValue.Zeros)

    ''' <summary>
    ''' True when the receiver has acknowledged the file and the end of the batch.
    ''' </summary>
    Public Function YmodemUploadFile(ByVal path As String) As Boolean
        Dim data() As Byte = IO.File.ReadAllBytes(path)
        Dim header(127) As Byte
        Dim info() As Byte = Text.Encoding.ASCII.GetBytes(IO.Path.GetFileName(path) & vbNullChar & data.Length.ToString & vbNullChar)
        Array.Copy(info, header, info.Length)

        If Not WaitForRequest() OrElse Not SendBlock(SOH, 0, header) Then Return False
        If Not WaitForRequest() Then Return False

        Dim blocks As Integer = (data.Length + 1023) \ 1024
        For k As Integer = 1 To blocks
            Dim block(1023) As Byte
            Dim count As Integer = Math.Min(1024, data.Length - (k - 1) * 1024)
            Array.Copy(data, (k - 1) * 1024, block, 0, count)
            For j As Integer = count To 1023
                block(j) = &H1A
            Next
            If Not SendBlock(STX, k, block) Then Return False
            frmmain.Progress.Value = frmmain.Progress.Maximum * k \ blocks
        Next

        If Not Send(New Byte() {EOT}) Then Return False

        ' An empty block 0 ends the batch.
        Dim last(127) As Byte
        Return WaitForRequest() AndAlso SendBlock(SOH, 0, last)
    End Function

    ' Waits for the receiver's "C", skipping any other byte.
    Private Function WaitForRequest() As Boolean
        Dim sw As Stopwatch = Stopwatch.StartNew()
        Do While sw.ElapsedMilliseconds < REQUEST_TIMEOUT
            If frmmain.waitForByte(CInt(REQUEST_TIMEOUT - sw.ElapsedMilliseconds)) Then
                Dim b As Integer = frmmain.SerialPort.ReadByte()
                If b = CRC_REQUEST Then Return True
                If b = CAN Then Return False
            End If
        Loop
        Return False
    End Function

    ' The next ACK, NAK or CAN from the receiver; -1 when none comes in time.
    Private Function ReadAnswer() As Integer
        Do While frmmain.waitForByte(ANSWER_TIMEOUT)
            Dim b As Integer = frmmain.SerialPort.ReadByte()
            If b = ACK OrElse b = NAK OrElse b = CAN Then Return b
        Loop
        Return -1
    End Function

    ' Sends a block with its number, the number's complement and the CRC, high byte first.
    Private Function SendBlock(ByVal start As Byte, ByVal number As Integer, ByVal data() As Byte) As Boolean
        Dim n As Byte = CByte(number And 255)
        Dim sum() As Byte = If(data.Length = 128, crc.SOHComputeChecksumBytes(data), crc.ComputeChecksumBytes(data))
        Dim packet(data.Length + 4) As Byte
        packet(0) = start
        packet(1) = n
        packet(2) = CByte(255 - n)
        data.CopyTo(packet, 3)
        sum.CopyTo(packet, data.Length + 3)
        Return Send(packet)
    End Function

    ' Writes the packet, and again on each NAK. True on ACK.
    Private Function Send(ByVal packet() As Byte) As Boolean
        For t As Integer = 1 To TRIES
            frmmain.SerialPort.Write(packet, 0, packet.Length)
            Dim b As Integer = ReadAnswer()
            If b = ACK Then Return True
            If b <> NAK Then Return False
        Next
        Return False
    End Function
End Class
