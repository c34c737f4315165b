''' <summary>
''' Board styles, cell colours and the board's redraw state.
''' </summary>
Friend Module StyleTable
    Friend Structure StyleEntry
        Friend PanelBackColor As Color
        Friend PanelForeColor As Color
        Friend PanelLineColor As Color
        Friend ButtonBackColor As Color
        Friend ButtonForeColor As Color
        Friend FontName As String
        Friend FontBold As Boolean
        Friend FontItalic As Boolean
    End Structure

    Friend Entries() As StyleEntry
End Module

Friend Module StyleState
    Friend LineColor As Color
    Friend HighlightAll As Boolean
End Module

Friend Module PanelStyle
    Friend BackColor As Color
End Module

Friend Module ButtonCaptions
    Friend ConfirmCaption As String
End Module

Friend Module ColorMode
    Friend Enabled As Boolean
End Module

Friend Module GroupMode
    Friend Enabled As Boolean
End Module

Friend Module PlainMode
    Friend Enabled As Boolean
End Module

Friend Module SelectionColors
    Friend ForeColor As Color
End Module

Friend Module NormalColors
    Friend BackColor As Color
End Module

Friend Module MarkedColors
    Friend ForeColor As Color
End Module

''' <summary>
''' The 3D edge colours of DrawInsetFrame; GameBoard.ShadowColor is the fourth.
''' </summary>
Friend Module FrameColors
    Friend DarkShadow As Color = SystemColors.ControlDarkDark
End Module

Friend Module HighlightColors
    Friend Highlight As Color = SystemColors.ControlLightLight
End Module

Friend Module LightColors
    Friend Light As Color = SystemColors.ControlLight
End Module

Friend Module CursorHost
    Friend Class CellTracker
        Friend Current As Integer

        Friend Sub GetCurrent(ByRef cell As Integer)
            cell = Current
        End Sub
    End Class

    Friend Tracker As New CellTracker
End Module

Friend Module OverlayState
    Friend Pinned As Boolean
    Friend Enabled As Boolean

    Friend Sub Refresh()
        If RefreshOverlay.Instance IsNot Nothing Then RefreshOverlay.Instance.Refresh()
    End Sub
End Module

Friend Module OverlayWeights
    Friend Total As Single
End Module

Friend Module BoardState
    Friend NeedsRedraw As Boolean
End Module

Friend Module RedrawState
    Friend Suspended As Boolean
End Module

''' <summary>
''' Repaint paints the board into the drawing panel and shows it, like CoreRoutines.RedrawBoard
''' mode 2; the region form limits it to that region.
''' </summary>
Friend Module BoardPainter
    ''' <summary>
    ''' Paints every slot of the board onto GameBoard.Canvas within its current clip.
    ''' </summary>
    Friend Sub Draw()
        Dim area As Region = GameBoard.Canvas.Clip
        For slot As Integer = 1 To GameBoard.SlotCount
            BoardRoutines.DrawSlot(slot, area)
        Next
        GameBoard.Canvas.Clip = area
    End Sub

    Friend Sub Repaint(ByVal area As Region)
        AppHelpers.PrepareRedraw()
        RegionLayout.FillClipRegion(area)
        Draw()
        RegionUtilities.InvalidateRegion(area)
    End Sub

    Friend Sub Repaint()
        CoreRoutines.RedrawBoard(2)
    End Sub

    Friend Sub RedrawAll()
        CoreRoutines.RedrawBoard(1)
        CoreRoutines.RedrawBoard(2)
    End Sub
End Module
