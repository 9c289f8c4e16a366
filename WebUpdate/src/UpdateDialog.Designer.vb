<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UpdateDialog
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UpdateDialog))
        Me.Cancel_Button = New System.Windows.Forms.Button
        Me.MessageLabel = New System.Windows.Forms.Label
        Me.HomepageLabel = New System.Windows.Forms.LinkLabel
        Me.AppNameLabel = New System.Windows.Forms.Label
        Me.StartButton = New System.Windows.Forms.Button
        Me.SeparatorLabel = New System.Windows.Forms.Label
        Me.InstallButton = New System.Windows.Forms.Button
        Me.Speed_Label = New System.Windows.Forms.Label
        Me.DownloadSize_Label = New System.Windows.Forms.Label
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.CommentTextBox = New System.Windows.Forms.TextBox
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip
        Me.File_MenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.Cancel_MenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.Tools_MenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.Options_MenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.OpenFolder_MenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.Ignore_MenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ResetIgnored_MenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.FileProgressBar = New WebUpdate.XProgressBar
        Me.DownloadProgressBar = New WebUpdate.XProgressBar
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Cancel_Button.Location = New System.Drawing.Point(248, 357)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(80, 23)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Abbrechen"
        '
        'MessageLabel
        '
        Me.MessageLabel.AutoEllipsis = True
        Me.MessageLabel.Location = New System.Drawing.Point(82, 32)
        Me.MessageLabel.Name = "MessageLabel"
        Me.MessageLabel.Size = New System.Drawing.Size(246, 64)
        Me.MessageLabel.TabIndex = 1
        Me.MessageLabel.Text = "..."
        '
        'HomepageLabel
        '
        Me.HomepageLabel.AutoSize = True
        Me.HomepageLabel.Location = New System.Drawing.Point(12, 126)
        Me.HomepageLabel.Name = "HomepageLabel"
        Me.HomepageLabel.Size = New System.Drawing.Size(107, 13)
        Me.HomepageLabel.TabIndex = 2
        Me.HomepageLabel.TabStop = True
        Me.HomepageLabel.Text = "Mehr Informationen..."
        '
        'AppNameLabel
        '
        Me.AppNameLabel.AutoSize = True
        Me.AppNameLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AppNameLabel.Location = New System.Drawing.Point(12, 107)
        Me.AppNameLabel.Name = "AppNameLabel"
        Me.AppNameLabel.Size = New System.Drawing.Size(97, 16)
        Me.AppNameLabel.TabIndex = 4
        Me.AppNameLabel.Text = "<APPNAME>"
        '
        'StartButton
        '
        Me.StartButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.StartButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StartButton.Image = CType(resources.GetObject("StartButton.Image"), System.Drawing.Image)
        Me.StartButton.Location = New System.Drawing.Point(12, 292)
        Me.StartButton.Name = "StartButton"
        Me.StartButton.Size = New System.Drawing.Size(120, 30)
        Me.StartButton.TabIndex = 5
        Me.StartButton.Text = "Start..."
        Me.StartButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.StartButton.UseVisualStyleBackColor = False
        '
        'SeparatorLabel
        '
        Me.SeparatorLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.SeparatorLabel.BackColor = System.Drawing.Color.Black
        Me.SeparatorLabel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.SeparatorLabel.Location = New System.Drawing.Point(0, 344)
        Me.SeparatorLabel.Name = "SeparatorLabel"
        Me.SeparatorLabel.Size = New System.Drawing.Size(340, 2)
        Me.SeparatorLabel.TabIndex = 6
        '
        'InstallButton
        '
        Me.InstallButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.InstallButton.Location = New System.Drawing.Point(208, 357)
        Me.InstallButton.Name = "InstallButton"
        Me.InstallButton.Size = New System.Drawing.Size(120, 23)
        Me.InstallButton.TabIndex = 9
        Me.InstallButton.Text = "OK"
        Me.InstallButton.UseVisualStyleBackColor = True
        Me.InstallButton.Visible = False
        '
        'Speed_Label
        '
        Me.Speed_Label.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Speed_Label.Location = New System.Drawing.Point(228, 265)
        Me.Speed_Label.Name = "Speed_Label"
        Me.Speed_Label.Size = New System.Drawing.Size(100, 13)
        Me.Speed_Label.TabIndex = 11
        Me.Speed_Label.Text = "-- kB/s"
        Me.Speed_Label.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'DownloadSize_Label
        '
        Me.DownloadSize_Label.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.DownloadSize_Label.AutoSize = True
        Me.DownloadSize_Label.Location = New System.Drawing.Point(12, 265)
        Me.DownloadSize_Label.Name = "DownloadSize_Label"
        Me.DownloadSize_Label.Size = New System.Drawing.Size(89, 13)
        Me.DownloadSize_Label.TabIndex = 12
        Me.DownloadSize_Label.Text = "512 von 1024 kB"
        '
        'CommentTextBox
        '
        Me.CommentTextBox.BackColor = System.Drawing.SystemColors.Window
        Me.CommentTextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CommentTextBox.Location = New System.Drawing.Point(12, 156)
        Me.CommentTextBox.Multiline = True
        Me.CommentTextBox.Name = "CommentTextBox"
        Me.CommentTextBox.ReadOnly = True
        Me.CommentTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.CommentTextBox.Size = New System.Drawing.Size(316, 100)
        Me.CommentTextBox.TabIndex = 13
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(12, 32)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(64, 64)
        Me.PictureBox1.TabIndex = 14
        Me.PictureBox1.TabStop = False
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.File_MenuItem, Me.Tools_MenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(340, 24)
        Me.MenuStrip1.TabIndex = 15
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'File_MenuItem
        '
        Me.File_MenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Cancel_MenuItem})
        Me.File_MenuItem.Name = "File_MenuItem"
        Me.File_MenuItem.Size = New System.Drawing.Size(46, 20)
        Me.File_MenuItem.Text = "Datei"
        '
        'Cancel_MenuItem
        '
        Me.Cancel_MenuItem.Name = "Cancel_MenuItem"
        Me.Cancel_MenuItem.Size = New System.Drawing.Size(132, 22)
        Me.Cancel_MenuItem.Text = "Abbrechen"
        '
        'Tools_MenuItem
        '
        Me.Tools_MenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Options_MenuItem, Me.OpenFolder_MenuItem, Me.Ignore_MenuItem, Me.ResetIgnored_MenuItem})
        Me.Tools_MenuItem.Name = "Tools_MenuItem"
        Me.Tools_MenuItem.Size = New System.Drawing.Size(49, 20)
        Me.Tools_MenuItem.Text = "Extras"
        '
        'Options_MenuItem
        '
        Me.Options_MenuItem.Name = "Options_MenuItem"
        Me.Options_MenuItem.Size = New System.Drawing.Size(273, 22)
        Me.Options_MenuItem.Text = "Optionen..."
        '
        'OpenFolder_MenuItem
        '
        Me.OpenFolder_MenuItem.Name = "OpenFolder_MenuItem"
        Me.OpenFolder_MenuItem.Size = New System.Drawing.Size(273, 22)
        Me.OpenFolder_MenuItem.Text = "Ordner für geladene Updates öffnen..."
        '
        'Ignore_MenuItem
        '
        Me.Ignore_MenuItem.Name = "Ignore_MenuItem"
        Me.Ignore_MenuItem.Size = New System.Drawing.Size(273, 22)
        Me.Ignore_MenuItem.Text = "Dieses Update ignorieren"
        '
        'ResetIgnored_MenuItem
        '
        Me.ResetIgnored_MenuItem.Name = "ResetIgnored_MenuItem"
        Me.ResetIgnored_MenuItem.Size = New System.Drawing.Size(273, 22)
        Me.ResetIgnored_MenuItem.Text = "Ignoriertes Update zurücksetzen"
        '
        'FileProgressBar
        '
        Me.FileProgressBar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.FileProgressBar.Location = New System.Drawing.Point(12, 311)
        Me.FileProgressBar.Name = "FileProgressBar"
        Me.FileProgressBar.ProgressBarColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(150, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.FileProgressBar.Size = New System.Drawing.Size(316, 23)
        Me.FileProgressBar.TabIndex = 10
        '
        'DownloadProgressBar
        '
        Me.DownloadProgressBar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.DownloadProgressBar.Location = New System.Drawing.Point(12, 282)
        Me.DownloadProgressBar.Name = "DownloadProgressBar"
        Me.DownloadProgressBar.ProgressBarColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(150, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.DownloadProgressBar.Size = New System.Drawing.Size(316, 23)
        Me.DownloadProgressBar.TabIndex = 7
        '
        'UpdateDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(340, 392)
        Me.Controls.Add(Me.StartButton)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.CommentTextBox)
        Me.Controls.Add(Me.DownloadSize_Label)
        Me.Controls.Add(Me.Speed_Label)
        Me.Controls.Add(Me.FileProgressBar)
        Me.Controls.Add(Me.Cancel_Button)
        Me.Controls.Add(Me.InstallButton)
        Me.Controls.Add(Me.SeparatorLabel)
        Me.Controls.Add(Me.AppNameLabel)
        Me.Controls.Add(Me.HomepageLabel)
        Me.Controls.Add(Me.MessageLabel)
        Me.Controls.Add(Me.DownloadProgressBar)
        Me.Controls.Add(Me.MenuStrip1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "UpdateDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Update"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents MessageLabel As System.Windows.Forms.Label
    Friend WithEvents HomepageLabel As System.Windows.Forms.LinkLabel
    Friend WithEvents AppNameLabel As System.Windows.Forms.Label
    Friend WithEvents StartButton As System.Windows.Forms.Button
    Friend WithEvents SeparatorLabel As System.Windows.Forms.Label
    Friend WithEvents DownloadProgressBar As WebUpdate.XProgressBar
    Friend WithEvents Speed_Label As System.Windows.Forms.Label
    Friend WithEvents DownloadSize_Label As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents CommentTextBox As System.Windows.Forms.TextBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents File_MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Cancel_MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Tools_MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Options_MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Ignore_MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ResetIgnored_MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenFolder_MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FileProgressBar As WebUpdate.XProgressBar
    Friend WithEvents InstallButton As System.Windows.Forms.Button

End Class
