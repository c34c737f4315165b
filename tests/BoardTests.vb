''' <summary>
''' The board: rebuild with its caches, zoom, edit and play mode, slot painting, clip regions,
''' the 50-step history and the step key.
''' </summary>
Public Class BoardTests

    ''' <summary>
    ''' Two entry groups (kind 41, items 1 and 2) of one line each, at (10, 20) and (40, 50).
    ''' </summary>
    Private Shared Sub FillEntryGroups()
        GameBoard.GroupCount = 2
        GameBoard.GroupZones = New Integer() {0, 41, 41}
        GameBoard.GroupItems = New Integer() {0, 1, 2}
        GameBoard.GroupIndexes = New Integer() {0, 1, 2}
        GameBoard.EntryFirstLine = New Integer() {0, 1, 2}
        GameBoard.EntryLastLine = New Integer() {0, 1, 2}
        GameBoard.LineBounds = New Rectangle() {Rectangle.Empty, New Rectangle(10, 20, 30, 12), New Rectangle(40, 50, 25, 14)}
        GameBoard.LineTexts = New String() {"", "one", "two"}
    End Sub

    <Fact>
    Public Sub RebuildKeepsCachedResourcesAndFreesTheRest()
        Dim kept As New Bitmap(4, 4)
        Dim leftover As New Bitmap(4, 4)
        Dim keptRegion As New Region(New Rectangle(1, 2, 3, 4))
        Dim leftoverRegion As New Region(New Rectangle(5, 5, 5, 5))
        Try
            FillEntryGroups()
            ImageCache.Items = New List(Of Image) From {kept, leftover}
            GameBoard.PieceCount = 2
            GameBoard.PieceKinds = New Integer() {0, 1, 1}
            GameBoard.PieceIds = New Integer() {0, 7, 8}
            GameBoard.CachedPieceCount = 1
            GameBoard.CachedPieceKinds = New Integer() {0, 1}
            GameBoard.CachedPieceIds = New Integer() {0, 7}
            GameBoard.CachedPieceHandles = New Integer() {0, 42}
            GameBoard.SpriteCount = 2
            GameBoard.SpriteKinds = New Integer() {0, 41, 41}
            GameBoard.SpriteIds = New Integer() {0, 1, 2}
            GameBoard.CachedSpriteCount = 2
            GameBoard.CachedSpriteKinds = New Integer() {0, 41, 41}
            GameBoard.CachedSpriteIds = New Integer() {0, 1, 9}
            GameBoard.CachedSpriteImageIds = New Integer() {0, 0, 1}
            GameBoard.CachedSpriteRegions = New Region() {Nothing, keptRegion, leftoverRegion}

            BoardMaintenance.RefreshBoardResources(2)

            Assert.Equal(42, GameBoard.PieceHandles(1))
            Assert.Equal(43, GameBoard.PieceHandles(2))
            Assert.Equal(0, GameBoard.SpriteImageIds(1))
            Assert.Same(keptRegion, GameBoard.SpriteRegions(1))
            ' The leftover image is freed and its slot takes the image loaded for sprite 2.
            Assert.Equal(1, GameBoard.SpriteImageIds(2))
            Assert.NotSame(leftover, ImageCache.Items(1))
            Assert.Equal(New Size(25, 14), ImageCache.Items(1).Size)
            Using g As Graphics = Graphics.FromImage(kept)
                Assert.Equal(New RectangleF(40, 50, 25, 14), GameBoard.SpriteRegions(2).GetBounds(g))
            End Using
            ' Mode 2 disposes the leftover cached region.
            Assert.Equal(1, GameBoard.CachedSpriteCount)
            Assert.Null(GameBoard.CachedSpriteRegions(1))
        Finally
            GameBoard.PieceCount = 0
            GameBoard.SpriteCount = 0
            GameBoard.CachedPieceCount = 0
            GameBoard.CachedSpriteCount = 0
            GameBoard.GroupCount = 0
            ImageCache.Items = Nothing
            kept.Dispose()
        End Try
    End Sub

End Class
