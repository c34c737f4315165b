Friend Module ImageCanvas
    Friend Surface As Graphics
End Module


Friend Module CanvasReset

    ''' <summary>
    ''' Frees the back-buffer bitmap and its graphics made by CanvasHelpers.CreateCanvas.
    ''' </summary>
    Friend Sub ReleaseCanvas()
        If CanvasState.CanvasGraphics IsNot Nothing Then
            CanvasState.CanvasGraphics.Dispose()
            CanvasState.CanvasGraphics = Nothing
        End If
        If IconColumns.CanvasBitmap IsNot Nothing Then
            IconColumns.CanvasBitmap.Dispose()
            IconColumns.CanvasBitmap = Nothing
        End If
        GameBoard.BackBuffer = Nothing
    End Sub

End Module


Friend Module WindowMetrics

    ''' <summary>
    ''' Origin of the main window and size of its client area.
    ''' </summary>
    Friend Sub GetMainWindow(ByRef x As Integer, ByRef y As Integer, ByRef width As Integer, ByRef height As Integer)
        With MainHost.Main
            x = .Left
            y = .Top
            width = .ClientSize.Width
            height = .ClientSize.Height
        End With
    End Sub

End Module


Friend Module WindowSizing
    ''' <summary>
    ''' Makes the board's back buffer again at the main window's new size, and paints the board in it.
    ''' </summary>
    Friend Sub UpdateBounds()
        CanvasHelpers.Reset()
        BoardPainter.Repaint()
    End Sub
End Module


Friend Module DrawingHelpers

    Friend Sub DrawText(ByVal surface As Graphics, ByVal text As String, ByVal textFont As Font, ByVal bounds As Rectangle)
        surface.DrawString(text, textFont, SystemBrushes.ControlText, New RectangleF(bounds.X, bounds.Y, bounds.Width, bounds.Height))
    End Sub

End Module


Friend Module ZoneGeometry

    ''' <summary>
    ''' Centre of the item's label bounds.
    ''' </summary>
    Friend Function GetCenter(ByVal zone As Integer, ByVal item As Integer) As PointF
        Dim left, top, width, height As Single
        LabelPainter.GetLabelBounds(zone, item, left, top, width, height)
        Return New PointF(left + width / 2, top + height / 2)
    End Function

End Module


Friend Module ZoneInfo
    ''' <summary>
    ''' Tells whether a zone's flip and rotation come from the sound entries, the overlays, or
    ''' neither.
    ''' </summary>
    Friend Sub GetZoneSources(ByVal zone As Integer, ByRef useSoundEntry As Boolean, ByRef useOverlay As Boolean)
        ' Sound kinds take theirs from the sound entries, the panel kind from the overlays.
        KindInfo.GetKindFlags(zone, useSoundEntry, useOverlay)
    End Sub
End Module


