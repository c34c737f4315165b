' Button handlers and helpers for the audio player form. Clicks on the toolbar and step buttons
' only raise shared flags (NavKeys, PointerLayout, PauseState, LineBuffer and others) that loops
' elsewhere read. Focus events keep FocusedControl and PreviousControl current and pass both to
' FocusAnimator. Keyboard navigation over GameBoard items works by moving the real mouse cursor
' onto a visible point of an item, which ResetNavigation and SyncJumpPosition steer through
' CurrentJumpPosition. The remaining helpers seek media players, switch colour layers and hit-test
' shapes and buttons on a layer.
Imports System.IO

Partial Class AudioPlayerForm
    Inherits Form

    Friend Sub SyncPosition(ByVal Index As Integer, ByVal Position As Double)
        ' Paused is read once before any seek, so the play() and pause() in the second branch
        ' cannot change which branch runs.
        Dim Paused As Boolean = PlayerPaused(Index)
        '-- sync
        If Not Paused Then
            Players(Index).Ctlcontrols.currentPosition = Position
        End If
        ' While paused, the position is set around a short play and pause so that the player ends
        ' up paused at Position.
        If Paused Then
            Players(Index).Ctlcontrols.currentPosition = Position
            Players(Index).Ctlcontrols.play()
            Players(Index).Ctlcontrols.currentPosition = Position
            Players(Index).Ctlcontrols.pause()
            Players(Index).Ctlcontrols.currentPosition = Position
        End If
        ' The viewer is marked done after the seek, whichever branch ran.
        Viewers(Index).SetDone(True)
    End Sub

    Friend Sub OnRefreshTick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' No refresh while mixing, and none while the active slot is the last one (ActiveSlot
        ' equal to SlotCount).
        If IsMixing() Then Exit Sub
        If GameBoard.ActiveSlot = GameBoard.SlotCount Then
            Exit Sub
        End If
        RefreshView.Apply(True, True, True)
    End Sub

    Friend Sub DisableControls(ByVal Mode As Integer)
        Dim i As Int32
        ViewHost.Enabled = False
        BackButton.Enabled = False
        NextButton.Enabled = False
        PlayButton.Enabled = False
        StopButton.Enabled = False
        PrimaryButton.Enabled = False
        SecondButton.Enabled = False
        ' Page boxes and labels are indexed from 1 to SlotCount, not from 0.
        For i = 1 To GameBoard.SlotCount
            PageBoxes(i).Enabled = False
            PageLabels(i).Enabled = False
        Next i
        ' Only mode 1 resets the timing baseline: LastTicks is set equal to StartTicks so elapsed
        ' time counts from zero, and the timer is stopped. Other modes leave timing alone.
        If Mode = 1 Then
            Clock.GetTicks(GameBoard.StartTicks)
            GameBoard.LastTicks = GameBoard.StartTicks
            GameBoard.TimerRunning = False
        End If
        ' The buttons and pages are refreshed after the controls are disabled, so they show the
        ' new state.
        UpdateButtons()
        RefreshPages()
    End Sub

    Friend Sub PositionButtonPanel()
        Dim X As Int32
        Dim Y As Int32
        ' When neither flag is set the method returns without touching the panel.
        If DisplayOptions.ShowControls OrElse ScreenOptions.ForceControls Then
            If ColorPalette.Options(36) Then
                With ButtonPanel
                    ' Width minus client width is the border size, so the panel fits the button
                    ' with 3 pixels on each side. Example: width 100, client 96, button 80 gives 4
                    ' + 80 + 6 = 90.
                    .Width = .Width - .ClientRectangle.Width + SingleButton.Width + 6
                    .Height = .Height - .ClientRectangle.Height + SingleButton.Height + 6
                    SingleButton.Location = New Point(3, 3)
                End With
            End If
            If Not ColorPalette.Options(36) Then
                With ButtonPanel
                    .Width = .Width - .ClientRectangle.Width + PairButtonLeft.Width + PairButtonRight.Width + ButtonGap
                    .Height = .Height - .ClientRectangle.Height + PairButtonLeft.Height + 6
                    PairButtonLeft.Location = New Point(3, 3)
                    ' The right button sits 6 pixels past the left one; the panel width here uses
                    ' ButtonGap instead of a fixed margin.
                    PairButtonRight.Location = New Point(3 + PairButtonLeft.Width + 3 + 3, 3)
                End With
            End If
            With ButtonPanel
                ' The panel is anchored to the bottom-right corner of ViewHost, whichever layout
                ' was chosen.
                X = ViewHost.Right - .Width
                Y = ViewHost.Bottom - .Height
                .Location = New Point(X, Y)
                .Visible = True
                .BringToFront()
            End With
        End If
    End Sub

    Friend Sub OnKeyDownCheck(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        ' While mixing, every key is swallowed by marking it handled; otherwise the event is left
        ' as it came.
        If IsMixing() = True Then
            e.Handled = True
            Exit Sub
        End If
    End Sub

    Friend Sub NavigateByKey(ByVal KeyCode As System.Windows.Forms.Keys)
        Dim Item As Int32
        Dim PointY As Int32
        Dim r As Region
        Dim Direction As Int32
        ' Home and PageUp start at item 0 and search backward with wrap. End and PageDown start at
        ' the last item and search forward. Any other key leaves Item and Direction at 0, so only
        ' item 0 is checked.
        If KeyCode = Keys.Home Or KeyCode = Keys.PageUp Then
            Item = 0
            Direction = -1
        End If
        If KeyCode = Keys.End Or KeyCode = Keys.PageDown Then
            Item = GameBoard.LastItemIndex
            Direction = 1
        End If
        Dim ItemX As Int32
        Dim ItemY As Int32
        Dim Found As Boolean
        Dim Current As Int32
        If KeyCode = Keys.Up Or KeyCode = Keys.Left Or KeyCode = Keys.Down Or KeyCode = Keys.Right Then
            ' CurrentJumpPosition of -1 means no item yet (see ResetNavigation), so an arrow key
            ' then starts at item 0 going forward.
            Current = GameBoard.CurrentJumpPosition
            If Current = -1 Then
                Item = 0
                Direction = 1
            End If
            If Current <> -1 Then
                If KeyCode = Keys.Up Or KeyCode = Keys.Left Then
                    Item = Current - 1
                    Direction = -1
                    ' Moving back from item 0 wraps to LastItemIndex, keeping Direction -1.
                    If Item < 0 Then
                        Item = GameBoard.LastItemIndex
                    End If
                End If
                If KeyCode = Keys.Down Or KeyCode = Keys.Right Then
                    Item = Current + 1
                    Direction = 1
                    ' Moving forward past LastItemIndex wraps to item 0.
                    If Item > GameBoard.LastItemIndex Then
                        Item = 0
                    End If
                End If
            End If
        End If
        Dim PointX As Int32
        Dim P As Point
        Dim Flags As Int32
        Dim j As Integer = 0 ' security counter to avoid dead-lock
        ' Each pass asks ColorReader for a visible point inside the item's region; items with none
        ' are skipped in Direction, wrapping at both ends.
        Do
            r = GameBoard.ItemRegions(Item)
            ItemX = GameBoard.ItemLeft(Item)
            ItemY = GameBoard.ItemTop(Item)
            Flags = GameBoard.ItemFlags(Item)
            ColorReader.FindVisiblePoint(r, ItemX, ItemY, Flags, Found, PointX, PointY)
            If Found Then
                Exit Do
            End If
            j = j + 1
            ' After LastItemIndex + 1 misses every item has been tried once, so the method exits
            ' without moving the cursor. Example: LastItemIndex 4 gives up after 5 misses.
            If j = 1 + GameBoard.LastItemIndex Then
                Exit Sub
            End If
            Item = Item + Direction
            If Item < 0 Then
                Item = GameBoard.LastItemIndex
            End If
            If Item > GameBoard.LastItemIndex Then
                Item = 0
            End If
        Loop
        If Found Then
            P = ViewHost.PointToScreen(New Point(PointX, PointY))
            '-- to make sure focus comes in for the next keypress
            If Cursor.Position = P And PointX = 0 Then
                P.Offset(1, 0)
                Cursor.Position = P
                P.Offset(-1, 0)
                Cursor.Position = P
            End If
            If Cursor.Position = P And PointX > 0 Then
                P.Offset(-1, 0)
                Cursor.Position = P
                P.Offset(1, 0)
                Cursor.Position = P
            End If
            ' Otherwise the cursor is moved only when it is not already at P.
            If Cursor.Position <> P Then
                Cursor.Position = P
            End If
        End If
    End Sub

    Friend Sub PlaceAtCurrentCell()
        Dim X As Int32 = PointerX
        Dim Y As Int32 = PointerY
        ' The stored pointer position is hit-tested first; HitKind and HitTarget are then handed
        ' to FindMarkableCell.
        HitTestPoint(X, Y)
        Dim Cell As Integer
        RegionState.FindMarkableCell(HitKind, HitTarget, Cell)
        ' A Cell of -1 means nothing markable was hit and nothing changes.
        If Cell <> -1 Then
            SetDirty(True)
            GameBoard.CellUsed(Cell) = True
            Effects.Play(7, 3)
            GameBoard.CellUsed(Cell) = True
            Effects.Play(7, 3)
            ' The log keeps both the pointer coordinates and the cell index.
            MarkerLog.Add(X, Y, Cell)
        End If
    End Sub

    Friend Sub OnAutoSelect(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim X As Int32
        Dim Y As Int32
        Dim Idx As Int32
        Dim Box As Rectangle
        ' Auto-select runs only while playing, with the region painter idle and the application
        ' active; the last slot is skipped as in OnRefreshTick.
        If IsPlaying AndAlso Not RegionPainter.IsBusy AndAlso AppState.IsActive Then
            If GameBoard.ActiveSlot = GameBoard.SlotCount Then
                Exit Sub
            End If
            ' This effect plays before the CanAutoSelect check, so it sounds even when auto-select
            ' is off.
            Effects.Play(13, 4)
            If CanAutoSelect Then
                Idx = GameBoard.SelectedIndex
                If GameBoard.CurrentJumpPosition = 0 Then
                    Box = PageBoxes(Idx).Bounds
                    ' The click point is midway between the page box's right edge and its label,
                    ' vertically centred. Example: box right 120, label left 140, top 50, height
                    ' 20 gives (130, 60).
                    X = (Box.Right + PageLabels(Idx).Left) \ 2
                    Y = Box.Top + Box.Height \ 2
                    Cursor.Position = ViewHost.PointToScreen(New Point(X, Y))
                    ' The pointer position is stored as well, so later code such as
                    ' PlaceAtCurrentCell uses the same point.
                    PointerX = X
                    PointerY = Y
                    SimulateClick(MouseButtons.Left, X, Y)
                End If
                ' A slot in state 3 is unlocked, set back to state 1 and recorded in the slot
                ' history before the view is cleared.
                If GameBoard.SlotState(Idx) = 3 Then
                    GameBoard.SlotLocked(Idx) = False
                    GameBoard.SlotState(Idx) = 1
                    Effects.Play(13, 2)
                    Effects.Play(13, 5)
                    SlotHistory.Record(2, Idx)
                    ClearAndRedraw(False, False, True, True)
                End If
                ' The board is redrawn on every auto-select pass, whether or not the slot changed.
                BoardRenderer.Redraw()
            End If
        End If
    End Sub

    Friend Sub GetFocusState(ByRef Current As Control, ByRef Previous As Control)
        Current = FocusedControl
        Previous = PreviousControl
    End Sub

    Friend Sub SendPosition(ByVal X As Integer, ByVal Y As Integer)
        ' The coordinates are kept locally before they are sent to the remote client.
        RemoteX = X
        RemoteY = Y
        RemoteLink.Client.SendCommand(9, "", "", "", "", RemoteCommands.Channel.Primary, 1, X, Y)
    End Sub

    Friend Sub SetLayer(ByVal NewLayer As Integer)
        Dim OldLayer As Integer
        OldLayer = GameBoard.CurrentLayer
        ' The offset is read before and after the layer change so the copy below can move colours
        ' from the old layer's offset to the new one.
        Dim OffsetBefore As Integer = LayerMap.Instance.GetOffset()
        GameBoard.CurrentLayer = NewLayer
        Dim OffsetAfter As Integer = LayerMap.Instance.GetOffset()
        If GameBoard.CurrentLayer = OldLayer Then
            Exit Sub
        End If
        ' With SpecialLayer equal to 1 the new layer is kept but no colours or regions are
        ' touched.
        If GameBoard.SpecialLayer = 1 Then
            Exit Sub
        End If
        ShadingHelpers.DispatchRegionOp(GameBoard.RegionIndex, GameBoard.Regions(GameBoard.RegionIndex))
        RegionCache.Store(GameBoard.Regions(GameBoard.RegionIndex))
        Dim i As Integer
        ' Entering the special layer saves the current colours and shades as bank A and loads bank
        ' B; leaving it saves B and restores A. Only every fifth index from 1 is swapped (1, 6, 11
        ' for ColorCount 12).
        If GameBoard.CurrentLayer = GameBoard.SpecialLayer Then
            For i = 1 To GameBoard.ColorCount Step 5
                GameBoard.SavedColorsA(i) = GameBoard.Colors(i)
                GameBoard.SavedShadesA(i) = GameBoard.Shades(i)
                GameBoard.Colors(i) = GameBoard.SavedColorsB(i)
                GameBoard.Shades(i) = GameBoard.SavedShadesB(i)
            Next i
        End If
        If OldLayer = GameBoard.SpecialLayer Then
            For i = 1 To GameBoard.ColorCount Step 5
                GameBoard.SavedColorsB(i) = GameBoard.Colors(i)
                GameBoard.SavedShadesB(i) = GameBoard.Shades(i)
                GameBoard.Colors(i) = GameBoard.SavedColorsA(i)
                GameBoard.Shades(i) = GameBoard.SavedShadesA(i)
            Next i
        End If
        ' With no previous layer (-1) nothing is copied. Otherwise, after any swap, each fifth
        ' colour moves by the offset change. Example: offsets 0 then 2 copy Colors(1) to Colors(3)
        ' and Colors(6) to Colors(8).
        If OldLayer <> -1 Then
            For i = 1 To GameBoard.ColorCount Step 5
                GameBoard.Colors(i + OffsetAfter) = GameBoard.Colors(i + OffsetBefore)
            Next i
        End If
        ShadingHelpers.CombineClipRegions(1, 9, 9)
    End Sub

    Friend Sub FindShapeAt(ByVal Layer As Integer, ByVal X As Integer, ByVal Y As Integer, ByRef Kind As Integer, ByRef Id As Integer)
        Dim i As Integer
        ' Shapes are scanned from the highest index down, so the last-added matching shape of kind
        ' 31 wins. When none matches, Kind and Id keep the caller's values.
        For i = GameBoard.ShapeCount To 1 Step -1
            If GameBoard.ShapeLayer(i) = Layer AndAlso GameBoard.ShapeKinds(i) = 31 AndAlso GameBoard.ShapeRegions(i).IsVisible(CSng(X), CSng(Y)) Then
                Kind = GameBoard.ShapeKinds(i)
                Id = GameBoard.ShapeIds(i)
                Exit Sub
            End If
        Next i
    End Sub

    Friend Sub GetElapsedTicks(ByRef Ticks As Long)
        Ticks = ElapsedTicks
    End Sub

    Friend Sub Button_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PrimaryButton.GotFocus, SecondButton.GotFocus, NextButton.GotFocus, PairButtonLeft.GotFocus, SingleButton.GotFocus, StopButton.GotFocus, PlayButton.GotFocus, PairButtonRight.GotFocus, MenuButton.GotFocus, HelpButton.GotFocus, ExitButton.GotFocus
        Dim Ctl As Control
        ' While muted, focus changes are neither recorded nor animated nor logged, so
        ' FocusedControl keeps its old value.
        If IsMuted Then
            Exit Sub
        End If
        Ctl = CType(sender, Control)
        FocusedControl = Ctl
        FocusAnimator.Animate(1, Ctl, PreviousControl, FocusedControl)
        MediaUtilities.ProcessFrame(False)
        ' The log entry is the form name and the control name joined by a dash.
        UsageLog.Write(Me.Name & "-" & Ctl.Name)
    End Sub

    ' The player's buttons set the flags the page loop (General.RunPage) and the phase loop
    ' (MediaPlayerHelpers.RunPlaybackLoop) read during DoEvents; the tag screen clears them after
    ' each page (InputBuffer.Clear).
    Friend Sub BackButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BackButton.Click
        NavKeys.PreviousPressed = True
        PrevButton.Clicked = True
    End Sub

    Friend Sub NextButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NextButton.Click
        PointerLayout.NextPressed = True
        PointerLayout.NextClicked = True
    End Sub

    Friend Sub HelpButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpButton.Click
        HelpKey.Pressed = True
    End Sub

    Friend Sub MenuButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuButton.Click
        MenuKey.Pressed = True
    End Sub

    Friend Sub ExitButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitButton.Click
        ' Exit raises both the quit key flag and the exit request.
        QuitKey.Pressed = True
        ExitState.ExitRequested = True
    End Sub

    ' Stop pauses the page and phase loops and, between pages, the session loop (PauseLoop), and
    ' holds the page's sound (Unused.Handle) and the phase's media (AudioDevice.Target); Play
    ' resumes them and lets the loops go on. The toolbar enables the other button (state 2 =
    ' playing).
    Friend Sub StopButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StopButton.Click
        PauseState.Paused = True
        GraphicsState2.IsPaused = True
        AudioTrimmer.SendCommand(1, Unused.Handle, AudioDevice.Target)
        ToolbarState.SetState(1)
    End Sub

    Friend Sub PlayButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PlayButton.Click
        PauseState.Paused = False
        GraphicsState2.IsPaused = False
        AudioTrimmer.SendCommand(2, Unused.Handle, AudioDevice.Target)
        ToolbarState.SetState(2)
    End Sub

    ' The button panel's buttons, shown in step mode (ShowStepButtons), end the page's step.
    Friend Sub StepButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SingleButton.Click, PairButtonLeft.Click, PairButtonRight.Click
        LineBuffer.StepPressed = True
    End Sub

    Friend Sub RestoreCursor(ByVal Notify As Boolean)
        ' The hand cursor of a link always gives way to HoverCursor. The remote notify is sent
        ' either way.
        If Me.Cursor Is Cursors.Hand Then
            Me.Cursor = HoverCursor
        End If
        ' Without a remote client only the local cursor is changed.
        If RemoteLink.Client IsNot Nothing Then
            RemoteLink.Client.NotifyCursor(Notify)
        End If
    End Sub

    Friend Sub ResetVideos()
        Dim i As Integer
        ' Three passes over video slots 1 to 4 with the same test: all are marked done and hidden
        ' first, then one start tick is taken, then all restart. Every restarted video thus shares
        ' that MediaStartTicks value. Slots of -1 or with disabled tracks are skipped.
        For i = 1 To 4
            If GameBoard.VideoSlots(i) <> -1 AndAlso TrackEnabled(i) Then
                Viewers(i).SetDone(True)
            End If
        Next i
        For i = 1 To 4
            If GameBoard.VideoSlots(i) <> -1 AndAlso TrackEnabled(i) Then
                ShowVideo(i, False)
            End If
        Next i
        Clock.GetTicks(MediaStartTicks)
        For i = 1 To 4
            If GameBoard.VideoSlots(i) <> -1 AndAlso TrackEnabled(i) Then
                Viewers(i).Restart()
            End If
        Next i
    End Sub

    Friend Sub AudioPlayerForm_MenuComplete(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.MenuComplete
        AppSettings.Current.MenuClosed = True
        ' The region cache is rebuilt only when the painter is idle and repaint-on-menu is
        ' enabled.
        If Not RegionPainter.IsBusy AndAlso PaintOptions.RepaintOnMenu Then
            RegionCache.Rebuild(True)
        End If
    End Sub

    Friend Sub MediaPlayer_MediaError(ByVal sender As System.Object, ByVal e As AxWMPLib._WMPOCXEvents_MediaErrorEvent)
        Beep()
        ' Only the file name of the failing URL is logged, not its folder.
        RecordLoader.TagWithCounter("MediaError / AxWmp5 / " & Path.GetFileName(MediaPlayer.URL))
    End Sub

    Friend Sub ResetNavigation()
        HitKind = 0
        HitTarget = -1
        GameBoard.HoverIndex = -1
        ' Setting -1 makes the next arrow key in NavigateByKey start from item 0.
        GameBoard.CurrentJumpPosition = -1
    End Sub

    Friend Sub SetPreviousControl(ByVal Ctl As Control)
        ' PreviousControl is set before the animation, so the animator gets Ctl as both its
        ' control and the previous control.
        PreviousControl = Ctl
        FocusAnimator.Animate(3, Ctl, PreviousControl, FocusedControl)
        MediaUtilities.ProcessFrame(False)
        FocusTracker.Refresh()
    End Sub

    Friend Sub SyncJumpPosition()
        ' Arrow-key navigation then continues from the selected item.
        GameBoard.CurrentJumpPosition = GameBoard.SelectedIndex
    End Sub

    Friend Sub IsAtTarget(ByRef Result As Boolean)
        ' True only when the last hit was of kind 5 and its target equals TargetIndex.
        Result = (HitKind = 5 And HitTarget = GameBoard.TargetIndex)
    End Sub

    Friend Sub FindButtonAt(ByVal Layer As Integer, ByVal X As Integer, ByVal Y As Integer, ByRef Kind As Integer, ByRef Id As Integer)
        Dim i As Integer
        ' Buttons are scanned from the highest index down, and only kinds 21 to 23 on the given
        ' layer are tested. When none is hit, Kind and Id keep the caller's values.
        For i = GameBoard.ButtonCount To 1 Step -1
            If GameBoard.ButtonLayer(i) = Layer Then
                Select Case GameBoard.ButtonKind(i)
                    Case 21, 22, 23
                        If GameBoard.ButtonRegions(i).IsVisible(CSng(X), CSng(Y)) Then
                            Kind = GameBoard.ButtonKind(i)
                            Id = GameBoard.ButtonIds(i)
                            Exit Sub
                        End If
                End Select
            End If
        Next i
    End Sub

    Friend Sub SubtractChromeHeight(ByRef Value As Integer)
        ' Removes the header and info box heights from Value. Example: 600 with heights 40 and 60
        ' gives 500. The result is not clamped at zero.
        Value = Value - (HeaderCanvas.Height + InfoBox.Height)
    End Sub
End Class
