Imports System.Drawing.Drawing2D
Imports System.IO

Module MediaPlayerHelpers

    Friend Sub AllocateRecords(ByVal count As Integer)
        ReDim SessionAudioSettings.SoundEntries(count)
    End Sub

    Friend Sub ResizeDashStyles(ByRef styles() As DashStyle, ByVal count As Integer)
        ReDim Preserve styles(count)
    End Sub

    Friend Sub AccumulateElapsedTime(ByVal deviceId As Integer, ByRef elapsed As Long)
        Dim span As Long
        AudioTrimmer.SendCommand(2, AudioDevice.Target, deviceId)
        Dim nowTicks As Long
        HighResTimer.QueryCounter(nowTicks)
        span = CInt(nowTicks - PlaybackClock.LastTicks)
        elapsed = elapsed + span
        SessionDefaults.AutoAdvance = False
    End Sub

    Friend Sub GetDeviceStatus(ByVal deviceId As Integer, ByRef result As Integer, ByRef status As Integer)
        If Not CryptoSettings.MciEnabled Then
            result = 0
            status = 1
            Return
        End If
        MciData.StatusParams.Item = 1
        result = MciStatusGlobals.mciSendCommandStatus(deviceId, 2068, 258, MciData.StatusParams)
        If result = 0 Then
            status = MciData.StatusParams.ReturnValue
        End If
        If result <> 0 Then
            status = -1
            MciErrors.Report(deviceId, MediaState.CommandNames(6), result)
        End If
    End Sub

    Friend Sub ReadTrackRecords(ByVal reader As BinaryReader, ByVal version As Integer, ByVal index As Integer)
        Dim j As Integer, last As Integer
        If index = -1 Then
            DisplayDefaults.ActiveIndex = reader.ReadInt16()
            If DisplayDefaults.ActiveIndex < 0 OrElse DisplayDefaults.ActiveIndex > 100 Then
                Err.Raise(4008)
            End If
            RecordStore.Allocate(DisplayDefaults.ActiveIndex)
        End If
        Dim i As Integer, first As Integer
        If index = -1 Then
            first = 1
            last = DisplayDefaults.ActiveIndex
        End If
        If index <> -1 Then
            first = index
            last = index
        End If
        Dim record As PieceTypes.TrackRecord
        Dim size As Integer, format As Integer
        For i = first To last
            size = 5
            ReDim record.ExtraTexts(size)
            size = 40
            ReDim record.SlotUsed(size)
            ReDim record.SlotTexts(size)
            ReDim record.SlotValues(size)
            ReDim record.SlotIds(size)
            ReDim record.SlotX(size)
            ReDim record.SlotY(size)
            ReDim record.SlotNotes(size)
            ReDim record.SlotFiles(size)
            ReDim record.SlotStarts(size)
            ReDim record.SlotEnds(size)
            ReDim record.SlotLabels(size)
            size = 5
            ReDim record.Comments(size)
            record.Title = ""
            record.OptionByte = 0
            record.Caption = ""
            record.Selected = False
            record.Completed = False
            record.Score = 0
            record.TextColor = Color.Black
            record.HeaderValue1 = reader.ReadInt16()
            record.HeaderValue2 = reader.ReadInt16()
            record.HeaderValue3 = reader.ReadInt16()
            record.HeaderValue4 = reader.ReadInt16()
            ColorReader.ReadColor(reader, record.BackColor)
            If version <= 11 Then
                format = 2
            End If
            If version >= 12 Then
                format = reader.ReadByte()
            End If
            record.Format = format
            If format = 2 Then
                LabelPainter.ReadText(reader, record.Title)
            End If
            LabelPainter.ReadText(reader, record.Description)
            record.IsVisible = reader.ReadByte() <> 0
            record.IsEnabled = reader.ReadByte() <> 0
            record.Duration = reader.ReadInt16()
            ColorReader.ReadColor(reader, record.ForeColor)
            If format = 2 Then
                For j = 1 To 5
                    LabelPainter.ReadText(reader, record.ExtraTexts(j))
                Next
                record.OptionByte = reader.ReadByte()
            End If
            If version <= 1 Then
                LegacySlotReader.Read(reader, record)
            End If
            If version >= 2 Then
                SlotReader.Read(reader, version, record)
            End If
            If version >= 2 AndAlso version <= 10 Then
                If record.Kind = 3 AndAlso record.SlotUsed(40) Then
                    For j = 39 To 11 Step -1
                        If Not record.SlotUsed(j) Then
                            record.SlotTexts(j) = record.SlotTexts(40)
                            record.SlotFiles(j) = record.SlotFiles(40)
                            record.SlotStarts(j) = record.SlotStarts(40)
                            record.SlotEnds(j) = record.SlotEnds(40)
                            Exit For
                        End If
                    Next
                    record.SlotTexts(40) = ""
                    record.SlotFiles(40) = ""
                    record.SlotStarts(40) = -1
                    record.SlotEnds(40) = -1
                End If
                If record.Kind = 4 AndAlso record.SlotUsed(40) Then
                    For j = 39 To 11 Step -1
                        If Not record.SlotUsed(j) Then
                            record.SlotValues(j) = record.SlotValues(40)
                            record.SlotIds(j) = record.SlotIds(40)
                            record.SlotX(j) = record.SlotX(40)
                            record.SlotY(j) = record.SlotY(40)
                            record.SlotFiles(j) = record.SlotFiles(40)
                            record.SlotStarts(j) = record.SlotStarts(40)
                            record.SlotEnds(j) = record.SlotEnds(40)
                            Exit For
                        End If
                    Next
                    record.SlotValues(40) = 0
                    record.SlotIds(40) = -1
                    record.SlotX(40) = 0
                    record.SlotY(40) = 0
                    record.SlotFiles(40) = ""
                    record.SlotStarts(40) = -1
                    record.SlotEnds(40) = -1
                End If
            End If
            For j = 1 To 5
                LabelPainter.ReadText(reader, record.Comments(j))
            Next
            RecordStore.Copy(ViewGlobals.Tracks(i), record)
        Next
    End Sub

    Friend Sub ConfigureScrollBar(ByVal scrollBar As ScrollBar)
        Dim largeStep As Integer
        Dim smallStep As Integer
        smallStep = 1
        largeStep = 10
        With scrollBar
            .Minimum = LookupTables.RecordCount
            .Maximum = PageRange.LastPage + largeStep - 1
            .SmallChange = smallStep
            .LargeChange = largeStep
        End With
        With scrollBar
            If .Value > .Maximum - .LargeChange + 1 Then
                .Value = .Maximum - .LargeChange + 1
            End If
        End With
        ScreenLayout.ScrollOffset = 0
    End Sub

    Friend Sub RunPlaybackLoop(ByVal pageIndex As Integer, ByVal itemId As Integer, ByVal deviceId As Integer, ByVal mode As Integer, ByRef nextAction As Integer, ByRef outcome As Integer)
        Dim needsFocus As Boolean
        Dim mediaType As Integer
        Dim finished As Boolean
        Dim autoUpdate As Integer, noTicks As Integer, target As Integer
        Dim hasVideo As Boolean, skipped As Boolean, hasImage As Boolean
        Dim startTicks As Long
        Dim kind As Integer
        Dim nowTicks As Long
        Dim hasMedia As Boolean, changed As Boolean
        kind = mode
        hasMedia = False
        Dim hasOverlay As Boolean = False
        MediaCatalog.HasMedia(itemId, kind, hasMedia)
        If hasMedia Then
            RecordCopier.GetMediaInfo(itemId, kind, mediaType, autoUpdate)
            If autoUpdate = 1 Then
                ProgressDisplay.Reset()
            End If
            MediaLauncher.Start(mediaType, kind)
        End If
        If hasMedia AndAlso kind = 5 Then
            AudioCheck.Verify(hasMedia)
        End If
        ToolbarState.Refresh()
        StatusDisplay.UpdateStatus()
        CursorPainter.Refresh()
        If kind = 9 Then
            PageFlusher.Inspect(itemId, hasVideo, hasImage, needsFocus)
            hasOverlay = hasVideo Or hasImage Or needsFocus
        End If
        If hasOverlay Then
            If needsFocus Then
                If Not CryptoSettings2.Suppressed Then
                    FocusAnimator.Stop()
                    MessageCenter.Show(13, 1)
                End If
            End If
        End If
        If kind = 5 Then
            AudioCues.Prepare(itemId)
        End If
        If GameBoard.IndexMode AndAlso kind = 5 Then
            ModelInitializer.ProcessIndices(Nothing)
        End If
        If hasMedia OrElse hasOverlay Then
            If nextAction <> -1 Then
                Select Case kind
                    Case 5, 7, 9
                        If hasMedia Then
                            LayerRenderer.CheckFinished(mediaType, 2, noTicks, noTicks, skipped)
                            outcome = 4
                            Return
                        End If
                    Case 11
                        If nextAction = 11 Then
                            nextAction = -1
                        End If
                        If nextAction = 12 Then
                            If hasMedia Then
                                LayerRenderer.CheckFinished(mediaType, 2, noTicks, noTicks, skipped)
                                outcome = 4
                                Return
                            End If
                        End If
                End Select
            End If
            HighResTimer.QueryCounter(startTicks)
            nowTicks = startTicks
            InputBuffer.Clear(1)
            Do
                If KeyboardState.AnyKeyDown Then
                    GameBoard.KeyPressed = True
                End If
                TimeColumns.CurrentKind = kind
                RunData.CurrentItem = itemId
                FrameIndex.StartTicks = startTicks
                LoopClock.NowTicks = nowTicks
                Application.DoEvents()
                If PauseState.Paused Then
                    Continue Do
                End If
                If SessionDefaults.AutoAdvance Then
                    If kind = 5 OrElse kind = 7 Then
                        AccumulateElapsedTime(deviceId, startTicks)
                    End If
                    If kind = 9 OrElse kind = 11 Then
                        SlideControl.Advance()
                    End If
                End If
                If ExitState.ExitRequested Then
                    outcome = 3
                    Return
                End If
                If PrevButton.Clicked OrElse PointerLayout.NextClicked Then
                    If PrevButton.Clicked Then
                        target = pageIndex - 1
                    End If
                    If PointerLayout.NextClicked Then
                        target = pageIndex + 1
                    End If
                    Navigator.GoToPage(target, True)
                    Exit Do
                End If
                If EncodingOptions.JumpBack OrElse JumpState.JumpForward Then
                    If EncodingOptions.JumpBack Then
                        PageLinks.FindPage(27, target)
                    End If
                    If JumpState.JumpForward Then
                        PageLinks.FindPage(28, target)
                    End If
                    Navigator.GoToPage(target, True)
                    Exit Do
                End If
                If HoldState.HoldRequested Then
                    Do
                        Application.DoEvents()
                    Loop While HoldInput.HoldDown
                    Exit Do
                End If
                If CancelState.Cancelled Then
                    Exit Do
                End If
                If AppLimits.IsLocked Then
                    Navigator.GoToPage(pageIndex, True)
                    Exit Do
                End If
                If FrameIndex.StopRequested Then
                    Navigator.GoToPage(pageIndex, True)
                    outcome = 2
                    LookupTables.HasIndex = False
                    Return
                End If
                If autoUpdate = 1 Then
                    changed = False
                    If mediaType = 1 Then
                        changed = Not (StateMap.CurrentImage = ClipLimits.ShownImage)
                    End If
                    If mediaType = 2 Then
                        changed = Not (MediaState.AudioPosition = AudioMarks.ShownPosition)
                    End If
                    If mediaType = 3 Then
                        changed = Not (FrameCounter.CurrentFrame = VideoSettings.ShownFrame)
                    End If
                    If changed Then
                        MediaRefresher.Refresh(mediaType)
                        ScreenPainter.Redraw()
                        ProgressDisplay.Reset()
                    End If
                End If
                If RegionHolder.CurrentRegion <> PlaybackClock.ActiveRegion Then
                    MediaCatalog.MarkDirty(itemId, 1)
                End If
                ClockDisplay.UpdateClock()
                If hasMedia Then
                    HighResTimer.QueryCounter(nowTicks)
                    LayerRenderer.CheckFinished(mediaType, autoUpdate, startTicks, nowTicks, finished)
                    If finished Then
                        outcome = 4
                        Return
                    End If
                End If
            Loop
            outcome = 1
            Return
        End If
        outcome = 4
    End Sub

    Friend Sub StartPlayback(ByVal fileName As String, ByVal itemType As Integer, ByVal caption As String, ByVal positionX As Integer, ByVal positionY As Integer, ByVal targetPage As Integer, ByVal soundIndex As Integer)
        CursorManager.SetCursor(17)
        If RecorderState.IsActive Then
            SoundPlayer.Play(soundIndex)
        End If
        AudioTrimmer.OpenRegion(fileName, itemType, caption, positionX, positionY, targetPage)
    End Sub

    Friend Sub AppendToken(ByVal tokenKind As Integer, ByVal tokenValue As Integer)
        Dim valid As Boolean
        Dim nextIndex As Integer
        Dim target As Integer
        Select Case tokenKind
            Case 1 To 7
                target = 1
            Case 11
                target = 2
            Case 21 To 24
                target = 3
            Case 31, 32
                target = 4
            Case 41
                target = 5
            Case 42, 44 To 46
                If SessionAudioSettings.SoundEntries(tokenValue).EntryType <> 2 Then
                    target = 2
                Else
                    target = 5
                End If
            Case 43
                If DisplayConfig.TextBoxes(tokenValue).EntryType <> 2 Then
                    target = 2
                Else
                    target = 5
                End If
        End Select
        Select Case target
            Case 1
                nextIndex = GameBoard.KeyCount + 1
                If nextIndex <= 122 Then
                    GameBoard.KeyKinds(nextIndex) = tokenKind
                    GameBoard.KeyValues(nextIndex) = tokenValue
                    GameBoard.KeyCount = nextIndex
                End If
            Case 2
                nextIndex = GameBoard.ShapeCount + 1
                If nextIndex <= 6000 Then
                    PageClipper.Validate(tokenKind, tokenValue, valid)
                    If valid Then
                        GameBoard.ShapeKinds(nextIndex) = tokenKind
                        GameBoard.ShapeValues(nextIndex) = tokenValue
                        GameBoard.ShapeCount = nextIndex
                    End If
                End If
            Case 3
                nextIndex = GameBoard.LineCount + 1
                If nextIndex <= 4112 Then
                    PageClipper.Validate(tokenKind, tokenValue, valid)
                    If valid Then
                        GameBoard.LineKinds(nextIndex) = tokenKind
                        GameBoard.LineValues(nextIndex) = tokenValue
                        GameBoard.LineCount = nextIndex
                    End If
                End If
            Case 4
                nextIndex = GameBoard.MarkCount + 1
                If nextIndex <= 1001 Then
                    PageClipper.Validate(tokenKind, tokenValue, valid)
                    If valid Then
                        GameBoard.MarkKinds(nextIndex) = tokenKind
                        GameBoard.MarkValues(nextIndex) = tokenValue
                        GameBoard.MarkCount = nextIndex
                    End If
                End If
            Case 5
                If GameBoard.SingleKind = 0 Then
                    PageClipper.Validate(tokenKind, tokenValue, valid)
                    If valid Then
                        GameBoard.SingleKind = tokenKind
                        GameBoard.SingleValue = tokenValue
                    End If
                End If
        End Select
    End Sub

    Friend Sub ShuffleOrder()
        Dim i As Integer, j As Integer
        Dim duplicate As Boolean
        For i = 1 To GameBoard.OrderCount
            Do
                GameBoard.Order(i) = RandomSource.Generator.Next(GameBoard.OrderCount) + 1
                duplicate = False
                For j = 1 To i - 1
                    If GameBoard.Order(j) = GameBoard.Order(i) Then
                        duplicate = True
                        Exit For
                    End If
                Next
            Loop While duplicate
        Next
    End Sub

    Friend Sub ReadStatisticsTable(ByVal reader As BinaryReader)
        StatTable.RowCount = reader.ReadInt32()
        Dim i As Integer
        Dim rowCount As Integer = StatTable.RowCount
        If rowCount < 0 Then
            Err.Raise(4008)
        End If
        Dim minRowBytes As Long = 100
        Dim source As Stream = reader.BaseStream
        If source.CanSeek AndAlso rowCount > (source.Length - source.Position) \ minRowBytes Then
            Err.Raise(4008)
        End If
        ReDim StatNames.Names(rowCount)
        ReDim StatTimes.Durations(rowCount)
        ReDim StatCounts.Attempts(rowCount)
        ReDim TeacherPlayerSettings.ScoreHistory(rowCount)
        ReDim OrderColumns.Levels(rowCount)
        ReDim CryptoSettings.TotalTimes(rowCount)
        ReDim StatMisc.Errors(rowCount)
        ReDim StatExtra.Hits(rowCount)
        ReDim RunData.Misses(rowCount)
        ReDim StatShort.Streak(rowCount)
        ReDim NoteColumns.BestStreak(rowCount)
        ReDim TextMetrics.BestTime(rowCount)
        ReDim StatFlags.Sessions(rowCount)
        ReDim StatDates.LastPlayed(rowCount)
        ReDim StatValues.Correct(rowCount)
        ReDim TimingConstants.Incorrect(rowCount)
        ReDim PlaybackProfile.Difficulty(rowCount)
        ReDim EncodingOptions.Speed(rowCount)
        ReDim ScanConfig.Mode(rowCount)
        ReDim RefreshOverlay.Reviews(rowCount)
        ReDim PageCounters.PagesSeen(rowCount)
        ReDim StatLevels.Stage(rowCount)
        ReDim StatRanks.Rank(rowCount)
        ReDim StatCounts.Completions(rowCount)
        ReDim StatExtra.Skips(rowCount)
        ReDim FormHolder.Badge(rowCount)
        For i = 1 To rowCount
            LabelPainter.ReadText(reader, StatNames.Names(i))
            StatTimes.Durations(i) = reader.ReadInt64()
            StatCounts.Attempts(i) = reader.ReadInt32()
            TeacherPlayerSettings.ScoreHistory(i) = reader.ReadInt32()
            OrderColumns.Levels(i) = reader.ReadInt16()
            CryptoSettings.TotalTimes(i) = reader.ReadInt64()
            StatMisc.Errors(i) = reader.ReadInt32()
            StatExtra.Hits(i) = reader.ReadInt32()
            RunData.Misses(i) = reader.ReadInt32()
            StatShort.Streak(i) = reader.ReadInt16()
            NoteColumns.BestStreak(i) = reader.ReadInt16()
            TextMetrics.BestTime(i) = reader.ReadInt64()
            StatFlags.Sessions(i) = reader.ReadInt32()
            StatDates.LastPlayed(i) = reader.ReadInt64()
            StatValues.Correct(i) = reader.ReadInt32()
            TimingConstants.Incorrect(i) = reader.ReadInt32()
            PlaybackProfile.Difficulty(i) = reader.ReadInt16()
            EncodingOptions.Speed(i) = reader.ReadInt16()
            ScanConfig.Mode(i) = reader.ReadByte()
            RefreshOverlay.Reviews(i) = reader.ReadInt32()
            PageCounters.PagesSeen(i) = reader.ReadInt32()
            StatLevels.Stage(i) = reader.ReadInt32()
            StatRanks.Rank(i) = reader.ReadInt32()
            StatCounts.Completions(i) = reader.ReadInt32()
            StatExtra.Skips(i) = reader.ReadInt32()
            FormHolder.Badge(i) = reader.ReadByte()
        Next
    End Sub

    Friend Sub OpenWaveFile(ByVal filePath As String)
        If Path.GetFileNameWithoutExtension(filePath).Length > 8 OrElse Path.GetExtension(filePath) <> ".wav" Then
            WaveConverter.Convert(filePath)
        Else
            EncodingOptions.PlayFileName = filePath
        End If
        If File.Exists(filePath) Then
            ' The 44-byte header gives the format tag, the bytes per sample frame and the data
            ' length; a recording of another length starts the range slider over it whole.
            Dim frames As Integer
            Using reader As New BinaryReader(File.OpenRead(filePath))
                reader.BaseStream.Position = 20
                AudioFormat.FormatType = reader.ReadInt16()
                reader.BaseStream.Position = 32
                AudioFormat.BlockAlign = reader.ReadInt16()
                reader.BaseStream.Position = 40
                frames = reader.ReadInt32() \ AudioFormat.BlockAlign
            End Using
            If frames <> LookupTables.BlockSize Then
                LookupTables.BlockSize = frames
                AudioTrimmer.Prepare()
                StatusWindow.StatusPanel.Reset()
            End If
        End If
        FormRegistry.PlayerForm.MediaPlayer.URL = EncodingOptions.PlayFileName
        TimerSettings.PlaybackActive = True
        FocusAnimator.Begin(1, FadeTimes.Duration)
    End Sub

End Module
