''' <summary>
''' The sectioned container of named programs (ProgramFileHelpers.LoadProgramFile).
''' </summary>
Public Class ContainerTests

    Private Shared Sub WriteProgram(ByVal w As BinaryWriter, ByVal position As Long, ByVal length As Integer)
        w.Write(position) : w.Write(11) : w.Write(16) : w.Write(length) : w.Write(CShort(3)) : w.Write(CShort(0))
    End Sub

    ''' <summary>
    ''' Empties the section tables and the program catalogue that a test loaded or set.
    ''' </summary>
    Private Shared Sub ClearSectionTables()
        PageState.SectionOffsets = Nothing
        GameBoard.SectionSizes = Nothing
        SectionKeys.Lengths = Nothing
        SectionFlags.Values = Nothing
        SectionIndex.Offsets = Nothing
        ProgramNames.SortedNames = Nothing
        ScreenLayout.ProgramLengths = Nothing
    End Sub

    <Fact>
    Public Sub ProgramIsFoundByName()
        Try
            FileSections.LoadSection(RecordReaderTests.Reader(Sub(w)
                w.Write(CShort(9))
                For i As Integer = 1 To 9
                    w.Write(1000L * i) : w.Write(100) : w.Write(0) : w.Write(CShort(4))
                Next
                w.Write(CShort(2)) : w.Write(0) : w.Write(30)
            End Sub), 1, 0)
            Assert.Equal(3000L, PageState.SectionOffsets(3))
            Dim offset As Integer
            SectionIndex.GetSectionOffset(2, offset)
            Assert.Equal(30, offset)
            ' Catalogue 2 of section 3 starts at byte 30, after catalogue 1.
            FileSections.LoadSection(RecordReaderTests.Reader(Sub(w)
                w.Write(New Byte(29) {})
                w.Write(3)
                CanvasTools.WriteUnicodeString(w, "Animali")
                CanvasTools.WriteUnicodeString(w, "Colori")
                CanvasTools.WriteUnicodeString(w, "Verbi")
            End Sub), 3, offset)
            Dim found As Boolean
            Dim index As Integer
            MediaUtilities.FindSortedIndex(ProgramNames.SortedNames, "colori", found, index)
            Assert.True(found)
            Assert.Equal(2, index)
            FileSections.LoadSection(RecordReaderTests.Reader(Sub(w)
                w.Write(CShort(1)) : WriteProgram(w, 500, 7)
                w.Write(CShort(2)) : WriteProgram(w, 800, 40) : WriteProgram(w, 900, 60)
                w.Write(CShort(1)) : WriteProgram(w, 990, 5)
            End Sub), 9, index)
            Dim start As Long
            Dim location, headerSize As Integer
            ProgramIndex.GetProgramLocation(2, start, location, headerSize)
            Assert.Equal(900L, start)
            Assert.Equal(11, location)
            Assert.Equal(16, headerSize)
            Assert.Equal(60, ScreenLayout.ProgramLengths(2))
            Assert.Equal(3, RefreshOverlay.HeaderBlocks(2))
            ' A name that is not in the catalogue is not found.
            MediaUtilities.FindSortedIndex(ProgramNames.SortedNames, "Numeri", found, index)
            Assert.False(found)
        Finally
            ClearSectionTables()
        End Try
    End Sub

    <Fact>
    Public Sub RefusedSectionLoadsNoProgram()
        Dim path As String = System.IO.Path.GetTempFileName()
        File.WriteAllBytes(path, New Byte(400) {})
        Try
            PageState.SectionOffsets = New Long() {0, 0}
            GameBoard.SectionSizes = New Integer() {0, 200}
            SectionKeys.Lengths = New Integer() {0, 0}
            SectionFlags.Values = New Short() {0, 0}
            Dim success As Boolean = True
            Dim message As String = "x"
            ProgramFileHelpers.LoadProgramFile(path, 1, "Colori", 1, success, message)
            Assert.False(success)
            Assert.Equal("", message)
        Finally
            File.Delete(path)
            ClearSectionTables()
        End Try
    End Sub

End Class
