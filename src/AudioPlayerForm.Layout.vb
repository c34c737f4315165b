Partial Friend Class AudioPlayerForm
    Inherits Form

#Region " Cursor "

    Friend Sub ToolButtonRight_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ToolButtonRight.Click
        If IsBusy() Then
            Return
        End If
        AudioTrimmer.Run()
    End Sub

    ''' <summary>
    ''' The left tool queues the trim of the recording (storage action 47), which the page loop or
    ''' the session loop runs on its next pass (WorkQueue.Process).
    ''' </summary>
    Friend Sub ToolButtonLeft_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ToolButtonLeft.Click
        If IsBusy() Then
            Return
        End If
        StorageTable.ActionId = 47
        PendingWork.HasItems = True
    End Sub

#End Region

#Region " Layout "

    Friend Sub ArrangeLayout(ByVal rememberLocation As Boolean)
        Dim boxWidth As Integer
        Dim stripBounds As Rectangle
        Dim boxLeft As Integer
        Dim boxHeight As Integer
        Dim newLocation As Point

        PlaceView()
        If ViewSettings.LayoutMode = 1 OrElse ViewSettings.LayoutMode = 2 OrElse (ViewSettings.LayoutMode = 3 AndAlso ViewOptions.CompactView) Then
            CenterHelper.GetOffset(ClientSize, ViewHost.Size, newLocation)
            ViewHost.Location = newLocation
            If rememberLocation Then
                SoundAssets.SavedLocation = newLocation
            End If
            PositionToolPanel()
        End If

        If ViewSettings.LayoutMode = 3 AndAlso Not ViewOptions.CompactView Then
            CenterHelper.GetOffset(ClientSize, ViewHost.Size, newLocation)
            ViewHost.Location = newLocation
            If rememberLocation Then
                SoundAssets.SavedLocation = newLocation
            End If

            Dim boxTop, sideWidth As Integer

            With ViewHost
                stripBounds = New Rectangle(.Left, .Bottom, .Width, TitleStrip.Height)
            End With
            TitleStrip.Bounds = stripBounds

            With SidePanel
                sideWidth = .Width + (SideClientWidth - .ClientRectangle.Width)
            End With

            boxLeft = ViewHost.Left
            boxWidth = ViewHost.Width - (2 + sideWidth + 2)
            ' The splitter lies on the info box's top edge, as its drag (OnSplitterMouseMove) keeps it.
            SplitBar.Bounds = New Rectangle(boxLeft, TitleStrip.Bottom, boxWidth, SplitBar.Height)
            boxTop = SplitBar.Bottom
            boxHeight = Me.ClientRectangle.Height - boxTop - ColumnCount
            If boxHeight < 80 Then
                boxHeight = 80
            End If
            If boxHeight > 300 Then
                boxHeight = 300
            End If
            InfoBox.Bounds = New Rectangle(boxLeft, boxTop, boxWidth, boxHeight)

            boxLeft = InfoBox.Right + 2
            boxTop = InfoBox.Top + 9
            With SidePanel
                .Bounds = New Rectangle(boxLeft, boxTop, sideWidth, .Height)
            End With

            With SideScrollBar
                boxLeft = SidePanel.Left + (SidePanel.Width - .Width) \ 2
                boxTop = SidePanel.Bottom + 2
                boxHeight = InfoBox.Bottom - boxTop - 9
                .Bounds = New Rectangle(boxLeft, boxTop, .Width, boxHeight)
            End With

            UpdateScrollRange()
            If Not EditorState.Loading Then
                RenderInfoBox()
            End If
        End If

        If OverlayState.Enabled AndAlso OverlayOptions.Visible Then
            OverlayPanel.Bounds = ViewHost.Bounds
        End If
    End Sub

    Friend Sub PositionToolPanel()
        If ToolbarOptions.ShowTools Then
            Dim panelLeft As Integer
            Dim panelTop As Integer

            With ToolPanel
                .Width = .Width - .ClientRectangle.Width + ToolButtonLeft.Width + ToolButtonRight.Width + ButtonSpacing
                .Height = .Height - .ClientRectangle.Height + ToolButtonLeft.Height + 6
                ToolButtonLeft.Location = New Point(3, 3)
                ToolButtonRight.Location = New Point(3 + ToolButtonLeft.Width + 3 + 3, 3)
            End With

            With ToolPanel
                panelLeft = ViewHost.Right - .Width
                panelTop = ViewHost.Bottom - .Height
                .Location = New Point(panelLeft, panelTop)
                .Visible = True
                .BringToFront()
            End With
        End If
    End Sub

    Friend Sub GetButtonCenter(ByVal target As Button)
        Dim centerX, centerY As Integer
        centerX = target.Left + (target.Width \ 2)
        centerY = target.Top + (target.Height \ 2)
    End Sub

    Friend Sub AudioPlayerForm_SizeChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.SizeChanged
        If IsFlipEnabled AndAlso PendingResize Then
            PendingResize = False
            ResizeHelper.Prepare()
            WindowStateStore.Save(WindowState)
        End If
    End Sub

