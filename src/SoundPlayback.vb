''' <summary>
''' Sound handles, music and playback options. A handle is the MCI device opened on the sound file
''' (winmm); Integer.MinValue means none.
''' </summary>
Friend Module AudioLoader
    ''' <summary>
    ''' The devices opened and not yet closed.
    ''' </summary>
    Friend OpenHandles As New List(Of Integer)

    Friend Sub Load(ByVal path As String, ByVal mode As Integer, ByRef handle As Integer)
        Dim openParams As MciCommands.OpenParams
        handle = Integer.MinValue
        openParams.lpstrElementName = path
        ' MCI_OPEN (&H803) with MCI_OPEN_ELEMENT (&H200).
        If NativeMethods.mciSendCommandOpen(0, &H803, &H200, openParams) = 0 Then
            handle = openParams.wDeviceID
            OpenHandles.Add(handle)
        End If
    End Sub

    Friend Sub LoadStream(ByVal path As String, ByVal mode As Integer, ByRef handle As Integer)
        Load(path, mode, handle)
    End Sub

    Friend Function IsValid(ByVal handle As Integer) As Boolean
        Return OpenHandles.Contains(handle)
    End Function

    ''' <summary>
    ''' Closes the device (MCI_CLOSE) and forgets it.
    ''' </summary>
    Friend Sub Close(ByVal handle As Integer)
        If Not IsValid(handle) Then Return
        PageState.mciSendCommandGeneric(handle, &H804, 2, MciParams.GenericParams)
        OpenHandles.Remove(handle)
    End Sub
End Module

''' <summary>
''' Play and Start give result 0 when the sound started, otherwise the MCI error code (or 1 for
''' no sound). A position of -1 plays from the start.
''' </summary>
Friend Module AudioPlayer
    Friend Sub Play(ByVal handle As Integer, ByVal channel As Integer, ByVal position As Integer, ByRef result As Integer)
        result = 1
        If Not AudioLoader.IsValid(handle) Then Return
        MciParams.PlayParms.dwFrom = Math.Max(position, 0)
        ' MCI_PLAY (&H806) with MCI_FROM (4).
        result = CanvasTools.mciSendCommandPlay(handle, &H806, 4, MciParams.PlayParms)
    End Sub

    ''' <summary>
    ''' Stops every open sound (MCI_STOP with MCI_WAIT).
    ''' </summary>
    Friend Sub StopChannel(ByVal channel As Integer)
        For Each handle As Integer In AudioLoader.OpenHandles
            PageState.mciSendCommandGeneric(handle, &H808, 2, MciParams.GenericParams)
        Next
    End Sub
End Module

Friend Module AudioChannel
    Friend Sub Start(ByVal handle As Integer, ByVal channel As Integer, ByVal position As Integer, ByRef result As Integer)
        AudioPlayer.Play(handle, channel, position, result)
    End Sub
End Module

Friend Module AudioErrors
    Friend Count As Integer

    Friend Sub Report()
        Count += 1
    End Sub
End Module

''' <summary>
''' Keeps the music (LevelData.MusicHandle) going: every half second a music device that no longer
''' plays is started again.
''' </summary>
Friend Module MusicMonitor
    Friend WithEvents Watch As Timer

    Friend Sub Begin()
        If Watch Is Nothing Then Watch = New Timer With {.Interval = 500}
        Watch.Start()
    End Sub

    Private Sub OnWatch(ByVal sender As Object, ByVal e As EventArgs) Handles Watch.Tick
        Dim status, result As Integer
        ChannelStatus.GetStatus(LevelData.MusicHandle, status)
        If status <> 526 AndAlso status <> 529 Then AudioChannel.Start(LevelData.MusicHandle, -1, -1, result)
    End Sub
End Module

Friend Module MusicPlayer
    ''' <summary>
    ''' Playing the track that is already playing does nothing.
    ''' </summary>
    Friend Class TrackPlayer
        Friend CurrentPath As String
        Friend Handle As Integer = Integer.MinValue

        Friend Sub Play(ByVal path As String, ByVal volume As Integer)
            Dim result As Integer
            If path = CurrentPath AndAlso AudioLoader.IsValid(Handle) Then Return
            CurrentPath = path
            AudioLoader.Load(path, 1, Handle)
            AudioChannel.Start(Handle, -1, -1, result)
        End Sub
    End Class

    Friend Player As New TrackPlayer
    Friend Volume As Integer
End Module

Friend Module MusicTracks
    Friend Function CurrentName() As String
        Return IO.Path.GetFileNameWithoutExtension(GameBoard.TrackFiles(GameBoard.TrackIndex))
    End Function
End Module

Friend Module SoundOptions
    Friend Enabled As Boolean
    Friend MusicEnabled As Boolean
End Module

Friend Module PlaybackFlags
    Friend IsPlaying As Boolean
End Module

Friend Module PlaybackOptions
    Friend KeepTracking As Boolean
    Friend AutoShow As Boolean
End Module

''' <summary>
''' The progress bar of the player window (GameBoard.CurrentPosition, drawn by its PaintPanel)
''' following the sound or clip the playback loop plays.
''' </summary>
Friend Module ProgressDisplay
    Friend Class PositionTracker
        Friend Active As Boolean
        Friend Held As Boolean

        ''' <summary>
        ''' Moves the progress bar to the position the playback loop published last (the clip's
        ''' frame in a clip phase, otherwise the sound's position); a held bar stays.
        ''' </summary>
        Friend Sub UpdatePosition()
            If Held Then Return
            GameBoard.CurrentPosition = If(TimeColumns.CurrentKind = 11, FrameCounter.CurrentFrame, MediaState.AudioPosition)
            FormRegistry.PlayerForm.UpdateProgress()
        End Sub

        Friend Sub SetHold(ByVal hold As Boolean)
            Held = hold
        End Sub
    End Class

    Friend Tracker As PositionTracker

    ''' <summary>
    ''' The bar follows the media again (the playback loop starts a sound or clip, or its shown
    ''' position changed): the tracker is active, no longer held, and moves to the position.
    ''' </summary>
    Friend Sub Reset()
        If Tracker Is Nothing Then Tracker = New PositionTracker
        Tracker.Active = True
        Tracker.Held = False
        Tracker.UpdatePosition()
    End Sub
End Module

Friend Module VideoSettings
    Friend MediaHandle As Integer = Integer.MinValue
    Friend Mode As Integer
    Friend WaveShape() As Single
    Friend ClipStarts() As Integer
    Friend FrameOffsets() As Integer
    Friend LastLeft As Integer
    Friend ShownFrame As Integer
    Friend NormalForeColor As Color
    Friend Captions As String() = New String() {}
End Module
