' Layers, capture and drawing helpers of the player board (MediaUtilities, MediaTools).

Friend Module LayoutTypes
    ''' <summary>
    ''' The computed layout of one board entry: column and cell geometry, the frame outline, and
    ''' the pen, colour and text settings of each cell.
    ''' </summary>
    Friend Structure ItemLayout
        Friend ColumnX() As Single
        Friend ColumnY() As Single
        Friend ColumnSize() As Single
        Friend OuterPoints() As Point
        Friend InnerPoints() As Point
        Friend CellX() As Single
        Friend CellY() As Single
        Friend CellWidth() As Single
        Friend CellHeight() As Single
        Friend CellAngle() As Single
        Friend CellScale() As Single
        Friend CellOpacity() As Single
        Friend FillColors() As Color
        Friend TextColors() As Color
        Friend BorderColors() As Color
        Friend CellDashStyles() As Drawing2D.DashStyle
        Friend PenWidths() As Single
        Friend EndCaps() As Drawing2D.DashCap
        Friend DashOffsets() As Single
        Friend Captions() As String
        Friend FontNames() As String
        Friend TextSizes() As Single
    End Structure
End Module

Friend Module LayoutEngine
    Friend Sub Apply(ByRef source As LayoutTypes.ItemLayout, ByRef layout As LayoutTypes.ItemLayout)
    End Sub
End Module

Friend Module GridLayout
    Friend Sub Arrange(ByRef layout As LayoutTypes.ItemLayout, ByVal columns As Integer, ByVal rows As Integer)
    End Sub

    Friend Sub Reset(ByVal mode As Integer)
    End Sub
End Module

Friend Module MathHelpers
    ''' <summary>
    ''' The value at fraction (0 to 1) of the way from startValue to endValue.
    ''' </summary>
    Friend Function Interpolate(ByVal startValue As Integer, ByVal endValue As Integer, ByVal fraction As Single) As Integer
        Return CInt(startValue + (endValue - startValue) * fraction)
    End Function

    Friend Sub ResizeArray(ByRef values() As Single, ByVal upperBound As Integer)
        ReDim Preserve values(upperBound)
    End Sub
End Module

Friend Module PointHelpers
    Friend Sub ResizeArray(ByRef points() As Point, ByVal upperBound As Integer)
        ReDim Preserve points(upperBound)
    End Sub
End Module

Friend Module TextHelpers
    Friend Sub ResizeArray(ByRef texts() As String, ByVal upperBound As Integer)
        ReDim Preserve texts(upperBound)
    End Sub
End Module

Friend Module ValueArrayHelpers
    Friend Sub ResizeValues(ByRef values() As Double, ByVal upperBound As Integer)
        ReDim Preserve values(upperBound)
    End Sub
End Module

Friend Module CanvasArea
    Friend Sub Clear(ByVal x As Single, ByVal y As Single, ByVal width As Single, ByVal height As Single)
    End Sub
End Module

Friend Module FrameGeometry
    ''' <summary>
    ''' The frame of an item lies on the item's bounds.
    ''' </summary>
    Friend Sub Measure(ByVal x As Single, ByVal y As Single, ByVal width As Single, ByVal height As Single, ByRef frameX As Single, ByRef frameY As Single, ByRef frameWidth As Single, ByRef frameHeight As Single)
        frameX = x
        frameY = y
        frameWidth = width
        frameHeight = height
    End Sub
End Module

Friend Module HistoryLog
    Friend Sub Record(ByVal kind As Integer, ByVal index As Integer, ByVal action As Integer)
    End Sub
End Module

Friend Module StatusBarState
    Friend Sub Update()
    End Sub
End Module

