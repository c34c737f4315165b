Imports System.IO

''' <summary>
''' Header of a lesson model, in file order (ModelReader.ReadHeader). The block from ExtraText on
''' exists in format version 2 only.
''' </summary>
Friend Structure ModelHeader
    Friend Title As String
    Friend ItemCount As Integer
    Friend ItemKeys() As String
    Friend ItemValues() As String
    Friend Caption As String
    Friend Subtitle As String
    Friend Category As String
    Friend VersionText As String
    Friend Description As String
    Friend Notes As String
    Friend Comment As String
    Friend Keywords As String
    Friend Info As String
    Friend ExtraText As String
    Friend Reserved() As String
    Friend ColumnNames() As String
    Friend ColumnTitles() As String
    Friend ModeNames() As String
    Friend EntryCount As Integer
    Friend EntryTexts() As String
    Friend ItemImages() As Image
    Friend ImageKeys() As String
    Friend Flags As Integer
    Friend SlotNames() As String
End Structure

Friend Structure ModelVector
    Friend X As Single
    Friend Y As Single
    Friend Z As Single
End Structure

Friend Structure ModelExtras
    Friend Version As Integer
    Friend Position As ModelVector
    Friend Rotation As ModelVector
    Friend Scale As ModelVector
    Friend Timestamp As Long
    Friend Origin As ModelVector
    Friend Visible As Boolean
End Structure

Friend Module VectorReader
    Friend Sub ReadVector(ByVal reader As BinaryReader, ByRef vector As ModelVector)
        vector.X = reader.ReadSingle()
        vector.Y = reader.ReadSingle()
        vector.Z = reader.ReadSingle()
    End Sub
End Module

Friend Module ImageLoader
    ''' <summary>
    ''' Decodes the first size bytes as an image file (BMP, PNG, JPEG, GIF). The result is copied
    ''' into a new Bitmap so that it does not depend on the stream.
    ''' </summary>
    Friend Sub FromBytes(ByVal size As Integer, ByVal bytes() As Byte, ByRef result As Image)
        Using stream As New MemoryStream(bytes, 0, size)
            Using decoded As Image = Image.FromStream(stream)
                result = New Bitmap(decoded)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' One step of the staged page load, within the remaining time budget; stepDone tells
    ''' whether the page pictures are all loaded.
    ''' </summary>
    Friend Sub LoadStep(ByRef remaining As Integer, ByRef stepDone As Boolean)
        ' The pictures of the slots still waiting for one (-2) are loaded in one step.
        GameRoutines.ResolveBitmapSlots(1)
        stepDone = True
    End Sub
End Module

Friend Module SoundLoader
    ''' <summary>
    ''' One step of the staged page load for the page sounds (see ImageLoader.LoadStep).
    ''' </summary>
    Friend Sub LoadStep(ByRef remaining As Integer, ByRef stepDone As Boolean)
        stepDone = True
    End Sub
End Module

''' <summary>
''' Entry header of the versioned entry formats; the readers fill it.
''' </summary>
Friend Module EntryFormats
    Friend Class EntryHeader
    End Class
End Module

Friend Module EntryReaderV1
    Friend Sub ReadEntry(ByVal reader As BinaryReader, ByRef entry As EntryFormats.EntryHeader)
    End Sub
End Module

Friend Module EntryReaderV2
    Friend Sub ReadEntry(ByVal reader As BinaryReader, ByRef entry As EntryFormats.EntryHeader)
    End Sub
End Module

