' State and helpers that the staged loader (RenderQueue.ContinueLoading) uses in its stages 2 to 11.

Friend Module LoadProgress
    ''' <summary>
    ''' The column source (0 or 1) the next range reads from.
    ''' </summary>
    Friend Source As Integer

    Friend Sub SelectSource(ByVal index As Integer)
        Source = index
    End Sub
End Module

Friend Module Preloader
    ''' <summary>
    ''' A picture slot that never held a picture gets an empty path, which marks it free for
    ''' GameRoutines.ResolveBitmapSlots.
    ''' </summary>
    Friend Sub Prepare()
        For picture As Integer = 1 To 12
            If GameBoard.PicturePaths(picture) Is Nothing Then GameBoard.PicturePaths(picture) = ""
        Next
    End Sub
End Module

Friend Module SetupCost
    Friend Value As Integer
End Module

Friend Module LayoutCost
    Friend Value As Integer
End Module

Friend Module FinishCost
    Friend Value As Integer
End Module

Friend Module ChunkLoader
    Friend Sub LoadChunk(ByRef budget As Integer, ByRef done As Boolean)
        done = True
    End Sub
End Module

Friend Module ColumnLimits
    Friend Total As Integer
End Module

Friend Module LoadPhase
    Friend Phase As Integer

    Friend Sub Enter(ByVal value As Integer)
        Phase = value
    End Sub
End Module

Friend Module LayerDefaults
    Friend Offset As Integer
End Module

''' <summary>
''' The loader's progress, in steps of the stages that charge a cost.
''' </summary>
Friend Module ProgressBar
    Friend Value As Integer

    Friend Sub Advance(ByVal amount As Integer)
        Value += amount
    End Sub
End Module
