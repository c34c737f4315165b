''' <summary>
''' The page tour (PageViewerForm) over the main window, with its shade behind it.
''' </summary>
Public Class PageTourTests

    <Fact>
    Public Sub PagesOutlineTheMainWindowAndCloseEndsTheHelpScreen()
        StartUp.CreateWindows()
        MainHost.Main.Bounds = New Rectangle(40, 30, 800, 600)
        MainHost.Main.PerformLayout()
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
            tour.Show(MainHost.Main)
            Assert.True(HelpScreen.Visible)
            Dim shade As Form = OverlayHost.ShadeForm
            Assert.NotNull(shade)
            Assert.Equal(0, tour.CurrentPage)
            Assert.Equal(MainHost.Main.Bounds, tour.Bounds)
            Assert.False(tour.PreviousButton.Enabled)
            Assert.True(tour.NextButton.Enabled)
            Assert.Equal(11, tour.HighlightRects.Length)
            ' Page 1 outlines the main window's item list, in the tour's client coordinates.
            Dim list As Control = MainHost.Main.ItemList
            Assert.Equal(tour.RectangleToClient(list.Parent.RectangleToScreen(list.Bounds)), tour.HighlightRects(1))
            For page As Integer = 1 To 10
                tour.HandleNavigationClick(tour.NextButton, EventArgs.Empty)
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
            FormRegistry.PlayerForm.Dispose()
            MainHost.Main.Dispose()
            FormRegistry.PlayerForm = Nothing
            MainHost.Main = Nothing
        End Try
    End Sub

End Class
