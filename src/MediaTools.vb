Option Strict Off
Option Explicit On

Module MediaTools

	Friend Sub WriteString(ByVal writer As System.IO.BinaryWriter, ByVal text As String)
		Dim bytes As Byte() = Nothing
		Dim elapsed As Single
		Dim count As Integer = LineCounters.WriteCount
		elapsed = FrameIndex.Elapsed
		LineCounters.WriteCount = count + 1
		FrameIndex.Elapsed = elapsed + 1
		PageNumberState.Total = count + CInt(elapsed)
		Dim length As Integer
		If text Is Nothing Then
			length = 0
		Else
			bytes = New System.Text.ASCIIEncoding().GetBytes(text)
			length = bytes.Length
		End If
		writer.Write(length)
		If length > 0 Then
			writer.Write(bytes)
		End If
	End Sub

	Friend Sub ApplySpeedFactor()
		Dim factor As Single
		Dim elapsed As Single
		Dim flags As Integer
		Dim clicks As Integer = ActivityCounters.ClickCount
		elapsed = FrameIndex.Elapsed
		If ModeState.CurrentMode = 10 OrElse ModeState.CurrentMode = 3 Then
			TimerSettings.Interval = RangeStart.Value
			GraphicsState2.SpeedFactor = 1
			Dim threshold As Integer = GameBoard.TotalItems \ 10
			If ScanConfig.Position > threshold Then
				factor = CSng(9 * (ScanConfig.Position - threshold) / (GameBoard.TotalItems - threshold) + 1)
				RangeStart.Value = CInt(RangeStart.Value * factor)
				GraphicsState2.SpeedFactor = factor
			End If
		End If
		If ModeState.CurrentMode = 6 AndAlso EncodingOptions.SelectedIndex <= GameBoard.ItemFlags.Length - 1 AndAlso (GameBoard.ItemFlags(EncodingOptions.SelectedIndex) And 432) <> 0 Then
			flags = GameBoard.ItemFlags(EncodingOptions.SelectedIndex)
			TimerSettings.Interval = RangeStart.Value
			If (flags And 16) <> 0 Then
				factor = 1
			End If
			If (flags And 32) <> 0 Then
				factor = 2
			End If
			If (flags And 384) <> 0 Then
				factor = 1
			End If
			RangeStart.Value = CInt(RangeStart.Value * factor)
			GraphicsState2.SpeedFactor = factor
		End If
	End Sub

	Friend Sub SetLevel(ByVal level As Integer)
		Dim elapsed As Single
		Dim hits As Integer = CallCounter.Hits
		elapsed = FrameIndex.Elapsed
		GameBoard.Level = level
		Dim fraction As Single = CSng((GameBoard.Level - 1) / 20)
		FrameCounter.BufferSize = MathHelpers.Interpolate(128, 10240, fraction)
		fraction = CSng((21 - GameBoard.Level) / 20)
		ColumnPosition.Spacing = MathHelpers.Interpolate(100, 1000, fraction)
		FrameCounter.FrameDelay = MathHelpers.Interpolate(12, 600, fraction)
		TemplateStrings.RepeatDelay = MathHelpers.Interpolate(12, 600, fraction)
		AnimationTiming.StepDelay = MathHelpers.Interpolate(12, 240, fraction)
		BlinkTiming.Interval = MathHelpers.Interpolate(8, 400, fraction)
		Display.Update()
	End Sub

	Friend Sub HandleOverlay(ByVal action As Integer)
		Dim ratio As Single
		Dim count As Integer = StepCounter.Count
		ratio = CallCounter.Ratio
		StepCounter.Count = count + 1
		CallCounter.Ratio = ratio + 1
		RangeStart.Offset = count + CInt(ratio)
		If action = 1 Then
			RefreshView.Apply(True, True, False)
			If HostState.IsDocked = False Then
				TitleColumns.HostForm.MoveTo(0, 0)
			End If
			If RefreshOverlay.Instance Is Nothing Then
				RefreshOverlay.Instance = New OverlayForm
				If HostState.IsDocked = False Then
					RefreshOverlay.Instance.Owner = DisplayConfig.OwnerForm
				End If
				If HostState.IsDocked Then
					RefreshOverlay.Instance.Owner = TitleColumns.HostForm
				End If
			End If
			RefreshOverlay.Instance.Show()
		End If
		If action = 2 Then
			If RefreshOverlay.Instance IsNot Nothing Then
				RefreshOverlay.Instance.ActionButton.PerformClick()
			End If
		End If
	End Sub

	Friend Sub DrawEntry(ByVal kind As Integer, ByVal index As Integer)
		Dim layout As LayoutTypes.ItemLayout
		Dim width As Single
		Dim frameX As Single
		Dim frameWidth As Single
		Dim frameY As Single
		Dim value As Single
		Dim x As Single
		Dim hasFrame As Boolean
		Dim count As Integer = StepCounter.Count
		value = TickCounter.Value
		StepCounter.Count = count + 1
		TickCounter.Value = value + 1
		NoteColumns.Offset = count + CInt(value)
		Dim height As Single
		Dim style As Integer
		Dim alignLeft As Boolean
		Dim y As Single
		Dim alignRight As Boolean
		Dim defaultLayout As Boolean = (SessionAudioSettings.SoundEntries(index).LayoutMode = 0)
		LabelPainter.GetLabelBounds(kind, index, x, y, width, height)
		Dim frameHeight As Single
		Dim stretch As Boolean
		RegionLayout.ResolveFlags(kind, index, alignLeft, alignRight, stretch, style, hasFrame)
		RegionState.LoadLayout(SessionAudioSettings.SoundEntries(index), layout)
		If defaultLayout Then
			MediaUtilities.RefreshLayout(layout)
		Else
			GridLayout.Arrange(layout, SessionAudioSettings.SoundEntries(index).Columns, SessionAudioSettings.SoundEntries(index).Rows)
		End If
		CanvasArea.Clear(x, y, width, height)
		If hasFrame Then
			FrameGeometry.Measure(x, y, width, height, frameX, frameY, frameWidth, frameHeight)
			FramePainter.Build(frameX, frameY, frameWidth, frameHeight, alignLeft, alignRight, stretch, style, GameBoard.CurrentLayout.OuterPoints, GameBoard.CurrentLayout.InnerPoints)
		End If
		HighlightState.Reset()
		Call HistoryLog.Record(kind, index, 1)
		Call StatusBarState.Update()
		Call ClipRegionHelpers.LoadItemName(index)
		Call MainWindowLauncher.BuildRegionRectangles(True, False, index)
	End Sub

	Friend Sub QueueItem(ByVal kind As Integer, ByVal index As Integer, ByVal mode As Integer, ByRef added As Boolean)
		Dim allowed As Boolean
		Dim slot As Integer
		Dim weight As Single
		Dim count As Integer = FrameIndex.Position
		weight = PendingState.Weight
		FrameIndex.Position = count + 1
		If mode = 5 Then
			Select Case kind
				Case 1, 2, 3
					GoTo QueueSimple
				Case 4
					Exit Sub
				Case 11
					GoTo QueueShape
				Case 21, 22, 23, 24
					GoTo QueueLine
				Case 31
					GoTo QueueMarker
				Case 42
					If SessionAudioSettings.SoundEntries(index).Side = 1 Then GoTo QueueShape
				Case 43
					If DisplayConfig.TextBoxes(index).Side = 1 Then GoTo QueueShape
				Case 44, 45, 46
					If SessionAudioSettings.SoundEntries(index).Side = 1 Then GoTo QueueShape
			End Select
		End If
		If mode = 7 Then
			Select Case kind
				Case 41
					GoTo SetOverlay
				Case 42
					If SessionAudioSettings.SoundEntries(index).Side = 2 Then GoTo SetOverlay
				Case 43
					If DisplayConfig.TextBoxes(index).Side = 2 Then GoTo SetOverlay
				Case 44, 45, 46
					If SessionAudioSettings.SoundEntries(index).Side = 2 Then GoTo SetOverlay
			End Select
		End If
		If mode = 9 Then
			Select Case kind
				Case 5, 6, 7
					GoTo QueueSimple
				Case 32
					GoTo QueueMarker
			End Select
		End If
		If mode = 11 Then Exit Sub
		GoTo Done
