Imports System.IO

' The last-session file (SessionStore), the program paths TeacherPlayerState.InitializePaths sets,
' and the holders whose columns the session and the history of recent files share.

Friend Module PathSettings
    ''' <summary>
    ''' The directory separator every program path is joined with.
    ''' </summary>
    Friend Separator As String
    Friend PathsChecked As Boolean
    Friend SelectedIndex As Integer
End Module

Friend Module HelpPaths
    Friend HelpFolder As String
    Friend CurrentTopic As String
End Module

Friend Module ImagePaths
    Friend ImagesFolder As String
End Module

Friend Module LanguagePaths
    Friend LanguagesFolder As String
    Friend LanguageSet As Boolean
End Module

Friend Module SessionPaths
    Friend DataFolder As String
    Friend LastTitle As String
End Module

Friend Module ActivePaths
    Friend CurrentDataFolder As String
    Friend FolderExists As Boolean
    Friend RefreshCount As Integer
    Friend SelectedIndex As Integer
End Module

Friend Module SignalFiles
    Friend SignalFile1 As String
    Friend SignalFound As Boolean
    Friend Bounds As Rectangle
End Module

Friend Module FormHolder
    Friend SettingsDialog As SettingsForm
    Friend SessionFileName As String
    Friend MenuCaption32 As String
    Friend Badge() As Byte
End Module

Friend Module TimerSettings
    Friend ConfirmForm As ConfirmDialog
    ''' <summary>
    ''' Name of the one-byte file that marks a saved session.
    ''' </summary>
    Friend MarkerFileName As String
    ''' <summary>
    ''' The unscaled RangeStart.Value, kept while the speed factor is applied.
    ''' </summary>
    Friend Interval As Integer
    Friend ShiftX As Integer
    Friend PlayAfterRecording As Boolean
    Friend PlaybackActive As Boolean
    Friend IsRunning As Boolean
End Module

Friend Module PageCounters
    ''' <summary>
    ''' The last-session store, once the program has created it.
    ''' </summary>
    Friend SessionData As SessionStore
    Friend PageBitmap As Bitmap
    Friend IsNewFile As Boolean
    Friend IsCounting As Boolean
    Friend PagesSeen() As Integer
    Friend Resets As Integer
    Friend Total As Integer
    Friend DisposeCount As Integer
    Friend TagCount As Integer
End Module

Friend Module SaveManager
    Friend Sub Save()
        Dim saved As Boolean
        If PageCounters.SessionData IsNot Nothing Then
            PageCounters.SessionData.SaveSession(saved)
        End If
    End Sub
End Module

' The eight recent files: one column per holder, indices 1 to 8, moved together by
' HistoryModule.AddToHistory and saved as the records block of the session.

Friend Module SizeColumns
    Friend Widths(8) As Integer
    Friend Heights(8) As Integer
    Friend Width As Integer
    Friend SizeHeader As String
    Friend SizeText As String
    Friend SingleSpecialText As String
    Friend PlainBackColor As Color
    Friend DefaultForeColor As Color
    Friend EndStage As Integer
    Friend SizesChecked As Boolean
    Friend Index As Integer
    Friend FormatTimeCalls As Integer
    Friend LastTotal As Integer
    Friend Total As Integer
    Friend CallCount As Integer
    Friend LoadCount As Integer
End Module

Friend Module NoteColumns
    Friend Notes(8) As String
    Friend NoteText As String
    Friend SingleText As String
    Friend FirstVisibleRow As Integer
    Friend BestStreak() As Short
    Friend Bounds As Rectangle
    Friend Count As Integer
    Friend RefreshCount As Integer
    Friend SelectionCalls As Integer
    Friend FillCalls As Integer
    Friend Offset As Integer
    Friend InitCount As Integer
    Friend Moves As Integer
End Module

Friend Module TimeColumns
    Friend Structure LineCells
        Friend FirstCell As Integer
        Friend LastCell As Integer
    End Structure

    Friend Structure TrackEntry
        Friend StartPosition As Integer
        Friend Offset As Integer
    End Structure

    Friend Structure TextTable
        Friend Texts() As String
    End Structure

    Friend Durations(8) As Integer
    Friend Lines() As LineCells
    Friend Entries() As TrackEntry
    Friend Tables() As TextTable
    Friend Records() As ResourceTables.EntryRecord
    Friend TimeLabel As String
    Friend CurrentTime As Integer
    Friend CurrentValue As Integer
    Friend CurrentKind As Integer
    Friend Mode As Integer
    Friend SelectedIndex As Integer
    Friend Start As Integer
    Friend Height As Integer
    Friend RowHeight As Integer
    Friend Index As Integer
