' Stand-in for the Windows Media Player ActiveX control (AxWMPLib / WMPLib), which cannot be had here.
' It keeps the player's state (URL, play state, position), raises PlayStateChange and MediaError as
' the control would, and plays nothing: a WAV file's length comes from its header, any other file
' counts as having no length, so it ends as soon as it starts.
Imports System.IO

Namespace WMPLib

    Friend Enum WMPPlayState
        wmppsUndefined = 0
        wmppsStopped = 1
        wmppsPaused = 2
        wmppsPlaying = 3
        wmppsScanForward = 4
        wmppsScanReverse = 5
        wmppsBuffering = 6
        wmppsWaiting = 7
        wmppsMediaEnded = 8
        wmppsTransitioning = 9
        wmppsReady = 10
        wmppsReconnecting = 11
        wmppsLast = 12
    End Enum

End Namespace

Namespace AxWMPLib

    Friend Class _WMPOCXEvents_PlayStateChangeEvent
        Friend newState As Integer
        Friend Sub New(ByVal state As Integer)
            newState = state
        End Sub
    End Class

    Friend Class _WMPOCXEvents_MediaErrorEvent
        Friend pMediaObject As Object
        Friend Sub New(ByVal mediaObject As Object)
            pMediaObject = mediaObject
        End Sub
    End Class

    Friend Class PlayerControls
        Private ReadOnly _owner As AxWindowsMediaPlayer
        Private _position As Double
        Private _startTicks As Integer

        Friend Sub New(ByVal owner As AxWindowsMediaPlayer)
            _owner = owner
        End Sub

        Friend Property currentPosition As Double
            Get
                If _owner.playState = WMPLib.WMPPlayState.wmppsPlaying Then
                    Return Math.Min(_owner.Duration, _position + (Environment.TickCount - _startTicks) / 1000.0)
                End If
                Return _position
            End Get
            Set(ByVal value As Double)
                _position = Math.Max(0, Math.Min(_owner.Duration, value))
                _startTicks = Environment.TickCount
            End Set
        End Property

        Friend Sub play()
            If _owner.URL = "" Then Return
            If _position >= _owner.Duration Then _position = 0
            _startTicks = Environment.TickCount
            _owner.ChangeState(WMPLib.WMPPlayState.wmppsPlaying)
        End Sub

        Friend Sub pause()
            If _owner.playState <> WMPLib.WMPPlayState.wmppsPlaying Then Return
            _position = currentPosition
            _owner.ChangeState(WMPLib.WMPPlayState.wmppsPaused)
        End Sub

        Friend Sub [stop]()
            _position = 0
            _owner.ChangeState(WMPLib.WMPPlayState.wmppsStopped)
        End Sub
    End Class

    Friend Class PlayerSettings
        Friend rate As Double = 1
    End Class

    Friend Class AxWindowsMediaPlayer
        Inherits Control

        Friend Event PlayStateChange(ByVal sender As Object, ByVal e As _WMPOCXEvents_PlayStateChangeEvent)
        Friend Event MediaError(ByVal sender As Object, ByVal e As _WMPOCXEvents_MediaErrorEvent)

        Friend ReadOnly Ctlcontrols As PlayerControls
        Friend ReadOnly settings As New PlayerSettings
        Friend Duration As Double
        Private _url As String = ""
        Private _state As WMPLib.WMPPlayState = WMPLib.WMPPlayState.wmppsUndefined
        Private WithEvents _clock As New Timer With {.Interval = 50}

        Friend Sub New()
            Ctlcontrols = New PlayerControls(Me)
        End Sub

        Friend ReadOnly Property playState As WMPLib.WMPPlayState
            Get
                Return _state
            End Get
        End Property

        ''' <summary>
        ''' Setting a file starts it, as the control does with autoStart on; a file that cannot be
        ''' read raises MediaError.
        ''' </summary>
        Friend Property URL As String
            Get
                Return _url
            End Get
            Set(ByVal value As String)
                If _state = WMPLib.WMPPlayState.wmppsPlaying OrElse _state = WMPLib.WMPPlayState.wmppsPaused Then Ctlcontrols.stop()
                _url = If(value, "")
                Duration = 0
                Ctlcontrols.currentPosition = 0
                If _url = "" Then Return
                If Not File.Exists(_url) Then
                    RaiseEvent MediaError(Me, New _WMPOCXEvents_MediaErrorEvent(_url))
                    Return
                End If
                Duration = WaveLength(_url)
                ChangeState(WMPLib.WMPPlayState.wmppsTransitioning)
                Ctlcontrols.play()
            End Set
        End Property

        Friend Sub ChangeState(ByVal state As WMPLib.WMPPlayState)
            _state = state
            _clock.Enabled = state = WMPLib.WMPPlayState.wmppsPlaying
            RaiseEvent PlayStateChange(Me, New _WMPOCXEvents_PlayStateChangeEvent(state))
        End Sub

        ''' <summary>
        ''' Ends the media once its length has passed, reporting MediaEnded and then Stopped.
        ''' </summary>
        Friend Sub CheckEnd() Handles _clock.Tick
            If _state <> WMPLib.WMPPlayState.wmppsPlaying OrElse Ctlcontrols.currentPosition < Duration Then Return
            ChangeState(WMPLib.WMPPlayState.wmppsMediaEnded)
            Ctlcontrols.currentPosition = 0
            ChangeState(WMPLib.WMPPlayState.wmppsStopped)
        End Sub

        ''' <summary>
        ''' Seconds of sound in a RIFF/WAVE file (data bytes over bytes per second); 0 for anything else.
        ''' </summary>
        Friend Shared Function WaveLength(ByVal path As String) As Double
            Try
                Using reader As New BinaryReader(File.OpenRead(path))
                    If reader.BaseStream.Length < 12 OrElse New String(reader.ReadChars(4)) <> "RIFF" Then Return 0
                    reader.ReadInt32()
                    If New String(reader.ReadChars(4)) <> "WAVE" Then Return 0
                    Dim bytesPerSecond As Integer = 0
                    Do While reader.BaseStream.Position + 8 <= reader.BaseStream.Length
                        Dim chunk As String = New String(reader.ReadChars(4))
                        Dim size As Integer = reader.ReadInt32()
                        If chunk = "fmt " Then
                            reader.ReadInt32()
                            reader.ReadInt32()
                            bytesPerSecond = reader.ReadInt32()
                            reader.BaseStream.Seek(size - 12, SeekOrigin.Current)
                        ElseIf chunk = "data" Then
                            If bytesPerSecond = 0 Then Return 0
                            Return size / bytesPerSecond
                        Else
                            reader.BaseStream.Seek(size, SeekOrigin.Current)
                        End If
                    Loop
                End Using
            Catch ex As IOException
            End Try
            Return 0
        End Function
    End Class

End Namespace