Friend Module BorderSettings
    ''' <summary>
    ''' Width of the border of a bordered item of any kind: the board's border size.
    ''' </summary>
    Friend Sub GetBorderWidth(ByVal kind As Integer, ByRef width As Integer)
        width = DisplayDefaults.BorderSize
    End Sub
End Module


Friend Module LineWidths
    Friend Sub GetLineWidth(ByVal index As Integer, ByRef width As Single)
    End Sub

    Friend Sub GetLineWidth(ByVal styleIndex As Integer, ByVal style As Integer, ByRef width As Integer, ByVal mode As Integer)
    End Sub
End Module


Friend Module AreaRegions
    Friend Sub AddArea(ByVal column As Integer, ByVal row As Integer, ByVal area As Region)
    End Sub
End Module


Friend Module OverlayCheck
    Friend Sub CheckOverlay(ByRef drawOverlay As Boolean)
    End Sub
End Module


Friend Module ColorOverrides
    Friend Sub GetColor(ByVal kind As Integer, ByVal index As Integer, ByRef value As Color)
    End Sub
End Module


Friend Module ColorPainter
    ''' <summary>
    ''' A layer's overlay: its colour over the outer bounds; the caller's clip keeps it off the
    ''' layer rectangle (targetBounds).
    ''' </summary>
    Friend Sub DrawColor(ByVal itemColor As Color, ByVal sourceBounds As Rectangle, ByVal targetBounds As Rectangle)
        Using fill As New SolidBrush(itemColor)
            GameBoard.Surface.FillRectangle(fill, sourceBounds)
        End Using
    End Sub
End Module


Friend Module RegionFill
    ''' <summary>
    ''' The area filled with the item's own colour: a shape's fill, an image's tint or a sound
    ''' entry's fill.
    ''' </summary>
    Friend Sub FillRegion(ByVal kind As Integer, ByVal index As Integer, ByVal area As Region)
        Dim isSoundKind, isPanelKind As Boolean
        Dim fillColor As Color
        KindInfo.GetKindFlags(kind, isSoundKind, isPanelKind)
        If kind = 11 OrElse kind = 21 Then fillColor = ShapeStore.Shapes(index).FillColor
        If kind = 22 Then fillColor = ImageTable.Images(index).TintColor
        If isSoundKind Then fillColor = SessionAudioSettings.SoundEntries(index).FillColor
        CanvasHelpers.FillRegionWithColor(fillColor, area)
    End Sub
End Module


Friend Module BackgroundPainter
    Friend Sub Paint(ByVal target As Bitmap, ByVal surface As Graphics, ByVal mode As Integer)
    End Sub

    ''' <summary>
    ''' The panel colour over an item's whole bounds; the caller's clip keeps it off the item.
    ''' </summary>
    Friend Sub DrawBackground(ByVal itemBounds As Rectangle, ByVal clipBounds As Rectangle)
        Using back As New SolidBrush(PanelStyle.BackColor)
            GameBoard.Surface.FillRectangle(back, itemBounds)
        End Using
    End Sub

    ''' <summary>
    ''' A layer's background: the panel colour, ruled as the layer's style says
    ''' (AppRoutines.DrawBorderStyle).
    ''' </summary>
    Friend Sub PaintBackground(ByVal layer As Integer, ByVal layerRect As Rectangle)
        Using back As New SolidBrush(PanelStyle.BackColor)
            GameBoard.Surface.FillRectangle(back, layerRect)
        End Using
        AppRoutines.DrawBorderStyle(layer, layerRect)
    End Sub
End Module


Friend Module TilePainter
    ''' <summary>
    ''' The tiles read by RenderQueue.LoadTileData that lie on the layer: each filled in its back
    ''' colour with its caption in its fore colour. The caller's clip keeps them inside the layer.
    ''' </summary>
    Friend Sub PaintTiles(ByVal layer As Integer, ByVal layerRect As Rectangle)
        Dim tileRect As Rectangle
        For index As Integer = 1 To CryptoSettings.TileCount
            With TileStore.Tiles(index)
                tileRect = Rectangle.FromLTRB(.Left, .Top, .Right, .Bottom)
                If tileRect.IntersectsWith(layerRect) Then
                    Using back As New SolidBrush(.BackColor), fore As New SolidBrush(.ForeColor)
                        GameBoard.Surface.FillRectangle(back, tileRect)
                        If .Caption <> "" Then GameBoard.Surface.DrawString(.Caption, SystemFonts.DefaultFont, fore, New RectangleF(tileRect.X, tileRect.Y, tileRect.Width, tileRect.Height))
                    End Using
                End If
            End With
        Next
    End Sub
End Module


Friend Module ScreenPresenter
    ''' <summary>
    ''' Shows the screen just painted into the back buffer: its area of the main window's picture
    ''' is repainted.
    ''' </summary>
    Friend Sub Present(ByVal screenIndex As Integer, ByVal area As Region)
        RegionUtilities.InvalidateRegion(area)
    End Sub
End Module


