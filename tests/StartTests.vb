<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The language check at the start, and what the start does after the language steps.
''' </summary>
Public Class StartTests

    ''' <summary>
    ''' Writes a strings file: its 62-byte header (length and ASCII text), then the given bytes.
    ''' </summary>
    Private Shared Function WriteStringsFile(ByVal header As String, ByVal rest() As Byte) As String
        Dim path As String = System.IO.Path.GetTempFileName()
        Using writer As New BinaryWriter(File.Create(path))
            Dim text() As Byte = System.Text.Encoding.ASCII.GetBytes(header)
            writer.Write(text.Length)
            writer.Write(text)
            writer.Write(New Byte(58 - text.Length - 1) {})
            writer.Write(rest)
        End Using
        Return path
    End Function

    ''' <summary>
    ''' Loads the strings file at path as the start's language step does, checks that nothing of
    ''' it is taken, and deletes it.
    ''' </summary>
    Private Shared Sub AssertNothingLoaded(ByVal path As String)
        Dim loaded As Boolean = True
        StatusTexts.StatusLine = Nothing
        Call New LanguageForm().LoadLanguageFile(2, path, 0, 1, loaded)
        Assert.False(loaded)
        Assert.Null(StatusTexts.StatusLine)
        File.Delete(path)
    End Sub

    <Fact>
    Public Sub WrongHeaderLoadsNothing()
        AssertNothingLoaded(WriteStringsFile("Another program/Language dependent strings/", New Byte(2000) {}))
    End Sub

    <Fact>
    Public Sub BadSignatureLoadsNothing()
        Dim rest(2000) As Byte
        For i As Integer = 0 To rest.Length - 1
            rest(i) = CByte(i Mod 251)
        Next
        AssertNothingLoaded(WriteStringsFile(TeacherStrings.StringsPath, rest))
    End Sub

    ''' <summary>
    ''' The start as Main runs it less the language steps: every holder those steps and the rest of
    ''' the start use is the window or record the program made, and set-up ends without an error.
    ''' </summary>
    <Fact>
    Public Sub TheStartCreatesWhatItsStepsUseAndFinishesSetUp()
        Dim folder As String = SessionTests.UseTemporaryFolders()
        Try
            With StartUp.ProgramState
                .InitializeDisplayFlags()
                .InitializeLayoutDefaults()
                .InitializeArrays()
            End With
            StartUp.CreateSessionStore()
            StartUp.ProgramState.AdvanceAndRefresh()
            StartUp.CreateWindows()
            StartUp.StartProgram()
            PlayerRoutines.FinishSetup()
            Assert.True(FrameIndex.IsReady)
            Assert.True(MainHost.Main.Visible)
            Assert.False(FormRegistry.PlayerForm.Visible)
            Assert.IsType(Of PagedListForm)(ListForms.PagedList)
            Assert.Same(MainHost.Main, TitleColumns.MainView)
            Assert.Same(MainHost.Main.picVideo, TitleColumns.MainView.Canvas)
            ' The main window is also the board window and view that the board reads.
            For Each view As MainWindow In New MainWindow() {AppForms.BoardForm, BoardView.Current, SheetViews.ActiveView}
                Assert.Same(MainHost.Main, view)
            Next
            ' The third step's session window is the session store the start loaded.
            Assert.Same(PageCounters.SessionData, RegionPainter.SessionWindow)
            Assert.IsType(Of NavigationForm)(NavigationHolder.Navigation)
            Assert.IsType(Of MainForm3)(DocumentForms.ConfirmForm)
            Assert.IsType(Of InfoWindow)(AppForms.InfoForm)
            Assert.IsType(Of ToolBarWindow)(TitleColumns.ViewerBar)
            Assert.IsType(Of ToolBarWindow)(DisplayConfig.ExtraBar)
            Assert.NotSame(DisplayConfig.ExtraBar, TitleColumns.ViewerBar)
            Assert.IsType(Of ZoomToolBar)(ZoomForms.ZoomBar)
            Assert.IsType(Of OptionsToolBar)(OptionForms.OptionsBar)
            Assert.IsType(Of DockHostForm)(TitleColumns.HostForm)
            Assert.Same(TitleColumns.HostForm, DisplayConfig.Host)
            Assert.IsType(Of NavigatorForm)(FormInstances.NavigatorWindow)
            Assert.Equal(2, TeacherPlayerSettings.CurrentRecord.FrameImages.Images.Count)
        Finally
            TestMedia.CloseWindows()
            SessionTests.RemoveTemporaryFolders(folder)
        End Try
    End Sub

End Class
