' Writes values with the Serializer's binary and XML paths to temporary files and reads them back.
' It checks that overwriting a file leaves the same bytes as a fresh write, and that missing,
' damaged or wrong-typed files give back the caller's own fallback object. Failed reads open a
' message box, so those reads run on the UI thread through Ui.Run, where Ui.AnswerMessageBox
' closes each box and captures its text. The Aid tests build every node and attribute in one
' XmlDocument and convert each value there and back.
Imports System.IO
Imports System.Xml
Imports Serialization

Public Class SerializationTests

    ''' <summary>
    ''' Path.GetRandomFileName only makes up a name and creates nothing, so reading this path meets
    ''' a missing file; the tests never delete these files.
    ''' </summary>
    Private Shared Function TempFile() As String
        Return Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    End Function

    ''' <summary>
    ''' Each run passes the same compression flag to both writes and to the read.
    ''' </summary>
    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub BinaryRoundTrip(ByVal compression As Boolean)
        Dim file As String = TempFile()
        ' A longer file saved before is replaced whole, as if it had not been there.
        Serializer.Serialize(compression, file, Enumerable.Repeat("A longer menu saved before", 20).ToList())
        Serializer.Serialize(compression, file, New List(Of String) From {"Menu", "Entry 1"})
        Dim fresh As String = TempFile()
        Serializer.Serialize(compression, fresh, New List(Of String) From {"Menu", "Entry 1"})
        ' Comparing with a fresh file of the same list shows that no tail of the 20-entry list
        ' survives the shorter write.
        Assert.Equal(IO.File.ReadAllBytes(fresh), IO.File.ReadAllBytes(file))
        Dim back As List(Of String) = Serializer.DeSerialize(Of List(Of String))(compression, file)
        Assert.Equal({"Menu", "Entry 1"}, back)
    End Sub

    ''' <summary>
    ''' A type that notes when a file makes an instance of it.
    ''' </summary>
    <Serializable>
    Public Class Probe
        ''' <summary>
        ''' Shared, so once any Probe is deserialized it stays True for the rest of the process.
        ''' </summary>
        Public Shared Made As Boolean

        ''' <summary>
        ''' The formatter calls this after it fills a deserialized instance; making a Probe with New
        ''' does not, so writing the foreign file leaves Made False.
        ''' </summary>
        <Runtime.Serialization.OnDeserialized>
        Private Sub Done(ByVal context As Runtime.Serialization.StreamingContext)
            Made = True
        End Sub
    End Class

    <Fact>
    Public Sub MissingOrDamagedFilesGiveDefaultInstance()
        ' The readers are checked with Assert.Same, so they must return this very object, not a
        ' copy or a new empty list.
        Dim fallback As New List(Of Integer) From {7}
        Assert.Same(fallback, Serializer.DeSerialize(TempFile(), fallback))
        Assert.Same(fallback, Serializer.XML.DeSerialize(TempFile(), fallback))
        ' A damaged file, and a binary one that holds another type, are reported and give it too.
        Dim damaged As String = TempFile()
        IO.File.WriteAllText(damaged, "not a list")
        Dim foreign As String = TempFile()
        ' A valid binary file whose content is a Probe rather than a List(Of Integer).
        Serializer.Serialize(foreign, New Probe())
        Ui.Run(Sub()
                   For Each read As Func(Of List(Of Integer)) In {Function() Serializer.DeSerialize(damaged, fallback), Function() Serializer.XML.DeSerialize(damaged, fallback), Function() Serializer.DeSerialize(foreign, fallback)}
                       ' The WhenOpens timer stops after one box, so a new one is registered for
                       ' each read; box gives Nothing until a box was seen, so NotNull proves each
                       ' failure was reported.
                       Dim box As Func(Of String) = Ui.AnswerMessageBox(DialogResult.OK)
                       Assert.Same(fallback, read())
                       Assert.NotNull(box())
                   Next
               End Sub)
        ' The list is not made of that type, so the file was refused before an instance was made.
        Assert.False(Probe.Made)
    End Sub

    <Fact>
    Public Sub XmlRoundTrip()
        Dim file As String = TempFile()
        Serializer.XML.Serialize(file, New List(Of Integer) From {3, 1, 2})
        ' The order 3, 1, 2 comes back unchanged, so the list is not sorted on the way.
        Assert.Equal({3, 1, 2}, Serializer.XML.DeSerialize(Of List(Of Integer))(file))
    End Sub

    <Fact>
    Public Sub AidConvertsBothWays()
        ' Each assertion writes a value with ToNode and reads it back with the matching NodeTo
        ' method.
        Dim doc As New XmlDocument()
        Assert.Equal(New Rectangle(1, 2, 30, 40), Serializer.XML.Aid.NodeToRectangle(Serializer.XML.Aid.ToNode(New Rectangle(1, 2, 30, 40), "R", doc)))
        Assert.Equal(New RectangleF(1.5, 2, 3, 4), Serializer.XML.Aid.NodeToRectangleF(Serializer.XML.Aid.ToNode(New RectangleF(1.5, 2, 3, 4), "R", doc)))
        Assert.Equal(New Point(5, -6), Serializer.XML.Aid.NodeToPoint(Serializer.XML.Aid.ToNode(New Point(5, -6), "P", doc)))
        Assert.Equal(New PointF(0.5, 6), Serializer.XML.Aid.NodeToPointF(Serializer.XML.Aid.ToNode(New PointF(0.5, 6), "P", doc)))
        Assert.Equal(New Size(16, 2), Serializer.XML.Aid.NodeToSize(Serializer.XML.Aid.ToNode(New Size(16, 2), "S", doc)))
        Assert.Equal(New SizeF(1.25, 2), Serializer.XML.Aid.NodeToSizeF(Serializer.XML.Aid.ToNode(New SizeF(1.25, 2), "S", doc)))
        Assert.Equal(Color.FromArgb(10, 20, 30, 40), Serializer.XML.Aid.NodeToColor(Serializer.XML.Aid.ToNode(Color.FromArgb(10, 20, 30, 40), "C", doc)))
        ' Only size and style are compared; the font family is not asserted.
        Dim font As Font = Serializer.XML.Aid.NodeToFont(Serializer.XML.Aid.ToNode(New Font(FontFamily.GenericSansSerif, 9, FontStyle.Bold Or FontStyle.Italic), "F", doc))
        Assert.Equal(9, font.Size)
        Assert.Equal(FontStyle.Bold Or FontStyle.Italic, font.Style)
        Assert.Equal(FontStyle.Italic, Serializer.XML.Aid.NodeToEnum(Serializer.XML.Aid.ToNode(GetType(FontStyle), FontStyle.Italic, "E", doc), GetType(FontStyle)))
        Assert.Equal(42, Serializer.XML.Aid.NodeToInteger(Serializer.XML.Aid.ToNode(42, "I", doc)))
        Assert.Equal(2.5, Serializer.XML.Aid.NodeToDouble(Serializer.XML.Aid.ToNode(2.5, "D", doc)))
        Assert.True(Serializer.XML.Aid.NodeToBoolean(Serializer.XML.Aid.ToNode(True, "B", doc)))
        Assert.Equal("text", Serializer.XML.Aid.NodeToString(Serializer.XML.Aid.ToNode("text", "T", doc)))
        ' A 3 by 2 bitmap with one red pixel at (1, 1); pixels are compared by ARGB because a
        ' named Color does not equal an unnamed one of the same value.
        Dim bmp As New Bitmap(3, 2)
        bmp.SetPixel(1, 1, Color.Red)
        Dim img As Bitmap = Serializer.XML.Aid.Base64ToImage(Serializer.XML.Aid.ImageToBase64(bmp))
        Assert.Equal(New Size(3, 2), img.Size)
        Assert.Equal(Color.Red.ToArgb(), img.GetPixel(1, 1).ToArgb())
        Assert.Equal(New Size(3, 2), Serializer.XML.Aid.NodeToImage(Serializer.XML.Aid.ToNode(bmp, "Img", doc)).Size)
        ' A Nothing image gives a node that reads back as Nothing.
        Assert.Null(Serializer.XML.Aid.NodeToImage(Serializer.XML.Aid.ToNode(CType(Nothing, Image), "Img", doc)))
    End Sub

    <Fact>
    Public Sub AttributesAreFoundByName()
        Dim doc As New XmlDocument()
        Dim node As XmlNode = Serializer.XML.Aid.GetEmptyNode("N", doc)
        ' ToAttribute takes the value first and the name second.
        node.Attributes.Append(Serializer.XML.Aid.ToAttribute("v", "S", doc))
        node.Attributes.Append(Serializer.XML.Aid.ToAttribute(3, "I", doc))
        node.Attributes.Append(Serializer.XML.Aid.ToAttribute(False, "B", doc))
        ' Values are stored as text, so 3 reads as "3" and False as "False".
        Assert.Equal("3", Serializer.XML.Aid.GetAttribute(node, "I").Value)
        Assert.Equal("v", Serializer.XML.Aid.AttributeToString(Serializer.XML.Aid.GetAttribute(node, "S")))
        Assert.Equal("False", Serializer.XML.Aid.GetAttribute(node, "B").Value)
        ' An unknown name gives Nothing rather than an exception.
        Assert.Null(Serializer.XML.Aid.GetAttribute(node, "X"))
    End Sub

End Class
