Namespace Eductor
Public Class Crc16Ccitt
    Const poly As UInt16 = 4129
    Dim table(255) As UInt16
    Dim initialValue As UInt16 = 0

    ''' <summary>
    ''' Feeds one byte into the register bit by bit, most significant bit first, shifting each data
    ''' bit into the low end and XORing the polynomial whenever a bit reaches bit 16; bits above bit
    ''' 15 are dropped by the final mask. Without a lookup table, two zero bytes must follow the
    ''' data to flush the result.
    ''' </summary>
    Public Function ComputeChecksum(ByVal CRCin As UInt16, ByVal value As Byte) As UInt16

        Dim crc As Integer = CRCin
        ' Bit 8 acts as a marker: after eight left shifts it reaches bit 16 and ends the loop, so
        ' exactly eight data bits are consumed.
        Dim c As Integer = (value Or 256)
        Do
            crc <<= 1
            c <<= 1
            If (c And 256) <> 0 Then
                crc += 1
            End If
            If (crc And 65536) <> 0 Then
                crc = (crc Xor poly)
            End If
        Loop While (c And 65536) <> 65536
        Return CType((crc And 65535), UInt16)
    End Function 'ComputeChecksum

    ' Computes the CRC checksum for a sequence of bytes. 
    Public Function ComputeChecksumBytes(ByVal bytes() As Byte) As Byte()
        Dim i As Integer
        Dim crc As UInt16 = initialValue
        For i = 0 To bytes.Length - 1
            crc = ComputeChecksum(crc, bytes(i))
        Next i
        crc = ComputeChecksum(crc, 0) 'only if data length is even 
        crc = ComputeChecksum(crc, 0) 'according to CCITT 
        ' Returns the checksum high byte first.
        Return New Byte() {CByte((crc >> 8)), CByte(crc And 255)}
    End Function 'ComputeChecksumBytes 

    Public Function SOHComputeChecksumBytes(ByVal bytes() As Byte) As Byte()
        Dim crc As UInt16 = initialValue
        ' Reads exactly the first 128 bytes; a shorter array throws IndexOutOfRangeException, and
        ' any extra bytes are ignored.
        For i = 0 To 127
            crc = ComputeChecksum(crc, bytes(i))
        Next i
        crc = ComputeChecksum(crc, 0) 'only if data length is even 
        crc = ComputeChecksum(crc, 0) 'according to CCITT 
        Return New Byte() {CByte((crc >> 8)), CByte(crc And 255)}
    End Function 'SOHComputeChecksumBytes 

    Public Sub New(ByVal initialValue As InitialCrcValue)
        ' The enum defines only Zeros, so the register always starts at 0.
        Me.initialValue = CType(initialValue, UInt16)
        Dim temp, a As UInt16
        For i As Integer = 0 To table.Length - 1
            temp = 0
            a = CType(i << 8, UInt16)
            For j As Integer = 0 To 6
                If (((temp Xor a) And 32768) <> 0) Then
                    temp = CUShort(temp << 1 Xor poly)
                Else
                    temp = CUShort(temp << 1)
                End If
                a <<= 1
            Next j
            table(i) = temp
        Next i
    End Sub 'New 
End Class 'Crc16Ccitt 

Public Enum InitialCrcValue
    Zeros = 0
End Enum
End Namespace
