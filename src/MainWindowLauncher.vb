Module MainWindowLauncher

    Friend Sub ResetState()
        FrameCounter.CurrentFrame = 0
        SoundAssets.FileNames = New String(0) {}
        DisplayConfig.Offsets = New Long(0) {}
        TrackTable.Lengths = New Integer(0) {}
        PageState.PageNumbers = New Integer(0) {}
        ColumnPosition.Widths = New Short(0) {}
    End Sub

    Friend Sub ShowMainWindow()
        ActivityLog.Write(1)
        ViewMode.MainWindowActive = False
        If ScrollSettings.ShouldRestoreScroll() Then
            OpenForms.SidePanel.ResetScroll()
        End If
        With OpenForms.SidePanel
            .ScrollPanel.AutoScrollPosition = New Point(0, .ItemList.Top - .ScrollPanel.AutoScrollPosition.Y)
        End With
        TimeColumns.SelectedIndex = -1
        SearchState.Active = False
        PlaybackState.Seeking = False
        EditState.Modified = False
        SelectionState.HasSelection = False
        StatusDisplay.SetState(6, 0)
        DragState.IsDragging = False
        SessionDefaults.AutoAdvance = False
        MenuFlags.DialogRequested = False
        LayerTable.MenuRequested = False
        Display.Update()
        If AppSettings.LayoutMode = 3 Then
            FormRegistry.PlayerForm.DockPanel(OpenForms.SidePanel.ScrollPanel)
            FormRegistry.PlayerForm.SetView(1)
        End If
        If AppSettings.LayoutMode = 3 Then
            AudioTrimmer.Prepare()
            AudioTrimmer.RedrawWave()
            WaveTableState.Reset()
        End If
        FormRegistry.PlayerForm.ShowTracks()
        FormRegistry.PlayerForm.Menu = MainHost.Main.MainMenu1.CloneMenu()
        FormRegistry.PlayerForm.PrepareDisplay()
        FormRegistry.PlayerForm.Visible = True
        With MainHost.Main
            .Visible = False
            .Menu.Dispose()
            .Menu = Nothing
        End With
        With FormRegistry.PlayerForm
            .SetMode(2, 2)
            .ApplyTitle(Captions.AppTitle)
            .RefreshLayout()
        End With
        If EffectSettings.Animate Then
            FormEffects.FadeIn(FormRegistry.PlayerForm, FormRegistry.PlayerForm.ViewHost)
        End If
        ActivityLog.Write(2)
        Do
            PlaybackProfile.Apply()
            InputFlags.Handled = False
            CryptoSettings2.Dirty = False
            If PendingWork.HasItems Then
                WorkQueue.Process()
            End If
            'If we STOP or PAUSE, run a "special" mini-loop where we don't update the tag screen
            If GraphicsState2.IsPaused Then
                PauseLoop.Run()
                Display.Update()
                If AppSettings.LayoutMode = 3 Then
                    FormRegistry.PlayerForm.SetView(1)
                End If
                If KeyFlags.Pressed(31) Then Continue Do
                If KeyFlags.Pressed(32) Then Continue Do
                If KeyFlags.Pressed(33) Then Continue Do
            End If
            ' Same thing for the tag screen
            If PlaybackState.IsRunning Then
                MediaTools.ShowTags()
                Display.Update()
                If AppSettings.LayoutMode = 3 Then
                    FormRegistry.PlayerForm.SetView(1)
                End If
                If KeyFlags.Pressed(31) Then Continue Do
                If KeyFlags.Pressed(32) Then Continue Do
                If KeyFlags.Pressed(33) Then Continue Do
            End If
            If MenuFlags.DialogRequested Then
                RefreshView.Apply(True, True, True)
                MenuFlags.DialogRequested = False
                ColorDefaults.DialogChoice = -1
                OptionForms.OptionsDialog = New OptionsDialog
                With OptionForms.OptionsDialog
                    .StartPage = DialogDefaults.StartPage
                    .Heading = DialogText.Heading
                End With
                OptionForms.OptionsDialog.ShowDialog()
                ColorDefaults.DialogChoice = OptionForms.OptionsDialog.Choice
                OptionForms.OptionsDialog.Dispose()
                OptionForms.OptionsDialog = Nothing
                ' The session goes on while playback runs or another dialog is asked for.
                If RunDialogChoice() OrElse PlaybackState.IsRunning OrElse MenuFlags.DialogRequested Then Continue Do
            End If
            Exit Do
        Loop
        RegionCache.Clear()
        ToolbarState.SetState(1)
        ViewMode.MainWindowActive = True
        ' A close asked during the session ends the program now that its lesson has ended.
        If RegionHolder.ClosingRequested Then AppShutdown.Begin() : Return
        If ScrollSettings.ShouldRestoreScroll() Then
            OpenForms.SidePanel.ResetScroll()
        End If
        Display.Update()
        If AppSettings.LayoutMode = 3 Then
            FormRegistry.PlayerForm.AdjustHeight(OpenForms.SidePanel.ScrollPanel.Height)
            FormRegistry.PlayerForm.SetView(7)
        End If
        If AppSettings.LayoutMode = 3 Then
            AudioTrimmer.Prepare()
            AudioTrimmer.RedrawWave()
            WaveTableState.Reset()
        End If
        MainHost.Main.RestoreLayout()
        MainHost.Main.Menu = MainHost.Main.MainMenu1.CloneMenu()
        MainHost.Main.ShowContent()
        MainHost.Main.Visible = True
        With FormRegistry.PlayerForm
            .Visible = False
            .Menu.Dispose()
            .Menu = Nothing
        End With
        If Not EffectSettings.Animate AndAlso OpenForms.SidePanel.Visible Then
            OpenForms.SidePanel.Visible = False
            OpenForms.SidePanel.AttachTo(MainHost.Main, 1.0F)
            OpenForms.SidePanel.Visible = True
            MainHost.Main.StartTimer()
        End If
        With MainHost.Main
            .SetMode(2)
            .ApplyTitle(Captions.AppTitle)
            .RefreshLayout()
            .UpdateMenus()
            .UpdateStatus()
            .ResumeView()
        End With
        If EffectSettings.Animate Then
            FormEffects.FadeIn(MainHost.Main, MainHost.Main.ContentArea)
        End If
        If PlaybackState.ResumePending Then
            ToolbarState.SetState(2)
            Playback.Resume()
        End If
        If ColorDefaults.DialogChoice = 6 Then
            ColorDefaults.DialogChoice = -1
            PanelHelpers.ToggleSidePanel()
        End If
    End Sub

    ''' <summary>
    ''' What the options dialog's choice (ColorDefaults.DialogChoice) does in the session loop;
    ''' True when the loop must run again.
    ''' </summary>
    Friend Function RunDialogChoice() As Boolean
        If ColorDefaults.DialogChoice = 1 Then
            ColorDefaults.DialogChoice = -1
            ListActions.Rebuild()
            Display.Update()
            Return True
        End If
        If ColorDefaults.DialogChoice = 2 Or ColorDefaults.DialogChoice = 3 Then
            'Turn off flag
            ColorDefaults.DialogChoice = -1
            'Reset menu
            OpenForms.SidePanel.ClearSelection()
            If PlaybackState.IsRunning Then
                MediaTools.ShowTags()
                Display.Update()
                If AppSettings.LayoutMode = 3 Then
                    FormRegistry.PlayerForm.SetView(1)
                End If
                If KeyFlags.Pressed(31) Then Return True
                If KeyFlags.Pressed(32) Then Return True
                If KeyFlags.Pressed(33) Then Return True
            End If
        End If
        If ColorDefaults.DialogChoice = 4 OrElse ColorDefaults.DialogChoice = 5 Then
            Effects.Trigger(21)
            If PlaybackState.IsRunning Then
                MediaTools.ShowTags()
                Display.Update()
                If AppSettings.LayoutMode = 3 Then
                    FormRegistry.PlayerForm.SetView(1)
                End If
                If KeyFlags.Pressed(31) Then Return True
                If KeyFlags.Pressed(32) Then Return True
                If KeyFlags.Pressed(33) Then Return True
            End If
        End If
        Return False
    End Function

    Friend Sub ExpandDashCaps(ByRef caps() As System.Drawing.Drawing2D.DashCap, ByVal upperBound As Integer)
        ReDim Preserve caps(upperBound)
    End Sub

    Friend Sub HandleMouseDrag(ByVal control As System.Windows.Forms.Control, ByVal e As System.Windows.Forms.MouseEventArgs, ByRef isHit As Boolean)
        isHit = ((e.Button = MouseButtons.Left Or e.Button = MouseButtons.Right) And control.ClientRectangle.Contains(e.X, e.Y))
    End Sub

    Friend Sub UpdateToolbarState()
        Dim changed As Boolean
        RefreshView.Apply(False, True, True)
        'make sure main toolbar buttons are set properly
        If ViewMode.MainWindowActive = True Then
            OpenForms.SidePanel.SyncButtons(MainHost.Main, changed)
        End If
        If ViewMode.MainWindowActive = False Then
            OpenForms.SidePanel.SyncButtons(FormRegistry.PlayerForm, changed)
        End If
        If changed = True Then
            If ViewMode.MainWindowActive = True Then
                MainHost.Main.AnimatePageFlip(1, 1)
            End If
            If ViewMode.MainWindowActive = False Then
                FormRegistry.PlayerForm.AnimatePageFlip(1, 1)
            End If
        End If
    End Sub

    Friend Sub IncrementFrame()
        Display.Advance()
    End Sub

    Friend Sub AdvanceCounters(ByVal values() As Integer, ByVal weights() As Single, ByRef text As String)
    End Sub

    Friend Function FormatElapsedTime(ByVal milliseconds As Integer) As String
        Dim millis As Integer
        Dim minutes As Integer
        Dim totalSeconds As Integer
        Dim seconds As Integer
        totalSeconds = milliseconds \ 1000 '1000 ms = 1 sec
        minutes = milliseconds \ 60000 '60000 ms = 1 min
        millis = milliseconds - (totalSeconds * 1000)
        seconds = totalSeconds - (minutes * 60)
        Return Format(minutes, "##00") & ":" & Format(seconds, "00") & "." & Format(millis, "000")
    End Function

    Friend Sub BuildRegionRectangles(ByVal useLineWidths As Boolean, ByVal usePenWidths As Boolean, ByVal styleIndex As Integer)
        Dim cellWidth As Single
        Dim defaultWidth As Single
        Dim defaultInflate As Integer
        Dim penWidth As Single
        Dim cellRect As Rectangle
        Dim group As Integer
        Dim cell As Integer
        Dim inflateBy As Integer
        Dim firstCell As Integer
        Dim lastCell As Integer
        Dim lineWidth As Integer
        If useLineWidths = True Then defaultWidth = LineDefaults.Width
        If usePenWidths = True Then defaultWidth = PenDefaults.Width
        'one of these must be true
        If useLineWidths = False And usePenWidths = False Then defaultWidth = 1
        If defaultWidth < 1 Then defaultInflate = 0
        If defaultWidth = 1 Then defaultInflate = 0
        If defaultWidth > 1 Then defaultInflate = CInt(defaultWidth / 2) + 1
        For group = 1 To GameBoard.GroupCount
            firstCell = GameBoard.GroupFirst(group)
            lastCell = GameBoard.GroupLast(group)
            For cell = firstCell To lastCell
                Dim left As Integer = GameBoard.CellLeft(cell)
                Dim top As Integer = GameBoard.CellTop(cell)
                Dim right As Integer = GameBoard.CellRight(cell)
                Dim bottom As Integer = GameBoard.CellBottom(cell)
                cellRect = New Rectangle(left, top, right - left + 1, bottom - top + 1)
                If (GameBoard.CellFlags(cell) And 4) = 0 Then
                    If GameBoard.GroupKind(group) <> 4 Then
                        inflateBy = defaultInflate
                    Else
                        inflateBy = 0
                    End If
                Else
                    If useLineWidths = True Then
                        LineWidths.GetLineWidth(styleIndex, GameBoard.CellStyle(cell), lineWidth, 0)
                        cellWidth = lineWidth
                    End If
                    If usePenWidths = True Then
                        PenWidths.GetPenWidth(styleIndex, GameBoard.CellStyle(cell), penWidth, 0)
                        cellWidth = penWidth
                    End If
                    If cellWidth = 1 Then
                        inflateBy = 0
                    End If
                    If cellWidth > 1 Then
                        inflateBy = CInt(cellWidth / 2) + 1
                    End If
                End If
                cellRect.Inflate(inflateBy, inflateBy)
                GameBoard.CellBounds(cell) = cellRect
            Next cell
        Next group
        For group = 1 To GameBoard.GroupCount
            firstCell = GameBoard.GroupFirst(group)
            lastCell = GameBoard.GroupLast(group)
            GameBoard.GroupBounds(group) = GameBoard.CellBounds(firstCell)
            For cell = firstCell + 1 To lastCell
                GameBoard.GroupBounds(group) = Rectangle.Union(GameBoard.GroupBounds(group), GameBoard.CellBounds(cell))
            Next cell
        Next group
        GameBoard.TotalBounds = GameBoard.GroupBounds(1)
        For group = 2 To GameBoard.GroupCount
            GameBoard.TotalBounds = Rectangle.Union(GameBoard.TotalBounds, GameBoard.GroupBounds(group))
        Next group
    End Sub

    Friend Sub RecalculateRegions(ByVal mode As Integer)
        Dim bounds As Rectangle
        Dim work As Region
        Dim index As Integer
        Dim other As Integer
        Dim colorKey As Integer
        Dim shapeKey As Integer
        Dim wasIndex As Integer
        Dim nowIndex As Integer
        Dim wasColor As Integer
        Dim wasShape As Integer
        Dim owner As Integer
        Dim found As Boolean
        'clear out reg
        RegionCache.Clear()
        'get new reg
        BoardLayout.Rebuild()
        For index = 1 To GameBoard.NowCount
            colorKey = GameBoard.NowColor(index)
            shapeKey = GameBoard.NowShape(index)
            'compare to see if already in reg
            found = False
            For other = 1 To GameBoard.WasCount
                If GameBoard.WasColor(other) = colorKey AndAlso GameBoard.WasShape(other) = shapeKey Then
                    found = True
                    Exit For
                End If
            Next other
            'Add
            If Not found Then
                PageRegionPrinter.MergeRegions(RegionHolder.Combined, GameBoard.NowRegion(index))
            End If
        Next index
        For index = 1 To GameBoard.WasCount
            colorKey = GameBoard.WasColor(index)
            shapeKey = GameBoard.WasShape(index)
            'compare to see if already in reg
            found = False
            For other = 1 To GameBoard.NowCount
                If GameBoard.NowColor(other) = colorKey AndAlso GameBoard.NowShape(other) = shapeKey Then
                    found = True
                    Exit For
                End If
            Next other
            'Add
            If Not found Then
                PageRegionPrinter.MergeRegions(RegionHolder.Combined, GameBoard.WasRegion(index))
            End If
        Next index
        For index = 1 To GameBoard.WasCount
            colorKey = GameBoard.WasColor(index)
            shapeKey = GameBoard.WasShape(index)
            For other = 1 To GameBoard.NowCount
                If GameBoard.NowColor(other) = colorKey AndAlso GameBoard.NowShape(other) = shapeKey Then
                    work = GameBoard.WasRegion(index).Clone()
                    work.Xor(GameBoard.NowOutline(other))
                    PageRegionPrinter.MergeRegions(RegionHolder.Combined, work)
                    work.Dispose()
                    work = Nothing
                    Exit For
                End If
            Next other
        Next index
        If mode <> 9 And mode <> 11 Then
            For wasIndex = 1 To GameBoard.WasCount
                wasColor = GameBoard.WasColor(wasIndex)
                wasShape = GameBoard.WasShape(wasIndex)
                For nowIndex = 1 To GameBoard.NowCount
                    If GameBoard.NowColor(nowIndex) = wasColor AndAlso GameBoard.NowShape(nowIndex) = wasShape Then
                        For index = 1 To GameBoard.NowShiftCount
                            owner = GameBoard.NowShiftOwner(index)
                            If owner = nowIndex Then
                                colorKey = GameBoard.NowShiftColor(index)
                                If colorKey = 11 Then
                                    shapeKey = GameBoard.NowShiftShape(index)
                                    found = False
                                    For other = 1 To GameBoard.WasShiftCount
                                        If GameBoard.WasShiftColor(other) = colorKey AndAlso GameBoard.WasShiftShape(other) = shapeKey Then
                                            found = True
                                            Exit For
                                        End If
                                    Next other
                                    If Not found Then
                                        work = GameBoard.NowShiftRegion(index).Clone()
                                        work.Intersect(GameBoard.NowRegion(owner))
                                        PageRegionPrinter.MergeRegions(RegionHolder.Combined, work)
                                        work.Dispose()
                                        work = Nothing
                                    End If
                                End If
                            End If
                        Next index
                        For index = 1 To GameBoard.WasShiftCount
                            owner = GameBoard.WasShiftOwner(index)
                            If owner = wasIndex Then
                                colorKey = GameBoard.WasShiftColor(index)
                                shapeKey = GameBoard.WasShiftShape(index)
                                found = False
                                For other = 1 To GameBoard.NowShiftCount
                                    If GameBoard.NowShiftColor(other) = colorKey AndAlso GameBoard.NowShiftShape(other) = shapeKey Then
                                        found = True
                                        Exit For
                                    End If
                                Next other
                                If Not found Then
                                    If colorKey <> GameBoard.ExcludedColor OrElse shapeKey <> GameBoard.ExcludedShape Then
                                        work = GameBoard.WasShiftRegion(index).Clone()
                                        work.Intersect(GameBoard.WasRegion(owner))
                                        PageRegionPrinter.MergeRegions(RegionHolder.Combined, work)
                                        work.Dispose()
                                        work = Nothing
                                    End If
                                End If
                            End If
                        Next index
                        For index = 1 To GameBoard.NowOverlapCount
                            owner = GameBoard.NowOverlapOwner(index)
                            If owner = nowIndex Then
                                colorKey = GameBoard.NowOverlapColor(index)
                                shapeKey = GameBoard.NowOverlapShape(index)
                                found = False
                                For other = 1 To GameBoard.WasOverlapCount
                                    If GameBoard.WasOverlapColor(other) = colorKey AndAlso GameBoard.WasOverlapShape(other) = shapeKey Then
                                        found = True
                                        Exit For
                                    End If
                                Next other
                                If Not found Then
                                    work = GameBoard.NowOverlapRegion(index).Clone()
                                    PageRegionPrinter.MergeRegions(work, GameBoard.NowOverlapExtra(index))
                                    work.Intersect(GameBoard.NowRegion(owner))
                                    PageRegionPrinter.MergeRegions(RegionHolder.Combined, work)
                                    work.Dispose()
                                    work = Nothing
                                End If
                            End If
                        Next index
                        For index = 1 To GameBoard.WasOverlapCount
                            owner = GameBoard.WasOverlapOwner(index)
                            If owner = wasIndex Then
                                colorKey = GameBoard.WasOverlapColor(index)
                                shapeKey = GameBoard.WasOverlapShape(index)
                                found = False
                                For other = 1 To GameBoard.NowOverlapCount
                                    If GameBoard.NowOverlapColor(other) = colorKey AndAlso GameBoard.NowOverlapShape(other) = shapeKey Then
                                        found = True
                                        Exit For
                                    End If
                                Next other
                                If Not found Then
                                    work = GameBoard.WasOverlapRegion(index).Clone()
                                    PageRegionPrinter.MergeRegions(work, GameBoard.WasOverlapExtra(index))
                                    work.Intersect(GameBoard.WasRegion(owner))
                                    PageRegionPrinter.MergeRegions(RegionHolder.Combined, work)
                                    work.Dispose()
                                    work = Nothing
                                End If
                            End If
                        Next index
                        For index = 1 To GameBoard.NowAddCount
                            owner = GameBoard.NowAddOwner(index)
                            If owner = nowIndex Then
                                colorKey = GameBoard.NowAddColor(index)
                                shapeKey = GameBoard.NowAddShape(index)
                                found = False
                                For other = 1 To GameBoard.WasAddCount
                                    If GameBoard.WasAddColor(other) = colorKey AndAlso GameBoard.WasAddShape(other) = shapeKey Then
                                        found = True
                                        Exit For
                                    End If
                                Next other
                                If Not found Then
                                    work = GameBoard.NowAddRegion(index).Clone()
                                    work.Intersect(GameBoard.NowRegion(owner))
                                    PageRegionPrinter.MergeRegions(RegionHolder.Combined, work)
                                    work.Dispose()
                                    work = Nothing
                                End If
                            End If
                        Next index
                        For index = 1 To GameBoard.WasAddCount
                            owner = GameBoard.WasAddOwner(index)
                            If owner = wasIndex Then
                                colorKey = GameBoard.WasAddColor(index)
                                shapeKey = GameBoard.WasAddShape(index)
                                found = False
                                For other = 1 To GameBoard.NowAddCount
                                    If GameBoard.NowAddColor(other) = colorKey AndAlso GameBoard.NowAddShape(other) = shapeKey Then
                                        found = True
                                        Exit For
                                    End If
                                Next other
                                If Not found Then
                                    work = GameBoard.WasAddRegion(index).Clone()
                                    work.Intersect(GameBoard.WasRegion(owner))
                                    PageRegionPrinter.MergeRegions(RegionHolder.Combined, work)
                                    work.Dispose()
                                    work = Nothing
                                End If
                            End If
                        Next index
                    End If
                Next nowIndex
            Next wasIndex
        End If
        If Not RegionHolder.Combined.IsEmpty(RegionFlags.Canvas) Then
            RegionBounds.Measure(RegionHolder.Combined, RegionFlags.Canvas, bounds)
            'find bounds of auto scroll area
            FileOptions.ScrollLeft = bounds.Left
            ColumnPosition.ScrollTop = bounds.Top
            CryptoSettings2.ScrollWidth = bounds.Width
            RegionFlags.ScrollBottom = bounds.Bottom - 1 ' base 1 index
            NoteColumns.FirstVisibleRow = ColumnPosition.ScrollTop
            Unused.Offset = 0
            ScrollState.Position = 0
            PictureLoader.Load(2) 'minimum for 1 pic
            CallCounter.LastBounds = bounds
        End If
    End Sub

    Friend Sub FormatAssignment(ByVal value As Integer, _
    ByVal text As String)
        TemplateStrings.Assignments = AssignmentText.Prefix & " " & value.ToString & " = " & text
    End Sub
End Module
