' Keeps a paged list form's status texts and colors, and fills the body, note, footer, warning
' labels and restart button from them in UpdateStatus, where whichever of four flag sets is active
' picks the strings. ScrollToItem and ApplyColors map list items to rows through RowGroups and
' GameBoard.SelectedItem. Focus events record the focused control, while WndProc sets IsSizeMoving
' during a window drag, which pauses that focus tracking and moves the scroll bars and title off
' screen. StartResizeTimer and StopResizeTimer share DelayTimer, so only one delay timer exists at
' a time.
Partial Class PagedListForm
    Inherits Form

    ''' <summary>
    ''' These strings and colors are only read here. UpdateStatus and ApplyColors copy them into
    ''' labels and row colors.
    ''' </summary>
    Friend TitleLine As String
    Friend BodyLine As String
    Friend ShowPrimaryBanner As Boolean
    Friend PrimaryMessage As String
    Friend PrimaryBackColor As Color
    Friend ErrorMessage As String
    Friend WarningMessage As String
    ''' <summary>
    ''' IsRefreshing and CurrentPage are stored as UpdateStatus receives them and are not read in
    ''' this class.
    ''' </summary>
    Friend IsRefreshing As Boolean
    Friend ActiveItemName As String
    ''' <summary>
    ''' Set only by OnControlSelected. A scroll bar focus is stored as Board.
    ''' </summary>
    Friend FocusedControl As Control
    Friend HasPendingRefresh As Boolean
    Friend SecondaryMessage As String
    Friend SecondaryWarning As String
    Friend FirstPageLabel As String
    Friend ErrorDetail As String
    Friend ErrorHeading As String
    Friend PageFooter As String
    Friend PrimaryForeColor As Color
    Friend PrimaryTextColor As Color
    Friend CurrentStatus As String
    Friend NoteText As String
    Friend HoveredControl As Control
    Friend SeparatorColor As Color
    Friend DetailTitle As String
    Friend CurrentPage As Integer
    Friend HintText As String
    Friend SelectionNote As String
    ''' <summary>
    ''' UpdateStatus sets each of these "already shown" flags to True once, so ShowNotice runs only
    ''' the first time for a given flag set.
    ''' </summary>
    Friend HasPrimaryError As Boolean
    Friend HasSecondaryError As Boolean

    ''' <summary>
    ''' Their text is set by UpdateStatus.
    ''' </summary>
    Friend WithEvents BodyLabel As Label
    Friend WithEvents WarningLabel As Label
    Friend WithEvents NoteLabel As Label
    Friend WithEvents FooterLabel As Label

    Friend Sub ScrollToItem(ByVal itemIndex As Integer)
        'make the item itemIndex visible in the list view
        Dim RowStart As Integer = ItemScrollBar.Value
        ' RowEnd is the last visible pixel, inclusive, hence the minus 1.
        Dim RowEnd As Integer = ItemScrollBar.Value + Board.ClientRectangle.Height - 1
        Dim ScrollValue As Integer
        Dim RowBottom As Integer
        ' Scroll values count pixels, and each row is RowHeight pixels tall, so these are
        ' 1-based numbers of the first and last visible rows. Example: Value 100, height 200 and
        ' RowHeight 20 give rows 6 to 15.
        Dim RowStartVirtual As Integer = RowStart \ RowHeight + 1
        Dim RowEndVirtual As Integer = RowEnd \ RowHeight + 1
        ' This keeps the last visible row within the list when the view is taller than its rows.
        If RowEndVirtual > RowCount Then RowEndVirtual = RowCount
        Dim Idx As Integer
        ' RowGroups is 1-based and gives the item shown on each row. The first row matching
        ' itemIndex wins, and if none matches, Idx stays 0.
        For I As Integer = 1 To RowCount
            If RowGroups(I) = itemIndex Then
                Idx = I
                Exit For
            End If
        Next
        ' Using <= and >= means an item on the first or last visible row also scrolls, so it moves
        ' inward from the edge.
        If Idx <= RowStartVirtual OrElse Idx >= RowEndVirtual Then
            ' Puts the row at the top. Idx 4 with RowHeight 20 gives 60.
            If Idx <= RowStartVirtual Then ScrollValue = RowHeight * (Idx - 1)
            ' Puts the row at the bottom. With visible rows 6 to 15 and Idx 20, this gives 20 *
            ' (19 - 9) = 200, so rows 11 to 20 show. If both tests hold, this one wins.
            If Idx >= RowEndVirtual Then ScrollValue = RowHeight * (Idx - 1 - (RowEndVirtual - RowStartVirtual))

            With ItemScrollBar
                If ScrollValue < .Minimum Then ScrollValue = .Minimum
                ' Maximum - LargeChange + 1 is the highest value a user can scroll to, so the view
                ' never passes the last row.
                If ScrollValue > .Maximum - .LargeChange + 1 Then ScrollValue = .Maximum - .LargeChange + 1
                .Value = ScrollValue
            End With
        End If
        ' This is the last pixel of the row. Idx 20 with RowHeight 20 gives 399.
        RowBottom = (Idx - 1) * RowHeight + (RowHeight - 1)
        ' When the board height is not a multiple of RowHeight, the target row can still be cut
        ' off at the bottom, so the view scrolls by one more row.
        If RowBottom > ItemScrollBar.Value + Board.ClientRectangle.Height - 1 Then

            With ItemScrollBar
                ScrollValue = .Value + RowHeight
                If ScrollValue > .Maximum - .LargeChange + 1 Then ScrollValue = .Maximum - .LargeChange + 1
                .Value = ScrollValue
            End With
        End If
    End Sub

    Friend Sub OnControlSelected(ByVal sender As Object, ByVal e As System.EventArgs) Handles ItemScrollBar.GotFocus, RestartButton.GotFocus, ExplainButton.GotFocus, Board.GotFocus, ToolBar1.GotFocus, ToolBar2.GotFocus, ToolBar3.GotFocus, ToolBar4.GotFocus
        ' Focus changes are ignored while the window is sized or moved or a marker forwards focus.
        If IsSizeMoving Or IsForwardingFocus Then Exit Sub
        Dim ctl As Control
        ctl = sender
        ' The scroll bar is part of the board, so focus on it is treated as focus on Board for the
        ' animation and the log.
        If ctl Is ItemScrollBar Then ctl = Board
        ' This records the focused control only; Form.ActiveControl is left as it is.
        FocusedControl = ctl
        FocusAnimator.Animate(1, ctl, HoveredControl, FocusedControl)
        MediaUtilities.ProcessFrame(True)
        UsageLog.Write(Name + "-" & ctl.Name)
    End Sub

    Friend Sub DrawSeparator(ByVal bounds As Rectangle)
        Using linePen As New Pen(PrimaryForeColor)
            ' Rectangle Bottom and Right are exclusive, so the line runs along the last pixel row
            ' inside the bounds.
            ItemGraphics.DrawLine(linePen, bounds.Left, bounds.Bottom - 1, bounds.Right - 1, bounds.Bottom - 1)
        End Using
    End Sub

    Friend Sub StartResizeTimer()
        ' No timer is made while the board loads, and a second call does nothing while one already
        ' exists.
        If GameBoard.IsLoading Then Exit Sub
        If DelayTimer IsNot Nothing Then Exit Sub
        DelayTimer = New Timer
        DelayTimer.Interval = 300
        DelayTimer.Enabled = True
    End Sub

    Friend Sub UpdateStatus(ByVal refreshing As Boolean, ByVal page As Integer, ByVal updateTexts As Boolean, ByVal updateMessages As Boolean)
        Dim wasShown As Boolean
        Dim secondText As String
        Dim bannerStyle As Integer
        Dim selectedItem As Integer
        Dim firstText As String
        Dim emptyColor As Color
        Dim bothMarked As Boolean
        ' Tool bar state is applied first, before any text or banner changes.
        Call ApplyToolBarState()
        IsRefreshing = refreshing
        CurrentPage = page
        ' The flag sets are tested in order, so a later active set overrides an earlier one. If
        ' none is active, both texts are Nothing and the label and button are cleared.
        If updateTexts = True Then
            If RenderFlags.IsActive Then
                firstText = SecondaryWarning
                secondText = SelectionNote
            End If
            If DetailFlags.IsActive Then
                firstText = WarningMessage
                secondText = DetailTitle
            End If
            If StatusFlags.IsActive Then
                firstText = CurrentStatus
                secondText = ErrorMessage
            End If
            If MessageFlags.IsActive Then
                firstText = SecondaryMessage
                secondText = PrimaryMessage
            End If
            BodyLabel.Text = firstText
            RestartButton.Text = secondText
        End If

        If updateMessages = True Then
            ' Reset so texts from the block above do not leak into these labels.
            firstText = Nothing
            secondText = Nothing
            If RenderFlags.IsActive Then
                firstText = FirstPageLabel
                bannerStyle = 1
            End If
            If DetailFlags.IsActive Then
                firstText = TitleLine
                bannerStyle = 1
            End If
            If StatusFlags.IsActive Then
                Dim markStart As Integer = GameBoard.MarkStart
                Dim markEnd As Integer = GameBoard.MarkEnd
                ' A value of -1 means that end is not marked. Exactly one mark gives a warning
                ' text with style 3, and no marks give a heading with style 2.
                If markStart = -1 AndAlso markEnd = -1 Then
                    firstText = ErrorHeading
                    bannerStyle = 2
                End If
                If markStart <> -1 AndAlso markEnd = -1 Then
                    secondText = HintText
                    bannerStyle = 3
                End If
                If markStart = -1 AndAlso markEnd <> -1 Then
                    secondText = ErrorDetail
                    bannerStyle = 3
                End If
                ' When both ends are marked, labels, colors and border are left as they were, and
                ' the MessageFlags text is skipped too.
                If markStart <> -1 AndAlso markEnd <> -1 Then bothMarked = True
            End If
            If Not bothMarked Then
                If MessageFlags.IsActive Then
                    firstText = ActiveItemName & vbCrLf & NoteText & vbCrLf & BodyLine & vbCrLf & PageFooter
                    bannerStyle = 1
                End If
                FooterLabel.Text = firstText
                NoteLabel.Text = firstText
                WarningLabel.Text = secondText
                ' A Color declared without a value is Color.Empty, so only the accent color is
                ' passed as a real color.
                If bannerStyle = 1 Then SetBannerColors(emptyColor, emptyColor, emptyColor, True, False, False)
                If bannerStyle = 2 Then SetBannerColors(emptyColor, emptyColor, Theme.AccentColor, False, True, True)
                If bannerStyle = 3 Then SetBannerColors(emptyColor, Theme.AccentColor, emptyColor, False, True, True)
                ' Style 0 means no flag set was active, so the border is left unchanged.
                If bannerStyle <> 0 Then LabelStyler.ApplyBorderStyle(bannerStyle)
            End If
        End If
        Call RefreshHeader()
        RedrawItems()
        SelectionState.GetSelected(selectedItem)
        ' wasShown comes from the last active flag set, and ShowNotice runs only when that flag
        ' was False before.
        If selectedItem = GameBoard.SelectedItem Then
            If RenderFlags.IsActive Then
                wasShown = ShowPrimaryBanner
                ShowPrimaryBanner = True
            End If
            If DetailFlags.IsActive Then
                wasShown = HasPendingRefresh
                HasPendingRefresh = True
            End If
            If StatusFlags.IsActive Then
                wasShown = HasSecondaryError
                HasSecondaryError = True
            End If
            If MessageFlags.IsActive Then
                wasShown = HasPrimaryError
                HasPrimaryError = True
            End If
            If Not wasShown Then ShowNotice()
        End If
    End Sub

    ''' <summary>
    ''' Clearing the reference after Dispose lets StartResizeTimer create a new timer later.
    ''' </summary>
    Friend Sub StopResizeTimer()
        If DelayTimer IsNot Nothing Then
            DelayTimer.Enabled = False
            DelayTimer.Dispose()

            DelayTimer = Nothing
        End If

    End Sub

    ''' <summary>
    ''' The selected item always gets SeparatorColor on PrimaryTextColor, whatever highlighted is.
    ''' Other items get the form's colors, or the primary colors when highlighted.
    ''' </summary>
    Friend Sub ApplyColors(ByVal itemIndex As Integer, ByVal highlighted As Boolean, ByRef itemBack As Color, ByRef itemFore As Color)
        If highlighted = False Then
            If Not itemIndex = GameBoard.SelectedItem Then
                itemBack = BackColor
                itemFore = ForeColor
            End If


            If itemIndex = GameBoard.SelectedItem Then
                itemBack = SeparatorColor
                itemFore = PrimaryTextColor
            End If
        End If

        If highlighted = True Then
            If Not itemIndex = GameBoard.SelectedItem Then
                itemBack = PrimaryBackColor
                itemFore = PrimaryForeColor
            End If


            If itemIndex = GameBoard.SelectedItem Then
                itemBack = SeparatorColor
                itemFore = PrimaryTextColor
            End If
        End If

    End Sub

    Protected Overrides Sub WndProc(ByRef m As Message)

        ' These are the Win32 messages sent when a window's move or resize loop starts and ends.
        Const wm_enterSizeMove As Integer = &H231
        Const wm_exitSizeMove As Integer = &H232

        Select Case m.Msg
            ' Moving controls far off screen hides them during the drag without changing Visible.
            ' IsSizeMoving also blocks focus handling.
            Case wm_enterSizeMove
                IsSizeMoving = True
                ItemScrollBar.Top = -10000
                BottomScrollBar.Top = -10000
                TitleLabel.Top = -10000
                ' Invalidate followed by Update repaints at once, before the items are redrawn.
                Invalidate()
                Update()
                RedrawItems()
            Case wm_exitSizeMove
                IsSizeMoving = False
                ' LayoutScrollBars puts the scroll bars back after the drag.
                LayoutScrollBars()
                Invalidate()
                Update()
                RedrawItems()
        End Select
        ' The base handler still processes every message, including these two.
        MyBase.WndProc(m)
    End Sub
End Class
