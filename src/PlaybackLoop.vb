' Input flags, services and players of the page playback loop (MediaPlayerHelpers.RunPlaybackLoop)
' and of finishing a recording (AudioTrimmer.FinishRecording). Handlers set the flags during
' DoEvents; the loop reads them.

Friend Module PrevButton
    Friend Clicked As Boolean
End Module

Friend Module JumpState
    Friend JumpForward As Boolean
End Module

Friend Module HoldState
    Friend HoldRequested As Boolean
End Module

Friend Module HoldInput
    Friend HoldDown As Boolean
End Module

Friend Module CancelState
    Friend Cancelled As Boolean
End Module

Friend Module ExitState
    Friend ExitRequested As Boolean
End Module

Friend Module KeyboardState
    Friend AnyKeyDown As Boolean
End Module

Friend Module InputBuffer
    ''' <summary>
    ''' Drops the keys and clicks not yet acted on: mode 1 those of the playback loop
    ''' (MediaPlayerHelpers.RunPlaybackLoop), mode 2 those of the page loop (General.RunPage).
    ''' </summary>
    Friend Sub Clear(ByVal mode As Integer)
        If mode = 1 Then
            KeyboardState.AnyKeyDown = False
            ExitState.ExitRequested = False
            PrevButton.Clicked = False
            PointerLayout.NextClicked = False
            EncodingOptions.JumpBack = False
            JumpState.JumpForward = False
            HoldState.HoldRequested = False
            CancelState.Cancelled = False
            FrameIndex.StopRequested = False
        End If
        If mode = 2 Then
            NavState.EscapePressed = False
            NavKeys.PreviousPressed = False
            PointerLayout.NextPressed = False
            EncodingOptions.FirstPressed = False
            LastKey.Pressed = False
            HelpKey.Pressed = False
            QuitKey.Pressed = False
            MenuKey.Pressed = False
            FrameIndex.ReplayRequested = False
            LineBuffer.StepPressed = False
        End If
    End Sub
End Module

Friend Module RecorderState
    Friend IsActive As Boolean
End Module

Friend Module RunData
    Friend CurrentItem As Integer
    Friend Misses() As Integer
End Module