Friend Module ItemGeometry
    ''' <summary>
    ''' Bounds of the item's shape region, measured on surface.
    ''' </summary>
    Friend Sub GetItemBounds(ByVal shape As Integer, ByVal surface As Graphics, ByRef bounds As Rectangle)
        RegionBounds.Measure(GameBoard.ShapeRegions(shape), surface, bounds)
    End Sub
End Module


Friend Module ItemPainter
    ''' <summary>
    ''' A board item in its colour, framed in the highlight colour while CombineClipRegions has it
    ''' highlighted.
    ''' </summary>
    Friend Sub DrawItem(ByVal itemId As Integer, ByVal clipBounds As Rectangle)
        Using fill As New SolidBrush(GameBoard.ItemColor(itemId))
            GameBoard.Surface.FillRectangle(fill, clipBounds)
        End Using
        If itemId <= UBound(HighlightState.Highlighted) AndAlso HighlightState.Highlighted(itemId) Then
            Using frame As New Pen(SystemColors.Highlight, 2)
                frame.Alignment = Drawing2D.PenAlignment.Inset
                GameBoard.Surface.DrawRectangle(frame, clipBounds)
            End Using
        End If
    End Sub
End Module


Friend Module ItemLabels
    ''' <summary>
    ''' A board item's text, centred in it.
    ''' </summary>
    Friend Sub DrawLabel(ByVal itemId As Integer, ByVal clipBounds As Rectangle)
        If GameBoard.ItemText(itemId) = "" Then Exit Sub
        Using fore As New SolidBrush(ColorState.ForeColor), format As New StringFormat()
            format.Alignment = StringAlignment.Center
            format.LineAlignment = StringAlignment.Center
            GameBoard.Surface.DrawString(GameBoard.ItemText(itemId), SystemFonts.DefaultFont, fore, clipBounds, format)
        End Using
    End Sub
End Module


Friend Module ItemState
    ''' <summary>
    ''' Notes that the board has items painted on it (cleared again by TeacherPlayerState.ResetAll).
    ''' </summary>
    Friend Sub MarkPainted(ByVal itemId As Integer)
        RegionPainter.RegionsPainted = True
    End Sub
End Module


Friend Module SelectionPainter
    Friend Sub ClearSelection()
        SelectionState.Clear()
    End Sub

    ''' <summary>
    ''' A frame in the highlight colour around the layer's slot.
    ''' </summary>
    Friend Sub DrawSelection(ByVal layer As Integer)
        Dim slotRect As Rectangle
        BoardLayout.GetInnerBounds(5, layer, slotRect)
        Using frame As New Pen(SystemColors.Highlight, 2)
            frame.Alignment = Drawing2D.PenAlignment.Inset
            GameBoard.Canvas.DrawRectangle(frame, slotRect)
        End Using
    End Sub
End Module


Friend Module LayerDrawer
    ''' <summary>
    ''' Paints screens firstLayer to lastLayer, each within its layer's bounds, and with redraw
    ''' shows the board view again.
    ''' </summary>
    Friend Sub DrawLayers(ByVal firstLayer As Integer, ByVal lastLayer As Integer, ByVal redraw As Boolean)
        Dim bounds As Rectangle
        If GameBoard.ScreenLayers Is Nothing Then Exit Sub
        For screen As Integer = firstLayer To Math.Min(lastLayer, UBound(GameBoard.ScreenLayers))
            If GameBoard.ScreenLayers(screen) > 0 Then
                MediaPlayerHelpers.GetLayerBounds(2, GameBoard.ScreenLayers(screen), bounds)
                Using area As New Region(bounds)
                    RenderQueue.PaintScreen(screen, area)
                End Using
            End If
        Next
        If redraw Then BoardView.Redraw()
    End Sub

    ''' <summary>
    ''' The footer of a slot: the panel colour under a line in the style's line colour.
    ''' </summary>
    Friend Sub DrawFooter(ByVal layer As Integer, ByVal footerRect As Rectangle)
        Using back As New SolidBrush(PanelStyle.BackColor), line As New Pen(StyleState.LineColor)
            GameBoard.Canvas.FillRectangle(back, footerRect)
            GameBoard.Canvas.DrawLine(line, footerRect.Left, footerRect.Top, footerRect.Right - 1, footerRect.Top)
        End Using
    End Sub
End Module


Friend Module HudPainter
    Friend Sub Paint()
    End Sub
End Module


Friend Module StyleHelpers
    ''' <summary>
    ''' Gives the label the board style's panel colours.
    ''' </summary>
    Friend Sub ApplyStyle(ByVal label As Label)
        label.BackColor = PanelStyle.BackColor
        label.ForeColor = ColorState.ForeColor
    End Sub

    ''' <summary>
    ''' Length of the outline from point fromPoint to point toPoint, along the points between.
    ''' </summary>
    Friend Sub MeasureSpan(ByVal fromPoint As Integer, ByVal toPoint As Integer, ByRef length As Single)
        length = 0
        For point As Integer = fromPoint To toPoint - 1
            length += SegmentMeasure.Distance(point, point + 1)
        Next
    End Sub
End Module


Friend Module SegmentMeasure
    ''' <summary>
    ''' Adds the closing stretch of segment, from its last point back to its first, to length.
    ''' </summary>
    Friend Sub MeasureClosing(ByVal segment As Integer, ByRef length As Single)
        length += Distance(GameBoard.Segments.EndIndex(segment), GameBoard.Segments.StartIndex(segment))
    End Sub

    Friend Function Distance(ByVal firstPoint As Integer, ByVal secondPoint As Integer) As Single
        Dim dx As Single = GameBoard.PointX(secondPoint) - GameBoard.PointX(firstPoint)
        Dim dy As Single = GameBoard.PointY(secondPoint) - GameBoard.PointY(firstPoint)
        Return CSng(Math.Sqrt(dx * dx + dy * dy))
    End Function
