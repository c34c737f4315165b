''' <summary>
''' Playing a page (General.RunPage): its media, the keys during the page, and its result codes.
''' </summary>
Public Class PageTests

    <Fact>
    Public Sub PageWithSoundThatEndsGivesFour()
        Dim sound As String = TestMedia.WriteWave(300)
        Dim result As Integer
        Dim started, ended As Long
        Try
            TestMedia.StartLesson(2)
            PageMedia.SoundFiles(1) = sound
            GameBoard.SoundSync = True
            Clock.GetTicks(started)
            General.RunPage(1, 1, 0, -1, result)
            Clock.GetTicks(ended)
            Assert.Equal(4, result)
            Assert.InRange(ended - started, 250, 3000)
            Assert.False(SoundState.Active)
            Assert.False(AudioLoader.IsValid(Unused.Handle))
        Finally
            TestMedia.EndLesson()
            File.Delete(sound)
        End Try
    End Sub

    <Fact>
    Public Sub PageWithNothingToPlayGivesFourAtOnce()
        Dim result As Integer
        Try
            TestMedia.StartLesson(2)
            General.RunPage(1, 1, 0, -1, result)
            Assert.Equal(4, result)
            result = 0
            PageMedia.SoundFiles(2) = "x.wav"
            General.RunPage(2, 2, 0, 3, result)
            Assert.Equal(4, result)
        Finally
            TestMedia.EndLesson()
        End Try
    End Sub

    <Fact>
    Public Sub EscapeGivesThreeAndWinsOverNext()
        Dim sound As String = TestMedia.WriteWave(5000)
        Dim result As Integer
        Try
            TestMedia.StartLesson(3)
            PageMedia.SoundFiles(1) = sound
            NavState.EscapePressed = True
            PointerLayout.NextPressed = True
            General.RunPage(1, 1, 0, -1, result)
            Assert.Equal(3, result)
            Assert.Equal(1, GameBoard.CurrentPage)
        Finally
            TestMedia.EndLesson()
            File.Delete(sound)
        End Try
    End Sub

    <Fact>
    Public Sub NextMovesToTheNextPageAndGivesOne()
        Dim sound As String = TestMedia.WriteWave(5000)
        Dim result As Integer
        Try
            TestMedia.StartLesson(3)
            PageMedia.SoundFiles(1) = sound
            PointerLayout.NextPressed = True
            General.RunPage(1, 1, 0, -1, result)
            Assert.Equal(1, result)
            Assert.Equal(2, GameBoard.CurrentPage)
        Finally
            TestMedia.EndLesson()
            File.Delete(sound)
        End Try
    End Sub

End Class
