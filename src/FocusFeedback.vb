' Hover, focus and skin feedback shared by the tool windows (MainForm3, MainForm4, NavigationForm,
' PrintPreviewForm, PageViewerForm and the player): one helper per role.

Friend Module FocusAnimator
    ''' <summary>
    ''' kind 1 = got focus, 2 = lost focus, 3 = pointer entered, 4 = pointer left. The caller has
    ''' already updated its hovered and focused fields; the marks around ctl are repainted by its
    ''' parent's Paint handler (HighlightPainter.Draw).
    ''' </summary>
    Friend Sub Animate(ByVal kind As Integer, ByVal ctl As Control, ByVal hovered As Control, ByVal focused As Control)
        If ctl Is Nothing OrElse ctl.Parent Is Nothing Then Exit Sub
        Dim area As Rectangle = ctl.Bounds
        area.Inflate(HighlightPainter.MarkMargin + 2, HighlightPainter.MarkMargin + 2)
        ctl.Parent.Invalidate(area)
    End Sub

    Friend Sub Animate(ByVal kind As Integer, ByVal layer As Integer)
    End Sub

    Friend Sub Begin(ByVal kind As Integer, ByVal duration As Integer)
    End Sub

    Friend Sub [Stop]()
    End Sub

    Friend Sub Reset(ByVal first As Integer, ByVal last As Integer)
    End Sub

    Friend Sub PlayCue(ByVal cue As Integer, ByVal index As Integer)
    End Sub
End Module

Friend Module HighlightPainter
    ''' <summary>
    ''' Pixels between a control and the mark drawn around it.
    ''' </summary>
    Friend Const MarkMargin As Integer = 2

    ''' <summary>
    ''' Draws on the parent's Graphics g: kind 1 the focus mark around ctl, kind 2 the hover mark
    ''' (left out on the focused control, which already has its mark).
    ''' </summary>
    Friend Sub Draw(ByVal kind As Integer, ByVal g As Graphics, ByVal ctl As Control, ByVal focused As Control)
        If ctl Is Nothing Then Exit Sub
        Dim area As Rectangle = ctl.Bounds
        area.Inflate(MarkMargin, MarkMargin)
        If kind = 1 Then
            ControlPaint.DrawFocusRectangle(g, area)
        ElseIf ctl IsNot focused Then
            g.DrawRectangle(SystemPens.Highlight, area.X, area.Y, area.Width - 1, area.Height - 1)
        End If
    End Sub
End Module

''' <summary>
''' The skin's per-control images: a control gets image imageIndex of image set setId while the
''' pointer is over it (disabled controls pass the odd index after their own).
''' </summary>
Friend Class SkinImages
    ''' <summary>
    ''' The skin's image sets by id, filled when a skin is loaded.
    ''' </summary>
    Friend Sets As New Dictionary(Of Integer, ImageList)

    Friend Sub ApplyImage(ByVal ctl As Control, ByVal kind As Integer, ByVal animate As Boolean, ByVal setId As Integer, ByVal imageIndex As Integer)
        Dim images As ImageList = Nothing
        If Not Sets.TryGetValue(setId, images) OrElse imageIndex >= images.Images.Count Then Exit Sub
        ctl.BackgroundImage = images.Images(imageIndex)
        ctl.BackgroundImageLayout = ImageLayout.Stretch
        Shown = ctl
    End Sub

    ''' <summary>
    ''' The control that shows the image ApplyImage gave it last; Nothing when none does.
    ''' </summary>
    Friend Shown As Control

    ''' <summary>
    ''' The pointer left: the control that shows a skin image loses it.
    ''' </summary>
    Friend Sub ResetStatus()
        If Shown Is Nothing Then Exit Sub
        Shown.BackgroundImage = Nothing
        Shown = Nothing
    End Sub
End Class

Friend Module SkinManager
    Friend Current As New SkinImages
End Module

Friend Module HoverFeedback
    Friend Sub Notify()
    End Sub
End Module

Friend Module ResetFormLayout
    Friend Layout As Integer

    Friend Sub Apply()
    End Sub

    Friend Function GetLayout(ByVal index As Integer) As Integer
        Return Layout
    End Function

    Friend Sub GetBounds(ByRef first As Integer, ByRef last As Integer)
    End Sub
End Module

Friend Module ActivityMonitor
    ''' <summary>
    ''' Environment.TickCount at the last activation of a tool window.
    ''' </summary>
    Friend LastTouch As Integer

    Friend Sub Touch()
        LastTouch = Environment.TickCount
    End Sub
End Module

Friend Module ScreenFitter
    ''' <summary>
    ''' Gives bounds the size of form and moves it into the working area of its screen; an empty
    ''' rectangle is first centred on the primary screen.
    ''' </summary>
    Friend Sub FitToScreen(ByVal horizontalMode As Integer, ByVal verticalMode As Integer, ByVal form As Form, ByRef bounds As Rectangle)
        Dim area As Rectangle
        If bounds.IsEmpty Then
            area = Screen.PrimaryScreen.WorkingArea
            bounds.Location = New Point(area.Left + (area.Width - form.Width) \ 2, area.Top + (area.Height - form.Height) \ 2)
        End If
        bounds.Size = form.Size
        area = Screen.FromRectangle(bounds).WorkingArea
        If bounds.Right > area.Right Then bounds.X = area.Right - bounds.Width
        If bounds.Bottom > area.Bottom Then bounds.Y = area.Bottom - bounds.Height
        If bounds.Left < area.Left Then bounds.X = area.Left
        If bounds.Top < area.Top Then bounds.Y = area.Top
    End Sub
End Module
