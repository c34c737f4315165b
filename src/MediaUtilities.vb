''' <summary>
''' Collects helpers used across playback, drawing and lookup, most of which act on state held in
''' other modules rather than on their own fields. ProcessFrame optionally releases the active
''' players, then resets the form and every drawing layer. CaptureScreen and DrawLabel draw into
''' shared graphics objects. ConvertRtfToText depends on FindSortedIndex, so RtfCatalog.Names must
''' be sorted case-insensitively and its positions must line up with the per-entry tables it
''' indexes.
''' </summary>
Module MediaUtilities

	''' <summary>
	''' Adds 71 to each code and converts it with ChrW, then appends "1"; result starts as Nothing,
	''' which &amp;= treats as empty.
	''' </summary>
	Friend Function BuildIdentifier() As String
		Dim i As Integer
		Dim codes() As Integer
		Dim result As String = Nothing
		codes = New Integer() {48, 43, 40, 39, 32}
		For i = 0 To codes.Length - 1
			result &= CStr(ChrW(codes(i) + 71))
		Next
		Return result & "1"
	End Function

	''' <summary>
	''' Players are released only when releaseAll is set, but the form layout, stage and four layers
	''' are reset on every call.
	''' </summary>
	Friend Sub ProcessFrame(ByVal releaseAll As Boolean)
		If releaseAll Then
			If Not PlayerState.AudioPlayer Is Nothing Then
				PlayerState.AudioPlayer.Release()
			End If

			If Not GraphicsState.Renderer Is Nothing Then
				GraphicsState.Renderer.Release()
			End If

			If Not VideoState.VideoPlayer Is Nothing Then
				VideoState.VideoPlayer.Release()
				VideoState.VideoPlayer.Reset()
				VideoState.VideoPlayer.Clear()
			End If

			If Not GraphicsState2.OverlayPlayer Is Nothing Then
				GraphicsState2.OverlayPlayer.Release()
				GraphicsState2.OverlayPlayer.Reset()
				GraphicsState2.OverlayPlayer.Clear()
			End If

			If Not PageIndexState.PagePlayer Is Nothing Then
				PageIndexState.PagePlayer.Clear()
			End If
		End If

		ResetFormLayout.Apply()
		StageCleanup.Run()
		TextLayer.Reset()
		ImageLayer.Reset()
		EffectLayer.Reset()
		SoundLayer.Reset()
	End Sub

	''' <summary>
	''' Looks up the text for errorCode in a 128-character buffer, hands it with the lookup's return
	''' code to FormatAssignment, then rebuilds status.
	''' </summary>
	Friend Sub SendMediaCommand(ByVal deviceId As Integer, ByVal command As String, ByVal errorCode As Integer, ByRef status As String)
		Dim resultCode As Integer
		Dim errorText As String
		errorText = Space(128)
		resultCode = NativeMethods.mciGetErrorString(errorCode, errorText, Len(errorText))
		' The text ends at the terminating null; the rest of the buffer is not part of it.
		errorText = Split(errorText, vbNullChar)(0)
		MainWindowLauncher.FormatAssignment(resultCode, errorText)
		status = TextFormatter.FormatMessage(CallCounter.LastCommand, command, True)

		' Integer.MinValue is the sentinel that skips sending the follow-up command to the device.
		If deviceId <> Integer.MinValue Then
			resultCode = PageState.mciSendCommandGeneric(deviceId, 2056, 2, MciParams.GenericParams)
		End If
	End Sub

	Friend Sub ApplyOffset()
	End Sub

	''' <summary>
	''' Binary search over items(1..UBound). Element 0 is never compared, because middle always lies
	''' strictly between low and high. When the key is missing, index is the last position whose
	''' item sorts below it. For example, with items (x, "a", "c", "e") and key "d", the search
	''' narrows to low 2 and high 3, so the result is found False with index 2.
	''' </summary>
	Friend Sub FindSortedIndex(ByVal items() As String, ByVal key As String, ByRef found As Boolean, ByRef index As Integer)
		Dim middle As Integer
		Dim low As Integer
		Dim high As Integer
		Dim comparison As Integer
		Dim upper As Integer
		upper = UBound(items)

		' An array whose upper bound is 0 holds no searchable items.
		If upper = 0 Then
			found = False
			index = 0
		Else
			low = 0
			high = upper + 1

			Do
				If high - low <= 1 Then
					found = False
					index = low
					Exit Sub
				End If
				middle = (low + high) \ 2
				' CompareMethod.Text makes the match case-insensitive.
				comparison = StrComp(items(middle), key, CompareMethod.Text)

				If comparison = -1 Then
					low = middle
				ElseIf comparison = 1 Then
					high = middle
				Else
					Exit Do
				End If
			Loop

			If comparison = 0 Then
				found = True
				index = middle
			Else
				found = False
				index = low
			End If
		End If
	End Sub

	''' <summary>
	''' Linear interpolation that needs toPosition different from fromPosition. The division yields
	''' a Double, which CInt rounds half to even. For example, start 0, end 10, position 3, from 0
	''' and to 4 gives 30 / 4 = 7.5, which rounds to 8.
	''' </summary>
	Friend Function InterpolateValue(ByVal startValue As Integer, ByVal endValue As Integer, ByVal position As Integer, ByVal fromPosition As Integer, ByVal toPosition As Integer) As Integer
		Return startValue + CInt(((position - fromPosition) * (endValue - startValue)) / (toPosition - fromPosition))
	End Function

	Friend Sub RefreshLayout(ByRef item As LayoutTypes.ItemLayout)
		LayoutEngine.Apply(GameBoard.CurrentLayout, item)
	End Sub

	Friend Sub EnableCapture()
		CaptureState.Active = True

		CaptureHost.Recorder.Start()
	End Sub

	Friend Sub OnTimerTick(ByVal sender As Object, ByVal e As System.EventArgs)
		LayerRenderer.Render()
	End Sub

	''' <summary>
	''' Replaces the shared background bitmap with a new one sized to picVideo's client area. The
	''' graphics settings favour speed, and the bitmap is cleared to the box's back colour before
	''' the background is painted.
	''' </summary>
	Friend Sub CaptureScreen()
		Dim width As Integer
		Dim height As Integer
		width = MainHost.Main.picVideo.ClientRectangle.Width
		height = MainHost.Main.picVideo.ClientRectangle.Height

		OffscreenBuffer.bmpBackground = New Bitmap(width, height, MainHost.Main.PixelFormat)

		GraphicsState.OGraphics = Graphics.FromImage(OffscreenBuffer.bmpBackground)

		GraphicsState.OGraphics.CompositingMode = Drawing2D.CompositingMode.SourceOver
		GraphicsState.OGraphics.CompositingQuality = Drawing2D.CompositingQuality.HighSpeed
		GraphicsState.OGraphics.InterpolationMode = Drawing2D.InterpolationMode.NearestNeighbor
		GraphicsState.OGraphics.PageUnit = GraphicsUnit.Display
		GraphicsState.OGraphics.PixelOffsetMode = Drawing2D.PixelOffsetMode.None
		GraphicsState.OGraphics.SmoothingMode = Drawing2D.SmoothingMode.None

		GraphicsState.OGraphics.Clear(MainHost.Main.picVideo.BackColor)

		Call BackgroundPainter.Paint(OffscreenBuffer.bmpBackground, GraphicsState.OGraphics, 1)
	End Sub

	''' <summary>
	''' In each enabled layer, the first entry at (column, row) ends that layer's search. That entry
	''' is marked only if it is visible, so a hidden match also stops the search.
	''' </summary>
	Friend Sub FindAndMarkEntry(ByVal column As Integer, ByVal row As Integer, ByVal state As Integer)
		Dim i As Integer
		Dim stepSize As Integer = 1
		Dim start As Integer = 1

		If IconOptions.Enabled Then
			For i = 1 To GameBoard.IconCount
				If GameBoard.IconX(i) = column AndAlso GameBoard.IconY(i) = row Then
					If IconState.Visible(i) = False Then
						Exit For
					Else
						Call IconMarker.Mark(i, state)
						Exit For
					End If
				End If
			Next
		End If

		If ImageOptions.Enabled Then
			If ModeSelection.SingleMode Then
				start = 1
				stepSize = 1
			End If

			' Grouped mode is checked last, so it wins over single mode when both are set. It then
			' tests only every fifth image, starting one past the layer offset.
			If ModeFlags.GroupedMode Then
				start = 1 + LayerMap.Instance.GetOffset()
				stepSize = 5
			End If

			For i = start To GameBoard.ImageCount Step stepSize
				If GameBoard.ImageX(i) = column AndAlso GameBoard.ImageY(i) = row Then
					If ImageState.Visible(i) = False Then
						Exit For
					Else
						Call MainWindowLauncher.MarkImage(i, state)
						Exit For
					End If
				End If
			Next
		End If

		If GraphicsState.TextLayerEnabled Then
			For i = 1 To GameBoard.TextCount
				If GameBoard.TextX(i) = column AndAlso GameBoard.TextY(i) = row Then
					If LayoutConfig.VisibleFlags(i) = False Then
						Exit For
					Else
						Call TextLayer.Mark(i, state)
						Exit For
					End If
				End If
			Next
		End If
	End Sub

	Friend Sub DeleteFileIfExists(ByVal path As String)
		' Any error from the check or the delete is ignored.
		On Error Resume Next

		If System.IO.File.Exists(path) Then System.IO.File.Delete(path)
	End Sub

	''' <summary>
	''' Builds the font style from the skin entry's four flags. Colour cycling applies only in
	''' grouped mode, with menus allowed and no fixed colour. The font, brush and format are
	''' disposed at the end.
	''' </summary>
	Friend Sub DrawLabel(ByVal itemType As Integer, ByVal index As Integer, ByVal rect As System.Drawing.Rectangle, ByVal fontSize As Single)
		Dim style As System.Drawing.FontStyle
		Dim format As System.Drawing.StringFormat
		Dim textColor As System.Drawing.Color
		Dim useTransform As Boolean
		style = FontStyle.Regular
		If SkinSettings.skinVIS(index).Bold Then
			style = style Or FontStyle.Bold
		End If
		If SkinSettings.skinVIS(index).Italic Then
			style = style Or FontStyle.Italic
		End If
		If SkinSettings.skinVIS(index).Underline Then
			style = style Or FontStyle.Underline
		End If
		If SkinSettings.skinVIS(index).Strikeout Then
			style = style Or FontStyle.Strikeout
		End If

		Dim angle As Integer
		Dim mirrorX As Boolean
		Dim brush As System.Drawing.SolidBrush
		Dim textFont As System.Drawing.Font = New System.Drawing.Font(SkinSettings.skinVIS(index).FontName, fontSize, style)
		textColor = SkinSettings.skinVIS(index).Color
		If Not ColorState.FixedColor AndAlso MenuState.AllowMenu AndAlso ModeFlags.GroupedMode Then
			Call ColorCycler.AdjustColor(itemType, index, textColor)
		End If

		brush = New System.Drawing.SolidBrush(textColor)

		Dim mirrorY As Boolean
		Dim bounds As System.Drawing.RectangleF = rect
		format = New System.Drawing.StringFormat
		format.Alignment = SkinSettings.skinVIS(index).JustifyH
		format.LineAlignment = SkinSettings.skinVIS(index).JustifyV
		format.FormatFlags = format.FormatFlags Or StringFormatFlags.MeasureTrailingSpaces
		format.Trimming = StringTrimming.None

		useTransform = False
		Dim rotated As Boolean
		' Only item type 21 can get a mirror or rotation transform, and the canvas transform is
		' reset after drawing only in that case.
		If itemType = 21 Then
			Call RegionLayout.ResolveFlags(itemType, index, mirrorX, mirrorY, rotated, angle, useTransform)
		End If

		Dim labelBounds As System.Drawing.Rectangle
		If useTransform Then
			GameBoard.Canvas.Transform = TransformBuilder.Build(itemType, index, labelBounds, mirrorX, mirrorY, rotated, angle)
		End If

		Call PageRegionPrinter.DrawTextBlock(GameBoard.Canvas, SkinSettings.skinVIS(index).text2Display, textFont, brush, bounds, format)

		If itemType = 21 Then
			If useTransform Then
				GameBoard.Canvas.ResetTransform()
			End If
		End If
		textFont.Dispose()
		textFont = Nothing
		brush.Dispose()
		brush = Nothing
		format.Dispose()
		format = Nothing
	End Sub

	''' <summary>
	''' Unpacks the catalogued archive entry into a stream and loads it into a RichTextBox to obtain
	''' plain text. A missing key or a zero-length entry yields the default text instead.
	''' </summary>
	Friend Sub ConvertRtfToText(ByVal key As String, ByRef text As String)
		Dim rtb As System.Windows.Forms.RichTextBox = Nothing
		Dim stream As System.IO.MemoryStream = Nothing
		Dim found As Boolean
		Dim index As Integer
		Dim converted As String

		On Error GoTo ErrorHandler
		Call FindSortedIndex(RtfCatalog.Names, key, found, index)
		If found AndAlso EntryLengths.Values(index) > 0 Then
			Call ArchiveReader.ReadEntry(ArchiveFiles.DataFile, 0, 1, 1, -1, 11, IconColumns.Positions(index), 0, EntryLengths.Values(index), EntryChecks.Values(index), 0, LookupTables.SampleValues(index), stream)
			rtb = New System.Windows.Forms.RichTextBox
			stream.Position = 0
			rtb.LoadFile(stream, System.Windows.Forms.RichTextBoxStreamType.RichText)
			stream.Close()
			stream = Nothing
			text = rtb.Text
		Else
			text = RefreshOverlay.DefaultText
		End If
		GoTo Cleanup
Fallback:
		converted = DrawOptions.Messages.GetText(MessageKeys.LoadFailed, False)
		text = converted
Cleanup:
		If Not rtb Is Nothing Then
			rtb.Dispose()
			rtb = Nothing
		End If
		Exit Sub
Recover:
		On Error Resume Next
		StatusWindow.StatusPanel.Reset()
		ProgressState.Reset()
		ShadingHelpers.CloseStream(stream)
		GoTo Fallback
' On any error, control passes through Recover, which resets status and progress and closes the
' stream. It then goes to Fallback, which sets the load-failed message, and finally to Cleanup,
' which disposes the RichTextBox.
ErrorHandler:
		LineBuffer.Report()
		Resume Recover
	End Sub
End Module
