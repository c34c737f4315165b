' Lays out and drives a form with four single-button tool bars, two vertical scroll bars and a
' drawing surface, Board, whose rows map to item indexes through RowGroups. Enter or a click on a
' tool bar pushes its button, releases the other three through ReleaseToolBarButtons and activates
' the matching view. Mouse moves and keys on Board go to whichever of RenderFlags, DetailFlags,
' StatusFlags or MessageFlags is active. A Board size change recomputes _contentWidth, which
' scroll bar layout, hover tracking and icon drawing all read, then redraws. ItemGraphics and
' _backBuffer are shared drawing state that ReleaseGraphics frees together.
Partial Friend Class PagedListForm
    Inherits Form

#Region "变量定义"
#Region "系统变量"

    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents _unusedLabel As System.Windows.Forms.Label

    Friend WithEvents ToolBar4 As System.Windows.Forms.ToolBar
    Friend WithEvents ToolBarButton4 As System.Windows.Forms.ToolBarButton
    Friend WithEvents ToolBar3 As System.Windows.Forms.ToolBar
    Friend WithEvents ToolBarButton3 As System.Windows.Forms.ToolBarButton
    Friend WithEvents ToolBar2 As System.Windows.Forms.ToolBar
    Friend WithEvents ToolBarButton2 As System.Windows.Forms.ToolBarButton
    Friend WithEvents ToolBar1 As System.Windows.Forms.ToolBar
    Friend WithEvents _selectPageButton As System.Windows.Forms.ToolBarButton
    Friend WithEvents ItemScrollBar As System.Windows.Forms.VScrollBar
    Friend WithEvents BottomScrollBar As System.Windows.Forms.VScrollBar
    Friend WithEvents PlaceholderButton As System.Windows.Forms.Button
    Friend WithEvents TitleLabel As System.Windows.Forms.Label
    Friend WithEvents CursorOverlay As ActionButton
#End Region

    ''' <summary>
    ''' Board client coordinates of the last mouse move, written only by OnMouseMove.
    ''' </summary>
    Friend _mouseY As Integer
    Friend _mouseX As Integer

    ''' <summary>
    ''' Index into RegionPainter.ZoomFactors that converts between screen x and GameBoard.ScaledX in
    ''' both directions; ShowStatus copies it to FileOptions.ZoomIndex.
    ''' </summary>
    Friend _zoomIndex As Integer
    ''' <summary>
    ''' Paired with _pendingImageIndex: OnFormClosed applies that image to this button and then
    ''' clears it, so the image is applied at most once.
    ''' </summary>
    Friend _pendingButton As ToolBarButton
    Friend _backBuffer As Bitmap
    ''' <summary>
    ''' When False, a Board resize only relays out the scroll bars and does not call RedrawItems.
    ''' </summary>
    Friend _hasContent As Boolean
    Friend _blinkLabel As Label
    ''' <summary>
    ''' Pixel height of one row; UpdateScrollBar, DrawOpenItemIcon and OpenItemAtPointer all convert
    ''' between rows and pixels with it.
    ''' </summary>
    Friend RowHeight As Integer

    ''' <summary>
    ''' While True, LayoutScrollBars returns at once, so no relayout happens during that time.
    ''' </summary>
    Friend IsSizeMoving As Boolean
    ''' <summary>
    ''' OnBlinkTick alternates this between 1 and 2; any other value makes the tick do nothing.
    ''' </summary>
    Friend _blinkState As Integer
    ''' <summary>
    ''' When 0, UpdateScrollBar pins the first and last scroll positions to 0.
    ''' </summary>
    Friend RowCount As Integer
    Friend IsForwardingFocus As Boolean
    ''' <summary>
    ''' Drawing target for FillArea and DrawOpenItemIcon; both use it directly, so it must be set
    ''' before they run.
    ''' </summary>
    Friend ItemGraphics As Graphics

    ''' <summary>
    ''' Side of the square icon; DrawOpenItemIcon keeps it fully inside 0 to _contentWidth
    ''' horizontally.
    ''' </summary>
    Friend Const ImageSize As Integer = 32
    ''' <summary>
    ''' Maps a row from HitTestRow to an item index, which is then used for GameBoard.ItemPaths,
    ''' highlighting and ItemPreview.
    ''' </summary>
    Friend RowGroups() As Integer

    Friend _pendingImageIndex As Integer
    ''' <summary>
    ''' Row that TrackDirectoryHover last saw under the pointer, or -1 for none.
    ''' </summary>
    Friend _selectedRow As Integer
    ''' <summary>
    ''' Board client width minus the item scroll bar and a 3 pixel gap on each side; for example,
    ''' width 400 with a 17 pixel bar gives 377.
    ''' </summary>
    Friend _contentWidth As Integer
