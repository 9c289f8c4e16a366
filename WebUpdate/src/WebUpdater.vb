Imports Serialization
Imports System.ComponentModel
Imports System.Xml
Imports System.IO
Imports System.Windows.Forms

''' <summary>
''' WebUpdater Komponente zum Überprüfen einer Anwendung von einem Webserver auf neuere Versionen.
''' </summary>
''' <remarks></remarks>
<Description("Führt eine Versionsabfrage über das Internet durch, lädt neuere Versionen herunter und bereitet den Installationsvorgang vor."), ToolboxBitmap(GetType(Resources.ResourceManager), "update"), DefaultEvent("SearchCompleted"), ToolboxItem(True)> _
Public Class WebUpdater
    Inherits System.ComponentModel.Component

    Private _SearchTask As SearchAsyncTask

    ''' <summary>
    ''' Meldet wenn die Suche nach einem Update beginnt
    ''' </summary>
    ''' <param name="sender">Enthält einen Verweis auf den WebUpdater</param>
    ''' <param name="e">Enthält zusätzliche Informationen</param>
    ''' <remarks></remarks>
    <Description("Meldet wenn die Suche nach einem Update beginnt")>
    Public Event SearchStarted(sender As Object, e As UpdateEventArgs)

    ''' <summary>
    ''' Meldet wenn die Suche nach einem Update abgeschlossen ist
    ''' </summary>
    ''' <param name="sender">Enthält einen Verweis auf den WebUpdater</param>
    ''' <param name="e">Enthält zusätzliche Informationen</param>
    ''' <remarks></remarks>
    <Description("Meldet wenn die Suche nach einem Update abgeschlossen ist")>
    Public Event SearchCompleted(sender As Object, e As UpdateEventArgs)

    ''' <summary>
    ''' Meldet wenn der Download eines Updates gestartet wird
    ''' </summary>
    ''' <param name="sender">Enthält einen Verweis auf den WebUpdater</param>
    ''' <param name="e">Enthält zusätzliche Informationen</param>
    ''' <remarks></remarks>
    <Description("Meldet wenn der Download eines Updates gestartet wird")>
    Public Event DownloadStarted(sender As Object, e As DownloadEventArgs)

    ''' <summary>
    ''' Meldet wenn der Download des Updates abgeschlossen ist
    ''' </summary>
    ''' <param name="sender">Enthält einen Verweis auf den WebUpdater</param>
    ''' <param name="e">Enthält zusätzliche Informationen</param>
    ''' <remarks></remarks>
    <Description("Meldet wenn der Download des Updates abgeschlossen ist")>
    Public Event DownloadFinished(sender As Object, e As DownloadEventArgs)

    ''' <summary>
    ''' Meldet wenn sich der Downloadstatus des Updates ändert
    ''' </summary>
    ''' <param name="sender">Enthält einen Verweis auf den WebUpdater</param>
    ''' <param name="e">Enthält zusätzliche Informationen</param>
    ''' <remarks></remarks>
    <Description("Meldet wenn sich der Downloadstatus des Updates ändert")>
    Public Event ProgressChanged(sender As Object, e As DownloadProgressEventArgs)

    ''' <summary>
    ''' Meldet wenn eine Datei vollständig heruntergeladen wurde
    ''' </summary>
    ''' <param name="sender">Enthält einen Verweis auf den WebUpdater</param>
    ''' <param name="e">Enthält zusätzliche Informationen</param>
    ''' <remarks></remarks>
    <Description("Meldet wenn eine Datei vollständig heruntergeladen wurde")>
    Public Event FileCompleted(sender As Object, e As DownloadEventArgs)

    ''' <summary>
    ''' Meldet wenn der Installationsbeginn des Updates angefordert wurde, in der Regel müssen Sie dann Ihre Anwendung beenden
    ''' </summary>
    ''' <param name="sender">Enthält einen Verweis auf den WebUpdater</param>
    ''' <param name="e">Enthält zusätzliche Informationen</param>
    ''' <remarks></remarks>
    <Description("Meldet wenn der Installationsbeginn des Updates angefordert wurde, in der Regel müssen Sie dann Ihre Anwendung beenden")>
    Public Event CloseRequest(sender As Object, e As EventArgs)

    Private _UpdateURL As String = ""

    ''' <summary>
    ''' Gibt die URL der Versionsdatei im Internet wieder oder legt diese fest.
    ''' </summary>
    ''' <value>Die URL der Versionsdatei</value>
    ''' <returns>Die URL der Versionsdatei</returns>
    ''' <remarks></remarks>
    <DefaultValue(""), Description("Gibt die URL der Versionsdatei im Internet wieder oder legt diese fest."), Category("Update")> _
    Public Property UpdateURL() As String
        Get
            Return _UpdateURL
        End Get
        Set(ByVal value As String)
            _UpdateURL = value
        End Set
    End Property

    Private _Homepage As String = "http://www.updates-home.example/"

    ''' <summary>
    ''' Gibt die Homepage für die Anwendung wieder oder legt diese fest.
    ''' </summary>
    ''' <value>Die Homepage der Anwendung</value>
    ''' <returns>Die Homepage der Anwendung</returns>
    ''' <remarks></remarks>
    <DefaultValue("http://www.updates-home.example/"), Description("Link zur Homepage für weitere Informationen oder manuellen Download des Updates."), Category("Interaction")> _
    Public Property Homepage() As String
        Get
            Return _Homepage
        End Get
        Set(ByVal value As String)
            _Homepage = value
        End Set
    End Property

    Private _ShowLicenseDialog As Boolean = False

    ''' <summary>
    ''' Gibt an ob die Lizenzvereinbarung vor dem Download angezeigt wird
    ''' </summary>
    ''' <value>True zum Anzeigen, False zum Nichtanzeigen</value>
    ''' <returns>True wenn die Lizenzvereinbarung angezeigt wird, False wenn nicht</returns>
    ''' <remarks></remarks>
    <Category("Interaction"), DefaultValue(False), Description("Gibt an ob der Benutzer die Lizenzvereinbahrungen vor dem Download angezeigt bekommt.")> _
    Public Property ShowLicenseDialog() As Boolean
        Get
            Return _ShowLicenseDialog
        End Get
        Set(ByVal value As Boolean)
            _ShowLicenseDialog = value
        End Set
    End Property

    Private _SaveAsDialog As Boolean = False

    ''' <summary>
    ''' Gibt an ob der Benutzer den Speicherort für das Installationspaket selber wählen kann.
    ''' </summary>
    ''' <value>True erlaubt die Wahl des Speicherortes, False schreibt eine Automatik vor.</value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Category("Interaction"), Description("Gibt an ob der Benutzer den Speicherort für das Installationspaket selber wählen kann."), DefaultValue(False)> _
    Public Property SaveAsDialog() As Boolean
        Get
            Return _SaveAsDialog
        End Get
        Set(ByVal value As Boolean)
            _SaveAsDialog = value
        End Set
    End Property

    Private _AutoClose As Boolean = True

    ''' <summary>
    ''' Gibt an ob die Anwendung beim starten der Installation geschlossen wird.
    ''' </summary>
    ''' <value>True zum Schließen der Anwendung, False zum offen Halten</value>
    ''' <returns>True wenn die Anwendung beim Installationsvorgang geschlossen wird</returns>
    ''' <remarks></remarks>
    <Description("Gibt an ob die Anwendung beim starten des Installationsvorgangs automatisch geschlossen wird."), DefaultValue(True), Category("Interaction")> _
    Public Property AutoClose() As Boolean
        Get
            Return _AutoClose
        End Get
        Set(ByVal value As Boolean)
            _AutoClose = value
        End Set
    End Property

    Private _AutoStart As Boolean = True

    ''' <summary>
    ''' Gibt an ob der Updatevorgang automatisch beim starten der Anwendung gestartet wird.
    ''' </summary>
    ''' <value>True zum Starten durch den WebUpdater, False wenn dies Manuell geschehen muss.</value>
    ''' <returns>True wenn der Updatevorgang automatisch gestartet wird, False wenn nicht</returns>
    ''' <remarks></remarks>
    <Category("Interaction"), DefaultValue(True), Description("Gibt an ob der Updatevorgang automatisch mit dem Start der Anwendung begonnen wird.")> _
    Public Property AutoStart() As Boolean
        Get
            Return _AutoStart
        End Get
        Set(ByVal value As Boolean)
            _AutoStart = value
        End Set
    End Property

    Private _ParentForm As Form

    ''' <summary>
    ''' Das übergeordnete Formular des Updatevorgangs.
    ''' </summary>
    ''' <value>Das Formular vom Typ Windows.Forms.Form</value>
    ''' <returns>Das Formular vom Typ Windows.Forms.Form</returns>
    ''' <remarks></remarks>
    <Description("Die übergeordnete Windows.Form der Anwendung."), DefaultValue(GetType(Form), ""), Category("Interaction")> _
    Public Property ParentForm() As System.Windows.Forms.Form
        Get
            Return Me._ParentForm
        End Get
        Set(ByVal value As System.Windows.Forms.Form)
            Me._ParentForm = value
            If Me._AutoStart = True And Me._ParentForm IsNot Nothing Then
                AddHandler Me._ParentForm.Shown, AddressOf Me.onAutoStart
            End If
        End Set
    End Property

    Private _OptionDialog As Form

    ''' <summary>
    ''' Das Optionsformular für den WebUpdater
    ''' </summary>
    ''' <value>Das Formular vom Typ Windows.Forms.Form</value>
    ''' <returns>Das Formular vom Typ Windows.Forms.Form mit den Optionen</returns>
    ''' <remarks></remarks>
    <Category("Interaction"), DefaultValue(GetType(Form), ""), Description("Der Optionsdialog mit den Einstellungen für das automatische Update.")> _
    Public Property OptionDialog() As System.Windows.Forms.Form
        Get
            Return Me._OptionDialog
        End Get
        Set(ByVal value As System.Windows.Forms.Form)
            Me._OptionDialog = value
        End Set
    End Property

    Private _IgnoredVersion As String = "None"

    ''' <summary>
    ''' Gibt die Versionsnummer wieder die von der Updatesuche ausgeschlossen wird.
    ''' </summary>
    ''' <value>Die Ausgeschlossene Versionsnummer oder "None" falls keine ausgeschlossen werden soll</value>
    ''' <returns>Die Ausgeschlossene Versionsnummer oder "None"</returns>
    ''' <remarks></remarks>
    <DefaultValue("None"), TypeConverter(GetType(IgnoredVersionConverter)), Description("Gibt eine Versionsnummer wieder die von der Updatesuche ausgeschlossen wird, oder legt diese fest"), Category("Update")> _
    Public Property IgnoredVersion() As String
        Get
            Return _IgnoredVersion
        End Get
        Set(ByVal value As String)
            _IgnoredVersion = value
        End Set
    End Property

    Private _LastUpdate As Date

    ''' <summary>
    ''' Der Zeitpunkt der zuletzt ausgeführten Updateprüfung
    ''' </summary>
    ''' <value>Ein DateTime Wert der die zeit angibt an dem der letzte Updatevorgang überprüft wurde</value>
    ''' <returns>Ein DateTime Wert der die zeit angibt an dem der letzte Updatevorgang überprüft wurde</returns>
    ''' <remarks></remarks>
    <DefaultValue(GetType(Date), ""), Category("Update"), Description("Gibt das Datum der Letzten Updatesuche wieder, oder legt dieses fest.")> _
    Public Property LastUpdate() As Date
        Get
            Return _LastUpdate
        End Get
        Set(ByVal value As Date)
            _LastUpdate = value
        End Set
    End Property

    Private _Interval As UpdateInterval = UpdateInterval.Daily

    ''' <summary>
    ''' Das Updateinterval in dem eine Updateprüfung automatisch erfolgt
    ''' </summary>
    ''' <value>Je nach angegebenem Wert überprüft WebUpdater in regelmäßigen Abständen ob ein Update vorhanden ist</value>
    ''' <returns>Das Updateinterval in dem eine Updateprüfung automatisch erfolgt</returns>
    ''' <remarks></remarks>
    <DefaultValue(GetType(UpdateInterval), "Daily"), Category("Update"), Description("Gibt den Interval der Updatesuche wieder, oder legt diesen fest.")> _
    Public Property Interval() As UpdateInterval
        Get
            Return _Interval
        End Get
        Set(ByVal value As UpdateInterval)
            _Interval = value
        End Set
    End Property

    Private _CustomInterval As Int32 = 24
    ''' <summary>
    ''' Gibt das Benutzerdefinierte Updateinterval in Stunden an die zwischen der Updateprüfung verstreichen
    ''' </summary>
    ''' <value>Die Anzahl der Stunden zwischen den Update</value>
    ''' <returns>Die Anzahl der Stunden zwischen den Update</returns>
    ''' <remarks></remarks>
    <DefaultValue(24), Description("Gibt die Zeitspanne in Stunden (h) für ein benutzerdefiniertes Updateinterval wieder, oder legt dieses fest."), Category("Update")> _
    Public Property CustomInterval() As Int32
        Get
            Return _CustomInterval
        End Get
        Set(ByVal value As Int32)
            _CustomInterval = value
        End Set
    End Property

    Private _InstalledVersion As String = "System"

    ''' <summary>
    ''' Gibt die installierte Version der Anwendung wieder
    ''' </summary>
    ''' <value>Die Versionsnummer der Anwendung oder System oder File</value>
    ''' <returns>Die Versionsnummer der Anwendung oder System oder File</returns>
    ''' <remarks></remarks>
    <Description("Gibt die Versionsnummer der Anwendung wieder, oder legt diese fest. (Bei 'System' wird die unter 'My.Application.Info.Version' hinterlegte Version verwendet, bei 'File' wird die in der Datei 'VersionFile' hinterlegte Version verwendet)"), TypeConverter(GetType(VersionConverter)), DefaultValue("System"), Category("Update")> _
    Public Property InstalledVersion() As String
        Get
            Return _InstalledVersion
        End Get
        Set(ByVal value As String)
            _InstalledVersion = value
        End Set
    End Property
    Private _VersionFile As String = ""

    ''' <summary>
    ''' Gibt die Datei an die die eigene Versionsnummer (InstalledVersion=File) enthält
    ''' </summary>
    ''' <value>Pfad zur Versionsdatei relativ zum Installationsverzeichnis der Anwendung</value>
    ''' <returns>Pfad zur Versionsdatei relativ zum Installationsverzeichnis der Anwendung</returns>
    ''' <remarks>Beispiel: 'sub\folder\versionfile.txt' verweist auf die Datei 'C:\Programs\Company\Application\sub\folder\versionfile.txt', falls C:\Programs\Company\Application das Installationsverzeichnis der Anwendung ist</remarks>
    <Description("Gibt eine Datei an die die Versionsnummer der Anwendung enthält. (Als Ausgangspfad wird das Installationsverzeichnis der Anwendung verwendet.)"), Category("Update"), DefaultValue("")> _
    Public Property VersionFile() As String
        Get
            Return _VersionFile
        End Get
        Set(ByVal value As String)
            _VersionFile = value
        End Set
    End Property

    ''' <summary>
    ''' Suchmethode von WebUpdater
    ''' </summary>
    ''' <remarks>Manual fragt den Benutzer automatisch, Auto läuft unbemerkt im Hintergrund ab.</remarks>
    Public Enum UpdateSearchMethod
        ''' <summary>
        ''' Suchmethode bei manuell gestarteter Suche
        ''' </summary>
        ''' <remarks></remarks>
        Manual

        ''' <summary>
        ''' Suchmethode im Hintergrund
        ''' </summary>
        ''' <remarks></remarks>
        Auto
    End Enum

    Private _SearchMethod As UpdateSearchMethod = UpdateSearchMethod.Auto

    ''' <summary>
    ''' Gibt die Suchmethode von WebUpdater an
    ''' </summary>
    ''' <value>Auto im Hintergrund, Manuell mit Benutzerbestätigung</value>
    ''' <returns>Auto im Hintergrund, Manuell mit Benutzerbestätigungg</returns>
    ''' <remarks></remarks>
    <DefaultValue(GetType(UpdateSearchMethod), "Auto"), Category("Update"), Description("Gibt die Art der Updatesuche wieder, oder legt diese fest. (Bei manueller Suche werden Intervalle und Ignorierte Versionen nicht berücksichtigt, bei Auto schon)")> _
    Public Property SearchMethod() As UpdateSearchMethod
        Get
            Return _SearchMethod
        End Get
        Set(ByVal value As UpdateSearchMethod)
            _SearchMethod = value
        End Set
    End Property

    Private _Delay As Int32 = 3000

    ''' <summary>
    ''' Gibt an wie lange bis zur Updateprüfung gewartet wird wenn als Suchmethode Auto eingestellt ist.
    ''' </summary>
    ''' <value>Verzögerung in Millisekunden</value>
    ''' <returns>Verzögerung in Millisekunden</returns>
    ''' <remarks></remarks>
    <Description("Legt die Zeitspanne der Startverzögerung für eine im Hintergrund ausgeführte Updateprüfung in Millisekunden fest"), Category("Update"), DefaultValue(3000)> _
    Public Property Delay() As Int32
        Get
            Return _Delay
        End Get
        Set(ByVal value As Int32)
            _Delay = value
        End Set
    End Property

    Private _ShowUpdateDialog As Boolean = True

    ''' <summary>
    ''' Gibt an ob der UpdateDialog selbstständig geöffnet werden soll wenn ein Update gefunden wurde.
    ''' </summary>
    ''' <value>True zeigt den UpdateDialog automatisch an, bei False muss der Dialog manuell geöffnet werden</value>
    ''' <returns>True zeigt den UpdateDialog automatisch an, bei False muss der Dialog manuell geöffnet werden</returns>
    ''' <remarks></remarks>
    <DefaultValue(True), Description("Gibt an, ob der UpdateDialog angezeigt wird wenn ein Update gefunden wurde."), Category("Interaction")> _
    Public Property ShowUpdateDialog() As Boolean
        Get
            Return _ShowUpdateDialog
        End Get
        Set(ByVal value As Boolean)
            _ShowUpdateDialog = value
        End Set
    End Property

    Private _ShowReleaseComment As Boolean = False

    ''' <summary>
    ''' Gibt an ob die Kommentare zum aktuellen Release auf dem UpdateDialog angezeigt werden sollen.
    ''' </summary>
    ''' <value>True zeigt die Kommentare zum Release an</value>
    ''' <returns>True wenn die Kommentare zum Release angezeigt werden</returns>
    ''' <remarks></remarks>
    <Description("Gibt an, ob auf dem UpdateDialog die Kommentare zu diesem Release angezeigt werden."), Category("Interaction"), DefaultValue(False)> _
    Public Property ShowReleaseComment() As Boolean
        Get
            Return _ShowReleaseComment
        End Get
        Set(ByVal value As Boolean)
            _ShowReleaseComment = value
        End Set
    End Property

    ''' <summary>
    ''' Gibt an oder legt fest mit welcher Bedeutung generische Komponenten (Component) erstellt wurden
    ''' </summary>
    ''' <value>ISite-Informationen, z.B. Designmodus</value>
    ''' <returns>ISite-Informationen, z.B. Designmodus</returns>
    ''' <remarks></remarks>
    <Description("Gets or sets the System.ComponentModel.ISite of the System.ComponentModel.Component.")> _
    Public Overrides Property Site() As System.ComponentModel.ISite
        Set(value As System.ComponentModel.ISite)
            MyBase.Site = value
            If value Is Nothing Then
                Return
            End If

            Try
                Dim host = CType(value.GetService(GetType(System.ComponentModel.Design.IDesignerHost)), System.ComponentModel.Design.IDesignerHost)
                If (host IsNot Nothing) Then
                    Dim baseComponent As System.ComponentModel.IComponent = host.RootComponent
                    If TypeOf baseComponent Is ContainerControl Then
                        Me._ParentForm = baseComponent
                    End If
                End If
            Catch ex As Exception
            End Try
        End Set
        Get
            Return MyBase.Site
        End Get
    End Property

    Private _Messages As New UpdateMessages

    ''' <summary>
    ''' Die Nachrichten die während des Updatevorgangs angezeigt werden
    ''' </summary>
    ''' <value>Ein Objekt mit allen Nachrichten die im Dialog angezeigt werden sollen</value>
    ''' <returns>Ein Objekt mit allen Nachrichten die im Dialog angezeigt werden sollen</returns>
    ''' <remarks></remarks>
    <Category("Interaction"), Description("Die Nachrichten und Texte die während des Updatevorgangs angezeight werden.")> _
    Public Property Messages() As UpdateMessages
        Get
            Return Me._Messages
        End Get
        Set(ByVal value As UpdateMessages)
            Me._Messages = value
        End Set
    End Property

    Private _UpdateList As New ReleaseList

    ''' <summary>
    ''' Liste der verfügbaren Downloads
    ''' </summary>
    ''' <value>Lister der verfügbaren Downloads, sortiert nach der neusten Version</value>
    ''' <returns>Lister der verfügbaren Downloads, sortiert nach der neusten Version</returns>
    ''' <remarks></remarks>
    <DesignOnly(True), Browsable(False)> _
    Public Property UpdateList() As ReleaseList
        Get
            Return Me._UpdateList
        End Get
        Set(ByVal value As ReleaseList)
            Me._UpdateList = value
        End Set
    End Property

    ''' <summary>
    ''' Informationen über das aktuell verfügbare Release
    ''' </summary>
    ''' <value>--nicht einsetzbar--</value>
    ''' <returns>Informationen über das aktuell verfügbare Release</returns>
    ''' <remarks></remarks>
    <DesignOnly(True), Browsable(False)> _
    Public ReadOnly Property Release() As Release
        Get
            For Each R As Release In Me._UpdateList
                If R.State = ReleaseState.Released Then
                    Return R
                End If
            Next R
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Enthält den Serveraustauschcomponenten
    ''' </summary>
    ''' <remarks></remarks>
    Dim WithEvents _Download As Download

    ''' <summary>
    ''' Updateserver zum download von Updates
    ''' </summary>
    ''' <value>Standardkomponente</value>
    ''' <returns>Standardkomponente</returns>
    ''' <remarks></remarks>
    <DesignOnly(True), Browsable(False)> _
    Public Property Download() As Download
        Get
            Return Me._Download
        End Get
        Set(ByVal value As Download)
            Me._Download = value
        End Set
    End Property

    ''' <summary>
    ''' Gibt an ob die WebUpdater Komponente beschäftigt ist
    ''' </summary>
    ''' <value>nicht verwendbar</value>
    ''' <returns>True wenn eine Aktion ausgeführt wird, False wenn nicht</returns>
    ''' <remarks></remarks>
    <Browsable(False)> _
    Public ReadOnly Property IsBusy() As Boolean
        Get
            If Me._Download IsNot Nothing Then
                Return Me._Download.IsBusy
            End If
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Gibt den Verzeichnis für die userspezifischen Anwendungsdaten wieder.
    ''' </summary>
    ''' <value>nicht verwendbar</value>
    ''' <returns>das Verzeichnis für die userspezifischen Anwendungsdaten wieder</returns>
    ''' <remarks></remarks>
    <Browsable(False), Description("Gibt das Verzeichnis für die userspezifischen Anwendungsdaten wieder.")> _
    Public Shared ReadOnly Property AppDataPath() As String
        Get
            Dim Path As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), My.Application.Info.Title)
            If IO.Directory.Exists(Path) = False Then
                IO.Directory.CreateDirectory(Path)
            End If
            Return Path
        End Get
    End Property

    ''' <summary>
    ''' Gibt die Datei zurück in der Informationen zu ignorierten Version gespeichert sind
    ''' </summary>
    ''' <value>nicht verwendbar</value>
    ''' <returns>Datei mit Versionsinformation</returns>
    ''' <remarks></remarks>
    <Browsable(False), Description("Gibt den Dateinamen wieder in der ausgeschlossene Versionen gespeichert werden.")> _
    Public Shared ReadOnly Property IgnoredVersionFile() As String
        Get
            Return IO.Path.Combine(AppDataPath, "webupdate.ignoredversion.xml")
        End Get
    End Property

    ''' <summary>
    ''' Gibt die Datei zurück in der der Zeitpunkt der letzten Updateprüfung gespeichert ist
    ''' </summary>
    ''' <value>nicht verwendbar</value>
    ''' <returns>Datei mit letzter Updateprüfung</returns>
    ''' <remarks></remarks>
    <Browsable(False), Description("Gibt den Dateinamen wieder in der der Zeitpunkt der letzten Updatesuche gespeichert ist.")> _
    Public Shared ReadOnly Property LastUpdateFile() As String
        Get
            Return IO.Path.Combine(AppDataPath, "webupdate.lastupdate.xml")
        End Get
    End Property

    Private _StorageDirectory As StorageLocation = StorageLocation.Temp
    ''' <summary>
    ''' Gibt an wo der Download automatisch gespeichert wird, wenn _SaveAsDialog = False ist
    ''' </summary>
    ''' <value>Temp oder Application</value>
    ''' <returns>Temp oder Application</returns>
    ''' <remarks></remarks>
    <Description("Gibt an wo der Download gespeichert wird, solange kein 'Speichern unter...'-Dialog angezeigt wird"), Category("Update"), DefaultValue(GetType(StorageLocation), "Temp")> _
    Public Property StorageDirectory() As StorageLocation
        Set(value As StorageLocation)
            _StorageDirectory = value
        End Set
        Get
            Return _StorageDirectory
        End Get
    End Property
    ''' <summary>
    ''' Wo der Download nach Abgeschlossenem Download gespeichert wird
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum StorageLocation
        ''' <summary>
        ''' Im temporären Verzeichnis
        ''' </summary>
        ''' <remarks>Je nach Systemeinstellung unter Windows-Vista %USERPROFILE%\AppData\Local\Temp; Unter XP Settings %USERPROFILE%\%USERNAME\Lokale Einstellungen\Temp\</remarks>
        Temp
        ''' <summary>
        ''' Im Anwendungsverzeichnis
        ''' </summary>
        ''' <remarks>Unter Windows-Vista C:\Programs\%COMPANY%\%APPLICATION%\; Unter XP C:\%APPLICATION%\update\</remarks>
        Application
    End Enum

    ''' <summary>
    ''' Allgemeiner Konstruktor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        Me.LoadIgnoredVersion()
        Me.LoadLastUpdateTime()
    End Sub

    ''' <summary>
    ''' Startet die Updateprüfung in einem Hintergrundthread
    ''' </summary>
    ''' <remarks>Verwendet das übergeordnete Formular über _ParentForm zum Innvokigen der Eventhandler</remarks>
    Public Sub SearchAsync()
        SearchAsync(Me._Delay)
    End Sub

    ''' <summary>
    ''' Startet die Updateprüfung in einem Hintergrundthread
    ''' </summary>
    ''' <remarks>Verwendet das übergeordnete Formular über _ParentForm zum Innvokigen der Eventhandler</remarks>
    Public Sub SearchAsync(delay As Int32)
        If _SearchTask IsNot Nothing Then
            Return
        End If
        If Me.UpdateSearchNeccessary = False Then
            Return
        End If
        Me.onSearchStarted(Me, New UpdateEventArgs)
        _SearchTask = AddressOf Me.CheckOnUpdate
        _SearchTask.BeginInvoke(delay, AddressOf Me.SearchAsyncCallback, Nothing)
    End Sub

    ''' <summary>
    ''' Sucht nach Updates und informiert den Benutzer über das Ergebnis
    ''' </summary>
    ''' <param name="method">Suchmethode bestimmt ob automatisch oder manuell nach Updates gesucht wird</param>
    ''' <param name="delay">Wartezeit in Millisekunden vor der Suche</param>
    ''' <param name="url">URL der Versionsdatei</param>
    ''' <remarks></remarks>
    Public Sub Search(method As UpdateSearchMethod, delay As Int32, url As String)
        If Me.UpdateSearchNeccessary(method) = False Then
            Return
        End If
        Me.onSearchStarted(Me, New UpdateEventArgs)
        Dim result As UpdateSearchResult = Me.CheckOnUpdate(method, delay, url)
        If result = UpdateSearchResult.Yes Then
            Dim e As New UpdateEventArgs(UpdateSearchResult.Yes)
            e.Release = Me._UpdateList.Release
            Me.onSearchCompleted(Me, e)
            If Me._ShowUpdateDialog = True Then
                Me.ShowDialog()
            End If
        ElseIf result = UpdateSearchResult.No Then
            Me.onSearchCompleted(Me, New UpdateEventArgs(UpdateSearchResult.No))
            MsgBox(Me._Messages.NoNewVersionAvailable)
        Else
            Me.onSearchCompleted(Me, New UpdateEventArgs(UpdateSearchResult.Error))
            MsgBox(Me._Messages.UpdateServerNotAvailable)
        End If
    End Sub

    ''' <summary>
    ''' Sucht nach Updates mit der angegebenen Suchmethode
    ''' </summary>
    ''' <param name="method">Suchmethode bestimmt ob automatisch oder manuell nach Updates gesucht wird</param>
    ''' <remarks></remarks>
    Public Sub Search(method As UpdateSearchMethod)
        Me.Search(method, Me._Delay, Me._UpdateURL)
    End Sub

    ''' <summary>
    ''' Sucht nach Updates mit den eingestellten Werten
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Search()
        Me.Search(Me._SearchMethod, Me._Delay, Me._UpdateURL)
    End Sub

    ''' <summary>
    ''' Sucht sofort und ohne Berücksichtigung von Intervall und ignorierter Version nach Updates
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SearchManually()
        Me.Search(UpdateSearchMethod.Manual, 0, Me._UpdateURL)
    End Sub

    Private Delegate Function SearchAsyncTask(delay As Int32) As UpdateSearchResult

    Private Sub SearchAsyncCallback(ar As IAsyncResult)
        Dim result As UpdateSearchResult = Me._SearchTask.EndInvoke(ar)
        If result = UpdateSearchResult.Yes Then
            Dim e As New UpdateEventArgs(UpdateSearchResult.Yes)
            e.Release = Me._UpdateList.Release
            Me.onSearchCompleted(Me, e)
            If Me._ShowUpdateDialog = True Then
                If Me._ParentForm IsNot Nothing Then
                    Me._ParentForm.Invoke(New MethodInvoker(AddressOf Me.ShowDialog))
                End If
            End If
        ElseIf result = UpdateSearchResult.No Then
            Me.onSearchCompleted(Me, New UpdateEventArgs(UpdateSearchResult.No))
        Else
            Me.onSearchCompleted(Me, New UpdateEventArgs(UpdateSearchResult.Error))
        End If
        _SearchTask = Nothing
    End Sub
    
    ''' <summary>
    ''' Sucht nach neuen Versionen der Software
    ''' </summary>
    ''' <param name="method">Suchmethode bestimmt do automatisch oder manuell nach Updates gesucht wird</param>
    ''' <param name="delay">Wartezeit in Millisekunden vor der Suche</param>
    ''' <returns>Im Erfolgsfall die neuste Version</returns>
    ''' <remarks></remarks>
    Public Function CheckOnUpdate(method As UpdateSearchMethod, delay As Int32, url As String) As UpdateSearchResult
        If delay > 0 Then
            Threading.Thread.Sleep(delay)
        End If
        If WebAid.IsWebAvailable("http://www.w3.org") Then
            Try
                Me._UpdateList = GetUpdateList(url)
                If Me._UpdateList.Release IsNot Nothing Then
                    Dim installed As System.Version = Me.GetVersion
                    Me.SaveLastUpdateTime(Now)
                    If method = UpdateSearchMethod.Auto Then
                        If Not Me._IgnoredVersion = "None" Then
                            Try
                                Dim Ignore As System.Version = New System.Version(Me._IgnoredVersion)
                                If Equals(Ignore, Me._UpdateList.Release.Version.ToSystemVersion) Then
                                    Return UpdateSearchResult.No
                                End If
                            Catch ex As Exception
                                'System.Version konnte nicht erstellt werden
                            End Try
                        End If
                    End If
                    If Me._UpdateList.Release.Version.ToSystemVersion > installed Then
                        Return UpdateSearchResult.Yes
                    End If
                End If
                Return UpdateSearchResult.No
            Catch ex As Exception
                Return UpdateSearchResult.Error
            End Try
        Else
            Return UpdateSearchResult.Error
        End If
    End Function

    ''' <summary>
    ''' Sucht nach neuen Versionen der Software
    ''' </summary>
    ''' <param name="delay">Wartezeit in Millisekunden vor der Suche</param>
    ''' <returns>Im Erfolgsfall die neuste Version</returns>
    ''' <remarks></remarks>
    Public Function CheckOnUpdate(delay As Int32) As UpdateSearchResult
        Return Me.CheckOnUpdate(Me._SearchMethod, delay, Me._UpdateURL)
    End Function

    ''' <summary>
    ''' Sucht nach neuen Versionen der Software
    ''' </summary>
    ''' <param name="url">Findet andere URL für das Update, überschreibt Eigenschaft</param>
    ''' <returns>Im Erfolgsfall die neuste Version</returns>
    ''' <remarks></remarks>
    Public Function CheckOnUpdate(url As String) As UpdateSearchResult
        Return Me.CheckOnUpdate(Me._SearchMethod, 0, url)
    End Function

    ''' <summary>
    ''' Sucht nach neuen Versionen der Software
    ''' </summary>
    ''' <returns>Im Erfolgsfall die neuste Version</returns>
    ''' <remarks></remarks>
    Public Function CheckOnUpdate() As UpdateSearchResult
        Return Me.CheckOnUpdate(Me._SearchMethod, Me._Delay, Me._UpdateURL)
    End Function
    ''' <summary>
    ''' Zeigt den UpdateDialog und ermöglicht dem Benutzer ein Update zu starten
    ''' </summary>
    ''' <remarks></remarks>
    Public Function ShowDialog() As System.Windows.Forms.DialogResult
        Dim u As New UpdateDialog(Me)
        Try
            If Me._ParentForm IsNot Nothing Then
                If u.ShowDialog(Me._ParentForm) = DialogResult.Yes Then
                    Me.onCloseRequest(Me, New EventArgs)
                    If Me._AutoClose = True Then
                        Me._ParentForm.Close()
                    End If
                    Return DialogResult.Yes
                End If
            Else
                If u.ShowDialog = DialogResult.Yes Then
                    Me.onCloseRequest(Me, New EventArgs)
                    Return DialogResult.Yes
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        Return DialogResult.No
    End Function

    ''' <summary>
    ''' Download der aktuellen Version der Anwendung
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub DownloadUpdate()
        Me._Download = New Download(Me._UpdateList.Release.Files)
        AddHandler Me._Download.Started, AddressOf Me.onDownloadStarted
        AddHandler Me._Download.Finished, AddressOf Me.onDownloadFinished
        AddHandler Me._Download.ProgressChanged, AddressOf Me.onProgressChanged
        AddHandler Me._Download.FileCompleted, AddressOf Me.onFileCompleted
        If Me._SaveAsDialog = True Then
            If Me._UpdateList.Release.Files.Count > 1 Then
                'Mehrere Dateien
                Dim VerzeichnisDialog As FolderBrowserDialog
                Do
                    VerzeichnisDialog = New FolderBrowserDialog
                    VerzeichnisDialog.ShowNewFolderButton = True
                    VerzeichnisDialog.Description = Me._Messages.SelectTargetDir
                    If VerzeichnisDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
                        Me._Download.DownloadDirectory = VerzeichnisDialog.SelectedPath
                        Dim FilesExist As Boolean = False
                        For Each df As DownloadFile In Me._UpdateList.Release.Files
                            If File.Exists(df.LocalPath) Then
                                FilesExist = True
                            End If
                        Next
                        If FilesExist = True Then
                            Dim intResult As MsgBoxResult = MsgBox(Me._Messages.FilesExist, MsgBoxStyle.YesNoCancel)
                            If intResult = MsgBoxResult.Yes Then
                                Continue Do
                            ElseIf intResult = MsgBoxResult.Cancel Then
                                Me.onDownloadFinished(Me, New DownloadEventArgs(False, True))
                                Return
                            Else
                                Exit Do
                            End If
                        Else
                            Exit Do
                        End If
                    Else
                        Me.onDownloadFinished(Me, New DownloadEventArgs(False, True))
                        Return
                    End If
                Loop
                Me._Download.Start()
            Else
                'Eine Datei
                Dim DateiDialog As New SaveFileDialog
                DateiDialog.DefaultExt = Me._UpdateList.Release.Executable.Extention
                DateiDialog.FileName = Me._UpdateList.Release.Executable.FileName
                DateiDialog.Filter = "Application|*" & Me._UpdateList.Release.Executable.Extention
                If DateiDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
                    'Eine Datei ausgewählt
                    Dim fi As New System.IO.FileInfo(DateiDialog.FileName)
                    Me._Download.DownloadDirectory = fi.DirectoryName
                    Me._Download.Files(0).LocalPath = DateiDialog.FileName
                    Me._Download.Start()
                Else
                    Me.onDownloadFinished(Me, New DownloadEventArgs(False, True))
                End If
            End If
        ElseIf Me._StorageDirectory = StorageLocation.Temp Then
            ''temporäres Verzeichnis
            Me._Download.DownloadDirectory = GetTempPath()
            Me._Download.Start()
        ElseIf Me._StorageDirectory = StorageLocation.Application Then
            ''Anwendungsverzeichnis
            Dim Pfad As String = System.IO.Path.Combine(My.Application.Info.DirectoryPath, "Update")
            If Directory.Exists(Pfad) = False Then
                Directory.CreateDirectory(Pfad)
            End If
            Me._Download.DownloadDirectory = Pfad
            Me._Download.Start()
        End If
    End Sub

    Private Sub onAutoStart(sender As Object, e As EventArgs)
        'Legt Hintergrundthread an und startet die Updateprüfung
        Me.SearchAsync()
    End Sub

    Friend Overridable Sub onDownloadStarted(sender As Object, e As DownloadEventArgs)
        RaiseEvent DownloadStarted(Me, e)
    End Sub

    Friend Overridable Sub onDownloadFinished(sender As Object, e As DownloadEventArgs)
        RaiseEvent DownloadFinished(Me, e)
    End Sub

    Friend Overridable Sub onProgressChanged(sender As Object, e As DownloadProgressEventArgs)
        RaiseEvent ProgressChanged(Me, e)
    End Sub

    Friend Overridable Sub onFileCompleted(sender As Object, e As DownloadEventArgs)
        RaiseEvent FileCompleted(sender, e)
    End Sub

    Friend Overridable Sub onSearchStarted(sender As Object, e As UpdateEventArgs)
        RaiseEvent SearchStarted(sender, e)
    End Sub

    Friend Overridable Sub onSearchCompleted(sender As Object, e As UpdateEventArgs)
        ' The search in the background ends on a pool thread; the handlers run on the form's.
        If Me._ParentForm IsNot Nothing AndAlso Me._ParentForm.InvokeRequired Then
            Me._ParentForm.Invoke(New Action(Of Object, UpdateEventArgs)(AddressOf Me.onSearchCompleted), sender, e)
            Return
        End If
        RaiseEvent SearchCompleted(sender, e)
    End Sub

    Friend Overridable Sub onCloseRequest(sender As Object, e As EventArgs)
        RaiseEvent CloseRequest(sender, e)
    End Sub

    ''' <summary>
    ''' Bricht den Download ab
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub CancelDownload()
        Me._Download.Cancel()
    End Sub

    ''' <summary>
    ''' Holt das temporäre Verzeichnis der Systemumgebung
    ''' </summary>
    ''' <returns>ein Systempfad als Zeichenkette</returns>
    ''' <remarks></remarks>
    Public Shared Function GetTempPath() As String
        Dim Pfad As String = IO.Path.GetTempPath & My.Application.Info.Title & "\Update\" & Path.GetRandomFileName
        If Directory.Exists(Pfad) = False Then
            Directory.CreateDirectory(Pfad)
        End If
        Return Pfad
    End Function

    ''' <summary>
    ''' Gibt die installierte Version wieder
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetVersion() As System.Version
        If Me._InstalledVersion.ToLower = "system" Then
            Return My.Application.Info.Version
        ElseIf Me._InstalledVersion.ToLower = "file" Then
            Return ReleaseVersion.Load(Path.Combine(My.Application.Info.DirectoryPath, Me._VersionFile)).ToSystemVersion
        Else
            Return New System.Version(Me._InstalledVersion)
        End If
    End Function

    ''' <summary>
    ''' Stellt die Ignorierte Version zurück
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ResetIgnoredVersion()
        Me._IgnoredVersion = "None"
        Try
            File.Delete(IgnoredVersionFile)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Setzt eine Version auf ignoriert
    ''' </summary>
    ''' <param name="version">Die zu ignorierende Versionsnummer</param>
    ''' <remarks>Zeichenkette einer Versionsnummer z.B. 1.0.0.0</remarks>
    Public Sub IgnoreVersion(version As String)
        Me._IgnoredVersion = version
        Dim ver As New ReleaseVersion(Me._IgnoredVersion)
        ver.Save(IgnoredVersionFile)
    End Sub

    ''' <summary>
    ''' Lädt die zurzeit ignorierte Version aus der Datei
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub LoadIgnoredVersion()
        If File.Exists(IgnoredVersionFile) Then
            Dim ver As ReleaseVersion = ReleaseVersion.Load(IgnoredVersionFile)
            If ver.IsEmpty = False Then
                Me._IgnoredVersion = ver.ToString
            End If
        End If
    End Sub

    ''' <summary>
    ''' Speichert den Zeitpunkt eines letzten Updatevorgangs in eine Datei
    ''' </summary>
    ''' <param name="time">Zeitpunkt zu dem der letzte Updatevorgang stattgefunden hat</param>
    ''' <remarks></remarks>
    Public Sub SaveLastUpdateTime(time As DateTime)
        Me._LastUpdate = time
        Dim Doc As New XmlDocument
        Dim ver As XmlDeclaration = Doc.CreateXmlDeclaration("1.0", Nothing, Nothing)
        Dim El As XmlNode = Serialization.Serializer.XML.Aid.ToNode(Me._LastUpdate.ToString, "LastUpdate", Doc)
        Doc.AppendChild(ver)
        Doc.AppendChild(El)
        Try
            Doc.Save(LastUpdateFile)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Lädt die Daten zum letzten Updatevorgang aus einer Datei
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub LoadLastUpdateTime()
        Dim time As DateTime
        Try
            If IO.File.Exists(LastUpdateFile) Then
                Dim Doc As New Xml.XmlDocument
                Doc.XmlResolver = Nothing
                Doc.Load(LastUpdateFile)
                Dim El As Xml.XmlNode = Doc.GetElementsByTagName("LastUpdate")(0)
                time = DateTime.Parse(El.InnerText)
            End If
        Catch ex As Exception
            'Datei ist nicht leserlich
        End Try
        Me._LastUpdate = time
    End Sub

    ''' <summary>
    ''' Löscht die gespeicherten Zeitinformationen aus der Datei
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ResetLastUpdateTime()
        Me._LastUpdate = Nothing
        Try
            IO.File.Delete(LastUpdateFile)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Gibt die Zeit zwischen dem letzten Updatesuch- und der aktuellen zeit als Zeitspanne aus.
    ''' </summary>
    ''' <returns>Gibt als Zeitspanne die differenz zwischen der heutigen und letzten Updatesuchzeit zurück</returns>
    ''' <remarks></remarks>
    Public Function GetTimeSpan() As TimeSpan
        Return Now.Subtract(Me._LastUpdate)
    End Function

    ''' <summary>
    ''' Ermittel ob eine Updatesuche notwendig ist
    ''' </summary>
    ''' <returns>True wenn eine Updatesuche aufgrund des Intervalls nötig ist</returns>
    ''' <remarks></remarks>
    Public Function UpdateSearchNeccessary(method As UpdateSearchMethod) As Boolean
        If method = UpdateSearchMethod.Auto Then
            If Me._Interval = UpdateInterval.Daily Then
                Dim time As TimeSpan = Me.GetTimeSpan
                If time.TotalHours < 24 Then
                    Return False
                End If
            ElseIf Me._Interval = UpdateInterval.Weekly Then
                Dim time As TimeSpan = Me.GetTimeSpan
                If time.TotalDays < 7 Then
                    Return False
                End If
            ElseIf Me._Interval = UpdateInterval.Custom Then
                If Me.GetTimeSpan.TotalHours < Me._CustomInterval Then
                    Return False
                End If
            ElseIf Me._Interval = UpdateInterval.Never Then
                Return False
            End If
            Return True
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Ermittel ob eine Updatesuche notwendig ist
    ''' </summary>
    ''' <returns>True wenn eine Updatesuche aufgrund des Intervalls nötig ist</returns>
    ''' <remarks></remarks>
    Public Function UpdateSearchNeccessary() As Boolean
        Return Me.UpdateSearchNeccessary(Me._SearchMethod)
    End Function

    ''' <summary>
    ''' Holt von einer URL die Aktuellen Release-Daten
    ''' </summary>
    ''' <param name="url">URL der Updateressource</param>
    ''' <returns>Die Release-Daten als Objekt der Klasse Release</returns>
    ''' <remarks></remarks>
    Private Function GetUpdateList(url As String) As ReleaseList
        Dim list As New ReleaseList
        Dim txt As String = ReleaseList.ReadInternetTextFile(url)
        If txt.StartsWith("<?xml") Then
            list = ReleaseList.FromXML(txt)
        Else
            list = ReleaseList.FromString(txt)
        End If
        Return list
    End Function

    ''' <summary>
    ''' Holt von der in _UpdateURL hinterlegten URL die Releasedaten
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub GetUpdateList()
        Me._UpdateList = Me.GetUpdateList(Me._UpdateURL)
    End Sub

    Enum UpdateInterval
        ''' <summary>
        ''' immer
        ''' </summary>
        ''' <remarks></remarks>
        EveryProgramStart
        ''' <summary>
        ''' Täglich auf Updates überprüfen
        ''' </summary>
        ''' <remarks></remarks>
        Daily
        ''' <summary>
        ''' Wöchentlich auf Updates überprüfen
        ''' </summary>
        ''' <remarks></remarks>
        Weekly
        ''' <summary>
        ''' Benutzerdefiniert auf Updates überprüfen
        ''' </summary>
        ''' <remarks></remarks>
        Custom
        ''' <summary>
        ''' Niemals auf Updates überprüfen
        ''' </summary>
        ''' <remarks></remarks>
        Never
    End Enum
End Class
