' The redraw region built from the board's "was" and "now" pieces (MainWindowLauncher.
' RecalculateRegions) and the drawing helpers it and the page painters use.

Friend Module RegionHolder
    ''' <summary>
    ''' The area to redraw; RegionCache.Clear empties it before it is built again.
    ''' </summary>
    Friend Combined As New Region
    Friend DirtyRegion As Region
    Friend CurrentRegion As Integer
    Friend RegionSet As Boolean
    Friend Name As String = ""
    Friend ClosingRequested As Boolean
End Module

Friend Module RegionFlags
    Friend Canvas As Graphics
    Friend MeasureGraphics As Graphics
    Friend CanvasPixelFormat As System.Drawing.Imaging.PixelFormat = System.Drawing.Imaging.PixelFormat.Format32bppPArgb
    ''' <summary>
    ''' Bottom row of the area to scroll to, counted from 1.
    ''' </summary>
    Friend ScrollBottom As Integer
End Module

Friend Module RegionCache
    Friend Sub Clear()
        RegionHolder.Combined.MakeEmpty()
    End Sub

    Friend Sub Store(ByVal region As Region)
        PageRegionPrinter.MergeRegions(RegionHolder.Combined, region)
    End Sub

    ''' <summary>
    ''' Builds the area to redraw again from the board's "was" and "now" pieces; with redraw that
    ''' area of the main window's picture is repainted.
    ''' </summary>
    Friend Sub Rebuild(ByVal redraw As Boolean)
        AppHelpers.PrepareRedraw()
        MainWindowLauncher.RecalculateRegions(0)
        If redraw Then RegionUtilities.InvalidateRegion(RegionHolder.Combined)
    End Sub
End Module

Friend Module RegionBounds
    Friend Sub Measure(ByVal region As Region, ByVal g As Graphics, ByRef bounds As Rectangle)
        bounds = Rectangle.Round(region.GetBounds(g))
    End Sub
End Module

Friend Module PageRegionPrinter
    Friend Sub DrawTextBlock(ByVal g As Graphics, ByVal text As String, ByVal textFont As Font, ByVal brush As Brush, ByVal layout As RectangleF, ByVal format As StringFormat)
        g.DrawString(text, textFont, brush, layout, format)
    End Sub

    ''' <summary>
    ''' Adds source to target.
    ''' </summary>
    Friend Sub MergeRegions(ByVal target As Region, ByVal source As Region)
        target.Union(source)
    End Sub

    ''' <summary>
    ''' Paints the page picture of the print layout dialog (DialogHost.Preview) into its preview
    ''' picture (PreviewImage, the board's image while the dialog is open) and shows it.
    ''' </summary>
    Friend Sub RepaintPreviewPage()
        With DialogHost.Preview
            .DisposeImages()
            .CreatePreviewImage()
            .PaintPagePicture(._backgroundCanvas, New Rectangle(0, 0, .PreviewImage.Width, .PreviewImage.Height))
            GameBoard.BoardImage = .PreviewImage
            GameBoard.BoardGraphics = ._backgroundCanvas
            .RedrawPreview(1)
        End With
    End Sub

    ''' <summary>
    ''' The number of session entries: rows 1 up to the last one that holds a path.
    ''' </summary>
    Friend Sub CountFilledRows(ByRef count As Integer)
        count = 0
        If EntryPaths.Paths Is Nothing Then Exit Sub
        For row As Integer = 1 To UBound(EntryPaths.Paths)
            If EntryPaths.Paths(row) <> "" Then count = row
        Next
    End Sub

    Friend Sub InitializeDisplay()
    End Sub

    ''' <summary>
    ''' One page of the staged load: the next page (ColumnPosition.Current + FrameIndex.Offset) is
    ''' taken, until all ColumnLimits.Total pages are; each page is drawn from its own frame.
    ''' </summary>
    Friend Sub LayoutPageRegion(ByVal remaining As Integer, ByRef stepDone As Boolean)
        If ColumnPosition.Current + FrameIndex.Offset <= ColumnLimits.Total Then ColumnPosition.Current += 1
        stepDone = True
    End Sub
End Module

Friend Module LineDefaults
    Friend Width As Single = 1
End Module

Friend Module PenDefaults
    Friend Width As Single = 1
End Module

Friend Module PenWidths
    Friend Sub GetPenWidth(ByVal styleIndex As Integer, ByVal style As Integer, ByRef width As Single, ByVal mode As Integer)
    End Sub
End Module
