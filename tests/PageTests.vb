''' <summary>
''' Playing a page (General.RunPage): its media, the keys during the page, and its result codes.
''' </summary>
Public Class PageTests
    Implements IDisposable

    ''' <summary>
    ''' The long sound of page 2 that RunPageTwo plays.
    ''' </summary>
    Private ReadOnly PageTwo() As String = {"", TestMedia.WriteWave(5000)}

    Public Sub Dispose() Implements IDisposable.Dispose
        File.Delete(PageTwo(1))
    End Sub

    <Fact>
    Public Sub PageWithSoundThatEndsGivesFour()
        Dim sound As String = TestMedia.WriteWave(300)
        Dim result As Integer
        Dim started, ended As Long
        Try
            TestMedia.StartLesson(2, New String() {sound})
            Clock.GetTicks(started)
            General.RunPage(1, 1, 0, -1, result)
            Clock.GetTicks(ended)
            Assert.Equal(4, result)
            Assert.InRange(ended - started, 250, 3000)
            Assert.False(SoundState.Active)
            Assert.False(AudioLoader.IsValid(Unused.Handle))
        Finally
            TestMedia.EndLesson()
            File.Delete(sound)
        End Try
    End Sub

    <Fact>
    Public Sub PageWithNothingToPlayGivesFourAtOnce()
        Dim result As Integer
        Try
            TestMedia.StartLesson(2, New String() {"", "x.wav"})
            General.RunPage(1, 1, 0, -1, result)
            Assert.Equal(4, result)
            result = 0
            General.RunPage(2, 2, 0, 3, result)
            Assert.Equal(4, result)
        Finally
            TestMedia.EndLesson()
        End Try
    End Sub

    ''' <summary>
    ''' Runs page 2 of a lesson of 4 pages whose page 2 has a long sound (PageTwo), with the given
    ''' key flags set before the page starts; gives the result.
    ''' </summary>
    Private Shared Function RunPageTwo(ByVal press As Action) As Integer
        Dim result As Integer
        GameBoard.CurrentPage = 2
        press()
        General.RunPage(2, 2, 0, -1, result)
        InputBuffer.Clear(2)
        Return result
    End Function

    <Fact>
    Public Sub KeysMoveAsTheyAsk()
        Try
            TestMedia.StartLesson(4, PageTwo)
            Assert.Equal(1, RunPageTwo(Sub() QuitKey.Pressed = True))
            Assert.Equal(2, GameBoard.CurrentPage)
            Assert.Equal(2, RunPageTwo(Sub() FrameIndex.ReplayRequested = True))
            Assert.Equal(2, GameBoard.CurrentPage)
            Assert.False(LookupTables.HasIndex)
            Assert.Equal(1, RunPageTwo(Sub() AppLimits.IsLocked = True))
            Assert.Equal(2, GameBoard.CurrentPage)
        Finally
            AppLimits.IsLocked = False
            TestMedia.EndLesson()
        End Try
    End Sub

    <Fact>
    Public Sub F1ShowsTheHelpAndThePageWaitsUntilItCloses()
        Dim sound As String = TestMedia.WriteWave(5000)
        Dim tour As New PageViewerForm()
        Dim look As Timer = Nothing
        Dim shown As Boolean
        Try
            TestMedia.StartLesson(2, New String() {sound})
            ' The tour as the language step leaves it; F1 shows it, it closes later, Escape ends.
            ElapsedSeconds.PageViewer = tour
            RemoveHandler tour.Load, AddressOf tour.HandleLoad
            ' Once the page plays F1; once the help shows it closes; once the page plays again Escape.
            Dim stage As Integer = 0
            look = New Timer With {.Interval = 50}
            AddHandler look.Tick, Sub()
                                      If stage = 0 AndAlso SoundState.Active Then
                                          TestMedia.Press(Keys.F1)
                                          stage = 1
                                      ElseIf stage = 1 AndAlso tour.Visible Then
                                          shown = Not SoundState.Active
                                          tour.Close()
                                          stage = 2
                                      ElseIf stage = 2 AndAlso SoundState.Active Then
                                          TestMedia.Press(Keys.Escape)
                                          stage = 3
                                      End If
                                  End Sub
            look.Start()
            StartUp.StartProgram()
            Assert.Equal(3, stage)
            Assert.True(shown)
            Assert.Equal(1, GameBoard.CurrentPage)
            Assert.False(HelpKey.Pressed)
        Finally
            If look IsNot Nothing Then look.Dispose()
            tour.Dispose()
            ElapsedSeconds.PageViewer = Nothing
            TestMedia.EndLesson()
            File.Delete(sound)
        End Try
    End Sub

    <Fact>
    Public Sub ResizedWindowIsLaidOutOnce()
        Try
            TestMedia.StartLesson(4, PageTwo)
            ' Escape ends the page once a pass of its loop has laid the window out.
            Using timer As New Timer With {.Interval = 50}
                AddHandler timer.Tick, Sub() If ClipLimits.LastWidth = 640 Then NavState.EscapePressed = True
                timer.Start()
                Assert.Equal(3, RunPageTwo(Sub() StateMap.CurrentWidth = 640))
            End Using
            Assert.Equal(640, ClipLimits.LastWidth)
        Finally
            StateMap.CurrentWidth = 0
            ClipLimits.LastWidth = 0
            TestMedia.EndLesson()
        End Try
    End Sub

    <Fact>
    Public Sub VideoThatEndsAfterItsOpeningClipEndsThePage()
        Dim clip As String = TestMedia.WriteWave(200)
        Dim result As Integer
        Dim started, ended As Long
        Try
            ' The page's frame plays its clip once, and is not looped.
            TestMedia.StartLesson(1)
            VideoData.Videos = New PieceTypes.EntryRecord() {New PieceTypes.EntryRecord With {.Number = 1, .FilePath = clip}}
            GameBoard.VideoOpening = True
            GameBoard.VideoStatus = -1
            Clock.GetTicks(started)
            General.RunPage(1, 1, 0, -1, result)
            Clock.GetTicks(ended)
            Assert.Equal(4, result)
            Assert.InRange(ended - started, 350, 3000)
            Assert.Equal(3, GameBoard.VideoPhase)
            Assert.False(AudioLoader.IsValid(VideoSettings.MediaHandle))
        Finally
            TestMedia.EndLesson()
            File.Delete(clip)
        End Try
    End Sub

    <Fact>
    Public Sub PendingStopHoldsHalfASecondAndGivesFour()
        Dim result As Integer
        Dim started, ended As Long
        Try
            TestMedia.StartLesson(4, PageTwo)
            CryptoSettings2.RedrawPending = True
            ColorDefaults.PendingAction = 5
            Clock.GetTicks(started)
            result = RunPageTwo(Sub()
                                End Sub)
            Clock.GetTicks(ended)
            Assert.Equal(4, result)
            Assert.InRange(ended - started, 500, 3000)
            Assert.False(SoundState.Active)
            Assert.False(CryptoSettings2.RedrawPending)
        Finally
            ColorDefaults.PendingAction = -1
            TestMedia.EndLesson()
        End Try
    End Sub

    <Fact>
    Public Sub AutoAdvanceEndsThePageAfterItsDuration()
        Dim started, ended As Long
        Try
            TestMedia.StartLesson(4, PageTwo)
            ' The page's frame lasts from 100 to 900 ms.
            SessionDefaults.AutoAdvance = True
            GameBoard.LastTick = 0
            Clock.GetTicks(started)
            Assert.Equal(4, RunPageTwo(Sub()
                                       End Sub))
            Clock.GetTicks(ended)
            Assert.InRange(ended - started, 780, 3000)
        Finally
            GameBoard.LastTick = 0
            TestMedia.EndLesson()
        End Try
    End Sub

    <Fact>
    Public Sub LoopingSoundStartsAgainUntilThePageIsLeft()
        Dim sound As String = TestMedia.WriteWave(100)
        Dim look As New Timer With {.Interval = 50}
        Try
            TestMedia.StartLesson(1, New String() {sound})
            SoundLoop.Enabled = True
            GameBoard.SoundLooped = False
            ' Escape once the sound has started again, or after 5 s.
            Dim waited As Integer = 0
            AddHandler look.Tick, Sub()
                                      waited += 50
                                      If GameBoard.SoundLooped OrElse waited >= 5000 Then
                                          look.Stop()
                                          TestMedia.Press(Keys.Escape)
                                      End If
                                  End Sub
            look.Start()
            StartUp.StartProgram()
            Assert.True(GameBoard.SoundLooped)
            Assert.False(PlaybackState.IsRunning)
        Finally
            look.Dispose()
            SoundLoop.Enabled = False
            GameBoard.SoundLooped = False
            TestMedia.EndLesson()
            File.Delete(sound)
        End Try
    End Sub

    <Fact>
    Public Sub ShowPageOpensTheHitPageWithItsTitleAndTurnsIt()
        Try
            TestMedia.StartLesson(3)
            PageRenderer.ShowPage(1, 40, 30, 2, "Two", True)
            Assert.Equal(2, GameBoard.ActivePage)
            Assert.Equal(2, GameBoard.CurrentPage)
            Assert.Equal("Two", FormRegistry.PlayerForm.InfoBox.Text)
            Assert.True(RefreshOverlay.Instance.Visible)
            RefreshOverlay.Instance.Visible = False
            ' Nothing hit: the page stays, without a turn.
            PageRenderer.ShowPage(1, 0, 0, -1, "", False)
            Assert.Equal(2, GameBoard.ActivePage)
            Assert.Equal("", FormRegistry.PlayerForm.InfoBox.Text)
            Assert.False(RefreshOverlay.Instance.Visible)
        Finally
            GameBoard.ActivePage = 0
            TestMedia.EndLesson()
        End Try
    End Sub

End Class
