' Members of the media modules that other files call.

Partial Friend Module AudioTrimmer
    ''' <summary>
    ''' Keeps the whole recording: the range editor runs from its first to its last sample.
    ''' </summary>
    Friend Sub Prepare()
        RangeEditor.Current.SetStart(1)
        RangeEditor.Current.EndDrag(LookupTables.BlockSize)
    End Sub

    Friend Sub Refresh()
        RedrawWave()
    End Sub

    Friend Sub Reset()
        ClearTracks()
    End Sub

    ''' <summary>
    ''' Replays the range chosen in the range editor, leaving the recording whole (the right tool
    ''' button).
    ''' </summary>
    Friend Sub Run()
        FinishRecording(2, RangeEditor.Current.StartValue, RangeEditor.Current.EndValue)
    End Sub

    ''' <summary>
    ''' Trims the recording to the range chosen in the range editor (the trim button and storage
    ''' actions 47 and 48).
    ''' </summary>
    Friend Sub Start()
        FinishRecording(1, RangeEditor.Current.StartValue, RangeEditor.Current.EndValue)
    End Sub

    ''' <summary>
    ''' Sends MCI command number command (1 play, 2 stop, 3 pause, 4 resume) to the device with the
    ''' flags in target; a failure is reported under the command's name. Integer.MinValue means
    ''' there is no device, so nothing is sent.
    ''' </summary>
    Friend Sub SendCommand(ByVal command As Integer, ByVal target As Integer, ByVal deviceId As Integer)
        Dim messages() As Integer = {0, &H806, &H808, &H809, &H855}
        If deviceId = Integer.MinValue Then Exit Sub
        Dim result As Integer = PageState.mciSendCommandGeneric(deviceId, messages(command), target, MciParams.GenericParams)
        If result <> 0 Then
            MciErrors.Report(deviceId, MediaState.CommandNames(command), result)
        End If
    End Sub
End Module

Partial Friend Module MediaPlayerHelpers
    Friend Sub GetItemBounds(ByVal kind As Integer, ByVal itemIndex As Integer, ByRef area As Rectangle)
    End Sub

    Friend Sub GetLayerBounds(ByVal kind As Integer, ByVal layer As Integer, ByRef bounds As Rectangle)
    End Sub
End Module

Partial Friend Module MediaTools
    Friend Sub DrawCaption(ByVal canvas As Graphics, ByVal area As Rectangle)
    End Sub

    Friend Sub ShowTags()
    End Sub

    Friend Sub OpenSolution()
    End Sub

    Friend Sub MeasureLines(ByVal zone As Integer, ByVal item As Integer)
    End Sub
End Module

Partial Friend Module WaveTableState
    ''' <summary>
    ''' Empties the slot, item, cell and link tables of the board and shows the emptied board.
    ''' </summary>
    Friend Sub Reset()
        ClearBoard()
        Refresh()
    End Sub

    ''' <summary>
    ''' Repaints the picture the board is drawn in.
    ''' </summary>
    Friend Sub Refresh()
        MainHost.Main.picVideo.Invalidate()
    End Sub
End Module

' Storage actions and playlist steps of MediaTools.RunStorageAction and RestartPlayback.

Friend Module SoundExporter
    ''' <summary>
    ''' Exports the sound library to the folder in the recording's format (AudioFormat.FormatType).
    ''' </summary>
    Friend Sub Export(ByVal library As String, ByVal folder As String, ByVal format As Integer)
    End Sub
End Module

Friend Module WaveformView
    Friend Sub Render()
    End Sub
End Module

Friend Module BatchConverter
    Friend Sub Run()
    End Sub
End Module

Friend Module TrackLoader
    Friend Sub Load(ByVal trackNumber As Integer)
    End Sub
End Module
