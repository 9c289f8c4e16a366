' Holds the user-visible German texts of the update dialogs as string properties and moves them to
' and from XML. ToXMLNode writes one child element per property, named after it. FromXMLNode,
' FromXElement and FromXmlFile read such elements back by matching each element name to a property
' through reflection, so element names and property names must stay identical. Reading always
' starts from a fresh instance, so any text absent from the XML keeps its initializer value. The
' two StringConverter subclasses supply editable suggestion lists for version strings in a
' TypeConverter-aware editor such as a PropertyGrid.
Imports Serialization.Serializer.XML
Imports System.ComponentModel
Imports System.Reflection
Imports System.Xml

''' <summary>
''' TypeConverter für die Version-Properties
''' </summary>
Public Class VersionConverter
    Inherits StringConverter

    ''' <summary>
    ''' Returning True makes a designer offer the list from GetStandardValues as a drop-down.
    ''' </summary>
    Public Overloads Overrides Function GetStandardValuesSupported(ByVal context As ITypeDescriptorContext) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Fixed suggestions: two keywords and a sample version number; nothing here checks the string
    ''' that is finally stored.
    ''' </summary>
    Public Overloads Overrides Function GetStandardValues(ByVal context As ITypeDescriptorContext) As StandardValuesCollection
        Return New StandardValuesCollection(New String() {"System", "File", "1.0.0.0"})
    End Function

    ''' <summary>
    ''' False keeps the list non-exclusive, so the user may also type any version string other than
    ''' the three suggestions.
    ''' </summary>
    Public Overloads Overrides Function GetStandardValuesExclusive(ByVal context As ITypeDescriptorContext) As Boolean
        Return False
    End Function
End Class

''' <summary>
''' TypeConverter für die IgnoredVersion-Property
''' </summary>
Public Class IgnoredVersionConverter
    Inherits StringConverter

    ''' <summary>
    ''' Same pattern as VersionConverter, applied to an ignored-version value.
    ''' </summary>
    Public Overloads Overrides Function GetStandardValuesSupported(ByVal context As ITypeDescriptorContext) As Boolean
        Return True
    End Function

    Public Overloads Overrides Function GetStandardValues(ByVal context As ITypeDescriptorContext) As StandardValuesCollection
        ' Offers "None" or a sample version as starting points.
        Return New StandardValuesCollection(New String() {"None", "1.0.0.0"})
    End Function

    Public Overloads Overrides Function GetStandardValuesExclusive(ByVal context As ITypeDescriptorContext) As Boolean
        ' Non-exclusive, so any typed value is accepted as well.
        Return False
    End Function
End Class

