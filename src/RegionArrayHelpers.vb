''' <summary>
''' Resizes a Region array keeping its elements, and sets an Integer array reference to Nothing when
''' one exists.
''' </summary>
Module RegionArrayHelpers
    Friend Sub ResizeRegionArray(ByRef regionList() As Region, ByVal index As Integer)

        ReDim Preserve regionList(index)
    End Sub
    Friend Sub ClearIntArray(ByRef values() As Integer)

        If values IsNot Nothing Then
            ReDim values(0)
            values = Nothing
        End If
    End Sub

End Module
