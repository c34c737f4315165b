''' <summary>
''' The playback wait loop of a page phase (MediaPlayerHelpers.RunPlaybackLoop).
''' </summary>
Public Class PlaybackLoopTests

    ''' <summary>
    ''' A sound entry of item 1 on the board side (phase 5), as the loader fills the table.
    ''' </summary>
    Private Shared Sub AddItemSound(ByVal path As String, ByVal side As Integer)
        Dim entry As New PieceTypes.SoundEntry With {.PageIndex = 1, .Side = side, .FilePath = path}
        SessionAudioSettings.SoundEntries = New PieceTypes.SoundEntry() {entry}
    End Sub

    <Fact>
    Public Sub SoundPhaseThatEndsGivesFour()
        ' Long enough for the loop to show a position while it plays, even on a busy machine.
        Dim sound As String = TestMedia.WriteWave(1000)
        Dim nextAction As Integer = -1
        Dim outcome As Integer
        Try
            TestMedia.StartLesson(2)
            AddItemSound(sound, 1)
            RegionHolder.CurrentRegion = 3
            PageFlags.Pending = False
            MediaPlayerHelpers.RunPlaybackLoop(1, 1, Integer.MinValue, 5, nextAction, outcome)
            Assert.Equal(4, outcome)
            Assert.InRange(MediaState.AudioPosition, 950, 1000)
            Assert.InRange(AudioMarks.ShownPosition, 1, 1000)
            Assert.True(ProgressDisplay.Tracker.Active)
            Assert.Equal(AudioMarks.ShownPosition, GameBoard.CurrentPosition)
            Assert.Equal(3, PlaybackClock.ActiveRegion)
            Assert.True(PageFlags.Pending)
            outcome = 0
            MediaPlayerHelpers.RunPlaybackLoop(1, 1, Integer.MinValue, 7, nextAction, outcome)
            Assert.Equal(4, outcome)
        Finally
            RegionHolder.CurrentRegion = 0
            PlaybackClock.ActiveRegion = 0
            PageFlags.Pending = False
            ProgressDisplay.Tracker = Nothing
            GameBoard.CurrentPosition = 0
            TestMedia.EndLesson()
            File.Delete(sound)
        End Try
    End Sub

    ''' <summary>
    ''' Runs phase 5 of item 1 on page 2 and sets the key flag from the message loop once the phase
    ''' plays (keys pressed before the loop starts are dropped).
    ''' </summary>
    Private Shared Function RunWithKey(ByVal press As Action) As Integer
        Dim nextAction As Integer = -1
        Dim outcome As Integer
        Using timer As Timer = TestMedia.After(50, press)
            GameBoard.CurrentPage = 2
            MediaPlayerHelpers.RunPlaybackLoop(2, 1, Integer.MinValue, 5, nextAction, outcome)
        End Using
        Return outcome
    End Function

    <Fact>
    Public Sub KeysEndThePhase()
        Dim sound As String = TestMedia.WriteWave(5000)
        Try
            TestMedia.StartLesson(3)
            AddItemSound(sound, 1)
            Assert.Equal(3, RunWithKey(Sub()
                                           ExitState.ExitRequested = True
                                           PointerLayout.NextClicked = True
                                       End Sub))
            Assert.Equal(2, GameBoard.CurrentPage)
            Assert.Equal(1, RunWithKey(Sub() PointerLayout.NextClicked = True))
            Assert.Equal(3, GameBoard.CurrentPage)
            Assert.Equal(1, RunWithKey(Sub() EncodingOptions.JumpBack = True))
            Assert.Equal(1, GameBoard.CurrentPage)
            Assert.Equal(2, RunWithKey(Sub() FrameIndex.StopRequested = True))
            Assert.Equal(2, GameBoard.CurrentPage)
            Assert.False(LookupTables.HasIndex)
            Assert.Equal(1, RunWithKey(Sub() CancelState.Cancelled = True))
            Assert.Equal(2, GameBoard.CurrentPage)
            ' A hold ends the phase once the hold input is up; a lock stays on the page.
            Assert.Equal(1, RunWithKey(Sub() HoldState.HoldRequested = True))
            Assert.Equal(1, RunWithKey(Sub() AppLimits.IsLocked = True))
            Assert.Equal(2, GameBoard.CurrentPage)
        Finally
            AppLimits.IsLocked = False
            TestMedia.EndLesson()
            File.Delete(sound)
        End Try
    End Sub

    <Fact>
    Public Sub PausedTimeIsNotCountedAndTheSoundGoesOn()
        Dim sound As String = TestMedia.WriteWave(300)
        Dim nextAction As Integer = -1
        Dim outcome As Integer
        Dim started, ended As Long
        Dim begun As Long
        Dim pause As New Timer With {.Interval = 50}
        Dim goOn As Timer = Nothing
        Try
            TestMedia.StartLesson(1)
            AddItemSound(sound, 1)
            ' The pause is taken once a pass of the loop has noted its time, and lasts 550 ms from
            ' then, however late the timers come.
            AddHandler pause.Tick, Sub()
                                       If PlaybackClock.LastTicks < begun Then Return
                                       pause.Stop()
                                       PauseState.Paused = True
                                       AudioTrimmer.SendCommand(1, AudioDevice.Target, Integer.MinValue)
                                       goOn = TestMedia.After(550, Sub()
                                                                         PauseState.Paused = False
                                                                         SessionDefaults.AutoAdvance = True
                                                                     End Sub)
                                   End Sub
            HighResTimer.QueryCounter(begun)
            pause.Start()
            Clock.GetTicks(started)
            MediaPlayerHelpers.RunPlaybackLoop(1, 1, Integer.MinValue, 5, nextAction, outcome)
            Clock.GetTicks(ended)
            Assert.Equal(4, outcome)
            Assert.InRange(ended - started, 750, 3000)
            Assert.False(SessionDefaults.AutoAdvance)
        Finally
            pause.Dispose()
            If goOn IsNot Nothing Then goOn.Dispose()
            TestMedia.EndLesson()
            File.Delete(sound)
        End Try
    End Sub

    <Fact>
    Public Sub PicturePhaseEndsAfterThePageDurationAndClipPhaseWhenTheClipEnds()
        Dim clip As String = TestMedia.WriteWave(200)
        Dim nextAction As Integer = -1
        Dim outcome As Integer
        Dim started, ended As Long
        Try
            TestMedia.StartLesson(1)
            ImageData.Images = New PieceTypes.EntryRecord() {New PieceTypes.EntryRecord, New PieceTypes.EntryRecord With {.Number = 1, .PictureFile = "missing.png"}}
            VideoData.Videos = New PieceTypes.EntryRecord() {New PieceTypes.EntryRecord With {.Number = 1, .FilePath = clip}}
            PageControl.PageDuration = 300
            Clock.GetTicks(started)
            MediaPlayerHelpers.RunPlaybackLoop(1, 1, Integer.MinValue, 9, nextAction, outcome)
            Clock.GetTicks(ended)
            Assert.Equal(4, outcome)
            Assert.InRange(ended - started, 280, 3000)
            Assert.Equal(1, StateMap.CurrentImage)
            outcome = 0
            MediaPlayerHelpers.RunPlaybackLoop(1, 1, Integer.MinValue, 11, nextAction, outcome)
            Assert.Equal(4, outcome)
            Assert.InRange(FrameCounter.CurrentFrame, 150, 200)
            Assert.Equal(VideoSettings.ShownFrame, GameBoard.CurrentPosition)
        Finally
            ProgressDisplay.Tracker = Nothing
            GameBoard.CurrentPosition = 0
            TestMedia.EndLesson()
            File.Delete(clip)
        End Try
    End Sub

    <Fact>
    Public Sub PhaseWithoutMediaOrAfterAMoveEndsAtOnce()
        Dim sound As String = TestMedia.WriteWave(5000)
        Dim nextAction As Integer = -1
        Dim outcome As Integer
        Try
            TestMedia.StartLesson(1)
            MediaPlayerHelpers.RunPlaybackLoop(1, 1, Integer.MinValue, 5, nextAction, outcome)
            Assert.Equal(4, outcome)
            AddItemSound(sound, 1)
            nextAction = 1
            outcome = 0
            MediaPlayerHelpers.RunPlaybackLoop(1, 1, Integer.MinValue, 5, nextAction, outcome)
            Assert.Equal(4, outcome)
            Assert.False(AudioLoader.IsValid(AudioDevice.Target))
        Finally
            TestMedia.EndLesson()
            File.Delete(sound)
        End Try
    End Sub

End Class
