' Declares assembly-wide settings and shared state, split into modules by concern. The only code
' here is field initializers and one external volume query. Constants are fixed at compile time
' and cannot change at run time. Fields start at 0, False or Nothing unless they have an
' initializer, and initializers run when their module is first used. An array declared with a
' bound holds bound plus one elements; one declared with empty parentheses is Nothing and must be
' sized before indexing.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Security.Cryptography

Module OptionsGlobals
    Friend Const OptionMode As Integer = 2
    Friend OptionIndex As Integer
    Friend OptionName As String
    Friend Const OptionSteps As Integer = 5
    Friend Const OptionLimit As Integer = 43
    ''' <summary>
    ''' Nothing until sized, so indexing it before assignment throws.
    ''' </summary>
    Friend OptionFlags() As Boolean
    Friend OptionsChanged As Boolean
    Friend OptionsLoaded As Boolean
    Friend Const OptionPercent As Integer = 100
    Friend OptionPath As String
    Friend OptionScale As Single
    Friend Const OptionLevels As Integer = 3
    Friend Const OptionWidth As Integer = 526
    Friend OptionText As String
    Friend OptionCount As Integer
    ''' <summary>
    ''' Ten Long slots, indices 0 through 9.
    ''' </summary>
    Friend OptionTimes(9) As Long
End Module

''' <summary>
''' NoScan is -1, which lies below any array index and so cannot collide with a real position.
''' </summary>
Module ScanConfig
    Friend ScanScale As Single
    Friend ScanIndex As Integer
    Friend Const ScanLimit As Integer = 57
    Friend ScanCount As Integer
    ''' <summary>
    ''' Stays Nothing until a buffer is assigned.
    ''' </summary>
    Friend ScanBuffer() As Byte
    Friend Const NoScan As Integer = -1
End Module

