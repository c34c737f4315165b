''' <summary>
''' The hint palette beside the player (NavigationForm): its six buttons, their availability, the
''' Solution caption and the bars' common width.
''' </summary>
Public Class HintPaletteTests

    <Fact>
    Public Sub ButtonsFollowTheirAvailabilityAndSolutionShowsThePageProgress()
        StartUp.CreateWindows()
        If FormRegistry.PlayerForm.ViewHost Is Nothing Then
            FormRegistry.PlayerForm.ViewHost = New CanvasPanel(2, False, False)
            FormRegistry.PlayerForm.Controls.Add(FormRegistry.PlayerForm.ViewHost)
        End If
        Dim available() As Boolean = {True, False, True, False, True, False}
        For i As Integer = 0 To 5
            ColorPalette.Options(49 + i) = available(i)
        Next
        GameBoard.CurrentPage = 2
        GameBoard.PageCount = 5
        ' The page titles, as the loader sizes them.
        ReDim PageTexts.Titles(5)
        Dim palette As NavigationForm = NavigationHolder.Navigation
        ' The Solution caption as the language step leaves it.
        palette.SolutionButton.Text = "S"
        Try
            palette.PreparePalette()
            Assert.Equal("S 2/5", palette.SolutionButton.Text)
            Assert.True(palette.Enabled)
            Assert.Equal(GameBoard.PanelBounds.Location, palette.DesktopLocation)
            Dim buttons() As ToolBarButton = {palette.PrerequisitesButton, palette.SuggestionsButton, palette.PlainFacilitationButton, palette.ExplainedFacilitationButton, palette.SolutionButton, palette.ProcedureButton}
            Dim bars() As System.Windows.Forms.ToolBar = {palette.PrerequisitesBar, palette.SuggestionsBar, palette.PlainFacilitationBar, palette.ExplainedFacilitationBar, palette.SolutionBar, palette.ProcedureBar}
            For i As Integer = 0 To 5
                Assert.Equal(available(i), buttons(i).Enabled)
                Assert.Equal(available(i), bars(i).Enabled)
                ' Enabled images at even indexes, the disabled one next.
                Assert.Equal(2 * i + If(available(i), 0, 1), buttons(i).ImageIndex)
                ' All bars have one width and are centred with one offset.
                Assert.Equal(bars(0).Width, bars(i).Width)
                Assert.Equal(bars(0).Left, bars(i).Left)
            Next
            ' A disabled hint stays disabled when the pointer passes and on the next refresh.
            palette.OnToolBarMouseEnterFocus(palette.SuggestionsBar, EventArgs.Empty)
            palette.OnFormActivated(Nothing, EventArgs.Empty)
            palette.UpdateCaption()
            Assert.False(palette.SuggestionsButton.Enabled)
            Assert.False(palette.SuggestionsBar.Enabled)
            ' Keys reach the palette with a bar under the pointer and none focused.
            palette.OnToolBarMouseEnterHover(palette.SolutionBar, EventArgs.Empty)
            palette._activeControl = Nothing
            palette.OnFormKeyDown(palette, New KeyEventArgs(Keys.Return))
            ' Selecting the next page moves the progress on, and the list view shows it selected.
            FormRegistry.PlayerForm.SelectPage(3)
            Assert.Equal("S 3/5", palette.SolutionButton.Text)
            Assert.Equal(2, MainHost.Main.ItemList.SelectedIndex)
        Finally
            palette.Dispose()
            For i As Integer = 49 To 54
                ColorPalette.Options(i) = False
            Next
            Session.SolutionCaption = ""
            GameBoard.CurrentPage = 0
            GameBoard.PageCount = 0
            PageTexts.Titles = Nothing
            GameBoard.PanelBounds = Rectangle.Empty
            TestMedia.CloseWindows()
        End Try
    End Sub

    <Fact>
    Public Sub BothPalettesOpenBesideThePlayerWithItsSession()
        StartUp.CreateWindows()
        Dim player As AudioPlayerForm = FormRegistry.PlayerForm
        If player.ViewHost Is Nothing Then
            player.ViewHost = New CanvasPanel(2, False, False)
            player.Controls.Add(player.ViewHost)
        End If
        GameBoard.ItemCount = 0
        CallCounter.RecentSymbols = Nothing
        Dim symbols As MainForm3 = DocumentForms.ConfirmForm
        Dim hints As NavigationForm = NavigationHolder.Navigation
        TestMedia.LoadWithoutTexts()
        Try
            PaletteWindows.ShowBesidePlayer()
            Assert.True(symbols.Visible)
            Assert.True(hints.Visible)
            Assert.Same(player, symbols.Owner)
            Assert.Same(player, hints.Owner)
            ' Each at the place its first activation gives it, the symbol palette on the left.
            Assert.Equal(DialogBounds.SymbolWindow.Location, symbols.DesktopLocation)
            Assert.Equal(GameBoard.PanelBounds.Location, hints.DesktopLocation)
            Assert.True(symbols.Left < hints.Left)
            ' The player hidden at the end of its session takes them away.
            PaletteWindows.FollowPlayer(player, EventArgs.Empty)
            Assert.False(symbols.Visible)
            Assert.False(hints.Visible)
        Finally
            RemoveHandler player.VisibleChanged, AddressOf PaletteWindows.FollowPlayer
            symbols.Dispose()
            hints.Dispose()
            DocumentForms.ConfirmForm = Nothing
            NavigationHolder.Navigation = Nothing
            CallCounter.RecentSymbols = Nothing
            DialogBounds.SymbolWindow = Rectangle.Empty
            GameBoard.PanelBounds = Rectangle.Empty
            GameBoard.CurrentBoxIndex = 0
            TestMedia.CloseWindows()
        End Try
    End Sub

End Class
