''' <summary>
''' Page, link, entry and slot state of the player window. Arrays are 1-based and stay Nothing
''' until the lesson loader sizes them, except where a fixed bound is given.
''' </summary>
Partial Friend Module GameBoard
    Friend ActivePage As Integer
    Friend CurrentPage As Integer
    Friend SelectedPage As Integer
    Friend PressedPage As Integer
    Friend LoadedPages As Integer
    Friend CompletedCount As Integer
    Friend PageOffset As Integer
    Friend PageLineCount As Integer
    ''' <summary>
    ''' The page box that takes typed symbols and focus: FormRegistry.PlayerForm.PageBoxes(CurrentBoxIndex).
    ''' </summary>
    Friend CurrentBoxIndex As Integer
    Friend ActiveBox As Integer
    Friend ColorIndex As Integer
    Friend NormalColor As Color = SystemColors.Window
    Friend PageRects() As Rectangle
    Friend LabelRects() As Rectangle
    Friend PageTitles() As String
    Friend PageLinks() As String
    Friend PageState() As Integer
    ''' <summary>
    ''' 2 marks a finished page, which FocusNextPage skips.
    ''' </summary>
    Friend PageStatus() As Integer
    Friend PageLocked() As Boolean
    Friend PageHovered() As Boolean

    Friend Links() As String
    Friend LinkTargets() As Integer
    Friend VisitCounts() As Integer
    Friend Visited() As Boolean
    Friend HasVisits As Boolean
    Friend LinkSelected As Boolean
    Friend SelectedLink As Integer
    Friend LinkState As Integer

    Friend IsFlipping As Boolean
    Friend FlipLength As Integer
    Friend FlipPosition As Integer
    Friend IsPressed As Boolean
    Friend PressCount As Integer

    Friend RegionCount As Integer
    Friend RegionIndex As Integer
    Friend Regions() As Region
    Friend RegionKinds() As Integer
    Friend RegionPositions() As Integer
    Friend RegionTargets() As String

    Friend ItemIds() As Integer
    Friend ItemAudio() As String
    Friend ItemImage() As String
    Friend ItemNote() As String
    Friend ItemFlags() As Integer
    ''' <summary>
    ''' The board region an item lies in; CombineClipRegions finds an item's region by reference.
    ''' </summary>
    Friend ItemRegions() As Region
    Friend ItemLeft() As Integer
    Friend ItemTop() As Integer
    Friend ItemIndexes() As Integer
    Friend ItemKinds() As Integer
    Friend ItemShapes() As Integer
    Friend ItemMarked() As Boolean
    Friend ItemWeights() As Single
    Friend ItemMap() As Integer
    Friend ItemOrder() As Integer
    Friend ItemPaths() As String
    Friend ActiveItem As Integer
    Friend PendingItem As Integer
    Friend LastItemIndex As Integer
    Friend CurrentJumpPosition As Integer
    Friend SelectedIndex As Integer
    Friend TargetIndex As Integer
    Friend FilledCount As Integer
    Friend TotalItems As Integer

    Friend HasQuestions As Boolean
    Friend HasAnswers As Boolean
    Friend HasNotes As Boolean
    Friend QuestionIds() As Integer
    Friend QuestionText() As String
    Friend QuestionAudio() As String
    Friend AnswerIds() As Integer
    Friend AnswerText() As String
    Friend AnswerAudio() As String
    Friend EntryFlags() As Integer
    Friend TooltipPending As Boolean

    Friend SelectedCell As Integer
    Friend CellStates() As Integer
    Friend CellItems() As Integer
    Friend MouseInside() As Boolean
    Friend CellRows() As Integer
    Friend CellColumns() As Integer
    Friend CellIndexes() As Integer
    Friend RecordIndex As Integer

    Friend EntrySelected() As Boolean
    Friend PrimaryMarks() As Boolean
    Friend SecondaryMarks() As Boolean
    Friend LastIndex As Integer
    Friend ActiveEntry As Integer
    Friend Mode As Integer

    Friend HoverIndex As Integer
    Friend ToolMode As Integer
    Friend DragIndex As Integer
    Friend EditMode As Boolean
    Friend EditState As Integer
    Friend IsLocked As Boolean
    Friend IsDirty As Boolean
    Friend IsSelecting As Boolean
    Friend HasSelection As Boolean
    Friend Marks() As Integer
    Friend CurrentRow As Integer

    Friend ActiveSlot As Integer
    Friend SlotCount As Integer
    Friend SlotState() As Integer
    Friend SlotLocked() As Boolean
    ''' <summary>
    ''' One id per media player slot, 1 to 4; -1 marks an empty slot.
    ''' </summary>
    Friend VideoSlots(4) As Integer

    Friend CurrentLayer As Integer
    Friend SpecialLayer As Integer
    Friend ColorCount As Integer
    Friend Colors() As Color
    Friend Shades() As Color
    Friend SavedColorsA() As Color
    Friend SavedColorsB() As Color
    Friend SavedShadesA() As Color
    Friend SavedShadesB() As Color

    Friend ShapeLayer() As Integer
    Friend ShapeRegions() As Region
    Friend ShapeIds() As Integer
    Friend ButtonCount As Integer
    Friend ButtonLayer() As Integer
    Friend ButtonKind() As Integer
    Friend ButtonRegions() As Region
    Friend ButtonIds() As Integer

    Friend LastTicks As Long
    Friend TimerRunning As Boolean
    Friend ViewMode As Integer
    Friend NeedsRedraw As Boolean
    Friend NeedsRefresh As Boolean
    Friend FixedLayout As Boolean
    Friend UseWideLayout As Boolean
    Friend UseRegionName As Boolean
    Friend IsReady As Boolean
    Friend Phase As Integer
    Friend CurrentPosition As Double
    Friend StartPosition As Double
    Friend FilterMode As Integer
    Friend LoadFactor As Single

    Friend PanelBounds As Rectangle
    Friend CurrentSetIndex As Integer
    Friend CurrentTable As Integer
    Friend CurrentBox As Integer
    Friend EntryOrder() As Integer
    Friend IsGrouped As Boolean
    Friend FocusList As Boolean
    Friend IsPlaying As Boolean
    Friend KeyPressed As Boolean

    Friend SourceTwoLoaded As Boolean
    Friend BoardReady As Boolean
    Friend ScoreShown As Boolean
    Friend HintsShown As Boolean
    Friend ColumnWidth As Integer
    Friend SourceWidth As Integer
    Friend CardWidth As Integer
    Friend NetworkWidth As Integer
    Friend LocalWidth As Integer
