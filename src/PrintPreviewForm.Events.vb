Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports System.Globalization

Partial Class PrintPreviewForm
    Inherits System.Windows.Forms.Form

    Friend Sub HostControl_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles HostControl.MouseMove
        If Not _isDragging Then
            OnMouseMoveCursor(e.Button, e.X, e.Y)
        End If
        If _isDragging Then
            DragPicture(e.Button, e.X, e.Y)
        End If
    End Sub

    Friend Sub CountPages()
        Dim layer As Integer
        _targetCount = 0
        For index As Integer = 1 To LanguageSettings.ItemCount
            If StorageTable.ItemKinds(index) = 5 Then
                layer = ItemTable.LayerIndexes(index)
                If LayerTable.Layers(layer).Kind = 4 Then
                    _targetCount += 1
                    If layer = GameBoard.SelectedLayer Then
                        _selectedLayerPage = _targetCount
                    End If
                End If
            End If
        Next
    End Sub

    Friend Sub HandleExitClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ConfirmButton.Click
        Close()
    End Sub

    Friend Sub RefreshLayout()
        RedrawPreview(1)
    End Sub

    Friend Sub RestartTimer()
        RefreshTimer.Enabled = False
        RepeatButtonAction(True)
        If Not _pressedButton.Enabled Then
            StopButtonRepeat()
            Return
        End If
        RefreshTimer.Interval = RowHeight
        RefreshTimer.Enabled = True
    End Sub

    Friend Sub DisposeDocument()
        If Document IsNot Nothing Then
            Document.Dispose()
            Document = Nothing
        End If
    End Sub

    Friend Sub HandleFormLoad(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Enabled = False
        Cursor.Current = Cursors.WaitCursor
        IsPreviewInitialized = True
        LanguageHolder.Language.LocalizeWindow(Me)
        PrepareDialog()
    End Sub

    ''' <summary>
    ''' What Load does after the language step: the client size back from its caption, the
    ''' settings window, the skinned buttons, the printer, the sheet and the default picture.
    ''' </summary>
    Friend Sub PrepareDialog()
        ClientSize = LayoutClientSize
        WidthLabelPrefix = DetailsGroupBox.Text
        HeightLabelPrefix = HoverGroup.Text
        _secondaryButtonBaseText = SecondaryButton.Text
        StateMap.SettingsWindow = New SettingsDialog()
        StateMap.SettingsWindow.Show()
        Dim cancel As Boolean = False
        StateMap.SettingsWindow.AttachOwner(Me)
        ReplaceContentPanel()
        ReplaceButton(CloseButton2, "ButtonSpostaASinistra", BrowseButton)
        ReplaceButton(ZoomButton, "ButtonSpostaInAlto", CancelButton)
        ReplaceButton(PreviousButton, "ButtonSpostaADestra", OkButton)
        ReplaceButton(PrintButton, "ButtonSpostaInBasso", CloseButton)
        ReplaceButton(SettingsButton, "ButtonMettiAlCentro", CloseButton3)
        ReplaceButton(NextButton, "ButtonDimensioniMeno", HelpButton)
        ReplaceButton(FitButton, "ButtonDimensioniPiù", ApplyButton)
        InitializeLayout(cancel)
        If cancel Then
            DisposeDocument()
            ' Under Mono a disabled form does not close.
            Me.Enabled = True
            Close()
            Return
        End If
        _isLoaded = True
        PrintPreviewForm_Activated(Nothing, New EventArgs())
    End Sub

    Friend Sub DragPicture(ByVal button As System.Windows.Forms.MouseButtons, ByVal x As Integer, ByVal y As Integer)
        If Form.ActiveForm Is Me AndAlso _isDragging Then
            Dim hostExtent As Integer = Math.Max(HostControl.Width, HostControl.Height)
            Dim pageExtent As Integer = Math.Max(Bounds.Width, Bounds.Height)
            Dim deltaX As Integer = pageExtent * (x - _dragOriginX) \ hostExtent
            Dim deltaY As Integer = pageExtent * (y - _dragOriginY) \ hostExtent
            PlaceDraggedPicture(deltaX, deltaY)
        End If
    End Sub

    Friend Sub UpdateStatusText()
        Dim suffix As String = Nothing
        If _targetCount = 0 Then
            suffix = ""
        End If
        If _targetCount = 1 Then
            suffix = _onePageSuffix
        End If
        If _targetCount > 1 Then
            suffix = TextFormatter.FormatMessage(_pagesSuffixFormat, _targetCount.ToString(), False)
        End If
        SecondaryButton.Text = _secondaryButtonBaseText & suffix
    End Sub

    Friend Sub SetControlState(ByVal ctl As System.Windows.Forms.Control)
        Dim code As Integer = 0
        If ctl Is PrinterCombo Then
            code = 0
        ElseIf ctl Is PrimaryComboBox Then
            code = 2
        ElseIf ctl Is FourthComboBox Then
            code = 4
        ElseIf ctl Is SecondaryComboBox Then
            code = 6
        ElseIf ctl Is ThirdRadioButton Then
            code = 8
        ElseIf ctl Is FourthRadioButton Then
            code = 10
        ElseIf ctl Is FirstRadioButton Then
            code = FirstRadioStateCode
        ElseIf ctl Is SecondRadioButton Then
            code = SecondRadioStateCode
        ElseIf ctl Is WarningLabel Then
            code = 16
        ElseIf ctl Is NoteLabel Then
            code = Padding
        ElseIf ctl Is InfoLabel Then
            code = InfoLabelStateCode
        ElseIf ctl Is ErrorLabel Then
            code = ErrorLabelStateCode
        ElseIf ctl Is CloseButton2 Then
            code = CloseButtonStateCode
        ElseIf ctl Is ZoomButton Then
            code = ZoomStateCode
        ElseIf ctl Is PreviousButton Then
            code = PreviousStateCode
        ElseIf ctl Is PrintButton Then
            code = RowHeight
        ElseIf ctl Is SettingsButton Then
            code = SettingsStateCode
        ElseIf ctl Is HintLabel Then
            code = HintStateCode
        ElseIf ctl Is NextButton Then
            code = NextStateCode
        ElseIf ctl Is FitButton Then
            code = FitStateCode
        ElseIf ctl Is ModeComboBox Then
            code = ModeStateCode
        ElseIf ctl Is FirstPanel Then
            code = GridSpacing
        ElseIf ctl Is MarginPanel Then
            code = MarginPanelStateCode
        ElseIf ctl Is HostControl Then
            code = HostStateCode
        ElseIf ctl Is ConfirmButton Then
            code = ConfirmStateCode
        ElseIf ctl Is SecondaryButton Then
            code = SecondaryStateCode
        ElseIf ctl Is ActionButton Then
            code = ActionStateCode
        End If
        If Not ctl.Enabled Then
            code += 1
        End If
        SkinManager.Current.ApplyImage(ctl, 1, False, 47, code)
    End Sub

    Friend Sub Document_EndPrint(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintEventArgs) Handles Document.EndPrint
        GameBoard.CurrentLayer = _keptLayer
    End Sub

    Friend Sub StepButton_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PreviousButton.MouseDown, CloseButton2.MouseDown, ZoomButton.MouseDown, PrintButton.MouseDown, NextButton.MouseDown, FitButton.MouseDown
        _pageButton = CType(sender, Button)
        _pressedButton = CType(sender, Button)
        _pageButton.Invalidate()
        _pageButton.Update()
        RepeatPageAction()
    End Sub

    Friend Sub ClampBounds()
        Dim minX As Integer = _areaLeft
        Dim minY As Integer = _areaTop
        Dim maxWidth As Integer = _areaWidth
        Dim maxHeight As Integer = _areaHeight
        If PictureLeft < minX Then
            PictureLeft = minX
        End If
        If PictureTop < minY Then
            PictureTop = minY
        End If
        If PictureLeft + PictureWidth > minX + maxWidth Then
            PictureLeft = minX + maxWidth - PictureWidth
        End If
        If PictureTop + PictureHeight > minY + maxHeight Then
            PictureTop = minY + maxHeight - PictureHeight
        End If
    End Sub

    Friend Sub InitializeLayout(ByRef cancel As Boolean)
        BackColor = ThemeColors.Background
        ThirdRadioButton.Top += 2
        FourthRadioButton.Top += 1
        FirstRadioButton.Top += 2
        SecondRadioButton.Top += 1
        CloseButton2.Left += -2
        ZoomButton.Top += -2
        PreviousButton.Left += 2
        PrintButton.Top += 2
        WarningLabel.Top += 3
        InfoLabel.Top += 3
        FooterPanel.Left += 3
        ConfirmButton.Left += 3
        SecondaryButton.Left += 3
        ConfirmButton.Left += 3
        SecondaryButton.Left += 3
        ConfirmButton.Left += -1
        ConfirmButton.BackColor = AppState.ButtonColor
        ScreenFitter.FitToScreen(2, 2, Me, BorderStyles.Current)
        _zoomLevel = 1
        _isMetric = RegionInfo.CurrentRegion.IsMetric
        _isReadOnly = True
        _isEnabled = True
        _isSelected = True
        IsReady = True
        _heightRulerWidth = FirstPanel.Width
        _widthRulerHeight = MarginPanel.Height
        _maxPreviewWidth = HostControl.Width
        _maxPreviewHeight = HostControl.Height
        _isPrinting = False
        CountPages()
        PrepareDocument(cancel)
        If cancel Then
            Return
        End If
        If AppState.CurrentFile = "" Then
            LoadDefaultDocument(cancel)
        Else
            LoadDocumentFile(cancel)
        End If
        If cancel Then
            Return
        End If
        UpdateUnits()
    End Sub

    Friend Sub ComputeScaledBounds()
        Dim boxWidth As Integer = Bounds.Width
        Dim boxHeight As Integer = Bounds.Height
        Dim clientRect As Rectangle = HostControl.ClientRectangle
        Dim clientWidth As Integer = clientRect.Width
        Dim clientHeight As Integer = clientRect.Height
        If _bandWidth = 0 OrElse _bandHeight = 0 Then
            _previewBandLeft = 0
            _previewBandTop = 0
            _previewBandRightMargin = 0
            _previewBandBottomMargin = 0
            _previewBandWidth = 0
            _previewBandHeight = 0
        Else
            _previewBandLeft = CInt(_bandLeft * clientWidth / boxWidth)
            _previewBandTop = CInt(_bandTop * clientHeight / boxHeight)
            _previewBandRightMargin = CInt(_bandRightMargin * clientWidth / boxWidth)
            _previewBandBottomMargin = CInt(_bandBottomMargin * clientHeight / boxHeight)
            _previewBandWidth = clientWidth - _previewBandLeft - _previewBandRightMargin
            _previewBandHeight = clientHeight - _previewBandTop - _previewBandBottomMargin
        End If
        _previewAreaLeft = CInt(_areaLeft * clientWidth / boxWidth)
        _previewAreaTop = CInt(_areaTop * clientHeight / boxHeight)
        _previewAreaRightMargin = CInt(_areaRightMargin * clientWidth / boxWidth)
        _previewAreaBottomMargin = CInt(_areaBottomMargin * clientHeight / boxHeight)
        _previewAreaWidth = clientWidth - _previewAreaLeft - _previewAreaRightMargin
        _previewAreaHeight = clientHeight - _previewAreaTop - _previewAreaBottomMargin
    End Sub

    Friend Sub CreateBackBuffer()
        With HostControl
            Using screen As Graphics = .CreateGraphics()
                _pageBitmap = New Bitmap(Me.ClientRectangle.Width, Me.ClientRectangle.Height, screen)
            End Using
        End With
        _canvas = Graphics.FromImage(_pageBitmap)
        With _canvas
            .CompositingMode = CompositingMode.SourceCopy
            .InterpolationMode = InterpolationMode.NearestNeighbor
            .PageUnit = GraphicsUnit.Display
            .PixelOffsetMode = PixelOffsetMode.None
        End With
    End Sub

    Friend Sub HandleTimerTick(ByVal sender As Object, ByVal e As System.EventArgs) Handles RefreshTimer.Tick
        RestartTimer()
    End Sub

    Friend Sub HitTestRegion(ByVal x As Integer, ByVal y As Integer, ByRef hit As Boolean)
        If Not _isLoaded Then
            hit = False
            Return
        End If
        Dim region As Rectangle = New Rectangle(_previewPictureLeft, _previewPictureTop, _previewPictureWidth, _previewPictureHeight)
        hit = region.Contains(x, y)
    End Sub

    Friend Sub HandlePaint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        DrawControlHighlight(e.Graphics, CType(sender, Control))
    End Sub

    Friend Sub SettingsButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SettingsButton.Click
        CenterPage()
        ScalePictureToPreview()
        RedrawPreview(1)
    End Sub

    Friend Sub DrawControlHighlight(ByVal g As System.Drawing.Graphics, ByVal container As System.Windows.Forms.Control)
        If _activeControl IsNot Nothing AndAlso _activeControl.Parent Is container Then
            HighlightPainter.Draw(1, g, _activeControl, _activeControl)
        End If
        If SelectedControl IsNot Nothing AndAlso SelectedControl.Parent Is container Then
            HighlightPainter.Draw(2, g, SelectedControl, _activeControl)
        End If
    End Sub

    Friend Sub FormatMeasure(ByVal value As Single, ByRef text As String)
        If Not _isMetric Then
            text = Format(value / 100.0, "##0.00")
        Else
            text = Format(value * 0.0254, "##0.0")
        End If
    End Sub

    Friend Sub Control_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles ModeComboBox.MouseEnter, ActionButton.MouseEnter, SecondaryButton.MouseEnter, ConfirmButton.MouseEnter, PrimaryComboBox.MouseEnter, SecondaryComboBox.MouseEnter, FirstRadioButton.MouseEnter, SecondRadioButton.MouseEnter, ThirdRadioButton.MouseEnter, FourthRadioButton.MouseEnter, PrinterCombo.MouseEnter, FourthComboBox.MouseEnter, PreviousButton.MouseEnter, NextButton.MouseEnter, CloseButton2.MouseEnter, ZoomButton.MouseEnter, FitButton.MouseEnter, PrintButton.MouseEnter, SettingsButton.MouseEnter
        Dim ctl As Control
        ctl = CType(sender, Control)
        SelectedControl = ctl
        FocusAnimator.Animate(3, ctl, SelectedControl, _activeControl)
        MediaUtilities.ProcessFrame(False)
        HoverFeedback.Notify()
    End Sub

End Class