''' <summary>
''' The media of an item for each page phase: 5 its sound on the board side and 7 on the overlay
''' side (the sound entries of the item, Side 1 and 2), 9 its picture (ImageData.Images) and 11
''' its video clip (the video entry numbered as the item).
''' </summary>
Friend Module MediaCatalog
    ''' <summary>
    ''' Clip names in case-insensitive order, for MediaUtilities.FindSortedIndex.
    ''' </summary>
    Friend ClipNames(0) As String
    ''' <summary>
    ''' The file HasMedia found last, and its item.
    ''' </summary>
    Friend CurrentFile As String = ""
    Friend CurrentItem As Integer

    Friend Sub HasMedia(ByVal itemId As Integer, ByVal kind As Integer, ByRef hasMedia As Boolean)
        CurrentFile = ""
        CurrentItem = itemId
        Select Case kind
            Case 5, 7
                If SessionAudioSettings.SoundEntries IsNot Nothing Then
                    For Each entry As PieceTypes.SoundEntry In SessionAudioSettings.SoundEntries
                        If entry.PageIndex = itemId AndAlso entry.Side = If(kind = 5, 1, 2) AndAlso Not String.IsNullOrEmpty(entry.FilePath) Then
                            CurrentFile = entry.FilePath
                            Exit For
                        End If
                    Next
                End If
            Case 9
                If ImageData.Images IsNot Nothing AndAlso itemId >= 0 AndAlso itemId <= ImageData.Images.Length - 1 Then
                    If ImageData.Images(itemId).PictureFile IsNot Nothing Then CurrentFile = ImageData.Images(itemId).PictureFile
                End If
            Case 11
                If VideoData.Videos IsNot Nothing Then
                    For Each entry As PieceTypes.EntryRecord In VideoData.Videos
                        If entry.Number = itemId AndAlso Not String.IsNullOrEmpty(entry.FilePath) Then
                            CurrentFile = entry.FilePath
                            Exit For
                        End If
                    Next
                End If
        End Select
        hasMedia = CurrentFile.Length > 0
    End Sub

    ''' <summary>
    ''' The region under the item changed: with a state other than 0 its page is shown again by
    ''' the refresh timer (PageFlusher.Flush); the region is taken as the active one.
    ''' </summary>
    Friend Sub MarkDirty(ByVal itemId As Integer, ByVal state As Integer)
        PlaybackClock.ActiveRegion = RegionHolder.CurrentRegion
        If state = 0 Then Return
        GameBoard.NeedsRefresh = True
        PageFlags.Pending = True
    End Sub
End Module

''' <summary>
''' Starts the file MediaCatalog.HasMedia found: a sound or clip on its own device
''' (AudioDevice.Target, which pausing and resuming address), a picture on the board.
''' </summary>
Friend Module MediaLauncher
    Friend Sub Start(ByVal mediaType As Integer, ByVal kind As Integer)
        Dim result As Integer
        AudioLoader.Close(AudioDevice.Target)
        AudioDevice.Target = Integer.MinValue
        If mediaType = 1 Then
            If IO.File.Exists(MediaCatalog.CurrentFile) Then VideoControl.ShowPicture(Image.FromFile(MediaCatalog.CurrentFile))
            StateMap.CurrentImage = MediaCatalog.CurrentItem
            Return
        End If
        AudioLoader.Load(MediaCatalog.CurrentFile, kind, AudioDevice.Target)
        AudioPlayer.Play(AudioDevice.Target, kind, -1, result)
    End Sub
End Module

Friend Module MediaRefresher
    ''' <summary>
    ''' Takes the position of the playing media (1 picture, 2 sound, 3 clip) as the one shown.
    ''' </summary>
    Friend Sub Refresh(ByVal mediaType As Integer)
        If mediaType = 1 Then ClipLimits.ShownImage = StateMap.CurrentImage
        If mediaType = 2 Then AudioMarks.ShownPosition = MediaState.AudioPosition
        If mediaType = 3 Then VideoSettings.ShownFrame = FrameCounter.CurrentFrame
    End Sub
End Module

Friend Module AudioCheck
    ''' <summary>
    ''' A sound can play only with a wave-out device and an open sound device.
    ''' </summary>
    Friend Sub Verify(ByRef hasMedia As Boolean)
        If WaveApi.waveOutGetNumDevs() = 0 OrElse Not AudioLoader.IsValid(AudioDevice.Target) Then hasMedia = False
    End Sub
End Module

Friend Module AudioCues
    ''' <summary>
    ''' Puts the item's sound cues (the entries of ElapsedSeconds.Entries on the item) in the five
    ''' cue slots GameBoard.SoundIndices; -1 marks an empty slot.
    ''' </summary>
    Friend Sub Prepare(ByVal itemId As Integer)
        Dim slot As Integer
        For slot = 1 To 5
            GameBoard.SoundIndices(slot) = -1
        Next
        If ElapsedSeconds.Entries Is Nothing Then Return
        slot = 0
        For index As Integer = 0 To ElapsedSeconds.Entries.Length - 1
            If ElapsedSeconds.Entries(index).PageIndex = itemId AndAlso slot < 5 Then
                slot += 1
                GameBoard.SoundIndices(slot) = index
            End If
        Next
    End Sub
End Module

Friend Module MessageCenter
    ''' <summary>
    ''' Shows program message messageId (GameBoard.Messages) in a box; mode 1 a critical one, 2 a
    ''' warning.
    ''' </summary>
    Friend Sub Show(ByVal messageId As Integer, ByVal mode As Integer)
        AppHelpers.ShowMessage(mode, GameBoard.Messages(messageId))
    End Sub
End Module

Friend Module CursorManager
    ''' <summary>
    ''' Cursor 17 is the wait cursor; any other number the default one.
    ''' </summary>
    Friend Sub SetCursor(ByVal cursorId As Integer)
        System.Windows.Forms.Cursor.Current = If(cursorId = 17, Cursors.WaitCursor, Cursors.Default)
    End Sub
