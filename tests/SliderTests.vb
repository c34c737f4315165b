''' <summary>
''' The range slider (StatusPanel, type 28) that the start puts in the main window's information bar.
''' </summary>
Public Class SliderTests

    Private Shared Function Mouse(ByVal x As Integer, ByVal y As Integer) As MouseEventArgs
        Return New MouseEventArgs(MouseButtons.Left, 1, x, y, 0)
    End Function

    ''' <summary>
    ''' Paints the slider as its surface's Paint does and gives the picture.
    ''' </summary>
    Private Shared Function Paint(ByVal slider As StatusPanel) As Bitmap
        Dim picture As New Bitmap(slider.Surface.Width, slider.Surface.Height)
        Using g As Graphics = Graphics.FromImage(picture)
            slider.Surface_Paint(slider.Surface, New PaintEventArgs(g, slider.Surface.ClientRectangle))
        End Using
        Return picture
    End Function

    ''' <summary>
    ''' Writes the track's recording, 16-bit mono at 100 samples a second, and replays it with the
    ''' right tool, which opens it.
    ''' </summary>
    Private Shared Sub OpenRecording(ByVal filePath As String, ByVal samples As Integer)
        TestMedia.WriteWaveFile(filePath, 100, 16, 2 * samples, 2 * samples)
        AudioTrimmer.Run()
    End Sub

    <Fact>
    Public Sub DraggedToTheMiddleGivesTheMiddleValue()
        MainHost.Main = Nothing
        Try
            StartUp.CreateWindows()
            Dim slider As StatusPanel = StatusWindow.StatusPanel
            Assert.Same(MainHost.Main.InfoBar, slider.Parent)
            ' The track's recording, as the lesson's track data name it.
            AppPaths.BaseFolder = Path.GetTempPath()
            DataPaths.SubFolder = ""
            TrackList.Names = {"rec" & Guid.NewGuid().ToString("N").Substring(0, 5) & ".wav"}
            ReDim TimeColumns.Entries(0)
            RecorderState.IsActive = True
            OpenRecording(AppPaths.Combine(2, TrackList.Names(0)), 1001)
            Assert.Equal(1001, LookupTables.BlockSize)
            ' The slider is drawn over the recording.
            Paint(slider).Dispose()
            Dim y As Integer = slider.BarRect.Top + 2
            Dim middle As Integer = (slider.BarRect.Left + slider.BarRect.Right - 1) \ 2
            slider.Surface_MouseDown(slider.Surface, Mouse(slider.KnobRect.Left + slider.KnobRect.Width \ 2, y))
            Assert.Equal(1, RangeEditor.Current.StartValue)
            slider.Surface_MouseMove(slider.Surface, Mouse(middle, y))
            slider.Surface_MouseUp(slider.Surface, Mouse(middle, y))
            Assert.InRange(slider.CurrentValue, 500, 501)
            Assert.Equal(slider.CurrentValue, RangeEditor.Current.EndValue)
            Assert.False(RangeEditor.Current.IsDragging)

            ' Enabled: the bar is filled green up to the knob, grey after it.
            Using picture As Bitmap = Paint(slider)
                Assert.True(ColorPalette.Options(29))
                Assert.Equal(slider.GreenFillColor.ToArgb(), picture.GetPixel(slider.BarRect.Left + 2, y).ToArgb())
                Assert.Equal(slider.ActiveBackColor.ToArgb(), picture.GetPixel(slider.BarRect.Right - 3, y).ToArgb())
            End Using

            ' A recording of one sample leaves nothing to choose: the slider is greyed.
            OpenRecording(EncodingOptions.WaveFilePath, 1)
            Using picture As Bitmap = Paint(slider)
                Assert.False(ColorPalette.Options(29))
                Assert.Equal(slider.InactiveBackColor.ToArgb(), picture.GetPixel(slider.BarRect.Right - 3, y).ToArgb())
            End Using
            Assert.Equal(1, slider.CurrentValue)

            ' Hovering the bar shows the time of the sample under the mouse, at the recording's 100
            ' samples a second; leaving the slider clears it.
            OpenRecording(EncodingOptions.WaveFilePath, 1001)
            slider.Surface_MouseMove(slider.Surface, Mouse(slider.BarRect.Right - 1, y))
            Assert.Equal("00:10.0", slider.Label)
            slider.Surface_MouseLeave(slider.Surface, EventArgs.Empty)
            Assert.Equal("", slider.Label)
            ' The position and length of the recording are written under the bar in full, down to
            ' the lower half of the text.
            Using picture As Bitmap = Paint(slider)
                Dim inked As Integer = 0
                For x As Integer = slider.BarRect.Right \ 2 To picture.Width - 1
                    For y2 As Integer = 30 To picture.Height - 1
                        If picture.GetPixel(x, y2).ToArgb() <> picture.GetPixel(0, y2).ToArgb() Then inked += 1
                    Next
                Next
                Assert.True(inked > 0)
            End Using

            slider.CurrentValue = 700
            slider.Reset()
            Assert.Equal(1, slider.CurrentValue)
        Finally
            TestMedia.CloseWindows()
            LookupTables.BlockSize = 0
            If EncodingOptions.WaveFilePath IsNot Nothing Then System.IO.File.Delete(EncodingOptions.WaveFilePath)
            EncodingOptions.WaveFilePath = Nothing
            EncodingOptions.PlayFileName = Nothing
            RecorderState.IsActive = False
            TrackList.Names = Nothing
            TimeColumns.Entries = Nothing
            AppPaths.BaseFolder = Nothing
            AudioFormat.BlockAlign = 0
            AudioFormat.FormatType = 0
            ColorPalette.Options(29) = False
            RangeEditor.Current = New SliderTarget
        End Try
    End Sub

End Class
