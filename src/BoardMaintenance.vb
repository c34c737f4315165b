' Keeps the board's display resources in step with its data and loads boards from a lesson
' archive. RefreshBoardResources matches each piece, sprite, label, panel and the cursor by kind
' and id against the GameBoard cache arrays. It takes over any handles, images and regions it
' finds, frees what no one took, rebuilds the pieces, and then loads or computes only what is
' still missing. ReadCatalog fills the entry offset table that LoadBoardEntry later reads from.
' ReadBoardEntry decodes one entry, reads the board, computes polygon bounds and starts the staged
' page load. The remaining routines adjust zoom, edit mode and view state through shared module
' fields.
Option Strict Off
Option Explicit On

Imports System.IO

Module BoardMaintenance
    ''' <summary>
    ''' Every GameBoard and cache array is used from index 1. The mode controls how much of the
    ''' unclaimed cache is freed: in modes 1 and 2, leftover label, panel and kind-11 sprite regions
    ''' are disposed, and mode 2 also clears RegionCache. Any other mode keeps those leftovers.
    ''' </summary>
    Friend Sub RefreshBoardResources(ByVal mode As Integer)
        Dim textVariant As Integer
        Dim text As String
        Dim cacheIndex As Integer
        Dim textMatches As Boolean
        Dim found As Boolean
        Dim kind, index, id As Integer
        NoteColumns.RefreshCount = NoteColumns.RefreshCount + 1
        ResourceCache.BeginReload()
        For index = 1 To GameBoard.PieceCount
            kind = GameBoard.PieceKinds(index)
            id = GameBoard.PieceIds(index)
            ' Only kind 1 pieces reuse a handle here. A piece with no cached match gets -2. Pieces
            ' of other kinds keep their current handle in this pass.
            If kind = 1 Then
                found = False
                ' The search is linear and the first slot with the same kind and id wins. A second
                ' piece with the same kind and id matches the same slot again and receives the -1
                ' left in it.
                For cacheIndex = 1 To GameBoard.CachedPieceCount
                    If kind = GameBoard.CachedPieceKinds(cacheIndex) AndAlso id = GameBoard.CachedPieceIds(cacheIndex) Then
                        found = True
                        Exit For
                    End If
                Next
                If found Then
                    GameBoard.PieceHandles(index) = GameBoard.CachedPieceHandles(cacheIndex)
                    ' Setting -1 marks the cached handle as handed over, so the slot is no longer
                    ' counted as unclaimed.
                    GameBoard.CachedPieceHandles(cacheIndex) = -1
                Else
                    GameBoard.PieceHandles(index) = -2
                End If
            End If
        Next
        For index = 1 To GameBoard.PieceCount
            kind = GameBoard.PieceKinds(index)
            id = GameBoard.PieceIds(index)
            ' For kind 3 the text depends on how LanguageIndex compares with the piece's text
            ' variant. If they are equal, the primary text is used. If LanguageIndex is greater,
            ' the secondary text is used. If it is lower, neither formatter runs.
            If kind = 3 Then
                PieceStyles.GetTextVariant(3, id, textVariant)
                If TemplateStrings.LanguageIndex = textVariant Then
                    TextFormatter.FormatText(id, TitleColumns.Entries(id).PrimaryText, text)
                End If
                If TemplateStrings.LanguageIndex > textVariant Then
                    TextFormatter.FormatText(id, TitleColumns.Entries(id).SecondaryText, text)
                End If
                found = False
                For cacheIndex = 1 To GameBoard.CachedPieceCount
                    If kind = GameBoard.CachedPieceKinds(cacheIndex) AndAlso id = GameBoard.CachedPieceIds(cacheIndex) Then
                        ' A slot only counts when its text handle has not been taken (is not -1)
                        ' and the text stored for that handle equals the newly formatted text.
                        textMatches = GameBoard.CachedTextHandles(cacheIndex) <> -1 AndAlso text = GameBoard.HandleTexts(GameBoard.CachedTextHandles(cacheIndex))
                        If textMatches Then
                            found = True
                            Exit For
                        End If
                        ' If LanguageIndex is at or above the variant, the search stops at the
                        ' first kind/id match even when the text differs. Otherwise it goes on to
                        ' later slots with the same kind and id. Example: LanguageIndex 2 and
                        ' variant 1 give secondary text; a first match with different text ends
                        ' the search, found stays False, and the piece gets -3.
                        If TemplateStrings.LanguageIndex >= textVariant Then
                            Exit For
                        End If
                    End If
                Next
                ' cacheIndex is read only when found is True. A loop that runs to the end leaves
                ' cacheIndex one past CachedPieceCount.
                If found Then
                    GameBoard.PieceTextHandles(index) = GameBoard.CachedTextHandles(cacheIndex)
                    GameBoard.CachedTextHandles(cacheIndex) = -1
                ElseIf TemplateStrings.LanguageIndex > textVariant Then
                    ' -3 marks a piece whose secondary text found no reusable handle. -2 below
                    ' covers every other miss.
                    GameBoard.PieceTextHandles(index) = -3
                Else
                    GameBoard.PieceTextHandles(index) = -2
                End If
            End If
        Next
        For index = 1 To GameBoard.SpriteCount
            kind = GameBoard.SpriteKinds(index)
            id = GameBoard.SpriteIds(index)
            ' Only image kinds 41 to 43 carry an image id. If no sprite slot matches, the single
            ' cached cursor slot is tried as a fallback. If neither matches, the sprite keeps its
            ' current image id. The load step near the end only acts on an id of -1.
            If kind = 41 OrElse kind = 42 OrElse kind = 43 Then
                found = False
                For cacheIndex = 1 To GameBoard.CachedSpriteCount
                    If kind = GameBoard.CachedSpriteKinds(cacheIndex) AndAlso id = GameBoard.CachedSpriteIds(cacheIndex) Then
                        found = True
                        Exit For
                    End If
                Next
                If found Then
                    GameBoard.SpriteImageIds(index) = GameBoard.CachedSpriteImageIds(cacheIndex)
                    GameBoard.CachedSpriteImageIds(cacheIndex) = -1
                ElseIf kind = GameBoard.CachedCursorKind AndAlso id = GameBoard.CachedCursorId Then
                    GameBoard.SpriteImageIds(index) = GameBoard.CachedCursorImageId
                    GameBoard.CachedCursorImageId = -1
                End If
            End If
        Next
        ' The cursor is handled like one more sprite, after all sprites. If a sprite already took
        ' the cached cursor image, the cursor receives the -1 left behind, which the load step at
        ' the end treats as missing.
        If GameBoard.CursorKind <> 0 Then
            kind = GameBoard.CursorKind
            id = GameBoard.CursorId
            If kind = 41 OrElse kind = 42 OrElse kind = 43 Then
                found = False
                For cacheIndex = 1 To GameBoard.CachedSpriteCount
                    If kind = GameBoard.CachedSpriteKinds(cacheIndex) AndAlso id = GameBoard.CachedSpriteIds(cacheIndex) Then
                        found = True
                        Exit For
                    End If
                Next
                If found Then
                    GameBoard.CursorImageId = GameBoard.CachedSpriteImageIds(cacheIndex)
                    GameBoard.CachedSpriteImageIds(cacheIndex) = -1
                ElseIf kind = GameBoard.CachedCursorKind AndAlso id = GameBoard.CachedCursorId Then
                    GameBoard.CursorImageId = GameBoard.CachedCursorImageId
                    GameBoard.CachedCursorImageId = -1
                End If
            End If
        End If
        ' Regions are reused for sprites of every kind, not only 41 to 43. Each slot that is taken
        ' is set to Nothing so the disposal loops below skip it.
        For index = 1 To GameBoard.SpriteCount
            kind = GameBoard.SpriteKinds(index)
            id = GameBoard.SpriteIds(index)
            found = False
            For cacheIndex = 1 To GameBoard.CachedSpriteCount
                If kind = GameBoard.CachedSpriteKinds(cacheIndex) AndAlso id = GameBoard.CachedSpriteIds(cacheIndex) Then
                    found = True
                    Exit For
                End If
            Next
            If found Then
                GameBoard.SpriteRegions(index) = GameBoard.CachedSpriteRegions(cacheIndex)
                GameBoard.CachedSpriteRegions(cacheIndex) = Nothing
            ElseIf kind = GameBoard.CachedCursorKind AndAlso id = GameBoard.CachedCursorId Then
                GameBoard.SpriteRegions(index) = GameBoard.CachedCursorRegion
                GameBoard.CachedCursorRegion = Nothing
            End If
        Next
        ' Labels reuse both their region and their rendered image from the same slot. There is no
        ' cursor fallback for labels.
        For index = 1 To GameBoard.LabelCount
            kind = GameBoard.LabelKinds(index)
            id = GameBoard.LabelIds(index)
            found = False
            For cacheIndex = 1 To GameBoard.CachedLabelCount
                If kind = GameBoard.CachedLabelKinds(cacheIndex) AndAlso id = GameBoard.CachedLabelIds(cacheIndex) Then
                    found = True
                    Exit For
                End If
            Next
            If found Then
                GameBoard.LabelRegions(index) = GameBoard.CachedLabelRegions(cacheIndex)
                GameBoard.CachedLabelRegions(cacheIndex) = Nothing
                GameBoard.LabelImages(index) = GameBoard.CachedLabelImages(cacheIndex)
                GameBoard.CachedLabelImages(cacheIndex) = Nothing
            End If
        Next
        ' Panels reuse only a region.
        For index = 1 To GameBoard.PanelCount
            kind = GameBoard.PanelKinds(index)
            id = GameBoard.PanelIds(index)
            found = False
            For cacheIndex = 1 To GameBoard.CachedPanelCount
                If kind = GameBoard.CachedPanelKinds(cacheIndex) AndAlso id = GameBoard.CachedPanelIds(cacheIndex) Then
                    found = True
                    Exit For
                End If
            Next
            If found Then
                GameBoard.PanelRegions(index) = GameBoard.CachedPanelRegions(cacheIndex)
                GameBoard.CachedPanelRegions(cacheIndex) = Nothing
            End If
        Next
        If GameBoard.CursorKind <> 0 Then
            kind = GameBoard.CursorKind
            id = GameBoard.CursorId
            found = False
            For cacheIndex = 1 To GameBoard.CachedSpriteCount
                If kind = GameBoard.CachedSpriteKinds(cacheIndex) AndAlso id = GameBoard.CachedSpriteIds(cacheIndex) Then
                    found = True
                    Exit For
                End If
            Next
            If found Then
                GameBoard.CursorRegion = GameBoard.CachedSpriteRegions(cacheIndex)
                GameBoard.CachedSpriteRegions(cacheIndex) = Nothing
            ElseIf kind = GameBoard.CachedCursorKind AndAlso id = GameBoard.CachedCursorId Then
                GameBoard.CursorRegion = GameBoard.CachedCursorRegion
                GameBoard.CachedCursorRegion = Nothing
            End If
        End If
        SpriteCache.Flush(1)
        ResetFormLayout.Apply()
        ' Any cached image id that is still not -1 was claimed by no sprite and no cursor, so it
        ' is released.
        For cacheIndex = 1 To GameBoard.CachedSpriteCount
            If GameBoard.CachedSpriteImageIds(cacheIndex) <> -1 Then
                BoardLayout.ReleaseImage(GameBoard.CachedSpriteImageIds(cacheIndex))
            End If
        Next
        If GameBoard.CachedCursorKind <> 0 AndAlso GameBoard.CachedCursorImageId <> -1 Then
            BoardLayout.ReleaseImage(GameBoard.CachedCursorImageId)
        End If
        ' RegionCache is cleared only in mode 2.
        If mode = 2 Then
            RegionCache.Clear()
        End If
        ' Unclaimed sprite regions of kind 11 are disposed only in modes 1 and 2, while all other
        ' kinds are always disposed. Example: in mode 0, a leftover kind 11 region stays in the
        ' cache and a leftover kind 41 region is disposed.
        For cacheIndex = 1 To GameBoard.CachedSpriteCount
            If GameBoard.CachedSpriteRegions(cacheIndex) IsNot Nothing Then
                kind = GameBoard.CachedSpriteKinds(cacheIndex)
                If kind = 11 Then
                    If mode = 1 OrElse mode = 2 Then
                        GameBoard.CachedSpriteRegions(cacheIndex).Dispose()
                        GameBoard.CachedSpriteRegions(cacheIndex) = Nothing
                    End If
                End If
                If kind <> 11 Then
                    GameBoard.CachedSpriteRegions(cacheIndex).Dispose()
                    GameBoard.CachedSpriteRegions(cacheIndex) = Nothing
                End If
            End If
        Next
        ' Unclaimed label regions and images survive any mode other than 1 or 2.
        If mode = 1 OrElse mode = 2 Then
            For cacheIndex = 1 To GameBoard.CachedLabelCount
                If GameBoard.CachedLabelRegions(cacheIndex) IsNot Nothing Then
                    GameBoard.CachedLabelRegions(cacheIndex).Dispose()
                    GameBoard.CachedLabelRegions(cacheIndex) = Nothing
                End If
                If GameBoard.CachedLabelImages(cacheIndex) IsNot Nothing Then
                    GameBoard.CachedLabelImages(cacheIndex).Dispose()
                    GameBoard.CachedLabelImages(cacheIndex) = Nothing
                End If
            Next
        End If
        If mode = 1 OrElse mode = 2 Then
            For cacheIndex = 1 To GameBoard.CachedPanelCount
                If GameBoard.CachedPanelRegions(cacheIndex) IsNot Nothing Then
                    GameBoard.CachedPanelRegions(cacheIndex).Dispose()
                    GameBoard.CachedPanelRegions(cacheIndex) = Nothing
                End If
            Next
        End If
        ' A leftover cursor region is disposed in every mode.
        If GameBoard.CachedCursorKind <> 0 AndAlso GameBoard.CachedCursorRegion IsNot Nothing Then
            GameBoard.CachedCursorRegion.Dispose()
            GameBoard.CachedCursorRegion = Nothing
        End If
        ' Pieces are rebuilt only after the unclaimed resources have been released.
        GameRoutines.ResolveBitmapSlots(1)
        PieceBuilder.BuildPieces()
        ' An image id of -1 here means that no cached image was handed over, so a fresh image is
        ' loaded, but only for kinds 41 to 43.
        For index = 1 To GameBoard.SpriteCount
            If GameBoard.SpriteImageIds(index) = -1 Then
                kind = GameBoard.SpriteKinds(index)
                If kind = 41 OrElse kind = 42 OrElse kind = 43 Then
                    SpriteLoader.LoadImage(kind, GameBoard.SpriteIds(index), GameBoard.SpriteImageIds(index))
                End If
            End If
        Next
        If GameBoard.CursorKind <> 0 AndAlso GameBoard.CursorImageId = -1 Then
            kind = GameBoard.CursorKind
            If kind = 41 OrElse kind = 42 OrElse kind = 43 Then
                SpriteLoader.LoadImage(kind, GameBoard.CursorId, GameBoard.CursorImageId)
            End If
        End If
        PieceTexts.Rebuild(GameBoard.PieceCount)
        ' Any region still Nothing was not reused and is computed fresh. A label is re-rendered
        ' only when its region also has to be computed.
        For index = 1 To GameBoard.SpriteCount
            If GameBoard.SpriteRegions(index) Is Nothing Then
                RegionLayout.ComputeClipRegion(GameBoard.SpriteKinds(index), GameBoard.SpriteIds(index), GameBoard.SpriteRegions(index))
            End If
        Next
        For index = 1 To GameBoard.LabelCount
            If GameBoard.LabelRegions(index) Is Nothing Then
                RegionLayout.ComputeClipRegion(GameBoard.LabelKinds(index), GameBoard.LabelIds(index), GameBoard.LabelRegions(index))
                LabelRenderer.RenderLabel(index, GameBoard.LabelImages(index))
            End If
        Next
        For index = 1 To GameBoard.PanelCount
            If GameBoard.PanelRegions(index) Is Nothing Then
                RegionLayout.ComputeClipRegion(GameBoard.PanelKinds(index), GameBoard.PanelIds(index), GameBoard.PanelRegions(index))
            End If
        Next
        If GameBoard.CursorKind <> 0 AndAlso GameBoard.CursorRegion Is Nothing Then
            RegionLayout.ComputeClipRegion(GameBoard.CursorKind, GameBoard.CursorId, GameBoard.CursorRegion)
        End If
    End Sub

    ''' <summary>
    ''' The selected index is read before the board is rebuilt and is passed to CombineClipRegions
    ''' afterwards. This keeps the clip combination tied to the selection as it stood before the
    ''' rebuild. The board form is put into updating mode first and activated last.
    ''' </summary>
    Friend Sub RestoreBoardView(ByVal selectBoard As Boolean, ByVal applyBorder As Boolean)
        Dim selectedIndex As Integer
        AppForms.BoardForm.SetUpdating(True)
        MainHost.Main.ToggleRedraw()
        MainHost.Main.RefreshList(False, 0, False, False)
        AppHelpers.GetSelectedIndex(selectedIndex)
        BoardRebuilder.Rebuild(False, False, False, True)
        StatusReporter.Report(11, 4)
        MainHost.Main.RefreshList(False, 0, True, True)
        ShadingHelpers.CombineClipRegions(1, selectedIndex, 4)
        If selectBoard Then
            AppForms.BoardForm.BoardPanel.Select()
        End If
        If applyBorder Then
            LabelStyler.ApplyBorderStyle(1)
        End If
        If CatalogView.Window IsNot Nothing Then
            CatalogView.Window.LockCheck.Checked = True
        End If
        AppForms.BoardForm.Activate()
    End Sub

    ''' <summary>
    ''' ScaledZoom is BaseScale times level, clamped to 1 through 21. Example: with BaseScale 0.5,
    ''' level 50 gives 25, which is clamped to 21, and level 1 gives 0.5, which is raised to 1.
    ''' </summary>
    Friend Sub SetZoom(ByVal level As Integer)
        Dim previousCount As Single
        previousCount = GameBoard.ZoomChangeCount
        ActivityCounters.ClickCount += 1
        GameBoard.ZoomChangeCount = previousCount + 1.0F
        GameBoard.ZoomLevel = level
        GameBoard.ScaledZoom = ZoomSettings.BaseScale * GameBoard.ZoomLevel
        If GameBoard.ScaledZoom < 1.0F Then
            GameBoard.ScaledZoom = 1.0F
        End If
        If GameBoard.ScaledZoom > 21.0F Then
            GameBoard.ScaledZoom = 21.0F
        End If
        BoardScaler.ApplyZoom()
        BoardView.Redraw()
    End Sub

    ''' <summary>
    ''' Mode 1 enters editing: it drops the selection, undo history and any drag, then redraws. Mode
    ''' 2 leaves editing, disables the toolbar and advances the render queue before redrawing. Any
    ''' other value changes nothing here except the audio refresh below.
    ''' </summary>
    Friend Sub SetEditMode(ByVal mode As Integer)
        ScreenLayout.ModeSwitchCount += 1
        If mode = 1 Then
            SelectionState.Clear()
            UndoHistory.Reset()
            If DragState.IsDragging Then
                DragState.IsDragging = False
            End If
            EditState.IsEditing = True
            StatusReporter.Report(6, 0)
            AppForms.BoardForm.Invalidate()
            BoardView.Redraw()
            AppForms.BoardForm.SetMode(1)
        End If
        If mode = 2 Then
            AppForms.BoardForm.SetMode(2)
            Toolbar.SetEnabled(False)
            EditState.IsEditing = False
            If DisplayOptions.ShowProgress Then
                StatusReporter.Report(6, 0)
            End If
            RenderQueue.AdvanceFrame()
            AppForms.BoardForm.Invalidate()
            AppForms.BoardForm.Update()
            BoardView.Redraw()
        End If
        ' The audio refresh depends only on TimeColumns.Mode and runs for every edit mode value.
        If TimeColumns.Mode = 2 Then
            AudioTrimmer.Refresh()
        End If
    End Sub

    Friend Sub ReloadBoard()
        Dim previousOpacity As Single
        Dim skipLoad As Boolean
        Dim readCount As Integer = LineCounters.ReadCount
        previousOpacity = LayoutConfig.Opacity
        LineCounters.ReadCount = readCount + 1
        LayoutConfig.Opacity = previousOpacity + 1.0F
        LoadCounter.Count = readCount + CInt(previousOpacity)
        ' Or does not short-circuit, so both flags are read. The load is skipped when either one
        ' is set.
        skipLoad = CryptoSettings2.IsLocked Or RunFlags.IsSilent
        SelectionPainter.ClearSelection()
        ' The selection is cleared and the board reset even when loading is skipped. Status stages
        ' 1 to 3 are reported only between the load, theme and preview steps.
        ModelReader.ResetBoard()
        If Not skipLoad Then
            BoardLoader.LoadBoard()
            StatusReporter.Report(8, 1)
            ThemeLoader.Apply(GameBoard.ThemeIndex)
            StatusReporter.Report(8, 2)
            PreviewRenderer.Render()
            StatusReporter.Report(8, 3)
        End If
    End Sub

    Friend Sub ClearLists()
        LoadCounter.Count += 1
        LanguageSettings.ItemCount = 0
        TrackList.TrackCount = 0
        PlayList.SelectTrack(0)
        ' The list counts are set to zero before the tables are built, so the tables are built
        ' from empty lists.
        ModelReader.BuildTables(0)
    End Sub

    ''' <summary>
    ''' The stream layout is an Int32 count followed by that many records. Each record holds a text,
    ''' an Int64 offset, an Int32 size, an Int32 checksum and an Int16 type. LoadBoardEntry depends
    ''' on the offsets filled in here.
    ''' </summary>
    Friend Sub ReadCatalog(ByVal reader As BinaryReader)
        Dim readCount As Integer = LineCounters.ReadCount
        LineCounters.ReadCount = readCount + 1
        Dim count As Integer = reader.ReadInt32()
        ' The fixed part of each record is 8 + 4 + 4 + 2 = 18 bytes, so a count whose records
        ' cannot fit in the remaining bytes is rejected. The check runs only on seekable streams.
        ' CLng keeps count * 18 from overflowing. Example: with 100 bytes left, a count of 6 needs
        ' at least 108 and throws.
        If count < 0 OrElse (reader.BaseStream.CanSeek AndAlso CLng(count) * 18L > reader.BaseStream.Length - reader.BaseStream.Position) Then
            Throw New InvalidDataException()
        End If
        Catalog.EntryCount = count
        Dim i As Integer
        ' New String(count) has an upper bound of count, so index 0 is unused and entries 1 to
        ' count are filled. A count of 0 gives one-element arrays and no reads.
        EntryNames.Items = New String(count) {}
        EntryOffsets.Items = New Long(count) {}
        ViewOptions.EntrySizes = New Integer(count) {}
        EntryChecksums.Items = New Integer(count) {}
        CatalogView.EntryTypes = New Short(count) {}
        For i = 1 To Catalog.EntryCount
            LabelPainter.ReadText(reader, EntryNames.Items(i))
            EntryOffsets.Items(i) = reader.ReadInt64()
            ViewOptions.EntrySizes(i) = reader.ReadInt32()
            EntryChecksums.Items(i) = reader.ReadInt32()
            CatalogView.EntryTypes(i) = reader.ReadInt16()
        Next
    End Sub

    Friend Sub GetItemSize(ByVal kind As Integer, ByVal id As Integer, ByRef size As Size)
        Dim previousCount As Single
        Dim readCount As Integer = LineCounters.ReadCount
        previousCount = SizeStats.MeasureCount
        LineCounters.ReadCount = readCount + 1
        SizeStats.MeasureCount = previousCount + 1.0F
        PageNumberState.Total = readCount + CInt(previousCount)
        ' Only the counters are updated here; the size itself comes from WindowLayoutHelpers.
        WindowLayoutHelpers.GetItemSize(kind, id, size)
    End Sub

    ''' <summary>
    ''' Computes each polygon's bounding box over its inclusive point range, with top as the
    ''' smallest y and bottom as the largest y. Seeding from the first point means a one-point
    ''' polygon gets a zero-size box. Example: (3,5), (1,9), (4,2) give left 1, top 2, right 4 and
    ''' bottom 9.
    ''' </summary>
    Friend Sub ComputeShapeBounds()
        Dim point, lastPoint, x, y As Integer
        FrameIndex.UpdateCount += 1
        Dim group, top, firstPoint, lastPolygon, polygon, left, firstPolygon, bottom, right As Integer
        For group = 1 To GameBoard.PolygonGroupCount
            firstPolygon = GameBoard.GroupFirstPolygon(group)
            lastPolygon = GameBoard.GroupLastPolygon(group)
            For polygon = firstPolygon To lastPolygon
                firstPoint = GameBoard.PolygonFirstPoint(polygon)
                lastPoint = GameBoard.PolygonLastPoint(polygon)
                x = GameBoard.PointX(firstPoint)
                y = GameBoard.PointY(firstPoint)
                left = x
                top = y
                right = x
                bottom = y
                For point = firstPoint + 1 To lastPoint
                    x = GameBoard.PointX(point)
                    y = GameBoard.PointY(point)
                    If x < left Then
                        left = x
                    End If
                    If y < top Then
                        top = y
                    End If
                    If x > right Then
                        right = x
                    End If
                    If y > bottom Then
                        bottom = y
                    End If
                Next
                GameBoard.PolygonLeft(polygon) = left
                GameBoard.PolygonTop(polygon) = top
                GameBoard.PolygonRight(polygon) = right
                GameBoard.PolygonBottom(polygon) = bottom
            Next
        Next
    End Sub

    Friend Sub LoadBoardEntry(ByVal entryIndex As Integer, ByRef stream As MemoryStream, ByRef reader As BinaryReader)
        Dim loadCount As Integer = LoadCounter.Count
        LoadCounter.Count = loadCount + 1
        ' The block is read at the offset that ReadCatalog stored for this entry, so ReadCatalog
        ' must have run first.
        ArchiveReader.ReadBlock(ArchiveInfo.FilePath, EntryOffsets.Items(entryIndex), 128, entryIndex, stream)
        ReadBoardEntry(stream, reader)
    End Sub

    ''' <summary>
    ''' What follows the entry's signature check: the board is read from the entry's bytes, the
    ''' tables built from it, and the staged load of its pages starts (stage 2).
    ''' </summary>
    Friend Sub ReadBoardEntry(ByRef stream As MemoryStream, ByRef reader As BinaryReader)
        LabelRenderer.Reset(1)
        StreamDecoder.Decode(stream)
        ' The reader wraps the decoded stream from SoundAssets, not the raw entry stream.
        reader = New BinaryReader(SoundAssets.DecodedStream)
        stream.Position = 0L
        BoardSerializer.ReadBoard(reader)
        ' Bounds are computed right after ReadBoard because they come from the point arrays it has
        ' just filled.
        ComputeShapeBounds()
        LinkTables.Rebuild()
        BoardLoader.LoadBoard()
        ' Both parameters are ByRef, so clearing them here also clears the caller's reader and
        ' stream variables.
        reader = Nothing
        stream.Close()
        stream = Nothing
        ' The staged load lays out the pages, frame 1 first, then ends through stage 10, which
        ' frees what the board no longer shows.
        ColumnLimits.Total = GameBoard.PageCount
        ColumnPosition.Current = 0
        FrameIndex.Offset = 1
        SizeColumns.EndStage = 10
        FrameCounter.LoadStage = 2
        ' The open lesson file, whose print layout settings are kept (PrintPreviewForm).
        AppState.CurrentFile = ArchiveInfo.FilePath
    End Sub

    ''' <summary>
    ''' The fill color is the sound entry's own color. It is replaced by color 23 only on screen,
    ''' when highlighting is enabled and there is a selection, so printed output always uses the
    ''' entry's own color.
    ''' </summary>
    Friend Sub FillSoundRegion(ByVal entryIndex As Integer, ByVal fillRegion As Region, ByVal outlineRegion As Region)
        Dim previousCount As Single
        previousCount = FileOptions.FillCount
        ActivityCounters.ClickCount += 1
        FileOptions.FillCount = previousCount + 1.0F
        Dim fillColor As Color = SessionAudioSettings.SoundEntries(entryIndex).FillColor
        If Not RegionPainter.IsPrinting AndAlso ViewOptions.HighlightEnabled AndAlso SelectionState.HasSelection Then
            ColorOverrides.GetColor(23, entryIndex, fillColor)
        End If
        CanvasHelpers.FillRegionWithColor(fillColor, fillRegion)
        ' When MarkEntries is set, the entry is marked after the fill.
        If GameBoard.MarkEntries Then
            MediaUtilities.FindAndMarkEntry(23, entryIndex, 2)
        End If
    End Sub
End Module
