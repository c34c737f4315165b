Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Drawing.Printing
Imports System.Globalization

Partial Friend Class PrintPreviewForm
    Inherits System.Windows.Forms.Form

    Friend PreviewScale As Integer
    Friend _bandWidth As Integer
    Friend _bandTop As Integer
    Friend UnprintableRight As Single
    Friend InchLabel As String
    Friend _bandRightMargin As Integer
    Friend UnprintableTop As Single

    Friend Sub ReadPrinterMetrics()
        Dim g As Graphics
        Dim dpiY As Integer
        g = MeasurementGraphics.Create(Document.PrinterSettings)
        Dim hdc As IntPtr
        Dim dpiX As Integer = CInt(g.DpiX)
        dpiY = CInt(g.DpiY)
        hdc = g.GetHdc()
        PhysicalWidth = GetDeviceCaps(hdc, PhysicalWidthIndex)
        PhysicalHeight = GetDeviceCaps(hdc, PhysicalHeightIndex)
        PhysicalOffsetX = GetDeviceCaps(hdc, PhysicalOffsetXIndex)
        PhysicalOffsetY = GetDeviceCaps(hdc, PhysicalOffsetYIndex)
        HorizontalResolution = GetDeviceCaps(hdc, HorzResIndex)
        VerticalResolution = GetDeviceCaps(hdc, VertResIndex)
        UnprintableRightPixels = PhysicalWidth - HorizontalResolution - PhysicalOffsetX
        UnprintableBottomPixels = PhysicalHeight - VerticalResolution - PhysicalOffsetY
        UnprintableLeft = CSng(PhysicalOffsetX * PercentScale / dpiX)
        UnprintableTop = CSng(PhysicalOffsetY * PercentScale / dpiY)
        UnprintableRight = CSng(UnprintableRightPixels * PercentScale / dpiX)
        UnprintableBottom = CSng(UnprintableBottomPixels * PercentScale / dpiY)
        HardMarginX = CInt(Fix(UnprintableLeft)) + 6
        HardMarginY = CInt(Fix(UnprintableTop)) + 6
        RightMarginRounded = CInt(Fix(UnprintableRight)) + 6
        BottomMarginRounded = CInt(Fix(UnprintableBottom)) + 6
        g.ReleaseHdc(hdc)
        g.Dispose()
        g = Nothing
    End Sub

    Friend Sub OnPrinterChanged(ByVal sender As Object, ByVal e As EventArgs) Handles PrinterCombo.SelectedIndexChanged
        Dim abort As Boolean
        If IsPreviewInitialized AndAlso _isReadOnly Then
            If sender Is PrinterCombo Then
                Document.PrinterSettings.PrinterName = PrinterCombo.Items(PrinterCombo.SelectedIndex).ToString()
            End If
            SetBusyState(1)
            PreparePrinter(False, True, True, abort)
            If abort Then
                DisposeDocument()
                Close()
                Return
            End If
            RebuildPreview(False, abort)
            If abort Then
                DisposeDocument()
                Close()
                Return
            End If
            SetBusyState(2)
        End If
    End Sub

    Friend Sub SelectCurrentPrinter(ByVal sender As Object, ByVal e As EventArgs) Handles PrinterCombo.DropDown
        Dim index As Integer
        Dim printerName As String
        PrinterCombo.BeginUpdate()
        Dim abort As Boolean
        FillPrinterList(abort)
        If abort Then
            DisposeDocument()
            Close()
            Return
        End If
        _isReadOnly = False
        printerName = Document.PrinterSettings.PrinterName
        index = 0
        For i As Integer = 0 To PrinterCombo.Items.Count - 1
            If PrinterCombo.Items(i).ToString() = printerName Then
                index = i
                Exit For
            End If
        Next
        PrinterCombo.SelectedIndex = index
        If printerName <> PrinterCombo.Items(index).ToString() Then
            Document.PrinterSettings.PrinterName = PrinterCombo.Items(index).ToString()
        End If
        _isReadOnly = True
        PrinterCombo.EndUpdate()
    End Sub

    Friend Sub OnFormClosing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles Me.Closing
        SessionTracker.EndSession()
        SkinManager.Current.ResetStatus()
        MediaUtilities.ProcessFrame(False)
        ShutdownHelper.ReleaseAll()
        Me.Visible = False
        Menu.Dispose()
        Menu = Nothing
        StateMap.SettingsWindow.Dispose()
        StateMap.SettingsWindow = Nothing
        SavePrinterSettings()
        DisposeDocument()
        DisposeImages()
    End Sub

    Friend Sub OnPreviewMouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles HostControl.MouseUp
        EndPictureDrag()
    End Sub

    Friend Sub PlaceDraggedPicture(ByVal offsetX As Integer, ByVal offsetY As Integer)
        PictureLeft = _dragStartLeft + offsetX
        PictureTop = _dragStartTop + offsetY
        ClampBounds()
        ScalePictureToPreview()
        RedrawPreview(1)
    End Sub

    Friend Sub SavePrinterSettings()
        If Document Is Nothing Then
            Return
        End If
        If Not IsReady Then
            Return
        End If
        With Document
            PrinterNameStore.PrinterName = .PrinterSettings.PrinterName
            TextResources.PaperSizeName = .DefaultPageSettings.PaperSize.ToString()
            PaperSourceStore.PaperSourceName = .DefaultPageSettings.PaperSource.ToString()
            LayoutConfig.ResolutionName = .DefaultPageSettings.PrinterResolution.ToString()
            ColorModeStore.UseColor = .DefaultPageSettings.Color
            OrientationStore.Landscape = .DefaultPageSettings.Landscape
            RegionPainter.PreviewScale = PreviewScale
            ReadPrinterMetrics()
            HardMarginStore.LeftOffset = UnprintableLeft
            EncodingOptions.TopOffset = UnprintableTop
            RightMarginStore.RightOffset = UnprintableRight
            RefreshOverlay.BottomOffset = UnprintableBottom
            CryptoSettings2.HardMarginX = HardMarginX
            VerticalMarginStore.HardMarginY = HardMarginY
            RightMarginStore.RightMarginRounded = RightMarginRounded
            TitleColumns.BottomMarginRounded = BottomMarginRounded
            LeftOffsetStore.PictureLeft = PictureLeft
            TopOffsetStore.PictureTop = PictureTop
            RightOffsetStore.PictureWidth = PictureWidth
            VerticalMarginStore.PictureHeight = PictureHeight
        End With
    End Sub

    Friend Sub Document_BeginPrint(ByVal sender As Object, ByVal e As PrintEventArgs) Handles Document.BeginPrint
        ' Pages are counted from the first; the board's layer is given back at EndPrint.
        _pageNumber = 0
        _keptLayer = GameBoard.CurrentLayer
    End Sub

    Friend Sub OnMouseMoveCursor(ByVal button As MouseButtons, ByVal x As Integer, ByVal y As Integer)
        Dim hit As Boolean
        If Form.ActiveForm Is Me Then
            HitTestRegion(x, y, hit)
            With HostControl
                If Not hit Then
                    .Cursor = Cursors.Default
                End If
                If hit Then
                    .Cursor = Cursors.SizeAll
                End If
            End With
        End If
    End Sub

    Friend Sub ScalePictureToPreview()
        Dim clientWidth, boundsWidth As Integer
        Dim clientHeight As Integer
        boundsWidth = Bounds.Width
        Dim boundsHeight As Integer = Bounds.Height
        Dim client As Rectangle = HostControl.ClientRectangle
        clientWidth = client.Width
        clientHeight = client.Height
        _previewPictureLeft = CInt(PictureLeft * clientWidth / boundsWidth)
        _previewPictureTop = CInt(PictureTop * clientHeight / boundsHeight)
        _previewPictureWidth = CInt(PictureWidth * clientWidth / boundsWidth)
        _previewPictureHeight = CInt(PictureHeight * clientHeight / boundsHeight)
    End Sub

    Friend Sub OnActionButtonClick(ByVal sender As Object, ByVal e As EventArgs) Handles ActionButton.Click
        Dim abort As Boolean
        PrintAllPages(abort)
        If abort Then
            DisposeDocument()
            Close()
            Return
        End If
    End Sub

    Friend Sub UpdateUnits()
        _isMetric = RegionInfo.CurrentRegion.IsMetric
        Dim unitLabel As String
        If Not _isMetric Then
            unitLabel = InchLabel
        Else
            unitLabel = CmLabel
        End If
        DetailsGroupBox.Text = WidthLabelPrefix & unitLabel
        HoverGroup.Text = HeightLabelPrefix & unitLabel
        UpdatePageText()
        FirstPanel.Invalidate()
        FirstPanel.Update()
        MarginPanel.Invalidate()
        MarginPanel.Update()
        UpdateStatusText()
    End Sub

    Friend Sub Control_MouseLeave(ByVal sender As Object, ByVal e As EventArgs) Handles ModeComboBox.MouseLeave, _
        ActionButton.MouseLeave, SecondaryButton.MouseLeave, ConfirmButton.MouseLeave, PrimaryComboBox.MouseLeave, _
        SecondaryComboBox.MouseLeave, FirstRadioButton.MouseLeave, SecondRadioButton.MouseLeave, ThirdRadioButton.MouseLeave, _
        FourthRadioButton.MouseLeave, PrinterCombo.MouseLeave, FourthComboBox.MouseLeave, PreviousButton.MouseLeave, _
        NextButton.MouseLeave, CloseButton2.MouseLeave, ZoomButton.MouseLeave, FitButton.MouseLeave, _
        PrintButton.MouseLeave, SettingsButton.MouseLeave
        Dim ctl As Control
        ctl = CType(sender, Control)
        SelectedControl = Nothing
        FocusAnimator.Animate(4, ctl, SelectedControl, _activeControl)
        StatusDisplay.UpdateStatus()
    End Sub

    Friend Sub DisposeImages()
        If _backgroundCanvas IsNot Nothing Then
            _backgroundCanvas.Dispose()
            _backgroundCanvas = Nothing
            GameBoard.BoardGraphics = Nothing
        End If
        If PreviewImage IsNot Nothing Then
            PreviewImage.Dispose()
            PreviewImage = Nothing
            GameBoard.BoardImage = Nothing
        End If
    End Sub

    Friend Sub LayoutPageMargins()
        Dim areaWidth As Integer
        Dim large As Boolean
        areaWidth = Bounds.Width
        Dim landscape As Boolean
        Dim areaHeight As Integer = Bounds.Height
        large = areaWidth >= 787 And areaHeight >= 787
        landscape = Document.DefaultPageSettings.Landscape
        If Not large Then
            _bandLeft = 0
            _bandTop = 0
            _bandRightMargin = 0
            _bandBottomMargin = 0
            _bandWidth = 0
            _bandHeight = 0
            _areaLeft = HardMarginX
            _areaTop = HardMarginY
            _areaRightMargin = RightMarginRounded
            _areaBottomMargin = BottomMarginRounded
            _areaWidth = areaWidth - _areaLeft - _areaRightMargin
            _areaHeight = areaHeight - _areaTop - _areaBottomMargin
        End If
        If large And Not landscape Then
            _bandLeft = HardMarginX
            _bandRightMargin = RightMarginRounded
            _bandBottomMargin = BottomMarginRounded
            _bandWidth = areaWidth - _bandLeft - _bandRightMargin
            _bandHeight = CInt(areaHeight * 0.08F)
            _bandTop = areaHeight - BottomMarginRounded - _bandHeight
            _areaLeft = HardMarginX
            _areaTop = HardMarginY
            _areaRightMargin = RightMarginRounded
            _areaBottomMargin = BottomMarginRounded + _bandHeight
            _areaWidth = areaWidth - _areaLeft - _areaRightMargin
            _areaHeight = areaHeight - _areaTop - _areaBottomMargin
        End If
        If large And landscape Then
            _bandTop = HardMarginY
            _bandRightMargin = RightMarginRounded
            _bandBottomMargin = BottomMarginRounded
            _bandWidth = CInt(areaWidth * 0.08F)
            _bandLeft = areaWidth - RightMarginRounded - _bandWidth
            _bandHeight = areaHeight - _bandTop - _bandBottomMargin
            _areaLeft = HardMarginX
            _areaTop = HardMarginY
            _areaRightMargin = RightMarginRounded + _bandWidth
            _areaBottomMargin = BottomMarginRounded
            _areaWidth = areaWidth - _areaLeft - _areaRightMargin
            _areaHeight = areaHeight - _areaTop - _areaBottomMargin
        End If
    End Sub

    Friend Sub OnActiveControlChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ModeComboBox.GotFocus, _
        ActionButton.GotFocus, SecondaryButton.GotFocus, ConfirmButton.GotFocus, PrimaryComboBox.GotFocus, _
        SecondaryComboBox.GotFocus, FirstRadioButton.GotFocus, SecondRadioButton.GotFocus, ThirdRadioButton.GotFocus, _
        FourthRadioButton.GotFocus, PrinterCombo.GotFocus, FourthComboBox.GotFocus, PreviousButton.GotFocus, _
        NextButton.GotFocus, CloseButton2.GotFocus, ZoomButton.GotFocus, FitButton.GotFocus, _
        PrintButton.GotFocus, SettingsButton.GotFocus
        Dim ctl As Control
        ctl = CType(sender, Control)
        _activeControl = ctl
        FocusAnimator.Animate(1, ctl, SelectedControl, _activeControl)
        MediaUtilities.ProcessFrame(False)
        ActivityLog.Record(Me.Name & "-" & ctl.Name)
    End Sub

    Friend Sub LoadPrinterSettings()
        With Document
            ' A kept printer no longer installed gives way to the default printer (naming it fails).
            .PrinterSettings.PrinterName = If(PrinterSettings.InstalledPrinters.Cast(Of String)().Contains(PrinterNameStore.PrinterName), PrinterNameStore.PrinterName, New PrinterSettings().PrinterName)
            If .PrinterSettings.IsValid Then
                For Each size As PaperSize In .PrinterSettings.PaperSizes
                    If size.ToString() = TextResources.PaperSizeName Then
                        .DefaultPageSettings.PaperSize = size
                        Exit For
                    End If
                Next
                For Each source As PaperSource In .PrinterSettings.PaperSources
                    If source.ToString() = PaperSourceStore.PaperSourceName Then
                        .DefaultPageSettings.PaperSource = source
                        Exit For
                    End If
                Next
                For Each resolution As PrinterResolution In .PrinterSettings.PrinterResolutions
                    If resolution.ToString() = LayoutConfig.ResolutionName Then
                        .DefaultPageSettings.PrinterResolution = resolution
                        Exit For
                    End If
                Next
                .DefaultPageSettings.Color = .PrinterSettings.SupportsColor And ColorModeStore.UseColor
                .DefaultPageSettings.Landscape = OrientationStore.Landscape
                PreviewScale = RegionPainter.PreviewScale
                ReadPrinterMetrics()
                UnprintableLeft = HardMarginStore.LeftOffset
                UnprintableTop = EncodingOptions.TopOffset
                UnprintableRight = RightMarginStore.RightOffset
                UnprintableBottom = RefreshOverlay.BottomOffset
                HardMarginX = CryptoSettings2.HardMarginX
                HardMarginY = VerticalMarginStore.HardMarginY
                RightMarginRounded = RightMarginStore.RightMarginRounded
                BottomMarginRounded = TitleColumns.BottomMarginRounded
                PictureLeft = LeftOffsetStore.PictureLeft
                PictureTop = TopOffsetStore.PictureTop
                PictureWidth = RightOffsetStore.PictureWidth
                PictureHeight = VerticalMarginStore.PictureHeight
                Return
            End If
        End With
        ReadPrinterMetrics()
    End Sub

    Friend Sub HitTestControls(ByVal controlList As Control.ControlCollection, ByVal x As Integer, ByVal y As Integer)
        For Each ctl As Control In controlList
            If ctl.Visible Then
                If ctl.Bounds.Contains(x, y) Then
                    SetControlState(ctl)
                    Return
                End If
            End If
        Next
        SkinManager.Current.ResetStatus()
    End Sub
End Class
