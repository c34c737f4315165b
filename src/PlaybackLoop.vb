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

Friend Module PageNavigator
    Friend Sub ShowPage(ByVal page As Integer, ByVal show As Boolean)
    End Sub

    Friend Sub GetPageOrigin(ByVal page As Integer, ByRef pageX As Integer, ByRef pageY As Integer)
    End Sub

    Friend Sub FlipPage()
    End Sub

    Friend Sub MoveNext()
    End Sub

    Friend Sub OpenPage(ByVal index As Integer, ByVal show As Boolean)
    End Sub
End Module

Friend Module PlaybackControl
    Friend Sub StopPlayback()
    End Sub

    ''' <summary>
    ''' Goes to the record in the alternate (animated) view; Navigator.GoToPage is the plain one.
    ''' </summary>
    Friend Sub ScrollTo(ByVal position As Integer, ByVal show As Boolean)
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
    Friend Sub PlayRange(ByVal rangeStart As Integer, ByVal rangeEnd As Integer)
    End Sub
End Module

Friend Module WaveConverter
    Friend Sub Convert(ByVal filePath As String)
    End Sub
End Module

Friend Module WaveDisplay
    Friend Sub Redraw()
    End Sub
End Module

Friend Module FadeTimes
    Friend Duration As Integer
End Module
