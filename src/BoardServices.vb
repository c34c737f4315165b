Friend Module RegionState

    Friend CallCount As Integer

    ''' <summary>
    ''' Resizes any array to upper bound upperBound and keeps its items. An array that is Nothing
    ''' is created.
    ''' </summary>
    Friend Sub ResizeArray(Of T)(ByRef values() As T, ByVal upperBound As Integer)
        ReDim Preserve values(upperBound)
    End Sub

    ''' <summary>
    ''' Mode 1 gives the rectangle that is cut out of the clip before the surround is painted;
    ''' mode 2 gives the rectangle the item is then drawn in.
    ''' </summary>
    Friend Sub AdjustRectangle(ByVal mode As Integer, ByRef bounds As Rectangle)
    End Sub

    Friend Sub LoadLayout(ByVal entry As PieceTypes.SoundEntry, ByRef layout As LayoutTypes.ItemLayout)
    End Sub

    ''' <summary>
    ''' Opens the board entry named caption in the archive fileName: its catalogue first, then the
    ''' entry. Mode 1 keeps the arguments, which AudioTrimmer.ReloadRegion passes back with mode 2.
    ''' RecorderState.IsActive tells whether the entry was loaded.
    ''' </summary>
    Friend Sub Open(ByVal mode As Integer, ByVal fileName As String, ByVal index As Integer, ByVal caption As String, ByVal left As Integer, ByVal top As Integer)
        Dim source As IO.FileStream = Nothing
        Dim reader As IO.BinaryReader = Nothing
        Dim entry As IO.MemoryStream = Nothing
        Dim found As Boolean
        Dim entryIndex As Integer
        SoundAssets.FileName = fileName
        ViewState.Index = index
        WaveApi.DeviceName = caption
        ColorState.LeftEdge = left
        WindowPlacement.TopEdge = top
        RecorderState.IsActive = False
        On Error GoTo Failed
        ArchiveInfo.FilePath = fileName
        source = New IO.FileStream(fileName, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
        reader = New IO.BinaryReader(source)
        BoardMaintenance.ReadCatalog(reader)
        MediaTools.CloseReader(source, reader)
        MediaUtilities.FindSortedIndex(EntryNames.Items, caption, found, entryIndex)
        If found Then
            BoardMaintenance.LoadBoardEntry(entryIndex, entry, reader)
            RecorderState.IsActive = True
        End If
        Exit Sub
Failed:
        LineBuffer.Report()
        MediaTools.CloseReader(source, reader)
    End Sub

    ''' <summary>
    ''' The region under the point, or -1.
    ''' </summary>
    Friend Sub HitTest(ByVal x As Integer, ByVal y As Integer, ByRef index As Integer)
        index = -1
    End Sub

    ''' <summary>
    ''' The cell under the point that can take a mark, or -1.
    ''' </summary>
    Friend Sub CanBeOnFormOnlyCopy(ByVal x As Integer, ByVal y As Integer, ByRef cell As Integer)
        cell = -1
    End Sub

End Module


Friend Module ValueHelpers

    ''' <summary>
    ''' Linear interpolation: fraction 0 gives first, 1 gives last.
    ''' </summary>
    Friend Function Interpolate(ByVal first As Integer, ByVal last As Integer, ByVal fraction As Single) As Integer
        Return CInt(first + (last - first) * fraction)
    End Function

End Module


Friend Module BonusTimer
    Friend Duration As Integer
End Module

Friend Module DropTimer
    Friend Interval As Integer
End Module

Friend Module StepTimer
    Friend Interval As Integer
End Module

Friend Module MoveTimer
    Friend Interval As Integer
End Module

Friend Module BlinkTimer
    Friend Interval As Integer
    Friend RedrawCount As Integer
End Module

