''' <summary>
''' The media file header check and the pictures of the cells.
''' </summary>
Public Class PictureTests

    <Fact>
    Public Sub MediaHeaderGivesTheVersionIndex()
        Dim ids() As String = {"ver00001", "ver00002"}
        Dim found As Boolean
        Dim index As Integer
        Dim header As Func(Of String, BinaryReader) = Function(text) New BinaryReader(New MemoryStream(System.Text.Encoding.ASCII.GetBytes(text)))
        MediaTools.ReadHeader(header("GLmediatoolsLezioniver00002"), "Lezioni", ids, found, index)
        Assert.True(found)
        Assert.Equal(1, index)
        MediaTools.ReadHeader(header("GLmediatoolsLezioniver00009"), "Lezioni", ids, found, index)
        Assert.False(found)
        MediaTools.ReadHeader(header("GLmediatoolsLez"), "Lezioni", ids, found, index)
        Assert.False(found)
    End Sub

    <Fact>
    Public Sub CellPictureChecksItsSize()
        Dim path As String = TestMedia.WritePicture(3, 2, Color.Transparent)
        Dim saved() As CellTable.CellEntry = CellTable.Cells
        Try
            ' The message templates come from the language file.
            EncodingOptions.SizeMismatchText = "size HHH1"
            PictureMessages.NotFoundText = "missing HHH1"
            LoadMessages.LoadFailedText = "bad HHH1"
            CellTable.Cells = New CellTable.CellEntry(3) {}
            CellTable.Cells(1).PicturePath = path : CellTable.Cells(1).PictureWidth = 3 : CellTable.Cells(1).PictureHeight = 2
            CellTable.Cells(2).PicturePath = path : CellTable.Cells(2).PictureWidth = 4 : CellTable.Cells(2).PictureHeight = 2
            CellTable.Cells(3).PicturePath = path & ".none"
            For i As Integer = 1 To 3
                PlayerRoutines.LoadCellPicture(i, i, 0)
            Next
            Assert.Equal({0, -3, -1}, {GameBoard.PictureStatus(1), GameBoard.PictureStatus(2), GameBoard.PictureStatus(3)})
            Assert.Equal(3, GameBoard.Pictures(1).Width)
            Assert.Equal(path, GameBoard.PicturePaths(2))
            Assert.StartsWith("missing " & path, GameBoard.PictureMessages(3))
        Finally
            TestMedia.ReleasePictures(3)
            CellTable.Cells = saved
            EncodingOptions.SizeMismatchText = Nothing
            PictureMessages.NotFoundText = Nothing
            LoadMessages.LoadFailedText = Nothing
            File.Delete(path)
        End Try
    End Sub

    <Fact>
    Public Sub BitmapIsWrittenRowByRow()
        Dim data As New MemoryStream()
        Dim writer As New BinaryWriter(data)
        Using picture As New Bitmap(2, 2, Imaging.PixelFormat.Format24bppRgb)
            picture.SetPixel(1, 1, Color.FromArgb(10, 20, 30))
            PlayerRoutines.WriteBitmap(writer, picture)
        End Using
        PlayerRoutines.WriteBitmap(writer, Nothing)
        ' 2 pixels of 3 bytes make a row of 8 bytes, so 16 bytes for the two rows.
        Assert.Equal(12 + 16 + 4, CInt(data.Length))
        data.Position = 0
        Dim reader As New BinaryReader(data)
        Dim copy As Bitmap = Nothing
        BitmapReader.ReadBitmap(reader, copy)
        Assert.Equal(Color.FromArgb(10, 20, 30).ToArgb(), copy.GetPixel(1, 1).ToArgb())
        BitmapReader.ReadBitmap(reader, copy)
        Assert.Null(copy)
    End Sub

End Class
