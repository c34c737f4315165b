''' <summary>
''' The culture check before the language steps.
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

End Class
