''' <summary>
''' The last session (SessionStore), the program's paths and the reset at the close
''' (TeacherPlayerState), and the history of recent files (HistoryModule). The per-user data
''' folder is pointed at a temporary folder of the test's own.
''' </summary>
Public Class SessionTests

    Private Shared ReadOnly UserConfigFolder As String = Environment.GetEnvironmentVariable("XDG_CONFIG_HOME")

    ''' <summary>
    ''' A new empty folder under the temporary folder, made the per-user data folder; the paths are
    ''' then set as the start sets them.
    ''' </summary>
    Friend Shared Function UseTemporaryFolders() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(folder)
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", folder)
        StartUp.ProgramState = New TeacherPlayerState()
        StartUp.ProgramState.InitializePaths()
        Return folder
    End Function

    Friend Shared Sub RemoveTemporaryFolders(ByVal folder As String)
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", UserConfigFolder)
        StartUp.ProgramState = Nothing
        PageCounters.SessionData = Nothing
        RegionPainter.SessionWindow = Nothing
        For Each file As String In Directory.GetFiles(folder, "*", SearchOption.AllDirectories)
            System.IO.File.SetAttributes(file, FileAttributes.Normal)
        Next
        Directory.Delete(folder, True)
    End Sub

    Private Shared Function SessionFile() As String
        Return Path.Combine(SessionPaths.DataFolder, FormHolder.SessionFileName)
    End Function

    <Fact>
    Public Sub PathsLieUnderTheSpecialFolders()
        Dim folder As String = UseTemporaryFolders()
        Try
            Dim separator As String = Path.DirectorySeparatorChar.ToString()
            Assert.StartsWith(folder & separator, SessionPaths.DataFolder)
            Assert.EndsWith(separator & "Last Session Data Files", SessionPaths.DataFolder)
            Assert.Equal(SessionPaths.DataFolder, ActivePaths.CurrentDataFolder)
            Assert.StartsWith(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles) & separator, CallCounter.ProgramFolder)
            Assert.StartsWith(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & separator, ScreenLayout.BookmarksFolder)
            Assert.Equal({"Audio", "Help", "Images", "Languages"}, {LineCounters.AudioFolder, HelpPaths.HelpFolder, ImagePaths.ImagesFolder, LanguagePaths.LanguagesFolder})
            Assert.Equal(Path.Combine(SessionPaths.DataFolder, FormHolder.SessionFileName), LabelPainter.GetDataPath(FormHolder.SessionFileName))

            ' The start's refresh makes the data folder; the reload finds no session there.
            StartUp.CreateSessionStore()
            SessionFlags.LastSessionFound = True
            StartUp.ProgramState.AdvanceAndRefresh()
            Assert.True(Directory.Exists(SessionPaths.DataFolder))
            Assert.True(FolderFlags.FolderCreated)
            Assert.False(SessionFlags.LastSessionFound)
        Finally
            RemoveTemporaryFolders(folder)
        End Try
    End Sub

    <Fact>
    Public Sub GlobalsStartFromTheirDefaults()
        Dim state As New TeacherPlayerState()
        ListState.RowHeight = 0
        ArrayStore.ScrollDuration = 0
        ScrollSettings.Position = 3
        SelectionRange.StartIndex = 3
        RegionPainter.HomePageEnabled = False
        state.InitializeDisplayFlags()
        state.InitializeLayoutDefaults()
        state.InitializeArrays()
        Assert.Equal(17, ListState.RowHeight)
        Assert.Equal(1500, ArrayStore.ScrollDuration)
        Assert.Equal(-1, ScrollSettings.Position)
        Assert.Equal(Integer.MinValue, SelectionRange.StartIndex)
        Assert.True(RegionPainter.HomePageEnabled)
    End Sub

    <Fact>
    Public Sub SavedSessionLoadsBack()
        Dim folder As String = UseTemporaryFolders()
        Dim paths() As String = CType(PathColumns.Paths.Clone(), String())
        Dim heights() As Integer = CType(SizeColumns.Heights.Clone(), Integer())
        Try
            RefreshHelper.Refresh()
            StartUp.CreateSessionStore()
            Assert.Same(PageCounters.SessionData, RegionPainter.SessionWindow)
            For index As Integer = 1 To 8
                PathColumns.Paths(index) = "lesson" & index & ".dat"
                SizeColumns.Heights(index) = 200 + index
                ResourceTables.RecentPictures(index) = Nothing
            Next
            ResourceTables.RecentPictures(2) = New Bitmap(3, 2)
            ResourceTables.RecentPictures(2).SetPixel(1, 1, Color.Red)
            SessionEntries.Allocate(4)
            EntryPaths.Paths(1) = "first"
            EntryPaths.Paths(2) = "second"
            EntryNumbers.Numbers(2) = 42

            ' The second save replaces the read-only file of the first.
            Dim saved As Boolean
            PageCounters.SessionData.SaveSession(saved)
            PageCounters.SessionData.SaveSession(saved)
            Assert.True(saved)
            Assert.True((System.IO.File.GetAttributes(SessionFile()) And FileAttributes.ReadOnly) <> 0)
            Assert.Equal(1L, New FileInfo(LabelPainter.GetDataPath(TimerSettings.MarkerFileName)).Length)
            Using reader As New BinaryReader(System.IO.File.OpenRead(SessionFile()))
                reader.BaseStream.Position = 56
                Assert.Equal(64, reader.ReadInt32())
            End Using

            For index As Integer = 1 To 8
                PathColumns.Paths(index) = Nothing
                SizeColumns.Heights(index) = 0
            Next
            ResourceTables.RecentPictures(2) = Nothing
            SessionEntries.Allocate(0)
            ReloadHelper.Reload()
            Assert.True(SessionFlags.LastSessionFound)
            Assert.Equal("lesson8.dat", PathColumns.Paths(8))
            Assert.Equal(205, SizeColumns.Heights(5))
            Assert.Equal(Color.Red.ToArgb(), ResourceTables.RecentPictures(2).GetPixel(1, 1).ToArgb())
            Assert.Null(ResourceTables.RecentPictures(3))
            Assert.Equal(2, UBound(EntryPaths.Paths))
            Assert.Equal("second", EntryPaths.Paths(2))
            Assert.Equal(42, EntryNumbers.Numbers(2))
        Finally
            PathColumns.Paths = paths
            SizeColumns.Heights = heights
            SessionEntries.Allocate(0)
            For index As Integer = 1 To 8
                ResourceTables.RecentPictures(index) = Nothing
            Next
            RemoveTemporaryFolders(folder)
        End Try
    End Sub

    ''' <summary>
    ''' Writes a file of the session layout: a 56-byte header field, then the two positions.
    ''' </summary>
    Private Shared Function CheckFile(ByVal header As String, ByVal first As Integer, ByVal second As Integer) As Boolean
        Dim filePath As String = Path.GetTempFileName()
        Try
            Using writer As New BinaryWriter(System.IO.File.Create(filePath))
                MediaTools.WriteString(writer, header)
                writer.BaseStream.Position = 56
                writer.Write(first)
                writer.Write(second)
                writer.Write(New Byte(99) {})
            End Using
            Dim positions(2) As Integer
            Using stream As New FileStream(filePath, FileMode.Open, FileAccess.Read)
                Using reader As New BinaryReader(stream)
                    Return New SessionStore().ReadPositions(stream, reader, positions)
                End Using
            End Using
        Finally
            System.IO.File.Delete(filePath)
        End Try
    End Function

    <Fact>
    Public Sub SessionFileChecks()
        Assert.True(CheckFile(SessionAudioSettings.Session2bRoot, 64, 100))
        Assert.False(CheckFile(TeacherPlayerSettings.Session1Root, 64, 100))
        Assert.False(CheckFile(SessionAudioSettings.Session2bRoot, 68, 100))
        Assert.False(CheckFile(SessionAudioSettings.Session2bRoot, 64, 64))
        Assert.False(CheckFile(SessionAudioSettings.Session2bRoot, 64, 172))

        ' No session file: False and no message, with the marker or without it.
        Dim folder As String = UseTemporaryFolders()
        Try
            RefreshHelper.Refresh()
            Dim loaded As Boolean = True
            Call New SessionStore().LoadSession(loaded)
            Assert.False(loaded)
            System.IO.File.WriteAllBytes(LabelPainter.GetDataPath(TimerSettings.MarkerFileName), {0})
            loaded = True
            Call New SessionStore().LoadSession(loaded)
            Assert.False(loaded)
        Finally
            RemoveTemporaryFolders(folder)
        End Try
    End Sub

    <Fact>
    Public Sub ClosingTheMainWindowSavesAndResets()
        Dim folder As String = UseTemporaryFolders()
        MainHost.Main = Nothing
        Try
            StartUp.CreateSessionStore()
            StartUp.ProgramState.AdvanceAndRefresh()
            StartUp.CreateWindows()
            GameBoard.SlotFirst(7) = 3
            GameBoard.ItemCount = 12
            SelectionState.SelectedIndex = 4
            DriveFlags.CardFound = True
            SourceFlags.SourceThreeLoaded = True
            PageNumberState.IsPlaying = True
            MainHost.Main.Show()
            MainHost.Main.Close()

            Assert.True(System.IO.File.Exists(SessionFile()))
            Assert.Equal(-1, GameBoard.SlotFirst(7))
            Assert.Equal(0, GameBoard.ItemCount)
            Assert.Equal(-1, SelectionState.SelectedIndex)
            Assert.False(DriveFlags.CardFound)
            Assert.False(SourceFlags.SourceThreeLoaded)
            Assert.False(PageNumberState.IsPlaying)
        Finally
            TestMedia.CloseWindows()
            RemoveTemporaryFolders(folder)
        End Try
    End Sub

    ''' <summary>
    ''' A save that fails (the session file's place is a folder) asks Retry/Cancel; each try's
    ''' temporary file is removed, Retry included.
    ''' </summary>
    <Fact>
    Public Sub AFailedSaveLeavesNoTemporaryFiles()
        Dim folder As String = UseTemporaryFolders()
        MainHost.Main = Nothing
        Dim answers As New List(Of String)({"Retry", "Cancel"})
        Dim clicker As New Timer With {.Interval = 100}
        AddHandler clicker.Tick, Sub()
                                     For Each box As Form In Application.OpenForms
                                         For Each button As Button In box.Controls.OfType(Of Button)()
                                             If answers.Count > 0 AndAlso button.Text.Replace("&", "") = answers(0) Then
                                                 answers.RemoveAt(0)
                                                 button.PerformClick()
                                                 Return
                                             End If
                                         Next
                                     Next
                                 End Sub
        Try
            StartUp.CreateSessionStore()
            StartUp.ProgramState.AdvanceAndRefresh()
            StartUp.CreateWindows()
            Directory.CreateDirectory(SessionFile())
            Dim before() As String = Directory.GetFiles(Path.GetTempPath(), "tmp*.tmp")
            clicker.Start()
            MainHost.Main.Show()
            MainHost.Main.Close()
            Assert.Empty(answers)
            For Each file As String In Directory.GetFiles(Path.GetTempPath(), "tmp*.tmp").Except(before)
                ' Another program's temporary file may go meanwhile: one that is gone is not left.
                Dim text As String = ""
                Try
                    text = System.IO.File.ReadAllText(file)
                Catch ex As FileNotFoundException
                End Try
                Assert.DoesNotContain(SessionAudioSettings.Session2bRoot, text)
            Next
        Finally
            clicker.Dispose()
            TestMedia.CloseWindows()
            RemoveTemporaryFolders(folder)
        End Try
    End Sub

    <Fact>
    Public Sub OpenedFilesGoToTheTopOfTheHistory()
        Dim saved() As String = CType(PathColumns.Paths.Clone(), String())
        Try
            For index As Integer = 1 To 8
                PathColumns.Paths(index) = ""
            Next
            For number As Integer = 1 To 9
                HistoryModule.AddToHistory("file" & number & ".dat")
            Next
            ' The ninth dropped the oldest.
            Assert.Equal({"file9.dat", "file8.dat", "file7.dat", "file6.dat", "file5.dat", "file4.dat", "file3.dat", "file2.dat"}, PathColumns.Paths.Skip(1).ToArray())

            TitleColumns.Titles(6) = "Four"
            HistoryModule.AddToHistory("FILE4.DAT")
            Assert.Equal({"file4.dat", "file9.dat", "file8.dat", "file7.dat", "file6.dat", "file5.dat", "file3.dat", "file2.dat"}, PathColumns.Paths.Skip(1).ToArray())
            Assert.Equal("Four", TitleColumns.Titles(1))

        Finally
            PathColumns.Paths = saved
        End Try
    End Sub

End Class
