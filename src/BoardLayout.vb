' Layout helpers for a board made of frames, slots, panels and nested sections, all working on
' shared module-level arrays rather than on their own state. The size and origin helpers scale
' pixel values by GameBoard.Zoom. The slot and section removers close gaps by shifting every
' parallel array down and then renumbering the indices that point into those arrays. FindEntry is
' a binary search over a 1-based, case-insensitively sorted key array, paired with an id array
' that tells apart entries whose keys are equal.
Option Strict Off
Option Explicit On

Friend Module BoardLayout

    ''' <summary>
    ''' Returns through the ByRef result. For SizeMode 1 the base size is scaled by the piece's
    ''' frame SizeFactor and divided by the zoom; for SizeMode 2 it is only divided by the zoom. For
    ''' any other mode the caller's incoming value of result is kept, and only the minimum is
    ''' applied to it.
    ''' </summary>
    Friend Sub GetScaledSize(ByVal pieceIndex As Integer, ByVal baseSize As Integer, ByRef result As Integer, ByVal minimum As Integer)
        Dim sizeMode As Integer
        Dim frameNumber As Integer
        sizeMode = DisplayConfig.Pieces(pieceIndex).SizeMode
        frameNumber = DisplayConfig.Pieces(pieceIndex).FrameNumber

        ' Example: baseSize 40, SizeFactor 1.5 and Zoom 2 give CInt(40 * 1.5 / 2) = 30; CInt
        ' rounds to the nearest value rather than truncating.
        If sizeMode = 1 Then
            result = CInt(baseSize * CellTable.Frames(frameNumber).SizeFactor / GameBoard.Zoom)
        End If

        If sizeMode = 2 Then
            result = CInt(baseSize / GameBoard.Zoom)
        End If

        ' The floor is applied after scaling in every mode, so a high zoom can never shrink a
        ' piece below the minimum.
        If result < minimum Then
            result = minimum
        End If
    End Sub

    ' Removes the specified item from the slot arrays.
    Friend Sub RemoveSlot(ByVal slotIndex As Integer)
        ' Each Array.Copy moves elements slotIndex+1 through 50 down by one, so every array must
        ' reach index 50. Array.Copy handles the overlapping source and target correctly. Index 50
        ' itself is not cleared and keeps its old value. All twelve arrays are shifted the same
        ' way so that a slot's data stays aligned across them.
        Array.Copy(SlotCaptions.Captions, slotIndex + 1, SlotCaptions.Captions, slotIndex, 50 - slotIndex)
        Array.Copy(FileOptions.SlotFiles, slotIndex + 1, FileOptions.SlotFiles, slotIndex, 50 - slotIndex)
        Array.Copy(SlotPositions.Positions, slotIndex + 1, SlotPositions.Positions, slotIndex, 50 - slotIndex)
        Array.Copy(SlotSizes.Sizes, slotIndex + 1, SlotSizes.Sizes, slotIndex, 50 - slotIndex)
        Array.Copy(FrameIndex.SlotFrames, slotIndex + 1, FrameIndex.SlotFrames, slotIndex, 50 - slotIndex)
        Array.Copy(SlotStyles.Styles, slotIndex + 1, SlotStyles.Styles, slotIndex, 50 - slotIndex)
        Array.Copy(ElapsedSeconds.SlotTimes, slotIndex + 1, ElapsedSeconds.SlotTimes, slotIndex, 50 - slotIndex)
        Array.Copy(DisplayConfig.SlotSettings, slotIndex + 1, DisplayConfig.SlotSettings, slotIndex, 50 - slotIndex)
        Array.Copy(ColorDefaults.SlotColors, slotIndex + 1, ColorDefaults.SlotColors, slotIndex, 50 - slotIndex)
        Array.Copy(SlotFonts.Fonts, slotIndex + 1, SlotFonts.Fonts, slotIndex, 50 - slotIndex)
        Array.Copy(SlotPanels.Names, slotIndex + 1, SlotPanels.Names, slotIndex, 50 - slotIndex)
        Array.Copy(SlotStates.States, slotIndex + 1, SlotStates.States, slotIndex, 50 - slotIndex)
        FocusAnimator.Reset(50, 50)
    End Sub

    ''' <summary>
    ''' Places the origin a zoom-scaled margin inside the top-left corner of the frame's grid cell,
    ''' using GameBoard.ColumnLefts and GameBoard.RowTops.
    ''' </summary>
    Friend Sub GetFrameOrigin(ByVal frameNumber As Integer, ByRef originX As Integer, ByRef originY As Integer)
        Dim margin As Integer
        Dim column As Integer
        Dim row As Integer

        column = CellTable.Frames(frameNumber).Column
        row = CellTable.Frames(frameNumber).Row
        ' Fix truncates, and the result is floored at 3. Zoom 2 gives a margin of 8, while Zoom 8
        ' gives Fix(2) = 2, which is raised to 3.
        margin = CInt(Fix(16 / GameBoard.Zoom))
        If margin < 3 Then margin = 3

        originX = GameBoard.ColumnLefts(column) + margin
        originY = GameBoard.RowTops(row) + margin
    End Sub

    ''' <summary>
    ''' kind picks which table supplies the border flag: 1 for frames, 2 for slot panels, 3 for
    ''' title columns. Any other kind keeps the default of True and so is always shrunk.
    ''' </summary>
    Friend Sub GetInnerBounds(ByVal kind As Integer, ByVal itemIndex As Integer, ByRef bounds As System.Drawing.Rectangle)
        Dim borderWidth As Integer
        Dim area As System.Drawing.Rectangle
        MediaPlayerHelpers.GetItemBounds(kind, itemIndex, area)
        Dim hasBorder As Boolean = True

        If kind = 1 Then
            hasBorder = CellTable.Frames(itemIndex).HasBorder
        End If
        If kind = 2 Then
            hasBorder = SlotPanels.Panels(itemIndex).HasBorder
        End If
        If kind = 3 Then
            hasBorder = TitleColumns.Columns(itemIndex).HasBorder
        End If

        ' A negative Inflate moves each edge inward by borderWidth. A 100x50 area at (10,10) with
        ' a width of 2 becomes 96x46 at (12,12).
        If hasBorder Then
            BorderSettings.GetBorderWidth(kind, borderWidth)
            area.Inflate(-borderWidth, -borderWidth)
        End If

        bounds = area
    End Sub

    ''' <summary>
    ''' keys must be sorted with the same case-insensitive comparison that StrComp Text uses, and it
    ''' is treated as 1-based, with index 0 never examined. ids runs parallel to keys. On a hit,
    ''' position is the index holding both the key and the id. On a miss, position is where the
    ''' search stopped, which is useful for inserting after that index.
    ''' </summary>
    Friend Sub FindEntry(ByVal keys() As String, ByVal key As String, ByVal ids() As Integer, ByVal id As Integer, ByRef found As Boolean, ByRef position As Integer)
        Dim middle As Integer
        Dim upper As Integer
        Dim low As Integer
        Dim high As Integer
        Dim comparison As Integer
        Dim first As Integer
        Dim last As Integer
        Dim scan As Integer

        upper = UBound(keys, 1)

        ' An array whose upper bound is 0 holds only the unused slot 0, so it counts as empty.
        If upper = 0 Then
            found = False
            position = 0
            Exit Sub
        End If

        low = 0
        high = upper + 1

        ' low starts at 0 and high at upper+1, so middle always falls between 1 and upper and
        ' never reaches past either end of the used range.
        Do While high - low > 1 ' Binary search
            middle = (low + high) \ 2
            comparison = StrComp(keys(middle), key, CompareMethod.Text)
            Select Case comparison
                Case -1
                    low = middle
                Case 1
                    high = middle
                Case 0
                    ' Found it. Match can be anywhere from start to end.
                    first = middle
                    ' Equal keys may sit on either side of the probe, so the code widens to the
                    ' whole run of equal keys before checking ids. Example: keys "a","b","b","c"
                    ' at 1 to 4 with key "b" first probes 2, then widens to the run 2 to 3.
                    scan = middle - 1
                    Do While scan >= 1
                        If StrComp(keys(scan), key, CompareMethod.Text) <> 0 Then Exit Do
                        first = scan
                        scan = scan - 1
                    Loop

                    last = middle
                    scan = middle + 1
                    Do While scan <= upper
                        If StrComp(keys(scan), key, CompareMethod.Text) <> 0 Then Exit Do
                        last = scan
                        scan = scan + 1
                    Loop

                    ' Only the run of equal keys is scanned for the id, so a duplicate key with a
                    ' different id is not a hit.
                    For scan = first To last
                        If ids(scan) = id Then
                            found = True
                            position = scan
                            Exit Sub
                        End If
                    Next scan

                    ' The key exists but the id does not, so position points at the end of the run
                    ' of equal keys, and a new entry would follow them.
                    found = False
                    position = last
                    Exit Sub
                Case Else
                    Exit Do
            End Select
        Loop

        ' Here low is the last index whose key sorts before the search key, or 0 if none does.
        ' With the keys above and the key "bb", low ends at 3.
        found = False
        position = low
    End Sub

    ''' <summary>
    ''' Sections own contiguous row ranges, rows own cell ranges, cells own tile ranges, and tiles
    ''' own layer ranges, each stored as first and last indices. Removing a section therefore
    ''' deletes one contiguous block at every level. The code shifts each level down, shrinks the
    ''' counts, and subtracts the removed sizes from the indices stored after the gap.
    ''' </summary>
    Friend Sub DeleteSection(ByVal sectionIndex As Integer)
        Dim i As Integer
        Dim target As Integer
        Dim firstRow As Integer
        Dim lastRow As Integer
        Dim removedRows As Integer
        Dim firstCell As Integer
        Dim lastCell As Integer
        Dim removedCells As Integer
        Dim firstTile As Integer
        Dim lastTile As Integer
        Dim removedTiles As Integer
        Dim firstLayer As Integer
        Dim lastLayer As Integer
        Dim removedLayers As Integer

        ' The block at each level spans from the first child of the first parent to the last child
        ' of the last parent, which relies on sibling ranges being adjacent and in order. Example:
        ' rows 4 to 6 remove 3 rows.
        firstRow = GameBoard.SectionFirstRow(sectionIndex)
        lastRow = GameBoard.SectionLastRow(sectionIndex)
        removedRows = lastRow - firstRow + 1

        firstCell = GameBoard.RowFirstCell(firstRow)
        lastCell = GameBoard.RowLastCell(lastRow)
        removedCells = lastCell - firstCell + 1

        firstTile = GameBoard.CellFirstTile(firstCell)
        lastTile = GameBoard.CellLastTile(lastCell)
        removedTiles = lastTile - firstTile + 1

        firstLayer = GameBoard.TileFirstLayer(firstTile)
        lastLayer = GameBoard.TileLastLayer(lastTile)
        removedLayers = lastLayer - firstLayer + 1

        ' The copy loops run while the counts still hold their old values, so they read up to the
        ' old last entry. Moving these steps after the count updates would leave the tail entries
        ' behind.
        For i = sectionIndex + 1 To GameBoard.SectionCount
            GameBoard.SectionFirstRow(i - 1) = GameBoard.SectionFirstRow(i)
            GameBoard.SectionLastRow(i - 1) = GameBoard.SectionLastRow(i)
        Next i

        ' Entries after the removed block slide down to fill the gap. With rows 4 to 6 removed,
        ' old row 7 becomes row 4, and so on.
        target = firstRow
        For i = lastRow + 1 To GameBoard.RowCount
            GameBoard.RowKeys(target) = GameBoard.RowKeys(i)
            GameBoard.RowBounds(target) = GameBoard.RowBounds(i)
            GameBoard.RowFirstCell(target) = GameBoard.RowFirstCell(i)
            GameBoard.RowLastCell(target) = GameBoard.RowLastCell(i)
            target = target + 1
        Next i

        target = firstCell
        For i = lastCell + 1 To GameBoard.CellCount
            GameBoard.CellKeys(target) = GameBoard.CellKeys(i)
            GameBoard.CellBounds(target) = GameBoard.CellBounds(i)
            GameBoard.CellFirstTile(target) = GameBoard.CellFirstTile(i)
            GameBoard.CellLastTile(target) = GameBoard.CellLastTile(i)
            target = target + 1
        Next i

        target = firstTile
        For i = lastTile + 1 To GameBoard.TileCount
            GameBoard.TileKeys(target) = GameBoard.TileKeys(i)
            GameBoard.TileKinds(target) = GameBoard.TileKinds(i)
            GameBoard.TileImages(target) = GameBoard.TileImages(i)
            GameBoard.TileTexts(target) = GameBoard.TileTexts(i)
            GameBoard.TileFlags(target) = GameBoard.TileFlags(i)
            GameBoard.TileBounds(target) = GameBoard.TileBounds(i)
            GameBoard.TileFirstLayer(target) = GameBoard.TileFirstLayer(i)
            GameBoard.TileLastLayer(target) = GameBoard.TileLastLayer(i)
            GameBoard.TileValues(target) = GameBoard.TileValues(i)
            GameBoard.TileColors(target) = GameBoard.TileColors(i)
            GameBoard.TileStyles(target) = GameBoard.TileStyles(i)
            GameBoard.TileFonts(target) = GameBoard.TileFonts(i)
            GameBoard.TileAligns(target) = GameBoard.TileAligns(i)
            GameBoard.TileSounds(target) = GameBoard.TileSounds(i)
            GameBoard.TileLinks(target) = GameBoard.TileLinks(i)
            GameBoard.TileStates(target) = GameBoard.TileStates(i)
            GameBoard.TileTags(target) = GameBoard.TileTags(i)
            target = target + 1
        Next i

        target = firstLayer
        For i = lastLayer + 1 To GameBoard.LayerCount
            GameBoard.LayerKeys(target) = GameBoard.LayerKeys(i)
            GameBoard.LayerValues(target) = GameBoard.LayerValues(i)
            target = target + 1
        Next i

        ' The counts are lowered only after every level has been shifted, and the render queue is
        ' then resized to the new totals.
        GameBoard.SectionCount = GameBoard.SectionCount - 1
        GameBoard.RowCount = GameBoard.RowCount - removedRows
        GameBoard.CellCount = GameBoard.CellCount - removedCells
        GameBoard.TileCount = GameBoard.TileCount - removedTiles
        GameBoard.LayerCount = GameBoard.LayerCount - removedLayers

        RenderQueue.ResizeLevels(GameBoard.SectionCount, GameBoard.RowCount, GameBoard.CellCount, GameBoard.TileCount, GameBoard.LayerCount)

        ' The moved entries still hold child indices from before the removal, so each is lowered
        ' by the size of the removed block below it. The old section covering rows 7 to 9 becomes
        ' rows 4 to 6.
        For i = sectionIndex To GameBoard.SectionCount
            GameBoard.SectionFirstRow(i) = GameBoard.SectionFirstRow(i) - removedRows
            GameBoard.SectionLastRow(i) = GameBoard.SectionLastRow(i) - removedRows
        Next i

        For i = firstRow To GameBoard.RowCount
            GameBoard.RowFirstCell(i) = GameBoard.RowFirstCell(i) - removedCells
            GameBoard.RowLastCell(i) = GameBoard.RowLastCell(i) - removedCells
        Next i

        For i = firstCell To GameBoard.CellCount
            GameBoard.CellFirstTile(i) = GameBoard.CellFirstTile(i) - removedTiles
            GameBoard.CellLastTile(i) = GameBoard.CellLastTile(i) - removedTiles
        Next i

        For i = firstTile To GameBoard.TileCount
            GameBoard.TileFirstLayer(i) = GameBoard.TileFirstLayer(i) - removedLayers
            GameBoard.TileLastLayer(i) = GameBoard.TileLastLayer(i) - removedLayers
        Next i

        ' Stored section numbers above the deleted one drop by one so that they follow the shifted
        ' arrays. A value equal to sectionIndex is not changed, so it now refers to the section
        ' that moved into that slot.
        For i = 1 To GameBoard.SelectionCount
            If GameBoard.SelectedSections(i) > sectionIndex Then
                GameBoard.SelectedSections(i) = GameBoard.SelectedSections(i) - 1
            End If
        Next i
        If GameBoard.CurrentSection > sectionIndex Then
            GameBoard.CurrentSection = GameBoard.CurrentSection - 1
        End If

        For i = 1 To GameBoard.MarkedCount
            If GameBoard.MarkedSections(i) > sectionIndex Then
                GameBoard.MarkedSections(i) = GameBoard.MarkedSections(i) - 1
            End If
        Next i
        If GameBoard.ActiveSection > sectionIndex Then
            GameBoard.ActiveSection = GameBoard.ActiveSection - 1
        End If
    End Sub

    Friend Sub ClearRegion()
        ' The parameterless Region constructor makes an infinite region, so MakeEmpty is needed to
        ' start the dirty region with nothing in it.
        RegionHolder.DirtyRegion = New Region
        RegionHolder.DirtyRegion.MakeEmpty()
    End Sub
End Module
