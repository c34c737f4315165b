''' <summary>
''' The player session (MainWindowLauncher.ShowMainWindow): the player window in place of the main
''' window, the dispatcher loop, and the main window back.
''' </summary>
Public Class PlayerSessionTests

    <Fact>
    Public Sub SessionPlaysTheLessonAndBringsTheMainWindowBack()
        Dim sound As String = TestMedia.WriteWave(100)
        Try
            TestMedia.StartLesson(2)
            PageMedia.SoundFiles(1) = sound
            PageMedia.SoundFiles(2) = sound
            GameBoard.SoundSync = True
            AppSettings.LayoutMode = 3
            PlaybackState.IsRunning = True
            PlaybackState.ResumePending = True
            ColorDefaults.DialogChoice = 6
            Dim playerMenuItems As Integer = -1
            MainHost.Main.Show()
            Using timer As Timer = TestMedia.After(50, Sub() playerMenuItems = FormRegistry.PlayerForm.Menu.MenuItems.Count)
                MainWindowLauncher.ShowMainWindow()
            End Using
            Assert.Equal(2, playerMenuItems)
            Assert.Equal(-1, ColorDefaults.DialogChoice)
            Assert.False(PlaybackState.IsRunning)
            Assert.False(PlaybackState.ResumePending)
            Assert.True(FormRegistry.PlayerForm.StopButton.Enabled)
            Assert.Equal(2, GameBoard.CurrentPage)
            Assert.True(ViewMode.MainWindowActive)
            Assert.True(MainHost.Main.Visible)
            Assert.False(FormRegistry.PlayerForm.Visible)
            Assert.Same(FormRegistry.PlayerForm, OpenForms.SidePanel.ScrollPanel.Parent)
            Assert.Null(FormRegistry.PlayerForm.Menu)
            Assert.Equal(2, MainHost.Main.Menu.MenuItems.Count)
        Finally
            AppSettings.LayoutMode = LayoutGlobals.LayoutMode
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
        Dim modeAfterClick, pageAfterNext, leftAfterResize, widthAfterResize As Integer
        Try
            TestMedia.StartLesson(3)
            For i As Integer = 1 To 3
                PageMedia.SoundFiles(i) = sound
            Next
            ' The board's empty layer, as the loader leaves it, under the pointer.
            LayerTable.Layers = New LayerRecord(0) {}
            LayerTable.Layers(0).TypeIds = New Integer(80) {}
            LayerTable.Layers(0).SubIds = New Integer(80) {}
            GameBoard.SoundSync = True
            PlaybackState.IsRunning = True
            MainHost.Main.Show()
            Dim player As AudioPlayerForm = FormRegistry.PlayerForm
            first = TestMedia.After(300, Sub()
                                             shown = player.ViewHost.Visible AndAlso player.BoardCanvas.Visible AndAlso player.PageBoxes(3).Visible AndAlso player.NextButton.Visible
                                             enabled = player.PageBoxes(3).Enabled AndAlso player.LayoutButton.Enabled
                                             hidden = Not player.PageBoxes(4).Visible AndAlso Not player.InfoBox.Visible
                                             ' The real pointer reaches the tool buttons and the player's buttons.
                                             TestMedia.RealClick(player.LayoutButton)
                                             Application.DoEvents()
                                             modeAfterClick = ViewSettings.LayoutMode
                                             TestMedia.RealClick(player.NextButton)
                                         End Sub)
            second = TestMedia.After(900, Sub()
                                              pageAfterNext = GameBoard.CurrentPage
                                              ' A smaller window lays the view out again, centred.
                                              player.Size = New Size(1000, 800)
                                              leftAfterResize = player.ViewHost.Left
                                              widthAfterResize = StateMap.CurrentWidth
                                              TestMedia.RealClick(player.ExitButton)
                                          End Sub)
            MainWindowLauncher.ShowMainWindow()
            Assert.True(shown)
            Assert.True(enabled)
            Assert.True(hidden)
            Assert.Equal(LayoutGlobals.LayoutMode + 1, modeAfterClick)
            Assert.Equal(2, pageAfterNext)
            Assert.Equal(1000, widthAfterResize)
            Assert.Equal((player.ClientSize.Width - player.ViewHost.Width) \ 2, leftAfterResize)
            Assert.Same(player.ViewHost, player.BoardCanvas.Parent)
            Assert.Equal(player.HeaderCanvas.Bottom, player.BoardCanvas.Top)
            Assert.False(PlaybackState.IsRunning)
        Finally
            If first IsNot Nothing Then first.Dispose()
            If second IsNot Nothing Then second.Dispose()
            ViewSettings.LayoutMode = LayoutGlobals.LayoutMode
            LayerTable.Layers = Nothing
            QuitKey.Pressed = False
            TestMedia.EndLesson()
            File.Delete(sound)
        End Try
    End Sub

    <Fact>
    Public Sub KeyThirtyTwoRunsTheLoopAgainOneLevelHigher()
        Dim sound As String = TestMedia.WriteWave(600)
        Dim timer As Timer = Nothing
        Try
            TestMedia.StartLesson(1)
            PageMedia.SoundFiles(1) = sound
            GameBoard.SoundSync = True
            GameBoard.Level = 5
            PlaybackState.IsRunning = True
            MainHost.Main.Show()
            timer = TestMedia.After(200, Sub() KeyFlags.Pressed(32) = True)
            MainWindowLauncher.ShowMainWindow()
            Assert.Equal(6, GameBoard.Level)
            Assert.False(KeyFlags.Pressed(32))
            Assert.False(PlaybackState.IsRunning)
        Finally
            If timer IsNot Nothing Then timer.Dispose()
            GameBoard.Level = 0
            TestMedia.EndLesson()
            File.Delete(sound)
        End Try
    End Sub

    <Fact>
    Public Sub PauseWaitsAndKeyThirtyOneRunsTheLoopAgainOneLevelLower()
        Dim key As Timer = Nothing
        Dim goOn As Timer = Nothing
        Try
            TestMedia.StartLesson(1)
            GameBoard.Level = 5
            GraphicsState2.IsPaused = True
            MainHost.Main.Show()
            key = TestMedia.After(100, Sub() KeyFlags.Pressed(31) = True)
            goOn = TestMedia.After(250, Sub() GraphicsState2.IsPaused = False)
            MainWindowLauncher.ShowMainWindow()
            Assert.Equal(4, GameBoard.Level)
            Assert.False(GraphicsState2.IsPaused)
        Finally
            If key IsNot Nothing Then key.Dispose()
            If goOn IsNot Nothing Then goOn.Dispose()
            GraphicsState2.IsPaused = False
            GameBoard.Level = 0
            TestMedia.EndLesson()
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
