''' <summary>
''' A panel the program draws on itself (boards, the player view, the print preview, the split
''' bar). LineType is the kind number it was created with: 14 and 15 for the symbol palette's
''' boards, 2 for the player view, 3 for the split bar, a line type for StatusPanel. It can hold
''' child controls and take the focus.
''' </summary>
Friend Class CanvasPanel
    Inherits System.Windows.Forms.Panel

    Friend ReadOnly LineType As Integer

    ''' <summary>
    ''' Only the split bar passes plainPaint True; it keeps the ordinary panel painting. The others
    ''' are double-buffered, since they blit a whole back-buffer bitmap on every paint. No caller
    ''' passes True for the last flag.
    ''' </summary>
    Friend Sub New(ByVal kind As Integer, ByVal plainPaint As Boolean, ByVal lastFlag As Boolean)
        MyBase.New()
        LineType = kind
        SetStyle(ControlStyles.Selectable, True)
        If Not plainPaint Then
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.UserPaint, True)
        End If
        TabStop = True
    End Sub
End Class

''' <summary>
''' A skinned push button put in place of a designer placeholder (PrintPreviewForm.ReplaceButton).
''' </summary>
Friend Class ComponentHolder
    Inherits System.Windows.Forms.Button
End Class
