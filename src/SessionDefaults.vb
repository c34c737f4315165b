''' <summary>
''' Shared session settings and lookup data live here as project-wide fields and constants with no
''' methods, so any code can read or change them directly.
''' </summary>
Friend Module SessionDefaults
    ''' <summary>
    ''' Declared without a size, this stays Nothing until an array is assigned.
    ''' </summary>
    Friend TrackOrder() As Int32
    Friend SessionIndex As Int32
    Friend AutoAdvance As Boolean
    Friend SessionName As String
    Friend Const DefaultLevelCount As Int32 = 14
    Friend Const BufferSize As Int32 = 8
    Friend Const StartPage As Int32 = 1
    Friend Const UnsetIndex As Int32 = -1
    Friend Const NotFound As Int32 = -1
    Friend Const ZoomRatio As Single = 1.35F
    Friend Const InitialStep As Int32 = 1
End Module

Friend Module LookupTables
    Friend Const HeaderSize As Int32 = 16
    Friend HeaderLabel As String
    Friend FooterLabel As String
    Friend RecordCount As Int32
    Friend HasIndex As Boolean
    Friend BlockSize As Int32
    Friend SlideSoundHandle As Int32
    Friend EntryNames() As String
    Friend Const MaxEntries As Int32 = 65
    Friend SampleValues() As Int16
    ''' <summary>
    ''' This is a field, not a constant, so its starting value of 19 can be changed at run time.
    ''' </summary>
    Friend InitialCount As Int32 = 19
End Module
