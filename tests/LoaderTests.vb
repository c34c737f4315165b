''' <summary>
''' The board entry read behind its signature check (BoardMaintenance.ReadBoardEntry) and the staged
''' loader it starts (RenderQueue.ContinueLoading): stages within a time budget, pictures, end.
''' </summary>
Public Class LoaderTests
    Implements IDisposable

    ''' <summary>
    ''' Each test leaves no lesson and no load behind (TestMedia.EndLesson drops the media folders).
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        FrameCounter.LoadStage = 0 : SizeColumns.EndStage = 0
        ColumnLimits.Total = 0 : ColumnPosition.Current = 0 : FrameIndex.Offset = 0
        SoundAssets.FileNames = Nothing
        LayerTable.Layers = New LayerRecord() {New LayerRecord With {.TypeIds = New Integer(80) {}, .SubIds = New Integer(80) {}}} : GameBoard.CurrentLayer = 0
        LayerTable.Charts = Nothing : LayerTable.Entries = Nothing : ChartState.ChartCount = 0
    End Sub

    <Fact>
    Public Sub StagesRunWithinTheBudget()
        Dim path As String = TestMedia.WritePicture(3, 2, Color.Transparent)
        Dim savedCells() As CellTable.CellEntry = CellTable.Cells
        Try
            CellTable.Cells = New CellTable.CellEntry(1) {}
            CellTable.Cells(1).PicturePath = path : CellTable.Cells(1).PictureWidth = 3 : CellTable.Cells(1).PictureHeight = 2
            GameBoard.SlotCount = 1
            GameBoard.SlotEntry = {0, 1}
            GameBoard.SlotBitmapIndex = {0, -2}
            GameBoard.Pictures(5) = New Bitmap(1, 1)
            SetupCost.Value = 1000000
            BoardMaintenance.ReadBoardEntry(BoardEntry(New String() {}, ""), Nothing)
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
            TestMedia.ReleasePictures(12)
            CellTable.Cells = savedCells
            GameBoard.SoundIndices(2) = 0
            GameBoard.SlotCount = 0
            FrameCounter.LoadStage = 0
            SetupCost.Value = 0
            File.Delete(path)
        End Try
    End Sub

    ''' <summary>
    ''' A board entry (version 18) of pages with the given titles, the first ones linking the given
    ''' sounds, one label whose sound is sound, a label for each slide, which shows it a second
    ''' later than the one before, and, with a layer caption, one chart of kind 4 whose first slot
    ''' holds piece 11, 2; with a menu target, then one chart of kind 5 that links it.
    ''' </summary>
    Friend Shared Function BoardEntry(ByVal titles() As String, ByVal sound As String, Optional ByVal layer As String = Nothing, Optional ByVal menuTarget As Short = -1, Optional ByVal sounds() As String = Nothing, Optional ByVal slides() As String = Nothing) As MemoryStream
        Dim data As New MemoryStream()
        Dim w As New BinaryWriter(data)
        If sounds Is Nothing Then sounds = New String() {}
        If slides Is Nothing Then slides = New String() {}
        w.Write(CShort(18))
        w.Write(CShort(titles.Length))
        For page As Integer = 0 To titles.Length - 1
            RecordReaderTests.WriteFrame(w, titles(page), If(page < sounds.Length, sounds(page), ""))
        Next
        ' No masks; the chart: bounds, order, name, caption, flags, style, colours, kind, slots.
        w.Write(CShort(0)) : w.Write(CShort(If(layer Is Nothing, 0, 1) + If(menuTarget = -1, 0, 1)))
        If layer IsNot Nothing Then
            w.Write(New Byte(8) {}) : CanvasTools.WriteUnicodeString(w, "") : CanvasTools.WriteUnicodeString(w, layer)
            w.Write(0) : w.Write(0) : w.Write(0) : w.Write(CByte(4))
            w.Write(CByte(11)) : w.Write(CShort(2)) : w.Write(1.0F) : w.Write(1.0F)
            w.Write(New Byte(79 * 3 - 1) {})
        End If
        If menuTarget <> -1 Then
            w.Write(New Byte(8) {}) : CanvasTools.WriteUnicodeString(w, "") : CanvasTools.WriteUnicodeString(w, "Menu")
            w.Write(0) : w.Write(0) : w.Write(0) : w.Write(CByte(5)) : w.Write(menuTarget)
        End If
        ' The labels: bounds, caption, font, colours, picture, sound, volume and delay.
        w.Write(CShort(1 + slides.Length))
        For label As Integer = 0 To slides.Length
            w.Write(New Byte(7) {}) : CanvasTools.WriteUnicodeString(w, "") : CanvasTools.WriteUnicodeString(w, "")
            w.Write(0) : w.Write(0) : w.Write(0) : w.Write(CByte(0))
            CanvasTools.WriteUnicodeString(w, If(label = 0, "", slides(label - 1))) : w.Write(0)
            CanvasTools.WriteUnicodeString(w, If(label = 0, sound, "")) : w.Write(CShort(0)) : w.Write(CShort(Math.Max(label - 1, 0)))
        Next
        ' No tiles, shapes or tracks.
        w.Write(CShort(0)) : w.Write(CShort(0)) : w.Write(CShort(0))
        w.Flush()
        data.Position = 0
        Return data
    End Function

    <Fact>
    Public Sub TheEntrysChartsAreTheBoardsLayers()
        BoardMaintenance.ReadBoardEntry(BoardEntry(New String() {}, "", "Animali"), Nothing)
        Assert.Equal(1, LayerTable.Layers.Length - 1)
        With LayerTable.Layers(1)
            Assert.Equal(4, .Kind)
            Assert.Equal("Animali", .Caption)
            Assert.Equal(11, .TypeIds(1))
            Assert.Equal(2, .SubIds(1))
            Assert.Equal(0, .TypeIds(2))
        End With
        ' The hit test places the pieces of the layer shown (layer 0, no chart) from its empty slots.
        ModelReader.BuildRegions()
    End Sub

    <Fact>
    Public Sub TheEntrysChartsAreTheMenuThatTheMenuButtonFollows()
        Dim sound As String = TestMedia.WriteWave(5000)
        Dim result As Integer
        Try
            TestMedia.StartLesson(1)
            ' Four pages and a chart that links the page keyed 30, the third.
            BoardMaintenance.ReadBoardEntry(BoardEntry(New String() {"1", "2", "3", "4"}, "", menuTarget:=30, sounds:={"", sound}), Nothing)
            TeacherPlayerSettings.PageOrder(3) = 30
            LookupTables.RecordCount = 4
            ' Entry 1 is the chart's link; entry 0, no chart, goes to the page numbered RecordCount.
            For Each menu() As Integer In {New Integer() {1, 3}, New Integer() {0, 4}}
                GameBoard.MenuIndex = menu(0)
                GameBoard.CurrentPage = 2
                Using timer As Timer = TestMedia.After(100, Sub() PlayerButtonTests.Click(FormRegistry.PlayerForm.MenuButton))
                    General.RunPage(2, 2, 0, -1, result)
                End Using
                InputBuffer.Clear(2)
                Assert.Equal(1, result)
                Assert.Equal(menu(1), GameBoard.CurrentPage)
            Next
        Finally
            LookupTables.RecordCount = 0
            GameBoard.MenuIndex = 0
            TestMedia.EndLesson()
            File.Delete(sound)
        End Try
    End Sub

    <Fact>
    Public Sub TheOpenedEntryGivesItsPagesAndSoundsAndItsLoadEndsWhileAPagePlays()
        Dim result As Integer
        Try
            TestMedia.StartLesson(1)
            Call New TeacherPlayerState().InitializePaths()
            BoardMaintenance.ReadBoardEntry(BoardEntry(New String() {"Pagina 1", "Pagina 2"}, "clic.wav", sounds:={"voce.wav"}), Nothing)
            Assert.Equal(2, GameBoard.PageCount)
            Assert.Equal("Pagina 2", PageTexts.Titles(2))
            Assert.Equal(System.IO.Path.Combine(CallCounter.ProgramFolder, "Audio", "clic.wav"), SoundAssets.FileNames(1))
            Assert.Equal(System.IO.Path.Combine(CallCounter.ProgramFolder, "Audio", "voce.wav"), PageMedia.SoundFiles(1))
            ' The staged load starts with the entry and ends on its own, both pages laid out, while
            ' page 1 plays (its sound is not in the audio folder).
            Assert.Equal(2, FrameCounter.LoadStage)
            PointerLayout.NextPressed = True
            General.RunPage(1, 1, 100000, -1, result)
            Assert.Equal(1, result)
            Assert.Equal(12, FrameCounter.LoadStage)
            Assert.Equal(2, ColumnPosition.Current)
            ' Without time left on the page the load waits at its stage.
            BoardMaintenance.ReadBoardEntry(BoardEntry(New String() {"Pagina 1"}, "", sounds:={"voce.wav"}), Nothing)
            PointerLayout.NextPressed = True
            General.RunPage(1, 1, 0, -1, result)
            Assert.Equal(2, FrameCounter.LoadStage)
        Finally
            TestMedia.EndLesson()
        End Try
    End Sub

End Class
