''' <summary>
''' What BoardMaintenance keeps across a board rebuild: the live pieces, sprites, cursor, labels
''' and panels, and the cached copies whose handles, images and regions they may take over. -1
''' marks a handle or image id already handed over.
''' </summary>
Partial Friend Module GameBoard
    Friend PieceKinds() As Integer
    Friend PieceIds() As Integer
    Friend PieceHandles() As Integer
    Friend PieceTextHandles() As Integer
    Friend CachedPieceCount As Integer
    Friend CachedPieceKinds() As Integer
    Friend CachedPieceIds() As Integer
    Friend CachedPieceHandles() As Integer
    Friend CachedTextHandles() As Integer
    Friend HandleTexts() As String

    Friend SpriteCount As Integer
    Friend SpriteKinds() As Integer
    Friend SpriteIds() As Integer
    Friend SpriteImageIds() As Integer
    Friend SpriteRegions() As Region
    Friend CachedSpriteCount As Integer
    Friend CachedSpriteKinds() As Integer
    Friend CachedSpriteIds() As Integer
    Friend CachedSpriteImageIds() As Integer
    Friend CachedSpriteRegions() As Region

    Friend CursorKind As Integer
    Friend CursorId As Integer
    Friend CursorImageId As Integer
    Friend CursorRegion As Region
    Friend CachedCursorKind As Integer
    Friend CachedCursorId As Integer
    Friend CachedCursorImageId As Integer
    Friend CachedCursorRegion As Region

    Friend LabelIds() As Integer
    Friend LabelImages() As Image
    Friend CachedLabelCount As Integer
    Friend CachedLabelKinds() As Integer
    Friend CachedLabelIds() As Integer
    Friend CachedLabelRegions() As Region
    Friend CachedLabelImages() As Image

    Friend PanelCount As Integer
    Friend PanelKinds() As Integer
    Friend PanelIds() As Integer
    Friend PanelRegions() As Region
    Friend CachedPanelCount As Integer
    Friend CachedPanelKinds() As Integer
    Friend CachedPanelIds() As Integer
    Friend CachedPanelRegions() As Region

    Friend ThemeIndex As Integer
    Friend MarkEntries As Boolean
End Module

''' <summary>
''' Lists of (kind, index) pairs queued for drawing. The fixed bounds are the limits the queueing
''' routines check: 122, 6000, 4112 and 1001.
''' </summary>
Partial Friend Module GameBoard
    Friend SimpleCount As Integer
    Friend SimpleKinds(122) As Integer
    Friend SimpleIndexes(122) As Integer
    Friend KeyCount As Integer
    Friend KeyKinds(122) As Integer
    Friend KeyValues(122) As Integer
    Friend ShapeKinds(6000) As Integer
    Friend ShapeIndexes(6000) As Integer
    Friend ShapeValues(6000) As Integer
    Friend LineKinds(4112) As Integer
    Friend LineIndexes(4112) As Integer
    Friend LineValues(4112) As Integer
    Friend MarkerIndexes(1001) As Integer
    Friend MarkerValues(1001) As Integer
    Friend MarkKinds(1001) As Integer
    Friend MarkValues(1001) As Integer
    Friend OverlayKind As Integer
    Friend OverlayIndex As Integer
    Friend SingleKind As Integer
    Friend SingleValue As Integer

    Friend QueueCount As Integer
    Friend QueueTypes() As Integer
    Friend QueueIds() As Integer
    Friend OverlayCount As Integer
    Friend OverlayTypes() As Integer
    Friend OverlayIds() As Integer
    Friend OrderCount As Integer
    Friend Order() As Integer
    Friend IconCount As Integer
    Friend IconX() As Integer
    Friend IconY() As Integer
    Friend ImageCount As Integer
    Friend ImageX() As Integer
    Friend ImageY() As Integer
    Friend IndexMap() As Integer
    Friend IsIndexed As Boolean
    Friend IsMapped As Boolean
    Friend IndexMode As Boolean
End Module

''' <summary>
''' Text entries added by RenderCycle.AddEntry. Their text lines run from EntryFirstLine to
''' EntryLastLine in LineTexts and LineStyles; 0 for both means an entry without lines.
''' </summary>
Partial Friend Module GameBoard
    Friend EntryCount As Integer
    Friend EntryZones() As Integer
    Friend EntryItems() As Integer
    Friend EntryKinds() As Integer
    Friend EntryRegions() As Region
    Friend EntryRtf() As String
    Friend EntryLinks() As String
    Friend EntryX() As Integer
    Friend EntryY() As Integer
    Friend EntryTexts() As String
    Friend EntryFirstLine() As Integer
    Friend EntryLastLine() As Integer
    Friend EntryTypes() As Integer
    Friend EntryKeys() As Integer
    Friend EntryIds() As Integer
    Friend EntryTags() As String
    Friend LineTexts() As String
    Friend LineStyles() As Integer
    Friend PendingLineCount As Integer
    Friend PendingLineTexts() As String
    Friend PendingLineStyles() As Integer
    Friend CurrentItem As Integer
    ''' <summary>
    ''' The group table RegionLayout searches: the entry index for each zone and item pair.
    ''' </summary>
    Friend GroupZones() As Integer
    Friend GroupItems() As Integer
    Friend GroupIndexes() As Integer
    Friend CurrentZone As Integer
    Friend CurrentIndex As Integer
End Module