End Module

Friend Module CursorPainter
    ''' <summary>
    ''' Gives the pointer the board's cursor kind (CanvasTools.GetCursorKind); this ends the wait
    ''' cursor that opening an item set.
    ''' </summary>
    Friend Sub Refresh()
        Dim kind As Integer
        CanvasTools.GetCursorKind(kind)
        CursorManager.SetCursor(kind)
    End Sub
End Module

Friend Module SlideControl
    ''' <summary>
    ''' Auto-advance of a picture or clip phase: the next slide of the page is shown and its wait
    ''' starts now; once no slide is left, auto-advance ends.
    ''' </summary>
    Friend Sub Advance()
        Dim nowTicks As Long
        If GameBoard.SlideIndex > GameBoard.SlideCount - 1 Then
            SessionDefaults.AutoAdvance = False
            Return
        End If
        Clock.GetTicks(nowTicks)
        If GameBoard.LastTick = 0 Then GameBoard.LastTick = nowTicks
        If nowTicks - GameBoard.LastTick < GameBoard.SlideDelays(GameBoard.SlideIndex) * 1000 Then Return
        FormRegistry.PlayerForm.ShowPage(GameBoard.SlideFiles(GameBoard.SlideIndex), 1)
        GameBoard.SlideIndex += 1
        GameBoard.LastTick = nowTicks
    End Sub
End Module

