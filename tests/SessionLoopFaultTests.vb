''' <summary>
''' The session and page loops (MainWindowLauncher.ShowMainWindow, MediaTools.ShowTags,
''' General.RunPage) as a user drives them: a page's time, the options and print requests, and
''' the work the player's tools queue.
''' </summary>
Public Class SessionLoopFaultTests

    <Fact>
    Public Sub APageWithNoSoundLastsItsFramesTime()
        Dim sound As String = TestMedia.WriteWave(200)
        Dim firstPage, secondPage As Long
        Try
            ' Two pages as the loader leaves them, each frame 800 ms long: the first with no sound.
            TestMedia.StartLesson(2, New String() {"", sound})
            Using look As New Timer With {.Interval = 10}
                AddHandler look.Tick, Sub()
                                          If firstPage = 0 AndAlso FormRegistry.PlayerForm.Visible Then Clock.GetTicks(firstPage)
                                          If secondPage = 0 AndAlso SoundState.Active Then Clock.GetTicks(secondPage)
                                      End Sub
                look.Start()
                StartUp.StartProgram()
            End Using
            Assert.InRange(secondPage - firstPage, 700, 3000)
            Assert.Equal(2, GameBoard.CurrentPage)
        Finally
            TestMedia.EndLesson()
            File.Delete(sound)
        End Try
    End Sub

    <Fact>
    Public Sub OptionsOpenDuringThePageAndEscapeFromThemGoesOnWithTheLesson()
        Dim sound As String = TestMedia.WriteWave(1500)
        Dim started, opened As Long
        Try
            TestMedia.StartLesson(2, New String() {sound, sound})
            Clock.GetTicks(started)
            ' The player's File > Options while the first page plays; the dialog is closed as Escape does.
            Using timer As Timer = TestMedia.After(300, Sub() FormRegistry.PlayerForm.Menu.MenuItems(0).MenuItems(17).PerformClick())
                Assert.IsType(Of OptionsDialog)(Assert.Single(TestMedia.CloseDialogs(Sub() StartUp.StartProgram(), Sub(dialog) Clock.GetTicks(opened))))
            End Using
            Assert.InRange(opened - started, 250, 1200)
            Assert.Equal(2, GameBoard.CurrentPage)
            Assert.False(PlaybackState.IsRunning)
            Assert.True(MainHost.Main.Visible)
        Finally
            TestMedia.EndLesson()
            File.Delete(sound)
        End Try
    End Sub

    <Fact>
    Public Sub PrintOutsideASessionDoesNotSurfaceInTheNextLesson()
        Dim sound As String = TestMedia.WriteWave(5000)
        Dim surfaced As Boolean = True
        Try
            TestMedia.StartLesson(1, New String() {sound})
            ' The main window's File > Print with no page playing; then the lesson, left with
            ' Escape in its page's first pass, before the page reads a print request.
            MainHost.Main.Menu.MenuItems(0).MenuItems(11).PerformClick()
            Using look As New Timer With {.Interval = 10}
                AddHandler look.Tick, Sub()
                                          If Not SoundState.Active OrElse NavState.EscapePressed Then Return
                                          surfaced = LayerTable.MenuRequested
                                          TestMedia.Press(Keys.Escape)
                                      End Sub
                look.Start()
                StartUp.StartProgram()
            End Using
            Assert.False(surfaced)
        Finally
            LayerTable.MenuRequested = False
            TestMedia.EndLesson()
            File.Delete(sound)
        End Try
    End Sub

    <Fact>
    Public Sub TheLeftToolsQueuedWorkRunsWhileThePagePlays()
        Dim sound As String = TestMedia.WriteWave(5000)
        Dim ranInPage As Boolean
        Try
            TestMedia.StartLesson(1, New String() {sound})
            Dim player As AudioPlayerForm = FormRegistry.PlayerForm
            ' What opening the lesson's entry does once its checks pass (AudioTrimmer.OpenRegion).
            ToolbarState.SetMode(4)
            Dim stage As Integer = 0
            ' The left tool once the page plays; Escape once its work has run, or after 3 s.
            Using look As New Timer With {.Interval = 50}, last As Timer = TestMedia.After(3000, Sub() TestMedia.Press(Keys.Escape))
                AddHandler look.Tick, Sub()
                                          If stage = 0 AndAlso SoundState.Active Then
                                              stage = 1
                                              TestMedia.RealClick(player.ToolButtonLeft)
                                          ElseIf stage = 1 AndAlso StorageTable.ActionId = 47 AndAlso Not PendingWork.HasItems Then
                                              stage = 2
                                              ranInPage = SoundState.Active
                                              TestMedia.Press(Keys.Escape)
                                          End If
                                      End Sub
                look.Start()
                StartUp.StartProgram()
            End Using
            Assert.True(ranInPage)
            Assert.False(PendingWork.HasItems)
        Finally
            PendingWork.HasItems = False
            StorageTable.ActionId = 0
            ToolbarOptions.ShowTools = False
            TestMedia.EndLesson()
            File.Delete(sound)
        End Try
    End Sub

    ''' <summary>
    ''' A close asked while page 2 of 4 plays, by the player's close box, by its File > Exit or by
    ''' the close box after Stop, ends the lesson there and then the program: no later page, the
    ''' main window closed, no exception.
    ''' </summary>
    <Theory>
    <InlineData(False, False)>
    <InlineData(True, False)>
    <InlineData(False, True)>
    Public Sub ACloseDuringTheLessonEndsItAndTheProgram(ByVal byExitMenu As Boolean, ByVal stopped As Boolean)
        Dim sound As String = TestMedia.WriteWave(1000)
        Dim folder As String = SessionTests.UseTemporaryFolders()
        Dim faults As New List(Of Exception)
        Dim lastPage As Integer
        Dim record As Threading.ThreadExceptionEventHandler = Sub(sender, e) faults.Add(e.Exception)
        AddHandler Application.ThreadException, record
        Try
            StartUp.CreateSessionStore()
            StartUp.ProgramState.AdvanceAndRefresh()
            TestMedia.StartLesson(4, Enumerable.Repeat(sound, 4).ToArray())
            Dim player As AudioPlayerForm = FormRegistry.PlayerForm
            ' Play after 8 s, should a stopped lesson not end on the close.
            Using look As New Timer With {.Interval = 50}, giveUp As Timer = TestMedia.After(8000, Sub() player.PlayButton_Click(Nothing, EventArgs.Empty))
                AddHandler look.Tick, Sub()
                                          If Not SoundState.Active Then Return
                                          lastPage = Math.Max(lastPage, GameBoard.CurrentPage)
                                          If lastPage <> 2 OrElse Not player.Visible Then Return
                                          If stopped Then player.StopButton.PerformClick()
                                          If byExitMenu Then player.Menu.MenuItems(0).MenuItems(20).PerformClick() Else player.Close()
                                      End Sub
                look.Start()
                StartUp.StartProgram()
                TestMedia.Pump(1500)
                Assert.True(giveUp.Enabled)
            End Using
            Assert.Empty(faults)
            Assert.Equal(2, lastPage)
            Assert.True(MainHost.Main.IsDisposed)
        Finally
            RemoveHandler Application.ThreadException, record
            TestMedia.EndLesson()
            SessionTests.RemoveTemporaryFolders(folder)
            File.Delete(sound)
        End Try
    End Sub

    ''' <summary>
    ''' The program closed by the main window's File > Exit after a lesson closes the player and
    ''' the palettes it showed during the lesson, so no form is left to its finalizer.
    ''' </summary>
    <Fact>
    Public Sub TheProgramsEndClosesThePlayerAndItsPalettes()
        Dim sound As String = TestMedia.WriteWave(200)
        Dim folder As String = SessionTests.UseTemporaryFolders()
        Try
            StartUp.CreateSessionStore()
            StartUp.ProgramState.AdvanceAndRefresh()
            TestMedia.StartLesson(1, New String() {sound})
            Dim player As AudioPlayerForm = FormRegistry.PlayerForm
            Dim symbols As MainForm3 = DocumentForms.ConfirmForm
            Dim hints As NavigationForm = NavigationHolder.Navigation
            TestMedia.LoadWithoutTexts()
            TestMedia.WithWindowManager(AddressOf StartUp.StartProgram)
            Assert.Same(player, symbols.Owner)
            MainHost.Main.Menu.MenuItems(0).MenuItems(20).PerformClick()
            Assert.True(MainHost.Main.IsDisposed)
            Assert.True(player.IsDisposed)
            Assert.True(symbols.IsDisposed)
            Assert.True(hints.IsDisposed)
        Finally
            TestMedia.EndLesson()
            SessionTests.RemoveTemporaryFolders(folder)
            File.Delete(sound)
        End Try
    End Sub

End Class
