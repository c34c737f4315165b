Imports WMPLib

Module AppRoutines

    Friend Sub ShowSettingsDialog()
        FormHolder.SettingsDialog = New SettingsForm
        FormHolder.SettingsDialog.ShowDialog()
        FormHolder.SettingsDialog.Dispose()
        FormHolder.SettingsDialog = Nothing
    End Sub

    Friend Sub PaintOrangeFrame(ByVal g As Graphics, ByVal bounds As Rectangle)
        FramePainter.FillFrame(g, bounds, System.Drawing.Color.Orange)
    End Sub

    Friend Sub StopTimer()
        If RangeStart.PlaybackTimer Is Nothing Then Exit Sub
        RangeStart.PlaybackTimer.Enabled = False
        RangeStart.PlaybackTimer.Dispose()
        RangeStart.PlaybackTimer = Nothing
    End Sub

    Friend Sub ResetSession()
        If RegionPainter.IsBusy Then
            Exit Sub
        End If

        If AudioState.IsPlaying Then
            AudioPlayer.StopChannel(2)
        End If

        If Not VideoState.IsEmbedded AndAlso Not FormRegistry.PlayerForm.Visible Then
            FormRegistry.PlayerForm.RestoreView()
        End If

        RefreshView.Apply(False, True, True)
        StatusWindow.StatusPanel.ShowText("")
        NotesPanel.Clear()
        MarkerPanel.Clear()
        HistoryPanel.Clear()
        QueuePanel.Clear()
        EntryList.Clear()
        ViewState.SetMode(3, 0)
        SessionState.IsReset = True
    End Sub

    Friend Sub ShowErrorMessages(ByVal errorCode As Integer)
        If ErrorTexts.Primary Is Nothing Then
            TextLoader.Load(1, ErrorTexts.Primary)
            TextLoader.Load(2, HelpTexts.Secondary)
        End If

        Dim message As String
        Dim showEncodingWarning As Boolean
        Dim showWarning As Boolean

        WarningCheck.Evaluate(errorCode, showWarning)
        If showWarning Then
            message = WarningTexts.Warning
            MsgBox(message, MsgBoxStyle.Exclamation)
        End If

        EncodingCheck.Evaluate(errorCode, showEncodingWarning)
        If showEncodingWarning Then
            message = WarningTexts.Warning
            MsgBox(message, MsgBoxStyle.Exclamation)
        End If
    End Sub

    Friend Sub ValidateEntries(ByRef isValid As Boolean)
        Dim status As Integer
        Dim index As Integer
        For index = 1 To 5
            If ChannelTable.ChannelIds(index) <> Integer.MinValue Then
                ChannelStatus.GetStatus(ChannelTable.ChannelIds(index), status)
                If status = 526 Then
                    isValid = False
                    Exit Sub
                End If
            End If
        Next
        isValid = True
    End Sub

    Friend Sub DrawBorderStyle(ByVal layerIndex As Integer, ByVal bounds As Rectangle)
        Dim stepIndex, offset As Integer
        Dim startPos, stepX As Single
        Dim lineColor As Color
        Dim y, rightEdge, style, topEdge As Integer
        Dim endPos As Single
        Dim steps(3) As Single

        style = LayerStore.Layers(layerIndex).BorderStyle
        lineColor = LayerStore.Layers(layerIndex).BorderColor
        If style <> 0 AndAlso lineColor.A <> 0 Then
            Dim cellWidth, cellHeight, pos As Single
            Dim bottomEdge, x, leftEdge As Integer
            Dim useCellSize As Boolean
            Dim borderPen As New Pen(lineColor)

            cellWidth = LayerStore.Layers(layerIndex).CellWidth / GameBoard.Zoom
            cellHeight = LayerStore.Layers(layerIndex).CellHeight / GameBoard.Zoom
            leftEdge = bounds.Left
            topEdge = bounds.Top
            rightEdge = bounds.Right - 1
            bottomEdge = bounds.Bottom - 1
            useCellSize = LayerStore.Layers(layerIndex).UseCellSize
            If useCellSize Then offset = 0
            If Not useCellSize Then LineMetrics.GetOffset(2, offset)

            Select Case style
                Case 1, 4, 5
                    If useCellSize Then startPos = topEdge + cellHeight - 1
                    If Not useCellSize Then startPos = topEdge + offset - 1
                    endPos = bottomEdge - 1
                    For pos = startPos To endPos Step cellHeight
                        y = CInt(Fix(pos))
                        GameBoard.Canvas.DrawLine(borderPen, leftEdge, y, rightEdge, y)
                    Next
            End Select

            If style = 2 OrElse style = 3 Then
                If style = 2 Then
                    steps(1) = 7 * cellHeight / 19
                    steps(2) = 5 * cellHeight / 19
                    steps(3) = steps(1)
                End If
                If style = 3 Then
                    steps(1) = 7 * cellHeight / 17
                    steps(2) = 3 * cellHeight / 17
                    steps(3) = steps(1)
                End If
                If useCellSize Then startPos = topEdge + steps(1) - 1
                If Not useCellSize Then startPos = topEdge + offset - 1
                endPos = bottomEdge - 1
                pos = startPos
                If useCellSize Then stepIndex = 2
                If Not useCellSize Then stepIndex = 1
                Do
                    y = CInt(Fix(pos))
                    GameBoard.Canvas.DrawLine(borderPen, leftEdge, y, rightEdge, y)
                    pos += steps(stepIndex)
                    stepIndex += 1
                    If stepIndex > 3 Then stepIndex = 1
                Loop While pos <= endPos
            End If

            If style = 4 OrElse style = 5 Then
                If style = 4 Then stepX = cellHeight
                If style = 5 Then stepX = cellWidth
                If useCellSize Then startPos = leftEdge + stepX - 1
                If Not useCellSize Then startPos = leftEdge + offset - 1
                endPos = rightEdge - 1
                For pos = startPos To endPos Step stepX
                    x = CInt(Fix(pos))
                    GameBoard.Canvas.DrawLine(borderPen, x, topEdge, x, bottomEdge)
                Next
            End If

            borderPen.Dispose()
            borderPen = Nothing
        End If
    End Sub

    Friend Sub OnRefreshTimerTick(ByVal sender As Object, ByVal e As System.EventArgs)
        If GameBoard.NeedsRefresh Then
            GameBoard.NeedsRefresh = False
            If Form.ActiveForm Is FormRegistry.PlayerForm OrElse Form.ActiveForm Is EditorForms.EditorWindow OrElse Form.ActiveForm Is DialogHost.Preview Then
                If RenderFlags.TimelineDirty Then
                    TrackTimeline.UpdateSelection()
                End If
                If GraphicsState.Dirty Then
                    GraphicsUtil.Refresh()
                End If
                If TextState.Pending Then
                    TextLoader.Flush()
                End If
                If PageFlags.Pending Then
                    PageFlusher.Flush()
                End If
                If ListFlags.Pending Then
                    ListRenderer.Flush()
                End If
            End If
        End If
    End Sub

    Friend Sub ResetColorMatrix()
        Dim column As Integer
        If PageIndexState.Mode = 1 OrElse PageIndexState.Mode = 3 OrElse ViewOptions.ForceReset Then
            ToolbarPanel.Reset()
            GraphicsUtil.Reset()
            BrushPanel.Reset()
            ShapePanel.Reset()
            CanvasHelpers.Reset()
            Dim row As Integer
            With ImageEffects.ColorTransform
                For row = 0 To 4
                    For column = 0 To 4
                        .Item(row, column) = 0
                    Next
                Next
                .Matrix00 = 1
                .Matrix11 = 1
                .Matrix22 = 1
                .Matrix33 = 1
                .Matrix44 = 1
            End With
            EffectFlags.MatrixChanged = True
        End If
        If PageIndexState.Mode = 1 Then FrameCounter.Value = 1
        If PageIndexState.Mode = 2 Then FrameCounter.Value = 2
        LayerTable.SelectedLayer = 0
        UndoState.Position = 0
        RedoState.Position = 0
        ScrollState.Offset = 0
        RegionPainter.ActiveRegion = 0
        LanguageSettings.CursorIndex = 0
        ScreenLayout.Apply(2)
    End Sub

    Friend Sub RestorePlayback()
        Dim state As WMPPlayState
        Dim position As Double
        With FormRegistry.PlayerForm.MediaPlayer
            state = .playState
            .Ctlcontrols.pause()
            position = .Ctlcontrols.currentPosition
            .settings.rate = PlaybackSettings.Rate
            .Ctlcontrols.currentPosition = position
            If state = WMPPlayState.wmppsPlaying OrElse state = WMPPlayState.wmppsScanForward OrElse state = WMPPlayState.wmppsTransitioning Then
                PlayerControl.ContinuePlay()
            End If
        End With
    End Sub

    Friend Sub WriteLogMarker()
        ActivityLog.Write(1)
    End Sub

End Module
