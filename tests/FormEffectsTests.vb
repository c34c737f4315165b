''' <summary>
''' The fade the player session runs when a window comes up (FormEffects.FadeIn).
''' </summary>
Public Class FormEffectsTests

    <Fact>
    Public Sub FadeInEndsOpaqueWithTheContentPaintedAtEveryStep()
        Dim window As New Form()
        Dim content As New Panel With {.Dock = DockStyle.Fill}
        Dim paints As Integer
        AddHandler content.Paint, Sub() paints += 1
        window.Controls.Add(content)
        Try
            window.Show()
            paints = 0
            FormEffects.FadeIn(window, content)
            Assert.Equal(1.0, window.Opacity, 2)
            Assert.True(paints >= 10)
        Finally
            window.Dispose()
        End Try
    End Sub

End Class
