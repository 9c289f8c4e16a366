' Lets the user build a tree of LCD menu entries and turns it into a generated include file. The
' file holds constants, data tables and a variable-pointer macro, and the tree itself is stored as
' gzip-compressed hex inside a block comment at its end. MenuTree's first node is a MenuRootNode
' holding the display settings; the MenuNodes below it each carry an EntryType that picks the
' settings panel, and a link's Tag holds its destination node. Control change handlers copy their
' text straight into the selected node, and Save runs SaveFileFormat_1_0, which resets MenuNode's
' shared counters, renumbers the entries and walks the tree to assign IDs and totals before
' writing. Open finds the marker line and rebuilds the tree through OpenFileFormat_1_0, and
' Crc8Private.Init, called from frmMain_Load, has to run before any save computes the EEPROM
' checksum.
Imports System.IO
Imports System.IO.Compression
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.ComponentModel

''' <summary>
''' All menu state lives in the nodes of MenuTree. The form's own fields only track the marked clone
''' in the link view, the caption placeholder, the open file name and the label lists parsed from
''' source files.
''' </summary>
Public Class frmMain

    ' types
    Private Enum EntryTypeEnum
        ''' <summary>
        ''' Only the root settings node has this type, and the delete handler and the drag and save
        ''' code use it to tell the root apart. Members are written to the designer data by name
        ''' through ToString and read back by StringToEntryTypeEnum, so renaming one breaks loading
        ''' of saved menus.
        ''' </summary>
        MenuCommon
        MenuLink
        MenuValue
        MenuFunction
        MenuBack
        MenuExit
    End Enum
    Private Enum ValueTypeEnum
        ''' <summary>
        ''' Names are saved with ToString and parsed by StringToValueTypeEnum. MenuTree_AfterSelect
        ''' drops the "Value" prefix to pick the matching combo item. The numeric value of a member
        ''' also feeds the EEPROM checksum, so reordering members changes the checksum of existing
        ''' menus.
        ''' </summary>
        ValueBit
        ValueByte
        ValueWord
        ValueInteger
        ValueDWord
        ValueLong
        ValueSingle
        ValueDouble
        ValueString
    End Enum

    ' tree node class derived
    Private Class MenuBaseNode
        Inherits TreeNode

        ''' <summary>
        ''' The constructor sets this field without a color, while SetType also recolors the node,
        ''' so a type change that should show in the tree goes through SetType.
        ''' </summary>
        Public EntryType As EntryTypeEnum

        ''' <summary>
        ''' The root passes MenuCommon here, and SetType has no color case for MenuCommon, so the
        ''' root keeps the tree's default background.
        ''' </summary>
        Public Sub New(Type As EntryTypeEnum)
            EntryType = Type
        End Sub

        ''' <summary>
        ''' The background color tells entry types apart in the tree. MenuCommon matches no case, so
        ''' a node set to it keeps the color it had before.
        ''' </summary>
        Public Sub SetType(Type As EntryTypeEnum)
            EntryType = Type
            Select Case Type
                Case EntryTypeEnum.MenuLink
                    BackColor = Color.LightBlue
                Case EntryTypeEnum.MenuValue
                    BackColor = Color.LightGreen
                Case EntryTypeEnum.MenuFunction
                    BackColor = Color.SandyBrown
                Case EntryTypeEnum.MenuBack
                    BackColor = Color.Tomato
                Case EntryTypeEnum.MenuExit
                    BackColor = Color.Red
            End Select
        End Sub

        ' returns root node of Node object
        Public Function GetRoot(Optional ByVal Node As MenuBaseNode = Nothing) As MenuBaseNode
            If Node Is Nothing Then
                Node = Me
            End If

            If Node.Parent Is Nothing Then
                Return Node
            Else
                Return GetRoot(Node.Parent)
            End If
        End Function

        Public Function GetIndex(Optional ByVal Node As MenuBaseNode = Nothing, Optional ByVal SearchNode As MenuNode = Nothing) As Integer
            Dim _Index As Integer = 1
            Dim _ReturnIndex As Integer = 0

            If Node Is Nothing Then
                Node = GetRoot()
                SearchNode = Me
            End If

            If Node Is SearchNode Then
                Return 0
            End If

            For Each _ChildNode As MenuNode In Node.Nodes
                _ReturnIndex = GetIndex(_ChildNode, SearchNode)
                If _ReturnIndex = 0 Then
                    Exit For
                End If
                _Index += _ReturnIndex
            Next _ChildNode

            Return _Index
        End Function

        ' returns Node object with ID Index (recursively), needs root node to start as Node
        Public Function GetNodeByIndex(ByVal Index As Byte, Optional ByRef Node As MenuBaseNode = Nothing) As MenuNode
            ' Searches depth-first in tree order, comparing each child's EntryID before descending
            ' into it, and returns the first match or Nothing. The start node itself is never
            ' compared, only its descendants. Without a start node the search begins at the tree
            ' view's first node, so the node the method is called on does not matter to the
            ' result.
            Dim _ReturnNode As MenuNode = Nothing

            If Node Is Nothing Then
                ' This nested class holds no reference to the form, so it reaches MenuTree through
                ' the form's default instance.
                Node = frmMain.MenuTree.Nodes(0)
            End If

            For Each _ChildNode As MenuNode In Node.Nodes
                If _ChildNode.EntryID = Index Then
                    Return _ChildNode
                Else
                    _ReturnNode = Me.GetNodeByIndex(Index, _ChildNode)
                    If Not _ReturnNode Is Nothing Then
                        Return _ReturnNode
                    End If
                End If
            Next _ChildNode

            Return _ReturnNode
        End Function

    End Class
    ''' <summary>
    ''' Every entry below the root settings node. The instance fields hold the user's settings plus
    ''' IDs that SaveNodesFileFormat_1_0 assigns during each save. The Shared fields are whole-menu
    ''' totals gathered in that same walk, so they only reflect the tree right after a save.
    ''' </summary>
    Private Class MenuNode
        Inherits MenuBaseNode

        Public ValueType As ValueTypeEnum
        ''' <summary>
        ''' Kept as the text that was typed. CheckDataType coerces these fields to the selected type
        ''' when the type changes and again just before they are written to the Menu_values table.
        ''' </summary>
        Public ValueStart As String
        Public ValueMin As String
        Public ValueMax As String
        Public ValueStep As String
        Public ValueVariable As String
        ''' <summary>
        ''' btnSetAsDefault_Click clears every flag before setting one. GetDefault returns the last
        ''' flagged node it meets, and the save writes that node's EntryID as the default entry.
        ''' </summary>
        Public IsDefault As Boolean
        ''' <summary>
        ''' UpdateNodeIndexes renumbers the entries from 1 in depth-first order on every save. In
        ''' the designer data a parent ID of 0 stands for the root settings node, which has no
        ''' EntryID.
        ''' </summary>
        Public EntryID As Byte
        ''' <summary>
        ''' Assigned during the save as the value's position among values of the same type, counting
        ''' from 1.
        ''' </summary>
        Public ValueID As Byte
        ''' <summary>
        ''' Its meaning depends on EntryType: the function ID for functions, the destination's
        ''' EntryID for links, the parent's EntryID for back entries, and the running value number
        ''' for values. It is the last field of both the entry record and the entry table line.
        ''' </summary>
        Public ChildID As Byte
        ''' <summary>
        ''' TextID indexes the deduplicated string table. BeforeID and NextID link the siblings of
        ''' one level into a ring, so the first and last siblings point at each other.
        ''' </summary>
        Public TextID As Byte
        Public BeforeID As Byte
        Public NextID As Byte
        Public ReadOnlyValue As Boolean
        Public EEPROMPreserve As Boolean
        Public Subroutine As String

        Public ValueByteID As Byte
        Public ValueWordID As Byte
        Public ValueIntegerID As Byte
        Public ValueDWordID As Byte
        Public ValueLongID As Byte
        Public ValueSingleID As Byte
        Public ValueDoubleID As Byte

        ''' <summary>
        ''' Set to LCDWidth minus 3 by the root's property setter, so a 16-wide display gives 13.
        ''' Each preserved string value adds this many bytes to EEPROMSize.
        ''' </summary>
        Public Shared MaxValueStringSize As Byte
        ''' <summary>
        ''' These Shared totals are reset at the start of SaveFileFormat_1_0 and raised while
        ''' SaveNodesFileFormat_1_0 walks the tree. The constants written afterwards read them.
        ''' </summary>
        Public Shared EntryCount As Byte
        Public Shared ValueCount As Byte
        Public Shared ValueBitCount As Byte
        Public Shared ValueByteCount As Byte
        Public Shared ValueWordCount As Byte
        Public Shared ValueIntegerCount As Byte
        Public Shared ValueDWordCount As Byte
        Public Shared ValueLongCount As Byte
        Public Shared ValueSingleCount As Byte
        Public Shared ValueDoubleCount As Byte
        Public Shared ValueStringCount As Byte
        Public Shared UseValues As Boolean
        Public Shared UseEditValues As Boolean

        ''' <summary>
        ''' EEPROMChecksum starts from a fixed seed on every save and folds in the type and value ID
        ''' of each preserved value. EEPROMSize starts at 1 and grows by the storage size of each
        ''' preserved value.
        ''' </summary>
        Public Shared UseEEPROMPreserve As Boolean
        Public Shared EEPROMChecksum As Byte
        Public Shared EEPROMSize As UInt16

        ''' <summary>
        ''' Holds the next function ID to hand out, starting at 2. It is Shared and NewMenu does not
        ''' reset it. Loading raises it above every loaded function ID, and retyping the function
        ''' that got the newest ID lowers it again.
        ''' </summary>
        Public Shared _FunctionIDPool As Integer = 2

        ''' <summary>
        ''' New entries start as links with Bit as their value type. SetType repeats the type given
        ''' to MyBase so that the link color is applied.
        ''' </summary>
        Public Sub New()
            MyBase.New(EntryTypeEnum.MenuLink)

            SetType(EntryTypeEnum.MenuLink)
            ValueType = ValueTypeEnum.ValueBit
        End Sub

        Public Sub New(ByVal Text As String)
            Me.New()
            ' An empty caption leaves the TreeNode's default text in place.
            If Not Text = "" Then
                Me.Text = Text
            End If
        End Sub
        ''' <summary>
        ''' TreeNode.Clone copies the subtree and calls this override for each child, so every copy
        ''' in a cloned subtree gets these fields too. TextID, BeforeID, NextID and ValueID are not
        ''' copied.
        ''' </summary>
        Public Overrides Function Clone() As Object
            Dim n As MenuNode = MyBase.Clone()

            n.EntryID = Me.EntryID
            n.ChildID = Me.ChildID
            n.ValueType = Me.ValueType
            n.ValueStart = Me.ValueStart
            n.ValueMin = Me.ValueMin
            n.ValueMax = Me.ValueMax
            n.ValueStep = Me.ValueStep
            n.ValueVariable = Me.ValueVariable
            n.IsDefault = Me.IsDefault
            n.ReadOnlyValue = Me.ReadOnlyValue
            n.EEPROMPreserve = Me.EEPROMPreserve
            n.Subroutine = Me.Subroutine
            ' The clone's Tag points back to the original node, not to the original's Tag.
            ' SelectLinked and LinkToTree_AfterSelect rely on this, so that picking a clone in the
            ' link view hands the real entry to the selected link.
            n.Tag = Me

            Return n
        End Function

        ''' <summary>
        ''' Searches the whole menu below the root settings node, whichever node the method is
        ''' called on. It returns the last flagged node in depth-first order, or Nothing when no
        ''' node is flagged. A flagged node's own children are not searched.
        ''' </summary>
        Public Function GetDefault(Optional ByVal Tree As TreeNodeCollection = Nothing) As MenuNode
            Dim _ReturnNode As MenuNode = Nothing
            Dim _FoundNode As MenuNode = Nothing
            If Tree Is Nothing Then
                Tree = frmMain.MenuTree.Nodes(0).Nodes
            End If

            For Each _ChildNode As MenuNode In Tree
                If _ChildNode.IsDefault Then
                    _ReturnNode = _ChildNode
                Else
                    _FoundNode = Me.GetDefault(_ChildNode.Nodes)
                    If Not _FoundNode Is Nothing Then
                        _ReturnNode = _FoundNode
                    End If
                End If
            Next _ChildNode

            Return _ReturnNode
        End Function
    End Class
    ''' <summary>
    ''' The top node of MenuTree. It holds the display settings that are written as constants and
    ''' stored first in the designer data, and its MenuCommon type keeps it from being deleted or
    ''' dragged.
    ''' </summary>
    Private Class MenuRootNode
        Inherits MenuBaseNode

        Private _LCDWidth As Byte
        Public LCDBarStyle As Byte
        Public StringEditCharacters As String
        Public LCDOnText As String
        Public LCDOffText As String

        Public Property LCDWidth() As Byte
            Get
                Return _LCDWidth
            End Get
            Set(ByVal value As Byte)
                _LCDWidth = value
                ' Keeps MaxValueStringSize in step with the width: 20 gives 17. A width below 3
                ' makes the result negative, and assigning it to the Byte fails with an overflow.
                MenuNode.MaxValueStringSize = value - 3
            End Set
        End Property

        Public Sub New(ByVal Text As String)
            MyBase.New(EntryTypeEnum.MenuCommon)
            Me.Text = Text
        End Sub
    End Class

    ''' <summary>
    ''' A table-driven CRC-8 that shifts the most significant bit first, with no reflection and no
    ''' final XOR. Until Init fills the table every lookup returns 0, so every checksum computed
    ''' before Init is 0.
    ''' </summary>
    Public NotInheritable Class Crc8Private
        Private Const poly As Byte = 213
        Private Shared table(255) As Byte
        Public Shared Function ComputeChecksum(ByVal ParamArray bytes() As Byte) As Byte
            Dim crc As Byte = 0
            ' Each byte is folded in by a single table lookup on crc Xor b. A Nothing or empty
            ' array returns 0.
            If bytes IsNot Nothing AndAlso bytes.Length > 0 Then
                For Each b In bytes
                    crc = table(crc Xor b)
                Next
            End If
            Return crc
        End Function
        ''' <summary>
        ''' Performs one step of ComputeChecksum's loop. Chaining calls over bytes b1 and b2,
        ''' passing each returned CRC into the next call, gives the same result as
        ''' ComputeChecksum(b1, b2) when the first call starts from 0.
        ''' </summary>
        Public Shared Function ComputeRunningChecksum(ByVal Databyte As Byte, Optional ByVal CRC As Byte = 0) As Byte
            CRC = table(CRC Xor Databyte)
            Return CRC
        End Function
        Public Shared Sub Init()
            ' For each byte value the loop shifts eight times and XORs in the polynomial whenever
            ' the top bit was set before the shift. Example: for i = 1, seven plain shifts give
            ' 128, and the eighth gives 256 Xor 213, whose low byte is 213, so table(1) is 213.
            For i As Integer = 0 To 255
                Dim temp As Integer = i
                For j As Integer = 0 To 7
                    If (temp And &H80) <> 0 Then
                        temp = (temp << 1) Xor poly
                    Else
                        temp <<= 1
                    End If
                Next
                ' temp is an Integer and keeps bits above bit 7 between rounds. Those bits never
                ' affect the bit-7 test, so masking once at the end gives the same table entry.
                table(i) = CByte(temp And &HFF)
            Next
        End Sub
    End Class

    ' update value event
    Private Delegate Sub UpdateValueEventHandler(ByVal sender As Object, ByVal e As EventArgs)
    ''' <summary>
    ''' MenuTree_AfterSelect raises this event so that SelectValueType_TextChanged runs even when
    ''' the value type combo keeps its item and raises no change event of its own.
    ''' </summary>
    Private Event UpdateValue As UpdateValueEventHandler

    ' branching command
    Private LinkToLastSelected As MenuBaseNode
    ' default entry caption
    Private DefaultEntryCaption As String = "Entry 1"
    ''' <summary>
    ''' Set when the caption box gets focus, so that the first click after that selects all of its
    ''' text. That click clears it again.
    ''' </summary>
    Private txtCaptionEntered As Boolean = False
    ''' <summary>
    ''' "New Menu" marks a menu that has not been saved or opened yet. btnAddEntry_Click compares
    ''' against this exact text to decide whether Save can be enabled.
    ''' </summary>
    Private OpenedFileName As String = "New Menu"
    ''' <summary>
    ''' btnLoadLabelsFromFile_Click replaces both lists together and then feeds them to the function
    ''' label combo and the variable box's autocomplete.
    ''' </summary>
    Private VariableList As List(Of String) = New List(Of String)()
    Private SubroutineList As List(Of String) = New List(Of String)()

    ' convert string to value type
    Private Function StringToValueTypeEnum(ByVal Text As String) As ValueTypeEnum
        ' Reverses ValueTypeEnum.ToString as the save writes it. Any unknown text falls back to
        ' ValueBit instead of failing, so a damaged record loads as a bit value.
        Select Case Text
            Case "ValueBit"
                Return ValueTypeEnum.ValueBit
            Case "ValueByte"
                Return ValueTypeEnum.ValueByte
            Case "ValueWord"
                Return ValueTypeEnum.ValueWord
            Case "ValueInteger"
                Return ValueTypeEnum.ValueInteger
            Case "ValueDWord"
                Return ValueTypeEnum.ValueDWord
            Case "ValueLong"
                Return ValueTypeEnum.ValueLong
            Case "ValueSingle"
                Return ValueTypeEnum.ValueSingle
            Case "ValueDouble"
                Return ValueTypeEnum.ValueDouble
            Case "ValueString"
                Return ValueTypeEnum.ValueString
            Case Else 'default
                Return ValueTypeEnum.ValueBit
        End Select
    End Function
    ' convert string to entry type
    Private Function StringToEntryTypeEnum(ByVal Text As String) As EntryTypeEnum
        ' Reverses EntryTypeEnum.ToString. Unknown text becomes MenuCommon, the root's type, so
        ' the loaded entry is then treated like the root by delete and drag.
        Select Case Text
            Case "MenuCommon"
                Return EntryTypeEnum.MenuCommon
            Case "MenuLink"
                Return EntryTypeEnum.MenuLink
            Case "MenuValue"
                Return EntryTypeEnum.MenuValue
            Case "MenuFunction"
                Return EntryTypeEnum.MenuFunction
            Case "MenuBack"
                Return EntryTypeEnum.MenuBack
            Case "MenuExit"
                Return EntryTypeEnum.MenuExit
            Case Else 'default
                Return EntryTypeEnum.MenuCommon
        End Select
    End Function

    ' create a new menu
    Private Sub NewMenu()
        ' Replaces the whole tree with a fresh root settings node and resets the settings and
        ' their controls to their defaults. OpenFileFormat_1_0 calls this first and then
        ' overwrites the settings. Setting the controls fires their change handlers, which write
        ' the same values back into the root.
        Try
            Dim _Menu As New MenuRootNode("Menu Settings")

            ' initialize tree
            MenuTree.Nodes.Clear()
            MenuTree.Nodes.Add(_Menu)
            ' Selecting the root raises MenuTree_AfterSelect, which shows the setup panel for it.
            MenuTree.SelectedNode = MenuTree.Nodes(0)

            ' reset buttons
            SelectEntryType.Enabled = False
            btnSetAsDefault.Enabled = False
            btnSave.Enabled = False
            btnSaveAs.Enabled = False

            ' init tree caption from start
            txtEntryCaption.Text = _Menu.Text
            txtNodeCaption.Text = "Entry 1"

            ' set menu name
            Me.Text = "LCD Menu Designer " & My.Application.Info.Version.ToString() & " - " & OpenedFileName

            ' set menu settings
            With DirectCast(MenuTree.Nodes(0), MenuRootNode)
                ' Assigning through the property also sets MenuNode.MaxValueStringSize, to 13 for
                ' this width.
                .LCDWidth() = 16
                .LCDBarStyle = 1
                .LCDOnText = "On"
                .LCDOffText = "Off"
                .StringEditCharacters = "ABCDEFGHIJKLMNOPQRSTUVWXYZ 0123456789"

                cmbLCDWidth.Text = .LCDWidth
                cmbLCDBarStyle.SelectedIndex = .LCDBarStyle
                txtBitOn.Text = .LCDOnText
                txtBitOff.Text = .LCDOffText
                txtStringEditCharacters.Text = .StringEditCharacters
            End With


        Catch
            MessageBox.Show("Error: " & Err.Description)
        End Try
    End Sub
    ''' <summary>
    ''' Creates an entry captioned from txtNodeCaption, gives it the lowest EntryID not yet in use
    ''' and adds it under the selected node. The very first entry of a menu becomes the default.
    ''' After a failure the method shows a message and returns Nothing.
    ''' </summary>
    Private Function NewEntry() As MenuNode
        Try
            Dim _IsFirst As Boolean = False

            If MenuTree.Nodes(0).Nodes.Count = 0 Then
                _IsFirst = True
            End If

            Dim _Menu As New MenuNode(txtNodeCaption.Text)
            ' This looks for a free ID before the node is added, so the new node's own default
            ' EntryID of 0 does not take part in the search.
            Dim index As Integer = FindFirstUniqueId()
            If index = -1 Then
                MessageBox.Show("Cannot create more than 256 menu nodes.")
                Return Nothing
            End If
            _Menu.EntryID = index
            If _IsFirst Then
                _Menu.IsDefault = True
            End If

            ' if no root entry is selected, add to root root, otherwise add as child to selected node
            If MenuTree.SelectedNode Is Nothing Then
                MenuTree.Nodes.Add(_Menu)
            Else
                ' The root settings node can be the selected parent, and entries added under it
                ' become top-level menu entries.
                MenuTree.SelectedNode.Nodes.Add(_Menu)
                MenuTree.SelectedNode.Expand()
                ' The parent now has children, so its type is locked, matching what
                ' MenuTree_AfterSelect does for links with children.
                SelectEntryType.Enabled = False
            End If

            ' update entry caption
            txtNodeCaption.Text = "Entry " & FindFirstUniqueId()
            txtNodeCaption.ForeColor = Color.Silver
            ' Remembers the placeholder that was just computed after adding. With IDs 1 and 2
            ' taken it is "Entry 3", and txtNodeCaption_Leave restores it when the box is left
            ' empty.
            DefaultEntryCaption = txtNodeCaption.Text

            Return _Menu

        Catch
            MessageBox.Show("Error: " & Err.Description)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Rebuilds the link destination view from clones of the menu entries, leaving out the root
    ''' settings node so that only real entries can be picked. SelectLinked then marks the clone
    ''' whose original is the selected entry's Tag. A node therefore has to be selected in MenuTree
    ''' when this runs.
    ''' </summary>
    Private Sub CopyNodes(Source As TreeView, Target As TreeView)
        Target.BeginUpdate()
        Target.Nodes.Clear()
        Dim _node, _nodeClone, _rootNode As MenuNode


        ' Cloning a top-level entry also clones its whole subtree, so one pass over the top level
        ' copies the entire menu.
        For Each _node In Source.Nodes(0).Nodes
            _nodeClone = _node.Clone()
            Target.Nodes.Add(_nodeClone)

        Next

        ' Expanding every branch keeps every destination in view without the user having to open
        ' submenus.
        For Each _rootNode In Target.Nodes
            _rootNode.ExpandAll()
        Next

        ' Passes the selected link's current destination, which is an original node, and
        ' SelectLinked compares each clone's Tag against it.
        SelectLinked(Target.Nodes, MenuTree.SelectedNode.Tag)

        Target.EndUpdate()
    End Sub
    ''' <summary>
    ''' Walks every clone and sets image 1 where the clone's original is Target and image 0
    ''' elsewhere. LinkToLastSelected ends as the last match, and LinkToTree_AfterSelect resets that
    ''' clone's image when another destination is chosen.
    ''' </summary>
    Private Sub SelectLinked(Tree As TreeNodeCollection, Target As MenuNode)
        For Each _Node As MenuNode In Tree
            If _Node.Tag Is Target Then
                _Node.ImageIndex = 1
                _Node.SelectedImageIndex = 1
                LinkToLastSelected = _Node
            Else
                _Node.ImageIndex = 0
                _Node.SelectedImageIndex = 0
            End If
            SelectLinked(_Node.Nodes, Target)
        Next
    End Sub

    ''' <summary>
    ''' Counts Root itself plus all of its descendants. For the root settings node of a menu with
    ''' three entries it returns 4, and the string table array declared with that bound has five
    ''' slots.
    ''' </summary>
    Private Function GetNodeCount(ByVal Root As MenuBaseNode) As Integer
        Dim _Count As Integer = 1

        For Each _Node As MenuBaseNode In Root.Nodes
            _Count += GetNodeCount(_Node)
        Next

        Return _Count
    End Function
    ''' <summary>
    ''' Tries IDs upward from 1 and returns the first one no entry holds, so IDs freed by deletions
    ''' are reused. With IDs 1, 2 and 4 in use it returns 3.
    ''' </summary>
    Private Function FindFirstUniqueId() As Integer
        For Index As Integer = 1 To 256
            ' GetNodeByIndex ignores the node it is called on when no start node is passed, so
            ' this search always runs from the tree's first node.
            Dim _root = DirectCast(MenuTree.Nodes(0), MenuBaseNode)
            If _root.GetNodeByIndex(Index) Is Nothing Then
                Return Index
            End If
        Next
        'no free index
        Return -1
    End Function
    ''' <summary>
    ''' Changes a node's value type and coerces all four value texts to it through CheckDataType
    ''' before showing them. Switching a node holding "300" to Byte turns the text into "255". A bit
    ''' value only has the on/off checkbox, so only the start value is shown for it.
    ''' </summary>
    Private Sub SetValueType(ByVal Node As MenuNode, ByVal Type As ValueTypeEnum)

        With Node
            ' update value type
            .ValueType = Type

            ' check data types
            .ValueStart = CheckDataType(.ValueStart, Type)
            ' The limits are coerced as well, even for types that do not show them, so later type
            ' changes start from valid text.
            .ValueMin = CheckDataType(.ValueMin, Type)
            .ValueMax = CheckDataType(.ValueMax, Type)
            .ValueStep = CheckDataType(.ValueStep, Type)

            ' update display
            If Not Type = ValueTypeEnum.ValueBit Then
                txtValueStart.Text = .ValueStart
                txtValueMin.Text = .ValueMin
                txtValueMax.Text = .ValueMax
                txtValueStep.Text = .ValueStep
            Else
                ' CheckDataType has just forced ValueStart to "True" or "False" for Bit, and the
                ' implicit conversion to Boolean depends on that. Setting Checked also raises
                ' chkOnOff_CheckedChanged, which writes the same text back.
                chkOnOff.Checked = .ValueStart
            End If

        End With


    End Sub
    ''' <summary>
    ''' Clears IsDefault on every entry below the given collection, or on the whole menu when no
    ''' collection is given.
    ''' </summary>
    Private Sub ClearDefaultNode(Optional ByVal Tree As TreeNodeCollection = Nothing)
        If Tree Is Nothing Then
            Tree = MenuTree.Nodes(0).Nodes
        End If

        For Each _ChildNode As MenuNode In Tree
            _ChildNode.IsDefault = False
            ClearDefaultNode(_ChildNode.Nodes)
        Next _ChildNode
    End Sub

    ' update value for selected node
    Private Sub SelectEntryType_TextChanged(sender As Object, e As EventArgs) Handles SelectEntryType.SelectedIndexChanged
        ' Applies the entry type picked in the combo to the selected node and shows the matching
        ' panel. The handler also runs when MenuTree_AfterSelect sets the combo index for an
        ' existing node, so Value and Function only reset stored data when the type really
        ' changes.
        Try
            Dim _SelectedNode As MenuNode = DirectCast(MenuTree.SelectedNode, MenuNode)

            ' update function ID manager if no longer a function node
            If SelectEntryType.SelectedItem <> "Function" And _SelectedNode.EntryType = EntryTypeEnum.MenuFunction AndAlso _SelectedNode.ChildID = MenuNode._FunctionIDPool - 1 Then
                ' Returns the ID to the pool when the function entry that got the last one becomes
                ' another type; an earlier ID stays out, as a later function still holds the next.
                MenuNode._FunctionIDPool -= 1
            End If

            ' select type for new node
            Select Case SelectEntryType.SelectedItem
                Case "Link"
                    ' Only a childless link gets the destination panel. A link with children
                    ' always leads into its own submenu.
                    If MenuTree.SelectedNode.Nodes.Count = 0 Then
                        pnlLink.Visible = True
                    Else
                        pnlLink.Visible = False
                    End If

                    pnlValue.Visible = False
                    pnlFunction.Visible = False

                    DirectCast(MenuTree.SelectedNode, MenuBaseNode).SetType(EntryTypeEnum.MenuLink)

                    ' if no link destination is set yet, use default one
                    If MenuTree.SelectedNode.Tag Is Nothing Then
                        ' New links point at the first top-level entry, the same destination
                        ' btnAddEntry_Click gives new entries.
                        MenuTree.SelectedNode.Tag = MenuTree.Nodes(0).Nodes(0)
                    End If

                    ' Refreshes the destination view so that the link's current Tag shows as the
                    ' marked clone.
                    CopyNodes(MenuTree, LinkToTree)

                Case "Value"
                    pnlLink.Visible = False
                    pnlValue.Visible = True
                    pnlFunction.Visible = False

                    ' Read before SetType overwrites EntryType. A node that only now became a
                    ' value reloads its own settings into the panel.
                    Dim _NewValue As Boolean = Not _SelectedNode.EntryType = EntryTypeEnum.MenuValue
                    DirectCast(MenuTree.SelectedNode, MenuBaseNode).SetType(EntryTypeEnum.MenuValue)
                    ' An entry that becomes a value shows its own settings, not the last value's.
                    If _NewValue Then MenuTree_AfterSelect(MenuTree, Nothing)
                Case "Function"
                    pnlLink.Visible = False
                    pnlValue.Visible = False
                    pnlFunction.Visible = True

                    ' only update child ID if change from other entry type, otherwise keep it
                    If Not _SelectedNode.EntryType = EntryTypeEnum.MenuFunction Then
                        ' Takes the next function ID from the shared pool: with the pool at 2 the
                        ' node gets 2 and the pool moves to 3.
                        _SelectedNode.ChildID = MenuNode._FunctionIDPool
                        MenuNode._FunctionIDPool += 1
                        ' Setting the control raises nmbrFunctionID_ValueChanged, and changing the
                        ' label raises cmbFunctionLabel_TextChanged; both write the same data back
                        ' to the node.
                        nmbrFunctionID.Value = _SelectedNode.ChildID
                        cmbFunctionLabel.Text = _SelectedNode.Subroutine
                    End If

                    _SelectedNode.SetType(EntryTypeEnum.MenuFunction)

                Case "Back"
                    ' A back entry needs a submenu to return from, and its saved ChildID is its
                    ' parent's EntryID.
                    If MenuTree.SelectedNode.Parent Is MenuTree.Nodes(0) Then
                        ' back entry cannot be added to the root; a function's ID was handled above,
                        ' so the link case must not return it to the pool a second time.
                        _SelectedNode.SetType(EntryTypeEnum.MenuLink)
                        ' Index 0 is Link, so this re-enters the handler and runs the Link case
                        ' for the node.
                        SelectEntryType.SelectedIndex = 0
                    Else
                        pnlLink.Visible = False
                        pnlValue.Visible = False
                        pnlFunction.Visible = False

                        DirectCast(MenuTree.SelectedNode, MenuBaseNode).SetType(EntryTypeEnum.MenuBack)

                        ' Back entries get a fixed caption. txtEntryCaption is updated as well
                        ' because txtEntryCaption_Leave copies that box into the node and would
                        ' otherwise bring the old caption back.
                        MenuTree.SelectedNode.Text = "{127} Back"
                        txtEntryCaption.Text = MenuTree.SelectedNode.Text
                    End If

                Case "Exit"
                    pnlLink.Visible = False
                    pnlValue.Visible = False
                    pnlFunction.Visible = False

                    DirectCast(MenuTree.SelectedNode, MenuBaseNode).SetType(EntryTypeEnum.MenuExit)
                    DirectCast(MenuTree.SelectedNode, MenuNode).Text = "{127} Exit"

            End Select
        Catch
            MessageBox.Show("Error: " & Err.Description)
        End Try
    End Sub

    ' add a new entry to the menu tree
    Private Sub btnAddEntry_Click(sender As Object, e As EventArgs) Handles btnAddEntry.Click
        ' Adds an entry under the selected node. Any selected entry other than the root becomes a
        ' link, because a node with children leads into its submenu whatever type it had before.
        Dim _ToLink As Boolean = False
        Dim _Node As MenuNode
        Dim _FirstEntry As Boolean = True

        ' The first entry makes the menu savable. Save stays off while OpenedFileName still holds
        ' the placeholder rather than a path.
        If MenuTree.Nodes(0).Nodes.Count = 0 Then
            If Not OpenedFileName = "New Menu" Then
                btnSave.Enabled = True
            End If

            btnSaveAs.Enabled = True
        End If

        ' if node is no command node, we need to set entry as a link automatically
        If Not DirectCast(MenuTree.SelectedNode, MenuBaseNode).EntryType = EntryTypeEnum.MenuCommon Then
            ' At save time UpdateNodeIndexes points this node's Tag at its first child, so the
            ' saved link leads into the new submenu.
            DirectCast(MenuTree.SelectedNode, MenuBaseNode).SetType(EntryTypeEnum.MenuLink)

            _ToLink = True
        End If

        ' create new entry
        _Node = NewEntry()
        ' New entries get the first top-level entry as their link destination. When the new entry
        ' is the first one, it links to itself.
        _Node.Tag = MenuTree.Nodes(0).Nodes(0)

        ' if destination was set to link automatically in the above and we have more than one entry, we need to adjust the items to reflect that
        If _ToLink Then
            ' The parent now holds children, so its destination panel is hidden and its type
            ' selector is locked.
            pnlLink.Visible = False
            SelectEntryType.Enabled = False
            CopyNodes(MenuTree, LinkToTree)
        End If
    End Sub

    ' delete currently selected entry from the menu tree
    Private Sub btnDeleteEntry_Click(sender As Object, e As EventArgs) Handles btnDeleteEntry.Click
        ' Removing a node takes its whole subtree with it. Nodes of type MenuCommon, which is only
        ' the root, are never removed.
        Try
            ' delete selected entry
            If MenuTree.SelectedNode Is Nothing Then
                ' if nothing is selected we need to delete the last entry,if it is not the default
                Dim _Node As MenuNode = MenuTree.Nodes(MenuTree.Nodes.Count - 1)
                If Not _Node.EntryType = EntryTypeEnum.MenuCommon Then
                    MenuTree.Nodes.Remove(_Node)
                End If
            Else
                ' delete selected node, if it is not the default one
                If Not DirectCast(MenuTree.SelectedNode, MenuNode).EntryType = EntryTypeEnum.MenuCommon Then
                    MenuTree.SelectedNode.Remove()
                End If
            End If

            ' The save reads the first entry and the default entry, so both save buttons go off
            ' once no entries are left.
            If MenuTree.Nodes(0).Nodes.Count = 0 Then
                btnSave.Enabled = False
                btnSaveAs.Enabled = False
            ElseIf DirectCast(MenuTree.Nodes(0).Nodes(0), MenuNode).GetDefault() Is Nothing Then
                ' the default entry went with it, so the first entry becomes the default
                DirectCast(MenuTree.Nodes(0).Nodes(0), MenuNode).IsDefault = True
            End If

            ' update entry caption
            txtNodeCaption.Text = "Entry " & FindFirstUniqueId()
        Catch
            MessageBox.Show("Error: " & Err.Description)
        End Try
    End Sub

    ' click set as default
    Private Sub btnSetAsDefault_Click(sender As Object, e As EventArgs) Handles btnSetAsDefault.Click
        ' Clearing every flag first leaves exactly one default. Disabling the button matches
        ' MenuTree_AfterSelect, which disables it while the default entry is selected.
        ClearDefaultNode()
        DirectCast(MenuTree.SelectedNode, MenuNode).IsDefault = True
        btnSetAsDefault.Enabled = False
    End Sub

    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        Save(OpenedFileName)
    End Sub
    Private Sub btnSaveAs_Click(sender As Object, e As EventArgs) Handles btnSaveAs.Click
        ' Once a path has been chosen, the window title and later Save clicks use it.
        If SaveFileDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
            OpenedFileName = SaveFileDialog.FileName
            Me.Text = "LCD Menu Designer " & My.Application.Info.Version.ToString() & " - " & Path.GetFileName(OpenedFileName)
            btnSave.Enabled = True

            ' export menu
            Save(OpenedFileName)
        End If
    End Sub

    Private Sub btnOpen_Click(sender As Object, e As EventArgs) Handles btnOpen.Click
        ' The title, the save buttons and the caption placeholder are updated even if Open found
        ' no designer data and left the current tree unchanged.
        If OpenFileDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' import menu
            OpenedFileName = OpenFileDialog.FileName
            Open(OpenedFileName)

            Me.Text = "LCD Menu Designer " & My.Application.Info.Version.ToString() & " - " & Path.GetFileName(OpenedFileName)

            btnSave.Enabled = True
            btnSaveAs.Enabled = True

            ' The placeholder names the first free ID in the loaded menu.
            txtNodeCaption.Text = "Entry " & FindFirstUniqueId()
            txtNodeCaption.ForeColor = Color.Silver
            DefaultEntryCaption = txtNodeCaption.Text
        End If
    End Sub

    Private Sub btnNew_Click(sender As Object, e As EventArgs) Handles btnNew.Click
        ' OpenedFileName is reset before NewMenu runs because NewMenu puts it into the window
        ' title.
        OpenedFileName = "New Menu"
        NewMenu()
    End Sub

    Private Sub btnExit_Click(sender As Object, e As EventArgs) Handles btnExit.Click
        Application.Exit()
    End Sub

    Private Sub btnShowFontTable_Click(sender As Object, e As EventArgs) Handles btnShowFontTable.Click
        dlgFontTable.Show()
    End Sub

    Private Sub btnAbout_Click(sender As Object, e As EventArgs) Handles btnAbout.Click
        frmAbout.ShowDialog()
    End Sub

    ' move selected node one up in tree
    Private Sub ToolStripButtonMoveUp_Click(sender As Object, e As EventArgs) Handles ToolStripButtonMoveUp.Click
        ' Moves the entry by removing it and inserting it one place earlier among its siblings,
        ' then selects it again. The move buttons are disabled while the root is selected, because
        ' this cast does not accept the root settings node.
        Dim _Node As MenuNode = DirectCast(MenuTree.SelectedNode, MenuNode)
        If _Node IsNot Nothing AndAlso _Node.Parent IsNot Nothing Then
            If _Node.Index > 0 Then
                Dim _Index As Integer = _Node.Index
                Dim _Parent As TreeNode = _Node.Parent
                ' Suspending redraw hides the moment in between, when the node is out of the tree.
                MenuTree.BeginUpdate()
                _Parent.Nodes.Remove(_Node)
                _Parent.Nodes.Insert(_Index - 1, _Node)
                MenuTree.SelectedNode = _Parent.Nodes.Item(_Index - 1)
                MenuTree.EndUpdate()

            End If
        End If
    End Sub
    ''' <summary>
    ''' Does the same as the move-up handler in the other direction; the last sibling stays where it
    ''' is.
    ''' </summary>
    Private Sub ToolStripButtonMoveDown_Click(sender As Object, e As EventArgs) Handles ToolStripButtonMoveDown.Click
        Dim _Node As MenuNode = DirectCast(MenuTree.SelectedNode, MenuNode)
        If _Node IsNot Nothing Then
            Dim _Parent As TreeNode = _Node.Parent
            If _Parent IsNot Nothing Then
                Dim _Index As Integer = _Node.Index
                If _Index < _Parent.Nodes.Count - 1 Then
                    MenuTree.BeginUpdate()
                    _Parent.Nodes.Remove(_Node)
                    _Parent.Nodes.Insert(_Index + 1, _Node)
                    MenuTree.SelectedNode = _Parent.Nodes.Item(_Index + 1)
                    MenuTree.EndUpdate()
                End If
            End If
        End If
    End Sub

    Private Sub ToolStripButtonShowSourceFiles_Click(sender As Object, e As EventArgs) Handles ToolStripButtonShowSourceFiles.Click
        ' Opens the menu_src folder beside the executable, the folder Save copies the include
        ' files from.
        System.Diagnostics.Process.Start("explorer.exe", IO.Path.Combine(My.Application.Info.DirectoryPath, "menu_src"))
    End Sub

    ''' <summary>
    ''' A read-only value has no start, step or preserve setting to edit. On save it gets step 0 and
    ''' its preserve flag is cleared.
    ''' </summary>
    Private Sub chkReadOnlyValue_CheckedChanged(sender As Object, e As EventArgs) Handles chkReadOnlyValue.CheckedChanged
        DirectCast(MenuTree.SelectedNode, MenuNode).ReadOnlyValue = chkReadOnlyValue.Checked

        If chkReadOnlyValue.Checked Then
            chkOnOff.Enabled = False
            txtValueStart.Enabled = False
            txtValueStep.Enabled = False
            CheckBoxEEPROMPreserve.Enabled = False
        Else
            chkOnOff.Enabled = True
            txtValueStart.Enabled = True
            txtValueStep.Enabled = True
            CheckBoxEEPROMPreserve.Enabled = True
        End If
    End Sub

    Private Sub CheckBoxEEPROMPreserve_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxEEPROMPreserve.CheckedChanged
        DirectCast(MenuTree.SelectedNode, MenuNode).EEPROMPreserve = CheckBoxEEPROMPreserve.Checked
    End Sub

    Private Sub txtEntryCaption_Leave(sender As Object, e As EventArgs) Handles txtEntryCaption.Leave
        ' A caption edit reaches the node only when the box loses focus, not on every keystroke.
        MenuTree.SelectedNode.Text = txtEntryCaption.Text
    End Sub
    Private Sub txtNodeCaption_Enter(sender As Object, e As EventArgs) Handles txtNodeCaption.Enter
        ' Black text marks a caption the user typed, and silver marks the placeholder.
        txtNodeCaption.ForeColor = Color.Black
        txtCaptionEntered = True
    End Sub
    Private Sub txtNodeCaption_Leave(sender As Object, e As EventArgs) Handles txtNodeCaption.Leave
        ' An empty box, or one still holding the placeholder, shows the placeholder again in
        ' silver.
        If txtNodeCaption.Text = "" Or txtNodeCaption.Text = DefaultEntryCaption Then
            txtNodeCaption.Text = DefaultEntryCaption
            txtNodeCaption.ForeColor = Color.Silver
        End If
    End Sub
    Private Sub txtNodeCaption_Click(sender As Object, e As EventArgs) Handles txtNodeCaption.Click
        ' Only the first click after focus selects all of the text, so later clicks can place the
        ' cursor.
        If txtCaptionEntered Then
            txtNodeCaption.SelectAll()
            txtCaptionEntered = False
        End If
    End Sub

    ' lcd bar style setting
    Private Sub cmbLCDBarStyle_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbLCDBarStyle.SelectedIndexChanged
        ' These settings handlers can fire before NewMenu has added the root node, and the count
        ' check skips them in that case.
        If MenuTree.Nodes.Count > 0 Then
            DirectCast(MenuTree.Nodes(0), MenuRootNode).LCDBarStyle = cmbLCDBarStyle.SelectedIndex
        End If
    End Sub

    ' lcd width setting
    Private Sub cmbLCDWidth_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbLCDWidth.SelectedIndexChanged
        If MenuTree.Nodes.Count > 0 Then
            ' The text is converted to Byte implicitly, so text that is not a whole number from 0
            ' to 255 throws here.
            DirectCast(MenuTree.Nodes(0), MenuRootNode).LCDWidth = cmbLCDWidth.Text ' using property to update cached value
        End If
    End Sub

    ' string edit characters setting
    Private Sub txtStringEditCharacters_TextChanged(sender As Object, e As EventArgs) Handles txtStringEditCharacters.TextChanged
        If MenuTree.Nodes.Count > 0 Then
            DirectCast(MenuTree.Nodes(0), MenuRootNode).StringEditCharacters = txtStringEditCharacters.Text
        End If
    End Sub

    ' bit display text on string editing setting
    Private Sub txtBitOn_TextChanged(sender As Object, e As EventArgs) Handles txtBitOn.TextChanged
        If MenuTree.Nodes.Count > 0 Then
            DirectCast(MenuTree.Nodes(0), MenuRootNode).LCDOnText = txtBitOn.Text
        End If
    End Sub

    ' bit display text off string editing setting
    Private Sub txtBitOff_TextChanged(sender As Object, e As EventArgs) Handles txtBitOff.TextChanged
        If MenuTree.Nodes.Count > 0 Then
            DirectCast(MenuTree.Nodes(0), MenuRootNode).LCDOffText = txtBitOff.Text
        End If
    End Sub

    ' update start value
    Private Sub txtValueStart_TextChanged(sender As Object, e As EventArgs) Handles txtValueStart.TextChanged
        If MenuTree.Nodes.Count > 0 Then
            ' These value handlers write straight into the selected node. When
            ' MenuTree_AfterSelect loads a node's values into the boxes, they run too and write
            ' the same text back.
            DirectCast(MenuTree.SelectedNode, MenuNode).ValueStart = txtValueStart.Text
        End If
    End Sub

    ' update min value
    Private Sub txtValueMin_TextChanged(sender As Object, e As EventArgs) Handles txtValueMin.TextChanged
        If MenuTree.Nodes.Count > 0 Then
            DirectCast(MenuTree.SelectedNode, MenuNode).ValueMin = txtValueMin.Text
        End If
    End Sub

    ' update max value
    Private Sub txtValueMax_TextChanged(sender As Object, e As EventArgs) Handles txtValueMax.TextChanged
        If MenuTree.Nodes.Count > 0 Then
            DirectCast(MenuTree.SelectedNode, MenuNode).ValueMax = txtValueMax.Text
        End If
    End Sub

    ' update step value
    Private Sub txtValueStep_TextChanged(sender As Object, e As EventArgs) Handles txtValueStep.TextChanged
        If MenuTree.Nodes.Count > 0 Then
            DirectCast(MenuTree.SelectedNode, MenuNode).ValueStep = txtValueStep.Text
        End If
    End Sub

    ' update bit value
    Private Sub chkOnOff_CheckedChanged(sender As Object, e As EventArgs) Handles chkOnOff.CheckedChanged
        ' Stores the bit's start value as the text "True" or "False", the only two forms
        ' CheckDataType keeps for Bit.
        If chkOnOff.Checked = False Then
            DirectCast(MenuTree.SelectedNode, MenuNode).ValueStart = "False"
        Else
            DirectCast(MenuTree.SelectedNode, MenuNode).ValueStart = "True"
        End If
    End Sub

    ' update value variable
    Private Sub txtValueVariable_TextChanged(sender As Object, e As EventArgs) Handles txtValueVariable.TextChanged
        If MenuTree.Nodes.Count > 0 Then
            DirectCast(MenuTree.SelectedNode, MenuNode).ValueVariable = txtValueVariable.Text
        End If
    End Sub

    ' update function label
    Private Sub cmbFunctionLabel_TextChanged(sender As Object, e As EventArgs) Handles cmbFunctionLabel.TextChanged
        If MenuTree.Nodes.Count > 0 Then
            DirectCast(MenuTree.SelectedNode, MenuNode).Subroutine = cmbFunctionLabel.Text
        End If
    End Sub

    ' update child ID for valid command
    Private Sub nmbrFunctionID_ValueChanged(sender As Object, e As EventArgs) Handles nmbrFunctionID.ValueChanged
        Try
            If MenuTree.Nodes.Count > 0 Then
                ' Convert.ToByte throws for values outside 0 to 255. The Catch reports the error
                ' and the node keeps its old ID.
                DirectCast(MenuTree.SelectedNode, MenuNode).ChildID = Convert.ToByte(nmbrFunctionID.Value)
            End If
        Catch ex As Exception
            MessageBox.Show("Error: " & Err.Description)
        End Try
    End Sub

    ' update value type
    Private Sub SelectValueType_TextChanged(sender As Object, e As EventArgs) Handles SelectValueType.SelectedIndexChanged, Me.UpdateValue
        ' Shows the inputs the chosen type uses and coerces the selected node's values to that
        ' type through SetValueType. Bit uses only the checkbox and the variable, String only the
        ' start value and the variable, and the numeric types use start, min, max and step.
        Try
            If MenuTree.Nodes.Count > 0 Then
                Select Case SelectValueType.SelectedItem
                    Case "Bit"
                        chkOnOff.Visible = True

                        txtValueStart.Visible = False
                        txtValueMin.Visible = False
                        txtValueMax.Visible = False
                        txtValueStep.Visible = False
                        txtValueVariable.Visible = True

                        lblStart.Visible = False
                        lblMin.Visible = False
                        lblMax.Visible = False
                        lblStep.Visible = False
                        lblVariable.Visible = True

                        ' For Bit, SetValueType sets the checkbox from ValueStart instead of
                        ' filling the text boxes.
                        SetValueType(MenuTree.SelectedNode, ValueTypeEnum.ValueBit)

                    Case "Byte"
                        chkOnOff.Visible = False

                        txtValueStart.Visible = True
                        txtValueMin.Visible = True
                        txtValueMax.Visible = True
                        txtValueStep.Visible = True
                        txtValueVariable.Visible = True

                        lblStart.Visible = True
                        lblMin.Visible = True
                        lblMax.Visible = True
                        lblStep.Visible = True
                        lblVariable.Visible = True

                        SetValueType(MenuTree.SelectedNode, ValueTypeEnum.ValueByte)

                    Case "Word"
                        chkOnOff.Visible = False

                        txtValueStart.Visible = True
                        txtValueMin.Visible = True
                        txtValueMax.Visible = True
                        txtValueStep.Visible = True
                        txtValueVariable.Visible = True

                        lblStart.Visible = True
                        lblMin.Visible = True
                        lblMax.Visible = True
                        lblStep.Visible = True
                        lblVariable.Visible = True

                        SetValueType(MenuTree.SelectedNode, ValueTypeEnum.ValueWord)

                    Case "Integer"
                        chkOnOff.Visible = False

                        txtValueStart.Visible = True
                        txtValueMin.Visible = True
                        txtValueMax.Visible = True
                        txtValueStep.Visible = True
                        txtValueVariable.Visible = True

                        lblStart.Visible = True
                        lblMin.Visible = True
                        lblMax.Visible = True
                        lblStep.Visible = True
                        lblVariable.Visible = True

                        SetValueType(MenuTree.SelectedNode, ValueTypeEnum.ValueInteger)

                    Case "DWord"
                        chkOnOff.Visible = False

                        txtValueStart.Visible = True
                        txtValueMin.Visible = True
                        txtValueMax.Visible = True
                        txtValueStep.Visible = True
                        txtValueVariable.Visible = True

                        lblStart.Visible = True
                        lblMin.Visible = True
                        lblMax.Visible = True
                        lblStep.Visible = True
                        lblVariable.Visible = True

                        SetValueType(MenuTree.SelectedNode, ValueTypeEnum.ValueDWord)

                    Case "Long"
                        chkOnOff.Visible = False

                        txtValueStart.Visible = True
                        txtValueMin.Visible = True
                        txtValueMax.Visible = True
                        txtValueStep.Visible = True

                        lblStart.Visible = True
                        lblMin.Visible = True
                        lblMax.Visible = True
                        lblStep.Visible = True
                        lblVariable.Visible = True

                        SetValueType(MenuTree.SelectedNode, ValueTypeEnum.ValueLong)

                    Case "Single"
                        chkOnOff.Visible = False

                        txtValueStart.Visible = True
                        txtValueMin.Visible = True
                        txtValueMax.Visible = True
                        txtValueStep.Visible = True
                        txtValueVariable.Visible = True

                        lblStart.Visible = True
                        lblMin.Visible = True
                        lblMax.Visible = True
                        lblStep.Visible = True
                        lblVariable.Visible = True

                        SetValueType(MenuTree.SelectedNode, ValueTypeEnum.ValueSingle)

                    Case "Double"
                        chkOnOff.Visible = False

                        txtValueStart.Visible = True
                        txtValueMin.Visible = True
                        txtValueMax.Visible = True
                        txtValueStep.Visible = True
                        txtValueVariable.Visible = True

                        lblStart.Visible = True
                        lblMin.Visible = True
                        lblMax.Visible = True
                        lblStep.Visible = True
                        lblVariable.Visible = True

                        SetValueType(MenuTree.SelectedNode, ValueTypeEnum.ValueDouble)

                    ' String values are saved without min, max or step, so those inputs are
                    ' hidden.
                    Case "String"
                        chkOnOff.Visible = False

                        txtValueStart.Visible = True
                        txtValueMin.Visible = False
                        txtValueMax.Visible = False
                        txtValueStep.Visible = False
                        txtValueVariable.Visible = True

                        lblStart.Visible = True
                        lblMin.Visible = False
                        lblMax.Visible = False
                        lblStep.Visible = False
                        lblVariable.Visible = True

                        SetValueType(MenuTree.SelectedNode, ValueTypeEnum.ValueString)
                End Select
            End If
        Catch
            MessageBox.Show("Error: " & Err.Description)
        End Try
    End Sub

    ' menu tree view selection
    Private Sub MenuTree_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles MenuTree.AfterSelect
        ' Sets up the buttons and panels for the selected node's type and loads its stored
        ' settings into the controls. OpenFileFormat_1_0 and SelectEntryType_TextChanged also call
        ' it with e as Nothing, so it reads only MenuTree.SelectedNode.
        If Not MenuTree.SelectedNode Is MenuTree.Nodes(0) Then
            ' The default entry cannot be made default again, so its button is shown checked and
            ' disabled.
            If DirectCast(MenuTree.SelectedNode, MenuNode).IsDefault Then
                btnSetAsDefault.Enabled = False
                btnSetAsDefault.Checked = True
            Else
                btnSetAsDefault.Enabled = True
                btnSetAsDefault.Checked = False
            End If

            btnDeleteEntry.Enabled = True
            ToolStripButtonMoveUp.Enabled = True
            ToolStripButtonMoveDown.Enabled = True
        Else
            btnDeleteEntry.Enabled = False
            ToolStripButtonMoveUp.Enabled = False
            ToolStripButtonMoveDown.Enabled = False
        End If

        Select Case DirectCast(MenuTree.SelectedNode, MenuBaseNode).EntryType
            Case EntryTypeEnum.MenuCommon
                pnlLink.Visible = False
                pnlValue.Visible = False
                pnlFunction.Visible = False

                SelectEntryType.Visible = False
                btnSetAsDefault.Visible = False
                pnlSetup.Visible = True

                txtEntryCaption.Enabled = False

                With DirectCast(MenuTree.Nodes(0), MenuRootNode)

                    ' Writing the controls raises their change handlers, which copy the same
                    ' values back into the root.
                    cmbLCDWidth.Text = .LCDWidth
                    cmbLCDBarStyle.SelectedIndex = .LCDBarStyle
                    txtBitOn.Text = .LCDOnText
                    txtBitOff.Text = .LCDOffText
                    txtStringEditCharacters.Text = .StringEditCharacters

                End With

            Case EntryTypeEnum.MenuLink
                pnlValue.Visible = False
                pnlSetup.Visible = False
                pnlFunction.Visible = False

                btnSetAsDefault.Visible = True
                SelectEntryType.Visible = True
                ' Index 0 is Link. When the index actually changes, SelectEntryType_TextChanged
                ' runs the link setup for this node.
                SelectEntryType.SelectedIndex = 0

                txtEntryCaption.Enabled = True

                ' A link with children always points into its own submenu, so only a childless
                ' link may pick a destination or change its type.
                If MenuTree.SelectedNode.Nodes.Count = 0 Then
                    ' allow to change entry type, there are no child nodes
                    pnlLink.Visible = True
                    CopyNodes(MenuTree, LinkToTree)

                    SelectEntryType.Enabled = True
                Else
                    pnlLink.Visible = False

                    SelectEntryType.Enabled = False
                End If

            Case EntryTypeEnum.MenuValue
                pnlLink.Visible = False
                pnlValue.Visible = True
                pnlSetup.Visible = False
                pnlFunction.Visible = False

                SelectEntryType.Visible = True
                SelectEntryType.Enabled = True
                btnSetAsDefault.Visible = True

                txtEntryCaption.Enabled = True

                ' Set before the value boxes are loaded, so chkReadOnlyValue_CheckedChanged
                ' enables or disables them for this node.
                chkReadOnlyValue.Checked = DirectCast(MenuTree.SelectedNode, MenuNode).ReadOnlyValue

                Dim _node As MenuNode = DirectCast(MenuTree.SelectedNode, MenuNode)
                With _node
                    txtValueStart.Text = .ValueStart
                    txtValueMin.Text = .ValueMin
                    txtValueMax.Text = .ValueMax
                    txtValueStep.Text = .ValueStep
                    txtValueVariable.Text = .ValueVariable

                    CheckBoxEEPROMPreserve.Checked = .EEPROMPreserve
                End With


                ' Index 1 is Value; the handlers use 0 to 4 for Link, Value, Function, Back and
                ' Exit.
                SelectEntryType.SelectedIndex = 1
                'update values because the event SelectValueType_TextChanged is not raised when the value type does not change
                SelectValueType.SelectedItem = Strings.Right(DirectCast(MenuTree.SelectedNode, MenuNode).ValueType.ToString(), (Len(DirectCast(MenuTree.SelectedNode, MenuNode).ValueType.ToString()) - Len("Value")))
                ' For ValueWord the item set just above is "Word", the name with its five-letter
                ' prefix dropped. The event then reaches SelectValueType_TextChanged, which
                ' coerces the node's texts through SetValueType.
                RaiseEvent UpdateValue(Me, Nothing)

            Case EntryTypeEnum.MenuFunction
                pnlLink.Visible = False
                pnlValue.Visible = False
                pnlSetup.Visible = False
                pnlFunction.Visible = True

                txtEntryCaption.Enabled = True

                ' Setting the control raises nmbrFunctionID_ValueChanged, which writes the same ID
                ' back to the node.
                nmbrFunctionID.Value = DirectCast(MenuTree.SelectedNode, MenuNode).ChildID
                cmbFunctionLabel.Text = DirectCast(MenuTree.SelectedNode, MenuNode).Subroutine

                SelectEntryType.Visible = True
                SelectEntryType.Enabled = True
                SelectEntryType.SelectedIndex = 2

            Case EntryTypeEnum.MenuBack
                pnlLink.Visible = False
                pnlValue.Visible = False
                pnlSetup.Visible = False
                pnlFunction.Visible = False

                txtEntryCaption.Enabled = True

                SelectEntryType.Visible = True
                SelectEntryType.Enabled = True
                SelectEntryType.SelectedIndex = 3

            Case EntryTypeEnum.MenuExit
                pnlLink.Visible = False
                pnlValue.Visible = False
                pnlSetup.Visible = False
                pnlFunction.Visible = False

                txtEntryCaption.Enabled = True

                btnSetAsDefault.Visible = True

                SelectEntryType.Visible = True
                SelectEntryType.Enabled = True
                SelectEntryType.SelectedIndex = 4
        End Select

        ' show caption
        txtEntryCaption.Text = MenuTree.SelectedNode.Text

    End Sub

    ' update destination menu entry
    Private Sub LinkToTree_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles LinkToTree.AfterSelect
        ' Picking a clone stores its Tag, the original entry behind it, as the selected link's
        ' destination and moves the marker image from the previous choice to this one.
        LinkToTree.BeginUpdate()

        If Not LinkToLastSelected Is Nothing Then
            LinkToLastSelected.ImageIndex = 0
            LinkToLastSelected.SelectedImageIndex = 0
        End If

        ' The link now refers to the real entry, and the save turns that reference into the
        ' entry's EntryID.
        MenuTree.SelectedNode.Tag = LinkToTree.SelectedNode.Tag
        LinkToLastSelected = LinkToTree.SelectedNode

        LinkToLastSelected.ImageIndex = 1
        LinkToLastSelected.SelectedImageIndex = 1

        LinkToTree.EndUpdate()
    End Sub

    ' tree view dragdrop handling
    Private Sub TreeView_ItemDrag(ByVal sender As Object, ByVal e As ItemDragEventArgs) Handles MenuTree.ItemDrag
        ' Only menu entries can be dragged; the root settings node is a MenuRootNode and is not
        ' one.
        If TypeOf e.Item Is MenuNode Then
            DoDragDrop(e.Item, DragDropEffects.Move)
        End If
    End Sub
    Private Sub TreeView_DragEnter(sender As Object, e As DragEventArgs) Handles MenuTree.DragEnter
        ' Accepts only data holding a MenuNode, which is what TreeView_ItemDrag passes.
        If e.Data.GetDataPresent(GetType(MenuNode)) Then
            e.Effect = DragDropEffects.Move
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub
    Private Sub TreeView_DragOver(sender As Object, e As DragEventArgs) Handles MenuTree.DragOver
        If Not e.Data.GetDataPresent(GetType(MenuNode)) Then
            Return
        End If

        Dim _TargetNode As TreeNode
        Dim _TargetTree As TreeView
        Dim _MousePoint As Point
        Dim _SourceNode As MenuNode

        _TargetTree = DirectCast(sender, TreeView)
        ' The drop target is the node under the pointer. Selecting it here is how
        ' TreeView_DragDrop later finds the target.
        _MousePoint = _TargetTree.PointToClient(New Point(e.X, e.Y))
        _TargetNode = _TargetTree.GetNodeAt(_MousePoint)

        ' The check runs only when the pointer reaches a different node.
        If Not _TargetTree.SelectedNode Is _TargetNode Then
            _TargetTree.SelectedNode = _TargetNode

            ' The loop walks up from the target through its ancestors. Meeting the dragged node
            ' means the target is that node or one of its descendants, and dropping there would
            ' attach the subtree to itself.
            _SourceNode = e.Data.GetData(GetType(MenuNode))

            ' check for drop restrictions
            While Not _TargetNode Is Nothing
                ' no move to itself
                If _TargetNode Is _SourceNode Then
                    e.Effect = DragDropEffects.None
                    Return
                End If

                ' not into any child nodes
                _TargetNode = _TargetNode.Parent
            End While

            ' no restrictions, remove node in TreeView_DragDrop
            e.Effect = DragDropEffects.Move
        End If
    End Sub

    ''' <summary>
    ''' Moves the dragged entry under the node selected during DragOver, or to the top level when
    ''' nothing is selected. The target then becomes a link to the moved entry. For the root
    ''' settings node the cast fails and the empty Catch leaves the root unchanged.
    ''' </summary>
    Private Sub TreeView_DragDrop(sender As Object, e As DragEventArgs) Handles MenuTree.DragDrop
        If Not e.Data.GetDataPresent(GetType(MenuNode)) Then
            Return
        End If

        Dim _TargetTree As TreeView = DirectCast(sender, TreeView)
        Dim _SourceNode As MenuNode
        Dim _TargetNode As TreeNode

        _SourceNode = e.Data.GetData(GetType(MenuNode))
        _TargetNode = _TargetTree.SelectedNode
        ' Removing the node first detaches it, so that Add can attach it at its new place.
        _SourceNode.Remove()

        If _TargetNode Is Nothing Then
            ' drop to root
            _TargetTree.Nodes(0).Nodes.Add(_SourceNode)
        Else
            ' drop to sub item, this only needs to change the entry type for commands
            _TargetNode.Nodes.Add(_SourceNode)
            Try
                ' After the save runs UpdateNodeIndexes, the target links to its first child
                ' rather than to this ChildID, because it now has children.
                Dim _TargetCommand As MenuNode = DirectCast(_TargetNode, MenuNode)
                _TargetCommand.SetType(EntryTypeEnum.MenuLink)
                _TargetCommand.ChildID = _SourceNode.EntryID
            Catch ex As Exception

            End Try
        End If

        ' EnsureVisible expands the new parent so the moved entry is on screen when it is
        ' selected.
        _SourceNode.EnsureVisible()
        _TargetTree.SelectedNode = _SourceNode

    End Sub

    ' save menu file
    Public Sub Save(ByVal FileName As String)
        ' save file
        SaveFileFormat_1_0(FileName)

        ' After the menu file is written, this checks that menu.inc, tickers.inc and lcd_bar.inc
        ' sit beside it with the same last-write times as the copies in menu_src. Each missing
        ' file or time mismatch keeps the count below 3, and the user is then offered to replace
        ' all three files.
        Dim _sources_present As Byte = 0 'counter for available source files
        Dim _menupath As String = IO.Path.Combine(My.Application.Info.DirectoryPath, "menu_src") 'golden reference source
        Dim _destinationpath As String = IO.Path.GetDirectoryName(FileName)
        If IO.File.Exists(IO.Path.Combine(_destinationpath, "menu.inc")) Then
            _sources_present += 1
        End If
        If IO.File.Exists(IO.Path.Combine(_destinationpath, "tickers.inc")) Then
            _sources_present += 1
        End If
        If IO.File.Exists(IO.Path.Combine(_destinationpath, "lcd_bar.inc")) Then
            _sources_present += 1
        End If
        If _sources_present = 3 Then
            ' The times must match exactly. File.Copy keeps the source's last-write time, so files
            ' copied below pass this check on the next save, while a copy edited afterwards does
            ' not.
            If IO.File.GetLastWriteTime(IO.Path.Combine(_destinationpath, "menu.inc")) - IO.File.GetLastWriteTime(IO.Path.Combine(_menupath, "menu.inc")) <> TimeSpan.Zero Then
                _sources_present -= 1
            End If
            If IO.File.GetLastWriteTime(IO.Path.Combine(_destinationpath, "tickers.inc")) - IO.File.GetLastWriteTime(IO.Path.Combine(_menupath, "tickers.inc")) <> TimeSpan.Zero Then
                _sources_present -= 1
            End If
            If IO.File.GetLastWriteTime(IO.Path.Combine(_destinationpath, "lcd_bar.inc")) - IO.File.GetLastWriteTime(IO.Path.Combine(_menupath, "lcd_bar.inc")) <> TimeSpan.Zero Then
                _sources_present -= 1
            End If
        End If
        If Not _sources_present = 3 Then

            If MessageBox.Show("The menu source files (menu.inc, lcd_bar.inc, tickers.inc) could not be found in the specified location or the file version differs. Do you want to copy them there?", "Menu source files not found/different version", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then

                Try
                    ' The file is deleted first because File.Copy without the overwrite flag fails
                    ' when the target exists. A failure on one file is reported, and the other two
                    ' are still tried.
                    IO.File.Delete(IO.Path.Combine(_destinationpath, "menu.inc"))
                    IO.File.Copy(IO.Path.Combine(_menupath, "menu.inc"), IO.Path.Combine(_destinationpath, "menu.inc"))
                Catch ee As Exception
                    MessageBox.Show(ee.Message)
                End Try
                Try
                    IO.File.Delete(IO.Path.Combine(_destinationpath, "tickers.inc"))
                    IO.File.Copy(IO.Path.Combine(_menupath, "tickers.inc"), IO.Path.Combine(_destinationpath, "tickers.inc"))
                Catch ee As Exception
                    MessageBox.Show(ee.Message)
                End Try
                Try
                    IO.File.Delete(IO.Path.Combine(_destinationpath, "lcd_bar.inc"))
                    IO.File.Copy(IO.Path.Combine(_menupath, "lcd_bar.inc"), IO.Path.Combine(_destinationpath, "lcd_bar.inc"))
                Catch ee As Exception
                    MessageBox.Show(ee.Message)
                End Try
            End If
        End If
    End Sub

    Public Sub Open(ByVal Filename As String)
        ' Reads lines until one, with its whitespace removed, equals a designer marker, then hands
        ' the reader, now positioned just after that line, to the parser for that format. A file
        ' without a marker is rejected with a message and the current menu stays.
        Dim _ReadStream As New FileStream(Filename, FileMode.Open)
        Dim _Reader As New StreamReader(_ReadStream, Encoding.UTF8)

        Dim line As String = ""
        ' find magic line
        While Not line = "###DESIGNER###" And Not line = "###DESIGNER_1_1###"
            ' Stripping whitespace lets the marker match even when indented or spaced.
            line = RemoveWhitespace(_Reader.ReadLine)
            If _Reader.EndOfStream Then
                MessageBox.Show("File does not contain valid LCD Menu Designer data!", "File open error")
                _ReadStream.Close()
                Exit Sub
            End If
        End While

        Try
            Select Case line
                Case "###DESIGNER###"
                    ' open file version 1.0
                    OpenFileFormat_1_0(_Reader)
                    UpdateNodeTags() 'create backreferences for links from child IDs

                Case "###DESIGNER_1_1###"
                    'open file version 1.1
                    OpenFileFormat_1_1(_Reader)
            End Select
        Finally
            ' The file is closed even when parsing throws, and the exception still reaches the
            ' caller.
            _ReadStream.Close()
        End Try
    End Sub

#Region "FileFormat_1_0"
    ''' <summary>
    ''' The designer data is built first, gzip-compressed into memory, because that walk also
    ''' renumbers entries and fills the counters and table IDs the include part needs. The file then
    ''' receives the constants, the entry, string and value tables, the pointer macro and finally
    ''' the compressed data as hex inside a block comment, so one file can be both included and
    ''' reopened.
    ''' </summary>
    Public Sub SaveFileFormat_1_0(ByVal Filename As String)
        ' use compressed intermediate stream to try to keep it relatively short
        Dim _CompressedStream As New MemoryStream
        Dim _CompressedReader As StreamReader
        Dim _Node As MenuNode
        Dim _Index As Byte

        ' create string index
        Dim _StringIndex(GetNodeCount(MenuTree.Nodes(0))) As String
        ' The next free slot in the string table. The array has one more slot than the tree has
        ' nodes, and each entry adds at most one distinct caption.
        Dim _StringCount As Byte = 0

        ' Closing _Writer below closes the gzip stream and finishes the compressed data. leaveOpen
        ' True keeps the MemoryStream readable afterwards.
        Using GZipper As New GZipStream(_CompressedStream, CompressionMode.Compress, True)
            Dim _Writer As New StreamWriter(GZipper, Encoding.UTF8)

            ' reset counter
            MenuNode.EntryCount = 0
            ' These totals are Shared and accumulate in SaveNodesFileFormat_1_0, so they must
            ' start from zero on every save; otherwise a second save would double them.
            MenuNode.ValueCount = 0
            MenuNode.UseValues = False
            MenuNode.UseEditValues = False
            MenuNode.ValueBitCount = 0
            MenuNode.ValueByteCount = 0
            MenuNode.ValueWordCount = 0
            MenuNode.ValueIntegerCount = 0
            MenuNode.ValueDWordCount = 0
            MenuNode.ValueLongCount = 0
            MenuNode.ValueSingleCount = 0
            MenuNode.ValueDoubleCount = 0
            MenuNode.ValueStringCount = 0
            MenuNode.UseEEPROMPreserve = False
            ' The running EEPROM checksum starts from this fixed seed on every save.
            MenuNode.EEPROMChecksum = &HAA
            ' Starts at 1, and each preserved value then adds its storage size.
            MenuNode.EEPROMSize = 1

            ' --- generate entry/value IDs ---

            ' update entry IDs for all nodes
            UpdateNodeIndexes(1, Nothing)

            ' save menu settings in new format
            With DirectCast(MenuTree.Nodes(0), MenuRootNode)
                ' Settings come first in the designer data, in the order OpenFileFormat_1_0 reads
                ' them back: width, bar style, edit characters, on text, off text and the default
                ' entry's ID.
                _Writer.WriteLine(.LCDWidth)
                _Writer.WriteLine(.LCDBarStyle)
                _Writer.WriteLine(.StringEditCharacters)
                _Writer.WriteLine(.LCDOnText)
                _Writer.WriteLine(.LCDOffText)
                ' GetDefault searches the whole menu whichever entry it is called on. The IDs were
                ' renumbered just above, so the ID written here matches the records that follow.
                _Writer.WriteLine(DirectCast(.Nodes(0), MenuNode).GetDefault().EntryID)
            End With


            ' go through tree recursively
            SaveNodesFileFormat_1_0(_Writer, MenuTree.Nodes(0).Nodes, _StringIndex, _StringCount)

            ' EOF
            _Writer.WriteLine("###EOF###")
            _Writer.Close()

            'tampering
            If MenuNode.EEPROMChecksum = 0 Then
                ' The final checksum is kept off 0 and 255 by moving those two results to 1 and
                ' 254.
                MenuNode.EEPROMChecksum = 1
            End If

            If MenuNode.EEPROMChecksum = &HFF Then
                MenuNode.EEPROMChecksum = &HFE
            End If

        End Using

        ' write stream and use uncompressed stream for appending code
        Dim _WriteStream As New FileStream(Filename, FileMode.Create)

        ' The include file is written as ASCII, so characters outside ASCII in captions or texts
        ' come out as question marks.
        Dim _FileWriter As New StreamWriter(_WriteStream, Encoding.ASCII)

        ' dump compressed intermediate stream to file
        _CompressedStream.Position = 0 ' reset position to start of stream
        _CompressedReader = New StreamReader(_CompressedStream, Encoding.UTF8)

        'write compiler directives
        _FileWriter.WriteLine("$nocompile" & vbNewLine)

        ' write compiler constants
        _FileWriter.WriteLine("Const Lcd_width = " & DirectCast(MenuTree.Nodes(0), MenuRootNode).LCDWidth)
        _FileWriter.WriteLine("Const Lcd_bar_style = " & DirectCast(MenuTree.Nodes(0), MenuRootNode).LCDBarStyle)
        _FileWriter.WriteLine("Const Lcd_bit_display_off = """ & DirectCast(MenuTree.Nodes(0), MenuRootNode).LCDOffText & """")
        _FileWriter.WriteLine("Const Lcd_bit_display_on = """ & DirectCast(MenuTree.Nodes(0), MenuRootNode).LCDOnText & """" & vbNewLine)

        ' Each constant uses a total gathered during the walk. Boolean totals convert to the text
        ' True or False.
        _FileWriter.WriteLine("Const Menu_entries_count = " & MenuNode.EntryCount)
        _FileWriter.WriteLine("Const Menu_default_entry = " & DirectCast(MenuTree.Nodes(0).Nodes(0), MenuNode).GetDefault().EntryID & vbNewLine)

        _FileWriter.WriteLine("Const Menu_values_use = " & MenuNode.UseValues)
        _FileWriter.WriteLine("Const Menu_values_edit_use = " & MenuNode.UseEditValues)
        _FileWriter.WriteLine("Const Menu_eeprom_preserve_use = " & MenuNode.UseEEPROMPreserve)
        _FileWriter.WriteLine("Const Menu_values_count = " & MenuNode.ValueCount)
        _FileWriter.WriteLine("Const Menu_value_bit_count = " & MenuNode.ValueBitCount)
        _FileWriter.WriteLine("Const Menu_value_byte_count = " & MenuNode.ValueByteCount)
        _FileWriter.WriteLine("Const Menu_value_word_count = " & MenuNode.ValueWordCount)
        _FileWriter.WriteLine("Const Menu_value_integer_count = " & MenuNode.ValueIntegerCount)
        _FileWriter.WriteLine("Const Menu_value_dword_count = " & MenuNode.ValueDWordCount)
        _FileWriter.WriteLine("Const Menu_value_long_count = " & MenuNode.ValueLongCount)
        _FileWriter.WriteLine("Const Menu_value_single_count = " & MenuNode.ValueSingleCount)
        _FileWriter.WriteLine("Const Menu_value_double_count = " & MenuNode.ValueDoubleCount)
        _FileWriter.WriteLine("Const Menu_value_string_count = " & MenuNode.ValueStringCount & vbNewLine)

        ' The checksum and size constants are written only when at least one value is preserved.
        If (MenuNode.UseEEPROMPreserve) Then
            _FileWriter.WriteLine("Const Menu_eeprom_checksum = " & MenuNode.EEPROMChecksum)
            _FileWriter.WriteLine("Const Menu_eeprom_size = " & MenuNode.EEPROMSize & vbNewLine)
        End If

        ' Execution reaching this line continues at Menu_data_jumpover, after the tables and the
        ' macro.
        _FileWriter.WriteLine("Goto Menu_data_jumpover" & vbNewLine)

        _FileWriter.WriteLine("Menu_entries:")
        _FileWriter.WriteLine("   ' Type, Text ID, Before, Next, Child")

        Dim _Line As String = ""
        ' Entries are looked up in ID order from 1 to EntryCount, so table line n belongs to entry
        ' n. UpdateNodeIndexes leaves no gaps, so every lookup finds an entry. Back entries are
        ' written as links, because their ChildID already names the parent to return to.
        For _Index = 1 To MenuNode.EntryCount
            _Node = DirectCast(MenuTree.Nodes(0).Nodes(0), MenuNode).GetNodeByIndex(_Index)
            If Not _Node Is Nothing Then
                ' create line
                Select Case _Node.EntryType
                    Case EntryTypeEnum.MenuExit
                        _Line = "Menu_exit, "
                    Case EntryTypeEnum.MenuFunction
                        _Line = "Menu_function, "
                    Case EntryTypeEnum.MenuLink
                        _Line = "Menu_link, "
                    Case EntryTypeEnum.MenuValue
                        _Line = "Menu_value, "
                    Case EntryTypeEnum.MenuBack
                        _Line = "Menu_link, "

                End Select
                ' Fields are the type, then TextID, BeforeID, NextID and ChildID, matching the
                ' comment line above the table.
                _Line = "   Data " & _Line & _Node.TextID & ", " & _Node.BeforeID & ", " & _Node.NextID & ", " & _Node.ChildID

                ' pad line for comments
                _Line = _Line & RepeatString(" ", 60 - (Len(_Line))) & "' " & _Index & ", " & _Node.Text

                If _Node.ReadOnlyValue Then
                    _Line = _Line & ", read only"
                End If

                _FileWriter.WriteLine(_Line)
            End If
        Next

        ' write string table
        _FileWriter.WriteLine(vbNewLine & "Menu_string_constants:")

        ' Strings are written in table order, so the position of each Data line equals the TextID
        ' stored on the entries.
        For _Index = 0 To (_StringCount - 1)
            ' Every table line is padded to column 60 before its trailing comment. RepeatString
            ' turns a count of zero or less into three spaces, so longer lines still get a gap.
            _Line = "   Data """ & _StringIndex(_Index) & """"

            ' pad line for comments
            _Line = _Line & RepeatString(" ", 60 - (Len(_Line))) & "' " & _Index
            _FileWriter.WriteLine(_Line)
        Next

        ' write values
        If MenuNode.UseValues Then
            _FileWriter.WriteLine(vbNewLine & "Menu_values:")
            _FileWriter.WriteLine("   ' Type, Value Child, Step/ReadOnly (if 0), Min, Max, [Init value]")

            ' _StringCount is reused here as a running value number for the comments, since the
            ' string table has already been written.
            _StringCount = 0

            For _Index = 1 To MenuNode.EntryCount
                _Node = DirectCast(MenuTree.Nodes(0).Nodes(0), MenuNode).GetNodeByIndex(_Index)
                ' Values are listed in entry ID order, and each line carries its ValueID.
                If _Node.EntryType = EntryTypeEnum.MenuValue Then
                    _StringCount = _StringCount + 1
                    _Line = "   Data "
                    Dim value_flags As String
                    ' Typing into the boxes stores raw text without checking, so the values are
                    ' coerced again before they are written.
                    _Node.ValueStart = CheckDataType(_Node.ValueStart, _Node.ValueType)
                    _Node.ValueMin = CheckDataType(_Node.ValueMin, _Node.ValueType)
                    _Node.ValueMax = CheckDataType(_Node.ValueMax, _Node.ValueType)
                    _Node.ValueStep = CheckDataType(_Node.ValueStep, _Node.ValueType)
                    value_flags = ""
                    If _Node.EEPROMPreserve Then
                        value_flags = value_flags + " + Menu_value_flag_eeprom_preserve"
                    End If
                    'ugly hack to allow for read_only var edit
                    If (Not (_Node.ReadOnlyValue)) And (_Node.ValueStep = "0") Then
                        ' In this table a step of 0 marks a value as read-only, so an editable
                        ' value with step 0 gets step 1.
                        _Node.ValueStep = "1"
                    End If
                    Select Case _Node.ValueType
                        Case ValueTypeEnum.ValueBit
                            ' For bits the step field is True for an editable value and False for
                            ' a read-only one, and the start value follows only when the bit is
                            ' editable.
                            _Node.ValueStep = (Not (_Node.ReadOnlyValue)).ToString()
                            _Line = _Line & "Menu_value_bit" & value_flags & ", " & _Node.ValueID & ", " & _Node.ValueStep
                            If Not (_Node.ValueStep = "False") Then
                                _Line = _Line & ", " & _Node.ValueStart
                            End If
                        Case ValueTypeEnum.ValueByte
                            _Line = _Line & "Menu_value_byte" & value_flags & ", " & _Node.ValueID & ", " & _Node.ValueStep & ", " & _Node.ValueMin & ", " & _Node.ValueMax
                            ' Read-only values, whose step is 0, carry no initial value. The word,
                            ' integer, long, single and double cases add a type suffix character
                            ' to every number.
                            If Not (_Node.ValueStep = "0") Then
                                _Line = _Line & ", " & _Node.ValueStart
                            End If
                        Case ValueTypeEnum.ValueWord
                            _Line = _Line & "Menu_value_word" & value_flags & ", " & _Node.ValueID & ", " & _Node.ValueStep & "%, " & _Node.ValueMin & "%, " & _Node.ValueMax & "%"
                            If Not (_Node.ValueStep = "0") Then
                                _Line = _Line & ", " & _Node.ValueStart & "%"
                            End If
                        Case ValueTypeEnum.ValueInteger
                            _Line = _Line & "Menu_value_integer" & value_flags & ", " & _Node.ValueID & ", " & _Node.ValueStep & "%, " & _Node.ValueMin & "%, " & _Node.ValueMax & "%"
                            If Not (_Node.ValueStep = "0") Then
                                _Line = _Line & ", " & _Node.ValueStart & "%"
                            End If
                        Case ValueTypeEnum.ValueDWord
                            ' DWord numbers are written as four separate bytes by
                            ' DWordToDataString instead of one number with a suffix.
                            _Line = _Line & "Menu_value_dword" & value_flags & ", " & _Node.ValueID & ", " & DWordToDataString(_Node.ValueStep) & ", " & DWordToDataString(_Node.ValueMin) & ", " & DWordToDataString(_Node.ValueMax)
                            If Not (_Node.ValueStep = "0") Then
                                _Line = _Line & ", " & DWordToDataString(_Node.ValueStart)
                            End If
                        Case ValueTypeEnum.ValueLong
                            _Line = _Line & "Menu_value_long" & value_flags & ", " & _Node.ValueID & ", " & _Node.ValueStep & "&, " & _Node.ValueMin & "&, " & _Node.ValueMax & "&"
                            If Not (_Node.ValueStep = "0") Then
                                _Line = _Line & ", " & _Node.ValueStart & "&"
                            End If
                        Case ValueTypeEnum.ValueSingle
                            _Line = _Line & "Menu_value_single" & value_flags & ", " & _Node.ValueID & ", " & _Node.ValueStep & "!, " & _Node.ValueMin & "!, " & _Node.ValueMax & "!"
                            If Not (_Node.ValueStep = "0") Then
                                _Line = _Line & ", " & _Node.ValueStart & "!"
                            End If
                        Case ValueTypeEnum.ValueDouble
                            _Line = _Line & "Menu_value_double" & value_flags & ", " & _Node.ValueID & ", " & _Node.ValueStep & "#, " & _Node.ValueMin & "#, " & _Node.ValueMax & "#"
                            If Not (_Node.ValueStep = "0") Then
                                _Line = _Line & ", " & _Node.ValueStart & "#"
                            End If
                        Case ValueTypeEnum.ValueString
                            _Line = _Line & "Menu_value_string" & value_flags & ", " & _Node.ValueID & ", " & _Node.ValueStep
                            If Not (_Node.ValueStep = "0") Then
                                _Line = _Line & ", """ & _Node.ValueStart & """"
                            End If
                    End Select

                    ' pad line for comments
                    _Line = _Line & RepeatString(" ", 60 - (Len(_Line))) & "' " & _StringCount & ", " & _Node.Text

                    If _Node.ReadOnlyValue Then
                        _Line = _Line & ", read only"
                    End If

                    _FileWriter.WriteLine(_Line)

                End If
            Next

            ' The macro maps each value's number, its ChildID, to the address of the program
            ' variable named in its settings.
            _FileWriter.WriteLine(vbNewLine & "Macro Menu_varpointers")

            For _Index = 1 To MenuNode.EntryCount
                _Node = DirectCast(MenuTree.Nodes(0).Nodes(0), MenuNode).GetNodeByIndex(_Index)

                If _Node.EntryType = EntryTypeEnum.MenuValue Then
                    ' The index is the running value number assigned during the save walk.
                    _Line = "   Menu_value_varpointer(" & _Node.ChildID & ") = Varptr(" & _Node.ValueVariable & ")"
                    ' pad line for comments
                    _Line = _Line & RepeatString(" ", 60 - (Len(_Line))) & "' " & _Node.Text & ", entry: " & _Node.EntryID & ", value: " & _Node.ValueID
                    _FileWriter.WriteLine(_Line)
                End If
            Next

            _FileWriter.WriteLine("End Macro" & vbNewLine)

            ' The character table for string editing is written only when the menu has at least
            ' one string value.
            If (MenuNode.ValueStringCount > 0) Then
                'write character table for value string editing
                _FileWriter.WriteLine("Menu_string_characters:")
                _FileWriter.WriteLine("   ' Table of characters used in string editing")
                _FileWriter.WriteLine("   Data 254                                              ' start of table, needed" & vbNewLine)

                _FileWriter.WriteLine("   Data """ & DirectCast(MenuTree.Nodes(0), MenuRootNode).StringEditCharacters & """" & vbNewLine)

                _FileWriter.WriteLine("   ' special characters with function, these are needed")
                _FileWriter.WriteLine("   Data Menu_character_backspace                         ' backspace")
                _FileWriter.WriteLine("   Data Menu_character_finish                            ' finish string editing")
                _FileWriter.WriteLine("   Data 254                                              ' end of table" & vbNewLine)
            End If

        End If

        _FileWriter.WriteLine("Menu_data_jumpover:" & vbNewLine)

        ' save designer version
        _FileWriter.WriteLine("'(")
        _FileWriter.WriteLine("###DESIGNER###")
        ' Writes two hex digits per byte and breaks the line at 80 characters, which is 40 bytes,
        ' until ReadByte returns -1 at the end of the compressed data.
        Dim _LineLength As Byte = 0
        Dim _Byte As Integer
        Do While True
            If _LineLength < 80 Then
                _Byte = _CompressedStream.ReadByte()
                If _Byte = -1 Then
                    Exit Do
                End If
                _FileWriter.Write(ByteToHex(Convert.ToByte(_Byte)))
                _LineLength = _LineLength + 2
            Else
                _FileWriter.WriteLine("")
                _LineLength = 0
            End If

        Loop
        ' OpenFileFormat_1_0 stops collecting hex when it reaches this end marker.
        _FileWriter.WriteLine(vbNewLine & "###DESIGNER_END###")
        _FileWriter.WriteLine("')")
        _FileWriter.Close()
        _WriteStream.Close()
    End Sub

    ''' <summary>
    ''' Byte order follows BitConverter, least significant byte first on little-endian machines, so
    ''' 305419896 (0x12345678) gives "120, 86, 52, 18". Callers pass strings, which convert
    ''' implicitly to UInt32, so the text must be a whole number from 0 to 4294967295; CheckDataType
    ''' keeps DWord values in that range.
    ''' </summary>
    Public Function DWordToDataString(ByVal Dword As UInt32) As String
        Dim _Bytes() As Byte = BitConverter.GetBytes(Dword)

        Return _Bytes(0) & ", " & _Bytes(1) & ", " & _Bytes(2) & ", " & _Bytes(3)
    End Function

    ' update all indexes for entries and values recursively
    Public Sub UpdateNodeIndexes(Optional ByRef Counter As Integer = 1, Optional ByVal Tree As TreeNodeCollection = Nothing)
        ' Numbers the entries depth-first in tree order, each parent before its children, through
        ' the ByRef counter, so the IDs run from 1 to N with no gaps. A top entry with two
        ' children gets 1 and the children 2 and 3, and the next top entry gets 4. Every entry
        ' with children gets its first child as Tag, so it links into its submenu.
        If Tree Is Nothing Then
            Tree = MenuTree.Nodes(0).Nodes
        End If

        For Each _ChildNode As MenuNode In Tree
            ' set current entry ID
            _ChildNode.EntryID = Counter
            Counter += 1

            If _ChildNode.Nodes.Count > 0 Then
                'set Tag to the first subnode
                _ChildNode.Tag = _ChildNode.Nodes(0)
            End If

            ' call for every child branch
            UpdateNodeIndexes(Counter, _ChildNode.Nodes)

        Next _ChildNode
    End Sub
    ''' <summary>
    ''' After loading, rebuilds each link's Tag from its saved ChildID by looking up the entry with
    ''' that ID. It runs once all nodes exist, so links to entries stored later in the file are
    ''' resolved too.
    ''' </summary>
    Public Sub UpdateNodeTags(Optional ByVal Tree As TreeNodeCollection = Nothing)

        ' if used with no parameter, start with main root
        If Tree Is Nothing Then
            Tree = MenuTree.Nodes(0).Nodes
        End If

        For Each _ChildNode As MenuNode In Tree
            If _ChildNode.EntryType = EntryTypeEnum.MenuLink Then ' is this a link node?
                'then set tag from ID
                _ChildNode.Tag = DirectCast(MenuTree.Nodes(0), MenuBaseNode).GetNodeByIndex(_ChildNode.ChildID)
            End If
            UpdateNodeTags(_ChildNode.Nodes)
        Next _ChildNode


    End Sub

    ' save node recursively
    Public Sub SaveNodesFileFormat_1_0(ByVal Writestream As StreamWriter, ByVal Tree As TreeNodeCollection, ByRef StringData As String(), ByRef StringIndex As Byte)
        ' Writes every node of one sibling level before descending, so a parent's record always
        ' comes before its children's. OpenFileFormat_1_0 relies on this to find parents.
        ' Record per node: parent ID, EntryID, type name, caption, value fields for value entries,
        ' then ChildID.
        Dim FirstEntry As MenuNode = Nothing
        ' FirstEntry and LastEntry close the sibling ring. Siblings with IDs 2, 5 and 7 get NextID
        ' 5, 7, 2 and BeforeID 7, 2, 5. The second loop is separate so that a whole level's IDs,
        ' text indexes and counters are settled before any child level is walked.
        Dim LastEntry As MenuNode = Nothing

        For Each _ChildNode As MenuNode In Tree
            ' remember first entry
            If FirstEntry Is Nothing Then
                FirstEntry = _ChildNode
            End If

            ' update pointers
            If Not LastEntry Is Nothing Then
                _ChildNode.BeforeID = LastEntry.EntryID
                LastEntry.NextID = _ChildNode.EntryID
            End If

            ' update entry counter
            MenuNode.EntryCount = MenuNode.EntryCount + 1

            ' write parent
            If _ChildNode.Parent Is MenuTree.Nodes(0) Then
                ' Parent 0 stands for the root settings node, which has no EntryID.
                Writestream.WriteLine("0")
            Else
                Writestream.WriteLine(DirectCast(_ChildNode.Parent, MenuNode).EntryID)
            End If


            ' write ID and entry type
            Writestream.WriteLine(_ChildNode.EntryID)
            Writestream.WriteLine(_ChildNode.EntryType.ToString())


            ' write text pointer
            Writestream.WriteLine(_ChildNode.Text)

            ' update string index
            If SearchString(StringData, _ChildNode.Text) = -1 Then
                ' Each distinct caption is stored once, so two entries both captioned "Back" share
                ' one TextID.
                StringData(StringIndex) = _ChildNode.Text
                _ChildNode.TextID = StringIndex
                StringIndex = StringIndex + 1
            Else
                _ChildNode.TextID = SearchString(StringData, _ChildNode.Text)
            End If

            ' handle entry types
            Select Case _ChildNode.EntryType
                Case EntryTypeEnum.MenuValue ' value entry
                    ' Each value entry raises ValueCount, and that running count becomes its
                    ' ChildID below, so values are numbered 1, 2, 3 in this walk's order across
                    ' all types.
                    MenuNode.ValueCount = MenuNode.ValueCount + 1
                    MenuNode.UseValues = True
                    ' write value type
                    Writestream.WriteLine(_ChildNode.ValueType.ToString())
                    ' The record order is value type, start, preserve flag, variable and read-only
                    ' flag, then min, max and step for numeric types; OpenFileFormat_1_0 reads the
                    ' lines in the same order.
                    Writestream.WriteLine(_ChildNode.ValueStart)
                    Writestream.WriteLine(_ChildNode.EEPROMPreserve.ToString())
                    Writestream.WriteLine(_ChildNode.ValueVariable)
                    Writestream.WriteLine(_ChildNode.ReadOnlyValue)

                    ' write value extent for applicable data types
                    If _ChildNode.ValueType = ValueTypeEnum.ValueByte Or _ChildNode.ValueType = ValueTypeEnum.ValueWord Or _ChildNode.ValueType = ValueTypeEnum.ValueInteger Or _ChildNode.ValueType = ValueTypeEnum.ValueDWord Or _ChildNode.ValueType = ValueTypeEnum.ValueLong Or _ChildNode.ValueType = ValueTypeEnum.ValueSingle Or _ChildNode.ValueType = ValueTypeEnum.ValueDouble Then
                        ' Bit and String values store no limits, so their records are three lines
                        ' shorter.
                        Writestream.WriteLine(_ChildNode.ValueMin)
                        Writestream.WriteLine(_ChildNode.ValueMax)
                        Writestream.WriteLine(_ChildNode.ValueStep)
                    End If

                    'handle value and singles type counters within value ID handler
                    _ChildNode.ChildID = MenuNode.ValueCount
                    ' ValueID becomes the value's position among values of its own type, so the
                    ' second Byte value gets 2 whatever values of other types came before it.
                    _ChildNode.ValueID = 0
                    If Not (_ChildNode.ReadOnlyValue) Then
                        MenuNode.UseEditValues = True
                    Else
                        ' A read-only value is never preserved, and its flag is cleared on the
                        ' node itself.
                        _ChildNode.EEPROMPreserve = False
                    End If
                    Select Case _ChildNode.ValueType
                        Case ValueTypeEnum.ValueBit
                            MenuNode.ValueBitCount += 1
                            _ChildNode.ValueID = MenuNode.ValueBitCount
                            If (_ChildNode.ReadOnlyValue) Then
                                _ChildNode.ValueStep = "0"
                            Else
                                _ChildNode.ValueStep = "1"
                            End If
                            If _ChildNode.EEPROMPreserve Then
                                ' EEPROMSize grows by the size of each preserved value: 1 for Bit
                                ' and Byte, 2 for Word and Integer, 4 for DWord, Long and Single,
                                ' 8 for Double, and MaxValueStringSize for String. A preserved
                                ' Word and a preserved Double give 1 + 2 + 8 = 11.
                                MenuNode.EEPROMSize += 1
                            End If
                        Case ValueTypeEnum.ValueByte
                            MenuNode.ValueByteCount += 1
                            _ChildNode.ValueID = MenuNode.ValueByteCount
                            If (_ChildNode.ReadOnlyValue) Then
                                _ChildNode.ValueStep = "0"
                            End If
                            If _ChildNode.EEPROMPreserve Then
                                MenuNode.EEPROMSize += 1
                            End If
                        Case ValueTypeEnum.ValueWord
                            MenuNode.ValueWordCount += 1
                            _ChildNode.ValueID = MenuNode.ValueWordCount
                            If (_ChildNode.ReadOnlyValue) Then
                                _ChildNode.ValueStep = "0"
                            End If
                            If _ChildNode.EEPROMPreserve Then
                                MenuNode.EEPROMSize += 2
                            End If
                        Case ValueTypeEnum.ValueInteger
                            MenuNode.ValueIntegerCount += 1
                            _ChildNode.ValueID = MenuNode.ValueIntegerCount
                            If (_ChildNode.ReadOnlyValue) Then
                                _ChildNode.ValueStep = "0"
                            End If
                            If _ChildNode.EEPROMPreserve Then
                                MenuNode.EEPROMSize += 2
                            End If
                        Case ValueTypeEnum.ValueDWord
                            MenuNode.ValueDWordCount += 1
                            _ChildNode.ValueID = MenuNode.ValueDWordCount
                            If (_ChildNode.ReadOnlyValue) Then
                                _ChildNode.ValueStep = "0"
                            End If
                            If _ChildNode.EEPROMPreserve Then
                                MenuNode.EEPROMSize += 4
                            End If
                        Case ValueTypeEnum.ValueLong
                            MenuNode.ValueLongCount += 1
                            _ChildNode.ValueID = MenuNode.ValueLongCount
                            If (_ChildNode.ReadOnlyValue) Then
                                _ChildNode.ValueStep = "0"
                            End If
                            If _ChildNode.EEPROMPreserve Then
                                MenuNode.EEPROMSize += 4
                            End If
                        Case ValueTypeEnum.ValueSingle
                            MenuNode.ValueSingleCount += 1
                            _ChildNode.ValueID = MenuNode.ValueSingleCount
                            If (_ChildNode.ReadOnlyValue) Then
                                _ChildNode.ValueStep = "0"
                            End If
                            If _ChildNode.EEPROMPreserve Then
                                MenuNode.EEPROMSize += 4
                            End If
                        Case ValueTypeEnum.ValueDouble
                            MenuNode.ValueDoubleCount += 1
                            _ChildNode.ValueID = MenuNode.ValueDoubleCount
                            If (_ChildNode.ReadOnlyValue) Then
                                _ChildNode.ValueStep = "0"
                            End If
                            If _ChildNode.EEPROMPreserve Then
                                MenuNode.EEPROMSize += 8
                            End If
                        Case ValueTypeEnum.ValueString
                            MenuNode.ValueStringCount += 1
                            _ChildNode.ValueID = MenuNode.ValueStringCount
                            If (_ChildNode.ReadOnlyValue) Then
                                _ChildNode.ValueStep = "0"
                            Else
                                _ChildNode.ValueStep = "1"
                            End If
                            If _ChildNode.EEPROMPreserve Then
                                ' A preserved string reserves MaxValueStringSize bytes, 13 on a
                                ' 16-wide display.
                                MenuNode.EEPROMSize += MenuNode.MaxValueStringSize
                            End If
                    End Select
                    'update checksum
                    If (_ChildNode.EEPROMPreserve) Then
                        ' The checksum folds in the numeric ValueType and then the ValueID of each
                        ' preserved value, in walk order. Adding, retyping or reordering preserved
                        ' values therefore changes Menu_eeprom_checksum.
                        MenuNode.UseEEPROMPreserve = True
                        MenuNode.EEPROMChecksum = Crc8Private.ComputeRunningChecksum(_ChildNode.ValueType, MenuNode.EEPROMChecksum)
                        MenuNode.EEPROMChecksum = Crc8Private.ComputeRunningChecksum(_ChildNode.ValueID, MenuNode.EEPROMChecksum)
                    End If

                Case EntryTypeEnum.MenuLink ' link entry
                    ' a destination deleted from the tree falls back to the first entry, the
                    ' default destination of new links
                    If DirectCast(_ChildNode.Tag, TreeNode).TreeView Is Nothing Then
                        ' TreeView is Nothing for a node that is no longer in any tree view, which
                        ' is what a deleted destination becomes.
                        _ChildNode.Tag = MenuTree.Nodes(0).Nodes(0)
                    End If
                    ' write destination node as child
                    _ChildNode.ChildID = DirectCast(_ChildNode.Tag, MenuNode).EntryID

                Case EntryTypeEnum.MenuBack ' back entry
                    ' write parent as child
                    _ChildNode.ChildID = DirectCast(_ChildNode.Parent, MenuNode).EntryID
            End Select

            ' write child
            Writestream.WriteLine(_ChildNode.ChildID)

            ' remember last node
            LastEntry = _ChildNode

            ' update pointers of first and last node if this is the last item in the current branch and again the first one
            If _ChildNode.NextNode Is Nothing Then
                ' The last sibling closes the ring. A lone sibling ends with both IDs pointing at
                ' itself.
                _ChildNode.NextID = FirstEntry.EntryID
                FirstEntry.BeforeID = _ChildNode.EntryID
            End If
        Next _ChildNode

        ' descend recursively
        For Each _ChildNode As MenuNode In Tree
            ' Descends only after the whole level has been written, so every parent's record comes
            ' before its children's.
            SaveNodesFileFormat_1_0(Writestream, _ChildNode.Nodes, StringData, StringIndex)
        Next _ChildNode
    End Sub


    ''' <summary>
    ''' Collects the hex lines that follow the marker up to the end marker, rebuilds the gzip data
    ''' in memory and decompresses it. It then resets the form with NewMenu and replays the records
    ''' written by SaveNodesFileFormat_1_0. A parent is found by its EntryID through GetNodeByIndex,
    ''' which works because a parent's record always comes before its children's.
    ''' </summary>
    Public Sub OpenFileFormat_1_0(ByVal ReadStream As StreamReader)

        ' setup decompressor
        Dim _CompressedStream As New MemoryStream
        Dim _GZipper As GZipStream
        Dim _CompressedReader As StreamReader
        Dim _HexPair As String

        ' read compressed blocks from file and convert to uncompressed format
        _HexPair = ""
        Do
            ' Whitespace is stripped, so line breaks and indentation in the hex block do not
            ' matter. _HexPair carries a half pair over to the next line.
            Dim _line As String = RemoveWhitespace(ReadStream.ReadLine)

            ' only collect compressed data until file end marker
            If _line = "###DESIGNER_END###" Then Exit Do
            ' go though all chars in line
            For Each c As Char In _line

                _HexPair = _HexPair & c
                If Len(_HexPair) = 2 Then
                    ' CInt reads "&H" plus two hex digits, so "ff" becomes 255.
                    _CompressedStream.WriteByte(CByte(CInt("&H" & _HexPair)))
                    _HexPair = ""
                End If

            Next
        Loop


        ' Rewinds the collected bytes so the gzip stream decompresses from the start.
        _CompressedStream.Position = 0
        ' set up decompressor
        _GZipper = New GZipStream(_CompressedStream, CompressionMode.Decompress)
        _CompressedReader = New StreamReader(_GZipper, Encoding.UTF8)


        ' reset tree values
        Dim _IsEnd As Boolean = _CompressedReader.EndOfStream
        ' An invalid hex digit throws before this point, leaving the current menu in place. From
        ' here on the loaded settings overwrite NewMenu's defaults.
        NewMenu()

        ' load menu settings
        DirectCast(MenuTree.Nodes(0), MenuRootNode).LCDWidth() = _CompressedReader.ReadLine()
        ' Each line converts implicitly to its field's type. LCDWidth goes through its property,
        ' so MaxValueStringSize follows it.
        DirectCast(MenuTree.Nodes(0), MenuRootNode).LCDBarStyle = _CompressedReader.ReadLine()
        DirectCast(MenuTree.Nodes(0), MenuRootNode).StringEditCharacters = _CompressedReader.ReadLine()
        DirectCast(MenuTree.Nodes(0), MenuRootNode).LCDOnText = _CompressedReader.ReadLine()
        DirectCast(MenuTree.Nodes(0), MenuRootNode).LCDOffText = _CompressedReader.ReadLine()
        ' load personalized default entry ID
        Dim _default As Byte
        ' The default flag is applied only after every node exists.
        _default = _CompressedReader.ReadLine()

        ' load tree
        Do
            Dim _line As String = _CompressedReader.ReadLine
            If _line = "###EOF###" Then
                Exit Do
            Else
                Dim _value_type As String

                ' create a new node
                Dim _ChildNode As New MenuNode
                ' The first line of each record is the parent's EntryID, and 0 means top level.
                Dim _Parent As Byte = _line

                ' find parent node
                If _Parent = 0 Then
                    ' no parent, so add node to main root
                    MenuTree.Nodes(0).Nodes.Add(_ChildNode)
                Else

                    ' add node to parent
                    _ChildNode.GetNodeByIndex(_Parent).Nodes.Add(_ChildNode)
                End If

                ' read entry ID (custom or auto generated)
                _ChildNode.EntryID = _CompressedReader.ReadLine

                ' read entry type
                _ChildNode.SetType(StringToEntryTypeEnum(_CompressedReader.ReadLine))

                ' read text
                _ChildNode.Text = _CompressedReader.ReadLine

                ' Only value records carry value lines; the other types go straight to ChildID.
                If _ChildNode.EntryType = EntryTypeEnum.MenuValue Then
                    ' read value entry type
                    _value_type = _CompressedReader.ReadLine
                    _ChildNode.ValueType = StringToValueTypeEnum(_value_type)

                    ' read start
                    _ChildNode.ValueStart = _CompressedReader.ReadLine

                    'read value and handle legacy (1.0 Beta files)
                    _ChildNode.ValueVariable = _CompressedReader.ReadLine
                    ' Older records have no preserve flag and hold the variable name in this line.
                    ' If the line parses as a Boolean it was the flag, which TryParse stores in
                    ' EEPROMPreserve, and the variable is on the next line. If parsing fails,
                    ' TryParse leaves EEPROMPreserve False.
                    If Boolean.TryParse(_ChildNode.ValueVariable, _ChildNode.EEPROMPreserve) Then 'read parsed boolean value
                        _ChildNode.ValueVariable = _CompressedReader.ReadLine
                    End If

                    'read read_only value
                    _ChildNode.ReadOnlyValue = _CompressedReader.ReadLine
                    ' Read-only values are never preserved, as on save.
                    If (_ChildNode.ReadOnlyValue) Then
                        _ChildNode.EEPROMPreserve = False
                    End If


                    If (_ChildNode.ValueType = ValueTypeEnum.ValueByte Or _ChildNode.ValueType = ValueTypeEnum.ValueWord Or _ChildNode.ValueType = ValueTypeEnum.ValueInteger Or _ChildNode.ValueType = ValueTypeEnum.ValueDWord Or _ChildNode.ValueType = ValueTypeEnum.ValueLong Or _ChildNode.ValueType = ValueTypeEnum.ValueSingle Or _ChildNode.ValueType = ValueTypeEnum.ValueDouble) Then
                        _ChildNode.ValueMin = _CompressedReader.ReadLine
                        _ChildNode.ValueMax = _CompressedReader.ReadLine
                        _ChildNode.ValueStep = _CompressedReader.ReadLine
                    End If
                End If

                ' read command
                _ChildNode.ChildID = _CompressedReader.ReadLine
                ' functions made after loading get IDs above the loaded ones
                If _ChildNode.EntryType = EntryTypeEnum.MenuFunction AndAlso _ChildNode.ChildID >= MenuNode._FunctionIDPool Then
                    ' With loaded function IDs 2 and 5, the pool ends at 6.
                    MenuNode._FunctionIDPool = _ChildNode.ChildID + 1
                End If
            End If
        Loop

        ' close stream
        _CompressedStream.Close()

        ' set default
        DirectCast(MenuTree.Nodes(0).Nodes(0), MenuNode).GetNodeByIndex(_default).IsDefault = True

        ' Expanding every branch shows the loaded menu in full.
        MenuTree.Nodes(0).ExpandAll()
        ' NewMenu left the root selected; show its loaded settings in the root panel.
        MenuTree_AfterSelect(MenuTree, Nothing)
    End Sub
#End Region
#Region "FileFormat_1_1"

    Public Sub SaveFileFormat_1_1(ByVal FileName As String)
        ' begin writing
        Dim _WriteStream As New FileStream(FileName, FileMode.Create)
        Dim _Writer As New StreamWriter(_WriteStream, Encoding.Unicode)

    End Sub
    Public Sub OpenFileFormat_1_1(ByVal ReadStream As StreamReader)
    End Sub

#End Region

#Region "DataHelperFunctions"

    ' check string data format and change to proper one
    Private Function CheckDataType(ByVal Data As String, Optional ByVal SetToType As ValueTypeEnum = ValueTypeEnum.ValueBit) As String
        'get pre-processing information
        Dim data_is_bool As Boolean
        ' First scans the text: a leading "-" marks it signed, "." or "," marks a fraction, and
        ' any character other than digits, "-", "." and "," marks it non-numeric, in which case
        ' only "True" and "False" are recognised. Each numeric type then turns non-numeric text
        ' into 0; the integer types also round fractions half up and clamp to their range. Empty
        ' text passes numeric types unchanged and becomes "False" for Bit.
        Dim float_present As Boolean
        Dim signed As Boolean
        Dim char_illegal_present As Boolean
        If Len(Data) > 0 Then
            If Mid(Data, 1, 1) = "-" Then
                signed = True
            End If
            Dim letter As Char
            For Each letter In Data
                If letter = "." Or letter = "," Then
                    float_present = True
                End If
                If Not (letter = "0" Or letter = "1" Or letter = "2" Or letter = "3" Or letter = "4" Or letter = "5" Or letter = "6" Or letter = "7" Or letter = "8" Or letter = "9" Or letter = "-" Or letter = "." Or letter = ",") Then
                    char_illegal_present = True
                End If

            Next
            If (char_illegal_present) Then 'check for booleans- only do this for non-numeric types
                If Data = "True" Or Data = "False" Then
                    data_is_bool = True
                End If
            End If
        End If


        'process input
        Select Case SetToType
            Case ValueTypeEnum.ValueBit
                If Not (data_is_bool) Then
                    ' Any text other than exactly "True" or "False", numbers included, becomes
                    ' "False".
                    Data = "False"
                End If
            Case ValueTypeEnum.ValueByte
                If (char_illegal_present) Then
                    Data = "0"
                Else
                    If (float_present) Then
                        ' Val reads "12.6" as 12.6, and Int(13.1) gives 13, while "12.4" gives 12.
                        ' Val stops at a comma, so "12,6" counts as 12 and stays 12.
                        Data = Int(Val(Data) + 0.5).ToString() 'round up to next non-fractional integer
                    End If
                    If (signed) Then
                        ' The sign is dropped rather than clamped to 0, so "-7" becomes "7".
                        Data = Math.Abs(Val(Data))
                    End If
                    ' "300" becomes "255".
                    If (Val(Data) > 255) Then
                        Data = "255"
                    End If
                End If
            Case ValueTypeEnum.ValueWord
                If (char_illegal_present) Then
                    Data = "0"
                Else
                    If (float_present) Then
                        Data = Int(Val(Data) + 0.5).ToString()
                    End If
                    If (signed) Then
                        Data = Math.Abs(Val(Data))
                    End If
                    If (Val(Data) > 65535) Then
                        Data = "65535"
                    End If
                End If
            Case ValueTypeEnum.ValueDWord
                If (char_illegal_present) Then
                    Data = "0"
                Else
                    If (float_present) Then
                        Data = Int(Val(Data) + 0.5).ToString()
                    End If
                    If (signed) Then
                        Data = Math.Abs(Val(Data))
                    End If
                    If (Val(Data) > 4294967295) Then
                        Data = "4294967295"
                    End If
                End If
            Case ValueTypeEnum.ValueInteger
                If (char_illegal_present) Then
                    Data = "0"
                Else
                    If (float_present) Then
                        Data = Int(Val(Data) + 0.5).ToString()
                    End If
                    ' "40000" becomes "32767" and "-40000" becomes "-32768", with no sign removal
                    ' for signed types.
                    If (Val(Data) > 32767) Then
                        Data = "32767"
                    End If
                    If (Val(Data) < -32768) Then
                        Data = "-32768"
                    End If
                End If
            Case ValueTypeEnum.ValueLong
                If (char_illegal_present) Then
                    Data = "0"
                Else
                    If (float_present) Then
                        Data = Int(Val(Data) + 0.5).ToString()
                    End If
                    If (Val(Data) > 2147483647) Then
                        Data = "2147483647"
                    End If
                    If (Val(Data) < -2147483648) Then
                        Data = "-2147483648"
                    End If
                End If
            Case ValueTypeEnum.ValueSingle
                If (char_illegal_present) Then
                    Data = "0.0"
                Else
                    ' Only magnitudes are limited, to at most 3.4e38 and, for values other than
                    ' zero, at least 1.5e-45, with the sign kept. No rounding is done.
                    If Math.Abs(Val(Data)) > 3.4 * 10 ^ 38 Then
                        Data = 3.4 * 10 ^ 38
                        If (signed) Then
                            Data = (-1 * Data).ToString()
                        End If
                    End If
                    If Math.Abs(Val(Data)) < 1.5 * 10 ^ -45 And Not Val(Data) = 0 Then
                        Data = 1.5 * 10 ^ -45
                        If (signed) Then
                            Data = (-1 * Data).ToString()
                        End If
                    End If
                End If
            Case ValueTypeEnum.ValueDouble
                If (char_illegal_present) Then
                    Data = "0.0"
                Else
                    ' Magnitudes above 1.7e308 are limited to that value with the sign kept.
                    If Math.Abs(Val(Data)) > 1.7 * 10 ^ 308 Then
                        Data = 1.7 * 10 ^ 308
                        If (signed) Then
                            Data = (-1 * Data).ToString()
                        End If
                    End If
                    If Math.Abs(Val(Data)) < 0 And Not Val(Data) = 0 Then
                        Data = 0
                        If (signed) Then
                            Data = (-1 * Data).ToString()
                        End If
                    End If
                End If

        End Select

        Return Data
    End Function

    Private Function FindWords(TextSearched As String, Paragraph As String) As Integer

        Dim start = 0, count = 0

        Do
            start = TextSearched.IndexOf(Paragraph, start)
            If start <> -1 Then
                count = count + 1
                start = start + Paragraph.Length
            End If

        Loop While start <> -1

        Return count

    End Function

    ' search string data for matching index
    Private Function SearchString(ByRef StringData As String(), ByVal SearchText As String) As Integer
        ' Returns the index of the first slot equal to SearchText, or -1 when no slot matches.
        Dim _Index As Byte = 0

        For Each _Item As String In StringData
            If _Item = SearchText Then
                Return _Index
            End If
            _Index += 1
        Next _Item

        Return -1
    End Function

    ' create repeating string
    Private Function RepeatString(ByVal Repeat As String, ByVal Times As Integer) As String
        ' A count of zero or less still gives three copies, which keeps a gap before the comments
        ' of overlong table lines. RepeatString("0", 1) gives "0".
        RepeatString = ""

        If Times <= 0 Then
            Times = 3
        End If

        For Counter As Integer = 1 To Times
            RepeatString = RepeatString & Repeat
        Next

    End Function

    ' convert byte to hex string with 2 characters using padding as needed
    Private Function ByteToHex(ByVal Value As Byte, Optional ByVal Length As Byte = 2) As String
        ' Convert.ToString in base 16 gives lowercase digits without padding, so 10 becomes "a"
        ' and is padded to "0a".
        Dim _String As String

        _String = Convert.ToString(Value, 16)
        If Len(_String) < Length Then
            _String = RepeatString("0", Length - Len(_String)) & _String
        End If

        Return _String
    End Function

    ' helper function to remove whitespace between file format strings
    Private Function RemoveWhitespace(in_string As String) As String
        ' The pattern \s* removes all whitespace anywhere in the text, so "  ###DESIGNER###  "
        ' matches the marker. A Nothing input, as ReadLine returns past the end of the stream,
        ' makes Regex.Replace throw.
        Dim reg_exp As Regex
        Dim out_string As String

        reg_exp = New Regex("\s*")

        out_string = reg_exp.Replace(in_string, "")

        RemoveWhitespace = out_string
    End Function

#End Region
    ''' <summary>
    ''' Handles the /writeversion switch, sizes the window so that both tool strips fit side by
    ''' side, fixes the splitter, stacks the four settings panels in one place, creates the empty
    ''' menu and fills the CRC table.
    ''' </summary>
    Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles Me.Load
        'COMND Line stuff
        For Each _Argument As String In My.Application.CommandLineArgs
            Select Case (_Argument.ToLower())
                Case "/writeversion"
                    ' Application.Exit does not stop this handler, so the rest of Load still runs
                    ' before the application closes.
                    Call ModuleSetupScripter.SetupScripter.WriteVersionInfo("")
                    Application.Exit()
            End Select
        Next
        'this is for fitting the UI to minimal widths needed
        Dim dropdown As Integer = 0
        Dim menulink As Integer = 0

        'we've to account for the following item properties: Margin (Which is shared with adjacent components) and padding
        Dim _item As ToolStripItem
        For Each _item In ToolStripMenu.Items
            ' For each item this sums its width, padding and margin plus one pixel, then adds the
            ' strip's own padding and margin plus 10. The setup strip below uses 15 instead.
            dropdown = dropdown + _item.Width + _item.Padding.Horizontal + _item.Margin.Horizontal + 1
        Next _item
        dropdown = dropdown + ToolStripMenu.Padding.Horizontal + ToolStripMenu.Margin.Horizontal + 10

        For Each _item In ToolStripSetup.Items
            menulink = menulink + _item.Width + _item.Padding.Horizontal + _item.Margin.Horizontal + 1
        Next _item
        menulink = menulink + ToolStripSetup.Padding.Horizontal + ToolStripSetup.Margin.Horizontal + 15

        ' The left strip's width becomes the fixed splitter distance, and Panel2 keeps its size
        ' when the window is resized.
        Me.Width = dropdown + menulink + 10
        SplitContainer.SplitterDistance = dropdown
        SplitContainer.FixedPanel = FixedPanel.Panel2
        SplitContainer.IsSplitterFixed = True

        ToolStripMenu.Height = ToolStripSetup.Height

        ' All four settings panels fill the same area, and the handlers show one at a time through
        ' Visible.
        pnlFunction.Dock = DockStyle.Fill
        pnlLink.Dock = DockStyle.Fill
        pnlValue.Dock = DockStyle.Fill
        pnlSetup.Dock = DockStyle.Fill

        SelectValueType.SelectedIndex = 0

        ' load default menu
        NewMenu()
        ' The CRC table must be filled before any save computes the EEPROM checksum.
        Crc8Private.Init()

        ' load default entry and set to unnamed menu file
        SelectValueType.SelectedIndex = 0
        ' Drops the " - New Menu" suffix that NewMenu put in the title.
        Me.Text = "LCD Menu Designer " & My.Application.Info.Version.ToString()

    End Sub


    ''' <summary>
    ''' Parses the chosen file and its includes into fresh lists and swaps them in only when parsing
    ''' succeeded, so a failed parse keeps the earlier function labels and variable suggestions.
    ''' </summary>
    Private Sub btnLoadLabelsFromFile_Click(sender As Object, e As EventArgs) Handles btnLoadLabelsFromFile.Click
        'load possible labels from selected source file
        If OpenFileDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
            Dim working_ListVariables As List(Of String)
            Dim working_ListSubroutines As List(Of String)
            working_ListVariables = New List(Of String)()
            working_ListSubroutines = New List(Of String)()
            If (ParseSourceFile(OpenFileDialog.FileName, working_ListVariables, working_ListSubroutines)) Then
                VariableList = working_ListVariables
                SubroutineList = working_ListSubroutines
                cmbFunctionLabel.Items.Clear()
                cmbFunctionLabel.Items.AddRange(SubroutineList.ToArray())
                txtValueVariable.AutoCompleteCustomSource.Clear()
                txtValueVariable.AutoCompleteCustomSource.AddRange(VariableList.ToArray())
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads a source file line by line, skipping lines that start with a quote and lines inside
    ''' "'(" to "')" blocks. It collects declared variable names, subroutine names and labels into
    ''' the ByRef lists and follows #include lines recursively. It returns False when opening or
    ''' reading fails; an include's result overwrites the flag, so the last include parsed decides.
    ''' </summary>
    Public Function ParseSourceFile(ByVal FileName As String, ByRef ParsedVariableList As List(Of String), ByRef ParsedSubroutineList As List(Of String), Optional ByVal ParseIncludes As Boolean = True) As Boolean
        Dim success As Boolean
        Dim _ReadStream As FileStream = Nothing
        Try
            _ReadStream = New FileStream(FileName, FileMode.Open)
            Dim _Reader As New StreamReader(_ReadStream)
            Dim _currentline As String
            Dim comment_active As Boolean
            Dim index, space_count As Integer
            Dim tokens() As String
            Dim variables() As String
            Dim variables_cumulative As String

            _currentline = ""
            comment_active = False
            success = True

            Do While (Not (_Reader.EndOfStream))
                'discover lots of things
                _currentline = _Reader.ReadLine()


                'handle block_comments
                If _currentline.Contains("'(") Then
                    ' The close check runs second, so a line containing both markers ends with the
                    ' block inactive.
                    comment_active = True
                End If
                If _currentline.Contains("')") Then
                    comment_active = False
                End If

                If Not (_currentline.Trim().StartsWith("'")) And Not (comment_active) Then ' handle uncommented out stuff

                    'find include files
                    If ParseIncludes And _currentline.ToLower().Contains("#include") Then
                        ' The include name is the text between the first two double quotes,
                        ' resolved against this file's folder. Nested includes are parsed with
                        ' ParseIncludes at its default True.
                        index = _currentline.IndexOf("""")
                        success = ParseSourceFile(Path.Combine(Path.GetDirectoryName(FileName), _currentline.Substring(index + 1, _currentline.IndexOf("""", index + 1) - index - 1)), ParsedVariableList, ParsedSubroutineList)
                    End If


                    'dim variables
                    If (_currentline.ToLower().Contains("dim")) Then
                        ' A "dim" counts only with a space or the line start before it, a space
                        ' after it and " as " somewhere on the line, so all three checks must
                        ' pass.
                        space_count = 0
                        index = _currentline.ToLower().IndexOf("dim")
                        If index = 0 Then
                            space_count = space_count + 1
                        ElseIf _currentline.Substring(index - 1, 1) = " " Then
                            space_count = space_count + 1
                        End If
                        If _currentline.Length > index + 3 AndAlso _currentline.Substring(index + 3, 1) = " " Then
                            space_count = space_count + 1
                        End If
                        If _currentline.ToLower().Contains(" as ") Then
                            space_count = space_count + 1
                        End If
                        If space_count = 3 Then
                            'rescue all variables
                            Dim current_line_stripped As String = _currentline.Remove(index, 3)
                            ' Once "dim" is removed, each comma-separated part is split at spaces
                            ' and the word just before "as" is taken as a name, so "Dim a As Byte,
                            ' b As Word" yields "a" and "b".
                            tokens = current_line_stripped.Split(New Char() {","c})
                            For Each token As String In tokens
                                variables = token.Split(New Char() {" "c})
                                variables_cumulative = ""
                                For Each variable_part As String In variables
                                    If variable_part.Trim().ToLower() = "as" Then
                                        ParsedVariableList.Add(variables_cumulative.Trim())
                                    End If
                                    variables_cumulative = variable_part
                                Next
                            Next
                        End If
                    End If

                    'strictly find subroutines only
                    If _currentline.ToLower().Contains("sub") And Not _currentline.ToLower().Contains("declare") Then
                        index = _currentline.ToLower().IndexOf("sub")
                        ' Only "sub Name()" headers with empty parentheses after the name are listed;
                        ' "declare" lines were excluded above, and "End Sub" or "Then Exit Sub" have none.
                        If (index = 0 OrElse _currentline.Substring(index - 1, 1).Trim() = "") AndAlso _currentline.IndexOf("(") > index + 3 AndAlso _currentline.Substring(index + 3, 1).Trim() = "" Then
                            'candidate
                            If _currentline.Substring(_currentline.IndexOf("(") + 1, _currentline.IndexOf(")") - _currentline.IndexOf("(") - 1).Trim() = "" Then
                                ' The name is the text between "sub " and "(", so "Sub Init()"
                                ' yields "Init".
                                ParsedSubroutineList.Add(_currentline.Substring(index + 4, _currentline.IndexOf("(") - index - 4).Trim())
                            End If

                        End If

                    End If

                    ' parse bind semantics
                    If _currentline.Contains(":") AndAlso _currentline.Substring(0, 1).Trim <> "" Then
                        ' A label is a line that does not start with whitespace and whose text
                        ' after the first colon is empty or a comment. "Start:" adds "Start",
                        ' while "A: Print 1" adds nothing.
                        Dim stripped_trailing_code As String
                        stripped_trailing_code = _currentline.Split(New Char() {":"c}).GetValue(1).ToString().Trim()
                        Dim enable_bind_detect As Boolean = False
                        If stripped_trailing_code = "" Then
                            enable_bind_detect = True
                        ElseIf stripped_trailing_code.Substring(0, 1) = "'" Then
                            enable_bind_detect = True
                        End If
                        If enable_bind_detect Then
                            ParsedSubroutineList.Add(_currentline.Substring(0, _currentline.IndexOf(":")).Trim())
                        End If
                    End If


                End If
            Loop
            _Reader.Close()
            _ReadStream.Close()
        Catch ex As Exception
            ' Any exception, such as an include that cannot be opened, turns into False for this
            ' file.
            success = False
        Finally
            ' Closes the stream here as well when reading stopped partway through.
            If _ReadStream IsNot Nothing Then _ReadStream.Close()
        End Try
        Return success
    End Function

End Class
