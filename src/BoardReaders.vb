Imports System.IO

Friend Module LabelPainter

    ''' <summary>
    ''' Reads a text written by CanvasTools.WriteUnicodeString: an Int16 byte count, then that
    ''' many bytes of UTF-16. A count of 0 gives "".
    ''' </summary>
    Friend Sub ReadText(ByVal reader As BinaryReader, ByRef text As String)
        Dim length As Integer = reader.ReadInt16()
        If length <= 0 Then
            text = ""
            Exit Sub
        End If
        Dim bytes() As Byte = reader.ReadBytes(length)
        ' A short read raises 3003, as ProgramFileHelpers.ReadString does.
        If bytes.Length <> length Then
            Err.Raise(3003)
        End If
        text = System.Text.Encoding.Unicode.GetString(bytes)
    End Sub

    ''' <summary>
    ''' Reads a text written by MediaTools.WriteString (ProgramFileHelpers.ReadString).
    ''' </summary>
    Friend Sub ReadString(ByVal reader As BinaryReader, ByRef text As String)
        ProgramFileHelpers.ReadString(reader, text)
    End Sub

    ''' <summary>
    ''' The file of that name in the folder of the last-session data (ActivePaths.CurrentDataFolder).
    ''' </summary>
    Friend Function GetDataPath(ByVal fileName As String) As String
        Return ActivePaths.CurrentDataFolder & PathSettings.Separator & fileName
    End Function

    Friend Function IsBoardVisible() As Boolean
        Return BoardWindows.BoardView IsNot Nothing AndAlso BoardWindows.BoardView.Visible
    End Function

    ''' <summary>
    ''' The item's place on the board (ShadingHelpers.ComputeOffset) and its size.
    ''' </summary>
    Friend Sub GetLabelBounds(ByVal zone As Integer, ByVal item As Integer, ByRef left As Single, ByRef top As Single, ByRef width As Single, ByRef height As Single)
        Dim size As Size
        ShadingHelpers.ComputeOffset(zone, item, left, top)
        BoardMaintenance.GetItemSize(zone, item, size)
        width = size.Width
        height = size.Height
    End Sub

    ''' <summary>
    ''' The header of a layer slot: the panel colour, and the caption (the layer's own when
    ''' caption is Nothing) in the style's fore colour.
    ''' </summary>
    Friend Sub DrawLabel(ByVal layer As Integer, ByVal caption As String, ByVal bounds As Rectangle)
        If caption Is Nothing Then caption = LayerTable.Layers(layer).Caption
        Using back As New SolidBrush(PanelStyle.BackColor), fore As New SolidBrush(ColorState.ForeColor), format As New StringFormat()
            GameBoard.Canvas.FillRectangle(back, bounds)
            format.Alignment = StringAlignment.Center
            format.LineAlignment = StringAlignment.Center
            If caption <> "" Then GameBoard.Canvas.DrawString(caption, SystemFonts.DefaultFont, fore, bounds, format)
        End Using
    End Sub

    ''' <summary>
    ''' Mode 2 of the paged list, switched like TopicView.
    ''' </summary>
    Friend Sub ActivateDirectory(ByVal active As Boolean, ByVal refresh As Boolean)
        RenderFlags.ActivateListMode(2, refresh)
    End Sub

    ''' <summary>
    ''' Mode 3 of the paged list, switched like TopicView.
    ''' </summary>
    Friend Sub ActivateStation(ByVal active As Boolean, ByVal refresh As Boolean)
        RenderFlags.ActivateListMode(3, refresh)
    End Sub

End Module


Friend Module ColorReader

    ''' <summary>
    ''' Reads a colour stored as an Int32 in &amp;HBBGGRR order.
    ''' </summary>
    Friend Sub ReadColor(ByVal reader As BinaryReader, ByRef value As Color)
        value = ColorTranslator.FromOle(reader.ReadInt32())
    End Sub

    ''' <summary>
    ''' For records that keep the colour in its stored &amp;HBBGGRR form.
    ''' </summary>
    Friend Sub ReadColor(ByVal reader As BinaryReader, ByRef value As Integer)
        value = reader.ReadInt32()
    End Sub

    ''' <summary>
    ''' Finds a point of the region that is visible for the given cell or item.
    ''' </summary>
    Friend Sub FindVisiblePoint(ByVal area As Region, ByVal row As Integer, ByVal column As Integer, ByVal itemIndex As Integer, ByRef found As Boolean, ByRef pointX As Integer, ByRef pointY As Integer)
        ' The centre of the region's bounds when the region covers it, else its first point row
        ' by row.
        found = False
        If area Is Nothing Then Exit Sub
        Dim bounds As Rectangle
        Using image As New Bitmap(1, 1), g As Graphics = Graphics.FromImage(image)
            bounds = Rectangle.Round(area.GetBounds(g))
        End Using
        pointX = bounds.Left + bounds.Width \ 2
        pointY = bounds.Top + bounds.Height \ 2
        If area.IsVisible(pointX, pointY) Then found = True : Exit Sub
        For pointY = bounds.Top To bounds.Bottom - 1
            For pointX = bounds.Left To bounds.Right - 1
                If area.IsVisible(pointX, pointY) Then found = True : Exit Sub
            Next
        Next
    End Sub

