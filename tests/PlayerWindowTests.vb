Imports System.Reflection

''' <summary>
''' The player window (AudioPlayerForm) as the start creates it: set-up, pointer, cells, keys,
''' buttons, hover and focus, closing.
''' </summary>
Public Class PlayerWindowTests
    Implements IDisposable

    ''' <summary>
    ''' Each test leaves no board and closes the windows the start made.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ClearBoard()
        TestMedia.CloseWindows()
    End Sub

    ''' <summary>
    ''' A board as the loader leaves it: an empty layer and one page-link region (kind 2) per
    ''' rectangle, region i naming page i; the item arrays of the pages are empty.
    ''' </summary>
    Private Shared Sub FillBoard(ByVal ParamArray rects() As Rectangle)
        Dim n As Integer = rects.Length
        LayerTable.Layers = New LayerRecord(0) {}
        LayerTable.Layers(0).TypeIds = New Integer(80) {}
        LayerTable.Layers(0).SubIds = New Integer(80) {}
        GameBoard.CurrentLayer = 0
        GameBoard.RegionCount = n
        GameBoard.Regions = New Region(n) {}
        GameBoard.RegionKinds = New Integer(n) {}
        GameBoard.RegionTargets = New String(n) {}
        For i As Integer = 1 To n
            GameBoard.Regions(i) = New Region(rects(i - 1))
            GameBoard.RegionKinds(i) = 2
            GameBoard.RegionTargets(i) = CStr(i)
        Next
        GameBoard.PageCount = n
        RegionLayout.GrowPageArrays(n)
        GameBoard.ItemCount = n
        GameBoard.EntryTags = Enumerable.Repeat("", n + 1).ToArray()
        GameBoard.ItemLinks = Enumerable.Repeat("", n + 1).ToArray()
        GameBoard.ItemAudio = Enumerable.Repeat("", n + 1).ToArray()
        GameBoard.ItemImage = Enumerable.Repeat("", n + 1).ToArray()
        GameBoard.ItemNote = Enumerable.Repeat("", n + 1).ToArray()
        GameBoard.PageTitles = Enumerable.Repeat("", n + 1).ToArray()
        GameBoard.PageLinks = Enumerable.Repeat("", n + 1).ToArray()
        GameBoard.Links = Enumerable.Repeat("", n + 1).ToArray()
        GameBoard.ItemIds = New Integer(n) {}
        GameBoard.ItemFlags = New Integer(n) {}
        GameBoard.LinkTargets = New Integer(n) {}
        GameBoard.PageState = New Integer(n) {}
        GameBoard.PageStatus = New Integer(n) {}
        GameBoard.Visited = New Boolean(n) {}
        GameBoard.PageHovered = New Boolean(n) {}
        GameBoard.PrimaryMarks = New Boolean(n) {}
        GameBoard.ActiveItem = -1
        GameBoard.PendingItem = -1
        GameBoard.ActivePage = 1
    End Sub

    Private Shared Sub ClearBoard()
        LayerTable.Layers = New LayerRecord() {New LayerRecord With {.TypeIds = New Integer(80) {}, .SubIds = New Integer(80) {}}}
        GameBoard.RegionCount = 0
        GameBoard.Regions = Nothing
        GameBoard.PageCount = 0
        GameBoard.ItemCount = 0
        GameBoard.ActivePage = 0
        GameBoard.CurrentPage = 0
        GameBoard.IsDirty = False
    End Sub

    ''' <summary>
    ''' Raises a control's protected event method (OnMouseMove, OnKeyDown ...) as a real event would.
    ''' </summary>
    Private Shared Sub Raise(ByVal target As Control, ByVal method As String, ByVal e As EventArgs)
        target.GetType().GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, New Type() {e.GetType()}, Nothing).Invoke(target, New Object() {e})
    End Sub

    <Runtime.InteropServices.DllImport("libX11")>
    Private Shared Function XSetInputFocus(ByVal display As IntPtr, ByVal window As IntPtr, ByVal revertTo As Integer, ByVal time As IntPtr) As Integer
    End Function

    <Runtime.InteropServices.DllImport("libX11")>
    Private Shared Function XSync(ByVal display As IntPtr, ByVal discard As Boolean) As Integer
    End Function

    ''' <summary>
    ''' Shows the window and gives it the X input focus, which is what makes it Form.ActiveForm
    ''' when no window manager runs (as under xvfb).
    ''' </summary>
    Friend Shared Sub ShowActive(ByVal target As Form)
        target.Show()
        Application.DoEvents()
        Dim x11 As Type = GetType(Form).Assembly.GetType("System.Windows.Forms.XplatUIX11")
        Dim display As IntPtr = CType(x11.GetField("DisplayHandle", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing), IntPtr)
        XSetInputFocus(display, target.Handle, 2, IntPtr.Zero)
        XSync(display, False)
    End Sub

    Private Shared Function Mouse(ByVal button As MouseButtons, ByVal x As Integer, ByVal y As Integer) As MouseEventArgs
        Return New MouseEventArgs(button, 1, x, y, 0)
    End Function

    <Fact>
    Public Sub SetUpLaysOutTheWindowWithinTheWorkingArea()
        Dim player As AudioPlayerForm = TestMedia.CreatePlayer()
        DisplayDefaults.SavedBounds = Rectangle.Empty
        Try
            player.Show()
            ' The layout button goes on to layout 3, with the title strip, the splitter and the info box.
            player.LayoutButton.PerformClick()
            player.LayoutButton.PerformClick()
            Assert.True(player.KeyPreview)
            Assert.Same(player.ViewHost, player.PrimaryButton.Parent)
            Assert.Same(player.ViewHost, player.PageBoxes(1).Parent)
            Assert.True(player.InfoBox.ReadOnly)
            Assert.True(ScreenInfo.WorkingArea.Contains(player.DesktopBounds))
            Assert.Equal(player.DesktopBounds, DisplayDefaults.SavedBounds)
            Assert.InRange(player.InfoBox.Height, 80, 300)
            Assert.Equal(player.ViewHost.Bottom, player.TitleStrip.Top)
            ' The splitter lies between the title strip and the info box.
            Assert.True(player.SplitBar.Visible)
            Assert.Equal(player.TitleStrip.Bottom, player.SplitBar.Top)
            Assert.Equal(player.SplitBar.Bottom, player.InfoBox.Top)
            Assert.True(player.PaintTimer.Enabled)
            Assert.True(player.IsFlipEnabled)
            Assert.NotNull(PlayerHost.Current)
            player.ZoomBar.Value = 4
            Assert.Equal(2.0F, player.InfoBox.ZoomFactor)
        Finally
            ViewSettings.LayoutMode = LayoutGlobals.LayoutMode
            DisplayDefaults.SavedBounds = Rectangle.Empty
            PlayerHost.Current = Nothing
        End Try
    End Sub

    <Fact>
    Public Sub SplitterDragEndsOnMouseUp()
        Dim player As AudioPlayerForm = TestMedia.CreatePlayer()
        Raise(player.SplitBar, "OnMouseDown", Mouse(MouseButtons.Left, 2, 2))
        Assert.True(player.SplitterDragging)
        Assert.Equal(player.InfoBox.Height, player.DragStartHeight)
        Raise(player.SplitBar, "OnMouseUp", Mouse(MouseButtons.Left, 2, 40))
        Assert.False(player.SplitterDragging)
    End Sub

    ''' <summary>
    ''' The drag moves the splitter only while the player is the active window, as shown.
    ''' </summary>
    <Fact>
    Public Sub SplitterDragKeepsTheInfoBoxAndTheBoardWithinTheirLimits()
        Dim player As AudioPlayerForm = TestMedia.CreatePlayer()
        ' The session starts on the first activation; here the window is only dragged in.
        player.FlipPhase = 1
        LoadCounter.FixedLayout = True
        Try
            ShowActive(player)
            Assert.Same(player, Form.ActiveForm)
            player.MinimumSize = Size.Empty
            player.ClientSize = New Size(800, 1000)
            Raise(player.SplitBar, "OnMouseDown", Mouse(MouseButtons.Left, 2, 2))
            ' Far up the info box stops at 300 px, far down at 80 px.
            Raise(player.SplitBar, "OnMouseMove", Mouse(MouseButtons.Left, 2, -3000))
            Assert.Equal(300, player.InfoBox.Height)
            Raise(player.SplitBar, "OnMouseMove", Mouse(MouseButtons.Left, 2, 3000))
            Assert.Equal(80, player.InfoBox.Height)
            ' The board keeps at least 400 px (4 px margins, an 8 px bar), the box the rest ...
            player.ClientSize = New Size(800, 700)
            Raise(player.SplitBar, "OnMouseMove", Mouse(MouseButtons.Left, 2, -3000))
            Assert.Equal(4 + 400, player.SplitBar.Top)
            Assert.Equal(700 - 8 - 400 - 8, player.InfoBox.Height)
            ' ... and at most 2048 px.
            player.ClientSize = New Size(800, 2400)
            Raise(player.SplitBar, "OnMouseMove", Mouse(MouseButtons.Left, 2, 3000))
            Assert.Equal(4 + 2048, player.SplitBar.Top)
            Assert.Equal(2400 - 8 - 2048 - 8, player.InfoBox.Height)
            Assert.Equal(player.SplitBar.Bottom, player.InfoBox.Top)
        Finally
            LoadCounter.FixedLayout = False
        End Try
    End Sub

    <Fact>
    Public Sub HoverOverAPageShowsItsTipAndHandUntilThePointerLeaves()
        Dim player As AudioPlayerForm = TestMedia.CreatePlayer()
        FillBoard(New Rectangle(0, 0, 50, 50), New Rectangle(100, 0, 50, 50))
        GameBoard.ItemLinks(1) = "page2"
        GameBoard.ItemAudio(1) = "one.wav"
        GameBoard.ItemIds(1) = 7
        LinkOptions.ShowLinks = True
        Try
            Raise(player.ViewHost, "OnMouseMove", Mouse(MouseButtons.None, 10, 10))
            Assert.True(GameBoard.PageHovered(1))
            Assert.Equal(7, PopupHost.ItemTip.ItemId)
            Assert.Equal("one.wav", PopupHost.ItemTip.AudioFile)
            Assert.Same(Cursors.Hand, player.Cursor)
            Raise(player.ViewHost, "OnMouseMove", Mouse(MouseButtons.None, 70, 10))
            Assert.Same(player.HoverCursor, player.Cursor)
            Assert.False(GameBoard.PageHovered(2))
        Finally
            LinkOptions.ShowLinks = False
            PopupHost.ItemTip.Hide()
        End Try
    End Sub

    <Fact>
    Public Sub QuizTipsShowTheQuestionAndTheAnswerWithTheirSounds()
        Dim player As AudioPlayerForm = TestMedia.CreatePlayer()
        FillBoard(New Rectangle(0, 0, 50, 50))
        QuizMode.IsActive = True
        GameBoard.PageOffset = 1
        GameBoard.HasQuestions = True
        GameBoard.QuestionIds = New Integer() {0, 5}
        GameBoard.QuestionText = New String() {"", "Question?"}
        GameBoard.QuestionAudio = New String() {"", "q.wav"}
        GameBoard.AnswerIds = New Integer() {0, 6}
        GameBoard.AnswerText = New String() {"", "Answer."}
        GameBoard.AnswerAudio = New String() {"", "a.wav"}
        GameBoard.EntryFlags = New Integer(1) {}
        Try
            player.ApplyPageLinkStyles(1, 5, 5)
            Assert.Equal(5, PopupHost.ItemTip.ItemId)
            Assert.Equal("q.wav", PopupHost.ItemTip.AudioFile)
            Assert.Equal("Question?", PopupHost.ItemTip.TipLabel.Text)
            GameBoard.HasQuestions = False
            GameBoard.HasAnswers = True
            player.ApplyPageLinkStyles(1, 5, 5)
            Assert.Equal(6, PopupHost.ItemTip.ItemId)
            Assert.Equal("a.wav", PopupHost.ItemTip.AudioFile)
            Assert.Equal("Answer.", PopupHost.ItemTip.TipLabel.Text)
        Finally
            QuizMode.IsActive = False
            GameBoard.PageOffset = 0
            GameBoard.HasQuestions = False
            GameBoard.HasAnswers = False
            PopupHost.ItemTip.Hide()
        End Try
    End Sub

    <Fact>
    Public Sub AClickOnAPageOpensAndMarksIt()
        Dim player As AudioPlayerForm = TestMedia.CreatePlayer()
        FillBoard(New Rectangle(0, 0, 50, 50), New Rectangle(100, 0, 50, 50))
        LinkOptions.MarkVisited = True
        GameBoard.ActivePage = 2
        Try
            Raise(player.ViewHost, "OnMouseMove", Mouse(MouseButtons.None, 10, 10))
            Raise(player.ViewHost, "OnMouseDown", Mouse(MouseButtons.Left, 10, 10))
            Assert.Equal(1, GameBoard.ActivePage)
            Assert.Equal(1, GameBoard.CurrentPage)
            Raise(player.ViewHost, "OnMouseUp", Mouse(MouseButtons.Left, 10, 10))
            Assert.True(GameBoard.Visited(1))
            Assert.False(GameBoard.Visited(2))
            ' A press left for another page opens the one pressed; the release marks the other.
            Raise(player.ViewHost, "OnMouseMove", Mouse(MouseButtons.None, 110, 10))
            Raise(player.ViewHost, "OnMouseDown", Mouse(MouseButtons.Left, 110, 10))
            Assert.Equal(2, GameBoard.ActivePage)
            Raise(player.ViewHost, "OnMouseUp", Mouse(MouseButtons.Left, 10, 10))
            Assert.False(GameBoard.Visited(2))
        Finally
            LinkOptions.MarkVisited = False
        End Try
    End Sub

    <Fact>
    Public Sub AHeldPressDragsUntilTheDragStops()
        Dim player As AudioPlayerForm = TestMedia.CreatePlayer()
        FillBoard(New Rectangle(0, 0, 50, 50))
        Try
            Raise(player.ViewHost, "OnMouseMove", Mouse(MouseButtons.Left, 10, 10))
            Raise(player.ViewHost, "OnMouseMove", Mouse(MouseButtons.Left, 12, 12))
            Assert.True(GameBoard.IsPressed)
            Assert.Equal(-10000, DragTracker.Current.StartX)
            Raise(player.ViewHost, "OnMouseMove", Mouse(MouseButtons.Left, 15, 16))
            Assert.Equal(New Point(15, 16), New Point(DragTracker.Current.StartX, DragTracker.Current.StartY))
            Raise(player.ViewHost, "OnMouseMove", Mouse(MouseButtons.None, 20, 21))
            Assert.Equal(New Point(20, 21), New Point(DragTracker.Current.LastX, DragTracker.Current.LastY))
            player.EndDrag()
            Assert.Equal(-10000, DragTracker.Current.StartX)
        Finally
            GameBoard.IsPressed = False
            DragTracker.Current = New PointerDrag
        End Try
    End Sub

    <Fact>
    Public Sub HitsAreTakenFromTheTopDown()
        Dim player As AudioPlayerForm = TestMedia.CreatePlayer()
        FillBoard(New Rectangle(0, 0, 50, 50), New Rectangle(20, 20, 50, 50))
        GameBoard.ShapeCount = 2
        GameBoard.ShapeLayer = New Integer() {0, 1, 1}
        GameBoard.ShapeKinds = New Integer() {0, 31, 31}
        GameBoard.ShapeRegions = New Region() {Nothing, New Region(New Rectangle(0, 0, 50, 50)), New Region(New Rectangle(20, 20, 50, 50))}
        GameBoard.ShapeIds = New Integer() {0, 11, 12}
        GameBoard.ButtonCount = 2
        GameBoard.ButtonLayer = New Integer() {0, 1, 1}
        GameBoard.ButtonKind = New Integer() {0, 21, 24}
        GameBoard.ButtonRegions = GameBoard.ShapeRegions
        GameBoard.ButtonIds = New Integer() {0, 21, 22}
        Try
            player.HitTestPoint(30, 30)
            Assert.Equal(2, player.HitKind)
            Assert.Equal(2, player.HitTarget)
            player.HitTestPoint(5, 5)
            Assert.Equal(1, player.HitTarget)
            ' A miss names nothing, not the last hit.
            player.HitTestPoint(90, 90)
            Assert.Equal(0, player.HitKind)
            Assert.Equal(-1, player.HitTarget)
            Dim kind As Integer = 0, id As Integer = 0
            player.FindShapeAt(1, 30, 30, kind, id)
            Assert.Equal(12, id)
            ' The top button is of no button kind, so the one under it is found.
            player.FindButtonAt(1, 30, 30, kind, id)
            Assert.Equal(21, id)
            ' With click feedback on, the place of a click goes to the remote client.
            ClickOptions.ShowFeedback = True
            RemoteLink.Client = New RemoteClient
            player.HitTestPoint(30, 40)
            Dim sent As RemoteClient.Command = RemoteLink.Client.Sent.Dequeue()
            Assert.Equal(New Point(30, 40), New Point(sent.X, sent.Y))
        Finally
            ClickOptions.ShowFeedback = False
            RemoteLink.Client = Nothing
            GameBoard.ShapeCount = 0
            GameBoard.ButtonCount = 0
        End Try
    End Sub

    <Fact>
    Public Sub PointerOverALinkRegionOfTheBoardShowsTheHand()
        Dim player As AudioPlayerForm = TestMedia.CreatePlayer()
        FillBoard(New Rectangle(0, 0, 50, 50), New Rectangle(100, 0, 50, 50))
        GameBoard.PageLinks(2) = "2"
        ' The layer's slot 4 holds the board's base piece.
        With LayerTable.Layers(0)
            .Levels = .SubIds : .Owners = .SubIds : .Facings = .SubIds
            .Names = New String(80) {} : .Captions = .Names : .Tips = .Names : .Notes = .Names : .Tags = .Names
            .TypeIds(4) = 1
        End With
        GameBoard.BaseType = 1
        GameBoard.BaseRegion = New Region(New Rectangle(0, 0, 20, 20))
        Try
            Raise(player.BoardCanvas, "OnMouseMove", Mouse(MouseButtons.None, 10, 10))
            Assert.NotSame(Cursors.Hand, player.Cursor)
            Raise(player.BoardCanvas, "OnMouseMove", Mouse(MouseButtons.None, 110, 10))
            Assert.Same(Cursors.Hand, player.Cursor)
            Raise(player.BoardCanvas, "OnMouseMove", Mouse(MouseButtons.None, 70, 10))
            Assert.Same(Cursors.Default, player.Cursor)
            ' Each move places the layer's pieces afresh, once each.
            Assert.Equal(1, GameBoard.PieceCount)
        Finally
            GameBoard.BaseType = 0
            GameBoard.PieceCount = 0
        End Try
    End Sub

    <Fact>
    Public Sub MarkEntryMarksTheEntryUnderTheLastPress()
        Dim player As AudioPlayerForm = TestMedia.CreatePlayer()
        FillBoard(New Rectangle(0, 0, 50, 50), New Rectangle(100, 0, 50, 50))
        LayoutState.MarkPrimary = True
        Try
            Raise(player.BoardCanvas, "OnMouseDown", Mouse(MouseButtons.Left, 110, 10))
            Assert.Equal(110, player.PointerX)
            player.MarkEntry()
            Assert.True(GameBoard.PrimaryMarks(2))
            Assert.False(GameBoard.PrimaryMarks(1))
            Assert.True(GameBoard.IsDirty)
        Finally
            LayoutState.MarkPrimary = False
        End Try
    End Sub

    <Fact>
    Public Sub ToggleEntrySelectsAndDeselectsTheEntryUnderTheLastPress()
        Dim player As AudioPlayerForm = TestMedia.CreatePlayer()
        FillBoard(New Rectangle(0, 0, 50, 50), New Rectangle(100, 0, 50, 50))
        GameBoard.EntrySelected = New Boolean(2) {}
        ' The paged list as the session shows it: set up as its Load does after the language step.
        RegionState.Open(1, PagedListTests.LessonFile(1), 0, "", 0, 0)
        ListForms.PagedList.Enabled = False
        ListForms.PagedList._loadStarted = True
        ListForms.PagedList.SetUpList()
        Try
            Raise(player.BoardCanvas, "OnMouseDown", Mouse(MouseButtons.Left, 110, 10))
            player.ToggleEntry()
            Assert.True(GameBoard.EntrySelected(2))
            Assert.False(GameBoard.EntrySelected(1))
            EntryMarker.Update(2, True)
            player.ToggleEntry()
            Assert.False(GameBoard.EntrySelected(2))
            Assert.DoesNotContain(2, EntryMarker.Marked)
            Assert.True(GameBoard.IsDirty)
        Finally
            GameBoard.EntrySelected = Nothing
            GameBoard.GroupNames = Nothing
            GameBoard.ItemPaths = Nothing
            ListForms.PagedList.StopResizeTimer()
            ListForms.PagedList.Dispose()
            ListForms.PagedList = Nothing
            EntryMarker.Marked.Clear()
        End Try
    End Sub

    <Fact>
    Public Sub EnterEditsTheSelectedCellWithItsNormalisedText()
        Dim player As AudioPlayerForm = TestMedia.CreatePlayer()
        Dim track As New PieceTypes.TrackRecord
        track.Lines = New String() {"", "  a  b "}
        ViewGlobals.Tracks = New PieceTypes.TrackRecord() {track}
        GameBoard.SelectedCell = 1
        GameBoard.CellStates = New Integer(1) {0, 2}
        GameBoard.CellItems = New Integer(1) {0, 1}
        EditOptions.AllowInsert = True
        GameBoard.EditState = 3
        GameBoard.LastIndex = 2
        GameBoard.ActiveBox = 2
        Try
            Dim e As New KeyPressEventArgs(ChrW(13))
            Raise(player, "OnKeyPress", e)
            Assert.True(e.Handled)
            Assert.True(player.PageBoxes(1).ReadOnly)
            Assert.Equal("a b", player.PageBoxes(1).Text)
            Assert.Equal(3, player.PageBoxes(1).SelectionStart)
            Assert.True(player.CanAutoSelect)
            Assert.Same(player.PageBoxes(2), player.FocusHost)
            ' The popup stands centred 20 px above the box.
            Dim box As TextBox = player.PageBoxes(1)
            Dim anchor As Point = player.PointToClient(box.Parent.PointToScreen(New Point(box.Left + box.Width \ 2, box.Top - 20)))
            Assert.Equal(anchor.Y, player.PopupPanel.Bottom)
            Assert.Equal(anchor.X, player.PopupPanel.Left + player.PopupPanel.Width \ 2)
        Finally
            GameBoard.ActiveBox = 0
            ViewGlobals.Tracks = Nothing
            EditOptions.AllowInsert = False
            GameBoard.EditState = 0
            GameBoard.LastIndex = 0
            GameBoard.CellStates = Nothing
            GameBoard.CellItems = Nothing
        End Try
    End Sub

    <Fact>
    Public Sub KeyPressTextIsNormalisedByMode()
        Dim player As AudioPlayerForm = TestMedia.CreatePlayer()
        Dim text As String = "x − 1 nonesiste μ"
        player.OnKeyPress(1, text)
        Assert.Equal("x-1∄µ", text)
        text = " x  ∈ y "
        player.OnKeyPress(3, text)
        Assert.Equal("x ∊ y", text)
    End Sub

    <Fact>
    Public Sub KeysFollowTheMenuLevelAndTheMode()
        Dim player As AudioPlayerForm = TestMedia.CreatePlayer()
        FillBoard(New Rectangle(0, 0, 50, 50), New Rectangle(100, 0, 50, 50))
        MenuState.Level = 1
        ColorPalette.Options(AudioPlayerForm.ForwardOptionIndex) = True
        ColorPalette.Options(35) = True
        ColorPalette.Options(37) = True
        PlayerHost.Current = New CommandPlayer
        Try
            Raise(player, "OnKeyDown", New KeyEventArgs(Keys.Right))
            Assert.Equal(2, GameBoard.ActivePage)
            ' Up goes to the menu button above, on level 3 to the mode button above.
            player.MarkFocused(player.MenuButton2)
            Raise(player, "OnKeyDown", New KeyEventArgs(Keys.Up))
            Assert.Same(player.MenuButton1, player.FocusedControl)
            MenuState.Level = 3
            player.MarkFocused(player.ModeButton3)
            Raise(player, "OnKeyDown", New KeyEventArgs(Keys.Up))
            Assert.Same(player.ModeButton2, player.FocusedControl)
            ' B skips the command, which ends the page, only in the learn and acquire modes.
            Raise(player, "OnKeyDown", New KeyEventArgs(Keys.B))
            Assert.False(PageControl.EndRequested)
            LearnMode.IsActive = True
            Raise(player, "OnKeyDown", New KeyEventArgs(Keys.B))
            Assert.True(PageControl.EndRequested)
            ' A window that is not enabled takes no keys.
            LearnMode.IsActive = False
            player.Enabled = False
            GameBoard.ActivePage = 1
            Raise(player, "OnKeyDown", New KeyEventArgs(Keys.Right))
            Assert.Equal(1, GameBoard.ActivePage)
        Finally
            MenuState.Level = 0
            ColorPalette.Options(AudioPlayerForm.ForwardOptionIndex) = False
            ColorPalette.Options(35) = False
            ColorPalette.Options(37) = False
            PageControl.EndRequested = False
            LearnMode.IsActive = False
            PlayerHost.Current = Nothing
        End Try
    End Sub

    <Fact>
    Public Sub ArrowsMoveThePointerByTheStepOfTheModifierKeys()
        Dim player As AudioPlayerForm = TestMedia.CreatePlayer()
        AcquireMode.IsActive = True
        EditState.IsEditing = True
        CursorMode.IsActive = True
        player.FocusedControl = player.InputBox
        player.ViewHost.Size = New Size(400, 300)
        Try
            Dim start As Point = player.ViewHost.PointToScreen(New Point(100, 100))
            System.Windows.Forms.Cursor.Position = start
            Raise(player, "OnKeyDown", New KeyEventArgs(Keys.Right))
            Assert.Equal(start.X + 10, System.Windows.Forms.Cursor.Position.X)
            Raise(player, "OnKeyDown", New KeyEventArgs(Keys.Right Or Keys.Shift))
            Assert.Equal(start.X + 11, System.Windows.Forms.Cursor.Position.X)
            Raise(player, "OnKeyDown", New KeyEventArgs(Keys.Down Or Keys.Control))
            Assert.Equal(start.Y + 50, System.Windows.Forms.Cursor.Position.Y)
            ' The pointer stays inside the view.
            Raise(player, "OnKeyDown", New KeyEventArgs(Keys.PageDown))
            Raise(player, "OnKeyDown", New KeyEventArgs(Keys.PageDown))
            Raise(player, "OnKeyDown", New KeyEventArgs(Keys.PageDown))
            Assert.Equal(player.ViewHost.PointToScreen(New Point(0, 299)).Y, System.Windows.Forms.Cursor.Position.Y)
        Finally
            AcquireMode.IsActive = False
            EditState.IsEditing = False
            CursorMode.IsActive = False
        End Try
    End Sub

    <Fact>
    Public Sub KeysTakeThePointerToACellAndEnterMarksTheCellPressed()
        Dim player As AudioPlayerForm = TestMedia.CreatePlayer()
        FillBoard(New Rectangle(0, 0, 50, 50), New Rectangle(100, 0, 50, 50))
        ' The two regions are the board's answer cells 1 and 2, and the lesson's items 0 and 1.
        GameBoard.CellCount = 2
        GameBoard.CellRegions = New Region() {Nothing, GameBoard.Regions(1), GameBoard.Regions(2)}
        GameBoard.CellRows = New Integer(2) {}
        GameBoard.CellColumns = New Integer(2) {}
        GameBoard.CellIndexes = New Integer(2) {}
        GameBoard.CellUsed = New Boolean(2) {}
        GameBoard.ItemRegions = New Region() {GameBoard.Regions(1), GameBoard.Regions(2)}
        GameBoard.ItemLeft = New Integer(1) {}
        GameBoard.ItemTop = New Integer(1) {}
        GameBoard.LastItemIndex = 1
        AcquireMode.IsActive = True
        EditState.IsEditing = True
        GridMode.IsActive = True
        player.FocusedControl = player.InputBox
        MarkerLog.Entries.Clear()
        Try
            Raise(player, "OnKeyDown", New KeyEventArgs(Keys.Right))
            Assert.Equal(player.ViewHost.PointToScreen(New Point(25, 25)), System.Windows.Forms.Cursor.Position)
            Raise(player, "OnKeyDown", New KeyEventArgs(Keys.End))
            Assert.Equal(player.ViewHost.PointToScreen(New Point(125, 25)), System.Windows.Forms.Cursor.Position)
            ' In the cursor mode Enter marks the cell last pressed, once.
            GridMode.IsActive = False
            CursorMode.IsActive = True
            Raise(player.BoardCanvas, "OnMouseDown", Mouse(MouseButtons.Left, 110, 10))
            Raise(player, "OnKeyDown", New KeyEventArgs(Keys.Return))
            Assert.True(GameBoard.CellUsed(2))
            Assert.False(GameBoard.CellUsed(1))
            Assert.True(GameBoard.IsDirty)
            Raise(player, "OnKeyDown", New KeyEventArgs(Keys.Return))
            Assert.Equal(1, MarkerLog.Entries.Count)
            ' In the learn mode Home takes the pointer to the first item.
            AcquireMode.IsActive = False
            LearnMode.IsActive = True
            Raise(player, "OnKeyDown", New KeyEventArgs(Keys.Home))
            Assert.Equal(player.ViewHost.PointToScreen(New Point(25, 25)), System.Windows.Forms.Cursor.Position)
        Finally
            AcquireMode.IsActive = False
            LearnMode.IsActive = False
            EditState.IsEditing = False
            GridMode.IsActive = False
            CursorMode.IsActive = False
            GameBoard.CellCount = 0
            GameBoard.LastItemIndex = 0
        End Try
    End Sub

    <Fact>
    Public Sub ButtonsTurnPagesAndPanelsFollowTheStage()
        Dim player As AudioPlayerForm = TestMedia.CreatePlayer()
        FillBoard(New Rectangle(0, 0, 50, 50), New Rectangle(100, 0, 50, 50))
        Try
            player.OnButtonClick(player.SecondButton, EventArgs.Empty)
            Assert.Equal(2, GameBoard.ActivePage)
            player.OnButtonClick(player.PrimaryButton, EventArgs.Empty)
            Assert.Equal(1, GameBoard.ActivePage)
            player.OnButtonClick(player.PrimaryButton, EventArgs.Empty)
            Assert.Equal(1, GameBoard.ActivePage)
            player.FlipButton_Click(player.FlipButton, EventArgs.Empty)
            player.FlipButton_Click(player.FlipButton, EventArgs.Empty)
            Assert.Equal(1, GameBoard.ActivePage)
            ' A click on a page box selects its page.
            player.OnItemSelected(player.PageBoxes(2), EventArgs.Empty)
            Assert.Equal(2, GameBoard.CurrentPage)
            Assert.Equal(1, GameBoard.ViewMode)
            ' Leaving a page on the board selects it; in view mode 3 the page boxes show it.
            GameBoard.HighlightColor = Color.Yellow
            GameBoard.ViewMode = 3
            GameBoard.HoverIndex = 2
            GameBoard.PageStatus(2) = 1
            Raise(player.BoardCanvas, "OnMouseUp", Mouse(MouseButtons.Left, 90, 90))
            Assert.Equal(2, GameBoard.SelectedPage)
            Assert.Equal(Color.Yellow, player.PageBoxes(2).BackColor)
            Assert.Equal(GameBoard.NormalColor, player.PageBoxes(1).BackColor)
            player.UpdateButtonsForStage(1)
            Assert.True(player.MenuPanel.Controls.Contains(player.MenuButton2))
            Assert.Same(player.MenuButton2, player.FocusedControl)
            Assert.True(player.MenuButton2.Top > player.MenuButton1.Top)
            GameBoard.SlotCount = 2
            player.DisableControls(1)
            Assert.False(player.PrimaryButton.Enabled)
            Assert.False(player.PageBoxes(2).Enabled)
            Assert.False(GameBoard.TimerRunning)
            Assert.Equal(GameBoard.StartTicks, GameBoard.LastTicks)
        Finally
            GameBoard.SelectedPage = 0
            GameBoard.HighlightColor = Color.Empty
            GameBoard.HoverIndex = 0
            GameBoard.SlotCount = 0
            GameBoard.ViewMode = 0
        End Try
    End Sub

    <Fact>
    Public Sub TheSessionStartSetsUpThePanelsAndTheBoard()
        Dim player As AudioPlayerForm = TestMedia.CreatePlayer()
        player.FlipPhase = 1
        Try
            player.Show()
            player.UpdateButtonsForStage(1)
            player.NamePanel.Visible = True
            player.SetMode(2, 2)
            Assert.False(player.MenuPanel.Visible)
            Assert.False(player.NamePanel.Visible)
            player.ShowTracks()
            Assert.True(player.MediaPanel.Enabled)
            Assert.True(player.TrackList.Visible)
            ' The step mode shows the button panel even with the controls off.
            player.ButtonPanel.Visible = False
            player.ShowStepButtons(1)
            Assert.True(player.ButtonPanel.Visible)
            Assert.Equal(player.ViewHost.Right, player.ButtonPanel.Right)
            ' Before the window is shown the board starts afresh, the overlay hidden.
            RefreshOverlay.Instance.Show()
            GameBoard.IsDirty = True
            Dim images As New ImageList
            For i As Integer = 0 To 5
                images.Images.Add(New Bitmap(4, 4))
            Next
            SkinManager.Current.Sets(36) = images
            player.PrepareDisplay()
            Assert.False(GameBoard.IsDirty)
            Assert.False(RefreshOverlay.Instance.Visible)
            ' The title strip is repainted with its skin image.
            Assert.NotNull(player.TitleStrip.BackgroundImage)
            ' The extra button brings up the extra tool bar under it.
            player.ExtraButton_Click(player.ExtraButton, EventArgs.Empty)
            Assert.True(DisplayConfig.ExtraBar.Visible)
            Assert.Equal(player.ExtraButton.PointToScreen(New Point(0, player.ExtraButton.Height)), DisplayConfig.ExtraBar.Location)
        Finally
            ScreenOptions.ForceControls = False
            SkinManager.Current.Sets.Clear()
            RefreshOverlay.Instance.Dispose()
            RefreshOverlay.Instance = Nothing
            DisplayConfig.ExtraBar.Dispose()
            PlayerHost.Current = Nothing
        End Try
    End Sub

    <Fact>
    Public Sub HoverAndFocusAreTrackedPerControl()
        Dim player As AudioPlayerForm = TestMedia.CreatePlayer()
        ' The two texts the language step gives the window.
        player.Text1 = "Back"
        player.Text2 = "Forward"
        Try
            ShowActive(player)
            Raise(player.PrimaryButton, "OnMouseEnter", EventArgs.Empty)
            Assert.Same(player.PrimaryButton, player.HoveredControl)
            Assert.Equal("Back", player.HoverTip.GetToolTip(player.PrimaryButton))
            ' The view draws the hover mark around the button.
            Using picture As New Bitmap(player.ViewHost.Width, player.ViewHost.Height), g As Graphics = Graphics.FromImage(picture)
                Raise(player.ViewHost, "OnPaint", New PaintEventArgs(g, player.ViewHost.ClientRectangle))
                Assert.Equal(SystemColors.Highlight.ToArgb(), picture.GetPixel(player.PrimaryButton.Left - HighlightPainter.MarkMargin, player.PrimaryButton.Top).ToArgb())
            End Using
            Raise(player.SecondButton, "OnMouseEnter", EventArgs.Empty)
            Assert.Same(player.SecondButton, player.HoveredControl)
            Raise(player.SecondButton, "OnMouseLeave", EventArgs.Empty)
            Assert.Null(player.HoveredControl)
            ' The skin gives each control its image, the next one while it is disabled.
            Dim images As New ImageList With {.ColorDepth = ColorDepth.Depth32Bit}
            For i As Integer = 0 To AudioPlayerForm.SideClientWidth + 1
                Dim picture As New Bitmap(16, 16)
                picture.SetPixel(0, 0, Color.FromArgb(255, i, 0, 0))
                images.Images.Add(picture)
            Next
            SkinManager.Current.Sets(36) = images
            player.PaintControlSkin(player.SecondButton)
            Assert.Equal(AudioPlayerForm.SideClientWidth, CType(player.SecondButton.BackgroundImage, Bitmap).GetPixel(0, 0).R)
            player.SecondButton.Enabled = False
            player.PaintControlSkin(player.SecondButton)
            Assert.Equal(AudioPlayerForm.SideClientWidth + 1, CType(player.SecondButton.BackgroundImage, Bitmap).GetPixel(0, 0).R)
            Dim log As New IO.StringWriter()
            Dim listener As New TextWriterTraceListener(log)
            Trace.Listeners.Add(listener)
            Try
                Raise(player.NextButton, "OnGotFocus", EventArgs.Empty)
                Trace.Flush()
            Finally
                Trace.Listeners.Remove(listener)
            End Try
            Assert.Same(player.NextButton, player.FocusedControl)
            Assert.Contains("AudioPlayerForm-NextButton", log.ToString())
            Raise(player.TrimButton, "OnLostFocus", EventArgs.Empty)
            Assert.Null(player.FocusedControl)
            ' While muted, focus is not followed.
            player.IsMuted = True
            Raise(player.NextButton, "OnGotFocus", EventArgs.Empty)
            Assert.Null(player.FocusedControl)
        Finally
            SkinManager.Current.Sets.Clear()
        End Try
    End Sub

    <Fact>
    Public Sub ClosingIsCancelledAndStartsTheShutdownOnce()
        Dim player As AudioPlayerForm = TestMedia.CreatePlayer()
        Try
            ' A closed menu repaints what changed: a piece now on the board and one gone from it.
            PaintOptions.RepaintOnMenu = True
            GameBoard.NowCount = 1
            GameBoard.NowColor = New Integer() {0, 1}
            GameBoard.NowShape = New Integer() {0, 1}
            GameBoard.NowRegion = New Region() {Nothing, New Region(New Rectangle(10, 10, 20, 20))}
            GameBoard.WasCount = 1
            GameBoard.WasColor = New Integer() {0, 2}
            GameBoard.WasShape = New Integer() {0, 1}
            GameBoard.WasRegion = New Region() {Nothing, New Region(New Rectangle(50, 10, 20, 20))}
            player.AudioPlayerForm_MenuComplete(player, EventArgs.Empty)
            Assert.True(AppSettings.Current.MenuClosed)
            Assert.True(RegionHolder.Combined.IsVisible(15, 15))
            Assert.True(RegionHolder.Combined.IsVisible(55, 15))
            Assert.False(RegionHolder.Combined.IsVisible(40, 15))
            Assert.Equal(29, RegionFlags.ScrollBottom)
            Dim e As New System.ComponentModel.CancelEventArgs()
            player.OnClosing(player, e)
            Assert.True(e.Cancel)
            Assert.True(AppShutdown.Running)
            Assert.True(RegionHolder.ClosingRequested)
        Finally
            PaintOptions.RepaintOnMenu = False
            GameBoard.NowCount = 0
            GameBoard.WasCount = 0
            RegionCache.Clear()
            AppShutdown.Running = False
            RegionHolder.ClosingRequested = False
            AppSettings.Current.MenuClosed = False
        End Try
    End Sub

End Class
