Partial Friend Class StatusPanel

    ''' <summary>
    ''' Room above the bar for the value label.
    ''' </summary>
    Friend Const BarTop As Integer = 14
    Friend Const BarHeight As Integer = 5

    ''' <summary>
    ''' Puts the slider back to the start value of its type.
    ''' </summary>
    Friend Sub Reset()
        CurrentValue = StartValue()
        KnobDragging = False
        ClearLabel()
        Surface.Invalidate()
    End Sub

    Friend Sub UpdateStatus()
        Surface.Invalidate()
    End Sub

    Friend Sub ShowText(ByVal text As String)
        Label = text
        Surface.Invalidate()
    End Sub

    Friend Function StartValue() As Integer
        Select Case Surface.LineType
            Case 22, 24, LineTypeFrame
                Return SpeedSettings.StartValue
            Case 23
                Return LineSettings.StartValue
            Case LineTypeLayer
                Return GameBoard.LayerStart
            Case LineTypeScale
                Return GameBoard.ScaleStart
        End Select
        Return 1
    End Function

    ''' <summary>
    ''' The value range of each slider type, the same as UpdateValue uses.
    ''' </summary>
    Friend Sub GetRange(ByRef minimum As Integer, ByRef maximum As Integer)
        minimum = 1
        Select Case Surface.LineType
            Case 22, 24, LineTypeFrame
                minimum = 0
                maximum = 100
            Case 23
                maximum = PlayerState.LineTotal
            Case LineTypeLayer
                maximum = 19
            Case LineTypeScale
                maximum = 21
            Case LineTypeRange
                maximum = LookupTables.BlockSize
        End Select
        If maximum < minimum Then maximum = minimum
    End Sub

    ''' <summary>
    ''' The line and range sliders are enabled (option 29) only while there is more than one value
    ''' to choose: lines of the player, samples of the recording.
    ''' </summary>
    Friend Sub RefreshFlags()
        Dim minimum, maximum As Integer
        If Surface.LineType = 23 OrElse Surface.LineType = LineTypeRange Then
            GetRange(minimum, maximum)
            ColorPalette.Options(29) = maximum > minimum
        End If
    End Sub

    ''' <summary>
    ''' Holds CurrentValue inside the range of the slider type, then places the bar across the
    ''' surface and the knob over the value.
    ''' </summary>
    Friend Sub ValidateValues()
        Dim minimum, maximum As Integer
        GetRange(minimum, maximum)
        If CurrentValue < minimum Then CurrentValue = minimum
        If CurrentValue > maximum Then CurrentValue = maximum

        Dim knobWidth As Integer = SkinBoard.KnobWidth
        Dim knobHeight As Integer = SkinBoard.KnobHeight
        If Skins.Board.HandleBlue.Image IsNot Nothing Then
            knobWidth = Skins.Board.HandleBlue.Image.Width
            knobHeight = Skins.Board.HandleBlue.Image.Height
        End If
        Dim margin As Integer = knobWidth \ 2 + 1
        BarRect = New Rectangle(margin, BarTop, Math.Max(1, Surface.ClientRectangle.Width - 2 * margin), BarHeight)

        Dim x As Integer = SliderMath.ValueToPosition(CurrentValue, BarRect.Left, BarRect.Right - 1, minimum, maximum)
        KnobRect = New Rectangle(x - knobWidth \ 2, BarRect.Top + BarRect.Height \ 2 - knobHeight \ 2, knobWidth, knobHeight)
    End Sub

End Class
