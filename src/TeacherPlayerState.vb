' Keeps no fields of its own and works entirely through shared members of other modules, resetting
' and initialising the player's global state. Tick is the broad reset: it bumps its own counters
' and then calls most of the other reset methods in a fixed order. InitializePaths builds the
' install, media, bookmark and session folder strings, and AdvanceAndRecalculate runs it before a
' refresh and reload. Many methods open the same way: they read an integer count and a Single
' progress value, then store count + 1 and progress + 1. Several of these counters are shared
' between methods, so one call can move a counter that another method also moves.
Imports System.IO
Imports System.Management
Imports System.Security.Cryptography
Imports System.Threading.Thread
Imports WMPLib
Imports IWshRuntimeLibrary

Friend Class TeacherPlayerState

    ''' <summary>
    ''' Uses -1 to mean no selection, the same sentinel the layout and page resets use for their
    ''' selected indexes.
    ''' </summary>
    Friend Sub ResetSelection()
        SelectionState.SelectedIndex = -1
    End Sub

    Friend Sub Tick()
        Dim elapsed As Single
        Dim count As Integer = TickCounter.Count
        elapsed = FrameIndex.FrameTime
        TickCounter.Count = count + 1
        FrameIndex.FrameTime = elapsed + 1.0F
        LineCounters.Total = count + CInt(elapsed)
        ' The order matters. AdvanceAndSave runs after the current item and page state are cleared
        ' but before ResetAll and InitializeArrays, so the save sees the arrays still filled. One
        ' Tick raises ScreenLayout.ResetCount by 2 and SizeColumns.CallCount by 2, because each
        ' counter is bumped by two of the called methods.
        InitializeDisplayFlags()
        StartCounting()
        ClearCurrentItem()
        ResetPageState()
        AdvanceAndSave()
        ResetAll()
        StopPlayback()
        ResetSelection()
        InitializeArrays()
        ClearTrackState()
    End Sub

    ''' <summary>
    ''' Stops playback, empties the queue and resets the volume before clearing IsPlaying.
    ''' AdvanceAndReload does the first two steps but leaves the volume and the playing flag alone.
    ''' </summary>
    Friend Sub StopPlayback()
        PlayerControl.StopAll()
        MediaQueue.Clear()
        VolumeControl.Reset()
        PageNumberState.IsPlaying = False
    End Sub

    Friend Sub InitializePaths()
        PathSettings.Separator = CStr(Path.DirectorySeparatorChar)
        ' The install folder is Program Files plus two fixed subfolder names, joined with the
        ' platform separator rather than a hard-coded backslash.
        CallCounter.ProgramFolder = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles) & PathSettings.Separator & "BrireLor" & PathSettings.Separator & "Teacher Player"
        LineCounters.AudioFolder = "Audio"
        HelpPaths.HelpFolder = "Help"
        ImagePaths.ImagesFolder = "Images"
        LanguagePaths.LanguagesFolder = "Languages"
        ' The media folders (General.GetMediaFolder): sounds (kinds 1 and 5) in Audio, pictures
        ' (kind 4) in Images.
        AppPaths.BaseFolder = CallCounter.ProgramFolder & PathSettings.Separator
        LineCounters.FrameFolder = LineCounters.AudioFolder & PathSettings.Separator
        SoundFolders.Path = LineCounters.FrameFolder
        ImageFolders.Path = ImagePaths.ImagesFolder & PathSettings.Separator

        ' Bookmarks go under CommonApplicationData, which all users of the machine share, while
        ' session data on the next line goes under the per-user ApplicationData folder.
        ScreenLayout.BookmarksFolder = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & PathSettings.Separator & "BrireLor" & PathSettings.Separator & "Teacher Player" & PathSettings.Separator & "Insegnalibri acquistati e insegnalibri gratuiti"
        SessionPaths.DataFolder = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & PathSettings.Separator & "BrireLor" & PathSettings.Separator & "Teacher Player" & PathSettings.Separator & "Last Session Data Files"
        ' Only file names are stored here, with no folder; they take effect only when joined to a
        ' data folder.
        OrderColumns.SessionFile1 = "LastSessionData1.dat"
        SignalFiles.SignalFile1 = "SegnaleLSD1.dat"
        ' The active data folder starts out as the per-user session folder.
        ActivePaths.CurrentDataFolder = SessionPaths.DataFolder
        FormHolder.SessionFileName = "LastSessionData2c.dat"
        TimerSettings.MarkerFileName = "SegnaleLSD2c.dat"
    End Sub

    Friend Sub ClearCurrentItem()
        Dim elapsed As Single
        Dim count As Integer = SizeColumns.CallCount
        elapsed = CallCounter.Elapsed
        SizeColumns.CallCount = count + 1
        CallCounter.Elapsed = elapsed + 1.0F
        ClipLimits.CurrentText = ""
        ItemFlags.IsLoaded = False
        ' Needs MainHost.Main and its item list to exist already, since the refresh is called on
        ' them directly.
        MainHost.Main.ItemList.Refresh()
    End Sub

    Friend Sub ResetAll()
        Dim elapsed As Single
        Dim count As Integer = CallCounter.ResetCount
        elapsed = ViewState.Progress
        CallCounter.ResetCount = count + 1
        ViewState.Progress = elapsed + 1.0F
        WaveTableState.Reset()
        AudioState.Reset()
        ImageState.Reset()
        HelpState.Reset()
        LanguageState.Reset()
        TextState.Reset()
        SourceState.Reset()
        DriveState.Reset()
        ' Replaces the generator with a newly seeded Random, so later random choices start a fresh
        ' sequence.
        RandomSource.Generator = New Random()
    End Sub

    ''' <summary>
    ''' Only bumps the shared counters and sets up no state; callers must run Tick or the init
    ''' methods before use.
    ''' </summary>
    Friend Sub New()
        Dim elapsed As Single
        Dim count As Integer = ScreenLayout.ResetCount
        elapsed = ResourceTables.Progress
        ScreenLayout.ResetCount = count + 1
        ResourceTables.Progress = elapsed + 1.0F
    End Sub

    Friend Sub InitializeDisplayFlags()
        ' Shares ScreenLayout.ResetCount with New and ResetPageState.
        Dim count As Integer = ScreenLayout.ResetCount
        ScreenLayout.ResetCount = count + 1

        LoadCounter.SourceOneLoaded = False
        GameBoard.SourceTwoLoaded = False
        SourceFlags.SourceThreeLoaded = False

        ' Uses the non-short-circuit And, so both sides are evaluated. A 1024 × 600 screen gives
        ' False because the height is below 630.
        DesktopState.IconsFit = ScreenInfo.Bounds.Width >= 940 And ScreenInfo.Bounds.Height >= 630
        AppLimits.IsInitialized = DesktopState.IconsFit

        PageFlags.SourcesPageLoaded = False
        NavigationState.IsNavigating = False
        DriveFlags.DriveFound = False
        RegionPainter.HomePageEnabled = True

        SearchFlags.SearchDone = False
        SessionFlags.LastSessionFound = False
        CopyFlags.CopyDone = False
        DriveFlags.CardFound = False
        FolderFlags.FolderCreated = False
        ExtractFlags.ImagesExtracted = False
        InstallFlags.InstallStarted = False
        VolumeState.IsMuted = False
        FontSettings.FontsChecked = False
        DisplayConfig.TabletMode = False
        SelectionRange.IsSelected = False
        ListState.IsFilled = False
        ShortcutState.ShortcutsEnabled = False
        SizeColumns.SizesChecked = False
        RegionPainter.RegionsPainted = False
        RenderFlags.RenderPending = False
        WindowFlags.IsMaximized = False
        PathSettings.PathsChecked = False
        ImageOptions.RandomImages = False
        GameBoard.BoardReady = False
        GameBoard.ScoreShown = False
        GameBoard.HintsShown = False
        PromptFlags.PromptShown = False
        ModeFlags.TeacherMode = False
        CryptoSettings2.KeyLoaded = False
        ColorDefaults.ColorsApplied = False
        KeyboardFlags.KeysLocked = False
        StatusFlags.StatusShown = False
        TitleColumns.TitlesLoaded = False
        ActivePaths.FolderExists = False
        UpdateFlags.UpdateChecked = False
        MediaFlags.MediaFound = False
        StatusFlags.ErrorShown = False
        ProgressState.IsRunning = False
        SignalFiles.SignalFound = False
        RenderFlags.FullRedraw = False
        MediaFlags.MediaPlaying = False
        DisplayConfig.HighContrast = False
        RegionHolder.RegionSet = False
        GraphicsState2.IsDirty = False
        DriveFlags.NetworkFound = False
        ColorPalette.PaletteLoaded = False
        LanguagePaths.LanguageSet = False
        ' Every other flag in this method is cleared, but LayoutReady is set to True.
        ControlLayout.LayoutReady = True
    End Sub

    Friend Sub AdvanceAndRefresh()
        Dim count As Integer = ActivePaths.RefreshCount
        ActivePaths.RefreshCount = count + 1
        RefreshHelper.Refresh()
        ReloadHelper.Reload()
    End Sub

    Friend Sub AdvanceAndRecalculate()
        Dim elapsed As Single
        Dim count As Integer = SizeColumns.CallCount
        elapsed = ResourceTables.Progress
        SizeColumns.CallCount = count + 1
        ResourceTables.Progress = elapsed + 1.0F
        ' Uses the values read before the bump: with CallCount 4 and Progress 1.5, CurrentFrame is
        ' 4 + CInt(1.5) = 4 + 2 = 6.
        FrameIndex.CurrentFrame = count + CInt(elapsed)
        ' The paths are rebuilt before the refresh and reload helpers run.
        InitializePaths()
        AdvanceAndRefresh()
    End Sub

    Friend Sub ClearTrackState()
        TimerSettings.IsRunning = False
    End Sub

    Friend Sub InitializeArrays()
        Dim count As Integer = NoteColumns.InitCount
        NoteColumns.InitCount = count + 1
        ' Integer.MinValue marks these numbers as unset, which keeps them apart from -1, the
        ' sentinel used for selections.
        ElapsedSeconds.Value = Integer.MinValue
        Dim index As Integer
        ' These loops fill indexes 1 through 5 and leave element 0 untouched, so each array needs
        ' at least six elements or an IndexOutOfRangeException is thrown.
        For index = 1 To 5
            RangeStart.Entries(index) = Integer.MinValue
        Next
        ListState.FirstIndex = Integer.MinValue
        SelectionRange.StartIndex = Integer.MinValue
        PathTable.CurrentIndex = Integer.MinValue
        LookupTables.SlideSoundHandle = Integer.MinValue
        For index = 1 To 5
            ArrayStore.Offsets(index) = Integer.MinValue
        Next
        Unused.Handle = Integer.MinValue
        TrackCounters.Current = Integer.MinValue
        IndexCounters.Current = Integer.MinValue
        OrderColumns.Position = Integer.MinValue
        RenderLimits.RetryCount = Integer.MinValue
        TimeColumns.Start = Integer.MinValue
        RuntimeCounters.TotalSessions = Integer.MinValue
        RangeEnd.Value = Integer.MinValue
        NavigationState.TargetIndex = Integer.MinValue
        EncodingOptions.Name = ""
        For index = 1 To 5
            LabelStore.Labels(index) = Nothing
        Next
        FileOptions.FileName = ""
        SessionPaths.LastTitle = ""
        For index = 1 To 5
            EncodingOptions.Values(index) = ""
        Next
        CaptionText.Text = ""
        LineCounters.LastLine = ""
        RegionHolder.Name = ""
        ImageOptions.ImageName = ""
        TeacherPlayerSettings.SessionLabel = ""
        CellTable.Text = ""
        StatusFlags.Message = ""
        ' The label slots are emptied just above, and the selection is reset to -1 with them.
        LabelStore.SelectedIndex = -1
        PageCounters.IsCounting = False
    End Sub

    ''' <summary>
    ''' An ordinary method that only counts calls: the class does not implement IDisposable, so a
    ''' Using block will not call it.
    ''' </summary>
    Friend Sub Dispose()
        Dim count As Integer = PageCounters.DisposeCount
        PageCounters.DisposeCount = count + 1
    End Sub

    Friend Sub InitializeLayoutDefaults()
        Dim bounds As Rectangle
        Dim elapsed As Single
        Dim count As Integer = RangeStart.CallCount
        elapsed = RefreshOverlay.Progress
        RangeStart.CallCount = count + 1
        RefreshOverlay.Progress = elapsed + 1.0F
        ' Rectangle is a structure, so each assignment below stores its own empty copy.
        bounds = New Rectangle(0, 0, 0, 0)

        LoadCounter.SourceOneLoaded = False
        ' Unlike InitializeDisplayFlags, this method marks the second source as loaded.
        GameBoard.SourceTwoLoaded = True
        SourceFlags.SourceThreeLoaded = False
        DesktopState.IconsFit = ScreenInfo.Bounds.Width >= 940 And ScreenInfo.Bounds.Height >= 630
        AppLimits.IsInitialized = DesktopState.IconsFit

        DisplayDefaults.SavedBounds = bounds
        TimeColumns.Height = 126
        PanelSize.Width = 190
        LayerTable.Top = 17

        ShortcutState.Bounds = bounds
        DesktopState.IconBounds = bounds
        LineCounters.Bounds = bounds
        PageState.Bounds = bounds
        ColorDefaults.Bounds = bounds
        SignalFiles.Bounds = bounds
        ControlLayout.Bounds = bounds
        RectangleStore.First = bounds
        DesktopState.TextBounds = bounds
        TextColumns.Bounds = bounds
        ColumnPosition.Bounds = bounds
        RectangleStore.Second = bounds
        NoteColumns.Bounds = bounds
        PointerLayout.Bounds = bounds
        ListLayout.Bounds = bounds
        HelpLayout.Bounds = bounds
        InfoLayout.Bounds = bounds
        ElapsedSeconds.Bounds = bounds

        ColorState.SelectedIndex = -1
        FontSettings.SelectedIndex = -1
        IconState.SelectedIndex = -1
        HeightSettings.Value = -1
        WidthSettings.Value = -1
        IconColumns.SelectedIndex = -1
        ControlLayout.SelectedIndex = -1
        CallCounter.SelectedRow = -1

        Dim index As Integer
        ' Runs from index 0 to Length - 1, so it works for any length of the Captions array,
        ' including zero.
        For index = 0 To VideoSettings.Captions.Length - 1
            VideoSettings.Captions(index) = ""
        Next

        StatusFlags.IsWaiting = False
        ImageFlags.ImagesReady = False
        TextColumns.Text = ""
        TextResources.Description = ""
        ProgressState.Title = ""
        LayoutConfig.[Property] = ""

        HelpLayout.RandomHelp = True
        RandomSource.RandomImages = True

        ' The -1 values here act as "not chosen yet" markers for indexes, sizes and levels,
        ' including the Single fields.
        RegionPainter.SelectedIndex = -1
        SizeLimits.LineWidth = -1.0F
        EncodingOptions.Scale = -1.0F
        VolumeState.Level = -1.0F
        RefreshOverlay.Opacity = -1.0F
        CryptoSettings2.KeyIndex = -1
        MarginSettings.Left = -1
        VolumeState.[Step] = -1
        TitleColumns.Count = -1
        SpacingSettings.Value = -1
        NavigationState.LastIndex = -1
        ScrollSettings.Position = -1
        MarginSettings.Right = -1
        FileOptions.SelectedIndex = -1
        ' Clears indexes 0 through 49, so Slots must hold at least 50 elements.
        For index = 0 To 49
            CallCounter.Slots(index) = -1
        Next
        ListState.RowHeight = 17
        TitleLimits.MaxLength = 50
        HeightSettings.Minimum = -1
        GameBoard.IsLocked = False
        TextMetrics.CapacityOk = True
        CapacityState.Capacity = 50
        GameBoard.ColumnWidth = 9
        GameBoard.SourceWidth = 11
        GameBoard.CardWidth = 11
        GameBoard.NetworkWidth = 11
        GameBoard.LocalWidth = 11
        ImageOptions.MinSize = 21
        ReadyFlags.SizeOk = True
        FontSettings.TopCount = 0
        TopMargins.Count = 0
        ArrayStore.ScrollDuration = 1500
        DurationSettings.DisplayDuration = 1500
        HeightSettings.Pause = 1000
        StateMap.ImagePause = 5000
        ImageCounters.Count = 0
        SearchState.IsSearching = False
        OverlayFlags.IsVisible = False
        CallCounter.IsBusy = False
        ScrollSettings.Offset = 0
        SizeLimits.IsLimited = False
        ResultFlags.HasResults = False
    End Sub

    Friend Sub ResetPageState()
        Dim elapsed As Single
        Dim count As Integer = ScreenLayout.ResetCount
        elapsed = FileOptions.Progress
        ' Shares ScreenLayout.ResetCount with New and InitializeDisplayFlags, and keeps its own
        ' progress value in FileOptions.
        ScreenLayout.ResetCount = count + 1
        FileOptions.Progress = elapsed + 1.0F
        ScreenLayout.StatusText = ""
        ActivePaths.SelectedIndex = -1
        HelpPaths.CurrentTopic = ""
        PathSettings.SelectedIndex = -1
        TemplateStrings.SelectedIndex = -1
        GridSettings.SelectedTab = -1
    End Sub

    Friend Sub StartCounting()
        Dim count As Integer = ActivityCounters.ClickCount
        ActivityCounters.ClickCount = count + 1
        ' Sets the navigation step back to 1 each time it is called, whatever it was before.
        NavigationState.[Step] = 1
    End Sub

    Friend Sub AdvanceAndReload()
        ' Bumps the same LineCounters.Total that Tick overwrites, so a later Tick discards this
        ' increment.
        Dim count As Integer = LineCounters.Total
        LineCounters.Total = count + 1
        PlayerControl.StopAll()
        MediaQueue.Clear()
    End Sub

    Friend Sub AdvanceAndSave()
        ' Shares SizeColumns.CallCount with ClearCurrentItem and AdvanceAndRecalculate, then saves
        ' through SaveManager.
        Dim count As Integer = SizeColumns.CallCount
        SizeColumns.CallCount = count + 1
        SaveManager.Save()
    End Sub

End Class