End Module


Friend Module ArchiveInfo
    Friend FilePath As String = ""
End Module


Friend Module ArchiveReader

    ''' <summary>
    ''' Reads the block at offset of the archive into a new stream. The block starts with a
    ''' headerSize-byte signature.
    ''' </summary>
    Friend Sub ReadBlock(ByVal filePath As String, ByVal offset As Long, ByVal headerSize As Integer, ByVal key As Integer, ByRef stream As MemoryStream)
        ' key is the block's catalogue entry (BoardMaintenance.ReadCatalog), whose size, raw part
        ' and padding are read as MediaUtilities.ConvertRtfToText reads an entry of its catalogue.
        Dim source As New FileStream(filePath, FileMode.Open, FileAccess.Read, FileShare.Read)
        Try
            ReadEntry(source, 0, 1, 1, -1, 10, offset, 0, ViewOptions.EntrySizes(key), EntryChecksums.Items(key), 0, CatalogView.EntryTypes(key), stream)
        Finally
            source.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Extracts a signed package entry into a memory stream, created if the caller passes Nothing.
    ''' </summary>
    Friend Sub ReadEntry(ByVal source As FileStream, ByVal copyFirst As Integer, ByVal copySecond As Integer, ByVal copyThird As Integer, _
                         ByVal firstId As Integer, ByVal secondId As Integer, ByVal position As Long, _
                         ByVal firstLength As Integer, ByVal secondLength As Integer, ByVal thirdLength As Integer, _
                         ByVal firstExtra As Short, ByVal secondExtra As Short, ByRef destination As MemoryStream)
        If destination Is Nothing Then destination = New MemoryStream()
        CoreRoutines.ExtractPackage(source, copyFirst, copySecond, copyThird, firstId, secondId, position, firstLength, secondLength, thirdLength, firstExtra, secondExtra, destination)
    End Sub

End Module


Friend Module PackageState
    Friend Source As FileStream
End Module

Friend Module SectionKeys
    Friend Lengths() As Integer
End Module

Friend Module SectionFlags
    Friend Values() As Short
End Module


Friend Module ChartStorage

    Friend Sub Allocate(ByVal count As Integer)
        ReDim LayerTable.Charts(count)
    End Sub

    ''' <summary>
    ''' Copies one section of a package, length bytes plus extra, from source into destination.
    ''' </summary>
    Friend Sub CopySection(ByVal source As FileStream, ByVal sectionId As Integer, ByVal offset As Long, ByVal length As Integer, ByVal extra As Short, ByRef destination As Stream)
        Dim data() As Byte = New Byte(length + extra - 1) {}
        ' The stored section is read whole; its extra bytes after length are not part of the
        ' content.
        If source.Read(data, 0, data.Length) < data.Length Then
            Err.Raise(1001)
        End If
        destination.Write(data, 0, length)
    End Sub