End Module


Friend Module LabelRenderer
    ''' <summary>
    ''' An image of label index: its caption drawn in a box the size of its clip region.
    ''' </summary>
    Friend Sub RenderLabel(ByVal index As Integer, ByRef image As Image)
        Dim bounds As RectangleF
        Dim caption As String = ""
        Dim sourceId, variantId As Integer
        ShadingHelpers.LookupKindInfo(GameBoard.LabelKinds(index), GameBoard.LabelIds(index), caption, sourceId, variantId)
        Using measure As New Bitmap(1, 1), g As Graphics = Graphics.FromImage(measure)
            bounds = GameBoard.LabelRegions(index).GetBounds(g)
        End Using
        Dim picture As New Bitmap(Math.Max(1, CInt(Math.Ceiling(bounds.Width))), Math.Max(1, CInt(Math.Ceiling(bounds.Height))))
        Using g As Graphics = Graphics.FromImage(picture)
            If caption <> "" Then g.DrawString(caption, SystemFonts.DefaultFont, SystemBrushes.WindowText, 0, 0)
        End Using
        image = picture
    End Sub

    Friend Sub Reset(ByVal mode As Integer)
    End Sub
End Module


Friend Module SnapshotMaker
    ''' <summary>
    ''' A copy of the board's back buffer as it is now, or Nothing when there is none.
    ''' </summary>
    Friend Function TakeSnapshot() As Bitmap
        If IconColumns.CanvasBitmap Is Nothing Then Return Nothing
        Return CType(IconColumns.CanvasBitmap.Clone(), Bitmap)
    End Function
End Module


Friend Module CaptionBar
    Friend Sub SetCaption(ByVal caption As String)
    End Sub
End Module


Friend Module ClockDisplay
    ''' <summary>
    ''' Notes the time of this pass of the playback loop; the time until the next pass is what
    ''' MediaPlayerHelpers.AccumulateElapsedTime adds while the page advances by itself.
    ''' </summary>
    Friend Sub UpdateClock()
        HighResTimer.QueryCounter(PlaybackClock.LastTicks)
    End Sub
End Module


Friend Module StatusReporter
    ''' <summary>
    ''' Shows status message message; detail is the step of the work it reports.
    ''' </summary>
    Friend Sub Report(ByVal message As Integer, ByVal detail As Integer)
        StatusBar.ShowMessage(message)
    End Sub
End Module


Friend Module EventQueue
    Friend Sub Post(ByVal eventKind As Integer, ByVal argument As Integer)
    End Sub
End Module