End Module

''' <summary>
''' The paged list, the page play loop (slides, sound and video phases) and the music tracks.
''' </summary>
Partial Friend Module GameBoard
    Friend SelectedGroup As Integer
    Friend SelectedItem As Integer
    Friend ActiveGroup As Integer
    Friend MarkStart As Integer
    Friend MarkEnd As Integer
    Friend TotalCount As Integer
    Friend SelectedStyleIndex As Integer
    Friend ScaledX As Single
    Friend RowOffset As Single
    Friend Checked() As Boolean
    Friend GroupSolved() As Boolean
    Friend RowHighlighted() As Boolean
    Friend Marked() As Boolean
    Friend Grouped() As Boolean
    Friend GroupNames() As String
    Friend StartRows() As Integer
    Friend ShowSelection As Boolean

    Friend InLoop As Boolean
    Friend Active As Boolean
    Friend StepMode As Boolean
    Friend StopAtEnd As Boolean
    Friend LastTick As Long
    Friend MenuIndex As Integer
    Friend FirstLine As Integer
    Friend CurrentLine As Integer
    Friend LinesDone As Boolean
    Friend LinesHidden As Boolean
    Friend SlideCount As Integer
    Friend SlideIndex As Integer
    ''' <summary>
    ''' Seconds each slide stays before the next one.
    ''' </summary>
    Friend SlideDelays() As Integer
    Friend SlideFiles() As String
    Friend SoundPaused As Boolean
    Friend SoundLooped As Boolean
    Friend SoundSync As Boolean
    Friend SoundTimed As Boolean
    Friend SoundIndices(5) As Integer
    Friend VideoKind As Integer
    ''' <summary>
    ''' 1 while a video is being opened, 2 while it runs, 3 once it is shown.
    ''' </summary>
    Friend VideoPhase As Integer
    Friend VideoStatus As Integer
    Friend VideoLoops As Integer
    Friend VideoPlaying As Boolean
    Friend VideoOpening As Boolean
    Friend VideoClosing As Boolean
    Friend VideoStarting As Boolean
    Friend VideoTimed As Boolean
    Friend PictureIndex As Integer

    Friend TrackCount As Integer
    Friend TrackIndex As Integer
    Friend CurrentTrack As Integer
    Friend TransitionModes() As Integer
    Friend PlayMode As Integer
    Friend SlotEntry() As Integer
    Friend SlotLayers() As Integer
    ''' <summary>
    ''' -2 means not yet resolved and -1 no picture; otherwise an index into Pictures.
    ''' </summary>
    Friend SlotBitmapIndex() As Integer
    Friend SlotIndices(40) As Integer
    ''' <summary>
    ''' The slot, item, cell and link tables that WaveTableState.ClearBoard empties have fixed
    ''' upper bounds of 122, 6000, 4112 and 1001.
    ''' </summary>
    Friend SlotFirst(122) As Integer
    Friend SlotLast(122) As Integer
    Friend SlotLink(122) As Integer
    Friend SlotNames(122) As String
    Friend SlotTitles(122) As String
    Friend SlotNotes(122) As String
    Friend ItemFirst(6000) As Integer
    Friend ItemLast(6000) As Integer
    Friend ItemLink(6000) As Integer
    Friend CellFirst(4112) As Integer
    Friend CellLast(4112) As Integer
    Friend CellNames(4112) As String
    Friend CellNotes(4112) As String
    Friend LinkValues(1001) As Integer
    Friend LinkFirst(1001) As Integer
    Friend LinkLast(1001) As Integer
    Friend LinkNames(1001) As String
    Friend ActiveCell As Integer
    Friend ActiveName As String
End Module
