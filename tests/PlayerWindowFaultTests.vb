''' <summary>
''' The player window as a user drives it: its close, a click on a page box, the slide on its board, the splitter's drag.
''' </summary>
Public Class PlayerWindowFaultTests

    <Fact>
    Public Sub ClosingThePlayerStopsItsRefresh()
        Dim folder As String = SessionTests.UseTemporaryFolders()
        Try
            StartUp.CreateSessionStore()
            StartUp.ProgramState.AdvanceAndRefresh()
            Dim player As AudioPlayerForm = TestMedia.CreatePlayer()
            ' The main window and the player shown, as the start shows them; then the player's close.
            MainHost.Main.Show()
            player.Show()
            TestMedia.Pump(200)
            player.Close()
            ' The player's refresh (100 ms) no longer reaches the closed main window.
            TestMedia.Pump(300)
            Assert.True(MainHost.Main.IsDisposed)
            Assert.False(player.ScrollTimer.Enabled)
        Finally
            TestMedia.EndLesson()
            SessionTests.RemoveTemporaryFolders(folder)
        End Try
    End Sub

    <Fact>
    Public Sub AClickOnAPageBoxMakesItTheCurrentBox()
        Dim sound As String = TestMedia.WriteWave(5000)
        Dim box As Integer = -1
        Try
            ' The start, with no lesson yet; then a lesson of five pages, opened and played.
            StartUp.CreateWindows()
            StartUp.StartProgram()
            TestMedia.StartLesson(5, Enumerable.Repeat(sound, 5).ToArray())
            Dim player As AudioPlayerForm = FormRegistry.PlayerForm
            Dim stage As Integer = 0
            Using timer As New Timer With {.Interval = 300}
                AddHandler timer.Tick, Sub()
                                           stage += 1
                                           If stage = 2 Then TestMedia.RealClick(player.PageBoxes(3))
                                           If stage = 4 Then
                                               box = GameBoard.CurrentBoxIndex
                                               TestMedia.Press(Keys.Escape)
                                           End If
                                       End Sub
                timer.Start()
                StartUp.StartProgram()
            End Using
            Assert.Equal(3, box)
        Finally
            TestMedia.EndLesson()
            File.Delete(sound)
        End Try
    End Sub

    <Fact>
    Public Sub TheSlideIsSeenOnTheBoard()
        Dim sound As String = TestMedia.WriteWave(1500)
        Dim slides() As String = {TestMedia.WritePicture(8, 8, Color.Blue)}
        Dim shown As Integer = 0
        Dim blue As Integer = -1
        Try
            ' Two pages whose sounds show the slide; the lesson's load ends as page 2 starts.
            TestMedia.StartLesson(2, New String() {sound, sound}, slides)
            Dim board As Control = FormRegistry.PlayerForm.BoardCanvas
            Using timer As New Timer With {.Interval = 300}
                AddHandler timer.Tick, Sub()
                                           If GameBoard.CurrentPage = 2 AndAlso board.BackgroundImage IsNot Nothing Then shown += 1
                                           If shown <> 2 Then Return
                                           ' The slide's pixels on the screen where the board is.
                                           Dim area As Rectangle = board.RectangleToScreen(board.ClientRectangle)
                                           Using screen As New Bitmap(area.Width, area.Height)
                                               Using canvas As Graphics = Graphics.FromImage(screen)
                                                   canvas.CopyFromScreen(area.Location, Point.Empty, area.Size)
                                               End Using
                                               blue = Enumerable.Range(0, area.Width * area.Height).Count(Function(i) screen.GetPixel(i Mod area.Width, i \ area.Width).ToArgb() = Color.Blue.ToArgb())
                                           End Using
                                       End Sub
                timer.Start()
                StartUp.StartProgram()
            End Using
            ' It fills most of the board.
            Assert.InRange(blue, board.Width * board.Height \ 2, board.Width * board.Height)
        Finally
            TestMedia.EndLesson()
            File.Delete(sound)
            File.Delete(slides(0))
        End Try
    End Sub

    <Fact>
    Public Sub DraggingTheSplitterOfLayoutThreeMovesIt()
        Dim sound As String = TestMedia.WriteWave(5000)
        Dim tops As New List(Of Integer)
        Dim bottom As Integer
        Dim seen As Boolean
        Try
            TestMedia.StartLesson(1, New String() {sound})
            Dim player As AudioPlayerForm = FormRegistry.PlayerForm
            Dim stage As Integer = 0
            Using timer As New Timer With {.Interval = 300}
                AddHandler timer.Tick, Sub()
                                           stage += 1
                                           ' The window made about its own size by its top right corner, then the layout
                                           ' button on to layout 3.
                                           If stage = 2 Then
                                               System.Windows.Forms.Cursor.Position = New Point(player.Right - 2, player.Top + 1)
                                               TestMedia.PressPointer(True)
                                           ElseIf stage = 3 Then
                                               System.Windows.Forms.Cursor.Position = New Point(656, 450)
                                               TestMedia.PressPointer(False)
                                           ElseIf stage = 4 OrElse stage = 5 Then
                                               player.LayoutButton.PerformClick()
                                           End If
                                           ' Twice a press on the splitter's bar (inside its sunken border), 40 px (then 25 px)
                                           ' up and the release.
                                           Dim grip As Point = player.SplitBar.PointToScreen(New Point(player.SplitBar.ClientSize.Width \ 2, player.SplitBar.ClientSize.Height \ 2))
                                           If stage = 7 Then
                                               seen = player.ClientRectangle.Contains(player.SplitBar.Bounds)
                                               bottom = player.InfoBox.Bottom
                                           End If
                                           If stage = 7 OrElse stage = 10 OrElse stage = 13 Then tops.Add(player.SplitBar.Top)
                                           If stage = 7 OrElse stage = 10 Then
                                               System.Windows.Forms.Cursor.Position = grip
                                               TestMedia.PressPointer(True)
                                           ElseIf stage = 8 OrElse stage = 11 Then
                                               System.Windows.Forms.Cursor.Position = New Point(grip.X, grip.Y - If(stage = 8, 40, 25))
                                               TestMedia.PressPointer(False)
                                           ElseIf stage = 13 Then
                                               TestMedia.Press(Keys.Escape)
                                           End If
                                       End Sub
                timer.Start()
                TestMedia.CloseDialogs(Sub() TestMedia.WithWindowManager(AddressOf StartUp.StartProgram))
            End Using
            Assert.True(seen)
            Assert.Equal(New Integer() {tops(0), tops(0) - 40, tops(0) - 65}, tops.ToArray())
            Assert.Equal(bottom, FormRegistry.PlayerForm.InfoBox.Bottom)
        Finally
            ViewSettings.LayoutMode = LayoutGlobals.LayoutMode
            TestMedia.EndLesson()
            File.Delete(sound)
        End Try
    End Sub

End Class
