' Tests for the update library's data types, each checked by reading back what it wrote or parsed.
' A release list is written to XML and read again by file path, XML text and stream, and its data
' is also checked when read from the server, from a text line and into a list view. Further tests
' cover version parsing and saving, message texts, property-grid converters, the WebAid helpers
' and the progress bar's text. Calls that reach a URL come after StandInServer.Use, controls are
' built only inside Ui.Run, and the culture change is undone in a Finally block.
Imports System.ComponentModel
Imports System.IO
Imports System.Xml
Imports WebUpdate

''' <summary>
''' Controls are made on the UI thread only: the first thread that makes one receives the posts of
''' the download's events under Mono.
''' </summary>
Public Class WebUpdateDataTests

    ''' <summary>
    ''' Puts a suspended release before a full one, so AssertSample can check that list.Release
    ''' gives "Menu 2" and not the first entry.
    ''' </summary>
    Private Shared Function SampleList() As ReleaseList
        Dim rls As New Release With {.Name = "Menu 2", .Version = New ReleaseVersion("2.1.0.3"), .State = ReleaseState.Released, .Comment = "c", .License = "l", .Tag = "t"}
        ' Only the first file is marked executable, which is why AssertSample expects
        ' ExecutableIndex 0.
        rls.Files.Add(New DownloadFile("http://h/a/setup.exe") With {.IsExecutable = True})
        rls.Files.Add(New DownloadFile("http://h/a/notes.txt"))
        Dim list As New ReleaseList From {New Release With {.Name = "Old", .State = ReleaseState.Suspended}, rls}
        Return list
    End Function

    ''' <summary>
    ''' Every round-trip path ends here, so each reader must keep the order of releases and files,
    ''' the state, the three texts and the executable choice.
    ''' </summary>
    Private Shared Sub AssertSample(ByVal list As ReleaseList)
        Assert.Equal(2, list.Count)
        Assert.Equal(ReleaseState.Suspended, list.Item(0).State)
        Dim rls As Release = list.Release
        Assert.Equal("Menu 2", rls.Name)
        Assert.Equal("2.1.0.3", rls.Version.ToString())
        Assert.Equal({"c", "l", "t"}, {rls.Comment, rls.License, rls.Tag})
        Assert.Equal({"http://h/a/setup.exe", "http://h/a/notes.txt"}, rls.Files.Select(Function(f) f.URL))
        Assert.Equal(0, rls.ExecutableIndex)
        Assert.Equal("setup.exe", rls.Executable.FileName)
        ' Extention is spelled as the property stands, and the expected value includes the leading
        ' dot.
        Assert.Equal(".exe", rls.Executable.Extention)
    End Sub

    <Fact>
    Public Sub ReleaseListKeepsItsReleasesAndFilesThroughXml()
        Dim file As String = Path.GetTempFileName()
        ' Written where days come first, read where months do: the date stays the same.
        Dim list As ReleaseList = SampleList()
        list.Release.ReleaseDate = New Date(2026, 12, 18, 9, 30, 0)
        ' Saves the thread's culture so the Finally block can restore it, keeping later tests on
        ' this thread from running under en-US.
        Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Try
            ' Under de-DE a culture-bound date would be written day first, and 18 cannot be read
            ' back as a month under en-US, so the check at 45 only passes if the stored form
            ' ignores culture.
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
            list.WriteXML(file)
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
            Assert.Equal(New Date(2026, 12, 18, 9, 30, 0), ReleaseList.FromFile(file).Release.ReleaseDate)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
        ' After the culture is restored, the file is read three ways: by path, as XML text and
        ' from an open stream.
        AssertSample(ReleaseList.FromFile(file))
        AssertSample(ReleaseList.FromXML(IO.File.ReadAllText(file)))
        Using reader As New StreamReader(file)
            AssertSample(ReleaseList.FromStream(reader))
        End Using
        Dim oneRelease As String = Path.GetTempFileName()
        SampleList().Release.WriteXML(oneRelease)
        ' A single release is read back alone, so a suspended placeholder goes first to satisfy
        ' AssertSample's count and its check on item 0.
        AssertSample(New ReleaseList From {New Release With {.State = ReleaseState.Suspended}, Release.FromFile(oneRelease)})
    End Sub

    <Fact>
    Public Sub ReleasesAreReadFromTheServer()
        ' Must run before any server URL is read in this test.
        StandInServer.Use()
        Dim list As ReleaseList = ReleaseList.FromURL(StandInServer.UpdatesURL)
        Assert.Equal("LCD Menu Designer 1.1", Release.FromURL(StandInServer.UpdatesURL).Name)
        Assert.Equal("1.1.0.0", list.Release.Version.ToString())
        ' DownloadSize is the sum of the file sizes: 655360 + 142 = 655502.
        Assert.Equal(655360 + 142, list.Release.DownloadSize)
        Assert.Equal(655360, list.Release.Files(0).FileSize(False))
        Assert.Equal(142, list.Release.Files(1).FileSize(True))
    End Sub

    <Fact>
    Public Sub TextFormatGivesOneReleasedRelease()
        ' Fields are split on ';' in the order version, URLs, name, comment, and the URLs are
        ' split on '|'. The first URL becomes the executable.
        Dim list As ReleaseList = ReleaseList.FromString("1.2.3.4;http://h/setup.exe|http://h/readme.txt;Menu;New things")
        Assert.Equal("1.2.3.4", list.Release.Version.ToString())
        Assert.Equal({"Menu", "New things"}, {list.Release.Name, list.Release.Comment})
        Assert.Equal(0, list.Release.ExecutableIndex)
        Assert.Equal(2, list.Release.Files.Count)
        ' With only two fields the comment comes back as an empty string, not Nothing.
        Assert.Equal("", ReleaseList.FromString("1.0;http://h/x.exe").Release.Comment)
    End Sub

    <Fact>
    Public Sub ListsFillAListView()
        ' Runs on the UI thread, as the class comment requires for controls.
        Ui.Run(Sub()
                   Dim list As ReleaseList = SampleList()
                   Dim lv As New ListView()
                   list.List(lv)
                   ' One row is added per release, in list order, and subitem 2 holds the state's
                   ' text.
                   Assert.Equal({"Old", "Menu 2"}, lv.Items.Cast(Of ListViewItem).Select(Function(i) i.Text))
                   Assert.Equal("Released", lv.Items(1).SubItems(2).Text)
                   ' ListFiles replaces the rows with one per file, tagged "EXE" for the
                   ' executable and "" for the rest.
                   list.Release.ListFiles(lv)
                   Assert.Equal("EXE", lv.Items(0).Tag)
                   Assert.Equal(" ", lv.Items(0).SubItems(1).Text)
                   Assert.Equal("", lv.Items(1).Tag)
               End Sub)
    End Sub

    <Fact>
    Public Sub ReleaseVersionParsesComparesAndPersists()
        Dim v As New ReleaseVersion("1.2")
        Assert.Equal("1.2.0.0", v.ToString())
        Assert.Equal(New Version(1, 2, 0, 0), v.ToSystemVersion())
        Dim w As New ReleaseVersion("3", "0", "1", "9")
        Assert.Equal(New Version(3, 0, 1, 9), w.ToSystemVersion())
        Assert.True(New Release With {.Version = w}.IsNewer(New Version(3, 0, 1, 8)))
        Assert.False(New Release With {.Version = w}.IsNewer(New Version(3, 0, 1, 9)))
        Dim file As String = Path.GetTempFileName()
        w.Save(file)
        Assert.Equal("3.0.1.9", ReleaseVersion.Load(file).ToString())
        ' Loading from a file that does not exist gives an empty version instead of throwing.
        Assert.True(ReleaseVersion.Load(file & ".missing").IsEmpty())
    End Sub

    <Fact>
    Public Sub UpdateMessagesGoThroughXml()
        Dim texts As New UpdateMessages With {.StartButtonText = "Go", .UpdateDialogCaption = "New version"}
        Dim doc As New XmlDocument()
        doc.AppendChild(texts.ToXMLNode(doc))
        Assert.Equal("Go", UpdateMessages.FromXMLNode(doc.DocumentElement).StartButtonText)
        Dim file As String = Path.GetTempFileName()
        doc.Save(file)
        Dim back As UpdateMessages = UpdateMessages.FromXmlFile(file)
        Assert.Equal({"Go", "New version", "Abbrechen"}, {back.StartButtonText, back.UpdateDialogCaption, back.CancelButtonText})
        Assert.Equal("Go", UpdateMessages.FromXElement({XElement.Load(file)}).StartButtonText)
    End Sub

    <Fact>
    Public Sub ConvertersServeAPropertyGrid()
        Dim converter As TypeConverter = TypeDescriptor.GetConverter(GetType(ReleaseVersion))
        ' The text must survive parsing and formatting unchanged. Property support lets a property
        ' grid expand the version into its parts.
        Assert.Equal("1.0.2.3", converter.ConvertToString(converter.ConvertFromString("1.0.2.3")))
        Assert.True(converter.GetPropertiesSupported())
        Dim installed As TypeConverter = TypeDescriptor.GetProperties(GetType(WebUpdater))("InstalledVersion").Converter
        Assert.Equal({"System", "File", "1.0.0.0"}, installed.GetStandardValues().Cast(Of String))
        Assert.False(installed.GetStandardValuesExclusive())
        Dim ignored As TypeConverter = TypeDescriptor.GetProperties(GetType(WebUpdater))("IgnoredVersion").Converter
        Assert.Equal({"None", "1.0.0.0"}, ignored.GetStandardValues().Cast(Of String))
        Assert.IsType(Of ExpandableObjectConverter)(TypeDescriptor.GetConverter(GetType(UpdateMessages)))
    End Sub

    <Fact>
    Public Sub WebAidNamesSizesAndReachesFiles()
        ' Only the part after the last dot counts as the extension, giving ".gz" for a.tar.gz. A
        ' name with no dot gets a dot put before the whole name.
        Assert.Equal("a.tar.gz", WebAid.FileNameFromURL("http://h/d/a.tar.gz"))
        Assert.Equal(".gz", WebAid.FileExtFromURL("http://h/d/a.tar.gz"))
        Assert.Equal(".readme", WebAid.FileExtFromURL("http://h/readme"))
        ' 1536 / 1024 = 1.5 kB, built with ToString so the current culture's decimal separator is
        ' expected. 3145728 is exactly 3 × 1024², so it shows no decimals.
        Assert.Equal((1.5).ToString() & " kB", WebAid.FileSizeToString(1536, 1))
        Assert.Equal("3 MB", WebAid.FileSizeToString(3145728, 1))
        StandInServer.Use()
        Assert.True(WebAid.IsWebAvailable())
        ' An unreachable URL gives False here and a size of -1 below, not an exception.
        Assert.False(WebAid.IsWebAvailable("http://downloads.menu-tool.example/missing"))
        Assert.Equal(142, WebAid.WebFileSize("http://downloads.menu-tool.example/lcd_menu/ReadMe.txt"))
        Assert.Equal(-1, WebAid.WebFileSize("http://downloads.menu-tool.example/missing"))
        Assert.StartsWith("LCD Menu Designer 1.1", WebAid.ReadInternetFile("http://downloads.menu-tool.example/lcd_menu/ReadMe.txt"))
    End Sub

    <Fact>
    Public Sub ProgressBarText()
        Ui.Run(Sub()
                   ' The percentage is measured within the range: (15 - 10) / (30 - 10) = 25 %.
                   ' The prefix and suffix wrap the number.
                   Dim bar As New XProgressBar With {.Minimum = 10, .Maximum = 30, .Value = 15, .Prefix = "a - ", .Suffix = "!"}
                   Assert.Equal(25.0F, bar.GetPercentage())
                   Assert.Equal("a - 25%!", bar.GetText())
                   bar.ShowValue = True
                   Assert.Equal("a - 15!", bar.GetText())
                   bar.ShowValue = False
                   ' A caption replaces the whole text, dropping the prefix, the suffix and the
                   ' number.
                   bar.Caption = "Loading"
                   Assert.Equal("Loading", bar.GetText())
                   ' A value above Maximum is clamped to 30.
                   bar.Value = 99
                   Assert.Equal(30, bar.Value)
                   ' An empty range shows 0 %, and painting leaves the caller's Graphics usable.
                   bar.Caption = ""
                   bar.ShowPercentage = True
                   ' Minimum and Maximum are now both 10, so the span is zero and the bar shows 0
                   ' % without dividing by it.
                   bar.Maximum = 10
                   bar.Value = 10
                   Assert.Equal("a - 0%!", bar.GetText())
                   Using image As New Bitmap(bar.Width, bar.Height), g As Graphics = Graphics.FromImage(image)
                       ' OnPaint is protected and is called by name through Ui.Invoke. The Clear
                       ' call afterwards would throw if painting had disposed g.
                       Ui.Invoke(bar, "OnPaint", New PaintEventArgs(g, bar.ClientRectangle))
                       g.Clear(Color.White)
                   End Using
               End Sub)
    End Sub

End Class
