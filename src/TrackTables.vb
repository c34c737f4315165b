' Track records and statistics read from the lesson files, the recording's track tables, and the
' row editor of the tracks (TrackTimeline.ApplyEditOperation).

Friend Module RecordStore
    ''' <summary>
    ''' Room for track records 1 to count in ViewGlobals.Tracks; the old records are dropped.
    ''' </summary>
    Friend Sub Allocate(ByVal count As Integer)
        ReDim ViewGlobals.Tracks(count)
    End Sub

    ''' <summary>
    ''' Copies a track record with copies of its arrays, so the two records share none.
    ''' </summary>
    Friend Sub Copy(ByRef target As PieceTypes.TrackRecord, ByVal source As PieceTypes.TrackRecord)
        target = CType(CopyArrays(source), PieceTypes.TrackRecord)
    End Sub

    ''' <summary>
    ''' The boxed record with every array field replaced by a copy of the array.
    ''' </summary>
    Friend Function CopyArrays(ByVal record As Object) As Object
        For Each field As Reflection.FieldInfo In record.GetType().GetFields(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic)
            Dim items As Array = TryCast(field.GetValue(record), Array)
            If items IsNot Nothing Then field.SetValue(record, items.Clone())
        Next
        Return record
    End Function
End Module

Friend Module RecordCopier
    Friend Sub CopyChart(ByRef target As PieceTypes.ChartRecord, ByVal source As PieceTypes.ChartRecord)
        target = CType(RecordStore.CopyArrays(source), PieceTypes.ChartRecord)
    End Sub

    ''' <summary>
    ''' The media type of an item's phase (1 picture for phase 9, 3 clip for phase 11, 2 sound
    ''' otherwise) and whether its display follows the media position (1 for sounds and clips).
    ''' </summary>
    Friend Sub GetMediaInfo(ByVal itemId As Integer, ByVal kind As Integer, ByRef mediaType As Integer, ByRef autoUpdate As Integer)
        mediaType = 2
        If kind = 9 Then mediaType = 1
        If kind = 11 Then mediaType = 3
        autoUpdate = If(mediaType = 1, 0, 1)
    End Sub
End Module

''' <summary>
''' The 40 slots of a track record in files of version 1 or less: a used byte, then the slot's
''' text and file. The record kind was not stored yet.
''' </summary>
Friend Module LegacySlotReader
    Friend Sub Read(ByVal reader As System.IO.BinaryReader, ByRef record As PieceTypes.TrackRecord)
        record.Kind = 0
        For j As Integer = 1 To 40
            record.SlotUsed(j) = reader.ReadByte() <> 0
            LabelPainter.ReadText(reader, record.SlotTexts(j))
            LabelPainter.ReadText(reader, record.SlotFiles(j))
            record.SlotIds(j) = -1
            record.SlotStarts(j) = -1
            record.SlotEnds(j) = -1
        Next
    End Sub
End Module

''' <summary>
''' The record kind and the 40 slots of a track record (version 2 on): per slot a used byte, its
''' text, file, start and end (sound slots), value, id and position (picture slots) and note;
''' from version 11, when slot 40 stopped being moved, also its label.
''' </summary>
Friend Module SlotReader
    Friend Sub Read(ByVal reader As System.IO.BinaryReader, ByVal version As Integer, ByRef record As PieceTypes.TrackRecord)
        record.Kind = reader.ReadByte()
        For j As Integer = 1 To 40
            record.SlotUsed(j) = reader.ReadByte() <> 0
            LabelPainter.ReadText(reader, record.SlotTexts(j))
            LabelPainter.ReadText(reader, record.SlotFiles(j))
            record.SlotStarts(j) = reader.ReadInt32()
            record.SlotEnds(j) = reader.ReadInt32()
            record.SlotValues(j) = reader.ReadInt32()
            record.SlotIds(j) = reader.ReadInt16()
            record.SlotX(j) = reader.ReadInt16()
            record.SlotY(j) = reader.ReadInt16()
            LabelPainter.ReadText(reader, record.SlotNotes(j))
            If version >= 11 Then
                LabelPainter.ReadText(reader, record.SlotLabels(j))
            Else
                record.SlotLabels(j) = ""
            End If
        Next
    End Sub
