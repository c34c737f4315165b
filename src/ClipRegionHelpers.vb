' Helpers for painting and invalidating board areas, mapping indexes and naming log files.
' PaintClippedItem draws one queued item in two clipped passes on GameBoard.Surface, background
' around the item and then the item itself, and leaves the clip set for the item. The index
' helpers choose their result from the GameBoard.IsIndexed and IsMapped flags.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Security

Module ClipRegionHelpers
    Friend Sub DrawIndexedColor(ByVal index As Integer, ByVal sourceBounds As Rectangle, ByVal targetBounds As Rectangle)
        ColorPainter.DrawColor(ColorTable.Entries(index).ItemColor, sourceBounds, targetBounds)
    End Sub

    Friend Sub RefreshLayout()
        LayoutManager.Rebuild()
        UiTimers.Reset()
    End Sub

    Friend Sub InvalidateArea(ByVal column As Integer, ByVal row As Integer)
        Dim area As New Region()
        area.MakeEmpty()
        LineBuffer.PrepareRegion(area)
        AreaRegions.AddArea(column, row, area)
        RegionUtilities.InvalidateRegion(area)
        area.Dispose()
        area = Nothing
    End Sub

    Friend Sub ResizeColorArray(ByRef colors() As Color, ByVal index As Integer)
        ' Upper bound becomes index, so the array holds index + 1 elements, earlier ones kept.
        ReDim Preserve colors(index)
    End Sub

    Friend Sub LoadItemName(ByVal index As Integer)
        Dim nameIndex As Integer
        LayoutHelpers.LookupName(index, SessionAudioSettings.SoundEntries(index).FileName, nameIndex, 0)
        NameCache.LastIndex = nameIndex
    End Sub

    Friend Sub ApplyDefaultSettings()
        SettingsLoader.Apply(2)
    End Sub

    Friend Function IsEnabledFor(ByVal record As PieceTypes.TrackRecord, ByVal index As Integer) As Boolean
        ' Or evaluates both sides; mapped mode gives True for any index but -1.
        Return (GameBoard.IsIndexed AndAlso record.Enabled(index)) Or (GameBoard.IsMapped AndAlso index <> -1)
    End Function

    Friend Function GetValueOrDefault(ByVal map() As Integer, ByVal index As Integer) As Integer
        Dim result As Integer

        If GameBoard.IsIndexed Then
            If map IsNot Nothing Then
                result = map(index)
            Else
                result = index
            End If
        End If

        ' Runs after the indexed branch, so mapped mode wins when both flags are set; with neither
        ' set the result is 0.
        If GameBoard.IsMapped Then
            result = GameBoard.IndexMap(index)
        End If

        Return result
    End Function

    Friend Sub PaintClippedItem(ByVal index As Integer, ByVal clip As Region)
        GameBoard.Surface.SetClip(clip, Drawing2D.CombineMode.Replace)

        Dim itemBounds As Rectangle
        Dim itemId As Integer = GameBoard.QueueIds(index)
        MediaPlayerHelpers.GetItemBounds(4, itemId, itemBounds)

        Dim clipBounds As Rectangle
        BoardLayout.GetInnerBounds(4, itemId, clipBounds)
        RegionState.AdjustRectangle(1, clipBounds)

        ' Clips to the region minus the item's inner bounds, so the background fills only around
        ' the item.
        GameBoard.Surface.SetClip(clipBounds, Drawing2D.CombineMode.Exclude)
        RegionState.AdjustRectangle(2, clipBounds)

        If Not GameBoard.Surface.IsVisibleClipEmpty Then
            BackgroundPainter.DrawBackground(itemBounds, clipBounds)
        End If

        ' Restores the full region, then narrows it to the inner bounds for the item, label and
        ' painted mark.
        GameBoard.Surface.SetClip(clip, Drawing2D.CombineMode.Replace)
        GameBoard.Surface.SetClip(clipBounds, Drawing2D.CombineMode.Intersect)

        If Not GameBoard.Surface.IsVisibleClipEmpty Then
            ItemPainter.DrawItem(itemId, clipBounds)
            ItemLabels.DrawLabel(itemId, clipBounds)
            ItemState.MarkPainted(itemId)
        End If
    End Sub

    Friend Sub GenerateUniqueFileName(ByVal basePath As String, ByVal baseName As String, _
    ByVal extension As String, ByRef Filename As String)

        Dim suffix As Integer = 1
        Dim candidate As String

        Do
            ' Tries suffixes from 1 up and keeps the first name with no existing file, e.g.
            ' log1.txt, then log2.txt.
            candidate = basePath & AppState.LogFolder & baseName & _
            suffix.ToString & extension

            If Not System.IO.File.Exists(candidate) Then
                Exit Do
            End If

            suffix = suffix + 1
        Loop While suffix <= Int32.MaxValue

        Filename = candidate
    End Sub
End Module
