''' <summary>
''' The culture check before the language steps, and the settings window with the texts the
''' language step gives it.
''' </summary>
Public Class SetupTests

    <Fact>
    Public Sub UnknownCultureFallsBackToTheInstalledOne()
        Dim chosen As Integer = CryptoSettings.DefaultLcid
        Try
            CryptoSettings.DefaultLcid = 16
            PlayerRoutines.ValidateCulture()
            Assert.Equal(16, CryptoSettings.DefaultLcid)
            CryptoSettings.DefaultLcid = 1040
            PlayerRoutines.ValidateCulture()
            Assert.Equal(1040, CryptoSettings.DefaultLcid)
            CryptoSettings.DefaultLcid = 4242
            PlayerRoutines.ValidateCulture()
            Assert.Equal(Globalization.CultureInfo.InstalledUICulture.LCID, CryptoSettings.DefaultLcid)
        Finally
            CryptoSettings.DefaultLcid = chosen
        End Try
    End Sub

    <Fact>
    Public Sub SettingsWindowShowsItsLocalizedTexts()
        FormHolder.SettingsDialog = New SettingsForm
        Try
            With FormHolder.SettingsDialog
                .Text1 = "Options"
                .Options = {"a", "b", "c", "d", "", "f", "g", "h"}
                .Text2 = "First list"
                .List1 = {"1", "2", "3", "4", "5", "6"}
                .Text3 = Nothing
                .List2 = {"x", "y"}
                .ShowTexts()
                Dim options As CheckedListBox = .ContentPanel.Controls.OfType(Of CheckedListBox)().Single()
                Assert.Equal(7, options.Items.Count)
                Assert.Equal(3, .ContentPanel.Controls.OfType(Of ListBox)().Count())
                Assert.Equal({"Options", "First list"}, .ContentPanel.Controls.OfType(Of Label)().Select(Function(label) label.Text).ToArray())
            End With
        Finally
            FormHolder.SettingsDialog.Dispose()
            FormHolder.SettingsDialog = Nothing
        End Try
    End Sub

End Class
