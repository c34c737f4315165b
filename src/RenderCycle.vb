' Coordinates per-frame screen refreshes and the building of the board's entry list.
' RunFrameUpdate redraws either the editor layout or the viewer, depending on edit mode, and then
' refreshes tags, status and clock. AddEntry appends one entry with its plain text and, for text
' zones, copies the measured lines into the shared line arrays.
Option Strict Off
Option Explicit On

Module RenderCycle
	Sub RunFrameUpdate()
		If RegionPainter.EditMode Then TitleColumns.MainView.RefreshLayout()
		If Not RegionPainter.EditMode Then ViewerHost.Viewer.Redraw()

		TagParser.Refresh()
		StatusWindow.StatusPanel.UpdateStatus()
		ClockDisplay.UpdateClock()
	End Sub

	''' <summary>
	''' Only a slot of 1 is reset to -1; any other value is returned unchanged. An open popup is
	''' hidden in every case.
	''' </summary>
	Sub ReleaseSlot(ByRef slot As Integer)
		If (slot <> -1) Then
			If (slot = 1) Then slot = -1
		End If

		If FormRegistry.PlayerForm.PopupPanel.Visible Then FormRegistry.PlayerForm.HidePopup(True)
	End Sub

	Sub AddEntry(ByVal zone As Integer, ByVal item As Integer, ByVal kind As Integer, ByVal region As System.Drawing.Region, ByVal rtfText As String, ByVal extraText As String, ByVal left As Integer, ByVal top As Integer)

		Dim lineSlot As Integer
		Dim layoutMode As Integer
		Dim lineIndex As Integer
		Dim entryIndex As Integer

		' The count grows first, so the new entry's index is the updated EntryCount.
		GameBoard.EntryCount += 1

		Dim plainText As String = ""
		If rtfText.Length > 0 Then
			MediaUtilities.ConvertRtfToText(rtfText, plainText)
		End If

		Select Case zone
			' The measuring call for layout mode 1 or 2 fills the pending line buffers, and their
			' count is added to the running LineCount.
			Case 23, 31, 44, 45
				layoutMode = SessionAudioSettings.SoundEntries(item).LayoutMode
				If layoutMode = 1 Then
					MediaTools.MeasureLines(zone, item)
				End If
				If layoutMode = 2 Then
					WrapLayout.MeasureLines(zone, item)
				End If
				GameBoard.LineCount += GameBoard.PendingLineCount
		End Select

		' Capacity must be ensured before any write at entryIndex or at the new line slots.
		TextFormatter.EnsureCapacity(GameBoard.EntryCount, GameBoard.LineCount)
		entryIndex = GameBoard.EntryCount

		GameBoard.EntryZones(entryIndex) = zone
		GameBoard.EntryItems(entryIndex) = item
		GameBoard.EntryKinds(entryIndex) = kind
		GameBoard.EntryRegions(entryIndex) = region
		GameBoard.EntryRtf(entryIndex) = rtfText
		GameBoard.EntryLinks(entryIndex) = extraText
		GameBoard.EntryX(entryIndex) = left
		GameBoard.EntryY(entryIndex) = top
		GameBoard.EntryTexts(entryIndex) = plainText
		GameBoard.EntryFirstLine(entryIndex) = 0
		GameBoard.EntryLastLine(entryIndex) = 0

		Select Case zone
			Case 23, 31, 44, 45
				GameBoard.EntryFirstLine(entryIndex) = GameBoard.LineCount - GameBoard.PendingLineCount + 1
				GameBoard.EntryLastLine(entryIndex) = GameBoard.LineCount
				lineSlot = GameBoard.EntryFirstLine(entryIndex)
				For lineIndex = 1 To GameBoard.PendingLineCount
					GameBoard.LineTexts(lineSlot) = GameBoard.PendingLineTexts(lineIndex)
					GameBoard.LineStyles(lineSlot) = GameBoard.PendingLineStyles(lineIndex)
					lineSlot += 1
				Next lineIndex
		End Select
	End Sub
End Module
