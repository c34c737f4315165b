''' <summary>
''' Finishing a recording (AudioTrimmer): the track's WAV cut from its end and replayed in the
''' player window, and the refresh of the list selection.
''' </summary>
Public Class RecordingTests

    Private Const SamplesPerSecond As Integer = 8000

    ''' <summary>
    ''' A recording of one track, one second long, in a new temporary folder that the media folders
    ''' point at; the range editor keeps samples first to last.
    ''' </summary>
    Private Shared Function PrepareRecording(ByVal first As Integer, ByVal last As Integer) As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(folder)
        AppPaths.BaseFolder = folder & Path.DirectorySeparatorChar
        DataPaths.SubFolder = "" : LineCounters.FrameFolder = ""
        ' One second of 16-bit sound, with its 44-byte header.
        TestMedia.WriteWaveFile(folder & Path.DirectorySeparatorChar & "take1.wav", SamplesPerSecond, 16, 2 * SamplesPerSecond, 2 * SamplesPerSecond)
        TrackList.Names = {"", "take1.wav"}
        TrackList.LastIndex = 1
        ReDim TimeColumns.Entries(1)
        TrackSelection.CurrentTrack = 1
        RecorderState.IsActive = True
        TimerSettings.PlayAfterRecording = True
        MainHost.Main = Nothing
        StartUp.CreateWindows()
        ' The replay tool opens the recording: the range slider runs over its samples.
        AudioTrimmer.Run()
        Assert.Equal(SamplesPerSecond, LookupTables.BlockSize)
        Assert.Equal(SamplesPerSecond, RangeEditor.Current.EndValue)
        RangeEditor.Current.SetStart(first)
        RangeEditor.Current.EndDrag(last)
        Return folder
    End Function

    Private Shared Sub RemoveRecording(ByVal folder As String)
        SegmentPlayer.EndTimer.Stop()
        TestMedia.EndLesson()
        RecorderState.IsActive = False
        TimerSettings.PlayAfterRecording = False
        TitleColumns.KeepWhole = False
        AppPaths.BaseFolder = Nothing
        TrackList.Names = Nothing
        TrackSelection.CurrentTrack = 0
        TimeColumns.Entries = Nothing
        LookupTables.BlockSize = 0
        AudioFormat.BlockAlign = 0
        AudioFormat.FormatType = 0
        EncodingOptions.WaveFilePath = Nothing
        EncodingOptions.PlayFileName = Nothing
        RangeEditor.Current = New SliderTarget
        Directory.Delete(folder, True)
    End Sub

    <Fact>
    Public Sub TrimKeepsTheChosenStartOfTheRecording()
        Dim folder As String = PrepareRecording(0, 5999)
        Try
            Dim filePath As String = folder & Path.DirectorySeparatorChar & "take1.wav"
            AudioTrimmer.Start()
            ' 0.25 s of 1 s cut from the end: 0.75 s of samples are left, and the header says so.
            Assert.Equal(44L + 2 * 6000, New FileInfo(filePath).Length)
            Assert.Equal(6000, LookupTables.BlockSize)
            Using reader As New BinaryReader(System.IO.File.OpenRead(filePath))
                reader.BaseStream.Position = 4
                Assert.Equal(36 + 2 * 6000, reader.ReadInt32())
                reader.BaseStream.Position = 40
                Assert.Equal(2 * 6000, reader.ReadInt32())
            End Using
            With FormRegistry.PlayerForm.MediaPlayer
                Assert.Equal(filePath, .URL)
                Assert.Equal(0.75, .Duration, 3)
                Assert.Equal(WMPLib.WMPPlayState.wmppsPlaying, .playState)
            End With
        Finally
            RemoveRecording(folder)
        End Try
    End Sub

    <Fact>
    Public Sub KeepWholeAndReplayLeaveTheRecordingWhole()
        Dim folder As String = PrepareRecording(2000, 5999)
        Try
            Dim filePath As String = folder & Path.DirectorySeparatorChar & "take1.wav"
            TitleColumns.KeepWhole = True
            AudioTrimmer.Start()
            Assert.Equal(44L + 2 * SamplesPerSecond, New FileInfo(filePath).Length)

            ' The right tool replays the chosen range: from its first sample, 0.25 s in.
            TitleColumns.KeepWhole = False
            AudioTrimmer.Run()
            Assert.Equal(44L + 2 * SamplesPerSecond, New FileInfo(filePath).Length)
            With FormRegistry.PlayerForm.MediaPlayer
                Assert.Equal(1.0, .Duration, 3)
                Assert.Equal(WMPLib.WMPPlayState.wmppsPlaying, .playState)
                Assert.InRange(.Ctlcontrols.currentPosition, 0.25, 0.7)
                ' It stops after the range's last sample, 0.75 s in.
                .Ctlcontrols.currentPosition = 0.6
                SegmentPlayer.OnEndTick(SegmentPlayer.EndTimer, EventArgs.Empty)
                Assert.Equal(WMPLib.WMPPlayState.wmppsPlaying, .playState)
                .Ctlcontrols.currentPosition = 0.76
                SegmentPlayer.OnEndTick(SegmentPlayer.EndTimer, EventArgs.Empty)
                Assert.Equal(WMPLib.WMPPlayState.wmppsStopped, .playState)
                Assert.False(SegmentPlayer.EndTimer.Enabled)
            End With
        Finally
            RemoveRecording(folder)
        End Try
    End Sub

    <Fact>
    Public Sub LongNamedRecordingPlaysFromAShortCopy()
        Dim folder As String = PrepareRecording(0, 7999)
        Try
            System.IO.File.Move(folder & Path.DirectorySeparatorChar & "take1.wav", folder & Path.DirectorySeparatorChar & "first take.wav")
            TrackList.Names(1) = "first take.wav"
            AudioTrimmer.Run()
            Dim played As String = FormRegistry.PlayerForm.MediaPlayer.URL
            Assert.Equal("PLAY", Path.GetFileName(played).Substring(0, 4))
            Assert.Equal(8, Path.GetFileNameWithoutExtension(played).Length)
            Assert.Equal(1.0, FormRegistry.PlayerForm.MediaPlayer.Duration, 3)
            System.IO.File.Delete(played)
        Finally
            RemoveRecording(folder)
        End Try
    End Sub

    <Fact>
    Public Sub NoTrackFileGivesANewRecordingName()
        Dim folder As String = PrepareRecording(0, 5999)
        Try
            LineCounters.FrameFolder = ""
            System.IO.File.WriteAllBytes(folder & Path.DirectorySeparatorChar & "REC00001.wav", New Byte() {})
            TrackList.Names(1) = ""
            AudioTrimmer.Start()
            Assert.Equal(folder & Path.DirectorySeparatorChar & "REC00002.wav", EncodingOptions.WaveFilePath)
            Assert.True(PageCounters.IsNewFile)
            ' A later trim of a track that has its file cuts it.
            TrackList.Names(1) = "take1.wav"
            AudioTrimmer.Start()
            Assert.Equal(44L + 2 * 6000, New FileInfo(folder & Path.DirectorySeparatorChar & "take1.wav").Length)
        Finally
            PageCounters.IsNewFile = False
            RemoveRecording(folder)
        End Try
    End Sub

    <Fact>
    Public Sub AnOpenRecordingHasItsTrimButtonAndTools()
        Dim folder As String = PrepareRecording(0, 5999)
        Try
            Dim player As AudioPlayerForm = FormRegistry.PlayerForm
            RemoveHandler player.Load, AddressOf player.OnFormLoad
            AddHandler player.Load, Sub() player.SetUpWindow()
            player.Show()
            Assert.False(player.ToolPanel.Visible)
            ' What opening the recording's entry does once its checks pass (AudioTrimmer.OpenRegion).
            ToolbarState.SetMode(4)
            Assert.True(player.TrimButton.Enabled)
            Assert.True(player.ToolPanel.Visible)
            ' The left tool queues the trim, which the session loop's next pass runs.
            player.ToolButtonLeft.PerformClick()
            Assert.True(PendingWork.HasItems)
            WorkQueue.Process()
            Assert.False(PendingWork.HasItems)
            Assert.Equal(44L + 2 * 6000, New FileInfo(folder & Path.DirectorySeparatorChar & "take1.wav").Length)
        Finally
            ToolbarOptions.ShowTools = False
            StorageTable.ActionId = 0
            PlayerHost.Current = Nothing
            RemoveRecording(folder)
        End Try
    End Sub

    <Fact>
    Public Sub TrimOnALessonWithNoRecordingDoesNothing()
        Try
            TestMedia.StartLesson(1)
            ' What opening the lesson's entry does once its checks pass (RegionState.Open, OpenRegion).
            RecorderState.IsActive = True
            ToolbarState.SetMode(4)
            PlayerButtonTests.Click(FormRegistry.PlayerForm.TrimButton)
            Assert.Null(EncodingOptions.WaveFilePath)
        Finally
            ToolbarOptions.ShowTools = False
            RecorderState.IsActive = False
            TestMedia.EndLesson()
        End Try
    End Sub

    <Fact>
    Public Sub RefreshSelectionSelectsTheBoardItemInTheList()
        MainHost.Main = Nothing
        Try
            StartUp.CreateWindows()
            GameBoard.PageCount = 3
            RegionLayout.GrowPageArrays(3)
            MainHost.Main.RefreshList(False, 0, True, False)
            GameBoard.IsGrouped = False
            GameBoard.ViewMode = 1
            GameBoard.SelectedIndex = 2
            BusyState.IsUpdating = True
            AudioTrimmer.RefreshSelection()
            Assert.Equal(2, MainHost.Main.ItemList.SelectedIndex)
            Assert.False(BusyState.IsUpdating)

            ' Nothing selected on the board: mode 1 leaves the list cleared.
            GameBoard.SelectedIndex = -1
            AudioTrimmer.RefreshSelection()
            Assert.Equal(-1, MainHost.Main.ItemList.SelectedIndex)
        Finally
            TestMedia.CloseWindows()
            GameBoard.ViewMode = 0
            GameBoard.PageCount = 0
        End Try
    End Sub

End Class
