' Stand-in for PrinterSettings.CreateMeasurementGraphics, which Mono does not implement (it throws
' NotImplementedException): a Graphics on a one-pixel bitmap at 600 dpi, the resolution of the
' printer that GetDeviceCaps in stubs/winapi.c answers for. Under .NET the printer's own is used.

Friend Module MeasurementGraphics
    Friend Function Create(ByVal settings As System.Drawing.Printing.PrinterSettings) As Graphics
        If Type.GetType("Mono.Runtime") Is Nothing Then Return settings.CreateMeasurementGraphics()
        Dim page As New Bitmap(1, 1)
        page.SetResolution(600, 600)
        Return Graphics.FromImage(page)
    End Function
End Module
