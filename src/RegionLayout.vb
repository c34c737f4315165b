' Maintains the board's per-page arrays, per-entry buffers and recent-history lists, and works out
' where entries sit on screen. ComputeClipRegion picks a clip shape for each zone: a fixed
' rectangle, the union of an entry's stored line bounds, a region from RefreshView, or a label
' rectangle rotated by the piece angle. FillClipRegion then paints such a region with the canvas
' background. LoadEntries reads label records from a binary stream in a fixed field order, and
' ResolveFlags merges mirror and rotation settings from up to four sources. InitializeNames pushes
' the current state onto twelve parallel history arrays, and several routines read or set the
' shared edit mode and board tables kept in other modules.
Option Strict Off
Option Explicit On

Module RegionLayout

	''' <summary>
	''' Resizes all the per-page tables together so they share one upper bound, newSize. Nine go
	''' through RegionState.ResizeArray, and the last two grow with ReDim Preserve, which keeps
	''' their existing elements.
	''' </summary>
	Sub GrowPageArrays(ByVal newSize As Integer)
		RegionState.ResizeArray(PageStore.PageFlags, newSize)
		RegionState.ResizeArray(CallCounter.Counts, newSize)
		RegionState.ResizeArray(PageLinks.Targets, newSize)
		RegionState.ResizeArray(PageStyles.BackgroundIds, newSize)
		RegionState.ResizeArray(TeacherPlayerSettings.PageOrder, newSize)
		RegionState.ResizeArray(PageTexts.Titles, newSize)
		RegionState.ResizeArray(PageNotes.Notes, newSize)
		RegionState.ResizeArray(PageMedia.SoundFiles, newSize)
		RegionState.ResizeArray(GameBoard.PageStatus, newSize)

		ReDim Preserve PageCache.Records(newSize)
		ReDim Preserve ResourceTables.Entries(newSize)
	End Sub

	''' <summary>
	''' Decides from an entry's tag text whether the entry is highlighted or plays a focus cue. Each
	''' enabled option overrides the one before it, so with MarkerOptions and OverlayOptions both
	''' enabled the source kind is 5 and the cue is 88. With none enabled, both stay 0.
	''' </summary>
	Sub ProcessEntryFlags(ByVal zone As Integer, ByVal item As Integer, ByVal index As Integer)
		Dim hasTag As Boolean
		Dim sourceKind As Integer
		Dim isSilent As Boolean
		Dim tag As String
		Dim cueNumber As Integer
		If MarkerOptions.Enabled Then
			sourceKind = 3
			cueNumber = 86
		End If
		If FontSettings.UseAltStyle Then
			sourceKind = 4
			cueNumber = 87
		End If
		If OverlayOptions.Enabled Then
			sourceKind = 5
			cueNumber = 88
		End If
		hasTag = False
		Dim isTrigger As Boolean = False
		isSilent = False
		tag = GameBoard.EntryTags(index)
		' An empty tag skips parsing and leaves all three flags False, so nothing below happens.
		If tag.Length > 0 Then
			TagParser.ParseTag(sourceKind, tag, hasTag, isTrigger, isSilent)
		End If
		' Highlights when the tag matched or marks a trigger, unless it is silent. A silent tagged
		' trigger plays the cue below instead, so the two outcomes never both happen.
		If hasTag OrElse isTrigger Then
			If Not isSilent Then
				EntryHighlighter.Highlight(zone, item, index)
			End If
		End If
		If hasTag Then
			If isTrigger Then
				If isSilent Then
					FocusAnimator.PlayCue(cueNumber, index)
				End If
			End If
		End If
	End Sub

	''' <summary>
	''' ReDim without Preserve discards existing row data, so all three row arrays come back empty
	''' with upper bound newSize.
	''' </summary>
	Sub AllocateBuffers(ByVal newSize As Integer)
		ReDim GameBoard.RowStarts(newSize)
		ReDim GameBoard.RowEnds(newSize)
		ReDim GameBoard.RowLinks(newSize)
	End Sub

	''' <summary>
	''' Builds the clip shape for one zone item and returns it through clipRegion. Zones 11 and 21,
	''' and any zone not listed, fall through to the label rectangle after the Select.
	''' </summary>
	Sub ComputeClipRegion(ByVal zone As Integer, ByVal item As Integer, ByRef clipRegion As System.Drawing.Region)
		Dim labelWidth As Single
		Dim labelLeft As Single
		Dim labelHeight As Single
		Dim labelTop As Single
		Dim groupIndex As Integer
		Dim lineIndex As Integer
		Dim bounds As System.Drawing.Rectangle

		Select Case zone
			Case 11, 21

			Case 22
				clipRegion = New System.Drawing.Region(New System.Drawing.Rectangle(10, 10, 10, 10))
				Exit Sub

			Case 24
				' The parameterless Region covers an infinite area, so this zone is not clipped at
				' all.
				clipRegion = New System.Drawing.Region
				Exit Sub

			Case 41, 42, 43
				Dim found As Boolean = False
					' Looks up the entry index recorded for this zone and item. If none is found,
					' it falls back to the current entry when that matches; otherwise groupIndex
					' stays 0.
					For groupSlot As Integer = 1 To GameBoard.GroupCount
						If GameBoard.GroupZones(groupSlot) = zone Then
							If GameBoard.GroupItems(groupSlot) = item Then
								groupIndex = GameBoard.GroupIndexes(groupSlot)
								found = True
								Exit For
							End If
						End If
					Next
					If Not found Then
						If GameBoard.CurrentZone = zone Then
							If GameBoard.CurrentItem = item Then
								groupIndex = GameBoard.CurrentIndex
							End If
						End If
					End If

					' Starts from the first line's bounds and unions in each later line, so the
					' region is the smallest rectangle covering all of the entry's lines.
					bounds = GameBoard.LineBounds(GameBoard.EntryFirstLine(groupIndex))
					For lineIndex = GameBoard.EntryFirstLine(groupIndex) + 1 To GameBoard.EntryLastLine(groupIndex)
						bounds = System.Drawing.Rectangle.Union(bounds, GameBoard.LineBounds(lineIndex))
					Next
					clipRegion = New System.Drawing.Region(bounds)
				Exit Sub

			Case 23, 31, 32, 44, 45, 46
				RefreshView.GetZoneRegion(zone, item, clipRegion)
				Exit Sub

		End Select

		LabelPainter.GetLabelBounds(zone, item, labelLeft, labelTop, labelWidth, labelHeight)
		' Enforces a 6 by 6 minimum so tiny or empty labels still get a clip area; a 3 by 20 label
		' becomes 6 by 20.
		If labelWidth < 6 Then labelWidth = 6
		If labelHeight < 6 Then labelHeight = 6
		clipRegion = New System.Drawing.Region(New System.Drawing.RectangleF(labelLeft, labelTop, labelWidth, labelHeight))

		Dim rotated As Boolean = PieceLayout.Pieces(item).Rotated
		Dim angle As Integer = PieceLayout.Pieces(item).Angle
		' Rotates the rectangle about the item's center by the negated piece angle, so a piece at
		' 30 degrees yields a region turned by -30 degrees.
		If rotated AndAlso angle <> 0 Then
			angle = -angle
			Dim center As System.Drawing.PointF = ZoneGeometry.GetCenter(zone, item)
			Dim rotation As New System.Drawing.Drawing2D.Matrix()
			rotation.RotateAt(angle, center)
			clipRegion.Transform(rotation)
		End If
	End Sub

	''' <summary>
	''' The clip stays set to clipRegion on the shared surface after this returns, so later drawing
	''' on that surface is also limited to this region.
	''' </summary>
	Sub FillClipRegion(ByVal clipRegion As System.Drawing.Region)
		LineCounters.Surface.SetClip(clipRegion, System.Drawing.Drawing2D.CombineMode.Replace)
		Using background As New System.Drawing.SolidBrush(TitleColumns.MainView.Canvas.BackColor)
			LineCounters.Surface.FillRegion(background, clipRegion)
		End Using
	End Sub

	''' <summary>
	''' With index -1, reads a count and then every label; otherwise reads exactly one label into
	''' slot index. Fields must be read in the stream's order, because each read advances the
	''' reader.
	''' </summary>
	Sub LoadEntries(ByVal reader As System.IO.BinaryReader, ByVal index As Integer)
		Dim lastIndex As Integer
		Dim firstIndex As Integer

		If index = -1 Then
			LabelCounts.Total = reader.ReadInt16()
			' A count outside 0 to 100 raises error 4008 before any storage is allocated.
			If LabelCounts.Total < 0 OrElse LabelCounts.Total > 100 Then
				Err.Raise(4008)
			End If

			LabelStorage.Allocate(LabelCounts.Total)

		End If

		If index = -1 Then
			firstIndex = 1
			lastIndex = LabelCounts.Total
		End If

		If index <> -1 Then
			firstIndex = index
			lastIndex = index
		End If

		Dim entry As PieceTypes.LabelEntry
		For entryIndex As Integer = firstIndex To lastIndex
			entry.Left = reader.ReadInt16()
			entry.Top = reader.ReadInt16()
			entry.Width = reader.ReadInt16()
			entry.Height = reader.ReadInt16()

			LabelPainter.ReadText(reader, entry.Caption)
			LabelPainter.ReadText(reader, entry.FontName)

			' Any nonzero byte counts as True.
			entry.Bold = (reader.ReadByte <> 0)
			entry.Italic = (reader.ReadByte <> 0)
			entry.FontSize = reader.ReadInt16()

			ColorReader.ReadColor(reader, entry.ForeColor)
			ColorReader.ReadColor(reader, entry.BackColor)

			entry.Alignment = reader.ReadByte

			LabelPainter.ReadText(reader, entry.ImageFile)
			entry.ImageLeft = reader.ReadInt16()
			entry.ImageTop = reader.ReadInt16()
			LabelPainter.ReadText(reader, entry.SoundFile)
			entry.Volume = reader.ReadInt16()
			entry.Delay = reader.ReadInt16()

			LabelStore.Labels(entryIndex) = entry
		Next entryIndex

	End Sub

	''' <summary>
	''' Later sources override earlier ones: the cell frame for zone 1 or the piece layout for zone
	''' 21, then the sound entry, then the overlay. The overlay's values win whenever that source is
	''' active.
	''' </summary>
	Sub ResolveFlags(ByVal zone As Integer, ByVal item As Integer, ByRef flipHorizontal As Boolean, ByRef flipVertical As Boolean, ByRef rotated As Boolean, ByRef angle As Integer, ByRef isTransformed As Boolean)
		Dim turnAngle As Integer
		Dim flipH As Boolean
		Dim useOverlay As Boolean
		Dim flipV As Boolean
		flipH = False
		flipV = False
		Dim useSoundEntry As Boolean
		Dim turn As Boolean = False
		turnAngle = 0
		ZoneInfo.GetZoneSources(zone, useSoundEntry, useOverlay)
		If zone = 1 Then
			With CellTable.Frames(item)
				flipH = .MirrorX
				flipV = .MirrorY
				turn = .Turned
				turnAngle = .TurnAngle
			End With
		End If
		If zone = 21 Then
			With PieceLayout.Pieces(item)
				flipH = .FlipHorizontal
				flipV = .FlipVertical
				turn = .Rotated
				turnAngle = .Angle
			End With
		End If
		If useSoundEntry Then
			With SessionAudioSettings.SoundEntries(item)
				flipH = .FlipHorizontal
				flipV = .FlipVertical
				turn = .Rotated
				turnAngle = .Angle
			End With
			' Mirroring on both axes equals a half turn, so a turned entry with both flips becomes
			' a plain rotation. An angle of 30 becomes 210 with no flips.
			If flipH Then
				If flipV Then
					If turn AndAlso turnAngle <> 0 Then
						flipH = False
						flipV = False
						turn = True
						turnAngle += 180
					End If
				End If
			End If
		End If
		If useOverlay Then
			With DisplayConfig.Overlays(item)
				flipH = .FlipHorizontal
				flipV = .FlipVertical
				turn = .Rotated
				turnAngle = .Angle
			End With
		End If
		flipHorizontal = flipH
		flipVertical = flipV
		rotated = turn
		angle = turnAngle
		' And binds tighter than Or, so a rotation counts only when its angle is nonzero, while
		' either flip counts on its own.
		isTransformed = flipH Or flipV Or turn And Not (turnAngle = 0)
	End Sub

	''' <summary>
	''' Shifts slots 1 to 49 of each of the twelve parallel history arrays up by one, dropping slot
	''' 50. It then stores the current state in slot 1, so the arrays stay aligned by position.
	''' Array.Copy handles the overlapping source and destination correctly.
	''' </summary>
	Sub InitializeNames(ByVal entryName As String)
		System.Array.Copy(RecentHistory.Names, 1, RecentHistory.Names, 2, 49)
		System.Array.Copy(FileOptions.RecentClips, 1, FileOptions.RecentClips, 2, 49)
		System.Array.Copy(LayoutHistory.Layouts, 1, LayoutHistory.Layouts, 2, 49)
		System.Array.Copy(RecentStates.Positions, 1, RecentStates.Positions, 2, 49)
		System.Array.Copy(FrameIndex.RecentFrames, 1, FrameIndex.RecentFrames, 2, 49)
		System.Array.Copy(RecentViews.Views, 1, RecentViews.Views, 2, 49)
		System.Array.Copy(ElapsedSeconds.RecentTimes, 1, ElapsedSeconds.RecentTimes, 2, 49)
		System.Array.Copy(DisplayConfig.RecentPages, 1, DisplayConfig.RecentPages, 2, 49)
		System.Array.Copy(ColorDefaults.RecentColors, 1, ColorDefaults.RecentColors, 2, 49)
		System.Array.Copy(RecentSnapshots.Snapshots, 1, RecentSnapshots.Snapshots, 2, 49)
		System.Array.Copy(RecentForms.Layouts, 1, RecentForms.Layouts, 2, 49)
		System.Array.Copy(RecentImages.Images, 1, RecentImages.Images, 2, 49)

		RecentHistory.Names(1) = entryName
		FileOptions.RecentClips(1) = ClipLimits.Current
		LayoutHistory.Layouts(1) = ScreenLayout.Current
		RecentStates.Positions(1) = CurrentPage.Position
		FrameIndex.RecentFrames(1) = FrameState.CurrentFrame
		RecentViews.Views(1) = DisplayConfig.CurrentView
		ElapsedSeconds.RecentTimes(1) = CurrentPage.Elapsed
		DisplayConfig.RecentPages(1) = PageSelection.PageNumber
		ColorDefaults.RecentColors(1) = ResourceTables.Pages(PageSelection.PageNumber).Color
		RecentSnapshots.Snapshots(1) = SnapshotMaker.TakeSnapshot()
		RecentForms.Layouts(1) = ResetFormLayout.GetLayout(1)
		' Stores a clone so the history image stays separate from the page image, which keeps
		' changing.
		RecentImages.Images(1) = CType(CurrentPage.Image.Clone, System.Drawing.Bitmap)
		HistoryList.UpdateList()
	End Sub

	Sub CountActiveSlots(ByVal layer As Integer, ByRef activeCount As Integer)
		Dim total As Integer

		' Checks only every fifth slot (1, 6, 11 up to 76, sixteen in all), counting those with a
		' nonzero id whose state is not -1.
		For slot As Integer = 1 To 80 Step 5
			If (LayerTable.Layers(layer).SlotIds(slot) <> 0) Then
				If (LayerTable.Layers(layer).SlotStates(slot) <> -1) Then
					total += 1
				End If
			End If
		Next slot

		activeCount = total
	End Sub

	''' <summary>
	''' Outside edit mode, saves first and flags a refresh at the end; in edit mode, selects tool 27
	''' instead.
	''' </summary>
	Sub ResetScrollPosition()
		If (RegionPainter.EditMode = False) Then
			If LayoutHistory.AutoSave Then LayoutSaver.Save(2)
		End If

		SelectionState.Clear()

		With FormInstances.EditorForm
			' AutoScrollPosition reads back negative, so subtracting its Y turns TopMarker's
			' on-screen top into a content offset. A marker at 40 while scrolled by 100 sets the
			' scroll to 140, bringing the marker to the top.
			.ScrollPanel.AutoScrollPosition = New System.Drawing.Point(0, (.TopMarker.Top - (.ScrollPanel.AutoScrollPosition.Y)))
		End With

		If (RegionPainter.EditMode) Then

			Dim toolIndex As Integer

			ToolLookup.FindTool(27, toolIndex)
			ToolBar.SelectTool(toolIndex, True)

		End If

		If (RegionPainter.EditMode = False) Then EncodingOptions.NeedsRefresh = True
	End Sub
End Module
