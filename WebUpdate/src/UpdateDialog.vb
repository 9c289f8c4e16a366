''' <summary>
''' Walks the user through one update offered by a WebUpdater. Initialise fills captions, menu texts
''' and visibility from the updater's Messages and release data. StartButton_Click optionally shows
''' a license dialog and then starts the download, after which the updater's ProgressChanged and
''' DownloadFinished events drive the progress display and the finished view. The outcome is kept in
''' _DownloadResult, which InstallButton_Click uses to choose between launching the downloaded
''' executable (DialogResult.Yes) and closing with Abort. Every handler reads _wU without a null
''' check, so the dialog relies on being built with the constructor that takes the updater.
''' </summary>
Public Class UpdateDialog
    ''' <summary>
    ''' Replaced by the event arguments in DownloadComplete and read by InstallButton_Click to
    ''' decide how the dialog closes.
    ''' </summary>
    Private _DownloadResult As New DownloadEventArgs
    Private _downloadcanceled As Boolean
    Private _wU As WebUpdater

    Public Sub New()
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
    End Sub

    Public Sub New(ByVal updater As WebUpdater)
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        _wU = updater
    End Sub
    Private Sub UpdateDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Invoke runs Initialise synchronously on the form's own UI thread.
        Me.Invoke(New MethodInvoker(AddressOf Initialise))
    End Sub

    Private Sub Initialise()
        ' The comment box is shown only when the release comment is non-empty and
        ' ShowReleaseComment is set. The same test at the end of Initialise picks the form height.
        If Not _wU.UpdateList.Release.Comment = "" And _wU.ShowReleaseComment Then
            CommentTextBox.Visible = True
            CommentTextBox.Text = _wU.UpdateList.Release.Comment
        Else
            CommentTextBox.Visible = False
            CommentTextBox.Text = ""
        End If

        Me.Text = _wU.Messages.UpdateDialogCaption
        MessageLabel.Text = _wU.Messages.NewVersionAvailable

        With _wU.UpdateList.Release
            AppNameLabel.Text = .Name
        End With

        ' The progress controls start hidden and only ShowProgress reveals them, so the first view
        ' shows just the offer.
        HideProgress()

        StartButton.Visible = True
        StartButton.Text = _wU.Messages.StartButtonText

        ' Stays hidden until DownloadComplete shows it. That method may replace this text with the
        ' after-cancelation text.
        InstallButton.Visible = False
        InstallButton.Text = _wU.Messages.InstallButtonText

        Cancel_Button.Visible = True
        Cancel_Button.Text = _wU.Messages.CancelButtonText
        Cancel_MenuItem.Text = _wU.Messages.CancelButtonText

        ' The options menu is offered only when an OptionDialog exists. The click handler checks
        ' again before showing it.
        If Not _wU.OptionDialog Is Nothing Then
            Options_MenuItem.Visible = True
        Else
            Options_MenuItem.Visible = False
        End If

        File_MenuItem.Text = _wU.Messages.FileMenuItemText
        Tools_MenuItem.Text = _wU.Messages.ToolsMenuItemText
        Options_MenuItem.Text = _wU.Messages.OptionButtonText
        Ignore_MenuItem.Text = _wU.Messages.IgnoreButtonText
        ResetIgnored_MenuItem.Text = _wU.Messages.ResetIgnoredButtonText
        OpenFolder_MenuItem.Text = _wU.Messages.OpenFolderButtonText

        If Not _wU.Homepage = "" Then
            HomepageLabel.Visible = True
            ' The tooltip shows the actual homepage address, while the label itself shows the
            ' localized link text.
            ToolTip1.SetToolTip(HomepageLabel, _wU.Homepage)
        Else
            HomepageLabel.Visible = False
        End If

        HomepageLabel.Text = _wU.Messages.HomepageLinkText

        ' Höhe festlegen
        If Not _wU.UpdateList.Release.Comment = "" And _wU.ShowReleaseComment Then
            ' 400 leaves room for the visible comment box, and 295 is used without it.
            Me.Height = 400
        Else
            Me.Height = 295
        End If
    End Sub

    Private Sub Options_MenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Options_MenuItem.Click
        Try
            If Not _wU.OptionDialog Is Nothing Then
                _wU.OptionDialog.ShowDialog(Me)
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Handles both the button and the menu item. While a download is running it only asks for
    ''' confirmation and calls CancelDownload, leaving the dialog open. Only when idle does it close
    ''' with DialogResult.Cancel.
    ''' </summary>
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_MenuItem.Click, Cancel_Button.Click
        If _wU.IsBusy Then
            Dim result As MsgBoxResult = MsgBox(_wU.Messages.LikeToCancel, MsgBoxStyle.YesNo)
            If result = MsgBoxResult.Yes Then
                _wU.CancelDownload()
            End If
        Else
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()
        End If
    End Sub

    Private Sub HomepageLabel_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles HomepageLabel.LinkClicked
        Try
            If Not _wU.Homepage = "" Then
                Process.Start(_wU.Homepage)
            End If

        Catch ex As Exception

        End Try
    End Sub

    Private Sub StartButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StartButton.Click
        If _wU.ShowLicenseDialog Then
            Dim licensedialog As New LicenseDialog
            licensedialog.AppName = _wU.UpdateList.Release.Name
            licensedialog.LicenseText = _wU.UpdateList.Release.License
            licensedialog.SetLanguage(_wU.Messages)

            ' Only a Cancel result from the license dialog stops here. Returning before the
            ' handlers are attached leaves the dialog in its offer state.
            If licensedialog.ShowDialog(Me) = Windows.Forms.DialogResult.Cancel Then
                Exit Sub
            End If
        End If

        ' The handlers are attached on each Start click. ShowProgress hides StartButton right
        ' after, so they are normally added once.
        AddHandler _wU.ProgressChanged, AddressOf DownloadProgressChanged
        AddHandler _wU.DownloadFinished, AddressOf DownloadComplete

        ShowProgress()

        MessageLabel.Text = _wU.Messages.UpdateIsLoading

        ' Forces the progress layout to paint before DownloadUpdate is called.
        Me.Refresh()

        _wU.DownloadUpdate()
    End Sub

    Private Sub DownloadProgressChanged(ByVal sender As Object, ByVal e As DownloadProgressEventArgs)
        ' With more than one file, DownloadProgressBar shows overall progress and FileProgressBar
        ' shows the current file, labelled with its name. The speed is bytes per second divided by
        ' 1024 and rounded by CInt, so 51200 gives "50 kB/s".
        If _wU.UpdateList.Release.Files.Count > 1 Then
            'Update more than one file

            Speed_Label.Text = CInt(e.Speed / 1024).ToString & " kB/s"
            DownloadSize_Label.Text = WebAid.FileSizeToString(CInt(e.BytesReceived), 1) & " / " & WebAid.FileSizeToString(CInt(_wU.Download.Size), 1)
            DownloadProgressBar.Value = e.Progress
            FileProgressBar.Value = e.FileProgress
            DownloadProgressBar.Prefix = ""
            ' Names longer than 40 characters keep their first 37 plus "...". A 50-character name
            ' therefore shows as exactly 40 characters before " - ".
            FileProgressBar.Prefix = If(e.FileName.Length > 40, e.FileName.Substring(0, 37) & "...", e.FileName) & " - "
        Else
            'Update just one file

            Speed_Label.Text = CInt(e.Speed / 1024).ToString & " kB/s"
            DownloadSize_Label.Text = WebAid.FileSizeToString(CInt(e.BytesReceived), 1) & " / " & WebAid.FileSizeToString(CInt(_wU.Download.Size), 1)
            DownloadProgressBar.Value = e.Progress
            ' With a single file there is no file bar, so the file name goes on the overall bar
            ' instead.
            DownloadProgressBar.Prefix = If(e.FileName.Length > 40, e.FileName.Substring(0, 37) & "...", e.FileName) & " - "
        End If
    End Sub

    Private Sub DownloadComplete(ByVal sender As Object, ByVal e As WebUpdate.DownloadEventArgs)
        _DownloadResult = e
        ' Success and failure both end with InstallButton visible, but with different texts. A
        ' user cancel also deletes the download directory unless SaveAsDialog is set.
        If e.Success And Not e.Canceled Then
            MessageLabel.Text = _wU.Messages.ExitAndInstall
            SeparatorLabel.Visible = False
            HideProgress()
            Cancel_Button.Visible = False
            InstallButton.Visible = True
            InstallButton.Text = _wU.Messages.InstallButtonText
            ' Makes Enter press the Install button.
            Me.AcceptButton = InstallButton
        Else
            If e.Canceled Then
                MessageLabel.Text = _wU.Messages.DownloadCanceledByUser
                If Not _wU.SaveAsDialog Then
                    _wU.Download.DeleteDownloadDirectory(False)
                End If
            Else
                MessageLabel.Text = _wU.Messages.DownloadCanceled
            End If
            SeparatorLabel.Visible = False
            HideProgress()
            Cancel_Button.Visible = False
            InstallButton.Visible = True
            InstallButton.Text = _wU.Messages.InstallButtonTextAfterCancelation
            Me.AcceptButton = InstallButton
        End If

        ' 195 is the compact height for the finished view, where the progress controls are hidden.
        Me.Height = 195

    End Sub

    Private Sub InstallButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InstallButton.Click
        If _DownloadResult.Success And Not _DownloadResult.Canceled Then

            ' Set before starting the executable, so the caller still sees Yes if Process.Start
            ' fails and only the message box reports the error. The file launched is the download
            ' entry at the release's ExecutableIndex.
            Me.DialogResult = Windows.Forms.DialogResult.Yes

            'Execute Task
            Try
                Process.Start(_wU.Download.Files.Item(_wU.UpdateList.Release.ExecutableIndex).LocalPath)
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Exclamation)
            End Try
            Me.Close()
        Else
            ' After a failed or canceled download, the same button closes the dialog with Abort.
            Me.DialogResult = Windows.Forms.DialogResult.Abort
            Me.Close()
        End If
    End Sub

    Private Sub Ignore_MenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Ignore_MenuItem.Click
        Dim result As MsgBoxResult = MsgBox(_wU.Messages.IgnoreThisVersion, MsgBoxStyle.YesNo)
        ' Answering No leaves everything unchanged. Yes records the release version as its string
        ' form.
        If result = MsgBoxResult.No Then Exit Sub
        _wU.IgnoreVersion(_wU.Release.Version.ToString)
    End Sub

    Private Sub ResetIgnored_MenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ResetIgnored_MenuItem.Click
        _wU.ResetIgnoredVersion()
    End Sub

    Private Sub OpenFolder_MenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenFolder_MenuItem.Click
        Try
            Process.Start(_wU.Download.DownloadDirectory)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub Tools_MenuItem_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles Tools_MenuItem.DropDownOpening
        ' Re-evaluated each time the Tools menu opens. Reset is enabled only while the
        ' ignored-version file exists.
        If Not System.IO.File.Exists(WebUpdate.WebUpdater.IgnoredVersionFile) Then
            ResetIgnored_MenuItem.Enabled = False
        Else
            ResetIgnored_MenuItem.Enabled = True
        End If

        ' "None" marks that no version is ignored. Otherwise the stored string is parsed as a
        ' System.Version, and Ignore is disabled when it already equals this release's version.
        If Not _wU.IgnoredVersion = "None" Then
            Dim ignoredversion As New Version(_wU.IgnoredVersion)
            If Object.Equals(ignoredversion, _wU.Release.Version.ToSystemVersion) Then
                Ignore_MenuItem.Enabled = False
            Else
                Ignore_MenuItem.Enabled = True
            End If
        Else
            Ignore_MenuItem.Enabled = True
        End If

        ' Opening the folder needs both a Download object and a non-empty download directory.
        If _wU.Download Is Nothing Then
            OpenFolder_MenuItem.Enabled = False
        Else
            If _wU.Download.DownloadDirectory = "" Then
                OpenFolder_MenuItem.Enabled = False
            Else
                OpenFolder_MenuItem.Enabled = True
            End If
        End If

    End Sub

    Private Sub HideProgress()
        DownloadProgressBar.Visible = False
        FileProgressBar.Visible = False
        Speed_Label.Visible = False
        DownloadSize_Label.Visible = False
        DownloadSize_Label.Text = ""
    End Sub

    Private Sub ShowProgress()
        ' 300 is the height for the progress view. The offer controls are hidden so the bars take
        ' their place.
        Me.Height = 300
        StartButton.Visible = False
        AppNameLabel.Visible = False
        HomepageLabel.Visible = False
        CommentTextBox.Visible = False

        ' The file bar appears only for more than one file, matching the branch in
        ' DownloadProgressChanged. The " " prefixes hold the place until the first progress event
        ' sets file names.
        If _wU.UpdateList.Release.Files.Count > 1 Then
            DownloadProgressBar.Visible = True
            FileProgressBar.Visible = True
            Speed_Label.Visible = True
            DownloadSize_Label.Visible = True
            DownloadProgressBar.Prefix = " "
            FileProgressBar.Prefix = " "
        Else
            DownloadProgressBar.Visible = True
            Speed_Label.Visible = True
            DownloadSize_Label.Visible = True
            DownloadProgressBar.Prefix = " "

        End If
    End Sub
End Class
