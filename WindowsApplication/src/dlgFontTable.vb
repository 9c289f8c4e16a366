Option Explicit On
Option Strict On
Option Infer Off

Public Class dlgFontTable

    Dim XOffsetChars, XOffsetCGRam, XCellSize, YOffset, YCellSize As Integer
    Dim TablePosition As Point

    Private Sub OK_Button_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OK_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK 'ensures we know this dialog wasn't cancelled
        Clipboard.SetDataObject(txtCharacters.Text) 'add the character string to the clipboard
        Me.Close() 'close the dialog
    End Sub

    Private Sub imgFontTable_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles imgFontTable.MouseMove
        Dim pntMouse As Point = imgFontTable.PointToClient(Cursor.Position) 'get current cursor position

        If pntMouse.X > XOffsetCGRam Then
            If pntMouse.X > XOffsetChars Then
                ' Subtracting half a cell before CInt's rounding gives the cell index. With width
                ' 365 (offset 61, cell 25), X=100 gives 2.06, so 2.
                TablePosition.X = CInt((((pntMouse.X - XOffsetChars - (XCellSize / 2)) / XCellSize) + 1))
            Else
                TablePosition.X = 0
            End If

            ' The image has no columns for upper nibbles 1, 8 and 9. So raw column n becomes n+1,
            ' then n+3 once past 7; raw 7 gives 10. The next check must test the already shifted
            ' value.
            If TablePosition.X > 0 Then TablePosition.X += 1
            If TablePosition.X > 7 Then TablePosition.X += 2

            If TablePosition.X > 15 Then  'cap the selectable area
                TablePosition.X = 15
            End If
            lblSelectedX.Text = "b7-b4: " & Dec2Bin(TablePosition.X, 4)
        Else
            lblSelectedX.Text = "b7-b4: ----"
        End If

        If pntMouse.Y > YOffset Then
            ' Same half-cell rounding; with height 393 (offset 24, cell 23), Y=50 gives row 1.
            TablePosition.Y = CInt((((pntMouse.Y - YOffset - (YCellSize / 2)) / YCellSize)))
            If TablePosition.Y > 15 Then  'cap the selectable area to 16 rows
                TablePosition.Y = 15
            End If
            lblSelectedY.Text = "b3-b0: " & Dec2Bin(TablePosition.Y, 4)
        Else
            lblSelectedY.Text = "b3-b0: ----"
        End If
    End Sub

    Private Sub imgFontTable_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles imgFontTable.Click
        Dim HexVal As Byte
        Dim pntMouse As Point = imgFontTable.PointToClient(Cursor.Position) 'get current cursor position

        With pntMouse
            If .X > XOffsetCGRam And imgFontTable.PointToClient(Cursor.Position).Y > YOffset Then 'Make sure mouse in bounds
                ' Uses the position stored by the last MouseMove. Both parts are 0 to 15, so the
                ' code fits a byte; 3 and 1 give 49.
                HexVal = CByte(((TablePosition.X << 4) + TablePosition.Y))
                ' Written as three decimal digits in braces, e.g. {049}.
                txtCharacters.Text = "{" & RepeatString("0", 3 - Len(HexVal.ToString)) & CStr(HexVal) & "}"
                txtCharacters.SelectAll()
            End If
        End With
    End Sub

    Private Function Dec2Bin(ByVal Number As Integer, Optional ByVal BitSize As Byte = 0) As String
        If BitSize = 0 Then
            For X As Byte = 1 To 255 'Byte loop to 255 MAX
                If Number < (2 ^ X) Then
                    BitSize = X
                End If
            Next
        End If

        Dec2Bin = Convert.ToString(Number, 2)

        If Len(Dec2Bin) < BitSize Then
            Dec2Bin = RepeatString("0", BitSize - Len(Dec2Bin)) & Dec2Bin
        End If
    End Function

    Private Function RepeatString(ByVal Repeat As String, ByVal Times As Integer) As String
        RepeatString = ""
        If Times < 0 Then Times = 3 'Check for negative repeats
        For X As Integer = 1 To Times
            RepeatString = RepeatString & Repeat
        Next
    End Function

    ''' <summary>
    ''' Until Shown runs, all offsets are zero.
    ''' </summary>
    Private Sub UpdateOffsets(sender As Object, e As EventArgs) Handles Me.Resize, Me.Shown
        'Hard coded values from the background image
        XOffsetChars = CInt(((imgFontTable.Size.Width / 100) * 16.6)) 'character cells start at 16.6%
        XOffsetCGRam = CInt(((imgFontTable.Size.Width / 100) * 8.4)) 'CGRAM starts at 8.4%
        XCellSize = CInt(((imgFontTable.Size.Width - XOffsetChars) / 12)) 'char table is 12 cells long

        YOffset = CInt(((imgFontTable.Size.Height / 100) * 6)) 'hex prefix is 6% high
        YCellSize = CInt((imgFontTable.Size.Height - YOffset) / 16) 'char table is 16 cells long
    End Sub
End Class
