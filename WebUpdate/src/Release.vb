' Describes one software release (name, version, state, date, texts and the list of files to
' fetch) and converts it to and from XML. FromURL and FromFile get a document, FromStream loads
' it, and FromXMLNode rebuilds the object from the first "Release" element. ToXMLNode and WriteXML
' write it back in the same layout. The ExecutableIndex setter keeps one executable flag, and
' CheckExecutable falls back to the first file when none is flagged. Download builds a Download
' over the file list and re-raises its four events as this object's events, so subscribers attach
' to the Release before calling Download.
Imports System.Xml
Imports System.Net
Imports System.IO
Imports System.ComponentModel
Imports System.Windows.Forms
Imports Serialization

<Serializable()>
<Description("Stellt ein Software-Release dar, mit den erforderlichen Packet- und Versionsinformationen")>
<TypeConverter(GetType(ExpandableObjectConverter))>
<DefaultProperty("Name")>
Public Class Release
    Implements ICloneable

#Region "Properties"
    Private _Name As String = ""
    Private _Version As New ReleaseVersion(1, 0, 0, 0)
    Private _State As ReleaseState = ReleaseState.WorkInProgress
    ''' <summary>
    ''' Set when the object is constructed, so a loaded release with no Date element keeps the time
    ''' it was read.
    ''' </summary>
    Private _ReleaseDate As Date = Now()
    Private _Comment As String = ""
    Private _License As String = ""
    Private _Tag As String = ""
    Private _Files As New DownloadFileList

    <DefaultValue("")>
    Public Property Name As String
        Get
            Return _Name
        End Get
        Set(value As String)
            _Name = value
        End Set
    End Property

    <Description("Die Version der Anwendung.")>
    <DefaultValue(GetType(ReleaseVersion), "1.0.0.0")>
    Public Property Version As ReleaseVersion
        Get
            Return _Version
        End Get
        Set(value As ReleaseVersion)
            _Version = value
        End Set
    End Property

    <DefaultValue(2)>
    Public Property State As ReleaseState
        Get
            Return _State
        End Get
        Set(value As ReleaseState)
            _State = value
        End Set
    End Property

    Public Property ReleaseDate As Date
        Get
            Return _ReleaseDate
        End Get
        Set(value As Date)
            _ReleaseDate = value
        End Set
    End Property

    <DefaultValue("")>
    Public Property Comment As String
        Get
            Return _Comment
        End Get
        Set(value As String)
            _Comment = value
        End Set
    End Property

    <DefaultValue("")>
    Public Property License As String
        Get
            Return _License
        End Get
        Set(value As String)
            _License = value
        End Set
    End Property

    <DefaultValue("")>
    Public Property Tag As String
        Get
            Return _Tag
        End Get
        Set(value As String)
            _Tag = value
        End Set
    End Property


    ''' <summary>
    ''' Returns the first flagged file, or Nothing for an empty list or when no file is flagged.
    ''' </summary>
    <Browsable(False)>
    Public ReadOnly Property Executable As DownloadFile
        Get
            For I As Integer = 0 To _Files.Count - 1
                If _Files(I).IsExecutable = True Then Return _Files(I)
            Next
            Return Nothing
        End Get
    End Property

    <Browsable(False)>
    Public Property ExecutableIndex As Integer
        Get
            ' The getter returns the index of the first flagged file, or -1 when there is none.
            For I As Integer = 0 To _Files.Count - 1
                If _Files(I).IsExecutable = True Then Return I
            Next
            Return -1
        End Get
        Set(value As Integer)
            ' Flags only the file at value and clears all others. With three files, value 1 gives
            ' False, True, False, and an out-of-range value such as -1 clears every flag.
            For I As Integer = 0 To _Files.Count - 1
                If (value = I) Then
                    _Files(I).IsExecutable = True
                Else
                    _Files(I).IsExecutable = False
                End If
            Next
        End Set
    End Property


    Public Property Files() As DownloadFileList
        Get
            Return _Files
        End Get
        Set(ByVal value As DownloadFileList)
            _Files = value
        End Set
    End Property

    Public ReadOnly Property DownloadSize As Int64
        Get
            ' Delegates to the list, so the size reflects the current Files contents.
            Return _Files.DownloadSize
        End Get
    End Property

#End Region

#Region "Methods"
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Rebuilds the ListView from scratch. Each row shows the URL, a size subitem that is blank
    ''' unless the size is above 0, and a marker subitem. The executable row also gets Tag "EXE".
    ''' </summary>
    Public Sub ListFiles(ByVal lv As ListView)
        lv.Items.Clear()
        For I = 0 To _Files.Count - 1
            Dim lvi As New ListViewItem(_Files(I).URL)
            If _Files(I).FileSize(False) > 0 Then
                lvi.SubItems.Add(_Files(I).FileSize(False).ToString())
            Else
                lvi.SubItems.Add(" ")
            End If
            If _Files(I).IsExecutable = True Then
                lvi.SubItems.Add("•")
                lvi.Tag = "EXE"
            Else
                lvi.SubItems.Add(" ")
                lvi.Tag = ""
            End If
            lv.Items.Add(lvi)
        Next
    End Sub

    ''' <summary>
    ''' Linear scan that stops at the first URL equal to the argument.
    ''' </summary>
    Public Function FileExists(ByVal url As String) As Boolean
        For Each file As DownloadFile In Files
            If file.URL = url Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Does nothing for an empty list. exe ends as the last flagged index and serves only for the
    ''' test below, so several flagged files stay as they are.
    ''' </summary>
    Public Sub CheckExecutable()
        If (_Files.Count > 0) Then
            Dim exe As Integer = -1
            For I = 0 To _Files.Count - 1
                If _Files(I).IsExecutable Then
                    exe = I
                End If
            Next
            If exe < 0 Then
                _Files(0).IsExecutable = True
            End If
        End If
    End Sub


    Public Function IsNewer(ByVal ver As System.Version) As Boolean
        If _Version.ToSystemVersion > ver Then
            Return True
        Else
            Return False
        End If
    End Function


    ''' <summary>
    ''' Replaces any existing file at filename.
    ''' </summary>
    Public Shadows Sub WriteXML(ByVal filename As String)

        Dim xmldoc As New XmlDocument()
        Dim xmlnode As XmlNode
        Dim xmldecl As XmlDeclaration

        xmldecl = xmldoc.CreateXmlDeclaration("1.0", Nothing, Nothing)

        'ReleaseNode eintragen
        xmlnode = Me.ToXMLNode(xmldoc)
        ' The declaration has to be the document's first child, so it is appended before the root
        ' element.
        xmldoc.AppendChild(xmldecl)
        xmldoc.AppendChild(xmlnode)

        xmldoc.Save(filename)

    End Sub

    Public Shared Shadows Function FromURL(ByVal url As String) As Release
        Dim request As WebRequest
        Dim response As WebResponse
        Dim reader As StreamReader
        request = WebRequest.Create(url)
        ' Goes through the system proxy using the current user's default credentials.
        request.Proxy = WebRequest.GetSystemWebProxy
        request.Proxy.Credentials = CredentialCache.DefaultCredentials
        request.Method = "GET"
        ' Errors here are thrown before the Try, so nothing needs closing yet.
        response = request.GetResponse()
        reader = New StreamReader(response.GetResponseStream())
        ' Closes the response and the reader even when parsing throws.
        Try
            FromURL = FromStream(reader)
        Finally
            response.Close()
            reader.Close()
        End Try
    End Function

    Public Shared Shadows Function FromFile(ByVal filename As String) As Release
        Dim xmldoc As New XmlDocument()
        Dim xmlnode As XmlNode
        ' External resources referenced by the document are not resolved while loading.
        xmldoc.XmlResolver = Nothing
        xmldoc.Load(filename)
        ' Takes the first "Release" element anywhere in the document. If there is none, the list
        ' yields Nothing and FromXMLNode fails when it reads node.Attributes.
        xmlnode = xmldoc.GetElementsByTagName("Release")(0)
        FromFile = FromXMLNode(xmlnode)
    End Function

    Public Shared Shadows Function FromStream(ByVal instream As IO.TextReader) As Release

        Dim xmldoc As New XmlDocument()
        Dim xmlnode As XmlNode
        xmldoc.XmlResolver = Nothing
        xmldoc.Load(instream)
        xmlnode = xmldoc.GetElementsByTagName("Release")(0)
        FromStream = FromXMLNode(xmlnode)

    End Function

    ''' <summary>
    ''' Builds a detached element; the caller appends it wherever it belongs. The order of children
    ''' is Name, Date, Version, Files, Comment, License, Tag.
    ''' </summary>
    Public Shadows Function ToXMLNode(ByVal doc As XmlDocument) As XmlNode


        Dim newNode As XmlNode

        newNode = doc.CreateElement("Release")

        Dim xatt As XmlAttribute

        xatt = doc.CreateAttribute("State")
        ' Stores the enum name, not its number, and FromXMLNode parses it back by name.
        xatt.Value = System.Enum.GetName(GetType(ReleaseState), _State)
        newNode.Attributes.Append(xatt)

        ' The Files element is filled here but appended after Version, which keeps the child order
        ' listed above.
        Dim filenode As XmlNode = doc.CreateElement("Files")
        Dim filex As DownloadFile
        For Each filex In _Files
            Dim childNode As XmlNode = filex.ToXMLNode(doc)
            filenode.AppendChild(childNode)
        Next

        newNode.AppendChild(Serializer.XML.Aid.ToNode(_Name, "Name", doc))
        ' Written and read in the invariant culture's format, so a file reads the same under any
        ' culture.
        newNode.AppendChild(Serializer.XML.Aid.ToNode(_ReleaseDate.ToString(Globalization.CultureInfo.InvariantCulture), "Date", doc))
        newNode.AppendChild(Serializer.XML.Aid.ToNode(_Version.ToString, "Version", doc))
        newNode.AppendChild(filenode)
        newNode.AppendChild(Serializer.XML.Aid.ToNode(_Comment, "Comment", doc))
        newNode.AppendChild(Serializer.XML.Aid.ToNode(_License, "License", doc))
        newNode.AppendChild(Serializer.XML.Aid.ToNode(_Tag, "Tag", doc))

        Return newNode

    End Function

    Public Shared Shadows Function FromXMLNode(ByVal node As XmlNode) As Release

        Dim Rtn As New Release

        For Each xattribute As XmlAttribute In node.Attributes
            Select Case xattribute.Name
                Case "State"
                    ' Enum.Parse throws for a name that ReleaseState does not define.
                    Rtn.State = CType(System.Enum.Parse(GetType(ReleaseState), xattribute.Value), ReleaseState)
            End Select
        Next


        For Each newnode As XmlNode In node.ChildNodes
            Select Case newnode.Name
                Case "Name"
                    Rtn.Name = Serializer.XML.Aid.NodeToString(newnode)
                Case "Date"
                    Rtn.ReleaseDate = Date.Parse(Serializer.XML.Aid.NodeToString(newnode), Globalization.CultureInfo.InvariantCulture)
                Case "Version"
                    ' Throws when the text is not a valid version of two to four parts.
                    Rtn.Version = New ReleaseVersion(Serializer.XML.Aid.NodeToString(newnode))
                Case "Files"
                    ' Every child node is handed to DownloadFile.FromXMLNode without a name check.
                    For Each filenode As XmlNode In newnode.ChildNodes
                        Rtn.Files.Add(DownloadFile.FromXMLNode(filenode))
                    Next
                Case "Comment"
                    Rtn.Comment = Serializer.XML.Aid.NodeToString(newnode)
                Case "License"
                    Rtn.License = Serializer.XML.Aid.NodeToString(newnode)
                Case "Tag"
                    Rtn.Tag = Serializer.XML.Aid.NodeToString(newnode)
            End Select
        Next

        Return Rtn
    End Function

    ''' <summary>
    ''' Shallow copy: the clone shares the same DownloadFileList and ReleaseVersion objects, and the
    ''' copied event fields mean it also shares the original's subscribers.
    ''' </summary>
    Private Function CloneMe() As Object Implements System.ICloneable.Clone
        Return Me.MemberwiseClone()
    End Function

    Public Shadows Function Clone() As Release
        Return DirectCast(CloneMe(), Release)
    End Function

    Public Overrides Function ToString() As String
        ' Multi-line summary: version, name, comment, then a "Files:" line and one line per URL,
        ' with the executable marked " (EXE)".
        ToString = _Version.ToString + vbNewLine + _Name + vbNewLine + _Comment + vbNewLine + "Files:"
        For Each file As DownloadFile In _Files
            ToString += vbNewLine + file.URL + If(file.IsExecutable, " (EXE)", "")
        Next
    End Function

#End Region

#Region "Events"
    <Description("Meldet wenn der Download eines Updates gestartet wird")>
    Public Event DownloadStarted(ByVal sender As Object, ByVal e As DownloadEventArgs)

    <Description("Meldet wenn der Download des Updates abgeschlossen ist")>
    Public Event DownloadFinished(ByVal sender As Object, ByVal e As DownloadEventArgs)

    <Description("Meldet wenn sich der Downloadstatus des Updates ändert")>
    Public Event ProgressChanged(ByVal sender As Object, ByVal e As DownloadProgressEventArgs)

    <Description("Meldet wenn eine Datei vollständig heruntergeladen wurde")>
    Public Event FileCompleted(ByVal sender As Object, ByVal e As DownloadEventArgs)


    ''' <summary>
    ''' Ignores the incoming sender and raises with Me, so handlers see this Release.
    ''' </summary>
    Friend Overridable Sub onDownloadStarted(ByVal sender As Object, ByVal e As DownloadEventArgs)
        RaiseEvent DownloadStarted(Me, e)
    End Sub

    Friend Overridable Sub onDownloadFinished(ByVal sender As Object, ByVal e As DownloadEventArgs)
        RaiseEvent DownloadFinished(Me, e)
    End Sub

    Friend Overridable Sub onProgressChanged(ByVal sender As Object, ByVal e As DownloadProgressEventArgs)
        RaiseEvent ProgressChanged(Me, e)
    End Sub

    ''' <summary>
    ''' Unlike the other three relays, this one passes the incoming sender on, so FileCompleted
    ''' handlers receive whatever sender the raiser supplied.
    ''' </summary>
    Friend Overridable Sub onFileCompleted(ByVal sender As Object, ByVal e As DownloadEventArgs)
        RaiseEvent FileCompleted(sender, e)
    End Sub
#End Region


    Public Sub Download(directory As String)

        ' Each call builds a new downloader over this release's current file list.
        Dim downloader As New Download(Me._Files)
        ' Handlers are attached before Start, so events raised from the start on reach this
        ' Release's subscribers.
        AddHandler downloader.Started, AddressOf onDownloadStarted
        AddHandler downloader.Finished, AddressOf onDownloadFinished
        AddHandler downloader.ProgressChanged, AddressOf onProgressChanged
        AddHandler downloader.FileCompleted, AddressOf onFileCompleted
        ' The target directory must be set before Start is called.
        downloader.DownloadDirectory = directory
        downloader.Start()

    End Sub
End Class
