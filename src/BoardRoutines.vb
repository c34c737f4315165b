' Drawing and layout helpers for the game board. DrawSlot paints one slot through two clip passes
' on the shared GameBoard.Canvas: background outside the slot's inner rectangle, then the slot's
' contents inside it. It leaves the clip set to its own region. PlaceLayers places a slot's layers
' with redraw suspended, then repaints the whole board panel. ScaleValue, ToEdges and FillTemplate
' are small helpers for values, rectangles and text.
Imports System.Drawing.Drawing2D

Friend Module BoardRoutines

    Friend Sub DrawSlot(ByVal slot As Integer, ByVal clipRegion As Region)
        Dim footerRect As Rectangle
        Dim itemCount As Integer
        Dim backgroundRect As Rectangle
        Dim activeCount As Integer
        Dim headerRect, slotRect, middleRect As Rectangle
        Dim caption As String
        Dim layerKind As Integer
        Dim picture As Integer
        GameBoard.Canvas.SetClip(clipRegion, CombineMode.Replace)
        Dim labelMode As Integer
        Dim layer As Integer = GameBoard.SlotLayers(slot)
        labelMode = LayerTable.Layers(layer).LabelMode
        layerKind = LayerTable.Layers(layer).Kind
        ' The background rectangle and the inner slot rectangle both come from layer 5 bounds. The
        ' background is drawn with the inner rectangle (after adjustment 1) cut out of the clip.
        MediaPlayerHelpers.GetItemBounds(5, layer, backgroundRect)
        BoardLayout.GetInnerBounds(5, layer, slotRect)
        RegionState.AdjustRectangle(1, slotRect)
        GameBoard.Canvas.SetClip(slotRect, CombineMode.Exclude)
        ' Adjustment 2 gives the rectangle the contents are clipped to and split into header,
        ' middle and footer.
        RegionState.AdjustRectangle(2, slotRect)
        If Not GameBoard.Canvas.IsVisibleClipEmpty Then
            LayerRenderer.DrawBackground(backgroundRect)
        End If
        GameBoard.Canvas.SetClip(clipRegion, CombineMode.Replace)
        GameBoard.Canvas.SetClip(slotRect, CombineMode.Intersect)
        If Not GameBoard.Canvas.IsVisibleClipEmpty Then
            LayerSlicer.Prepare(layer, slotRect)
            If layerKind <> 7 Then
                ' For kinds other than 7, the header gets two thirds of the height, rounded down
                ' in thirds. For example, a height of 100 gives a header of 66 and a footer of 34.
                headerRect = New Rectangle(slotRect.Left, slotRect.Top, slotRect.Width, (slotRect.Height \ 3) * 2)
                footerRect = New Rectangle(slotRect.Left, slotRect.Top + headerRect.Height, slotRect.Width, slotRect.Height - headerRect.Height)
            End If
            If layerKind = 7 Then
                ' Kind 7 uses thirds. A height of 100 gives a header of 33, a footer of 33
                ' starting 67 below the top, and a middle band of 34 between them. middleRect is
                ' set and used only for this kind.
                headerRect = New Rectangle(slotRect.Left, slotRect.Top, slotRect.Width, slotRect.Height \ 3)
                footerRect = New Rectangle(slotRect.Left, slotRect.Bottom - slotRect.Height \ 3, slotRect.Width, slotRect.Height \ 3)
                middleRect = New Rectangle(slotRect.Left, headerRect.Bottom, slotRect.Width, slotRect.Height - headerRect.Height - footerRect.Height)
                ItemCounter.CountItems(layer, itemCount)
                ' Label modes other than 1 and 2 leave caption Nothing.
                If labelMode = 2 Then
                    caption = LayerTable.Layers(layer).Caption
                End If
                If labelMode = 1 Then
                    RegionLayout.CountActiveSlots(layer, activeCount)
                    ' Zero items or zero active slots give an empty caption, before any count text
                    ' is chosen.
                    If itemCount = 0 Or activeCount = 0 Then
                        caption = ""
                    ElseIf activeCount = 1 And itemCount = 1 Then
                        caption = NoteColumns.SingleText
                    ElseIf activeCount = 1 And itemCount > 1 Then
                        caption = StorageTable.ManySingleText
                    Else
                        ' Active counts of 8 and 11 use the special texts. For example, 3 items
                        ' and 8 active slots pick SpecialLabels.CountText, which is then formatted
                        ' with "8".
                        If itemCount = 1 Then
                            If Not (activeCount = 8) And Not (activeCount = 11) Then
                                caption = CryptoSettings.SingleCountText
                            Else
                                caption = SizeColumns.SingleSpecialText
                            End If
                        ElseIf itemCount > 1 Then
                            If Not (activeCount = 8) And Not (activeCount = 11) Then
                                caption = PluralLabels.CountText
                            Else
                                caption = SpecialLabels.CountText
                            End If
                        End If
                        caption = TextFormatter.FormatMessage(caption, activeCount.ToString(), False)
                    End If
                End If
            End If
            ' Kinds not listed here draw nothing in the header.
            Select Case layerKind
                Case 1
                    LabelPainter.DrawLabel(layer, Nothing, headerRect)
                Case 2
                    LabelPainter.DrawLabel(layer, Nothing, headerRect)
                Case 3
                    LabelPainter.DrawLabel(layer, Nothing, headerRect)
                Case 4
                    TitlePainter.DrawTitle(layer, headerRect)
                Case 5
                    ContentPainter.DrawContent(layer, headerRect)
                Case 6
                    LabelPainter.DrawLabel(layer, Nothing, headerRect)
                Case 7
                    LabelPainter.DrawLabel(layer, caption, headerRect)
            End Select
            ' The slot's picture (GameRoutines.ResolveBitmapSlots) lies on its header at its size
            ' on the zoomed board; the footer, painted after it, cuts it off below.
            picture = GameBoard.SlotBitmapIndex(slot)
            ' Index 0 or below means the slot has no picture, and empty picture entries are
            ' skipped.
            If picture > 0 AndAlso GameBoard.Pictures(picture) IsNot Nothing Then
                ImageRenderer.DrawImage(2, GameBoard.Pictures(picture), GameBoard.Canvas, headerRect, 1 / GameBoard.Zoom, 1 / GameBoard.Zoom)
            End If
            If layerKind = 7 Then
                MiddlePainter.DrawMiddle(layer, middleRect)
            End If
            LayerDrawer.DrawFooter(layer, footerRect)
            ' The selection is drawn last, so it sits on top of the footer.
            If layerKind = 7 AndAlso GameBoard.ShowSelection Then
                SelectionPainter.DrawSelection(layer)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Maps value linearly from the source range onto the target range and clamps it. For example,
    ''' 5 in 0..10 maps to 50 in 0..100, and 15 gives 150, clamped to 100. The division is floating
    ''' point and CInt rounds to even. If sourceMax equals sourceMin, the quotient is infinite or
    ''' NaN and CInt throws OverflowException.
    ''' </summary>
    Friend Function ScaleValue(ByVal value As Integer, ByVal sourceMin As Integer, ByVal sourceMax As Integer, ByVal targetMin As Integer, ByVal targetMax As Integer) As Integer
        CallCounter.ScaleCalls += 1
        Dim result As Integer = targetMin + CInt((value - sourceMin) * (targetMax - targetMin) / (sourceMax - sourceMin))
        If result < targetMin Then
            result = targetMin
        End If
        If result > targetMax Then
            result = targetMax
        End If
        Return result
    End Function

    ''' <summary>
    ''' Layers 5, 7, 9 and 11 are placed cumulatively in mode 1 as kind rises. For example, kind 9
    ''' places 5 and 7, then places 9 itself in mode 2 at x, y. Kind 8 places only 5 and 7.
    ''' </summary>
    Friend Sub PlaceLayers(ByVal slotIndex As Integer, ByVal kind As Integer, ByVal x As Long, ByVal y As Long)
        Dim offsetX, offsetY As Integer
        Dim calls As Integer = ActivityCounters.CallCount
        Dim weight As Single = OverlayWeights.Total
        ActivityCounters.CallCount = calls + 1
        OverlayWeights.Total = weight + 1
        ' Uses the counter values read before the increments. For example, 4 calls and a weight of
        ' 2.0 give 6.
        SizeColumns.LastTotal = calls + CInt(weight)
        ' Suspended stays True across the marking, every placement and the mode change. It is
        ' cleared just before the single full repaint.
        RedrawState.Suspended = True
        ' The slot is marked with a zero-based index, one below slotIndex.
        SlotMarker.Mark(slotIndex - 1, True, True)

        Select Case kind
            Case 6, 7
                SlotPlacer.Place(slotIndex, 5, 1, offsetX, offsetY)
            Case 8, 9
                SlotPlacer.Place(slotIndex, 5, 1, offsetX, offsetY)
                SlotPlacer.Place(slotIndex, 7, 1, offsetX, offsetY)
            Case 10, 11
                SlotPlacer.Place(slotIndex, 5, 1, offsetX, offsetY)
                SlotPlacer.Place(slotIndex, 7, 1, offsetX, offsetY)
                SlotPlacer.Place(slotIndex, 9, 1, offsetX, offsetY)
            Case 12
                SlotPlacer.Place(slotIndex, 5, 1, offsetX, offsetY)
                SlotPlacer.Place(slotIndex, 7, 1, offsetX, offsetY)
                SlotPlacer.Place(slotIndex, 9, 1, offsetX, offsetY)
                SlotPlacer.Place(slotIndex, 11, 1, offsetX, offsetY)
        End Select

        If kind = 5 Or kind = 7 Or kind = 9 Or kind = 11 Then SlotPlacer.Place(slotIndex, kind, 2, x, y)

        If kind = 6 Then AppForms.BoardForm.SetMode(2)

        RedrawState.Suspended = False
        ' The repaint region covers the panel's whole client area. It is disposed afterwards to
        ' free its GDI+ handle.
        Dim boardRegion As New Region(AppForms.BoardForm.BoardPanel.ClientRectangle)
        BoardPainter.Repaint(boardRegion)
        boardRegion.Dispose()
        boardRegion = Nothing
    End Sub

    ''' <summary>
    ''' Converts position and size to edges. For example, 10, 20, 30, 40 gives 10, 20, 40, 60. A
    ''' negative width puts the right edge left of the left edge.
    ''' </summary>
    Friend Sub ToEdges(ByVal left As Single, ByVal top As Single, ByVal width As Single, ByVal height As Single, ByRef edgeLeft As Single, ByRef edgeTop As Single, ByRef edgeRight As Single, ByRef edgeBottom As Single)
        CallCounter.EdgeCalls += 1
        GameBoard.EdgeTicks += 1

        edgeLeft = left
        edgeTop = top
        edgeRight = left + width
        edgeBottom = top + height
    End Sub

    Friend Function FillTemplate(ByVal template As String, ByVal first As String, ByVal second As String, ByVal third As String, ByVal appendFooter As Boolean) As String
        NoteColumns.FillCalls += 1

        ' The replacements run in order. If first contains "HHH2", that text is replaced by second
        ' as well.
        Dim result As String = template.Replace("HHH1", first).Replace("HHH2", second).Replace("HHH3", third)
        ' The footer goes on a new line after a CRLF.
        If appendFooter Then
            result = result & vbCrLf & TemplateStrings.Footer
        End If

        Return result
    End Function

End Module
