''' <summary>
''' The page tour (PageViewerForm) over the main window, with its shade behind it.
''' </summary>
Public Class PageTourTests

    <Fact>
    Public Sub PagesOutlineTheMainWindowAndCloseEndsTheHelpScreen()
        StartUp.CreateWindows()
        ' The session shows the player as its load leaves it after the language step.
        Dim player As AudioPlayerForm = FormRegistry.PlayerForm
        RemoveHandler player.Load, AddressOf player.OnFormLoad
        AddHandler player.Load, Sub() player.SetUpWindow()
        player.Show()
        ElapsedSeconds.PageViewer = New PageViewerForm()
        Dim tour As PageViewerForm = ElapsedSeconds.PageViewer
        Try
            ' The page texts as the language step leaves them.
            Dim text As String = "{\rtf1\ansi{\fonttbl{\f0 Arial;}}\f0 Page\par}"
            With tour
                .PageTextI = text : .Page1Text = text : .PageTextU = text : .PageTextC = text
                .Page4Text = text : .Page5Text = text : .Page6Text = text : .Page7Text = text
                .PageTextK = text : .PageTextJ = text : .PageTextN = text
            End With
            ' The tour as the language step leaves it, shown as the help screen the page loop
            ' waits on.
            RemoveHandler tour.Load, AddressOf tour.HandleLoad
            AddHandler tour.Load, Sub() tour.PrepareTour()
            HelpScreen.Open()
            Assert.True(HelpScreen.Visible)
            Dim shade As Form = OverlayHost.ShadeForm
            Assert.NotNull(shade)
            Assert.Equal(0, tour.CurrentPage)
            Assert.Equal(player.Bounds, tour.Bounds)
            Assert.Same(player, tour.Owner)
            Assert.False(tour.PreviousButton.Enabled)
            Assert.True(tour.NextButton.Enabled)
            Assert.Equal(11, tour.HighlightRects.Length)
            ' The text panel stands 4 px above the top of the explained area.
            Dim area As Control = player.ViewHost
            Assert.Equal(tour.RectangleToClient(area.Parent.RectangleToScreen(area.Bounds)).Top - 4, tour.HighlightPanel.Top)
            ' The pages outline the player's controls their fields name, in the tour's client
            ' coordinates: page 1 the back button, page 7 the board and the title strip, page 8
            ' the header with the player's buttons.
            Dim back As Control = player.PrimaryButton
            Assert.Equal(tour.RectangleToClient(back.Parent.RectangleToScreen(back.Bounds)), tour.HighlightRects(1))
            Dim header As Control = player.HeaderCanvas
            Assert.Equal(tour.RectangleToClient(header.Parent.RectangleToScreen(header.Bounds)), tour.HighlightRects(8))
            For page As Integer = 1 To 10
                tour.NextButton.PerformClick()
                Assert.True(tour.ClientRectangle.Contains(tour.HighlightRects(page)))
                Assert.True(tour.ClientRectangle.Contains(tour.ContentBox.Bounds))
            Next
            Assert.Equal(10, tour.CurrentPage)
            Assert.Equal("10 / 10", tour.PageNumberLabel.Text)
            Assert.Equal(0.4, shade.Opacity, 2)
            ' Next stops at page 10; Close ends the tour and its shade.
            Assert.False(tour.NextButton.Enabled)
            tour.NextButton.PerformClick()
            Assert.Equal(10, tour.CurrentPage)
            tour.HandleCancelClick(tour.CancelButton, EventArgs.Empty)
            Assert.Equal(DialogResult.Cancel, tour.DialogResult)
            Assert.Null(OverlayHost.ShadeForm)
            Assert.True(shade.IsDisposed)
            Assert.False(HelpScreen.Visible)
        Finally
            tour.Dispose()
            ElapsedSeconds.PageViewer = Nothing
            If OverlayHost.ShadeForm IsNot Nothing Then OverlayHost.ShadeForm.Dispose()
            OverlayHost.ShadeForm = Nothing
            TestMedia.CloseWindows()
        End Try
    End Sub

End Class
