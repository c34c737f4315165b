Imports System.Reflection

''' <summary>
''' The player window's buttons during a page: they set the flags the page, phase and session
''' loops act on.
''' </summary>
Public Class PlayerButtonTests

    Friend Shared Sub Click(ByVal button As Button)
        GetType(Button).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(button, New Object() {EventArgs.Empty})
    End Sub

    <Fact>
    Public Sub NextBackAndExitMoveOrEndThePage()
        Dim sound As String = TestMedia.WriteWave(5000)
        Dim result, outcome As Integer
        Dim nextAction As Integer = -1
        Try
            TestMedia.StartLesson(3, New String() {sound})
            Dim player As AudioPlayerForm = FormRegistry.PlayerForm
            Using timer As Timer = TestMedia.After(100, Sub() Click(player.NextButton))
                General.RunPage(1, 1, 0, -1, result)
            End Using
            Assert.Equal(1, result)
            Assert.Equal(2, GameBoard.CurrentPage)
            InputBuffer.Clear(2)
            SessionAudioSettings.SoundEntries = {New PieceTypes.SoundEntry With {.PageIndex = 2, .Side = 1, .FilePath = sound}}
            Using timer As Timer = TestMedia.After(100, Sub() Click(player.BackButton))
                MediaPlayerHelpers.RunPlaybackLoop(2, 2, Integer.MinValue, 5, nextAction, outcome)
            End Using
            Assert.Equal(1, outcome)
            Assert.Equal(1, GameBoard.CurrentPage)
            InputBuffer.Clear(2)
            ' Exit during the session's first page ends playback on that page.
            Using timer As Timer = TestMedia.After(100, Sub() Click(player.ExitButton))
                StartUp.StartProgram()
            End Using
            Assert.False(PlaybackState.IsRunning)
            Assert.Equal(1, GameBoard.CurrentPage)
            Assert.False(QuitKey.Pressed)
        Finally
            TestMedia.EndLesson()
            File.Delete(sound)
        End Try
    End Sub

    <Fact>
    Public Sub StopHoldsThePageSoundAndPlayResumesIt()
        Dim sound As String = TestMedia.WriteWave(3000)
        Dim result, held, resumed As Integer
        Try
            TestMedia.StartLesson(2, New String() {sound})
            Dim player As AudioPlayerForm = FormRegistry.PlayerForm
            Using pause As Timer = TestMedia.After(100, Sub() Click(player.StopButton)),
                  goOn As Timer = TestMedia.After(300, Sub()
                                                          ChannelStatus.GetStatus(Unused.Handle, held)
                                                          Click(player.PlayButton)
                                                      End Sub),
                  check As Timer = TestMedia.After(500, Sub()
                                                           ChannelStatus.GetStatus(Unused.Handle, resumed)
                                                           Click(player.NextButton)
                                                       End Sub)
                General.RunPage(1, 1, 0, -1, result)
            End Using
            Assert.Equal(529, held)
            Assert.Equal(526, resumed)
            Assert.Equal(1, result)
        Finally
            TestMedia.EndLesson()
            File.Delete(sound)
        End Try
    End Sub

    <Fact>
    Public Sub InStepModeTheStepButtonEndsThePage()
        Dim sound As String = TestMedia.WriteWave(200)
        Dim result As Integer
        Dim started, ended As Long
        Try
            TestMedia.StartLesson(2, New String() {sound})
            Dim player As AudioPlayerForm = FormRegistry.PlayerForm
            GameBoard.StepMode = True
            ' The page stays after its sound until the step button is clicked.
            Clock.GetTicks(started)
            Using stepTimer As Timer = TestMedia.After(600, Sub() Click(player.SingleButton)), guard As Timer = TestMedia.After(4000, Sub() NavState.EscapePressed = True)
                General.RunPage(1, 1, 0, -1, result)
            End Using
            Clock.GetTicks(ended)
            Assert.Equal(4, result)
            Assert.InRange(ended - started, 550, 3000)
            Assert.False(LineBuffer.StepPressed)
        Finally
            TestMedia.EndLesson()
            File.Delete(sound)
        End Try
    End Sub

    <Fact>
    Public Sub StopThenPlayPausesAndResumesThePhase()
        Dim sound As String = TestMedia.WriteWave(300)
        Dim nextAction As Integer = -1
        Dim outcome As Integer
        Dim started, ended As Long
        Dim whilePaused As Boolean() = Nothing
        Dim pause As Timer = Nothing
        Dim key As Timer = Nothing
        Dim goOn As Timer = Nothing
        Dim guard As Timer = Nothing
        Try
            TestMedia.StartLesson(1)
            Dim player As AudioPlayerForm = FormRegistry.PlayerForm
            ToolbarState.SetState(2)
            SessionAudioSettings.SoundEntries = {New PieceTypes.SoundEntry With {.PageIndex = 1, .Side = 1, .FilePath = sound}}
            pause = TestMedia.After(50, Sub() Click(player.StopButton))
            key = TestMedia.After(200, Sub()
                                            whilePaused = {GraphicsState2.IsPaused, player.PlayButton.Enabled, player.StopButton.Enabled}
                                            player.GetType().GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(player, New Object() {New KeyEventArgs(Keys.A)})
                                        End Sub)
            goOn = TestMedia.After(600, Sub() Click(player.PlayButton))
            guard = TestMedia.After(4000, Sub() PauseState.Paused = False)
            ' Opening the item left the wait cursor; the phase gives the board's cursor back.
            CursorManager.SetCursor(17)
            Clock.GetTicks(started)
            MediaPlayerHelpers.RunPlaybackLoop(1, 1, Integer.MinValue, 5, nextAction, outcome)
            Clock.GetTicks(ended)
            Assert.Equal(4, outcome)
            Assert.Same(Cursors.Default, System.Windows.Forms.Cursor.Current)
            Assert.InRange(ended - started, 550, 3000)
            Assert.Equal(New Boolean() {True, True, False}, whilePaused)
            Assert.True(GameBoard.KeyPressed)
            Assert.False(GraphicsState2.IsPaused)
            Assert.False(player.PlayButton.Enabled)
            Assert.True(player.StopButton.Enabled)
        Finally
            If pause IsNot Nothing Then pause.Dispose()
            If key IsNot Nothing Then key.Dispose()
            If goOn IsNot Nothing Then goOn.Dispose()
            If guard IsNot Nothing Then guard.Dispose()
            GraphicsState2.IsPaused = False
            GameBoard.KeyPressed = False
            ToolbarState.State = 0
            TestMedia.EndLesson()
            File.Delete(sound)
        End Try
    End Sub

End Class