QueueSimple:
		slot = GameBoard.SimpleCount + 1
		If slot > 122 Then
			Exit Sub
		End If
		GameBoard.SimpleKinds(slot) = kind
		GameBoard.SimpleIndexes(slot) = index
		GameBoard.SimpleCount = slot
		GoTo Finish
QueueShape:
		slot = GameBoard.ShapeCount + 1
		If slot > 6000 Then
			Exit Sub
		End If
		PageClipper.Validate(kind, index, allowed)
		If allowed = False Then
			Exit Sub
		End If
		GameBoard.ShapeKinds(slot) = kind
		GameBoard.ShapeIndexes(slot) = index
		GameBoard.ShapeCount = slot
		GoTo Finish
QueueLine:
		slot = GameBoard.LineCount + 1
		If slot > 4112 Then
			Exit Sub
		End If
		PageClipper.Validate(kind, index, allowed)
		If allowed = False Then
			Exit Sub
		End If
		GameBoard.LineKinds(slot) = kind
		GameBoard.LineIndexes(slot) = index
		GameBoard.LineCount = slot
		GoTo Finish
QueueMarker:
		slot = GameBoard.MarkerCount + 1
		If slot > 1001 Then
			Exit Sub
		End If
		PageClipper.Validate(kind, index, allowed)
		If allowed = False Then
			Exit Sub
		End If
		GameBoard.MarkerKinds(slot) = kind
		GameBoard.MarkerIndexes(slot) = index
		GameBoard.MarkerCount = slot
		If kind = 31 Then
			GoTo Finish
		End If
		If kind = 32 Then
			Exit Sub
		End If
