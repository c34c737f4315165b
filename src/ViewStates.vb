''' <summary>
''' State of the board painting and of the view modes.
''' </summary>
Friend Module RegionPainter
    Friend IsBusy As Boolean
    Friend IsPainting As Boolean
    Friend IsPrinting As Boolean
    Friend IsScaled As Boolean
    Friend IsSingleView As Boolean
    Friend IsEditing As Boolean
    Friend EditMode As Boolean
    Friend UseViewer As Boolean
    Friend UseAlternateView As Boolean
    Friend UseDefaultColor As Boolean
    Friend AutoSwap As Boolean
    Friend HomePageEnabled As Boolean
    Friend RegionsPainted As Boolean
    Friend ActiveRegion As Integer
    Friend SelectedIndex As Integer
    Friend CurrentTime As Integer
    Friend PreviewScale As Integer
    Friend RegionText As String
    Friend SessionWindow As SessionStore
    Friend Sizes() As Integer
    Friend ZoomFactors() As Single
End Module

Friend Module ViewState
    Friend Mode As Integer
    Friend CurrentView As Integer
    Friend TopEntry As Integer
    Friend Index As Integer
    Friend Folder As String
    Friend AutoRefresh As Boolean
    Friend Samples() As Integer
    Friend LoadTicks As Integer
    Friend Ticks As Single
    Friend Progress As Single
    Friend Level As Single

    Friend Sub SetMode(ByVal newMode As Integer, ByVal modeOption As Integer)
        Mode = newMode
    End Sub
End Module

Friend Module ScreenLayout
    Friend Caption As String
    Friend StatusText As String
    Friend LayoutText As String
    Friend DeviceName As String = ""
    Friend BookmarksFolder As String
    Friend MaskCount As Short
    Friend ProgramLengths() As Integer
    Friend Slots() As Integer
    Friend Current As Integer
    Friend StepIndex As Integer
    Friend ScrollOffset As Integer
    Friend Scale As Single
    Friend Preview As Image
    Friend HotSpotPanel As Panel
    Friend Revision As Integer
    Friend MessageCount As Integer
    Friend ResizeTicks As Integer
    Friend StopCount As Integer
    Friend ModeSwitchCount As Integer
    Friend OpenCount As Integer
    Friend ResetCount As Integer
    Friend LayoutCount As Integer
    Friend DrawTotal As Integer
    Friend FrameTime As Single

    Friend Sub Apply(ByVal mode As Integer)
    End Sub
End Module

Friend Module ScrollState
    Friend Offset As Integer
    Friend Position As Integer
    Friend BottomEntry As Integer
    Friend ScrollWasMoved As Boolean
End Module

Friend Module PageIndexState
    Friend Mode As Integer
    Friend CurrentPage As Integer
    Friend SearchWindow As SearchForm
    Friend PagePlayer As MediaChannel
    Friend Value As Integer
    Friend Count As Integer
    Friend CurrentIndex As Integer
    Friend LookupCount As Integer
    Friend PageCalls As Integer
    Friend ReadCount As Integer
End Module

Friend Module PageState
    Friend Bounds As Rectangle
    Friend SpriteName As String
    Friend ItemCount As Integer
    Friend PageNumbers() As Integer
    Friend Offsets() As Long
    Friend SectionOffsets() As Long
    Friend SplineDerivativesY() As Single
    Friend Visits As Integer
    Friend Lookups As Integer
    Friend UpdateCount As Integer
    Friend CloseCount As Integer
    Friend ChangeCount As Integer

    ''' <summary>
    ''' Another typed alias of mciSendCommandA, for commands whose parameter block is only the
    ''' callback handle (MCI_GENERIC_PARMS).
    ''' </summary>
    Friend Declare Function mciSendCommandGeneric Lib "winmm.dll" Alias "mciSendCommandA" (ByVal deviceId As Integer, ByVal myMessage As Integer, ByVal Param1 As Integer, ByRef Param2 As MciCommands.GenericParams) As Integer
End Module

Friend Module PlayerState
    Friend AudioPlayer As MediaChannel
    Friend LineTotal As Integer
    Friend Lines As Integer
    Friend TrackStarted As Boolean
End Module

Friend Module PageFlags
    Friend Pending As Boolean
    Friend PageChanged As Boolean
    Friend SourcesPageLoaded As Boolean
End Module

Friend Module ListFlags
    Friend Pending As Boolean
End Module

Friend Module TextState
    Friend Pending As Boolean

    Friend Sub Reset()
        Pending = False
    End Sub
End Module

Friend Module AudioState
    Friend IsPlaying As Boolean

    Friend Sub Reset()
        IsPlaying = False
    End Sub
End Module

Friend Module HighlightState
    ''' <summary>
    ''' Per item, 1 to ItemCount, while CombineClipRegions runs its painters; (0) otherwise.
    ''' </summary>
    Friend Highlighted() As Boolean

    Friend Sub Reset()
        ReDim Highlighted(0)
    End Sub
End Module

Friend Module UpdateFlags
    Friend EventsEnabled As Boolean = True
    Friend UpdateChecked As Boolean
End Module

Friend Module RunFlags
    Friend Failed As Boolean
    Friend IsSilent As Boolean
End Module

Friend Module InputState
    Friend Dragging As Boolean
End Module

Friend Module MessageState
    Friend LastMessage As String
End Module

Friend Module PieceSelection
    Friend SelectedIndex As Integer = -1
End Module

Friend Module EventState
    Friend Kind As Integer
End Module

Friend Module UndoState
    Friend Position As Integer
End Module

Friend Module RedoState
    Friend Position As Integer
End Module

Friend Module SuspendFlags
    Friend Suspended As Boolean
End Module

Friend Module DrawState
    Friend RedrawEnabled As Boolean = True
End Module

Friend Module RedrawFlags
    Friend FullRedraw As Boolean
End Module

Friend Module PartialRedrawFlags
    Friend PartialRedraw As Boolean
End Module

Friend Module EffectFlags
    Friend MatrixChanged As Boolean
End Module

''' <summary>
''' The render mode switches read by AppHelpers.GetRenderMode; the last one set wins.
''' </summary>
Friend Module SecondModeFlags
    Friend Enabled As Boolean
End Module

Friend Module ThirdModeFlags
    Friend Enabled As Boolean
End Module

Friend Module FourthModeFlags
    Friend Enabled As Boolean
End Module

Friend Module SelectionOptions
    Friend HighlightSelected As Boolean
End Module

Friend Module ThemeSettings
    Friend CustomColorsEnabled As Boolean
End Module

Friend Module TitleOptions
    Friend ShowFileName As Boolean
End Module

Friend Module DeviceOptions
    Friend ShowDeviceName As Boolean
End Module

Friend Module SidePanelOptions
    Friend IsDocked As Boolean
End Module

Friend Module DockSettings
    Friend Docked As Boolean
End Module

Friend Module FileStatus
    Friend Busy As Boolean

    Friend Sub ClearBusy()
        Busy = False
    End Sub
End Module

Friend Module FloatDefaults
    Friend MessageWeight As Single
    Friend ActivateValue As Single
    Friend Ticks As Single
End Module

Friend Module BoardMetrics
    Friend Height As Single
End Module

Friend Module LoadTiming
    Friend Weight As Single
End Module

Friend Module Timing
    Friend Tick As Single
End Module