#End Region

#Region " Mouse "

    Friend Sub TrackPageHover(ByVal button As MouseButtons, ByVal x As Integer, ByVal y As Integer)
        Dim newIndex As Integer
        Dim oldIndex As Integer

        LineBuffer.FindIndex(HitKind, HitTarget, oldIndex)
        HitTestPoint(x, y)
        LineBuffer.FindIndex(HitKind, HitTarget, newIndex)

        If oldIndex = -1 AndAlso newIndex = -1 Then
            Return
        End If

        If oldIndex <> -1 AndAlso newIndex = -1 Then
            ClearPageHighlight(True)
            PageLinks.SetHighlight(oldIndex, False)
            Return
        End If

        If oldIndex <> -1 Then
            If oldIndex = newIndex Then
                If DragTracker.Current.StartX <> -10000 Then
                    DragTracker.Current.Update(1, x, y)
                End If
                If DragTracker.Current.StartX = -10000 Then
                    ApplyPageLinkStyles(newIndex, x, y)
                End If
                Return
            End If

            ClearPageHighlight(GameBoard.PageState(newIndex) = 0)
            PageLinks.SetHighlight(oldIndex, False)
        End If

        ApplyPageLinkStyles(newIndex, x, y)
        GameBoard.PageHovered(newIndex) = True
        Effects.Play(11, 3)
        MainHost.Main.RefreshList(False, 0, False, False)
    End Sub

    Friend Sub HandlePagePress(ByVal button As MouseButtons, ByVal x As Integer, ByVal y As Integer)
        Dim newIndex As Integer
        Dim oldIndex As Integer
        Dim busy As Boolean

        If GameBoard.IsFlipping Then
            If GameBoard.FlipLength = 1 OrElse GameBoard.FlipPosition < GameBoard.FlipLength Then
                HandleFlipMouse(x, y)
                Return
            End If
        End If

        LineBuffer.FindIndex(HitKind, HitTarget, oldIndex)
        HitTestPoint(x, y)
        LineBuffer.FindIndex(HitKind, HitTarget, newIndex)

        If oldIndex = -1 AndAlso newIndex = -1 Then
            ResetPointer(x, y)
        ElseIf oldIndex = -1 Then
            EnterPage(newIndex, x, y)
        ElseIf newIndex = -1 Then
            LeavePage(oldIndex)
            ResetPointer(x, y)
        ElseIf oldIndex <> newIndex Then
            LeavePage(oldIndex)
            EnterPage(newIndex, x, y)
        Else
            busy = GameBoard.IsPressed Or GameBoard.IsDragging
            If busy Then
                HandleFlipMouse(x, y)
            Else
                GameBoard.IsPressed = True
                GameBoard.PressedPage = newIndex
                GameBoard.PressCount = 1
                ApplyPageLinkStyles(newIndex, x, y)
            End If
        End If
    End Sub

    Friend Sub TrackRegionHover(ByVal button As MouseButtons, ByVal x As Integer, ByVal y As Integer)
        Dim oldIndex As Integer
        Dim newIndex As Integer

        RegionState.HitTest(HitKind, HitTarget, oldIndex)
        HitTestPoint(x, y)
        RegionState.HitTest(HitKind, HitTarget, newIndex)

        If oldIndex = -1 AndAlso newIndex = -1 Then
            Return
        End If

        If oldIndex = -1 Then
            UpdateHoverCursor(newIndex, x, y)
        ElseIf newIndex = -1 Then
            RestoreCursor(True)
        ElseIf oldIndex <> newIndex Then
            RestoreCursor(GameBoard.RegionTargets(newIndex).Length = 0)
            UpdateHoverCursor(newIndex, x, y)
        Else
            If DragTracker.Current.StartX <> -10000 Then
                DragTracker.Current.Update(1, x, y)
            End If
            If DragTracker.Current.StartX = -10000 Then
                UpdateHoverCursor(newIndex, x, y)
            End If
        End If
    End Sub

    Friend Function GetPreviousFlipPage() As Integer
        If GameBoard.FlipPosition <> -1 Then
            If GameBoard.FlipPosition < GameBoard.FlipLength Then
                Return GameBoard.FlipPosition - 1
            End If
            If GameBoard.FlipPosition = GameBoard.FlipLength Then
                Return 0
            End If
        End If
        Return 0
    End Function

    Friend Sub ExtraButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ExtraButton.Click
        If IsBusy() Then
            Return
        End If
        ExtraActions.Run()
    End Sub

    Friend Sub ResetHover()
        If DragSession.Active IsNot Nothing Then
            Return
        End If
        ClearPageHighlight(True)
        MainHost.Main.RefreshList(False, 0, False, False)
    End Sub

#End Region