Friend Module EntryReaderV3
    ''' <summary>
    ''' Reads levels 3 and 4; level 4 is the later layout.
    ''' </summary>
    Friend Sub ReadEntry(ByVal reader As BinaryReader, ByRef entry As EntryFormats.EntryHeader, ByVal level As Integer)
    End Sub
End Module

''' <summary>
''' A freehand drawing (PenSerializer.SaveStrokes). Picture arrays run from 1 to UBound(PictureX),
''' stroke arrays from 1 to UBound(StrokeX).
''' </summary>
Friend Module DrawingData
    Friend Structure StrokePicture
        Friend PictureX() As Integer
        Friend PictureY() As Integer
        Friend PictureAttributes() As Integer
        Friend StrokeX() As Single
        Friend StrokeY() As Single
        Friend StrokeCommand() As Integer
        Friend StrokeFlags() As Integer
        Friend StrokeColor() As Integer
        Friend PenDashStyle() As Drawing2D.DashStyle
        Friend PenColor() As Integer
        Friend PenWidth() As Single
        Friend SystemColorIndex() As Integer
        Friend ColorKind() As Integer
        Friend DashColor() As Integer
        Friend FillStyle() As Integer
        Friend StartCap() As Integer
        Friend EndCap() As Integer
        Friend HasStartArrow() As Integer
        Friend StartArrowSize() As Single
        Friend ArrowStyle() As Integer
        Friend HasEndArrow() As Integer
        Friend EndArrowSize() As Single
    End Structure
End Module

Friend Module StrokeCopier
    ''' <summary>
    ''' Copies the picture with its own arrays, so later changes to either side do not show in
    ''' the other.
    ''' </summary>
    Friend Sub CopyStrokes(ByRef target As DrawingData.StrokePicture, ByVal source As DrawingData.StrokePicture)
        target = source
        With target
            .PictureX = CloneArray(source.PictureX)
            .PictureY = CloneArray(source.PictureY)
            .PictureAttributes = CloneArray(source.PictureAttributes)
            .StrokeX = CloneArray(source.StrokeX)
            .StrokeY = CloneArray(source.StrokeY)
            .StrokeCommand = CloneArray(source.StrokeCommand)
            .StrokeFlags = CloneArray(source.StrokeFlags)
            .StrokeColor = CloneArray(source.StrokeColor)
            .PenDashStyle = CloneArray(source.PenDashStyle)
            .PenColor = CloneArray(source.PenColor)
            .PenWidth = CloneArray(source.PenWidth)
            .SystemColorIndex = CloneArray(source.SystemColorIndex)
            .ColorKind = CloneArray(source.ColorKind)
            .DashColor = CloneArray(source.DashColor)
            .FillStyle = CloneArray(source.FillStyle)
            .StartCap = CloneArray(source.StartCap)
            .EndCap = CloneArray(source.EndCap)
            .HasStartArrow = CloneArray(source.HasStartArrow)
            .StartArrowSize = CloneArray(source.StartArrowSize)
            .ArrowStyle = CloneArray(source.ArrowStyle)
            .HasEndArrow = CloneArray(source.HasEndArrow)
            .EndArrowSize = CloneArray(source.EndArrowSize)
        End With
    End Sub

    ''' <summary>
    ''' A new array holding the elements of values; Nothing stays Nothing.
    ''' </summary>
    Friend Function CloneArray(Of T)(ByVal values() As T) As T()
        If values Is Nothing Then Return Nothing
        Return CType(values.Clone(), T())
    End Function
End Module

Friend Module ByteHelper
    ''' <summary>
    ''' Writes the 4 bytes of value at bytes(index) in machine byte order.
    ''' </summary>
    Friend Sub PutValue(ByVal value As Integer, ByVal bytes() As Byte, ByVal index As Integer)
        Array.Copy(BitConverter.GetBytes(value), 0, bytes, index, 4)
    End Sub

    Friend Sub PutValue(ByVal value As Single, ByVal bytes() As Byte, ByVal index As Integer)
        Array.Copy(BitConverter.GetBytes(value), 0, bytes, index, 4)
    End Sub
End Module

Friend Module ArrayTrimmer
    ''' <summary>
    ''' Keeps bytes 0 to lastIndex; a lastIndex of -1 leaves an empty array.
    ''' </summary>
    Friend Sub TrimBytes(ByRef bytes() As Byte, ByVal lastIndex As Integer)
        ReDim Preserve bytes(lastIndex)
    End Sub
End Module