End Module

' Statistics table (MediaPlayerHelpers.ReadStatisticsTable), rows 1 to StatTable.RowCount.

Friend Module StatTable
    Friend RowCount As Integer
End Module

Friend Module StatNames
    Friend Names() As String
End Module

Friend Module StatTimes
    Friend Durations() As Long
End Module

Friend Module StatCounts
    Friend Attempts() As Integer
    Friend Completions() As Integer
End Module

Friend Module StatMisc
    Friend Errors() As Integer
End Module

Friend Module StatExtra
    Friend Hits() As Integer
    Friend Skips() As Integer
End Module

Friend Module StatShort
    Friend Streak() As Short
End Module

Friend Module StatFlags
    Friend Sessions() As Integer
End Module

Friend Module StatDates
    Friend LastPlayed() As Long
End Module

Friend Module StatValues
    Friend Correct() As Integer
End Module

Friend Module StatLevels
    Friend Stage() As Integer
End Module

Friend Module StatRanks
    Friend Rank() As Integer
End Module

Friend Module TimingConstants
    Friend Incorrect() As Integer
End Module

Friend Module PlaybackProfile
    Friend Difficulty() As Short

    ''' <summary>
    ''' Sets the level (MediaTools.SetLevel, 1 to 21) at the start of each pass of the session
    ''' loop: the current track's level from the profile when none is set yet or key 33 asks for
    ''' it, one lower on key 31, one higher on key 32. The keys are then taken as handled.
    ''' </summary>
    Friend Sub Apply()
        Dim level As Integer = GameBoard.Level
        If Difficulty IsNot Nothing AndAlso GameBoard.CurrentTrack >= 0 AndAlso GameBoard.CurrentTrack <= Difficulty.Length - 1 Then
            If level = 0 OrElse KeyFlags.Pressed(33) Then level = Difficulty(GameBoard.CurrentTrack)
        End If
        If KeyFlags.Pressed(31) Then level -= 1
        If KeyFlags.Pressed(32) Then level += 1
        If level <> GameBoard.Level Then MediaTools.SetLevel(Math.Max(1, Math.Min(21, level)))
        KeyFlags.Pressed(31) = False
        KeyFlags.Pressed(32) = False
        KeyFlags.Pressed(33) = False
    End Sub
End Module

Friend Module TextMetrics
    Friend BestTime() As Long
    Friend PointCount As Integer
    Friend CapacityOk As Boolean
End Module

' The recording and its tracks (AudioTrimmer).

Friend Module TrackList
    Friend Names() As String
    Friend LastIndex As Integer
    Friend TrackCount As Integer
End Module

Friend Module TrackSelection
    Friend CurrentTrack As Integer
End Module

Friend Module RecordingTarget
    Friend TrackIndex As Integer
End Module

Friend Module FileLookup
    ''' <summary>
    ''' The track's file, named in TrackList.Names, in the media folder of that kind; found tells
    ''' whether it exists.
    ''' </summary>
    Friend Sub FindTrackFile(ByVal trackIndex As Integer, ByVal kind As Integer, ByRef found As Boolean, ByRef filePath As String)
        filePath = AppPaths.Combine(kind, TrackList.Names(trackIndex))
        found = TrackList.Names(trackIndex) <> "" AndAlso System.IO.File.Exists(filePath)
    End Sub
End Module

Friend Module FileNaming
    ''' <summary>
    ''' The first of REC00001, REC00002, ... with no .wav file in the recordings' folder (media
    ''' folder 1).
    ''' </summary>
    Friend Function NewBaseName() As String
        Dim number As Integer = 0
        Dim name As String
        Do
            number += 1
            name = "REC" & number.ToString("00000")
        Loop While System.IO.File.Exists(AppPaths.Combine(1, name & ".wav"))
        Return name
    End Function
End Module

Friend Module PathBuilder
    Friend Sub Rescan()
    End Sub
End Module

Friend Module MarkerTable
    Friend Positions() As Integer
End Module

Friend Module TempoTable
    Friend Values() As Integer
End Module

Friend Module ChunkTable
    Friend Sizes() As Integer
End Module

Friend Module LevelTable
    Friend Levels() As Integer
End Module

Friend Module RawBuffer
    Friend Bytes() As Byte
End Module

' Rows of the tracks: track t owns rows TrackStarts.FirstRow(t) to TrackEnds.LastRow(t); 0 means
' no rows. The six row arrays always share one upper bound.

Friend Module TrackStarts
    Friend FirstRow() As Integer
End Module

Friend Module TrackEnds
    Friend LastRow() As Integer
End Module

Friend Module TrackCounter
    Friend Sub GetTrackCount(ByRef lastTrack As Integer)
        lastTrack = UBound(TrackStarts.FirstRow)
    End Sub
End Module

Friend Module TrackFormats
    Friend Formats() As Integer
End Module

Friend Module RowData
    Friend Cells(0) As Boolean
End Module

Friend Module RowNotes
    Friend Notes(0) As Integer
End Module

Friend Module RowVolumes
    Friend Volumes(0) As Integer
End Module

Friend Module RowEffects
    Friend Effects(0) As Integer
End Module

Friend Module RowInstruments
    Friend Instruments(0) As Integer
End Module

Friend Module RowClearer
    ''' <summary>
    ''' Sets the upper bound of the six row arrays to upperRow: rows past it are dropped, and new
    ''' rows up to it start empty.
    ''' </summary>
    Friend Sub ClearRow(ByVal upperRow As Integer)
        ReDim Preserve RowData.Cells(upperRow)
        ReDim Preserve RowNotes.Notes(upperRow)
        ReDim Preserve RowVolumes.Volumes(upperRow)
        ReDim Preserve RowEffects.Effects(upperRow)
        ReDim Preserve RowInstruments.Instruments(upperRow)
        ReDim Preserve LayerTable.Layers(upperRow)
    End Sub
End Module

Friend Module BlendMode
    Friend Enabled As Boolean
End Module

Friend Module InterpolateMode
    Friend Enabled As Boolean
End Module

Friend Module MorphMode
    Friend Enabled As Boolean
End Module

Friend Module EditTiming
    Friend Elapsed As Single
End Module

' Selection in the item lists (AudioTrimmer.RefreshSelection, TrackTimeline.UpdateSelection).

Friend Module DocumentState
    Friend IsDirty As Boolean
End Module

Friend Module EditorOptions
    Friend AutoRefresh As Boolean
End Module

Friend Module SelectionHelper
    ''' <summary>
    ''' Clears the selection of the main window's item list.
    ''' </summary>
    Friend Sub ClearHighlights()
        MainHost.Main.ItemList.ClearSelected()
    End Sub
