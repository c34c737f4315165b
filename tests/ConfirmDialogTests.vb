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
            TestMedia.CloseWindows()
        End Try
    End Sub

    ''' <summary>
    ''' Enter answers Yes and Escape answers No, as the form's dialog keys.
    ''' </summary>
    <Fact>
    Public Sub EnterAnswersYesAndEscapeNo()
        StartUp.CreateWindows()
        Try
            For Each answer As KeyValuePair(Of Keys, DialogResult) In {New KeyValuePair(Of Keys, DialogResult)(Keys.Enter, DialogResult.Yes), New KeyValuePair(Of Keys, DialogResult)(Keys.Escape, DialogResult.No)}
                Using dialog As New ConfirmDialog()
                    RemoveHandler dialog.Load, AddressOf dialog.ConfirmDialog_Load
                    AddHandler dialog.Load, Sub() dialog.PrepareDialog()
                    dialog.Show()
                    GetType(Form).GetMethod("ProcessDialogKey", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(dialog, New Object() {answer.Key})
                    Assert.Equal(answer.Value, dialog.DialogResult)
                    Assert.True(dialog.IsDisposed)
                End Using
            Next
        Finally
            TestMedia.CloseWindows()
        End Try
    End Sub

End Class
