''' <summary>
''' The drawing targets, zoom and pictures of the board.
''' </summary>
Partial Friend Module GameBoard
    ''' <summary>
    ''' The Graphics the board items are clipped and painted on.
    ''' </summary>
    Friend Surface As Graphics
    ''' <summary>
    ''' The Graphics the layer slots, shades and frames are painted on.
    ''' </summary>
    Friend Canvas As Graphics
    Friend BackBuffer As Bitmap
    Friend BoardImage As Image
    Friend ImageBounds As Rectangle
    Friend UseLargeImages As Boolean
    Friend SplitScreen As Boolean
    Friend ScreenLayers() As Integer
    ''' <summary>
    ''' Board bounds of each layer, in board units.
    ''' </summary>
    Friend LayerBounds() As Rectangle
    Friend ShowControls As Boolean
    Friend ShowMarkers As Boolean
    Friend ShowMarks As Boolean
    Friend CurrentLayout As LayoutTypes.ItemLayout
    Friend PatternScale As Single
    Friend Segments As SegmentTable
    Friend EdgeTicks As Integer
    Friend LoadProgress As Integer
    Friend Limit As Integer

    ''' <summary>
    ''' Board pixel sizes are divided by Zoom; 1 is 100 %.
    ''' </summary>
    Friend Zoom As Single = 1.0F
    Friend ZoomLevel As Integer
    ''' <summary>
    ''' BaseScale times ZoomLevel, kept between 1 and 21.
    ''' </summary>
    Friend ScaledZoom As Single
    Friend ZoomChangeCount As Single
    ''' <summary>
    ''' Screen resolution in dots per inch; zoom values are relative to 96.
    ''' </summary>
    Friend Dpi As Single = 96.0F

    ''' <summary>
    ''' The 12 picture slots that GameRoutines.ResolveBitmapSlots shares between cells.
    ''' </summary>
    Friend PicturePaths(12) As String
    Friend Pictures(12) As Image
    Friend PictureStatus(12) As Integer
    Friend PictureMessages(12) As String
    Friend BackgroundMap() As Integer
    Friend BackgroundKinds() As Integer
    Friend BackgroundColors() As Color
    Friend BackgroundImages() As Image

    Friend CurrentLevel As Integer
    Friend SceneOfLevel() As Integer
    Friend FirstStep() As Integer
    Friend LastStep() As Integer
    Friend StepPieces() As Integer
    Friend PieceImages() As Image
    Friend SceneCaptions() As String

    Friend ButtonFontSize As Single
    Friend ConfirmBounds As Rectangle
    Friend BackBounds As Rectangle
    Friend ShadowColor As Color = SystemColors.ControlDark

    ''' <summary>
    ''' Point runs of the board outlines: segment i covers points StartIndex(i) to EndIndex(i),
    ''' and Kind 2 is a closed outline.
    ''' </summary>
    Friend Structure SegmentTable
        Friend Kinds() As Integer
        Friend StartIndex() As Integer
        Friend EndIndex() As Integer
        Friend Flags() As Integer
        Friend PointTypes() As Integer
    End Structure
End Module

Friend Module PenSettings
    Friend Structure PenStyle
        Friend Color As Color
        Friend Width As Single
        Friend DashStyle As Drawing2D.DashStyle
    End Structure
End Module
