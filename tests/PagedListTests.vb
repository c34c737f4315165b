Imports System.Reflection

''' <summary>
''' The paged list window: load, modes, hover, clicks, keys, focus, texts, scrolling, painting and close.
''' Each test builds the window as the program does, runs what its Load runs after the language step
''' (SetUpList) and drives it through the controls' own events.
''' </summary>
Public Class PagedListTests

    ''' <summary>
    ''' Opens a lesson file whose catalogue holds the given groups, which gives the list's rows, and
    ''' builds the list window in the given mode.
    ''' </summary>
    Private Shared Function OpenList(ByVal groups As Integer, ByVal mode As Integer, Optional ByVal shown As Boolean = False) As PagedListForm
        RegionState.Open(1, LessonFile(groups), 0, "", 0, 0)
        GameBoard.Checked = Nothing
        GameBoard.GroupSolved = Nothing
        GameBoard.SelectedGroup = -1
        GameBoard.SelectedItem = 0
        GameBoard.CurrentRow = 0
        GameBoard.MarkStart = -1
        GameBoard.MarkEnd = -1
        RenderFlags.SelectListMode(mode)
        StartUp.CreateWindows()
        Dim form As PagedListForm = ListForms.PagedList
        If shown Then
            RemoveHandler form.Load, AddressOf form.Form_Load
            form.Show()
        End If
        ' As Load does before the language step.
        form.Enabled = False
        form._loadStarted = True
        form.SetUpList()
        Return form
    End Function

    ''' <summary>
    ''' A lesson file whose catalogue holds the entries "Group 1" to "Group n".
    ''' </summary>
    Friend Shared Function LessonFile(ByVal groups As Integer) As String
        Dim path As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "lesson.dat")
        Using w As New BinaryWriter(File.Create(path))
            w.Write(groups)
            For i As Integer = 1 To groups
                CanvasTools.WriteUnicodeString(w, "Group " & i)
                w.Write(0L) : w.Write(0) : w.Write(0) : w.Write(CShort(0))
            Next
        End Using
        Return path
    End Function

    Private Shared Sub CloseList(ByVal form As PagedListForm)
        form.StopResizeTimer()
        form.Dispose()
        TestMedia.CloseWindows()
        RenderFlags.SelectListMode(0)
        For n As Integer = 41 To 44
            ColorPalette.Options(n) = False
        Next
        GameBoard.GroupNames = Nothing
        GameBoard.ItemPaths = Nothing
        GameBoard.CurrentRow = 0
        GameBoard.IsPlaying = False
        ItemPreview.ActiveIndex = -1
        ListLayout.Bounds = Rectangle.Empty
        ListState.FirstIndex = Integer.MinValue
        SoundAssets.FileName = ""
    End Sub

    ''' <summary>
    ''' Raises an event the way the control itself does, through its protected On... method.
    ''' </summary>
    Private Shared Sub Raise(ByVal target As Object, ByVal method As String, ByVal e As EventArgs)
        Dim found As MethodInfo = target.GetType().GetMethod(method, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public, Nothing, New Type() {e.GetType()}, Nothing)
        found.Invoke(target, New Object() {e})
    End Sub

    Private Shared Sub MoveTo(ByVal form As PagedListForm, ByVal x As Integer, ByVal row As Integer)
        Raise(form.Board, "OnMouseMove", New MouseEventArgs(MouseButtons.None, 0, x, (row - 1) * form.RowHeight + form.RowHeight \ 2, 0))
    End Sub

    Private Shared Function Paint(ByVal form As PagedListForm) As Bitmap
        Dim target As New Bitmap(form.Board.ClientRectangle.Width, form.Board.ClientRectangle.Height)
        Using g As Graphics = Graphics.FromImage(target)
            Raise(form.Board, "OnPaint", New PaintEventArgs(g, form.Board.ClientRectangle))
        End Using
        Return target
    End Function

    <Fact>
    Public Sub LoadMakesButtonsRowsAndToolbarsAndEnablesTheForm()
        ColorPalette.Options(41) = True
        ColorPalette.Options(42) = True
        Dim form As PagedListForm = OpenList(3, 2)
        Try
            Assert.Equal("ButtonSpiegazioni", form.ExplainButton.Name)
            Assert.Null(form.ExplainPlaceholder)
            Assert.Null(form.PlaceholderButton)
            Dim centre As New Point(form.RestartButton.Left + form.RestartButton.Width \ 2, form.RestartButton.Top + form.RestartButton.Height \ 2)
            Assert.Equal(New Rectangle(centre, New Size(1, 1)), form.CenterMarker.Bounds)
            Assert.Equal(New Rectangle(centre, New Size(1, 1)), form.CursorOverlay.Bounds)
            Assert.Equal(3, form.RowCount)
            Assert.True(form.ToolBarButton2.Pushed)
            Assert.False(form._selectPageButton.Pushed)
            Assert.True(form.ToolBar2.Enabled)
            Assert.False(form.ToolBar3.Enabled)
            Assert.True(form.Enabled)
            Assert.False(form._loadStarted)
        Finally
            CloseList(form)
        End Try
    End Sub

    <Fact>
    Public Sub ToolbarsSwitchTheModesLikeRadioButtons()
        Dim form As PagedListForm = OpenList(3, 2)
        Try
            ' A toggle button is pushed by the click before ButtonClick is raised.
            form._selectPageButton.Pushed = True
            Raise(form.ToolBar1, "OnButtonClick", New ToolBarButtonClickEventArgs(form._selectPageButton))
            Assert.True(RenderFlags.IsActive)
            Assert.False(DetailFlags.IsActive)
            Assert.False(form.ToolBarButton2.Pushed)
            ' Clicking the pushed button releases it; it is pushed again and the mode stays.
            form._selectPageButton.Pushed = False
            Raise(form.ToolBar1, "OnButtonClick", New ToolBarButtonClickEventArgs(form._selectPageButton))
            Assert.True(form._selectPageButton.Pushed)
            Assert.True(RenderFlags.IsActive)
            Dim enter As New KeyEventArgs(Keys.Enter)
            Raise(form.ToolBar3, "OnKeyDown", enter)
            Assert.True(enter.Handled)
            Assert.True(StatusFlags.IsActive)
            Assert.False(RenderFlags.IsActive)
            Assert.True(form.ToolBarButton3.Pushed)
            Assert.False(form._selectPageButton.Pushed)
            form.ToolBarButton4.Pushed = True
            Raise(form.ToolBar4, "OnButtonClick", New ToolBarButtonClickEventArgs(form.ToolBarButton4))
            Assert.True(MessageFlags.IsActive)
            ' Mode 4's notice blinks its banner.
            Assert.Same(form.FooterLabel, form.ActiveLabel)
            Raise(form.ToolBar2, "OnKeyDown", New KeyEventArgs(Keys.Enter))
            Assert.True(DetailFlags.IsActive)
            Assert.False(MessageFlags.IsActive)
        Finally
            CloseList(form)
        End Try
    End Sub

    <Fact>
    Public Sub HoverHighlightsTheRowAndPreviewsItsItem()
        Dim form As PagedListForm = OpenList(3, 2)
        Try
            MoveTo(form, 20, 2)
            Assert.Equal(2, form._selectedRow)
            Assert.Equal(2, ItemPreview.ActiveIndex)
            Assert.True(GameBoard.RowHighlighted(2))
            MoveTo(form, 20, 3)
            Assert.Equal(3, ItemPreview.ActiveIndex)
            Assert.False(GameBoard.RowHighlighted(2))
            ' Right of the list the highlight stays.
            MoveTo(form, form._contentWidth + 2, 1)
            Assert.Equal(3, form._selectedRow)
            ' Topic mode: the pointer leaving the rows ends the preview.
            TopicView.Activate(False, True)
            MoveTo(form, 20, 1)
            Assert.Equal(1, ItemPreview.ActiveIndex)
            MoveTo(form, 20, 5)
            Assert.Equal(-1, form._selectedRow)
            Assert.Equal(-1, ItemPreview.ActiveIndex)
            ' Station mode tracks the row under the pointer.
            LabelPainter.ActivateStation(False, True)
            MoveTo(form, 20, 2)
            Assert.Equal(2, form._selectedRow)
            Raise(form.Board, "OnMouseLeave", EventArgs.Empty)
            Assert.Equal(-1, form._selectedRow)
        Finally
            CloseList(form)
        End Try
    End Sub

    <Fact>
    Public Sub HintShowsTheHoveredItemsName()
        HintOptions.Enabled = True
        HintWindow.Window = New Form()
        Dim form As PagedListForm = OpenList(3, 2)
        Try
            MoveTo(form, 20, 2)
            Assert.True(form.HintTimer.Enabled)
            form.OnHintTick(form.HintTimer, EventArgs.Empty)
            Assert.True(HintWindow.Window.Visible)
            Assert.Equal("Group 2", HintWindow.Window.Text)
            Raise(form.Board, "OnMouseLeave", EventArgs.Empty)
            Assert.NotNull(form.HideTimer)
            form.OnHideTick(form.HideTimer, EventArgs.Empty)
            Assert.False(HintWindow.Window.Visible)
            Assert.Null(form.HideTimer)
        Finally
            CloseList(form)
            HintWindow.Window.Dispose()
            HintWindow.Window = Nothing
            HintOptions.Enabled = False
        End Try
    End Sub

    <Fact>
    Public Sub ClicksMarkOpenOrReviewPerMode()
        Dim form As PagedListForm = OpenList(3, 3)
        Try
            MoveTo(form, 40, 3)
            TestMedia.CloseDialogs(Sub() Raise(form.Board, "OnClick", EventArgs.Empty))
            Assert.Equal(3, GameBoard.CurrentRow)
            Assert.Equal("Group 3", WaveApi.DeviceName)
            Assert.Equal(40.0F, GameBoard.ScaledX)
            Assert.Equal(0.5F, GameBoard.RowOffset, 1)
            LabelPainter.ActivateDirectory(False, True)
            MoveTo(form, 40, 2)
            Raise(form.Board, "OnClick", EventArgs.Empty)
            Assert.True(GameBoard.Checked(2))
            Raise(form.Board, "OnClick", EventArgs.Empty)
            Assert.False(GameBoard.Checked(2))
            FileView.Activate(False, True)
            form.ActiveItemName = "review"
            MoveTo(form, 40, 1)
            Raise(form.Board, "OnClick", EventArgs.Empty)
            Assert.Equal(1, GameBoard.SelectedItem)
            Assert.StartsWith("review" & vbCrLf, form.FooterLabel.Text)
        Finally
            CloseList(form)
        End Try
    End Sub

    <Fact>
    Public Sub KeysMoveTheSelectionAndEnterOpens()
        Dim form As PagedListForm = OpenList(3, 2)
        Try
            Dim preview As New PreviewKeyDownEventArgs(Keys.Down)
            Raise(form.Board, "OnPreviewKeyDown", preview)
            Assert.True(preview.IsInputKey)
            Dim down As New KeyEventArgs(Keys.Down)
            Raise(form.Board, "OnKeyDown", down)
            Assert.True(down.Handled)
            TestMedia.CloseDialogs(Sub() Raise(form.Board, "OnKeyDown", New KeyEventArgs(Keys.Enter)))
            Assert.Equal(2, GameBoard.CurrentRow)
            Assert.Equal("Group 2", WaveApi.DeviceName)
            Raise(form.Board, "OnKeyDown", New KeyEventArgs(Keys.End))
            Assert.Equal(3, form._selectedRow)
            Raise(form.Board, "OnKeyDown", New KeyEventArgs(Keys.Home))
            Assert.Equal(1, form._selectedRow)
            TopicView.Activate(True, True)
            Dim up As New KeyEventArgs(Keys.Up)
            Raise(form.Board, "OnKeyDown", up)
            Assert.False(up.Handled)
        Finally
            CloseList(form)
        End Try
    End Sub

    <Fact>
    Public Sub FormKeysClickTheFocusedButtonAndToggleTheBoard()
        StartUp.CreateWindows()
        ListForms.PagedList.Dispose()
        Dim form As PagedListForm = OpenList(3, 2, True)
        Try
            Dim clicks As Integer = 0
            AddHandler form.ExplainButton.Click, Sub(s, a) clicks += 1
            ' A key while the pointer is over the board and no control has had the focus yet.
            Raise(form.Board, "OnMouseEnter", EventArgs.Empty)
            Raise(form, "OnKeyDown", New KeyEventArgs(Keys.A))
            Raise(form.ExplainButton, "OnGotFocus", EventArgs.Empty)
            Dim enter As New KeyEventArgs(Keys.Enter)
            Raise(form, "OnKeyDown", enter)
            Assert.Equal(1, clicks)
            Assert.True(enter.Handled)
            Raise(form, "OnKeyDown", New KeyEventArgs(Keys.B))
            Assert.True(BoardView.Current.Visible)
            Raise(form, "OnKeyDown", New KeyEventArgs(Keys.B))
            Assert.False(BoardView.Current.Visible)
        Finally
            CloseList(form)
            TestMedia.EndLesson()
        End Try
    End Sub

    <Fact>
    Public Sub FocusIsLoggedAndTheSentinelsPassItOn()
        Dim form As PagedListForm = OpenList(3, 2, True)
        Dim log As New IO.StringWriter()
        Dim listener As New TextWriterTraceListener(log)
        Trace.Listeners.Add(listener)
        Try
            Raise(form.RestartButton, "OnGotFocus", EventArgs.Empty)
            Trace.Flush()
            Assert.Contains("PagedListForm-ButtonRicominciaFase", log.ToString())
            Assert.Same(form.RestartButton, form.FocusedControl)
            ' The sentinel moves the focus on without logging it.
            Raise(form.CursorOverlay, "OnGotFocus", EventArgs.Empty)
            Assert.False(form.IsForwardingFocus)
            Assert.Same(form.RestartButton, DirectCast(form, ContainerControl).ActiveControl)
        Finally
            Trace.Listeners.Remove(listener)
            CloseList(form)
        End Try
    End Sub

    <Fact>
    Public Sub StatusAndBannerTextsFollowTheMode()
        Dim form As PagedListForm = OpenList(3, 2, True)
        Try
            form.WarningMessage = "warning"
            form.DetailTitle = "detail"
            form.HintText = "hint"
            form.UpdateStatus(False, 0, True, True)
            Assert.Equal("warning", form.BodyLabel.Text)
            Assert.Equal("detail", form.RestartButton.Text)
            LabelPainter.ActivateStation(False, False)
            GameBoard.MarkStart = 2
            Theme.AccentColor = Color.Gold
            form.UpdateStatus(False, 0, False, True)
            Assert.Equal("hint", form.WarningLabel.Text)
            Assert.Equal(Color.Gold, form.NoteLabel.BackColor)
            Assert.False(form.FooterLabel.Visible)
            Assert.True(form.WarningLabel.Visible)
            ' The notice blinks the banner label that shows the mode's text.
            RangeStart.HighlightColor = Color.Red
            Assert.Same(form.WarningLabel, form.ActiveLabel)
            form.ShowNotice()
            Assert.True(form.BlinkTimer.Enabled)
            Raise(form.BlinkTimer, "OnTick", EventArgs.Empty)
            Raise(form.BlinkTimer, "OnTick", EventArgs.Empty)
            Assert.Equal(Color.Red, form.WarningLabel.BackColor)
        Finally
            RangeStart.HighlightColor = Color.Empty
            GameBoard.MarkStart = -1
            Theme.AccentColor = Color.Empty
            CloseList(form)
        End Try
    End Sub

    <Fact>
    Public Sub ScrollRangeCountsWholeRows()
        Dim form As PagedListForm = OpenList(10, 2)
        Try
            form.RowHeight = 20
            form.Board.Height = 130
            form.UpdateScrollBar()
            ' Six whole rows fit, so the last position shows rows 5 to 10.
            Assert.Equal(160, form.ItemScrollBar.Maximum)
            Assert.Equal(80, form.ItemScrollBar.Maximum - form.ItemScrollBar.LargeChange + 1)
        Finally
            CloseList(form)
        End Try
    End Sub

    <Fact>
    Public Sub ScrollToItemShowsTheThirdGroupOnATwoRowBoard()
        Dim form As PagedListForm = OpenList(3, 2)
        Try
            form.Board.Height = 2 * form.RowHeight
            form.UpdateScrollBar()
            form.ScrollToItem(3)
            Assert.Equal(form.RowHeight, form.ItemScrollBar.Value)
            Raise(form.ItemScrollBar, "OnScroll", New ScrollEventArgs(ScrollEventType.SmallDecrement, form.RowHeight, 0))
            Assert.Equal(0, form.ItemScrollBar.Value)
        Finally
            CloseList(form)
        End Try
    End Sub

    <Fact>
    Public Sub SizeBarSetsTheTextSizeShownInTheTitle()
        Dim form As PagedListForm = OpenList(3, 2)
        Try
            Dim oldHeight As Integer = form.RowHeight
            Raise(form.BottomScrollBar, "OnScroll", New ScrollEventArgs(ScrollEventType.ThumbPosition, 0, 5))
            Assert.Equal("14", form.TitleLabel.Text)
            Assert.True(form.RowHeight > oldHeight)
        Finally
            CloseList(form)
        End Try
    End Sub

    <Fact>
    Public Sub MovingHidesTheBarsAndResizeWaitsForTheTimer()
        Dim form As PagedListForm = OpenList(3, 2)
        Try
            Dim wndProc As MethodInfo = GetType(Form).GetMethod("WndProc", BindingFlags.Instance Or BindingFlags.NonPublic)
            Dim barTop As Integer = form.ItemScrollBar.Top
            wndProc.Invoke(form, New Object() {System.Windows.Forms.Message.Create(form.Handle, &H231, IntPtr.Zero, IntPtr.Zero)})
            Assert.True(form.IsSizeMoving)
            Assert.Equal(-10000, form.ItemScrollBar.Top)
            wndProc.Invoke(form, New Object() {System.Windows.Forms.Message.Create(form.Handle, &H232, IntPtr.Zero, IntPtr.Zero)})
            Assert.False(form.IsSizeMoving)
            Assert.Equal(barTop, form.ItemScrollBar.Top)
            ' Each resize that settles ends its timer, so the next resize starts a new one.
            Raise(form, "OnResize", EventArgs.Empty)
            Assert.NotNull(form.DelayTimer)
            form.OnResizeTick(form.DelayTimer, EventArgs.Empty)
            Assert.Null(form.DelayTimer)
            Raise(form, "OnResize", EventArgs.Empty)
            Assert.NotNull(form.DelayTimer)
        Finally
            CloseList(form)
        End Try
    End Sub

    <Fact>
    Public Sub PaintingDrawsRowsInModeColoursNamesAndTheIcon()
        Dim icon As New Bitmap(16, 16)
        Using g As Graphics = Graphics.FromImage(icon)
            g.Clear(Color.Red)
        End Using
        StartUp.CreateSessionStore()
        TeacherPlayerSettings.CurrentRecord.PlayingImages.Images(0) = icon
        Dim form As PagedListForm = OpenList(3, 2)
        Try
            GameBoard.Checked(2) = True
            MoveTo(form, 20, 1)
            Dim r As Integer = form.RowHeight
            Dim image As Bitmap = Paint(form)
            Assert.Equal(form._highlightBackColor.ToArgb(), image.GetPixel(form._contentWidth - 2, r \ 2).ToArgb())
            Assert.Equal(form._checkedBackColor.ToArgb(), image.GetPixel(form._contentWidth - 2, r + r \ 2).ToArgb())
            Assert.Equal(form._uncheckedBackColor.ToArgb(), image.GetPixel(form._contentWidth - 2, 2 * r + r \ 2).ToArgb())
            ' The group name is drawn over the row's colour.
            Dim inked As Integer = 0
            For x As Integer = 0 To 60
                For y As Integer = 1 To r - 2
                    If image.GetPixel(x, y).ToArgb() <> form._highlightBackColor.ToArgb() Then inked += 1
                Next
            Next
            Assert.True(inked > 0)
            ' The item opened from row 3 shows the playing icon at the row's start.
            GameBoard.IsPlaying = True
            MoveTo(form, 60, 3)
            TestMedia.CloseDialogs(Sub() Raise(form.Board, "OnKeyDown", New KeyEventArgs(Keys.Enter)))
            image = Paint(form)
            Assert.Equal(Color.Red.ToArgb(), image.GetPixel(16, 2 * r + r \ 2).ToArgb())
        Finally
            CloseList(form)
        End Try
    End Sub

    <Fact>
    Public Sub ClosedListGivesWayToANewOneForTheNextSession()
        MainHost.Main = Nothing
        StartUp.CreateWindows()
        Dim form As PagedListForm = ListForms.PagedList
        Try
            RemoveHandler form.Load, AddressOf form.Form_Load
            form.Show()
            form.SetUpList()
            form.Close()
            Assert.True(form.IsDisposed)
            Assert.NotSame(form, ListForms.PagedList)
            Assert.False(ListForms.PagedList.IsDisposed)
        Finally
            TestMedia.CloseWindows()
            CloseList(form)
        End Try
    End Sub

    <Fact>
    Public Sub ClosingSavesStopsTheTimerAndDeletesTheTempFile()
        Dim temp As String = IO.Path.GetTempFileName()
        Dim form As PagedListForm = OpenList(3, 2)
        Dim again As PagedListForm = Nothing
        Try
            form.DesktopBounds = New Rectangle(100, 120, 560, 430)
            PathTable.CurrentHandle = 7
            FileOptions.TempFilePath = temp
            Raise(form.BottomScrollBar, "OnScroll", New ScrollEventArgs(ScrollEventType.ThumbPosition, 0, 2))
            Raise(form, "OnResize", EventArgs.Empty)
            Paint(form)
            Raise(form, "OnClosing", New System.ComponentModel.CancelEventArgs())
            Assert.False(IO.File.Exists(temp))
            Assert.Equal("", FileOptions.TempFilePath)
            Assert.Null(form.DelayTimer)
            Assert.Null(form._backBuffer)
            Assert.Equal(2, FileOptions.ZoomIndex)
            Assert.Equal(New Rectangle(100, 120, 560, 430), ListLayout.Bounds)
            Assert.Equal(1, ListState.FirstIndex)
            form.Dispose()
            ' The next list opens where this one was closed, at the saved size.
            again = OpenList(3, 2)
            Assert.Equal(New Rectangle(100, 120, 560, 430), again.DesktopBounds)
            Assert.Equal("10", again.TitleLabel.Text)
        Finally
            PathTable.CurrentHandle = &H80000000
            FileOptions.TempFilePath = ""
            FileOptions.ZoomIndex = 0
            If IO.File.Exists(temp) Then IO.File.Delete(temp)
            If again IsNot Nothing Then again.Dispose()
            CloseList(form)
        End Try
    End Sub

End Class
