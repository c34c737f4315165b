''' <summary>
''' The main window's menu as the start builds it (StartUp.Main less the language steps): each
''' item clicked as a user clicks it.
''' </summary>
Public Class MainMenuTests
    Implements IDisposable

    Private ReadOnly Folder As String = SessionTests.UseTemporaryFolders()
    Private ReadOnly Paths() As String = CType(PathColumns.Paths.Clone(), String())
    Private ReadOnly Sound As String = TestMedia.WriteWave(1000)

    ''' <summary>
    ''' The start on a lesson of pageCount pages as the loader leaves it; gives the File menu the
    ''' main window wears.
    ''' </summary>
    Private Shared Function Start(ByVal pageCount As Integer) As Menu.MenuItemCollection
        StartUp.CreateSessionStore()
        StartUp.ProgramState.AdvanceAndRefresh()
        TestMedia.StartLesson(pageCount)
        StartUp.StartProgram()
        Return MainHost.Main.Menu.MenuItems(0).MenuItems
    End Function

    ''' <summary>
    ''' A lesson file whose one entry, named as the file, is signed: refused while the key is missing.
    ''' </summary>
    Private Shared Function WriteLesson() As String
        Dim path As String = System.IO.Path.GetTempFileName()
        Using writer As New BinaryWriter(File.Create(path))
            writer.Write(1)
            CanvasTools.WriteUnicodeString(writer, System.IO.Path.GetFileNameWithoutExtension(path))
            writer.Write(200L) : writer.Write(20) : writer.Write(0) : writer.Write(CShort(10))
            writer.Write(New Byte(400) {})
        End Using
        Return path
    End Function

    ''' <summary>
    ''' The start on two sound pages, with item index of the player's File menu clicked while the
    ''' first plays; gives the modal windows the session showed, each seen by inspect, then closed.
    ''' </summary>
    Private Function ClickWhileThePagePlays(ByVal index As Integer, ByVal inspect As Action(Of Form)) As List(Of Form)
        StartUp.CreateSessionStore()
        StartUp.ProgramState.AdvanceAndRefresh()
        TestMedia.StartLesson(2, New String() {Sound, Sound})
        Using timer As Timer = TestMedia.After(300, Sub() FormRegistry.PlayerForm.Menu.MenuItems(0).MenuItems(index).PerformClick())
            Return TestMedia.CloseDialogs(Sub() StartUp.StartProgram(), inspect)
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        PathColumns.Paths = Paths
        TestMedia.EndLesson()
        File.Delete(Sound)
        SessionTests.RemoveTemporaryFolders(Folder)
    End Sub

    <Fact>
    Public Sub OpenTriesTheChosenLessonAndARefusedOneIsToldAndLeftOut()
        Dim items As Menu.MenuItemCollection = Start(1)
        Dim path As String = WriteLesson()
        ' Mono's file dialog opens on the desktop folder when it keeps no last folder, and warns
        ' in a box of its own when that folder is missing.
        Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.Desktop, Environment.SpecialFolderOption.DoNotVerify))
        ' The warning as language step 1 reads it from the strings file.
        WarningTexts.Warning = "refused"
        Dim message As String = Nothing
        Dim shown As List(Of Form) = TestMedia.CloseDialogs(Sub() items(0).PerformClick(),
            Sub(dialog)
                If dialog.GetType().Name = "MessageBoxForm" Then message = CStr(dialog.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(dialog))
                Dim name As ComboBox = dialog.Controls.OfType(Of ComboBox)().FirstOrDefault(Function(box) box.GetType() Is GetType(ComboBox) AndAlso box.DropDownStyle = ComboBoxStyle.DropDown)
                If name Is Nothing Then Return
                name.Text = path
                CType(dialog.AcceptButton, Button).PerformClick()
            End Sub)
        ' The file dialog, then the program's message: the entry's signature is refused.
        Assert.Equal(2, shown.Count)
        Assert.Equal("MessageBoxForm", shown(1).GetType().Name)
        Assert.Equal("refused", message)
        Assert.Equal(path, ArchiveInfo.FilePath)
        Assert.Equal(1, Catalog.EntryCount)
        Assert.False(RecorderState.IsActive)
        Assert.DoesNotContain(path, PathColumns.Paths)
        Assert.Equal(Cursors.Default, System.Windows.Forms.Cursor.Current)
        WarningTexts.Warning = Nothing
        File.Delete(path)
    End Sub

    <Fact>
    Public Sub RecentFilesOfTheLastSessionAreItemsThatOpenTheirFile()
        Dim missing As String = System.IO.Path.Combine(Folder, "missing.tbh")
        ' The last session's file, as the program saves it.
        RefreshHelper.Refresh()
        StartUp.CreateSessionStore()
        PathColumns.Paths(1) = missing
        For index As Integer = 2 To 8
            PathColumns.Paths(index) = ""
        Next
        PageCounters.SessionData.SaveSession(False)
        PathColumns.Paths(1) = Nothing
        Dim items As Menu.MenuItemCollection = Start(1)
        Assert.Equal(missing, items(2).Text)
        Assert.True(items(2).Visible)
        Assert.False(items(3).Visible)
        Assert.Single(TestMedia.CloseDialogs(Sub() items(2).PerformClick()))
        Assert.Equal(missing, ArchiveInfo.FilePath)
        Assert.Equal(missing, PathColumns.Paths(1))
    End Sub

    <Fact>
    Public Sub ZoomItemsSetTheBoardsZoomLevel()
        Dim zoom As MenuItem = Start(1)(13)
        Assert.Equal(21, zoom.MenuItems.Count)
        zoom.MenuItems(4).PerformClick()
        Assert.Equal(5, GameBoard.ZoomLevel)
        zoom.MenuItems(0).PerformClick()
        Assert.Equal(1.0F, GameBoard.ScaledZoom)
    End Sub

    <Fact>
    Public Sub PageItemsGoToTheirPage()
        Dim pages As MenuItem = Start(3)(15)
        Assert.Equal(3, pages.MenuItems.Count)
        Assert.Equal("  2", pages.MenuItems(1).Text)
        pages.MenuItems(1).PerformClick()
        Assert.Equal(2, GameBoard.CurrentPage)
        Assert.True(pages.MenuItems(1).Checked)
    End Sub

    <Fact>
    Public Sub SettingsShowsTheSettingsDialogModallyWithItsTexts()
        Dim items As Menu.MenuItemCollection = Start(1)
        Dim shown As List(Of Form) = TestMedia.CloseDialogs(Sub() items(18).PerformClick(),
            Sub(dialog)
                Assert.Same(FormHolder.SettingsDialog, dialog)
                ' What Load runs after the language step, on the texts that step leaves.
                With FormHolder.SettingsDialog
                    .Text1 = "Options"
                    .Options = {"a", "b", "c", "d", "", "f", "g", "h"}
                    .Text2 = "First list"
                    .List1 = {"1", "2", "3", "4", "5", "6"}
                    .List2 = {"x", "y"}
                    .ShowTexts()
                    Assert.Equal(7, .ContentPanel.Controls.OfType(Of CheckedListBox)().Single().Items.Count)
                    Assert.Equal(3, .ContentPanel.Controls.OfType(Of ListBox)().Count())
                    Assert.Equal({"Options", "First list"}, .ContentPanel.Controls.OfType(Of Label)().Select(Function(label) label.Text).ToArray())
                    .CloseButton.PerformClick()
                End With
            End Sub)
        Assert.IsType(Of SettingsForm)(Assert.Single(shown))
        Assert.Null(FormHolder.SettingsDialog)
    End Sub

    <Fact>
    Public Sub AboutShowsTheAboutDialogModallyWithItsTabsAndLinks()
        Start(1)
        Dim help As MenuItem = MainHost.Main.Menu.MenuItems(1)
        Dim shown As List(Of Form) = TestMedia.CloseDialogs(Sub() help.MenuItems(0).PerformClick(),
            Sub(dialog)
                Assert.Same(AboutForms.AboutForm, dialog)
                ' What Load runs after the language step, on the texts that step leaves: a link
                ' code before an underlined run becomes a link range with its address.
                With AboutForms.AboutForm
                    .IntroRtf = "{\rtf1\ansi{\fonttbl{\f0 Arial;}}\f0 See HHH_sns\ul site\ulnone  now.\par}"
                    .ReferenceRtf = "{\rtf1\ansi{\fonttbl{\f0 Arial;}}\f0 A\par}"
                    .FeatureRtf = .ReferenceRtf
                    .LicenseRtf = "{\rtf1\ansi{\fonttbl{\f0 Arial;}}\f0 HHH_vorbis\ul one\ulnone  and HHH_speex\ul two\ulnone .\par}"
                    .CreditRtf = .ReferenceRtf
                    .PrepareTabs()
                    Assert.Equal(5, .MainTabControl.TabPages.Count)
                    Assert.True(.Enabled)
                    Assert.Equal(ElapsedSeconds.Bounds.Location, .DesktopLocation)
                    Assert.True(.IntroText.ReadOnly)
                    Assert.StartsWith("See site now.", .IntroText.Text)
                    Assert.Equal({4}, .LinkStarts0)
                    Assert.Equal({7}, .LinkEnds0)
                    Assert.Equal({"http://www.sns.it"}, .LinkUrls0)
                    Assert.Equal({0, 8}, .LinkStarts3)
                    Assert.Equal({2, 10}, .LinkEnds3)
                    Assert.Equal({"http://www.vorbis.com", "http://www.speex.org"}, .LinkUrls3)
                    Assert.Null(.LinkStarts1)
                    ' The mouse handlers read the ranges of the tab shown.
                    Dim starts() As Integer = Nothing, ends() As Integer = Nothing, words() As String = Nothing
                    .MainTabControl.SelectedIndex = 3
                    .LoadLinkRanges(starts, ends, words)
                    Assert.Same(.LinkUrls3, words)
                    .ExitButton.PerformClick()
                End With
            End Sub)
        Assert.True(Assert.IsType(Of MainForm4)(Assert.Single(shown)).IsDisposed)
        Assert.Null(AboutForms.AboutForm)
    End Sub

    <Fact>
    Public Sub OptionsShowsTheOptionsDialogInThePlayerSession()
        Dim shown As List(Of Form) = ClickWhileThePagePlays(17, Sub(dialog) Assert.Same(OptionForms.OptionsDialog, dialog))
        Assert.IsType(Of OptionsDialog)(Assert.Single(shown))
        Assert.Null(OptionForms.OptionsDialog)
        Assert.True(MainHost.Main.Visible)
    End Sub

    <Fact>
    Public Sub PrintOpensThePrintLayoutDialogDuringThePageAndPrintsTheBoard()
        Dim page As Integer
        Dim printed As Integer
        Dim shown As List(Of Form) = ClickWhileThePagePlays(11,
            Sub(dialog)
                Assert.Same(DialogHost.Preview, dialog)
                page = GameBoard.CurrentPage
                ' What Load runs after the language step, with the text that step leaves; the
                ' lesson's board, as the loader leaves it, is laid out with no Retry/Cancel box.
                DialogHost.Preview._pagesSuffixFormat = " (HHH1 pages)"
                DialogHost.Preview.PrepareDialog()
                Assert.True(dialog.Enabled)
                Dim controller As New Printing.PreviewPrintController
                DialogHost.Preview.Document.PrintController = controller
                DialogHost.Preview.ActionButton.PerformClick()
                printed = controller.GetPreviewPageInfo().Length
            End Sub)
        Assert.IsType(Of PrintPreviewForm)(Assert.Single(shown))
        Assert.Equal(1, page)
        Assert.Equal(1, printed)
        Assert.False(LayerTable.MenuRequested)
    End Sub

    <Fact>
    Public Sub ExitClosesTheMainWindowAndSavesTheSession()
        Start(1)(20).PerformClick()
        Assert.True(MainHost.Main.IsDisposed)
        Assert.True(File.Exists(LabelPainter.GetDataPath(FormHolder.SessionFileName)))
    End Sub

End Class