End Module

Friend Module ItemSelector
    ''' <summary>
    ''' Selects item index of the main window's list (-1 selects none); show also scrolls the list
    ''' so the item is at its top.
    ''' </summary>
    Friend Sub SelectItem(ByVal index As Integer, ByVal show As Boolean)
        MainHost.Main.ItemList.SelectedIndex = index
        If show AndAlso index >= 0 Then
            MainHost.Main.ItemList.TopIndex = index
        End If
    End Sub
End Module

Friend Module GridQuery
    ''' <summary>
    ''' The number of items selected in the main window's list.
    ''' </summary>
    Friend Sub GetSelectedCount(ByRef count As Integer)
        count = MainHost.Main.ItemList.SelectedIndices.Count
    End Sub
End Module

Friend Module DetailForms
    Friend DetailWindow As DetailForm
End Module

' Devices and their panels (WaveTableState).

Friend Module InputPanel
    Friend Sub Open()
    End Sub

    Friend Sub Reset()
    End Sub
End Module

Friend Module OutputPanel
    Friend Sub Open()
    End Sub
End Module

Friend Module DeviceLookup
    Friend Sub IsDeviceOpen(ByVal deviceNumber As Integer, ByVal portNumber As Integer, ByRef isOpen As Boolean)
    End Sub
End Module

Friend Module DeviceList
    Friend Sub Refresh()
    End Sub
End Module

Friend Module ChannelMap
    Friend Sub Lookup(ByVal deviceNumber As Integer, ByVal portNumber As Integer, ByRef channel As Integer, ByRef bank As Integer)
    End Sub
End Module

Friend Module PortRouter
    Friend Sub Connect(ByVal channel As Integer, ByVal portNumber As Integer)
    End Sub
End Module