Module ViewGlobals
    Friend Const ViewWidth As Integer = 120
    Friend Const ViewColumns As Integer = 4
    Friend Const ViewRows As Integer = 54
    Friend ViewLocked As Boolean
    ''' <summary>
    ''' Eight values of mixed sign, such as ViewFactors(3) = -25. The field is a writable array, so
    ''' its elements can be changed at run time.
    ''' </summary>
    Friend ViewFactors As Single() = {1.2F, 8, 5, -25, 0.7F, 4, 0.5F, 0.4F}
    Friend ViewIndex As Integer
    Friend Const ViewBorder As Integer = 7
    Friend ViewTitle As String
    Friend Const ViewVersionPath As String = "/2020.0/"
    Friend ViewVisible As Boolean
    Friend ViewMode As Integer
    Friend Const ViewStepCount As Integer = 10
    Friend ViewZoom As Integer
    ''' <summary>
    ''' Twenty ascending entries from 0.2 to 60, indices 0 through 19; for example, index 2 gives 1
    ''' and index 19 gives 60.
    ''' </summary>
    Friend ViewSpeeds As Single() = {0.2F, 0.5F, 1, 1.5F, 2, 3, 4, 5, 6, 8, 10, 12, 15, 20, 25, 30, 35, 40, 50, 60}
    Friend Const IconExtension As String = ".ico"
    Friend Const ViewPadding As Integer = 2
    ''' <summary>
    ''' Opaque pure yellow, with alpha 255, red 255, green 255 and blue 0.
    ''' </summary>
    Friend HighlightColor As Color = Color.FromArgb(255, 255, 255, 0)
    ''' <summary>
    ''' Nothing until an array of track records is assigned.
    ''' </summary>
    Friend Tracks() As PieceTypes.TrackRecord
    ''' <summary>
    ''' Returns zero on success and fills Volume with the left channel in the low word and the right
    ''' in the high word. For example, &amp;H8000FFFF means left at &amp;HFFFF and right at
    ''' &amp;H8000. That value is negative as an Integer, so extract the right channel with (Volume
    ''' &gt;&gt; 16) And &amp;HFFFF rather than by division.
    ''' </summary>
    Friend Declare Function waveOutGetVolume Lib "winmm.dll" (ByVal hwo As Integer, ByRef Volume As Integer) As Integer
End Module

Module LayoutGlobals
    Friend Const LayoutMode As Integer = 1
    Friend Const LayoutColumns As Integer = 4
    Friend Const DslExtension As String = ".dsl"
    ''' <summary>
    ''' A Rectangle structure, so it starts as all zeros rather than Nothing.
    ''' </summary>
    Friend LayoutBounds As Rectangle
    Friend Const LayoutStart As Integer = 0
    Friend LayoutIndex As Integer
    Friend LayoutName As String
    ''' <summary>
    ''' Fifty-one slots, indices 0 through 50.
    ''' </summary>
    Friend LayoutPositions(50) As Integer
    ''' <summary>
    ''' Opaque light gray, with equal red, green and blue of 184.
    ''' </summary>
    Friend LayoutColor As Color = Color.FromArgb(255, 184, 184, 184)
End Module

Module ShortBuffers
    ''' <summary>
    ''' Nothing until a sample array is assigned.
    ''' </summary>
    Friend SampleBuffer() As Short
    Friend Const BufferId As Integer = 39
    Friend Const NoBuffer As Integer = -1
    Friend Const BufferCount As Integer = 19
    Friend Const BufferLength As Integer = 128
    ''' <summary>
    ''' Nothing until a processor instance is assigned.
    ''' </summary>
    Friend Processor As SampleProcessor
End Module

Module ShapeGlobals
    Friend Const ShapeMode As Integer = 2
    Friend Const ShapeFormat As Integer = 2064
    Friend Const ShapeExtension As String = ".shp"
End Module

Module BackupSettings
    Friend Const BackupCount As Integer = 5
    ''' <summary>
    ''' Nothing until sized.
    ''' </summary>
    Friend BackupSizes() As Integer
    Friend Const BackupExtension As String = ".bak"
    Friend Const BackupInterval As Integer = 25
End Module

Module ColumnPosition
    Friend ColumnIndex As Integer
    Friend Const TbrExtension As String = ".tbr"
    ''' <summary>
    ''' ColumnCodes and ColumnTimes both stay Nothing until assigned.
    ''' </summary>
    Friend ColumnCodes() As Short
    Friend Const ColumnMargin As Integer = 41
    Friend ColumnName As String
    Friend Const ColumnWidth As Integer = 74
    Friend Const DatExtension As String = ".dat"
    Friend ColumnCount As Integer
    Friend ColumnTimes() As Long
    Friend Const CacheLimits As Integer = 8
    Friend ColumnOffset As Integer
    Friend ColumnEntry As ColumnTypes.ColumnEntry
    Friend ColumnStart As Integer
    Friend Const ColumnDelay As Integer = 5000
    Friend ColumnEnd As Integer
    Friend ColumnBounds As Rectangle
    ''' <summary>
    ''' This is a field rather than a constant, unlike its neighbors, so it starts at 17 but can be
    ''' changed at run time.
    ''' </summary>
    Friend ColumnLimit As Integer = 17
End Module

Module PageGlobals
    Friend Const PageLimit As Integer = 55
    Friend Const PageMargin As Integer = 29
    Friend PageIndex As Integer
    Friend PageCount As Integer
    ''' <summary>
    ''' Also a writable field, so the initial string can be replaced at run time.
    ''' </summary>
    Friend PageCode As String = "9273e"
End Module

Module TextFormats
    Friend Const NoFormat As Integer = -1
    ''' <summary>
    ''' FormatNames and FormatFlags are Nothing until sized.
    ''' </summary>
    Friend FormatNames() As String
    Friend Const FormatCount As Integer = 6
    Friend Const FormatDefault As Integer = 1
    Friend FormatIndex As Integer
    Friend FormatChanged As Boolean
    Friend FormatBounds As Rectangle
    Friend FormatFlags() As Boolean
    Friend Const FormatColumns As Integer = 9
    Friend Const FormatRows As Integer = 9
    Friend FormatWidth As Integer
    Friend Const FormatLimit As Integer = 50
    Friend FormatText As String
    Friend FormatPattern As String
    ''' <summary>
    ''' Uses the same opaque yellow as HighlightColor, but as a separate field, so changing one
    ''' leaves the other alone.
    ''' </summary>
    Friend FormatColor As Color = Color.FromArgb(255, 255, 255, 0)
    ''' <summary>
    ''' Two thousand entries, indices 0 through 1999, and FormatScales holds 66.
    ''' </summary>
    Friend FormatOffsets(1999) As Integer
    Friend FormatScales(65) As Single
End Module

Module RenderSettings
    Friend RenderIndex As Integer
    Friend Const RenderMode As Integer = 1
    Friend Const RenderColumns As Integer = 4
    Friend Const RenderStep As Integer = 1
    Friend DefaultPen As MciCommands.OpenParams
    Friend Const RenderRows As Integer = 4
    Friend Const RenderLevels As Integer = 9
    Friend RenderPlay As MciCommands.PlayParams
    Friend Const RenderBorder As Integer = 6
    Friend Const RenderMargin As Integer = 62
    Friend Const RenderCount As Integer = 9
    Friend Const RenderFormat As Integer = 2056
    Friend Const LibraryInfo As String = "BrireLor/Grapheme library/2019.4/Created by ----------------------------------------/D/"
    Friend Const RenderSpacing As Integer = 11
    ''' <summary>
    ''' Four Integers in which only index 1 is nonzero, at 246. The elements are writable.
    ''' </summary>
    Friend ColorTable() As Integer = {0, 246, 0, 0}
End Module

Module GraphicsGlobals
    ''' <summary>
    ''' Nothing until a Graphics object is assigned, and GraphicsReady starts False.
    ''' </summary>
    Friend DrawingSurface As Graphics
    Friend Const GraphicsMode As Integer = 7
    Friend GraphicsReady As Boolean
End Module

Module TimingConstants2
    Friend Const TimingSteps As Integer = 3
    Friend Const TimingDelay As Integer = 40
End Module

Module ElapsedSeconds
    Friend Const ElapsedMode As Integer = 5
    Friend Const TbhExtension As String = ".tbh"
    Friend Const ElapsedLevels As Integer = 3
    Friend Const ElapsedLimit As Integer = 91
    ''' <summary>
    ''' SymmetricAlgorithm is abstract, so this holds whichever concrete algorithm is assigned, and
    ''' is Nothing until then.
    ''' </summary>
    Friend Cipher As SymmetricAlgorithm
    Friend ElapsedBounds As Rectangle
    Friend Const ElapsedStep As Integer = 2
    ''' <summary>
    ''' Nothing until assigned, as are PageViewer and the other unbounded arrays.
    ''' </summary>
    Friend Pieces() As PieceTypes.PieceRecord
    Friend PageViewer As PageViewerForm
    Friend ElapsedScale As Single
    Friend Const BakExtension As String = ".bak"
    Friend Const TbdExtension As String = ".tbd"
    Friend Const ElapsedBufferSize As Integer = 128
    Friend ElapsedIndex As Integer
    Friend Const ElapsedLineCap As LineCap = LineCap.Round
    Friend Const NoElapsed As Integer = -1
    ''' <summary>
    ''' ElapsedTimes and ElapsedFlags hold 51 entries each, ElapsedNames holds 10 and ElapsedTexts
    ''' holds 129.
    ''' </summary>
    Friend ElapsedTimes(50) As Integer
    Friend ElapsedNames(9) As String
    Friend ElapsedFlags(50) As Boolean
    Friend ElapsedTexts(128) As String
End Module

Module AccentColors
    ''' <summary>
    ''' Read from ThemePalette.Accent once when the module initializes. Because Color is a
    ''' structure, later changes to that source are not seen here.
    ''' </summary>
    Friend AccentColor As Color = ThemePalette.Accent
End Module

Module WidthConstants
    Friend Const PanelWidth As Integer = 160
End Module

Module ImageGlobals
    Friend Const ImageMode As Integer = 1
    ''' <summary>
    ''' Nothing until a cache instance is assigned.
    ''' </summary>
    Friend ImageStore As ImageCache
    Friend ImageLoaded As Boolean
    Friend ImagePath As String
    Friend ImageName As String
    Friend ImageIds() As Integer
    Friend Const ImageLimit As Integer = 42
    Friend Const ImageMaxWidth As Integer = 12100
    Friend ImageOffsets() As Integer
    Friend Const ImageStep As Integer = 8
    ''' <summary>
    ''' Nothing until a ColorMatrix is created.
    ''' </summary>
    Friend ImageMatrix As ColorMatrix
    Friend Const ImageDepth As Integer = 36
    Friend Const ImageMargin As Integer = 46
    Friend ImageIndex As Integer
    Friend ImageTitle As String
    Friend ImageCount As Integer
    ''' <summary>
    ''' A single element at index 0.
    ''' </summary>
    Friend ImageLevels(0) As Single
    ''' <summary>
    ''' Nine whole-number values stored as Single, and they can be changed at run time.
    ''' </summary>
    Friend ImageCodes As Single() = {87, 77, 68, 77, 45, 67, 77, 71, 68}
End Module

Module FrameCounter
    Friend Const NoFrame As Integer = -1
    ''' <summary>
    ''' Nothing until an array of color records is assigned.
    ''' </summary>
    Friend Colors() As PieceTypes.ColorRecord
    Friend Const FrameSize As Integer = 32
    Friend Const FrameLevels As Integer = 3
    Friend Const FrameColumns As Integer = 6
    Friend FrameIndex As Integer
    Friend Const FrameStep As Integer = 5
    Friend FrameCount As Integer
    Friend FrameName As String
    Friend FrameScale As Single
    Friend FrameStart As Integer
    Friend Const FrameLimit As Integer = 47
    Friend Const FrameRows As Integer = 11
    Friend FrameEnd As Integer
    Friend FrameTotal As Integer
    Friend Const FrameRate As Integer = 16
    Friend FramePosition As Integer
    ''' <summary>
    ''' A single element at index 0.
    ''' </summary>
    Friend FrameWeights(0) As Single
    ''' <summary>
    ''' Opaque green, with only a green component of 144.
    ''' </summary>
    Friend FrameColor As Color = Color.FromArgb(255, 0, 144, 0)
End Module

Module TeacherStrings
    Friend StringIndex As Integer
    Friend Const StringCount As Integer = 17
    Friend Const StringsPath As String = "BrireLor/Teacher Player/Language dependent strings/2020.0/"
    Friend Const StringLimit As Integer = 100
End Module

Module ExportGlobals
    Friend Const ExportColumns As Integer = 12
    Friend ExportIndex As Integer
    Friend ExportTicks As Long
    Friend ExportPath As String
    ''' <summary>
    ''' ExportIds and ExportOffsets stay Nothing until sized.
    ''' </summary>
    Friend ExportIds() As Integer
    Friend ExportName As String
    Friend Const Separator As String = " - "
    Friend Const ExportLimit As Integer = 30
    Friend Const BmpExtension As String = ".bmp"
    Friend Const ExportStep As Integer = 8
    Friend ExportOffsets() As Integer
    Friend ExportCount As Integer
    ''' <summary>
    ''' Opaque green slightly brighter than FrameColor, at 160 against 144.
    ''' </summary>
    Friend ExportColor As Color = Color.FromArgb(255, 0, 160, 0)
    ''' <summary>
    ''' Fifty-one slots, indices 0 through 50.
    ''' </summary>
    Friend ExportWidths(50) As Integer
End Module