''' <summary>
''' Klasse zur Bereitstellung von Texten bei der Benutzung durch ein Update
''' </summary>
<Serializable(), _
 Description("Erweitern, um die verwendeten Texte beim Update zu bearbeiten."), _
 TypeConverter(GetType(ExpandableObjectConverter))> _
Public Class UpdateMessages
    ''' <summary>
    ''' The public parameterless constructor lets the readers below create a default instance before
    ''' they overwrite individual texts.
    ''' </summary>
    Public Sub New()
    End Sub

    '' Haupttextelemente
    <DefaultValue("Datei"), Description("Beschriftung des Menüelements 'Datei'.")>
    Public Property FileMenuItemText() As String = "Datei"
    ''' <summary>
    ''' Each text property pairs an initializer with an equal DefaultValue attribute. The
    ''' initializer supplies the actual value, while the attribute only tells designers which value
    ''' counts as unchanged for reset and serialization, so changing one without the other makes
    ''' them disagree.
    ''' </summary>
    <DefaultValue("Extras"), Description("Beschriftung des Menüelements 'Extras'.")>
    Public Property ToolsMenuItemText() As String = "Extras"
    <DefaultValue("Installieren"), Description("Beschriftung der Schaltfläche zum Starten des Installationsvorgangs.")>
    Public Property InstallButtonText() As String = "Installieren"
    <DefaultValue("OK"), Description("Beschriftung der Schaltfläche zum Beenden des Updates nach einem Abbruch.")>
    Public Property InstallButtonTextAfterCancelation() As String = "OK"
    <DefaultValue("Abbrechen"), Description("Beschriftung der Schaltfläche zum Abbrechen des Updatevorgangs.")>
    Public Property CancelButtonText() As String = "Abbrechen"
    <DefaultValue("Optionen..."), Description("Beschriftung der Schaltfläche zum Öffnen des Dialogs mit den Updateoptionen.")>
    Public Property OptionButtonText() As String = "Optionen..."
    <DefaultValue("Start..."), Description("Beschriftung der Schaltfläche zum Starten des Updates.")>
    Public Property StartButtonText() As String = "Start..."
    <DefaultValue("Mehr Informationen..."), Description("Beschriftung des Links zur Homepage.")>
    Public Property HomepageLinkText() As String = "Mehr Informationen..."

    '' Haupttext des Updateformulars
    <DefaultValue("Update"), Description("Der Titel des Updatedialogs.")>
    Public Property UpdateDialogCaption() As String = "Update"
    <DefaultValue("Eine neuere Version der Anwendung steht zur Verfügung. Klicken Sie auf die Schaltfläche 'Start' um das Update herunterzuladen und zu installieren."), Description("Die Nachricht, die angezeigt wird wenn eine neuere Version der Anwendung verfügbar ist.")>
    Public Property NewVersionAvailable() As String = "Eine neuere Version der Anwendung steht zur Verfügung. Klicken Sie auf die Schaltfläche 'Start' um das Update herunterzuladen und zu installieren."
    <DefaultValue("Das Update wird heruntergeladen. Bitte haben Sie ein wenig Geduld..."), Description("Die Nachricht, die angezeigt wird wenn das Update heruntergeladen wird.")>
    Public Property UpdateIsLoading() As String = "Das Update wird heruntergeladen. Bitte haben Sie ein wenig Geduld..."
    <DefaultValue("Um das Update zu installieren muss die Anwendung beendet werden. Klicken Sie auf 'Installieren' um die Anwendung zu beenden und die Installation zu beginnen."), Description("Die Nachricht, die angezeigt wird wenn das Update heruntergeladen ist und die Installation gestartet werden soll.")>
    Public Property ExitAndInstall() As String = "Um das Update zu installieren muss die Anwendung beendet werden. Klicken Sie auf 'Installieren' um die Anwendung zu beenden und die Installation zu beginnen."
    <DefaultValue("Der Download wurde unerwartet abgebrochen, bitte versuchen Sie es später erneut."), Description("Die Nachricht, die angezeigt wird wenn der Download abgebrochen wurde.")>
    Public Property DownloadCanceled As String = "Der Download wurde unerwartet abgebrochen, bitte versuchen Sie es später erneut."
    <DefaultValue("Wollen Sie den Updatevorgang wirklich abbrechen?"), Description("Die Frage, die angezeigt wird wenn der Benutzer versucht den Updatevorgang abzubrechen.")>
    Public Property LikeToCancel() As String = "Wollen Sie den Updatevorgang wirklich abbrechen?"
    <DefaultValue("Der Download des Updates wurde beendet."), Description("Die Nachricht, die angezeigt wird wenn der Download vom Benutzer abgebrochen wurde.")>
    Public Property DownloadCanceledByUser() As String = "Der Download des Updates wurde beendet."
    <DefaultValue("Es ist keine neue Version verfügbar."), Description("Die Nachricht, die angezeigt wird wenn keine neuere Version verfügbar ist.")>
    Public Property NoNewVersionAvailable() As String = "Es ist keine neue Version verfügbar."
    <DefaultValue("Der Update-Server konnte nicht erreicht werden. Bitte versuchen Sie es zu einem späteren Zeitpunkt noch einmal."), Description("Die Nachricht, die angezeigt wird wenn der Update-Server nicht erreichbar ist.")>
    Public Property UpdateServerNotAvailable() As String = "Der Update-Server konnte nicht erreicht werden. Bitte versuchen Sie es zu einem späteren Zeitpunkt noch einmal."
    <DefaultValue("Wollen Sie diese Version wirklich ignorieren?"), Description("Die Nachricht, die angezeigt wird wenn der Benutzer versucht eine Version zu ignorieren.")>
    Public Property IgnoreThisVersion() As String = "Wollen Sie diese Version wirklich ignorieren?"
    <DefaultValue("Dieses Update ignorieren"), Description("Beschriftung der Schaltfläche zum Ignorieren eines Updates.")>
    Public Property IgnoreButtonText() As String = "Dieses Update ignorieren"
    <DefaultValue("Ignoriertes Update zurücksetzen"), Description("Beschriftung der Schaltfläche zum Zurücksetzen eines ignorierten Updates.")>
    Public Property ResetIgnoredButtonText() As String = "Ignoriertes Update zurücksetzen"
    <DefaultValue("Ordner für geladene Updates öffnen..."), Description("Beschriftung der Schaltfläche zum öffnen des Downloadverzeichnisses.")>
    Public Property OpenFolderButtonText() As String = "Ordner für geladene Updates öffnen..."

    '' Zusätzliche Texte
    <DefaultValue("Lizenzvereinbarung"), Description("Beschriftung des Lizenzdialogs.")>
    Public Property LicenseDialogCaption() As String = "Lizenzvereinbarung"
    <DefaultValue("Akzeptieren"), Description("Beschriftung des 'Akzeptieren'-Buttons im Lizenzdialog.")>
    Public Property AcceptButtonText() As String = "Akzeptieren"
    <DefaultValue("Ablehnen"), Description("Beschriftung des 'Ablehnen'-Buttons im Lizenzdialog.")>
    Public Property DeclineButtonText() As String = "Ablehnen"
    <DefaultValue("Wählen sie ein Verzeichnis um das Update zu speichern."), Description("Hinweißtext um den Benutzer nach einem Speicherort zu fragen.")>
    Public Property SelectTargetDir() As String = "Wählen sie ein Verzeichnis um das Update zu speichern."
    ''' <summary>
    ''' Every property is a String. The readers pass the element text straight to SetValue, so a
    ''' property of another type would fail there and silently keep its default.
    ''' </summary>
    <DefaultValue("Das gewählte Verzeichnis enthält Dateien die während des Downloads überschrieben werden. Wollen Sie ein anderes Verzeichnis auswählen?"), Description("Hinweißtext um den Benutzer nach einem neuen Speicherort zu fragen um das Überschreiben von Dateien zu verhindern.")>
    Public Property FilesExist() As String = "Das gewählte Verzeichnis enthält Dateien die während des Downloads überschrieben werden. Wollen Sie ein anderes Verzeichnis auswählen?"

    ''' <summary>
    ''' Konvertiert die UpdateMessages in ein XMLNode.
    ''' </summary>
    ''' <param name="doc">Das ZielDokument für den XMLNode.</param>
    Public Function ToXMLNode(ByVal doc As XmlDocument) As XmlNode
        ' The root element is named UpdateMessages, which is the tag FromXmlFile searches for.
        Dim node As XmlNode = doc.CreateElement("UpdateMessages")
        Dim props As PropertyInfo()
        Dim type As Type = GetType(UpdateMessages)
        ' GetProperties returns the public properties, here all of the text properties, in no
        ' guaranteed order, so the child order in the output may vary.
        props = type.GetProperties
        Dim childs As XmlNode
        For Each prop As PropertyInfo In props
            ' A property set to Nothing makes ToString throw a NullReferenceException, which is
            ' not caught and leaves this method.
            Dim valueAsString As String = type.GetProperty(prop.Name).GetValue(Me, Nothing).ToString
            ' The property name becomes the element name so the readers can map it back; how the
            ' text is stored is left to Aid.ToNode.
            childs = Aid.ToNode(valueAsString, prop.Name, doc)
            node.AppendChild(childs)
        Next
        Return node
    End Function

    ''' <summary>
    ''' Sucht UpdateMessages in einem XMLNode.
    ''' </summary>
    ''' <param name="node">Der Knoten der durchsucht werden soll.</param>
    Public Shared Function FromXMLNode(ByVal node As XmlNode) As UpdateMessages
        ' Starting from defaults means any property missing from the XML keeps its initializer
        ' text.
        Dim output As New UpdateMessages
        Dim type As Type = GetType(UpdateMessages)
        ' ChildNodes also contains text, whitespace and comment nodes; their names, such as
        ' "#text", match no property.
        For Each child As XmlNode In node.ChildNodes
            Try
                Dim valueAsString As String = Aid.NodeToString(child)
                ' GetProperty returns Nothing for an unknown name, so the resulting exception
                ' lands in the Catch and that child is skipped. A repeated element simply
                ' overwrites the earlier value.
                type.GetProperty(child.Name).SetValue(output, valueAsString, Nothing)
            Catch ex As Exception
                'Nix tun, TryAccess ist ok, scheinbar war der Node nicht im XML-Dokument enthalten
            End Try
        Next
        Return output
    End Function

    ''' <summary>
    ''' Sucht UpdateMessages in einem XElement.
    ''' </summary>
    ''' <param name="node">Der Knoten der durchsucht werden soll.</param>
    Public Shared Function FromXElement(ByVal node As IEnumerable(Of XElement)) As UpdateMessages
        Dim output As New UpdateMessages
        Dim type As Type = GetType(UpdateMessages)
        ' Elements on a sequence yields the child elements of every element in it. Passing several
        ' UpdateMessages elements therefore merges their children, with later ones overwriting
        ' earlier ones.
        For Each child As XElement In node.Elements
            Try
                ' Value concatenates all descendant text of the element.
                Dim valueAsString As String = child.Value
                ' LocalName drops any XML namespace before matching the property name; unknown
                ' names are skipped through the Catch.
                type.GetProperty(child.Name.LocalName).SetValue(output, valueAsString, Nothing)
            Catch ex As Exception
                'Nix tun, TryAccess ist ok, scheinbar war der Node nicht im XML-Dokument enthalten
            End Try
        Next
        Return output
    End Function

    ''' <summary>
    ''' Lädt UpdateMessages aus einer Datei.
    ''' </summary>
    ''' <param name="filename">Die Datei aus der geladen werden soll.</param>
    Public Shared Function FromXmlFile(ByVal filename As String) As UpdateMessages
        ' Created before the Try so that a failed load still returns an instance with all default
        ' texts.
        Dim output As New UpdateMessages
        Try
            Dim outputdoc As New XmlDocument
            ' Load throws for a missing file or malformed XML, and that exception goes to the
            ' Catch below.
            outputdoc.Load(filename)
            ' Only the first UpdateMessages element in the document is read. If none exists, the
            ' index yields Nothing, FromXMLNode then throws on it, and the defaults are returned.
            output = FromXMLNode(outputdoc.GetElementsByTagName("UpdateMessages")(0))
        Catch ex As Exception
            ' The error is shown in a modal message box instead of being rethrown, so callers
            ' cannot tell a failed load from a file with no overrides.
            MsgBox(ex.Message)
        End Try
        Return output
    End Function
End Class