End Module

Friend Module ResourceTables
    Friend Structure EntryRecord
        Friend Position As Integer
        Friend Line As Integer
        Friend TabNumber As Integer
        Friend FirstLine As Integer
        Friend LastLine As Integer
        Friend ItemCount As Integer
    End Structure

    Friend Structure PageEntry
        Friend Color As Color
    End Structure

    Friend Structure RecordSpan
        Friend Offset As Integer
        Friend LineIndex As Integer
    End Structure

    ''' <summary>
    ''' The picture of each recent file.
    ''' </summary>
    Friend RecentPictures(8) As Bitmap
    ''' <summary>
    ''' One record per page, sized with the page arrays (RegionLayout.GrowPageArrays).
    ''' </summary>
    Friend Entries() As EntryRecord
    Friend Pages() As PageEntry
    Friend Records() As RecordSpan
    Friend Offsets() As Long
    Friend Text1 As String
    Friend Text2 As String
    Friend Text3 As String
    Friend Text4 As String
    Friend Usage As Single
    Friend Progress As Single
End Module

' The entries block of the session, indices 1 to the count written before them.

Friend Module EntryPaths
    Friend Paths() As String
End Module

Friend Module EntryTitles
    Friend Titles() As String
End Module

Friend Module EntryComments
    Friend Comments() As String
End Module

Friend Module EntryNumbers
    Friend Numbers() As Integer
End Module

Friend Module EntryFlags
    Friend Flags() As Integer
End Module

Friend Module EntryLinks
    Friend Links() As String
End Module

Friend Module EntrySounds
    Friend Sounds() As String
End Module

Friend Module EntryPictures
    Friend Pictures() As Bitmap
End Module

