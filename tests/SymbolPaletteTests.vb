''' <summary>
''' The symbol palette beside the player (MainForm3): its grids, scrolling, hover, and typing into
''' the player's current answer box.
''' </summary>
Public Class SymbolPaletteTests

    ''' <summary>
    ''' The windows as the start creates them with a two-page lesson, a player view and no lesson
    ''' items; then the palette as the language step leaves it, with what its Load does next.
    ''' </summary>
    Private Shared Function OpenPalette() As MainForm3
        TestMedia.StartLesson(2)
        If FormRegistry.PlayerForm.ViewHost Is Nothing Then
            FormRegistry.PlayerForm.ViewHost = New CanvasPanel(2, False, False)
            FormRegistry.PlayerForm.Controls.Add(FormRegistry.PlayerForm.ViewHost)
        End If
        ' The second page box of a two-page lesson is clicked: symbols go there.
        GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(FormRegistry.PlayerForm.PageBoxes(2), New Object() {EventArgs.Empty})
        Assert.Equal(2, GameBoard.CurrentBoxIndex)
        CallCounter.RecentSymbols = Nothing
        DocumentForms.ConfirmForm = New MainForm3()
        DocumentForms.ConfirmForm.PreparePalette()
        Return DocumentForms.ConfirmForm
    End Function

    Private Shared Sub ClosePalette()
        If DocumentForms.ConfirmForm IsNot Nothing Then DocumentForms.ConfirmForm.Dispose()
        DocumentForms.ConfirmForm = Nothing
        CallCounter.RecentSymbols = Nothing
        DialogBounds.SymbolWindow = Rectangle.Empty
        GameBoard.CurrentBoxIndex = 0
        TestMedia.EndLesson()
    End Sub

    Private Shared Function PointerAt(ByVal cell As Rectangle) As MouseEventArgs
        Return New MouseEventArgs(MouseButtons.Left, 1, cell.Left + cell.Width \ 2, cell.Top + cell.Height \ 2, 0)
    End Function

    <Fact>
    Public Sub ClickedCellIsTypedAtTheCaretAndBecomesTheFirstRecent()
        Dim palette As MainForm3 = OpenPalette()
        Try
            ' The first activation enabled the palette and moved it to its stored place.
            Assert.True(palette.Enabled)
            Assert.Equal(DialogBounds.SymbolWindow.Location, palette.DesktopLocation)
            Dim box As TextBox = FormRegistry.PlayerForm.PageBoxes(GameBoard.CurrentBoxIndex)
            box.Text = "ab"
            box.Select(1, 0)
            ' Cell 15 is the third cell of the second row: 24-pixel cells between 1-pixel lines.
            Assert.Equal(New Rectangle(51, 29, 24, 24), palette.SymbolCellRects(15))
            Assert.Equal(New Rectangle(151, 54, 24, 24), palette.OverlayCellRects(20))
            ' The recent row starts empty: its cells stay blank.
            For x As Integer = 152 To 174
                For y As Integer = 55 To 77
                    Assert.Equal(Color.White.ToArgb(), palette.OverlayBitmap.GetPixel(x, y).ToArgb())
                Next
            Next
            Dim args As MouseEventArgs = PointerAt(palette.SymbolCellRects(15))
            palette.OnBoardMouseMove(palette.MainBoard, args)
            Assert.Equal(15, palette.SelectedCell)
            ' The cell under the pointer is drawn inverted.
            Assert.Equal(Color.Black.ToArgb(), palette.MainBitmap.GetPixel(52, 30).ToArgb())
            palette.InsertBoardSymbol(palette.MainBoard, args)
            Assert.Equal("aPb", box.Text)
            Assert.Equal(AscW("P"c), palette.RecentSymbols(0))
            Assert.Same(palette.RecentSymbols, CallCounter.RecentSymbols)
            ' A recent symbol typed again is not moved or repeated.
            palette.OnOverlayMouseMove(palette.OverlayBoard, PointerAt(palette.OverlayCellRects(0)))
            palette.InsertOverlaySymbol(palette.OverlayBoard, PointerAt(palette.OverlayCellRects(0)))
            Assert.Equal("aPPb", box.Text)
            Assert.Equal(AscW("P"c), palette.RecentSymbols(0))
            Assert.Equal(-1, palette.RecentSymbols(1))
            ' Another symbol goes first; an older one used again comes back to the front.
            palette.OnBoardMouseMove(palette.MainBoard, PointerAt(palette.SymbolCellRects(16)))
            palette.InsertBoardSymbol(palette.MainBoard, PointerAt(palette.SymbolCellRects(16)))
            palette.OnOverlayMouseMove(palette.OverlayBoard, PointerAt(palette.OverlayCellRects(1)))
            palette.InsertOverlaySymbol(palette.OverlayBoard, PointerAt(palette.OverlayCellRects(1)))
            Assert.Equal("aPPQPb", box.Text)
            Assert.Equal(New Integer() {AscW("P"c), AscW("Q"c), -1}, palette.RecentSymbols.Take(3).ToArray())
        Finally
            ClosePalette()
        End Try
    End Sub

    <Fact>
    Public Sub CancelDeletesBeforeTheCaretConfirmAfterItAndBothASelection()
        Dim palette As MainForm3 = OpenPalette()
        Try
            Dim box As TextBox = FormRegistry.PlayerForm.PageBoxes(GameBoard.CurrentBoxIndex)
            box.Text = "abcd"
            box.Select(2, 0)
            palette.OnBackspaceClick(palette.CancelButton, EventArgs.Empty)
            Assert.Equal("acd", box.Text)
            palette.OnBackspaceClick(palette.ConfirmButton, EventArgs.Empty)
            Assert.Equal("ad", box.Text)
            box.Select(0, 2)
            palette.OnBackspaceClick(palette.ConfirmButton, EventArgs.Empty)
            Assert.Equal("", box.Text)
            palette.OnBackspaceClick(palette.CancelButton, EventArgs.Empty)
            Assert.Equal("", box.Text)
        Finally
            ClosePalette()
        End Try
    End Sub

    <Fact>
    Public Sub LessonTextsAddTheirNormalisedCharactersAndTheGridScrolls()
        Dim palette As MainForm3 = OpenPalette()
        Try
            ' One lesson text with a minus sign (typed as "-") and a sharp s, not in the fixed list.
            ContentLibrary.Sets = New ContentLibrary.TextSet(0) {}
            ContentLibrary.Sets(0).Texts = New String() {"x " & ChrW(&H2212) & " " & ChrW(223)}
            GameBoard.CurrentSetIndex = 0
            GameBoard.ItemOrder = New Integer() {0, 0}
            GameBoard.ItemCount = 1
            palette.GenerateSymbolSequence()
            Assert.Contains(AscW("-"c), palette.TargetSymbols)
            Assert.Contains(223, palette.TargetSymbols)
            ' Enough codes for 16 rows: the bar reaches row 6, and the wheel moves 3 rows a notch.
            ReDim Preserve palette.TargetSymbols(199)
            palette.ConfigureScrollBar()
            palette.OnBoardMouseWheel(palette.MainBoard, New MouseEventArgs(MouseButtons.None, 0, 5, 5, -120))
            Assert.Equal(SystemInformation.MouseWheelScrollLines, palette.PageScrollBar.Value)
            Assert.Equal(palette.TargetSymbols(palette.PageScrollBar.Value * 13), palette.SymbolCells(0))
            palette.PageScrollBar.Value = 6
            palette.OnScrollBarScroll(palette.PageScrollBar, New ScrollEventArgs(ScrollEventType.ThumbPosition, 6))
            Assert.Equal(palette.TargetSymbols(195), palette.SymbolCells(117))
            Assert.Equal(-1, palette.SymbolCells(122))
            ' An ideographic text brings more runs than the first 2000 slots hold.
            ContentLibrary.Sets(0).Texts(0) = String.Concat(Enumerable.Range(0, 450).Select(Function(n) ChrW(&H4E00 + 10 * n)))
            palette.GenerateSymbolSequence()
            Assert.Contains(&H4E00 + 10 * 449, palette.TargetSymbols)
        Finally
            GameBoard.ItemCount = 0
            GameBoard.ItemOrder = Nothing
            ContentLibrary.Sets = Nothing
            ClosePalette()
        End Try
    End Sub

    <Fact>
    Public Sub ThePointerOverThePalettesDuringAPageSendsASymbolToThePageBox()
        Dim sound As String = TestMedia.WriteWave(5000)
        Dim errors As New List(Of Exception)
        Dim onError As Threading.ThreadExceptionEventHandler = Sub(sender, e) errors.Add(e.Exception)
        Dim typed As String = Nothing
        Dim symbol As Integer
        Try
            ' A lesson of two sound pages, and the session store the start makes.
            TestMedia.StartLesson(2, New String() {sound, sound})
            StartUp.CreateSessionStore()
            Dim player As AudioPlayerForm = FormRegistry.PlayerForm
            Dim symbols As MainForm3 = DocumentForms.ConfirmForm
            Dim hints As NavigationForm = NavigationHolder.Navigation
            TestMedia.LoadWithoutTexts()
            AddHandler Application.ThreadException, onError
            Dim stage As Integer = 0
            Using timer As New Timer With {.Interval = 300}
                AddHandler timer.Tick, Sub()
                                           If stage = 0 AndAlso symbols.Visible AndAlso hints.Visible Then
                                               ' Over the hint palette, then a click on the symbol grid.
                                               System.Windows.Forms.Cursor.Position = hints.PointToScreen(New Point(hints.ClientSize.Width \ 2, 10))
                                               Application.DoEvents()
                                               TestMedia.RealClick(symbols.MainBoard)
                                               stage = 1
                                           ElseIf stage = 1 AndAlso symbols.RecentSymbols(0) <> -1 Then
                                               ' Once the click, which reaches the window when the display sends it, has been taken.
                                               typed = player.PageBoxes(1).Text
                                               symbol = symbols.RecentSymbols(0)
                                               player.ExitButton.PerformClick()
                                               stage = 2
                                           End If
                                       End Sub
                timer.Start()
                Using TestMedia.After(8000, Sub() player.ExitButton.PerformClick())
                    TestMedia.WithWindowManager(AddressOf StartUp.StartProgram)
                End Using
            End Using
            Assert.Equal(2, stage)
            Assert.Empty(errors)
            ' The opened page's box took the symbol clicked.
            Assert.Equal(1, GameBoard.CurrentBoxIndex)
            Assert.NotEqual(-1, symbol)
            Assert.Equal(CStr(ChrW(symbol)), typed)
        Finally
            RemoveHandler Application.ThreadException, onError
            For Each window As Form In New Form() {DocumentForms.ConfirmForm, NavigationHolder.Navigation, ListForms.PagedList}
                If window IsNot Nothing Then window.Dispose()
            Next
            DocumentForms.ConfirmForm = Nothing
            NavigationHolder.Navigation = Nothing
            ListForms.PagedList = Nothing
            CallCounter.RecentSymbols = Nothing
            DialogBounds.SymbolWindow = Rectangle.Empty
            GameBoard.PanelBounds = Rectangle.Empty
            GameBoard.CurrentBoxIndex = 0
            TestMedia.EndLesson()
            File.Delete(sound)
        End Try
    End Sub

End Class
