''' <summary>
''' Shared pen and refresh settings; PenStyles is preallocated with 80001 entries, while PenWidths
''' stays Nothing until assigned.
''' </summary>
Module DrawingGlobals
    Friend Const DrawStyleCount As Integer = 3
    Friend PenWidths() As Integer
    Friend Const RefreshInterval As Integer = 1000
    Friend Const DefaultPenIndex As Integer = 1
    Friend CurrentPen As Integer
    Friend PenStyles(80000) As Integer
    Friend BackgroundColor As Color = Color.FromArgb(255, 48, 48, 48)
End Module
