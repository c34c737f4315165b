''' <summary>
''' Opening an item: the archive's catalogue, its signed board entry, and the board read behind
''' the signature check.
''' </summary>
Public Class OpenItemTests

    <Fact>
    Public Sub OpenItemReadsTheCatalogueAndStopsAtTheSignature()
        Dim path As String = System.IO.Path.GetTempFileName()
        Using writer As New BinaryWriter(File.Create(path))
            writer.Write(2)
            CanvasTools.WriteUnicodeString(writer, "Animali")
            writer.Write(200L) : writer.Write(20) : writer.Write(0) : writer.Write(CShort(10))
            CanvasTools.WriteUnicodeString(writer, "Colori")
            writer.Write(400L) : writer.Write(20) : writer.Write(0) : writer.Write(CShort(10))
            writer.Write(New Byte(600) {})
        End Using
        Try
            SoundAssets.FileName = ""
            ' No row hit: nothing is opened.
            Navigator.OpenItem(2, 0, 0, -1, "", True)
            Assert.Equal("", SoundAssets.FileName)
            ' The file's catalogue gives the paged list's rows, each opening its entry of the file.
            RegionState.Open(1, path, 0, "", 0, 0)
            Assert.Equal(New String() {Nothing, "Animali", "Colori"}, GameBoard.GroupNames)
            RecorderState.IsActive = True
            TestMedia.CloseDialogs(Sub() Navigator.OpenItem(2, 0, 0, 2, GameBoard.ItemPaths(2), True))
            Assert.Equal(path, ArchiveInfo.FilePath)
            Assert.Equal(2, Catalog.EntryCount)
            Assert.Equal(400L, EntryOffsets.Items(2))
            Assert.Equal("Colori", WaveApi.DeviceName)
            ' The entry's signature cannot be checked without the key, so nothing is loaded.
            Assert.False(RecorderState.IsActive)
            Assert.StartsWith("91 ", LineBuffer.LastError)
        Finally
            GameBoard.GroupNames = Nothing : GameBoard.ItemPaths = Nothing
            SoundAssets.FileName = ""
            ArchiveInfo.FilePath = ""
            WaveApi.DeviceName = Nothing
            Catalog.EntryCount = 0 : EntryNames.Items = Nothing : EntryOffsets.Items = Nothing
            File.Delete(path)
        End Try
    End Sub

    <Fact>
    Public Sub BoardEntryFillsTheRecordTables()
        Dim saved() As PieceTypes.FrameRecord = CellTable.Frames
        Try
            Dim data As New MemoryStream()
            Dim w As New BinaryWriter(data)
            w.Write(CShort(18))
            w.Write(CShort(2))
            RecordReaderTests.WriteFrame(w, "Pagina 1", "")
            RecordReaderTests.WriteFrame(w, "Pagina 2", "")
            For i As Integer = 1 To 6
                w.Write(CShort(0))
            Next
            w.Flush()
            data.Position = 0
            StreamDecoder.Decode(data)
            Dim reader As New BinaryReader(SoundAssets.DecodedStream)
            BoardSerializer.ReadBoard(reader)
            Assert.Equal(2, RecordHeader.FrameCount)
            Assert.Equal("Pagina 2", CellTable.Frames(2).Caption)
            Assert.Equal(0, ChartState.ChartCount)
            Assert.Equal(data.Length, data.Position)
            ' A table count out of range stops the board with 4008.
            data.SetLength(0)
            w.Write(CShort(18)) : w.Write(CShort(0)) : w.Write(CShort(1001))
            w.Flush()
            data.Position = 0
            Assert.Equal(4008, FileReadTests.ErrorOf(Sub() BoardSerializer.ReadBoard(reader)))
        Finally
            CellTable.Frames = saved
            RecordHeader.FrameCount = If(saved Is Nothing, 0, saved.Length - 1)
            SoundAssets.DecodedStream = Nothing
            ChartState.ChartCount = 0 : ScreenLayout.MaskCount = 0
        End Try
    End Sub

End Class
