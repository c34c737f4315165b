Partial Friend Class AudioPlayerForm
    Inherits System.Windows.Forms.Form

    Friend ActivePage As Integer
    Friend BackgroundDrawn As Boolean
    Friend DragStartTop As Integer
    Friend DragStartHeight As Integer
    Friend DragStartY As Integer
    Friend SplitterGrabY As Integer
    Friend SplitterDragging As Boolean
    Friend StatusHeight As Integer
    Friend IsArmed As Boolean
    Friend IsPlaying As Boolean
    Friend IsMuted As Boolean
    Friend PendingResize As Boolean
    Friend HoverCursor As Cursor = Cursors.Default
    Friend PreviousControl As Control
    Friend FocusHost As Control
    Friend RemoteX As Integer
    Friend RemoteY As Integer
    Friend MediaStartTicks As Long
    ''' <summary>
    ''' Per player slot, 1 to 4.
    ''' </summary>
    Friend PlayerPaused(4) As Boolean
    Friend TrackEnabled(4) As Boolean
    Friend TrackDurations(4) As Double
    Friend StepSizes(4) As Double
    Friend MinPositions(4) As Double
    Friend MaxPositions(4) As Double
    Friend PageTexts(5) As String
    Friend Pictures() As Image

    ''' <summary>
    ''' Skin image indices for PaintControlSkin: each control has a pair, the second for its
    ''' disabled look.
    ''' </summary>
    Friend Const ButtonSpacing As Integer = 12
    Friend Const SpeedImageIndex As Integer = 14
    Friend Const NameImageIndex As Integer = 18
    Friend Const ItemHeight As Integer = 20
    Friend Const ExtraImageIndex As Integer = 22
    Friend Const CloseImageIndex As Integer = 24
    Friend Const PrimaryImageIndex As Integer = 26
    Friend Const SideClientWidth As Integer = 28
    Friend Const ColumnCount As Integer = 30
    Friend Const PageLabelImageIndex As Integer = 32
    Friend Const ButtonGap As Integer = 12
    Friend Const MaxPlaylistSize As Integer = 200
    Friend Const ForwardOptionIndex As Integer = 26

    Friend Sub SetView(ByVal view As Integer)
        GameBoard.ViewMode = view
        ClearAndRedraw(False, False, False, True)
    End Sub

    Friend Sub HitTest(ByVal x As Integer, ByVal y As Integer)
        HitTestPoint(x, y)
        LineBuffer.FindIndex(HitKind, HitTarget, GameBoard.HoverIndex)
    End Sub

    ''' <summary>
    ''' The press keeps its hit apart from the pointer's (HitTestPoint): pressing takes over the
    ''' page the pointer is on, so the pointer's hit is none until the release finds the page
    ''' under it again. ProcessMouseDown so opens the page pressed and ProcessMouseUp marks it.
    ''' </summary>
    Friend Sub TrackPointer(ByVal x As Integer, ByVal y As Integer)
        PointerHeld = Not PointerHeld
        If PointerHeld Then
            HitKind = 0
            HitTarget = -1
        Else
            HitTestPoint(x, y)
        End If
    End Sub

    Friend PointerHeld As Boolean

    Friend Sub ProcessClick()
        HitTestPoint(PointerX, PointerY)
    End Sub

    Friend Sub ReadPageLink(ByVal target As Integer, ByVal index As Integer, ByVal x As Integer, ByVal y As Integer, ByRef hit As Integer, ByRef hitId As Integer)
        hit = 2
        hitId = target
    End Sub

    Friend Sub ProbeBottom(ByVal zone As Integer, ByVal x As Integer, ByVal y As Integer, ByRef hit As Integer, ByRef hitId As Integer)
        hit = 0
    End Sub

    Friend Sub ProbeSide(ByVal zone As Integer, ByVal x As Integer, ByVal y As Integer, ByRef hit As Integer, ByRef hitId As Integer)
        hit = 0
    End Sub

    ''' <summary>
    ''' The place of the click goes to the remote end of the pointer link, when there is one.
    ''' </summary>
    Friend Sub ShowClickFeedback(ByVal kind As Integer, ByVal target As Integer, ByVal x As Integer, ByVal y As Integer)
        If RemoteLink.Client IsNot Nothing Then SendPosition(x, y)
    End Sub

    Friend Sub SimulateClick(ByVal button As MouseButtons, ByVal x As Integer, ByVal y As Integer)
        ProcessMouseDown(button, x, y)
        ProcessMouseUp(button, x, y)
    End Sub

    Friend Sub EnterPage(ByVal page As Integer, ByVal x As Integer, ByVal y As Integer)
        ApplyPageLinkStyles(page, x, y)
    End Sub

    Friend Sub LeavePage(ByVal page As Integer)
        GameBoard.IsPressed = False
    End Sub

    Friend Sub ResetPointer(ByVal x As Integer, ByVal y As Integer)
        GameBoard.IsPressed = False
        RestoreCursor(True)
    End Sub

    ''' <summary>
    ''' A held press (or a flip under way) drags: the first move starts the drag where the pointer
    ''' is, the later ones follow it, until StopDragging ends it.
    ''' </summary>
    Friend Sub HandleFlipMouse(ByVal x As Integer, ByVal y As Integer)
        With DragTracker.Current
            If .StartX = -10000 Then
                .StartX = x
                .StartY = y
                DragStartY = y
            End If
            .Update(1, x, y)
        End With
    End Sub

    Friend Sub ClearPageHighlight(ByVal resetCursor As Boolean)
        If resetCursor Then RestoreCursor(True)
    End Sub

    Friend Sub SetLinkState(ByVal enabled As Boolean)
        GameBoard.LinkSelected = enabled
    End Sub

    Friend Sub ClearCell(ByVal x As Integer, ByVal y As Integer)
        ResetNavigation()
    End Sub

    Friend Sub GetCellHit(ByVal cell As Integer, ByRef isOver As Boolean, ByRef hitState As Integer)
        isOver = PageBoxes(cell).Bounds.Contains(PointerX, PointerY)
        hitState = If(isOver, 1, 0)
    End Sub

    Friend Sub SetDirty(ByVal dirty As Boolean)
        GameBoard.IsDirty = dirty
    End Sub

    ''' <summary>
    ''' The popup of an earlier edit closes before the next cell is edited.
    ''' </summary>
    Friend Sub PrepareEdit()
        HidePopup(False)
    End Sub

    ''' <summary>
    ''' Enter in the cursor mode: the entry goes to the cell at the last pointer position.
    ''' </summary>
    Friend Sub CommitEntry()
        PlaceAtCurrentCell()
    End Sub

    ''' <summary>
    ''' Enter in the learn mode clicks the item the keys moved the pointer to.
    ''' </summary>
    Friend Sub ConfirmLearnStep()
        Dim p As Point = ViewHost.PointToClient(System.Windows.Forms.Cursor.Position)
        SimulateClick(MouseButtons.Left, p.X, p.Y)
    End Sub

    Friend Sub RebuildList()
        ClearAndRedraw(False, False, False, True)
    End Sub

    ''' <summary>
    ''' Navigation keys on the input box jump the pointer between the answer cells.
    ''' </summary>
    Friend Sub HandleInputKey(ByVal keyCode As Keys)
        MoveToCell(keyCode)
    End Sub

    ''' <summary>
    ''' Navigation keys in the learn and quick modes jump the pointer between the items.
    ''' </summary>
    Friend Sub HandleLearnKey(ByVal keyCode As Keys)
        NavigateByKey(keyCode)
    End Sub

    Friend Sub HandleQuickKey(ByVal keyCode As Keys)
        NavigateByKey(keyCode)
    End Sub

    Friend Function IsBusy() As Boolean
        Return IsPlaying OrElse RegionPainter.IsBusy
    End Function

    Friend Function IsInputBlocked() As Boolean
        Return Not Enabled
    End Function

    Friend Function IsHelpMode() As Boolean
        Return Cursor Is Cursors.Help
    End Function

    ''' <summary>
    ''' True while one of the sound channels a timed page started still plays (MCI mode 526).
    ''' </summary>
    Friend Function IsMixing() As Boolean
        Dim allStopped As Boolean
        AppRoutines.ValidateEntries(allStopped)
        Return Not allStopped
    End Function

    Friend Function TrimInProgress() As Boolean
        Return BusyState.IsBusy
    End Function

    Friend Sub OpenPage(ByVal page As Integer)
        PageNavigator.OpenPage(page, False)
    End Sub

    Friend Sub AdvanceFlip()
        PageNavigator.FlipPage()
    End Sub

    ''' <summary>
    ''' After each step of PlayPage: the progress follows the position of the page's player.
    ''' </summary>
    Friend Sub PlayStep()
        GameBoard.CurrentPosition = Players(ActivePage).Ctlcontrols.currentPosition
        UpdateProgress()
    End Sub

    Friend Sub ShowVideo(ByVal index As Integer, ByVal visible As Boolean)
        Viewers(index).Visible = visible
        Frames(index).Visible = visible
    End Sub

    ''' <summary>
    ''' Layout 3: the board is fitted into the height left under the header and the info box ...
    ''' </summary>
    Friend Sub AdjustHeight(ByRef height As Integer)
        SubtractChromeHeight(height)
    End Sub

    ''' <summary>
    ''' ... and the window then grows by that height again.
    ''' </summary>
    Friend Sub AdjustBounds(ByRef bounds As Rectangle)
        bounds.Height += GetContentHeight()
    End Sub

    ''' <summary>
    ''' After the info box moved or changed height: the side panel and its scroll bar follow it.
    ''' </summary>
    Friend Sub ArrangeControls()
        SidePanel.Top = InfoBox.Top + 9
        SideScrollBar.Top = SidePanel.Bottom + 2
        SideScrollBar.Height = Math.Max(0, InfoBox.Bottom - SideScrollBar.Top - 9)
        UpdateScrollRange()
    End Sub

    ''' <summary>
    ''' The two menu buttons one under the other, the panel centred on ViewHost.
    ''' </summary>
    Friend Sub ArrangeMenu()
        MenuButton1.Location = New Point(3, 3)
        MenuButton2.Location = New Point(3, MenuButton1.Bottom + 3)
        MenuPanel.ClientSize = New Size(Math.Max(MenuButton1.Width, MenuButton2.Width) + 6, MenuButton2.Bottom + 3)
        MenuPanel.Location = New Point(ViewHost.Left + (ViewHost.Width - MenuPanel.Width) \ 2, ViewHost.Top + (ViewHost.Height - MenuPanel.Height) \ 2)
        MenuPanel.Visible = True
        MenuPanel.BringToFront()
    End Sub

    ''' <summary>
    ''' The side scroll bar scrolls the info box's lines.
    ''' </summary>
    Friend Sub UpdateScrollRange()
        SideScrollBar.Minimum = 0
        SideScrollBar.Maximum = Math.Max(0, InfoBox.Lines.Length - 1)
    End Sub

    Friend Sub RenderInfoBox()
        InfoBox.Lines = Array.FindAll(PageTexts, Function(line) Not String.IsNullOrEmpty(line))
    End Sub

    Friend Sub ClearLines()
        InfoBox.Clear()
    End Sub

    Friend Sub ClearView(ByVal clearText As Boolean)
        If clearText Then InfoBox.Clear()
    End Sub

    Friend Sub UpdateScreen()
        RenderInfoBox()
    End Sub

    Friend Sub UpdateProgress()
        PaintPanel.Invalidate()
    End Sub

    ''' <summary>
    ''' The start-up sound is over: its handle is released and closed and its temp file deleted.
    ''' </summary>
    Friend Sub UpdateNowPlaying()
        If Unused.Handle = Integer.MinValue Then Exit Sub
        AudioTrimmer.SendCommand(3, Unused.Handle, Unused.Handle)
        PageFlusher.Close(Unused.Handle)
        Unused.Handle = Integer.MinValue
        MediaUtilities.DeleteFileIfExists(LineCounters.CurrentFile)
        LineCounters.CurrentFile = ""
    End Sub

    ''' <summary>
    ''' Repaints the skin of the buttons whose enabled state may have changed.
    ''' </summary>
    Friend Sub UpdateButtons()
        PaintControlSkin(PrimaryButton)
        PaintControlSkin(SecondButton)
        PaintControlSkin(ExtraButton)
        PaintControlSkin(CloseControl)
    End Sub

    ''' <summary>
    ''' Mode 1 and 2 colour the page boxes by focus or by the selected page (HighlightPageBoxes);
    ''' mode 3 by PageStates, where 1 is the normal state.
    ''' </summary>
    Friend Sub UpdatePageStyles(ByVal mode As Integer)
        If mode <> 3 Then
            HighlightPageBoxes(mode)
            Exit Sub
        End If
        For i As Integer = 1 To PageStates.Length - 1
            PageBoxes(i).BackColor = If(PageStates(i) = 1, GameBoard.NormalColor, GameBoard.HighlightColor)
        Next
    End Sub

    Friend Sub RefreshPages()
        For i As Integer = 1 To PageBoxes.Length - 1
            PageBoxes(i).Invalidate()
        Next
    End Sub

    Friend Sub RedrawPage()
        BoardCanvas.Invalidate()
        BoardCanvas.Update()
    End Sub

    Friend Sub RepaintView()
        Invalidate(True)
        Update()
    End Sub

    Friend Sub DisableButtons()
        For i As Integer = 1 To ToolButtons.Length - 1
            ToolButtons(i).Enabled = False
        Next
    End Sub

    Friend Sub DisableTables()
        For i As Integer = 1 To PageBoxes.Length - 1
            PageBoxes(i).Enabled = False
        Next
    End Sub

    Friend Sub SelectNameText()
        NameInput.SelectAll()
    End Sub

    Friend Sub MarkFocused(ByVal ctl As Control)
        FocusedControl = ctl
    End Sub

    ''' <summary>
    ''' The control under the pointer, marked by HighlightControl; Nothing when none is.
    ''' </summary>
    Friend HoveredControl As Control
    Friend HoverTip As New ToolTip

    Friend Sub HighlightControl(ByVal ctl As Control)
        If HoveredControl IsNot Nothing AndAlso HoveredControl IsNot ctl Then ClearHighlight()
        HoveredControl = ctl
        FocusAnimator.Animate(3, ctl, HoveredControl, FocusedControl)
        PaintControlSkin(ctl)
    End Sub

    Friend Sub ClearHighlight()
        Dim ctl As Control = HoveredControl
        If ctl Is Nothing Then Exit Sub
        HoveredControl = Nothing
        FocusAnimator.Animate(4, ctl, HoveredControl, FocusedControl)
        PaintControlSkin(ctl)
    End Sub

    ''' <summary>
    ''' Shows the tip text the language step gave ctl (HoverTip.SetToolTip) under it.
    ''' </summary>
    Friend Sub ShowTooltipFor(ByVal ctl As Control)
        Dim tip As String = HoverTip.GetToolTip(ctl)
        If tip.Length > 0 Then HoverTip.Show(tip, ctl, 0, ctl.Height + 2)
    End Sub

    ''' <summary>
    ''' The focus mark around the focused control and the hover mark around the one under the
    ''' pointer, drawn by the parent that holds them (FocusAnimator repaints it).
    ''' </summary>
    Friend Sub OnMarksPaint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles Me.Paint, ViewHost.Paint, HeaderCanvas.Paint, MenuPanel.Paint, ButtonPanel.Paint
        If FocusedControl IsNot Nothing AndAlso FocusedControl.Parent Is sender Then HighlightPainter.Draw(1, e.Graphics, FocusedControl, FocusedControl)
        If HoveredControl IsNot Nothing AndAlso HoveredControl.Parent Is sender Then HighlightPainter.Draw(2, e.Graphics, HoveredControl, FocusedControl)
    End Sub

    Friend Sub HideTooltipFor(ByVal ctl As Control)
        HoverTip.Hide(ctl)
    End Sub

    Friend Sub StopDragging(ByVal redraw As Boolean)
        SplitterDragging = False
        DragTracker.Current.StartX = -10000
        If redraw Then Invalidate()
    End Sub

    ''' <summary>
    ''' The menu panel by stage (UpdateButtonsForStage) and the name panel by its mode
    ''' (ShowNamePanel); 2 hides either.
    ''' </summary>
    Friend Sub SetMode(ByVal mode As Integer, ByVal subMode As Integer)
        UpdateButtonsForStage(mode)
        ShowNamePanel(subMode)
    End Sub

    Friend Sub ApplyTitle(ByVal title As String)
        Text = title
    End Sub

    Friend Sub RefreshLayout()
        ArrangeLayout(False)
    End Sub

    ''' <summary>
    ''' The view's own controls (the constructor puts them in ViewHost), placed and shown before
    ''' ArrangeLayout centres the view: the header with the player's buttons along the top, the
    ''' board under it at the board's size with the tool buttons on its right (all but the trim
    ''' button enabled), the progress bar under the board, and the row of page boxes (one per
    ''' page, between the back and forward buttons) at the bottom. The info box with its splitter,
    ''' the title strip and the side panel are shown in layout mode 3 only.
    ''' </summary>
    Friend Sub PlaceView()
        Dim x As Integer = 3
        Dim index As Integer
        Dim boxWidth As Integer
        Dim detailed As Boolean = ViewSettings.LayoutMode = 3 AndAlso Not ViewOptions.CompactView
        For Each button As Button In New Button() {BackButton, NextButton, PlayButton, StopButton, MenuButton, HelpButton, ExitButton}
            button.Location = New Point(x, 3)
            x += button.Width + 3
        Next
        BoardCanvas.Bounds = New Rectangle(0, BackButton.Height + 6, GameBoard.BoardWidth, GameBoard.BoardHeight)
        For index = 1 To ToolButtons.Length - 1
            ToolButtons(index).Location = New Point(BoardCanvas.Right + 3, BoardCanvas.Top + 3 + (index - 1) * (ToolButtons(index).Height + 3))
        Next
        ' The trim button waits for an open recording (ToolbarState.SetMode).
        ExtraButton.Enabled = True
        FlipButton.Enabled = True
        LayoutButton.Enabled = True
        PaintPanel.Bounds = New Rectangle(0, BoardCanvas.Bottom, BoardCanvas.Width, 8)
        PrimaryButton.Location = New Point(3, PaintPanel.Bottom + 3)
        boxWidth = Math.Min(40, (BoardCanvas.Width - 2 * (PrimaryButton.Width + 6)) \ Math.Max(1, GameBoard.PageCount) - 3)
        x = PrimaryButton.Right + 3
        For index = 1 To PageBoxes.Length - 1
            PageBoxes(index).Visible = index <= GameBoard.PageCount
            PageBoxes(index).Enabled = index <= GameBoard.PageCount
            If index <= GameBoard.PageCount Then
                PageBoxes(index).Bounds = New Rectangle(x, PrimaryButton.Top, boxWidth, PrimaryButton.Height)
                x += boxWidth + 3
            End If
        Next
        SecondButton.Location = New Point(x, PrimaryButton.Top)
        ViewHost.ClientSize = New Size(Math.Max(ExitButton.Right, ToolButtons(1).Right) + 3, PrimaryButton.Bottom + 3)
        HeaderCanvas.Bounds = New Rectangle(0, 0, ViewHost.ClientSize.Width, BoardCanvas.Top)
        ViewHost.Visible = True
        BoardCanvas.Visible = True
        InfoBox.Visible = detailed
        SplitBar.Visible = detailed
        TitleStrip.Visible = detailed
        SidePanel.Visible = detailed
        SideScrollBar.Visible = detailed
    End Sub

    Friend Sub DockPanel(ByVal panel As Control)
        panel.Parent = Me
    End Sub

    ''' <summary>
    ''' Before the window is shown: the board starts afresh.
    ''' </summary>
    Friend Sub PrepareDisplay()
        RestartBoard()
    End Sub

    ''' <summary>
    ''' The media panel the load left disabled takes input, with the track list in front.
    ''' </summary>
    Friend Sub ShowTracks()
        MediaPanel.Enabled = True
        TrackList.Visible = True
        TrackList.BringToFront()
    End Sub

    Friend Sub RestoreView()
        Visible = True
        If WindowState = FormWindowState.Minimized Then WindowState = FormWindowState.Normal
    End Sub

    ''' <summary>
    ''' With active, the window becomes the active one, in front.
    ''' </summary>
    Friend Sub SetActive(ByVal active As Boolean)
        If active Then Activate()
    End Sub

    Friend Sub SetState(ByVal state As Integer)
    End Sub

    ''' <summary>
    ''' The fade into the next track: the overlay fades in over the window, then hides after
    ''' HideDelay.
    ''' </summary>
    Friend Sub BeginFade()
        FadeInOverlay(1, 1)
    End Sub

    Friend Sub Redraw(ByVal mode As Integer, ByVal area As Integer)
        RepaintView()
    End Sub

    ''' <summary>
    ''' The page's sound starts now, in place of the one before (GetSoundPosition and CheckStatus
    ''' follow it).
    ''' </summary>
    Friend Sub StartSound(ByVal mode As Integer)
        UpdateNowPlaying()
        Clock.GetTicks(MediaStartTicks)
        PlaySound()
    End Sub

    ''' <summary>
    ''' Mode 1, the step mode: the button panel is shown even when the controls are off.
    ''' </summary>
    Friend Sub ShowStepButtons(ByVal mode As Integer)
        ScreenOptions.ForceControls = mode = 1
        PositionButtonPanel()
    End Sub

    ''' <summary>
    ''' The clock tick at which the current sound started.
    ''' </summary>
    Friend Sub GetSoundPosition(ByRef position As Long)
        position = MediaStartTicks
    End Sub

    ''' <summary>
    ''' The two texts the language step for this window fills.
    ''' </summary>
    Friend Text1 As String
    Friend Text2 As String

    Friend Sub HidePopup(ByVal repaint As Boolean)
        PopupPanel.Visible = False
        If repaint Then ViewHost.Invalidate()
    End Sub

    ''' <summary>
    ''' Delay, in HighResTimer counts, after the last hover over the frame areas before the overlay
    ''' is hidden again.
    ''' </summary>
    Friend Const HideDelay As Long = 1000000

    ''' <summary>
    ''' The window was localized by the fourth language step at the start; its load sets it up.
    ''' </summary>
    Friend Sub OnFormLoad(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        SetUpWindow()
    End Sub

    ''' <summary>
    ''' The controls, the window's size and place, the inner layout, the timers and the command
    ''' player the keys of the learn and acquire modes reach.
    ''' </summary>
    Friend Sub SetUpWindow()
        PlayerHost.Current = New CommandPlayer
        ' The two texts of the language step are the tips of the back and forward buttons.
        HoverTip.SetToolTip(PrimaryButton, Text1)
        HoverTip.SetToolTip(SecondButton, Text2)
        HideOptionalControls()
        InitializeLayout()
        PlaceView()
        ResizeForLayout()
        ArrangeLayout(True)
        PositionButtonPanel()
        PaintTimer.Enabled = True
        PageTimer.Enabled = True
        ScrollTimer.Enabled = True
        IsFlipEnabled = True
    End Sub

    ''' <summary>
    ''' The window's size for the layout mode: the working area's when no bounds are saved yet,
    ''' else the saved bounds fitted to it.
    ''' </summary>
    Friend Sub ResizeForLayout()
        If DisplayDefaults.SavedBounds.IsEmpty Then
            ResizeToScreen()
        Else
            ResizeToFit()
        End If
    End Sub

    ''' <summary>
    ''' A new size or place of the window: the page loop compares it with the one laid out last
    ''' (PageLayout.Recalculate), and SizeChanged lays the view out again once the window is ready.
    ''' </summary>
    Friend Sub OnFormResize(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Resize, Me.Move
        StateMap.CurrentWidth = Width
        Global.WindowState.CurrentHeight = Height
        FrameCounter.CurrentLeft = Left
        PendingResize = True
    End Sub

    Friend Sub OnHostMouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles ViewHost.MouseDown
        ProcessMouseDown(e.Button, e.X, e.Y)
    End Sub

    Friend Sub OnHostMouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles ViewHost.MouseMove
        If e.Button = MouseButtons.None Then
            TrackPageHover(e.Button, e.X, e.Y)
        Else
            HandlePagePress(e.Button, e.X, e.Y)
        End If
    End Sub

    Friend Sub OnHostMouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles ViewHost.MouseUp
        ProcessMouseUp(e.Button, e.X, e.Y)
    End Sub

    Friend Sub OnBoardMouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles BoardCanvas.MouseMove
        TrackRegionHover(e.Button, e.X, e.Y)
    End Sub

    Friend Sub OnBoardMouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles BoardCanvas.MouseUp
        ' The drag tool (mode 4) checks the drag distance; the other tools take the cell states.
        If GameBoard.ToolMode = 4 Then
            HandleMouseUp(e.Button, e.X, e.Y)
        Else
            HandleBoardMouseUp(e.Button, e.X, e.Y)
        End If
    End Sub

    Friend Sub OnSplitterMouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles SplitBar.MouseUp
        StopDragging(False)
    End Sub

    ''' <summary>
    ''' Hides the overlay once the pointer has stayed off the frame areas for HideDelay.
    ''' </summary>
    Friend Sub OnHideTimerTick(ByVal sender As Object, ByVal e As EventArgs) Handles HideTimer.Tick
        Dim nowTicks As Long
        HighResTimer.QueryCounter(nowTicks)
        If nowTicks - StartTicks < HideDelay Then Exit Sub
        StopScrollTimer()
        If RefreshOverlay.Instance IsNot Nothing Then RefreshOverlay.Instance.Visible = False
    End Sub

End Class
