' Drives a cell-based view hosted on ViewHost, along with up to four Windows Media Player controls
' held in Players(1..4). Key and mouse handlers turn pointer and keyboard input into cell
' navigation, entry selection and marking, and in-place editing of the selected cell's text box.
' ResizeToScreen fits the window to the screen's working area. Most shared state lives in 1-based
' GameBoard arrays indexed by cell or entry, plus the per-player start and stop flags on this
' form. InitializeLayout parents and configures the controls, then sets the load and resize flags
' before StartupTasks.Run.
Option Strict Off
Imports VB = Microsoft.VisualBasic
Imports System.Runtime.InteropServices
Imports System.IO
Imports WMPLib
Imports System.Management
Imports Microsoft.Win32


Partial Friend Class AudioPlayerForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Filled by InitializeSession, from IdentityHelper.GetName when GameBoard.UseRegionName is set
    ''' and from MediaUtilities.BuildIdentifier otherwise.
    ''' </summary>
    Friend LyricsText As String
    ''' <summary>
    ''' Indexed 1 to 4 to match Players; only Player_PlayStateChange sets an element, and only after
    ''' the matching HasStartedPlaying element is True.
    ''' </summary>
    Friend HasStoppedPlaying() As Boolean
    ''' <summary>
    ''' InitializeLayout sets this True before any edit can run.
    ''' </summary>
    Friend CanAutoSelect As Boolean
    Friend HasStartedPlaying() As Boolean
    ''' <summary>
    ''' InitializeLayout reparents elements from index 1 upward, so element 0 is not touched there.
    ''' </summary>
    Friend ToolButtons() As System.Windows.Forms.Button
    Friend SlotPanels() As System.Windows.Forms.Panel
    Friend IsLayoutEnabled As Boolean
    ''' <summary>
    ''' Set True at the end of InitializeLayout and cleared as soon as EditCurrentCell starts.
    ''' </summary>
    Friend IsFirstResize As Boolean
    Friend IsPlaylistLoaded As Boolean
    Friend IsMasterLoaded As Boolean
    Friend SlotItems() As ItemSlot
    Friend Players() As AxWMPLib.AxWindowsMediaPlayer
    ''' <summary>
    ''' Receives the tick value from Clock.GetTicks during InitializeSession.
    ''' </summary>
    Friend SessionStamp As Long

    Friend WithEvents PrimaryButton As System.Windows.Forms.Button
    Friend WithEvents SecondButton As System.Windows.Forms.Button
    Friend WithEvents PaintPanel As System.Windows.Forms.Panel
    Friend WithEvents PageScrollBar As System.Windows.Forms.VScrollBar
    Friend WithEvents SlidePanel As System.Windows.Forms.Panel
    Friend WithEvents InternetPanel As System.Windows.Forms.Panel
    Friend WithEvents MediaPanel As System.Windows.Forms.Panel
    Friend WithEvents TrackList As ListCell
    Friend WithEvents HeaderCanvas As CanvasPanel

    ''' <summary>
    ''' Takes the pointer position, passes it through HitTestPoint, and resolves an entry with
    ''' LineBuffer.FindIndex; an entry of -1 clears the cell under the pointer instead.
    ''' </summary>
    Friend Sub ToggleEntry()
        Dim row As Integer
        Dim entry As Integer
        Dim loadCount As Integer = LoadCounter.Loads
        Dim page As Integer = PointerX
        row = PointerY
        HitTestPoint(page, row)
        LineBuffer.FindIndex(HitKind, HitTarget, entry)
        If entry = -1 Then
            ClearCell(page, row)
            Exit Sub
        End If
        If Not GameBoard.EntrySelected(entry) Then
            GameBoard.EntrySelected(entry) = True
        Else
            GameBoard.EntrySelected(entry) = False
        End If
        ' The sound and the status refresh run in both directions of the toggle; only what follows
        ' depends on the new state.
        Effects.Play(11, 3)
        ListForms.PagedList.UpdateStatus(False, 0, False, False)
        ' A newly selected entry gets page link styles; a deselected one marks the document dirty
        ' and updates its marker. For example, if entry 7 was selected it becomes False, so
        ' SetDirty and EntryMarker.Update(7, False) run and no styles are applied.
        If GameBoard.EntrySelected(entry) Then ApplyPageLinkStyles(entry, page, row)
        If Not GameBoard.EntrySelected(entry) Then
            SetDirty(True)
            EntryMarker.Update(entry, False)
        End If
    End Sub

    ''' <summary>
    ''' Works on a copy of the track record at GameBoard.RecordIndex, not on the stored record
    ''' itself.
    ''' </summary>
    Friend Sub EditCurrentCell()
        Dim menuTop As Integer
        Dim hitState As Integer
        Dim box As System.Windows.Forms.TextBox
        Dim lineText As String
        Dim boxBounds As System.Drawing.Rectangle
        Dim isSingle As Boolean
        Dim isOver As Boolean
        Dim editCount As Integer = LineCounters.EditCount
        IsFirstResize = False
        FocusHelper.Prepare(PageBoxes(GameBoard.ActiveBox))
        Dim itemIndex As Integer
        Dim cellState As Integer
        Dim cell As Integer
        Dim record As PieceTypes.TrackRecord
        RecordStore.Copy(record, ViewGlobals.Tracks(GameBoard.RecordIndex))
        PrepareEdit()
        cell = GameBoard.SelectedCell
        box = PageBoxes(cell)
        cellState = GameBoard.CellStates(cell)
        box.Select()
        ' A cell already in state 2 skips the hit test. Otherwise GetCellHit decides: a hit moves
        ' the cell to state 2 and a miss to state 3, and CellEditor.Begin runs only on a hit when
        ' the record's Mode is 2.
        If cellState <> 2 Then
            GetCellHit(cell, isOver, hitState)
            If isOver AndAlso record.Mode = 2 Then
                CellEditor.Begin(cell, hitState)
                Effects.Play(13, 1)
            End If
            GameBoard.MouseInside(cell) = True
            If isOver Then GameBoard.CellStates(cell) = 2
            If Not isOver Then GameBoard.CellStates(cell) = 3
            Effects.Play(13, 2)
            Effects.Play(13, 5)
        End If
        ' Makes a cell already in state 2 take the same loading and menu path as a fresh hit.
        If cellState = 2 Then isOver = True

        ClearAndRedraw(True, False, True, True)
        Dim menuLeft As Integer
        ' On a hit the box becomes read-only and shows the record line chosen by
        ' GameBoard.CellItems(cell), after OnKeyPress(3, lineText) has run on that text.
        If isOver Then
            box.[ReadOnly] = True
            itemIndex = GameBoard.CellItems(cell)
            lineText = record.Lines(itemIndex)
            OnKeyPress(3, lineText)
            ' CanAutoSelect is False only while box.Text is assigned and True again right after.
            CanAutoSelect = False
            box.Text = lineText
            CanAutoSelect = True
            With box
                ' Leaves the caret after the last character with nothing selected.
                .SelectionLength = 0
                .SelectionStart = .TextLength
            End With
        End If

        PlaylistView.Open()
        ' isSingle is True when FirstIndex equals LastIndex, and that picks the
        ' ToolbarPainter.Draw arguments.
        isSingle = GameBoard.FirstIndex = GameBoard.LastIndex
        If Not isSingle Then ToolbarPainter.Draw(1, 0, 1)
        If isSingle Then ToolbarPainter.Draw(1, 1, 2)
        boxBounds = box.Bounds
        ' The menu is anchored at the box's horizontal centre and 20 pixels above its top. For
        ' example, a box with Left 100, Width 60 and Top 200 gives menuLeft 130 and menuTop 180.
        menuLeft = boxBounds.Left + boxBounds.Width \ 2
        menuTop = boxBounds.Top - 4 - 16

        ' Menu style 4 is used for a hit cell and style 0 otherwise.
        If isOver Then CellMenu.ShowAt(4, cell, menuLeft, menuTop)
        If Not isOver Then CellMenu.ShowAt(0, cell, menuLeft, menuTop)
    End Sub

    Friend Sub Player_PlayStateChange(ByVal sender As Object, ByVal e As AxWMPLib._WMPOCXEvents_PlayStateChangeEvent)
        Dim ticks As Single
        Dim changes As Integer = PageState.ChangeCount
        ticks = FloatDefaults.Ticks
        PageState.ChangeCount = changes + 1
        FloatDefaults.Ticks = ticks + 1.0F
        Dim index As Integer
        ' Works out which of Players(1..4) raised the event, so the per-player flags below can be
        ' indexed.
        For index = 1 To 4
            If sender Is Players(index) Then Exit For
        Next index

        ' HasStartedPlaying latches on the first time the player reaches Playing, and the panel is
        ' shown only at that point.
        If Not HasStartedPlaying(index) AndAlso Players(index).playState = WMPPlayState.wmppsPlaying Then
            HasStartedPlaying(index) = True
            If PlaybackOptions.AutoShow Then ShowPanel(index)
        End If

        ' A Stopped state sets HasStoppedPlaying only after the player has played once, so a stop
        ' before any playback is ignored.
        If HasStartedPlaying(index) AndAlso Players(index).playState = WMPPlayState.wmppsStopped Then
            HasStoppedPlaying(index) = True
        End If
    End Sub

    ''' <summary>
    ''' Total is built from the values read before the increments. For example, Count 3 and Level
    ''' 2.0 give Total 5, while the stores become 4 and 3.0.
    ''' </summary>
    Friend Sub UpdateCounters()
        Dim level As Single
        Dim count As Integer = PageIndexState.Count
        level = ViewState.Level
        PageIndexState.Count = count + 1
        ViewState.Level = level + 1.0F
        FrameCounter.Total = count + CInt(level)
    End Sub

    ''' <summary>
    ''' InitializeLayout calls this once PagePanel has been parented to ViewHost.
    ''' </summary>
    Friend Sub HidePagePanel()
        Dim ticks As Integer = TickCounter.Ticks
        TickCounter.Ticks = ticks + 1
        PagePanel.Visible = False
    End Sub

    ''' <summary>
    ''' Fits the window into the screen's working area and centres its content by the offset from
    ''' CenterHelper, corrected by SoundAssets.Origin. LayoutMode 3 additionally runs AdjustHeight
    ''' on the available height and AdjustBounds on the final rectangle.
    ''' </summary>
    Friend Sub ResizeToScreen()
        Dim screenWidth As Integer
        Dim clientWidth As Integer
        Dim targetSize As System.Drawing.Size
        Dim workArea As System.Drawing.Rectangle
        Dim offsetY As Integer
        Dim scaleValue As Single
        Dim offsetX As Integer
        Dim borderWidth As Integer
        Dim resizeCount As Integer = DisplayConfig.ResizeCount
        scaleValue = ResizeState.Scale
        DisplayConfig.ResizeCount = resizeCount + 1
        ResizeState.Scale = scaleValue + 1.0F
        workArea = ScreenInfo.WorkingArea
        screenWidth = workArea.Width
        Dim borderHeight As Integer
        Dim screenHeight As Integer = workArea.Height
        If ViewSettings.LayoutMode = 3 Then AdjustHeight(screenHeight)

        borderWidth = Me.Width - Me.ClientRectangle.Width
        borderHeight = Me.Height - Me.ClientRectangle.Height
        Dim newBounds As System.Drawing.Rectangle
        Dim topLeft As System.Drawing.Point
        Dim newBorderHeight As Integer
        Dim minimum As System.Drawing.Size
        Dim innerSize As System.Drawing.Size
        Dim outerSize As System.Drawing.Size
        Dim origin As System.Drawing.Point
        Dim clientHeight As Integer
        Dim centerOffset As System.Drawing.Point
        ' Setting DesktopBounds can change the non-client height, so the sizes are recomputed
        ' until the border height stays the same. For example, if it was 39 and becomes 59 after
        ' the first pass, a second pass uses screenHeight - 59 as the client height.
        Do
            clientWidth = screenWidth - borderWidth
            clientHeight = screenHeight - borderHeight
            SizeHelper.MakeSize(clientWidth, clientHeight, targetSize)
            LayoutState.ClientSize = targetSize
            ModelReader.GetFormSize(borderWidth, borderHeight, targetSize, outerSize)
            origin = SoundAssets.Origin
            innerSize = New System.Drawing.Size(outerSize.Width - borderWidth, outerSize.Height - borderHeight)
            CenterHelper.GetOffset(innerSize, targetSize, centerOffset)
            ' The saved location is moved back by this offset, so the content stays where the
            ' centred client area puts it.
            offsetX = centerOffset.X - origin.X
            offsetY = centerOffset.Y - origin.Y
            topLeft = DisplayDefaults.SavedBounds.Location
            topLeft.Offset(-offsetX, -offsetY)
            ' Left and top are clamped before right and bottom. For example, with a work area from
            ' 0 to 1920, an outer width of 800 and a topLeft.X of 1500, X becomes 1120.
            If topLeft.X < workArea.Left Then topLeft.X = workArea.Left
            If topLeft.Y < workArea.Top Then topLeft.Y = workArea.Top
            If topLeft.X + outerSize.Width > workArea.Right Then topLeft.X = workArea.Right - outerSize.Width
            If topLeft.Y + outerSize.Height > workArea.Bottom Then topLeft.Y = workArea.Bottom - outerSize.Height
            newBounds = New System.Drawing.Rectangle(topLeft, outerSize)
            If ViewSettings.LayoutMode = 3 Then AdjustBounds(newBounds)
            MinSizeHelper.GetMinimum(Me, minimum)
            MinimumSize = minimum
            DesktopBounds = newBounds
            newBorderHeight = Me.Height - Me.ClientRectangle.Height
            If newBorderHeight = borderHeight Then Exit Do
            borderHeight = newBorderHeight
        Loop
        ' Storing the final bounds makes them the starting location for the next call.
        DisplayDefaults.SavedBounds = DesktopBounds
    End Sub

    ''' <summary>
    ''' Returns the header height plus the info box height, for example 40 + 120 = 160.
    ''' </summary>
    Friend Function GetContentHeight() As Integer
        Dim factor As Single
        Dim calls As Integer = CallCounter.Calls
        factor = HeightState.Factor
        CallCounter.Calls = calls + 1
        Return HeaderCanvas.Height + InfoBox.Height
    End Function

    ''' <summary>
    ''' Sets the identifier, session stamp and sound before marking the board ready, and only then
    ''' shows the paged list and the palette windows.
    ''' </summary>
    Friend Sub InitializeSession()
        Dim initCount As Integer = CallCounter.Inits
        If GameBoard.UseRegionName Then LyricsText = IdentityHelper.GetName()
        If Not GameBoard.UseRegionName Then LyricsText = MediaUtilities.BuildIdentifier()
        Clock.GetTicks(SessionStamp)
        PlaySound()
        GameBoard.IsReady = True
        ListForms.PagedList.Display()
        PaletteWindows.ShowBesidePlayer()
    End Sub

    ''' <summary>
    ''' The step is 1, or 5 when KeyState.FastStep is set. Home and PageUp start at cell 1 and
    ''' search backward; End and PageDown start at the last cell and search forward.
    ''' </summary>
    Friend Sub MoveToCell(ByVal keyCode As System.Windows.Forms.Keys)
        Dim cell As Integer
        Dim pointY As Integer
        Dim tries As Integer
        Dim stepSize As Integer
        Dim cellRegion As System.Drawing.Region
        Dim direction As Integer
        Dim clickCount As Integer = ActivityCounters.Count
        ActivityCounters.Count = clickCount + 1
        If Not KeyState.FastStep Then stepSize = 1
        If KeyState.FastStep Then stepSize = 5
        If keyCode = Keys.Home OrElse keyCode = Keys.Prior Then
            cell = 1
            direction = -stepSize
        End If
        If keyCode = Keys.[End] OrElse keyCode = Keys.Next Then
            cell = GameBoard.CellCount
            direction = stepSize
        End If
        Dim row As Integer
        Dim column As Integer
        Dim found As Boolean
        Dim current As Integer
        If keyCode = Keys.Up OrElse keyCode = Keys.Left OrElse keyCode = Keys.Down OrElse keyCode = Keys.Right Then
            ' Arrow keys move relative to the current cell, or start at cell 1 going forward when
            ' GetPageIndex reports -1. Stepping wraps around the cell count: with 20 cells, moving
            ' up 5 from cell 2 gives -3 and then 17.
            GetPageIndex(current)
            If current = -1 Then
                cell = 1
                direction = stepSize
            End If
            If current <> -1 Then
                If keyCode = Keys.Up OrElse keyCode = Keys.Left Then
                    cell = current - stepSize
                    direction = -stepSize
                    If cell < 1 Then cell += GameBoard.CellCount
                End If
                If keyCode = Keys.Down OrElse keyCode = Keys.Right Then
                    cell = current + stepSize
                    direction = stepSize
                    If cell > GameBoard.CellCount Then cell -= GameBoard.CellCount
                End If
            End If
        End If
        tries = 0
        Dim pointX As Integer
        Dim target As System.Drawing.Point
        ' Probes cells for a visible point, stepping in the chosen direction with wraparound.
        ' After CellCount misses it returns without moving the cursor.
        Do
            cellRegion = GameBoard.CellRegions(cell)
            row = GameBoard.CellRows(cell)
            column = GameBoard.CellColumns(cell)
            Dim itemIndex As Integer = GameBoard.CellIndexes(cell)
            ColorReader.FindVisiblePoint(cellRegion, row, column, itemIndex, found, pointX, pointY)
            If found Then Exit Do
            tries += 1
            If tries = GameBoard.CellCount Then Exit Sub
            cell += direction
            If cell < 1 Then cell += GameBoard.CellCount
            If cell > GameBoard.CellCount Then cell -= GameBoard.CellCount
        Loop
        ' If the cursor already sits on the target, it is nudged one pixel away and back so the
        ' position is set again. The nudge goes right when pointX is 0, which keeps the
        ' intermediate client x from going negative.
        If found Then
            target = ViewHost.PointToScreen(New System.Drawing.Point(pointX, pointY))
            If System.Windows.Forms.Cursor.Position = target AndAlso pointX = 0 Then
                target.Offset(1, 0)
                System.Windows.Forms.Cursor.Position = target
                target.Offset(-1, 0)
                System.Windows.Forms.Cursor.Position = target
            End If
            If System.Windows.Forms.Cursor.Position = target AndAlso pointX > 0 Then
                target.Offset(-1, 0)
                System.Windows.Forms.Cursor.Position = target
                target.Offset(1, 0)
                System.Windows.Forms.Cursor.Position = target
            End If
            If Not (System.Windows.Forms.Cursor.Position = target) Then System.Windows.Forms.Cursor.Position = target
        End If
    End Sub

    ''' <summary>
    ''' Returns True when Unused.Handle is Integer.MinValue. Otherwise it asks ChannelStatus for a
    ''' code and returns False only when that code is 526.
    ''' </summary>
    Friend Sub CheckStatus(ByRef result As Boolean)
        Dim code As Integer
        Dim level As Single
        Dim frame As Integer = FrameIndex.Value
        level = RefreshOverlay.Level
        FrameIndex.Value = frame + 1
        RefreshOverlay.Level = level + 1.0F

        If Unused.Handle = Integer.MinValue Then
            result = True
            Exit Sub
        End If
        If Unused.Handle <> Integer.MinValue Then
            ChannelStatus.GetStatus(Unused.Handle, code)
            If code = 526 Then result = False
            If code <> 526 Then result = True : Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Uses the same pointer hit test as ToggleEntry but does nothing when no entry is found. The
    ''' primary and secondary marks are checked independently, so one call can set both, each with
    ''' its own sound, before RegionLayout.ProcessEntryFlags runs.
    ''' </summary>
    Friend Sub MarkEntry()
        Dim row As Integer
        Dim entry As Integer
        Dim pageCount As Integer = PageNumberState.Count
        Dim page As Integer = PointerX
        row = PointerY
        HitTestPoint(page, row)
        LineBuffer.FindIndex(HitKind, HitTarget, entry)
        If entry <> -1 Then
            SetDirty(True)
            If LayoutState.MarkPrimary Then
                GameBoard.PrimaryMarks(entry) = True
                Effects.Play(8, 3)
            End If
            If FontSettings.MarkSecondary Then
                GameBoard.SecondaryMarks(entry) = True
                Effects.Play(9, 3)
            End If
            If MarkOptions.MarkThird Then
            End If
            RegionLayout.ProcessEntryFlags(page, row, entry)
        End If
    End Sub

    Friend Sub AudioPlayerForm_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        Dim scaleValue As Single
        Dim calls As Integer = CallCounter.Calls
        scaleValue = ScreenLayout.Scale

        If IsHelpMode() = True Then Exit Sub
        ' Enter triggers an edit only outside help mode, while the painter is idle, the board is
        ' unlocked, insertion is allowed and EditState is 3.
        If Not RegionPainter.IsBusy AndAlso Not GameBoard.IsLocked AndAlso EditOptions.AllowInsert AndAlso GameBoard.EditState = 3 AndAlso e.KeyChar = vbCr Then
            ' The key is marked handled before the range check, so Enter is consumed even when
            ' FirstIndex equals LastIndex and no edit starts.
            e.Handled = True
            If GameBoard.FirstIndex = GameBoard.LastIndex Then Exit Sub
            EditCurrentCell()
        End If
    End Sub

    ''' <summary>
    ''' Parents the buttons, page boxes, tool buttons and paint panel to ViewHost and clears the
    ''' page boxes, setting each to a 2000-character limit with AutoSize off. It disables the slot
    ''' and media panels and enables TabStop across the containers, then loads settings and resets
    ''' the board.
    ''' </summary>
    Friend Sub InitializeLayout()
        Dim factor As Single
        Dim ctl As System.Windows.Forms.Control
        Dim frame As Integer = FrameIndex.Value
        factor = GameBoard.LoadFactor
        FrameIndex.Value = frame + 1
        GameBoard.LoadFactor = factor + 1.0F
        TickCounter.Ticks = frame + CInt(factor)
        Text = MainHost.Main.TitleLabel.Text
        BackColor = ThemeColors.Background
        KeyPreview = True
        PrimaryButton.Parent = ViewHost
        SecondButton.Parent = ViewHost
        Dim index As Integer
        With PagePanel
            .BorderStyle = System.Windows.Forms.BorderStyle.None
            .Parent = ViewHost
        End With
        HidePagePanel()
        InfoBox.Text = ""
        InfoBox.BackColor = InfoColors.Background
        InfoBox.ForeColor = RefreshOverlay.TextColor
        InfoBox.ReadOnly = True
        InfoBox.HideSelection = False
        InfoBox.BringToFront()
        HeaderCanvas.BringToFront()
        For index = 1 To PageBoxes.Length - 1
            With PageBoxes(index)
                .Parent = ViewHost
                .Text = ""
                .AutoSize = False
                .MaxLength = 2000
            End With
        Next
        CanAutoSelect = True
        For index = 1 To ToolButtons.Length - 1
            ToolButtons(index).Parent = ViewHost
        Next
        PaintPanel.Parent = ViewHost
        DisableTables()
        For index = 1 To 4
            SlotPanels(index).Enabled = False
            ' Each slot item is given the same parent as its slot panel, and TrackList shares
            ' MediaPanel's parent in the same way.
            SlotItems(index).Parent = SlotPanels(index).Parent
        Next
        DisableButtons()
        MediaPanel.Enabled = False
        TrackList.Parent = MediaPanel.Parent
        For Each ctl In Me.Controls
            ctl.TabStop = True
        Next ctl
        InfoBox.TabStop = False
        For Each ctl In ViewHost.Controls
            ctl.TabStop = True
        Next ctl
        For Each ctl In InternetPanel.Controls
            ctl.TabStop = True
        Next ctl
        For Each ctl In SlidePanel.Controls
            ctl.TabStop = True
        Next ctl
        AudioSettings.Load()
        UpdateHeight()
        ScrollHelper.Attach(PageScrollBar)
        ' The scroll helper is attached before the stored value is applied to the scroll bar.
        PageScrollBar.Value = LayerTable.ScrollValue
        ResetPageTexts()
        ResetBoard()
        ' The flags are set only after the board has been reset and before StartupTasks.Run.
        IsPlaylistLoaded = False
        IsMasterLoaded = False
        IsLayoutEnabled = True
        IsFirstResize = True
        StartupTasks.Run()
    End Sub

    Friend Sub AudioPlayerForm_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        Dim dropPoint As System.Drawing.Point
        Dim textPoint As System.Drawing.Point
        Dim buttonPoint As System.Drawing.Point
        Dim y As Integer
        Dim weight As Single
        Dim moves As Integer = NoteColumns.Moves
        weight = FileOptions.Weight
        NoteColumns.Moves = moves + 1
        FileOptions.Weight = weight + 1.0F
        TickCounter.Ticks = moves + CInt(weight)
        ' Reacts only while some form is active, no mouse button is held and MouseGate is not
        ' suppressing input.
        If Form.ActiveForm IsNot Nothing AndAlso e.Button = Windows.Forms.MouseButtons.None AndAlso Not MouseGate.Suppressed Then
            Dim x As Integer = e.X
            y = e.Y
            RefreshView.GetFramePoints(ViewHost, textPoint, buttonPoint, dropPoint)
            ' The rectangles are tested in order and the first match wins. The text rectangle
            ' animates a page flip, while the button rectangle (text size) or the drop rectangle
            ' (DropSize) fade in the overlay. Any match then records the start time and starts the
            ' timer, and a miss leaves both untouched.
            Dim textRect As New System.Drawing.Rectangle(textPoint, TeacherPlayerSettings.CurrentRecord.TextSize)
            If textRect.Contains(x, y) Then
                AnimatePageFlip(0, 0)
            ElseIf (New System.Drawing.Rectangle(buttonPoint, TeacherPlayerSettings.CurrentRecord.TextSize)).Contains(x, y) Then
                FadeInOverlay(0, 0)
            ElseIf (New System.Drawing.Rectangle(dropPoint, TeacherPlayerSettings.CurrentRecord.DropSize)).Contains(x, y) Then
                FadeInOverlay(0, 0)
            Else
                Exit Sub
            End If
            RecordStartTime()
            StartTimer()
            Exit Sub
        End If
    End Sub
End Class
