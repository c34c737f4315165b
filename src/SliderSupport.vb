''' <summary>
''' The range slider in the main window's information bar, created with the main window.
''' </summary>
Friend Module StatusWindow
    Friend StatusPanel As StatusPanel
End Module

Friend Module SliderMath
    ''' <summary>
    ''' Maps x on the bar from left to right onto min to max, rounded; x outside the bar is held at
    ''' its ends. For example, x 50 on a bar from 0 to 100 gives 50 for 0-100 and 10 for 1-19.
    ''' </summary>
    Friend Function PositionToValue(ByVal x As Integer, ByVal left As Integer, ByVal right As Integer, ByVal minimum As Integer, ByVal maximum As Integer) As Integer
        If right <= left Then Return minimum
        If x < left Then x = left
        If x > right Then x = right
        Return minimum + CInt(Math.Round((x - left) * (maximum - minimum) / (right - left)))
    End Function

    ''' <summary>
    ''' The inverse of PositionToValue.
    ''' </summary>
    Friend Function ValueToPosition(ByVal value As Integer, ByVal left As Integer, ByVal right As Integer, ByVal minimum As Integer, ByVal maximum As Integer) As Integer
        If maximum <= minimum Then Return left
        If value < minimum Then value = minimum
        If value > maximum Then value = maximum
        Return left + CInt(Math.Round((value - minimum) * (right - left) / (maximum - minimum)))
    End Function
End Module

''' <summary>
''' What a slider drives: a start and an end value set while dragging, hover and cursor feedback
''' for one of its parts.
''' </summary>
Friend Class SliderTarget
    Friend StartValue As Integer
    Friend EndValue As Integer
    Friend Position As Integer
    Friend IsDragging As Boolean

    Friend Sub SetStart(ByVal value As Integer)
        StartValue = value
        Position = value
        IsDragging = True
    End Sub

    Friend Sub SetEnd(ByVal value As Integer)
        EndValue = value
        Position = value
    End Sub

    Friend Sub EndDrag(Optional ByVal value As Integer = Integer.MinValue)
        If value <> Integer.MinValue Then SetEnd(value)
        IsDragging = False
    End Sub

    Friend Sub HoverStart(Optional ByVal part As Integer = 0)
    End Sub

    Friend Sub HoverEnd(Optional ByVal part As Integer = 0)
    End Sub

    Friend Sub CursorOn(Optional ByVal part As Integer = 0)
    End Sub

    Friend Sub CursorOff(Optional ByVal part As Integer = 0)
    End Sub
End Class

Friend Module LineEditor
    Friend Current As New SliderTarget
End Module

Friend Module RangeEditor
    Friend Current As New SliderTarget
End Module

Friend Module LinePainter
    Friend Sub SetValue(ByVal kind As Integer, ByVal value As Integer)
    End Sub
End Module

Friend Module LayerSlicer
    Friend Sub SetLevel(ByVal level As Integer)
    End Sub

    Friend Sub Prepare(ByVal layer As Integer, ByVal slotRect As Rectangle)
    End Sub

    Friend Sub Slice(ByVal page As Integer)
    End Sub

    ''' <summary>
    ''' Masks run from 1 to count; existing masks are kept.
    ''' </summary>
    Friend Sub ResizeMasks(ByVal count As Integer)
        ReDim Preserve FrameCounter.Masks(count)
    End Sub
End Module

Friend Module ScaleSettings
    Friend Factor As Single = 1
End Module

Friend Module SpeedSettings
    Friend StartValue As Integer
End Module

Friend Module NumberFormat
    Friend Function FormatValue(ByVal value As Single) As String
        Return value.ToString("0.##")
    End Function
End Module

Friend Class SkinPart
    Friend Image As Image
End Class

''' <summary>
''' Knob images of the sliders: plain, blue and green, each with a lighter hover ("Hot") image;
''' "Off" is the greyed knob of a disabled slider.
''' </summary>
Friend Class SkinBoard
    Friend Const KnobWidth As Integer = 9
    Friend Const KnobHeight As Integer = 15
    Friend HandlePlain As SkinPart = MakeHandle(Color.Silver)
    Friend HandlePlainHot As SkinPart = MakeHandle(Color.Gainsboro)
    Friend HandleBlue As SkinPart = MakeHandle(Color.FromArgb(0, 128, 255))
    Friend HandleBlueHot As SkinPart = MakeHandle(Color.FromArgb(96, 176, 255))
    Friend HandleBlueOff As SkinPart = MakeHandle(Color.DarkGray)
    Friend HandleGreen As SkinPart = MakeHandle(Color.FromArgb(0, 160, 0))
    Friend HandleGreenHot As SkinPart = MakeHandle(Color.FromArgb(80, 208, 80))
    Friend HandleGreenOff As SkinPart = MakeHandle(Color.DarkGray)

    Private Shared Function MakeHandle(ByVal fill As Color) As SkinPart
        Dim knob As New Bitmap(KnobWidth, KnobHeight)
        Using g As Graphics = Graphics.FromImage(knob)
            Using brush As New SolidBrush(fill)
                g.FillRectangle(brush, 0, 0, KnobWidth - 1, KnobHeight - 1)
            End Using
            g.DrawRectangle(Pens.DimGray, 0, 0, KnobWidth - 1, KnobHeight - 1)
        End Using
        Return New SkinPart With {.Image = knob}
    End Function
End Class

Friend Module Skins
    Friend Board As New SkinBoard
End Module
