' Loads, saves and displays a list of releases. The XML loaders (from a file, a reader or a
' string) each parse a document, take the first ReleaseList element and pass each of its child
' nodes to Release.FromXMLNode. WriteXML and ToXMLNode go the other way through Release.ToXMLNode.
' FromURL downloads XML over HTTP and hands the reader to FromStream. FromTextFile downloads a
' semicolon-delimited line through ReadInternetTextFile and parses it with FromString. Both lookup
' properties scan the list in order and return the first match.
Imports System.Xml.Serialization
Imports System.IO
Imports System.Net

''' <summary>
''' Feld aus Releases
''' </summary>
''' <remarks></remarks>
<Serializable()> _
<System.ComponentModel.TypeConverter(GetType(System.ComponentModel.CollectionConverter))> _
Public Class ReleaseList
    Inherits List(Of Release)

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Releases anhand ihres Tags suchen
    ''' </summary>
    ''' <param name="key"></param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Default Public ReadOnly Property ItemByTag(ByVal key As String) As Release
        Get
            ' The scan stops at the first Tag match, so if several releases share a tag, the later
            ' ones can't be reached through this indexer.
            For Each rls As Release In Me
                If rls.Tag = key Then
                    Return rls
                End If
            Next
            ' An empty list or an unknown tag yields Nothing instead of an exception, so callers
            ' must check for Nothing.
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Gibt das Release zurück, das die Version übermittelt bekommen soll
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Release() As Release
        Get
            ' List order decides the result: when several releases are Released, the earliest one
            ' in the list is returned.
            For Each rls As Release In Me
                If rls.State = ReleaseState.Released Then
                    Return rls
                End If
            Next
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Exportiert die Feld in eine XML-Datei
    ''' </summary>
    ''' <param name="filename"></param>
    ''' <remarks></remarks>
    Public Sub WriteXML(ByVal filename As String)
        Dim xdoc As New Xml.XmlDocument
        Dim xdec As Xml.XmlDeclaration = xdoc.CreateXmlDeclaration("1.0", Nothing, Nothing)
        Dim xls As Xml.XmlNode = Me.ToXMLNode(xdoc)
        ' The declaration must be appended before the root element, because XmlDocument accepts a
        ' declaration only as the first child.
        xdoc.AppendChild(xdec)
        xdoc.AppendChild(xls)
        xdoc.Save(filename)
    End Sub

    ''' <summary>
    ''' Erstellt aus dieser Liste einen XML-Knoten
    ''' </summary>
    ''' <param name="doc"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ToXMLNode(ByVal doc As Xml.XmlDocument) As Xml.XmlNode
        ' Every loader searches for this element name, so it must stay identical on both sides.
        Dim node As Xml.XmlNode = doc.CreateElement("ReleaseList")
        For Each rls As Release In Me
            node.AppendChild(rls.ToXMLNode(doc))
        Next
        Return node
    End Function

    ''' <summary>
    ''' Liest aus einer XML-Datei im Internet und erstellt ein ReleaseList-Objekt
    ''' </summary>
    ''' <param name="url"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function FromURL(ByVal url As String) As ReleaseList
        'Release Fields instance
        Dim filedata As ReleaseList

        'Call the WebService Method ReleaseList over HTTP
        Dim req As WebRequest = WebRequest.Create(url)
        'Configure for XML request
        req.Proxy = WebRequest.GetSystemWebProxy
        ' The current user's credentials go to the system proxy, so an authenticating proxy can be
        ' passed.
        req.Proxy.Credentials = CredentialCache.DefaultCredentials
        req.Method = "GET"

        ' Connection failures and HTTP error statuses raise a WebException here, and it reaches
        ' the caller uncaught.
        Dim resp As WebResponse = req.GetResponse()

        'Serialize the returned data to the object
        Dim access As New StreamReader(resp.GetResponseStream())
        Try
            filedata = ReleaseList.FromStream(access)
        Finally
            ' The Finally block releases the response and the reader even when parsing throws.
            resp.Close()
            access.Close()
        End Try
        Return filedata
    End Function

    ''' <summary>
    ''' Öffnet die Filelist aus der XML-Datei und erstellt eine ReleaseList
    ''' </summary>
    ''' <param name="filename"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function FromFile(ByVal filename As String) As ReleaseList
        Dim lx As New ReleaseList
        Dim lxmlDoc As New Xml.XmlDocument
        ' With no resolver, the parser fetches no external DTDs or entities while loading.
        lxmlDoc.XmlResolver = Nothing
        lxmlDoc.Load(filename)
        ' Only the first ReleaseList element counts. If the document has none, node is Nothing and
        ' the loop below throws.
        Dim node As Xml.XmlNode = lxmlDoc.GetElementsByTagName("ReleaseList")(0)
        ' Each child node is handed over, not only the elements.
        For Each xn As Xml.XmlNode In node.ChildNodes
            lx.Add(Release.FromXMLNode(xn))
        Next
        Return lx
    End Function

    ''' <summary>
    ''' The caller owns the reader; this method does not close it.
    ''' </summary>
    Public Shared Function FromStream(ByVal instream As TextReader) As ReleaseList
        Dim lx As New ReleaseList
        Dim lxmlDoc As New Xml.XmlDocument
        lxmlDoc.XmlResolver = Nothing
        lxmlDoc.Load(instream)
        Dim node As Xml.XmlNode = lxmlDoc.GetElementsByTagName("ReleaseList")(0)
        For Each xn As Xml.XmlNode In node.ChildNodes
            lx.Add(Release.FromXMLNode(xn))
        Next
        Return lx
    End Function

    Public Shared Function FromTextFile(ByVal url As String) As ReleaseList
        Dim content As String = ReadInternetTextFile(url)
        Return FromString(content)
    End Function

    ''' <summary>
    ''' The input is a single line. For example, "1.2;setup.exe|data.zip;Tool;Fixes" gives version
    ''' 1.2, two files with setup.exe marked executable, the name Tool and the comment Fixes. The
    ''' result always holds exactly one release, in the Released state.
    ''' </summary>
    Public Shared Function FromString(ByVal content As String) As ReleaseList
        Dim rlst As New ReleaseList
        Dim rls As New Release
        ' Fields after the fourth are ignored, so a comment that contains a semicolon is cut off
        ' at that semicolon.
        Dim lines() As String = content.Split(";")
        rls.Version = New ReleaseVersion(lines(0))
        rls.State = ReleaseState.Released
        'Download-File-Pfade
        Dim files() As String
        Dim dlf As DownloadFile
        ' Input without a semicolon has no lines(1), and this line throws
        ' IndexOutOfRangeException.
        files = lines(1).Split("|")
        For i As Integer = 0 To files.GetUpperBound(0)
            dlf = New DownloadFile(files(i))
            ' Only the first file listed is flagged as the executable.
            If i = 0 Then
                dlf.IsExecutable = True
            End If
            rls.Files.Add(dlf)
        Next
        'Name
        If lines.Count > 2 Then
            Dim name As String = lines(2)
            ' An empty name field falls back to the application title, just like a missing one.
            If name.Length > 0 Then
                rls.Name = name
            Else
                rls.Name = My.Application.Info.Title
            End If
        Else
            rls.Name = My.Application.Info.Title
        End If
        'Kommentar
        If lines.Count > 3 Then
            rls.Comment = lines(3)
        End If
        rlst.Add(rls)
        Return rlst
    End Function

    Public Shared Function FromXML(ByVal content As String) As ReleaseList
        Dim lx As New ReleaseList
        Dim lxmlDoc As New Xml.XmlDocument
        lxmlDoc.XmlResolver = Nothing
        lxmlDoc.LoadXml(content)
        Dim node As Xml.XmlNode = lxmlDoc.GetElementsByTagName("ReleaseList")(0)
        For Each xn As Xml.XmlNode In node.ChildNodes
            lx.Add(Release.FromXMLNode(xn))
        Next
        Return lx
    End Function


    ''' <summary>
    ''' Rebuilds the ListView from scratch. Each item's Tag holds its list index, which becomes
    ''' stale if the list changes without this method being called again.
    ''' </summary>
    Public Sub List(ByVal lv As ListView)
        lv.Items.Clear()
        Dim item As ListViewItem
        For i As Integer = 0 To Me.Count - 1
            item = New ListViewItem()
            item.Text = Me.Item(i).Name
            item.SubItems.Add(Me.Item(i).Version.ToString())
            ' Enum.GetName returns Nothing for a numeric state with no named member.
            item.SubItems.Add([Enum].GetName(GetType(ReleaseState), Me.Item(i).State))
            item.SubItems.Add(Me.Item(i).ReleaseDate.ToString("dd.MM.yyyy"))
            item.SubItems.Add(Me.Item(i).Comment)
            item.Tag = i
            lv.Items.Add(item)
        Next
    End Sub

    ''' <summary>
    ''' Every group is checked without stopping early. The result is True if any group's Name equals
    ''' name.
    ''' </summary>
    Public Function LVGroupExits(ByVal name As String, ByVal lv As ListView) As Boolean
        Dim lvg As ListViewGroup
        Dim f As Boolean = False
        For Each lvg In lv.Groups
            If lvg.Name = name Then
                f = True
            End If
        Next
        Return f
    End Function

    Public Sub CreateLVGroup(ByVal name As String, ByVal lv As ListView)
        ' The name serves as both key and header. Adding a group without first checking
        ' LVGroupExits can create duplicates.
        lv.Groups.Add(name, name)
    End Sub

    Public Shared Function ReadInternetTextFile(ByVal url As String) As String
        'Call the WebService Method ReleaseList over HTTP
        Dim req As WebRequest = WebRequest.Create(url)
        'Configure for XML request
        req.Proxy = WebRequest.GetSystemWebProxy
        req.Proxy.Credentials = CredentialCache.DefaultCredentials
        req.Method = "GET"

        Dim resp As WebResponse = req.GetResponse()

        Dim access As New StreamReader(resp.GetResponseStream())

        Dim content As String
        Try
            ' The whole body is read into memory. StreamReader decodes it as UTF-8 unless a byte
            ' order mark says otherwise.
            content = access.ReadToEnd()
        Finally
            access.Close()
            resp.Close()
        End Try

        Return content
    End Function

End Class
