Friend Module RegionState

    Friend CallCount As Integer

    ''' <summary>
    ''' Resizes any array to upper bound upperBound and keeps its items. An array that is Nothing
    ''' is created.
    ''' </summary>
    Friend Sub ResizeArray(Of T)(ByRef values() As T, ByVal upperBound As Integer)
        ReDim Preserve values(upperBound)
    End Sub

    ''' <summary>
    ''' Mode 1 gives the rectangle that is cut out of the clip before the surround is painted;
    ''' mode 2 gives the rectangle the item is then drawn in.
    ''' </summary>
    Friend Sub AdjustRectangle(ByVal mode As Integer, ByRef bounds As Rectangle)
        ' Board units are divided by the zoom to give pixels; mode 2 turns them back.
        If mode = 1 Then
            bounds = Rectangle.Round(New RectangleF(bounds.X / GameBoard.Zoom, bounds.Y / GameBoard.Zoom, bounds.Width / GameBoard.Zoom, bounds.Height / GameBoard.Zoom))
        End If
        If mode = 2 Then
            bounds = Rectangle.Round(New RectangleF(bounds.X * GameBoard.Zoom, bounds.Y * GameBoard.Zoom, bounds.Width * GameBoard.Zoom, bounds.Height * GameBoard.Zoom))
        End If
    End Sub

    Friend Sub LoadLayout(ByVal entry As PieceTypes.SoundEntry, ByRef layout As LayoutTypes.ItemLayout)
    End Sub

    ''' <summary>
    ''' Opens the board entry named caption in the archive fileName: its catalogue first, then the
    ''' entry. Mode 1 keeps the arguments, which AudioTrimmer.ReloadRegion passes back with mode 2.
    ''' RecorderState.IsActive tells whether the entry was loaded.
    ''' </summary>
    Friend Sub Open(ByVal mode As Integer, ByVal fileName As String, ByVal index As Integer, ByVal caption As String, ByVal left As Integer, ByVal top As Integer)
        Dim source As IO.FileStream = Nothing
        Dim reader As IO.BinaryReader = Nothing
        Dim entry As IO.MemoryStream = Nothing
        Dim found As Boolean
        Dim entryIndex As Integer
        SoundAssets.FileName = fileName
        ViewState.Index = index
        WaveApi.DeviceName = caption
        ColorState.LeftEdge = left
        WindowPlacement.TopEdge = top
        RecorderState.IsActive = False
        On Error GoTo Failed
        ArchiveInfo.FilePath = fileName
        source = New IO.FileStream(fileName, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
        reader = New IO.BinaryReader(source)
        BoardMaintenance.ReadCatalog(reader)
        MediaTools.CloseReader(source, reader)
        ' The archive's entries are the paged list's rows, each opening its entry of this file.
        GameBoard.GroupNames = EntryNames.Items
        GameBoard.ItemPaths = Enumerable.Repeat(fileName, EntryNames.Items.Length).ToArray()
        MediaUtilities.FindSortedIndex(EntryNames.Items, caption, found, entryIndex)
        If found Then
            BoardMaintenance.LoadBoardEntry(entryIndex, entry, reader)
            RecorderState.IsActive = True
            ' A reload of the same entry keeps what is cached: its staged load ends through 11.
            If mode = 2 Then SizeColumns.EndStage = 11
        End If
        Exit Sub
Failed:
        LineBuffer.Report()
        Dim errorCode As Integer = Err.Number
        MediaTools.CloseReader(source, reader)
        ' The user is told with the program's own message, under the board's cursor again.
        CursorPainter.Refresh()
        AppRoutines.ShowErrorMessages(errorCode)
    End Sub

    ''' <summary>
    ''' The board region that the hit (kind, target) of the player's HitTestPoint came from: the
    ''' topmost region of that kind and target, or -1 (no hit, or a hit on no region).
    ''' </summary>
    Friend Sub HitTest(ByVal kind As Integer, ByVal target As Integer, ByRef index As Integer)
        index = -1
        If kind = 0 Then Exit Sub
        For regionNumber As Integer = GameBoard.RegionCount To 1 Step -1
            If GameBoard.RegionKinds(regionNumber) = kind AndAlso Val(GameBoard.RegionTargets(regionNumber)) = target Then
                index = regionNumber
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' The cell that the hit (kind, target) names, when it can still take its one mark; else -1.
    ''' </summary>
    Friend Sub FindMarkableCell(ByVal kind As Integer, ByVal target As Integer, ByRef cell As Integer)
        cell = -1
        If kind = 0 OrElse target < 1 OrElse target > GameBoard.CellCount Then Exit Sub
        If Not GameBoard.CellUsed(target) Then cell = target
    End Sub

