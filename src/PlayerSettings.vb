' Shared player settings and counters used across the player, the board and the session.

Friend Module CallCounter
    ''' <summary>
    ''' The program's folder; the Audio, Help, Images and Languages folder names are relative to it.
    ''' </summary>
    Friend ProgramFolder As String
    Friend LastCommand As String
    Friend LastBounds As Rectangle
    Friend RecentSymbols() As Integer
    Friend SheetEntries() As Integer
    Friend Counts() As Integer
    ''' <summary>
    ''' Indices 0 to 49.
    ''' </summary>
    Friend Slots(49) As Integer
    Friend SelectedRow As Integer
    Friend IsBusy As Boolean
    Friend Ratio As Single
    Friend Elapsed As Single
    Friend Ticks As Single
    Friend Count As Integer
    Friend vwwvvvwwvvvwvvv As Integer
    Friend ScaleCalls As Integer
    Friend EdgeCalls As Integer
    Friend Hits As Integer
    Friend Total As Integer
    Friend ResetCount As Integer
    Friend DeactivateCount As Integer
    Friend Calls As Integer
    Friend Inits As Integer
End Module

Friend Module RangeStart
    ''' <summary>
    ''' The timer value the speed factor scales; TimerSettings.Interval keeps the unscaled value.
    ''' </summary>
    Friend Value As Integer
    Friend CurrentTrack As Integer
    Friend Index As Integer
    ''' <summary>
    ''' Indices 1 to 5; Integer.MinValue marks an empty entry.
    ''' </summary>
    Friend Entries(5) As Integer
    Friend PlaybackTimer As System.Windows.Forms.Timer
    Friend HighlightColor As Color
    Friend Offset As Integer
    Friend CallCount As Integer
End Module

Friend Module EncodingOptions
    Friend WaveFilePath As String
    Friend PlayFileName As String
    Friend SizeMismatchText As String
    Friend WarningText As String
    Friend Name As String
    Friend Values(5) As String
    Friend Speed() As Short
    Friend SelectedIndex As Integer
    Friend TopOffset As Single
    Friend Scale As Single
    Friend JumpBack As Boolean
    Friend FirstPressed As Boolean
    Friend NeedsRefresh As Boolean
End Module

''' <summary>
''' Declared at namespace level so that FrameIndex.X binds here rather than to the
''' FrameCounter.FrameIndex field.
''' </summary>
Friend Module FrameIndex
    ''' <summary>
    ''' Names column of the session entries.
    ''' </summary>
    Friend Names() As String
    Friend SlotFrames(50) As Integer
    Friend RecentFrames(50) As Integer
    Friend PointX() As Single
    Friend StartTicks As Long
    Friend StopRequested As Boolean
    Friend ReplayRequested As Boolean
    Friend IsReady As Boolean
    Friend CurrentFrame As Integer
    Friend Width As Integer
    Friend TotalTime As Single
    Friend Value As Integer
    Friend Frame As Single
    Friend SizeCalls As Integer
    Friend SoundCount As Integer
    Friend UpdateCount As Integer
    Friend Stride As Integer
    Friend Elapsed As Single
    Friend Position As Integer
    Friend Offset As Integer
    Friend Count As Integer
    Friend FrameTime As Single
End Module

Friend Module RandomSource
    Friend Generator As New Random()
    Friend RandomImages As Boolean
End Module

Friend Module ScreenInfo
    Friend Bounds As Rectangle = Screen.PrimaryScreen.Bounds
    Friend WorkingArea As Rectangle = Screen.PrimaryScreen.WorkingArea
    Friend LowResolution As Boolean
End Module

Friend Module DesktopState
    ''' <summary>
    ''' Whether the screen is at least 940 by 630.
    ''' </summary>
    Friend IconsFit As Boolean
    Friend IconBounds As Rectangle
    Friend TextBounds As Rectangle
End Module

Friend Module ModeState
    Friend CurrentMode As Integer
End Module

Friend Module ModeSwitcher
    ''' <summary>
    ''' Switches the player to mode (ModeState.CurrentMode; 2 = autoplay, set at the end of the
    ''' set-up).
    ''' </summary>
    Friend Sub SetMode(ByVal mode As Integer)
        ModeState.CurrentMode = mode
    End Sub
End Module

Friend Module AutoplayState
    Friend IsEnabled As Boolean
End Module

Friend Module BusyState
    Friend IsBusy As Boolean
    Friend IsUpdating As Boolean
End Module

Friend Module ProgressState
    Friend Title As String
    Friend IsRunning As Boolean

    Friend Sub Reset()
        IsRunning = False
    End Sub
End Module

Friend Module WindowPlacement
    Friend TopEdge As Integer
End Module

Friend Module HostState
    Friend IsDocked As Boolean
End Module

Friend Module AnimationTiming
    Friend StepDelay As Integer
End Module

Friend Module BlinkTiming
    Friend Interval As Integer
End Module

Friend Module StatusBar
    ''' <summary>
    ''' The status message shown in the main window's status line.
    ''' </summary>
    Friend Text As String = ""

    Friend Sub ShowMessage(ByVal messageId As Integer)
        Text = GameBoard.Messages(messageId)
        StatusDisplay.UpdateStatus()
    End Sub
End Module

''' <summary>
''' The player's transport buttons: state 1 stopped (Play enabled), 2 playing (Stop enabled); the
''' mode is the button set the recorder shows (1, 3, 4).
''' </summary>
Friend Module ToolbarState
    Friend Mode As Integer
    Friend State As Integer

    ''' <summary>
    ''' A mode is given once a recording is open (AudioTrimmer.OpenRegion, ReloadRegion): its trim
    ''' button and tool panel can then be used.
    ''' </summary>
    Friend Sub SetMode(ByVal newMode As Integer)
        Mode = newMode
        ToolbarOptions.ShowTools = True
        FormRegistry.PlayerForm.TrimButton.Enabled = True
        FormRegistry.PlayerForm.PositionToolPanel()
        Refresh()
    End Sub

    Friend Sub SetState(ByVal newState As Integer)
        State = newState
        ' While playing, a page the player opens plays on (PlaybackState.AutoAdvance).
        PlaybackState.AutoAdvance = newState = 2
        Refresh()
    End Sub

    Friend Sub Refresh()
        With FormRegistry.PlayerForm
            .PlayButton.Enabled = State <> 2
            .StopButton.Enabled = State = 2
            .ToolPanel.Invalidate()
        End With
    End Sub
End Module

Friend Module StepCounter
    Friend Count As Integer
End Module

Friend Module TickCounter
    Friend Value As Single
    Friend Count As Integer
    Friend Ticks As Integer
End Module

Friend Module SyncState
    Friend Marker As Integer
End Module

Friend Module PendingState
    Friend Weight As Single
End Module

Friend Module ActionCounters
    Friend Clicks As Integer
End Module

Friend Module UsageStats
    Friend Ticks As Integer
End Module
