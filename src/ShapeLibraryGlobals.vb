''' <summary>
''' Shared state for the shape library lives here as module-level fields: the current shape, tool,
''' selection, drawing and lock flags, and file lists. These are read and written directly, with no
''' methods controlling them.
''' </summary>
Friend Module ShapeLibraryGlobals
    Friend Const SelectionWidth As Int32 = 2
    Friend IsModified As Boolean
    Friend ShapeIds() As Int32
    Friend ShapeName As String
    Friend ShapeCount As Int32
    Friend Const ShapeLibraryRoot As String = "BrireLor/Shape library/2019.6/Created by ----------------------------------------/C/"
    Friend SelectedShape As Int32
    Friend IsDrawing As Boolean
    Friend Const FirstIndex As Int32 = 0
    Friend CurrentTool As Int32
    Friend ShapeScale As Single
    Friend IsLocked As Boolean
    Friend Const MaxUndo As Int32 = 10
    Friend ShapeFiles() As String
    Friend ShapeFolder As String
    Friend Const ShapeExtension As String = ".tbm"
    Friend Const NoShape As Int32 = -1
    ''' <summary>
    ''' In VB the number in parentheses is the upper index, so this array has 12 elements, indices 0
    ''' to 11.
    ''' </summary>
    Friend ShapeTimestamps As Int64() = New Int64(11) {}
    Friend ShapeColor As Color = ThemeColors.DefaultColor
    ''' <summary>
    ''' The upper index is 50, so this gives 51 label slots, each Nothing until set.
    ''' </summary>
    Friend ShapeLabels As String() = New String(50) {}
End Module
