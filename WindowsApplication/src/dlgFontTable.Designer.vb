<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class dlgFontTable
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.txtCharacters = New System.Windows.Forms.TextBox()
        Me.lblSelectedX = New System.Windows.Forms.Label()
        Me.lblSelectedY = New System.Windows.Forms.Label()
        Me.imgFontTable = New System.Windows.Forms.PictureBox()
        Me.Panel1.SuspendLayout()
        CType(Me.imgFontTable, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.OK_Button)
        Me.Panel1.Controls.Add(Me.txtCharacters)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 413)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(365, 35)
        Me.Panel1.TabIndex = 2
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.OK_Button.Location = New System.Drawing.Point(207, 0)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(146, 23)
        Me.OK_Button.TabIndex = 1
        Me.OK_Button.Text = "&Copy to Clipboard && Close"
        '
        'txtCharacters
        '
        Me.txtCharacters.Location = New System.Drawing.Point(15, 3)
        Me.txtCharacters.Name = "txtCharacters"
        Me.txtCharacters.ReadOnly = True
        Me.txtCharacters.Size = New System.Drawing.Size(186, 20)
        Me.txtCharacters.TabIndex = 0
        '
        'lblSelectedX
        '
        Me.lblSelectedX.AutoSize = True
        Me.lblSelectedX.Location = New System.Drawing.Point(12, 396)
        Me.lblSelectedX.Name = "lblSelectedX"
        Me.lblSelectedX.Size = New System.Drawing.Size(52, 13)
        Me.lblSelectedX.TabIndex = 3
        Me.lblSelectedX.Text = "b7-b4: ----"
        '
        'lblSelectedY
        '
        Me.lblSelectedY.AutoSize = True
        Me.lblSelectedY.Location = New System.Drawing.Point(81, 396)
        Me.lblSelectedY.Name = "lblSelectedY"
        Me.lblSelectedY.Size = New System.Drawing.Size(52, 13)
        Me.lblSelectedY.TabIndex = 4
        Me.lblSelectedY.Text = "b3-b0: ----"
        '
        'imgFontTable
        '
        Me.imgFontTable.Cursor = System.Windows.Forms.Cursors.Hand
        Me.imgFontTable.Dock = System.Windows.Forms.DockStyle.Top
        Me.imgFontTable.Image = Global.WindowsApplication.My.Resources.Resources.lcd_character_table
        Me.imgFontTable.Location = New System.Drawing.Point(0, 0)
        Me.imgFontTable.Name = "imgFontTable"
        Me.imgFontTable.Size = New System.Drawing.Size(365, 393)
        Me.imgFontTable.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.imgFontTable.TabIndex = 1
        Me.imgFontTable.TabStop = False
        '
        'dlgFontTable
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(365, 448)
        Me.Controls.Add(Me.lblSelectedY)
        Me.Controls.Add(Me.lblSelectedX)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.imgFontTable)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "dlgFontTable"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Alphanumerical LCD Characters"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.imgFontTable, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents imgFontTable As System.Windows.Forms.PictureBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents txtCharacters As System.Windows.Forms.TextBox
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents lblSelectedX As System.Windows.Forms.Label
    Friend WithEvents lblSelectedY As System.Windows.Forms.Label
End Class
