' UI tests that drive the LCD menu designer's main window through its real controls inside Ui.Run.
' Helpers build menus by selecting tree nodes, typing into boxes and clicking toolbar buttons.
' Dialogs and message boxes are answered by Ui responders registered before the click that shows
' them. Window tests share frmMain's default instance, so each starts with btnNew or reuses the
' shown window, and ExitClosesTheMainWindow relies on MainForm handing out a fresh instance
' afterwards. Saved files are checked line by line for the constants and Data rows the designer
' writes.
Imports System.IO
Imports WindowsApplication

''' <summary>
''' The main window's jobs, driven through its own controls and handlers on the default instance
''' that frmMain's code reaches.
''' </summary>
Public Class MenuDesignerTests

    ''' <summary>
    ''' The default instance, shown the way the program shows it; a new one after Exit.
    ''' </summary>
    Private Shared Function MainForm() As frmMain
        ' My.Forms returns the stored default instance and creates a new one once that one is
        ' disposed.
        Dim f As frmMain = Global.WindowsApplication.My.MyProject.Forms.frmMain
        If Not f.Visible Then
            ' The search at start has tests of its own.
            f.WebUpdater.Interval = WebUpdate.WebUpdater.UpdateInterval.Never
            f.Show()
        End If
        Return f
    End Function

    ''' <summary>
    ''' A new menu on the shown main window.
    ''' </summary>
    Private Shared Function NewMenu() As frmMain
        Dim f As frmMain = MainForm()
        ' btnNew discards whatever an earlier test left in the shared window and leaves only the
        ' Menu Settings root.
        f.btnNew.PerformClick()
        Return f
    End Function

    ''' <summary>
    ''' Adds an entry with caption below the selected one, as the toolbar does, and selects it.
    ''' </summary>
    Private Shared Function AddEntry(ByVal f As frmMain, ByVal caption As String) As TreeNode
        ' The caption must be in the box before the click, since btnAddEntry takes the new entry's
        ' text from it.
        f.txtNodeCaption.Text = caption
        f.btnAddEntry.PerformClick()
        ' After the click the parent is still selected, so the new entry is its last child;
        ' because AddEntry then selects it, callers reselect the root before adding a sibling.
        Dim added As TreeNode = f.MenuTree.SelectedNode.Nodes(f.MenuTree.SelectedNode.Nodes.Count - 1)
        f.MenuTree.SelectedNode = added
        Return added
    End Function

    ''' <summary>
    ''' Makes the selected entry a value of type valueType with start, min, max and step.
    ''' </summary>
    Private Shared Sub SetValue(ByVal f As frmMain, ByVal valueType As String, ByVal start As String, Optional ByVal min As String = "", Optional ByVal max As String = "", Optional ByVal stepText As String = "")
        ' The entry type is set first so that the value boxes belong to a value entry; limits that
        ' are not given stay empty strings.
        f.SelectEntryType.SelectedItem = "Value"
        f.SelectValueType.SelectedItem = valueType
        f.txtValueStart.Text = start
        f.txtValueMin.Text = min
        f.txtValueMax.Text = max
        f.txtValueStep.Text = stepText
    End Sub

    Private Shared Function TempFolder() As String
        ' The "N" format gives 32 hex digits without hyphens, so every call makes a new folder;
        ' the folders are not removed afterwards.
        Dim folder As String = Path.Combine(Path.GetTempPath(), "menu-test-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    ''' <summary>
    ''' Saves through Save, declines the offer to copy the source files; the file's lines.
    ''' </summary>
    Private Shared Function SaveLines(ByVal f As frmMain, Optional ByVal fileName As String = Nothing) As String()
        If fileName Is Nothing Then
            fileName = Path.Combine(TempFolder(), "menu.bas")
        End If
        ' Registered before Save because Save shows its copy offer as a modal box; offer() returns
        ' that box's text once it has shown, and Nothing before.
        Dim offer As Func(Of String) = Ui.AnswerMessageBox(DialogResult.No)
        f.Save(fileName)
        Assert.True(Ui.WaitFor(Function() offer() IsNot Nothing))
        Return File.ReadAllLines(fileName)
    End Function

    <Fact>
    Public Sub StartShowsMenuSettingsWithWidth16()
        Ui.Run(Sub()
                   Dim f As frmMain = NewMenu()
                   Assert.Equal("Menu Settings", f.MenuTree.Nodes(0).Text)
                   Assert.Same(f.MenuTree.Nodes(0), f.MenuTree.SelectedNode)
                   Assert.True(f.pnlSetup.Visible)
                   Assert.Equal("16", f.cmbLCDWidth.Text)
                   Assert.Equal(1, f.cmbLCDBarStyle.SelectedIndex)
                   ' The title joins the program title, its version and "New Menu" for an unsaved
                   ' menu.
                   Assert.Equal("LCD Menu Designer 1.0.0.0 - New Menu", f.Text)
               End Sub)
    End Sub

    ''' <summary>
    ''' A menu with a byte value, a string value, a function and a sub menu with a back entry.
    ''' </summary>
    Private Shared Function SampleMenu() As frmMain
        Dim f As frmMain = NewMenu()
        AddEntry(f, "Settings")
        ' Settings is still selected after the first AddEntry, so Back becomes its child.
        AddEntry(f, "Back")
        f.SelectEntryType.SelectedItem = "Back"
        f.MenuTree.SelectedNode = f.MenuTree.Nodes(0)
        AddEntry(f, "Brightness")
        ' None of these texts fits a byte as typed; after a save and an Open, the entry shows
        ' start 255, min 5 and max 13.
        SetValue(f, "Byte", "300", "-5", "12.6", "abc")
        ' Only this entry keeps its value in EEPROM, which adds the preserve flag to its Data row.
        f.CheckBoxEEPROMPreserve.Checked = True
        f.txtValueVariable.Text = "Light"
        f.MenuTree.SelectedNode = f.MenuTree.Nodes(0)
        AddEntry(f, "Name")
        SetValue(f, "String", "Box")
        f.MenuTree.SelectedNode = f.MenuTree.Nodes(0)
        ' Run is added last and stays selected when SampleMenu returns, which
        ' EntryTypesReachTheSavedFile relies on.
        AddEntry(f, "Run")
        f.SelectEntryType.SelectedItem = "Function"
        f.nmbrFunctionID.Value = 7
        f.cmbFunctionLabel.Text = "Do_it"
        Return f
    End Function

    <Fact>
    Public Sub SettingsReachTheSavedFile()
        Ui.Run(Sub()
                   Dim f As frmMain = SampleMenu()
                   f.MenuTree.SelectedNode = f.MenuTree.Nodes(0)
                   f.cmbLCDWidth.SelectedItem = "20"
                   ' The bar style is chosen by index, and the saved constant carries that index,
                   ' 3.
                   f.cmbLCDBarStyle.SelectedIndex = 3
                   f.txtBitOn.Text = "Yes"
                   f.txtBitOff.Text = "No"
                   f.txtStringEditCharacters.Text = "AB12"
                   Dim lines As String() = SaveLines(f)
                   ' Lines three to six must hold the four settings in this order, with bit off
                   ' before bit on.
                   Assert.Equal({"Const Lcd_width = 20", "Const Lcd_bar_style = 3", "Const Lcd_bit_display_off = ""No""", "Const Lcd_bit_display_on = ""Yes"""}, lines.Skip(2).Take(4))
                   Assert.Contains("   Data ""AB12""", lines)
                   ' The root panel shows the stored settings again.
                   f.MenuTree.SelectedNode = f.MenuTree.Nodes(0).Nodes(0)
                   f.MenuTree.SelectedNode = f.MenuTree.Nodes(0)
                   Assert.Equal(3, f.cmbLCDBarStyle.SelectedIndex)
                   Assert.Equal("20", f.cmbLCDWidth.Text)
               End Sub)
    End Sub

    <Fact>
    Public Sub EntriesAreAddedDeletedMovedDraggedAndRenamed()
        Ui.Run(Sub()
                   Dim f As frmMain = NewMenu()
                   Dim first As TreeNode = AddEntry(f, "A")
                   Assert.Equal("Entry 2", f.txtNodeCaption.Text)
                   For Each caption As String In {"B", "C"}
                       ' AddEntry leaves A selected, so the root is reselected to make B and C
                       ' siblings of A.
                       f.MenuTree.SelectedNode = f.MenuTree.Nodes(0)
                       AddEntry(f, caption)
                   Next
                   Dim entries As TreeNodeCollection = f.MenuTree.Nodes(0).Nodes
                   ' IsDefault is read late-bound through CObj; the first entry added becomes the
                   ' default.
                   Assert.True(CObj(first).IsDefault)
                   Assert.False(CObj(entries(1)).IsDefault)
                   ' C, the last entry added, is still selected, so A, B, C becomes A, C, B.
                   f.ToolStripButtonMoveUp.PerformClick()
                   Assert.Equal({"A", "C", "B"}, entries.Cast(Of TreeNode).Select(Function(n) n.Text))
                   f.ToolStripButtonMoveDown.PerformClick()
                   ' The first MoveDown puts C back at the end; the second changes nothing, since
                   ' C is already last.
                   f.ToolStripButtonMoveDown.PerformClick()
                   Assert.Equal({"A", "B", "C"}, entries.Cast(Of TreeNode).Select(Function(n) n.Text))
                   f.MenuTree.SelectedNode = entries(1)
                   f.btnDeleteEntry.PerformClick()
                   Assert.Equal({"A", "C"}, entries.Cast(Of TreeNode).Select(Function(n) n.Text))
                   Assert.Equal("Entry 2", f.txtNodeCaption.Text)
                   ' Drag C onto A: A takes it as a child and becomes a link to it.
                   Dim dragged As TreeNode = entries(1)
                   Dim data As New DataObject(dragged)
                   ' DragEventArgs carries screen coordinates, so a point 2 pixels inside A's
                   ' bounds is converted with PointToScreen.
                   Dim over As Point = f.MenuTree.PointToScreen(New Point(first.Bounds.X + 2, first.Bounds.Y + 2))
                   Dim overArgs As New DragEventArgs(data, 0, over.X, over.Y, DragDropEffects.Move, DragDropEffects.None)
                   ' Ui.Invoke calls the form's private handler by name; DragOver decides Effect,
                   ' which starts as None.
                   Ui.Invoke(f, "TreeView_DragOver", f.MenuTree, overArgs)
                   Assert.Equal(DragDropEffects.Move, overArgs.Effect)
                   Ui.Invoke(f, "TreeView_DragDrop", f.MenuTree, New DragEventArgs(data, 0, over.X, over.Y, DragDropEffects.Move, DragDropEffects.Move))
                   Assert.Same(first, dragged.Parent)
                   Assert.Equal("MenuLink", CObj(first).EntryType.ToString())
                   ' Dropping A into its own child is refused.
                   Dim inside As Point = f.MenuTree.PointToScreen(New Point(dragged.Bounds.X + 2, dragged.Bounds.Y + 2))
                   Dim refused As New DragEventArgs(New DataObject(first), 0, inside.X, inside.Y, DragDropEffects.Move, DragDropEffects.None)
                   Ui.Invoke(f, "TreeView_DragOver", f.MenuTree, refused)
                   Assert.Equal(DragDropEffects.None, refused.Effect)
                   ' Rename through the caption box.
                   f.MenuTree.SelectedNode = dragged
                   f.txtEntryCaption.Text = "Contrast"
                   ' The caption is taken over only when the box is left, so Leave is invoked
                   ' directly instead of moving focus.
                   Ui.Invoke(f, "txtEntryCaption_Leave", f.txtEntryCaption, EventArgs.Empty)
                   Assert.Equal("Contrast", dragged.Text)
               End Sub)
    End Sub

    <Fact>
    Public Sub DeletingTheDefaultOrALinkDestinationKeepsTheMenuWhole()
        Ui.Run(Sub()
                   Dim f As frmMain = NewMenu()
                   Dim first As TreeNode = AddEntry(f, "A")
                   For Each caption As String In {"B", "C", "Jump"}
                       f.MenuTree.SelectedNode = f.MenuTree.Nodes(0)
                       AddEntry(f, caption)
                   Next
                   ' Jump links to C; then C and the default A are deleted.
                   f.LinkToTree.SelectedNode = f.LinkToTree.Nodes(2)
                   ' The third entry under the root is C.
                   f.MenuTree.SelectedNode = f.MenuTree.Nodes(0).Nodes(2)
                   f.btnDeleteEntry.PerformClick()
                   f.MenuTree.SelectedNode = first
                   ' A is both the first entry and the default, so deleting it must pass the
                   ' default on.
                   f.btnDeleteEntry.PerformClick()
                   Dim lines As String() = SaveLines(f)
                   ' B, now first, is the default and the link's destination.
                   Assert.Contains("Const Menu_default_entry = 1", lines)
                   ' Jump's Data row, cut at the apostrophe where its trailing comment starts,
                   ' must end with B's number 1.
                   Assert.EndsWith(", 1", lines.Single(Function(l) l.StartsWith("   Data Menu_link") AndAlso l.EndsWith(", Jump")).Split("'"c)(0).TrimEnd())
               End Sub)
    End Sub

    <Fact>
    Public Sub FunctionsGetIDsNoOtherFunctionHas()
        Ui.Run(Sub()
                   Dim f As frmMain = NewMenu()
                   Dim functions As New List(Of TreeNode)
                   For Each caption As String In {"A", "B", "C"}
                       f.MenuTree.SelectedNode = f.MenuTree.Nodes(0)
                       functions.Add(AddEntry(f, caption))
                       ' A stops being a function before C becomes one.
                       If caption = "C" Then
                           f.MenuTree.SelectedNode = functions(0)
                           f.SelectEntryType.SelectedItem = "Value"
                           f.MenuTree.SelectedNode = functions(2)
                       End If
                       ' For A and B this changes the entry AddEntry just selected; for C the
                       ' selection was moved back to it above.
                       f.SelectEntryType.SelectedItem = "Function"
                   Next
                   ' C gets its ID after A has given one up, and that ID must still differ from
                   ' B's; ChildID is read late-bound.
                   Assert.NotEqual(CObj(functions(1)).ChildID, CObj(functions(2)).ChildID)
               End Sub)
    End Sub

    <Fact>
    Public Sub EntryTypesReachTheSavedFile()
        Ui.Run(Sub()
                   Dim f As frmMain = SampleMenu()
                   ' Back is refused at the top level; Exit and a read-only integer go below Settings.
                   f.SelectEntryType.SelectedItem = "Back"
                   ' Back directly under the root is refused, and the type box falls back to Link.
                   Assert.Equal("Link", f.SelectEntryType.SelectedItem)
                   ' Run is made a function with ID 7 again after the refused choice.
                   f.SelectEntryType.SelectedItem = "Function"
                   f.nmbrFunctionID.Value = 7
                   ' Settings is selected before each add, so Leave and Speed both become its
                   ' children.
                   f.MenuTree.SelectedNode = f.MenuTree.Nodes(0).Nodes(0)
                   AddEntry(f, "Leave")
                   f.SelectEntryType.SelectedItem = "Exit"
                   f.MenuTree.SelectedNode = f.MenuTree.Nodes(0).Nodes(0)
                   AddEntry(f, "Speed")
                   ' Start and min lie below -32768; the saved row holds -32768 and 0, never
                   ' -40000.
                   SetValue(f, "Integer", "-40000", "-40000", "10", "1")
                   f.chkReadOnlyValue.Checked = True
                   Assert.False(f.txtValueStart.Enabled)
                   ' Speed becomes the default, which the file records as entry 4.
                   f.btnSetAsDefault.PerformClick()
                   ' A leaf link whose destination is picked in the link tree: Back then links to Run.
                   f.MenuTree.SelectedNode = f.MenuTree.Nodes(0)
                   AddEntry(f, "Jump")
                   ' The second-to-last node of the link tree becomes Jump's destination.
                   f.LinkToTree.SelectedNode = f.LinkToTree.Nodes(f.LinkToTree.Nodes.Count - 2)
                   Dim lines As String() = SaveLines(f)
                   ' Finds the single Data line of one kind whose caption ends it and drops the
                   ' trailing comment; Single fails the test when no line or several lines match.
                   Dim Row = Function(kind As String, text As String) lines.Single(Function(l) l.StartsWith("   Data " & kind) AndAlso l.EndsWith(", " & text)).Split("'"c)(0).TrimEnd()
                   Assert.Equal("   Data Menu_link, 0, 8, 5, 2", Row("Menu_link", "Settings"))
                   Assert.Equal("   Data Menu_link, 5, 4, 3, 1", Row("Menu_link", "{127} Back"))
                   Assert.Equal("   Data Menu_exit, 6, 2, 4, 0", Row("Menu_exit", "{127} Exit"))
                   Assert.Equal("   Data Menu_function, 3, 6, 8, 7", Row("Menu_function", "Run"))
                   Assert.Equal("   Data Menu_link, 4, 7, 1, 7", Row("Menu_link", "Jump"))
                   Assert.Contains("Const Menu_default_entry = 4", lines)
                   Assert.Contains("Const Menu_eeprom_size = 2", lines)
                   Assert.Equal("   Data Menu_value_byte + Menu_value_flag_eeprom_preserve, 1, 1, 5, 13, 255", Row("Menu_value_", "Brightness"))
                   ' A read-only value adds ", read only" to the caption at the end of its row.
                   Assert.Equal("   Data Menu_value_integer, 1, 0%, -32768%, 10%", Row("Menu_value_", "Speed, read only"))
                   Assert.Equal("   Data Menu_value_string, 1, 1, ""Box""", Row("Menu_value_", "Name"))
                   Assert.Contains("   Menu_value_varpointer(1) = Varptr(Light)                 ' Brightness, entry: 5, value: 1", lines)
               End Sub)
    End Sub

    <Fact>
    Public Sub SaveAsOffersTheSourceFilesOnce()
        Ui.Run(Sub()
                   Dim f As frmMain = SampleMenu()
                   Dim folder As String = TempFolder()
                   ' The save dialog is answered with house.bas in a new folder that holds none of
                   ' the source files.
                   Ui.AnswerFileDialog(f.SaveFileDialog, Path.Combine(folder, "house.bas"))
                   Dim offer As Func(Of String) = Ui.AnswerMessageBox(DialogResult.Yes)
                   f.btnSaveAs.PerformClick()
                   ' Answering Yes copies menu.inc, lcd_bar.inc and tickers.inc next to the saved
                   ' file.
                   Assert.StartsWith("The menu source files (menu.inc, lcd_bar.inc, tickers.inc) could not be found", offer())
                   Assert.EndsWith(" - house.bas", f.Text)
                   ' The ###DESIGNER### line marks designer data; Open refuses a file without it,
                   ' as the end of OpenBringsTheMenuBackAndRefusesOtherFiles shows.
                   Assert.Contains("###DESIGNER###", File.ReadAllLines(Path.Combine(folder, "house.bas")))
                   For Each source As String In {"menu.inc", "tickers.inc", "lcd_bar.inc"}
                       ' Each copy must match, byte for byte, the file in menu_src beside the test
                       ' binaries.
                       Assert.Equal(File.ReadAllBytes(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "menu_src", source)), File.ReadAllBytes(Path.Combine(folder, source)))
                   Next
                   ' The copies are the same version now, so Save asks no more.
                   Dim asked As Boolean = False
                   ' Answers No to any message box that opens; the timer is stopped after Save so
                   ' it cannot catch a later box.
                   Dim watch As System.Windows.Forms.Timer = Ui.WhenOpens("MessageBoxForm", Sub(m)
                                                                                              asked = True
                                                                                              m.DialogResult = DialogResult.No
                                                                                          End Sub)
                   f.btnSave.PerformClick()
                   watch.Stop()
                   Assert.False(asked)
               End Sub)
    End Sub

    <Fact>
    Public Sub OpenBringsTheMenuBackAndRefusesOtherFiles()
        Ui.Run(Sub()
                   Dim f As frmMain = SampleMenu()
                   ' An entry added under the first one after the others: the first save renumbers them.
                   f.MenuTree.SelectedNode = f.MenuTree.Nodes(0).Nodes(0)
                   AddEntry(f, "Up")
                   f.SelectEntryType.SelectedItem = "Back"
                   ' With Up under Settings, the root's children are Settings, Brightness, Name
                   ' and Run, so index 3 is Run.
                   f.MenuTree.SelectedNode = f.MenuTree.Nodes(0).Nodes(3)
                   f.btnSetAsDefault.PerformClick()
                   f.MenuTree.SelectedNode = f.MenuTree.Nodes(0)
                   f.cmbLCDWidth.SelectedItem = "20"
                   f.cmbLCDBarStyle.SelectedIndex = 3
                   f.txtBitOn.Text = "Ein"
                   f.txtBitOff.Text = "Aus"
                   Dim fileName As String = Path.Combine(TempFolder(), "menu.bas")
                   SaveLines(f, fileName)
                   ' btnNew clears the window, so everything checked below must come from the
                   ' file.
                   f.btnNew.PerformClick()
                   Ui.AnswerFileDialog(f.OpenFileDialog, fileName)
                   f.btnOpen.PerformClick()
                   ' The root panel shows the file's settings at once.
                   Assert.Same(f.MenuTree.Nodes(0), f.MenuTree.SelectedNode)
                   ' The bar style is compared as its index in text form.
                   Assert.Equal({"20", "3", "Ein", "Aus"}, {f.cmbLCDWidth.Text, CStr(f.cmbLCDBarStyle.SelectedIndex), f.txtBitOn.Text, f.txtBitOff.Text})
                   Dim entries As TreeNodeCollection = f.MenuTree.Nodes(0).Nodes
                   Assert.Equal({"Settings", "Brightness", "Name", "Run"}, entries.Cast(Of TreeNode).Select(Function(n) n.Text))
                   ' After the reopen, Settings' first child is a Back entry shown with the {127}
                   ' prefix.
                   Assert.Equal("{127} Back", entries(0).Nodes(0).Text)
                   Assert.Equal("MenuBack", CObj(entries(0).Nodes(0)).EntryType.ToString())
                   Assert.True(CObj(entries(3)).IsDefault)
                   ' " - menu.bas" is 11 characters, so only the end of the title is compared.
                   Assert.Equal(" - menu.bas", f.Text.Substring(f.Text.Length - 11))
                   f.MenuTree.SelectedNode = entries(1)
                   ' Brightness comes back with the values it was saved with, not the texts
                   ' SampleMenu typed.
                   Assert.Equal({"Value", "Byte", "255", "5", "13", "Light"}, {f.SelectEntryType.Text, f.SelectValueType.Text, f.txtValueStart.Text, f.txtValueMin.Text, f.txtValueMax.Text, f.txtValueVariable.Text})
                   Assert.True(f.CheckBoxEEPROMPreserve.Checked)
                   f.MenuTree.SelectedNode = entries(3)
                   Assert.Equal(7D, f.nmbrFunctionID.Value)
                   ' A program that has handed out IDs up to 6 opens it: a new function does not get 7.
                   Dim pool As Reflection.FieldInfo = GetType(frmMain).GetNestedType("MenuNode", Reflection.BindingFlags.NonPublic).GetField("_FunctionIDPool")
                   pool.SetValue(Nothing, 7)
                   f.btnNew.PerformClick()
                   Ui.AnswerFileDialog(f.OpenFileDialog, fileName)
                   f.btnOpen.PerformClick()
                   f.MenuTree.SelectedNode = f.MenuTree.Nodes(0).Nodes(0)
                   AddEntry(f, "More")
                   f.SelectEntryType.SelectedItem = "Function"
                   ' Run in the file already holds 7, so the new function must get another ID even
                   ' though the pool was set to 7.
                   Assert.NotEqual(7D, f.nmbrFunctionID.Value)
                   ' A file without designer data is refused, and left free for the next Save.
                   Dim plain As String = Path.Combine(TempFolder(), "plain.bas")
                   ' Looks like a program file but has no designer marker line.
                   File.WriteAllLines(plain, {"$nocompile", "Const Lcd_width = 16", "' no designer data"})
                   Ui.AnswerFileDialog(f.OpenFileDialog, plain)
                   Dim refusal As Func(Of String) = Ui.AnswerMessageBox(DialogResult.OK)
                   f.btnOpen.PerformClick()
                   Assert.Equal("File does not contain valid LCD Menu Designer data!", refusal())
                   ' After the refused Open, plain.bas is the current file, so btnSave writes
                   ' there and offers the sources; No declines the offer.
                   Dim offer As Func(Of String) = Ui.AnswerMessageBox(DialogResult.No)
                   f.btnSave.PerformClick()
                   Assert.True(Ui.WaitFor(Function() offer() IsNot Nothing))
                   Assert.Contains("###DESIGNER###", File.ReadAllLines(plain))
               End Sub)
    End Sub

    <Fact>
    Public Sub FontTableGivesTheCharacterCode()
        Ui.Run(Sub()
                   Dim f As frmMain = MainForm()
                   f.btnShowFontTable.PerformClick()
                   Dim table As dlgFontTable = Global.WindowsApplication.My.MyProject.Forms.dlgFontTable
                   ' The cell sizes are 0 until the dialog has set them, so the test waits before
                   ' computing a point.
                   Assert.True(Ui.WaitFor(Function() CInt(Ui.Field(table, "XCellSize")) > 0))
                   ' Two and a half cell widths and one and a half cell heights hit the middle of
                   ' the third column and second row; with 20-pixel cells that is XOffsetChars +
                   ' 50 and YOffset + 30.
                   Dim x As Integer = CInt(Ui.Field(table, "XOffsetChars")) + CInt(Ui.Field(table, "XCellSize")) * 5 \ 2
                   Dim y As Integer = CInt(Ui.Field(table, "YOffset")) + CInt(Ui.Field(table, "YCellSize")) * 3 \ 2
                   ' The MouseMove handler gets no mouse args, so the real cursor is placed over
                   ' the cell first.
                   Cursor.Position = table.imgFontTable.PointToScreen(New Point(x, y))
                   Ui.Invoke(table, "imgFontTable_MouseMove", table.imgFontTable, Nothing)
                   Ui.Invoke(table, "imgFontTable_Click", table.imgFontTable, EventArgs.Empty)
                   ' Confirms the cursor really landed on the point, so the label checks below are
                   ' not failing because of cursor placement.
                   Assert.Equal(New Point(x, y), table.imgFontTable.PointToClient(Cursor.Position))
                   Assert.Equal("b7-b4: 0100", table.lblSelectedX.Text)
                   Assert.Equal("b3-b0: 0001", table.lblSelectedY.Text)
                   Assert.Equal("{065}", table.txtCharacters.Text)
                   ' OK hides the table and puts the chosen codes on the clipboard.
                   table.OK_Button.PerformClick()
                   Assert.False(table.Visible)
                   Assert.Equal("{065}", Clipboard.GetText())
               End Sub)
    End Sub

    <Fact>
    Public Sub AboutShowsTitleAndVersion()
        Ui.Run(Sub()
                   Dim f As frmMain = MainForm()
                   Dim shown As String = Nothing
                   ' Runs while the about box is open: it records the box's title and version
                   ' text, then closes it with OK.
                   Ui.WhenOpens("frmAbout", Sub(a)
                                                Dim about As frmAbout = DirectCast(a, frmAbout)
                                                shown = about.Text & "|" & about.lblVersion.Text
                                                about.OK_Button.PerformClick()
                                            End Sub)
                   f.btnAbout.PerformClick()
                   ' Both texts come from the assembly info that frmAbout reads on Load.
                   Assert.Equal("About LCD Menu Designer|Version 1.0.0.0", shown)
               End Sub)
    End Sub

    <Fact>
    Public Sub ShowSourceFilesStartsExplorerOnMenuSrc()
        ' A stand-in explorer.exe that notes the folder it is asked to show.
        Dim folder As String = TempFolder()
        Dim explorer As String = Path.Combine(folder, "explorer.exe")
        ' A shell script named explorer.exe that writes its first argument into shown.txt in the
        ' same folder.
        File.WriteAllText(explorer, "#!/bin/sh" & vbLf & "echo ""$1"" > """ & folder & "/shown.txt""" & vbLf)
        Process.Start("chmod", "+x """ & explorer & """").WaitForExit()
        Dim searchPath As String = Environment.GetEnvironmentVariable("PATH")
        ' Putting the folder first on PATH, with the Unix separator, makes the program's launch of
        ' explorer.exe find this script.
        Environment.SetEnvironmentVariable("PATH", folder & ":" & searchPath)
        Try
            Ui.Run(Sub() MainForm().ToolStripButtonShowSourceFiles.PerformClick())
            Assert.True(Ui.WaitFor(Function() File.Exists(Path.Combine(folder, "shown.txt"))))
        Finally
            ' PATH is restored even if the click or the wait fails, so later tests start programs
            ' normally.
            Environment.SetEnvironmentVariable("PATH", searchPath)
        End Try
        Dim shown As String = File.ReadAllText(Path.Combine(folder, "shown.txt")).Trim()
        Assert.Equal("menu_src", Path.GetFileName(shown))
        ' The argument must be the full path of the menu_src folder that holds menu.inc.
        Assert.True(File.Exists(Path.Combine(shown, "menu.inc")))
    End Sub

    <Fact>
    Public Sub LoadLabelsFillsFunctionLabelsAndVariables()
        Dim folder As String = TempFolder()
        ' Declarations, an include, labels, a Sub, a label followed by a comment, and a label
        ' inside a '( ... ') block comment that must not count.
        File.WriteAllLines(Path.Combine(folder, "main.bas"), {"' demo program", "$regfile = ""m8def.dat""", "Dim Counter As Byte , Speed As Word", "Declare Sub Beep_once()", "",
                                                              "#include ""extra.bas""", "", "Main_loop:", "   Gosub Do_it", "Goto Main_loop", "",
                                                              "Sub Beep_once()", "End Sub", "Do_it:   ' one step", "Gosub Lcd_dim", "Return", "'(", "Hidden:", "')"})
        ' Reached only through the include; it adds one variable and one Sub.
        File.WriteAllLines(Path.Combine(folder, "extra.bas"), {"Dim Level As Integer", "Sub Refresh_display()", "If Pressed(1) = 0 Then Exit Sub", "End Sub"})
        Ui.Run(Sub()
                   Dim f As frmMain = NewMenu()
                   AddEntry(f, "Run")
                   f.SelectEntryType.SelectedItem = "Function"
                   Ui.AnswerFileDialog(f.OpenFileDialog, Path.Combine(folder, "main.bas"))
                   f.btnLoadLabelsFromFile.PerformClick()
                   ' Labels and Sub names from both files come back sorted; Hidden, inside the
                   ' block comment, and Lcd_dim, which is only called, are left out.
                   Assert.Equal({"Beep_once", "Do_it", "Main_loop", "Refresh_display"}, f.cmbFunctionLabel.Items.Cast(Of String))
                   ' Variables keep declaration order, main.bas before extra.bas, and both names
                   ' on a two-variable Dim line count.
                   Assert.Equal({"Counter", "Speed", "Level"}, f.txtValueVariable.AutoCompleteCustomSource.Cast(Of String))
                   f.cmbFunctionLabel.SelectedItem = "Do_it"
                   f.MenuTree.SelectedNode = f.MenuTree.Nodes(0)
                   ' Reselecting the entry shows the chosen label is stored with the entry, not
                   ' just left in the box.
                   f.MenuTree.SelectedNode = f.MenuTree.Nodes(0).Nodes(0)
                   Assert.Equal("Do_it", f.cmbFunctionLabel.Text)
                   ' A missing include fails the parse.
                   File.Delete(Path.Combine(folder, "extra.bas"))
                   ' Once the included file is gone, ParseSourceFile returns False.
                   Assert.False(f.ParseSourceFile(Path.Combine(folder, "main.bas"), New List(Of String), New List(Of String)))
               End Sub)
    End Sub

    <Fact>
    Public Sub WriteVersionWritesVersionInfoAndEnds()
        ' Four folders up from the test binaries, then into the WindowsApplication Debug build.
        Dim exe As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "WindowsApplication", "src", "bin", "Debug", "WindowsApplication.exe"))
        Dim info As String = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(exe), "..", "..", "..", "scripts", "VersionInfo.iss"))
        ' Deleted first so the check below only passes on a file this run wrote.
        File.Delete(info)
        ' UseShellExecute False starts mono directly, so program is that process and its ExitCode
        ' is the program's own.
        Dim program As Process = Process.Start(New ProcessStartInfo("mono", """" & exe & """ /writeversion") With {.UseShellExecute = False})
        Assert.True(program.WaitForExit(60000))
        Assert.Equal(0, program.ExitCode)
        Assert.Equal({"#define MAJOR 1", "#define MINOR 0", "#define RELEASE 0", "#define BUILD 0"}, File.ReadAllLines(info))
    End Sub

    <Fact>
    Public Sub ExitClosesTheMainWindow()
        Ui.Run(Sub()
                   Dim f As frmMain = MainForm()
                   f.btnExit.PerformClick()
                   ' The test waits for the dispose, since it may come only after the click
                   ' returns.
                   Assert.True(Ui.WaitFor(Function() f.IsDisposed))
                   ' MainForm now yields a new instance instead of the disposed one.
                   Assert.NotSame(f, MainForm())
               End Sub)
    End Sub

End Class
