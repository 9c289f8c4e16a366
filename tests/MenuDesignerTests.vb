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
        Dim f As frmMain = Global.WindowsApplication.My.MyProject.Forms.frmMain
        If Not f.Visible Then
            ' The search at start has tests of its own.
            f.WebUpdater.Interval = WebUpdate.WebUpdater.UpdateInterval.Never
            f.Show()
        End If
        Return f
    End Function

    <Fact>
    Public Sub StartShowsMenuSettingsWithWidth16()
        Ui.Run(Sub()
                   Dim f As frmMain = MainForm()
                   f.btnNew.PerformClick()
                   Assert.Equal("Menu Settings", f.MenuTree.Nodes(0).Text)
                   Assert.Same(f.MenuTree.Nodes(0), f.MenuTree.SelectedNode)
                   Assert.True(f.pnlSetup.Visible)
                   Assert.Equal("16", f.cmbLCDWidth.Text)
                   Assert.Equal(1, f.cmbLCDBarStyle.SelectedIndex)
                   Assert.Equal("LCD Menu Designer 1.0.0.0 - New Menu", f.Text)
               End Sub)
    End Sub

End Class
