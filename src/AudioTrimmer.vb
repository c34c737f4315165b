' Handles the end of a recording and several lesson tasks. FinishRecording finds the current
' track's wave file, turns absolute sample positions into track-relative ones, shortens the file
' when fewer samples are kept than the track spans, and then plays the kept range. OpenRegion and
' ReloadRegion open a region through RegionState.Open; when the recorder is then active, they set
' the toolbar mode and move to a page. The other routines bump shared counters, reset the track
' tables, or refresh list selection and focus.
Option Strict Off
Option Explicit On
Module AudioTrimmer

    ''' <summary>
    ''' Mode 1 clamps the end to the current track and may truncate the file, while mode 2 only
    ''' converts the range. Any other mode leaves rangeStart and rangeEnd at 0 and plays nothing,
    ''' but the file is still opened.
    ''' </summary>
    Friend Sub FinishRecording(ByVal mode As Integer, ByVal startSample As Integer, ByVal endSample As Integer)
        Dim found As Boolean
        Dim trackLength, keptLength As Integer
        Dim waveStream As System.IO.FileStream
        Dim lastSample, rangeStart As Integer
        Dim trackIndex, rangeEnd As Integer
        ' Format type 3 is excluded, so nothing is trimmed or played for it even while recording;
        ' so is an open lesson that has no recorded tracks (TrackList.Names).
        If RecorderState.IsActive AndAlso AudioFormat.FormatType <> 3 AndAlso TrackList.Names IsNot Nothing Then
            trackIndex = TrackSelection.CurrentTrack
            ' Playback is stopped before the file is looked up and possibly reopened with
            ' FileShare.None for truncation.
            If TimerSettings.PlayAfterRecording Then
                PlaybackControl.StopPlayback()
            End If
            RecordingTarget.TrackIndex = trackIndex
            PageCounters.IsNewFile = False
            ' This call fills found and WaveFilePath by reference. When no file exists, a fresh
            ' .wav name is built and IsNewFile marks it, which later skips truncation.
            FileLookup.FindTrackFile(trackIndex, 2, found, EncodingOptions.WaveFilePath)
            If Not found Then
                EncodingOptions.WaveFilePath = AppPaths.Combine(1, FileNaming.NewBaseName() & ".wav")
                PageCounters.IsNewFile = True
            End If
            If mode = 1 AndAlso Not TitleColumns.KeepWhole Then
                ' The track's last sample is one before the next track's start, or BlockSize for
                ' the last track. For example, with a track at 1000 and the next at 5000, an
                ' endSample of 6000 is clamped to 4999, so startSample 1200 gives rangeStart 200
                ' and rangeEnd 3999.
                If trackIndex < TrackList.LastIndex Then
                    lastSample = TimeColumns.Entries(trackIndex + 1).StartPosition - 1
                Else
                    lastSample = LookupTables.BlockSize
                End If
                If endSample > lastSample Then
                    endSample = lastSample
                End If
                rangeStart = startSample - TimeColumns.Entries(trackIndex).StartPosition
                rangeEnd = endSample - TimeColumns.Entries(trackIndex).StartPosition
            End If
            If mode = 2 Then
                rangeStart = startSample - TimeColumns.Entries(trackIndex).StartPosition
                rangeEnd = endSample - TimeColumns.Entries(trackIndex).StartPosition
            End If
            If mode = 1 AndAlso Not TitleColumns.KeepWhole AndAlso Not PageCounters.IsNewFile Then
                ' Both lengths count samples. In the example, 3800 of 4000 are kept, so 200 times
                ' BlockAlign bytes are cut from the file's end, whatever rangeStart is.
                keptLength = rangeEnd - rangeStart + 1
                If trackIndex < TrackList.LastIndex Then
                    trackLength = TimeColumns.Entries(trackIndex + 1).StartPosition - TimeColumns.Entries(trackIndex).StartPosition
                Else
                    trackLength = LookupTables.BlockSize - TimeColumns.Entries(trackIndex).StartPosition
                End If
                If keptLength < trackLength Then
                    waveStream = New System.IO.FileStream(EncodingOptions.WaveFilePath, System.IO.FileMode.Open, System.IO.FileAccess.ReadWrite, System.IO.FileShare.None)
                    waveStream.SetLength(waveStream.Length - (trackLength - keptLength) * AudioFormat.BlockAlign)
                    ' The RIFF and data sizes of the 44-byte header follow the new length.
                    Dim sizeWriter As New System.IO.BinaryWriter(waveStream)
                    waveStream.Position = 4
                    sizeWriter.Write(CInt(waveStream.Length - 8))
                    waveStream.Position = 40
                    sizeWriter.Write(CInt(waveStream.Length - 44))
                    waveStream.Close()
                End If
            End If
            MediaPlayerHelpers.OpenWaveFile(EncodingOptions.WaveFilePath)
            If TimerSettings.PlayAfterRecording Then
                If mode = 1 AndAlso TimerSettings.PlayAfterRecording AndAlso Not TitleColumns.KeepWhole Then
                    SegmentPlayer.PlayRange(rangeStart, rangeEnd)
                End If
                If mode = 2 AndAlso TimerSettings.PlayAfterRecording Then
                    SegmentPlayer.PlayRange(rangeStart, rangeEnd)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Counts the call in two shared counters, then returns through deviceCount the number of
    ''' waveform output devices that waveOutGetNumDevs reports.
    ''' </summary>
    Friend Sub GetWaveDeviceCount(ByRef deviceCount As Integer)
        PageState.UpdateCount = PageState.UpdateCount + 1
        UsageStats.Ticks = UsageStats.Ticks + 1
        deviceCount = WaveApi.waveOutGetNumDevs()
    End Sub

    ''' <summary>
    ''' Adds one each to the edit count and elapsed seconds, and stores the sum of their previous
    ''' values in CallCounter.Total; CInt rounds halves to even, so a count of 4 and 2.5 seconds
    ''' give 6. The document is always marked dirty, but it is redrawn only under AutoRefresh.
    ''' </summary>
    Friend Sub RegisterEdit()
        Dim previousSeconds As Single
        Dim previousCount As Integer = LineCounters.Count
        previousSeconds = ElapsedSeconds.Seconds
        LineCounters.Count = previousCount + 1
        ElapsedSeconds.Seconds = previousSeconds + 1
        CallCounter.Total = previousCount + CInt(previousSeconds)
        If EditorOptions.AutoRefresh Then
            ViewRefresher.Refresh(2)
        End If
        DocumentState.IsDirty = True
    End Sub

    ''' <summary>
    ''' Each ReDim without Preserve swaps an array for a fresh one with only index 0, so all old
    ''' contents are lost and TrackList.Names is not Nothing afterwards.
    ''' </summary>
    Friend Sub ClearTracks()
        PageState.UpdateCount = PageState.UpdateCount + 1
        PageState.ItemCount = 0
        ReDim TrackList.Names(0)
        ReDim IconColumns.Offsets(0)
        ReDim MarkerTable.Positions(0)
        ReDim TempoTable.Values(0)
        ReDim LookupTables.SampleValues(0)
        ReDim ChunkTable.Sizes(0)
        ReDim VideoSettings.FrameOffsets(0)
        ReDim LevelTable.Levels(0)
        ReDim ViewState.Samples(0)
        ReDim RawBuffer.Bytes(0)
    End Sub

    Friend Sub RedrawWave()
        WaveDisplay.Redraw()
    End Sub

    ''' <summary>
    ''' When ungrouped, view mode 1 selects only a real index (not -1), while mode 2 selects
    ''' unconditionally. When grouped, the item is always selected, and the border is restyled only
    ''' when at most one item, and not every item, is selected.
    ''' </summary>
    Friend Sub RefreshSelection()
        Dim selectedIndex As Integer
        Dim selectedCount As Integer
        ActionCounters.Clicks = ActionCounters.Clicks + 1
        selectedIndex = GameBoard.SelectedIndex
        If Not GameBoard.IsGrouped Then
            SelectionHelper.ClearHighlights()
            If GameBoard.ViewMode = 1 AndAlso selectedIndex <> -1 Then
                ItemSelector.SelectItem(selectedIndex, True)
            End If
            If GameBoard.ViewMode = 2 Then
                ItemSelector.SelectItem(selectedIndex, True)
            End If
            MainHost.Main.RefreshList(False, 0, False, True)
            LabelStyler.ApplyBorderStyle(2)
        End If
        If GameBoard.IsGrouped Then
            SelectionHelper.ClearHighlights()
            ItemSelector.SelectItem(selectedIndex, True)
            MainHost.Main.RefreshList(False, 0, False, True)
            GridQuery.GetSelectedCount(selectedCount)
            If selectedCount < GameBoard.TotalItems AndAlso selectedCount <= 1 Then
                LabelStyler.ApplyBorderStyle(2)
            End If
        End If
        ' Focus moves to the list for the current view mode only while some item is still
        ' unselected. IsUpdating is cleared at the end in every case.
        If GameBoard.FocusList Then
            GridQuery.GetSelectedCount(selectedCount)
            If selectedCount < GameBoard.TotalItems Then
                If GameBoard.ViewMode = 1 Then
                    MainHost.Main.ItemList.Select()
                End If
                If GameBoard.ViewMode = 2 Then
                    DetailForms.DetailWindow.EntryList.Select()
                End If
            End If
        End If
        BusyState.IsUpdating = False
    End Sub

    Friend Sub ReloadRegion()
        StatusBar.ShowMessage(StorageTable.StatusCode)
        ' Reopens with mode 2 from stored state. If the recorder is then active, the toolbar takes
        ' mode 3 and the view moves to page RecordCount.
        RegionState.Open(2, SoundAssets.FileName, ViewState.Index, WaveApi.DeviceName, ColorState.LeftEdge, WindowPlacement.TopEdge)
        If RecorderState.IsActive Then
            ToolbarState.SetMode(3)
            Navigator.GoToPage(LookupTables.RecordCount, True)
        End If
    End Sub

    ''' <summary>
    ''' Follows the counter pattern of RegisterEdit, with SizeColumns.Total set to the previous open
    ''' count plus the previous seconds, then opens with mode 1.
    ''' </summary>
    Friend Sub OpenRegion(ByVal fileName As String, ByVal index As Integer, ByVal title As String, ByVal leftEdge As Integer, ByVal topEdge As Integer, ByVal position As Integer)
        Dim previousSeconds As Single
        Dim isInnerNode As Boolean
        Dim lastNode As TreeNode = Nothing
        Dim previousCount As Integer = ScreenLayout.OpenCount
        previousSeconds = ElapsedSeconds.Seconds
        ScreenLayout.OpenCount = previousCount + 1
        ElapsedSeconds.Seconds = previousSeconds + 1
        SizeColumns.Total = previousCount + CInt(previousSeconds)
        StatusBar.ShowMessage(19)
        RegionState.Open(1, fileName, index, title, leftEdge, topEdge)
        ' Only a lesson that opened goes to the recent files.
        If RecorderState.IsActive Then HistoryModule.AddToHistory(fileName)
        If RecorderState.IsActive Then
            With FormInstances.NavigatorWindow
                .FindLastNode(.NodeTree.Nodes, True, lastNode)
                ' And evaluates both sides. The node counts as inner only if one was found and it
                ' is not the root, which selects toolbar mode 1, and otherwise mode 4.
                isInnerNode = Not (lastNode Is Nothing) And Not (lastNode Is .RootNode)
            End With
            If isInnerNode Then
                ToolbarState.SetMode(1)
            End If
            If Not isInnerNode Then
                ToolbarState.SetMode(4)
            End If
            ' Position is clamped to RecordCount through LastPage, lower bound first. With
            ' RecordCount 3 and LastPage 10, 0 becomes 3 and 15 becomes 10; if RecordCount exceeds
            ' LastPage, LastPage wins.
            If position < LookupTables.RecordCount Then
                position = LookupTables.RecordCount
            End If
            If position > PageRange.LastPage Then
                position = PageRange.LastPage
            End If
            If RegionPainter.UseAlternateView Then
                PlaybackControl.ScrollTo(position, True)
            End If
            If Not RegionPainter.UseAlternateView Then
                Navigator.GoToPage(position, True)
            End If
        End If
    End Sub

End Module
