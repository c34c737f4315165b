Partial Module AppHelpers
    Friend Sub GetSelectedIndex(ByRef selectedIndex As Integer)
        selectedIndex = RegionPainter.SelectedIndex
    End Sub

    ''' <summary>
    ''' Makes sure the back-buffer canvas exists, points the board's drawing surfaces at it and
    ''' lets the main window's picture box show it.
    ''' </summary>
    Friend Sub PrepareRedraw()
        If CanvasState.CanvasGraphics Is Nothing Then CanvasHelpers.CreateCanvas()
        GameBoard.Canvas = CanvasState.CanvasGraphics
        GameBoard.Surface = CanvasState.CanvasGraphics
        LineCounters.Surface = CanvasState.CanvasGraphics
        RegionFlags.Canvas = CanvasState.CanvasGraphics
        RegionFlags.MeasureGraphics = CanvasState.CanvasGraphics
        GameBoard.BoardImage = IconColumns.CanvasBitmap
        ' The player's board canvas shows the same picture (BoardRenderer.Paint).
        GameBoard.BackBuffer = IconColumns.CanvasBitmap
        MainHost.Main.picVideo.Image = IconColumns.CanvasBitmap
    End Sub
End Module

Partial Module WindowLayoutHelpers
    ''' <summary>
    ''' The board size of an item: a shape's (kinds 11 and 21) width and height, scaled as its
    ''' placement scales offsets. Items of other kinds keep no size.
    ''' </summary>
    Friend Sub GetItemSize(ByVal kind As Integer, ByVal id As Integer, ByRef size As Size)
        Dim width, height As Single
        If kind = 11 OrElse kind = 21 Then
            With ShapeStore.Shapes(id)
                width = .Width
                height = .Height
                ShadingHelpers.ScaleByFactor(.Placement, .PageIndex, width, height)
            End With
        End If
        size = New Size(CInt(width), CInt(height))
    End Sub
End Module

Partial Friend Module ModelReader
    ''' <summary>
    ''' The outer size of a window whose client area is clientSize and whose borders and caption
    ''' take borderWidth by borderHeight.
    ''' </summary>
    Friend Sub GetFormSize(ByVal borderWidth As Integer, ByVal borderHeight As Integer, ByVal clientSize As Size, ByRef outerSize As Size)
        outerSize = New Size(clientSize.Width + borderWidth, clientSize.Height + borderHeight)
    End Sub
End Module

Partial Friend Module PenSerializer
    ''' <summary>
    ''' Gives the next stored value of the staged page load.
    ''' </summary>
    Friend Sub ReadValue(ByRef value As Integer)
    End Sub
End Module
