''' <summary>
''' The main window (MainHost.Main): the lesson list, the picture box the board and video are
''' drawn in, and the main menu, which MainWindowLauncher also clones onto the player window. The
''' player window takes its place while a lesson plays.
''' </summary>
Partial Friend Class MainWindow

    ''' <summary>
    ''' Pixel format of the off-screen buffers drawn into picVideo.
    ''' </summary>
    Friend ReadOnly PixelFormat As System.Drawing.Imaging.PixelFormat = System.Drawing.Imaging.PixelFormat.Format32bppPArgb
    Friend Mode As Integer

    Friend Sub ApplyTitle(ByVal title As String)
        Text = title
    End Sub

    Friend Sub SetMode(ByVal newMode As Integer)
        Mode = newMode
    End Sub

    Friend Sub RefreshLayout()
        PerformLayout()
    End Sub

    Friend Sub ShowContent()
        ContentArea.Visible = True
    End Sub

    Friend Sub RestoreLayout()
    End Sub

    Friend Sub StartTimer()
    End Sub

    Friend Sub UpdateMenus()
    End Sub

    Friend Sub UpdateStatus()
    End Sub

    Friend Sub ResumeView()
    End Sub

    Friend Sub ApplyScaledLayout()
    End Sub

    Friend Sub AnimatePageFlip(ByVal playSound As Integer, ByVal finishAfter As Integer)
    End Sub

    Friend Sub ToggleRedraw()
    End Sub

    Friend Sub UpdateCommands(ByVal refreshing As Boolean, ByVal page As Integer, ByVal updateTexts As Boolean, ByVal updateMessages As Boolean)
    End Sub

    Friend Sub RefreshList(ByVal refreshing As Boolean, ByVal page As Integer, ByVal updateTexts As Boolean, ByVal updateMessages As Boolean)
    End Sub

End Class
