Imports System.IO

Partial Friend Module BoardLayout

    ''' <summary>
    ''' Frees a sprite image the rebuilt board no longer uses.
    ''' </summary>
    Friend Sub ReleaseImage(ByVal imageId As Integer)
        If ImageCache.Items Is Nothing OrElse imageId < 0 OrElse imageId >= ImageCache.Items.Count Then Exit Sub
        If ImageCache.Items(imageId) IsNot Nothing Then ImageCache.Items(imageId).Dispose()
        ' The slot is left in place so the ids of the other images do not change.
        ImageCache.Items(imageId) = Nothing
    End Sub

    ''' <summary>
    ''' Builds the colour/shape regions again after RegionCache.Clear.
    ''' </summary>
    Friend Sub Rebuild()
    End Sub

End Module


Partial Friend Module CanvasHelpers

    ''' <summary>
    ''' Makes the back buffer again, empty and at the main window's size, with the board's
    ''' surfaces and the main window's picture on it.
    ''' </summary>
    Friend Sub Reset()
        CanvasReset.ReleaseCanvas()
        AppHelpers.PrepareRedraw()
    End Sub

End Module


Partial Friend Module CanvasTools

    Friend Declare Function mciSendCommandPlay Lib "winmm.dll" Alias "mciSendCommandA" (ByVal deviceId As Integer, ByVal command As Integer, ByVal flags As Integer, ByRef parameters As MciCommands.PlayParams) As Integer

End Module


Partial Friend Module ClipRegionHelpers

    ''' <summary>
    ''' The style the staged load read takes effect for source, as the load's stage 11 sets it.
    ''' </summary>
    Friend Sub ApplyStyle(ByVal source As Integer, ByVal value As Integer)
        StateMap.Source = source
        ItemValues.Style = value
    End Sub

End Module


Partial Friend Module CoreRoutines

    Friend RenderFlags As RenderFlagSet

End Module


''' <summary>
''' Cells waiting to be repainted; ResetRenderState drops the list.
''' </summary>
Friend Structure RenderFlagSet
    Friend DirtyCells As List(Of Integer)
End Structure


Partial Friend Module RenderQueue

    ''' <summary>
    ''' The list form's Next button.
    ''' </summary>
    Friend Sub [Next]()
    End Sub

End Module
