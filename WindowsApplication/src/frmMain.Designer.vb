<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.SplitContainer = New System.Windows.Forms.SplitContainer()
        Me.MenuTree = New System.Windows.Forms.TreeView()
        Me.ToolStripMenu = New System.Windows.Forms.ToolStrip()
        Me.btnNew = New System.Windows.Forms.ToolStripButton()
        Me.btnOpen = New System.Windows.Forms.ToolStripButton()
        Me.btnSave = New System.Windows.Forms.ToolStripButton()
        Me.btnSaveAs = New System.Windows.Forms.ToolStripButton()
        Me.btnExit = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.txtNodeCaption = New System.Windows.Forms.ToolStripTextBox()
        Me.btnAddEntry = New System.Windows.Forms.ToolStripButton()
        Me.btnDeleteEntry = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButtonMoveUp = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButtonMoveDown = New System.Windows.Forms.ToolStripButton()
        Me.pnlFunction = New System.Windows.Forms.Panel()
        Me.btnLoadLabelsFromFile = New System.Windows.Forms.Button()
        Me.cmbFunctionLabel = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.nmbrFunctionID = New System.Windows.Forms.NumericUpDown()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.pnlValue = New System.Windows.Forms.Panel()
        Me.CheckBoxEEPROMPreserve = New System.Windows.Forms.CheckBox()
        Me.lblStep = New System.Windows.Forms.Label()
        Me.lblMax = New System.Windows.Forms.Label()
        Me.lblMin = New System.Windows.Forms.Label()
        Me.lblStart = New System.Windows.Forms.Label()
        Me.chkOnOff = New System.Windows.Forms.CheckBox()
        Me.txtValueStep = New System.Windows.Forms.TextBox()
        Me.txtValueMax = New System.Windows.Forms.TextBox()
        Me.txtValueMin = New System.Windows.Forms.TextBox()
        Me.txtValueStart = New System.Windows.Forms.TextBox()
        Me.txtValueVariable = New System.Windows.Forms.TextBox()
        Me.lblVariable = New System.Windows.Forms.Label()
        Me.chkReadOnlyValue = New System.Windows.Forms.CheckBox()
        Me.SelectValueType = New System.Windows.Forms.ComboBox()
        Me.pnlSetup = New System.Windows.Forms.Panel()
        Me.cmbLCDWidth = New System.Windows.Forms.ComboBox()
        Me.txtBitOff = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtBitOn = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtStringEditCharacters = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.cmbLCDBarStyle = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.pnlLink = New System.Windows.Forms.Panel()
        Me.LinkToTree = New System.Windows.Forms.TreeView()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.ToolStripSetup = New System.Windows.Forms.ToolStrip()
        Me.txtEntryCaption = New System.Windows.Forms.ToolStripTextBox()
        Me.SelectEntryType = New System.Windows.Forms.ToolStripComboBox()
        Me.btnSetAsDefault = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnShowFontTable = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButtonShowSourceFiles = New System.Windows.Forms.ToolStripButton()
        Me.btnAbout = New System.Windows.Forms.ToolStripButton()
        Me.OpenFileDialog = New System.Windows.Forms.OpenFileDialog()
        Me.SaveFileDialog = New System.Windows.Forms.SaveFileDialog()
        Me.WebUpdater = New WebUpdate.WebUpdater()
        CType(Me.SplitContainer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer.Panel1.SuspendLayout()
        Me.SplitContainer.Panel2.SuspendLayout()
        Me.SplitContainer.SuspendLayout()
        Me.ToolStripMenu.SuspendLayout()
        Me.pnlFunction.SuspendLayout()
        CType(Me.nmbrFunctionID, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlValue.SuspendLayout()
        Me.pnlSetup.SuspendLayout()
        Me.pnlLink.SuspendLayout()
        Me.ToolStripSetup.SuspendLayout()
        Me.SuspendLayout()
        '
        'SplitContainer
        '
        resources.ApplyResources(Me.SplitContainer, "SplitContainer")
        Me.SplitContainer.Name = "SplitContainer"
        '
        'SplitContainer.Panel1
        '
        Me.SplitContainer.Panel1.Controls.Add(Me.MenuTree)
        Me.SplitContainer.Panel1.Controls.Add(Me.ToolStripMenu)
        '
        'SplitContainer.Panel2
        '
        Me.SplitContainer.Panel2.Controls.Add(Me.pnlFunction)
        Me.SplitContainer.Panel2.Controls.Add(Me.pnlValue)
        Me.SplitContainer.Panel2.Controls.Add(Me.pnlSetup)
        Me.SplitContainer.Panel2.Controls.Add(Me.pnlLink)
        Me.SplitContainer.Panel2.Controls.Add(Me.ToolStripSetup)
        '
        'MenuTree
        '
        Me.MenuTree.AllowDrop = True
        resources.ApplyResources(Me.MenuTree, "MenuTree")
        Me.MenuTree.Name = "MenuTree"
        '
        'ToolStripMenu
        '
        resources.ApplyResources(Me.ToolStripMenu, "ToolStripMenu")
        Me.ToolStripMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnNew, Me.btnOpen, Me.btnSave, Me.btnSaveAs, Me.btnExit, Me.ToolStripSeparator2, Me.txtNodeCaption, Me.btnAddEntry, Me.btnDeleteEntry, Me.ToolStripSeparator1, Me.ToolStripButtonMoveUp, Me.ToolStripButtonMoveDown})
        Me.ToolStripMenu.Name = "ToolStripMenu"
        '
        'btnNew
        '
        Me.btnNew.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnNew.Image = My.Resources.Resources.img1
        resources.ApplyResources(Me.btnNew, "btnNew")
        Me.btnNew.Name = "btnNew"
        '
        'btnOpen
        '
        Me.btnOpen.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnOpen.Image = My.Resources.Resources.img52
        resources.ApplyResources(Me.btnOpen, "btnOpen")
        Me.btnOpen.Name = "btnOpen"
        '
        'btnSave
        '
        Me.btnSave.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnSave.Image = My.Resources.Resources.img22
        resources.ApplyResources(Me.btnSave, "btnSave")
        Me.btnSave.Name = "btnSave"
        '
        'btnSaveAs
        '
        Me.btnSaveAs.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnSaveAs.Image = My.Resources.Resources.img86
        resources.ApplyResources(Me.btnSaveAs, "btnSaveAs")
        Me.btnSaveAs.Name = "btnSaveAs"
        '
        'btnExit
        '
        Me.btnExit.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnExit.Image = My.Resources.Resources.img33
        resources.ApplyResources(Me.btnExit, "btnExit")
        Me.btnExit.Name = "btnExit"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        resources.ApplyResources(Me.ToolStripSeparator2, "ToolStripSeparator2")
        '
        'txtNodeCaption
        '
        Me.txtNodeCaption.ForeColor = System.Drawing.Color.Silver
        Me.txtNodeCaption.Name = "txtNodeCaption"
        resources.ApplyResources(Me.txtNodeCaption, "txtNodeCaption")
        '
        'btnAddEntry
        '
        Me.btnAddEntry.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.btnAddEntry, "btnAddEntry")
        Me.btnAddEntry.Image = My.Resources.Resources.img78
        Me.btnAddEntry.Name = "btnAddEntry"
        '
        'btnDeleteEntry
        '
        Me.btnDeleteEntry.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.btnDeleteEntry, "btnDeleteEntry")
        Me.btnDeleteEntry.Image = My.Resources.Resources.img14
        Me.btnDeleteEntry.Name = "btnDeleteEntry"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        resources.ApplyResources(Me.ToolStripSeparator1, "ToolStripSeparator1")
        '
        'ToolStripButtonMoveUp
        '
        Me.ToolStripButtonMoveUp.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonMoveUp.Image = My.Resources.Resources.arrow_up_2
        resources.ApplyResources(Me.ToolStripButtonMoveUp, "ToolStripButtonMoveUp")
        Me.ToolStripButtonMoveUp.Name = "ToolStripButtonMoveUp"
        '
        'ToolStripButtonMoveDown
        '
        Me.ToolStripButtonMoveDown.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonMoveDown.Image = My.Resources.Resources.arrow_down_2
        resources.ApplyResources(Me.ToolStripButtonMoveDown, "ToolStripButtonMoveDown")
        Me.ToolStripButtonMoveDown.Name = "ToolStripButtonMoveDown"
        '
        'pnlFunction
        '
        Me.pnlFunction.Controls.Add(Me.btnLoadLabelsFromFile)
        Me.pnlFunction.Controls.Add(Me.cmbFunctionLabel)
        Me.pnlFunction.Controls.Add(Me.Label2)
        Me.pnlFunction.Controls.Add(Me.nmbrFunctionID)
        Me.pnlFunction.Controls.Add(Me.Label1)
        resources.ApplyResources(Me.pnlFunction, "pnlFunction")
        Me.pnlFunction.Name = "pnlFunction"
        '
        'btnLoadLabelsFromFile
        '
        resources.ApplyResources(Me.btnLoadLabelsFromFile, "btnLoadLabelsFromFile")
        Me.btnLoadLabelsFromFile.Name = "btnLoadLabelsFromFile"
        Me.btnLoadLabelsFromFile.UseVisualStyleBackColor = True
        '
        'cmbFunctionLabel
        '
        Me.cmbFunctionLabel.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cmbFunctionLabel.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cmbFunctionLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbFunctionLabel.FormattingEnabled = True
        resources.ApplyResources(Me.cmbFunctionLabel, "cmbFunctionLabel")
        Me.cmbFunctionLabel.Name = "cmbFunctionLabel"
        Me.cmbFunctionLabel.Sorted = True
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'nmbrFunctionID
        '
        resources.ApplyResources(Me.nmbrFunctionID, "nmbrFunctionID")
        Me.nmbrFunctionID.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nmbrFunctionID.Minimum = New Decimal(New Integer() {2, 0, 0, 0})
        Me.nmbrFunctionID.Name = "nmbrFunctionID"
        Me.nmbrFunctionID.Value = New Decimal(New Integer() {2, 0, 0, 0})
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'pnlValue
        '
        Me.pnlValue.Controls.Add(Me.CheckBoxEEPROMPreserve)
        Me.pnlValue.Controls.Add(Me.lblStep)
        Me.pnlValue.Controls.Add(Me.lblMax)
        Me.pnlValue.Controls.Add(Me.lblMin)
        Me.pnlValue.Controls.Add(Me.lblStart)
        Me.pnlValue.Controls.Add(Me.chkOnOff)
        Me.pnlValue.Controls.Add(Me.txtValueStep)
        Me.pnlValue.Controls.Add(Me.txtValueMax)
        Me.pnlValue.Controls.Add(Me.txtValueMin)
        Me.pnlValue.Controls.Add(Me.txtValueStart)
        Me.pnlValue.Controls.Add(Me.txtValueVariable)
        Me.pnlValue.Controls.Add(Me.lblVariable)
        Me.pnlValue.Controls.Add(Me.chkReadOnlyValue)
        Me.pnlValue.Controls.Add(Me.SelectValueType)
        resources.ApplyResources(Me.pnlValue, "pnlValue")
        Me.pnlValue.Name = "pnlValue"
        '
        'CheckBoxEEPROMPreserve
        '
        resources.ApplyResources(Me.CheckBoxEEPROMPreserve, "CheckBoxEEPROMPreserve")
        Me.CheckBoxEEPROMPreserve.Name = "CheckBoxEEPROMPreserve"
        Me.CheckBoxEEPROMPreserve.UseVisualStyleBackColor = True
        '
        'lblStep
        '
        resources.ApplyResources(Me.lblStep, "lblStep")
        Me.lblStep.Name = "lblStep"
        '
        'lblMax
        '
        resources.ApplyResources(Me.lblMax, "lblMax")
        Me.lblMax.Name = "lblMax"
        '
        'lblMin
        '
        resources.ApplyResources(Me.lblMin, "lblMin")
        Me.lblMin.Name = "lblMin"
        '
        'lblStart
        '
        resources.ApplyResources(Me.lblStart, "lblStart")
        Me.lblStart.Name = "lblStart"
        '
        'chkOnOff
        '
        resources.ApplyResources(Me.chkOnOff, "chkOnOff")
        Me.chkOnOff.Name = "chkOnOff"
        Me.chkOnOff.UseVisualStyleBackColor = True
        '
        'txtValueStep
        '
        Me.txtValueStep.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me.txtValueStep, "txtValueStep")
        Me.txtValueStep.Name = "txtValueStep"
        '
        'txtValueMax
        '
        Me.txtValueMax.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me.txtValueMax, "txtValueMax")
        Me.txtValueMax.Name = "txtValueMax"
        '
        'txtValueMin
        '
        Me.txtValueMin.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me.txtValueMin, "txtValueMin")
        Me.txtValueMin.Name = "txtValueMin"
        '
        'txtValueStart
        '
        Me.txtValueStart.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me.txtValueStart, "txtValueStart")
        Me.txtValueStart.Name = "txtValueStart"
        '
        'txtValueVariable
        '
        Me.txtValueVariable.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.txtValueVariable.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource
        resources.ApplyResources(Me.txtValueVariable, "txtValueVariable")
        Me.txtValueVariable.Name = "txtValueVariable"
        '
        'lblVariable
        '
        resources.ApplyResources(Me.lblVariable, "lblVariable")
        Me.lblVariable.Name = "lblVariable"
        '
        'chkReadOnlyValue
        '
        resources.ApplyResources(Me.chkReadOnlyValue, "chkReadOnlyValue")
        Me.chkReadOnlyValue.Name = "chkReadOnlyValue"
        Me.chkReadOnlyValue.UseVisualStyleBackColor = True
        '
        'SelectValueType
        '
        Me.SelectValueType.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.SelectValueType.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.SelectValueType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SelectValueType.FormattingEnabled = True
        Me.SelectValueType.Items.AddRange(New Object() {resources.GetString("SelectValueType.Items"), resources.GetString("SelectValueType.Items1"), resources.GetString("SelectValueType.Items2"), resources.GetString("SelectValueType.Items3"), resources.GetString("SelectValueType.Items4"), resources.GetString("SelectValueType.Items5"), resources.GetString("SelectValueType.Items6"), resources.GetString("SelectValueType.Items7"), resources.GetString("SelectValueType.Items8")})
        resources.ApplyResources(Me.SelectValueType, "SelectValueType")
        Me.SelectValueType.Name = "SelectValueType"
        '
        'pnlSetup
        '
        Me.pnlSetup.Controls.Add(Me.cmbLCDWidth)
        Me.pnlSetup.Controls.Add(Me.txtBitOff)
        Me.pnlSetup.Controls.Add(Me.Label7)
        Me.pnlSetup.Controls.Add(Me.txtBitOn)
        Me.pnlSetup.Controls.Add(Me.Label6)
        Me.pnlSetup.Controls.Add(Me.txtStringEditCharacters)
        Me.pnlSetup.Controls.Add(Me.Label5)
        Me.pnlSetup.Controls.Add(Me.cmbLCDBarStyle)
        Me.pnlSetup.Controls.Add(Me.Label4)
        Me.pnlSetup.Controls.Add(Me.Label3)
        resources.ApplyResources(Me.pnlSetup, "pnlSetup")
        Me.pnlSetup.Name = "pnlSetup"
        '
        'cmbLCDWidth
        '
        Me.cmbLCDWidth.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cmbLCDWidth.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cmbLCDWidth.FormattingEnabled = True
        Me.cmbLCDWidth.Items.AddRange(New Object() {resources.GetString("cmbLCDWidth.Items"), resources.GetString("cmbLCDWidth.Items1"), resources.GetString("cmbLCDWidth.Items2"), resources.GetString("cmbLCDWidth.Items3"), resources.GetString("cmbLCDWidth.Items4"), resources.GetString("cmbLCDWidth.Items5")})
        resources.ApplyResources(Me.cmbLCDWidth, "cmbLCDWidth")
        Me.cmbLCDWidth.Name = "cmbLCDWidth"
        '
        'txtBitOff
        '
        resources.ApplyResources(Me.txtBitOff, "txtBitOff")
        Me.txtBitOff.Name = "txtBitOff"
        '
        'Label7
        '
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.Name = "Label7"
        '
        'txtBitOn
        '
        resources.ApplyResources(Me.txtBitOn, "txtBitOn")
        Me.txtBitOn.Name = "txtBitOn"
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Name = "Label6"
        '
        'txtStringEditCharacters
        '
        resources.ApplyResources(Me.txtStringEditCharacters, "txtStringEditCharacters")
        Me.txtStringEditCharacters.Name = "txtStringEditCharacters"
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        '
        'cmbLCDBarStyle
        '
        Me.cmbLCDBarStyle.FormattingEnabled = True
        Me.cmbLCDBarStyle.Items.AddRange(New Object() {resources.GetString("cmbLCDBarStyle.Items"), resources.GetString("cmbLCDBarStyle.Items1"), resources.GetString("cmbLCDBarStyle.Items2"), resources.GetString("cmbLCDBarStyle.Items3"), resources.GetString("cmbLCDBarStyle.Items4")})
        resources.ApplyResources(Me.cmbLCDBarStyle, "cmbLCDBarStyle")
        Me.cmbLCDBarStyle.Name = "cmbLCDBarStyle"
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'pnlLink
        '
        Me.pnlLink.Controls.Add(Me.LinkToTree)
        resources.ApplyResources(Me.pnlLink, "pnlLink")
        Me.pnlLink.Name = "pnlLink"
        '
        'LinkToTree
        '
        resources.ApplyResources(Me.LinkToTree, "LinkToTree")
        Me.LinkToTree.ImageList = Me.ImageList1
        Me.LinkToTree.ItemHeight = 20
        Me.LinkToTree.Name = "LinkToTree"
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "empty.png")
        Me.ImageList1.Images.SetKeyName(1, "emblem-default.ico")
        '
        'ToolStripSetup
        '
        resources.ApplyResources(Me.ToolStripSetup, "ToolStripSetup")
        Me.ToolStripSetup.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.txtEntryCaption, Me.SelectEntryType, Me.btnSetAsDefault, Me.ToolStripSeparator3, Me.btnShowFontTable, Me.ToolStripButtonShowSourceFiles, Me.btnAbout})
        Me.ToolStripSetup.Name = "ToolStripSetup"
        '
        'txtEntryCaption
        '
        resources.ApplyResources(Me.txtEntryCaption, "txtEntryCaption")
        Me.txtEntryCaption.Name = "txtEntryCaption"
        '
        'SelectEntryType
        '
        Me.SelectEntryType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SelectEntryType.DropDownWidth = 50
        Me.SelectEntryType.Items.AddRange(New Object() {resources.GetString("SelectEntryType.Items"), resources.GetString("SelectEntryType.Items1"), resources.GetString("SelectEntryType.Items2"), resources.GetString("SelectEntryType.Items3"), resources.GetString("SelectEntryType.Items4")})
        Me.SelectEntryType.Name = "SelectEntryType"
        resources.ApplyResources(Me.SelectEntryType, "SelectEntryType")
        '
        'btnSetAsDefault
        '
        Me.btnSetAsDefault.CheckOnClick = True
        Me.btnSetAsDefault.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        resources.ApplyResources(Me.btnSetAsDefault, "btnSetAsDefault")
        Me.btnSetAsDefault.Name = "btnSetAsDefault"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        resources.ApplyResources(Me.ToolStripSeparator3, "ToolStripSeparator3")
        '
        'btnShowFontTable
        '
        Me.btnShowFontTable.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnShowFontTable.Image = My.Resources.Resources.img23
        resources.ApplyResources(Me.btnShowFontTable, "btnShowFontTable")
        Me.btnShowFontTable.Name = "btnShowFontTable"
        '
        'ToolStripButtonShowSourceFiles
        '
        Me.ToolStripButtonShowSourceFiles.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.ToolStripButtonShowSourceFiles, "ToolStripButtonShowSourceFiles")
        Me.ToolStripButtonShowSourceFiles.Name = "ToolStripButtonShowSourceFiles"
        '
        'btnAbout
        '
        Me.btnAbout.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.btnAbout, "btnAbout")
        Me.btnAbout.Name = "btnAbout"
        '
        'OpenFileDialog
        '
        Me.OpenFileDialog.DefaultExt = "inc"
        Me.OpenFileDialog.FileName = "menu_data.inc"
        resources.ApplyResources(Me.OpenFileDialog, "OpenFileDialog")
        Me.OpenFileDialog.RestoreDirectory = True
        '
        'SaveFileDialog
        '
        Me.SaveFileDialog.DefaultExt = "inc"
        Me.SaveFileDialog.FileName = "menu_data.inc"
        resources.ApplyResources(Me.SaveFileDialog, "SaveFileDialog")
        Me.SaveFileDialog.RestoreDirectory = True
        '
        'WebUpdater
        '
        Me.WebUpdater.Delay = 0
        Me.WebUpdater.Homepage = "http://wiki.menu-tool.example/index.php/Simple_LCD_Menu_Main_Page"
        Me.WebUpdater.Interval = WebUpdate.WebUpdater.UpdateInterval.EveryProgramStart
        Me.WebUpdater.Messages = CType(resources.GetObject("WebUpdater.Messages"), WebUpdate.UpdateMessages)
        Me.WebUpdater.ParentForm = Me
        Me.WebUpdater.ShowReleaseComment = True
        Me.WebUpdater.UpdateURL = "http://downloads.menu-tool.example/lcd_menu/updates.xml"
        '
        'frmMain
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.SplitContainer)
        Me.Name = "frmMain"
        Me.SplitContainer.Panel1.ResumeLayout(False)
        Me.SplitContainer.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer.ResumeLayout(False)
        Me.ToolStripMenu.ResumeLayout(False)
        Me.ToolStripMenu.PerformLayout()
        Me.pnlFunction.ResumeLayout(False)
        Me.pnlFunction.PerformLayout()
        CType(Me.nmbrFunctionID, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlValue.ResumeLayout(False)
        Me.pnlValue.PerformLayout()
        Me.pnlSetup.ResumeLayout(False)
        Me.pnlSetup.PerformLayout()
        Me.pnlLink.ResumeLayout(False)
        Me.ToolStripSetup.ResumeLayout(False)
        Me.ToolStripSetup.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents SplitContainer As System.Windows.Forms.SplitContainer
    Friend WithEvents MenuTree As System.Windows.Forms.TreeView
    Friend WithEvents ToolStripMenu As System.Windows.Forms.ToolStrip
    Friend WithEvents btnAddEntry As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnDeleteEntry As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnNew As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnOpen As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnSave As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnExit As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents pnlSetup As System.Windows.Forms.Panel
    Friend WithEvents txtBitOff As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtBitOn As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtStringEditCharacters As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents cmbLCDBarStyle As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents pnlValue As System.Windows.Forms.Panel
    Friend WithEvents SelectValueType As System.Windows.Forms.ComboBox
    Friend WithEvents pnlLink As System.Windows.Forms.Panel
    Friend WithEvents LinkToTree As System.Windows.Forms.TreeView
    Friend WithEvents ToolStripSetup As System.Windows.Forms.ToolStrip
    Friend WithEvents txtEntryCaption As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents SelectEntryType As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents txtNodeCaption As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents btnSetAsDefault As System.Windows.Forms.ToolStripButton
    Friend WithEvents chkReadOnlyValue As System.Windows.Forms.CheckBox
    Friend WithEvents OpenFileDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents SaveFileDialog As System.Windows.Forms.SaveFileDialog
    Friend WithEvents txtValueVariable As System.Windows.Forms.TextBox
    Friend WithEvents lblVariable As System.Windows.Forms.Label
    Friend WithEvents pnlFunction As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents nmbrFunctionID As System.Windows.Forms.NumericUpDown
    Friend WithEvents btnShowFontTable As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnSaveAs As System.Windows.Forms.ToolStripButton
    Friend WithEvents lblStep As System.Windows.Forms.Label
    Friend WithEvents lblMax As System.Windows.Forms.Label
    Friend WithEvents lblMin As System.Windows.Forms.Label
    Friend WithEvents lblStart As System.Windows.Forms.Label
    Friend WithEvents chkOnOff As System.Windows.Forms.CheckBox
    Friend WithEvents txtValueStep As System.Windows.Forms.TextBox
    Friend WithEvents txtValueMax As System.Windows.Forms.TextBox
    Friend WithEvents txtValueMin As System.Windows.Forms.TextBox
    Friend WithEvents txtValueStart As System.Windows.Forms.TextBox
    Friend WithEvents btnAbout As System.Windows.Forms.ToolStripButton
    Friend WithEvents cmbLCDWidth As System.Windows.Forms.ComboBox
    Friend WithEvents btnLoadLabelsFromFile As System.Windows.Forms.Button
    Friend WithEvents cmbFunctionLabel As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ToolStripButtonShowSourceFiles As System.Windows.Forms.ToolStripButton
    Friend WithEvents WebUpdater As WebUpdate.WebUpdater
    Friend WithEvents CheckBoxEEPROMPreserve As System.Windows.Forms.CheckBox
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButtonMoveUp As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButtonMoveDown As System.Windows.Forms.ToolStripButton
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList

End Class
