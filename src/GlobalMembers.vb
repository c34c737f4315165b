''' <summary>
''' Members of the declaration modules of OptionsGlobals.vb, modKey.vb, modMP_Sound.vb, ViewerSettings.vb and
''' DisplayDefaults.vb that the rest of the program uses.
''' </summary>
Partial Friend Module ColumnPosition
    Friend Bounds As Rectangle
    Friend ColumnText As String
    Friend Current As Integer
    Friend Offset As Integer
    Friend ScrollTop As Integer
    Friend Spacing As Integer
    Friend Values() As Integer
    Friend Widths() As Short
End Module

Partial Friend Module CryptoSettings2
    Friend Buffer As List(Of Byte)
    Friend Dirty As Boolean
    Friend HardMarginX As Single
    Friend IsLocked As Boolean
    Friend KeyIndex As Integer
    Friend KeyLoaded As Boolean
    Friend Locked As Boolean
    Friend RedrawPending As Boolean
    Friend ScrollWidth As Integer
    Friend Suppressed As Boolean
End Module

Partial Friend Module DisplayDefaults
    ''' <summary>
    ''' The player window's bounds, kept so the next layout starts from the same place.
    ''' </summary>
    Friend SavedBounds As Rectangle
End Module

Partial Friend Module ElapsedSeconds
    ''' <summary>
    ''' The about window's bounds, kept while the program runs.
    ''' </summary>
    Friend Bounds As Rectangle
    Friend Current As Single
    Friend Entries() As PieceTypes.SoundEntry
    Friend RecentTimes(50) As Single
    Friend Seconds As Single
    Friend SlotTimes(50) As Integer
    Friend Total As Single
    Friend Value As Integer
    Friend Values(50) As Integer
End Module

Partial Friend Module FrameCounter
    Friend BufferSize As Integer
    Friend CallCount As Integer
    Friend Count As Integer
    Friend CurrentFrame As Integer
    Friend CurrentLeft As Integer
    Friend Entries() As PieceTypes.SoundEntry
    Friend FrameDelay As Integer
    Friend FrameText As String
    Friend FrameValue As Single
    Friend Frames As Integer
    Friend ItemKind As Integer
    Friend LoadStage As Integer
    Friend Masks() As PieceTypes.VertexMaskTyp
    Friend NoteIndexes() As String
    Friend PaintCount As Integer
    Friend SearchTime As Integer
    Friend Total As Integer
    Friend Value As Integer
End Module

Partial Friend Module LanguageSettings
    Friend LanguageText As String
End Module

Partial Friend Module LayoutConfig
    Friend IsLoading As Boolean
    Friend ResolutionName As String
    Friend [Property] As String
End Module

Partial Friend Module LineCounters
    Friend AudioFolder As String
    Friend Bounds As Rectangle
    Friend Count As Integer
    Friend CurrentFile As String
    Friend EditCount As Integer
    Friend FrameFolder As String
    Friend HasEntries As Boolean
    Friend InfoText As String
    Friend LastLine As String
    Friend LineForm As LineWindow
    Friend MenuCaption2 As String
    Friend MenuCaption24 As String
    Friend PauseCount As Integer
    Friend ReadCount As Integer
    Friend Surface As Graphics
    Friend Times() As Integer
    Friend Total As Integer
    Friend UpdateCount As Integer
    Friend WriteCount As Integer
End Module

Partial Friend Module OrderColumns
    Friend Items() As Integer
    Friend Levels() As Short
    Friend MarkedBackColor As Color
    ''' <summary>
    ''' The order column of the eight history entries, indices 1 to 8.
    ''' </summary>
    Friend Orders(8) As Integer
    Friend Position As Integer
    Friend SessionFile1 As String
    Friend TextFont As Font = Control.DefaultFont
End Module

Partial Friend Module ScanConfig
    Friend Mode() As Byte
    Friend Position As Integer
    Friend Radius As Single
End Module

''' <summary>
''' System colours the declaration modules copy when they initialize.
''' </summary>
Friend Module ThemePalette
    Friend Accent As Color = SystemColors.Highlight
End Module

Partial Friend Module ThemeColors
    Friend PanelColor As Color = SystemColors.Control
    Friend DefaultColor As Color = SystemColors.WindowText
End Module
