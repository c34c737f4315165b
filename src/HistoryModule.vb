' Keeps a most-recent-first history of up to eight entries, held as parallel arrays that share
' slots 1 to 8, so one entry is the same index in every column. A path already in the list is
' rotated to slot 1 together with all of its column values. A new path pushes slots 1 to 7 down
' one place, drops slot 8, and takes slot 1. Because of Option Compare Text, path matching ignores
' case.
Option Compare Text

Module HistoryModule
    Friend Sub AddToHistory(ByVal filePath As String)
        'moves a file to the top of the history
        Dim i As Integer
        Dim savedNote As String
        Dim savedPicture As Bitmap
        Dim savedSubtitle As String
        Dim column As System.Array
        Dim savedWidth As Integer
        Dim savedOrder As Integer
        Dim cnt2 As Integer = CallCounter.vwwvvvwwvvvwvvv
        Dim savedDuration As Integer
        Dim savedTitle As String
        Dim savedValue As Integer
        Dim isInHistory As Boolean = False
        ' After Exit For, i is the matching slot. If nothing matches, the loop finishes with i =
        ' 9, and only isInHistory tells the two cases apart.
        For i = 1 To 8
            ' StrComp without a compare argument follows Option Compare Text, so "C:\Music\A.mp3"
            ' matches "c:\music\a.mp3".
            If StrComp(filePath, PathColumns.Paths(i)) = 0 Then
                isInHistory = True
                Exit For
            End If
        Next
        ' A match at slot 1 is already in place, and the move block below requires i > 1, so
        ' nothing changes.
        If isInHistory AndAlso i = 1 Then
            'if already at the top - do nothing
        End If
        Dim savedPath As String
        Dim savedFolder As String
        Dim savedIcon As Integer
        If isInHistory AndAlso i > 1 Then
            'if its on history move to the top
            savedPath = PathColumns.Paths(i)
            savedTitle = TitleColumns.Titles(i)
            savedWidth = SizeColumns.Widths(i)
            savedSubtitle = TitleColumns.Subtitles(i)
            savedValue = ItemValues.Values(i)
            savedDuration = TimeColumns.Durations(i)
            savedIcon = IconColumns.Icons(i)
            Dim savedHeight As Integer = SizeColumns.Heights(i)
            savedFolder = PathTable.Folders(i)
            savedNote = NoteColumns.Notes(i)
            savedPicture = ResourceTables.RecentPictures(i)
            savedOrder = OrderColumns.Orders(i)
            ' Array.Copy handles the overlapping source and target correctly. For example, with i
            ' = 5, shiftCount = 4 moves slots 1-4 into 2-5 and overwrites the old slot 5.
            Dim shiftCount As Integer = i - 1
            'move file stuff one down
            column = PathColumns.Paths
            ' column is typed System.Array so one variable can hold each column whatever its
            ' element type. Array.Copy accepts any array as long as source and target have the
            ' same type. Each column needs at least index 8.
            System.Array.Copy(column, 1, column, 2, shiftCount)
            column = TitleColumns.Titles
            System.Array.Copy(column, 1, column, 2, shiftCount)
            column = SizeColumns.Widths
            System.Array.Copy(column, 1, column, 2, shiftCount)
            column = TitleColumns.Subtitles
            System.Array.Copy(column, 1, column, 2, shiftCount)
            column = ItemValues.Values
            System.Array.Copy(column, 1, column, 2, shiftCount)
            column = TimeColumns.Durations
            System.Array.Copy(column, 1, column, 2, shiftCount)
            column = IconColumns.Icons
            System.Array.Copy(column, 1, column, 2, shiftCount)
            column = SizeColumns.Heights
            System.Array.Copy(column, 1, column, 2, shiftCount)

            column = PathTable.Folders
            System.Array.Copy(column, 1, column, 2, shiftCount)
            column = NoteColumns.Notes
            System.Array.Copy(column, 1, column, 2, shiftCount)
            column = ResourceTables.RecentPictures
            System.Array.Copy(column, 1, column, 2, shiftCount)
            column = OrderColumns.Orders
            System.Array.Copy(column, 1, column, 2, shiftCount)

            ' Writing the saved values into slot 1 completes a rotation of slots 1 to i. For
            ' example, with i = 3 and slots A, B, C, the shift gives A, A, B, and this step gives
            ' C, A, B. Slots after i keep their order.
            PathColumns.Paths(1) = savedPath
            TitleColumns.Titles(1) = savedTitle
            SizeColumns.Widths(1) = savedWidth
            TitleColumns.Subtitles(1) = savedSubtitle
            ItemValues.Values(1) = savedValue
            TimeColumns.Durations(1) = savedDuration
            IconColumns.Icons(1) = savedIcon
            SizeColumns.Heights(1) = savedHeight
            PathTable.Folders(1) = savedFolder
            NoteColumns.Notes(1) = savedNote
            ResourceTables.RecentPictures(1) = savedPicture
            OrderColumns.Orders(1) = savedOrder
        End If

        If isInHistory = False Then
            'If its not in the history move everything down removing last item
            Dim shiftCount As Integer = 7
            column = PathColumns.Paths
            System.Array.Copy(column, 1, column, 2, shiftCount)
            column = TitleColumns.Titles
            System.Array.Copy(column, 1, column, 2, shiftCount)
            column = SizeColumns.Widths
            System.Array.Copy(column, 1, column, 2, shiftCount)
            column = TitleColumns.Subtitles
            System.Array.Copy(column, 1, column, 2, shiftCount)
            column = ItemValues.Values
            System.Array.Copy(column, 1, column, 2, shiftCount)
            column = TimeColumns.Durations
            System.Array.Copy(column, 1, column, 2, shiftCount)
            column = IconColumns.Icons
            System.Array.Copy(column, 1, column, 2, shiftCount)
            column = SizeColumns.Heights
            System.Array.Copy(column, 1, column, 2, shiftCount)

            column = PathTable.Folders
            System.Array.Copy(column, 1, column, 2, shiftCount)
            column = NoteColumns.Notes
            System.Array.Copy(column, 1, column, 2, shiftCount)
            column = ResourceTables.RecentPictures
            System.Array.Copy(column, 1, column, 2, shiftCount)
            column = OrderColumns.Orders
            System.Array.Copy(column, 1, column, 2, shiftCount)
            LayerDrawer.DrawLayers(1, 1, True)
            ' After the shift, only the path column's slot 1 gets a new value here. That is the
            ' slot a later call's StrComp search will match.
            PathColumns.Paths(1) = filePath
        End If
    End Sub
End Module
