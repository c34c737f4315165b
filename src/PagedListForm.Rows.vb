''' <summary>
''' The list rows: loading, hit-testing, selection, painting through the back buffer, and the
''' toolbar and banner helpers the other parts call.
''' </summary>
Partial Friend Class PagedListForm

    Friend _highlightBackColor As Color = SystemColors.Highlight
    Friend _highlightForeColor As Color = SystemColors.HighlightText
    Friend _checkedBackColor As Color = SystemColors.Control
    Friend _checkedForeColor As Color = SystemColors.GrayText
    Friend _uncheckedBackColor As Color = SystemColors.Window
    Friend _uncheckedForeColor As Color = SystemColors.WindowText
    Friend _isLoaded As Boolean
    Friend _loadStarted As Boolean
    Friend _defaultCursor As Cursor
    ''' <summary>
    ''' Where on the board the pointer was when the hint for the hovered item was started.
    ''' </summary>
    Friend _hintPoint As Point
    ''' <summary>
    ''' The banner label LabelStyler.ApplyBorderStyle picked, and the BorderStyle value that
    ''' RefreshLayout gives it.
    ''' </summary>
    Friend ActiveLabel As Label
    Friend BorderMode As Integer
    Friend StatusLine1 As String
    Friend StatusLine2 As String
    Friend StatusLine3 As String
    Friend StatusLine4 As String
    Friend StatusLine5 As String
    Friend StatusLine6 As String
    Friend StatusLine7 As String
    Friend StatusLine8 As String
    Friend StatusLine9 As String
    Friend StatusLine10 As String

    ''' <summary>
    ''' The font sizes the size bar (BottomScrollBar, 0 to 16) steps through; the zoom factor of a
    ''' size is its ratio to the first, so text positions scale with it.
    ''' </summary>
    Friend Shared ReadOnly SizeSteps() As Integer = {8, 9, 10, 11, 12, 14, 16, 18, 20, 22, 24, 26, 28, 32, 36, 48, 72}

    ''' <summary>
    ''' One row per group of the lesson (GameBoard.GroupNames, 1-based), the size saved at the last
    ''' close, and the list arrays sized to the rows and groups.
    ''' </summary>
    Friend Sub LoadRows()
        Dim groupCount As Integer = 0
        If GameBoard.GroupNames IsNot Nothing Then groupCount = GameBoard.GroupNames.Length - 1
        RegionPainter.Sizes = SizeSteps
        ReDim RegionPainter.ZoomFactors(SizeSteps.Length - 1)
        For i As Integer = 0 To SizeSteps.Length - 1
            RegionPainter.ZoomFactors(i) = CSng(SizeSteps(i) / SizeSteps(0))
        Next
        ConfigureScrollBar()
        _zoomIndex = Math.Min(Math.Max(FileOptions.ZoomIndex, BottomScrollBar.Minimum), BottomScrollBar.Maximum)
        BottomScrollBar.Value = _zoomIndex
        SetRowHeight()
        RowCount = groupCount
        ReDim RowGroups(RowCount)
        For row As Integer = 1 To RowCount
            RowGroups(row) = row
        Next
        ReDim Preserve GameBoard.Checked(RowCount)
        ReDim Preserve GameBoard.GroupSolved(groupCount)
        ReDim GameBoard.RowHighlighted(groupCount)
        _selectedRow = -1
        _hasContent = RowCount > 0
        OnBoardSizeChanged(Board, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Rows are as tall as a line of the current size plus 6 pixels.
    ''' </summary>
    Friend Sub SetRowHeight()
        Using rowFont As New Font("Arial", RegionPainter.Sizes(_zoomIndex))
            RowHeight = rowFont.Height + 6
        End Using
    End Sub

    ''' <summary>
    ''' Activated, and called by Load once loaded since Activated may come first. The first time it
    ''' ends the load: the form is enabled unless the board is locked, the cursor restored, the
    ''' window put back where it was closed and the list at the first row shown then
    ''' (Integer.MinValue: none). Each time the scroll range, texts and rows are refreshed.
    ''' </summary>
    Friend Sub OnFormActivated(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not _isLoaded Then Return
        UpdateScrollBar()
        If _loadStarted Then
            _loadStarted = False
            Me.Enabled = Not GameBoard.IsLocked
            Cursor.Current = _defaultCursor
            If Not ListLayout.Bounds.IsEmpty Then Me.DesktopBounds = ListLayout.Bounds
            If ListState.FirstIndex <> Integer.MinValue Then
                With ItemScrollBar
                    .Value = Math.Min(Math.Max((ListState.FirstIndex - 1) * RowHeight, .Minimum), .Maximum - .LargeChange + 1)
                End With
            End If
        End If
        UpdateStatus(False, 0, True, True)
    End Sub

    ''' <summary>
    ''' The size bar picks the text size: rows take its height, the range and title follow.
    ''' </summary>
    Friend Sub OnSizeScroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles BottomScrollBar.Scroll
        If e.NewValue = _zoomIndex Then Return
        SetSizeIndex(e.NewValue)
        SetRowHeight()
        UpdateScrollBar()
        UpdateTitle()
    End Sub

    Friend Sub CreateToolButtons()
        _selectPageButton.Pushed = RenderFlags.IsActive
        ToolBarButton2.Pushed = DetailFlags.IsActive
        ToolBarButton3.Pushed = StatusFlags.IsActive
        ToolBarButton4.Pushed = MessageFlags.IsActive
    End Sub

    ''' <summary>
    ''' Rows are 1-based and RowHeight pixels tall, scrolled by ItemScrollBar.Value. Gives -1
    ''' outside the rows or left of the list.
    ''' </summary>
    Friend Sub HitTestRow(ByVal x As Integer, ByVal y As Integer, ByRef row As Integer)
        row = -1
        If RowHeight <= 0 OrElse x < 0 OrElse y < 0 OrElse x > _contentWidth - 1 Then Return
        Dim hit As Integer = (y + ItemScrollBar.Value) \ RowHeight + 1
        If hit <= RowCount Then row = hit
    End Sub

    ''' <summary>
    ''' The rows are drawn from the list state when the board paints.
    ''' </summary>
    Friend Sub RedrawItems()
        Board.Invalidate()
    End Sub

    ''' <summary>
    ''' The bounds of a row on the board, after scrolling.
    ''' </summary>
    Friend Function RowBounds(ByVal row As Integer) As Rectangle
        Return New Rectangle(0, (row - 1) * RowHeight - ItemScrollBar.Value, _contentWidth, RowHeight)
    End Function

    ''' <summary>
    ''' Draws the visible rows into the back buffer in their mode's colours (the hovered row's group
    ''' passed to GetRowColors), each with its group name and separator, then the playing or idle
    ''' icon at the opened item, and copies the buffer to the board.
    ''' </summary>
    Friend Sub PaintBoard(ByVal g As Graphics, ByVal sender As Object)
        If RowHeight <= 0 OrElse Board.ClientRectangle.Width <= 0 OrElse Board.ClientRectangle.Height <= 0 Then Return
        If _backBuffer Is Nothing OrElse _backBuffer.Size <> Board.ClientRectangle.Size Then
            ReleaseGraphics()
            CreateBuffer()
        End If
        ItemGraphics.Clear(Board.BackColor)
        Dim group As Integer = -1
        If _selectedRow > 0 AndAlso _selectedRow <= RowCount Then group = RowGroups(_selectedRow)
        Dim rowBack, rowFore As Color
        For row As Integer = 1 To RowCount
            Dim bounds As Rectangle = RowBounds(row)
            If bounds.Bottom > 0 AndAlso bounds.Top < Board.ClientRectangle.Height Then
                GetRowColors(row, group, rowBack, rowFore)
                FillArea(rowBack, bounds)
                DrawRowText(row, rowFore, bounds)
                DrawSeparator(bounds)
            End If
        Next
        If GameBoard.CurrentRow > 0 AndAlso GameBoard.CurrentRow <= RowCount Then DrawOpenItemIcon()
        g.DrawImageUnscaled(_backBuffer, 0, 0)
    End Sub

    Friend Sub ClearCanvas()
        If ItemGraphics IsNot Nothing Then
            ItemGraphics.Clear(Board.BackColor)
            Board.Invalidate()
        End If
    End Sub

    Friend Sub RefreshHeader()
        UpdateTitle()
    End Sub

    Friend Sub ClearHighlight()
        If GameBoard.RowHighlighted IsNot Nothing Then
            System.Array.Clear(GameBoard.RowHighlighted, 0, GameBoard.RowHighlighted.Length)
        End If
        RedrawItems()
    End Sub

    ''' <summary>
    ''' Repaints the rows of item index (their colours follow the hovered row) and, with hints on,
    ''' starts the hint for the item at the pointer (x, y on the board).
    ''' </summary>
    Friend Sub HighlightRow(ByVal index As Integer, ByVal x As Integer, ByVal y As Integer)
        For row As Integer = 1 To RowCount
            If RowGroups(row) = index Then RowPainter.PaintRow(row, True)
        Next
        If HintOptions.Enabled Then
            _hintPoint = New Point(x, y)
            HintTimer.Stop()
            HintTimer.Start()
        End If
    End Sub

    ''' <summary>
    ''' The hint shows the name of the previewed item just below the pointer.
    ''' </summary>
    Friend Sub OnHintTick(ByVal sender As Object, ByVal e As System.EventArgs) Handles HintTimer.Tick
        HintTimer.Stop()
        If ItemPreview.ActiveIndex = -1 OrElse HintWindow.Window Is Nothing Then Return
        With HintWindow.Window
            .Text = GameBoard.GroupNames(ItemPreview.ActiveIndex)
            .Location = Board.PointToScreen(New Point(_hintPoint.X, _hintPoint.Y + 20))
            .Show()
        End With
    End Sub

    ''' <summary>
    ''' A pending hint is dropped and a shown one goes after the hide timer's delay.
    ''' </summary>
    Friend Sub HideHint()
        HintTimer.Stop()
        If HintOptions.Enabled Then
            StartHideTimer()
        End If
    End Sub

    ''' <summary>
    ''' The hide delay is over: the timer goes (StartHideTimer makes a new one) and so does the hint.
    ''' </summary>
    Friend Sub OnHideTick(ByVal sender As Object, ByVal e As System.EventArgs) Handles HideTimer.Tick
        HideTimer.Enabled = False
        HideTimer.Dispose()
        HideTimer = Nothing
        HintWindow.Dismiss()
    End Sub

    ''' <summary>
    ''' The resize has settled: the scroll range follows the new board height.
    ''' </summary>
    Friend Sub OnResizeTick(ByVal sender As Object, ByVal e As System.EventArgs) Handles DelayTimer.Tick
        StopResizeTimer()
        UpdateScrollBar()
        RedrawItems()
    End Sub

    ''' <summary>
    ''' Modes 1 and 4 colour the rows of the hovered row's group, so a new row repaints them; the
    ''' preview follows the row and the hint goes right of the list.
    ''' </summary>
    Friend Sub TrackTopicHover(ByVal button As MouseButtons, ByVal x As Integer, ByVal y As Integer)
        Dim row As Integer
        If x > _contentWidth - 1 Then
            HideHint()
            Return
        End If
        HitTestRow(x, y, row)
        Dim oldRow As Integer = _selectedRow
        If row = oldRow Then Return
        _selectedRow = row
        If oldRow <> -1 Then
            ItemPreview.SetActive(RowGroups(oldRow), False)
            ClearHighlight()
        End If
        If row = -1 Then
            HideHint()
            UpdateStatus(False, 0, False, False)
            Return
        End If
        HighlightRow(RowGroups(row), x, y)
        GameBoard.RowHighlighted(RowGroups(row)) = True
        UpdateStatus(False, 0, False, False)
        ItemPreview.SetActive(RowGroups(row), True)
    End Sub

    Friend Sub TrackFileHover(ByVal button As MouseButtons, ByVal x As Integer, ByVal y As Integer)
        TrackTopicHover(button, x, y)
    End Sub

    Friend Sub MarkSelection()
        If _selectedRow < 1 OrElse _selectedRow > RowCount Then Return
        GameBoard.Checked(_selectedRow) = Not GameBoard.Checked(_selectedRow)
        RedrawItems()
    End Sub

    ''' <summary>
    ''' Mode 4: the clicked row's item becomes the selected item and the review banner is shown.
    ''' </summary>
    Friend Sub ShowReview()
        If _selectedRow < 1 OrElse _selectedRow > RowCount Then Return
        GameBoard.SelectedItem = RowGroups(_selectedRow)
        UpdateStatus(False, 0, False, True)
    End Sub

    ''' <summary>
    ''' Mode 2: opens the selected row's item as OpenItemAtPointer opens the one under the pointer,
    ''' the icon at the row's start.
    ''' </summary>
    Friend Sub OpenSelectedItem()
        If _selectedRow < 1 OrElse _selectedRow > RowCount Then Return
        GameBoard.ScaledX = 0
        GameBoard.CurrentRow = _selectedRow
        GameBoard.RowOffset = 0.5
        Dim item As Integer = RowGroups(_selectedRow)
        Navigator.OpenItem(2, 0, 0, item, GameBoard.ItemPaths(item), True)
        RedrawItems()
    End Sub

    ''' <summary>
    ''' The arrows reach OnBoardKeyDown instead of moving the focus to the next control.
    ''' </summary>
    Friend Sub OnBoardPreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles Board.PreviewKeyDown
        Select Case e.KeyCode
            Case Keys.Up, Keys.Down, Keys.Left, Keys.Right
                e.IsInputKey = True
        End Select
    End Sub

    ''' <summary>
    ''' Up/Left and Down/Right move one row, PageUp and PageDown one screenful, Home and End to
    ''' the ends; the new row is scrolled into view.
    ''' </summary>
    Friend Sub MoveSelection(ByVal key As Keys)
        If RowCount = 0 OrElse RowHeight <= 0 Then Return
        Dim shown As Integer = Math.Max(1, Board.ClientRectangle.Height \ RowHeight)
        Dim row As Integer = Math.Max(_selectedRow, 1)
        Select Case key
            Case Keys.Up, Keys.Left
                row -= 1
            Case Keys.Down, Keys.Right
                row += 1
            Case Keys.PageUp
                row -= shown
            Case Keys.PageDown
                row += shown
            Case Keys.Home
                row = 1
            Case Keys.End
                row = RowCount
        End Select
        _selectedRow = Math.Min(Math.Max(row, 1), RowCount)
        ScrollToItem(RowGroups(_selectedRow))
        RedrawItems()
    End Sub

    Friend Sub FocusControl(ByVal sender As Object)
        Dim target As Control = CType(sender, Control)
        HoveredControl = target
        FocusAnimator.Animate(3, target, HoveredControl, FocusedControl)
    End Sub

    ''' <summary>
    ''' Keeps the window's place and the first row shown for the next load.
    ''' </summary>
    Friend Sub SaveState()
        ListLayout.Bounds = Me.DesktopBounds
        ListState.FirstIndex = ItemScrollBar.Value \ RowHeight + 1
    End Sub

    ''' <summary>
    ''' The arguments released are the buttons of the other modes.
    ''' </summary>
    Friend Sub ReleaseToolBarButtons(ByVal first As Boolean, ByVal second As Boolean, ByVal third As Boolean, ByVal fourth As Boolean)
        If first Then _selectPageButton.Pushed = False
        If second Then ToolBarButton2.Pushed = False
        If third Then ToolBarButton3.Pushed = False
        If fourth Then ToolBarButton4.Pushed = False
    End Sub

    ''' <summary>
    ''' baseIndex is the enabled image of the button; the disabled image is the next index.
    ''' </summary>
    Friend Sub SetButtonImage(ByVal button As ToolBarButton, ByVal baseIndex As Integer)
        Dim imageIndex As Integer = baseIndex
        If Not button.Enabled Then imageIndex += 1
        If button.ImageIndex <> imageIndex Then button.ImageIndex = imageIndex
    End Sub

    ''' <summary>
    ''' Colours and visibility in the order FooterLabel, NoteLabel, WarningLabel, the order of
    ''' LabelStyler's banner styles 1 to 3.
    ''' </summary>
    Friend Sub SetBannerColors(ByVal footerBack As Color, ByVal noteBack As Color, ByVal warningBack As Color, ByVal showFooter As Boolean, ByVal showNote As Boolean, ByVal showWarning As Boolean)
        FooterLabel.BackColor = footerBack
        NoteLabel.BackColor = noteBack
        WarningLabel.BackColor = warningBack
        FooterLabel.Visible = showFooter
        NoteLabel.Visible = showNote
        WarningLabel.Visible = showWarning
    End Sub

    ''' <summary>
    ''' Starts the banner label blinking; OnBlinkTick swaps its colour on each tick.
    ''' </summary>
    Friend Sub ShowNotice()
        If ActiveLabel Is Nothing Then Return
        _blinkLabel = ActiveLabel
        _blinkState = 1
        BlinkTimer.Enabled = True
    End Sub

    Friend Sub RefreshLayout()
        If ActiveLabel IsNot Nothing Then
            ActiveLabel.BorderStyle = CType(BorderMode, System.Windows.Forms.BorderStyle)
            ActiveLabel.Refresh()
        End If
    End Sub

    Friend Sub ResetButtonVisibility()
        _selectPageButton.Visible = False
        _selectPageButton.Visible = True
        ToolBarButton2.Visible = False
        ToolBarButton2.Visible = True
        ToolBarButton3.Visible = False
        ToolBarButton3.Visible = True
        ToolBarButton4.Visible = False
        ToolBarButton4.Visible = True
    End Sub

    ''' <summary>
    ''' After new button texts, the bars are fitted and set side by side, each mode label under
    ''' its bar.
    ''' </summary>
    Friend Sub ArrangeToolBars()
        Dim bars As System.Windows.Forms.ToolBar() = {ToolBar1, ToolBar2, ToolBar3, ToolBar4}
        Dim labels As Label() = {_unusedLabel, Label2, Label3, Label4}
        CanvasTools.HarmonizeToolBars(bars)
        Dim x As Integer = ToolBar1.Left
        For i As Integer = 0 To 3
            bars(i).Left = x
            labels(i).Left = x
            labels(i).Width = bars(i).Width
            x += bars(i).Width + 6
        Next
    End Sub


    Friend Sub Display()
        Me.Show()
    End Sub
End Class