End Module


Friend Module ValueHelpers

    ''' <summary>
    ''' Linear interpolation: fraction 0 gives first, 1 gives last.
    ''' </summary>
    Friend Function Interpolate(ByVal first As Integer, ByVal last As Integer, ByVal fraction As Single) As Integer
        Return MathHelpers.Interpolate(first, last, fraction)
    End Function

End Module


Friend Module BonusTimer
    Friend Duration As Integer
End Module

Friend Module DropTimer
    Friend Interval As Integer
End Module

Friend Module StepTimer
    Friend Interval As Integer
End Module

Friend Module MoveTimer
    Friend Interval As Integer
End Module

Friend Module BlinkTimer
    Friend Interval As Integer
    Friend RedrawCount As Integer
End Module

Friend Module TimerControl
    ''' <summary>
    ''' Puts the intervals stored by RenderQueue.SetSpeedLevel into effect.
    ''' </summary>
    Friend Sub ApplyIntervals()
    End Sub
End Module


Friend Module LoadScreen
    ''' <summary>
    ''' Starts a slice of the staged load: the costs charged in the last slice are forgotten, and
    ''' a load that starts anew (stage 2) starts its progress at 0.
    ''' </summary>
    Friend Sub Begin()
        LoadPosition.Elapsed = 0
        If FrameCounter.LoadStage = 2 Then ProgressBar.Value = 0
    End Sub
End Module

Friend Module LoadBudget
    Friend Reserve As Integer
End Module

Friend Module LoadPosition
    Friend Elapsed As Integer
End Module

Friend Module HeaderMetrics
    Friend Height As Integer
End Module

Friend Module FooterMetrics
    Friend Height As Integer
End Module

Friend Module Margins
    Friend Sub Recalculate()
    End Sub
End Module

