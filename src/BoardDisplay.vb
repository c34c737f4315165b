' Board-display routines that act through shared module state rather than return values.
' ApplySelectedStyle copies one style entry's panel colors into shared fields and repaints.
' OrderPieces regroups the board's parallel piece arrays by kind. ShowStyleButtons picks the style
' index from the pieces, builds a font from that entry and lays out the two buttons.
' ApplyCellColors fills per-cell color arrays according to whichever display-mode flags are set,
' and AdjustColor rescales a color's saturation and lightness through an RGB to HSL round trip.
Imports System.IO

Module BoardDisplay

    ''' <summary>
    ''' Loads text 47 into SoundAssets.MessageText, records the same id in StorageTable.MessageId
    ''' and sets view mode 6. It then applies the selected style's panel colors and repaints.
    ''' </summary>
    Friend Sub ApplySelectedStyle()
        Dim styleIndex As Integer
        Dim messageText As String = Nothing

        ' StyleTable.Entries is indexed directly with this value, so it must be a valid index into
        ' that array. ShowStyleButtons is one routine that sets it.
        styleIndex = GameBoard.SelectedStyleIndex
        TextLoader.Load(47, messageText)
        StorageTable.MessageId = 47
        SoundAssets.MessageText = messageText
        ViewState.Mode = 6
        ' The three panel colors are assigned before BoardPainter.RedrawAll so that the repaint
        ' already draws with the new style.
        PanelStyle.BackColor = StyleTable.Entries(styleIndex).PanelBackColor
        ColorState.ForeColor = StyleTable.Entries(styleIndex).PanelForeColor
        StyleState.LineColor = StyleTable.Entries(styleIndex).PanelLineColor
        BoardPainter.RedrawAll()
        BoardState.NeedsRedraw = True
    End Sub


    ''' <summary>
    ''' Stable partition of the parallel PieceKinds/PieceValues arrays, with values travelling with
    ''' their kinds. Kinds 1-3 come first, kind 4 only when mode is 1, then kinds 5-7, each group in
    ''' original order. Example: kinds 5,1,4,2 with mode 1 become 1,2,4,5. Pieces not picked by any
    ''' pass are not copied, so their trailing slots receive the array default 0. With mode 0 the
    ''' same input becomes 1,2,5,0.
    ''' </summary>
    Friend Sub OrderPieces(ByVal mode As Integer)
        Dim count As Integer
        Dim values() As Integer
        Dim index As Integer

        ' Zero or negative counts return before any array is allocated, leaving the board
        ' untouched.
        If GameBoard.PieceCount <= 0 Then
            Exit Sub
        End If

        Dim kind As Integer
        Dim value As Integer
        ' VB array bounds are upper bounds, so both arrays get PieceCount+1 slots and the 1-based
        ' loops fit. Slot 0 is unused.
        Dim kinds(GameBoard.PieceCount) As Integer
        values = New Integer(GameBoard.PieceCount) {}
        count = 0

        For index = 1 To GameBoard.PieceCount
            kind = GameBoard.PieceKinds(index)
            value = GameBoard.PieceValues(index)
            If kind = 1 OrElse kind = 2 OrElse kind = 3 Then
                count += 1
                kinds(count) = kind
                values(count) = value
            End If
        Next

        ' The later passes run only when the first pass did not already take every piece.
        If count <> GameBoard.PieceCount Then
            If mode = 1 Then
                For index = 1 To GameBoard.PieceCount
                    kind = GameBoard.PieceKinds(index)
                    value = GameBoard.PieceValues(index)
                    If kind = 4 Then
                        count += 1
                        kinds(count) = kind
                        values(count) = value
                    End If
                Next
            End If
            ' Rechecked after the kind-4 pass, so the 5-7 pass is skipped once the count is
            ' complete.
            If count <> GameBoard.PieceCount Then
                For index = 1 To GameBoard.PieceCount
                    kind = GameBoard.PieceKinds(index)
                    value = GameBoard.PieceValues(index)
                    If kind = 5 OrElse kind = 6 OrElse kind = 7 Then
                        count += 1
                        kinds(count) = kind
                        values(count) = value
                    End If
                Next
            End If
        End If

        ' Overwrites every board slot from 1 to PieceCount, including any slot that was left at 0
        ' above.
        For index = 1 To GameBoard.PieceCount
            GameBoard.PieceKinds(index) = kinds(index)
            GameBoard.PieceValues(index) = values(index)
        Next
    End Sub


    ''' <summary>
    ''' Builds one Font from the selected style entry and gives it to both buttons. It places and
    ''' colors the confirm and back buttons, focuses the back button, and scrolls the overlay page
    ''' so its start marker reaches the top.
    ''' </summary>
    Friend Sub ShowStyleButtons()
        Dim style As FontStyle
        Dim buttonFont As Font
        Dim index As Integer

        ' Exit For makes the first kind-6 piece win. With no kind-6 piece, the previous
        ' SelectedStyleIndex stays in effect.
        For i As Integer = 1 To GameBoard.PieceCount
            If GameBoard.PieceKinds(i) = 6 Then
                GameBoard.SelectedStyleIndex = GameBoard.PieceValues(i)
                Exit For
            End If
        Next

        index = GameBoard.SelectedStyleIndex

        With StyleTable.Entries(index)
            ' Bold and italic flags are OR-ed together, so an entry with both set yields Bold Or
            ' Italic.
            style = FontStyle.Regular
            If .FontBold Then
                style = style Or FontStyle.Bold
            End If
            If .FontItalic Then
                style = style Or FontStyle.Italic
            End If
            buttonFont = New Font(.FontName, GameBoard.ButtonFontSize, style)
        End With

        ' BringToFront runs before Visible is set, so each button appears above any control that
        ' overlaps its bounds.
        With AppForms.BoardForm.ConfirmButton
            .Bounds = GameBoard.ConfirmBounds
            .BackColor = StyleTable.Entries(index).ButtonBackColor
            .ForeColor = StyleTable.Entries(index).ButtonForeColor
            .Font = buttonFont
            .Text = ButtonCaptions.ConfirmCaption
            .BringToFront()
            .Visible = True
        End With

        With AppForms.BoardForm.BackButton
            .Bounds = GameBoard.BackBounds
            .BackColor = StyleTable.Entries(index).ButtonBackColor
            .ForeColor = StyleTable.Entries(index).ButtonForeColor
            .Font = buttonFont
            .Text = DisplayDefaults.ThemeName
            .BringToFront()
            .Visible = True
            ' Select makes the back button hold keyboard focus after this routine runs.
            .Select()
        End With

        ' This clears only the local reference. Both buttons still use the same Font object.
        buttonFont = Nothing

        With RefreshOverlay.Page
            ' The AutoScrollPosition getter returns negative offsets, so Top minus Y is the
            ' marker's position within the scrolled content. Example: scrolled 100 down with the
            ' marker's Top at 50 gives 150, and setting that scrolls the marker to the top.
            .ScrollPanel.AutoScrollPosition = New Point(0, .StartMarker.Top - .ScrollPanel.AutoScrollPosition.Y)
        End With
    End Sub


    ''' <summary>
    ''' Returns element 1 of four arrays through ByRef parameters. Index 1 is the first used slot,
    ''' matching the 1-based loops in this module.
    ''' </summary>
    Friend Sub GetFirstEntries(ByRef position As Long, ByRef row As Integer, ByRef width As Integer, ByRef flags As Short)
        position = PageState.Offsets(1)
        row = GameBoard.StartRows(1)
        width = ColumnData.Widths(1)
        flags = ShortData.Flags(1)
    End Sub


    Friend Sub ClearSound()
        SoundAssets.CurrentClip = Nothing
    End Sub


    ''' <summary>
    ''' Not binds tighter than And, and And tighter than Or, so this is (not pinned and visible) or
    ''' pinned, which equals pinned or visible. And/Or do not short-circuit, so Instance.Visible is
    ''' read even when pinned.
    ''' </summary>
    Friend Function IsOverlayVisible() As Boolean
        Return Not OverlayState.Pinned And RefreshOverlay.Instance.Visible Or OverlayState.Pinned
    End Function


    ''' <summary>
    ''' Reallocates both color arrays on every call. When ColorMode is on, each enabled sub-mode
    ''' rewrites every cell in turn, so the last enabled loop (HighlightAll) takes precedence. When
    ''' no branch runs, the cells keep the default empty Color.
    ''' </summary>
    Friend Sub ApplyCellColors(ByVal selected As Integer)
        Dim current As Integer
        Dim foreColor As Color
        Dim backColor As Color
        Dim index As Integer
        Dim grouped As Boolean
        Dim cellCount As Integer = GameBoard.CellCount

        ' New Color(cellCount) gives cellCount+1 elements, so cells are addressed 1 to cellCount.
        CellTable.BackColors = New Color(cellCount) {}
        ClipLimits.ForeColors = New Color(cellCount) {}

        If ColorMode.Enabled Then
            If RenderFlags.ShowMarks Then
                For index = 1 To cellCount
                    ' The two tests are complementary, so both colors are set before every store
                    ' and nothing carries over from the previous cell.
                    If index = selected Then
                        backColor = ItemValues.SelectedBack
                        foreColor = SelectionColors.ForeColor
                    End If
                    If index <> selected Then
                        If Not GameBoard.Marked(index) Then
                            backColor = NormalColors.BackColor
                            foreColor = VideoSettings.NormalForeColor
                        End If
                        If GameBoard.Marked(index) Then
                            backColor = OrderColumns.MarkedBackColor
                            foreColor = MarkedColors.ForeColor
                        End If
                    End If
                    CellTable.BackColors(index) = backColor
                    ClipLimits.ForeColors(index) = foreColor
                Next
            End If

            If CursorMode.IsActive Then
                ' This loop compares against current, as read from the tracker, in place of
                ' selected, and tests Visited in place of Marked.
                CursorHost.Tracker.GetCurrent(current)
                For index = 1 To cellCount
                    If index = current Then
                        backColor = ItemValues.SelectedBack
                        foreColor = SelectionColors.ForeColor
                    End If
                    If index <> current Then
                        If Not GameBoard.Visited(index) Then
                            backColor = NormalColors.BackColor
                            foreColor = VideoSettings.NormalForeColor
                        End If
                        If GameBoard.Visited(index) Then
                            backColor = OrderColumns.MarkedBackColor
                            foreColor = MarkedColors.ForeColor
                        End If
                    End If
                    CellTable.BackColors(index) = backColor
                    ClipLimits.ForeColors(index) = foreColor
                Next
            End If

            ' ActiveGroup -1 means the selected cell is highlighted unless it is grouped.
            ' Otherwise the cell numbered ActiveGroup is highlighted and selected is ignored.
            ' Example: ActiveGroup 3, selected 5, cell 5 not grouped gives normal colors. Grouped
            ' cells always get the marked colors.
            If GroupMode.Enabled Then
                For index = 1 To cellCount
                    grouped = GameBoard.Grouped(index)
                    If GameBoard.ActiveGroup = -1 Then
                        If Not grouped Then
                            If index = selected Then
                                backColor = ItemValues.SelectedBack
                                foreColor = SelectionColors.ForeColor
                            End If
                            If index <> selected Then
                                backColor = NormalColors.BackColor
                                foreColor = VideoSettings.NormalForeColor
                            End If
                        End If
                        If grouped Then
                            backColor = OrderColumns.MarkedBackColor
                            foreColor = MarkedColors.ForeColor
                        End If
                    End If
                    If GameBoard.ActiveGroup <> -1 Then
                        If index = GameBoard.ActiveGroup Then
                            If Not grouped Then
                                backColor = ItemValues.SelectedBack
                                foreColor = SelectionColors.ForeColor
                            End If
                            If grouped Then
                                backColor = OrderColumns.MarkedBackColor
                                foreColor = MarkedColors.ForeColor
                            End If
                        End If
                        If index <> GameBoard.ActiveGroup Then
                            If Not grouped Then
                                backColor = NormalColors.BackColor
                                foreColor = VideoSettings.NormalForeColor
                            End If
                            If grouped Then
                                backColor = OrderColumns.MarkedBackColor
                                foreColor = MarkedColors.ForeColor
                            End If
                        End If
                    End If
                    CellTable.BackColors(index) = backColor
                    ClipLimits.ForeColors(index) = foreColor
                Next
            End If

            ' Every cell except selected gets the marked colors, overriding any earlier loop
            ' because this one runs last.
            If StyleState.HighlightAll Then
                For index = 1 To cellCount
                    If index = selected Then
                        backColor = ItemValues.SelectedBack
                        foreColor = SelectionColors.ForeColor
                    End If
                    If index <> selected Then
                        backColor = OrderColumns.MarkedBackColor
                        foreColor = MarkedColors.ForeColor
                    End If
                    CellTable.BackColors(index) = backColor
                    ClipLimits.ForeColors(index) = foreColor
                Next
            End If
        ElseIf PlainMode.Enabled Then
            ' Both branches assign the same pair, so every cell gets PlainBackColor and
            ' OverlayColor whether or not it is selected.
            For index = 1 To cellCount
                If index = selected Then
                    backColor = SizeColumns.PlainBackColor
                    foreColor = ViewerSettings.OverlayColor
                End If
                If index <> selected Then
                    backColor = SizeColumns.PlainBackColor
                    foreColor = ViewerSettings.OverlayColor
                End If
                CellTable.BackColors(index) = backColor
                ClipLimits.ForeColors(index) = foreColor
            Next
        End If
    End Sub


    ''' <summary>
    ''' Converts to HSL, scales saturation and lightness by the factors, clamps both to 0-1 and
    ''' converts back with alpha 255, so source alpha is dropped. Example: pure red with factors 1
    ''' and 0.5 gives L 0.25, S 1, hue 0, high 0.5, low 0, and a result of R 128 (CInt rounds 127.5
    ''' to even), G 0, B 0.
    ''' </summary>
    Friend Sub AdjustColor(ByVal source As Color, ByVal saturationFactor As Single, ByVal lightnessFactor As Single, ByRef result As Color)
        Dim newRed As Single
        Dim newSaturation As Single
        Dim newBlue As Single
        Dim saturation As Single
        Dim lightness As Single
        Dim minValue As Single
        Dim maxValue As Single
        Dim low As Single
        Dim hue As Single
        Dim high As Single
        Dim newGreen As Single
        Dim newLightness As Single
        Dim red As Single = source.R / 255.0F
        Dim green As Single = source.G / 255.0F
        Dim blue As Single = source.B / 255.0F

        minValue = red
        If green < minValue Then
            minValue = green
        End If
        If blue < minValue Then
            minValue = blue
        End If

        maxValue = red
        If green > maxValue Then
            maxValue = green
        End If
        If blue > maxValue Then
            maxValue = blue
        End If

        ' Lightness is the midpoint of the largest and smallest channel.
        lightness = (maxValue + minValue) / 2.0F

        If minValue = maxValue Then
            saturation = 0.0F
        End If
        If minValue <> maxValue Then
            ' Neither denominator can be zero here. Min differs from max, so max+min is above 0,
            ' and it is below 2 because both cannot be 1.
            If lightness <= 0.5F Then
                saturation = (maxValue - minValue) / (maxValue + minValue)
            End If
            If lightness > 0.5F Then
                saturation = (maxValue - minValue) / (2.0F - (maxValue + minValue))
            End If
        End If

        If minValue = maxValue Then
            hue = 0.0F
        End If
        If minValue <> maxValue Then
            ' These are separate Ifs, so when two channels tie for the maximum the later branch
            ' overwrites, but both formulas give the same hue. Example: red = green = 1, blue 0
            ' gives 1 either way, which is 60 degrees.
            If maxValue = red Then
                hue = 0.0F + (green - blue) / (maxValue - minValue)
            End If
            If maxValue = green Then
                hue = 2.0F + (blue - red) / (maxValue - minValue)
            End If
            If maxValue = blue Then
                hue = 4.0F + (red - green) / (maxValue - minValue)
            End If
            hue *= 60.0F
            ' The red branch goes negative when blue exceeds green. Adding 360 wraps it, so -60
            ' becomes 300.
            If hue < 0.0F Then
                hue += 360.0F
            End If
            If hue > 360.0F Then
                hue -= 360.0F
            End If
        End If

        ' Factors above 1 can push past 1, and negative factors below 0, hence the clamps.
        newSaturation = saturation * saturationFactor
        If newSaturation < 0.0F Then
            newSaturation = 0.0F
        End If
        If newSaturation > 1.0F Then
            newSaturation = 1.0F
        End If

        newLightness = lightness * lightnessFactor
        If newLightness < 0.0F Then
            newLightness = 0.0F
        End If
        If newLightness > 1.0F Then
            newLightness = 1.0F
        End If

        ' high and low are the HSL intermediates, with low always equal to 2L minus high. Both
        ' stay within 0-1 for clamped inputs.
        If newLightness <= 0.5F Then
            low = newLightness * (1.0F - newSaturation)
            high = newLightness * (1.0F + newSaturation)
        End If
        If newLightness > 0.5F Then
            low = newLightness * (1.0F + newSaturation) - newSaturation
            high = newLightness * (1.0F - newSaturation) + newSaturation
        End If

        If newSaturation = 0.0F Then
            newRed = newLightness
            newGreen = newLightness
            newBlue = newLightness
        End If
        If newSaturation > 0.0F Then
            ' Six 60-degree sectors, each holding one channel at high and one at low while ramping
            ' the third. Hue exactly 360 falls in the last sector and yields pure high red.
            If 0.0F <= hue AndAlso hue < 60.0F Then
                newRed = high
                newGreen = low + (high - low) * hue / 60.0F
                newBlue = low
            ElseIf 60.0F <= hue AndAlso hue < 120.0F Then
                newRed = low + (high - low) * (120.0F - hue) / 60.0F
                newGreen = high
                newBlue = low
            ElseIf 120.0F <= hue AndAlso hue < 180.0F Then
                newRed = low
                newGreen = high
                newBlue = low + (high - low) * (hue - 120.0F) / 60.0F
            ElseIf 180.0F <= hue AndAlso hue < 240.0F Then
                newRed = low
                newGreen = low + (high - low) * (240.0F - hue) / 60.0F
                newBlue = high
            ElseIf 240.0F <= hue AndAlso hue < 300.0F Then
                newRed = low + (high - low) * (hue - 240.0F) / 60.0F
                newGreen = low
                newBlue = high
            ElseIf 300.0F <= hue AndAlso hue <= 360.0F Then
                newRed = high
                newGreen = low
                newBlue = low + (high - low) * (360.0F - hue) / 60.0F
            End If
        End If

        ' Components stay in 0-1, so CInt, which rounds ties to even, keeps every channel within
        ' 0-255.
        result = Color.FromArgb(255, CInt(newRed * 255.0F), CInt(newGreen * 255.0F), CInt(newBlue * 255.0F))
    End Sub


    ''' <summary>
    ''' Does nothing and reports nothing when sound is off or the wav file is missing.
    ''' AudioErrors.Report runs only when the play call returns a nonzero result.
    ''' </summary>
    Friend Sub PlayStartSound()
        Dim playResult As Integer

        If SoundOptions.Enabled Then
            Dim soundPath As String = AppPaths.Combine(1, LayerRenderer.GetSoundName() & ".wav")
            If File.Exists(soundPath) Then
                AudioLoader.Load(soundPath, 1, RenderLimits.RetryCount)
                ' After loading, RenderLimits.RetryCount is passed on to the player unless it
                ' holds Integer.MinValue, in which case the routine ends silently.
                If RenderLimits.RetryCount <> Integer.MinValue Then
                    AudioPlayer.Play(RenderLimits.RetryCount, -1, -1, playResult)
                    If playResult = 0 Then
                        Exit Sub
                    End If
                    AudioErrors.Report()
                    Exit Sub
                End If
            End If
        End If
    End Sub

End Module
