' Declares shared state and constants used elsewhere in the program, grouped into several modules:
' paths, flags, colors, sizes and lookup arrays. None of the modules holds a procedure, so other
' code reads and changes these values directly. Arrays declared without bounds stay Nothing until
' other code assigns them. System.Security.Cryptography is imported only for the type of
' SigningProvider.
Imports System.Security.Cryptography

''' <summary>
''' Global variables related to the viewer.
''' </summary>
''' <remarks></remarks>
Friend Module ViewerSettings

    ''' <summary>
    ''' Holds the current path.
    ''' </summary>
    ''' <remarks></remarks>
    Friend CurrentPath As String

    Friend IsEnabled As Boolean

    ''' <summary>
    ''' Black with alpha 128, about half transparent, so whatever it is drawn over stays partly
    ''' visible.
    ''' </summary>
    Friend OverlayColor As Color = Color.FromArgb(128, 0, 0, 0)

End Module


''' <summary>
''' Global variables related to media.
''' </summary>
''' <remarks></remarks>
Friend Module AppLimits

    Friend PageIndexes As Integer()

    Friend Const DefaultSize As Integer = 64

    Friend Const MaxRetries As Integer = 5

    Friend IsLocked As Boolean

    ''' <summary>
    ''' Extension of backup files.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Const BackupExtension As String = ".bak"

    Friend Const ScaleFactor As Single = 2

    Friend IsInitialized As Boolean

    ''' <summary>
    ''' Unlike the constants around it, this is a variable with a starting value of 32, so other
    ''' code can change it at run time.
    ''' </summary>
    Friend BufferSize As Integer = 32

End Module


Friend Module RenderLimits

    Friend Const RecordLength As Integer = 92

    Friend Const TopMargin As Integer = 64

    Friend Const FileSizeLimit As Integer = 4008

    Friend RetryCount As Integer

End Module


Friend Module PaletteData

    Friend Const ColorCount As Integer = 41

    Friend PaletteBytes As Byte()

    Friend Const MinLevel As Integer = 1

    ''' <summary>
    ''' MinLevel and MaxLevel are both 1, so any range between them holds a single value.
    ''' </summary>
    Friend Const MaxLevel As Integer = 1

    ''' <summary>
    ''' Nine ascending factors from 0.5 to 3.0. The value 1.0 sits at index 3, so one step up gives
    ''' 1.2 and one step down gives 0.8.
    ''' </summary>
    Friend ZoomLevels As Single() = New Single() {0.5F, 0.6F, 0.8F, 1.0F, 1.2F, 1.5F, 2.0F, 2.4F, 3.0F}

End Module


Friend Module ExportOptions

    Friend Const BlockSize As Integer = 128

    Friend Const HeaderSize As Integer = 8

    Friend GlyphOrder As Integer()

    Friend Const LineSpacing As Integer = 10

    Friend Const TextLimit As Integer = 54

    Friend ExportName As String

    Friend Const ImageExtension As String = ".jpeg"

    Friend Const FormatVersion As Integer = 1

    Friend DefaultWidth As Integer = 41

End Module


Friend Module LayoutConfig

    Friend Const MaxItems As Integer = 200

    Friend Const MinItems As Integer = 0

    Friend Const PaddingSize As Integer = 35

    Friend Const ChunkSize As Integer = 4000

    Friend Const CreditsText As String = "BrireLor/Grapheme library/2019.4/Created by BrireLor ---------------------------/-/"

    Friend VisibleFlags As Boolean()

    Friend DockAnchor As AnchorStyles

    Friend IsDirty As Boolean

    Friend Const TitleHeight As Integer = 61

    Friend LayoutName As String

    Friend Opacity As Single

    Friend Const InitialState As Integer = 0

    Friend ColumnOrder As Integer()

    Friend RowOrder As Integer()

    Friend UseDefaults As Boolean

End Module


Friend Module LanguageSettings

    Friend Const LanguageFileName As String = "StringheFormLingua.dat"

    Friend LanguageDirectory As String

    Friend LanguageIndex As Integer

    Friend Const StyleFlag As Integer = 1

    Friend Const DefaultFlag As Integer = 1

    Friend Const SelectionMode As Integer = 2

    Friend FormatName As String

    Friend ItemCount As Integer

    Friend Const RowHeight As Integer = 12

    Friend SelectedRows As Boolean()

    Friend Const MaxCacheSize As Integer = 128

    Friend CursorIndex As Integer

    Friend ViewportWidth As Integer

    ''' <summary>
    ''' Opaque light gray (alpha 255). ForegroundColor below is an opaque dark gray, so the two
    ''' contrast strongly.
    ''' </summary>
    Friend BackgroundColor As Color = Color.FromArgb(255, 240, 240, 240)

    ''' <summary>
    ''' An upper bound of 50 gives 51 flags, indexes 0 to 50, all False until set.
    ''' </summary>
    Friend ValidityFlags(50) As Boolean

    Friend KeyBytes As Byte() = New Byte() {1, 0, 1}

    Friend ForegroundColor As Color = Color.FromArgb(255, 48, 48, 48)

End Module


Friend Module GridSettings

    Friend Const GridColumns As Integer = 3

    Friend GridScale As Single

    Friend Const ColumnSpacing As Integer = 4

    Friend Const SpacingLevel As Integer = 2

    Friend Const TextHeight As Integer = 52

    Friend TabStops As Integer()

    Friend SelectedTab As Integer

    Friend Const IndentText As String = "  "

    Friend Const TabCount As Integer = 7

    ''' <summary>
    ''' Declared but not created here, so it stays Nothing until other code assigns an instance.
    ''' </summary>
    Friend SigningProvider As RSACryptoServiceProvider

    Friend LineHeight As Integer = 30

    ''' <summary>
    ''' Opaque near-white, slightly lighter than BackgroundColor.
    ''' </summary>
    Friend PanelColor As Color = Color.FromArgb(255, 248, 248, 248)

End Module


Friend Module RuntimeCounters

    Friend SessionCounter As Integer

    Friend Const MaxSessions As Integer = 4

    Friend TotalSessions As Integer

End Module
