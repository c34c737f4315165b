''' <summary>
''' Opening an item and going to its page, the session's queued commands, the overlay window and
''' its refresh timer, releasing the players, the MCI error text and the track timeline.
''' </summary>
Public Class MediaToolsTests

    <Fact>
    Public Sub StartPlaybackOpensTheItemAndStaysWhenItIsRefused()
        Dim page As Integer
        Try
            TestMedia.StartLesson(6)
            LookupTables.RecordCount = 2
            PageRange.LastPage = 4
            page = GameBoard.CurrentPage
            ' An item that cannot be read (here: no file; a signed item is refused the same way
            ' while the key is missing) is tried, told in a message, and leaves the page.
            RecorderState.IsActive = True
            Assert.Single(TestMedia.CloseDialogs(Sub() MediaPlayerHelpers.StartPlayback("item.dat", 1, "Item", 0, 0, 9, 1)))
            Assert.False(RecorderState.IsActive)
            Assert.Equal("item.dat", SoundAssets.FileName)
            Assert.Equal(page, GameBoard.CurrentPage)
            ' Reloading tries the same item again, with the same result.
            RecorderState.IsActive = True
            TestMedia.CloseDialogs(Sub() AudioTrimmer.ReloadRegion())
            Assert.False(RecorderState.IsActive)
            Assert.Equal(page, GameBoard.CurrentPage)
        Finally
            RecorderState.IsActive = False
            LookupTables.RecordCount = 0
            PageRange.LastPage = 0
            TestMedia.EndLesson()
        End Try
    End Sub

    <Fact>
    Public Sub SessionRunsTheQueuedCommand()
        Dim library As String = TestMedia.WriteWave(10)
        Dim folder As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Try
            TestMedia.StartLesson(1)
            SoundAssets.Library = library
            ViewState.Folder = folder
            AudioFormat.FormatType = 1
            StorageTable.ActionId = 20
            PendingWork.HasItems = True
            MainHost.Main.Show()
            MainWindowLauncher.ShowMainWindow()
            Assert.False(PendingWork.HasItems)
            Assert.True(File.Exists(System.IO.Path.Combine(folder, System.IO.Path.GetFileName(library))))
        Finally
            StorageTable.ActionId = 0
            SoundAssets.Library = ""
            TestMedia.EndLesson()
            File.Delete(library)
            If Directory.Exists(folder) Then Directory.Delete(folder, True)
        End Try
    End Sub

    <Fact>
    Public Sub OverlayWindowShowsAndTheRefreshTimerTicksEveryTenthOfASecond()
        Dim started, nowTicks As Long
        Try
            TestMedia.StartLesson(1)
            HostState.IsDocked = True
            MediaTools.HandleOverlay(1)
            Assert.True(RefreshOverlay.Instance.Visible)
            MainHost.Main.StartTimer()
            Assert.Equal(100, ItemValues.RefreshTimer.Interval)
            GameBoard.NeedsRefresh = True
            Clock.GetTicks(started)
            Do
                Application.DoEvents()
                Clock.GetTicks(nowTicks)
            Loop While GameBoard.NeedsRefresh AndAlso nowTicks - started < 1000
            Assert.False(GameBoard.NeedsRefresh)
        Finally
            HostState.IsDocked = False
            If ItemValues.RefreshTimer IsNot Nothing Then ItemValues.RefreshTimer.Dispose()
            ItemValues.RefreshTimer = Nothing
            TestMedia.EndLesson()
        End Try
    End Sub

    <Fact>
    Public Sub ProcessFrameReleasesTheClipPlayersOnlyWhenAskedTo()
        Dim clip As String = TestMedia.WriteWave(100)
        Dim device As Integer
        Try
            TestMedia.StartLesson(1)
            VideoState.VideoPlayer = New MediaPlayerHandle
            AudioLoader.Load(clip, 3, device)
            VideoState.VideoPlayer.Handle = device
            MediaUtilities.ProcessFrame(False)
            Assert.True(AudioLoader.IsValid(device))
            MediaUtilities.ProcessFrame(True)
            Assert.Equal(Integer.MinValue, VideoState.VideoPlayer.Handle)
            Assert.False(AudioLoader.IsValid(device))
        Finally
            VideoState.VideoPlayer = Nothing
            TestMedia.EndLesson()
            File.Delete(clip)
        End Try
    End Sub

    <Fact>
    Public Sub MciErrorTextNamesTheErrorAndStopsTheDevice()
        Dim clip As String = TestMedia.WriteWave(2000)
        Dim device, result, status As Integer
        Dim message As String = Nothing
        Try
            AudioLoader.Load(clip, 1, device)
            AudioPlayer.Play(device, 1, -1, result)
            AssignmentText.Prefix = "MCI"
            CallCounter.LastCommand = "The command HHH1 failed."
            TemplateStrings.Footer = "Footer"
            MediaUtilities.SendMediaCommand(device, "play", 275, message)
            Assert.Equal("MCI 1 = The file was not found.", TemplateStrings.Assignments)
            Assert.Equal("The command play failed." & vbCrLf & "Footer", message)
            ChannelStatus.GetStatus(device, status)
            Assert.Equal(525, status)
        Finally
            AssignmentText.Prefix = ""
            CallCounter.LastCommand = Nothing
            TemplateStrings.Footer = Nothing
            AudioLoader.Close(device)
            File.Delete(clip)
        End Try
    End Sub

    <Fact>
    Public Sub TimelineCaptions()
        Try
            Assert.Equal("02:05.6", TrackTimeline.FormatTime(125678))
            GameBoard.PageCount = 5
            GameBoard.CurrentPage = 2
            Assert.Equal(" 2/5", TrackTimeline.FormatProgress())
            GameBoard.CurrentPage = 5
            Assert.Equal(" 5/5", TrackTimeline.FormatProgress())
        Finally
            GameBoard.PageCount = 0
            GameBoard.CurrentPage = 0
        End Try
    End Sub

    <Fact>
    Public Sub RowEditorInsertsDeletesAndRestoresATracksRows()
        Try
            RowClearer.ClearRow(4)
            RowNotes.Notes = New Integer() {0, 11, 12, 21, 22}
            TrackStarts.FirstRow = New Integer() {0, 1, 3}
            TrackEnds.LastRow = New Integer() {0, 2, 4}
            GameBoard.BlockRows = 2
            RangeStart.CurrentTrack = 1
            TrackTimeline.ApplyEditOperation(1)
            Assert.Equal(New Integer() {0, 21, 22}, RowNotes.Notes)
            Assert.Equal(New Integer() {0, 0, 1}, TrackStarts.FirstRow)
            Assert.Equal(New Integer() {0, 0, 2}, TrackEnds.LastRow)
            TrackTimeline.ApplyEditOperation(2)
            Assert.Equal(New Integer() {0, 21, 22, 21, 22}, RowNotes.Notes)
            Assert.Equal(New Integer() {0, 1, 3}, TrackStarts.FirstRow)
            Assert.Equal(New Integer() {0, 2, 4}, TrackEnds.LastRow)
            GameBoard.StackCells = New Boolean(2) {}
            GameBoard.StackNotes = New Integer() {0, 11, 12}
            GameBoard.StackVolumes = New Integer(2) {}
            GameBoard.StackEffects = New Integer(2) {}
            GameBoard.StackInstruments = New Integer(2) {}
            GameBoard.StackLayers = New LayerRecord(2) {}
            TrackTimeline.ApplyEditOperation(3)
            Assert.Equal(New Integer() {0, 11, 12, 21, 22}, RowNotes.Notes)
        Finally
            RowClearer.ClearRow(0)
            TrackStarts.FirstRow = Nothing
            TrackEnds.LastRow = Nothing
            GameBoard.BlockRows = 0
            RangeStart.CurrentTrack = 0
        End Try
    End Sub

    <Fact>
    Public Sub PlaylistRestartPlaysThePickedTrack()
        Dim track As String = TestMedia.WriteWave(1000)
        Dim status As Integer
        Try
            GameBoard.PlayMode = 3
            GameBoard.TransitionModes = New Integer(0) {}
            GameBoard.TrackFiles(0) = track
            MediaTools.RestartPlayback()
            Assert.Equal(track, MusicPlayer.Player.CurrentPath)
            ChannelStatus.GetStatus(MusicPlayer.Player.Handle, status)
            Assert.Equal(526, status)
            Assert.False(BusyState.IsBusy)
        Finally
            AudioLoader.Close(MusicPlayer.Player.Handle)
            MusicPlayer.Player = New MusicPlayer.TrackPlayer
            GameBoard.PlayMode = 0
            GameBoard.TransitionModes = Nothing
            GameBoard.TrackFiles(0) = Nothing
            File.Delete(track)
        End Try
    End Sub

End Class
