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
            If StrComp(filePath, PathColumns.wvwvvvwwvvvwvvw(i)) = 0 Then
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
            Filename = PathColumns.wvwvvvwwvvvwvvw(i)
            StarText = TitleColumns.wwvwwwvvwvwvwv(i)
            StarValue = SizeColumns.wwvwwvwwwvwvv(i)
            Title = TitleColumns.vvvvwwwwvwwvvvv(i)
            Lst = ItemValues.vvwvwvwwvwwvvw(i)
            Added = TimeColumns.vvwvwwwvvvwvwvw(i)
            IconValue = IconColumns.vwvwwwwvvvwvwvw(i)
            Dim SizeValue As Integer = SizeColumns.vwwvwvvvwwwvv(i)
            TablePath = PathTable.vvwvvvwvwwwvwww(i)
            fullname = NoteColumns.wvwvwvwvvwwwvwv(i)
            abc = ResourceTables.wvvwvwwvvwvwvwv(i)
            cnt = OrderColumns.vwvwvvvvwvvwvvv(i)
            ' Array.Copy handles the overlapping source and target correctly. For example, with i
            ' = 5, A = 4 moves slots 1-4 into 2-5 and overwrites the old slot 5.
            Dim A As Integer = i - 1
            'move file stuff one down
            tmparr = PathColumns.wvwvvvwwvvvwvvw
            System.Array.Copy(tmparr, 1, tmparr, 2, A)
            tmparr = TitleColumns.wwvwwwvvwvwvwv
            System.Array.Copy(tmparr, 1, tmparr, 2, A)
            tmparr = SizeColumns.wwvwwvwwwvwvv
            System.Array.Copy(tmparr, 1, tmparr, 2, A)
            tmparr = TitleColumns.vvvvwwwwvwwvvvv
            System.Array.Copy(tmparr, 1, tmparr, 2, A)
            tmparr = ItemValues.vvwvwvwwvwwvvw
            System.Array.Copy(tmparr, 1, tmparr, 2, A)
            tmparr = TimeColumns.vvwvwwwvvvwvwvw
            System.Array.Copy(tmparr, 1, tmparr, 2, A)
            tmparr = IconColumns.vwvwwwwvvvwvwvw
            System.Array.Copy(tmparr, 1, tmparr, 2, A)
            tmparr = SizeColumns.vwwvwvvvwwwvv
            System.Array.Copy(tmparr, 1, tmparr, 2, A)

            tmparr = PathTable.vvwvvvwvwwwvwww
            System.Array.Copy(tmparr, 1, tmparr, 2, A)
            tmparr = NoteColumns.wvwvwvwvvwwwvwv
            System.Array.Copy(tmparr, 1, tmparr, 2, A)
            tmparr = ResourceTables.wvvwvwwvvwvwvwv
            System.Array.Copy(tmparr, 1, tmparr, 2, A)
            tmparr = OrderColumns.vwvwvvvvwvvwvvv
            System.Array.Copy(tmparr, 1, tmparr, 2, A)

            PathColumns.wvwvvvwwvvvwvvw(1) = Filename
            TitleColumns.wwvwwwvvwvwvwv(1) = StarText
            SizeColumns.wwvwwvwwwvwvv(1) = StarValue
            TitleColumns.vvvvwwwwvwwvvvv(1) = Title
            ItemValues.vvwvwvwwvwwvvw(1) = Lst
            TimeColumns.vvwvwwwvvvwvwvw(1) = Added
            IconColumns.vwvwwwwvvvwvwvw(1) = IconValue
            SizeColumns.vwwvwvvvwwwvv(1) = SizeValue
            PathTable.vvwvvvwvwwwvwww(1) = TablePath
            NoteColumns.wvwvwvwvvwwwvwv(1) = fullname
            ResourceTables.wvvwvwwvvwvwvwv(1) = abc
            OrderColumns.vwvwvvvvwvvwvvv(1) = cnt
        End If

        If Ex = False Then
            'If its not in the history move everything down removing last item
            Dim A As Integer = 7
            tmparr = PathColumns.wvwvvvwwvvvwvvw
            System.Array.Copy(tmparr, 1, tmparr, 2, A)
            tmparr = TitleColumns.wwvwwwvvwvwvwv
            System.Array.Copy(tmparr, 1, tmparr, 2, A)
            tmparr = SizeColumns.wwvwwvwwwvwvv
            System.Array.Copy(tmparr, 1, tmparr, 2, A)
            tmparr = TitleColumns.vvvvwwwwvwwvvvv
            System.Array.Copy(tmparr, 1, tmparr, 2, A)
            tmparr = ItemValues.vvwvwvwwvwwvvw
            System.Array.Copy(tmparr, 1, tmparr, 2, A)
            tmparr = TimeColumns.vvwvwwwvvvwvwvw
            System.Array.Copy(tmparr, 1, tmparr, 2, A)
            tmparr = IconColumns.vwvwwwwvvvwvwvw
            System.Array.Copy(tmparr, 1, tmparr, 2, A)
            tmparr = SizeColumns.vwwvwvvvwwwvv
            System.Array.Copy(tmparr, 1, tmparr, 2, A)

            tmparr = PathTable.vvwvvvwvwwwvwww
            System.Array.Copy(tmparr, 1, tmparr, 2, A)
            tmparr = NoteColumns.wvwvwvwvvwwwvwv
            System.Array.Copy(tmparr, 1, tmparr, 2, A)
            tmparr = ResourceTables.wvvwvwwvvwvwvwv
            System.Array.Copy(tmparr, 1, tmparr, 2, A)
            tmparr = OrderColumns.vwvwvvvvwvvwvvv
            System.Array.Copy(tmparr, 1, tmparr, 2, A)
            LayerDrawer.wwvwvwvvvvwwvv(1, 1, True)
            ' Only the path column of slot 1 is written here. The other columns keep the values
            ' that were copied down to slot 2.
            PathColumns.wvwvvvwwvvvwvvw(1) = filePath
        End If
    End Sub
End Module
