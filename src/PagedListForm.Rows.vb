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

    Friend Sub LoadPages()
        ItemsPerPage = Board.Font.Height + 6
        PageCount = 0
        ReDim PageStarts(PageCount)
        _hasContent = PageCount > 0
        ConfigureScrollBar()
    End Sub

    ''' <summary>
    ''' Ends the load: the form comes back enabled unless the board is locked, then the scroll
    ''' range, texts and rows are refreshed.
    ''' </summary>
    Friend Sub OnPageChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Enabled = Not GameBoard.IsLocked
        Cursor.Current = _defaultCursor
        UpdateScrollBar()
        UpdateStatus(False, 0, True, True)
    End Sub

    Friend Sub CreateToolButtons()
        _selectPageButton.Pushed = RenderFlags.IsActive
        ToolBarButton2.Pushed = DetailFlags.IsActive
        ToolBarButton3.Pushed = StatusFlags.IsActive
        ToolBarButton4.Pushed = MessageFlags.IsActive
    End Sub

    ''' <summary>
    ''' Rows are 1-based and ItemsPerPage pixels tall, scrolled by ItemScrollBar.Value. Gives -1
    ''' outside the rows or left of the list.
    ''' </summary>
    Friend Sub HitTestRow(ByVal x As Integer, ByVal y As Integer, ByRef row As Integer)
        row = -1
        If ItemsPerPage <= 0 OrElse x < 0 OrElse y < 0 OrElse x > _contentWidth - 1 Then Return
        Dim hit As Integer = (y + ItemScrollBar.Value) \ ItemsPerPage + 1
        If hit <= PageCount Then row = hit
    End Sub

    Friend Sub RedrawItems()
        If ItemsPerPage <= 0 OrElse Board.ClientRectangle.Width <= 0 OrElse Board.ClientRectangle.Height <= 0 Then Return
        If _backBuffer Is Nothing OrElse _backBuffer.Size <> Board.ClientRectangle.Size Then
            ReleaseGraphics()
            CreateBuffer()
        End If
        ItemGraphics.Clear(Board.BackColor)
        Dim group As Integer = -1
        If _selectedRow > 0 AndAlso _selectedRow <= PageCount Then group = PageStarts(_selectedRow)
        Dim rowBack, rowFore As Color
        For row As Integer = 1 To PageCount
            Dim rowBounds As New Rectangle(0, (row - 1) * ItemsPerPage - ItemScrollBar.Value, _contentWidth, ItemsPerPage)
            If rowBounds.Bottom > 0 AndAlso rowBounds.Top < Board.ClientRectangle.Height Then
                GetRowColors(row, group, rowBack, rowFore)
                FillArea(rowBack, rowBounds)
                DrawRowText(row, rowFore, rowBounds)
                DrawSeparator(rowBounds)
            End If
        Next
        Board.Invalidate()
    End Sub

    Friend Sub PaintBoard(ByVal g As Graphics, ByVal sender As Object)
        If _backBuffer IsNot Nothing Then
            g.DrawImageUnscaled(_backBuffer, 0, 0)
        End If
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

    Friend Sub HighlightRow(ByVal index As Integer, ByVal x As Integer, ByVal y As Integer)
        RedrawItems()
    End Sub

    Friend Sub HideHint()
        If HintOptions.Enabled Then
            HintWindow.Dismiss()
        End If
    End Sub

    ''' <summary>
    ''' Modes 1 and 4 colour rows by the group under the pointer, so a new row repaints the list.
    ''' </summary>
    Friend Sub TrackTopicHover(ByVal button As MouseButtons, ByVal x As Integer, ByVal y As Integer)
        Dim row As Integer
        If x > _contentWidth - 1 Then Return
        HitTestRow(x, y, row)
        If row = _selectedRow Then Return
        _selectedRow = row
        UpdateStatus(False, 0, False, False)
    End Sub

    Friend Sub TrackFileHover(ByVal button As MouseButtons, ByVal x As Integer, ByVal y As Integer)
        TrackTopicHover(button, x, y)
    End Sub

    Friend Sub MarkSelection()
        If _selectedRow < 1 OrElse _selectedRow > PageCount Then Return
        GameBoard.Checked(_selectedRow) = Not GameBoard.Checked(_selectedRow)
        RedrawItems()
    End Sub

    Friend Sub ShowReview()
    End Sub

    Friend Sub OpenSelectedItem()
    End Sub

    ''' <summary>
    ''' Up/Left and Down/Right move one row, PageUp and PageDown one screenful, Home and End to
    ''' the ends; the new row is scrolled into view.
    ''' </summary>
    Friend Sub MoveSelection(ByVal key As Keys)
        If PageCount = 0 OrElse ItemsPerPage <= 0 Then Return
        Dim shown As Integer = Math.Max(1, Board.ClientRectangle.Height \ ItemsPerPage)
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
                row = PageCount
        End Select
        _selectedRow = Math.Min(Math.Max(row, 1), PageCount)
        ScrollToItem(PageStarts(_selectedRow))
        RedrawItems()
    End Sub

    Friend Sub FocusControl(ByVal sender As Object)
        Dim target As Control = CType(sender, Control)
        ItemPanel = target
        FocusAnimator.Animate(3, target, ItemPanel, ActiveControl)
    End Sub

    Friend Sub SaveState()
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
    ''' Starts the banner label blinking; OnAlternateColorClick swaps its colour on each tick.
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
