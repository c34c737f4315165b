Option Strict Off
Option Explicit On
''' <summary>
''' Helpers for the canvas, toolbars, animation playback and string output of the editor.
''' </summary>
Module CanvasTools

    ''' <summary>
    ''' Copies the contents of given ToolBar collection so they all share identical dims+buttons; Useful for 3D in vw.
    ''' </summary>
    ''' <param name="bars">Array of toolbars</param>
    Friend Sub HarmonizeToolBars(ByVal bars() As System.Windows.Forms.ToolBar)

        'TOOLBAR HARMONIZER
        'Facilite l'initialisation de structure barres d'outils identique dans la même ligne
        'Utile dans Framework pour 3D ou standard.

        Dim i, buttonWidth As Integer 'To find max button size and then resize
        Dim preferredButtonSize, widestButtonSize As System.Drawing.Size
        Dim caption As String
        Dim widestWidth As Integer
        Dim widestBar As System.Windows.Forms.ToolBar

        With bars
            ' Only the button at index 1 is removed, once per bar; any buttons after it shift down
            ' and stay.
            For i = 0 To .Length - 1
                If bars(i).Buttons.Count > 1 Then Call bars(i).Buttons.RemoveAt(1) 'Drop the second button of each bar
            Next i

            ' widestWidth holds the widest first-button width seen so far, and widestBar is the
            ' toolbar that has it, the first bar while none is wider than zero. Every bar needs a
            ' Buttons(0), and strict > keeps the first of equal widths.
            widestBar = bars(0)
            For i = 0 To .Length - 1
                buttonWidth = bars(i).Buttons(0).Rectangle.Width
                If buttonWidth > widestWidth Then widestWidth = buttonWidth : widestBar = bars(i)
            Next i
        End With

        caption = widestBar.Buttons(0).Text 'Get the command of biggest button

        ' The new button goes to the end, so Buttons(0), measured next, is still the one compared
        ' above.
        With bars
            For i = 0 To .Length - 1
                'This adds to every bar its own class of button
                bars(i).Buttons.Add(New System.Windows.Forms.ToolBarButton(caption))
            Next

            'Make every bar have the biggest button of all 
            'and also fit buttonsizeproperty to really make them appear as wanted.
            With widestBar
                preferredButtonSize = .ButtonSize
                widestButtonSize = .Buttons(0).Rectangle.Size
            End With

            'Here we do it
            For i = 0 To .Length - 1
                ' Every bar takes the widest bar's ButtonSize, and its Size becomes that bar's
                ' first button rectangle size.
                With bars(i)
                    .ButtonSize = preferredButtonSize
                    .Size = widestButtonSize
                End With
            Next i
        End With

    End Sub

    Friend Sub FlushPendingSteps()
        Dim advanced As Integer
        ' Zero pending steps skips both the advance and the view update.
        If EditorState.PendingSteps = 0 Then Exit Sub
        RefreshView.Advance(EditorState.PendingSteps, StepSettings.StepSize, 1.0F, advanced)
        ViewUpdater.Update(1)
        Unused.TotalAdvance += advanced
        ' Cleared only after the advance, so a second call finds nothing pending.
        EditorState.PendingSteps = 0
    End Sub

    Friend Sub PaintCanvas(ByVal e As System.Windows.Forms.PaintEventArgs)
        If CanvasState.BackBuffer IsNot Nothing Then
            ' Clipping to the invalidated rectangle limits the full-board draw at 0,0 to the area
            ' that needs repainting.
            TitleColumns.Editor.CanvasGraphics.SetClip(e.ClipRectangle)
            TitleColumns.Editor.CanvasGraphics.DrawImage(GameBoard.BoardImage, 0, 0)
        End If
    End Sub

    Friend Sub WriteUnicodeString(ByVal writer As System.IO.BinaryWriter, ByVal text As String)
        Dim bytes() As Byte
        Dim length As Integer

        If text Is Nothing Then
            length = 0
        Else
            bytes = New System.Text.UnicodeEncoding().GetBytes(text)
            length = bytes.Length
        End If
        ' The prefix is the byte count as Int16, not the char count: "AB" writes 4, then 4 bytes
        ' of UTF-16. Nothing and "" both write 0 with no data. Over 16383 chars the count passes
        ' 32767 and CShort throws OverflowException.
        writer.Write(CShort(length))
        If length > 0 Then writer.Write(bytes)
    End Sub

    Friend Sub ScrollToCurrent()
        Dim offset As Integer
        OffsetSource.GetBaseOffset(offset)
        ' Base offset plus the entry's own offset: base 100 and entry 40 scroll to 140.
        offset += TimeColumns.Entries(TemplateStrings.CurrentIndex).Offset
        ScrollTarget.ScrollTo(offset)
    End Sub

    Friend Sub ResetBuffers()
        BufferState.ItemCount = 0
        ' ReDim without Preserve drops the contents and leaves each array with one cleared element
        ' at index 0.
        ReDim ColumnPosition.Values(0)
        ReDim OrderColumns.Items(0)
        ReDim ScreenLayout.Slots(0)
        ReDim RefreshOverlay.Marks(0)
        ReDim RangeEnd.Levels(0)
        ReDim CellTable.Flags(0)
    End Sub

    Friend Sub AdvanceStep(ByVal stepMode As Integer)
        ' Mode 0 restarts at the first step of the current level's scene. Mode 1 moves one step
        ' and passes to the next scene after that scene's last step. Any other mode only refreshes
        ' the image and caption.
        If stepMode = 0 Then
            Playback.SceneIndex = GameBoard.SceneOfLevel(GameBoard.CurrentLevel)
            ScreenLayout.StepIndex = GameBoard.FirstStep(Playback.SceneIndex)
        End If
        If stepMode = 1 Then
            ScreenLayout.StepIndex += 1
            If ScreenLayout.StepIndex > GameBoard.LastStep(Playback.SceneIndex) Then
                Playback.SceneIndex += 1
            End If
        End If
        ' Runs for every mode, so StepIndex must be a valid index into StepPieces.
        RefreshOverlay.CurrentImage = GameBoard.PieceImages(GameBoard.StepPieces(ScreenLayout.StepIndex))
        DisplayConfig.ShownImage = RefreshOverlay.CurrentImage
        SceneInfo.Caption = GameBoard.SceneCaptions(Playback.SceneIndex)
    End Sub

    Friend Sub GetCursorKind(ByRef cursorKind As Integer)
        Dim kind, cellKind As Integer

        If ToolState.Enabled Then
            cellKind = Workspace.CellKinds(RangeStart.Index)
            kind = -1
            If Not CanvasState.AltMode AndAlso Not CryptoSettings2.Locked Then
                Select Case EditSession.ToolKind
                    ' Without alt mode, tools 1 and 2 map kinds below 11 to 1, 11 to 11 and above
                    ' 11 to 12. Tool 3 maps 3, 5 to 9, 11 and 12, and leaves other kinds at -1.
                    Case 1, 2
                        If cellKind < 11 Then kind = 1
                        If cellKind = 11 Then kind = 11
                        If cellKind > 11 Then kind = 12
                    Case 3
                        If cellKind = 3 Then kind = 3
                        If cellKind >= 5 AndAlso cellKind <= 9 Then kind = 4
                        If cellKind = 11 Then kind = 11
                        If cellKind = 12 Then kind = 12
                End Select
            End If
            If CanvasState.AltMode Then
                Select Case EditSession.ToolKind
                    Case 1, 2
                        If cellKind <> 12 Then kind = 2
                        If cellKind = 12 Then kind = 12
                    Case 3
                        If cellKind <> 12 Then kind = 3
                        If cellKind = 12 Then kind = 12
                End Select
            End If
            ' Locked overrides every other result, alt mode included.
            If CryptoSettings2.Locked Then kind = 10
            cursorKind = kind
            Exit Sub
        End If
        ' A disabled tool always gives -1.
        cursorKind = -1
    End Sub

    Friend Sub ApplyPlaybackRate()
        ' A rate of 1.0 is normal speed.
        AnimatorHost.Animator.MediaPlayer.settings.rate = PlaybackSettings.Rate
    End Sub

    ''' <summary>
    ''' Plays frames of an open MCI device, from a given frame and optionally up to a given frame
    ''' </summary>
    ''' <param name="deviceId">MCI device</param>
    ''' <param name="fromFrame">First frame, or -1 to play from the current position</param>
    ''' <param name="toFrame">Last frame, or -1 to play to the end</param>
    ''' <param name="result">MCI result code</param>
    Friend Sub PlayFrames(ByVal deviceId As Integer, ByVal fromFrame As Integer, ByVal toFrame As Integer, ByRef result As Integer)

        ' With playback disabled nothing is played and result is 0.
        If CryptoSettings.PlaybackEnabled = True Then

            'MCI_PLAY = &H806, MCI_FROM = 4, MCI_TO = 8
            If fromFrame = -1 Then
                ' Flags 0 make MCI ignore dwFrom and dwTo, so toFrame has no effect whenever
                ' fromFrame is -1.
                result = mciSendCommandPlay(deviceId, &H806, 0, MciParams.PlayParms)
            End If

            If fromFrame <> -1 Then
                If toFrame = -1 Then
                    MciParams.PlayParms.dwFrom = fromFrame
                    result = mciSendCommandPlay(deviceId, &H806, 4, MciParams.PlayParms)
                End If
            End If

            If fromFrame <> -1 Then
                If toFrame <> -1 Then
                    If fromFrame <= toFrame Then
                        MciParams.PlayParms.dwFrom = fromFrame
                        MciParams.PlayParms.dwTo = toFrame
                        ' 12 is MCI_FROM Or MCI_TO (4 + 8).
                        result = mciSendCommandPlay(deviceId, &H806, 12, MciParams.PlayParms)
                    Else
                        ' A reversed range sends nothing, shows no error and leaves result as the
                        ' caller passed it.
                        GoTo AnimFrameVarWrong
                    End If
                End If
            End If

            ' Any nonzero MCI code is shown with caption 3.
            If result <> 0 Then
                If result <> 0 Then
                    MciErrors.Report(deviceId, Captions.Texts(3), result)
                End If
            End If
AnimFrameVarWrong:
        Else
            result = 0
        End If

    End Sub
End Module