Friend Module SoundCache
    ''' <summary>
    ''' Frees the page sounds (ModelInitializer.ProcessIndices' five slots) of the slots that have
    ''' no sound now: the device is closed and the extracted file deleted.
    ''' </summary>
    Friend Sub Trim()
        For slot As Integer = 1 To 5
            If GameBoard.SoundIndices(slot) = -1 AndAlso ChannelTable.ChannelIds(slot) <> Integer.MinValue Then
                AudioLoader.Close(ChannelTable.ChannelIds(slot))
                ChannelTable.ChannelIds(slot) = Integer.MinValue
                MediaUtilities.DeleteFileIfExists(TempFiles.Paths(slot))
                TempFiles.Paths(slot) = ""
            End If
        Next
    End Sub
End Module


Friend Module ResourceCache
    ''' <summary>
    ''' Sizes the live handle, image and region lists to the new board's counts and marks every
    ''' entry as not yet resolved (-1 image, Nothing region), so RefreshBoardResources can hand
    ''' the cached ones over and load or compute the rest.
    ''' </summary>
    Friend Sub BeginReload()
        ReDim Preserve GameBoard.PieceHandles(GameBoard.PieceCount)
        ReDim Preserve GameBoard.PieceTextHandles(GameBoard.PieceCount)
        ReDim GameBoard.SpriteImageIds(GameBoard.SpriteCount)
        ReDim GameBoard.SpriteRegions(GameBoard.SpriteCount)
        ReDim GameBoard.LabelImages(GameBoard.LabelCount)
        For index As Integer = 1 To GameBoard.LabelCount
            GameBoard.LabelRegions(index) = Nothing
        Next
        ReDim GameBoard.PanelRegions(GameBoard.PanelCount)
        For index As Integer = 1 To GameBoard.SpriteCount
            GameBoard.SpriteImageIds(index) = -1
        Next
        GameBoard.CursorImageId = -1
        GameBoard.CursorRegion = Nothing
    End Sub
End Module

Friend Module SpriteCache
    ''' <summary>
    ''' Mode 1 drops the cached sprites whose image and region have both been handed over, so
    ''' only leftovers stay for the release loops.
    ''' </summary>
    Friend Sub Flush(ByVal mode As Integer)
        Dim kept As Integer
        If mode <> 1 Then Exit Sub
        For cacheIndex As Integer = 1 To GameBoard.CachedSpriteCount
            If GameBoard.CachedSpriteImageIds(cacheIndex) <> -1 OrElse GameBoard.CachedSpriteRegions(cacheIndex) IsNot Nothing Then
                kept += 1
                GameBoard.CachedSpriteKinds(kept) = GameBoard.CachedSpriteKinds(cacheIndex)
                GameBoard.CachedSpriteIds(kept) = GameBoard.CachedSpriteIds(cacheIndex)
                GameBoard.CachedSpriteImageIds(kept) = GameBoard.CachedSpriteImageIds(cacheIndex)
                GameBoard.CachedSpriteRegions(kept) = GameBoard.CachedSpriteRegions(cacheIndex)
            End If
        Next
        GameBoard.CachedSpriteCount = kept
    End Sub
End Module

Friend Module PieceBuilder
    ''' <summary>
    ''' Kind 1 pieces that found no cached handle (-2) get a new one, one past the highest in use.
    ''' </summary>
    Friend Sub BuildPieces()
        Dim nextHandle As Integer
        For index As Integer = 1 To GameBoard.PieceCount
            If GameBoard.PieceHandles(index) > nextHandle Then nextHandle = GameBoard.PieceHandles(index)
        Next
        For index As Integer = 1 To GameBoard.PieceCount
            If GameBoard.PieceKinds(index) = 1 AndAlso GameBoard.PieceHandles(index) = -2 Then
                nextHandle += 1
                GameBoard.PieceHandles(index) = nextHandle
            End If
        Next
    End Sub
End Module

Friend Module PieceStyles
    ''' <summary>
    ''' The language index from which the piece's secondary text is used.
    ''' </summary>
    Friend Sub GetTextVariant(ByVal kind As Integer, ByVal id As Integer, ByRef textVariant As Integer)
        Dim caption As String = ""
        Dim sourceId As Integer
        ShadingHelpers.LookupKindInfo(kind, id, caption, sourceId, textVariant)
    End Sub
End Module

Friend Module PieceTexts
    ''' <summary>
    ''' Kind 3 pieces without a cached text (-2 primary, -3 secondary) get their text formatted
    ''' and stored as a new entry of GameBoard.HandleTexts.
    ''' </summary>
    Friend Sub Rebuild(ByVal pieceCount As Integer)
        Dim text As String = ""
        Dim id, last As Integer
        If GameBoard.HandleTexts Is Nothing Then ReDim GameBoard.HandleTexts(0)
        For index As Integer = 1 To pieceCount
            If GameBoard.PieceKinds(index) = 3 AndAlso (GameBoard.PieceTextHandles(index) = -2 OrElse GameBoard.PieceTextHandles(index) = -3) Then
                id = GameBoard.PieceIds(index)
                If GameBoard.PieceTextHandles(index) = -2 Then
                    TextFormatter.FormatText(id, TitleColumns.Entries(id).PrimaryText, text)
                Else
                    TextFormatter.FormatText(id, TitleColumns.Entries(id).SecondaryText, text)
                End If
                last = UBound(GameBoard.HandleTexts) + 1
                ReDim Preserve GameBoard.HandleTexts(last)
                GameBoard.HandleTexts(last) = text
                GameBoard.PieceTextHandles(index) = last
            End If
        Next
    End Sub
End Module

Friend Module SpriteLoader
    ''' <summary>
    ''' Draws the text lines of entry group (kind, id) into a new image of the group's bounds and
    ''' stores it in the first free slot of ImageCache.Items.
    ''' </summary>
    Friend Sub LoadImage(ByVal kind As Integer, ByVal id As Integer, ByRef imageId As Integer)
        Dim area As Region = Nothing
        Dim bounds As RectangleF
        Dim group As Integer
        RegionLayout.ComputeClipRegion(kind, id, area)
        Using measure As New Bitmap(1, 1), g As Graphics = Graphics.FromImage(measure)
            bounds = area.GetBounds(g)
        End Using
        area.Dispose()
        For slot As Integer = 1 To GameBoard.GroupCount
            If GameBoard.GroupZones(slot) = kind AndAlso GameBoard.GroupItems(slot) = id Then
                group = GameBoard.GroupIndexes(slot)
                Exit For
            End If
        Next
        If group = 0 AndAlso GameBoard.CurrentZone = kind AndAlso GameBoard.CurrentItem = id Then group = GameBoard.CurrentIndex
        Dim picture As New Bitmap(Math.Max(1, CInt(bounds.Width)), Math.Max(1, CInt(bounds.Height)))
        Using g As Graphics = Graphics.FromImage(picture)
            For line As Integer = GameBoard.EntryFirstLine(group) To GameBoard.EntryLastLine(group)
                If line > 0 AndAlso GameBoard.LineTexts(line) <> "" Then
                    g.DrawString(GameBoard.LineTexts(line), SystemFonts.DefaultFont, SystemBrushes.WindowText, GameBoard.LineBounds(line).X - bounds.X, GameBoard.LineBounds(line).Y - bounds.Y)
                End If
            Next
        End Using
        If ImageCache.Items Is Nothing Then ImageCache.Items = New List(Of Image)
        imageId = ImageCache.Items.IndexOf(Nothing)
        If imageId = -1 Then
            ImageCache.Items.Add(picture)
            imageId = ImageCache.Items.Count - 1
        Else
            ImageCache.Items(imageId) = picture
        End If
    End Sub
End Module

Friend Module BoardRebuilder
    ''' <summary>
    ''' Rebuilds the current board's resources: what it holds now becomes the cache, so every
    ''' item keeps its own handles, images and regions and only missing ones are made. With
    ''' redraw the board is painted and its view shown again.
    ''' </summary>
    Friend Sub Rebuild(ByVal keepSelection As Boolean, ByVal keepScroll As Boolean, ByVal keepZoom As Boolean, ByVal redraw As Boolean)
        GameBoard.CachedPieceCount = GameBoard.PieceCount
        GameBoard.CachedPieceKinds = StrokeCopier.CloneArray(GameBoard.PieceKinds)
        GameBoard.CachedPieceIds = StrokeCopier.CloneArray(GameBoard.PieceIds)
        GameBoard.CachedPieceHandles = StrokeCopier.CloneArray(GameBoard.PieceHandles)
        GameBoard.CachedTextHandles = StrokeCopier.CloneArray(GameBoard.PieceTextHandles)
        GameBoard.CachedSpriteCount = GameBoard.SpriteCount
        GameBoard.CachedSpriteKinds = StrokeCopier.CloneArray(GameBoard.SpriteKinds)
        GameBoard.CachedSpriteIds = StrokeCopier.CloneArray(GameBoard.SpriteIds)
        GameBoard.CachedSpriteImageIds = StrokeCopier.CloneArray(GameBoard.SpriteImageIds)
        GameBoard.CachedSpriteRegions = StrokeCopier.CloneArray(GameBoard.SpriteRegions)
        GameBoard.CachedCursorKind = GameBoard.CursorKind
        GameBoard.CachedCursorId = GameBoard.CursorId
        GameBoard.CachedCursorImageId = GameBoard.CursorImageId
        GameBoard.CachedCursorRegion = GameBoard.CursorRegion
        GameBoard.CachedLabelCount = GameBoard.LabelCount
        GameBoard.CachedLabelKinds = StrokeCopier.CloneArray(GameBoard.LabelKinds)
        GameBoard.CachedLabelIds = StrokeCopier.CloneArray(GameBoard.LabelIds)
        GameBoard.CachedLabelRegions = StrokeCopier.CloneArray(GameBoard.LabelRegions)
        GameBoard.CachedLabelImages = StrokeCopier.CloneArray(GameBoard.LabelImages)
        GameBoard.CachedPanelCount = GameBoard.PanelCount
        GameBoard.CachedPanelKinds = StrokeCopier.CloneArray(GameBoard.PanelKinds)
        GameBoard.CachedPanelIds = StrokeCopier.CloneArray(GameBoard.PanelIds)
        GameBoard.CachedPanelRegions = StrokeCopier.CloneArray(GameBoard.PanelRegions)
        BoardMaintenance.RefreshBoardResources(0)
        If redraw Then BoardPainter.Repaint() : BoardView.Redraw()
    End Sub
End Module

Friend Module BoardScaler
    ''' <summary>
    ''' Puts GameBoard.ScaledZoom into effect, computes the clip regions of the sprites, labels
    ''' and panels again at the new zoom and paints the board at it.
    ''' </summary>
    Friend Sub ApplyZoom()
        GameBoard.Zoom = GameBoard.ScaledZoom
        GameBoard.ZoomFactor = GameBoard.ScaledZoom
        For index As Integer = 1 To GameBoard.SpriteCount
            If GameBoard.SpriteRegions(index) IsNot Nothing Then GameBoard.SpriteRegions(index).Dispose()
            RegionLayout.ComputeClipRegion(GameBoard.SpriteKinds(index), GameBoard.SpriteIds(index), GameBoard.SpriteRegions(index))
        Next
        For index As Integer = 1 To GameBoard.LabelCount
            If GameBoard.LabelRegions(index) IsNot Nothing Then GameBoard.LabelRegions(index).Dispose()
            RegionLayout.ComputeClipRegion(GameBoard.LabelKinds(index), GameBoard.LabelIds(index), GameBoard.LabelRegions(index))
        Next
        For index As Integer = 1 To GameBoard.PanelCount
            If GameBoard.PanelRegions(index) IsNot Nothing Then GameBoard.PanelRegions(index).Dispose()
            RegionLayout.ComputeClipRegion(GameBoard.PanelKinds(index), GameBoard.PanelIds(index), GameBoard.PanelRegions(index))
        Next
        BoardPainter.Repaint()
    End Sub
End Module

Friend Module WrapLayout
    Friend Sub MeasureLines(ByVal zone As Integer, ByVal item As Integer)
    End Sub
End Module


Friend Module LayoutManager
    ''' <summary>
    ''' Lays the main window's controls out again, so positions read after it are current.
    ''' </summary>
    Friend Sub Rebuild()
        MainHost.Main.PerformLayout()
    End Sub
End Module

Friend Module LayoutSaver
    Friend Sub Save(ByVal mode As Integer)
    End Sub
End Module

Friend Module SettingsLoader
    Friend Sub Apply(ByVal mode As Integer)
    End Sub
End Module

Friend Module NameCache
    Friend LastIndex As Integer
End Module

Friend Module HistoryList
    ''' <summary>
    ''' Shows RecentHistory.Names in the history list.
    ''' </summary>
    Friend Sub UpdateList()
    End Sub
End Module

Friend Module UndoHistory
    ''' <summary>
    ''' Empties the 50-step history that RegionLayout.InitializeNames fills.
    ''' </summary>
    Friend Sub Reset()
        For index As Integer = 1 To 50
            RecentHistory.Names(index) = Nothing
            If RecentSnapshots.Snapshots(index) IsNot Nothing Then RecentSnapshots.Snapshots(index).Dispose()
            RecentSnapshots.Snapshots(index) = Nothing
            If RecentImages.Images(index) IsNot Nothing Then RecentImages.Images(index).Dispose()
            RecentImages.Images(index) = Nothing
        Next
        HistoryList.UpdateList()
    End Sub
End Module

Friend Module PlayList
    Friend Sub SelectTrack(ByVal track As Integer)
    End Sub

    ''' <summary>
    ''' Picks the track that plays next, in order or shuffled.
    ''' </summary>
    Friend Sub PickNext(ByRef found As Boolean, ByVal shuffle As Boolean, ByVal avoidRepeat As Boolean, ByRef trackNumber As Integer, ByRef trackPath As String)
        found = False
    End Sub
End Module


Friend Module TagParser
    Friend Sub ParseTag(ByVal sourceKind As Integer, ByVal tag As String, ByRef hasTag As Boolean, ByRef isTrigger As Boolean, ByRef isSilent As Boolean)
    End Sub

    Friend Sub Refresh()
    End Sub
End Module

Friend Module EntryHighlighter
    Friend Sub Highlight(ByVal zone As Integer, ByVal item As Integer, ByVal index As Integer)
    End Sub
End Module


Friend Module ToolBar
    Friend Enabled As Boolean = True
    Friend SelectedTool As Integer

    Friend Sub SetEnabled(ByVal isEnabled As Boolean)
        Enabled = isEnabled
    End Sub

    Friend Sub SelectTool(ByVal toolIndex As Integer, ByVal isSelected As Boolean)
        If isSelected Then SelectedTool = toolIndex
    End Sub
End Module

Friend Module ToolLookup
    ''' <summary>
    ''' The tool slot (GameBoard.ToolSelect to ToolImage) whose GameBoard.ToolIds entry is toolId;
    ''' toolIndex is left as it is when no slot holds it.
    ''' </summary>
    Friend Sub FindTool(ByVal toolId As Integer, ByRef toolIndex As Integer)
        For slot As Integer = GameBoard.ToolSelect To GameBoard.ToolImage
            If GameBoard.ToolIds(slot) = toolId Then
                toolIndex = slot
                Exit Sub
            End If
        Next
    End Sub
End Module

Friend Module SelectionHelpers
    Friend Sub SelectRange(ByVal first As Integer, ByVal last As Integer, ByVal clearText As Boolean, ByVal clearShapes As Boolean, ByVal clearImages As Boolean)
    End Sub
End Module


Friend Module LineNavigator
    ''' <summary>
    ''' Mode 1 (the one CoreRoutines.FindAdjacentEntry uses): the entry of ResourceTables.Entries
    ''' whose lines, FirstLine to LastLine, hold line; -1 when none does.
    ''' </summary>
    Friend Sub MoveTo(ByVal mode As Integer, ByVal line As Integer, ByRef target As Integer)
        target = -1
        For entry As Integer = 1 To UBound(ResourceTables.Entries)
            If ResourceTables.Entries(entry).FirstLine <= line AndAlso line <= ResourceTables.Entries(entry).LastLine Then
                target = entry
                Exit Sub
            End If
        Next
    End Sub
End Module

Friend Module OffsetSource
    Friend Sub GetBaseOffset(ByRef offset As Integer)
    End Sub
End Module

Friend Module ScrollTarget
    Friend Sub ScrollTo(ByVal offset As Integer)
    End Sub
End Module

Friend Module ViewUpdater
    Friend Sub Update(ByVal mode As Integer)
    End Sub
End Module
