' Module-level helpers for the player, working almost entirely through shared state held in other
' modules rather than through objects passed in. The centre is RunPage, which starts a page's
' sound, animation and video and then polls in a loop with Application.DoEvents. Each pass reacts
' to key, menu and close flags, keeps sound and video in step with the clock, and ends with a
' result code. Every exit from that loop stops the page's media first. The other routines map
' integer kind codes onto data tables, folders or shape tables, draw one board item under a clip
' region, and keep the shared counters that several routines bump on each call.
Option Strict Off
Option Explicit On
Imports System.Drawing.Drawing2D

Module General

	''' <summary>
	''' Copies the five common fields of one entry into the ByRef outputs, choosing the table by
	''' kind. Several kinds share one table: 11 and 21 both read Videos, and 23, 31, 42, 44 and 45
	''' all read SoundEntries. The index must be valid for the chosen table. Any kind not listed,
	''' such as 0 or 4, gives 0 and empty strings. LookupCount goes up on every call, known kind or
	''' not.
	''' </summary>
	Friend Sub GetEntryData(ByVal kind As Integer, ByVal index As Integer, ByRef number As Integer, ByRef title As String, ByRef filePath As String, ByRef caption As String, ByRef notes As String)
		PageIndexState.LookupCount += 1
		Select Case kind
			Case 1
				With FrameData.Frames(index)
					number = .Number
					title = .Title
					filePath = .FilePath
					caption = .Caption
					notes = .Notes
				End With
			Case 2
				With PageData.Pages(index)
					number = .Number
					title = .Title
					filePath = .FilePath
					caption = .Caption
					notes = .Notes
				End With
			Case 3
				With ImageData.Images(index)
					number = .Number
					title = .Title
					filePath = .FilePath
					caption = .Caption
					notes = .Notes
				End With
			Case 11, 21
				With VideoData.Videos(index)
					number = .Number
					title = .Title
					filePath = .FilePath
					caption = .Caption
					notes = .Notes
				End With
			Case 22
				With CaptionData.Captions(index)
					number = .Number
					title = .Title
					filePath = .FilePath
					caption = .Caption
					notes = .Notes
				End With
			Case 23, 31, 42, 44, 45
				With SessionAudioSettings.SoundEntries(index)
					number = .Number
					title = .Title
					filePath = .FilePath
					caption = .Caption
					notes = .Notes
				End With
			Case 43
				With DisplayConfig.TextBoxes(index)
					number = .Number
					title = .Title
					filePath = .FilePath
					caption = .Caption
					notes = .Notes
				End With
			Case Else
				number = 0
				title = ""
				filePath = ""
				caption = ""
				notes = ""
		End Select
	End Sub

	''' <summary>
	''' Looks the name up in the sorted clip list and plays it only when it is found and its start
	''' position is above zero. The segment's end is start + length + fade, so start 1000, length
	''' 5000 and fade 500 end it at 6500. A missing name, or a start of 0 or less, returns played =
	''' False and an empty message without touching playback.
	''' </summary>
	Friend Sub PlayNamedClip(ByVal clipName As String, ByRef played As Boolean, ByRef message As String)
		Dim found As Boolean
		Dim clipIndex As Integer
		LookupStats.SearchCount += 1
		FrameCounter.SearchTime += 1
		MediaUtilities.FindSortedIndex(MediaCatalog.ClipNames, clipName, found, clipIndex)
		If found Then
			If VideoSettings.ClipStarts(clipIndex) > 0 Then
				MediaPlayback.PlaySegment(FormRegistry.PlayerForm, AudioOutput.Device, True, True, CType(0, Long), 0, ClipFiles.FileNames(clipIndex), VideoSettings.ClipStarts(clipIndex) + ClipTiming.ClipLengths(clipIndex) + FadeSettings.FadeLengths(clipIndex), 0, VideoSettings.ClipStarts(clipIndex), ClipTiming.ClipLengths(clipIndex), FadeSettings.FadeLengths(clipIndex), ClipFlags.Volumes(clipIndex), played, message)
				played = played
				message = message
				Exit Sub
			End If
		End If
		played = False
		message = ""
	End Sub

	''' <summary>
	''' Busy-waits on the shared clock until duration ticks have passed since the first reading, so
	''' the UI thread is blocked for the whole wait. A duration of 0 or less returns after a single
	''' extra clock reading.
	''' </summary>
	Friend Sub WaitMilliseconds(ByVal duration As Integer)
		Dim startTick, currentTick As Long
		RuntimeCounters.SessionCounter += 1
		WaitStats.WaitTime += 1
		Clock.GetTicks(startTick)
		Do
			Clock.GetTicks(currentTick)
		Loop While currentTick - startTick < duration
	End Sub

	''' <summary>
	''' Works out the content size from the window bounds and the three image margins, and the
	''' full-screen form is the exact inverse of the windowed one. With margins 10, 12 and 8 on an
	''' 800x600 window, windowed gives 800-13+26-15+26 = 824 by 600-11+26 = 615. Full screen gives
	''' 800+13-26+15-26 = 776 by 600+11-26 = 585.
	''' </summary>
	Friend Sub GetContentSize(ByVal bounds As System.Drawing.Rectangle, ByRef width As Integer, ByRef height As Integer)
		Dim leftWidth, rightWidth, bottomHeight As Integer
		FrameIndex.SizeCalls += 1
		ImageHelpers.GetImageSizes(leftWidth, rightWidth, bottomHeight)
		If Not DisplayMode.IsFullScreen Then
			width = bounds.Width - (leftWidth + 3) + 26 - (3 + rightWidth) + 26
			height = bounds.Height - (3 + bottomHeight) + 26
		End If
		If DisplayMode.IsFullScreen Then
			width = bounds.Width + (leftWidth + 3) - 26 + (3 + rightWidth) - 26
			height = bounds.Height + (3 + bottomHeight) - 26
		End If
	End Sub

	''' <summary>
	''' Plays one page until something ends it, and reports how in result. It returns 4 when the
	''' page ends on its own, is rejected at the start or is paused away. It returns 3 for Escape, 2
	''' for a replay, and 1 for navigation, help, quit, a dialog, a close or a locked state.
	''' </summary>
	Friend Sub RunPage(ByVal pageNumber As Integer, ByVal pageKey As Integer, ByVal pageTime As Integer, ByRef startMode As Integer, ByRef result As Integer)
		Dim hasVideo As Boolean
		Dim slideWindowState, stepResult As Integer
		Dim waitStart, slideStart, slideNow As Long
		Dim videoEnded As Boolean
		Dim now, waitNow As Long
		Dim targetPage As Integer
		Dim hasSound, hasAnimation, soundFinished As Boolean
		Dim soundPosition As Long
		Dim pageRegion As System.Drawing.Region
		Dim elapsed As Long
		Dim videoKind As Integer
		Dim pageStart As Long
		Dim loadFinished As Boolean

		' Only -1 or 10 may start a page. 10 is accepted once and written back as -1 through
		' ByRef, so the caller sees it consumed; any other value returns 4 without starting media.
		If startMode <> -1 Then
			If startMode <> 10 Then
				result = 4
				Exit Sub
			End If
			startMode = -1
		End If
		PageFlusher.GetPageContent(pageKey, hasSound, hasAnimation, hasVideo)
		' A page with no sound, animation or video, and no time, starts nothing and returns 4.
		If Not (hasSound OrElse hasAnimation OrElse hasVideo) AndAlso PageControl.PageDuration <= 0 Then
			result = 4
			Exit Sub
		End If

		PageControl.EndRequested = False
		MediaStarter.BeginPage(hasSound, hasAnimation, hasVideo)
		If hasSound Then SoundState.Active = True
		If hasAnimation Then AnimationState.Active = True
		If hasVideo Then VideoState.Active = True
		StatusDisplay.SetState(2, 2)
		StatusDisplay.SetState(6, 0)
		VideoControl.Reset()
		' The slide timer starts with the page, so the first slide's delay counts from here.
		If SoundState.Active AndAlso SlideShow.Enabled Then
			GameBoard.SlideIndex = 0
			Clock.GetTicks(slideStart)
		End If
		If SoundState.Active AndAlso AutoSound.Enabled AndAlso GameBoard.SoundMode = 1 Then
			FormRegistry.PlayerForm.StartSound(1)
		End If
		If GameBoard.StepMode Then
			FormRegistry.PlayerForm.ShowStepButtons(1)
		End If
		If GameBoard.StepMode AndAlso SoundState.Active Then
			' In step mode the sound's pause and loop flags are cleared whenever repeat or restart
			' is set or looping is off.
			If PlayerPrefs.RepeatSound OrElse SoundControl.Restart OrElse Not SoundLoop.Enabled Then
				GameBoard.SoundPaused = False
				GameBoard.SoundLooped = False
			End If
		End If
		If GameBoard.StepMode AndAlso SoundState.Active AndAlso AutoSound.Enabled Then
			GameBoard.FirstLine = 1
			GameBoard.CurrentLine = 1
			GameBoard.LinesDone = False
			GameBoard.LinesHidden = False
		End If
		If VideoState.Active Then
			GameBoard.VideoPhase = 1
		End If

		' A pending redraw repaints the whole canvas before the loop starts, then handles a
		' pending action left from earlier. With sound, action 4 is simply dropped. With video, it
		' plays the click, shows the picture for kind 3 and moves to phase 3. Action 5 waits 500
		' ticks, stops the page and returns 4 without entering the loop.
		If CryptoSettings2.RedrawPending Then
			CryptoSettings2.RedrawPending = False
			pageRegion = New System.Drawing.Region(FormRegistry.PlayerForm.BoardCanvas.ClientRectangle)
			ScreenPainter.PaintRegion(pageRegion)
			pageRegion.Dispose()
			pageRegion = Nothing
			If ColorDefaults.PendingAction = 4 AndAlso SoundState.Active Then
				ColorDefaults.PendingAction = -1
			ElseIf ColorDefaults.PendingAction = 4 AndAlso VideoState.Active Then
				ColorDefaults.PendingAction = -1
				videoKind = GameBoard.VideoKind
				If videoKind = 1 OrElse videoKind = 2 OrElse videoKind = 4 Then
					ClickSound.Play(1, 0, 1)
				End If
				If videoKind = 3 Then
					VideoControl.ShowPicture(FormRegistry.PlayerForm.Pictures(GameBoard.PictureIndex))
				End If
				GameBoard.VideoPhase = 3
				If GameBoard.StepMode Then
					Clock.GetTicks(GameBoard.LastTick)
				End If
			ElseIf ColorDefaults.PendingAction = 5 Then
				'pause the media
				ColorDefaults.PendingAction = -1
				Clock.GetTicks(waitStart)
				Do
					Clock.GetTicks(waitNow)
					If waitNow - waitStart >= 500 Then Exit Do
				Loop
				PageRenderer.StopPage(hasSound, hasAnimation, hasVideo)
				result = 4
				Exit Sub
			End If
		End If

		' pageStart anchors both the staged-load deadline (pageStart + pageTime) and the duration
		' check at the end of each pass.
		Clock.GetTicks(pageStart)
		Do
			' These shared values are rewritten on every pass, because the message handling that
			' follows can run code that reads or changes them.
			GameBoard.InLoop = True
			GameBoard.Active = True
			TimeColumns.CurrentTime = pageTime
			PageKeyState.Key = pageKey
			SoundFlag.Value = hasSound
			AnimationFlag.Value = hasAnimation
			VideoFlag.Value = hasVideo
			Application.DoEvents()
			' The staged load of an opened item (RegionState.Open) goes on within the page's time.
			' It lets the waiting messages run too, so it comes before the pause is looked at.
			If FrameCounter.LoadStage >= 2 AndAlso FrameCounter.LoadStage < 12 Then
				Clock.GetTicks(now)
				RenderQueue.ContinueLoading(now, pageStart + pageTime, loadFinished)
				' The loaded board's pictures and regions are made and the board shown again.
				If loadFinished Then BoardMaintenance.RestoreBoardView(False, False)
			End If
			' While paused, the rest of the pass is skipped, so no key, menu or slide is acted on, but
			' a close is.
			If PauseState.Paused AndAlso Not RegionHolder.ClosingRequested Then Continue Do
			If SessionDefaults.AutoAdvance Then ImageHelpers.WaitNextFrame(GameBoard.LastTick)
			' Sound is checked against the clock only once elapsed reaches SyncTolerance, unless
			' the sound is untimed. It is resynced when it has finished or has drifted by MaxDrift
			' or more.
			If SoundState.Active AndAlso GameBoard.SoundSync Then
				FormRegistry.PlayerForm.GetSoundPosition(soundPosition)
				Clock.GetTicks(now)
				elapsed = now - soundPosition
				If Not GameBoard.SoundTimed OrElse elapsed >= MainScreen.SyncTolerance Then
					FormRegistry.PlayerForm.CheckStatus(soundFinished)
					If soundFinished OrElse elapsed >= SyncLimits.MaxDrift Then
						SoundSync.Resync()
					End If
				End If
			End If
			Dim target, status As Integer
			If VideoState.Active Then
				status = GameBoard.VideoStatus
				' A status of -1 or 11 and above counts as the video having ended; this flag
				' drives the click, picture and phase changes below.
				videoEnded = status = -1 Or status >= 11
			End If
			' The same tolerance and drift test as for sound decides when a playing video is
			' treated as stopped. The click sound plays only when it ended rather than just
			' drifted.
			If VideoState.Active AndAlso GameBoard.VideoPlaying Then
				FormRegistry.PlayerForm.GetSoundPosition(soundPosition)
				Clock.GetTicks(now)
				elapsed = now - soundPosition
				If Not GameBoard.VideoTimed OrElse elapsed >= MainScreen.SyncTolerance Then
					FormRegistry.PlayerForm.CheckStatus(soundFinished)
					If soundFinished OrElse elapsed >= SyncLimits.MaxDrift Then
						GameBoard.VideoPlaying = False
						StatusDisplay.SetState(13, 6)
						FormRegistry.PlayerForm.ClearAndRedraw(False, False, True, True)
						If videoEnded Then
							ClickSound.Play(1, 0, 1)
						End If
						If videoEnded AndAlso Not GameBoard.VideoOpening AndAlso Not GameBoard.VideoClosing Then
							If GameBoard.VideoKind = 3 Then
								VideoControl.ShowPicture(FormRegistry.PlayerForm.Pictures(GameBoard.PictureIndex))
							End If
							If GameBoard.VideoPhase <> 3 Then
								GameBoard.VideoPhase = 3
								If GameBoard.StepMode Then
									Clock.GetTicks(GameBoard.LastTick)
								End If
							End If
						End If
					End If
				End If
			End If
			' The opening, closing and starting steps each run once, after playback has stopped.
			' Only closing ends the loop, which sends the page through the final StopPage with
			' result 4.
			If VideoState.Active AndAlso Not GameBoard.VideoPlaying AndAlso GameBoard.VideoOpening Then
				VideoOpen.Complete()
				GameBoard.VideoOpening = False
				StatusDisplay.SetState(13, 6)
				If videoEnded Then
					If GameBoard.VideoKind = 3 Then
						VideoControl.ShowPicture(FormRegistry.PlayerForm.Pictures(GameBoard.PictureIndex))
					End If
					If GameBoard.VideoPhase <> 3 Then
						GameBoard.VideoPhase = 3
						If GameBoard.StepMode Then
							Clock.GetTicks(GameBoard.LastTick)
						End If
					End If
				End If
			End If
			If VideoState.Active AndAlso Not GameBoard.VideoPlaying AndAlso GameBoard.VideoClosing Then
				VideoEnd.Complete()
				GameBoard.VideoClosing = False
				StatusDisplay.SetState(13, 6)
				Exit Do
			End If
			If VideoState.Active AndAlso Not GameBoard.VideoPlaying AndAlso Not GameBoard.VideoOpening AndAlso Not GameBoard.VideoClosing AndAlso GameBoard.VideoStarting Then
				VideoStart.Complete()
				GameBoard.VideoStarting = False
				StatusDisplay.SetState(13, 6)
			End If
			' Once the video has looped at least once and is idle, phase 2 moves to 3. Outside
			' step mode a page set to stop at the end leaves the loop.
			If VideoState.Active AndAlso GameBoard.VideoLoops >= 1 AndAlso Not GameBoard.VideoPlaying AndAlso Not GameBoard.VideoOpening AndAlso Not GameBoard.VideoClosing AndAlso Not GameBoard.VideoStarting Then
				If GameBoard.VideoPhase = 2 Then
					GameBoard.VideoPhase = 3
					If GameBoard.StepMode Then
						Clock.GetTicks(GameBoard.LastTick)
					End If
				End If
				If Not GameBoard.StepMode AndAlso GameBoard.StopAtEnd Then
					Exit Do
				End If
			End If
			' Input is checked in a fixed priority: Escape, then previous/next, then first/last,
			' help, quit/dialog/close, menu key, lock and replay. Each of these stops the media
			' before leaving.
			If NavState.EscapePressed Then
				PageRenderer.StopPage(hasSound, hasAnimation, hasVideo)
				result = 3
				Exit Sub
			End If
			If NavKeys.PreviousPressed OrElse PointerLayout.NextPressed Then
				PageRenderer.StopPage(hasSound, hasAnimation, hasVideo)
				' If previous and next are both set, next wins because it is assigned second; the
				' same holds for last over first below.
				If NavKeys.PreviousPressed Then
					targetPage = pageNumber - 1
				End If
				If PointerLayout.NextPressed Then
					targetPage = pageNumber + 1
				End If
				Navigator.GoToPage(targetPage, True)
				result = 1
				Exit Sub
			End If
			If EncodingOptions.FirstPressed OrElse LastKey.Pressed Then
				PageRenderer.StopPage(hasSound, hasAnimation, hasVideo)
				If EncodingOptions.FirstPressed Then
					PageLinks.FindPage(27, targetPage)
				End If
				If LastKey.Pressed Then
					PageLinks.FindPage(28, targetPage)
				End If
				Navigator.GoToPage(targetPage, True)
				result = 1
				Exit Sub
			End If
			If HelpKey.Pressed Then
				PageRenderer.StopPage(hasSound, hasAnimation, hasVideo)
				HelpScreen.Open()
				' Help is modal in effect: messages keep running here until the help screen
				' closes, and only then does the page return 1.
				Do
					Application.DoEvents()
				Loop While HelpScreen.Visible
				result = 1
				Exit Sub
			End If
			' The options dialog asked for leaves the page, unmoved, for the session loop to show it;
			' a close asked for (the player's OnClosing, AppShutdown) leaves it as Quit does.
			If QuitKey.Pressed OrElse MenuFlags.DialogRequested OrElse RegionHolder.ClosingRequested Then
				PageRenderer.StopPage(hasSound, hasAnimation, hasVideo)
				result = 1
				Exit Sub
			End If
			' Slides advance only while the sound is active and the index is still inside
			' SlideCount. A slide is shown once its delay in seconds, times 1000, has passed since
			' slideStart, so a delay of 3 shows it 3000 ticks after the previous one finished.
			If SoundState.Active AndAlso SlideShow.Enabled AndAlso GameBoard.SlideCount > 0 AndAlso GameBoard.SlideIndex <= GameBoard.SlideCount - 1 Then
				If Not SlideState.Showing Then
					Clock.GetTicks(slideNow)
					If slideNow - slideStart >= GameBoard.SlideDelays(GameBoard.SlideIndex) * 1000 Then
						FormRegistry.PlayerForm.ShowPage(GameBoard.SlideFiles(GameBoard.SlideIndex), 1)
						If LookupTables.SlideSoundHandle <> Integer.MinValue Then
							SlideState.Showing = True
						End If
					End If
				Else
					' While a slide is showing, its sound channel is polled. Any status other than
					' 526 releases the sample, moves to the next slide and restarts the timer.
					ChannelStatus.GetStatus(LookupTables.SlideSoundHandle, slideWindowState)
					If slideWindowState <> 526 Then
						FormRegistry.PlayerForm.ReleaseSample()
						SlideState.Showing = False
						GameBoard.SlideIndex += 1
						Clock.GetTicks(slideStart)
					End If
				End If
			End If
			Dim menuIndex As Integer
			' The work the player's tools queued runs here, as on each pass of the session loop.
			If PendingWork.HasItems Then WorkQueue.Process()
			' The preview dialog is rebuilt and shown again for as long as it closes with outcome
			' 2. Each instance is disposed before the next is made.
			If LayerTable.MenuRequested Then
				LayerTable.MenuRequested = False
				Dim menuChoice As Integer
				Do
					DialogHost.Preview = New PrintPreviewForm()
					DialogHost.Preview.ShowDialog()
					menuChoice = DialogHost.Preview._dialogOutcome
					DialogHost.Preview.Dispose()
					DialogHost.Preview = Nothing
				Loop While menuChoice = 2
			End If
			If MenuKey.Pressed Then
				menuIndex = GameBoard.MenuIndex
				PageRenderer.StopPage(hasSound, hasAnimation, hasVideo)
				target = LayerTable.Entries(menuIndex).TargetPage
				' A menu entry whose target is -1 goes to the page numbered RecordCount; any other
				' target is resolved through MenuLinks.
				If target = -1 Then
					targetPage = LookupTables.RecordCount
				Else
					MenuLinks.FindPage(1, target, targetPage)
				End If
				Navigator.GoToPage(targetPage, True)
				result = 1
				Exit Sub
			End If
			If AppLimits.IsLocked Then
				PageRenderer.StopPage(hasSound, hasAnimation, hasVideo)
				Navigator.GoToPage(pageNumber, True)
				result = 1
				Exit Sub
			End If
			' A replay reloads the same page, returns 2 and clears HasIndex so the index is built
			' again.
			If FrameIndex.ReplayRequested Then
				PageRenderer.StopPage(hasSound, hasAnimation, hasVideo)
				Navigator.GoToPage(pageNumber, True)
				result = 2
				LookupTables.HasIndex = False
				Exit Sub
			End If
			' A change in width, height or left edge since the last layout recomputes the layout
			' and repaints, without leaving the page.
			If StateMap.CurrentWidth <> ClipLimits.LastWidth OrElse WindowState.CurrentHeight <> LastHeight.Value OrElse FrameCounter.CurrentLeft <> VideoSettings.LastLeft Then
				PageLayout.Recalculate()
				ViewRefresher.Repaint()
			End If
			If GameBoard.StepMode Then
				' Step input of 1 skips the rest of the pass, including the duration check, so a
				' stepped page never times out on that pass; 2 ends the page.
				LineBuffer.StepInput(stepResult)
				If stepResult = 1 Then Continue Do
				If stepResult = 2 Then Exit Do
			End If
			' A page with no sound or video ends once its time (its frame's) has passed.
			Clock.GetTicks(now)
			' Pages with sound or video never end on time here; they end only through the video,
			' step input, EndRequested or navigation. With pageStart 10000 and duration 5000, a
			' silent page ends on the first pass at or after 15000.
			If Not (hasSound OrElse hasVideo) AndAlso now - pageStart >= PageControl.PageDuration Then Exit Do
			If PageControl.EndRequested Then Exit Do
		Loop
		PageRenderer.StopPage(hasSound, hasAnimation, hasVideo)
		result = 4
	End Sub

	''' <summary>
	''' The total time is recomputed from the elapsed time plus the offset instead of being
	''' accumulated, so calling it repeatedly gives the same value.
	''' </summary>
	Friend Sub UpdateTotalTime()
		LineCounters.UpdateCount += 1
		FrameIndex.TotalTime = FileOptions.ElapsedTime + TimeOffset.Value
	End Sub

	''' <summary>
	''' Each flag stops its own medium independently. The video player object is released whenever
	''' one exists, even when stopVideo is False.
	''' </summary>
	Friend Sub StopMedia(ByVal stopVideo As Boolean, ByVal stopAnimation As Boolean, ByVal stopSound As Boolean)
		ScreenLayout.StopCount += 1
		If stopVideo Then
			VideoControl.CloseVideo()
		End If
		If stopAnimation Then
			AnimationControl.StopAnimation()
		End If
		If stopSound Then
			AudioControl.StopSound()
		End If
		If VideoData.Player IsNot Nothing Then
			PageClipper.ReleasePlayer()
		End If
	End Sub

	''' <summary>
	''' Loads the drawing parameters for the current shape from its table, and the table needs at
	''' least eight values. Kinds 41 to 43 take their point count from AutoSound, and 44 to 46 from
	''' PolygonSettings. Any other kind leaves values as Nothing, and the first index below throws.
	''' </summary>
	Friend Sub LoadShapeParameters()
		ShapeStats.Count += 1
		Dim values As Single() = Nothing
		Dim pointCount As Integer
		Select Case GameBoard.ShapeKind
			Case 41
				pointCount = AutoSound.ShapePoints
				values = PlayerPrefs.CircleShape
			Case 42
				pointCount = AutoSound.ShapePoints
				values = ShapeTables.Ellipse
			Case 43
				pointCount = AutoSound.ShapePoints
				values = ShapeTables.Ellipse
			Case 44
				pointCount = PolygonSettings.PointCount
				values = StarShape.Values
			Case 45
				pointCount = PolygonSettings.PointCount
				values = ShapeState.Arrow
			Case 46
				pointCount = PolygonSettings.PointCount
				values = VideoSettings.WaveShape
		End Select
		ShapeState.PointCount = pointCount
		ScanConfig.Radius = values(0)
		' The angle is stored in radians with its sign flipped, so 90 becomes about -1.5708.
		' Rotation is that angle times values(4).
		ColorDefaults.Angle = -(values(1) * Math.PI / 180)
		CryptoSettings.OffsetX = CInt(values(2))
		LoadCounter.OffsetY = CInt(values(3))
		WindowState.Rotation = ColorDefaults.Angle * values(4)
		' CInt rounds to the nearest integer, banker's rounding on halves, so an offset of 10 with
		' a factor of 0.25 gives 2. The vertical shift is negated like the angle.
		TimerSettings.ShiftX = CInt(CryptoSettings.OffsetX * values(5))
		ShiftState.ShiftY = -CInt(LoadCounter.OffsetY * values(6))
		PageNumberState.Scale = values(7)
	End Sub

	''' <summary>
	''' RefreshCount is built from the counters' values before this call's increments, so a paint
	''' count of 4 and an elapsed time of 2 give 6. The same UseViewer flag picks both the target
	''' that is asked whether it needs a redraw and the one that is redrawn.
	''' </summary>
	Friend Sub RefreshScreen()
		Dim needsRedraw As Boolean
		Dim paintCount As Integer = FrameCounter.PaintCount
		Dim elapsedTime As Single = FileOptions.ElapsedTime
		FrameCounter.PaintCount = paintCount + 1
		FileOptions.ElapsedTime = elapsedTime + 1
		DisplayConfig.RefreshCount = paintCount + CInt(elapsedTime)
		RefreshView.Apply(True, False, True)
		If RegionPainter.UseViewer Then
			RefreshOverlay.Instance.NeedsRedraw(ImageData.Viewer, needsRedraw)
		End If
		If Not RegionPainter.UseViewer Then
			RefreshOverlay.Instance.NeedsRedraw(FormRegistry.PlayerForm, needsRedraw)
		End If
		If needsRedraw Then
			If RegionPainter.UseViewer Then
				ImageData.Viewer.Redraw(1, 1)
			End If
			If Not RegionPainter.UseViewer Then
				FormRegistry.PlayerForm.Redraw(1, 1)
			End If
		End If
	End Sub

	Friend Sub CountRefresh()
		DisplayConfig.RefreshCount += 1
	End Sub

	''' <summary>
	''' The brush is disposed straight after the fill; the Graphics object stays owned by the
	''' caller.
	''' </summary>
	Friend Sub FillArea(ByVal g As System.Drawing.Graphics, ByVal area As System.Drawing.Rectangle, ByVal fillColor As System.Drawing.Color)
		Dim brush As New System.Drawing.SolidBrush(fillColor)
		g.FillRectangle(brush, area)
		brush.Dispose()
		brush = Nothing
	End Sub

	''' <summary>
	''' Draws one board item inside clipRegion: frame, picture or placeholder, then background and
	''' caption. The bottom 55 pixels of the inner area are kept for the caption, so an area 300
	''' high gives a 245-high picture with the caption strip starting at 245.
	''' </summary>
	Friend Sub DrawItem(ByVal item As Integer, ByVal clipRegion As System.Drawing.Region)
		Dim itemRect, area As System.Drawing.Rectangle
		Dim areaWidth As Integer
		Dim captionRect, pictureRect As System.Drawing.Rectangle
		Dim areaLeft As Integer
		GameBoard.Surface.SetClip(clipRegion, CombineMode.Replace)
		Dim backgroundIndex, backgroundKind As Integer
		Dim imageIndex As Integer = GameBoard.ItemMap(item)
		Dim savedClip As System.Drawing.Region
		Dim hasFrame As Boolean = ImageData.Images(imageIndex).HasFrame
		ItemBounds.GetBounds(3, imageIndex, itemRect)
		BoardLayout.GetInnerBounds(3, imageIndex, area)
		areaLeft = area.Left
		areaWidth = area.Width
		pictureRect = New System.Drawing.Rectangle(areaLeft, area.Top, areaWidth, area.Height - 55)
		captionRect = New System.Drawing.Rectangle(areaLeft, pictureRect.Bottom, areaWidth, 55)
		If hasFrame Then
			' The clip is narrowed to the frame border only, by excluding the adjusted inner area.
			' The frame and its mark are drawn only if some of that border is visible, and then
			' the caller's clip is restored.
			RegionState.AdjustRectangle(1, area)
			GameBoard.Surface.SetClip(area, CombineMode.Exclude)
			RegionState.AdjustRectangle(2, area)
			If Not GameBoard.Surface.IsVisibleClipEmpty Then
				GameRoutines.DrawInsetFrame(itemRect)
				If GameBoard.ShowMarks Then
					MediaUtilities.FindAndMarkEntry(3, imageIndex, 1)
				End If
			End If
			GameBoard.Surface.SetClip(clipRegion, CombineMode.Replace)
		End If
		If hasFrame Then
			' If nothing of the inner area is visible inside the clip, the item is left with just
			' its frame and nothing else is drawn.
			GameBoard.Surface.SetClip(area, CombineMode.Intersect)
			If GameBoard.Surface.IsVisibleClipEmpty Then
				Exit Sub
			End If
		End If
		SlideWindow.DrawPicture(imageIndex, area)
		If ImageData.Images(imageIndex).PictureFile = "" Then
			PlaceholderPainter.Draw(area)
		End If
		If ImageData.Images(imageIndex).PictureFile <> "" Then
			' A background map value of -1 means no background. Kind 0 draws the background image
			' scaled to the picture area, and any other kind fills a gradient in its colour. The
			' clip saved before narrowing to the item's region is restored and then disposed.
			backgroundIndex = GameBoard.BackgroundMap(item)
			If backgroundIndex <> -1 Then
				savedClip = GameBoard.Surface.Clip
				GameBoard.Surface.SetClip(GameBoard.ItemRegions(item), CombineMode.Intersect)
				backgroundKind = GameBoard.BackgroundKinds(backgroundIndex)
				If backgroundKind <> 0 Then
					Backgrounds.FillGradient(pictureRect, GameBoard.BackgroundColors(backgroundIndex))
				End If
				If backgroundKind = 0 Then
					ImageHelpers.DrawImageFit(pictureRect, GameBoard.BackgroundImages(backgroundIndex))
				End If
				RegionHighlighter.DrawCaption(captionRect, ImageData.Images(imageIndex).Caption)
				GameBoard.Surface.SetClip(savedClip, CombineMode.Replace)
				savedClip.Dispose()
				savedClip = Nothing
			End If
		End If
	End Sub

	''' <summary>
	''' Joins the base folder, the data subfolder and the folder for the kind. Kinds other than 1,
	''' 3, 4 and 5 leave folder as Nothing, which &amp; treats as an empty string, so the result
	''' ends at the subfolder.
	''' </summary>
	Friend Function GetMediaFolder(ByVal kind As Integer) As String
		Dim folder As String = Nothing
		Select Case kind
			Case 1
				folder = LineCounters.FrameFolder
			Case 3
				folder = AnimationFlag.FolderName
			Case 4
				folder = ImageFolders.Path
			Case 5
				folder = SoundFolders.Path
		End Select
		Return AppPaths.BaseFolder & DataPaths.SubFolder & folder
	End Function

	''' <summary>
	''' Counts one finished entry by kind. Kind 1 adds the page duration to the total, kind 2
	''' branches on ImageFolders.ItemKind, and kind 3 branches on FrameCounter.ItemKind.
	''' ShapeStats.Count is the same counter LoadShapeParameters bumps.
	''' </summary>
	Friend Sub RecordEntry(ByVal kind As Integer)
		ShapeStats.Count += 1
		If kind = 1 Then
			Totals.TotalDuration += PageControl.PageDuration
		End If
		Dim newIndex As Integer
		If kind = 2 Then
			If ImageFolders.ItemKind = 5 Then
				PictureCounts.Photos += 1
			End If
			If ImageFolders.ItemKind = 8 Then
				LanguageSettings.LanguageIndex += 1
			End If
			If ImageFolders.ItemKind = 9 Then
				FrameIndex.SoundCount += 1
			End If
			If ImageFolders.ItemKind = 6 Then
				' Appends one slot at UBound + 1, so an upper bound of 4 writes index 5. The value
				' array and its name array grow together, which keeps them the same length, and
				' both must already exist for UBound to work.
				newIndex = UBound(Totals.Values) + 1
				RegionState.ResizeArray(Totals.Values, newIndex)
				ArrayTools.ResizeNames(NoteNames.Items, newIndex)
				Totals.Values(newIndex) = TimeColumns.CurrentValue
				NoteNames.Items(newIndex) = CurrentNote.Name
			End If
			If ImageFolders.ItemKind = 10 OrElse ImageFolders.ItemKind = 3 Then
				newIndex = UBound(TimeMarks.Values) + 1
				RegionState.ResizeArray(TimeMarks.Values, newIndex)
				ArrayTools.ResizeNames(StateMap.MarkNames, newIndex)
				TimeMarks.Values(newIndex) = TimeColumns.CurrentValue
				StateMap.MarkNames(newIndex) = GraphicsState2.CurrentLabel
			End If
		End If
		If kind = 3 Then
			If FrameCounter.ItemKind = 4 Then
				SoundFolders.Count += 1
			End If
			If FrameCounter.ItemKind = 6 Then
				VideoData.LoadedCount += 1
			End If
			If FrameCounter.ItemKind = 8 Then
				FadeSettings.ItemCount += 1
			End If
			If FrameCounter.ItemKind = 9 Then
				ExtraCounts.Items += 1
			End If
			If FrameCounter.ItemKind = 5 Then
				newIndex = UBound(LineCounters.Times) + 1
				RegionState.ResizeArray(LineCounters.Times, newIndex)
				LineCounters.Times(newIndex) = RegionPainter.CurrentTime
			End If
			If FrameCounter.ItemKind = 7 OrElse FrameCounter.ItemKind = 3 Then
				newIndex = UBound(ShapeTables.Marks) + 1
				RegionState.ResizeArray(ShapeTables.Marks, newIndex)
				ArrayTools.ResizeNames(FrameCounter.NoteIndexes, newIndex)
				ShapeTables.Marks(newIndex) = LanguageSettings.CursorIndex
				FrameCounter.NoteIndexes(newIndex) = GraphicsState2.CurrentLabel
			End If
		End If
	End Sub

	''' <summary>
	''' Returns the largest glyph-based scale over the listed boxes, where boxes is read from index
	''' 1 to boxCount. For each box only the first character in TextStart..TextEnd that is not a
	''' space, CR or LF and has a glyph counts. A box with a start or end of -1 is skipped.
	''' </summary>
	Friend Sub MeasureTextScale(ByVal text As String, ByVal boxCount As Integer, ByVal boxes() As Integer, ByRef result As Single)
		Dim boxNumber, glyphIndex As Integer
		Dim fontName As String
		Dim fontId, textEnd As Integer
		Dim found As Boolean
		Dim box As PieceTypes.TextBoxRecord
		Dim anyFound As Boolean
		Dim scale As Single
		Dim charCode As Integer
		FrameCounter.PaintCount += 1
		Dim glyphHeight As Integer
		Dim candidate As Single
		Dim position, boxIndex, textStart As Integer
		Dim best As Single = 0
		anyFound = False
		For boxNumber = 1 To boxCount
			boxIndex = boxes(boxNumber)
			RecordTools.CopyTextBox(box, DisplayConfig.TextBoxes(boxIndex))
			fontId = box.FontId
			fontName = box.FontName
			BoardLayout.GetScaledSize(boxIndex, box.FontSize, scale, 2.0F)
			textStart = box.TextStart
			textEnd = box.TextEnd
			If textStart <> -1 AndAlso textEnd <> -1 Then
				For position = textStart To textEnd
					charCode = AscW(text.Substring(position, 1))
					If charCode <> 32 AndAlso charCode <> 13 AndAlso charCode <> 10 Then
						PageRenderer.FindGlyph(fontId, fontName, charCode, found, glyphIndex)
						If found Then
							glyphHeight = GlyphTable.Heights(glyphIndex)
							' Both operands are converted to Single, so 40 over a height of 22 at
							' scale 1.5 gives about 2.727 rather than an integer quotient.
							candidate = CSng(TeacherPlayerSettings.PageOrder(glyphIndex)) / CSng(glyphHeight) * scale
							anyFound = True
							If candidate > best Then best = candidate
							Exit For
						End If
					End If
				Next
			End If
		Next
		If Not anyFound Then
			' With no glyph found, the fallback uses the scale from the last box looked at; a
			' boxCount of 0 leaves scale at 0 and so returns 0.
			best = 1.8181819F * scale
		End If
		result = best
	End Sub

	''' <summary>
	''' Draws layers 1 through 8 with the flag set to True.
	''' </summary>
	Friend Sub DrawAllLayers()
		LayerDrawer.DrawLayers(1, 8, True)
	End Sub

End Module
