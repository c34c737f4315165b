' Loads one named program's data from a file made of sections, and holds small helpers for the
' editor, drawing, printing, text storage and cleanup. LoadProgramFile opens the file for shared
' reading and reads three sections in turn. It finds the program by name in a sorted list, gets
' its location, and hands the byte range to TextFormatter.ProcessDataFromByteRange. Every failure
' path funnels into one exit that clears the busy state. The error path also releases buffers,
' readers and the settings cache through ClearSettingsCache.
Option Strict Off
Option Explicit On
Module ProgramFileHelpers
    ''' <summary>
    ''' Does nothing when no key cache exists; otherwise empties the cache and drops the reference,
    ''' leaving CachedKeys Nothing.
    ''' </summary>
    Friend Sub ClearSettingsCache()
        If Not CryptoSettings.CachedKeys Is Nothing Then
            CryptoSettings.CachedKeys.Clear()
            CryptoSettings.CachedKeys = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Region.Union changes the region in place, so the caller's Region object grows to cover area.
    ''' </summary>
    Friend Sub AddRectToRegion(ByRef targetRegion As System.Drawing.Region, ByRef area As System.Drawing.Rectangle)
        targetRegion.Union(area)
        targetRegion.Union(area)
    End Sub

    ''' <summary>
    ''' Clears the editor's entries and sets SelectedIndex to -1, which is outside any valid index.
    ''' </summary>
    Friend Sub ResetEditor()
        FormInstances.EntryEditor.ResetEntries()
        GameBoard.SelectedIndex = -1
    End Sub

    ''' <summary>
    ''' success and message are outputs. On the normal path both come from ProcessDataFromByteRange;
    ''' every failure path returns success False and an empty message.
    ''' </summary>
    Friend Sub LoadProgramFile(ByVal filePath As String, ByVal sectionId As Integer, ByVal programName As String, ByVal programIdx As Integer, ByRef success As Boolean, ByRef message As String)

        Dim sectionReader As System.IO.BinaryReader
        Dim location As Integer
        Dim found As Boolean
        Dim sectionData As System.IO.MemoryStream
        Dim nameIndex, headerSize, firstSection, sectionOffset As Integer
        Dim startPosition As Long
        Dim reader As System.IO.BinaryReader
        Dim fileStream As System.IO.FileStream
        Dim index As Integer
        ' Any runtime error jumps to ErrorHandler, which reports it and then resumes into CleanUp.
        On Error GoTo ErrorHandler
        fileStream = New System.IO.FileStream(filePath, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.Read)
        reader = New System.IO.BinaryReader(fileStream)
        ' firstSection is never assigned before this call, so section 1 is read with a value of 0.
        FileSections.ReadSection(fileStream, 1, firstSection, sectionData, sectionReader)
        SectionIndex.GetSectionOffset(sectionId, sectionOffset)
        FileSections.ReadSection(fileStream, 3, sectionOffset, sectionData, sectionReader)
        ' Sets found and nameIndex for programName within SortedNames; a miss closes the file and
        ' fails before section 9 is read.
        MediaUtilities.FindSortedIndex(ProgramNames.SortedNames, programName, found, nameIndex)
        If found Then
        Else
            GoTo CloseAndFail
        End If

        FileSections.ReadSection(fileStream, 9, nameIndex, sectionData, sectionReader)
        ' A program whose stored length is zero or less has no data, so the call fails before
        ' locating it.
        If Not found OrElse ScreenLayout.ProgramLengths(programIdx) <= 0 Then
            GoTo CloseAndFail
        End If
        index = programIdx
        ' Fills startPosition, location and headerSize for this program. The processing call uses
        ' them together with the program's length, header blocks and stream count.
        ProgramIndex.GetProgramLocation(index, startPosition, location, headerSize)
        TextFormatter.ProcessDataFromByteRange(fileStream, reader, True, True, 0, 0, startPosition, location, headerSize, ScreenLayout.ProgramLengths(index), RefreshOverlay.HeaderBlocks(index), RangeEnd.StreamCounts(index), 2, success, message)
        ' The reader is closed before its underlying stream; ClearBusy then runs, as on every
        ' other exit.
        reader.Close()
        reader = Nothing
        fileStream.Close()
        fileStream = Nothing
        FileStatus.ClearBusy()
        success = success
        message = message
        Exit Sub

