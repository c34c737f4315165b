''' <summary>
''' The board hierarchy: sections hold rows, rows hold cells, cells hold tiles and tiles hold
''' layers, each stored contiguously by parent with First/Last ranges.
''' </summary>
''' <remarks>
''' AppHelpers.AddBoardColumn fills the same five levels under the names Face, Column, Cell, Item
''' and Link, and RenderQueue.ResizeLevels resizes five levels named Player, Team, Board,
''' Piece and Effect (2, 4, 4, 17 and 2 arrays in each set).
''' </remarks>
Partial Friend Module GameBoard
    Friend SectionCount As Integer
    Friend TileCount As Integer
    Friend LayerCount As Integer
    Friend SectionFirstRow() As Integer
    Friend SectionLastRow() As Integer
    Friend RowKeys() As String
    Friend RowBounds() As Rectangle
    Friend RowFirstCell() As Integer
    Friend RowLastCell() As Integer
    Friend CellKeys() As String
    Friend CellBounds() As Rectangle
    Friend CellFirstTile() As Integer
    Friend CellLastTile() As Integer
    Friend TileKeys() As String
    Friend TileKinds() As Integer
    Friend TileImages() As Integer
    Friend TileTexts() As String
    Friend TileFlags() As Integer
    Friend TileBounds() As Rectangle
    Friend TileFirstLayer() As Integer
    Friend TileLastLayer() As Integer
    Friend TileValues() As Integer
    Friend TileColors() As Color
    Friend TileStyles() As Integer
    Friend TileFonts() As Integer
    Friend TileAligns() As Integer
    Friend TileSounds() As String
    Friend TileLinks() As Integer
    Friend TileStates() As Integer
    Friend TileTags() As String
    Friend LayerKeys() As String
    Friend LayerValues() As Integer
    Friend SelectionCount As Integer
    Friend SelectedSections() As Integer
    Friend CurrentSection As Integer
    Friend MarkedCount As Integer
    Friend MarkedSections() As Integer
    Friend ActiveSection As Integer

    Friend FaceCount As Integer
    Friend CellsPerColumn As Integer
    Friend ItemsPerColumn As Integer
    Friend LinkCount As Integer
    Friend LinksPerColumn As Integer
    Friend FaceStart() As Integer
    Friend FaceEnd() As Integer
    Friend ColumnStyle() As Integer
    Friend ColumnBounds() As Rectangle
    Friend ColumnFirstCell() As Integer
    Friend ColumnLastCell() As Integer
    Friend CellKind() As Integer
    Friend CellFirstItem() As Integer
    Friend CellLastItem() As Integer
    Friend ItemKind() As Integer
    Friend ItemX() As Integer
    Friend ItemY() As Integer
    Friend ItemWidth() As Integer
    Friend ItemHeight() As Integer
    Friend ItemBounds() As Rectangle
    Friend ItemFirstLink() As Integer
    Friend ItemLastLink() As Integer
    Friend ItemText() As String
    Friend ItemColor() As Color
    Friend ItemValue() As Integer
    Friend ItemState() As Integer
    Friend ItemFlag() As Integer
    Friend ItemGroup() As Integer
    Friend ItemTag() As String
    Friend ItemOwner() As Integer
    Friend ItemVisible() As Boolean
    Friend LinkFrom() As Integer
    Friend LinkTo() As Integer
    ''' <summary>
    ''' The column that AddBoardColumn copies. Template item and link ranges are relative to the
    ''' column, 1 to ItemsPerColumn and 1 to LinksPerColumn.
    ''' </summary>
    Friend TemplateColumnStyle As Integer
    Friend TemplateColumnBounds As Rectangle
    Friend TemplateCellKind() As Integer
    Friend TemplateCellBounds() As Rectangle
    Friend TemplateCellFirstItem() As Integer
    Friend TemplateCellLastItem() As Integer
    Friend TemplateItemKind() As Integer
    Friend TemplateItemX() As Integer
    Friend TemplateItemY() As Integer
    Friend TemplateItemWidth() As Integer
    Friend TemplateItemHeight() As Integer
    Friend TemplateItemBounds() As Rectangle
    Friend TemplateItemFirstLink() As Integer
    Friend TemplateItemLastLink() As Integer
    Friend TemplateItemText() As String
    Friend TemplateItemColor() As Color
    Friend TemplateItemValue() As Integer
    Friend TemplateItemState() As Integer
    Friend TemplateItemFlag() As Integer
    Friend TemplateItemGroup() As Integer
    Friend TemplateItemTag() As String
    Friend TemplateItemOwner() As Integer
    Friend TemplateItemVisible() As Boolean
    Friend TemplateLinkFrom() As Integer
    Friend TemplateLinkTo() As Integer

    Friend PlayerLives() As Integer
    Friend TeamFlags() As Boolean
    Friend TeamLabels() As String
    Friend TeamScores() As Integer
    Friend TeamBases() As Integer
    Friend BoardWidths() As Integer
    Friend BoardTitles() As String
    Friend BoardHeights() As Integer
    Friend BoardLevels() As Integer
    Friend PieceX() As Integer
    Friend PieceY() As Integer
    Friend PieceWidth() As Integer
    Friend PieceHeight() As Integer
    Friend PieceKind() As Integer
    Friend PieceLabels() As String
    Friend PieceOwner() As Integer
    Friend PieceFrame() As Integer
    Friend PieceState() As Integer
    Friend PieceStyles() As Drawing2D.DashStyle
    Friend PieceLayer() As Integer
    Friend PieceTimer() As Integer
    Friend PieceAngles() As Single
    Friend PieceDashCaps() As Drawing2D.DashCap
    Friend PieceSpeeds() As Single
    Friend PieceValues() As Integer
    Friend EffectX() As Integer
    Friend EffectY() As Integer
    Friend SpeedLevel As Integer
End Module

''' <summary>
''' Per-cell and per-frame data sized by TrackTimeline.ResizeCellArrays, the cell grid of the main
''' window's groups, and the row stack of the track timeline.
''' </summary>
Partial Friend Module GameBoard
    Friend CellKinds() As Integer
    Friend CellOwners() As Integer
    Friend CellRegions() As Region
    Friend CellGroups() As Integer
    Friend CellPositionsX() As Double
    Friend CellPositionsY() As Double
    Friend CellWidths() As Double
    Friend CellHeights() As Double
    Friend CellDepths() As Double
    Friend CellLinks() As Integer
    Friend CellParents() As Integer
    Friend CellChildren() As Integer
    Friend CellAnglesX() As Double
    Friend CellAnglesY() As Double
    Friend CellLayers() As Integer
    Friend CellOffsetsX() As Double
    Friend CellOffsetsY() As Double
    Friend CellStartTimes() As Double
    Friend CellEndTimes() As Double
    Friend CellDurations() As Double
    Friend CellMarkers() As Integer
    Friend CellTargets() As Integer
    Friend FrameKinds() As Integer
    Friend FrameTargets() As Integer
    Friend CellWeights() As Single
    Friend CellScores() As Single
    Friend CellRatings() As Single

    Friend GroupCount As Integer
    Friend GroupFirst() As Integer
    Friend GroupLast() As Integer
    Friend GroupKind() As Integer
    Friend GroupBounds() As Rectangle
    Friend TotalBounds As Rectangle
    Friend CellLeft() As Integer
    Friend CellTop() As Integer
    Friend CellRight() As Integer
    Friend CellBottom() As Integer
    ''' <summary>
    ''' Sized together with CellValues by CoreRoutines.EnsureCellCapacity.
    ''' </summary>
    Friend CellFlags(4112) As Integer
    Friend CellStyle() As Integer
    Friend CellUsed() As Boolean
    Friend CellMarked() As Boolean

    Friend BlockRows As Integer
    Friend StackCells() As Boolean
    Friend StackNotes() As Integer
    Friend StackVolumes() As Integer
    Friend StackEffects() As Integer
    Friend StackInstruments() As Integer
    Friend StackLayers() As LayerRecord
    Friend SelectionBounds As Rectangle
    Friend RowStarts() As Integer
    Friend RowEnds() As Integer
    Friend RowLinks() As Integer
    Friend SectionSizes() As Integer
    Friend ColumnLefts() As Integer
    Friend RowTops() As Integer
    Friend Values() As Single
    Friend LayerStart As Integer
    Friend ScaleStart As Integer

    Friend MarkCount As Integer
    Friend MarkRows() As Integer
    Friend MarkColumns() As Integer
    Friend MarkLevels() As Integer

    Friend PolygonGroupCount As Integer
    Friend GroupFirstPolygon() As Integer
    Friend GroupLastPolygon() As Integer
    Friend PolygonFirstPoint() As Integer
    Friend PolygonLastPoint() As Integer
    Friend PolygonLeft() As Integer
    Friend PolygonTop() As Integer
    Friend PolygonRight() As Integer
    Friend PolygonBottom() As Integer
