''' <summary>
''' Cached drawing objects; DisposeGraphics and ReleaseBuffers free them.
''' </summary>
Friend Class ImageCache
    Friend Shared BackBuffer As Bitmap
    Friend Shared Items As List(Of Image)

    ''' <summary>
    ''' Frees the board pictures (GameRoutines.ResolveBitmapSlots' 12 slots) no slot shows.
    ''' </summary>
    Friend Shared Sub Trim()
        Dim shown As Boolean
        For picture As Integer = 1 To 12
            shown = False
            For slot As Integer = 1 To GameBoard.SlotCount
                If GameBoard.SlotBitmapIndex(slot) = picture Then shown = True
            Next
            If GameBoard.Pictures(picture) IsNot Nothing AndAlso Not shown Then
                GameBoard.Pictures(picture).Dispose()
                GameBoard.Pictures(picture) = Nothing
                GameBoard.PicturePaths(picture) = ""
            End If
        Next
    End Sub
End Class

Friend Module BrushCache
    Friend FillBrush As Brush
End Module

Friend Module PenCache
    Friend BorderPen As Pen
End Module

Friend Module TextPainter
    Friend Sub DrawText(ByVal g As Graphics, ByVal text As String, ByVal textFont As Font, ByVal textBrush As Brush, ByVal x As Single, ByVal y As Single)
        g.DrawString(text, textFont, textBrush, x, y)
    End Sub

    ''' <summary>
    ''' Draws text in a rectangle with font 1 (Arial, the font the sliders measure with) at the
    ''' given size and style.
    ''' </summary>
    Friend Sub DrawText(ByVal g As Graphics, ByVal text As String, ByVal fontIndex As Integer, ByVal size As Single, ByVal style As Integer, ByVal textColor As Color, ByVal bounds As Rectangle, ByVal alignment As StringAlignment, ByVal lineAlignment As StringAlignment, ByVal flags As StringFormatFlags, ByVal mode As Integer)
        Using textFont As New Font("Arial", size, CType(style, FontStyle)), textBrush As New SolidBrush(textColor), format As New StringFormat(flags)
            format.Alignment = alignment
            format.LineAlignment = lineAlignment
            g.DrawString(text, textFont, textBrush, New RectangleF(bounds.X, bounds.Y, bounds.Width, bounds.Height), format)
        End Using
    End Sub

    ''' <summary>
    ''' Region kind 5: the caption of the text box the region stands for, in its font, inside the
    ''' region.
    ''' </summary>
    Friend Sub PaintText(ByVal regionIndex As Integer, ByVal target As Region)
        Dim bounds As RectangleF = target.GetBounds(GameBoard.Surface)
        With DisplayConfig.TextBoxes(GameBoard.RegionPositions(regionIndex))
            If .Caption = "" Then Exit Sub
            GameBoard.Surface.SetClip(target, Drawing2D.CombineMode.Replace)
            Using textFont As New Font(If(.FontName = "", SystemFonts.DefaultFont.Name, .FontName), If(.FontSize > 0, .FontSize, SystemFonts.DefaultFont.Size)), fore As New SolidBrush(ColorState.ForeColor)
                GameBoard.Surface.DrawString(.Caption, textFont, fore, bounds)
            End Using
        End With
    End Sub
End Module

Friend Module ShapePainter
    ''' <summary>
    ''' Region kind 1: the region filled with its shape's colour.
    ''' </summary>
    Friend Sub PaintShape(ByVal regionIndex As Integer, ByVal target As Region)
        CanvasHelpers.FillRegionWithColor(ShapeStore.Shapes(GameBoard.RegionPositions(regionIndex)).FillColor, target)
    End Sub
End Module

Friend Module ImagePainter
    ''' <summary>
    ''' Region kind 3: the region filled with its image's tint.
    ''' </summary>
    Friend Sub PaintImage(ByVal regionIndex As Integer, ByVal target As Region)
        CanvasHelpers.FillRegionWithColor(ImageTable.Images(GameBoard.RegionPositions(regionIndex)).TintColor, target)
    End Sub
End Module

Friend Module SoundPainter
    ''' <summary>
    ''' Region kind 6: the sound entry's fill (BoardMaintenance.FillSoundRegion).
    ''' </summary>
    Friend Sub PaintSound(ByVal regionIndex As Integer, ByVal target As Region)
        BoardMaintenance.FillSoundRegion(GameBoard.RegionPositions(regionIndex), target, target)
    End Sub
End Module

Friend Module ImageRenderer
    ''' <summary>
    ''' Draws source at the top left of bounds, its width times scaleX and its height times scaleY.
    ''' </summary>
    Friend Sub DrawImage(ByVal mode As Integer, ByVal source As Bitmap, ByVal target As Graphics, ByVal bounds As Rectangle, ByVal scaleX As Single, ByVal scaleY As Single)
        target.DrawImage(source, New RectangleF(bounds.Left, bounds.Top, source.Width * scaleX, source.Height * scaleY))
    End Sub
End Module

Friend Module ColorAdjuster
    Friend Sub AdjustColor(ByVal cellIndex As Integer, ByVal colorIndex As Integer, ByRef fillColor As Color)
    End Sub
End Module

