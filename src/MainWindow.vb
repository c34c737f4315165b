''' <summary>
''' The main window (MainHost.Main): the lesson list, the picture box the board and video are
''' drawn in, and the main menu template (MainMenu1), of which MainWindowLauncher gives a copy to
''' the window it shows. The player window takes its place while a lesson plays.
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

    ''' <summary>
    ''' The picture box the board is drawn in, the canvas of the edit-mode view (TitleColumns.MainView).
    ''' </summary>
    Friend ReadOnly Property Canvas As PictureBox
        Get
            Return picVideo
        End Get
    End Property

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
    ''' The board's page offset, for the view's marks (CoreRoutines.ApplyTransparency).
    ''' </summary>
    Friend Function PageOffset() As Integer
        Return GameBoard.PageOffset
    End Function

    ''' <summary>
    ''' Starts the 100 ms refresh timer of the windows (MediaTools.StartRefreshTimer).
    ''' </summary>
    Friend Sub StartTimer()
        MediaTools.StartRefreshTimer()
    End Sub

    ''' <summary>
    ''' The page menu of the menu the window wears (the template's while it wears none) is usable
    ''' with a lesson, and its item of the current page is checked.
    ''' </summary>
    Friend Sub UpdateMenus()
        Dim pages As MenuItem = If(Menu Is Nothing, PageMenu, Menu.MenuItems(PageMenu.Index))
        pages.Enabled = GameBoard.PageCount > 0
        For index As Integer = 0 To pages.MenuItems.Count - 1
            pages.MenuItems(index).Checked = index + 1 = GameBoard.CurrentPage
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

    ''' <summary>
    ''' The scaled layout of a restored window: the picture follows the content area's size.
    ''' </summary>
    Friend Sub ApplyScaledLayout()
        picVideo.SizeMode = PictureBoxSizeMode.Zoom
        PerformLayout()
    End Sub

    ''' <summary>
    ''' The page-flip effect over the window: the overlay fades in over it, with the flip sound when
    ''' playSound is 1; finishAfter 1 then starts the window's timer.
    ''' </summary>
    Friend Sub AnimatePageFlip(ByVal playSound As Integer, ByVal finishAfter As Integer)
        If RefreshOverlay.Instance Is Nothing OrElse RefreshOverlay.Instance.Visible Then Return
        RefreshOverlay.Instance.PrepareFade()
        RefreshOverlay.Instance.Visible = True
        For stepIndex As Integer = 1 To 10
            RefreshOverlay.Instance.SetFade(Me, stepIndex / 10.0F)
            RefreshOverlay.Instance.Update()
        Next
        If playSound = 1 Then SoundModule.Play(RefreshOverlay.Instance.FlipSound)
        If finishAfter = 1 Then StartTimer()
    End Sub

    ''' <summary>
    ''' True while the window is not repainted at once (between two ToggleRedraw calls).
    ''' </summary>
    Friend RedrawSuspended As Boolean

    Friend Sub ToggleRedraw()
        RedrawSuspended = Not RedrawSuspended
        If Not RedrawSuspended Then Refresh()
    End Sub

    ''' <summary>
    ''' Refreshes the list of the lesson's pages: its titles again with updateTexts (or when the
    ''' lesson's page count changed), the row of page selected when page is one, the status line with
    ''' updateMessages; refreshing repaints at once rather than later.
    ''' </summary>
    Friend Sub RefreshList(ByVal refreshing As Boolean, ByVal page As Integer, ByVal updateTexts As Boolean, ByVal updateMessages As Boolean)
        If updateTexts OrElse ItemList.Items.Count <> GameBoard.PageCount Then
            ItemList.Items.Clear()
            For index As Integer = 1 To GameBoard.PageCount
                ItemList.Items.Add(If(PageTexts.Titles(index), ""))
            Next
        End If
        If page >= 1 AndAlso page <= ItemList.Items.Count Then ItemList.SelectedIndex = page - 1
        If updateMessages Then UpdateStatus()
        If refreshing AndAlso Not RedrawSuspended Then
            ItemList.Refresh()
        Else
            ItemList.Invalidate()
        End If
    End Sub

End Class
