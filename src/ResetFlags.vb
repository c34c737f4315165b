' Flags, sizes and indexes that TeacherPlayerState resets at start and between sessions.

Friend Module ArrayStore
    ''' <summary>
    ''' Indices 1 to 5; Integer.MinValue marks an empty slot.
    ''' </summary>
    Friend Offsets(5) As Integer
    Friend ScrollDuration As Integer
End Module

Friend Module CapacityState
    Friend Capacity As Integer
End Module

Friend Module CaptionText
    Friend Text As String
End Module

Friend Module ControlLayout
    Friend LayoutReady As Boolean
    Friend Bounds As Rectangle
    Friend SelectedIndex As Integer
End Module

Friend Module CopyFlags
    Friend CopyDone As Boolean
End Module

Friend Module DriveFlags
    Friend DriveFound As Boolean
    Friend CardFound As Boolean
    Friend NetworkFound As Boolean
End Module

Friend Module DurationSettings
    Friend DisplayDuration As Integer
End Module

Friend Module ExtractFlags
    Friend ImagesExtracted As Boolean
End Module

Friend Module FolderFlags
    Friend FolderCreated As Boolean
End Module

Friend Module HeightSettings
    Friend Value As Integer
    Friend Minimum As Integer
    Friend Pause As Integer
End Module

Friend Module HelpLayout
    Friend Bounds As Rectangle
    Friend RandomHelp As Boolean
End Module

Friend Module ImageCounters
    Friend Count As Integer
End Module

Friend Module ImageFlags
    Friend ImagesReady As Boolean
End Module

Friend Module IndexCounters
    Friend Current As Integer
End Module

Friend Module InstallFlags
    Friend InstallStarted As Boolean
End Module

''' <summary>
''' Declared at namespace level so that ItemFlags.IsLoaded binds here rather than to the
''' PlayerGlobals.ItemFlags array.
''' </summary>
Friend Module ItemFlags
    Friend IsLoaded As Boolean
End Module

Friend Module KeyboardFlags
    Friend KeysLocked As Boolean
End Module

Friend Module LabelStore
    ''' <summary>
    ''' The page labels read from the lesson file, indices 1 to at most 100.
    ''' </summary>
    Friend Labels(100) As PieceTypes.LabelEntry
    Friend SelectedIndex As Integer
End Module

Friend Module ListLayout
    Friend Bounds As Rectangle
End Module

Friend Module ListState
    Friend IsFilled As Boolean
    Friend FirstIndex As Integer
    Friend RowHeight As Integer
End Module

Friend Module MarginSettings
    Friend Left As Integer
    Friend Right As Integer
End Module

Friend Module MediaFlags
    Friend MediaFound As Boolean
    Friend MediaPlaying As Boolean
End Module

Friend Module NavigationState
    Friend IsNavigating As Boolean
    Friend TargetIndex As Integer
    Friend LastIndex As Integer
    Friend [Step] As Integer
End Module

Friend Module OverlayFlags
    Friend IsVisible As Boolean
End Module

Friend Module PanelSize
    Friend Width As Integer
End Module

Friend Module PromptFlags
    Friend PromptShown As Boolean
End Module

Friend Module ReadyFlags
    Friend SizeOk As Boolean
End Module

Friend Module RectangleStore
    Friend First As Rectangle
    Friend Second As Rectangle
End Module

Friend Module ResultFlags
    Friend HasResults As Boolean
End Module

Friend Module SearchFlags
    Friend SearchDone As Boolean
End Module

''' <summary>
''' Declared at namespace level so that the name wins over the WinForms SelectionRange type.
''' </summary>
Friend Module SelectionRange
    Friend IsSelected As Boolean
    Friend StartIndex As Integer
End Module

Friend Module SessionFlags
    Friend LastSessionFound As Boolean
End Module

Friend Module ShortcutState
    Friend ShortcutsEnabled As Boolean
    Friend Bounds As Rectangle
End Module

Friend Module SizeLimits
    Friend LineWidth As Single
    Friend IsLimited As Boolean
End Module

Friend Module SourceFlags
    Friend SourceThreeLoaded As Boolean
End Module

Friend Module SpacingSettings
    Friend Value As Integer
End Module

Friend Module StatusFlags
    Friend Message As String
    Friend StatusShown As Boolean
    Friend ErrorShown As Boolean
    Friend IsWaiting As Boolean
    Friend IsActive As Boolean
End Module

Friend Module TextColumns
    Friend Bounds As Rectangle
    Friend Text As String
End Module

Friend Module TitleLimits
    Friend MaxLength As Integer
End Module

Friend Module TopMargins
    Friend Count As Integer
End Module

Friend Module TrackCounters
    Friend Current As Integer
End Module

Friend Module VolumeState
    Friend IsMuted As Boolean
    Friend Level As Single
    Friend [Step] As Integer
End Module

Friend Module WidthSettings
    Friend Value As Integer
End Module

Friend Module WindowFlags
    Friend IsMaximized As Boolean
End Module

Friend Module DriveState
    ''' <summary>
    ''' Forgets the drive, card and network where the lessons were found.
    ''' </summary>
    Friend Sub Reset()
        DriveFlags.DriveFound = False
        DriveFlags.CardFound = False
        DriveFlags.NetworkFound = False
    End Sub
End Module

Friend Module SourceState
    ''' <summary>
    ''' Marks the three lesson sources as not loaded.
    ''' </summary>
    Friend Sub Reset()
        LoadCounter.SourceOneLoaded = False
        GameBoard.SourceTwoLoaded = False
        SourceFlags.SourceThreeLoaded = False
    End Sub
End Module

Friend Module LanguageState
    Friend Sub Reset()
        LanguagePaths.LanguageSet = False
    End Sub
End Module

Friend Module RefreshHelper
    ''' <summary>
    ''' Makes sure the folder of the last-session data exists, creating it the first time.
    ''' </summary>
    Friend Sub Refresh()
        ActivePaths.FolderExists = System.IO.Directory.Exists(ActivePaths.CurrentDataFolder)
        If Not ActivePaths.FolderExists Then
            System.IO.Directory.CreateDirectory(ActivePaths.CurrentDataFolder)
            FolderFlags.FolderCreated = True
            ActivePaths.FolderExists = True
        End If
    End Sub
End Module

Friend Module ReloadHelper
    ''' <summary>
    ''' Loads the last session back; SessionFlags.LastSessionFound tells whether one was.
    ''' </summary>
    Friend Sub Reload()
        PageCounters.SessionData.LoadSession(SessionFlags.LastSessionFound)
    End Sub
End Module
