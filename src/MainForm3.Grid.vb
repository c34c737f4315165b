Partial Friend Class MainForm3

    ''' <summary>
    ''' The 13 x 10 symbol grid: 24-pixel cells between 1-pixel lines, lines at x = 0, 25 ... 325
    ''' and y = 3, 28 ... 253. Cells are numbered row by row, so cell 13 is the first of row 2.
    ''' </summary>
    Friend Sub LayoutMainGrid()
        LayoutGrid(MainColumnCount, MainRowCount, MainColumnLines, MainRowLines, SymbolCellRects)
    End Sub

    ''' <summary>
    ''' The 7 x 3 grid of recent symbols, laid out like the main grid: 7 x 24 + 8 = 176 pixels wide
    ''' (OverlayWidth) and 3 x 24 + 4 lines between 3-pixel margins = 82 high (OverlayHeight).
    ''' </summary>
    Friend Sub LayoutOverlayGrid()
        LayoutGrid(OverlayColumnCount, OverlayCellCount \ OverlayColumnCount, OverlayColumnLines, OverlayRowLines, OverlayCellRects)
    End Sub

    Friend Sub LayoutGrid(ByVal columnCount As Integer, ByVal rowCount As Integer, ByVal columnLines() As Integer, ByVal rowLines() As Integer, ByVal cellRects() As Rectangle)
        Dim pitch As Integer = CellSize + 1
        Dim index As Integer
        For index = 0 To columnCount
            columnLines(index) = index * pitch
        Next
        For index = 0 To rowCount
            rowLines(index) = BoardMargin + index * pitch
        Next
        For index = 0 To columnCount * rowCount - 1
            cellRects(index) = New Rectangle(columnLines(index Mod columnCount) + 1, rowLines(index \ columnCount) + 1, CellSize, CellSize)
        Next
    End Sub

    ''' <summary>
    ''' The pointer over the form itself: the skin image of the control under it, as in the hint
    ''' palette.
    ''' </summary>
    Friend Sub OnFormMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        HitTestControls(Me.Controls, e.X, e.Y)
    End Sub

End Class