''' <summary>
''' Pages of the player board (GameBoard.PageRects, 1 to PageCount).
''' </summary>
Friend Module PageNavigator
    ''' <summary>
    ''' Makes page the current one; with show the board repaints it at once.
    ''' </summary>
    Friend Sub ShowPage(ByVal page As Integer, ByVal show As Boolean)
        GameBoard.CurrentPage = page
        If show AndAlso FormRegistry.PlayerForm IsNot Nothing Then FormRegistry.PlayerForm.RedrawPage()
    End Sub

    ''' <summary>
    ''' The top left corner of page on the board.
    ''' </summary>
    Friend Sub GetPageOrigin(ByVal page As Integer, ByRef pageX As Integer, ByRef pageY As Integer)
        pageX = GameBoard.PageRects(page).Left
        pageY = GameBoard.PageRects(page).Top
    End Sub

    ''' <summary>
    ''' Turns to the next page, from the last back to the first.
    ''' </summary>
    Friend Sub FlipPage()
        Dim page As Integer = GameBoard.ActivePage + 1
        If page > GameBoard.PageCount Then page = 1
        OpenPage(page, True)
    End Sub

    ''' <summary>
    ''' The next page; nothing on the last.
    ''' </summary>
    Friend Sub MoveNext()
        If GameBoard.ActivePage < GameBoard.PageCount Then OpenPage(GameBoard.ActivePage + 1, True)
    End Sub

    ''' <summary>
    ''' Opens page index: it becomes the active page and is shown, and its answer box (or the next
    ''' one not finished) is selected for the typing and the palettes (FocusNextPage).
    ''' </summary>
    Friend Sub OpenPage(ByVal index As Integer, ByVal show As Boolean)
        GameBoard.ActivePage = index
        ShowPage(index, show)
        If index <= GameBoard.PageCount Then FormRegistry.PlayerForm.FocusNextPage()
    End Sub
End Module

Friend Module PlaybackControl
    ''' <summary>
    ''' Stops the player window's media, so the recording can be cut.
    ''' </summary>
    Friend Sub StopPlayback()
        FormRegistry.PlayerForm.MediaPlayer.Ctlcontrols.stop()
        TimerSettings.PlaybackActive = False
    End Sub

    ''' <summary>
    ''' Goes to the record in the alternate (animated) view.
    ''' </summary>
    Friend Sub ScrollTo(ByVal position As Integer, ByVal show As Boolean)
        Navigator.GoToPage(position, show)
    End Sub
End Module

Friend Module PageRange
    Friend LastPage As Integer
End Module

Friend Module LayerRenderer
    ''' <summary>
    ''' Draws the layers again: the board is repainted.
    ''' </summary>
    Friend Sub Render()
        ScreenPainter.Redraw()
    End Sub

    ''' <summary>
    ''' Plays length milliseconds from startPosition on the open device channel; finished is True
    ''' when nothing could be played.
    ''' </summary>
    Friend Sub Render(ByVal channel As Integer, ByVal bank As Integer, ByVal startPosition As Long, ByVal length As Long, ByRef finished As Boolean)
        finished = True
        If Not AudioLoader.IsValid(channel) OrElse length <= 0 Then Return
        MciParams.PlayParms.dwFrom = CInt(startPosition)
        MciParams.PlayParms.dwTo = CInt(startPosition + length)
        finished = CanvasTools.mciSendCommandPlay(channel, &H806, 12, MciParams.PlayParms) <> 0
    End Sub

    ''' <summary>
    ''' Whether the media the playback loop started (MediaLauncher) has ended: a sound or clip once
    ''' its device stops playing, a picture once PageControl.PageDuration milliseconds have passed
    ''' between the performance-counter ticks startTicks and nowTicks. The position reached is
    ''' published for the loop's display. autoUpdate 2 ends the media now.
    ''' </summary>
    Friend Sub CheckFinished(ByVal mediaType As Integer, ByVal autoUpdate As Integer, ByVal startTicks As Long, ByVal nowTicks As Long, ByRef finished As Boolean)
        Dim status, position As Integer
        Dim frequency As Long
        If autoUpdate = 2 Then
            AudioLoader.Close(AudioDevice.Target)
            AudioDevice.Target = Integer.MinValue
            finished = True
            Return
        End If
        If mediaType = 1 Then
            PlayerGlobals.QueryPerformanceFrequency(frequency)
            finished = (nowTicks - startTicks) * 1000 \ frequency >= PageControl.PageDuration
            Return
        End If
        ChannelStatus.GetStatus(AudioDevice.Target, status)
        ChannelStatus.GetPosition(AudioDevice.Target, position)
        If mediaType = 2 Then MediaState.AudioPosition = position
        If mediaType = 3 Then FrameCounter.CurrentFrame = position
        finished = status <> 526 AndAlso status <> 529
    End Sub

    Friend Function GetSoundName() As String
        Return ""
    End Function

    ''' <summary>
    ''' The board background around a slot, in the style's panel colour.
    ''' </summary>
    Friend Sub DrawBackground(ByVal area As Rectangle)
        Using back As New SolidBrush(PanelStyle.BackColor)
            GameBoard.Canvas.FillRectangle(back, area)
        End Using
    End Sub

    Friend Sub OpenExplanation()
    End Sub
End Module

Friend Module PlayerControl
    ''' <summary>
    ''' Stops every sound and clip and the page's media.
    ''' </summary>
    Friend Sub StopAll()
        AudioPlayer.StopChannel(-1)
        General.StopMedia(True, True, True)
    End Sub

    ''' <summary>
    ''' Lets the player window's media player go on from where it was paused.
    ''' </summary>
    Friend Sub ContinuePlay()
        FormRegistry.PlayerForm.MediaPlayer.Ctlcontrols.play()
    End Sub
End Module

Friend Module MediaQueue
    ''' <summary>
    ''' Closes the media the playback loop and the click sounds left open.
    ''' </summary>
    Friend Sub Clear()
        AudioLoader.Close(AudioDevice.Target)
        AudioDevice.Target = Integer.MinValue
        AudioLoader.Close(ClickSound.Handle)
        ClickSound.Handle = Integer.MinValue
    End Sub
