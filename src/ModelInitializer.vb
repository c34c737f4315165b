' Resets the model's interactive state, and separately starts playback of up to five sound slots
' taken from the board. Initialize bumps a frame counter, resets media and selection and runs one
' frame update. It then blanks the caption, message, title and status text and refreshes the
' toolbar. ProcessIndices makes four passes over slots 1 to 5: it resolves file names, reads each
' file to a temporary path, loads the found files into channels and plays every loaded channel.
Option Strict Off
Option Explicit On
Imports System.IO

Friend Module ModelInitializer
    Friend Sub Initialize()
        '***********************************************************************************************
        'Inputs:  None

        'Returns: None
        '***********************************************************************************************
        Dim frames As Integer

        frames = FrameCounter.Frames
        FrameCounter.Frames = frames + 1
        MediaState.Reset()
        SelectionState.Clear()
        RenderCycle.RunFrameUpdate()
        InputState.Dragging = False
        ScreenLayout.Caption = ""
        PieceSelection.SelectedIndex = -1
        MessageState.LastMessage = ""
        PanelHelpers.UpdateTitleText()
        StatusWindow.StatusPanel.ShowText("")
        ToolbarState.Refresh()
    End Sub

    Friend Sub ProcessIndices(ByVal offsets() As Integer)
        '***********************************************************************************************
        'Inputs:  offsets

        'Returns: None
        '***********************************************************************************************
        Dim result As Integer
        Dim found() As Boolean
        Dim scale As Single
        Dim fileNames() As String
        Dim stride As Integer
        Dim i As Integer
        Dim entryIndex As Integer
        Dim offset As Integer

        stride = FrameIndex.Stride
        scale = GridSettings.GridScale
        FrameIndex.Stride = stride + 1
        GridSettings.GridScale = scale + 1
        ' Arrays are sized 0 to 5, but only indices 1 to 5 are used, the same slots read from
        ' GameBoard.SoundIndices, ChannelTable.ChannelIds and TempFiles.Paths.
        ReDim fileNames(5)
        ReDim found(5)

        For i = 1 To 5
            entryIndex = GameBoard.SoundIndices(i)
            ' A sound index of -1 leaves the slot's name empty, so the read pass skips that slot.
            If entryIndex = -1 Then
                fileNames(i) = ""
            Else
                fileNames(i) = ElapsedSeconds.Entries(entryIndex).FileName
            End If
        Next

        For i = 1 To 5
            ' Reset before each read, so a slot with no file name, or one whose read leaves it
            ' False, stays out of the load and play passes.
            found(i) = False
            If fileNames(i).Length > 0 Then
                CanvasHelpers.ReadFileContents(fileNames(i), 1, found(i), TempFiles.Paths(i))
            End If
        Next

        For i = 1 To 5
            If found(i) Then
                AudioLoader.Load(TempFiles.Paths(i), 1, ChannelTable.ChannelIds(i))
            End If
        Next

        For i = 1 To 5
            If found(i) Then
                ' A channel id of Integer.MinValue marks a slot whose load gave no channel; its
                ' temporary file is deleted and its path is cleared.
                If ChannelTable.ChannelIds(i) = Integer.MinValue Then
                    ' On Error Resume Next stays active for the rest of the procedure, so a failed
                    ' delete does not stop the remaining slots or the play pass.
                    On Error Resume Next
                    File.Delete(TempFiles.Paths(i))
                    TempFiles.Paths(i) = ""
                End If
            End If
        Next

        ' Playback begins only after every slot has been read and loaded, so the channels start
        ' back to back.
        For i = 1 To 5
            If found(i) Then
                If ChannelTable.ChannelIds(i) <> Integer.MinValue Then
                    ' With no offsets array, every channel gets -1; otherwise offsets(i) is used,
                    ' so a passed array must reach index 5.
                    If offsets Is Nothing Then
                        offset = -1
                    End If
                    If offsets IsNot Nothing Then
                        offset = offsets(i)
                    End If
                    AudioPlayer.Play(ChannelTable.ChannelIds(i), offset, -1, result)
                End If
            End If
        Next
        ' The player's PlayTimer advances the screen once none of the channels plays any more.
        FormRegistry.PlayerForm.PlayTimer.Enabled = True
    End Sub
End Module