End Module


Friend Module ChartState
    Friend ChartCount As Integer
End Module

Friend Module LabelCounts
    Friend Total As Integer
End Module

Friend Module LabelStorage
    ''' <summary>
    ''' Room for count labels, and at least for the entries 1 to 5 that the global reset clears.
    ''' </summary>
    Friend Sub Allocate(ByVal count As Integer)
        ReDim LabelStore.Labels(Math.Max(count, 5))
    End Sub
End Module

Friend Module TileStore
    Friend Tiles() As TileTypes.TileRecord

    Friend Sub Resize(ByVal count As Integer)
        ReDim Preserve Tiles(count)
    End Sub
End Module


Friend Module StreamDecoder
    ''' <summary>
    ''' The entry is read as stored: the decoded stream is the block's own stream, which
    ''' BoardMaintenance.LoadBoardEntry rewinds.
    ''' </summary>
    Friend Sub Decode(ByVal stream As MemoryStream)
        SoundAssets.DecodedStream = stream
    End Sub
End Module

Friend Module BoardSerializer
    ''' <summary>
    ''' Reads a board entry: its Int16 file version, then each record table, count first, with the
    ''' reader of that table: frames (pages), masks, charts, labels, tiles, shapes and tracks.
    ''' </summary>
    Friend Sub ReadBoard(ByVal reader As BinaryReader)
        Dim version As Integer = reader.ReadInt16()
        RecordLoader.LoadFrames(reader, version, -1)
        WindowLayoutHelpers.ReadMasks(reader, -1)
        CoreRoutines.ReadCharts(reader, version, -1)
        RegionLayout.LoadEntries(reader, -1)
        RenderQueue.LoadTileData(reader, version, -1)
        GameRoutines.ReadShapeData(reader, version, -1)
        MediaPlayerHelpers.ReadTrackRecords(reader, version, -1)
    End Sub
End Module

Friend Module LinkTables
    ''' <summary>
    ''' The lesson's pages are the board's frames (ShadingHelpers places a page's items by its
    ''' frame's scale): their count, the page tables sized to it, and each page's title, note and
    ''' sound. A frame's link of type 9 is its sound file, as ReadShapeData reads a shape's one
    ''' old link string as action 9 and its sound file.
    ''' </summary>
    Friend Sub Rebuild()
        GameBoard.PageCount = RecordHeader.FrameCount
        RegionLayout.GrowPageArrays(GameBoard.PageCount)
        For page As Integer = 1 To GameBoard.PageCount
            PageTexts.Titles(page) = CellTable.Frames(page).Caption
            PageNotes.Notes(page) = CellTable.Frames(page).Comment
            PageMedia.SoundFiles(page) = If(CellTable.Frames(page).LinkType = 9 AndAlso CellTable.Frames(page).LinkTarget <> "", AppPaths.Combine(1, CellTable.Frames(page).LinkTarget), "")
        Next
        ' The labels' sounds are the sound effects (ClickSound), read from the audio folder.
        ReDim SoundAssets.FileNames(LabelCounts.Total)
        ' The labels' pictures are the slides that a page's sound shows in turn, each its delay
        ' in seconds after the one before; pictures are read from the images folder.
        ReDim GameBoard.SlideFiles(LabelCounts.Total), GameBoard.SlideDelays(LabelCounts.Total)
        GameBoard.SlideCount = 0
        For label As Integer = 1 To LabelCounts.Total
            If LabelStore.Labels(label).SoundFile <> "" Then SoundAssets.FileNames(label) = AppPaths.Combine(1, LabelStore.Labels(label).SoundFile)
            If LabelStore.Labels(label).ImageFile <> "" Then
                GameBoard.SlideFiles(GameBoard.SlideCount) = AppPaths.Combine(4, LabelStore.Labels(label).ImageFile)
                GameBoard.SlideDelays(GameBoard.SlideCount) = LabelStore.Labels(label).Delay
                GameBoard.SlideCount += 1
            End If
        Next
        SlideShow.Enabled = GameBoard.SlideCount > 0
    End Sub
End Module

Friend Module BoardLoader
    ''' <summary>
    ''' The board's layers are the entry's charts (CoreRoutines.ReadCharts; layer 0 is none): each
    ''' chart's kind, caption and 80 slots, kind 7's in the Alt arrays as BuildRegions reads them.
    ''' What a chart does not hold stays empty. The charts are also the lesson's menu entries
    ''' (LayerTable.Entries, which the player's Menu button reads): each targets the page its chart
    ''' links (a chart of kind 5), or -1 (the page numbered LookupTables.RecordCount), as ReadCharts
    ''' leaves every other chart.
    ''' </summary>
    Friend Sub LoadBoard()
        ReDim LayerTable.Layers(ChartState.ChartCount), LayerTable.Entries(ChartState.ChartCount)
        For layer As Integer = 0 To ChartState.ChartCount
            LayerTable.Entries(layer).TargetPage = If(layer > 0, LayerTable.Charts(layer).LinkedIndex, -1)
            With LayerTable.Layers(layer)
                ReDim .TypeIds(80), .SubIds(80), .Levels(80), .Names(80), .Captions(80), .Tips(80), .Notes(80), .Tags(80), .Owners(80), .Facings(80)
                ReDim .AltTypeIds(80), .AltSubIds(80), .AltWidths(80), .AltHeights(80), .AltNames(80), .AltCaptions(80), .AltTips(80), .AltNotes(80)
                ReDim .Columns(80), .Rows(80), .SlotIds(80), .SlotStates(80)
                If layer > 0 Then
                    .Kind = LayerTable.Charts(layer).ChartKind
                    .Caption = LayerTable.Charts(layer).Caption
                    .TypeIds = LayerTable.Charts(layer).SeriesKinds
                    .SubIds = LayerTable.Charts(layer).SeriesIds
                    .Captions = LayerTable.Charts(layer).LabelTexts
                    .AltTypeIds = LayerTable.Charts(layer).FrameKinds
                    .AltSubIds = LayerTable.Charts(layer).FrameIds
                    .AltCaptions = LayerTable.Charts(layer).FrameCaptions
                    .AltNotes = LayerTable.Charts(layer).FrameNotes
                End If
            End With
        Next
    End Sub
End Module

Friend Module ThemeLoader
    ''' <summary>
    ''' Makes theme themeIndex the board's style and redraws the board in it.
    ''' </summary>
    Friend Sub Apply(ByVal themeIndex As Integer)
        GameBoard.SelectedStyleIndex = themeIndex
        BoardDisplay.ApplySelectedStyle()
    End Sub
End Module

Friend Module PreviewRenderer
    ''' <summary>
    ''' Shows the board as drawn in the preview view, when there is one.
    ''' </summary>
    Friend Sub Render()
        If DisplayConfig.PreviewView Is Nothing Then Exit Sub
        DisplayConfig.PreviewView.Canvas.SizeMode = PictureBoxSizeMode.Zoom
        DisplayConfig.PreviewView.Canvas.Image = GameBoard.BoardImage
        DisplayConfig.PreviewView.Redraw()
    End Sub
End Module


''' <summary>
''' The archive catalog read by BoardMaintenance.ReadCatalog; entries run from 1 to EntryCount.
''' </summary>
Friend Module Catalog
    Friend EntryCount As Integer
End Module

Friend Module EntryNames
    Friend Items() As String
End Module

Friend Module EntryOffsets
    Friend Items() As Long
End Module

Friend Module EntryChecksums
    Friend Items() As Integer
End Module


Friend Module MciParams
    Friend PlayParms As MciCommands.PlayParams
    Friend GenericParams As MciCommands.GenericParams
End Module
