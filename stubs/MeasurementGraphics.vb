' Stand-in for PrinterSettings.CreateMeasurementGraphics, which Mono does not implement (it throws
' NotImplementedException): a Graphics on a one-pixel bitmap at 600 dpi, the resolution of the
' printer that GetDeviceCaps in stubs/winapi.c answers for. Under .NET the printer's own is used.
' Also PageSettings.HardMarginX/Y, which Mono leaves at 0: under Mono the unprintable margin that
' GetDeviceCaps answers for (PHYSICALOFFSETX/Y), in hundredths of an inch.

Friend Module MeasurementGraphics
    Friend Function Create(ByVal settings As System.Drawing.Printing.PrinterSettings) As Graphics
        If Type.GetType("Mono.Runtime") Is Nothing Then Return settings.CreateMeasurementGraphics()
        Dim page As New Bitmap(1, 1)
        page.SetResolution(600, 600)
        Return Graphics.FromImage(page)
    End Function

    Friend Function HardMargin(ByVal page As System.Drawing.Printing.PageSettings, ByVal vertical As Boolean) As Single
        If Type.GetType("Mono.Runtime") Is Nothing Then Return If(vertical, page.HardMarginY, page.HardMarginX)
        Using g As Graphics = Create(page.PrinterSettings)
            Dim hdc As IntPtr = g.GetHdc()
            Dim offset As Integer = PrintPreviewForm.GetDeviceCaps(hdc, If(vertical, PrintPreviewForm.PhysicalOffsetYIndex, PrintPreviewForm.PhysicalOffsetXIndex))
            g.ReleaseHdc(hdc)
            Return CSng(offset * 100 / g.DpiX)
        End Using
    End Function
End Module