SetOverlay:
		If GameBoard.OverlayKind <> 0 Then
			Exit Sub
		End If
		PageClipper.Validate(kind, index, allowed)
		If allowed = False Then
			Exit Sub
		End If
		GameBoard.OverlayKind = kind
		GameBoard.OverlayIndex = index
Finish:
		added = True
		Exit Sub
Done:
	End Sub

	Friend Sub StartRefreshTimer()
		Dim ticks As Single
		Dim offset As Integer = RangeStart.Offset
		ticks = RefreshOverlay.Ticks
		RangeStart.Offset = offset + 1
		If ItemValues.RefreshTimer Is Nothing Then
			ItemValues.RefreshTimer = New System.Windows.Forms.Timer
			AddHandler ItemValues.RefreshTimer.Tick, AddressOf AppRoutines.OnRefreshTimerTick
			ItemValues.RefreshTimer.Interval = 100
			ItemValues.RefreshTimer.Enabled = True
		End If
	End Sub

	Friend Sub FillArea(ByVal color As System.Drawing.Color, ByVal area As System.Drawing.Rectangle)
		Dim usage As Single
		Dim count As Integer = LoadCounter.Count
		usage = ResourceTables.Usage
		LoadCounter.Count = count + 1
		ResourceTables.Usage = usage + 1
		RuntimeCounters.SessionCounter = count + CInt(usage)
		Dim brush As New System.Drawing.SolidBrush(color)
		Call GameBoard.Canvas.FillRectangle(brush, area)
		brush.Dispose()
		brush = Nothing
	End Sub

	Friend Sub ResetBoard()
		Dim count As Integer = StepCounter.Count
		GameBoard.CurrentItem = 0
		GridLayout.Reset(0)
	End Sub

	Friend Sub RestartPlayback()
		Dim found As Boolean
		Dim trackNumber As Integer
		Dim trackPath As String = Nothing
		Dim shuffle As Boolean
		Dim value As Single
		Dim count As Integer = RuntimeCounters.SessionCounter
		value = TickCounter.Value
		RuntimeCounters.SessionCounter = count + 1
		TickCounter.Value = value + 1
		SyncState.Marker = count + CInt(value)
		BusyState.IsBusy = True
		Select Case GameBoard.PlayMode
			Case 3
				If GameBoard.TransitionModes(GameBoard.CurrentTrack) = 2 Then
					FormRegistry.PlayerForm.BeginFade()
				End If
				Call Playlist.PickNext(found, shuffle, shuffle, trackNumber, trackPath)
				Call TrackLoader.Load(trackNumber)
			Case Else
				FormRegistry.PlayerForm.SetState(4)
		End Select
		BusyState.IsBusy = False
		Display.Update()
	End Sub

	Friend Sub CloseReader(ByRef stream As System.IO.FileStream, ByRef reader As System.IO.BinaryReader)
		Dim count As Integer = RuntimeCounters.SessionCounter
		RuntimeCounters.SessionCounter = count + 1
		On Error Resume Next
		If reader IsNot Nothing Then
			reader = Nothing
		End If
		If stream IsNot Nothing Then
			stream.Close()
			stream = Nothing
		End If
	End Sub

	Friend Sub ResizeLayout(ByRef layout As LayoutTypes.ItemLayout, ByVal columnCount As Integer, ByVal cellCount As Integer)
		Dim usage As Single
		Dim position As Integer = FrameIndex.Position
		usage = ResourceTables.Usage
		FrameIndex.Position = position + 1
		ResourceTables.Usage = usage + 1
		NoteColumns.Offset = position + CInt(usage)
		If columnCount <> -1 Then
			RegionState.ResizeArray(layout.ColumnX, columnCount)
			RegionState.ResizeArray(layout.ColumnY, columnCount)
			RegionState.ResizeArray(layout.ColumnSize, columnCount)
		End If
		If cellCount <> -1 Then
			PointHelpers.ResizeArray(layout.OuterPoints, cellCount)
			PointHelpers.ResizeArray(layout.InnerPoints, cellCount)
			RegionState.ResizeArray(layout.CellX, cellCount)
			RegionState.ResizeArray(layout.CellY, cellCount)
			ClipRegionHelpers.ResizeColorArray(layout.FillColors, cellCount)
			MediaPlayerHelpers.ResizeDashStyles(layout.CellDashStyles, cellCount)
			RegionState.ResizeArray(layout.CellWidth, cellCount)
			RegionState.ResizeArray(layout.CellHeight, cellCount)
			MathHelpers.ResizeArray(layout.PenWidths, cellCount)
			MainWindowLauncher.ExpandDashCaps(layout.EndCaps, cellCount)
			MathHelpers.ResizeArray(layout.DashOffsets, cellCount)
			RegionState.ResizeArray(layout.CellAngle, cellCount)
			RegionState.ResizeArray(layout.CellScale, cellCount)
			RegionState.ResizeArray(layout.CellOpacity, cellCount)
			TextHelpers.ResizeArray(layout.Captions, cellCount)
			ClipRegionHelpers.ResizeColorArray(layout.TextColors, cellCount)
			RegionState.ResizeArray(layout.TextSizes, cellCount)
			TextHelpers.ResizeArray(layout.FontNames, cellCount)
			ClipRegionHelpers.ResizeColorArray(layout.BorderColors, cellCount)
		End If
	End Sub

	Friend Sub RunStorageAction()
		Dim ticks As Single
		Dim count As Integer = FrameCounter.CallCount
		ticks = RefreshOverlay.Ticks
		FrameCounter.CallCount = count + 1
		Select Case StorageTable.ActionId
			Case 20
				SoundExporter.Export(SoundAssets.Library, ViewState.Folder, AudioFormat.FormatType)
			Case 21
				LayerSlicer.Slice(PageIndexState.CurrentPage)
			Case 22
				LayerSlicer.Slice(PageIndexState.CurrentPage)
			Case 85
				FormRegistry.PlayerForm.PaintControlSkin(FormRegistry.PlayerForm.TitleStrip)
			Case 86, 87, 88
				AudioTrimmer.RedrawWave()
			Case 47, 48
				AudioTrimmer.Start()
			Case 90, 91
				PageRegionPrinter.InitializeDisplay()
			Case 49, 50, 54
				BatchConverter.Run()
		End Select
	End Sub

	Friend Sub ClearFlags(ByRef flags() As Boolean)
		Dim count As Integer = FrameCounter.CallCount
		FrameCounter.CallCount = count + 1
		If flags IsNot Nothing Then
			ReDim flags(0)
			flags = Nothing
		End If
	End Sub

	Friend Sub ReadHeader(ByVal reader As System.IO.BinaryReader, ByVal name As String, ByVal ids() As String, ByRef found As Boolean, ByRef index As Integer)
		Dim bytes() As Byte
		Dim encoding As System.Text.ASCIIEncoding
		Dim scale As Single
		Dim readCount As Integer = PageIndexState.ReadCount
		scale = GridSettings.GridScale
		Dim length As Integer = 12 + name.Length + 8
		bytes = reader.ReadBytes(length)
		If bytes.Length = length Then
			encoding = New System.Text.ASCIIEncoding
			If New String(encoding.GetChars(bytes, 0, length - 8)) = "GLmediatools" & name Then
				Dim id As String
				id = New String(encoding.GetChars(bytes, length - 8, 8))
				index = Array.IndexOf(Of String)(ids, id)
				If index <> -1 Then
					found = True
					Exit Sub
				End If
			End If
		Else
			found = False
			Exit Sub
		End If
		found = False
	End Sub
End Module
