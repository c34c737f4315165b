' Draws and lays out a print preview of the page. LayoutPreview sizes and centres the page image
' and its two ruler panels inside FooterPanel; the rulers paint the page height and width as
' arrowed dimension lines, and HostControl shows _pageBitmap. A changed page setting is written
' into Document.DefaultPageSettings, then PreparePrinter and RebuildPreview run between
' SetBusyState(1) and SetBusyState(2). The step buttons move or resize the picture through
' RepeatButtonAction, and ReleasePageButton ends a press. RebuildPreview and FillPrinterList
' report failure through a ByRef flag after offering Retry or Cancel in a message box.
Option Strict Off
Option Explicit On

Imports System.Drawing.Printing
Imports System.Drawing.Drawing2D

Partial Friend Class PrintPreviewForm
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Paints the vertical ruler for the page height. A line runs down the panel's centre with a
	''' gap for the label, flat end caps at top and bottom, and 8 pixel arrowheads at both ends.
	''' </summary>
	Friend Sub FirstPanel_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles FirstPanel.Paint
		Dim g As Graphics
		Dim lTop, lTextWidth, lArrowLeft As Integer
		Dim lTextLeft, lArrowRight As Integer
		g = e.Graphics
		Dim textFont As Font = MarginPanel.Font
		Dim lTextTop As Integer
		Dim lPanelHeight As Integer = FirstPanel.ClientRectangle.Height
		Dim lGapTop, lCenterX As Integer
		Dim sMeasureText As String = Nothing
		' FormatMeasure fills sMeasureText from the page height, and the unit suffix is appended
		' before measuring, so the gap also fits the suffix.
		FormatMeasure(Bounds.Height, sMeasureText)

		If Not _isMetric Then
			sMeasureText = sMeasureText & _inchSuffix
		Else
			sMeasureText = sMeasureText & _cmSuffix
		End If

		lTextWidth = CInt(g.MeasureString(sMeasureText, textFont, MarginPanel.ClientRectangle.Width).Width)
		lTop = 0
		' The gap is the text width plus 6 pixels on each side, centred. For example, a panel
		' height of 300 and a text width of 60 give a gap from 114 to 186.
		lGapTop = (lPanelHeight \ 2) - (lTextWidth \ 2) - 6
		Dim lGapBottom As Integer = (lPanelHeight \ 2) + (lTextWidth \ 2) + 6

		Dim lBottom As Integer = lPanelHeight - 1

		lCenterX = FirstPanel.ClientRectangle.Width \ 2
		lArrowLeft = lCenterX - 4
		lArrowRight = lCenterX + 4

		g.DrawLine(Pens.Black, lCenterX, lTop, lCenterX, lGapTop)
		g.DrawLine(Pens.Black, lCenterX, lGapBottom, lCenterX, lBottom)
		g.DrawLine(Pens.Black, lArrowLeft, lTop, lArrowRight, lTop)
		g.DrawLine(Pens.Black, lArrowLeft, lBottom, lArrowRight, lBottom)
		g.DrawLine(Pens.Black, lArrowLeft, lTop + 8, lCenterX, lTop + 1)
		g.DrawLine(Pens.Black, lArrowRight, lTop + 8, lCenterX, lTop + 1)
		g.DrawLine(Pens.Black, lArrowLeft, lBottom - 8, lCenterX, lBottom - 1)
		g.DrawLine(Pens.Black, lArrowRight, lBottom - 8, lCenterX, lBottom - 1)

		lTextLeft = 0
		' The text origin sits 7 pixels above the gap's bottom. Because of the 270 degree rotation
		' the text runs upward from there: with the numbers above it starts at 179 and ends near
		' 119.
		lTextTop = lGapBottom - 6 - 1

		g.TranslateTransform(lTextLeft, lTextTop)
		g.RotateTransform(270)

		TextPainter.DrawText(g, sMeasureText, textFont, Brushes.Black, 0, 0)
	End Sub

	''' <summary>
	''' Once loaded and not minimised or maximised, every move of this form is copied to
	''' MainHost.Main's location, so the two windows stay together.
	''' </summary>
	Friend Sub PrintPreviewForm_LocationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LocationChanged
		If _isLoaded Then
			If WindowState = System.Windows.Forms.FormWindowState.Normal Then MainHost.Main.Location = DesktopBounds.Location
		End If
	End Sub

	Friend Sub EndPictureDrag()
		ClearDraggingFlag()
	End Sub

	Friend Sub SettingsButton_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles SettingsButton.MouseDown
		SettingsButton.Invalidate()
		SettingsButton.Update()
	End Sub

	''' <summary>
	''' _pageButton is cleared before the repaint, so the button redraws with no press recorded.
	''' Invalidate followed by Update repaints it at once instead of waiting for the message queue.
	''' </summary>
	Friend Sub ReleasePageButton()
		Dim pageButton As Button
		StopButtonRepeat()
		pageButton = _pageButton
		_pageButton = Nothing
		If pageButton IsNot Nothing Then
			pageButton.Invalidate()
			pageButton.Update()
		End If
	End Sub

	''' <summary>
	''' Swaps the ContentPanel for a CanvasPanel that takes its parent, colour, bounds and tab
	''' index. The new control stays hidden while these are copied, and the old panel is disposed
	''' only after its properties have been read.
	''' </summary>
	Friend Sub ReplaceContentPanel()
		HostControl = New CanvasPanel(_canvasOwner, False, False)

		With HostControl
			.Visible = False
			.Parent = ContentPanel.Parent
			.BackColor = ContentPanel.BackColor
			.BorderStyle = System.Windows.Forms.BorderStyle.None
			.Bounds = ContentPanel.Bounds
			.TabIndex = ContentPanel.TabIndex
			.Visible = True
		End With

		ContentPanel.Dispose()
		ContentPanel = Nothing
	End Sub

	Friend Sub ClearDraggingFlag()
		If _isDragging Then
			_isDragging = False
		End If
	End Sub

	Friend Sub HintControl_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles HintControl1.MouseLeave, HintControl2.MouseLeave, HintControl3.MouseLeave
		StatusDisplay.UpdateStatus()
	End Sub

	''' <summary>
	''' Clears items 1 through ItemCount of the current resource entry, then finds each piece's slot
	''' in the current layer. Each match passes a region to ShadingHelpers.DispatchRegionOp.
	''' </summary>
	Friend Sub ShadeMatchingRegions()
		Dim slot As Integer
		Dim pieceRegion As Region
		Dim index As Integer

		For index = 1 To ResourceTables.Entries(SelectionState.CurrentIndex).ItemCount
			ItemCleanup.ClearItem(index)
		Next

		FocusAnimator.Animate(5, GameBoard.CurrentLayer)
		DisplayModes.SetMode(4)

		For index = 1 To GameBoard.PieceCount
			slot = 1
			' Do...Loop While tests the end at the bottom, so slot 1 is compared even when
			' _layerSlotCount is below 1. Exit Do stops at the first slot whose column and row
			' both match.
			Do
				With LayerTable.Layers(GameBoard.CurrentLayer)
					If GameBoard.PieceColumns(index) = .Columns(slot) AndAlso GameBoard.PieceRows(index) = .Rows(slot) Then
						' DispatchRegionOp gets a clone; the clone is disposed right after, and
						' the stored PieceRegions entry is left as it is. Empty regions, as
						' measured against BoardGraphics, are skipped.
						pieceRegion = GameBoard.PieceRegions(index).Clone()
						If Not pieceRegion.IsEmpty(GameBoard.BoardGraphics) Then
							ShadingHelpers.DispatchRegionOp(index, pieceRegion)
						End If
						pieceRegion.Dispose()
						pieceRegion = Nothing
						Exit Do
					End If
				End With
				slot += 1
			Loop While slot <= _layerSlotCount
		Next
	End Sub

	''' <summary>
	''' Each buffer is disposed and set to Nothing, so calling this twice in a row does nothing the
	''' second time.
	''' </summary>
	Friend Sub DisposeBuffers()
		If _canvas IsNot Nothing Then
			_canvas.Dispose()
			_canvas = Nothing
		End If
		If _pageBitmap IsNot Nothing Then
			_pageBitmap.Dispose()
			_pageBitmap = Nothing
		End If
	End Sub

	''' <summary>
	''' Any runtime error jumps to L2, which resets LineBuffer and resumes at L1 to leave the error
	''' state. Retry and Cancel both report failure and differ only in _dialogOutcome, 2 or 3.
	''' </summary>
	Friend Sub RebuildPreview(ByVal applyDefaults As Boolean, ByRef failed As Boolean)
		Dim message As String
		Dim answer As MsgBoxResult
		On Error GoTo L2
		' The order matters. Bounds must be set before LayoutPreview sizes the panels from it, and
		' old buffers are disposed before CreateBackBuffer replaces them.
		Bounds = Document.DefaultPageSettings.Bounds
		LoadPrinterMargins()
		LayoutPreview()
		DisposeBuffers()
		CreateBackBuffer()
		LayoutPageMargins()
		ComputeScaledBounds()
		ScaleMargins(_areaWidth, _areaHeight, _defaultPictureWidth, _defaultPictureHeight)
		' With applyDefaults the picture size is reset to the defaults before ResizePicture;
		' otherwise the user's current size is kept.
		If applyDefaults Then
			PictureWidth = _defaultPictureWidth
			PictureHeight = _defaultPictureHeight
			ApplyMargins()
		End If
		' A zero-step resize puts the current picture size through ResizePicture's usual path
		' without changing it.
		ResizePicture(0, 0)
		PageRegionPrinter.RepaintPreviewPage()
		UpdateControlsState()
		failed = False
		Exit Sub
L0:
		failed = True
		IsReady = False
		Exit Sub
L1:
		On Error Resume Next
		message = ErrorText.Describe(_failureMessage, True)
		answer = MsgBox(message, MsgBoxStyle.RetryCancel Or MsgBoxStyle.Exclamation)
		If answer = MsgBoxResult.Retry Then
			_dialogOutcome = 2
			GoTo L0
		End If
		If answer = MsgBoxResult.Cancel Then
			_dialogOutcome = 3
			GoTo L0
		End If
L2:
		LineBuffer.Report()
		Resume L1
	End Sub

	''' <summary>
	''' Draws the page bitmap unscaled at the origin; after DisposeBuffers nothing is drawn until a
	''' new bitmap exists.
	''' </summary>
	Friend Sub HostControl_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles HostControl.Paint
		If _pageBitmap IsNot Nothing Then
			e.Graphics.DrawImage(_pageBitmap, 0, 0)
		End If
	End Sub

	Friend Sub FillPrinterList(ByRef failed As Boolean)
		Dim message As String
		Dim index As Integer
		Dim answer As MsgBoxResult
		' The printer list is rebuilt on every pass. It loops only while no printer is installed
		' and the user chooses Retry.
		Do
			On Error GoTo L4
			PrinterCombo.Items.Clear()
			For index = 0 To PrinterSettings.InstalledPrinters.Count - 1
				PrinterCombo.Items.Add(PrinterSettings.InstalledPrinters(index))
			Next
			If PrinterCombo.Items.Count = 0 Then
				answer = MsgBox(_noPrinterMessage, MsgBoxStyle.RetryCancel Or MsgBoxStyle.Exclamation)
			Else
				GoTo L0
			End If
		Loop While answer = MsgBoxResult.Retry
		' Cancel on the no-printer message fails without touching IsReady or _dialogOutcome,
		' unlike the error path below.
		If answer = MsgBoxResult.Cancel Then
			GoTo L1
		End If
L0:
		failed = False
		Exit Sub
L1:
		failed = True
		Exit Sub
L2:
		failed = True
		IsReady = False
		Exit Sub
' Reached only from an error: the partial list is cleared, and both answers set failed and IsReady
' = False, with _dialogOutcome 2 for Retry or 3 for Cancel.
L3:
		On Error Resume Next
		PrinterCombo.Items.Clear()
		message = ErrorText.Describe(_failureMessage, True)
		answer = MsgBox(message, MsgBoxStyle.RetryCancel Or MsgBoxStyle.Exclamation)
		If answer = MsgBoxResult.Retry Then
			_dialogOutcome = 2
			GoTo L2
		End If
		If answer = MsgBoxResult.Cancel Then
			_dialogOutcome = 3
			GoTo L2
		End If
L4:
		LineBuffer.Report()
		Resume L3
	End Sub

	''' <summary>
	''' Runs only after initialisation and while _isEnabled. Each sender updates exactly one page
	''' setting, indexing the printer's collections by the combo's SelectedIndex.
	''' </summary>
	Friend Sub PageSettingCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles PrimaryComboBox.SelectedIndexChanged, SecondaryComboBox.SelectedIndexChanged, FourthComboBox.SelectedIndexChanged, FourthRadioButton.CheckedChanged, FirstRadioButton.CheckedChanged
		Dim failed As Boolean
		If IsPreviewInitialized AndAlso _isEnabled Then
			With Document.DefaultPageSettings
				If sender Is PrimaryComboBox Then
					.PaperSize = .PrinterSettings.PaperSizes(PrimaryComboBox.SelectedIndex)
				End If
				If sender Is FourthComboBox Then
					.PaperSource = .PrinterSettings.PaperSources(FourthComboBox.SelectedIndex)
				End If
				If sender Is SecondaryComboBox Then
					' The resolution combo's position is mapped through _selectedIndices to an
					' index into PrinterResolutions, so the combo's order need not match the
					' collection's.
					.PrinterResolution = .PrinterSettings.PrinterResolutions(_selectedIndices(SecondaryComboBox.SelectedIndex))
				End If
				If sender Is FourthRadioButton Then .Landscape = FourthRadioButton.Checked
				If sender Is FirstRadioButton Then .Color = FirstRadioButton.Checked
			End With
			SetBusyState(1)
			PreparePrinter(False, False, True, failed)
			' A failure in either step disposes the document and closes the form instead of
			' leaving a half-built preview.
			If failed Then
				DisposeDocument()
				Close()
				Exit Sub
			End If
			RebuildPreview(False, failed)
			If failed Then
				DisposeDocument()
				Close()
				Exit Sub
			End If
			SetBusyState(2)
		End If
	End Sub

	''' <summary>
	''' State 1 saves the current cursor and shows the wait cursor; state 2 restores the saved one.
	''' So 2 must follow a 1, and other values do nothing.
	''' </summary>
	Friend Sub SetBusyState(ByVal state As Integer)
		If state = 1 Then
			_isPrinting = True
			_hoverCursor = Me.Cursor
			Me.Cursor = Cursors.WaitCursor
			UpdateControlsState()
		End If
		If state = 2 Then
			_isPrinting = False
			UpdateControlsState()
			Me.Cursor = _hoverCursor
		End If
	End Sub

	Friend Sub MarginPanel_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MarginPanel.Paint
		Dim lCenterY, lArrowBottom, lGapLeft As Integer
		Dim g As Graphics
		Dim lTextWidth As Integer
		Dim lTextLeft, lArrowTop As Integer
		g = e.Graphics
		Dim lPanelWidth, lGapRight As Integer
		Dim textFont As Font = MarginPanel.Font
		lPanelWidth = MarginPanel.ClientRectangle.Width
		Dim lTextTop, lRight, lLeft As Integer
		Dim sMeasureText As String = Nothing
		FormatMeasure(Bounds.Width, sMeasureText)

		If Not _isMetric Then
			sMeasureText = sMeasureText & _inchSuffix
		Else
			sMeasureText = sMeasureText & _cmSuffix
		End If

		' As on the height ruler, the gap is the label width plus 6 pixels each side. A width of
		' 200 with text 50 gives a gap from 69 to 131, and the text starts at 77.
		lTextWidth = CInt(g.MeasureString(sMeasureText, textFont, lPanelWidth).Width)
		lLeft = 0
		lGapLeft = (lPanelWidth \ 2) - (lTextWidth \ 2) - 6
		lGapRight = (lPanelWidth \ 2) + (lTextWidth \ 2) + 6
		lRight = lPanelWidth - 1
		lCenterY = MarginPanel.ClientRectangle.Height \ 2
		lArrowTop = lCenterY - 4
		lArrowBottom = lCenterY + 4

		g.DrawLine(Pens.Black, lLeft, lCenterY, lGapLeft, lCenterY)
		g.DrawLine(Pens.Black, lGapRight, lCenterY, lRight, lCenterY)
		g.DrawLine(Pens.Black, lLeft, lArrowTop, lLeft, lArrowBottom)
		g.DrawLine(Pens.Black, lRight, lArrowTop, lRight, lArrowBottom)
		g.DrawLine(Pens.Black, lLeft + 8, lArrowTop, lLeft + 1, lCenterY)
		g.DrawLine(Pens.Black, lLeft + 8, lArrowBottom, lLeft + 1, lCenterY)
		g.DrawLine(Pens.Black, lRight - 8, lArrowTop, lRight - 1, lCenterY)
		g.DrawLine(Pens.Black, lRight - 8, lArrowBottom, lRight - 1, lCenterY)

		lTextLeft = lGapLeft + 6 + 2
		lTextTop = -1

		TextPainter.DrawText(g, sMeasureText, textFont, Brushes.Black, lTextLeft, lTextTop)
	End Sub

	Friend Sub StepButton_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles NextButton.MouseUp, FitButton.MouseUp, PreviousButton.MouseUp, CloseButton2.MouseUp, ZoomButton.MouseUp, PrintButton.MouseUp
		ReleasePageButton()
	End Sub

	''' <summary>
	''' The bitmap is created from HostControl's screen graphics so it matches the display's
	''' resolution. _backgroundCanvas stays open as a field for later drawing, with settings chosen
	''' for speed over smoothing.
	''' </summary>
	Friend Sub CreatePreviewImage()
		Using screen As Graphics = HostControl.CreateGraphics()
			PreviewImage = New Bitmap(_previewPictureWidth, _previewPictureHeight, screen)
		End Using
		_backgroundCanvas = Graphics.FromImage(PreviewImage)
		With _backgroundCanvas
			.CompositingMode = CompositingMode.SourceOver
			.CompositingQuality = CompositingQuality.HighSpeed
			.InterpolationMode = InterpolationMode.NearestNeighbor
			.PageUnit = GraphicsUnit.Display
			.PixelOffsetMode = PixelOffsetMode.None
			.SmoothingMode = SmoothingMode.None
		End With
		_backgroundCanvas.Clear(HostControl.BackColor)
		ImageEffects.Apply(PreviewImage, _backgroundCanvas, 3)
	End Sub

	Friend Sub Document_QueryPageSettings(ByVal sender As Object, ByVal e As System.Drawing.Printing.QueryPageSettingsEventArgs) Handles Document.QueryPageSettings
		' Every page gets the paper, source and resolution chosen in the dialog.
		e.PageSettings = CType(Document.DefaultPageSettings.Clone(), PageSettings)
	End Sub

	Friend Sub Control_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles ModeComboBox.LostFocus, ActionButton.LostFocus, SecondaryButton.LostFocus, ConfirmButton.LostFocus, PrimaryComboBox.LostFocus, SecondaryComboBox.LostFocus, FirstRadioButton.LostFocus, SecondRadioButton.LostFocus, ThirdRadioButton.LostFocus, FourthRadioButton.LostFocus, PrinterCombo.LostFocus, FourthComboBox.LostFocus, PreviousButton.LostFocus, NextButton.LostFocus, CloseButton2.LostFocus, ZoomButton.LostFocus, FitButton.LostFocus, PrintButton.LostFocus, SettingsButton.LostFocus
		Dim focusedControl As Control
		focusedControl = CType(sender, Control)
		' _activeControl is reset before the call, so FocusAnimator.Animate receives Nothing for
		' it.
		_activeControl = Nothing
		FocusAnimator.Animate(2, focusedControl, SelectedControl, _activeControl)
		ResetFormLayout.Apply()
	End Sub

	Friend Sub PrintPreviewForm_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
		ActivityMonitor.Touch()
		' _columnIndex going from 0 to 1 makes this a one-time setup on the first activation after
		' load. It enables the form, resets the cursor, focuses SecondaryButton and moves to
		' MainHost.Main's position.
		If _isLoaded AndAlso _columnIndex = 0 Then
			_columnIndex = 1
			Me.Enabled = True
			Cursor.Current = Cursors.Default
			SecondaryButton.Select()
			DesktopLocation = MainHost.Main.Location
			Exit Sub
		End If
	End Sub

	Friend Sub PrintPreviewForm_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
	End Sub

	''' <summary>
	''' Needs _pressedButton to be set; a disabled button does nothing. Four buttons move the
	''' picture 4 units on one axis, and NextButton and FitButton shrink or grow it.
	''' </summary>
	Friend Sub RepeatButtonAction(ByVal largeStep As Boolean)
		Dim activeButton As Button
		activeButton = _pressedButton
		Dim lStepY As Integer, lStepX As Integer
		If activeButton.Enabled Then
			If activeButton Is CloseButton2 Then
				MovePicture(-4, 0)
			End If
			If activeButton Is PreviousButton Then
				MovePicture(4, 0)
			End If
			If activeButton Is ZoomButton Then
				MovePicture(0, -4)
			End If
			If activeButton Is PrintButton Then
				MovePicture(0, 4)
			End If
			' A small step is 8 by 6; a large step uses _stepWidth and Padding.
			If Not largeStep Then
				lStepX = 8
				lStepY = 6
			End If
			If largeStep Then
				lStepX = _stepWidth
				lStepY = Padding
			End If
			If activeButton Is NextButton Then
				ResizePicture(-lStepX, -lStepY)
			End If
			If activeButton Is FitButton Then
				ResizePicture(lStepX, lStepY)
			End If
		End If
	End Sub

	''' <summary>
	''' PictureLeft and PictureTop are shifted by the deltas. RedrawPreview(1) then redraws with the
	''' clamped, scaled position.
	''' </summary>
	Friend Sub MovePicture(ByVal deltaX As Integer, ByVal deltaY As Integer)
		PictureLeft += deltaX
		PictureTop += deltaY
		' The place is clamped before ScalePictureToPreview scales it to the preview.
		ClampBounds()
		ScalePictureToPreview()
		RedrawPreview(1)
	End Sub

	Friend Sub LayoutPreview()
		Dim lPreviewWidth, lLeft As Integer
		Dim lPreviewHeight As Integer
		Dim lPageWidth As Integer = Bounds.Width
		Dim lTop As Integer
		Dim lPageHeight As Integer = Bounds.Height
		' Previews are scaled against 1169 page units and capped at full size. For example, a
		' landscape width of 800 with _maxPreviewWidth 400 gives 273. The other side keeps the
		' page's aspect ratio. A square page takes the landscape branch.
		If lPageWidth >= lPageHeight Then
			lPreviewWidth = _maxPreviewWidth * lPageWidth \ A4HeightHundredths
			If lPreviewWidth > _maxPreviewWidth Then
				lPreviewWidth = _maxPreviewWidth
			End If
			lPreviewHeight = lPageHeight * lPreviewWidth \ lPageWidth
		End If
		If lPageWidth < lPageHeight Then
			lPreviewHeight = _maxPreviewHeight * lPageHeight \ A4HeightHundredths
			If lPreviewHeight > _maxPreviewHeight Then
				lPreviewHeight = _maxPreviewHeight
			End If
			' A portrait page keeps its aspect ratio: at a height of 400, an 827 by 1169 page gets
			' width 330800 \ 1169 = 282.
			lPreviewWidth = lPageWidth * lPreviewHeight \ lPageHeight
		End If
		Dim area As Rectangle = FooterPanel.ClientRectangle
		' The ruler and preview group is centred in FooterPanel. For example, an area width of
		' 500, ruler width 30 and preview width 273 give a left edge of (500 - 303) \ 2 = 98.
		lLeft = (area.Width - (_heightRulerWidth + lPreviewWidth)) \ 2
		lTop = (area.Height - (_widthRulerHeight + lPreviewHeight)) \ 2
		FirstPanel.Visible = False
		MarginPanel.Visible = False
		HostControl.Visible = False
		FirstPanel.Bounds = New Rectangle(lLeft, lTop + _widthRulerHeight, _heightRulerWidth, lPreviewHeight)
		MarginPanel.Bounds = New Rectangle(lLeft + _heightRulerWidth, lTop, lPreviewWidth, _widthRulerHeight)
		HostControl.Bounds = New Rectangle(lLeft + _heightRulerWidth, lTop + _widthRulerHeight, lPreviewWidth, lPreviewHeight)
		' After the bounds are set, each ruler is moved 4 pixels outward, left and up, away from
		' the preview.
		FirstPanel.Left = FirstPanel.Left - 4
		MarginPanel.Top = MarginPanel.Top - 4
		' The rulers are repainted at once while hidden and then all three panels are shown
		' together.
		FirstPanel.Invalidate()
		FirstPanel.Update()
		MarginPanel.Invalidate()
		MarginPanel.Update()
		FirstPanel.Visible = True
		MarginPanel.Visible = True
		HostControl.Visible = True
	End Sub
End Class
