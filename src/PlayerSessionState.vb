' State read and set by the player session (MainWindowLauncher.ShowMainWindow) and its dispatch
' loop, and the small helpers that loop calls.

Friend Module ViewMode
    ''' <summary>
    ''' True while the main window is shown, False while the player window has replaced it.
    ''' </summary>
    Friend MainWindowActive As Boolean = True
End Module

Friend Module AppSettings
    Friend Class MenuState
        Friend MenuClosed As Boolean
    End Class

    ''' <summary>
    ''' The player's layout mode (ViewSettings.LayoutMode), as the session reads it: 3 docks the
    ''' side panel into the player window.
    ''' </summary>
    Friend Property LayoutMode As Integer
        Get
            Return ViewSettings.LayoutMode
        End Get
        Set(ByVal value As Integer)
            ViewSettings.LayoutMode = value
        End Set
    End Property
    Friend Current As New MenuState
End Module

Friend Module EffectSettings
    Friend Animate As Boolean
End Module

Friend Module Captions
    Friend AppTitle As String = ""
    Friend Texts(3) As String
End Module

Friend Module ScrollSettings
    ''' <summary>
    ''' -1 when no list position is kept.
    ''' </summary>
    Friend Position As Integer = -1
    Friend Offset As Integer

    Friend Function ShouldRestoreScroll() As Boolean
        Return Position <> -1
    End Function
End Module

Friend Module SearchState
    Friend Active As Boolean
    Friend IsSearching As Boolean
End Module

Friend Module PlaybackState
    Friend Seeking As Boolean
    Friend IsRunning As Boolean
    Friend IsPlaying As Boolean
    Friend ResumePending As Boolean
    Friend Ready As Boolean
    Friend AutoAdvance As Boolean
End Module

Friend Module MenuFlags
    ''' <summary>
    ''' Set when the options dialog is asked for during play; the session loop shows it.
    ''' </summary>
    Friend DialogRequested As Boolean
End Module

Friend Module InputFlags
    Friend Handled As Boolean
End Module

Friend Module KeyFlags
    Friend Pressed(255) As Boolean
End Module

Friend Module PendingWork
    Friend HasItems As Boolean
End Module

''' <summary>
''' A class, not a module, so its Process does not hide System.Diagnostics.Process.
''' </summary>
Friend NotInheritable Class WorkQueue
    ''' <summary>
    ''' Runs the command queued in StorageTable.ActionId (MediaTools.RunStorageAction).
    ''' </summary>
    Friend Shared Sub Process()
        PendingWork.HasItems = False
        MediaTools.RunStorageAction()
    End Sub
End Class

Friend Module PauseLoop
    ''' <summary>
    ''' Keeps window messages running while playback is paused, until it goes on or key 31, 32
    ''' or 33 asks the session loop for a new pass.
    ''' </summary>
    Friend Sub Run()
        Do While GraphicsState2.IsPaused AndAlso FormRegistry.PlayerForm.Visible
            If KeyFlags.Pressed(31) OrElse KeyFlags.Pressed(32) OrElse KeyFlags.Pressed(33) Then Exit Do
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
    End Sub
End Module

Friend Module Display
    Friend FrameCount As Integer

    ''' <summary>
    ''' Repaints the window in front: the main window, or the player while a session runs.
    ''' </summary>
    Friend Sub Update()
        Dim target As Form = FormRegistry.PlayerForm
        If ViewMode.MainWindowActive Then target = MainHost.Main
        If target IsNot Nothing AndAlso target.Visible Then target.Refresh()
    End Sub

    Friend Sub Advance()
        FrameCount += 1
    End Sub
End Module

Friend Module ListActions
    ''' <summary>
    ''' Fills the side panel's list with the lesson's page titles again and selects the current
    ''' page.
    ''' </summary>
    Friend Sub Rebuild()
        Dim list As ListBox = CType(OpenForms.SidePanel.ItemList, ListBox)
        list.BeginUpdate()
        list.Items.Clear()
        For page As Integer = 1 To GameBoard.PageCount
            list.Items.Add(PageTexts.Titles(page))
        Next
        If GameBoard.CurrentPage >= 1 AndAlso GameBoard.CurrentPage <= list.Items.Count Then list.SelectedIndex = GameBoard.CurrentPage - 1
        list.EndUpdate()
    End Sub
End Module

''' <summary>
''' The sound effects are the click sounds (ClickSound, SoundAssets.FileNames).
''' </summary>
Friend Module Effects
    Friend Sub Trigger(ByVal effect As Integer)
        ClickSound.Play(effect, 0, 1)
    End Sub

    Friend Sub Play(ByVal effect As Integer, ByVal repeat As Integer)
        ClickSound.Play(effect, 0, repeat)
    End Sub
End Module

Friend Module FormEffects
    ''' <summary>
    ''' Fades form in from transparent; its content area (the player's view, the main window's
    ''' content) is painted at every step, so the content shows while the window fades in.
    ''' </summary>
    Friend Sub FadeIn(ByVal form As Form, ByVal area As Control)
        For stepIndex As Integer = 1 To 10
            form.Opacity = stepIndex / 10
            form.Update()
            area.Refresh()
            Threading.Thread.Sleep(15)
        Next
    End Sub
End Module

Friend Module DialogDefaults
    Friend StartPage As Integer
End Module

Friend Module DialogText
    Friend Heading As String = ""
End Module

Friend Module AssignmentText
    Friend Prefix As String = ""
End Module

Friend Module TrackTable
    Friend Lengths() As Integer
End Module

Friend Module ColorDefaults
    ''' <summary>
    ''' The options dialog's choice, 1 to 6, or -1 for none.
    ''' </summary>
    Friend DialogChoice As Integer = -1
    Friend PendingAction As Integer = -1
    Friend Angle As Double
    Friend ColorsApplied As Boolean
    Friend Bounds As Rectangle
    Friend Colors(50) As Integer
    Friend SlotColors(50) As Integer
    Friend RecentColors(50) As Color
End Module
