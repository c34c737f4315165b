''' <summary>
''' The Yes/No dialog (ConfirmDialog).
''' </summary>
Public Class ConfirmDialogTests

    <Fact>
    Public Sub CentredOverTheContentAreaWithYesFirstAndItsAnswerKept()
        StartUp.CreateWindows()
        MainHost.Main.Bounds = New Rectangle(40, 30, 700, 500)
        TimerSettings.ConfirmForm = New ConfirmDialog()
        Dim dialog As ConfirmDialog = TimerSettings.ConfirmForm
        Try
            dialog.PrepareDialog()
            Dim area As Rectangle = MainHost.Main.RectangleToScreen(MainHost.Main.ContentArea.Bounds)
            Assert.Equal(area.Left + (area.Width - dialog.Width) \ 2, dialog.Left)
            Assert.Equal(area.Top + (area.Height - dialog.Height) \ 2, dialog.Top)
            Assert.True(dialog.Enabled)
            Assert.Same(dialog.YesButton, dialog.ActiveControl)
            Dim handle As IntPtr = dialog.Handle
            dialog.NoButton_Click(dialog.NoButton, EventArgs.Empty)
            Assert.Equal(DialogResult.No, dialog.DialogResult)
            Assert.True(dialog.IsDisposed)
        Finally
            dialog.Dispose()
            TimerSettings.ConfirmForm = Nothing
            FormRegistry.PlayerForm.Dispose()
            MainHost.Main.Dispose()
            FormRegistry.PlayerForm = Nothing
            MainHost.Main = Nothing
        End Try
    End Sub

End Class
