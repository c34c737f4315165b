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

    ''' <summary>
    ''' As the board window (AppForms.BoardForm): the picture box is its board panel, with the
    ''' board's confirm and back buttons on it (BoardDisplay.ApplySelectedStyle shows them).
    ''' </summary>
    Friend ReadOnly Property BoardPanel As PictureBox
        Get
            Return picVideo
        End Get
    End Property

    Friend ConfirmButton As New Button With {.Visible = False}
    Friend BackButton As New Button With {.Visible = False}
    Friend IsUpdating As Boolean

    Friend Sub SetUpdating(ByVal updating As Boolean)
        IsUpdating = updating
    End Sub

    ''' <summary>
    ''' As the board view (BoardView.Current): shows the board again, in this window's picture box
    ''' and on the player's board canvas.
    ''' </summary>
    Friend Sub Redraw()
        picVideo.Invalidate()
        picVideo.Update()
        If FormRegistry.PlayerForm IsNot Nothing Then FormRegistry.PlayerForm.BoardCanvas.Invalidate()
    End Sub

    Friend Sub ToggleDisplay()
        Visible = Not Visible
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
    ''' The menu's lists follow the program, in the template and in the menu the window wears: the
    ''' recent files (HistoryModule) fill items 2 to 9, and the page list has an item for each page
    ''' of the lesson, usable with a lesson, with the current page's item checked.
    ''' </summary>
    Friend Sub UpdateMenus()
        Dim count As Integer
        Dim number As String
        Dim pages As MenuItem
        UiHelpers.CountPaths(count)
        For Each file As MenuItem In {FileMenu, If(Menu Is Nothing, FileMenu, Menu.MenuItems(FileMenu.Index))}
            For slot As Integer = 1 To 8
                file.MenuItems(slot + 1).Visible = slot <= count
                If slot <= count Then file.MenuItems(slot + 1).Text = PathColumns.Paths(slot)
            Next
            pages = file.MenuItems(PageMenu.Index)
            Do While pages.MenuItems.Count > GameBoard.PageCount
                pages.MenuItems.RemoveAt(pages.MenuItems.Count - 1)
            Loop
            ' Numbered as the language step numbers the page list.
            Do While pages.MenuItems.Count < GameBoard.PageCount
                number = (pages.MenuItems.Count + 1).ToString()
                pages.MenuItems.Add(Space((2 - number.Length) * 2) & number, AddressOf PageMenu_Click)
            Loop
            pages.Enabled = GameBoard.PageCount > 0
            For index As Integer = 0 To pages.MenuItems.Count - 1
                pages.MenuItems(index).Checked = index + 1 = GameBoard.CurrentPage
            Next
        Next
    End Sub

    ''' <summary>
    ''' Opens a lesson file and goes to its first page as the paged list opens an item; outside a
    ''' player session, the session then starts as at the start.
    ''' </summary>
    Friend Sub OpenLesson(ByVal fileName As String)
        MediaPlayerHelpers.StartPlayback(fileName, 2, System.IO.Path.GetFileNameWithoutExtension(fileName), 0, 0, LookupTables.RecordCount, -1)
        If RecorderState.IsActive AndAlso ViewMode.MainWindowActive Then StartUp.StartProgram()
    End Sub

    Private Sub OpenMenu_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OpenMenu.Click
        Using dialog As New OpenFileDialog
            If dialog.ShowDialog() = DialogResult.OK Then OpenLesson(dialog.FileName)
        End Using
    End Sub

    Private Sub RecentMenu_Click(ByVal sender As Object, ByVal e As EventArgs)
        OpenLesson(PathColumns.Paths(CType(sender, MenuItem).Index - 1))
    End Sub

    Private Sub PrintMenu_Click(ByVal sender As Object, ByVal e As EventArgs) Handles PrintMenu.Click
        ProgramFileHelpers.RequestPrint()
    End Sub

    Private Sub ZoomMenu_Click(ByVal sender As Object, ByVal e As EventArgs)
        BoardMaintenance.SetZoom(CType(sender, MenuItem).Index + 1)
    End Sub

    Private Sub PageMenu_Click(ByVal sender As Object, ByVal e As EventArgs)
        Navigator.GoToPage(CType(sender, MenuItem).Index + 1, True)
        UpdateMenus()
        ResumeView()
    End Sub

    ''' <summary>
    ''' The options dialog, which the player session shows.
    ''' </summary>
    Private Sub OptionsMenu_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OptionsMenu.Click
        MenuFlags.DialogRequested = True
    End Sub

    Private Sub SettingsMenu_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SettingsMenu.Click
        AppRoutines.ShowSettingsDialog()
    End Sub

    Private Sub AboutMenu_Click(ByVal sender As Object, ByVal e As EventArgs) Handles AboutMenu.Click
        AboutForms.AboutForm = New MainForm4()
        AboutForms.AboutForm.ShowDialog()
        AboutForms.AboutForm.Dispose()
        AboutForms.AboutForm = Nothing
    End Sub

    ''' <summary>
    ''' Exit closes the main window, which ends the program (StartUp.EndProgram), once a lesson
    ''' playing in the player has ended (AppShutdown).
    ''' </summary>
    Private Sub ExitMenu_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ExitMenu.Click
        AppShutdown.Begin()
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
