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
    ''' Pages to print: the lesson's items of kind 5 on a layer of kind 4 (CountPages).
    ''' </summary>
    Friend _targetCount As Integer
    Friend _dragOriginX As Integer
    ''' <summary>
    ''' Width step of a held resize button; the height step is Padding (24 x 18 keeps the 4:3 of the
    ''' small 8 x 6 step).
    ''' </summary>
    Friend _stepWidth As Integer = 24
    Friend _zoomLevel As Integer
    Friend _previewAreaBottomMargin As Integer
    Friend _canvasOwner As Integer
    Friend _layerSlotCount As Integer
    Friend _pressedButton As System.Windows.Forms.Button
    Friend _unitText As String
    Friend _onePageSuffix As String
    Friend _pagesSuffixFormat As String
    Friend _failureMessage As String
    ''' <summary>
    ''' The board's current layer while the pages are printed.
    ''' </summary>
    Friend _keptLayer As Integer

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

    ''' <summary>
    ''' A print job on the current printer, the printer list with that printer chosen. The page's
    ''' own margins are set to nothing: the dialog keeps its margins itself, and Bounds is then the
    ''' whole sheet under Mono too (Mono takes those margins off Bounds).
    ''' </summary>
    Friend Sub PrepareDocument(ByRef cancel As Boolean)
        Document = New PrintDocument
        FillPrinterList(cancel)
        If cancel Then Return
        Document.DefaultPageSettings.Margins = New Printing.Margins(0, 0, 0, 0)
        _isReadOnly = False
        PrinterCombo.SelectedIndex = PrinterCombo.Items.IndexOf(Document.PrinterSettings.PrinterName)
        _isReadOnly = True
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
                        If .PaperSizes(index).PaperName = Document.DefaultPageSettings.PaperSize.PaperName Then PrimaryComboBox.SelectedIndex = index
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
                    ' Portrait or landscape, colour or black and white.
                    ThirdRadioButton.Checked = Not Document.DefaultPageSettings.Landscape
                    FourthRadioButton.Checked = Document.DefaultPageSettings.Landscape
                    FirstRadioButton.Checked = Document.DefaultPageSettings.Color
                    SecondRadioButton.Checked = Not Document.DefaultPageSettings.Color
                End With
                _isEnabled = True
            End If
            If readMetrics Then ReadPrinterMetrics()
        Catch ex As Exception
            _isEnabled = True
            failed = True
            IsReady = False
            AskRetry()
        End Try
    End Sub

    ''' <summary>
    ''' As in RebuildPreview, an error offers Retry (the dialog opens again) or Cancel (it ends).
    ''' </summary>
    Private Sub AskRetry()
        If MsgBox(ErrorText.Describe(_failureMessage, True), MsgBoxStyle.RetryCancel Or MsgBoxStyle.Exclamation) = MsgBoxResult.Retry Then
            _dialogOutcome = 2
        Else
            _dialogOutcome = 3
        End If
    End Sub

    ''' <summary>
    ''' Prints the page picture of every page (Document_PrintPage). An error offers Retry (the
    ''' dialog opens again) or Cancel; both end the dialog.
    ''' </summary>
    Friend Sub PrintAllPages(ByRef abort As Boolean)
        abort = False
        SetBusyState(1)
        Try
            Document.Print()
        Catch ex As Exception
            abort = True
            AskRetry()
        End Try
        SetBusyState(2)
    End Sub

    ''' <summary>
    ''' The default picture size for an allowed area of maxWidth x maxHeight: as large as fits,
    ''' with the page picture's proportions.
    ''' </summary>
    Friend Sub ScaleMargins(ByVal maxWidth As Integer, ByVal maxHeight As Integer, ByRef width As Integer, ByRef height As Integer)
        Dim extent As RectangleF = PictureExtent()
        width = maxWidth
        height = CInt(maxWidth * extent.Height / extent.Width)
        If height > maxHeight Then
            height = maxHeight
            width = CInt(maxHeight * extent.Width / extent.Height)
        End If
    End Sub

    ''' <summary>
    ''' The board area the page picture shows: the bounds of all board pieces, or the 4:3 of the
    ''' resize steps while the board has none.
    ''' </summary>
    Friend Function PictureExtent() As RectangleF
        Dim extent As New RectangleF(0, 0, MinPictureWidth, MinPictureHeight)
        For index As Integer = 1 To GameBoard.PieceCount
            If index = 1 Then
                extent = GameBoard.PieceRegions(index).GetBounds(_canvas)
            Else
                extent = RectangleF.Union(extent, GameBoard.PieceRegions(index).GetBounds(_canvas))
            End If
        Next
        Return extent
    End Function

    ''' <summary>
    ''' Paints the current layer's page picture into area of target: the board's background, then
    ''' the board regions of the layer's slots (ShadeMatchingRegions), scaled from the board to area.
    ''' </summary>
    Friend Sub PaintPagePicture(ByVal target As Graphics, ByVal area As Rectangle)
        Dim extent As RectangleF = PictureExtent()
        Dim kept As Drawing2D.GraphicsState = target.Save()
        Dim keptSurface As Graphics = GameBoard.Surface
        Dim keptCanvas As Graphics = GameBoard.Canvas
        Dim keptGraphics As Graphics = GameBoard.BoardGraphics
        Using background As New SolidBrush(GameBoard.BackgroundColor)
            target.FillRectangle(background, area)
        End Using
        target.SetClip(area)
        target.TranslateTransform(area.X, area.Y)
        target.ScaleTransform(CSng(area.Width / extent.Width), CSng(area.Height / extent.Height))
        target.TranslateTransform(-extent.X, -extent.Y)
        GameBoard.Surface = target
        GameBoard.Canvas = target
        GameBoard.BoardGraphics = target
        _layerSlotCount = UBound(LayerTable.Layers(GameBoard.CurrentLayer).Columns)
        Try
            ShadeMatchingRegions()
        Finally
            GameBoard.Surface = keptSurface
            GameBoard.Canvas = keptCanvas
            GameBoard.BoardGraphics = keptGraphics
            target.Restore(kept)
        End Try
    End Sub

    ''' <summary>
    ''' The layer of the page-th page to print (the items CountPages counts).
    ''' </summary>
    Friend Function TargetLayer(ByVal page As Integer) As Integer
        Dim count As Integer
        For index As Integer = 1 To LanguageSettings.ItemCount
            If StorageTable.ItemKinds(index) = 5 AndAlso LayerTable.Layers(ItemTable.LayerIndexes(index)).Kind = 4 Then
                count += 1
                If count = page Then Return ItemTable.LayerIndexes(index)
            End If
        Next
        Return GameBoard.CurrentLayer
    End Function

    ''' <summary>
    ''' One printed page: the page picture at the chosen place and size. Page units are hundredths
    ''' of an inch from the printable corner, which lies HardMarginX/Y inside the sheet.
    ''' </summary>
    Friend Sub Document_PrintPage(ByVal sender As Object, ByVal e As PrintPageEventArgs) Handles Document.PrintPage
        _pageNumber += 1
        If _targetCount > 0 Then GameBoard.CurrentLayer = TargetLayer(_pageNumber)
        PaintPagePicture(e.Graphics, New Rectangle(PictureLeft - CInt(e.PageSettings.HardMarginX), PictureTop - CInt(e.PageSettings.HardMarginY), PictureWidth, PictureHeight))
        e.HasMorePages = _pageNumber < _targetCount
    End Sub

    ''' <summary>
    ''' Starts dragging the picture when the button goes down on it: DragPicture follows the
    ''' mouse from the origin (_dragOriginX, _dragOriginY) and the picture's place
    ''' (_dragStartLeft, _dragStartTop).
    ''' </summary>
    Friend Sub HostControl_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles HostControl.MouseDown
        Dim hit As Boolean
        HitTestRegion(e.X, e.Y, hit)
        If hit AndAlso e.Button = MouseButtons.Left Then
            _dragOriginX = e.X
            _dragOriginY = e.Y
            _dragStartLeft = PictureLeft
            _dragStartTop = PictureTop
            _isDragging = True
        End If
    End Sub

    Friend Sub ApplyMargins()
        CenterPage()
        ScalePictureToPreview()
    End Sub

    ''' <summary>
    ''' Centres the picture in the allowed area.
    ''' </summary>
    Friend Sub CenterPage()
        PictureLeft = _areaLeft + (_areaWidth - PictureWidth) \ 2
        PictureTop = _areaTop + (_areaHeight - PictureHeight) \ 2
    End Sub

    ''' <summary>
    ''' Changes the picture's width and height, keeping them between the smallest picture and the
    ''' allowed area.
    ''' </summary>
    Friend Sub ResizePicture(ByVal deltaWidth As Integer, ByVal deltaHeight As Integer)
        PictureWidth += deltaWidth
        PictureHeight += deltaHeight
        If PictureWidth > _areaWidth Then PictureWidth = _areaWidth
        If PictureHeight > _areaHeight Then PictureHeight = _areaHeight
        If PictureWidth < MinPictureWidth Then PictureWidth = MinPictureWidth
        If PictureHeight < MinPictureHeight Then PictureHeight = MinPictureHeight
        ClampBounds()
        ScalePictureToPreview()
        RedrawPreview(1)
    End Sub

    ''' <summary>
    ''' Draws the sheet into the back buffer, with the reserved band of a large sheet shaded and
    ''' the picture in its place, and shows it.
    ''' </summary>
    Friend Sub RedrawPreview(ByVal mode As Integer)
        If _canvas Is Nothing Then Exit Sub
        Dim picture As New Rectangle(_previewPictureLeft, _previewPictureTop, _previewPictureWidth, _previewPictureHeight)
        _canvas.Clear(Color.White)
        _canvas.FillRectangle(Brushes.Gainsboro, _previewBandLeft, _previewBandTop, _previewBandWidth, _previewBandHeight)
        If PreviewImage IsNot Nothing Then
            ' Clipped to the picture: with SourceCopy, Mono's drawing clears all it may reach.
            _canvas.SetClip(picture)
            _canvas.DrawImage(PreviewImage, picture)
            _canvas.ResetClip()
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
    ''' A move or resize button was pressed: one small step, then RefreshTimer repeats the step
    ''' every RowHeight ms (RestartTimer) until the button is released or can act no more.
    ''' </summary>
    Friend Sub RepeatPageAction()
        RepeatButtonAction(False)
        RefreshTimer.Interval = RowHeight
        RefreshTimer.Enabled = _pressedButton.Enabled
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
        CloseButton2.Enabled = idle AndAlso PictureLeft > _areaLeft
        PreviousButton.Enabled = idle AndAlso PictureLeft + PictureWidth < _areaLeft + _areaWidth
        ZoomButton.Enabled = idle AndAlso PictureTop > _areaTop
        PrintButton.Enabled = idle AndAlso PictureTop + PictureHeight < _areaTop + _areaHeight
        NextButton.Enabled = idle AndAlso PictureWidth > MinPictureWidth AndAlso PictureHeight > MinPictureHeight
        FitButton.Enabled = idle AndAlso PictureWidth < _areaWidth AndAlso PictureHeight < _areaHeight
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
