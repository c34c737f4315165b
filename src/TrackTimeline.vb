''' <summary>
''' Holds shared routines that format a millisecond time and a page position as text, resize the
''' per-cell arrays on GameBoard, advance a tick count, apply the current selection to cell weights,
''' and edit the rows that belong to one track. Each routine first increments a counter kept in
''' another module. Track edits work on six parallel row arrays and keep each track's row range in
''' TrackStarts.FirstRow and TrackEnds.LastRow, where 0 means the track holds no rows. When a
''' track's block is removed or inserted, the ranges of higher-numbered tracks shift by the same
''' amount so they keep pointing at their own rows.
''' </summary>
Module TrackTimeline

    ''' <summary>
    ''' Splits a millisecond count into minutes, seconds and tenths by whole-number division, so
    ''' leftover milliseconds are truncated, not rounded.
    ''' </summary>
    Friend Function FormatTime(ByVal milliseconds As Integer) As String
        Dim totalSeconds As Integer
        Dim totalMinutes As Integer
        Dim Seconds As Integer
        Dim tenths As Integer

        SizeColumns.FormatTimeCalls += 1

        ' For 125678 ms: tenths is 1256 - 1250 = 6, seconds is 125 - 120 = 5 and minutes is 2,
        ' giving "02:05.6". Minutes never wrap, and a value of 100 or more prints three digits.
        tenths = milliseconds \ 100
        totalSeconds = milliseconds \ 1000
        totalMinutes = milliseconds \ 60000
        tenths = tenths - totalSeconds * 10
        Seconds = totalSeconds - totalMinutes * 60

        ' For a non-negative input, tenths stays within 0 to 9 and seconds within 0 to 59, so the
        ' "0" and "00" patterns give a fixed-width seconds part.
        Return (Format(totalMinutes, "00") & ":" & Format(Seconds, "00") & "." & Format(tenths, "0"))

    End Function
    ''' <summary>
    ''' Passes cellCount to the helper for every per-cell array and frameCount only for the two
    ''' frame arrays, so one call asks for the same size on all cell-indexed arrays. Which of the
    ''' three helper modules handles an array is chosen per array.
    ''' </summary>
    Friend Sub ResizeCellArrays(ByVal cellCount As Integer, ByVal frameCount As Integer)

        DisplayConfig.SnapshotCalls += 1

        RegionState.ResizeArray(GameBoard.CellKinds, cellCount)
        RegionState.ResizeArray(GameBoard.CellOwners, cellCount)
        RegionState.ResizeArray(GameBoard.CellColors, cellCount)
        RegionArrayHelpers.ResizeRegionArray(GameBoard.CellRegions, cellCount)
        RegionState.ResizeArray(GameBoard.CellGroups, cellCount)

        ValueArrayHelpers.ResizeValues(GameBoard.CellPositionsX, cellCount)
        ValueArrayHelpers.ResizeValues(GameBoard.CellPositionsY, cellCount)
        ValueArrayHelpers.ResizeValues(GameBoard.CellWidths, cellCount)
        ValueArrayHelpers.ResizeValues(GameBoard.CellHeights, cellCount)
        ValueArrayHelpers.ResizeValues(GameBoard.CellDepths, cellCount)

        RegionState.ResizeArray(GameBoard.CellLinks, cellCount)
        RegionState.ResizeArray(GameBoard.CellParents, cellCount)
        RegionState.ResizeArray(GameBoard.CellChildren, cellCount)

        ValueArrayHelpers.ResizeValues(GameBoard.CellAnglesX, cellCount)
        ValueArrayHelpers.ResizeValues(GameBoard.CellAnglesY, cellCount)

        RegionState.ResizeArray(GameBoard.CellLayers, cellCount)

        ValueArrayHelpers.ResizeValues(GameBoard.CellOffsetsX, cellCount)
        ValueArrayHelpers.ResizeValues(GameBoard.CellOffsetsY, cellCount)

        ValueArrayHelpers.ResizeValues(GameBoard.CellStartTimes, cellCount)
        ValueArrayHelpers.ResizeValues(GameBoard.CellEndTimes, cellCount)
        ValueArrayHelpers.ResizeValues(GameBoard.CellDurations, cellCount)

        RegionState.ResizeArray(GameBoard.CellMarkers, cellCount)
        RegionState.ResizeArray(GameBoard.CellTargets, cellCount)

        RegionState.ResizeArray(GameBoard.FrameKinds, frameCount)
        RegionState.ResizeArray(GameBoard.FrameTargets, frameCount)

        MathHelpers.ResizeArray(GameBoard.CellWeights, cellCount)
        MathHelpers.ResizeArray(GameBoard.CellScores, cellCount)
        MathHelpers.ResizeArray(GameBoard.CellRatings, cellCount)

    End Sub
    ''' <summary>
    ''' The tick counter is raised before ModelInitializer.Initialize runs, so it already counts the
    ''' current tick during initialization.
    ''' </summary>
    Friend Sub AdvanceTick()

        TickState.TickCount += 1

        ModelInitializer.Initialize()

    End Sub
    Friend Function FormatProgress() As String

        Dim currentPage As Integer
        Dim pageCount As Integer

        PageIndexState.PageCalls += 1

        currentPage = GameBoard.CurrentPage
        pageCount = GameBoard.PageCount

        ' Returns nothing when there are no pages or the position is past the last page. Pages
        ' count from 1 as Navigator.GoToPage gives them, so page 2 of 5 gives " 2/5".
        If pageCount = 0 Or currentPage > pageCount Then
            Return ""
        End If

        ' The leading space is part of the result, so callers get either an empty string or text
        ' that starts with a space.
        Return " " & currentPage.ToString & "/" & pageCount.ToString

    End Function
    ''' <summary>
    ''' Reads the selected index through AppHelpers.GetSelectedIndex, where -1 means nothing is
    ''' selected. With a selection, the weight at that index grows by 1 before SelectItem is called.
    ''' Without one, each row whose StackCells entry is False grows by 0.5, and then the clip
    ''' regions are combined.
    ''' </summary>
    Friend Sub UpdateSelection()

        Dim selectedIndex As Integer

        NoteColumns.SelectionCalls += 1

        AppHelpers.GetSelectedIndex(selectedIndex)

        If selectedIndex = -1 Then
            ' Index 0 is skipped; rows count from 1 here, as in the stack copy of operation 3.
            For i As Integer = 1 To GameBoard.BlockRows
                If Not GameBoard.StackCells(i) Then
                    GameBoard.CellWeights(i) += 0.5
                End If
            Next

        End If


        If Not selectedIndex = -1 Then
            GameBoard.CellWeights(selectedIndex) += 1
        End If

        If selectedIndex = -1 Then

            ShadingHelpers.CombineClipRegions(1, 0, 1)
        End If

        If Not selectedIndex = -1 Then
            ItemSelector.SelectItem(selectedIndex, True)
        End If

    End Sub
    ''' <summary>
    ''' Runs one edit on the current track, chosen by operation 1 to 6; any other value only updates
    ''' the counters. Every branch is keyed by RangeStart.CurrentTrack.
    ''' </summary>
    Friend Sub ApplyEditOperation(ByVal operation As Integer)

        Dim frameMode As Integer
        Dim rowsMoved As Integer

        Dim upperRow As Integer
        Dim newUpperRow As Integer
        Dim firstRow As Integer
        Dim lastRow As Integer
        Dim targetRow As Integer
        Dim copyCount As Integer

        Dim rowArray As System.Array
        Dim lastTrack As Integer

        ' Both values are read before the increments, so PageCalls ends up holding the earlier
        ' session count plus the earlier elapsed value rounded by CInt, replacing whatever
        ' FormatProgress counted.
        Dim sessionBefore As Integer = RuntimeCounters.SessionCounter
        Dim elapsedBefore As Single = EditTiming.Elapsed

        RuntimeCounters.SessionCounter += 1

        EditTiming.Elapsed += 1
        PageIndexState.PageCalls = sessionBefore + CInt(elapsedBefore)

        ' Operation 1 removes the current track's block. Example: rows 10 to 13 with an upper
        ' bound of 20 give copyCount 20 - 14 + 1 = 7, moving rows 14 to 20 up to 10 to 16 in all
        ' six arrays; Array.Copy handles source and target overlapping within one array.
        If operation = 1 Then
            firstRow = TrackStarts.FirstRow(RangeStart.CurrentTrack)
            lastRow = TrackEnds.LastRow(RangeStart.CurrentTrack)

            If firstRow <> 0 Then

                upperRow = RowData.Cells.GetUpperBound(0)

                If lastRow < upperRow Then
                    ' we must do a shift
                    copyCount = upperRow - (lastRow + 1) + 1
                    rowArray = RowData.Cells
                    Array.Copy(rowArray, lastRow + 1, rowArray, firstRow, copyCount)
                    rowArray = RowNotes.Notes
                    Array.Copy(rowArray, lastRow + 1, rowArray, firstRow, copyCount)
                    rowArray = RowVolumes.Volumes
                    Array.Copy(rowArray, lastRow + 1, rowArray, firstRow, copyCount)
                    rowArray = RowEffects.Effects
                    Array.Copy(rowArray, lastRow + 1, rowArray, firstRow, copyCount)
                    rowArray = RowInstruments.Instruments
                    Array.Copy(rowArray, lastRow + 1, rowArray, firstRow, copyCount)
                    rowArray = LayerTable.Layers
                    Array.Copy(rowArray, lastRow + 1, rowArray, firstRow, copyCount)

                End If

                ' we need to clear old row
                newUpperRow = upperRow - (lastRow - firstRow + 1)
                ' In the example, newUpperRow is 20 - 4 = 16, the row handed to ClearRow.
                RowClearer.ClearRow(newUpperRow)

                ' now free it
                rowsMoved = lastRow - firstRow + 1

                TrackCounter.GetTrackCount(lastTrack)

                ' Only tracks numbered above the current one move back by rowsMoved (4 in the
                ' example), which relies on their rows lying after the current track's; a zero
                ' stays zero, so empty tracks stay empty.
                For track As Integer = RangeStart.CurrentTrack + 1 To lastTrack

                    If TrackStarts.FirstRow(track) <> 0 Then TrackStarts.FirstRow(track) = TrackStarts.FirstRow(track) - rowsMoved
                    If TrackEnds.LastRow(track) <> 0 Then TrackEnds.LastRow(track) = TrackEnds.LastRow(track) - rowsMoved

                Next

                ' Zeroing both ends marks the track as empty, which is what the firstRow check
                ' above and the search in operation 2 test for.
                TrackStarts.FirstRow(RangeStart.CurrentTrack) = 0
                TrackEnds.LastRow(RangeStart.CurrentTrack) = 0
            End If
        End If

        ' Operation 2 gives the current track a new block of BlockRows rows. The block goes in
        ' front of the first later track that holds rows, or after the last row when no later
        ' track does.
        If operation = 2 Then

            ' insert a row

            upperRow = RowData.Cells.GetUpperBound(0)

            ' we need to clear the bottom row in case we are adding to the bottom
            RowClearer.ClearRow(upperRow + GameBoard.BlockRows)

            TrackCounter.GetTrackCount(lastTrack)

            firstRow = 0

            ' Searches only tracks above the current one; the first with a nonzero start decides
            ' where the new block goes.
            For track As Integer = RangeStart.CurrentTrack + 1 To lastTrack
                If TrackStarts.FirstRow(track) <> 0 Then
                    'this row slot is not free
                    firstRow = TrackStarts.FirstRow(track)
                    Exit For
                End If
            Next

            If firstRow <> 0 Then

                ' Example: upper bound 20, BlockRows 4 and a later track starting at row 10 give
                ' copyCount 11, moving rows 10 to 20 down to 14 to 24. The copy reaches index
                ' upperRow + BlockRows, the same row cleared above.
                copyCount = upperRow - firstRow + 1

                targetRow = firstRow + GameBoard.BlockRows

                rowArray = RowData.Cells
                Array.Copy(rowArray, firstRow, rowArray, targetRow, copyCount)

                rowArray = RowNotes.Notes
                Array.Copy(rowArray, firstRow, rowArray, targetRow, copyCount)

                rowArray = RowVolumes.Volumes
                Array.Copy(rowArray, firstRow, rowArray, targetRow, copyCount)

                rowArray = RowEffects.Effects
                Array.Copy(rowArray, firstRow, rowArray, targetRow, copyCount)

                rowArray = RowInstruments.Instruments
                Array.Copy(rowArray, firstRow, rowArray, targetRow, copyCount)

                rowArray = LayerTable.Layers
                Array.Copy(rowArray, firstRow, rowArray, targetRow, copyCount)
                ' Every later track with rows moves down by BlockRows, so in the example a track
                ' at 10 to 13 becomes 14 to 17.
                For track As Integer = RangeStart.CurrentTrack + 1 To lastTrack
                    If TrackStarts.FirstRow(track) <> 0 Then TrackStarts.FirstRow(track) = TrackStarts.FirstRow(track) + GameBoard.BlockRows
                    If TrackEnds.LastRow(track) <> 0 Then TrackEnds.LastRow(track) = TrackEnds.LastRow(track) + GameBoard.BlockRows
                Next

            End If

            ' With no later track holding rows, the block is appended and takes rows 21 to 24 in
            ' the example; otherwise it takes the freed rows 10 to 13.
            If firstRow = 0 Then
                TrackStarts.FirstRow(RangeStart.CurrentTrack) = upperRow + 1
                TrackEnds.LastRow(RangeStart.CurrentTrack) = upperRow + GameBoard.BlockRows
            End If

            If firstRow <> 0 Then
                TrackStarts.FirstRow(RangeStart.CurrentTrack) = firstRow
                TrackEnds.LastRow(RangeStart.CurrentTrack) = firstRow + GameBoard.BlockRows - 1
            End If

        End If

        ' Operation 3 copies BlockRows entries from each stack array, starting at stack index 1,
        ' into the current track's rows from its first row on. It writes the same six arrays that
        ' the moves above shift.
        If operation = 3 Then
            ' restore a row from the stack.
            firstRow = 1
            targetRow = TrackStarts.FirstRow(RangeStart.CurrentTrack)
            copyCount = GameBoard.BlockRows
            Array.Copy(GameBoard.StackCells, firstRow, RowData.Cells, targetRow, copyCount)
            Array.Copy(GameBoard.StackNotes, firstRow, RowNotes.Notes, targetRow, copyCount)
            Array.Copy(GameBoard.StackVolumes, firstRow, RowVolumes.Volumes, targetRow, copyCount)
            Array.Copy(GameBoard.StackEffects, firstRow, RowEffects.Effects, targetRow, copyCount)
            Array.Copy(GameBoard.StackInstruments, firstRow, RowInstruments.Instruments, targetRow, copyCount)
            Array.Copy(GameBoard.StackLayers, firstRow, LayerTable.Layers, targetRow, copyCount)

        End If

        ' Later checks overwrite earlier ones, so MorphMode wins over InterpolateMode, then
        ' BlendMode, then sub-frame rendering; -1 is stored when none is enabled.
        If operation = 4 Then
            ' set junk flag to specify whether sub frame situations are available
            frameMode = -1
            If RenderFlags.SubFrameEnabled Then
                frameMode = 1
            End If

            If BlendMode.Enabled Then
                frameMode = 2
            End If

            If InterpolateMode.Enabled Then
                frameMode = 3
            End If

            If MorphMode.Enabled Then
                frameMode = 4
            End If

            ColorPalette.TrackModes(RangeStart.CurrentTrack) = frameMode

        End If

        ' Operations 5 and 6 each store one setting for the current track: the selection bounds,
        ' or the default file format.
        If operation = 5 Then
            CryptoSettings.TrackBounds(RangeStart.CurrentTrack) = GameBoard.SelectionBounds
        End If

        If operation = 6 Then
            TrackFormats.Formats(RangeStart.CurrentTrack) = FileOptions.DefaultFormat
        End If

    End Sub

End Module
