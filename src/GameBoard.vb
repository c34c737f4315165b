' Holds the program's shared state as module-level fields: sizes, capacities and sentinel codes as
' constants, plus counters, flags, rectangles and arrays that any code in the assembly can read
' and write directly. Related data is kept in parallel arrays that share one index, such as the
' Point, Segment, Label, Line, Object, Symbol and Marker families. Fixed arrays take their upper
' bound from a matching constant, and because VB bounds are inclusive, index Max itself is valid.
' Arrays declared without a bound stay Nothing until a ReDim sizes them. The Saved arrays match
' the live ones in type and bound, so whole sets copy across without range errors.
Imports System.Drawing.Drawing2D

Module GameBoard
    Friend IsLoaded As Boolean
    Friend Const LineThickness As Integer = 2
    Friend Const BuildNumber As Integer = 2133
    Friend ZoomFactor As Single
    Friend Const MaxUndoSteps As Integer = 200
    ''' <summary>
    ''' ZoomButtonRects and ZoomLabelRects are declared with bound MaxZoomStep, so every step from
    ''' MinZoomStep to MaxZoomStep indexes them directly and element 0 is spare.
    ''' </summary>
    Friend Const MinZoomStep As Integer = 1
    Friend Const MaxZoomStep As Integer = 10
    Friend Const NoSelection As Integer = 0
    Friend IsModified As Boolean
    ''' <summary>
    ''' These two seed BoardWidth and BoardHeight when the module initializes, so the board starts
    ''' at 500 by 400 before anything assigns new sizes.
    ''' </summary>
    Friend Const DefaultBoardWidth As Integer = 500
    Friend Const DefaultBoardHeight As Integer = 400
    ''' <summary>
    ''' MaxBoardWidth, CanvasMaxWidth and ExportMaxWidth hold the same value but are separate
    ''' constants, so changing one limit leaves the others as they are.
    ''' </summary>
    Friend Const MaxBoardWidth As Integer = 2560
    Friend Const MaxBoardHeight As Integer = 2048
    Friend BoardBitmap As Bitmap
    Friend BoardGraphics As Graphics
    Friend MouseX As Integer
    Friend MouseY As Integer
    Friend IsDragging As Boolean
    Friend IsDrawing As Boolean
    Friend IsResizing As Boolean
    Friend IsMoving As Boolean
    Friend DragOffsetX As Single
    Friend DragOffsetY As Single
    Friend Const ToolbarHeight As Integer = 100
    Friend Const PanelWidth As Integer = 80
    Friend Const MarginLeft As Integer = 10
    Friend Const MarginTop As Integer = 10
    Friend Const MarginRight As Integer = 10
    Friend Const MarginBottom As Integer = 10
    Friend Const SpacingX As Integer = 10
    Friend Const SpacingY As Integer = 10
    Friend Const ButtonWidth As Integer = 50
    Friend Const ButtonHeight As Integer = 40
    Friend Const IconWidth As Integer = 16
    Friend Const IconHeight As Integer = 12
    Friend Const LargeIconSize As Integer = 32
    Friend Const HandleSize As Integer = 15
    Friend Const SmallIconWidth As Integer = 16
    Friend Const SmallIconHeight As Integer = 12
    Friend Const ToolIconWidth As Integer = 16
    Friend Const ToolIconHeight As Integer = 12
    Friend Const GridStepX As Integer = 4
    Friend Const GridStepY As Integer = 4
    Friend Const CanvasMaxWidth As Integer = 2560
    Friend Const CanvasMaxHeight As Integer = 2048
    Friend Const PreviewWidth As Integer = 200
    Friend Const PreviewHeight As Integer = 200
    Friend Const FontSizeDefault As Integer = 12
    Friend Const PercentFull As Integer = 100
    Friend Const BorderPadding As Integer = 4
    Friend Const SnapDistance As Integer = 5
    Friend Const MinLineWidth As Integer = 1
    Friend Const MinPointCount As Integer = 1
    ''' <summary>
    ''' The Char, SavedChar and SlotValues arrays use LastCharCode as their bound so a code can
    ''' index them directly. The range from FirstCharCode to LastCharCode covers 11 codes (122 - 112
    ''' + 1), and all lower indices are allocated too.
    ''' </summary>
    Friend Const FirstCharCode As Integer = 112
    Friend Const LastCharCode As Integer = 122
    ''' <summary>
    ''' Point arrays and ItemNames/ItemValues use this bound: 6001 elements, indices 0 to 6000.
    ''' MaxSegments bounds the Segment arrays and CellValues, and MaxLabels bounds the Label arrays,
    ''' in the same way.
    ''' </summary>
    Friend Const MaxPoints As Integer = 6000
    Friend Const MaxSegments As Integer = 4112
    Friend Const MaxLabels As Integer = 1001
    ''' <summary>
    ''' Starting at FirstIndex, a loop up to MaxPoints touches 6000 elements and leaves element 0
    ''' unvisited.
    ''' </summary>
    Friend Const FirstIndex As Integer = 1
    Friend Const FileSignature As Integer = 11114
    ''' <summary>
    ''' All "none" and "all" codes are negative, so they can never equal a real array index. One
    ''' Integer can carry either an index or a special case, and a test for a value of at least 0
    ''' separates the two. HitBorder, ShapeAll, ShapeGroup and LabelAll are distinct from their None
    ''' codes.
    ''' </summary>
    Friend Const NotFound As Integer = -1
    Friend Const HitNone As Integer = -1
    Friend Const HitBorder As Integer = -2
    Friend Const ShapeNone As Integer = -1
    Friend Const ShapeAll As Integer = -2
    Friend Const ShapeGroup As Integer = -3
    Friend Const LineNone As Integer = -1
    Friend Const LabelNone As Integer = -1
    Friend Const LabelAll As Integer = -2
    Friend Const ImageNone As Integer = -1
    Friend PointCount As Integer
    Friend SegmentCount As Integer
    Friend LabelCount As Integer
    Friend ShapeCount As Integer
    ''' <summary>
    ''' Integer fields start at 0, which equals NoSelection, not the -1 None sentinels. Until they
    ''' are first assigned, the Selected, Hover and Previous values read as index 0.
    ''' </summary>
    Friend SelectedPoint As Integer
    Friend SelectedSegment As Integer
    Friend SelectedLabel As Integer
    Friend SelectedShape As Integer
    ''' <summary>
    ''' Region fields such as SelectionRegion and HoverRegion start as Nothing and must be assigned
    ''' before any member is called on them.
    ''' </summary>
    Friend SelectionRegion As Region
    Friend HoverPoint As Integer
    Friend HoverSegment As Integer
    Friend HoverLabel As Integer
    Friend HoverShape As Integer
    Friend PreviousPoint As Integer
    Friend PreviousSegment As Integer
    Friend PreviousLabel As Integer
    Friend PreviousShape As Integer
    Friend HoverRegion As Region
    Friend Const PointMarkerWidth As Integer = 16
    Friend Const PointMarkerHeight As Integer = 16
    Friend Const LabelMarkerWidth As Integer = 12
    Friend Const LabelMarkerHeight As Integer = 12
    Friend Const HitToleranceX As Integer = 5
    Friend Const HitToleranceY As Integer = 5
    Friend Const HitToleranceLine As Integer = 5
    Friend Const DefaultOpacity As Integer = 100
    Friend Const StatusBarHeight As Integer = 38
    Friend Const ScrollStep As Integer = 2
    Friend Const WheelStep As Integer = 2
    Friend Const ExportMaxWidth As Integer = 2560
    Friend Const ExportMaxHeight As Integer = 2048
    ''' <summary>
    ''' ModeNone and StateIdle are 0, the default of an Integer, so a field holding a mode or state
    ''' reads as none or idle until set. The other codes are negative.
    ''' </summary>
    Friend Const ModeNone As Integer = 0
    Friend Const ModeSelect As Integer = -1
    Friend Const ModeDraw As Integer = -2
    Friend Const ModeErase As Integer = -3
    Friend Const StateIdle As Integer = 0
    Friend Const StateBusy As Integer = -1
    Friend Const StateError As Integer = -2
    Friend Const TitleHeight As Integer = 28
    Friend Const DialogWidth As Integer = 240
    Friend Const DialogHeight As Integer = 96
    Friend Const PaletteWidth As Integer = 240
    Friend Const PaletteHeight As Integer = 96
    Friend Const PropertiesWidth As Integer = 300
    Friend Const PropertiesHeight As Integer = 144
    Friend Const CaptionHeight As Integer = 28
    Friend Const ListWidth As Integer = 160
    Friend Const ListHeight As Integer = 96
    Friend Const ThumbWidth As Integer = 40
    Friend Const InfoWidth As Integer = 140
    Friend ColumnCount As Integer
    Friend RowCount As Integer
    Friend PageCount As Integer
    Friend PrimaryPen As PenSettings.PenStyle
    Friend SecondaryPen As PenSettings.PenStyle
    Friend HighlightPen As PenSettings.PenStyle
    Friend SelectionPen As PenSettings.PenStyle
    ''' <summary>
    ''' Tool ids run from 1 to 6. ToolRects, ToolIds and ToolScales have bound 6, so each id indexes
    ''' them directly. ActiveTool starts at 0, which matches no tool.
    ''' </summary>
    Friend Const ToolSelect As Integer = 1
    Friend Const ToolPoint As Integer = 2
    Friend Const ToolLine As Integer = 3
    Friend Const ToolLabel As Integer = 4
    Friend Const ToolShape As Integer = 5
    Friend Const ToolImage As Integer = 6
    ''' <summary>
    ''' All Object arrays use this bound: 2000 elements each, indices 0 to 1999.
    ''' </summary>
    Friend Const MaxLineIndex As Integer = 1999
    ''' <summary>
    ''' TraceX and TraceY use this bound: 80001 Integers each, about 320 KB per array (80001 × 4
    ''' bytes), allocated when the module initializes.
    ''' </summary>
    Friend Const MaxPathPoints As Integer = 80000
    Friend CurrentScale As Single
    Friend BoardRect As Rectangle
    Friend BoardLeft As Integer
    Friend BoardTop As Integer
    ''' <summary>
    ''' Module fields initialize in declaration order, and these constant initializers need nothing
    ''' else from the module.
    ''' </summary>
    Friend BoardWidth As Integer = DefaultBoardWidth
    Friend BoardHeight As Integer = DefaultBoardHeight
    ''' <summary>
    ''' Bound-less arrays such as ColumnPositions and CellRects are Nothing until a ReDim. Reading
    ''' their Length or any element before that throws NullReferenceException.
    ''' </summary>
    Friend ColumnPositions() As Integer
    Friend RowPositions() As Integer
    Friend CellCount As Integer
    Friend CellScales() As Single
    Friend CellRects() As Rectangle
    Friend CellColors() As Integer
    ''' <summary>
    ''' CellValues is fixed at MaxSegments, unlike the other Cell arrays, so it exists from startup
    ''' while they are still Nothing.
    ''' </summary>
    Friend CellValues(4112) As Integer
    Friend PieceCount As Integer
    Friend PieceTypes() As Integer
    Friend PieceRects() As Rectangle
    Friend PieceColors() As Integer
    Friend PieceOwners() As Integer
    Friend LineCount As Integer
    ''' <summary>
    ''' The Line arrays are parallel and all dynamic. Each must be ReDim'd to the same length, with
    ''' Preserve where contents matter, or one line index can fall out of range in only some of
    ''' them.
    ''' </summary>
    Friend LineStartX() As Integer
    Friend LineStartY() As Integer
    Friend LineEndX() As Integer
    Friend LineEndY() As Integer
    Friend LineGroups() As Integer
    Friend LineBounds() As Rectangle
    Friend LineWidths() As Integer
    Friend LineAlphas() As Integer
    Friend LineLayers() As Integer
    Friend LineColors() As Color
    Friend LineDashStyles() As DashStyle
    Friend LineArrowSizes() As Integer
    Friend LineArrowWidths() As Integer
    Friend LineStartCaps() As LineCap
    Friend LineDashCaps() As DashCap
    Friend LineEndCaps() As LineCap
    Friend LineFlags() As Integer
    ''' <summary>
    ''' PathX and PathY are dynamic, while TraceX and TraceY are fixed at MaxPathPoints, so only the
    ''' Trace pair is usable without a ReDim.
    ''' </summary>
    Friend PathPointCount As Integer
    Friend PathX() As Integer
    Friend PathY() As Integer
    Friend BoardRegion As Region
    Friend ToolbarRegion As Region
    Friend PaletteRegion As Region
    Friend StatusRegion As Region
    Friend PreviewRegion As Region
    Friend ListRegion As Region
    Friend PropertiesRegion As Region
    Friend InfoRegion As Region
    ''' <summary>
    ''' Kind codes run from 1 to 12, with KindNone at -1. A Kinds element left at its default 0
    ''' matches none of them.
    ''' </summary>
    Friend Const KindNone As Integer = -1
    Friend Const KindCircle As Integer = 1
    Friend Const KindSquare As Integer = 2
    Friend Const KindTriangle As Integer = 3
    Friend Const KindDiamond As Integer = 4
    Friend Const KindStar As Integer = 5
    Friend Const KindHexagon As Integer = 6
    Friend Const KindCross As Integer = 7
    Friend Const KindArrow As Integer = 8
    Friend Const KindEllipse As Integer = 9
    Friend Const KindRectangle As Integer = 10
    Friend Const KindText As Integer = 11
    Friend Const KindImage As Integer = 12
    Friend Const AlignLeft As Integer = 1
    Friend Const AlignCenter As Integer = 2
    Friend Const AlignRight As Integer = 3
    Friend Const DirectionForward As Integer = 1
    Friend Const DirectionBackward As Integer = 2
    Friend ShowGrid As Boolean
    Friend ShowLabels As Boolean
    ''' <summary>
    ''' The Marker, Text, Area and Symbol families are dynamic parallel arrays paired with a Count
    ''' field. Each family needs all of its arrays sized together.
    ''' </summary>
    Friend MarkerX() As Integer
    Friend MarkerY() As Integer
    Friend MarkerKinds() As Integer
    Friend MarkerRegions() As Region
    Friend MarkerNames() As String
    Friend MarkerDescriptions() As String
    Friend MarkerColors() As Integer
    Friend MarkerSizes() As Integer
    Friend MarkerTags() As String
    Friend MarkerCount As Integer
    Friend TextX() As Integer
    Friend TextY() As Integer
    Friend TextWidths() As Integer
    Friend TextHeights() As Integer
    Friend TextSizes() As Single
    Friend TextCount As Integer
    Friend TextVisible() As Boolean
    Friend IsPrinting As Boolean
    Friend PrintPage As Integer
    Friend PrintPageCount As Integer
    Friend ScrollX As Integer
    Friend ScrollY As Integer
    Friend ScrollMaxX As Integer
    Friend ScrollMaxY As Integer
    Friend ActiveTool As Integer
    Friend TitleRect As Rectangle
    Friend TitleFontSize As Single
    Friend SubtitleRect As Rectangle
    Friend SubtitleFontSize As Single
    Friend FooterRect As Rectangle
    Friend FooterFontSize As Single
    Friend LegendRect As Rectangle
    Friend ScaleRect As Rectangle
    Friend LegendFontSize As Single
    Friend ScaleFontSize As Single
    Friend LabelFontSize As Single
    Friend FontNames() As String
    Friend FontSizes() As Single
    Friend FontCount As Integer
    Friend SelectedFont As Integer
    Friend AreaX() As Integer
    Friend AreaY() As Integer
    Friend AreaKinds() As Integer
    Friend AreaRegions() As Region
    Friend AreaColors() As Integer
    Friend AreaNames() As String
    Friend AreaCaptions() As String
    Friend AreaNotes() As String
    Friend AreaLinks() As String
    Friend AreaTags() As String
    Friend AreaWidths() As Integer
    Friend AreaHeights() As Integer
    Friend AreaLayers() As Integer
    ''' <summary>
    ''' The Item family mixes storage: ItemNames and ItemValues are fixed at MaxPoints, while the
    ''' other Item arrays stay Nothing until ReDim'd.
    ''' </summary>
    Friend ItemNames(6000) As String
    Friend ItemCaptions() As String
    Friend ItemValues(6000) As Integer
    Friend ItemNotes() As String
    Friend ItemLinks() As String
    Friend ItemTags() As String
    Friend ItemGroups() As String
    Friend ItemFiles() As String
    Friend ItemCount As Integer
    Friend SymbolX() As Integer
    Friend SymbolY() As Integer
    Friend SymbolWidths() As Integer
    Friend SymbolHeights() As Integer
    Friend SymbolAngles() As Single
    Friend SymbolScalesX() As Single
    Friend SymbolScalesY() As Single
    Friend SymbolCount As Integer
    Friend SymbolVisible() As Boolean
    Friend SymbolLocked() As Boolean
    Friend SymbolSelected() As Boolean
    Friend SymbolFilled() As Boolean
    Friend SymbolShadowed() As Boolean
    Friend SymbolFlippedX() As Boolean
    Friend SymbolFlippedY() As Boolean
    Friend SymbolBordered() As Boolean
    Friend SymbolColors() As Integer
    Friend SymbolBorderColors() As Integer
    Friend SymbolLayers() As Integer
    Friend SymbolKinds() As Integer
    Friend IsSaved As Boolean
    Friend IsLoading As Boolean
    Friend IsClosing As Boolean
    ''' <summary>
    ''' UndoIndex and RedoIndex start at 0, not NoHistory, until they are assigned.
    ''' </summary>
    Friend UndoIndex As Integer
    Friend CanUndo As Boolean
    Friend RedoIndex As Integer
    Friend HistoryCount As Integer
    Friend CanRedo As Boolean
    Friend IsFullScreen As Boolean
    Friend FullScreenMode As Integer
    Friend IsPreviewVisible As Boolean
    Friend NormalBounds As Rectangle
    Friend FullScreenBounds As Rectangle
    Friend Const NoHistory As Integer = -1
    Friend AnimationStep As Integer
    Friend AnimationFrame As Integer
    Friend AnimationDelay As Integer
    Friend IsAnimating As Boolean
    Friend AnimationRect As Rectangle
    ''' <summary>
    ''' AnimationDelay starts at 0, below MinAnimationDelay, until it is assigned a value in the 20
    ''' to 400 range.
    ''' </summary>
    Friend Const MinAnimationDelay As Integer = 20
    Friend Const DefaultAnimationDelay As Integer = 80
    Friend Const MaxAnimationDelay As Integer = 400
    Friend Const NoFrame As Integer = -1
    Friend SoundVolume As Integer
    Friend SoundTrack As Integer
    Friend SoundMode As Integer
    ''' <summary>
    ''' SoundMode starts at 0, which is neither SoundOn nor SoundOff. SortOrder likewise starts at
    ''' 0, outside the 1 to 3 Sort codes.
    ''' </summary>
    Friend Const SoundOn As Integer = 1
    Friend Const SoundOff As Integer = 2
    Friend BackupX() As Integer
    Friend BackupY() As Integer
    Friend BackupKinds() As Integer
    Friend BackupColors() As Integer
    Friend BackupRegions() As Region
    Friend BackupWidths() As Integer
    Friend BackupHeights() As Integer
    Friend BackupLayers() As Integer
    Friend BackupFlags() As Integer
    Friend BackupScales() As Single
    Friend BackupCount As Integer
    Friend BackupIndex As Integer
    Friend BackupLimit As Integer
    Friend Const SortByName As Integer = 1
    Friend Const SortByDate As Integer = 2
    Friend Const SortBySize As Integer = 3
    Friend SortOrder As Integer
    Friend ShowToolbar As Boolean
    Friend ShowStatusBar As Boolean
    Friend ShowPalette As Boolean
    Friend ShowPreview As Boolean
    Friend ShowList As Boolean
    Friend ShowRulers As Boolean
    Friend Const NoOrder As Integer = -1
    Friend OrderIndex As Integer
    Friend IsOrdered As Boolean
    Friend RulerX As Integer
    Friend RulerY As Integer
    Friend RulerStep As Integer
    Friend Const RulerWidth As Integer = 32
    Friend Const RulerHeight As Integer = 32
    Friend RulerRect As Rectangle
    Friend RulerScale As Single
    Friend RulerUnit As Integer
    Friend RulerOffset As Single
    Friend CursorRect As Rectangle
    Friend SnapToGrid As Boolean
    Friend SnapToPoints As Boolean
    Friend Const UnitPixels As Integer = 1
    Friend Const UnitMillimeters As Integer = 2
    Friend IsTiming As Boolean
    ''' <summary>
    ''' Tick counts are Long, so they hold values beyond the Integer range.
    ''' </summary>
    Friend StartTicks As Long
    Friend ElapsedTicks As Long
    Friend Const MinTimerInterval As Integer = 100
    Friend Const MaxTimerInterval As Integer = 400
    Friend IsPaused As Boolean
    Friend IsFinished As Boolean
    Friend IsStarted As Boolean
    Friend IsWaiting As Boolean
    Friend Score As Integer
    Friend HighScore As Integer
    Friend IsHighScore As Boolean
    Friend IsGameOver As Boolean
    Friend Level As Integer
    Friend Const MinLevel As Integer = 1
    Friend Speed As Integer
    Friend Const MinSpeed As Integer = 1
    Friend Const MaxSpeed As Integer = 21
    Friend Difficulty As Integer
    Friend Const MinDifficulty As Integer = 1
    Friend Const MaxDifficulty As Integer = 21
    Friend SizeFactor As Single
    ''' <summary>
    ''' SizeFactor starts at 0.0, not SizeFactorNormal, so until it is set, scaling by it collapses
    ''' sizes. For example, 500 × 0 gives 0, where SizeFactorLarge gives 550 and SizeFactorHuge
    ''' gives 625.
    ''' </summary>
    Friend Const SizeFactorLarge As Single = 1.1F
    Friend Const SizeFactorNormal As Single = 1.0F
    Friend Const SizeFactorHuge As Single = 1.25F
    Friend Const MinRounds As Integer = 1
    Friend Const MaxRounds As Integer = 21
    Friend Rounds As Integer
    Friend CurrentRound As Integer
    Friend RoundsWon As Integer
    Friend Const HalfStep As Single = 0.5F
    Friend Const MaxLives As Integer = 11
    Friend Lives As Integer
    Friend Const MinPlayers As Integer = 1
    Friend Const MaxPlayers As Integer = 5
    Friend PlayerScores() As Integer
    Friend Const DefaultPlayers As Integer = 2
    ''' <summary>
    ''' Color.FromArgb takes alpha first, so an alpha of 255 makes this and the other colors here
    ''' fully opaque.
    ''' </summary>
    Friend TextColor As Color = Color.FromArgb(255, 0, 0, 0)
    ''' <summary>
    ''' PercentTable has bound PercentFull, so both 0 and 100 are valid indices (101 entries).
    ''' PanelTable likewise has bound PanelWidth.
    ''' </summary>
    Friend PercentTable(100) As Integer
    Friend PanelTable(80) As Integer
    Friend CharX(122) As Integer
    Friend CharY(122) As Integer
    Friend CharWidths(122) As Integer
    Friend CharHeights(122) As Integer
    Friend CharRegions(122) As Region
    Friend CharHoverRegions(122) As Region
    Friend CharSelectRegions(122) As Region
    Friend PointX(6000) As Integer
    Friend PointY(6000) As Integer
    Friend PointKinds(6000) As Integer
    Friend PointColors(6000) As Integer
    Friend PointRegions(6000) As Region
    Friend SegmentStart(4112) As Integer
    Friend SegmentEnd(4112) As Integer
    Friend SegmentKinds(4112) As Integer
    Friend SegmentRegions(4112) As Region
    Friend SegmentHoverRegions(4112) As Region
    Friend LabelX(1001) As Integer
    Friend LabelY(1001) As Integer
    Friend LabelKinds(1001) As Integer
    Friend LabelRegions(1001) As Region
    ''' <summary>
    ''' Each Saved array has the same element type and upper bound as its live counterpart, so
    ''' copying element by element, or with Array.Copy over the full length, stays in range.
    ''' </summary>
    Friend SavedCharX(122) As Integer
    Friend SavedCharY(122) As Integer
    Friend SavedCharWidths(122) As Integer
    Friend SavedCharHeights(122) As Integer
    Friend SavedCharRegions(122) As Region
    Friend SavedCharHoverRegions(122) As Region
    Friend SavedCharSelectRegions(122) As Region
    Friend SavedPointX(6000) As Integer
    Friend SavedPointY(6000) As Integer
    Friend SavedPointKinds(6000) As Integer
    Friend SavedPointColors(6000) As Integer
    Friend SavedPointRegions(6000) As Region
    Friend SavedSegmentStart(4112) As Integer
    Friend SavedSegmentEnd(4112) As Integer
    Friend SavedSegmentKinds(4112) As Integer
    Friend SavedSegmentRegions(4112) As Region
    Friend SavedSegmentHoverRegions(4112) As Region
    Friend SavedLabelX(1001) As Integer
    Friend SavedLabelY(1001) As Integer
    Friend SavedLabelKinds(1001) As Integer
    Friend SavedLabelRegions(1001) As Region
    ''' <summary>
    ''' Track arrays hold 13 entries (indices 0 to 12). Theme arrays, including ThemeColors, hold 5
    ''' entries (0 to 4).
    ''' </summary>
    Friend TrackFiles(12) As String
    Friend TrackLengths(12) As Integer
    Friend TrackTitles(12) As String
    Friend TrackImages(12) As Image
    Friend ThemeFiles(4) As String
    Friend ThemeIds(4) As Integer
    Friend ThemeTitles(4) As String
    Friend ThemeImages(4) As Image
    Friend ObjectKinds(1999) As Integer
    Friend ObjectRects(1999) As Rectangle
    Friend ObjectX(1999) As Integer
    Friend ObjectY(1999) As Integer
    Friend ObjectWidths(1999) As Integer
    Friend ObjectHeights(1999) As Integer
    Friend ObjectColors(1999) As Integer
    Friend ObjectLayers(1999) As Integer
    Friend ObjectGroups(1999) As Integer
    Friend ObjectBounds(1999) As Rectangle
    Friend ObjectOwners(1999) As Integer
    Friend ObjectValues(1999) As Integer
    Friend ObjectFlags(1999) As Integer
    Friend ObjectLineColors(1999) As Color
    Friend ObjectDashStyles(1999) As DashStyle
    Friend ObjectArrowSizes(1999) As Integer
    Friend ObjectArrowWidths(1999) As Integer
    Friend ObjectStartCaps(1999) As LineCap
    Friend ObjectDashCaps(1999) As DashCap
    Friend ObjectEndCaps(1999) As LineCap
    Friend ObjectLineWidths(1999) As Integer
    Friend TraceX(80000) As Integer
    Friend TraceY(80000) As Integer
    Friend ThemeColors(4) As Integer
    Friend ToolStates(5) As Integer
    Friend ZoomButtonRects(10) As Rectangle
    Friend ZoomLabelRects(10) As Rectangle
    Friend HighlightColor As Color = Color.FromArgb(255, 255, 255, 128)
    Friend BackgroundColor As Color = Color.FromArgb(255, 255, 255, 255)
    ''' <summary>
    ''' Color is a structure, so this copies BackgroundColor's value when the module initializes.
    ''' Later changes to BackgroundColor do not reach SelectionColor. Declaring this line before
    ''' BackgroundColor would copy an empty color instead.
    ''' </summary>
    Friend SelectionColor As Color = BackgroundColor
    Friend ToolRects(6) As Rectangle
    Friend ToolIds(6) As Integer
    Friend ToolScales(6) As Single
    ''' <summary>
    ''' SlotRects, SlotLabelRects and SlotUsed hold 41 entries (0 to 40), while SlotValues uses the
    ''' LastCharCode bound.
    ''' </summary>
    Friend SlotRects(40) As Rectangle
    Friend SlotLabelRects(40) As Rectangle
    Friend SlotValues(122) As Integer
    Friend SlotUsed(40) As Boolean
    Friend ZoomValues(10) As Integer
    ''' <summary>
    ''' ZoomSteps holds 19 entries: 0.25, then 0.3 through 2.0 in steps of 0.1. Index 8 is 1.0 and
    ''' index 18 is 2.0. Single literals such as 0.3F are not exact, so compare them with a
    ''' tolerance rather than with equality.
    ''' </summary>
    Friend ZoomSteps() As Single = {0.25F, 0.3F, 0.4F, 0.5F, 0.6F, 0.7F, 0.8F, 0.9F, 1.0F, 1.1F, 1.2F, 1.3F, 1.4F, 1.5F, 1.6F, 1.7F, 1.8F, 1.9F, 2.0F}
    ''' <summary>
    ''' Messages holds 2001 entries, indices 0 to 2000, all Nothing until assigned.
    ''' </summary>
    Friend Messages(2000) As String
End Module
