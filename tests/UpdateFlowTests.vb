Imports System.IO
Imports WebUpdate

''' <summary>
''' The update jobs, through WebUpdater, Download and UpdateDialog as the program joins them, against
''' the update server stand-in.
''' </summary>
Public Class UpdateFlowTests

    ''' <summary>
    ''' AutoStart is on only when a parent form is given, so only then does showing the parent start
    ''' a search; EveryProgramStart makes a search due whatever the last search time.
    ''' ResetIgnoredVersion clears a version ignored in an earlier test, since that setting outlives
    ''' the instance.
    ''' </summary>
    Private Shared Function NewUpdater(Optional ByVal parent As Form = Nothing) As WebUpdater
        Dim updater As New WebUpdater With {.InstalledVersion = "1.0.0.0", .Delay = 0, .AutoStart = parent IsNot Nothing,
            .Interval = WebUpdater.UpdateInterval.EveryProgramStart, .ShowReleaseComment = True, .UpdateURL = StandInServer.UpdatesURL}
        updater.ResetIgnoredVersion()
        updater.ParentForm = parent
        Return updater
    End Function

    ''' <summary>
    ''' Opens the update dialog as the program does and hands it to steps; the dialog's result.
    ''' </summary>
    Private Shared Function WithDialog(ByVal updater As WebUpdater, ByVal steps As Action(Of UpdateDialog)) As DialogResult
        ' The search runs first so the dialog has a release to show; Manual still finds a release
        ' whose version was ignored, as the extras test shows.
        Assert.Equal(UpdateSearchResult.Yes, updater.CheckOnUpdate(WebUpdater.UpdateSearchMethod.Manual, 0, updater.UpdateURL))
        ' ShowDialog blocks in a modal loop, so the timer is set before it and the steps run from
        ' its Tick inside that loop.
        Ui.WhenOpens("UpdateDialog", Sub(d) steps(DirectCast(d, UpdateDialog)))
        Return updater.ShowDialog()
    End Function

    <Fact>
    Public Sub SearchAtStartOpensTheDialogWithTheNewRelease()
        StandInServer.Use()
        ' Nothing calls a search here: with AutoStart on, showing the parent starts it, and the
        ' handler records the name and release comment, then closes the dialog.
        Ui.Run(Sub()
                   Dim parent As New Form()
                   Dim updater As WebUpdater = NewUpdater(parent)
                   Dim shown As String = Nothing
                   Ui.WhenOpens("UpdateDialog", Sub(d)
                                                    Dim dlg As UpdateDialog = DirectCast(d, UpdateDialog)
                                                    shown = dlg.AppNameLabel.Text & "|" & dlg.CommentTextBox.Text
                                                    dlg.Close()
                                                End Sub)
                   parent.Show()
                   ' WaitFor pumps messages so the search and the dialog can run while the test
                   ' waits.
                   Assert.True(Ui.WaitFor(Function() shown IsNot Nothing))
                   Assert.Equal("LCD Menu Designer 1.1|Version 1.1 of the menu designer, with the release notes in ReadMe.txt.", shown)
                   parent.Close()
               End Sub)
    End Sub

    <Fact>
    Public Sub StartLoadsBothFilesAndInstallClosesTheProgram()
        StandInServer.Use()
        Ui.Run(Sub()
                   Dim parent As New Form()
                   parent.Show()
                   Dim updater As WebUpdater = NewUpdater()
                   ' Without a parent NewUpdater leaves AutoStart off, and the parent was shown
                   ' before the updater existed, so no automatic search starts; ParentForm is set
                   ' afterwards to give install a form to close.
                   updater.AutoStart = False
                   updater.ParentForm = parent
                   Dim completed As New List(Of String)
                   Dim progressShown As String = Nothing
                   ' The file names arrive in the order the release lists them, setup file first
                   ' and readme second.
                   AddHandler updater.FileCompleted, Sub(s, e) completed.Add(e.FileName)
                   Dim result As DialogResult = WithDialog(updater, Sub(dlg)
                                                                         ' The handler is attached inside the steps so it can
                                                                         ' read the dialog's bars and labels; only the last
                                                                         ' report is kept.
                                                                         AddHandler updater.ProgressChanged, Sub(s, e) progressShown = dlg.DownloadProgressBar.Value & "|" & dlg.FileProgressBar.Value & "|" & dlg.DownloadSize_Label.Text & "|" & dlg.Speed_Label.Text
                                                                         dlg.StartButton.PerformClick()
                                                                         Assert.True(Ui.WaitFor(Function() Not updater.IsBusy))
                                                                         Assert.True(dlg.InstallButton.Visible)
                                                                         ' Install may show a message box; this timer answers
                                                                         ' it with OK and is stopped right after, so it
                                                                         ' cannot close a box in a later step.
                                                                         Dim box As System.Windows.Forms.Timer = Ui.WhenOpens("MessageBoxForm", Sub(f) f.DialogResult = DialogResult.OK)
                                                                         dlg.InstallButton.PerformClick()
                                                                         box.Stop()
                                                                     End Sub)
                   ' Install ends the dialog with Yes and disposes the parent, the form that
                   ' stands for the program.
                   Assert.Equal(DialogResult.Yes, result)
                   Assert.True(parent.IsDisposed)
                   Assert.Equal({"LCDMenuDesignerSetup.exe", "ReadMe.txt"}, completed)
                   ' The last report must show both bars above zero, a size label with a slash
                   ' between two values, and a speed in whole kB/s.
                   Assert.Matches("^[1-9]\d*\|[1-9]\d*\|.+ / .+\|\d+ kB/s$", progressShown)
                   Assert.Equal(655360, New FileInfo(updater.Download.Files(updater.Release.ExecutableIndex).LocalPath).Length)
                   Assert.Equal(142, New FileInfo(Path.Combine(updater.Download.DownloadDirectory, "ReadMe.txt")).Length)
               End Sub)
    End Sub

    <Fact>
    Public Sub LicenseMustBeAcceptedBeforeTheDownload()
        StandInServer.Use()
        Ui.Run(Sub()
                   Dim updater As WebUpdater = NewUpdater()
                   updater.ShowLicenseDialog = True
                   Dim license As String = Nothing
                   WithDialog(updater, Sub(dlg)
                                           ' First attempt: the license is read and declined, and
                                           ' Download stays Nothing, so declining starts no
                                           ' download.
                                           Ui.WhenOpens("LicenseDialog", Sub(f)
                                                                             license = DirectCast(f, LicenseDialog).LicenseText
                                                                             DirectCast(f, LicenseDialog).Cancel_Button.PerformClick()
                                                                         End Sub)
                                           dlg.StartButton.PerformClick()
                                           Assert.Null(updater.Download)
                                           Ui.WhenOpens("LicenseDialog", Sub(f) DirectCast(f, LicenseDialog).OK_Button.PerformClick())
                                           dlg.StartButton.PerformClick()
                                           ' IsBusy right after the second click shows that
                                           ' accepting the license starts the download at once.
                                           Assert.True(updater.IsBusy)
                                           Assert.True(Ui.WaitFor(Function() Not updater.IsBusy))
                                           dlg.Close()
                                       End Sub)
                   Assert.Equal("The menu designer may be used and passed on free of charge. It comes without any warranty.", license)
               End Sub)
    End Sub

    <Fact>
    Public Sub CancelStopsTheDownloadAndRemovesItsFolder()
        StandInServer.Use()
        Ui.Run(Sub()
                   Dim updater As WebUpdater = NewUpdater()
                   Dim question As Func(Of String) = Nothing
                   Dim canceled As DownloadEventArgs = Nothing
                   ' The finished event's arguments are kept to check the cancel after the dialog
                   ' closes.
                   AddHandler updater.DownloadFinished, Sub(s, e) canceled = e
                   WithDialog(updater, Sub(dlg)
                                           dlg.StartButton.PerformClick()
                                           Dim started As Boolean = False
                                           AddHandler updater.ProgressChanged, Sub(s, e) started = True
                                           ' Waiting for the first progress report makes sure the
                                           ' cancel meets a download that is already running.
                                           Assert.True(Ui.WaitFor(Function() started))
                                           ' Cancel asks for confirmation first; the answer is
                                           ' Yes.
                                           question = Ui.AnswerMessageBox(DialogResult.Yes)
                                           dlg.Cancel_Button.PerformClick()
                                           Assert.True(Ui.WaitFor(Function() Not updater.IsBusy))
                                           Assert.Equal(updater.Messages.DownloadCanceledByUser, dlg.MessageLabel.Text)
                                           dlg.Close()
                                       End Sub)
                   Assert.Equal(updater.Messages.LikeToCancel, question())
                   Assert.True(canceled.Canceled)
                   Assert.False(canceled.Success)
                   ' Canceling deletes the download folder as well as ending the download
                   ' unsuccessfully.
                   Assert.False(Directory.Exists(updater.Download.DownloadDirectory))
               End Sub)
    End Sub

    <Fact>
    Public Sub ExtrasIgnoreAndResetTheVersionAndOpenTheFolder()
        StandInServer.Use()
        Ui.Run(Sub()
                   Dim updater As WebUpdater = NewUpdater()
                   WithDialog(updater, Sub(dlg)
                                           ' The drop-down handler is private, so it is called by
                                           ' reflection to refresh the Tools items as opening the
                                           ' menu would; before any download there is no folder to
                                           ' open and no ignored version to reset.
                                           Ui.Invoke(dlg, "Tools_MenuItem_DropDownOpening", dlg.Tools_MenuItem, EventArgs.Empty)
                                           Assert.False(dlg.OpenFolder_MenuItem.Enabled)
                                           Assert.False(dlg.ResetIgnored_MenuItem.Enabled)
                                           ' Ignoring asks for confirmation; the answer is Yes.
                                           Ui.AnswerMessageBox(DialogResult.Yes)
                                           dlg.Ignore_MenuItem.PerformClick()
                                           Ui.Invoke(dlg, "Tools_MenuItem_DropDownOpening", dlg.Tools_MenuItem, EventArgs.Empty)
                                           Assert.False(dlg.Ignore_MenuItem.Enabled)
                                           Assert.True(dlg.ResetIgnored_MenuItem.Enabled)
                                           dlg.StartButton.PerformClick()
                                           Assert.True(Ui.WaitFor(Function() Not updater.IsBusy))
                                           Ui.Invoke(dlg, "Tools_MenuItem_DropDownOpening", dlg.Tools_MenuItem, EventArgs.Empty)
                                           ' Only after a download is there a folder, so only then
                                           ' is Open Folder enabled.
                                           Assert.True(dlg.OpenFolder_MenuItem.Enabled)
                                           dlg.Close()
                                       End Sub)
                   ' A new instance reads the version saved by Ignore, so the setting outlives the
                   ' instance.
                   Assert.Equal("1.1.0.0", New WebUpdater().IgnoredVersion)
                   ' An automatic search skips the ignored version and gives No, while a manual
                   ' one still gives Yes.
                   Assert.Equal(UpdateSearchResult.No, updater.CheckOnUpdate(WebUpdater.UpdateSearchMethod.Auto, 0, updater.UpdateURL))
                   Assert.Equal(UpdateSearchResult.Yes, updater.CheckOnUpdate(WebUpdater.UpdateSearchMethod.Manual, 0, updater.UpdateURL))
                   updater.ResetIgnoredVersion()
                   ' After the reset the saved value reads "None" and an automatic search offers
                   ' the release again.
                   Assert.Equal("None", New WebUpdater().IgnoredVersion)
                   Assert.Equal(UpdateSearchResult.Yes, updater.CheckOnUpdate(WebUpdater.UpdateSearchMethod.Auto, 0, updater.UpdateURL))
               End Sub)
    End Sub

    <Fact>
    Public Sub WithoutTheServerTheSearchReportsAnError()
        StandInServer.Unplug()
        Ui.Run(Sub()
                   Dim parent As New Form()
                   Dim updater As WebUpdater = NewUpdater(parent)
                   Dim atStart As UpdateEventArgs = Nothing
                   Dim onUiThread As Boolean = False
                   AddHandler updater.SearchCompleted, Sub(s, e)
                                                           ' InvokeRequired is False only on the thread that
                                                           ' owns the parent, so this records where
                                                           ' SearchCompleted was raised.
                                                           onUiThread = Not parent.InvokeRequired
                                                           atStart = e
                                                       End Sub
                   ' Closes the update dialog if one opens; stopped once the search has ended.
                   Dim dialog As System.Windows.Forms.Timer = Ui.WhenOpens("UpdateDialog", Sub(d) d.Close())
                   parent.Show()
                   Assert.True(Ui.WaitFor(Function() atStart IsNot Nothing))
                   dialog.Stop()
                   Assert.Equal(UpdateSearchResult.Error, atStart.SearchResult)
                   ' The search ran in the background; its end is reported on the form's thread.
                   Assert.True(onUiThread)
                   ' A failed automatic search opens no message box, whereas the manual search
                   ' below reports UpdateServerNotAvailable in one.
                   Assert.Empty(Application.OpenForms.Cast(Of Form).Where(Function(f) f.GetType().Name = "MessageBoxForm"))
                   Dim box As Func(Of String) = Ui.AnswerMessageBox(DialogResult.OK)
                   ' The box opens inside this call and the timer answers it there, so box() has
                   ' the text once the call returns.
                   updater.SearchManually()
                   Assert.Equal(updater.Messages.UpdateServerNotAvailable, box())
                   parent.Close()
               End Sub)
        StandInServer.Use()
    End Sub

    <Fact>
    Public Sub SearchIntervalDecidesWhetherToSearch()
        ' Daily: 23 hours after the last search an automatic search is not yet due, while a manual
        ' one is always due; after 25 hours it is due.
        Dim updater As New WebUpdater With {.Interval = WebUpdater.UpdateInterval.Daily, .LastUpdate = Now.AddHours(-23)}
        Assert.False(updater.UpdateSearchNeccessary(WebUpdater.UpdateSearchMethod.Auto))
        Assert.True(updater.UpdateSearchNeccessary(WebUpdater.UpdateSearchMethod.Manual))
        updater.LastUpdate = Now.AddHours(-25)
        Assert.True(updater.UpdateSearchNeccessary())
        ' Weekly: 25 hours is too soon, and 8 days is enough.
        updater.Interval = WebUpdater.UpdateInterval.Weekly
        Assert.False(updater.UpdateSearchNeccessary())
        updater.LastUpdate = Now.AddDays(-8)
        Assert.True(updater.UpdateSearchNeccessary())
        updater.Interval = WebUpdater.UpdateInterval.Custom
        ' A CustomInterval of 200 is not yet reached 8 days after the last search.
        updater.CustomInterval = 200
        Assert.False(updater.UpdateSearchNeccessary())
        updater.Interval = WebUpdater.UpdateInterval.Never
        Assert.False(updater.UpdateSearchNeccessary())
        ' EveryProgramStart makes a search due even right after one.
        updater.Interval = WebUpdater.UpdateInterval.EveryProgramStart
        updater.LastUpdate = Now
        Assert.True(updater.UpdateSearchNeccessary())
    End Sub

    <Fact>
    Public Sub ASearchIsRememberedForTheNextStart()
        StandInServer.Use()
        ' A new instance reads the saved last search time, so the reset at the end leaves that
        ' setting cleared for other tests.
        Dim updater As WebUpdater = NewUpdater()
        updater.ResetLastUpdateTime()
        Assert.True(New WebUpdater().UpdateSearchNeccessary())
        ' After this automatic search a fresh instance finds the next search is not yet due.
        updater.CheckOnUpdate(WebUpdater.UpdateSearchMethod.Auto, 0, updater.UpdateURL)
        Assert.False(New WebUpdater().UpdateSearchNeccessary())
        updater.ResetLastUpdateTime()
    End Sub

    <Fact>
    Public Sub AMissingFileEndsTheDownloadUnsuccessfully()
        StandInServer.Use()
        Ui.Run(Sub()
                   Dim files As New DownloadFileList From {New DownloadFile("http://downloads.menu-tool.example/lcd_menu/ReadMe.txt"), New DownloadFile("http://downloads.menu-tool.example/lcd_menu/gone.zip")}
                   Dim loader As New Download(files)
                   Dim finished As DownloadEventArgs = Nothing
                   Dim completed As New List(Of String)
                   AddHandler loader.FileCompleted, Sub(s, e) completed.Add(e.FileName)
                   AddHandler loader.Finished, Sub(s, e) finished = e
                   ' The folder is set before Start and deleted at the end, so each run downloads
                   ' into a fresh place.
                   loader.DownloadDirectory = WebUpdater.GetTempPath()
                   loader.Start()
                   Assert.True(Ui.WaitFor(Function() finished IsNot Nothing))
                   ' A missing file ends the download unsuccessfully without counting as a cancel,
                   ' and the file listed before it still completes.
                   Assert.False(finished.Success)
                   Assert.False(finished.Canceled)
                   Assert.Equal({"ReadMe.txt"}, completed)
                   loader.DeleteDownloadDirectory(True)
                   Assert.False(Directory.Exists(loader.DownloadDirectory))
               End Sub)
    End Sub

End Class