' Common exit for every failure: clears the busy state and reports failure with an empty message.
ReturnFailure:
        FileStatus.ClearBusy()
        success = False
        message = ""
        Exit Sub

CloseAndFail:
        MediaTools.CloseReader(fileStream, reader)
        GoTo ReturnFailure

' Reached only through ErrorHandler. On Error Resume Next lets each release step run even if an
' earlier one raises, for example when an object was never opened.
CleanUp:
        On Error Resume Next
        MediaTools.CloseReader(fileStream, reader)
        GameRoutines.ReleaseBuffers()
        ClearSettingsCache()
        ReaderHelpers.CloseReader(sectionReader)
        ShadingHelpers.CloseStream(sectionData)
        GoTo ReturnFailure

ErrorHandler:
        LineBuffer.Report()
        Resume CleanUp
    End Sub

    ''' <summary>
    ''' Starts from the color table's fill color. That color is adjusted per cell only when the
    ''' default color is off and custom colors and shading are both on; the region is then filled.
    ''' </summary>
    Friend Sub PaintCell(ByVal cellIndex As Integer, ByVal colorIndex As Integer, ByVal cellRegion As System.Drawing.Region)
        Dim fillColor As System.Drawing.Color
        fillColor = ColorTable.Entries(colorIndex).FillColor
        If Not RegionPainter.UseDefaultColor AndAlso ThemeSettings.CustomColorsEnabled AndAlso DisplayOptions.ShadingEnabled Then
            Call ColorAdjuster.AdjustColor(cellIndex, colorIndex, fillColor)
        End If
        Call CanvasHelpers.FillRegionWithColor(fillColor, cellRegion)
    End Sub

    ''' <summary>
    ''' Draws the text, disposes the brush, then measures the same text in the same layout size and
    ''' format. This returns the used height and how many characters fit.
    ''' </summary>
    Friend Sub DrawText(ByVal text As String, ByVal textFont As System.Drawing.Font, ByVal textColor As System.Drawing.Color, ByVal layoutRect As System.Drawing.RectangleF, ByVal format As System.Drawing.StringFormat, ByRef textHeight As Single, ByRef charactersFitted As Integer)
        Dim linesFilled As Integer
        Dim textBrush As New System.Drawing.SolidBrush(textColor)

        PageRegionPrinter.DrawTextBlock(GameBoard.BoardGraphics, text, textFont, textBrush, layoutRect, format)
        textBrush.Dispose()
        textBrush = Nothing
        textHeight = GameBoard.BoardGraphics.MeasureString(text, textFont, layoutRect.Size, format, charactersFitted, linesFilled).Height
    End Sub

    ''' <summary>
    ''' EntryOrder maps the display position to a text index in the current table. The text goes to
    ''' PlayerForm.OnKeyPress with code 3, then into the current entry box with the caret placed at
    ''' its end.
    ''' </summary>
    Friend Sub ShowEntryText(ByVal entryIndex As Integer)
        Dim entryText As String
        Dim textIndex As Integer = GameBoard.EntryOrder(entryIndex)
        entryText = TimeColumns.Tables(GameBoard.CurrentTable).Texts(textIndex)
        FormRegistry.PlayerForm.OnKeyPress(3, entryText)
        With FormInstances.EntryEditor.EntryBoxes(GameBoard.CurrentBox)
            .Text = entryText
            .SelectionLength = 0
            .SelectionStart = .TextLength
        End With
        FormInstances.EntryEditor.RefreshEntries()
    End Sub

    ''' <summary>
    ''' Each cached graphics object is disposed and set to Nothing, and absent ones are skipped, so
    ''' a repeated call does nothing further.
    ''' </summary>
    Friend Sub DisposeGraphics()
        If ImageCache.BackBuffer IsNot Nothing Then
            ImageCache.BackBuffer.Dispose()
            ImageCache.BackBuffer = Nothing
        End If
        If BrushCache.FillBrush IsNot Nothing Then
            BrushCache.FillBrush.Dispose()
            BrushCache.FillBrush = Nothing
        End If
        If PageCounters.PageBitmap IsNot Nothing Then
            PageCounters.PageBitmap.Dispose()
            PageCounters.PageBitmap = Nothing
        End If
        If PenCache.BorderPen IsNot Nothing Then
            PenCache.BorderPen.Dispose()
            PenCache.BorderPen = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Deletes the text before record RecordCount's Offset, then rebases the offsets. Lines and
    ''' records up to that point become 0, and later ones shift down. For example, with removeLength
    ''' 120, an offset of 300 becomes 180.
    ''' </summary>
    Friend Sub RemoveLeadingText(ByVal textBox As System.Windows.Forms.RichTextBox)
        Dim removeLength As Integer
        removeLength = ResourceTables.Records(LookupTables.RecordCount).Offset
        textBox.SelectionLength = 0
        textBox.SelectionStart = 0
        textBox.SelectionLength = removeLength
        textBox.SelectedText = ""

        Dim i As Integer
        Dim lastIndex As Integer = ResourceTables.Records(LookupTables.RecordCount).LineIndex
        For i = 1 To lastIndex
            LineTable.Lines(i).Offset = 0
        Next
        For i = lastIndex + 1 To LineCounts.LineCount
            LineTable.Lines(i).Offset = LineTable.Lines(i).Offset - removeLength
        Next

        lastIndex = LookupTables.RecordCount
        For i = 1 To lastIndex
            ResourceTables.Records(i).Offset = 0
        Next
        For i = lastIndex + 1 To RecordTotals.RecordTotal
            ResourceTables.Records(i).Offset = ResourceTables.Records(i).Offset - removeLength
        Next
    End Sub

    Friend Sub RequestPrint()
        PrintSetup.Prepare()
        ' With no installed printer, a message is shown and MenuRequested is left unchanged.
        If System.Drawing.Printing.PrinterSettings.InstalledPrinters.Count < 1 Then
            MsgBox(DrawOptions.Messages.GetText(ExportOptions.ExportName, False), MsgBoxStyle.Exclamation)
            Exit Sub
        End If
        LayerTable.MenuRequested = True
    End Sub

    ''' <summary>
    ''' Reads an Int32 length prefix through BitConverter, then that many bytes decoded as ASCII. A
    ''' zero length gives an empty string without reading more. A short read at either step raises
    ''' error 3003; for example, a prefix of 5 followed by only 3 bytes raises it.
    ''' </summary>
    Friend Sub ReadString(ByVal reader As System.IO.BinaryReader, ByRef value As String)
        Dim buffer() As Byte
        buffer = reader.ReadBytes(4)
        If buffer.Length <> 4 Then
            Err.Raise(3003)
        End If
        Dim length As Integer = System.BitConverter.ToInt32(buffer, 0)
        If length = 0 Then
            value = ""
            Exit Sub
        End If
        buffer = reader.ReadBytes(length)
        If buffer.Length <> length Then
            Err.Raise(3003)
        End If
        value = New String(New System.Text.ASCIIEncoding().GetChars(buffer))
    End Sub

    ''' <summary>
    ''' Forwards its inputs to ArchiveReader.ReadEntry along with fixed constant arguments;
    ''' resultStream receives whatever that call produces.
    ''' </summary>
    Friend Sub GetDIBFromFile(ByVal sourceStream As System.IO.FileStream, ByVal startPosition As Long, ByVal count As Integer, ByVal totalRead As Integer, ByVal headerBlocks As Short, ByRef resultStream As System.IO.MemoryStream)
        '*************************************************************************************
        ' Procedure:              GetDIBFromFile
        '
        ' Description:            get the device independent bitmap data from file
        '*************************************************************************************
        ArchiveReader.ReadEntry(sourceStream, 0, 1, 1, -1, 10, startPosition, 0, count, totalRead, 0, headerBlocks, resultStream)

    End Sub

    ''' <summary>
    ''' ReDim without Preserve discards the old flags. Both arrays are rebuilt with indices 0 to
    ''' upperBound, all False.
    ''' </summary>
    Friend Sub ResizeCellFlags(ByVal upperBound As Integer)
        ReDim GameBoard.CellUsed(upperBound)
        ReDim GameBoard.CellMarked(upperBound)
    End Sub

End Module
