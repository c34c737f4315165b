Option Explicit On

Partial Friend Class AudioPlayerForm
    Inherits System.Windows.Forms.Form
    Friend FlipPhase As Integer
    Friend PointerX As Integer
    Friend Const SmallScrollStep As Integer = 10
    Friend StartTicks As Long
    Friend PointerY As Integer
    Friend HitKind As Integer
    Friend IsFlipEnabled As Boolean
    Friend PageBoxes() As TextBox
    Friend PageStates() As Integer
    Friend HitTarget As Integer
    Friend FocusedControl As Control
    Private _isLayoutReady As Boolean
    Private _layoutVersion As Integer

    Friend WithEvents InfoBox As System.Windows.Forms.RichTextBox
    Friend WithEvents PagePanel As System.Windows.Forms.Panel

    Friend Sub MoveCursorByKey(ByVal key As Keys, ByVal isShift As Boolean, ByVal isControl As Boolean)
        Dim cursorPoint As Point = ViewHost.PointToClient(Cursor.Position)
        If ViewHost.ClientRectangle.Contains(cursorPoint) Then
            Dim nSnapSize, nLargeSnapSize As Integer
            If Not isShift And Not isControl Then nSnapSize = SmallScrollStep : nLargeSnapSize = 50
            If isShift And Not isControl Then nSnapSize = 1 : nLargeSnapSize = 50
            If Not isShift Then
                If isControl Then nSnapSize = 50 : nLargeSnapSize = 50
            End If
            If isShift Then
                If isControl Then nSnapSize = SmallScrollStep : nLargeSnapSize = 50
            End If

            Dim addCursorX, addCursorY As Integer
            addCursorX = 0 : addCursorY = 0
            If (key = Keys.Left) Then
                addCursorX = -nSnapSize : addCursorY = 0
            End If
            If (key = Keys.Right) Then
                addCursorX = nSnapSize : addCursorY = 0
            End If
            If (key = Keys.Up) Then
                addCursorX = 0 : addCursorY = -nSnapSize
            End If
            If (key = Keys.Down) Then
                addCursorX = 0 : addCursorY = nSnapSize
            End If

            If (key = Keys.Home) Then
                addCursorX = -nLargeSnapSize : addCursorY = 0
            End If
            If (key = Keys.End) Then
                addCursorX = nLargeSnapSize : addCursorY = 0
            End If
            If (key = Keys.PageUp) Then
                addCursorX = 0 : addCursorY = -nLargeSnapSize
            End If
            If (key = Keys.PageDown) Then
                addCursorX = 0 : addCursorY = nLargeSnapSize
            End If

            If addCursorX <> 0 OrElse addCursorY <> 0 Then
                Dim newX, newY As Integer
                newX = cursorPoint.X + addCursorX
                newY = cursorPoint.Y + addCursorY

                If newX < 0 Then newX = 0
                If newY < 0 Then newY = 0

                Dim clientRect As Rectangle
                clientRect = ViewHost.ClientRectangle
                If newX > clientRect.Width - 1 Then newX = clientRect.Width - 1
                If newY > clientRect.Height - 1 Then newY = clientRect.Height - 1
                Cursor.Position = ViewHost.PointToScreen(New Point(newX, newY))

            End If
        End If
    End Sub

    Friend Sub UpdateHoverCursor(ByVal linkIndex As Integer, ByVal x As Integer, ByVal y As Integer)
        Dim link As String
        link = GameBoard.PageLinks(linkIndex)
        If link.Length > 0 Then
            Me.Cursor = System.Windows.Forms.Cursors.Hand
        End If
    End Sub

    Friend Sub PositionPagePanel()
        Dim r As Rectangle
        r = GameBoard.PageRects(GameBoard.ActivePage)
        Dim szIcon As Size
        szIcon = TeacherPlayerSettings.CurrentRecord.IconList.ImageSize

        Const CrossRadius As Integer = 3
        Dim minLeft As Integer
        minLeft = GameBoard.LabelRects(GameBoard.ActivePage).Right + 2 + CrossRadius

        Dim panelWidth, panelHeight As Integer
        panelWidth = Math.Max(CrossRadius + r.Width + CrossRadius, szIcon.Width)
        panelHeight = Math.Max(CrossRadius + r.Height + CrossRadius, szIcon.Height)

        Dim panelLeft As Integer
        panelLeft = r.Left + (r.Width - panelWidth) \ 2
        If panelLeft < minLeft Then panelLeft = minLeft
        Dim panelTop As Integer
        panelTop = r.Top + (r.Height - panelHeight) \ 2

        Dim body As Rectangle
        body = New Rectangle(panelLeft, panelTop, panelWidth, panelHeight)
        With PagePanel
            .Bounds = body
            .BackColor = ThemeTable.Themes(GameBoard.ColorIndex).Title
            .BringToFront()
            .Visible = True
        End With
    End Sub

    Friend Sub ShowCurrentPage(ByVal animate As Boolean)
        Dim row As Integer
        Dim lineIndex As Integer
        Dim page As Integer = PointerX
        row = PointerY
        HitTest(page, row)
        LineBuffer.FindIndex(HitKind, HitTarget, lineIndex)
        Dim title As String = Nothing
        If lineIndex = -1 Then
            title = ""
        End If
        If lineIndex <> -1 Then
            title = GameBoard.PageTitles(lineIndex)
        End If
        PageRenderer.ShowPage(1, page, row, lineIndex, title, animate)
    End Sub

    Friend Sub StartFlipTimer()
        If AnimationTimer IsNot Nothing Then
            Return
        End If
        AnimationTimer = New System.Windows.Forms.Timer()
        AnimationTimer.Interval = 100
        AnimationTimer.Enabled = True
    End Sub

    Friend Sub AnimationTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles AnimationTimer.Tick
        DisposeFlipTimer()
        AdvanceFlip()
    End Sub

    Friend Sub FocusNextPage()
        Dim pageIndex As Integer
        pageIndex = GameBoard.ActivePage - 1
        For i As Integer = 1 To GameBoard.PageCount
            pageIndex += 1
            If pageIndex > GameBoard.PageCount Then
                pageIndex = 1
            End If
            If GameBoard.PageStatus(pageIndex) <> 2 Then
                Exit For
            End If
        Next
        GameBoard.CurrentBoxIndex = pageIndex
        PageBoxes(pageIndex).Select()
    End Sub

    Friend Sub HandleMouseUp(ByVal button As MouseButtons, ByVal x As Integer, ByVal y As Integer)
        Dim locked As Boolean
        Dim before, mode, after As Integer
        Dim editing As Boolean
        If GameBoard.CompletedCount = GameBoard.PageCount Then
            Return
        End If
        before = GameBoard.HoverIndex
        HitTest(x, y)
        after = GameBoard.HoverIndex
        If before <> -1 AndAlso before <> 0 Then
            locked = GameBoard.PageLocked(before)
        End If
        mode = GameBoard.ToolMode

        If before = -1 AndAlso after = -1 Then
            If mode = 4 AndAlso GameBoard.DragIndex = -1 AndAlso GameBoard.EditMode Then
                CheckDragDistance(x, y)
            End If
        ElseIf before = -1 AndAlso after <> -1 Then
            If mode = 4 AndAlso GameBoard.DragIndex = -1 AndAlso GameBoard.EditMode Then
                CheckDragDistance(x, y)
            End If
            ClearAndRedraw(True, True, False, False)
        ElseIf before <> -1 AndAlso after = -1 Then
            If before = 0 OrElse before > 0 AndAlso Not locked Then
                ClearAndRedraw(True, True, False, False)
                SelectionModule.SetSelection(2, before)
            End If
            If before > 0 AndAlso locked Then
                editing = GameBoard.EditMode
                If Not editing Then
                    ClearAndRedraw(True, False, False, False)
                End If
                If editing Then
                    ClearAndRedraw(True, False, True, True)
                    EditorModule.BeginEdit(1, 0, 1)
                End If
            End If
        ElseIf before = after Then
            If mode = 4 AndAlso GameBoard.DragIndex = -1 AndAlso GameBoard.EditMode Then
                CheckDragDistance(x, y)
            End If
        Else
            If before = 0 OrElse before > 0 AndAlso Not locked Then
                ClearAndRedraw(True, True, False, False)
                SelectionModule.SetSelection(2, before)
            End If
            If before > 0 Then
                If locked Then
                    editing = GameBoard.EditMode
                    If Not editing Then
                        ClearAndRedraw(True, False, False, False)
                    End If
                    If editing Then
                        ClearAndRedraw(True, False, True, True)
                        EditorModule.BeginEdit(1, 0, 1)
                    End If
                End If
            End If
            ClearAndRedraw(True, True, False, False)
        End If
    End Sub

    Friend Sub StopScrollTimer()
        If HideTimer IsNot Nothing Then
            HideTimer.Enabled = False
        End If
    End Sub

    Friend Sub FlipButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FlipButton.Click
        If IsBusy() Then
            Return
        End If
        PageNavigator.FlipPage()
    End Sub

    Friend Sub OnFormActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        If IsFlipEnabled AndAlso FlipPhase = 0 Then
            FlipPhase = 1
            Me.Enabled = True
            Cursor.Current = Cursors.Default
            InitializeSession()
            Exit Sub
        End If
    End Sub

    Friend Sub RecordStartTime()
        HighResTimer.QueryCounter(StartTicks)
    End Sub

    Friend Sub RefreshPage()
        RedrawPage()
    End Sub

    Friend Sub ApplyPageLinkStyles(ByVal itemIndex As Integer, ByVal x As Integer, ByVal y As Integer)
        Dim itemId As Integer
        Dim link As String
        Dim entryIndex As Integer
        Dim noteText As String
        link = GameBoard.ItemLinks(itemIndex)
        If LinkOptions.ShowLinks AndAlso link.Length > 0 Then
            Me.Cursor = System.Windows.Forms.Cursors.Hand
        End If
        If AudioOptions.ShowAudio AndAlso link.Length > 0 Then
            Me.Cursor = System.Windows.Forms.Cursors.Hand
        End If
        If ImageOptions.Enabled Then
            If RenderFlags.ShowImages OrElse NoteOptions.ShowNotes Then
                If link.Length > 0 Then
                    Me.Cursor = System.Windows.Forms.Cursors.Hand
                End If
            End If
        End If
        Dim imageFile, title, audioFile As String
        If Not QuizMode.IsActive Then
            itemId = GameBoard.ItemIds(itemIndex)
            audioFile = GameBoard.ItemAudio(itemIndex)
            imageFile = GameBoard.ItemImage(itemIndex)
            noteText = GameBoard.ItemNote(itemIndex)
            title = GameBoard.PageTitles(itemIndex)
            If audioFile.Length > 0 OrElse imageFile.Length > 0 OrElse noteText.Length > 0 OrElse title.Length > 0 Then
                PopupHost.ItemTip.ShowItem(itemId, audioFile, imageFile, noteText, title, GameBoard.ItemFlags(itemIndex), 1, x, y)
            End If
        End If
        If QuizMode.IsActive Then
            entryIndex = itemIndex + (GameBoard.PageOffset - 1)
            If GameBoard.HasQuestions Then
                itemId = GameBoard.QuestionIds(entryIndex)
                noteText = GameBoard.QuestionText(entryIndex)
                audioFile = GameBoard.QuestionAudio(entryIndex)
                If noteText.Length > 0 OrElse audioFile.Length > 0 Then
                    PopupHost.ItemTip.ShowItem(itemId, audioFile, "", noteText, "", GameBoard.EntryFlags(entryIndex), 1, x, y)
                End If
            End If
            If GameBoard.HasAnswers Then
                itemId = GameBoard.AnswerIds(entryIndex)
                noteText = GameBoard.AnswerText(entryIndex)
                audioFile = GameBoard.AnswerAudio(entryIndex)
                If noteText.Length > 0 OrElse audioFile.Length > 0 Then
                    GameBoard.TooltipPending = False
                    PopupHost.ItemTip.ShowItem(itemId, audioFile, "", noteText, "", GameBoard.EntryFlags(entryIndex), 1, x, y)
                End If
            End If
        End If
    End Sub

    Friend Sub NavigationPanel_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles NavigationPanel.MouseUp
        ProcessClick()
    End Sub

    Friend Sub BuildPageRanges(ByVal start As Integer, ByVal total As Integer, ByVal count As Integer, ByRef ranges() As Integer)
        Dim halfStep As Single = total / (count * 2)
        ReDim ranges(count + 1)
        ranges(0) = start
        For i As Integer = 1 To count
            ranges(i) = start + CInt(total * i / count - halfStep)
        Next
        ranges(count + 1) = start + total - 1
        ranges(count + 1) = ranges(count + 1) + 1
    End Sub

    Friend Sub AnimatePageFlip(ByVal playSound As Integer, ByVal finishAfter As Integer)
        Dim nowTicks, flipStart As Long
        Dim elapsed As Long
        Dim alpha As Single
        If RefreshOverlay.Instance.Visible Then
            Return
        End If
        RefreshView.Apply(False, True, True)
        RefreshOverlay.Instance.PrepareFade()
        Clock.GetTicks(flipStart)
        Do
            Clock.GetTicks(nowTicks)
            elapsed = nowTicks - flipStart
            alpha = elapsed / 250
            If alpha > 1 Then alpha = 1
            RefreshOverlay.Instance.SetFade(Me, alpha)

            Dim pt As Point
            pt = RefreshOverlay.Instance.ContentPanel.AutoScrollPosition
            If Not RefreshOverlay.Instance.Visible Then RefreshOverlay.Instance.Visible = True
            RefreshOverlay.Instance.ContentPanel.AutoScrollPosition = New Point(-pt.X, -pt.Y)
            RefreshOverlay.Instance.Update()
            If playSound = 1 Then
                SoundModule.Play(RefreshOverlay.Instance.FlipSound)
            End If
        Loop Until alpha >= 1
        If finishAfter = 1 Then
            RecordStartTime()
            StartTimer()
        End If
    End Sub

    Friend Sub DisposeFlipTimer()
        If AnimationTimer IsNot Nothing Then
            AnimationTimer.Enabled = False
            AnimationTimer.Dispose()
            AnimationTimer = Nothing
        End If
    End Sub

    Friend Sub EntryBox_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles EntryBox.LostFocus
        FocusedControl = Nothing
        Me.Invalidate()
        ResetFormLayout.Apply()
    End Sub

    Friend Sub SetPageStates(ByVal pageIndex As Integer, ByVal state As Integer)
        Dim i As Integer
        For i = 1 To 4
            PageStates(i) = 1
        Next
        PageStates(pageIndex) = state
        UpdatePageStyles(3)
    End Sub

    Friend Sub HandleBoardMouseUp(ByVal button As MouseButtons, ByVal x As Integer, ByVal y As Integer)
        Dim status As Integer
        Dim before, after As Integer
        Dim editing As Boolean
        If GameBoard.CompletedCount = GameBoard.PageCount Then
            Return
        End If
        before = GameBoard.HoverIndex
        HitTest(x, y)
        after = GameBoard.HoverIndex
        If before <> -1 AndAlso before <> 0 Then
            status = GameBoard.PageStatus(before)
        End If
        If before = -1 AndAlso after = -1 Then
            Return
        End If

        If before = -1 AndAlso after <> -1 Then
            ClearAndRedraw(True, True, False, False)
        ElseIf before <> -1 AndAlso after = -1 Then
            If before = 0 OrElse before <> 0 AndAlso status = 1 Then
                ClearAndRedraw(True, True, False, False)
                SelectionModule.SetSelection(2, before)
            End If
            If before <> 0 Then
                If status = 2 OrElse status = 3 Then
                    editing = GameBoard.EditMode
                    If Not editing Then
                        ClearAndRedraw(True, False, False, False)
                    End If
                    If editing Then
                        ClearAndRedraw(True, False, True, True)
                        EditorModule.BeginEdit(1, 0, 1)
                    End If
                End If
            End If
        ElseIf before <> after Then
            If before = 0 OrElse before <> 0 AndAlso status = 1 Then
                ClearAndRedraw(True, True, False, False)
                SelectionModule.SetSelection(2, before)
            End If
            If before <> 0 Then
                If status = 2 OrElse status = 3 Then
                    editing = GameBoard.EditMode
                    If Not editing Then
                        ClearAndRedraw(True, False, False, False)
                    End If
                    If editing Then
                        ClearAndRedraw(True, False, True, True)
                        EditorModule.BeginEdit(1, 0, 1)
                    End If
                End If
            End If
            ClearAndRedraw(True, True, False, False)
        End If
    End Sub

    Friend Sub ClearExtras(ByVal pageIndex As Integer)
        ClearView(True)
        GameBoard.HasNotes = False
        GameBoard.HasQuestions = False
        GameBoard.HasAnswers = False
    End Sub

    Friend Sub CreatePageControl(ByRef slot As ItemSlot, ByVal controlName As String, ByVal index As Integer, ByVal caption As String, ByVal imagePath As String)
        slot = New ItemSlot(True, index, caption, imagePath)
        With slot
            .Name = controlName
            .Visible = False
            .BackColor = DisplayConfig.PanelColor
            .BorderStyle = System.Windows.Forms.BorderStyle.None
            .Height = 55
        End With
    End Sub

    Friend Sub UpdateHeight()
        Dim newHeight As Integer
        If ViewOptions.ShowTimes Then
            newHeight = TimeColumns.RowHeight
        End If
        If GameBoard.UseWideLayout Then
            newHeight = InfoLayout.WideHeight
        End If
        If LoadCounter.ExpandInfo Then
            newHeight = InfoLayout.WideHeight
        End If
        InfoBox.Height = newHeight
    End Sub

    Friend Sub LayoutButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LayoutButton.Click
        If IsBusy() Then
            Return
        End If
        LayoutModule.ApplyLayout()
    End Sub

End Class
