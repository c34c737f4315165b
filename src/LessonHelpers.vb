' Lesson texts, the hint palette's openers and the global keyboard shortcuts.

Friend Module ContentLibrary
    Friend Structure TextSet
        Friend Texts() As String
    End Structure

    ''' <summary>
    ''' The lesson's text sets; GameBoard.CurrentSetIndex picks one, GameBoard.ItemOrder its texts.
    ''' </summary>
    Friend Sets() As TextSet
End Module

Friend Module SharedRandom
    Friend Generator As New Random
End Module

Friend Module Session
    Friend Class ShortcutKeys
        ''' <summary>
        ''' Handles the program-wide keys; sets e.Handled for a key it used. While playback runs,
        ''' the keys set the flags the page loop (General.RunPage) and the phase loop
        ''' (MediaPlayerHelpers.RunPlaybackLoop) read, as the player's buttons do: Escape ends the
        ''' page, Page Up and Page Down move back and on, Home and End go to the first and last
        ''' page, F1 opens the help.
        ''' </summary>
        Friend Sub HandleKeyDown(ByVal e As KeyEventArgs)
            If Not PlaybackState.IsRunning Then Exit Sub
            e.Handled = True
            Select Case e.KeyCode
                Case Keys.Escape
                    NavState.EscapePressed = True
                    ExitState.ExitRequested = True
                Case Keys.PageUp
                    NavKeys.PreviousPressed = True
                    PrevButton.Clicked = True
                Case Keys.PageDown
                    PointerLayout.NextPressed = True
                    PointerLayout.NextClicked = True
                Case Keys.Home
                    EncodingOptions.FirstPressed = True
                    EncodingOptions.JumpBack = True
                Case Keys.End
                    LastKey.Pressed = True
                    JumpState.JumpForward = True
                Case Keys.F1
                    HelpKey.Pressed = True
                Case Else
                    e.Handled = False
            End Select
        End Sub
    End Class

    Friend Shortcuts As New ShortcutKeys
    ''' <summary>
    ''' Caption of the hint palette's Solution button as the language step leaves it; the page
    ''' progress follows it.
    ''' </summary>
    Friend SolutionCaption As String = ""
End Module

Friend Module PrerequisitesPanel
    Friend Sub Open()
    End Sub
End Module

Friend Module FacilitationPanel
    Friend Sub Open()
    End Sub
End Module

Friend Module ProcedurePanel
    Friend Sub Open()
    End Sub
End Module

Friend Module AppOptions
    ''' <summary>
    ''' The page tour shows the alternative texts of pages 2, 3 and 5.
    ''' </summary>
    Friend UseAlternateText As Boolean
End Module
