Option Compare Text

Module HistoryModule
    Friend Sub AddToHistory(ByVal filePath As String)
        'moves a file to the top of the history
        Dim i As Integer
        Dim fullname As String
        Dim abc As Bitmap
        Dim Title As String
        Dim tmparr As System.Array
        Dim StarValue As Integer
        Dim cnt As Integer
        Dim cnt2 As Integer = CallCounter.vwwvvvwwvvvwvvv
        Dim Added As Integer
        Dim StarText As String
        Dim Lst As Integer
        Dim Ex As Boolean = False
        For i = 1 To 8
            ' Option Compare Text makes this StrComp ignore case, so paths differing only in
            ' letter case count as the same entry.
            If StrComp(filePath, PathColumns.Paths(i)) = 0 Then
                Ex = True
                Exit For
            End If
        Next
        If Ex AndAlso i = 1 Then
            'if already at the top - do nothing
        End If
        Dim Filename As String
        Dim TablePath As String
        Dim IconValue As Integer
        If Ex AndAlso i > 1 Then
            'if its on history move to the top
            Filename = PathColumns.Paths(i)
            StarText = TitleColumns.Titles(i)
            StarValue = SizeColumns.Widths(i)
            Title = TitleColumns.Subtitles(i)
            Lst = ItemValues.Values(i)
            Added = TimeColumns.Durations(i)
            IconValue = IconColumns.Icons(i)
            Dim SizeValue As Integer = SizeColumns.Heights(i)
            TablePath = PathTable.Folders(i)
            fullname = NoteColumns.Notes(i)
            abc = ResourceTables.Fonts(i)
            cnt = OrderColumns.Orders(i)
            ' Array.Copy handles the overlapping source and target correctly. For example, with i
            ' = 5, A = 4 moves slots 1-4 into 2-5 and overwrites the old slot 5.
            Dim A As Integer = i - 1
            'move file stuff one down
            tmparr = PathColumns.Paths
            System.Array.Copy(tmparr, 1, tmparr, 2, A)
            tmparr = TitleColumns.Titles
            System.Array.Copy(tmparr, 1, tmparr, 2, A)
            tmparr = SizeColumns.Widths
            System.Array.Copy(tmparr, 1, tmparr, 2, A)
            tmparr = TitleColumns.Subtitles
            System.Array.Copy(tmparr, 1, tmparr, 2, A)
            tmparr = ItemValues.Values
            System.Array.Copy(tmparr, 1, tmparr, 2, A)
            tmparr = TimeColumns.Durations
            System.Array.Copy(tmparr, 1, tmparr, 2, A)
            tmparr = IconColumns.Icons
            System.Array.Copy(tmparr, 1, tmparr, 2, A)
            tmparr = SizeColumns.Heights
            System.Array.Copy(tmparr, 1, tmparr, 2, A)

            tmparr = PathTable.Folders
            System.Array.Copy(tmparr, 1, tmparr, 2, A)
            tmparr = NoteColumns.Notes
            System.Array.Copy(tmparr, 1, tmparr, 2, A)
            tmparr = ResourceTables.Fonts
            System.Array.Copy(tmparr, 1, tmparr, 2, A)
            tmparr = OrderColumns.Orders
            System.Array.Copy(tmparr, 1, tmparr, 2, A)

            PathColumns.Paths(1) = Filename
            TitleColumns.Titles(1) = StarText
            SizeColumns.Widths(1) = StarValue
            TitleColumns.Subtitles(1) = Title
            ItemValues.Values(1) = Lst
            TimeColumns.Durations(1) = Added
            IconColumns.Icons(1) = IconValue
            SizeColumns.Heights(1) = SizeValue
            PathTable.Folders(1) = TablePath
            NoteColumns.Notes(1) = fullname
            ResourceTables.Fonts(1) = abc
            OrderColumns.Orders(1) = cnt
        End If

        If Ex = False Then
            'If its not in the history move everything down removing last item
            Dim A As Integer = 7
            tmparr = PathColumns.Paths
            System.Array.Copy(tmparr, 1, tmparr, 2, A)
            tmparr = TitleColumns.Titles
            System.Array.Copy(tmparr, 1, tmparr, 2, A)
            tmparr = SizeColumns.Widths
            System.Array.Copy(tmparr, 1, tmparr, 2, A)
            tmparr = TitleColumns.Subtitles
            System.Array.Copy(tmparr, 1, tmparr, 2, A)
            tmparr = ItemValues.Values
            System.Array.Copy(tmparr, 1, tmparr, 2, A)
            tmparr = TimeColumns.Durations
            System.Array.Copy(tmparr, 1, tmparr, 2, A)
            tmparr = IconColumns.Icons
            System.Array.Copy(tmparr, 1, tmparr, 2, A)
            tmparr = SizeColumns.Heights
            System.Array.Copy(tmparr, 1, tmparr, 2, A)

            tmparr = PathTable.Folders
            System.Array.Copy(tmparr, 1, tmparr, 2, A)
            tmparr = NoteColumns.Notes
            System.Array.Copy(tmparr, 1, tmparr, 2, A)
            tmparr = ResourceTables.Fonts
            System.Array.Copy(tmparr, 1, tmparr, 2, A)
            tmparr = OrderColumns.Orders
            System.Array.Copy(tmparr, 1, tmparr, 2, A)
            LayerDrawer.DrawLayers(1, 1, True)
            ' Only the path column of slot 1 is written here. The other columns keep the values
            ' that were copied down to slot 2.
            PathColumns.Paths(1) = filePath
        End If
    End Sub
End Module