Friend Module ClipCache
    Friend Sub Reset(ByVal index As Integer)
    End Sub
End Module

Friend Module DrawingState
    ''' <summary>
    ''' Starts a paint pass of the board: the back buffer ready and its surface unclipped.
    ''' </summary>
    Friend Sub BeginUpdate()
        AppHelpers.PrepareRedraw()
        GameBoard.Surface.ResetClip()
    End Sub
End Module

Friend Module RepaintHelpers
    ''' <summary>
    ''' Invalidates the whole picture; with update set it is repainted at once.
    ''' </summary>
    Friend Sub Invalidate(ByVal update As Boolean)
        MainHost.Main.picVideo.Invalidate()
        If update Then MainHost.Main.picVideo.Update()
    End Sub
End Module

Friend Class PatternCursor
    Friend Offset As Integer

    Friend Function GetOffset() As Integer
        Return Offset
    End Function
End Class

Friend Module PatternSource
    Friend Current As New PatternCursor
End Module

Friend Module PanelLayout
    Friend Sub GetPanelOrigin(ByVal panel As Integer, ByRef x As Integer, ByRef y As Integer)
    End Sub
End Module

Friend Module LineMetrics
    Friend Sub GetOffset(ByVal kind As Integer, ByRef offset As Integer)
    End Sub
End Module

Friend Module GraphicsUtil
    Friend Sub Refresh()
    End Sub

    Friend Sub Reset()
    End Sub
End Module

Friend Module ToolbarPanel
    Friend Sub Reset()
    End Sub
End Module

Friend Module BrushPanel
    Friend Sub Reset()
    End Sub
End Module

Friend Module ShapePanel
    Friend Sub Reset()
    End Sub
End Module

Friend Module NotesPanel
    Friend Sub Clear()
    End Sub
End Module

Friend Module MarkerPanel
    Friend Sub Clear()
    End Sub
End Module

Friend Module HistoryPanel
    Friend Sub Clear()
    End Sub
End Module

Friend Module QueuePanel
    Friend Sub Clear()
    End Sub
End Module

Friend Module EntryList
    Friend Sub Clear()
    End Sub
End Module

Friend Module MarkerList
    Friend Sub Clear()
    End Sub
End Module

Friend Module ListRenderer
    Friend Sub Flush()
        ListFlags.Pending = False
    End Sub

    ''' <summary>
    ''' The list views (view modes 1, 2 and 4) show the lesson's pages in the main window's list,
    ''' the current page selected; it is repainted at once.
    ''' </summary>
    Friend Sub Refresh()
        MainHost.Main.RefreshList(True, GameBoard.CurrentPage, False, False)
    End Sub
End Module

Friend Module PageLoader
    Friend Sub LoadPage()
    End Sub
End Module

Friend Module PrintSetup
    Friend Sub Prepare()
    End Sub
End Module

Friend Module ControlHelpers
    Friend Sub PrepareControl(ByVal target As Control)
    End Sub
End Module

Friend Module LayoutHelpers
    Friend Sub LookupName(ByVal index As Integer, ByVal name As String, ByRef nameIndex As Integer, ByVal mode As Integer)
    End Sub
End Module

Friend Module UiTimers
    ''' <summary>
    ''' Waits the given milliseconds while window messages keep running.
    ''' </summary>
    Friend Sub Wait(ByVal milliseconds As Integer)
        Dim endTicks As Integer = Environment.TickCount + milliseconds
        Do While endTicks - Environment.TickCount > 0
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
    End Sub

    Friend Sub Reset()
    End Sub
End Module

Friend Module ActivityLog
    Friend Sub Write(ByVal code As Integer)
        Trace.WriteLine("Activity " & code.ToString())
    End Sub

    Friend Sub Record(ByVal text As String)
        Trace.WriteLine(text)
    End Sub
End Module

Friend Module ErrorTexts
    Friend Primary As String
End Module

Friend Module TextLoader
    ''' <summary>
    ''' Loads text number index of the language data.
    ''' </summary>
    Friend Sub Load(ByVal index As Integer, ByRef text As String)
    End Sub

    Friend Sub Flush()
        TextState.Pending = False
    End Sub
End Module

''' <summary>
''' A lesson that could not be opened (missing, unreadable or damaged) gets the warning; one whose
''' signature was refused (1003) gets the encoding warning instead.
''' </summary>
Friend Module WarningCheck
    Friend Sub Evaluate(ByVal errorCode As Integer, ByRef showWarning As Boolean)
        showWarning = errorCode <> 0 AndAlso errorCode <> 1003
    End Sub
End Module

Friend Module EncodingCheck
    Friend Sub Evaluate(ByVal errorCode As Integer, ByRef showWarning As Boolean)
        showWarning = errorCode = 1003
    End Sub
End Module

''' <summary>
''' A media device slot (sound, video or page player).
''' </summary>
Friend Class MediaChannel
    Friend Sub Release()
    End Sub

    Friend Sub Reset()
    End Sub

    Friend Sub Clear()
    End Sub
End Class

Friend Module SoundPlayer
    Friend Sub Play(ByVal soundIndex As Integer)
    End Sub
End Module

Friend Module TagSettings
    Friend Prefix As String
End Module
