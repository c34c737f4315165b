''' <summary>
''' Records read from a lesson file and the tables that hold them. All tables are 1-based.
''' </summary>
Friend Module TileTypes
    ''' <summary>
    ''' A wall tile, as RenderQueue.LoadTileData reads it.
    ''' </summary>
    Friend Structure TileRecord
        Friend Left As Integer
        Friend Top As Integer
        Friend Right As Integer
        Friend Bottom As Integer
        Friend HasOverlay As Boolean
        Friend ForeColor As Color
        Friend BackColor As Color
        Friend Caption As String
        Friend LeftHeight As Integer
        Friend RightHeight As Integer
        Friend LeftSlope As Double
        Friend LeftEdge As Integer
        Friend RightEdge As Integer
        Friend RightSlope As Double
        Friend Facing As Double
        Friend Kind As Integer
        Friend PieceName As String
        Friend SoundName As String
        Friend WallName As String
        Friend AltWallName As String
        Friend Note As String
        Friend GroupId As Integer
        Friend Order As Integer
    End Structure

    ''' <summary>
    ''' A control tile, as GameRoutines.ReadTileData reads it. The colours are stored as Int32.
    ''' FontStyle holds Bold = 1, Italic = 2, Underline = 4.
    ''' </summary>
    Friend Structure ControlTile
        Friend Visible As Boolean
        Friend ForeColor As Integer
        Friend BackColor As Integer
        Friend BorderStyle As Integer
        Friend Alignment As Integer
        Friend PosX As Integer
        Friend PosY As Integer
        Friend Width As Integer
        Friend Height As Integer
        Friend FontSize As Integer
        Friend ImageIndex As Integer
        Friend TextIndex As Integer
        Friend TabOrder As Integer
        Friend FontStyle As Integer
        Friend MouseOver As Boolean
    End Structure
End Module

Friend Module ShapeTypes
    Friend Structure ShapeRecord
        Friend ShapeKind As Integer
        Friend PictureIndex As Integer
        Friend Left As Single
        Friend Top As Single
        Friend Width As Single
        Friend Height As Single
        Friend TextBold As Boolean
        Friend TextItalic As Boolean
        Friend TextUnderline As Boolean
        Friend TextSize As Integer
        Friend BorderWidth As Integer
        Friend FillColor As Color
        Friend LineColor As Color
        Friend ActionType As Integer
        Friend ActionText As String
        Friend ActionTarget As String
        Friend SoundFile As String
        Friend AlternateSoundFile As String
        Friend Caption As String
        Friend Layer As Integer
        Friend GroupId As Integer
        ' Where the board places the shape (ShadingHelpers.ComputeOffset): placement 1 on a page,
        ' 2 on a panel, offsets in page units.
        Friend Placement As Integer
        Friend PageIndex As Integer
        Friend OffsetX As Single
        Friend OffsetY As Single
        Friend SourceId As Integer
        Friend VariantId As Integer
    End Structure
End Module

Friend Module TileSet
    Friend Count As Integer
End Module

Friend Module BitmapLoader
    Friend Sub PrepareTiles(ByVal count As Integer)
        ReDim LevelData.Tiles(count)
    End Sub
End Module

Friend Module ShapeLoader
    Friend Sub Allocate(ByVal count As Integer)
        ReDim ShapeStore.Shapes(count)
    End Sub
End Module

Friend Module ShapeStore
    Friend Shapes() As ShapeTypes.ShapeRecord
End Module

Friend Module LevelData
    Friend MusicHandle As Integer = Integer.MinValue
    Friend Tiles() As TileTypes.ControlTile
End Module

Friend Module FormSettings
    Friend BackColor As Integer
End Module

Friend Module CellTable
    Friend Structure LayoutEntry
        Friend Factor As Single
    End Structure

    ''' <summary>
    ''' A cell's picture file and the size it must have once loaded.
    ''' </summary>
    Friend Structure CellEntry
        Friend PicturePath As String
        Friend PictureWidth As Integer
        Friend PictureHeight As Integer
    End Structure

    Friend Layouts() As LayoutEntry
    Friend Cells() As CellEntry
    Friend Frames() As PieceTypes.FrameRecord
    Friend BackColors() As Color
    Friend Flags() As Integer
    Friend Text As String
End Module

Friend Module StorageTable
    Friend CellKinds() As Integer
    Friend ItemKinds() As Integer
    Friend StorageText As String
    Friend ManySingleText As String
    Friend MessageId As Integer
    Friend CurrentRow As Integer
    Friend ActionId As Integer
    Friend StatusCode As Integer
    Friend Limit As Integer
End Module

Friend Module ClipLimits
    Friend ForeColors() As Color
    Friend LastWidth As Integer
    Friend Current As Integer
    Friend CurrentFile As String
    Friend ShownImage As Integer
    Friend CurrentText As String
End Module

Friend Module ColumnData
    Friend Widths() As Integer
End Module

Friend Module ShortData
    Friend Flags() As Short
End Module

Friend Module ScoreTable
    Friend LineTotals(11) As Integer
End Module

Friend Module SpriteNames
    Friend Items() As String
End Module

Friend Module SpriteFrames
    Friend Items() As Integer
End Module

Friend Module SpriteDelays
    Friend Items() As Integer
End Module

Friend Module SpriteModes
    Friend Items() As Integer
End Module

Friend Module ActiveSprite
    Friend Delay As Integer
End Module

Friend Module ActiveSpriteMode
    Friend Mode As Integer
End Module

Friend Module SmallImages
    Friend Piece As Image
End Module

Friend Module LargeImages
    Friend Piece As Image
End Module

Friend Module WideLayout
    Friend Panel As Control
End Module
