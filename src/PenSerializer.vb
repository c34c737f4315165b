Friend Module PenSerializer

    Friend Sub SaveStrokes(ByVal writer As System.IO.BinaryWriter, ByVal picture As DrawingData.StrokePicture)

        Dim pictureCount, strokeCount As Integer
        Dim pictureCopy As DrawingData.StrokePicture = Nothing
        Dim penStyle As System.Drawing.Drawing2D.DashStyle
        StrokeCopier.CopyStrokes(pictureCopy, picture)
        pictureCount = UBound(pictureCopy.PictureX) ' get picture number
        strokeCount = UBound(pictureCopy.StrokeX) ' get # of strokes in that picture
        writer.Write(CShort(pictureCount)) ' save # of pictures in file
        writer.Write(CShort(strokeCount)) ' save # of strokes in each vector

        ' save x coordinates
        RegionUtilities.WriteIntArray(writer, 1, pictureCount, pictureCopy.PictureX)
        ' save y coordinates
        RegionUtilities.WriteIntArray(writer, 2, pictureCount, pictureCopy.PictureY)
        ' save attributes
        RegionUtilities.WriteIntArray(writer, 2, pictureCount, pictureCopy.PictureAttributes)

        'now calculate resulting byte array size and set to proper size
        Dim entriesPerLine As Integer
        entriesPerLine = 48 'array entries per line
        Dim bytes() As Byte 'byte array to use for transfer
        ReDim bytes(entriesPerLine * strokeCount)
        Dim byteIndex As Integer 'index to target array
        byteIndex = 0
        Dim strokeIndex, flags, itemSize As Integer 'array pointers
        For strokeIndex = 1 To strokeCount
            ' save each item(not the most efficient way !!)
            itemSize = 4
            Array.Copy(BitConverter.GetBytes(pictureCopy.StrokeX(strokeIndex)), 0, bytes, byteIndex, itemSize)
            byteIndex += itemSize
            itemSize = 4
            Array.Copy(BitConverter.GetBytes(pictureCopy.StrokeY(strokeIndex)), 0, bytes, byteIndex, itemSize)
            byteIndex += itemSize
            itemSize = 1
            bytes(byteIndex) = CByte(pictureCopy.StrokeCommand(strokeIndex))
            byteIndex += itemSize
            flags = pictureCopy.StrokeFlags(strokeIndex)
            itemSize = 1
            bytes(byteIndex) = CByte(flags)
            byteIndex += itemSize
            If (flags And 1) Then
                itemSize = 4
                ByteHelper.PutValue(pictureCopy.StrokeColor(strokeIndex), bytes, byteIndex)
                byteIndex += itemSize
            End If
            If (flags And 2) Then
                penStyle = pictureCopy.PenDashStyle(strokeIndex)
                itemSize = 4
                'save whether solid or not
                Array.Copy(BitConverter.GetBytes(CInt(penStyle)), 0, bytes, byteIndex, itemSize)
                byteIndex += itemSize
                If (penStyle = Drawing2D.DashStyle.Solid) Then
                    'if solid pen style save color object(long)
                    itemSize = 4
                    Array.Copy(BitConverter.GetBytes(pictureCopy.PenColor(strokeIndex)), 0, bytes, byteIndex, itemSize)
                    byteIndex += itemSize
                    itemSize = 4
                    Array.Copy(BitConverter.GetBytes(CInt(pictureCopy.PenWidth(strokeIndex))), 0, bytes, byteIndex, itemSize)
                    byteIndex += itemSize
                End If
                If (penStyle <> Drawing2D.DashStyle.Solid) Then
                    'if not a dashstyle.solid save color object as a system color with system index
                    ' this should handle system selected changes to the settings
                    itemSize = 2
                    Array.Copy(BitConverter.GetBytes(CShort(pictureCopy.SystemColorIndex(strokeIndex))), 0, bytes, byteIndex, itemSize)
                    byteIndex += itemSize
                    itemSize = 1
                    bytes(byteIndex) = CByte(pictureCopy.ColorKind(strokeIndex))
                    byteIndex += itemSize
                    'and save each of the custom coloring values ARGB
                    itemSize = 4
                    Array.Copy(BitConverter.GetBytes(pictureCopy.PenColor(strokeIndex)), 0, bytes, byteIndex, itemSize)
                    byteIndex += itemSize
                    itemSize = 4
                    Array.Copy(BitConverter.GetBytes(pictureCopy.DashColor(strokeIndex)), 0, bytes, byteIndex, itemSize)
                    byteIndex += itemSize
                    itemSize = 4
                    Array.Copy(BitConverter.GetBytes(CInt(pictureCopy.PenWidth(strokeIndex))), 0, bytes, byteIndex, itemSize)
                    byteIndex += itemSize
                End If
            End If
            If (flags And 4) Then
                itemSize = 2
                Array.Copy(BitConverter.GetBytes(CShort(pictureCopy.FillStyle(strokeIndex))), 0, bytes, byteIndex, itemSize)
                byteIndex += itemSize
            End If
            If (flags And 8) Then
                itemSize = 1
                bytes(byteIndex) = CByte(pictureCopy.StartCap(strokeIndex))
                byteIndex += itemSize
                itemSize = 1
                bytes(byteIndex) = CByte(pictureCopy.EndCap(strokeIndex))
                byteIndex += itemSize
                itemSize = 1
                bytes(byteIndex) = CByte(pictureCopy.HasStartArrow(strokeIndex))
                byteIndex += itemSize
                itemSize = 4
                ByteHelper.PutValue(pictureCopy.StartArrowSize(strokeIndex), bytes, byteIndex)
                byteIndex += itemSize
                itemSize = 1
                bytes(byteIndex) = CByte(pictureCopy.ArrowStyle(strokeIndex))
                byteIndex += itemSize
                itemSize = 1
                bytes(byteIndex) = CByte(pictureCopy.HasEndArrow(strokeIndex))
                byteIndex += itemSize
                itemSize = 4
                ByteHelper.PutValue(pictureCopy.EndArrowSize(strokeIndex), bytes, byteIndex)
                byteIndex += itemSize
            End If
        Next strokeIndex

        'now save array length and array to the file stream
        ArrayTrimmer.TrimBytes(bytes, byteIndex - 1)
        writer.Write(bytes.Length)
        writer.Write(bytes)
    End Sub

    Friend Sub GetBounds(ByVal initialize As Boolean, ByVal xValues() As Single, ByVal yValues() As Single, ByVal firstIndex As Integer, ByVal lastIndex As Integer, ByRef minX As Single, ByRef minY As Single, ByRef maxX As Single, ByRef maxY As Single)
        Dim x, y As Single
        If initialize = True Then
            minX = xValues(firstIndex)
            minY = yValues(firstIndex)
            maxX = minX
            maxY = minY
        End If

        For pointIndex As Integer = firstIndex + 1 To lastIndex
            x = xValues(pointIndex)
            y = yValues(pointIndex)
            If x < minX Then
                minX = x
            End If
            If y < minY Then
                minY = y
            End If
            If x > maxX Then
                maxX = x
            End If
            If y > maxY Then
                maxY = y
            End If
        Next
    End Sub

    Friend Sub RequestRedraw()

        GameBoard.NeedsRedraw = True
        DrawState.RedrawEnabled = False
    End Sub

    Friend Sub CloseFiles(ByRef stream As System.IO.FileStream, ByRef reader As System.IO.BinaryReader, ByRef writer As System.IO.BinaryWriter)

        On Error Resume Next

        If reader IsNot Nothing Then
            reader = Nothing
        End If
        If writer IsNot Nothing Then
            writer.Close()
            writer = Nothing
        End If
        If stream IsNot Nothing Then
            stream.Close()
            stream = Nothing
        End If
    End Sub

    Friend Sub SelectPage(ByVal rowIndex As Integer, ByVal pageIndex As Integer)

        StorageTable.CurrentRow = rowIndex
        PageIndexState.CurrentPage = pageIndex

        UpdateFlags.EventsEnabled = False
        PageLoader.LoadPage()
        UpdateFlags.EventsEnabled = True

        PageFlags.PageChanged = True

        ColorPalette.IsDirty = True

    End Sub

    Friend Sub GetCenterPosition(ByRef position As Integer)

        position = ColumnPosition.Offset + FrameIndex.Width \ 2
        If position > LayoutLimits.MaxPosition Then
            position = LayoutLimits.MaxPosition
        End If

    End Sub

    Friend Sub ResetViews()

        AudioTrimmer.Reset()
        MarkerList.Clear()
        WaveTableState.Reset()
        ViewForms.SliderForm.ResetSlider()
        DisplayUpdater.RefreshAll()
        ViewForms.SliderForm.UpdateSlider()
        ViewForms.SliderForm.RedrawSlider()
    End Sub

End Module
