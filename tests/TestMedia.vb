''' <summary>
''' Media files and windows for the playback tests, made as the lesson loader and the start would.
''' </summary>
Friend Module TestMedia

    ''' <summary>
    ''' Writes a silent WAV file (8 kHz, 8-bit mono) that lasts the given milliseconds.
    ''' </summary>
    Friend Function WriteWave(ByVal milliseconds As Integer) As String
        Dim path As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".wav")
        WriteWaveFile(path, 8000, 8, 8 * milliseconds, 8 * milliseconds)
        Return path
    End Function

    ''' <summary>
    ''' Writes a mono PCM WAV file at filePath, samplesPerSecond samples a second of bitsPerSample
    ''' bits: its header gives dataSize bytes of sound, of which writtenSize silent bytes follow.
    ''' </summary>
    Friend Sub WriteWaveFile(ByVal filePath As String, ByVal samplesPerSecond As Integer, ByVal bitsPerSample As Short, ByVal dataSize As Integer, ByVal writtenSize As Integer)
        Dim bytesPerSample As Short = CShort(bitsPerSample \ 8)
        Using writer As New BinaryWriter(File.Create(filePath))
            writer.Write(System.Text.Encoding.ASCII.GetBytes("RIFF"))
            writer.Write(36 + dataSize)
            writer.Write(System.Text.Encoding.ASCII.GetBytes("WAVEfmt "))
            writer.Write(16)
            writer.Write(CShort(1))
            writer.Write(CShort(1))
            writer.Write(samplesPerSecond)
            writer.Write(samplesPerSecond * bytesPerSample)
            writer.Write(bytesPerSample)
            writer.Write(bitsPerSample)
            writer.Write(System.Text.Encoding.ASCII.GetBytes("data"))
            writer.Write(dataSize)
            writer.Write(New Byte(writtenSize - 1) {})
        End Using
    End Sub

    ''' <summary>
    ''' Writes a PNG picture of one colour, width x height pixels.
    ''' </summary>
    Friend Function WritePicture(ByVal width As Integer, ByVal height As Integer, ByVal colour As Color) As String
        Dim path As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".png")
        Using picture As New Bitmap(width, height)
            Using canvas As Graphics = Graphics.FromImage(picture)
                canvas.Clear(colour)
            End Using
            picture.Save(path, Imaging.ImageFormat.Png)
        End Using
        Return path
    End Function

    ''' <summary>
    ''' The palettes and the paged list as the language step leaves them: their Load does what
    ''' follows the step's texts (PreparePalette, SetUpList).
    ''' </summary>
    Friend Sub LoadWithoutTexts()
        Dim symbols As MainForm3 = DocumentForms.ConfirmForm
        Dim hints As NavigationForm = NavigationHolder.Navigation
        Dim list As PagedListForm = ListForms.PagedList
        RemoveHandler symbols.Load, AddressOf symbols.OnFormLoad
        AddHandler symbols.Load, Sub() symbols.PreparePalette()
        RemoveHandler hints.Load, AddressOf hints.OnFormLoad
        AddHandler hints.Load, Sub() hints.PreparePalette()
        RemoveHandler list.Load, AddressOf list.Form_Load
        AddHandler list.Load, Sub() list.SetUpList()
    End Sub

    ''' <summary>
    ''' The main and player windows as the start creates them (kept where it has made them), and a
    ''' lesson of pageCount pages as the loader leaves its board entry, the first pages with the
    ''' given sounds, the slides shown with them, on page 1.
    ''' </summary>
    Friend Sub StartLesson(ByVal pageCount As Integer, Optional ByVal sounds() As String = Nothing, Optional ByVal slides() As String = Nothing)
        StartUp.CreateWindows()
        ' The test's media files are named by their full paths: no media folder before them.
        AppPaths.BaseFolder = Nothing : LineCounters.FrameFolder = Nothing : ImageFolders.Path = Nothing
        BoardMaintenance.ReadBoardEntry(LoaderTests.BoardEntry(Enumerable.Repeat("", pageCount).ToArray(), "", sounds:=sounds, slides:=slides), Nothing)
        GameBoard.CurrentPage = 1
        SessionAudioSettings.SoundEntries = Nothing
        FrameData.Frames = Nothing
        VideoData.Videos = Nothing
        ImageData.Images = Nothing
        GameBoard.CurrentLayer = 0
    End Sub

    ''' <summary>
    ''' Closes the windows and clears what a test may have left: lesson, keys, page flags.
    ''' </summary>
    Friend Sub EndLesson()
        PlayerControl.StopAll()
        MediaQueue.Clear()
        InputBuffer.Clear(1)
        InputBuffer.Clear(2)
        GameBoard.SoundSync = False
        GameBoard.StepMode = False
        GameBoard.VideoLoops = 0
        GameBoard.StopAtEnd = False
        GameBoard.VideoOpening = False
        GameBoard.VideoStatus = 0
        GameBoard.PageCount = 0
        RecordHeader.FrameCount = 0
        FrameCounter.LoadStage = 0
        GameBoard.SlideCount = 0
        GameBoard.SlideIndex = 0
        SlideShow.Enabled = False
        SlideState.Showing = False
        SoundState.Active = False
        VideoState.Active = False
        AnimationState.Active = False
        PageControl.EndRequested = False
        PageControl.PageDuration = 0
        PlaybackState.IsRunning = False
        SessionDefaults.AutoAdvance = False
        PauseState.Paused = False
        GraphicsState2.IsPaused = False
        ' A close asked for (AppShutdown) ends the program; the next test starts anew.
        AppShutdown.Running = False
        RegionHolder.ClosingRequested = False
        RegionLayout.GrowPageArrays(0)
        SessionAudioSettings.SoundEntries = Nothing
        FrameData.Frames = Nothing
        VideoData.Videos = Nothing
        ImageData.Images = Nothing
        ' No media folders, as before the start sets its paths: a lesson's files are where it names them.
        AppPaths.BaseFolder = Nothing : LineCounters.FrameFolder = Nothing : ImageFolders.Path = Nothing
        ' The board's one empty layer, current, as the start leaves it with no lesson.
        LayerTable.Layers = New LayerRecord() {New LayerRecord With {.TypeIds = New Integer(80) {}, .SubIds = New Integer(80) {}}}
        GameBoard.CurrentLayer = 0
        CloseWindows()
    End Sub

    ''' <summary>
    ''' The windows as the start creates them (StartUp.CreateWindows); the player is returned.
    ''' </summary>
    Friend Function CreatePlayer() As AudioPlayerForm
        StartUp.CreateWindows()
        Return FormRegistry.PlayerForm
    End Function

    ''' <summary>
    ''' Disposes the board's pictures 1 to count and forgets them with their paths.
    ''' </summary>
    Friend Sub ReleasePictures(ByVal count As Integer)
        For i As Integer = 1 To count
            If GameBoard.Pictures(i) IsNot Nothing Then GameBoard.Pictures(i).Dispose()
            GameBoard.Pictures(i) = Nothing
            GameBoard.PicturePaths(i) = Nothing
        Next
    End Sub

    ''' <summary>
    ''' Closes the windows the start made (player, side panel, list, main window, overlay), drops
    ''' the holders that point at them and the board's back buffer.
    ''' </summary>
    Friend Sub CloseWindows()
        For Each window As Form In New Form() {FormRegistry.PlayerForm, OpenForms.SidePanel, ListForms.PagedList, MainHost.Main, RefreshOverlay.Instance}
            If window IsNot Nothing Then window.Dispose()
        Next
        FormRegistry.PlayerForm = Nothing
        OpenForms.SidePanel = Nothing
        ListForms.PagedList = Nothing
        MainHost.Main = Nothing
        RefreshOverlay.Instance = Nothing
        StatusWindow.StatusPanel = Nothing
        AppForms.BoardForm = Nothing
        BoardView.Current = Nothing
        ReleaseCanvas()
    End Sub

    ''' <summary>
    ''' Drops the board's back buffer that the main window's canvas was made with.
    ''' </summary>
    Friend Sub ReleaseCanvas()
        CanvasReset.ReleaseCanvas()
        GameBoard.Canvas = Nothing
        GameBoard.Surface = Nothing
        LineCounters.Surface = Nothing
        RegionFlags.Canvas = Nothing
        RegionFlags.MeasureGraphics = Nothing
        GameBoard.BoardImage = Nothing
    End Sub

    <Runtime.InteropServices.DllImport("libXtst.so.6")>
    Private Function XTestFakeButtonEvent(ByVal display As IntPtr, ByVal button As Integer, ByVal press As Boolean, ByVal delay As IntPtr) As Integer
    End Function

    <Runtime.InteropServices.DllImport("libX11")>
    Private Function XFlush(ByVal display As IntPtr) As Integer
    End Function

    ''' <summary>
    ''' A click of the real pointer (the X server's) at the centre of target, as a user makes it.
    ''' </summary>
    Friend Sub RealClick(ByVal target As Control)
        System.Windows.Forms.Cursor.Position = target.PointToScreen(New Point(target.Width \ 2, target.Height \ 2))
        Application.DoEvents()
        PressPointer(True)
        PressPointer(False)
    End Sub

    ''' <summary>
    ''' Presses (or releases) the real pointer's left button where the pointer is.
    ''' </summary>
    Friend Sub PressPointer(ByVal press As Boolean)
        Dim x11 As Type = GetType(Form).Assembly.GetType("System.Windows.Forms.XplatUIX11")
        Dim display As IntPtr = CType(x11.GetField("DisplayHandle", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing), IntPtr)
        XTestFakeButtonEvent(display, 1, press, IntPtr.Zero)
        XFlush(display)
    End Sub

    ''' <summary>
    ''' Presses a key on the player window, as the keyboard does.
    ''' </summary>
    Friend Sub Press(ByVal key As Keys)
        GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(FormRegistry.PlayerForm, New Object() {New KeyEventArgs(key)})
    End Sub

    ''' <summary>
    ''' Runs action while each modal window it shows (a dialog, a message box) is seen by inspect
    ''' and then closed; gives those windows. A Load that stops at the language step, which has no
    ''' strings file here, leaves the dialog shown as it is then.
    ''' </summary>
    Friend Function CloseDialogs(ByVal action As Action, Optional ByVal inspect As Action(Of Form) = Nothing) As List(Of Form)
        Dim shown As New List(Of Form)
        Dim languageStep As Threading.ThreadExceptionEventHandler = Sub(sender, e) Assert.IsType(Of NullReferenceException)(e.Exception)
        AddHandler Application.ThreadException, languageStep
        Using timer As New Timer With {.Interval = 50}
            AddHandler timer.Tick, Sub()
                                       For Each window As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                                           If window.Modal AndAlso Not shown.Contains(window) Then
                                               shown.Add(window)
                                               If inspect IsNot Nothing Then inspect(window)
                                               window.Close()
                                           End If
                                       Next
                                   End Sub
            timer.Start()
            Try
                action()
            Finally
                RemoveHandler Application.ThreadException, languageStep
            End Try
        End Using
        Return shown
    End Function

    ''' <summary>
    ''' Runs action with a window manager (jwm) on the display, which gives the windows the
    ''' activation and focus a desktop gives them.
    ''' </summary>
    Friend Sub WithWindowManager(ByVal action As Action)
        Dim x11 As Type = GetType(Form).Assembly.GetType("System.Windows.Forms.XplatUIX11")
        Dim display As IntPtr = CType(x11.GetField("DisplayHandle", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing), IntPtr)
        Dim root As IntPtr = XDefaultRootWindow(display)
        Dim check As IntPtr = XInternAtom(display, "_NET_SUPPORTING_WM_CHECK", False)
        Using manager As Diagnostics.Process = Diagnostics.Process.Start(New Diagnostics.ProcessStartInfo("jwm") With {.UseShellExecute = False, .RedirectStandardError = True})
            ' It manages the display once it names its check window on the root window (waited
            ' for at most ten seconds).
            Dim watch As Diagnostics.Stopwatch = Diagnostics.Stopwatch.StartNew()
            Dim kind, after, value As IntPtr
            Dim format As Integer
            Dim items As IntPtr = IntPtr.Zero
            Do While items = IntPtr.Zero AndAlso watch.ElapsedMilliseconds < 10000
                Threading.Thread.Sleep(50)
                XGetWindowProperty(display, root, check, IntPtr.Zero, New IntPtr(1), False, IntPtr.Zero, kind, format, items, after, value)
                If value <> IntPtr.Zero Then XFree(value)
            Loop
            Try
                action()
            Finally
                ' It leaves as it is asked to; the names it left on the root window go too, so the
                ' windows of later tests are active by their input focus again.
                Diagnostics.Process.Start("jwm", "-exit").WaitForExit()
                manager.WaitForExit()
                XDeleteProperty(display, root, XInternAtom(display, "_NET_ACTIVE_WINDOW", False))
                XDeleteProperty(display, root, check)
                XFlush(display)
            End Try
        End Using
    End Sub

    <Runtime.InteropServices.DllImport("libX11")>
    Private Function XGetWindowProperty(ByVal display As IntPtr, ByVal window As IntPtr, ByVal atom As IntPtr, ByVal offset As IntPtr, ByVal length As IntPtr, ByVal delete As Boolean, ByVal type As IntPtr, ByRef actualType As IntPtr, ByRef actualFormat As Integer, ByRef items As IntPtr, ByRef bytesAfter As IntPtr, ByRef value As IntPtr) As Integer
    End Function

    <Runtime.InteropServices.DllImport("libX11")>
    Private Function XFree(ByVal data As IntPtr) As Integer
    End Function

    <Runtime.InteropServices.DllImport("libX11")>
    Private Function XDefaultRootWindow(ByVal display As IntPtr) As IntPtr
    End Function

    <Runtime.InteropServices.DllImport("libX11")>
    Private Function XInternAtom(ByVal display As IntPtr, ByVal name As String, ByVal onlyIfExists As Boolean) As IntPtr
    End Function

    <Runtime.InteropServices.DllImport("libX11")>
    Private Function XDeleteProperty(ByVal display As IntPtr, ByVal window As IntPtr, ByVal atom As IntPtr) As Integer
    End Function

    ''' <summary>
    ''' Runs the message loop for the given milliseconds.
    ''' </summary>
    Friend Sub Pump(ByVal milliseconds As Integer)
        Dim watch As Diagnostics.Stopwatch = Diagnostics.Stopwatch.StartNew()
        Do While watch.ElapsedMilliseconds < milliseconds
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
    End Sub

    ''' <summary>
    ''' Runs action from the message loop after the given milliseconds, once.
    ''' </summary>
    Friend Function After(ByVal milliseconds As Integer, ByVal action As Action) As Timer
        Dim timer As New Timer With {.Interval = milliseconds}
        AddHandler timer.Tick, Sub()
                                   timer.Stop()
                                   action()
                               End Sub
        timer.Start()
        Return timer
    End Function

End Module
