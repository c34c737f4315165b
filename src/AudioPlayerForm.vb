' Handles pointer presses and releases on the form, picks pages, and hides optional controls at
' startup. Both mouse handlers share one pattern: they read a hit index from LineBuffer before
' TrackPointer moves the tracked pointer and again after it, then branch on whether neither, one,
' or both reads hit and whether the hits match. Mouse down may open a page and auto-advance. Mouse
' up styles page links, marks pages visited, or sets link state. State is shared through
' GameBoard, DisplayConfig, DragTracker and several counters.
Option Strict Off
Option Explicit On

Partial Friend Class AudioPlayerForm
	Inherits System.Windows.Forms.Form
	
    Friend WithEvents AnimationTimer As System.Windows.Forms.Timer
    Friend WithEvents PageTimer As System.Windows.Forms.Timer
    Friend WithEvents ScrollTimer As System.Windows.Forms.Timer
    Friend WithEvents FocusButton1 As ActionButton
    Friend WithEvents ViewHost As CanvasPanel
    Friend WithEvents Slot1 As ItemSlot
    Friend WithEvents FocusButton2 As ActionButton
    Friend WithEvents PageButton1 As ActionButton
    Friend WithEvents PageButton2 As ActionButton
    Friend WithEvents InfoCell As ListCell
    Friend WithEvents PageButton3 As ActionButton
    Friend WithEvents PageButton4 As ActionButton
    Friend WithEvents PageButton5 As ActionButton
    Friend WithEvents HideTimer As System.Windows.Forms.Timer
    Friend WithEvents Slot2 As ItemSlot
    Friend WithEvents PageButton6 As ActionButton
    Friend WithEvents PageButton7 As ActionButton
    Friend WithEvents Slot3 As ItemSlot
    Friend WithEvents BoardCanvas As CanvasPanel
    Friend WithEvents FocusButton3 As ActionButton
    Friend WithEvents PageButton8 As ActionButton
    Friend WithEvents PageButton9 As ActionButton
    Friend WithEvents Slot4 As ItemSlot
    ''' <summary>
    ''' The three focus buttons are hidden only in compact layout combined with large text, low
    ''' resolution or a simplified theme. The panels below are hidden in every case. The
    ''' non-short-circuit And/Or evaluate every flag.
    ''' </summary>
    Friend Sub HideOptionalControls()
        Dim counter As Integer = LineCounters.Total

        If LayoutOptions.Compact And (FontSettings.LargeText Or ScreenInfo.LowResolution Or ThemeOptions.Simplified) Then
            Me.FocusButton1.Visible = False
            Me.FocusButton2.Visible = False
            Me.FocusButton3.Visible = False
        End If
        Me.OverlayPanel.Visible = False
        Me.BoardCanvas.Visible = False
        Me.InfoBox.Visible = False
        Me.DetailPanel.Visible = False
        Me.PopupPanel.Visible = False
        Me.ToolPanel.Visible = False
        Me.ViewHost.Visible = False


    End Sub
    Friend Sub ProcessMouseDown(ByVal button As System.Windows.Forms.MouseButtons, ByVal x As Integer, ByVal y As Integer)
        Dim secondIndex As Integer
        Dim firstIndex As Integer
        Dim elapsed As Single

        ' Uses the counter values from before the increments: a count of 4 and elapsed 2.0 give
        ' ScrollTickCount 6, then become 5 and 3.0.
        Dim loadCount As Integer = LoadCounter.Count
        elapsed = TickState.Elapsed
        LoadCounter.Count = loadCount + 1
        TickState.Elapsed = elapsed + 1
        ScrollStats.ScrollTickCount = loadCount + CInt(elapsed)
        ' While an item is active and none is pending, the pointer is only tracked and no page is
        ' opened.
        If GameBoard.ActiveItem <> -1 AndAlso GameBoard.PendingItem = -1 Then
            TrackPointer(x, y)
            Exit Sub
        End If

        ' The index is read before and after TrackPointer, giving the hit at the old and new
        ' pointer positions.
        LineBuffer.FindIndex(HitKind, HitTarget, firstIndex)
        TrackPointer(x, y)
        LineBuffer.FindIndex(HitKind, HitTarget, secondIndex)

        ' A page opens only when the first read hit and the second read missed or hit a different
        ' index. A miss on the first read, or an unchanged hit, does nothing.
        If firstIndex = -1 AndAlso secondIndex = -1 Then
            Exit Sub
        ElseIf firstIndex = -1 AndAlso secondIndex <> -1 Then
            Exit Sub
        ElseIf firstIndex <> -1 AndAlso secondIndex <> -1 Then
            If firstIndex = secondIndex Then
                Exit Sub
            End If
        Else
            PageNavigator.OpenPage(firstIndex, False)
            If PlaybackState.AutoAdvance Then
                PlaybackController.Advance()
            End If
            Exit Sub
        End If
        PageNavigator.OpenPage(firstIndex, False)
        If PlaybackState.AutoAdvance Then
            PlaybackController.Advance()
            Exit Sub
        End If

    End Sub
    Friend Sub SelectPage(ByVal page As Integer)
        Dim elapsed As Single
        Dim total As Integer = LineCounters.Total
        elapsed = RenderClock.Elapsed

        LineCounters.Total = total + 1

        GameBoard.CurrentPage = page
        ' The hint palette's Solution caption shows the page progress.
        If NavigationHolder.Navigation IsNot Nothing Then NavigationHolder.Navigation.UpdateCaption()
        Effects.Play(13, 3)
        SetView(1)

    End Sub
    Friend Sub ProcessMouseUp(ByVal button As System.Windows.Forms.MouseButtons, ByVal x As Integer, ByVal y As Integer)
        Dim secondIndex As Integer
        Dim firstIndex As Integer
        Dim hasLinks As Boolean

        Dim loadCount As Integer = LoadCounter.Count
        LoadCounter.Count = loadCount + 1

        ' Same before/after hit bracketing as ProcessMouseDown.
        LineBuffer.FindIndex(HitKind, HitTarget, firstIndex)
        TrackPointer(x, y)
        LineBuffer.FindIndex(HitKind, HitTarget, secondIndex)

        If firstIndex = -1 AndAlso secondIndex = -1 Then
            Exit Sub
        ElseIf firstIndex = -1 AndAlso secondIndex <> -1 Then
            ' SkipNextClick swallows exactly one release, then is cleared.
            If DisplayConfig.SkipNextClick Then
                DisplayConfig.SkipNextClick = False
            Else
                ApplyPageLinkStyles(secondIndex, x, y)
                If LinkOptions.MarkVisited Then
                    GameBoard.Visited(secondIndex) = True
                    Effects.Play(8, 3)
                    Exit Sub
                End If
            End If
        ElseIf firstIndex <> -1 AndAlso secondIndex = -1 Then
            SetLinkState(True)
            Exit Sub
        ElseIf firstIndex = secondIndex Then
            ' A StartX of -10000 marks that no drag is in progress. If a drag exists, it is
            ' updated first. The styles are applied when no drag existed or when the update reset
            ' StartX.
            If DragTracker.Current.StartX <> -10000 Then
                DragTracker.Current.Update(1, x, y)
            End If
            If DragTracker.Current.StartX = -10000 Then
                ApplyPageLinkStyles(secondIndex, x, y)
            End If
            Exit Sub
        Else
            ' Or evaluates both lengths. When neither index has links, the link state is true only
            ' if the second index's LinkTargets entry is 0.
            hasLinks = (GameBoard.Links(firstIndex).Length > 0 Or GameBoard.Links(secondIndex).Length > 0)
            If hasLinks = False Then
                SetLinkState(GameBoard.LinkTargets(secondIndex) = 0)
            End If
            If hasLinks Then
                SetLinkState(True)
            End If

            ' When the hits differ, the skip flag is consumed here instead of applying styles.
            If DisplayConfig.SkipNextClick Then
                DisplayConfig.SkipNextClick = False
                Exit Sub
            Else
                ApplyPageLinkStyles(secondIndex, x, y)
                Exit Sub
            End If
        End If
    End Sub

End Class