#End Region

#Region "自定义窗口动态改变大小"

    ''' <summary>
    ''' Each object is disposed and set to Nothing, so a second call does nothing. The Graphics is
    ''' released before the Bitmap.
    ''' </summary>
    Friend Sub ReleaseGraphics()
        If ItemGraphics IsNot Nothing Then
            ItemGraphics.Dispose()
            ItemGraphics = Nothing
        End If
        If _backBuffer IsNot Nothing Then
            _backBuffer.Dispose()
            _backBuffer = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Enter on a tool bar acts like pushing its one button, but only when it is not already
    ''' pushed. ReleaseToolBarButtons gets False in the position of this bar's button and True for
    ''' the other three. Unlike the click handler, it passes True as the first argument to the
    ''' view's activation. Only Enter is marked handled.
    ''' </summary>
    Friend Sub OnToolBarKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        MediaUtilities.ProcessFrame(False)
        Dim bar As System.Windows.Forms.ToolBar
        bar = sender
        If e.KeyCode = Keys.Enter Then
            If bar Is ToolBar1 Then
                If _selectPageButton.Pushed Then
                End If
                If Not _selectPageButton.Pushed Then
                    _selectPageButton.Pushed = True
                    ReleaseToolBarButtons(False, True, True, True)
                    TopicView.Activate(True, True)
                End If
            End If
            If bar Is ToolBar2 Then
                If ToolBarButton2.Pushed Then
                End If
                If Not ToolBarButton2.Pushed Then
                    ToolBarButton2.Pushed = True
                    ReleaseToolBarButtons(True, False, True, True)
                    LabelPainter.ActivateDirectory(True, True)
                End If
            End If
            If bar Is ToolBar3 Then
                If ToolBarButton3.Pushed Then
                End If
                If Not ToolBarButton3.Pushed Then
                    ToolBarButton3.Pushed = True
                    ReleaseToolBarButtons(True, True, False, True)
                    LabelPainter.ActivateStation(True, True)
                End If
            End If
            If bar Is ToolBar4 Then
                If ToolBarButton4.Pushed Then
                End If
                If Not ToolBarButton4.Pushed Then
                    ToolBarButton4.Pushed = True
                    ReleaseToolBarButtons(True, True, True, False)
                    FileView.Activate(True, True)
                End If
            End If
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Splits the Board height below a reserved band of 15 + TitleLabel.Height + 3 pixels. The item
    ''' bar gets two thirds and the bottom bar gets the rest. With height 318 and a 20 pixel title,
    ''' 280 remains, so the item bar is 186 at y 3, the bottom bar is 94 at y 195 and the title goes
    ''' to y 295.
    ''' </summary>
    Friend Sub LayoutScrollBars()
        If IsSizeMoving = True Then Return
        '重新调整滚动条尺寸
        Dim x As Integer
        Dim y As Integer
        Dim bottomBarHeight As Integer
        Dim itemBarHeight As Integer
        Dim y1 As Integer '滚动条1按钮的纵坐标
        Dim y2 As Integer '滚动条2按钮的纵坐标

        ' Places the bars and title just right of the content area, so _contentWidth must already
        ' be current.
        x = _contentWidth + 3
        Dim reservedHeight As Integer
        reservedHeight = 15 + TitleLabel.Height + 3
        itemBarHeight = (Board.ClientRectangle.Height - reservedHeight) * 2 \ 3
        bottomBarHeight = Board.ClientRectangle.Height - reservedHeight - itemBarHeight

        y1 = 3
        y2 = y1 + itemBarHeight + 6
        y = y2 + bottomBarHeight + 6

        With ItemScrollBar
            .Bounds = New Rectangle(x, y1, .Width, itemBarHeight)
            .Update()
        End With

        With BottomScrollBar
            .Bounds = New Rectangle(x, y2, .Width, bottomBarHeight)
            .Update()
        End With

        With TitleLabel
            .Left = x
            .Top = y
            .Update()
        End With

    End Sub

    ''' <summary>
    ''' When the clicked button is pushed as the event arrives, the other three are released and its
    ''' view is activated. When it arrives unpushed, it is forced back to pushed and nothing else
    ''' happens, so clicking the active tab cannot leave all four tabs up.
    ''' </summary>
    Friend Sub OnToolBarButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs)
        MediaUtilities.ProcessFrame(False)
        If e.Button Is _selectPageButton Then
            If _selectPageButton.Pushed Then
                ReleaseToolBarButtons(False, True, True, True)
                TopicView.Activate(False, True)
            End If
            If Not _selectPageButton.Pushed Then
                _selectPageButton.Pushed = True
                Return
            End If
        End If
        If e.Button Is ToolBarButton2 Then
            If ToolBarButton2.Pushed Then
                ReleaseToolBarButtons(True, False, True, True)
                LabelPainter.ActivateDirectory(False, True)
            End If
            If Not ToolBarButton2.Pushed Then
                ToolBarButton2.Pushed = True
                Return
            End If
        End If
        If e.Button Is ToolBarButton3 Then
            If ToolBarButton3.Pushed Then
                ReleaseToolBarButtons(True, True, False, True)
                LabelPainter.ActivateStation(False, True)
            End If
            If Not ToolBarButton3.Pushed Then
                ToolBarButton3.Pushed = True
                Return
            End If
        End If
        If e.Button Is ToolBarButton4 Then
            If ToolBarButton4.Pushed Then
                ReleaseToolBarButtons(True, True, True, False)
                FileView.Activate(False, True)
            End If
            If Not ToolBarButton4.Pushed Then
                ToolBarButton4.Pushed = True
                Return
            End If
        End If
    End Sub

    ''' <summary>
    ''' Pointer positions on or right of _contentWidth are ignored and the previous selection stays.
    ''' _selectedRow is updated before the cases are checked: leaving all rows clears the highlight
    ''' and the old preview; staying on the same row does nothing; moving to another row clears the
    ''' old row before highlighting the new one.
    ''' </summary>
    Friend Sub TrackDirectoryHover(ByVal button As MouseButtons, ByVal x As Integer, ByVal y As Integer)
        Dim newIndex As Integer
        Dim row As Integer
        Dim oldIndex As Integer
        If x > _contentWidth - 1 Then Return
        HitTestRow(x, y, row)
        Dim newRow As Integer
        Dim oldRow As Integer
        oldRow = _selectedRow
        newRow = row
        _selectedRow = row
        If oldRow <> -1 Then
            ' HitTestRow must give -1 or a valid index into RowGroups.
            oldIndex = RowGroups(oldRow)
        End If
        If newRow <> -1 Then
            newIndex = RowGroups(newRow)
        End If
        If oldRow = -1 AndAlso newRow = -1 Then Return
        If oldRow <> -1 AndAlso newRow = -1 Then
            ClearHighlight()
            UpdateStatus(False, 0, False, False)
            ItemPreview.SetActive(oldIndex, False)
            Return
        End If
        If oldRow <> -1 AndAlso newRow <> -1 Then
            If oldRow = newRow Then Return
            ClearHighlight()
            ItemPreview.SetActive(oldIndex, False)
        End If
        ' Reached only when a new row is entered, so the sound and preview activation happen once
        ' per row change, not on every move.
        HighlightRow(newIndex, x, y)
        GameBoard.RowHighlighted(newIndex) = True
        Effects.Play(11, 3)
        UpdateStatus(False, 0, False, False)
        ItemPreview.SetActive(newIndex, True)
    End Sub

    Friend Sub NextButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles NextButton.Click
        RenderQueue.Next()
    End Sub

    ''' <summary>
    ''' ApplyColors fills the two colours from the number and selection state. An enabled label
    ''' shows, for example, 3/12 for number 3 with a total of 12, and a disabled label is blanked.
    ''' </summary>
    Friend Sub SetLabelColors(ByVal number As Integer, ByVal isSelected As Boolean, ByVal label As System.Windows.Forms.Label)
        Dim foreColor As Color
        Dim backColor As Color
        ApplyColors(number, isSelected, backColor, foreColor)
        With label
            .BackColor = backColor
            .ForeColor = foreColor
            If .Enabled Then
                .Text = number.ToString() & "/" & GameBoard.TotalCount.ToString()
            End If
            If Not .Enabled Then
                .Text = ""
            End If
            .Update()
        End With
    End Sub

    ''' <summary>
    ''' Places the icon so its right edge sits at the zoomed x of the opened item. ScaledX 100 at
    ''' zoom 1.5 gives 150 - 32 = 118. With _contentWidth 377, an x of 360 is pulled back to 345,
    ''' and a negative x becomes 0.
    ''' </summary>
    Friend Sub DrawOpenItemIcon()
        Dim y As Integer
        Dim rect As Rectangle
        Dim x As Integer
        x = CInt(GameBoard.ScaledX * RegionPainter.ZoomFactors(_zoomIndex) - ImageSize)
        If x < 0 Then
            x = 0
        End If
        If x + ImageSize > _contentWidth Then
            x = _contentWidth - ImageSize
        End If
        y = (GameBoard.CurrentRow - 1) * RowHeight - ItemScrollBar.Value
        Dim img As Image
        ' Inverts OpenItemAtPointer: with RowHeight 20, row 3 and scroll 10, y is 30; RowOffset
        ' 0.75 gives top 30 + 15 - 16 = 29, so the 32 pixel image is centred on the clicked
        ' height.
        Dim top As Integer = CInt(y + GameBoard.RowOffset * RowHeight - 16)
        rect = New Rectangle(x, top, ImageSize, ImageSize)
        ' The image list depends on whether the board is playing; the two checks are exclusive, so
        ' exactly one image is chosen.
        If GameBoard.IsPlaying Then
            img = TeacherPlayerSettings.CurrentRecord.PlayingImages.Images(FontSettings.PlayingIconIndex)
        End If
        If Not GameBoard.IsPlaying Then
            img = TeacherPlayerSettings.CurrentRecord.IdleImages.Images(IconIndexes.IdleIndex)
        End If
        ItemGraphics.DrawImage(img, rect)
    End Sub

    Friend Sub OnFormClosed(ByVal sender As Object, ByVal e As System.EventArgs)
        ' State is saved before the pending button image is applied.
        SaveState()
        If _pendingButton IsNot Nothing Then
            SetButtonImage(_pendingButton, _pendingImageIndex)
            _pendingButton = Nothing
        End If
    End Sub

    Friend Sub OnMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Board.MouseMove
        ' Kept for OpenItemAtPointer, which opens the item under the last mouse position when Enter
        ' is pressed.
        _mouseX = e.X
        _mouseY = e.Y
        ' Each flag is tested separately, so every active mode receives the same move.
        If RenderFlags.IsActive Then
            TrackTopicHover(e.Button, e.X, e.Y)
        End If
        If DetailFlags.IsActive Then
            TrackDirectoryHover(e.Button, e.X, e.Y)
        End If
        If StatusFlags.IsActive Then
            TrackPointer(e.Button, e.X, e.Y)
        End If
        If MessageFlags.IsActive Then
            TrackFileHover(e.Button, e.X, e.Y)
        End If
    End Sub

    ''' <summary>
    ''' Creates a 1 by 1 ActionButton at the centre of RestartButton and gives it
    ''' PlaceholderButton's anchor and tab position, then disposes the placeholder. Because the
    ''' placeholder is then set to Nothing, this can run only once, and only while the placeholder
    ''' exists. It is hidden during setup and sent behind the other controls.
    ''' </summary>
    Friend Sub AddCursorOverlay()
        CursorOverlay = New ActionButton()
        CursorOverlay.Visible = False
        CursorOverlay.Parent = Me
        Dim center As Point
        With RestartButton.Bounds
            center = New Point(.Left + .Width \ 2, .Top + .Height \ 2)
        End With
        CursorOverlay.Bounds = New Rectangle(center, New Size(1, 1))
        CursorOverlay.Anchor = PlaceholderButton.Anchor
        CursorOverlay.TabIndex = PlaceholderButton.TabIndex
        CursorOverlay.SendToBack()
        CursorOverlay.Visible = True
        PlaceholderButton.Dispose()
        PlaceholderButton = Nothing
    End Sub

    ''' <summary>
    ''' Entering Board or either button refreshes the view and then moves focus to the control under
    ''' the pointer.
    ''' </summary>
    Friend Sub OnControlMouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Board.MouseEnter, NextButton.MouseEnter, RestartButton.MouseEnter
        RefreshView.Apply(True, True, True)
        FocusControl(sender)
    End Sub

    ''' <summary>
    ''' A tick in state 1 sets the label to offColor and moves to state 2; a tick in state 2
    ''' restores RangeStart.HighlightColor and moves to state 1.
    ''' </summary>
    Friend Sub OnBlinkTick(ByVal sender As Object, ByVal e As System.EventArgs) Handles BlinkTimer.Tick
        Dim offColor As Color
        If _blinkState = 1 Then
            _blinkLabel.BackColor = offColor
            _blinkState = 2
            Return
        End If
        If _blinkState = 2 Then
            _blinkLabel.BackColor = RangeStart.HighlightColor
            _blinkState = 1
            Return
        End If
    End Sub

    ''' <summary>
    ''' Options 41 to 44 each enable one tool bar together with its button and label. The button
    ''' images start at indexes 0, 3, 6 and 9, three apart per button. Board, both scroll bars and
    ''' the title are always enabled.
    ''' </summary>
    Friend Sub ApplyToolBarState()
        Dim isOn As Boolean
        isOn = ColorPalette.Options(41)
        _selectPageButton.Enabled = isOn
        _unusedLabel.Enabled = isOn
        isOn = ColorPalette.Options(42)
        ToolBarButton2.Enabled = isOn
        Label2.Enabled = isOn
        isOn = ColorPalette.Options(43)
        ToolBarButton3.Enabled = isOn
        Label3.Enabled = isOn
        isOn = ColorPalette.Options(44)
        ToolBarButton4.Enabled = isOn
        Label4.Enabled = isOn
        Board.Enabled = True
        ItemScrollBar.Enabled = True
        BottomScrollBar.Enabled = True
        TitleLabel.Enabled = True
        SetButtonImage(_selectPageButton, 0)
        SetButtonImage(ToolBarButton2, 3)
        SetButtonImage(ToolBarButton3, 6)
        SetButtonImage(ToolBarButton4, 9)
        ToolBar1.Enabled = ColorPalette.Options(41)
        ToolBar2.Enabled = ColorPalette.Options(42)
        ToolBar3.Enabled = ColorPalette.Options(43)
        ToolBar4.Enabled = ColorPalette.Options(44)
    End Sub

    Friend Sub ResetBaseline()
    End Sub

    ''' <summary>
    ''' RedrawItems runs only when the new value differs from the current one, so repeated scroll
    ''' events at the same position cost nothing.
    ''' </summary>
    Friend Sub OnScrollValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs)
        MediaUtilities.ProcessFrame(True)
        If e.NewValue <> ItemScrollBar.Value Then
            ItemScrollBar.Value = e.NewValue
            RedrawItems()
        End If
    End Sub

    ''' <summary>
    ''' CenterMarker passes focus through ToolBar1 to the player form's PlayButton; CursorOverlay
    ''' passes it through RestartButton to its StopButton.
    ''' </summary>
    Friend Sub OnMarkerGotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles CursorOverlay.GotFocus, CenterMarker.GotFocus
        ' IsForwardingFocus is True only while focus is being moved on. The last Select leaves
        ' focus on the main player.
        IsForwardingFocus = True
        Dim ctl As Control
        ctl = sender
        If ctl Is CenterMarker Then
            ToolBar1.Select()
            FormRegistry.PlayerForm.PlayButton.Select()
        End If
        If ctl Is CursorOverlay Then
            RestartButton.Select()
            FormRegistry.PlayerForm.StopButton.Select()
        End If
        IsForwardingFocus = False
    End Sub

    ''' <summary>
    ''' With i at 1, Maximum is 16 and LargeChange is 1, so the reachable values are 0 to 16, which
    ''' gives 17 positions.
    ''' </summary>
    Friend Sub ConfigureScrollBar()
        Dim i As Integer
        i = 1
        With BottomScrollBar
            .Minimum = 0
            .Maximum = 2 * 8 + i - 1
            .SmallChange = 1
            .LargeChange = i
        End With
    End Sub

    Friend Sub ShowStatus()
        FileOptions.ZoomIndex = _zoomIndex
        Effects.Play(11, 6)
    End Sub

    ''' <summary>
    ''' In DetailFlags or StatusFlags mode the navigation keys go to MoveSelection. Enter opens the
    ''' selected item in DetailFlags mode, or the item under the last pointer position in
    ''' StatusFlags mode. Only keys acted on are marked handled.
    ''' </summary>
    Friend Sub OnBoardKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        '处理内容窗口的焦点、高亮和光标等
        Select Case e.KeyCode()
            Case Keys.Up, Keys.Down, Keys.Left, Keys.Right, Keys.PageUp, Keys.PageDown, Keys.Home, Keys.End
                If RenderFlags.IsActive Then
                End If
                If DetailFlags.IsActive Then
                    MoveSelection(e.KeyCode())
                    e.Handled = True
                End If
                If StatusFlags.IsActive Then
                    MoveSelection(e.KeyCode())
                    e.Handled = True
                End If
                If MessageFlags.IsActive Then
                End If
        End Select

        If e.KeyCode = Keys.Enter Then
            If RenderFlags.IsActive Then
            End If
            If DetailFlags.IsActive Then
                OpenSelectedItem()
                e.Handled = True
            End If
            If StatusFlags.IsActive Then
                OpenItemAtPointer(True)
                e.Handled = True
            End If
            If MessageFlags.IsActive Then
            End If
        End If
    End Sub

    Friend Sub OnBoardPaint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        ' All painting is done in PaintBoard with the paint event's Graphics and the sending
        ' control.
        PaintBoard(e.Graphics, sender)
    End Sub

    Friend Sub OnBoardSizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Board.SizeChanged
        ' For example, width 400 with a 17 pixel bar gives 377. The width is set before
        ' LayoutScrollBars, which positions the bars from it.
        _contentWidth = Board.ClientRectangle.Width - 3 - ItemScrollBar.Width - 3
        LayoutScrollBars()
        If _hasContent Then
            RedrawItems()
        End If
    End Sub

    Friend Sub UpdateScrollBar()
        '处理垂直方向
        Dim pageStep, lastValue, firstValue As Integer
        Dim clientHeight As Integer

        clientHeight = Board.ClientRectangle.Height

        If RowCount = 0 Then
            firstValue = 0
            lastValue = 0
        End If
        If RowCount > 0 Then
            firstValue = 0
            ' The last scroll position is the content height minus the whole rows that fit, e.g.
            ' 10 rows of 20 and height 130 give 200 - 6*20 = 80. RowHeight must be nonzero or
            ' these divisions throw.
            lastValue = RowCount * RowHeight - (clientHeight \ RowHeight) * RowHeight
            If lastValue < firstValue Then lastValue = firstValue
        End If

        ' A page is the whole rows that fit, at least one row, and at most the scroll range plus
        ' one. In the example this is 120, capped to 81.
        pageStep = (Board.ClientRectangle.Height \ RowHeight) * RowHeight
        If pageStep < RowHeight Then pageStep = RowHeight
        If pageStep > lastValue - firstValue + 1 Then pageStep = lastValue - firstValue + 1

        With ItemScrollBar
            .Minimum = firstValue
            ' A scroll bar can reach only Maximum - LargeChange + 1, so adding pageStep - 1 makes
            ' lastValue the last reachable value. In the example, Maximum is 80 + 81 - 1 = 160.
            .Maximum = lastValue + pageStep - 1
            .SmallChange = RowHeight
            .LargeChange = pageStep
        End With

        ' After a resize shrinks the range, the current value is pulled back to the last reachable
        ' one; in the example, 150 becomes 80.
        With ItemScrollBar
            If .Value > .Maximum - .LargeChange + 1 Then
                .Value = .Maximum - .LargeChange + 1
            End If
        End With

    End Sub

    ''' <summary>
    ''' Uses the stored pointer position rather than an event, so it works from Enter as well as
    ''' from the mouse. ScaledX divides by the zoom, undoing the multiplication in DrawOpenItemIcon.
    ''' </summary>
    Friend Sub OpenItemAtPointer(ByVal openNow As Boolean)
        Dim x As Integer
        Dim y As Integer
        Dim row As Integer
        x = _mouseX
        y = _mouseY
        HitTestRow(x, y, row)
        GameBoard.ScaledX = x / RegionPainter.ZoomFactors(_zoomIndex)
        GameBoard.CurrentRow = row
        Dim rowTop As Integer
        rowTop = (row - 1) * RowHeight - ItemScrollBar.Value
        ' Stores the position as a fraction of a row, so DrawOpenItemIcon can place the image again
        ' after a scroll or zoom change.
        GameBoard.RowOffset = (y - rowTop) / RowHeight

        Dim item As Integer
        ' A miss (row -1) gives item -1 and no path lookup, so RowGroups and ItemPaths are indexed
        ' only for a real row.
        If row = -1 Then
            item = -1
        End If
        If row <> -1 Then
            item = RowGroups(row)
        End If
        Dim itemPath As String
        If item = -1 Then itemPath = ""
        If item <> -1 Then
            itemPath = GameBoard.ItemPaths(item)
        End If

        Navigator.OpenItem(2, 0, 0, item, itemPath, openNow)
    End Sub

    Friend Sub FillArea(ByVal fillColor As Color, ByVal area As Rectangle)
        ' A new brush is created and disposed for each fill.
        Using brush As New SolidBrush(fillColor)
            ItemGraphics.FillRectangle(brush, area)
        End Using
    End Sub

    Friend Sub DeleteTempFile()
        ' Returns early for that handle value. Otherwise the handle is flushed and closed before
        ' the file is deleted.
        If PathTable.CurrentHandle = &H80000000 Then Return
        PageFlusher.Flush(PathTable.CurrentHandle)
        AudioLoader.Close(PathTable.CurrentHandle)
        ' Because errors are ignored from here on, a failed delete still lets TempFilePath be
        ' cleared.
        On Error Resume Next
        IO.File.Delete(FileOptions.TempFilePath)
        FileOptions.TempFilePath = ""
    End Sub
#End Region
End Class
