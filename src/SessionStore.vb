' Persists the last session to one binary file and restores it. SaveSession writes a header
' string, then a table of two Int32 block offsets at DataOffset, then a fixed block of eight
' records through SaveRecords and a counted block of entries through WriteEntries. It then fills
' in the offset table and swaps the temporary file into place. LoadSession checks the header and
' offsets with ReadPositions, then seeks to each offset and passes the reader to ReadRecords and
' ReadEntries. Each read method must consume fields in exactly the order and widths its write
' counterpart produced, since this class writes no field names or separators.
Imports System.IO

''' <summary>
''' Saves and loads the data of the last session.
''' </summary>
''' <remarks></remarks>
Friend Class SessionStore

    ''' <summary>
    ''' Passed with CachePath to TextFormatter.FormatMessage to build the Retry/Cancel prompt shown
    ''' when saving fails.
    ''' </summary>
    Friend TitleText As String
    ''' <summary>
    ''' Passed, together with the session path and CachePath, into both messages that LoadSession
    ''' can show.
    ''' </summary>
    Friend SourcePath As String
    Friend InfoPath As String

    ''' <summary>
    ''' Length of the header text at the beginning of the file.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Const DataOffset As Integer = 56

    ''' <summary>
    ''' Template argument for the message shown when reading the session raises an error.
    ''' </summary>
    Friend BackupPath As String
    Friend CachePath As String
    Friend ThumbnailPath As String
    ''' <summary>
    ''' Number of Int32 block offsets stored at DataOffset. The table spans bytes 56 to 63, so the
    ''' first block starts at 56 + 2 × 4 = 64, which is the value of ExpectedMarker. The positions
    ''' arrays have upper bound 2 and use indexes 1 and 2 only.
    ''' </summary>
    Friend Const RecordCount As Integer = 2
    ''' <summary>
    ''' Template argument for the message shown when ReadPositions rejects the file.
    ''' </summary>
    Friend ExportPath As String

    ''' <summary>
    ''' Expected position of the first data block.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Const ExpectedMarker As Integer = 64

    Friend ArchivePath As String

    Friend Sub Dispose()
    End Sub

    ''' <summary>
    ''' Writes the fixed block of eight records.
    ''' </summary>
    ''' <param name="writer"></param>
    ''' <remarks></remarks>
    Friend Sub SaveRecords(ByVal writer As BinaryWriter)
        ' Always writes exactly eight records, indexes 1 to 8. Every value written with
        ' writer.Write here is read back with ReadInt32, so those columns must stay 4-byte
        ' integers.
        For index As Integer = 1 To 8
            MediaTools.WriteString(writer, PathColumns.Paths(index))
            MediaTools.WriteString(writer, TitleColumns.Titles(index))
            writer.Write(SizeColumns.Widths(index))
            MediaTools.WriteString(writer, TitleColumns.Subtitles(index))
            writer.Write(ItemValues.Values(index))
            writer.Write(TimeColumns.Durations(index))
            writer.Write(IconColumns.Icons(index))
            writer.Write(SizeColumns.Heights(index))
            MediaTools.WriteString(writer, PathTable.Folders(index))
            MediaTools.WriteString(writer, NoteColumns.Notes(index))
            PlayerRoutines.WriteBitmap(writer, ResourceTables.RecentPictures(index))
            writer.Write(OrderColumns.Orders(index))
        Next
    End Sub

    ''' <summary>
    ''' Reads the fixed block of eight records.
    ''' </summary>
    ''' <param name="reader"></param>
    ''' <remarks></remarks>
    Friend Sub ReadRecords(ByVal reader As BinaryReader)
        ' Mirrors SaveRecords field for field. Changing one method without the other shifts every
        ' later field and makes the rest of the file unreadable.
        For index As Integer = 1 To 8
            LabelPainter.ReadString(reader, PathColumns.Paths(index))
            LabelPainter.ReadString(reader, TitleColumns.Titles(index))
            SizeColumns.Widths(index) = reader.ReadInt32()
            LabelPainter.ReadString(reader, TitleColumns.Subtitles(index))
            ItemValues.Values(index) = reader.ReadInt32()
            TimeColumns.Durations(index) = reader.ReadInt32()
            IconColumns.Icons(index) = reader.ReadInt32()
            SizeColumns.Heights(index) = reader.ReadInt32()
            LabelPainter.ReadString(reader, PathTable.Folders(index))
            LabelPainter.ReadString(reader, NoteColumns.Notes(index))
            BitmapReader.ReadBitmap(reader, ResourceTables.RecentPictures(index))
            OrderColumns.Orders(index) = reader.ReadInt32()
        Next
    End Sub

    ''' <summary>
    ''' Reads the entries, preceded by their count.
    ''' </summary>
    ''' <param name="reader"></param>
    ''' <remarks></remarks>
    Friend Sub ReadEntries(ByVal reader As BinaryReader)
        Dim count As Integer
        count = reader.ReadInt32()
        ' The count comes first so that SessionEntries.Allocate can size the entry arrays before
        ' the loop fills indexes 1 to count. With a count of zero, the loop body never runs.
        SessionEntries.Allocate(count)
        For index As Integer = 1 To count
            LabelPainter.ReadString(reader, EntryPaths.Paths(index))
            LabelPainter.ReadString(reader, EntryTitles.Titles(index))
            LabelPainter.ReadString(reader, EntryComments.Comments(index))
            EntryNumbers.Numbers(index) = reader.ReadInt32()
            LabelPainter.ReadString(reader, FrameIndex.Names(index))
            EntryFlags.Flags(index) = reader.ReadInt32()
            ElapsedSeconds.Values(index) = reader.ReadInt32()
            DisplayConfig.Modes(index) = reader.ReadInt32()
            ColorDefaults.Colors(index) = reader.ReadInt32()
            LabelPainter.ReadString(reader, EntryLinks.Links(index))
            LabelPainter.ReadString(reader, EntrySounds.Sounds(index))
            BitmapReader.ReadBitmap(reader, EntryPictures.Pictures(index))
        Next
    End Sub

    ''' <summary>
    ''' Saves the session. Data are written to a temporary file, which then replaces the session file.
    ''' </summary>
    ''' <param name="success">Returns if saving finished successfully.</param>
    ''' <remarks></remarks>
    Friend Sub SaveSession(ByRef success As Boolean)
        Dim stream As FileStream
        Dim writer As BinaryWriter
        Dim message As String
        Dim positions(2) As Integer
' Choosing Retry at the error prompt jumps back here, so the handler is re-armed and a new
' temporary file is created on each attempt.
RetrySave:
        On Error GoTo ErrorHandler
        Dim sessionPath As String
        Dim index As Integer
        Dim style As MsgBoxStyle
        ' Path.GetTempFileName creates an empty file and returns its name, which is why the stream
        ' below opens it with FileMode.Open.
        Dim tempPath As String = Path.GetTempFileName()

        stream = New FileStream(tempPath, FileMode.Open, FileAccess.Write, FileShare.None)
        writer = New BinaryWriter(stream)

        ' ReadPositions later compares this header against the same value. The header must end at
        ' or before byte 56, because the offset table is written at DataOffset next.
        MediaTools.WriteString(writer, SessionAudioSettings.Session2bRoot)

        ' Reserve the positions of the data blocks
        stream.Position = DataOffset
        ' Writes placeholder zeros, because the block offsets are known only after the blocks are
        ' written. This leaves the stream at byte 64.
        For index = 1 To RecordCount
            writer.Write(positions(index))
        Next

        ' The records block directly follows the table, so positions(1) is always 64 here.
        positions(1) = CInt(stream.Position)
        SaveRecords(writer)

        ' The entries block begins wherever the eight records ended, which depends on the sizes of
        ' the strings and bitmaps.
        positions(2) = CInt(stream.Position)
        WriteEntries(writer)

        ' Write the positions of the data blocks
        stream.Position = DataOffset
        ' Seeks back and overwrites the placeholders with the real offsets, which LoadSession uses
        ' to seek straight to each block.
        For index = 1 To RecordCount
            writer.Write(positions(index))
        Next

        ' The temporary file must be released before it can be moved over the session path.
        writer.Close()
        stream.Close()

        ' Remove the old file and rename the temporary file
        sessionPath = LabelPainter.GetDataPath(FormHolder.SessionFileName)
        If File.Exists(sessionPath) Then
            ' The previous session file was left read-only, and File.Delete rejects read-only
            ' files, so its attributes are reset first.
            File.SetAttributes(sessionPath, FileAttributes.Normal)
            File.Delete(sessionPath)
        End If

        ' The old file is replaced only after the new one is fully written, so a failure while
        ' writing leaves the earlier session intact.
        File.Move(tempPath, sessionPath)
        File.SetAttributes(sessionPath, FileAttributes.ReadOnly)

        ' Creating the one-byte marker file is best effort. Errors here are ignored and cannot
        ' turn a finished save into a failure.
        On Error Resume Next
        Dim markerPath As String = LabelPainter.GetDataPath(TimerSettings.MarkerFileName)
        If Not File.Exists(markerPath) Then
            stream = New FileStream(markerPath, FileMode.Create, FileAccess.Write, FileShare.ReadWrite)
            stream.WriteByte(0)
            stream.Close()
        End If
        On Error GoTo ErrorHandler

        success = True
        Exit Sub

SaveCancelled:
        success = False
        Exit Sub

' Reached only through Resume in ErrorHandler. Cleanup errors are ignored and the partial
' temporary file is deleted. Retry restarts at RetrySave, and Cancel reports failure.
SaveError:
        On Error Resume Next
        PenSerializer.CloseFiles(stream, Nothing, writer)
        File.Delete(tempPath)
        message = TextFormatter.FormatMessage(TitleText, CachePath, True)
        style = MsgBoxStyle.RetryCancel Or MsgBoxStyle.Exclamation
        Dim answer As Integer = CInt(MsgBox(message, style))
        If answer = MsgBoxResult.Retry Then
            GoTo RetrySave
        End If
        If answer = MsgBoxResult.Cancel Then
            GoTo SaveCancelled
        End If

ErrorHandler:
        LineBuffer.Report()
        ' Resume, unlike GoTo, clears the active error, so the On Error statements at SaveError
        ' and RetrySave take effect again.
        Resume SaveError
    End Sub

    ''' <summary>
    ''' Writes the entries, preceded by their count.
    ''' </summary>
    ''' <param name="writer"></param>
    ''' <remarks></remarks>
    Friend Sub WriteEntries(ByVal writer As BinaryWriter)
        Dim count As Integer
        ' CountFilledRows supplies the number of entry rows to store. Writing that count before
        ' the rows lets ReadEntries allocate and loop over the same number.
        PageRegionPrinter.CountFilledRows(count)
        writer.Write(count)
        For index As Integer = 1 To count
            ' Field order and types must match ReadEntries exactly: three strings, an Int32, a
            ' string, four Int32 values, two strings and a bitmap.
            MediaTools.WriteString(writer, EntryPaths.Paths(index))
            MediaTools.WriteString(writer, EntryTitles.Titles(index))
            MediaTools.WriteString(writer, EntryComments.Comments(index))
            writer.Write(EntryNumbers.Numbers(index))
            MediaTools.WriteString(writer, FrameIndex.Names(index))
            writer.Write(EntryFlags.Flags(index))
            writer.Write(ElapsedSeconds.Values(index))
            writer.Write(DisplayConfig.Modes(index))
            writer.Write(ColorDefaults.Colors(index))
            MediaTools.WriteString(writer, EntryLinks.Links(index))
            MediaTools.WriteString(writer, EntrySounds.Sounds(index))
            PlayerRoutines.WriteBitmap(writer, EntryPictures.Pictures(index))
        Next
    End Sub

    ''' <summary>
    ''' Checks the header, then reads the two block positions and checks them; False for a file
    ''' that is not a session file.
    ''' </summary>
    Friend Function ReadPositions(ByVal stream As FileStream, ByVal reader As BinaryReader, ByVal positions() As Integer) As Boolean
        Dim header As String = Nothing
        Dim index As Integer
        ' The header is read with DataOffset as the length argument. A mismatch rejects the file
        ' before any offset is trusted.
        FixedTextReader.ReadText(reader, DataOffset, header)
        If header <> SessionAudioSettings.Session2bRoot Then
            Return False
        End If

        ' Positions of the data blocks
        stream.Position = DataOffset
        ' The offset table is read from the same fixed position where SaveSession wrote it.
        For index = 1 To RecordCount
            positions(index) = reader.ReadInt32()
        Next

        ' A file written by SaveSession always has its records block at byte 64.
        If positions(1) <> ExpectedMarker Then
            Return False
        End If

        ' With two blocks, this checks only that the records offset is below the entries offset.
        ' For example, 64 < 900 passes, while an entries offset of 64 or less fails.
        For index = 1 To 1
            If positions(index) >= positions(index + 1) Then
                Return False
            End If
        Next

        ' The entries offset must point inside the file. With a file length of 900, an offset of
        ' 900 is rejected.
        If positions(2) >= stream.Length Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Loads the session saved by SaveSession.
    ''' </summary>
    ''' <param name="success">Returns if loading finished successfully.</param>
    ''' <remarks></remarks>
    Friend Sub LoadSession(ByRef success As Boolean)
        Dim stream As FileStream
        Dim reader As BinaryReader
        Dim message As String
        Dim positions(2) As Integer
        On Error GoTo ErrorHandler
        Dim sessionPath As String = LabelPainter.GetDataPath(FormHolder.SessionFileName)
        Dim style As MsgBoxStyle
        Dim markerPath As String = LabelPainter.GetDataPath(TimerSettings.MarkerFileName)

        ' A missing session file with no marker goes to NoSession. A missing file while the marker
        ' exists goes to LoadFailed. Both end with success False and show no message.
        If Not File.Exists(sessionPath) Then
            If Not File.Exists(markerPath) Then
                GoTo NoSession
            End If
            GoTo LoadFailed
        End If

        ' Opened with FileShare.Read, so other readers may open the file while it loads but
        ' writers may not.
        stream = New FileStream(sessionPath, FileMode.Open, FileAccess.Read, FileShare.Read)
        reader = New BinaryReader(stream)

        If Not ReadPositions(stream, reader, positions) Then
            GoTo BadFile
        End If

        ' Each block is reached by seeking to its stored offset, not by reading on from the
        ' previous block.
        stream.Position = positions(1)
        ReadRecords(reader)

        stream.Position = positions(2)
        ReadEntries(reader)

        reader.Close()
        stream.Close()

        success = True
        Exit Sub

NoSession:
        success = False
        Exit Sub

LoadFailed:
        success = False
        Exit Sub

' A file rejected by ReadPositions gets a message built from ExportPath with a final argument of
' False. The read-error path uses BackupPath with True. Both continue to LoadFailed.
BadFile:
        MediaTools.CloseReader(stream, reader)
        message = BoardRoutines.FillTemplate(ExportPath, sessionPath, SourcePath, CachePath, False)
        style = MsgBoxStyle.Exclamation
        MsgBox(message, style)
        GoTo LoadFailed

ReadError:
        On Error Resume Next
        MediaTools.CloseReader(stream, reader)
        message = BoardRoutines.FillTemplate(BackupPath, sessionPath, SourcePath, CachePath, True)
        style = MsgBoxStyle.Exclamation
        MsgBox(message, style)
        GoTo LoadFailed

ErrorHandler:
        LineBuffer.Report()
        ' Clears the error and continues at ReadError, where On Error Resume Next keeps cleanup
        ' failures from re-entering this handler.
        Resume ReadError
    End Sub

End Class
