' Unit tests for two frmMain helpers. The CRC-8 routines must agree on the digits 1 to 9 whether
' they get all the bytes at once or one byte at a time. PlainCompressedStream must decode its own
' encoding back to the original bytes, both at the default line width and at width 29.
Imports System.IO
Imports System.Text
Imports WindowsApplication

''' <summary>
''' The main program's helper classes: the EEPROM checksum and the compressed text stream.
''' </summary>
Public Class HelperTests

    <Fact>
    Public Sub Crc8GivesTheCheckValue()
        frmMain.Crc8Private.Init()
        Dim bytes As Byte() = Encoding.ASCII.GetBytes("123456789")
        Assert.Equal(CByte(&HBC), frmMain.Crc8Private.ComputeChecksum(bytes))
        Dim running As Byte = 0
        For Each b As Byte In bytes
            ' Each step feeds back the previous result, starting from 0, and must end at the same
            ' byte as the one-shot call.
            running = frmMain.Crc8Private.ComputeRunningChecksum(b, running)
        Next
        Assert.Equal(CByte(&HBC), running)
        ' With no bytes at all, the checksum is 0.
        Assert.Equal(CByte(0), frmMain.Crc8Private.ComputeChecksum())
    End Sub

    <Fact>
    Public Sub PlainCompressedStreamGivesBackTheSameBytes()
        ' 90 short lines joined by CRLF give enough text to span several encoded lines.
        Dim original As Byte() = Encoding.ASCII.GetBytes(String.Join(vbCrLf, Enumerable.Range(1, 90).Select(Function(i) "Line " & i)))
        Dim encoded As New MemoryStream()
        Dim encoder As New PlainCompressedStream(New MemoryStream(original), encoded)
        encoder.Encode()
        Dim lines As String() = Encoding.ASCII.GetString(encoded.ToArray()).Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries)
        Assert.True(lines.Length > 1)
        ' Every encoded line except the last must be exactly 80 characters, the width Encode uses
        ' when called without an argument.
        Assert.All(lines.Take(lines.Length - 1), Sub(l) Assert.Equal(80, l.Length))
        Dim decoded As New MemoryStream()
        Dim decoder As New PlainCompressedStream(New MemoryStream(encoded.ToArray()), decoded)
        decoder.Decode()
        Assert.Equal(original, decoded.ToArray())
        ' A width that is no multiple of four splits the last group across the line end.
        encoded = New MemoryStream()
        encoder = New PlainCompressedStream(New MemoryStream(original), encoded)
        encoder.Encode(29)
        decoded = New MemoryStream()
        decoder = New PlainCompressedStream(New MemoryStream(encoded.ToArray()), decoded)
        decoder.Decode()
        Assert.Equal(original, decoded.ToArray())
    End Sub

End Class
