''' <summary>
''' The staged loader (RenderQueue.ContinueLoading): stages within a time budget, pictures, end.
''' </summary>
Public Class LoaderTests

    <Fact>
    Public Sub StagesRunWithinTheBudget()
        Dim path As String = System.IO.Path.GetTempFileName()
        Using picture As New Bitmap(3, 2)
            picture.Save(path, Imaging.ImageFormat.Png)
        End Using
        Dim savedCells() As CellTable.CellEntry = CellTable.Cells
        Try
            CellTable.Cells = New CellTable.CellEntry(1) {}
            CellTable.Cells(1).PicturePath = path : CellTable.Cells(1).PictureWidth = 3 : CellTable.Cells(1).PictureHeight = 2
            GameBoard.SlotCount = 1
            GameBoard.SlotEntry = {0, 1}
            GameBoard.SlotBitmapIndex = {0, -2}
            GameBoard.Pictures(5) = New Bitmap(1, 1)
            ColumnLimits.Total = ColumnPosition.Current + FrameIndex.Offset - 1
            SizeColumns.EndStage = 10
            SetupCost.Value = 1000000
            FrameCounter.LoadStage = 2
            Dim finished As Boolean = True
            RenderQueue.ContinueLoading(0, 100000, finished)
            ' Stage 4 costs more than is left: the call ends there, the pictures loaded.
            Assert.False(finished)
            Assert.Equal(4, FrameCounter.LoadStage)
            Assert.Equal(1, GameBoard.SlotBitmapIndex(1))
            Assert.Equal(0, GameBoard.PictureStatus(1))
            SetupCost.Value = 10
            ' A sound slot without a sound now still holds its extracted file, opened.
            GameBoard.SoundIndices(2) = -1
            TempFiles.Paths(2) = TestMedia.WriteWave(100)
            AudioLoader.Load(TempFiles.Paths(2), 1, ChannelTable.ChannelIds(2))
            Dim device As Integer = ChannelTable.ChannelIds(2)
            Dim extracted As String = TempFiles.Paths(2)
            RenderQueue.ContinueLoading(0, 100000, finished)
            Assert.True(finished)
            Assert.Equal(12, FrameCounter.LoadStage)
            Assert.Equal(6, ProgressBar.Value)
            ' The end through stage 10 frees the pictures no slot shows.
            Assert.Null(GameBoard.Pictures(5))
            Assert.NotNull(GameBoard.Pictures(1))
            ' ... and the sounds no slot plays.
            Assert.False(AudioLoader.IsValid(device))
            Assert.Equal(Integer.MinValue, ChannelTable.ChannelIds(2))
            Assert.Equal("", TempFiles.Paths(2))
            Assert.False(File.Exists(extracted))
        Finally
            For i As Integer = 1 To 12
                If GameBoard.Pictures(i) IsNot Nothing Then GameBoard.Pictures(i).Dispose()
                GameBoard.Pictures(i) = Nothing
                GameBoard.PicturePaths(i) = Nothing
            Next
            CellTable.Cells = savedCells
            GameBoard.SoundIndices(2) = 0
            GameBoard.SlotCount = 0
            FrameCounter.LoadStage = 0
            SetupCost.Value = 0
            SizeColumns.EndStage = 0
            File.Delete(path)
        End Try
    End Sub

    <Fact>
    Public Sub TheLoadOfAnOpenedItemGoesOnWhileItsPagePlays()
        Dim sound As String = TestMedia.WriteWave(5000)
        Dim result As Integer
        Try
            TestMedia.StartLesson(3)
            PageMedia.SoundFiles(1) = sound
            ' RegionState.Open starts the load at stage 2 once the entry is read.
            FrameCounter.LoadStage = 2
            ColumnLimits.Total = ColumnPosition.Current + FrameIndex.Offset - 1
            SizeColumns.EndStage = 11
            PointerLayout.NextPressed = True
            General.RunPage(1, 1, 100000, -1, result)
            Assert.Equal(1, result)
            Assert.Equal(12, FrameCounter.LoadStage)
            ' Without time left on the page the load waits at its stage.
            FrameCounter.LoadStage = 2
            PointerLayout.NextPressed = True
            General.RunPage(1, 1, 0, -1, result)
            Assert.Equal(2, FrameCounter.LoadStage)
        Finally
            TestMedia.EndLesson()
            File.Delete(sound)
            FrameCounter.LoadStage = 0
            SizeColumns.EndStage = 0
        End Try
    End Sub

End Class
