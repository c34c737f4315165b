' Runs a symbol palette window with two grids: a scrollable grid of 13 columns by 10 rows of
' character codes, and a row of 21 recently used ones in 7 columns by 3 rows. Each grid is drawn
' into its own off-screen bitmap, which is copied to its panel on Paint. Load builds the panels,
' fills TargetSymbols from fixed ranges plus characters found in the current set's texts, sets up
' the scroll bar in rows, and draws both grids. Mouse moves set SelectedCell or
' SelectedOverlayCell and redraw. A mouse down inserts the hovered character into the player
' form's current page box and moves it to the front of RecentSymbols. RecentSymbols is the same
' array as CallCounter.RecentSymbols, so that order carries over to the next opening.
Option Strict Off
Option Explicit On
Friend Class MainForm3
	
	Friend Const BoardMargin As Integer = 3
	
	Friend Const MainBoardWidth As Integer = 350
	
	Friend Const OverlayColumnLineCount As Integer = 8
	
	Friend LoadFinished As Boolean = False
	
	''' <summary>
	''' Eight x positions of the overlay's vertical grid lines, one more than OverlayColumnCount, so
	''' each of the 7 columns has a line on both sides.
	''' </summary>
	Friend OverlayColumnLines(7) As Integer
	
	''' <summary>
	''' Drawing and hit rectangles of the 21 recent-symbol cells; index i pairs with
	''' RecentSymbols(i).
	''' </summary>
	Friend OverlayCellRects(OverlayCellCount - 1) As Rectangle
	
	Friend WithEvents OverlayBoard As CanvasPanel
	
	Friend Const MainBoardHeight As Integer = 271
	
	''' <summary>
	''' Character codes shown in the 130 main cells for the current scroll position, row by row;
	''' NoSymbol marks cells past the end of TargetSymbols.
	''' </summary>
	Friend SymbolCells(MainCellCount - 1) As Integer
	
	Friend Const LetterCount As Integer = 26
	
	Friend Const NoSymbol As Integer = -1
	
	Friend IsComplete As Boolean
	
	''' <summary>
	''' Recent symbols, most recent first; the same array object as CallCounter.RecentSymbols, so
	''' changes made in place persist there.
	''' </summary>
	Friend RecentSymbols() As Integer
	
	''' <summary>
	''' Four y positions bounding the overlay's three rows (21 cells over 7 columns).
	''' </summary>
	Friend OverlayRowLines(3) As Integer
	
	Friend FocusedItem As Control
	
	Friend Const OverlayHeight As Integer = 82
	
	Friend Const ScrollStep As Integer = 1
	
	Friend Const MainCellCount As Integer = 130
	
	''' <summary>
	''' Index of the main cell under the mouse, or NoCell; read by InsertBoardSymbol and highlighted
	''' by DrawSymbolGrid.
	''' </summary>
	Friend SelectedCell As Integer
	
	Friend OverlayGraphics As Graphics
	
	Friend HoveredControl As Control
	
	Friend Const FormPadding As Integer = 6
	
	Friend WithEvents MainBoard As CanvasPanel
	
	''' <summary>
	''' Every symbol the main grid can scroll through, in display order; built by
	''' GenerateSymbolSequence.
	''' </summary>
	Friend TargetSymbols() As Integer
	
	Friend SpaceLabel As String
	
	Friend Const ScrollBarWidth As Integer = 18
	
	Friend Const MainRowCount As Integer = 10
	
	Friend SymbolCellRects(MainCellCount - 1) As Rectangle
	
	Friend SelectedOverlayCell As Integer
	
	Friend Const OverlayRowLineCount As Integer = 4
	
	Friend Const NoCell As Integer = -1
	
	''' <summary>
	''' Fourteen x positions bounding the 13 main columns.
	''' </summary>
	Friend MainColumnLines(13) As Integer
	
	Friend Const OverlayColumnCount As Integer = 7
	
	Friend Const LabelTrim As Integer = 2
	
	Friend Const FirstRow As Integer = 0
	
	Friend Const CellSize As Integer = 24
	
	Friend Const MainColumnCount As Integer = 13
	
	Friend MainGraphics As Graphics
	
	''' <summary>
	''' Stays 0 until the first activation after loading completes, then becomes 1; it picks which
	''' branch OnFormActivated runs.
	''' </summary>
	Friend ActivationState As Integer = 0
	
	''' <summary>
	''' Eleven y positions bounding the 10 visible main rows.
	''' </summary>
	Friend MainRowLines(10) As Integer
	
	Friend OverlayBitmap As Bitmap
	
	Friend LoadStarted As Boolean = False
	
	Friend Const OverlayWidth As Integer = 176
	
	Friend Const OverlayCellCount As Integer = 21
	
	Friend MainBitmap As Bitmap
	
	
	''' <summary>
	''' Inserts the hovered recent symbol at the page box selection, replacing any selected text.
	''' Moving it to the front is skipped when it is already first, which saves a reorder and an
	''' overlay redraw. An empty cell, or a pointer outside every cell, inserts nothing. Focus then
	''' goes to the scroll bar.
	''' </summary>
	Friend Sub InsertOverlaySymbol(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles OverlayBoard.MouseDown
		
		Dim symbol As Integer
		
		If SelectedOverlayCell <> NoCell Then
			symbol = RecentSymbols(SelectedOverlayCell)
			If symbol <> NoSymbol Then
				If symbol <> RecentSymbols(0) Then
					MoveSymbolToFront(symbol)
					RedrawOverlay()
				End If
				FormRegistry.PlayerForm.PageBoxes(GameBoard.CurrentBoxIndex).SelectedText = ChrW(symbol)
			End If
		End If
		
		PageScrollBar.Select()
		
	End Sub
	
	''' <summary>
	''' Any click on the palette's controls or on the form returns focus to the player's current
	''' page box.
	''' </summary>
	Friend Sub OnControlClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Click, ConfirmButton.Click, CancelButton.Click, StatusLabel.Click, PageScrollBar.Click, OverlayBoard.Click, MainBoard.Click
		
		FormRegistry.PlayerForm.PageBoxes(GameBoard.CurrentBoxIndex).Select()
		
	End Sub
	
	''' <summary>
	''' Records the hovered control, then passes both the hover and the focus state to FocusAnimator
	''' before the frame and the hover feedback run.
	''' </summary>
	Friend Sub OnControlMouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles ConfirmButton.MouseEnter, CancelButton.MouseEnter, PageScrollBar.MouseEnter, OverlayBoard.MouseEnter, MainBoard.MouseEnter
		
		Dim enteredControl As System.Windows.Forms.Control
		
		enteredControl = sender
		
		HoveredControl = enteredControl
		
		FocusAnimator.Animate(3, enteredControl, HoveredControl, FocusedItem)
		
		MediaUtilities.ProcessFrame(False)
		
		HoverFeedback.Notify()
		
	End Sub
	
	''' <summary>
	''' Only copies the prepared bitmap; all drawing happens in RedrawMainBoard, and nothing is
	''' drawn before the first back buffer exists.
	''' </summary>
	Friend Sub OnBoardPaint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MainBoard.Paint
		
		If MainBitmap IsNot Nothing Then
			e.Graphics.DrawImage(CType(MainBitmap, Image), 0, 0)
		End If
		
	End Sub
	
	''' <summary>
	''' Both buttons delete from the page box. Either one removes a non-empty selection. Otherwise
	''' CancelButton removes the character before the caret, like Backspace, and ConfirmButton
	''' removes the one after it, like Delete. Guards make each do nothing at the start or end of
	''' the text. For example, with text "abc" and the caret at 1, CancelButton leaves "bc" and
	''' ConfirmButton leaves "ac".
	''' </summary>
	Friend Sub OnBackspaceClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ConfirmButton.Click, CancelButton.Click
		
		With FormRegistry.PlayerForm.PageBoxes(GameBoard.CurrentBoxIndex)
			If .SelectionLength <> 0 Then
				.SelectedText = ""
			Else
				If sender Is CancelButton AndAlso .SelectionStart > 0 Then
					.SelectionStart = .SelectionStart - 1
					.SelectionLength = 1
					.SelectedText = ""
				End If
				If sender Is ConfirmButton AndAlso .SelectionStart < .TextLength Then
					.SelectionStart = .SelectionStart
					.SelectionLength = 1
					.SelectedText = ""
				End If
			End If
		End With
		
		PageScrollBar.Select()
		
	End Sub
	
	''' <summary>
	''' Each hit rectangle is shifted one pixel up and left and made one pixel wider and taller. Its
	''' right and bottom edges stay put, so the grid line on a cell's top and left edge counts as
	''' part of that cell. The loop does not stop at a match, so the last matching index wins. The
	''' overlay is redrawn on every move.
	''' </summary>
	Friend Sub OnOverlayMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles OverlayBoard.MouseMove
		
		Dim hitRect, cellRect As Rectangle
		
		SelectedOverlayCell = NoCell
		For cellIndex As Integer = 0 To OverlayCellRects.Length - 1
			cellRect = OverlayCellRects(cellIndex)
			hitRect = New Rectangle(cellRect.Left - 1, cellRect.Top - 1, cellRect.Width + 1, cellRect.Height + 1)
			If hitRect.Contains(e.X, e.Y) Then SelectedOverlayCell = cellIndex
		Next 
		
		RedrawOverlay()
		
	End Sub
	
	''' <summary>
	''' FocusedItem is cleared before the animator runs, so it sees no focused control; the form
	''' layout is then reapplied.
	''' </summary>
	Friend Sub OnControlLostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles ConfirmButton.LostFocus, CancelButton.LostFocus, PageScrollBar.LostFocus, OverlayBoard.LostFocus, MainBoard.LostFocus
		
		Dim lostControl As Control
		
		lostControl = sender
		
		FocusedItem = Nothing
		FocusAnimator.Animate(2, lostControl, HoveredControl, FocusedItem)
		
		ResetFormLayout.Apply()
		
	End Sub
	
	''' <summary>
	''' The scroll bar's Value is the top visible row, so the cells are reloaded from TargetSymbols
	''' before the redraw.
	''' </summary>
	Friend Sub OnScrollBarScroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles PageScrollBar.Scroll
		
		RefreshVisibleSymbols()
		RedrawMainBoard()
		
	End Sub
	
	''' <summary>
	''' Scrolls by whole rows. A Delta of 120 with three scroll lines gives 120*3\120 = 3, times
	''' SmallChange 1, so the top row moves up three; a negative delta moves down. The result is
	''' clamped to Minimum and to Maximum - LargeChange + 1, the highest value the bar reaches by
	''' user action. Setting Value in code does not raise Scroll, so the reload and redraw happen
	''' here.
	''' </summary>
	Friend Sub OnBoardMouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MainBoard.MouseWheel
		
		Dim newValue, cellIndex As Integer
		
		With PageScrollBar
			newValue = .Value - (e.Delta * SystemInformation.MouseWheelScrollLines \ 120) * .SmallChange
			If newValue < .Minimum Then newValue = .Minimum
			If newValue > .Maximum - .LargeChange + 1 Then newValue = .Maximum - .LargeChange + 1
		End With
		
		PageScrollBar.Value = newValue
		
		SelectedCell = NoCell
		' Tests the cell under the pointer again after the scroll, using the exact cell rectangles
		' rather than the widened ones that the MouseMove handlers use.
		For cellIndex = 0 To SymbolCellRects.Length - 1
			If SymbolCellRects(cellIndex).Contains(e.X, e.Y) Then SelectedCell = cellIndex
		Next 
		
		RefreshVisibleSymbols()
		RedrawMainBoard()
		
	End Sub
	
	Friend Sub OnOverlayMouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles OverlayBoard.MouseLeave
		
		SelectedOverlayCell = NoCell
		RedrawOverlay()
		
	End Sub
	
	''' <summary>
	''' Clears the hover record before the animator runs, then updates the status display.
	''' </summary>
	Friend Sub OnControlMouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles ConfirmButton.MouseLeave, CancelButton.MouseLeave, PageScrollBar.MouseLeave, OverlayBoard.MouseLeave, MainBoard.MouseLeave
		
		Dim leftControl As Control
		
		leftControl = sender
		
		HoveredControl = Nothing
		FocusAnimator.Animate(4, leftControl, HoveredControl, FocusedItem)
		
		StatusDisplay.UpdateStatus()
		
	End Sub
	
	''' <summary>
	''' Works like InsertOverlaySymbol but for the main grid: SymbolCells holds the visible page, so
	''' SelectedCell yields the hovered character. Any symbol inserted from here is also recorded at
	''' the front of the recent row.
	''' </summary>
	Friend Sub InsertBoardSymbol(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MainBoard.MouseDown
		
		Dim symbol As Integer
		
		If SelectedCell <> NoCell Then
			symbol = SymbolCells(SelectedCell)
			If symbol <> NoSymbol Then
				If symbol <> RecentSymbols(0) Then
					MoveSymbolToFront(symbol)
					RedrawOverlay()
				End If
				FormRegistry.PlayerForm.PageBoxes(GameBoard.CurrentBoxIndex).SelectedText = ChrW(symbol)
			End If
		End If
		
		PageScrollBar.Select()
		
	End Sub
	
	''' <summary>
	''' Entering the form or any palette control also hands focus straight back to the page box.
	''' </summary>
	Friend Sub SelectOnMouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseEnter, ConfirmButton.MouseEnter, CancelButton.MouseEnter, StatusLabel.MouseEnter, PageScrollBar.MouseEnter, OverlayBoard.MouseEnter, MainBoard.MouseEnter
		
		FormRegistry.PlayerForm.PageBoxes(GameBoard.CurrentBoxIndex).Select()
		
	End Sub
	
	''' <summary>
	''' Uses the same widened hit test as the overlay; SelectedCell ends as the cell under the
	''' pointer or NoCell, and the board is redrawn.
	''' </summary>
	Friend Sub OnBoardMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MainBoard.MouseMove
		
		Dim hitRect, cellRect As Rectangle
		
		SelectedCell = NoCell
		For cellIndex As Integer = 0 To SymbolCellRects.Length - 1
			cellRect = SymbolCellRects(cellIndex)
			hitRect = New Rectangle(cellRect.Left - 1, cellRect.Top - 1, cellRect.Width + 1, cellRect.Height + 1)
			If hitRect.Contains(e.X, e.Y) Then SelectedCell = cellIndex
		Next 
		
		RedrawMainBoard()
		
	End Sub
	
	''' <summary>
	''' Records the focused control before the animator runs, then logs the form name and control
	''' name joined by a dash.
	''' </summary>
	Friend Sub OnControlGotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles ConfirmButton.GotFocus, CancelButton.GotFocus, PageScrollBar.GotFocus, OverlayBoard.GotFocus, MainBoard.GotFocus
		
		Dim focusedControl As Control
		
		focusedControl = sender
		
		FocusedItem = focusedControl
		FocusAnimator.Animate(1, focusedControl, HoveredControl, FocusedItem)
		
		MediaUtilities.ProcessFrame(False)
		
		ActivityLog.Record(Me.Name & "-" & focusedControl.Name)
		
	End Sub
	
	Friend Sub ClearStatusOnLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles ConfirmButton.MouseLeave, CancelButton.MouseLeave, PageScrollBar.MouseLeave, OverlayBoard.MouseLeave, MainBoard.MouseLeave
		
		ShowStatusMessage()
		
	End Sub
	
	Friend Sub UpdateImageOnMouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles ConfirmButton.MouseEnter, CancelButton.MouseEnter, PageScrollBar.MouseEnter, OverlayBoard.MouseEnter, MainBoard.MouseEnter
		
		UpdateControlImage(sender)
		
	End Sub
	
	Friend Sub OnBoardMouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles MainBoard.MouseLeave
		
		SelectedCell = NoCell
		RedrawMainBoard()
		
	End Sub
	
	''' <summary>
	''' Copies the overlay's back buffer; nothing is drawn until RedrawOverlay has created it.
	''' </summary>
	Friend Sub OnBoardPaintImage(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles OverlayBoard.Paint
		
		If OverlayBitmap IsNot Nothing Then
			e.Graphics.DrawImage(CType(OverlayBitmap, Image), 0, 0)
		End If
		
	End Sub
	
	''' <summary>
	''' Draws focus and hover marks for controls placed directly on the form.
	''' </summary>
	Friend Sub OnFormPaint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
		
		DrawFocusMarks(e.Graphics, sender)
		
	End Sub
	
	''' <summary>
	''' Centres MainBoard horizontally in the form. The scroll bar is placed inside the board's
	''' right edge, inset 3 pixels from the top, right and bottom.
	''' </summary>
	Friend Sub LayoutBoard()
		
		MainBoard.Left = (Me.ClientRectangle.Width - MainBoard.Width) \ 2
		
		PageScrollBar.Height = MainBoard.ClientRectangle.Height - 3 - 3
		
		Dim boardRect As Rectangle = MainBoard.ClientRectangle
		With PageScrollBar
			.Bounds = New Rectangle(boardRect.Right - 3 - ScrollBarWidth, 3, ScrollBarWidth, boardRect.Height - 3 - 3)
			.Visible = True
		End With
		
	End Sub
	
	''' <summary>
	''' Fills SymbolCells with one page. It starts at Value * 13, the first symbol of the top
	''' visible row, takes 130 consecutive entries and pads with NoSymbol past the end. For example,
	''' Value 2 puts TargetSymbols(26) in cell 0; with 140 symbols, cells 114 to 129 stay empty.
	''' </summary>
	Friend Sub RefreshVisibleSymbols()
		
		Dim symbolIndex, lastIndex As Integer
		
		lastIndex = TargetSymbols.Length - 1
		symbolIndex = PageScrollBar.Value * MainColumnCount
		For cellIndex As Integer = 0 To MainCellCount - 1
			If symbolIndex <= lastIndex Then
				SymbolCells(cellIndex) = TargetSymbols(symbolIndex)
			Else
				SymbolCells(cellIndex) = NoSymbol
			End If
			symbolIndex += 1
		Next 
		
	End Sub
	
	''' <summary>
	''' Creates the overlay back buffer on first use and redraws it completely. Invalidate followed
	''' by Update repaints the panel before this method returns.
	''' </summary>
	Friend Sub RedrawOverlay()
		
		If OverlayGraphics Is Nothing Then
			CreateBackBuffers(2, OverlayBitmap, OverlayGraphics)
		End If
		
		DrawSymbolGrid(OverlayBoard, OverlayGraphics, OverlayRowLines, OverlayColumnLines, OverlayCellRects, RecentSymbols, SelectedOverlayCell)
		
		OverlayBoard.Invalidate()
		OverlayBoard.Update()
		
	End Sub
	
	''' <summary>
	''' Back buffers are released only after InitializeDialog has set IsComplete.
	''' </summary>
	Friend Sub OnFormClosing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
		
		If IsComplete Then
			FinishSession()
		End If
		
	End Sub
	
	''' <summary>
	''' Puts a CanvasPanel where SymbolPanel was, lined up with MainBoard.Left, so LayoutBoard must
	''' have placed MainBoard first. The panel takes SymbolPanel's tab index and is hidden while it
	''' is parented and sized. SymbolPanel is then disposed and set to Nothing, so this runs once
	''' per form.
	''' </summary>
	Friend Sub CreateOverlayBoard()
		
		OverlayBoard = New CanvasPanel(15, False, False)
		
		With OverlayBoard
			
			.Visible = False
			
			.Parent = Me
			
			.BorderStyle = System.Windows.Forms.BorderStyle.None
			
			.Bounds = New Rectangle(MainBoard.Left, SymbolPanel.Top, OverlayWidth, OverlayHeight)
			
			.TabIndex = SymbolPanel.TabIndex
			
			.Visible = True
			
		End With
		
		PageScrollBar.Parent = MainBoard
		
		PageScrollBar.TabStop = True
		
		SymbolPanel.Dispose()
		SymbolPanel = Nothing
		
	End Sub
	
	''' <summary>
	''' Scroll values count rows. rowCount is Length \ 13 + 1, and maxRow is the last top row that
	''' still shows a full 10-row page, but never below 0. LargeChange is 9 rows, capped at the
	''' number of possible top rows. Maximum is set to maxRow + LargeChange - 1, so the reachable
	''' top, Maximum - LargeChange + 1, is exactly maxRow. For example, 200 symbols give 16 rows,
	''' maxRow 6, LargeChange 7 and Maximum 12. With fewer than 130 symbols everything is 0 and the
	''' bar cannot move.
	''' </summary>
	Friend Sub ConfigureScrollBar()
		
		Dim rowCount As Integer = TargetSymbols.Length \ MainColumnCount + 1
		Dim minRow, maxRow As Integer
		Dim smallStep, largeStep As Integer
		
		minRow = FirstRow
		maxRow = rowCount - MainRowCount
		If maxRow < minRow Then maxRow = minRow
		smallStep = ScrollStep
		largeStep = 9
		If largeStep > maxRow - minRow + 1 Then largeStep = maxRow - minRow + 1
		
		With PageScrollBar
			.Minimum = minRow
			.Maximum = maxRow + largeStep - 1
			.SmallChange = smallStep
			.LargeChange = largeStep
			.Value = .Minimum
		End With
		
	End Sub
	
	Friend Sub OnFormMouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseLeave
		
		ShowStatusMessage()
		
	End Sub
	
	''' <summary>
	''' Uses the same lazy buffer creation and immediate repaint as RedrawOverlay, here for the main
	''' grid and the current page in SymbolCells.
	''' </summary>
	Friend Sub RedrawMainBoard()
		
		If MainGraphics Is Nothing Then
			CreateBackBuffers(1, MainBitmap, MainGraphics)
		End If
		
		DrawSymbolGrid(MainBoard, MainGraphics, MainRowLines, MainColumnLines, SymbolCellRects, SymbolCells, SelectedCell)
		
		MainBoard.Invalidate()
		MainBoard.Update()
		
	End Sub
	
	''' <summary>
	''' Creates a bitmap matching the screen resolution of the chosen panel. Kind 1 is MainBoard
	''' minus ScrollBarWidth, and kind 2 is the whole OverlayBoard. The results come back through
	''' the ByRef arguments, which callers pass as their own fields.
	''' </summary>
	Friend Sub CreateBackBuffers(ByVal bufferKind As Integer, ByRef targetBitmap As Bitmap, ByRef targetGraphics As Graphics)
		
		Select Case bufferKind
			
			Case 1
				With MainBoard
					Using screen As Graphics = .CreateGraphics
						targetBitmap = New Bitmap(.ClientRectangle.Width - ScrollBarWidth, .ClientRectangle.Height, screen)
					End Using
				End With
				
			Case 2
				With OverlayBoard
					Using screen As Graphics = .CreateGraphics
						targetBitmap = New Bitmap(.ClientRectangle.Width, .ClientRectangle.Height, screen)
					End Using
				End With
				
		End Select
		
		targetGraphics = Graphics.FromImage(targetBitmap)
		' Settings for fast, pixel-exact drawing: no antialiasing, nearest-neighbour scaling and
		' no half-pixel offset.
		With targetGraphics
			.CompositingMode = System.Drawing.Drawing2D.CompositingMode.SourceOver
			.CompositingQuality = System.Drawing.Drawing2D.CompositingQuality.HighSpeed
			.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.NearestNeighbor
			.PageUnit = System.Drawing.GraphicsUnit.Display
			.PixelOffsetMode = System.Drawing.Drawing2D.PixelOffsetMode.None
			.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.None
		End With
		
	End Sub
	
	Friend Sub FinishSession()
		
		ReleaseBackBuffers(1)
		ReleaseBackBuffers(2)
		
	End Sub
	
	''' <summary>
	''' Removes every copy of symbol by shifting the tail left over it; a copy in the last slot
	''' becomes NoSymbol instead. It then shifts everything right by one, dropping the last entry,
	''' and writes symbol at index 0, so the length is unchanged. Array.Copy handles overlapping
	''' ranges within one array. For example, [a,b,c,d] with c gives [a,b,d,d], then [a,a,b,d], then
	''' [c,a,b,d]; a new x gives [x,a,b,c].
	''' </summary>
	Friend Sub MoveSymbolToFront(ByVal symbol As Integer)
		
		Dim symbolCount, foundIndex As Integer
		
		symbolCount = RecentSymbols.Length
		
		While True
			
			foundIndex = Array.IndexOf(RecentSymbols, symbol, 0)
			
			If foundIndex = GameBoard.NotFound Then Exit While
			
			If foundIndex < symbolCount - 1 Then Array.Copy(RecentSymbols, foundIndex + 1, RecentSymbols, foundIndex, symbolCount - (foundIndex + 1))
			If foundIndex = symbolCount - 1 Then RecentSymbols(foundIndex) = NoSymbol
			
		End While
		
		Dim lastIndex As Integer = RecentSymbols.Length - 1
		Array.Copy(RecentSymbols, 0, RecentSymbols, 1, lastIndex)
		RecentSymbols(0) = symbol
		
	End Sub
	
	''' <summary>
	''' Replaces ContentPanel with a fixed-size CanvasPanel at the same place and tab index. The
	''' board becomes the scroll bar's parent, so the bar's bounds are relative to the board, and
	''' the placeholder is disposed.
	''' </summary>
	Friend Sub CreateMainBoard()
		
		MainBoard = New CanvasPanel(14, False, False)
		
		With MainBoard
			
			.Visible = False
			
			.Parent = Me
			
			.BorderStyle = System.Windows.Forms.BorderStyle.None
			
			.Bounds = New Rectangle(ContentPanel.Left, ContentPanel.Top, MainBoardWidth, MainBoardHeight)
			
			.TabIndex = ContentPanel.TabIndex
			
			.Visible = True
			
		End With
		
		PageScrollBar.Parent = MainBoard
		
		PageScrollBar.TabStop = True
		
		ContentPanel.Dispose()
		ContentPanel = Nothing
		
	End Sub
	
	''' <summary>
	''' Disposes each Graphics before its bitmap and clears the fields, so later redraws recreate
	''' the buffers lazily. Fields that are already Nothing are skipped, so a second call does
	''' nothing.
	''' </summary>
	Friend Sub ReleaseBackBuffers(ByVal bufferKind As Integer)
		
		If bufferKind = 1 Then
			If MainGraphics IsNot Nothing Then
				MainGraphics.Dispose()
				MainGraphics = Nothing
			End If
			If MainBitmap IsNot Nothing Then
				MainBitmap.Dispose()
				MainBitmap = Nothing
			End If
		End If
		
		If bufferKind = 2 Then
			If OverlayGraphics IsNot Nothing Then
				OverlayGraphics.Dispose()
				OverlayGraphics = Nothing
			End If
			If OverlayBitmap IsNot Nothing Then
				OverlayBitmap.Dispose()
				OverlayBitmap = Nothing
			End If
		End If
		
	End Sub
	
	''' <summary>
	''' The first time the palette opens, the recent symbols are an empty row of 21 cells, kept in
	''' CallCounter.RecentSymbols for the next opening.
	''' </summary>
	Friend Sub EnsureRecentSymbols()
		
		If RecentSymbols Is Nothing Then
			RecentSymbols = New Integer(OverlayCellCount - 1) {}
			For cellIndex As Integer = 0 To OverlayCellCount - 1
				RecentSymbols(cellIndex) = NoSymbol
			Next 
			CallCounter.RecentSymbols = RecentSymbols
		End If
		
	End Sub
	
	''' <summary>
	''' Each control has an even image number, and the next number is used when the control is
	''' disabled; a disabled OverlayBoard, for example, gets 5. Any other control keeps 0, or 1 when
	''' disabled.
	''' </summary>
	Friend Sub UpdateControlImage(ByVal target As System.Windows.Forms.Control)
		
		Dim imageIndex As Integer
		
		If target Is MainBoard Then
			imageIndex = 0
		ElseIf target Is PageScrollBar Then
			imageIndex = 2
		ElseIf target Is OverlayBoard Then
			imageIndex = 4
		ElseIf target Is CancelButton Then
			imageIndex = 6
		ElseIf target Is ConfirmButton Then
			imageIndex = 8
		End If
		
		If Not target.Enabled Then
			imageIndex += 1
		End If
		
		SkinManager.Current.ApplyImage(target, 1, False, 51, imageIndex)
		
	End Sub
	
	''' <summary>
	''' Paints a whole grid into target: a white background, grey lines at the given row and column
	''' positions, then each non-empty cell's character centred in its rectangle. symbols must have
	''' at least as many entries as cellRects. The selected cell, if there is one and it is not
	''' empty, is drawn again white on black.
	''' </summary>
	Friend Sub DrawSymbolGrid(ByVal board As CanvasPanel, ByRef target As Graphics, ByVal rowLines() As Integer, ByVal columnLines() As Integer, ByVal cellRects() As Rectangle, ByVal symbols() As Integer, ByVal selectedIndex As Integer)
		
		Dim symbolFont, smallFont As Font
		Dim textFormat As StringFormat
		Dim textBrush As SolidBrush
		Dim area As Rectangle
		Dim index, lineY, lineX As Integer
		
		area = board.ClientRectangle
		' For the main board, the background and the horizontal lines span only 325 pixels, not
		' the full client width.
		If board Is MainBoard Then area.Width = 325
		
		target.FillRectangle(Brushes.White, area)
		
		Dim linePen As New System.Drawing.Pen(System.Drawing.Color.FromArgb(255, 192, 192, 192))
		For index = 0 To rowLines.Length - 1
			lineY = rowLines(index)
			target.DrawLine(linePen, 0, lineY, area.Width, lineY)
		Next 
		For index = 0 To columnLines.Length - 1
			lineX = columnLines(index)
			target.DrawLine(linePen, lineX, 0, lineX, area.Height)
		Next 
		
		linePen.Dispose()
		linePen = Nothing
		
		symbolFont = New System.Drawing.Font("Arial", 16, FontStyle.Regular)
		smallFont = New System.Drawing.Font("Arial", 7, FontStyle.Regular)
		
		textBrush = New System.Drawing.SolidBrush(System.Drawing.Color.FromArgb(255, 0, 0, 0))
		
		textFormat = New System.Drawing.StringFormat
		
		With textFormat
			.Alignment = StringAlignment.Center
			.LineAlignment = StringAlignment.Center
			.Trimming = StringTrimming.EllipsisCharacter
		End With
		
		For index = 0 To cellRects.Length - 1
			If symbols(index) = NoSymbol Then
				' Empty cells (recent symbols not used yet, cells past the list) stay blank.
			ElseIf symbols(index) <> 32 Then
				
				PageRegionPrinter.DrawTextBlock(target, ChrW(symbols(index)), symbolFont, textBrush, CType(cellRects(index), System.Drawing.RectangleF), textFormat)
				
			Else
				
				PageRegionPrinter.DrawTextBlock(target, SpaceLabel, smallFont, textBrush, CType(cellRects(index), System.Drawing.RectangleF), textFormat)
				
			End If
		Next 
		
		textBrush.Dispose()
		textBrush = Nothing
		textFormat.Dispose()
		textFormat = Nothing
		
		' The highlight is drawn last so that it covers the normal rendering of that cell.
		index = selectedIndex
		If index <> NoCell Then
			If symbols(index) <> NoSymbol Then
				
				target.FillRectangle(Brushes.Black, cellRects(index))
				
				textBrush = New System.Drawing.SolidBrush(System.Drawing.Color.FromArgb(255, 255, 255, 255))
				
				textFormat = New System.Drawing.StringFormat
				
				With textFormat
					.Alignment = StringAlignment.Center
					.LineAlignment = StringAlignment.Center
					.Trimming = StringTrimming.EllipsisCharacter
				End With
				
				If symbols(index) <> 32 Then
					PageRegionPrinter.DrawTextBlock(target, ChrW(symbols(index)), symbolFont, textBrush, CType(cellRects(index), System.Drawing.RectangleF), textFormat)
				Else
					PageRegionPrinter.DrawTextBlock(target, SpaceLabel, smallFont, textBrush, CType(cellRects(index), System.Drawing.RectangleF), textFormat)
				End If
				textBrush.Dispose()
				textFormat.Dispose()
			End If
		End If
		
		symbolFont.Dispose()
		symbolFont = Nothing
		smallFont.Dispose()
		
	End Sub
	
	''' <summary>
	''' Places the window so its right edge is 4 pixels left of the player form's ViewHost and its
	''' top is 5 pixels above it, then keeps it on screen. The order matters: RecentSymbols must
	''' exist before RedrawOverlay reads it. TargetSymbols must also be built before
	''' ConfigureScrollBar sizes the bar, and that sets Value before RefreshVisibleSymbols uses it.
	''' IsComplete is set last.
	''' </summary>
	Friend Sub InitializeDialog()
		
		Me.BackColor = ThemeColors.Background
		
		StatusLabel.Left = MainBoard.Left
		StatusLabel.Height = StatusLabel.Height - 2
		' The label shrinks by two pixels and moves up by one.
		StatusLabel.Top = StatusLabel.Top - 3 + 2
		
		DialogBounds.SymbolWindow.Location = FormRegistry.PlayerForm.PointToScreen(New Point(FormRegistry.PlayerForm.ViewHost.Left - 4 - Me.Width, FormRegistry.PlayerForm.ViewHost.Top - 4 - 1))
		
		ScreenFitter.FitToScreen(2, 4, Me, DialogBounds.SymbolWindow)
		
		LayoutMainGrid()
		LayoutOverlayGrid()
		
		SelectedCell = NoCell
		SelectedOverlayCell = NoCell
		
		EnsureRecentSymbols()
		RedrawOverlay()
		GenerateSymbolSequence()
		ConfigureScrollBar()
		RefreshVisibleSymbols()
		RedrawMainBoard()
		
		IsComplete = True
		
	End Sub
	
	''' <summary>
	''' Activations before LoadFinished only touch the activity monitor. The first one after loading
	''' comes from PreparePalette; it enables the form unless the board is locked, clears the wait
	''' cursor set in OnFormLoad, focuses the scroll bar and moves to the saved location. Later
	''' activations return focus to the page box unless the pointer is inside the palette's client
	''' area.
	''' </summary>
	Friend Sub OnFormActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
		
		ActivityMonitor.Touch()
		
		If LoadFinished Then
			If ActivationState = 0 Then
				ActivationState = 1
				Me.Enabled = Not GameBoard.IsLocked
				System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
				PageScrollBar.Select()
				
				Me.DesktopLocation = DialogBounds.SymbolWindow.Location
				
			Else
				If Not Me.ClientRectangle.Contains(Me.PointToClient(System.Windows.Forms.Cursor.Position)) Then
					FormRegistry.PlayerForm.PageBoxes(GameBoard.CurrentBoxIndex).Select()
				End If
			End If
		End If
		
	End Sub
	
	Friend Sub ShowStatusMessage()
		
		SkinManager.Current.ResetStatus()
		
	End Sub
	
	''' <summary>
	''' The form stays disabled with a wait cursor until the first branch of OnFormActivated enables
	''' it again.
	''' </summary>
	Friend Sub OnFormLoad(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
		
		Me.Enabled = False
		
		System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
		
		LoadStarted = True
		
		LanguageHolder.Language.LocalizeWindow(Me)
		
		PreparePalette()
		
	End Sub
	
	''' <summary>
	''' What Load does after the language step: the two grids, the symbol list and the first
	''' activation.
	''' </summary>
	Friend Sub PreparePalette()
		
		CreateMainBoard()
		
		LayoutBoard()
		
		' Must follow LayoutBoard, because the overlay takes its left edge from MainBoard.Left.
		CreateOverlayBoard()
		
		' If this is Nothing, EnsureRecentSymbols creates an empty row and stores it back.
		RecentSymbols = CallCounter.RecentSymbols
		
		InitializeDialog()
		
		LoadFinished = True
		
		' LoadFinished must already be True, or this call does nothing beyond touching the
		' activity monitor.
		OnFormActivated(Nothing, New System.EventArgs)
		
	End Sub
	
	''' <summary>
	''' Updates the image of the first visible child, in collection order, whose bounds contain the
	''' point, and returns. The status is reset only when no child is hit.
	''' </summary>
	Friend Sub HitTestControls(ByVal controlSet As System.Windows.Forms.Control.ControlCollection, ByVal x As Integer, ByVal y As Integer)
		
		Dim child As System.Windows.Forms.Control
		
		For Each child In controlSet
			
			If child.Visible Then
				If child.Bounds.Contains(x, y) Then UpdateControlImage(child) : Exit Sub
			End If
		Next child
		
		ShowStatusMessage()
		
	End Sub
	
	''' <summary>
	''' Builds TargetSymbols from the capital and small letters, the digits 1 to 9 and extraChars,
	''' which begins with 0. Then it takes each character of the current set's texts, in ItemOrder,
	''' that is not yet listed. For it, it adds the unused codes among five consecutive ones
	''' starting 0 to 2 below it at random, so the character itself is included unless clamping
	''' moves the run. For example, code 1000 with offset 2 adds 998 to 1002, minus any already
	''' present.
	''' </summary>
	Friend Sub GenerateSymbolSequence()
		
		Dim itemText As String
		Dim extraChars As String
		Dim lastFilled As Integer
		Dim charCode As Integer
		Dim itemIndex As Integer
		Dim itemNumber As Integer
		Dim position, code, offset, startCode, candidate As Integer
		
		' Room for 2000 entries, grown by 2000 more whenever a lesson's runs fill it.
		ReDim TargetSymbols(1999)
		
		lastFilled = -1
		' Codes 65 to 90 and 97 to 122 are the ASCII capital and small letters; 49 to 57 are the
		' digits 1 to 9.
		For charCode = 65 To 90
			lastFilled = lastFilled + 1
			TargetSymbols(lastFilled) = charCode
		Next charCode
		
		For charCode = 97 To 122
			lastFilled = lastFilled + 1
			TargetSymbols(lastFilled) = charCode
		Next charCode
		
		For charCode = 49 To 57
			lastFilled = lastFilled + 1
			TargetSymbols(lastFilled) = charCode
		Next charCode
		
		extraChars = "0 '"",;:.!+−×⋅/÷%°()[]{}±=≠<>≤≥∀|∊∉∃∄∞∧∨∩∪"
		For position = 0 To extraChars.Length - 1
			lastFilled = lastFilled + 1
			TargetSymbols(lastFilled) = AscW(extraChars.Substring(position, 1))
		Next position
		
		For itemNumber = 1 To GameBoard.ItemCount
			
			itemIndex = GameBoard.ItemOrder(itemNumber)
			
			itemText = ContentLibrary.Sets(GameBoard.CurrentSetIndex).Texts(itemIndex)
			
			FormRegistry.PlayerForm.OnKeyPress(2, itemText)
			
			For position = 0 To itemText.Length - 1
				
				code = AscW(itemText.Substring(position, 1))
				
				If Array.IndexOf(TargetSymbols, code) = GameBoard.NotFound Then
					
					offset = SharedRandom.Generator.Next(0, 3)
					startCode = code - offset
					' Clamping the start to 5..65530 keeps each run inside 5..65534.
					If startCode < 5 Then startCode = 5
					If startCode > 65530 Then startCode = 65530
					
					For candidate = startCode To startCode + 5 - 1
						If Array.IndexOf(TargetSymbols, candidate) = GameBoard.NotFound Then
							' Grows the array before writing once the last slot is filled.
							If lastFilled = UBound(TargetSymbols) Then RegionState.ResizeArray(TargetSymbols, lastFilled + 2000)
							lastFilled = lastFilled + 1
							TargetSymbols(lastFilled) = candidate
						End If
					Next 
					
				End If
				
			Next 
			
		Next 
		
		RegionState.ResizeArray(TargetSymbols, lastFilled)
		
	End Sub
	
	''' <summary>
	''' Marks are drawn only for controls whose Parent is host, the surface being painted: the focus
	''' mark first, then the hover mark.
	''' </summary>
	Friend Sub DrawFocusMarks(ByVal target As System.Drawing.Graphics, ByVal host As System.Windows.Forms.Control)
		
		If FocusedItem IsNot Nothing AndAlso FocusedItem.Parent Is host Then
			HighlightPainter.Draw(1, target, FocusedItem, FocusedItem)
		End If
		
		If HoveredControl IsNot Nothing AndAlso HoveredControl.Parent Is host Then
			HighlightPainter.Draw(2, target, HoveredControl, FocusedItem)
		End If
		
	End Sub
End Class
