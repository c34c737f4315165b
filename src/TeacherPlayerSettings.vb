''' <summary>
''' Player layout, audio and session settings live here as constants and shared fields across three
''' modules, with no methods. Mutable values such as the last session path, playback speed and sound
''' entries are set and read directly by other code, so their meaning depends on whoever assigns
''' them.
''' </summary>
Friend Module LayoutConstants
    Friend Const PanelCount As Int32 = 11
End Module

Friend Module SessionAudioSettings
    ''' <summary>
    ''' A field rather than a constant, so its contents can be changed at run time by any code.
    ''' </summary>
    Friend DurationTable() As Byte = {3, 11, 19, 25, 44, 69, 113, 182}
    ''' <summary>
    ''' Fully opaque (alpha 255) with equal red, green and blue of 248, which gives a light grey.
    ''' </summary>
    Friend PanelColor As Color = Color.FromArgb(255, 248, 248, 248)
    Friend Const Session2bRoot As String = "BrireLor/Teacher Player/Last session data 2b/2020.0/"

    '____________________________________________________
    Friend Const AnimationFrameCount As Int32 = 20
    Friend Const FormatTag As Int32 = 527
    Friend Const DefaultChannel As Int32 = 1
    Friend Const ScriptExtension As String = ".dgl"
    Friend Const AudioExtension As String = ".wav"

    Friend Const NoSelection As Int32 = -1

    ''' <summary>
    ''' Has no initial size and remains Nothing until an array of entries is assigned.
    ''' </summary>
    Friend SoundEntries() As PieceTypes.SoundEntry

End Module

Friend Module TeacherPlayerSettings
    Friend LastSessionPath As String
    Friend Const Session1Root As String = "BrireLor/Teacher Player/Last session data 1/2020.0/"
    Friend SessionLabel As String
    Friend Const AsciiAt As Int32 = 64
    Friend Const AsciiZero As Int32 = 48
    Friend Const Threshold As Single = 0.65F
    Friend ScoreHistory() As Int32
    '____________________________________________________

    Friend Const ColumnCount As Int32 = 2
    Friend Const PlayerVersion As Int32 = 2

    Friend PlaybackSpeed As Single

    Friend CurrentRecord As SessionRecord

    Friend Const LoadTimeout As Int32 = 1003

    Friend PageOrder() As Int32

    Friend PlayerMode As Byte
    ''' <summary>
    ''' Alpha 255 with zero red, green and blue is opaque black.
    ''' </summary>
    Friend BackgroundColor As Color = Color.FromArgb(255, 0, 0, 0)

End Module