#Region " Playback "

    Friend Sub RefreshIdle()
    End Sub

    Friend Sub OpenFirstPage()
        OpenPage(1)
    End Sub

    Friend Sub PlayTrack(ByVal index As Integer, ByVal rewind As Boolean)
        Players(index).Ctlcontrols.play()
        PlayerPaused(index) = False
        If rewind Then
            Viewers(index).Rewind()
        End If
        Viewers(index).SetActive(True)
    End Sub

    Friend Sub ShowNamePanel(ByVal mode As Integer)
        If mode = 1 Then
            NameInput.Text = DefaultTexts.NamePrompt
            NameInput.Enabled = True
            SelectNameText()
            NameInput.Select()
            NamePanel.Update()
        End If
        If mode = 2 Then
            NamePanel.Visible = False
            ViewHost.Update()
        End If
    End Sub

    Friend Sub UpdateIdleState()
    End Sub

    Friend Sub RedrawAll()
        RepaintView()
    End Sub

    Friend Sub LoadPageMetrics(ByVal page As Integer)
        Dim lineCount As Integer
        ContentPainter.MeasurePage(page, lineCount)
        GameBoard.PageLineCount = lineCount
    End Sub

    Friend Sub FadeInOverlay(ByVal renderMode As Integer, ByVal startAfter As Integer)
        Dim now As Long
        Dim start As Long
        Dim elapsed As Long
        Dim progress As Single

        If RefreshOverlay.Instance.Visible Then
            Return
        End If

        RefreshView.Apply(True, True, False)
        RefreshOverlay.Instance.PrepareFade()
        Clock.GetTicks(start)

        Do
            Clock.GetTicks(now)
            elapsed = now - start
            progress = CSng(elapsed / 250.0)
            If progress > 1.0F Then
                progress = 1.0F
            End If
            RefreshOverlay.Instance.SetFade(Me, progress)
            If Not RefreshOverlay.Instance.Visible Then
                RefreshOverlay.Instance.Visible = True
            End If
            RefreshOverlay.Instance.Update()
            If renderMode = 1 Then
                OverlayRenderer.Render(RefreshOverlay.Instance.Surface)
            End If
        Loop While progress < 1.0F

        If startAfter = 1 Then
            RecordStartTime()
            StartTimer()
        End If
    End Sub

    Friend Sub Tick()
    End Sub

    Friend Sub StopAnimationTimer()
        If AnimationTimer IsNot Nothing Then
            AnimationTimer.Enabled = False
            AnimationTimer.Dispose()
            AnimationTimer = Nothing
        End If
    End Sub

#End Region

#Region " Drawing Functions "

    Friend Sub ClearSurface()
        Dim g As Graphics

        g = Me.CreateGraphics
        g.Clear(Me.BackColor)
        g.Dispose()
        g = Nothing
        BackgroundDrawn = False
    End Sub

    Friend Sub PaintControlSkin(ByVal target As Control)
        Dim imageIndex As Integer

        If target Is ToolButtonLeft Then
            imageIndex = 0
        ElseIf target Is ToolButtonRight Then
            imageIndex = 2
        ElseIf target Is TitleStrip Then
            imageIndex = 4
        ElseIf target Is InfoBox Then
            imageIndex = 6
        ElseIf target Is SidePanel Then
            imageIndex = 8
        ElseIf target Is SideScrollBar Then
            imageIndex = SmallScrollStep
        ElseIf target Is ModeSwitch Then
            imageIndex = ButtonSpacing
        ElseIf target Is SpeedSwitch Then
            imageIndex = SpeedImageIndex
        ElseIf target Is LoopSwitch Then
            imageIndex = 16
        ElseIf target Is NameInput Then
            imageIndex = NameImageIndex
        ElseIf target Is ListControl Then
            imageIndex = ItemHeight
        ElseIf target Is ExtraButton Then
            imageIndex = ExtraImageIndex
        ElseIf target Is CloseControl Then
            imageIndex = CloseImageIndex
        ElseIf target Is PrimaryButton Then
            imageIndex = PrimaryImageIndex
        ElseIf target Is SecondButton Then
            imageIndex = SideClientWidth
        Else
            For i As Integer = 1 To GameBoard.PageCount
                If target Is PageBoxes(i) Then
                    imageIndex = ColumnCount
                    Exit For
                End If
                If target Is PageLabels(i) Then
                    imageIndex = PageLabelImageIndex
                    Exit For
                End If
            Next
        End If

        If Not target.Enabled Then
            imageIndex += 1
        End If

        ViewSettings.Skin.PaintControl(target, 1, False, 36, imageIndex)
    End Sub

    Friend Sub DrawFrame(ByVal g As Graphics)
        Dim cornerPoint As Point
        Dim firstPoint, secondPoint As Point
        RefreshView.GetFramePoints(ViewHost, firstPoint, secondPoint, cornerPoint)
        g.DrawImage(TeacherPlayerSettings.CurrentRecord.FrameImages.Images(0), firstPoint)
        g.DrawImage(TeacherPlayerSettings.CurrentRecord.FrameImages.Images(1), secondPoint)
        g.DrawImage(TeacherPlayerSettings.CurrentRecord.CornerImages.Images(0), cornerPoint)
    End Sub

#End Region

End Class
