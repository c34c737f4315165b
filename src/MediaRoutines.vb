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
    ''' Sends an MCI command to the target device and to deviceId when that is another open
    ''' device: 1 pause, 2 resume, 3 stop.
    ''' </summary>
    Friend Sub SendCommand(ByVal command As Integer, ByVal target As Integer, ByVal deviceId As Integer)
        Dim message As Integer
        If command = 1 Then message = &H809
        If command = 2 Then message = &H855
        If command = 3 Then message = &H808
        If message = 0 Then Return
        If AudioLoader.IsValid(target) Then PageState.mciSendCommandGeneric(target, message, 2, MciParams.GenericParams)
        If deviceId <> target AndAlso AudioLoader.IsValid(deviceId) Then PageState.mciSendCommandGeneric(deviceId, message, 2, MciParams.GenericParams)
    End Sub
End Module

Partial Friend Module MediaPlayerHelpers
    ''' <summary>
    ''' Board bounds of an item: kind 1 a cell frame, kinds 2 and 5 a layer (screen or slot),
    ''' kind 4 a board item.
    ''' </summary>
    Friend Sub GetItemBounds(ByVal kind As Integer, ByVal itemIndex As Integer, ByRef area As Rectangle)
        Select Case kind
            Case 1
                With CellTable.Frames(itemIndex)
                    area = New Rectangle(.Left, .Top, .Width, .Height)
                End With
            Case 2, 5
                area = GameBoard.LayerBounds(itemIndex)
            Case 4
                area = GameBoard.ItemBounds(itemIndex)
        End Select
    End Sub

    ''' <summary>
    ''' The whole area of a layer, border included; GetInnerBounds gives the part inside it.
    ''' </summary>
    Friend Sub GetLayerBounds(ByVal kind As Integer, ByVal layer As Integer, ByRef bounds As Rectangle)
        GetItemBounds(kind, layer, bounds)
    End Sub
End Module

Partial Friend Module MediaTools
    ''' <summary>
    ''' The tag screen: while playback runs, plays the current page (General.RunPage), then its
    ''' item phases 5, 7, 9 and 11 (MediaPlayerHelpers.RunPlaybackLoop), and goes on as the page
    ''' ended: the next page after an ended page (playback stops after the last), the page moved to,
    ''' the same page again on replay; Escape, Quit and Exit stop playback. It returns to the
    ''' session loop when playback stops, pauses, a dialog is asked for or key 31, 32 or 33 is
    ''' pressed.
    ''' </summary>
    Friend Sub ShowTags()
        Dim page, result, outcome, nextAction As Integer
        Dim startMode As Integer = -1
        Dim quit As Boolean
        Do While PlaybackState.IsRunning
            page = GameBoard.CurrentPage
            General.RunPage(page, page, PageControl.PageDuration, startMode, result)
            If result = 4 Then
                nextAction = -1
                For Each phase As Integer In New Integer() {5, 7, 9, 11}
                    MediaPlayerHelpers.RunPlaybackLoop(page, page, Unused.Handle, phase, nextAction, outcome)
                    If outcome <> 4 Then Exit For
                Next
                result = outcome
            End If
            quit = QuitKey.Pressed OrElse ExitState.ExitRequested OrElse RegionHolder.ClosingRequested
            InputBuffer.Clear(1)
            InputBuffer.Clear(2)
            If result = 3 OrElse quit Then PlaybackState.IsRunning = False
            If result = 4 Then
                If page >= GameBoard.PageCount Then
                    PlaybackState.IsRunning = False
                Else
                    Navigator.GoToPage(page + 1, True)
                End If
            End If
            If GraphicsState2.IsPaused OrElse MenuFlags.DialogRequested Then Exit Do
            If KeyFlags.Pressed(31) OrElse KeyFlags.Pressed(32) OrElse KeyFlags.Pressed(33) Then Exit Do
        Loop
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
    ''' Exports the sound library (a sound file, or a folder of them) to the folder in the
    ''' recording's format (AudioFormat.FormatType): format 1 keeps WAV files only, any other
    ''' format every file. Files already in the folder are replaced.
    ''' </summary>
    Friend Sub Export(ByVal library As String, ByVal folder As String, ByVal format As Integer)
        Dim files() As String
        If IO.Directory.Exists(library) Then
            files = IO.Directory.GetFiles(library)
        ElseIf IO.File.Exists(library) Then
            files = New String() {library}
        Else
            Return
        End If
        IO.Directory.CreateDirectory(folder)
        For Each file As String In files
            If format = 1 AndAlso Not file.EndsWith(".wav", StringComparison.OrdinalIgnoreCase) Then Continue For
            IO.File.Copy(file, IO.Path.Combine(folder, IO.Path.GetFileName(file)), True)
        Next
    End Sub
End Module

Friend Module BatchConverter
    ''' <summary>
    ''' Converts each track's file of the play list to a playable WAV (WaveConverter.Convert).
    ''' </summary>
    Friend Sub Run()
        For Each trackFile As String In GameBoard.TrackFiles
            If Not String.IsNullOrEmpty(trackFile) Then WaveConverter.Convert(trackFile)
        Next
    End Sub
End Module

Friend Module TrackLoader
    ''' <summary>
    ''' Makes the track the play list picked the current one and plays its file.
    ''' </summary>
    Friend Sub Load(ByVal trackNumber As Integer)
        GameBoard.CurrentTrack = trackNumber
        GameBoard.TrackIndex = trackNumber
        MusicPlayer.Player.Play(GameBoard.TrackFiles(trackNumber), MusicPlayer.Volume)
    End Sub
End Module
