''' <summary>
''' Two helpers over shared state. ResetRangeStart restores RangeStart.Value to the timer interval
''' for event kinds 10 and 3, or kind 6 when the selected cell's flags overlap mask 432. CountPaths
''' counts leading non-empty paths, at most eight.
''' </summary>
Module UiHelpers

    Friend Sub ResetRangeStart()
        If EventState.Kind = 10 OrElse EventState.Kind = 3 Then
            RangeStart.Value = TimerSettings.Interval
        End If

        If EventState.Kind = 6 AndAlso EncodingOptions.SelectedIndex <= GameBoard.CellFlags.Length - 1 AndAlso (GameBoard.CellFlags(EncodingOptions.SelectedIndex) And 432) <> 0 Then
            RangeStart.Value = TimerSettings.Interval
        End If
    End Sub

    Friend Sub CountPaths(ByRef count As Integer)
        count = 0

        For index As Integer = 1 To 8
            If PathColumns.Paths(index).Length <= 0 Then
                Exit For
            End If
            count = count + 1
        Next
    End Sub

End Module
