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

    ''' <summary>
    ''' Shape 1 (zone 21) placed on page 1 at offset (100, 50), page scale 1.
    ''' </summary>
    Private Shared Sub FillShape()
        ShapeStore.Shapes = New ShapeTypes.ShapeRecord(1) {}
        ShapeStore.Shapes(1).Placement = 1
        ShapeStore.Shapes(1).PageIndex = 1
        ShapeStore.Shapes(1).OffsetX = 100
        ShapeStore.Shapes(1).OffsetY = 50
        CellTable.Frames = New PieceTypes.FrameRecord(1) {}
        CellTable.Frames(1).Scale = 1
        GameBoard.PageRects = New Rectangle(1) {}
        PieceLayout.Pieces = New PieceTransform(1) {}
    End Sub

    <Fact>
    Public Sub ZoomIsClampedAndMovesTheLabelRegions()
        Dim savedScale As Single = ZoomSettings.BaseScale
        MainHost.Main = Nothing
        StartUp.CreateWindows()
        Try
            FillShape()
            ShapeStore.Shapes(1).Width = 40
            ShapeStore.Shapes(1).Height = 20
            GameBoard.LabelCount = 1
            GameBoard.LabelKinds(1) = 21
            GameBoard.LabelIds = New Integer() {0, 1}
            ZoomSettings.BaseScale = 0.5F
            BoardMaintenance.SetZoom(4)
            Assert.Equal(2.0F, GameBoard.Zoom)
            Using bitmap As New Bitmap(1, 1), g As Graphics = Graphics.FromImage(bitmap)
                Assert.Equal(New RectangleF(50, 25, 20, 10), GameBoard.LabelRegions(1).GetBounds(g))
            End Using
            ' The scaled zoom is kept between 1 and 21.
            BoardMaintenance.SetZoom(60)
            Assert.Equal(21.0F, GameBoard.ScaledZoom)
            BoardMaintenance.SetZoom(1)
            Assert.Equal(1.0F, GameBoard.Zoom)
            ' A view's zoom: its scale, times its layout's factor for a page view (kind 1), at
            ' 96 dpi.
            Dim viewZoom As Single
            ViewData.Views = New ViewEntry(2) {}
            ViewData.Views(1).Kind = 1 : ViewData.Views(1).Scale = 1.5F : ViewData.Views(1).LayoutIndex = 1
            ViewData.Views(2).Kind = 2 : ViewData.Views(2).Scale = 1.5F : ViewData.Views(2).LayoutIndex = 1
            CellTable.Layouts = New CellTable.LayoutEntry(1) {}
            CellTable.Layouts(1).Factor = 2
            CoreRoutines.GetZoomLevel(1, viewZoom)
            Assert.Equal(3.0F, viewZoom)
            CoreRoutines.GetZoomLevel(2, viewZoom)
            Assert.Equal(1.5F, viewZoom)
        Finally
            ZoomSettings.BaseScale = savedScale
            GameBoard.LabelCount = 0
            GameBoard.LabelRegions(1) = Nothing
            GameBoard.Zoom = 1
            GameBoard.ZoomFactor = 0
            TestMedia.CloseWindows()
        End Try
    End Sub

    <Fact>
    Public Sub RotatedItemIsClippedToItsTurnedBounds()
        Dim area As Region = Nothing
        Try
            FillShape()
            GameBoard.ZoomFactor = 1
            PieceLayout.Pieces(1).Rotated = True
            PieceLayout.Pieces(1).Angle = 45
            RegionLayout.ComputeClipRegion(21, 1, area)
            ' A 6 x 6 label at (100, 50) turned about its centre (103, 53) becomes a diamond.
            Assert.True(area.IsVisible(103.0F, 48.9F))
            Assert.False(area.IsVisible(100.3F, 50.3F))
            area.Dispose()
            PieceLayout.Pieces(1).Rotated = False
            RegionLayout.ComputeClipRegion(21, 1, area)
            Assert.True(area.IsVisible(100.3F, 50.3F))
        Finally
            If area IsNot Nothing Then area.Dispose()
            GameBoard.ZoomFactor = 0
        End Try
    End Sub

    <Fact>
    Public Sub TheFirstRepaintPaintsTheSlotsIntoTheMainWindowAndThePlayersBoard()
        MainHost.Main = Nothing
        StartUp.CreateWindows()
        Dim main As MainWindow = MainHost.Main
        Try
            main.ClientSize = New Size(300, 200)
            GameBoard.SlotCount = 1
            GameBoard.SlotLayers = New Integer() {0, 1}
            GameBoard.SlotBitmapIndex = New Integer() {0, -1}
            ReDim Preserve LayerTable.Layers(1)
            LayerTable.Layers(1).Kind = 4
            LayerTable.Layers(1).Caption = ""
            GameBoard.LayerBounds = New Rectangle() {Rectangle.Empty, New Rectangle(10, 10, 120, 90)}
            PanelStyle.BackColor = Color.Blue
            StyleState.LineColor = Color.Red

            PlayerRoutines.FinishSetup()

            Dim picture As Bitmap = IconColumns.CanvasBitmap
            Assert.Same(picture, main.picVideo.Image)
            ' The player's board canvas shows the same board.
            Using shown As New Bitmap(140, 110), g As Graphics = Graphics.FromImage(shown)
                GetType(Control).GetMethod("OnPaint", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(FormRegistry.PlayerForm.BoardCanvas, New Object() {New PaintEventArgs(g, New Rectangle(0, 0, 140, 110))})
                Assert.Equal(Color.Blue.ToArgb(), shown.GetPixel(15, 15).ToArgb())
            End Using
            Assert.Equal(main.picVideo.BackColor.ToArgb(), picture.GetPixel(5, 5).ToArgb())
            Assert.Equal(Color.Blue.ToArgb(), picture.GetPixel(15, 15).ToArgb())
            ' Inside the 2-pixel border the header takes two thirds of the 86 pixels; the title
            ' line closes it and the footer line follows.
            Assert.Equal(Color.Red.ToArgb(), picture.GetPixel(50, 67).ToArgb())
            Assert.Equal(Color.Red.ToArgb(), picture.GetPixel(50, 68).ToArgb())
            Assert.Equal(Color.Blue.ToArgb(), picture.GetPixel(50, 80).ToArgb())
        Finally
            GameBoard.SlotCount = 0
            TestMedia.CloseWindows()
        End Try
    End Sub

    <Fact>
    Public Sub ProgressBarIsPaintedOnTheCanvas()
        StartUp.CreateWindows()
        Dim main As MainWindow = MainHost.Main
        Try
            main.ClientSize = New Size(300, 200)
            CanvasHelpers.CreateCanvas()
            Assert.Equal(New Size(300, 200), IconColumns.CanvasBitmap.Size)
            Using bar As New Panel()
                bar.Size = New Size(200, 10)
                bar.BackColor = Color.White
                CanvasHelpers.DrawProgressBar(2, 3, 7, bar, CanvasState.CanvasGraphics)
            End Using
            ' 3 of 7 is 42 percent: 84 pixels in the first colour of set 2, the rest background.
            Assert.Equal(Color.FromArgb(240, 0, 0).ToArgb(), IconColumns.CanvasBitmap.GetPixel(83, 5).ToArgb())
            Assert.Equal(Color.White.ToArgb(), IconColumns.CanvasBitmap.GetPixel(84, 5).ToArgb())
        Finally
            TestMedia.CloseWindows()
        End Try
    End Sub

    <Fact>
    Public Sub LayerSlotsBecomePiecesWithTheirRegions()
        Dim unitRegion As New Region(New Rectangle(1, 2, 30, 40))
        Try
            GameBoard.PieceCount = 0
            GameBoard.CurrentLayer = 1
            ReDim Preserve LayerTable.Layers(1)
            With LayerTable.Layers(1)
                .Kind = 1
                .TypeIds = New Integer(80) {}
                .SubIds = New Integer(80) {}
                .Levels = New Integer(80) {}
                .Names = New String(80) {}
                .Captions = New String(80) {}
                .Tips = New String(80) {}
                .Notes = New String(80) {}
                .Tags = New String(80) {}
                .Owners = New Integer(80) {}
                .Facings = New Integer(80) {}
                .TypeIds(3) = 21
                .SubIds(3) = 2
                .TypeIds(5) = 21
                .SubIds(5) = 9
            End With
            GameBoard.UnitCount = 1
            GameBoard.UnitTypes = New Integer() {0, 21}
            GameBoard.UnitSubTypes = New Integer() {0, 2}
            GameBoard.UnitRegions = New Region() {Nothing, unitRegion}

            ModelReader.BuildRegions()

            ' Slot 3 matches unit 1; slot 5 matches nothing and is not the base.
            Assert.Equal(1, GameBoard.PieceCount)
            Assert.Equal(21, GameBoard.PieceKinds(1))
            Assert.Equal(1, GameBoard.PieceIds(1))
            Assert.NotSame(unitRegion, GameBoard.PieceRegions(1))
            Using bitmap As New Bitmap(1, 1), g As Graphics = Graphics.FromImage(bitmap)
                Assert.Equal(New RectangleF(1, 2, 30, 40), GameBoard.PieceRegions(1).GetBounds(g))
            End Using
        Finally
            GameBoard.PieceCount = 0
            GameBoard.UnitCount = 0
            GameBoard.CurrentLayer = 0
            unitRegion.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub HistoryKeepsTheLastFiftyStepsUntilEditModeClearsIt()
        Try
            TestMedia.StartLesson(1)
            CurrentPage.Image = New Bitmap(2, 2)
            ResourceTables.Pages = New ResourceTables.PageEntry(0) {}
            PageSelection.PageNumber = 0
            For stepNumber As Integer = 1 To 52
                RegionLayout.InitializeNames("step" & stepNumber)
            Next
            Assert.Equal("step52", RecentHistory.Names(1))
            Assert.Equal("step3", RecentHistory.Names(50))
            Assert.NotNull(RecentImages.Images(50))

            BoardMaintenance.SetEditMode(1)
            Assert.True(EditState.IsEditing)
            Assert.Equal(1, AppForms.BoardForm.Mode)
            Assert.Null(RecentHistory.Names(1))
            Assert.Null(RecentImages.Images(50))
        Finally
            UndoHistory.Reset()
            CurrentPage.Image.Dispose()
            CurrentPage.Image = Nothing
            EditState.IsEditing = False
            TestMedia.EndLesson()
        End Try
    End Sub

    <Fact>
    Public Sub ReturnInThePlayerAdvancesTheStep()
        Dim player As New AudioPlayerForm()
        Dim first As New Bitmap(1, 1)
        Dim second As New Bitmap(1, 1)
        Try
            QuickMode.IsActive = True
            GameBoard.ItemCount = 2
            GameBoard.FilledCount = 1
            Playback.SceneIndex = 1
            ScreenLayout.StepIndex = 1
            GameBoard.LastStep = New Integer() {0, 2, 3}
            GameBoard.StepPieces = New Integer() {0, 1, 2, 1}
            GameBoard.PieceImages = New Image() {Nothing, first, second}
            GameBoard.SceneCaptions = New String() {"", "first scene", "second scene"}

            player.HandleKeyDown(player, New KeyEventArgs(Keys.Return))
            Assert.Equal(2, ScreenLayout.StepIndex)
            Assert.Same(second, RefreshOverlay.CurrentImage)
            Assert.Equal("first scene", SceneInfo.Caption)
            ' Past the scene's last step the next scene begins.
            player.HandleKeyDown(player, New KeyEventArgs(Keys.Return))
            Assert.Equal(2, Playback.SceneIndex)
            Assert.Same(first, RefreshOverlay.CurrentImage)
            Assert.Equal("second scene", SceneInfo.Caption)
        Finally
            QuickMode.IsActive = False
            GameBoard.ItemCount = 0
            GameBoard.FilledCount = 0
            RefreshOverlay.CurrentImage = Nothing
            DisplayConfig.ShownImage = Nothing
            player.Dispose()
            first.Dispose()
            second.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub RegionsArePaintedByTheirKind()
        Using picture As New Bitmap(100, 60)
            Dim soundRegion As New Region(New Rectangle(0, 0, 20, 20))
            Dim layerRegion As New Region(New Rectangle(40, 0, 50, 50))
            Try
                GameBoard.Canvas = Graphics.FromImage(picture)
                GameBoard.Surface = GameBoard.Canvas
                GameBoard.RegionKinds = New Integer() {0, 6, 2}
                GameBoard.RegionPositions = New Integer() {0, 1, 1}
                SessionAudioSettings.SoundEntries = New PieceTypes.SoundEntry(1) {}
                SessionAudioSettings.SoundEntries(1).FillColor = Color.Green
                GameBoard.ScreenLayers = New Integer() {0, 0, 1}
                GameBoard.LayerBounds = New Rectangle() {Rectangle.Empty, New Rectangle(40, 0, 50, 50)}
                SlotPanels.Panels = New SlotPanel(1) {}
                SlotPanels.Panels(1).HasBorder = True
                LayerStore.Layers = New LayerStyle(1) {}
                LayerStore.Layers(1).HasOverlay = True
                ColorTable.Entries = New ColorEntry(1) {}
                ColorTable.Entries(1).ItemColor = Color.Magenta
                LayerStore.Layers(1).BorderStyle = 1
                LayerStore.Layers(1).BorderColor = Color.Red
                LayerStore.Layers(1).CellHeight = 10
                LayerStore.Layers(1).UseCellSize = True
                PanelStyle.BackColor = Color.Blue
                ' A tile on the layer, as the tile reader leaves it.
                CryptoSettings.TileCount = 1
                TileStore.Tiles = New TileTypes.TileRecord(1) {}
                TileStore.Tiles(1).Left = 60 : TileStore.Tiles(1).Top = 30
                TileStore.Tiles(1).Right = 80 : TileStore.Tiles(1).Bottom = 45
                TileStore.Tiles(1).BackColor = Color.Yellow
                StartUp.CreateWindows()

                ShadingHelpers.DispatchRegionOp(1, soundRegion)
                ShadingHelpers.DispatchRegionOp(2, layerRegion)

                Assert.Equal(Color.Green.ToArgb(), picture.GetPixel(5, 5).ToArgb())
                Assert.Equal(0, picture.GetPixel(25, 5).ToArgb())
                ' The overlay colour fills the layer's 2-pixel border; inside it the layer is
                ' filled and ruled every 10 pixels, the first line at 2 + 9.
                Assert.Equal(Color.Magenta.ToArgb(), picture.GetPixel(41, 20).ToArgb())
                Assert.Equal(Color.Magenta.ToArgb(), picture.GetPixel(60, 1).ToArgb())
                Assert.Equal(Color.Blue.ToArgb(), picture.GetPixel(45, 5).ToArgb())
                Assert.Equal(Color.Red.ToArgb(), picture.GetPixel(45, 11).ToArgb())
                Assert.Equal(Color.Red.ToArgb(), picture.GetPixel(45, 21).ToArgb())
                ' The tile lies over the ruled background.
                Assert.Equal(Color.Yellow.ToArgb(), picture.GetPixel(70, 39).ToArgb())
                Assert.Equal(Color.Blue.ToArgb(), picture.GetPixel(85, 35).ToArgb())
            Finally
                CryptoSettings.TileCount = 0
                ColorTable.Entries = Nothing
                GameBoard.Canvas.Dispose()
                TestMedia.CloseWindows()
                soundRegion.Dispose()
                layerRegion.Dispose()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub PlayModeDrawsTheLayersAndLocksTheTools()
        Using picture As New Bitmap(100, 60)
            Try
                TestMedia.StartLesson(1)
                GameBoard.Canvas = Graphics.FromImage(picture)
                GameBoard.Surface = GameBoard.Canvas
                GameBoard.ScreenLayers = New Integer() {0, 1}
                GameBoard.LayerBounds = New Rectangle() {Rectangle.Empty, New Rectangle(10, 10, 30, 30)}
                SlotPanels.Panels = New SlotPanel(1) {}
                LayerStore.Layers = New LayerStyle(1) {}
                PanelStyle.BackColor = Color.Blue
                EditState.IsEditing = True

                BoardMaintenance.SetEditMode(2)

                Assert.Equal(2, AppForms.BoardForm.Mode)
                Assert.False(EditState.IsEditing)
                Assert.False(ToolBar.Enabled)
                Assert.Equal(Color.Blue.ToArgb(), picture.GetPixel(20, 20).ToArgb())
                Assert.Equal(0, picture.GetPixel(5, 5).ToArgb())
            Finally
                ToolBar.Enabled = True
                GameBoard.Canvas.Dispose()
                TestMedia.EndLesson()
                GameBoard.ScreenLayers = Nothing
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub ReloadResetsTheBoardAndRedrawsItInItsTheme()
        MainHost.Main = Nothing
        StartUp.CreateWindows()
        Dim main As MainWindow = MainHost.Main
        Try
            main.ClientSize = New Size(300, 200)
            GameBoard.SlotCount = 0
            GameBoard.PieceCount = 2
            GameBoard.Pieces = New Image(2) {}
            StyleTable.Entries = New StyleTable.StyleEntry(2) {}
            StyleTable.Entries(2).PanelBackColor = Color.Navy
            GameBoard.ThemeIndex = 2
            CryptoSettings2.IsLocked = True

            ' A locked board is emptied but not loaded again.
            BoardMaintenance.ReloadBoard()
            Assert.Equal(0, GameBoard.PieceCount)
            Assert.Null(IconColumns.CanvasBitmap)

            CryptoSettings2.IsLocked = False
            BoardMaintenance.ReloadBoard()
            Assert.Equal(Color.Navy.ToArgb(), PanelStyle.BackColor.ToArgb())
            Assert.Equal(main.picVideo.BackColor.ToArgb(), IconColumns.CanvasBitmap.GetPixel(5, 5).ToArgb())
        Finally
            CryptoSettings2.IsLocked = False
            TestMedia.CloseWindows()
        End Try
    End Sub

    <Fact>
    Public Sub MaximisingTheWindowRemakesTheCanvasAtItsSize()
        MainHost.Main = Nothing
        StartUp.CreateWindows()
        Dim main As MainWindow = MainHost.Main
        Try
            main.ClientSize = New Size(120, 80)
            CanvasHelpers.CreateCanvas()
            GameBoard.SlotCount = 1
            GameBoard.SlotLayers = New Integer() {0, 1}
            GameBoard.SlotBitmapIndex = New Integer() {0, -1}
            ReDim Preserve LayerTable.Layers(1)
            LayerTable.Layers(1).Kind = 4
            GameBoard.LayerBounds = New Rectangle() {Rectangle.Empty, New Rectangle(10, 10, 50, 50)}
            PanelStyle.BackColor = Color.Blue
            main.ClientSize = New Size(260, 140)
            main.WindowState = FormWindowState.Maximized
            StartUp.ChangeWindowState(main, EventArgs.Empty)
            Assert.Equal(main.ClientSize, IconColumns.CanvasBitmap.Size)
            ' The board is painted again in the new picture.
            Assert.Equal(Color.Blue.ToArgb(), IconColumns.CanvasBitmap.GetPixel(15, 15).ToArgb())
            Assert.NotEqual(New Size(120, 80), IconColumns.CanvasBitmap.Size)
            Assert.Same(IconColumns.CanvasBitmap, main.picVideo.Image)
            ' Restored, the window is laid out again as the active view.
            main.WindowState = FormWindowState.Normal
            StartUp.ChangeWindowState(main, EventArgs.Empty)
            Assert.Same(main, SheetViews.ActiveView)
            Assert.Equal(main.ClientSize, IconColumns.CanvasBitmap.Size)
            Assert.Equal(Color.Blue.ToArgb(), IconColumns.CanvasBitmap.GetPixel(15, 15).ToArgb())
        Finally
            GameBoard.SlotCount = 0
            SheetViews.ActiveView = Nothing
            TestMedia.CloseWindows()
        End Try
    End Sub

    <Fact>
    Public Sub ALoadEndingInAPageRestoresTheViewAndRepaintsTheMarkedItems()
        Dim result As Integer
        Dim sound As String = TestMedia.WriteWave(5000)
        Dim soundRegion As New Region(New Rectangle(0, 0, 20, 20))
        Dim otherRegion As New Region(New Rectangle(30, 0, 20, 20))
        Dim layerRegion As New Region(New Rectangle(60, 0, 20, 20))
        Dim shapeRegion As New Region(New Rectangle(60, 0, 5, 20))
        Try
            TestMedia.StartLesson(1)
            MainHost.Main.ClientSize = New Size(300, 200)
            BoardMaintenance.ReadBoardEntry(LoaderTests.BoardEntry(New String() {"Pagina 1"}, "", sounds:={sound}), Nothing)
            GameBoard.RegionCount = 3
            GameBoard.Regions = New Region() {Nothing, soundRegion, otherRegion, layerRegion}
            GameBoard.RegionKinds = New Integer() {0, 6, 6, 2}
            GameBoard.RegionPositions = New Integer() {0, 1, 2, 1}
            SessionAudioSettings.SoundEntries = New PieceTypes.SoundEntry(2) {}
            SessionAudioSettings.SoundEntries(1).FillColor = Color.Green
            SessionAudioSettings.SoundEntries(2).FillColor = Color.Red
            ' A marked picture item on a layer region is repainted only within its shape.
            GameBoard.ScreenLayers = New Integer() {0, 0, 0, 1}
            GameBoard.LayerBounds = New Rectangle() {Rectangle.Empty, New Rectangle(60, 0, 20, 20)}
            SlotPanels.Panels = New SlotPanel(1) {}
            LayerStore.Layers = New LayerStyle(1) {}
            PanelStyle.BackColor = Color.Navy
            GameBoard.ShapeRegions = New Region() {Nothing, shapeRegion}
            GameBoard.ItemShapes = New Integer() {0, 0, 0, 1}
            GameBoard.ItemCount = 3
            GameBoard.ItemRegions = New Region() {Nothing, soundRegion, otherRegion, layerRegion}
            GameBoard.ItemKinds = New Integer() {0, 6, 6, 22}
            GameBoard.ItemMarked = New Boolean() {False, True, False, True}
            RegionPainter.SelectedIndex = 0
            GameBoard.SpriteCount = 1
            GameBoard.SpriteKinds = New Integer() {0, 11}
            GameBoard.SpriteIds = New Integer() {0, 1}
            GameBoard.SpriteImageIds = New Integer() {0, -1}
            GameBoard.SpriteRegions = New Region() {Nothing, otherRegion}

            ' The page, with its sound, plays while the load goes on; the load ends within it.
            PointerLayout.NextPressed = True
            General.RunPage(1, 1, 100000, -1, result)
            Assert.Equal(12, FrameCounter.LoadStage)

            ' Only the marked item's region is painted again.
            Assert.Equal(Color.Green.ToArgb(), IconColumns.CanvasBitmap.GetPixel(5, 5).ToArgb())
            Assert.NotEqual(Color.Red.ToArgb(), IconColumns.CanvasBitmap.GetPixel(35, 5).ToArgb())
            Assert.Equal(Color.Navy.ToArgb(), IconColumns.CanvasBitmap.GetPixel(62, 5).ToArgb())
            Assert.NotEqual(Color.Navy.ToArgb(), IconColumns.CanvasBitmap.GetPixel(70, 5).ToArgb())
            Assert.True(AppForms.BoardForm.IsUpdating)
            ' The rebuild keeps the sprite's own region.
            Assert.Same(otherRegion, GameBoard.SpriteRegions(1))
        Finally
            File.Delete(sound)
            FrameCounter.LoadStage = 0 : SizeColumns.EndStage = 0
            GameBoard.SpriteCount = 0
            GameBoard.CachedSpriteCount = 0
            GameBoard.RegionCount = 0
            GameBoard.ItemCount = 0
            TestMedia.EndLesson()
            GameBoard.ScreenLayers = Nothing
            GameBoard.ShapeRegions = Nothing
            soundRegion.Dispose()
            otherRegion.Dispose()
            layerRegion.Dispose()
            shapeRegion.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub ASlotsPictureIsDrawnWhenTheLoadEndsAndShrinksAtTheNextZoomItem()
        Dim result As Integer
        Dim path As String = TestMedia.WritePicture(30, 20, Color.Lime)
        Dim sound As String = TestMedia.WriteWave(5000)
        Dim savedCells() As CellTable.CellEntry = CellTable.Cells
        Try
            TestMedia.StartLesson(1)
            MainHost.Main.ClientSize = New Size(300, 200)
            BoardMaintenance.ReadBoardEntry(LoaderTests.BoardEntry(New String() {"Pagina 1"}, "", "Animali"), Nothing)
            ' Slot 1 shows layer 1 and cell 1, whose picture the load is to read.
            CellTable.Cells = New CellTable.CellEntry(1) {}
            CellTable.Cells(1).PicturePath = path : CellTable.Cells(1).PictureWidth = 30 : CellTable.Cells(1).PictureHeight = 20
            GameBoard.SlotCount = 1
            GameBoard.SlotLayers = New Integer() {0, 1}
            GameBoard.SlotEntry = New Integer() {0, 1}
            GameBoard.SlotBitmapIndex = New Integer() {0, -2}
            GameBoard.LayerBounds = New Rectangle() {Rectangle.Empty, New Rectangle(10, 10, 120, 90)}
            ' The page plays its sound while the load goes on; the load ends within it.
            PageMedia.SoundFiles(1) = sound
            PointerLayout.NextPressed = True
            General.RunPage(1, 1, 100000, -1, result)
            ' The picture lies on the slot's header, inside its 2-pixel border, in the main
            ' window's picture and on the player's board canvas.
            Assert.Equal(Color.Lime.ToArgb(), IconColumns.CanvasBitmap.GetPixel(35, 25).ToArgb())
            Using shown As New Bitmap(140, 110), g As Graphics = Graphics.FromImage(shown)
                GetType(Control).GetMethod("OnPaint", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(FormRegistry.PlayerForm.BoardCanvas, New Object() {New PaintEventArgs(g, New Rectangle(0, 0, 140, 110))})
                Assert.Equal(Color.Lime.ToArgb(), shown.GetPixel(35, 25).ToArgb())
            End Using
            ' Zoom item 1 (level 2) halves the board's sizes: the board is painted again with the
            ' picture 15 x 10.
            MainHost.Main.ZoomMenu.MenuItems(1).PerformClick()
            Assert.Equal(Color.Lime.ToArgb(), IconColumns.CanvasBitmap.GetPixel(20, 15).ToArgb())
            Assert.NotEqual(Color.Lime.ToArgb(), IconColumns.CanvasBitmap.GetPixel(35, 25).ToArgb())
        Finally
            BoardMaintenance.SetZoom(1)
            TestMedia.ReleasePictures(12)
            CellTable.Cells = savedCells
            GameBoard.SlotCount = 0
            FrameCounter.LoadStage = 0 : SizeColumns.EndStage = 0
            TestMedia.EndLesson()
            File.Delete(path)
            File.Delete(sound)
        End Try
    End Sub

    <Fact>
    Public Sub DashPatternFollowsTheOutlineLengths()
        Try
            ' An open run (0,0)-(3,4)-(3,10) and a closed 10 x 10 square.
            GameBoard.PointX(1) = 0 : GameBoard.PointY(1) = 0
            GameBoard.PointX(2) = 3 : GameBoard.PointY(2) = 4
            GameBoard.PointX(3) = 3 : GameBoard.PointY(3) = 10
            GameBoard.PointX(4) = 0 : GameBoard.PointY(4) = 0
            GameBoard.PointX(5) = 10 : GameBoard.PointY(5) = 0
            GameBoard.PointX(6) = 10 : GameBoard.PointY(6) = 10
            GameBoard.PointX(7) = 0 : GameBoard.PointY(7) = 10
            GameBoard.Segments.Kinds = New Integer() {0, 1, 2}
            GameBoard.Segments.StartIndex = New Integer() {0, 1, 4}
            GameBoard.Segments.EndIndex = New Integer() {0, 3, 7}
            GameBoard.Segments.Flags = New Integer(7) {}
            GameBoard.Segments.PointTypes = New Integer() {0, 1, 1, 1, 1, 1, 1, 1}

            LabelStyler.ComputeDashPattern(1, 1, 0)

            ' 5 + 6 = 11 and 30 + 10 closing = 40, each plus 1.
            Assert.Equal(12, ItemValues.Pattern(1))
            Assert.Equal(41, ItemValues.Pattern(2))
            Assert.Equal(1.0F, GameBoard.PatternScale)
        Finally
            For point As Integer = 1 To 7
                GameBoard.PointX(point) = 0
                GameBoard.PointY(point) = 0
            Next
            GameBoard.Segments = Nothing
        End Try
    End Sub

    <Fact>
    Public Sub CursorKindFollowsToolCellAndLock()
        Dim kind As Integer
        Try
            ToolState.Enabled = True
            Workspace.CellKinds = New Integer() {0, 6}
            RangeStart.Index = 1
            EditSession.ToolKind = 3
            CanvasTools.GetCursorKind(kind)
            Assert.Equal(4, kind)
            CanvasState.AltMode = True
            CanvasTools.GetCursorKind(kind)
            Assert.Equal(3, kind)
            ' A locked board overrides every tool.
            CryptoSettings2.Locked = True
            CanvasTools.GetCursorKind(kind)
            Assert.Equal(10, kind)
            ToolState.Enabled = False
            CanvasTools.GetCursorKind(kind)
            Assert.Equal(-1, kind)
        Finally
            ToolState.Enabled = False
            CanvasState.AltMode = False
            CryptoSettings2.Locked = False
            EditSession.ToolKind = 0
            RangeStart.Index = 0
        End Try
    End Sub

    <Fact>
    Public Sub EntriesGrowTheEntryAndLineTables()
        Dim area As New Region(New Rectangle(0, 0, 4, 4))
        Try
            GameBoard.EntryCount = 0
            GameBoard.EntryZones = Nothing
            RenderCycle.AddEntry(22, 1, 5, area, "", "first", 3, 4)
            RenderCycle.AddEntry(22, 2, 6, area, "", "second", 7, 8)
            Assert.Equal(2, GameBoard.EntryCount)
            Assert.Equal("first", GameBoard.EntryLinks(1))
            Assert.Equal(8, GameBoard.EntryY(2))
            Assert.Equal(0, GameBoard.EntryFirstLine(2))
        Finally
            GameBoard.EntryCount = 0
            area.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub ScrollResetBringsTheTopMarkerUp()
        Dim editor As New EditorMainForm()
        Dim savedEditor As EditorMainForm = FormInstances.EditorForm
        Try
            FormInstances.EditorForm = editor
            RegionPainter.EditMode = False
            SelectionState.HasSelection = True
            EncodingOptions.NeedsRefresh = False
            RegionLayout.ResetScrollPosition()
            Assert.False(SelectionState.HasSelection)
            Assert.True(EncodingOptions.NeedsRefresh)
        Finally
            EncodingOptions.NeedsRefresh = False
            FormInstances.EditorForm = savedEditor
            editor.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub ConfirmAndBackButtonsTakeThePiecesStyle()
        Dim savedPage As PageView = RefreshOverlay.Page
        Try
            TestMedia.StartLesson(1)
            RefreshOverlay.Page = New PageView()
            GameBoard.PieceCount = 2
            GameBoard.PieceKinds = New Integer() {0, 3, 6}
            GameBoard.PieceValues = New Integer() {0, 0, 1}
            StyleTable.Entries = New StyleTable.StyleEntry(1) {}
            StyleTable.Entries(1).FontName = "Arial"
            StyleTable.Entries(1).FontBold = True
            StyleTable.Entries(1).ButtonBackColor = Color.Yellow
            StyleTable.Entries(1).ButtonForeColor = Color.Maroon
            GameBoard.ButtonFontSize = 12
            GameBoard.ConfirmBounds = New Rectangle(5, 6, 70, 20)
            ButtonCaptions.ConfirmCaption = "OK"

            BoardDisplay.ShowStyleButtons()

            Assert.Equal(1, GameBoard.SelectedStyleIndex)
            With AppForms.BoardForm.ConfirmButton
                Assert.Equal(New Rectangle(5, 6, 70, 20), .Bounds)
                Assert.Equal(Color.Yellow, .BackColor)
                Assert.Equal(Color.Maroon, .ForeColor)
                Assert.True(.Font.Bold)
                Assert.Equal("OK", .Text)
            End With
            Assert.Equal(Color.Yellow, AppForms.BoardForm.BackButton.BackColor)
            Assert.Same(MainHost.Main.picVideo, AppForms.BoardForm.BackButton.Parent)
        Finally
            GameBoard.PieceCount = 0
            GameBoard.SelectedStyleIndex = 0
            TestMedia.EndLesson()
            RefreshOverlay.Page.Dispose()
            RefreshOverlay.Page = savedPage
        End Try
    End Sub

    <Fact>
    Public Sub PiecesGoInKindOrderAndCellsTakeTheirMarkColours()
        Try
            GameBoard.PieceCount = 3
            GameBoard.PieceKinds = New Integer() {0, 4, 6, 2}
            GameBoard.PieceValues = New Integer() {0, 40, 60, 20}
            ' Without mode 1 the kind-4 piece is dropped.
            BoardDisplay.OrderPieces(0)
            Assert.Equal(New Integer() {0, 2, 6, 0}, GameBoard.PieceKinds)
            Assert.Equal(New Integer() {0, 20, 60, 0}, GameBoard.PieceValues)
            GameBoard.PieceKinds = New Integer() {0, 4, 6, 2}
            BoardDisplay.OrderPieces(1)
            Assert.Equal(New Integer() {0, 2, 4, 6}, GameBoard.PieceKinds)

            GameBoard.CellCount = 3
            GameBoard.Marked = New Boolean() {False, True, True, False}
            ColorMode.Enabled = True
            RenderFlags.ShowMarks = True
            ItemValues.SelectedBack = Color.Yellow
            OrderColumns.MarkedBackColor = Color.Gray
            NormalColors.BackColor = Color.White
            ' The selected cell keeps the selection colour even when marked.
            BoardDisplay.ApplyCellColors(1)
            Assert.Equal(New Color() {Color.Empty, Color.Yellow, Color.Gray, Color.White}, CellTable.BackColors)
        Finally
            GameBoard.PieceCount = 0
            GameBoard.CellCount = 0
            ColorMode.Enabled = False
            RenderFlags.ShowMarks = False
        End Try
    End Sub

    <Fact>
    Public Sub ItemIsPaintedInsideItsClipAndHighlighted()
        Using picture As New Bitmap(100, 60)
            Dim clip As New Region(New Rectangle(0, 0, 30, 60))
            Try
                GameBoard.Surface = Graphics.FromImage(picture)
                GameBoard.RegionKinds = New Integer() {0, 4}
                GameBoard.QueueIds = New Integer() {0, 1}
                GameBoard.ItemBounds = New Rectangle() {Rectangle.Empty, New Rectangle(10, 10, 40, 30)}
                GameBoard.ItemColor = New Color() {Color.Empty, Color.Orange}
                GameBoard.ItemText = New String() {"", ""}
                HighlightState.Highlighted = New Boolean() {False, True}
                PanelStyle.BackColor = Color.Blue
                RegionPainter.RegionsPainted = False

                ShadingHelpers.DispatchRegionOp(1, clip)

                ' The item is painted only where the clip covers it, inside its 2-pixel border,
                ' and framed as highlighted.
                Assert.Equal(Color.Orange.ToArgb(), picture.GetPixel(20, 20).ToArgb())
                Assert.Equal(Color.Blue.ToArgb(), picture.GetPixel(11, 20).ToArgb())
                Assert.Equal(SystemColors.Highlight.ToArgb(), picture.GetPixel(12, 20).ToArgb())
                Assert.True(RegionPainter.RegionsPainted)
                Assert.Equal(0, picture.GetPixel(35, 20).ToArgb())
                Assert.Equal(0, picture.GetPixel(5, 5).ToArgb())
            Finally
                HighlightState.Reset()
                RegionPainter.RegionsPainted = False
                GameBoard.Surface.Dispose()
                GameBoard.Surface = Nothing
                clip.Dispose()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub FlippedAndTurnedPieceGetsItsTransform()
        Dim bounds As Rectangle
        Dim mirrorX, mirrorY, rotated, transformed As Boolean
        Dim angle As Integer
        Try
            FillShape()
            GameBoard.ZoomFactor = 1
            PieceLayout.Pieces(1).FlipHorizontal = True
            RegionLayout.ResolveFlags(21, 1, mirrorX, mirrorY, rotated, angle, transformed)
            Assert.True(transformed)
            Using transform As Drawing2D.Matrix = TransformBuilder.Build(21, 1, bounds, mirrorX, mirrorY, rotated, angle)
                ' Mirrored across the centre of the label at (100, 50).
                Dim points() As PointF = {New PointF(104, 52)}
                transform.TransformPoints(points)
                Assert.Equal(New PointF(96, 52), points(0))
            End Using
            Assert.Equal(New Rectangle(100, 50, 0, 0), bounds)
            ' A turn of 0 degrees is no transform.
            PieceLayout.Pieces(1).FlipHorizontal = False
            PieceLayout.Pieces(1).Rotated = True
            RegionLayout.ResolveFlags(21, 1, mirrorX, mirrorY, rotated, angle, transformed)
            Assert.False(transformed)
        Finally
            GameBoard.ZoomFactor = 0
        End Try
    End Sub

    <Fact>
    Public Sub BorderStyleMakesTheNoteLabelActiveInThePanelColours()
        StartUp.CreateWindows()
        Try
            PanelStyle.BackColor = Color.Navy
            LabelStyler.ApplyBorderStyle(2)
            Assert.Same(ListForms.PagedList.NoteLabel, ListForms.PagedList.ActiveLabel)
            Assert.Equal(Color.Navy, ListForms.PagedList.NoteLabel.BackColor)
        Finally
            TestMedia.CloseWindows()
        End Try
    End Sub

    <Fact>
    Public Sub WaveTableResetEmptiesTheBoardTables()
        GameBoard.SlotCount = 3
        GameBoard.SlotNames(1) = "slot"
        StartUp.CreateWindows()
        Try
            WaveTableState.Reset()
            Assert.Equal(0, GameBoard.SlotCount)
            Assert.Null(GameBoard.SlotNames(1))
            Assert.Equal(-1, GameBoard.ActiveSlot)
        Finally
            TestMedia.CloseWindows()
        End Try
    End Sub

    <Fact>
    Public Sub FramesPlayOnTheMciDevice()
        Dim path As String = System.IO.Path.GetTempFileName()
        Dim device As Integer
        Dim result As Integer = -5
        Try
            ' One second of 8-bit mono sound, 1000 bytes a second.
            TestMedia.WriteWaveFile(path, 1000, 8, 1000, 1000)
            ' The device is opened as the program opens a sound.
            AudioLoader.Load(path, 1, device)
            Assert.True(AudioLoader.IsValid(device))
            CryptoSettings.PlaybackEnabled = True
            ' A reversed range sends nothing.
            CanvasTools.PlayFrames(device, 400, 100, result)
            Assert.Equal(-5, result)
            CanvasTools.PlayFrames(device, 100, 400, result)
            Assert.Equal(0, result)
            MciData.StatusParams.Item = 4
            MciStatusGlobals.mciSendCommandStatus(device, &H814, &H100, MciData.StatusParams)
            Assert.Equal(526, MciData.StatusParams.ReturnValue)
        Finally
            CryptoSettings.PlaybackEnabled = False
            AudioLoader.Close(device)
            File.Delete(path)
        End Try
    End Sub

End Class