Friend Module TimerControl
    ''' <summary>
    ''' Puts the intervals stored by RenderQueue.SetSpeedLevel into effect.
    ''' </summary>
    Friend Sub ApplyIntervals()
    End Sub
End Module


Friend Module LoadScreen
    ''' <summary>
    ''' Starts a slice of the staged load: the costs charged in the last slice are forgotten, and
    ''' a load that starts anew (stage 2) starts its progress at 0.
    ''' </summary>
    Friend Sub Begin()
        LoadPosition.Elapsed = 0
        If FrameCounter.LoadStage = 2 Then ProgressBar.Value = 0
    End Sub
End Module

Friend Module LoadBudget
    Friend Reserve As Integer
End Module

Friend Module LoadPosition
    Friend Elapsed As Integer
End Module

Friend Module HeaderMetrics
    Friend Height As Integer
End Module

Friend Module FooterMetrics
    Friend Height As Integer
End Module

Friend Module Margins
    Friend Sub Recalculate()
    End Sub
End Module

Friend Module SoundCache
    Friend Sub Trim()
    End Sub
End Module


Friend Module ResourceCache
    Friend Sub BeginReload()
    End Sub
End Module

Friend Module SpriteCache
    Friend Sub Flush(ByVal mode As Integer)
    End Sub
End Module

Friend Module BitmapCache
    Friend Sub ResolveBitmapSlots(ByVal mode As Integer)
    End Sub
End Module

Friend Module PieceBuilder
    Friend Sub BuildPieces()
    End Sub
End Module

Friend Module PieceStyles
    Friend Sub GetTextVariant(ByVal kind As Integer, ByVal id As Integer, ByRef textVariant As Integer)
    End Sub
End Module

Friend Module PieceTexts
    Friend Sub Rebuild(ByVal pieceCount As Integer)
    End Sub
End Module

Friend Module SpriteLoader
    Friend Sub LoadImage(ByVal kind As Integer, ByVal id As Integer, ByRef imageId As Integer)
    End Sub
End Module

Friend Module BoardRebuilder
    Friend Sub Rebuild(ByVal keepSelection As Boolean, ByVal keepScroll As Boolean, ByVal keepZoom As Boolean, ByVal redraw As Boolean)
    End Sub
End Module

Friend Module BoardScaler
    Friend Sub ApplyZoom()
    End Sub
End Module

Friend Module WrapLayout
    Friend Sub MeasureLines(ByVal zone As Integer, ByVal item As Integer)
    End Sub
End Module


Friend Module LayoutManager
    Friend Sub Rebuild()
    End Sub
End Module

Friend Module LayoutSaver
    Friend Sub Save(ByVal mode As Integer)
    End Sub
End Module

Friend Module SettingsLoader
    Friend Sub Apply(ByVal mode As Integer)
    End Sub
End Module

Friend Module NameCache
    Friend LastIndex As Integer
End Module

Friend Module HistoryList
    ''' <summary>
    ''' Shows RecentHistory.Names in the history list.
    ''' </summary>
    Friend Sub UpdateList()
    End Sub
End Module

Friend Module UndoHistory
    Friend Sub Reset()
    End Sub
End Module

Friend Module PlayList
    Friend Sub SelectTrack(ByVal track As Integer)
    End Sub

    ''' <summary>
    ''' Picks the track that plays next, in order or shuffled.
    ''' </summary>
    Friend Sub PickNext(ByRef found As Boolean, ByVal shuffle As Boolean, ByVal avoidRepeat As Boolean, ByRef trackNumber As Integer, ByRef trackPath As String)
        found = False
    End Sub
End Module


Friend Module TagParser
    Friend Sub ParseTag(ByVal sourceKind As Integer, ByVal tag As String, ByRef hasTag As Boolean, ByRef isTrigger As Boolean, ByRef isSilent As Boolean)
    End Sub

    Friend Sub Refresh()
    End Sub
End Module

Friend Module EntryHighlighter
    Friend Sub Highlight(ByVal zone As Integer, ByVal item As Integer, ByVal index As Integer)
    End Sub
End Module


Friend Module ToolBar
    Friend Enabled As Boolean = True
    Friend SelectedTool As Integer

    Friend Sub SetEnabled(ByVal isEnabled As Boolean)
        Enabled = isEnabled
    End Sub

    Friend Sub SelectTool(ByVal toolIndex As Integer, ByVal isSelected As Boolean)
        If isSelected Then SelectedTool = toolIndex
    End Sub
End Module

Friend Module ToolLookup
    Friend Sub FindTool(ByVal toolId As Integer, ByRef toolIndex As Integer)
    End Sub
End Module

Friend Module SelectionHelpers
    Friend Sub SelectRange(ByVal first As Integer, ByVal last As Integer, ByVal clearText As Boolean, ByVal clearShapes As Boolean, ByVal clearImages As Boolean)
    End Sub
End Module


Friend Module LineNavigator
    Friend Sub MoveTo(ByVal mode As Integer, ByVal line As Integer, ByRef target As Integer)
    End Sub
End Module

Friend Module OffsetSource
    Friend Sub GetBaseOffset(ByRef offset As Integer)
    End Sub
End Module

Friend Module ScrollTarget
    Friend Sub ScrollTo(ByVal offset As Integer)
    End Sub
End Module

Friend Module ViewUpdater
    Friend Sub Update(ByVal mode As Integer)
    End Sub
End Module
