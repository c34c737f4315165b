''' <summary>
''' The one LanguageForm instance, created by the start; forms localize themselves through it.
''' </summary>
Friend Module LanguageHolder
    Friend Language As LanguageForm
End Module

''' <summary>
''' The start: the program's paths, the language steps, the main and player windows, then the player
''' session. Without the signed language-strings file the first language step shows the program's
''' 'damaged' message and ends it.
''' </summary>
Friend Module StartUp

    Friend ProgramState As TeacherPlayerState

    Friend Sub Main()
        Application.EnableVisualStyles()
        ProgramState = New TeacherPlayerState()
        ' The globals start from their defaults, then the paths are set.
        ProgramState.InitializeDisplayFlags()
        ProgramState.InitializeLayoutDefaults()
        ProgramState.InitializeArrays()
        ProgramState.InitializePaths()
        CreateSessionStore()
        ' The language steps start from the chosen language, which must be a known culture.
        PlayerRoutines.ValidateCulture()
        LanguageHolder.Language = New LanguageForm()
        For stage As Integer = 1 To 3
            LanguageHolder.Language.ApplyLanguage(stage)
        Next
        ' The session data folder, then the last session, once the third step has localized the
        ' session store's messages.
        ProgramState.AdvanceAndRefresh()
        ' The fourth step localizes the main and player windows, so they must exist by then.
        CreateWindows()
        LanguageHolder.Language.ApplyLanguage(4)
        StartProgram()
        ' A close asked during the first lesson has ended the program.
        If AppShutdown.Running Then Return
        PlayerRoutines.FinishSetup()
        Application.Run(MainHost.Main)
    End Sub

    ''' <summary>
    ''' The last-session store, held as the session window and the session data, which the third
    ''' language step localizes.
    ''' </summary>
    Friend Sub CreateSessionStore()
        PageCounters.SessionData = New SessionStore()
        RegionPainter.SessionWindow = PageCounters.SessionData
        ' The session's record: the image lists and sizes the player and the paged list draw with.
        TeacherPlayerSettings.CurrentRecord = New SessionRecord()
    End Sub

    ''' <summary>
    ''' The close of the main window ends the session: the palettes the player owns close and the
    ''' player window, whose own close only asks the lesson to end, is disposed; then the session is
    ''' saved and every global reset.
    ''' </summary>
    Friend Sub EndProgram(ByVal sender As Object, ByVal e As FormClosedEventArgs)
        For Each owned As Form In FormRegistry.PlayerForm.OwnedForms
            owned.Close()
        Next
        FormRegistry.PlayerForm.Dispose()
        ProgramState.Tick()
    End Sub

    ''' <summary>
    ''' The main window's state when it was last resized.
    ''' </summary>
    Private LastWindowState As FormWindowState

    ''' <summary>
    ''' A resize that maximises or restores the main window lays the board out again at its new
    ''' size (a minimised window has no size to lay out).
    ''' </summary>
    Friend Sub ChangeWindowState(ByVal sender As Object, ByVal e As EventArgs)
        Dim state As FormWindowState = MainHost.Main.WindowState
        If state <> LastWindowState AndAlso state <> FormWindowState.Minimized Then CoreRoutines.HandleWindowStateChange(state)
        LastWindowState = state
    End Sub

    ''' <summary>
    ''' Creates the main and player windows, the track list beside them, the paged list and the two
    ''' palettes that the player's session opens, the tool bars and info window the language step
    ''' localizes, the dock host and the navigator, once, and joins them to their holders.
    ''' </summary>
    Friend Sub CreateWindows()
        If MainHost.Main IsNot Nothing Then Return
        MainHost.Main = New MainWindow()
        AddHandler MainHost.Main.FormClosed, AddressOf EndProgram
        ' The main window is the view laid out again when it is restored.
        SheetViews.ActiveView = MainHost.Main
        AddHandler MainHost.Main.Resize, AddressOf ChangeWindowState
        ' The range slider of the recording fills the information bar.
        StatusWindow.StatusPanel = New StatusPanel(StatusPanel.LineTypeRange, MainHost.Main.InfoBar.ClientRectangle)
        StatusWindow.StatusPanel.Dock = DockStyle.Fill
        StatusWindow.StatusPanel.Surface.Dock = DockStyle.Fill
        MainHost.Main.InfoBar.Controls.Add(StatusWindow.StatusPanel)
        FormRegistry.PlayerForm = New AudioPlayerForm()
        OpenForms.SidePanel = New SidePanelForm()
        ListForms.PagedList = New PagedListForm()
        DocumentForms.ConfirmForm = New MainForm3()
        NavigationHolder.Navigation = New NavigationForm()
        DisplayConfig.ExtraBar = New ToolBarWindow()
        ' The other windows that the fourth language step localizes.
        AppForms.InfoForm = New InfoWindow()
        TitleColumns.ViewerBar = New ToolBarWindow()
        ZoomForms.ZoomBar = New ZoomToolBar()
        OptionForms.OptionsBar = New OptionsToolBar()
        ' The main window is the edit-mode view: its canvas is the picture box the board is drawn in.
        TitleColumns.MainView = MainHost.Main
        ' Its picture box is also the board window's panel and the board view.
        AppForms.BoardForm = MainHost.Main
        BoardView.Current = MainHost.Main
        ' One window hosts the docked panels and owns the overlay, under both its holders.
        TitleColumns.HostForm = New DockHostForm()
        DisplayConfig.Host = TitleColumns.HostForm
        ' The overlay window that the fades show over the player; it waits hidden until a fade.
        MediaTools.HandleOverlay(1)
        RefreshOverlay.Instance.Hide()
        FormInstances.NavigatorWindow = New NavigatorForm()
    End Sub

    ''' <summary>
    ''' What follows the language steps: the windows, then the player session, which plays the
    ''' lesson and ends with the main window shown.
    ''' </summary>
    Friend Sub StartProgram()
        CreateWindows()
        MainHost.Main.Show()
        ' The session plays the lesson on from its first page, as from a page the player opens.
        FormRegistry.PlayerForm.OpenFirstPage()
        PlaybackController.Advance()
        MainWindowLauncher.ShowMainWindow()
    End Sub

End Module
