Imports System.IO

Module GameRoutines
    Friend Sub UpdateElapsedTime(ByRef elapsed As Long)
        Dim delta As Long
        If PlaybackFlags.IsPlaying AndAlso SoundOptions.MusicEnabled AndAlso GameBoard.TrackCount > 0 Then
            If GameBoard.TrackIndex <= GameBoard.TrackCount - 1 Then
                If VideoSettings.MediaHandle <> Integer.MinValue Then
                    MusicPlayer.Player.Play(GameBoard.TrackFiles(GameBoard.TrackIndex), MusicPlayer.Volume)
                    PlayerState.TrackStarted = True
                End If
            End If
        End If
        If ProgressDisplay.Tracker IsNot Nothing AndAlso ProgressDisplay.Tracker.Active Then
            ProgressDisplay.Tracker.UpdatePosition()
            If Not PlaybackOptions.KeepTracking Then ProgressDisplay.Tracker.SetHold(True)
        End If
        Dim currentTicks As Long
        Clock.GetTicks(currentTicks)
        delta = CInt(currentTicks - GameBoard.LastTicks)
        elapsed = elapsed + delta
        SessionDefaults.AutoAdvance = False
    End Sub

    Friend Sub ResizeBitmapArray(ByRef images() As Bitmap, ByVal upperBound As Integer)
        ReDim Preserve images(upperBound)
    End Sub

    Friend Sub ReleaseBuffers()
        If CryptoSettings2.Buffer IsNot Nothing Then CryptoSettings2.Buffer.Clear() : CryptoSettings2.Buffer = Nothing
        If ImageCache.Items IsNot Nothing Then ImageCache.Items.Clear() : ImageCache.Items = Nothing
    End Sub

    Friend Sub ResolveBitmapSlots(ByVal mode As Integer)
        Dim bitmapIndex As Integer, imageWidth As Integer
        Dim imageHeight As Integer, slot As Integer, entry As Integer
        For slot = 1 To GameBoard.SlotCount
            If GameBoard.SlotBitmapIndex(slot) = -2 Then
                entry = GameBoard.SlotEntry(slot)
                If CellTable.Cells(entry).PicturePath.Length = 0 Then
                    GameBoard.SlotBitmapIndex(slot) = -1
                Else
                    For bitmapIndex = 1 To 12
                        If GameBoard.Pictures(bitmapIndex) IsNot Nothing AndAlso CellTable.Cells(entry).PicturePath = GameBoard.PicturePaths(bitmapIndex) Then
                            If mode = 1 AndAlso GameBoard.PictureStatus(bitmapIndex) = 0 Then
                                imageWidth = GameBoard.Pictures(bitmapIndex).Width
                                imageHeight = GameBoard.Pictures(bitmapIndex).Height
                                If imageWidth = CellTable.Cells(entry).PictureWidth AndAlso imageHeight = CellTable.Cells(entry).PictureHeight Then Exit For
                            End If
                            If mode = 2 AndAlso GameBoard.PictureStatus(bitmapIndex) = 0 Then Exit For
                        End If
                    Next
                    If bitmapIndex <= 12 Then
                        GameBoard.SlotBitmapIndex(slot) = bitmapIndex
                    Else
                        For bitmapIndex = 1 To 12
                            If GameBoard.PicturePaths(bitmapIndex).Length = 0 Then Exit For
                        Next
                        PlayerRoutines.LoadCellPicture(entry, bitmapIndex, mode)
                        GameBoard.SlotBitmapIndex(slot) = bitmapIndex
                    End If
                End If
            End If
        Next
    End Sub

    Friend Sub PlayMusic()
        Dim result As Integer
        Dim found As Boolean
        Dim path As String
        path = AppPaths.Combine(1, MusicTracks.CurrentName() & ".ogg")
        CanvasHelpers.ReadFileContents(path, 1, found, TempFiles.MusicFile)
        If found = True Then
            AudioLoader.LoadStream(TempFiles.MusicFile, 1, LevelData.MusicHandle)
            If LevelData.MusicHandle <> Integer.MinValue Then
                AudioChannel.Start(LevelData.MusicHandle, -1, -1, result)
                If result = 0 Then Exit Sub
            Else
                MediaUtilities.DeleteFileIfExists(TempFiles.MusicFile)
                TempFiles.MusicFile = ""
                Exit Sub
            End If
            MusicMonitor.Begin()
        Else
            Exit Sub
        End If
    End Sub

    Friend Sub ResetCounters()
        Dim index As Integer
        For index = 1 To 11
            ScoreTable.LineTotals(index) = 0
        Next
        GameBoard.Score = 0
        PlayerState.Lines = 0
        GameBoard.Level = 0
    End Sub

    Friend Sub DrawBevelBorder(ByVal target As Graphics, ByVal highlightColor As Color, ByVal shadowColor As Color, ByVal bounds As Rectangle)
        Dim x1 As Integer, y1 As Integer, x2 As Integer, y2 As Integer
        Dim points() As Point
        Dim borderPen As Pen
        x1 = bounds.Left
        y1 = bounds.Top
        x2 = bounds.Right - 1
        y2 = bounds.Bottom - 1
        borderPen = New Pen(highlightColor)
        points = New Point() {New Point(x1, y2), New Point(x1, y1), New Point(x2, y1)}
        target.DrawLines(borderPen, points)
        borderPen.Dispose()
        borderPen = Nothing
        borderPen = New Pen(shadowColor)
        points = New Point() {New Point(x2, y1), New Point(x2, y2), New Point(x1, y2)}
        target.DrawLines(borderPen, points)
        borderPen.Dispose()
        borderPen = Nothing
    End Sub

    Friend Sub DrawImageFit(ByVal area As Rectangle, ByVal picture As Image)
        Dim imageWidth As Integer
        Dim scaleX As Single
        Dim x As Integer
        imageWidth = picture.Width
        Dim imageHeight As Integer = picture.Height
        scaleX = CSng(area.Width / imageWidth)
        Dim scale As Single
        Dim scaleY As Single = CSng(area.Height / imageHeight)
        If scaleX <= scaleY Then scale = scaleX Else scale = scaleY
        imageWidth = CInt(imageWidth * scale)
        imageHeight = CInt(imageHeight * scale)
        x = area.Left + CInt((area.Width - imageWidth) / 2)
        Dim y As Integer = area.Top + CInt((area.Height - imageHeight) / 2)
        GameBoard.Canvas.DrawImage(picture, x, y, imageWidth, imageHeight)
    End Sub

    Friend Sub ReadTileData(ByVal reader As BinaryReader, ByVal fileVersion As Integer)
        Dim style As Integer, rawStyle As Integer
        TileSet.Count = reader.ReadInt16
        If TileSet.Count < 1 OrElse TileSet.Count > 1000 Then
            Err.Raise(4006)
        End If
        BitmapLoader.PrepareTiles(TileSet.Count)
        Dim mouseOver As Boolean, index As Integer
        Dim record As TileTypes.ControlTile
        For index = 1 To TileSet.Count
            record.Visible = CBool(reader.ReadByte)
            record.ForeColor = reader.ReadInt32
            record.BackColor = reader.ReadInt32
            record.BorderStyle = reader.ReadByte
            record.Alignment = reader.ReadByte
            record.PosX = reader.ReadInt16
            record.PosY = reader.ReadInt16
            record.Width = reader.ReadInt16
            record.Height = reader.ReadInt16
            record.FontSize = reader.ReadInt16
            record.ImageIndex = reader.ReadInt16
            record.TextIndex = reader.ReadInt16
            record.TabOrder = reader.ReadInt16
            rawStyle = reader.ReadInt16
            If fileVersion <= 8 Then
                style = 0
                If (rawStyle And 8) <> 0 Then style = style Or 1 ' Bold
                If (rawStyle And 8) <> 0 Then style = style Or 2 ' Italic
                If (rawStyle And 16) <> 0 Then style = style Or 4 ' Underline
            End If
            If fileVersion >= 9 Then style = rawStyle
            record.FontStyle = style
            If fileVersion <= 3 Then
                mouseOver = False
            End If
            If fileVersion >= 4 Then mouseOver = CBool(reader.ReadByte)
            record.MouseOver = mouseOver
            LevelData.Tiles(index) = record
        Next index
        FormSettings.BackColor = reader.ReadInt32
    End Sub

    Friend Sub ReadShapeData(ByVal reader As BinaryReader, ByVal fileVersion As Integer, ByVal shapeIndex As Integer)
        Dim actionType As Integer
        Dim shape As ShapeTypes.ShapeRecord
        Dim lastIndex As Integer
        If shapeIndex = -1 Then
            TitleColumns.ShapeCount = reader.ReadInt16
            If TitleColumns.ShapeCount < 0 OrElse TitleColumns.ShapeCount > 1000 Then
                Err.Raise(4008)
            End If
            ShapeLoader.Allocate(TitleColumns.ShapeCount)
        End If
        Dim index As Integer, firstIndex As Integer
        If shapeIndex = -1 Then
            firstIndex = 1
            lastIndex = TitleColumns.ShapeCount
        ElseIf shapeIndex <> -1 Then
            firstIndex = shapeIndex
            lastIndex = shapeIndex
        End If
        Dim fileName As String = Nothing
        For index = firstIndex To lastIndex
            shape.ShapeKind = reader.ReadByte
            shape.PictureIndex = reader.ReadInt16
            shape.Left = reader.ReadSingle
            shape.Top = reader.ReadSingle
            shape.Width = reader.ReadSingle
            shape.Height = reader.ReadSingle
            If fileVersion <= 9 Then
                shape.TextBold = False
                shape.TextItalic = False
                shape.TextUnderline = False
                shape.TextSize = 0
            End If
            If fileVersion >= 10 Then
                shape.TextBold = CBool(reader.ReadByte)
                shape.TextItalic = CBool(reader.ReadByte)
                shape.TextUnderline = CBool(reader.ReadByte)
                shape.TextSize = reader.ReadInt16
            End If
            shape.BorderWidth = reader.ReadByte
            ColorReader.ReadColor(reader, shape.FillColor)
            ColorReader.ReadColor(reader, shape.LineColor)
            If fileVersion <= 14 Then
                LabelPainter.ReadString(reader, fileName)
                If fileName.Length = 0 Then
                    actionType = 0
                Else : actionType = 9
                End If
                shape.ActionType = actionType : shape.ActionText = "" : shape.ActionTarget = "" : shape.SoundFile = fileName : shape.AlternateSoundFile = fileName
            End If
            If fileVersion >= 15 Then
                shape.ActionType = reader.ReadByte
                LabelPainter.ReadString(reader, shape.ActionText)
                LabelPainter.ReadString(reader, shape.ActionTarget)
                LabelPainter.ReadString(reader, shape.SoundFile)
                LabelPainter.ReadString(reader, shape.AlternateSoundFile)
            End If
            LabelPainter.ReadString(reader, shape.Caption)
            shape.Layer = reader.ReadInt16
            shape.GroupId = reader.ReadInt16
            ShapeStore.Shapes(index) = shape
        Next index
    End Sub

    Friend Sub ClearSlotIndices()
        Dim index As Integer
        For index = 0 To 40
            GameBoard.SlotIndices(index) = -1
        Next index
    End Sub

    Friend Sub DrawInsetFrame(ByVal frame As Rectangle)
        FramePainter.DrawBorder(FrameColors.DarkShadow, HighlightColors.Highlight, frame)
        frame.Inflate(-1, -1)
        FramePainter.DrawBorder(GameBoard.ShadowColor, LightColors.Light, frame)
        frame.Inflate(-1, -1)
        FramePainter.DrawBorder(FrameColors.DarkShadow, FrameColors.DarkShadow, frame)
        frame.Inflate(-1, -1)
        FramePainter.DrawBorder(LightColors.Light, GameBoard.ShadowColor, frame)
        frame.Inflate(-1, -1)
        FramePainter.DrawBorder(HighlightColors.Highlight, FrameColors.DarkShadow, frame)
    End Sub

    Friend Sub ResizeShortArray(ByRef values() As Short, ByVal upperBound As Integer)
        ReDim Preserve values(upperBound)
    End Sub

    Friend Sub GetImageSizes(ByRef pieceWidth As Integer, ByRef previewWidth As Integer, ByRef panelHeight As Integer)
        If DisplayMode.IsWide = False Then
            pieceWidth = SmallImages.Piece.Width
            previewWidth = RefreshOverlay.Preview.Width
            panelHeight = DisplayConfig.Panel.Height
        End If
        If DisplayMode.IsWide = True Then
            pieceWidth = LargeImages.Piece.Width
            previewWidth = ScreenLayout.Preview.Width
            panelHeight = WideLayout.Panel.Height
        End If
    End Sub

    Friend Sub LoadSpriteEntry(ByVal index As Integer)
        PageState.SpriteName = SpriteNames.Items(index)
        PageNumberState.SpriteFrame = SpriteFrames.Items(index)
        ActiveSprite.Delay = SpriteDelays.Items(index)
        ActiveSpriteMode.Mode = SpriteModes.Items(index)
    End Sub
End Module
