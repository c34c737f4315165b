' Shared procedures that act on global state held in other modules. AddBoardColumn grows the board
' by one column, copying template data into new slots at the end of the 1-based arrays and
' offsetting the stored index ranges so they point at those slots. The others show a message box,
' pick a render mode from flags, advance the page number, load a file's bytes through
' TextFormatter, and capture the screen. Most of them first bump counters kept in other modules.
' AddBoardColumn must have the arrays resized before it writes the new slots.
Option Strict Off
Option Explicit On
Imports System.IO

Module AppHelpers

	''' <summary>
	''' When isRight is True the new column opens a new face that holds only that column, and when
	''' it is False the column joins the last existing face by moving its end.
	''' </summary>
	Public Sub AddBoardColumn(ByVal isRight As Boolean)
		Dim cellCount, index As Integer
		Dim currH As Single
		Dim columnCount As Integer
		Dim faceCount, itemCount, linkCount, k As Integer
		currH = BoardMetrics.Height
		FrameCounter.Count = FrameCounter.Count + 1
		' The old totals are saved before being raised because they are the offsets where the new
		' column, cells, items and links begin.
		faceCount = GameBoard.FaceCount
		columnCount = GameBoard.ColumnCount
		cellCount = GameBoard.CellCount
		itemCount = GameBoard.ItemCount
		linkCount = GameBoard.LinkCount
		If isRight Then
			GameBoard.FaceCount = GameBoard.FaceCount + 1
		End If
		If Not isRight Then
			GameBoard.FaceCount = GameBoard.FaceCount
		End If

		GameBoard.ColumnCount = GameBoard.ColumnCount + 1
		GameBoard.CellCount = GameBoard.CellCount + GameBoard.CellsPerColumn
		GameBoard.ItemCount = GameBoard.ItemCount + GameBoard.ItemsPerColumn
		GameBoard.LinkCount = GameBoard.LinkCount + GameBoard.LinksPerColumn

		' Resizing to the new totals comes before any write, so every index from old count plus
		' one up to the new count exists.
		RenderQueue.ResizeLevels(GameBoard.FaceCount, GameBoard.ColumnCount, GameBoard.CellCount, GameBoard.ItemCount, GameBoard.LinkCount)

		If isRight Then
			index = faceCount + 1
			GameBoard.FaceStart(index) = columnCount + 1
			GameBoard.FaceEnd(index) = columnCount + 1
		End If
		If Not isRight Then
			index = faceCount
			GameBoard.FaceStart(index) = GameBoard.FaceStart(index)
			GameBoard.FaceEnd(index) = columnCount + 1
		End If

		index = columnCount + 1
		GameBoard.ColumnStyle(index) = GameBoard.TemplateColumnStyle
		GameBoard.ColumnBounds(index) = GameBoard.TemplateColumnBounds
		' With 3 cells per column and 6 existing cells, the new column owns cells 7 to 9.
		GameBoard.ColumnFirstCell(index) = cellCount + 1
		GameBoard.ColumnLastCell(index) = cellCount + GameBoard.CellsPerColumn

		index = cellCount + 1
		For k = 1 To GameBoard.CellsPerColumn
			GameBoard.CellKind(index) = GameBoard.TemplateCellKind(k)
			GameBoard.CellBounds(index) = GameBoard.TemplateCellBounds(k)
			' Template item ranges count from 1 within a column, so adding the old item total
			' moves them onto the new items; template items 1 to 2 with 10 existing items become
			' 11 to 12.
			GameBoard.CellFirstItem(index) = itemCount + GameBoard.TemplateCellFirstItem(k)
			GameBoard.CellLastItem(index) = itemCount + GameBoard.TemplateCellLastItem(k)
			index = index + 1
		Next

		index = itemCount + 1
		For k = 1 To GameBoard.ItemsPerColumn
			GameBoard.ItemKind(index) = GameBoard.TemplateItemKind(k)
			GameBoard.ItemX(index) = GameBoard.TemplateItemX(k)
			GameBoard.ItemY(index) = GameBoard.TemplateItemY(k)
			GameBoard.ItemWidth(index) = GameBoard.TemplateItemWidth(k)
			GameBoard.ItemHeight(index) = GameBoard.TemplateItemHeight(k)
			GameBoard.ItemBounds(index) = GameBoard.TemplateItemBounds(k)
			GameBoard.ItemFirstLink(index) = linkCount + GameBoard.TemplateItemFirstLink(k)
			GameBoard.ItemLastLink(index) = linkCount + GameBoard.TemplateItemLastLink(k)
			GameBoard.ItemText(index) = GameBoard.TemplateItemText(k)
			GameBoard.ItemColor(index) = GameBoard.TemplateItemColor(k)
			GameBoard.ItemValue(index) = GameBoard.TemplateItemValue(k)
			GameBoard.ItemState(index) = GameBoard.TemplateItemState(k)
			GameBoard.ItemFlag(index) = GameBoard.TemplateItemFlag(k)
			GameBoard.ItemGroup(index) = GameBoard.TemplateItemGroup(k)
			GameBoard.ItemTag(index) = GameBoard.TemplateItemTag(k)
			GameBoard.ItemOwner(index) = GameBoard.TemplateItemOwner(k)
			GameBoard.ItemVisible(index) = GameBoard.TemplateItemVisible(k)
			index = index + 1
		Next

		index = linkCount + 1
		For k = 1 To GameBoard.LinksPerColumn
			' Link endpoints are copied as they are, with no offset, unlike the item and link
			' ranges above.
			GameBoard.LinkFrom(index) = GameBoard.TemplateLinkFrom(k)
			GameBoard.LinkTo(index) = GameBoard.TemplateLinkTo(k)
			index = index + 1
		Next
	End Sub

	''' <summary>
	''' An iconKind of 1 shows a critical icon and 2 an exclamation icon; any other value leaves a
	''' plain box with only an OK button.
	''' </summary>
	Public Sub ShowMessage(ByVal iconKind As Integer, ByVal message As String)
		Dim i As Integer
		Dim weight As Single
		i = ScreenLayout.MessageCount
		weight = FloatDefaults.MessageWeight
		ScreenLayout.MessageCount = ScreenLayout.MessageCount + 1
		FloatDefaults.MessageWeight = weight + 1

		' This uses the values read before the increments, so a count of 4 and a weight of 2 give
		' an index of 6.
		PageIndexState.CurrentIndex = i + CInt(weight)
		Dim boxStyle As Microsoft.VisualBasic.MsgBoxStyle
		If iconKind = 1 Then
			boxStyle = Microsoft.VisualBasic.MsgBoxStyle.Critical
		End If
		If iconKind = 2 Then
			boxStyle = Microsoft.VisualBasic.MsgBoxStyle.Exclamation
		End If
		boxStyle = boxStyle Or Microsoft.VisualBasic.MsgBoxStyle.OkOnly Or Microsoft.VisualBasic.MsgBoxStyle.OkOnly Or Microsoft.VisualBasic.MsgBoxStyle.OkOnly

		MsgBox(message, boxStyle)

	End Sub

	Public Sub GetRenderMode(ByRef mode As Integer)
		Dim i As Integer
		Dim elapsed As Single
		i = RuntimeCounters.SessionCounter
		elapsed = ElapsedSeconds.Value
		RuntimeCounters.SessionCounter = RuntimeCounters.SessionCounter + 1
		ElapsedSeconds.Value = elapsed + 1
		LoadCounter.Count = i + CInt(elapsed)
		' Later checks overwrite earlier ones, so the highest-numbered enabled flag wins, and mode
		' keeps the caller's value when no flag is set.
		If RenderFlags.FirstMode Then mode = 1
		If SecondModeFlags.Enabled Then mode = 2
		If ThirdModeFlags.Enabled Then mode = 3
		If FourthModeFlags.Enabled Then mode = 4

	End Sub

	Public Sub AdvancePage()
		Dim i As Integer
		Dim scale As Single
		i = PageNumberState.PageNumber
		scale = GridSettings.GridScale
		PageNumberState.PageNumber = PageNumberState.PageNumber + 1

	End Sub

	Public Sub LoadFile(ByVal fileName As String, ByRef success As Boolean, ByRef resultText As String)
		Dim i As Integer
		Dim loadWeight As Single
		i = LoadCounter.Count
		loadWeight = LoadTiming.Weight
		LoadCounter.Count = LoadCounter.Count + 1
		LoadTiming.Weight = loadWeight + 1
		CallCounter.Total = i + CInt(loadWeight)
		Dim input As FileStream
		Dim reader As BinaryReader
		On Error GoTo error_handler
		' FileShare.Read lets other readers open the file while it is being read.
		input = New FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.Read)
		reader = New BinaryReader(input)

		' The whole file is passed as one range; a length too large for CInt raises an error that
		' goes to error_handler.
		TextFormatter.ProcessDataFromByteRange(input, reader, False, False, 0L, CInt(input.Length), 0L, 0, 0, 0, 0, 0, 2, success, resultText)

		reader.Close()
		input.Close()
		Exit Sub

error_exit:
		success = False
		resultText = ""
		Exit Sub

' Errors are ignored while closing, so a failed close cannot re-enter the handler before success
' is set to False.
error_resume_next:
		On Error Resume Next
		MediaTools.CloseReader(input, reader)
		GoTo error_exit

error_handler:
		LineBuffer.Report()
		Resume error_resume_next

	End Sub

	''' <summary>
	''' The screen is captured before the frame counter advances.
	''' </summary>
	Public Sub CaptureAndRefresh()
		Dim i As Integer
		i = DisplayConfig.CaptureCount
		DisplayConfig.CaptureCount = DisplayConfig.CaptureCount + 1
		MediaUtilities.CaptureScreen()
		MainWindowLauncher.IncrementFrame()
	End Sub

End Module
