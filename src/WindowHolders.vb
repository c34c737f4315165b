' Holders of the program's windows and of the rectangles the tool windows are placed in.

Friend Module MainHost
    ''' <summary>
    ''' The main window, created at start-up (New MainWindow) and run by Application.Run.
    ''' </summary>
    Friend Main As MainWindow
End Module

Friend Module FormRegistry
    ''' <summary>
    ''' The player window; also the form that shows the current page.
    ''' </summary>
    Friend PlayerForm As AudioPlayerForm
End Module

Friend Module OverlayHost
    ''' <summary>
    ''' The dimming window behind the page tour: the whole screen minus the area being explained.
    ''' </summary>
    Friend ShadeForm As Form
End Module

Friend Module StateMap
    ''' <summary>
    ''' A window with the menu of section 12, like MenuForms.MenuWindow2.
    ''' </summary>
    Friend MenuForm As MenuWindow
    ''' <summary>
    ''' The modeless window the print layout dialog shows beside itself; it is disposed when that
    ''' dialog closes.
    ''' </summary>
    Friend SettingsWindow As SettingsDialog
    Friend MarkNames() As String
    Friend CurrentWidth As Integer
    Friend CurrentImage As Integer
    Friend ImagePause As Integer
    Friend MaxValue As Integer
    Friend Source As Integer
End Module

Friend Module DialogBounds
    ''' <summary>
    ''' Screen rectangle of the symbol palette (MainForm3), left of the player's view.
    ''' </summary>
    Friend SymbolWindow As Rectangle
End Module

Friend Module BorderStyles
    ''' <summary>
    ''' Screen rectangle of the print layout dialog.
    ''' </summary>
    Friend Current As Rectangle
End Module

' Counters the Yes/No dialog (ConfirmDialog) keeps; nothing reads them.

Friend Module HitCounter
    Friend HitCount As Integer
End Module

Friend Module ResizeCounter
    Friend ResizeValue As Integer
End Module
