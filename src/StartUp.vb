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
        ProgramState.InitializePaths()
        LanguageHolder.Language = New LanguageForm()
        For stage As Integer = 1 To 3
            LanguageHolder.Language.ApplyLanguage(stage)
        Next
        ' The fourth step localizes the main and player windows, so they must exist by then.
        CreateWindows()
        LanguageHolder.Language.ApplyLanguage(4)
        StartProgram()
        Application.Run(MainHost.Main)
    End Sub

    ''' <summary>
    ''' Creates the main and player windows and the track list beside them, once, and joins them
    ''' to their holders.
    ''' </summary>
    Friend Sub CreateWindows()
        If MainHost.Main IsNot Nothing Then Return
        MainHost.Main = New MainWindow()
        FormRegistry.PlayerForm = New AudioPlayerForm()
        OpenForms.SidePanel = New SidePanelForm()
    End Sub

    ''' <summary>
    ''' What follows the language steps: the windows, then the player session, which ends with the
    ''' main window shown.
    ''' </summary>
    Friend Sub StartProgram()
        CreateWindows()
        MainHost.Main.Show()
        MainWindowLauncher.ShowMainWindow()
    End Sub

End Module