Friend Module PageClipper
    Friend Sub Validate(ByVal kind As Integer, ByVal index As Integer, ByRef valid As Boolean)
    End Sub

    ''' <summary>
    ''' Adds the entry at the end of the overlay list (GameBoard.OverlayTypes, OverlayIds).
    ''' </summary>
    Friend Sub AddOverlayEntry(ByVal entryType As Integer, ByVal entryKey As Integer, ByRef added As Boolean)
        GameBoard.OverlayCount += 1
        ReDim Preserve GameBoard.OverlayTypes(GameBoard.OverlayCount)
        ReDim Preserve GameBoard.OverlayIds(GameBoard.OverlayCount)
        GameBoard.OverlayTypes(GameBoard.OverlayCount) = entryType
        GameBoard.OverlayIds(GameBoard.OverlayCount) = entryKey
        added = True
    End Sub

    Friend Sub ReleasePlayer()
    End Sub
End Module

Friend Module TransformBuilder
    ''' <summary>
    ''' The item's label bounds, and the matrix that mirrors it and turns it about its centre the
    ''' way RegionLayout.ComputeClipRegion turns its clip region (by the opposite of angle).
    ''' </summary>
    Friend Function Build(ByVal itemType As Integer, ByVal index As Integer, ByRef bounds As Rectangle, ByVal mirrorX As Boolean, ByVal mirrorY As Boolean, ByVal rotated As Boolean, ByVal angle As Integer) As Drawing2D.Matrix
        Dim left, top, width, height As Single
        Dim transform As New Drawing2D.Matrix()
        LabelPainter.GetLabelBounds(itemType, index, left, top, width, height)
        bounds = Rectangle.Round(New RectangleF(left, top, width, height))
        Dim center As New PointF(left + width / 2, top + height / 2)
        If rotated AndAlso angle <> 0 Then transform.RotateAt(-angle, center)
        If mirrorX OrElse mirrorY Then
            transform.Translate(center.X, center.Y)
            transform.Scale(If(mirrorX, -1.0F, 1.0F), If(mirrorY, -1.0F, 1.0F))
            transform.Translate(-center.X, -center.Y)
        End If
        Return transform
    End Function
End Module

Friend Module SkinSettings
    Friend Structure SkinText
        Friend Bold As Boolean
        Friend Italic As Boolean
        Friend Underline As Boolean
        Friend Strikeout As Boolean
        Friend FontName As String
        Friend Color As Color
        Friend JustifyH As StringAlignment
        Friend JustifyV As StringAlignment
        Friend text2Display As String
    End Structure

    Friend skinVIS() As SkinText
End Module

Friend Module ColorCycler
    Friend Sub AdjustColor(ByVal itemType As Integer, ByVal index As Integer, ByRef textColor As Color)
    End Sub
End Module

Friend Module ColorState
    Friend FixedColor As Boolean
    Friend ForeColor As Color
    Friend DefaultKeyColor As Color
    Friend LeftEdge As Integer
    Friend SelectedIndex As Integer
End Module

Friend Module ModeFlags
    Friend GroupedMode As Boolean
    Friend TeacherMode As Boolean
End Module

Friend Module ModeSelection
    Friend SingleMode As Boolean
End Module

Friend Module IconOptions
    Friend Enabled As Boolean
End Module

Friend Module IconState
    Friend Visible() As Boolean
    Friend SelectedIndex As Integer
End Module

Friend Module IconMarker
    Friend Sub Mark(ByVal index As Integer, ByVal state As Integer)
    End Sub
End Module

Friend Module ImageOptions
    Friend Enabled As Boolean
    Friend RandomImages As Boolean
    Friend ImageName As String
    Friend MinSize As Integer
End Module

Friend Module ImageState
    Friend Visible() As Boolean

    Friend Sub Reset()
    End Sub
End Module

Friend Module TextLayer
    Friend Sub Reset()
    End Sub

    Friend Sub Mark(ByVal index As Integer, ByVal state As Integer)
    End Sub
End Module

Friend Module ImageLayer
    Friend Sub Reset()
    End Sub
End Module

Friend Module EffectLayer
    Friend Sub Reset()
    End Sub
End Module

Friend Module SoundLayer
    Friend Sub Reset()
    End Sub
End Module

Friend Module StageCleanup
    Friend Sub Run()
    End Sub
End Module

Friend Module GraphicsState
    Friend Renderer As MediaPlayerHandle
    ''' <summary>
    ''' Drawing surface of OffscreenBuffer.bmpBackground.
    ''' </summary>
    Friend OGraphics As Graphics
    Friend TextLayerEnabled As Boolean
    Friend Dirty As Boolean
End Module

Friend Module GraphicsState2
    Friend OverlayPlayer As MediaPlayerHandle
    Friend GridWindow As GridDialog
    Friend CurrentLabel As String
    Friend SpeedFactor As Single
    Friend IsPaused As Boolean
    Friend IsDirty As Boolean
End Module

Friend Module OffscreenBuffer
    Friend bmpBackground As Bitmap
End Module

Friend Module CaptureState
    Friend Active As Boolean
End Module

Friend Module CaptureHost
    ''' <summary>
    ''' The capture timer; its ticks render the layers (MediaUtilities.OnTimerTick).
    ''' </summary>
    Friend Recorder As System.Windows.Forms.Timer
End Module

' Text resources and pictures.

Friend Module ArchiveFiles
    Friend DataFile As System.IO.FileStream
End Module

Friend Module RtfCatalog
    ''' <summary>
    ''' Keys of the RTF entries, in case-insensitive order for MediaUtilities.FindSortedIndex.
    ''' </summary>
    Friend Names(0) As String
End Module

Friend Module EntryLengths
    Friend Values(0) As Integer
End Module

Friend Module EntryChecks
    Friend Values(0) As Integer
End Module

Friend Module MessageKeys
    Friend LoadFailed As Integer
End Module

Friend Module LoadMessages
    Friend LoadFailedText As String
End Module

Friend Module PictureMessages
    Friend NotFoundText As String
End Module

Friend Module PictureLoader
    ''' <summary>
    ''' Loads the picture file; found tells whether the file exists, loaded whether it could be
    ''' read as a picture.
    ''' </summary>
    Friend Sub LoadPicture(ByVal path As String, ByRef found As Boolean, ByRef loaded As Boolean, ByRef picture As Bitmap)
        found = System.IO.File.Exists(path)
        loaded = False
        If Not found Then Exit Sub
        Try
            picture = New Bitmap(path)
            loaded = True
        Catch ex As Exception
            picture = Nothing
        End Try
    End Sub

    Friend Sub Load(ByVal count As Integer)
    End Sub
End Module

''' <summary>
''' Declared at namespace level so that ItemNames.GetName binds here rather than to the
''' GameBoard.ItemNames array it reads.
''' </summary>
Friend Module ItemNames
    Friend Sub GetName(ByVal index As Integer, ByRef name As String)
        name = GameBoard.ItemNames(index)
    End Sub
End Module

Friend Module NameFormatter
    Friend Sub FormatName(ByVal name As String, ByRef displayText As String)
        displayText = name
    End Sub
End Module

Friend Module SearchBounds
    Friend LastRecord As Integer
End Module

Friend Module PositionControl
    Friend Sub MoveTo(ByVal position As Integer)
    End Sub
End Module

Friend Module TabSwitcher
    Friend Sub ShowTab(ByVal tabNumber As Integer)
    End Sub
End Module

Friend Module DisplayUpdater
    Friend Sub RefreshView()
    End Sub

    Friend Sub RefreshAll()
    End Sub
End Module
