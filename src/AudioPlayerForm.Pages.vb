Imports WMPLib

Partial Friend Class AudioPlayerForm
    Inherits System.Windows.Forms.Form

    Friend Sub OnSplitterMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles SplitBar.MouseMove
        Dim newY As Integer
        Dim splitterHeight As Integer
        If Form.ActiveForm Is Me AndAlso SplitterDragging Then
            splitterHeight = SplitBar.Height
            Dim maxUp As Integer
            Dim boardHeight As Integer
            Dim infoHeight As Integer
            Dim available As Integer
            ' convert from window coordinates
            ' into screen coordinates
            Dim mousePoint As New Point(e.X, e.Y)
            newY = SplitBar.PointToScreen(mousePoint).Y - SplitterGrabY
            ' keep the mouse within the window
            If LayoutState.AnchoredBottom Then
                maxUp = ScreenInfo.WorkingArea.Height - Me.Height
                If newY < -maxUp Then
                    newY = -maxUp
                End If
            End If
            ' compute new height of the info box
            infoHeight = DragStartHeight - newY
            If infoHeight > 300 Then
                infoHeight = 300
            End If
            If infoHeight < 80 Then
                infoHeight = 80
            End If
            ' the splitter follows the info box's top, the box keeps its bottom
            SplitBar.Top = DragStartTop + DragStartHeight - infoHeight
            If GameBoard.FixedLayout OrElse LoadCounter.FixedLayout Then
                available = Me.ClientRectangle.Height - 4 - 4 - StatusHeight
                boardHeight = available - splitterHeight - infoHeight
                ' don't allow the board's height to become less than 400 pixels
                If boardHeight < 400 Then
                    boardHeight = 400
                    infoHeight = available - boardHeight - splitterHeight
                End If
                ' don't allow the board's height to become greater than 2048 pixels
                If boardHeight > GameBoard.MaxBoardHeight Then
                    boardHeight = GameBoard.MaxBoardHeight
                    infoHeight = available - boardHeight - splitterHeight
                End If
                SplitBar.Top = 4 + boardHeight
            End If
            ' set the top of the splitter (if necessary)
            If LayoutState.AnchoredBottom Then
                SplitBar.Top = Me.ClientRectangle.Height - StatusHeight - 4 - infoHeight - splitterHeight
            End If
            ' set the info box's bounds
            With InfoBox
                .Bounds = New Rectangle(.Left, SplitBar.Top + splitterHeight, .Width, infoHeight)
            End With
            ArrangeControls()
        End If
    End Sub

    Friend Sub GetPageIndex(ByRef pageIndex As Integer)
        Dim result As Integer
        LineBuffer.FindIndex(HitKind, HitTarget, result)
        pageIndex = result
    End Sub

    Friend Sub EndPlayback()
        IsPlaying = False
    End Sub

    Friend Sub StartTimer()
        If HideTimer Is Nothing Then
            HideTimer = New System.Windows.Forms.Timer()
            HideTimer.Interval = 100
        End If
        HideTimer.Enabled = True
    End Sub

    Friend Sub OnTimerTick(ByVal sender As Object, ByVal e As System.EventArgs) Handles PlayTimer.Tick
        Dim state As WMPPlayState
        Dim canUpdate As Boolean
        Dim status As Integer
        Dim isPagePlaying As Boolean
        isPagePlaying = GameBoard.Mode = 0 And PageTable.Entries(GameBoard.ActiveEntry).Kind = 1
        If isPagePlaying Then
            canUpdate = True
            PlayerStatus.GetState(state)
            If state = WMPPlayState.wmppsPlaying Then
                canUpdate = False
            End If
            If canUpdate Then
                UpdateScreen()
                UpdateProgress()
            End If
        End If
        If Not isPagePlaying Then
            canUpdate = True
            For index As Integer = 1 To 5
                If ChannelTable.ChannelIds(index) <> Integer.MinValue Then
                    ChannelStatus.GetStatus(ChannelTable.ChannelIds(index), status)
                    If status = 526 Then
                        canUpdate = False
                        Exit For
                    End If
                End If
            Next
            If canUpdate Then
                UpdateScreen()
                UpdateProgress()
            End If
        End If
    End Sub

    Friend Sub RefreshDisplay()
        DisplayPanel.Invalidate()
        DisplayPanel.Update()
    End Sub

    Friend Sub ShowPanel(ByVal index As Integer)
        Viewers(index).SetActive(True)
        Frames(index).Visible = True
        Frames(index).BringToFront()
        Viewers(index).Visible = True
        Viewers(index).BringToFront()
    End Sub

    Friend Sub ShowPaintPanel()
        PaintPanel.Visible = True
    End Sub

    Friend Overloads Sub OnClosing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        If Not RegionPainter.IsBusy Then
            AppShutdown.Begin()
        End If
        RegionHolder.ClosingRequested = True
        e.Cancel = True
    End Sub

    Friend Sub OnSplitterMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles SplitBar.MouseDown
        SplitterDragging = True
        DragStartTop = SplitBar.Top
        DragStartHeight = InfoBox.Height
        ' convert from window coordinates
        ' into screen coordinates
        Dim mousePoint As New Point(e.X, e.Y)
        Me.SplitterGrabY = SplitBar.PointToScreen(mousePoint).Y
    End Sub

    Friend Sub OnPaintTimerTick(ByVal sender As Object, ByVal e As System.EventArgs) Handles PaintTimer.Tick
        DrawBoard(PaintPanel.CreateGraphics())
    End Sub

    Friend Sub HighlightPageBoxes(ByVal mode As Integer)
        Dim boxColor As Color
        Dim box As System.Windows.Forms.TextBox
        Dim highlighted As Boolean
        For index As Integer = 1 To GameBoard.PageCount
            box = PageBoxes(index)
            If mode = 1 Then
                highlighted = box.Focused
            End If
            If mode = 2 Then
                highlighted = index = GameBoard.SelectedPage
            End If
            If Not highlighted Then
                boxColor = GameBoard.NormalColor
            Else
                boxColor = GameBoard.HighlightColor
            End If
            box.BackColor = boxColor
            box.Update()
        Next
    End Sub

    Friend Sub OnControlMouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles InfoBox.MouseEnter, SplitBar.MouseEnter
        If Not RegionPainter.IsBusy Then
            RefreshView.Apply(True, True, True)
        End If
        HighlightControl(CType(sender, Control))
    End Sub

    Friend Sub HitTestPoint(ByVal x As Integer, ByVal y As Integer)
        HitKind = 0
        HitTarget = -1
        BuildRegions()
        For index As Integer = GameBoard.RegionCount To 1 Step -1
            If GameBoard.Regions(index).IsVisible(CSng(x), CSng(y)) Then
                Dim target As Integer
                Dim kind As Integer = GameBoard.RegionKinds(index)
                target = GameBoard.RegionTargets(index)
                Select Case kind
                    Case 1
                        ReadSetting(target, index, x, y, HitKind, HitTarget)
                        Exit For
                    Case 2
                        ReadPageLink(target, index, x, y, HitKind, HitTarget)
                        Exit For
                    Case 3
                        HitKind = kind
                        HitTarget = target
                        Exit For
                    Case 5
                        HitKind = kind
                        HitTarget = target
                        Exit For
                    Case 6
                        HitKind = kind
                        HitTarget = target
                        Exit For
                    Case 7
                        HitKind = kind
                        HitTarget = target
                        Exit For
                End Select
            End If
        Next
        If ClickOptions.ShowFeedback Then
            ShowClickFeedback(HitKind, HitTarget, x, y)
        End If
    End Sub

    Friend Sub ResizeToFit()
        Dim formWidth As Integer
        Dim clientWidth As Integer
        Dim fitSize As Size
        Dim workArea As Rectangle
        Dim offsetY As Integer
        Dim offsetX As Integer
        Dim borderWidth As Integer
        Dim borderHeight As Integer
        Dim formHeight As Integer
        FormHelpers.GetPreferredSize(DisplayDefaults.SavedBounds, formWidth, formHeight)
        workArea = ScreenInfo.WorkingArea
        If formWidth > workArea.Width Then
            formWidth = workArea.Width
        End If
        If formHeight > workArea.Height Then
            formHeight = workArea.Height
        End If
        If ViewSettings.LayoutMode = 3 Then
            AdjustHeight(formHeight)
        End If
        borderWidth = Me.Width - Me.ClientRectangle.Width
        borderHeight = Me.Height - Me.ClientRectangle.Height
        Dim newBounds As Rectangle
        Dim newLocation As Point
        Dim newBorderHeight As Integer
        Dim minSize As Size
        Dim innerSize As Size
        Dim outerSize As Size
        Dim origin As Point
        Dim clientHeight As Integer
        Dim offset As Point
        Do
            clientWidth = formWidth - borderWidth
            clientHeight = formHeight - borderHeight
            SizeHelper.MakeSize(clientWidth, clientHeight, fitSize)
            LayoutState.ClientSize = fitSize
            ModelReader.GetFormSize(borderWidth, borderHeight, fitSize, outerSize)
            origin = SoundAssets.Origin
            innerSize = New Size(outerSize.Width - borderWidth, outerSize.Height - borderHeight)
            CenterHelper.GetOffset(innerSize, fitSize, offset)
            offsetX = offset.X - origin.X
            offsetY = offset.Y - origin.Y
            newLocation = DisplayDefaults.SavedBounds.Location
            newLocation.Offset(-offsetX, -offsetY)
            If newLocation.X < workArea.Left Then
                newLocation.X = workArea.Left
            End If
            If newLocation.Y < workArea.Top Then
                newLocation.Y = workArea.Top
            End If
            If newLocation.X + outerSize.Width > workArea.Right Then
                newLocation.X = workArea.Right - outerSize.Width
            End If
            If newLocation.Y + outerSize.Height > workArea.Bottom Then
                newLocation.Y = workArea.Bottom - outerSize.Height
            End If
            newBounds = New Rectangle(newLocation, outerSize)
            If ViewSettings.LayoutMode = 3 Then
                AdjustBounds(newBounds)
            End If
            MinSizeHelper.GetMinimum(Me, minSize)
            MinimumSize = minSize
            DesktopBounds = newBounds
            newBorderHeight = Me.Height - Me.ClientRectangle.Height
            If newBorderHeight = borderHeight Then
                Exit Do
            End If
            borderHeight = newBorderHeight
        Loop
        DisplayDefaults.SavedBounds = DesktopBounds
    End Sub

    Friend Sub CheckLastPage()
        If GameBoard.LoadedPages = GameBoard.PageCount Then
            Return
        End If
        If Not IsArmed Then
            IsArmed = True
            Return
        End If
        ClearAndRedraw(True, True, True, True)
    End Sub

    Friend Sub ApplyZoom() Handles ZoomBar.ValueChanged
        InfoBox.ZoomFactor = ZoomTable.Factors(ZoomBar.Value)
    End Sub

    Friend Sub ClearAndRedraw(ByVal clearTexts As Boolean, ByVal clearSelection As Boolean, ByVal clearBoard As Boolean, ByVal redraw As Boolean)
        Dim viewMode As Integer
        If clearTexts Then
            ResetPageTexts()
        End If
        If clearBoard Then
            ResetBoard()
        End If
        If redraw Then
            viewMode = GameBoard.ViewMode
            If viewMode = 1 OrElse viewMode = 2 OrElse viewMode = 4 Then
                ListRenderer.Refresh()
            End If
            If viewMode = 3 Then
                GridRenderer.Refresh()
            End If
            GameBoard.NeedsRedraw = False
        End If
    End Sub

    Friend Sub BuildSplitter()
        SplitBar = New CanvasPanel(3, True, False)
        With SplitBar
            .Visible = False
            .Parent = Me
            ' In front of the title strip, which it crosses when dragged up.
            .BringToFront()
            .BorderStyle = BorderStyle.Fixed3D
            .Height = 8
            .Cursor = Cursors.HSplit
        End With
    End Sub

    Friend Sub UpdateReadyState()
        Dim ready As Boolean
        ready = True
        Dim nowTicks As Long
        For index As Integer = 1 To 4
            If GameBoard.VideoSlots(index) <> -1 AndAlso TrackEnabled(index) Then
                ready = ready And HasStartedPlaying(index)
            End If
        Next
        If ready Then
            FormHelpers.NotifyReady(100)
        End If
        If Not ready Then
            Clock.GetTicks(nowTicks)
            If nowTicks - MediaStartTicks > 500L Then
                ready = True
            End If
        End If
        PlaybackState.Ready = ready
    End Sub

    Friend Sub ResetPageTexts()
        For index As Integer = 1 To 5
            PageTexts(index) = ""
        Next
        ClearLines()
        UpdateScreen()
    End Sub

    Friend Sub ReleaseSample()
        If LookupTables.SlideSoundHandle <> Integer.MinValue Then
            AudioTrimmer.SendCommand(3, LookupTables.SlideSoundHandle, LookupTables.SlideSoundHandle)
            PageFlusher.Close(LookupTables.SlideSoundHandle)
            On Error Resume Next
            System.IO.File.Delete(TempFiles.CurrentPath)
            TempFiles.CurrentPath = ""
        End If
    End Sub

    Friend Sub PauseMedia(ByVal index As Integer)
        Players(index).Ctlcontrols.pause()
        PlayerPaused(index) = True
        Viewers(index).StopAnimation()
        Viewers(index).SetActive(True)
    End Sub

    Friend Sub OnPanelPaint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        If Not RegionPainter.IsBusy Then
        End If
    End Sub

    Friend Sub OnOptionLostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles OptionControl1.LostFocus, OptionControl2.LostFocus, OptionControl3.LostFocus, OptionControl4.LostFocus, OptionControl5.LostFocus, OptionControl6.LostFocus, OptionControl7.LostFocus, TrimButton.LostFocus, OptionControl8.LostFocus, OptionControl9.LostFocus, OptionControl10.LostFocus
        Dim lostControl As Control
        lostControl = CType(sender, Control)
        FocusedControl = Nothing
        FocusAnimator.Animate(2, lostControl, FocusHost, FocusedControl)
        ResetFormLayout.Apply()
    End Sub

    Friend Sub RestartBoard()
        ResetBoard()
        PaintControlSkin(TitleStrip)
        GameBoard.IsDirty = False
        Overlays.Current.Reset()
    End Sub

    Friend Sub PlayPage(ByVal page As Integer, ByVal entry As Integer, ByVal direction As Integer)
        Dim startTicks As Long
        Dim extraDelay As Integer
        Dim nowTicks As Long
        Dim duration As Double
        Dim baseDelay As Integer
        baseDelay = 100
        IsPlaying = True
        ActivePage = page
        Do
            MoveSelection(page, direction)
            Clock.GetTicks(startTicks)
            Do
                Application.DoEvents()
                If Not IsPlaying Then
                    Exit Sub
                End If
                duration = TrackDurations(page)
                If duration = 0.5 Then
                    extraDelay = MaxPlaylistSize
                End If
                If duration = 1.0 Then
                    extraDelay = 100
                End If
                If duration = 2.0 Then
                    extraDelay = 50
                End If
                Clock.GetTicks(nowTicks)
            Loop While nowTicks - startTicks < baseDelay + extraDelay
            baseDelay = 0
            PlayStep()
        Loop While Viewers(page).HasMore(entry)
        EndPlayback()
    End Sub

    Friend Sub OnBoardMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles BoardCanvas.MouseDown
        If Not RegionPainter.IsBusy Then
            If PopupPanel.Visible Then
                Return
            End If
            PointerX = e.X
            PointerY = e.Y
        End If
    End Sub

    Friend Sub SelectPageLink(ByVal link As Integer, ByVal x As Integer, ByVal y As Integer)
        If DisplayConfig.SuppressNext Then
            DisplayConfig.SuppressNext = False
            Return
        End If
        GameBoard.VisitCounts(link) = GameBoard.VisitCounts(link) + 1
        If GameBoard.VisitCounts(link) = 1 Then
            GameBoard.HasVisits = True
            VisitLog.Mark(link, True)
        End If
        GameBoard.LinkSelected = True
        GameBoard.SelectedLink = link
        GameBoard.LinkState = 1
        ApplyPageLinkStyles(link, x, y)
    End Sub

    Friend Sub OnTrimButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TrimButton.Click
        If TrimInProgress() Then
            Return
        End If
        AudioTrimmer.Start()
    End Sub

    Friend Sub ShowPage(ByVal fileName As String, ByVal page As Integer)
        Dim result As Integer
        Dim found As Boolean
        CanvasHelpers.ReadFileContents(fileName, 1, found, TempFiles.CurrentPath)
        If found Then
            ShowSlidePicture(TempFiles.CurrentPath)
            AudioLoader.Load(TempFiles.CurrentPath, 1, LookupTables.SlideSoundHandle)
            If LookupTables.SlideSoundHandle <> Integer.MinValue Then
                AudioPlayer.Play(LookupTables.SlideSoundHandle, page, -1, result)
                If result = 0 Then
                    Return
                End If
            Else
                MediaUtilities.DeleteFileIfExists(TempFiles.CurrentPath)
                TempFiles.CurrentPath = ""
                Return
            End If
            ReleaseSample()
        End If
    End Sub

    ''' <summary>
    ''' A slide that is a picture goes on the board, as a picture phase's picture does
    ''' (MediaLauncher.Start), and stays there until the next slide or page; a picture plays no
    ''' time, so its device ends at once and the page loop starts the next slide's delay.
    ''' </summary>
    Friend Sub ShowSlidePicture(ByVal path As String)
        Dim found, loaded As Boolean
        Dim picture As Bitmap = Nothing
        PictureLoader.LoadPicture(path, found, loaded, picture)
        If Not loaded Then Return
        VideoControl.ShowPicture(New Bitmap(picture))
        picture.Dispose()
    End Sub

    Friend Sub OnBoardCanvasPaint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles BoardCanvas.Paint
        If Not RegionPainter.IsBusy Then
            BoardRenderer.Paint(e)
        End If
    End Sub
End Class
