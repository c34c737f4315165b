''' <summary>
''' Sound handles, music and playback options. A handle is an index into AudioLoader.Sounds;
''' Integer.MinValue means none.
''' </summary>
Friend Module AudioLoader
    Friend Sounds As New List(Of System.Media.SoundPlayer)

    Friend Sub Load(ByVal path As String, ByVal mode As Integer, ByRef handle As Integer)
        handle = Integer.MinValue
        Try
            Dim sound As New System.Media.SoundPlayer(path)
            sound.Load()
            Sounds.Add(sound)
            handle = Sounds.Count - 1
        Catch ex As Exception
        End Try
    End Sub

    Friend Sub LoadStream(ByVal path As String, ByVal mode As Integer, ByRef handle As Integer)
        Load(path, mode, handle)
    End Sub

    Friend Function IsValid(ByVal handle As Integer) As Boolean
        Return handle >= 0 AndAlso handle < Sounds.Count
    End Function
End Module

''' <summary>
''' Play and Start give result 0 when the sound started, 1 otherwise.
''' </summary>
Friend Module AudioPlayer
    Friend Sub Play(ByVal handle As Integer, ByVal channel As Integer, ByVal position As Integer, ByRef result As Integer)
        result = 1
        If Not AudioLoader.IsValid(handle) Then Return
        Try
            AudioLoader.Sounds(handle).Play()
            result = 0
        Catch ex As Exception
        End Try
    End Sub

    Friend Sub StopChannel(ByVal channel As Integer)
        For Each sound As System.Media.SoundPlayer In AudioLoader.Sounds
            sound.Stop()
        Next
    End Sub
End Module

Friend Module AudioChannel
    Friend Sub Start(ByVal handle As Integer, ByVal channel As Integer, ByVal position As Integer, ByRef result As Integer)
        result = 1
        If Not AudioLoader.IsValid(handle) Then Return
        Try
            AudioLoader.Sounds(handle).PlayLooping()
            result = 0
        Catch ex As Exception
        End Try
    End Sub
End Module

Friend Module AudioErrors
    Friend Count As Integer

    Friend Sub Report()
        Count += 1
    End Sub
End Module

Friend Module MusicMonitor
    Friend Sub Begin()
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

Friend Module ProgressDisplay
    Friend Class PositionTracker
        Friend Active As Boolean
        Friend Held As Boolean

        Friend Sub UpdatePosition()
        End Sub

        Friend Sub SetHold(ByVal hold As Boolean)
            Held = hold
        End Sub
    End Class

    Friend Tracker As PositionTracker

    Friend Sub Reset()
        If Tracker IsNot Nothing Then Tracker.Held = False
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
