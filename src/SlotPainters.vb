''' <summary>
''' Painters for the parts of a board slot, and slot placement. They draw on GameBoard.Canvas.
''' </summary>
Friend Module ContentPainter
    ''' <summary>
    ''' A content layer's header: its slot captions, one line each, under one another.
    ''' </summary>
    Friend Sub DrawContent(ByVal layer As Integer, ByVal bounds As Rectangle)
        Dim top As Single = bounds.Top
        Dim captions() As String = LayerTable.Layers(layer).Captions
        Using back As New SolidBrush(PanelStyle.BackColor), fore As New SolidBrush(ColorState.ForeColor)
            GameBoard.Canvas.FillRectangle(back, bounds)
            If captions Is Nothing Then Exit Sub
            For slot As Integer = 1 To UBound(captions)
                If captions(slot) <> "" Then
                    GameBoard.Canvas.DrawString(captions(slot), SystemFonts.DefaultFont, fore, bounds.Left, top)
                    top += SystemFonts.DefaultFont.GetHeight(GameBoard.Canvas)
                End If
            Next
        End Using
    End Sub

    Friend Sub ResizeFrames(ByVal count As Integer)
        ReDim Preserve CellTable.Frames(count)
    End Sub

    Friend Sub MeasurePage(ByVal page As Integer, ByRef lineCount As Integer)
        lineCount = 0
    End Sub
End Module

Friend Module TitlePainter
    ''' <summary>
    ''' A title layer's header: the caption in bold, centred, over a line in the style's line
    ''' colour.
    ''' </summary>
    Friend Sub DrawTitle(ByVal layer As Integer, ByVal bounds As Rectangle)
        Using back As New SolidBrush(PanelStyle.BackColor), fore As New SolidBrush(ColorState.ForeColor), line As New Pen(StyleState.LineColor), titleFont As New Font(SystemFonts.DefaultFont, FontStyle.Bold), format As New StringFormat()
            GameBoard.Canvas.FillRectangle(back, bounds)
            format.Alignment = StringAlignment.Center
            format.LineAlignment = StringAlignment.Center
            If LayerTable.Layers(layer).Caption <> "" Then GameBoard.Canvas.DrawString(LayerTable.Layers(layer).Caption, titleFont, fore, bounds, format)
            GameBoard.Canvas.DrawLine(line, bounds.Left, bounds.Bottom - 1, bounds.Right - 1, bounds.Bottom - 1)
        End Using
    End Sub
End Module

Friend Module MiddlePainter
    ''' <summary>
    ''' The middle third of a kind 7 slot: its captions (the Alt set of kind 7) side by side.
    ''' </summary>
    Friend Sub DrawMiddle(ByVal layer As Integer, ByVal bounds As Rectangle)
        Dim text As String = ""
        Dim captions() As String = LayerTable.Layers(layer).AltCaptions
        If captions IsNot Nothing Then
            For slot As Integer = 1 To UBound(captions)
                If captions(slot) <> "" Then text = text & IIf(text = "", "", " ").ToString() & captions(slot)
            Next
        End If
        Using back As New SolidBrush(PanelStyle.BackColor), fore As New SolidBrush(ColorState.ForeColor)
            GameBoard.Canvas.FillRectangle(back, bounds)
            GameBoard.Canvas.DrawString(text, SystemFonts.DefaultFont, fore, bounds)
        End Using
    End Sub
End Module

Friend Module ItemCounter
    Friend Sub CountItems(ByVal layer As Integer, ByRef count As Integer)
        count = 0
        For index As Integer = 1 To LanguageSettings.ItemCount
            If ItemTable.LayerIndexes(index) = layer Then count += 1
        Next
    End Sub
End Module

Friend Module SlotMarker
    Friend Sub Mark(ByVal slot As Integer, ByVal marked As Boolean, ByVal redraw As Boolean)
    End Sub
End Module

Friend Module SlotPlacer
    Friend Sub Place(ByVal slot As Integer, ByVal layer As Integer, ByVal mode As Integer, ByVal x As Long, ByVal y As Long)
    End Sub
End Module

Friend Module FramePainter
    ''' <summary>
    ''' A bevelled edge on GameBoard.Canvas: highlight on the top and left, shadow on the bottom
    ''' and right.
    ''' </summary>
    Friend Sub DrawBorder(ByVal highlight As Color, ByVal shadow As Color, ByVal frame As Rectangle)
        GameRoutines.DrawBevelBorder(GameBoard.Canvas, highlight, shadow, frame)
    End Sub

    Friend Sub FillFrame(ByVal g As Graphics, ByVal bounds As Rectangle, ByVal frameColor As Color)
        Using framePen As New Pen(frameColor, 2)
            framePen.Alignment = Drawing2D.PenAlignment.Inset
            g.DrawRectangle(framePen, bounds)
        End Using
    End Sub

    ''' <summary>
    ''' Region kind 7: the bevelled edge of the cell frame the region stands for, inside the
    ''' region.
    ''' </summary>
    Friend Sub PaintFrame(ByVal regionIndex As Integer, ByVal targetRegion As Region)
        Dim frame As Rectangle
        MediaPlayerHelpers.GetItemBounds(1, GameBoard.RegionPositions(regionIndex), frame)
        GameBoard.Canvas.SetClip(targetRegion, Drawing2D.CombineMode.Replace)
        DrawBorder(HighlightColors.Highlight, GameBoard.ShadowColor, frame)
    End Sub

    Friend Sub Build(ByVal x As Single, ByVal y As Single, ByVal width As Single, ByVal height As Single, ByVal alignLeft As Boolean, ByVal alignRight As Boolean, ByVal stretch As Boolean, ByVal style As Integer, ByRef outerPoints() As Point, ByRef innerPoints() As Point)
        Dim frame As New Rectangle(CInt(x), CInt(y), CInt(width), CInt(height))
        outerPoints = New Point() {New Point(frame.Left, frame.Top), New Point(frame.Right, frame.Top), New Point(frame.Right, frame.Bottom), New Point(frame.Left, frame.Bottom)}
        innerPoints = CType(outerPoints.Clone(), Point())
    End Sub
End Module

Friend Module PluralLabels
    Friend CountText As String
End Module

Friend Module SpecialLabels
    Friend CountText As String
End Module
