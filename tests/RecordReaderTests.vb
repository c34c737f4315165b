''' <summary>
''' The record readers of the lesson files, each on bytes written in its layout: two records and
''' one mistake the reader checks for.
''' </summary>
Public Class RecordReaderTests
    Implements IDisposable

    ''' <summary>
    ''' Each test leaves the record tables and their counts empty.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        FrameCounter.Masks = Nothing : ScreenLayout.MaskCount = 0
        LayerTable.Charts = Nothing : ChartState.ChartCount = 0
        LabelStore.Labels = New PieceTypes.LabelEntry(100) {} : LabelCounts.Total = 0
        TileStore.Tiles = Nothing : CryptoSettings.TileCount = 0
        LevelData.Tiles = Nothing : TileSet.Count = 0 : FormSettings.BackColor = 0
        ShapeStore.Shapes = Nothing : TitleColumns.ShapeCount = 0
        Catalog.EntryCount = 0 : EntryNames.Items = Nothing : EntryOffsets.Items = Nothing
        ViewGlobals.Tracks = Nothing : DisplayDefaults.ActiveIndex = 0
        StatTable.RowCount = 0 : StatNames.Names = Nothing
    End Sub

    ''' <summary>
    ''' A reader over the bytes that write writes, from the first.
    ''' </summary>
    Friend Shared Function Reader(ByVal write As Action(Of BinaryWriter)) As BinaryReader
        Dim data As New MemoryStream()
        Dim writer As New BinaryWriter(data)
        write(writer)
        writer.Flush()
        data.Position = 0
        Return New BinaryReader(data)
    End Function

    Private Shared Sub Txt(ByVal w As BinaryWriter, ByVal text As String)
        CanvasTools.WriteUnicodeString(w, text)
    End Sub

    Private Shared Sub Str(ByVal w As BinaryWriter, ByVal text As String)
        MediaTools.WriteString(w, text)
    End Sub

    Private Shared Sub Col(ByVal w As BinaryWriter, ByVal value As Color)
        w.Write(ColorTranslator.ToOle(value))
    End Sub

    Private Shared Function ErrorOf(ByVal action As Action) As Integer
        Return FileReadTests.ErrorOf(action)
    End Function

    <Fact>
    Public Sub TextsAndStringsCheckTheirLength()
        Dim text As String = Nothing
        Dim r As BinaryReader = Reader(Sub(w)
            Txt(w, "Perché")
            Str(w, "Unit")
            w.Write(CShort(10))
            w.Write(New Byte(3) {})
        End Sub)
        LabelPainter.ReadText(r, text)
        Assert.Equal("Perché", text)
        LabelPainter.ReadString(r, text)
        Assert.Equal("Unit", text)
        Assert.Equal(3003, ErrorOf(Sub() LabelPainter.ReadText(r, text)))
        r = Reader(Sub(w)
            w.Write(20)
            w.Write(New Byte(3) {})
        End Sub)
        Assert.Equal(3003, ErrorOf(Sub() LabelPainter.ReadString(r, text)))
    End Sub

    <Fact>
    Public Sub ModelHeaderVersion2()
        Dim r As BinaryReader = Reader(Sub(w)
            Str(w, "Lezione")
            w.Write(2)
            Str(w, "k1") : Str(w, "v1") : Str(w, "k2") : Str(w, "v2")
            For Each s As String In {"Cap", "Sub", "Cat", "1.0", "Desc", "Notes", "Com", "Key", "Info", "Extra", "Res"}
                Str(w, s)
            Next
            For i As Integer = 1 To 27
                Str(w, "c" & i)
            Next
            w.Write(1)
            Str(w, "e1") : Str(w, "e2") : Str(w, "e3")
            w.Write(0) : Str(w, "img1")
            w.Write(0) : Str(w, "img2")
            w.Write(7)
            For i As Integer = 0 To 7
                Str(w, "s" & i)
            Next
            w.Write(3)
            For i As Integer = 1 To 9
                w.Write(CSng(i))
            Next
            w.Write(99L)
            w.Write(1.0F) : w.Write(2.0F) : w.Write(3.0F)
            w.Write(True)
        End Sub)
        Dim header As ModelHeader
        Dim extras As ModelExtras
        ModelReader.ReadHeader(r, 2, header, extras)
        Assert.Equal("Lezione", header.Title)
        Assert.Equal({"k1", "k2"}, header.ItemKeys)
        Assert.Equal("v2", header.ItemValues(1))
        Assert.Equal("", header.Notes)
        Assert.Equal("c1", header.ColumnNames(0))
        Assert.Equal("c27", header.ModeNames(2))
        Assert.Equal("e3", header.EntryTexts(2))
        Assert.Equal("img2", header.ImageKeys(1))
        Assert.Equal("s7", header.SlotNames(7))
        Assert.Equal(3, extras.Version)
        Assert.Equal(9.0F, extras.Scale.Z)
        Assert.Equal(3.0F, extras.Origin.Z)
        Assert.True(extras.Visible)
        Assert.Equal(r.BaseStream.Length, r.BaseStream.Position)
        ' An item count larger than the bytes left is refused.
        r = Reader(Sub(w)
            Str(w, "T")
            w.Write(50)
        End Sub)
        Assert.Equal(3003, ErrorOf(Sub() ModelReader.ReadHeader(r, 1, header, extras)))
    End Sub

    <Fact>
    Public Sub SinglesAndShortRead()
        Dim values(3) As Single
        Dim r As BinaryReader = Reader(Sub(w)
            w.Write(1.5F) : w.Write(-2.0F) : w.Write(7.0F)
        End Sub)
        ModelReader.ReadSingles(r, 2, values)
        Assert.Equal({0.0F, 1.5F, -2.0F, 0.0F}, values)
        Assert.Equal(3003, ErrorOf(Sub() ModelReader.ReadSingles(r, 2, values)))
    End Sub

    Friend Shared Sub WriteFrame(ByVal w As BinaryWriter, ByVal caption As String, ByVal link As String)
        w.Write(CShort(10)) : w.Write(CShort(20)) : w.Write(CShort(300)) : w.Write(CShort(200))
        w.Write(CByte(1)) : w.Write(CByte(0)) : w.Write(CByte(0)) : w.Write(CShort(2))
        w.Write(CByte(1))
        Col(w, Color.Red) : Col(w, Color.White)
        Str(w, caption)
        w.Write(100) : w.Write(900)
        w.Write(CShort(3)) : w.Write(CShort(4))
        Col(w, Color.Blue)
        w.Write(0.25F)
        w.Write(1.5F)
        w.Write(1) : w.Write(0)
        w.Write(CByte(0)) : w.Write(CByte(1)) : w.Write(CByte(0)) : w.Write(CShort(1))
        w.Write(CByte(9)) : Str(w, "n") : Str(w, "t") : Str(w, link) : Str(w, "tip")
        Str(w, "comment")
        w.Write(CShort(1)) : w.Write(CShort(2))
    End Sub

    <Fact>
    Public Sub FramesVersion18WithCaptionFix()
        Dim saved() As PieceTypes.FrameRecord = CellTable.Frames
        Try
            Dim marked As String = "Giel che scompare - 9 intermedi, fino 128 e poi ancora"
            Dim r As BinaryReader = Reader(Sub(w)
                w.Write(CShort(2))
                WriteFrame(w, "Pagina", "p2")
                WriteFrame(w, marked, "p3")
            End Sub)
            RecordLoader.LoadFrames(r, 18, -1)
            Assert.Equal(2, RecordHeader.FrameCount)
            With CellTable.Frames(1)
                Assert.Equal("Pagina", .Caption)
                Assert.Equal(300, .Width)
                Assert.Equal(Color.Red.ToArgb(), .ForeColor.ToArgb())
                Assert.Equal(0.25F, .Transparency)
                Assert.Equal(1.5F, .ScaleFactor)
                Assert.Equal("p2", .LinkTarget)
                Assert.Equal("comment", .Comment)
            End With
            Assert.Equal("Giel che scompare - guarda " & marked.Remove(0, 44), CellTable.Frames(2).Caption)
            Assert.Equal(1 - 128 / 255.0F, CellTable.Frames(2).Transparency, 4)
            r = Reader(Sub(w) w.Write(CShort(1001)))
            Assert.Equal(4008, ErrorOf(Sub() RecordLoader.LoadFrames(r, 18, -1)))
        Finally
            CellTable.Frames = saved
            RecordHeader.FrameCount = If(saved Is Nothing, 0, saved.Length - 1)
        End Try
    End Sub

    <Fact>
    Public Sub MasksByType()
        Dim r As BinaryReader = Reader(Sub(w)
            w.Write(CShort(2))
            w.Write(CByte(1)) : w.Write(CShort(5)) : w.Write(CByte(1)) : w.Write(CShort(7)) : Col(w, Color.Green)
            w.Write(CByte(0)) : w.Write(CShort(6)) : w.Write(CByte(4)) : w.Write(0.5F) : w.Write(2.5F)
        End Sub)
        WindowLayoutHelpers.ReadMasks(r, -1)
        Assert.Equal(2S, ScreenLayout.MaskCount)
        Assert.Equal(7, FrameCounter.Masks(1).ImageIndex)
        Assert.Equal(Color.Green.ToArgb(), FrameCounter.Masks(1).ForeColor.ToArgb())
        Assert.Equal(0, FrameCounter.Masks(2).ImageIndex)
        Assert.Equal(2.5F, FrameCounter.Masks(2).ValueB)
        r = Reader(Sub(w) w.Write(CShort(-1)))
        Assert.Equal(4008, ErrorOf(Sub() WindowLayoutHelpers.ReadMasks(r, -1)))
    End Sub

    <Fact>
    Public Sub ChartsOfKindFiveAndSix()
        Dim r As BinaryReader = Reader(Sub(w)
            w.Write(CShort(2))
            For kind As Integer = 5 To 6
                w.Write(CShort(1)) : w.Write(CShort(2)) : w.Write(CShort(3)) : w.Write(CShort(4))
                w.Write(CByte(1))
                Txt(w, "chart" & kind) : Txt(w, "caption")
                w.Write(CByte(1)) : w.Write(CByte(0)) : w.Write(CShort(0))
                Col(w, Color.Black) : Col(w, Color.White)
                w.Write(CByte(kind))
                If kind = 5 Then
                    w.Write(CShort(12))
                Else
                    For e As Integer = 1 To 80
                        w.Write(CByte(0)) : w.Write(CShort(-1))
                    Next
                    w.Write(CByte(3))
                End If
            Next
        End Sub)
        CoreRoutines.ReadCharts(r, 17, -1)
        Assert.Equal(2, ChartState.ChartCount)
        Assert.Equal("chart5", LayerTable.Charts(1).Name)
        Assert.Equal(12, LayerTable.Charts(1).LinkedIndex)
        Assert.Equal(3, LayerTable.Charts(2).Palette)
        Assert.Equal(r.BaseStream.Length, r.BaseStream.Position)
        r = Reader(Sub(w) w.Write(CShort(101)))
        Assert.Equal(4008, ErrorOf(Sub() CoreRoutines.ReadCharts(r, 17, -1)))
    End Sub

    <Fact>
    Public Sub LabelEntries()
        Dim r As BinaryReader = Reader(Sub(w)
            w.Write(CShort(2))
            For i As Integer = 1 To 2
                w.Write(CShort(i)) : w.Write(CShort(2)) : w.Write(CShort(30)) : w.Write(CShort(40))
                Txt(w, "label" & i) : Txt(w, "Arial")
                w.Write(CByte(1)) : w.Write(CByte(0)) : w.Write(CShort(12))
                Col(w, Color.Black) : Col(w, Color.Yellow)
                w.Write(CByte(2))
                Txt(w, "a.bmp") : w.Write(CShort(0)) : w.Write(CShort(0))
                Txt(w, "a.wav") : w.Write(CShort(80)) : w.Write(CShort(i * 100))
            Next
        End Sub)
        RegionLayout.LoadEntries(r, -1)
        Assert.Equal(2, LabelCounts.Total)
        Assert.Equal("label2", LabelStore.Labels(2).Caption)
        Assert.True(LabelStore.Labels(1).Bold)
        Assert.Equal(200, LabelStore.Labels(2).Delay)
        r = Reader(Sub(w) w.Write(CShort(101)))
        Assert.Equal(4008, ErrorOf(Sub() RegionLayout.LoadEntries(r, -1)))
    End Sub

    <Fact>
    Public Sub TileRecordsOldAndNewLinks()
        Dim write As Action(Of BinaryWriter, Integer) = Sub(w, version)
            w.Write(CShort(2))
            For i As Integer = 1 To 2
                w.Write(CShort(0)) : w.Write(CShort(0)) : w.Write(CShort(10)) : w.Write(CShort(10))
                w.Write(CByte(1)) : Col(w, Color.Black) : Col(w, Color.White) : Txt(w, "tile" & i)
                w.Write(CShort(1)) : w.Write(CShort(2)) : w.Write(0.5) : w.Write(CShort(3)) : w.Write(CShort(4)) : w.Write(1.5) : w.Write(2.0)
                If version <= 14 Then
                    Txt(w, If(i = 1, "", "wall"))
                Else
                    w.Write(CByte(5)) : Txt(w, "piece") : Txt(w, "sound") : Txt(w, "wall") : Txt(w, "alt")
                End If
                Txt(w, "note") : w.Write(CShort(7)) : w.Write(CShort(i))
            Next
        End Sub
        RenderQueue.LoadTileData(Reader(Sub(w) write(w, 14)), 14, -1)
        Assert.Equal(2, CryptoSettings.TileCount)
        Assert.Equal(0, TileStore.Tiles(1).Kind)
        Assert.Equal(9, TileStore.Tiles(2).Kind)
        Assert.Equal("wall", TileStore.Tiles(2).AltWallName)
        RenderQueue.LoadTileData(Reader(Sub(w) write(w, 15)), 15, -1)
        Assert.Equal(5, TileStore.Tiles(1).Kind)
        Assert.Equal("sound", TileStore.Tiles(2).SoundName)
        Assert.Equal(2.0, TileStore.Tiles(2).Facing)
        Dim r As BinaryReader = Reader(Sub(w) w.Write(CShort(101)))
        Assert.Equal(4008, ErrorOf(Sub() RenderQueue.LoadTileData(r, 15, -1)))
    End Sub

    <Fact>
    Public Sub LevelTilesAndShapes()
        Dim r As BinaryReader = Reader(Sub(w)
            w.Write(CShort(2))
            For i As Integer = 1 To 2
                w.Write(CByte(1)) : w.Write(&HFF) : w.Write(0) : w.Write(CByte(1)) : w.Write(CByte(2))
                For Each v As Short In New Short() {1, 2, 30, 40, 12, 3, 4, 5}
                    w.Write(v)
                Next
                w.Write(CShort(3))
                w.Write(CByte(1))
            Next
            w.Write(&H123456)
        End Sub)
        GameRoutines.ReadTileData(r, 9)
        Assert.Equal(2, TileSet.Count)
        Assert.Equal(30, LevelData.Tiles(2).Width)
        Assert.Equal(&H123456, FormSettings.BackColor)
        Assert.Equal(4006, ErrorOf(Sub() GameRoutines.ReadTileData(Reader(Sub(w) w.Write(CShort(0))), 9)))

        r = Reader(Sub(w)
            w.Write(CShort(2))
            For i As Integer = 1 To 2
                w.Write(CByte(i)) : w.Write(CShort(i)) : w.Write(1.0F) : w.Write(2.0F) : w.Write(3.0F) : w.Write(4.0F)
                w.Write(CByte(1)) : w.Write(CByte(0)) : w.Write(CByte(0)) : w.Write(CShort(10))
                w.Write(CByte(1)) : Col(w, Color.Red) : Col(w, Color.Blue)
                w.Write(CByte(2)) : Str(w, "go") : Str(w, "page2") : Str(w, "s.wav") : Str(w, "t.wav")
                Str(w, "shape" & i) : w.Write(CShort(1)) : w.Write(CShort(0))
            Next
        End Sub)
        GameRoutines.ReadShapeData(r, 15, -1)
        Assert.Equal(2, TitleColumns.ShapeCount)
        Assert.Equal("shape2", ShapeStore.Shapes(2).Caption)
        Assert.Equal("page2", ShapeStore.Shapes(1).ActionTarget)
        ' The board looks shapes (kinds 11 and 21) up in the table the reader fills.
        Dim caption As String = Nothing
        ShadingHelpers.LookupKindInfo(21, 2, caption, 0, 0)
        Assert.Equal("shape2", caption)
        Assert.Equal(4008, ErrorOf(Sub() GameRoutines.ReadShapeData(Reader(Sub(w) w.Write(CShort(1001))), 15, -1)))
    End Sub

    <Fact>
    Public Sub CatalogEntries()
        Dim r As BinaryReader = Reader(Sub(w)
            w.Write(2)
            Txt(w, "alfa") : w.Write(512L) : w.Write(100) : w.Write(77) : w.Write(CShort(10))
            Txt(w, "beta") : w.Write(740L) : w.Write(60) : w.Write(78) : w.Write(CShort(11))
        End Sub)
        BoardMaintenance.ReadCatalog(r)
        Assert.Equal(2, Catalog.EntryCount)
        Assert.Equal("beta", EntryNames.Items(2))
        Assert.Equal(740L, EntryOffsets.Items(2))
        Assert.Equal(100, ViewOptions.EntrySizes(1))
        Assert.Equal(11S, CatalogView.EntryTypes(2))
        Assert.Throws(Of InvalidDataException)(Sub() BoardMaintenance.ReadCatalog(Reader(Sub(w) w.Write(3))))
    End Sub

    <Fact>
    Public Sub TrackRecordsVersion10MoveSlot40()
        Dim r As BinaryReader = Reader(Sub(w)
            w.Write(CShort(2))
            For i As Integer = 1 To 2
                w.Write(CShort(1)) : w.Write(CShort(2)) : w.Write(CShort(3)) : w.Write(CShort(4))
                Col(w, Color.White)
                Txt(w, "Pagina " & i) : Txt(w, "desc")
                w.Write(CByte(1)) : w.Write(CByte(1)) : w.Write(CShort(30))
                Col(w, Color.Black)
                For j As Integer = 1 To 5
                    Txt(w, "x" & j)
                Next
                w.Write(CByte(0))
                w.Write(CByte(3))
                For j As Integer = 1 To 40
                    Dim used As Boolean = j <= 11 OrElse j = 40
                    w.Write(CByte(If(used, 1, 0)))
                    Txt(w, If(used, "t" & j, "")) : Txt(w, If(used, "f" & j & ".wav", ""))
                    w.Write(j * 10) : w.Write(j * 10 + 5) : w.Write(0)
                    w.Write(CShort(-1)) : w.Write(CShort(0)) : w.Write(CShort(0))
                    Txt(w, "")
                Next
                For j As Integer = 1 To 5
                    Txt(w, "c" & j)
                Next
            Next
        End Sub)
        MediaPlayerHelpers.ReadTrackRecords(r, 10, -1)
        Assert.Equal(r.BaseStream.Length, r.BaseStream.Position)
        With ViewGlobals.Tracks(2)
            Assert.Equal("Pagina 2", .Title)
            Assert.Equal(3, .Kind)
            Assert.Equal("x5", .ExtraTexts(5))
            ' Slot 40 of an old file goes to the highest unused slot.
            Assert.Equal("f40.wav", .SlotFiles(39))
            Assert.Equal(400, .SlotStarts(39))
            Assert.Equal("", .SlotFiles(40))
            Assert.Equal(-1, .SlotEnds(40))
            Assert.Equal("c5", .Comments(5))
        End With
        Assert.Equal(4008, ErrorOf(Sub() MediaPlayerHelpers.ReadTrackRecords(Reader(Sub(w) w.Write(CShort(101))), 10, -1)))
    End Sub

    <Fact>
    Public Sub StatisticsRows()
        Dim r As BinaryReader = Reader(Sub(w)
            w.Write(2)
            For i As Integer = 1 To 2
                Txt(w, "Anna" & i)
                w.Write(1000L * i) : w.Write(i) : w.Write(0) : w.Write(CShort(1)) : w.Write(0L)
                w.Write(0) : w.Write(0) : w.Write(0) : w.Write(CShort(0)) : w.Write(CShort(0)) : w.Write(0L)
                w.Write(0) : w.Write(0L) : w.Write(0) : w.Write(0) : w.Write(CShort(0)) : w.Write(CShort(0))
                w.Write(CByte(0)) : w.Write(0) : w.Write(0) : w.Write(0) : w.Write(0) : w.Write(0) : w.Write(0)
                w.Write(CByte(i))
            Next
        End Sub)
        MediaPlayerHelpers.ReadStatisticsTable(r)
        Assert.Equal(2, StatTable.RowCount)
        Assert.Equal("Anna2", StatNames.Names(2))
        Assert.Equal(2000L, StatTimes.Durations(2))
        Assert.Equal(CByte(2), FormHolder.Badge(2))
        Assert.Equal(r.BaseStream.Length, r.BaseStream.Position)
        Assert.Equal(4008, ErrorOf(Sub() MediaPlayerHelpers.ReadStatisticsTable(Reader(Sub(w) w.Write(1)))))
    End Sub

End Class
