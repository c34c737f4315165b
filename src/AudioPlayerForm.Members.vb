Partial Friend Class AudioPlayerForm
    Inherits System.Windows.Forms.Form

    Friend ActivePage As Integer
    Friend BackgroundDrawn As Boolean
    Friend DragStartTop As Integer
    Friend DragStartHeight As Integer
    Friend DragStartY As Integer
    Friend TrackIndex As Integer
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
    Friend StartTicks2 As Long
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
        CreateSplitter(False, False, False, True)
    End Sub

    Friend Sub HitTest(ByVal x As Integer, ByVal y As Integer)
        HandleClick(x, y)
        LineBuffer.FindIndex(FlipDirection, TargetPage, GameBoard.HoverIndex)
    End Sub

    Friend Sub ProcessClick()
        HandleClick(CurrentPage, CurrentRow)
    End Sub

    Friend Sub ReadPageLink(ByVal target As Integer, ByVal index As Integer, ByVal x As Integer, ByVal y As Integer, ByRef hit As Integer, ByRef hitId As Integer)
        hit = 2
        hitId = target
    End Sub

    Friend Sub ProbeTop(ByVal zone As Integer, ByVal x As Integer, ByVal y As Integer, ByRef hit As Integer, ByRef hitId As Integer)
        hit = 0
    End Sub

    Friend Sub ProbeMiddle(ByVal zone As Integer, ByVal x As Integer, ByVal y As Integer, ByRef hit As Integer, ByRef hitId As Integer)
        hit = 0
    End Sub

    Friend Sub ProbeBottom(ByVal zone As Integer, ByVal x As Integer, ByVal y As Integer, ByRef hit As Integer, ByRef hitId As Integer)
        hit = 0
    End Sub

    Friend Sub ProbeSide(ByVal zone As Integer, ByVal x As Integer, ByVal y As Integer, ByRef hit As Integer, ByRef hitId As Integer)
        hit = 0
    End Sub

    Friend Sub ShowClickFeedback(ByVal kind As Integer, ByVal target As Integer, ByVal x As Integer, ByVal y As Integer)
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

    Friend Sub HandleFlipMouse(ByVal x As Integer, ByVal y As Integer)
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
        isOver = PageBoxes(cell).Bounds.Contains(CurrentPage, CurrentRow)
        hitState = If(isOver, 1, 0)
    End Sub

    Friend Sub SetDirty(ByVal dirty As Boolean)
        GameBoard.IsDirty = dirty
    End Sub

    Friend Sub PrepareEdit()
    End Sub

    Friend Sub CommitEntry()
    End Sub

    Friend Sub ConfirmLearnStep()
    End Sub

    Friend Sub RebuildList()
    End Sub

    Friend Sub HandleInputKey(ByVal keyCode As Keys)
    End Sub

    Friend Sub HandleLearnKey(ByVal keyCode As Keys)
    End Sub

    Friend Sub HandleQuickKey(ByVal keyCode As Keys)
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

    Friend Function IsMixing() As Boolean
        Return False
    End Function

    Friend Function TrimInProgress() As Boolean
        Return False
    End Function

    Friend Sub OpenPage(ByVal page As Integer)
        PageNavigator.OpenPage(page, False)
    End Sub

    Friend Sub AdvanceFlip()
        PageNavigator.FlipPage()
    End Sub

    Friend Sub PlayStep()
    End Sub

    Friend Sub ShowVideo(ByVal index As Integer, ByVal visible As Boolean)
        Viewers(index).Visible = visible
        Frames(index).Visible = visible
    End Sub

    Friend Sub AdjustHeight(ByRef height As Integer)
    End Sub

    Friend Sub AdjustBounds(ByRef bounds As Rectangle)
    End Sub

    Friend Sub ArrangeControls()
        Invalidate(True)
    End Sub

    Friend Sub ArrangeMenu()
    End Sub

    Friend Sub UpdateScrollRange()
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

    Friend Sub UpdateNowPlaying()
    End Sub

    Friend Sub UpdateButtons()
    End Sub

    Friend Sub UpdatePageStyles(ByVal mode As Integer)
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

    Friend Sub HighlightControl(ByVal ctl As Control)
    End Sub

    Friend Sub ClearHighlight()
    End Sub

    Friend Sub ShowTooltipFor(ByVal ctl As Control)
    End Sub

    Friend Sub HideTooltipFor(ByVal ctl As Control)
    End Sub

    Friend Sub StopDragging(ByVal redraw As Boolean)
        SplitterDragging = False
        If redraw Then Invalidate()
    End Sub

    Friend Sub SetMode(ByVal mode As Integer, ByVal subMode As Integer)
    End Sub

    Friend Sub ApplyTitle(ByVal title As String)
        Text = title
    End Sub

    Friend Sub RefreshLayout()
        ArrangeLayout(False)
    End Sub

    Friend Sub DockPanel(ByVal panel As Control)
        panel.Parent = Me
    End Sub

    Friend Sub PrepareDisplay()
    End Sub

    Friend Sub ShowTracks()
    End Sub

    Friend Sub RestoreView()
        Visible = True
        If WindowState = FormWindowState.Minimized Then WindowState = FormWindowState.Normal
    End Sub

    Friend Sub SetActive(ByVal active As Boolean)
    End Sub

    Friend Sub SetState(ByVal state As Integer)
    End Sub

    Friend Sub BeginFade()
    End Sub

    Friend Sub Redraw(ByVal mode As Integer, ByVal area As Integer)
        RepaintView()
    End Sub

    Friend Sub StartSound(ByVal mode As Integer)
    End Sub

    Friend Sub ShowStepButtons(ByVal mode As Integer)
    End Sub

    ''' <summary>
    ''' The clock tick at which the current sound started.
    ''' </summary>
    Friend Sub GetSoundPosition(ByRef position As Long)
        position = StartTicks2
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

End Class