End Module

''' <summary>
''' Region lists compared by MainWindowLauncher.RecalculateRegions: the regions before (Was) and
''' after (Now) a rebuild, keyed by colour and shape, with their shifted, overlapping and added
''' parts.
''' </summary>
Partial Friend Module GameBoard
    Friend NowCount As Integer
    Friend NowColor() As Integer
    Friend NowShape() As Integer
    Friend NowRegion() As Region
    Friend NowOutline() As Region
    Friend WasCount As Integer
    Friend WasColor() As Integer
    Friend WasShape() As Integer
    Friend WasRegion() As Region
    Friend NowShiftCount As Integer
    Friend NowShiftOwner() As Integer
    Friend NowShiftColor() As Integer
    Friend NowShiftShape() As Integer
    Friend NowShiftRegion() As Region
    Friend WasShiftCount As Integer
    Friend WasShiftOwner() As Integer
    Friend WasShiftColor() As Integer
    Friend WasShiftShape() As Integer
    Friend WasShiftRegion() As Region
    Friend NowOverlapCount As Integer
    Friend NowOverlapOwner() As Integer
    Friend NowOverlapColor() As Integer
    Friend NowOverlapShape() As Integer
    Friend NowOverlapRegion() As Region
    Friend NowOverlapExtra() As Region
    Friend WasOverlapCount As Integer
    Friend WasOverlapOwner() As Integer
    Friend WasOverlapColor() As Integer
    Friend WasOverlapShape() As Integer
    Friend WasOverlapRegion() As Region
    Friend WasOverlapExtra() As Region
    Friend NowAddCount As Integer
    Friend NowAddOwner() As Integer
    Friend NowAddColor() As Integer
    Friend NowAddShape() As Integer
    Friend NowAddRegion() As Region
    Friend WasAddCount As Integer
    Friend WasAddOwner() As Integer
    Friend WasAddColor() As Integer
    Friend WasAddShape() As Integer
    Friend WasAddRegion() As Region
    Friend ExcludedColor As Integer
    Friend ExcludedShape As Integer

    Friend UnitCount As Integer
    Friend UnitTypes() As Integer
    Friend UnitSubTypes() As Integer
    Friend UnitRegions() As Region
    Friend BuildingCount As Integer
    Friend BuildingTypes() As Integer
    Friend BuildingSubTypes() As Integer
    Friend BuildingIds() As Integer
    Friend BuildingRegions() As Region
    Friend TurretCount As Integer
    Friend TurretTypes() As Integer
    Friend TurretSubTypes() As Integer
    Friend TurretIds() As Integer
    Friend TurretRegions() As Region
    Friend VehicleCount As Integer
    Friend VehicleTypes() As Integer
    Friend VehicleSubTypes() As Integer
    Friend VehicleIds() As Integer
    Friend VehicleRegions() As Region
    Friend BaseType As Integer
    Friend BaseSubType As Integer
    Friend BaseId As Integer
    Friend BaseRegion As Region
    Friend Pieces() As Image
    ''' <summary>
    ''' The shape whose point values LoadShapeParameters picks (41 and up).
    ''' </summary>
    Friend ShapeKind As Integer
    Friend SelectedPiece As Integer
    Friend HoverPiece As Integer
    Friend DragPiece As Integer
    Friend PieceColumns() As Integer
    Friend PieceRows() As Integer
    Friend PieceRegions() As Region
    Friend SelectedLayer As Integer
End Module
