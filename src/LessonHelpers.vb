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
        ''' Handles the program-wide keys; sets e.Handled for a key it used.
        ''' </summary>
        Friend Sub HandleKeyDown(ByVal e As KeyEventArgs)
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
