' Gathers drawing, layout and file-reading helpers for a board of items held in parallel tables,
' each addressed by an item kind code and an index. CombineClipRegions is the central path: it
' builds a selection of items and turns each board region's share of that selection into a clip
' region. It paints that clip through DispatchRegionOp and then invalidates the union of the
' painted clips. ComputeOffset and ScaleByFactor turn item offsets into positions with the same
' page-scale and zoom rule, and LookupKindInfo uses the same kind codes to choose a table. The
' other routines read versioned entries, fit spline derivatives, reset scrolling, read the volume
' and release streams.
Option Strict Off
Option Explicit On
Module ShadingHelpers

    ''' <summary>
    ''' Darkens a region with a grey fill whose opacity is half of the item's own colour alpha.
    ''' </summary>
    Friend Sub DrawRegionShade(ByVal itemKind As Integer, ByVal itemIndex As Integer, ByVal shadeRegion As System.Drawing.Region)
        Dim found As Boolean
        Dim i As Integer
        Dim alpha As Integer

        ' Outside single view, with both selection options set, an item already in the board's
        ' item list (matched by both index and kind) returns here without drawing; in every other
        ' case the shade is drawn.
        If (Not RegionPainter.IsSingleView) AndAlso (SelectionOptions.HighlightSelected) AndAlso (ViewOptions.ShowSelection) Then
            found = False
            For i = 1 To GameBoard.ItemCount
                If (GameBoard.ItemIndexes(i) = itemIndex) AndAlso (GameBoard.ItemKinds(i) = itemKind) Then
                    found = True
                    Exit Sub
                End If
            Next
        End If
        ' Only kinds 21 and 22 supply an alpha. For any other kind alpha stays 0, so the brush is
        ' fully transparent and the fill leaves the canvas unchanged.
        If itemKind = 21 Then
            alpha = ShapeStore.Shapes(itemIndex).FillColor.A
        End If
        If itemKind = 22 Then
            alpha = ImageTable.Images(itemIndex).TintColor.A
        End If

        ' Integer division halves the alpha, so 255 becomes 127 and the shade is never more than
        ' half opaque.
        alpha = alpha \ 2
        Dim shadeBrush As New System.Drawing.SolidBrush(System.Drawing.Color.FromArgb(alpha, 32, 32, 32))

        GameBoard.Canvas.FillRegion(shadeBrush, shadeRegion)
        shadeBrush.Dispose()
        shadeBrush = Nothing
    End Sub

    Friend Sub CloseStream(ByRef stream As System.IO.MemoryStream)
        ' Errors raised by Close are ignored. The caller's variable is set to Nothing, so a second
        ' call does nothing.
        On Error Resume Next
        If stream IsNot Nothing Then
            stream.Close()
            stream = Nothing
        End If
    End Sub

    Friend Sub ResetPanelScroll()

        ' The board is redrawn with mode 2 only outside single view and only when auto refresh is
        ' on. The layout is rebuilt before the scroll position is read, so the scroll step runs
        ' against the new layout.
        If (Not RegionPainter.IsSingleView) AndAlso (ViewState.AutoRefresh) Then
            CoreRoutines.RedrawBoard(2)
        End If

        LayoutManager.Rebuild()

        With MainHost.Main
            Dim contentPanel As System.Windows.Forms.Panel = .ContentArea
            Dim infoBarTop As Integer = .InfoBar.Top
            Dim currentScroll As System.Drawing.Point = .ContentArea.AutoScrollPosition
            ' The AutoScrollPosition getter reports negative coordinates while the setter takes
            ' positive ones, so subtracting the current Y adds the distance already scrolled.
            ' InfoBar.Top 40 with a reported Y of -100 sets the position to (0, 140), and the
            ' horizontal scroll goes to 0.
            contentPanel.AutoScrollPosition = New System.Drawing.Point(0, infoBarTop - currentScroll.Y)
        End With

        ' In single view the page at the current index minus one is shown again; otherwise the
        ' scroll is only flagged as moved.
        If RegionPainter.IsSingleView Then
            PageNavigator.ShowPage(PageIndexState.CurrentPage - 1, True)
        End If
        If Not RegionPainter.IsSingleView Then
            ScrollState.ScrollWasMoved = True
        End If
    End Sub

    Friend Sub GetWaveVolume(ByRef volume As Integer)
        Dim result As Integer
        Dim rawVolume As Integer

        ' With sound disabled the caller gets 0 and the device is never queried.
        If CryptoSettings.SoundEnabled Then
        Else
            volume = 0
            Exit Sub
        End If

        ' Device 0 is queried. The return code is stored but not checked, and the raw value is
        ' passed back exactly as returned.
        result = waveOutGetVolume(0, rawVolume)
        volume = rawVolume
    End Sub

    ''' <summary>
    ''' Builds two item selections, paints each board region clipped to the selected items on it,
    ''' and invalidates the union of what was painted. selectMode decides which items are
    ''' highlighted, and addMode can widen the set used for clipping without changing the highlight.
    ''' Both use the same codes: 1 and 3 take every item, 2 the item under the cursor and 4 the
    ''' marked items. selectMode 9 picks weighted items, while addMode 9 takes every item.
    ''' </summary>
    Friend Sub CombineClipRegions(ByVal redrawMode As Integer, ByVal addMode As Integer, ByVal selectMode As Integer)
        Dim i As Integer
        Dim selected As Boolean()
        Dim regionIndex As Integer
        Dim itemBounds As System.Drawing.Rectangle
        Dim clipRegion As System.Drawing.Region
        Dim currentItem As Integer
        Dim itemCount As Integer
        Dim excludedRegion As System.Drawing.Region
        Dim sameKind As Boolean
        Dim combined As System.Drawing.Region

        ' BeginUpdate runs first. redrawMode 1 or 2 raises the full or the partial redraw flag,
        ' and any other value raises neither.
        DrawingState.BeginUpdate()
        If redrawMode = 1 Then
            RedrawFlags.FullRedraw = True
        End If
        If redrawMode = 2 Then
            PartialRedrawFlags.PartialRedraw = True
        End If

        itemCount = GameBoard.ItemCount
        ' Both arrays get itemCount + 1 slots and are used from index 1, matching the 1-based item
        ' tables.
        ReDim selected(itemCount)
        ReDim HighlightState.Highlighted(itemCount)
        For i = 1 To itemCount
            selected(i) = False
        Next
        For i = 1 To itemCount
            HighlightState.Highlighted(i) = False
        Next

        If selectMode = 1 Then
            For i = 1 To itemCount
                selected(i) = True
            Next
        End If
        If selectMode = 2 Then
            Selection.Cursor.GetCurrentItem(currentItem)
            For i = 1 To itemCount
                selected(i) = (i = currentItem)
            Next
        End If
        If selectMode = 3 Then
            For i = 1 To itemCount
                selected(i) = True
            Next
        End If
        If selectMode = 4 Then
            For i = 1 To itemCount
                selected(i) = GameBoard.ItemMarked(i)
            Next
        End If
        If selectMode = 9 Then
            ' Mode 9 tests only every fifth item, starting one past the pattern offset. With
            ' offset 2 and 12 items it tests items 3 and 8, and every other item stays False.
            For i = 1 + PatternSource.Current.GetOffset() To itemCount Step 5
                selected(i) = GameBoard.ItemWeights(i) > 0
            Next
        End If

        ' The highlight is copied here, before the add modes run, so HighlightState reflects only
        ' selectMode.
        For i = 1 To itemCount
            HighlightState.Highlighted(i) = selected(i)
        Next

        If addMode = 1 Then
            For i = 1 To itemCount
                selected(i) = True
            Next
        End If
        If addMode = 2 Then
            Selection.Cursor.GetCurrentItem(currentItem)
            For i = 1 To itemCount
                selected(i) = selected(i) Or (i = currentItem)
            Next
        End If
        If addMode = 3 Then
            For i = 1 To itemCount
                selected(i) = True
            Next
        End If
        If addMode = 4 Then
            For i = 1 To itemCount
                selected(i) = selected(i) Or GameBoard.ItemMarked(i)
            Next
        End If
        If addMode = 9 Then
            For i = 1 To itemCount
                selected(i) = True
            Next
        End If

        ' ClipCache is reset with -1 before any region is painted, and combined starts empty so it
        ' can collect every painted clip.
        ClipCache.Reset(-1)
        combined = New System.Drawing.Region
        combined.MakeEmpty()

        For regionIndex = 1 To GameBoard.RegionCount
            sameKind = False
            ' A region that is empty when measured against RegionFlags.MeasureGraphics is skipped.
            ' clipRegion is created only when a selected item belongs to the region, so it stays
            ' Nothing for a region with no selected item.
            If Not GameBoard.Regions(regionIndex).IsEmpty(RegionFlags.MeasureGraphics) Then
                For i = 1 To GameBoard.ItemCount
                    ' Items are matched to the region by object identity, not by equal area.
                    If (GameBoard.ItemRegions(i) Is GameBoard.Regions(regionIndex)) AndAlso selected(i) Then
                        If clipRegion Is Nothing Then
                            clipRegion = New System.Drawing.Region
                            clipRegion.MakeEmpty()
                        End If
                        ' A selected item of the region's own kind marks the region as same-kind.
                        ' An item of another kind adds only its bounding rectangle to the clip.
                        If GameBoard.ItemKinds(i) = GameBoard.RegionKinds(regionIndex) Then
                            sameKind = True
                        End If
                        If GameBoard.ItemKinds(i) <> GameBoard.RegionKinds(regionIndex) Then
                            ItemGeometry.GetItemBounds(GameBoard.ItemShapes(i), RegionFlags.MeasureGraphics, itemBounds)
                            ProgramFileHelpers.AddRectToRegion(clipRegion, itemBounds)
                        End If
                    End If
                Next
                If clipRegion IsNot Nothing Then
                    ' The gathered rectangles are cut first to the region's inner bounds for its
                    ' kind and position, and then to the region itself, so nothing outside the
                    ' region is painted.
                    BoardLayout.GetInnerBounds(GameBoard.RegionKinds(regionIndex), GameBoard.RegionPositions(regionIndex), itemBounds)
                    clipRegion.Intersect(itemBounds)
                    clipRegion.Intersect(GameBoard.Regions(regionIndex))
                    ' For a same-kind item, the region minus its adjusted inner bounds is added
                    ' back into the clip. itemBounds passes through AdjustRectangle with mode 1
                    ' before the exclusion and with mode 2 after it.
                    If sameKind Then
                        excludedRegion = GameBoard.Regions(regionIndex).Clone()
                        RegionState.AdjustRectangle(1, itemBounds)
                        excludedRegion.Exclude(itemBounds)
                        RegionState.AdjustRectangle(2, itemBounds)
                        PageRegionPrinter.MergeRegions(clipRegion, excludedRegion)
                        excludedRegion.Dispose()
                        excludedRegion = Nothing
                    End If
                    ' Only a non-empty clip is painted and merged. The clip is disposed and reset
                    ' to Nothing either way, so the next region starts fresh.
                    If Not clipRegion.IsEmpty(RegionFlags.MeasureGraphics) Then
                        DispatchRegionOp(regionIndex, clipRegion)
                        PageRegionPrinter.MergeRegions(combined, clipRegion)
                    End If
                    clipRegion.Dispose()
                    clipRegion = Nothing
                End If
            End If
        Next

        ' One invalidation covers all painted regions, and the highlight array is then shrunk to a
        ' single slot.
        RegionUtilities.InvalidateRegion(combined)
        combined.Dispose()
        combined = Nothing
        ReDim HighlightState.Highlighted(0)
    End Sub

    ''' <summary>
    ''' Reads one entry header with the reader that matches its format kind and version. For kind 1,
    ''' versions up to 1 give level 1, versions 2 to 4 give level 2, versions 5 to 10 give level 3,
    ''' and version 11 or later gives level 4. Kinds 2 and 3 step up one level per version until
    ''' level 4. So kind 1 version 7 reads at level 3, while kind 2 version 7 reads at level 4.
    ''' </summary>
    Friend Sub ReadEntryByKind(ByVal reader As System.IO.BinaryReader, ByVal formatKind As Integer, ByVal version As Integer, ByRef entry As EntryFormats.EntryHeader)
        Dim level As Integer

        If formatKind = 1 Then
            If version <= 1 Then
                level = 1
            End If
            If version >= 2 AndAlso version <= 4 Then
                level = 2
            End If
            If version >= 5 AndAlso version <= 10 Then
                level = 3
            End If
            If version >= 11 Then
                level = 4
            End If
        End If
        If formatKind = 2 Then
            If version <= 1 Then
                level = 1
            End If
            If version = 2 Then
                level = 2
            End If
            If version = 3 Then
                level = 3
            End If
            If version >= 4 Then
                level = 4
            End If
        End If
        If formatKind = 3 Then
            If version <= 1 Then
                level = 1
            End If
            If version = 2 Then
                level = 2
            End If
            If version = 3 Then
                level = 3
            End If
            If version >= 4 Then
                level = 4
            End If
        End If
        ' A format kind other than 1, 2 or 3 leaves level at 0, so nothing is read and entry keeps
        ' its incoming contents. Levels 3 and 4 share the third reader, which is told the level.
        If level = 1 Then
            EntryReaderV1.ReadEntry(reader, entry)
        End If
        If level = 2 Then
            EntryReaderV2.ReadEntry(reader, entry)
        End If
        If level = 3 Then
            EntryReaderV3.ReadEntry(reader, entry, level)
        End If
        If level = 4 Then
            EntryReaderV3.ReadEntry(reader, entry, level)
        End If
    End Sub

    Friend Sub DrawBitmapRegion(ByVal sourceBitmap As System.Drawing.Bitmap, ByVal target As System.Drawing.Graphics, ByVal targetRect As System.Drawing.Rectangle, ByVal scaleX As Single, ByVal scaleY As Single)
        ' Passes every argument unchanged to ImageRenderer.DrawImage with mode 2.
        ImageRenderer.DrawImage(2, sourceBitmap, target, targetRect, scaleX, scaleY)
    End Sub

    ''' <summary>
    ''' Converts an item's stored offset into a board position in x and y. The explicit kinds 11,
    ''' 21, 22 and 24 are tested before the sound and panel flags from KindInfo, so those flags only
    ''' matter for other kinds. For an unknown kind, or a placement other than 1 or 2, x and y are
    ''' left as passed in.
    ''' </summary>
    Friend Sub ComputeOffset(ByVal itemKind As Integer, ByVal itemIndex As Integer, ByRef x As Single, ByRef y As Single)
        Dim pageX As Integer
        Dim isPanelKind As Boolean
        Dim offsetX As Single
        Dim panelY As Integer
        Dim offsetY As Single
        Dim panelX As Integer
        Dim isSoundKind As Boolean
        Dim pageY As Integer
        Dim page As Integer
        Dim pageScale As Single
        Dim placement As Integer

        KindInfo.GetKindFlags(itemKind, isSoundKind, isPanelKind)

        If itemKind = 11 Then
            With ShapeStore.Shapes(itemIndex)
                placement = .Placement
                page = .PageIndex
            End With
        ElseIf itemKind = 21 Then
            With ShapeStore.Shapes(itemIndex)
                placement = .Placement
                page = .PageIndex
            End With
        ElseIf itemKind = 22 Then
            With ImageTable.Images(itemIndex)
                placement = .Placement
                page = .PageIndex
            End With
        ElseIf itemKind = 24 Then
            With FrameCounter.Entries(itemIndex)
                placement = .Placement
                page = .PageIndex
            End With
        ElseIf isSoundKind Then
            With SessionAudioSettings.SoundEntries(itemIndex)
                placement = .Placement
                page = .PageIndex
            End With
        ElseIf isPanelKind Then
            With DisplayConfig.TextBoxes(itemIndex)
                placement = .Placement
                page = .PageIndex
            End With
        Else
            Exit Sub
        End If

        ' Kind 24 has no offset and is placed exactly at the page or panel origin.
        If itemKind = 24 Then
            If placement = 1 Then
                PageNavigator.GetPageOrigin(page, pageX, pageY)
                x = pageX
                y = pageY
            End If
            If placement = 2 Then
                PanelLayout.GetPanelOrigin(page, panelX, panelY)
                x = panelX
                y = panelY
            End If
            Exit Sub
        End If

        If itemKind = 11 Then
            With ShapeStore.Shapes(itemIndex)
                offsetX = .OffsetX
                offsetY = .OffsetY
            End With
        ElseIf itemKind = 21 Then
            With ShapeStore.Shapes(itemIndex)
                offsetX = .OffsetX
                offsetY = .OffsetY
            End With
        ElseIf itemKind = 22 Then
            With ImageTable.Images(itemIndex)
                offsetX = .OffsetX
                offsetY = .OffsetY
            End With
        ElseIf isSoundKind Then
            With SessionAudioSettings.SoundEntries(itemIndex)
                offsetX = .OffsetX
                offsetY = .OffsetY
            End With
        ElseIf isPanelKind Then
            With DisplayConfig.TextBoxes(itemIndex)
                offsetX = .OffsetX
                offsetY = .OffsetY
            End With
        End If

        ' Page placement scales the offset by the page frame's scale and divides it by the zoom.
        ' Origin 100, offset 50, scale 2 and zoom 4 give 100 + 50 * 2 / 4 = 125.
        If placement = 1 Then
            PageNavigator.GetPageOrigin(page, pageX, pageY)
            pageScale = CellTable.Frames(page).Scale
            x = pageX + offsetX * pageScale / GameBoard.ZoomFactor
            y = pageY + offsetY * pageScale / GameBoard.ZoomFactor
        End If

        ' Panel placement ignores the frame scale, so an offset of 50 at zoom 4 adds 12.5 to the
        ' panel origin.
        If placement = 2 Then
            PanelLayout.GetPanelOrigin(page, panelX, panelY)
            x = panelX + offsetX / GameBoard.ZoomFactor
            y = panelY + offsetY / GameBoard.ZoomFactor
        End If
    End Sub

    Friend Sub IncrementCounter()
        ' Each call adds one to GridSettings.GridScale, with no limit applied.
        GridSettings.GridScale = GridSettings.GridScale + 1
    End Sub

    ''' <summary>
    ''' Solves a tridiagonal system for the second derivatives of x and y as cubic splines over a
    ''' shared knot parameter, handling both curves in one pass. The forward sweep stores a
    ''' coefficient in each derivative array and a work value for each point. Knots must strictly
    ''' increase, because equal neighbours divide by zero and in Single give infinity or NaN rather
    ''' than an error.
    ''' </summary>
    Friend Sub ComputeSplineCoefficients()
        Dim j As Integer
        Dim currentT As Single
        Dim currentX As Single
        Dim previousY As Single
        Dim i As Integer
        Dim nextIndex As Integer
        Dim nextX As Single
        Dim previousT As Single
        Dim pivotX As Single
        Dim sigma As Single
        Dim previousIndex As Integer
        Dim pivotY As Single
        Dim currentY As Single
        Dim previousX As Single
        Dim nextY As Single
        Dim nextT As Single
        Dim pointCount As Integer

        ' pointCount should be at least 2, because the end formula reads index pointCount - 1.
        pointCount = TextMetrics.PointCount
        ' The start is seeded with coefficient -0.5 and work 0 for both curves.
        SplineX.Derivatives(1) = -0.5F
        SplineWorkX.Values(1) = 0
        PageState.SplineDerivativesY(1) = -0.5F
        FileOptions.SplineWorkY(1) = 0
        ' previousIndex and nextIndex stay at i - 1 and i + 1 throughout the loop.
        previousIndex = 1
        nextIndex = 3
        For i = 2 To pointCount - 1
            previousX = FrameIndex.PointX(previousIndex)
            currentX = FrameIndex.PointX(i)
            nextX = FrameIndex.PointX(nextIndex)
            previousY = CurvePoints.PointY(previousIndex)
            currentY = CurvePoints.PointY(i)
            nextY = CurvePoints.PointY(nextIndex)
            previousT = CurveParams.Knots(previousIndex)
            currentT = CurveParams.Knots(i)
            nextT = CurveParams.Knots(nextIndex)
            ' sigma is where the current knot sits between its two neighbours, so knots 0, 1 and 3
            ' give sigma = 1 / 3.
            sigma = (currentT - previousT) / (nextT - previousT)
            pivotX = sigma * SplineX.Derivatives(previousIndex) + 2.0F
            pivotY = sigma * PageState.SplineDerivativesY(previousIndex) + 2.0F
            SplineX.Derivatives(i) = (sigma - 1.0F) / pivotX
            PageState.SplineDerivativesY(i) = (sigma - 1.0F) / pivotY
            ' The work value is the change in slope across the point, scaled by 6 and divided by
            ' the span of both intervals, minus the carried work value, all divided by the pivot.
            ' With x at 0, 1 and 3 on knots 0, 1 and 3, both slopes are 1, so only the carried
            ' term remains.
            SplineWorkX.Values(i) = (6.0F * ((nextX - currentX) / (nextT - currentT) - (currentX - previousX) / (currentT - previousT)) / (nextT - previousT) - sigma * SplineWorkX.Values(previousIndex)) / pivotX
            FileOptions.SplineWorkY(i) = (6.0F * ((nextY - currentY) / (nextT - currentT) - (currentY - previousY) / (currentT - previousT)) / (nextT - previousT) - sigma * FileOptions.SplineWorkY(previousIndex)) / pivotY
            previousIndex = previousIndex + 1
            nextIndex = nextIndex + 1
        Next i
        ' The last point is closed from the final work value and the last sweep coefficient, the
        ' mirror of the seeded start. Back substitution then fills every point below it.
        SplineX.Derivatives(pointCount) = -SplineWorkX.Values(pointCount - 1) / (SplineX.Derivatives(pointCount - 1) + 2.0F)
        PageState.SplineDerivativesY(pointCount) = -FileOptions.SplineWorkY(pointCount - 1) / (PageState.SplineDerivativesY(pointCount - 1) + 2.0F)
        ' The loop must run downward, because each point uses the finished derivative of the point
        ' above it.
        For j = pointCount - 1 To 1 Step -1
            SplineX.Derivatives(j) = SplineX.Derivatives(j) * SplineX.Derivatives(j + 1) + SplineWorkX.Values(j)
            PageState.SplineDerivativesY(j) = PageState.SplineDerivativesY(j) * PageState.SplineDerivativesY(j + 1) + FileOptions.SplineWorkY(j)
        Next
    End Sub

    ''' <summary>
    ''' Applies the ComputeOffset scale rule to x and y in place. Mode 1 multiplies by the frame's
    ''' scale and divides by the zoom, mode 2 divides by the zoom only, and any other mode leaves
    ''' both unchanged. Frame scale 2 and zoom 4 turn 50 into 25.
    ''' </summary>
    Friend Sub ScaleByFactor(ByVal mode As Integer, ByVal frameIndex As Integer, ByRef x As Single, ByRef y As Single)
        If mode = 1 Then
            Dim frameScale As Single = CellTable.Frames(frameIndex).Scale
            x = x * frameScale / GameBoard.ZoomFactor
            y = y * frameScale / GameBoard.ZoomFactor
        End If
        If mode = 2 Then
            x = x / GameBoard.ZoomFactor
            y = y / GameBoard.ZoomFactor
        End If
    End Sub

    ''' <summary>
    ''' Sends the clip to the painter for the region's kind, and kinds outside 1 to 7 paint nothing.
    ''' CombineClipRegions calls this once for each region whose clip is not empty.
    ''' </summary>
    Friend Sub DispatchRegionOp(ByVal regionIndex As Integer, ByVal targetRegion As System.Drawing.Region)
        Select Case GameBoard.RegionKinds(regionIndex)
            Case 1
                ShapePainter.PaintShape(regionIndex, targetRegion)
            Case 2
                RenderQueue.PaintScreen(regionIndex, targetRegion)
            Case 3
                ImagePainter.PaintImage(regionIndex, targetRegion)
            Case 4
                ClipRegionHelpers.PaintClippedItem(regionIndex, targetRegion)
            Case 5
                TextPainter.PaintText(regionIndex, targetRegion)
            Case 6
                SoundPainter.PaintSound(regionIndex, targetRegion)
            Case 7
                FramePainter.PaintFrame(regionIndex, targetRegion)
        End Select
    End Sub

    ''' <summary>
    ''' Reads the caption, source id and variant id of an item from the table its kind selects.
    ''' Kinds 11 and 21 share the shape table, and kinds 23, 31, 42, 44 and 45 share the sound
    ''' table. Any other kind returns an empty caption and -1 for both ids.
    ''' </summary>
    Friend Sub LookupKindInfo(ByVal itemKind As Integer, ByVal itemIndex As Integer, ByRef caption As String, ByRef sourceId As Integer, ByRef variantId As Integer)
        Dim foundVariant As Integer
        Dim foundSource As Integer
        Dim foundCaption As String

        Select Case itemKind
            Case 1
                With CellTable.Frames(itemIndex)
                    foundCaption = .Caption
                    foundSource = .SourceId
                    foundVariant = .VariantId
                End With

            Case 2
                With NoteTable.Notes(itemIndex)
                    foundCaption = .Caption
                    foundSource = .SourceId
                    foundVariant = .VariantId
                End With

            Case 3
                With TitleColumns.Columns(itemIndex)
                    foundCaption = .Caption
                    foundSource = .SourceId
                    foundVariant = .VariantId
                End With

            Case 11, 21
                With ShapeStore.Shapes(itemIndex)
                    foundCaption = .Caption
                    foundSource = .SourceId
                    foundVariant = .VariantId
                End With

            Case 22
                With ImageTable.Images(itemIndex)
                    foundCaption = .Caption
                    foundSource = .SourceId
                    foundVariant = .VariantId
                End With

            Case 23, 31, 42, 44, 45
                With SessionAudioSettings.SoundEntries(itemIndex)
                    foundCaption = .Caption
                    foundSource = .SourceId
                    foundVariant = .VariantId
                End With

            Case 43
                With DisplayConfig.TextBoxes(itemIndex)
                    foundCaption = .Caption
                    foundSource = .SourceId
                    foundVariant = .VariantId
                End With

            Case Else
                foundCaption = ""
                foundSource = -1
                foundVariant = -1

        End Select

        ' The values pass through locals, so every branch assigns all three outputs once, here at
        ' the end.
        caption = foundCaption
        sourceId = foundSource
        variantId = foundVariant

    End Sub

End Module
