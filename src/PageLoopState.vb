' State and services of the page loop (General.RunPage) and of the General helpers.

Friend Module Clock
    ''' <summary>
    ''' Milliseconds since the system started.
    ''' </summary>
    Friend Sub GetTicks(ByRef ticks As Long)
        ticks = Environment.TickCount
    End Sub
End Module

Friend Module MainScreen
    ''' <summary>
    ''' Drift in milliseconds below which a timed sound or video is not checked for its end.
    ''' </summary>
    Friend SyncTolerance As Long
End Module

Friend Module SyncLimits
    ''' <summary>
    ''' Drift in milliseconds between the sound position and the clock that forces a resync.
    ''' </summary>
    Friend MaxDrift As Long
End Module

Friend Module PageControl
    Friend EndRequested As Boolean
    Friend PageDuration As Integer
End Module

Friend Module PageKeyState
    Friend Key As Integer
End Module

Friend Module PageFlusher
    ''' <summary>
    ''' Tells which media the page has.
    ''' </summary>
    Friend Sub GetPageContent(ByVal pageKey As Integer, ByRef hasSound As Boolean, ByRef hasAnimation As Boolean, ByRef hasVideo As Boolean)
        hasSound = False
        hasAnimation = False
        hasVideo = False
    End Sub

    Friend Sub Inspect(ByVal itemId As Integer, ByRef hasVideo As Boolean, ByRef hasImage As Boolean, ByRef needsFocus As Boolean)
        hasVideo = False
        hasImage = False
        needsFocus = False
    End Sub

    Friend Sub Flush()
    End Sub

    Friend Sub Flush(ByVal handle As Integer)
    End Sub

    Friend Sub Close(ByVal handle As Integer)
    End Sub
End Module

Friend Module MediaStarter
    Friend Sub BeginPage(ByVal hasSound As Boolean, ByVal hasAnimation As Boolean, ByVal hasVideo As Boolean)
    End Sub
End Module

Friend Module PageRenderer
    ''' <summary>
    ''' Stops the media the page started and clears its active flags.
    ''' </summary>
    Friend Sub StopPage(ByVal hasSound As Boolean, ByVal hasAnimation As Boolean, ByVal hasVideo As Boolean)
        General.StopMedia(hasVideo, hasAnimation, hasSound)
        If hasSound Then SoundState.Active = False
        If hasAnimation Then AnimationState.Active = False
        If hasVideo Then VideoState.Active = False
    End Sub

    Friend Sub ShowPage(ByVal kind As Integer, ByVal page As Integer, ByVal row As Integer, ByVal lineIndex As Integer, ByVal title As String, ByVal animate As Boolean)
    End Sub

    Friend Sub DrawFrame(ByVal imageIndex As Integer, ByVal itemRect As Rectangle, ByVal area As Rectangle)
    End Sub

    Friend Sub FindGlyph(ByVal fontId As Integer, ByVal fontName As String, ByVal charCode As Integer, ByRef found As Boolean, ByRef glyphIndex As Integer)
        found = False
        glyphIndex = -1
    End Sub
End Module

Friend Module SoundState
    Friend Active As Boolean
End Module

Friend Module AnimationState
    Friend Active As Boolean
End Module

Friend Module VideoState
    Friend Active As Boolean
    Friend IsEmbedded As Boolean
    Friend VideoPlayer As MediaPlayerHandle
End Module

Friend Module SoundFlag
    Friend Value As Boolean
End Module

Friend Module AnimationFlag
    Friend Value As Boolean
    Friend FolderName As String
End Module

Friend Module VideoFlag
    Friend Value As Boolean
End Module

Friend Module StatusDisplay
    Friend Sub SetState(ByVal item As Integer, ByVal state As Integer)
    End Sub

    Friend Sub UpdateStatus()
    End Sub
End Module

Friend Module VideoControl
    Friend Sub Reset()
    End Sub

    Friend Sub ShowPicture(ByVal picture As Image)
    End Sub

    Friend Sub CloseVideo()
    End Sub
End Module

Friend Module VideoOpen
    Friend Sub Complete()
    End Sub
End Module

Friend Module VideoEnd
    Friend Sub Complete()
    End Sub
End Module

Friend Module VideoStart
    Friend Sub Complete()
    End Sub
End Module

Friend Module SlideShow
    Friend Enabled As Boolean
End Module

Friend Module SlideState
    Friend Showing As Boolean
End Module

Friend Module SlideWindow
    ''' <summary>
    ''' State of the slide window opened under the handle; 526 while it is shown.
    ''' </summary>
    Friend Sub GetState(ByVal handle As Integer, ByRef state As Integer)
        state = 0
    End Sub

    Friend Sub DrawPicture(ByVal imageIndex As Integer, ByVal area As Rectangle)
    End Sub
End Module

