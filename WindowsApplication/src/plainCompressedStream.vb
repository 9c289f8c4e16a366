Imports System.IO.Compression


''' <summary>
''' Packs a stream into gzip-compressed Base64 text wrapped to a fixed line width, and unpacks such
''' text back into the original bytes.
''' </summary>
Module ModulePlainCompressedStream


 
 Public   Class PlainCompressedStream
  Public Property SourceStream As System.IO.Stream
  Public Property DestinationStream As System.IO.Stream
  Private _BufferStream As IO.MemoryStream
  Private _GZIPStream As IO.Compression.GZipStream
  Public Sub New()
  End Sub
  Public Sub New(ByVal Source As IO.Stream, ByVal Destination As IO.Stream)

   Me.New()
   Me.SourceStream = Source
   Me.DestinationStream = Destination

  End Sub


  Public Sub Encode(Optional ByVal LineWidth As Byte = 80)
   _BufferStream = New System.IO.MemoryStream
   _GZIPStream = New GZipStream(_BufferStream, System.IO.Compression.CompressionMode.Compress, True)

   Dim DBT() As Byte 'DeByteTemp
   Dim DB As Byte = 0 'ByteTemp
   DBT = {0, 0, 0}
   Dim IntTemp As Integer = 0
   Dim Base64Temp As String = ""
   Dim LineTemp As String = ""

   Me.SourceStream.Position = 0
   Dim S_position As Long = 0

   ' Reads Length bytes from position 0, so the source must be seekable and its length known.
   For S_position = S_position To Me.SourceStream.Length - 1
    DB = Me.SourceStream.ReadByte()
    Me._GZIPStream.WriteByte(DB)
   Next

   ' Closing writes the last compressed block; the buffer stays open (leaveOpen) to be read below.
   Me._GZIPStream.Close()
   DB = 0

   Dim DBCounter As Byte = 0
   Dim k As Byte
   Dim OutputWriter As System.IO.StreamWriter
   ' The writer is flushed but never closed, because closing it would also close the destination
   ' stream.
   OutputWriter = New System.IO.StreamWriter(Me.DestinationStream)
   Me._BufferStream.Position = 0

   Do Until IntTemp = -1
    DBCounter = 0 'Set counter to 0
    For k = 0 To 2
     DBT(k) = 0
    Next

    ' Bytes are taken in groups of three so each group becomes exactly 4 Base64 characters. Only
    ' the final group can be shorter and get '=' padding, e.g. 1 byte gives "xx==".
    Do Until IntTemp = -1
     IntTemp = Me._BufferStream.ReadByte() 'Read a single byte
     If Not IntTemp = -1 Then
      DBT(DBCounter) = CByte(IntTemp) 'Store byte read into array
      DBCounter += 1 'Increment counter
     End If
     If DBCounter = 3 Then
      Exit Do ' Exit inner loop when counter reaches our grouping factor
     End If
    Loop

    Base64Temp += Convert.ToBase64String(DBT, 0, DBCounter) ' Convert bytes to BASE64 format
    ' Characters that don't fit are carried into the next line. For example, with width 80 and 78
    ' characters on the line, 2 of the 4 new ones are added and 2 are kept.
    If Len(LineTemp) <= LineWidth - Len(Base64Temp) Then 'If our current line string fits whithin linelenght
     LineTemp += Base64Temp ' add B64 to it
     Base64Temp = "" 'And clear it
    Else
     Dim FitLength As Integer = LineWidth - Len(LineTemp)
     LineTemp += Base64Temp.Substring(0, FitLength) 'if the line doesn't fit within our linelength add whatever characters will
     Base64Temp = Base64Temp.Substring(FitLength) 'fit in the current line and keep the rest in b64
    End If
    If Len(LineTemp) >= LineWidth Then 'If we have enough to fill a line
     OutputWriter.WriteLine(LineTemp)
     LineTemp = "" 'And start a new line
    End If
   Loop

   ' Writes the last, partly filled line, with the characters still carried from the last group.
   LineTemp += Base64Temp
   If Not LineTemp = vbNullString Then
    OutputWriter.WriteLine(LineTemp)
   End If
   OutputWriter.Flush()
   Me._BufferStream.Close()
   Me._BufferStream.Dispose()

  End Sub

  Public Sub Decode()
   Dim InputReader As New System.IO.StreamReader(Me.SourceStream)
   Me._BufferStream = New System.IO.MemoryStream


   Dim DecodedBytes As Byte() 'the bytes of one Base64 group
   Dim IntTemp As Integer ' For counting
   Dim Base64Group As String
   Dim lineOfText As String = ""
   Base64Group = ""
   Me.SourceStream.Position = 0


   Do Until InputReader.EndOfStream
    lineOfText = InputReader.ReadLine
    ' Line breaks are ignored and characters are regrouped by fours, because Encode can split a
    ' group across two lines.
    For i As Integer = 0 To lineOfText.Length - 1
     Base64Group &= lineOfText.Substring(i, 1)
     If Base64Group.Length = 4 Then
      DecodedBytes = Convert.FromBase64String(Base64Group)
      _BufferStream.Write(DecodedBytes, 0, DecodedBytes.Count) 'Write bytes to buffer stream
      Base64Group = "" 'Reset holding string to zero
     End If
    Next

   Loop

   ' A remainder only exists if the total character count is not a multiple of 4. FromBase64String
   ' then throws a FormatException.
   If Not Base64Group = System.String.Empty Then
    DecodedBytes = Convert.FromBase64String(Base64Group)
    _BufferStream.Write(DecodedBytes, 0, DecodedBytes.Count) 'Write bytes to buffer stream
   End If

   Me._BufferStream.Position = 0
   Me._GZIPStream = New GZipStream(Me._BufferStream, CompressionMode.Decompress)

   IntTemp = 0

   Do Until IntTemp = -1
    IntTemp = Me._GZIPStream.ReadByte()
    If Not IntTemp = -1 Then
     Me.DestinationStream.WriteByte(CByte(IntTemp))
    End If
   Loop

  End Sub

 End Class

End Module
