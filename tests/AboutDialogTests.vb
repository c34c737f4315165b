''' <summary>
''' The About dialog (MainForm4): its five text tabs, the links marked in their texts, and Exit.
''' </summary>
Public Class AboutDialogTests

    <Fact>
    Public Sub MarkedLinksBecomeRangesWithTheirAddressesAndExitCloses()
        StartUp.CreateWindows()
        AboutForms.AboutForm = New MainForm4()
        Dim about As MainForm4 = AboutForms.AboutForm
        Try
            ' The texts as the language step leaves them: a link code before an underlined run.
            about.IntroRtf = "{\rtf1\ansi{\fonttbl{\f0 Arial;}}\f0 See HHH_sns\ul site\ulnone  now.\par}"
            about.ReferenceRtf = "{\rtf1\ansi{\fonttbl{\f0 Arial;}}\f0 A\par}"
            about.FeatureRtf = about.ReferenceRtf
            about.LicenseRtf = "{\rtf1\ansi{\fonttbl{\f0 Arial;}}\f0 HHH_vorbis\ul one\ulnone  and HHH_speex\ul two\ulnone .\par}"
            about.CreditRtf = about.ReferenceRtf
            ' Load runs on a window with its handle; the marks are read from the text's formatting.
            Dim handle As IntPtr = about.Handle
            about.PrepareTabs()
            Assert.Equal(5, about.MainTabControl.TabPages.Count)
            Assert.True(about.Enabled)
            Assert.Equal(ElapsedSeconds.Bounds.Location, about.DesktopLocation)
            Assert.True(about.IntroText.ReadOnly)
            Assert.StartsWith("See site now.", about.IntroText.Text)
            Assert.Equal(New Integer() {4}, about.KeywordStarts0)
            Assert.Equal(New Integer() {7}, about.KeywordEnds0)
            Assert.Equal(New String() {"http://www.sns.it"}, about.KeywordWords0)
            Assert.Equal(New Integer() {0, 8}, about.KeywordStarts3)
            Assert.Equal(New Integer() {2, 10}, about.KeywordEnds3)
            Assert.Equal(New String() {"http://www.vorbis.com", "http://www.speex.org"}, about.KeywordWords3)
            Assert.Null(about.KeywordStarts1)
            ' The mouse handlers read the ranges of the tab shown.
            Dim starts() As Integer = Nothing, ends() As Integer = Nothing, words() As String = Nothing
            about.MainTabControl.SelectedIndex = 3
            about.LoadHighlightSets(starts, ends, words)
            Assert.Same(about.KeywordWords3, words)
            about.OnExitClick(about.ExitButton, EventArgs.Empty)
            Assert.True(about.IsDisposed)
        Finally
            about.Dispose()
            AboutForms.AboutForm = Nothing
            ElapsedSeconds.Bounds = Rectangle.Empty
            FormRegistry.PlayerForm.Dispose()
            MainHost.Main.Dispose()
            FormRegistry.PlayerForm = Nothing
            MainHost.Main = Nothing
        End Try
    End Sub

End Class
