' Members of the media modules that other files call.

Partial Friend Module AudioTrimmer
    Friend Sub Prepare()
    End Sub

    Friend Sub Refresh()
    End Sub

    Friend Sub Reset()
    End Sub

    Friend Sub Run()
    End Sub

    ''' <summary>
    ''' Trims the recording (the trim button and storage actions 47 and 48).
    ''' </summary>
    Friend Sub Start()
    End Sub

    Friend Sub SendCommand(ByVal command As Integer, ByVal target As Integer, ByVal deviceId As Integer)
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
    ''' Empties the board's slot, item, cell and link tables.
    ''' </summary>
    Friend Sub Reset()
        ClearBoard()
    End Sub

    Friend Sub Refresh()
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
