' State and services of the page loop (General.RunPage) and of the General helpers.

Friend Module Clock
    ''' <summary>
    ''' Milliseconds since the system started.
    ''' </summary>
    Friend Sub GetTicks(ByRef ticks As Long)
        ticks = Environment.TickCount
    End Sub
End Module

Friend Module MainScreen
    ''' <summary>
    ''' Drift in milliseconds below which a timed sound or video is not checked for its end.
    ''' </summary>
    Friend SyncTolerance As Long
End Module

Friend Module SyncLimits
    ''' <summary>
    ''' Drift in milliseconds between the sound position and the clock that forces a resync (and
    ''' ends a playing video). None by default: a sound or video goes on until its device reports
    ''' its end.
    ''' </summary>
    Friend MaxDrift As Long = Long.MaxValue
End Module

Friend Module PageControl
    Friend EndRequested As Boolean
    Friend PageDuration As Integer
End Module

Friend Module PageKeyState
    Friend Key As Integer
End Module

Friend Module PageFlusher
    ''' <summary>
    ''' The files of the page GetPageContent looked at last: its sound (PageMedia.SoundFiles),
    ''' animation (the frame entry numbered as the page) and video (the video entry numbered as the
    ''' page); "" when the page has none.
    ''' </summary>
    Friend SoundFile As String = ""
    Friend AnimationFile As String = ""
    Friend VideoFile As String = ""

    ''' <summary>
    ''' Tells which media the page has.
    ''' </summary>
    Friend Sub GetPageContent(ByVal pageKey As Integer, ByRef hasSound As Boolean, ByRef hasAnimation As Boolean, ByRef hasVideo As Boolean)
        SoundFile = ""
        AnimationFile = ""
        VideoFile = ""
        If PageMedia.SoundFiles IsNot Nothing AndAlso pageKey >= 0 AndAlso pageKey <= PageMedia.SoundFiles.Length - 1 Then
            If PageMedia.SoundFiles(pageKey) IsNot Nothing Then SoundFile = PageMedia.SoundFiles(pageKey)
        End If
        FindEntryFile(FrameData.Frames, pageKey, AnimationFile)
        FindEntryFile(VideoData.Videos, pageKey, VideoFile)
        hasSound = SoundFile.Length > 0
        hasAnimation = AnimationFile.Length > 0
        hasVideo = VideoFile.Length > 0
        ' The page's frame (RecordLoader.LoadFrames) gives its time, from its start to its end
        ' time, and how its clip loops: LoopCount times, the page ending after the last unless
        ' the frame is looped.
        Dim frame As New PieceTypes.FrameRecord
        If CellTable.Frames IsNot Nothing AndAlso pageKey >= 1 AndAlso pageKey <= Math.Min(RecordHeader.FrameCount, CellTable.Frames.Length - 1) Then frame = CellTable.Frames(pageKey)
        PageControl.PageDuration = frame.EndTime - frame.StartTime
        GameBoard.VideoLoops = frame.LoopCount
        GameBoard.StopAtEnd = Not frame.IsLooped
    End Sub

    Private Sub FindEntryFile(ByVal entries() As PieceTypes.EntryRecord, ByVal number As Integer, ByRef fileName As String)
        If entries Is Nothing Then Return
        For Each entry As PieceTypes.EntryRecord In entries
            If entry.Number = number AndAlso Not String.IsNullOrEmpty(entry.FilePath) Then
                fileName = entry.FilePath
                Return
            End If
        Next
    End Sub

    ''' <summary>
    ''' What a board item of kind 9 (a picture item of ImageData.Images) carries: a video clip of
    ''' the same number, a picture, and whether it needs the focus (an item with a frame).
    ''' </summary>
    Friend Sub Inspect(ByVal itemId As Integer, ByRef hasVideo As Boolean, ByRef hasImage As Boolean, ByRef needsFocus As Boolean)
        Dim videoFile As String = ""
        hasVideo = False
        hasImage = False
        needsFocus = False
        If ImageData.Images Is Nothing OrElse itemId < 0 OrElse itemId > ImageData.Images.Length - 1 Then Return
        With ImageData.Images(itemId)
            FindEntryFile(VideoData.Videos, .Number, videoFile)
            hasVideo = videoFile.Length > 0
            hasImage = Not String.IsNullOrEmpty(.PictureFile)
            needsFocus = .HasFrame
        End With
    End Sub

    ''' <summary>
    ''' Writes out the page data the refresh timer found pending: the board is repainted.
    ''' </summary>
    Friend Sub Flush()
        PageFlags.Pending = False
        If FormRegistry.PlayerForm IsNot Nothing Then FormRegistry.PlayerForm.BoardCanvas.Invalidate()
    End Sub

    ''' <summary>
    ''' Lets a sound handle play out before it is released.
    ''' </summary>
    Friend Sub Flush(ByVal handle As Integer)
        Dim status As Integer
        Do
            ChannelStatus.GetStatus(handle, status)
            If status <> 526 Then Exit Do
            Application.DoEvents()
        Loop
    End Sub

    ''' <summary>
    ''' Releases the device of a sound or clip handle.
    ''' </summary>
    Friend Sub Close(ByVal handle As Integer)
        AudioLoader.Close(handle)
    End Sub
End Module

Friend Module MediaStarter
    ''' <summary>
    ''' Starts the media GetPageContent found: the sound (Unused.Handle, whose end the page loop
    ''' watches: GameBoard.SoundSync), the animation (AnimationControl.Handle) and the video
    ''' (VideoSettings.MediaHandle, the watched clip when the page has no sound).
    ''' </summary>
    Friend Sub BeginPage(ByVal hasSound As Boolean, ByVal hasAnimation As Boolean, ByVal hasVideo As Boolean)
        Dim result As Integer
        GameBoard.SoundSync = hasSound
        If hasSound Then
            AudioControl.StopSound()
            AudioLoader.Load(PageFlusher.SoundFile, 1, Unused.Handle)
            AudioPlayer.Play(Unused.Handle, 1, -1, result)
        End If
        If hasAnimation Then
            AnimationControl.StopAnimation()
            AudioLoader.Load(PageFlusher.AnimationFile, 2, AnimationControl.Handle)
            AudioPlayer.Play(AnimationControl.Handle, 2, -1, result)
        End If
        If hasVideo Then
            VideoControl.CloseVideo()
            VideoState.VideoPlayer = New MediaPlayerHandle
            AudioLoader.Load(PageFlusher.VideoFile, 3, VideoState.VideoPlayer.Handle)
            VideoSettings.MediaHandle = VideoState.VideoPlayer.Handle
            If Not hasSound Then Unused.Handle = VideoSettings.MediaHandle
            AudioPlayer.Play(VideoSettings.MediaHandle, 3, -1, result)
            GameBoard.VideoPlaying = result = 0
        End If
        Clock.GetTicks(FormRegistry.PlayerForm.MediaStartTicks)
    End Sub
End Module

Friend Module PageRenderer
    ''' <summary>
    ''' Stops the media the page started and clears its active flags.
    ''' </summary>
    Friend Sub StopPage(ByVal hasSound As Boolean, ByVal hasAnimation As Boolean, ByVal hasVideo As Boolean)
        General.StopMedia(hasVideo, hasAnimation, hasSound)
        If hasSound Then SoundState.Active = False
        If hasAnimation Then AnimationState.Active = False
        If hasVideo Then VideoState.Active = False
    End Sub

    ''' <summary>
    ''' Shows a page of the player window (kind 1) from the point page, row of the last click: the
    ''' page lineIndex that the item hit there names becomes the active page and is drawn, its
    ''' title shows in the info box, and with animate the page turns with the flip effect (the
    ''' overlay fades in over the window, with the flip sound). With lineIndex -1 nothing was hit:
    ''' the page stays and the info box is cleared.
    ''' </summary>
    Friend Sub ShowPage(ByVal kind As Integer, ByVal page As Integer, ByVal row As Integer, ByVal lineIndex As Integer, ByVal title As String, ByVal animate As Boolean)
        If lineIndex <> -1 Then PageNavigator.OpenPage(lineIndex, True)
        FormRegistry.PlayerForm.InfoBox.Text = title
        If animate Then FormRegistry.PlayerForm.AnimatePageFlip(1, 1)
    End Sub

    Friend Sub FindGlyph(ByVal fontId As Integer, ByVal fontName As String, ByVal charCode As Integer, ByRef found As Boolean, ByRef glyphIndex As Integer)
        found = False
        glyphIndex = -1
    End Sub
End Module

Friend Module SoundState
    Friend Active As Boolean
End Module

Friend Module AnimationState
    Friend Active As Boolean
End Module

Friend Module VideoState
    Friend Active As Boolean
    Friend IsEmbedded As Boolean
    Friend VideoPlayer As MediaPlayerHandle
End Module

Friend Module SoundFlag
    Friend Value As Boolean
End Module

Friend Module AnimationFlag
    Friend Value As Boolean
    Friend FolderName As String
End Module

Friend Module VideoFlag
    Friend Value As Boolean
End Module

''' <summary>
''' The states of the status area's items (the page loop sets items 2, 6 and 13), kept for the
''' status line, which UpdateStatus repaints.
''' </summary>
Friend Module StatusDisplay
    Friend States(20) As Integer

    Friend Sub SetState(ByVal item As Integer, ByVal state As Integer)
        States(item) = state
        UpdateStatus()
    End Sub

    Friend Sub UpdateStatus()
        If MainHost.Main IsNot Nothing Then MainHost.Main.UpdateStatus()
    End Sub
End Module

''' <summary>
''' The video area of the player's board: the page's clip (VideoState.VideoPlayer) and the still
''' picture shown in its place.
''' </summary>
Friend Module VideoControl
    ''' <summary>
    ''' Takes the still picture off the board.
    ''' </summary>
    Friend Sub Reset()
        FormRegistry.PlayerForm.BoardCanvas.BackgroundImage = Nothing
    End Sub

    Friend Sub ShowPicture(ByVal picture As Image)
        With FormRegistry.PlayerForm.BoardCanvas
            .BackgroundImageLayout = ImageLayout.Zoom
            .BackgroundImage = picture
        End With
    End Sub

    ''' <summary>
    ''' Plays the page's clip again from its start, as the running clip (phase 2).
    ''' </summary>
    Friend Sub PlayClip()
        Dim result As Integer
        If Not AudioLoader.IsValid(VideoSettings.MediaHandle) Then
            ' The board reset after the opening clip released its device: the clip opens again.
            AudioLoader.Load(PageFlusher.VideoFile, 3, VideoSettings.MediaHandle)
            If VideoState.VideoPlayer IsNot Nothing Then VideoState.VideoPlayer.Handle = VideoSettings.MediaHandle
        End If
        If Unused.Handle = Integer.MinValue Then Unused.Handle = VideoSettings.MediaHandle
        AudioPlayer.Play(VideoSettings.MediaHandle, 3, -1, result)
        GameBoard.VideoPlaying = result = 0
        GameBoard.VideoPhase = 2
        Clock.GetTicks(FormRegistry.PlayerForm.MediaStartTicks)
    End Sub

    Friend Sub CloseVideo()
        If VideoState.VideoPlayer IsNot Nothing Then
            VideoState.VideoPlayer.Release()
            VideoState.VideoPlayer.Clear()
            VideoState.VideoPlayer = Nothing
        End If
        If Unused.Handle = VideoSettings.MediaHandle Then Unused.Handle = Integer.MinValue
        VideoSettings.MediaHandle = Integer.MinValue
        GameBoard.VideoPlaying = False
    End Sub
End Module

''' <summary>
''' The opening clip has played: the page's clip runs.
''' </summary>
Friend Module VideoOpen
    Friend Sub Complete()
        VideoControl.PlayClip()
    End Sub
End Module

''' <summary>
''' The closing clip has played: the clip is closed.
''' </summary>
Friend Module VideoEnd
    Friend Sub Complete()
        VideoControl.CloseVideo()
    End Sub
End Module

''' <summary>
''' The start clip has played: the page's clip runs.
''' </summary>
Friend Module VideoStart
    Friend Sub Complete()
        VideoControl.PlayClip()
    End Sub
End Module

Friend Module SlideShow
    Friend Enabled As Boolean
End Module

Friend Module SlideState
    Friend Showing As Boolean
End Module

Friend Module SlideWindow
    ''' <summary>
    ''' The picture file of picture item imageIndex (ImageData.Images), fitted into area; an item
    ''' whose file is missing or is no picture draws nothing.
    ''' </summary>
    Friend Sub DrawPicture(ByVal imageIndex As Integer, ByVal area As Rectangle)
        Dim found, loaded As Boolean
        Dim picture As Bitmap = Nothing
        PictureLoader.LoadPicture(ImageData.Images(imageIndex).PictureFile, found, loaded, picture)
        If Not loaded Then Exit Sub
        ImageHelpers.DrawImageFit(area, picture)
        picture.Dispose()
    End Sub
End Module

Friend Module AutoSound
    Friend Enabled As Boolean
    Friend ShapePoints As Integer
End Module

Friend Module PlayerPrefs
    Friend RepeatSound As Boolean
    Friend CircleShape() As Single
End Module

Friend Module SoundControl
    Friend Restart As Boolean
End Module

Friend Module SoundLoop
    Friend Enabled As Boolean
End Module

Friend Module SoundSync
    ''' <summary>
    ''' Brings the page's timing back to its sound (Unused.Handle). A sound that has ended starts
    ''' again when it loops, waits in step mode, and otherwise ends the page; a sound that still
    ''' plays moves the start tick so that the clock and the sound position agree.
    ''' </summary>
    Friend Sub Resync()
        Dim finished As Boolean
        Dim position, result As Integer
        Dim nowTicks As Long
        FormRegistry.PlayerForm.CheckStatus(finished)
        Clock.GetTicks(nowTicks)
        If Not finished Then
            ChannelStatus.GetPosition(Unused.Handle, position)
            FormRegistry.PlayerForm.MediaStartTicks = nowTicks - position
            Return
        End If
        If SoundLoop.Enabled Then
            AudioPlayer.Play(Unused.Handle, 1, -1, result)
            FormRegistry.PlayerForm.MediaStartTicks = nowTicks
            GameBoard.SoundLooped = True
            Return
        End If
        If GameBoard.StepMode Then
            GameBoard.SoundPaused = True
            Return
        End If
        PageControl.EndRequested = True
    End Sub
End Module

''' <summary>
''' The click sounds are SoundAssets.FileNames(sound).
''' </summary>
Friend Module ClickSound
    Friend Handle As Integer = Integer.MinValue

    ''' <summary>
    ''' Waits delay milliseconds, then plays the sound count times, each time to its end.
    ''' </summary>
    Friend Sub Play(ByVal sound As Integer, ByVal delay As Integer, ByVal count As Integer)
        Dim startTicks, nowTicks As Long
        Dim result As Integer
        If SoundAssets.FileNames Is Nothing OrElse sound > SoundAssets.FileNames.Length - 1 Then Return
        If String.IsNullOrEmpty(SoundAssets.FileNames(sound)) Then Return
        Clock.GetTicks(startTicks)
        Do
            Clock.GetTicks(nowTicks)
        Loop While nowTicks - startTicks < delay
        AudioLoader.Close(Handle)
        AudioLoader.Load(SoundAssets.FileNames(sound), 1, Handle)
        For i As Integer = 1 To count
            If i > 1 Then PageFlusher.Flush(Handle)
            AudioPlayer.Play(Handle, 1, -1, result)
        Next
    End Sub
End Module

Friend Module ScreenPainter
    Friend Sub PaintRegion(ByVal area As Region)
        FormRegistry.PlayerForm.BoardCanvas.Invalidate(area)
    End Sub

    Friend Sub Redraw()
        FormRegistry.PlayerForm.BoardCanvas.Invalidate()
    End Sub
End Module

Friend Module PauseState
    Friend Paused As Boolean
End Module

' Keys pressed while the page plays; handlers set them during DoEvents.

Friend Module NavState
    Friend EscapePressed As Boolean
End Module

Friend Module NavKeys
    Friend PreviousPressed As Boolean
End Module

Friend Module LastKey
    Friend Pressed As Boolean
End Module

Friend Module HelpKey
    Friend Pressed As Boolean
End Module

Friend Module QuitKey
    Friend Pressed As Boolean
End Module

Friend Module MenuKey
    Friend Pressed As Boolean
End Module

''' <summary>
''' The lesson's pages are numbered 1 to GameBoard.PageCount.
''' </summary>
Friend Module Navigator
    ''' <summary>
    ''' Makes page the current page, kept within the lesson; show also selects it in the player.
    ''' </summary>
    Friend Sub GoToPage(ByVal page As Integer, ByVal show As Boolean)
        If page > GameBoard.PageCount Then page = GameBoard.PageCount
        If page < 1 Then page = 1
        If show Then
            FormRegistry.PlayerForm.SelectPage(page)
        Else
            GameBoard.CurrentPage = page
        End If
    End Sub

    ''' <summary>
    ''' Opens item (the paged list's row: its entry, named as the row, in the archive at itemPath)
    ''' and goes to its first page; item -1 (no row hit) opens nothing.
    ''' </summary>
    Friend Sub OpenItem(ByVal kind As Integer, ByVal x As Integer, ByVal y As Integer, ByVal item As Integer, ByVal itemPath As String, ByVal openNow As Boolean)
        If item = -1 OrElse Not openNow Then Exit Sub
        MediaPlayerHelpers.StartPlayback(itemPath, kind, GameBoard.GroupNames(item), x, y, LookupTables.RecordCount, -1)
    End Sub
End Module

Friend Module PageLinks
    Friend Targets() As Integer

    ''' <summary>
    ''' Target page of a link kind (27 first page, 28 last page).
    ''' </summary>
    Friend Sub FindPage(ByVal linkKind As Integer, ByRef page As Integer)
        If linkKind = 27 Then page = 1
        If linkKind = 28 Then page = GameBoard.PageCount
    End Sub

    ''' <summary>
    ''' Shows the page link of the player's page box index lit or plain.
    ''' </summary>
    Friend Sub SetHighlight(ByVal index As Integer, ByVal highlighted As Boolean)
        GameBoard.PageState(index) = If(highlighted, 1, 0)
        FormRegistry.PlayerForm.BoardCanvas.Invalidate()
    End Sub
End Module

Friend Module MenuLinks
    ''' <summary>
    ''' The page a menu entry's target names (kind 1: the page whose key in
    ''' TeacherPlayerSettings.PageOrder is the target); a target no page has is taken as the page
    ''' number itself.
    ''' </summary>
    Friend Sub FindPage(ByVal kind As Integer, ByVal target As Integer, ByRef page As Integer)
        page = target
        If kind <> 1 OrElse TeacherPlayerSettings.PageOrder Is Nothing Then Return
        For index As Integer = 1 To TeacherPlayerSettings.PageOrder.Length - 1
            If TeacherPlayerSettings.PageOrder(index) = target Then
                page = index
                Return
            End If
        Next
    End Sub
End Module

Friend Module PageLayout
    ''' <summary>
    ''' Lays the player window out again for its new size, and keeps the size that was laid out.
    ''' </summary>
    Friend Sub Recalculate()
        ClipLimits.LastWidth = StateMap.CurrentWidth
        LastHeight.Value = WindowState.CurrentHeight
        VideoSettings.LastLeft = FrameCounter.CurrentLeft
        ResizeHelper.Prepare()
    End Sub
End Module

Friend Module ViewRefresher
    Friend Sub Repaint()
        Refresh(1)
    End Sub

    ''' <summary>
    ''' Repaints the player window (mode 1) or only its board (mode 2).
    ''' </summary>
    Friend Sub Refresh(ByVal mode As Integer)
        If mode = 2 Then
            FormRegistry.PlayerForm.BoardCanvas.Invalidate()
        Else
            FormRegistry.PlayerForm.Invalidate(True)
        End If
    End Sub
End Module

Friend Module WindowState
    Friend CurrentHeight As Integer
    Friend Rotation As Single
End Module

Friend Module LastHeight
    Friend Value As Integer
End Module

Friend Module ImageHelpers
    ''' <summary>
    ''' The room the player window's frame takes around the board: the side panel on the left, the
    ''' scroll bar on the right and the navigation bar below, each only while shown.
    ''' </summary>
    Friend Sub GetImageSizes(ByRef leftWidth As Integer, ByRef rightWidth As Integer, ByRef bottomHeight As Integer)
        With FormRegistry.PlayerForm
            leftWidth = If(.SidePanel.Visible, .SidePanel.Width, 0)
            rightWidth = If(.SideScrollBar.Visible, .SideScrollBar.Width, 0)
            bottomHeight = If(.NavigationPanel.Visible, .NavigationPanel.Height, 0)
        End With
    End Sub

    ''' <summary>
    ''' Auto-advance: once the page has been shown PageControl.PageDuration milliseconds since
    ''' lastTick, the page ends. A lastTick of 0 starts the wait now.
    ''' </summary>
    Friend Sub WaitNextFrame(ByRef lastTick As Long)
        Dim nowTicks As Long
        Clock.GetTicks(nowTicks)
        If lastTick = 0 Then lastTick = nowTicks
        If nowTicks - lastTick >= PageControl.PageDuration Then
            lastTick = nowTicks
            PageControl.EndRequested = True
        End If
    End Sub

    ''' <summary>
    ''' Draws the image on the board, scaled to fit the area with its proportions kept, centred.
    ''' </summary>
    Friend Sub DrawImageFit(ByVal area As Rectangle, ByVal picture As Image)
        Dim scale As Single
        Dim width, height As Integer
        If picture Is Nothing OrElse picture.Width = 0 OrElse picture.Height = 0 Then Exit Sub
        scale = Math.Min(CSng(area.Width) / picture.Width, CSng(area.Height) / picture.Height)
        width = CInt(picture.Width * scale)
        height = CInt(picture.Height * scale)
        GameBoard.Surface.DrawImage(picture, area.Left + (area.Width - width) \ 2, area.Top + (area.Height - height) \ 2, width, height)
    End Sub
End Module

Friend Module DisplayMode
    Friend IsFullScreen As Boolean
    Friend IsWide As Boolean
End Module

' Clip playback (General.PlayNamedClip)

Friend Module MediaPlayback
    ''' <summary>
    ''' The device of the segment last played without waiting; Integer.MinValue when none.
    ''' </summary>
    Friend Handle As Integer = Integer.MinValue

    ''' <summary>
    ''' Plays the segment of a clip file from startPosition (moved by offset) to endPosition, in
    ''' milliseconds, on a device of its own; with wait the call returns once the segment has played.
    ''' played tells whether it started, message holds the MCI error text when it did not.
    ''' </summary>
    Friend Sub PlaySegment(ByVal player As AudioPlayerForm, ByVal device As Integer, ByVal wait As Boolean, ByVal fade As Boolean, ByVal offset As Long, ByVal reserved As Integer, ByVal fileName As String, ByVal endPosition As Integer, ByVal loops As Integer, ByVal startPosition As Integer, ByVal length As Integer, ByVal fadeLength As Integer, ByVal volume As Integer, ByRef played As Boolean, ByRef message As String)
        Dim result As Integer
        played = False
        message = ""
        AudioLoader.Close(Handle)
        AudioLoader.Load(fileName, 1, Handle)
        If Handle = Integer.MinValue Then Return
        MciParams.PlayParms.dwFrom = startPosition + CInt(offset)
        MciParams.PlayParms.dwTo = endPosition
        ' MCI_PLAY with MCI_FROM Or MCI_TO.
        result = CanvasTools.mciSendCommandPlay(Handle, &H806, 12, MciParams.PlayParms)
        If result <> 0 Then
            message = Space(128)
            NativeMethods.mciGetErrorString(result, message, Len(message))
            message = Split(message, vbNullChar)(0)
            AudioLoader.Close(Handle)
            Handle = Integer.MinValue
            Return
        End If
        played = True
        If wait Then PageFlusher.Flush(Handle)
    End Sub
End Module

Friend Module AudioOutput
    Friend Device As Integer
End Module

Friend Module ClipFiles
    Friend FileNames() As String
End Module

Friend Module ClipTiming
    Friend ClipLengths() As Integer
End Module

Friend Module FadeSettings
    Friend FadeLengths() As Integer
    Friend ItemCount As Integer
End Module

Friend Module ClipFlags
    Friend Volumes() As Integer
End Module

' Entry tables (General.GetEntryData)

Friend Module FrameData
    Friend Frames() As PieceTypes.EntryRecord
End Module

Friend Module PageData
    Friend Pages() As PieceTypes.EntryRecord
End Module

Friend Module ImageData
    Friend Images() As PieceTypes.EntryRecord
    Friend Viewer As AudioPlayerForm
End Module

Friend Module VideoData
    Friend Videos() As PieceTypes.EntryRecord
    Friend Player As AxWMPLib.AxWindowsMediaPlayer
    Friend LoadedCount As Integer
End Module

Friend Module CaptionData
    Friend Captions() As PieceTypes.EntryRecord
End Module

' Media stop (General.StopMedia)

Friend Module AnimationControl
    ''' <summary>
    ''' The device of the page's animation; Integer.MinValue when none.
    ''' </summary>
    Friend Handle As Integer = Integer.MinValue

    Friend Sub StopAnimation()
        AudioLoader.Close(Handle)
        Handle = Integer.MinValue
    End Sub
End Module

Friend Module AudioControl
    ''' <summary>
    ''' Stops and closes the page's sound (Unused.Handle), unless that is the video's clip.
    ''' </summary>
    Friend Sub StopSound()
        If Unused.Handle = VideoSettings.MediaHandle Then Return
        AudioLoader.Close(Unused.Handle)
        Unused.Handle = Integer.MinValue
    End Sub
End Module

' Shape parameters (General.LoadShapeParameters)

Friend Module ShapeStats
    Friend Count As Integer
End Module

Friend Module ShapeTables
    Friend Ellipse() As Single
    Friend Marks() As Integer
End Module

Friend Module ShapeState
    Friend Arrow() As Single
    Friend PointCount As Integer
End Module

Friend Module PolygonSettings
    Friend PointCount As Integer
End Module

Friend Module StarShape
    Friend Values() As Single
End Module

Friend Module ShiftState
    Friend ShiftY As Integer
End Module

' Board item drawing (General.DrawItem)

Friend Module ItemBounds
    ''' <summary>
    ''' The item's whole bounds, its border included (BoardLayout.GetInnerBounds gives the part
    ''' inside the border).
    ''' </summary>
    Friend Sub GetBounds(ByVal kind As Integer, ByVal index As Integer, ByRef bounds As Rectangle)
        MediaPlayerHelpers.GetItemBounds(kind, index, bounds)
    End Sub
End Module

Friend Module PlaceholderPainter
    ''' <summary>
    ''' Marks the area of an item that has no picture.
    ''' </summary>
    Friend Sub Draw(ByVal area As Rectangle)
    End Sub
End Module

Friend Module Backgrounds
    ''' <summary>
    ''' Fills area with a gradient from fillColor at the top to white at the bottom.
    ''' </summary>
    Friend Sub FillGradient(ByVal area As Rectangle, ByVal fillColor As Color)
        If area.Width <= 0 OrElse area.Height <= 0 Then Exit Sub
        Using fill As New Drawing2D.LinearGradientBrush(area, fillColor, Color.White, Drawing2D.LinearGradientMode.Vertical)
            GameBoard.Surface.FillRectangle(fill, area)
        End Using
    End Sub
End Module

' Folders (General.GetMediaFolder)

Friend Module AppPaths
    Friend BaseFolder As String

    Friend Function Combine(ByVal kind As Integer, ByVal fileName As String) As String
        Return General.GetMediaFolder(kind) & fileName
    End Function
End Module

Friend Module DataPaths
    Friend SubFolder As String
End Module

' Classes rather than modules: a module member named Path would hide System.IO.Path.

Friend NotInheritable Class ImageFolders
    Friend Shared Path As String
    Friend Shared ItemKind As Integer
End Class

Friend NotInheritable Class SoundFolders
    Friend Shared Path As String
    Friend Shared Count As Integer
End Class

' Statistics (General.RecordEntry)

Friend Module Totals
    Friend TotalDuration As Integer
    Friend Values() As Integer
End Module

Friend Module PictureCounts
    Friend Photos As Integer
End Module

Friend Module ArrayTools
    Friend Sub ResizeNames(ByRef names() As String, ByVal upperBound As Integer)
        ReDim Preserve names(upperBound)
    End Sub
End Module

Friend Module NoteNames
    Friend Items() As String
End Module

Friend Module CurrentNote
    Friend Name As String
End Module

Friend Module TimeMarks
    Friend Values() As Integer
End Module

Friend Module ExtraCounts
    Friend Items As Integer
End Module

' Text measurement (General.MeasureTextScale)

Friend Module RecordTools
    Friend Sub CopyTextBox(ByRef target As PieceTypes.TextBoxRecord, ByVal source As PieceTypes.TextBoxRecord)
        target = source
    End Sub
End Module

Friend Module GlyphTable
    Friend Heights() As Integer
End Module

' Counters

Friend Module LookupStats
    Friend SearchCount As Integer
End Module

Friend Module WaitStats
    Friend WaitTime As Integer
End Module

Friend Module TimeOffset
    Friend Value As Single
End Module