End Module

Friend Module VolumeControl
    ''' <summary>
    ''' Both channels of the wave-out device back to full volume.
    ''' </summary>
    Friend Sub Reset()
        PlayerGlobals.waveOutSetVolume(0, -1)
    End Sub
End Module

Friend Module SegmentPlayer
    ''' <summary>
    ''' The time in seconds where the range being played ends; EndTimer stops the player there.
    ''' </summary>
    Friend StopAt As Double
    Friend WithEvents EndTimer As New System.Windows.Forms.Timer With {.Interval = 50}

    ''' <summary>
    ''' Plays samples rangeStart to rangeEnd of the recording open in the player window; the samples
    ''' per second come from the WAV header of EncodingOptions.WaveFilePath. A new recording not yet
    ''' written has nothing to play.
    ''' </summary>
    Friend Sub PlayRange(ByVal rangeStart As Integer, ByVal rangeEnd As Integer)
        Dim samplesPerSecond As Integer
        If Not System.IO.File.Exists(EncodingOptions.WaveFilePath) Then Exit Sub
        samplesPerSecond = ReadSamplesPerSecond()
        With FormRegistry.PlayerForm.MediaPlayer.Ctlcontrols
            .currentPosition = rangeStart / samplesPerSecond
            .play()
        End With
        StopAt = (rangeEnd + 1) / samplesPerSecond
        EndTimer.Start()
    End Sub

    ''' <summary>
    ''' The player stops once it passes the end of the range; a pause keeps the end waiting, and a
    ''' player stopped otherwise ends the wait.
    ''' </summary>
    Friend Sub OnEndTick(ByVal sender As Object, ByVal e As System.EventArgs) Handles EndTimer.Tick
        With FormRegistry.PlayerForm.MediaPlayer
            If .playState = WMPLib.WMPPlayState.wmppsPaused Then Exit Sub
            If .playState = WMPLib.WMPPlayState.wmppsPlaying Then
                If .Ctlcontrols.currentPosition < StopAt Then Exit Sub
                PlaybackControl.StopPlayback()
            End If
        End With
        EndTimer.Stop()
    End Sub

    ''' <summary>
    ''' Samples per second of the recording, from its WAV header.
    ''' </summary>
    Friend Function ReadSamplesPerSecond() As Integer
        Using reader As New System.IO.BinaryReader(System.IO.File.OpenRead(EncodingOptions.WaveFilePath))
            reader.BaseStream.Position = 24
            Return reader.ReadInt32()
        End Using
    End Function

    ''' <summary>
    ''' The time, in milliseconds, of sample samples of the recording; 0 while no recording is written.
    ''' </summary>
    Friend Function ToMilliseconds(ByVal samples As Integer) As Integer
        If Not System.IO.File.Exists(EncodingOptions.WaveFilePath) Then Return 0
        Return CInt(CLng(samples) * 1000 \ ReadSamplesPerSecond())
    End Function
End Module

Friend Module WaveConverter
    ''' <summary>
    ''' Copies the file to an unused short (8.3) .wav name in the temporary folder, which becomes
    ''' EncodingOptions.PlayFileName.
    ''' </summary>
    Friend Sub Convert(ByVal filePath As String)
        Dim number As Integer = 0
        Do
            number += 1
            EncodingOptions.PlayFileName = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "PLAY" & number.ToString("0000") & ".wav")
        Loop While System.IO.File.Exists(EncodingOptions.PlayFileName)
        System.IO.File.Copy(filePath, EncodingOptions.PlayFileName)
    End Sub
End Module

Friend Module WaveDisplay
    ''' <summary>
    ''' Repaints the range slider, which shows the recording.
    ''' </summary>
    Friend Sub Redraw()
        StatusWindow.StatusPanel.Surface.Invalidate()
    End Sub
End Module

Friend Module FadeTimes
    Friend Duration As Integer
End Module
