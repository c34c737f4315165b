''' <summary>
''' Flags and small helpers of the paged list window.
''' </summary>
Friend Module RenderFlags
    ''' <summary>
    ''' List mode 1 (topics). Modes 2 to 4 are DetailFlags.IsActive, StatusFlags.IsActive and
    ''' MessageFlags.IsActive; SelectListMode keeps exactly one of them set.
    ''' </summary>
    Friend IsActive As Boolean
    Friend ShowMarks As Boolean
    Friend ErrorText As String
    Friend SubFrameEnabled As Boolean
    Friend TimelineDirty As Boolean
    Friend FirstMode As Boolean
    Friend RenderPending As Boolean
    Friend FullRedraw As Boolean
    Friend ShowImages As Boolean
    Friend UseCursor As Boolean

    Friend Sub SelectListMode(ByVal mode As Integer)
        IsActive = (mode = 1)
        DetailFlags.IsActive = (mode = 2)
        StatusFlags.IsActive = (mode = 3)
        MessageFlags.IsActive = (mode = 4)
    End Sub

    ''' <summary>
    ''' Makes mode the list's mode; with refresh the list's status follows it.
    ''' </summary>
    Friend Sub ActivateListMode(ByVal mode As Integer, ByVal refresh As Boolean)
        SelectListMode(mode)
        If refresh AndAlso ListForms.PagedList IsNot Nothing Then ListForms.PagedList.UpdateStatus(False, 0, True, True)
    End Sub
End Module

Friend Module DetailFlags
    Friend IsActive As Boolean
End Module

Friend Module MessageFlags
    Friend IsActive As Boolean
End Module

Friend Module ReviewMode
    Friend IsActive As Boolean
End Module

Friend Module HintOptions
    Friend Enabled As Boolean
End Module

Friend Module IconIndexes
    Friend IdleIndex As Integer
End Module

Friend Module Theme
    Friend AccentColor As Color
End Module

''' <summary>
''' Mode 1 of the list; the first argument is True when the switch came from the keyboard.
''' </summary>
Friend Module TopicView
    Friend Sub Activate(ByVal byKeyboard As Boolean, ByVal refresh As Boolean)
        RenderFlags.ActivateListMode(1, refresh)
    End Sub
End Module

''' <summary>
''' Mode 4 of the list, switched like TopicView.
''' </summary>
Friend Module FileView
    Friend Sub Activate(ByVal byKeyboard As Boolean, ByVal refresh As Boolean)
        RenderFlags.ActivateListMode(4, refresh)
    End Sub
End Module

Friend Module HintWindow
    Friend Window As Form

    Friend Sub Dismiss()
        If Window IsNot Nothing Then Window.Hide()
    End Sub
End Module

Friend Module ItemPreview
    ''' <summary>
    ''' The item whose preview is shown, -1 for none.
    ''' </summary>
    Friend ActiveIndex As Integer = -1

    Friend Sub SetActive(ByVal index As Integer, ByVal active As Boolean)
        If active Then
            ActiveIndex = index
        ElseIf ActiveIndex = index Then
            ActiveIndex = -1
        End If
    End Sub
End Module

Friend Module RowPainter
    ''' <summary>
    ''' A new list starts with no highlighted row and no preview.
    ''' </summary>
    Friend Sub Reset()
        GameBoard.RowHighlighted = Nothing
        ItemPreview.ActiveIndex = -1
    End Sub

    ''' <summary>
    ''' Repaints one row of the list; its colours (highlighted or not) follow the list state.
    ''' </summary>
    Friend Sub PaintRow(ByVal row As Integer, ByVal highlighted As Boolean)
        With ListForms.PagedList
            .Board.Invalidate(.RowBounds(row))
        End With
    End Sub
End Module

''' <summary>
''' Also the type of DrawOptions.Messages.
''' </summary>
Friend Class StatusMessages
    Friend WarningText As String

    Friend Function GetText(ByVal name As String, ByVal quoted As Boolean) As String
        Return name
    End Function
End Class