Friend Module AutoSound
    Friend Enabled As Boolean
    Friend ShapePoints As Integer
End Module

Friend Module PlayerPrefs
    Friend RepeatSound As Boolean
    Friend CircleShape() As Single
End Module

Friend Module SoundControl
    Friend Restart As Boolean
End Module

Friend Module SoundLoop
    Friend Enabled As Boolean
End Module

Friend Module SoundSync
    Friend Sub Resync()
    End Sub
End Module

Friend Module ClickSound
    Friend Sub Play(ByVal sound As Integer, ByVal delay As Integer, ByVal count As Integer)
    End Sub
End Module

Friend Module ScreenPainter
    Friend Sub PaintRegion(ByVal area As Region)
        FormRegistry.PlayerForm.BoardCanvas.Invalidate(area)
    End Sub

    Friend Sub Redraw()
        FormRegistry.PlayerForm.BoardCanvas.Invalidate()
    End Sub
End Module

Friend Module PauseState
    Friend Paused As Boolean
End Module

' Keys pressed while the page plays; handlers set them during DoEvents.

Friend Module NavState
    Friend EscapePressed As Boolean
End Module

Friend Module NavKeys
    Friend PreviousPressed As Boolean
End Module

Friend Module LastKey
    Friend Pressed As Boolean
End Module

Friend Module HelpKey
    Friend Pressed As Boolean
End Module

Friend Module QuitKey
    Friend Pressed As Boolean
End Module

Friend Module MenuKey
    Friend Pressed As Boolean
End Module

Friend Module HelpScreen
    Friend Visible As Boolean
End Module

