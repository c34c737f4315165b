' The print layout dialog's settings, kept between openings (PrintPreviewForm.SavePrinterSettings
' and LoadPrinterSettings). Margins and offsets are in hundredths of an inch.

Friend Module PrinterNameStore
    Friend PrinterName As String = ""
End Module

Friend Module PaperSourceStore
    Friend PaperSourceName As String = ""
End Module

Friend Module ColorModeStore
    Friend UseColor As Boolean
End Module

Friend Module OrientationStore
    Friend Landscape As Boolean
End Module

Friend Module HardMarginStore
    Friend LeftOffset As Single
End Module

Friend Module RightMarginStore
    Friend RightOffset As Single
    Friend RightMarginRounded As Integer
End Module

Friend Module VerticalMarginStore
    Friend HardMarginY As Integer
    ''' <summary>
    ''' The picture's height.
    ''' </summary>
    Friend PictureHeight As Integer
End Module

Friend Module LeftOffsetStore
    ''' <summary>
    ''' The picture's left edge.
    ''' </summary>
    Friend PictureLeft As Integer
End Module

Friend Module TopOffsetStore
    ''' <summary>
    ''' The picture's top edge.
    ''' </summary>
    Friend PictureTop As Integer
End Module

Friend Module RightOffsetStore
    ''' <summary>
    ''' The picture's width.
    ''' </summary>
    Friend PictureWidth As Integer
End Module

Friend Module TextResources
    Friend PaperSizeName As String = ""
    Friend Description As String = ""
    Friend Offsets() As Integer
End Module
