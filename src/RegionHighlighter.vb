''' <summary>
''' Draws one highlighted entry, but only when its fill or shade region overlaps the clip region.
''' The entry's fill, label (line width at least 2) and shade are drawn with code 21, with an
''' optional marker. DrawCaption draws text in a rectangle on the board surface and advances its
''' call counters.
''' </summary>
Module RegionHighlighter

	Friend Sub DrawCaption(ByVal bounds As Rectangle, ByVal text As String)
		Dim ticks As Single
		Dim count As Integer = PageNumberState.Count
		ticks = CallCounter.Ticks
		PageNumberState.Count = count + 1
		CallCounter.Ticks = ticks + 1
		DrawingHelpers.DrawText(GameBoard.Surface, text, OrderColumns.TextFont, bounds)
	End Sub

	Friend Sub HighlightEntry(ByVal index As Integer, ByVal fillRegion As Region, ByVal shadeRegion As Region, ByVal clipRegion As Region)
		Dim width As Integer
		Dim bounds As Rectangle
		Dim left As Integer
		Dim lineWidth As Single
		Dim columnWidth As Integer = SizeColumns.Width
		Dim height, top As Integer
		' Works on a clone so that the caller's fill region is not changed by the union and
		' intersection.
		Dim combined As Region = fillRegion.Clone()
		combined.Union(shadeRegion)
		combined.Intersect(clipRegion)
		If combined.IsEmpty(GameBoard.Surface) Then
			combined.Dispose()
			combined = Nothing
			Exit Sub
		End If
		combined.Dispose()
		combined = Nothing
		RegionFill.FillRegion(21, index, fillRegion)
		LabelPainter.GetLabelBounds(21, index, left, top, width, height)
		bounds = New Rectangle(left, top, width, height)
		LineWidths.GetLineWidth(index, lineWidth)
		' Widths below 2 are raised to 2 before the label is drawn.
		If lineWidth < 2 Then
			lineWidth = 2
		End If
		MediaUtilities.DrawLabel(21, index, bounds, lineWidth)
		ShadingHelpers.DrawRegionShade(21, index, shadeRegion)
		If GameBoard.ShowMarkers Then
			MediaUtilities.FindAndMarkEntry(21, index, 1)
		End If
	End Sub
End Module
