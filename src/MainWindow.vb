''' <summary>
''' The main window (MainHost.Main): the lesson list, the picture box the board and video are
''' drawn in, and the main menu, which MainWindowLauncher also clones onto the player window. The
''' player window takes its place while a lesson plays.
''' </summary>
Partial Friend Class MainWindow

    ''' <summary>
    ''' Pixel format of the off-screen buffers drawn into picVideo.
    ''' </summary>
    Friend ReadOnly PixelFormat As System.Drawing.Imaging.PixelFormat = System.Drawing.Imaging.PixelFormat.Format32bppPArgb
    Friend Mode As Integer

    Friend Sub ApplyTitle(ByVal title As String)
        Text = title
    End Sub

    Friend Sub SetMode(ByVal newMode As Integer)
        Mode = newMode
    End Sub

    Friend Sub RefreshLayout()
        PerformLayout()
    End Sub

    Friend Sub ShowContent()
        ContentArea.Visible = True
    End Sub

    ''' <summary>
    ''' After a player session: the window back from the task bar and its areas laid out again.
    ''' </summary>
    Friend Sub RestoreLayout()
        If WindowState = FormWindowState.Minimized Then WindowState = FormWindowState.Normal
        ContentArea.BringToFront()
        PerformLayout()
    End Sub

    ''' <summary>
    ''' Starts the 100 ms refresh timer of the windows (MediaTools.StartRefreshTimer).
    ''' </summary>
    Friend Sub StartTimer()
        MediaTools.StartRefreshTimer()
    End Sub

    ''' <summary>
    ''' The page menu is usable with a lesson, and its item of the current page is checked.
    ''' </summary>
    Friend Sub UpdateMenus()
        PageMenu.Enabled = GameBoard.PageCount > 0
        For index As Integer = 0 To PageMenu.MenuItems.Count - 1
            PageMenu.MenuItems(index).Checked = index + 1 = GameBoard.CurrentPage
        Next
    End Sub

    ''' <summary>
    ''' The status line: the status message and the lesson position.
    ''' </summary>
    Friend Sub UpdateStatus()
        TitleLabel.Text = StatusBar.Text & TrackTimeline.FormatProgress()
    End Sub

    ''' <summary>
    ''' Shows where the session stopped: the current page selected in the list, the picture
    ''' repainted.
    ''' </summary>
    Friend Sub ResumeView()
        If GameBoard.CurrentPage >= 1 AndAlso GameBoard.CurrentPage <= ItemList.Items.Count Then ItemList.SelectedIndex = GameBoard.CurrentPage - 1
        picVideo.Invalidate()
    End Sub

    Friend Sub ApplyScaledLayout()
    End Sub

    Friend Sub AnimatePageFlip(ByVal playSound As Integer, ByVal finishAfter As Integer)
    End Sub

    Friend Sub ToggleRedraw()
    End Sub

    Friend Sub UpdateCommands(ByVal refreshing As Boolean, ByVal page As Integer, ByVal updateTexts As Boolean, ByVal updateMessages As Boolean)
    End Sub

    Friend Sub RefreshList(ByVal refreshing As Boolean, ByVal page As Integer, ByVal updateTexts As Boolean, ByVal updateMessages As Boolean)
    End Sub

End Class
