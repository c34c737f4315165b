' Modes, options and layout state of the player window.

Friend Module LearnMode
    Friend IsActive As Boolean
End Module

Friend Module AcquireMode
    Friend IsActive As Boolean
End Module

Friend Module QuickMode
    Friend IsActive As Boolean
End Module

Friend Module QuizMode
    Friend IsActive As Boolean
End Module

Friend Module GridMode
    Friend IsActive As Boolean
End Module

Friend Module CursorMode
    Friend IsActive As Boolean
End Module

Friend Module SimpleInput
    Friend IsActive As Boolean
End Module

Friend Module FlipState
    Friend IsRunning As Boolean
End Module

Friend Module MenuState
    ''' <summary>
    ''' Menu level 1 to 3 while a menu page is shown.
    ''' </summary>
    Friend Level As Integer
    Friend AllowMenu As Boolean
End Module

Friend Module ColorPalette
    ''' <summary>
    ''' The program's option flags, by option number.
    ''' </summary>
    Friend Options(99) As Boolean
    Friend TrackModes(50) As Integer
    Friend NeedsRedraw As Boolean
    Friend IsDirty As Boolean
    Friend PaletteLoaded As Boolean
End Module

Friend Module FontSettings
    Friend Enabled As Boolean
    Friend LargeText As Boolean
    Friend UseAltStyle As Boolean
    Friend FontsChecked As Boolean
    Friend MarkSecondary As Boolean
    Friend ImageIndex As Integer
    Friend PlayingIconIndex As Integer
    Friend SelectedIndex As Integer
    Friend TopCount As Integer
End Module

Friend Module LayoutOptions
    Friend Compact As Boolean
End Module

Friend Module ThemeOptions
    Friend Simplified As Boolean
End Module

Friend Module LinkOptions
    Friend ShowLinks As Boolean
    Friend MarkVisited As Boolean
End Module

Friend Module AudioOptions
    Friend ShowAudio As Boolean
End Module

Friend Module NoteOptions
    Friend ShowNotes As Boolean
End Module

Friend Module ClickOptions
    Friend ShowFeedback As Boolean
End Module

Friend Module MarkOptions
    Friend MarkThird As Boolean
End Module

Friend Module PaintOptions
    Friend RepaintOnMenu As Boolean
End Module

Friend Module ToolbarOptions
    Friend ShowTools As Boolean
End Module

Friend Module ScreenOptions
    Friend ForceControls As Boolean
End Module

Friend Module EditOptions
    Friend AllowInsert As Boolean
End Module

Friend Module KeyState
    Friend FastStep As Boolean
End Module

Friend Module MouseGate
    Friend Suppressed As Boolean
End Module

Friend Module LayoutState
    Friend ClientSize As Size
    Friend MarkPrimary As Boolean
    Friend AnchoredBottom As Boolean
End Module

Friend Module InfoLayout
    Friend WideHeight As Integer
    Friend Bounds As Rectangle
End Module

Friend Module InfoColors
    Friend Background As Color
End Module

Friend Module UiTexts
    Friend FirstButtonText As String = ""
End Module

Friend Module DefaultTexts
    Friend NamePrompt As String = ""
End Module

''' <summary>
''' The info box zoom for each position of ZoomBar (0 to 10).
''' </summary>
Friend Module ZoomTable
    Friend Factors() As Single = {1.0F, 1.25F, 1.5F, 1.75F, 2.0F, 2.25F, 2.5F, 2.75F, 3.0F, 3.5F, 4.0F}
End Module

Friend Module ThemeTable
    Friend Structure Theme
        Friend Title As Color
    End Structure
    Friend Themes() As Theme
End Module

Friend Module PageTable
    Friend Structure Entry
        Friend Kind As Integer
    End Structure
    ''' <summary>
    ''' Entry 0 (kind 0) stands for no page entry.
    ''' </summary>
    Friend Entries() As Entry = New Entry(0) {}
End Module

''' <summary>
''' Holds the layout mode (3 is the layout with the title strip, info box and side panel; the
''' program starts in LayoutGlobals.LayoutMode, the layout button goes on to the next) and the
''' skin painter; also the type of PlayerGlobals.CurrentView.
''' </summary>
Friend Class ViewSettings
    Friend Shared LayoutMode As Integer = LayoutGlobals.LayoutMode
    Friend Shared Skin As New SkinPainter
End Class

Friend Module TickState
    Friend Elapsed As Single
    Friend TickCount As Integer
End Module

Friend Module RenderClock
    Friend Elapsed As Single
End Module

Friend Module ScrollStats
    Friend ScrollTickCount As Integer
End Module

Friend Module ResizeState
    Friend Scale As Single
End Module

Friend Module HeightState
    Friend Factor As Single
End Module
