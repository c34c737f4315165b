Option Strict Off
Option Explicit On

Partial Friend Class AudioPlayerForm
	Inherits System.Windows.Forms.Form
	
	'====TASTIERA
	Friend Sub HandleKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
		Dim keyCode As System.Windows.Forms.Keys
		Dim isNavigationKey As Boolean
		Dim filterMode As Integer
		
		If IsInputBlocked() Then Exit Sub
		KeyboardState.AnyKeyDown = True
		
		If Not RegionPainter.IsPainting Then
			
			'VERIFICA TASTI DI NAVIGAZIONE
			keyCode = e.KeyCode
			isNavigationKey = False
			Select Case keyCode
				Case System.Windows.Forms.Keys.Up, System.Windows.Forms.Keys.Down, System.Windows.Forms.Keys.Left, System.Windows.Forms.Keys.Right, System.Windows.Forms.Keys.PageUp, System.Windows.Forms.Keys.PageDown, System.Windows.Forms.Keys.Home, System.Windows.Forms.Keys.End
					isNavigationKey = True
			End Select
			
			If Not LearnMode.IsActive AndAlso Not AcquireMode.IsActive AndAlso Not QuickMode.IsActive Then
				' The program-wide keys come first, as in the other windows; a key they use goes no further.
				Session.Shortcuts.HandleKeyDown(e)
				If e.Handled Then Exit Sub
				
				If MenuState.Level = 1 OrElse MenuState.Level = 2 Then
					
					'----
					If keyCode = System.Windows.Forms.Keys.Up AndAlso ColorPalette.Options(35) Then
						ListNavigator.MoveUp()
						e.Handled = True
						Exit Sub
					End If
					
					'----
					If keyCode = System.Windows.Forms.Keys.Left AndAlso ColorPalette.Options(25) Then
						ShadingHelpers.ResetPanelScroll()
						e.Handled = True
						Exit Sub
					End If
					
					'----
					If keyCode = System.Windows.Forms.Keys.Right AndAlso ColorPalette.Options(ForwardOptionIndex) Then
						PageNavigator.MoveNext()
						e.Handled = True
						Exit Sub
					End If
					
				End If
				
				If MenuState.Level = 3 Then
					
					'----
					If keyCode = System.Windows.Forms.Keys.Up AndAlso ColorPalette.Options(37) Then
						GridNavigator.MoveUp()
						e.Handled = True
						Exit Sub
					End If
					
					'----
					If keyCode = System.Windows.Forms.Keys.Left AndAlso ColorPalette.Options(25) Then
						ShadingHelpers.ResetPanelScroll()
						e.Handled = True
						Exit Sub
					End If
					
					'----
					If keyCode = System.Windows.Forms.Keys.Right AndAlso ColorPalette.Options(ForwardOptionIndex) Then
						PageNavigator.MoveNext()
						e.Handled = True
						Exit Sub
					End If
					
				End If
				
				'MENU PRINCIPALE
				If MenuState.Level = 2 Then
					
					'INVIO
					If FocusedControl Is MenuButton1 Then
						If keyCode = System.Windows.Forms.Keys.Return Then
							MenuButton1.PerformClick()
							e.Handled = True
						End If
					End If
					
					'INVIO
					If FocusedControl Is MenuButton2 Then
						If keyCode = System.Windows.Forms.Keys.Return Then
							MenuButton2.PerformClick()
							e.Handled = True
						End If
					End If
					
				End If
				
				If MenuState.Level = 3 Then
					
					'INVIO
					If FocusedControl Is ModeButton1 Then
						If keyCode = System.Windows.Forms.Keys.Return Then
							ModeButton1.PerformClick()
							e.Handled = True
						End If
					End If
					
					'INVIO
					If FocusedControl Is ModeButton2 Then
						If keyCode = System.Windows.Forms.Keys.Return Then
							ModeButton2.PerformClick()
							e.Handled = True
						End If
					End If
					
					'INVIO
					If FocusedControl Is ModeButton3 Then
						If keyCode = System.Windows.Forms.Keys.Return Then
							ModeButton3.PerformClick()
							e.Handled = True
						End If
					End If
					
				End If
				
			End If
			
			'IN MODALITA APPRENDI
			If LearnMode.IsActive Then
				
				'IN PAUSA
				If ColorPalette.Options(55) AndAlso GameBoard.IsPaused Then Exit Sub
				
				If isNavigationKey Then
					HandleLearnKey(keyCode)
					e.Handled = True
				End If
				
				'PREMUTO INVIO
				If keyCode = System.Windows.Forms.Keys.Return Then
					ConfirmLearnStep()
					e.Handled = True
				End If
				
				'PREMUTO B PER SKIP COMANDO
				If e.KeyCode = System.Windows.Forms.Keys.B Then
					If PlayerHost.Current IsNot Nothing Then PlayerHost.Current.Skip()
				End If
				
			End If
			
			'IN MODALITA ACQUISISCI
			If AcquireMode.IsActive Then
				
				'IN PAUSA
				If ColorPalette.Options(55) AndAlso GameBoard.IsPaused Then Exit Sub
				
				If FocusedControl Is InputBox Then
					If isNavigationKey Then
						
						If FontSettings.Enabled Then
							HandleInputKey(keyCode)
							e.Handled = True
						End If
						
						If EditState.IsEditing Then
							If RenderFlags.UseCursor Then
								HandleInputKey(keyCode)
								e.Handled = True
							End If
							If GridMode.IsActive Then
								HandleInputKey(keyCode)
								e.Handled = True
							End If
							If CursorMode.IsActive Then
								MoveCursorByKey(keyCode, e.Shift, e.Control)
								e.Handled = True
							End If
						End If
						
						If SimpleInput.IsActive Then
							HandleInputKey(keyCode)
							e.Handled = True
						End If
						
					End If
				End If
				
				'INVIO
				If FocusedControl Is InputBox Then
					If keyCode = System.Windows.Forms.Keys.Return Then
						
						If FontSettings.Enabled Then
							AdvanceStep(-1)
						End If
						
						If EditState.IsEditing Then
							If RenderFlags.UseCursor Then
								ResetState()
								e.Handled = True
							End If
							If GridMode.IsActive Then
								ShowCurrentPage(True)
								e.Handled = True
							End If
							If CursorMode.IsActive Then
								CommitEntry()
								e.Handled = True
							End If
						End If
						
					End If
				End If
				
				'INVIO
				If FocusedControl Is ActionButton1 Then
					If keyCode = System.Windows.Forms.Keys.Return Then
						ActionButton1.PerformClick()
						e.Handled = True
					End If
				End If
				
				'INVIO
				If FocusedControl Is ActionButton2 Then
					If keyCode = System.Windows.Forms.Keys.Return Then
						ActionButton2.PerformClick()
						e.Handled = True
					End If
				End If
				
				'INVIO
				If FocusedControl Is ActionButton3 Then
					If keyCode = System.Windows.Forms.Keys.Return Then
						ActionButton3.PerformClick()
						e.Handled = True
					End If
				End If
				
				'PREMUTO B PER SKIP COMANDO
				If e.KeyCode = System.Windows.Forms.Keys.B Then
					If PlayerHost.Current IsNot Nothing Then PlayerHost.Current.Skip()
				End If
				
			End If
			
			'IN MODALITA APPRENDIMENTO VELOCE
			If QuickMode.IsActive Then
				
				'IN PAUSA
				If ColorPalette.Options(55) AndAlso GameBoard.IsPaused Then Exit Sub
				
				If GameBoard.FilledCount = GameBoard.ItemCount Then
					e.Handled = True : Exit Sub
				End If
				
				filterMode = GameBoard.FilterMode
				
				If isNavigationKey Then
					
					If filterMode = 1 Then
						HandleQuickKey(keyCode)
						e.Handled = True
					End If
					
					If filterMode = 2 Then
						HandleQuickKey(keyCode)
						e.Handled = True
					End If
					
					If filterMode = 4 Then
						MoveCursorByKey(keyCode, e.Shift, e.Control)
						e.Handled = True
					End If
					
				End If
				
				'INVIO
				If keyCode = System.Windows.Forms.Keys.Return Then
					AdvanceStep(1)
					e.Handled = True
				End If
				
			End If
			
		End If
	End Sub
	
	Friend Sub DrawBoard(ByVal g As System.Drawing.Graphics)
		Dim elapsed As Integer
		
		If AcquireMode.IsActive OrElse ReviewMode.IsActive OrElse QuickMode.IsActive Then
			
			If QuickMode.IsActive AndAlso GameBoard.Phase = 2 Then Exit Sub
			
			elapsed = CInt(GameBoard.CurrentPosition - GameBoard.StartPosition)
			CanvasHelpers.DrawProgressBar(2, elapsed, StateMap.MaxValue, PaintPanel, g)
			PaintPanel.Update()
			
		End If
	End Sub
	
	Friend Sub RequestFlip(ByVal sender As Object, ByVal e As System.EventArgs)
		If FlipState.IsRunning Then Exit Sub
		StartFlipTimer()
	End Sub
	
	Friend Sub OnItemSelected(ByVal sender As Object, ByVal e As System.EventArgs)
		Dim index As Integer
		
		If FlipState.IsRunning Then Exit Sub
		
		For index = 1 To GameBoard.PageCount
			If sender.GetType() Is GetType(System.Windows.Forms.TextBox) AndAlso PageBoxes(index) Is CType(sender, System.Windows.Forms.TextBox) Then Exit For
			If sender.GetType() Is GetType(System.Windows.Forms.Button) AndAlso PageButtons(index) Is CType(sender, System.Windows.Forms.Button) Then Exit For
		Next
		If TypeOf sender Is System.Windows.Forms.TextBox Then GameBoard.CurrentBoxIndex = index
		
		SelectPage(index)
	End Sub
	
	Friend Sub PaintPanel_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PaintPanel.Paint
		DrawBoard(e.Graphics)
	End Sub
	
	Friend Sub IncrementCounter()
	End Sub
	
	Friend Sub ResetState()
		RebuildList()
	End Sub
	
	Friend Sub FindControlAt(ByVal controls As System.Windows.Forms.Control.ControlCollection, ByVal x As Integer, ByVal y As Integer)
		For Each ctl As System.Windows.Forms.Control In controls
			If ctl.Visible Then
				If ctl.Bounds.Contains(x, y) Then
					HighlightControl(ctl)
					Exit Sub
				End If
			End If
		Next
		
		ClearHighlight()
	End Sub
	
	Friend Sub CheckDragDistance(ByVal x As Integer, ByVal y As Integer)
		Dim dx As Integer
		Dim dy As Integer
		Dim tooFar As Boolean
		
		dx = x - VolumeLevel
		dy = y - DragStartY
		tooFar = Math.Sqrt(dx * dx + dy * dy) > 15
		
		If tooFar Then
			ClearAndRedraw(False, False, True, True)
		End If
	End Sub
	
	Friend Sub IncrementTick()
	End Sub
	
	Friend Sub OnButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles PrimaryButton.Click, SecondButton.Click
		Dim clicked As System.Windows.Forms.Button
		
		If IsInputBlocked() Then Exit Sub
		
		clicked = CType(sender, System.Windows.Forms.Button)
		
		'AVANTI - INDIETRO
		If clicked Is PrimaryButton Then BackAction.Execute()
		If clicked Is SecondButton Then ForwardAction.Execute()
		
	End Sub
	
	Friend Sub OnButtonMouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles PrimaryButton.MouseEnter, SecondButton.MouseEnter, ActionButton1.MouseEnter, ModeButton2.MouseEnter, ModeButton1.MouseEnter, ActionButton3.MouseEnter, ActionButton2.MouseEnter, ModeButton3.MouseEnter, ActionButton4.MouseEnter, MenuButton1.MouseEnter, MenuButton2.MouseEnter
		Dim hovered As System.Windows.Forms.Control
		
		If Not RegionPainter.IsPainting Then RefreshView.Apply(True, True, True)
		
		hovered = CType(sender, System.Windows.Forms.Control)
		
		'METTE IL TOOLTIP SULL'OGGETTO SU CUI IL MOUSE PASSA
		HighlightControl(hovered)
		ShowTooltipFor(hovered)
		
	End Sub
	
	Friend Sub MoveSelection(ByVal index As Integer, ByVal delta As Integer)
		Dim position As Double
		Dim limit As Double
		Dim offset As Double
		
		TimeMath.ComputeOffset(StepSizes(index), delta, offset)
		position = Players(index).Ctlcontrols.currentPosition + offset
		
		'CONTROLLO ESTREMO SINISTRO
		limit = MinPositions(index)
		If position < limit Then
			position = limit
		End If
		
		'CONTROLLO ESTREMO DESTRO
		limit = MaxPositions(index)
		If position > limit Then
			position = limit
		End If
		
		SyncPosition(index, position)
	End Sub
	
	Friend Sub UpdateButtonsForStage(ByVal stage As Integer)
		If stage = 1 Then
			MenuButton1.Text = UiTexts.FirstButtonText
			MenuButton2.Text = LookupTables.HeaderLabel
			MenuButton1.Enabled = ColorPalette.Options(35)
			MenuButton2.Enabled = ColorPalette.Options(57)
			ArrangeMenu()
			MenuButton2.Select()
			MarkFocused(MenuButton2)
			MenuPanel.Update()
		End If
		
		If stage = 2 Then
			MenuPanel.Visible = False
			ViewHost.Update()
		End If
	End Sub
	
	Friend Sub ShowMessagePanel()
		ViewHost = New CanvasPanel(2, False, False)
		With ViewHost
			.Visible = False
			.Parent = Me
			.BackColor = ThemeColors.Background
			.BorderStyle = System.Windows.Forms.BorderStyle.None
			.Location = New System.Drawing.Point(4, 4)
			.TabIndex = HostPanel.TabIndex
			.BringToFront()
		End With
		
		HostPanel.Dispose()
		HostPanel = Nothing
	End Sub
	
	Friend Sub GetTargetRegion(ByRef result As Integer)
		Dim region As Integer
		
		RegionState.HitTest(HitKind, HitTarget, region)
		result = region
	End Sub
	
	Friend Sub OnKeyPress(ByVal mode As Integer, ByRef text As String)
		Dim result As String = text
		
		If mode = 1 Then result = result.Replace(" ", "")
		If mode = 2 Then result = result.Replace(" ", "")
		If mode = 3 Then result = result.Trim().Replace("  ", " ")
		
		result = result.Replace("∈"c, "∊"c)
		result = result.Replace("−", "-")
		result = result.Replace("∓"c, "±"c)
		result = result.Replace("∕", "/")
		result = result.Replace("μ"c, "µ"c)
		result = result.Replace("μ"c, "µ"c)
		
		If mode = 1 Then result = result.Replace("nonesiste", "∄")
		
		text = result
	End Sub
	
	Friend Sub ReadSetting(ByVal layoutId As Integer, ByVal zone As Integer, ByVal x As Integer, ByVal y As Integer, ByRef hit As Integer, ByRef hitId As Integer)
		Dim bounds As System.Drawing.Rectangle
		
		BoardLayout.GetInnerBounds(1, layoutId, bounds)
		
		If bounds.Contains(x, y) Then
			
			FindShapeAt(zone, x, y, hit, hitId)
			If hit <> 0 Then Exit Sub
			
			FindButtonAt(zone, x, y, hit, hitId)
			If hit <> 0 Then Exit Sub
			
			ProbeBottom(zone, x, y, hit, hitId)
			If hit = 11 Then
				ProbeSide(zone, x, y, hit, hitId)
				Exit Sub
			End If
			If hit <> 0 Then Exit Sub
			
			ProbeSide(zone, x, y, hit, hitId)
			If hit <> 0 Then Exit Sub
			
		End If
		
		hit = 1
		hitId = layoutId
	End Sub
	
	Friend Sub HandleKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
		If IsInputBlocked() Then
			e.Handled = True
		End If
	End Sub
	
	Friend Sub OnMouseDown(ByVal button As System.Windows.Forms.MouseButtons, ByVal x As Integer, ByVal y As Integer)
	End Sub
	
	Friend Sub EndDrag()
		StopDragging(True)
		
		If GameBoard.IsDragging Then
			GameBoard.IsDragging = False
			GameBoard.Marks(GameBoard.CurrentRow) = 0
			ShadingHelpers.CombineClipRegions(1, 9, 9)
		End If
		
		GameBoard.IsSelecting = False
		GameBoard.HasSelection = False
	End Sub
	
	Friend Sub PlaySound()
		Dim result As Integer
		Dim path As String
		Dim found As Boolean
		
		path = AppPaths.Combine(1, LyricsText & ".ogg")
		CanvasHelpers.ReadFileContents(path, 1, found, LineCounters.CurrentFile)
		
		If found Then
			AudioLoader.Load(LineCounters.CurrentFile, 1, Unused.Handle)
			
			If Unused.Handle <> Integer.MinValue Then
				AudioPlayer.Play(Unused.Handle, -1, -1, result)
				If result = 0 Then Exit Sub
			Else
				MediaUtilities.DeleteFileIfExists(LineCounters.CurrentFile)
				LineCounters.CurrentFile = ""
				Exit Sub
			End If
			
			UpdateNowPlaying()
		End If
	End Sub
	
	Friend Sub ResetBoard()
		LyricsText = ""
		UpdateNowPlaying()
	End Sub
	
	Friend Sub OnButtonMouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles PrimaryButton.MouseLeave, SecondButton.MouseLeave, ActionButton1.MouseLeave, ModeButton2.MouseLeave, ModeButton1.MouseLeave, ActionButton3.MouseLeave, ActionButton2.MouseLeave, ModeButton3.MouseLeave, ActionButton4.MouseLeave, MenuButton1.MouseLeave, MenuButton2.MouseLeave
		'RINASCONDI IL TOOLTIP
		ClearHighlight()
		HideTooltipFor(CType(sender, System.Windows.Forms.Control))
	End Sub
	
End Class
