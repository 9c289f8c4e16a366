' Describes one downloadable file by its URL, an executable flag and a stored byte size, and
' converts it to and from a File XML element. FileName and Extention are worked out from the URL
' on every read. LocalPath is set from outside and never written to XML. The stored size changes
' only through FileSize with askServer or when read back from XML.
Imports System.Xml
Imports Serialization

''' <summary>
''' One file of a release. Name and extension come from the URL; LocalPath is where a download
''' puts it and is not written to XML.
''' </summary>
<Serializable()>
Public Class DownloadFile

    Private _URL As String = ""
    Private _IsExecutable As Boolean
    ''' <summary>
    ''' Holds -1 after a server query that gave no size; DownloadFileList.DownloadSize adds it
    ''' unchanged.
    ''' </summary>
    Private _FileSize As Long
    Private _LocalPath As String = ""

    Public Sub New()
    End Sub

    Public Sub New(ByVal url As String)
        _URL = url
    End Sub

    Public Property URL As String
        Get
            Return _URL
        End Get
        Set(value As String)
            _URL = value
        End Set
    End Property

    Public ReadOnly Property FileName As String
        Get
            Return WebAid.FileNameFromURL(_URL)
        End Get
    End Property

    Public ReadOnly Property Extention As String
        Get
            Return WebAid.FileExtFromURL(_URL)
        End Get
    End Property

    Public Property IsExecutable As Boolean
        Get
            Return _IsExecutable
        End Get
        Set(value As Boolean)
            _IsExecutable = value
        End Set
    End Property

    Public Property LocalPath As String
        Get
            Return _LocalPath
        End Get
        Set(value As String)
            _LocalPath = value
        End Set
    End Property

    ''' <summary>
    ''' The stored size in bytes. With askServer the server is asked first and its answer, -1 when
    ''' it gives none, is stored.
    ''' </summary>
    Public Function FileSize(ByVal askServer As Boolean) As Long
        If askServer Then
            _FileSize = WebAid.WebFileSize(_URL)
        End If
        Return _FileSize
    End Function

    Public Function ToXMLNode(ByVal doc As XmlDocument) As XmlNode
        Dim newNode As XmlNode = doc.CreateElement("File")
        ' Produces a File element with an Executable attribute and URL and Size children; the size
        ' written is the stored one, so a fresh value needs FileSize(True) first.
        newNode.Attributes.Append(Serializer.XML.Aid.ToAttribute(_IsExecutable, "Executable", doc))
        newNode.AppendChild(Serializer.XML.Aid.ToNode(_URL, "URL", doc))
        newNode.AppendChild(Serializer.XML.Aid.ToNode(_FileSize.ToString, "Size", doc))
        Return newNode
    End Function

    Public Shared Function FromXMLNode(ByVal node As XmlNode) As DownloadFile
        Dim Rtn As New DownloadFile
        Dim executable As XmlAttribute = Serializer.XML.Aid.GetAttribute(node, "Executable")
        If executable IsNot Nothing Then
            ' CBool throws on text it cannot convert; a missing attribute leaves False.
            Rtn.IsExecutable = CBool(executable.Value)
        End If
        For Each newnode As XmlNode In node.ChildNodes
            Select Case newnode.Name
                Case "URL"
                    Rtn.URL = Serializer.XML.Aid.NodeToString(newnode)
                Case "Size"
                    ' Set through the field because FileSize has no setter; CLng throws on
                    ' non-numeric text, and children with other names are skipped.
                    Rtn._FileSize = CLng(Serializer.XML.Aid.NodeToString(newnode))
            End Select
        Next
        Return Rtn
    End Function

End Class
