' Saves objects to files and reads them back, either as binary with optional GZip compression or
' as XML, and supplies helpers that turn drawing values, fonts, images and primitives into XML
' elements and back. Before reading, the binary reader builds a type binder from the requested
' type, so a file can only produce types reachable from T. Every public read and write catches its
' own exceptions and shows the message in a dialog instead of rethrowing. After a failure, reads
' hand back the supplied or newly made default instance, and writes leave the caller nothing to
' detect. Each ToNode overload writes an attribute or text layout that one of the NodeTo functions
' reads back.
Imports System.IO
Imports System.Windows.Forms
Imports System.IO.Compression
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Xml
Imports System.Xml.Serialization

Public Class Serializer

    ''' <summary>
    ''' Writes instance to path with BinaryFormatter, replacing any existing file. With compression
    ''' True, the file stream is wrapped in a GZipStream, so the bytes on disk are gzip data and
    ''' must be read back with the same flag. Failures such as a bad path or a type not marked
    ''' serializable end in a message box, so the caller cannot tell that the write failed.
    ''' </summary>
    Public Shared Sub Serialize(Of T)(ByVal compression As Boolean, ByVal path As String, ByVal instance As T)
        Dim strm As Stream = Nothing
        Try

            ' FileMode.Create truncates an existing file at once, so a write that fails part way
            ' leaves the old contents gone.
            strm = New FileStream(path, FileMode.Create)
            Dim bin As BinaryFormatter = New BinaryFormatter()
            If compression = True Then
                ' From here strm refers to the GZipStream, and closing it also closes the wrapped
                ' FileStream and writes the gzip trailer, so only the outer stream is ever closed.
                strm = New GZipStream(strm, CompressionMode.Compress)
            End If
            bin.Serialize(strm, instance)
            strm.Close()

        Catch ex As Exception

            MessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally
            ' Runs on both paths; after an exception it releases the file handle that the Try
            ' block never reached Close for.
            If strm IsNot Nothing Then strm.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Uncompressed shortcut that pairs with the uncompressed DeSerialize overloads.
    ''' </summary>
    Public Shared Sub Serialize(Of T)(ByVal path As String, ByVal instance As T)
        Serialize(Of T)(False, path, instance)
    End Sub

    ''' <summary>
    ''' Reads a T written by Serialize with the same compression flag. value starts as
    ''' defaultInstance and is replaced only after the cast succeeds. A missing file, an unreadable
    ''' stream, a refused type or a root of another type all return defaultInstance, and all but the
    ''' first do so after a message box.
    ''' </summary>
    Public Shared Function DeSerialize(Of T)(compression As Boolean, ByVal path As String, ByVal defaultInstance As T) As T
        Dim value As T = defaultInstance
        Dim strm As Stream = Nothing
        Try
            ' Checked before any stream is opened, so a missing file returns quietly with no
            ' dialog.
            If Not File.Exists(path) Then Return defaultInstance
            strm = New FileStream(path, FileMode.OpenOrCreate)
            ' A fresh formatter per call, so the binder attached next applies to this read only;
            ' it must be set before Deserialize so that each type name in the stream goes through
            ' BindToType.
            Dim bin As New BinaryFormatter()
            ' The file may only name the types that T is made of.
            bin.Binder = New TypeBinder(GetType(T))
            If compression = True Then
                strm = New GZipStream(strm, CompressionMode.Decompress)
            End If
            ' DirectCast throws InvalidCastException when the root object is not a T, and that is
            ' caught below like any other read error.
            value = DirectCast(bin.Deserialize(strm), T)
            strm.Close()
        Catch ex As Exception
            MessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If strm IsNot Nothing Then strm.Close()
        End Try
        Return value
    End Function

    Public Shared Function DeSerialize(Of T)(ByVal path As String, ByVal defaultInstance As T) As T
        Return DeSerialize(Of T)(False, path, defaultInstance)
    End Function

    ''' <summary>
    ''' For types with a parameterless constructor. A new T is built on every call, even when the
    ''' file exists and the new instance is then discarded.
    ''' </summary>
    Public Shared Function DeSerialize(Of T As New)(ByVal path As String) As T
        Return DeSerialize(Of T)(path, New T)
    End Function

    ''' <summary>
    ''' Same as the overload above with the compression flag passed through. The flag must match the
    ''' one given to Serialize.
    ''' </summary>
    Public Shared Function DeSerialize(Of T As New)(compression As Boolean, ByVal path As String) As T
        Return DeSerialize(Of T)(compression, path, New T)
    End Function

    ''' <summary>
    ''' Binds only the types that a root type is made of: itself, its base types, generic arguments,
    ''' array elements and serialized fields, followed down. A file that names any other type is
    ''' refused before an instance of it is made.
    ''' </summary>
    Private Class TypeBinder
        Inherits System.Runtime.Serialization.SerializationBinder

        ''' <summary>
        ''' Holds every type reachable from the root. It is a List, so each lookup in BindToType
        ''' walks it linearly.
        ''' </summary>
        Private ReadOnly _Allowed As New List(Of Type)

        ''' <summary>
        ''' The whole allowed set is built once here, before any stream is read.
        ''' </summary>
        Public Sub New(ByVal root As Type)
            Allow(root)
        End Sub

        ''' <summary>
        ''' Depth-first walk. The Contains check skips duplicates and also stops the recursion on
        ''' types that refer back to themselves, such as a class with a field of its own type.
        ''' Example: a root with one Point field and one String() field adds the root, Object,
        ''' Point, ValueType, String(), Array and String, plus whatever the fields of those types
        ''' need in turn.
        ''' </summary>
        Private Sub Allow(ByVal t As Type)
            If t Is Nothing OrElse _Allowed.Contains(t) Then Return
            _Allowed.Add(t)
            ' GetFields on a type does not return the private fields of its base classes;
            ' following BaseType gives each base its own pass, and that pass picks them up.
            Allow(t.BaseType)
            If t.IsArray Then Allow(t.GetElementType())
            For Each argument As Type In t.GetGenericArguments()
                Allow(argument)
            Next
            ' Only the declared field type is added. A field typed as Object or as an interface
            ' admits just that type, so a derived or implementing instance stored in it is refused
            ' on reading.
            For Each field As Reflection.FieldInfo In t.GetFields(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic)
                ' BinaryFormatter never writes fields marked NonSerialized, so their types need
                ' not be bound.
                If Not field.IsNotSerialized Then Allow(field.FieldType)
            Next
        End Sub

        ''' <summary>
        ''' The formatter calls this for the type names in the stream. The assembly string is cut
        ''' down to its simple name, so version, culture and public key are ignored. The type name
        ''' must equal FullName exactly, generic arguments included. Any name not found throws, and
        ''' DeSerialize catches and reports it.
        ''' </summary>
        Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
            Dim assembly As String = New Reflection.AssemblyName(assemblyName).Name
            For Each t As Type In _Allowed
                If t.FullName = typeName AndAlso t.Assembly.GetName().Name = assembly Then Return t
            Next
            Throw New System.Runtime.Serialization.SerializationException("The file holds the type " & typeName & ", which is not expected here.")
        End Function
    End Class


    ''' <summary>
    ''' XmlSerializer counterpart of the binary methods; it writes uncompressed text and has no
    ''' binder.
    ''' </summary>
    Public Class XML

        ''' <summary>
        ''' The serializer is built from the runtime type of instance, so a value held in a
        ''' base-typed variable is written under its actual type. Reading it back needs that same
        ''' type as T. A Nothing instance fails at GetType and ends in the message box. An existing
        ''' file is overwritten.
        ''' </summary>
        Public Shared Sub Serialize(ByVal path As String, ByVal instance As Object)
            Try

                Dim xs As System.Xml.Serialization.XmlSerializer
                xs = New System.Xml.Serialization.XmlSerializer(instance.GetType())
                Using stw As New StreamWriter(path)
                    xs.Serialize(stw, instance)
                    stw.Flush()
                    stw.Close()
                End Using

            Catch ex As Exception

                MessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)

            End Try
        End Sub

        ''' <summary>
        ''' Returns defaultinstance when the file is missing, with no dialog, or when parsing fails,
        ''' after one. On success the result is assigned to the function name, and leaving the Using
        ''' block returns that value.
        ''' </summary>
        Public Shared Function DeSerialize(Of T)(ByVal path As String, ByVal defaultinstance As T) As T
            Try
                If Not File.Exists(path) Then Return defaultinstance
                Dim xs As System.Xml.Serialization.XmlSerializer
                ' Built from GetType(T), so the root element in the file must be the one
                ' XmlSerializer writes for T itself.
                xs = New System.Xml.Serialization.XmlSerializer(GetType(T))
                Using stw As New StreamReader(path)
                    DeSerialize = DirectCast(xs.Deserialize(stw), T)
                    stw.Close()
                End Using
            Catch ex As Exception

                MessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return defaultinstance

            End Try
        End Function

        ''' <summary>
        ''' Builds a new T for the default on every call, even when the file exists.
        ''' </summary>
        Public Shared Function DeSerialize(Of T As New)(ByVal path As String) As T
            Return DeSerialize(Of T)(path, New T)
        End Function

        ''' <summary>
        ''' ToNode and ToAttribute create nodes through doc but do not attach them, so the caller
        ''' must append them. Numbers are written with ToString and read with CSng, CInt or CDbl,
        ''' which all use the current culture, so a file round-trips only under the same decimal
        ''' separator.
        ''' </summary>
        Public Class Aid

            ''' <summary>
            ''' Each named attribute that is present sets one field of the result. Missing
            ''' attributes stay 0 and unknown ones are ignored, so an element with only Width="5"
            ''' gives (0, 0, 5, 0).
            ''' </summary>
            Public Shared Function NodeToRectangleF(ByVal node As XmlNode) As RectangleF

                For Each att As XmlAttribute In node.Attributes
                    If att.Name = "X" Then NodeToRectangleF.X = CSng(att.Value)
                    If att.Name = "Y" Then NodeToRectangleF.Y = CSng(att.Value)
                    If att.Name = "Width" Then NodeToRectangleF.Width = CSng(att.Value)
                    If att.Name = "Height" Then NodeToRectangleF.Height = CSng(att.Value)
                Next

            End Function

            ''' <summary>
            ''' Same layout as NodeToRectangleF, but CInt rounds rather than truncates: X="2.7"
            ''' gives 3.
            ''' </summary>
            Public Shared Function NodeToRectangle(ByVal node As XmlNode) As Rectangle

                For Each att As XmlAttribute In node.Attributes
                    If att.Name = "X" Then NodeToRectangle.X = CInt(att.Value)
                    If att.Name = "Y" Then NodeToRectangle.Y = CInt(att.Value)
                    If att.Name = "Width" Then NodeToRectangle.Width = CInt(att.Value)
                    If att.Name = "Height" Then NodeToRectangle.Height = CInt(att.Value)
                Next

            End Function

            ''' <summary>
            ''' Reads only X and Y; any other attribute is ignored, and a missing one leaves 0.
            ''' </summary>
            Public Shared Function NodeToPointF(ByVal node As XmlNode) As PointF

                For Each att As XmlAttribute In node.Attributes
                    If att.Name = "X" Then NodeToPointF.X = CSng(att.Value)
                    If att.Name = "Y" Then NodeToPointF.Y = CSng(att.Value)
                Next

            End Function

            ''' <summary>
            ''' Reads through Single first so fractional text is accepted: X="3.6" becomes 3.6 and
            ''' then CInt rounds it to 4.
            ''' </summary>
            Public Shared Function NodeToPoint(ByVal node As XmlNode) As Point
                Dim px, py As Single

                For Each att As XmlAttribute In node.Attributes
                    If att.Name = "X" Then px = CSng(att.Value)
                    If att.Name = "Y" Then py = CSng(att.Value)
                Next
                NodeToPoint = New Point(CInt(px), CInt(py))
            End Function

            ''' <summary>
            ''' Reads only Width and Height, as ToNode(SizeF) writes them; a missing one stays 0.
            ''' </summary>
            Public Shared Function NodeToSizeF(ByVal node As XmlNode) As SizeF

                For Each att As XmlAttribute In node.Attributes
                    If att.Name = "Width" Then NodeToSizeF.Width = CSng(att.Value)
                    If att.Name = "Height" Then NodeToSizeF.Height = CSng(att.Value)
                Next
            End Function

            ''' <summary>
            ''' Same Single-then-CInt path as NodeToPoint: Height="9.8" gives 10.
            ''' </summary>
            Public Shared Function NodeToSize(ByVal node As XmlNode) As Size
                Dim px, py As Single
                For Each att As XmlAttribute In node.Attributes
                    If att.Name = "Width" Then px = CSng(att.Value)
                    If att.Name = "Height" Then py = CSng(att.Value)
                Next
                NodeToSize = New Size(CInt(px), CInt(py))
            End Function

            ''' <summary>
            ''' All three attributes must be present, because GetAttribute returns Nothing for a
            ''' missing one and reading Value from it throws. Style holds FontStyle text such as
            ''' "Bold, Italic", which Enum.Parse turns back into the combined flags.
            ''' </summary>
            Public Shared Function NodeToFont(ByVal node As XmlNode) As Font
                Dim fontname As String = GetAttribute(node, "Name").Value
                Dim fontsize As Single = CSng(GetAttribute(node, "Size").Value)
                Dim style As FontStyle = DirectCast(System.Enum.Parse(GetType(FontStyle), GetAttribute(node, "Style").Value), FontStyle)
                NodeToFont = New Font(fontname, fontsize, style)
            End Function

            ''' <summary>
            ''' Empty text means no image, which matches ToNode(Image) for Nothing. The MemoryStream
            ''' is left open because GDI+ may read from it for as long as the Image lives.
            ''' </summary>
            Public Shared Function NodeToImage(ByVal node As XmlNode) As Image
                If node.InnerText = "" Then Return Nothing
                Dim bytes() As Byte = Convert.FromBase64String(node.InnerText)
                Dim ms As New System.IO.MemoryStream(bytes)
                Return System.Drawing.Image.FromStream(ms)
            End Function

            ''' <summary>
            ''' Same decoding as NodeToImage, taken from a bare string such as one produced by
            ''' ImageToBase64.
            ''' </summary>
            Public Shared Function Base64ToImage(ByVal value As String) As Image
                If value = "" Then Return Nothing
                Dim bytes() As Byte = Convert.FromBase64String(value)
                Dim ms As New System.IO.MemoryStream(bytes)
                Return System.Drawing.Image.FromStream(ms)
            End Function

            ''' <summary>
            ''' Encodes as PNG whatever the image's own format. Nothing gives an empty string, which
            ''' Base64ToImage maps back to Nothing.
            ''' </summary>
            Public Shared Function ImageToBase64(ByVal img As Image) As String
                Dim value As String = ""
                If img IsNot Nothing Then
                    Dim ms As IO.MemoryStream = New IO.MemoryStream()
                    img.Save(ms, System.Drawing.Imaging.ImageFormat.Png)
                    value = Convert.ToBase64String(ms.GetBuffer())
                End If
                Return value
            End Function

            ''' <summary>
            ''' An element written by ToNode(String) for an empty value has no text node, so this
            ''' returns "".
            ''' </summary>
            Public Shared Function NodeToString(ByVal node As XmlNode) As String
                Return node.InnerText
            End Function

            ''' <summary>
            ''' Parses the member name written by the enum ToNode. Enum.Parse also accepts
            ''' comma-separated names and numeric text, and it throws on an empty element.
            ''' </summary>
            Public Shared Function NodeToEnum(ByVal node As XmlNode, ByVal enumtype As Type) As Object
                Return System.Enum.Parse(enumtype, node.InnerText)
            End Function


            Public Shared Function NodeToDouble(ByVal node As XmlNode) As Double
                Return CDbl(node.InnerText)
            End Function

            Public Shared Function NodeToSingle(ByVal node As XmlNode) As Single
                Return CSng(node.InnerText)
            End Function

            Public Shared Function NodeToInteger(ByVal node As XmlNode) As Integer
                Return CInt(node.InnerText)
            End Function

            ''' <summary>
            ''' Accepts the "True" or "False" text that Boolean.ToString writes in ToNode(Boolean).
            ''' </summary>
            Public Shared Function NodeToBoolean(ByVal node As XmlNode) As Boolean
                Return CBool(node.InnerText)
            End Function

            ''' <summary>
            ''' Components go through Single, so text such as "128.0" is accepted. FromArgb throws
            ''' if any value falls outside 0 to 255. A missing attribute defaults to 0, so an
            ''' element without A gives a fully transparent color.
            ''' </summary>
            Public Shared Function NodeToColor(ByVal node As XmlNode) As Color
                Dim A, B, G, R As Integer
                For Each att As XmlAttribute In node.Attributes
                    If att.Name = "A" Then A = CInt(CSng(att.Value))
                    If att.Name = "R" Then R = CInt(CSng(att.Value))
                    If att.Name = "G" Then G = CInt(CSng(att.Value))
                    If att.Name = "B" Then B = CInt(CSng(att.Value))
                Next
                NodeToColor = Color.FromArgb(A, R, G, B)
            End Function

            Public Shared Function ToNode(ByVal value As Boolean, ByVal name As String, ByVal doc As XmlDocument) As XmlNode

                ToNode = doc.CreateElement(name)

                ToNode.AppendChild(doc.CreateTextNode(value.ToString))

            End Function

            ''' <summary>
            ''' Attributes are appended in X, Y, Width, Height order, but the readers find them by
            ''' name, so the order does not matter to them.
            ''' </summary>
            Public Shared Function ToNode(ByVal p As RectangleF, ByVal name As String, ByVal doc As XmlDocument) As XmlNode
                Dim att As XmlAttribute

                ToNode = doc.CreateElement(name)

                att = doc.CreateAttribute("X")
                att.Value = p.X.ToString
                ToNode.Attributes.Append(att)

                att = doc.CreateAttribute("Y")
                att.Value = p.Y.ToString
                ToNode.Attributes.Append(att)

                att = doc.CreateAttribute("Width")
                att.Value = p.Width.ToString
                ToNode.Attributes.Append(att)

                att = doc.CreateAttribute("Height")
                att.Value = p.Height.ToString
                ToNode.Attributes.Append(att)

            End Function

            Public Shared Function ToNode(ByVal p As Rectangle, ByVal name As String, ByVal doc As XmlDocument) As XmlNode
                Dim att As XmlAttribute

                ToNode = doc.CreateElement(name)

                att = doc.CreateAttribute("X")
                att.Value = p.X.ToString
                ToNode.Attributes.Append(att)

                att = doc.CreateAttribute("Y")
                att.Value = p.Y.ToString
                ToNode.Attributes.Append(att)

                att = doc.CreateAttribute("Width")
                att.Value = p.Width.ToString
                ToNode.Attributes.Append(att)

                att = doc.CreateAttribute("Height")
                att.Value = p.Height.ToString
                ToNode.Attributes.Append(att)
            End Function

            Public Shared Function ToNode(ByVal p As PointF, ByVal name As String, ByVal doc As XmlDocument) As XmlNode
                Dim att As XmlAttribute

                ToNode = doc.CreateElement(name)

                att = doc.CreateAttribute("X")
                att.Value = p.X.ToString
                ToNode.Attributes.Append(att)

                att = doc.CreateAttribute("Y")
                att.Value = p.Y.ToString
                ToNode.Attributes.Append(att)
            End Function

            ''' <summary>
            ''' Size is widened to Double and written through ToAttribute(Double); the three
            ''' attributes are exactly the ones NodeToFont requires. The font's unit is not stored,
            ''' so NodeToFont rebuilds the font with the constructor's default unit.
            ''' </summary>
            Public Shared Function ToNode(ByVal p As Font, ByVal name As String, ByVal doc As XmlDocument) As XmlNode
                Dim att As XmlAttribute

                ToNode = doc.CreateElement(name)

                att = CType(ToAttribute(p.Name, "Name", doc), XmlAttribute)

                Dim attsize As XmlAttribute = CType(ToAttribute(CDbl(p.Size), "Size", doc), XmlAttribute)

                Dim attstyle As XmlAttribute = CType(ToAttribute(p.Style.ToString(), "Style", doc), XmlAttribute)

                ToNode.Attributes.Append(att)
                ToNode.Attributes.Append(attsize)
                ToNode.Attributes.Append(attstyle)

            End Function

            Public Shared Function ToNode(ByVal p As Point, ByVal name As String, ByVal doc As XmlDocument) As XmlNode
                Dim att As XmlAttribute

                ToNode = doc.CreateElement(name)

                att = doc.CreateAttribute("X")
                att.Value = p.X.ToString
                ToNode.Attributes.Append(att)

                att = doc.CreateAttribute("Y")
                att.Value = p.Y.ToString
                ToNode.Attributes.Append(att)
            End Function

            ''' <summary>
            ''' A Nothing image leaves the element empty, which NodeToImage reads back as Nothing.
            ''' </summary>
            Public Shared Function ToNode(ByVal bmp As Image, ByVal name As String, ByVal doc As XmlDocument) As XmlNode

                ToNode = doc.CreateElement(name)

                If bmp IsNot Nothing Then
                    Dim ms As IO.MemoryStream = New IO.MemoryStream()
                    bmp.Save(ms, System.Drawing.Imaging.ImageFormat.Png)
                    ToNode.InnerText = Convert.ToBase64String(ms.GetBuffer())
                End If
            End Function

            Public Shared Function ToNode(ByVal s As SizeF, ByVal name As String, ByVal doc As XmlDocument) As XmlNode
                Dim att As XmlAttribute

                ToNode = doc.CreateElement(name)

                att = doc.CreateAttribute("Width")
                att.Value = s.Width.ToString
                ToNode.Attributes.Append(att)

                att = doc.CreateAttribute("Height")
                att.Value = s.Height.ToString
                ToNode.Attributes.Append(att)
            End Function

            Public Shared Function ToNode(ByVal s As Size, ByVal name As String, ByVal doc As XmlDocument) As XmlNode
                Dim att As XmlAttribute

                ToNode = doc.CreateElement(name)

                att = doc.CreateAttribute("Width")
                att.Value = s.Width.ToString
                ToNode.Attributes.Append(att)

                att = doc.CreateAttribute("Height")
                att.Value = s.Height.ToString
                ToNode.Attributes.Append(att)
            End Function

            ''' <summary>
            ''' An empty value gives an element with no text node. In Visual Basic comparison
            ''' Nothing equals "", so Nothing gives the same element, and both read back as "".
            ''' </summary>
            Public Shared Function ToNode(ByVal value As String, ByVal name As String, ByVal doc As XmlDocument) As XmlNode

                ToNode = doc.CreateElement(name)
                If value <> "" Then ToNode.AppendChild(doc.CreateTextNode(value))

            End Function

            ''' <summary>
            ''' Writes the member name from Enum.GetName, so NodeToEnum needs the same enum type to
            ''' parse it back.
            ''' </summary>
            Public Shared Function ToNode(ByVal enumtype As Type, ByVal value As Object, ByVal name As String, ByVal doc As XmlDocument) As XmlNode

                ToNode = doc.CreateElement(name)
                If value IsNot Nothing Then
                    Dim a As String = System.Enum.GetName(enumtype, value)
                    ToNode.AppendChild(doc.CreateTextNode(a))
                End If
            End Function

            Public Shared Function ToNode(ByVal value As Integer, ByVal name As String, ByVal doc As XmlDocument) As XmlNode

                ToNode = doc.CreateElement(name)

                ToNode.AppendChild(doc.CreateTextNode(value.ToString))
            End Function

            ''' <summary>
            ''' The decimal text is read back through NodeToInteger: 200 is written as "200" and
            ''' read as 200.
            ''' </summary>
            Public Shared Function ToNode(ByVal value As Byte, ByVal name As String, ByVal doc As XmlDocument) As XmlNode

                ToNode = doc.CreateElement(name)

                ToNode.AppendChild(doc.CreateTextNode(value.ToString))
            End Function

            Public Shared Function ToNode(ByVal value As Double, ByVal name As String, ByVal doc As XmlDocument) As XmlNode
                ToNode = doc.CreateElement(name)
                ToNode.AppendChild(doc.CreateTextNode(value.ToString))
            End Function

            ''' <summary>
            ''' Components are written as whole-number text from their Byte values, the form that
            ''' NodeToColor expects.
            ''' </summary>
            Public Shared Function ToNode(ByVal c As Color, ByVal name As String, ByVal doc As XmlDocument) As XmlNode
                Dim att As XmlAttribute

                ToNode = doc.CreateElement(name)

                att = doc.CreateAttribute("A")
                att.Value = c.A.ToString
                ToNode.Attributes.Append(att)

                att = doc.CreateAttribute("R")
                att.Value = c.R.ToString
                ToNode.Attributes.Append(att)

                att = doc.CreateAttribute("G")
                att.Value = c.G.ToString
                ToNode.Attributes.Append(att)

                att = doc.CreateAttribute("B")
                att.Value = c.B.ToString
                ToNode.Attributes.Append(att)
            End Function


            Public Shared Function AttributeToString(ByVal att As XmlAttribute) As String
                Return att.Value
            End Function

            ''' <summary>
            ''' Returns the attribute typed as XmlNode. Callers such as ToNode(Font) cast it back to
            ''' XmlAttribute before appending it to an element's Attributes.
            ''' </summary>
            Public Shared Function ToAttribute(ByVal value As String, ByVal name As String, ByVal doc As XmlDocument) As XmlNode
                Dim att As XmlAttribute = doc.CreateAttribute(name)
                att.Value = value
                Return att
            End Function

            Public Shared Function ToAttribute(ByVal value As Boolean, ByVal name As String, ByVal doc As XmlDocument) As XmlNode
                Dim att As XmlAttribute = doc.CreateAttribute(name)
                att.Value = value.ToString()
                Return att
            End Function

            Public Shared Function ToAttribute(ByVal value As Integer, ByVal name As String, ByVal doc As XmlDocument) As XmlNode
                Dim att As XmlAttribute = doc.CreateAttribute(name)
                att.Value = value.ToString()
                Return att
            End Function

            Public Shared Function ToAttribute(ByVal value As Double, ByVal name As String, ByVal doc As XmlDocument) As XmlNode
                Dim att As XmlAttribute = doc.CreateAttribute(name)
                att.Value = value.ToString()
                Return att
            End Function

            Public Shared Function GetEmptyNode(ByVal name As String, ByVal doc As XmlDocument) As XmlNode
                Return doc.CreateElement(name)
            End Function

            ''' <summary>
            ''' Scans linearly and returns the first attribute whose name matches, or Nothing when
            ''' none does. NodeToFont relies on every name it asks for being present.
            ''' </summary>
            Public Shared Function GetAttribute(ByVal node As XmlNode, ByVal name As String) As XmlAttribute
                Dim MyAttribute As XmlAttribute
                Dim Attname As String
                For Each MyAttribute In node.Attributes
                    Attname = MyAttribute.Name
                    If Attname = name Then
                        Return MyAttribute
                    End If
                Next
                Return Nothing
            End Function
        End Class
    End Class
End Class
