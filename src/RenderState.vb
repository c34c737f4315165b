Imports System.Security.Cryptography

Friend Module AppState

    ''' <summary>
    ''' Public key that checks the signed package sections (CoreRoutines.ExtractPackage). No key
    ''' ships with the program, so every signed section is refused.
    ''' </summary>
    Friend SignatureKey As RSACryptoServiceProvider

    Friend ButtonColor As Color

    Friend CurrentFile As String = ""

    ''' <summary>
    ''' Folder, with its trailing separator, that log files are written to.
    ''' </summary>
    Friend LogFolder As String = ""

    Friend ClientHeight As Integer

    Friend IsActive As Boolean

End Module


Friend Module CanvasState

    Friend BackBuffer As Bitmap

    Friend CanvasGraphics As Graphics

    Friend AltMode As Boolean

End Module


Friend Module WindowOrigin
    Friend Top As Integer
End Module


Friend Module FontState
    Friend Mode As Integer

    Friend Sub SetMode(ByVal newMode As Integer)
        Mode = newMode
    End Sub
End Module


Friend Module BorderState
    Friend Mode As Integer

    Friend Sub SetMode(ByVal newMode As Integer)
        Mode = newMode
    End Sub
End Module


Friend Module FillState
    Friend Mode As Integer

    Friend Sub SetMode(ByVal newMode As Integer)
        Mode = newMode
    End Sub
End Module


Friend Module AlignState
    Friend Mode As Integer

    Friend Sub SetMode(ByVal newMode As Integer)
        Mode = newMode
    End Sub
End Module


Friend Module EditState
    Friend IsEditing As Boolean
    Friend Modified As Boolean
End Module


Friend Module DragState
    Friend IsDragging As Boolean
End Module


Friend Module EditSession
    Friend ToolKind As Integer
End Module


Friend Module ToolState
    Friend Enabled As Boolean
End Module


Friend Module EditorState
    Friend ToolPanel As Panel
    Friend PendingSteps As Integer
    Friend Loading As Boolean
End Module


Friend Module StepSettings
    Friend StepSize As Integer = 1
End Module


Friend Module SelectionState
    Friend HasSelection As Boolean
    Friend SelectedIndex As Integer = -1
    Friend CurrentIndex As Integer

    Friend Sub Clear()
        HasSelection = False
        SelectedIndex = -1
    End Sub

    Friend Sub GetSelected(ByRef selected As Integer)
        selected = SelectedIndex
    End Sub
End Module


Friend Module Selection
    Friend CurrentEntry As Integer
    Friend Cursor As New SelectionCursor
End Module

''' <summary>
''' The item the selection cursor is on.
''' </summary>
Friend Class SelectionCursor
    Friend CurrentItem As Integer

    Friend Sub GetCurrentItem(ByRef item As Integer)
        item = CurrentItem
    End Sub
End Class


Friend Module DisplayOptions
    Friend ShowProgress As Boolean
    Friend ShadingEnabled As Boolean
    Friend ShowControls As Boolean
End Module


Friend Module ViewOptions
    Friend EntrySizes() As Integer
    Friend HighlightEnabled As Boolean
    Friend ForceReset As Boolean
    Friend CompactView As Boolean
    Friend ShowSelection As Boolean
    Friend ShowTimes As Boolean
End Module


Friend Module UpdateOptions
    Friend ForceUpdate As Boolean
End Module


Friend Module MarkerOptions
    Friend Enabled As Boolean
End Module


Friend Module OverlayOptions
    Friend Enabled As Boolean
    Friend Visible As Boolean
End Module


Friend Module GameOptions
    Friend AnnounceFrames As Boolean
End Module


Friend Module RibbonState
    Friend IsShown As Boolean
End Module


Friend Module ZoomSettings
    Friend BaseScale As Single = 1.0F
End Module


Friend Module PlaybackSettings
    ''' <summary>
    ''' 1.0 is normal speed.
    ''' </summary>
    Friend Rate As Double = 1.0
End Module


Friend Module Playback
    Friend SceneIndex As Integer

    ''' <summary>
    ''' Lets the playback paused by the session go on.
    ''' </summary>
    Friend Sub [Resume]()
        PlaybackState.ResumePending = False
        PlayerControl.ContinuePlay()
    End Sub
End Module


Friend Module SceneInfo
    Friend Caption As String = ""
End Module


Friend Module FrameState
    Friend CurrentFrame As Integer
End Module


Friend Module PageSelection
    Friend PageNumber As Integer
End Module


Friend Module CurrentPage
    Friend Position As Integer
    Friend Elapsed As Integer
    Friend Image As Bitmap
End Module


Friend Module SmallImageState
    Friend ImageIndex As Integer
End Module


Friend Module WorkbookState
    Friend SheetCount As Integer
End Module


Friend Module BufferState
    Friend ItemCount As Integer
End Module


Friend Module ItemLayout
    Friend Spacing As Integer
End Module


Friend Module ResetCounter
    Friend Value As Integer
End Module


Friend Module LoadTimer
    Friend Ticks As Integer
End Module


Friend Module DrawCounter
    Friend Ticks As Single
End Module


Friend Module FrameClock
    Friend Elapsed As Single
End Module


Friend Module SizeStats
    Friend MeasureCount As Single
End Module


Friend Module ActivityCounters
    Friend ClickCount As Integer
    Friend CallCount As Integer
    Friend Count As Integer
    Friend Total As Integer

    ''' <summary>
    ''' Left edge of the main window's canvas, set by CanvasHelpers.CreateCanvas.
    ''' </summary>
    Friend Left As Integer
End Module


Friend Module LoadCounter
    Friend Count As Integer
    Friend Value As Integer
    Friend Loads As Integer
    Friend ShowDisplay As Boolean
    Friend OffsetY As Integer
    Friend LoadText As String
    Friend MenuCaption11 As String
    Friend SourceOneLoaded As Boolean
    Friend ExpandInfo As Boolean
    Friend FixedLayout As Boolean
End Module