Friend Module SessionEntries
    ''' <summary>
    ''' Room for entries 1 to count in the twelve entry columns; the old entries are dropped.
    ''' </summary>
    Friend Sub Allocate(ByVal count As Integer)
        ReDim EntryPaths.Paths(count)
        ReDim EntryTitles.Titles(count)
        ReDim EntryComments.Comments(count)
        ReDim EntryNumbers.Numbers(count)
        ReDim FrameIndex.Names(count)
        ReDim EntryFlags.Flags(count)
        ReDim ElapsedSeconds.Values(count)
        ReDim DisplayConfig.Modes(count)
        ReDim ColorDefaults.Colors(count)
        ReDim EntryLinks.Links(count)
        ReDim EntrySounds.Sounds(count)
        ReDim EntryPictures.Pictures(count)
    End Sub
End Module

Friend Module FixedTextReader
    ''' <summary>
    ''' Reads a field of size bytes written by MediaTools.WriteString: an Int32 length, then the
    ''' ASCII bytes. A length that does not fit the field gives "".
    ''' </summary>
    Friend Sub ReadText(ByVal reader As BinaryReader, ByVal size As Integer, ByRef text As String)
        Dim length As Integer = reader.ReadInt32()
        Dim bytes() As Byte = reader.ReadBytes(size - 4)
        If length < 0 OrElse length > bytes.Length Then
            text = ""
        Else
            text = System.Text.Encoding.ASCII.GetString(bytes, 0, length)
        End If
    End Sub
End Module

Friend Module BitmapReader
    ''' <summary>
    ''' Reads a picture written by PlayerRoutines.WriteBitmap: width (0 for none), height, byte
    ''' count, then the rows of 3 bytes per pixel.
    ''' </summary>
    Friend Sub ReadBitmap(ByVal reader As BinaryReader, ByRef picture As Bitmap)
        Dim width As Integer = reader.ReadInt32()
        If width = 0 Then
            picture = Nothing
            Exit Sub
        End If
        Dim height As Integer = reader.ReadInt32()
        Dim bytes() As Byte = reader.ReadBytes(reader.ReadInt32())
        picture = New Bitmap(width, height, Imaging.PixelFormat.Format24bppRgb)
        Dim bitmapData As Imaging.BitmapData = picture.LockBits(New Rectangle(0, 0, width, height), Imaging.ImageLockMode.WriteOnly, picture.PixelFormat)
        System.Runtime.InteropServices.Marshal.Copy(bytes, 0, bitmapData.Scan0, Math.Min(bytes.Length, bitmapData.Stride * height))
        picture.UnlockBits(bitmapData)
    End Sub
End Module

Friend Module TextFormatter
    ''' <summary>
    ''' The template with value in place of its HHH1 mark, as BoardRoutines.FillTemplate does for
    ''' three values.
    ''' </summary>
    Friend Function FormatMessage(ByVal template As String, ByVal value As String, ByVal appendFooter As Boolean) As String
        Return BoardRoutines.FillTemplate(template, value, "", "", appendFooter)
    End Function

    Friend Sub FormatText(ByVal id As Integer, ByVal source As String, ByRef text As String)
        text = source
    End Sub

    ''' <summary>
    ''' Grows the entry arrays to entryCount and the line arrays to lineCount, keeping their
    ''' contents; arrays already large enough are left as they are.
    ''' </summary>
    Friend Sub EnsureCapacity(ByVal entryCount As Integer, ByVal lineCount As Integer)
        If GameBoard.EntryZones Is Nothing OrElse UBound(GameBoard.EntryZones) < entryCount Then
            ReDim Preserve GameBoard.EntryZones(entryCount)
            ReDim Preserve GameBoard.EntryItems(entryCount)
            ReDim Preserve GameBoard.EntryKinds(entryCount)
            ReDim Preserve GameBoard.EntryRegions(entryCount)
            ReDim Preserve GameBoard.EntryRtf(entryCount)
            ReDim Preserve GameBoard.EntryLinks(entryCount)
            ReDim Preserve GameBoard.EntryX(entryCount)
            ReDim Preserve GameBoard.EntryY(entryCount)
            ReDim Preserve GameBoard.EntryTexts(entryCount)
            ReDim Preserve GameBoard.EntryFirstLine(entryCount)
            ReDim Preserve GameBoard.EntryLastLine(entryCount)
        End If
        If GameBoard.LineTexts Is Nothing OrElse UBound(GameBoard.LineTexts) < lineCount Then
            ReDim Preserve GameBoard.LineTexts(lineCount)
            ReDim Preserve GameBoard.LineStyles(lineCount)
            ReDim Preserve GameBoard.LineBounds(lineCount)
        End If
    End Sub

    ''' <summary>
    ''' Reads a byte range of a file. Without firstFlag the range is length bytes at offset (a
    ''' whole plain file). With it the range is the signed entry at position of a container:
    ''' location is its kind; its header (headerSize bytes) is passed over, its data (dataLength
    ''' bytes and headerBlocks of padding) is taken, and its streamCount raw bytes with secondFlag.
    ''' Mode 1 writes the bytes to a new temp file and gives its path; mode 2 gives the bytes as
    ''' text. Errors go to the caller's handler.
    ''' </summary>
    Friend Sub ProcessDataFromByteRange(ByVal stream As Stream, ByVal reader As BinaryReader, ByVal firstFlag As Boolean, ByVal secondFlag As Boolean, ByVal offset As Long, ByVal length As Integer, ByVal position As Long, ByVal location As Integer, ByVal headerSize As Integer, ByVal dataLength As Integer, ByVal headerBlocks As Integer, ByVal streamCount As Integer, ByVal mode As Integer, ByRef success As Boolean, ByRef text As String)
        Dim bytes() As Byte
        success = False
        text = ""
        If firstFlag Then
            Dim entry As Stream = New MemoryStream()
            CoreRoutines.ExtractPackage(CType(stream, FileStream), 0, 1, If(secondFlag, 1, 0), -1, location, position, headerSize, dataLength, streamCount, 0, CShort(headerBlocks), entry)
            bytes = CType(entry, MemoryStream).ToArray()
            entry.Close()
        Else
            stream.Position = offset
            bytes = reader.ReadBytes(length)
            If bytes.Length <> length Then
                Err.Raise(3003)
            End If
        End If
        If mode = 1 Then
            text = Path.GetTempFileName()
            File.WriteAllBytes(text, bytes)
        Else
            text = System.Text.Encoding.Default.GetString(bytes)
        End If
        success = True
    End Sub
End Module