''' <summary>
''' The sectioned container read by ProgramFileHelpers.LoadProgramFile: a section table (1),
''' sorted name catalogues (3) and the positions of each name's programs (9).
''' </summary>
Friend Module FileSections
    ''' <summary>
    ''' Extracts signed section number section (its block at PageState.SectionOffsets(section), as
    ''' CoreRoutines.WriteHeaderSection reads section 1) into data, then loads part offset of it.
    ''' </summary>
    Friend Sub ReadSection(ByVal source As FileStream, ByVal section As Integer, ByVal offset As Integer, ByRef data As MemoryStream, ByRef reader As BinaryReader)
        ReaderHelpers.CloseReader(reader)
        ShadingHelpers.CloseStream(data)
        data = New MemoryStream()
        ArchiveReader.ReadEntry(source, 0, 1, 1, -1, 10, PageState.SectionOffsets(section), 0, GameBoard.SectionSizes(section), SectionKeys.Lengths(section), 0, SectionFlags.Values(section), data)
        data.Position = 0
        reader = New BinaryReader(data)
        LoadSection(reader, section, offset)
    End Sub

    ''' <summary>
    ''' What follows the signature check. Section 1 is the table: an Int16 section count, each
    ''' section's Int64 position, Int32 size, Int32 raw size and Int16 padding, then an Int16
    ''' catalogue count and each catalogue's Int32 start in section 3. Section 3 holds, from byte
    ''' offset, a name catalogue: an Int32 count and the sorted names. Section 9 holds one record
    ''' per name (offset is the name's index): an Int16 program count, then per program its Int64
    ''' position, Int32 location, Int32 header size, Int32 length, Int16 header blocks and Int16
    ''' stream count.
    ''' </summary>
    Friend Sub LoadSection(ByVal reader As BinaryReader, ByVal section As Integer, ByVal offset As Integer)
        Dim count As Integer
        Dim i As Integer
        If section = 1 Then
            count = reader.ReadInt16()
            ReDim PageState.SectionOffsets(count)
            ReDim GameBoard.SectionSizes(count)
            ReDim SectionKeys.Lengths(count)
            ReDim SectionFlags.Values(count)
            For i = 1 To count
                PageState.SectionOffsets(i) = reader.ReadInt64()
                GameBoard.SectionSizes(i) = reader.ReadInt32()
                SectionKeys.Lengths(i) = reader.ReadInt32()
                SectionFlags.Values(i) = reader.ReadInt16()
            Next
            count = reader.ReadInt16()
            ReDim SectionIndex.Offsets(count)
            For i = 1 To count
                SectionIndex.Offsets(i) = reader.ReadInt32()
            Next
        End If
        If section = 3 Then
            reader.BaseStream.Position = offset
            count = reader.ReadInt32()
            ReDim ProgramNames.SortedNames(count)
            For i = 1 To count
                LabelPainter.ReadText(reader, ProgramNames.SortedNames(i))
            Next
        End If
        If section = 9 Then
            ' Records before the name's own are read past.
            For record As Integer = 1 To offset
                count = reader.ReadInt16()
                If record = offset Then
                    ReDim ScreenLayout.ProgramLengths(count)
                    ReDim ProgramIndex.Positions(count)
                    ReDim ProgramIndex.Locations(count)
                    ReDim ProgramIndex.HeaderSizes(count)
                    ReDim RangeEnd.StreamCounts(count)
                End If
                For i = 1 To count
                    If record = offset Then
                        ProgramIndex.Positions(i) = reader.ReadInt64()
                        ProgramIndex.Locations(i) = reader.ReadInt32()
                        ProgramIndex.HeaderSizes(i) = reader.ReadInt32()
                        ScreenLayout.ProgramLengths(i) = reader.ReadInt32()
                        RefreshOverlay.HeaderBlocks(i) = reader.ReadInt16()
                        RangeEnd.StreamCounts(i) = reader.ReadInt16()
                    Else
                        reader.ReadBytes(24)
                    End If
                Next
            Next
        End If
    End Sub
End Module

Friend Module SectionIndex
    ''' <summary>
    ''' Start of each name catalogue in section 3, by section id (section 1 fills it).
    ''' </summary>
    Friend Offsets() As Integer

    Friend Sub GetSectionOffset(ByVal sectionId As Integer, ByRef offset As Integer)
        offset = Offsets(sectionId)
    End Sub
End Module

''' <summary>
''' Where each program of the name last looked up lies in the container (section 9).
''' </summary>
Friend Module ProgramIndex
    Friend Positions() As Long
    Friend Locations() As Integer
    Friend HeaderSizes() As Integer

    Friend Sub GetProgramLocation(ByVal index As Integer, ByRef startPosition As Long, ByRef location As Integer, ByRef headerSize As Integer)
        startPosition = Positions(index)
        location = Locations(index)
        headerSize = HeaderSizes(index)
    End Sub
End Module

Friend Module ReaderHelpers
    ''' <summary>
    ''' Errors from Close are ignored; the caller's variable is cleared.
    ''' </summary>
    Friend Sub CloseReader(ByRef reader As BinaryReader)
        On Error Resume Next
        If reader IsNot Nothing Then
            reader.Close()
            reader = Nothing
        End If
    End Sub
End Module

Friend Module PieceFactory
    ''' <summary>
    ''' Creates the piece for one layer slot inside region (ModelReader.BuildRegions).
    ''' </summary>
    Friend Sub Place(ByVal typeId As Integer, ByVal subId As Integer, ByVal id As Integer, ByVal region As Region, ByVal kind As Integer, ByVal level As Integer, ByVal width As Integer, ByVal height As Integer, ByVal pieceName As String, ByVal caption As String, ByVal tip As String, ByVal note As String, ByVal tags As String, ByVal owner As Integer, ByVal facing As Integer)
        ' The piece is added after the last one, with its type as its kind, as the board rebuild
        ' reads it back (BoardMaintenance.RefreshBoardResources).
        Dim index As Integer = GameBoard.PieceCount + 1
        ReDim Preserve GameBoard.PieceKinds(index)
        ReDim Preserve GameBoard.PieceIds(index)
        ReDim Preserve GameBoard.PieceRegions(index)
        ReDim Preserve GameBoard.Pieces(index)
        GameBoard.PieceKinds(index) = typeId
        GameBoard.PieceIds(index) = id
        GameBoard.PieceRegions(index) = region
        GameBoard.PieceCount = index
    End Sub
End Module

Friend Module Scoreboard
    Friend Sub SetCount(ByVal side As Integer, ByVal count As Integer)
    End Sub

    Friend Sub SetEntry(ByVal side As Integer, ByVal index As Integer, ByVal value As Integer)
    End Sub

    Friend Sub Redraw()
    End Sub
End Module

Friend Module ErrorReporter
    Friend Sub Report(ByVal code As Integer)
    End Sub
End Module
