Imports System.ComponentModel
Imports System.Drawing.Printing

''' <summary>
''' The print layout dialog (PrintPreviewForm): printer and paper, placing the picture, printing
''' and its kept settings. They need the stand-in printer of the README (a CUPS queue).
''' </summary>
Public Class PrintLayoutTests

    ''' <summary>
    ''' A lesson as the loader leaves it: layer 1 (kind 4) with one slot, one board piece in that
    ''' slot (a 400 x 300 region of kind 0, which paints nothing; no reader fills the unit lists
    ''' that BuildRegions places pieces from), pages items of kind 5 on it, the page tables sized.
    ''' </summary>
    Private Shared Sub LoadLesson(ByVal pages As Integer)
        LayerTable.Layers = New LayerRecord(1) {}
        LayerTable.Layers(1).Kind = 4
        LayerTable.Layers(1).Columns = New Integer() {0, 2}
        LayerTable.Layers(1).Rows = New Integer() {0, 3}
        GameBoard.CurrentLayer = 1
        GameBoard.PieceCount = 1
        GameBoard.PieceColumns = New Integer() {0, 2}
        GameBoard.PieceRows = New Integer() {0, 3}
        GameBoard.PieceRegions = New Region() {Nothing, New Region(New Rectangle(0, 0, 400, 300))}
        GameBoard.RegionKinds = New Integer(1) {}
        RegionLayout.GrowPageArrays(pages)
        LanguageSettings.ItemCount = pages
        StorageTable.ItemKinds = New Integer(pages) {}
        ItemTable.LayerIndexes = New Integer(pages) {}
        For index As Integer = 1 To pages
            StorageTable.ItemKinds(index) = 5
            ItemTable.LayerIndexes(index) = 1
        Next
    End Sub

    ''' <summary>
    ''' The dialog as General.RunPage creates it, after what its Load runs past the language step.
    ''' </summary>
    Private Shared Function OpenDialog() As PrintPreviewForm
        Assert.True(PrinterSettings.InstalledPrinters.Count > 0, "No printer: the tests need the stand-in printer (README).")
        StartUp.CreateWindows()
        DialogHost.Preview = New PrintPreviewForm()
        DialogHost.Preview.IsPreviewInitialized = True
        DialogHost.Preview._pagesSuffixFormat = " (HHH1 pages)"
        DialogHost.Preview.PrepareDialog()
        Return DialogHost.Preview
    End Function

    ''' <summary>
    ''' A new dialog whose Load runs as it does past its language step, with the text that step
    ''' leaves, after languageStep has done to the form what that step does.
    ''' </summary>
    Private Shared Function LoadedPastTheLanguageStep(ByVal languageStep As Action(Of PrintPreviewForm)) As PrintPreviewForm
        StartUp.CreateWindows()
        DialogHost.Preview = New PrintPreviewForm()
        Dim dialog As PrintPreviewForm = DialogHost.Preview
        RemoveHandler dialog.Load, AddressOf dialog.HandleFormLoad
        AddHandler dialog.Load, Sub()
                                    languageStep(dialog)
                                    dialog._pagesSuffixFormat = " (HHH1 pages)"
                                    dialog.PrepareDialog()
                                End Sub
        Return dialog
    End Function

    Private Shared Sub CloseDialog()
        If DialogHost.Preview IsNot Nothing Then DialogHost.Preview.Dispose()
        If StateMap.SettingsWindow IsNot Nothing Then StateMap.SettingsWindow.Dispose()
        DialogHost.Preview = Nothing
        StateMap.SettingsWindow = Nothing
        TestMedia.CloseWindows()
        LayerTable.Layers = New LayerRecord() {New LayerRecord With {.TypeIds = New Integer(80) {}, .SubIds = New Integer(80) {}}}
        GameBoard.CurrentLayer = 0
        GameBoard.PieceCount = 0
        GameBoard.PieceColumns = Nothing
        GameBoard.PieceRows = Nothing
        GameBoard.PieceRegions = Nothing
        GameBoard.RegionKinds = Nothing
        GameBoard.BoardImage = Nothing
        GameBoard.BoardGraphics = Nothing
        GameBoard.BackgroundColor = Color.White
        RegionLayout.GrowPageArrays(0)
        LanguageSettings.ItemCount = 0
        StorageTable.ItemKinds = Nothing
        ItemTable.LayerIndexes = Nothing
        AppState.CurrentFile = ""
        FrameCounter.LoadStage = 0 : SizeColumns.EndStage = 0
        ArchiveInfo.FilePath = "" : GameBoard.GroupNames = Nothing : GameBoard.ItemPaths = Nothing
        PrinterNameStore.PrinterName = ""
        TextResources.PaperSizeName = ""
    End Sub

    Private Shared Function PaperIndex(ByVal dialog As PrintPreviewForm, ByVal name As String) As Integer
        Return dialog.PrimaryComboBox.Items.IndexOf(name)
    End Function

    ''' <summary>
    ''' Holds button down for a while (the repeat runs on RefreshTimer), then lets it go.
    ''' </summary>
    Private Shared Sub HoldButton(ByVal dialog As PrintPreviewForm, ByVal button As Button, ByVal milliseconds As Integer)
        Dim press As Object() = {New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0)}
        Dim flags As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        GetType(Control).GetMethod("OnMouseDown", flags).Invoke(button, press)
        TestMedia.Pump(milliseconds)
        GetType(Control).GetMethod("OnMouseUp", flags).Invoke(button, press)
        Assert.False(dialog.RefreshTimer.Enabled)
    End Sub

    <Fact>
    Public Sub ChoosingAnotherPaperChangesTheSheet()
        Try
            LoadLesson(1)
            Dim dialog As PrintPreviewForm = OpenDialog()
            ' The list shows the printer's paper from the start.
            Assert.Equal("A4", dialog.PrimaryComboBox.Text)
            dialog.PrimaryComboBox.SelectedIndex = PaperIndex(dialog, "A4")
            Dim a4 As Size = dialog.Bounds.Size
            Dim a4Preview As Size = dialog.HostControl.Size
            dialog.PrimaryComboBox.SelectedIndex = PaperIndex(dialog, "US Letter")
            Assert.Equal(New Size(827, 1169), a4)
            Assert.Equal(New Size(850, 1100), dialog.Bounds.Size)
            Assert.NotEqual(a4Preview, dialog.HostControl.Size)
            ' Another paper than the printer's default keeps the printer's unprintable margins.
            Assert.Equal(New Integer() {25, 25, 25, 25}, New Integer() {dialog.HardMarginX, dialog.HardMarginY, dialog.RightMarginRounded, dialog.BottomMarginRounded})
        Finally
            CloseDialog()
        End Try
    End Sub

    <Fact>
    Public Sub RadiosTurnTheSheetAndChooseColour()
        Try
            LoadLesson(1)
            Dim dialog As PrintPreviewForm = OpenDialog()
            Assert.True(dialog.ThirdRadioButton.Checked)
            Assert.NotEqual(dialog.FirstRadioButton.Checked, dialog.SecondRadioButton.Checked)
            dialog.FourthRadioButton.PerformClick()
            Assert.True(dialog.Document.DefaultPageSettings.Landscape)
            Assert.Equal(New Size(1169, 827), dialog.Bounds.Size)
            dialog.SecondRadioButton.PerformClick()
            Assert.False(dialog.Document.DefaultPageSettings.Color)
            dialog.FirstRadioButton.PerformClick()
            Assert.True(dialog.Document.DefaultPageSettings.Color)
        Finally
            CloseDialog()
        End Try
    End Sub

    <Fact>
    Public Sub SheetKeepsTheUnprintableMarginsAndTheReservedBand()
        Try
            LoadLesson(1)
            Dim dialog As PrintPreviewForm = OpenDialog()
            dialog.PrimaryComboBox.SelectedIndex = PaperIndex(dialog, "A4")
            ' The stand-in printer's 150 of 600 dots per inch, plus 6 hundredths.
            Assert.Equal(31, dialog._areaLeft)
            Assert.Equal(31, dialog._areaTop)
            Assert.Equal(827 - 31 - 31, dialog._areaWidth)
            Assert.Equal(1169 - 31 - 31 - CInt(1169 * 0.08F), dialog._areaHeight)
            Dim height As Integer = dialog.HostControl.ClientSize.Height
            Dim bandTop As Integer = CInt((1169 - 31 - CInt(1169 * 0.08F)) * height / 1169)
            Dim bandBottom As Integer = CInt((1169 - 31) * height / 1169)
            Dim middle As Integer = dialog.HostControl.ClientSize.Width \ 2
            Assert.Equal(Color.Gainsboro.ToArgb(), dialog._pageBitmap.GetPixel(middle, bandTop + 1).ToArgb())
            Assert.Equal(Color.Gainsboro.ToArgb(), dialog._pageBitmap.GetPixel(middle, bandBottom - 2).ToArgb())
            Assert.Equal(Color.White.ToArgb(), dialog._pageBitmap.GetPixel(middle, bandBottom + 1).ToArgb())
        Finally
            CloseDialog()
        End Try
    End Sub

    <Fact>
    Public Sub MarginsShowInTheRegionsUnitBesideTheRulers()
        Try
            LoadLesson(1)
            Dim dialog As PrintPreviewForm = OpenDialog()
            dialog.InchLabel = " (in)"
            dialog.CmLabel = " (cm)"
            HoldButton(dialog, dialog.NextButton, 0)
            dialog.UpdateUnits()
            Dim metric As Boolean = Globalization.RegionInfo.CurrentRegion.IsMetric
            Dim shown As Func(Of Integer, String) = Function(value) If(metric, Format(value * 0.0254, "##0.0"), Format(value / 100.0, "##0.00"))
            Assert.EndsWith(If(metric, " (cm)", " (in)"), dialog.DetailsGroupBox.Text)
            Assert.Equal(shown(dialog.PictureLeft), dialog.WarningLabel.Text)
            Assert.Equal(shown(dialog.PictureTop), dialog.NoteLabel.Text)
            Assert.Equal(shown(dialog.Bounds.Width - dialog.PictureLeft - dialog.PictureWidth), dialog.InfoLabel.Text)
            Assert.Equal(shown(dialog.Bounds.Height - dialog.PictureTop - dialog.PictureHeight), dialog.ErrorLabel.Text)
            Assert.Equal(dialog.HostControl.Width, dialog.MarginPanel.Width)
            Assert.Equal(dialog.HostControl.Height, dialog.FirstPanel.Height)
            ' The picture's size shows under the sheet.
            Assert.Equal(shown(dialog.PictureWidth) & " x " & shown(dialog.PictureHeight), dialog.HintLabel.Text)
        Finally
            CloseDialog()
        End Try
    End Sub

    <Fact>
    Public Sub BiggerThenSmallerKeepsTheSizeAndCentringCentres()
        Try
            LoadLesson(1)
            Dim dialog As PrintPreviewForm = OpenDialog()
            ' The default picture fills the allowed width with the board's 400 x 300.
            Assert.Equal(dialog._areaWidth, dialog.PictureWidth)
            Assert.Equal(CInt(dialog._areaWidth * 3 / 4), dialog.PictureHeight)
            HoldButton(dialog, dialog.NextButton, 0)
            Dim width As Integer = dialog.PictureWidth
            Dim height As Integer = dialog.PictureHeight
            HoldButton(dialog, dialog.NextButton, 0)
            HoldButton(dialog, dialog.FitButton, 0)
            Assert.Equal(width, dialog.PictureWidth)
            Assert.Equal(height, dialog.PictureHeight)
            HoldButton(dialog, dialog.CloseButton2, 0)
            dialog.SettingsButton_Click(dialog.SettingsButton, EventArgs.Empty)
            Assert.InRange(dialog.PictureLeft + dialog.PictureWidth \ 2 - (dialog._areaLeft + dialog._areaWidth \ 2), -1, 1)
            Assert.InRange(dialog.PictureTop + dialog.PictureHeight \ 2 - (dialog._areaTop + dialog._areaHeight \ 2), -1, 1)
        Finally
            CloseDialog()
        End Try
    End Sub

    <Fact>
    Public Sub HeldButtonRepeatsUntilReleased()
        Try
            LoadLesson(1)
            Dim dialog As PrintPreviewForm = OpenDialog()
            HoldButton(dialog, dialog.NextButton, 0)
            dialog.SettingsButton_Click(dialog.SettingsButton, EventArgs.Empty)
            Dim left As Integer = dialog.PictureLeft
            HoldButton(dialog, dialog.PreviousButton, 0)
            Assert.Equal(left + 4, dialog.PictureLeft)
            HoldButton(dialog, dialog.NextButton, 600)
            Dim width As Integer = dialog.PictureWidth
            Assert.True(width < dialog._areaWidth - 8 - 24, "held 'smaller' made one step only")
            System.Threading.Thread.Sleep(100)
            Application.DoEvents()
            Assert.Equal(width, dialog.PictureWidth)
        Finally
            CloseDialog()
        End Try
    End Sub

    <Fact>
    Public Sub ClosingKeepsThePrinterAndPictureForTheNextOpening()
        Try
            LoadLesson(1)
            Dim dialog As PrintPreviewForm = OpenDialog()
            dialog.PrimaryComboBox.SelectedIndex = PaperIndex(dialog, "US Letter")
            HoldButton(dialog, dialog.NextButton, 0)
            HoldButton(dialog, dialog.NextButton, 0)
            HoldButton(dialog, dialog.PrintButton, 0)
            Dim kept As Integer() = {dialog.PictureLeft, dialog.PictureTop, dialog.PictureWidth, dialog.PictureHeight}
            Assert.Same(dialog.PreviewImage, GameBoard.BoardImage)
            dialog.OnFormClosing(dialog, New CancelEventArgs())
            Assert.Null(GameBoard.BoardImage)
            Assert.Null(GameBoard.BoardGraphics)
            dialog.Dispose()
            ' A lesson opened: its file's catalogue, then its entry read behind the signature check.
            RegionState.Open(1, PagedListTests.LessonFile(1), 0, "", 0, 0)
            BoardMaintenance.ReadBoardEntry(LoaderTests.BoardEntry(New String() {}, ""), Nothing)
            LoadLesson(1)
            dialog = OpenDialog()
            Assert.Equal("US Letter", dialog.PrimaryComboBox.Text)
            Assert.Equal(New Size(850, 1100), dialog.Bounds.Size)
            Assert.Equal(kept, New Integer() {dialog.PictureLeft, dialog.PictureTop, dialog.PictureWidth, dialog.PictureHeight})
            ' A kept printer no longer installed gives way to the default printer.
            dialog.OnFormClosing(dialog, New CancelEventArgs())
            dialog.Dispose()
            PrinterNameStore.PrinterName = "Removed printer"
            dialog = OpenDialog()
            Assert.Equal(New PrinterSettings().PrinterName, dialog.Document.PrinterSettings.PrinterName)
            Assert.Equal(New Size(850, 1100), dialog.Bounds.Size)
        Finally
            CloseDialog()
        End Try
    End Sub

    ''' <summary>
    ''' The rectangle of the page image's pixels darker than mid grey.
    ''' </summary>
    Private Shared Function DarkBounds(ByVal page As Bitmap) As Rectangle
        Dim left As Integer = page.Width, top As Integer = page.Height, right As Integer = -1, bottom As Integer = -1
        For y As Integer = 0 To page.Height - 1
            For x As Integer = 0 To page.Width - 1
                If page.GetPixel(x, y).GetBrightness() < 0.5 Then
                    left = Math.Min(left, x) : right = Math.Max(right, x)
                    top = Math.Min(top, y) : bottom = Math.Max(bottom, y)
                End If
            Next
        Next
        Return Rectangle.FromLTRB(left, top, right + 1, bottom + 1)
    End Function

    Private Shared Sub Mouse(ByVal target As Control, ByVal name As String, ByVal x As Integer, ByVal y As Integer)
        Dim flags As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        GetType(Control).GetMethod(name, flags).Invoke(target, New Object() {New MouseEventArgs(MouseButtons.Left, 1, x, y, 0)})
    End Sub

    <Fact>
    Public Sub DraggingThePictureMovesItUntilReleased()
        Try
            LoadLesson(1)
            Dim dialog As PrintPreviewForm = OpenDialog()
            HoldButton(dialog, dialog.NextButton, 0)
            dialog.SettingsButton_Click(dialog.SettingsButton, EventArgs.Empty)
            ' The drag follows the mouse only in the active dialog, shown past its language step.
            RemoveHandler dialog.Load, AddressOf dialog.HandleFormLoad
            PlayerWindowTests.ShowActive(dialog)
            Assert.Same(dialog, Form.ActiveForm)
            Dim x As Integer = dialog._previewPictureLeft + dialog._previewPictureWidth \ 2
            Dim y As Integer = dialog._previewPictureTop + dialog._previewPictureHeight \ 2
            Mouse(dialog.HostControl, "OnMouseDown", dialog._previewPictureLeft - 2, y)
            Assert.False(dialog._isDragging)
            Mouse(dialog.HostControl, "OnMouseDown", x, y)
            Assert.True(dialog._isDragging)
            Assert.Equal(New Integer() {x, y, dialog.PictureLeft, dialog.PictureTop}, New Integer() {dialog._dragOriginX, dialog._dragOriginY, dialog._dragStartLeft, dialog._dragStartTop})
            Mouse(dialog.HostControl, "OnMouseMove", x + 1, y + 1)
            Assert.True(dialog.PictureLeft > dialog._dragStartLeft AndAlso dialog.PictureTop > dialog._dragStartTop)
            Mouse(dialog.HostControl, "OnMouseUp", x + 1, y + 1)
            Assert.False(dialog._isDragging)
            Dim placed As Integer() = {dialog.PictureLeft, dialog.PictureTop}
            Mouse(dialog.HostControl, "OnMouseMove", x, y)
            Assert.Equal(placed, New Integer() {dialog.PictureLeft, dialog.PictureTop})
        Finally
            CloseDialog()
        End Try
    End Sub

    <Fact>
    Public Sub CancelAfterAFailedLayoutEndsTheDialog()
        Dim stuck As Boolean
        Try
            LoadLesson(1)
            ' No reader fills the region kinds of the board's pieces, so the page picture fails.
            GameBoard.RegionKinds = Nothing
            ' Load disables the form while it loads.
            Dim dialog As PrintPreviewForm = LoadedPastTheLanguageStep(Sub(form) form.Enabled = False)
            ' The Retry/Cancel box is closed, which answers Cancel.
            Using boxes As New Timer With {.Interval = 50}, timeout As Timer = TestMedia.After(3000, Sub()
                                                                                                       stuck = dialog.Visible
                                                                                                       dialog.Dispose()
                                                                                                   End Sub)
                AddHandler boxes.Tick, Sub()
                                           For Each box As Form In Application.OpenForms.Cast(Of Form)().Where(Function(window) window.GetType().Name = "MessageBoxForm").ToArray()
                                               box.Close()
                                           Next
                                       End Sub
                boxes.Start()
                dialog.ShowDialog()
            End Using
            Assert.False(stuck)
            Assert.Equal(3, dialog._dialogOutcome)
        Finally
            CloseDialog()
        End Try
    End Sub

    <Fact>
    Public Sub TheButtonsStayInsideTheWindowUnderTheCaption()
        Try
            LoadLesson(1)
            ' The language step gives the window its caption.
            Dim dialog As PrintPreviewForm = LoadedPastTheLanguageStep(Sub(form) form.Text = "HHH")
            dialog.Show()
            Application.DoEvents()
            For Each button As Button In New Button() {dialog.ActionButton, dialog.SecondaryButton, dialog.ConfirmButton}
                Assert.True(dialog.ClientRectangle.Contains(button.Bounds), button.Name)
            Next
        Finally
            CloseDialog()
        End Try
    End Sub

    <Fact>
    Public Sub PrintingDrawsEveryPagePictureInsideTheMargins()
        Try
            LoadLesson(2)
            GameBoard.BackgroundColor = Color.Black
            Dim dialog As PrintPreviewForm = OpenDialog()
            HoldButton(dialog, dialog.NextButton, 0)
            HoldButton(dialog, dialog.PrintButton, 0)
            Dim controller As New PreviewPrintController
            dialog.Document.PrintController = controller
            dialog.OnActionButtonClick(dialog.ActionButton, EventArgs.Empty)
            Dim pages As PreviewPageInfo() = controller.GetPreviewPageInfo()
            Assert.Equal(2, pages.Length)
            Dim picture As Rectangle = DarkBounds(CType(pages(1).Image, Bitmap))
            Assert.Equal(New Rectangle(dialog.PictureLeft, dialog.PictureTop, dialog.PictureWidth, dialog.PictureHeight), picture)
            Assert.True(picture.Left >= dialog.HardMarginX AndAlso picture.Top >= dialog.HardMarginY)
            Assert.True(picture.Right <= dialog.Bounds.Width - dialog.RightMarginRounded AndAlso picture.Bottom <= dialog.Bounds.Height - dialog.BottomMarginRounded)
            Assert.Equal(1, GameBoard.CurrentLayer)
        Finally
            CloseDialog()
        End Try
    End Sub

End Class
