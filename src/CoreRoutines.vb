Imports System.IO
Imports System.Security.Cryptography

Module CoreRoutines
    Friend Sub FindAdjacentEntry(ByVal direction As Integer, ByRef target As Integer)
        Dim endLine, stepValue, startLine As Integer
        Dim cell As Integer
        Dim line As Integer
        Dim kind As Integer
        Dim found As Boolean

        'Set the direction to search in
        If direction = 27 Then
            startLine = ResourceTables.Entries(Selection.CurrentEntry - 1).LastLine
            endLine = ResourceTables.Entries(ViewState.TopEntry).FirstLine
            stepValue = -1
        End If
        If direction = 28 Then
            startLine = ResourceTables.Entries(Selection.CurrentEntry + 1).FirstLine
            endLine = ResourceTables.Entries(ScrollState.BottomEntry).LastLine
            stepValue = 1
        End If

        For line = startLine To endLine Step stepValue
            If TimeColumns.Lines(line).LastCell <> 0 Then
                For cell = TimeColumns.Lines(line).FirstCell To TimeColumns.Lines(line).LastCell
                    kind = StorageTable.CellKinds(cell)
                    If kind = 5 OrElse kind = 6 OrElse kind = 7 Then
                        found = True
                        Exit For
                    End If
                Next cell
            End If
            If found Then Exit For
        Next line
        If Not found Then
            target = -1
            Exit Sub
        End If

        LineNavigator.MoveTo(1, line, target)
    End Sub

    Friend Sub RedrawBoard(ByVal mode As Integer)
        Dim area As Region

        If mode = 1 Then
            ClipRegionHelpers.RefreshLayout()
            AudioTrimmer.Refresh()
            OverlayState.Refresh()
            WaveTableState.Refresh()
        End If

        If mode = 2 Then
            AppHelpers.PrepareRedraw()
            area = New Region(MainHost.Main.picVideo.ClientRectangle)
            RegionLayout.FillClipRegion(area)
            BoardPainter.Draw()
            RegionUtilities.InvalidateRegion(area)
            area.Dispose()
            area = Nothing
        End If

    End Sub

    Friend Sub EnsureCellCapacity(ByVal mode As Integer, ByVal required As Integer)
        Dim upper As Integer

        upper = UBound(GameBoard.CellValues)
        If mode = 1 Then
            If upper <> 80000 Then
                GameBoard.CellValues = New Integer(80000) {}
                GameBoard.CellFlags = New Integer(80000) {}
            End If
        End If

        If mode = 2 Then
            Dim capacity As Integer = upper
            While capacity < required
                capacity = capacity + 80000
            End While
            If upper <> capacity Then
                ReDim Preserve GameBoard.CellValues(capacity)
                ReDim Preserve GameBoard.CellFlags(capacity)
            End If
        End If
    End Sub

    Friend Sub ReadCharts(ByVal reader As BinaryReader, ByVal version As Integer, ByVal index As Integer)
        Dim e As Integer
        Dim chart As PieceTypes.ChartRecord
        Dim labelStyle, lastIndex, chartKind As Integer
        Dim palette As Integer
        Dim firstIndex As Integer
        Dim itemKind, itemId As Integer
        Dim chartIndex As Integer
        Dim size As Integer
        Dim labelText As String

        CallCounter.Count += 1
        ViewState.LoadTicks += 1

        If index = -1 Then
            ChartState.ChartCount = reader.ReadInt16
            If ChartState.ChartCount < 0 OrElse ChartState.ChartCount > 100 Then
                Err.Raise(4008)
            End If
            ChartStorage.Allocate(ChartState.ChartCount)
        End If

        If index = -1 Then
            firstIndex = 1
            lastIndex = ChartState.ChartCount
        End If
        If index <> -1 Then
            firstIndex = index
            lastIndex = index
        End If

        For chartIndex = firstIndex To lastIndex
            size = 10
            ReDim chart.HeaderTexts(size)
            size = 80
            ReDim chart.SeriesKinds(size)
            ReDim chart.SeriesIds(size)
            ReDim chart.SeriesX(size)
            ReDim chart.SeriesY(size)
            ReDim chart.FrameKinds(size)
            ReDim chart.FrameIds(size)
            ReDim chart.FrameX(size)
            ReDim chart.FrameY(size)
            ReDim chart.LabelStyles(size)
            ReDim chart.LabelPrefixes(size)
            ReDim chart.LabelSuffixes(size)
            ReDim chart.LabelTexts(size)
            ReDim chart.LabelAltTexts(size)
            ReDim chart.DataLabels(size)
            ReDim chart.DataLabelX(size)
            ReDim chart.DataLabelY(size)
            ReDim chart.FrameStyles(size)
            ReDim chart.FrameTitles(size)
            ReDim chart.FrameCaptions(size)
            ReDim chart.FrameBorders(size)
            ReDim chart.FrameFonts(size)
            ReDim chart.FrameNotes(size)
            ReDim chart.LegendValues(5)
            chart.MarginUnits = 0
            chart.MarginMode = 0
            chart.MarginLeft = 0
            chart.MarginTop = 0
            chart.LinkedIndex = -1
            chart.Palette = 0
            chart.PosLeft = reader.ReadInt16
            chart.PosTop = reader.ReadInt16
            chart.PosWidth = reader.ReadInt16
            chart.PosHeight = reader.ReadInt16

            If version <= 16 Then
                chart.ZOrder = 0
            End If
            If version >= 17 Then
                chart.ZOrder = reader.ReadByte
            End If

            LabelPainter.ReadText(reader, chart.Name)
            LabelPainter.ReadText(reader, chart.Caption)

            chart.IsVisible = reader.ReadByte
            chart.IsLocked = reader.ReadByte
            chart.Style = reader.ReadInt16

            ColorReader.ReadColor(reader, chart.ForeColor)
            ColorReader.ReadColor(reader, chart.BackColor)

            chartKind = reader.ReadByte

            If version <= 5 Then
                If chartKind > 1 Then
                    chartKind = chartKind + 1
                End If
            End If

            chart.ChartKind = chartKind

            If chartKind = 1 Then
                'Header/Footer parameters
                size = 10
                For e = 1 To size
                    LabelPainter.ReadText(reader, chart.HeaderTexts(e))
                Next e

                'Page margins
                chart.MarginUnits = reader.ReadByte
                chart.MarginMode = reader.ReadByte
                chart.MarginLeft = reader.ReadSingle
                chart.MarginTop = reader.ReadSingle
            End If

            If (chartKind = 2 Or chartKind = 3 Or chartKind = 4 Or chartKind = 6 Or chartKind = 7) Then

                If version <= 4 Then
                    size = 20
                End If
                If version = 5 Then
                    size = 40
                End If
                If version = 6 Then
                    size = 40
                End If
                If version >= 7 Then
                    size = 80
                End If

                For e = 1 To size

                    itemKind = reader.ReadByte
                    itemId = reader.ReadInt16

                    If chartKind <> 7 Then
                        chart.SeriesKinds(e) = itemKind
                        chart.SeriesIds(e) = itemId
                    End If
                    If chartKind = 7 Then
                        chart.FrameKinds(e) = itemKind
                        chart.FrameIds(e) = itemId
                    End If

                    If itemKind <> 0 AndAlso itemId <> -1 Then

                        If chartKind <> 7 Then
                            chart.SeriesX(e) = reader.ReadSingle
                            chart.SeriesY(e) = reader.ReadSingle
                        End If
                        If chartKind = 7 Then
                            chart.FrameX(e) = reader.ReadSingle
                            chart.FrameY(e) = reader.ReadSingle
                        End If

                        If (chartKind = 2 Or chartKind = 3 Or chartKind = 6) Then

                            If version <= 14 Then
                                LabelPainter.ReadText(reader, labelText)

                                If labelText.Length = 0 Then
                                    labelStyle = 0
                                Else
                                    labelStyle = 9
                                End If
                                chart.LabelStyles(e) = labelStyle

                                chart.LabelPrefixes(e) = ""
                                chart.LabelSuffixes(e) = ""
                                chart.LabelTexts(e) = labelText
                                chart.LabelAltTexts(e) = labelText
                            End If

                            If version >= 15 Then
                                chart.LabelStyles(e) = reader.ReadByte
                                LabelPainter.ReadText(reader, chart.LabelPrefixes(e))
                                LabelPainter.ReadText(reader, chart.LabelSuffixes(e))
                                LabelPainter.ReadText(reader, chart.LabelTexts(e))
                                LabelPainter.ReadText(reader, chart.LabelAltTexts(e))
                            End If

                        End If

                        If (chartKind = 2 Or chartKind = 3 Or chartKind = 6) Then
                            'Data Label parameters
                            LabelPainter.ReadText(reader, chart.DataLabels(e))
                            chart.DataLabelX(e) = reader.ReadInt16
                            chart.DataLabelY(e) = reader.ReadInt16
                        End If

                        If (chartKind = 7) Then
                            'Frame parameters
                            chart.FrameStyles(e) = reader.ReadByte
                            LabelPainter.ReadText(reader, chart.FrameTitles(e))
                            LabelPainter.ReadText(reader, chart.FrameCaptions(e))
                            chart.FrameBorders(e) = reader.ReadByte
                            LabelPainter.ReadText(reader, chart.FrameFonts(e))
                            LabelPainter.ReadText(reader, chart.FrameNotes(e))
                        End If

                    End If
                Next e
            End If

            If chartKind = 5 Then
                chart.LinkedIndex = reader.ReadInt16
            End If

            If chartKind = 6 Then
                If version <= 2 Then
                    palette = 15
                End If
                If version >= 3 Then
                    palette = reader.ReadByte
                End If
                chart.Palette = palette
            End If

            If chartKind = 7 Then
                'Legend parameters
                For e = 1 To 5
                    chart.LegendValues(e) = reader.ReadInt16
                Next e
            End If

            RecordCopier.CopyChart(LayerTable.Charts(chartIndex), chart)

        Next chartIndex

    End Sub

    Friend Sub GetGridDimensions(ByRef visibleColumns As Integer, ByRef visibleRows As Integer, ByRef bufferRows As Integer)

        CallCounter.Count += 1
        ScreenLayout.ResizeTicks += 1

        'get number of columns
        visibleColumns = CInt(20 / GameBoard.ZoomFactor)
        If visibleColumns < 2 Then visibleColumns = 2
        'get number of rows
        visibleRows = CInt(80 / GameBoard.ZoomFactor)
        If visibleRows < 20 Then visibleRows = 20
        bufferRows = CInt(400 / GameBoard.ZoomFactor)

    End Sub

    Friend Sub ResetRenderState()
        Dim count As Integer = ResetCounter.Value
        Dim elapsed As Single = ElapsedSeconds.Total

        ResetCounter.Value = count + 1
        ElapsedSeconds.Total = elapsed + 1
        LoadCounter.Value = count + CInt(elapsed)

        With RenderFlags
            If .DirtyCells IsNot Nothing Then
                .DirtyCells.Clear()
                .DirtyCells = Nothing
            End If
        End With
    End Sub

    Friend Sub HandleWindowStateChange(ByVal sizeState As FormWindowState)

        RuntimeCounters.SessionCounter += 1
        ScreenLayout.ResizeTicks += 1

        ' changes in object size when the window is maximised/restored
        WindowSizing.UpdateBounds()

        If sizeState = FormWindowState.Normal Then
            If RegionPainter.IsScaled Then
                MainHost.Main.ApplyScaledLayout()
            End If
            If Not RegionPainter.IsScaled Then
                SheetViews.ActiveView.RestoreLayout()
            End If
        End If

        If RibbonState.IsShown Then WindowLayoutHelpers.LayoutPanels(4)
        If GameBoard.ShowControls Then WindowLayoutHelpers.LayoutPanels(3)
        If LoadCounter.ShowDisplay Then WindowLayoutHelpers.LayoutPanels(2)

        If FormRegistry.PlayerForm IsNot Nothing Then
            FormRegistry.PlayerForm.ArrangeControls()
        End If
        If ControlPanels.Window IsNot Nothing Then
            ControlPanels.Window.Reposition()
        End If
        If DisplayPanels.Window IsNot Nothing Then
            DisplayPanels.Window.Reposition()
        End If
        If FormatPanels.Window IsNot Nothing Then
            FormatPanels.Window.Reposition()
        End If

    End Sub

    Friend Sub GetZoomLevel(ByVal viewIndex As Integer, ByRef zoom As Single)
        Dim layoutIndex, kind As Integer

        With ViewData.Views(viewIndex)
            kind = .Kind        'What type of view is this?
            layoutIndex = .LayoutIndex
        End With

        If kind = 1 Then
            zoom = ViewData.Views(viewIndex).Scale * CellTable.Layouts(layoutIndex).Factor * 96 / GameBoard.Dpi
        End If

        If kind = 2 Then
            zoom = ViewData.Views(viewIndex).Scale * 96 / GameBoard.Dpi      'zoom at 100%
        End If

    End Sub

    Friend Sub DisableAutoAdvance()

        SessionDefaults.AutoAdvance = False

    End Sub

    Friend Sub ClearSheets()

        WorkbookState.SheetCount = 0
        ResizeSheetArrays(WorkbookState.SheetCount)

    End Sub

    Friend Sub ResizeSheetArrays(ByVal newSize As Integer)

        FrameIndex.Value += 1

        RegionState.ResizeArray(SheetData.Sheets, newSize)
        RegionState.ResizeArray(LookupTables.EntryNames, newSize)
        RegionState.ResizeArray(SheetNames.Titles, newSize)
        ReDim Preserve CallCounter.SheetEntries(newSize)

    End Sub

    Friend Sub ResetSelection()

        PageCounters.Resets += 1
        RefreshOverlay.ResetTicks += 1

        SelectionHelpers.SelectRange(1, 50, True, True, True)
        ToolbarState.SetMode(0)
        FontState.SetMode(0)
        BorderState.SetMode(0)
        FillState.SetMode(0)
        AlignState.SetMode(0)
        RangeStart.Offset = 0
    End Sub

    Friend Sub WriteHeaderSection(ByRef output As MemoryStream)

        ArchiveReader.ReadEntry(PackageState.Source, 0, 1, 1, -1, 10, PageState.SectionOffsets(1), 0, GameBoard.SectionSizes(1), SectionKeys.Lengths(1), 0, SectionFlags.Values(1), output)
    End Sub

    Friend Sub ApplyTransparency(ByVal column As Integer, ByVal row As Integer, ByRef pixelColor As Color)
        Dim found As Boolean
        Dim i As Integer
        Dim lookups As Integer = PageState.Lookups
        Dim scale As Single = GridSettings.GridScale

        PageState.Lookups = lookups + 1
        GridSettings.GridScale = scale + 1
        ActivityCounters.Total = lookups + CInt(scale)

        found = False
        For i = 1 To GameBoard.MarkCount
            If GameBoard.MarkRows(i) = row AndAlso GameBoard.MarkColumns(i) = column Then
                found = True
                Exit For
            End If
        Next i

        If found AndAlso GameBoard.MarkLevels(i + SheetViews.ActiveView.PageOffset()) > 0 Then
            pixelColor = Color.FromArgb(0, pixelColor.R, pixelColor.G, pixelColor.B)
        End If
    End Sub

    Friend Sub ExtractPackage(ByVal source As FileStream, ByVal copyFirst As Integer, ByVal copySecond As Integer, ByVal copyThird As Integer, _
                              ByVal firstId As Integer, ByVal secondId As Integer, ByVal position As Long, _
                              ByVal firstLength As Integer, ByVal secondLength As Integer, ByVal thirdLength As Integer, _
                              ByVal firstExtra As Short, ByVal secondExtra As Short, ByRef destination As Stream)
        Dim data() As Byte
        Dim total As Integer
        Dim signature() As Byte
        Dim offset As Long
        Dim payloadLength As Integer

        LoadCounter.Value += 1
        LoadTimer.Ticks += 1

        payloadLength = firstLength + secondLength + thirdLength + firstExtra + secondExtra
        total = 128 + payloadLength

        If payloadLength > 0 Then
            source.Position = position
            data = New Byte(total - 1) {}
            Dim bytesRead As Integer = source.Read(data, 0, total)
            If bytesRead < total Then
                Err.Raise(1001)
            End If

            signature = New Byte(127) {}
            Array.Copy(data, 0, signature, 0, 128)

            Dim hasher As New MD5CryptoServiceProvider()
            Dim hashName As String
            Dim hash() As Byte = hasher.ComputeHash(data, 128, payloadLength)
            hashName = "MD5"
            If Not AppState.SignatureKey.VerifyHash(hash, CryptoConfig.MapNameToOID(hashName), signature) Then
                Err.Raise(1003)
            End If

            offset = 128
            source.Position = position + offset
            If copyFirst = 1 Then
                ChartStorage.CopySection(source, firstId, offset, firstLength, firstExtra, destination)
            End If

            offset = offset + firstLength + firstExtra
            source.Position = position + offset
            If copySecond = 1 Then
                ChartStorage.CopySection(source, secondId, offset, secondLength, secondExtra, destination)
            End If

            offset = offset + secondLength + secondExtra
            If copyThird = 1 Then
                destination.Write(data, CInt(offset), thirdLength)
            End If

            ReDim data(0)
            data = Nothing
        End If
    End Sub

End Module
