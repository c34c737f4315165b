Friend Module PlayerRoutines

    Friend Sub GetPlayState(ByRef playState As WMPLib.WMPPlayState)
        playState = FormRegistry.PlayerForm.MediaPlayer.playState
    End Sub

    Friend Sub LookupDisplayText(ByVal index As Integer, ByRef displayText As String)
        Dim itemName As String = Nothing
        ItemNames.GetName(index, itemName)
        NameFormatter.FormatName(itemName, displayText)
    End Sub

    Friend Sub FindRecord(ByVal column As Integer, ByVal target As Integer, ByRef result As Integer)
        Dim high, low, middle, value As Integer

        low = LookupTables.RecordCount - 1
        high = SearchBounds.LastRecord + 1
        While (high - low) > 1
            middle = (low + high) \ 2
            If column = 1 Then
                value = ResourceTables.Entries(middle).Position
            ElseIf column = 2 Then
                value = ResourceTables.Entries(middle).Line
            ElseIf column = 3 Then
                value = ResourceTables.Entries(middle).TabNumber
            End If
            If value < target Then
                low = middle
            ElseIf value > target Then
                high = middle
            Else
                result = middle
                Exit Sub
            End If
        End While
        result = low

    End Sub

    Friend Sub ResizeRecords(ByVal upperBound As Integer)
        ReDim Preserve TimeColumns.Records(upperBound)
    End Sub

    Friend Sub CloseReader(ByRef stream As System.IO.Stream, ByRef reader As System.IO.BinaryReader)
        On Error Resume Next
        If reader IsNot Nothing Then
            reader.Close()
            reader = Nothing
        End If
        If stream IsNot Nothing Then
            stream.Close()
            stream = Nothing
        End If
    End Sub

    Friend Sub SyncToCurrentEntry()
        Dim tabNumber, position As Integer
        position = ResourceTables.Entries(SelectionState.CurrentIndex).Position
        If position <> TemplateStrings.CurrentPosition Then
            PositionControl.MoveTo(position)
        End If

        tabNumber = TimeColumns.Records(TemplateStrings.CurrentPosition).TabNumber
        If tabNumber <> GridSettings.SelectedTab Then
            TabSwitcher.ShowTab(tabNumber)
        End If

        DisplayUpdater.RefreshView()
    End Sub

    Friend Sub ValidateCulture()
        Dim culture As Globalization.CultureInfo
        Dim cultureId As Integer
        cultureId = CryptoSettings.DefaultLcid
        For Each culture In Globalization.CultureInfo.GetCultures(Globalization.CultureTypes.NeutralCultures)
            If cultureId = culture.LCID Then
                GoTo CultureFound
            End If
        Next
        For Each culture In Globalization.CultureInfo.GetCultures(Globalization.CultureTypes.SpecificCultures)
            If cultureId = culture.LCID Then
                GoTo CultureFound
            End If
        Next
        cultureId = Globalization.CultureInfo.InstalledUICulture.LCID
CultureFound:
        CryptoSettings.DefaultLcid = cultureId
    End Sub

    Friend Sub LoadCellPicture(ByVal cellIndex As Integer, ByVal boardIndex As Integer, ByVal unusedValue As Integer)
        Dim status As Integer
        Dim picturePath As String

        picturePath = CellTable.Cells(cellIndex).PicturePath
        GameBoard.PicturePaths(boardIndex) = picturePath
        Dim message As String
        Dim fileFound As Boolean
        Dim pictureLoaded As Boolean
        PictureLoader.LoadPicture(picturePath, fileFound, pictureLoaded, GameBoard.Pictures(boardIndex))

        If fileFound = True Then
            If pictureLoaded = True Then
                If GameBoard.Pictures(boardIndex).Width = CellTable.Cells(cellIndex).PictureWidth _
                  AndAlso GameBoard.Pictures(boardIndex).Height = CellTable.Cells(cellIndex).PictureHeight Then
                    GameBoard.PictureStatus(boardIndex) = 0
                    GameBoard.PictureMessages(boardIndex) = ""
                Else
                    message = TextFormatter.FormatMessage(EncodingOptions.SizeMismatchText, picturePath, False)
                    status = -3
                    GameBoard.PictureStatus(boardIndex) = status
                    GameBoard.PictureMessages(boardIndex) = message
                End If
            Else
                message = TextFormatter.FormatMessage(LoadMessages.LoadFailedText, picturePath, True)
                status = -2
                GameBoard.PictureStatus(boardIndex) = status
                GameBoard.PictureMessages(boardIndex) = message
            End If
        Else
            message = TextFormatter.FormatMessage(PictureMessages.NotFoundText, picturePath, False)
            status = -1
            GameBoard.PictureStatus(boardIndex) = status
            GameBoard.PictureMessages(boardIndex) = message
        End If

    End Sub

    Friend Sub WriteBitmap(ByVal writer As System.IO.BinaryWriter, ByVal picture As System.Drawing.Bitmap)

        Dim bytes() As Byte
        Dim bitmapData As System.Drawing.Imaging.BitmapData
        Dim width As Integer
        If picture Is Nothing Then
            width = 0
            writer.Write(width)
        Else
            width = picture.Width
            Dim height As Integer
            height = picture.Height
            Dim bytesPerPixel As Integer
            bytesPerPixel = 3

            Dim stride As Integer
            stride = ((width * bytesPerPixel) + 3) And &HFFFC
            Dim byteCount As Integer
            byteCount = stride * height
            ReDim bytes(byteCount - 1)
            bitmapData = New System.Drawing.Imaging.BitmapData
            With picture
                bitmapData = .LockBits(New Rectangle(0, 0, width, height), Imaging.ImageLockMode.ReadOnly, Imaging.PixelFormat.Format24bppRgb)
                System.Runtime.InteropServices.Marshal.Copy(bitmapData.Scan0, bytes, _
                        0, byteCount)
                .UnlockBits(bitmapData)
            End With
            writer.Write(picture.Width)
            writer.Write(picture.Height)
            writer.Write(byteCount)
            writer.Write(bytes)
        End If
    End Sub

    Friend Sub FinishSetup()

        If AutoplayState.IsEnabled = True Then
            ModeSwitcher.SetMode(2)
        End If
        BoardPainter.Repaint()
        FrameIndex.IsReady = True

    End Sub

    Friend Sub StartPlayback()

        FormRegistry.PlayerForm.MediaPlayer.Ctlcontrols.play()

    End Sub

End Module
