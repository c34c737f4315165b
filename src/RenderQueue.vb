''' <summary>
''' Groups the game's display, timing and loading routines around shared module state, mainly
''' GameBoard, the timer modules and FrameCounter. ShowView, AdvanceFrame, PaintScreen and
''' DrawCurrentImage repaint or present parts of the screen. ResizeLevels keeps groups of parallel
''' arrays the same length. SetSpeedLevel turns a speed level into timer settings, and LoadTileData
''' reads tile records from a binary stream in an order that depends on the format version.
''' ContinueLoading is a resumable state machine. Its stage lives in FrameCounter.LoadStage, so
''' callers must keep calling it until it reports finished.
''' </summary>
Module RenderQueue

    Friend Sub ShowView(ByVal viewIndex As Integer, ByVal updateCaption As Boolean)
        ' The new index is stored before either canvas repaints, so painting reads the new view.
        ' Invalidate followed by Update forces a synchronous repaint instead of waiting for the
        ' message loop.
        ViewState.CurrentView = viewIndex
        If LabelPainter.IsBoardVisible() Then
            With BoardWindows.BoardView
                .Canvas.Invalidate()
                .Canvas.Update()
            End With
        End If
        If PreviewState.IsPreviewVisible() Then
            With DisplayConfig.PreviewView
                .Canvas.Invalidate()
                .Canvas.Update()
            End With
        End If
        ' Taken together, these two blocks set the caption whenever updateCaption is True. When it
        ' is False, the caption is set only if the preview is visible. The caption is left
        ' unchanged only when updateCaption is False and the preview is hidden.
        If updateCaption Then
            CaptionBar.SetCaption(DisplayConfig.PreviewView.Caption)
        End If
        If Not updateCaption AndAlso PreviewState.IsPreviewVisible() Then
            CaptionBar.SetCaption(DisplayConfig.PreviewView.Caption)
        End If
        StatusDisplay.UpdateStatus()
        EventQueue.Post(2, 0)
    End Sub

    Friend Sub PauseMedia()
        ' The counter is incremented before the pause call, so it also counts attempts whose pause
        ' call throws.
        LineCounters.PauseCount += 1
        FormRegistry.PlayerForm.MediaPlayer.Ctlcontrols.pause()
    End Sub

    Friend Sub AdvanceFrame()
        ' The frame count goes up before the layers are redrawn, so drawing and the scoreboard see
        ' the new frame. The event is posted only when AnnounceFrames is on.
        FrameIndex.Count += 1
        General.DrawAllLayers()
        FormRegistry.PlayerForm.SetActive(True)
        Scoreboard.SetEntry(2, 1, 0)
        Scoreboard.Redraw()
        HudPainter.Paint()
        If GameOptions.AnnounceFrames Then
            EventQueue.Post(7, 1)
        End If
    End Sub

    Friend Sub ResizeLevels(ByVal playerCount As Integer, ByVal teamCount As Integer, ByVal boardCount As Integer, ByVal pieceCount As Integer, ByVal effectCount As Integer)
        ' The arrays are resized in groups that share one count: players, teams, boards, pieces
        ' and effects. Any index valid in one array of a group is then valid in every array of
        ' that group. A new per-piece array must be added here, or it will fall out of step with
        ' PieceX.
        RegionState.ResizeArray(GameBoard.PlayerScores, playerCount)
        RegionState.ResizeArray(GameBoard.PlayerLives, playerCount)

        RegionState.ResizeArray(GameBoard.TeamFlags, teamCount)
        RegionState.ResizeArray(GameBoard.TeamLabels, teamCount)
        RegionState.ResizeArray(GameBoard.TeamScores, teamCount)
        RegionState.ResizeArray(GameBoard.TeamBases, teamCount)

        RegionState.ResizeArray(GameBoard.BoardWidths, boardCount)
        RegionState.ResizeArray(GameBoard.BoardTitles, boardCount)
        RegionState.ResizeArray(GameBoard.BoardHeights, boardCount)
        RegionState.ResizeArray(GameBoard.BoardLevels, boardCount)

        RegionState.ResizeArray(GameBoard.PieceX, pieceCount)
        RegionState.ResizeArray(GameBoard.PieceY, pieceCount)
        RegionState.ResizeArray(GameBoard.PieceWidth, pieceCount)
        RegionState.ResizeArray(GameBoard.PieceHeight, pieceCount)
        RegionState.ResizeArray(GameBoard.PieceKind, pieceCount)
        RegionState.ResizeArray(GameBoard.PieceLabels, pieceCount)
        RegionState.ResizeArray(GameBoard.PieceOwner, pieceCount)
        RegionState.ResizeArray(GameBoard.PieceFrame, pieceCount)
        RegionState.ResizeArray(GameBoard.PieceState, pieceCount)
        RegionState.ResizeArray(GameBoard.PieceColors, pieceCount)
        ' The dash styles and dash caps arrays go through their own helpers rather than
        ' RegionState.ResizeArray, but they still take pieceCount.
        MediaPlayerHelpers.ResizeDashStyles(GameBoard.PieceStyles, pieceCount)
        RegionState.ResizeArray(GameBoard.PieceLayer, pieceCount)
        RegionState.ResizeArray(GameBoard.PieceTimer, pieceCount)
        RegionState.ResizeArray(GameBoard.PieceAngles, pieceCount)
        MainWindowLauncher.ExpandDashCaps(GameBoard.PieceDashCaps, pieceCount)
        RegionState.ResizeArray(GameBoard.PieceSpeeds, pieceCount)
        RegionState.ResizeArray(GameBoard.PieceValues, pieceCount)

        RegionState.ResizeArray(GameBoard.EffectX, effectCount)
        RegionState.ResizeArray(GameBoard.EffectY, effectCount)
    End Sub

    Friend Sub SetSpeedLevel(ByVal level As Integer)
        GameBoard.SpeedLevel = level
        ' VB's / operator always divides as floating point, so the fraction is not truncated.
        ' Level 1 gives 0 and level 21 gives 1. Level 11 gives (11-1)/20 = 0.5. Levels outside 1
        ' to 21 give fractions outside 0 to 1.
        Dim fraction As Single = CSng((GameBoard.SpeedLevel - 1) / 20)
        BonusTimer.Duration = ValueHelpers.Interpolate(80, 4000, fraction)
        ' This fraction runs the other way: level 1 gives 1 and level 21 gives 0. The four
        ' intervals below therefore move opposite to the bonus duration as the level rises. At
        ' level 11 both fractions are 0.5.
        fraction = CSng((21 - GameBoard.SpeedLevel) / 20)
        DropTimer.Interval = ValueHelpers.Interpolate(100, 1000, fraction)
        StepTimer.Interval = ValueHelpers.Interpolate(12, 600, fraction)
        MoveTimer.Interval = ValueHelpers.Interpolate(100, 600, fraction)
        BlinkTimer.Interval = ValueHelpers.Interpolate(8, 400, fraction)
        ' All intervals are set first and then applied in one call.
        TimerControl.ApplyIntervals()
    End Sub

    Friend Sub ShowMediaPlayer()
        ' A single window is kept in OpenForms.MediaPlayerWindow and reused when the reference is
        ' set. Otherwise a new one is created and owned by the main form, so it stays above it and
        ' minimizes with it.
        If Not OpenForms.MediaPlayerWindow Is Nothing Then
            OpenForms.MediaPlayerWindow.Activate()
        Else
            OpenForms.MediaPlayerWindow = New MediaPlayerForm
            OpenForms.MediaPlayerWindow.Owner = MainHost.Main
            OpenForms.MediaPlayerWindow.Show()
        End If
    End Sub

    Friend Sub PaintScreen(ByVal screenIndex As Integer, ByVal clipRegion As System.Drawing.Region)
        Dim overlayBounds As Rectangle
        Dim layerRect As Rectangle
        Dim drawOverlay As Boolean

        ' The counter goes up on every call, including calls that exit early without presenting.
        BlinkTimer.RedrawCount += 1

        GameBoard.Surface.SetClip(clipRegion, System.Drawing.Drawing2D.CombineMode.Replace)
        Dim layer As Integer = GameBoard.ScreenLayers(screenIndex)
        Dim clipCopy As System.Drawing.Region
        ' drawOverlay starts False. It becomes True directly when the screen is not split. In
        ' split screen, CheckOverlay sets it through its ByRef argument.
        Dim hasOverlay As Boolean = LayerStore.Layers(layer).HasOverlay

        If hasOverlay Then
            If Not GameBoard.SplitScreen Then
                drawOverlay = True
            End If
            If GameBoard.SplitScreen Then
                OverlayCheck.CheckOverlay(drawOverlay)
            End If
        End If

        If hasOverlay Then
            If drawOverlay Then
                MediaPlayerHelpers.GetLayerBounds(2, layer, overlayBounds)
            End If
        End If

        ' The inner rectangle is needed whether or not an overlay is drawn. It later limits
        ' background and tile painting for overlay layers.
        BoardLayout.GetInnerBounds(2, layer, layerRect)

        If hasOverlay Then
            If drawOverlay Then
                ' The inner rectangle is adjusted, excluded from the clip, then adjusted again
                ' with mode 2. The overlay is therefore drawn only outside the inner area. The
                ' clip is reset to clipRegion afterwards so the intersect below starts from the
                ' caller's region, not from the excluded one.
                RegionState.AdjustRectangle(1, layerRect)
                GameBoard.Surface.SetClip(layerRect, System.Drawing.Drawing2D.CombineMode.Exclude)
                RegionState.AdjustRectangle(2, layerRect)
                If Not GameBoard.Surface.IsVisibleClipEmpty Then
                    ClipRegionHelpers.DrawIndexedColor(layer, overlayBounds, layerRect)
                    If GameBoard.SplitScreen Then
                        MediaUtilities.FindAndMarkEntry(2, layer, 1)
                    End If
                End If
                GameBoard.Surface.SetClip(clipRegion, System.Drawing.Drawing2D.CombineMode.Replace)
            End If
        End If

        If hasOverlay Then
            ' For overlay layers, background and tiles are confined to the inner rectangle. If
            ' that leaves nothing visible, the method returns before Present, so this screen is
            ' not presented on this call. Layers without an overlay paint under clipRegion alone.
            GameBoard.Surface.SetClip(layerRect, System.Drawing.Drawing2D.CombineMode.Intersect)
            If GameBoard.Surface.IsVisibleClipEmpty Then Exit Sub
        End If

        BackgroundPainter.PaintBackground(layer, layerRect)
        TilePainter.PaintTiles(layer, layerRect)

        ' The clip's copy is disposed right after Present returns, so Present must not keep it.
        clipCopy = GameBoard.Surface.Clip
        ScreenPresenter.Present(screenIndex, clipCopy)
        clipCopy.Dispose()
        clipCopy = Nothing
    End Sub

    Friend Sub LoadTileData(ByVal reader As System.IO.BinaryReader, ByVal version As Integer, ByVal index As Integer)
        Dim kind As Integer
        Dim lastIndex As Integer

        If index = -1 Then
            ' With index -1 the stream starts with a 16-bit tile count. A count outside 0 to 100
            ' raises error 4008 before the store is resized. A count of 0 resizes the store and
            ' reads no records.
            CryptoSettings.TileCount = reader.ReadInt16()
            If CryptoSettings.TileCount < 0 OrElse CryptoSettings.TileCount > 100 Then Err.Raise(4008)
            TileStore.Resize(CryptoSettings.TileCount)
        End If

        Dim tile As TileTypes.TileRecord
        Dim i As Integer
        Dim firstIndex As Integer

        If index = -1 Then
            firstIndex = 1
            lastIndex = CryptoSettings.TileCount
        End If
        ' For a single index no count is read, and exactly one record is read into that slot. Full
        ' loads fill slots 1 through the count, so the store is treated as 1-based.
        If index <> -1 Then
            firstIndex = index
            lastIndex = index
        End If

        Dim wallName As String

        For i = firstIndex To lastIndex
            ' The fields must be read in exactly the order they were written. Reading one out of
            ' place shifts every later field in the stream.
            tile.Left = reader.ReadInt16()
            tile.Top = reader.ReadInt16()
            tile.Right = reader.ReadInt16()
            tile.Bottom = reader.ReadInt16()
            ' Any nonzero byte becomes True.
            tile.HasOverlay = CBool(reader.ReadByte())
            ColorReader.ReadColor(reader, tile.ForeColor)
            ColorReader.ReadColor(reader, tile.BackColor)
            LabelPainter.ReadText(reader, tile.Caption)
            tile.LeftHeight = reader.ReadInt16()
            tile.RightHeight = reader.ReadInt16()
            tile.LeftSlope = reader.ReadDouble()
            tile.LeftEdge = reader.ReadInt16()
            tile.RightEdge = reader.ReadInt16()
            tile.RightSlope = reader.ReadDouble()
            tile.Facing = reader.ReadDouble()
            ' Version 14 and older store one wall name and no kind byte. The kind is 0 when the
            ' name is empty and 9 otherwise. The name fills both wall fields, and the piece and
            ' sound names are blanked. Both version branches set the same five fields, so nothing
            ' carries over from the previous record.
            If version <= 14 Then
                LabelPainter.ReadText(reader, wallName)
                If wallName.Length = 0 Then
                    kind = 0
                Else
                    kind = 9
                End If
                tile.Kind = kind
                tile.PieceName = ""
                tile.SoundName = ""
                tile.WallName = wallName
                tile.AltWallName = wallName
            End If
            If version >= 15 Then
                tile.Kind = reader.ReadByte()
                LabelPainter.ReadText(reader, tile.PieceName)
                LabelPainter.ReadText(reader, tile.SoundName)
                LabelPainter.ReadText(reader, tile.WallName)
                LabelPainter.ReadText(reader, tile.AltWallName)
            End If
            LabelPainter.ReadText(reader, tile.Note)
            tile.GroupId = reader.ReadInt16()
            tile.Order = reader.ReadInt16()
            TileStore.Tiles(i) = tile
        Next
    End Sub

    Friend Sub ContinueLoading(ByVal currentTime As Long, ByVal endTime As Long, ByRef finished As Boolean)
        Dim styleValue As Integer
        Dim spareIndex As Integer
        Dim secondaryOffset As Integer
        Dim targetSource As Integer
        Dim rangeEnd As Integer
        Dim primaryOffset As Integer
        Dim stepDone As Boolean
        Dim targetValue As Integer
        Dim styleSource As Integer
        Dim rangeStart As Integer
        Dim spareDone As Boolean
        Dim reserved As Integer
        Dim remaining As Integer

        ' These counters and LoadScreen.Begin run on every call, including calls that return at
        ' once because the budget is already used up.
        ActivityCounters.Count += 1
        ScreenLayout.FrameTime += 1.0F
        LoadScreen.Begin()
        LayoutConfig.IsLoading = True

        Do
            Workspace.Pump()
            RefreshView.MeasureItem(RegionPainter.SelectedIndex, ItemLayout.Spacing, 1.0F, primaryOffset)
            RefreshView.MeasureItem(LanguageSettings.CursorIndex, ItemLayout.Spacing, 1.0F, secondaryOffset)
            Margins.Recalculate()
            ' currentTime and endTime do not change inside the loop. The budget shrinks only as
            ' reserved grows, mainly through LoadPosition.Elapsed, which the cost stages increase.
            ' For example, with endTime minus currentTime at 500, reserved at 300 and a reserve of
            ' 50, remaining is 150.
            reserved = LayerTable.Offset + LoadPosition.Elapsed + HeaderMetrics.Height + FooterMetrics.Height + primaryOffset + secondaryOffset
            remaining = CInt(endTime - currentTime) - reserved - LoadBudget.Reserve
            ' Each early return leaves FrameCounter.LoadStage unchanged, so the next call resumes
            ' at the same stage.
            If remaining <= 0 Then
                finished = False
                Exit Sub
            End If

            ' Stages run 2, 3, 4, then 5. Stage 5 either cycles through 6, 7 and 8 back to 5, or
            ' goes to 9. Stage 9 leads to 10 or 11, and then to 12, which ends the loop. Any other
            ' stage value loads a chunk and rejoins at 4. The locals are not Static, so a source
            ' stays 0 when the mode is neither 1 nor 2.
            Select Case FrameCounter.LoadStage
                Case 2
                    LoadProgress.SelectSource(0)
                    ResetFormLayout.GetBounds(rangeStart, rangeEnd)
                    If VideoSettings.Mode = 1 Then
                        targetSource = SizeColumns.Index
                    End If
                    If VideoSettings.Mode = 2 Then
                        targetSource = TimeColumns.Index
                    End If
                    PenSerializer.ReadValue(targetValue)
                    Workspace.ApplyRange(rangeStart, rangeEnd, targetSource, targetValue)
                    FrameCounter.LoadStage = 3
                Case 3
                    Preloader.Prepare()
                    ImageLoader.LoadStep(remaining, stepDone)
                    If Not stepDone Then
                        finished = False
                        Exit Sub
                    End If
                    FrameCounter.LoadStage = 4
                Case 4
                    ' Fixed-cost stages wait until remaining covers the whole cost. Then they
                    ' charge it to LoadPosition.Elapsed, so the next iteration sees a smaller
                    ' remaining. With remaining at 150 and a cost of 200, the call returns
                    ' unfinished.
                    If remaining < SetupCost.Value Then
                        finished = False
                        Exit Sub
                    End If
                    ProgressBar.Advance(3)
                    LoadPosition.Elapsed += SetupCost.Value
                    FrameCounter.LoadStage = 5
                    ChunkLoader.LoadChunk(spareIndex, spareDone)
                Case 5
                    PageRegionPrinter.LayoutPageRegion(remaining, stepDone)
                    If Not stepDone Then
                        finished = False
                        Exit Sub
                    End If
                    ' Example: Current 3, Offset 1 and Total 5 give 3 < 5, so the next stage is 6.
                    ' With Current 5 the sum is 5, which is not below 5, so the stage becomes 9.
                    If ColumnPosition.Current + FrameIndex.Offset - 1 < ColumnLimits.Total Then
                        FrameCounter.LoadStage = 6
                    End If
                    If ColumnPosition.Current + FrameIndex.Offset - 1 >= ColumnLimits.Total Then
                        FrameCounter.LoadStage = 9
                    End If
                Case 6
                    If remaining < LayoutCost.Value Then
                        finished = False
                        Exit Sub
                    End If
                    ProgressBar.Advance(3)
                    LoadPosition.Elapsed += LayoutCost.Value
                    FrameCounter.LoadStage = 7
                    If VideoSettings.Mode = 1 Then
                        rangeStart = TimeColumns.Index
                    End If
                    If VideoSettings.Mode = 2 Then
                        rangeStart = SizeColumns.Index
                    End If
                    PenSerializer.ReadValue(rangeEnd)
                    LoadProgress.SelectSource(1)
                    If VideoSettings.Mode = 1 Then
                        targetSource = SizeColumns.Index
                    End If
                    If VideoSettings.Mode = 2 Then
                        targetSource = TimeColumns.Index
                    End If
                    PenSerializer.ReadValue(targetValue)
                    Workspace.ApplyRange(rangeStart, rangeEnd, targetSource, targetValue)
                Case 7
                    SoundLoader.LoadStep(remaining, stepDone)
                    If Not stepDone Then
                        finished = False
                        Exit Sub
                    End If
                    FrameCounter.LoadStage = 8
                Case 8
                    ' The value of SessionDefaults.SessionIndex serves both as the threshold and
                    ' as the amount charged.
                    If remaining < SessionDefaults.SessionIndex Then
                        finished = False
                        Exit Sub
                    End If
                    ProgressBar.Advance(3)
                    LoadPosition.Elapsed += SessionDefaults.SessionIndex
                    FrameCounter.LoadStage = 5
                Case 9
                    If remaining < FinishCost.Value Then
                        finished = False
                        Exit Sub
                    End If
                    ProgressBar.Advance(3)
                    LoadPosition.Elapsed += FinishCost.Value
                    LoadPhase.Enter(2)
                    ' SizeColumns.EndStage decides the ending path. Stage 11 also sets StateMap
                    ' and copies GameBoard.Limit into StorageTable before finishing.
                    If SizeColumns.EndStage = 10 Then
                        FrameCounter.LoadStage = 10
                    End If
                    If SizeColumns.EndStage = 11 Then
                        FrameCounter.LoadStage = 11
                    End If
                    If FrameCounter.LoadStage = 11 Then
                        If VideoSettings.Mode = 1 Then
                            StateMap.Source = TimeColumns.Index
                        End If
                        If VideoSettings.Mode = 2 Then
                            StateMap.Source = SizeColumns.Index
                        End If
                        PenSerializer.ReadValue(ItemValues.Style)
                        StorageTable.Limit = GameBoard.Limit
                    End If
                Case 10
                    ChunkLoader.LoadChunk(remaining, stepDone)
                    ' Here mode 1 takes TimeColumns as the style source, the reverse of the Case
                    ' Else branch. The style is applied before stepDone is checked, so it is
                    ' reapplied on every call until the chunk finishes.
                    If VideoSettings.Mode = 1 Then
                        styleSource = TimeColumns.Index
                    End If
                    If VideoSettings.Mode = 2 Then
                        styleSource = SizeColumns.Index
                    End If
                    PenSerializer.ReadValue(styleValue)
                    ClipRegionHelpers.ApplyStyle(styleSource, styleValue)
                    If Not stepDone Then
                        finished = False
                        Exit Sub
                    End If
                    FrameCounter.LoadStage = 12
                    Exit Do
                Case 11
                    FrameCounter.LoadStage = 12
                    Exit Do
                Case 12
                    Exit Do
                Case Else
                    LoadProgress.SelectSource(0)
                    ChunkLoader.LoadChunk(remaining, stepDone)
                    If VideoSettings.Mode = 1 Then
                        styleSource = SizeColumns.Index
                    End If
                    If VideoSettings.Mode = 2 Then
                        styleSource = TimeColumns.Index
                    End If
                    PenSerializer.ReadValue(styleValue)
                    ClipRegionHelpers.ApplyStyle(styleSource, styleValue)
                    If Not stepDone Then
                        finished = False
                        Exit Sub
                    End If
                    ' LayerTable.Offset feeds reserved, so resetting it here changes the budget
                    ' from the next iteration onward.
                    LayerTable.Offset = LayerDefaults.Offset
                    FrameCounter.LoadStage = 4
            End Select
        Loop

        ' Buffers and caches are released only on the stage-10 path. ReDim to 0 leaves one-element
        ' arrays and discards their contents in both paths.
        If SizeColumns.EndStage = 10 Then
            GameRoutines.ReleaseBuffers()
            ImageCache.Trim()
            SoundCache.Trim()
        End If
        ReDim ScratchBuffers.Values(0)
        ReDim TextResources.Offsets(0)
        StatusBar.ShowMessage(2)
        finished = True
    End Sub

    Friend Sub DrawCurrentImage()
        Dim bounds As System.Drawing.Rectangle
        ' Both counters are read before being incremented, so DrawTotal uses the old values. With
        ' DrawCount 4 and Elapsed 2.5, the counters become 5 and 3.5. DrawTotal becomes 4 +
        ' CInt(2.5) = 6, because CInt rounds halves to even.
        Dim drawCount As Integer = DisplayConfig.DrawCount
        Dim elapsed As Single = FrameClock.Elapsed
        DisplayConfig.DrawCount = drawCount + 1
        FrameClock.Elapsed = elapsed + 1.0F
        ScreenLayout.DrawTotal = drawCount + CInt(elapsed)

        ' The clip is reset so that clipping left over from earlier drawing on this surface does
        ' not cut the image.
        ImageCanvas.Surface.ResetClip()
        bounds = GameBoard.ImageBounds
        Dim img As System.Drawing.Image = Nothing
        ' Large and small images come from different lists with separate index sources. Exactly
        ' one branch runs, so img is always assigned before drawing.
        If GameBoard.UseLargeImages Then
            img = TeacherPlayerSettings.CurrentRecord.LargeImages.Images(FontSettings.ImageIndex)
        End If
        If Not GameBoard.UseLargeImages Then
            img = TeacherPlayerSettings.CurrentRecord.SmallImages.Images(SmallImageState.ImageIndex)
        End If
        ImageCanvas.Surface.DrawImage(img, bounds)
    End Sub

End Module
