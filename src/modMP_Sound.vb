''' <summary>
''' Holds playback state and Win32 entry points for timing, wave-out volume and MCI commands, all
''' shared across the assembly. The two mciSendCommandA declarations bind the same ANSI entry point
''' with different parameter block types. This lets status queries and set commands each pass their
''' own structure by reference. Both return zero on success and an MCI error code otherwise.
''' </summary>
Module PlayerGlobals
    Friend Const ScreenHeight As Integer = 480
    Friend PlayerActive As Boolean
    Friend Const JpegExtension As String = ".jpg"
    Friend CurrentFileName As String
    Friend CurrentState As PlaybackInfo
    Friend ZoomFactor As Single
    Friend ItemFlags() As Boolean
    Friend CurrentIndex As Integer
    Friend ItemCount As Integer
    Friend LastFileName As String
    Friend CurrentView As ViewSettings
    Friend SelectedIndex As Integer
    Friend VolumeLevel As Integer
    Friend Const PathSeparator As String = " / "
    Friend Const ItemLimit As Integer = 56
    Friend Const ModeCount As Integer = 2
    Friend Const ChannelCount As Integer = 2
    ''' <summary>
    ''' Fills frequency with performance-counter ticks per second and returns nonzero on success.
    ''' Dividing a counter difference by it gives seconds; for example, 3000000 ticks at 10000000
    ''' per second is 0.3 s.
    ''' </summary>
    Friend Declare Function QueryPerformanceFrequency Lib "kernel32" (ByRef frequency As Long) As Integer
    ''' <summary>
    ''' Volume packs the left channel in the low word and the right in the high word, each from 0 to
    ''' &amp;HFFFF. For example, both channels at half is &amp;H7FFF7FFF.
    ''' </summary>
    Friend Declare Function waveOutSetVolume Lib "winmm.dll" (ByVal hwo As Integer, ByVal Volume As Integer) As Integer
    Friend StartTimes(50) As Integer
    Friend EndTimes(50) As Integer
End Module

Module MciStatusGlobals
    Friend Const MciTimeout As Integer = 5000
    Friend Const MciMode As Integer = 1
    Friend MciFileName As String
    Friend Const MciBufferLength As Integer = 80
    Friend MciPosition As Point
    Friend Declare Function mciSendCommandStatus Lib "winmm.dll" Alias "mciSendCommandA" (ByVal deviceId As Integer, ByVal command As Integer, ByVal flags As Integer, ByRef parameters As MciCommands.StatusParams) As Integer
    ''' <summary>
    ''' Forty-seven string slots, indices 0 through 46.
    ''' </summary>
    Friend MciErrors(46) As String
End Module

Module LineCounters
    Friend Const LineLimit As Integer = 37
    Friend Const LineMode As Integer = 2
    Friend LineText As String
    Friend LineActive As Boolean
    Friend LineName As String
    Friend LineInfo As LineSettings
    Friend Const LineLevels As Integer = 3
    Friend Const LineWidth As Integer = 81
    Friend LinePath As String
    Friend LineStatus As LineStatusInfo
    Friend Const LineSpacing As Integer = 16
    Friend LineTitle As String
    Friend LineGraphics As Graphics
    Friend Const LineStep As Integer = 1
    Friend Const LineHeight As Integer = 26
    Friend LineVisible As Boolean
    Friend FrameCounter As Integer
    Friend LineBounds As Rectangle
    Friend LineCaption As String
    Friend Declare Function mciSendCommandSet Lib "winmm.dll" Alias "mciSendCommandA" (ByVal deviceId As Integer, ByVal command As Integer, ByVal flags As Integer, ByRef parameters As MciCommands.SetParams) As Integer
    Friend LineOffsets(0) As Integer
    ''' <summary>
    ''' Fifty-one Bitmap slots, each Nothing until filled; LineOffsets holds a single element.
    ''' </summary>
    Friend LineBitmaps(50) As Bitmap
    Friend LineLoaded As Boolean = False
End Module
