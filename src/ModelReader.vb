' Reads a model header from a binary stream and rebuilds board pieces from the current layer.
' ReadHeader consumes fields strictly in stream order. It guards each length taken from the stream
' with CheckCount, which raises error 3003 on a bad count; ReadSingles uses the same guard.
' BuildRegions calls ResetBoard to dispose existing pieces, then matches the layer's 80 slots
' against the unit, building, turret, vehicle and base tables. It places each matched piece
' through PieceFactory.
Imports System.IO

Friend Module ModelReader

    ''' <summary>
    ''' Fields carry no markers, so adding, dropping or reordering any read shifts every later
    ''' field. Only formatVersion 2 reads past Info; any other version leaves extras untouched.
    ''' </summary>
    Friend Sub ReadHeader(ByVal reader As BinaryReader, ByVal formatVersion As Integer, ByRef header As ModelHeader, ByRef extras As ModelExtras)
        Dim entryCount As Integer
        Dim imageBytes() As Byte
        Dim imageSize As Integer
        Dim itemCount As Integer
        Dim i As Integer

        LabelPainter.ReadString(reader, header.Title)
        itemCount = reader.ReadInt32()
        ' A count of 0 gives empty key and value arrays (ReDim to -1) and skips the loop.
        CheckCount(reader, itemCount, 1)
        header.ItemCount = itemCount
        ReDim header.ItemKeys(itemCount - 1)
        ReDim header.ItemValues(itemCount - 1)
        For i = 0 To itemCount - 1
            LabelPainter.ReadString(reader, header.ItemKeys(i))
            LabelPainter.ReadString(reader, header.ItemValues(i))
        Next
        LabelPainter.ReadString(reader, header.Caption)
        LabelPainter.ReadString(reader, header.Subtitle)
        LabelPainter.ReadString(reader, header.Category)
        LabelPainter.ReadString(reader, header.VersionText)
        LabelPainter.ReadString(reader, header.Description)
        LabelPainter.ReadString(reader, header.Notes)
        ' Notes is read to move the stream past it, then blanked.
        header.Notes = ""
        LabelPainter.ReadString(reader, header.Comment)
        LabelPainter.ReadString(reader, header.Keywords)
        LabelPainter.ReadString(reader, header.Info)

        If formatVersion = 2 Then
            LabelPainter.ReadString(reader, header.ExtraText)
            ReDim header.Reserved(0)
            ReDim header.ColumnNames(11)
            ReDim header.ColumnTitles(11)
            For i = 0 To 0
                LabelPainter.ReadString(reader, header.Reserved(i))
                ' The single reserved string is consumed and blanked the same way.
                header.Reserved(i) = ""
            Next
            For i = 0 To 11
                LabelPainter.ReadString(reader, header.ColumnNames(i))
            Next
            For i = 0 To 11
                LabelPainter.ReadString(reader, header.ColumnTitles(i))
            Next
            ReDim header.ModeNames(2)
            For i = 0 To 2
                LabelPainter.ReadString(reader, header.ModeNames(i))
            Next
            entryCount = reader.ReadInt32()
            CheckCount(reader, entryCount, 1)
            header.EntryCount = entryCount
            ' There are three strings per entry: an entryCount of 4 gives 12 strings, indices 0 to
            ' 11.
            ReDim header.EntryTexts(entryCount * 3 - 1)
            For i = 0 To entryCount * 3 - 1
                LabelPainter.ReadString(reader, header.EntryTexts(i))
            Next
            ReDim header.ItemImages(itemCount - 1)
            ReDim header.ImageKeys(itemCount - 1)
            For i = 0 To itemCount - 1
                ' Each item holds an Int32 byte size, then that many image bytes, then a key
                ' string.
                imageSize = reader.ReadInt32()
                CheckCount(reader, imageSize, 1)
                ' A size of 0 reads no bytes and leaves ItemImages(i) at its default from the
                ' ReDim, but the key string is still read.
                If imageSize > 0 Then
                    imageBytes = reader.ReadBytes(imageSize)
                    ImageLoader.FromBytes(imageSize, imageBytes, header.ItemImages(i))
                End If
                LabelPainter.ReadString(reader, header.ImageKeys(i))
            Next
            header.Flags = reader.ReadInt32()
            ReDim header.SlotNames(7)
            For i = 0 To 7
                LabelPainter.ReadString(reader, header.SlotNames(i))
            Next
            extras.Version = reader.ReadInt32()
            VectorReader.ReadVector(reader, extras.Position)
            VectorReader.ReadVector(reader, extras.Rotation)
            VectorReader.ReadVector(reader, extras.Scale)
            extras.Timestamp = reader.ReadInt64()
            VectorReader.ReadVector(reader, extras.Origin)
            extras.Visible = reader.ReadBoolean()
        End If
    End Sub

    ''' <summary>
    ''' Raises error 3003 when count is negative. On a seekable stream, it also raises 3003 when
    ''' count items of bytesPerItem bytes would exceed the bytes left. With 10 bytes left and
    ''' bytesPerItem 4, the limit is 10 \ 4 = 2, so a count of 3 fails.
    ''' </summary>
    Private Sub CheckCount(ByVal reader As BinaryReader, ByVal count As Integer, ByVal bytesPerItem As Integer)
        If count < 0 Then
            Err.Raise(3003)
        End If
        If reader.BaseStream.CanSeek Then
            If count > (reader.BaseStream.Length - reader.BaseStream.Position) \ bytesPerItem Then
                Err.Raise(3003)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Without Preserve, both tables are recreated with upper bound count, giving count + 1
    ''' elements and dropping their old contents.
    ''' </summary>
    Friend Sub BuildTables(ByVal count As Integer)
        Dim tick As Single
        Dim columns As Integer

        columns = NoteColumns.Count
        tick = Timing.Tick
        NoteColumns.Count = columns + 1
        Timing.Tick = tick + 1
        ReDim ColumnTable.Values(count)
        ReDim PathColumns.Values(count)
    End Sub

    ''' <summary>
    ''' Overwrites Timing.Tick with the grid scale plus ElapsedSeconds.Current.
    ''' </summary>
    Friend Sub AdvanceOffset()
        Timing.Tick = GridSettings.GridScale + ElapsedSeconds.Current
    End Sub

    Friend Sub ResetBoard()
        Dim frame As Single
        Dim visits As Integer
        Dim i As Integer

        visits = PageState.Visits
        frame = FrameIndex.Frame
        PageState.Visits = visits + 1
        FrameIndex.Frame = frame + 1

        ' The loop runs from index 0 through PieceCount inclusive and skips empty entries; with a
        ' count of 0, nothing is disposed.
        If GameBoard.PieceCount > 0 Then
            For i = 0 To GameBoard.PieceCount
                If GameBoard.Pieces(i) Is Nothing = False Then
                    GameBoard.Pieces(i).Dispose()
                    GameBoard.Pieces(i) = Nothing
                End If
            Next
        End If
        GameBoard.PieceCount = 0
        GameBoard.SelectedPiece = 0
        GameBoard.HoverPiece = 0
        Scoreboard.SetCount(1, 0)
        Scoreboard.SetCount(2, 0)
        GameBoard.DragPiece = 0
    End Sub

    ''' <summary>
    ''' values is filled from index 1 to count, so the caller must size it to at least count + 1.
    ''' For a count of 2, eight bytes are read: values(1) from bytes 0 to 3 and values(2) from bytes
    ''' 4 to 7.
    ''' </summary>
    Friend Sub ReadSingles(ByVal reader As BinaryReader, ByVal count As Integer, ByRef values() As Single)
        Dim buffer() As Byte
        Dim offset As Integer
        Dim size As Integer
        Dim frame As Single
        Dim revision As Integer
        Dim i As Integer

        revision = ScreenLayout.Revision
        frame = FrameIndex.Frame
        ScreenLayout.Revision = revision + 1
        FrameIndex.Frame = frame + 1
        ' Uses the revision and frame values read before they were incremented.
        PageCounters.Total = revision + CInt(frame)
        CheckCount(reader, count, 4)
        size = count * 4
        buffer = reader.ReadBytes(size)
        ' A short read, possible on a stream that cannot seek, raises the same error 3003.
        If buffer.Length <> size Then
            Err.Raise(3003)
        End If
        offset = 0
        For i = 1 To count
            values(i) = BitConverter.ToSingle(buffer, offset)
            offset = offset + 4
        Next
    End Sub

    ''' <summary>
    ''' Reports code 6 only when RunFlags.Failed is set.
    ''' </summary>
    Friend Sub FailIfFlagged()
        If RunFlags.Failed Then
            ErrorReporter.Report(6)
        End If
    End Sub

    Friend Sub BuildRegions()
        Dim typeId As Integer
        Dim subId As Integer
        Dim listIndex As Integer
        Dim tags As String
        Dim level As Integer
        Dim region As Region
        Dim kind As Integer
        Dim owner As Integer
        Dim ticks As Single
        Dim tip As String
        Dim revision As Integer
        Dim caption As String
        Dim note As String
        Dim width As Integer
        Dim height As Integer
        Dim facing As Integer
        Dim index As Integer
        Dim pieceName As String
        Dim id As Integer

        revision = ScreenLayout.Revision
        ticks = ViewState.Ticks
        ScreenLayout.Revision = revision + 1
        ViewState.Ticks = ticks + 1
        ' Kind 7 switches every per-slot read below to the Alt arrays and to the width/height
        ' placement form.
        kind = LayerTable.Layers(GameBoard.CurrentLayer).Kind
        ' The pieces placed before are dropped, so each slot is placed once.
        ResetBoard()

        ' A slot is placed only when its type id is in the list below and a table entry matches
        ' both its type and sub id.
        For index = 1 To 80
            With LayerTable.Layers(GameBoard.CurrentLayer)
                If kind <> 7 Then
                    typeId = .TypeIds(index)
                    subId = .SubIds(index)
                End If
                If kind = 7 Then
                    typeId = .AltTypeIds(index)
                    subId = .AltSubIds(index)
                End If
            End With

            If typeId = 1 OrElse typeId = 2 OrElse typeId = 3 OrElse typeId = 11 OrElse typeId = 21 OrElse typeId = 22 OrElse typeId = 23 OrElse typeId = 31 OrElse typeId = 42 OrElse typeId = 43 OrElse typeId = 44 OrElse typeId = 45 Then
                ' Tables are searched in order: units, buildings, turrets, vehicles, then the
                ' base, and the first match wins. Units use listIndex itself as the id; the others
                ' use their stored id.
                For listIndex = 1 To GameBoard.UnitCount
                    If typeId = GameBoard.UnitTypes(listIndex) AndAlso subId = GameBoard.UnitSubTypes(listIndex) Then
                        id = listIndex
                        ' Placement receives a Clone of the stored region, not the stored object.
                        region = GameBoard.UnitRegions(listIndex).Clone()
                        GoTo Found
                    End If
                Next
                For listIndex = 1 To GameBoard.BuildingCount
                    If typeId = GameBoard.BuildingTypes(listIndex) AndAlso subId = GameBoard.BuildingSubTypes(listIndex) Then
                        id = GameBoard.BuildingIds(listIndex)
                        region = GameBoard.BuildingRegions(listIndex).Clone()
                        GoTo Found
                    End If
                Next
                For listIndex = 1 To GameBoard.TurretCount
                    If typeId = GameBoard.TurretTypes(listIndex) AndAlso subId = GameBoard.TurretSubTypes(listIndex) Then
                        id = GameBoard.TurretIds(listIndex)
                        region = GameBoard.TurretRegions(listIndex).Clone()
                        GoTo Found
                    End If
                Next
                For listIndex = 1 To GameBoard.VehicleCount
                    If typeId = GameBoard.VehicleTypes(listIndex) AndAlso subId = GameBoard.VehicleSubTypes(listIndex) Then
                        id = GameBoard.VehicleIds(listIndex)
                        region = GameBoard.VehicleRegions(listIndex).Clone()
                        GoTo Found
                    End If
                Next
                ' A slot with no table match that is also not the base is skipped.
                If typeId <> GameBoard.BaseType OrElse subId <> GameBoard.BaseSubType Then
                    GoTo NextPiece
                End If
                id = GameBoard.BaseId
                region = GameBoard.BaseRegion.Clone()
Found:
                With LayerTable.Layers(GameBoard.CurrentLayer)
                    If kind <> 7 Then
                        level = .Levels(index)
                        pieceName = .Names(index)
                        caption = .Captions(index)
                        tip = .Tips(index)
                        note = .Notes(index)
                        tags = .Tags(index)
                        owner = .Owners(index)
                        facing = .Facings(index)
                        PieceFactory.Place(typeId, subId, id, region, kind, level, 0, 0, pieceName, caption, tip, note, tags, owner, facing)
                    ElseIf kind = 7 Then
                        width = .AltWidths(index)
                        pieceName = .AltNames(index)
                        caption = .AltCaptions(index)
                        height = .AltHeights(index)
                        tip = .AltTips(index)
                        note = .AltNotes(index)
                        PieceFactory.Place(typeId, subId, id, region, kind, 0, width, height, pieceName, caption, tip, note, Nothing, 0, 0)
                    End If
                End With
            End If
NextPiece:
            region = Nothing
        Next

        ' Marker values 1 to MarkerCount are zeroed after all slots are handled.
        For index = 1 To GameBoard.MarkerCount
            GameBoard.MarkerValues(index) = 0
        Next
    End Sub

End Module
