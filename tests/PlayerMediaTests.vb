''' <summary>
''' The player window's media: the four player slots, the timed play-through, sound samples, the
''' overlay fade, drawing and reset, and the remote pointer link.
''' </summary>
Public Class PlayerMediaTests
    Implements IDisposable

    ''' <summary>
    ''' Each test closes the windows the start made.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        TestMedia.CloseWindows()
    End Sub

    ''' <summary>
    ''' A WAV file whose header gives it the length in seconds (1000 bytes a second, no samples).
    ''' </summary>
    Private Shared Function WriteWave(ByVal seconds As Integer) As String
        Dim path As String = IO.Path.GetTempFileName()
        TestMedia.WriteWaveFile(path, 1000, 8, seconds * 1000, 0)
        Return path
    End Function

    <Fact>
    Public Sub SlotPlayersPlayPauseAndSeekWithinTheirLimits()
        Dim player As AudioPlayerForm = TestMedia.CreatePlayer()
        Dim wave As String = WriteWave(20)
        PlaybackOptions.AutoShow = True
        Try
            player.Players(1).URL = wave
            Assert.True(player.HasStartedPlaying(1))
            Assert.True(player.Viewers(1).IsActive)
            Assert.False(player.HasStartedPlaying(2))
            player.PauseMedia(1)
            player.StepSizes(1) = 1
            player.MinPositions(1) = 2
            player.MaxPositions(1) = 8
            player.MoveSelection(1, 100)
            Assert.Equal(8.0, player.Players(1).Ctlcontrols.currentPosition)
            Assert.Equal(WMPLib.WMPPlayState.wmppsPaused, player.Players(1).playState)
            player.MoveSelection(1, -100)
            Assert.Equal(2.0, player.Players(1).Ctlcontrols.currentPosition)
            player.PlayTrack(1, False)
            Assert.Equal(WMPLib.WMPPlayState.wmppsPlaying, player.Players(1).playState)
            Assert.False(player.HasStoppedPlaying(1))
            player.Players(1).Ctlcontrols.stop()
            Assert.True(player.HasStoppedPlaying(1))
            ' A file that cannot be read is tagged with its name.
            player.MediaPlayer.URL = IO.Path.Combine(IO.Path.GetTempPath(), "no such clip.wav")
            Assert.EndsWith("MediaError / AxWmp5 / no such clip.wav", TemplateStrings.CurrentTag)
        Finally
            PlaybackOptions.AutoShow = False
            File.Delete(wave)
        End Try
    End Sub

    <Fact>
    Public Sub SlotsAreReadyWhenTheirVideosStartedOrAfterTheTimeout()
        Dim player As AudioPlayerForm = TestMedia.CreatePlayer()
        GameBoard.VideoSlots = New Integer() {-1, 3, -1, -1, -1}
        Try
            player.TrackEnabled(1) = True
            Clock.GetTicks(player.MediaStartTicks)
            player.UpdateReadyState()
            Assert.False(PlaybackState.Ready)
            player.MediaStartTicks -= 501
            player.UpdateReadyState()
            Assert.True(PlaybackState.Ready)
            Clock.GetTicks(player.MediaStartTicks)
            player.HasStartedPlaying(1) = True
            player.UpdateReadyState()
            Assert.True(PlaybackState.Ready)
            ' The restart hides and restarts the active videos from one start tick.
            player.Viewers(1).SetDone(True)
            player.ResetVideos()
            Assert.True(player.Viewers(1).IsActive)
            Assert.False(player.Viewers(1).IsDone)
            Assert.False(player.Viewers(2).IsActive)
        Finally
            GameBoard.VideoSlots = New Integer(4) {}
            PlaybackState.Ready = False
        End Try
    End Sub

    <Fact>
    Public Sub PagePlayStepsThePlayerAndTheTimerUpdatesTheScreenWhenNothingPlays()
        Dim player As AudioPlayerForm = TestMedia.CreatePlayer()
        Dim wave As String = WriteWave(20)
        PageTable.Entries = New PageTable.Entry(0) {}
        PageTable.Entries(0).Kind = 1
        Try
            player.Players(1).URL = wave
            player.PauseMedia(1)
            player.StepSizes(1) = 1
            player.MaxPositions(1) = 20
            player.Viewers(1).SetActive(True)
            player.PlayPage(1, 0, 3)
            Assert.False(player.IsPlaying)
            Assert.Equal(3.0, player.Players(1).Ctlcontrols.currentPosition, 1)
            Assert.Equal(3.0, GameBoard.CurrentPosition, 1)
            ' While the page's player plays, the timer leaves the screen alone.
            player.PageTexts(1) = "first line"
            player.MediaPlayer.URL = wave
            player.OnTimerTick(player.PlayTimer, EventArgs.Empty)
            Assert.Equal("", player.InfoBox.Text)
            player.MediaPlayer.Ctlcontrols.stop()
            player.OnTimerTick(player.PlayTimer, EventArgs.Empty)
            Assert.Equal("first line", player.InfoBox.Text)
            ' Outside page mode the sound channels decide; none is open here. Starting them starts
            ' the timer.
            GameBoard.SoundIndices = New Integer() {0, -1, -1, -1, -1, -1}
            ModelInitializer.ProcessIndices(Nothing)
            Assert.True(player.PlayTimer.Enabled)
            Assert.False(player.IsMixing())
            GameBoard.Mode = 1
            player.PageTexts(1) = "second line"
            player.OnTimerTick(player.PlayTimer, EventArgs.Empty)
            Assert.Equal("second line", player.InfoBox.Text)
        Finally
            GameBoard.Mode = 0
            GameBoard.CurrentPosition = 0
            PageTable.Entries = New PageTable.Entry(0) {}
            GameBoard.SoundIndices = New Integer(5) {}
            File.Delete(wave)
        End Try
    End Sub

    <Fact>
    Public Sub SamplesThatCannotBeReadLeaveNoHandleAndReleaseDeletesTheTempFile()
        Dim player As AudioPlayerForm = TestMedia.CreatePlayer()
        Dim temp As String = IO.Path.GetTempFileName()
        Try
            player.LyricsText = MediaUtilities.BuildIdentifier()
            Assert.Equal("wrong1", player.LyricsText)
            player.PlaySound()
            Assert.Equal(Integer.MinValue, Unused.Handle)
            Dim done As Boolean
            player.CheckStatus(done)
            Assert.True(done)
            LookupTables.SlideSoundHandle = Integer.MinValue
            player.ShowPage(IO.Path.Combine(IO.Path.GetTempPath(), "no such sample.ogg"), 1)
            Assert.Equal(Integer.MinValue, LookupTables.SlideSoundHandle)
            LookupTables.SlideSoundHandle = 0
            TempFiles.CurrentPath = temp
            player.ReleaseSample()
            Assert.False(File.Exists(temp))
            Assert.Equal("", TempFiles.CurrentPath)
            ' The reset ends the start-up sound: handle and temp file go.
            File.WriteAllText(temp, "")
            Unused.Handle = 3
            LineCounters.CurrentFile = temp
            player.ResetBoard()
            Assert.Equal(Integer.MinValue, Unused.Handle)
            Assert.False(File.Exists(temp))
            Assert.Equal("", LineCounters.CurrentFile)
            ' The page's sound takes the place of the one before and is timed from its start.
            player.MediaStartTicks = 0
            Unused.Handle = 4
            player.StartSound(1)
            Assert.Equal(Integer.MinValue, Unused.Handle)
            Dim position As Long
            player.GetSoundPosition(position)
            Assert.NotEqual(0L, position)
        Finally
            Unused.Handle = Integer.MinValue
            LookupTables.SlideSoundHandle = Integer.MinValue
            TempFiles.CurrentPath = ""
            If File.Exists(temp) Then File.Delete(temp)
        End Try
    End Sub

    <Fact>
    Public Sub OverlayFadesInAndHidesAfterTheDelayAndTheFlipTimerTurnsOnce()
        Dim player As AudioPlayerForm = TestMedia.CreatePlayer()
        Dim started, ended As Long
        ' The board's one empty layer, as the loader leaves it; showing the page reads it.
        LayerTable.Layers = New LayerRecord(0) {}
        LayerTable.Layers(0).TypeIds = New Integer(80) {}
        LayerTable.Layers(0).SubIds = New Integer(80) {}
        GameBoard.CurrentLayer = 0
        RegionLayout.GrowPageArrays(2)
        GameBoard.PageCount = 2
        GameBoard.ActivePage = 1
        GameBoard.RegionCount = 0
        AcquireMode.IsActive = True
        EditState.IsEditing = True
        GridMode.IsActive = True
        player.FocusedControl = player.InputBox
        Try
            ' Enter in the acquire mode's grid shows the page: the overlay fades in over the
            ' player for a quarter of a second.
            Assert.False(RefreshOverlay.Instance.Visible)
            Clock.GetTicks(started)
            player.GetType().GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(player, New Object() {New KeyEventArgs(Keys.Return)})
            Clock.GetTicks(ended)
            Assert.InRange(ended - started, 250, 2000)
            Assert.True(RefreshOverlay.Instance.Visible)
            Assert.Equal(1.0, RefreshOverlay.Instance.Opacity, 2)
            Assert.Equal(player.RectangleToScreen(player.ClientRectangle), RefreshOverlay.Instance.Bounds)
            Assert.True(player.HideTimer.Enabled)
            ' The overlay stays while the pointer was over the frame areas lately ...
            player.OnHideTimerTick(player.HideTimer, EventArgs.Empty)
            Assert.True(RefreshOverlay.Instance.Visible)
            ' ... and hides once it has been away for the delay.
            player.StartTicks -= AudioPlayerForm.HideDelay
            player.OnHideTimerTick(player.HideTimer, EventArgs.Empty)
            Assert.False(RefreshOverlay.Instance.Visible)
            Assert.False(player.HideTimer.Enabled)
            ' The fade into the next track fades the overlay in and hides it after the delay.
            player.BeginFade()
            Assert.True(RefreshOverlay.Instance.Visible)
            Assert.True(player.HideTimer.Enabled)
            player.RequestFlip(player.PageLabels(1), EventArgs.Empty)
            Assert.NotNull(player.AnimationTimer)
            player.AnimationTimer_Tick(player.AnimationTimer, EventArgs.Empty)
            Assert.Null(player.AnimationTimer)
            Assert.Equal(2, GameBoard.ActivePage)
        Finally
            AcquireMode.IsActive = False
            EditState.IsEditing = False
            GridMode.IsActive = False
            RefreshOverlay.Instance.Dispose()
            RefreshOverlay.Instance = Nothing
            RegionLayout.GrowPageArrays(0)
            GameBoard.PageCount = 0
            GameBoard.ActivePage = 0
            GameBoard.CurrentPage = 0
            LayerTable.Layers = New LayerRecord() {New LayerRecord With {.TypeIds = New Integer(80) {}, .SubIds = New Integer(80) {}}}
        End Try
    End Sub

    <Fact>
    Public Sub ResetClearsTextsAndSoundAndTheSpecialLayerSwapsColourSets()
        Dim player As AudioPlayerForm = TestMedia.CreatePlayer()
        GameBoard.ColorCount = 6
        GameBoard.Colors = Enumerable.Repeat(Color.Red, 8).ToArray()
        GameBoard.Shades = Enumerable.Repeat(Color.Red, 8).ToArray()
        GameBoard.SavedColorsA = New Color(7) {}
        GameBoard.SavedShadesA = New Color(7) {}
        GameBoard.SavedColorsB = Enumerable.Repeat(Color.Blue, 8).ToArray()
        GameBoard.SavedShadesB = Enumerable.Repeat(Color.Blue, 8).ToArray()
        GameBoard.RegionIndex = 0
        GameBoard.Regions = New Region() {New Region(New Rectangle(0, 0, 10, 10))}
        GameBoard.RegionKinds = New Integer(0) {}
        GameBoard.SpecialLayer = 2
        GameBoard.CurrentLayer = 1
        Try
            player.PageTexts(1) = "text"
            player.LyricsText = "sound"
            GameBoard.NeedsRedraw = True
            player.ClearAndRedraw(True, False, True, True)
            Assert.Equal("", player.PageTexts(1))
            Assert.Equal("", player.LyricsText)
            Assert.False(GameBoard.NeedsRedraw)
            ' Each layer has one entry in every group of five: layer 2's, the second, takes the
            ' colour of layer 1's.
            player.SetLayer(2)
            Assert.Equal(Color.Blue, GameBoard.Colors(1))
            Assert.Equal(Color.Blue, GameBoard.Colors(6))
            Assert.Equal(Color.Blue, GameBoard.Colors(2))
            Assert.Equal(Color.Red, GameBoard.Colors(3))
            Assert.Equal(Color.Red, GameBoard.SavedColorsA(1))
            GameBoard.Colors(1) = Color.Green
            GameBoard.Colors(2) = Color.White
            player.SetLayer(1)
            Assert.Equal(Color.Green, GameBoard.SavedColorsB(1))
            Assert.Equal(Color.White, GameBoard.Colors(1))
        Finally
            GameBoard.ColorCount = 0
            GameBoard.CurrentLayer = 0
            GameBoard.SpecialLayer = 0
            GameBoard.Regions = Nothing
            GameBoard.RegionKinds = Nothing
        End Try
    End Sub

    <Fact>
    Public Sub BoardCanvasShowsThePaintedBoard()
        Dim player As AudioPlayerForm = TestMedia.CreatePlayer()
        GameBoard.BackBuffer = New Bitmap(20, 20)
        Try
            Using g As Graphics = Graphics.FromImage(GameBoard.BackBuffer)
                g.Clear(Color.Red)
            End Using
            Using image As New Bitmap(20, 20), g As Graphics = Graphics.FromImage(image)
                player.BoardCanvas.GetType().GetMethod("OnPaint", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(player.BoardCanvas, New Object() {New PaintEventArgs(g, New Rectangle(0, 0, 20, 20))})
                Assert.Equal(Color.Red.ToArgb(), image.GetPixel(5, 5).ToArgb())
            End Using
        Finally
            GameBoard.BackBuffer.Dispose()
            GameBoard.BackBuffer = Nothing
        End Try
    End Sub

    <Fact>
    Public Sub ProgressBarIsDrawnInTheTimedModes()
        Dim player As AudioPlayerForm = TestMedia.CreatePlayer()
        player.PaintPanel.Size = New Size(100, 10)
        StateMap.MaxValue = 10
        GameBoard.StartPosition = 0
        GameBoard.CurrentPosition = 5
        Try
            Using image As New Bitmap(100, 10), g As Graphics = Graphics.FromImage(image)
                g.Clear(Color.White)
                player.DrawBoard(g)
                Assert.Equal(Color.White.ToArgb(), image.GetPixel(10, 5).ToArgb())
                AcquireMode.IsActive = True
                player.DrawBoard(g)
                Assert.NotEqual(image.GetPixel(90, 5).ToArgb(), image.GetPixel(10, 5).ToArgb())
            End Using
        Finally
            AcquireMode.IsActive = False
            GameBoard.CurrentPosition = 0
        End Try
    End Sub

    <Fact>
    Public Sub PointerPositionAndCursorGoToTheRemoteClientWhenOneExists()
        Dim player As AudioPlayerForm = TestMedia.CreatePlayer()
        Try
            player.RestoreCursor(True)
            RemoteLink.Client = New RemoteClient
            player.SendPosition(5, 6)
            Dim sent As RemoteClient.Command = RemoteLink.Client.Sent.Dequeue()
            Assert.Equal(9, sent.Code)
            Assert.Equal(New Point(5, 6), New Point(sent.X, sent.Y))
            Assert.Equal(RemoteCommands.Channel.Primary, sent.Channel)
            Assert.Equal(New Point(5, 6), New Point(player.RemoteX, player.RemoteY))
            player.RestoreCursor(True)
            Assert.True(RemoteLink.Client.CursorShown)
        Finally
            RemoteLink.Client = Nothing
        End Try
    End Sub

End Class
