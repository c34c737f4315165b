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
    Friend Sub Clear(ByVal mode As Integer)
    End Sub
End Module

Friend Module RecorderState
    Friend IsActive As Boolean
End Module

Friend Module RunData
    Friend CurrentItem As Integer
    Friend Misses() As Integer
End Module

Friend Module MediaCatalog
    ''' <summary>
    ''' Clip names in case-insensitive order, for MediaUtilities.FindSortedIndex.
    ''' </summary>
    Friend ClipNames(0) As String

    Friend Sub HasMedia(ByVal itemId As Integer, ByVal kind As Integer, ByRef hasMedia As Boolean)
    End Sub

    Friend Sub MarkDirty(ByVal itemId As Integer, ByVal state As Integer)
    End Sub
End Module

Friend Module MediaLauncher
    Friend Sub Start(ByVal mediaType As Integer, ByVal kind As Integer)
    End Sub
End Module

Friend Module MediaRefresher
    Friend Sub Refresh(ByVal mediaType As Integer)
    End Sub
End Module

Friend Module AudioCheck
    Friend Sub Verify(ByRef hasMedia As Boolean)
    End Sub
End Module

Friend Module AudioCues
    Friend Sub Prepare(ByVal itemId As Integer)
    End Sub
End Module

Friend Module MessageCenter
    Friend Sub Show(ByVal messageId As Integer, ByVal mode As Integer)
    End Sub
End Module

Friend Module CursorManager
    Friend Sub SetCursor(ByVal cursorId As Integer)
    End Sub
End Module

Friend Module CursorPainter
    Friend Sub Refresh()
    End Sub
End Module

Friend Module StatusPainter
    Friend Sub Refresh()
    End Sub
End Module

Friend Module ScreenUpdater
    Friend Sub Refresh()
    End Sub
End Module

Friend Module SlideControl
    Friend Sub Advance()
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
    ''' Opens page index: it becomes the active page and is shown.
    ''' </summary>
    Friend Sub OpenPage(ByVal index As Integer, ByVal show As Boolean)
        GameBoard.ActivePage = index
        ShowPage(index, show)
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
    ''' Goes to the record in the alternate (animated) view; Navigator.GoToPage is the plain one.
    ''' </summary>
    Friend Sub ScrollTo(ByVal position As Integer, ByVal show As Boolean)
        Navigator.GoToRecord(position, show)
    End Sub
End Module

Friend Module PageRange
    Friend LastPage As Integer
End Module

Friend Module LayerRenderer
    Friend Sub Render()
    End Sub

    Friend Sub Render(ByVal channel As Integer, ByVal bank As Integer, ByVal startPosition As Long, ByVal length As Long, ByRef finished As Boolean)
    End Sub

    Friend Sub CheckFinished(ByVal mediaType As Integer, ByVal autoUpdate As Integer, ByVal startTicks As Long, ByVal nowTicks As Long, ByRef finished As Boolean)
    End Sub

    Friend Function GetSoundName() As String
        Return ""
    End Function

    Friend Sub DrawBackground(ByVal area As Rectangle)
    End Sub

    Friend Sub OpenExplanation()
    End Sub
End Module

Friend Module PlayerControl
    Friend Sub StopAll()
    End Sub

    Friend Sub ContinuePlay()
    End Sub
End Module

Friend Module MediaQueue
    Friend Sub Clear()
    End Sub
End Module

Friend Module VolumeControl
    Friend Sub Reset()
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
