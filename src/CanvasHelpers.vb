' Creates the shared off-screen canvas sized to the main window, plus small drawing, input, list
' and file helpers. CreateCanvas must run before drawing to CanvasState.CanvasGraphics, as it
' creates the bitmap and its graphics and stores the window bounds in shared fields. PromoteEntry
' reorders the queue and overlay lists in GameBoard, and ReadFileContents turns any read error
' into success False with empty contents.
Imports System.IO

Module CanvasHelpers
    Friend Sub CreateCanvas()

        Dim X, Y, Width, Height As Integer

        CanvasReset.ReleaseCanvas()

        WindowMetrics.GetMainWindow(X, Y, Width, Height)

        IconColumns.CanvasBitmap = New Bitmap(Width, _
        Height, _
        RegionFlags.CanvasPixelFormat)

        CanvasState.CanvasGraphics = Graphics.FromImage(IconColumns.CanvasBitmap)

        ' SourceCopy makes each draw overwrite the target pixels, alpha included, instead of
        ' blending with what the canvas already holds.
        CanvasState.CanvasGraphics.CompositingMode = Drawing2D.CompositingMode.SourceCopy

        CanvasState.CanvasGraphics.PageUnit = GraphicsUnit.Display

        CanvasState.CanvasGraphics.PixelOffsetMode = Drawing2D.PixelOffsetMode.None

        ActivityCounters.Left = X
        WindowOrigin.Top = Y

        CryptoSettings.CanvasWidth = Width
        AppState.ClientHeight = Height
    End Sub

    Friend Sub FillRegionWithColor(ByVal c As Color, ByVal fillArea As Region)
        Dim brush As New SolidBrush(c)
        GameBoard.Surface.FillRegion(brush, fillArea)
        brush.Dispose()
        brush = Nothing
    End Sub

    Friend Sub IsLeftClickInside(ByVal target As Control, ByVal e As MouseEventArgs, _
        ByRef isInside As Boolean)
        ' Uses non-short-circuit And, so both tests run; the point is checked against
        ' ClientRectangle, so e must be in target's client coordinates.
        isInside = (e.Button = MouseButtons.Left) And target.ClientRectangle.Contains(e.X, e.Y)
    End Sub

    Friend Sub UpdateEntriesByKey(ByVal key As Integer)
        ' Scans only when one of the three flags is set; every type 31 entry whose key matches is
        ' marked, so duplicate keys are each handled.
        If UpdateOptions.ForceUpdate OrElse PlaybackState.IsPlaying OrElse LineCounters.HasEntries Then
            For i As Integer = 1 To GameBoard.EntryCount
                If GameBoard.EntryTypes(i) = 31 AndAlso GameBoard.EntryKeys(i) = key Then
                    MediaUtilities.FindAndMarkEntry(31, GameBoard.EntryIds(i), 2)
                End If
            Next i
        End If
    End Sub

    Friend Sub DrawProgressBar(ByVal drawColour As Integer, ByVal progress As Integer, ByVal maximum As Integer, _
    ByVal barPanel As Panel, ByVal surface As Graphics)

        ' Integer division truncates: 45 of 50 gives 90, and 1 of 500 gives 0, which the next
        ' check raises to 1.
        Dim percent As Integer = progress * 100 \ maximum
        If percent > 100 Then
            percent = 100
        End If

        If percent = 0 AndAlso progress > 0 Then
            percent = 1
        End If

        ' panel background
        Dim barWidth As Integer = barPanel.ClientRectangle.Width * percent \ 100
        Dim barHeight As Integer = barPanel.ClientRectangle.Height
        Dim boundsBefore As New Rectangle(0, 0, barWidth, barHeight)
        Dim boundsAfter As New Rectangle(barWidth, 0, barPanel.ClientRectangle.Width - barWidth, barHeight)
        ' Only the strip right of the bar is cleared, the bar covers the rest: a 200 pixel panel
        ' at 90 percent gives a bar 180 wide and a strip 20 wide.
        Using background As New SolidBrush(barPanel.BackColor)
            surface.FillRectangle(background, boundsAfter)
        End Using

        Dim lowColor As Color
        Dim nearFullColor As Color
        Dim fullColor As Color

        'BACK Colours.
        If drawColour = 1 Then
            lowColor = Color.FromArgb(255, 0, 180, 0)
            nearFullColor = Color.FromArgb(255, 255, 160, 32)
            fullColor = Color.FromArgb(255, 240, 0, 0)
        End If

        'FORE Colours
        If drawColour = 2 Then
            lowColor = Color.FromArgb(255, 240, 0, 0)
            nearFullColor = Color.FromArgb(255, 255, 160, 32)
            fullColor = Color.FromArgb(255, 0, 180, 0)
        End If

        Dim drawBrush As SolidBrush = Nothing

        If percent < 90 Then drawBrush = New SolidBrush(lowColor)

        ' The second test gives the last step the near-full colour even below 90 percent: progress
        ' 4 of 5 is 80 percent but still uses nearFullColor.
        If (percent >= 90 AndAlso percent < 100) OrElse progress = maximum - 1 Then
            If drawBrush IsNot Nothing Then drawBrush.Dispose()
            drawBrush = New SolidBrush(nearFullColor)
        End If

        If percent = 100 Then
            drawBrush = New SolidBrush(fullColor)
        End If

        surface.FillRectangle(drawBrush, boundsBefore)

        drawBrush.Dispose()
        drawBrush = Nothing

    End Sub

    Friend Sub ComputeFraction(ByVal value As Integer, ByVal fallback As Integer, ByRef fraction As Double)
        fraction = value / 100

        If fraction = 0 Then fraction = fallback ' Make it snap to the set height if dividing by 0 (100% done)
    End Sub

    Friend Sub PromoteEntry(ByVal entryType As Integer, ByVal entryKey As Integer)
        Dim added As Boolean

        Select Case entryType
            Case 1 To 4
                If GameBoard.QueueCount <> 0 Then
                    For i As Integer = 1 To GameBoard.QueueCount
                        If GameBoard.QueueTypes(i) = entryType AndAlso GameBoard.QueueIds(i) = entryKey Then
                            ' Moves the first match to the last slot, keeping the count: with
                            ' QueueCount 4 and a match at 2, length is 2, slots 3 and 4 shift
                            ' down, and slot 4 gets the match.
                            Dim length As Integer = GameBoard.QueueCount - (i + 1) + 1
                            Array.Copy(GameBoard.QueueTypes, i + 1, GameBoard.QueueTypes, i, length)
                            Array.Copy(GameBoard.QueueIds, i + 1, GameBoard.QueueIds, i, length)
                            GameBoard.QueueTypes(GameBoard.QueueCount) = entryType
                            GameBoard.QueueIds(GameBoard.QueueCount) = entryKey
                            Exit For
                        End If
                    Next i
                End If
            Case 5 To 7, 11
            Case 21 To 24
                ' An empty overlay list gets the entry added; a non-empty list only reorders an
                ' existing match to the end and adds nothing when none matches.
                If GameBoard.OverlayCount = 0 Then
                    PageClipper.AddOverlayEntry(entryType, entryKey, added)
                Else
                    For i As Integer = 1 To GameBoard.OverlayCount
                        If GameBoard.OverlayTypes(i) = entryType AndAlso GameBoard.OverlayIds(i) = entryKey Then
                            Dim length As Integer = GameBoard.OverlayCount - (i + 1) + 1
                            Array.Copy(GameBoard.OverlayTypes, i + 1, GameBoard.OverlayTypes, i, length)
                            Array.Copy(GameBoard.OverlayIds, i + 1, GameBoard.OverlayIds, i, length)
                            GameBoard.OverlayTypes(GameBoard.OverlayCount) = entryType
                            GameBoard.OverlayIds(GameBoard.OverlayCount) = entryKey
                            Exit For
                        End If
                    Next i
                End If
            Case 31, 32, 41 To 46
            Case Else
        End Select
    End Sub

    Friend Sub ReadFileContents(ByVal fileName As String, ByVal mode As Byte, _
     ByRef success As Boolean, ByRef contents As String)

        Dim stream As FileStream
        Dim reader As BinaryReader

        ' Any error reports, closes the stream and reader ignoring further errors, and ends at
        ' Failed with success False and empty contents.
        On Error GoTo ErrorHandler

        stream = New FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.Read)

        reader = New BinaryReader(stream)

        ' Processes the whole file as one byte range in the given mode and sets success and
        ' contents; files over Int32.MaxValue bytes make CInt overflow, taking the error path.
        TextFormatter.ProcessDataFromByteRange(stream, reader, False, False, 0, CInt(stream.Length), 0, 0, 0, 0, 0, 0, mode, success, contents)

        reader.Close()
        stream.Close()

        success = success
        contents = contents

        Exit Sub
Failed:
        success = False
        contents = ""

        Exit Sub
CloseFiles:

        On Error Resume Next
        MediaTools.CloseReader(stream, reader)

        GoTo Failed
ErrorHandler:
        LineBuffer.Report()
        Resume CloseFiles
    End Sub

    Friend Sub SplitColorChannels(ByVal packedColor As Integer, ByRef red As Single, _
    ByRef green As Single, ByRef blue As Single)
        ' Reads the colour with red in the lowest byte: &H336699 gives red 153, green 102, blue
        ' 51, each between 0 and 255.
        red = (packedColor And &HFF&) / 1

        green = (packedColor And &HFF00&) / &H100

        blue = (packedColor And &HFF0000) / &H10000
    End Sub
End Module
