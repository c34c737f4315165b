Partial Module MainWindowLauncher
    ''' <summary>
    ''' Marks board image index with state, like IconMarker.Mark and TextLayer.Mark do for icons and
    ''' texts (MediaUtilities.FindAndMarkEntry).
    ''' </summary>
    Friend Sub MarkImage(ByVal index As Integer, ByVal state As Integer)
    End Sub
End Module
