Imports System.Drawing.Printing

Partial Friend Class PrintPreviewForm

    ''' <summary>
    ''' Skin image codes of the controls (SetControlState): even numbers 0 to 52, one per control,
    ''' the next odd number for its disabled look.
    ''' </summary>
    Friend Const FirstRadioStateCode As Integer = 12
    Friend Const SecondRadioStateCode As Integer = 14
    Friend Const InfoLabelStateCode As Integer = 20
    Friend Const ErrorLabelStateCode As Integer = 22
    Friend Const CloseButtonStateCode As Integer = 24
    Friend Const ZoomStateCode As Integer = 26
    Friend Const PreviousStateCode As Integer = 28
    Friend Const SettingsStateCode As Integer = 32
    Friend Const HintStateCode As Integer = 34
    Friend Const NextStateCode As Integer = 36
    Friend Const FitStateCode As Integer = 38
    Friend Const ModeStateCode As Integer = 40
    Friend Const GridSpacing As Integer = 42
    Friend Const MarginPanelStateCode As Integer = 44
    Friend Const HostStateCode As Integer = 46
    Friend Const ConfirmStateCode As Integer = 48
    Friend Const SecondaryStateCode As Integer = 50
    Friend Const ActionStateCode As Integer = 52

    ''' <summary>
    ''' The smallest picture, one small resize step (8 x 6 hundredths of an inch).
    ''' </summary>
    Friend Const MinPictureWidth As Integer = 8
    Friend Const MinPictureHeight As Integer = 6

    Friend _isLoaded As Boolean
    ''' <summary>
    ''' Pages to print: the lesson's items of kind 5 on a layer of kind 4 (CountTargetControls).
    ''' </summary>
    Friend _targetCount As Integer
    Friend _dragOriginX As Integer
    ''' <summary>
    ''' Width step of a held resize button; the height step is Padding (24 x 18 keeps the 4:3 of the
    ''' small 8 x 6 step).
    ''' </summary>
    Friend _stepWidth As Integer = 24
    Friend _zoomLevel As Integer
    Friend _scaledItemsHeight As Integer
    Friend _canvasOwner As Integer
    Friend _layerSlotCount As Integer
    Friend _pressedButton As System.Windows.Forms.Button
    Friend _unitText As String
    Friend _warningText As String
    Friend _errorText As String
    Friend _helpText As String

    ''' <summary>
    ''' Puts a new skinned button, named buttonName, in the place and tab position of placeholder
    ''' and disposes placeholder.
    ''' </summary>
    Friend Sub ReplaceButton(ByRef holder As ComponentHolder, ByVal buttonName As String, ByRef placeholder As System.Windows.Forms.Button)
        holder = New ComponentHolder
        With holder
            .Name = buttonName
            .Visible = False
            .Parent = placeholder.Parent
            .Bounds = placeholder.Bounds
            .Anchor = placeholder.Anchor
            .ForeColor = placeholder.ForeColor
            .TabIndex = placeholder.TabIndex
            .Text = placeholder.Text
            .BringToFront()
            .Visible = True
        End With
        placeholder.Dispose()
        placeholder = Nothing
    End Sub

    Friend Sub PrepareDocument(ByRef cancel As Boolean)
        Document = New PrintDocument
        FillPrinterList(cancel)
    End Sub

    ''' <summary>
    ''' No lesson file is open: the current printer's settings and the default picture size.
    ''' </summary>
    Friend Sub LoadDefaultDocument(ByRef cancel As Boolean)
        PreparePrinter(False, True, True, cancel)
        If cancel Then Return
        RebuildPreview(True, cancel)
    End Sub

    ''' <summary>
    ''' A lesson file is open: the settings kept from the last print layout.
    ''' </summary>
    Friend Sub LoadDocumentFile(ByRef cancel As Boolean)
        PreparePrinter(True, True, True, cancel)
        If cancel Then Return
        RebuildPreview(False, cancel)
    End Sub

    ''' <summary>
    ''' loadStored takes the kept settings (LoadPrinterSettings), fillLists refills the paper size,
    ''' paper source and resolution lists for the document's printer, readMetrics measures its hard
    ''' margins again.
    ''' </summary>
    Friend Sub PreparePrinter(ByVal loadStored As Boolean, ByVal fillLists As Boolean, ByVal readMetrics As Boolean, ByRef failed As Boolean)
        Dim index As Integer
        failed = False
        Try
            If loadStored Then LoadPrinterSettings()
            If fillLists Then
                _isEnabled = False
                With Document.PrinterSettings
                    PrimaryComboBox.Items.Clear()
                    For index = 0 To .PaperSizes.Count - 1
                        PrimaryComboBox.Items.Add(.PaperSizes(index).PaperName)
                        If .PaperSizes(index).ToString() = Document.DefaultPageSettings.PaperSize.ToString() Then PrimaryComboBox.SelectedIndex = index
                    Next
                    FourthComboBox.Items.Clear()
                    For index = 0 To .PaperSources.Count - 1
                        FourthComboBox.Items.Add(.PaperSources(index).SourceName)
                        If .PaperSources(index).ToString() = Document.DefaultPageSettings.PaperSource.ToString() Then FourthComboBox.SelectedIndex = index
                    Next
                    SecondaryComboBox.Items.Clear()
                    ReDim _selectedIndices(.PrinterResolutions.Count - 1)
                    For index = 0 To .PrinterResolutions.Count - 1
                        _selectedIndices(index) = index
                        SecondaryComboBox.Items.Add(.PrinterResolutions(index).ToString())
                        If .PrinterResolutions(index).ToString() = Document.DefaultPageSettings.PrinterResolution.ToString() Then SecondaryComboBox.SelectedIndex = index
                    Next
                End With
                _isEnabled = True
            End If
            If readMetrics Then ReadPrinterMetrics()
        Catch ex As Exception
            _isEnabled = True
            failed = True
            IsReady = False
            MsgBox(ErrorText.Describe(_helpText, False), MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation)
        End Try
    End Sub

    Friend Sub PrintAllPages(ByRef abort As Boolean)
    End Sub

    ''' <summary>
    ''' The default picture size for an allowed area of maxWidth x maxHeight.
    ''' </summary>
    Friend Sub ScaleMargins(ByVal maxWidth As Integer, ByVal maxHeight As Integer, ByRef width As Integer, ByRef height As Integer)
        width = maxWidth
        height = maxHeight
    End Sub

    Friend Sub ApplyMargins()
        CenterPage()
        CalculateMargins()
    End Sub

    ''' <summary>
    ''' Centres the picture in the allowed area.
    ''' </summary>
    Friend Sub CenterPage()
        LeftMargin = _handledCount + (_lastIndex - RightMargin) \ 2
        ScaledOffsetY = _startIndex + (_pendingCount - BottomMargin) \ 2
    End Sub

    ''' <summary>
    ''' Changes the picture's width and height, keeping them between the smallest picture and the
    ''' allowed area.
    ''' </summary>
    Friend Sub ResizeMargin(ByVal deltaWidth As Integer, ByVal deltaHeight As Integer)
        RightMargin += deltaWidth
        BottomMargin += deltaHeight
        If RightMargin > _lastIndex Then RightMargin = _lastIndex
        If BottomMargin > _pendingCount Then BottomMargin = _pendingCount
        If RightMargin < MinPictureWidth Then RightMargin = MinPictureWidth
        If BottomMargin < MinPictureHeight Then BottomMargin = MinPictureHeight
        ClampBounds()
        CalculateMargins()
        RedrawPreview(1)
    End Sub

    ''' <summary>
    ''' Draws the sheet with the picture rectangle into the back buffer and shows it.
    ''' </summary>
    Friend Sub RedrawPreview(ByVal mode As Integer)
        If _canvas Is Nothing Then Exit Sub
        Dim picture As New Rectangle(_pixelHeight, _marginTop, _bottomMargin, MarginPercentLabel)
        _canvas.Clear(Color.White)
        If PreviewImage IsNot Nothing Then
            _canvas.DrawImage(PreviewImage, picture)
        Else
            _canvas.FillRectangle(Brushes.LightGray, picture)
        End If
        _canvas.DrawRectangle(Pens.Black, picture.X, picture.Y, picture.Width - 1, picture.Height - 1)
        UpdatePageText()
        UpdateControlsState()
        HostControl.Invalidate()
        HostControl.Update()
    End Sub

    ''' <summary>
    ''' A move button was pressed: one small step. The held-button repeat (RefreshTimer and
    ''' RestartTimer) is not started, since the move buttons have no MouseUp handler to stop it.
    ''' </summary>
    Friend Sub RepeatPageAction()
        RepeatButtonAction(False)
    End Sub

    Friend Sub StopButtonRepeat()
        RefreshTimer.Enabled = False
    End Sub

    ''' <summary>
    ''' Everything is disabled while busy; the move and resize buttons only while they can act.
    ''' </summary>
    Friend Sub UpdateControlsState()
        Dim idle As Boolean = Not _isPrinting
        PrinterCombo.Enabled = idle
        PrimaryComboBox.Enabled = idle
        FourthComboBox.Enabled = idle
        SecondaryComboBox.Enabled = idle
        CloseButton2.Enabled = idle AndAlso LeftMargin > _handledCount
        PreviousButton.Enabled = idle AndAlso LeftMargin + RightMargin < _handledCount + _lastIndex
        ZoomButton.Enabled = idle AndAlso ScaledOffsetY > _startIndex
        PrintButton.Enabled = idle AndAlso ScaledOffsetY + BottomMargin < _startIndex + _pendingCount
        NextButton.Enabled = idle AndAlso RightMargin > MinPictureWidth AndAlso BottomMargin > MinPictureHeight
        FitButton.Enabled = idle AndAlso RightMargin < _lastIndex AndAlso BottomMargin < _pendingCount
        SettingsButton.Enabled = idle
        ActionButton.Enabled = idle AndAlso IsReady
    End Sub

    ''' <summary>
    ''' Writes value, in hundredths of an inch, into target in the current unit.
    ''' </summary>
    Friend Sub ShowMeasure(ByVal value As Single, ByVal target As System.Windows.Forms.Label)
        Dim text As String = Nothing
        FormatMeasure(value, text)
        target.Text = text
    End Sub

    Friend Sub SwapValues(ByRef first As Integer, ByRef second As Integer)
        Dim kept As Integer = first
        first = second
        second = kept
    End Sub

End Class
