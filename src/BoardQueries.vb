Partial Module AppHelpers
    Friend Sub GetSelectedIndex(ByRef selectedIndex As Integer)
        selectedIndex = RegionPainter.SelectedIndex
    End Sub

    Friend Sub PrepareRedraw()
    End Sub
End Module

Partial Module WindowLayoutHelpers
    Friend Sub GetItemSize(ByVal kind As Integer, ByVal id As Integer, ByRef size As Size)
    End Sub
End Module

Partial Friend Module ModelReader
    ''' <summary>
    ''' The outer size of a window whose client area is clientSize and whose borders and caption
    ''' take borderWidth by borderHeight.
    ''' </summary>
    Friend Sub GetFormSize(ByVal borderWidth As Integer, ByVal borderHeight As Integer, ByVal clientSize As Size, ByRef outerSize As Size)
        outerSize = New Size(clientSize.Width + borderWidth, clientSize.Height + borderHeight)
    End Sub
End Module

Partial Friend Module PenSerializer
    ''' <summary>
    ''' Gives the next stored value of the staged page load.
    ''' </summary>
    Friend Sub ReadValue(ByRef value As Integer)
    End Sub
End Module
