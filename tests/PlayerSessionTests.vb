''' <summary>
''' The player session (MainWindowLauncher.ShowMainWindow): the player window in place of the main
''' window, the dispatcher loop, and the main window back.
''' </summary>
Public Class PlayerSessionTests

    <Fact>
    Public Sub StartPlaysTheLessonThroughAndBringsTheMainWindowBack()
        Dim sound As String = TestMedia.WriteWave(200)
        Dim started, ended As Long
        Try
            ' Three pages as the loader leaves them: two with a sound, the last with none.
            TestMedia.StartLesson(3, New String() {sound, sound})
            Dim playerMenuItems As Integer = -1
            Clock.GetTicks(started)
            Using timer As Timer = TestMedia.After(50, Sub() playerMenuItems = FormRegistry.PlayerForm.Menu.MenuItems.Count)
                StartUp.StartProgram()
            End Using
            Clock.GetTicks(ended)
            ' Each sound page ended by itself (4) and the next one played, to the last page.
            Assert.InRange(ended - started, 400, 5000)
            Assert.Equal(2, playerMenuItems)
            Assert.False(PlaybackState.IsRunning)
            Assert.Equal(3, GameBoard.CurrentPage)
            Assert.True(ViewMode.MainWindowActive)
            Assert.True(MainHost.Main.Visible)
            Assert.False(FormRegistry.PlayerForm.Visible)
            Assert.Null(FormRegistry.PlayerForm.Menu)
            Assert.Equal(2, MainHost.Main.Menu.MenuItems.Count)
        Finally
            TestMedia.EndLesson()
            File.Delete(sound)
        End Try
    End Sub

    <Fact>
    Public Sub ThePlayingPageShowsTheBoardThePageBoxesAndTheButtonsInPlace()
        Dim sound As String = TestMedia.WriteWave(5000)
        Dim first As Timer = Nothing
        Dim second As Timer = Nothing
        Dim shown, enabled, hidden As Boolean
        Dim modeAfterClick, leftAfterResize, widthAfterResize As Integer
        Try
            TestMedia.StartLesson(3, New String() {sound, sound, sound})
            Dim player As AudioPlayerForm = FormRegistry.PlayerForm
            Dim stage As Integer = 0
            first = New Timer With {.Interval = 200}
            AddHandler first.Tick, Sub()
                                       ' Once the shown window is set up; the clicks pump messages, so the stage
                                       ' moves on first.
                                       If stage = 0 AndAlso player.Visible AndAlso player.IsFlipEnabled Then
                                           stage = 1
                                           shown = player.ViewHost.Visible AndAlso player.BoardCanvas.Visible AndAlso player.PageBoxes(3).Visible AndAlso player.NextButton.Visible
                                           enabled = player.PageBoxes(3).Enabled AndAlso player.LayoutButton.Enabled
                                           hidden = Not player.PageBoxes(4).Visible AndAlso Not player.InfoBox.Visible
                                           ' The real pointer reaches the tool buttons and the player's buttons.
                                           TestMedia.RealClick(player.LayoutButton)
                                           TestMedia.RealClick(player.NextButton)
                                       ElseIf stage = 1 AndAlso GameBoard.CurrentPage = 2 Then
                                           stage = 2
                                           modeAfterClick = ViewSettings.LayoutMode
                                           ' A smaller window lays the view out again, centred.
                                           player.Size = New Size(1000, 800)
                                           leftAfterResize = player.ViewHost.Left
                                           widthAfterResize = StateMap.CurrentWidth
                                           TestMedia.RealClick(player.ExitButton)
                                       End If
                                   End Sub
            first.Start()
            second = TestMedia.After(10000, Sub() player.ExitButton.PerformClick())
            StartUp.StartProgram()
            Assert.True(shown)
            Assert.True(enabled)
            Assert.True(hidden)
            Assert.Equal(LayoutGlobals.LayoutMode + 1, modeAfterClick)
            Assert.Equal(2, stage)
            Assert.Equal(1000, widthAfterResize)
            Assert.Equal((player.ClientSize.Width - player.ViewHost.Width) \ 2, leftAfterResize)
            Assert.Same(player.ViewHost, player.BoardCanvas.Parent)
            Assert.Equal(player.HeaderCanvas.Bottom, player.BoardCanvas.Top)
            Assert.False(PlaybackState.IsRunning)
        Finally
            If first IsNot Nothing Then first.Dispose()
            If second IsNot Nothing Then second.Dispose()
            ViewSettings.LayoutMode = LayoutGlobals.LayoutMode
            QuitKey.Pressed = False
            TestMedia.EndLesson()
            File.Delete(sound)
        End Try
    End Sub

    <Fact>
    Public Sub KeysMoveBetweenPagesAndEscapeEndsThePageAndPlayback()
        Dim sound As String = TestMedia.WriteWave(5000)
        Dim presses() As Keys = {Keys.PageDown, Keys.End, Keys.PageUp, Keys.Home, Keys.Escape}
        Dim pages As New List(Of Integer)
        Dim started, ended As Long
        Dim timer As Timer = Nothing
        Try
            TestMedia.StartLesson(4, New String() {sound, sound, sound, sound})
            ' A key each time a page plays that the last key has not played yet, after noting it.
            timer = New Timer With {.Interval = 50}
            AddHandler timer.Tick, Sub()
                                       If Not SoundState.Active OrElse pages.Count = presses.Length Then Return
                                       If pages.Count > 0 AndAlso pages(pages.Count - 1) = GameBoard.CurrentPage Then Return
                                       pages.Add(GameBoard.CurrentPage)
                                       TestMedia.Press(presses(pages.Count - 1))
                                   End Sub
            timer.Start()
            Clock.GetTicks(started)
            StartUp.StartProgram()
            Clock.GetTicks(ended)
            Assert.Equal(New Integer() {1, 2, 4, 3, 1}, pages.ToArray())
            ' Escape ended the page (3) long before its sound, and with it the playback.
            Assert.InRange(ended - started, 0, 4500)
            Assert.Equal(1, GameBoard.CurrentPage)
            Assert.False(PlaybackState.IsRunning)
            Assert.True(MainHost.Main.Visible)
            Assert.False(NavState.EscapePressed)
        Finally
            If timer IsNot Nothing Then timer.Dispose()
            TestMedia.EndLesson()
            File.Delete(sound)
        End Try
    End Sub

    <Fact>
    Public Sub SlideshowShowsItsPicturesInTurnOnTheBoard()
        Dim sound As String = TestMedia.WriteWave(3000)
        Dim slides() As String = {TestMedia.WritePicture(8, 8, Color.Red), TestMedia.WritePicture(8, 8, Color.Blue)}
        Dim seen As New List(Of Integer)
        ' The board's picture, looked at every 50 ms; each new one is noted.
        Dim look As New Timer With {.Interval = 50}
        AddHandler look.Tick, Sub()
                                  Dim shown As Bitmap = CType(FormRegistry.PlayerForm.BoardCanvas.BackgroundImage, Bitmap)
                                  If shown Is Nothing Then Return
                                  If seen.Count = 0 OrElse seen(seen.Count - 1) <> shown.GetPixel(1, 1).ToArgb() Then seen.Add(shown.GetPixel(1, 1).ToArgb())
                              End Sub
        Try
            ' A page whose sound carries a slideshow of two pictures, 0 and 1 s after its start.
            TestMedia.StartLesson(1, New String() {sound}, slides)
            look.Start()
            StartUp.StartProgram()
            look.Stop()
            Assert.Equal(New Integer() {Color.Red.ToArgb(), Color.Blue.ToArgb()}, seen.ToArray())
            Assert.Equal(2, GameBoard.SlideIndex)
            Assert.True(MainHost.Main.Visible)
        Finally
            look.Dispose()
            TestMedia.EndLesson()
            File.Delete(sound)
            For Each slide As String In slides
                File.Delete(slide)
            Next
        End Try
    End Sub

    <Fact>
    Public Sub OptionsChoiceOneRebuildsTheListAndRunsTheLoopAgain()
        Try
            TestMedia.StartLesson(3)
            PageTexts.Titles(1) = "One"
            PageTexts.Titles(2) = "Two"
            PageTexts.Titles(3) = "Three"
            GameBoard.CurrentPage = 2
            ColorDefaults.DialogChoice = 1
            Assert.True(MainWindowLauncher.RunDialogChoice())
            Assert.Equal(-1, ColorDefaults.DialogChoice)
            Dim list As ListBox = CType(OpenForms.SidePanel.ItemList, ListBox)
            Assert.Equal(New Object() {"One", "Two", "Three"}, list.Items.Cast(Of Object)().ToArray())
            Assert.Equal(1, list.SelectedIndex)
            ColorDefaults.DialogChoice = 6
            Assert.False(MainWindowLauncher.RunDialogChoice())
            Assert.Equal(6, ColorDefaults.DialogChoice)
        Finally
            ColorDefaults.DialogChoice = -1
            TestMedia.EndLesson()
        End Try
    End Sub

    <Fact>
    Public Sub OptionsChoiceTwoClearsTheListSelection()
        Try
            TestMedia.StartLesson(2)
            PageTexts.Titles(1) = "One"
            PageTexts.Titles(2) = "Two"
            ListActions.Rebuild()
            Dim list As ListBox = CType(OpenForms.SidePanel.ItemList, ListBox)
            list.SelectedIndex = 0
            ColorDefaults.DialogChoice = 2
            Assert.False(MainWindowLauncher.RunDialogChoice())
            Assert.Equal(-1, list.SelectedIndex)
            Assert.Equal(-1, ColorDefaults.DialogChoice)
        Finally
            ColorDefaults.DialogChoice = -1
            TestMedia.EndLesson()
        End Try
    End Sub

    <Fact>
    Public Sub OptionsCheckBoxesGiveChoicesFourAndFiveWhichPlayEffectTwentyOne()
        Dim sound As String = TestMedia.WriteWave(50)
        Dim names() As String = SoundAssets.FileNames
        Dim dialog As New OptionsDialog
        Dim click As Reflection.MethodInfo = GetType(CheckBox).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Try
            TestMedia.StartLesson(1)
            SoundAssets.FileNames = New String(21) {}
            SoundAssets.FileNames(21) = sound
            For Each box As CheckBox In {dialog.CheckBox1, dialog.CheckBox2}
                click.Invoke(box, {EventArgs.Empty})
                ColorDefaults.DialogChoice = dialog.Choice
                MediaQueue.Clear()
                Assert.False(MainWindowLauncher.RunDialogChoice())
                Assert.True(AudioLoader.IsValid(ClickSound.Handle))
            Next
            Assert.Equal(5, dialog.Choice)
        Finally
            dialog.Dispose()
            SoundAssets.FileNames = names
            ColorDefaults.DialogChoice = -1
            TestMedia.EndLesson()
            File.Delete(sound)
        End Try
    End Sub

End Class
