' ApplyBorderStyle selects one of three labels on the paged list form by a style code, styles it,
' makes it the active label with border mode 2 and refreshes the form's layout. ComputeDashPattern
' walks every board segment, splits each one at points of type 2 or 3, and stores the rounded
' piece lengths in ItemValues.Pattern. It then scales the pattern down until its total is at most
' 80000 and records the resulting ratio in GameBoard.PatternScale. Both routines first advance
' shared call counters.
Option Strict Off
Option Explicit On
Module LabelStyler

	Friend Sub ApplyBorderStyle(ByVal style As Integer)
		Dim ticks As Single
		Dim label As Label = Nothing
		Dim count As Integer = PageIndexState.Value
		ticks = RefreshOverlay.Ticks
		PageIndexState.Value = count + 1
		RefreshOverlay.Ticks = ticks + 1
		FrameCounter.Total = count + CInt(ticks)
		Dim listForm As PagedListForm = ListForms.PagedList
		' A style outside 1 to 3 leaves label as Nothing, and Nothing is still passed to
		' ApplyStyle and set as the active label.
		If style = 1 Then
			label = listForm.FooterLabel
		End If
		If style = 2 Then
			label = listForm.NoteLabel
		End If
		If style = 3 Then
			label = listForm.WarningLabel
		End If
		StyleHelpers.ApplyStyle(label)
		listForm.ActiveLabel = label
		listForm.BorderMode = 2
		ListForms.PagedList.RefreshLayout()
		listForm = Nothing
	End Sub

	Friend Sub ComputeDashPattern(ByVal column As Integer, ByVal row As Integer, ByVal mode As Integer)
		Dim limit, count, sum As Integer
		Dim length As Single
		Dim closed As Boolean
		Dim j As Integer
		Dim ticks As Single
		Dim i As Integer
		Dim calls As Integer = DisplayConfig.CallCount
		ticks = DrawCounter.Ticks
		DisplayConfig.CallCount = calls + 1
		DrawCounter.Ticks = ticks + 1
		RuntimeCounters.SessionCounter = calls + CInt(ticks)
		Dim k, last As Integer
		Dim lengths(1999) As Integer
		k = 0
		Dim span, from As Integer
		Dim first, originalSum As Integer
		For i = 1 To UBound(GameBoard.Segments.Kinds)
			first = GameBoard.Segments.StartIndex(i)
			last = GameBoard.Segments.EndIndex(i)
			span = last - first + 1
			' Only kind 2 segments with at least three points count as closed; shorter ones are
			' measured as open runs.
			closed = GameBoard.Segments.Kinds(i) = 2 And span >= 3
			from = first
			' In mode 1, a single-point segment whose point has flag bit 8 gets no length entries;
			' its entries come only from the flag loop below.
			If mode <> 1 OrElse span <> 1 OrElse (GameBoard.Segments.Flags(first) And 8) = 0 Then
				For j = first + 1 To last - 1
					If GameBoard.Segments.PointTypes(j) = 2 OrElse GameBoard.Segments.PointTypes(j) = 3 Then
						StyleHelpers.MeasureSpan(from, j, length)
						k += 1
						' Lengths are rounded half up and then increased by one, so 4.6 becomes
						' Fix(5.1) + 1 = 6.
						lengths(k) = CInt(Fix(length + 0.5) + 1)
						from = j
					End If
				Next
				j = last
				If Not closed Then
					StyleHelpers.MeasureSpan(from, j, length)
					k += 1
					lengths(k) = CInt(Fix(length + 0.5) + 1)
				End If
				If closed AndAlso GameBoard.Segments.PointTypes(j) = 1 Then
					StyleHelpers.MeasureSpan(from, j, length)
					SegmentMeasure.MeasureClosing(i, length)
					k += 1
					lengths(k) = CInt(Fix(length + 0.5) + 1)
				End If
				' A closed segment ending on a type 2 or 3 point gets two entries: one for its
				' last span and one for the closing span alone, measured from zero.
				If closed Then
					If GameBoard.Segments.PointTypes(j) = 2 OrElse GameBoard.Segments.PointTypes(j) = 3 Then
						StyleHelpers.MeasureSpan(from, j, length)
						k += 1
						lengths(k) = CInt(Fix(length + 0.5) + 1)
						length = 0
						SegmentMeasure.MeasureClosing(i, length)
						k += 1
						lengths(k) = CInt(Fix(length + 0.5) + 1)
					End If
				End If
			End If
			If mode = 1 Then
				For j = first To last
					' Each point with flag bit 8 adds a pair of entries of length 1.
					If (GameBoard.Segments.Flags(j) And 8) <> 0 Then
						k += 1
						lengths(k) = 1
						k += 1
						lengths(k) = 1
					End If
				Next
			End If
		Next
		count = k
		For k = 1 To count
			ItemValues.Pattern(k) = lengths(k)
		Next
		sum = 0
		For k = 1 To count
			sum += ItemValues.Pattern(k)
		Next
		originalSum = sum
		limit = 80000
		' Each pass rescales from the unscaled lengths with a limit that drops by one, because
		' clamping to 1 can push the total back up. For lengths 100000 and 60000, the first pass
		' gives 50000 and 30000, a total of 80000, and the scale becomes 0.5.
		Do While sum > 80000
			For k = 1 To count
				ItemValues.Pattern(k) = CInt(CLng(lengths(k)) * limit \ sum)
				If ItemValues.Pattern(k) < 1 Then
					ItemValues.Pattern(k) = 1
				End If
			Next
			sum = 0
			For k = 1 To count
				sum += ItemValues.Pattern(k)
			Next
			limit -= 1
		Loop
		GameBoard.PatternScale = CSng(sum / originalSum)
	End Sub
End Module
