''' <summary>
''' Reads versioned frame records from a binary stream into the shared frame table and keeps several
''' module-level counters, alongside helpers for region bounds and tag text and a click handler that
''' routes named controls to panel show or hide calls. LoadFrames either reads a counted list of
''' frames or overwrites one slot. Its reads must follow the stream layout exactly, because every
''' field is read in sequence. The methods share state only through other modules' fields.
''' </summary>
Friend Module RecordLoader
	Friend Sub GetRegionBounds(ByVal region As Region, ByVal graphics As Graphics, ByRef bounds As RectangleF)
		Dim oldCount As Integer = RegionState.CallCount
		Dim oldOpacity As Single = LayoutConfig.Opacity
		RegionState.CallCount = oldCount + 1
		LayoutConfig.Opacity = oldOpacity + 1
		' CurrentIndex uses the values from before both increments, so a count of 3 and an opacity
		' of 2.0 give 5.
		PageIndexState.CurrentIndex = oldCount + CInt(oldOpacity)
		' Region.GetBounds measures the region in the coordinate units of the given Graphics.
		bounds = region.GetBounds(graphics)
	End Sub
	Friend Sub TagWithCounter(ByVal tag As String)
		PageCounters.TagCount += 1
		TemplateStrings.CurrentTag = TagSettings.Prefix & " " & tag.ToString()
	End Sub
	Friend Sub LoadFrames(ByVal reader As IO.BinaryReader, ByVal version As Integer, ByVal index As Integer)
		Dim linkType As Integer
		Dim frame As PieceTypes.FrameRecord
		Dim lastIndex As Integer
		PageNumberState.LoadCount += 1
		GameBoard.LoadProgress += 1

		' An index of -1 means the stream begins with a frame count and the whole table is loaded;
		' any other index reads exactly one record into that slot, with no count in the stream.
		If index = -1 Then
			RecordHeader.FrameCount = reader.ReadInt16()
			' Counts outside 0 to 1000 raise error 4008 before the table is resized.
			If RecordHeader.FrameCount < 0 OrElse RecordHeader.FrameCount > 1000 Then
				Err.Raise(4008)
			End If
			Call ContentPainter.ResizeFrames(RecordHeader.FrameCount)
		End If

		Dim i As Integer
		Dim firstIndex As Integer
		If index = -1 Then
			firstIndex = 1
			lastIndex = RecordHeader.FrameCount
		End If
		If index <> -1 Then
			firstIndex = index
			lastIndex = index
		End If

		Dim text As String = Nothing
		Dim position As Integer
		' A version check decides whether each field is read from the stream or given a default,
		' so changing any read or its version threshold shifts every later field.
		For i = firstIndex To lastIndex
			frame.Left = reader.ReadInt16()
			frame.Top = reader.ReadInt16()
			frame.Width = reader.ReadInt16()
			frame.Height = reader.ReadInt16()
			If version <= 9 Then
				frame.HasBorder = False
				frame.HasShadow = False
				frame.IsLocked = False
				frame.BorderSize = 0
			End If
			If version >= 10 Then
				' Each byte converts to Boolean, and any nonzero byte becomes True.
				frame.HasBorder = reader.ReadByte()
				frame.HasShadow = reader.ReadByte()
				frame.IsLocked = reader.ReadByte()
				frame.BorderSize = reader.ReadInt16()
			End If
			If version < 8 Then
				frame.IsVisible = True
			End If

			If version >= 8 Then
				frame.IsVisible = reader.ReadByte()
			End If
			If version < 14 Then
				frame.ForeColor = SizeColumns.DefaultForeColor
			End If

			If version >= 14 Then
				Call ColorReader.ReadColor(reader, frame.ForeColor)
			End If
			If version < 14 Then
				frame.BackColor = DefaultColors.BackColor
			End If
			If version >= 14 Then
				Call ColorReader.ReadColor(reader, frame.BackColor)
			End If

			Call LabelPainter.ReadString(reader, frame.Caption)

			frame.StartTime = reader.ReadInt32()
			frame.EndTime = reader.ReadInt32()
			frame.OffsetX = reader.ReadInt16()
			frame.OffsetY = reader.ReadInt16()
			If version < 14 Then
				frame.KeyColor = ColorState.DefaultKeyColor
			End If

			If version >= 14 Then
				Call ColorReader.ReadColor(reader, frame.KeyColor)
				' A stored key color with alpha 254 and black RGB is replaced by the default key
				' color, and a beep signals the change.
				If frame.KeyColor.A = 254 AndAlso frame.KeyColor.R = 0 AndAlso frame.KeyColor.G = 0 AndAlso frame.KeyColor.B = 0 Then
					frame.KeyColor = ColorState.DefaultKeyColor
					Beep()
				End If
			End If
			If version < 18 Then
				frame.Transparency = DefaultValues.Transparency
			End If

			If version >= 18 Then
				frame.Transparency = reader.ReadSingle()
			End If

			frame.ScaleFactor = reader.ReadSingle()

			frame.Interpolation = reader.ReadInt32()
			frame.PixelOffset = reader.ReadInt32()
			If version <= 9 Then
				frame.FlipHorizontal = False
				frame.FlipVertical = False
				frame.IsLooped = False
				frame.LoopCount = 0
			End If

			If version >= 10 Then
				frame.FlipHorizontal = reader.ReadByte()
				frame.FlipVertical = reader.ReadByte()
				frame.IsLooped = reader.ReadByte()
				frame.LoopCount = reader.ReadInt16()
			End If

			' Versions up to 14 store one link string. An empty string gives link type 0 and any
			' other gives type 9, and the string fills both the target and the tooltip.
			If version <= 14 Then
				Call LabelPainter.ReadString(reader, text)
				If text.Length = 0 Then
					linkType = 0
				Else
					linkType = 9
				End If
				frame.LinkType = linkType
				frame.LinkName = ""
				frame.LinkTitle = ""
				frame.LinkTarget = text
				frame.LinkTooltip = text
			End If
			If version >= 15 Then
				frame.LinkType = reader.ReadByte()
				Call LabelPainter.ReadString(reader, frame.LinkName)
				Call LabelPainter.ReadString(reader, frame.LinkTitle)
				Call LabelPainter.ReadString(reader, frame.LinkTarget)
				Call LabelPainter.ReadString(reader, frame.LinkTooltip)
			End If
			Call LabelPainter.ReadString(reader, frame.Comment)
			frame.LayerIndex = reader.ReadInt16()
			frame.GroupIndex = reader.ReadInt16()
			CellTable.Frames(i) = frame
		Next
		' This pass scans every slot up to FrameCount, even when only one index was read.
		For i = 1 To RecordHeader.FrameCount
			text = CellTable.Frames(i).Caption

			position = text.IndexOf("Giel che scompare - 9 intermedi")
			If position <> -1 Then
				Beep()
				' The new caption keeps the text after the first 44 characters, counted from the
				' start of the caption rather than from the match.
				CellTable.Frames(i).Caption = "Giel che scompare - guarda " & text.Remove(0, 44)
				' Three characters starting 38 past the match are read as a number from 0 to 255;
				' "128" gives a transparency of 1 - 128/255, about 0.50.
				CellTable.Frames(i).Transparency = 1 - CSng(text.Substring(position + 38, 3)) / 255
			End If
		Next

	End Sub
	Friend Sub NamedControlClick(ByVal sender As NamedControl, ByVal e As System.EventArgs)
		Dim panelNumber As Integer
		' The second and third characters of the name give the panel number and the rest gives the
		' item index, so a name such as x0512 hides item 12 of the top panel. Numbers outside 1 to
		' 10 match no case and do nothing.
		panelNumber = CInt(sender.Name.Substring(1, 2))
		Dim itemIndex As Integer = CInt(sender.Name.Substring(3))
		Select Case panelNumber
			Case 1
				Call EditorForms.Main.TopPanel.ShowItem(itemIndex)
			Case 2
				Call EditorForms.Main.LeftPanel.ShowItem(itemIndex)
			Case 3
				Call EditorForms.Main.RightPanel.ShowItem(itemIndex)
			Case 4
				Call EditorForms.Main.BottomPanel.ShowItem(itemIndex)
			Case 5
				Call EditorForms.Main.TopPanel.HideItem(itemIndex)
			Case 6
				Call EditorForms.Main.LeftPanel.HideItem(itemIndex)
			Case 7
				Call EditorForms.Main.RightPanel.HideItem(itemIndex)
			Case 8
				Call EditorForms.Main.BottomPanel.HideItem(itemIndex)
			Case 9
				Call EditorForms.Main.CenterPanel.ShowItem(itemIndex)
			Case 10
				Call EditorForms.Main.CenterPanel.HideItem(itemIndex)

		End Select

	End Sub
End Module