Friend Module Navigator
    Friend Sub GoToPage(ByVal page As Integer, ByVal show As Boolean)
    End Sub

    Friend Sub GoToRecord(ByVal record As Integer, ByVal show As Boolean)
    End Sub

    ''' <summary>
    ''' Opens item (its name in the archive at itemPath) and goes to its first page; item -1 (no
    ''' row hit) opens nothing.
    ''' </summary>
    Friend Sub OpenItem(ByVal kind As Integer, ByVal x As Integer, ByVal y As Integer, ByVal item As Integer, ByVal itemPath As String, ByVal openNow As Boolean)
        If item = -1 OrElse Not openNow Then Exit Sub
        MediaPlayerHelpers.StartPlayback(itemPath, kind, GameBoard.ItemNames(item), x, y, LookupTables.RecordCount, -1)
    End Sub
End Module

Friend Module PageLinks
    Friend Targets() As Integer

    ''' <summary>
    ''' Target page of a link kind (27 first page, 28 last page).
    ''' </summary>
    Friend Sub FindPage(ByVal linkKind As Integer, ByRef page As Integer)
    End Sub

    Friend Sub SetHighlight(ByVal index As Integer, ByVal highlighted As Boolean)
    End Sub
End Module

Friend Module MenuLinks
    Friend Sub FindPage(ByVal kind As Integer, ByVal target As Integer, ByRef page As Integer)
    End Sub
End Module

Friend Module PageLayout
    Friend Sub Recalculate()
    End Sub
End Module

Friend Module ViewRefresher
    Friend Sub Repaint()
    End Sub

    Friend Sub Refresh(ByVal mode As Integer)
    End Sub
End Module

Friend Module WindowState
    Friend CurrentHeight As Integer
    Friend Rotation As Single
End Module

Friend Module LastHeight
    Friend Value As Integer
End Module

Friend Module ImageHelpers
    Friend Sub GetImageSizes(ByRef leftWidth As Integer, ByRef rightWidth As Integer, ByRef bottomHeight As Integer)
    End Sub

    Friend Sub WaitNextFrame(ByRef lastTick As Long)
    End Sub

    ''' <summary>
    ''' Draws the image on the board, scaled to fit the area with its proportions kept, centred.
    ''' </summary>
    Friend Sub DrawImageFit(ByVal area As Rectangle, ByVal picture As Image)
        Dim scale As Single
        Dim width, height As Integer
        If picture Is Nothing OrElse picture.Width = 0 OrElse picture.Height = 0 Then Exit Sub
        scale = Math.Min(CSng(area.Width) / picture.Width, CSng(area.Height) / picture.Height)
        width = CInt(picture.Width * scale)
        height = CInt(picture.Height * scale)
        GameBoard.Surface.DrawImage(picture, area.Left + (area.Width - width) \ 2, area.Top + (area.Height - height) \ 2, width, height)
    End Sub
End Module

Friend Module DisplayMode
    Friend IsFullScreen As Boolean
    Friend IsWide As Boolean
End Module

' Clip playback (General.PlayNamedClip)

Friend Module MediaPlayback
    Friend Sub PlaySegment(ByVal player As AudioPlayerForm, ByVal device As Integer, ByVal wait As Boolean, ByVal fade As Boolean, ByVal offset As Long, ByVal reserved As Integer, ByVal fileName As String, ByVal endPosition As Integer, ByVal loops As Integer, ByVal startPosition As Integer, ByVal length As Integer, ByVal fadeLength As Integer, ByVal volume As Integer, ByRef played As Boolean, ByRef message As String)
        played = False
        message = ""
    End Sub
End Module

Friend Module AudioOutput
    Friend Device As Integer
End Module

Friend Module ClipFiles
    Friend FileNames() As String
End Module

Friend Module ClipTiming
    Friend ClipLengths() As Integer
End Module

Friend Module FadeSettings
    Friend FadeLengths() As Integer
    Friend ItemCount As Integer
End Module

Friend Module ClipFlags
    Friend Volumes() As Integer
End Module

' Entry tables (General.GetEntryData)

Friend Module FrameData
    Friend Frames() As PieceTypes.EntryRecord
End Module

Friend Module PageData
    Friend Pages() As PieceTypes.EntryRecord
End Module

Friend Module ImageData
    Friend Images() As PieceTypes.EntryRecord
    Friend Viewer As AudioPlayerForm
End Module

Friend Module VideoData
    Friend Videos() As PieceTypes.EntryRecord
    Friend Player As AxWMPLib.AxWindowsMediaPlayer
    Friend LoadedCount As Integer
End Module

Friend Module CaptionData
    Friend Captions() As PieceTypes.EntryRecord
End Module

' Media stop (General.StopMedia)

Friend Module AnimationControl
    Friend Sub StopAnimation()
    End Sub
End Module

Friend Module AudioControl
    Friend Sub StopSound()
    End Sub
End Module

' Shape parameters (General.LoadShapeParameters)

Friend Module ShapeStats
    Friend Count As Integer
End Module

Friend Module ShapeTables
    Friend Ellipse() As Single
    Friend Marks() As Integer
End Module

Friend Module ShapeState
    Friend Arrow() As Single
    Friend PointCount As Integer
End Module

Friend Module PolygonSettings
    Friend PointCount As Integer
End Module

Friend Module StarShape
    Friend Values() As Single
End Module

Friend Module ShiftState
    Friend ShiftY As Integer
End Module

' Board item drawing (General.DrawItem)

Friend Module ItemBounds
    Friend Sub GetBounds(ByVal kind As Integer, ByVal index As Integer, ByRef bounds As Rectangle)
    End Sub
End Module

Friend Module PlaceholderPainter
    ''' <summary>
    ''' Marks the area of an item that has no picture.
    ''' </summary>
    Friend Sub Draw(ByVal area As Rectangle)
    End Sub
End Module

Friend Module Backgrounds
    Friend Sub FillGradient(ByVal area As Rectangle, ByVal fillColor As Color)
    End Sub
End Module

' Folders (General.GetMediaFolder)

Friend Module AppPaths
    Friend BaseFolder As String

    Friend Function Combine(ByVal kind As Integer, ByVal fileName As String) As String
        Return General.GetMediaFolder(kind) & fileName
    End Function
End Module

Friend Module DataPaths
    Friend SubFolder As String
End Module

' Classes rather than modules: a module member named Path would hide System.IO.Path.

Friend NotInheritable Class ImageFolders
    Friend Shared Path As String
    Friend Shared ItemKind As Integer
End Class

Friend NotInheritable Class SoundFolders
    Friend Shared Path As String
    Friend Shared Count As Integer
End Class

' Statistics (General.RecordEntry)

Friend Module Totals
    Friend TotalDuration As Integer
    Friend Values() As Integer
End Module

Friend Module PictureCounts
    Friend Photos As Integer
End Module

Friend Module ArrayTools
    Friend Sub ResizeNames(ByRef names() As String, ByVal upperBound As Integer)
        ReDim Preserve names(upperBound)
    End Sub
End Module

Friend Module NoteNames
    Friend Items() As String
End Module

Friend Module CurrentNote
    Friend Name As String
End Module

Friend Module TimeMarks
    Friend Values() As Integer
End Module

Friend Module ExtraCounts
    Friend Items As Integer
End Module

' Text measurement (General.MeasureTextScale)

Friend Module RecordTools
    Friend Sub CopyTextBox(ByRef target As PieceTypes.TextBoxRecord, ByVal source As PieceTypes.TextBoxRecord)
        target = source
    End Sub
End Module

Friend Module FontScaler
    Friend Sub GetScale(ByVal boxIndex As Integer, ByVal fontSize As Single, ByRef scale As Single, ByVal baseSize As Single)
    End Sub
End Module

Friend Module GlyphTable
    Friend Heights() As Integer
End Module

' Counters

Friend Module LookupStats
    Friend SearchCount As Integer
End Module

Friend Module WaitStats
    Friend WaitTime As Integer
End Module

Friend Module TimeOffset
    Friend Value As Single
End Module
