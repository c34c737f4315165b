' Draws a list of rows onto an off-screen bitmap shown in a board panel, and colours each row by
' which of four modes is active (RenderFlags, DetailFlags, StatusFlags, MessageFlags). Loading
' disables the form and localizes it. It then builds run-time buttons in place of designer
' placeholders, loads the rows and activates the form. Pointer tracking keeps _selectedRow, where
' -1 means no row, and GetRowColors and the mouse handlers read it to decide the highlight.
' Closing ends the session and tears down the canvas and graphics before saving state.
Partial Friend Class PagedListForm
    Inherits System.Windows.Forms.Form
#Region " Codice generato da Progettazione Windows Form "
    Friend WithEvents Board As CanvasPanel
    ''' <summary>
    ''' Stays Nothing until StartHideTimer creates it; that Nothing check is what stops a second
    ''' call from making another timer.
    ''' </summary>
    Friend WithEvents HideTimer As System.Windows.Forms.Timer
    Friend WithEvents HintTimer As System.Windows.Forms.Timer
    Friend WithEvents CenterMarker As ActionButton
    Friend WithEvents ExplainButton As ActionButton
    Friend WithEvents RestartButton As ActionButton
    Friend WithEvents DelayTimer As System.Windows.Forms.Timer
#End Region
    ''' <summary>
    ''' Teardown runs in a fixed order: the canvas and its temp file are closed and graphics
    ''' released before state is saved and the resize timer stopped.
    ''' </summary>
    Friend Sub Form_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        SessionTracker.EndSession()
        CloseCanvas()
        ReleaseGraphics()
        MediaUtilities.ProcessFrame(True)
        SaveState()
        StopResizeTimer()
        ShowStatus()
    End Sub

    ''' <summary>
    ''' Stores the zoom index that UpdateTitle and DrawRowText use to look up RegionPainter.Sizes,
    ''' so it must be a valid index into that array. Rows are redrawn before the toolbar state is
    ''' reapplied.
    ''' </summary>
    Friend Sub SetSizeIndex(ByVal index As Integer)
        _zoomIndex = index
        Me.RedrawItems()
        Me.ApplyToolBarState()
    End Sub

    Friend Sub Board_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Board.MouseLeave
        Dim previousRow As Integer
        ' Captures the row before ClearSelection resets _selectedRow to -1, so the old row can
        ' still be repainted afterwards.
        previousRow = _selectedRow
        ClearSelection()
        HideHint()
        UpdateStatus(False, 0, False, False)
        ' Only a real row needs repainting; leaving while row 4 was hovered repaints row 4 with
        ' the highlight off.
        If previousRow <> -1 Then
            RowPainter.PaintRow(previousRow, False)
        End If
    End Sub

    Friend Sub CloseCanvas()
        ClearCanvas()
        DeleteTempFile()
    End Sub

    Friend Sub StartHideTimer()
        ' No timer is started while the board is locked.
        If GameBoard.IsLocked Then
            Exit Sub
        End If
        If HideTimer IsNot Nothing Then
            Exit Sub
        End If
        HideTimer = New System.Windows.Forms.Timer
        HideTimer.Interval = 300
        HideTimer.Enabled = True
    End Sub

    ''' <summary>
    ''' Counts True entries from index 1 up to GameBoard.ItemCount, so flags needs at least
    ''' ItemCount + 1 elements and index 0 is ignored. For flags {x, True, False, True} with
    ''' ItemCount 3 the count is 2. The ByRef count is overwritten, not added to.
    ''' </summary>
    Friend Sub CountChecked(ByVal flags As Boolean(), ByRef count As Integer)
        Dim i As Integer
        Dim total As Integer = 0
        For i = 1 To GameBoard.ItemCount
            If flags(i) Then
                total += 1
            End If
        Next
        count = total
    End Sub

    ''' <summary>
    ''' Swaps the designer placeholder for an ActionButton that copies its parent, bounds, anchor,
    ''' colour, tab order and text. It then disposes the placeholder and sets it to Nothing, so this
    ''' relies on the placeholder still existing and runs once per load.
    ''' </summary>
    Friend Sub CreateExplainButton()
        ExplainButton = New ActionButton
        With ExplainButton
            .Name = "ButtonSpiegazioni"
            ' The button stays hidden while it is set up and is shown only after BringToFront puts
            ' it above its siblings.
            .Visible = False
            .Parent = ExplainPlaceholder.Parent
            .Bounds = ExplainPlaceholder.Bounds
            .Anchor = ExplainPlaceholder.Anchor
            .ForeColor = ExplainPlaceholder.ForeColor
            .TabIndex = ExplainPlaceholder.TabIndex
            .Text = ExplainPlaceholder.Text
            .BringToFront()
            .Visible = True
        End With
        ExplainPlaceholder.Dispose()
        ExplainPlaceholder = Nothing
    End Sub

    ''' <summary>
    ''' Builds the back buffer at the board's current client size, taking its resolution from the
    ''' screen graphics. ItemGraphics draws into that bitmap rather than onto the screen, and the
    ''' bitmap keeps the size it had when created.
    ''' </summary>
    Friend Sub CreateBuffer()
        With Board
            Using screen As Graphics = .CreateGraphics
                _backBuffer = New Bitmap(.ClientRectangle.Width, .ClientRectangle.Height, screen)
            End Using
        End With
        ItemGraphics = Graphics.FromImage(_backBuffer)
        ItemGraphics.CompositingMode = Drawing2D.CompositingMode.SourceOver
    End Sub

    ''' <summary>
    ''' Each active mode runs its own click action. The checks are independent, so if several flags
    ''' are active, each action runs in this order.
    ''' </summary>
    Friend Sub Board_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Board.Click
        If RenderFlags.IsActive Then
            ResetBaseline()
        End If
        If DetailFlags.IsActive Then
            MarkSelection()
        End If
        If StatusFlags.IsActive Then
            OpenItemAtPointer(True)
        End If
        If MessageFlags.IsActive Then
            ShowReview()
        End If
    End Sub

    ''' <summary>
    ''' Shows the font size for the current zoom index as the title, or blanks the title while the
    ''' label is disabled.
    ''' </summary>
    Friend Sub UpdateTitle()
        With TitleLabel
            If .Enabled Then
                .Text = RegionPainter.Sizes(_zoomIndex).ToString()
            Else
                .Text = ""
            End If
        End With
    End Sub

    ''' <summary>
    ''' Ignored until SetUpList sets _isLoaded, so resizes during setup start no resize timer.
    ''' </summary>
    Friend Sub Form_Resized(ByVal sender As Object, ByVal e As System.EventArgs)
        If _isLoaded Then
            StartResizeTimer()
            Effects.Play(11, 5)
        End If
    End Sub

    ''' <summary>
    ''' Updates _selectedRow from the pointer position. An x beyond _contentWidth - 1 lies outside
    ''' the rows; there only the hint window is dismissed and the selection is left alone.
    ''' </summary>
    Friend Sub TrackPointer(ByVal button As System.Windows.Forms.MouseButtons, ByVal x As Integer, ByVal y As Integer)
        Dim row As Integer
        If x > _contentWidth - 1 Then
            If HintOptions.Enabled Then
                HintWindow.Dismiss()
                Exit Sub
            End If
        Else
            ' While a group is selected but no item in it, pointer moves leave the selection
            ' unchanged.
            If GameBoard.SelectedGroup <> -1 AndAlso GameBoard.SelectedItem = -1 Then
                Exit Sub
            End If
            HitTestRow(x, y, row)
            Dim newRow As Integer
            Dim oldRow As Integer = _selectedRow
            newRow = row
            _selectedRow = row
            ' Status is refreshed and the hint dismissed only when the row really changes. Staying
            ' off the rows (-1 to -1) or on the same row returns early, and entering from -1 only
            ' refreshes status. Moving from row 2 to row 5, or from row 2 off the rows, reaches
            ' the end.
            If oldRow = -1 AndAlso newRow = -1 Then
                Exit Sub
            End If
            If oldRow = -1 Then
                UpdateStatus(False, 0, False, False)
                Exit Sub
            End If
            If newRow <> -1 AndAlso oldRow = newRow Then
                Exit Sub
            End If
            UpdateStatus(False, 0, False, False)
            If HintOptions.Enabled Then
                HintWindow.Dismiss()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Picks the row's colours from the active mode. The blocks are not exclusive: each active mode
    ''' overwrites back and fore, so the last active one in the order Render, Detail, Status,
    ''' Message wins. With no mode active, both return the default Color value.
    ''' </summary>
    Friend Sub GetRowColors(ByVal index As Integer, ByVal group As Integer, ByRef rowBack As System.Drawing.Color, ByRef rowFore As System.Drawing.Color)
        Dim rowGroup As Integer
        Dim fore As System.Drawing.Color
        Dim isSolved As Boolean
        Dim back As System.Drawing.Color
        ' Render and Message modes compare the row's group with the group argument: the same group
        ' is highlighted and any other looks checked.
        If RenderFlags.IsActive Then
            rowGroup = RowGroups(index)
            If rowGroup = group Then
                back = _highlightBackColor
                fore = _highlightForeColor
            End If
            If rowGroup <> group Then
                back = _checkedBackColor
                fore = _checkedForeColor
            End If
        End If
        If DetailFlags.IsActive Then
            ' Detail mode highlights the hovered row; every other row looks checked or unchecked
            ' according to GameBoard.Checked.
            If index = _selectedRow Then
                back = _highlightBackColor
                fore = _highlightForeColor
            End If
            If index <> _selectedRow Then
                If GameBoard.Checked(index) = False Then
                    back = _uncheckedBackColor
                    fore = _uncheckedForeColor
                End If
                If GameBoard.Checked(index) = True Then
                    back = _checkedBackColor
                    fore = _checkedForeColor
                End If
            End If
        End If
        If StatusFlags.IsActive Then
            rowGroup = RowGroups(index)
            isSolved = GameBoard.GroupSolved(rowGroup)
            ' With no group selected, an unsolved group highlights only on the hovered row. With a
            ' group selected, its rows highlight unless it is solved, and solved groups look
            ' checked. For example, with unsolved group 3 selected, its rows highlight and rows of
            ' unsolved group 1 look unchecked.
            If GameBoard.SelectedGroup = -1 Then
                If isSolved = False Then
                    If index = _selectedRow Then
                        back = _highlightBackColor
                        fore = _highlightForeColor
                    End If
                    If index <> _selectedRow Then
                        back = _uncheckedBackColor
                        fore = _uncheckedForeColor
                    End If
                End If
                If isSolved = True Then
                    back = _checkedBackColor
                    fore = _checkedForeColor
                End If
            End If
            If GameBoard.SelectedGroup <> -1 Then
                If rowGroup = GameBoard.SelectedGroup Then
                    If isSolved = False Then
                        back = _highlightBackColor
                        fore = _highlightForeColor
                    End If
                    If isSolved = True Then
                        back = _checkedBackColor
                        fore = _checkedForeColor
                    End If
                End If
                If rowGroup <> GameBoard.SelectedGroup Then
                    If isSolved = False Then
                        back = _uncheckedBackColor
                        fore = _uncheckedForeColor
                    End If
                    If isSolved = True Then
                        back = _checkedBackColor
                        fore = _checkedForeColor
                    End If
                End If
            End If
        End If
        If MessageFlags.IsActive Then
            rowGroup = RowGroups(index)
            If rowGroup = group Then
                back = _highlightBackColor
                fore = _highlightForeColor
            End If
            If rowGroup <> group Then
                back = _checkedBackColor
                fore = _checkedForeColor
            End If
        End If
        rowBack = back
        rowFore = fore
    End Sub

    ''' <summary>
    ''' Same placeholder swap as CreateExplainButton, except that the text comes from SelectionNote
    ''' and the button is not brought to front.
    ''' </summary>
    Friend Sub CreateRestartButton()
        RestartButton = New ActionButton
        With RestartButton
            .Name = "ButtonRicominciaFase"
            .Visible = False
            .Parent = RestartPlaceholder.Parent
            .Bounds = RestartPlaceholder.Bounds
            .Anchor = RestartPlaceholder.Anchor
            .ForeColor = RestartPlaceholder.ForeColor
            .TabIndex = RestartPlaceholder.TabIndex
            .Text = SelectionNote
            .Visible = True
        End With
        RestartPlaceholder.Dispose()
        RestartPlaceholder = Nothing
    End Sub

    Friend Sub ClearSelection()
        _selectedRow = -1
    End Sub

    ''' <summary>
    ''' Places a 1x1 marker at the centre of RestartButton, so CreateRestartButton must run first.
    ''' For restart bounds at (100, 40) sized 80x30, the marker sits at (140, 55); integer division
    ''' drops halves. The marker is sent to the back and takes only anchor and tab order from its
    ''' placeholder.
    ''' </summary>
    Friend Sub CreateCenterMarker()
        CenterMarker = New ActionButton
        With CenterMarker
            .Visible = False
            .Parent = Me
            .Bounds = New System.Drawing.Rectangle(New System.Drawing.Point(RestartButton.Bounds.Left + RestartButton.Bounds.Width \ 2, RestartButton.Bounds.Top + RestartButton.Bounds.Height \ 2), New System.Drawing.Size(1, 1))
            .Anchor = MarkerPlaceholder.Anchor
            .TabIndex = MarkerPlaceholder.TabIndex
            .SendToBack()
            .Visible = True
        End With
        MarkerPlaceholder.Dispose()
        MarkerPlaceholder = Nothing
    End Sub

    ''' <summary>
    ''' Shortcuts get the first chance at the key; if they mark it handled, nothing else here runs.
    ''' </summary>
    Friend Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Session.Shortcuts.HandleKeyDown(e)
        Dim pressedKey As Keys
        If e.Handled = True Then
            Exit Sub
        End If
        pressedKey = e.KeyCode
        ' While some control is hovered, Enter on a focused toolbar reactivates the form and
        ' reselects that control.
        If HoveredControl IsNot Nothing Then
            If TypeOf FocusedControl Is System.Windows.Forms.ToolBar Then
                If pressedKey = Keys.Enter Then
                    Me.Activate()
                    Me.FocusedControl.Select()
                End If
            End If
        End If
        ' Enter on either run-time button clicks it and marks the key handled.
        If (Me.FocusedControl Is ExplainButton) Then
            If (pressedKey = Keys.Enter) Then
                ExplainButton.PerformClick()
                e.Handled = True
            End If
        End If
        If (Me.FocusedControl Is RestartButton) Then
            If (pressedKey = Keys.Enter) Then
                RestartButton.PerformClick()
                e.Handled = True
            End If
        End If
        ' B toggles the board view display whenever one exists, even if an earlier step handled
        ' the key.
        If e.KeyCode = Keys.B Then
            If BoardView.Current IsNot Nothing Then
                BoardView.Current.ToggleDisplay()
            End If
        End If
    End Sub

    Friend Sub RefreshAll(ByVal sender As Object, ByVal e As System.EventArgs)
        RefreshView.Apply(True, True, True)
    End Sub

    ''' <summary>
    ''' Draws the name of the row's group, not a per-row text, at the current zoom's font size. The
    ''' text is left-aligned, vertically centred and unwrapped within the row bounds on the back
    ''' buffer.
    ''' </summary>
    Friend Sub DrawRowText(ByVal index As Integer, ByVal textColor As System.Drawing.Color, ByVal rowBounds As System.Drawing.Rectangle)
        Dim group As Integer
        group = RowGroups(index)
        Dim rowText As String = GameBoard.GroupNames(group)
        Dim fontSize As Integer = RegionPainter.Sizes(_zoomIndex)
        TextPainter.DrawText(ItemGraphics, rowText, 1, fontSize, 0, textColor, rowBounds, StringAlignment.Near, StringAlignment.Center, StringFormatFlags.NoWrap, 3)
    End Sub

    ''' <summary>
    ''' The form is disabled and localized before SetUpList runs, so the explain placeholder's text
    ''' is already localized when it is copied onto the new button.
    ''' </summary>
    Friend Sub Form_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        RowPainter.Reset()
        Me.Enabled = False
        Cursor.Current = Cursors.WaitCursor
        _loadStarted = True
        LanguageHolder.Language.LocalizeWindow(Me)
        SetUpList()
    End Sub

    ''' <summary>
    ''' What Load does after the language step: the run-time buttons, the rows, the toolbar state
    ''' and the first drawing.
    ''' </summary>
    Friend Sub SetUpList()
        ' Order matters: CreateCenterMarker reads RestartButton's bounds, so it must follow
        ' CreateRestartButton.
        CreateExplainButton()
        CreateToolButtons()
        CreateRestartButton()
        CreateCenterMarker()
        AddCursorOverlay()
        LoadRows()
        ApplyToolBarState()
        ' The cursor is saved as the default only after setup, and _isLoaded then lets
        ' Form_Resized start the resize timer.
        _defaultCursor = Me.Cursor
        _isLoaded = True
        IsForwardingFocus = False
        ' Activation is run directly, with no sender, to finish the first display.
        OnFormActivated(Nothing, New System.EventArgs)
    End Sub

End Class
