' Computes and shows page margin figures for the preview form. UpdatePageText takes the page size
' from the shadowed Bounds and the picture's position and size, then sends the left offset, top
' offset, printable width and printable height to their own labels. It also captions the picture's
' width x height only while a selection exists and no print is running. LoadPrinterMargins
' compares Document with the default printer, then either swaps the stored margins or measures
' them again.
Partial Friend Class PrintPreviewForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Hides the form's own Bounds property behind a plain field, so UpdatePageText reads the page
    ''' size from it, not the window's size.
    ''' </summary>
    Friend Shadows Bounds As Rectangle

    Friend Sub UpdatePageText()
        Dim pageHeight As Integer
        Dim hostWidth As Integer
        Dim widthValue As Single
        Dim pageWidthCopy As Integer
        Dim leftValue As Single
        Dim heightText As String
        Dim hostHeight As Integer
        Dim separatorText As String
        Dim heightValue As Single
        Dim pageHeightCopy As Integer
        Dim topValue As Single
        Dim widthText As String
        Dim printableHeight As Single
        Dim pageWidth As Integer
        Dim printableWidth As Single

        pageWidth = Bounds.Width
        pageHeight = Bounds.Height
        pageWidthCopy = Bounds.Width
        pageHeightCopy = Bounds.Height

        With HostControl.ClientRectangle
            hostWidth = .Width
            hostHeight = .Height
        End With

        leftValue = PictureLeft
        topValue = PictureTop

        ' Width left after the picture's offset and width: a Bounds.Width of 850, PictureLeft of
        ' 50 and PictureWidth of 700 gives 100.
        printableWidth = pageWidth - PictureLeft - PictureWidth
        ' PictureTop serves as the top margin here, matching topValue above.
        printableHeight = pageHeight - PictureTop - PictureHeight

        ShowMeasure(leftValue, WarningLabel)
        ShowMeasure(topValue, NoteLabel)
        ShowMeasure(printableWidth, InfoLabel)
        ShowMeasure(printableHeight, ErrorLabel)

        ' And does not short-circuit, so both flags are always evaluated; otherwise the caption is
        ' set to an empty string.
        If _isSelected = True And _isPrinting = False Then
            widthValue = PictureWidth
            heightValue = PictureHeight
            FormatMeasure(widthValue, widthText)
            separatorText = " x "
            FormatMeasure(heightValue, heightText)
        Else
            widthText = ""
            separatorText = ""
            heightText = ""
        End If

        HintLabel.Text = widthText & separatorText & heightText
        ' Repaints the label at once instead of waiting for the message loop.
        HintLabel.Update()

    End Sub

    Friend Sub LoadPrinterMargins()
        ' A new PrintDocument gets the system default printer and page settings, which serve as
        ' the baseline for the comparison below.
        Dim defaultDocument As New Printing.PrintDocument
        Dim samePrinter As Boolean

        ReadPrinterMetrics()

        If Document.PrinterSettings.PrinterName = defaultDocument.PrinterSettings.PrinterName And Document.DefaultPageSettings.PaperSize.Kind = defaultDocument.DefaultPageSettings.PaperSize.Kind Then samePrinter = True Else samePrinter = False

        If samePrinter = True Then
            ' Same printer and paper kind, but only the orientation differs: the X/Y and
            ' right/bottom pairs are exchanged instead of measured again.
            If Document.DefaultPageSettings.Landscape <> defaultDocument.DefaultPageSettings.Landscape Then
                SwapValues(HardMarginX, HardMarginY)
                SwapValues(RightMarginRounded, BottomMarginRounded)
            End If
        End If

        If samePrinter = False Then
            ' A different printer or paper size causes a fresh measurement, and the rounded right
            ' and bottom values take the same X and Y results.
            HardMarginX = MeasurementGraphics.HardMargin(Document.DefaultPageSettings, False)
            HardMarginY = MeasurementGraphics.HardMargin(Document.DefaultPageSettings, True)

            RightMarginRounded = MeasurementGraphics.HardMargin(Document.DefaultPageSettings, False)
            BottomMarginRounded = MeasurementGraphics.HardMargin(Document.DefaultPageSettings, True)
        End If
    End Sub

End Class
